''' <summary>
''' Shows an About dialog of system information. On load it fills labels from a configuration
''' object, application settings and a single-value database query, and keeps the build number
''' hidden until Shift is pressed. It also joins all visible text into one spoken string that
''' becomes the OK button's accessible name. Clicking the start-page label tests that URL over AGNS
''' first, then the VPN URL from settings, reporting progress in Label1 and opening a browser form
''' on the first success.
''' </summary>
Public Class frmAbout
    Dim locstr As String
    ''' <summary>
    ''' Starts False, so only the Shift handler in btnOK_KeyUp can reveal the build-number labels.
    ''' </summary>
    Private showDevBuildNumber As Boolean = False

    Private Sub frmAbout_HelpRequested(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        GetGeneralHelpNew(Me.ParentForm, "Documents/accesssysteminformation.htm")
    End Sub

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim PBPConfig As clsPBPConfig = Nothing
        ' GetPBPConfig fills PBPConfig by reference, and the label assignments below read it, so
        ' this call must come first.
        GetPBPConfig(PBPConfig)
        lblHPMSStartPageValue.Text = My.Settings.ACRP02URL
        lblPBPDictDateValue.Text = PBPConfig.VersionDate
        lblPBPPlansDateValue.Text = PBPConfig.PlansDate
        lblPBPVersionDateValue.Text = Get_Single_value("SELECT PBPSW_DATE FROM VERSIONS", PBPDictConn)
        lblPBPVersionIDValue.Text = PBPConfig.VersionID
        lblBuildNumberValue.Text = PBPConfig.BuildNumber

        ' The value is assigned before hiding, so a later Shift press shows a label that is
        ' already filled.
        If Not showDevBuildNumber Then
            lblBuildNumber.Hide()
            lblBuildNumberValue.Hide()
        End If
        PBPConfig = Nothing

        '5/7/2012 64068
        locstr = "About window information: "
        ' Letters are spaced out ("HPMS" becomes "H P M S") so a screen reader spells them rather
        ' than reading a word. The finished text is read when focus reaches the OK button.
        locstr = locstr & Replace(gbHPMSLink.Text, "HPMS", "H P M S") & " "
        locstr = locstr & Replace(lblHPMSStartPage.Text, "HPMS", "H P M S") & ". "
        locstr = locstr + My.Settings.ACRP02URL
        locstr = locstr & gbPBPSysInfo.Text & "  "
        locstr = locstr & Replace(lblPBPVersionID.Text, "ID", "I D") & " " & lblPBPVersionIDValue.Text & ". "
        ' Unlike the lines around it, this label and its value are joined with no space between
        ' them.
        locstr = locstr & lblPBPVersionDate.Text & lblPBPVersionDateValue.Text & ". "
        locstr = locstr & lblPBPDictDate.Text & " " & lblPBPDictDateValue.Text & ". "
        locstr = locstr & lblPBPPlansDate.Text & " " & lblPBPPlansDateValue.Text & ". "
        locstr = locstr & gbOMB.Text & " "
        locstr = locstr & Replace(lblOMB.Text, " TALDAREN,", " C M S,") & ". "
        locstr = locstr & btnOK.Text & " Button"
        locstr = locstr & ". press space bar to close window"
        btnOK.AccessibleName = locstr

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub btnOK_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnOK.KeyUp
        'to prevent zoom in and out when function zoom keys are pressed
        On Error GoTo L0
        If e.KeyCode = Keys.F3 Then
            Exit Sub
        ElseIf e.KeyCode = Keys.F2 Then
            Exit Sub
        ElseIf e.KeyCode = Keys.ShiftKey Then
            lblBuildNumber.Show()
            lblBuildNumberValue.Show()
        End If
        Exit Sub
L0:
        Resume Next
    End Sub

    Private Sub lblHPMSStartPageValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblHPMSStartPageValue.Click
        Dim msg As String = ""
        Dim frm As frmWebBrowser
        Label1.Text = "Attempting to establish connection via AGNS...please wait"
        ' Refresh and DoEvents paint the status text before the connection test blocks the UI
        ' thread.
        Me.Refresh()
        Application.DoEvents()
        If TestURLConnection(lblHPMSStartPageValue.Text, "https", msg) Then
            frm = New frmWebBrowser
            Label1.Text = "Connection via AGNS established"
            Application.DoEvents()
            frm.ShowWebPage(lblHPMSStartPageValue.Text)
            frm = Nothing
        Else
            Label1.Text = "Could not establish AGNS connection..." & msg
            Me.Refresh()
            Pause(3000)
            Label1.Text = "Attempting to establish connection via VPN...please wait"
            Me.Refresh()
            Application.DoEvents()
            ' The fallback uses the VPN URL from settings and is tested with "http" rather than
            ' "https".
            If TestURLConnection(My.Settings.VPNURL, "http", msg) Then
                frm = New frmWebBrowser
                Label1.Text = "Connection via VPN established"
                Me.Refresh()
                Application.DoEvents()
                frm.ShowWebPage(My.Settings.VPNURL)
                frm = Nothing
            Else
                Label1.Text = "Could not establish VPN connection..." & msg
                Me.Refresh()
                Pause(3000)
                FuOKMsgBox("A connection could not be established via AGNS or via the VPN.  Please contact your system administrator.")
            End If
        End If

        ' The status text is cleared on every path once the attempts finish.
        Label1.Text = ""
        Me.Refresh()
    End Sub

    Private Sub Pause(ByVal Milliseconds As Integer)
        ' Pause(3000) started at 10:00:00.000 loops until Now passes 10:00:03.000. Each pass calls
        ' DoEvents, so the form repaints and can handle clicks during the wait.
        Dim TargetTime As Date = Now.AddMilliseconds(Milliseconds)
        Do While (TargetTime > Now())
            Application.DoEvents()
        Loop
    End Sub

    Private Function ZeroDateFormat(ByVal sDate As String) As String
        On Error GoTo L0
        ' A string CDate can parse is returned zero-padded as MM/dd/yyyy. If parsing fails,
        ' control jumps to L0 and the input comes back unchanged.
        Return Format(CDate(sDate), "MM/dd/yyyy")
L0:
        Return sDate
    End Function

End Class
