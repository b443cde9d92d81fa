''' <summary>
''' Lists users from GetPBPUsers, validates the chosen one, and either lets the program carry on or
''' first runs a plan synch on BackgroundWorker1. A synch starts at load when there are no users and
''' synch is enabled, and again at login for an "S" level user who has not had one yet. The flags
''' are shared across handlers. SynchInProgress blocks closing. Login_Clicked decides whether a
''' finished synch completes the login or just reloads the list. AlreadyDoneIt stops a second synch.
''' ContinuePBP decides whether closing ends the application.
''' </summary>
Public Class frmLogin
    ''' <summary>
    ''' Set True only just before a successful path disposes the form; while False, closing the form
    ''' ends the whole application.
    ''' </summary>
    Dim ContinuePBP As Boolean = False
    ''' <summary>
    ''' Set when a synch finishes before login was clicked, so a later "S" login skips a second
    ''' synch.
    ''' </summary>
    Dim AlreadyDoneIt As Boolean = False

    ''' <summary>
    ''' Lets the completion handler tell a synch started by logging in from one started at load.
    ''' </summary>
    Dim Login_Clicked As Boolean = False
    Dim SynchInProgress As Boolean = False

    Private Sub frmLogin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is refused while a synch runs; otherwise, unless a login succeeded, the
        ' application is terminated with End.
        If SynchInProgress Then
            e.Cancel = True
        ElseIf ContinuePBP = False Then
            End
        Else
            Me.Dispose()
        End If
    End Sub
    Private Sub frmLogin_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        GetGeneralHelpNew(Me.ParentForm, "Documents/logintothepbp.htm")
    End Sub

    Private Sub frmLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim locrecset As DataSet = Nothing
        locrecset = GetPBPUsers()
        ' With no user rows, the list stays empty; if synch is enabled, the login group is
        ' disabled until the synch completes and reloads users.
        If locrecset.Tables("BASE").Rows.Count > 0 Then
            LoadUsers(locrecset)
            locrecset.Dispose()
        Else
            locrecset.Dispose()
            If PlanSynchEnabled Then
                LoginGB.Enabled = False
                Dim locArgs As New clsPlanSynchArgs
                locArgs.DoACRVal = True
                StatusStrip1.Visible = True
                SynchInProgress = True
                BackgroundWorker1.RunWorkerAsync(locArgs)
                locArgs = Nothing
            End If
        End If
    End Sub

    Private Sub LogInButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LogInButton.Click

        ' Any failing statement below is skipped silently and execution continues with the next
        ' one.
        On Error Resume Next
        Dim locpwd As String = Nothing
        Login_Clicked = True

        If IsNothing(CBUsers.SelectedItem) OrElse CBUsers.SelectedItem.ToString = Nothing Then
            Share.MsgBox("Please select a user.")
            Exit Sub
        End If

        Dim locValid As Boolean = False
        ' A nonempty locpwd after a failed validation is shown as the failure message.
        locValid = ValidateUserLogin(CBUsers.SelectedItem.ToString, CurrentUserAccessLevel, locpwd)
        If locValid Then
            CurrentUser = Trim(CBUsers.SelectedItem.ToString)
            If PlanSynchEnabled Then
                ' Login_Clicked is already True here, so a successful synch completion disposes
                ' the form and finishes the login.
                If CurrentUserAccessLevel = "S" And AlreadyDoneIt = False Then
                    LogInButton.Enabled = False
                    Dim locArgs As New clsPlanSynchArgs
                    locArgs.DoACRVal = True
                    StatusStrip1.Visible = True
                    SynchInProgress = True
                    BackgroundWorker1.RunWorkerAsync(locArgs)
                    locArgs = Nothing
                Else
                    ContinuePBP = True
                    Me.Dispose()
                End If
            Else
                ContinuePBP = True
                Me.Dispose()
            End If
        Else
            If locpwd <> "" Then
                Share.MsgBox(locpwd)
            End If
        End If

    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        ' If SynchWithPBPPlans throws, CleanupDownload is skipped and the exception reaches
        ' RunWorkerCompleted as e.Error; e.Result is not read there.
        e.Result = SynchWithPBPPlans(CType(e.Argument, clsPlanSynchArgs), worker)
        CleanupDownload()

    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged

        If e.UserState Is Nothing Then
        Else
            ToolStripStatusLabel1.Text = e.UserState.ToString
        End If
        ' The percentage is assigned directly, so reported values must lie within the progress
        ' bar's range.
        ToolStripProgressBar1.Value = e.ProgressPercentage

    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted

        On Error Resume Next
        ' A cancelled run leaves the controls as they were, only clearing SynchInProgress below.
        If e.Cancelled Then
        ElseIf e.Error IsNot Nothing Then
            StatusStrip1.Visible = False
            LoginGB.Enabled = True
            LogInButton.Enabled = True
            Share.MsgBox(e.Error.Message)
        Else
            StatusStrip1.Visible = False
            Dim locrecset As DataSet = Nothing
            locrecset = GetPBPUsers()
            LoadUsers(locrecset)
            LoginGB.Enabled = True
            ' A synch started from login completes it; one started at load leaves the reloaded
            ' list for the user to choose from.
            If Login_Clicked Then
                ContinuePBP = True
                SynchInProgress = False
                Me.Dispose()
            Else
                AlreadyDoneIt = True
            End If
        End If
        ' Cleared on every outcome so the form can be closed again.
        SynchInProgress = False

    End Sub

    ''' <summary>
    ''' Rebuilds the combo from the "username" column of table "BASE".
    ''' </summary>
    Private Sub LoadUsers(ByRef locrecset As DataSet)

        Dim locintcounter As Integer
        CBUsers.Items.Clear()
        For locintcounter = 0 To locrecset.Tables("BASE").Rows.Count - 1
            CBUsers.Items.Add(locrecset.Tables("BASE").Rows(locintcounter).Item("username").ToString)
        Next
        ' LastUser is matched ignoring case and surrounding spaces; no match leaves nothing
        ' selected.
        If My.MySettings.Default.LastUser <> Nothing Then
            For locintcounter = 0 To CBUsers.Items.Count - 1
                If Trim(UCase(CBUsers.Items.Item(locintcounter).ToString)) = Trim(UCase(My.MySettings.Default.LastUser)) Then
                    CBUsers.SelectedIndex = locintcounter
                    Exit For
                End If
            Next
        Else
            ' On an empty list, index 0 would raise an error, which this suppresses.
            On Error Resume Next
            CBUsers.SelectedIndex = 0
        End If

    End Sub
    Private Sub LogInButton_KeyUp(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles LogInButton.KeyUp
        On Error Resume Next
        ' F3 on the login button flips PlanSynchEnabled, which decides whether the load and login
        ' paths run a synch.
        If e.KeyCode = Keys.F3 Then
            If PlanSynchEnabled = False Then
                PlanSynchEnabled = True
            Else
                PlanSynchEnabled = False
            End If
        End If

    End Sub
End Class
