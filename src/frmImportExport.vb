''' <summary>
''' Lets the user tick plans to export from the data folder, or plans to import from PBP2022IE_*.ZIP
''' packages in the import/export folder, and runs the chosen routine on BackgroundWorker1.
''' LoadPlans fills both checked lists when the form loads and again when the worker completes, so
''' the lists show the result of each run. RunAction gathers the QIDs of the ticked items, stores
''' the action in ieAction, disables the buttons and starts the worker with the QID list. DoWork
''' reads ieAction to choose ExportPlans or ImportPlans, ProgressChanged updates the status label
''' and progress bar, and RunWorkerCompleted turns the buttons back on.
''' </summary>
Public Class frmImportExport
    ' The routine BackgroundWorker1 runs: "EXPORT" or "IMPORT".
    Private ieAction As String

    Private Sub frmImportExport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadPlans()
    End Sub

    ''' <summary>
    ''' Lists the plans of the data folder, and the plans in each PBP2022IE_*.ZIP package of the
    ''' import/export folder (read from a copy unzipped into a temporary folder). Each item starts
    ''' with the 11-character QID.
    ''' </summary>
    Private Sub LoadPlans()
        ' This is only the start of the connection string; each package's unzipped pbp2022.mdb
        ' path is added to it below.
        Dim conn As String = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source="
        clbExport.Items.Clear()
        Using ds As DataSet = OpenRecordset("SELECT qid, pbp_a_plan_name FROM pbp ORDER BY qid", PBPDataConn)
            For Each dr As DataRow In ds.Tables("BASE").Rows
                clbExport.Items.Add(dr("qid") & "  " & dr("pbp_a_plan_name"))
            Next
        End Using
        lblImport.Text = "Plans in the import files of " & My.Settings.ImpExpPath & " (tick the plans to import)"
        clbImport.Items.Clear()
        For Each zipFile As String In IO.Directory.GetFiles(My.Settings.ImpExpPath)
            ' The test ignores case, so a file named "pbp2022ie_x.zip" is read, while a name that
            ' only contains PBP2022IE_ further in, or that does not end in .ZIP, is skipped.
            If InStr(UCase(IO.Path.GetFileName(zipFile)), "PBP2022IE_") <> 1 Or Not UCase(zipFile).EndsWith(".ZIP") Then Continue For
            ' A random name under the temp folder gives each package its own unzip folder, which
            ' is deleted once its plans are listed.
            Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
            UnzipFile(zipFile, folder)
            Using ds As DataSet = OpenRecordset("SELECT qid, pbp_a_plan_name FROM pbp ORDER BY qid", conn & QualifyPath(folder) & "pbp2022.mdb")
                For Each dr As DataRow In ds.Tables("BASE").Rows
                    clbImport.Items.Add(dr("qid") & "  " & dr("pbp_a_plan_name") & "  (" & IO.Path.GetFileName(zipFile) & ")")
                Next
            End Using
            IO.Directory.Delete(folder, True)
        Next
    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        RunAction("EXPORT", clbExport)
    End Sub

    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        RunAction("IMPORT", clbImport)
    End Sub

    ''' <summary>
    ''' Hands the QIDs of the ticked plans to ExportPlans or ImportPlans on BackgroundWorker1.
    ''' </summary>
    Private Sub RunAction(ByVal action As String, ByVal list As CheckedListBox)
        Dim qids As New List(Of String)
        For Each item As Object In list.CheckedItems
            ' Each item begins with the 11-character QID, so a plan ticked in two packages is
            ' passed to the worker only once.
            If Not qids.Contains(Mid(item.ToString, 1, 11)) Then qids.Add(Mid(item.ToString, 1, 11))
        Next
        If qids.Count = 0 Then
            Share.MsgBox("Tick at least one plan to " & LCase(action) & ".")
            Exit Sub
        End If
        ' This must be set before RunWorkerAsync, because DoWork reads it to choose the routine.
        ieAction = action
        ' The buttons stay off until RunWorkerCompleted, so no second run can start while the
        ' worker is busy.
        btnExport.Enabled = False
        btnImport.Enabled = False
        btnClose.Enabled = False
        BackgroundWorker1.RunWorkerAsync(qids)
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        If ieAction = "EXPORT" Then
            ExportPlans(CType(e.Argument, List(Of String)), worker, e)
        Else
            ImportPlans(CType(e.Argument, List(Of String)), worker, e)
        End If
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        If e.UserState IsNot Nothing Then lblStatus.Text = e.UserState.ToString
        ProgressBar1.Value = e.ProgressPercentage
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' The lists are filled again so that newly imported plans appear.
        LoadPlans()
        btnExport.Enabled = True
        btnImport.Enabled = True
        btnClose.Enabled = True
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
