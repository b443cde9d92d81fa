Imports PBP2022

''' <summary>
''' User Maintenance, Assign To and Reset Open Flag, through basUser and the plan table.
''' </summary>
Public Class MaintenanceTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from a new data folder. That
    ''' folder holds one Super User who is flagged in use ('*') and owns an open plan, plus a second
    ''' plan of the same contract with no owner and no open flag.
    ''' </summary>
    Public Sub New()
        TestData.NewDataFolder()
        ' ShowErrors is shared module state and ReportTests sets it to True, so each constructor
        ' sets the value it needs.
        basMain.ShowErrors = False
        ' The Super User is written to both the data file and the plans file because the rename
        ' test checks both.
        Exec(basPBPShare.PBPDataConn, "INSERT INTO [user](username,access,isinuse) VALUES('ADMIN','S','*')")
        Exec(basPBPShare.PBPPlansConn, "INSERT INTO [user](username,access) VALUES('ADMIN','S')")
        Exec(basPBPShare.PBPDataConn, "INSERT INTO PBP(QID,PBP_A_CONTRACT_NUMBER,ABSTRAID,ISINUSE) VALUES('H1234001000','H1234','ADMIN','*')")
        Exec(basPBPShare.PBPDataConn, "INSERT INTO PBP(QID,PBP_A_CONTRACT_NUMBER) VALUES('H1234002000','H1234')")
    End Sub

    Private Shared Sub Exec(conn As String, sql As String)
        Transaction.TransactionExecute(conn, sql)
    End Sub

    ''' <summary>
    ''' Reads the first column of the first row of the "BASE" table. The &amp; "" turns a null into
    ''' "", so a cleared flag compares equal to "". A query that returns no rows throws instead.
    ''' </summary>
    Private Shared Function Value(conn As String, sql As String) As String
        Return Transaction.OpenRecordset(sql, conn).Tables("BASE").Rows(0)(0) & ""
    End Function

    <Fact>
    Public Sub AddedUserExistsWhateverTheCaseAndIsDeletedWhenLoggedOut()
        ' The user is added in upper case and found in lower case, so the lookup ignores case.
        Assert.False(basUser.UserExists("JANE"))
        basUser.AddNewUser("JANE", "U")
        Assert.True(basUser.UserExists("jane"))
        Dim msg As String = Nothing
        ' The delete succeeds because the new user is neither logged in nor holding a plan. The
        ' reason for any refusal comes back through msg.
        Assert.True(basUser.DeleteUser("JANE", msg))
        Assert.False(basUser.UserExists("JANE"))
    End Sub

    <Fact>
    Public Sub DeleteIsRefusedWhileTheUserIsLoggedInOrHasAnOpenPlan()
        basUser.AddNewUser("JANE", "U")
        basUser.SetLogIn("JANE", True)
        Dim msg As String = Nothing
        ' A logged-in user is refused with a "logged in" reason.
        Assert.False(basUser.DeleteUser("JANE", msg))
        Assert.Contains("logged in", msg)
        ' ADMIN's own row is also flagged in use, yet the reason given is the open plan, so that
        ' check supplies the message in this case.
        Assert.False(basUser.DeleteUser("ADMIN", msg))
        Assert.Contains("plan opened", msg)
        Assert.True(basUser.UserExists("JANE"))
    End Sub

    <Fact>
    Public Sub ResetLogInStatusClearsTheUserAndTheUsersOpenPlans()
        ' One call clears the user's flag and the flag of each plan the user has open; here that
        ' is the one plan assigned to ADMIN.
        Assert.True(basUser.ResetLogInStatus("ADMIN"))
        Assert.Equal("", Value(basPBPShare.PBPDataConn, "SELECT isinuse FROM [user] WHERE username='ADMIN'"))
        Assert.Equal("", Value(basPBPShare.PBPDataConn, "SELECT isinuse FROM pbp WHERE qid='H1234001000'"))
    End Sub

    <Fact>
    Public Sub SuperUserChangeRenamesTheUserInBothFilesAndMovesTheAssignments()
        ' The rename must reach the data file's user row, which keeps access S, and the plans
        ' file's user row. It must also reach the plan's abstraid and the shared CurrentUser.
        basUser.UpdateSuperUser("ADMIN", "BOSS")
        Assert.Equal("S", Value(basPBPShare.PBPDataConn, "SELECT access FROM [user] WHERE username='BOSS'"))
        Assert.Equal("BOSS", Value(basPBPShare.PBPPlansConn, "SELECT username FROM [user] WHERE access='S'"))
        Assert.Equal("BOSS", Value(basPBPShare.PBPDataConn, "SELECT abstraid FROM pbp WHERE qid='H1234001000'"))
        Assert.Equal("BOSS", basPBPShare.CurrentUser)
    End Sub

    ''' <summary>The User Maintenance grid lets the Super User's name be edited (Save renames it), but not a saved user's.</summary>
    <Fact>
    Public Sub OnlyTheSuperUsersSavedNameCanBeEdited()
        Exec(basPBPShare.PBPDataConn, "INSERT INTO [user](username,access) VALUES('JSMITH','U')")
        Using form As New frmUserMaintenance
            form.Show()
            With form.dgvUsers
                .CurrentCell = .Rows.Cast(Of Windows.Forms.DataGridViewRow).Single(Function(r) r.Cells("UID").Value = "JSMITH").Cells("UID")
                ' BeginEdit returns False on the name cell of a saved ordinary user and True on
                ' the Super User's.
                Assert.False(.BeginEdit(True))
                .CurrentCell = .Rows.Cast(Of Windows.Forms.DataGridViewRow).Single(Function(r) r.Cells("UID").Value = "ADMIN").Cells("UID")
                Assert.True(.BeginEdit(True))
            End With
        End Using
    End Sub

    ''' <summary>Save refuses to rename the Super User to another user's name, which would leave two users of that name.</summary>
    <Fact>
    Public Sub SuperUserIsNotRenamedToAnExistingUsersName()
        Exec(basPBPShare.PBPDataConn, "INSERT INTO [user](username,access) VALUES('JSMITH','U')")
        ' The closer is started before Show, so a message box raised by Save is closed instead of
        ' blocking the test. Its recorded texts are not checked here.
        Using closer As Windows.Forms.Timer = TestData.DialogCloser(New List(Of String)), form As New frmUserMaintenance
            closer.Start()
            form.Show()
            With form.dgvUsers
                .CurrentCell = .Rows.Cast(Of Windows.Forms.DataGridViewRow).Single(Function(r) r.Cells("UID").Value = "ADMIN").Cells("UID")
                .BeginEdit(True)
                ' The name is typed in lower case against the stored upper-case name, so the
                ' duplicate check must ignore case.
                .EditingControl.Text = "jsmith"
                .EndEdit()
            End With
            form.btnSave.PerformClick()
        End Using
        ' The refusal shows in two ways: ADMIN still exists with access S, and JSMITH still has
        ' exactly one row.
        Assert.Equal("S", Value(basPBPShare.PBPDataConn, "SELECT access FROM [user] WHERE username='ADMIN'"))
        Assert.Equal("1", Value(basPBPShare.PBPDataConn, "SELECT COUNT(*) FROM [user] WHERE username='JSMITH'"))
    End Sub

    <Fact>
    Public Sub AssignIsRefusedForAnOpenPlanUntilItsOpenFlagIsReset()
        Dim cur As String = Nothing, msg As String = Nothing
        ' The free plan is assigned at once. The cur and msg arguments are passed by reference and
        ' refilled on each call.
        Assert.True(basUser.AssignPlanToUser("H1234002000", "JANE", cur, msg))
        Assert.Equal("JANE", Value(basPBPShare.PBPDataConn, "SELECT abstraid FROM pbp WHERE qid='H1234002000'"))
        ' The open plan is refused, and the message names the user who holds it open.
        Assert.False(basUser.AssignPlanToUser("H1234001000", "JANE", cur, msg))
        Assert.Equal("The plan is open (in use) by ADMIN.", msg)
        ' ResetPlanOpenFlag is called as a shared method, without showing the form. Clearing the
        ' flag is enough to let the same assignment succeed.
        frmPlanMaintenance.ResetPlanOpenFlag("H1234001000")
        Assert.Equal("", Value(basPBPShare.PBPDataConn, "SELECT isinuse FROM pbp WHERE qid='H1234001000'"))
        Assert.True(basUser.AssignPlanToUser("H1234001000", "JANE", cur, msg))
    End Sub

End Class
