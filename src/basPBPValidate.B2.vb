Partial Module basPBPValidate

    ''' <summary>
    ''' Validates the skilled nursing facility (B2) screens and adds each problem to ErrorCollection
    ''' as an error or a warning. locvars is passed unchanged to every Fill_Warn_Array call. When
    ''' locstepup is empty, the default-value checks run first. Any runtime error jumps to
    ''' errorhandler. Problems recorded before the failure stay in ErrorCollection, and all later
    ''' checks are skipped.
    ''' </summary>
    Private Sub ValidateB2(ByVal locvars As Microsoft.VisualBasic.Collection, ByRef ErrorCollection As Microsoft.VisualBasic.Collection, ByVal locstepup As String)
        ' Each interval group in this method gets a new collection here, is filled with begin and
        ' end day fields, is checked, and is then set back to Nothing. No group ever sees entries
        ' from an earlier group.
        Dim locBenefitCollection As Microsoft.VisualBasic.Collection
        ' Holds only row 0 of the PBP table. It is read for the plan type, the SNP flags and the
        ' VBID flag, and then released.
        Dim locpbpdataset As System.Data.DataRow
        ' Plan type codes drive several branches. 18 and 19 get the cost-plan rules, and 07, 48
        ' and 49 turn off the MOOP dollar limits.
        Dim locPlanType As String
        ' Coverage code from GetBenefitCoverage. It is compared with "1" and "2" to pick which of
        ' the two main sections runs.
        Dim locetc As String
        ' Suffix added to the MOOP limit messages. It is empty for tier 1 and set to " for Tier n"
        ' for later tiers inside the tier loop.
        Dim locGeo As String
        ' i holds a tier or interval count and is reassigned before each loop that uses it. j is
        ' the tier number appended to field names, such as "_T" & j.
        Dim i, j As Integer
        ' Reused for the results of ValidateBD, ValidateBD2 and ValidateBD5. "NO" means that call
        ' found nothing to report.
        Dim locDefaultValue As String
        ' Maximum Additional Days value found for tier 1. It is compared as text against tiers 2
        ' and 3 in the coinsurance pass and again in the copay pass.
        Dim locMaxMCStayTier1 As String
        Dim locMaxMCStayTier2 As String
        Dim locMaxMCStayTier3 As String
        ' Field names for tiers 2 and 3 are kept so that a mismatch message can point at the exact
        ' interval end-day field that supplied the compared value.
        Dim locMaxMCStayFieldTier2 As String
        Dim locMaxMCStayFieldTier3 As String

        ' All tier comparison values start out as Nothing. An empty value is never compared, so a
        ' tier that was not found cannot raise a mismatch.
        locMaxMCStayTier1 = Nothing
        locMaxMCStayTier2 = Nothing
        locMaxMCStayTier3 = Nothing
        locMaxMCStayFieldTier2 = Nothing
        locMaxMCStayFieldTier3 = Nothing
        ' locNote_FieldName is not declared in this method, so its value outlives the call.
        ' Clearing it here stops a field name left over from an earlier screen from being reused.
        locNote_FieldName = Nothing

        ' From here on, any runtime error jumps to the errorhandler label at the end of the method
        ' instead of reaching the caller.
        On Error GoTo errorhandler

        ' The coverage code picks the main section. "1" runs the Medicare-only checks and "2" runs
        ' the beneficiary-liability checks. Any other value runs only the checks that come before
        ' those two sections.
        locetc = GetBenefitCoverage()

        ' Only row 0 is read. If the table is empty, the indexer throws and control goes to
        ' errorhandler.
        locpbpdataset = ScreensetRecordSets("PBP").zDataTable.rows(0)
        ' Appending Nothing turns a DBNull column into an empty string, so Trim and "="
        ' comparisons do not fail on missing data.
        locPlanType = locpbpdataset("PBP_A_PLAN_TYPE") & Nothing
        ' The three SNP flags are read now, while the row is still held. They are used much later,
        ' in the rule that a $0 SNP may not be tiered, which needs all three to be "1".
        Dim locSNPrestricted As String = Trim(locpbpdataset("PBP_A_SPECIAL_NEED_FLAG") & Nothing)
        Dim locSNPZero As String = Trim(locpbpdataset("PBP_A_DSNP_ZERODOLLAR") & Nothing)
        Dim locSNPPct As String = Trim(locpbpdataset("PBP_A_SNP_PCT") & Nothing)

        ' When the VBID indicator is "1", ValidateVBID is called for this screen before any of the
        ' B2 checks below.
        Dim locVBID As String = Trim(locpbpdataset("PBP_A_VBID_INDICATOR") & Nothing)
        If locVBID = "1" Then
            ValidateVBID("B2")
        End If
        ' The row is no longer needed. Every later value comes through GetValidateValue.
        locpbpdataset = Nothing

        ' locBD2 gates the MOOP limit setup further down. Plan types 07, 48 and 49 leave both MOOP
        ' flags False, which skips every 20-day and 21-100-day dollar limit.
        Dim locBD2 As Boolean = True

        ' Or evaluates every comparison, but each one is a simple string test, so this is
        ' harmless. Any one of the three codes turns off the MOOP dollar-limit setup.
        If locPlanType = "07" Or locPlanType = "48" Or locPlanType = "49" Then
            locBD2 = False
        End If

        'Validate a Standard or all Data elements
        Dim locStandardCost As String

        ' In VB, a String compared with "=" to Nothing is also True for "". So an empty step-up
        ' value runs the default checks too.
        If locstepup = Nothing Then
            ' ValidateBD returns either "NO" or message text. That text is recorded as a warning
            ' rather than an error.
            locDefaultValue = ValidateBD("B2")           'make sure that all defaults are in place.
            ' Anything other than "NO" is message text and is shown as a warning. ValidateBD2 runs
            ' only when ValidateBD returned "NO".
            If locDefaultValue <> "NO" Then
                ' Nothing is passed for the field name because the default-value message is not
                ' tied to one input field.
                Fill_Warn_Array(locvars, Nothing, locDefaultValue, warnmsgtype, ErrorCollection)
            Else
                ' This runs only when the first default check found nothing. It reuses
                ' locDefaultValue for its own "NO" or message text.
                locDefaultValue = ValidateBD2("B2")         'Validate that no default elements were changed for a standard.
                If locDefaultValue <> "NO" Then
                    ' This is also recorded as a warning, so changes to the standard defaults do
                    ' not block the screen as errors would.
                    Fill_Warn_Array(locvars, Nothing, locDefaultValue, warnmsgtype, ErrorCollection)
                End If
            End If
        End If

        ' GetStandardBidFlag is asked about "D". Only a "1" result sends this screen through
        ' ValidateOptionalBenefits with the shared ErrorCollection.
        locStandardCost = GetStandardBidFlag("D")
        If locStandardCost = "1" Then
            ValidateOptionalBenefits(locvars, "B2", ErrorCollection)
        End If


        ' Plan types 18 and 19 are the cost plans here, and a deductible flag of "1" is an error
        ' for them.
        If locPlanType = "18" Or locPlanType = "19" Then
            ' Appending "" turns a Nothing result into an empty string, so Trim and the "=" test
            ' work the same for missing and blank fields. The same pattern is used throughout this
            ' method.
            If Trim(GetValidateValue("PBP_B2_DED_YN") & "") = "1" Then
                'Base Bid and Additional Days deductible are on the same screen.
                Fill_Warn_Array(locvars, "PBP_B2_DED_YN", "Cost plans cannot offer a Deductible.", errormsgtype, ErrorCollection)
            End If
        End If

        If locPlanType = "48" Or locPlanType = "49" Then
            ' Unlike ValidateBD and ValidateBD2, whose text this method records itself,
            ' ValidateBD5 is handed locvars and ErrorCollection directly along with the screen
            ' code.
            locDefaultValue = ValidateBD5("B2", locvars, ErrorCollection)
            If locDefaultValue <> "NO" Then
            End If
        End If

        'MC only coverage
        Dim locMandatoryMOOP As Boolean
        ' Exactly one of the two MOOP flags may be set by the setup below. When neither is set,
        ' every dollar-limit test in the tier loop is skipped.
        Dim locVoluntaryMOOP As Boolean
        ' Per-day limit for days 1-20. It is set to 0 or 20 for each tier, depending on the MOOP
        ' type and the plan type.
        Dim locMoopCopayAmount As Integer
        ' Per-day limit for days 21-100. It is set to 188 in both MOOP branches.
        Dim locMoopMoopCeiling As Double
        ' Coinsurance percent scaled by 518 so it can be compared with the dollar limits. For
        ' example, 10% gives 51.8.
        Dim locValue As Double

        ' Everything from here to the matching End If applies only to coverage code "1". Code "2"
        ' skips it and goes to the beneficiary-liability section.
        If locetc = "1" Then    'Medicare Only coverage... validate that all cost sharing fields are completed.
            ' The note checks apply only when both the coinsurance and copay flags are "1" and the
            ' note field is empty. Filling in the note silences all three messages below.
            If Trim(GetValidateValue("PBP_B2_COINS_YN")) = "1" And Trim(GetValidateValue("PBP_B2_COPAY_YN")) = "1" And Trim(GetValidateValue("PBP_B2_NOTES") & "") = Nothing Then
                ' The field name is stored once so that every note message in this block,
                ' including the per-tier Additional Days ones, is attached to the Medicare-only
                ' note field.
                locNote_FieldName = "PBP_B2_NOTES"
                ' A cost type counts as used if its Medicare-defined flag is 1, its amount is
                ' above 0, or it has more than one interval. The note is required only when both
                ' coinsurance and copay count as used.
                If ((Val(Trim(GetValidateValue("PBP_B2_MC_COINS_CSTSHR_YN_T1") & "")) = 1 _
                    Or Val(Trim(GetValidateValue("PBP_B2_COINS_MCS_PCT_T1") & "")) > 0 _
                    Or Val(Trim(GetValidateValue("PBP_B2_COINS_MCS_INT_NUM_T1") & "")) > 1) _
                    And (Val(Trim(GetValidateValue("PBP_B2_MC_COPAY_CSTSHR_YN_T1") & "")) = 1 _
                    Or Val(Trim(GetValidateValue("PBP_B2_COPAY_MCS_AMT_T1") & "")) > 0 _
                    Or Val(Trim(GetValidateValue("PBP_B2_COPAY_MCS_INT_NUM_T1") & "")) > 1)) Then
                    ' Only the tier 1 fields are looked at for the Medicare-covered stay note.
                    ' Values entered only on tiers 2 or 3 do not trigger it.
                    Fill_Warn_Array(locvars, locNote_FieldName, "You must provide a note of explanation when entering both a copayment and coinsurance for the Medicare-covered stay.", errormsgtype, ErrorCollection)
                End If

                ' A blank tier count means one tier. Val of non-numeric text gives 0, so the loop
                ' below is skipped.
                If (Trim(GetValidateValue("PBP_B2_AD_COST_VARY_TIER_NUM") & "") <> Nothing) Then
                    ' For example, "3" gives i = 3, and the loop reads the _T1, _T2 and _T3
                    ' interval counts.
                    i = Val(Trim(GetValidateValue("PBP_B2_AD_COST_VARY_TIER_NUM") & ""))
                Else
                    i = 1
                End If
                If i >= 1 Then          'loop through the tiers offered
                    ' The Additional Days interval counts are read per tier, so one message can be
                    ' added for each tier that has both interval counts above 1.
                    For j = 1 To i 'i = the number of Tiers loop through all the tiers
                        ' For Additional Days, only interval counts above 1 on both sides trigger
                        ' the note. A plain percent or amount does not.
                        If Val(Trim(GetValidateValue("PBP_B2_COINS_AD_INTRVL_NUM_T" & j) & "")) > 1 And Val(Trim(GetValidateValue("PBP_B2_COPAY_AD_INTRVL_NUM_T" & j) & "")) > 1 Then
                            ' The tier number leads the text, so two failing tiers give two
                            ' separate messages, both on the note field.
                            Fill_Warn_Array(locvars, locNote_FieldName, "Tier " & j & " You must provide a note of explanation when entering both a copayment and coinsurance for Additional Days.", errormsgtype, ErrorCollection)
                        End If
                    Next
                End If

                ' The non-Medicare-covered stay has no Medicare-defined flag, so only a positive
                ' amount or more than one interval counts as used on each side. For example, 20%
                ' with a $50 copay needs a note.
                If (((Val(Trim(GetValidateValue("PBP_B2_COINS_NMCS_PCT") & "")) > 0 _
                    Or Val(Trim(GetValidateValue("PBP_B2_COINS_NMCS_INTRVL_NUM") & "")) > 1) _
                    And (Val(Trim(GetValidateValue("PBP_B2_COPAY_NMCS_AMT") & "")) > 0 _
                    Or Val(Trim(GetValidateValue("PBP_B2_COPAY_NMCS_INTRVL_NUM") & "")) > 1))) Then
                    Fill_Warn_Array(locvars, locNote_FieldName, "You must provide a note of explanation when entering both a copayment and coinsurance for the Non-Medicare-covered stay.", errormsgtype, ErrorCollection)
                End If
            End If

            ' Cost plans may not charge any coinsurance or copay for the first-tier
            ' Medicare-covered stay, so the limit passed to the message is 0.
            If locPlanType = "18" Or locPlanType = "19" Then
                ' This checks only the tier 1 per-stay percent. Any value above 0 is an error for
                ' a cost plan.
                If Val(GetValidateValue("PBP_B2_COINS_MCS_PCT_T1")) > 0 Then
                    ' MCerrmsgpercent is a module-level format string. "Stay" and 0 fill its
                    ' placeholders, so the message states a limit of 0.
                    Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_T1", String.Format(MCerrmsgpercent, "Stay", 0), errormsgtype, ErrorCollection)
                End If

                If Val(GetValidateValue("PBP_B2_COPAY_MCS_AMT_T1")) > 0 Then
                    ' This is the same rule for the tier 1 per-stay copay, using the amount
                    ' template with the same "Stay" and 0 arguments.
                    Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_T1", String.Format(MCerrmsgamount, "Stay", 0), errormsgtype, ErrorCollection)
                End If
            End If

            ' The 50% cap applies to every plan type. A cost plan with 60% therefore gets both the
            ' 0 message and the 50 message.
            If Val(GetValidateValue("PBP_B2_COINS_MCS_PCT_T1")) > 50 Then
                ' The limit placed in the message is 50, matching the test, so for a cost plan
                ' this message adds to the 0 message from above.
                Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_T1", String.Format(MCerrmsgpercent, "Stay", 50), errormsgtype, ErrorCollection)
            End If
            ' The non-Medicare-covered percent may go up to 100, unlike the 50 cap on the
            ' Medicare-covered tier 1 percent.
            If Val(GetValidateValue("PBP_B2_COINS_NMCS_PCT")) > 100 Then
                Fill_Warn_Array(locvars, "PBP_B2_COINS_NMCS_PCT", errmsgpercent, errormsgtype, ErrorCollection)
            End If

            ' These values are reset on each call. Because both MOOP flags start False and are set
            ' only inside "If locBD2", plans without locBD2 never reach the dollar-limit checks in
            ' the tier loop.
            locMoopCopayAmount = 0
            locMoopMoopCeiling = 0
            locValue = 0
            locGeo = Nothing
            locMandatoryMOOP = False
            locVoluntaryMOOP = False
            If locBD2 Then             'A Benefit 2 will not appear on a $0 SNP Bid.
                If locPlanType = "18" Or locPlanType = "19" Then        'Cost Plan
                    ' Cost plans skip GetMoopType and are set to mandatory directly. The voluntary
                    ' flag stays False for them.
                    locMandatoryMOOP = True
                Else
                    ' Non-cost plans take their MOOP type from GetMoopType. Cost plans are always
                    ' treated as mandatory MOOP.
                    GetMoopType(locMandatoryMOOP, locVoluntaryMOOP)
                End If
            End If

            'Medicare-covered and Additional Days tiers must agree.
            If Trim(GetValidateValue("PBP_B2_COST_VARY_TIER_NUM") & "") <> Nothing And Trim(GetValidateValue("PBP_B2_AD_COST_VARY_TIER_NUM") & "") <> Nothing Then
                ' This is a trimmed string comparison, not a numeric one, so "2" and "02" count as
                ' different. Both tier counts must be filled in before either rule is checked.
                If Trim(GetValidateValue("PBP_B2_COST_VARY_TIER_NUM") & "") <> Trim(GetValidateValue("PBP_B2_AD_COST_VARY_TIER_NUM") & "") Then
                    ' The message is attached to the Medicare-covered tier count, even though
                    ' either count could be the one that needs changing.
                    Fill_Warn_Array(locvars, "PBP_B2_COST_VARY_TIER_NUM", "If both Medicare-covered and Additional Days are tiered, the same number of tiers must be offered for both the Medicare-covered benefits and Additional Days.", errormsgtype, ErrorCollection)
                End If
                ' This compares the lowest-cost tier of the two sections as trimmed text. It runs
                ' under the same condition that both tier counts are filled in.
                If Trim(GetValidateValue("PBP_B2_AD_COST_VARY_LOW_TIER") & "") <> Trim(GetValidateValue("PBP_B2_COST_VARY_LOW_TIER") & "") Then
                    Fill_Warn_Array(locvars, "PBP_B2_AD_COST_VARY_LOW_TIER", "If both Medicare-covered and Additional Days are tiered, the lowest cost tier must be the same for both Medicare-covered benefits and Additional Days.", errormsgtype, ErrorCollection)
                End If
            End If

            'The maximum number of Additional Days must be the same for each tier.
            If Trim(GetValidateValue("PBP_B2_AD_COST_VARY_TIER_NUM") & "") <> Nothing Then
                'Coinsurance
                locMaxMCStayTier1 = Nothing
                locMaxMCStayTier2 = Nothing
                locMaxMCStayTier3 = Nothing
                locMaxMCStayFieldTier2 = Nothing
                locMaxMCStayFieldTier3 = Nothing
                ' For each tier, the maximum stay is the end day of the last filled interval,
                ' checked in the order 3, 2, 1. Only the Tier 2 and 3 field names are kept,
                ' because the messages always point at the later tier.
                If GetValidateValue("PBP_B2_COINS_AD_ENDD_INT3_T1") <> Nothing Then
                    ' The end day of the highest filled interval is taken. For example, if INT3 is
                    ' empty and INT2 is "60", tier 1's maximum is "60".
                    locMaxMCStayTier1 = GetValidateValue("PBP_B2_COINS_AD_ENDD_INT3_T1")
                ElseIf GetValidateValue("PBP_B2_COINS_AD_ENDD_INT2_T1") <> Nothing Then
                    locMaxMCStayTier1 = GetValidateValue("PBP_B2_COINS_AD_ENDD_INT2_T1")
                Else
                    ' When neither INT3 nor INT2 is filled, INT1 is used whatever its value. If it
                    ' is empty too, the tier holds an empty value and takes no part in the
                    ' comparisons below.
                    locMaxMCStayTier1 = GetValidateValue("PBP_B2_COINS_AD_ENDD_INT1_T1")
                End If
                If GetValidateValue("PBP_B2_COINS_AD_ENDD_INT3_T2") <> Nothing Then
                    locMaxMCStayTier2 = GetValidateValue("PBP_B2_COINS_AD_ENDD_INT3_T2")
                    ' The field name is saved together with the value so that the Tier 2 message
                    ' below points at the interval that was actually used.
                    locMaxMCStayFieldTier2 = "PBP_B2_COINS_AD_ENDD_INT3_T2"
                ElseIf GetValidateValue("PBP_B2_COINS_AD_ENDD_INT2_T2") <> Nothing Then
                    locMaxMCStayTier2 = GetValidateValue("PBP_B2_COINS_AD_ENDD_INT2_T2")
                    locMaxMCStayFieldTier2 = "PBP_B2_COINS_AD_ENDD_INT2_T2"
                Else
                    locMaxMCStayTier2 = GetValidateValue("PBP_B2_COINS_AD_ENDD_INT1_T2")
                    locMaxMCStayFieldTier2 = "PBP_B2_COINS_AD_ENDD_INT1_T2"
                End If
                If GetValidateValue("PBP_B2_COINS_AD_ENDD_INT3_T3") <> Nothing Then
                    locMaxMCStayTier3 = GetValidateValue("PBP_B2_COINS_AD_ENDD_INT3_T3")
                    locMaxMCStayFieldTier3 = "PBP_B2_COINS_AD_ENDD_INT3_T3"
                ElseIf GetValidateValue("PBP_B2_COINS_AD_ENDD_INT2_T3") <> Nothing Then
                    locMaxMCStayTier3 = GetValidateValue("PBP_B2_COINS_AD_ENDD_INT2_T3")
                    locMaxMCStayFieldTier3 = "PBP_B2_COINS_AD_ENDD_INT2_T3"
                Else
                    locMaxMCStayTier3 = GetValidateValue("PBP_B2_COINS_AD_ENDD_INT1_T3")
                    locMaxMCStayFieldTier3 = "PBP_B2_COINS_AD_ENDD_INT1_T3"
                End If
                ' Tier 1 is the reference value. If Tier 1 is empty, Tier 2 becomes the reference
                ' for Tier 3. Empty tiers are never compared. The comparison is on strings, so
                ' "30" and "030" do not match.
                If locMaxMCStayTier1 <> Nothing Then
                    If locMaxMCStayTier2 <> Nothing Then
                        If locMaxMCStayTier1 <> locMaxMCStayTier2 Then
                            ' The message goes to the tier 2 end-day field that was picked above.
                            ' For example, tier 1 at "60" and tier 2 at "90" flags the tier 2
                            ' field.
                            Fill_Warn_Array(locvars, locMaxMCStayFieldTier2, "The maximum number of additional days for Tier 2 must equal the maximum number of days entered for Tier 1.", errormsgtype, ErrorCollection)
                        End If
                    End If
                    If locMaxMCStayTier3 <> Nothing Then
                        If locMaxMCStayTier1 <> locMaxMCStayTier3 Then
                            ' Tier 3 is always compared with tier 1, never with tier 2, while tier
                            ' 1 has a value. Tiers 2 and 3 may both be reported on the same pass.
                            Fill_Warn_Array(locvars, locMaxMCStayFieldTier3, "The maximum number of additional days for Tier 3 must equal the maximum number of days entered for Tier 1.", errormsgtype, ErrorCollection)
                        End If
                    End If
                Else
                    ' For example, with tier 1 empty, tier 2 at "60" and tier 3 at "90", one
                    ' message is added on the tier 3 field.
                    If locMaxMCStayTier2 <> Nothing Then
                        If locMaxMCStayTier3 <> Nothing Then
                            If locMaxMCStayTier2 <> locMaxMCStayTier3 Then
                                Fill_Warn_Array(locvars, locMaxMCStayFieldTier3, "The maximum number of additional days for Tier 3 must equal the maximum number of days entered for Tier 2.", errormsgtype, ErrorCollection)
                            End If
                        End If
                    End If
                End If

                'Copayment
                locMaxMCStayTier1 = Nothing
                locMaxMCStayTier2 = Nothing
                locMaxMCStayTier3 = Nothing
                locMaxMCStayFieldTier2 = Nothing
                locMaxMCStayFieldTier3 = Nothing
                ' The copayment pass repeats the coinsurance logic on the COPAY end-day fields. A
                ' mismatch in both passes gives two messages with the same text on different
                ' fields.
                If GetValidateValue("PBP_B2_COPAY_AD_ENDD_INT3_T1") <> Nothing Then
                    locMaxMCStayTier1 = GetValidateValue("PBP_B2_COPAY_AD_ENDD_INT3_T1")
                ElseIf GetValidateValue("PBP_B2_COPAY_AD_ENDD_INT2_T1") <> Nothing Then
                    locMaxMCStayTier1 = GetValidateValue("PBP_B2_COPAY_AD_ENDD_INT2_T1")
                Else
                    locMaxMCStayTier1 = GetValidateValue("PBP_B2_COPAY_AD_ENDD_INT1_T1")
                End If
                If GetValidateValue("PBP_B2_COPAY_AD_ENDD_INT3_T2") <> Nothing Then
                    locMaxMCStayTier2 = GetValidateValue("PBP_B2_COPAY_AD_ENDD_INT3_T2")
                    locMaxMCStayFieldTier2 = "PBP_B2_COPAY_AD_ENDD_INT3_T2"
                ElseIf GetValidateValue("PBP_B2_COPAY_AD_ENDD_INT2_T2") <> Nothing Then
                    locMaxMCStayTier2 = GetValidateValue("PBP_B2_COPAY_AD_ENDD_INT2_T2")
                    locMaxMCStayFieldTier2 = "PBP_B2_COPAY_AD_ENDD_INT2_T2"
                Else
                    locMaxMCStayTier2 = GetValidateValue("PBP_B2_COPAY_AD_ENDD_INT1_T2")
                    locMaxMCStayFieldTier2 = "PBP_B2_COPAY_AD_ENDD_INT1_T2"
                End If
                If GetValidateValue("PBP_B2_COPAY_AD_ENDD_INT3_T3") <> Nothing Then
                    locMaxMCStayTier3 = GetValidateValue("PBP_B2_COPAY_AD_ENDD_INT3_T3")
                    locMaxMCStayFieldTier3 = "PBP_B2_COPAY_AD_ENDD_INT3_T3"
                ElseIf GetValidateValue("PBP_B2_COPAY_AD_ENDD_INT2_T3") <> Nothing Then
                    locMaxMCStayTier3 = GetValidateValue("PBP_B2_COPAY_AD_ENDD_INT2_T3")
                    locMaxMCStayFieldTier3 = "PBP_B2_COPAY_AD_ENDD_INT2_T3"
                Else
                    locMaxMCStayTier3 = GetValidateValue("PBP_B2_COPAY_AD_ENDD_INT1_T3")
                    locMaxMCStayFieldTier3 = "PBP_B2_COPAY_AD_ENDD_INT1_T3"
                End If
                ' These are the same rules as the coinsurance comparison: tier 1 is the reference
                ' when present, and tier 2 is the reference otherwise.
                If locMaxMCStayTier1 <> Nothing Then
                    If locMaxMCStayTier2 <> Nothing Then
                        If locMaxMCStayTier1 <> locMaxMCStayTier2 Then
                            Fill_Warn_Array(locvars, locMaxMCStayFieldTier2, "The maximum number of additional days for Tier 2 must equal the maximum number of days entered for Tier 1.", errormsgtype, ErrorCollection)
                        End If
                    End If
                    If locMaxMCStayTier3 <> Nothing Then
                        If locMaxMCStayTier1 <> locMaxMCStayTier3 Then
                            Fill_Warn_Array(locvars, locMaxMCStayFieldTier3, "The maximum number of additional days for Tier 3 must equal the maximum number of days entered for Tier 1.", errormsgtype, ErrorCollection)
                        End If
                    End If
                Else
                    If locMaxMCStayTier2 <> Nothing Then
                        If locMaxMCStayTier3 <> Nothing Then
                            If locMaxMCStayTier2 <> locMaxMCStayTier3 Then
                                Fill_Warn_Array(locvars, locMaxMCStayFieldTier3, "The maximum number of additional days for Tier 3 must equal the maximum number of days entered for Tier 2.", errormsgtype, ErrorCollection)
                            End If
                        End If
                    End If
                End If
            End If

            'Validate the Medicare-covered stay cost sharing for each tier.
            If Trim(GetValidateValue("PBP_B2_COST_VARY_TIER_NUM") & "") <> Nothing Then
                ' A blank Medicare-covered tier count means one tier. Non-numeric text gives 0,
                ' which skips the loop.
                i = Val(Trim(GetValidateValue("PBP_B2_COST_VARY_TIER_NUM") & ""))
            Else
                ' An empty Medicare-covered tier count still runs the loop once for tier 1.
                i = 1
            End If
            'MCargs created at top of validate file for all variable error messages.
            MCargs = New Object() {"Day", 50}
            ' locGeo adds " for Tier n" to messages only for tiers 2 and 3. Tier 1 messages carry
            ' no suffix.
            For j = 1 To i
                If j > 1 Then
                    ' For example, on the second pass the messages end with " for Tier 2.", while
                    ' tier 1 messages end with just ".".
                    locGeo = " for Tier " & j
                Else
                    locGeo = Nothing
                End If

                ' Interval percents and day ranges are checked only when the tier has more than
                ' one interval. A single interval relies on the plain percent checks above.
                If Trim(GetValidateValue("PBP_B2_COINS_MCS_INT_NUM_T" & j)) <> Nothing And Val(Trim(GetValidateValue("PBP_B2_COINS_MCS_INT_NUM_T" & j))) > 1 Then
                    ' Each interval percent of this tier is capped at 50. The message adds "Tier
                    ' j: " before the shared template text.
                    If Val(GetValidateValue("PBP_B2_COINS_MCS_PCT_INT1_T" & j)) > 50 Then
                        ' The template is filled from MCargs ("Day", 50), so every interval
                        ' message here states the same 50 limit.
                        Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_INT1_T" & j, "Tier " & j & ": " & String.Format(MCerrmsgpercent, MCargs), errormsgtype, ErrorCollection)
                    End If

                    If Val(GetValidateValue("PBP_B2_COINS_MCS_PCT_INT2_T" & j)) > 50 Then
                        Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_INT2_T" & j, "Tier " & j & ": " & String.Format(MCerrmsgpercent, MCargs), errormsgtype, ErrorCollection)
                    End If

                    If Val(GetValidateValue("PBP_B2_COINS_MCS_PCT_INT3_T" & j)) > 50 Then
                        Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_INT3_T" & j, "Tier " & j & ": " & String.Format(MCerrmsgpercent, MCargs), errormsgtype, ErrorCollection)
                    End If

                    locBenefitCollection = New Microsoft.VisualBasic.Collection
                    ' The begin and end day fields of all three intervals are offered to the
                    ' collection. Which entries are actually added is decided inside
                    ' Fill_Interval_Collection.
                    Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COINS_MCS_BGND_INT1_T" & j, "PBP_B2_COINS_MCS_ENDD_INT1_T" & j)
                    Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COINS_MCS_BGND_INT2_T" & j, "PBP_B2_COINS_MCS_ENDD_INT2_T" & j)
                    Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COINS_MCS_BGND_INT3_T" & j, "PBP_B2_COINS_MCS_ENDD_INT3_T" & j)
                    'Validate Interval "Between Days" Fields
                    If locBenefitCollection.Count > 0 And (Val(Trim(GetValidateValue("PBP_B2_COINS_MCS_INT_NUM_T" & j))) - 1) * 2 = locBenefitCollection.Count Then
                        ' The allowed day range passed is "1" to "100". The label text is passed
                        ' for use in the messages from Validate_Interval_BegEnd_Fields.
                        Validate_Interval_BegEnd_Fields(locvars, locBenefitCollection, ErrorCollection, "1", "100", "Medicare-covered Coinsurance", "Day")
                    End If

                    ' The collection is dropped before the MOOP checks, which read the fields
                    ' directly.
                    locBenefitCollection = Nothing
                    If locBD2 Then
                        ' Limits per MOOP type: mandatory uses 0 for days 1-20 and 188 for days
                        ' 21-100. Voluntary uses 20 for days 1-20 (0 for cost plans) and 188 for
                        ' days 21-100. Both branches set the ceiling so that a later tier never
                        ' uses a stale value.
                        If locMandatoryMOOP Then
                            ' Both branches give 0, so under mandatory MOOP the first-20-day limit
                            ' is 0 for cost and non-cost plans alike.
                            If locPlanType = "18" Or locPlanType = "19" Then
                                locMoopCopayAmount = 0
                            Else
                                locMoopCopayAmount = 0
                            End If
                            locMoopMoopCeiling = 188
                        ElseIf locVoluntaryMOOP Then
                            If locPlanType = "18" Or locPlanType = "19" Then
                                locMoopCopayAmount = 0
                            Else
                                ' Only a voluntary-MOOP plan that is not a cost plan gets the
                                ' non-zero limit of 20 per day for the first 20 days.
                                locMoopCopayAmount = 20
                            End If
                            locMoopMoopCeiling = 188
                        End If
                        ' When locBD2 is True but GetMoopType set neither flag, no limit is
                        ' applied to this tier.
                        If locMandatoryMOOP Or locVoluntaryMOOP Then
                            ' The percent is turned into a per-day dollar figure before it is
                            ' compared with the dollar limits. For example, 5% gives 5 / 100 * 518
                            ' = 25.9, which is above the voluntary limit of 20. An empty percent
                            ' gives 0 and never exceeds a limit.
                            locValue = Val(GetValidateValue("PBP_B2_COINS_MCS_PCT_INT1_T" & j) & "") / 100 * 518
                            If locValue > locMoopCopayAmount And ((Val(GetValidateValue("PBP_B2_COINS_MCS_BGND_INT1_T" & j) & "") >= 1 AndAlso Val(GetValidateValue("PBP_B2_COINS_MCS_BGND_INT1_T" & j) <= 20) <> 0) Or (Val(GetValidateValue("PBP_B2_COINS_MCS_ENDD_INT1_T" & j) & "") >= 1 AndAlso Val(GetValidateValue("PBP_B2_COINS_MCS_ENDD_INT1_T" & j) <= 20) <> 0)) Then
                                ' A limit of 0 selects the "$0" wording. Any other limit is
                                ' printed in the message. For example, the voluntary non-cost
                                ' limit shows "$20 per day".
                                If locMoopCopayAmount = 0 Then
                                    Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_INT1_T" & j, "Coinsurance cost sharing must be $0 for the first 20 days" & locGeo & ".", errormsgtype, ErrorCollection)
                                Else
                                    Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_INT1_T" & j, "Coinsurance cost sharing must be less than or equal to the actuarial equivalent value of $" & locMoopCopayAmount & " per day for the first 20 days" & locGeo & ".", errormsgtype, ErrorCollection)
                                End If
                            End If
                            ' The second interval repeats the same calculation and message choice,
                            ' with the INT2 percent and day fields.
                            locValue = Val(GetValidateValue("PBP_B2_COINS_MCS_PCT_INT2_T" & j) & "") / 100 * 518
                            If locValue > locMoopCopayAmount And ((Val(GetValidateValue("PBP_B2_COINS_MCS_BGND_INT2_T" & j) & "") >= 1 AndAlso Val(GetValidateValue("PBP_B2_COINS_MCS_BGND_INT2_T" & j) <= 20) <> 0) Or (Val(GetValidateValue("PBP_B2_COINS_MCS_ENDD_INT2_T" & j) & "") >= 1 AndAlso Val(GetValidateValue("PBP_B2_COINS_MCS_ENDD_INT2_T" & j) <= 20) <> 0)) Then
                                If locMoopCopayAmount = 0 Then
                                    Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_INT2_T" & j, "Coinsurance cost sharing must be $0 for the first 20 days" & locGeo & ".", errormsgtype, ErrorCollection)
                                Else
                                    Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_INT2_T" & j, "Coinsurance cost sharing must be less than or equal to the actuarial equivalent value of $" & locMoopCopayAmount & " per day for the first 20 days" & locGeo & ".", errormsgtype, ErrorCollection)
                                End If
                            End If
                            ' The third interval repeats the same calculation and message choice,
                            ' with the INT3 fields.
                            locValue = Val(GetValidateValue("PBP_B2_COINS_MCS_PCT_INT3_T" & j) & "") / 100 * 518
                            If locValue > locMoopCopayAmount And ((Val(GetValidateValue("PBP_B2_COINS_MCS_BGND_INT3_T" & j) & "") >= 1 AndAlso Val(GetValidateValue("PBP_B2_COINS_MCS_BGND_INT3_T" & j) <= 20) <> 0) Or (Val(GetValidateValue("PBP_B2_COINS_MCS_ENDD_INT3_T" & j) & "") >= 1 AndAlso Val(GetValidateValue("PBP_B2_COINS_MCS_ENDD_INT3_T" & j) <= 20) <> 0)) Then
                                If locMoopCopayAmount = 0 Then
                                    Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_INT3_T" & j, "Coinsurance cost sharing must be $0 for the first 20 days" & locGeo & ".", errormsgtype, ErrorCollection)
                                Else
                                    Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_INT3_T" & j, "Coinsurance cost sharing must be less than or equal to the actuarial equivalent value of $" & locMoopCopayAmount & " per day for the first 20 days" & locGeo & ".", errormsgtype, ErrorCollection)
                                End If
                            End If

                            ' This is the days 21-100 check against locMoopMoopCeiling. For
                            ' example, 40% gives 207.2, which is above 188, while 35% gives 181.3,
                            ' which passes.
                            locValue = Val(GetValidateValue("PBP_B2_COINS_MCS_PCT_INT1_T" & j) & "") / 100 * 518
                            If locValue > locMoopMoopCeiling And ((Val(GetValidateValue("PBP_B2_COINS_MCS_BGND_INT1_T" & j) & "") > 20 AndAlso Val(GetValidateValue("PBP_B2_COINS_MCS_BGND_INT1_T" & j) <= 100) <> 0) Or (Val(GetValidateValue("PBP_B2_COINS_MCS_ENDD_INT1_T" & j) & "") > 20 AndAlso Val(GetValidateValue("PBP_B2_COINS_MCS_ENDD_INT1_T" & j) <= 100) <> 0)) Then
                                ' Unlike the first-20-day messages, there is only one wording
                                ' here. It always prints the ceiling, which is 188 in both MOOP
                                ' branches.
                                Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_INT1_T" & j, "Coinsurance cost sharing must be less than or equal to actuarial equivalent value of $" & locMoopMoopCeiling & " per day for days 21-100" & locGeo & ".", errormsgtype, ErrorCollection)
                            End If
                            locValue = Val(GetValidateValue("PBP_B2_COINS_MCS_PCT_INT2_T" & j) & "") / 100 * 518
                            If locValue > locMoopMoopCeiling And ((Val(GetValidateValue("PBP_B2_COINS_MCS_BGND_INT2_T" & j) & "") > 20 AndAlso Val(GetValidateValue("PBP_B2_COINS_MCS_BGND_INT2_T" & j) <= 100) <> 0) Or (Val(GetValidateValue("PBP_B2_COINS_MCS_ENDD_INT2_T" & j) & "") > 20 AndAlso Val(GetValidateValue("PBP_B2_COINS_MCS_ENDD_INT2_T" & j) <= 100) <> 0)) Then
                                Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_INT2_T" & j, "Coinsurance cost sharing must be less than or equal to actuarial equivalent value of $" & locMoopMoopCeiling & " per day for days 21-100" & locGeo & ".", errormsgtype, ErrorCollection)
                            End If
                            locValue = Val(GetValidateValue("PBP_B2_COINS_MCS_PCT_INT3_T" & j) & "") / 100 * 518
                            If locValue > locMoopMoopCeiling And ((Val(GetValidateValue("PBP_B2_COINS_MCS_BGND_INT3_T" & j) & "") > 20 AndAlso Val(GetValidateValue("PBP_B2_COINS_MCS_BGND_INT3_T" & j) <= 100) <> 0) Or (Val(GetValidateValue("PBP_B2_COINS_MCS_ENDD_INT3_T" & j) & "") > 20 AndAlso Val(GetValidateValue("PBP_B2_COINS_MCS_ENDD_INT3_T" & j) <= 100) <> 0)) Then
                                Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_INT3_T" & j, "Coinsurance cost sharing must be less than or equal to actuarial equivalent value of $" & locMoopMoopCeiling & " per day for days 21-100" & locGeo & ".", errormsgtype, ErrorCollection)
                            End If
                        End If
                    End If
                End If

                'Validate copayment intervals
                If Trim(GetValidateValue("PBP_B2_COPAY_MCS_INT_NUM_T" & j)) <> Nothing And Val(Trim(GetValidateValue("PBP_B2_COPAY_MCS_INT_NUM_T" & j))) > 1 Then
                    ' The copayment intervals get their own collection and run the same
                    ' interval-count test and day-range check as the coinsurance intervals.
                    locBenefitCollection = New Microsoft.VisualBasic.Collection
                    Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COPAY_MCS_BGND_INT1_T" & j, "PBP_B2_COPAY_MCS_ENDD_INT1_T" & j)
                    Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COPAY_MCS_BGND_INT2_T" & j, "PBP_B2_COPAY_MCS_ENDD_INT2_T" & j)
                    Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COPAY_MCS_BGND_INT3_T" & j, "PBP_B2_COPAY_MCS_ENDD_INT3_T" & j)
                    'Validate Begin End Fields
                    If locBenefitCollection.Count > 0 And (Val(Trim(GetValidateValue("PBP_B2_COPAY_MCS_INT_NUM_T" & j))) - 1) * 2 = locBenefitCollection.Count Then
                        ' The range is again "1" to "100". Only the label changes so the messages
                        ' name the copayment.
                        Validate_Interval_BegEnd_Fields(locvars, locBenefitCollection, ErrorCollection, "1", "100", "Medicare-covered Copayment", "Day")
                    End If
                    locBenefitCollection = Nothing
                    ' Copay amounts are already in dollars, so they are compared with the limits
                    ' directly, with no 518 scaling.
                    If locMandatoryMOOP Or locVoluntaryMOOP Then
                        ' The limits are reassigned here so the copay checks have the right values
                        ' even when this tier's coinsurance block did not run.
                        If locMandatoryMOOP Then
                            If locPlanType = "18" Or locPlanType = "19" Then
                                locMoopCopayAmount = 0
                            Else
                                locMoopCopayAmount = 0
                            End If
                            locMoopMoopCeiling = 188
                        ElseIf locVoluntaryMOOP Then
                            If locPlanType = "18" Or locPlanType = "19" Then
                                locMoopCopayAmount = 0
                            Else
                                locMoopCopayAmount = 20
                            End If
                            locMoopMoopCeiling = 188
                        End If

                        ' The copay amount is compared without scaling. For example, under
                        ' voluntary MOOP a non-cost plan with $25 exceeds the limit of 20.
                        If Val(GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT1_T" & j) & "") > locMoopCopayAmount And ((Val(GetValidateValue("PBP_B2_COPAY_MCS_BGND_INT1_T" & j) & "") >= 1 AndAlso Val(GetValidateValue("PBP_B2_COPAY_MCS_BGND_INT1_T" & j) <= 20) <> 0) Or (Val(GetValidateValue("PBP_B2_COPAY_MCS_ENDD_INT1_T" & j) & "") >= 1 AndAlso Val(GetValidateValue("PBP_B2_COPAY_MCS_ENDD_INT1_T" & j) <= 20) <> 0)) Then
                            If locMoopCopayAmount = 0 Then
                                Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_INT1_T" & j, "Copayment cost sharing must be $0 for the first 20 days" & locGeo & ".", errormsgtype, ErrorCollection)
                            Else
                                ' This message prints the limit with no "per day" or "actuarial
                                ' equivalent" wording, because the amount is already in dollars.
                                Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_INT1_T" & j, "Copayment cost sharing must be less than or equal to $" & locMoopCopayAmount & " for the first 20 days" & locGeo & ".", errormsgtype, ErrorCollection)
                            End If
                        End If

                        If Val(GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT2_T" & j) & "") > locMoopCopayAmount And ((Val(GetValidateValue("PBP_B2_COPAY_MCS_BGND_INT2_T" & j) & "") >= 1 AndAlso Val(GetValidateValue("PBP_B2_COPAY_MCS_BGND_INT2_T" & j) <= 20) <> 0) Or (Val(GetValidateValue("PBP_B2_COPAY_MCS_ENDD_INT2_T" & j) & "") >= 1 AndAlso Val(GetValidateValue("PBP_B2_COPAY_MCS_ENDD_INT2_T" & j) <= 20) <> 0)) Then
                            If locMoopCopayAmount = 0 Then
                                Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_INT2_T" & j, "Copayment cost sharing must be $0 for the first 20 days" & locGeo & ".", errormsgtype, ErrorCollection)
                            Else
                                Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_INT2_T" & j, "Copayment cost sharing must be less than or equal to $" & locMoopCopayAmount & " for the first 20 days" & locGeo & ".", errormsgtype, ErrorCollection)
                            End If
                        End If

                        If Val(GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT3_T" & j) & "") > locMoopCopayAmount And ((Val(GetValidateValue("PBP_B2_COPAY_MCS_BGND_INT3_T" & j) & "") >= 1 AndAlso Val(GetValidateValue("PBP_B2_COPAY_MCS_BGND_INT3_T" & j) <= 20) <> 0) Or (Val(GetValidateValue("PBP_B2_COPAY_MCS_ENDD_INT3_T" & j) & "") >= 1 AndAlso Val(GetValidateValue("PBP_B2_COPAY_MCS_ENDD_INT3_T" & j) <= 20) <> 0)) Then
                            If locMoopCopayAmount = 0 Then
                                Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_INT3_T" & j, "Copayment cost sharing must be $0 for the first 20 days" & locGeo & ".", errormsgtype, ErrorCollection)
                            Else
                                Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_INT3_T" & j, "Copayment cost sharing must be less than or equal to $" & locMoopCopayAmount & " for the first 20 days" & locGeo & ".", errormsgtype, ErrorCollection)
                            End If
                        End If

                        If Val(GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT1_T" & j) & "") > locMoopMoopCeiling And ((Val(GetValidateValue("PBP_B2_COPAY_MCS_BGND_INT1_T" & j) & "") > 20 AndAlso Val(GetValidateValue("PBP_B2_COPAY_MCS_BGND_INT1_T" & j) <= 100) <> 0) Or (Val(GetValidateValue("PBP_B2_COPAY_MCS_ENDD_INT1_T" & j) & "") > 20 AndAlso Val(GetValidateValue("PBP_B2_COPAY_MCS_ENDD_INT1_T" & j) <= 100) <> 0)) Then
                            ' For example, a $200 copay is above the ceiling of 188, while $188 is
                            ' exactly at the limit and passes the ">" test.
                            Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_INT1_T" & j, "Copayment cost sharing must be less than or equal to $" & locMoopMoopCeiling & " for days 21 - 100" & locGeo & ".", errormsgtype, ErrorCollection)
                        End If

                        If Val(GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT2_T" & j) & "") > locMoopMoopCeiling And ((Val(GetValidateValue("PBP_B2_COPAY_MCS_BGND_INT2_T" & j) & "") > 20 AndAlso Val(GetValidateValue("PBP_B2_COPAY_MCS_BGND_INT2_T" & j) <= 100) <> 0) Or (Val(GetValidateValue("PBP_B2_COPAY_MCS_ENDD_INT2_T" & j) & "") > 20 AndAlso Val(GetValidateValue("PBP_B2_COPAY_MCS_ENDD_INT2_T" & j) <= 100) <> 0)) Then
                            Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_INT2_T" & j, "Copayment cost sharing must be less than or equal to $" & locMoopMoopCeiling & " for days 21 - 100" & locGeo & ".", errormsgtype, ErrorCollection)
                        End If

                        If Val(GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT3_T" & j) & "") > locMoopMoopCeiling And ((Val(GetValidateValue("PBP_B2_COPAY_MCS_BGND_INT3_T" & j) & "") > 20 AndAlso Val(GetValidateValue("PBP_B2_COPAY_MCS_BGND_INT3_T" & j) <= 100) <> 0) Or (Val(GetValidateValue("PBP_B2_COPAY_MCS_ENDD_INT3_T" & j) & "") > 20 AndAlso Val(GetValidateValue("PBP_B2_COPAY_MCS_ENDD_INT3_T" & j) <= 100) <> 0)) Then
                            Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_INT3_T" & j, "Copayment cost sharing must be less than or equal to $" & locMoopMoopCeiling & " for days 21 - 100" & locGeo & ".", errormsgtype, ErrorCollection)
                        End If
                    End If
                End If

                ' With a single tier the loop ends here after its first pass.
                If i = 1 Then
                    Exit For
                End If
            Next

            'Test that A/D cost-sharing has the same design when A/D cost sharing exists.
            If Mid(GetValidateValue("PBP_B2_BENDESC_AD_NMCS"), 2, 1) = "1" Then
                ' The Additional Days tier count follows the same rule as before: blank means one
                ' tier, and non-numeric text gives 0 and skips the loop.
                If (Trim(GetValidateValue("PBP_B2_AD_COST_VARY_TIER_NUM") & "") <> Nothing) Then
                    i = Val(Trim(GetValidateValue("PBP_B2_AD_COST_VARY_TIER_NUM") & ""))
                Else
                    i = 1
                End If
                If i >= 1 Then          'loop through the tiers offered
                    For j = 1 To i 'i = the number of Tiers loop through all the tiers

                        'INTERVAL Beneficiary Coinsurance Occurrence value exists
                        If Trim(GetValidateValue("PBP_B2_COINS_AD_INTRVL_NUM_T" & j)) <> Nothing And Val(Trim(GetValidateValue("PBP_B2_COINS_AD_INTRVL_NUM_T" & j))) > 1 Then
                            ' Additional Days coinsurance is capped at 100%, not the 50% used for
                            ' the Medicare-covered stay.
                            If Val(GetValidateValue("PBP_B2_COINS_AD_PCT_INT1_T" & j)) > 100 Then
                                ' Each Additional Days interval percent is tested only when the
                                ' tier has more than one interval.
                                Fill_Warn_Array(locvars, "PBP_B2_COINS_AD_PCT_INT1_T" & j, errmsgpercent, errormsgtype, ErrorCollection)
                            End If
                            If Val(GetValidateValue("PBP_B2_COINS_AD_PCT_INT2_T" & j)) > 100 Then
                                Fill_Warn_Array(locvars, "PBP_B2_COINS_AD_PCT_INT2_T" & j, errmsgpercent, errormsgtype, ErrorCollection)
                            End If
                            If Val(GetValidateValue("PBP_B2_COINS_AD_PCT_INT3_T" & j)) > 100 Then
                                Fill_Warn_Array(locvars, "PBP_B2_COINS_AD_PCT_INT3_T" & j, errmsgpercent, errormsgtype, ErrorCollection)
                            End If
                            locBenefitCollection = New Microsoft.VisualBasic.Collection
                            ' These are the Additional Days begin and end day fields for each of
                            ' the three intervals of tier j.
                            Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COINS_AD_BGND_INT1_T" & j, "PBP_B2_COINS_AD_ENDD_INT1_T" & j)
                            Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COINS_AD_BGND_INT2_T" & j, "PBP_B2_COINS_AD_ENDD_INT2_T" & j)
                            Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COINS_AD_BGND_INT3_T" & j, "PBP_B2_COINS_AD_ENDD_INT3_T" & j)
                            'Validate Interval "Between Days" Fields
                            If locBenefitCollection.Count > 0 And (Val(Trim(GetValidateValue("PBP_B2_COINS_AD_INTRVL_NUM_T" & j))) - 1) * 2 = locBenefitCollection.Count And Trim(GetValidateValue("PBP_B2_BENEDESC_LIM_AD")) <> Nothing Then
                                ' A limit code of "1" allows Additional Days from day 101 to day
                                ' 999.
                                If Trim(GetValidateValue("PBP_B2_BENEDESC_LIM_AD")) = "1" Then
                                    'Allow for a max stay value
                                    Validate_Interval_BegEnd_Fields(locvars, locBenefitCollection, ErrorCollection, "101", "999", "Additional Days Coinsurance", "Day")
                                Else
                                    ' A limit code of "2" needs the day count in
                                    ' PBP_B2_BENDESC_AD. Any other code, or a missing count, gets
                                    ' no day-range check.
                                    If Trim(GetValidateValue("PBP_B2_BENEDESC_LIM_AD")) = "2" And Trim(GetValidateValue("PBP_B2_BENDESC_AD")) <> Nothing Then
                                        ' The upper bound is 101 + (days − 1). For example, 30
                                        ' days gives 130, so the intervals must fall between day
                                        ' 101 and day 130.
                                        Validate_Interval_BegEnd_Fields(locvars, locBenefitCollection, ErrorCollection, "101", Str(101 + (Val(Trim(GetValidateValue("PBP_B2_BENDESC_AD"))) - 1)), "Additional Days Coinsurance", "Day")
                                    End If
                                End If
                            End If

                            locBenefitCollection = Nothing
                        End If

                        'INTERVAL Beneficiary Copayment Occurrence value exists
                        If Trim(GetValidateValue("PBP_B2_COPAY_AD_INTRVL_NUM_T" & j)) <> Nothing And Val(Trim(GetValidateValue("PBP_B2_COPAY_AD_INTRVL_NUM_T" & j))) > 1 Then
                            locBenefitCollection = New Microsoft.VisualBasic.Collection
                            Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COPAY_AD_BGND_INT1_T" & j, "PBP_B2_COPAY_AD_ENDD_INT1_T" & j)
                            Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COPAY_AD_BGND_INT2_T" & j, "PBP_B2_COPAY_AD_ENDD_INT2_T" & j)
                            Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COPAY_AD_BGND_INT3_T" & j, "PBP_B2_COPAY_AD_ENDD_INT3_T" & j)
                            'Validate Interval "Between Days" Fields
                            If locBenefitCollection.Count > 0 And (Val(Trim(GetValidateValue("PBP_B2_COPAY_AD_INTRVL_NUM_T" & j))) - 1) * 2 = locBenefitCollection.Count And Trim(GetValidateValue("PBP_B2_BENEDESC_LIM_AD")) <> Nothing Then
                                ' The copayment intervals use the same limit codes: "1" gives days
                                ' 101-999 and "2" gives 101 up to the last day worked out from
                                ' PBP_B2_BENDESC_AD.
                                If Trim(GetValidateValue("PBP_B2_BENEDESC_LIM_AD")) = "1" Then
                                    'Allow for a max stay value
                                    Validate_Interval_BegEnd_Fields(locvars, locBenefitCollection, ErrorCollection, "101", "999", "Additional Days Copayment ", "Day")
                                Else
                                    If Trim(GetValidateValue("PBP_B2_BENEDESC_LIM_AD")) = "2" And Trim(GetValidateValue("PBP_B2_BENDESC_AD")) <> Nothing Then
                                        ' For example, with PBP_B2_BENDESC_AD set to 10, the copay
                                        ' intervals must fall within days 101 to 110.
                                        Validate_Interval_BegEnd_Fields(locvars, locBenefitCollection, ErrorCollection, "101", Str(101 + (Val(Trim(GetValidateValue("PBP_B2_BENDESC_AD"))) - 1)), "Additional Days Copayment", "Day")
                                    End If
                                End If
                            End If

                            locBenefitCollection = Nothing
                        End If

                    Next
                End If
            End If
            'End of test of descriptor



            'INTERVAL Non-Medicare-covered Coinsurance
            If Trim(GetValidateValue("PBP_B2_COINS_NMCS_INTRVL_NUM")) <> Nothing And Val(Trim(GetValidateValue("PBP_B2_COINS_NMCS_INTRVL_NUM"))) > 1 Then
                ' These interval percents are checked only when there is more than one
                ' non-Medicare-covered interval. Each is capped at 100.
                If Val(GetValidateValue("PBP_B2_COINS_NMCS_PCT_INTRVL1")) > 100 Then
                    Fill_Warn_Array(locvars, "PBP_B2_COINS_NMCS_PCT_INTRVL1", errmsgpercent, errormsgtype, ErrorCollection)
                End If
                If Val(GetValidateValue("PBP_B2_COINS_NMCS_PCT_INTRVL2")) > 100 Then
                    Fill_Warn_Array(locvars, "PBP_B2_COINS_NMCS_PCT_INTRVL2", errmsgpercent, errormsgtype, ErrorCollection)
                End If
                If Val(GetValidateValue("PBP_B2_COINS_NMCS_PCT_INTRVL3")) > 100 Then
                    Fill_Warn_Array(locvars, "PBP_B2_COINS_NMCS_PCT_INTRVL3", errmsgpercent, errormsgtype, ErrorCollection)
                End If
                locBenefitCollection = New Microsoft.VisualBasic.Collection
                Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COINS_NMCS_BGND_INTRVL1", "PBP_B2_COINS_NMCS_ENDD_INTRVL1")
                Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COINS_NMCS_BGND_INTRVL2", "PBP_B2_COINS_NMCS_ENDD_INTRVL2")
                Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COINS_NMCS_BGND_INTRVL3", "PBP_B2_COINS_NMCS_ENDD_INTRVL3")
                'Validate Interval "Between Days" Fields
                If locBenefitCollection.Count > 0 And (Val(Trim(GetValidateValue("PBP_B2_COINS_NMCS_INTRVL_NUM"))) - 1) * 2 = locBenefitCollection.Count Then
                    ' Nothing is passed as the upper bound, so these day ranges only have the
                    ' lower limit of day 1.
                    Validate_Interval_BegEnd_Fields(locvars, locBenefitCollection, ErrorCollection, "1", Nothing, "Non-Medicare-covered Coinsurance", "Day")
                End If

                locBenefitCollection = Nothing
            End If

            'INTERVAL Non-Medicare-covered Copayment
            If Trim(GetValidateValue("PBP_B2_COPAY_NMCS_INTRVL_NUM")) <> Nothing And Val(Trim(GetValidateValue("PBP_B2_COPAY_NMCS_INTRVL_NUM"))) > 1 Then
                ' The non-Medicare-covered copayment intervals have no amount cap here. Only their
                ' day ranges are checked, with a lower bound of 1 and no upper bound.
                locBenefitCollection = New Microsoft.VisualBasic.Collection
                Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COPAY_NMCS_BGND_INTRVL1", "PBP_B2_COPAY_NMCS_ENDD_INTRVL1")
                Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COPAY_NMCS_BGND_INTRVL2", "PBP_B2_COPAY_NMCS_ENDD_INTRVL2")
                Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COPAY_NMCS_BGND_INTRVL3", "PBP_B2_COPAY_NMCS_ENDD_INTRVL3")
                'Validate Interval "Between Days" Fields
                If locBenefitCollection.Count > 0 And (Val(Trim(GetValidateValue("PBP_B2_COPAY_NMCS_INTRVL_NUM"))) - 1) * 2 = locBenefitCollection.Count Then
                    Validate_Interval_BegEnd_Fields(locvars, locBenefitCollection, ErrorCollection, "1", Nothing, "Non-Medicare-covered Copayment", "Day")
                End If

                locBenefitCollection = Nothing
            End If

            'Per stay cost sharing vs per day.
            'Coinsurance first tier
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COINS_MCS_PCT_T1"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT1_T1"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT2_T1"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT3_T1")) Then
                ' Each per-stay value is checked twice, against its own per-interval values and
                ' against the other cost type's interval values. A failure in either check adds
                ' the same warning on the per-stay field.
                Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_T1", errmsg1, warnmsgtype, ErrorCollection)
            End If
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COINS_MCS_PCT_T1"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT1_T1"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT2_T1"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT3_T1")) Then
                ' This is the tier 1 coinsurance per-stay percent checked against the tier 1 copay
                ' interval amounts.
                Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_T1", errmsg1, warnmsgtype, ErrorCollection)
            End If
            'Copayment First Tier
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COPAY_MCS_AMT_T1"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT1_T1"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT2_T1"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT3_T1")) Then
                ' This is the tier 1 per-stay copay checked against its own interval amounts.
                Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_T1", errmsg1, warnmsgtype, ErrorCollection)
            End If
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COPAY_MCS_AMT_T1"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT1_T1"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT2_T1"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT3_T1")) Then
                Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_T1", errmsg1, warnmsgtype, ErrorCollection)
            End If
            'Coinsurance second tier
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COINS_MCS_PCT_T2"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT1_T2"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT2_T2"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT3_T2")) Then
                ' Tiers 2 and 3 repeat the tier 1 pairs with their _T2 and _T3 fields. They run
                ' whatever the tier count, so fields of unused tiers are passed as they are.
                Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_T2", errmsg1, warnmsgtype, ErrorCollection)
            End If
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COINS_MCS_PCT_T2"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT1_T2"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT2_T2"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT3_T2")) Then
                Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_T2", errmsg1, warnmsgtype, ErrorCollection)
            End If
            'Copayment Second Tier
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COPAY_MCS_AMT_T2"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT1_T2"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT2_T2"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT3_T2")) Then
                Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_T2", errmsg1, warnmsgtype, ErrorCollection)
            End If
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COPAY_MCS_AMT_T2"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT1_T2"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT2_T2"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT3_T2")) Then
                Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_T2", errmsg1, warnmsgtype, ErrorCollection)
            End If
            'Coinsurance third tier
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COINS_MCS_PCT_T3"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT1_T3"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT2_T3"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT3_T3")) Then
                Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_T3", errmsg1, warnmsgtype, ErrorCollection)
            End If
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COINS_MCS_PCT_T3"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT1_T3"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT2_T3"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT3_T3")) Then
                Fill_Warn_Array(locvars, "PBP_B2_COINS_MCS_PCT_T3", errmsg1, warnmsgtype, ErrorCollection)
            End If
            'Copayment Third Tier
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COPAY_MCS_AMT_T3"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT1_T3"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT2_T3"), GetValidateValue("PBP_B2_COPAY_MCS_AMT_INT3_T3")) Then
                Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_T3", errmsg1, warnmsgtype, ErrorCollection)
            End If
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COPAY_MCS_AMT_T3"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT1_T3"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT2_T3"), GetValidateValue("PBP_B2_COINS_MCS_PCT_INT3_T3")) Then
                Fill_Warn_Array(locvars, "PBP_B2_COPAY_MCS_AMT_T3", errmsg1, warnmsgtype, ErrorCollection)
            End If
            'Non-Medicare-covered coinsurance
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COINS_NMCS_PCT"), GetValidateValue("PBP_B2_COINS_NMCS_PCT_INTRVL1"), GetValidateValue("PBP_B2_COINS_NMCS_PCT_INTRVL2"), GetValidateValue("PBP_B2_COINS_NMCS_PCT_INTRVL3")) Then
                ' The non-Medicare-covered pairs use the INTRVL field names and are recorded as
                ' warnings, like the tiered ones.
                Fill_Warn_Array(locvars, "PBP_B2_COINS_NMCS_PCT", errmsg1, warnmsgtype, ErrorCollection)
            End If
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COINS_NMCS_PCT"), GetValidateValue("PBP_B2_COPAY_NMCS_AMT_INTRVL1"), GetValidateValue("PBP_B2_COPAY_NMCS_AMT_INTRVL2"), GetValidateValue("PBP_B2_COPAY_NMCS_AMT_INTRVL3")) Then
                Fill_Warn_Array(locvars, "PBP_B2_COINS_NMCS_PCT", errmsg1, warnmsgtype, ErrorCollection)
            End If
            'Non-Medicare-covered copayment
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COPAY_NMCS_AMT"), GetValidateValue("PBP_B2_COPAY_NMCS_AMT_INTRVL1"), GetValidateValue("PBP_B2_COPAY_NMCS_AMT_INTRVL2"), GetValidateValue("PBP_B2_COPAY_NMCS_AMT_INTRVL3")) Then
                Fill_Warn_Array(locvars, "PBP_B2_COPAY_NMCS_AMT", errmsg1, warnmsgtype, ErrorCollection)
            End If
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COPAY_NMCS_AMT"), GetValidateValue("PBP_B2_COINS_NMCS_PCT_INTRVL1"), GetValidateValue("PBP_B2_COINS_NMCS_PCT_INTRVL2"), GetValidateValue("PBP_B2_COINS_NMCS_PCT_INTRVL3")) Then
                Fill_Warn_Array(locvars, "PBP_B2_COPAY_NMCS_AMT", errmsg1, warnmsgtype, ErrorCollection)
            End If

            ' Declared outside the tier-count test. When no Medicare-covered tier count is filled
            ' in, both values stay at their starting values and are not used.
            Dim locok As Integer = 0
            Dim locMOOP_exists As String = ""
            'Assign tier number cost-sharing status.
            If Trim(GetValidateValue("PBP_B2_COST_VARY_TIER_NUM") & "") <> Nothing Then
                ' With three tiers, Tier 2 cannot be the lowest cost tier. With two tiers, any
                ' filled low tier passes this check.
                If Trim(GetValidateValue("PBP_B2_COST_VARY_TIER_NUM") & "") = "3" And Trim(GetValidateValue("PBP_B2_COST_VARY_LOW_TIER") & "") = "2" Then
                    ' The test compares text, so only the exact values "3" and "2" after trimming
                    ' trigger it.
                    Fill_Warn_Array(locvars, "PBP_B2_COST_VARY_LOW_TIER", "Tier 2 cannot be selected for the lowest cost tier when three tiers are offered.  Tier 1 or Tier 3 must be selected for the lowest cost tier.", errormsgtype, ErrorCollection)
                End If

                ' locok counts the tiers that use Medicare-defined cost sharing. Within a tier,
                ' the coinsurance field name takes priority. For example, if Tiers 1 and 3 are
                ' flagged, locok is 2 and the error points at the Tier 3 field.
                locok = 0
                ' Cleared so that the error field is the last flagged tier from this call.
                locMOOP_exists = Nothing
                'Check Medicare-defined cost sharing.
                If Trim(GetValidateValue("PBP_B2_MC_COINS_CSTSHR_YN_T1") & "") = "1" Or Trim(GetValidateValue("PBP_B2_MC_COPAY_CSTSHR_YN_T1") & "") = "1" Then
                    ' Tier 1 counts once even when both its coinsurance and copay flags are "1".
                    ' In that case the coinsurance field is recorded.
                    locok = locok + 1
                    If Trim(GetValidateValue("PBP_B2_MC_COINS_CSTSHR_YN_T1") & "") = "1" Then
                        locMOOP_exists = "PBP_B2_MC_COINS_CSTSHR_YN_T1"
                    Else
                        locMOOP_exists = "PBP_B2_MC_COPAY_CSTSHR_YN_T1"
                    End If
                End If
                If Trim(GetValidateValue("PBP_B2_MC_COINS_CSTSHR_YN_T2") & "") = "1" Or Trim(GetValidateValue("PBP_B2_MC_COPAY_CSTSHR_YN_T2") & "") = "1" Then
                    locok = locok + 1
                    If Trim(GetValidateValue("PBP_B2_MC_COINS_CSTSHR_YN_T2") & "") = "1" Then
                        locMOOP_exists = "PBP_B2_MC_COINS_CSTSHR_YN_T2"
                    Else
                        locMOOP_exists = "PBP_B2_MC_COPAY_CSTSHR_YN_T2"
                    End If
                End If
                If Trim(GetValidateValue("PBP_B2_MC_COINS_CSTSHR_YN_T3") & "") = "1" Or Trim(GetValidateValue("PBP_B2_MC_COPAY_CSTSHR_YN_T3") & "") = "1" Then
                    locok = locok + 1
                    If Trim(GetValidateValue("PBP_B2_MC_COINS_CSTSHR_YN_T3") & "") = "1" Then
                        locMOOP_exists = "PBP_B2_MC_COINS_CSTSHR_YN_T3"
                    Else
                        locMOOP_exists = "PBP_B2_MC_COPAY_CSTSHR_YN_T3"
                    End If
                End If

                If locok > 1 Then
                    ' The message is attached to the field of the highest flagged tier, because
                    ' later tiers overwrite locMOOP_exists.
                    Fill_Warn_Array(locvars, locMOOP_exists, "Medicare-defined cost sharing can only be selected for one Tier.", errormsgtype, ErrorCollection)
                End If
            End If

            'Coinsurance and copayment may match Medicare cost sharing even if tiered, but Non-Medicare-covered may not.
            If Trim(GetValidateValue("PBP_B2_COST_VARY_TIERS_YN") & "") = "1" And Trim(GetValidateValue("PBP_B2_COINS_NMCS_STRUC_YN") & "") = "1" Then
                ' Both conditions are exact text matches on "1". The coinsurance and copayment
                ' structure flags are checked and reported separately.
                Fill_Warn_Array(locvars, "PBP_B2_COINS_NMCS_STRUC_YN", "Non-Medicare-covered coinsurance cannot be same as Medicare-covered cost sharing when the Medicare-covered cost sharing is tiered.", errormsgtype, ErrorCollection)
            End If
            If Trim(GetValidateValue("PBP_B2_COST_VARY_TIERS_YN") & "") = "1" And Trim(GetValidateValue("PBP_B2_COPAY_NMCS_STRUC_YN") & "") = "1" Then
                Fill_Warn_Array(locvars, "PBP_B2_COPAY_NMCS_STRUC_YN", "Non-Medicare-covered copayment cannot be same as Medicare-covered cost sharing when the Medicare-covered cost sharing is tiered.", errormsgtype, ErrorCollection)
            End If

            'Cannot tier a zero dollar SNP.
            If Trim(GetValidateValue("PBP_B2_COST_VARY_TIERS_YN") & "") = "1" And locSNPrestricted = "1" And locSNPPct = "1" And locSNPZero = "1" Then
                Fill_Warn_Array(locvars, "PBP_B2_COST_VARY_TIERS_YN", "$0 SNPs cannot tier the Medicare-covered cost sharing.", errormsgtype, ErrorCollection)
            End If
        End If


        'Beneficiary Liability in addition to provided benefits
        If locetc = "2" Then       'A Beneficiary Liability Only Plan...

            ' This uses the same note rule as the Medicare-only section. Both the coinsurance and
            ' copay flags must be "1" and the note must be empty before the amounts are looked at.
            If Trim(GetValidateValue("PBP_B2_COINS_YN_BONLY")) = "1" And Trim(GetValidateValue("PBP_B2_COPAY_YN_BONLY")) = "1" And Trim(GetValidateValue("PBP_B2_NOTES_BONLY") & "") = Nothing Then
                ' This uses the beneficiary-only note field, so these messages do not go to the
                ' Medicare-only note field.
                locNote_FieldName = "PBP_B2_NOTES_BONLY"
                ' The Medicare-defined flag is not part of this rule. A positive amount or more
                ' than one per-stay interval on each side is enough. For example, 10% with a $20
                ' copay needs a note.
                If ((Val(Trim(GetValidateValue("PBP_B2_COINS_PCT_BONLY") & "")) > 0 _
                    Or Val(Trim(GetValidateValue("PBP_B2_COINS_PS_NUM_BONLY") & "")) > 1) _
                    And (Val(Trim(GetValidateValue("PBP_B2_COPAY_PS_AMT_BONLY") & "")) > 0 _
                    Or Val(Trim(GetValidateValue("PBP_B2_COPAY_PS_NUM_BONLY") & "")) > 1)) Then
                    Fill_Warn_Array(locvars, locNote_FieldName, "You must provide a note of explanation when entering both a copayment and coinsurance for Skilled Nursing Facility services.", errormsgtype, ErrorCollection)
                End If
            End If
            'End of note test.

            If Val(GetValidateValue("PBP_B2_COINS_PCT_BONLY")) > 100 Then
                ' The single per-stay percent is capped at 100 whatever the number of intervals.
                Fill_Warn_Array(locvars, "PBP_B2_COINS_PCT_BONLY", errmsgpercent, errormsgtype, ErrorCollection)
            End If

            ' Per-stay coinsurance intervals are checked only when there is more than one
            ' interval. Each interval percent is capped at 100.
            If Trim(GetValidateValue("PBP_B2_COINS_PS_NUM_BONLY")) <> Nothing And Val(Trim(GetValidateValue("PBP_B2_COINS_PS_NUM_BONLY"))) > 1 Then
                ' Each interval percent is checked against 100 separately, so three high intervals
                ' give three messages.
                If Val(GetValidateValue("PBP_B2_COINS_PS_PCT1_BONLY")) > 100 Then
                    Fill_Warn_Array(locvars, "PBP_B2_COINS_PS_PCT1_BONLY", errmsgpercent, errormsgtype, ErrorCollection)
                End If
                If Val(GetValidateValue("PBP_B2_COINS_PS_PCT2_BONLY")) > 100 Then
                    Fill_Warn_Array(locvars, "PBP_B2_COINS_PS_PCT2_BONLY", errmsgpercent, errormsgtype, ErrorCollection)
                End If

                If Val(GetValidateValue("PBP_B2_COINS_PS_PCT3_BONLY")) > 100 Then
                    Fill_Warn_Array(locvars, "PBP_B2_COINS_PS_PCT3_BONLY", errmsgpercent, errormsgtype, ErrorCollection)
                End If

                locBenefitCollection = New Microsoft.VisualBasic.Collection
                ' These are the beneficiary-only coinsurance begin and end day pairs for intervals
                ' 1 to 3. The same count rule, (intervals − 1) × 2, decides whether the range
                ' check runs.
                Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COINS_PS_BGND1_BONLY", "PBP_B2_COINS_PS_ENDD1_BONLY")
                Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COINS_PS_BGND2_BONLY", "PBP_B2_COINS_PS_ENDD2_BONLY")
                Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COINS_PS_BGND3_BONLY", "PBP_B2_COINS_PS_ENDD3_BONLY")
                'Validate Interval "Between Days" Fields
                If locBenefitCollection.Count > 0 And (Val(Trim(GetValidateValue("PBP_B2_COINS_PS_NUM_BONLY"))) - 1) * 2 = locBenefitCollection.Count Then
                    ' Unlimited coverage allows days up to 999. Otherwise the upper bound is the
                    ' trimmed prior-days field, which may be empty.
                    If Trim(GetValidateValue("PBP_B2_BENDESC_SNF_UNLM_BONLY")) = "1" Then
                        Validate_Interval_BegEnd_Fields(locvars, locBenefitCollection, ErrorCollection, "1", "999", "Coinsurance", "Day")
                    Else
                        ' For example, if the prior-days field holds "60", the intervals are
                        ' checked against days 1 to 60.
                        Validate_Interval_BegEnd_Fields(locvars, locBenefitCollection, ErrorCollection, "1", Trim(GetValidateValue("PBP_B2_BENDE_AL_AD_PRIOR_BONLY")), "Coinsurance", "Day")
                    End If
                End If
                locBenefitCollection = Nothing
            End If

            If Trim(GetValidateValue("PBP_B2_COPAY_PS_NUM_BONLY")) <> Nothing And Val(Trim(GetValidateValue("PBP_B2_COPAY_PS_NUM_BONLY"))) > 1 Then
                ' The copayment intervals use their own begin and end fields, with the same
                ' unlimited and prior-days upper bounds as the coinsurance intervals.
                locBenefitCollection = New Microsoft.VisualBasic.Collection
                Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COPAY_PS_BGND1_BONLY", "PBP_B2_COPAY_PS_ENDD1_BONLY")
                Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COPAY_PS_BGND2_BONLY", "PBP_B2_COPAY_PS_ENDD2_BONLY")
                Fill_Interval_Collection(locBenefitCollection, "PBP_B2_COPAY_PS_BGND3_BONLY", "PBP_B2_COPAY_PS_ENDD3_BONLY")
                'Validate Interval "Between Days" Fields
                If locBenefitCollection.Count > 0 And (Val(Trim(GetValidateValue("PBP_B2_COPAY_PS_NUM_BONLY"))) - 1) * 2 = locBenefitCollection.Count Then
                    ' This uses the same upper-bound choice as the coinsurance block: 999 when
                    ' unlimited, otherwise the prior-days field.
                    If Trim(GetValidateValue("PBP_B2_BENDESC_SNF_UNLM_BONLY")) = "1" Then
                        Validate_Interval_BegEnd_Fields(locvars, locBenefitCollection, ErrorCollection, "1", "999", "Copayment", "Day")
                    Else
                        Validate_Interval_BegEnd_Fields(locvars, locBenefitCollection, ErrorCollection, "1", Trim(GetValidateValue("PBP_B2_BENDE_AL_AD_PRIOR_BONLY")), "Copayment", "Day")
                    End If
                End If
                locBenefitCollection = Nothing
            End If

            'Per stay cost sharing vs per day.
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COINS_PCT_BONLY"), GetValidateValue("PBP_B2_COINS_PS_PCT1_BONLY"), GetValidateValue("PBP_B2_COINS_PS_PCT2_BONLY"), GetValidateValue("PBP_B2_COINS_PS_PCT3_BONLY")) Then
                ' These are the same cross-checks as in the Medicare-only section: each per-stay
                ' value is checked against both its own intervals and the other cost type's
                ' intervals.
                Fill_Warn_Array(locvars, "PBP_B2_COINS_PCT_BONLY", errmsg1, warnmsgtype, ErrorCollection)
            End If
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COINS_PCT_BONLY"), GetValidateValue("PBP_B2_COPAY_PS_AMT1_BONLY"), GetValidateValue("PBP_B2_COPAY_PS_AMT2_BONLY"), GetValidateValue("PBP_B2_COPAY_PS_AMT3_BONLY")) Then
                Fill_Warn_Array(locvars, "PBP_B2_COINS_PCT_BONLY", errmsg1, warnmsgtype, ErrorCollection)
            End If
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COPAY_PS_AMT_BONLY"), GetValidateValue("PBP_B2_COPAY_PS_AMT1_BONLY"), GetValidateValue("PBP_B2_COPAY_PS_AMT2_BONLY"), GetValidateValue("PBP_B2_COPAY_PS_AMT3_BONLY")) Then
                ' The per-stay copay is checked against the copay interval amounts first, then
                ' against the coinsurance interval percents.
                Fill_Warn_Array(locvars, "PBP_B2_COPAY_PS_AMT_BONLY", errmsg1, warnmsgtype, ErrorCollection)
            End If
            If Not Validate_PerStay_PerDay(GetValidateValue("PBP_B2_COPAY_PS_AMT_BONLY"), GetValidateValue("PBP_B2_COINS_PS_PCT1_BONLY"), GetValidateValue("PBP_B2_COINS_PS_PCT2_BONLY"), GetValidateValue("PBP_B2_COINS_PS_PCT3_BONLY")) Then
                Fill_Warn_Array(locvars, "PBP_B2_COPAY_PS_AMT_BONLY", errmsg1, warnmsgtype, ErrorCollection)
            End If
        End If

        ' This is reached by both coverage sections and by the case where neither ran. The
        ' collection is cleared before the normal exit.
        locBenefitCollection = Nothing
        ' Without this exit, a normal run would fall through into the error handler and show the
        ' message box.
        Exit Sub

' Shows the message box and returns. The caller still receives ErrorCollection with every entry
' added before the failing line.
errorhandler:
        ' Err.Description is added after a blank line so the message shows what failed. No further
        ' checks run after this point.
        Share.MsgBox("An error occurred in PBPerrordll (General) ValidateB2.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
        ' The collection is cleared here as well, because the error may have happened while a
        ' group was still being filled.
        locBenefitCollection = Nothing
    End Sub

End Module
