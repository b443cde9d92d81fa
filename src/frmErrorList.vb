Public Class frmErrorList
    ' frmPlanCopy.ValidCopy fills lstErrors and shows this list modally.
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
