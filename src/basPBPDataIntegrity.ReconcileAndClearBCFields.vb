' Reconciles stored plan benefit data after a plan's type changes. A single out-of-network field
' in pbpc is nulled for certain type and network-flag combinations. Each Section D screen is
' judged on or off for both the old and the new plan type, and every field on a screen that ends
' up off for the new type is set to null. If any screen's option value differs between old and
' new, status_d is marked "2". Private helpers reset Section B and C tables, either by deleting a
' QID's rows and inserting a blank row holding only the QID, or by nulling columns chosen by name
' prefix. All writes go through TransactionExecute on PBPDataConn, lookup metadata comes from
' PBPDictConn, and QIDs are quoted by doubling single quotes.
Partial Module basPBPDataIntegrity
    Public Sub ReconcileSectionCWithPlanType(ByRef locPlanType As String, ByVal locQID As String, ByVal locNetworkFlag As String)
        On Error GoTo ErrHandler
        Dim Sql As String

        ' The first four types qualify on their own; types found by the InStr test also need
        ' network flag "1" or "2". For example, "40" with flag "1" clears the field, while "40"
        ' with flag "0" leaves it.
        If locPlanType = "04" Or locPlanType = "31" Or locPlanType = "44" Or locPlanType = "47" Or
           (InStr(";09,38;41;40;08;", locPlanType) > 0 And (locNetworkFlag = "1" Or locNetworkFlag = "2")) Then
            Sql = "UPDATE pbpc SET PBP_C_OON_MC_BENDESC_CATS = NULL " _
                & "WHERE qid = '" & Replace(locQID, "'", "''") & "'"
            TransactionExecute(PBPDataConn, Sql)
        End If

        Exit Sub

