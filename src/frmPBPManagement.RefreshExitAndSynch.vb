Partial Public Class frmPBPManagement

    ''' <summary>
    ''' Reloads contracts, plans, the Section B categories and the standard bid flags with the
    ''' selection handlers held off, then sets the buttons.
    ''' </summary>
    Private Sub RefreshScreen()
        PerformingInitialLoad = True
        LoadContracts(CurrentContract)
        LoadPlans(CurrentContract, CurrentQID)
        LoadSectCatStatus(CurrentQID, CurrentServiceCategory)
        LoadStandardBidFlags(CurrentQID)
        PerformingInitialLoad = False
        ForceRefresh = False
        EnableDisableButtons()
        HideButtons()
    End Sub

    Friend Shared Function Get_Status_BCD(ByVal status_code As String) As String
        Select Case Trim(status_code)
            Case "1"
                Return "New"
            Case "2"
                Return "Incomplete"
            Case "3"
                Return "Completed"
            Case Else
                Return "N/A"
        End Select
    End Function

    ''' <summary>
    ''' A section shown as N/A, or completed under a standard bid, cannot be opened. Upload needs a
    ''' plan ready for upload.
    ''' </summary>
    Private Sub EnableDisableButtons()
        Dim hasPlan As Boolean = CurrentQID <> vbNullString
        CEditButton.Enabled = hasPlan And Not CEditButton.Text.EndsWith("N/A") And Not (CEditButton.Text.EndsWith("Completed") And CurrentStandBid_C_Flag = "1")
        DEditButton.Enabled = hasPlan And Not DEditButton.Text.EndsWith("N/A") And Not (DEditButton.Text.EndsWith("Completed") And CurrentStandBid_D_Flag = "1")
        RxEditButton.Enabled = hasPlan And Not RxEditButton.Text.EndsWith("N/A")
        UploadButton.Enabled = hasPlan AndAlso PlanDataGridView.CurrentRow IsNot Nothing AndAlso _
            PlanDataGridView.CurrentRow.Cells(5).Value & "" = "Plan Ready for Upload"
        enabledbuttonbackimage()
    End Sub

    Private Sub enabledbuttonbackimage()
        For Each locButton As Button In New Button() {CEditButton, DEditButton, RxEditButton, UploadButton}
            locButton.ForeColor = If(locButton.Enabled, Color.Black, Color.Gray)
        Next
    End Sub

    ''' <summary>
    ''' Logs the user out and saves the settings when the management screen closes.
    ''' </summary>
    Private Sub ExitPBP()
        SetLogIn(CurrentUser, False)
        CloseOpenAdapters()
        ' The automatic backup zips the three data files into the backup folder, as frmPaths does.
        If Trim(My.Settings.BackupPath) <> "" AndAlso IO.Directory.Exists(My.Settings.BackupPath) Then
            Dim strLogTimeExt As String = Replace(Replace(DateTime.Now.ToString, "/", "-"), ":", "-")
            Dim cFilesToZip As New Collection
            For Each dataFile As String In New String() {"PBP", "PBPPLANS", "VBID_PBP"}
                cFilesToZip.Add(New clsFilesToZip With {.FileName = QualifyPath(My.Settings.DataPath) & dataFile & Contract_Year & ".MDB", .FileDateTime = Now})
            Next
            ZipFiles(cFilesToZip, QualifyPath(My.Settings.BackupPath) & "PBP" & Contract_Year & "_" & strLogTimeExt & ".ZIP")
            DeleteOverFiveBackups()
        End If
        My.Settings.Save()
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExit.Click, ExitButton.Click
        Me.Close()
    End Sub

    Private Sub ExitButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitButton.MouseEnter
        ExitButton.ForeColor = Color.White
    End Sub

    Private Sub ExitButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitButton.MouseLeave
        ExitButton.ForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' Update Plan Information: the plan synch on BackgroundWorker1, refused while plans are open.
    ''' </summary>
    Private Sub mnuUpdatePlan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUpdatePlan.Click
        If AnyPlansAreInUse() Then
            FuOKMsgBox("Plan information cannot be updated while plans are in use.")
            Exit Sub
        End If
        StatusStrip1.Visible = True
        ToolStripProgressBar1.Visible = True
        BackgroundWorker1.RunWorkerAsync(New clsPlanSynchArgs With {.DoACRVal = True})
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        If TypeOf e.Argument Is clsPlanSynchArgs Then
            e.Result = SynchWithPBPPlans(CType(e.Argument, clsPlanSynchArgs), worker)
        ElseIf TypeOf e.Argument Is clsXMLReportArgs Then
            e.Result = GenerateXMLDataReport(CType(e.Argument, clsXMLReportArgs), worker, e)
        End If
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        If e.UserState IsNot Nothing Then ToolStripStatusLabel1.Text = e.UserState.ToString
        ToolStripProgressBar1.Value = Math.Min(Math.Max(e.ProgressPercentage, 0), 100)
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ToolStripProgressBar1.Visible = False
        ToolStripStatusLabel1.Text = "Ready"
        RefreshScreen()
        ' The PBP XML report hands back its message and the file's path.
        If e.Error Is Nothing AndAlso Not e.Cancelled AndAlso TypeOf e.Result Is Collection AndAlso e.Result.Count = 2 AndAlso TypeOf e.Result(1) Is String Then FuOKMsgBox(e.Result(1) & e.Result(2))
    End Sub

    ''' <summary>
    ''' Reopens each Section B category added to or dropped from a tiering list. Each pair holds the
    ''' saved list and the list before entry; categories are ";"-separated codes such as "14e6".
    ''' </summary>
    Private Sub TieringResetBCats(ByVal pairs As Object(,))
        Dim sections As New List(Of Integer)
        For pair As Integer = 0 To pairs.GetUpperBound(0)
            Dim newCats() As String = (pairs(pair, 0) & "").Split(";"c)
            Dim oldCats() As String = (pairs(pair, 1) & "").Split(";"c)
            For Each cat As String In newCats.Except(oldCats).Union(oldCats.Except(newCats))
                Dim section As Integer = Val(cat)
                If section >= 1 And section <= 20 And Not sections.Contains(section) Then sections.Add(section)
            Next
        Next
        For Each section As Integer In sections
            If GetScalar("SELECT status_b" & section & " FROM pbp WHERE qid = '" & Replace(CurrentQID, "'", "''") & "'", PBPDataConn) = "3" Then
                SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & Replace(CurrentQID, "'", "''") & "'", "status_b" & section, "2")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keeps the five newest PBP2022_*.ZIP backups in the backup folder and deletes the rest.
    ''' </summary>
    Public Shared Sub DeleteOverFiveBackups()
        Dim backups = New IO.DirectoryInfo(My.Settings.BackupPath).GetFiles("PBP" & Contract_Year & "_*.ZIP").OrderByDescending(Function(f) f.LastWriteTime)
        For Each oldBackup As IO.FileInfo In backups.Skip(5)
            oldBackup.Delete()
        Next
    End Sub

End Class
