' Records history rows for plan QIDs and turns the stored history into reports. AddHistory inserts
' one row through PBPDataConn. GeneratePBPHistoryReports reads the rows for each selected QID,
' filters them by the chosen activity options and sections, and builds a collection of clsHistory
' items that it also stores in reportcollection. Export_History_to_Excel and
' Export_History_to_Text read reportcollection, so a report must be generated before either one
' runs; History_Report_to_HTML takes its collection as a parameter. All three outputs map the
' special section codes to the same readable labels and stop at a header-only item, which stands
' for a report with no rows.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Text
Imports System.IO
Imports Microsoft.Office.Interop

Module basPBPHistoryReport


    ''' <summary>
    ''' Inserts one history row and returns True. The result becomes False only on the message path
    ''' of the handler, because with ShowErrors off, Resume Next carries on after the failing
    ''' statement.
    ''' </summary>
    Public Function AddHistory(ByRef sQID As String, ByRef sEvent As String, ByRef sSection As String, ByRef sUserName As String, ByRef dDayTime As Date) As Boolean
        On Error GoTo ErrHandler
        Dim sSQL As String
        Dim sFields As String = Nothing
        Dim sValues As String = Nothing

        AddHistory = True

        sSQL = "INSERT INTO history "
        sFields = sFields & "QID,"
        ' Each text value is wrapped in single quotes with any embedded quotes doubled, so a QID
        ' such as O'B becomes 'O''B' in the SQL literal.
        sValues = sValues & "'" & Replace(sQID, "'", "''") & "',"
        sFields = sFields & "DayTime,"
        ' The date is written with ToString, so its text follows the current culture's date
        ' format.
        sValues = sValues & "'" & dDayTime.ToString() & "',"
        sFields = sFields & "event,"
        sValues = sValues & "'" & Replace(sEvent, "'", "''") & "',"
        sFields = sFields & "Section,"
        sValues = sValues & "'" & Replace(sSection, "'", "''") & "',"
        sFields = sFields & "UserName,"
        sValues = sValues & "'" & Replace(sUserName, "'", "''") & "',"
        sFields = "(" & Mid(sFields, 1, Len(sFields) - 1) & ")"
        ' Mid drops the comma left after the last value, and the list is then wrapped in
        ' VALUES(...).
        sValues = " VALUES(" & Mid(sValues, 1, Len(sValues) - 1) & ")"
        sSQL = sSQL & sValues
        Transaction.TransactionExecute(PBPDataConn, sSQL)

Exit_Err:
        Exit Function
ErrHandler:
        If ShowErrors Then
            MsgBox("An error occurred in AddHistory.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & ErrorToString())
        Else
            Resume Next
        End If
        AddHistory = False
        Resume Exit_Err

    End Function

    ''' <summary>
    ''' Runs on a BackgroundWorker and checks for cancellation and reports progress once per QID. It
    ''' returns the kept items in SECTION then DAYTIME order within each QID, keyed "1", "2", ... in
    ''' the order they were added, or a single header item when nothing matched.
    ''' </summary>
    Public Function GeneratePBPHistoryReports(ByVal args As clsDataReportArgs, worker As System.ComponentModel.BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs) As Collection
        'args holds all the data selected for the report
        'generates the data report for each of the qids
        '--------------------------------------------------------
        Dim newcollection As Collection
        Dim i, iparams As Integer
        Dim bPPProceed As Boolean
        Dim journalHistory As clsHistory
        Dim ds As DataSet = Nothing
        Dim icount As Integer = 0
        Dim qid As String
        Dim section As Integer
        Dim progressPercentage As Integer = 0
        Dim sExcludeSection As String = Nothing

        On Error GoTo ErrHandler
        newcollection = New Collection
        ' When all four activity options are selected, sExcludeSection stays Nothing and adds no
        ' filter to the query.
        If args.OptionsSelected("IMPORT") AndAlso args.OptionsSelected("EXPORT") AndAlso args.OptionsSelected("UPDATE") AndAlso args.OptionsSelected("UPLOAD") Then
            'leave nothing
        Else
            ' Each unselected option becomes an excluded code, and UPLOAD covers three codes. For
            ' example, with only IMPORT selected the clause is " AND [SECTION] NOT IN
            ' ('EXP','UPD','BIDV','SBV','UPLD')".
            If args.OptionsSelected("IMPORT") Or args.OptionsSelected("EXPORT") Or args.OptionsSelected("UPDATE") Or args.OptionsSelected("UPLOAD") Then
                'selection has been made
                sExcludeSection = " AND [SECTION] NOT IN ("
                If args.OptionsSelected("EXPORT") = False Then
                    sExcludeSection = sExcludeSection & "'EXP',"
                End If
                If args.OptionsSelected("IMPORT") = False Then
                    sExcludeSection = sExcludeSection & "'IMP',"
                End If
                If args.OptionsSelected("UPDATE") = False Then
                    sExcludeSection = sExcludeSection & "'UPD',"
                End If
                If args.OptionsSelected("UPLOAD") = False Then
                    sExcludeSection = sExcludeSection & "'BIDV','SBV','UPLD',"
                End If
                'Clean up trailing comma
                sExcludeSection = Mid(sExcludeSection, 1, Len(sExcludeSection) - 1) & ")"
            Else
                'Using some filters a report rendered completely blank for database where the entries were done prior to 2018
                sExcludeSection = " AND [SECTION] NOT IN ('EXP','IMP','UPD','BIDV','SBV','UPLD')"
            End If
        End If

        For iparams = LBound(args.prn_qids) To UBound(args.prn_qids)

            ' Cancellation is checked before each QID. The items gathered so far are still
            ' returned and stored, and the header-item step below still runs.
            If worker.CancellationPending Then
                e.Cancel = True
                Exit For
            End If

            ' Send back eventargs values that can be used by the subscribing process
            qid = args.prn_qids(iparams)
            worker.ReportProgress(progressPercentage, "Processing plan " & qid)

            ' Quotes in the QID are doubled. The exclusion clause is appended before ORDER BY,
            ' which sorts each QID's rows by section and then by time.
            ds = OpenRecordset("SELECT * FROM history WHERE qid = '" & Replace(qid, "'", "''") & "'" & sExcludeSection & " ORDER BY [SECTION], [DAYTIME]", PBPDataConn, Nothing)

            'Loop through the Base records
            If ds.Tables("BASE").Rows.Count > 0 Then
                For i = 0 To (ds.Tables("BASE").Rows.Count - 1)

                    Dim drRow As DataRow
                    drRow = ds.Tables("BASE").Rows(i)
                    ' The first character of the trimmed SECTION decides which selection applies.
                    ' Concatenating with Nothing turns a null field into an empty string, and an
                    ' empty string falls to Case Else.
                    bPPProceed = False

                    '   ====================================================
                    '   Filter based on the categories selected by the user
                    '   ====================================================
                    '----------------------------------------------------------------------
                    'Allow records in the Special Projects History table to be imported
                    'Filter on the SECTION field for "IMP," "EXP," "SBV," "BIDV," "UPD," "UPLD"
                    '----------------------------------------------------------------------

                    Select Case Mid(Trim(CStr(drRow("SECTION") & Nothing)), 1, 1)

                        'Section A --------------------------------------------
                        Case "A"
                            If args.SectsSelected("SECT_A") Then bPPProceed = True

                            'Section B --------------------------------------------
                        Case "B"
                            ' BIDV starts with B but is an upload code, so it skips the B
                            ' subcategory test and is always kept.
                            If Not Trim(CStr(drRow("SECTION") & Nothing)) = "BIDV" Then
                                If args.SectsSelected("SECT_B") Then
                                    If InStr(Trim(CStr(drRow("SECTION") & Nothing)), "-") > 0 Then
                                        ' Reads the subsection number. "B-7" is read from the
                                        ' third character as 7, and "B12" is read from the second
                                        ' character as 12.
                                        section = Val(Mid(Trim(CStr(drRow("SECTION") & Nothing)), 3))
                                    Else
                                        section = Val(Mid(Trim(CStr(drRow("SECTION") & Nothing)), 2))
                                    End If
                                    If section = 0 Then
                                        bPPProceed = bPPProceed
                                    End If
                                    ' SelectedBSubCats is zero-based, so section 12 checks index
                                    ' 11. A section that parses to 0 is never kept here.
                                    If section > 0 AndAlso args.SelectedBSubCats(section - 1) Then bPPProceed = True
                                End If
                            Else
                                bPPProceed = True
                            End If

                            'Section C --------------------------------------------
                        Case "C"
                            If args.SectsSelected("SECT_C") Then bPPProceed = True
                            'Section D  --------------------------------------------
                        Case "D"
                            If args.SectsSelected("SECT_D") Then bPPProceed = True

                            'Section Rx --------------------------------------------
                        Case "R"
                            If args.SectsSelected("SECT_RX") Then bPPProceed = True

                            'Special Projects Import/Export table --------------------------------------------
                        Case Else
                            ' Sections that do not start with A, B, C, D or R are always kept.
                            ' These include IMP, EXP, UPD, SBV, UPLD and an empty section;
                            ' unwanted activity codes were already removed by the query.
                            bPPProceed = True
                    End Select


                    'Copy to my local variables
                    '-----------------------------------------------------------
                    If bPPProceed Then
                        journalHistory = New clsHistory
                        journalHistory.sDayTime = drRow("DAYTIME").ToString()
                        journalHistory.sEvent = drRow("EVENT") & Nothing
                        journalHistory.sSection = drRow("SECTION") & Nothing
                        journalHistory.sUserName = drRow("USERNAME") & Nothing
                        journalHistory.sQID = drRow("QID") & Nothing
                        journalHistory.bHeader = False
                        icount += 1
                        ' icount rises only for kept rows, so keys run 1, 2, 3 without gaps across
                        ' all QIDs.
                        newcollection.Add(journalHistory, CStr(icount))
                        journalHistory = Nothing
                    End If

                    '-- RELEASE MEMORY -------------------------------------------------------

                    drRow = Nothing

                Next i
            End If

            ' Dispose of the DataSet
            ds.Dispose()

            ' Update progress
            progressPercentage = (iparams + 1) / (UBound(args.prn_qids) + 1) * 100
            ' The percentage is computed as a fraction and rounded when it is assigned to the
            ' Integer. With three QIDs, the first pass gives 1/3*100, which is stored as 33.
            worker.ReportProgress(progressPercentage)
        Next iparams


        'Create a header row if no data exists
        If newcollection.Count = 0 Then
            journalHistory = New clsHistory
            ' The header item takes the last QID the loop reached, or an empty string if none was
            ' read. Its key is "0" because icount is still 0.
            journalHistory.sQID = CStr(If(qid, ""))
            journalHistory.bHeader = True
            newcollection.Add(journalHistory, CStr(icount))
            journalHistory = Nothing
        End If

        ' reportcollection is the collection that the Excel and text exports read.
        reportcollection = newcollection

        GeneratePBPHistoryReports = newcollection

