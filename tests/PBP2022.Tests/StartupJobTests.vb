Imports System.ComponentModel
Imports System.Reflection
Imports ICSharpCode.SharpZipLib.Zip
Imports PBP2022

''' <summary>
''' Start-up through the module code beneath Sub Main: the plan update package, the Super User's
''' plan synch, the login check and the backups that Exit keeps.
''' </summary>
Public Class StartupJobTests

    Private Const Gold As String = "H1234001000"
    Private Const Silver As String = "H1234002000"

    ''' <summary>
    ''' A hand-made UPDATPBP2022 package becomes NEWPLANS2022.MDB; put in place of PBPPLANS2022.MDB,
    ''' as Main does, the Super User's synch adds both plans to PBP with their section statuses.
    ''' The import reads the package from the startup folder, which under the test host is the SDK's, and
    ''' fills NEWPLANS2022.MDB through a relative name that the OleDb stand-in takes from the test's own
    ''' folder: a link joins the two for the test.
    ''' </summary>
    <Fact>
    Public Sub PlanUpdatePackageIsImportedAndSynchronizedIntoPBP()
        Dim data As String = NewInstallation()
        Dim startup As String = Windows.Forms.Application.StartupPath & "/"
        Dim planCols As IEnumerable(Of String) = Transaction.OpenRecordset("SELECT * FROM pbpplans", basPBPShare.PBPPlansConn).Tables(0).Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)
        Dim package As New Dictionary(Of String, String) From {
            {"user.txt", "username\taccess\tcreationdate\tisinuse\nSUPERUSER1\tS\t2021-06-01\t\n"},
            {"pbpplans.txt", String.Join("\t", planCols) & "\n" & PlanLine(Gold, "Gold") & PlanLine(Silver, "Silver")},
            {"pbpregions.txt", "PBP_A_SQUISH_ID\tPBP_A_CONTRACT_NUMBER\tPBP_A_REGION_TYPE\tPBP_A_REGION_CODE\tPBP_A_REGION_NAME\tPBP_A_SERVICE_AREA\n" & Gold & "\tH1234\t1\t01\tOne\t1\n"},
            {"plan_areas.txt", "PBP_A_SQUISH_ID\tPBP_A_CONTRACT_NUMBER\tPBP_A_REGION_TYPE\tPBP_A_SERVICE_AREA\tPBP_A_STATE_CODE\tPBP_A_COUNTY_CODE\tPBP_A_COUNTY_NAME\tPBP_A_STATEWIDE_FLAG\n" & Gold & "\tH1234\t1\t1\t24\t24005\tBaltimore\t0\n"},
            {"medpartb_prem.txt", "Partb_Prem_Amt\n170.10\n"}}
        Try
            For Each entry In package
                File.WriteAllText(startup & entry.Key, entry.Value.Replace("\t", vbTab).Replace("\n", vbCrLf))
            Next
            File.Copy(Path.Combine(TestData.SourceFolder(), "Schema.ini"), startup & "Schema.ini", True)
            File.Copy(data & "/Empty.MDB", startup & "Empty.MDB", True)
            Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("ln", "-sf """ & startup & "NEWPLANS2022.MDB"" """ & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NEWPLANS2022.MDB") & """") With {.UseShellExecute = False}).WaitForExit()
            Assert.True(basMain.ImportHPMSPlanData())
            File.Copy(startup & "NEWPLANS2022.MDB", data & "/PBPPLANS2022.MDB", True)
        Finally
            For Each name As String In package.Keys.Concat({"Schema.ini", "Empty.MDB", "NEWPLANS2022.MDB"})
                File.Delete(startup & name)
            Next
            File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NEWPLANS2022.MDB"))
        End Try
        Assert.Equal("0", Value("SELECT PBP_A_PDSS_MODEL_FLAG FROM pbpplans WHERE PBP_A_SQUISH_ID='" & Silver & "'", basPBPShare.PBPPlansConn))

        Synch()
        Assert.Equal("SUPERUSER1 S", Value("SELECT username & ' ' & access FROM [user]", basPBPShare.PBPDataConn))
        Dim plans As DataTable = Transaction.OpenRecordset("SELECT qid, pbp_a_plan_name, status_a, status_b1, status_c FROM pbp ORDER BY qid", basPBPShare.PBPDataConn).Tables(0)
        Assert.Equal({Gold & " Gold 1", Silver & " Silver 1"}, plans.Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1) & " " & r(2)).ToArray())
        Assert.Equal("New", frmPBPManagement.Get_Status_BCD(plans.Rows(0)("status_b1") & ""))
        Assert.Equal("N/A", frmPBPManagement.Get_Status_BCD(plans.Rows(0)("status_c") & ""))
    End Sub

    ''' <summary>
    ''' A plan dropped from the plan list is deleted from PBP (and recorded), a changed one updated.
    ''' Plan type 48 needs no BPT, so the deletion asks nothing about spreadsheets.
    ''' </summary>
    <Fact>
    Public Sub SynchDeletesDroppedPlansAndUpdatesChangedOnes()
        NewInstallation()
        SynchBothThenDropSilver("48")
        Exec(basPBPShare.PBPPlansConn, "UPDATE pbpplans SET PBP_A_PLAN_NAME='New'")
        Synch()
        Assert.Equal(Gold & " New", Value("SELECT qid & ' ' & pbp_a_plan_name FROM pbp", basPBPShare.PBPDataConn))
        Assert.Equal("0", Value("SELECT count(*) FROM PBPB1 WHERE qid='" & Silver & "'", basPBPShare.PBPDataConn))
        Assert.Equal("H1234 002", Value("SELECT PBP_A_CONTRACT_NUMBER & ' ' & PBP_A_PLAN_IDENTIFIER FROM DELETED_PLANS", basPBPShare.PBPDataConn))
    End Sub

    ''' <summary>
    ''' A dropped plan of type 01 brings the question about its BPT spreadsheets; Yes (answered by a
    ''' timer) deletes the workbook under the name CreateBPT gives it.
    ''' </summary>
    <Fact>
    Public Sub YesDeletesTheBPTOfADroppedPlan()
        Dim folder As String = NewInstallation()
        Global.PBP2022.My.Settings.UploadPath = folder & "/"
        SynchBothThenDropSilver("01")
        File.WriteAllText(folder & "/" & Silver & "_MA.XLSM", "")
        Using TestData.Answerer(Of frmCustomMsgBox)(Sub(dialog) dialog.btnYes.PerformClick())
            Synch()
        End Using
        Assert.False(File.Exists(folder & "/" & Silver & "_MA.XLSM"))
    End Sub

    ''' <summary>
    ''' A plan whose name and then a plan-defining answer (employer group) change in the plan list is
    ''' updated and left free: a plan marked in use is passed over by every later synch.
    ''' </summary>
    <Fact>
    Public Sub SynchLeavesAPlanFreeAfterAPlanDefiningChange()
        NewInstallation()
        SynchBothThenDropSilver("48")
        Exec(basPBPShare.PBPPlansConn, "UPDATE pbpplans SET PBP_A_PLAN_NAME='New', PBP_A_EGHP_YN='1'")
        Synch()
        Assert.Equal(Gold & " New", Value("SELECT qid & ' ' & pbp_a_plan_name FROM pbp", basPBPShare.PBPDataConn))
        Assert.Equal("", Value("SELECT isinuse FROM pbp WHERE qid='" & Gold & "'", basPBPShare.PBPDataConn))
    End Sub

    ''' <summary>The Super User's synch adds Gold and Silver (named Old) of the plan type given; Silver is then dropped from the plan list.</summary>
    Private Sub SynchBothThenDropSilver(planType As String)
        Exec(basPBPShare.PBPPlansConn, "INSERT INTO [user](username,access) VALUES('SUPERUSER1','S')")
        For Each qid As String In {Gold, Silver}
            Exec(basPBPShare.PBPPlansConn, "INSERT INTO pbpplans(PBP_A_CONTRACT_NUMBER,PBP_A_PLAN_IDENTIFIER,PBP_A_SEGMENT_ID,PBP_A_SQUISH_ID,PBP_A_PLAN_NAME,PBP_A_PLAN_TYPE) VALUES('H1234','" & Mid(qid, 6, 3) & "','000','" & qid & "','Old','" & planType & "')")
        Next
        Synch()
        Exec(basPBPShare.PBPPlansConn, "DELETE FROM pbpplans WHERE PBP_A_SQUISH_ID='" & Silver & "'")
    End Sub

    ''' <summary>A plan update file that lists one plan twice cannot be read into the plan list: the update is refused, not accepted unasked.</summary>
    <Fact>
    Public Sub UpdateFileThatListsAPlanTwiceIsNotAccepted()
        Dim data As String = NewInstallation()
        Dim newPlans As String = data & "/NEWPLANS2022.MDB"
        File.Copy(data & "/PBPPLANS2022.MDB", newPlans)
        For n As Integer = 1 To 2
            Exec("Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & newPlans, "INSERT INTO pbpplans(PBP_A_CONTRACT_NUMBER,PBP_A_PLAN_IDENTIFIER,PBP_A_SEGMENT_ID,PBP_A_SQUISH_ID,PBP_A_PLAN_NAME,PBP_A_PLAN_TYPE) VALUES('H1234','001','000','" & Gold & "','Gold','01')")
        Next
        Assert.False(basMain.ConfirmUpload(newPlans, "UPDATPBP2022.ZIP", True))
    End Sub

    ''' <summary>Login marks the user in use; a second login of a user who is not the Super User is refused.</summary>
    <Fact>
    Public Sub LoginMarksTheUserInUseAndRefusesASecondLogin()
        NewInstallation()
        Exec(basPBPShare.PBPDataConn, "INSERT INTO [user](username,access) VALUES('ANALYST','U')")
        Dim level As String = Nothing, message As String = Nothing
        Assert.True(basUser.ValidateUserLogin("ANALYST", level, message))
        Assert.Equal("U *", Value("SELECT access & ' ' & isinuse FROM [user]", basPBPShare.PBPDataConn))
        Assert.False(basUser.ValidateUserLogin("ANALYST", level, message))
        Assert.Equal("User already logged in", message)
    End Sub

    ''' <summary>Exit logs the user out and zips the three data files into the backup folder, keeping the five newest.</summary>
    <Fact>
    Public Sub ExitWritesABackupAndKeepsTheFiveNewest()
        NewInstallation()
        Exec(basPBPShare.PBPDataConn, "INSERT INTO [user](username,access,isinuse) VALUES('SUPERUSER1','S','*')")
        basPBPShare.CurrentUser = "SUPERUSER1"
        Dim backups As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "pbpbackup_" & Guid.NewGuid().ToString("N"))).FullName
        Global.PBP2022.My.Settings.BackupPath = backups & "\"
        For n As Integer = 1 To 5
            File.WriteAllText(backups & "/PBP2022_old" & n & ".ZIP", "")
            File.SetLastWriteTime(backups & "/PBP2022_old" & n & ".ZIP", Now.AddDays(-n))
        Next
        Using management As New frmPBPManagement
            GetType(frmPBPManagement).GetMethod("ExitPBP", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(management, Nothing)
        End Using
        Dim kept As String() = Directory.GetFiles(backups).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
        Assert.Equal(5, kept.Length)
        Assert.DoesNotContain("PBP2022_old5.ZIP", kept)
        Using zip As New ZipFile(backups & "/" & kept.Single(Function(f) Not f.Contains("old")))
            Assert.Equal({"PBP2022.MDB", "PBPPLANS2022.MDB", "VBID_PBP2022.MDB"}, zip.Cast(Of ZipEntry).Select(Function(z) z.Name).OrderBy(Function(z) z).ToArray())
        End Using
        Assert.Equal("", Value("SELECT isinuse FROM [user]", basPBPShare.PBPDataConn) & "")
    End Sub

    ''' <summary>
    ''' The management screen remembers a contract that is gone (its plans deleted): the refresh
    ''' selects the one contract left and its plan, without an error box.
    ''' </summary>
    <Fact>
    Public Sub ManagementScreenFallsBackToTheFirstContractWhenTheRememberedOneIsGone()
        NewInstallation()
        Exec(basPBPShare.PBPDataConn, "INSERT INTO PBP(QID,PBP_A_CONTRACT_NUMBER,PBP_A_ORG_NAME,PBP_A_PLAN_IDENTIFIER,PBP_A_SEGMENT_ID,STATUS_A) VALUES('" & Gold & "','H1234','Org','001','000','1')")
        basPBPShare.gaSectBCatNames = Enumerable.Repeat("", 21).ToList()
        basMain.AccessOptions = New clsAccessibility()
        basPBPShare.CurrentContract = "H9999"
        basPBPShare.CurrentQID = "H9999001000"
        Dim dialogs As New List(Of String)
        Using closer As Windows.Forms.Timer = TestData.DialogCloser(dialogs), management As New frmPBPManagement
            closer.Start()
            GetType(frmPBPManagement).GetMethod("RefreshScreen", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(management, Nothing)
            Assert.True(dialogs.Count = 0, String.Join(vbLf, dialogs))
            Assert.Equal(0, management.cbContract.SelectedIndex)
        End Using
        Assert.Equal("H1234 " & Gold, basPBPShare.CurrentContract & " " & basPBPShare.CurrentQID)
    End Sub

    ''' <summary>A fresh data folder with the dictionary's variables and plan options loaded, as Main loads them.</summary>
    Private Shared Function NewInstallation() As String
        Dim folder As String = TestData.NewDataFolder()
        basPBPShare.CurrentUser = Nothing
        PublicDeclares.publicData = New clsDataCache
        LoadMasterPCFile()
        TestData.LoadPlanOptions()
        Return folder
    End Function

    Private Shared Function PlanLine(qid As String, name As String) As String
        Return String.Join("\t", {"H1234", Mid(qid, 6, 3), "000", qid, name, "01"}.Concat(Enumerable.Repeat("", 58)).Concat({"0"})) & "\n"
    End Function

    ''' <summary>The Super User's synch, as started with /nobpt: the BPT templates are not in the test host's folder.</summary>
    Private Shared Sub Synch()
        basMain.noBPT = True
        Try
            basPBPSynchToHPMS.SynchWithPBPPlans(New clsPlanSynchArgs With {.DoACRVal = True}, New BackgroundWorker With {.WorkerReportsProgress = True})
        Finally
            basMain.noBPT = False
        End Try
    End Sub

    ''' <summary>The first column of the first row; a test fails (without a message box) when there is none.</summary>
    Private Shared Function Value(sql As String, conn As String) As String
        Return Transaction.OpenRecordset(sql, conn).Tables(0).Rows(0)(0) & ""
    End Function

    Private Shared Sub Exec(conn As String, sql As String)
        Transaction.TransactionExecute(conn, sql)
    End Sub

End Class
