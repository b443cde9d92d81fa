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
        PublicDeclares.publicData = New clsDataCache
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

    <Fact>
    Public Sub SectionAOpensOnItsScreensWithTheSavedValues()
        OpenScreenSet("WKSHTA", "a1")
        Assert.Equal({"A1", "A2"}, PublicDeclares.Screens.Cast(Of clsScreens).Select(Function(s) UCase(s.id)).ToArray())
        Assert.Equal("1", PublicDeclares.ScreenVars("PBP_A_CONTINUE_COSTSHARE_YN").value)
    End Sub

    <Fact>
    Public Sub AValueEnteredIsSavedIntoItsPlanTable()
        OpenScreenSet("WKSHTB5", "b5")
        SaveItemData.Save_Item_to_Collection("600", "", "PBP_B5_DED_AMT", PublicDeclares.ScreenVars)
        SaveData.Save_Item_To_Database("600", basPBPShare.PBPDataConn, "PBP_B5_DED_AMT", PublicDeclares.ScreenVars, Nothing, QID)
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

    <Fact>
    Public Sub AddPackageCreatesTheNextOptionalPackage()
        OpenScreenSet("SCNSETD", "d1")
        For i As Integer = 1 To 2
            basPBPgroups.Equation_Process_Group_Record(New System.Windows.Forms.ComboBox, "d1", QID, "PBP_D_OPT_SUP_ADD_LBL", PublicDeclares.ScreenVars, "SCNSETD")
        Next
        Assert.Equal("002", PublicDeclares.de_public.public_de_OPTID)
        Assert.Equal(2, CInt(Transaction.GetScalar("SELECT count(*) FROM PBPD_OPT WHERE QID='" & QID & "'", basPBPShare.PBPDataConn)))
        basSilverPlatter.SilverLoadAllScreens(Nothing, Nothing, Nothing, False, "SCNSETD", PublicDeclares.Screens)
        Assert.Contains(PublicDeclares.Screens.Cast(Of clsScreens), Function(s) s.id = "setd5a_GROUP2")
    End Sub

    <Fact>
    Public Sub TheVbidPackageCountCreatesThePackages()
        OpenScreenSet("WKSHTB19", "b19")
        SaveItemData.Save_Item_to_Collection("2", "", "PBP_B19A_REDUCT_PACKAGE_NUM", PublicDeclares.ScreenVars)
        SaveData.Save_Item_To_Database("2", basPBPShare.PBPDataConn, "PBP_B19A_REDUCT_PACKAGE_NUM", PublicDeclares.ScreenVars, Nothing, QID)
        basPBPgroups.Equation_Process_Group_Record(New System.Windows.Forms.ComboBox, "b19", QID, "PBP_B19A_REDUCT_PACKAGE_NUM", PublicDeclares.ScreenVars, "WKSHTB19")
        Assert.Equal(2, CInt(Transaction.GetScalar("SELECT count(*) FROM PBPB19_VBID WHERE QID='" & QID & "'", basPBPShare.VBIDDataConn)))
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

End Class
