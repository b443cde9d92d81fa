' Applies the follow-up database changes after a grouping or tier field is edited on one of four
' screensets, then redraws the screens. The screenset name picks the branch: MRXSS000 for drug
' tiers and their value-based groups, WKSHTC for out-of-network and point-of-service group
' records, SCNSETD for adding or deleting optional supplemental packages, and WKSHTB19 for
' value-based Part C packages. Each branch reads the edited field's new value and its screen
' recordset, deletes, converts or trims the dependent rows, and hands the rest to
' ProcessGroupRecords or the VBID helpers. After any branch that runs to the end, the shared
' recordsets are refreshed and the screens and goto combo are reloaded.
Partial Module basPBPgroups

    ''' <summary>
    ''' Callers pass the goto combo, the current screen id, the QID whose rows are changed, the
    ''' edited field's name, the screen's variable collection and the screenset name. An empty
    ''' result lets the edit stand; "CANCEL" tells the caller to undo it.
    ''' </summary>
    Public Function Equation_Process_Group_Record(ByRef cmbgoto As ComboBox, ByRef screens_id As String, ByVal currQID As String,
                                                 ByRef locfieldname As String, ByRef VarCollection As Collection,
                                                 ByVal screenset_name As String) As String
        'update all records to reflect current group number (replace old if any) reflect current group number
        On Error GoTo ERROR_TRAP

        Dim tiernum As Short
        Dim newrecset As Short
        Dim lintlen As Short
        Dim gotoid As Integer
        Dim pcfile As String
        Dim locfieldname1 As String
        Dim orig_match_vars As String
        Dim lstrDeleteField_fordelete As String = vbNullString
        Dim currRecSet As DataSet
        Dim locVar As v
        Dim currbentype As String = vbNullString
        Dim AEtiernum As Short
        Dim mmptiernum As Short
        Dim gaptiernum As Short
        Dim lstrQuery As String
        Dim compsql As String
        Dim lstrQuery2 As String
        Dim lstrQuery3 As String
        Dim lstrQuery4 As String
        Dim IssueSeed As Boolean = False
        Dim tempRS As DataRow
        Dim FORMULARY_TIERS As String
        Dim AE_CSTSHR As String
        Dim AE_OOPCS As String
        Dim PREICLCostShare As String
        Dim PREICLCostShareMMP As String = vbNullString
        Dim POSTOOPTCostShare As String
        Dim POSTOOPTCostShareMMP As String
        Dim GAPTIERS As String
        Dim TEMPTIERS As String = vbNullString
        Dim TEMPGAPTIERS As String = vbNullString
        Dim COV_LMT_YN As String
        Dim PREICLTIERS_YN As String = vbNullString
        Dim OTHER_BENDESC_CATS As String = vbNullString
        ' Single quotes in the QID are doubled so it can be put between quotes in every SQL string
        ' below.
        Dim sqlQID As String = Replace(currQID, "'", "''")
        currRecSet = New DataSet
        Dim TEMPGROUPNUM As String = vbNullString
        ' locVar holds the edited field as a v member, so the branches below can test which field
        ' changed by comparing against v members.
        locVar = eVar(locfieldname)

        ' TEMPGROUPNUM receives the field's new value, trimmed. On SCNSETD it is the package
        ' identifier and not the edited field, because the add and delete labels carry no value of
        ' their own.
        If screenset_name = "MRXSS000" Then 'screenset
            TEMPGROUPNUM = Trim(Equation_GetVar_Value(VarCollection, locfieldname, de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & vbNullString)
        ElseIf screenset_name = "WKSHTC" Then 'screenset
            TEMPGROUPNUM = Trim(Equation_GetVar_Value(VarCollection, locfieldname, de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & vbNullString)
        ElseIf screenset_name = "SCNSETD" Then 'screenset
            TEMPGROUPNUM = Trim(Equation_GetVar_Value(VarCollection, "PBP_D_OPT_IDENTIFIER", de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & vbNullString)
        ElseIf screenset_name = "WKSHTB19" Then 'screenset
            TEMPGROUPNUM = Trim(Equation_GetVar_Value(VarCollection, locfieldname, de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & vbNullString)
        End If

        ' The result stays empty except on the optional-package paths and on an error, which
        ' return "CANCEL" to stop the change.
        Equation_Process_Group_Record = vbNullString
        ' The three query strings and the three tier type ids start empty or zero; a tier type id
        ' left at zero means no ProcessGroupRecords call is made for it.
        lstrQuery = vbNullString
        lstrQuery2 = vbNullString
        lstrQuery3 = vbNullString
        AEtiernum = 0
        mmptiernum = 0
        gaptiernum = 0
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        ' Every field on the drug screenset shares this setup: the recordset registered for the
        ' field's pcfile provides the screen's SQL, its WHERE text, its table name and its first
        ' row, which holds the values already saved on screen.
        If screenset_name = "MRXSS000" Then 'screenset
            compsql = ScreensetRecordSets(VarCollection.Item(locfieldname).pcfile).thesql
            orig_match_vars = ScreensetRecordSets(VarCollection.Item(locfieldname).pcfile).where
            pcfile = ScreensetRecordSets(VarCollection.Item(locfieldname).pcfile).pcfile
            tempRS = ScreensetRecordSets(VarCollection.Item(locfieldname).pcfile).zDataTable.rows(0)

            ' Group counts above 15 are ignored, and the function returns without reloading
            ' anything.
            If locVar = v.MRX_TIER_GROUP_NUM Then  'rx group
                If Val(TEMPGROUPNUM) > 15 Then Exit Function
                'find max count
                lstrQuery = "SELECT max(val(MRX_TIER_GROUP_ID)) as maxgrp,count(*) as cntgrp FROM PBPMRX_VBID WHERE qid = '" & sqlQID & "'"
                ProcessGroup_VBID_RX_Records(currQID, locVar, TEMPGROUPNUM, Val(TEMPGROUPNUM), screens_id, lstrQuery, Nothing)
            ElseIf locVar = v.MRX_TIER_PHASE Then
                ' An empty phase is treated as "000" so the checks below see three characters.
                If TEMPGROUPNUM = "" Then TEMPGROUPNUM = "000"
                'if group num old to new and previously was 4cs24 then don't update
                If Trim(ScreensetRecordSets("PBPMRX").zDatatable.rows(0).item("MRX_BENEFIT_TYPE") & vbNullString) <> "4" And Mid(TEMPGROUPNUM, 3, 1) = "1" Then Exit Function
                ' Records are processed only when at least one character of the phase is "0";
                ' "111" under benefit type 4 falls through with no changes.
                If TEMPGROUPNUM.Contains("0") Then
                    ' gotoid is the group id of the screen's own record, not its list position.
                    gotoid = Val(tempRS.Item("MRX_TIER_GROUP_ID") & vbNullString)
                    ProcessGroup_VBID_RX_Records(currQID, locVar, TEMPGROUPNUM, gotoid, screens_id, Nothing, Nothing)
                End If
            ElseIf locfieldname.Contains("MRX_GROUP_TIERS") Then 'process group plan benefit screen
                ' tiernum is the number of formulary tiers on the plan, used as an upper limit for
                ' the selected tiers.
                tiernum = Val(ScreensetRecordSets("PBPMRX").zDatatable.rows(0).item("MRX_FORMULARY_TIERS_NUM") & vbNullString)  '# of ti num
                ' compsql is reused here to hold the tier flag string, one character per tier, "1"
                ' meaning selected.
                compsql = TEMPGROUPNUM

                If InStr(compsql, "1") > 0 Then
                    ' Positions 2 onward map to tiers 1 upward, and a flag beyond tiernum returns
                    ' at once without processing. Example: "0110000" with tiernum 3 gives
                    ' TEMPTIERS "1,2".
                    For lintlen = 2 To Len(compsql)
                        If Mid(compsql, lintlen, 1) = "1" Then
                            If TEMPTIERS <> vbNullString Then
                                TEMPTIERS = TEMPTIERS & ","
                            End If
                            If (lintlen - 1) > tiernum Then Exit Function
                            TEMPTIERS = TEMPTIERS & CStr(lintlen - 1)
                        End If
                    Next
                    ' After the loop lintlen is one past the string length, so a "1" in the first
                    ' position stands for the tier equal to the string length; "1000000" gives
                    ' tier 7, and with tiernum below 7 the function returns.
                    If Mid(compsql, 1, 1) = "1" Then
                        If TEMPTIERS <> vbNullString Then
                            TEMPTIERS = TEMPTIERS & ","
                        End If
                        If (lintlen - 1) > tiernum Then Exit Function
                        TEMPTIERS = TEMPTIERS & CStr(lintlen - 1)
                    End If
                Else
                    ' No selected tier at all is passed on as the single tier "0".
                    TEMPTIERS = "0"
                End If
                ' gotoid is the group id stored on the screen's own record, used to find that
                ' group's tier rows.
                gotoid = Val(tempRS.Item("MRX_TIER_GROUP_ID") & vbNullString)

                ' Screens whose id contains "_OOP" look up the post-threshold tier rows of the
                ' group; all other screens look up the tier rows of the group for a tier type: 3
                ' for gap fields, 1 for ICL fields, and 0 otherwise.
                If screens_id.Contains("_OOP") Then
                    lstrQuery = "SELECT MRX_TIER_POST_ID FROM PBPMRX_P_VBID WHERE qid = '" & sqlQID & "' and MRX_TIER_GROUP_ID = '" & gotoid & "'"
                Else
                    If locfieldname.Contains("GAP") Then
                        AEtiernum = 3
                    ElseIf locfieldname.Contains("ICL") Then
                        AEtiernum = 1
                    End If

                    lstrQuery = "SELECT MRX_TIER_ID FROM PBPMRX_T_VBID WHERE qid = '" & sqlQID & "' and MRX_TIER_GROUP_ID = '" & gotoid &
                                "' and MRX_TIER_TYPE_ID = '" & AEtiernum & "'"
                End If
                ProcessGroup_VBID_RX_Records(currQID, locVar, TEMPGROUPNUM, gotoid, screens_id, lstrQuery, TEMPTIERS)

            ElseIf locVar = v.MRX_REDUCT_COST_YN And (TEMPGROUPNUM = "2" Or TEMPGROUPNUM = vbNullString) Then
                ProcessGroup_VBID_RX_Records(currQID, locVar, TEMPGROUPNUM, 0, Nothing, Nothing, Nothing)
            ElseIf locVar = v.MRX_VBD_YN And (TEMPGROUPNUM = "2" Or TEMPGROUPNUM = vbNullString) Then
                ProcessGroup_VBID_RX_Records(currQID, locVar, TEMPGROUPNUM, 0, Nothing, Nothing, Nothing)
            Else
                ' Every other drug field needs the current benefit type, tier count and cost share
                ' answers from the saved row; they decide which tier tables are affected below.
                currbentype = Trim(tempRS.Item("MRX_BENEFIT_TYPE") & vbNullString)
                tiernum = Val(Trim(tempRS.Item("MRX_FORMULARY_TIERS_NUM") & vbNullString))
                AE_CSTSHR = tempRS.Item("MRX_AE_CSTSHR_APPLY") & vbNullString
                AE_OOPCS = tempRS.Item("MRX_AE_OOPTCS_APPLY") & vbNullString
                PREICLCostShare = tempRS.Item("MRX_ALT_PRE_ICL_COST_SHARE") & vbNullString
                PREICLCostShareMMP = tempRS.Item("MRX_ALT_PRE_ICL_COST_SHARE_MMP") & vbNullString
                POSTOOPTCostShare = tempRS.Item("MRX_ALT_CSTSHR_POST_OOPT") & vbNullString
                POSTOOPTCostShareMMP = tempRS.Item("MRX_ALT_CSTSHR_POST_OOPT_MMP") & vbNullString
                GAPTIERS = tempRS.Item("MRX_ALT_GAP_COVG_YN") & vbNullString  'GAP COVERAGE YES/NO

                COV_LMT_YN = tempRS.Item("MRX_ALT_COV_LMT_YN") & vbNullString
                FORMULARY_TIERS = tempRS.Item("MRX_ALT_GAP_COVG_TIER") & vbNullString    'TIERS
                ' newrecset starts as CountFor's result for "1" in the gap tier flags and is later
                ' passed to ProcessGroupRecords; several branches reset it to 0.
                newrecset = CountFor(FORMULARY_TIERS, "1")
                Dim MRX_FORM_MODEL_TYPE As String
                MRX_FORM_MODEL_TYPE = tempRS.Item("MRX_FORM_MODEL_TYPE") & vbNullString
                Dim MRX_ALT_PRE_ICL_LIS_MMP_TIERS As String
                MRX_ALT_PRE_ICL_LIS_MMP_TIERS = tempRS.Item("MRX_ALT_PRE_ICL_LIS_MMP_TIERS") & vbNullString

                ' When the gap tier field itself is being edited its flags are kept as entered;
                ' otherwise they are trimmed to the current tier count.
                If locVar = v.MRX_ALT_GAP_COVG_TIER Then
                    'do nothing with the Formulary_tiers field
                Else

                    TEMPGAPTIERS = FORMULARY_TIERS
                    If InStr(Trim(FORMULARY_TIERS), "1") > 0 Then
                        ' Each flag for a tier above tiernum is cleared in the copy. Example:
                        ' tiernum 3 and "0111100": position 5 stands for tier 4, so the copy
                        ' becomes "0111000".
                        For lintlen = 2 To Len(FORMULARY_TIERS)
                            If Mid(FORMULARY_TIERS, lintlen, 1) = "1" And
                                        (lintlen - 1) > tiernum Then
                                Mid(TEMPGAPTIERS, lintlen, 1) = "0"
                            End If
                        Next
                        ' The first position stands for the last tier (7 for a seven-character
                        ' string), so it is cleared whenever fewer than 7 tiers exist.
                        If Mid(FORMULARY_TIERS, 1, 1) = "1" And
                                       tiernum < 7 Then
                            Mid(TEMPGAPTIERS, 1, 1) = "0"
                        End If
                        ' Only when something was cleared is the trimmed string written back for
                        ' benefit type 4 and reused, with the count of selected tiers taken again.
                        If TEMPGAPTIERS <> FORMULARY_TIERS Then
                            lstrQuery4 = "UPDATE PBPMRX  set MRX_ALT_GAP_COVG_TIER = '" & TEMPGAPTIERS & "' where qid = '" & sqlQID & "' and mrx_benefit_type = '4' "
                            TransactionExecute(de_public.public_de_dataconn, lstrQuery4)
                            FORMULARY_TIERS = TEMPGAPTIERS
                            newrecset = CountFor(FORMULARY_TIERS, "1")
                        End If
                        lstrQuery4 = vbNullString
                    End If
                End If

                ' TEMPTIERS is rebuilt from the gap tier flags with the same mapping used for
                ' group tiers, but without the tier limit check, since the flags were trimmed
                ' above. Example: "0101000" gives "1,3".
                PREICLTIERS_YN = FORMULARY_TIERS
                If InStr(Trim(PREICLTIERS_YN), "1") > 0 Then
                    For lintlen = 2 To Len(PREICLTIERS_YN)
                        If Mid(PREICLTIERS_YN, lintlen, 1) = "1" Then
                            If TEMPTIERS <> vbNullString Then
                                TEMPTIERS = TEMPTIERS & ","
                            End If
                            TEMPTIERS = TEMPTIERS & CStr(lintlen - 1)
                        End If
                    Next
                    If Mid(PREICLTIERS_YN, 1, 1) = "1" Then
                        If TEMPTIERS <> vbNullString Then
                            TEMPTIERS = TEMPTIERS & ","
                        End If
                        TEMPTIERS = TEMPTIERS & CStr(lintlen - 1)
                    End If
                Else
                    TEMPTIERS = "0"
                End If

                ' For plan types "48" and "49" the low-income tier flags are trimmed the same way,
                ' unless that field is the one being edited.
                If locVar <> v.MRX_ALT_PRE_ICL_LIS_MMP_TIERS And
                            (de_public.plan_type = "48" Or de_public.plan_type = "49") Then
                    '949 11/18/2014

                    Dim tempLISTiers As String
                    tempLISTiers = MRX_ALT_PRE_ICL_LIS_MMP_TIERS

                    ' The same rule as for the gap tiers: flags past tiernum are cleared, the
                    ' first position is cleared below 7 tiers, and the row is updated only if the
                    ' string changed.
                    If InStr(Trim(MRX_ALT_PRE_ICL_LIS_MMP_TIERS), "1") > 0 Then
                        For lintlen = 2 To Len(MRX_ALT_PRE_ICL_LIS_MMP_TIERS)
                            If Mid(MRX_ALT_PRE_ICL_LIS_MMP_TIERS, lintlen, 1) = "1" And
                                    (lintlen - 1) > tiernum Then
                                Mid(tempLISTiers, lintlen, 1) = "0"
                            End If
                        Next
                        If Mid(MRX_ALT_PRE_ICL_LIS_MMP_TIERS, 1, 1) = "1" And tiernum < 7 Then
                            Mid(tempLISTiers, 1, 1) = "0"
                        End If

                        If tempLISTiers <> MRX_ALT_PRE_ICL_LIS_MMP_TIERS Then
                            lstrQuery4 = "UPDATE PBPMRX  set MRX_ALT_PRE_ICL_LIS_MMP_TIERS = '" & tempLISTiers &
                                        "' where qid = '" & sqlQID & "' and mrx_benefit_type = '4' "
                            TransactionExecute(de_public.public_de_dataconn, lstrQuery4)
                            MRX_ALT_PRE_ICL_LIS_MMP_TIERS = tempLISTiers
                        End If
                        lstrQuery4 = vbNullString
                    End If
                End If

                ' With no benefit type saved there is nothing to group, so the shared recordsets
                ' are refreshed and the function returns without reloading screens.
                If currbentype = vbNullString Then
                    System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                    RefreshPublicRecordsets(False)
                    Exit Function
                ElseIf locVar = v.MRX_BENEFIT_TYPE Then
                    lstrQuery3 = vbNullString
                    lstrQuery4 = vbNullString
                    ' Benefit type "1" keeps no tier rows at all, so all tier and post-threshold
                    ' rows of the QID are deleted.
                    If currbentype = "1" Then
                        lstrQuery = "DELETE FROM pbpmrx_t WHERE qid = '" & sqlQID & "'"
                        lstrQuery2 = "DELETE FROM pbpmrx_p WHERE qid = '" & sqlQID & "'"
                    ElseIf currbentype = "2" Then
                        lstrQuery = "DELETE FROM pbpmrx_t WHERE qid = '" & sqlQID & "' and mrx_tier_benefit_type <> '2'"
                        lstrQuery2 = "DELETE FROM pbpmrx_p WHERE qid = '" & sqlQID & "' and mrx_tier_post_benefit_type <> '2'"
                    ElseIf currbentype = "3" Then
                        lstrQuery = "DELETE FROM pbpmrx_t WHERE qid = '" & sqlQID & "' and (mrx_tier_benefit_type = '2' or " &
                                    "(mrx_tier_benefit_type = '4' and mrx_tier_type_id = '3'))"
                        lstrQuery2 = "DELETE FROM pbpmrx_p WHERE qid = '" & sqlQID & "' and mrx_tier_post_benefit_type = '2'"
                        '20080101 convert current 4cs3b to 3cs1b
                        lstrQuery3 = "UPDATE pbpmrx_t SET mrx_tier_benefit_type = '3' where mrx_tier_benefit_type = '4' and qid = '" & sqlQID & "'"
                        lstrQuery4 = "UPDATE pbpmrx_p SET mrx_tier_post_benefit_type = '3' where mrx_tier_post_benefit_type = '4' and qid = '" & sqlQID & "'"
                    ElseIf currbentype = "4" Then
                        lstrQuery = "DELETE FROM pbpmrx_t WHERE qid = '" & sqlQID & "' and mrx_tier_benefit_type = '2'"
                        lstrQuery2 = "DELETE FROM pbpmrx_p WHERE qid = '" & sqlQID & "' and mrx_tier_post_benefit_type = '2'"
                        '20080101 convert current 3cs1b to 4cs34
                        lstrQuery3 = "UPDATE pbpmrx_t SET mrx_TIER_benefit_type = '4' where mrx_tier_benefit_type = '3' and qid = '" & sqlQID & "'"
                        lstrQuery4 = "UPDATE pbpmrx_p SET mrx_TIER_post_benefit_type = '4' where mrx_tier_post_benefit_type = '3' and qid = '" & sqlQID & "'"
                    End If

                    'end 20080101 changes
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery2)

                    ' The relabelling pair runs only for benefit types 3 and 4, where lstrQuery3
                    ' was set.
                    If lstrQuery3 <> vbNullString Then
                        TransactionExecute(de_public.public_de_dataconn, lstrQuery3)
                        TransactionExecute(de_public.public_de_dataconn, lstrQuery4)
                    End If

                    ' When the plan carries the VBID indicator "1" and drug coverage becomes type
                    ' "1", all value-based drug group, tier and post-threshold rows are deleted
                    ' through the VBID connection.
                    If currbentype = "1" And Trim(ScreensetRecordSets("PBP").zdatatable.rows(0).item("PBP_A_VBID_INDICATOR") & vbNullString) = "1" Then
                        lstrQuery = "DELETE FROM PBPMRX_VBID WHERE QID = '" & sqlQID & "'"
                        lstrQuery2 = "DELETE FROM PBPMRX_T_VBID WHERE QID = '" & sqlQID & "'"
                        lstrQuery3 = "DELETE FROM PBPMRX_P_VBID WHERE QID = '" & sqlQID & "'"
                        TransactionExecute(de_public.public_de_vbidconn, lstrQuery)
                        TransactionExecute(de_public.public_de_vbidconn, lstrQuery2)
                        TransactionExecute(de_public.public_de_vbidconn, lstrQuery3)
                    End If

                    lstrQuery = vbNullString
                    lstrQuery2 = vbNullString
                    lstrQuery3 = vbNullString
                    lstrQuery4 = vbNullString
                    ' tiernum and newrecset are zeroed after a benefit type change.
                    tiernum = 0
                    newrecset = 0
                ElseIf locVar = v.MRX_FORMULARY_TIERS_NUM Then
                    ' On a tier count change the benefit type decides which tier types need rows:
                    ' none for type 1, the answered cost share types for type 2, and the
                    ' alternative cost share and gap types for 3 and 4.
                    If currbentype = "1" Then
                        tiernum = 0
                    ElseIf currbentype = "2" Then
                        ' For type 2, an answer of 1 or 2 on the standard cost share asks for tier
                        ' type 1 and on the post-threshold cost share for tier type 2; if both
                        ' apply, type 2 goes into the second slot, mmptiernum.
                        If Val(Trim(AE_CSTSHR)) = 0 And Val(Trim(AE_OOPCS)) = 0 Then
                            tiernum = 0
                        Else
                            If Val(Trim(AE_CSTSHR)) = 2 Or Val(Trim(AE_CSTSHR)) = 1 Then
                                AEtiernum = 1
                            End If
                            If Val(Trim(AE_OOPCS)) = 2 Or Val(Trim(AE_OOPCS)) = 1 Then
                                If AEtiernum = 0 Then
                                    AEtiernum = 2
                                Else
                                    mmptiernum = 2
                                End If
                            End If
                        End If
                    ElseIf currbentype = "3" Or currbentype = "4" Then
                        'DATABASE IDS ARE 1 = standard cost share, 2 = post-oopt, 3=gap coverage cost share
                        If Val(Trim(PREICLCostShare)) = 0 And
                           Val(Trim(POSTOOPTCostShare)) = 0 And
                           de_public.plan_type <> "48" And de_public.plan_type <> "49" Or
                           Val(Trim(PREICLCostShareMMP)) = 0 And
                           Val(Trim(POSTOOPTCostShareMMP)) = 0 And
                           (de_public.plan_type = "48" Or de_public.plan_type = "49") Then
                            tiernum = 0
                            ' With no cost share rows to keep, the gap row count is also cleared
                            ' unless gap coverage is answered 1.
                            If Val(Trim(GAPTIERS)) <> 1 Then newrecset = 0
                        Else
                            ' The pre-ICL answer that counts depends on the plan type: the MMP
                            ' column for 48 and 49, the standard column otherwise.
                            If Val(Trim(PREICLCostShare)) <> 0 And
                                de_public.plan_type <> "48" And de_public.plan_type <> "49" Then
                                AEtiernum = 1
                            ElseIf Val(Trim(PREICLCostShareMMP)) <> 0 And
                                (de_public.plan_type = "48" Or de_public.plan_type = "49") Then
                                AEtiernum = 1
                            End If

                            ' The post-threshold answer takes the first free slot, the second if
                            ' type 1 was already chosen.
                            If Val(Trim(POSTOOPTCostShare)) <> 0 Or
                                Val(Trim(POSTOOPTCostShareMMP)) <> 0 Then
                                If AEtiernum = 0 Then
                                    AEtiernum = 2
                                Else
                                    mmptiernum = 2
                                End If
                            End If

                            'special care if drug only as current applies to drug and med
                            If currbentype = "4" Then
                                If Val(Trim(GAPTIERS)) = 1 Then
                                    If AEtiernum = 0 Then
                                        AEtiernum = 3
                                    Else
                                        If mmptiernum = 0 Then
                                            mmptiernum = 3
                                        Else
                                            gaptiernum = 3
                                        End If
                                    End If
                                End If
                                'drug only no need to check to see if tiers are already in place (Phys)
                            End If

                        End If
                    End If

                ElseIf locVar = v.MRX_AE_CSTSHR_APPLY Then
                    '1 = std cost share
                    AEtiernum = 1
                    If TEMPGROUPNUM = vbNullString Then
                        tiernum = 0
                    End If
                ElseIf locVar = v.MRX_AE_OOPTCS_APPLY Then
                    '2 = post-oopt cost share
                    AEtiernum = 2
                    If TEMPGROUPNUM = vbNullString Then
                        tiernum = 0
                    End If
                ElseIf locVar = v.MRX_ALT_PRE_ICL_COST_SHARE Then
                    AEtiernum = 1
                    If TEMPGROUPNUM = vbNullString Then
                        tiernum = 0
                    End If
                ElseIf locVar = v.MRX_ALT_PRE_ICL_COST_SHARE_MMP Then
                    AEtiernum = 1
                    If TEMPGROUPNUM = vbNullString Then
                        tiernum = 0
                    End If


                ElseIf locVar = v.MRX_ALT_GAP_COVG_YN Then
                    ' Gap rows are kept only when gap coverage is "1", the coverage limit is "1"
                    ' or "2", and at least one gap tier is flagged; otherwise newrecset is 0.
                    AEtiernum = 3
                    If TEMPGROUPNUM <> "1" Then
                        newrecset = 0
                    Else
                        If COV_LMT_YN <> "1" And COV_LMT_YN <> "2" Then
                            newrecset = 0
                        Else
                            'at least one tier selected
                            If InStr(FORMULARY_TIERS, "1") = 0 Then
                                newrecset = 0 'If all tiers removed then "erase" them
                            End If
                        End If
                    End If
                ElseIf locVar = v.MRX_ALT_GAP_COVG_TIER Then
                    ' Editing the gap tier flags applies the same three conditions, reading the
                    ' saved gap coverage answer instead of the new value.
                    AEtiernum = 3
                    If GAPTIERS <> "1" Then
                        newrecset = 0
                    Else
                        If COV_LMT_YN <> "1" And COV_LMT_YN <> "2" Then
                            newrecset = 0
                        Else
                            'at least one tier selected
                            If InStr(FORMULARY_TIERS, "1") = 0 Then
                                newrecset = 0 'If all tiers removed then "erase" them
                            End If
                        End If
                    End If
                ElseIf locVar = v.MRX_ALT_COV_LMT_YN Then
                    ' The coverage limit field affects gap rows only under benefit type 4;
                    ' elsewhere the tier type stays 0 and no records are processed.
                    If currbentype = "4" Then
                        AEtiernum = 3
                        If TEMPGROUPNUM <> "1" And TEMPGROUPNUM <> "2" Then newrecset = 0
                        If TEMPGROUPNUM = "2" And (GAPTIERS <> "1" Or InStr(FORMULARY_TIERS, "1") = 0) Then newrecset = 0
                        If TEMPGROUPNUM = "1" And (GAPTIERS <> "1" Or InStr(FORMULARY_TIERS, "1") = 0) Then newrecset = 0
                    Else
                        AEtiernum = 0
                    End If
                ElseIf locVar = v.MRX_ALT_CSTSHR_POST_OOPT Then
                    AEtiernum = 2
                    If TEMPGROUPNUM = vbNullString Then
                        tiernum = 0
                    End If
                ElseIf locVar = v.MRX_ALT_CSTSHR_POST_OOPT_MMP Then
                    AEtiernum = 2
                    If TEMPGROUPNUM = vbNullString Then
                        tiernum = 0
                    End If
                ElseIf locVar = v.MRX_ALT_PRE_ICL_EXCLUD_ONLY_YN Then
                    AEtiernum = 1
                ElseIf locVar = v.MRX_POST_EXCLUD_ONLY_YN Then
                    AEtiernum = 2
                End If

                If locVar = v.MRX_BENEFIT_TYPE Then
                    lstrQuery = "SELECT count(*) as cntgrp, max(val(MRX_TIER_ID)) as maxgrp FROM PBPMRX_T WHERE qid = '" & sqlQID & "' and mrx_tier_benefit_type <> '" & currbentype & "' "
                ElseIf AEtiernum <> 0 Then
                    ' Tier types 1 and 3 are counted in the tier table, type 2 in the
                    ' post-threshold table, each filtered by benefit type and tier type id. Str
                    ' puts a leading space before a positive number, so Trim removes it.
                    If AEtiernum = 1 Or AEtiernum = 3 Then
                        'determine if there is a record in pbpmrx_t that matches current benefit type
                        lstrQuery = "SELECT count(*) as cntgrp, max(val(MRX_TIER_ID)) as maxgrp FROM PBPMRX_T WHERE qid = '" & sqlQID & "' and trim(mrx_tier_benefit_type) = '" & currbentype &
                                    "' and trim(MRX_TIER_type_id) = '" & Trim(Str(AEtiernum)) & "'"
                    Else
                        lstrQuery = "SELECT count(*) as cntgrp, max(val(MRX_TIER_POST_ID)) as maxgrp FROM PBPMRX_P WHERE qid = '" & sqlQID & "' and trim(mrx_tier_post_benefit_type) = '" & currbentype &
                                    "' and trim(MRX_TIER_post_type_id) = '" & Trim(Str(AEtiernum)) & "'"
                    End If
                    ' The second and third slots get their own count queries built the same way,
                    ' so each tier type is measured separately.
                    If mmptiernum <> 0 Then 'process pending as well
                        If mmptiernum = 1 Or mmptiernum = 3 Then
                            lstrQuery2 = "SELECT count(*) as cntgrp, max(val(MRX_TIER_ID)) as maxgrp FROM PBPMRX_T WHERE qid = '" & sqlQID & "' and trim(mrx_tier_benefit_type) = '" & currbentype &
                                    "' and trim(MRX_TIER_type_id) = '" & Trim(Str(mmptiernum)) & "'"
                        Else
                            lstrQuery2 = "SELECT count(*) as cntgrp, max(val(MRX_TIER_POST_ID)) as maxgrp FROM PBPMRX_P WHERE qid = '" & sqlQID & "' and trim(mrx_tier_post_benefit_type) = '" & currbentype &
                                    "' and trim(MRX_TIER_post_type_id) = '" & Trim(Str(mmptiernum)) & "'"
                        End If
                    End If
                    If gaptiernum <> 0 Then 'process pending as well
                        lstrQuery3 = "SELECT count(*) as cntgrp, max(val(MRX_TIER_ID)) as maxgrp FROM PBPMRX_T WHERE qid = '" & sqlQID & "' and trim(mrx_tier_benefit_type) = '" & currbentype &
                                    "' and trim(MRX_TIER_type_id) = '" & Trim(Str(gaptiernum)) & "'"
                    End If
                End If

                ' One ProcessGroupRecords call per filled slot, in slot order, each with its own
                ' count query and the shared tier count, row count and tier list.
                If AEtiernum <> 0 Then
                    ProcessGroupRecords(currQID, currbentype, locfieldname, TEMPGROUPNUM, tiernum, newrecset, lstrQuery, AEtiernum, TEMPTIERS, IssueSeed)
                    If mmptiernum <> 0 Then
                        ProcessGroupRecords(currQID, currbentype, locfieldname, TEMPGROUPNUM, tiernum, newrecset, lstrQuery2, mmptiernum, TEMPTIERS, IssueSeed)
                    End If
                    If gaptiernum <> 0 Then
                        ProcessGroupRecords(currQID, currbentype, locfieldname, TEMPGROUPNUM, tiernum, newrecset, lstrQuery3, gaptiernum, TEMPTIERS, IssueSeed)
                    End If
                End If

                '****************************************************************************
                If locVar = v.MRX_BENEFIT_TYPE Then
                    'drug benefit only
                    If CurrentBenefitType = "3" And currbentype = "4" Then

                    ElseIf CurrentBenefitType = "4" And currbentype = "3" Then
                        Call SaveSQLToDatabase(pcfile, orig_match_vars, "MRX_ALT_GAP_COVG_YN", Nothing)
                        Call SaveSQLToDatabase(pcfile, orig_match_vars, "MRX_ALT_GAP_COVG_TIER", Nothing)
                        '***************
                        Call SaveSQLToDatabase("PBPMRX_P", orig_match_vars, "MRX_TIER_POST_INCLUDES", Nothing)
                        Call SaveSQLToDatabase(pcfile, orig_match_vars, "MRX_ALT_RED_COST_SHARING_ITEMS", Nothing)
                    Else '20080101 change
                        ' Any other change reruns the screen's SQL and, for each returned column,
                        ' calls SaveSQLToDatabase with Nothing, skipping QID, the benefit type,
                        ' the drug benefit answer, MRX_B_ columns and any field shown on the
                        ' current screen.
                        currRecSet = OpenRecordset(compsql, de_public.public_de_dataconn, Nothing)
                        For lintlen = 0 To currRecSet.Tables("BASE").Columns.Count - 1
                            locfieldname1 = Trim(UCase(currRecSet.Tables("BASE").Columns.Item(lintlen).ToString))

                            If locfieldname1 <> "QID" And locfieldname1 <> "MRX_BENEFIT_TYPE" And locfieldname1 <> "MRX_DRUG_BEN_YN" And
                                        InStr(locfieldname1, "MRX_B_") = 0 And Not OnScreen(VarCollection, locfieldname1) Then
                                Call SaveSQLToDatabase(pcfile, orig_match_vars, locfieldname1, Nothing)
                            End If
                        Next
                        currRecSet.Dispose()
                    End If

                    ' After a benefit type change the pre-ICL cost sharing is filled again from
                    ' the answer that fits the new type and plan type, then the OOP threshold
                    ' values are filled from pre-ICL.
                    If currbentype = "2" Then
                        Call Populate_RX_PreICLCostSharing(currbentype, "MRX_AE_CSTSHR_APPLY", AE_CSTSHR, currQID, lintlen, de_public.public_de_dataconn)
                        Call PrePopFromPreICL("OOP Threshold", currQID, de_public.public_de_dataconn, Nothing)
                    ElseIf currbentype = "3" Or currbentype = "4" Then
                        If de_public.plan_type = "48" Or de_public.plan_type = "49" Then
                            Call Populate_RX_PreICLCostSharing(currbentype, "MRX_ALT_PRE_ICL_COST_SHARE_MMP", PREICLCostShareMMP, currQID, 0, de_public.public_de_dataconn)
                            Call PrePopFromPreICL("OOP Threshold", currQID, de_public.public_de_dataconn, Nothing)
                        Else
                            Call Populate_RX_PreICLCostSharing(currbentype, "MRX_ALT_PRE_ICL_COST_SHARE", PREICLCostShare, currQID, 0, de_public.public_de_dataconn)
                            Call PrePopFromPreICL("OOP Threshold", currQID, de_public.public_de_dataconn, Nothing)
                        End If
                    End If
                ElseIf locVar = v.MRX_FORMULARY_TIERS_NUM Then
                    ' When a formulary model is set and its comma-separated description no longer
                    ' has one entry per tier (for example "A,B,C" after the tier count becomes 4),
                    ' the model fields are passed Nothing and the label lists are nulled on both
                    ' tier tables.
                    If MRX_FORM_MODEL_TYPE <> "" Then
                        If (ScreensetRecordSets(VarCollection.Item(locfieldname).pcfile).zDataTable.rows(0).item("MRX_FORM_MODEL_DESC") & "").split(",").length <> tiernum Then
                            '20160206 clean up form model
                            Call SaveSQLToDatabase("PBPMRX", orig_match_vars, "MRX_FORM_MODEL_TYPE", Nothing)
                            Call SaveSQLToDatabase("PBPMRX", orig_match_vars, "MRX_FORM_MODEL_DESC", Nothing)
                            'clean up PBPMRX records (remove formulary label list from T and P records)
                            TransactionExecute(PBPDataConn, "UPDATE PBPMRX_T SET MRX_TIER_LABEL_LIST=NULL,MRX_TIER_FORM_MODEL_DESC=NULL " & orig_match_vars)
                            TransactionExecute(PBPDataConn, "UPDATE PBPMRX_P SET MRX_TIER_POST_LABEL_LIST=NULL,MRX_TIER_POST_FORM_MODEL_DESC=NULL " & orig_match_vars)
                            '20160206 end
                        End If
                    End If
                    ' A tier count change always ends with the pre-ICL cost sharing and OOP
                    ' threshold refill, choosing the MMP column for plan types 48 and 49.
                    If de_public.plan_type = "48" Or de_public.plan_type = "49" Then
                        Call Populate_RX_PreICLCostSharing(currbentype, "MRX_ALT_PRE_ICL_COST_SHARE_MMP", PREICLCostShareMMP, currQID, 0, de_public.public_de_dataconn)
                        Call PrePopFromPreICL("OOP Threshold", currQID, de_public.public_de_dataconn, Nothing)
                    Else
                        Call Populate_RX_PreICLCostSharing(currbentype, "MRX_ALT_PRE_ICL_COST_SHARE", PREICLCostShare, currQID, 0, de_public.public_de_dataconn)
                        Call PrePopFromPreICL("OOP Threshold", currQID, de_public.public_de_dataconn, Nothing)
                    End If
                End If
            End If
            '****************************************************************************
        ElseIf screenset_name = "WKSHTC" Then 'screenset
            ' The outpatient group screen reads the saved group count of the section being edited,
            ' POS or OON, by the "_POS" part of the field name.
            compsql = ScreensetRecordSets(VarCollection.Item(locfieldname).pcfile).thesql
            orig_match_vars = ScreensetRecordSets(VarCollection.Item(locfieldname).pcfile).where
            pcfile = ScreensetRecordSets(VarCollection.Item(locfieldname).pcfile).pcfile
            tempRS = ScreensetRecordSets(VarCollection.Item(locfieldname).pcfile).zDataTable.rows(0)
            If InStr(locfieldname, "_POS") > 0 Then
                tiernum = Val(Trim(tempRS.Item("PBP_C_POS_OUTPT_GROUP_NUM") & vbNullString))  '# of tiers
            Else
                tiernum = Val(Trim(tempRS.Item("PBP_C_OON_OUTPT_GROUP_NUM") & vbNullString))  '# of tiers
            End If

            tempRS = Nothing

            ' Editing a group count field uses its new value as the tier count instead of the
            ' saved one.
            If InStr(locfieldname, "GROUP_NUM") > 0 Then
                tiernum = Val(TEMPGROUPNUM)
            ElseIf locVar = v.PBP_C_VT_US_YN Or locVar = v.PBP_C_OON_YN Or locVar = v.PBP_C_POS_YN Then
                ' Answering "1" to a Yes/No field keeps existing groups and returns without
                ' reloading; any other answer sets the count to 0.
                If TEMPGROUPNUM = "1" Then
                    System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                    RefreshPublicRecordsets(False)
                    Exit Function
                Else
                    tiernum = 0
                End If
            ElseIf locVar = v.PBP_C_OON_MC_BENDESC_CATS Or locVar = v.PBP_C_POS_MC_BENDESC_SUBCATS Then
                ' Each entry is wrapped in ';' and separators are doubled so the allowed codes
                ' 1a, 1b and 2 can be removed as whole tokens. Records are processed only when
                ' nothing else is left: an empty value gives ";;" and continues, while "3"
                ' gives ";3;" and returns early.
                lstrDeleteField_fordelete = Trim(";" & TEMPGROUPNUM.Replace(";", ";;") & ";")
                lstrDeleteField_fordelete = lstrDeleteField_fordelete.Replace(";1a;", "").Replace(";1b;", "").Replace(";2;", "") & vbNullString
                ' The check reduces doubled separators first, so a value that only held allowed
                ' codes reduces to ";" and goes on to processing.
                If lstrDeleteField_fordelete.Replace(";;", ";") <> ";" And lstrDeleteField_fordelete <> vbNullString Then
                    System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                    RefreshPublicRecordsets(False)
                    Exit Function
                End If
            ElseIf locVar = v.PBP_C_OON_NMC_BENDESC_CATS Or locVar = v.PBP_C_POS_NMC_BENDESC_SUBCATS Then
                ' Any non-empty non-medicare category list returns early; only a cleared list goes
                ' on to processing.
                If Trim(TEMPGROUPNUM & vbNullString) <> vbNullString Then
                    System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                    RefreshPublicRecordsets(False)
                    Exit Function
                End If
            Else
                ' Any other field on this screen is processed with a tier count of 0.
                tiernum = 0
            End If


            ' The count query matches the section: OON fields read the OON group table, POS fields
            ' the POS group table, each returning the largest group id and the row count.
            If locVar = v.PBP_C_OON_OUTPT_GROUP_NUM Or locVar = v.PBP_C_OON_YN Or
                        locVar = v.PBP_C_OON_MC_BENDESC_CATS Or locVar = v.PBP_C_OON_NMC_BENDESC_CATS Then
                lstrQuery = "Select max(val(PBP_C_OON_OUTPT_GROUP_NUM_ID)) As maxgrp,count(*) As cntgrp FROM pbpc_oon WHERE qid = '" & sqlQID & "'"
            ElseIf locVar = v.PBP_C_POS_OUTPT_GROUP_NUM Or locVar = v.PBP_C_POS_YN Or
                        locVar = v.PBP_C_POS_MC_BENDESC_SUBCATS Or locVar = v.PBP_C_POS_NMC_BENDESC_SUBCATS Then
                lstrQuery = "SELECT max(val(PBP_C_POS_OUTPT_GROUP_NUM_ID)) as maxgrp,count(*) as cntgrp FROM pbpc_pos WHERE qid = '" & sqlQID & "'"
            End If

            If AEtiernum <> 0 Then
                ProcessGroupRecords(currQID, currbentype, locfieldname, TEMPGROUPNUM, tiernum, newrecset, lstrQuery, AEtiernum, Nothing, False)
            ElseIf Mid(locfieldname, 1, 5) = "PBP_C" Then
                ProcessGroupRecords(currQID, currbentype, locfieldname, TEMPGROUPNUM, tiernum, newrecset, lstrQuery, AEtiernum, Nothing, False)
            End If

            ' When the section ends up with zero groups, its group count field is passed Nothing
            ' through SaveSQLToDatabase.
            If locVar = v.PBP_C_OON_YN Or
                        locVar = v.PBP_C_OON_MC_BENDESC_CATS Or
                        locVar = v.PBP_C_OON_NMC_BENDESC_CATS Then
                'need to set the number of groups at somepoint
                If tiernum = 0 Then
                    Call SaveSQLToDatabase("PBPC", orig_match_vars, "PBP_C_OON_OUTPT_GROUP_NUM", Nothing)
                End If
            ElseIf locVar = v.PBP_C_POS_YN Or
                        locVar = v.PBP_C_POS_MC_BENDESC_SUBCATS Or
                        locVar = v.PBP_C_POS_NMC_BENDESC_SUBCATS Then
                If tiernum = 0 Then
                    Call SaveSQLToDatabase("PBPC", orig_match_vars, "PBP_C_POS_OUTPT_GROUP_NUM", Nothing)
                End If
            End If

        ElseIf screenset_name = "SCNSETD" Then 'screenset
            ' The add label counts the packages already on the QID. The aliases are crossed:
            ' largestcnt is the highest identifier and maxgrp is the row count.
            If locVar = v.PBP_D_OPT_SUP_ADD_LBL Then
                lstrQuery = "Select max(PBP_D_OPT_IDENTIFIER) As largestcnt,count(*) As maxgrp FROM pbpd_opt WHERE qid = '" & sqlQID & "'"
                currRecSet = OpenRecordset(lstrQuery, de_public.public_de_dataconn, Nothing)
                If currRecSet.Tables("BASE").Rows.Count > 0 Then
                    tempRS = currRecSet.Tables("BASE").Rows(0)
                    tiernum = Val(Trim(tempRS.Item("maxgrp") & vbNullString))
                    ' With no packages yet no highest identifier is kept; otherwise AEtiernum
                    ' holds the highest identifier for GetNextLocId.
                    If tiernum = 0 Then
                        AEtiernum = vbNullString
                    Else
                        AEtiernum = Trim(tempRS.Item("largestcnt") & vbNullString)
                    End If
                    tempRS = Nothing
                End If
                currRecSet.Dispose()
                ' At 5 packages the add is refused with a message and "CANCEL", and the shared
                ' recordsets are refreshed.
                If tiernum = 5 Then
                    System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                    MsgBox("No more than 5 Optional Supplemental Benefit packages may be defined.")
                    Equation_Process_Group_Record = "CANCEL"
                    RefreshPublicRecordsets(False)
                    Exit Function
                End If
                tiernum = tiernum + 1
                ' The new identifier comes from GetNextLocId on the highest one and is stored in
                ' public_de_OPTID so later screens open on the new package.
                TEMPGROUPNUM = GetNextLocId((AEtiernum & vbNullString))
                de_public.public_de_OPTID = TEMPGROUPNUM

                ' The new package starts as a row with only the QID and its identifier.
                lstrQuery = "INSERT INTO pbpd_opt (QID,"
                lstrQuery = lstrQuery & "PBP_D_OPT_IDENTIFIER"
                lstrQuery = lstrQuery & ") "

                lstrQuery = lstrQuery & " VALUES('" & sqlQID & "',"
                lstrQuery = lstrQuery & " '" & Replace(TEMPGROUPNUM, "'", "''") & "'"
                lstrQuery = lstrQuery & ")"
                TransactionExecute(de_public.public_de_dataconn, lstrQuery)
            ElseIf locVar = v.PBP_D_OPT_SUP_DELETE_LBL Then

                ' The delete label counts the QID's packages, then deletes the package named by
                ' public_de_OPTID after confirmation.
                lstrQuery = "SELECT count(*) as maxgrp FROM pbpd_opt WHERE qid = '" & sqlQID & "'"
                currRecSet = OpenRecordset(lstrQuery, de_public.public_de_dataconn, Nothing)
                If currRecSet.Tables("BASE").Rows.Count > 0 Then
                    tempRS = currRecSet.Tables("BASE").Rows(0)
                    tiernum = Val(Trim(tempRS.Item("maxgrp") & vbNullString))
                    tempRS = Nothing
                End If
                currRecSet.Dispose()

                TEMPGROUPNUM = de_public.public_de_OPTID
                Beep()
                ' An empty package id or any answer other than Yes returns "CANCEL" without
                ' deleting anything.
                If Trim(TEMPGROUPNUM & vbNullString) <> vbNullString AndAlso
                        MsgBoxYN("Are you sure you want to delete Optional Supplemental Benefit Package " &
                                Trim(TEMPGROUPNUM & vbNullString) & " for Contract " &
                                de_public.contract_id & ", Plan " & de_public.plan_id & "?") = MsgBoxResult.Yes Then
                    Dim sqlOPTID As String = Replace(TEMPGROUPNUM, "'", "''")
                    ' Rows in the STEP tables are keyed by SQUISHID, the trimmed QID followed by
                    ' the trimmed package identifier, so each delete removes only the chosen
                    ' package's rows.
                    lstrQuery = "DELETE FROM STEP7B WHERE SQUISHID='" & Trim(sqlQID) & Trim(sqlOPTID) & "'"
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "DELETE FROM STEP7F WHERE SQUISHID='" & Trim(sqlQID) & Trim(sqlOPTID) & "'"
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "DELETE FROM STEP10B WHERE SQUISHID='" & Trim(sqlQID) & Trim(sqlOPTID) & "'"
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "DELETE FROM STEP16A WHERE SQUISHID='" & Trim(sqlQID) & Trim(sqlOPTID) & "'"
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "DELETE FROM STEP16B WHERE SQUISHID='" & Trim(sqlQID) & Trim(sqlOPTID) & "'"
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "DELETE FROM STEP17A WHERE SQUISHID='" & Trim(sqlQID) & Trim(sqlOPTID) & "'"
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "DELETE FROM STEP17B WHERE SQUISHID='" & Trim(sqlQID) & Trim(sqlOPTID) & "'"
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "DELETE FROM STEP18A WHERE SQUISHID='" & Trim(sqlQID) & Trim(sqlOPTID) & "'"
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "DELETE FROM STEP18B WHERE SQUISHID='" & Trim(sqlQID) & Trim(sqlOPTID) & "'"
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)

                    ' The package's out-of-network rows and its own row go after the STEP rows.
                    lstrQuery = "DELETE FROM PBPD_OON WHERE QID='" & Trim(sqlQID) & "' and PBP_D_OPT_OON_IDENTIFIER = '" & Trim(sqlOPTID) & "'"
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "DELETE FROM PBPD_OPT WHERE QID='" & Trim(sqlQID) & "' and PBP_D_OPT_IDENTIFIER = '" & Trim(sqlOPTID) & "'"
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    ' Packages after the deleted one move down by one so identifiers stay
                    ' consecutive, and each STEP row's SQUISHID is rebuilt from the QID and the
                    ' new identifier. right('000' & n - 1, 3) keeps three digits: deleting "002"
                    ' turns "003" into "002" and "004" into "003".
                    lstrQuery = "UPDATE STEP7B set squishid='" & Trim(sqlQID) & "' &  right('000' & val(pbp_d_opt_identifier) -1,3), pbp_d_opt_identifier = right('000' & val(pbp_d_opt_identifier) -1,3) WHERE QID='" & Trim(sqlQID) & "'  and val(pbp_d_opt_identifier) > " & Val(TEMPGROUPNUM)
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "UPDATE STEP7F set squishid='" & Trim(sqlQID) & "' &  right('000' & val(pbp_d_opt_identifier) -1,3), pbp_d_opt_identifier = right('000' & val(pbp_d_opt_identifier) -1,3) WHERE QID='" & Trim(sqlQID) & "'  and val(pbp_d_opt_identifier) > " & Val(TEMPGROUPNUM)
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "UPDATE STEP10B set squishid='" & Trim(sqlQID) & "' &  right('000' & val(pbp_d_opt_identifier) -1,3), pbp_d_opt_identifier = right('000' & val(pbp_d_opt_identifier) -1,3) WHERE QID='" & Trim(sqlQID) & "'  and val(pbp_d_opt_identifier) > " & Val(TEMPGROUPNUM)
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "UPDATE STEP16A set squishid='" & Trim(sqlQID) & "' &  right('000' & val(pbp_d_opt_identifier) -1,3), pbp_d_opt_identifier = right('000' & val(pbp_d_opt_identifier) -1,3) WHERE QID='" & Trim(sqlQID) & "'  and val(pbp_d_opt_identifier) > " & Val(TEMPGROUPNUM)
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "UPDATE STEP16B set squishid='" & Trim(sqlQID) & "' &  right('000' & val(pbp_d_opt_identifier) -1,3), pbp_d_opt_identifier = right('000' & val(pbp_d_opt_identifier) -1,3) WHERE QID='" & Trim(sqlQID) & "'  and val(pbp_d_opt_identifier) > " & Val(TEMPGROUPNUM)
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "UPDATE STEP17A set squishid='" & Trim(sqlQID) & "' &  right('000' & val(pbp_d_opt_identifier) -1,3), pbp_d_opt_identifier = right('000' & val(pbp_d_opt_identifier) -1,3) WHERE QID='" & Trim(sqlQID) & "'  and val(pbp_d_opt_identifier) > " & Val(TEMPGROUPNUM)
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "UPDATE STEP17B set squishid='" & Trim(sqlQID) & "' &  right('000' & val(pbp_d_opt_identifier) -1,3), pbp_d_opt_identifier = right('000' & val(pbp_d_opt_identifier) -1,3) WHERE QID='" & Trim(sqlQID) & "'  and val(pbp_d_opt_identifier) > " & Val(TEMPGROUPNUM)
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "UPDATE STEP18A set squishid='" & Trim(sqlQID) & "' &  right('000' & val(pbp_d_opt_identifier) -1,3), pbp_d_opt_identifier = right('000' & val(pbp_d_opt_identifier) -1,3) WHERE QID='" & Trim(sqlQID) & "'  and val(pbp_d_opt_identifier) > " & Val(TEMPGROUPNUM)
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "UPDATE STEP18B set squishid='" & Trim(sqlQID) & "' &  right('000' & val(pbp_d_opt_identifier) -1,3), pbp_d_opt_identifier = right('000' & val(pbp_d_opt_identifier) -1,3) WHERE QID='" & Trim(sqlQID) & "'  and val(pbp_d_opt_identifier) > " & Val(TEMPGROUPNUM)
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)

                    ' The out-of-network and package tables are renumbered last, with the same
                    ' three-digit rule and the same greater-than test on the deleted identifier.
                    lstrQuery = "UPDATE PBPD_OON set PBP_D_OPT_OON_IDENTIFIER = right('000' & val(PBP_D_OPT_OON_IDENTIFIER) -1,3) WHERE  QID='" & Trim(sqlQID) & "' and val(PBP_D_OPT_OON_IDENTIFIER) > " & Val(TEMPGROUPNUM)
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                    lstrQuery = "UPDATE PBPD_OpT set pbp_d_opt_identifier = right('000' & val(pbp_d_opt_identifier) -1,3) WHERE  QID='" & Trim(sqlQID) & "'  and val(pbp_d_opt_identifier) > " & Val(TEMPGROUPNUM)
                    TransactionExecute(de_public.public_de_dataconn, lstrQuery)
                Else
                    Equation_Process_Group_Record = "CANCEL"
                    System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                    RefreshPublicRecordsets(False)
                    Exit Function
                End If
            End If

        ElseIf screenset_name = "WKSHTB19" Then 'screenset
            ' The value-based Part C screen shares the same setup as the drug screen: the field's
            ' recordset gives the SQL, WHERE text, table name and saved row.
            compsql = ScreensetRecordSets(VarCollection.Item(locfieldname).pcfile).thesql
            orig_match_vars = ScreensetRecordSets(VarCollection.Item(locfieldname).pcfile).where
            pcfile = ScreensetRecordSets(VarCollection.Item(locfieldname).pcfile).pcfile
            tempRS = ScreensetRecordSets(VarCollection.Item(locfieldname).pcfile).zDataTable.rows(0)

            ' Package counts above 15 are ignored. Otherwise the count query reads the reduction
            ' group table for 19A and the additional benefits group table for 19B.
            If locVar = v.PBP_B19A_REDUCT_PACKAGE_NUM Or locVar = v.PBP_B19B_ADD_PACKAGE_NUM Then
                'find max count
                If Val(TEMPGROUPNUM) > 15 Then Exit Function
                If locVar = v.PBP_B19A_REDUCT_PACKAGE_NUM Then
                    lstrQuery = "SELECT max(val(PBP_VBID_GROUP_ID)) as maxgrp,count(*) as cntgrp FROM PBPB19_VBID WHERE qid = '" & sqlQID & "'"
                End If

                If locVar = v.PBP_B19B_ADD_PACKAGE_NUM Then
                    lstrQuery = "SELECT max(val(PBP_VBID_GROUP_ID)) as maxgrp,count(*) as cntgrp FROM PBPB19_4_VBID WHERE qid = '" & sqlQID & "'"
                End If
                ProcessGroup_VBID_PartC_Records(currQID, locVar, TEMPGROUPNUM, screens_id, lstrQuery, Nothing)

            ElseIf (locVar = v.PBP_B19A_REDUCT_COST_YN Or locVar = v.PBP_B19B_ADD_COST_YN) _
                        And TEMPGROUPNUM <> "1" Then
                ProcessGroup_VBID_PartC_Records(currQID, locVar, TEMPGROUPNUM, Nothing, Nothing, Nothing)

            ElseIf locVar = v.PBP_B19A_RED_BENS Then
                ' Changing the reduced benefits selection reprocesses both the medicare and
                ' non-medicare category fields, each call receiving both current values.
                Dim TEMPGROUPNUM1, TEMPGROUPNUM2 As String
                TEMPGROUPNUM1 = Trim(Equation_GetVar_Value(VarCollection, "PBP_B19A_RED_MC_BENDESC_CATS", de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & vbNullString)
                TEMPGROUPNUM2 = Trim(Equation_GetVar_Value(VarCollection, "PBP_B19A_RED_NMC_BENDESC_CATS", de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & vbNullString)
                ProcessGroup_VBID_PartC_Records(currQID, v.PBP_B19A_RED_MC_BENDESC_CATS, TEMPGROUPNUM2, screens_id, Nothing, TEMPGROUPNUM1)
                ProcessGroup_VBID_PartC_Records(currQID, v.PBP_B19A_RED_NMC_BENDESC_CATS, TEMPGROUPNUM1, screens_id, Nothing, TEMPGROUPNUM2)
            ElseIf locVar = v.PBP_B19A_RED_MC_BENDESC_CATS _
                        Or locVar = v.PBP_B19A_RED_NMC_BENDESC_CATS Then
                ' Each category field is processed together with the current value of the other
                ' one, read from the screen.
                If locVar = v.PBP_B19A_RED_MC_BENDESC_CATS Then
                    OTHER_BENDESC_CATS = Trim(Equation_GetVar_Value(VarCollection, "PBP_B19A_RED_NMC_BENDESC_CATS", de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & vbNullString)
                Else
                    OTHER_BENDESC_CATS = Trim(Equation_GetVar_Value(VarCollection, "PBP_B19A_RED_MC_BENDESC_CATS", de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & vbNullString)
                End If
                ProcessGroup_VBID_PartC_Records(currQID, locVar, TEMPGROUPNUM, screens_id, Nothing, OTHER_BENDESC_CATS)
            ElseIf locVar = v.PBP_B19B_ADD_NMC_BENDESC_CATS Then
                ProcessGroup_VBID_PartC_Records(currQID, locVar, TEMPGROUPNUM, screens_id, lstrQuery, OTHER_BENDESC_CATS)

            ElseIf locVar = v.PBP_B19A_VBD_YN Or
                        locVar = v.PBP_B19A_UF_YN Or
                        locVar = v.PBP_B19A_SSBCI_BENDESC Or
                        locVar = v.PBP_B19A_SSBCI_YN Then
                ' These answers are processed only when PrePopB19 returns False for v.NoVar.
                If Not PrePopB19(v.NoVar) Then
                    ProcessGroup_VBID_PartC_Records(currQID, locVar, TEMPGROUPNUM, Nothing, Nothing, Nothing)
                End If
            Else
                ' Any other field on this screenset only writes its name to the debug output and
                ' makes no record changes.
                Debug.Write(locVar.ToString)
            End If
        End If

        ' The shared recordsets are refreshed before the reload so the reloaded screens show the
        ' rows changed above.
        RefreshPublicRecordsets(False)

        ' startDataEntryflag is set only while the screens and goto combo are reloaded and is
        ' cleared right after, and the error path also clears it.
        startDataEntryflag = True
        Dim lstrScreens As String = screens_id
        Call SilverLoadAllScreens(lstrScreens, vbNullString, vbNullString, de_public.public_manual, screenset_name, Screens)
        Call LoadScreenCombo(cmbgoto, screens_id, de_public.public_manual, screens_id)
        startDataEntryflag = False
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

        Exit Function
' Any runtime error shows its description, returns "CANCEL" and restores the flag and cursor.
' Statements that ran before the error are not undone here.
ERROR_TRAP:
        MsgBox("Error in Equation_Process_Group_Record:  " & Err.Description)
        Equation_Process_Group_Record = "CANCEL"
        startDataEntryflag = False
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        Exit Function
    End Function

End Module
