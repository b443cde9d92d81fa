''' <summary>
''' Lets the user edit four saved preferences. On load, each check box shows its saved setting. OK
''' checks that the speech option can be used, then writes all four values back and saves them;
''' Cancel closes the form without saving. Clicking the speech check box also sets
''' AccessOptions.UsingSAPI at once, whether or not OK or Cancel follows.
''' </summary>
Public Class frmOptions

    Private Sub frmOptions_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        GetGeneralHelpNew(Me.ParentForm, "Documents/userpreferences.htm")
    End Sub

    Private Sub frmOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        chkSAPI.Checked = My.Settings.SAPI
        chkSBColor.Checked = My.Settings.SBColor
        chkNoSplash.Checked = My.Settings.NoSplash
        chkNoPBPManagementInstructions.Checked = My.Settings.NoPBPManagementInstructions

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' When speech is ticked, the code tries to create the SAPI voice object, and any failure
        ' leaves Voice as Nothing.
        If chkSAPI.Checked = True Then
            Try
                Voice = CreateObject("SAPI.SpVoice")
            Catch ex As Exception
                Voice = Nothing
            End Try
            If Voice Is Nothing = True Then
                Share.MsgBox("Voice SAPI is not installed")
                ' Unticking the box here makes the SAPI setting saved below False whenever no
                ' voice could be created.
                chkSAPI.Checked = False
            End If
        End If
        My.Settings.SAPI = chkSAPI.Checked
        My.Settings.SBColor = chkSBColor.Checked
        My.Settings.NoSplash = chkNoSplash.Checked
        My.Settings.NoPBPManagementInstructions = chkNoPBPManagementInstructions.Checked
        My.Settings.Save()
        Me.Dispose()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.Dispose()

    End Sub

    Private Sub chkSAPI_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSAPI.Click

        If chkSAPI.Checked = True Then
            AccessOptions.UsingSAPI = True
        Else
            AccessOptions.UsingSAPI = False
        End If

    End Sub

End Class
