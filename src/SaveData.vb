Option Explicit On

Imports System.Text.RegularExpressions

''' <summary>
''' Writes one screen field value to its database column. Save_Item_To_Database routes Rx screensets
''' to Save_Item_To_Database_CustomRx and VBID screensets to Save_Item_To_Database_CustomPartCVBID.
''' Otherwise it resolves the table with GetTableName and compares the value against the cached row
''' in ScreensetRecordSets, so an UPDATE is issued only when the value changed. When no cached entry
''' exists for the table, every path falls back to Save_Item_To_Database_Slow, which builds its own
''' key WHERE clause and writes through SaveSQLToDatabaseRaw.
''' </summary>
Module SaveData

    ' SAVES VALUE TO PATIENTFILE
    'This methodolgy is slow because for the item_name for each item_value it has to Find the Record based on Current_Record_ID for each screen variable that gets saved in the procedure.

    Public Sub Save_Item_To_Database(ByVal item_value As String, ByVal dataconn As String, ByVal item_name As String,
                                     ByRef Varcollection As Collection, ByVal overridetable As String, ByVal qid As String)


        ' Holds the UPDATE statement text that is built below and handed to TransactionExecute.
        Dim keysCode As String

        'CustomRx Screens have dataset named MRXSS000
        If de_public.public_de_screensetname = "MRXSS000" Then
            ' The Return keeps the generic path below from also running after the Rx save has
            ' handled the item.
            Save_Item_To_Database_CustomRx(item_value, dataconn, item_name, Varcollection, overridetable, qid)
            Return
        End If

        'Save data to PCRECURSO Vbid Screens
        If de_public.public_de_screensetname = "WKSHTB19" Or de_public.public_de_screensetname.Contains("VBID") Then
            ' Any screenset name containing "VBID" (a case-sensitive match) or equal to WKSHTB19
            ' takes the path that can switch to the VBID connection.
            Save_Item_To_Database_CustomPartCVBID(item_value, dataconn, item_name, Varcollection, overridetable, qid)
            Return
        End If

        'Check for a null variable value
        Dim tableName As String = GetTableName(overridetable, item_name)
        ' VB treats an empty string as equal to Nothing, so both "no table found" and an empty
        ' table name end the save without writing.
        If tableName = Nothing Then
            Return
        End If

        ' "z" is a sentinel for "no cached record set for this table". If the lookup throws, the
        ' assignment is skipped and patfile keeps the "z" set on the line before.
        On Error Resume Next
        Dim patfile As String = "z"
        patfile = If(ScreensetRecordSets.Contains(tableName), ScreensetRecordSets(tableName).pcfile, "z")
        ' From here on, errors jump to Error_Handler instead of being ignored.
        On Error GoTo Error_Handler

        ' Strips dashes and commas from values that still pass IsNumeric, unless the field's
        ' edittype is 18. For example, "1,250" becomes "1250" and "-5" becomes "5", each with a
        ' message box. VB's And does not short-circuit, so Varcollection(item_name) is read even
        ' when the value is not numeric.
        If Not IsNothing(item_value) Then
            If Varcollection(item_name).edittype <> 18 And IsNumeric(item_value) And
                    (InStr(1, item_value, "-") > 0 Or InStr(1, item_value, ",") > 0) Then
                item_value = Replace(Replace(item_value, "-", ""), ",", "")
                MsgBox("Invalid Numeric Value for " & item_name & ". The invalid dash (-) and comma (,) will be removed from the numeric value.")
            End If
        End If


        ' Without a cached table there is no row to compare against, so the slow path writes by
        ' key on every call.
        If patfile = "z" Then
            ' The pertinent DataTable is NOT available!
            ' Perform the traditional 'inefficient' processing:
            Save_Item_To_Database_Slow(item_value, item_name, Varcollection, overridetable, qid)
            Return
        End If

        Dim ScreensetRecordSets_CAP As Data.DataRow
        ' A table entry whose DataTable was never loaded makes the save end silently.
        If ScreensetRecordSets(tableName).zDataTable Is Nothing Then Return

        ' Only row 0 is treated as the current record. Writing the new value into that row keeps
        ' the next comparison in step with the database.
        If ScreensetRecordSets(tableName).zDataTable.rows.count > 0 Then
            ScreensetRecordSets_CAP = ScreensetRecordSets(tableName).zDataTable.rows(0)
            ' DBNull concatenated with Nothing gives "", so a Null column and a blank input
            ' compare equal. A cached "10 " and an input " 10" also match after trimming. In both
            ' cases no UPDATE is sent.
            If Trim(CStr(ScreensetRecordSets_CAP(item_name) & Nothing)) = Trim(If(item_value, "")) Then
                Return
            End If
            ' Blank or whitespace-only input clears the column to Null. The stored where text of
            ' the record-set entry supplies the row filter.
            If Trim(If(item_value, "")) = Nothing Then
                ScreensetRecordSets_CAP(item_name) = Nothing
                keysCode = "UPDATE " & ScreensetRecordSets(tableName).pcfile & " SET " & item_name & "=Null " & ScreensetRecordSets(tableName).where
                TransactionExecute(de_public.public_de_dataconn, keysCode)
            Else
                ScreensetRecordSets_CAP(item_name) = Trim(item_value)
                ' Single quotes are doubled so the value stays inside the SQL literal: O'Neil is
                ' written as 'O''Neil'.
                keysCode = "UPDATE " & ScreensetRecordSets(tableName).pcfile & " SET " & item_name & "='" & Replace(Trim(item_value), "'", "''") & "' " & ScreensetRecordSets(tableName).where
                TransactionExecute(de_public.public_de_dataconn, keysCode)
            End If
        Else
            ' Reached when the cached DataTable is empty; nothing is written.
            MsgBox("Record not found, data will not be saved.  Please report this error immediately")
        End If


        ' Exit Sub stops the normal path from falling through into Error_Handler.
        Exit Sub


