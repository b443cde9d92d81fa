Partial Public Class frmPBPManagement

    ''' <summary>
    ''' Data/History Report, from the Reports menu or the toolbar: the selection form builds the
    ''' reports and opens each in the report viewer.
    ''' </summary>
    Private Sub mnuDataReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDataReport.Click, DataReportButton.Click
        Using locForm As New frmDataReport()
            locForm.ShowDialog()
        End Using
    End Sub

    Private Sub DataReportButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataReportButton.MouseEnter
        DataReportButton.ForeColor = Color.White
    End Sub

    Private Sub DataReportButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataReportButton.MouseLeave
        DataReportButton.ForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' PBP XML Report: writes the selected plan's report to the report folder on BackgroundWorker1;
    ''' the completion handler shows where it went.
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        If CurrentQID = vbNullString Then
            FuOKMsgBox("Please select a plan.")
            Exit Sub
        End If
        If BackgroundWorker1.IsBusy Then Exit Sub
        StatusStrip1.Visible = True
        ToolStripProgressBar1.Visible = True
        BackgroundWorker1.RunWorkerAsync(New clsXMLReportArgs With {.SelectedQID = CurrentQID})
    End Sub

    Private Sub mnuPatchHistoryReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPatchHistoryReport.Click
        RunPatchReport()
    End Sub

End Class
