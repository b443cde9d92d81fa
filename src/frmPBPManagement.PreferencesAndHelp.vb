Partial Public Class frmPBPManagement

    ''' <summary>
    ''' Paths: a moved data folder sets ForceRefresh, and the screen then reloads from it.
    ''' </summary>
    Private Sub mnuPaths_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPaths.Click
        Using locForm As New frmPaths()
            locForm.ShowDialog()
        End Using
        ReEnable()
        If ForceRefresh Then RefreshScreen()
    End Sub

    ''' <summary>
    ''' Options: the 508 (speech) option hides the toolbar.
    ''' </summary>
    Private Sub mnuOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions.Click
        Using locForm As New frmOptions()
            locForm.ShowDialog()
        End Using
        ReEnable()
        HideButtons()
    End Sub

    Private Sub mnuContacts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuContacts.Click
        Using locForm As New frmContacts()
            locForm.ShowDialog()
        End Using
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Using locForm As New frmAbout()
            locForm.ShowDialog()
        End Using
    End Sub

    Private Sub mnuGeneralHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGeneralHelp.Click
        GetGeneralHelpNew(Me, "Documents/generalhelp.htm")
    End Sub

    Private Sub mnuGlossary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGlossary.Click
        GetGeneralHelpNew(Me, "Documents/glossary.htm")
    End Sub

    Private Sub mnuSBXwalk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSBXwalk.Click
        GetGeneralHelpNew(Me, "Documents/sbcrosswalk.htm")
    End Sub

    ''' <summary>
    ''' Under Mono a dialog that hides or disposes itself (frmPaths, frmOptions, frmUserMaintenance)
    ''' leaves this screen disabled.
    ''' </summary>
    Private Sub ReEnable()
        Enabled = False
        Enabled = True
    End Sub

    ''' <summary>
    ''' Mono raises no HelpRequested for F1, so the key is passed to it here.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If keyData = Keys.F1 Then
            OnHelpRequested(New HelpEventArgs(MousePosition))
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class