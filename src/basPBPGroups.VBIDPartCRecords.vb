' Keeps a plan's per-group VBID child rows in step with one changed screen field, for the plan
' named by currQID. The single method routes on which field changed. For the two 19A category
' fields and the 19B category field, a semicolon-separated list of position codes becomes
' skeleton-row inserts or deletes in the tables that GetVBID_TableInfo names. Any other field is
' read as a package count or a yes/no answer: the stored group count, read through caller-supplied
' SQL, is compared with the new count to drop surplus groups or add missing ones, and a "no" can
' remove all packages through DeleteAllVBIDPackages. Every statement runs through Transaction on
' de_public.public_de_vbidconn, and any error ends in a message box.
Partial Module basPBPgroups
    ''' <summary>
    ''' The meaning of locvalue depends on the field: a code list for the category fields, otherwise
    ''' a package number or "1" for yes. locvalue2 is only used by the 19A category branch.
    ''' screen_id supplies the group number for the category branches, and inGrpSQL only matters for
    ''' the count branch, since the category branches overwrite it.
    ''' </summary>
    Public Sub ProcessGroup_VBID_PartC_Records(ByVal currQID As String, ByVal locfieldname As v, ByVal locvalue As String, ByVal screen_id As String, ByVal inGrpSQL As String, ByVal locvalue2 As String)
        Dim vb_ins_sql As String
        Dim vb_into As String
        Dim vb_values As String
        Dim maxgrp As Int16
        Dim cntgrp As Int16
        Dim theSys As DataSet = New DataSet
        Dim y As Int16
        Dim ynFlag As Boolean
        Dim rmc As String
        Dim vbTableTxt As String
        Dim currTable As String
        Dim currBaseTable As String
        Dim chgstr As Int16
        Dim vbToDelTable As String
        Dim vb_del_sql As String
        ' Suffixed position codes whose rows are not always deleted outright when unchecked; a
        ' sibling code still selected leads to a section clear instead. Each entry ends with ";"
        ' and lookups prefix ";", so only whole codes match.
        Dim skipList As String = "4c;7b;7f;9d;13a;13b;13c;13d;13e;13f;16a;16b;17a;17b;18a;18b;"
        Dim currPkgNum As Int16 = 0
        Dim B19Type_A As Boolean
        Dim B19Type_B As Boolean
        Dim B19Type_C As Boolean
        Dim B19Type_D As Boolean
        Dim DelBypassFlag As Boolean
        ' Single quotes are doubled so the QID can sit inside the quoted SQL literals built below,
        ' e.g. O'B becomes O''B.
        Dim sqlQID As String = Replace(currQID, "'", "''")
        Try
            ' Both 19A category fields share one handler because their two lists are merged into
            ' rmc.
            If (locfieldname = v.PBP_B19A_RED_MC_BENDESC_CATS Or locfieldname = v.PBP_B19A_RED_NMC_BENDESC_CATS) Then
                '''19A
                If IsNumeric(Right(screen_id, 2)) Then
                    ' The group number is the trailing digits of screen_id, e.g. "xx12" gives 12.
                    ' With "x7", Right(…,2) is "x7", which is not numeric, so only "7" is taken,
                    ' which limits groups to at most two digits.
                    chgstr = Right(screen_id, 2)
                Else
                    chgstr = Right(screen_id, 1)
                End If
                ' The two 19A lists are concatenated, so each must already end in ";" for the
                ' lookups below to find its last code.
                rmc = locvalue & locvalue2
                ' A VB string compares equal to Nothing when it is empty, so clearing both lists
                ' removes this group from all three 19A tables and skips the per-position loop.
                If rmc = Nothing Then
                    '' delete all
                    vb_del_sql = "DELETE FROM PBPB1_B19A_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    vb_del_sql = "DELETE FROM PBPB1_2_B19A_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    vb_del_sql = "DELETE FROM PBPB2_B19A_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    Exit Sub
                End If

                ' Only the first three entries of VBID_position_array are checked for 19A, against
                ' the tables GetVBID_TableInfo returns with mode "1".
                For y = 0 To 2
                    currTable = Nothing
                    currBaseTable = Nothing
                    vbTableTxt = Nothing
                    GetVBID_TableInfo(VBID_position_array(y), Nothing, "1", currTable, currBaseTable, vbTableTxt)
                    ' The existence check targets currTable as filled in by GetVBID_TableInfo,
                    ' scoped to this plan and group.
                    inGrpSQL = "select * from " & currTable & " where qid='" & sqlQID & "' "
                    inGrpSQL = inGrpSQL & " and pbp_vbid_group_id='" & chgstr & "'"
                    theSys = Transaction.OpenRecordset(inGrpSQL, de_public.public_de_vbidconn, Nothing)
                    DelBypassFlag = False
                    ' DelBypassFlag here just records that a row already exists for this plan and
                    ' group in currTable.
                    If (theSys.Tables("BASE").Rows.Count > 0) Then
                        DelBypassFlag = True
                    End If
                    ' rmc gains a leading ";" so every code is wrapped on both sides, e.g. rmc
                    ' "1a;2b;" becomes ";1a;2b;", which contains ";2b;" but not ";2;".
                    If InStr(";" & rmc, ";" & VBID_position_array(y) & ";") > 0 Then
                        If DelBypassFlag Then
                        Else
                            ' A selected position gets a bare row holding only qid and group id,
                            ' and only when none exists, so saving the same list again adds no
                            ' duplicate.
                            vbToDelTable = currTable
                            vb_ins_sql = "INSERT INTO " & vbToDelTable & "(qid, PBP_VBID_GROUP_ID) "
                            vb_ins_sql = vb_ins_sql & " values ('" & sqlQID & "','" & chgstr & "')"
                            Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_ins_sql)
                        End If

                    Else
                        If InStr(";" & rmc, ";" & VBID_position_array(y) & ";") = 0 Then
                            vbToDelTable = currTable
                            If DelBypassFlag Then

                                ' An unselected position loses its row for this group, and only
                                ' when one was found, so no DELETE is issued against an empty
                                ' table.
                                vb_del_sql = "DELETE FROM " & vbToDelTable & " WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                                Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                            End If

                        End If
                    End If
                    ' The DataSet is disposed on every pass because the next iteration replaces
                    ' theSys with a new recordset.
                    theSys.Dispose()
                Next y
                Exit Sub
            End If
            ''''''''''19B
            If locfieldname = v.PBP_B19B_ADD_NMC_BENDESC_CATS Then
                ' Same group-number rule as the 19A branch, taken from the last one or two
                ' characters of screen_id.
                If IsNumeric(Right(screen_id, 2)) Then
                    chgstr = Right(screen_id, 2)
                Else
                    chgstr = Right(screen_id, 1)
                End If
                rmc = locvalue
                ' An empty 19B list removes this group from the three 19B tables and from every
                ' numbered section table, not just the category tables.
                If rmc = Nothing Then
                    vb_del_sql = "DELETE FROM PBPB1_B19B_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    vb_del_sql = "DELETE FROM PBPB1_2_B19B_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    vb_del_sql = "DELETE FROM PBPB2_B19B_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)

                    vb_del_sql = "DELETE FROM PBPB3_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    vb_del_sql = "DELETE FROM PBPB4_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    vb_del_sql = "DELETE FROM PBPB7_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)

                    vb_del_sql = "DELETE FROM PBPB9_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    vb_del_sql = "DELETE FROM PBPB10_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)

                    vb_del_sql = "DELETE FROM PBPB13_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    vb_del_sql = "DELETE FROM PBPB13_2_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    vb_del_sql = "DELETE FROM PBPB13_3_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)

                    vb_del_sql = "DELETE FROM PBPB14_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    vb_del_sql = "DELETE FROM PBPB14_2_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    vb_del_sql = "DELETE FROM PBPB14_3_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)

                    vb_del_sql = "DELETE FROM PBPB16_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    vb_del_sql = "DELETE FROM PBPB17_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    vb_del_sql = "DELETE FROM PBPB18_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    Exit Sub
                End If
                ' 19B walks every position in VBID_position_array, using mode "2" for the table
                ' lookup.
                For y = 0 To UBound(VBID_position_array)
                    currTable = Nothing
                    currBaseTable = Nothing
                    vbTableTxt = Nothing
                    GetVBID_TableInfo(VBID_position_array(y), Nothing, "2", currTable, currBaseTable, vbTableTxt)
                    Dim nn As Integer
                    ' In mode "2" currTable may name several tables joined by ";". Each table gets
                    ' its own existence check, insert or delete.
                    Dim arrTables() As String = currTable.Split(";")
                    For nn = 0 To arrTables.Length - 1
                        currTable = arrTables(nn)
                        inGrpSQL = "select * from " & currTable & " where qid='" & sqlQID & "' "
                        inGrpSQL = inGrpSQL & " and pbp_vbid_group_id='" & chgstr & "'"
                        theSys = Transaction.OpenRecordset(inGrpSQL, de_public.public_de_vbidconn, Nothing)
                        DelBypassFlag = False
                        If (theSys.Tables("BASE").Rows.Count > 0) Then
                            DelBypassFlag = True
                        End If
                        ' The same whole-code match as in 19A; only rmc (locvalue) is searched
                        ' here.
                        If InStr(";" & rmc, ";" & VBID_position_array(y) & ";") > 0 Then
                            If DelBypassFlag Then
                            Else
                                vbToDelTable = currTable
                                vb_ins_sql = "INSERT INTO " & vbToDelTable & "(qid, PBP_VBID_GROUP_ID) "
                                vb_ins_sql = vb_ins_sql & " values ('" & sqlQID & "','" & chgstr & "')"
                                Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_ins_sql)
                            End If

                        Else
                            If InStr(";" & rmc, ";" & VBID_position_array(y) & ";") = 0 Then
                                vbToDelTable = currTable
                                If DelBypassFlag Then
                                    ' A code outside skipList loses its row outright. Codes in
                                    ' skipList share a section with siblings, so the siblings are
                                    ' checked first.
                                    If InStr(";" & skipList, ";" & VBID_position_array(y) & ";") = 0 Then
                                        '' del this main Screen
                                        vb_del_sql = "DELETE FROM " & vbToDelTable & " WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                                    Else
                                        Dim testChgstr As String
                                        ' Dropping the last character gives the section number,
                                        ' e.g. "13c" gives "13" and "4c" gives "4".
                                        testChgstr = Mid(VBID_position_array(y), 1, Len(VBID_position_array(y)) - 1)
                                        If testChgstr = "13" Then
                                            ' Section 13 has six sub-codes. The row is deleted
                                            ' only when none of 13a–13f is still selected;
                                            ' otherwise only this code's part of PBPB13_VBID is
                                            ' cleared.
                                            If InStr(";" & rmc, ";13a;") = 0 And
                                                InStr(";" & rmc, ";13b;") = 0 And
                                                InStr(";" & rmc, ";13c;") = 0 And
                                                InStr(";" & rmc, ";13d;") = 0 And
                                                InStr(";" & rmc, ";13e;") = 0 And
                                                InStr(";" & rmc, ";13f;") = 0 Then
                                                vb_del_sql = "DELETE FROM " & vbToDelTable & " WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                                                Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                                            Else
                                                ' The sub-code, the section table and a ready-made
                                                ' WHERE clause for this plan and group are passed,
                                                ' so the clear stays within the current group.
                                                ClearVBIDBSection(VBID_position_array(y), "PBPB13_VBID", " WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'")
                                            End If
                                        Else
                                            ' This is a prefix match with no trailing ";", so any
                                            ' selected code starting with the section number keeps
                                            ' the row. For example, testChgstr "7" with rmc "7b;"
                                            ' finds ";7" in ";7b;", and the branch clears rather
                                            ' than deletes.
                                            If InStr(";" & rmc, ";" & testChgstr) = 0 Then
                                                vb_del_sql = "DELETE FROM " & vbToDelTable & " WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'"
                                                Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                                            Else
                                                ' The section table name is built from the number,
                                                ' e.g. "16" gives PBPB16_VBID.
                                                ClearVBIDBSection(VBID_position_array(y), "PBPB" & testChgstr & "_VBID", " WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & chgstr & "'")
                                            End If
                                        End If

                                    End If


                                End If

                            End If
                        End If
                    Next nn
                Next y

                ' The category branches end here, so the count logic below runs only for the other
                ' fields.
                Exit Sub
            End If

            ' An empty locvalue leaves currPkgNum at 0. A non-numeric one makes CShort throw,
            ' which lands in the Catch.
            If CStr(locvalue) <> Nothing Then
                currPkgNum = CShort(locvalue)

            End If
            If CStr(inGrpSQL) <> Nothing Then
                theSys = Transaction.OpenRecordset(inGrpSQL, de_public.public_de_vbidconn, Nothing)
                ' The counts are read only when the caller's SQL mentions "maxgrp" and returns a
                ' row; otherwise maxgrp and cntgrp stay 0.
                If inGrpSQL.Contains("maxgrp") And theSys.Tables("BASE").Rows.Count > 0 Then
                    With theSys.Tables("BASE").Rows(0)
                        ' Appending Nothing turns a DBNull column into an empty string, so a null
                        ' count reads as 0 instead of failing in CShort.
                        If Trim(.Item("maxgrp") & Nothing) = Nothing Then
                            maxgrp = 0
                        Else
                            maxgrp = CShort(.Item("maxgrp"))
                        End If
                        If Trim(.Item("cntgrp") & Nothing) = Nothing Then
                            cntgrp = 0
                        Else
                            cntgrp = CShort(.Item("cntgrp"))

                        End If
                    End With
                End If
            End If

            ' The four type flags come from SetB19TypeBools and stand in for the answer whenever
            ' the changed field is not the matching yes/no field.
            SetB19TypeBools(B19Type_A, B19Type_B, B19Type_C, B19Type_D)
            ynFlag = False
            ' 19A packages survive when its yes/no field is set to "1", or, for any other field,
            ' when type A, B or C holds. For example, changing this field to "2" deletes all 19A
            ' packages.
            If locfieldname = v.PBP_B19A_REDUCT_COST_YN Then
                If locvalue = "1" Then
                    ynFlag = True
                End If
            ElseIf B19Type_A Or B19Type_B Or B19Type_C Then
                ynFlag = True
            End If
            If ynFlag = False Then
                DeleteAllVBIDPackages("19A", currQID, locfieldname)
            End If
            ynFlag = False
            ' 19B mirrors 19A, but it is kept alive by type A, B or D. When the 19A yes/no field
            ' is the one changing, 19B is judged by the flags alone.
            If locfieldname = v.PBP_B19B_ADD_COST_YN Then
                If locvalue = "1" Then
                    ynFlag = True
                End If
            ElseIf B19Type_A Or B19Type_B Or B19Type_D Then
                ynFlag = True
            End If
            If ynFlag = False Then
                DeleteAllVBIDPackages("19B", currQID, locfieldname)
            End If
            ' A lower new count drops the surplus groups, e.g. maxgrp 5 and locvalue "3" delete
            ' groups 4 and 5. If maxgrp is not above currPkgNum the loops would be empty anyway.
            If maxgrp > currPkgNum Or DelBypassFlag Then
                If locfieldname = v.PBP_B19A_REDUCT_PACKAGE_NUM Then
                    For y = currPkgNum + 1 To maxgrp
                        ' y is concatenated as text, so the group id is compared as the quoted
                        ' string '4', matching how the inserts below store it.
                        vb_del_sql = "DELETE FROM PBPB19_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB19_2_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB19_3_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB1_B19A_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB1_2_B19A_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB2_B19A_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    Next y
                End If
                ''''''''''''19B
                If locfieldname = v.PBP_B19B_ADD_PACKAGE_NUM Then
                    ' Reducing 19B packages removes the surplus groups from PBPB19_4_VBID and from
                    ' every 19B category and section table, matching the tables cleared in the 19B
                    ' category branch.
                    For y = currPkgNum + 1 To maxgrp
                        vb_del_sql = "DELETE FROM PBPB19_4_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)

                        vb_del_sql = "DELETE FROM PBPB1_B19B_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB1_2_B19B_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB2_B19B_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)

                        vb_del_sql = "DELETE FROM PBPB3_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB4_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB7_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)

                        vb_del_sql = "DELETE FROM PBPB9_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB10_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)

                        vb_del_sql = "DELETE FROM PBPB13_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB13_2_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB13_3_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)

                        vb_del_sql = "DELETE FROM PBPB14_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB14_2_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB14_3_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)

                        vb_del_sql = "DELETE FROM PBPB16_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB17_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                        vb_del_sql = "DELETE FROM PBPB18_VBID WHERE qid = '" & sqlQID & "' and PBP_VBID_GROUP_ID = '" & y & "'"
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                    Next y
                End If
            Else
                ' Groups are added when the new count exceeds the stored maximum, or equals it
                ' while cntgrp is lower. For example, maxgrp 2 and currPkgNum 4 add groups 3 and
                ' 4.
                If Val(maxgrp) < Val(currPkgNum) Or (Val(maxgrp) = Val(currPkgNum) And Val(cntgrp) < Val(currPkgNum)) Then
                    'ADD ALL MISSING Fr Count->curr
                    If locfieldname = v.PBP_B19A_REDUCT_PACKAGE_NUM Then
                        vb_ins_sql = "INSERT INTO PBPB19_VBID "
                        ' Each of the three 19A package tables gets one row per missing group,
                        ' from maxgrp+1 up to currPkgNum. When maxgrp equals currPkgNum, this
                        ' range is empty.
                        For y = maxgrp + 1 To currPkgNum
                            vb_del_sql = vb_ins_sql
                            vb_into = "QID,"
                            vb_values = "'" & sqlQID & "',"
                            vb_into = vb_into & "PBP_VBID_GROUP_ID,"
                            ' Val(y) & Nothing renders the loop number as text, e.g. 3 becomes
                            ' "3", before it is quoted.
                            vb_values = vb_values & "'" & Trim((Val(y) & Nothing) & "") & "',"
                            If vb_into <> "QID," Then
                                ' Mid drops the trailing comma from both lists, giving e.g. INSERT
                                ' INTO PBPB19_VBID  (QID,PBP_VBID_GROUP_ID) VALUES('q','3').
                                vb_into = " (" & Mid(vb_into, 1, Len(vb_into) - 1) & ")"
                                vb_values = " VALUES(" & Mid(vb_values, 1, Len(vb_values) - 1) & ")"
                                vb_del_sql = vb_del_sql & vb_into & vb_values
                                Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                            End If
                        Next y
                        vb_ins_sql = "INSERT INTO PBPB19_2_VBID "
                        For y = maxgrp + 1 To currPkgNum
                            vb_del_sql = vb_ins_sql
                            vb_into = "QID,"
                            vb_values = "'" & sqlQID & "',"
                            vb_into = vb_into & "PBP_VBID_GROUP_ID,"
                            vb_values = vb_values & "'" & Trim((Val(y) & Nothing) & "") & "',"
                            If vb_into <> "QID," Then
                                vb_into = " (" & Mid(vb_into, 1, Len(vb_into) - 1) & ")"
                                vb_values = " VALUES(" & Mid(vb_values, 1, Len(vb_values) - 1) & ")"
                                vb_del_sql = vb_del_sql & vb_into & vb_values
                                Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                            End If
                        Next y
                        vb_ins_sql = "INSERT INTO PBPB19_3_VBID "
                        For y = maxgrp + 1 To currPkgNum
                            vb_del_sql = vb_ins_sql
                            vb_into = "QID,"
                            vb_values = "'" & sqlQID & "',"
                            vb_into = vb_into & "PBP_VBID_GROUP_ID,"
                            vb_values = vb_values & "'" & Trim((Val(y) & Nothing) & "") & "',"
                            If vb_into <> "QID," Then
                                vb_into = " (" & Mid(vb_into, 1, Len(vb_into) - 1) & ")"
                                vb_values = " VALUES(" & Mid(vb_values, 1, Len(vb_values) - 1) & ")"
                                vb_del_sql = vb_del_sql & vb_into & vb_values
                                Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                            End If
                        Next y
                        ' PrePopB19 runs after the inserts even when the range was empty, as in
                        ' the case where maxgrp equals currPkgNum and only cntgrp was lower.
                        PrePopB19(locfieldname)
                    End If
                    If locfieldname = v.PBP_B19B_ADD_PACKAGE_NUM Then
                        ' 19B keeps its per-group package rows in a single table, PBPB19_4_VBID;
                        ' the category and section rows come later through the 19B category
                        ' branch.
                        vb_ins_sql = "INSERT INTO PBPB19_4_VBID "
                        For y = maxgrp + 1 To currPkgNum
                            vb_del_sql = vb_ins_sql
                            vb_into = "QID,"
                            vb_values = "'" & sqlQID & "',"
                            vb_into = vb_into & "PBP_VBID_GROUP_ID,"
                            vb_values = vb_values & "'" & Trim((Val(y) & Nothing) & "") & "',"
                            If vb_into <> "QID," Then
                                vb_into = " (" & Mid(vb_into, 1, Len(vb_into) - 1) & ")"
                                vb_values = " VALUES(" & Mid(vb_values, 1, Len(vb_values) - 1) & ")"
                                vb_del_sql = vb_del_sql & vb_into & vb_values
                                Transaction.TransactionExecute(de_public.public_de_vbidconn, vb_del_sql)
                            End If
                        Next y
                        PrePopB19(locfieldname)
                    End If

                Else
                    If (Val(maxgrp) = Val(currPkgNum)) Then
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure is shown as a message and not rethrown, so the caller sees a normal
            ' return. Statements already executed before the failure are not reversed by this
            ' method.
            Share.MsgBox(ex.Message)
        End Try

    End Sub

End Module
