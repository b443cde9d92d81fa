' Builds a patch history report from the patch_history table and shows it as HTML in a viewer
' form, with exports to an Excel workbook or a plain text file. RunPatchReport reads the rows and
' wraps each one in a clsPatchReport object. It stores the resulting collection in
' basPBPDataReport.reportCollection and passes it to Patch_Report_to_HTML. The Excel and text
' exports take no collection argument and loop over reportCollection instead, so RunPatchReport
' must have filled it first. UpdatePatchHistory adds a history row only when no row with the same
' four values already exists.
Imports System.Text
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.IO
Imports System.Runtime.InteropServices
Imports Softrams.AccessHelper

Module basPBPPatch
  Public Sub RunPatchReport()
    Dim reportCollection As Collection = Nothing
    Dim dsPSDSCompare As DataSet = Nothing
    Dim strSQL As String
    Dim intCounter As Integer

    On Error GoTo MyError

    reportCollection = New Collection

    ' The constant column thever is 1 on every row, so ORDER BY 1 has no effect and the rows come
    ' back in APPLYSTAMP order; rows whose action is the direct-fix completion message are left
    ' out.
    strSQL = "SELECT 1 as thever, p1.* " & _
                "FROM patch_history p1 " & _
                "WHERE pbpversion = '2022.T1' and pbpaction <> 'Direct Fix Update processing completed'"

    strSQL = strSQL + " ORDER by 1, APPLYSTAMP "

    ' The query results are read from the DataSet's table named "BASE", here and in
    ' UpdatePatchHistory.
    dsPSDSCompare = Transaction.OpenRecordset(strSQL, PBPDataConn, Nothing)

    ' When no rows match, the message is shown and the sub returns before any form is built, so
    ' basPBPDataReport.reportCollection keeps whatever it held before.
    If dsPSDSCompare.Tables("BASE").Rows.Count > 0 Then
      For intCounter = 0 To dsPSDSCompare.Tables("BASE").Rows.Count - 1

        Dim rptVars As New clsPatchReport

        With rptVars
          .PBPVersion = "2022.T1"
          ' Both the version date and the dictionary date come from the same Version_Date value;
          ' only the timestamp and the text columns vary per row.
          .PBPVersionDate = Version_Date
          .PBPDictDate = Version_Date
          .PatchAppDate = dsPSDSCompare.Tables("BASE").Rows(intCounter).Item("APPLYSTAMP").ToString
          ' Concatenating vbNullString makes each field a string before Trim, so the object's text
          ' properties always hold trimmed strings.
          .Target = Trim(dsPSDSCompare.Tables("BASE").Rows(intCounter).Item("PBPTARGET") & vbNullString)
          .Action = Trim(dsPSDSCompare.Tables("BASE").Rows(intCounter).Item("PBPACTION") & vbNullString)
          .UserAction = Trim(dsPSDSCompare.Tables("BASE").Rows(intCounter).Item("USERACTION") & vbNullString)
          .Tag1 = Trim(dsPSDSCompare.Tables("BASE").Rows(intCounter).Item("TAG1") & vbNullString)
          .Tag2 = Trim(dsPSDSCompare.Tables("BASE").Rows(intCounter).Item("TAG2") & vbNullString)
          .Tag3 = Trim(dsPSDSCompare.Tables("BASE").Rows(intCounter).Item("TAG3") & vbNullString)
        End With
        reportCollection.Add(rptVars)
        rptVars = Nothing

      Next
    Else
      MsgBox("There is no Patch History for PBP 2022 to report.")
      Exit Sub
    End If

    ' Publishing the collection here is what gives the later Excel and text exports their data.
    basPBPDataReport.reportCollection = reportCollection

    '' Create Report
    Dim htmlString As String = Nothing
    Dim frmRpt As New frmPBPReportViewer

    htmlString = Patch_Report_to_HTML(reportCollection)

    ' The report type is set and the HTML is loaded before Show, so the form opens with its
    ' content already in place.
    frmRpt.pubRptType = "PATCH"
    'Pass the htmlString to your Viewer Form.
    frmRpt.HTMLViewer.DocumentText = htmlString
    frmRpt.Show()

    reportCollection = Nothing
    Exit Sub

