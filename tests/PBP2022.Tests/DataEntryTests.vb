Imports PBP2022

''' <summary>
''' Data entry through the modules beneath frmdataentry: opening a screen set and loading its
''' values, saving a value, the rules that enable fields, the package records, and the rule
''' engine's mathparser.
''' </summary>
Public Class DataEntryTests

    Private Const QID As String = "H1234001000"

    ' A plan whose single-row tables hold one row each, opened on screenset as
    ' BeginScreenSetDataEntry does before it shows the first screen.
    Private Sub OpenScreenSet(ByVal screenset As String, ByVal screen As String)
        TestData.NewDataFolder()
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, "INSERT INTO PBP(QID,PBP_A_SQUISH_ID,PBP_A_PLAN_TYPE,PBP_A_CONTINUE_COSTSHARE_YN) VALUES('" & QID & "','" & QID & "','02','1')")
        For Each t As String In {"PBPB5", "PBPB19", "PBPD", "PBPMRX"}
            Transaction.TransactionExecute(basPBPShare.PBPDataConn, "INSERT INTO " & t & "(QID) VALUES('" & QID & "')")
        Next
        ManageVars.LoadMasterPCFile()
        PublicDeclares.de_public = New clsPublicDeclares
        With PublicDeclares.de_public
            .public_de_screensetname = screenset
            .public_de_screenname = screen
            .public_screentitle = ""
            .public_de_qid = QID
            .public_de_squishid = QID
            .public_de_dataconn = basPBPShare.PBPDataConn
            .public_de_vbidconn = basPBPShare.VBIDDataConn
        End With
        Assert.True(basSilverPlatter.Load_One_To_One_PublicRecordsets(False, screenset))
        basSilverPlatter.SilverLoadAllScreens(Nothing, Nothing, Nothing, False, screenset, PublicDeclares.Screens)
        ManageVars.Load_Dictionary_Variables(PublicDeclares.ScreenVars, screen)
        PublicDeclares.VarRules = New PublicDeclares.RuleCollection
        ManageVars.Load_Dictionary_Rules_Medquest(PublicDeclares.VarRules, PublicDeclares.ScreenVars)
        LoadData.LoadData_Into_Collection_From_Database(PublicDeclares.ScreenVars, QID, Nothing)
    End Sub

    ' A value entered as On_Entry saves it: into the screen's variables, then into its plan table.
    ' item_number is the radio button's position, or "" for typed text.
    Friend Shared Sub Enter(ByVal fieldname As String, ByVal item_value As String, ByVal item_number As String)
        SaveItemData.Save_Item_to_Collection(item_value, item_number, fieldname, PublicDeclares.ScreenVars)
        SaveData.Save_Item_To_Database(PublicDeclares.ScreenVars(fieldname).value, basPBPShare.PBPDataConn, fieldname, PublicDeclares.ScreenVars, Nothing, QID)
    End Sub

    <Fact>
    Public Sub SectionAOpensOnItsScreensWithTheSavedValues()
        OpenScreenSet("WKSHTA", "a1")
        Assert.Equal({"A1", "A2"}, PublicDeclares.Screens.Cast(Of clsScreens).Select(Function(s) UCase(s.id)).ToArray())
        Assert.Equal("1", PublicDeclares.ScreenVars("PBP_A_CONTINUE_COSTSHARE_YN").value)
    End Sub

    <Fact>
    Public Sub AValueEnteredIsSavedIntoItsPlanTable()
        OpenScreenSet("WKSHTB5", "b5")
        Enter("PBP_B5_DED_AMT", "600", "")
        Assert.Equal("600", Transaction.GetScalar("SELECT PBP_B5_DED_AMT FROM PBPB5 WHERE QID='" & QID & "'", basPBPShare.PBPDataConn))
    End Sub

    <Fact>
    Public Sub AnsweringTheTriggerEnablesItsField()
        OpenScreenSet("WKSHTB5", "b5")
        RuleFire.Run_Screen_Load_Rules(PublicDeclares.ScreenVars, PublicDeclares.VarRules)
        Assert.True(PublicDeclares.ScreenVars("PBP_B5_DED_AMT").disabled)
        SaveItemData.Save_Item_to_Collection("Yes", "1", "PBP_B5_DED_YN", PublicDeclares.ScreenVars)
        EnableDisable.Enable_Disable_Item("PBP_B5_DED_YN", PublicDeclares.ScreenVars, PublicDeclares.VarRules, New PublicDeclares.ControlCollection)
        Assert.False(PublicDeclares.ScreenVars("PBP_B5_DED_AMT").disabled)
    End Sub

    ' B-5: Copayment No disables the two copayment amounts and clears the one entered.
    <Fact>
    Public Sub CopaymentNoDisablesTheCopaymentAmounts()
        OpenScreenSet("WKSHTB5", "b5")
        Enter("PBP_B5_COPAY_YN", "", "1")
        Enter("PBP_B5_COPAY_MCIA_AMT_MIN", "10", "")
        Enter("PBP_B5_COPAY_YN", "", "2")
        EnableDisable.Enable_Disable_Item("PBP_B5_COPAY_YN", PublicDeclares.ScreenVars, PublicDeclares.VarRules, New PublicDeclares.ControlCollection)
        Assert.True(PublicDeclares.ScreenVars("PBP_B5_COPAY_MCIA_AMT_MIN").disabled)
        Assert.True(PublicDeclares.ScreenVars("PBP_B5_COPAY_MCIA_AMT_MAX").disabled)
        Assert.Equal("", Transaction.GetScalar("SELECT PBP_B5_COPAY_MCIA_AMT_MIN FROM PBPB5 WHERE QID='" & QID & "'", basPBPShare.PBPDataConn) & "")
    End Sub

    ' Section A's enrollee type, answered in data entry, offers the plan as a Copy Plan source.
    <Fact>
    Public Sub AnsweringTheEnrolleeTypeMakesThePlanACopySource()
        OpenScreenSet("WKSHTA", "a1")
        Using closer As System.Windows.Forms.Timer = TestData.DialogCloser(New List(Of String)), copy As New frmPlanCopy
            closer.Start()
            Enter("PBP_A_BEN_COV", "", "1")
            copy.Show()
            Assert.Equal(1, copy.lstFrom.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub AddPackageCreatesTheNextOptionalPackageAndDeleteRenumbersTheRest()
        OpenScreenSet("SCNSETD", "d1")
        For i As Integer = 1 To 2
            ValidateFire.Validate_Item(New System.Windows.Forms.ComboBox, 0, "PBP_D_OPT_SUP_ADD_LBL", PublicDeclares.ScreenVars, PublicDeclares.VarRules)
        Next
        Assert.Equal("002", PublicDeclares.de_public.public_de_OPTID)
        Assert.Equal(2, CInt(Transaction.GetScalar("SELECT count(*) FROM PBPD_OPT WHERE QID='" & QID & "'", basPBPShare.PBPDataConn)))
        basSilverPlatter.SilverLoadAllScreens(Nothing, Nothing, Nothing, False, "SCNSETD", PublicDeclares.Screens)
        Assert.Contains(PublicDeclares.Screens.Cast(Of clsScreens), Function(s) s.id = "setd5a_GROUP2")

        ' Delete Package on "001" (ButtonClick sets public_de_OPTID), answered Yes: the package
        ' after it moves down to 001.
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, "UPDATE PBPD_OPT SET PBP_D_OPT_DESCRIPTION='Vision' WHERE QID='" & QID & "' AND PBP_D_OPT_IDENTIFIER='002'")
        PublicDeclares.de_public.public_de_OPTID = "001"
        ImportExportTests.Answered(Sub() ValidateFire.Validate_Item(New System.Windows.Forms.ComboBox, 0, "PBP_D_OPT_SUP_DELETE_LBL", PublicDeclares.ScreenVars, PublicDeclares.VarRules))
        Assert.Equal("001|Vision", Transaction.GetScalar("SELECT PBP_D_OPT_IDENTIFIER & '|' & PBP_D_OPT_DESCRIPTION FROM PBPD_OPT WHERE QID='" & QID & "'", basPBPShare.PBPDataConn))
    End Sub

    <Fact>
    Public Sub TheVbidPackageCountCreatesThePackages()
        OpenScreenSet("WKSHTB19", "b19")
        Enter("PBP_B19A_VBD_YN", "", "1")
        Enter("PBP_B19A_REDUCT_PACKAGE_NUM", "2", "")
        Assert.False(ValidateFire.Validate_Item(New System.Windows.Forms.ComboBox, 0, "PBP_B19A_REDUCT_PACKAGE_NUM", PublicDeclares.ScreenVars, PublicDeclares.VarRules))
        Assert.Equal(2, CInt(Transaction.GetScalar("SELECT count(*) FROM PBPB19_VBID WHERE QID='" & QID & "'", basPBPShare.VBIDDataConn)))
    End Sub

    ' Step Up on a package's step-up screen: the plan's Section B-16a answers are copied into the
    ' package's STEP16A row, and the copy is written to the plan's history.
    <Fact>
    Public Sub StepUpCopiesTheSectionBAnswersIntoTheStepUpScreen()
        OpenScreenSet("SCNSETD", "d1")
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, "INSERT INTO PBPB16(QID,PBP_B16A_BENDESC_YN,PBP_B16A_NOTES) VALUES('" & QID & "','1','Two cleanings')")
        basPBPgroups.AddStepUp(QID & "001", "STEP16A", "001", QID)
        PublicDeclares.de_public.public_de_screenname = "step16a"
        PublicDeclares.de_public.public_de_overridetable = "STEP16A"
        basSilverPlatter.Load_One_To_Many_PublicRecordsets("STEP16A", "select * from STEP16A where qid='" & QID & "' and pbp_d_opt_identifier='001'")
        ManageVars.Load_Dictionary_Variables(PublicDeclares.ScreenVars, "step16a")
        PublicDeclares.ScreenControls = New PublicDeclares.ControlCollection
        Using entry As New frmdataentry
            PublicDeclares.de_public.currentform = entry
            basPBPgroups.CopyStepUps("STEP16A", QID & "001", basPBPShare.PBPDataConn, QID, "001", "TEST")
        End Using
        Assert.Equal("Two cleanings", Transaction.GetScalar("SELECT PBP_B16A_NOTES FROM STEP16A WHERE QID='" & QID & "' AND PBP_B16A_BENDESC_YN='1'", basPBPShare.PBPDataConn))
        Assert.Equal("Copy from Section B-16A in Opt Sup # 1", Transaction.GetScalar("SELECT event FROM history WHERE QID='" & QID & "'", basPBPShare.PBPDataConn))
    End Sub

    ' Section Rx with an actuarially equivalent benefit, plan cost sharing and three tiers, answered
    ' on rx1 as a user would; the tier count's group rule creates the standard (type 1) tiers.
    Private Sub OpenRxWithThreeTiers()
        OpenScreenSet("MRXSS000", "rx1")
        Enter("MRX_BENEFIT_TYPE", "", "2")
        Enter("MRX_AE_CSTSHR_APPLY", "", "2")
        Enter("MRX_FORMULARY_TIERS_NUM", "3", "")
        ValidateFire.Validate_Item(New System.Windows.Forms.ComboBox, 0, "MRX_FORMULARY_TIERS_NUM", PublicDeclares.ScreenVars, PublicDeclares.VarRules)
    End Sub

    <Fact>
    Public Sub TheTierCountCreatesTheRxTierScreens()
        OpenRxWithThreeTiers()
        Assert.Equal(3, CInt(Transaction.GetScalar("SELECT count(*) FROM PBPMRX_T WHERE QID='" & QID & "' AND MRX_TIER_TYPE_ID='1'", basPBPShare.PBPDataConn)))
        basSilverPlatter.SilverLoadAllScreens(Nothing, Nothing, Nothing, False, "MRXSS000", PublicDeclares.Screens)
        Assert.Contains(PublicDeclares.Screens.Cast(Of clsScreens), Function(s) s.id = "rxae1__ACT_ICL")
    End Sub

    ' The tier screen (every tier on one screen) opened as data entry opens it: its tier rows
    ' loaded, its fields keyed by their tier names (MRX_TIER_RSTD_COPAY_1M_2 is tier 2's copayment).
    Private Sub OpenRxTierScreen()
        OpenRxWithThreeTiers()
        Dim table As String = Nothing, sql As String = Nothing
        basSilverPlatter.SilverLoadAllScreens("rxae1__ACT_ICL", table, sql, False, "MRXSS000", PublicDeclares.Screens)
        Assert.NotNull(sql)
        Assert.True(basSilverPlatter.Load_One_To_Many_PublicRecordsets(table, sql))
        PublicDeclares.de_public.public_de_screenname = "rxae1"
        PublicDeclares.de_public.public_screentitle = "Pre-ICL Location Supply, Copayment and Coinsurance"
        ManageVars.Load_Dictionary_Variables(PublicDeclares.ScreenVars, "rxae1")
        LoadData.LoadData_Into_Collection_From_Database(PublicDeclares.ScreenVars, QID, Nothing)
    End Sub

    <Fact>
    Public Sub AnEntryOnTierTwoIsSavedToTierTwosRow()
        OpenRxTierScreen()
        Enter("MRX_TIER_RSTD_COPAY_1M_2", "15", "")
        Assert.Equal("15", Transaction.GetScalar("SELECT MRX_TIER_RSTD_COPAY_1M FROM PBPMRX_T WHERE QID='" & QID & "' AND MRX_TIER_ID='2'", basPBPShare.PBPDataConn))
        Assert.Equal("", Transaction.GetScalar("SELECT MRX_TIER_RSTD_COPAY_1M FROM PBPMRX_T WHERE QID='" & QID & "' AND MRX_TIER_ID='1'", basPBPShare.PBPDataConn) & "")
    End Sub

    ' Calculate Daily Copay then Clear Daily Copay on the tier screen: tier 1's daily copay shows on
    ' the screen, then is cleared from the screen and from its row.
    <Fact>
    Public Sub ClearDailyCopayClearsWhatCalculateJustWrote()
        OpenRxTierScreen()
        Enter("MRX_TIER_RSTD_1M_NUM_1", "30", "")
        Enter("MRX_TIER_RSTD_COPAY_1M_1", "10", "")
        Using entry As New frmPaint
            Dim daily As New System.Windows.Forms.TextBox With {.Tag = "MRX_TIER_RSTD_COPAY_DAILY_1"}
            entry.Controls.Add(daily)
            FormEvents.ButtonClick(entry.cmbgoto, 0, "MRX_CALCULATE_DAILY_COPAY_LBL_RO_1", PublicDeclares.ScreenVars, entry, PublicDeclares.VarRules, Nothing)
            Assert.Equal("0.33", daily.Text)
            FormEvents.ButtonClick(entry.cmbgoto, 0, "MRX_CLEAR_DAILY_COPAY_LBL_RO_1", PublicDeclares.ScreenVars, entry, PublicDeclares.VarRules, Nothing)
            Assert.Equal("", daily.Text)
        End Using
        Assert.Equal("", Transaction.GetScalar("SELECT MRX_TIER_RSTD_COPAY_DAILY FROM PBPMRX_T WHERE QID='" & QID & "' AND MRX_TIER_ID='1'", basPBPShare.PBPDataConn) & "")
    End Sub

    ' Fill Days Supply: the days chosen in frmCalcDailyCopay go to the tiers whose location flags
    ' offer that supply ("010": one month only), and to no other tier.
    <Fact>
    Public Sub FillDaysSupplyWritesTheChosenDaysToTheTiersThatOfferThem()
        OpenRxWithThreeTiers()
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, "UPDATE PBPMRX_T SET MRX_TIER_LOCAT_RSTD='010' WHERE QID='" & QID & "' AND MRX_TIER_ID='1'")
        PublicDeclares.startDataEntryflag = True
        Using answer = TestData.Answerer(Of frmCalcDailyCopay)(Sub(days)
                                                                   days.chkStdRetail.Checked = True
                                                                   days.cmbStdRetail1M.SelectedItem = 31
                                                                   days.btnOK.PerformClick()
                                                               End Sub), entry As New frmdataentry
            FormEvents.ButtonClick(entry.cmbgoto, 0, "MRX_AUTOPOP_LOC_SUP_LBL", PublicDeclares.ScreenVars, entry, PublicDeclares.VarRules, Nothing)
        End Using
        Assert.Equal("31", Transaction.GetScalar("SELECT MRX_TIER_RSTD_1M_NUM FROM PBPMRX_T WHERE QID='" & QID & "' AND MRX_TIER_ID='1'", basPBPShare.PBPDataConn))
        Assert.Equal("", Transaction.GetScalar("SELECT MRX_TIER_RSTD_1M_NUM FROM PBPMRX_T WHERE QID='" & QID & "' AND MRX_TIER_ID='2'", basPBPShare.PBPDataConn) & "")
    End Sub

    ' Calculate Daily Copay on a tier screen: the one-month copayment over its days supply, to two
    ' places, into the empty daily field of the tier loaded for the screen.
    <Fact>
    Public Sub CalculateDailyCopayDividesTheCopaymentByTheDaysSupply()
        OpenRxWithThreeTiers()
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, "UPDATE PBPMRX_T SET MRX_TIER_RSTD_COPAY_1M='10', MRX_TIER_RSTD_1M_NUM='3' WHERE QID='" & QID & "' AND MRX_TIER_ID='2'")
        basSilverPlatter.Load_One_To_Many_PublicRecordsets("PBPMRX_T", "select * from PBPMRX_T where qid='" & QID & "' and MRX_TIER_TYPE_ID='1' and MRX_TIER_ID='2'")
        basPBPgroups.CalculateDailyCopay("Pre-ICL Location Supply, Copayment and Coinsurance (2)", New System.Windows.Forms.Form)
        Assert.Equal("3.33", Transaction.GetScalar("SELECT MRX_TIER_RSTD_COPAY_DAILY FROM PBPMRX_T WHERE QID='" & QID & "' AND MRX_TIER_ID='2'", basPBPShare.PBPDataConn))
    End Sub

    ' Gap screen with gap coverage on tiers 3 and 4 ("0001100": tier N at position N + 1): each
    ' tier's days supply is checked against its own position, so only tiers 3 and 4 lock.
    <Fact>
    Public Sub TheGapScreenLocksTheFieldsOfTheGapCoveredTiersOnly()
        OpenScreenSet("MRXSS000", "rx1")
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, "UPDATE PBPMRX SET MRX_ALT_PRE_ICL_COST_SHARE='1', MRX_ALT_COV_LMT_YN='1', MRX_ALT_GAP_COVG_YN='1', MRX_ALT_GAP_COVG_TIER='0001100' WHERE QID='" & QID & "'")
        PublicDeclares.de_public.tier = True
        ManageVars.Load_Dictionary_Variables(PublicDeclares.ScreenVars, "rxgap")
        ManageVars.SwitchToReadOnlyVars(PublicDeclares.ScreenVars, "rxgap__GAP")
        Assert.Equal({False, True, True, False}, {2, 3, 4, 5}.Select(Function(t) CBool(PublicDeclares.ScreenVars("MRX_TIER_RSTD_1M_NUM_" & t).disabled)).ToArray())
    End Sub

    ' Tier 1's days supply, MRX_TIER_RSTD_1M_NUM_1, finds the rules of its template
    ' MRX_TIER_RSTD_1M_NUM@TIERNUM: the gap screen's rule that enables the tiers with gap coverage.
    <Fact>
    Public Sub ATierOneFieldLoadsTheRulesOfItsTierTemplate()
        OpenScreenSet("MRXSS000", "rxgap")
        Dim vars As New Collection
        vars.Add(New clsSuperVar With {.fieldname = "MRX_TIER_RSTD_1M_NUM", .fieldname_display = "MRX_TIER_RSTD_1M_NUM_1", .edittype = "7"}, "MRX_TIER_RSTD_1M_NUM_1")
        Dim rules As New PublicDeclares.RuleCollection
        ManageVars.Load_Dictionary_Rules_Medquest(rules, vars)
        Assert.True(rules.ContainsKey("MRX_ALT_GAP_COVG_TIER"))
    End Sub

    ' Packages > Copy Package on a VBID package screen: after both questions are answered (closing a
    ' question counts as Yes, as MsgBoxYN reads it), package 2 holds package 1's answers.
    <Fact>
    Public Sub CopyPackageCopiesOneVbidPackageIntoAnother()
        TheVbidPackageCountCreatesThePackages()
        Transaction.TransactionExecute(basPBPShare.VBIDDataConn, "UPDATE PBPB19_VBID SET PBP_B19A_REDUCT_PREREQ='Diabetes' WHERE QID='" & QID & "' AND PBP_VBID_GROUP_ID='1'")
        Dim fromPackage As New System.Windows.Forms.MenuItem("From Package #1")
        Dim toPackage As System.Windows.Forms.MenuItem = fromPackage.MenuItems.Add("To Package #2")
        Dim dialogs As List(Of String)
        Using entry As New frmdataentry
            ' The form stands on the package screen, as after FormDataEntry.
            PublicDeclares.de_public.currentform = entry
            PublicDeclares.ScreenControls = New PublicDeclares.ControlCollection
            PublicDeclares.startDataEntryflag = True
            basSilverPlatter.SilverLoadAllScreens(Nothing, Nothing, Nothing, False, "WKSHTB19", PublicDeclares.Screens)
            basSilverPlatter.LoadScreenCombo(entry.cmbgoto, "", False, "b19_a_b1_GROUP1")
            dialogs = ImportExportTests.Answered(Sub() entry.CopyVBIDPackage(toPackage, EventArgs.Empty))
        End Using
        Assert.Equal("Diabetes", Transaction.GetScalar("SELECT PBP_B19A_REDUCT_PREREQ FROM PBPB19_VBID WHERE QID='" & QID & "' AND PBP_VBID_GROUP_ID='2'", basPBPShare.VBIDDataConn))
        Assert.Equal("Package #1 successfully copied to Package #2", dialogs.Last())
    End Sub

    ' A SAVE rule "END-START" on two date-and-time fields (edit type 11) saves the hours between them.
    <Fact>
    Public Sub ASaveRuleGivesTheHoursBetweenTwoDateTimes()
        Dim vars As New Collection
        vars.Add(New clsSuperVar With {.fieldname = "START", .edittype = "11", .value = "2022-01-03 08:00:00"}, "START")
        vars.Add(New clsSuperVar With {.fieldname = "END", .edittype = "11", .value = "2022-01-03 20:00:00"}, "END")
        vars.Add(New clsSuperVar With {.fieldname = "HOURS", .edittype = "7", .length = "5"}, "HOURS")
        Assert.Equal("12", Inference.Save_Item("END-START", vars, "HOURS"))
    End Sub

    <Theory>
    <InlineData("(-1=-1)&(6>=3)", -1)>
    <InlineData("(-1=-1)&(2>=3)", 0)>
    <InlineData("(1=2)&(1=1)|(3=3)", -1)>
    <InlineData("(3=3)|(1=2)&(1=3)", -1)>
    <InlineData("((1=2)|(3=3))&(4<>4)", 0)>
    <InlineData("(010=10)", -1)>
    <InlineData("(9<10)", -1)>
    <InlineData("(abc=ABC)", -1)>
    <InlineData("(b>a)", -1)>
    Public Sub MathparserEvaluatesTheRuleExpressions(ByVal codeline As String, ByVal expected As Double)
        Dim result As Double = 99
        Assert.Equal(0S, Math32.mathparser(codeline, result))
        Assert.Equal(expected, result)
    End Sub

    <Fact>
    Public Sub MathparserRejectsTextThatDoesNotParse()
        Dim result As Double = 99
        Assert.Equal(1S, Math32.mathparser("(1=1", result))
        Assert.Equal(0.0, result)
    End Sub

    ' Copy Package whose screen reload fails (here the goto list is emptied): the error is
    ' shown, and the loader's flag is lowered again so that later edits are saved.
    <Fact>
    Public Sub AFailedReloadAfterCopyPackageLeavesEditsSaved()
        TheVbidPackageCountCreatesThePackages()
        Dim toPackage As System.Windows.Forms.MenuItem = New System.Windows.Forms.MenuItem("From Package #1").MenuItems.Add("To Package #2")
        Dim dialogs As List(Of String)
        Using entry As New frmdataentry
            PublicDeclares.de_public.currentform = entry
            PublicDeclares.startDataEntryflag = True
            basSilverPlatter.SilverLoadAllScreens(Nothing, Nothing, Nothing, False, "WKSHTB19", PublicDeclares.Screens)
            basSilverPlatter.LoadScreenCombo(entry.cmbgoto, "", False, "b19_a_b1_GROUP1")
            entry.cmbgoto.Items.Clear()
            PublicDeclares.startDataEntryflag = False
            dialogs = ImportExportTests.Answered(Sub() entry.CopyVBIDPackage(toPackage, EventArgs.Empty))
        End Using
        Assert.EndsWith("Error Copying VBID Package data", dialogs.Last())
        Assert.False(PublicDeclares.startDataEntryflag)
    End Sub

    ' Turning the VBID answer off while the packages cannot be read: the change is cancelled with
    ' a message, so no package goes without the question.
    <Fact>
    Public Sub AB19ChangeIsCancelledWhenThePackagesCannotBeChecked()
        TheVbidPackageCountCreatesThePackages()
        Transaction.TransactionExecute(basPBPShare.VBIDDataConn, "DROP TABLE PBPB19_4_VBID")
        Dim confirmed As Boolean = True
        Dim dialogs As List(Of String) = ImportExportTests.Answered(Sub() confirmed = ManageVars.ConfirmItem("", "2", "PBP_B19A_VBD_YN", PublicDeclares.ScreenVars, New PublicDeclares.ControlCollection, ""))
        Assert.False(confirmed)
        Assert.StartsWith("Cannot check the existing B19 packages", dialogs.Last())
    End Sub

    ' A screen whose dictionary query fails gives the loader's message and an empty screen.
    <Fact>
    Public Sub AScreenWhoseDictionaryCannotBeReadGivesTheMessage()
        OpenScreenSet("WKSHTA", "a1")
        PublicDeclares.publicData = New clsDataCache
        Transaction.TransactionExecute(basPBPShare.PBPDictConn, "DROP TABLE views")
        Dim dialogs As List(Of String) = ImportExportTests.Answered(Sub() ManageVars.Load_Dictionary_Variables(PublicDeclares.ScreenVars, "a1"))
        Assert.StartsWith("Cannot load dictionary variables", dialogs.Last())
        Assert.Equal(0, PublicDeclares.ScreenVars.Count)
    End Sub

End Class
