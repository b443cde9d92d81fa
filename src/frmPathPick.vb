''' <summary>
''' Tells the user which data file or plan data was missing from the saved data folder, then lets
''' them choose another folder or quit the program. A chosen folder is accepted only when it holds
''' all three data files and each passes its check; the folder then becomes the saved data path and
''' the form closes. Any failed step leaves the form open for another try. PathPickType must be set
''' before the form loads, because the Load handler reads it to pick the message.
''' </summary>
Public Class frmPathPick
    ' Set by basMain.Main before ShowDialog: "NOPBP", "NOPBPPLANS", "NETWORK" or nothing.
    Public PathPickType As String

    Private Sub frmPathPick_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any value other than NOPBPPLANS or NETWORK, including Nothing, shows the missing
        ' PBP2022.MDB message.
        Select Case PathPickType
            Case "NOPBPPLANS"
                lblMessage.Text = "The PBP Plans data file PBPPLANS2022.MDB was not found in the data folder " & My.Settings.DataPath & "."
            Case "NETWORK"
                lblMessage.Text = "PBP has no Plans loaded from the data folder " & My.Settings.DataPath & "."
            Case Else
                lblMessage.Text = "The PBP data file PBP2022.MDB was not found in the data folder " & My.Settings.DataPath & "."
        End Select
        lblMessage.Text = lblMessage.Text & vbCrLf & vbCrLf & "Choose Database Folder to select the folder that holds PBP2022.MDB, VBID_PBP2022.MDB and PBPPLANS2022.MDB, or Exit PBP."
    End Sub

    Private Sub btnChoose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChoose.Click
        Dim folder As String
        Dim conn As String = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source="

        ' A cancelled folder dialog changes nothing.
        If FolderBrowserDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        folder = QualifyPath(FolderBrowserDialog1.SelectedPath)
        ' The checks open the files, so each must exist first; a failed check leaves the form open.
        If Not (My.Computer.FileSystem.FileExists(folder & "PBP2022.MDB") And My.Computer.FileSystem.FileExists(folder & "VBID_PBP2022.MDB") _
                And My.Computer.FileSystem.FileExists(folder & "PBPPLANS2022.MDB")) Then
            MsgBox("The folder " & folder & " does not hold PBP2022.MDB, VBID_PBP2022.MDB and PBPPLANS2022.MDB.")
            Exit Sub
        End If
        ' A failed database check exits without a message from this form; only the plans check
        ' below shows one here.
        If Not CheckPBPDatabase(folder & "PBP2022.MDB", True, True, conn & folder & "pbp2022.mdb") Then Exit Sub
        If Not CheckPBPDatabase(folder & "VBID_PBP2022.MDB", True, True, conn & folder & "vbid_pbp2022.mdb") Then Exit Sub
        If Not CheckPBPPLans(folder & "PBPPLANS2022.MDB", conn & folder & "pbpplans2022.mdb", True) Then
            MsgBox("The PBP Plans data file " & folder & "PBPPLANS2022.MDB is not the correct version.")
            Exit Sub
        End If
        ' Saved only after every check has passed, so a rejected folder never replaces the stored
        ' path.
        My.Settings.DataPath = folder
        My.Settings.Save()
        Me.Close()
    End Sub

    ''' <summary>
    ''' End stops the whole program at once, not just this form.
    ''' </summary>
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        End
    End Sub
End Class
