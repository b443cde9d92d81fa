Partial Public Class frmPBPManagement

    ''' <summary>
    ''' Plan Maintenance, from the Actions menu or the toolbar: the contract's plans with their open
    ''' flags, then the screen shows any flag that was reset.
    ''' </summary>
    Private Sub mnuPlanStatus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPlanStatus.Click, PlanStatusToolStripButton1.Click
        Using locForm As New frmPlanMaintenance()
            locForm.ShowDialog()
        End Using
        RefreshScreen()
    End Sub

    ''' <summary>
    ''' User Maintenance changes the Super User's name and so CurrentUser; only the Super User may
    ''' open it.
    ''' </summary>
    Private Sub mnuUsers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUsers.Click, UserMaintenanceToolStripButton1.Click
        If CurrentUserAccessLevel <> "S" Then
            FuOKMsgBox("User Maintenance is available to the Super User only.")
            Exit Sub
        End If
        Using locForm As New frmUserMaintenance()
            locForm.ShowDialog()
        End Using
        ReEnable()
        RefreshScreen()
    End Sub

    Private Sub MaintenanceButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PlanStatusToolStripButton1.MouseEnter, UserMaintenanceToolStripButton1.MouseEnter
        CType(sender, Control).ForeColor = Color.White
    End Sub

    Private Sub MaintenanceButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PlanStatusToolStripButton1.MouseLeave, UserMaintenanceToolStripButton1.MouseLeave
        CType(sender, Control).ForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' Assign To...: lists the users under the pointer; the one clicked gets the selected plan.
    ''' Only the Super User assigns, as only the Super User may enter a plan assigned to another.
    ''' </summary>
    Private Sub ToolStripMenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click
        If CurrentUserAccessLevel <> "S" Then
            FuOKMsgBox("Only the Super User may assign plans.")
            Exit Sub
        End If
        Dim locUsers As New ContextMenuStrip
        For Each locRow As DataRow In GetPBPUsers().Tables("BASE").Rows
            locUsers.Items.Add(Trim(locRow("username") & ""), Nothing, AddressOf AssignToUser_Click)
        Next
        locUsers.Show(Cursor.Position)
    End Sub

    Private Sub AssignToUser_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim locCurrentUser As String = Nothing
        Dim locMsg As String = Nothing
        If Not AssignPlanToUser(CurrentQID, CType(sender, ToolStripItem).Text, locCurrentUser, locMsg) Then FuOKMsgBox(locMsg)
        RefreshScreen()
    End Sub

    ''' <summary>
    ''' Reset Open Flag: only the Super User, who alone may override an open plan.
    ''' </summary>
    Private Sub ToolStripMenuItem4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem4.Click
        If CurrentUserAccessLevel <> "S" Then
            FuOKMsgBox("Only the Super User may reset a plan's open flag.")
            Exit Sub
        End If
        If MsgBoxYN("Reset the open (in use) flag of plan " & CurrentQID & "?") = vbYes Then
            frmPlanMaintenance.ResetPlanOpenFlag(CurrentQID)
            RefreshScreen()
        End If
    End Sub

End Class
