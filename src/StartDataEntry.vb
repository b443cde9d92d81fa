''' <summary>
''' Runs one data-entry screen. The caller loops on it, one call per screen, until newscreenid
''' comes back Nothing.
''' </summary>
Public Class StartDataEntry

    ''' <summary>
    ''' newscreenid names the screen to open (Nothing opens the first one) and returns the next
    ''' screen to show, or Nothing to leave the screen set. status returns "C" after a validated
    ''' exit. Without a form to load the loop ends.
    ''' </summary>
    Public Sub BeginDataEntry(ByVal manual As Boolean, ByVal painted As Boolean, ByVal paintoption As String, ByVal screen_name As String, ByVal screen_title As String, ByRef status As String, ByRef newscreenid As String, ByRef newscreenname As String, ByVal view_only As Boolean, ByVal newfontsize As Single, ByVal form_title As String)
        Dim frm As frmdataentry

        de_public.newfontsize = newfontsize
        frm = FormsCode.SelectForm(painted, screen_name)
        If frm Is Nothing Then
            newscreenid = Nothing
            Exit Sub
        End If
        ' Read by the package and step-up copies while the form is open.
        de_public.currentform = frm

        frm.FormDataEntry(manual, painted, paintoption, status, newscreenid, "SHOW", view_only, screen_title, form_title)
        frm.Dispose()

        newscreenname = Nothing
        For Each thescreen As clsScreens In PublicDeclares.Screens
            If thescreen.id = newscreenid Then newscreenname = thescreen.screenname
        Next
    End Sub
End Class
