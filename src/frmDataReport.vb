''' <summary>
''' Lets the user pick plans, sections, Section B categories and history events, then builds a data
''' or history report without blocking the form. Load ticks the current plan and every item in the
''' other lists. A report click needs at least one plan, disables both report buttons and hands
''' BackgroundWorker1 the report type plus a snapshot from GetReportArgs. The worker returns that
''' type with the report, and completion re-enables the buttons and renders HTML into a new viewer
''' window.
''' </summary>
Public Class frmDataReport
    ' The Data/History report selection: fills a clsDataReportArgs from the ticked plans, sections,
    ' Section B categories and history events, builds the report on BackgroundWorker1 and shows it
    ' in frmPBPReportViewer. The order of the items below is the order of the lists' items. Data and
    ' Notes apply to every ticked section alike: the report's screen filter only holds together
    ' when all sections ask for the same kind of fields.
    Private Shared ReadOnly SectionKeys() As String = {"SECT_A", "SECT_B", "SECT_C", "SECT_D", "SECT_RX"}
    Private Shared ReadOnly EventKeys() As String = {"IMPORT", "EXPORT", "UPDATE", "UPLOAD"}

    Private Sub frmDataReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim plans As DataSet = Transaction.OpenRecordset("SELECT qid FROM pbp ORDER BY qid", PBPDataConn, Nothing)
        For Each row As DataRow In plans.Tables("BASE").Rows
            ' Only the plan equal to CurrentQID starts ticked; appending "" turns a DBNull qid
            ' into an empty string.
            lstPlans.Items.Add(row("qid") & "", row("qid") & "" = CurrentQID)
        Next
        plans.Dispose()
        ' List index i-1 holds category i, which matches SelectedBSubCats index i-1 in
        ' GetReportArgs.
        For i As Integer = 1 To 20
            lstBCategories.Items.Add("B-" & i & " " & gaSectBCatNames(i), True)
        Next
        For i As Integer = 0 To lstSections.Items.Count - 1
            lstSections.SetItemChecked(i, True)
        Next
        For i As Integer = 0 To lstEvents.Items.Count - 1
            lstEvents.SetItemChecked(i, True)
        Next
    End Sub

    Friend Function GetReportArgs() As clsDataReportArgs
        Dim args As New clsDataReportArgs With {.SectsSelected = New Collection, .OptionsSelected = New Collection}
        args.prn_qids = lstPlans.CheckedItems.Cast(Of String).ToArray()
        For i As Integer = 0 To SectionKeys.Length - 1
            ' Each section adds two Boolean entries. For example, Section C ticked with only Notes
            ' checked gives SECT_C = False and SECT_C_NOTES = True.
            args.SectsSelected.Add(lstSections.GetItemChecked(i) And chkData.Checked, SectionKeys(i))
            args.SectsSelected.Add(lstSections.GetItemChecked(i) And chkNotes.Checked, SectionKeys(i) & "_NOTES")
        Next
        ' ReDim to 19 gives 20 slots, one per listed category.
        ReDim args.SelectedBSubCats(19)
        For i As Integer = 0 To 19
            args.SelectedBSubCats(i) = lstBCategories.GetItemChecked(i)
        Next
        For i As Integer = 0 To EventKeys.Length - 1
            args.OptionsSelected.Add(lstEvents.GetItemChecked(i), EventKeys(i))
        Next
        Return args
    End Function

    Private Sub btnReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDataReport.Click, btnHistoryReport.Click
        If lstPlans.CheckedItems.Count = 0 Then
            FuOKMsgBox("Please select at least one plan.")
            Exit Sub
        End If
        btnDataReport.Enabled = False
        btnHistoryReport.Enabled = False
        ' The arguments are read from the controls here, on the UI thread, so the worker never
        ' reads the lists itself.
        BackgroundWorker1.RunWorkerAsync(New Object() {If(sender Is btnHistoryReport, "HISTORY", "DATA"), GetReportArgs()})
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        ' Argument slot 0 is the report type and slot 1 the clsDataReportArgs built on the UI
        ' thread. The worker and e are passed along to the generator.
        Dim rptType As String = e.Argument(0)
        If rptType = "HISTORY" Then
            e.Result = New Object() {rptType, GeneratePBPHistoryReports(e.Argument(1), worker, e)}
        Else
            e.Result = New Object() {rptType, GeneratePBPDataReports(e.Argument(1), worker, e)}
        End If
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        If e.UserState IsNot Nothing Then lblStatus.Text = e.UserState.ToString
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' btnClose can close the form while the worker runs, and completion still fires
        ' afterwards, so controls are not touched once disposed.
        If IsDisposed Then Exit Sub
        btnDataReport.Enabled = True
        btnHistoryReport.Enabled = True
        lblStatus.Text = ""
        ' No viewer opens when the run was cancelled, raised an error or produced Nothing, but the
        ' buttons are already re-enabled.
        If e.Cancelled OrElse e.Error IsNot Nothing OrElse e.Result(1) Is Nothing Then Exit Sub
        Dim viewer As New frmPBPReportViewer
        viewer.pubRptType = e.Result(0)
        If viewer.pubRptType = "HISTORY" Then
            viewer.HTMLViewer.DocumentText = History_Report_to_HTML(e.Result(1))
        Else
            viewer.HTMLViewer.DocumentText = Data_Report_to_HTML(e.Result(1))
        End If
        viewer.Show()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' CancelAsync only sets a cancellation request; the work stops only if the running
        ' generator checks for it.
        If BackgroundWorker1.IsBusy Then BackgroundWorker1.CancelAsync()
        Me.Close()
    End Sub
End Class
