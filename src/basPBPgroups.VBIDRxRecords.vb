' Keeps the VBID RX tables PBPMRX_VBID, PBPMRX_T_VBID and PBPMRX_P_VBID consistent for one QID
' after a single field changes. ProcessGroup_VBID_RX_Records first reads the highest stored group
' id and the group count from the optional inGrpSQL query. It then branches on the changed field:
' group tier selections rebuild and update tier rows, phase and yes/no answers delete dependent
' rows, and a smaller formulary tier count trims tier rows and tier flag strings. Unless the
' tier-selection branch has returned early, the group number field then compares the stored groups
' with GrpCnt to delete surplus groups or insert missing ones. Each change is built as SQL text
' with the QID's quotes doubled and run through Transaction.TransactionExecute.
Imports Softrams.AccessHelper

Partial Module basPBPgroups

    ''' <summary>
    ''' locfieldname is the changed field and locvalue is its new value. GrpCnt is read as a group
    ''' number, a target group count or a tier count, depending on the branch. inGrpSQL must return
    ''' a table named BASE: maxgrp and cntgrp columns seed k and m, and the tier and formulary
    ''' branches read its rows directly. PackTiers is a comma-separated list of tier numbers placed
    ''' straight into an SQL IN list.
    ''' </summary>
    Private Sub ProcessGroup_VBID_RX_Records(ByVal currQID As String, ByVal locfieldname As v, ByVal locvalue As String, ByVal GrpCnt As Short, ByVal screen_id As String, ByVal inGrpSQL As String, ByVal PackTiers As String)
        ' k holds the highest stored group id and m the number of stored groups. Both stay 0 when
        ' inGrpSQL is empty, lacks maxgrp or returns no rows.
        Dim k As Short
        Dim grp_SQL As String = Nothing
        Dim SQLField As String = Nothing
        Dim SQLValue As String = Nothing
        Dim SQL As String
        Dim rs As New DataSet()
        Dim m As Short
        Dim idx As Short
        Dim grpRecs As Boolean = False
        Dim tierRecs As Boolean = False
        Dim tempPackTiers As String = Nothing
        Dim tempTier As String = Nothing
        Dim tempSQL As String = Nothing
        ' The three tables holding a QID's group, tier and post-tier rows, cleared together when a
        ' yes/no answer is 2 or when surplus groups are removed.
        Dim dsnTables() As String = New String() {"PBPMRX_VBID", "PBPMRX_T_VBID", "PBPMRX_P_VBID"}
        ' Per-group flag strings in PBPMRX_VBID, one character per position, trimmed when the
        ' formulary tier count shrinks.
        Dim dsnGrpCriteria() As String = New String() {"MRX_GROUP_TIERS_ICL", "MRX_GROUP_TIERS_GAP", "MRX_GROUP_TIERS_OOP"}
        ' Only the QID is quote-escaped for the SQL text; group and tier numbers are appended as
        ' they are.
        Dim safeQID As String = Replace(currQID & "", "'", "''")

        Try
            If inGrpSQL <> Nothing Then
                rs = Transaction.OpenRecordset(inGrpSQL, de_public.public_de_vbidconn, Nothing)
                If inGrpSQL.Contains("maxgrp") And rs.Tables("BASE").Rows.Count > 0 Then
                    With rs.Tables("BASE").Rows(0)
                        ' Blank maxgrp or cntgrp values are read as 0, so a QID with no groups yet
                        ' compares as k = 0 in the group count checks below.
                        If Trim(.Item("maxgrp") & "") = Nothing Then k = 0 Else k = .Item("maxgrp")
                        If Trim(.Item("cntgrp") & "") = Nothing Then m = 0 Else m = .Item("cntgrp")
                    End With
                End If
            End If

            'Move group level record from Vbid to VBIDRX
            If locfieldname.ToString.Contains("MRX_GROUP_TIERS") Then
                Dim tier_type_id As Integer = 0
                Dim tName As String = Nothing
                Dim tIDName As String = Nothing
                Dim tTypeName As String = Nothing

                ' Mid from Length - 2 yields the last three characters of screen_id; for a
                ' seven-character id it starts at position 5. ICL and GAP share the tier table
                ' with types 1 and 3, while OOP uses the post-tier table and columns with type 2.
                Select Case Mid(screen_id, screen_id.Length - 2)
                    Case "ICL", "GAP"
                        tName = "PBPMRX_T_VBID"
                        tIDName = "MRX_TIER_ID"
                        tTypeName = "MRX_TIER_TYPE_ID"
                        Select Case Mid(screen_id, screen_id.Length - 2)
                            Case "ICL"
                                tier_type_id = 1
                            Case "GAP"
                                tier_type_id = 3
                        End Select
                    Case "OOP"
                        tier_type_id = 2
                        tName = "PBPMRX_P_VBID"
                        tIDName = "MRX_TIER_POST_ID"
                        tTypeName = "MRX_TIER_POST_TYPE_ID"
                End Select

                tempPackTiers = PackTiers
                ' Removes this group's tier rows of the current type whose tier number is no
                ' longer in PackTiers, before the missing ones are inserted.
                SQL = "DELETE FROM " & tName & " WHERE qid = '" & safeQID & "' and MRX_TIER_GROUP_ID = '" & CStr(GrpCnt) & "' and " & tTypeName & " = '" & CStr(tier_type_id) & "' and val(" & tIDName & ") NOT IN (" & PackTiers & ") "
                Transaction.TransactionExecute(de_public.public_de_vbidconn, SQL)

                ' With no existing rows, every tier in PackTiers is inserted. Otherwise each tier
                ' found in rs, which must carry the tIDName column, is passed to
                ' Share.Replace_String_With against tempPackTiers with Nothing as the replacement,
                ' and the leftover list drives the inserts.
                If rs.Tables(0).Rows.Count = 0 Then
                    tierRecs = True
                Else
                    With rs.Tables("BASE")
                        For idx = 0 To .Rows.Count - 1
                            With .Rows(idx)
                                tempTier = Trim(.Item(tIDName) & "")
                                If InStr(PackTiers, tempTier) > 0 Then
                                    tempPackTiers = Share.Replace_String_With(tempPackTiers, tempTier, Nothing)
                                End If
                            End With
                        Next idx
                    End With
                    If tempPackTiers <> Nothing Then
                        ' Only one stray comma is removed, leading or else trailing; a leftover of
                        ' ",3,5" becomes "3,5".
                        If Mid(tempPackTiers, 1, 1) = "," Then
                            tempPackTiers = Mid(tempPackTiers, 2)
                        ElseIf Mid(tempPackTiers, Len(tempPackTiers), 1) = "," Then
                            tempPackTiers = Left(tempPackTiers, Len(tempPackTiers) - 1)
                        End If
                    End If
                    ' The group value still has to reach the stored tier rows when none are missing.
                    tierRecs = True
                End If

                If tierRecs = True Then
                    ' Tier numbers 1 to 7 are matched as single digits inside tempPackTiers. With
                    ' tempPackTiers "3,5", GrpCnt 2 and an ICL screen, rows with group, type and
                    ' tier ('2','1','3') and ('2','1','5') are inserted.
                    For idx = 1 To 7
                        tempSQL = "INSERT INTO " & tName & " "
                        SQLField = "QID,"
                        SQLValue = "'" & safeQID & "',"
                        If InStr(tempPackTiers, CStr(idx)) > 0 Then
                            SQLField = SQLField & "MRX_TIER_GROUP_ID,"
                            SQLValue = SQLValue & "'" & Trim(CStr(GrpCnt) & "") & "',"
                            SQLField = SQLField & tTypeName & ","
                            SQLValue = SQLValue & "'" & Trim(CStr(tier_type_id) & "") & "',"
                            SQLField = SQLField & tIDName & ","
                            SQLValue = SQLValue & "'" & Trim(CStr(Val(CStr(idx))) & "") & "',"
                            ' The trailing comma left by each appended column and value is cut
                            ' before the lists are wrapped in parentheses.
                            SQLField = " (" & Mid(SQLField, 1, Len(SQLField) - 1) & ")"
                            SQLValue = " VALUES(" & Mid(SQLValue, 1, Len(SQLValue) - 1) & ")"
                            tempSQL = tempSQL & SQLField & SQLValue
                            Transaction.TransactionExecute(de_public.public_de_vbidconn, tempSQL)
                        End If
                    Next

                    ' Writes the group field value onto every tier row of this group and type,
                    ' including the rows just inserted.
                    SQL = "UPDATE " & tName & " SET " & locfieldname.ToString & " = '" & Replace(locvalue & "", "'", "''") & "'" & " WHERE QID = '" & safeQID & "'" & " AND MRX_TIER_GROUP_ID = '" & CStr(GrpCnt) & "' and " & tTypeName & " = '" & CStr(tier_type_id) & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, SQL)
                    ' Prepop_VBID_RX runs for ICL and GAP screens but not for OOP, once the tier
                    ' rows are final.
                    If Mid(screen_id, screen_id.Length - 2) <> "OOP" Then
                        Prepop_VBID_RX(currQID)
                    End If
                End If

                ' Returning here skips the group count reconciliation below.
                Exit Sub
            ElseIf locfieldname = v.MRX_TIER_PHASE Then
                ' Positions 1 to 3 of locvalue are read as flags. A 0 in position 2 clears ICL
                ' tier rows (type 1), in position 3 GAP rows (type 3), and in position 1 all
                ' post-tier rows of the group. Each also nulls the matching tier column on the
                ' group row. For "100", ICL and GAP are cleared and OOP is kept.
                If Mid(locvalue, 2, 1) = "0" Then
                    tempSQL = "DELETE FROM PBPMRX_T_VBID WHERE qid = '" & safeQID & "' and MRX_TIER_GROUP_ID = '" & CStr(GrpCnt) & "' and MRX_TIER_TYPE_ID = '" & CStr(1) & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, tempSQL)
                    tempSQL = "UPDATE PBPMRX_VBID SET MRX_GROUP_TIERS_ICL = NULL WHERE qid = '" & safeQID & "' and MRX_TIER_GROUP_ID = '" & CStr(GrpCnt) & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, tempSQL)
                End If
                If Mid(locvalue, 3, 1) = "0" Then
                    tempSQL = "DELETE FROM PBPMRX_T_VBID WHERE qid = '" & safeQID & "' and MRX_TIER_GROUP_ID = '" & CStr(GrpCnt) & "' and MRX_TIER_TYPE_ID = '" & CStr(3) & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, tempSQL)
                    tempSQL = "UPDATE PBPMRX_VBID SET MRX_GROUP_TIERS_GAP = NULL WHERE qid = '" & safeQID & "' and MRX_TIER_GROUP_ID = '" & CStr(GrpCnt) & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, tempSQL)
                End If
                If Mid(locvalue, 1, 1) = "0" Then
                    tempSQL = "DELETE FROM PBPMRX_P_VBID WHERE qid = '" & safeQID & "' and MRX_TIER_GROUP_ID = '" & CStr(GrpCnt) & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, tempSQL)
                    tempSQL = "UPDATE PBPMRX_VBID SET MRX_GROUP_TIERS_OOP = NULL WHERE qid = '" & safeQID & "' and MRX_TIER_GROUP_ID = '" & CStr(GrpCnt) & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, tempSQL)
                End If
            ElseIf locfieldname = v.MRX_REDUCT_COST_YN And (locvalue = "2" Or locfieldname = Nothing) Then
                ' A "2" answer removes every group, tier and post-tier row of the QID.
                For j As Integer = 0 To dsnTables.Length - 1
                    tempSQL = "DELETE FROM " & dsnTables(j) & " WHERE qid = '" & safeQID & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, tempSQL)
                Next j
            ElseIf locfieldname = v.MRX_VBD_YN And (locvalue = "2" Or locfieldname = Nothing) Then
                For j As Integer = 0 To dsnTables.Length - 1
                    tempSQL = "DELETE FROM " & dsnTables(j) & " WHERE qid = '" & safeQID & "'"
                    Transaction.TransactionExecute(de_public.public_de_vbidconn, tempSQL)
                Next j
            ElseIf locfieldname = v.MRX_FORMULARY_TIERS_NUM Then
                ' Here GrpCnt is the new number of formulary tiers. Tier rows numbered above it
                ' are deleted from both tier tables, with val() comparing the ids as numbers.
                tempSQL = "DELETE FROM PBPMRX_T_VBID WHERE qid = '" & safeQID & "' and val(MRX_TIER_id) > " & Trim(Str(GrpCnt)) & " "
                Transaction.TransactionExecute(de_public.public_de_vbidconn, tempSQL)
                tempSQL = "DELETE FROM PBPMRX_P_VBID WHERE qid = '" & safeQID & "' and val(MRX_TIER_POST_ID) > " & Trim(Str(GrpCnt)) & " "
                Transaction.TransactionExecute(de_public.public_de_vbidconn, tempSQL)
                Dim inVal As String
                Dim outVal As String
                ' Each row of rs is a group row carrying the three flag columns and
                ' MRX_TIER_GROUP_ID.
                With rs.Tables(0)
                    If .Rows.Count > 0 Then
                        For rowIdx As Integer = 0 To .Rows.Count - 1
                            With .Rows(rowIdx)
                                For j As Integer = 0 To dsnGrpCriteria.Length - 1
                                    inVal = .Item(dsnGrpCriteria(j)) & ""
                                    outVal = inVal
                                    If InStr(Trim(inVal), "1") > 0 Then
                                        ' Character pos stands for tier pos - 1, so flags beyond
                                        ' the tier count are zeroed, and the first character is
                                        ' zeroed whenever fewer than 7 tiers remain. With inVal
                                        ' "0111100" and GrpCnt 3, position 5 (tier 4) is cleared,
                                        ' giving "0111000".
                                        For pos As Integer = 2 To Len(inVal)
                                            If Mid(inVal, pos, 1) = "1" And pos - 1 > GrpCnt Then
                                                Mid(outVal, pos, 1) = "0"
                                            End If
                                        Next pos
                                        If Mid(inVal, 1, 1) = "1" And GrpCnt < 7 Then
                                            Mid(outVal, 1, 1) = "0"
                                        End If
                                        If outVal <> inVal Then
                                            ' An all-zero result is stored as NULL, and only
                                            ' strings that actually changed are written back,
                                            ' through VBIDDataConn.
                                            If outVal = "0000000" Then
                                                outVal = "NULL"
                                            Else
                                                outVal = "'" & outVal & "'"
                                            End If
                                            tempSQL = "UPDATE PBPMRX_VBID set " & dsnGrpCriteria(j) & " = " & outVal & " where qid = '" & safeQID & "' and mrx_tier_group_id = '" & Replace(.Item("MRX_TIER_GROUP_ID") & "", "'", "''") & "'"
                                            Transaction.TransactionExecute(VBIDDataConn, tempSQL)
                                        End If
                                    End If
                                Next j
                            End With
                        Next rowIdx
                    End If
                End With
            End If

            If k > GrpCnt Or grpRecs = True Then
                'Delete VBID extra groups and related records if group delete changes group count (part 1)
                If locfieldname = v.MRX_TIER_GROUP_NUM Then
                    ' For the group number field, groups GrpCnt + 1 through k are deleted from all
                    ' three tables; with k = 5 and GrpCnt = 3, groups 4 and 5 go.
                    For idx = GrpCnt + 1 To k
                        For j As Integer = 0 To dsnTables.Length - 1
                            tempSQL = "DELETE FROM " & dsnTables(j) & " WHERE qid = '" & safeQID & "' and MRX_TIER_GROUP_ID = '" & CStr(idx) & "'"
                            Transaction.TransactionExecute(de_public.public_de_vbidconn, tempSQL)
                        Next j
                    Next idx
                End If
            ElseIf (Val(k) < Val(GrpCnt)) Or (Val(k) = Val(GrpCnt) And Val(m) < Val(GrpCnt)) Then
                ' Growth runs when the highest id is below GrpCnt, or equals it while fewer groups
                ' are stored. Only the group number field sets grp_SQL; other fields leave
                ' SQLField at "QID," so no statement is executed.
                If locfieldname = v.MRX_TIER_GROUP_NUM Then grp_SQL = "INSERT INTO PBPMRX_VBID "

                ' Adds the groups above the highest stored one. With k = 2 and GrpCnt = 4, groups
                ' 3 and 4 are inserted. When the stored ids have gaps, missing lower groups are added too.
                Dim firstIdx As Short = CShort(k + 1)
                ' A count below the highest id means gaps, so the scan starts at group 1. With k =
                ' 3, m = 2 and GrpCnt = 3, groups 1 to 3 are checked and only the missing one is
                ' inserted.
                If m < k Then firstIdx = 1
                For idx = firstIdx To GrpCnt
                    If idx <= k Then
                        ' Ids up to k are looked up one by one so that existing groups are not
                        ' inserted twice.
                        Dim gapRs As DataSet = Transaction.OpenRecordset("SELECT QID FROM PBPMRX_VBID WHERE qid = '" & safeQID & "' and MRX_TIER_GROUP_ID = '" & CStr(idx) & "'", de_public.public_de_vbidconn, Nothing)
                        Dim grpFound As Boolean = gapRs.Tables("BASE").Rows.Count > 0
                        gapRs.Dispose()
                        If grpFound Then Continue For
                    End If
                    tempSQL = grp_SQL
                    SQLField = "QID,"
                    SQLValue = "'" & safeQID & "',"
                    If locfieldname = v.MRX_TIER_GROUP_NUM Then
                        SQLField = SQLField & "MRX_TIER_GROUP_ID,"
                        SQLValue = SQLValue & "'" & Trim(CStr(Val(CStr(idx))) & "") & "',"
                    End If

                    If SQLField <> "QID," Then
                        SQLField = " (" & Mid(SQLField, 1, Len(SQLField) - 1) & ")"
                        SQLValue = " VALUES(" & Mid(SQLValue, 1, Len(SQLValue) - 1) & ")"
                        tempSQL = tempSQL & SQLField & SQLValue
                        Transaction.TransactionExecute(de_public.public_de_vbidconn, tempSQL)
                    End If
                Next idx
            ElseIf Val(k) = Val(GrpCnt) Then
                'UPDATE of existing group (nothing should have been added)
            End If
        Catch ex As Exception
            ' Errors are shown through Share.MsgBox and not rethrown, so the caller does not see
            ' the failure.
            Share.MsgBox("Error processing VBID records. " & ex.Message)
        End Try

        rs.Dispose()
    End Sub

End Module
