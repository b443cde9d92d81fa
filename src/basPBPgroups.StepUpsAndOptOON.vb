Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices.Marshal
Partial Module basPBPgroups


    ''' <summary>
    ''' Syncs the per-category step-up tables with the semicolon-separated codes in the first row of
    ''' the field's recordset, then rebuilds the screens and the goto combo. For every code in
    ''' STEPUP_position_array it adds or deletes a row keyed on currQID joined to the option
    ''' identifier. The return value is always vbNullString, and the Boolean results of the add and
    ''' delete helpers are not acted on.
    ''' </summary>
    Function Equation_Process_Stepup_Record(ByRef cmbgoto As System.Windows.Forms.ComboBox, ByRef screens_id As String, ByVal currQID As String, ByRef locfieldname As String, ByRef varcollection As Collection) As String
        Dim rstNetwork As DataRow
        Dim i As Int16
        Dim catid As String
        Dim tablename As String
        Dim locOONid As String
        Dim locOptId As String
        Dim gotoscreen As String = vbNullString
        Dim conditionlogic As String = vbNullString
        On Error GoTo error_handler
        Equation_Process_Stepup_Record = vbNullString

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' The recordset is found through the pcfile of the collection entry named by locfieldname,
        ' and only row 0 is read.
        rstNetwork = PublicDeclares.ScreensetRecordSets.Item(varcollection.Item(locfieldname).pcfile).zDataTable.rows(0)

        ' The leading semicolon lets the first code match the ";code;" search below. For example,
        ' a stored "7b;16a;" becomes ";7b;16a;". A code is found only when a semicolon follows it.
        locOONid = ";" & rstNetwork.Item("PBP_D_OPT_OTHER_BENEFITS") & vbNullString
        locOptId = rstNetwork.Item("PBP_D_OPT_IDENTIFIER") & vbNullString

        Select Case locfieldname
            Case "PBP_D_OPT_OTHER_BENEFITS"
                If locOONid = vbNullString Then
                    For i = 0 To UBound(STEPUP_position_array)
                        catid = GetStepUp_Category(STEPUP_position_array(i))
                        tablename = GetStepUp_TableName("-1", catid)
                        If (DeleteStepUps(currQID & locOptId, tablename)) Then

                        End If
                    Next i

                Else
                    ' Each position code is mapped to a category and then to a table, for example
                    ' "16a" to "D-16A" to "STEP16A". Passing "-1" as the position makes
                    ' GetStepUp_TableName use the category.
                    For i = 0 To UBound(STEPUP_position_array)
                        catid = GetStepUp_Category(STEPUP_position_array(i))
                        tablename = GetStepUp_TableName("-1", catid)
                        ' With ";7b;16a;" the test for ";7b;" succeeds and the test for ";7f;"
                        ' fails. This means 7b gets a row and STEP7F loses any row for this squish
                        ' id.
                        If (InStr(locOONid, ";" & STEPUP_position_array(i) & ";") > 0) Then
                            ' The existence check stops a second insert for the same squish id
                            ' when the field is processed again. Because StepupExists returns
                            ' False after an error, that case also leads to an insert.
                            If Not (StepupExists(currQID & locOptId, tablename)) Then
                                If (AddStepUp(currQID & locOptId, tablename, locOptId, currQID)) Then

                                End If
                            End If
                        ElseIf (InStr(locOONid, ";" & STEPUP_position_array(i) & ";") = 0) Then
                            If (DeleteStepUps(currQID & locOptId, tablename)) Then

                            End If
                        End If
                    Next i

                End If

        End Select
        ' The flag stays True only while the screens and the combo reload. It is cleared here and
        ' in the error handler.
        PublicDeclares.startDataEntryflag = True
        SilverLoadAllScreens(screens_id, gotoscreen, conditionlogic, PublicDeclares.de_public.public_manual, PublicDeclares.de_public.public_de_screensetname, Screens)
        LoadScreenCombo(cmbgoto, screens_id, PublicDeclares.de_public.public_manual, screens_id)
        PublicDeclares.startDataEntryflag = False
        System.Windows.Forms.Cursor.Current = Cursors.Default
        ' The shared recordsets are refreshed after the table changes so that later reads see the
        ' rows that were added or deleted.
        RefreshPublicRecordsets(False)

        Exit Function
' The handler resets the data-entry flag and the cursor before it shows the error. The function
' still returns vbNullString.
error_handler:
        PublicDeclares.startDataEntryflag = False
        System.Windows.Forms.Cursor.Current = Cursors.Default
        MsgBox("An error has occurred in " & "Equation_Process_Stepup_Record (General) basEquation.  Please contact your System Administrator for assistance." & vbNewLine & vbNewLine & "Error: " & Err.Description & " (" & Err.Number & ")")

    End Function
    ''' <summary>
    ''' Syncs pbpd_OON rows for one option with the category codes held in either the other-benefits
    ''' field or the SECB categories field, and tells the two apart by type id 2 or 1. Nothing is
    ''' synced unless the plan type and the network flag pass the test below. The screens and the
    ''' goto combo are then reloaded, whether or not the test passed.
    ''' </summary>
    Function Equation_Process_OPTOON_Record(ByRef cmbgoto As System.Windows.Forms.ComboBox, ByRef screens_id As String, ByVal currQID As String, ByRef locfieldname As String, ByRef varcollection As Collection) As String
        Dim rstNetwork As DataRow
        Dim i As Int16
        Dim locOONid As String = vbNullString
        Dim inNetwork As String = vbNullString
        Dim OON_Type As Integer = 0
        Dim locPlanType As String = vbNullString
        Dim gotoscreen As String = vbNullString
        Dim conditionlogic As String = vbNullString
        On Error GoTo error_handler
        Equation_Process_OPTOON_Record = vbNullString


        ' The network flag and the plan type are looked up with CurrentQID, not with the currQID
        ' argument.
        inNetwork = GetNetworkFlag(CurrentQID)

        locPlanType = GetPlanType(CurrentQID)

        ' InStr finds locPlanType anywhere in the literal list. Work is done only when it is found
        ' and the network flag is not "2". Otherwise control goes straight to the screen reload.
        If InStr(";04;08;09;31;38;40;41;44;47;02", locPlanType) > 0 And Not inNetwork = "2" Then
            rstNetwork = PublicDeclares.ScreensetRecordSets.Item(varcollection.Item(locfieldname).pcfile).zDataTable.rows(0)

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' The field name selects the OON type that is stored with each row. The integer is
            ' converted to the string parameter of the helpers, as "1" or "2".
            Select Case locfieldname
                Case "PBP_D_OPT_OTHER_BENEFITS"
                    OON_Type = 2
                    locOONid = rstNetwork.Item("PBP_D_OPT_OTHER_BENEFITS") & vbNullString
                Case "PBP_D_OPT_SECB_CATS"
                    OON_Type = 1
                    locOONid = rstNetwork.Item("PBP_D_OPT_SECB_CATS") & vbNullString
                Case Else
                    ' Any other field returns vbNullString here, without reloading the screens.
                    Exit Function
            End Select

            ' The emptiness test runs before the semicolon is added. An empty field therefore
            ' takes the "allcats" path, which deletes every row of this type for the QID and
            ' option identifier.
            If (locOONid = vbNullString) Then
                DeleteOptSupOON("allcats", OON_Type, currQID, rstNetwork.Item("PBP_D_OPT_IDENTIFIER") & vbNullString)
            Else
                ' The prefix works as it does in Equation_Process_Stepup_Record. For example,
                ' "10b;18a;" becomes ";10b;18a;", so ";10b;" matches.
                locOONid = ";" & locOONid

                For i = 0 To UBound(STEPUP_position_array)

                    ' Rows here are keyed by QID, option identifier, type and the raw position
                    ' code such as "7b". No category or table-name mapping is used.
                    If (InStr(locOONid, ";" & STEPUP_position_array(i) & ";") > 0) Then

                        If Not (OPTOONExists(STEPUP_position_array(i), OON_Type, currQID, rstNetwork.Item("PBP_D_OPT_IDENTIFIER") & vbNullString)) Then
                            If (AddOptSupOON(STEPUP_position_array(i), OON_Type, currQID, rstNetwork.Item("PBP_D_OPT_IDENTIFIER") & vbNullString)) Then
                            End If

                        End If
                    ElseIf (InStr(locOONid, ";" & STEPUP_position_array(i) & ";") = 0) Then
                        If DeleteOptSupOON(STEPUP_position_array(i), OON_Type, currQID, rstNetwork.Item("PBP_D_OPT_IDENTIFIER") & vbNullString) Then

                        End If
                    End If

                Next i

            End If


        End If
        PublicDeclares.startDataEntryflag = True
        SilverLoadAllScreens(screens_id, gotoscreen, conditionlogic, PublicDeclares.de_public.public_manual, PublicDeclares.de_public.public_de_screensetname, Screens)
        LoadScreenCombo(cmbgoto, screens_id, PublicDeclares.de_public.public_manual, screens_id)
        PublicDeclares.startDataEntryflag = False

        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Function
' Only the flag is reset here. The cursor set earlier to WaitCursor is not restored on this path.
error_handler:
        PublicDeclares.startDataEntryflag = False
        MsgBox("An error has occurred in " & "Equation_Process_OPTOON_Record (General) basEquation.  Please contact your System Administrator for assistance." & vbNewLine & vbNewLine & "Error: " & Err.Description & " (" & Err.Number & ")")

    End Function
    ''' <summary>
    ''' Maps a lower-case position code to its category label, for example "17b" to "D-17B". Any
    ''' code outside the nine cases returns vbNullString, and GetStepUp_TableName then also returns
    ''' vbNullString.
    ''' </summary>
    Function GetStepUp_Category(ByVal inDataPosition As String) As String
        On Error GoTo error_handler
        GetStepUp_Category = vbNullString

        Select Case inDataPosition
            Case "7b"
                GetStepUp_Category = "D-7B"
            Case "7f"
                GetStepUp_Category = "D-7F"
            Case "10b"
                GetStepUp_Category = "D-10B"
            Case "16a"
                GetStepUp_Category = "D-16A"
            Case "16b"
                GetStepUp_Category = "D-16B"
            Case "17a"
                GetStepUp_Category = "D-17A"

            Case "17b"
                GetStepUp_Category = "D-17B"

            Case "18a"
                GetStepUp_Category = "D-18A"

            Case "18b"
                GetStepUp_Category = "D-18B"
        End Select
