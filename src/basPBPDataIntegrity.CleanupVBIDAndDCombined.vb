' Clears out benefit data that a plan's own settings no longer allow, working directly on the
' shared PBP data connection. Each routine first runs a SELECT, either joining a section table to
' pbp or reading PBPD_1 alone, to collect the qid of every plan still holding such data. It reads
' those ids from the BASE table of the returned DataSet. For each qid it then runs an UPDATE that
' sets the offending columns to null, followed by a second UPDATE that sets the section's status
' column in pbp to '2'. The routines keep no state between calls apart from that connection, and
' only CleanupVBID also removes VBID packages through basPBPgroups.
Imports System.Data.SqlClient
Imports Softrams.AccessHelper
Partial Module basPBPDataIntegrity

    ''' <summary>
    ''' Targets plans whose VBID indicator in pbp is blank. For each one that still has any B19
    ''' value filled in, it nulls the B19 fields, drops the plan's 19A and 19B VBID packages and
    ''' sets STATUS_B19 to '2'. Plans with a nonblank indicator are never touched.
    ''' </summary>
    Public Sub CleanupVBID()
        'VBD Enhancement Pilot - remove hold harmless fields
        Dim sSQL As String = ""
        Dim PBP As String = ""
        Dim I As Integer = 0

        ' The comma join acts as an inner join on qid, so a pbpb19 row with no matching pbp row is
        ' skipped. The indicator is tested both as equal to '' after concatenation and as null, so
        ' either form of blank qualifies. The long OR list picks a plan as soon as one of these
        ' B19 columns is non-null, so plans with all of them already null produce no work.
        sSQL = "select pbpb19.qid from pbpb19, pbp
              where pbp.qid = pbpb19.qid and (PBP_A_VBID_INDICATOR & '' ='' OR PBP_A_VBID_INDICATOR IS NULL)
            and (
            PBP_B19A_VBD_HOSPICE_BEN_YN is not null
            OR PBP_B19A_VBD_YN is not null
            OR PBP_B19A_VBD_TYPE is not null
            OR PBP_B19A_ATTESTATION is not null
            OR PBP_B19_WHP_PROG_TYPE is not null
            OR PBP_B19_WHP_PROG_TYPE_OTHER is not null
            OR PBP_B19_WHP_MODE_OF_ENG is not null
            OR PBP_B19_WHP_PARTC_REW_INC_YN is not null
            OR PBP_B19_WHP_TYPE_PARTC_REW is not null
            OR PBP_B19_WHP_REW_INC_NOTES is not null
            OR PBP_B19_WHP_REW_INC_AMT is not null
            OR PBP_B19_WHP_FREQ_REW is not null
            OR PBP_B19_WHP_ELIGIBIL_CRIT is not null
            OR PBP_B19_WHP_PROVID_INCENT is not null
            OR PBP_B19_WHP_PROG_CONNECTEDNESS is not null
            OR PBP_B19_WHP_BEN_ENG_ANN_AMT is not null
            OR PBP_B19_C_RI_CNT is not null
            OR PBP_B19_C_RI_TYPE_2 is not null
            OR PBP_B19_C_RI_TYPE_3 is not null
            OR PBP_B19_C_RI_TYPE_1 is not null
            OR PBP_B19_C_RI_TYPE_NOTE_3 is not null
            OR PBP_B19_C_RI_TYPE_NOTE_1 is not null
            OR PBP_B19_C_RI_TYPE_NOTE_2 is not null
            OR PBP_B19_C_RI_AMT_2 is not null
            OR PBP_B19_C_RI_AMT_3 is not null
            OR PBP_B19_C_RI_AMT_1 is not null
            OR PBP_B19_C_RI_FREQ_1 is not null
            OR PBP_B19_C_RI_FREQ_2 is not null
            OR PBP_B19_C_RI_FREQ_3 is not null
            OR PBP_B19_C_RI_FREQ_DESC_3 is not null
            OR PBP_B19_C_RI_FREQ_DESC_1 is not null
            OR PBP_B19_C_RI_FREQ_DESC_2 is not null
            OR PBP_B19_C_RI_EC_NOTES_2 is not null
            OR PBP_B19_C_RI_EC_NOTES_3 is not null
            OR PBP_B19_C_RI_EC_NOTES_1 is not null
            OR PBP_B19_C_RI_MAX_3 is not null
            OR PBP_B19_C_RI_MAX_1 is not null
            OR PBP_B19_C_RI_MAX_2 is not null
            OR PBP_B19C_VBD_HOSPICE_NOTES is not null
            OR PBP_B19C_MAND_SUPP_BEN_YN is not null
            OR PBP_B19C_MAX_PLAN_BEN_AMT is not null
            OR PBP_B19C_HOSP_SUPP_BEN_CONT_YN is not null
            OR PBP_B19C_CONINS_ENROL2_YN is not null
            OR PBP_B19C_COINS_PCT2_MINOV is not null
            OR PBP_B19C_CONINS_ENROL_YN is not null
            OR PBP_B19C_COINS_PCT_MINOV is not null
            OR PBP_B19C_COINS_PCT2_MAXOV is not null
            OR PBP_B19C_COV_HLTH_RLTD_YN is not null
            OR PBP_B19C_COPAY_ENROL2_YN is not null
            OR PBP_B19C_COPAY_ENROL_YN is not null
            OR PBP_B19C_COPAY_AMT2_MINOV is not null
            OR PBP_B19C_COINS_PCT_MAXOV is not null
            OR PBP_B19C_COV_HLTH_RLTD is not null
            OR PBP_B19C_COPAY_AMT2_MAXOV is not null
            OR PBP_B19C_COV_HLTH_RLTD_NOTES is not null
            OR PBP_B19C_COPAY_AMT_MINOV is not null
            OR PBP_B19C_COPAY_AMT_MAXOV is not null
            OR PBP_B19C_TMP_COV_RES_FAC_YN is not null
            OR PBP_B19C_CONINS_RESP_ENROL2_YN is not null
            OR PBP_B19C_COINS_PCT_RESP2_MIN is not null
            OR PBP_B19C_RED_COST_SHAR_YN is not null
            OR PBP_B19C_CONINS_RESP_ENROL_YN is not null
            OR PBP_B19C_OTH_MAN_SUPP_BEN_YN is not null
            OR PBP_B19C_COINS_PCT_RESP_MIN is not null
            OR PBP_B19C_COINS_PCT_RESP_MAX is not null
            OR PBP_B19C_OTH_MAN_SUPP_BEN is not null
            OR PBP_B19C_COINS_PCT_RESP2_MAX is not null
            OR PBP_B19_C_CASH_REBATE_TYPE is not null
            OR PBP_B19_C_CASH_REBATE_OTHER is not null
            OR PBP_B19_C_CASH_REBATE_MNT_AMT is not null
            OR PBP_B19_C_CASH_REBATE_MAX_AMT is not null
            )"
        ' Rows are read from the DataSet table named BASE and held in memory, so the updates
        ' issued inside the loop do not change the set being iterated.
        Using rs As DataSet = Transaction.OpenRecordset(sSQL, basPBPShare.PBPDataConn, Nothing)
            With rs.Tables("BASE")
                ' With zero matches the loop is skipped and no table or status changes.
                If .Rows.Count > 0 Then
                    For I = 0 To .Rows.Count - 1
                        ' Appending an empty string turns the qid field value into a String before
                        ' it is quoted into SQL.
                        PBP = .Rows(I).Item("qid") & ""
                        ' Nulls exactly the columns the select checks, so a processed plan no
                        ' longer matches and a second run finds nothing for it. Apostrophes in the
                        ' qid are doubled so the value stays a single SQL string literal.
                        sSQL = "update pbpb19 set 
                        PBP_B19A_VBD_HOSPICE_BEN_YN= null,
                        PBP_B19A_VBD_YN= null,
                        PBP_B19A_VBD_TYPE= null,
                        PBP_B19A_ATTESTATION= null,
                        PBP_B19_WHP_PROG_TYPE= null,
                        PBP_B19_WHP_PROG_TYPE_OTHER= null,
                        PBP_B19_WHP_MODE_OF_ENG= null,
                        PBP_B19_WHP_PARTC_REW_INC_YN= null,
                        PBP_B19_WHP_TYPE_PARTC_REW= null,
                        PBP_B19_WHP_REW_INC_NOTES= null,
                        PBP_B19_WHP_REW_INC_AMT= null,
                        PBP_B19_WHP_FREQ_REW= null,
                        PBP_B19_WHP_ELIGIBIL_CRIT= null,
                        PBP_B19_WHP_PROVID_INCENT= null,
                        PBP_B19_WHP_PROG_CONNECTEDNESS= null,
                        PBP_B19_WHP_BEN_ENG_ANN_AMT= null,
                        PBP_B19_C_RI_CNT= null,
                        PBP_B19_C_RI_TYPE_2= null,
                        PBP_B19_C_RI_TYPE_3= null,
                        PBP_B19_C_RI_TYPE_1= null,
                        PBP_B19_C_RI_TYPE_NOTE_3= null,
                        PBP_B19_C_RI_TYPE_NOTE_1= null,
                        PBP_B19_C_RI_TYPE_NOTE_2= null,
                        PBP_B19_C_RI_AMT_2= null,
                        PBP_B19_C_RI_AMT_3= null,
                        PBP_B19_C_RI_AMT_1= null,
                        PBP_B19_C_RI_FREQ_1= null,
                        PBP_B19_C_RI_FREQ_2= null,
                        PBP_B19_C_RI_FREQ_3= null,
                        PBP_B19_C_RI_FREQ_DESC_3= null,
                        PBP_B19_C_RI_FREQ_DESC_1= null,
                        PBP_B19_C_RI_FREQ_DESC_2= null,
                        PBP_B19_C_RI_EC_NOTES_2= null,
                        PBP_B19_C_RI_EC_NOTES_3= null,
                        PBP_B19_C_RI_EC_NOTES_1= null,
                        PBP_B19_C_RI_MAX_3= null,
                        PBP_B19_C_RI_MAX_1= null,
                        PBP_B19_C_RI_MAX_2= null,
                        PBP_B19C_VBD_HOSPICE_NOTES= null,
                        PBP_B19C_MAND_SUPP_BEN_YN= null,
                        PBP_B19C_MAX_PLAN_BEN_AMT= null,
                        PBP_B19C_HOSP_SUPP_BEN_CONT_YN= null,
                        PBP_B19C_CONINS_ENROL2_YN= null,
                        PBP_B19C_COINS_PCT2_MINOV= null,
                        PBP_B19C_CONINS_ENROL_YN= null,
                        PBP_B19C_COINS_PCT_MINOV= null,
                        PBP_B19C_COINS_PCT2_MAXOV= null,
                        PBP_B19C_COV_HLTH_RLTD_YN= null,
                        PBP_B19C_COPAY_ENROL2_YN= null,
                        PBP_B19C_COPAY_ENROL_YN= null,
                        PBP_B19C_COPAY_AMT2_MINOV= null,
                        PBP_B19C_COINS_PCT_MAXOV= null,
                        PBP_B19C_COV_HLTH_RLTD= null,
                        PBP_B19C_COPAY_AMT2_MAXOV= null,
                        PBP_B19C_COV_HLTH_RLTD_NOTES= null,
                        PBP_B19C_COPAY_AMT_MINOV= null,
                        PBP_B19C_COPAY_AMT_MAXOV= null,
                        PBP_B19C_TMP_COV_RES_FAC_YN= null,
                        PBP_B19C_CONINS_RESP_ENROL2_YN= null,
                        PBP_B19C_COINS_PCT_RESP2_MIN= null,
                        PBP_B19C_RED_COST_SHAR_YN= null,
                        PBP_B19C_CONINS_RESP_ENROL_YN= null,
                        PBP_B19C_OTH_MAN_SUPP_BEN_YN= null,
                        PBP_B19C_COINS_PCT_RESP_MIN= null,
                        PBP_B19C_COINS_PCT_RESP_MAX= null,
                        PBP_B19C_OTH_MAN_SUPP_BEN= null,
                        PBP_B19_C_CASH_REBATE_TYPE= null,
                        PBP_B19_C_CASH_REBATE_OTHER= null,
                        PBP_B19_C_CASH_REBATE_MNT_AMT= null,
                        PBP_B19_C_CASH_REBATE_MAX_AMT= null,
                        PBP_B19C_COINS_PCT_RESP2_MAX= null
                        where qid ='" & Replace(PBP, "'", "''") & "'"
                        ' The B19 fields are cleared first, then the packages are deleted, then
                        ' the status is set.
                        Transaction.TransactionExecute(basPBPShare.PBPDataConn, sSQL)

                        ' Removes the plan's packages for 19A and 19B, passing v.PBP_VBID_GROUP_ID
                        ' as the group. Both calls run for every matched plan, even when a single
                        ' column triggered the match.
                        Call basPBPgroups.DeleteAllVBIDPackages("19A", PBP, v.PBP_VBID_GROUP_ID)
                        Call basPBPgroups.DeleteAllVBIDPackages("19B", PBP, v.PBP_VBID_GROUP_ID)
                        ' Sets the plan's section B19 status to '2' once its data has changed,
                        ' using the same quoting rule.
                        sSQL = "update pbp set STATUS_B19='2' where qid ='" & Replace(PBP, "'", "''") & "'"
                        Transaction.TransactionExecute(basPBPShare.PBPDataConn, sSQL)
                    Next I
                End If
            End With

        End Using
    End Sub

    ''' <summary>
    ''' Handles plans whose pbp row has the FFS bid B or D flag equal to '1'. When PBP_D_RICS_YN or
    ''' PBP_D_COMBO_SUPP_BEN_YN is set, it clears all RICS and combined benefit fields for groups 1
    ''' to 3 plus their counts, and sets STATUS_D to '2'.
    ''' </summary>
    Public Sub CleanupD_RICS_Combined()
        Dim sSQL As String = ""
        Dim PBP As String = ""
        Dim I As Integer = 0

        ' Either FFS bid flag equal to '1' qualifies the plan. Only the two YN columns decide the
        ' match, so a plan with both of them null is left alone even if other combo or RICS
        ' columns still hold values.
        sSQL = "select PBPD_1.qid from PBPD_1, pbp
              where pbp.qid = PBPD_1.qid and (PBP_A_FFS_BID_B_YN & '' ='1' OR PBP_A_FFS_BID_D_YN & '' ='1')
            and (
            PBP_D_RICS_YN is not null
            OR PBP_D_COMBO_SUPP_BEN_YN is not null
            )"
        ' Same read pattern as CleanupVBID: qids come from BASE, and each is handled with two
        ' separate statements.
        Using rs As DataSet = Transaction.OpenRecordset(sSQL, basPBPShare.PBPDataConn, Nothing)
            With rs.Tables("BASE")
                If .Rows.Count > 0 Then
                    For I = 0 To .Rows.Count - 1
                        PBP = .Rows(I).Item("qid") & ""
                        ' Nulls both YN columns along with the detail fields, so a processed plan
                        ' no longer meets the select's criteria. For example, a plan with
                        ' PBP_D_RICS_YN set and PBP_D_RICS_MOD_2 filled loses both values, while a
                        ' plan whose YN columns were already null keeps PBP_D_RICS_MOD_2.
                        sSQL = "update PBPD_1 set 
                        PBP_D_COMBO_NUM_GRPS = null,
                        PBP_D_COMBO_SUPP_BEN_YN = null,
                        PBP_D_COMBO_ENROLLEE_LIM_YN_1 = null,
                        PBP_D_COMBO_MAX_PLAN_BEN_AMT_1 = null,
                        PBP_D_COMBO_MAX_PLAN_BEN_YN_1 = null,
                        PBP_D_COMBO_NMC_CATS_1 = null,
                        PBP_D_COMBO_ENROLLEE_LIM_YN_2 = null,
                        PBP_D_COMBO_MAX_PLAN_BEN_AMT_2 = null,
                        PBP_D_COMBO_MAX_PLAN_BEN_YN_2 = null,
                        PBP_D_COMBO_NMC_CATS_2 = null,
                        PBP_D_COMBO_ENROLLEE_LIM_YN_3 = null,
                        PBP_D_COMBO_MAX_PLAN_BEN_AMT_3 = null,
                        PBP_D_COMBO_MAX_PLAN_BEN_YN_3 = null,
                        PBP_D_COMBO_NMC_CATS_3 = null,
                        PBP_D_RICS_CNT = null,
                        PBP_D_RICS_YN = null,
                        PBP_D_RICS_CATS_EHC_1 = null,
                        PBP_D_RICS_MC_CATS_1 = null,
                        PBP_D_RICS_NMC_CATS_1 = null,
                        PBP_D_RICS_APP_DED_YN_1 = null,
                        PBP_D_RICS_MAX_BENE_AMT_1 = null,
                        PBP_D_RICS_MOD_1 = null,
                        PBP_D_RICS_NOTES_1 = null,
                        PBP_D_RICS_PERIOD_1 = null,
                        PBP_D_RICS_CATS_EHC_2 = null,
                        PBP_D_RICS_MC_CATS_2 = null,
                        PBP_D_RICS_NMC_CATS_2 = null,
                        PBP_D_RICS_APP_DED_YN_2 = null,
                        PBP_D_RICS_MAX_BENE_AMT_2 = null,
                        PBP_D_RICS_MOD_2 = null,
                        PBP_D_RICS_NOTES_2 = null,
                        PBP_D_RICS_PERIOD_2 = null,
                        PBP_D_RICS_CATS_EHC_3 = null,
                        PBP_D_RICS_MC_CATS_3 = null,
                        PBP_D_RICS_NMC_CATS_3 = null,
                        PBP_D_RICS_APP_DED_YN_3 = null,
                        PBP_D_RICS_MAX_BENE_AMT_3 = null,
                        PBP_D_RICS_MOD_3 = null,
                        PBP_D_RICS_NOTES_3 = null,
                        PBP_D_RICS_PERIOD_3 = null
                        where qid ='" & Replace(PBP, "'", "''") & "'"
                        Transaction.TransactionExecute(basPBPShare.PBPDataConn, sSQL)
                        ' Sets the section D status, since these fields live in PBPD_1.
                        sSQL = "update pbp set STATUS_D='2' where qid ='" & Replace(PBP, "'", "''") & "'"
                        Transaction.TransactionExecute(basPBPShare.PBPDataConn, sSQL)
                    Next I
                End If
            End With

        End Using
    End Sub

    ''' <summary>
    ''' Clears the period of each of the three combined benefit slots whose code is '1', '2' or '6',
    ''' together with that slot's PERDOTH column, and sets STATUS_D to '2' for the plan. The three
    ''' passes differ only in slot number and touch separate columns, so their order does not change
    ''' the outcome.
    ''' </summary>
    Public Sub CleanupD_CombinedBenefitsPeriodicity()
        Dim sSQL As String = ""
        Dim pbp As String = ""
        Dim i As Integer = 0
        ' Reads PBPD_1 alone with no pbp join, so every plan is checked regardless of its pbp
        ' flags, and a null period never matches the IN list.
        sSQL = "select PBPD_1.qid from PBPD_1
              where PBP_D_COMBO_MAX_PLAN_PERIOD_1 in ('1','2','6')
            "
        Using rs As DataSet = Transaction.OpenRecordset(sSQL, basPBPShare.PBPDataConn, Nothing)
            With rs.Tables("BASE")
                If .Rows.Count > 0 Then
                    For i = 0 To .Rows.Count - 1
                        ' Lowercase pbp here is a local String holding the qid, separate from the
                        ' pbp table named in the SQL.
                        pbp = .Rows(i).Item("qid") & ""
                        ' Worked case: a plan with PERIOD_1 = '2', PERIOD_2 = '3' and PERIOD_3 =
                        ' '6' is updated in this pass and in the third pass. Its slot 2 is left
                        ' untouched, and STATUS_D is set to '2' twice, which ends the same as
                        ' setting it once.
                        sSQL = "update PBPD_1 set 
                        PBP_D_COMBO_MAX_PLAN_PERIOD_1 = null,
                        PBP_D_COMBO_MAX_PLAN_PERDOTH_1 = null
                        where qid ='" & Replace(pbp, "'", "''") & "'"
                        Transaction.TransactionExecute(basPBPShare.PBPDataConn, sSQL)
                        ' Runs once per cleared slot, not once per plan.
                        sSQL = "update pbp set STATUS_D='2' where qid ='" & Replace(pbp, "'", "''") & "'"
                        Transaction.TransactionExecute(basPBPShare.PBPDataConn, sSQL)
                    Next i
                End If
            End With

        End Using
        ' Second pass, for slot 2, reading into a fresh DataSet scoped to its own Using block.
        sSQL = "select PBPD_1.qid from PBPD_1
              where PBP_D_COMBO_MAX_PLAN_PERIOD_2 in ('1','2','6')
            "
        Using rs As DataSet = Transaction.OpenRecordset(sSQL, basPBPShare.PBPDataConn, Nothing)
            With rs.Tables("BASE")
                If .Rows.Count > 0 Then
                    For i = 0 To .Rows.Count - 1
                        pbp = .Rows(i).Item("qid") & ""
                        sSQL = "update PBPD_1 set 
                        PBP_D_COMBO_MAX_PLAN_PERIOD_2 = null,
                        PBP_D_COMBO_MAX_PLAN_PERDOTH_2 = null
                        where qid ='" & Replace(pbp, "'", "''") & "'"
                        Transaction.TransactionExecute(basPBPShare.PBPDataConn, sSQL)
                        sSQL = "update pbp set STATUS_D='2' where qid ='" & Replace(pbp, "'", "''") & "'"
                        Transaction.TransactionExecute(basPBPShare.PBPDataConn, sSQL)
                    Next i
                End If
            End With

        End Using
        ' Third pass, for slot 3, identical apart from the column suffix.
        sSQL = "select PBPD_1.qid from PBPD_1
              where PBP_D_COMBO_MAX_PLAN_PERIOD_3 in ('1','2','6')
            "
        Using rs As DataSet = Transaction.OpenRecordset(sSQL, basPBPShare.PBPDataConn, Nothing)
            With rs.Tables("BASE")
                If .Rows.Count > 0 Then
                    For i = 0 To .Rows.Count - 1
                        pbp = .Rows(i).Item("qid") & ""
                        sSQL = "update PBPD_1 set 
                        PBP_D_COMBO_MAX_PLAN_PERIOD_3 = null,
                        PBP_D_COMBO_MAX_PLAN_PERDOTH_3 = null
                        where qid ='" & Replace(pbp, "'", "''") & "'"
                        Transaction.TransactionExecute(basPBPShare.PBPDataConn, sSQL)
                        ' After this pass no plan's three period columns hold '1', '2' or '6', so
                        ' a rerun selects nothing.
                        sSQL = "update pbp set STATUS_D='2' where qid ='" & Replace(pbp, "'", "''") & "'"
                        Transaction.TransactionExecute(basPBPShare.PBPDataConn, sSQL)
                    Next i
                End If
            End With

        End Using
    End Sub

End Module