Error_Handler:

        ' When ShowErrors is off, Resume Next continues at the statement after the one that
        ' failed. When it is on and no override table was given, only the message is shown. With
        ' an override, the save is retried once without it if the item's own table is PBP, PBPC,
        ' PBPD or contains "PBPB".
        If ShowErrors Then
            If overridetable = "" Then
                MsgBox("Error in Save_Item_To_Database:  " & Err.Description)
            Else
                tableName = GetTableName("", item_name)
                If tableName = Nothing Then MsgBox("Error in Save_Item_To_Database:  " & Err.Description) : Exit Sub
                If InStr(tableName, "PBPB") > 0 Or tableName = "PBP" Or tableName = "PBPC" Or tableName = "PBPD" Then
                    ' The retry passes "" as overridetable, so a second failure inside that call
                    ' shows a message instead of retrying again.
                    Call Save_Item_To_Database(item_value, dataconn, item_name, Varcollection, "", qid)
                Else
                    MsgBox("Error in Save_Item_To_Database:  " & Err.Description)
                End If
            End If
        Else
            Resume Next
        End If


    End Sub

    ''' <summary>
    ''' Returns True when the text contains at least one ASCII letter or digit anywhere. The pattern
    ''' is not anchored, so "a-b" also returns True. Regex.IsMatch throws on a Nothing input.
    ''' </summary>
    Function IsAlphaNum(ByVal strInputText As String) As Boolean
        Dim blnAlphaNumericOnly As Boolean = False

        If Regex.IsMatch(strInputText, "[a-zA-Z0-9]+") Then
            blnAlphaNumericOnly = True
        Else
            blnAlphaNumericOnly = False
        End If
        Return blnAlphaNumericOnly
    End Function

    ''' <summary>
    ''' Builds the WHERE clause from BuildKeyFieldWhereSQL(qid) on every call and writes one column
    ''' through SaveSQLToDatabaseRaw, without comparing against any cached value.
    ''' </summary>
    Public Sub Save_Item_To_Database_Slow(ByVal item_value As String, ByVal item_name As String,
                                      ByRef Varcollection As Collection, ByVal overridetable As String, ByVal qid As String)
        ' Take note: variable names are different from the primary function because their
        ' purpose is different; hence don't 'copy-and-paste' from the other function!
        '-----------------------------------------------
        Dim maintable As String
        Dim whereS As String
        Dim whereCode, WhereField, fieldS As String
        whereCode = Nothing
        WhereField = Nothing
        fieldS = Nothing

        ' The result is not checked for Nothing here, unlike in the other save routines.
        maintable = GetTableName(overridetable, item_name)
        whereS = " WHERE " & BuildKeyFieldWhereSQL(qid)

        Try


            ' For Rx tables, the column comes from GetSaveFieldName and the tier from
            ' GetSaveTierIDwhere. PBPMRX_T adds MRX_TIER_ID and PBPMRX_P adds MRX_TIER_POST_ID.
            ' For example, tier "2" on PBPMRX_T gives " WHERE <keys> AND MRX_TIER_ID='2' ". PBPMRX
            ' writes item_name with no tier filter.
            If maintable = "PBPMRX" Or maintable = "PBPMRX_T" Or maintable = "PBPMRX_P" Then
                'handle Rx tables
                whereCode = GetSaveTierIDwhere(item_name)
                fieldS = GetSaveFieldName(item_name)
                If maintable = "PBPMRX_T" Then
                    WhereField = "MRX_TIER_ID"
                    whereS = whereS & " AND " & WhereField & "='" & whereCode & "' "
                ElseIf maintable = "PBPMRX_P" Then
                    WhereField = "MRX_TIER_POST_ID"
                    whereS = whereS & " AND " & WhereField & "='" & whereCode & "' "
                ElseIf maintable = "PBPMRX" Then
                    WhereField = ""
                    fieldS = item_name
                End If
                ' A blank value is passed as Nothing; any other value is passed trimmed.
                If Trim(If(item_value, "")) = Nothing Then
                    SaveSQLToDatabaseRaw(maintable, whereS, fieldS, Nothing)
                Else
                    SaveSQLToDatabaseRaw(maintable, whereS, fieldS, Trim(item_value))
                End If
            ElseIf maintable = "PBPB19_3_VBID" Then
                ' The group id comes from the first Varcollection entry's custom_tier_where with
                ' its quotes removed, then re-quoted. For example, "'3'" becomes
                ' PBP_VBID_GROUP_ID='3'.
                whereCode = Replace(Varcollection(1).custom_tier_where.ToString, "'", "")
                fieldS = item_name
                WhereField = "PBP_VBID_GROUP_ID"
                whereS = whereS & " AND " & WhereField & "='" & CStr(whereCode) & "' "
                If Trim(If(item_value, "")) = Nothing Then
                    SaveSQLToDatabaseRaw(maintable, whereS, fieldS, Nothing)
                Else
                    SaveSQLToDatabaseRaw(maintable, whereS, fieldS, Trim(item_value))
                End If
            Else
                'handle all other tables
                If Trim(If(item_value, "")) = Nothing Then
                    ' For all other tables, item_name itself is the column name.
                    SaveSQLToDatabaseRaw(maintable, whereS, item_name, Nothing)
                Else
                    SaveSQLToDatabaseRaw(maintable, whereS, item_name, Trim(item_value))
                End If
            End If
        Catch ex As Exception
            ' Shows the message and leaves; no write was made for this item.
            MsgBox("Error in Save_Item_To_Database_Slow:  " & Err.Description)
            Exit Sub
        End Try


    End Sub

    ''' <summary>
    ''' Order of precedence: Rx tier fields on a VBID screen map to the VBID tier tables even when
    ''' an override is given. Next comes the override, then the pcfile in MasterVarcollection, then
    ''' the pcfile in ScreenVars. If none applies, the result is Nothing.
    ''' </summary>
    Public Function GetTableName(ByVal overridetable As String, ByVal item_name As String, Optional ByVal screenInfo As String = Nothing) As String

        Dim maintable As String = Nothing

        ' The empty Catch lets any error in these checks fall through to the normal lookup.
        Try
            ' The screen name is matched against "vbid" as it stands, which is case-sensitive,
            ' while screenInfo is lower-cased first.
            If (item_name = "MRX_TIER_ID" Or item_name = "MRX_TIER_TYPE_ID") AndAlso (If(de_public.public_de_screenname, "").Contains("vbid") _
                Or LCase(If(screenInfo, "")).Contains("vbid")) Then
                maintable = "PBPMRX_T_VBID"
                Return maintable
            End If
            If (item_name = "MRX_TIER_POST_ID" Or item_name = "MRX_TIER_POST_TYPE_ID") AndAlso (If(de_public.public_de_screenname, "").Contains("vbid") _
                Or LCase(If(screenInfo, "")).Contains("vbid")) Then
                maintable = "PBPMRX_P_VBID"
                Return maintable
            End If
        Catch
        End Try

        ' An empty override equals Nothing in VB, so "" counts as no override.
        If overridetable <> Nothing Then
            maintable = overridetable
        Else
            Try  ' This try encompasses the below two blocks that retrieve the table name for each item_name.

                ' MasterVarcollection wins; ScreenVars is consulted only when the item is missing
                ' there.
                If MasterVarcollection.ContainsKey(item_name) Then
                    maintable = MasterVarcollection(item_name).pcfile
                    Return maintable
                End If

                If ScreenVars.Contains(item_name) Then
                    maintable = ScreenVars(item_name).pcfile
                End If

            Catch
                ' After the message, the function returns what maintable holds at that point,
                ' normally Nothing, which makes callers exit.
                MsgBox("Error retrieving table information for " & item_name)
            End Try
        End If

        Return maintable

    End Function

    ''' <summary>
    ''' Follows the same cached-row flow as Save_Item_To_Database. It also picks the VBID connection
    ''' for statements that mention VBID, and its Error_Handler adds a fallback write for
    ''' PBPB14_2_VBID.
    ''' </summary>
    Public Sub Save_Item_To_Database_CustomPartCVBID(ByVal item_value As String, ByVal dataconn As String, ByVal item_name As String,
                                     ByRef Varcollection As Collection, ByVal overridetable As String, ByVal qid As String)


        Dim keysCode As String

        'Check for a null variable value
        Dim tableName As String = GetTableName(overridetable, item_name)
        If tableName = Nothing Then
            Exit Sub
        End If

        On Error Resume Next
        Dim patfile As String = "z"
        patfile = If(ScreensetRecordSets.Contains(tableName), ScreensetRecordSets(tableName).pcfile, "z")
        On Error GoTo Error_Handler

        If Not IsNothing(item_value) Then
            If Varcollection(item_name).edittype <> 18 And IsNumeric(item_value) And
                    (InStr(1, item_value, "-") > 0 Or InStr(1, item_value, ",") > 0) Then
                item_value = Replace(Replace(item_value, "-", ""), ",", "")
                MsgBox("Invalid Numeric Value for " & item_name & ". The invalid dash (-) and comma (,) will be removed from the numeric value.")
            End If
        End If

        ' Declared before the fallback so that Error_Handler can also assign it.
        Dim ScreensetRecordSets_CAP As Data.DataRow

        If patfile = "z" Then
            ' The pertinent DataTable is NOT available!
            ' Perform the traditional 'inefficient' processing:
            Save_Item_To_Database_Slow(item_value, item_name, Varcollection, overridetable, qid)
            Return
        End If

        If ScreensetRecordSets(tableName).zDataTable Is Nothing Then Return

        If ScreensetRecordSets(tableName).zDataTable.rows.count > 0 Then
            ScreensetRecordSets_CAP = ScreensetRecordSets(tableName).zDataTable.rows(0)
            If Trim(CStr(ScreensetRecordSets_CAP(item_name) & Nothing)) = Trim(If(item_value, "")) Then
                Return
            End If
            If Trim(If(item_value, "")) = Nothing Then
                ScreensetRecordSets_CAP(item_name) = Nothing
                keysCode = "UPDATE " & ScreensetRecordSets(tableName).pcfile & " SET " & item_name & "=Null " & ScreensetRecordSets(tableName).where
                ' The test looks at the whole statement text, so "VBID" in the table name, where
                ' text, column name or value all route to public_de_vbidconn.
                If keysCode.Contains("VBID") Then 'This block of code is named "CustomPartCVBID" but it executes against the CPBG and CVBID databases
                    TransactionExecute(de_public.public_de_vbidconn, keysCode)
                Else
                    TransactionExecute(de_public.public_de_dataconn, keysCode)
                End If
            Else
                ScreensetRecordSets_CAP(item_name) = Trim(item_value)
                keysCode = "UPDATE " & ScreensetRecordSets(tableName).pcfile & " SET " & item_name & "='" & Replace(Trim(item_value), "'", "''") & "' " & ScreensetRecordSets(tableName).where
                If keysCode.Contains("VBID") Then
                    TransactionExecute(de_public.public_de_vbidconn, keysCode)
                Else
                    TransactionExecute(de_public.public_de_dataconn, keysCode)
                End If
            End If
        Else
            MsgBox("Record not found, data will not be saved.  Please report this error immediately")
        End If

        Exit Sub