exit_here:
        Exit Function
error_handler:
        GetStepUp_Category = vbNullString
        MsgBox("An error has occurred in basDEStepUP.GetStepUp_Category (General) function.  Please see your system adminsitrator for assistance." & vbNewLine & vbNewLine & "Error:" & Err.Description & " (" & Err.Number & ")")
    End Function

    ''' <summary>
    ''' Deletes every row in the given step-up table whose squish id matches, and returns True once
    ''' TransactionExecute returns without raising.
    ''' </summary>
    Function DeleteStepUps(ByVal inSQUISHID As String, ByVal locTableName As String) As Boolean
        On Error GoTo error_handler
        Dim sSQL As String
        DeleteStepUps = False
        ' Single quotes in the squish id are doubled, so O'Neil becomes O''Neil. The table name is
        ' only upper-cased and goes into the statement as given.
        sSQL = "DELETE FROM " & UCase(locTableName) & " WHERE Squishid = '" & Replace(inSQUISHID, "'", "''") & "'"
        TransactionExecute(PublicDeclares.de_public.public_de_dataconn, sSQL)
        DeleteStepUps = True
        Exit Function
error_handler:
        DeleteStepUps = False
        MsgBox("An error occurred in DEStepUP (General) DeleteStepUps.  Please see your System Administrator for assistance." & vbNewLine & vbNewLine & "Error: " & Err.Description & " (" & Err.Number & ")")
    End Function
    ''' <summary>
    ''' Deletes pbpd_OON rows for one QID, option identifier and type. The sentinel "allcats"
    ''' removes the category filter, so all categories of that type go.
    ''' </summary>
    Function DeleteOptSupOON(ByVal inCatId As String, ByVal inOON_Type As String, ByVal qid As String, ByVal pbp_d_opt_oon_identifier As String) As Boolean
        On Error GoTo error_handler
        Dim sSQL As String
        DeleteOptSupOON = False
        If inCatId = "allcats" Then
            sSQL = "DELETE FROM pbpd_OON WHERE qid = '" & Replace(qid, "'", "''") & "' and pbp_d_opt_oon_identifier = '" & Replace(pbp_d_opt_oon_identifier, "'", "''") & "' and PBP_D_OPT_OON_TYPE_ID = '" & Replace(inOON_Type, "'", "''") & "'"
        Else
            sSQL = "DELETE FROM pbpd_OON WHERE qid = '" & Replace(qid, "'", "''") & "' and pbp_d_opt_oon_identifier = '" & Replace(pbp_d_opt_oon_identifier, "'", "''") & "' and PBP_D_OPT_OON_TYPE_ID = '" & Replace(inOON_Type, "'", "''") & "' and PBP_D_OPT_OON_CAT_ID = '" & Replace(inCatId, "'", "''") & "'"

        End If
        TransactionExecute(PublicDeclares.de_public.public_de_dataconn, sSQL)
        DeleteOptSupOON = True
        Exit Function
