' Shows a PBP report as HTML and lets the user print it or export it as HTML, Excel or Text. The
' caller sets pubRptType to DATA, HISTORY or PATCH before exporting. That value picks the default
' file name and which report module writes Excel or Text output. The three export menu items share
' one handler, which tells the formats apart by the first four characters of the clicked item's
' name. HTML export needs no module and saves the viewer's current document text.
Imports System.Drawing.Printing
Imports System.IO
Public Class frmPBPReportViewer

    ''' <summary>
    ''' Kept at form level, so the file name and filter set by one export are still there when the
    ''' next export opens the dialog.
    ''' </summary>
    Dim SaveFileDialog1 As New SaveFileDialog
    ''' <summary>
    ''' Any value other than DATA, HISTORY or PATCH leaves the default name unchanged and makes
    ''' Excel and Text exports write nothing, though HTML export still saves.
    ''' </summary>
    Public pubRptType As String
    Public lastqid As String

    Private Sub PrintToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintToolStripMenuItem.Click
        Dim PrintDocument1 As New System.Drawing.Printing.PrintDocument
        Dim PrintDialog1 As New System.Windows.Forms.PrintDialog

        ' Printing goes through the viewer control's own print dialog, so it prints whatever
        ' document is currently shown.
        HTMLViewer.ShowPrintDialog()

    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub
    Private Sub Export_Clicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExcelToolStripMenuItem.Click, HTMLToolStripMenuItem.Click, TextToolStripMenuItem1.Click
        Dim DialogResult As System.Windows.Forms.DialogResult
        Dim FileName As String = Nothing

        ' For example, ExcelToolStripMenuItem gives "Exce", which is why the cases below test that
        ' truncated form.
        Dim format As String = Mid(sender.name, 1, 4)

        Select Case pubRptType
            Case "DATA"
                SaveFileDialog1.FileName = "PBP_Data_Report"
            Case "HISTORY"
                SaveFileDialog1.FileName = "PBP_History_Report"
            Case "PATCH"
                SaveFileDialog1.FileName = "PBP_Patch_Report"
        End Select

        ' Excel gets a single .xlsx filter, while HTML and Text also offer All files.
        Select Case format
            Case "HTML"
                SaveFileDialog1.Filter = "HTML files (*.html)|*.html|All files (*.*)|*.*"
            Case "Exce"
                SaveFileDialog1.Filter = "Excel file|*.xlsx"
            Case "Text"
                SaveFileDialog1.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
        End Select
        SaveFileDialog1.AddExtension = True
        DialogResult = SaveFileDialog1.ShowDialog
        If DialogResult = Windows.Forms.DialogResult.OK Then

        Else
            Exit Sub
        End If

        FileName = SaveFileDialog1.FileName

        If Trim(FileName) = Nothing Then
            MsgBox("You must enter a file name (and path if applicable) to save the report as.")
            Exit Sub
        End If

        ' export report
        If format = "HTML" Then
            ' Saves the rendered report text as is, replacing any existing file of that name.
            File.WriteAllText(FileName, HTMLViewer.DocumentText)
            Exit Sub
        Else

            Select Case pubRptType
                Case "DATA"
                    If format = "Exce" Then
                        basPBPDataReport.Export_Data_to_Excel(FileName)
                        System.GC.Collect()
                        System.GC.WaitForPendingFinalizers()
                        Exit Sub
                    ElseIf format = "Text" Then
                        basPBPDataReport.Export_Data_to_Text(FileName)
                    End If

                Case "HISTORY"
                    If format = "Exce" Then
                        basPBPHistoryReport.Export_History_to_Excel(FileName)
                        System.GC.Collect()
                        System.GC.WaitForPendingFinalizers()
                        Exit Sub
                    ElseIf format = "Text" Then
                        basPBPHistoryReport.Export_History_to_Text(FileName)
                    End If

                Case "PATCH"
                    If format = "Exce" Then
                        basPBPPatch.Export_Patch_to_Excel(FileName)
                        System.GC.Collect()
                        System.GC.WaitForPendingFinalizers()
                        Exit Sub
                    ElseIf format = "Text" Then
                        basPBPPatch.Export_Patch_to_Text(FileName)
                    End If

            End Select

        End If

    End Sub
End Class
