' Validates the inpatient hospital section of a plan benefit form, covering acute care (B1A) and
' psychiatric care (B1B). Each failed rule goes to Fill_Warn_Array with a field name, a message
' and a message type, together with the caller's locvars and ErrorCollection. ValidateB1 first
' reads plan-level flags from the first row of the PBP screenset table and runs the shared
' description, VBID and optional-benefit checks. It then branches on the benefit coverage code:
' "1" runs the tiered full-benefit rules and "2" runs the untiered Part B only rules. Field values
' come from GetValidateValue, and interval day ranges are gathered by Fill_Interval_Collection and
' checked by Validate_Interval_BegEnd_Fields. The module-level locNote_FieldName and MCargs are
' overwritten section by section, so the order of the sections decides which field and wording
' each message gets.
Partial Module basPBPValidate

    ''' <summary>
    ''' Runs every B1 rule in a fixed order and returns nothing; its only output is what
    ''' Fill_Warn_Array records. Only an empty or Nothing locstepup runs the benefit description
    ''' checks, and every other rule runs regardless. Tier loops read their own tier-count field
    ''' each time and default to one tier when it is blank, so untiered benefits are still checked
    ''' through their _T1 fields. A runtime error at any step jumps to the handler at the end, which
    ''' skips the remaining rules but keeps messages already added.
    ''' </summary>
    Private Sub ValidateB1(ByRef locvars As Collection, ByRef ErrorCollection As Collection, ByVal locstepup As String)

        ' This Sub validates the form Section and checks the values and required state of the benefit  Benefits may be tiered (Max 3 tiers)

        '******************************************************************
        'LOCAL VARIABLES
        '******************************************************************
        Dim i As Integer
        ' Holds the single plan-level data row only long enough to copy out the five flags; it is
        ' released right after.
        Dim y As DataRow
        ' Scratch collection for begin/end interval fields, rebuilt with New Collection for each
        ' interval group and set to Nothing after each use, at the normal exit and in the error
        ' handler.
        Dim tempcoll As Collection
        ' Coverage code from GetBenefitCoverage. "1" selects the two full-benefit blocks (acute,
        ' then psych) and "2" selects the two Part B only blocks; for any other value neither set
        ' of blocks runs, and only the shared checks near the top apply.
        Dim BenefitPlanType As String
        ' Plan type code matched against fixed lists of two-character codes to decide copayflag
        ' and whether ValidateBD3/ValidateBD6 or ValidateBD5 run.
        Dim BidPlanTypeOption As String
        ' SpecialNeedsFlag, DSNPzerodollar and SNPPct are only used together. When all three are
        ' "1", tiering the Medicare-covered cost sharing is rejected, for both acute and psych.
        Dim SpecialNeedsFlag As String
        Dim DSNPzerodollar As String
        Dim SNPPct As String
        ' Only a trimmed value of "1" triggers the VBID checks for this section.
        Dim VBIDIndicator As String
        ' Shared by every tier loop; each section recomputes it from its own tier-count field
        ' before looping, so a value left over from an earlier section is never used.
        Dim TierNum As Integer
        ' Counts how many of tiers 1 to 3 have a Medicare-defined cost sharing flag set; a count
        ' above 1 is reported as an error.
        Dim counter As Integer
        ' Field the one-tier-only error is attached to. After the three tier checks it holds the
        ' field of the last tier that had a flag set.
        Dim TotalsCountFieldName As String
        ' Tier1Str to Tier3Str hold the end day of each tier's last filled additional-days
        ' interval, compared as text in the maximum-days checks.
        Dim Tier1Str As String = Nothing
        Dim Tier2Str As String = Nothing
        Dim Tier3Str As String = Nothing
        ' Name of the field that supplied Tier2Str or Tier3Str, so a mismatch is reported on the
        ' exact field the user must change. Tier 1 needs no name because messages are only ever
        ' attached to tier 2 or tier 3.
        Dim Tier2FieldName As String = Nothing
        Dim Tier3FieldName As String = Nothing
        ' Result of GetStandardBidFlag; only "1" adds the optional-benefit checks.
        Dim StandardBidFlag As String

        '******************************************************************

        On Error GoTo ValdateB1_Error

        ' the variable for with field the note is associating with - this value will be initialized to null for each benefit

        locNote_FieldName = vbNullString

        ' Read once. Both full-benefit blocks and both Part B only blocks test this same value.
        BenefitPlanType = GetBenefitCoverage()

        ' Row(0) assumes the PBP table has at least one row. With none, the index throws and
        ' control goes to the error handler before any rule has run. Appending vbNullString to
        ' each item turns a DBNull column into an empty string, so the text comparisons below do
        ' not fail on missing data.
        y = PublicDeclares.ScreensetRecordSets("PBP").zDataTable.Rows(0)
        ' Kept untrimmed and compared against two-character codes such as "04" and "48", so a
        ' match must be exact, including the leading zero.
        BidPlanTypeOption = y.Item("PBP_A_PLAN_TYPE") & vbNullString
        SpecialNeedsFlag = Trim(y.Item("PBP_A_SPECIAL_NEED_FLAG") & vbNullString)
        DSNPzerodollar = Trim(y.Item("PBP_A_DSNP_ZERODOLLAR") & vbNullString)
        SNPPct = Trim(y.Item("PBP_A_SNP_PCT") & vbNullString)

        VBIDIndicator = Trim(y.Item("PBP_A_VBID_INDICATOR") & vbNullString)

        ' ValidateVBID runs before any B1 rule and receives only the section code, not locvars or
        ' ErrorCollection.
        If VBIDIndicator = "1" Then ValidateVBID("B1")
        ' Releases the row reference; everything later reads through GetValidateValue or the
        ' copied flags.
        y = Nothing

        ' Starts True and is cleared for five plan type codes. When False, the copayment aggregate
        ' limit checks for acute and psych are skipped, but the interval range checks around them
        ' still run.
        Dim copayflag As Boolean = True
        If (BidPlanTypeOption = "18" Or BidPlanTypeOption = "07" Or BidPlanTypeOption = "19" Or BidPlanTypeOption = "48" Or BidPlanTypeOption = "49") Then
            copayflag = False
        End If

        ' Holds the text returned by the description validators, where "NO" means nothing was
        ' found. Only the ValidateBD and ValidateBD2 results are acted on; the later assignments
        ' are overwritten without being read.
        Dim badfields As String

        ' Appending vbNullString makes a Nothing locstepup compare equal to "", so both empty and
        ' Nothing select the default edit. Any other value skips the description checks
        ' completely.
        If (locstepup & vbNullString) = "" Then                'Default Edit
            ' Anything other than "NO" is passed straight to Fill_Warn_Array as the message text,
            ' with no field name and with warnmsgtype.
            badfields = ValidateBD("B1")                           'Check BD (Benefit Description) form
            ' ValidateBD2 only runs when ValidateBD found nothing, so at most one description
            ' message is added per call.
            If badfields <> "NO" Then
                Fill_Warn_Array(locvars, vbNullString, badfields, warnmsgtype, ErrorCollection)
            Else
                badfields = ValidateBD2("B1")
                If badfields <> "NO" Then
                    Fill_Warn_Array(locvars, vbNullString, badfields, warnmsgtype, ErrorCollection)
                End If
            End If
        End If

        ' These four plan codes get ValidateBD3, which receives the collections and reports on its
        ' own, and ValidateBD6 twice, once with "INN" and once with "OON". The strings the calls
        ' return are discarded.
        If BidPlanTypeOption = "04" Or BidPlanTypeOption = "31" Or BidPlanTypeOption = "44" Or BidPlanTypeOption = "47" Then          ' If PPO
            badfields = ValidateBD3("B1", locvars, ErrorCollection)
            badfields = ValidateBD6("B1", "", "INN")
            badfields = ValidateBD6("B1", "", "OON")
        End If
        ' Codes "48" and "49" also clear copayflag above, so these plans get ValidateBD5 but no
        ' copayment aggregate limit checks.
        If BidPlanTypeOption = "48" Or BidPlanTypeOption = "49" Then
            badfields = ValidateBD5("B1", locvars, ErrorCollection)
        End If

        ' Asked with "D"; a returned "1" makes ValidateOptionalBenefits run for B1 with the same
        ' collections.
        StandardBidFlag = GetStandardBidFlag("D")
        If StandardBidFlag = "1" Then
            ValidateOptionalBenefits(locvars, "B1", ErrorCollection)
        End If

        ' Everything down to the matching End If covers the acute full-benefit rules plus the
        ' psych note checks. The remaining psych full-benefit rules run in a second "1" block
        ' further down, after the Part B only acute block.
        If BenefitPlanType = "1" Then ' MEDICAL BENEFIT

            'FULL BENEFIT TYPE

            ' Validate the copayment and coinsurance with the same Benefit Plan Type
            ' Only applies to Full Benefit Type (Type 1 Medicare-covered Copayment and Coinsurance)

            If Trim(GetValidateValue("PBP_B1A_COINS_YN")) = "1" And Trim(GetValidateValue("PBP_B1A_COPAY_YN")) = "1" And Trim(GetValidateValue("PBP_B1A_NOTES")) = vbNullString Then
                ' From here on, note messages are attached to the acute notes field. The whole
                ' block only runs when both coinsurance and copayment are answered "1" and the
                ' notes field is blank after Trim, so entering any note suppresses every check
                ' inside it.
                locNote_FieldName = "PBP_B1A_NOTES"
                ' A blank tier count means the benefit is untiered, so only the _T1 fields are
                ' examined. Val turns non-numeric text into 0, which makes TierNum 0 and skips the
                ' loop.
                If Trim(GetValidateValue("PBP_B1A_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                    TierNum = CInt(Val(Trim(GetValidateValue("PBP_B1A_COST_VARY_TIER_NUM"))))
                Else
                    TierNum = 1
                End If
                If TierNum >= 1 Then
                    ' A tier counts as having coinsurance when its Medicare-defined coinsurance
                    ' flag is 1, its percent is above 0 or it has more than one interval;
                    ' copayment is judged the same way using its amount. If both are true for a
                    ' tier, a message is added for that tier. Example: tier 2 with 20 percent
                    ' coinsurance and a $100 copayment gives a "Tier 2:" message on the notes
                    ' field.
                    For i = 1 To TierNum
                        ' validating Copayment  with Coinsurance
                        If (Val(Trim(GetValidateValue("PBP_B1A_MC_COINS_CSTSHR_YN_T" & i))) = 1 Or Val(Trim(GetValidateValue("PBP_B1A_COINS_MCS_PCT_T" & i))) > 0 Or Val(Trim(GetValidateValue("PBP_B1A_COINS_MCS_INT_NUM_T" & i))) > 1) And (Val(Trim(GetValidateValue("PBP_B1A_MC_COPAY_CSTSHR_YN_T" & i))) = 1 Or Val(Trim(GetValidateValue("PBP_B1A_COPAY_MCS_AMT_T" & i))) > 0 Or Val(Trim(GetValidateValue("PBP_B1A_COPAY_MCS_INT_NUM_T" & i))) > 1) Then
                            Fill_Warn_Array(locvars, locNote_FieldName, "Tier " & i & ": You must provide a note of explanation when entering both a copayment and coinsurance for Medicare-covered Inpatient Acute.", errormsgtype, ErrorCollection)
                        End If

                        ' Lifetime reserve days are judged only by interval counts: both
                        ' coinsurance and copayment must declare more than one interval before a
                        ' message is added.
                        If Val(Trim(GetValidateValue("PBP_B1A_COINS_LRD_INT_NUM_T" & i))) > 1 And Val(Trim(GetValidateValue("PBP_B1A_COPAY_LRD_INT_NUM_T" & i))) > 1 Then
                            Fill_Warn_Array(locvars, locNote_FieldName, "Tier " & i & ": You must provide a note of explanation when entering both a copayment and coinsurance for Lifetime Reserve Days Inpatient Acute.", errormsgtype, ErrorCollection)
                        End If
                    Next
                End If
                ' Additional days have their own tier count, so this loop's bound can differ from
                ' the Medicare-covered loop above; a blank count again means one tier.
                If Trim(GetValidateValue("PBP_B1A_AD_COST_VARY_TIER_NUM")) <> vbNullString Then
                    TierNum = CInt(Val(Trim(GetValidateValue("PBP_B1A_AD_COST_VARY_TIER_NUM"))))
                Else
                    TierNum = 1
                End If
                If TierNum >= 1 Then
                    ' For additional days only interval counts are looked at: both sides need more
                    ' than one interval. Amounts and percents play no part.
                    For i = 1 To TierNum
                        ' validating Copayment  with Coinsurance
                        If Val(Trim(GetValidateValue("PBP_B1A_COPAY_AD_INTRVL_NUM_T" & i))) > 1 And Val(Trim(GetValidateValue("PBP_B1A_COINS_AD_INTRVL_NUM_T" & i))) > 1 Then
                            Fill_Warn_Array(locvars, locNote_FieldName, "Tier " & i & ": You must provide a note of explanation when entering both a copayment and coinsurance for Additional Days Inpatient Acute.", errormsgtype, ErrorCollection)
                        End If
                    Next
                End If

                ' Non-Medicare-covered cost sharing is untiered, so this check runs once and its
                ' message has no tier prefix.
                If (Val(Trim(GetValidateValue("PBP_B1A_COINS_NMCS_PCT"))) > 0 Or Val(Trim(GetValidateValue("PBP_B1A_COINS_NMCS_INTRVL_NUM"))) > 1) And (Val(Trim(GetValidateValue("PBP_B1A_COPAY_NMCS_AMT"))) > 0 Or Val(Trim(GetValidateValue("PBP_B1A_COPAY_NMCS_INTRVL_NUM"))) > 1) Then
                    Fill_Warn_Array(locvars, locNote_FieldName, "You must provide a note of explanation when entering both a copayment and coinsurance for Non-Medicare Inpatient Acute.", errormsgtype, ErrorCollection)
                End If

                ' Upgrades need a coinsurance percent together with either a per-stay or a per-day
                ' copayment amount; interval counts are not involved.
                If Val(Trim(GetValidateValue("PBP_B1A_COINS_PCT_UP"))) > 0 And (Val(Trim(GetValidateValue("PBP_B1A_COPAY_UP_AMT_STAY"))) > 0 Or Val(Trim(GetValidateValue("PBP_B1A_COPAY_UP_AMT_DAY"))) > 0) Then
                    Fill_Warn_Array(locvars, locNote_FieldName, "You must provide a note of explanation when entering both a copayment and coinsurance for Upgrades Inpatient Acute.", errormsgtype, ErrorCollection)
                End If
            End If


            '------------------------------------
            'Since psych has no tiers -no tier label is added to common edit messages 
            '------------------------------------

            If Trim(GetValidateValue("PBP_B1B_COINS_YN")) = "1" And Trim(GetValidateValue("PBP_B1B_COPAY_YN")) = "1" And Trim(GetValidateValue("PBP_B1B_NOTES") & vbNullString) = vbNullString Then
                ' Psych note checks mirror the acute ones but point their messages at the psych
                ' notes field. locNote_FieldName is overwritten here, so any acute note message
                ' must already have been added above.
                locNote_FieldName = "PBP_B1B_NOTES"

                If Trim(GetValidateValue("PBP_B1B_COST_VARY_TIER_NUM")) <> vbNullString Then
                    TierNum = CInt(Val(Trim(GetValidateValue("PBP_B1B_COST_VARY_TIER_NUM"))))
                Else
                    TierNum = 1
                End If

                ' For an Integer, Nothing is 0, so this test passes for any non-zero count. A
                ' negative count still runs no iterations because the loop's upper bound is below
                ' 1.
                If TierNum <> Nothing Then
                    For i = 1 To TierNum
                        ' validating Copayment  with Coinsurance
                        If (Val(Trim(GetValidateValue("PBP_B1B_MC_COINS_CSTSHR_YN_T" & i))) = 1 Or Val(Trim(GetValidateValue("PBP_B1B_COINS_MCS_PCT_T" & i))) > 0 Or Val(Trim(GetValidateValue("PBP_B1B_COINS_MCS_INT_NUM_T" & i))) > 1) And (Val(Trim(GetValidateValue("PBP_B1B_MC_COPAY_CSTSHR_YN_T" & i) & vbNullString)) = 1 Or Val(Trim(GetValidateValue("PBP_B1B_COPAY_MCS_AMT_T" & i) & vbNullString)) > 0 Or Val(Trim(GetValidateValue("PBP_B1B_COPAY_MCS_INT_NUM_T" & i) & vbNullString)) > 1) Then
                            Fill_Warn_Array(locvars, locNote_FieldName, "Tier " & i & ": You must provide a note of explanation when entering both a copayment and coinsurance for Medicare-covered Inpatient Psych.", errormsgtype, ErrorCollection)
                        End If

                        If Val(Trim(GetValidateValue("PBP_B1B_COINS_LRD_INT_NUM_T" & i) & vbNullString)) > 1 And Val(Trim(GetValidateValue("PBP_B1B_COPAY_LRD_INT_NUM_T" & i) & vbNullString)) > 1 Then
                            Fill_Warn_Array(locvars, locNote_FieldName, "Tier " & i & ": You must provide a note of explanation when entering both a copayment and coinsurance for Lifetime Reserve Days Inpatient Psych.", errormsgtype, ErrorCollection)
                        End If
                    Next
                End If

                ' The psych additional-days tier count is read separately for the same reason as
                ' the acute one: it may differ from the Medicare-covered count.
                If Trim(GetValidateValue("PBP_B1B_AD_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                    TierNum = CInt(Val(Trim(GetValidateValue("PBP_B1B_AD_COST_VARY_TIER_NUM") & vbNullString)))
                Else
                    TierNum = 1
                End If
                If TierNum >= 1 Then
                    For i = 1 To TierNum
                        ' validating Copayment  with Coinsurance
                        If Val(Trim(GetValidateValue("PBP_B1B_COINS_AD_INTRVL_NUM_T" & i) & vbNullString)) > 1 And Val(Trim(GetValidateValue("PBP_B1B_COPAY_AD_INTRVL_NUM_T" & i) & vbNullString)) > 1 Then
                            Fill_Warn_Array(locvars, locNote_FieldName, "Tier " & i & ": You must provide a note of explanation when entering both a copayment and coinsurance for Additional Days Inpatient Psych.", errormsgtype, ErrorCollection)
                        End If
                    Next
                End If
                ' The psych non-Medicare percent field is named COINS_PCT_NMCS, in a different
                ' word order from the acute COINS_NMCS_PCT; the names must be kept exactly as they
                ' are for GetValidateValue to find them.
                If (Val(Trim(GetValidateValue("PBP_B1B_COINS_PCT_NMCS") & vbNullString)) > 0 Or Val(Trim(GetValidateValue("PBP_B1B_COINS_NMCS_INTRVL_NUM") & vbNullString)) > 1) And (Val(Trim(GetValidateValue("PBP_B1B_COPAY_NMCS_AMT") & vbNullString)) > 0 Or Val(Trim(GetValidateValue("PBP_B1B_COPAY_NMCS_INTRVL_NUM") & vbNullString)) > 1) Then
                    Fill_Warn_Array(locvars, locNote_FieldName, "You must provide a note of explanation when entering both a copayment and coinsurance for Non-Medicare-covered Inpatient Psych.", errormsgtype, ErrorCollection)
                End If

            End If

            '------------------------------------
            'Custom Validations for the three cost share types within each benefit
            '------------------------------------

            'PERCENTAGE VALIDATION
            ' Coinsurance Cost Sharing Value cannot be > 50 for Original Medicare services
            MCargs = New Object() {"Stay", 50}

            '1a. Inpatient, acute
            'Editcheck 188
            If Val(GetValidateValue("PBP_B1A_COINS_MCS_PCT_T1")) > 50 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_YN", "Tier 1: " & String.Format(MCerrmsgpercent, MCargs), errormsgtype, ErrorCollection)   ' EditCheck 189
            'Editcheck 188
            If Val(GetValidateValue("PBP_B1A_COINS_MCS_PCT_T2")) > 50 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_YN", "Tier 2: " & String.Format(MCerrmsgpercent, MCargs), errormsgtype, ErrorCollection)   'EditCheck 189
            'Editcheck 188
            If Val(GetValidateValue("PBP_B1A_COINS_MCS_PCT_T3")) > 50 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_YN", "Tier 3: " & String.Format(MCerrmsgpercent, MCargs), errormsgtype, ErrorCollection)   'EditCheck 189
            ' Editcheck 279
            If Val(GetValidateValue("PBP_B1A_COINS_PCT_UP")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_PCT_UP", errmsgpercent, errormsgtype, ErrorCollection)   ' EditCheck 279
            ' 1b. Inpatient, non-acute
            'Editcheck 275
            If Val(GetValidateValue("PBP_B1A_COINS_NMCS_PCT")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_NMCS_PCT", errmsgpercent, errormsgtype, ErrorCollection)   '  EditCheck 275

            ' A psych max-enrollee type of "1" makes the acute max-enrollee answer mandatory. The
            ' message goes on the acute field because that is the answer the user must change.
            If Trim(GetValidateValue("PBP_B1B_MAXENR_TYPE")) = "1" Then                               ' if user chose "Separate plan benefit coverage"
                If Trim(GetValidateValue("PBP_B1A_MAXENR_YN")) <> "1" Then
                    Fill_Warn_Array(locvars, "PBP_B1A_MAXENR_YN", "Must be Yes if Inpatient Psychiatric Hospital Maximum Enrollee Out-of-Pocket Cost is covered under Inpatient Acute Hospital Maximum Enrollee Out-of-Pocket Cost.", errormsgtype, ErrorCollection)
                End If
            End If

            'If both Medicare-covered and Additional Days are tiered, the number of tiers and the lowest cost tier must match
            If Trim(GetValidateValue("PBP_B1A_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString And Trim(GetValidateValue("PBP_B1A_AD_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                ' Tier counts are compared as trimmed text, so "2" and "02" would count as
                ' different. The enclosing test requires both counts to be present, so no matching
                ' is enforced when either side is untiered.
                If Trim(GetValidateValue("PBP_B1A_COST_VARY_TIER_NUM") & vbNullString) <> Trim(GetValidateValue("PBP_B1A_AD_COST_VARY_TIER_NUM") & vbNullString) Then
                    Fill_Warn_Array(locvars, "PBP_B1A_COST_VARY_TIER_NUM", "If both Medicare-covered and Additional Days are tiered, the same number of tiers must be offered for both the Medicare-covered benefits and Additional Days.", errormsgtype, ErrorCollection)
                End If
                ' The two lowest-tier values are compared even if one is blank, so a lowest tier
                ' entered on only one side is reported.
                If Trim(GetValidateValue("PBP_B1A_AD_COST_VARY_LOW_TIER") & vbNullString) <> Trim(GetValidateValue("PBP_B1A_COST_VARY_LOW_TIER") & vbNullString) Then
                    Fill_Warn_Array(locvars, "PBP_B1A_AD_COST_VARY_LOW_TIER", "If both Medicare-covered and Additional Days are tiered, the lowest cost tier must be the same for both Medicare-covered benefits and Additional Days.", errormsgtype, ErrorCollection)
                End If
            End If

            'Validate that the maximum number of additional days is the same for every tier
            If Trim(GetValidateValue("PBP_B1A_AD_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                'Coinsurance
                Tier1Str = Nothing
                ' The holders are cleared because the copayment pass below reuses them after the
                ' coinsurance pass; otherwise a field name left over from one pass could label a
                ' message from the other.
                Tier2Str = Nothing
                Tier3Str = Nothing
                Tier2FieldName = Nothing
                Tier3FieldName = Nothing
                ' For each tier the maximum additional day is the end day of its last filled
                ' interval, searched from interval 3 down to 1. Example: tier 1 with interval 1
                ' ending "120" and interval 2 ending "150" gives "150", and tier 2 with only
                ' interval 1 ending "150" also gives "150", so no message. The values are not
                ' trimmed.
                If GetValidateValue("PBP_B1A_COINS_AD_ENDD_INT3_T1") <> vbNullString Then
                    Tier1Str = GetValidateValue("PBP_B1A_COINS_AD_ENDD_INT3_T1")
                ElseIf GetValidateValue("PBP_B1A_COINS_AD_ENDD_INT2_T1") <> vbNullString Then
                    Tier1Str = GetValidateValue("PBP_B1A_COINS_AD_ENDD_INT2_T1")
                Else
                    Tier1Str = GetValidateValue("PBP_B1A_COINS_AD_ENDD_INT1_T1")
                End If
                ' Tiers 2 and 3 also record the field that supplied the value, so a mismatch is
                ' reported on that exact end-day field.
                If GetValidateValue("PBP_B1A_COINS_AD_ENDD_INT3_T2") <> vbNullString Then
                    Tier2Str = GetValidateValue("PBP_B1A_COINS_AD_ENDD_INT3_T2")
                    Tier2FieldName = "PBP_B1A_COINS_AD_ENDD_INT3_T2"
                ElseIf GetValidateValue("PBP_B1A_COINS_AD_ENDD_INT2_T2") <> vbNullString Then
                    Tier2Str = GetValidateValue("PBP_B1A_COINS_AD_ENDD_INT2_T2")
                    Tier2FieldName = "PBP_B1A_COINS_AD_ENDD_INT2_T2"
                Else
                    Tier2Str = GetValidateValue("PBP_B1A_COINS_AD_ENDD_INT1_T2")
                    Tier2FieldName = "PBP_B1A_COINS_AD_ENDD_INT1_T2"
                End If
                If GetValidateValue("PBP_B1A_COINS_AD_ENDD_INT3_T3") <> vbNullString Then
                    Tier3Str = GetValidateValue("PBP_B1A_COINS_AD_ENDD_INT3_T3")
                    Tier3FieldName = "PBP_B1A_COINS_AD_ENDD_INT3_T3"
                ElseIf GetValidateValue("PBP_B1A_COINS_AD_ENDD_INT2_T3") <> vbNullString Then
                    Tier3Str = GetValidateValue("PBP_B1A_COINS_AD_ENDD_INT2_T3")
                    Tier3FieldName = "PBP_B1A_COINS_AD_ENDD_INT2_T3"
                Else
                    Tier3Str = GetValidateValue("PBP_B1A_COINS_AD_ENDD_INT1_T3")
                    Tier3FieldName = "PBP_B1A_COINS_AD_ENDD_INT1_T3"
                End If
                ' When tier 1 has a value it is the reference, and only tiers that also have a
                ' value are compared with it. Only when tier 1 is empty is tier 3 compared with
                ' tier 2. Example: tiers "150", "150", "120" report on tier 3's field; blank,
                ' "150", "120" report tier 3 against tier 2.
                If Tier1Str <> vbNullString Then
                    If Tier2Str <> vbNullString Then
                        If Tier1Str <> Tier2Str Then
                            Fill_Warn_Array(locvars, Tier2FieldName, "The maximum number of additional days for Tier 2 must equal the maximum number of days entered for Tier 1.", errormsgtype, ErrorCollection)
                        End If
                    End If
                    If Tier3Str <> vbNullString Then
                        If Tier1Str <> Tier3Str Then
                            Fill_Warn_Array(locvars, Tier3FieldName, "The maximum number of additional days for Tier 3 must equal the maximum number of days entered for Tier 1.", errormsgtype, ErrorCollection)
                        End If
                    End If
                Else
                    If Tier2Str <> vbNullString Then
                        If Tier3Str <> vbNullString Then
                            If Tier2Str <> Tier3Str Then
                                Fill_Warn_Array(locvars, Tier3FieldName, "The maximum number of additional days for Tier 3 must equal the maximum number of days entered for Tier 2.", errormsgtype, ErrorCollection)
                            End If
                        End If
                    End If
                End If

                'Copayment
                Tier1Str = Nothing
                ' Copayment repeats the same walk over the COPAY_AD end-day fields. Coinsurance
                ' and copayment are each checked within themselves, never against each other.
                Tier2Str = Nothing
                Tier3Str = Nothing
                Tier2FieldName = Nothing
                Tier3FieldName = Nothing
                If GetValidateValue("PBP_B1A_COPAY_AD_ENDD_INT3_T1") <> vbNullString Then
                    Tier1Str = GetValidateValue("PBP_B1A_COPAY_AD_ENDD_INT3_T1")
                ElseIf GetValidateValue("PBP_B1A_COPAY_AD_ENDD_INT2_T1") <> vbNullString Then
                    Tier1Str = GetValidateValue("PBP_B1A_COPAY_AD_ENDD_INT2_T1")
                Else
                    Tier1Str = GetValidateValue("PBP_B1A_COPAY_AD_ENDD_INT1_T1")
                End If
                If GetValidateValue("PBP_B1A_COPAY_AD_ENDD_INT3_T2") <> vbNullString Then
                    Tier2Str = GetValidateValue("PBP_B1A_COPAY_AD_ENDD_INT3_T2")
                    Tier2FieldName = "PBP_B1A_COPAY_AD_ENDD_INT3_T2"
                ElseIf GetValidateValue("PBP_B1A_COPAY_AD_ENDD_INT2_T2") <> vbNullString Then
                    Tier2Str = GetValidateValue("PBP_B1A_COPAY_AD_ENDD_INT2_T2")
                    Tier2FieldName = "PBP_B1A_COPAY_AD_ENDD_INT2_T2"
                Else
                    Tier2Str = GetValidateValue("PBP_B1A_COPAY_AD_ENDD_INT1_T2")
                    Tier2FieldName = "PBP_B1A_COPAY_AD_ENDD_INT1_T2"
                End If
                If GetValidateValue("PBP_B1A_COPAY_AD_ENDD_INT3_T3") <> vbNullString Then
                    Tier3Str = GetValidateValue("PBP_B1A_COPAY_AD_ENDD_INT3_T3")
                    Tier3FieldName = "PBP_B1A_COPAY_AD_ENDD_INT3_T3"
                ElseIf GetValidateValue("PBP_B1A_COPAY_AD_ENDD_INT2_T3") <> vbNullString Then
                    Tier3Str = GetValidateValue("PBP_B1A_COPAY_AD_ENDD_INT2_T3")
                    Tier3FieldName = "PBP_B1A_COPAY_AD_ENDD_INT2_T3"
                Else
                    Tier3Str = GetValidateValue("PBP_B1A_COPAY_AD_ENDD_INT1_T3")
                    Tier3FieldName = "PBP_B1A_COPAY_AD_ENDD_INT1_T3"
                End If
                ' Same reference rule as coinsurance: tier 1 when present, otherwise tier 2
                ' against tier 3.
                If Tier1Str <> vbNullString Then
                    If Tier2Str <> vbNullString Then
                        If Tier1Str <> Tier2Str Then
                            Fill_Warn_Array(locvars, Tier2FieldName, "The maximum number of additional days for Tier 2 must equal the maximum number of days entered for Tier 1.", errormsgtype, ErrorCollection)
                        End If
                    End If
                    If Tier3Str <> vbNullString Then
                        If Tier1Str <> Tier3Str Then
                            Fill_Warn_Array(locvars, Tier3FieldName, "The maximum number of additional days for Tier 3 must equal the maximum number of days entered for Tier 1.", errormsgtype, ErrorCollection)
                        End If
                    End If
                Else
                    If Tier2Str <> vbNullString Then
                        If Tier3Str <> vbNullString Then
                            If Tier2Str <> Tier3Str Then
                                Fill_Warn_Array(locvars, Tier3FieldName, "The maximum number of additional days for Tier 3 must equal the maximum number of days entered for Tier 2.", errormsgtype, ErrorCollection)
                            End If
                        End If
                    End If
                End If
            End If

            'CheckSum Tier 1,2,3 For INPATIENT ACUTE MEDICARE
            'Tier Dependent validation
            If Trim(GetValidateValue("PBP_B1A_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                ' Medicare-covered acute tier count for the coinsurance interval checks; a blank
                ' count means one untiered set of _T1 fields.
                TierNum = CInt(Val(Trim(GetValidateValue("PBP_B1A_COST_VARY_TIER_NUM") & vbNullString)))
            Else
                TierNum = 1
            End If
            ' MCargs is a shared module-level array that supplies the String.Format arguments for
            ' MCerrmsgpercent. The per-stay caps earlier in this block used "Stay"; from here the
            ' per-interval caps use "Day", so moving a check across this assignment changes its
            ' message wording.
            MCargs = New Object() {"Day", 50}

            If TierNum >= 1 Then
                For i = 1 To TierNum
                    ' Interval rules only apply when the tier declares more than one interval;
                    ' with a single interval there are no day ranges to check.
                    If Trim(GetValidateValue("PBP_B1A_COINS_MCS_INT_NUM_T" & i)) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1A_COINS_MCS_INT_NUM_T" & i))) > 1 Then
                        'Inpatient -Acute care is Tier dependent
                        If Val(GetValidateValue("PBP_B1A_COINS_MCS_PCT_INT1_T" & i)) > 50 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_MCS_PCT_INT1_T" & i, String.Format("Tier {0}: ", i) & String.Format(MCerrmsgpercent, MCargs), errormsgtype, ErrorCollection)
                        If Val(GetValidateValue("PBP_B1A_COINS_MCS_PCT_INT2_T" & i)) > 50 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_MCS_PCT_INT2_T" & i, String.Format("Tier {0}: ", i) & String.Format(MCerrmsgpercent, MCargs), errormsgtype, ErrorCollection)
                        If Val(GetValidateValue("PBP_B1A_COINS_MCS_PCT_INT3_T" & i)) > 50 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_MCS_PCT_INT3_T" & i, String.Format("Tier {0}: ", i) & String.Format(MCerrmsgpercent, MCargs), errormsgtype, ErrorCollection)

                        ' The three begin/end pairs for this tier are collected, and the range
                        ' check runs only when the collection count equals twice one less than the
                        ' declared interval count. Example: 2 intervals need a count of 2 and 3
                        ' intervals need 4. For any other count the range check is skipped without
                        ' a message.
                        tempcoll = New Collection
                        Fill_Interval_Collection(tempcoll, "PBP_B1A_COINS_MCS_BGND_INT1_T" & i, "PBP_B1A_COINS_MCS_ENDD_INT1_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1A_COINS_MCS_BGND_INT2_T" & i, "PBP_B1A_COINS_MCS_ENDD_INT2_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1A_COINS_MCS_BGND_INT3_T" & i, "PBP_B1A_COINS_MCS_ENDD_INT3_T" & i)
                        If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1A_COINS_MCS_INT_NUM_T" & i))) - 1) * 2 = tempcoll.Count) Then
                            ' Medicare-covered acute coinsurance days must fall between "1" and
                            ' "90". Unlike the copayment call further down, this label has no tier
                            ' number.
                            Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", "90", "Medicare-covered Coinsurance", "Day")
                        End If
                        ' Released before the next tier so that each tier starts from an empty
                        ' collection at its own New Collection.
                        tempcoll = Nothing
                    End If
                Next
            End If

            ' VALIDATION FOR INPATIENT ACUTE CARE - ADDITIONAL DAYS

            If Trim(GetValidateValue("PBP_B1A_AD_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                TierNum = CInt(Val(Trim(GetValidateValue("PBP_B1A_AD_COST_VARY_TIER_NUM") & vbNullString)))
            Else
                TierNum = 1
            End If
            If TierNum >= 1 Then
                For i = 1 To TierNum
                    ' Additional-days interval checks also require the benefit description limit
                    ' to be answered. If it is answered with anything other than "1" or "2", the
                    ' percents are still capped but the interval ranges are not validated.
                    If Trim(GetValidateValue("PBP_B1A_BENDESC_LIM_AD")) <> vbNullString And Trim(GetValidateValue("PBP_B1A_COINS_AD_INTRVL_NUM_T" & i)) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1A_COINS_AD_INTRVL_NUM_T" & i))) > 1 Then
                        ' The first message is written out in full, while intervals 2 and 3 use
                        ' errmsgpercent; all three trigger on any value above 100.
                        If Val(GetValidateValue("PBP_B1A_COINS_AD_PCT_INT1_T" & i)) > 100 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_AD_PCT_INT1_T" & i, "Tier " & i & " Percentage must be between 0 and 100 inclusive.", errormsgtype, ErrorCollection)
                        If Val(GetValidateValue("PBP_B1A_COINS_AD_PCT_INT2_T" & i)) > 100 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_AD_PCT_INT2_T" & i, "Tier " & i & " " & errmsgpercent, errormsgtype, ErrorCollection)
                        If Val(GetValidateValue("PBP_B1A_COINS_AD_PCT_INT3_T" & i)) > 100 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_AD_PCT_INT3_T" & i, "Tier " & i & " " & errmsgpercent, errormsgtype, ErrorCollection)
                        tempcoll = New Collection
                        Fill_Interval_Collection(tempcoll, "PBP_B1A_COINS_AD_BGND_INT1_T" & i, "PBP_B1A_COINS_AD_ENDD_INT1_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1A_COINS_AD_BGND_INT2_T" & i, "PBP_B1A_COINS_AD_ENDD_INT2_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1A_COINS_AD_BGND_INT3_T" & i, "PBP_B1A_COINS_AD_ENDD_INT3_T" & i)
                        ' Same pair-count condition as for Medicare-covered intervals: declared
                        ' interval count minus one, times two.
                        If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1A_COINS_AD_INTRVL_NUM_T" & i))) - 1) * 2 = tempcoll.Count) Then
                            If Trim(GetValidateValue("PBP_B1A_BENDESC_LIM_AD")) = "1" Then
                                ' Unlimited additional days (limit "1") allow intervals from day
                                ' 91 through day 999.
                                Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "91", "999", "Tier " & i & " Additional Days Coinsurance", "Day")
                            ElseIf Trim(GetValidateValue("PBP_B1A_BENDESC_LIM_AD")) = "2" Then
                                ' For limited additional days the last allowed day is 91 plus the
                                ' entered count minus one. Example: BENDESC_AMT_AD of 60 gives
                                ' 150, so intervals must sit within days 91 to 150. Str renders
                                ' the number with a leading space for its sign, giving " 150".
                                Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "91", Str(91 + (Val(Trim(GetValidateValue("PBP_B1A_BENDESC_AMT_AD"))) - 1)), "Tier " & i & " Additional Days Coinsurance", "Day")
                            End If
                        End If
                        tempcoll = Nothing
                    End If
                Next
            End If

            ' VALIDATION FOR NON -MEDICARE ACUTE
            'Validate test 1 Percentages
            If Trim(GetValidateValue("PBP_B1A_COINS_NMCS_INTRVL_NUM")) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1A_COINS_NMCS_INTRVL_NUM"))) > 1 Then
                ' Non-Medicare-covered acute coinsurance percents per interval are capped at 100,
                ' not the 50 used for Medicare-covered intervals.
                If Val(GetValidateValue("PBP_B1A_COINS_NMCS_PCT_INTRVL1")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_NMCS_PCT_INTRVL1", errmsgpercent, errormsgtype, ErrorCollection)
                If Val(GetValidateValue("PBP_B1A_COINS_NMCS_PCT_INTRVL2")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_NMCS_PCT_INTRVL2", errmsgpercent, errormsgtype, ErrorCollection)
                If Val(GetValidateValue("PBP_B1A_COINS_NMCS_PCT_INTRVL3")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_NMCS_PCT_INTRVL3", errmsgpercent, errormsgtype, ErrorCollection)
                tempcoll = New Collection
                Fill_Interval_Collection(tempcoll, "PBP_B1A_COINS_NMCS_BGND_NTRVL1", "PBP_B1A_COINS_NMCS_ENDD_NTRVL1")
                Fill_Interval_Collection(tempcoll, "PBP_B1A_COINS_NMCS_BGND_NTRVL2", "PBP_B1A_COINS_NMCS_ENDD_NTRVL2")
                Fill_Interval_Collection(tempcoll, "PBP_B1A_COINS_NMCS_BGND_NTRVL3", "PBP_B1A_COINS_NMCS_ENDD_NTRVL3")
                If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1A_COINS_NMCS_INTRVL_NUM"))) - 1) * 2 = tempcoll.Count) Then
                    ' The upper-bound argument is left out, so Validate_Interval_BegEnd_Fields
                    ' uses its own default for the last allowed day; only the start is fixed at
                    ' "1".
                    Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", , "Non-Medicare-covered Coinsurance", "Day")
                End If
                tempcoll = Nothing
            End If

            ' Inpatient Acute Care - Original Medicare
            If Trim(GetValidateValue("PBP_B1A_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                TierNum = CInt(Val(Trim(GetValidateValue("PBP_B1A_COST_VARY_TIER_NUM") & vbNullString)))
            Else
                TierNum = 1
            End If
            If TierNum >= 1 Then
                For i = 1 To TierNum
                    ' Handles Medicare-covered acute copayment intervals per tier. The copayment
                    ' aggregate limit checks sit inside this same branch, so they only run for
                    ' tiers that declare more than one copayment interval.
                    If Trim(GetValidateValue("PBP_B1A_COPAY_MCS_INT_NUM_T" & i)) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1A_COPAY_MCS_INT_NUM_T" & i))) > 1 Then
                        'VALIDATION FOR INPATIENT ACUTE CARE - ORIGINAL MEDICARE
                        'START INTERVAL VALIDATIONS (DEFAULT OR INCOMPLETE DATA ELIMINATED)

                        tempcoll = New Collection
                        Fill_Interval_Collection(tempcoll, "PBP_B1A_COPAY_MCS_BGND_INT1_T" & i, "PBP_B1A_COPAY_MCS_ENDD_INT1_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1A_COPAY_MCS_BGND_INT2_T" & i, "PBP_B1A_COPAY_MCS_ENDD_INT2_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1A_COPAY_MCS_BGND_INT3_T" & i, "PBP_B1A_COPAY_MCS_ENDD_INT3_T" & i)
                        If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1A_COPAY_MCS_INT_NUM_T" & i))) - 1) * 2 = tempcoll.Count) Then
                            ' Copayment labels include the tier number, so range messages say
                            ' which tier failed.
                            Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", "90", "Tier " & i & ": Medicare-covered Copayment", "Day")
                        End If
                        tempcoll = Nothing

                        ' COPAY Aggregate Limit Review (inPatient Care)
                        If copayflag Then
                            ' Locals declared in a loop body keep their values from the previous
                            ' iteration unless they have an initializer. The two plan flags have
                            ' none, so they are cleared explicitly before GetMoopType sets them;
                            ' the initialized limits, sums and length are reset on every tier.
                            Dim CADPlanType, Non_CADPlanType As Boolean
                            Dim MoopCostLimit60Day As Integer = 0
                            Dim MOOPCostLimit10Day As Integer = 0
                            Dim moopcostlimit6Day As Integer = 0
                            Dim Copay60Days As Double = 0
                            Dim Copay10Days As Double = 0
                            Dim Upgrades6Days As Double = 0
                            Dim TierLimit As Double = 0
                            Dim length As Integer = 0

                            CADPlanType = False
                            Non_CADPlanType = False
                            ' GetMoopType reports through its two ByRef flags which set of limits
                            ' applies: the _Man constants for CADPlanType, the _Vol constants for
                            ' Non_CADPlanType.
                            GetMoopType(CADPlanType, Non_CADPlanType)

                            If CADPlanType = True Then
                                MoopCostLimit60Day = cMOOPCostLimit_B1A_60day_Man
                                MOOPCostLimit10Day = cMOOPCostLimit_B1A_10day_Man
                                moopcostlimit6Day = cMOOPCostLimit_B1A_6day_Man
                            ElseIf Non_CADPlanType = True Then
                                ' For Non_CADPlanType the 60-day limit stays 0, but the 60-day
                                ' check further down also requires CADPlanType, so that check
                                ' never fires for these plans.
                                MoopCostLimit60Day = 0
                                MOOPCostLimit10Day = cMOOPCostLimit_B1A_10day_Vol
                                moopcostlimit6Day = cMOOPCostLimit_B1A_6day_Vol
                            End If

                            Copay60Days = 0
                            Copay10Days = 0
                            Upgrades6Days = 0

                            'First need to find out Benefits options 
                            If CADPlanType = True Or Non_CADPlanType = True Then    ' Managed care and other

                                ' Each interval with a positive per-day copayment adds to three
                                ' running totals: cost over days 1–6, days 1–10 and days 1–60. An
                                ' interval joins a window when its begin or end day lies inside
                                ' it. Interval 1 is treated as starting on day 1, so its length is
                                ' its end day, capped at the window size.
                                If Val(GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT1_T" & i) & vbNullString) > 0 Then
                                    ' Interval 1
                                    If (Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT1_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT1_T" & i) & vbNullString) <= 6) _
                                      Or (Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString) <= 6) Then    ' start date  or end date is < 6 then 
                                        ' Example: interval 1 at $100 per day for days 1 to 5 has
                                        ' length 5 and adds $500 to the 6-day total. Days 1 to 8
                                        ' would be capped at 6 days, giving $600.
                                        If Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString) < 6 Then
                                            length = Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString)
                                        Else
                                            length = 6
                                        End If
                                        TierLimit = Val(GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT1_T" & i) & vbNullString) * length
                                        ' Interval 1 sets the totals with = rather than adding to
                                        ' them; the result is the same only because it runs first
                                        ' and the totals start at 0.
                                        Upgrades6Days = TierLimit
                                    End If

                                    If (Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT1_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT1_T" & i) & vbNullString) <= 10) _
                                      Or (Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString) <= 10) Then
                                        If Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString) < 10 Then
                                            length = Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString)
                                        Else
                                            length = 10
                                        End If
                                        TierLimit = Val(GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT1_T" & i) & vbNullString) * length
                                        Copay10Days = TierLimit
                                    End If

                                    If (Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT1_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT1_T" & i) & vbNullString) <= 60) _
                                      Or (Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString) <= 60) Then
                                        If Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString) < 60 Then
                                            length = Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString)
                                        Else
                                            ' When interval 1 reaches day 60 or later, the length
                                            ' comes from the constant
                                            ' cMOOPCostLimit_B8b_TheraRadiol_Amt_ManVol rather
                                            ' than a literal window size.
                                            length = cMOOPCostLimit_B8b_TheraRadiol_Amt_ManVol
                                        End If
                                        TierLimit = Val(GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT1_T" & i) & vbNullString) * length
                                        Copay60Days = TierLimit
                                    End If

                                End If   '    INT1_T

                                ' Intervals 2 and 3 count only their own days inside the window:
                                ' end minus begin plus 1, or window end minus begin plus 1 when
                                ' they run past the window. Example: interval 2 at $50 for days 6
                                ' to 20 adds 1 day ($50) to the 6-day total, 5 days ($250) to the
                                ' 10-day total and 15 days ($750) to the 60-day total.
                                If Val(GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT2_T" & i) & vbNullString) > 0 Then
                                    ' Interval 2
                                    If (Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) <= 6) _
                                      Or (Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) <= 6) Then    ' start date  or end date is < 6 then 
                                        If Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) < 6 Then
                                            length = Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) - Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) + 1
                                        Else
                                            length = 6 - Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) + 1
                                        End If
                                        TierLimit = Val(GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT2_T" & i) & vbNullString) * length
                                        Upgrades6Days = Upgrades6Days + TierLimit
                                    End If

                                    If (Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) <= 10) _
                                      Or (Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) <= 10) Then
                                        If Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) < 10 Then
                                            length = Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) - Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) + 1
                                        Else
                                            length = 10 - Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) + 1
                                        End If
                                        TierLimit = Val(GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT2_T" & i) & vbNullString) * length
                                        Copay10Days = Copay10Days + TierLimit
                                    End If

                                    If (Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) <= 60) _
                                      Or (Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) <= 60) Then
                                        If Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) < 60 Then
                                            length = Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) - Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) + 1
                                        Else
                                            length = 60 - Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) + 1
                                        End If
                                        TierLimit = Val(GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT2_T" & i) & vbNullString) * length
                                        Copay60Days = Copay60Days + TierLimit
                                    End If

                                End If   '    INT2_T

                                ' Interval 3 uses the same clipping as interval 2 and adds onto
                                ' the same three totals.
                                If Val(GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT3_T" & i) & vbNullString) > 0 Then
                                    ' Interval 3
                                    If (Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) <= 6) _
                                      Or (Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) <= 6) Then    ' start date  or end date is < 6 then 
                                        If Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) < 6 Then
                                            length = Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) - Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) + 1
                                        Else
                                            length = 6 - Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) + 1
                                        End If
                                        TierLimit = Val(GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT3_T" & i) & vbNullString) * length
                                        Upgrades6Days = Upgrades6Days + TierLimit
                                    End If

                                    If (Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) <= 10) _
                                      Or (Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) <= 10) Then
                                        If Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) < 10 Then
                                            length = Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) - Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) + 1
                                        Else
                                            length = 10 - Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) + 1
                                        End If
                                        TierLimit = Val(GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT3_T" & i) & vbNullString) * length
                                        Copay10Days = Copay10Days + TierLimit
                                    End If

                                    If (Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) <= 60) _
                                      Or (Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) <= 60) Then
                                        If Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) < 60 Then
                                            length = Val(GetValidateValue("PBP_B1A_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) - Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) + 1
                                        Else
                                            length = 60 - Val(GetValidateValue("PBP_B1A_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) + 1
                                        End If
                                        TierLimit = Val(GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT3_T" & i) & vbNullString) * length
                                        Copay60Days = Copay60Days + TierLimit
                                    End If

                                End If   '    INT3_T

                                ' Each total is compared with >, so a total exactly equal to the
                                ' limit passes. Messages go to the tier's copayment interval-count
                                ' field and quote both the limit and the computed total.
                                If Upgrades6Days > moopcostlimit6Day Then
                                    Fill_Warn_Array(locvars, "PBP_B1A_COPAY_MCS_INT_NUM_T" & i, "Tier " & i & ": Inpatient Hospital-Acute copayment cost sharing for 6 Days must be less than $" & moopcostlimit6Day & ". Currently, the Inpatient copayment cost sharing entered for 6 days is $" & Upgrades6Days & ".", errormsgtype, ErrorCollection)
                                End If

                                ' The 10-day total applies to both plan kinds, using the _Man or
                                ' _Vol constant chosen above.
                                If Copay10Days > MOOPCostLimit10Day Then
                                    Fill_Warn_Array(locvars, "PBP_B1A_COPAY_MCS_INT_NUM_T" & i, "Tier " & i & ": Inpatient Hospital-Acute copayment cost sharing for 10 Days must be less than $" & MOOPCostLimit10Day & ". Currently, the Inpatient copayment cost sharing entered for 10 days is $" & Copay10Days & ".", errormsgtype, ErrorCollection)
                                End If

                                ' Managed care only
                                If Copay60Days > MoopCostLimit60Day And CADPlanType = True Then
                                    Fill_Warn_Array(locvars, "PBP_B1A_COPAY_MCS_INT_NUM_T" & i, "Tier " & i & ": Inpatient Hospital-Acute copayment cost sharing for 60 Days must be less than $" & MoopCostLimit60Day & ". Currently, the Inpatient copayment cost sharing entered for 60 days is $" & Copay60Days & ".", errormsgtype, ErrorCollection)
                                End If

                            End If 'CADPlanType

                        End If 'copayflag
                    End If
                Next
            End If

            ' for additional Days
            If Trim(GetValidateValue("PBP_B1A_AD_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                TierNum = CInt(Val(Trim(GetValidateValue("PBP_B1A_AD_COST_VARY_TIER_NUM") & vbNullString)))
            Else
                TierNum = 1
            End If
            If TierNum >= 1 Then
                For i = 1 To TierNum
                    ' Additional-days copayment intervals follow the coinsurance pattern above:
                    ' the description limit must be answered and more than one interval declared.
                    ' There are no percent caps here.
                    If Trim(GetValidateValue("PBP_B1A_BENDESC_LIM_AD")) <> vbNullString And Trim(GetValidateValue("PBP_B1A_COPAY_AD_INTRVL_NUM_T" & i)) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1A_COPAY_AD_INTRVL_NUM_T" & i))) > 1 Then
                        tempcoll = New Collection
                        Fill_Interval_Collection(tempcoll, "PBP_B1A_COPAY_AD_BGND_INT1_T" & i, "PBP_B1A_COPAY_AD_ENDD_INT1_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1A_COPAY_AD_BGND_INT2_T" & i, "PBP_B1A_COPAY_AD_ENDD_INT2_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1A_COPAY_AD_BGND_INT3_T" & i, "PBP_B1A_COPAY_AD_ENDD_INT3_T" & i)
                        If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1A_COPAY_AD_INTRVL_NUM_T" & i))) - 1) * 2 = tempcoll.Count) Then
                            If Trim(GetValidateValue("PBP_B1A_BENDESC_LIM_AD")) = "1" Then
                                Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "91", "999", "Tier " & i & " Additional Days Copayment", "Day")
                            ElseIf Trim(GetValidateValue("PBP_B1A_BENDESC_LIM_AD")) = "2" Then
                                ' Same derivation as for coinsurance: a limit of N additional days
                                ' makes 91 + N − 1 the last allowed day.
                                Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "91", Str(91 + (Val(Trim(GetValidateValue("PBP_B1A_BENDESC_AMT_AD"))) - 1)), "Tier " & i & " Additional Days Copayment", "Day")
                            End If
                        End If
                        tempcoll = Nothing
                    End If
                Next
            End If

            'Copay non-medicare
            If Trim(GetValidateValue("PBP_B1A_COPAY_NMCS_INTRVL_NUM")) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1A_COPAY_NMCS_INTRVL_NUM"))) > 1 Then
                ' Non-Medicare-covered acute copayment intervals; as with the coinsurance version,
                ' the upper bound is left to the callee's default.
                tempcoll = New Collection
                Fill_Interval_Collection(tempcoll, "PBP_B1A_COPAY_NMCS_BGND_NTRVL1", "PBP_B1A_COPAY_NMCS_ENDD_NTRVL1")
                Fill_Interval_Collection(tempcoll, "PBP_B1A_COPAY_NMCS_BGND_NTRVL2", "PBP_B1A_COPAY_NMCS_ENDD_NTRVL2")
                Fill_Interval_Collection(tempcoll, "PBP_B1A_COPAY_NMCS_BGND_NTRVL3", "PBP_B1A_COPAY_NMCS_ENDD_NTRVL3")

                If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1A_COPAY_NMCS_INTRVL_NUM"))) - 1) * 2 = tempcoll.Count) Then
                    Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", , "Non-Medicare-covered Copayment", "Day")
                End If
                tempcoll = Nothing
            End If

            'PERCENT SUM and/or AMOUNT SUM VALIDATION - coinsurance and copayment "per stay" for a specific tier equals sum of all individual intervals
            If Trim(GetValidateValue("PBP_B1A_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                ' Tier count for the sum checks. Each tier runs four Validate_PerStay_PerDay calls
                ' that together cover every pairing of a coinsurance or copayment total with
                ' coinsurance or copayment interval values.
                TierNum = CInt(Val(Trim(GetValidateValue("PBP_B1A_COST_VARY_TIER_NUM") & vbNullString)))
            Else
                TierNum = 1
            End If
            If TierNum >= 1 Then
                ' A False result records errmsg1 with warnmsgtype rather than errormsgtype, on the
                ' total field named in that call, so one tier can add up to four messages across
                ' two fields. The non-Medicare calls after the loop follow the same pattern
                ' without tiers.
                For i = 1 To TierNum
                    'Percent Adds up to 100%
                    If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1A_COINS_MCS_PCT_T" & i), GetValidateValue("PBP_B1A_COINS_MCS_PCT_INT1_T" & i), GetValidateValue("PBP_B1A_COINS_MCS_PCT_INT2_T" & i), GetValidateValue("PBP_B1A_COINS_MCS_PCT_INT3_T" & i)) Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_MCS_PCT_T" & i, errmsg1, warnmsgtype, ErrorCollection)
                    'Amount Adds up to Total Coinsurance
                    If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1A_COINS_MCS_PCT_T" & i), GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT1_T" & i), GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT2_T" & i), GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT3_T" & i)) Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_MCS_PCT_T" & i, errmsg1, warnmsgtype, ErrorCollection)
                    'Copayment Amount Adds up to Total Copayment
                    If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1A_COPAY_MCS_AMT_T" & i), GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT1_T" & i), GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT2_T" & i), GetValidateValue("PBP_B1A_COPAY_MCS_AMT_INT3_T" & i)) Then Fill_Warn_Array(locvars, "PBP_B1A_COPAY_MCS_AMT_T" & i, errmsg1, warnmsgtype, ErrorCollection)
                    'Total Coinsurance Adds up to Per stay-based Percentages
                    If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1A_COPAY_MCS_AMT_T" & i), GetValidateValue("PBP_B1A_COINS_MCS_PCT_INT1_T" & i), GetValidateValue("PBP_B1A_COINS_MCS_PCT_INT2_T" & i), GetValidateValue("PBP_B1A_COINS_MCS_PCT_INT3_T" & i)) Then Fill_Warn_Array(locvars, "PBP_B1A_COPAY_MCS_AMT_T" & i, errmsg1, warnmsgtype, ErrorCollection)
                Next
            End If

            ' Non medicare - covered stay
            'Total Coinsurance Adds up to Per stay-based Percentages
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1A_COINS_NMCS_PCT"), GetValidateValue("PBP_B1A_COINS_NMCS_PCT_INTRVL1"), GetValidateValue("PBP_B1A_COINS_NMCS_PCT_INTRVL2"), GetValidateValue("PBP_B1A_COINS_NMCS_PCT_INTRVL3")) Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_NMCS_PCT", errmsg1, warnmsgtype, ErrorCollection)
            'Copayment Amount Adds up to Total Copayment
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1A_COINS_NMCS_PCT"), GetValidateValue("PBP_B1A_COPAY_NMCS_AMT_INTRVL1"), GetValidateValue("PBP_B1A_COPAY_NMCS_AMT_INTRVL2"), GetValidateValue("PBP_B1A_COPAY_NMCS_AMT_INTRVL3")) Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_NMCS_PCT", errmsg1, warnmsgtype, ErrorCollection)
            'Total Copayments Adds up to Per stay-based Amounts
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1A_COPAY_NMCS_AMT"), GetValidateValue("PBP_B1A_COPAY_NMCS_AMT_INTRVL1"), GetValidateValue("PBP_B1A_COPAY_NMCS_AMT_INTRVL2"), GetValidateValue("PBP_B1A_COPAY_NMCS_AMT_INTRVL3")) Then Fill_Warn_Array(locvars, "PBP_B1A_COPAY_NMCS_AMT", errmsg1, warnmsgtype, ErrorCollection)
            'total Coinsurance Adds up to Per stay-based Percentages
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1A_COPAY_NMCS_AMT"), GetValidateValue("PBP_B1A_COINS_NMCS_PCT_INTRVL1"), GetValidateValue("PBP_B1A_COINS_NMCS_PCT_INTRVL2"), GetValidateValue("PBP_B1A_COINS_NMCS_PCT_INTRVL3")) Then Fill_Warn_Array(locvars, "PBP_B1A_COPAY_NMCS_AMT", errmsg1, warnmsgtype, ErrorCollection)

            ' One unique validation under Full Benefit
            If Trim(GetValidateValue("PBP_B1A_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                'Check for Tier 2 being selected as the lowest cost tier when three tier are offered - if so - give warning message
                If Trim(GetValidateValue("PBP_B1A_COST_VARY_TIER_NUM") & vbNullString) = "3" And Trim(GetValidateValue("PBP_B1A_COST_VARY_LOW_TIER") & vbNullString) = "2" Then Fill_Warn_Array(locvars, "PBP_B1A_COST_VARY_LOW_TIER", "Tier 2 cannot be selected for the lowest cost tier when three tiers are offered.  Tier 1 or Tier 3 must be selected for the lowest cost tier.", errormsgtype, ErrorCollection)

                'Validate that Medicare-covered cost shares are only selected in one Tier
                counter = 0
                ' Tiers 1 to 3 are always inspected, whatever the declared tier count. Each tier
                ' with either Medicare-defined flag at "1" adds one, and the field name moves to
                ' that tier, preferring the coinsurance flag. Example: tier 1 copayment flag and
                ' tier 3 coinsurance flag both "1" give a counter of 2 and a message on
                ' PBP_B1A_MC_COINS_CSTSHR_YN_T3.
                TotalsCountFieldName = vbNullString

                If Trim(GetValidateValue("PBP_B1A_MC_COINS_CSTSHR_YN_T1") & vbNullString) = "1" Or Trim(GetValidateValue("PBP_B1A_MC_COPAY_CSTSHR_YN_T1") & vbNullString) = "1" Then
                    counter = counter + 1

                    If Trim(GetValidateValue("PBP_B1A_MC_COINS_CSTSHR_YN_T1") & vbNullString) = "1" Then
                        TotalsCountFieldName = "PBP_B1A_MC_COINS_CSTSHR_YN_T1"
                    Else
                        TotalsCountFieldName = "PBP_B1A_MC_COPAY_CSTSHR_YN_T1"
                    End If
                End If

                If Trim(GetValidateValue("PBP_B1A_MC_COINS_CSTSHR_YN_T2") & vbNullString) = "1" Or Trim(GetValidateValue("PBP_B1A_MC_COPAY_CSTSHR_YN_T2") & vbNullString) = "1" Then
                    counter = counter + 1

                    If Trim(GetValidateValue("PBP_B1A_MC_COINS_CSTSHR_YN_T2") & vbNullString) = "1" Then
                        TotalsCountFieldName = "PBP_B1A_MC_COINS_CSTSHR_YN_T2"
                    Else
                        TotalsCountFieldName = "PBP_B1A_MC_COPAY_CSTSHR_YN_T2"
                    End If
                End If

                If Trim(GetValidateValue("PBP_B1A_MC_COINS_CSTSHR_YN_T3") & vbNullString) = "1" Or Trim(GetValidateValue("PBP_B1A_MC_COPAY_CSTSHR_YN_T3") & vbNullString) = "1" Then
                    counter = counter + 1

                    If Trim(GetValidateValue("PBP_B1A_MC_COINS_CSTSHR_YN_T3") & vbNullString) = "1" Then
                        TotalsCountFieldName = "PBP_B1A_MC_COINS_CSTSHR_YN_T3"
                    Else
                        TotalsCountFieldName = "PBP_B1A_MC_COPAY_CSTSHR_YN_T3"
                    End If
                End If

                ' Zero or one flagged tier passes; only two or more are an error.
                If counter > 1 Then
                    Fill_Warn_Array(locvars, TotalsCountFieldName, "Medicare-defined cost sharing can only be selected for one Tier.", errormsgtype, ErrorCollection)
                End If
            End If

            ' When Medicare-covered cost sharing is tiered, the non-Medicare structure may not be
            ' set to follow it. Coinsurance and copayment are checked separately, so each gets its
            ' own message and field.
            If Trim(GetValidateValue("PBP_B1A_COST_VARY_TIERS_YN") & vbNullString) = "1" And Trim(GetValidateValue("PBP_B1A_COINS_NMCS_STRUC_YN") & vbNullString) = "1" Then
                Fill_Warn_Array(locvars, "PBP_B1A_COINS_NMCS_STRUC_YN", "Non-Medicare-covered coinsurance cannot be same as Medicare-covered cost sharing when the Medicare-covered cost sharing is tiered.", errormsgtype, ErrorCollection)
            End If

            If Trim(GetValidateValue("PBP_B1A_COST_VARY_TIERS_YN") & vbNullString) = "1" And Trim(GetValidateValue("PBP_B1A_COPAY_NMCS_STRUC_YN") & vbNullString) = "1" Then
                Fill_Warn_Array(locvars, "PBP_B1A_COPAY_NMCS_STRUC_YN", "Non-Medicare-covered copayment cannot be same as Medicare-covered cost sharing when the Medicare-covered cost sharing is tiered.", errormsgtype, ErrorCollection)
            End If

            ' Tiering is only rejected when all three plan flags read earlier are "1"; if any one
            ' of them differs, tiering is allowed.
            If Trim(GetValidateValue("PBP_B1A_COST_VARY_TIERS_YN") & vbNullString) = "1" And SpecialNeedsFlag = "1" And SNPPct = "1" And DSNPzerodollar = "1" Then
                Fill_Warn_Array(locvars, "PBP_B1A_COST_VARY_TIERS_YN", "$0 SNPs cannot tier the Medicare-covered cost sharing.", errormsgtype, ErrorCollection)
            End If

        End If '  IF MEDICARE BENEFIT

        '---------------------------------
        'Section B1 Part B only
        '---------------------------------
        If BenefitPlanType = "2" Then
            ' Part B only acute has no tiers. As in the full-benefit branch, the check needs both
            ' cost shares answered "1" and a blank note. It then requires a coinsurance percent or
            ' more than one coinsurance interval, together with a copayment amount or more than
            ' one copayment interval.
            If Trim(GetValidateValue("PBP_B1A_COINS_YN_BONLY")) = "1" And Trim(GetValidateValue("PBP_B1A_COPAY_YN_BONLY")) = "1" And Trim(GetValidateValue("PBP_B1A_NOTES_BONLY") & vbNullString) = vbNullString Then
                locNote_FieldName = "PBP_B1A_NOTES_BONLY"
                If (Val(Trim(GetValidateValue("PBP_B1A_COINS_PCT_BONLY") & vbNullString)) > 0 _
                   Or Val(Trim(GetValidateValue("PBP_B1A_COINS_PS_NUM_BONLY") & vbNullString)) > 1) _
                  And (Val(Trim(GetValidateValue("PBP_B1A_COPAY_AMT_PS_BONLY") & vbNullString)) > 0 _
                   Or Val(Trim(GetValidateValue("PBP_B1A_COPAY_PS_NUM_BONLY") & vbNullString)) > 1) Then
                    Fill_Warn_Array(locvars, locNote_FieldName, "You must provide a note of explanation when entering both a copayment and coinsurance for Inpatient Hospital-Acute Services.", errormsgtype, ErrorCollection)
                End If
            End If

            ' Psych Part B only mirrors the acute rule, using its own fields and notes field.
            If Trim(GetValidateValue("PBP_B1B_COINS_YN_BONLY")) = "1" And Trim(GetValidateValue("PBP_B1B_COPAY_YN_BONLY")) = "1" And Trim(GetValidateValue("PBP_B1B_NOTES_BONLY") & vbNullString) = vbNullString Then
                locNote_FieldName = "PBP_B1B_NOTES_BONLY"
                If (Val(Trim(GetValidateValue("PBP_B1B_COINS_PCT_BONLY") & vbNullString)) > 0 _
                   Or Val(Trim(GetValidateValue("PBP_B1B_COINS_PS_NUM_BONLY") & vbNullString)) > 1) _
                  And (Val(Trim(GetValidateValue("PBP_B1B_COPAY_AMT_PS_BONLY") & vbNullString)) > 0 _
                   Or Val(Trim(GetValidateValue("PBP_B1B_COPAY_PS_NUM_BONLY") & vbNullString)) > 1) Then
                    Fill_Warn_Array(locvars, locNote_FieldName, "You must provide a note of explanation when entering both a copayment and coinsurance for Inpatient Hospital Psychiatric Services.", errormsgtype, ErrorCollection)
                End If
            End If

            'PERCENTAGE VALIDATION
            'EditCheck 376
            If Trim(GetValidateValue("PBP_B1A_COINS_PCT_BONLY")) <> vbNullString And Val(GetValidateValue("PBP_B1A_COINS_PCT_BONLY")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_PCT_BONLY", errmsgpercent, errormsgtype, ErrorCollection) 'EditCheck 376

            'Editcheck 228
            If Trim(GetValidateValue("PBP_B1B_MAXPLAN_TYPE_BONLY")) & vbNullString = "1" Then
                ' Works like the max-enrollee dependency below: a psych plan-coverage type of "1"
                ' requires the acute answer to be "1". The concatenation happens before the
                ' comparison, so the trimmed text is what gets compared.
                If Trim(GetValidateValue("PBP_B1A_MAXPLAN_YN_BONLY")) & vbNullString <> "1" Then
                    Fill_Warn_Array(locvars, "PBP_B1A_MAXPLAN_YN_BONLY", "Must be Yes if Inpatient Psychiatric Hospital Maximum Plan Benefit Coverage Cost is covered under Inpatient Acute Hospital Maximum Plan Benefit Coverage Cost.", errormsgtype, ErrorCollection)
                End If
            End If
            'Editcheck 229
            If Trim(GetValidateValue("PBP_B1B_MAXENR_TYPE_BONLY")) & vbNullString = "1" Then
                ' A psych max-enrollee type of "1" requires the acute max-enrollee answer to be
                ' "1"; the message goes on the acute field.
                If Trim(GetValidateValue("PBP_B1A_MAXENR_YN_BONLY")) & vbNullString <> "1" Then
                    Fill_Warn_Array(locvars, "PBP_B1A_MAXENR_YN_BONLY", "Must be Yes if Inpatient Psychiatric Hospital Maximum Enrollee Out-of-Pocket Cost is covered under Inpatient Acute Hospital Maximum Enrollee Out-of-Pocket Cost.", errormsgtype, ErrorCollection)
                End If
            End If

            'INTERVAL VALIDATION
            'Coinsurance on a "per stay" basis must always have at least one interval listed.  
            'Coinsurance on a "per stay" basis must always have at least two intervals listed when additional intervals are noted.
            'Start day must be less than end day for any specific interval
            'There cannot be any overlap of intervals for the same benefit cost sharing type

            If Trim(GetValidateValue("PBP_B1A_BENDESC_ULIM_BONLY")) <> vbNullString And Trim(GetValidateValue("PBP_B1A_COINS_PS_NUM_BONLY")) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1A_COINS_PS_NUM_BONLY"))) > 1 Then
                ' Part B only coinsurance intervals are checked only when the coverage limit is
                ' answered and more than one interval is declared. Each percent above 100 is
                ' reported on its own field, and a blank percent is skipped.
                If Trim(GetValidateValue("PBP_B1A_COINS_PS_PCT1_BONLY")) <> vbNullString And Val(GetValidateValue("PBP_B1A_COINS_PS_PCT1_BONLY")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_PS_PCT1_BONLY", errmsgpercent, errormsgtype, ErrorCollection) 'EditCheck 373
                If Trim(GetValidateValue("PBP_B1A_COINS_PS_PCT2_BONLY")) <> vbNullString And Val(GetValidateValue("PBP_B1A_COINS_PS_PCT2_BONLY")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_PS_PCT2_BONLY", errmsgpercent, errormsgtype, ErrorCollection) 'EditCheck 373
                If Trim(GetValidateValue("PBP_B1A_COINS_PS_PCT3_BONLY")) <> vbNullString And Val(GetValidateValue("PBP_B1A_COINS_PS_PCT3_BONLY")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_PS_PCT3_BONLY", errmsgpercent, errormsgtype, ErrorCollection) 'EditCheck 373
                tempcoll = New Collection
                Fill_Interval_Collection(tempcoll, "PBP_B1A_COINS_PS_BGND1_BONLY", "PBP_B1A_COINS_PS_ENDD1_BONLY")
                Fill_Interval_Collection(tempcoll, "PBP_B1A_COINS_PS_BGND2_BONLY", "PBP_B1A_COINS_PS_ENDD2_BONLY")
                Fill_Interval_Collection(tempcoll, "PBP_B1A_COINS_PS_BGND3_BONLY", "PBP_B1A_COINS_PS_ENDD3_BONLY")
                ' Unlimited coverage ("1") allows days 1 to 999. Limited coverage ("2") uses the
                ' entered day count, trimmed, as the last allowed day, so 30 days means intervals
                ' within days 1 to 30.
                If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1A_COINS_PS_NUM_BONLY"))) - 1) * 2 = tempcoll.Count) Then
                    If Trim(GetValidateValue("PBP_B1A_BENDESC_ULIM_BONLY")) = "1" Then
                        Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", "999", "Coinsurance", "Day")
                    ElseIf Trim(GetValidateValue("PBP_B1A_BENDESC_ULIM_BONLY")) = "2" Then
                        Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", Trim(GetValidateValue("PBP_B1A_BENDESC_AMT_DAYS_BONLY")), "Coinsurance", "Day")
                    End If
                End If
                tempcoll = Nothing
            End If

            ' Copayment intervals use the same limit answer and the same bounds as coinsurance.
            If Trim(GetValidateValue("PBP_B1A_BENDESC_ULIM_BONLY")) <> vbNullString And Trim(GetValidateValue("PBP_B1A_COPAY_PS_NUM_BONLY")) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1A_COPAY_PS_NUM_BONLY"))) > 1 Then
                tempcoll = New Collection
                Fill_Interval_Collection(tempcoll, "PBP_B1A_COPAY_PS_BGND1_BONLY", "PBP_B1A_COPAY_PS_ENDD1_BONLY")
                Fill_Interval_Collection(tempcoll, "PBP_B1A_COPAY_PS_BGND2_BONLY", "PBP_B1A_COPAY_PS_ENDD2_BONLY")
                Fill_Interval_Collection(tempcoll, "PBP_B1A_COPAY_PS_BGND3_BONLY", "PBP_B1A_COPAY_PS_ENDD3_BONLY")

                If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1A_COPAY_PS_NUM_BONLY"))) - 1) * 2 = tempcoll.Count) Then
                    If Trim(GetValidateValue("PBP_B1A_BENDESC_ULIM_BONLY")) = "1" Then
                        Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", "999", "Copayment", "Day")
                    ElseIf Trim(GetValidateValue("PBP_B1A_BENDESC_ULIM_BONLY")) = "2" Then
                        Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", Trim(GetValidateValue("PBP_B1A_BENDESC_AMT_DAYS_BONLY")), "Copayment ", "Day")
                    End If
                End If
                tempcoll = Nothing
            End If

            'Percent Adds up to 100%
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1A_COINS_PCT_BONLY"), GetValidateValue("PBP_B1A_COINS_PS_PCT1_BONLY"), GetValidateValue("PBP_B1A_COINS_PS_PCT2_BONLY"), GetValidateValue("PBP_B1A_COINS_PS_PCT3_BONLY")) Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_PCT_BONLY", errmsg1, warnmsgtype, ErrorCollection) 'EditCheck 380
            'Amount Adds up to Total Coinsurance
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1A_COINS_PCT_BONLY"), GetValidateValue("PBP_B1A_COPAY_PS_AMT1_BONLY"), GetValidateValue("PBP_B1A_COPAY_PS_AMT2_BONLY"), GetValidateValue("PBP_B1A_COPAY_PS_AMT3_BONLY")) Then Fill_Warn_Array(locvars, "PBP_B1A_COINS_PCT_BONLY", errmsg1, warnmsgtype, ErrorCollection) ' Editcheck 381
            'Copayment Amount Adds up to Total Copayment
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1A_COPAY_AMT_PS_BONLY"), GetValidateValue("PBP_B1A_COPAY_PS_AMT1_BONLY"), GetValidateValue("PBP_B1A_COPAY_PS_AMT2_BONLY"), GetValidateValue("PBP_B1A_COPAY_PS_AMT3_BONLY")) Then Fill_Warn_Array(locvars, "PBP_B1A_COPAY_AMT_PS_BONLY", errmsg1, warnmsgtype, ErrorCollection) ' editcheck 383
            'Total Coinsurance Adds up to Per stay-based Percentages
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1A_COPAY_AMT_PS_BONLY"), GetValidateValue("PBP_B1A_COINS_PS_PCT1_BONLY"), GetValidateValue("PBP_B1A_COINS_PS_PCT2_BONLY"), GetValidateValue("PBP_B1A_COINS_PS_PCT3_BONLY")) Then Fill_Warn_Array(locvars, "PBP_B1A_COPAY_AMT_PS_BONLY", errmsg1, warnmsgtype, ErrorCollection) ' Editcheck 382
        End If

        '---------------------------------
        'Section B1b - INPATIENT PSYCH (Full Benefit)
        '---------------------------------
        If BenefitPlanType = "1" Then

            'If both Medicare-covered and Additional Days are tiered, the number of tiers and the lowest cost tier must match
            If Trim(GetValidateValue("PBP_B1B_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString And Trim(GetValidateValue("PBP_B1B_AD_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                ' Psych repeats the acute tier-matching rules. These psych full-benefit rules are
                ' separated from the acute ones by the Part B only block above, but both run only
                ' for coverage "1".
                If Trim(GetValidateValue("PBP_B1B_COST_VARY_TIER_NUM") & vbNullString) <> Trim(GetValidateValue("PBP_B1B_AD_COST_VARY_TIER_NUM") & vbNullString) Then
                    Fill_Warn_Array(locvars, "PBP_B1B_COST_VARY_TIER_NUM", "If both Medicare-covered and Additional Days are tiered, the same number of tiers must be offered for both the Medicare-covered benefits and Additional Days.", errormsgtype, ErrorCollection)
                End If
                If Trim(GetValidateValue("PBP_B1B_AD_COST_VARY_LOW_TIER") & vbNullString) <> Trim(GetValidateValue("PBP_B1B_COST_VARY_LOW_TIER") & vbNullString) Then
                    Fill_Warn_Array(locvars, "PBP_B1B_AD_COST_VARY_LOW_TIER", "If both Medicare-covered and Additional Days are tiered, the lowest cost tier must be the same for both Medicare-covered benefits and Additional Days.", errormsgtype, ErrorCollection)
                End If
            End If

            'Validate that the maximum number of additional days is the same for every tier
            If Trim(GetValidateValue("PBP_B1B_AD_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                'Coinsurance
                Tier1Str = Nothing
                Tier2Str = Nothing
                Tier3Str = Nothing
                Tier2FieldName = Nothing
                Tier3FieldName = Nothing
                ' Same walk as for acute, taking the last filled end day for each tier, over the
                ' psych additional-days coinsurance fields.
                If GetValidateValue("PBP_B1B_COINS_AD_ENDD_INT3_T1") <> vbNullString Then
                    Tier1Str = GetValidateValue("PBP_B1B_COINS_AD_ENDD_INT3_T1")
                ElseIf GetValidateValue("PBP_B1B_COINS_AD_ENDD_INT2_T1") <> vbNullString Then
                    Tier1Str = GetValidateValue("PBP_B1B_COINS_AD_ENDD_INT2_T1")
                Else
                    Tier1Str = GetValidateValue("PBP_B1B_COINS_AD_ENDD_INT1_T1")
                End If
                If GetValidateValue("PBP_B1B_COINS_AD_ENDD_INT3_T2") <> vbNullString Then
                    Tier2Str = GetValidateValue("PBP_B1B_COINS_AD_ENDD_INT3_T2")
                    Tier2FieldName = "PBP_B1B_COINS_AD_ENDD_INT3_T2"
                ElseIf GetValidateValue("PBP_B1B_COINS_AD_ENDD_INT2_T2") <> vbNullString Then
                    Tier2Str = GetValidateValue("PBP_B1B_COINS_AD_ENDD_INT2_T2")
                    Tier2FieldName = "PBP_B1B_COINS_AD_ENDD_INT2_T2"
                Else
                    Tier2Str = GetValidateValue("PBP_B1B_COINS_AD_ENDD_INT1_T2")
                    Tier2FieldName = "PBP_B1B_COINS_AD_ENDD_INT1_T2"
                End If
                If GetValidateValue("PBP_B1B_COINS_AD_ENDD_INT3_T3") <> vbNullString Then
                    Tier3Str = GetValidateValue("PBP_B1B_COINS_AD_ENDD_INT3_T3")
                    Tier3FieldName = "PBP_B1B_COINS_AD_ENDD_INT3_T3"
                ElseIf GetValidateValue("PBP_B1B_COINS_AD_ENDD_INT2_T3") <> vbNullString Then
                    Tier3Str = GetValidateValue("PBP_B1B_COINS_AD_ENDD_INT2_T3")
                    Tier3FieldName = "PBP_B1B_COINS_AD_ENDD_INT2_T3"
                Else
                    Tier3Str = GetValidateValue("PBP_B1B_COINS_AD_ENDD_INT1_T3")
                    Tier3FieldName = "PBP_B1B_COINS_AD_ENDD_INT1_T3"
                End If
                ' Tier 1 is the reference when it has a value; otherwise tier 3 is compared with
                ' tier 2.
                If Tier1Str <> vbNullString Then
                    If Tier2Str <> vbNullString Then
                        If Tier1Str <> Tier2Str Then
                            Fill_Warn_Array(locvars, Tier2FieldName, "The maximum number of additional days for Tier 2 must equal the maximum number of days entered for Tier 1.", errormsgtype, ErrorCollection)
                        End If
                    End If
                    If Tier3Str <> vbNullString Then
                        If Tier1Str <> Tier3Str Then
                            Fill_Warn_Array(locvars, Tier3FieldName, "The maximum number of additional days for Tier 3 must equal the maximum number of days entered for Tier 1.", errormsgtype, ErrorCollection)
                        End If
                    End If
                Else
                    If Tier2Str <> vbNullString Then
                        If Tier3Str <> vbNullString Then
                            If Tier2Str <> Tier3Str Then
                                Fill_Warn_Array(locvars, Tier3FieldName, "The maximum number of additional days for Tier 3 must equal the maximum number of days entered for Tier 2.", errormsgtype, ErrorCollection)
                            End If
                        End If
                    End If
                End If

                'Copayment
                Tier1Str = Nothing
                Tier2Str = Nothing
                Tier3Str = Nothing
                Tier2FieldName = Nothing
                Tier3FieldName = Nothing
                ' Psych copayment additional days get the same check, independent of the
                ' coinsurance result.
                If GetValidateValue("PBP_B1B_COPAY_AD_ENDD_INT3_T1") <> vbNullString Then
                    Tier1Str = GetValidateValue("PBP_B1B_COPAY_AD_ENDD_INT3_T1")
                ElseIf GetValidateValue("PBP_B1B_COPAY_AD_ENDD_INT2_T1") <> vbNullString Then
                    Tier1Str = GetValidateValue("PBP_B1B_COPAY_AD_ENDD_INT2_T1")
                Else
                    Tier1Str = GetValidateValue("PBP_B1B_COPAY_AD_ENDD_INT1_T1")
                End If
                If GetValidateValue("PBP_B1B_COPAY_AD_ENDD_INT3_T2") <> vbNullString Then
                    Tier2Str = GetValidateValue("PBP_B1B_COPAY_AD_ENDD_INT3_T2")
                    Tier2FieldName = "PBP_B1B_COPAY_AD_ENDD_INT3_T2"
                ElseIf GetValidateValue("PBP_B1B_COPAY_AD_ENDD_INT2_T2") <> vbNullString Then
                    Tier2Str = GetValidateValue("PBP_B1B_COPAY_AD_ENDD_INT2_T2")
                    Tier2FieldName = "PBP_B1B_COPAY_AD_ENDD_INT2_T2"
                Else
                    Tier2Str = GetValidateValue("PBP_B1B_COPAY_AD_ENDD_INT1_T2")
                    Tier2FieldName = "PBP_B1B_COPAY_AD_ENDD_INT1_T2"
                End If
                If GetValidateValue("PBP_B1B_COPAY_AD_ENDD_INT3_T3") <> vbNullString Then
                    Tier3Str = GetValidateValue("PBP_B1B_COPAY_AD_ENDD_INT3_T3")
                    Tier3FieldName = "PBP_B1B_COPAY_AD_ENDD_INT3_T3"
                ElseIf GetValidateValue("PBP_B1B_COPAY_AD_ENDD_INT2_T3") <> vbNullString Then
                    Tier3Str = GetValidateValue("PBP_B1B_COPAY_AD_ENDD_INT2_T3")
                    Tier3FieldName = "PBP_B1B_COPAY_AD_ENDD_INT2_T3"
                Else
                    Tier3Str = GetValidateValue("PBP_B1B_COPAY_AD_ENDD_INT1_T3")
                    Tier3FieldName = "PBP_B1B_COPAY_AD_ENDD_INT1_T3"
                End If
                If Tier1Str <> vbNullString Then
                    If Tier2Str <> vbNullString Then
                        If Tier1Str <> Tier2Str Then
                            Fill_Warn_Array(locvars, Tier2FieldName, "The maximum number of additional days for Tier 2 must equal the maximum number of days entered for Tier 1.", errormsgtype, ErrorCollection)
                        End If
                    End If
                    If Tier3Str <> vbNullString Then
                        If Tier1Str <> Tier3Str Then
                            Fill_Warn_Array(locvars, Tier3FieldName, "The maximum number of additional days for Tier 3 must equal the maximum number of days entered for Tier 1.", errormsgtype, ErrorCollection)
                        End If
                    End If
                Else
                    If Tier2Str <> vbNullString Then
                        If Tier3Str <> vbNullString Then
                            If Tier2Str <> Tier3Str Then
                                Fill_Warn_Array(locvars, Tier3FieldName, "The maximum number of additional days for Tier 3 must equal the maximum number of days entered for Tier 2.", errormsgtype, ErrorCollection)
                            End If
                        End If
                    End If
                End If
            End If

            'PERCENTAGE VALIDATION
            MCargs = New Object() {"Stay", 50}
            ' MCargs was left at "Day" by the acute section, so it is reset to "Stay" for the
            ' psych per-stay caps. Unlike acute, these messages point at each tier's own percent
            ' field.
            If Val(GetValidateValue("PBP_B1B_COINS_MCS_PCT_T1")) > 50 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_MCS_PCT_T1", "Tier 1: " & String.Format(MCerrmsgpercent, MCargs), errormsgtype, ErrorCollection)
            If Val(GetValidateValue("PBP_B1B_COINS_MCS_PCT_T2")) > 50 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_MCS_PCT_T2", "Tier 2: " & String.Format(MCerrmsgpercent, MCargs), errormsgtype, ErrorCollection)
            If Val(GetValidateValue("PBP_B1B_COINS_MCS_PCT_T3")) > 50 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_MCS_PCT_T3", "Tier 3: " & String.Format(MCerrmsgpercent, MCargs), errormsgtype, ErrorCollection)
            ' Non-Medicare-covered psych coinsurance is capped at 100, not 50.
            If Val(GetValidateValue("PBP_B1B_COINS_PCT_NMCS")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_PCT_NMCS", errmsgpercent, errormsgtype, ErrorCollection)

            'INTERVAL VALIDATION
            'Both Original Medicare and Additional Days - 
            '        Intervals - Check Interval numbers
            '                  - check start day and end day to make sure there is no overlap
            '                  - check to make sure start day is less than end day
            If Trim(GetValidateValue("PBP_B1B_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                TierNum = CInt(Val(Trim(GetValidateValue("PBP_B1B_COST_VARY_TIER_NUM") & vbNullString)))
            Else
                TierNum = 1
            End If
            ' Switches back to "Day" for the per-interval percent caps of each tier.
            MCargs = New Object() {"Day", 50}
            If TierNum >= 1 Then
                For i = 1 To TierNum
                    ' Interval checks need more than one declared interval, as for acute.
                    If Trim(GetValidateValue("PBP_B1B_COINS_MCS_INT_NUM_T" & i)) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1B_COINS_MCS_INT_NUM_T" & i))) > 1 Then
                        'Inpatient Psych is Tier dependent
                        If Val(GetValidateValue("PBP_B1B_COINS_MCS_PCT_INT1_T" & i)) > 50 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_MCS_PCT_INT1_T" & i, "Tier " & i & ": " & String.Format(MCerrmsgpercent, MCargs), errormsgtype, ErrorCollection)
                        If Val(GetValidateValue("PBP_B1B_COINS_MCS_PCT_INT2_T" & i)) > 50 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_MCS_PCT_INT2_T" & i, "Tier " & i & ": " & String.Format(MCerrmsgpercent, MCargs), errormsgtype, ErrorCollection)
                        If Val(GetValidateValue("PBP_B1B_COINS_MCS_PCT_INT3_T" & i)) > 50 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_MCS_PCT_INT3_T" & i, "Tier " & i & ": " & String.Format(MCerrmsgpercent, MCargs), errormsgtype, ErrorCollection)

                        ' Collected pairs are range-checked only when their count matches the
                        ' declared interval count, as in the acute section.
                        tempcoll = New Collection
                        Fill_Interval_Collection(tempcoll, "PBP_B1B_COINS_MCS_BGND_INT1_T" & i, "PBP_B1B_COINS_MCS_ENDD_INT1_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1B_COINS_MCS_BGND_INT2_T" & i, "PBP_B1B_COINS_MCS_ENDD_INT2_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1B_COINS_MCS_BGND_INT3_T" & i, "PBP_B1B_COINS_MCS_ENDD_INT3_T" & i)
                        If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1B_COINS_MCS_INT_NUM_T" & i))) - 1) * 2 = tempcoll.Count) Then
                            ' Medicare-covered psych days are also validated between day "1" and
                            ' day "90", with a tier-numbered label.
                            Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", "90", "Tier " & i & ": Medicare-covered Coinsurance", "Day")
                        End If
                        tempcoll = Nothing
                    End If
                Next
            End If

            If Trim(GetValidateValue("PBP_B1B_AD_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                TierNum = CInt(Val(Trim(GetValidateValue("PBP_B1B_AD_COST_VARY_TIER_NUM") & vbNullString)))
            Else
                TierNum = 1
            End If
            If TierNum >= 1 Then
                For i = 1 To TierNum
                    'Inpatient Psych is Tier dependent COINS
                    If Trim(GetValidateValue("PBP_B1B_BENDESC_LIM_AD")) <> vbNullString And Trim(GetValidateValue("PBP_B1B_COINS_AD_INTRVL_NUM_T" & i)) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1B_COINS_AD_INTRVL_NUM_T" & i))) > 1 Then
                        ' Psych additional-days percents above 100 use plain errmsgpercent with no
                        ' tier prefix, unlike acute.
                        If Val(GetValidateValue("PBP_B1B_COINS_AD_PCT_INT1_T" & i)) > 100 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_AD_PCT_INT1_T" & i, errmsgpercent, errormsgtype, ErrorCollection)
                        If Val(GetValidateValue("PBP_B1B_COINS_AD_PCT_INT2_T" & i)) > 100 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_AD_PCT_INT2_T" & i, errmsgpercent, errormsgtype, ErrorCollection)
                        If Val(GetValidateValue("PBP_B1B_COINS_AD_PCT_INT3_T" & i)) > 100 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_AD_PCT_INT3_T" & i, errmsgpercent, errormsgtype, ErrorCollection)

                        tempcoll = New Collection
                        Fill_Interval_Collection(tempcoll, "PBP_B1B_COINS_AD_BGND_INT1_T" & i, "PBP_B1B_COINS_AD_ENDD_INT1_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1B_COINS_AD_BGND_INT2_T" & i, "PBP_B1B_COINS_AD_ENDD_INT2_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1B_COINS_AD_BGND_INT3_T" & i, "PBP_B1B_COINS_AD_ENDD_INT3_T" & i)
                        If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1B_COINS_AD_INTRVL_NUM_T" & i))) - 1) * 2 = tempcoll.Count) Then
                            If Trim(GetValidateValue("PBP_B1B_BENDESC_LIM_AD")) = "1" Then
                                ' Unlimited psych additional days allow days 91 to 999.
                                Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "91", "999", "Additional Days Coinsurance", "Day")
                            ElseIf Trim(GetValidateValue("PBP_B1B_BENDESC_LIM_AD")) = "2" Then
                                ' Limited psych additional days end on day 91 + count − 1.
                                ' Example: a count of 30 gives day 120.
                                Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "91", Str(91 + (Val(Trim(GetValidateValue("PBP_B1B_BENDESC_AMT_AD"))) - 1)), "Additional Days Coinsurance", "Day")
                            End If
                        End If
                        tempcoll = Nothing
                    End If
                Next
            End If

            ' Tier Independent code 
            If Trim(GetValidateValue("PBP_B1B_COINS_NMCS_INTRVL_NUM")) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1B_COINS_NMCS_INTRVL_NUM"))) > 1 Then
                ' Non-Medicare psych coinsurance interval percents are capped at 100.
                If Val(GetValidateValue("PBP_B1B_COINS_NMCS_PCT_INTRVL1")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_NMCS_PCT_INTRVL1", errmsgpercent, errormsgtype, ErrorCollection)
                If Val(GetValidateValue("PBP_B1B_COINS_NMCS_PCT_INTRVL2")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_NMCS_PCT_INTRVL2", errmsgpercent, errormsgtype, ErrorCollection)
                If Val(GetValidateValue("PBP_B1B_COINS_NMCS_PCT_INTRVL3")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_NMCS_PCT_INTRVL3", errmsgpercent, errormsgtype, ErrorCollection)
                tempcoll = New Collection
                Fill_Interval_Collection(tempcoll, "PBP_B1B_COINS_NMCS_BGND_NTRVL1", "PBP_B1B_COINS_NMCS_ENDD_NTRVL1")
                Fill_Interval_Collection(tempcoll, "PBP_B1B_COINS_NMCS_BGND_NTRVL2", "PBP_B1B_COINS_NMCS_ENDD_NTRVL2")
                Fill_Interval_Collection(tempcoll, "PBP_B1B_COINS_NMCS_BGND_NTRVL3", "PBP_B1B_COINS_NMCS_ENDD_NTRVL3")
                If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1B_COINS_NMCS_INTRVL_NUM"))) - 1) * 2 = tempcoll.Count) Then
                    ' The upper bound is omitted, so the callee's default last day applies.
                    Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", , "Non-Medicare-covered Coinsurance", "Day")
                End If
                tempcoll = Nothing
            End If        ' end coinsInterval checked

            ' Copay Medicare-covered
            If Trim(GetValidateValue("PBP_B1B_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                TierNum = CInt(Val(Trim(GetValidateValue("PBP_B1B_COST_VARY_TIER_NUM") & vbNullString)))
            Else
                TierNum = 1
            End If

            If TierNum >= 1 Then
                For i = 1 To TierNum
                    ' Psych copayment intervals per tier. The aggregate limits are computed only
                    ' inside this branch, so tiers with a single copayment interval are not
                    ' limit-checked.
                    If Trim(GetValidateValue("PBP_B1B_COPAY_MCS_INT_NUM_T" & i)) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1B_COPAY_MCS_INT_NUM_T" & i))) > 1 Then
                        'VALIDATION FOR INPATIENT PSYCH - ORIGINAL MEDICARE

                        tempcoll = New Collection
                        Fill_Interval_Collection(tempcoll, "PBP_B1B_COPAY_MCS_BGND_INT1_T" & i, "PBP_B1B_COPAY_MCS_ENDD_INT1_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1B_COPAY_MCS_BGND_INT2_T" & i, "PBP_B1B_COPAY_MCS_ENDD_INT2_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1B_COPAY_MCS_BGND_INT3_T" & i, "PBP_B1B_COPAY_MCS_ENDD_INT3_T" & i)
                        If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1B_COPAY_MCS_INT_NUM_T" & i))) - 1) * 2 = tempcoll.Count) Then
                            Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", "90", "Tier " & i & ": Medicare-covered Copayment", "Day")
                        End If
                        tempcoll = Nothing

                        'If copay is not enabled (such as SNPs) there are no aggregate validations for the cost share
                        If copayflag Then
                            ' Psych uses 15-day and 60-day windows instead of the acute 6/10/60
                            ' set. The plan flags are cleared before GetMoopType for the same
                            ' loop-scope reason as in the acute section.
                            Dim CADPlanType, Non_CADPlanType As Boolean
                            Dim MoopCostLimit60Day As Integer = 0
                            Dim MOOPCostLimit15Day As Integer = 0
                            Dim Copay60Days As Double = 0
                            Dim Copay15Days As Double = 0
                            Dim TierLimit As Double = 0
                            Dim length As Integer = 0

                            CADPlanType = False
                            Non_CADPlanType = False
                            GetMoopType(CADPlanType, Non_CADPlanType)

                            If CADPlanType = True Then
                                MoopCostLimit60Day = cMOOPCostLimit_B1B_60day_Man
                                MOOPCostLimit15Day = cMOOPCostLimit_B1B_15day_Man
                            ElseIf Non_CADPlanType = True Then
                                ' Unlike acute, Non_CADPlanType gets a 60-day psych limit from a
                                ' _Vol constant, and the 60-day check below applies to both plan
                                ' kinds.
                                MoopCostLimit60Day = cMOOPCostLimit_B1B_60day_Vol
                                MOOPCostLimit15Day = cMOOPCostLimit_B1B_15day_Vol
                            End If

                            Copay60Days = 0
                            Copay15Days = 0

                            If CADPlanType = True Or Non_CADPlanType = True Then

                                ' Interval 1 again counts from day 1. Example: $200 per day for
                                ' days 1 to 10 has length 10 and adds $2,000 to both the 15-day
                                ' and the 60-day totals.
                                If Val(GetValidateValue("PBP_B1B_COPAY_MCS_AMT_INT1_T" & i) & vbNullString) > 0 Then
                                    ' Interval 1
                                    If (Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT1_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT1_T" & i) & vbNullString) <= 15) _
                                      Or (Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString) <= 15) Then
                                        If Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString) < 15 Then
                                            length = Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString)
                                        Else
                                            ' When interval 1 reaches day 15 or later, the length
                                            ' comes from the constant cADDITIONALGapGenBrandPCT
                                            ' rather than a literal 15.
                                            length = cADDITIONALGapGenBrandPCT
                                        End If
                                        TierLimit = Val(GetValidateValue("PBP_B1B_COPAY_MCS_AMT_INT1_T" & i) & vbNullString) * length
                                        Copay15Days = TierLimit
                                    End If

                                    If (Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT1_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT1_T" & i) & vbNullString) <= 60) _
                                      Or (Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString) <= 60) Then
                                        If Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString) < 60 Then
                                            length = Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT1_T" & i) & vbNullString)
                                        Else
                                            ' When interval 1 reaches day 60 or later, the length
                                            ' comes from
                                            ' cMOOPCostLimit_B8b_TheraRadiol_Amt_ManVol, as in the
                                            ' acute section.
                                            length = cMOOPCostLimit_B8b_TheraRadiol_Amt_ManVol
                                        End If
                                        TierLimit = Val(GetValidateValue("PBP_B1B_COPAY_MCS_AMT_INT1_T" & i) & vbNullString) * length
                                        Copay60Days = TierLimit
                                    End If
                                End If   '    INT1_T

                                ' Interval 2 example: $100 per day for days 11 to 20 adds 15 − 11
                                ' + 1 = 5 days ($500) to the 15-day total and 20 − 11 + 1 = 10
                                ' days ($1,000) to the 60-day total.
                                If Val(GetValidateValue("PBP_B1B_COPAY_MCS_AMT_INT2_T" & i) & vbNullString) > 0 Then
                                    ' Interval 2
                                    If (Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) <= 15) _
                                      Or (Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) <= 15) Then
                                        If Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) < 15 Then
                                            length = Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) - Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) + 1
                                        Else
                                            length = 15 - Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) + 1
                                        End If
                                        TierLimit = Val(GetValidateValue("PBP_B1B_COPAY_MCS_AMT_INT2_T" & i) & vbNullString) * length
                                        Copay15Days = Copay15Days + TierLimit
                                    End If

                                    If (Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) <= 60) _
                                      Or (Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) <= 60) Then
                                        If Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) < 60 Then
                                            length = Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT2_T" & i) & vbNullString) - Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) + 1
                                        Else
                                            length = 60 - Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT2_T" & i) & vbNullString) + 1
                                        End If
                                        TierLimit = Val(GetValidateValue("PBP_B1B_COPAY_MCS_AMT_INT2_T" & i) & vbNullString) * length
                                        Copay60Days = Copay60Days + TierLimit
                                    End If
                                End If   '    INT2_T

                                ' Interval 3 uses the same clipping and adds onto the same two
                                ' totals.
                                If Val(GetValidateValue("PBP_B1B_COPAY_MCS_AMT_INT3_T" & i) & vbNullString) > 0 Then
                                    ' Interval 3
                                    If (Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) <= 15) _
                                      Or (Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) <= 15) Then
                                        If Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) < 15 Then
                                            length = Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) - Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) + 1
                                        Else
                                            length = 15 - Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) + 1
                                        End If
                                        TierLimit = Val(GetValidateValue("PBP_B1B_COPAY_MCS_AMT_INT3_T" & i) & vbNullString) * length
                                        Copay15Days = Copay15Days + TierLimit
                                    End If

                                    If (Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) <= 60) _
                                      Or (Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) >= 1 AndAlso Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) <= 60) Then
                                        If Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) < 60 Then
                                            length = Val(GetValidateValue("PBP_B1B_COPAY_MCS_ENDD_INT3_T" & i) & vbNullString) - Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) + 1
                                        Else
                                            length = 60 - Val(GetValidateValue("PBP_B1B_COPAY_MCS_BGND_INT3_T" & i) & vbNullString) + 1
                                        End If
                                        TierLimit = Val(GetValidateValue("PBP_B1B_COPAY_MCS_AMT_INT3_T" & i) & vbNullString) * length
                                        Copay60Days = Copay60Days + TierLimit
                                    End If
                                End If   '    INT3_T

                                ' Both totals are compared with >, so a total equal to its limit
                                ' passes. Both messages go to the tier's copayment interval-count
                                ' field.
                                If Copay15Days > MOOPCostLimit15Day Then
                                    Fill_Warn_Array(locvars, "PBP_B1B_COPAY_MCS_INT_NUM_T" & i, "Tier " & i & ": Inpatient Hospital Psychiatric copayment cost sharing for 15 Days must be less than $" & MOOPCostLimit15Day & ". Currently, the Inpatient copayment cost sharing entered for 15 days is $" & Copay15Days & ".", errormsgtype, ErrorCollection)
                                End If

                                If Copay60Days > MoopCostLimit60Day Then
                                    Fill_Warn_Array(locvars, "PBP_B1B_COPAY_MCS_INT_NUM_T" & i, "Tier " & i & ": Inpatient Hospital Psychiatric copayment cost sharing for 60 Days must be less than $" & MoopCostLimit60Day & ". Currently, the Inpatient copayment cost sharing entered for 60 days is $" & Copay60Days & ".", errormsgtype, ErrorCollection)
                                End If

                            End If 'CADPlanType

                        End If    'copayflag

                    End If 'found intervals
                Next
            End If

            ' Additional Days copay
            If Trim(GetValidateValue("PBP_B1B_AD_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                TierNum = CInt(Val(Trim(GetValidateValue("PBP_B1B_AD_COST_VARY_TIER_NUM") & vbNullString)))
            Else
                TierNum = 1
            End If
            If TierNum >= 1 Then
                For i = 1 To TierNum
                    ' Psych additional-days copayment intervals follow the coinsurance pattern,
                    ' without percent caps.
                    If Trim(GetValidateValue("PBP_B1B_BENDESC_LIM_AD")) <> vbNullString And Trim(GetValidateValue("PBP_B1B_COPAY_AD_INTRVL_NUM_T" & i)) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1B_COPAY_AD_INTRVL_NUM_T" & i))) > 1 Then
                        tempcoll = New Collection
                        Fill_Interval_Collection(tempcoll, "PBP_B1B_COPAY_AD_BGND_INT1_T" & i, "PBP_B1B_COPAY_AD_ENDD_INT1_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1B_COPAY_AD_BGND_INT2_T" & i, "PBP_B1B_COPAY_AD_ENDD_INT2_T" & i)
                        Fill_Interval_Collection(tempcoll, "PBP_B1B_COPAY_AD_BGND_INT3_T" & i, "PBP_B1B_COPAY_AD_ENDD_INT3_T" & i)
                        If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1B_COPAY_AD_INTRVL_NUM_T" & i))) - 1) * 2 = tempcoll.Count) Then
                            If Trim(GetValidateValue("PBP_B1B_BENDESC_LIM_AD")) = "1" Then
                                Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "91", "999", "Additional Days Copayment", "Day")
                            ElseIf Trim(GetValidateValue("PBP_B1B_BENDESC_LIM_AD")) = "2" Then
                                ' Same bound formula: 91 plus the limited day count minus one.
                                Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "91", Str(91 + (Val(Trim(GetValidateValue("PBP_B1B_BENDESC_AMT_AD"))) - 1)), "Additional Days Copayment", "Day")
                            End If
                        End If
                        tempcoll = Nothing
                    End If
                Next
            End If

            ' Copay non-medicare
            If Trim(GetValidateValue("PBP_B1B_COPAY_NMCS_INTRVL_NUM")) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1B_COPAY_NMCS_INTRVL_NUM"))) > 1 Then
                ' Non-Medicare psych copayment intervals; the upper bound is left to the callee's
                ' default.
                tempcoll = New Collection
                Fill_Interval_Collection(tempcoll, "PBP_B1B_COPAY_NMCS_BGND_NTRVL1", "PBP_B1B_COPAY_NMCS_ENDD_NTRVL1")
                Fill_Interval_Collection(tempcoll, "PBP_B1B_COPAY_NMCS_BGND_NTRVL2", "PBP_B1B_COPAY_NMCS_ENDD_NTRVL2")
                Fill_Interval_Collection(tempcoll, "PBP_B1B_COPAY_NMCS_BGND_NTRVL3", "PBP_B1B_COPAY_NMCS_ENDD_NTRVL3")
                If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1B_COPAY_NMCS_INTRVL_NUM"))) - 1) * 2 = tempcoll.Count) Then
                    Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", , "Non-Medicare-covered Copayment", "Day")
                End If
                tempcoll = Nothing
            End If

            'CHECK FOR EACH TIER FOR PERCENT ADDING UP TO 100%
            'CHECK FOR EACH TIER FOR COPAY AMOUNT TOTALING COINSURANCE
            'CHECK FOR EACH TIER FOR COINSURANCE PERCENT ADDING UP TO PER-DAY COPAY
            'CHECK FOR EACH TIER FOR COPAY AMOUNT ADDING UP TO PER-DAY COPAY
            If Trim(GetValidateValue("PBP_B1B_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                TierNum = CInt(Val(Trim(GetValidateValue("PBP_B1B_COST_VARY_TIER_NUM") & vbNullString)))
            Else             ' Original Medicare Stay Only
                TierNum = 1
            End If
            If TierNum >= 1 Then
                ' Runs the same four sum pairings as acute for each tier. A False result adds
                ' errmsg1 with warnmsgtype on the total field named in that call.
                For i = 1 To TierNum    ' Loop Tier by Tier
                    If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1B_COINS_MCS_PCT_T" & i), GetValidateValue("PBP_B1B_COINS_MCS_PCT_INT1_T" & i), GetValidateValue("PBP_B1B_COINS_MCS_PCT_INT2_T" & i), GetValidateValue("PBP_B1B_COINS_MCS_PCT_INT3_T" & i)) Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_MCS_PCT_T" & i, errmsg1, warnmsgtype, ErrorCollection)
                    If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1B_COINS_MCS_PCT_T" & i), GetValidateValue("PBP_B1B_COPAY_MCS_AMT_INT1_T" & i), GetValidateValue("PBP_B1B_COPAY_MCS_AMT_INT2_T" & i), GetValidateValue("PBP_B1B_COPAY_MCS_AMT_INT3_T" & i)) Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_MCS_PCT_T" & i, errmsg1, warnmsgtype, ErrorCollection)
                    If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1B_COPAY_MCS_AMT_T" & i), GetValidateValue("PBP_B1B_COPAY_MCS_AMT_INT1_T" & i), GetValidateValue("PBP_B1B_COPAY_MCS_AMT_INT2_T" & i), GetValidateValue("PBP_B1B_COPAY_MCS_AMT_INT3_T" & i)) Then Fill_Warn_Array(locvars, "PBP_B1B_COPAY_MCS_AMT_t" & i, errmsg1, warnmsgtype, ErrorCollection)
                    If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1B_COPAY_MCS_AMT_T" & i), GetValidateValue("PBP_B1B_COINS_MCS_PCT_INT1_T" & i), GetValidateValue("PBP_B1B_COINS_MCS_PCT_INT2_T" & i), GetValidateValue("PBP_B1B_COINS_MCS_PCT_INT3_T" & i)) Then Fill_Warn_Array(locvars, "PBP_B1B_COPAY_MCS_AMT_T" & i, errmsg1, warnmsgtype, ErrorCollection)
                Next
            End If

            'Percent Adds up to 100%
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1B_COINS_PCT_NMCS"), GetValidateValue("PBP_B1B_COINS_NMCS_PCT_INTRVL1"), GetValidateValue("PBP_B1B_COINS_NMCS_PCT_INTRVL2"), GetValidateValue("PBP_B1B_COINS_NMCS_PCT_INTRVL3")) Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_PCT_NMCS", errmsg1, warnmsgtype, ErrorCollection)
            'Copayment Amount Adds up to Total Copayment
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1B_COINS_PCT_NMCS"), GetValidateValue("PBP_B1B_COPAY_NMCS_AMT_INTRVL1"), GetValidateValue("PBP_B1B_COPAY_NMCS_AMT_INTRVL2"), GetValidateValue("PBP_B1B_COPAY_NMCS_AMT_INTRVL3")) Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_PCT_NMCS", errmsg1, warnmsgtype, ErrorCollection)
            'Total Copayments Adds up to Per stay-based Amounts
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1B_COPAY_NMCS_AMT"), GetValidateValue("PBP_B1B_COPAY_NMCS_AMT_INTRVL1"), GetValidateValue("PBP_B1B_COPAY_NMCS_AMT_INTRVL2"), GetValidateValue("PBP_B1B_COPAY_NMCS_AMT_INTRVL3")) Then Fill_Warn_Array(locvars, "PBP_B1B_COPAY_NMCS_AMT", errmsg1, warnmsgtype, ErrorCollection)
            'total Coinsurance Adds up to Per stay-based Percentages
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1B_COPAY_NMCS_AMT"), GetValidateValue("PBP_B1B_COINS_NMCS_PCT_INTRVL1"), GetValidateValue("PBP_B1B_COINS_NMCS_PCT_INTRVL2"), GetValidateValue("PBP_B1B_COINS_NMCS_PCT_INTRVL3")) Then Fill_Warn_Array(locvars, "PBP_B1B_COPAY_NMCS_AMT", errmsg1, warnmsgtype, ErrorCollection)

            ' Psych repeats the lowest-tier rule and the one-tier-only rule. Tiers 1 to 3 are
            ' inspected whatever the declared count, and the message lands on the last flagged
            ' tier's field.
            If Trim(GetValidateValue("PBP_B1B_COST_VARY_TIER_NUM") & vbNullString) <> vbNullString Then
                'Check for Tier 2 being selected as the lowest cost tier when three tier are offered - if so - give warning message
                If Trim(GetValidateValue("PBP_B1B_COST_VARY_TIER_NUM") & vbNullString) = "3" And Trim(GetValidateValue("PBP_B1B_COST_VARY_LOW_TIER") & vbNullString) = "2" Then Fill_Warn_Array(locvars, "PBP_B1B_COST_VARY_LOW_TIER", "Tier 2 cannot be selected for the lowest cost tier when three tiers are offered.  Tier 1 or Tier 3 must be selected for the lowest cost tier.", errormsgtype, ErrorCollection)

                'Validate that Medicare-covered cost shares are only selected in one Tier
                counter = 0
                TotalsCountFieldName = vbNullString

                If Trim(GetValidateValue("PBP_B1B_MC_COINS_CSTSHR_YN_T1") & vbNullString) = "1" Or Trim(GetValidateValue("PBP_B1B_MC_COPAY_CSTSHR_YN_T1") & vbNullString) = "1" Then
                    counter = counter + 1

                    If Trim(GetValidateValue("PBP_B1B_MC_COINS_CSTSHR_YN_T1") & vbNullString) = "1" Then
                        TotalsCountFieldName = "PBP_B1B_MC_COINS_CSTSHR_YN_T1"
                    Else
                        TotalsCountFieldName = "PBP_B1B_MC_COPAY_CSTSHR_YN_T1"
                    End If
                End If

                If Trim(GetValidateValue("PBP_B1B_MC_COINS_CSTSHR_YN_T2") & vbNullString) = "1" Or Trim(GetValidateValue("PBP_B1B_MC_COPAY_CSTSHR_YN_T2") & vbNullString) = "1" Then
                    counter = counter + 1

                    If Trim(GetValidateValue("PBP_B1B_MC_COINS_CSTSHR_YN_T2") & vbNullString) = "1" Then
                        TotalsCountFieldName = "PBP_B1B_MC_COINS_CSTSHR_YN_T2"
                    Else
                        TotalsCountFieldName = "PBP_B1B_MC_COPAY_CSTSHR_YN_T2"
                    End If
                End If

                If Trim(GetValidateValue("PBP_B1B_MC_COINS_CSTSHR_YN_T3") & vbNullString) = "1" Or Trim(GetValidateValue("PBP_B1B_MC_COPAY_CSTSHR_YN_T3") & vbNullString) = "1" Then
                    counter = counter + 1

                    If Trim(GetValidateValue("PBP_B1B_MC_COINS_CSTSHR_YN_T3") & vbNullString) = "1" Then
                        TotalsCountFieldName = "PBP_B1B_MC_COINS_CSTSHR_YN_T3"
                    Else
                        TotalsCountFieldName = "PBP_B1B_MC_COPAY_CSTSHR_YN_T3"
                    End If
                End If

                ' Zero or one tier with Medicare-defined cost sharing passes.
                If counter > 1 Then
                    Fill_Warn_Array(locvars, TotalsCountFieldName, "Medicare-defined cost sharing can only be selected for one Tier.", errormsgtype, ErrorCollection)
                End If
            End If

            ' When psych Medicare-covered cost sharing is tiered, neither non-Medicare structure
            ' may be set to follow it.
            If Trim(GetValidateValue("PBP_B1B_COST_VARY_TIERS_YN") & vbNullString) = "1" And Trim(GetValidateValue("PBP_B1B_COINS_NMCS_STRUC_YN") & vbNullString) = "1" Then
                Fill_Warn_Array(locvars, "PBP_B1B_COINS_NMCS_STRUC_YN", "Non-Medicare-covered coinsurance cannot be same as Medicare-covered cost sharing when the Medicare-covered cost sharing is tiered.", errormsgtype, ErrorCollection)
            End If

            If Trim(GetValidateValue("PBP_B1B_COST_VARY_TIERS_YN") & vbNullString) = "1" And Trim(GetValidateValue("PBP_B1B_COPAY_NMCS_STRUC_YN") & vbNullString) = "1" Then
                Fill_Warn_Array(locvars, "PBP_B1B_COPAY_NMCS_STRUC_YN", "Non-Medicare-covered copayment cannot be same as Medicare-covered cost sharing when the Medicare-covered cost sharing is tiered.", errormsgtype, ErrorCollection)
            End If

            ' Rejected only when all three special-needs flags are "1", as for acute.
            If Trim(GetValidateValue("PBP_B1B_COST_VARY_TIERS_YN") & vbNullString) = "1" And SpecialNeedsFlag = "1" And SNPPct = "1" And DSNPzerodollar = "1" Then
                Fill_Warn_Array(locvars, "PBP_B1B_COST_VARY_TIERS_YN", "$0 SNPs cannot tier the Medicare-covered cost sharing.", errormsgtype, ErrorCollection)
            End If

        End If  '---End Psych

        ' Part B only psych starts with the overall coinsurance cap. Unlike the acute version,
        ' this cap does not test for a blank value first, but a blank gives 0 from Val and passes.
        If BenefitPlanType = "2" Then '------Section B1b   Psych (Part B only)
            'PERCENTAGE VALIDATIONS
            If Val(GetValidateValue("PBP_B1B_COINS_PCT_BONLY")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_PCT_BONLY", errmsgpercent, errormsgtype, ErrorCollection)

            'INTERVAL VALIDATION
            'Coinsurance on a "per stay" basis must always have at least one interval listed.  
            'Coinsurance on a "per stay" basis must always have at least two intervals listed when additional intervals are noted.
            'Start day must be less than end day for any specific interval
            'There cannot be any overlap of intervals for the same benefit cost sharing type

            If Trim(GetValidateValue("PBP_B1B_BENDESC_LIM_BONLY")) <> vbNullString And Trim(GetValidateValue("PBP_B1B_COINS_PS_NUM_BONLY")) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1B_COINS_PS_NUM_BONLY"))) > 1 Then
                ' The limit answer here is BENDESC_LIM_BONLY and the limited day count is
                ' BENDESC_AMT_BONLY, names that differ from the acute ULIM and AMT_DAYS fields.
                If Val(GetValidateValue("PBP_B1B_COINS_PS_PCT1_BONLY")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_PS_PCT1_BONLY", errmsgpercent, errormsgtype, ErrorCollection)
                If Val(GetValidateValue("PBP_B1B_COINS_PS_PCT2_BONLY")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_PS_PCT2_BONLY", errmsgpercent, errormsgtype, ErrorCollection)
                If Val(GetValidateValue("PBP_B1B_COINS_PS_PCT3_BONLY")) > 100 Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_PS_PCT3_BONLY", errmsgpercent, errormsgtype, ErrorCollection)
                tempcoll = New Collection
                Fill_Interval_Collection(tempcoll, "PBP_B1B_COINS_PS_BGND1_BONLY", "PBP_B1B_COINS_PS_ENDD1_BONLY")
                Fill_Interval_Collection(tempcoll, "PBP_B1B_COINS_PS_BGND2_BONLY", "PBP_B1B_COINS_PS_ENDD2_BONLY")
                Fill_Interval_Collection(tempcoll, "PBP_B1B_COINS_PS_BGND3_BONLY", "PBP_B1B_COINS_PS_ENDD3_BONLY")
                If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1B_COINS_PS_NUM_BONLY"))) - 1) * 2 = tempcoll.Count) Then
                    If Trim(GetValidateValue("PBP_B1B_BENDESC_LIM_BONLY")) = "1" Then
                        Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", "999", "Coinsurance", "Day")
                    ElseIf Trim(GetValidateValue("PBP_B1B_BENDESC_LIM_BONLY")) = "2" Then
                        ' A limited coverage answer makes the entered day count, trimmed, the last
                        ' allowed day.
                        Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", Trim(GetValidateValue("PBP_B1B_BENDESC_AMT_BONLY")), "Coinsurance", "Day")
                    End If
                End If
                tempcoll = Nothing
            End If

            ' Copayment intervals use the same limit answer and bounds as coinsurance.
            If Trim(GetValidateValue("PBP_B1B_BENDESC_LIM_BONLY")) <> vbNullString And Trim(GetValidateValue("PBP_B1B_COPAY_PS_NUM_BONLY")) <> vbNullString And Val(Trim(GetValidateValue("PBP_B1B_COPAY_PS_NUM_BONLY"))) > 1 Then

                tempcoll = New Collection
                Fill_Interval_Collection(tempcoll, "PBP_B1B_COPAY_PS_BGND1_BONLY", "PBP_B1B_COPAY_PS_ENDD1_BONLY")
                Fill_Interval_Collection(tempcoll, "PBP_B1B_COPAY_PS_BGND2_BONLY", "PBP_B1B_COPAY_PS_ENDD2_BONLY")
                Fill_Interval_Collection(tempcoll, "PBP_B1B_COPAY_PS_BGND3_BONLY", "PBP_B1B_COPAY_PS_ENDD3_BONLY")
                If tempcoll.Count > 0 And ((Val(Trim(GetValidateValue("PBP_B1B_COPAY_PS_NUM_BONLY"))) - 1) * 2 = tempcoll.Count) Then
                    If Trim(GetValidateValue("PBP_B1B_BENDESC_LIM_BONLY")) = "1" Then
                        Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", "999", "Copayment", "Day")
                    ElseIf Trim(GetValidateValue("PBP_B1B_BENDESC_LIM_BONLY")) = "2" Then
                        Validate_Interval_BegEnd_Fields(locvars, tempcoll, ErrorCollection, "1", Trim(GetValidateValue("PBP_B1B_BENDESC_AMT_BONLY")), "Copayment", "Day")
                    End If
                End If
                tempcoll = Nothing
            End If

            'Percent Adds up to 100%
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1B_COINS_PCT_BONLY"), GetValidateValue("PBP_B1B_COINS_PS_PCT1_BONLY"), GetValidateValue("PBP_B1B_COINS_PS_PCT2_BONLY"), GetValidateValue("PBP_B1B_COINS_PS_PCT3_BONLY")) Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_PCT_BONLY", errmsg1, warnmsgtype, ErrorCollection)
            'Amount Adds up to Total Coinsurance
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1B_COINS_PCT_BONLY"), GetValidateValue("PBP_B1B_COPAY_PS_AMT1_BONLY"), GetValidateValue("PBP_B1B_COPAY_PS_AMT2_BONLY"), GetValidateValue("PBP_B1B_COPAY_PS_AMT3_BONLY")) Then Fill_Warn_Array(locvars, "PBP_B1B_COINS_PCT_BONLY", errmsg1, warnmsgtype, ErrorCollection)
            'Copayment Amount Adds up to Total Copayment
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1B_COPAY_AMT_PS_BONLY"), GetValidateValue("PBP_B1B_COPAY_PS_AMT1_BONLY"), GetValidateValue("PBP_B1B_COPAY_PS_AMT2_BONLY"), GetValidateValue("PBP_B1B_COPAY_PS_AMT3_BONLY")) Then Fill_Warn_Array(locvars, "PBP_B1B_COPAY_AMT_PS_BONLY", errmsg1, warnmsgtype, ErrorCollection)
            'Total Coinsurance Adds up to Per stay-based Percentages
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B1B_COPAY_AMT_PS_BONLY"), GetValidateValue("PBP_B1B_COINS_PS_PCT1_BONLY"), GetValidateValue("PBP_B1B_COINS_PS_PCT2_BONLY"), GetValidateValue("PBP_B1B_COINS_PS_PCT3_BONLY")) Then Fill_Warn_Array(locvars, "PBP_B1B_COPAY_AMT_PS_BONLY", errmsg1, warnmsgtype, ErrorCollection)
        End If

        ' On the normal path the scratch collection is released and the Sub leaves before the
        ' handler label. Without Exit Sub, execution would fall into the error message.
        tempcoll = Nothing
        Exit Sub
' Reached through On Error GoTo from any failing step. Rules after the failure are skipped,
' messages already added stay in ErrorCollection, and the Sub returns normally, so the caller
' learns of the failure only through the message box.
ValdateB1_Error:
        ' Err still holds the failing number and description here, because nothing has cleared it
        ' since the jump.
        Share.MsgBox("An error occurred in PBPerrordll (General) ValidateB1.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description & " (" & Err.Number & ")")
        tempcoll = Nothing
    End Sub
End Module
