Partial Module basPBPgroups
    ''' <summary>
    ''' Brings the group or tier rows for one question in line with a new count. Either an existing
    ''' per-field routine runs (gap coverage or gap tier ids), or rows numbered above GrpCnt are
    ''' deleted, or the missing numbers up to GrpCnt are inserted. After some inserts, dependent
    ''' screens are pre-filled through Populate_RX_PreICLCostSharing and PrePopFromPreICL. Any
    ''' runtime error shows a message box and leaves the sub.
    ''' </summary>
    Private Sub ProcessGroupRecords(ByVal currQID As String, ByVal Benefit_Type As String, ByVal locfieldname As String, ByVal locvalue As String, ByVal GrpCnt As Short, ByVal GapGrpCnt As Short, ByVal inGrpSQL As String, ByVal TypeCnt As Short, ByVal GapTierIds As String, ByVal inExcludedTierFlag As Boolean)
        Dim Level1 As String
        Dim sfields As String = Nothing
        Dim svalues As String = Nothing
        On Error GoTo ErrorHandler
        Dim locrs As New DataSet
        Dim cmdstr As String
        Dim Found As Boolean = False
        Dim FoundBen As Boolean = False
        Dim z As Short
        Dim ReplaceStr As String
        Dim SaveTierStr As String
        Dim locSQL As String
        Dim insSQL As String
        ' predo is the highest group number already stored, and the insert loop starts just above
        ' it. dogroups keeps that same value even after predo is reset.
        Dim predo As Short = Nothing
        Dim cntgrp As Short = Nothing
        Dim dogroups As Short = Nothing
        cmdstr = Nothing
        locSQL = Nothing
        SaveTierStr = Nothing
        ReplaceStr = Nothing
        ' The PBP_C yes/no flags and the two benefit-description category fields set FoundBen when
        ' the count is zero. That forces the delete branch further down even if no group rows are
        ' counted.
        If (InStr(locfieldname, "PBP_C") > 0 And InStr(locfieldname, "_YN") > 0) Or locfieldname = "PBP_C_OON_MC_BENDESC_CATS" Or locfieldname = "PBP_C_OON_NMC_BENDESC_CATS" Then
            If GrpCnt = 0 Then
                FoundBen = True
            End If
            predo = 0
            cntgrp = 0
        ElseIf locfieldname = "MRX_ALT_COV_LMT_YN" Or locfieldname = "MRX_ALT_GAP_COVG_YN" Then
            ' For the two gap-coverage flags, tier rows with type TypeCnt or type 4 are deleted:
            ' all of them when there are no gap groups, otherwise only those whose id is not in
            ' GapTierIds. Str gives a leading space for positive numbers, so Trim is needed inside
            ' the quotes. GapTierIds goes straight into the SQL IN list, so it must be a
            ' comma-separated list of numbers.
            If GapGrpCnt = 0 Then
                cmdstr = "DELETE FROM PBPMRX_T" & " WHERE qid = '" & currQID & "'" & " and MRX_TIER_BENEFIT_TYPE = '" & Benefit_Type & "'" & " and MRX_TIER_type_id IN ('" & Trim(Str(TypeCnt)) & "','" & 4 & "') " & " "
            Else
                cmdstr = "DELETE FROM PBPMRX_T" & " WHERE qid = '" & currQID & "'" & " and MRX_TIER_BENEFIT_TYPE = '" & Benefit_Type & "'" & " and MRX_TIER_type_id IN ('" & Trim(Str(TypeCnt)) & "','" & 4 & "')" & " and val(MRX_TIER_id) NOT IN (" & GapTierIds & ") "
            End If
            TransactionExecute(de_public.public_de_dataconn, cmdstr)
            ' SaveTierStr starts as the full gap id list. Every tier id still stored is stripped
            ' from it with Replace_String_With, leaving only the ids that still need a row. InStr
            ' is a substring test, so an id is matched anywhere inside the list.
            If GapGrpCnt = 0 Then
                SaveTierStr = Nothing
            Else
                SaveTierStr = GapTierIds
                locrs = OpenRecordset("select MRX_TIER_id" & " from pbpmrx_t" & " WHERE qid = '" & currQID & "'" & " and MRX_TIER_BENEFIT_TYPE = '" & Benefit_Type & "'" & " and MRX_TIER_type_id IN ('" & Trim(Str(TypeCnt)) & "','" & 4 & "')" & " group by MRX_TIER_id" & " order by MRX_TIER_id ", de_public.public_de_dataconn, Nothing)
                If locrs.Tables("BASE").Rows.Count > 0 Then
                    For z = 0 To locrs.Tables("BASE").Rows.Count - 1
                        With locrs.Tables("BASE").Rows.Item(z)
                            ReplaceStr = Trim(.Item("MRX_TIER_ID") & Nothing)
                            If InStr(GapTierIds, ReplaceStr) > 0 Then
                                SaveTierStr = Replace_String_With(SaveTierStr, ReplaceStr, Nothing)
                            End If
                        End With
                    Next
                End If
            End If
            ' Only one separator is removed: a leading comma, or else a trailing one. Found is set
            ' only if ids remain after this.
            If SaveTierStr <> Nothing Then
                If Mid(SaveTierStr, 1, 1) = "," Then
                    SaveTierStr = Mid(SaveTierStr, 2)
                Else
                    If Mid(SaveTierStr, Len(SaveTierStr), 1) = "," Then
                        SaveTierStr = Left(SaveTierStr, Len(SaveTierStr) - 1)
                    End If
                End If
                If SaveTierStr <> Nothing Then
                    Found = True
                End If
            End If
            locrs.Dispose()
            ' Tier ids 1 to 7 are tried in turn. A row is inserted only when the id appears in
            ' SaveTierStr and is not above the gap group count. For example, SaveTierStr "2,3"
            ' with GapGrpCnt 3 inserts tiers 2 and 3.
            If Found Then
                cmdstr = "INSERT INTO PBPMRX_T "
                For z = 1 To 7
                    insSQL = cmdstr
                    sfields = "QID,"
                    svalues = "'" & currQID & "',"
                    If InStr(SaveTierStr, CStr(z)) > 0 And z <= Val(Trim(Str(GapGrpCnt))) Then
                        sfields = sfields & "MRX_TIER_BENEFIT_TYPE,"
                        svalues = svalues & "'" & Trim(Benefit_Type & Nothing) & "',"

                        sfields = sfields & "MRX_TIER_TYPE_ID,"
                        svalues = svalues & "'" & Trim(TypeCnt & Nothing) & "',"

                        sfields = sfields & "MRX_TIER_ID,"
                        svalues = svalues & "'" & Trim(Val(CStr(z)) & Nothing) & "',"

                        sfields = " (" & Mid(sfields, 1, Len(sfields) - 1) & ")"
                        svalues = " VALUES(" & Mid(svalues, 1, Len(svalues) - 1) & ")"
                        insSQL = insSQL & sfields & svalues
                        TransactionExecute(de_public.public_de_dataconn, insSQL)
                    End If
                Next
                ' "Alternative - Gap" takes the alternative gap branch of PrePopFromPreICL. With
                ' no field name, it lacks "Tier Type and Cost-Share Structure", so that branch
                ' loops over every tier and copies ICL labels and locations to gap and OOP.
                Level1 = "Alternative - Gap"
                PrePopFromPreICL(Level1, currQID, de_public.public_de_dataconn, Nothing)
            End If
            ' These gap branches end here and never reach the generic count logic below.
            Exit Sub
        ElseIf locfieldname = "MRX_ALT_GAP_COVG_TIER" Then
            If GapGrpCnt = 0 Then
                SaveTierStr = "0"
            Else
                SaveTierStr = GapTierIds
            End If
            ' Tier rows above the new count, or not in the gap id list, are deleted. Then the ids
            ' already present are removed from the list exactly as in the gap-coverage branch.
            cmdstr = "DELETE FROM PBPMRX_T" & " WHERE qid = '" & currQID & "'" & " and MRX_TIER_BENEFIT_TYPE = '" & Benefit_Type & "'" & " and MRX_TIER_type_id IN ('" & Trim(Str(TypeCnt)) & "','" & 4 & "')" & " and (val(MRX_TIER_id) > " & Trim(Str(GrpCnt)) & " or val(MRX_TIER_id) NOT IN (" & GapTierIds & ")) "
            TransactionExecute(de_public.public_de_dataconn, cmdstr)
            SaveTierStr = GapTierIds
            locrs = OpenRecordset("select MRX_TIER_id" & " from pbpmrx_t" & " WHERE qid = '" & currQID & "'" & " and MRX_TIER_BENEFIT_TYPE = '" & Benefit_Type & "'" & " and MRX_TIER_type_id IN ('" & Trim(Str(TypeCnt)) & "','" & 4 & "')" & " group by MRX_TIER_id" & " order by MRX_TIER_id ", de_public.public_de_dataconn, Nothing)
            If locrs.Tables("BASE").Rows.Count > 0 Then
                For z = 0 To locrs.Tables("BASE").Rows.Count - 1
                    With locrs.Tables("BASE").Rows.Item(z)
                        ReplaceStr = Trim(.Item("MRX_TIER_id") & Nothing)
                        If InStr(GapTierIds, ReplaceStr) > 0 Then
                            SaveTierStr = Replace_String_With(SaveTierStr, ReplaceStr, Nothing)
                        End If
                    End With
                Next
            End If
            ' Inserts happen only when there is at least one gap group. Unlike the branch above,
            ' tier ids are capped by GrpCnt rather than GapGrpCnt.
            If SaveTierStr <> Nothing And GapGrpCnt > 0 Then
                If Mid(SaveTierStr, 1, 1) = "," Then
                    SaveTierStr = Mid(SaveTierStr, 2)
                Else
                    If Mid(SaveTierStr, Len(SaveTierStr), 1) = "," Then
                        SaveTierStr = Left(SaveTierStr, Len(SaveTierStr) - 1)
                    End If
                End If
                If SaveTierStr <> Nothing Then
                    Found = True
                End If
            End If
            locrs.Dispose()
            If Found Then
                cmdstr = "INSERT INTO PBPMRX_T "
                For z = 1 To 7
                    insSQL = cmdstr
                    sfields = "QID,"
                    svalues = "'" & currQID & "',"
                    If InStr(SaveTierStr, CStr(z)) > 0 And z <= Val(Trim(Str(GrpCnt))) Then
                        sfields = sfields & "MRX_TIER_BENEFIT_TYPE,"
                        svalues = svalues & "'" & Trim(Benefit_Type & Nothing) & "',"

                        sfields = sfields & "MRX_TIER_TYPE_ID,"
                        svalues = svalues & "'" & Trim(TypeCnt & Nothing) & "',"

                        sfields = sfields & "MRX_TIER_ID,"
                        svalues = svalues & "'" & Trim(Val(CStr(z)) & Nothing) & "',"

                        sfields = " (" & Mid(sfields, 1, Len(sfields) - 1) & ")"
                        svalues = " VALUES(" & Mid(svalues, 1, Len(svalues) - 1) & ")"
                        insSQL = insSQL & sfields & svalues
                        TransactionExecute(de_public.public_de_dataconn, insSQL)
                    End If
                Next
                Level1 = "Alternative - Gap"
                PrePopFromPreICL(Level1, currQID, de_public.public_de_dataconn, Nothing)
            End If
            Exit Sub
        End If
        ' inGrpSQL must return the columns maxgrp and cntgrp. Blank values count as 0, and an
        ' empty result leaves both at their earlier values. Existing groups 1, 2 and 4 would give
        ' maxgrp 4 and cntgrp 3.
        If inGrpSQL <> Nothing Then
            locrs = OpenRecordset(inGrpSQL, de_public.public_de_dataconn, Nothing)
            If locrs.Tables("BASE").Rows.Count > 0 Then
                With locrs.Tables("BASE").Rows.Item(0)
                    If Trim(.Item("maxgrp") & Nothing) = Nothing Then
                        predo = 0
                    Else
                        predo = .Item("maxgrp")
                    End If
                    dogroups = predo
                    If Trim(.Item("cntgrp") & Nothing) = Nothing Then
                        cntgrp = 0
                    Else
                        cntgrp = .Item("cntgrp")
                    End If
                End With
            End If
            locrs.Dispose()
        End If
        ' Rows are deleted when the stored maximum is above the new count, or when a yes/no flag
        ' was cleared. Each field name selects its own table and filter.
        If predo > GrpCnt Or FoundBen Then
            If locfieldname = "PBP_C_OON_OUTPT_GROUP_NUM" Then
                cmdstr = "DELETE FROM pbpc_oon" & " WHERE qid = '" & currQID & "'" & " and val(PBP_C_OON_OUTPT_GROUP_NUM_ID) > " & Trim(Str(GrpCnt)) & " "
            ElseIf locfieldname = "PBP_C_POS_OUTPT_GROUP_NUM" Then
                cmdstr = "DELETE FROM pbpc_pos" & " WHERE qid = '" & currQID & "'" & " and val(PBP_C_POS_OUTPT_GROUP_NUM_ID) > " & Trim(Str(GrpCnt)) & " "
            ElseIf locfieldname = "PBP_C_VT_US_OUTPT_GROUP_NUM" Then
                cmdstr = "DELETE FROM pbpc_vt" & " WHERE qid = '" & currQID & "'" & " AND PBP_C_VT_GRP_TYPE = '1'" & " AND val(PBP_C_VT_GRP_ID) > " & Trim(Str(GrpCnt)) & " "
            ElseIf locfieldname = "PBP_C_OON_YN" Or locfieldname = "PBP_C_OON_MC_BENDESC_CATS" Or locfieldname = "PBP_C_OON_NMC_BENDESC_CATS" Then
                cmdstr = "DELETE FROM pbpc_oon" & " WHERE qid = '" & currQID & "'"
            ElseIf locfieldname = "PBP_C_POS_YN" Or locfieldname = "PBP_C_POS_MC_BENDESC_SUBCATS" Or locfieldname = "PBP_C_POS_NMC_BENDESC_SUBCATS" Then
                cmdstr = "DELETE FROM pbpc_pos" & " WHERE qid = '" & currQID & "'"
            ElseIf locfieldname = "MRX_BENEFIT_TYPE" Then
                cmdstr = "DELETE FROM PBPMRX_T" & " WHERE qid = '" & currQID & "'" & " and mrx_tier_benefit_type <> '" & Benefit_Type & "'"
                locSQL = "DELETE FROM PBPMRX_P" & " WHERE qid = '" & currQID & "'" & " and MRX_TIER_POST_BENEFIT_TYPE <> '" & Benefit_Type & "'"
            ElseIf TypeCnt = 1 Then
                cmdstr = "DELETE FROM PBPMRX_T" & " WHERE qid = '" & currQID & "'" & " and MRX_TIER_BENEFIT_TYPE = '" & Benefit_Type & "'" & " and MRX_TIER_type_id IN ('" & Trim(Str(TypeCnt)) & "','" & 4 & "')" & " and val(MRX_TIER_id) > " & Trim(Str(GrpCnt)) & " "
            ElseIf TypeCnt = 3 Then
                cmdstr = "DELETE FROM PBPMRX_T" & " WHERE qid = '" & currQID & "'" & " and MRX_TIER_BENEFIT_TYPE = '" & Benefit_Type & "'" & " and MRX_TIER_type_id IN ('" & Trim(Str(TypeCnt)) & "','" & 4 & "')" & " and (val(MRX_TIER_id) > " & Trim(Str(GrpCnt)) & " or val(MRX_TIER_id) NOT IN (" & GapTierIds & ")) "
            Else
                cmdstr = "DELETE FROM PBPMRX_P" & " WHERE qid = '" & currQID & "'" & " and MRX_TIER_POST_BENEFIT_TYPE = '" & Benefit_Type & "'" & " and MRX_TIER_POST_TYPE_id IN ('" & Trim(Str(TypeCnt)) & "','" & 4 & "')" & " and val(MRX_TIER_POST_ID) > " & Trim(Str(GrpCnt)) & " "
            End If
            TransactionExecute(de_public.public_de_dataconn, cmdstr)
            If locSQL <> Nothing Then
                TransactionExecute(de_public.public_de_dataconn, locSQL)
            End If
            ' When the tier count shrinks on a plan with both VBID and reduced-cost flags set to
            ' "1", the VBID rows are reconciled too. And does not short-circuit, so both screenset
            ' rows are read on every pass through this branch.
            If locfieldname = "MRX_FORMULARY_TIERS_NUM" And PublicDeclares.ScreensetRecordSets("PBP").zdatatable.rows(0).item("PBP_A_VBID_INDICATOR") & Nothing = "1" AndAlso PublicDeclares.ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item("MRX_REDUCT_COST_YN") & Nothing = "1" Then
                ProcessGroup_VBID_RX_Records(currQID, eVar(locfieldname), locvalue, GrpCnt, "", "SELECT * FROM PBPMRX_VBID WHERE QID = '" & currQID & "'", "")
            End If
        ElseIf (Val(CStr(predo))) < (Val(CStr(GrpCnt))) Or (Val(CStr(predo)) = Val(CStr(GrpCnt))) And (Val(CStr(cntgrp)) < (Val(CStr(GrpCnt)))) Then
            ' Rows are inserted when the stored maximum is below the count, or equal to it with
            ' fewer groups than the count (a gap in numbering). And binds tighter than Or here.
            If locfieldname = "PBP_C_OON_OUTPT_GROUP_NUM" Then
                cmdstr = "INSERT INTO pbpc_oon "
            ElseIf locfieldname = "PBP_C_POS_OUTPT_GROUP_NUM" Then
                cmdstr = "INSERT INTO pbpc_pos "
            Else
                ' In the numbering-gap case, predo is reset to 0 so the loop runs over every
                ' number from 1. The per-type checks below still skip the number equal to
                ' dogroups. When inExcludedTierFlag is set, the loop keeps its higher starting
                ' point.
                If (Val(CStr(predo))) = (Val(CStr(GrpCnt))) And (Val(CStr(cntgrp))) < (Val(CStr(GrpCnt))) And Not inExcludedTierFlag Then
                    predo = 0
                End If
                If TypeCnt = 1 Or TypeCnt = 3 Then
                    cmdstr = "INSERT INTO PBPMRX_T "
                Else
                    cmdstr = "INSERT INTO PBPMRX_P "
                End If
            End If
            ' The loop runs from predo+1 to GrpCnt, so predo 2 with GrpCnt 5 tries 3, 4 and 5. It
            ' does nothing when predo is already at or above GrpCnt.
            For z = predo + 1 To GrpCnt
                insSQL = cmdstr
                sfields = "QID,"
                svalues = "'" & currQID & "',"
                If locfieldname = "PBP_C_OON_OUTPT_GROUP_NUM" Then

                    sfields = sfields & "PBP_C_OON_OUTPT_GROUP_NUM_ID,"
                    svalues = svalues & "'" & Trim(Val(CStr(z)) & Nothing) & "',"

                ElseIf locfieldname = "PBP_C_POS_OUTPT_GROUP_NUM" Then

                    sfields = sfields & "PBP_C_POS_OUTPT_GROUP_NUM_ID,"
                    svalues = svalues & "'" & Trim(Val(CStr(z)) & Nothing) & "',"

                Else
                    If TypeCnt = 1 Then
                        ' The pre-ICL excluded-only field adds just the last tier, and only when
                        ' the stored maximum differs from the new count.
                        If locfieldname = "MRX_ALT_PRE_ICL_EXCLUD_ONLY_YN" Then
                            If z = GrpCnt And dogroups <> GrpCnt Then
                                sfields = sfields & "MRX_TIER_BENEFIT_TYPE,"
                                svalues = svalues & "'" & Trim(Benefit_Type & Nothing) & "',"

                                sfields = sfields & "MRX_TIER_TYPE_ID,"
                                svalues = svalues & "'" & Trim(TypeCnt & Nothing) & "',"

                                sfields = sfields & "MRX_TIER_ID,"
                                svalues = svalues & "'" & Trim(Val(CStr(z)) & Nothing) & "',"

                            Else
                            End If

                        ElseIf z <> dogroups Then

                            ' The number equal to the stored maximum is skipped because that row
                            ' already exists.
                            sfields = sfields & "MRX_TIER_BENEFIT_TYPE,"
                            svalues = svalues & "'" & Trim(Benefit_Type & Nothing) & "',"

                            sfields = sfields & "MRX_TIER_TYPE_ID,"
                            svalues = svalues & "'" & Trim(TypeCnt & Nothing) & "',"

                            sfields = sfields & "MRX_TIER_ID,"
                            svalues = svalues & "'" & Trim(Val(CStr(z)) & Nothing) & "',"

                        End If
                    ElseIf TypeCnt = 3 Then
                        ' Type 3 inserts only tier ids listed in GapTierIds and above the stored
                        ' maximum.
                        If InStr(GapTierIds, CStr(z)) > 0 And z > dogroups Then

                            sfields = sfields & "MRX_TIER_BENEFIT_TYPE,"
                            svalues = svalues & "'" & Trim(Benefit_Type & Nothing) & "',"

                            sfields = sfields & "MRX_TIER_TYPE_ID,"
                            svalues = svalues & "'" & Trim(TypeCnt & Nothing) & "',"

                            sfields = sfields & "MRX_TIER_ID,"
                            svalues = svalues & "'" & Trim(Val(CStr(z)) & Nothing) & "',"

                        End If
                    Else
                        ' The post-ICL excluded-only field follows the same last-tier rule, but
                        ' writes post-tier columns.
                        If locfieldname = "MRX_POST_EXCLUD_ONLY_YN" Then
                            If z = GrpCnt And dogroups <> GrpCnt Then
                                sfields = sfields & "MRX_TIER_POST_BENEFIT_TYPE,"
                                svalues = svalues & "'" & Trim(Benefit_Type & Nothing) & "',"

                                sfields = sfields & "MRX_TIER_POST_TYPE_ID,"
                                svalues = svalues & "'" & Trim(TypeCnt & Nothing) & "',"

                                sfields = sfields & "MRX_TIER_POST_ID,"
                                svalues = svalues & "'" & Trim(Val(CStr(z)) & Nothing) & "',"

                            Else
                            End If

                        ElseIf z <> dogroups Then

                            sfields = sfields & "MRX_TIER_POST_BENEFIT_TYPE,"
                            svalues = svalues & "'" & Trim(Benefit_Type & Nothing) & "',"

                            sfields = sfields & "MRX_TIER_POST_TYPE_ID,"
                            svalues = svalues & "'" & Trim(TypeCnt & Nothing) & "',"

                            sfields = sfields & "MRX_TIER_POST_ID,"
                            svalues = svalues & "'" & Trim(Val(CStr(z)) & Nothing) & "',"

                        End If
                    End If
                End If
                ' A number for which no column was added leaves sfields at "QID,", and no
                ' statement is run for it.
                If sfields <> "QID," Then
                    ' The trailing comma is cut from both lists before they are wrapped into the
                    ' column list and the VALUES clause.
                    sfields = " (" & Mid(sfields, 1, Len(sfields) - 1) & ")"
                    svalues = " VALUES(" & Mid(svalues, 1, Len(svalues) - 1) & ")"
                    insSQL = insSQL & sfields & svalues
                    TransactionExecute(de_public.public_de_dataconn, insSQL)
                    ' For cost-share fields, each new tier is filled at once with that tier number
                    ' z. The "OOP Threshold" call then takes the non-tier branch of
                    ' PrePopFromPreICL, which copies ICL labels, and where chosen cost structures,
                    ' to OOP for every tier.
                    If locfieldname = "MRX_AE_OOPTCS_APPLY" Or locfieldname = "MRX_ALT_CSTSHR_POST_OOPT" Or locfieldname = "MRX_ALT_CSTSHR_POST_OOPT_MMP" Or locfieldname = "MRX_AE_CSTSHR_APPLY" Or locfieldname = "MRX_ALT_PRE_ICL_COST_SHARE" Or locfieldname = "MRX_ALT_PRE_ICL_COST_SHARE_MMP" Then
                        Populate_RX_PreICLCostSharing(Benefit_Type, locfieldname, locvalue, currQID, z, de_public.public_de_dataconn)
                        Level1 = "OOP Threshold"
                        PrePopFromPreICL(Level1, currQID, de_public.public_de_dataconn, Nothing)
                    End If
                End If
            Next
        Else
            ' When the count is unchanged, a cost-share change still repopulates, with tier 0 in
            ' place of a single new tier. The same OOP pre-population follows.
            If Val(CStr(predo)) = (Val(CStr(GrpCnt))) Then
                If locfieldname = "MRX_AE_CSTSHR_APPLY" Or locfieldname = "MRX_ALT_PRE_ICL_COST_SHARE" Or locfieldname = "MRX_ALT_PRE_ICL_COST_SHARE_MMP" Then
                    Populate_RX_PreICLCostSharing(Benefit_Type, locfieldname, locvalue, currQID, 0, de_public.public_de_dataconn)
                    Level1 = "OOP Threshold"
                    PrePopFromPreICL(Level1, currQID, de_public.public_de_dataconn, Nothing)
                ElseIf locfieldname = "MRX_AE_OOPTCS_APPLY" Or locfieldname = "MRX_ALT_CSTSHR_POST_OOPT" Or locfieldname = "MRX_ALT_CSTSHR_POST_OOPT_MMP" Then
                    Populate_RX_PreICLCostSharing(Benefit_Type, locfieldname, locvalue, currQID, 0, de_public.public_de_dataconn)
                    Level1 = "OOP Threshold"
                    PrePopFromPreICL(Level1, currQID, de_public.public_de_dataconn, Nothing)
                End If
            End If
        End If
        Exit Sub
ErrorHandler:
        MsgBox("Error in ProcessGroupRecords:  " & Err.Description)
        Exit Sub
    End Sub
End Module
