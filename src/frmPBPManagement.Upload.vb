Partial Public Class frmPBPManagement

    ''' <summary>
    ''' Actions > Upload: validation and upload for the plans of the current contract.
    ''' </summary>
    Private Sub mnuUpload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUpload.Click
        Dim qids As New List(Of String)
        For Each row As DataGridViewRow In PlanDataGridView.Rows
            qids.Add(FormatQID(CurrentContract, row.Cells(0).Value & "", row.Cells(2).Value & ""))
        Next
        ShowUpload(qids)
    End Sub

    ''' <summary>
    ''' The Upload button: validation and upload for the current plan.
    ''' </summary>
    Private Sub UploadButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UploadButton.Click
        ShowUpload(New String() {CurrentQID})
    End Sub

    Private Sub ShowUpload(ByVal qids As IEnumerable(Of String))
        If Not qids.Any() Then Exit Sub
        Using upload As New frmUpload(qids)
            upload.ShowDialog(Me)
        End Using
        RefreshScreen()
    End Sub

End Class
