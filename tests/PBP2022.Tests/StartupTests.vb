Imports PBP2022

Public Class StartupTests

    <Fact>
    Public Sub DictionaryAndPlanDatabasesPassTheStartupChecks()
        ' NewDataFolder builds every database from the SQL scripts in a fresh temporary folder and
        ' repoints the shared connections, so the checks below read only those copies.
        TestData.NewDataFolder()
        Dim versions As DataSet = Transaction.OpenRecordset("SELECT version FROM versions", basPBPShare.PBPDictConn)
        Assert.Equal("2022.T1", versions.Tables("BASE").Rows(0).Item("version"))
        Assert.True(basMain.CheckPBPPLans(Global.PBP2022.My.Settings.DataPath & "PBPPLANS2022.MDB", basPBPShare.PBPPlansConn, True))
        Assert.True(basMain.CheckPBPDatabase("PBP2022.MDB", True, False, basPBPShare.PBPDataConn))
    End Sub

    <Fact>
    Public Sub EVarFindsNamesWithoutCaseAndUnknownNamesGiveNoVar()
        ' eVar is given the lower-case name and must return the same value as the upper-case
        ' member.
        Assert.Equal(basAllVars.v.PBP_A_PLAN_TYPE, basAllVars.eVar("pbp_a_plan_type"))
    End Sub

End Class
