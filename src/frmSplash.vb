Public Class frmSplash
    ' Shown by basMain.Main for two seconds unless My.Settings.NoSplash is set.

    Public Overrides Sub Refresh()
        ' Main calls Refresh to paint the splash before any message loop runs; under Mono the
        ' window is mapped and painted only after a few passes of the event queue.
        For i As Integer = 1 To 30
            Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Next
        MyBase.Refresh()
    End Sub
End Class