ErrHandler:
        ' With ShowErrors set, the message is shown and control falls to End Sub, so the remaining
        ' steps are skipped. Otherwise Resume Next carries on with the statement after the one
        ' that failed.
        If ShowErrors Then
            MsgBox("Error in ReconcileSectionCWithPlanType:  " & Err.Description)
        Else
            Resume Next
        End If
    End Sub
    ''' <summary>
    ''' locPlanOptions must hold a "d_screens" entry: one character per Section D screen for the new
    ''' plan type. fromPBP_C_POS_BENDESC_AMO and oldNetworkFlag describe the old plan, and
    ''' newffs_d_yn_flag "1" stops any status change.
    ''' </summary>
    Public Sub ReconcileSectionDWithPlanType(ByVal oldPlanType As String, ByVal newPlanType As String, ByVal oldNetworkFlag As String, ByRef locPlanOptions As Collection, ByVal newQID As String, ByVal fromPBP_C_POS_BENDESC_AMO As String, ByVal newffs_d_yn_flag As String)
        'copy secstionD code from old dataintegrity.sec
        Dim changeStatus As Boolean = False
        Dim dsFrom As DataSet = Nothing
        Dim dsFieldRecords As DataSet = Nothing
        Dim dsSQL As String = Nothing
        Dim m As Integer
        Dim iRowCount As Integer
        Dim tmpPBP_A_NETWORK_FLAG As String = Nothing
        Dim tmpPBP_C_POS_BENDESC_AMO As String = Nothing
        Dim Sql As String
        Dim PlanOptionScreens As String
        Dim PlanOptionString As String = ""
        Dim blnScreenIsOff As Boolean
        Dim blnOldScreenIsOff As Boolean
        Dim strSourceFile As String = Nothing
        Dim intRecordsInUpdate As Integer = 0
        Dim oldPlanOptionScreens As String = ""
        Dim PlanOptionString_SectionD As String = ""
        On Error GoTo ErrHandler

        ' Rows(0) requires a lookup row for the old type. Appending Nothing turns a DBNull into an
        ' empty string.
        dsFrom = OpenRecordset("SELECT d_screens FROM plan_submission_lookup WHERE hpms_plan_type = '" & Replace(oldPlanType, "'", "''") & "'", PBPDictConn, Nothing)
        oldPlanOptionScreens = dsFrom.Tables("BASE").Rows(0).Item("d_screens") & Nothing
        dsFrom.Dispose()

        PlanOptionScreens = Trim(locPlanOptions.Item("d_screens"))
        If oldPlanOptionScreens <> PlanOptionScreens Then
            Debug.Write("this is weird")
        End If

        ' For other new types tmpPBP_A_NETWORK_FLAG stays Nothing, which compares equal to "" and
        ' so never matches "2" below.
        If InStr(";04;31;09;40;08;44;47;", (";" & newPlanType & ";")) > 0 Then
            dsFrom = OpenRecordset("SELECT pbp_a_network_flag FROM pbp WHERE qid = '" & Replace(newQID, "'", "''") & "'", PBPDataConn, Nothing)
            tmpPBP_A_NETWORK_FLAG = dsFrom.Tables("BASE").Rows(0).Item("PBP_A_NETWORK_FLAG") & Nothing
            dsFrom.Dispose()
        End If

        ' Blanking the old flag means the old-side "2" tests below only fire for old types in this
        ' list.
        If InStr(";04;31;09;40;08;44;47;", (";" & oldPlanType & ";")) = 0 Then
            oldNetworkFlag = ""
        End If

        If InStr(";02;05;06;43;45;49;", (";" & newPlanType & ";")) > 0 Then
            dsFrom = OpenRecordset("SELECT PBP_C_POS_BENDESC_AMO FROM PBPC WHERE qid = '" & Replace(newQID, "'", "''") & "'", PBPDataConn, Nothing)
            If dsFrom.Tables("BASE").Rows.Count > 0 Then
                tmpPBP_C_POS_BENDESC_AMO = dsFrom.Tables("BASE").Rows(0).Item("PBP_C_POS_BENDESC_AMO") & Nothing
            Else
                tmpPBP_C_POS_BENDESC_AMO = Nothing
            End If
            dsFrom.Dispose()
        End If

        ' This tests the old type but blanks the value read for the new plan. As a result, the
        ' new-side "POS amount = 2" branches only fire when both the old and new types are in this
        ' list.
        If InStr(";02;05;06;43;45;49;", (";" & oldPlanType & ";")) = 0 Then
            tmpPBP_C_POS_BENDESC_AMO = ""
        End If


        ' Screens come back in [order]. Row index i maps to character i+1 of both option strings,
        ' so the strings must follow the same order.
        dsFieldRecords = OpenRecordset("SELECT screenname FROM screenlevel_xwalktest WHERE screensetname = 'SCNSETD' ORDER BY [order]", PBPDictConn, Nothing)
        For iRowCount = 0 To dsFieldRecords.Tables("BASE").Rows.Count - 1

            blnScreenIsOff = False
            blnOldScreenIsOff = False
            ' For example, with oldPlanOptionScreens "1101" and iRowCount 2, Mid returns "0". Past
            ' the end of the string Mid returns "", which never forces a screen off.
            PlanOptionString_SectionD = Mid(oldPlanOptionScreens, iRowCount + 1, 1)
            PlanOptionString = Mid(PlanOptionScreens, iRowCount + 1, 1)

            strSourceFile = ""
            Sql = ""
            dsSQL = ""
            Dim tmpScreenName As String = dsFieldRecords.Tables("BASE").Rows(iRowCount).Item("ScreenName") & Nothing
            Dim row As DataRow = dsFieldRecords.Tables("BASE").Rows(iRowCount)
            ' Screens whose names contain "setd5" keep both flags False, so only a "0" in the
            ' option strings can turn them off.
            If InStr(tmpScreenName, "setd5") > 0 Then
                'Do nothing
            Else
                ' Each group starts from a default on/off state and flips it for qualifying types.
                ' The same rule runs twice: once with the new type, network flag and POS amount,
                ' and once with the old type, oldNetworkFlag and fromPBP_C_POS_BENDESC_AMO.
                If InStr(";sectd1;sectd1a;sectd3;", (";" & Trim(LCase(tmpScreenName)) & ";")) > 0 Then
                    blnScreenIsOff = True
                    ' For example, new type "09" with network flag "1" leaves these screens on.
                    ' With flag "2" they stay off unless the POS amount is "2".
                    If InStr(";09;40;08;", (";" & newPlanType & ";")) > 0 And tmpPBP_A_NETWORK_FLAG <> "2" Then
                        blnScreenIsOff = False
                    Else
                        If tmpPBP_C_POS_BENDESC_AMO = "2" Then blnScreenIsOff = False
                    End If

                    blnOldScreenIsOff = True
                    If InStr(";09;40;08;", (";" & oldPlanType & ";")) > 0 And oldNetworkFlag <> "2" Then
                        blnOldScreenIsOff = False
                    Else
                        If fromPBP_C_POS_BENDESC_AMO = "2" Then blnOldScreenIsOff = False
                    End If

                ElseIf InStr(";sectdppo1;sectdppo2;sectd5b1;sectd5b2;sectd5b3;sectd5b4;sectdppo3;sectdppo4;", (";" & Trim(LCase(tmpScreenName)) & ";")) > 0 Then
                    blnScreenIsOff = True
                    If InStr(";04;31;44;47;", (";" & newPlanType & ";")) > 0 Then blnScreenIsOff = False

                    blnOldScreenIsOff = True
                    If InStr(";04;31;44;47;", (";" & oldPlanType & ";")) <> 0 Then blnOldScreenIsOff = False

                ElseIf InStr(";setd2a;setd2a2;setd2b;", (";" & Trim(LCase(tmpScreenName)) & ";")) > 0 Then
                    blnScreenIsOff = True
                    If InStr(";04;09;31;40;08;44;47;", (";" & newPlanType & ";")) > 0 And tmpPBP_A_NETWORK_FLAG <> "2" Then
                        blnScreenIsOff = False
                    Else
                        If tmpPBP_C_POS_BENDESC_AMO = "2" Then blnScreenIsOff = False
                    End If


                    blnOldScreenIsOff = True
                    If InStr(";04;09;31;40;08;44;47;", (";" & oldPlanType & ";")) > 0 And oldNetworkFlag <> "2" Then
                        blnOldScreenIsOff = False
                    Else
                        If fromPBP_C_POS_BENDESC_AMO = "2" Then blnOldScreenIsOff = False
                    End If

                ElseIf InStr(";sectd2;", (";" & Trim(LCase(tmpScreenName)) & ";")) > 0 Then
                    ' This group is the inverse of sectd4 and setd2c: it is on by default and goes
                    ' off only for 09/40/08 with network flag "2".
                    blnScreenIsOff = False
                    If InStr(";09;40;08;", (";" & newPlanType & ";")) > 0 And tmpPBP_A_NETWORK_FLAG = "2" Then blnScreenIsOff = True


                    blnOldScreenIsOff = False
                    If InStr(";09;40;08;", (";" & oldPlanType & ";")) > 0 And oldNetworkFlag = "2" Then blnOldScreenIsOff = True


                ElseIf InStr(";setd2;setd3;", (";" & Trim(LCase(tmpScreenName)) & ";")) > 0 Then
                    blnScreenIsOff = False
                    If InStr(";09;40;08;", (";" & newPlanType & ";")) > 0 And tmpPBP_A_NETWORK_FLAG = "2" Then blnScreenIsOff = True

                    blnOldScreenIsOff = False
                    If InStr(";09;40;08;", (";" & oldPlanType & ";")) > 0 And oldNetworkFlag = "2" Then blnOldScreenIsOff = True

                ElseIf InStr(";sectd4;", (";" & Trim(LCase(tmpScreenName)) & ";")) > 0 Then
                    blnScreenIsOff = True
                    If InStr(";09;40;08;", (";" & newPlanType & ";")) > 0 And tmpPBP_A_NETWORK_FLAG = "2" Then blnScreenIsOff = False

                    blnOldScreenIsOff = True
                    If InStr(";09;40;08;", (";" & oldPlanType & ";")) > 0 And oldNetworkFlag = "2" Then blnOldScreenIsOff = False

                ElseIf InStr(";setd2c;setd3a;", (";" & Trim(LCase(tmpScreenName)) & ";")) > 0 Then
                    blnScreenIsOff = True
                    If InStr(";09;40;08;", (";" & newPlanType & ";")) > 0 And tmpPBP_A_NETWORK_FLAG = "2" Then blnScreenIsOff = False

                    blnOldScreenIsOff = True
                    If InStr(";09;40;08;", (";" & oldPlanType & ";")) > 0 And oldNetworkFlag = "2" Then blnOldScreenIsOff = False

                ElseIf InStr(";setd6;", (";" & Trim(LCase(tmpScreenName)) & ";")) > 0 Then
                    ' setd6 is on only when isMMP returns True for the plan type.
                    blnScreenIsOff = True
                    If isMMP(newPlanType) Then blnScreenIsOff = False


                    blnOldScreenIsOff = True
                    If isMMP(oldPlanType) Then blnOldScreenIsOff = False

                End If
            End If

            ' A "0" in the option string overrides the type rules and forces the screen off.
            If Mid(PlanOptionScreens, iRowCount + 1, 1) = "0" Then blnScreenIsOff = True

            If Mid(oldPlanOptionScreens, iRowCount + 1, 1) = "0" Then blnOldScreenIsOff = True


            'If the setd screen is off then set the option value to 0
            If blnScreenIsOff = True Then PlanOptionString = "0"
            If blnOldScreenIsOff = True Then PlanOptionString_SectionD = "0"

            ' The values are compared after off screens have been forced to "0". For example, an
            ' old value "1" against a new screen that is off ("0") sets changeStatus, unless
            ' newffs_d_yn_flag is "1".
            If PlanOptionString_SectionD <> PlanOptionString And newffs_d_yn_flag <> "1" Then
                changeStatus = True
            End If

            ' Only the new-side off state triggers clearing; the old-side state affects only the
            ' status comparison.
            If blnScreenIsOff = True Then
                'FOR SCREENS THAT ARE BEING TURNED OFF, SET ALL FIELDS TO NULL.

                dsFrom = OpenRecordset("SELECT a.fieldname, a.pcfile FROM master a, views b WHERE a.fieldname = b.fieldname AND b.screenname = '" & Replace(Trim(row.Item("ScreenName")), "'", "''") & "' AND a.edittype <> 4 AND a.edittype <> 21 ORDER BY a.pcfile", PBPDictConn, Nothing)

                If dsFrom.Tables("BASE").Rows.Count > 0 Then
                    ' When the first field returned is PBP_D_OPT_SUP_LIST_LBL, no field on that
                    ' screen is cleared.
                    If Trim(dsFrom.Tables("BASE").Rows(0).Item("fieldname")) <> "PBP_D_OPT_SUP_LIST_LBL" Then
                        strSourceFile = dsFrom.Tables("BASE").Rows(0).Item("pcfile")

                        For m = 0 To dsFrom.Tables("BASE").Rows.Count - 1

                            If dsFrom.Tables("BASE").Rows(m).Item("fieldname") <> "PBP_D_OPT_SUP_LIST_LBL" Then
                                ' When the table changes, the pending SET list for the previous
                                ' table is flushed first. Mid drops the trailing comma.
                                If strSourceFile <> dsFrom.Tables("BASE").Rows(m).Item("pcfile") Then
                                    If dsSQL <> Nothing Then
                                        Sql = "UPDATE " & strSourceFile & " SET " & Mid(dsSQL, 1, Len(dsSQL) - 1) & " WHERE qid = '" & Replace(newQID, "'", "''") & "'"
                                        TransactionExecute(PBPDataConn, Sql)
                                    End If
                                    strSourceFile = dsFrom.Tables("BASE").Rows(m).Item("pcfile")
                                    dsSQL = Nothing
                                End If

                                ' Fields whose names contain NOTES are nulled at once in their own
                                ' UPDATE rather than joining the batch.
                                If InStr(dsFrom.Tables("BASE").Rows(m).Item("fieldname"), "NOTES") > 0 Then
                                    Sql = "UPDATE " & strSourceFile & " SET " & dsFrom.Tables("BASE").Rows(m).Item("fieldname") & "=Null WHERE qid = '" & Replace(newQID, "'", "''") & "'"
                                    TransactionExecute(PBPDataConn, Sql)
                                Else
                                    intRecordsInUpdate = intRecordsInUpdate + 1
                                    dsSQL = dsSQL & dsFrom.Tables("BASE").Rows(m).Item("fieldname") & " = NULL,"

                                End If
                            End If

                            ' Flushing here keeps dsSQL to at most 125 assignments per statement.
                            ' intRecordsInUpdate is not reset when the table or screen changes, so
                            ' a flush can come before 125 columns of the current table have been
                            ' gathered.
                            If intRecordsInUpdate >= 125 Then
                                Sql = "UPDATE " & strSourceFile & " SET " & Mid(dsSQL, 1, Len(dsSQL) - 1) & " WHERE qid = '" & Replace(newQID, "'", "''") & "'"
                                TransactionExecute(PBPDataConn, Sql)
                                intRecordsInUpdate = 0
                                dsSQL = Nothing
                            End If
                        Next
                        ' Flushes whatever remains for the last table.
                        If dsSQL <> Nothing Then
                            Sql = "UPDATE " & strSourceFile & " SET " & Mid(dsSQL, 1, Len(dsSQL) - 1) & " WHERE qid = '" & Replace(newQID, "'", "''") & "'"
                            TransactionExecute(PBPDataConn, Sql)
                        End If
                    End If
                End If
                dsFrom.Dispose()
            End If
            row = Nothing
        Next

        dsFieldRecords.Dispose()

        If changeStatus = True Then
            ' The filter limits the update to rows whose status_d is set and not '1', and whose
            ' PBP_A_FFS_BID_D_YN is not '1'.
            SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & Replace(newQID, "'", "''") & "' and status_d is not null and status_d <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
        End If


        Exit Sub

ErrHandler:
        If ShowErrors Then
            MsgBox("Error in ReconcileSectionDWithPlanType:  " & Err.Description)
        Else
            Resume Next
        End If
    End Sub

    ''' <summary>
    ''' Deletes the QID's pbpb15 row and inserts a blank one holding only the QID, so a row still
    ''' exists afterwards. The function returns True when both statements complete.
    ''' </summary>
    Private Function Clear_WKB_B15_Fields(ByVal inQID As String) As Boolean
        On Error GoTo ErrHandler

        Clear_WKB_B15_Fields = False
        'changed logic swapped 04/16
        Dim sql As String = "DELETE FROM pbpb15 where qid='" & Replace(inQID, "'", "''") & "'"
        TransactionExecute(PBPDataConn, sql)

        sql = "INSERT INTO pbpb15(QID) VALUES ('" & Replace(inQID, "'", "''") & "')"
        TransactionExecute(PBPDataConn, sql)

        Clear_WKB_B15_Fields = True
        Exit Function
ErrHandler:
        ' When ShowErrors is False, Resume Next returns to the statement after the failure, so the
        ' function can still reach the True assignment.
        Clear_WKB_B15_Fields = False
        If ShowErrors Then
            MsgBox("An error has occurred in Clear_wkb_B15_fields.  Please see your System Administrator.  " & vbCrLf & vbCrLf & _
               "Error: " & Err.Description & " (" & Err.Number & ")")
        Else
            Resume Next
        End If
    End Function
    ''' <summary>
    ''' Unlike the B15 helper, this only deletes: no pbpb20 row remains for the QID afterwards.
    ''' </summary>
    Private Function Clear_WKB_B20_fields(ByVal inQID As String) As Boolean
        On Error GoTo ErrHandler

        Clear_WKB_B20_fields = False
        'changed logic swapped 04/16
        Dim sql As String = "DELETE FROM pbpb20 where qid='" & Replace(inQID, "'", "''") & "'"
        TransactionExecute(PBPDataConn, sql)

        Clear_WKB_B20_fields = True

        Exit Function