error_handler:
        DeleteOptSupOON = False
        MsgBox("An error occurred in DeleteOptSupOON (General) basPBPGroups.  Please see your System Administrator for assistance." & vbNewLine & vbNewLine & "Error: " & Err.Description & " (" & Err.Number & ")")
    End Function
    ''' <summary>
    ''' Reports whether the step-up table already holds a row for the squish id. An error shows a
    ''' message and returns False, which callers treat the same as no row.
    ''' </summary>
    Function StepupExists(ByVal inSQUISHID As String, ByVal locTableName As String) As Boolean


        On Error GoTo error_handler
        Dim rst As New DataSet
        StepupExists = False

        rst = OpenRecordset("SELECT * FROM " & UCase(locTableName) & " WHERE squishid = '" & Replace(inSQUISHID, "'", "''") & "'", PublicDeclares.de_public.public_de_dataconn, Nothing)

        ' The query result is read from the "BASE" table of the DataSet that OpenRecordset
        ' returns.
        If rst.Tables("BASE").Rows.Count > 0 Then
            StepupExists = True
        Else
            StepupExists = False
        End If
        rst.Dispose()

        Exit Function
error_handler:
        StepupExists = False
        MsgBox("An error as occurred in DEStepUp (General) StepupExists function.  Please see your System Administrator for assistance." & vbNewLine & vbNewLine & "Error: " & Err.Description & " (" & Err.Number & ")")


    End Function
    ''' <summary>
    ''' Matches on all four key columns, so the same category under the other OON type counts as a
    ''' different row.
    ''' </summary>
    Function OPTOONExists(ByVal inOPTOONCatID As String, ByVal inOPTOONType As String, ByVal inQID As String, ByVal inOPTId As String) As Boolean
        On Error GoTo error_handler
        Dim rst As New DataSet
        OPTOONExists = False

        rst = OpenRecordset("SELECT * FROM pbpD_oon WHERE qid = '" & Replace(inQID, "'", "''") & "' and PBP_D_OPT_OON_IDENTIFIER = '" & Replace(inOPTId, "'", "''") & "' and PBP_D_OPT_OON_TYPE_ID = '" & Replace(inOPTOONType, "'", "''") & "' and PBP_D_OPT_OON_CAT_ID = '" & Replace(inOPTOONCatID, "'", "''") & "'", PublicDeclares.de_public.public_de_dataconn, Nothing)

        If rst.Tables("BASE").Rows.Count > 0 Then
            OPTOONExists = True
        Else
            OPTOONExists = False
        End If
        rst.Dispose()
        Exit Function
