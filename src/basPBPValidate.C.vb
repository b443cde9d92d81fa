' Checks the section C answers of one plan (OON and POS inpatient and skilled nursing cost
' sharing, deductibles, interval day ranges, and sub-service category lists) and records each
' problem in the caller's ErrorCollection through Fill_Warn_Array. Plan-level facts are read once
' at the start: the special-needs subtype and plan type from the PBP screenset row, and the B7J
' telehealth answer from a database query keyed by QID. A long fixed sequence of independent
' checks follows, reading field values through GetValidateValue and section B answers through
' DataEntryOSBObject.OSB_Collection. Optional-benefit validation runs for POS before the POS
' checks and for VTUS as the last step, when the standard bid flag is "1". A runtime error after
' setup goes to one handler, which either reports it and stops or resumes with the next statement.
Partial Module basPBPValidate

    ''' <summary>
    ''' Findings are only ever appended to ErrorCollection, never removed, and locvars is simply
    ''' passed along to the helpers. The checks do not depend on each other: one finding never stops
    ''' the later ones, and a single field can collect several messages, as happens with the paired
    ''' per-stay comparisons below.
    ''' </summary>
    Private Sub ValidateC(ByVal locvars As Collection, ByRef ErrorCollection As Collection)

        Dim oCollection As Collection
        Dim sNonMedicare As String = Nothing
        Dim bErrorShown As Boolean = False
        Dim dataRow As DataRow
        Dim bSubset As Boolean = False
        Dim PlanTypeB15 As String = Nothing
        Dim sRecordType As String = Nothing
        Dim sStandardB2Flag As String = Nothing

        ' Row 0 of the PBP screenset table supplies the special-needs subtype and the plan type.
        ' This read happens before On Error is set, so a missing table or an empty row raises
        ' straight to the caller instead of reaching ErrorHandler. A subtype of "3" sets bSubset,
        ' which later exempts the plan from every 13g ban and switches on the 13g clause of the
        ' section B check.
        dataRow = ScreensetRecordSets.Item("PBP").zDataTable.rows(0)
        If Trim(dataRow.Item("PBP_A_SPECIAL_NEED_PLAN_TYPE") & vbNullString) = "3" Then bSubset = True
        ' PlanTypeB15 drives the LPPO/RPPO checks just below, while later checks read
        ' PBP_A_PLAN_TYPE through GetValidateValue, so the two plan-type sources are separate.
        PlanTypeB15 = Trim(dataRow.Item("PBP_A_PLAN_TYPE") & vbNullString)
        ' From here on, any runtime error jumps to ErrorHandler, which either ends the routine
        ' after a message or resumes at the statement after the failing one, depending on
        ' ShowErrors.
        On Error GoTo ErrorHandler

        Dim validationDS As DataSet = Nothing
        Dim strSQL As String
        Dim sENetwork As String = Nothing
        Dim sBaseType As String = Nothing
        Dim sSpecialNeedsFlag As String = Nothing
        Dim bSubset_1 As Boolean = False
        Dim bAllowed As Boolean = True
        Dim sB15D1 As String = ""
        Dim sB7J As String = ""

        ' The three tables are inner-joined on qid, so the query returns a row only when the plan
        ' has rows in pbp, pbpb15 and pbpb7_2 alike. The QID is embedded as a quoted literal with
        ' each apostrophe doubled; for example O'X becomes 'O''X'.
        strSQL = "select pbp_a_plan_type,pbp_a_network_flag,PBP_B7J_BENDESC_YN, PBP_A_SPECIAL_NEED_FLAG,PBP_A_SPECIAL_NEED_PLAN_TYPE, MRX_B_HI_YN " & _
                      " from pbp a, pbpb15 b, pbpb7_2 c" & _
                      " where a.qid = b.qid" & _
                      " and  a.qid = c.qid" & _
                      " and a.qid = '" & Replace(GetValidateValue("QID"), "'", "''") & "'"

        ' The result is read from the table named BASE in the returned DataSet. With no matching
        ' row, every local below keeps its initial value (Nothing or an empty string), so sB7J
        ' stays "" and never clears 14c7 in the section B check.
        validationDS = Transaction.OpenRecordset(strSQL, PBPDataConn)
        If validationDS.Tables.Item("BASE").Rows.Count > 0 Then
            sENetwork = Trim(validationDS.Tables.Item("BASE").Rows(0).Item("pbp_a_network_flag") & vbNullString)
            sBaseType = Trim(validationDS.Tables.Item("BASE").Rows(0).Item("pbp_a_plan_type") & vbNullString)
            sSpecialNeedsFlag = Trim(validationDS.Tables.Item("BASE").Rows(0).Item("PBP_A_SPECIAL_NEED_FLAG") & vbNullString)
            If Trim(validationDS.Tables.Item("BASE").Rows(0).Item("PBP_A_SPECIAL_NEED_PLAN_TYPE") & vbNullString) = "3" Then bSubset_1 = True
            ' Each column is concatenated with vbNullString before Trim so that a DBNull value
            ' turns into an empty string instead of raising. sB7J is read again in the 14c7 clause
            ' of the large section B check near the end.
            sB15D1 = Trim(validationDS.Tables("BASE").Rows(0).Item("MRX_B_HI_YN") & vbNullString)
            sB7J = Trim(validationDS.Tables("BASE").Rows(0).Item("PBP_B7J_BENDESC_YN") & vbNullString)
        End If
        ' The DataSet is disposed as soon as the values have been copied into locals, since
        ' nothing later reads it.
        validationDS.Dispose()
        validationDS = Nothing

        'LPPO/RPPO plans must select No.
        If InStr(";04;31;44;47;", ";" & PlanTypeB15 & ";") > 0 Then
            ' Wrapping both the list and the plan type in semicolons makes this an exact code
            ' match: "04" becomes ";04;" and is found, while "4" or "0" are not. For these plan
            ' types, an answer of "1" on either OON deductible question is an error.
            If Trim(GetValidateValue("PBP_C_OON_IHS_DED_YN")) = "1" Then
                Fill_Warn_Array(locvars, "PBP_C_OON_IHS_DED_YN", "LPPO/RPPO Plans must select No.", errormsgtype, ErrorCollection)
            End If
            'LPPO and RPPO Plan Types
            If Trim(GetValidateValue("PBP_C_OON_SNF_DED_YN")) = "1" Then
                Fill_Warn_Array(locvars, "PBP_C_OON_SNF_DED_YN", "LPPO/RPPO Plans must select No.", errormsgtype, ErrorCollection)
            End If
        End If

        ' For the same plan types, ValidateBC4 runs its section "C" checks with the same locvars
        ' and ErrorCollection, and its string result is stored in sNonMedicare.
        If InStr(";04;31;44;47;", ";" & PlanTypeB15 & ";") > 0 Then
            sNonMedicare = ValidateBC4("C", locvars, ErrorCollection)
            If sNonMedicare <> "NO" Then
            End If
        End If


        ' If any of the four OON inpatient Medicare-cost flags is "1", the inpatient deductible
        ' answer must be exactly "2", so a blank answer fails as well. Example:
        ' COPAY_IPH_MC_COST_YN = "1" and IHS_DED_YN = "" produces the error.
        If (Trim(GetValidateValue("PBP_C_OON_COINS_IHA_MC_COST_YN")) = "1" Or Trim(GetValidateValue("PBP_C_OON_COINS_IPH_MC_COST_YN")) = "1" Or Trim(GetValidateValue("PBP_C_OON_COPAY_IHA_MC_COST_YN")) = "1" Or Trim(GetValidateValue("PBP_C_OON_COPAY_IPH_MC_COST_YN")) = "1") And Trim(GetValidateValue("PBP_C_OON_IHS_DED_YN")) <> "2" Then
            Fill_Warn_Array(locvars, "PBP_C_OON_IHS_DED_YN", "Plans with Medicare-covered cost sharing cannot have a separate deductible. No must be selected", errormsgtype, ErrorCollection)
        End If
        ' Skilled nursing follows the same rule: either SNF Medicare-cost flag at "1" forces the
        ' SNF deductible answer to "2".
        If (Trim(GetValidateValue("PBP_C_OON_COINS_SNF_MC_COST_YN")) = "1" Or Trim(GetValidateValue("PBP_C_OON_COPAY_SNF_MC_COST_YN")) = "1") And Trim(GetValidateValue("PBP_C_OON_SNF_DED_YN")) <> "2" Then
            Fill_Warn_Array(locvars, "PBP_C_OON_SNF_DED_YN", "Plans with Medicare-covered cost sharing cannot have a separate deductible. No must be selected", errormsgtype, ErrorCollection)
        End If

        '1.	For Outpatient Hospital - One Coinsurance (PBP_C_OON_COINS_IHA), Outpatient Hospital-One Copayment (PBP_C_OON_COPAY_IHA), Skilled Nursing Facility Coinsurance (PBP_C_OON_COINS_SNF), Skilled Nursing Facility Copayment (PBP_C_OON_COPAY_SNF), Enhanced Benefits, and SNF Benefits (PBP_C_OON_BENDESC) sections,  ensure that each percentage response is less than 101.
        If Val(GetValidateValue("PBP_C_OON_COINS_IHA_PCT")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_OON_COINS_IHA_PCT", errmsgpercent, errormsgtype, ErrorCollection)

        ' Interval checks apply only when there is more than one interval. The explicit empty test
        ' keeps a blank count out, and Val turns text such as "3" into 3, while non-numeric text
        ' gives 0 and is skipped. Each of the three per-interval percentages is then held to 100
        ' or less.
        If Trim(GetValidateValue("PBP_C_OON_COINS_IHA_INTRVL_NUM")) <> vbNullString And Val(Trim(GetValidateValue("PBP_C_OON_COINS_IHA_INTRVL_NUM"))) > 1 Then
            If Val(GetValidateValue("PBP_C_OON_COINS_IHA_PCT_I1")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_OON_COINS_IHA_PCT_I1", errmsgpercent, errormsgtype, ErrorCollection)
            If Val(GetValidateValue("PBP_C_OON_COINS_IHA_PCT_I2")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_OON_COINS_IHA_PCT_I2", errmsgpercent, errormsgtype, ErrorCollection)
            If Val(GetValidateValue("PBP_C_OON_COINS_IHA_PCT_I3")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_OON_COINS_IHA_PCT_I3", errmsgpercent, errormsgtype, ErrorCollection)

            ' A fresh collection receives up to three begin/end pairs through
            ' Fill_Interval_Collection. It is rebuilt in every block, so entries never carry over
            ' from one section to another.
            oCollection = New Collection
            Fill_Interval_Collection(oCollection, "PBP_C_OON_COINS_IHA_BGND_I1", "PBP_C_OON_COINS_IHA_ENDD_I1")
            Fill_Interval_Collection(oCollection, "PBP_C_OON_COINS_IHA_BGND_I2", "PBP_C_OON_COINS_IHA_ENDD_I2")
            Fill_Interval_Collection(oCollection, "PBP_C_OON_COINS_IHA_BGND_I3", "PBP_C_OON_COINS_IHA_ENDD_I3")
            ' The day-range validation runs only when the collected count equals (intervals - 1) *
            ' 2: 3 intervals need 4 entries and 2 intervals need 2. Any other count, including
            ' zero, skips Validate_Interval_BegEnd_Fields for this section.
            If oCollection.Count > 0 And ((Val(Trim(GetValidateValue("PBP_C_OON_COINS_IHA_INTRVL_NUM"))) - 1) * 2) = oCollection.Count Then
                Validate_Interval_BegEnd_Fields(locvars, oCollection, ErrorCollection, "1", , "OON - Inpatient Hospital-Acute Coinsurance", "Day")
            End If
            oCollection = Nothing
        End If

        ' Copayment intervals use the same count rule, but they have no percentage fields, so only
        ' their day ranges are checked.
        If Trim(GetValidateValue("PBP_C_OON_COPAY_IHA_INTRVL_NUM")) <> vbNullString And Val(Trim(GetValidateValue("PBP_C_OON_COPAY_IHA_INTRVL_NUM"))) > 1 Then
            oCollection = New Collection
            Fill_Interval_Collection(oCollection, "PBP_C_OON_COPAY_IHA_BGND_I1", "PBP_C_OON_COPAY_IHA_ENDD_I1")
            Fill_Interval_Collection(oCollection, "PBP_C_OON_COPAY_IHA_BGND_I2", "PBP_C_OON_COPAY_IHA_ENDD_I2")
            Fill_Interval_Collection(oCollection, "PBP_C_OON_COPAY_IHA_BGND_I3", "PBP_C_OON_COPAY_IHA_ENDD_I3")
            If oCollection.Count > 0 And ((Val(Trim(GetValidateValue("PBP_C_OON_COPAY_IHA_INTRVL_NUM"))) - 1) * 2) = oCollection.Count Then
                Validate_Interval_BegEnd_Fields(locvars, oCollection, ErrorCollection, "1", , "OON - Inpatient Hospital-Acute Copayment", "Day")
            End If
            oCollection = Nothing
        End If

        '2.	If "Coinsurance Per Stay or Per Day" (PBP_C_OON_COINS_IHA_PCT) in the "Outpatient Hospital One Coinsurance" section has an answer of "In addition to an amount per stay, there is X per day", ensure "Copayment, Per Stay" (PBP_C_OON_COINS_IHA_AMT) and "Copayment, Per Stay" (PBP_C_OON_COPAY_IHA_PS_AMT) answers are less than ("stay") answers in "Outpatient Hospital One Copayment" (PBP_C_OON_COPAY_IHA_AMT).

        'Note - This comment assumes that (PBP_C_OON_COINS_IHA_PCT) has a parallel with PBP_C_OON_COINS_IHA_AMT and PBP_C_OON_COPAY_IHA_PS_AMT with PBP_C_OON_COPAY_IHA_AMT.  As such any value in any based on period in PBP_C_OON_COINS_IHA_PCT must be less than the answer in the same based on period in PBP_C_OON_COPAY_IHA_AMT.

        If Not Validate_PerStay_PerDay(GetValidateValue("PBP_C_OON_COINS_IHA_PCT"), GetValidateValue("PBP_C_OON_COINS_IHA_PCT_I1"), GetValidateValue("PBP_C_OON_COINS_IHA_PCT_I2"), GetValidateValue("PBP_C_OON_COINS_IHA_PCT_I3")) Then

            ' Validate_PerStay_PerDay compares a per-stay value with three per-interval values. A
            ' False result is logged with warnmsgtype, so these findings are warnings rather than
            ' the errormsgtype errors used for most checks.
            Fill_Warn_Array(locvars, "PBP_C_OON_COINS_IHA_PCT", errmsg1, warnmsgtype, ErrorCollection)
        End If

        ' The coinsurance per-stay value is also compared with the copayment interval amounts, so
        ' PBP_C_OON_COINS_IHA_PCT can collect two separate warnings from these two calls.
        If Not Validate_PerStay_PerDay(GetValidateValue("PBP_C_OON_COINS_IHA_PCT"), GetValidateValue("PBP_C_OON_COPAY_IHA_AMT_I1"), GetValidateValue("PBP_C_OON_COPAY_IHA_AMT_I2"), GetValidateValue("PBP_C_OON_COPAY_IHA_AMT_I3")) Then
            Fill_Warn_Array(locvars, "PBP_C_OON_COINS_IHA_PCT", errmsg1, warnmsgtype, ErrorCollection)
        End If

        ' The copayment per-stay amount goes through the same pair of comparisons: first against
        ' the copayment interval amounts, then against the coinsurance interval percentages. Each
        ' warning lands on PBP_C_OON_COPAY_IHA_PS_AMT.
        If Not Validate_PerStay_PerDay(GetValidateValue("PBP_C_OON_COPAY_IHA_PS_AMT"), GetValidateValue("PBP_C_OON_COPAY_IHA_AMT_I1"), GetValidateValue("PBP_C_OON_COPAY_IHA_AMT_I2"), GetValidateValue("PBP_C_OON_COPAY_IHA_AMT_I3")) Then
            Fill_Warn_Array(locvars, "PBP_C_OON_COPAY_IHA_PS_AMT", errmsg1, warnmsgtype, ErrorCollection)
        End If
        If Not Validate_PerStay_PerDay(GetValidateValue("PBP_C_OON_COPAY_IHA_PS_AMT"), GetValidateValue("PBP_C_OON_COINS_IHA_PCT_I1"), GetValidateValue("PBP_C_OON_COINS_IHA_PCT_I2"), GetValidateValue("PBP_C_OON_COINS_IHA_PCT_I3")) Then
            Fill_Warn_Array(locvars, "PBP_C_OON_COPAY_IHA_PS_AMT", errmsg1, warnmsgtype, ErrorCollection)
        End If

        '6.	Skip the OON Services Benefit Description subsection of the Out-of-Network Services category (PBP_C_OON_BENDESC_BENS) if network question (PBP_A_NETWORK_FLAG) in the Plan section has a value of “1” or plan type (PBP_A_PLAN_TYPE) is "04", “31”, “44 or “47” (LPPO/RPPO plans).
        If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "1" Or InStr(";04;31;44;47;", ";" & Trim(GetValidateValue("PBP_A_PLAN_TYPE")) & ";") > 0 Then
            ' Appending "00" guarantees Mid always has a second character to read, so a blank
            ' value counts as "0" and fails. Examples: "" becomes "00" and errors; "10" becomes
            ' "1000" and errors; "01" becomes "0100" and passes because its second character is
            ' "1".
            If Mid(Trim(GetValidateValue("PBP_C_OON_BENDESC_BENS")) & "00", 2, 1) = "0" Then Fill_Warn_Array(locvars, "PBP_C_OON_BENDESC_BENS", "Medicare-covered must be selected for this plan.", errormsgtype, ErrorCollection)
        End If

        'This validation is only run at the general level.
        If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) <> "1" And InStr(";04;31;44;47;", ";" & Trim(GetValidateValue("PBP_A_PLAN_TYPE")) & ";") = 0 Then
            'If the OON Inpatient Hospital section(PBP_C_OON_IHS_DED_COST_TYPE) is selected as Combined, then either Acute or Psych must be selected in the appropriate OON Sub-Service question (PBP_C_OON_MC_BENDESC_SUBCATS).
            '        MC_SUBCAT = "1a;1b;", Validate on error or warn as noted:
            '            PBP_C_OON_IHS_DED_COST_TYPE = "1XX" or "XX1", "1X1", "11X"  (PBP_C_OON_IHS_DED_COST_TYPE = 1xx, x1x, xx1, 1x1, 11x, x11, or 111)
            '                ERROR: Combined can only be selected if the following OON Sub-service categories have been selected: Inpatient Hospital Services Including Acute, Inpatient Hospital Psychiatric Services: PBP_C_OON_IHS_DED_COST_TYPE
            '          (PBP_C_OON_MC_BENDESC_SUBCATS = 000)
            '       -----------------------------------------------------------------------------------------------------------------------------------------------------------
            '        MC_SUBCAT = "1a;", Validate on error or warn as noted:
            '            PBP_C_OON_IHS_DED_COST_TYPE = "1X0" or "X10"  (PBP_C_OON_IHS_DED_COST_TYPE = 1x0 or x10)
            '                ERROR: Combined can only be selected if the following OON Sub-service categories have been selected: Inpatient Hospital Services Including Acute, Inpatient Hospital Psychiatric Services: PBP_C_OON_IHS_DED_COST_TYPE
            '         (PBP_C_OON_MC_BENDESC_SUBCATS = 1a;0;0)
            '    
            '		    MC_SUBCAT = "1b;", Validate on error or warn as noted:
            '		        PBP_C_OON_IHS_DED_COST_TYPE = "10X" or "X01" (PBP_C_OON_IHS_DED_COST_TYPE = 10x or x01)
            '		            ERROR: Combined can only be selected if the following OON Sub-service categories have been selected: Inpatient Hospital Services Including Acute, Inpatient Hospital Psychiatric Services: PBP_C_OON_IHS_DED_COST_TYPE
            '		   (PBP_C_OON_MC_BENDESC_SUBCATS = 0;1b;0)
            If Trim(GetValidateValue("PBP_C_OON_IHS_DED_COST_TYPE")) <> vbNullString Then
                ' Only the first character of the cost type matters here. A "1" there requires
                ' PBP_C_OON_MC_BENDESC_CATS to contain "1a;1b;" as one contiguous run. For
                ' example, "1a;1b;2;" passes, while "1a;2;1b;" fails, and an empty list fails
                ' through the Else branch with the same message.
                If Mid(Trim(GetValidateValue("PBP_C_OON_IHS_DED_COST_TYPE")), 1, 1) = "1" Then
                    If (GetValidateValue("PBP_C_OON_MC_BENDESC_CATS") & "") <> vbNullString Then
                        If InStr(Trim(GetValidateValue("PBP_C_OON_MC_BENDESC_CATS")), "1a;1b;") > 0 Then
                        Else
                            Fill_Warn_Array(locvars, "PBP_C_OON_IHS_DED_COST_TYPE", "Combined can only be selected if the following OON Sub-service categories have been selected: Inpatient Hospital Services Including Acute, Inpatient Hospital Psychiatric Services.", errormsgtype, ErrorCollection)
                        End If
                    Else
                        Fill_Warn_Array(locvars, "PBP_C_OON_IHS_DED_COST_TYPE", "Combined can only be selected if the following OON Sub-service categories have been selected: Inpatient Hospital Services Including Acute, Inpatient Hospital Psychiatric Services.", errormsgtype, ErrorCollection)
                    End If
                End If
            End If

            ' The POS deductible type gets the same combined rule, checked against
            ' PBP_C_POS_MC_BENDESC_SUBCATS. Like the OON check, it runs only for plans outside the
            ' network-flag-1 and LPPO/RPPO group.
            If Trim(GetValidateValue("PBP_C_POS_IHS_DED_TYPE") & "") <> vbNullString Then
                If Mid(Trim(GetValidateValue("PBP_C_POS_IHS_DED_TYPE")), 1, 1) = "1" Then
                    If GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS") <> vbNullString Then
                        If InStr(Trim(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS")), "1a;1b;") > 0 Then
                        Else
                            Fill_Warn_Array(locvars, "PBP_C_POS_IHS_DED_TYPE", "Combined can only be selected if the following POS Sub-service categories have been selected: Inpatient Hospital Services Including Acute, Inpatient Hospital Psychiatric Services.", errormsgtype, ErrorCollection)
                        End If
                    Else
                        Fill_Warn_Array(locvars, "PBP_C_POS_IHS_DED_TYPE", "Combined can only be selected if the following POS Sub-service categories have been selected: Inpatient Hospital Services Including Acute, Inpatient Hospital Psychiatric Services.", errormsgtype, ErrorCollection)
                    End If
                End If
            End If

        End If


        '	4.	For PBP_C_OON_BENDESC_AMO/ PBP_C_OON_MC_BENDESC_CATS = "1a" (Inpatient Hospital/Facility-Acute Care Services), if the response to “1a1. Coinsurance Only” (PBP_C_OON_COINS_IHS_YN) or “1a2. Copayment Only” (PBP_C_OON_COPAY_IHS_YN) or “1a3. Deductible Only” (PBP_C_OON_IHS_DED_YN) is “Yes”, ensure that at least one day range is answered or checked on respectively, and/or  that “a1. Acute Stay Cost Sharing” (PBP_C_OON_IHS_DED_COST_TYPE) is not selected.
        '	5.	For PBP_C_OON_BENDESC_AMO / PBP_C_OON_MC_BENDESC_CATS = "1b" (Inpatient Hospital/Facility-Psychiatric Care Services), If “1b1. Coinsurance Only” (PBP_C_OON_COINS_IHS_YN) or “1b2. Copayment Only” (PBP_C_OON_COPAY_IHS_YN) or “1b3. Deductible Only” (PBP_C_OON_IHS_DED_YN) is “Yes”, ensure that at least one day range is answered or checked on, respectively, or “b. Inpatient Psychiatric Facility Cost Sharing” (PBP_C_OON_IHS_DED_COST_TYPE) is not selected.

        If InStr("|04|31|44|47|50|", "|" & GetValidateValue("PBP_A_PLAN_TYPE") & "|") > 0 Then
        Else

            ' Plan types 04, 31, 44, 47 and 50 skip the whole 1a/1b block through the empty Then
            ' branch above. Plan types 08, 09, 38, 40 and 41 skip it only when the network flag is
            ' "1". The pipe delimiters give the same exact-code match as the semicolons used
            ' elsewhere.
            If InStr("|08|09|38|40|41|", "|" & GetValidateValue("PBP_A_PLAN_TYPE") & "|") > 0 And Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) & "" = "1" Then
                'do not process
            Else
                ' When all three OON inpatient answers are "2", the checks below are skipped. A
                ' blank answer is not "2", so partly answered sections still go through them.
                If Trim(GetValidateValue("PBP_C_OON_COINS_IHS_YN")) & "" = "2" And Trim(GetValidateValue("PBP_C_OON_COPAY_IHS_YN")) = "2" And Trim(GetValidateValue("PBP_C_OON_IHS_DED_YN")) = "2" Then
                    'Skip - all answers are no
                Else
                    ' Inside the 1a sub-section, a deductible answer of "1" needs position 1 or 2
                    ' of the cost type to be "1": "010" or "100" passes, while "001" raises
                    ' errmsg2. Mid returns an empty string when the value is shorter than the
                    ' position, so a blank cost type also raises errmsg2.
                    If InStr(GetValidateValue("PBP_C_OON_MC_BENDESC_CATS"), "1a;") > 0 Then
                        'in the "Medicare Part A/Part B Cost Sharing Only" (1a) sub-section
                        If Trim(GetValidateValue("PBP_C_OON_IHS_DED_YN") & "") = "1" Then
                            If Mid(GetValidateValue("PBP_C_OON_IHS_DED_COST_TYPE"), 2, 1) = "1" Or Mid(GetValidateValue("PBP_C_OON_IHS_DED_COST_TYPE"), 1, 1) = "1" Then
                            Else
                                Fill_Warn_Array(locvars, "PBP_C_OON_IHS_DED_COST_TYPE", errmsg2, errormsgtype, ErrorCollection)
                            End If
                        End If
                    End If
                    ' Outside 1a, position 2 of each coinsurance, copayment or deductible type
                    ' must not be "1", or errmsg4 is raised on that field. Each test runs only
                    ' when its own question is answered "1", so a "1" in position 2 with the
                    ' question answered "2" passes.
                    If InStr(GetValidateValue("PBP_C_OON_MC_BENDESC_CATS"), "1a;") = 0 Then
                        'NOT in the "Medicare Part A/Part B Cost Sharing Only" (1a) sub-section
                        If Trim(GetValidateValue("PBP_C_OON_COINS_IHS_YN") & "") = "1" Then
                            If Mid(GetValidateValue("PBP_C_OON_COINS_IHS_BEN_TYPE"), 2, 1) = "1" Then
                                Fill_Warn_Array(locvars, "PBP_C_OON_COINS_IHS_BEN_TYPE", errmsg4, errormsgtype, ErrorCollection)
                            Else
                            End If
                        End If
                        If Trim(GetValidateValue("PBP_C_OON_COPAY_IHS_YN") & "") = "1" Then
                            If Mid(GetValidateValue("PBP_C_OON_COPAY_IHS_BEN_TYPE"), 2, 1) = "1" Then
                                Fill_Warn_Array(locvars, "PBP_C_OON_COPAY_IHS_BEN_TYPE", errmsg4, errormsgtype, ErrorCollection)
                            Else
                            End If
                        End If
                        If Trim(GetValidateValue("PBP_C_OON_IHS_DED_YN") & "") = "1" Then
                            If Mid(GetValidateValue("PBP_C_OON_IHS_DED_COST_TYPE"), 2, 1) = "1" Then
                                Fill_Warn_Array(locvars, "PBP_C_OON_IHS_DED_COST_TYPE", errmsg4, errormsgtype, ErrorCollection)
                            Else
                            End If
                        End If
                    End If
                    ' Inside the 1b sub-section, the deductible needs position 1 or 3 of the cost
                    ' type to be "1": "001" or "100" passes, while "010" raises errmsg3.
                    If InStr(GetValidateValue("PBP_C_OON_MC_BENDESC_CATS"), "1b;") > 0 Then
                        'in the "Inpatient Psychiatric Facility Cost Sharing Only" (1b) sub-section
                        If Trim(GetValidateValue("PBP_C_OON_IHS_DED_YN") & "") = "1" Then
                            If Mid(GetValidateValue("PBP_C_OON_IHS_DED_COST_TYPE"), 1, 1) = "1" Or Mid(GetValidateValue("PBP_C_OON_IHS_DED_COST_TYPE"), 3, 1) = "1" Then
                            Else
                                Fill_Warn_Array(locvars, "PBP_C_OON_IHS_DED_COST_TYPE", errmsg3, errormsgtype, ErrorCollection)
                            End If
                        End If
                    End If
                    ' Outside 1b, the forbidden positions differ by field. Position 1 of the
                    ' coinsurance and copayment benefit types and position 3 of the deductible
                    ' cost type each raise errmsg5 when set to "1".
                    If InStr(GetValidateValue("PBP_C_OON_MC_BENDESC_CATS"), "1b;") = 0 Then
                        'NOT in the "Inpatient Psychiatric Facility Cost Sharing Only" (1b) sub-section
                        If Trim(GetValidateValue("PBP_C_OON_COINS_IHS_YN") & "") = "1" Then
                            If Mid(GetValidateValue("PBP_C_OON_COINS_IHS_BEN_TYPE"), 1, 1) = "1" Then
                                Fill_Warn_Array(locvars, "PBP_C_OON_COINS_IHS_BEN_TYPE", errmsg5, errormsgtype, ErrorCollection)
                            Else
                            End If
                        End If
                        If Trim(GetValidateValue("PBP_C_OON_COPAY_IHS_YN") & "") = "1" Then
                            If Mid(GetValidateValue("PBP_C_OON_COPAY_IHS_BEN_TYPE"), 1, 1) = "1" Then
                                Fill_Warn_Array(locvars, "PBP_C_OON_COPAY_IHS_BEN_TYPE", errmsg5, errormsgtype, ErrorCollection)
                            Else
                            End If
                        End If
                        If Trim(GetValidateValue("PBP_C_OON_IHS_DED_YN") & "") = "1" Then
                            If Mid(GetValidateValue("PBP_C_OON_IHS_DED_COST_TYPE"), 3, 1) = "1" Then
                                Fill_Warn_Array(locvars, "PBP_C_OON_IHS_DED_COST_TYPE", errmsg5, errormsgtype, ErrorCollection)
                            Else
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' The psychiatric (IPH) fields repeat the acute percentage, interval and per-stay checks
        ' under their own section labels. The top-level percentage is capped at 100 even when no
        ' intervals are used.
        If Val(GetValidateValue("PBP_C_OON_COINS_IPH_PCT")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_OON_COINS_IPH_PCT", errmsgpercent, errormsgtype, ErrorCollection)

        If Trim(GetValidateValue("PBP_C_OON_COINS_IPH_INTRVL_NUM")) <> vbNullString And Val(Trim(GetValidateValue("PBP_C_OON_COINS_IPH_INTRVL_NUM"))) > 1 Then
            If Val(GetValidateValue("PBP_C_OON_COINS_IPH_PCT_I1")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_OON_COINS_IPH_PCT_I1", errmsgpercent, errormsgtype, ErrorCollection)
            If Val(GetValidateValue("PBP_C_OON_COINS_IPH_PCT_I2")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_OON_COINS_IPH_PCT_I2", errmsgpercent, errormsgtype, ErrorCollection)
            If Val(GetValidateValue("PBP_C_OON_COINS_IPH_PCT_I3")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_OON_COINS_IPH_PCT_I3", errmsgpercent, errormsgtype, ErrorCollection)

            oCollection = New Collection
            Fill_Interval_Collection(oCollection, "PBP_C_OON_COINS_IPH_BGND_I1", "PBP_C_OON_COINS_IPH_ENDD_I1")
            Fill_Interval_Collection(oCollection, "PBP_C_OON_COINS_IPH_BGND_I2", "PBP_C_OON_COINS_IPH_ENDD_I2")
            Fill_Interval_Collection(oCollection, "PBP_C_OON_COINS_IPH_BGND_I3", "PBP_C_OON_COINS_IPH_ENDD_I3")
            If oCollection.Count > 0 And ((Val(Trim(GetValidateValue("PBP_C_OON_COINS_IPH_INTRVL_NUM"))) - 1) * 2) = oCollection.Count Then
                Validate_Interval_BegEnd_Fields(locvars, oCollection, ErrorCollection, "1", , "OON - Inpatient Hospital Psychiatric Coinsurance", "Day")
            End If
            oCollection = Nothing
        End If

        If Trim(GetValidateValue("PBP_C_OON_COPAY_IPH_INTRVL_NUM")) <> vbNullString And Val(Trim(GetValidateValue("PBP_C_OON_COPAY_IPH_INTRVL_NUM"))) > 1 Then
            oCollection = New Collection
            Fill_Interval_Collection(oCollection, "PBP_C_OON_COPAY_IPH_BGND_I1", "PBP_C_OON_COPAY_IPH_ENDD_I1")
            Fill_Interval_Collection(oCollection, "PBP_C_OON_COPAY_IPH_BGND_I2", "PBP_C_OON_COPAY_IPH_ENDD_I2")
            Fill_Interval_Collection(oCollection, "PBP_C_OON_COPAY_IPH_BGND_I3", "PBP_C_OON_COPAY_IPH_ENDD_I3")
            If oCollection.Count > 0 And ((Val(Trim(GetValidateValue("PBP_C_OON_COPAY_IPH_INTRVL_NUM"))) - 1) * 2) = oCollection.Count Then
                Validate_Interval_BegEnd_Fields(locvars, oCollection, ErrorCollection, "1", , "OON - Inpatient Hospital Psychiatric Copayment", "Day")
            End If
            oCollection = Nothing
        End If

        ' These are the same four per-stay comparisons as in the acute block, all logged as
        ' warnings on the two IPH per-stay fields.
        If Not Validate_PerStay_PerDay(GetValidateValue("PBP_C_OON_COINS_IPH_PCT"), GetValidateValue("PBP_C_OON_COINS_IPH_PCT_I1"), GetValidateValue("PBP_C_OON_COINS_IPH_PCT_I2"), GetValidateValue("PBP_C_OON_COINS_IPH_PCT_I3")) Then
            Fill_Warn_Array(locvars, "PBP_C_OON_COINS_IPH_PCT", errmsg1, warnmsgtype, ErrorCollection)
        End If

        If Not Validate_PerStay_PerDay(GetValidateValue("PBP_C_OON_COINS_IPH_PCT"), GetValidateValue("PBP_C_OON_COPAY_IPH_AMT_I1"), GetValidateValue("PBP_C_OON_COPAY_IPH_AMT_I2"), GetValidateValue("PBP_C_OON_COPAY_IPH_AMT_I3")) Then
            Fill_Warn_Array(locvars, "PBP_C_OON_COINS_IPH_PCT", errmsg1, warnmsgtype, ErrorCollection)
        End If

        If Not Validate_PerStay_PerDay(GetValidateValue("PBP_C_OON_COPAY_IPH_PS_AMT"), GetValidateValue("PBP_C_OON_COPAY_IPH_AMT_I1"), GetValidateValue("PBP_C_OON_COPAY_IPH_AMT_I2"), GetValidateValue("PBP_C_OON_COPAY_IPH_AMT_I3")) Then
            Fill_Warn_Array(locvars, "PBP_C_OON_COPAY_IPH_PS_AMT", errmsg1, warnmsgtype, ErrorCollection)
        End If

        If Not Validate_PerStay_PerDay(GetValidateValue("PBP_C_OON_COPAY_IPH_PS_AMT"), GetValidateValue("PBP_C_OON_COINS_IPH_PCT_I1"), GetValidateValue("PBP_C_OON_COINS_IPH_PCT_I2"), GetValidateValue("PBP_C_OON_COINS_IPH_PCT_I3")) Then
            Fill_Warn_Array(locvars, "PBP_C_OON_COPAY_IPH_PS_AMT", errmsg1, warnmsgtype, ErrorCollection)
        End If

        'If PBP_C_OON_COINS_SNF > 1 then at least 2 fields should be populated. If less than 2 fields populated, display a Warning message.
        If Trim(GetValidateValue(eVar(v.PBP_C_OON_COINS_SNF_INTRVL_NUM))) <> vbNullString And Val(Trim(GetValidateValue(eVar(v.PBP_C_OON_COINS_SNF_INTRVL_NUM)))) > 1 Then
            ' The SNF blocks name their fields through eVar instead of string literals. The
            ' (intervals - 1) * 2 count rule and the Day unit are the same as in the blocks above.
            oCollection = New Collection
            Fill_Interval_Collection(oCollection, eVar(v.PBP_C_OON_COINS_SNF_BGND_I1), eVar(v.PBP_C_OON_COINS_SNF_ENDD_I1))
            Fill_Interval_Collection(oCollection, eVar(v.PBP_C_OON_COINS_SNF_BGND_I2), eVar(v.PBP_C_OON_COINS_SNF_ENDD_I2))
            Fill_Interval_Collection(oCollection, eVar(v.PBP_C_OON_COINS_SNF_BGND_I3), eVar(v.PBP_C_OON_COINS_SNF_ENDD_I3))
            If oCollection.Count > 0 And ((Val(Trim(GetValidateValue(eVar(v.PBP_C_OON_COINS_SNF_INTRVL_NUM)))) - 1) * 2) = oCollection.Count Then
                Validate_Interval_BegEnd_Fields(locvars, oCollection, ErrorCollection, "1", , "OON - SNF Coinsurance", "Day")
            End If
            oCollection = Nothing
        End If

        'If PBP_C_OON_COPAY_SNF > 1 then at least 2 fields should be populated. If less than 2 fields populated, display a Warning message.
        If Trim(GetValidateValue(eVar(v.PBP_C_OON_COPAY_SNF_INTRVL_NUM))) <> vbNullString And Val(Trim(GetValidateValue(eVar(v.PBP_C_OON_COPAY_SNF_INTRVL_NUM)))) > 1 Then
            oCollection = New Collection
            Fill_Interval_Collection(oCollection, eVar(v.PBP_C_OON_COPAY_SNF_BGND_I1), eVar(v.PBP_C_OON_COPAY_SNF_ENDD_I1))
            Fill_Interval_Collection(oCollection, eVar(v.PBP_C_OON_COPAY_SNF_BGND_I2), eVar(v.PBP_C_OON_COPAY_SNF_ENDD_I2))
            Fill_Interval_Collection(oCollection, eVar(v.PBP_C_OON_COPAY_SNF_BGND_I3), eVar(v.PBP_C_OON_COPAY_SNF_ENDD_I3))
            If oCollection.Count > 0 And ((Val(Trim(GetValidateValue(eVar(v.PBP_C_OON_COPAY_SNF_INTRVL_NUM)))) - 1) * 2) = oCollection.Count Then
                Validate_Interval_BegEnd_Fields(locvars, oCollection, ErrorCollection, "1", , "OON - SNF Copayment", "Day")
            End If
            oCollection = Nothing
        End If

        ' sIOne and sITwo are working copies of the two OON category lists. sITwo may be extended
        ' below without changing the stored field value.
        Dim sIOne As String
        Dim sITwo As String
        sIOne = Nothing
        sITwo = Nothing

        '3.	Out of Network Medicare and Non-Medicare-covered categories (PBP_C_OON_NMC_BENDESC_CATS and PBP_C_OON_MC_BENDESC_CATS):    Be sure that fewer than all of the categories in both are checked if the plan has a network (is not an Institutional Equity Plan). Display error message.   (‘Partial network plans cannot select all Medicare-covered and Non-Medicare-covered categories.’).  
        If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
            ' This runs only for network flag "3" with both OON category lists filled. An empty
            ' list cannot hold every category, so no comparison is needed.
            If Trim(GetValidateValue("PBP_C_OON_MC_BENDESC_CATS")) <> vbNullString And Trim(GetValidateValue("PBP_C_OON_NMC_BENDESC_CATS")) <> vbNullString Then
                sIOne = GetValidateValue("PBP_C_OON_MC_BENDESC_CATS")
                sITwo = GetValidateValue("PBP_C_OON_NMC_BENDESC_CATS")
                Dim bOneTTM As String
                ' Inference.GetDictionaryValue supplies the fieldvalue entry for each category
                ' field, and its segment count is the reference for the comparison below.
                bOneTTM = Inference.GetDictionaryValue("PBP_C_OON_MC_BENDESC_CATS", "fieldvalue")
                Dim bTwoTTM As String = Inference.GetDictionaryValue("PBP_C_OON_NMC_BENDESC_CATS", "fieldvalue")
                ' Unless the special-needs subtype is "3", 13g is appended to the non-Medicare
                ' selection before counting, so the comparison treats it as selected even though
                ' these plans are barred from choosing 13g themselves.
                If Trim(GetValidateValue("PBP_A_SPECIAL_NEED_PLAN_TYPE")) <> "3" Then
                    'not used at level 3
                    'Duplicate OON Category exclusion for devices listed in B
                    sITwo = sITwo & "13g;"
                End If
                'CROSS-BASE VALIDATION(non - equity plans):PBP_C_OON_NMC_BENDESC_CATS, PBP_C_OON_MC_BENDESC_CATS
                If Split(bOneTTM.Substring(0, bOneTTM.Length - 4), ";").Length = Split(sIOne.Substring(0, sIOne.Length - 1), ";").Length And Split(bTwoTTM.Substring(0, bTwoTTM.Length - 4), ";").Length = Split(sITwo.Substring(0, sITwo.Length - 1), ";").Length Then
                    ' Both lists must match in segment count. The dictionary values lose their
                    ' last four characters, and the selections lose their trailing semicolon,
                    ' before Split. Example: sIOne "1a;1b;2;" trims to "1a;1b;2" and counts 3, and
                    ' the error fires only if the trimmed reference also counts 3 and the
                    ' non-Medicare pair matches too. A value shorter than the characters being
                    ' removed makes Substring raise, which goes to ErrorHandler.
                    Fill_Warn_Array(locvars, "PBP_C_OON_MC_BENDESC_CATS", "Partial network plans cannot select all Medicare-covered And Non-Medicare-covered categories.", errormsgtype, ErrorCollection)
                End If
            End If
        End If

        ''For PBP C73(PBP_C_OON_NMC_BENDESC_CATS)
        ''•	If PBP_A_SPECIAL_NEED_PLAN_TYPE = '3' then skip
        If Not bSubset Then
            '•	‘13g’ field cannot be selected in the free text PBP C73 (PBP_C_OON_NMC_BENDESC_CATS)
            If Trim(GetValidateValue("PBP_C_OON_NMC_BENDESC_CATS")) <> vbNullString Then
                ' The gate is bSubset from the screenset row, and InStr has no delimiters here, so
                ' any occurrence of the text 13g in the list triggers the error.
                If InStr(GetValidateValue("PBP_C_OON_NMC_BENDESC_CATS"), "13g") > 0 Then
                    Fill_Warn_Array(locvars, "PBP_C_OON_NMC_BENDESC_CATS", "Category 13g cannot be selected for non-Dual Eligible SNP plans.", errormsgtype, ErrorCollection)
                End If
            End If
        End If
        ' The standard bid flag is read once and reused at the end. When it is "1",
        ' ValidateOptionalBenefits runs for POS here, ahead of the POS checks, and for VTUS as the
        ' final step.
        sStandardB2Flag = GetStandardBidFlag("D")
        If sStandardB2Flag = "1" Then ValidateOptionalBenefits(locvars, "POS", ErrorCollection)
        ' The top-level POS coinsurance percentages for acute and psychiatric stays are capped at
        ' 100 whatever the interval count; Val of a blank gives 0, which passes.
        If Val(GetValidateValue("PBP_C_POS_COINS_IHA_PCT")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_POS_COINS_IHA_PCT", errmsgpercent, errormsgtype, ErrorCollection)
        If Val(GetValidateValue("PBP_C_POS_COINS_IPH_PCT")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_POS_COINS_IPH_PCT", errmsgpercent, errormsgtype, ErrorCollection)

        ' POS interval blocks follow the OON pattern. Per-interval coinsurance percentages are
        ' capped at 100, then the begin/end day ranges are validated only when the collected count
        ' equals (intervals - 1) * 2.
        If Trim(GetValidateValue("PBP_C_POS_COINS_IHA_INTRVL_NUM")) <> vbNullString And Val(Trim(GetValidateValue("PBP_C_POS_COINS_IHA_INTRVL_NUM"))) > 1 Then
            If Val(GetValidateValue("PBP_C_POS_COINS_IHA_PCT_I1")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_POS_COINS_IHA_PCT_I1", errmsgpercent, errormsgtype, ErrorCollection)
            If Val(GetValidateValue("PBP_C_POS_COINS_IHA_PCT_I2")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_POS_COINS_IHA_PCT_I2", errmsgpercent, errormsgtype, ErrorCollection)
            If Val(GetValidateValue("PBP_C_POS_COINS_IHA_PCT_I3")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_POS_COINS_IHA_PCT_I3", errmsgpercent, errormsgtype, ErrorCollection)

            oCollection = New Collection
            Fill_Interval_Collection(oCollection, "PBP_C_POS_COINS_IHA_BGND_I1", "PBP_C_POS_COINS_IHA_ENDD_I1")
            Fill_Interval_Collection(oCollection, "PBP_C_POS_COINS_IHA_BGND_I2", "PBP_C_POS_COINS_IHA_ENDD_I2")
            Fill_Interval_Collection(oCollection, "PBP_C_POS_COINS_IHA_BGND_I3", "PBP_C_POS_COINS_IHA_ENDD_I3")
            If oCollection.Count > 0 And ((Val(Trim(GetValidateValue("PBP_C_POS_COINS_IHA_INTRVL_NUM"))) - 1) * 2) = oCollection.Count Then
                Validate_Interval_BegEnd_Fields(locvars, oCollection, ErrorCollection, "1", , "Inpatient Hospital-Acute Coinsurance", "Day")
            End If
            oCollection = Nothing
        End If

        ' Psychiatric POS coinsurance intervals get the same percentage caps and day-range check
        ' under their own label.
        If Trim(GetValidateValue("PBP_C_POS_COINS_IPH_INTRVL_NUM")) <> vbNullString And Val(Trim(GetValidateValue("PBP_C_POS_COINS_IPH_INTRVL_NUM"))) > 1 Then
            If Val(GetValidateValue("PBP_C_POS_COINS_IPH_PCT_I1")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_POS_COINS_IPH_PCT_I1", errmsgpercent, errormsgtype, ErrorCollection)
            If Val(GetValidateValue("PBP_C_POS_COINS_IPH_PCT_I2")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_POS_COINS_IPH_PCT_I2", errmsgpercent, errormsgtype, ErrorCollection)
            If Val(GetValidateValue("PBP_C_POS_COINS_IPH_PCT_I3")) > 100 Then Fill_Warn_Array(locvars, "PBP_C_POS_COINS_IPH_PCT_I3", errmsgpercent, errormsgtype, ErrorCollection)

            oCollection = New Collection
            Fill_Interval_Collection(oCollection, "PBP_C_POS_COINS_IPH_BGND_I1", "PBP_C_POS_COINS_IPH_ENDD_I1")
            Fill_Interval_Collection(oCollection, "PBP_C_POS_COINS_IPH_BGND_I2", "PBP_C_POS_COINS_IPH_ENDD_I2")
            Fill_Interval_Collection(oCollection, "PBP_C_POS_COINS_IPH_BGND_I3", "PBP_C_POS_COINS_IPH_ENDD_I3")
            If oCollection.Count > 0 And ((Val(Trim(GetValidateValue("PBP_C_POS_COINS_IPH_INTRVL_NUM"))) - 1) * 2) = oCollection.Count Then
                Validate_Interval_BegEnd_Fields(locvars, oCollection, ErrorCollection, "1", , "Inpatient Hospital - Psychiatric Coinsurance", "Day")
            End If
            oCollection = Nothing
        End If

        ' POS copayment intervals check only the day ranges, because there are no percentages to
        ' cap.
        If Trim(GetValidateValue("PBP_C_POS_COPAY_IHA_INTRVL_NUM")) <> vbNullString And Val(Trim(GetValidateValue("PBP_C_POS_COPAY_IHA_INTRVL_NUM"))) > 1 Then

            oCollection = New Collection
            Fill_Interval_Collection(oCollection, "PBP_C_POS_COPAY_IHA_BGND_I1", "PBP_C_POS_COPAY_IHA_ENDD_I1")
            Fill_Interval_Collection(oCollection, "PBP_C_POS_COPAY_IHA_BGND_I2", "PBP_C_POS_COPAY_IHA_ENDD_I2")
            Fill_Interval_Collection(oCollection, "PBP_C_POS_COPAY_IHA_BGND_I3", "PBP_C_POS_COPAY_IHA_ENDD_I3")
            If oCollection.Count > 0 And ((Val(Trim(GetValidateValue("PBP_C_POS_COPAY_IHA_INTRVL_NUM"))) - 1) * 2) = oCollection.Count Then
                Validate_Interval_BegEnd_Fields(locvars, oCollection, ErrorCollection, "1", , "Inpatient Hospital-Acute Copayment", "Day")
            End If
            oCollection = Nothing
        End If

        If Trim(GetValidateValue("PBP_C_POS_COPAY_IPH_INTRVL_NUM")) <> vbNullString And Val(Trim(GetValidateValue("PBP_C_POS_COPAY_IPH_INTRVL_NUM"))) > 1 Then
            oCollection = New Collection
            Fill_Interval_Collection(oCollection, "PBP_C_POS_COPAY_IPH_BGND_I1", "PBP_C_POS_COPAY_IPH_ENDD_I1")
            Fill_Interval_Collection(oCollection, "PBP_C_POS_COPAY_IPH_BGND_I2", "PBP_C_POS_COPAY_IPH_ENDD_I2")
            Fill_Interval_Collection(oCollection, "PBP_C_POS_COPAY_IPH_BGND_I3", "PBP_C_POS_COPAY_IPH_ENDD_I3")
            If oCollection.Count > 0 And ((Val(Trim(GetValidateValue("PBP_C_POS_COPAY_IPH_INTRVL_NUM"))) - 1) * 2) = oCollection.Count Then
                Validate_Interval_BegEnd_Fields(locvars, oCollection, ErrorCollection, "1", , "Inpatient Hospital - Psychiatric Copayment", "Day")
            End If
            oCollection = Nothing
        End If

        ' POS SNF intervals use eVar field names and the same count rule as the other interval
        ' blocks.
        If Trim(GetValidateValue(eVar(v.PBP_C_POS_COINS_SNF_INTRVL_NUM))) <> vbNullString And Val(Trim(GetValidateValue(eVar(v.PBP_C_POS_COINS_SNF_INTRVL_NUM)))) > 1 Then
            oCollection = New Collection
            Fill_Interval_Collection(oCollection, eVar(v.PBP_C_POS_COINS_SNF_BGND_I1), eVar(v.PBP_C_POS_COINS_SNF_ENDD_I1))
            Fill_Interval_Collection(oCollection, eVar(v.PBP_C_POS_COINS_SNF_BGND_I2), eVar(v.PBP_C_POS_COINS_SNF_ENDD_I2))
            Fill_Interval_Collection(oCollection, eVar(v.PBP_C_POS_COINS_SNF_BGND_I3), eVar(v.PBP_C_POS_COINS_SNF_ENDD_I3))
            If oCollection.Count > 0 And ((Val(Trim(GetValidateValue(eVar(v.PBP_C_POS_COINS_SNF_INTRVL_NUM)))) - 1) * 2) = oCollection.Count Then
                Validate_Interval_BegEnd_Fields(locvars, oCollection, ErrorCollection, "1", , "SNF Coinsurance", "Day")
            End If
            oCollection = Nothing
        End If

        If Trim(GetValidateValue(eVar(v.PBP_C_POS_COPAY_SNF_INTRVL_NUM))) <> vbNullString And Val(Trim(GetValidateValue(eVar(v.PBP_C_POS_COPAY_SNF_INTRVL_NUM)))) > 1 Then
            oCollection = New Collection
            Fill_Interval_Collection(oCollection, eVar(v.PBP_C_POS_COPAY_SNF_BGND_I1), eVar(v.PBP_C_POS_COPAY_SNF_ENDD_I1))
            Fill_Interval_Collection(oCollection, eVar(v.PBP_C_POS_COPAY_SNF_BGND_I2), eVar(v.PBP_C_POS_COPAY_SNF_ENDD_I2))
            Fill_Interval_Collection(oCollection, eVar(v.PBP_C_POS_COPAY_SNF_BGND_I3), eVar(v.PBP_C_POS_COPAY_SNF_ENDD_I3))
            If oCollection.Count > 0 And ((Val(Trim(GetValidateValue(eVar(v.PBP_C_POS_COPAY_SNF_INTRVL_NUM)))) - 1) * 2) = oCollection.Count Then
                Validate_Interval_BegEnd_Fields(locvars, oCollection, ErrorCollection, "1", , "SNF Copayment", "Day")
            End If
            oCollection = Nothing
        End If

        'For all perstay/perday combinations
        If Not Validate_PerStay_PerDay(GetValidateValue("PBP_C_POS_COINS_IHA_PCT"), GetValidateValue("PBP_C_POS_COINS_IHA_PCT_I1"), GetValidateValue("PBP_C_POS_COINS_IHA_PCT_I2"), GetValidateValue("PBP_C_POS_COINS_IHA_PCT_I3")) Then
            ' The POS per-stay checks cover coinsurance only. Each percentage is compared with its
            ' own interval percentages and with the copayment interval amounts, and both findings
            ' are warnings.
            Fill_Warn_Array(locvars, "PBP_C_POS_COINS_IHA_PCT", errmsg1, warnmsgtype, ErrorCollection)
        End If

        If Not Validate_PerStay_PerDay(GetValidateValue("PBP_C_POS_COINS_IHA_PCT"), GetValidateValue("PBP_C_POS_COPAY_IHA_AMT_I1"), GetValidateValue("PBP_C_POS_COPAY_IHA_AMT_I2"), GetValidateValue("PBP_C_POS_COPAY_IHA_AMT_I3")) Then
            Fill_Warn_Array(locvars, "PBP_C_POS_COINS_IHA_PCT", errmsg1, warnmsgtype, ErrorCollection)
        End If

        If Not Validate_PerStay_PerDay(GetValidateValue("PBP_C_POS_COINS_IPH_PCT"), GetValidateValue("PBP_C_POS_COINS_IPH_PCT_I1"), GetValidateValue("PBP_C_POS_COINS_IPH_PCT_I2"), GetValidateValue("PBP_C_POS_COINS_IPH_PCT_I3")) Then
            Fill_Warn_Array(locvars, "PBP_C_POS_COINS_IPH_PCT", errmsg1, warnmsgtype, ErrorCollection)
        End If

        If Not Validate_PerStay_PerDay(GetValidateValue("PBP_C_POS_COINS_IPH_PCT"), GetValidateValue("PBP_C_POS_COPAY_IPH_AMT_I1"), GetValidateValue("PBP_C_POS_COPAY_IPH_AMT_I2"), GetValidateValue("PBP_C_POS_COPAY_IPH_AMT_I3")) Then
            Fill_Warn_Array(locvars, "PBP_C_POS_COINS_IPH_PCT", errmsg1, warnmsgtype, ErrorCollection)
        End If

        Dim dicPOSMC As Dictionary(Of String, String)
        Dim dicPOSNMC As Dictionary(Of String, String)
        ' Both dictionaries are loaded once and shared by all the authorization, referral and
        ' max-plan comparisons below. Some loops read codes from the keys and others from the
        ' values, so a change to either format affects several checks.
        dicPOSMC = Load_Services_SubCat("PBP_C_POS_MC_BENDESC_SUBCATS", True)
        dicPOSNMC = Load_Services_SubCat("PBP_C_POS_NMC_BENDESC_SUBCATS", True)


        ''-	In the PBP C5 authorization free text field (PBP_C_POS_AUTH_MC_SUBCATS)- make sure service category is not repeated. If repeated display error message:
        ''a.	‘<service category> sub-service category is selected in both the first PBP C5 and C5 authorization required text field but should not be’. 
        If Trim(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS")) <> vbNullString Or Trim(GetValidateValue("PBP_C_POS_AUTH_MC_SUBCATS")) <> vbNullString Then
            ' A leading semicolon lets the first code in each list match the ";code;" pattern too.
            ' Example: "1a;2;" becomes ";1a;2;", in which ";1a;" is found at position 1.
            Dim sListBase As String = ";" & Trim(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS"))
            Dim sListAuth As String = ";" & Trim(GetValidateValue("PBP_C_POS_AUTH_MC_SUBCATS"))
            Dim itm As String
            Dim itItem As String
            ' This loop builds the search code from the dictionary key, so key 2 becomes ";2;". A
            ' code that is in the authorization list but not in the base list raises an error
            ' named after the dictionary value.
            For Each itm In dicPOSMC.Keys
                itItem = String.Format(";{0};", itm)
                ' 8a1 and 8a2 map to the parent code 8a in the authorization list. The error is
                ' raised once, on the 8a1 pass, when ";8a;" is authorized but neither child is in
                ' the base list; the 8a2 pass does nothing.
                If itItem = ";8a1;" Or itItem = ";8a2;" Then
                    If itItem = ";8a1;" Then
                        If InStr(sListBase, ";8a1;") = 0 And InStr(sListBase, ";8a2;") = 0 And InStr(sListAuth, ";8a;") > 0 Then
                            Fill_Warn_Array(locvars, "PBP_C_POS_AUTH_MC_SUBCATS", Trim("8a: Outpatient Diag Procs/Tests/Lab Services:") & errsubservcats, errormsgtype, ErrorCollection)
                        End If
                    End If
                Else
                    If InStr(sListBase, itItem) = 0 And InStr(sListAuth, itItem) > 0 Then
                        Fill_Warn_Array(locvars, "PBP_C_POS_AUTH_MC_SUBCATS", Trim(dicPOSMC(itm)) & errsubservcats, errormsgtype, ErrorCollection)
                    End If
                End If
            Next
        End If

        If Trim(GetValidateValue("PBP_C_POS_NMC_BENDESC_SUBCATS")) <> vbNullString Or Trim(GetValidateValue("PBP_C_POS_AUTH_NMC_SUBCATS")) <> vbNullString Then
            Dim sListBase As String = ";" & Trim(GetValidateValue("PBP_C_POS_NMC_BENDESC_SUBCATS"))
            Dim sListAuth As String = ";" & Trim(GetValidateValue("PBP_C_POS_AUTH_NMC_SUBCATS"))
            Dim itm As String
            Dim itItem As String
            For Each itm In dicPOSNMC.Keys
                ' Here the code comes from the dictionary value instead of the key: everything
                ' from its second character up to just before the first colon, wrapped in
                ' semicolons. A value without a colon makes InStr return 0, so Mid receives a
                ' length of -1 and raises, sending control to ErrorHandler.
                itItem = ";" & Mid(dicPOSNMC(itm), 2)
                itItem = Mid(itItem, 1, InStr(itItem, ":") - 1) & ";"
                ' 16a, 17a and 17b are never flagged in this authorization check. 14c1 stands for
                ' the whole 14c group: one message is raised when ";14c;" is authorized and the
                ' base list contains no 14c text at all.
                If itItem = ";16a;" Or itItem = ";17a;" Or itItem = ";17b;" Then
                Else
                    If itItem = ";14c1;" Then
                        If InStr(sListBase, "14c") = 0 And InStr(sListAuth, ";14c;") > 0 Then
                            Fill_Warn_Array(locvars, "PBP_C_POS_AUTH_NMC_SUBCATS", Trim("14c: Other Defined Supplemental Benefits") & "sub-service category is selected, but should not be because no 14c benefit is selected on Base 1.", errormsgtype, ErrorCollection)
                        End If
                    Else
                        If InStr(sListBase, itItem) = 0 And InStr(sListAuth, itItem) > 0 Then
                            Fill_Warn_Array(locvars, "PBP_C_POS_AUTH_NMC_SUBCATS", Trim(dicPOSNMC(itm)) & errsubservcats, errormsgtype, ErrorCollection)
                        End If
                    End If
                End If
            Next
        End If

        ' The 13g ban covers the base, authorization, referral and max-plan non-Medicare lists,
        ' each checked only when bSubset is False.
        If Not bSubset Then
            If Trim(GetValidateValue("PBP_C_POS_NMC_BENDESC_SUBCATS")) <> vbNullString And Trim(GetValidateValue("PBP_C_POS_NMC_BENDESC_SUBCATS")) <> vbNullString Then
                If InStr(GetValidateValue("PBP_C_POS_NMC_BENDESC_SUBCATS"), "13g;") > 0 Then
                    Fill_Warn_Array(locvars, "PBP_C_POS_NMC_BENDESC_SUBCATS", "Category 13g cannot be selected for non-Dual Eligible SNP plans.", errormsgtype, ErrorCollection)
                End If
            End If
            If Trim(GetValidateValue("PBP_C_POS_AUTH_NMC_SUBCATS")) <> vbNullString And Trim(GetValidateValue("PBP_C_POS_AUTH_NMC_SUBCATS")) <> vbNullString Then
                If InStr(GetValidateValue("PBP_C_POS_AUTH_NMC_SUBCATS"), "13g;") > 0 Then
                    Fill_Warn_Array(locvars, "PBP_C_POS_AUTH_NMC_SUBCATS", "Category 13g cannot be selected for non-Dual Eligible SNP plans.", errormsgtype, ErrorCollection)
                End If
            End If
        End If

        ' The referral comparison repeats the authorization logic against
        ' PBP_C_POS_REFER_MC_SUBCATS. It reads codes from the dictionary values and also never
        ' flags 10a, 17a or 17b.
        If Trim(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS")) <> vbNullString Or Trim(GetValidateValue("PBP_C_POS_REFER_MC_SUBCATS")) <> vbNullString Then
            Dim sListBase As String = ";" & Trim(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS"))
            Dim sListAuth As String = ";" & Trim(GetValidateValue("PBP_C_POS_REFER_MC_SUBCATS"))
            Dim itm As String
            Dim itItem As String
            For Each itm In dicPOSMC.Keys
                itItem = ";" & Mid(dicPOSMC(itm), 2)
                itItem = Mid(itItem, 1, InStr(itItem, ":") - 1) & ";"
                If itItem = ";8a1;" Or itItem = ";8a2;" Then
                    If itItem = ";8a1;" Then
                        If InStr(sListBase, ";8a1;") = 0 And InStr(sListBase, ";8a2;") = 0 And InStr(sListAuth, ";8a;") > 0 Then
                            Fill_Warn_Array(locvars, "PBP_C_POS_REFER_MC_SUBCATS", Trim("8a: Outpatient Diag Procs/Tests/Lab Services:") & errsubservcats, errormsgtype, ErrorCollection)
                        End If
                    End If
                Else
                    If itItem = ";10a;" Or itItem = ";17a;" Or itItem = ";17b;" Then
                    Else
                        If InStr(sListBase, itItem) = 0 And InStr(sListAuth, itItem) > 0 Then
                            Fill_Warn_Array(locvars, "PBP_C_POS_REFER_MC_SUBCATS", Trim(dicPOSMC(itm)) & errsubservcats, errormsgtype, ErrorCollection)
                        End If
                    End If
                End If
            Next
        End If

        ' The non-Medicare referral check mirrors the authorization one, with the same skipped
        ' codes and the same single 14c message.
        If Trim(GetValidateValue("PBP_C_POS_NMC_BENDESC_SUBCATS")) <> vbNullString Or Trim(GetValidateValue("PBP_C_POS_REFER_NMC_SUBCATS")) <> vbNullString Then
            Dim sListBase As String = ";" & Trim(GetValidateValue("PBP_C_POS_NMC_BENDESC_SUBCATS"))
            Dim sListAuth As String = ";" & Trim(GetValidateValue("PBP_C_POS_REFER_NMC_SUBCATS"))
            Dim itm As String
            Dim itItem As String
            For Each itm In dicPOSNMC.Keys
                itItem = ";" & Mid(dicPOSNMC(itm), 2)
                itItem = Mid(itItem, 1, InStr(itItem, ":") - 1) & ";"
                If itItem = ";16a;" Or itItem = ";17a;" Or itItem = ";17b;" Then
                    'Skip these items
                Else
                    If itItem = ";14c1;" Then
                        If InStr(sListBase, "14c") = 0 And InStr(sListAuth, ";14c;") > 0 Then
                            Fill_Warn_Array(locvars, "PBP_C_POS_REFER_NMC_SUBCATS", Trim("14c: Other Defined Supplemental Benefits") & "sub-service category is selected, but should not be because no 14c benefit is selected on Base 1.", errormsgtype, ErrorCollection)
                        End If
                    Else
                        If InStr(sListBase, itItem) = 0 And InStr(sListAuth, itItem) > 0 Then
                            Fill_Warn_Array(locvars, "PBP_C_POS_REFER_NMC_SUBCATS", Trim(dicPOSNMC(itm)) & errsubservcats, errormsgtype, ErrorCollection)
                        End If
                    End If
                End If
            Next
        End If

        If Not bSubset Then
            If Trim(GetValidateValue("PBP_C_POS_REFER_NMC_SUBCATS")) <> vbNullString And Trim(GetValidateValue("PBP_C_POS_REFER_NMC_SUBCATS")) <> vbNullString Then
                If InStr(GetValidateValue("PBP_C_POS_REFER_NMC_SUBCATS"), "13g;") > 0 Then
                    Fill_Warn_Array(locvars, "PBP_C_POS_REFER_NMC_SUBCATS", "Category 13g cannot be selected for non-Dual Eligible SNP plans.", errormsgtype, ErrorCollection)
                End If
            End If
        End If

        ' Max-plan lists have no exceptions: every code in the max-plan list that is missing from
        ' the base list is an error, and 8a1 and 8a2 are compared one by one.
        If Trim(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS")) <> vbNullString Or Trim(GetValidateValue("PBP_C_POS_MAXPLAN_MC_SUBCATS")) <> vbNullString Then
            Dim sListBase As String = ";" & Trim(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS"))
            Dim sListAuth As String = ";" & Trim(GetValidateValue("PBP_C_POS_MAXPLAN_MC_SUBCATS"))
            Dim itm As String
            Dim itItem As String
            For Each itm In dicPOSMC.Keys
                itItem = ";" & Mid(dicPOSMC(itm), 2)
                itItem = Mid(itItem, 1, InStr(itItem, ":") - 1) & ";"
                If InStr(sListBase, itItem) = 0 And InStr(sListAuth, itItem) > 0 Then
                    Fill_Warn_Array(locvars, "PBP_C_POS_MAXPLAN_MC_SUBCATS", Trim(dicPOSMC(itm)) & errsubservcats, errormsgtype, ErrorCollection)
                End If
            Next
        End If
        ' The non-Medicare max-plan list is compared the same way, without skipping 16a, 17a, 17b
        ' or treating 14c as a group.
        If Trim(GetValidateValue("PBP_C_POS_NMC_BENDESC_SUBCATS")) <> vbNullString Or Trim(GetValidateValue("PBP_C_POS_MAXPLAN_NMC_SUBCATS")) <> vbNullString Then
            Dim sListBase As String = ";" & Trim(GetValidateValue("PBP_C_POS_NMC_BENDESC_SUBCATS"))
            Dim sListAuth As String = ";" & Trim(GetValidateValue("PBP_C_POS_MAXPLAN_NMC_SUBCATS"))
            Dim itm As String
            Dim itItem As String
            For Each itm In dicPOSNMC.Keys
                itItem = ";" & Mid(dicPOSNMC(itm), 2)
                itItem = Mid(itItem, 1, InStr(itItem, ":") - 1) & ";"
                If InStr(sListBase, itItem) = 0 And InStr(sListAuth, itItem) > 0 Then
                    Fill_Warn_Array(locvars, "PBP_C_POS_MAXPLAN_NMC_SUBCATS", Trim(dicPOSNMC(itm)) & errsubservcats, errormsgtype, ErrorCollection)
                End If
            Next
        End If

        If Not bSubset Then
            If Trim(GetValidateValue("PBP_C_POS_MAXPLAN_NMC_SUBCATS")) <> vbNullString And Trim(GetValidateValue("PBP_C_POS_MAXPLAN_NMC_SUBCATS")) <> vbNullString Then
                If InStr(GetValidateValue("PBP_C_POS_MAXPLAN_NMC_SUBCATS"), "13g") > 0 Then
                    Fill_Warn_Array(locvars, "PBP_C_POS_MAXPLAN_NMC_SUBCATS", "Category 13g cannot be selected for non-Dual Eligible SNP plans.", errormsgtype, ErrorCollection)
                End If
            End If
        End If

        ' Benefit-type strings are positional: position 2 is checked against 1a and position 1
        ' against 1b in the base sub-service list. Example: a coinsurance type of "11" with a base
        ' list of "1a;" raises only the 1b error.
        If Mid(GetValidateValue("PBP_C_POS_COINS_IHS_BEN_TYPE"), 2, 1) = "1" And InStr(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS"), "1a;") = 0 Then
            Fill_Warn_Array(locvars, "PBP_C_POS_COINS_IHS_BEN_TYPE", "(1a) Inpatient Hospital-Acute is selected, but should not be because it is not selected on Base 1.", errormsgtype, ErrorCollection)
        End If
        If Mid(GetValidateValue("PBP_C_POS_COINS_IHS_BEN_TYPE"), 1, 1) = "1" And InStr(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS"), "1b;") = 0 Then
            Fill_Warn_Array(locvars, "PBP_C_POS_COINS_IHS_BEN_TYPE", "(1b) Inpatient Psychiatric Hospital is selected, but should not be because it is not selected on Base 1.", errormsgtype, ErrorCollection)
        End If
        If Mid(GetValidateValue("PBP_C_POS_COPAY_IHS_BEN_TYPE"), 2, 1) = "1" And InStr(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS"), "1a;") = 0 Then
            Fill_Warn_Array(locvars, "PBP_C_POS_COPAY_IHS_BEN_TYPE", "(1a) Inpatient Hospital-Acute is selected, but should not be because it is not selected on Base 1.", errormsgtype, ErrorCollection)
        End If
        If Mid(GetValidateValue("PBP_C_POS_COPAY_IHS_BEN_TYPE"), 1, 1) = "1" And InStr(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS"), "1b;") = 0 Then
            Fill_Warn_Array(locvars, "PBP_C_POS_COPAY_IHS_BEN_TYPE", "(1b) Inpatient Psychiatric Hospital is selected, but should not be because it is not selected on Base 1.", errormsgtype, ErrorCollection)
        End If
        'PBP_C_POS_IHS_MAXPLAN_TYPE = 1a or “Acute Hospital Care Services” must be selected on PBP General Base 1 (pbpWBCPOS) for  PBP_C_POS_IHS_MAXPLAN_TYPE to be selected else error
        If Mid(GetValidateValue("PBP_C_POS_IHS_MAXPLAN_TYPE"), 2, 1) = "1" And InStr(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS"), "1a;") = 0 Then
            ' For the max-plan type, position 2 stands for 1a and position 3 for 1b, one place
            ' further right than in the benefit types above.
            Fill_Warn_Array(locvars, "PBP_C_POS_IHS_MAXPLAN_TYPE", "(1a) Inpatient Hospital-Acute is selected, but should not be because it is not selected on Base 1.", errormsgtype, ErrorCollection)
        End If
        If Mid(GetValidateValue("PBP_C_POS_IHS_MAXPLAN_TYPE"), 3, 1) = "1" And InStr(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS"), "1b;") = 0 Then
            Fill_Warn_Array(locvars, "PBP_C_POS_IHS_MAXPLAN_TYPE", "(1b) Inpatient Psychiatric Hospital is selected, but should not be because it is not selected on Base 1.", errormsgtype, ErrorCollection)
        End If
        'If PBP_C_POS_IHS_MAXPLAN_TYPE is “Combined”, for at least one of the "1a. Acute Hospital Care Services" and "1b. Inpatient Psychiatric Hospital Services" sub-services on the PBP General POS Base 1 screenMust  PBP_C_POS_IHS_MAXPLAN_TYPE = 1xx or 1x1 or 11x (PBP_C_POS_IHS_MAXPLAN_TYPE = 1xx or x1x or xx1 or 1x1 or 11x or x11 or 111) 
        If Mid(GetValidateValue("PBP_C_POS_IHS_MAXPLAN_TYPE"), 1, 1) = "1" And InStr(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS"), "1a;") = 0 And InStr(GetValidateValue("PBP_C_POS_MC_BENDESC_SUBCATS"), "1b;") = 0 Then
            ' A combined max-plan type (position 1 = "1") is rejected only when neither 1a nor 1b
            ' is in the base list; either one is enough.
            Fill_Warn_Array(locvars, "PBP_C_POS_IHS_MAXPLAN_TYPE", "Combined can only be selected if the following POS Sub-service categories have been selected on POS General Base 1: Inpatient Hospital Services Including Acute, Inpatient Hospital Psychiatric Services.", errormsgtype, ErrorCollection)
        End If

        Dim sList As String = GetValidateValue("PBP_C_POS_NMC_BENDESC_SUBCATS")
        ' This check is skipped when PBP_C_POS_BENDESC_AMO is "3". Otherwise, each non-Medicare
        ' sub-service code must have a matching benefit answered "2" in section B.
        If sList <> vbNullString And GetValidateValue("PBP_C_POS_BENDESC_AMO") <> "3" Then
            Dim bFoundOne As Boolean = False
            ' Split keeps an empty element after the trailing semicolon, and the loop stops one
            ' short of UBound to ignore it. Example: "13a;14c7;" splits into three elements and
            ' only 13a and 14c7 are examined. The list therefore has to end with a semicolon for
            ' its last code to be checked.
            Dim vitem As Array = Split(sList, ";")
            Dim titem As String
            For intitem As Integer = 0 To UBound(vitem) - 1
                ' The display text comes from dicPOSNMC keyed by the raw code. A code that is not
                ' in the dictionary raises, and ErrorHandler handles it.
                titem = dicPOSNMC.Item(vitem(intitem))
                ' Resetting the flag on every pass keeps one code's result from carrying over to
                ' the next.
                bFoundOne = False
                ' Each clause pairs one code with its section B answer fields and fires when those
                ' fields are not "2". Where several fields are listed, all of them must differ
                ' from "2", so a single "2" among them clears the code; for example, 7b is flagged
                ' unless RC or OTHER is "2". 13g is flagged only when bSubset is True, and 14c7 is
                ' cleared whenever sB7J is "1". Wrapping the code in semicolons turns each InStr
                ' into an exact match.
                If (InStr(";" & vitem(intitem) & ";", ";3-1;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_CRS").VALUE & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";3-2;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_ICRS").VALUE & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";3-3;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_PRS").VALUE & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";3-4;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_SETPAD").VALUE & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";7b;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B7B_BENDESC_AMO_RC").VALUE & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B7B_BENDESC_AMO_OTHER").VALUE & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";7f;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B7F_BENDESC_AMO_RF").VALUE & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";9d;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B9D_BENDESC_AMO").VALUE & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";10b;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B10B_BENDESC_AMO_PAL").VALUE & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B10B_BENDESC_AMO_AL").VALUE & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";13a;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B13A_BENDESC_AMO").VALUE & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";13b;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B13B_BENDESC_AMO").VALUE & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";13c;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B13C_BENDESC_AMO").VALUE & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";13d;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B13D_BENDESC_AMO").VALUE & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";13e;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B13E_BENDESC_AMO").VALUE & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";13f;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B13F_BENDESC_AMO").VALUE & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";13g;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B13G_BENDESC_AMO").VALUE & vbNullString <> "2" And bSubset) Or (InStr(";" & vitem(intitem) & ";", ";14b;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14B_BENDESC_RPE_AMO").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c1;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_HEC").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c2;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_NTB").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c3;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_SC").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c4;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_MHC").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c5;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_EDM").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c6;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_TM").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c7;") > 0 And (sB7J <> "1" And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_RAT").Value & vbNullString <> "2")) Or (InStr(";" & vitem(intitem) & ";", ";14c8;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_BSD").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c9;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_CS").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c10;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_ISA").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c11;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_PRS").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c12;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_MNT").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c13;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_IMR").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c14;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_RP").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c15;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_WIG").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c16;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_WM").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c17;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_AT").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c18;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_THP_MSG").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c19;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_ADCS").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c20;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_HBPC").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c21;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_IHSS").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";14c22;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_SCE").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";16a;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_PC").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_FT").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_DX").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_OE").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";16b;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_ES").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_DS").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_RS").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_END").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_PERI").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_EXT").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_POO").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";17a;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B17A_BENDESC_AMO_REX").VALUE & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B17A_BENDESC_AMO_OTHER").VALUE & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";17b;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_CL").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGI").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGS").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGF").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_UPG").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";18a;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B18A_BENDESC_AMO_RHT").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B18A_BENDESC_AMO_FHA").Value & vbNullString <> "2") Or (InStr(";" & vitem(intitem) & ";", ";18b;") > 0 And DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_IE").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_OE").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_OTE").Value & vbNullString <> "2" And DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_AT").Value & vbNullString <> "2") Then
                    bFoundOne = True
                End If
                If bFoundOne Then
                    ' 14c7 gets its own message because B7J can also clear it, and the generic
                    ' message does not mention that.
                    If vitem(intitem) = "14c7" Then
                        Fill_Warn_Array(locvars, "PBP_C_POS_NMC_BENDESC_SUBCATS", titem & " sub-service category cannot be selected unless a mandatory enhanced benefit is offered in Section B14 or Additional Telehealth Services (B7J) is Yes in Section B7.", errormsgtype, ErrorCollection)
                    Else
                        Fill_Warn_Array(locvars, "PBP_C_POS_NMC_BENDESC_SUBCATS", titem & " sub-service category cannot be selected unless a mandatory enhanced benefit is offered in Section B.", errormsgtype, ErrorCollection)
                    End If
                End If
            Next
        End If

        'Territories
        If Trim(GetValidateValue("PBP_C_POS_TERRITORIES_YN") & "") = "2" And Trim(GetValidateValue("PBP_C_POS_NOTES") & "") = vbNullString Then Fill_Warn_Array(locvars, "PBP_C_POS_TERRITORIES_YN", "Notes must be entered if ""Does this POS benefit service the United States and its territories?"" is answered ""No"".", errormsgtype, ErrorCollection)
        ' Both notes rules share PBP_C_POS_NOTES. A "2" on the territories question or on the
        ' state-licensing question requires non-blank notes, and one note satisfies both.
        If Trim(GetValidateValue("PBP_C_POS_STATE_LIMIT_YN") & "") = "2" And Trim(GetValidateValue("PBP_C_POS_NOTES") & "") = vbNullString Then Fill_Warn_Array(locvars, "PBP_C_POS_STATE_LIMIT_YN", "Notes must be entered if ""Does this POS benefit include all practitioners who are state-licensed or state-certified to furnish the services?"" is answered ""No"".", errormsgtype, ErrorCollection)


        If sStandardB2Flag = "1" Then ValidateOptionalBenefits(locvars, "VTUS", ErrorCollection)
        ' Exit Sub keeps normal completion from falling through into ErrorHandler.
        oCollection = Nothing
        Exit Sub

ErrorHandler:
        ' With ShowErrors on, the message box reports the error and the routine ends after
        ' releasing oCollection, so every remaining check is skipped. With it off, Resume Next
        ' continues at the statement after the failing one, so the rest of the checks still run.
        If ShowErrors = True Then
            Share.MsgBox("An error occurred in ValidateC.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " & Err.Description)
        Else
            Resume Next
        End If

        oCollection = Nothing
    End Sub

End Module
