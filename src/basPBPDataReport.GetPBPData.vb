' Turns one data-dictionary row and its stored answer into at most one report line. GetPBPData
' reads the row's list columns and edit type from the "BASE" table and picks a formatting rule by
' edit type. It then builds a title and a value and, when the value is not blank, appends a
' clsDataRpt to the caller's collection, keyed by a running order number. The caller owns the
' shared state passed by reference: the order counter, the pending-header flag and text, and the
' collection. The counter advances and the flag clears only when a row is actually added, and some
' edit types also rewrite fieldval in place or query a lookup table.
Imports System.Reflection
Imports Microsoft.VisualBasic.Strings
Imports System.Windows.Forms
Imports System.IO.Path
Imports Excel = Microsoft.Office.Interop.Excel 'add a reference in project to Microsoft.Excel 14.0 object library (in .Net tab) 
Imports DataTable = System.Data.DataTable
Imports Softrams.AccessHelper
Imports Softrams.AccessHelper.AccessHelper
Imports System.Data.SqlTypes
Imports System.Security.Principal
Imports System.ComponentModel

Partial Module basPBPDataReport
    ''' <summary>
    ''' Longest title kept; longer titles are cut to their first 300 characters with Mid$. Values
    ''' use a separate fixed width of 110 in the branches below.
    ''' </summary>
    Private Const MAXTITLELEN As Int32 = 300

    ''' <summary>
    ''' Called once per dictionary row: CurrentRow indexes the "BASE" table of dictionary, fieldval
    ''' is that row's answer and fieldname the field's name. Results flow back only through ByRef
    ''' arguments. locrptorder rises by one per row added, prnheadrflg is cleared once newHeadrStr
    ''' has been attached, and fieldval may be replaced by display text (edit type "1") or cleared
    ''' on error. CurrentCase supplies the identifying columns of every row added.
    ''' </summary>
    Private Sub GetPBPData(ByRef dictionary As DataSet,
                                  ByRef fieldval As String,
                                  ByRef indent As Integer,
                                  ByRef loctitle As String,
                                  ByRef CurrentCase As String,
                                  ByRef locrptorder As Int32,
                                  ByRef locgrporder As Int32,
                                  ByRef prnheadrflg As Boolean,
                                  ByRef newHeadrStr As String,
                                  ByRef RptCollection As Collection,
                                  ByVal CurrentRow As Integer,
                                  ByRef fieldname As String)
        Dim RptRow As clsDataRpt
        Dim tempfieldval As String = Nothing : Dim loopint As Integer
        Dim golookup As String = Nothing
        Dim govalue As String = Nothing
        Dim tempfieldname2 As String = Nothing : Dim InitList As String = Nothing
        Dim printdata As String

        ' Any runtime error, including a repeated collection key or a failed query, jumps to
        ' ErrorRtn at the bottom.
        On Error GoTo ErrorRtn

        ' Appending Nothing turns a null column into an empty string before Trim. In edit type
        ' "1", fielddata holds the display texts and fieldvalue the matching codes, both
        ' ';'-separated and paired by position.
        Dim locfieldval As String = Trim(dictionary.Tables("BASE").Rows(CurrentRow).Item("fielddata") & Nothing)
        Dim locfieldvalue As String = Trim(dictionary.Tables("BASE").Rows(CurrentRow).Item("fieldvalue") & Nothing)
        Dim locedittype As String = dictionary.Tables("BASE").Rows(CurrentRow).Item("edittype")
        Dim dr As Integer
        Dim retfieldval As String
        Dim printtitle As String = Nothing
        Dim printval As String = Nothing
        Dim pcount As Integer

        ' Each edit type formats differently, and every branch that adds a row ends with its own
        ' copy of the same row-building block, so a change to the row layout has to be made in
        ' each branch.
        Select Case locedittype
            Case "1"
                printtitle = Nothing
                printval = Nothing

                ' Positions are counted with CountFor on the text list. At each position the code
                ' is compared case-insensitively after trimming, and on the first match fieldval
                ' is replaced by the text at the same position, which the caller also sees. With
                ' no match, fieldval keeps its raw code.
                pcount = CountFor(locfieldval & "", ";")

                For loopint = 0 To pcount - 1
                    If UCase(Trim(ParseChar(locfieldvalue & "", loopint, ";"))) = UCase(Trim(fieldval)) Then
                        fieldval = ParseChar(locfieldval & "", loopint, ";")
                        Exit For
                    End If
                Next

                ' Four-way split on lengths: a title over MAXTITLELEN is cut, and a value over 110
                ' characters goes through PrintJustify at width 110 instead of being used as is.
                ' Example: a 350-character title with a 40-character value takes the second
                ' branch, keeping the first 300 title characters and the trimmed value.
                If Len(Trim(loctitle)) <= MAXTITLELEN And Len(Trim(fieldval)) <= 110 Then
                    printtitle = Trim(loctitle) & ""
                    printval = Trim(fieldval) & ""
                ElseIf Len(Trim(loctitle)) > MAXTITLELEN And Len(Trim(fieldval)) <= 110 Then
                    printtitle = Mid$(loctitle & "", 1, MAXTITLELEN)
                    printval = Trim(fieldval) & ""
                ElseIf Len(Trim(loctitle)) <= MAXTITLELEN And Len(Trim(fieldval)) > 110 Then
                    printtitle = Trim(loctitle) & ""
                    printval = PrintJustify(fieldval & "", 110)
                Else
                    printtitle = Mid$(loctitle & "", 1, MAXTITLELEN)
                    printval = PrintJustify(fieldval & "", 110)
                End If

                ' The tier comes from the last character of fieldname, not from where "_T2" or
                ' "_T3" appears. "X_T3" gets " (for Tier 3)", while "X_T2_A" gets nothing. The
                ' text goes in just before the last ':' or '?' in the title. A title with neither
                ' gets the text at its end.
                If InStr(fieldname, "_T2") > 0 Or InStr(fieldname, "_T3") > 0 Then
                    Dim tierAt As Integer = printtitle.LastIndexOfAny(":?".ToCharArray)
                    If tierAt < 0 Then tierAt = printtitle.Length
                    Select Case Val(Mid(fieldname, fieldname.Length, 1))
                        Case 2
                            printtitle = printtitle.Insert(tierAt, " (for Tier 2)")
                        Case 3
                            printtitle = printtitle.Insert(tierAt, " (for Tier 3)")
                    End Select
                End If

                ' Comparing with Nothing treats it as an empty string, so a blank or all-space
                ' value adds no row, leaves locrptorder unchanged and keeps prnheadrflg set for
                ' the next row that is added.
                If Trim(printval) & "" <> Nothing Then
                    locrptorder = locrptorder + 1
                    RptRow = New clsDataRpt
                    ' CurrentCase is split by position into characters 1-5, 6-8 and 9 onward. For
                    ' "ABCDE001002" that gives "ABCDE", "001" and Str(Val("002")) = " 2". Str puts
                    ' a leading space before a non-negative number, and a missing tail gives " 0".
                    RptRow.Hnumber = Mid(CurrentCase, 1, 5)
                    RptRow.PlanID = Mid(CurrentCase, 6, 3)
                    RptRow.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                    RptRow.ScreenID = locgrporder
                    RptRow.OrderID = locrptorder
                    ' Only the first row added after the caller sets prnheadrflg carries
                    ' newHeadrStr; clearing the ByRef flag keeps later rows header-free until the
                    ' caller sets it again.
                    If prnheadrflg Then
                        prnheadrflg = False
                        RptRow.ReptHeadr = newHeadrStr
                    Else
                        RptRow.ReptHeadr = Nothing
                    End If
                    RptRow.ReptTitle = printtitle
                    RptRow.ReptData = printval
                    ' The key is the freshly incremented order number. A key already in the
                    ' collection raises an error, which is handled at ErrorRtn.
                    RptCollection.Add(Item:=RptRow, Key:=RptRow.OrderID & "")
                    RptRow = Nothing
                End If
            Case "2"
                dr = 0 : retfieldval = Nothing
                printtitle = Nothing
                printval = Nothing

                ' Here the title is trimmed before it is cut, unlike edit type "1", which cuts the
                ' untrimmed title.
                If Len(Trim(loctitle)) > MAXTITLELEN Then
                    printtitle = Mid$(Trim(loctitle) & "", 1, MAXTITLELEN)
                Else
                    printtitle = Trim(loctitle) & ""
                End If

                ' fieldval is read as a string of flags, one character per list position, and each
                ' "1" selects an entry of the ';' list. With the NOLSBF tag, flag position p
                ' selects zero-based entry p-1. Without it, position 1 selects entry CountFor-1,
                ' held in retfieldval for the end, and position p selects entry p-2. Example
                ' without the tag: "101" selects entry 1 in the loop and the held entry
                ' afterwards.
                For loopint = 1 To Len(fieldval)
                    tempfieldval = Nothing
                    If Mid(fieldval, loopint, 1) = "1" Then
                        If InStr(dictionary.Tables("BASE").Rows(CurrentRow).Item("tag") & Nothing, "NOLSBF") > 0 Then
                            tempfieldval = tempfieldval & ParseChar(locfieldval & "", loopint - 1, ";") & vbCrLf
                        ElseIf loopint = 1 Then
                            dr = CountFor(locfieldval & "", ";")
                            retfieldval = ParseChar(locfieldval & "", dr - 1, ";") & vbCrLf
                            tempfieldval = Nothing
                        Else
                            tempfieldval = tempfieldval & ParseChar(locfieldval & "", loopint - 2, ";") & vbCrLf
                        End If
                        ' VB Trim strips spaces only, so the vbCrLf appended above survives. Each
                        ' selected entry, prefixed with ": ", ends its own line, and the line
                        ' break also counts toward the 110-character test.
                        If tempfieldval <> Nothing Then
                            If Len(Trim(tempfieldval)) > 110 Then
                                printval = printval & PrintJustify(": " & Trim(tempfieldval) & "", 110)
                            Else
                                printval = printval & ": " & Trim(tempfieldval) & ""
                            End If
                        End If
                    End If
                Next

                ' The entry picked by the first flag is appended after all others, so when present
                ' it prints last. Under NOLSBF nothing was held back, and the empty branch skips
                ' this step.
                If InStr(dictionary.Tables("BASE").Rows(CurrentRow).Item("tag") & Nothing, "NOLSBF") > 0 Then
                ElseIf retfieldval <> Nothing Then
                    tempfieldval = retfieldval

                    If Len(Trim(tempfieldval)) > 110 Then
                        printval = printval & PrintJustify(": " & Trim(tempfieldval) & "", 110)
                    Else
                        printval = printval & ": " & Trim(tempfieldval) & ""
                    End If
                End If

                If Trim(printval) & "" <> Nothing Then
                    locrptorder = locrptorder + 1
                    RptRow = New clsDataRpt
                    RptRow.Hnumber = Mid(CurrentCase, 1, 5)
                    RptRow.PlanID = Mid(CurrentCase, 6, 3)
                    RptRow.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                    RptRow.ScreenID = locgrporder
                    RptRow.OrderID = locrptorder
                    If prnheadrflg Then
                        prnheadrflg = False
                        RptRow.ReptHeadr = newHeadrStr
                    Else
                        RptRow.ReptHeadr = Nothing
                    End If
                    RptRow.ReptTitle = printtitle
                    RptRow.ReptData = printval
                    RptCollection.Add(Item:=RptRow, Key:=RptRow.OrderID & "")
                    RptRow = Nothing
                End If
            Case "3"
                dr = 0 : retfieldval = Nothing
                printtitle = Nothing
                printval = Nothing

                If Len(Trim(loctitle)) > MAXTITLELEN Then
                    printtitle = Mid$(Trim(loctitle) & "", 1, MAXTITLELEN)
                Else
                    printtitle = Trim(loctitle) & ""
                End If

                ' Each item's Value is a clsLookup whose govalue is matched against the answer and
                ' whose golookup text is printed.
                Dim vl = Build_Picklist_Lookup(locfieldval, fieldname)
                Dim lookitem As New clsSuperVar.clsLookup
                For loopint = 0 To vl.Count - 1
                    lookitem = vl.Item(loopint).Value

                    tempfieldval = Nothing
                    ' A code matches only when ';' follows it in fieldval; the ';' prefixed here
                    ' covers the first entry. So "A;B;" matches "B", while "A;B" does not, and
                    ' neither does "AB;". Output follows the lookup list's order, not the order of
                    ' codes in fieldval.
                    If InStr(";" & fieldval, ";" & lookitem.govalue & ";") > 0 Then
                        tempfieldval = tempfieldval & Trim(lookitem.golookup) & vbCrLf
                        If tempfieldval <> Nothing Then
                            If Len(Trim(tempfieldval)) > 110 Then
                                printval = printval & PrintJustify(": " & Trim(tempfieldval) & "", 110)
                            Else
                                printval = printval & ": " & Trim(tempfieldval) & ""
                            End If
                        End If
                    End If
                Next
                lookitem = Nothing

                If Trim(printval) & "" <> Nothing Then
                    locrptorder = locrptorder + 1
                    RptRow = New clsDataRpt
                    RptRow.Hnumber = Mid(CurrentCase, 1, 5)
                    RptRow.PlanID = Mid(CurrentCase, 6, 3)
                    RptRow.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                    RptRow.ScreenID = locgrporder
                    RptRow.OrderID = locrptorder
                    If prnheadrflg Then
                        prnheadrflg = False
                        RptRow.ReptHeadr = newHeadrStr
                    Else
                        RptRow.ReptHeadr = Nothing
                    End If
                    RptRow.ReptTitle = printtitle
                    RptRow.ReptData = printval
                    RptCollection.Add(Item:=RptRow, Key:=RptRow.OrderID & "")
                    RptRow = Nothing
                End If

            Case "31"
                'cdxspread
                pcount = CountFor(locfieldval & "", ";")

                printtitle = Nothing
                printval = Nothing

                If Len(Trim(loctitle)) > MAXTITLELEN Then
                    printtitle = Mid$(loctitle & "", 1, MAXTITLELEN)
                Else
                    printtitle = Trim(loctitle) & ""
                End If

                For loopint = 0 To pcount - 1
                    ' Pairs the label at each position of the row's list with the answer at the
                    ' same position in fieldval, as "label=answer", each prefixed by indent
                    ' padding and ": ". No line break is added between pairs. The label list sets
                    ' the count, so extra answers are ignored.
                    tempfieldval = ParseChar(locfieldval & "", loopint, ";") & "=" & ParseChar(fieldval & "", loopint, ";")
                    If Len(Trim(tempfieldval)) > 110 Then
                        printval = printval & PrintJustify(LJust(Space(1), indent) & ": " & Trim(tempfieldval) & "", 110)
                    Else
                        printval = printval & LJust(Space(1), indent) & ": " & Trim(tempfieldval) & ""
                    End If
                Next

                If Trim(printval) & "" <> Nothing Then
                    locrptorder = locrptorder + 1
                    RptRow = New clsDataRpt
                    RptRow.Hnumber = Mid(CurrentCase, 1, 5)
                    RptRow.PlanID = Mid(CurrentCase, 6, 3)
                    RptRow.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                    RptRow.ScreenID = locgrporder
                    RptRow.OrderID = locrptorder
                    If prnheadrflg Then
                        prnheadrflg = False
                        RptRow.ReptHeadr = newHeadrStr
                    Else
                        RptRow.ReptHeadr = Nothing
                    End If
                    RptRow.ReptTitle = printtitle
                    RptRow.ReptData = printval
                    RptCollection.Add(Item:=RptRow, Key:=RptRow.OrderID & "")
                    RptRow = Nothing
                End If


            Case "39"
                'lookup from temporary table
                pcount = CountFor(fieldval & "", ";")

                If Len(Trim(loctitle)) > MAXTITLELEN Then
                    printtitle = Mid$(loctitle & "", 1, MAXTITLELEN)
                Else
                    printtitle = Trim(loctitle) & ""
                End If

                ' InitializeExternalList fills govalue, InitList and tempfieldname2, used below as
                ' the table, the key column and the column to print. If it returns False, no row
                ' is added and the counter and header flag stay as they were.
                If InitializeExternalList(locfieldval, golookup, govalue, tempfieldname2, InitList, QualifyPath(GetDirectoryName(Application.StartupPath)), Application.StartupPath) = False Then
                    Return
                End If

                ' The number of lookups comes from the ';' entries of fieldval itself, one query
                ' each.
                For loopint = 0 To pcount - 1
                    tempfieldval = ParseChar(fieldval & "", loopint, ";")
                    Dim DatDS As DataSet
                    ' Apostrophes are doubled so a code containing one stays inside the quoted
                    ' literal. When no row matches, the raw code is printed instead. Each result
                    ' set is disposed before the next query.
                    DatDS = OpenRecordset("SELECT * FROM " & govalue & " WHERE " & InitList & " = '" & Replace(tempfieldval, "'", "''") & "'", PBPDataConn, Nothing)
                    If DatDS.Tables("BASE").Rows.Count > 0 Then
                        tempfieldval = DatDS.Tables("BASE").Rows(0).Item(tempfieldname2)
                    End If
                    DatDS.Dispose()

                    If Len(Trim(tempfieldval)) > 110 Then
                        ' Each entry ends with vbCrLf, so the looked-up texts print one per line.
                        printval = printval & PrintJustify(LJust(Space(1), indent) & ": " & Trim(tempfieldval) & "", 110) & vbCrLf
                    Else
                        printval = printval & LJust(Space(1), indent) & ": " & Trim(tempfieldval) & "" & vbCrLf
                    End If
                Next

                If Trim(printval) & "" <> Nothing Then
                    locrptorder = locrptorder + 1
                    RptRow = New clsDataRpt
                    RptRow.Hnumber = Mid(CurrentCase, 1, 5)
                    RptRow.PlanID = Mid(CurrentCase, 6, 3)
                    RptRow.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                    RptRow.ScreenID = locgrporder
                    RptRow.OrderID = locrptorder
                    If prnheadrflg Then
                        prnheadrflg = False
                        RptRow.ReptHeadr = newHeadrStr
                    Else
                        RptRow.ReptHeadr = Nothing
                    End If
                    RptRow.ReptTitle = printtitle
                    RptRow.ReptData = printval
                    RptCollection.Add(Item:=RptRow, Key:=RptRow.OrderID & "")
                    RptRow = Nothing
                End If

            Case "30", "32", "34", "35", "37"
                printtitle = Nothing
                printval = Nothing

                ' A title of exactly "EXPORT" after trimming suppresses the row. For every other
                ' title, the value goes through PrintJustify whatever its length.
                If Trim(loctitle) <> "EXPORT" Then
                    printdata = Trim(fieldval & "")

                    If Len(Trim(loctitle)) > MAXTITLELEN Then
                        printtitle = Mid$(loctitle & "", 1, MAXTITLELEN)
                    Else
                        printtitle = Trim(loctitle) & ""
                    End If
                    printval = PrintJustify(Trim(printdata) & "", 110)

                    If Trim(printval) & "" <> Nothing Then
                        locrptorder = locrptorder + 1
                        RptRow = New clsDataRpt
                        RptRow.Hnumber = Mid(CurrentCase, 1, 5)
                        RptRow.PlanID = Mid(CurrentCase, 6, 3)
                        RptRow.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                        RptRow.ScreenID = locgrporder
                        RptRow.OrderID = locrptorder
                        If prnheadrflg Then
                            prnheadrflg = False
                            RptRow.ReptHeadr = newHeadrStr
                        Else
                            RptRow.ReptHeadr = Nothing
                        End If
                        RptRow.ReptTitle = printtitle
                        RptRow.ReptData = printval
                        RptCollection.Add(Item:=RptRow, Key:=RptRow.OrderID & "")
                        RptRow = Nothing
                    End If
                End If
            Case "16"
                retfieldval = ParseChar(locfieldval & "", 0, ";")
                ' The title is a space, the title text and the first list entry in parentheses,
                ' padded by LJust to 41, then ": ". Short values get indent padding, while values
                ' over 110 characters go to PrintJustify without it.
                printtitle = LJust(Space(1) & loctitle & "(" & retfieldval & ")", 41) & ": "
                If Len(Trim(fieldval)) <= 110 Then
                    printval = LJust("  ", indent) & fieldval
                Else
                    printval = PrintJustify(fieldval & "", 110)
                End If

                If Trim(printval) & "" <> Nothing Then
                    locrptorder = locrptorder + 1
                    RptRow = New clsDataRpt
                    RptRow.Hnumber = Mid(CurrentCase, 1, 5)
                    RptRow.PlanID = Mid(CurrentCase, 6, 3)
                    RptRow.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                    RptRow.ScreenID = locgrporder
                    RptRow.OrderID = locrptorder
                    If prnheadrflg Then
                        prnheadrflg = False
                        RptRow.ReptHeadr = newHeadrStr
                    Else
                        RptRow.ReptHeadr = Nothing
                    End If
                    RptRow.ReptTitle = printtitle
                    RptRow.ReptData = printval
                    RptCollection.Add(Item:=RptRow, Key:=RptRow.OrderID & "")
                    RptRow = Nothing
                End If

            ' No row and no counter or header change; a pending header waits for the next row that
            ' is added.
            Case "4", "21"
                'do nothing
            Case Else
                printtitle = Nothing
                printval = Nothing

                ' Same length split as edit type "1", but with no code-to-text translation, so
                ' fieldval is not rewritten.
                If (Len(Trim(loctitle)) <= MAXTITLELEN And Len(Trim(fieldval)) <= 110) Then
                    printtitle = Trim(loctitle) & ""
                    printval = Trim(fieldval)
                ElseIf (Len(Trim(loctitle)) > MAXTITLELEN And Len(Trim(fieldval)) <= 110) Then
                    printtitle = Mid$(loctitle & "", 1, MAXTITLELEN)
                    printval = Trim(fieldval)
                ElseIf (Len(Trim(loctitle)) <= MAXTITLELEN And Len(Trim(fieldval)) > 110) Then
                    printtitle = Trim(loctitle) & ""
                    printval = Trim(fieldval) & ""
                    printval = PrintJustify(printval & "", 110)
                Else
                    printtitle = Mid$(loctitle & "", 1, MAXTITLELEN)
                    printval = Trim(fieldval) & ""
                    printval = PrintJustify(printval & "", 110)
                End If

                ' Edit type 18 lands in this branch. For the ACR_VALIDATE field, a stored "3"
                ' prints as "Yes", and any other value prints as stored.
                If dictionary.Tables("BASE").Rows(CurrentRow).Item("edittype") = "18" And Trim(dictionary.Tables("BASE").Rows(CurrentRow).Item("fieldname")) & "" = "ACR_VALIDATE" And printval = "3" Then
                    printval = "Yes"
                End If

                ' VB And binds tighter than Or, so the name must contain one of three pairs: COINS
                ' with PCT, MIN or MAX; COPAY with AMT, MIN or MAX; or MRX with COINS or COPAY.
                ' Names with "_COINS_" but not "COINS_AVG" get a trailing "%", and the rest get a
                ' leading "$". Example: "X_COINS_PCT" with "20" gives "20%", and "X_COPAY_AMT"
                ' with "15" gives "$15".
                If locedittype = "7" AndAlso printval <> "" Then
                    If fieldname.Contains("COINS") And (fieldname.Contains("PCT") Or fieldname.Contains("MIN") Or fieldname.Contains("MAX")) _
                    Or fieldname.Contains("COPAY") And (fieldname.Contains("AMT") Or fieldname.Contains("MIN") Or fieldname.Contains("MAX")) _
                    Or fieldname.Contains("MRX") And (fieldname.Contains("COINS") Or fieldname.Contains("COPAY")) Then
                        If fieldname.Contains("_COINS_") And Not fieldname.Contains("COINS_AVG") Then
                            printval += "%"
                        Else
                            printval = "$" + printval
                        End If
                    End If
                End If

                ' Same tier rule as edit type "1". It runs after truncation, so a cut title can
                ' end up longer than MAXTITLELEN.
                If InStr(fieldname, "_T2") > 0 Or InStr(fieldname, "_T3") > 0 Then
                    Dim tierAt As Integer = printtitle.LastIndexOfAny(":?".ToCharArray)
                    If tierAt < 0 Then tierAt = printtitle.Length
                    Select Case Val(Mid(fieldname, fieldname.Length, 1))
                        Case 2
                            printtitle = printtitle.Insert(tierAt, " (for Tier 2)")
                        Case 3
                            printtitle = printtitle.Insert(tierAt, " (for Tier 3)")
                    End Select
                End If

                If Trim(printval) & "" <> Nothing Then
                    locrptorder = locrptorder + 1
                    RptRow = New clsDataRpt
                    RptRow.Hnumber = Mid(CurrentCase, 1, 5)
                    RptRow.PlanID = Mid(CurrentCase, 6, 3)
                    RptRow.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                    RptRow.ScreenID = locgrporder
                    RptRow.OrderID = locrptorder
                    If prnheadrflg Then
                        prnheadrflg = False
                        RptRow.ReptHeadr = newHeadrStr
                    Else
                        RptRow.ReptHeadr = Nothing
                    End If
                    RptRow.ReptTitle = printtitle
                    RptRow.ReptData = printval
                    RptCollection.Add(Item:=RptRow, Key:=RptRow.OrderID & "")
                    RptRow = Nothing
                Else
                    'do nothing
                End If

        End Select
        Exit Sub

' The caller's fieldval is cleared. With ShowErrors set, the message is shown and the method ends,
' keeping any row already added. Otherwise Resume Next continues after the failing statement, so a
' row can still be added.
ErrorRtn:
        fieldval = Nothing
        If ShowErrors Then
            MsgBox("Error in GetPBPData:  " & Err.Description)
        Else
            Resume Next
        End If
    End Sub

End Module
