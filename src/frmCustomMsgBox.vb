Public Class frmCustomMsgBox
    ' 1 Yes, 2 Yes to All, 3 No, 4 No to All (FuCustomMsgBox callers in basBPT.CreateAndDelete.vb and
    ' basPBPSynchToHPMS.vb).
    Dim answer As Integer = 0

    Public Sub AskQuestion(ByVal msg As String, ByRef result As Integer)
        lblMessage.Text = msg
        Me.ShowDialog()
        result = answer
        Me.Dispose()
    End Sub

    Private Sub Answer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYes.Click, btnYesToAll.Click, btnNo.Click, btnNoToAll.Click
        answer = Array.IndexOf(New Button() {btnYes, btnYesToAll, btnNo, btnNoToAll}, sender) + 1
        Me.Close()
    End Sub
End Class