error_handler:
        OPTOONExists = False
        MsgBox("An error as occurred in basPBPGroups (General) OPTOONExists function.  Please see your System Administrator for assistance." & vbNewLine & vbNewLine & "Error: " & Err.Description & " (" & Err.Number & ")")
    End Function

    ''' <summary>
    ''' Inserts one step-up row with QID, option identifier, squish id and a Status of '1'. Every
    ''' text value has its quotes doubled.
    ''' </summary>
    Function AddStepUp(ByVal inSQUISHID As String, ByVal locTableName As String, ByVal pbp_d_opt_identifier As String, ByVal qid As String) As Boolean
        Dim strsql As String
        Dim strflds As String = vbNullString
        Dim strvals As String = vbNullString

        On Error GoTo error_handler
        AddStepUp = False
        strsql = "INSERT INTO " & UCase(locTableName) & " "
        strflds &= "QID,"
        strvals &= "'" & Replace(qid, "'", "''") & "',"
        strflds &= "pbp_d_opt_identifier,"
        strvals &= "'" & Replace(pbp_d_opt_identifier, "'", "''") & "',"
        strflds &= "squishid,"
        strvals &= "'" & Replace(inSQUISHID, "'", "''") & "',"
        strflds &= "Status,"
        strvals &= "'1',"
        ' Each field and value is added with a trailing comma. Mid drops the last character, so
        ' "QID,squishid," becomes "QID,squishid" before it is wrapped in parentheses.
        strflds = " (" & Mid(strflds, 1, Len(strflds) - 1) & ")"
        strvals = " VALUES(" & Mid(strvals, 1, Len(strvals) - 1) & ")"
        strsql &= strflds & strvals

        TransactionExecute(PublicDeclares.de_public.public_de_dataconn, strsql)

        AddStepUp = True
        Exit Function
