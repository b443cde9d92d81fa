' Builds the rows of a plan's data report as clsDataRpt objects in a caller-owned Collection, and
' supplies small text and file helpers for that report. GeneratePlanHeader turns one BASE row into
' the plan system information block. ProcessStepUps reads step-up field definitions from the
' dictionary database, loads each step table's row for the current case and passes non-blank
' values on to GetPBPData. Both methods share the caller's locrptorder and locgrporder counters by
' reference. Each added row consumes the next locrptorder value, which is also its Collection key,
' so the counter must not repeat across calls or Add raises an error.
Imports Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6
Imports System.IO
Imports System.Data.SqlClient
Imports Excel = Microsoft.Office.Interop.Excel

Imports Softrams

Partial Module basPBPDataReport


    ''' <summary>
    ''' Adds one header row plus optional rows for every non-blank timestamp, all under a single new
    ''' screen number, since locgrporder rises once per call. Each row's order number is claimed
    ''' just before the row is built, so skipped rows leave no gaps. Returns True when the end is
    ''' reached.
    ''' </summary>
    Private Function GeneratePlanHeader(ByRef tempdyna As DataSet, ByRef locQID As String, ByRef locrptorder As Integer, ByRef locgrporder As Integer, ByRef RptCollection As Collection, ByVal CurrentRow As Integer) As Boolean
        GeneratePlanHeader = False


        ' With ShowErrors on, a message is shown and the function returns False. Otherwise Resume
        ' Next continues after the failing statement, so the result can still be True.
        On Error GoTo ErrorHandler
        Dim tempRptData As clsDataRpt

        locrptorder = locrptorder + 1
        locgrporder = locgrporder + 1

        tempRptData = New clsDataRpt
        With tempRptData
            ' The QID is split by position: characters 1–5, 6–8, then the rest. For "H1234001000"
            ' that gives "H1234", "001" and Val("000") = 0, which Str renders as " 0" with a
            ' leading space.
            .Hnumber = Mid(locQID, 1, 5)
            .PlanID = Mid(locQID, 6, 3)
            .SegmentID = Str(Val(Mid(locQID, 9)))
            .ScreenID = locgrporder
            .OrderID = locrptorder
            .ReptHeadr = "PLAN SYSTEM INFORMATION "
            .ReptTitle = LJust("Last entry Date:", 20)
            ' Concatenating with Nothing turns a DBNull column into an empty string instead of
            ' raising an error. LJust then pads the value to 13 characters.
            .ReptData = LJust(tempdyna.Tables("BASE").Rows(CurrentRow).Item("ABSTDATE") & Nothing, 13)
        End With
        ' The key is OrderID, so a reused order number makes Add raise an error.
        RptCollection.Add(tempRptData, tempRptData.OrderID)
        tempRptData = Nothing
        ' In VB string comparison Nothing equals "", so this row is added only when revtime is
        ' non-empty.
        If tempdyna.Tables("BASE").Rows(CurrentRow).Item("revtime") & Nothing <> Nothing Then
            locrptorder = locrptorder + 1
            tempRptData = New clsDataRpt
            With tempRptData
                .Hnumber = Mid(locQID, 1, 5)
                .PlanID = Mid(locQID, 6, 3)
                .SegmentID = Str(Val(Mid(locQID, 9)))
                .ScreenID = locgrporder
                .OrderID = locrptorder
                .ReptHeadr = Nothing
                .ReptTitle = LJust("Data entry Time:", 20)
                .ReptData = LJust(tempdyna.Tables("BASE").Rows(CurrentRow).Item("revtime") & Nothing, 13)
            End With
            RptCollection.Add(tempRptData, tempRptData.OrderID)
            tempRptData = Nothing
        End If

        locrptorder = locrptorder + 1
        tempRptData = New clsDataRpt
        With tempRptData
            .Hnumber = Mid(locQID, 1, 5)
            .PlanID = Mid(locQID, 6, 3)
            .SegmentID = Str(Val(Mid(locQID, 9)))
            .ScreenID = locgrporder
            .OrderID = locrptorder
            .ReptHeadr = Nothing
            .ReptTitle = LJust("PBP Software Version:", 20)
            ' This value is a fixed literal, not read from the data row.
            .ReptData = LJust("2022.T1", 13)
        End With
        RptCollection.Add(tempRptData, tempRptData.OrderID)
        tempRptData = Nothing

        ' Both conditions are evaluated, because And does not short-circuit. The row appears only
        ' for a non-blank CMPLTN_DT on a row whose trimmed status_a is "4".
        If (Trim(tempdyna.Tables("BASE").Rows(CurrentRow).Item("CMPLTN_DT") & Nothing) <> vbNullString) And (Trim(tempdyna.Tables("BASE").Rows(CurrentRow).Item("status_a") & Nothing) = "4") Then
            locrptorder = locrptorder + 1
            tempRptData = New clsDataRpt
            With tempRptData
                .Hnumber = Mid(locQID, 1, 5)
                .PlanID = Mid(locQID, 6, 3)
                .SegmentID = Str(Val(Mid(locQID, 9)))
                .ScreenID = locgrporder
                .OrderID = locrptorder
                .ReptHeadr = Nothing
                ' This title is longer than 20 characters, so LJust returns it unpadded and its
                ' column will not line up with the shorter titles.
                .ReptTitle = LJust("Plan Ready for Upload Timestamp:", 20)
                .ReptData = LJust(tempdyna.Tables("BASE").Rows(CurrentRow).Item("CMPLTN_DT") & Nothing, 13)
            End With
            RptCollection.Add(tempRptData, tempRptData.OrderID)
            tempRptData = Nothing
        End If

        ' Each remaining timestamp follows the same pattern. A blank or null column adds no row
        ' and consumes no order number.
        If Trim(tempdyna.Tables("BASE").Rows(CurrentRow).Item("BPT_MA_DT") & Nothing) <> vbNullString Then
            locrptorder = locrptorder + 1
            tempRptData = New clsDataRpt
            With tempRptData
                .Hnumber = Mid(locQID, 1, 5)
                .PlanID = Mid(locQID, 6, 3)
                .SegmentID = Str(Val(Mid(locQID, 9)))
                .ScreenID = locgrporder
                .OrderID = locrptorder
                .ReptHeadr = Nothing
                .ReptTitle = LJust("MA BPT Timestamp:", 20)
                .ReptData = LJust(tempdyna.Tables("BASE").Rows(CurrentRow).Item("BPT_MA_DT") & Nothing, 13)
            End With
            RptCollection.Add(tempRptData, tempRptData.OrderID)
            tempRptData = Nothing
        End If

        If Trim(tempdyna.Tables("BASE").Rows(CurrentRow).Item("BPT_PD_DT") & Nothing) <> vbNullString Then
            locrptorder = locrptorder + 1
            tempRptData = New clsDataRpt
            With tempRptData
                .Hnumber = Mid(locQID, 1, 5)
                .PlanID = Mid(locQID, 6, 3)
                .SegmentID = Str(Val(Mid(locQID, 9)))
                .ScreenID = locgrporder
                .OrderID = locrptorder
                .ReptHeadr = Nothing
                .ReptTitle = LJust("PD BPT Timestamp:", 20)
                .ReptData = LJust(tempdyna.Tables("BASE").Rows(CurrentRow).Item("BPT_PD_DT") & Nothing, 13)
            End With
            RptCollection.Add(tempRptData, tempRptData.OrderID)
            tempRptData = Nothing
        End If

        If Trim(tempdyna.Tables("BASE").Rows(CurrentRow).Item("BPT_MSA_DT") & Nothing) <> vbNullString Then
            locrptorder = locrptorder + 1
            tempRptData = New clsDataRpt
            With tempRptData
                .Hnumber = Mid(locQID, 1, 5)
                .PlanID = Mid(locQID, 6, 3)
                .SegmentID = Str(Val(Mid(locQID, 9)))
                .ScreenID = locgrporder
                .OrderID = locrptorder
                .ReptHeadr = Nothing
                .ReptTitle = LJust("MSA BPT Timestamp:", 20)
                .ReptData = LJust(tempdyna.Tables("BASE").Rows(CurrentRow).Item("BPT_MSA_DT") & Nothing, 13)
            End With
            RptCollection.Add(tempRptData, tempRptData.OrderID)
            tempRptData = Nothing
        End If

        If Trim(tempdyna.Tables("BASE").Rows(CurrentRow).Item("UPLOAD_DT") & Nothing) <> vbNullString Then
            locrptorder = locrptorder + 1
            tempRptData = New clsDataRpt
            With tempRptData
                .Hnumber = Mid(locQID, 1, 5)
                .PlanID = Mid(locQID, 6, 3)
                .SegmentID = Str(Val(Mid(locQID, 9)))
                .ScreenID = locgrporder
                .OrderID = locrptorder
                .ReptHeadr = Nothing
                .ReptTitle = LJust("Last Upload File Creation Timestamp:", 20)
                .ReptData = LJust(tempdyna.Tables("BASE").Rows(CurrentRow).Item("UPLOAD_DT") & Nothing, 13)
            End With
            RptCollection.Add(tempRptData, tempRptData.OrderID)
            tempRptData = Nothing
        End If

        If Trim(tempdyna.Tables("BASE").Rows(CurrentRow).Item("UPLOADED") & Nothing) <> vbNullString Then
            locrptorder = locrptorder + 1
            tempRptData = New clsDataRpt
            With tempRptData
                .Hnumber = Mid(locQID, 1, 5)
                .PlanID = Mid(locQID, 6, 3)
                .SegmentID = Str(Val(Mid(locQID, 9)))
                .ScreenID = locgrporder
                .OrderID = locrptorder
                .ReptHeadr = Nothing
                .ReptTitle = LJust("Upload Status:", 20)
                .ReptData = LJust(tempdyna.Tables("BASE").Rows(CurrentRow).Item("UPLOADED") & Nothing, 13)
            End With
            RptCollection.Add(tempRptData, tempRptData.OrderID)
            tempRptData = Nothing
        End If

        GeneratePlanHeader = True

        Exit Function
