Public Class frmUploadErrorList
    ' "UploadHPMS" (basBidUpload.UploadConfirm) asks whether the upload in HPMS succeeded; other
    ' modes only show the error list in rtbErrorList.
    Public locUploadStepFlag As String

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub frmUploadErrorList_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If locUploadStepFlag <> "UploadHPMS" Then Exit Sub
        ' UploadConfirmStr is written to pbp.uploaded and to the 'UPLD' history row.
        If rdbUploadTrue.Checked Then
            If Trim(txtUploadConfirm.Text) = "" Then
                MsgBox("Please enter the HPMS confirmation number.")
                e.Cancel = True
                Exit Sub
            End If
            UploadConfirmStr = Trim(txtUploadConfirm.Text)
        Else
            UploadConfirmStr = "Not uploaded yet"
        End If
    End Sub
End Class
