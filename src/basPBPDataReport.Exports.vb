Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Text
Imports System.IO
Partial Module basPBPDataReport

    ''' <summary>
    ''' Writes reportcollection to a new workbook, two columns wide. Errors go to a message box and
    ''' are not rethrown, and Excel is still closed and released afterwards.
    ''' </summary>
    Sub Export_Data_to_Excel(ByRef filename As String)

        'first create new Excel object instance
        Dim excelapp As New ApplicationClass()
        'then create new Excel workbook object
        Dim workbook As Workbook = excelapp.Workbooks.Add
        'Get access to the worksheet you want to write to.
        Dim worksheet As Worksheet = workbook.Sheets("Sheet1")
        'show/hide the application from user
        excelapp.Visible = False

        '************ Setup Header first ***************
        'first get the range for the first row (dealing with a 2 column table
        'because Excel's ranges begin with the column first and then the row second.
        'Excel goes from left column to right column and top row to bottom row.
        'Also excel automatically breaks line in cell
        Dim rowcounter As Integer = 1
        Dim styleNew As Excel.Style = Nothing
        Dim rangerow As Excel.Range = Nothing

        Try
            'Create a new style called NewStyle based on the workbook's default Normal style
            styleNew = excelapp.ActiveWorkbook.Styles.Add("NewStyle")

            'Set various attributes for the NewStyle style
            With styleNew
                .Font.Name = "Arial" 'set font name and size
                .Font.Size = 11
                .HorizontalAlignment = XlHAlign.xlHAlignLeft
                .VerticalAlignment = XlVAlign.xlVAlignTop
                .WrapText = True
            End With

            'set column width to 50
            Dim rangecolumn As Excel.Range

            rangecolumn = excelapp.Range("A1:B1").EntireColumn
            With rangecolumn

                ' Styling whole columns A and B makes every written cell wrap and align top-left
                ' unless a row overrides it.
                .Style = "NewStyle"
                .ColumnWidth = 50
                .Rows.AutoFit()
            End With
            For Each item In reportcollection
                ' This is true only before the first item is written, so the main title row
                ' appears once. An empty collection gets no title row.
                If rowcounter = 1 Then
                    rangerow = worksheet.Range(worksheet.Cells(rowcounter, 1), worksheet.Cells(rowcounter, 2))
                    With rangerow
                        .Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Gainsboro)
                        .Merge()
                        .HorizontalAlignment = XlHAlign.xlHAlignCenter
                        .Font.Bold = True
                        .Borders.LineStyle = XlLineStyle.xlContinuous
                        .VerticalAlignment = XlVAlign.xlVAlignBottom
                        .Value = "PLAN BENEFIT PACKAGE (PBP) DATA ENTRY SYSTEM DATA REPORT"
                    End With
                    rowcounter += 1
                End If
                Dim rangeoneheader As Excel.Range
                ' VB compares Nothing as an empty string, so an empty header is skipped as well.
                If item.reptheadr <> Nothing Then
                    'add report header to Report Column 1
                    'Resize the range, select the first cell
                    rangerow = worksheet.Range(worksheet.Cells(rowcounter, 1), worksheet.Cells(rowcounter, 2))
                    With rangerow
                        rangeoneheader = rangerow
                        .Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Gainsboro)
                        .Merge()
                        .HorizontalAlignment = XlHAlign.xlHAlignCenter
                        .Font.Bold = True
                        .Borders.LineStyle = XlLineStyle.xlContinuous
                        .VerticalAlignment = XlVAlign.xlVAlignBottom
                    End With

                    ' This match is case-sensitive. The plan line is rebuilt in upper case from
                    ' the item's own fields.
                    If item.reptheadr.contains("DATA REPORT FOR Contract") Then
                        'highlight Plan header with sky blue
                        rangeoneheader.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightSkyBlue)
                        rangeoneheader.Value = "DATA REPORT FOR CONTRACT " & item.Hnumber & ", PLAN " & item.PlanID & ", SEGMENT " & item.SegmentID
                    Else
                        rangeoneheader.Value = Trim(item.reptheadr.ToString).Replace(vbCrLf, "")
                    End If
                    rangeoneheader = Nothing
                    'set row to be below header
                    rowcounter += 1
                End If
                'add Title text

                rangerow = worksheet.Range(worksheet.Cells(rowcounter, 1), worksheet.Cells(rowcounter, 2))
                rangerow(1, 1).Value = Trim(item.repttitle.ToString).Replace(vbCrLf, "")
                ' Notes and attestation text stays in one cell. Runs of spaces are collapsed by
                ' repeated passes, so "a    b" becomes "a  b" and then "a b".
                If UCase(item.repttitle).contains("NOTES") Or UCase(item.repttitle).contains("ATTEST") Then
                    'Add Data to Column 2 of rangerow Next row
                    Dim currentRowData As String = Trim(item.reptdata.ToString) & ""
                    Dim PosOfVbCrLf As Integer = InStr(currentRowData, "  ")
                    Do
                        currentRowData = Trim(currentRowData.Replace("  ", " "))
                        PosOfVbCrLf = InStr(currentRowData, "  ")
                    Loop While PosOfVbCrLf <> 0
                    rangerow(1, 2) = currentRowData
                    'set row to be below header
                    rowcounter += 1
                Else
                    ' set row to be below header
                    ' add data in column 2
                    'remove : and crlf to avoid bullets in the data and replace with semicolons
                    rangerow(1, 2) = Trim(item.reptdata.ToString.Replace(":", "").Replace(vbCrLf, ";"))
                    Dim currentRowData As String = rangerow(1, 2).Value & ""
                    Dim PosOfVbCrLf As Integer = InStr(currentRowData, ";")
                    ' Data is split across rows only when a ';' exists before the last character.
                    ' Otherwise it stays in one cell.
                    If PosOfVbCrLf > 0 And PosOfVbCrLf < currentRowData.Length Then
                        Do
                            PosOfVbCrLf = InStr(currentRowData, ";")
                            ' With no ';' left, the last piece takes the rest of the text, which
                            ' ends the loop.
                            If PosOfVbCrLf = 0 Then PosOfVbCrLf = currentRowData.Length
                            rangerow(1, 2).value = Mid(currentRowData, 1, PosOfVbCrLf)
                            currentRowData = LTrim(Mid(currentRowData, PosOfVbCrLf + 1, currentRowData.Length))
                            ' Each piece moves down a row, so the next item starts below the last
                            ' piece.
                            rowcounter += 1
                            rangerow = worksheet.Range(worksheet.Cells(rowcounter, 1), worksheet.Cells(rowcounter, 2))
                        Loop While currentRowData.Length <> 0
                    Else
                        rowcounter += 1
                    End If
                End If
            Next
            'Save the Workbook
            worksheet.SaveAs(filename)
        Catch ex As Exception
            ' Errors are reported here and not rethrown, so callers cannot tell that the save
            ' failed.
            FuOKMsgBox("Error generating Excel Data Report: " & ex.Message)
        Finally
            ' The workbook was already saved, so Close(False) only stops a save prompt. Objects
            ' are released before Quit so that no Excel process is left behind.
            releaseObject(worksheet)
            'Quit Excel
            workbook.Close(False)
            releaseObject(workbook)
            excelapp.Quit()
            releaseObject(excelapp)
        End Try
    End Sub

    Private Sub releaseObject(ByVal obj As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            ' Forcing a collection lets the runtime callable wrappers let go of the COM objects
            ' now rather than later.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    ''' <summary>
    ''' Uses the passed collection, not reportcollection. The page head and table opening are
    ''' written only when the builder is still empty as the first header arrives.
    ''' </summary>
    Function Data_Report_to_HTML(datacollection As Collection) As String

        Dim ReportStringBuilder As New StringBuilder
        Dim HTMLheader As String = "<head><title>PBP Data Report</title><style>body{width:60%;}td{width: 50%; padding-right: 20px; vertical-align:top;}.planinfo{background-color: skyblue;}.sectiontitle{background-color:silver; text-align: left;}</style></head><body><table role=""presentation""><tr><th colspan=""2""><h4>PLAN BENEFIT PACKAGE (PBP) DATA ENTRY SYSTEM DATA REPORT</h4></th></tr>"
        Dim PlanInfo As String = "<tr class=""planinfo""><td colspan=""2""><p style=""margin-top:20px;margin-bottom:20px;"">DATA REPORT FOR Contract @contractnumber, PLAN @plannumber, SEGMENT @segmentnumber</td></p></tr>"
        Dim HTMLNewPage As String = "<tr class=""sectiontitle""><th colspan=""2""><p>@sectiontitle</p></th></tr>"
        Dim HTMLData As String = "<tr><td><p>@question</p></td><td><p>@answer</p></td></tr> "

        'loop to each report number.
        For Each item In datacollection
            ''''''''''''''''''''''''''''''''''''''''''''
            'first add report header
            If item.reptheadr <> Nothing Then
                If ReportStringBuilder.ToString = Nothing Then
                    ReportStringBuilder.Append(HTMLheader)
                End If

                If item.reptheadr.contains("DATA REPORT FOR Contract") Then
                    ReportStringBuilder.Append(PlanInfo)
                    ' Replace runs over the whole builder. This works because earlier placeholders
                    ' were already replaced, so only the newly added plan row still holds them.
                    ReportStringBuilder.Replace("@contractnumber", item.Hnumber)
                    ReportStringBuilder.Replace("@plannumber", item.PlanID)
                    ReportStringBuilder.Replace("@segmentnumber", item.SegmentID)
                Else
                    ReportStringBuilder.Append(HTMLNewPage.Replace("@sectiontitle", item.ReptHeadr))
                End If
            End If
            ReportStringBuilder.Append(HTMLData.Replace("@question", item.ReptTitle).Replace("@answer", item.ReptData))

        Next
        'format line breaks
        ReportStringBuilder.Replace(vbCrLf & ": ", "</br>: ")
        ReportStringBuilder.Replace(vbCrLf & vbCrLf, "</br></br> ")
        ReportStringBuilder.Replace(vbCrLf, "</br> ")
        ReportStringBuilder.Append("</table></body>")
        Data_Report_to_HTML = ReportStringBuilder.ToString
    End Function

    ''' <summary>
    ''' Overwrites the file. The first item with any header produces the plan line from that item's
    ''' fields, and its header text is ignored.
    ''' </summary>
    Sub Export_Data_to_Text(filename As String)
        Dim ReportPlanHeaderWritten As Boolean = False
        Using sw As New StreamWriter(filename)
            sw.WriteLine("PLAN BENEFIT PACKAGE (PBP) DATA ENTRY SYSTEM DATA REPORT")
            'loop to each report number.
            For Each item In reportcollection
                ''''''''''''''''''''''''''''''''''''''''''''
                'first add report header to Report Column 1
                If item.reptheadr <> Nothing Then
                    If Not ReportPlanHeaderWritten Then
                        sw.WriteLine("DATA REPORT FOR CONTRACT " & item.Hnumber & ", PLAN " & item.PlanID & ", SEGMENT " & item.SegmentID)
                        ReportPlanHeaderWritten = True
                    Else
                        sw.WriteLine(item.ReptHeadr)
                    End If
                End If
                sw.WriteLine(item.ReptTitle)
                sw.WriteLine(item.ReptData)
            Next
        End Using
    End Sub

End Module
