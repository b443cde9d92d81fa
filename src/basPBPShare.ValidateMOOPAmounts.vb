Imports PBP2022.PublicDeclares

Partial Module basPBPShare

    ''' <summary>
    ''' Checks cost sharing for sections B1–B8, B11, B12 and B15 against fixed dollar limits.
    ''' sFromSection picks one section, or "D" runs every section listed here. For each failing
    ''' section it adds one warning to ErrorCollection and writes "2" to that section's status
    ''' column.
    ''' </summary>
    Public Sub ValidateMOOPAmounts(inPlanType As String, ByVal sFromSection As String, ByRef locvars As Collection, ByRef ErrorCollection As Collection)
        ' Validate the MOOP cost sharing amounts for sections B1 - B15.

        Const PROC As String = "ValidateMOOPAmounts"

        ' sError collects every failure message for the section being checked, and sWarn becomes
        ' "NO" once any check in it fails. Each section clears both before its own checks, so
        ' messages from one section never appear in the next section's warning.
        Dim sSQL As String, sMsg As String, sWarn As String, sError As String, sMcareType As String
        ' rsPBP is reused by every section's query and disposed at the end of that section.
        ' rstList holds the single PBP screen-set row that supplies the plan-level fields and all
        ' the per-section status columns.
        Dim rsPBP As DataSet = Nothing, rstList As DataRow = Nothing
        ' In acute care these hold the running copay totals for the 6-day, 10-day and 60-day
        ' windows. In psychiatric care lastDays holds the 15-day total, inPatientCoInsSharingB the
        ' 60-day total, and lastDayAmt only the amount of the interval being added.
        Dim lastDayAmt As Double, lastDays As Double, inPatientCoInsSharingB As Double
        ' The joined B1 row, read once and used by both the acute and the psychiatric loops before
        ' it is cleared.
        Dim rstPBPB1 As DataRow = Nothing
        ' Day counts for the interval being summed: maxdaySnf in acute care, maxdayInPt in
        ' psychiatric care. Because they are Integers, a fractional day value read with Val is
        ' rounded when it is stored here.
        Dim maxdaySnf As Integer, maxdayInPt As Integer
        ' Tier counter running from 1 up to the section's tier count. It also builds the "_T1" to
        ' "_T3" suffix of every tier column name read inside the loops.
        Dim mint_loop_cnt As Integer
        ' Holds the 6-day acute limit or the 15-day psychiatric limit, whichever block set it
        ' last.
        Dim intActualAmt As Integer
        ' The 60-day limit, first for acute care and then for psychiatric care. It is only
        ' compared when the Medicare limits apply, so starting it at 0 matters only for the
        ' lower-limit acute branch.
        Dim intInptMOOPCrit As Integer = 0
        ' The 10-day acute limit, which is compared under either set of limits.
        Dim intOutptMOOPCrit As Integer = 0
        ' The status of the section being checked, trimmed from that section's status column; only
        ' the text "3" lets a section be checked.
        Dim sCheck As String
        ' The plan-level coverage value that B1 and B2 must find equal to "1" before they are
        ' checked.
        Dim sStatus As String
        ' At least one of these two flags must be True for any section to be checked. Which one is
        ' True picks the dollar limits used throughout.
        Dim bMcareLimitAmts As Boolean
        Dim bLowerMoopAmts As Boolean
        ' The single row read for B2 and for each section from B3 through B15.
        Dim rstData As DataRow = Nothing

        Dim sValueName As String
        ' Limit for SNF days 21–100. It is compared with both the converted coinsurance amounts
        ' and the raw copay amounts.
        Dim cLimitA1cDollar As Double
        ' SNF coinsurance percent turned into dollars, so it can be compared with the same dollar
        ' limits as copays.
        Dim dblCoinsAmt As Double
        ' Limit for the first SNF window. It is set to 0 or 20 per tier, depending on the flags
        ' and the plan type.
        Dim int_end_moop_amt_crit As Double
        ' Tier count reused in turn for B1 acute, B1 psychiatric and B2. Each block reads its own
        ' count into it before starting its loop.
        Dim B1_cost_vary_to_cnt As Integer
        ' Holds the amount-times-days product for one acute interval before it is stored in, or
        ' added to, a window total.
        Dim dblProductStore As Double
        ' Upper bound of each tier loop, copied from the tier count just read.
        Dim intLoopMaxCnt As Integer
        ' Copay cap handed to both B4A checks. It is set only inside B4 and is always 120 or 90
        ' when used.
        Dim intB4A_copay_max_allowed As Double    'to be used for copays in B4A
        ' Each section object is created only when its section is checked. It is handed the
        ' section row, a limit, sError to append to, and an optional category ID.
        Dim obj_clsB4A As clsB4a
        Dim obj_clsB4B As clsB4b
        Dim obj_clsB05 As clsB05
        Dim obj_clsB06 As clsB06
        Dim obj_clsB08 As clsB08
        Dim obj_clsB11 As clsB11
        Dim obj_clsB12 As clsB12
        Dim obj_clsB15 As clsB15
        Dim obj_clsB7 As clsB07
        ' Copy of sError taken in B4, used to tell whether the per-visit field check added a
        ' message.
        Dim sErrMsg As String

        ' From here on, any runtime error in any section, such as a failed query or a missing
        ' column name, jumps to ErrorHandler at the end of the sub.
        On Error GoTo ErrorHandler

        ' The first row of the PBP screen set supplies the plan-level fields and the per-section
        ' status columns used below.
        rstList = ScreensetRecordSets.Item("PBP").zDataTable.rows(0)
        ' A value of "1" here skips every section.
        sMcareType = Trim$(rstList.Item("PBP_A_FFS_BID_B_YN") & vbNullString)
        ' Only B1 and B2 require this value to be "1"; the later sections ignore it.
        sStatus = Trim$(rstList.Item("PBP_A_BEN_COV") & vbNullString)
        ' Both flags start False. For "D", a plan whose type fields match neither the "2" tests
        ' nor the "1" tests keeps them False, and the whole body below is skipped.
        bMcareLimitAmts = False
        bLowerMoopAmts = False

        ' Chr(34) puts double quotes around the word Incomplete in the message.
        sMsg = "This category will be set to a status of " & Chr(34) & "Incomplete." & Chr(34)

        ' For every section except "D" the two flags come from GetMoopType. For "D" they come from
        ' the plan's own out-of-pocket type fields and inPlanType.
        If sFromSection <> "D" Then
            ' Only the two flags are passed. Here inPlanType plays no part in choosing the limits,
            ' though B2 still reads it for its first-window SNF limit.
            GetMoopType(bMcareLimitAmts, bLowerMoopAmts)
        Else
            ' A type of "2" is tested first and sets the Medicare-limit flag, so it wins over "1".
            ' Each plan type list is wrapped in semicolons, and so is the code being searched for.
            ' This means only a whole code in the list matches, never part of a longer code.
            If (Trim$(GetValidateValue("PBP_D_MAXENR_OOPC_TYPE") & "") = "2" Or Trim$(GetValidateValue("PBP_D_OUT_POCKET_AMT_TYPE") & "") = "2" And _
                InStr(";01;04;31;02;43;05;45;44;47;", ";" & inPlanType & ";") > 0) Or _
                (Trim$(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT_TYPE") & "") = "2" And InStr(";08;09;40;", ";" & inPlanType & ";") > 0) Then

                ' Because the Else branch is then skipped, at most one of the two flags is True on
                ' the "D" path.
                bMcareLimitAmts = True
            Else
                ' The same three field tests as above, with "1" in place of "2". They are reached
                ' only when no "2" test matched.
                If (Trim$(GetValidateValue("PBP_D_MAXENR_OOPC_TYPE") & "") = "1" Or Trim$(GetValidateValue("PBP_D_OUT_POCKET_AMT_TYPE") & "") = "1" And _
                    InStr(";01;04;31;02;43;05;45;44;47;", ";" & inPlanType & ";") > 0) Or _
                    (Trim$(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT_TYPE") & "") = "1" And InStr(";08;09;40;", ";" & inPlanType & ";") > 0) Then

                    ' The lower-limit flag selects the alternative dollar limits in B1, B2, B4 and
                    ' B6. B11 is skipped entirely when only this flag is set.
                    bLowerMoopAmts = True
                End If
            End If
        End If

        ' If neither flag is set, nothing is checked, no warning is added and no status is
        ' changed.
        If (bMcareLimitAmts = False And bLowerMoopAmts = False) Then
            'do not validate this category
        Else
            '****************************************************************************************************************************
            'SECTION B1. ACUTE INPATIENT HOSPITAL CARE.
            '****************************************************************************************************************************
            If (sFromSection = "B1" Or sFromSection = "D") And sMcareType <> "1" Then
                ' Trim and the appended vbNullString turn a null status into an empty string. An
                ' empty string fails the "3" test below and leaves the section unchecked.
                sCheck = Trim$(rstList.Item("status_b1") & vbNullString)
                ' Both are cleared so that the B1 warning carries only messages raised by B1 acute
                ' and psychiatric care.
                sError = vbNullString
                sWarn = vbNullString
                ' B1 and B2 are only checked when the plan-level coverage value is "1".
                If sStatus <> "1" Then
                    'do not validate this category

                Else
                    ' Only a section whose status is "3" is checked; a failure changes its status
                    ' to "2".
                    If sCheck = "3" Then
                        '********************************************************************************************************************
                        '* for copayments Validation
                        '* (1) each copay amount * the maximum number of days must be less than and equal to the amounts specified
                        '********************************************************************************************************************
                        ' B1A method
                        sSQL = "SELECT a.qid, "
                        ' Every tier column is selected by name with a T1–T3 suffix. The loops
                        ' build names as "T" & tier, so a tier count above 3 would ask for a
                        ' column that is not in the row. That raises an error and goes to
                        ' ErrorHandler.
                        sSQL &= "PBP_B1A_COINS_MCS_BGND_INT1_T1, PBP_B1A_COINS_MCS_BGND_INT1_T2, PBP_B1A_COINS_MCS_BGND_INT1_T3, "
                        ' Coinsurance interval columns are selected alongside the copay ones. The
                        ' checks below read the copay, begin-day, end-day and interval-count
                        ' columns by the same naming scheme.
                        sSQL &= "PBP_B1A_COINS_MCS_BGND_INT2_T1, PBP_B1A_COINS_MCS_BGND_INT2_T2, PBP_B1A_COINS_MCS_BGND_INT2_T3, "
                        sSQL &= "PBP_B1A_COINS_MCS_BGND_INT3_T1, PBP_B1A_COINS_MCS_BGND_INT3_T2, PBP_B1A_COINS_MCS_BGND_INT3_T3, "
                        sSQL &= "PBP_B1A_COINS_MCS_ENDD_INT1_T1, PBP_B1A_COINS_MCS_ENDD_INT1_T2, PBP_B1A_COINS_MCS_ENDD_INT1_T3, "
                        sSQL &= "PBP_B1A_COINS_MCS_ENDD_INT2_T1, PBP_B1A_COINS_MCS_ENDD_INT2_T2, PBP_B1A_COINS_MCS_ENDD_INT2_T3, "
                        sSQL &= "PBP_B1A_COINS_MCS_ENDD_INT3_T1, PBP_B1A_COINS_MCS_ENDD_INT3_T2, PBP_B1A_COINS_MCS_ENDD_INT3_T3, "
                        ' Per-tier interval counts. The first interval of each tier is read
                        ' through the INT1 columns, the second through INT2 and the third through
                        ' INT3.
                        sSQL &= "PBP_B1A_COINS_MCS_INT_NUM_T1, PBP_B1A_COINS_MCS_INT_NUM_T2, PBP_B1A_COINS_MCS_INT_NUM_T3, "
                        sSQL &= "PBP_B1A_COINS_MCS_PCT_INT1_T1, PBP_B1A_COINS_MCS_PCT_INT1_T2, PBP_B1A_COINS_MCS_PCT_INT1_T3, "
                        sSQL &= "PBP_B1A_COINS_MCS_PCT_INT2_T1, PBP_B1A_COINS_MCS_PCT_INT2_T2, PBP_B1A_COINS_MCS_PCT_INT2_T3, "
                        sSQL &= "PBP_B1A_COINS_MCS_PCT_INT3_T1, PBP_B1A_COINS_MCS_PCT_INT3_T2, PBP_B1A_COINS_MCS_PCT_INT3_T3, "
                        sSQL &= "PBP_B1A_COINS_MCS_PCT_T1, PBP_B1A_COINS_MCS_PCT_T2, PBP_B1A_COINS_MCS_PCT_T3, "
                        ' Per-day copay amounts for up to three intervals per tier. Each is
                        ' multiplied by the number of its days that fall in a window.
                        sSQL &= "PBP_B1A_COPAY_MCS_AMT_INT1_T1, PBP_B1A_COPAY_MCS_AMT_INT1_T2, PBP_B1A_COPAY_MCS_AMT_INT1_T3, "
                        sSQL &= "PBP_B1A_COPAY_MCS_AMT_INT2_T1, PBP_B1A_COPAY_MCS_AMT_INT2_T2, PBP_B1A_COPAY_MCS_AMT_INT2_T3, "
                        sSQL &= "PBP_B1A_COPAY_MCS_AMT_INT3_T1, PBP_B1A_COPAY_MCS_AMT_INT3_T2, PBP_B1A_COPAY_MCS_AMT_INT3_T3, "
                        sSQL &= "PBP_B1A_COPAY_MCS_AMT_T1, PBP_B1A_COPAY_MCS_AMT_T2, PBP_B1A_COPAY_MCS_AMT_T3, "
                        ' Begin days of each copay interval. Together with the ENDD end days they
                        ' decide which windows an interval counts toward and how many of its days
                        ' fall inside each window.
                        sSQL &= "PBP_B1A_COPAY_MCS_BGND_INT1_T1, PBP_B1A_COPAY_MCS_BGND_INT1_T2, PBP_B1A_COPAY_MCS_BGND_INT1_T3, "
                        sSQL &= "PBP_B1A_COPAY_MCS_BGND_INT2_T1, PBP_B1A_COPAY_MCS_BGND_INT2_T2, PBP_B1A_COPAY_MCS_BGND_INT2_T3, "
                        sSQL &= "PBP_B1A_COPAY_MCS_BGND_INT3_T1, PBP_B1A_COPAY_MCS_BGND_INT3_T2, PBP_B1A_COPAY_MCS_BGND_INT3_T3, "
                        ' End days of each copay interval. When an end day lies past a window, it
                        ' is replaced by the window's last day in the day count.
                        sSQL &= "PBP_B1A_COPAY_MCS_ENDD_INT1_T1, PBP_B1A_COPAY_MCS_ENDD_INT1_T2, PBP_B1A_COPAY_MCS_ENDD_INT1_T3, "
                        sSQL &= "PBP_B1A_COPAY_MCS_ENDD_INT2_T1, PBP_B1A_COPAY_MCS_ENDD_INT2_T2, PBP_B1A_COPAY_MCS_ENDD_INT2_T3, "
                        sSQL &= "PBP_B1A_COPAY_MCS_ENDD_INT3_T1, PBP_B1A_COPAY_MCS_ENDD_INT3_T2, PBP_B1A_COPAY_MCS_ENDD_INT3_T3, "
                        sSQL &= "PBP_B1A_COPAY_MCS_INT_NUM_T1, PBP_B1A_COPAY_MCS_INT_NUM_T2, PBP_B1A_COPAY_MCS_INT_NUM_T3, "
                        ' The B1B columns repeat the B1A naming for psychiatric care. They are
                        ' read only by the second loop below.
                        sSQL &= "PBP_B1B_COINS_MCS_BGND_INT1_T1, PBP_B1B_COINS_MCS_BGND_INT1_T2, PBP_B1B_COINS_MCS_BGND_INT1_T3, "
                        sSQL &= "PBP_B1B_COINS_MCS_BGND_INT2_T1, PBP_B1B_COINS_MCS_BGND_INT2_T2, PBP_B1B_COINS_MCS_BGND_INT2_T3, "
                        sSQL &= "PBP_B1B_COINS_MCS_BGND_INT3_T1, PBP_B1B_COINS_MCS_BGND_INT3_T2, PBP_B1B_COINS_MCS_BGND_INT3_T3, "
                        sSQL &= "PBP_B1B_COINS_MCS_ENDD_INT1_T1, PBP_B1B_COINS_MCS_ENDD_INT1_T2, PBP_B1B_COINS_MCS_ENDD_INT1_T3, "
                        sSQL &= "PBP_B1B_COINS_MCS_ENDD_INT2_T1, PBP_B1B_COINS_MCS_ENDD_INT2_T2, PBP_B1B_COINS_MCS_ENDD_INT2_T3, "
                        sSQL &= "PBP_B1B_COINS_MCS_ENDD_INT3_T1, PBP_B1B_COINS_MCS_ENDD_INT3_T2, PBP_B1B_COINS_MCS_ENDD_INT3_T3, "
                        sSQL &= "PBP_B1B_COINS_MCS_INT_NUM_T1, PBP_B1B_COINS_MCS_INT_NUM_T2, PBP_B1B_COINS_MCS_INT_NUM_T3, "
                        sSQL &= "PBP_B1B_COINS_MCS_PCT_INT1_T1, PBP_B1B_COINS_MCS_PCT_INT1_T2, PBP_B1B_COINS_MCS_PCT_INT1_T3, "
                        sSQL &= "PBP_B1B_COINS_MCS_PCT_INT2_T1, PBP_B1B_COINS_MCS_PCT_INT2_T2, PBP_B1B_COINS_MCS_PCT_INT2_T3, "
                        sSQL &= "PBP_B1B_COINS_MCS_PCT_INT3_T1, PBP_B1B_COINS_MCS_PCT_INT3_T2, PBP_B1B_COINS_MCS_PCT_INT3_T3, "
                        sSQL &= "PBP_B1B_COINS_MCS_PCT_T1, PBP_B1B_COINS_MCS_PCT_T2, PBP_B1B_COINS_MCS_PCT_T3, "
                        ' Psychiatric copay amounts per interval and tier, used for the 15-day and
                        ' 60-day totals.
                        sSQL &= "PBP_B1B_COPAY_MCS_AMT_INT1_T1, PBP_B1B_COPAY_MCS_AMT_INT1_T2, PBP_B1B_COPAY_MCS_AMT_INT1_T3, "
                        sSQL &= "PBP_B1B_COPAY_MCS_AMT_INT2_T1, PBP_B1B_COPAY_MCS_AMT_INT2_T2, PBP_B1B_COPAY_MCS_AMT_INT2_T3, "
                        sSQL &= "PBP_B1B_COPAY_MCS_AMT_INT3_T1, PBP_B1B_COPAY_MCS_AMT_INT3_T2, PBP_B1B_COPAY_MCS_AMT_INT3_T3,"
                        sSQL &= "PBP_B1B_COPAY_MCS_AMT_T1, PBP_B1B_COPAY_MCS_AMT_T2, PBP_B1B_COPAY_MCS_AMT_T3, "
                        sSQL &= "PBP_B1B_COPAY_MCS_BGND_INT1_T1, PBP_B1B_COPAY_MCS_BGND_INT1_T2, PBP_B1B_COPAY_MCS_BGND_INT1_T3, "
                        sSQL &= "PBP_B1B_COPAY_MCS_BGND_INT2_T1, PBP_B1B_COPAY_MCS_BGND_INT2_T2, PBP_B1B_COPAY_MCS_BGND_INT2_T3, "
                        sSQL &= "PBP_B1B_COPAY_MCS_BGND_INT3_T1, PBP_B1B_COPAY_MCS_BGND_INT3_T2, PBP_B1B_COPAY_MCS_BGND_INT3_T3, "
                        ' Psychiatric interval end days, capped at 15 or 60 in the day counts
                        ' below.
                        sSQL &= "PBP_B1B_COPAY_MCS_ENDD_INT1_T1, PBP_B1B_COPAY_MCS_ENDD_INT1_T2, PBP_B1B_COPAY_MCS_ENDD_INT1_T3, "
                        sSQL &= "PBP_B1B_COPAY_MCS_ENDD_INT2_T1, PBP_B1B_COPAY_MCS_ENDD_INT2_T2, PBP_B1B_COPAY_MCS_ENDD_INT2_T3, "
                        sSQL &= "PBP_B1B_COPAY_MCS_ENDD_INT3_T1, PBP_B1B_COPAY_MCS_ENDD_INT3_T2, PBP_B1B_COPAY_MCS_ENDD_INT3_T3, "
                        sSQL &= "PBP_B1B_COPAY_MCS_INT_NUM_T1, PBP_B1B_COPAY_MCS_INT_NUM_T2, PBP_B1B_COPAY_MCS_INT_NUM_T3, "
                        ' The two tier counts that bound the acute and psychiatric loops. The
                        ' trailing space keeps the last column name apart from the FROM clause
                        ' appended next.
                        sSQL &= "PBP_B1A_COST_VARY_TIER_NUM, PBP_B1B_COST_VARY_TIER_NUM "
                        ' Single quotes in the QID are doubled so the value stays inside the SQL
                        ' string literal.
                        sSQL &= " FROM PBPb1 a, PBPB1_2 b WHERE a.qid = b.qid and a.QID = '" & Replace(de_public.public_de_qid, "'", "''") & "'"
                        ' The query result is read through its table named "BASE", as in every
                        ' later section.
                        rsPBP = Transaction.OpenRecordset(sSQL, PBPDataConn, Nothing)
                        ' With no matching row, the section is skipped and its status stays as it
                        ' was.
                        If rsPBP.Tables("BASE").Rows.Count > 0 Then
                            ' Only the first joined row is used, whatever the number of rows
                            ' returned.
                            rstPBPB1 = rsPBP.Tables("BASE").Rows(0)

                            '==========================================================================================
                            'PBPB1. ACUTE CARE COPAYMENT COST SHARING AMOUNTS
                            '==========================================================================================
                            If Trim(rstPBPB1.Item("PBP_B1A_COST_VARY_TIER_NUM") & vbNullString) <> "" Then
                                ' Val turns a non-numeric tier count into 0. An empty field counts
                                ' as one tier.
                                B1_cost_vary_to_cnt = Val(Trim$(rstPBPB1.Item("PBP_B1A_COST_VARY_TIER_NUM") & vbNullString))
                            Else
                                ' With no tier count entered, the loop still runs once, for the
                                ' "_T1" columns.
                                B1_cost_vary_to_cnt = 1
                            End If

                            ' The psychiatric checks, the B1 warning and the status write all sit
                            ' inside this test. A tier count below 1 therefore skips all of them.
                            If B1_cost_vary_to_cnt >= 1 Then
                                ' The loop bound is fixed before the loop starts, so each acute
                                ' tier from 1 up to the count is visited exactly once.
                                intLoopMaxCnt = B1_cost_vary_to_cnt
                                mint_loop_cnt = 1
                                ' Tiers are checked one at a time. Failures from every tier add to
                                ' the same sError.
                                Do While mint_loop_cnt <= intLoopMaxCnt
                                    ' Only tiers 2 and up get a label in the messages, so
                                    ' single-tier plans read without one.
                                    If mint_loop_cnt > 1 Then
                                        ' For example, tier 2 yields " for Tier 2", which appears
                                        ' right after the dollar limit in each message.
                                        sValueName = " for Tier " & mint_loop_cnt
                                    Else
                                        sValueName = vbNullString
                                    End If

                                    ' Limits for 6, 10 and 60 days. The 60-day limit is only
                                    ' applied with the Medicare limits (see the 60-day check), so
                                    ' 0 is enough in the other branch.
                                    If bMcareLimitAmts = True Then
                                        ' Here intInptMOOPCrit is the 60-day limit,
                                        ' intOutptMOOPCrit the 10-day limit, and intActualAmt the
                                        ' 6-day limit. The same values are reassigned on every
                                        ' pass of the loop.
                                        intInptMOOPCrit = 4816
                                        intOutptMOOPCrit = 2226
                                        intActualAmt = 2019
                                    Else
                                        ' When reached, this test always holds: the outer check
                                        ' lets this code run only if one flag is set, and the
                                        ' Medicare flag is False here.
                                        If bLowerMoopAmts = True Then
                                            intInptMOOPCrit = 0  'just initialize to 0 ... value not needed
                                            ' Lower limits: $2,783 for the 10-day window and
                                            ' $2,524 for the 6-day window.
                                            intOutptMOOPCrit = 2783
                                            intActualAmt = 2524
                                        End If
                                    End If

                                    ' The totals are reset for each tier so that amounts never
                                    ' carry over from one tier to the next.
                                    lastDayAmt = 0
                                    ' Clearing the 60-day and 10-day totals as well means a tier
                                    ' skipped by the interval-count test below never reports
                                    ' another tier's amounts.
                                    inPatientCoInsSharingB = 0
                                    lastDays = 0

                                    ' Copays are only summed when more than one copay interval is
                                    ' entered; a single interval or an empty count skips the tier.
                                    If (bMcareLimitAmts = True Or bLowerMoopAmts = True) And Trim$(rstPBPB1.Item("PBP_B1A_COPAY_MCS_INT_NUM_T" & mint_loop_cnt) & vbNullString) <> "" And Val(Trim$(rstPBPB1.Item("PBP_B1A_COPAY_MCS_INT_NUM_T" & mint_loop_cnt) & "")) > 1 Then

                                        ' An interval with no positive amount adds nothing to any
                                        ' window.
                                        If Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_AMT_INT1_T" & mint_loop_cnt) & "") > 0 Then
                                            'within the first 6 days
                                            If (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT1_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT1_T" & mint_loop_cnt) & "") <= 6) Or (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") <= 6) Then
                                                ' The first interval is treated as starting on day
                                                ' 1, so its day count is just its end day, capped at
                                                ' 6. Example: days 1–5 at $300 give 5 × 300 = $1,500
                                                ' toward the 6-day total.
                                                If Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") < 6 Then
                                                    ' A first interval whose end day is empty or 0 gets
                                                    ' 0 days here. It then adds nothing to the 6-day
                                                    ' total, even when its begin day lies inside the
                                                    ' window.
                                                    maxdaySnf = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "")
                                                Else
                                                    ' An end day of 6 or more caps the count. Example:
                                                    ' days 1–20 at $400 give 6 × 400 = $2,400, which is
                                                    ' above the Medicare 6-day limit of $2,019.
                                                    maxdaySnf = 6
                                                End If
                                                ' maxdaySnf is reused as a day counter for acute
                                                ' care as well; the amount times days gives the
                                                ' interval's cost within the window.
                                                dblProductStore = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_AMT_INT1_T" & mint_loop_cnt) & "") * maxdaySnf
                                                ' Assigned rather than added, because the first
                                                ' interval opens each tier's 6-day total.
                                                lastDayAmt = dblProductStore
                                            End If
                                            'within the first 10 days
                                            If (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT1_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT1_T" & mint_loop_cnt) & "") <= 10) Or (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") <= 10) Then
                                                ' An interval counts toward the 10-day window when
                                                ' its begin or end day lies from 1 to 10. The same
                                                ' capping rule as the 6-day window applies.
                                                If Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") < 10 Then
                                                    ' Example: days 1–8 at $200 give 8 × 200 = $1,600
                                                    ' toward the 10-day total.
                                                    maxdaySnf = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "")
                                                Else
                                                    ' Example: days 1–20 at $250 give 10 × 250 = $2,500.
                                                    ' That is above the Medicare 10-day limit of $2,226
                                                    ' but within the lower limit of $2,783.
                                                    maxdaySnf = 10
                                                End If
                                                'B1A_COPAY_MCS_AMT_INT1_T1
                                                dblProductStore = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_AMT_INT1_T" & mint_loop_cnt) & "") * maxdaySnf
                                                ' The first interval opens the 10-day total held in
                                                ' lastDays. Later intervals add to it.
                                                lastDays = dblProductStore
                                            End If
                                            'within the first 60 days
                                            If (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT1_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT1_T" & mint_loop_cnt) & "") <= 60) Or (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") <= 60) Then
                                                ' Same rule for the 60-day window, whose total is
                                                ' held in inPatientCoInsSharingB.
                                                If Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") < 60 Then
                                                    ' Example: days 1–45 at $100 give 45 × 100 = $4,500
                                                    ' toward the 60-day total, just within the Medicare
                                                    ' limit of $4,816.
                                                    maxdaySnf = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "")
                                                Else
                                                    ' Example: days 1–90 at $100 give 60 × 100 = $6,000,
                                                    ' which fails the Medicare 60-day limit of $4,816.
                                                    maxdaySnf = 60
                                                End If
                                                'B1A_COPAY_MCS_AMT_INT1_T1
                                                dblProductStore = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_AMT_INT1_T" & mint_loop_cnt) & "") * maxdaySnf
                                                ' The first interval opens the 60-day total. It is
                                                ' only compared with a limit when the Medicare flag
                                                ' is set.
                                                inPatientCoInsSharingB = dblProductStore
                                            End If
                                        End If
                                        ' The second interval is counted only when its amount is
                                        ' positive. Its days are counted from its own begin day
                                        ' rather than from day 1.
                                        If Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_AMT_INT2_T" & mint_loop_cnt) & "") > 0 Then
                                            'within the first 6 days
                                            If (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") <= 6) Or (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") <= 6) Then
                                                If Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") < 6 Then
                                                    ' Second and third intervals count only their own
                                                    ' days inside the window: end minus begin plus one,
                                                    ' with the end capped at 6. Example: days 6–10 at
                                                    ' $100 give 6 - 6 + 1 = 1 day, so $100 is added to
                                                    ' the 6-day total.
                                                    maxdaySnf = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") - Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") + 1
                                                Else
                                                    ' If the interval runs past the window, only the
                                                    ' days from its begin day to the window's end count.
                                                    ' Example: days 4–20 give 6 - 4 + 1 = 3 days in the
                                                    ' 6-day window.
                                                    maxdaySnf = 6 - Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") + 1
                                                End If
                                                'B1A_COPAY_MCS_AMT_INT2_T1
                                                dblProductStore = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_AMT_INT2_T" & mint_loop_cnt) & "") * maxdaySnf
                                                ' Added to the 6-day total started by the first
                                                ' interval, so intervals 1 and 2 are combined within
                                                ' the same window.
                                                lastDayAmt = lastDayAmt + dblProductStore
                                            End If
                                            'within the first 10 days
                                            If (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") <= 10) Or (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") <= 10) Then
                                                ' The 10-day count uses the same rule as the 6-day
                                                ' count above, with 10 as the window end.
                                                If Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") < 10 Then
                                                    ' Example: days 6–8 at $100 give 8 - 6 + 1 = 3 days,
                                                    ' so $300 is added to the 10-day total.
                                                    maxdaySnf = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") - Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") + 1
                                                Else
                                                    ' Example: days 6–10 at $100 end on day 10, which is
                                                    ' not below 10, so the count is 10 - 6 + 1 = 5 days,
                                                    ' or $500. This matches the 10-day figure in the
                                                    ' example further down.
                                                    maxdaySnf = 10 - Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") + 1
                                                End If
                                                'B1A_COPAY_MCS_AMT_INT2_T1
                                                dblProductStore = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_AMT_INT2_T" & mint_loop_cnt) & "") * maxdaySnf
                                                ' An interval that begins after day 10, such as days
                                                ' 11–20, matches neither the begin test nor the end
                                                ' test above and adds nothing to this total.
                                                lastDays = lastDays + dblProductStore
                                            End If
                                            'within the first 60 days
                                            If (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") <= 60) Or (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") <= 60) Then
                                                ' The 60-day count uses the same rule, with 60 as
                                                ' the window end.
                                                If Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") < 60 Then
                                                    ' Example: days 6–30 at $100 give 30 - 6 + 1 = 25
                                                    ' days, so $2,500 is added to the 60-day total.
                                                    maxdaySnf = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") - Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") + 1
                                                Else
                                                    ' Example: days 6–90 at $100 give 60 - 6 + 1 = 55
                                                    ' days, adding $5,500. Together with days 1–5 at
                                                    ' $300, the total is $7,000, which fails the
                                                    ' Medicare limit.
                                                    maxdaySnf = 60 - Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") + 1
                                                End If
                                                'B1A_COPAY_MCS_AMT_INT2_T1
                                                dblProductStore = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_AMT_INT2_T" & mint_loop_cnt) & "") * maxdaySnf
                                                ' After the second interval, inPatientCoInsSharingB
                                                ' covers every copay day of intervals 1 and 2 up to
                                                ' day 60.
                                                inPatientCoInsSharingB = inPatientCoInsSharingB + dblProductStore
                                            End If
                                        End If
                                        ' The third interval follows the same counting as the
                                        ' second and adds to the same three totals.
                                        If Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_AMT_INT3_T" & mint_loop_cnt) & "") > 0 Then
                                            ' within the first 6 days
                                            If (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") <= 6) Or (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") <= 6) Then
                                                If Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") < 6 Then
                                                    ' Example: days 4–5 at $50 give 5 - 4 + 1 = 2 days,
                                                    ' so $100 is added to the 6-day total.
                                                    maxdaySnf = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") - Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") + 1
                                                Else
                                                    ' Example: days 5–30 give 6 - 5 + 1 = 2 days inside
                                                    ' the 6-day window.
                                                    maxdaySnf = 6 - Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") + 1
                                                End If
                                                dblProductStore = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_AMT_INT3_T" & mint_loop_cnt) & "") * maxdaySnf
                                                ' The 6-day total now holds the sum over all
                                                ' positive intervals of this tier that touch days
                                                ' 1–6.
                                                lastDayAmt = lastDayAmt + dblProductStore
                                            End If
                                            ' within the first 10 days
                                            If (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") <= 10) Or (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") <= 10) Then
                                                If Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") < 10 Then
                                                    ' Example: days 8–9 at $75 give 9 - 8 + 1 = 2 days,
                                                    ' so $150 is added to the 10-day total.
                                                    maxdaySnf = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") - Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") + 1
                                                Else
                                                    ' Example: days 8–40 give 10 - 8 + 1 = 3 days inside
                                                    ' the 10-day window.
                                                    maxdaySnf = 10 - Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") + 1
                                                End If
                                                dblProductStore = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_AMT_INT3_T" & mint_loop_cnt) & "") * maxdaySnf
                                                ' The 10-day total is complete for this tier and is
                                                ' compared below with intOutptMOOPCrit.
                                                lastDays = lastDays + dblProductStore
                                            End If
                                            ' within the first 60 days
                                            If (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") <= 60) Or (Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") <= 60) Then
                                                If Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") < 60 Then
                                                    ' Example: days 21–40 at $60 give 40 - 21 + 1 = 20
                                                    ' days, so $1,200 is added to the 60-day total.
                                                    maxdaySnf = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") - Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") + 1
                                                Else
                                                    ' Example: days 21–90 give 60 - 21 + 1 = 40 days
                                                    ' inside the 60-day window.
                                                    maxdaySnf = 60 - Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") + 1
                                                End If
                                                dblProductStore = Val(rstPBPB1.Item("PBP_B1A_COPAY_MCS_AMT_INT3_T" & mint_loop_cnt) & "") * maxdaySnf
                                                ' The 60-day total is complete for this tier and is
                                                ' compared below only under the Medicare limits.
                                                inPatientCoInsSharingB = inPatientCoInsSharingB + dblProductStore
                                            End If
                                        End If

                                        ' Example with days 1–5 at $300 and days 6–10 at $100:
                                        ' $1,600 for 6 days, $2,000 for 10 days and $2,000 for 60
                                        ' days. A total equal to the limit passes; only a larger
                                        ' one is reported.
                                        If (lastDayAmt > intActualAmt) Then
                                            ' The message shows the limit, then the tier label,
                                            ' then the computed total. For example, a tier-1 total
                                            ' of 2100 under the Medicare limits prints "$2019" and
                                            ' "$2100".
                                            sError = sError & "Inpatitent Hospital-Acute copayment cost sharing for 6 Days must be less than $" & intActualAmt & sValueName & ". Currently, the Inpatitent Hospital-Acute copayment cost sharing entered for 6 days is $" & lastDayAmt & "." & vbCrLf
                                            ' sWarn = "NO" marks the section as failing. sError
                                            ' keeps growing across all tiers of acute and
                                            ' psychiatric care, so they are reported together in
                                            ' one warning.
                                            sWarn = "NO"
                                        End If

                                        ' Example: the $2,000 10-day total from the example above
                                        ' passes both the Medicare limit of $2,226 and the lower
                                        ' limit of $2,783.
                                        If (lastDays > intOutptMOOPCrit) Then
                                            sError = sError & "Inpatitent Hospital-Acute copayment cost sharing for 10 Days must be less than $" & intOutptMOOPCrit & sValueName & ". Currently, the Inpatitent Hospital-Acute copayment cost sharing entered for 10 days is $" & lastDays & "." & vbCrLf
                                            sWarn = "NO"
                                        End If

                                        ' The 60-day total is only checked under the Medicare
                                        ' limits.
                                        If inPatientCoInsSharingB > intInptMOOPCrit And bMcareLimitAmts = True Then
                                            ' Example: days 1–60 at $90 give $5,400, above $4,816,
                                            ' so under the Medicare limits this message is added.
                                            sError = sError & "Inpatitent Hospital-Acute copayment cost sharing for 60 Days must be less than $" & intInptMOOPCrit & sValueName & ". Currently, the Inpatitent Hospital-Acute copayment cost sharing entered for 60 days is $" & inPatientCoInsSharingB & "." & vbCrLf
                                            sWarn = "NO"
                                        End If

                                    End If

                                    ' The counter advances outside the interval-count test, so the
                                    ' loop moves on even when a tier is skipped for having one
                                    ' interval or none.
                                    mint_loop_cnt = mint_loop_cnt + 1

                                Loop

                                '==========================================================================================
                                'PBPB1. PSYCHIATRIC CARE
                                '==========================================================================================
                                If Trim(rstPBPB1.Item("PBP_B1B_COST_VARY_TIER_NUM") & vbNullString) <> "" Then
                                    ' Overwrites the acute tier count, which is no longer needed
                                    ' once the acute loop has ended.
                                    B1_cost_vary_to_cnt = Val(Trim$(rstPBPB1.Item("PBP_B1B_COST_VARY_TIER_NUM") & vbNullString))
                                Else
                                    B1_cost_vary_to_cnt = 1
                                End If

                                ' A psychiatric tier count below 1 skips only the psychiatric
                                ' loop. The warning step after it still runs for any acute
                                ' messages already gathered.
                                If B1_cost_vary_to_cnt >= 1 Then
                                    ' The psychiatric loop reuses the same counter and bound
                                    ' variables as the acute loop, starting again from tier 1.
                                    intLoopMaxCnt = B1_cost_vary_to_cnt
                                    mint_loop_cnt = 1
                                    ' Psychiatric failures for every tier are appended to the same
                                    ' sError as the acute ones.
                                    Do While mint_loop_cnt <= intLoopMaxCnt
                                        If mint_loop_cnt > 1 Then
                                            sValueName = " for Tier " & mint_loop_cnt
                                        Else
                                            ' Nothing concatenates as an empty string, so tier-1
                                            ' messages read the same as they do with vbNullString.
                                            sValueName = Nothing
                                        End If

                                        If bMcareLimitAmts = True Then
                                            ' For psychiatric care, intInptMOOPCrit is the 60-day
                                            ' limit and intActualAmt the 15-day limit: $2,726 and
                                            ' $1,871 under the Medicare limits.
                                            intInptMOOPCrit = 2726
                                            intActualAmt = 1871
                                        Else
                                            If bLowerMoopAmts = True Then
                                                ' The lower limits give $3,408 and $2,339. Since the
                                                ' 60-day test needs the Medicare flag, only the
                                                ' $2,339 is ever compared on this path.
                                                intInptMOOPCrit = 3408
                                                intActualAmt = 2339
                                            End If
                                        End If

                                        ' lastDayAmt is not reset here, because in the psychiatric
                                        ' checks it only holds the current interval's amount
                                        ' before that amount is added to a total.
                                        inPatientCoInsSharingB = 0
                                        ' The 15-day and 60-day totals restart at 0 for each tier.
                                        lastDays = 0

                                        ' As for acute care, copays are only summed when more than
                                        ' one copay interval is entered.
                                        If (bMcareLimitAmts = True Or bLowerMoopAmts = True) And Trim$(rstPBPB1.Item("PBP_B1B_COPAY_MCS_INT_NUM_T" & mint_loop_cnt) & vbNullString) <> "" And Val(Trim$(rstPBPB1.Item("PBP_B1B_COPAY_MCS_INT_NUM_T" & mint_loop_cnt) & vbNullString)) > 1 Then
                                            ' The first psychiatric interval is only summed when
                                            ' its amount is positive. Appending vbNullString here
                                            ' gives the same text as appending "" elsewhere.
                                            If Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_AMT_INT1_T" & mint_loop_cnt) & vbNullString) > 0 Then
                                                'within the first 15 days
                                                If (Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT1_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT1_T" & mint_loop_cnt) & "") <= 15) Or (Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") <= 15) Then
                                                    If Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") < 15 Then
                                                        ' Example: days 1–10 at $150 give 10 × 150 = $1,500
                                                        ' toward the 15-day total.
                                                        maxdayInPt = Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "")
                                                    Else
                                                        maxdayInPt = HH_HELP_CONTEXT
                                                    End If
                                                    'editField B1B_COPAY_MCS_AMT_INT1_T1
                                                    lastDayAmt = Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_AMT_INT1_T" & mint_loop_cnt) & "") * maxdayInPt
                                                    ' The first interval sets the 15-day total; later
                                                    ' intervals add to it.
                                                    lastDays = lastDayAmt
                                                End If
                                                'within the first 60 days
                                                If (Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT1_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT1_T" & mint_loop_cnt) & "") <= 60) Or (Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") <= 60) Then
                                                    If Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") < 60 Then
                                                        ' Example: days 1–10 at $150 also give 10 days, or
                                                        ' $1,500, toward the 60-day total.
                                                        maxdayInPt = Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "")
                                                    Else
                                                        ' Example: days 1–90 at $50 give 60 × 50 = $3,000,
                                                        ' which is above the Medicare 60-day limit of
                                                        ' $2,726.
                                                        maxdayInPt = 60
                                                    End If
                                                    'editField B1B_COPAY_MCS_AMT_INT1_T1
                                                    lastDayAmt = Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_AMT_INT1_T" & mint_loop_cnt) & "") * maxdayInPt
                                                    ' The first interval sets the 60-day total; later
                                                    ' intervals add to it.
                                                    inPatientCoInsSharingB = lastDayAmt
                                                End If
                                            End If
                                            ' The second psychiatric interval counts only its own
                                            ' days, from its begin day, in each window.
                                            If Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_AMT_INT2_T" & mint_loop_cnt) & "") > 0 Then
                                                'within the first 15 days
                                                If (Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") <= 15) Or (Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") <= 15) Then
                                                    If Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") < 15 Then
                                                        ' Example: days 11–14 at $100 give 14 - 11 + 1 = 4
                                                        ' days, so $400 is added to the 15-day total.
                                                        maxdayInPt = Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") - Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") + 1
                                                    Else
                                                        ' Example: days 11–20 at $100 give 15 - 11 + 1 = 5
                                                        ' days, or $500. With days 1–10 at $150, the 15-day
                                                        ' total is $2,000: above $1,871 but within the lower
                                                        ' limit of $2,339.
                                                        maxdayInPt = 15 - Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") + 1
                                                    End If
                                                    'editField B1B_COPAY_MCS_AMT_INT2_T1
                                                    lastDayAmt = Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_AMT_INT2_T" & mint_loop_cnt) & "") * maxdayInPt
                                                    ' lastDayAmt now holds only this interval's amount,
                                                    ' which is added to the 15-day total.
                                                    lastDays = lastDays + lastDayAmt
                                                End If
                                                'within the first 60 days
                                                If (Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") <= 60) Or (Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") <= 60) Then
                                                    If Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") < 60 Then
                                                        ' Example: days 11–20 at $100 give 10 days, adding
                                                        ' $1,000. With $1,500 from days 1–10, the 60-day
                                                        ' total is $2,500, which passes $2,726.
                                                        maxdayInPt = Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") - Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") + 1
                                                    Else
                                                        ' Example: days 16–90 at $20 give 60 - 16 + 1 = 45
                                                        ' days, so $900 is added.
                                                        maxdayInPt = 60 - Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") + 1
                                                    End If
                                                    'editField B1B_COPAY_MCS_AMT_INT2_T1
                                                    lastDayAmt = Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_AMT_INT2_T" & mint_loop_cnt) & "") * maxdayInPt
                                                    inPatientCoInsSharingB = inPatientCoInsSharingB + lastDayAmt
                                                End If
                                            End If
                                            ' The third psychiatric interval follows the same
                                            ' rules and adds to the same two totals.
                                            If Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_AMT_INT3_T" & mint_loop_cnt) & "") > 0 Then
                                                'within the first 15 days
                                                If (Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") <= 15) Or (Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") <= 15) Then
                                                    If Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") < 15 Then
                                                        ' Example: days 12–14 at $40 give 14 - 12 + 1 = 3
                                                        ' days, so $120 is added to the 15-day total.
                                                        maxdayInPt = Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") - Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") + 1
                                                    Else
                                                        ' Example: days 12–30 give 15 - 12 + 1 = 4 days
                                                        ' inside the 15-day window.
                                                        maxdayInPt = 15 - Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") + 1
                                                    End If
                                                    'editField B1B_COPAY_MCS_AMT_INT3_T1
                                                    lastDayAmt = Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_AMT_INT3_T" & mint_loop_cnt) & "") * maxdayInPt
                                                    lastDays = lastDays + lastDayAmt
                                                End If
                                                'within the first 60 days
                                                If (Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") <= 60) Or (Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") >= 1 And Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") <= 60) Then
                                                    If Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") < 60 Then
                                                        ' Example: days 21–50 at $30 give 50 - 21 + 1 = 30
                                                        ' days, so $900 is added to the 60-day total.
                                                        maxdayInPt = Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") - Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") + 1
                                                    Else
                                                        ' Example: days 21–90 give 60 - 21 + 1 = 40 days
                                                        ' inside the 60-day window.
                                                        maxdayInPt = 60 - Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") + 1
                                                    End If
                                                    'editField B1B_COPAY_MCS_AMT_INT3_T1
                                                    lastDayAmt = Val(rstPBPB1.Item("PBP_B1B_COPAY_MCS_AMT_INT3_T" & mint_loop_cnt) & "") * maxdayInPt
                                                    inPatientCoInsSharingB = inPatientCoInsSharingB + lastDayAmt
                                                End If
                                            End If

                                            ' The 15-day total is compared under either set of
                                            ' limits. A total equal to the limit passes.
                                            If lastDays > intActualAmt Then
                                                sError = sError & "Inpatitent Hospital Pych copayment cost sharing for 15 Days must be less than $" & intActualAmt & sValueName & ". Currently, the Inpatitent Hospital Pych copayment cost sharing entered for 10 days is $" & lastDays & "." & vbCrLf
                                                sWarn = "NO"
                                            End If

                                            ' As for acute care, the 60-day psychiatric total is
                                            ' only checked under the Medicare limits.
                                            If inPatientCoInsSharingB > intInptMOOPCrit And bMcareLimitAmts = True Then
                                                ' Example: a 60-day total of $3,000 under the
                                                ' Medicare limits is above $2,726 and adds this
                                                ' message.
                                                sError = sError & "Inpatitent Hospital Pych copayment cost sharing for 60 Days must be less than $" & intInptMOOPCrit & sValueName & ". Currently, the Inpatitent Hospital Pych copayment cost sharing entered for 60 days is $" & inPatientCoInsSharingB & "." & vbCrLf
                                                sWarn = "NO"
                                            End If

                                        End If

                                        ' As in the acute loop, the counter advances even for
                                        ' tiers skipped by the interval-count test.
                                        mint_loop_cnt = mint_loop_cnt + 1
                                    Loop
                                End If

                                ' One warning per section, carrying every message gathered for
                                ' that section, followed by the note that the category becomes
                                ' Incomplete.
                                If sWarn = "NO" Then
                                    If sCheck = "3" Then
                                        ' Each message in sError ends with vbCrLf, so the
                                        ' Incomplete note from sMsg starts on its own line of the
                                        ' single warning.
                                        Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                                        ' The saved value "2" is the status that goes with the
                                        ' Incomplete message in sMsg.
                                        SaveSQLToDatabase("PBP", ScreensetRecordSets.Item("PBP").where, "status_b1", "2")
                                    Else
                                        Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                                    End If
                                End If

                                ' The row reference is cleared once both the acute and the
                                ' psychiatric checks have used it.
                                rstPBPB1 = Nothing
                                ' The dataset is released before the next section reuses rsPBP.
                                rsPBP.Dispose()
                            End If
                        End If
                    End If
                End If
            End If

            '****************************************************************************************************************************
            'SECTION B2. SKILLED NURSING FACILITY (SNF) CARE.
            '****************************************************************************************************************************
            If (sFromSection = "B2" Or sFromSection = "D") And sMcareType <> "1" Then
                ' B2 is gated like B1: its own status column must read "3", and the plan-level
                ' coverage value must be "1".
                sCheck = Trim$(rstList.Item("status_b2") & vbNullString)
                ' Cleared so that the B2 warning lists only SNF messages.
                sError = vbNullString
                sWarn = vbNullString
                If sStatus <> "1" Then
                    'do not validate this category
                Else
                    If sCheck = "3" Then
                        ' B2 reads every column, so the tier and interval column names built below
                        ' must exist in PBPb2.
                        sSQL = "SELECT * FROM PBPb2 WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "'"
                        ' The query result is read through its "BASE" table. With no row, B2
                        ' reports nothing and keeps its status.
                        rsPBP = Transaction.OpenRecordset(sSQL, PBPDataConn, Nothing)

                        If rsPBP.Tables("BASE").Rows.Count > 0 Then
                            ' Only the first B2 row is used.
                            rstData = rsPBP.Tables("BASE").Rows(0)
                            ' Diff criteria for diff plan types 18/19
                            If (Trim$(rstData.Item("PBP_B2_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString) Then
                                ' The B2 tier count reuses the variable that held the B1 counts. A
                                ' non-numeric value reads as 0 and skips the loop.
                                B1_cost_vary_to_cnt = Val(Trim$(rstData.Item("PBP_B2_COST_VARY_TIER_NUM") & vbNullString))
                            Else
                                B1_cost_vary_to_cnt = 1
                            End If

                            ' A tier count below 1 skips every B2 check, but the warning step
                            ' below still runs.
                            If (B1_cost_vary_to_cnt >= 1) Then
                                ' The loop bound is fixed before the loop starts, as in B1.
                                intLoopMaxCnt = B1_cost_vary_to_cnt
                                mint_loop_cnt = 1
                                ' Every tier runs the coinsurance checks and then the copay checks
                                ' below.
                                Do While mint_loop_cnt <= intLoopMaxCnt
                                    If mint_loop_cnt > 1 Then
                                        ' For example, tier 3 yields " for Tier 3", which appears
                                        ' after the window text in each SNF message.
                                        sValueName = " for Tier " & mint_loop_cnt
                                    Else
                                        sValueName = vbNullString
                                    End If

                                    ' With the Medicare limits both plan-type branches give 0. Any
                                    ' positive amount in the first 20 days then fails.
                                    If (bMcareLimitAmts = True) Then
                                        If (inPlanType = "18" Or inPlanType = "19") Then
                                            int_end_moop_amt_crit = 0
                                        Else
                                            int_end_moop_amt_crit = 0
                                        End If
                                        ' The days 21–100 limit is $188 under either set of
                                        ' limits.
                                        cLimitA1cDollar = 188
                                    ElseIf bLowerMoopAmts = True Then
                                        ' With the lower limits, plan types 18 and 19 must have $0
                                        ' in the first 20 days. Other plan types may have up to
                                        ' $20.
                                        If (inPlanType = "18" Or inPlanType = "19") Then
                                            int_end_moop_amt_crit = 0
                                        Else
                                            ' Example: a copay of $20 in the first window passes
                                            ' for these plan types, while $21 fails.
                                            int_end_moop_amt_crit = 20
                                        End If
                                        ' Both limits are reassigned on every tier, so each tier
                                        ' is checked against the same values.
                                        cLimitA1cDollar = 188

                                    End If

                                    ' Coinsurance is only checked when more than one coinsurance
                                    ' interval is entered.
                                    If (bMcareLimitAmts = True Or bLowerMoopAmts = True) And Trim$(rstData.Item("PBP_B2_COINS_MCS_INT_NUM_T" & mint_loop_cnt) & vbNullString) <> "" And _
                                        Val(Trim$(rstData.Item("PBP_B2_COINS_MCS_INT_NUM_T" & mint_loop_cnt) & vbNullString)) > 1 Then

                                        ' The coinsurance percent is applied to 518 to give a
                                        ' dollar amount that can be compared with the dollar
                                        ' limits. Example: 20% gives 0.20 × 518 = $103.60, which
                                        ' fails a first-20-days limit of 0 or 20.
                                        dblCoinsAmt = Val(rstData.Item("PBP_B2_COINS_MCS_PCT_INT1_T" & mint_loop_cnt) & "") / 100 * 518
                                        ' An interval counts toward the first window when its
                                        ' begin or end day lies from 1 to giMaxSectBCnt.
                                        If (dblCoinsAmt > int_end_moop_amt_crit And ((Val(rstData.Item("PBP_B2_COINS_MCS_BGND_INT1_T" & mint_loop_cnt) & "") >= 1 AndAlso Val(rstData.Item("PBP_B2_COINS_MCS_BGND_INT1_T" & mint_loop_cnt) & "" <= giMaxSectBCnt)) Or (Val(rstData.Item("PBP_B2_COINS_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") >= 1 AndAlso Val(rstData.Item("PBP_B2_COINS_MCS_ENDD_INT1_T" & mint_loop_cnt) & "" <= giMaxSectBCnt)))) Then
                                            ' Only an interval whose converted amount is above the
                                            ' first-window limit, and which touches that window,
                                            ' adds a message.
                                            If int_end_moop_amt_crit = 0 Then
                                                ' When the limit is 0, the message asks for exactly
                                                ' $0 instead of "less than or equal to".
                                                sError = sError & "SNF Coinsurance cost sharing must be $" & int_end_moop_amt_crit & " for the first 20 days" & sValueName & "." & vbCrLf
                                            Else
                                                sError = sError & "SNF Coinsurance cost sharing must be less than or equal to $" & int_end_moop_amt_crit & " for the first 20 days" & sValueName & "." & vbCrLf
                                            End If
                                            sWarn = "NO"
                                        End If
                                        ' The second interval goes through the same conversion and
                                        ' first-window test. Each failing interval adds its own
                                        ' line.
                                        dblCoinsAmt = Val(rstData.Item("PBP_B2_COINS_MCS_PCT_INT2_T" & mint_loop_cnt) & "") / 100 * 518
                                        ' Example: intervals of days 1–10 and 11–20, each at 10%,
                                        ' both convert to $51.80. Under a limit of 20 both fail,
                                        ' so two identical lines are added.
                                        If (dblCoinsAmt > int_end_moop_amt_crit And ((Val(rstData.Item("PBP_B2_COINS_MCS_BGND_INT2_T" & mint_loop_cnt) & "") >= 1 AndAlso Val(rstData.Item("PBP_B2_COINS_MCS_BGND_INT2_T" & mint_loop_cnt) & "" <= giMaxSectBCnt)) Or (Val(rstData.Item("PBP_B2_COINS_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") >= 1 AndAlso Val(rstData.Item("PBP_B2_COINS_MCS_ENDD_INT2_T" & mint_loop_cnt) & "" <= giMaxSectBCnt)))) Then
                                            If int_end_moop_amt_crit = 0 Then
                                                sError = sError & "SNF Coinsurance cost sharing must be $" & int_end_moop_amt_crit & " for the first 20 days" & sValueName & "." & vbCrLf
                                            Else
                                                sError = sError & "SNF Coinsurance cost sharing must be less than or equal to $" & int_end_moop_amt_crit & " for the first 20 days" & sValueName & "." & vbCrLf
                                            End If
                                            sWarn = "NO"
                                        End If

                                        ' The third interval goes through the same conversion and
                                        ' first-window test.
                                        dblCoinsAmt = Val(rstData.Item("PBP_B2_COINS_MCS_PCT_INT3_T" & mint_loop_cnt) & "") / 100 * 518
                                        If (dblCoinsAmt > int_end_moop_amt_crit And ((Val(rstData.Item("PBP_B2_COINS_MCS_BGND_INT3_T" & mint_loop_cnt) & "") >= 1 AndAlso Val(rstData.Item("PBP_B2_COINS_MCS_BGND_INT3_T" & mint_loop_cnt) <= giMaxSectBCnt)) Or (Val(rstData.Item("PBP_B2_COINS_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") >= 1 AndAlso Val(rstData.Item("PBP_B2_COINS_MCS_ENDD_INT3_T" & mint_loop_cnt) <= giMaxSectBCnt)))) Then
                                            If int_end_moop_amt_crit = 0 Then
                                                sError = sError & "SNF Coinsurance cost sharing must be $" & int_end_moop_amt_crit & " for the first 20 days" & sValueName & "." & vbCrLf
                                            Else
                                                sError = sError & "SNF Coinsurance cost sharing must be less than or equal to $" & int_end_moop_amt_crit & " for the first 20 days" & sValueName & "." & vbCrLf
                                            End If
                                            sWarn = "NO"
                                        End If

                                        ' The days 21–100 checks convert each interval's percent
                                        ' again, rather than reusing an earlier value.
                                        dblCoinsAmt = Val(rstData.Item("PBP_B2_COINS_MCS_PCT_INT1_T" & mint_loop_cnt) & "") / 100 * 518
                                        ' For days 21–100 the same conversion is compared with
                                        ' cLimitA1cDollar. Example: 36% gives $186.48 and passes,
                                        ' while 37% gives $191.66 and fails. An interval that
                                        ' spans both windows, such as days 1–100, is tested
                                        ' against both limits and can add two messages.
                                        If (dblCoinsAmt > cLimitA1cDollar And ((Val(rstData.Item("PBP_B2_COINS_MCS_BGND_INT1_T" & mint_loop_cnt) & "") > 20 AndAlso Val(rstData.Item("PBP_B2_COINS_MCS_BGND_INT1_T" & mint_loop_cnt) <= 100)) Or (Val(rstData.Item("PBP_B2_COINS_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") > 20 AndAlso Val(rstData.Item("PBP_B2_COINS_MCS_ENDD_INT1_T" & mint_loop_cnt) <= 100)))) Then
                                            ' The limit is printed from cLimitA1cDollar, so the
                                            ' message shows "$188".
                                            sError = sError & "SNF Coinsurance cost sharing must be less than or equal to $" & cLimitA1cDollar & " for days 21 - 100" & sValueName & "." & vbCrLf
                                            sWarn = "NO"
                                        End If
                                        ' The second interval goes through the same days 21–100
                                        ' test against $188.
                                        dblCoinsAmt = Val(rstData.Item("PBP_B2_COINS_MCS_PCT_INT2_T" & mint_loop_cnt) & "") / 100 * 518
                                        If (dblCoinsAmt > cLimitA1cDollar And ((Val(rstData.Item("PBP_B2_COINS_MCS_BGND_INT2_T" & mint_loop_cnt) & "") > 20 AndAlso Val(rstData.Item("PBP_B2_COINS_MCS_BGND_INT2_T" & mint_loop_cnt) <= 100)) Or (Val(rstData.Item("PBP_B2_COINS_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") > 20 AndAlso Val(rstData.Item("PBP_B2_COINS_MCS_ENDD_INT2_T" & mint_loop_cnt) <= 100)))) Then
                                            sError = sError & "SNF Coinsurance cost sharing must be less than or equal to $" & cLimitA1cDollar & " for days 21 - 100" & sValueName & "." & vbCrLf
                                            sWarn = "NO"
                                        End If
                                        ' The third interval goes through the same days 21–100
                                        ' test against $188.
                                        dblCoinsAmt = Val(rstData.Item("PBP_B2_COINS_MCS_PCT_INT3_T" & mint_loop_cnt) & "") / 100 * 518
                                        If (dblCoinsAmt > cLimitA1cDollar And ((Val(rstData.Item("PBP_B2_COINS_MCS_BGND_INT3_T" & mint_loop_cnt) & "") > 20 AndAlso Val(rstData.Item("PBP_B2_COINS_MCS_BGND_INT3_T" & mint_loop_cnt) <= 100)) Or (Val(rstData.Item("PBP_B2_COINS_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") > 20 AndAlso Val(rstData.Item("PBP_B2_COINS_MCS_ENDD_INT3_T" & mint_loop_cnt) <= 100)))) Then
                                            sError = sError & "SNF Coinsurance cost sharing must be less than or equal to $" & cLimitA1cDollar & " for days 21 - 100" & sValueName & "." & vbCrLf
                                            sWarn = "NO"
                                        End If
                                    End If


                                    ' Copays follow the same two-window rules as coinsurance and
                                    ' are gated the same way, by more than one copay interval.
                                    If (bMcareLimitAmts = True Or bLowerMoopAmts = True) And Trim$(rstData.Item("PBP_B2_COPAY_MCS_INT_NUM_T" & mint_loop_cnt) & vbNullString) <> "" And Val(Trim$(rstData.Item("PBP_B2_COPAY_MCS_INT_NUM_T" & mint_loop_cnt) & vbNullString)) > 1 Then

                                        ' Copay amounts are compared directly as dollars per day,
                                        ' with no multiplication by days, unlike the B1 totals.
                                        If (Val(rstData.Item("PBP_B2_COPAY_MCS_AMT_INT1_T" & mint_loop_cnt) & "") > int_end_moop_amt_crit And ((Val(rstData.Item("PBP_B2_COPAY_MCS_BGND_INT1_T" & mint_loop_cnt) & "") >= 1 AndAlso Val(rstData.Item("PBP_B2_COPAY_MCS_BGND_INT1_T" & mint_loop_cnt) <= giMaxSectBCnt)) Or (Val(rstData.Item("PBP_B2_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") >= 1 AndAlso Val(rstData.Item("PBP_B2_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) <= giMaxSectBCnt)))) Then
                                            ' Example: a $25 copay on days 1–20 fails under the
                                            ' lower limits for plan types other than 18 and 19,
                                            ' and fails for every plan type when the limit is 0.
                                            If int_end_moop_amt_crit = 0 Then
                                                sError = sError & "SNF Copayment cost sharing must be $" & int_end_moop_amt_crit & " for the first 20 days" & sValueName & "." & vbCrLf
                                            Else
                                                sError = sError & "SNF Copayment cost sharing must be less than or equal to $" & int_end_moop_amt_crit & " for the first 20 days" & sValueName & "." & vbCrLf
                                            End If
                                            sWarn = "NO"
                                        End If
                                        ' The second copay interval gets the same first-window
                                        ' test.
                                        If (Val(rstData.Item("PBP_B2_COPAY_MCS_AMT_INT2_T" & mint_loop_cnt) & "") > int_end_moop_amt_crit And ((Val(rstData.Item("PBP_B2_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") >= 1 AndAlso Val(rstData.Item("PBP_B2_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) <= giMaxSectBCnt)) Or (Val(rstData.Item("PBP_B2_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") >= 1 AndAlso Val(rstData.Item("PBP_B2_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) <= giMaxSectBCnt)))) Then
                                            If int_end_moop_amt_crit = 0 Then
                                                sError = sError & "SNF Copayment cost sharing must be $" & int_end_moop_amt_crit & " for the first 20 days" & sValueName & "." & vbCrLf
                                            Else
                                                sError = sError & "SNF Copayment cost sharing must be less than or equal to $" & int_end_moop_amt_crit & " for the first 20 days" & sValueName & "." & vbCrLf
                                            End If
                                            sWarn = "NO"
                                        End If
                                        ' The third copay interval gets the same first-window
                                        ' test.
                                        If (Val(rstData.Item("PBP_B2_COPAY_MCS_AMT_INT3_T" & mint_loop_cnt) & "") > int_end_moop_amt_crit And ((Val(rstData.Item("PBP_B2_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") >= 1 AndAlso Val(rstData.Item("PBP_B2_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) <= giMaxSectBCnt)) Or (Val(rstData.Item("PBP_B2_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") >= 1 AndAlso Val(rstData.Item("PBP_B2_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) <= giMaxSectBCnt)))) Then
                                            If int_end_moop_amt_crit = 0 Then
                                                sError = sError & "SNF Copayment cost sharing must be $" & int_end_moop_amt_crit & " for the first 20 days" & sValueName & "." & vbCrLf
                                            Else
                                                sError = sError & "SNF Copayment cost sharing must be less than or equal to $" & int_end_moop_amt_crit & " for the first 20 days" & sValueName & "." & vbCrLf
                                            End If
                                            sWarn = "NO"
                                        End If
                                        ' Example: a $190 daily copay on days 21–100 is above $188
                                        ' and fails, while exactly $188 passes.
                                        If (Val(rstData.Item("PBP_B2_COPAY_MCS_AMT_INT1_T" & mint_loop_cnt) & "") > cLimitA1cDollar And ((Val(rstData.Item("PBP_B2_COPAY_MCS_BGND_INT1_T" & mint_loop_cnt) & "") > 20 AndAlso Val(rstData.Item("PBP_B2_COPAY_MCS_BGND_INT1_T" & mint_loop_cnt) <= 100)) Or (Val(rstData.Item("PBP_B2_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) & "") > 20 AndAlso Val(rstData.Item("PBP_B2_COPAY_MCS_ENDD_INT1_T" & mint_loop_cnt) <= 100)))) Then
                                            sError = sError & "SNF Copayment cost sharing must be less than or equal to $" & cLimitA1cDollar & " for days 21 - 100" & sValueName & "." & vbCrLf
                                            sWarn = "NO"
                                        End If
                                        ' The second copay interval gets the same days 21–100
                                        ' test.
                                        If (Val(rstData.Item("PBP_B2_COPAY_MCS_AMT_INT2_T" & mint_loop_cnt) & "") > cLimitA1cDollar And ((Val(rstData.Item("PBP_B2_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) & "") > 20 AndAlso Val(rstData.Item("PBP_B2_COPAY_MCS_BGND_INT2_T" & mint_loop_cnt) <= 100)) Or (Val(rstData.Item("PBP_B2_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) & "") > 20 AndAlso Val(rstData.Item("PBP_B2_COPAY_MCS_ENDD_INT2_T" & mint_loop_cnt) <= 100)))) Then
                                            sError = sError & "SNF Copayment cost sharing must be less than or equal to $" & cLimitA1cDollar & " for days 21 - 100" & sValueName & "." & vbCrLf
                                            sWarn = "NO"
                                        End If
                                        ' The third copay interval gets the same days 21–100 test.
                                        If (Val(rstData.Item("PBP_B2_COPAY_MCS_AMT_INT3_T" & mint_loop_cnt) & "") > cLimitA1cDollar And ((Val(rstData.Item("PBP_B2_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) & "") > 20 AndAlso Val(rstData.Item("PBP_B2_COPAY_MCS_BGND_INT3_T" & mint_loop_cnt) <= 100)) Or (Val(rstData.Item("PBP_B2_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) & "") > 20 AndAlso Val(rstData.Item("PBP_B2_COPAY_MCS_ENDD_INT3_T" & mint_loop_cnt) <= 100)))) Then
                                            sError = sError & "SNF Copayment cost sharing must be less than or equal to $" & cLimitA1cDollar & " for days 21 - 100" & sValueName & "." & vbCrLf
                                            sWarn = "NO"
                                        End If
                                    End If
                                    ' Each tier runs every check above. Messages from all tiers
                                    ' gather in sError, with the tier label added from tier 2 on.
                                    mint_loop_cnt = mint_loop_cnt + 1
                                Loop

                            End If


                            ' B2 raises one warning covering all tiers and both cost-sharing types
                            ' together.
                            If sWarn = "NO" Then
                                If sCheck = "3" Then
                                    Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                                    ' Writes "2" to status_b2 through the screen set's where
                                    ' clause, the same way each section records a failure.
                                    SaveSQLToDatabase("PBP", ScreensetRecordSets.Item("PBP").where, "status_b2", "2")
                                Else
                                    Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                                End If
                            End If
                            ' The row reference and dataset are released only when a B2 row was
                            ' found, inside the row-count test.
                            rstData = Nothing
                            rsPBP.Dispose()
                        End If
                    End If
                End If
            End If

            '****************************************************************************************************************************
            'SECTION B3. CARDIAC AND PULMONARY REHABILITATION SERVICES.
            '****************************************************************************************************************************
            If (sFromSection = "B3" Or sFromSection = "D") And sMcareType <> "1" Then
                sCheck = Trim$(rstList.Item("status_b3") & vbNullString)
                ' Reset so the B3 warning reflects only the rehabilitation checks below.
                sWarn = vbNullString
                sError = vbNullString
                ' From B3 on, only the section status is tested, not the plan-level coverage
                ' value.
                If sCheck = "3" Then
                    ' The whole PBPB3 row is read, so the column names used below must exist in
                    ' it.
                    sSQL = "SELECT * FROM PBPB3 WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "'"
                    rsPBP = Transaction.OpenRecordset(sSQL, PBPDataConn, Nothing)
                    ' With no B3 row nothing is reported, but the dataset is still disposed after
                    ' this block.
                    If rsPBP.Tables("BASE").Rows.Count > 0 Then
                        rstData = rsPBP.Tables("BASE").Rows(0)
                        If bMcareLimitAmts = True Or bLowerMoopAmts = True Then
                            ' Only copays are checked in B3, and only when the copay indicator is
                            ' "1".
                            If Trim$(rstData.Item("PBP_B3_COPAY_YN") & vbNullString) = "1" Then
                                ' The minimum or the maximum copay alone above the limit is enough
                                ' to fail. An amount equal to the limit passes.
                                If Val(Trim$(rstData.Item("PBP_B3_COPAY_AMT_MC_MIN_CRS") & vbNullString)) > 50 Or Val(Trim$(rstData.Item("PBP_B3_COPAY_AMT_MC_MAX_CRS") & vbNullString)) > 50 Then
                                    ' Example: a minimum of $40 with a maximum of $55 fails,
                                    ' because the maximum alone is above $50.
                                    sError = sError & "Cardiac Rehabilitation Services copay cost sharing must be less than or equal to $" & 50 & vbCrLf
                                    sWarn = "NO"
                                End If
                                ' Intensive cardiac rehabilitation has its own limit of $100,
                                ' separate from the $50 for standard cardiac rehabilitation.
                                If Val(Trim$(rstData.Item("PBP_B3_COPAY_AMT_MC_MIN_ICRS") & vbNullString)) > 100 Or Val(Trim$(rstData.Item("PBP_B3_COPAY_AMT_MC_MAX_ICRS") & vbNullString)) > 100 Then
                                    sError = sError & "Intensive Cardiac Rehabilitation Services copay cost sharing must be less than or equal to $" & 100 & vbCrLf
                                    sWarn = "NO"
                                End If
                                ' Pulmonary rehabilitation allows up to $30 for both its minimum
                                ' and maximum copay.
                                If Val(Trim$(rstData.Item("PBP_B3_COPAY_AMT_MC_MIN_PRS") & vbNullString)) > 30 Or Val(Trim$(rstData.Item("PBP_B3_COPAY_AMT_MC_MAX_PRS") & vbNullString)) > 30 Then
                                    sError = sError & "Pulmonary Rehabilitation Services copay cost sharing must be less than or equal to $" & 30 & vbCrLf
                                    sWarn = "NO"
                                End If
                                ' Supervised exercise therapy has the same $30 limit on its
                                ' minimum and maximum.
                                If Val(Trim$(rstData.Item("PBP_B3_COPAY_AMT_MC_MIN_SETPAD") & vbNullString)) > 30 Or Val(Trim$(rstData.Item("PBP_B3_COPAY_AMT_MC_MAX_SETPAD") & vbNullString)) > 30 Then
                                    sError = sError & "Supervised Exercise Therapy (SET) for Symptomatic Peripheral Artery Disease (PAD) Services copay cost sharing must be less than or equal to $" & 30 & vbCrLf
                                    sWarn = "NO"
                                End If
                            End If
                        End If

                        ' A failure in any one of the four B3 checks gives one warning that lists
                        ' every failing item.
                        If sWarn = "NO" Then
                            If sCheck = "3" Then
                                Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                                SaveSQLToDatabase("PBP", ScreensetRecordSets.Item("PBP").where, "status_b3", "2")
                            Else
                                Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                            End If
                        End If
                    End If
                    ' Runs whether or not a row was found, since the query was opened in either
                    ' case.
                    rstData = Nothing
                    rsPBP.Dispose()
                End If
            End If

            '****************************************************************************************************************************
            'SECTION B4. EMERGENCY AND URGENTLY NEEDED CARE.
            '****************************************************************************************************************************
            If (sFromSection = "B4" Or sFromSection = "D") And sMcareType <> "1" Then
                sCheck = Trim$(rstList.Item("status_b4") & vbNullString)
                ' Reset so the B4 warning carries only emergency and urgent care messages.
                sWarn = vbNullString
                sError = vbNullString
                If sCheck = "3" Then
                    ' The whole PBPB4 row is read and handed to the B4A and B4B checks.
                    sSQL = "SELECT * FROM PBPB4 WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "'"
                    rsPBP = Transaction.OpenRecordset(sSQL, PBPDataConn, Nothing)
                    If rsPBP.Tables("BASE").Rows.Count > 0 Then
                        rstData = rsPBP.Tables("BASE").Rows(0)
                        If bMcareLimitAmts = True Or bLowerMoopAmts = True Then
                            ' B4A is checked when either its copay or its coinsurance indicator is
                            ' "1". Both paths use the same copay cap.
                            If Trim$(rstData.Item("PBP_B4A_COPAY_YN") & vbNullString) = "1" Or Trim$(rstData.Item("PBP_B4A_COINS_YN") & vbNullString) = "1" Then
                                ' A new checker is created each time B4 is validated. It appends
                                ' any messages to sError.
                                obj_clsB4A = New clsB4a()
                                ' The lower limits are tested first, so they decide the $120 cap
                                ' when both flags are set. The Medicare limits give $90.
                                If bLowerMoopAmts = True Then
                                    intB4A_copay_max_allowed = 120
                                ElseIf bMcareLimitAmts = True Then
                                    intB4A_copay_max_allowed = 90
                                End If
                                ' sError is saved before the per-visit field check. The general
                                ' copay check then runs only if the field check added no message,
                                ' so at most one of the two reports a B4A problem.
                                sErrMsg = sError
                                ' CInt is exact here because the cap only ever holds 120 or 90.
                                obj_clsB4A.ValidateLimitCopayByField("PBP_B4A_MAX_VISIT", CInt(intB4A_copay_max_allowed), rstData, sError, Nothing)
                                If sErrMsg = sError Then
                                    ' Runs only when the per-visit field check left sError
                                    ' unchanged.
                                    obj_clsB4A.ValidateLimitCopay(CInt(intB4A_copay_max_allowed), rstData, sError, Nothing)
                                End If
                            End If
                            ' Urgently needed care is checked only when its copay indicator is
                            ' "1".
                            If Trim$(rstData.Item("PBP_B4B_COPAY_YN") & vbNullString) = "1" Then
                                ' A new B4B checker gets the same row and appends to the same
                                ' sError as B4A.
                                obj_clsB4B = New clsB4b()
                                ' The urgently needed care copay limit is $65 under either set of
                                ' limits.
                                obj_clsB4B.ValidateLimitCopay(65, rstData, sError, Nothing)
                            End If
                            ' sError was cleared at the start of this section, so any text in it
                            ' now came from the class checks above.
                            If sError <> vbNullString Then
                                ' One flag covers both B4A and B4B, so a failure in either gives
                                ' one B4 warning.
                                sWarn = "NO"
                            End If
                        End If

                        If sWarn = "NO" Then
                            If sCheck = "3" Then
                                Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                                SaveSQLToDatabase("PBP", ScreensetRecordSets.Item("PBP").where, "status_b4", "2")
                            Else
                                Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                            End If
                        End If
                    End If
                    ' Like B3, the release runs whether or not a B4 row was found.
                    rstData = Nothing
                    rsPBP.Dispose()
                End If
            End If

            '****************************************************************************************************************************
            'SECTION B5. PARTIAL HOSPITALIZATION.
            '****************************************************************************************************************************
            If (sFromSection = "B5" Or sFromSection = "D") And sMcareType <> "1" Then
                sCheck = Trim$(rstList.Item("status_b5") & vbNullString)
                ' Reset so the B5 warning reflects only partial hospitalization.
                sWarn = vbNullString
                sError = vbNullString
                If sCheck = "3" Then
                    ' The whole PBPB5 row is read for the copay check.
                    sSQL = "SELECT * FROM PBPB5 WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "'"
                    rsPBP = Transaction.OpenRecordset(sSQL, PBPDataConn, Nothing)
                    If rsPBP.Tables("BASE").Rows.Count > 0 Then
                        rstData = rsPBP.Tables("BASE").Rows(0)
                        If bMcareLimitAmts = True Or bLowerMoopAmts = True Then
                            ' Partial hospitalization is only checked when a copay is entered,
                            ' against a $55 limit.
                            If Trim$(rstData.Item("PBP_B5_COPAY_YN") & vbNullString) = "1" Then
                                ' The checker is created only when a copay is entered. It appends
                                ' any messages to sError.
                                obj_clsB05 = New clsB05()
                                ' The $55 cap is the same under either set of limits.
                                obj_clsB05.ValidateLimitCopay(55, rstData, sError, Nothing)
                                ' sError was cleared at the start of B5, so any text in it now
                                ' came from the check above.
                                If sError <> vbNullString Then
                                    sWarn = "NO"
                                End If
                            End If
                        End If

                        If sWarn = "NO" Then
                            If sCheck = "3" Then
                                Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                                SaveSQLToDatabase("PBP", ScreensetRecordSets.Item("PBP").where, "status_b5", "2")
                            Else
                                Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                            End If
                        End If
                    End If
                    ' The release runs whether or not a B5 row was found.
                    rstData = Nothing
                    rsPBP.Dispose()
                End If
            End If

            '****************************************************************************************************************************
            'SECTION B6. HOME HEALTH SERVICES.
            '****************************************************************************************************************************
            If (sFromSection = "B6" Or sFromSection = "D") And sMcareType <> "1" Then
                sCheck = Trim$(rstList.Item("status_b6") & vbNullString)
                ' Reset so the B6 warning reflects only home health checks.
                sWarn = vbNullString
                sError = vbNullString
                If sCheck = "3" Then
                    ' The whole PBPB6 row is read for the coinsurance and copay checks.
                    sSQL = "SELECT * FROM PBPB6 WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "'"
                    rsPBP = Transaction.OpenRecordset(sSQL, PBPDataConn, Nothing)
                    If rsPBP.Tables("BASE").Rows.Count > 0 Then
                        rstData = rsPBP.Tables("BASE").Rows(0)
                        ' The class is created before the flags are tested, but it is only used
                        ' when one of them is set.
                        obj_clsB06 = New clsB06(False)
                        ' Under the Medicare limits, both coinsurance and copay are checked
                        ' against 0.
                        If bMcareLimitAmts = True Then
                            ' Each B6 check runs only when its own indicator is "1".
                            If Trim$(rstData.Item("PBP_B6_COINS_YN") & vbNullString) = "1" Then
                                obj_clsB06.ValidateLimitCoins(0, rstData, sError, Nothing)
                            End If
                            If Trim$(rstData.Item("PBP_B6_COPAY_YN") & vbNullString) = "1" Then
                                obj_clsB06.ValidateLimitCopay(0, rstData, sError, Nothing)
                            End If
                        ElseIf bLowerMoopAmts = True Then
                            If Trim$(rstData.Item("PBP_B6_COINS_YN") & vbNullString) = "1" Then
                                ' Under the lower limits, coinsurance is checked against
                                ' giMaxSectBCnt and copay against $35.
                                obj_clsB06.ValidateLimitCoins(giMaxSectBCnt, rstData, sError, Nothing)
                            End If
                            If Trim$(rstData.Item("PBP_B6_COPAY_YN") & vbNullString) = "1" Then
                                ' The $35 copay limit applies only on the lower-limit path.
                                obj_clsB06.ValidateLimitCopay(35, rstData, sError, Nothing)
                            End If
                        End If
                        ' This test sits outside the flag branches, so a message from either
                        ' branch marks the section as failing.
                        If sError <> vbNullString Then
                            ' Messages from the coinsurance and copay checks end up in one
                            ' warning.
                            sWarn = "NO"
                        End If

                        If sWarn = "NO" Then
                            If sCheck = "3" Then
                                Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                                SaveSQLToDatabase("PBP", ScreensetRecordSets.Item("PBP").where, "status_b6", "2")
                            Else
                                Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                            End If
                        End If
                    End If
                    ' The release runs whether or not a B6 row was found.
                    rstData = Nothing
                    rsPBP.Dispose()
                End If
            End If

            '****************************************************************************************************************************
            'SECTION B7. HEALTH CARE PROFESSIONAL SERVICES.
            '****************************************************************************************************************************
            If (sFromSection = "B7" Or sFromSection = "D") And sMcareType <> "1" Then
                sCheck = Trim$(rstList.Item("status_b7") & vbNullString)
                ' Reset so the B7 warning lists only health care professional services messages.
                sWarn = vbNullString
                sError = vbNullString
                If sCheck = "3" Then
                    ' The whole PBPB7 row is read and shared by every B7 category check.
                    sSQL = "SELECT * FROM PBPB7 WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "'"
                    rsPBP = Transaction.OpenRecordset(sSQL, PBPDataConn, Nothing)
                    If rsPBP.Tables("BASE").Rows.Count > 0 Then
                        rstData = rsPBP.Tables("BASE").Rows(0)
                        If bMcareLimitAmts = True Or bLowerMoopAmts = True Then
                            ' A new clsB07 is built for each category code. Where a category has
                            ' two sub-categories, the same object checks both by passing each
                            ' sub-category ID.
                            obj_clsB7 = New clsB07(basCategoryLookup.c.B7a, False)
                            ' B7a is checked with a $35 copay limit and no sub-category ID. The
                            ' same limit applies under either set of limits.
                            obj_clsB7.ValidateLimitCopay(35, rstData, sError, Nothing)
                            obj_clsB7 = New clsB07(basCategoryLookup.c.B7b, False)
                            ' Passing a category ID narrows the check to that sub-category;
                            ' Nothing passes no ID.
                            obj_clsB7.ValidateLimitCopay(giMaxSectBCnt, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B7b))
                            ' B7c is checked with a $40 copay limit.
                            obj_clsB7 = New clsB07(basCategoryLookup.c.B7c, False)
                            obj_clsB7.ValidateLimitCopay(40, rstData, sError, Nothing)
                            ' B7d is checked with a $50 copay limit.
                            obj_clsB7 = New clsB07(basCategoryLookup.c.B7d, False)
                            obj_clsB7.ValidateLimitCopay(50, rstData, sError, Nothing)
                            obj_clsB7 = New clsB07(basCategoryLookup.c.B7e, False)
                            ' B7e's two sub-categories, B7e1 and B7e2, are checked separately with
                            ' the same $40 limit, so each can add its own message.
                            obj_clsB7.ValidateLimitCopay(40, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B7e1))
                            obj_clsB7.ValidateLimitCopay(40, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B7e2))
                            ' B7h's two sub-categories are checked the same way, each against $40.
                            obj_clsB7 = New clsB07(basCategoryLookup.c.B7h, False)
                            obj_clsB7.ValidateLimitCopay(40, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B7h1))
                            obj_clsB7.ValidateLimitCopay(40, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B7h2))
                            ' B7i is checked against $40 with no sub-category ID.
                            obj_clsB7 = New clsB07(basCategoryLookup.c.B7i, False)
                            obj_clsB7.ValidateLimitCopay(40, rstData, sError, Nothing)
                            ' Any message from the seven category checks marks B7 as failing.
                            If sError <> vbNullString Then
                                sWarn = "NO"
                            End If
                        End If
                    End If

                    ' This test is outside the row check. When no B7 row exists, sWarn is still
                    ' empty and nothing is reported.
                    If sWarn = "NO" Then
                        ' As in B1, the "3" test here repeats the section gate above.
                        If sCheck = "3" Then
                            Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                            SaveSQLToDatabase("PBP", ScreensetRecordSets.Item("PBP").where, "status_b7", "2")
                        Else
                            Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                        End If
                    End If
                    ' The release runs whether or not a B7 row was found.
                    rstData = Nothing
                    rsPBP.Dispose()
                End If
            End If

            '****************************************************************************************************************************
            'SECTION B8. OUTPATIENT DIAGNOSTIC PROCEDURES, TESTS, LAB AND RADIOLOGY SERVICES.
            '****************************************************************************************************************************
            If (sFromSection = "B8" Or sFromSection = "D") And sMcareType <> "1" Then
                sCheck = Trim$(rstList.Item("status_b8") & vbNullString)
                ' Reset so the B8 warning lists only B8 messages.
                sWarn = vbNullString
                sError = vbNullString
                If sCheck = "3" Then
                    ' The whole PBPB8 row is read for the B8b checks.
                    sSQL = "SELECT * FROM PBPB8 WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "'"
                    rsPBP = Transaction.OpenRecordset(sSQL, PBPDataConn, Nothing)
                    If rsPBP.Tables("BASE").Rows.Count > 0 Then
                        rstData = rsPBP.Tables("BASE").Rows(0)
                        If bMcareLimitAmts = True Or bLowerMoopAmts = True Then
                            ' Only sub-category B8b2 is checked, for coinsurance and for a $60
                            ' copay.
                            obj_clsB08 = New clsB08(basCategoryLookup.c.B8b)
                            ' The B8b2 coinsurance limit is giMaxSectBCnt.
                            obj_clsB08.ValidateLimitCoins(giMaxSectBCnt, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B8b2))
                            ' The copay check for the same sub-category adds to the same sError as
                            ' the coinsurance check.
                            obj_clsB08.ValidateLimitCopay(60, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B8b2))
                            ' Either check failing gives one B8 warning.
                            If sError <> vbNullString Then
                                sWarn = "NO"
                            End If
                        End If

                        If sWarn = "NO" Then
                            If sCheck = "3" Then
                                Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                                SaveSQLToDatabase("PBP", ScreensetRecordSets.Item("PBP").where, "status_b8", "2")
                            Else
                                Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                            End If
                        End If
                    End If
                    ' The release runs whether or not a B8 row was found.
                    rstData = Nothing
                    rsPBP.Dispose()
                End If
            End If

            '****************************************************************************************************************************
            'SECTION B11. DURABLE MEDICAL EQUIPMENT, PROSTHETICS AND SUPPLIES.
            '****************************************************************************************************************************
            If (sFromSection = "B11" Or sFromSection = "D") And sMcareType <> "1" Then
                sCheck = Trim$(rstList.Item("status_b11") & vbNullString)
                ' Reset so the B11 warning lists only equipment and supplies messages.
                sWarn = vbNullString
                sError = vbNullString
                ' B11 is only checked under the Medicare limits. Plans on the lower limits skip
                ' it, and no B11 data is read for them.
                If bMcareLimitAmts = True And sCheck = "3" Then
                    ' The query runs only on the Medicare-limit path with a status of "3".
                    sSQL = "SELECT * FROM PBPB11 WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "'"
                    rsPBP = Transaction.OpenRecordset(sSQL, PBPDataConn, Nothing)
                    If rsPBP.Tables("BASE").Rows.Count > 0 Then
                        rstData = rsPBP.Tables("BASE").Rows(0)
                        ' B11a coinsurance is checked with no sub-category ID.
                        obj_clsB11 = New clsB11(basCategoryLookup.c.B11a, False)
                        obj_clsB11.ValidateLimitCoins(giMaxSectBCnt, rstData, sError, Nothing)
                        ' B11b's two sub-categories are checked one after the other with the same
                        ' object, each against giMaxSectBCnt.
                        obj_clsB11 = New clsB11(basCategoryLookup.c.B11b, False)
                        obj_clsB11.ValidateLimitCoins(giMaxSectBCnt, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B11b1))
                        obj_clsB11.ValidateLimitCoins(giMaxSectBCnt, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B11b2))
                        ' B11c gets a coinsurance check and a copay check for each of its
                        ' sub-categories.
                        obj_clsB11 = New clsB11(basCategoryLookup.c.B11c, False)
                        obj_clsB11.ValidateLimitCoins(giMaxSectBCnt, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B11c1))
                        ' Each B11c sub-category gets a coinsurance check and a $10 copay check.
                        obj_clsB11.ValidateLimitCopay(10, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B11c1))
                        obj_clsB11.ValidateLimitCoins(giMaxSectBCnt, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B11c2))
                        obj_clsB11.ValidateLimitCopay(10, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B11c2))

                        ' B11 uses sError directly instead of sWarn to decide whether to warn.
                        If sError <> vbNullString Then
                            ' As in B1, the "3" test here repeats the gate above.
                            If sCheck = "3" Then
                                Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                                SaveSQLToDatabase("PBP", ScreensetRecordSets.Item("PBP").where, "status_b11", "2")
                            Else
                                Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                            End If
                        End If
                    End If
                    ' Inside the Medicare-and-status test, so the dataset is released only when it
                    ' was opened.
                    rstData = Nothing
                    rsPBP.Dispose()
                End If
            End If

            '****************************************************************************************************************************
            'SECTION B12. DIALYSIS SERVICES.
            '****************************************************************************************************************************
            If (sFromSection = "B12" Or sFromSection = "D") And sMcareType <> "1" Then
                sCheck = Trim$(rstList.Item("status_b12") & vbNullString)
                ' Reset so the B12 warning lists only dialysis messages.
                sWarn = vbNullString
                sError = vbNullString
                If sCheck = "3" Then
                    ' The whole PBPB12 row is read for the dialysis checks.
                    sSQL = "SELECT * FROM PBPB12 WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "'"
                    rsPBP = Transaction.OpenRecordset(sSQL, PBPDataConn, Nothing)
                    If rsPBP.Tables("BASE").Rows.Count > 0 Then
                        rstData = rsPBP.Tables("BASE").Rows(0)
                        If bMcareLimitAmts = True Or bLowerMoopAmts = True Then
                            ' The same dialysis limits apply under either set of limits.
                            obj_clsB12 = New clsB12()
                            ' Dialysis coinsurance uses giMaxSectBCnt as its limit; the copay
                            ' limit is $30.
                            obj_clsB12.ValidateLimitCoins(giMaxSectBCnt, rstData, sError, Nothing)
                            obj_clsB12.ValidateLimitCopay(30, rstData, sError, Nothing)
                            ' Either dialysis check failing gives one B12 warning.
                            If sError <> vbNullString Then
                                sWarn = "NO"
                            End If
                        End If
                    End If

                    ' This test sits outside the row check, as in B7. When no row was found, sWarn
                    ' is still empty and nothing is reported.
                    If sWarn = "NO" Then
                        If sCheck = "3" Then
                            Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                            SaveSQLToDatabase("PBP", ScreensetRecordSets.Item("PBP").where, "status_b12", "2")
                        Else
                            Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                        End If
                    End If
                    ' The release runs whether or not a B12 row was found.
                    rstData = Nothing
                    rsPBP.Dispose()
                End If
            End If

            '****************************************************************************************************************************
            'SECTION B15. MEDICARE PART B PRESCRIPTION DRUGS.
            '****************************************************************************************************************************
            If (sFromSection = "B15" Or sFromSection = "D") And sMcareType <> "1" Then
                sCheck = Trim$(rstList.Item("status_b15") & vbNullString)
                ' Reset so the B15 warning lists only Part B drug messages.
                sWarn = vbNullString
                sError = vbNullString
                If sCheck = "3" Then
                    ' The whole PBPB15 row is read and shared by the four sub-category checks.
                    sSQL = "SELECT * FROM PBPB15 WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "'"
                    rsPBP = Transaction.OpenRecordset(sSQL, PBPDataConn, Nothing)
                    If rsPBP.Tables("BASE").Rows.Count > 0 Then
                        rstData = rsPBP.Tables("BASE").Rows(0)
                        If bMcareLimitAmts = True Or bLowerMoopAmts = True Then
                            ' A single checker serves both B15 sub-categories, each selected by
                            ' its own category ID.
                            obj_clsB15 = New clsB15()
                            ' The two B15 sub-categories have different copay limits, $75 and $50,
                            ' and share the coinsurance limit.
                            obj_clsB15.ValidateLimitCoins(giMaxSectBCnt, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B15_1))
                            ' The first sub-category's copay limit is $75.
                            obj_clsB15.ValidateLimitCopay(75, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B15_1))
                            obj_clsB15.ValidateLimitCoins(giMaxSectBCnt, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B15_2))
                            ' The second sub-category's copay limit is $50.
                            obj_clsB15.ValidateLimitCopay(50, rstData, sError, basCategoryLookup.ID(basCategoryLookup.c.B15_2))
                            ' Any of the four B15 checks failing gives one B15 warning.
                            If sError <> vbNullString Then
                                sWarn = "NO"
                            End If
                        End If

                        If sWarn = "NO" Then
                            If sCheck = "3" Then
                                Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                                SaveSQLToDatabase("PBP", ScreensetRecordSets.Item("PBP").where, "status_b15", "2")
                            Else
                                Fill_Warn_Array(locvars, Nothing, sError & sMsg, "WARNING", ErrorCollection, Nothing)
                            End If
                        End If
                    End If
                    ' The release runs whether or not a B15 row was found.
                    rstData = Nothing
                    rsPBP.Dispose()
                End If
            End If
        End If

        ' Exit Sub keeps a normal run from falling into the error handler.
        Exit Sub

' Reached from any runtime error raised after the On Error statement at the top, whichever section
' was running.
ErrorHandler:
        ' With ShowErrors on, the message is shown and the sub ends there, so later sections are
        ' not checked. Any status already saved stays saved.
        If basMain.ShowErrors Then
            ' The message names this sub through PROC and adds the error text from Err.Description
            ' on separate lines.
            Share.MsgBox("An error occurred in " & PROC & ".  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
        Else
            ' With ShowErrors off, Resume Next goes on from the statement after the failing one,
            ' so checks can continue with values left from before the error.
            Resume Next
        End If

    End Sub


End Module