Error_Handler:

        ' Unlike the main routine, the no-override message does not exit, so a PBPB14_2_VBID
        ' failure still reaches the branch below. There the same value is written to PBPB14_3_VBID
        ' through the VBID connection.
        If ShowErrors Then
            If overridetable = "" Then MsgBox("Error in Save_Item_To_Database_CustomPartCVBID:  " & Err.Description)
            Dim forIfProd As String = ""
            If tableName = "PBPB14_2_VBID" Then
                ScreensetRecordSets_CAP = ScreensetRecordSets(tableName).zDataTable.rows(0)
                If Trim(If(item_value, "")) = Nothing Then
                    ' Every occurrence of "PBPB14_2_VBID" in the stored where text is replaced
                    ' (case-sensitive String.Replace), so the filter targets the other table.
                    keysCode = "UPDATE " & "PBPB14_3_VBID SET " & item_name & "=Null " & ScreensetRecordSets(tableName).where.replace("PBPB14_2_VBID", "PBPB14_3_VBID")
                    TransactionExecute(de_public.public_de_vbidconn, keysCode)

                Else
                    keysCode = "UPDATE " & "PBPB14_3_VBID SET " & item_name & "='" & Replace(Trim(item_value), "'", "''") & "' " & ScreensetRecordSets(tableName).where.replace("PBPB14_2_VBID", "PBPB14_3_VBID")
                    TransactionExecute(de_public.public_de_vbidconn, keysCode)
                End If
            ElseIf overridetable <> "" Then
                ' Same single retry without the override as in Save_Item_To_Database.
                tableName = GetTableName("", item_name)
                If tableName = Nothing Then MsgBox("Error in Save_Item_To_Database_CustomPartCVBID:  " & Err.Description) : Exit Sub
                If InStr(tableName, "PBPB") > 0 Or tableName = "PBP" Or tableName = "PBPC" Or tableName = "PBPD" Then
                    Call Save_Item_To_Database(item_value, dataconn, item_name, Varcollection, "", qid)
                Else
                    MsgBox("Error in Save_Item_To_Database_CustomPartCVBID:  " & Err.Description)
                End If
            End If
        Else
            Resume Next
        End If


    End Sub

    'Rx save
    Public Sub Save_Item_To_Database_CustomRx(ByVal item_value As String, ByVal dataconn As String, ByVal item_name As String,
                                      ByRef Varcollection As Collection, ByVal overridetable As String, ByVal qid As String)

        ' Saves Rx fields. Tier tables hold one row per tier, so the cached row to compare is
        ' found by the tier key, and that key is appended to the UPDATE filter.
        Dim maintable As String, i As Integer, tableName As String, dataRowToUpdate As Data.DataRow
        Dim keysCode As String
        Dim key1 As String
        Dim key2 As String
        Dim key3 As String
        Dim key4 As String
        Dim WhereField As String
        dataRowToUpdate = Nothing
        key1 = Nothing
        key2 = Nothing
        key3 = Nothing
        key4 = Nothing
        WhereField = Nothing

        'Check for a null variable value
        maintable = GetTableName(overridetable, item_name)
        If maintable = Nothing Then
            Exit Sub
        End If

        On Error Resume Next
        key1 = "z"
        ' key1 is the stored where text, or "z" when the table is not cached. In that case the
        ' slow path is taken before key2 is used. An ORDER BY is cut off below, so "WHERE A=1
        ' ORDER BY B" becomes "WHERE A=1 ".
        key1 = If(ScreensetRecordSets.Contains(maintable), CStr(ScreensetRecordSets(maintable).where), "z")
        On Error GoTo Error_Handler

        'Get the where clause minus the order by clause. We need it to find the appropriate DataTable rows.
        If InStr(UCase(key1), "ORDER BY") > 0 Then key2 = Mid(key1, 1, InStr(UCase(key1), "ORDER BY") - 1) Else key2 = key1

        ' key3 is the item's tier id and WhereField the column to write. key4 names the tier key
        ' column. For tables outside the four Rx pairs, key4 stays Nothing and no tier filter is
        ' added.
        key3 = GetSaveTierIDwhere(item_name)
        WhereField = GetSaveFieldName(item_name)
        If maintable = "PBPMRX_T" Or maintable = "PBPMRX_T_VBID" Then
            key4 = "MRX_TIER_ID"
        ElseIf maintable = "PBPMRX_P" Or maintable = "PBPMRX_P_VBID" Then
            key4 = "MRX_TIER_POST_ID"
        ElseIf maintable = "PBPMRX" Or maintable = "PBPMRX_VBID" Then
            key4 = ""
            WhereField = item_name
        End If

        On Error Resume Next
        tableName = "z"
        ' tableName holds the pcfile name only to test the "z" sentinel; maintable stays the
        ' lookup key.
        tableName = If(ScreensetRecordSets.Contains(maintable), ScreensetRecordSets(maintable).pcfile, "z")
        On Error GoTo Error_Handler

        If Not IsNothing(item_value) Then
            If Varcollection(item_name).edittype <> 18 And IsNumeric(item_value) And
                    (InStr(1, item_value, "-") > 0 Or InStr(1, item_value, ",") > 0) Then
                item_value = Replace(Replace(item_value, "-", ""), ",", "")
                MsgBox("Invalid Numeric Value for " & item_name & ". The invalid dash (-) and comma (,) will be removed from the numeric value.")
            End If
        End If

        If tableName = "z" Then
            ' The pertinent DataTable is NOT available!
            ' Perform the traditional 'inefficient' processing:
            Save_Item_To_Database_Slow(item_value, item_name, Varcollection, overridetable, qid)
            Return
        End If

        If ScreensetRecordSets(maintable).zDataTable Is Nothing Then Return

        If ScreensetRecordSets(maintable).zDataTable.rows.count > 0 Then
            ' Tier tables are scanned for the first row whose key4 column equals key3 after
            ' trimming. With key4 MRX_TIER_ID and key3 "2", rows "1","2" select the second row.
            ' Other tables use row 0.
            If maintable = "PBPMRX_T" Or maintable = "PBPMRX_P" Or maintable = "PBPMRX_T_VBID" Or maintable = "PBPMRX_P_VBID" Then
                With ScreensetRecordSets(maintable).zDataTable
                    For i = 0 To .rows.count - 1
                        If Trim(CStr(.rows(i).item(key4) & Nothing)) = Trim(key3) Then
                            dataRowToUpdate = .rows(i)
                            Exit For
                        End If
                    Next i
                End With
            Else
                dataRowToUpdate = ScreensetRecordSets(maintable).zDataTable.rows(0)
            End If

            'Rx save process
            If Not dataRowToUpdate Is Nothing Then
                ' Same change test as the other routines; an unchanged value sends no UPDATE.
                If Trim(CStr(dataRowToUpdate.item(WhereField) & Nothing)) = Trim(If(item_value, "")) Then
                    Return
                Else
                    If Trim(If(item_value, "")) = Nothing Then
                        dataRowToUpdate.item(WhereField) = Nothing
                        keysCode = "UPDATE " & ScreensetRecordSets(maintable).pcfile & " SET " & WhereField & "=Null " & key2

                        ' The tier condition is appended after key2, which is why the ORDER BY had
                        ' to be removed first: the condition must extend the WHERE part.
                        If key4 <> Nothing Then keysCode = keysCode & " And " & key4 & "='" & key3 & "'"

                        ' VBID tables go to public_de_vbidconn, except the MRX_VBID_ATTESTATION
                        ' column, which is written through public_de_dataconn.
                        If (ScreensetRecordSets(maintable).pcfile.Contains("VBID")) And WhereField <> "MRX_VBID_ATTESTATION" Then
                            TransactionExecute(de_public.public_de_vbidconn, keysCode)
                        Else
                            TransactionExecute(de_public.public_de_dataconn, keysCode)
                        End If

                    Else
                        dataRowToUpdate.item(WhereField) = Trim(item_value)

                        keysCode = "UPDATE " & ScreensetRecordSets(maintable).pcfile & " SET " & WhereField & "='" & Replace(Trim(item_value), "'", "''") & "' " & key2
                        If key4 <> Nothing Then keysCode = keysCode & " And " & key4 & "='" & key3 & "'"

                        If (ScreensetRecordSets(maintable).pcfile.Contains("VBID")) And WhereField <> "MRX_VBID_ATTESTATION" Then
                            TransactionExecute(de_public.public_de_vbidconn, keysCode)
                        Else
                            TransactionExecute(de_public.public_de_dataconn, keysCode)
                        End If

                    End If
                End If
            Else
                ' The table has rows, but none carries this item's tier id.
                MsgBox("Record not found, data will not be saved.  Please report this error immediately")
            End If
        Else
            MsgBox("Record not found, data will not be saved.  Please report this error immediately")
        End If

        Exit Sub


