Imports PBP2022
Imports System.Windows.Forms

''' <summary>
''' Exit (Validate) as data entry runs it: the section is loaded the way BeginScreenSetDataEntry
''' loads it, validated (PBPValidate / Validate_All_Items), its status saved (PBPValidate_CaseSaves)
''' and the plan status recomputed (SetPBPPlanCompletionStatus). A message box is closed and
''' recorded, so a test fails instead of hanging.
''' </summary>
Public Class ValidationTests
    Implements IDisposable

    Private Const QID As String = "H1234001000"
    Private Shared ReadOnly Sections As String() = {"WKSHTA", "WKSHTB1", "WKSHTB2", "WKSHTB3", "WKSHTB4", "WKSHTB5", "WKSHTB6", "WKSHTB7", "WKSHTB8", "WKSHTB9", "WKSHTB10", "WKSHTB11", "WKSHTB12", "WKSHTB13", "WKSHTB14", "WKSHTB15", "WKSHTB16", "WKSHTB17", "WKSHTB18", "WKSHTB19", "WKSHTB20", "WKSHTC", "SCNSETD", "MRXSS000"}
    Private ReadOnly Dialogs As New List(Of String)
    Private ReadOnly Closer As Timer = TestData.DialogCloser(Dialogs)

    Public Sub Dispose() Implements IDisposable.Dispose
        Closer.Dispose()
    End Sub

    ''' <summary>A fresh data folder with one PPO plan (type 04), with the rows a plan update gives a new plan.</summary>
    Private Sub NewPlan()
        Closer.Start()
        basMain.ShowErrors = True
        TestData.NewDataFolder()
        LoadMasterPCFile()
        TestData.LoadPlanOptions()
        Exec("INSERT INTO PBP(QID,PBP_A_CONTRACT_NUMBER,PBP_A_PLAN_IDENTIFIER,PBP_A_SEGMENT_ID,PBP_A_PLAN_TYPE,PBP_A_CONTRACT_PERIOD,STATUS_A) VALUES('" & QID & "','H1234','001','000','04','2022','1')")
        For Each r As DataRow In GetTableSchemaDataSet(basPBPShare.PBPDataConn).Rows
            Dim t As String = r("TABLE_NAME")
            If t Like "PBPB*" Or t = "PBPC" Or t = "PBPD" Or t = "PBPD_1" Or t = "PBPMRX" Or t = "PBPMRXSSM" Then Exec("INSERT INTO " & t & "(QID) VALUES('" & QID & "')")
        Next
    End Sub

    Private Sub Exec(sql As String)
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)
    End Sub

    Private Sub SetField(field As String, value As String)
        Exec("UPDATE " & MasterVarcollection(field).pcfile & " SET " & field & "='" & value & "' WHERE QID='" & QID & "'")
    End Sub

    Private Function PlanStatus(column As String) As String
        Return OpenRecordset("SELECT " & column & " FROM PBP WHERE QID='" & QID & "'", basPBPShare.PBPDataConn).Tables("BASE").Rows(0)(0) & ""
    End Function

    ''' <summary>Opens the section as BeginScreenSetDataEntry does (without its forms).</summary>
    Private Sub Open(screenset As String)
        publicData = New clsDataCache
        DataEntryOSBObject.Build_OSB_Collections()
        DataEntryOSBObject.Update_OSB_Collection(QID)
        de_public = New clsPublicDeclares With {.accessoptions = New clsAccessibility, .contract_id = "H1234", .plan_id = "001", .segment_id = "000",
            .public_de_screensetname = screenset, .public_de_qid = QID, .public_de_dataconn = basPBPShare.PBPDataConn, .public_de_vbidconn = basPBPShare.VBIDDataConn}
        ScreensetRecordSets = Nothing
        ScreenVars = New Collection
        Load_Screenset_Variables(ScreensetVars, screenset)
        If screenset = "SCNSETD" Or screenset = "WKSHTC" Or screenset = "WKSHTB19" Then Load_Screenset_Multiple_Variables(ScreensetVarsMultiple, screenset)
        If screenset = "MRXSS000" Then Load_Screenset_Multiple_Custom_Variables(ScreensetVarsMultiple, screenset)
        Load_One_To_One_PublicRecordsets(False, screenset)
        Dim prompt As String = Nothing, prev As String = Nothing
        SilverLoadAllScreens(Nothing, prompt, prev, False, screenset, Screens)
        If prev <> Nothing Then Load_One_To_Many_PublicRecordsets(prompt, prev)
    End Sub

    ''' <summary>The errors and warnings Exit (Validate) lists for the section (heading first).</summary>
    Private Function Validate(screenset As String) As List(Of String)
        Open(screenset)
        Dim errors As New Collection
        PBPValidate(QID, screenset, errors)
        Return errors.Cast(Of clserror).Select(Function(x) x.errorstring).ToList()
    End Function

    ''' <summary>Answers every required field with "2" (A: cost sharing continues; C: Medicare-covered out-of-network benefits, as a PPO must), then Exit (Validate): the status given.</summary>
    Private Function CompleteSection(screenset As String) As String
        Open(screenset)
        For Each sv As clsscreensetvars In ScreensetVars
            If Not sv.isoptional And MasterVarcollection.ContainsKey(sv.fieldname) Then SetField(sv.fieldname, "2")
        Next
        If screenset = "WKSHTA" Then SetField("PBP_A_CONTINUE_COSTSHARE_YN", "1")
        If screenset = "WKSHTC" Then SetField("PBP_C_OON_BENDESC_BENS", "11")
        Open(screenset)
        Return ExitValidate(screenset)
    End Function

    ''' <summary>Exit (Validate) on the open section, its status saved: the status given.</summary>
    Private Function ExitValidate(screenset As String) As String
        Dim status As String = "I"
        ValidateFire.Validate_All_Items(status, Nothing, Nothing)
        PBPValidate_CaseSaves(status, False, GetSection(screenset), "", "", "3", QID)
        Return status
    End Function

    <Theory>
    <MemberData(NameOf(SectionData))>
    Public Sub ExitValidateGivesIncompleteThenCompleted(screenset As String)
        NewPlan()
        Dim errors As List(Of String) = Validate(screenset)
        Assert.Contains("ERROR:  Response required.", errors)
        PBPValidate_CaseSaves(If(errors.Any(Function(x) x.StartsWith("ERROR")), "I", "C"), False, GetSection(screenset), "", "", "3", QID)
        Dim column As String = "STATUS_" & Replace(GetSection(screenset), "-", "")
        Assert.Equal("2", PlanStatus(column))

        Assert.Equal("C", CompleteSection(screenset))
        Assert.Equal("3", PlanStatus(column))
        Assert.True(Dialogs.Count = 0, String.Join(vbLf, Dialogs))
    End Sub

    Public Shared Function SectionData() As IEnumerable(Of Object())
        Return Sections.Select(Function(x) New Object() {x})
    End Function

    <Fact>
    Public Sub PlanIsReadyForUploadWhenEveryRequiredSectionIsComplete()
        NewPlan()
        CurrentPlanOptions = GetandLoad_PlanOptions(QID)
        Dim required As String() = Sections.Where(Function(x) x.StartsWith("WKSHTB") AndAlso CurrentPlanOptions("section_b" & Mid(x, 7)) <> 2 OrElse x = "WKSHTA" OrElse x = "SCNSETD" AndAlso CurrentPlanOptions("section_d") <> 2 OrElse x = "MRXSS000" AndAlso CurrentPlanOptions("section_rx") <> 2).ToArray()
        For Each ss As String In required
            SetPBPPlanCompletionStatus(QID, False)
            Assert.NotEqual("4", PlanStatus("STATUS_A"))
            Assert.Equal("C", CompleteSection(ss))
        Next
        SetPBPPlanCompletionStatus(QID, False)
        Assert.Equal("4", PlanStatus("STATUS_A"))
        Assert.True(Dialogs.Count = 0, String.Join(vbLf, Dialogs))
    End Sub

    <Fact>
    Public Sub ValidateBD6FlagsASectionBDeductibleUnderThePlanDeductible()
        NewPlan()
        SetField("PBP_B16A_DED_YN", "1")
        SetField("PBP_D_INN_DEDUCT_NM_YN", "2")
        Assert.DoesNotContain(Validate("SCNSETD"), Function(x) x.Contains("category-level deductible"))
        SetField("PBP_D_INN_DEDUCT_NM_YN", "1")
        Assert.Contains(Validate("SCNSETD"), Function(x) x.Contains("In-Network deductible") And x.Contains("B16a"))
        Assert.True(Dialogs.Count = 0, String.Join(vbLf, Dialogs))
    End Sub

    <Fact>
    Public Sub NonMedicareCategoryNeedsAMandatoryOrOptionalBenefitInSectionB()
        NewPlan()
        SetField("PBP_D_RICS_NMC_CATS_1", "13a;3;")
        SetField("PBP_B13A_BENDESC_AMO", "1")
        Dim errors As List(Of String) = Validate("SCNSETD")
        Assert.Contains(errors, Function(x) x.Contains("unless at least one Mandatory or Optional Benefit is offered in B13A"))
        Assert.Contains(errors, Function(x) x.Contains("unless at least one Mandatory or Optional Benefit is offered in B3"))
        SetField("PBP_B13A_BENDESC_AMO", "3")
        SetField("PBP_B3_BENDESC_AMO_PRS", "2")
        Assert.DoesNotContain(Validate("SCNSETD"), Function(x) x.Contains("Mandatory or Optional Benefit"))
        Assert.True(Dialogs.Count = 0, String.Join(vbLf, Dialogs))
    End Sub

    ''' <summary>
    ''' Section D answered screen by screen as data entry saves each answer, then Exit (Validate),
    ''' on the PPO plan with a B-5 deductible: B-5 under the in-network deductible (all
    ''' Medicare-covered categories) and a non-Medicare category that no Section B benefit offers
    ''' keep it Incomplete; with the categories apart it completes.
    ''' </summary>
    <Fact>
    Public Sub ExitValidateChecksTheDeductibleAndNonMedicareCategoriesEntered()
        NewPlan()
        SetField("PBP_B5_DED_YN", "1")
        Open("SCNSETD")
        Load_Dictionary_Variables(ScreenVars, "d1")
        DataEntryTests.Enter("PBP_D_ANN_DEDUCT_YN", "", "2")
        Load_Dictionary_Variables(ScreenVars, "d2")
        DataEntryTests.Enter("PBP_D_INN_DEDUCT_M_YN", "", "1")
        Load_Dictionary_Variables(ScreenVars, "d4")
        DataEntryTests.Enter("PBP_D_RICS_NMC_CATS_1", "13a;", "")
        Dim errors As New Collection
        PBPValidate(QID, "SCNSETD", errors)
        Assert.Contains(errors.Cast(Of clserror), Function(x) x.errorstring.Contains("plan-level In-Network deductible") And x.errorstring.Contains("B5:"))
        Assert.Contains(errors.Cast(Of clserror), Function(x) x.errorstring.Contains("Acupuncture category cannot be selected unless at least one Mandatory or Optional Benefit is offered in B13A"))
        Assert.Equal("I", ExitValidate("SCNSETD"))
        Assert.Equal("2", PlanStatus("STATUS_D"))

        Load_Dictionary_Variables(ScreenVars, "d2")
        DataEntryTests.Enter("PBP_D_INN_DEDUCT_M_YN", "", "2")
        DataEntryTests.Enter("PBP_D_INN_DEDUCT_M_CATS", "7a;9a;", "")
        Load_Dictionary_Variables(ScreenVars, "d4")
        DataEntryTests.Enter("PBP_D_RICS_NMC_CATS_1", "", "")
        Assert.Equal("C", ExitValidate("SCNSETD"))
        Assert.Equal("3", PlanStatus("STATUS_D"))
        ' The error list of the first Exit (Validate) is the only dialog: no VxBDx33 box.
        Assert.True(Dialogs.Count = 1 AndAlso Dialogs(0).StartsWith("Errors/Warnings"), String.Join(vbLf, Dialogs))
    End Sub

    ''' <summary>
    ''' Section Rx with three formulary tiers and gap coverage on tiers 1 and 2, every field its
    ''' tier screens ask answered for the tiers it has, Exit (Validate) on the pre-ICL tier screen
    ''' (which copies each tier's supplies to its gap tier): the tiers it does not have are disabled
    ''' on the all-tier screens, so it completes; with seven tiers, tier 7 is asked for.
    ''' </summary>
    <Fact>
    Public Sub ExitValidateAsksOnlyForTheRxTiersThePlanHas()
        NewPlan()
        Exec("UPDATE PBPMRX SET MRX_BENEFIT_TYPE='2', MRX_AE_CSTSHR_APPLY='2', MRX_FORMULARY_TIERS_NUM='3', MRX_ALT_GAP_COVG_YN='1', MRX_ALT_COV_LMT_YN='2', MRX_ALT_GAP_COVG_TIER='0110000', MRX_NOTES='None' WHERE QID='" & QID & "'")
        For Each row As String In {"1','1", "1','2", "1','3", "3','1", "3','2"}
            Exec("INSERT INTO PBPMRX_T(QID,MRX_TIER_BENEFIT_TYPE,MRX_TIER_TYPE_ID,MRX_TIER_ID) VALUES('" & QID & "','2','" & row & "')")
        Next
        Open("MRXSS000")
        For Each group As String In {"ACTEQ2", "BSCGAP"}
            For Each sv As clsscreensetvars In ScreensetVarsMultiple(group).multiplevariables
                If Not sv.isoptional Then Exec("UPDATE PBPMRX_T SET " & sv.fieldname & "='2' WHERE MRX_TIER_TYPE_ID='" & If(group = "ACTEQ2", 1, 3) & "' AND MRX_TIER_ID=" & sv.custom_tier_where)
            Next
        Next
        Open("MRXSS000")
        Dim table As String = Nothing, sql As String = Nothing
        SilverLoadAllScreens("rxae1__ACT_ICL", table, sql, False, "MRXSS000", Screens)
        Load_One_To_Many_PublicRecordsets(table, sql)
        de_public.public_screentitle = "Pre-ICL Location Supply, Copayment and Coinsurance"
        Assert.Equal("C", ExitValidate("MRXSS000"))
        Assert.Equal("3", PlanStatus("STATUS_RX"))

        Exec("UPDATE PBPMRX SET MRX_FORMULARY_TIERS_NUM='7' WHERE QID='" & QID & "'")
        For tier As Integer = 4 To 7
            Exec("INSERT INTO PBPMRX_T(QID,MRX_TIER_BENEFIT_TYPE,MRX_TIER_TYPE_ID,MRX_TIER_ID) VALUES('" & QID & "','2','1','" & tier & "')")
        Next
        Dim errors As New Collection
        Open("MRXSS000")
        PBPValidate(QID, "MRXSS000", errors)
        Assert.Contains(errors.Cast(Of clserror), Function(x) x.fieldname = "MRX_TIER_LOCAT_RSTD_7")
        Assert.True(Dialogs.Count = 0, String.Join(vbLf, Dialogs))
    End Sub

    <Fact>
    Public Sub ValidateB2AcceptsANonMedicareStayCoinsuranceUpTo100()
        NewPlan()
        SetField("PBP_A_BEN_COV", "1")
        SetField("PBP_B2_COINS_NMCS_PCT", "60")
        Assert.DoesNotContain(Validate("WKSHTB2"), Function(x) x.Contains("Stay coinsurance greater than 50%") Or x.Contains("between 0 and 100"))
        SetField("PBP_B2_COINS_NMCS_PCT", "101")
        Assert.Contains(Validate("WKSHTB2"), Function(x) x.Contains("Percentage must be between 0 and 100 inclusive."))
        Assert.True(Dialogs.Count = 0, String.Join(vbLf, Dialogs))
    End Sub

    <Fact>
    Public Sub ValidateB7FindsACategoryFirstInTheInNetworkOutOfNetworkList()
        NewPlan()
        SetField("PBP_A_NETWORK_FLAG", "3")
        Exec("UPDATE PBP SET STATUS_C='3' WHERE QID='" & QID & "'")
        SetField("PBP_C_OON_NMC_BENDESC_CATS", "7b;13a;")
        Exec("INSERT INTO PBPC_OON(QID,PBP_C_OON_OUTPT_GROUP_NUM_ID,PBP_C_OON_OUT_NMC_BENDESC_CATS) VALUES('" & QID & "','1','7b;')")
        SetField("PBP_B7B_BENDESC_YN", "1")
        SetField("PBP_B7B_BENDESC_AMO_RC", "2")
        Assert.DoesNotContain(Validate("WKSHTB7"), Function(x) x.Contains("must be offered for Health Care Prof Services"))
        SetField("PBP_C_OON_NMC_BENDESC_CATS", "13a;")
        Assert.Contains(Validate("WKSHTB7"), Function(x) x.Contains("must be offered for Health Care Prof Services"))
        Assert.True(Dialogs.Count = 0, String.Join(vbLf, Dialogs))
    End Sub

    <Fact>
    Public Sub ValidateRxChecksTheVbidDSDeductible()
        NewPlan()
        SetField("PBP_A_VBID_INDICATOR", "1")
        SetField("MRX_BENEFIT_TYPE", "1")
        SetField("MRX_VBD_DS_TIER_MOD_DED_AMT", "400")
        Assert.DoesNotContain(Validate("MRXSS000"), Function(x) x.Contains("DS VBID modified deductible"))
        SetField("MRX_VBD_DS_TIER_MOD_DED_AMT", "500")
        Assert.Contains(Validate("MRXSS000"), Function(x) x.Contains("DS VBID modified deductible"))
        Assert.True(Dialogs.Count = 0, String.Join(vbLf, Dialogs))
    End Sub

    ''' <summary>Section C's POS benefit changed from "2" and kept (Yes): Section D's combined and out-of-network deductible and maximum fields are cleared for this plan only.</summary>
    <Fact>
    Public Sub ChangingThePosBenefitClearsSectionDOutOfNetworkFieldsOfThisPlanOnly()
        NewPlan()
        Const OtherQID As String = "H1234002000"
        Exec("UPDATE PBP SET PBP_A_PLAN_TYPE='05' WHERE QID='" & QID & "'")
        Exec("INSERT INTO PBPD(QID) VALUES('" & OtherQID & "')")
        Exec("UPDATE PBPD SET PBP_D_COMB_DEDUCT_YN='1',PBP_D_OON_DEDUCT_M_YN='1'")
        SetField("PBP_C_POS_BENDESC_AMO", "1")
        Open("WKSHTC")
        de_public.Original_PBP_C_POS_BENDESC_AMO = "2"
        PBPValidate_CaseSaves("C", False, "C", "", "2", "3", QID)
        Dim d As DataTable = OpenRecordset("SELECT QID,PBP_D_COMB_DEDUCT_YN,PBP_D_OON_DEDUCT_M_YN FROM PBPD ORDER BY QID", basPBPShare.PBPDataConn).Tables("BASE")
        Assert.Equal({QID & "||", OtherQID & "|1|1"}, d.Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1) & "|" & r(2)).ToArray())
        Assert.DoesNotContain(Dialogs, Function(x) x.Contains("error"))
    End Sub

    ''' <summary>A B19B package's exempt category must also be an additional category, also when the additional list is empty.</summary>
    <Fact>
    Public Sub ValidateB19BReportsAnExemptCategoryThatIsNoAdditionalCategory()
        NewPlan()
        For Each cat As String In {"13a", "13b"}
            Transaction.TransactionExecute(basPBPShare.PBPDictConn, "INSERT INTO picklist_lookup(fieldname,category_id,nmc_display,custom_display) VALUES('PBP_B19B_ADD_NMC_BENDESC_CATS','" & cat & "',-1,'')")
        Next
        Transaction.TransactionExecute(basPBPShare.VBIDDataConn, "INSERT INTO PBPB19_4_VBID(QID,PBP_VBID_GROUP_ID,PBP_B19B_ADD_NMC_BENDESC_CATS,PBP_B19B_ADD_EXEMPT_NMC_CATS) VALUES('" & QID & "','1','13a;','13a;13b;')")
        Dim errors As List(Of String) = Validate("WKSHTB19")
        Assert.Contains(errors, Function(x) x.Contains("Package 1 - 13b: "))
        Assert.DoesNotContain(errors, Function(x) x.Contains("Package 1 - 13a: "))
        Transaction.TransactionExecute(basPBPShare.VBIDDataConn, "UPDATE PBPB19_4_VBID SET PBP_B19B_ADD_NMC_BENDESC_CATS=NULL")
        Assert.Contains(Validate("WKSHTB19"), Function(x) x.Contains("Package 1 - 13a: "))
        Assert.True(Dialogs.Count = 0, String.Join(vbLf, Dialogs))
    End Sub

    ''' <summary>
    ''' Clears the Section D packages as a change of the Section A enrollee type does
    ''' (Clear_wkd_Op_Benefits): packages given as "identifier|categories|other benefits"; gives
    ''' "identifier|categories" for each package left.
    ''' </summary>
    Private Function ClearPackages(ParamArray packages As String()) As String()
        For Each p As String In packages
            Dim f As String() = p.Split("|"c)
            Exec("INSERT INTO PBPD_OPT(QID,PBP_D_OPT_IDENTIFIER,PBP_D_OPT_SECB_CATS,PBP_D_OPT_OTHER_BENEFITS) VALUES('" & QID & "','" & f(0) & "','" & f(1) & "','" & f(2) & "')")
        Next
        Open("WKSHTA")
        DataEntryOSBObject.Clear_wkd_Op_Benefits(QID, "PARTABOPT")
        Dim d As DataTable = OpenRecordset("SELECT PBP_D_OPT_IDENTIFIER,PBP_D_OPT_SECB_CATS FROM PBPD_OPT WHERE QID='" & QID & "' ORDER BY PBP_D_OPT_IDENTIFIER", basPBPShare.PBPDataConn).Tables("BASE")
        Return d.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0) & "|" & r(1))).ToArray()
    End Function

    ''' <summary>
    ''' Each package loses just the categories Section B does not offer as optional, matched whole:
    ''' 13a, 13c and 14b go; 7b, 3-2, 17a and 14c, optional, stay (3-2 and 17a are not taken for
    ''' 2 and 7a).
    ''' </summary>
    <Fact>
    Public Sub ClearingOptionalPackagesRemovesTheCategoriesSectionBDoesNotOfferAsOptional()
        NewPlan()
        For Each field As String In {"PBP_B7B_BENDESC_AMO_RC", "PBP_B3_BENDESC_AMO_ICRS", "PBP_B17A_BENDESC_AMO_REX", "PBP_B14C_BENDESC_AMO_HEC"}
            SetField(field, "3")
        Next
        Assert.Equal({"001|7b;", "002|3-2;17a;", "003|14c;7b;"}, ClearPackages("001|7b;13a;|", "002|3-2;17a;|", "003|13c;14b;14c;7b;|"))
        Assert.DoesNotContain(Dialogs, Function(x) x.Contains("error"))
    End Sub

    ''' <summary>A package left with no categories is deleted, with a warning, unless it has step-up benefits.</summary>
    <Fact>
    Public Sub ClearingOptionalPackagesDeletesAPackageLeftEmpty()
        NewPlan()
        Assert.Equal({"002|"}, ClearPackages("001|13a;|", "002|13a;|16a;"))
        Assert.Contains(Dialogs, Function(x) x.Contains("One Section D Optional Supplemental Benefit Package was deleted"))
        Assert.DoesNotContain(Dialogs, Function(x) x.Contains("error"))
    End Sub

End Class