ErrHandler:
        Clear_WKB_B20_fields = False
        If ShowErrors Then
            MsgBox("An error has occurred in clear_wkb_B20_fields.  Please see your System Administrator.  " & vbCrLf & vbCrLf & _
               "Error: " & Err.Description & " (" & Err.Number & ")")
        Else
            Resume Next
        End If
    End Function
    ''' <summary>
    ''' inSubsection selects a column prefix and, for OON and POS, a detail table. One PBPC row is
    ''' read only to get its column names. Columns containing the prefix are nulled in a single
    ''' UPDATE, and NOTES columns that also contain the subsection name are nulled one at a time.
    ''' For example, "POS" nulls PBP_C_POS_BENDESC_AMO, then deletes the QID's rows from PBPC_POS.
    ''' </summary>
    Private Function Clear_WKC_Fields(ByVal inQID As String, ByVal inSubsection As String) As Boolean
        On Error GoTo ErrHandler
        Clear_WKC_Fields = False
        Dim k As Integer
        Dim sql As String
        Dim dsTemp As DataSet = Nothing
        Dim tmpPre As String = Nothing
        Dim tmpMain As String = Nothing 'main table
        Dim tmpAdditional As String = Nothing
        Dim tmpSQL As String = Nothing

        Select Case inSubsection
            Case "OON" : tmpPre = "PBP_C_OON_" : tmpMain = "PBPC" : tmpAdditional = "PBPC_OON"
            Case "POS" : tmpPre = "PBP_C_POS_" : tmpMain = "PBPC" : tmpAdditional = "PBPC_POS"
            Case "VT_US" : tmpPre = "PBP_C_VT_US_" : tmpMain = "PBPC"
        End Select

        sql = "select * from " & tmpMain & " where qid='" & Replace(inQID, "'", "''") & "'"
        dsTemp = OpenRecordset(sql, PBPDataConn, Nothing)

        ' Without a PBPC row for the QID, no columns are nulled, but the statement at the end of
        ' the method still runs.
        If dsTemp.Tables("BASE").Rows.Count > 0 Then

            For k = 0 To dsTemp.Tables("BASE").Columns.Count - 1
                If dsTemp.Tables("BASE").Columns.Item(k).ColumnName = "QID" Then
                    'skip this
                ElseIf InStr(dsTemp.Tables("BASE").Columns.Item(k).ColumnName, "NOTES") > 0 And InStr(dsTemp.Tables("BASE").Columns.Item(k).ColumnName, inSubsection) > 0 Then
                    sql = "UPDATE " & tmpMain & " SET " & dsTemp.Tables("BASE").Columns.Item(k).ColumnName & "= NULL WHERE QID = '" & Replace(inQID, "'", "''") & "'"
                    TransactionExecute(PBPDataConn, sql)

                ElseIf InStr(dsTemp.Tables("BASE").Columns.Item(k).ColumnName, tmpPre) > 0 Then
                    tmpSQL = tmpSQL & dsTemp.Tables("BASE").Columns.Item(k).ColumnName & " = NULL,"
                End If
            Next

            ' Mid removes the trailing comma left by the loop.
            If tmpSQL <> Nothing Then
                sql = "UPDATE " & tmpMain & " SET " & Mid(tmpSQL, 1, Len(tmpSQL) - 1) & " WHERE QID = '" & Replace(inQID, "'", "''") & "'"
                TransactionExecute(PBPDataConn, sql)
            End If

        End If
        dsTemp.Dispose()

        Select Case inSubsection
            Case "OON", "POS"
                sql = "DELETE FROM " & tmpAdditional & " WHERE qid='" & Replace(inQID, "'", "''") & "'"
        End Select
        TransactionExecute(PBPDataConn, sql)

        Clear_WKC_Fields = True
        Exit Function