Exit_Err:
        Exit Function
ErrHandler:
        If ShowErrors Then
            MsgBox("An error has occurred in sub GeneratePBPHistoryReports.  Please see your System Administrator." & vbCrLf & "Error:" & Err.Description & " (" & Trim(Str(Err.Number)) & ")")
        Else
            Resume Next
        End If
        ' On the message path, the DataSet is disposed and the function exits without setting its
        ' result, so it returns Nothing.
        If ds Is Nothing Then
            Resume Exit_Err
        Else
            ds.Dispose()
            Resume Exit_Err
        End If
    End Function

    ''' <summary>
    ''' Builds a hidden Excel workbook from reportcollection and saves it to filename. The sheet has
    ''' a merged title row, then a plan heading row from the first item, then one row per item with
    ''' the section label in column A and the event text in column B.
    ''' </summary>
    Public Sub Export_History_to_Excel(ByRef filename As String)
        ' opens a new blank workbook
        ' adds data to the blank workbook
        ' saves the workbook
        '----------------------------------------------
        Dim xlApp As Excel.Application
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet
        Dim misValue As Object

        Dim xlCellFormatArial11 As Excel.Style
        Dim xlrowRange As Excel.Range
        Dim xlcellRange As Excel.Range
        Dim writeheader As Boolean
        Dim rowcount As Integer
        Dim data As Object
        Dim question As String
        Try
            misValue = System.Reflection.Missing.Value
            xlApp = New Excel.ApplicationClass
            xlWorkBook = xlApp.Workbooks.Add(misValue)
            xlWorkSheet = xlWorkBook.Sheets("Sheet1")
            xlApp.Visible = False


            'Creates a style that contains the font, borders, and interior formatting information to be applied to each cell.
            xlCellFormatArial11 = xlApp.ActiveWorkbook.Styles.Add("NewStyle")
            ' The named style "NewStyle" is applied below to the whole of columns A and B.
            With xlCellFormatArial11
                .Font.Name = "Arial"
                .Font.Size = 11
                .HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                .VerticalAlignment = Excel.XlVAlign.xlVAlignTop
                .WrapText = True
            End With


            ' EntireColumn widens columns A and B to 52 with wrapping, so long event text grows
            ' downward instead of across.
            xlrowRange = xlApp.Range("A1:B1").EntireColumn
            With xlrowRange
                .Style = "NewStyle"
                .ColumnWidth = 52
                .Rows.AutoFit()
            End With


            writeheader = False
            rowcount = 1
            question = Nothing

            For Each data In reportcollection

                ' Only the first pass writes the title row into the merged cells A1:B1.
                If rowcount = 1 Then
                    xlcellRange = xlWorkSheet.Range(xlWorkSheet.Cells(rowcount, 1), xlWorkSheet.Cells(rowcount, 2))
                    With xlcellRange
                        .Interior.Color = ColorTranslator.ToOle(Color.Gainsboro)
                        .Merge()
                        .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                        .Font.Bold = True
                        .Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                        .VerticalAlignment = Excel.XlVAlign.xlVAlignBottom
                        .Value = "PLAN BENEFIT PACKAGE (PBP) DATA ENTRY SYSTEM HISTORY REPORT"
                    End With
                    rowcount += 1
                End If


                ' The heading comes from the first item's QID: contract is characters 1-5, plan is
                ' 6-8 and segment is 9-11. For example, "H1234001002" gives contract H1234, plan
                ' 001, segment 002.
                If writeheader = False Then
                    xlcellRange = xlWorkSheet.Range(xlWorkSheet.Cells(rowcount, 1), xlWorkSheet.Cells(rowcount, 2))
                    With xlcellRange
                        .Merge()
                        .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                        .Font.Bold = True
                        .Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                        .VerticalAlignment = Excel.XlVAlign.xlVAlignBottom
                        .Interior.Color = ColorTranslator.ToOle(Color.LightSkyBlue)
                        .Value = "DATA REPORT FOR CONTRACT " & Mid(data.sQID, 1, 5) & ", PLAN " & Mid(data.sQID, 6, 3) & ", SEGMENT " & Mid(data.sQID, 9, 3)
                    End With
                    writeheader = True
                    rowcount += 1
                End If


                ' A header item carries only the QID, so the sheet ends after the plan heading.
                If data.bHeader = True Then Exit For

                ' The semicolons around the code make only whole codes match, so a section such as
                ' "UP" does not match "UPD".
                If InStr(";IMP;EXP;UPD;BIDV;SBV;UPLD;", ";" & data.sSection & ";") > 0 Then
                    Select Case data.sSection
                        Case "IMP"
                            question = "IMPORT"
                        Case "EXP"
                            question = "EXPORT"
                        Case "UPD"
                            question = "PLAN UPDATE"
                        Case "BIDV"
                            question = "BID VALIDATION"
                        Case "SBV"
                            question = "SB VERIFICATION"
                        Case "UPLD"
                            question = "PLAN UPLOAD"
                    End Select
                Else
                    question = "SECTION " & data.sSection
                End If

                xlcellRange = xlWorkSheet.Range(xlWorkSheet.Cells(rowcount, 1), xlWorkSheet.Cells(rowcount, 2))
                xlcellRange(1, 1).value = VB.Trim(question)
                ' Line breaks are removed from the combined event text so that each entry stays as
                ' one run of text in column B.
                xlcellRange(1, 2).value = VB.Trim(data.sEvent & " by " & data.sUserName & " on " & data.sDayTime).Replace(vbCrLf, "")
                rowcount += 1
            Next

            ' The workbook is saved, then closed, and Excel quits before the COM references are
            ' released.
            xlWorkSheet.SaveAs(filename)
            xlWorkBook.Close()
            xlApp.Quit()
            releaseObject(xlApp)
            releaseObject(xlWorkBook)
            releaseObject(xlWorkSheet)
        Catch ex As Exception
            FuOKMsgBox("Oops! Error!" & ex.Message)
            Try
                ' On failure, Excel quits with alerts turned off, so no save prompt stops the
                ' quit.
                If xlApp IsNot Nothing Then
                    xlApp.DisplayAlerts = False
                    xlApp.Quit()
                End If
            Catch
            End Try
            releaseObject(xlWorkSheet)
            releaseObject(xlWorkBook)
            releaseObject(xlApp)
        End Try
    End Sub

    ''' <summary>
    ''' Releases one COM reference through Marshal. The Finally block forces a garbage collection
    ''' after every call, whether or not the release succeeded.
    ''' </summary>
    Private Sub releaseObject(ByVal obj As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the report as an HTML table string and fills the plan placeholders from the first
    ''' item's QID. A header item returns the head without the closing tags. An empty collection
    ''' yields only "&lt;/table&gt;&lt;/body&gt;".
    ''' </summary>
    Public Function History_Report_to_HTML(datacollection As Collection) As String
        Dim firstrun As Boolean = False
        Dim question As String = Nothing
        Dim report As New StringBuilder
        Dim reportHead As String = "<head><title>PBP History Report</title><style>body{width:60%}width{width: 100%}td{width: 50%; padding-right: 20px;}.planinfo{background-color: skyblue}</style></head>" &
        "<body><table role=""presentation""><tr><th colspan=""2""><h4>PLAN BENEFIT PACKAGE (PBP) DATA ENTRY SYSTEM HISTORY REPORT</h4></th></tr><tr class=""planinfo""><td colspan=""2""><p>HISTORY REPORT " &
        "FOR Contract @contractnumber, PLAN @plannumber, SEGMENT @segmentnumber</td></p></tr>"

        Dim reportHistoryEntry As String = "<tr><td><p>@question</p></td><td><p>@answer</p></td></tr> "

        For Each data As clsHistory In datacollection

            If firstrun = False Then
                report.Append(reportHead)
                ' StringBuilder.Replace works on the whole buffer, which at this point holds only
                ' the head, so only the placeholders are changed.
                report.Replace("@contractnumber", Mid(data.sQID, 1, 5))
                report.Replace("@plannumber", Mid(data.sQID, 6, 3))
                report.Replace("@segmentnumber", Mid(data.sQID, 9, 3))
                firstrun = True
            End If

            If data.bheader = True Then
                Return report.ToString
            End If

            ' Uses the same whole-code test and label mapping as the Excel export. Any other
            ' section is labelled "SECTION " followed by its code.
            If InStr(";IMP;EXP;UPD;BIDV;SBV;UPLD;", ";" & data.sSection & ";") > 0 Then
                Select Case data.sSection
                    Case "IMP"
                        question = "IMPORT"
                    Case "EXP"
                        question = "EXPORT"
                    Case "UPD"
                        question = "PLAN UPDATE"
                    Case "BIDV"
                        question = "BID VALIDATION"
                    Case "SBV"
                        question = "SB VERIFICATION"
                    Case "UPLD"
                        question = "PLAN UPLOAD"
                End Select
            Else
                question = "SECTION " & data.sSection
            End If

            ' Each entry becomes one table row, with the label in the first cell and "event by
            ' user on time" in the second.
            report.Append(reportHistoryEntry.Replace("@question", question).Replace("@answer", data.sEvent & " by " & data.sUserName & " on " & data.sDayTime))

        Next
        report.Append("</table></body>")
        Return report.ToString
    End Function

    ''' <summary>
    ''' Writes the report as plain text and overwrites any existing file. The title line is written
    ''' before the loop, so an empty collection still gives one line; each item takes two lines,
    ''' label first and then the event text.
    ''' </summary>
    Public Sub Export_History_to_Text(ByVal filename As String)

        ' Create a new file and write the history report to it.
        Dim firstRun As Boolean = False
        Dim question As String = Nothing
        Using outputFile As New StreamWriter(filename)
            outputFile.WriteLine("PLAN BENEFIT PACKAGE (PBP) DATA ENTRY SYSTEM HISTORY REPORT")
            For Each data As clsHistory In reportcollection
                If firstRun = False Then
                    ' The plan heading is written once, from the first item, using the same QID
                    ' character positions as the other outputs.
                    outputFile.WriteLine("HISTORY REPORT FOR CONTRACT " & Mid(data.sQID, 1, 5) & ", PLAN " & Mid(data.sQID, 6, 3) & ", SEGMENT " & Mid(data.sQID, 9, 3))
                    firstRun = True
                End If
                If data.bHeader = True Then Exit For
                If InStr(";IMP;EXP;UPD;BIDV;SBV;UPLD;", ";" & data.sSection & ";") > 0 Then
                    Select Case data.sSection
                        Case "IMP"
                            question = "IMPORT"
                        Case "EXP"
                            question = "EXPORT"
                        Case "UPD"
                            question = "PLAN UPDATE"
                        Case "BIDV"
                            question = "BID VALIDATION"
                        Case "SBV"
                            question = "SB VERIFICATION"
                        Case "UPLD"
                            question = "PLAN UPLOAD"
                    End Select
                Else
                    question = "SECTION " & data.sSection
                End If
                outputFile.WriteLine(question)
                outputFile.WriteLine(data.sEvent & " by " & data.sUserName & " on " & data.sDayTime)

            Next

        End Using

    End Sub


End Module