' Any failure in the query, the row mapping or the viewer setup ends here; the error is reported
' in a message box and not passed on to the caller.
MyError:
    MsgBox("Error in RunPatchReport:  " & Err.Description)
  End Sub
  Public Sub ApplyPatches()
    Dim returnBool As Boolean
    Try

    Catch ex As Exception
      Debug.WriteLine(ex.Message)
    End Try
  End Sub
  Private Sub UpdatePatchHistory(ByVal locVersionID As String, ByVal locTarget As String, ByVal locAction As String, ByVal locUserAction As String)

    On Error GoTo MyError

    Dim strSQL As String = Nothing
    Dim invString As String = Nothing
    Dim valString As String = Nothing
    Dim endString As String = Nothing
    Dim testSQL As String = Nothing
    Dim validateSQL As DataSet

    ' Each value has its single quotes doubled so it can sit inside a SQL string literal; the
    ' INSERT below uses the same escaping, so the check and the insert compare identical text.
    testSQL = "SELECT * FROM patch_history WHERE pbpversion = '" & Replace(locVersionID, "'", "''") & "' AND pbptarget = '" & Replace(locTarget, "'", "''") & "' AND pbpaction = '" & Replace(locAction, "'", "''") & "' AND useraction = '" & Replace(locUserAction, "'", "''") & "'"

    invString = "INSERT INTO patch_history (pbpversion,pbptarget,pbpaction,useraction) VALUES ("
    endString = "')"

    validateSQL = Transaction.OpenRecordset(testSQL, PBPDataConn, Nothing)

    ' Inserting only on an empty lookup keeps calls idempotent: calling twice with the same
    ' version, target, action and user action stores one row.
    If validateSQL.Tables("BASE").Rows.Count = 0 Then

      valString = "'" & Replace(locVersionID, "'", "''") & "','"

      ' endString closes the last quoted value and the VALUES list, giving INSERT ... VALUES
      ' ('v','t','a','u').
      strSQL = invString & valString & Replace(locTarget, "'", "''") & "','" & Replace(locAction, "'", "''") & "','" & Replace(locUserAction, "'", "''") & endString

      Call Transaction.TransactionExecute(PBPDataConn, strSQL)
    End If

    ' On an error, control jumps to MyError and this Dispose does not run.
    validateSQL.Dispose()

    Exit Sub

