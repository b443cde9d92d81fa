''' <summary>
''' Contact-information window that closes from its button and opens a help page on a help request;
''' on load it joins its four labels into spoken text for the close button's accessible name.
''' </summary>
Public Class frmContacts
    Dim locstr As String
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub frmContacts_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        Call GetGeneralHelpNew(Me.ParentForm, "Documents/contactinformation.htm")
    End Sub

    Private Sub frmContacts_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        locstr = ""
        locstr = locstr & Me.Label1.Text & ", "
        locstr = locstr & Me.Label2.Text & ", "
        locstr = locstr & Me.Label3.Text & ", "
        locstr = locstr & Me.Label4.Text & ", "
        ' Replace compares case-sensitively by default, so lower- and upper-case forms are listed
        ' separately; spacing letters, as "HPMS" to "H P M S", makes screen readers spell them
        ' out.
        locstr = Replace(locstr, "User ID", "user I D")
        locstr = Replace(locstr, "hpms", "H P M S")
        locstr = Replace(locstr, "hhs", "H H S")
        locstr = Replace(locstr, "cms", "C M S")
        locstr = Replace(locstr, "HPMS", "H P M S")
        locstr = Replace(locstr, "CMS", "C M S")
        locstr = Replace(locstr, "email", "E mail")
        locstr = Replace(locstr, "Email", "E mail")
        locstr = locstr & ". press space bar to close window"

        ' Assistive tools announce this name when the button takes focus.
        Button1.AccessibleName = locstr
    End Sub
End Class