ErrHandler:
        If ShowErrors Then
            MsgBox("An error has occurred in Clear_wkc_Fields.  Please see your System Administrator for assistance." & vbCrLf & vbCrLf & _
               "Error: " & Err.Description & " (" & Err.Number & ")")
        Else
            Resume Next
        End If
        Clear_WKC_Fields = False
    End Function
    ''' <summary>
    ''' The table name is "pbpb" plus the section number. Str adds a leading space for positive
    ''' numbers and Trim removes it, so section 7 gives pbpb7. Each table is emptied for the QID and
    ''' refilled with a blank row.
    ''' </summary>
    Private Function Clear_WKB_Fields(ByVal InSection As Integer, ByVal locQID As String) As Boolean
        On Error GoTo ErrHandler
        Dim sql As String
        'clear out section b when moving from non-sanctionable to sanctionable
        sql = "DELETE FROM pbpb" & Trim(Str(InSection)) & " WHERE qid = '" & Replace(locQID, "'", "''") & "'"
        TransactionExecute(PBPDataConn, sql)

        'restore to a blank record
        sql = "INSERT INTO pbpb" & Trim(Str(InSection)) & "(QID) VALUES ('" & Replace(locQID, "'", "''") & "')"
        TransactionExecute(PBPDataConn, sql)

        ' Section 1 also resets pbpb1_2 and pbpb1_B. Section 2 resets only pbpb2_B.
        If InSection = 1 Or InSection = 2 Then
            If InSection = 1 Then
                sql = "DELETE FROM pbpb" & Trim(Str(InSection)) & "_2 WHERE qid = '" & Replace(locQID, "'", "''") & "'"
                TransactionExecute(PBPDataConn, sql)
                'restore to a blank record
                sql = "INSERT INTO pbpb" & Trim(Str(InSection)) & "_2(QID) VALUES ('" & Replace(locQID, "'", "''") & "')"
                TransactionExecute(PBPDataConn, sql)

            End If
            sql = "DELETE FROM pbpb" & Trim(Str(InSection)) & "_B WHERE qid = '" & Replace(locQID, "'", "''") & "'"
            TransactionExecute(PBPDataConn, sql)
            'restore to a blank record
            sql = "INSERT INTO pbpb" & Trim(Str(InSection)) & "_B(QID) VALUES ('" & Replace(locQID, "'", "''") & "')"
            TransactionExecute(PBPDataConn, sql)


        ElseIf InSection = 7 Then
            sql = "DELETE FROM pbpb7_2 WHERE qid = '" & Replace(locQID, "'", "''") & "'"
            TransactionExecute(PBPDataConn, sql)
            'restore to a blank record
            sql = "INSERT INTO pbpb7_2(QID) VALUES ('" & Replace(locQID, "'", "''") & "')"
            TransactionExecute(PBPDataConn, sql)


        ElseIf InSection = 14 Then
            sql = "DELETE FROM pbpb14_2 WHERE qid = '" & Replace(locQID, "'", "''") & "'"
            TransactionExecute(PBPDataConn, sql)
            'restore to a blank record
            sql = "INSERT INTO pbpb14_2(QID) VALUES ('" & Replace(locQID, "'", "''") & "')"
            TransactionExecute(PBPDataConn, sql)

        End If

        ' The function returns True on completion. With ShowErrors set, a failure leaves the
        ' return value at its default of False.
        Clear_WKB_Fields = True
        Exit Function
ErrHandler:
        If ShowErrors Then
            MsgBox("Error in Clear_WKB_Fields:  " & Err.Description)
        Else
            Resume Next
        End If
    End Function

End Module