MyError:
    MsgBox("Error in UpdatePatchHistory:  " & Err.Description)
  End Sub
  ''' <summary>
  ''' Writes the shared report to a hidden Excel instance. Row 1 holds a merged, bold title across A
  ''' to D, rows 2 to 4 hold the summary and column labels taken from the first item, and each item
  ''' then fills one row from row 5 on.
  ''' </summary>
  Public Sub Export_Patch_to_Excel(ByRef filename As String)
    Dim xlApp As Excel.Application = Nothing
    Dim xlWorkSheet As Excel.Worksheet = Nothing
    Dim xlWorkBook As Excel.Workbook = Nothing
    Try
      Dim misValue As Object = System.Reflection.Missing.Value
      xlApp = New Excel.Application
      xlWorkBook = xlApp.Workbooks.Add(misValue)
      xlWorkSheet = CType(xlWorkBook.Sheets("Sheet1"), Microsoft.Office.Interop.Excel.Worksheet)

      'Visibility make true if you want to see cell value inserting in real time
      xlApp.Visible = False

      ' create the new style
      Dim xlStyle As Excel.Style = xlApp.ActiveWorkbook.Styles.Add("NewStyle")

      ' action the styles in one step
      With xlStyle
        .Font.Name = "Arial"
        .Font.Size = 11

        ' and while we are at it we add other common styling...
        .HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
        .VerticalAlignment = Excel.XlVAlign.xlVAlignTop
        .WrapText = True
      End With

      'Set Style to each of the Column
      Dim columnRange As Excel.Range = xlApp.Range("A1:D1").EntireColumn
      With columnRange
        .Style = "NewStyle"
        .ColumnWidth = 50
      End With
      Dim headerCreated As Boolean = False
      Dim rowIndex As Integer = 1
      For Each PatchReportLine In reportCollection
        If rowIndex = 1 Then
          Dim HeaderRange As Excel.Range = xlWorkSheet.Range(xlWorkSheet.Cells.Item(rowIndex, 1), xlWorkSheet.Cells.Item(rowIndex, 4))
          With HeaderRange
            .Merge()
            .HorizontalAlignment = XlHAlign.xlHAlignCenter
            .Font.Bold = True
            .Borders.LineStyle = Excel.XlLineStyle.xlContinuous
            .VerticalAlignment = XlVAlign.xlVAlignBottom
            .Value = "PATCH HISTORY REPORT"
          End With
          rowIndex += 1
        End If
        ' The array is indexed by worksheet row: entries 2 to 4 match the rows the header loop
        ' fills, and rows 0, 1 and 5 are not used.
        Dim rptVarsArray(5, 4) As String
        rptVarsArray(2, 0) = "PBP Version: "
        rptVarsArray(2, 1) = CType(PatchReportLine.PBPVersion, String)
        rptVarsArray(2, 2) = "PBP Dictionary Date: "
        rptVarsArray(2, 3) = CType(PatchReportLine.pbpdictdate, String)

        rptVarsArray(3, 0) = "Applied: "
        rptVarsArray(3, 1) = CType(PatchReportLine.patchappdate, String)
        rptVarsArray(3, 2) = "Version Date: "
        rptVarsArray(3, 3) = CType(PatchReportLine.pbpversiondate, String)

        rptVarsArray(4, 0) = "Date/Time"
        rptVarsArray(4, 1) = "Target"
        rptVarsArray(4, 2) = "Action Taken"
        rptVarsArray(4, 3) = "User Action"

        If headerCreated = False Then
          ' Trace for the first item: the title goes to row 1 and rowIndex becomes 2, this loop
          ' fills rows 2, 3 and 4, and the data lands on row 5. The second item skips both blocks
          ' and lands on row 6.
          While rowIndex < 5
            Dim headerColumn As Excel.Range = xlWorkSheet.Range(xlWorkSheet.Cells.Item(rowIndex, 1), xlWorkSheet.Cells.Item(rowIndex, 4))
            With headerColumn
              .Font.Bold = True
              .Item(1, 1).value = rptVarsArray(rowIndex, 0)
              .Item(1, 2).value = rptVarsArray(rowIndex, 1)
              .Item(1, 3).value = rptVarsArray(rowIndex, 2)
              .Item(1, 4).value = rptVarsArray(rowIndex, 3)
            End With
            rowIndex += 1
          End While

          headerCreated = True
        End If

        Dim dataColumn As Excel.Range = xlWorkSheet.Range(xlWorkSheet.Cells.Item(rowIndex, 1), xlWorkSheet.Cells.Item(rowIndex, 4))
        With dataColumn
          .Item(1, 1).value = PatchReportLine.patchappdate
          .Item(1, 2).value = PatchReportLine.target
          .Item(1, 3).value = PatchReportLine.action
          .Item(1, 4).value = PatchReportLine.useraction

        End With
        rowIndex += 1
      Next


      With columnRange
        .Columns.AutoFit()
        .Rows.AutoFit()
      End With

      ' release object references.
      xlWorkSheet.SaveAs(filename, misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue, misValue)
      xlWorkBook.Close(misValue, misValue, misValue)
    Catch ex As Exception
      FuOKMsgBox("Oops! Error!" & ex.Message)
    Finally
      ' This runs on success and on error; turning alerts off keeps Quit from stopping at a save
      ' prompt.
      If xlApp IsNot Nothing Then
        xlApp.DisplayAlerts = False
        xlApp.Quit()
      End If

      releaseObject(xlApp)
      releaseObject(xlWorkBook)
      releaseObject(xlWorkSheet)
    End Try

  End Sub

  ''' <summary>
  ''' ReleaseComObject drops the runtime's reference to the COM object, and GC.Collect runs on every
  ''' call, whether or not the release succeeded.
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
  ''' Builds a single HTML page: the header template is added once, filled from the first item, and
  ''' each item then adds one table row. An empty collection gives only the closing tags.
  ''' </summary>
  Public Function Patch_Report_to_HTML(ByVal datacollection As Collection) As String
    Dim firstIteration As Boolean = False

    Dim strAllText As New StringBuilder
    Dim headerHTML As String = "<head><title>Patch History Report</title><style>body{width:80%;}table{width: 100%;}#line{border-bottom: 1px solid #000000;}th, td{padding-bottom: 5px; padding-top: 5px;}tr td{font-size:11px;}.label{font-style: italic; font-weight: bold; text-align: right;}#columnlabels{font-size:16px; font-weight:bold;}</style></head><body><table role=""presentation""><tr><th id=""line"" colspan=""6"">Patch History Report</th></tr><tr><td class=""label"">PBP Version:</td><td>@pbpversionnumber</td><td class=""label"">PBP Dictionary Date:</td><td>@pbpdictdate</td><td class=""label"">Applied:</td><td>@applicationdate</td></tr><tr><td class=""label"">Version Date:</td><td>@versiondate</td></table><table role=""presentation""><tr><td id=""columnlabels"">Date/Time</td><td id=""columnlabels"">Target</td><td id=""columnlabels"">Action Taken</td><td id=""columnlabels"">User Action</td></tr>"
    Dim detailLoopHTML As String = "<tr><td>@date</td><td>@target</td><td>@actiontaken</td><td>@useraction</td></tr>"
    For Each PatchReportLine In datacollection
      If firstIteration = False Then
        strAllText.Append(headerHTML)
        ' StringBuilder.Replace searches the whole buffer, which at this point holds only the
        ' header, so detail rows added later are never touched by these replacements.
        strAllText.Replace("@pbpversionnumber", PatchReportLine.PBPVersion)
        strAllText.Replace("@pbpdictdate", PatchReportLine.PBPDictDate)
        strAllText.Replace("@applicationdate", PatchReportLine.PatchAppDate)
        strAllText.Replace("@versiondate", PatchReportLine.PBPVersionDate)
        firstIteration = True
      End If
      ' Each row starts from a fresh copy of the template, with its four placeholders replaced
      ' through chained String.Replace calls.
      strAllText.Append(detailLoopHTML.Replace("@date", PatchReportLine.PatchAppDate).Replace("@target", PatchReportLine.target).Replace("@actiontaken", PatchReportLine.Action).Replace("@useraction", PatchReportLine.UserAction))
    Next
    strAllText.Append("</table></body>")
    Return strAllText.ToString()
  End Function

  ''' <summary>
  ''' Writes a title line, then four summary lines from the first item, then four labelled lines per
  ''' item. StreamWriter overwrites any existing file, and Using closes it even if a write fails.
  ''' </summary>
  Public Sub Export_Patch_to_Text(ByVal filename As String)
    Dim firstIteration As Boolean = False

    Using writer As New System.IO.StreamWriter(filename)
      writer.WriteLine("PATCH HISTORY REPORT")
      For Each PatchReportLine In reportCollection
        If firstIteration = False Then
          writer.WriteLine("PBP Version: " & PatchReportLine.PBPVersion)
          writer.WriteLine("PBP Dictionary Date: " & PatchReportLine.pbpdictdate)
          writer.WriteLine("Applied: " & PatchReportLine.patchappdate)
          writer.WriteLine("Version Date: " & PatchReportLine.pbpversiondate)
          firstIteration = True
        End If
        writer.WriteLine("Date: " & PatchReportLine.patchappdate)
        writer.WriteLine("Target: " & PatchReportLine.target)
        writer.WriteLine("Action Taken: " & PatchReportLine.action)
        writer.WriteLine("User Action: " & PatchReportLine.useraction)
      Next
    End Using
  End Sub
End Module
