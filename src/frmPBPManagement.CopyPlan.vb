Partial Public Class frmPBPManagement

    ''' <summary>
    ''' Copy Plan, from the Actions menu or the toolbar: the copy dialog, then the screen shows the
    ''' copied statuses.
    ''' </summary>
    Private Sub mnuCopyPlan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCopyPlan.Click, PlanCopyButton.Click
        Using locForm As New frmPlanCopy()
            locForm.ShowDialog()
        End Using
        RefreshScreen()
    End Sub

    Private Sub mnuCopyPlanPriorYear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCopyPlanPriorYear.Click
        Using locForm As New frmCopyPriorYear()
            locForm.ShowDialog()
        End Using
        RefreshScreen()
    End Sub

    Private Sub PlanCopyButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PlanCopyButton.MouseEnter
        PlanCopyButton.ForeColor = Color.White
    End Sub

    Private Sub PlanCopyButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PlanCopyButton.MouseLeave
        PlanCopyButton.ForeColor = Color.Black
    End Sub

End Class
