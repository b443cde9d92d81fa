' Turns one validation warning into a clserror record and appends it to the caller's
' ErrorCollection. The record's question text, screen title and id come first from
' ValidatevarCollection and the Screens collection. When no question title is found there, they
' come from a master/views query whose result is cached in publicData under the query text. The id
' is then rewritten from wording in locquestion (group, package, optional supplemental and Rx tier
' text) so that it names a specific screen or group screen.
Partial Module basPBPValidate

    ''' <summary>
    ''' ErrorCollection must be supplied. The new record is appended to it, and locwarnstring is
    ''' trimmed in place for the caller because it is passed ByRef.
    ''' </summary>
    Public Sub Fill_Warn_Array(ByVal ValidatevarCollection As Collection, Optional ByVal item_name As Object = Nothing, Optional ByRef locwarnstring As String = Nothing, Optional ByRef locwarntype As String = Nothing, Optional ByRef ErrorCollection As Collection = Nothing, Optional ByRef locquestion As String = Nothing)
        On Error GoTo Err_Handler
        Dim mydatasetq As DataSet
        Dim myerrorobject As New clserror
        Dim where_replace As String
        Dim locquestionid As String = ""
        Dim locscreenname As String = ""
        Dim rx_addon As String = ""

        ' A non-String item name is passed through eVar so that it can be used as a string key
        ' below, and a Nothing name becomes an empty string.
        If item_name IsNot Nothing Then
            If TypeOf item_name Is String = False Then
                item_name = eVar(item_name)
            End If
        End If
        If item_name = Nothing Then
            item_name = ""
        End If

        locwarnstring = locwarnstring.Trim
        ' VB treats an empty string as equal to Nothing here, so a blank warning type produces a
        ' bare record with only the error text: no type, field name, id or screen.
        If locwarntype = Nothing Then
            myerrorobject.errorstring = locwarntype & locwarnstring
        Else
            myerrorobject.errorstring = locwarntype & ":  " & locwarnstring
            myerrorobject.type = locwarntype
            myerrorobject.fieldname = item_name
            ' The FROM_COPY_PLAN marker keeps the type and field name but skips every id, question
            ' and screen lookup.
            If locquestion <> "FROM_COPY_PLAN" Then
                ' From here to the end of the enrichment block, a failing statement is skipped
                ' rather than sent to Err_Handler, so a missing key or field simply leaves that
                ' property unset.
                On Error Resume Next
                myerrorobject.id = If(ValidatevarCollection.Contains(CStr(item_name)), ValidatevarCollection(item_name).id, Nothing)
                myerrorobject.description = If(ValidatevarCollection.Contains(CStr(item_name)), "QUESTION:  " & ValidatevarCollection(item_name).title, Nothing)
                If locquestion <> Nothing Then
                    myerrorobject.screentitle = "SCREEN:  " & locquestion
                Else
                    ' An explicit locquestion wins as the screen title. Otherwise the title is
                    ' looked up in Screens by the id found above.
                    myerrorobject.screentitle = If(myerrorobject.id IsNot Nothing AndAlso Screens.Contains(myerrorobject.id), "SCREEN:  " & Screens(myerrorobject.id).title, Nothing)
                End If
                ' This is the database fallback, used only when ValidatevarCollection did not
                ' supply a question title.
                If myerrorobject.description = Nothing Then
                    Dim x As String = Nothing
                    ' Single quotes are doubled so that the field name stays inside the SQL string
                    ' literal.
                    Dim sql_item_name As String = Replace(CStr(item_name), "'", "''")
                    ' For Medicare-Medicaid questions that are not daily copayment questions, both
                    ' the views and views_rx matches are limited to screens whose crosswalk title
                    ' mentions Medicare-Medicaid.
                    If InStr(locquestion, "Medicare-Medicaid") > 0 And InStr(locquestion, "Daily Copayment") = 0 Then
                        x = "select a.fieldtitle, b.view_fieldtitle, b.screenname from master a, views b where a.fieldname = b.fieldname and a.fieldname='" & sql_item_name & "' and b.screenname IN (select screenname from screenlevel_xwalktest where title like '%Medicare-Medicaid%')" & "union select a.fieldtitle, b.view_fieldtitle, b.screenname from master a, views_rx b where a.fieldname = b.fieldname and a.fieldname='" & sql_item_name & "'  and b.screenname IN (select screenname from screenlevel_xwalktest where title like '%Medicare-Medicaid%') and PREPOP_READONLY = 0"
                    ElseIf InStr(locquestion, "Daily Copayment Amount Cost Sharing") > 0 Or InStr(locquestion, "Daily Copayment Amount Cost-Sharing") > 0 Then
                        If InStr(locquestion, "Medicare-Medicaid") > 0 And InStr(locquestion, "Daily Copayment") > 0 Then
                            x = "select a.fieldtitle, b.view_fieldtitle, b.screenname from master a, views_rx b where a.fieldname = b.fieldname and a.fieldname='" & sql_item_name & "' and b.screenname <> 'rxbas9a' "
                        Else
                            x = "select a.fieldtitle, b.view_fieldtitle, b.screenname from master a, views_rx b where a.fieldname = b.fieldname and a.fieldname='" & sql_item_name & "' and b.screenname <> 'rxbas9a2' "
                        End If
                    Else
                        ' In the default case, any views row matches, while views_rx rows count
                        ' only when PREPOP_READONLY is 0.
                        x = "select a.fieldtitle, b.view_fieldtitle, b.screenname from master a, views b where a.fieldname = b.fieldname and a.fieldname='" & sql_item_name & "'" & "" & " union select a.fieldtitle, b.view_fieldtitle, b.screenname from master a, views_rx b where a.fieldname = b.fieldname and a.fieldname='" & sql_item_name & "' and PREPOP_READONLY = 0"
                    End If
                    ' The cache key is the query text, so a later call reuses a stored result
                    ' only when it built the same query.
                    If publicData.Contains(CacheLookup.FILLWARNARRAY, x) Then
                        mydatasetq = publicData(CacheLookup.FILLWARNARRAY)(x)
                    Else
                        mydatasetq = OpenRecordset(x, PBPDictConn, Nothing)
                        publicData.Add(mydatasetq, CacheLookup.FILLWARNARRAY, x)
                    End If


                    ' Only the first returned row is used. Its view-specific title is preferred
                    ' over the master fieldtitle, and its screenname feeds the id rules below.
                    If mydatasetq.Tables("BASE").Rows.Count > 0 Then
                        If Trim(mydatasetq.Tables("BASE").Rows(0)("view_fieldtitle") & Nothing) <> Nothing Then
                            locquestionid = mydatasetq.Tables("BASE").Rows(0)("view_fieldtitle") & Nothing
                        Else
                            locquestionid = mydatasetq.Tables("BASE").Rows(0)("fieldtitle") & Nothing
                        End If
                        myerrorobject.description = "QUESTION:  " & locquestionid
                        locscreenname = mydatasetq.Tables("BASE").Rows(0)("screenname") & Nothing
                    End If
                    mydatasetq.Dispose()
                End If
                ' The first eight characters of the question form a group suffix. For example,
                ' "Group 12: Dental" gives "GROUP12", so an id "abc_GROUP1" becomes "abc_GROUP12".
                If InStr(locquestion, "Group") > 0 Then
                    where_replace = Replace(UCase(Trim(Mid(locquestion, 1, 8))), " ", "")
                    If Trim(myerrorobject.id & "") <> Nothing Then
                        myerrorobject.id = Mid(myerrorobject.id, 1, InStr(myerrorobject.id, "GROUP") - 1) & where_replace
                    Else
                        ' If there is no id, the suffix is attached to the screen name found by
                        ' the query, giving for example "scr_GROUP12".
                        myerrorobject.id = locscreenname & "_" & where_replace
                    End If
                End If
                ' The final character of the question replaces the final character of the id. For
                ' example, "...Optional Supplemental B" turns "xyzA" into "xyzB".
                If InStr(locquestion, "Optional Supplemental") > 0 Then
                    where_replace = Replace(UCase(Trim(Mid(locquestion, Len(locquestion)))), " ", "")
                    myerrorobject.id = Mid(myerrorobject.id, 1, Len(myerrorobject.id) - 1) & where_replace
                End If
                ' The last two characters of the question are the package number. For example,
                ' "Package 3" gives "3" and "Package 12" gives "12", which yields a screen id such
                ' as "scrb19_GROUP12".
                If InStr(locscreenname, "b19") > 0 And InStr(locquestion, "Package ") > 0 Then
                    where_replace = Replace(UCase(Trim(Mid(locquestion, Len(locquestion) - 1))), " ", "")
                    If myerrorobject.id <> Nothing Then
                        myerrorobject.id = Mid(myerrorobject.id, 1, Len(myerrorobject.id) - 1) & where_replace
                    End If
                    locscreenname = locscreenname & "_GROUP" & where_replace
                    If locscreenname <> Nothing Then
                        myerrorobject.id = locscreenname
                    End If
                ElseIf locquestion IsNot Nothing AndAlso locquestion.Contains("19b - Package") Then
                    where_replace = Replace(UCase(Trim(Mid(locquestion, Len(locquestion) - 1))), " ", "")
                    If myerrorobject.id <> Nothing Then
                        myerrorobject.id = Mid(myerrorobject.id, 1, Len(myerrorobject.id) - 1) & where_replace
                    End If
                    locscreenname = locscreenname & "_VBID19B_GROUP" & where_replace
                    If locscreenname <> Nothing Then
                        myerrorobject.id = locscreenname
                    End If
                End If
                ' Rx ids are built only when no id exists yet, and only for tier questions, vbidrx
                ' screens or the MRXSS000 screen set.
                If myerrorobject.id = Nothing And (InStr(locquestion, "Tier") > 0 Or locscreenname.Contains("vbidrx") Or de_public.public_de_screensetname = "MRXSS000") Then
                    If InStr(locquestion, "Gap") > 0 Then
                        rx_addon = "_GAP"
                    ElseIf InStr(locquestion, "Alternative") > 0 Then
                        rx_addon = "_ALT"
                    ElseIf InStr(locquestion, "Actuarially Equivalent") > 0 Then
                        rx_addon = "_ACT"
                    End If
                    If InStr(locquestion, "ICL") > 0 Then
                        rx_addon = rx_addon & "_ICL"
                    ElseIf InStr(locquestion, "OOP") > 0 Then
                        rx_addon = rx_addon & "_OOP"
                    End If
                    If InStr(locquestion, "Medicare-Medicaid") > 0 Or InStr(locquestion, " MMP") > 0 Then
                        rx_addon = rx_addon & "M"
                    End If
                    If InStr(locquestion, "Package #") > 0 Then
                        ' The number is read from the two characters after "Package #". For
                        ' example, "Package #2 Tier 1 Gap ICL" gives "GROUP2_GAP_ICL", because Val
                        ' ignores a trailing space or letter.
                        rx_addon = "GROUP" & Val(Mid(locquestion, InStr(locquestion, "Package #") + 9, 2)).ToString & rx_addon
                    End If
                    If rx_addon <> Nothing Then
                        ' When the query found no screen, the default screen is chosen from the
                        ' wording. OOP questions go to rxbaseo1, VBID location questions to
                        ' vbidloc, other location questions to rxbaseb2, and everything else to
                        ' rxbaseb1.
                        If locscreenname = Nothing Then
                            If InStr(rx_addon, "OOP") > 0 Then
                                locscreenname = "rxbaseo1"
                            ElseIf locquestion.Contains("VBID") And locquestion.Contains("Location") Then
                                locscreenname = "vbidloc"
                            ElseIf locquestion.Contains("Location") Then
                                locscreenname = "rxbaseb2"
                            Else
                                locscreenname = "rxbaseb1"
                            End If
                        End If
                        locscreenname = locscreenname & "_" & rx_addon
                    End If
                    If locscreenname <> Nothing Then
                        myerrorobject.id = locscreenname
                    End If
                End If
            End If
        End If
        ' Each record is keyed by its position. With three records already stored, the new key is
        ' "4".
        ErrorCollection.Add(myerrorobject, CStr(ErrorCollection.Count + 1))
        myerrorobject = Nothing
        Exit Sub
Err_Handler:
        ' With ShowErrors set, the message is shown and the sub ends without adding the record.
        ' Otherwise execution resumes at the statement after the one that failed.
        If ShowErrors Then
            MsgBox("Error occurred in fill_warn_array.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " & Err.Description)
        Else
            Resume Next
        End If
    End Sub

End Module
