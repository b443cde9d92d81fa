' Five public routines repair Rx model, Part D model, D RICS and 19b plan data. Each finds plans
' whose flags or plan types rule out a group of columns, then nulls those columns or sets a status
' column. Each routine builds a SELECT, reads the qid values from the BASE table of the DataSet
' that OpenRecordset returns, and for each row sends one or more UPDATE statements keyed by that
' qid through TransactionExecute. Every qid is spliced into the SQL text after its single quotes
' are doubled. Only Cleanup19bPPO also reads and writes through VBIDDataConn, and only
' CleanupRxPartDModelSSMStatus works on one qid that the caller passes in.
Imports PBP2022.Transaction
Imports VB = Microsoft.VisualBasic

Partial Module basPBPDataIntegrity

    '<Entry for Rx PDS-SM Cleanup>--Start
    Public Sub CleanupRxPDSSModel()

        ' CleanupRxPDSSModel finds plans whose PDSS model flag and benefit type rule out the
        ' pbpmrxssm model data but which still hold some of it. For each such plan it nulls the
        ' whole SSM column set with two UPDATE statements. SQLstring is reused, first for the
        ' SELECT and then for each UPDATE in turn.
        Dim SQLstring As String
        ' locqid holds the current row's qid with its quotes doubled, so it can sit between the
        ' single quotes of a WHERE literal.
        Dim locqid As String

        ' cInt1 indexes the rows of the BASE table, from 0 to Rows.Count - 1.
        Dim cInt1 As Integer

        ' These are explicit starting values; each one is overwritten before it is read.
        SQLstring = ""
        locqid = ""
        cInt1 = 0


        ' A plan qualifies when pbp, pbpmrx and pbpmrxssm join on qid and the PDSS flag is blank,
        ' null or '2', or is '1' with a benefit type other than '4'. At least one listed SSM
        ' column must also be non-null. Example: flag '1' with benefit type '3' qualifies, while
        ' flag '1' with type '4' does not; that second pairing is the one
        ' CleanupRxPartDModelSSMStatus checks. The cohort, cost-share and tier columns are cleared
        ' below but are not tested here, so a plan whose only values sit in them is not selected.
        SQLstring = "select pbpmrx.qid from pbpmrx, pbp, pbpmrxssm" & vbCrLf & "              where pbp.qid = pbpmrx.qid and pbp.qid = pbpmrxssm.qid and (PBP_A_PDSS_MODEL_FLAG & '' ='' OR PBP_A_PDSS_MODEL_FLAG IS NULL OR PBP_A_PDSS_MODEL_FLAG ='2' OR (PBP_A_PDSS_MODEL_FLAG ='1' and MRX_BENEFIT_TYPE & '' <> '4')) " & vbCrLf &
                    "            and (MRX_SSM_CORRIDOR_YN is not null or MRX_SSM_RAI_YN is not null or MRX_SSM_REWARDS_CNT_RDO is not null" & vbCrLf &
                    "             or MRX_SSM_RI_TYPE_1_CHK is not null or MRX_SSM_RI_TYPE_1_OTHER is not null" & vbCrLf &
                    "             or MRX_SSM_RI_1_AMT is not null or MRX_SSM_RI_ELIG_1_RDO is not null or MRX_SSM_ELIG_FREQ_1_OTHER is not null or MRX_SSM_ELIGCRIT_1_CHK is not null" & vbCrLf &
                    "             or MRX_SSM_ELIGCRIT_1_OTHER is not null or MRX_SSM_DISEASE_STATES_1_NOTES is not null or MRX_SSM_ADHER_1_GOAL is not null or MRX_SSM_ADHER_GOAL_1_DESC is not null" & vbCrLf &
                    "             or MRX_SSM_RI_MAX_1_AMT is not null" & vbCrLf &
                    "             or MRX_SSM_RI_TYPE_2_CHK is not null or MRX_SSM_RI_TYPE_2_OTHER is not null" & vbCrLf &
                    "             or MRX_SSM_RI_2_AMT is not null or MRX_SSM_RI_ELIG_2_RDO is not null or MRX_SSM_ELIG_FREQ_2_OTHER is not null or MRX_SSM_ELIGCRIT_2_CHK is not null" & vbCrLf &
                    "             or MRX_SSM_ELIGCRIT_2_OTHER is not null or MRX_SSM_DISEASE_STATES_2_NOTES is not null or MRX_SSM_ADHER_2_GOAL is not null or MRX_SSM_ADHER_GOAL_2_DESC is not null" & vbCrLf &
                    "             or MRX_SSM_RI_MAX_2_AMT is not null or MRX_SSM_INSULIN_YN is not null)"


        ' OpenRecordset runs the query on PBPDataConn and returns a DataSet whose rows are read
        ' from its BASE table. Using disposes the DataSet when the block ends, including when an
        ' update throws.
        Using rStatusSSM As System.Data.DataSet = OpenRecordset(SQLstring, PBPDataConn, Nothing)
            With rStatusSSM
                ' Checking Rows.Count skips the work when nothing matches; a For loop from 0 to -1
                ' would also run zero times.
                If .Tables("BASE").Rows.Count > 0 Then
                    ' Example: three qualifying plans give cInt1 the values 0, 1 and 2, and each
                    ' plan produces two UPDATE statements.
                    For cInt1 = 0 To (rStatusSSM.Tables("BASE").Rows.Count - 1)
                        ' The & "" makes the item a string before Replace, and Replace doubles
                        ' each single quote, so A'B becomes A''B inside the quoted literal.
                        locqid = Replace(rStatusSSM.Tables("BASE").Rows(cInt1).Item("qid") & "", "'", "''")

                        ' This is the first of two UPDATEs for the plan. It nulls the general SSM
                        ' fields, the insulin and cohort fields, the five cost-share checkboxes
                        ' and every coinsurance and copay amount for tiers 1 and 2 (names ending
                        ' _1_NUM and _2_NUM). The split between the two statements follows the
                        ' tiers, and once both have run every listed column is null.
                        SQLstring = "update pbpmrxssm set MRX_SSM_CORRIDOR_YN = null, MRX_SSM_RAI_YN = null, MRX_SSM_REWARDS_CNT_RDO = null," & vbCrLf &
                                    "                            MRX_SSM_RI_TYPE_1_CHK = null," & vbCrLf &
                                    "                            MRX_SSM_RI_TYPE_1_OTHER = null, MRX_SSM_RI_1_AMT = null, MRX_SSM_RI_ELIG_1_RDO = null," & vbCrLf &
                                    "                            MRX_SSM_ELIG_FREQ_1_OTHER = null, MRX_SSM_ELIGCRIT_1_CHK = null, MRX_SSM_ELIGCRIT_1_OTHER = null," & vbCrLf &
                                    "                            MRX_SSM_DISEASE_STATES_1_NOTES = null, MRX_SSM_ADHER_1_GOAL = null, MRX_SSM_ADHER_GOAL_1_DESC = null," & vbCrLf &
                                    "                            MRX_SSM_RI_MAX_1_AMT = null,MRX_SSM_RI_TYPE_2_CHK=null," & vbCrLf &
                                    "                            MRX_SSM_RI_TYPE_2_OTHER = null, MRX_SSM_RI_2_AMT = null, MRX_SSM_RI_ELIG_2_RDO = null," & vbCrLf &
                                    "                            MRX_SSM_ELIG_FREQ_2_OTHER = null, MRX_SSM_ELIGCRIT_2_CHK = null, MRX_SSM_ELIGCRIT_2_OTHER = null ," & vbCrLf &
                                    "                            MRX_SSM_DISEASE_STATES_2_NOTES = null, MRX_SSM_ADHER_2_GOAL = null, MRX_SSM_ADHER_GOAL_2_DESC = null," & vbCrLf &
                                    "                            MRX_SSM_RI_MAX_2_AMT = null," & vbCrLf &
                                    "                            MRX_SSM_INSULIN_YN = null," & vbCrLf &
                                    "                            MRX_SSM_COHORTS_CNT_RDO = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_CHK = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_CHK = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_CHK = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_CHK = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_CHK = null," & vbCrLf &
                                    "                            MRX_SSM_LTCP_CHK = null," & vbCrLf &
                                    "                            MRX_SSM_CUI_TIERS_1_CHK = null," & vbCrLf &
                                    "                             MRX_SSM_SRCS_COINS_1M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COINS_2M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COINS_3M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COINS_1M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COINS_2M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COINS_3M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COINS_1M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COINS_OTH_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COINS_1M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COINS_2M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COINS_3M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COINS_1M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COINS_2M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COINS_3M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_LTCP_COINS_1M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COPAY_1M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COPAY_2M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COPAY_3M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COPAY_1M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COPAY_2M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COPAY_3M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COPAY_1M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COPAY_OTH_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COPAY_1M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COPAY_2M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COPAY_3M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COPAY_1M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COPAY_2M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COPAY_3M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_LTCP_COPAY_1M_1_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_CUI_TIERS_2_CHK = null," & vbCrLf &
                                    "                             MRX_SSM_SRCS_COINS_1M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COINS_2M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COINS_3M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COINS_1M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COINS_2M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COINS_3M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COINS_1M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COINS_OTH_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COINS_1M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COINS_2M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COINS_3M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COINS_1M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COINS_2M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COINS_3M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_LTCP_COINS_1M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COPAY_1M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COPAY_2M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COPAY_3M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COPAY_1M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COPAY_2M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COPAY_3M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COPAY_1M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COPAY_OTH_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COPAY_1M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COPAY_2M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COPAY_3M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COPAY_1M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COPAY_2M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COPAY_3M_2_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_LTCP_COPAY_1M_2_NUM = null" & vbCrLf &
                                    "                           where qid ='" & locqid & "'"
                        ' TransactionExecute sends the statement over PBPDataConn. The second
                        ' UPDATE is built only after this call returns, so the two statements run
                        ' in this order for each plan.
                        Call TransactionExecute(PBPDataConn, SQLstring)


                        ' The second UPDATE for the same qid covers the tier check flags and the
                        ' coinsurance and copay amounts for tiers 3, 4 and 5. Each tier follows
                        ' the same pattern as tiers 1 and 2: 1M, 2M and 3M amounts per cost-share
                        ' group, plus an OTH amount for OONP.
                        SQLstring = "update pbpmrxssm set " & vbCrLf &
                                    "                           MRX_SSM_CUI_TIERS_3_CHK = null," & vbCrLf &
                                    "                             MRX_SSM_SRCS_COINS_1M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COINS_2M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COINS_3M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COINS_1M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COINS_2M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COINS_3M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COINS_1M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COINS_OTH_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COINS_1M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COINS_2M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COINS_3M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COINS_1M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COINS_2M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COINS_3M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_LTCP_COINS_1M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COPAY_1M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COPAY_2M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COPAY_3M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COPAY_1M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COPAY_2M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COPAY_3M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COPAY_1M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COPAY_OTH_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COPAY_1M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COPAY_2M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COPAY_3M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COPAY_1M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COPAY_2M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COPAY_3M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_LTCP_COPAY_1M_3_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_CUI_TIERS_4_CHK = null," & vbCrLf &
                                    "                             MRX_SSM_SRCS_COINS_1M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COINS_2M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COINS_3M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COINS_1M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COINS_2M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COINS_3M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COINS_1M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COINS_OTH_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COINS_1M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COINS_2M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COINS_3M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COINS_1M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COINS_2M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COINS_3M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_LTCP_COINS_1M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COPAY_1M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COPAY_2M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COPAY_3M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COPAY_1M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COPAY_2M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COPAY_3M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COPAY_1M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COPAY_OTH_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COPAY_1M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COPAY_2M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COPAY_3M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COPAY_1M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COPAY_2M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COPAY_3M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_LTCP_COPAY_1M_4_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_CUI_TIERS_5_CHK = null," & vbCrLf &
                                    "                             MRX_SSM_SRCS_COINS_1M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COINS_2M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COINS_3M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COINS_1M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COINS_2M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COINS_3M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COINS_1M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COINS_OTH_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COINS_1M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COINS_2M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COINS_3M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COINS_1M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COINS_2M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COINS_3M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_LTCP_COINS_1M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COPAY_1M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COPAY_2M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SRCS_COPAY_3M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COPAY_1M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COPAY_2M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PRCS_COPAY_3M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COPAY_1M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_OONP_COPAY_OTH_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COPAY_1M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COPAY_2M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_SMOCS_COPAY_3M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COPAY_1M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COPAY_2M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_PMOCS_COPAY_3M_5_NUM = null," & vbCrLf &
                                    "                            MRX_SSM_LTCP_COPAY_1M_5_NUM = null" & vbCrLf &
                                    "                           where qid ='" & locqid & "'"
                        ' After both calls every column in either list is null for this qid. A
                        ' later run selects the plan again only if one of the tested columns is
                        ' filled again.
                        Call TransactionExecute(PBPDataConn, SQLstring)


                    Next cInt1


                End If
            End With
        End Using

    End Sub
    '<Entry for Rx PDS-SM Cleanup>--End

    '<Entry for Rx Part D Model Cleanup>--Start
    Public Sub CleanupRxPartDModel()

        ' CleanupRxPartDModel makes two passes over pbpmrx. The first nulls the Part D model
        ' columns for plans whose Part D model flag is blank, null or '2'. The second, for plans
        ' with flag '1', sets MRX_D_PMM_YN to '1' where it is null but MRX_D_PMM_FLEX_CHK has a
        ' value. The two passes select different flag values, so neither undoes the other's work.
        Dim SQLstring As String
        ' locqid is reused by both passes, and each row overwrites it before it is used.
        Dim locqid As String

        Dim cInt1 As Integer

        SQLstring = ""
        locqid = ""
        cInt1 = 0

        'this code clears the data added inappropriately
        SQLstring = "select pbpmrx.qid from pbpmrx, pbp" & vbCrLf & "              where pbp.qid = pbpmrx.qid and (PBP_A_PARTD_MODEL_FLAG & '' ='' OR PBP_A_PARTD_MODEL_FLAG IS NULL OR PBP_A_PARTD_MODEL_FLAG ='2') " & vbCrLf &
                    "            and (MRX_D_PMM_YN is not null or MRX_D_PMM_FLEX_CHK is not null or MRX_D_RI_TYPE_CHK is not null or MRX_D_RI_TYPE_OTHER is not null or MRX_D_RI_AMT is not null" & vbCrLf &
                    "             or MRX_D_RI_ELIG_RDO is not null or MRX_D_ELIG_FREQ_OTHER is not null or MRX_D_ELIGCRIT_CHK is not null or MRX_D_ELIGCRIT_OTHER is not null" & vbCrLf &
                    "             or MRX_D_DISEASE_STATES_NOTES is not null or MRX_D_ADHER_GOAL is not null or MRX_D_ADHER_GOAL_DESC is not null or MRX_D_RI_MAX_AMT is not null" & vbCrLf &
                    "             or MRX_D_RED_CS_LISB_DETAIL is not null)"

        ' The query already in SQLstring matches plans joined to pbp that have a non-'1' flag and
        ' a non-null value in any of fourteen Part D columns. The UPDATE below nulls those same
        ' fourteen columns, so a cleaned plan does not match again. The & '' lets a blank flag
        ' compare equal to the empty literal.
        Using rStatusSSM As System.Data.DataSet = OpenRecordset(SQLstring, PBPDataConn, Nothing)
            With rStatusSSM
                If .Tables("BASE").Rows.Count > 0 Then
                    ' Rows are visited in the order the DataSet holds them. Each iteration builds
                    ' and runs one UPDATE that does not depend on the other rows.
                    For cInt1 = 0 To (rStatusSSM.Tables("BASE").Rows.Count - 1)
                        ' The quotes are doubled as in CleanupRxPDSSModel, because locqid goes
                        ' inside a quoted literal.
                        locqid = Replace(rStatusSSM.Tables("BASE").Rows(cInt1).Item("qid") & "", "'", "''")


                        ' This nulls exactly the columns the query tests. It is keyed only by qid,
                        ' so every pbpmrx row with this qid is affected, not just the row that was
                        ' fetched.
                        SQLstring = "update pbpmrx set MRX_D_PMM_YN=null, MRX_D_PMM_FLEX_CHK = null , MRX_D_RI_TYPE_CHK = null, MRX_D_RI_TYPE_OTHER = null ," & vbCrLf &
                                    "                            MRX_D_RI_AMT = null , MRX_D_RI_ELIG_RDO = null, MRX_D_ELIG_FREQ_OTHER = null ," & vbCrLf &
                                    "                            MRX_D_ELIGCRIT_CHK = null , MRX_D_ELIGCRIT_OTHER = null, MRX_D_DISEASE_STATES_NOTES = null ," & vbCrLf &
                                    "                            MRX_D_ADHER_GOAL = null , MRX_D_ADHER_GOAL_DESC = null, MRX_D_RI_MAX_AMT = null ," & vbCrLf &
                                    "                            MRX_D_RED_CS_LISB_DETAIL = null                   " & vbCrLf &
                                    "                            where qid ='" & locqid & "'"
                        ' There is no Try block here, so anything TransactionExecute throws ends
                        ' the routine, and plans handled earlier in the loop stay updated.
                        Call TransactionExecute(PBPDataConn, SQLstring)

                    Next cInt1


                End If
            End With
        End Using

        'this code reconstructs the added to data, for cases where it was erroneously removed
        SQLstring = "select pbpmrx.qid from pbpmrx, pbp" & vbCrLf & "              where pbp.qid = pbpmrx.qid and (PBP_A_PARTD_MODEL_FLAG ='1') " & vbCrLf &
                    "            and (MRX_D_PMM_YN is null and MRX_D_PMM_FLEX_CHK is not null)"

        ' In the second pass the query selects flag '1' plans whose MRX_D_PMM_YN is null while
        ' MRX_D_PMM_FLEX_CHK is set. Example: PMM_YN null with FLEX_CHK set matches; PMM_YN '2'
        ' does not match, whatever FLEX_CHK holds.
        Using rStatusSSM As System.Data.DataSet = OpenRecordset(SQLstring, PBPDataConn, Nothing)
            With rStatusSSM
                If .Tables("BASE").Rows.Count > 0 Then
                    ' Example: if two plans match, cInt1 takes the values 0 and 1 and two UPDATEs
                    ' run.
                    For cInt1 = 0 To (rStatusSSM.Tables("BASE").Rows.Count - 1)
                        locqid = Replace(rStatusSSM.Tables("BASE").Rows(cInt1).Item("qid") & "", "'", "''")


                        ' Only MRX_D_PMM_YN is written, with the value '1'. The flex checkbox and
                        ' the other Part D columns keep their values.
                        SQLstring = "update pbpmrx set MRX_D_PMM_YN='1'              " & vbCrLf &
                                    "                            where qid ='" & locqid & "'"
                        ' After this update MRX_D_PMM_YN is no longer null, so this pass will not
                        ' select the plan again.
                        Call TransactionExecute(PBPDataConn, SQLstring)

                    Next cInt1


                End If
            End With
        End Using
    End Sub
    '<Entry for Rx Part D Model Cleanup>--End

    '<Entry for Rx Part D Model Status Cleanup>--Start
    Public Sub CleanupRxPartDModelSSMStatus(locqid As String)

        ' CleanupRxPartDModelSSMStatus sets pbp.status_rx to '2' for one plan when either of two
        ' checks finds a null column. The first check is MRX_D_PMM_YN null under Part D flag '1'.
        ' The second is MRX_SSM_CORRIDOR_YN null under PDSS flag '1' with benefit type '4'. Both
        ' checks run in order and can both fire, and the second write stores the same value.
        Dim SQLstring As String

        ' cInt1 only counts loop passes; the loop bodies never read it.
        Dim cInt1 As Integer

        SQLstring = ""

        cInt1 = 0

        ' locqid is passed ByVal, so doubling its quotes here changes only the local copy. The
        ' escaped value is then reused in both SELECTs and every UPDATE below.
        locqid = Replace(locqid, "'", "''")

        ' The flag test matches '1' both with and without the & '' text conversion. The pbp.qid
        ' filter limits the result to the caller's plan, but the join can still return several
        ' rows if several pbpmrx rows share the qid.
        SQLstring = "select pbpmrx.qid from pbpmrx, pbp" & vbCrLf & "              where pbp.qid = pbpmrx.qid and (PBP_A_PARTD_MODEL_FLAG & '' ='1' OR PBP_A_PARTD_MODEL_FLAG ='1') " & vbCrLf &
                    "            and (MRX_D_PMM_YN is null) and pbp.qid ='" & locqid & "'"

        ' An empty result leaves status_rx untouched; this routine never writes any other value to
        ' it.
        Using rStatusSSM As System.Data.DataSet = OpenRecordset(SQLstring, PBPDataConn, Nothing)
            With rStatusSSM
                If .Tables("BASE").Rows.Count > 0 Then
                    ' The update below does not use the fetched row, so each returned row repeats
                    ' the same statement with the same effect.
                    For cInt1 = 0 To (rStatusSSM.Tables("BASE").Rows.Count - 1)

                        ' status_rx is written on pbp and keyed by the caller's escaped qid, not
                        ' by the qid of the fetched row.
                        SQLstring = "update pbp set status_rx='2' where qid ='" & locqid & "'"
                        ' The second check does not read status_rx, so its outcome does not depend
                        ' on this write.
                        Call TransactionExecute(PBPDataConn, SQLstring)

                    Next cInt1


                End If
            End With
        End Using

        ' The second check also joins pbpmrxssm, so a plan with no pbpmrxssm row never matches
        ' here. It covers the case CleanupRxPDSSModel leaves alone, flag '1' with benefit type
        ' '4'; in that case a null MRX_SSM_CORRIDOR_YN sets status_rx.
        SQLstring = "select pbpmrx.qid from pbpmrx, pbp, pbpmrxssm" & vbCrLf & "              where pbp.qid = pbpmrx.qid and pbp.qid = pbpmrxssm.qid and  (PBP_A_PDSS_MODEL_FLAG ='1' and MRX_BENEFIT_TYPE & '' = '4') " & vbCrLf &
                    "            and (MRX_SSM_CORRIDOR_YN is null) and pbp.qid ='" & locqid & "'"

        ' This check is handled like the first one: an empty result changes nothing.
        Using rStatusSSM As System.Data.DataSet = OpenRecordset(SQLstring, PBPDataConn, Nothing)
            With rStatusSSM
                If .Tables("BASE").Rows.Count > 0 Then
                    For cInt1 = 0 To (rStatusSSM.Tables("BASE").Rows.Count - 1)

                        ' This writes the same value as the first check, so a plan that fails both
                        ' checks ends with status_rx '2' either way.
                        SQLstring = "update pbp set status_rx='2' where qid ='" & locqid & "'"
                        Call TransactionExecute(PBPDataConn, SQLstring)

                    Next cInt1


                End If
            End With
        End Using

    End Sub
    '<Entry for Rx Part D Model Status Cleanup>--End

    '<Entry for D RICS	Cleanup>--Start
    Public Sub CleanupD_RICS()

        ' CleanupD_RICS handles plans whose PBP_A_PLAN_TYPE is '07' or '19'. For each such plan it
        ' nulls every D RICS column in PBPD_1 when any of them holds a value.
        Dim SQLstring As String
        Dim locqid As String

        Dim cInt1 As Integer

        SQLstring = ""
        locqid = ""
        cInt1 = 0

        ' The filter lists two header columns plus eight columns for each of sets 1 to 3,
        ' twenty-six in all. The UPDATE below nulls the same twenty-six, so a cleaned plan drops
        ' out of this query on the next run.
        SQLstring = "select pbpd_1.qid from PBPD_1, pbp" & vbCrLf & "              where pbp.qid = PBPD_1.qid and (PBP_A_PLAN_TYPE ='07' OR PBP_A_PLAN_TYPE ='19') " & vbCrLf &
                    "            and (" & vbCrLf &
                    "            PBP_D_RICS_YN is not null" & vbCrLf &
                    "            OR PBP_D_RICS_CNT is not null" & vbCrLf &
                    "            OR PBP_D_RICS_CATS_EHC_1 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_MC_CATS_1 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_NMC_CATS_1 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_MAX_BENE_AMT_1 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_PERIOD_1 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_APP_DED_YN_1 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_MOD_1 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_NOTES_1 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_CATS_EHC_2 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_MC_CATS_2 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_NMC_CATS_2 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_MAX_BENE_AMT_2 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_PERIOD_2 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_APP_DED_YN_2 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_MOD_2 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_NOTES_2 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_CATS_EHC_3 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_MC_CATS_3 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_NMC_CATS_3 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_MAX_BENE_AMT_3 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_PERIOD_3 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_APP_DED_YN_3 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_MOD_3 is not null" & vbCrLf &
                    "            OR PBP_D_RICS_NOTES_3  is not null" & vbCrLf &
                    "            )"

        ' rSetD holds the qualifying PBPD_1 qids; an empty BASE table means no plan is changed.
        Using rSetD As System.Data.DataSet = OpenRecordset(SQLstring, PBPDataConn, Nothing)
            With rSetD
                If .Tables("BASE").Rows.Count > 0 Then
                    For cInt1 = 0 To (rSetD.Tables("BASE").Rows.Count - 1)
                        ' The quotes are doubled so the qid can be embedded in the UPDATE's quoted
                        ' literal.
                        locqid = Replace(rSetD.Tables("BASE").Rows(cInt1).Item("qid") & "", "'", "''")


                        ' The update is keyed only by qid, so every PBPD_1 row with this qid is
                        ' cleared, not just the row the query returned.
                        SQLstring = "update PBPD_1 set " & vbCrLf &
                                    "                        PBP_D_RICS_YN=null," & vbCrLf &
                                    "                        PBP_D_RICS_CNT=null," & vbCrLf &
                                    "                        PBP_D_RICS_CATS_EHC_1=null," & vbCrLf &
                                    "                        PBP_D_RICS_MC_CATS_1=null," & vbCrLf &
                                    "                        PBP_D_RICS_NMC_CATS_1=null," & vbCrLf &
                                    "                        PBP_D_RICS_MAX_BENE_AMT_1=null," & vbCrLf &
                                    "                        PBP_D_RICS_PERIOD_1=null," & vbCrLf &
                                    "                        PBP_D_RICS_APP_DED_YN_1=null," & vbCrLf &
                                    "                        PBP_D_RICS_MOD_1=null," & vbCrLf &
                                    "                        PBP_D_RICS_NOTES_1=null," & vbCrLf &
                                    "                        PBP_D_RICS_CATS_EHC_2=null," & vbCrLf &
                                    "                        PBP_D_RICS_MC_CATS_2=null," & vbCrLf &
                                    "                        PBP_D_RICS_NMC_CATS_2=null," & vbCrLf &
                                    "                        PBP_D_RICS_MAX_BENE_AMT_2=null," & vbCrLf &
                                    "                        PBP_D_RICS_PERIOD_2=null," & vbCrLf &
                                    "                        PBP_D_RICS_APP_DED_YN_2=null," & vbCrLf &
                                    "                        PBP_D_RICS_MOD_2=null," & vbCrLf &
                                    "                        PBP_D_RICS_NOTES_2=null," & vbCrLf &
                                    "                        PBP_D_RICS_CATS_EHC_3=null," & vbCrLf &
                                    "                        PBP_D_RICS_MC_CATS_3=null," & vbCrLf &
                                    "                        PBP_D_RICS_NMC_CATS_3=null," & vbCrLf &
                                    "                        PBP_D_RICS_MAX_BENE_AMT_3=null," & vbCrLf &
                                    "                        PBP_D_RICS_PERIOD_3=null," & vbCrLf &
                                    "                        PBP_D_RICS_APP_DED_YN_3=null," & vbCrLf &
                                    "                        PBP_D_RICS_MOD_3=null," & vbCrLf &
                                    "                        PBP_D_RICS_NOTES_3=null" & vbCrLf &
                                    "                        where qid ='" & locqid & "'"
                        ' One UPDATE runs per selected row. If PBPD_1 holds several rows for a
                        ' qid, the query returns that qid more than once and the same statement
                        ' repeats without further change.
                        Call TransactionExecute(PBPDataConn, SQLstring)


                    Next cInt1


                End If
            End With
        End Using

    End Sub
    '<Entry for RDICS Cleanup>--End

    '<Entry for 19b PPO Cleanup>--Start
    Public Sub Cleanup19bPPO()

        ' Cleanup19bPPO handles each plan with PBP_A_PLAN_TYPE '04', '31', '44' or '47'. For each
        ' one it looks in PBPB19_4_VBID on VBIDDataConn for rows where PBP_B19B_ADD_APPLY_YN is
        ' '2', nulls that column and sets pbp.STATUS_B19 to '2'. The plan list comes from
        ' PBPDataConn and the lookups go to VBIDDataConn, and the two are matched in code by qid.
        Dim SQLstring As String
        Dim locqid As String

        ' cInt1 walks the plan rows and cInt2 walks the VBID rows found for the current plan. The
        ' inner loop needs its own counter so the outer position is kept.
        Dim cInt1 As Integer
        Dim cInt2 As Integer

        SQLstring = ""
        locqid = ""
        cInt1 = 0
        cInt2 = 0

        ' This selects every plan of the four types without testing any VBID data. The per-plan
        ' query below decides whether anything changes, so one VBID query runs for every such
        ' plan.
        SQLstring = "select pbp.qid from pbp" & vbCrLf & "              where  (PBP_A_PLAN_TYPE ='04' OR PBP_A_PLAN_TYPE ='31' OR PBP_A_PLAN_TYPE ='44' OR PBP_A_PLAN_TYPE ='47') "

        Using rSet As System.Data.DataSet = OpenRecordset(SQLstring, PBPDataConn, Nothing)
            With rSet
                If .Tables("BASE").Rows.Count > 0 Then
                    For cInt1 = 0 To (rSet.Tables("BASE").Rows.Count - 1)
                        ' The escaped qid is used in the VBID query and in both updates.
                        locqid = Replace(rSet.Tables("BASE").Rows(cInt1).Item("qid") & "", "'", "''")


                        ' Only rows with PBP_B19B_ADD_APPLY_YN '2' are fetched. Other values,
                        ' including null, leave the plan alone.
                        SQLstring = "select * from PBPB19_4_VBID " & vbCrLf &
                        "                        where qid ='" & locqid & "' and PBP_B19B_ADD_APPLY_YN='2'"

                        ' This nested Using on VBIDDataConn is disposed before the next plan is
                        ' read, so at most one VBID DataSet is held at a time.
                        Using rSetVBID As System.Data.DataSet = OpenRecordset(SQLstring, VBIDDataConn, Nothing)
                            With rSetVBID
                                If .Tables("BASE").Rows.Count > 0 Then
                                    ' The body does not read the fetched row. It runs once per
                                    ' matching row, although the first pass already nulls all of
                                    ' them.
                                    For cInt2 = 0 To (rSetVBID.Tables("BASE").Rows.Count - 1)


                                        ' The WHERE repeats the '2' test, so only those rows are
                                        ' nulled and any other PBPB19_4_VBID rows for the qid stay
                                        ' as they were.
                                        SQLstring = "update PBPB19_4_VBID set " & vbCrLf &
                                                        "                                PBP_B19B_ADD_APPLY_YN=null" & vbCrLf &
                                                        "                                where qid ='" & locqid & "' and PBP_B19B_ADD_APPLY_YN='2'"
                                        ' The update goes to VBIDDataConn, the connection the rows
                                        ' were read from.
                                        Call TransactionExecute(VBIDDataConn, SQLstring)

                                        ' STATUS_B19 is in pbp on PBPDataConn, so this is a
                                        ' separate call on the other connection, made after the
                                        ' VBID update.
                                        SQLstring = "update pbp set STATUS_B19='2' where qid ='" & locqid & "'"
                                        ' A plan with no '2' rows never reaches this line, so its
                                        ' STATUS_B19 is left as it was.
                                        Call TransactionExecute(PBPDataConn, SQLstring)


                                    Next cInt2


                                End If
                            End With
                        End Using

                    Next cInt1


                End If
            End With
        End Using

    End Sub
    '<Entry for 19b PPO Cleanup>--End
End Module
