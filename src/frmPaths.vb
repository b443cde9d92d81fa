''' <summary>
''' Form for viewing and changing the folders the application uses for its databases, backups, BPT
''' spreadsheets, reports and import/export files, all read from and saved to My.Settings. Load
''' fills the text boxes from the settings, each select button opens a folder browser through
''' PickFolder, and F3 on a select button clears its box. OK checks every entered path. When the
''' data folder changes, OK either adopts database files already in the new folder and then ends the
''' program, or backs up, zips and moves the three database files before saving all settings. Cancel
''' only lets the form close while the saved backup path is usable, signalling FormClosing through
''' DoNotClose.
''' </summary>
Public Class frmPaths
    Private Sub btnSelBackup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelBackup.Click
        PickFolder("BACKUP")

    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click


        ' Resetting the box throws away any unsaved edit, so the checks below test the saved
        ' backup setting rather than what the user typed.
        txtBackupPath.Text = My.MySettings.Default.BackupPath
        ' Load sets the "Close" caption when pubbackup_only was set; in that mode this logs the
        ' current user out and End stops the process at once, skipping the checks below.
        If UCase(btnCancel.Text) = "CLOSE" Then
            SetLogIn(CurrentUser, False)
            End
        End If
        ' In VB an empty string compares equal to Nothing, so a blank or all-space path takes the
        ' Else branch.
        If Trim(txtBackupPath.Text) <> Nothing Then
            If My.Computer.FileSystem.DirectoryExists(QualifyPath(Trim(txtBackupPath.Text))) = False Then
                MsgBox("The backup path does not exist.")
                ' FormClosing reads this flag and cancels the next close, so the form stays open
                ' until a valid backup path has been saved.
                DoNotClose = True
                Exit Sub
            Else
                If QualifyPath(Trim(txtBackupPath.Text)) = QualifyPath(Trim(My.MySettings.Default.DataPath)) Then
                    MsgBox("The backup path cannot be the same directory as the data path.")
                    DoNotClose = True
                    Exit Sub
                End If
            End If
        Else
            MsgBox("A backup path must be specified.")
            DoNotClose = True
            Exit Sub
        End If
        Me.Dispose()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Any runtime error jumps to errHandler; loggedOut tells the handler whether the user must
        ' be logged back in.
        On Error GoTo errHandler

        Dim mdbChk As Boolean = False
        Dim mdbChk2 As Boolean = False
        Dim mdbChk3 As Boolean = False
        Dim rebooted As Boolean = False
        Dim msg As String = Nothing
        Dim msg2 As String = Nothing
        Dim loggedOut As Boolean = False

        ' The culture-formatted current time has its "/" and ":" replaced by "-" so it can form
        ' part of the backup zip file name.
        Dim strLogTimeExt As String = Replace(Replace(DateTime.Now.ToString, "/", "-"), ":", "-")
        Dim dsUser As DataSet = Nothing
        Dim MDBList As String

        ' A blank data path is not an error: it keeps the saved DataPath, because the change block
        ' below runs only for a non-blank entry.
        If Trim(txtMDBPath.Text) <> Nothing Then
            If My.Computer.FileSystem.DirectoryExists(QualifyPath(Trim(txtMDBPath.Text))) = False Then
                MsgBox("The PBP data path does not exist.")
                Exit Sub
            End If

        End If


        If Trim(txtBackupPath.Text) <> Nothing Then
            If My.Computer.FileSystem.DirectoryExists(QualifyPath(Trim(txtBackupPath.Text))) = False Then
                MsgBox("The backup path does not exist.")
                Exit Sub
            Else
                ' Both sides are upper-cased, so "C:\Data" and "c:\data" count as the same folder.
                If UCase(QualifyPath(Trim(txtBackupPath.Text))) = UCase(QualifyPath(Trim(txtMDBPath.Text))) Then
                    MsgBox("The backup path cannot be the same directory as the data path.")
                    Exit Sub
                End If
            End If
        Else
            MsgBox("A backup path must be specified.")
            Exit Sub
        End If

        If Trim(txtBPTPath.Text) <> Nothing Then
            If My.Computer.FileSystem.DirectoryExists(QualifyPath(Trim(txtBPTPath.Text))) = False Then
                MsgBox("The BPT spreadsheets path does not exist.")
                Exit Sub
            End If
        End If


        If Trim(txtReportPath.Text) <> Nothing Then
            If My.Computer.FileSystem.DirectoryExists(QualifyPath(Trim(txtReportPath.Text))) = False Then
                MsgBox("The reports path does not exist.")
                Exit Sub
            End If

        End If

        If Trim(txtImpExpPath.Text) <> Nothing Then
            If My.Computer.FileSystem.DirectoryExists(QualifyPath(Trim(txtImpExpPath.Text))) = False Then
                MsgBox("The Import/Export path does not exist.")
                Exit Sub
            Else
                ' When the data box is blank, the saved DataPath is the folder that counts, so the
                ' import/export path is compared with that instead.
                If Trim(txtMDBPath.Text) <> Nothing Then
                    If UCase(QualifyPath(Trim(txtImpExpPath.Text))) = UCase(QualifyPath(Trim(txtMDBPath.Text))) Then
                        MsgBox("The import/export path cannot be the same directory as the data path.")
                        Exit Sub
                    End If
                Else
                    If UCase(QualifyPath(Trim(txtImpExpPath.Text))) = UCase(QualifyPath(My.MySettings.Default.DataPath)) Then
                        MsgBox("The import/export path cannot be the same directory as the data path.")
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' Migration runs only when a data path is entered and differs, ignoring case, from the
        ' saved one.
        If Trim(txtMDBPath.Text) <> Nothing AndAlso UCase(Trim(QualifyPath(My.MySettings.Default.DataPath))) <> UCase(Trim(QualifyPath(txtMDBPath.Text))) Then

            ' This finds other users marked in use. Quotes in CurrentUser are doubled, so a name
            ' such as O'Neil stays inside the SQL literal. OpenRecordset returns the rows in a
            ' table named "BASE".
            dsUser = OpenRecordset("SELECT * FROM [user] WHERE isinuse = '*'" & _
            " AND username <> '" & Replace(CurrentUser, "'", "''") & "'", PBPDataConn, Nothing)

            If dsUser.Tables("BASE").Rows.Count > 0 Then
                MsgBox("The database folder cannot be changed because other users are logged in to PBP.")
                Exit Sub
            End If
            ' MDBList is used only in the prompts below.
            MDBList = "PBP" & "2022.MDB, PBPPLANS" & "2022.MDB and VBID_PBP" & "2022.MDB"
            ' Each flag is True when its file is missing from the new folder. Together they give
            ' three cases: none missing (adopt the files), all missing (move them) and mixed
            ' (refuse).
            If My.Computer.FileSystem.FileExists(QualifyPath(txtMDBPath.Text) + "PBPPLANS" + "2022.MDB") = True Then
            Else
                mdbChk2 = True
            End If
            If My.Computer.FileSystem.FileExists(QualifyPath(txtMDBPath.Text) + "PBP" + "2022.MDB") = True Then
            Else
                mdbChk = True
            End If
            If My.Computer.FileSystem.FileExists(QualifyPath(txtMDBPath.Text) + "VBID_PBP" & "2022.MDB") = True Then
            Else
                mdbChk3 = True
            End If
            ' All three files already exist, so only the setting changes and no file is copied or
            ' moved. rebooted makes the method end the program after saving.
            If mdbChk = False And mdbChk2 = False And mdbChk3 = False Then
                If FuOKCancelMsgBox("The following files already exist in the new Network Configuration path=" + Trim(txtMDBPath.Text) + ":" & Chr(13) & Chr(10) & "     " + MDBList + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "PBP will now use these databases." + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "NOTE: Because PBP must re-validate these files, PBP will Exit when you click on OK to continue and it will be necessary to log in again." & Chr(13) + Chr(10) + Chr(13) + Chr(10) + "Continue?") = MsgBoxResult.Cancel Then
                    Exit Sub
                Else
                    My.MySettings.Default.DataPath = QualifyPath(Trim(txtMDBPath.Text))
                    rebooted = True
                End If
            Else
                If FuOKCancelMsgBox("The database folder has been changed." + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "Selecting OK will create a backup and move the databases: " + Chr(13) + Chr(10) + "    " + MDBList + Chr(13) + Chr(10) + Chr(13) + Chr(10) + " FROM the existing directory=" + Trim(My.MySettings.Default.DataPath) + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "TO the new directory=" + Trim(txtMDBPath.Text) + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "Select OK to continue or Cancel to abort this change. ") = vbOK Then
                    ' Only the all-missing case falls through the empty Then branch to the move;
                    ' any mix is reported and aborted.
                    If mdbChk = True And mdbChk2 = True And mdbChk3 = True Then
                    Else
                        'some of the mdbs exist but not others
                        msg2 = "The Network Configuration path cannot be changed because some - but not all - of the MDBs already exist in " + QualifyPath(Trim(txtMDBPath.Text)) + Chr(13) + Chr(10) + Chr(13) + Chr(10)
                        ' The report lists each file separately. For example, if only PBPPLANS is
                        ' missing, it says PBP found, PBPPLANS not found and VBID_PBP found.
                        If mdbChk = True Then
                            msg2 = msg2 + "PBP" + "2022.MDB was not found in " + QualifyPath(Trim(txtMDBPath.Text)) + Chr(13) + Chr(10)
                        Else
                            msg2 = msg2 + "PBP" + "2022.MDB was found in " + QualifyPath(Trim(txtMDBPath.Text)) + Chr(13) + Chr(10)
                        End If
                        If mdbChk2 = True Then
                            msg2 = msg2 + "PBPPLANS" + "2022.MDB was not found in " + QualifyPath(Trim(txtMDBPath.Text)) + Chr(13) + Chr(10)
                        Else
                            msg2 = msg2 + "PBPPLANS" + "2022.MDB was found in " + QualifyPath(Trim(txtMDBPath.Text)) + Chr(13) + Chr(10)
                        End If
                        If mdbChk3 = True Then
                            msg2 = msg2 + "VBID_PBP" & "2022.MDB was not found in " + QualifyPath(Trim(txtMDBPath.Text)) + Chr(13) + Chr(10)
                        Else
                            msg2 = msg2 + "VBID_PBP" & "2022.MDB was found in " + QualifyPath(Trim(txtMDBPath.Text)) + Chr(13) + Chr(10)
                        End If
                        MsgBox(msg2)
                        Exit Sub
                    End If
                    ' The user is logged out before any file is touched, and loggedOut lets
                    ' errHandler log them back in if a copy or zip fails.
                    SetLogIn(CurrentUser, False)
                    loggedOut = True
                    'backup current data
                    My.MySettings.Default.BackupPath = QualifyPath(Trim(txtBackupPath.Text))
                    If My.Computer.FileSystem.DirectoryExists(My.MySettings.Default.BackupPath) = True Then
                        If Trim(My.MySettings.Default.BackupPath) <> Nothing Then
                            ' The two-argument CopyFile throws if a file of that name is already
                            ' in the backup folder, which sends control to errHandler.
                            My.Computer.FileSystem.CopyFile(QualifyPath(My.MySettings.Default.DataPath) + "PBP" + "2022.MDB", QualifyPath(My.MySettings.Default.BackupPath) + "PBP" + "2022.MDB")
                            My.Computer.FileSystem.CopyFile(QualifyPath(My.MySettings.Default.DataPath) + "PBPPLANS" + "2022.MDB", QualifyPath(My.MySettings.Default.BackupPath) + "PBPPLANS" + "2022.MDB")
                            My.Computer.FileSystem.CopyFile(QualifyPath(My.MySettings.Default.DataPath) + "VBID_PBP" & "2022.MDB", QualifyPath(My.MySettings.Default.BackupPath) + "VBID_PBP" & "2022.MDB")

                            ' The Collection is keyed by full file name; a duplicate key would
                            ' throw, but the three names differ.
                            Dim cFilesToZip As Collection = Nothing
                            cFilesToZip = New Collection
                            Dim objFileToZip As New clsFilesToZip
                            With objFileToZip
                                .FileName = QualifyPath(My.MySettings.Default.BackupPath) + "PBP" + "2022.MDB"
                                .FileDateTime = Now
                            End With
                            cFilesToZip.Add(objFileToZip, objFileToZip.FileName)
                            objFileToZip = Nothing

                            objFileToZip = New clsFilesToZip
                            With objFileToZip
                                .FileName = QualifyPath(My.MySettings.Default.BackupPath) + "PBPPLANS" + "2022.MDB"
                                .FileDateTime = Now
                            End With
                            cFilesToZip.Add(objFileToZip, objFileToZip.FileName)
                            objFileToZip = Nothing

                            objFileToZip = New clsFilesToZip
                            With objFileToZip
                                .FileName = QualifyPath(My.MySettings.Default.BackupPath) + "VBID_PBP" & "2022.MDB"
                                .FileDateTime = Now
                            End With
                            cFilesToZip.Add(objFileToZip, objFileToZip.FileName)
                            objFileToZip = Nothing

                            ' The copies are zipped into PBP2022_<timestamp>.ZIP in the backup
                            ' folder, then the loose copies are deleted so only the zip remains.
                            ZipFiles(cFilesToZip, QualifyPath(My.MySettings.Default.BackupPath) + "PBP" + "2022" & "_" & strLogTimeExt & ".ZIP")

                            My.Computer.FileSystem.DeleteFile(QualifyPath(My.MySettings.Default.BackupPath) + "PBP" + "2022.MDB")
                            My.Computer.FileSystem.DeleteFile(QualifyPath(My.MySettings.Default.BackupPath) + "PBPPLANS" + "2022.MDB")
                            My.Computer.FileSystem.DeleteFile(QualifyPath(My.MySettings.Default.BackupPath) + "VBID_PBP" & "2022.MDB")

                            ' Pruning runs after the new zip exists, so the new zip is included in
                            ' what it sees.
                            frmPBPManagement.DeleteOverFiveBackups()
                        End If
                    End If

                    ' loggedOut is cleared before the moves, so a failure while moving does not
                    ' log the user back in.
                    loggedOut = False
                    ' The files move from the saved DataPath to the new folder. DataPath is
                    ' updated only after all three moves succeed, so a failed move leaves the
                    ' setting pointing at the old folder.
                    My.Computer.FileSystem.MoveFile(QualifyPath(My.MySettings.Default.DataPath) + "PBPPLANS" + "2022.MDB", QualifyPath(txtMDBPath.Text) + "PBPPLANS" + "2022.MDB")
                    My.Computer.FileSystem.MoveFile(QualifyPath(My.MySettings.Default.DataPath) + "PBP" + "2022.MDB", QualifyPath(txtMDBPath.Text) + "PBP" + "2022.MDB")
                    My.Computer.FileSystem.MoveFile(QualifyPath(My.MySettings.Default.DataPath) + "VBID_PBP" & "2022.MDB", QualifyPath(txtMDBPath.Text) + "VBID_PBP" & "2022.MDB")

                    My.MySettings.Default.DataPath = QualifyPath(Trim(txtMDBPath.Text))
                    ' Once DataPath points at the new folder, the connection variables are
                    ' rebuilt, the management form is flagged to refresh, and the login is
                    ' revalidated against the new database. Any text placed in msg is not shown
                    ' here.
                    SetDataConnVars()
                    frmPBPManagement.ForceRefresh = True
                    ValidateUserLogin(CurrentUser, CurrentUserAccessLevel, msg)

                Else
                    Exit Sub
                End If
            End If
            ' dsUser is assigned only inside this block, so it is disposed here.
            dsUser.Dispose()
        End If

        ' These three settings are always taken from the boxes, including when a box is blank.
        My.MySettings.Default.BackupPath = QualifyPath(Trim(txtBackupPath.Text))
        My.MySettings.Default.UploadPath = QualifyPath(Trim(txtBPTPath.Text))
        My.MySettings.Default.ImpExpPath = QualifyPath(Trim(txtImpExpPath.Text))
        ' When the report folder changes, the DTD is copied there from the startup folder unless
        ' the file is already present, and only then is the setting updated.
        If Trim(My.MySettings.Default.ReportPath) <> Trim(txtReportPath.Text) Then
            If My.Computer.FileSystem.FileExists(QualifyPath(txtReportPath.Text) + "PBPXMLDataReport.dtd") = True Then
            Else
                My.Computer.FileSystem.CopyFile(QualifyPath(Application.StartupPath) + "PBPXMLDataReport.dtd", QualifyPath(txtReportPath.Text) + "PBPXMLDataReport.dtd")
            End If
            My.MySettings.Default.ReportPath = QualifyPath(Trim(txtReportPath.Text))
        End If

        ' All setting changes above live only in memory until this single Save.
        My.MySettings.Default.Save()
        ' rebooted is set only in the adopt-existing-files case. End stops the program so the user
        ' must log in again, as the prompt warned.
        If rebooted = True Then
            SetLogIn(CurrentUser, False)
            End
        End If
        Me.Dispose()

        Exit Sub

