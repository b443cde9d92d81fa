Public Class frmWebBrowser
    ' frmAbout opens the HPMS start page (or the VPN address) here.
    Public Sub ShowWebPage(ByVal url As String)
        WebBrowser1.Url = New Uri(url)
        Me.Show()
    End Sub
End Class
