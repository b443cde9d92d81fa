Partial Public Class frmPBPManagement

    ''' <summary>
    ''' Actions > Import/Export: the import/export dialog, then the screen shows the imported plans
    ''' and the Open marks of the exported ones. The routines need the import/export folder.
    ''' </summary>
    Private Sub mnuImportExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuImportExport.Click
        If Trim(My.Settings.ImpExpPath) = "" OrElse Not My.Computer.FileSystem.DirectoryExists(My.Settings.ImpExpPath) Then
            Share.MsgBox("Choose an Import/Export folder under Preferences > Paths first.")
            Exit Sub
        End If
        Using locForm As New frmImportExport()
            locForm.ShowDialog()
        End Using
        RefreshScreen()
    End Sub

End Class