error_handler:
        AddStepUp = False
        MsgBox("An error as occurred in DEStepUp (General) AddStepUP function.  Please see your System Administrator for assistance." & vbNewLine & vbNewLine & "Error: " & Err.Description & " (" & Err.Number & ")")
    End Function
    ''' <summary>
    ''' Returns the step-up table name from a position code, or from a category when the position is
    ''' "-1". For example, "7f" or "D-7F" both give "STEP7F".
    ''' </summary>
    Function GetStepUp_TableName(ByRef inDataPosition As String, ByRef inCategory As String) As String
        On Error GoTo error_handler
        GetStepUp_TableName = vbNullString

        ' Any value other than "-1" is matched against the position codes only. An unknown code
        ' returns vbNullString.
        If inDataPosition <> "-1" Then
            Select Case inDataPosition
                Case "7b"
                    GetStepUp_TableName = "STEP7B"
                Case "7f"
                    GetStepUp_TableName = "STEP7F"
                Case "10b"
                    GetStepUp_TableName = "STEP10B"
                Case "16a"
                    GetStepUp_TableName = "STEP16A"
                Case "16b"
                    GetStepUp_TableName = "STEP16B"
                Case "17a"
                    GetStepUp_TableName = "STEP17A"

                Case "17b"
                    GetStepUp_TableName = "STEP17B"

                Case "18a"
                    GetStepUp_TableName = "STEP18A"

                Case "18b"
                    GetStepUp_TableName = "STEP18B"

            End Select
        Else

            ' An empty category skips the lookup and returns vbNullString.
            If inCategory <> vbNullString Then

                Select Case inCategory
                    Case "D-7B"
                        GetStepUp_TableName = "STEP7B"
                    Case "D-7F"
                        GetStepUp_TableName = "STEP7F"
                    Case "D-10B"
                        GetStepUp_TableName = "STEP10B"
                    Case "D-16A"
                        GetStepUp_TableName = "STEP16A"
                    Case "D-16B"
                        GetStepUp_TableName = "STEP16B"
                    Case "D-17A"
                        GetStepUp_TableName = "STEP17A"

                    Case "D-17B"
                        GetStepUp_TableName = "STEP17B"

                    Case "D-18A"
                        GetStepUp_TableName = "STEP18A"

                    Case "D-18B"
                        GetStepUp_TableName = "STEP18B"


                End Select

            End If


        End If