Error_Handler:

        If ShowErrors Then
            ' With no override, errors only show a message. Otherwise the save is retried once
            ' without the override for PBP-family tables.
            If overridetable = "" Then MsgBox("Error in Save_Item_To_Database_CustomRx:  " & Err.Description) : Exit Sub
            ' we have to retrieve the actual table name for each item_name.
            maintable = GetTableName("", item_name)

            If maintable = Nothing Then MsgBox("Error in Save_Item_To_Database_CustomRx:  " & Err.Description) : Exit Sub

            If InStr(maintable, "PBPB") > 0 Or maintable = "PBP" Or maintable = "PBPC" Or maintable = "PBPD" Then
                Call Save_Item_To_Database(item_value, dataconn, item_name, Varcollection, "", qid)
            Else
                MsgBox("Error in Save_Item_To_Database_CustomRx:  " & Err.Description)
            End If
        Else
            Resume Next
        End If


    End Sub
    ''' <summary>
    ''' Returns the item's rx_tier_id from MasterVarcollection. Appending "" turns Nothing into an
    ''' empty string.
    ''' </summary>
    Function GetSaveTierIDwhere(ByVal item_name As String) As String
        Dim returnValue As String

        returnValue = MasterVarcollection(item_name).rx_tier_id & ""

        GetSaveTierIDwhere = returnValue

    End Function

    ''' <summary>
    ''' Uses rx_SaveFieldname when set; an empty or Nothing name falls back to item_name.
    ''' </summary>
    Function GetSaveFieldName(ByVal item_name As String) As String
        Dim returnValue As String

        returnValue = MasterVarcollection(item_name).rx_SaveFieldname & ""

        If returnValue = Nothing Then
            returnValue = item_name
        End If

        GetSaveFieldName = returnValue

    End Function
End Module
