Public Class frmCustomMsgBox
    ' 1 Yes, 2 Yes to All, 3 No, 4 No to All (FuCustomMsgBox callers in basBPT.2.vb and
    ' basPBPSynchToHPMS.vb).
    Dim answer As Integer = 0

    Public Sub AskQuestion(ByVal msg As String, ByRef result As Integer)
        lblMessage.Text = msg
        Me.ShowDialog()
        result = answer
        Me.Dispose()
    End Sub

    Private Sub btnYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYes.Click
        answer = 1
        Me.Close()
    End Sub

    Private Sub btnYesToAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYesToAll.Click
        answer = 2
        Me.Close()
    End Sub

    Private Sub btnNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNo.Click
        answer = 3
        Me.Close()
    End Sub

    Private Sub btnNoToAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNoToAll.Click
        answer = 4
        Me.Close()
    End Sub
End Class