errHandler:
        ' Login is restored only when the failure came after the logout and before the moves
        ' began.
        If loggedOut = True Then
            SetLogIn(CurrentUser, True)
        End If
        MsgBox(Err.Description)
    End Sub

    Private Sub btnSelBPT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelBPT.Click
        PickFolder("BPT")
    End Sub

    Private Sub btnSelReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelReports.Click
        PickFolder("REPORTS")
    End Sub

    Private Sub btnSelImpExp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelImpExp.Click
        PickFolder("IMP/EXP")
    End Sub

    ''' <summary>
    ''' The type key chooses both the dialog wording and which box to read and write. An unknown key
    ''' leaves fType Nothing and curPath empty, so the dialog still opens but its result is written
    ''' nowhere.
    ''' </summary>
    Private Sub PickFolder(ByVal locFolderType As String)
        On Error GoTo errHandler
        Dim FolderBrowserDialog1 As New FolderBrowserDialog
        Dim DiaResult As DialogResult
        Dim fType As String = Nothing
        Dim curPath As String = ""

        Select Case locFolderType
            Case "DB"
                fType = "PBP" & " databases"
                curPath = txtMDBPath.Text
            Case "BACKUP"
                fType = "backups"
                curPath = txtBackupPath.Text
            Case "BPT"
                fType = "BPTs"
                curPath = txtBPTPath.Text
            Case "REPORTS"
                fType = "reports"
                curPath = txtReportPath.Text
            Case "IMP/EXP"
                fType = "imports/exports"
                curPath = txtImpExpPath.Text
        End Select

        With FolderBrowserDialog1
            .Description = "Select the directory to be used for " & fType & "."
            ' The dialog starts at My Computer when the box is empty or names a missing folder;
            ' otherwise the existing folder is preselected.
            If curPath = "" Then
                .RootFolder = Environment.SpecialFolder.MyComputer
            Else
                If My.Computer.FileSystem.DirectoryExists(QualifyPath(curPath)) = True Then
                    .SelectedPath = QualifyPath(curPath)
                Else
                    .RootFolder = Environment.SpecialFolder.MyComputer
                End If
            End If

        End With
        DiaResult = FolderBrowserDialog1.ShowDialog

        ' The box changes only when the user presses OK; cancelling the dialog leaves it as it
        ' was.
        If DiaResult = Windows.Forms.DialogResult.OK Then
            Select Case locFolderType
                Case "DB"
                    txtMDBPath.Text = FolderBrowserDialog1.SelectedPath.ToString
                Case "BACKUP"
                    txtBackupPath.Text = FolderBrowserDialog1.SelectedPath.ToString
                Case "BPT"
                    txtBPTPath.Text = FolderBrowserDialog1.SelectedPath.ToString
                Case "REPORTS"
                    txtReportPath.Text = FolderBrowserDialog1.SelectedPath.ToString
                Case "IMP/EXP"
                    txtImpExpPath.Text = FolderBrowserDialog1.SelectedPath.ToString
            End Select

        End If
        FolderBrowserDialog1 = Nothing

        Exit Sub

errHandler:
        MsgBox(Err.Description)

    End Sub


    Private Sub frmPaths_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The flag works once: it cancels a single close and is reset, so a later close goes
        ' through unless Cancel sets it again.
        If DoNotClose = True Then
            e.Cancel = True
            DoNotClose = False
        End If
    End Sub

    Private Sub frmPaths_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        GetGeneralHelpNew(Me.ParentForm, "Documents/step1selectpathsmenuoption.htm")
    End Sub

    Private Sub frmPaths_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtMDBPath.Text = My.MySettings.Default.DataPath
        txtBackupPath.Text = My.MySettings.Default.BackupPath
        txtBPTPath.Text = My.MySettings.Default.UploadPath
        txtReportPath.Text = My.MySettings.Default.ReportPath
        txtImpExpPath.Text = My.MySettings.Default.ImpExpPath

        ' pubbackup_only is used up and reset here, so the next opening is normal unless the
        ' caller sets it again. In this mode the data folder cannot be chosen and Cancel becomes
        ' Close, which ends the program.
        If pubbackup_only = True Then
            btnSelDB.Enabled = False
            btnCancel.Text = "Close"
            pubbackup_only = False
        End If

        ' Each select button's accessible name joins its group box caption, label text and button
        ' caption, so screen readers announce which folder the button sets.
        btnSelDB.AccessibleName = gbPBPData.Text + " " + lblPBPData.Text + " " + btnSelDB.Text
        btnSelBackup.AccessibleName = gbBackups.Text + " " + lblBackup1.Text + " " + lblBackup2.Text + " " + btnSelBackup.Text
        btnSelBPT.AccessibleName = gbBPT.Text + " " + lblBPT.Text + " " + btnSelBPT.Text
        btnSelReports.AccessibleName = gbReports.Text + " " + lblReports.Text + " " + btnSelReports.Text
        btnSelImpExp.AccessibleName = gbImportExport.Text + " " + lblImpExp.Text + " " + btnSelImpExp.Text

        ' Only access level "S" may change the data and BPT folders; for any other level those
        ' group boxes are disabled.
        If CurrentUserAccessLevel <> "S" Then
            gbPBPData.Enabled = False
            gbBPT.Enabled = False
        Else
            gbPBPData.Enabled = True
            gbBPT.Enabled = True
        End If

    End Sub

    Private Sub btnSelDB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelDB.Click
        ' The data folder cannot be chosen while AnyPlansAreInUse returns True.
        If AnyPlansAreInUse() = True Then
            MsgBox("The location of the PBP files cannot be changed while one or more plans are open for data entry.")
        Else
            PickFolder("DB")
        End If

    End Sub

    Private Sub btnSelDB_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnSelDB.KeyUp
        ' F3 clears the path. For the data path a blank box means keep the current folder on OK; a
        ' blank backup path is rejected by OK.
        If e.KeyValue = Keys.F3 Then
            txtMDBPath.Text = Nothing
        End If
    End Sub

    Private Sub btnSelBPT_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnSelBPT.KeyUp
        If e.KeyValue = Keys.F3 Then
            txtBPTPath.Text = Nothing
        End If
    End Sub

    Private Sub btnSelBackup_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnSelBackup.KeyUp
        If e.KeyValue = Keys.F3 Then
            txtBackupPath.Text = Nothing
        End If
    End Sub

    Private Sub btnSelImpExp_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnSelImpExp.KeyUp
        If e.KeyValue = Keys.F3 Then
            txtImpExpPath.Text = Nothing
        End If
    End Sub

    Private Sub btnSelReports_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnSelReports.KeyUp
        If e.KeyValue = Keys.F3 Then
            txtReportPath.Text = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Set by Cancel when the saved backup path is unusable and used up by FormClosing.
    ''' </summary>
    Dim DoNotClose As Boolean = False
    ''' <summary>
    ''' Set from outside before the form loads to open it in backup-only mode.
    ''' </summary>
    Public pubbackup_only As Boolean
End Class