exit_here:
        Exit Function
error_handler:
        GetStepUp_TableName = vbNullString
        MsgBox("An error has occurred in Wkd_Opt GetStepUp_TableName (General) function.  Please see your system adminsitrator for assistance." & vbNewLine & vbNewLine & "Error:" & Err.Description & " (" & Err.Number & ")")
    End Function


    ''' <summary>
    ''' Inserts one pbpd_OON row. The option identifier argument fills the pbp_d_opt_oon_identifier
    ''' column.
    ''' </summary>
    Function AddOptSupOON(ByVal inCatId As String, ByVal inOON_Type As String, ByVal qid As String, ByVal pbp_d_opt_identifier As String) As Boolean
        On Error GoTo error_handler
        Dim sSQL As String = Nothing

        AddOptSupOON = False

        sSQL = "INSERT into pbpd_oon (qid,pbp_d_opt_oon_identifier,PBP_D_OPT_OON_TYPE_ID,PBP_D_OPT_OON_CAT_ID)"
        sSQL &= " values ('" & Replace(qid, "'", "''") & "','" & Replace(pbp_d_opt_identifier, "'", "''") & "','" & Replace(inOON_Type, "'", "''") & "','" & Replace(inCatId, "'", "''") & "')"
        TransactionExecute(PublicDeclares.de_public.public_de_dataconn, sSQL)
        AddOptSupOON = True
        Exit Function

error_handler:

        AddOptSupOON = False

        ' When ShowErrors is False, Resume Next continues at the statement after the one that
        ' raised. The rest of the function therefore still runs.
        If ShowErrors = True Then
            MsgBox("An error has occurred in AddOptSupOON (General) basPBPGroups function.  Please see your System Administrator for assistance." & vbNewLine & vbNewLine & "Error: " & Err.Description & " (" & Err.Number & ")")
        Else
            Resume Next
        End If


    End Function
    ''' <summary>
    ''' Returns whether the collection has an entry keyed by item_name.
    ''' </summary>
    Private Function OnScreen(ByVal varcollection As Collection, ByVal item_name As String) As Boolean
        ' This default is what is returned when Contains throws, after the message is shown.
        OnScreen = True    'reset screen check parm
        Try
            If varcollection.Contains(item_name) Then
                OnScreen = True
            Else
                OnScreen = False
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the next three-digit, zero-padded id after loclastid, and "001" when loclastid is
    ''' empty. For example, "007" gives "008" and "099" gives "100".
    ''' </summary>
    Private Function GetNextLocId(ByVal loclastid As String) As String
        Dim locnewid As String

        On Error Resume Next
        GetNextLocId = "001"
        If loclastid = vbNullString Then
            Exit Function
        End If
        ' Val ignores trailing text and gives 0 for non-numeric input, so "abc" gives "001". Str
        ' adds a leading space for positive numbers, which is why Trim is applied.
        locnewid = Str(Val(loclastid) + 1)

        ' A result of four or more digits, for example from "999", matches no case, so loclastid
        ' is returned unchanged.
        Select Case Len(Trim(locnewid))

            Case 3
                loclastid = Trim(locnewid)
            Case 2
                loclastid = "0" & Trim(locnewid)
            Case 1
                loclastid = "00" & Trim(locnewid)
        End Select


        GetNextLocId = loclastid
    End Function

End Module
