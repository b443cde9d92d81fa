' Clears benefit and drug-plan fields that a plan's own indicators say should be empty, across two
' connections. VBIDDataConn serves pbpb13_2_vbid and the pbpmrx_vbid, pbpmrx_p_vbid and
' pbpmrx_t_vbid tables, and PBPDataConn serves pbp and pbpmrx. CleanupB13i runs four set-based
' updates, each keyed to one character of pbp_b13i_bendesc. The two Rx routines first read
' matching qids from pbpmrx joined to pbp into a DataSet, then issue per-qid statements. Their
' indicator tests are disjoint (blank or null versus '1'), so they reach different plans and their
' relative order does not change the result.
Imports System.Data.OleDb
Imports PBP2022.basPBPShare
Imports PBP2022.modMain
Imports PBP2022.InitiateVBIDData
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports PBP2022.Transaction
Partial Module basPBPDataIntegrity

    ''' <summary>
    ''' Runs four independent UPDATEs on pbpb13_2_vbid, one per column group: FD, ML, PS and SUPPT.
    ''' Each group is tied to one position of pbp_b13i_bendesc: SUPPT to 1, FD to 2, ML to 3 and PS
    ''' to 4. The groups share no updated columns, and none of them writes pbp_b13i_bendesc. Because
    ''' of that, the statements can run in any order. Example: with bendesc '1010', the FD and PS
    ''' groups are cleared, while SUPPT and ML are kept as long as their lead column is filled.
    ''' </summary>
    Public Sub CleanupB13i()
        Dim strSQL As String = ""

        ' A row's FD group is cleared when character 2 of bendesc is '0' or when the group's lead
        ' column, PBP_B13I_FD_BENDESC_YN, is null. A null lead column therefore wipes leftover FD
        ' values even if the flag character is not '0'. The trailing OR list limits the update to
        ' rows that still hold at least one FD value, so rows that are already empty are left
        ' alone. A null bendesc makes the mid test unknown, and then only the lead-column test can
        ' select the row.
        strSQL = "update pbpb13_2_vbid set
	            PBP_B13I_FD_BENDESC_YN        = Null, 
	            PBP_B13I_FD_BENDESC_AMO       = Null, 
	            PBP_B13I_FD_MAXPLAN_YN        = Null, 
	            PBP_B13I_FD_MAXPLAN_AMT       = Null, 
	            PBP_B13I_FD_MAXPLAN_PER       = Null, 
	            PBP_B13I_FD_MAXENR_YN         = Null, 
	            PBP_B13I_FD_MAXENR_AMT        = Null, 
	            PBP_B13I_FD_MAXENR_PER        = Null, 
	            PBP_B13I_FD_COINS_YN          = Null, 
	            PBP_B13I_FD_COINS_PCT_MIN     = Null, 
	            PBP_B13I_FD_COINS_PCT_MAX     = Null, 
	            PBP_B13I_FD_DED_YN            = Null, 
	            PBP_B13I_FD_DED_AMT           = Null, 
	            PBP_B13I_FD_COPAY_YN          = Null, 
	            PBP_B13I_FD_COPAY_AMT_MIN     = Null, 
	            PBP_B13I_FD_COPAY_AMT_MAX     = Null, 
	            PBP_B13I_FD_AUTH_YN           = Null, 
	            PBP_B13I_FD_REFER_YN          = Null, 
	            PBP_B13I_FD_NOTES             = Null
            where (mid(pbp_b13i_bendesc,2,1) = '0' or PBP_B13I_FD_BENDESC_YN is null)
            and (
	            PBP_B13I_FD_BENDESC_YN        is not null OR 
	            PBP_B13I_FD_BENDESC_AMO       is not null OR 
	            PBP_B13I_FD_MAXPLAN_YN        is not null OR 
	            PBP_B13I_FD_MAXPLAN_AMT       is not null OR 
	            PBP_B13I_FD_MAXPLAN_PER       is not null OR 
	            PBP_B13I_FD_MAXENR_YN         is not null OR 
	            PBP_B13I_FD_MAXENR_AMT        is not null OR 
	            PBP_B13I_FD_MAXENR_PER        is not null OR 
	            PBP_B13I_FD_COINS_YN          is not null OR 
	            PBP_B13I_FD_COINS_PCT_MIN     is not null OR 
	            PBP_B13I_FD_COINS_PCT_MAX     is not null OR 
	            PBP_B13I_FD_DED_YN            is not null OR 
	            PBP_B13I_FD_DED_AMT           is not null OR 
	            PBP_B13I_FD_COPAY_YN          is not null OR 
	            PBP_B13I_FD_COPAY_AMT_MIN     is not null OR 
	            PBP_B13I_FD_COPAY_AMT_MAX     is not null OR 
	            PBP_B13I_FD_AUTH_YN           is not null OR 
	            PBP_B13I_FD_REFER_YN          is not null OR 
	            PBP_B13I_FD_NOTES             is not null  )"

        ' Sends the FD update over VBIDDataConn, the connection that holds pbpb13_2_vbid.
        TransactionExecute(VBIDDataConn, strSQL)

        ' Works like the FD statement, but for character 3 and the ML columns. Here the lead
        ' column is PBP_B13I_ML_BENDESC_SERVICE rather than a _YN column. The ML group also
        ' includes PBP_B13I_ML_UNLIMITED_YN, which the other groups do not have.
        strSQL = "update pbpb13_2_vbid set
            PBP_B13I_ML_BENDESC_SERVICE   = Null, 
	            PBP_B13I_ML_BENDESC_AMO       = Null, 
	            PBP_B13I_ML_UNLIMITED_YN      = Null, 
	            PBP_B13I_ML_MAXPLAN_YN        = Null, 
	            PBP_B13I_ML_MAXPLAN_AMT       = Null, 
	            PBP_B13I_ML_MAXPLAN_PER       = Null, 
	            PBP_B13I_ML_MAXENR_YN         = Null, 
	            PBP_B13I_ML_MAXENR_AMT        = Null, 
	            PBP_B13I_ML_MAXENR_PER        = Null, 
	            PBP_B13I_ML_COINS_YN          = Null, 
	            PBP_B13I_ML_COINS_PCT_MIN     = Null, 
	            PBP_B13I_ML_COINS_PCT_MAX     = Null, 
	            PBP_B13I_ML_DED_YN            = Null, 
	            PBP_B13I_ML_DED_AMT           = Null, 
	            PBP_B13I_ML_COPAY_YN          = Null, 
	            PBP_B13I_ML_COPAY_AMT_MIN     = Null, 
	            PBP_B13I_ML_COPAY_AMT_MAX     = Null, 
	            PBP_B13I_ML_AUTH_YN           = Null, 
	            PBP_B13I_ML_REFER_YN          = Null, 
	            PBP_B13I_ML_NOTES             = Null
            where (mid(pbp_b13i_bendesc,3,1) = '0' or PBP_B13I_ML_BENDESC_SERVICE is null)
            and (
            PBP_B13I_ML_BENDESC_SERVICE   is not null OR 
	            PBP_B13I_ML_BENDESC_AMO       is not null OR 
	            PBP_B13I_ML_UNLIMITED_YN      is not null OR 
	            PBP_B13I_ML_MAXPLAN_YN        is not null OR 
	            PBP_B13I_ML_MAXPLAN_AMT       is not null OR 
	            PBP_B13I_ML_MAXPLAN_PER       is not null OR 
	            PBP_B13I_ML_MAXENR_YN         is not null OR 
	            PBP_B13I_ML_MAXENR_AMT        is not null OR 
	            PBP_B13I_ML_MAXENR_PER        is not null OR 
	            PBP_B13I_ML_COINS_YN          is not null OR 
	            PBP_B13I_ML_COINS_PCT_MIN     is not null OR 
	            PBP_B13I_ML_COINS_PCT_MAX     is not null OR 
	            PBP_B13I_ML_DED_YN            is not null OR 
	            PBP_B13I_ML_DED_AMT           is not null OR 
	            PBP_B13I_ML_COPAY_YN          is not null OR 
	            PBP_B13I_ML_COPAY_AMT_MIN     is not null OR 
	            PBP_B13I_ML_COPAY_AMT_MAX     is not null OR 
	            PBP_B13I_ML_AUTH_YN           is not null OR 
	            PBP_B13I_ML_REFER_YN          is not null OR 
	            PBP_B13I_ML_NOTES             is not null)"

        ' Sends the ML update over VBIDDataConn.
        TransactionExecute(VBIDDataConn, strSQL)


        ' Works like the FD statement, but for character 4 and the PS columns, with
        ' PBP_B13I_PS_BENDESC_YN as the lead column. If bendesc has fewer than four characters,
        ' mid returns an empty string. That is not '0', so only a null lead column then selects
        ' the row.
        strSQL = "update pbpb13_2_vbid set
	            PBP_B13I_PS_BENDESC_YN        = Null, 
	            PBP_B13I_PS_BENDESC_AMO       = Null, 
	            PBP_B13I_PS_MAXPLAN_YN        = Null, 
	            PBP_B13I_PS_MAXPLAN_AMT       = Null, 
	            PBP_B13I_PS_MAXPLAN_PER       = Null, 
	            PBP_B13I_PS_MAXENR_YN         = Null, 
	            PBP_B13I_PS_MAXENR_AMT        = Null, 
	            PBP_B13I_PS_MAXENR_PER        = Null, 
	            PBP_B13I_PS_COINS_YN          = Null, 
	            PBP_B13I_PS_COINS_PCT_MIN     = Null, 
	            PBP_B13I_PS_COINS_PCT_MAX     = Null, 
	            PBP_B13I_PS_DED_YN            = Null, 
	            PBP_B13I_PS_DED_AMT           = Null, 
	            PBP_B13I_PS_COPAY_YN          = Null, 
	            PBP_B13I_PS_COPAY_AMT_MIN     = Null, 
	            PBP_B13I_PS_COPAY_AMT_MAX     = Null, 
	            PBP_B13I_PS_AUTH_YN           = Null, 
	            PBP_B13I_PS_REFER_YN          = Null, 
	            PBP_B13I_PS_NOTES             = Null
            where (mid(pbp_b13i_bendesc,4,1) = '0' or PBP_B13I_PS_BENDESC_YN is null)
            and  (
	            PBP_B13I_PS_BENDESC_YN        is not null OR 
	            PBP_B13I_PS_BENDESC_AMO       is not null OR 
	            PBP_B13I_PS_MAXPLAN_YN        is not null OR 
	            PBP_B13I_PS_MAXPLAN_AMT       is not null OR 
	            PBP_B13I_PS_MAXPLAN_PER       is not null OR 
	            PBP_B13I_PS_MAXENR_YN         is not null OR 
	            PBP_B13I_PS_MAXENR_AMT        is not null OR 
	            PBP_B13I_PS_MAXENR_PER        is not null OR 
	            PBP_B13I_PS_COINS_YN          is not null OR 
	            PBP_B13I_PS_COINS_PCT_MIN     is not null OR 
	            PBP_B13I_PS_COINS_PCT_MAX     is not null OR 
	            PBP_B13I_PS_DED_YN            is not null OR 
	            PBP_B13I_PS_DED_AMT           is not null OR 
	            PBP_B13I_PS_COPAY_YN          is not null OR 
	            PBP_B13I_PS_COPAY_AMT_MIN     is not null OR 
	            PBP_B13I_PS_COPAY_AMT_MAX     is not null OR 
	            PBP_B13I_PS_AUTH_YN           is not null OR 
	            PBP_B13I_PS_REFER_YN          is not null OR 
	            PBP_B13I_PS_NOTES             is not null )	"

        ' Sends the PS update over VBIDDataConn.
        TransactionExecute(VBIDDataConn, strSQL)

        ' Works like the FD statement, but for the first character of bendesc and the SUPPT
        ' columns, with PBP_B13I_SUPPT_BENDESC_YN as the lead column.
        strSQL = "update pbpb13_2_vbid set
        PBP_B13I_SUPPT_BENDESC_YN     = Null, 
	        PBP_B13I_SUPPT_BENDESC_AMO    = Null, 
	        PBP_B13I_SUPPT_MAXPLAN_YN     = Null, 
	        PBP_B13I_SUPPT_MAXPLAN_AMT    = Null, 
	        PBP_B13I_SUPPT_MAXPLAN_PER    = Null, 
	        PBP_B13I_SUPPT_MAXENR_YN      = Null, 
	        PBP_B13I_SUPPT_MAXENR_AMT     = Null, 
	        PBP_B13I_SUPPT_MAXENR_PER     = Null, 
	        PBP_B13I_SUPPT_COINS_YN       = Null, 
	        PBP_B13I_SUPPT_COINS_PCT_MIN  = Null, 
	        PBP_B13I_SUPPT_COINS_PCT_MAX  = Null, 
	        PBP_B13I_SUPPT_DED_YN         = Null, 
	        PBP_B13I_SUPPT_DED_AMT        = Null, 
	        PBP_B13I_SUPPT_COPAY_YN       = Null, 
	        PBP_B13I_SUPPT_COPAY_AMT_MIN  = Null, 
	        PBP_B13I_SUPPT_COPAY_AMT_MAX  = Null, 
	        PBP_B13I_SUPPT_AUTH_YN        = Null, 
	        PBP_B13I_SUPPT_REFER_YN       = Null, 
	        PBP_B13I_SUPPT_NOTES          = Null
        where (mid(pbp_b13i_bendesc,1,1) = '0' or PBP_B13I_SUPPT_BENDESC_YN is null)
        and (PBP_B13I_SUPPT_BENDESC_YN     is not null OR 
	        PBP_B13I_SUPPT_BENDESC_AMO    is not null OR 
	        PBP_B13I_SUPPT_MAXPLAN_YN     is not null OR 
	        PBP_B13I_SUPPT_MAXPLAN_AMT    is not null OR 
	        PBP_B13I_SUPPT_MAXPLAN_PER    is not null OR 
	        PBP_B13I_SUPPT_MAXENR_YN      is not null OR 
	        PBP_B13I_SUPPT_MAXENR_AMT     is not null OR 
	        PBP_B13I_SUPPT_MAXENR_PER     is not null OR 
	        PBP_B13I_SUPPT_COINS_YN       is not null OR 
	        PBP_B13I_SUPPT_COINS_PCT_MIN  is not null OR 
	        PBP_B13I_SUPPT_COINS_PCT_MAX  is not null OR 
	        PBP_B13I_SUPPT_DED_YN         is not null OR 
	        PBP_B13I_SUPPT_DED_AMT        is not null OR 
	        PBP_B13I_SUPPT_COPAY_YN       is not null OR 
	        PBP_B13I_SUPPT_COPAY_AMT_MIN  is not null OR 
	        PBP_B13I_SUPPT_COPAY_AMT_MAX  is not null OR 
	        PBP_B13I_SUPPT_AUTH_YN        is not null OR 
	        PBP_B13I_SUPPT_REFER_YN       is not null OR 
	        PBP_B13I_SUPPT_NOTES          is not null )"

        ' Sends the SUPPT update, the last of the four, over VBIDDataConn.
        TransactionExecute(VBIDDataConn, strSQL)

    End Sub

    ''' <summary>
    ''' Acts on plans whose pbp row has a blank or null VBID indicator but whose pbpmrx row still
    ''' holds VBID, reward-incentive or DS tier values. For each such plan it nulls those pbpmrx
    ''' columns and removes the plan's rows from the three Rx VBID tables. The qid list is fully
    ''' loaded before any change is made, so the updates cannot alter which plans are visited.
    ''' </summary>
    Public Sub CleanupRxVBID()

        Dim strSQL As String = ""
        Dim qid As String = ""
        Dim i As Integer = 0

        ' Joins pbpmrx to pbp on qid to reach PBP_A_VBID_INDICATOR. Concatenating the indicator
        ' with '' lets a null and an empty string both compare equal to ''. The OR list tests only
        ' some of the columns that the later update clears. For example, the copay _NUM columns
        ' and MRX_RAI_OFF_REW_INCENT_YN are cleared only when one of the tested columns is also
        ' set. A qid can be returned more than once if pbpmrx has several matching rows for it.
        strSQL = "select pbpmrx.qid from pbpmrx, pbp
              where pbp.qid = pbpmrx.qid and (PBP_A_VBID_INDICATOR & '' ='' OR PBP_A_VBID_INDICATOR IS NULL) and (MRX_REDUCT_COST_YN is not null or MRX_TIER_GROUP_NUM is not null or MRX_V_BID_ATTESTATION is not null
                OR MRX_RAI_NUM_PARTD_OFFRD is not null
                OR MRX_RAI_TYPE_PARTD_REW_1RX is not null
                OR MRX_RAI_REW_INC_NOTES_1RX is not null
                OR MAX_RAI_PARTD_REW_INC_AMT_1RX is not null
                OR MAX_RAI_FRQ_REW_INCENT_1RX is not null
                OR MRX_RAI_FRQ_RI_DESC_1RX is not null
                OR MRX_RAI_ELIG_CRIT_1RX is not null
                OR MRX_RAI_MEET_ADH_GOAL_YN_1RX is not null
                OR MRX_RAI_ADH_GOAL_NOTES_1RX is not null
                OR MAX_RAI_STATES_EHC_NOTES_1RX is not null
                OR MRX_RAI_ELIG_CRIT_NOTES_1RX is not null
                OR MAX_RAI_ANN_PARTD_REW_AMT_1RX is not null
                OR MRX_RAI_TYPE_PARTD_REW_2RX is not null
                OR MRX_RAI_REW_INC_NOTES_2RX is not null
                OR MAX_RAI_PARTD_REW_INC_AMT_2RX is not null
                OR MAX_RAI_FRQ_REW_INCENT_2RX is not null
                OR MRX_RAI_FRQ_RI_DESC_2RX is not null
                OR MRX_RAI_ELIG_CRIT_2RX is not null
                OR MRX_RAI_MEET_ADH_GOAL_YN_2RX is not null
                OR MRX_RAI_ADH_GOAL_NOTES_2RX is not null
                OR MAX_RAI_STATES_EHC_NOTES_2RX is not null
                OR MRX_RAI_ELIG_CRIT_NOTES_2RX is not null
                OR MAX_RAI_ANN_PARTD_REW_AMT_2RX is not null
                OR MRX_RAI_TYPE_PARTD_REW_3RX is not null
                OR MRX_RAI_REW_INC_NOTES_3RX is not null
                OR MAX_RAI_PARTD_REW_INC_AMT_3RX is not null
                OR MAX_RAI_FRQ_REW_INCENT_3RX is not null
                OR MRX_RAI_FRQ_RI_DESC_3RX is not null
                OR MRX_RAI_ELIG_CRIT_3RX is not null
                OR MRX_RAI_MEET_ADH_GOAL_YN_3RX is not null
                OR MRX_RAI_ADH_GOAL_NOTES_3RX is not null
                OR MAX_RAI_STATES_EHC_NOTES_3RX is not null
                OR MRX_RAI_ELIG_CRIT_NOTES_3RX is not null
                OR MAX_RAI_ANN_PARTD_REW_AMT_3RX is not null
                OR MRX_VBD_DS_TIER_TM is not null
                OR MRX_VBD_DS_TIER_GRP_EHC is not null
                OR MRX_VBD_DS_TIER_PHASE is not null
                OR MRX_VBD_DS_TIER_INCENT_YN is not null
                OR MRX_VBD_DS_TIER_MOD_DED_YN is not null
                OR MRX_VBD_DS_TIER_MOD_DED_AMT is not null
                OR MRX_VBD_DS_TIER_CS_LIS_ELIG_YN is not null
                OR MRX_VBD_DS_TIER_CS_LIS_CHK is not null
                OR MRX_VBD_DS_TIER_ENR_TAR is not null
                OR MRX_VBD_DS_TIER_ENR_ENG is not null or MRX_VBD_DS_LIS_WAIVER_YN is not null)"

        ' OpenRecordset runs the select on PBPDataConn and returns a DataSet. The code reads its
        ' results from a table named "BASE", so it depends on that table name. The Using block
        ' disposes the DataSet when the loop ends.
        Using dsPMRX As DataSet = Transaction.OpenRecordset(strSQL, PBPDataConn, Nothing)

            ' When no plan matches, nothing is updated or deleted.
            If dsPMRX.Tables("BASE").Rows.Count > 0 Then

                For i = 0 To dsPMRX.Tables("BASE").Rows.Count - 1

                    ' Concatenating with vbNullString turns the field value into the String used
                    ' to build the statements below.
                    qid = dsPMRX.Tables("BASE").Rows(i)("qid") & vbNullString

                    ' The WHERE clause matches on qid alone, so every pbpmrx row of that plan is
                    ' cleared, not only the row that matched the select. Single quotes in qid are
                    ' doubled so the value stays inside the SQL string literal. If a qid appears
                    ' twice in the result, the second pass sets the same columns to null again and
                    ' has no further effect.
                    strSQL =
                         "update pbpmrx set MRX_REDUCT_COST_YN = null , MRX_TIER_GROUP_NUM = null, MRX_V_BID_ATTESTATION = null,
                        MRX_RAI_OFF_REW_INCENT_YN = null,
                        MRX_RAI_NUM_PARTD_OFFRD = null,
                        MRX_RAI_TYPE_PARTD_REW_1RX = null,
                        MRX_RAI_REW_INC_NOTES_1RX = null,
                        MAX_RAI_PARTD_REW_INC_AMT_1RX = null,
                        MAX_RAI_FRQ_REW_INCENT_1RX = null,
                        MRX_RAI_FRQ_RI_DESC_1RX = null,
                        MRX_RAI_ELIG_CRIT_1RX = null,
                        MRX_RAI_MEET_ADH_GOAL_YN_1RX = null,
                        MRX_RAI_ADH_GOAL_NOTES_1RX = null,
                        MAX_RAI_STATES_EHC_NOTES_1RX = null,
                        MRX_RAI_ELIG_CRIT_NOTES_1RX = null,
                        MAX_RAI_ANN_PARTD_REW_AMT_1RX = null,
                        MRX_RAI_TYPE_PARTD_REW_2RX = null,
                        MRX_RAI_REW_INC_NOTES_2RX = null,
                        MAX_RAI_PARTD_REW_INC_AMT_2RX = null,
                        MAX_RAI_FRQ_REW_INCENT_2RX = null,
                        MRX_RAI_FRQ_RI_DESC_2RX = null,
                        MRX_RAI_ELIG_CRIT_2RX = null,
                        MRX_RAI_MEET_ADH_GOAL_YN_2RX = null,
                        MRX_RAI_ADH_GOAL_NOTES_2RX = null,
                        MAX_RAI_STATES_EHC_NOTES_2RX = null,
                        MRX_RAI_ELIG_CRIT_NOTES_2RX = null,
                        MAX_RAI_ANN_PARTD_REW_AMT_2RX = null,
                        MRX_RAI_TYPE_PARTD_REW_3RX = null,
                        MRX_RAI_REW_INC_NOTES_3RX = null,
                        MAX_RAI_PARTD_REW_INC_AMT_3RX = null,
                        MAX_RAI_FRQ_REW_INCENT_3RX = null,
                        MRX_RAI_FRQ_RI_DESC_3RX = null,
                        MRX_RAI_ELIG_CRIT_3RX = null,
                        MRX_RAI_MEET_ADH_GOAL_YN_3RX = null,
                        MRX_RAI_ADH_GOAL_NOTES_3RX = null,
                        MAX_RAI_STATES_EHC_NOTES_3RX = null,
                        MRX_RAI_ELIG_CRIT_NOTES_3RX = null,
                        MAX_RAI_ANN_PARTD_REW_AMT_3RX  = null,
                        MRX_VBD_DS_TIER_TM = null,
                        MRX_VBD_DS_TIER_GRP_EHC = null,
                        MRX_VBD_DS_TIER_PHASE = null,
                        MRX_VBD_DS_TIER_INCENT_YN = null,
                        MRX_VBD_DS_TIER_MOD_DED_YN = null,
                        MRX_VBD_DS_TIER_MOD_DED_AMT = null,
                        MRX_VBD_DS_TIER_CS_LIS_ELIG_YN = null,
                        MRX_VBD_DS_TIER_CS_LIS_CHK = null,
                        MRX_VBD_DS_TIER_ENR_TAR = null,
                        MRX_VBD_DS_TIER_ENR_ENG = null,
                        MRX_VBD_DS_LIS_WAIVER_YN = null,
                        MRX_VBD_DS_SRCS_COPAY_1M_NUM = null,
                        MRX_VBD_DS_SRCS_COPAY_2M_NUM = null,
                        MRX_VBD_DS_SRCS_COPAY_3M_NUM = null,
                        MRX_VBD_DS_OONP_COPAY_1M_NUM = null,
                        MRX_VBD_DS_OON_COPAY_OTH_NUM = null,
                        MRX_VBD_DS_SMOCS_COPAY_1M_NUM = null,
                        MRX_VBD_DS_SMOCS_COPAY_2M_NUM = null,
                        MRX_VBD_DS_SMOCS_COPAY_3M_NUM = null,
                        MRX_VBD_DS_LTCP_COPAY_1M_NUM = null,
                        MRX_VBD_DS_G_SRCS_COPAY_1M_NUM = null,
                        MRX_VBD_DS_G_SRCS_COPAY_2M_NUM = null,
                        MRX_VBD_DS_G_SRCS_COPAY_3M_NUM = null,
                        MRX_VBD_DS_G_OONP_COPAY_1M_NUM = null,
                        MRX_VBD_DS_G_OON_COPAY_OTH_NUM = null,
                        MRX_VBD_DS_G_SMOC_COPAY_1M_NUM = null,
                        MRX_VBD_DS_G_SMOC_COPAY_2M_NUM = null,
                        MRX_VBD_DS_G_SMOC_COPAY_3M_NUM = null,
                        MRX_VBD_DS_G_LTCP_COPAY_1M_NUM = null

                        where qid ='" & Replace(qid, "'", "''") & "'"

                    ' The pbpmrx update goes over PBPDataConn, while the deletes that follow go
                    ' over VBIDDataConn. The two changes therefore run on different connections.
                    TransactionExecute(PBPDataConn, strSQL)

                    ' Removes the plan's rows from pbpmrx_vbid, pbpmrx_p_vbid and pbpmrx_t_vbid,
                    ' using the same quote-doubled qid. If the plan has no rows in a table, that
                    ' delete simply affects nothing, and a repeated qid causes no error.
                    strSQL = "delete from pbpmrx_vbid where qid ='" & Replace(qid, "'", "''") & "'"
                    TransactionExecute(VBIDDataConn, strSQL)
                    strSQL = "delete from pbpmrx_p_vbid where qid ='" & Replace(qid, "'", "''") & "'"
                    TransactionExecute(VBIDDataConn, strSQL)
                    strSQL = "delete from pbpmrx_t_vbid where qid ='" & Replace(qid, "'", "''") & "'"
                    TransactionExecute(VBIDDataConn, strSQL)

                Next
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Acts on plans whose VBID indicator is '1' and whose pbpmrx benefit type is not '1' but which
    ''' still hold DS tier values. For those plans it nulls the DS tier and DS copay columns in
    ''' pbpmrx. Unlike CleanupRxVBID, it leaves the reward-incentive columns and the Rx VBID tables
    ''' untouched.
    ''' </summary>
    Public Sub CleanupRxVBIDDS()

        Dim strSQL As String = ""
        Dim qid As String = ""
        Dim i As Integer = 0

        ' A null MRX_BENEFIT_TYPE makes the <> test unknown, so such rows are not selected. Only
        ' an indicator exactly equal to '1' qualifies. The OR list covers the DS tier flags, but
        ' not the copay _NUM columns that the update also clears.
        strSQL = "select pbpmrx.qid from pbpmrx, pbp
              where pbp.qid = pbpmrx.qid and MRX_BENEFIT_TYPE<>'1' and (PBP_A_VBID_INDICATOR  ='1' ) 
                and (MRX_VBD_DS_TIER_TM is not null
                OR MRX_VBD_DS_TIER_GRP_EHC is not null
                OR MRX_VBD_DS_TIER_PHASE is not null
                OR MRX_VBD_DS_TIER_INCENT_YN is not null
                OR MRX_VBD_DS_TIER_MOD_DED_YN is not null
                OR MRX_VBD_DS_TIER_MOD_DED_AMT is not null
                OR MRX_VBD_DS_TIER_CS_LIS_ELIG_YN is not null
                OR MRX_VBD_DS_TIER_CS_LIS_CHK is not null
                OR MRX_VBD_DS_TIER_ENR_TAR is not null
                OR MRX_VBD_DS_TIER_ENR_ENG is not null
                or MRX_VBD_DS_LIS_WAIVER_YN is not null)"

        ' Loads the qid list from PBPDataConn into the "BASE" table before any update runs, using
        ' the same pattern as CleanupRxVBID.
        Using dsPMRX As DataSet = Transaction.OpenRecordset(strSQL, PBPDataConn, Nothing)

            If dsPMRX.Tables("BASE").Rows.Count > 0 Then

                For i = 0 To dsPMRX.Tables("BASE").Rows.Count - 1

                    ' Turns the qid field into a String for the update statement.
                    qid = dsPMRX.Tables("BASE").Rows(i)("qid") & vbNullString

                    ' The WHERE clause matches on qid alone, so every pbpmrx row of the plan loses
                    ' these columns. This includes rows whose benefit type is '1', which the
                    ' select itself skipped. Quotes in qid are doubled for the string literal.
                    strSQL =
                         "update pbpmrx set 
                        MRX_VBD_DS_TIER_TM = null,
                        MRX_VBD_DS_TIER_GRP_EHC = null,
                        MRX_VBD_DS_TIER_PHASE = null,
                        MRX_VBD_DS_TIER_INCENT_YN = null,
                        MRX_VBD_DS_TIER_MOD_DED_YN = null,
                        MRX_VBD_DS_TIER_MOD_DED_AMT = null,
                        MRX_VBD_DS_TIER_CS_LIS_ELIG_YN = null,
                        MRX_VBD_DS_TIER_CS_LIS_CHK = null,
                        MRX_VBD_DS_TIER_ENR_TAR = null,
                        MRX_VBD_DS_TIER_ENR_ENG = null,
                        MRX_VBD_DS_LIS_WAIVER_YN = null,
                        MRX_VBD_DS_SRCS_COPAY_1M_NUM = null,
                        MRX_VBD_DS_SRCS_COPAY_2M_NUM = null,
                        MRX_VBD_DS_SRCS_COPAY_3M_NUM = null,
                        MRX_VBD_DS_OONP_COPAY_1M_NUM = null,
                        MRX_VBD_DS_OON_COPAY_OTH_NUM = null,
                        MRX_VBD_DS_SMOCS_COPAY_1M_NUM = null,
                        MRX_VBD_DS_SMOCS_COPAY_2M_NUM = null,
                        MRX_VBD_DS_SMOCS_COPAY_3M_NUM = null,
                        MRX_VBD_DS_LTCP_COPAY_1M_NUM = null,
                        MRX_VBD_DS_G_SRCS_COPAY_1M_NUM = null,
                        MRX_VBD_DS_G_SRCS_COPAY_2M_NUM = null,
                        MRX_VBD_DS_G_SRCS_COPAY_3M_NUM = null,
                        MRX_VBD_DS_G_OONP_COPAY_1M_NUM = null,
                        MRX_VBD_DS_G_OON_COPAY_OTH_NUM = null,
                        MRX_VBD_DS_G_SMOC_COPAY_1M_NUM = null,
                        MRX_VBD_DS_G_SMOC_COPAY_2M_NUM = null,
                        MRX_VBD_DS_G_SMOC_COPAY_3M_NUM = null,
                        MRX_VBD_DS_G_LTCP_COPAY_1M_NUM = null
                        where qid ='" & Replace(qid, "'", "''") & "'"

                    ' Sends the update over PBPDataConn, the connection that holds pbpmrx, once
                    ' per returned qid.
                    TransactionExecute(PBPDataConn, strSQL)

                Next
            End If
        End Using
    End Sub
End Module