ErrorHandler:
        If ShowErrors = True Then
            MsgBox("An error has occurred in GeneratePlanHeader.  Please see your System Administrator." & vbCrLf & "Error:" & Err.Description & " (" & Trim(Str(Err.Number)) & ")")
        Else
            Resume Next
        End If
        GeneratePlanHeader = False
    End Function

    ''' <summary>
    ''' Runs one dictionary query over the step screensets named in locStepUpCats, which is inserted
    ''' into the SQL unchanged and so must already be a quoted, comma-separated list. Rows are
    ''' walked in screenset, screen and view order. A change of view screen triggers a header lookup
    ''' and a new group number. Values are then read from the step table chosen by the field-name
    ''' prefix.
    ''' </summary>
    Private Sub ProcessStepUps(ByRef loccurrentcase As String, ByRef locrptorder As Integer, ByRef locgrporder As Integer, ByRef locSelectBSubcats() As Boolean, ByRef prnheadrflg As Boolean, ByRef newHeadrStr As String, ByRef locStepUpCats As String, ByRef RptCollection As Collection, ByRef SectsSelected As Collection)
        Dim newHeadrStr_bak As String
        Dim loctemp As String
        Dim varvalue As String
        Dim varinc As Integer
        Dim dfltrs As DataSet = Nothing
        Dim preventry As String
        Dim datadfltrs As DataSet = Nothing
        Dim prevData As String
        Dim SourceTable As String = Nothing
        Dim SQLStr As String
        Dim loccontinue As Boolean

        On Error GoTo ErrorHandler
        ' Keeps the incoming header text so each screen name is appended to the original header,
        ' not to the previous screen's name.
        newHeadrStr_bak = newHeadrStr
        preventry = Nothing
        prevData = Nothing
        loccontinue = True

        SQLStr = "select a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,a.fielddata,a.fieldvalue,a.tag, " &
        "b.fieldname as view_fieldname,b.screenname as view_screenname," &
        "c.screensetname,c.order,c.screenlevel,c.screenname,c.title as screentitle,c.tag as screenleveltag,c.fieldtitle as screen_fieldtitle," &
        "d.screensetname as screenset_screensetname,d.order from master" &
        " a, views b, screenlevel_xwalktest c, screensets d" &
        " where a.fieldname = b.fieldname" &
        " and b.screenname = c.screenname" &
        " and c.screensetname = d.screensetname" &
        " and c.screensetname LIKE 'STEP%' and a.edittype <> 4 and a.edittype <> 21 " &
        "and c.SCREENSETNAME IN (" & locStepUpCats & ")" &
        " order by d.order,c.order,b.order"

        dfltrs = OpenRecordset(SQLStr, PBPDictConn, Nothing)
        varinc = 0

        ' The sentinel differs from real screen names, so the first row is treated as a screen
        ' change.
        Dim prevstepscn As String = "xyaac"
        Dim preventrystep As String = "xyaac"
        For i As Integer = 0 To dfltrs.Tables("BASE").Rows.Count - 1
            With dfltrs.Tables("BASE").Rows(i)
                ' Excluded fields jump straight to the next row, skipping the prevstepscn update
                ' below. For the four notes fields only, the screen header is still refreshed
                ' first.
                If ExcludeVarFromReport(UCase(Trim(dfltrs.Tables("BASE").Rows(i).Item("fieldname") & Nothing)), True, SectsSelected, locSelectBSubcats, dfltrs, i) Then
                    Dim sMRTong As String = ";PBP_B7B_NOTES;"
                    sMRTong &= ";PBP_B17B_NOTES;"
                    sMRTong &= ";PBP_B18A_NOTES;"
                    sMRTong &= ";MRX_B_NOTES;"
                    ' The list is delimited by semicolons so only whole names match. For example
                    ' ";PBP_B7B_NOTES;" is found, while a longer name sharing that prefix is not.
                    If InStr(sMRTong, ";" & UCase(Trim(.Item("fieldname") & ";"))) > 0 Then
                        loctemp = vbNullString
                        loccontinue = GetScreenName(loctemp, dfltrs, locrptorder, locSelectBSubcats, SectsSelected, i, 0, 99)
                        If loccontinue Then
                            prnheadrflg = True
                            newHeadrStr = newHeadrStr_bak & Space(1) & UCase(loctemp)
                        End If
                    End If
                    GoTo continueprocess
                End If

                ' GetScreenName decides whether this screen is printed. Its result stays in
                ' loccontinue for the later rows of the same screen, while locgrporder rises on
                ' every screen change, printed or not.
                If prevstepscn <> (.Item("view_screenname") & Nothing) Then
                    loctemp = vbNullString
                    loccontinue = GetScreenName(loctemp, dfltrs, locrptorder, locSelectBSubcats, SectsSelected, i, 0, 99)
                    If loccontinue Then
                        prnheadrflg = True
                        newHeadrStr = newHeadrStr_bak & Space(1) & UCase(loctemp)
                    End If
                    locgrporder += 1
                End If

                If loccontinue Then
                    varinc = 0
                    preventry = Nothing

                    ' Only the first eight characters choose the table. In Case Else, SourceTable
                    ' keeps the value from the previous row, or Nothing before any match.
                    Select Case Mid(.Item("fieldname") & Nothing, 1, 8)

                        'STEP 7, 10, 16, 17, 18 BEGIN
                    Case "PBP_B7B_" : SourceTable = "STEP7B"
                    Case "PBP_B7F_" : SourceTable = "STEP7F"
                        'not all step 10b varaibles are regular step up.  (The ones that start with 'gv' are not step up)
                    Case "PBP_B10B" : SourceTable = "STEP10B"
                    Case "PBP_B16A" : SourceTable = "STEP16A"
                    Case "PBP_B16B" : SourceTable = "STEP16B"
                    Case "PBP_B17A" : SourceTable = "STEP17A"
                    Case "PBP_B17B" : SourceTable = "STEP17B"
                    Case "PBP_B18A" : SourceTable = "STEP18A"
                    Case "PBP_B18B" : SourceTable = "STEP18B"

                        'hack because standard practice (when there is no data for a given variable in replicate table) it reads from master table for that portions
                        'of the report.  This definately does not work for step up vars that are not in the step up tables
                    Case Else
                    End Select

                    'if the hnumber from the entry just reviewed changes, we must requery the proper temp table for a new set of data
                    If (.Item("edittype") <> 5) And (.Item("edittype") <> 4) And (.Item("edittype") <> 21) Then
                        ' Because rows arrive grouped by screenset, the step table is queried
                        ' again only when the source table changes. Any earlier DataSet is
                        ' disposed first.
                        If prevData <> Trim(SourceTable) Then
                            If datadfltrs Is Nothing Then
                            Else
                                datadfltrs.Dispose()
                                Err.Clear()
                            End If
                            ' Single quotes in the case id are doubled so the literal stays well
                            ' formed.
                            datadfltrs = OpenRecordset("SELECT * FROM " & Trim(SourceTable) & " WHERE squishid = '" & Replace(loccurrentcase, "'", "''") & "'", PBPDataConn, Nothing)
                            prevData = Trim(SourceTable)
                        End If
                        varinc = 0
                        varvalue = Nothing
                        ' The column is looked up by the field's own name in the first row of the
                        ' step data. If that table has no row for the case, the error handler
                        ' resumes here with varvalue still Nothing, so nothing is printed.
                        varvalue = Trim(datadfltrs.Tables("BASE").Rows(0).Item(.Item("fieldname") & Nothing) & Nothing)
                        ' Fields with edittype 5 match neither branch and are neither looked up
                        ' nor printed. Edittypes 4 and 21 are already filtered out by the SQL.
                        If varvalue <> Nothing Then GetPBPData(dfltrs, varvalue, varinc, .Item("fieldtitle"), CurrentCase, locrptorder, locgrporder, prnheadrflg, newHeadrStr, RptCollection, i, .Item("fieldname"))

                    ElseIf (.Item("edittype") = 4) Or (.Item("edittype") = 21) Then
                        GoTo skipentry
                    End If
skipentry:
                End If
                prevstepscn = .Item("view_screenname") & Nothing
            End With
continueprocess:
        Next i
        dfltrs.Dispose()
        Exit Sub

' Both branches resume at the next statement, so a failure on one field does not stop the loop.
ErrorHandler:
        If ShowErrors Then
            Resume Next
        Else
            Resume Next
        End If
    End Sub

    ''' <summary>
    ''' Pads a with trailing spaces to width b and returns strings already longer than b unchanged.
    ''' For example, LJust("Upload Status:", 20) returns the 14-character title plus 6 spaces.
    ''' </summary>
    Private Function LJust(ByVal a As String, ByVal b As Integer) As String
        On Error GoTo L0

        Select Case b - Len(a)
            Case Is < 0
                LJust = a
            Case Else
                LJust = a & Space(b - Len(a))
        End Select
L0:
        Exit Function
    End Function

    ''' <summary>
    ''' Scans backward from position num for locChar and returns where it was found. If only
    ''' position 1 matches, or nothing does, it returns num. For "ab cd ef" with num 7 and " ", it
    ''' checks "e" and then finds the space at position 6. A num below 1 makes Mid fail, and the
    ''' function returns 0.
    ''' </summary>
    Public Function FindStringCutoff(ByVal word As String, ByVal num As Integer, ByVal locChar As String) As Integer
        On Error GoTo Err_cmd

        Dim i As Integer
        Dim loc As String

        i = num
        loc = Mid(word, i, 1)

        Do While (loc <> locChar And i > 1)
            i -= 1
            loc = Mid(word, i, 1)
        Loop

        If (i > 1) Then
            Return i
        Else
            Return num
        End If

Err_cmd:
    End Function

    ''' <summary>
    ''' Only trailing carriage returns are removed, and num plays no part in the result.
    ''' </summary>
    Public Function PrintJustify(ByRef rptstr As String, ByVal num As Integer) As String
        PrintJustify = rptstr.TrimEnd(Chr(13))
    End Function

    ''' <summary>
    ''' Splits loceditdata on ";" into file, table, string and code fields, numbered 0 to 3 by
    ''' ParseChar. It then looks for the file in locdir and then in locapppath, redirecting locdir
    ''' to the application path when the file is found only there. The caller's locdir can therefore
    ''' change.
    ''' </summary>
    Private Function InitializeExternalList(ByRef loceditdata As String,
                                            ByRef lfile As String,
                                            ByRef ltable As String,
                                            ByRef lstr As String,
                                            ByRef lcode As String,
                                            ByRef locdir As String,
                                            ByRef locapppath As String) As Boolean
        On Error GoTo e

        lfile = ParseChar(loceditdata, 0, ";")
        ltable = ParseChar(loceditdata, 1, ";")
        lstr = ParseChar(loceditdata, 2, ";")
        lcode = ParseChar(loceditdata, 3, ";")
        If My.Computer.FileSystem.FileExists(locdir & lfile) Then
            'continue on
        Else
            If My.Computer.FileSystem.FileExists(locapppath & lfile) Then
                locdir = locapppath
            Else
                ' At this point the file is missing from both places, so both checks show their
                ' message before returning False.
                If My.Computer.FileSystem.FileExists(locdir & lfile) = False Then
                    MsgBox("Option (External) file " & locdir & lfile & " does not exist.")
                End If
                If My.Computer.FileSystem.FileExists(locapppath & lfile) = False Then
                    MsgBox("Option (External) file " & locapppath & lfile & " does not exist.")
                End If
                Return False
            End If
        End If
        Return True
' An error jumps here and the function ends with the default result, False.
e:
    End Function

End Module
