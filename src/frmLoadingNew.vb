''' <summary>
''' Maximizes the form on each activation when DEWindowState is "MAX", and sets its top to zero.
''' </summary>
Public Class frmLoadingNew
    Private Sub frmLoadingNew_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Any other value leaves the form's state and position unchanged.
        If DEWindowState = "MAX" Then
            Me.WindowState = FormWindowState.Maximized
            Me.Top = 0
        Else
        End If
    End Sub
End Class
