' Validates the section D entries of the current plan: deductibles, differential deductibles,
' maximum out-of-pocket amounts, premiums and non-Medicare category lists. Every finding goes
' through Fill_Warn_Array into ErrorCollection. ValidateD first reads plan type, network flag, SNP
' type and B15 status from the PBP row in ScreensetRecordSets, fetches a few values from other
' tables by QID, and reloads the OSB category names so DataEntryOSBObject.OSB_Collection matches
' the plan. The checks then run in a fixed order, most gated by plan type code. Many of them
' compare semicolon-terminated category lists with OSB_Collection entries whose value is "2".
' Runtime errors route to ErrHandler.
Partial Module basPBPValidate

	''' <summary>
	''' Returns nothing; its only output is entries added to ErrorCollection, which is passed ByRef
	''' with locvars into every Fill_Warn_Array call and most helpers. locqid keys the tier query
	''' and the non-Medicare helpers. Other lookups key on GetValidateValue("QID") or
	''' de_public.public_de_qid, so the results only describe one plan when all three name the same
	''' QID.
	''' </summary>
	Sub ValidateD(ByVal locqid As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection)

		'08/16/2013
		'PBP_B19A and B19B are made up of radio buttons and text boxes, so Validate_OSP_Fields was coded to handle list widgets.
		'But we are using radio buttons.  Validate_OSP_Fields checked the radio selections but not the values entered in the
		'text boxes, so code was added here.
		'12/26/2017
		'PBP_D_MMP_NM_YN validation added, in case it is answered no - invisible fields not being validated

		Dim i As Integer
		Dim cPlanType As String
		Dim cNetworkFlag As String
		Dim cSNPType As String
		Dim status_b15 As String
		Dim MinAmount As Double, MaxAmount As Double
		Dim ErrorMessage As String
		Dim cRow As DataRow
		Dim isSNP As Boolean
		' Buffer handed to Load_OSP_Cat_Names so that call can run. Its contents are not read
		' later in this routine, and it is re-dimensioned right after the call.
		Dim Deductarr(57) As String
		Dim k As Integer

		' Filled once per non-Medicare variable by Load_OSP_NonMedicare_Cat_Names. The parsing
		' below treats each entry as one leading character, a category code, a colon and then
		' text. Erase sets it back to Nothing before and after the non-Medicare loop.
		Dim CatNames() As String
		' Per-variable switch that lets the category-by-category comparison run. It is set True at
		' the start of each pass and turned off only for variables 9 to 13 when their
		' all-categories flag is Yes, where one whole-section scan replaces the per-category work.
		Dim locMand As Boolean = False
		' Tier counts read from B1A and B1B; a blank stored value is replaced by "1", so at least
		' tier 1 is always checked.
		Dim Deduct1atierbased As String, Deduct1btierbased As String
		' Semicolon-terminated category codes for one non-Medicare variable. It is rebuilt from
		' CatNames when the all-categories flag is Yes, otherwise copied from the entered list.
		Dim NonMedcats As String

		' Any runtime error, such as CDbl on a non-numeric entry or a missing row, jumps to
		' ErrHandler. When ShowErrors is off, Resume Next continues with the following statement,
		' so the remaining checks still run after a failed one.
		On Error GoTo ErrHandler

		' Assumes the PBP screen set holds at least one row. An empty table raises an error here,
		' which goes to ErrHandler.
		cRow = ScreensetRecordSets("PBP").zDataTable.Rows(0)

		' Appending "" turns a DBNull field into an empty string before CStr, so a blank column
		' yields "" rather than an exception.
		cPlanType = CStr(cRow.Item("PBP_A_PLAN_TYPE") & "")
		cNetworkFlag = CStr(cRow.Item("PBP_A_NETWORK_FLAG") & "")
		status_b15 = CStr(cRow.Item("STATUS_B15") & "")
		cSNPType = CStr(cRow.Item("PBP_A_SPECIAL_NEED_PLAN_TYPE") & "")
		' Only a special need plan type of "3" counts as SNP here. That decides later whether
		' category 13g is kept in, or stripped from, the non-Medicare lists.
		isSNP = If(Trim(cSNPType) = "3", True, False)

		Dim dualEligible As String = Nothing
		' Apostrophes in the QID are doubled so the value stays inside the SQL literal.
		' dualEligible stays Nothing when pbpB15 has no row for the plan; the B15 rule later
		' treats that the same as any value other than "1".
		Dim cds As DataSet = Transaction.OpenRecordset("select MRX_B_HI_YN , MRX_B_HI_MCAID_YN from pbpB15 where QID = '" & Replace(GetValidateValue("QID"), "'", "''") & "'", PublicDeclares.de_public.public_de_dataconn)
		' OpenRecordset results are read from a table named "BASE"; only the first row is used.
		If cds.Tables("BASE").Rows.Count > 0 Then
			dualEligible = Trim(CStr(cds.Tables("BASE").Rows(0).Item("MRX_B_HI_YN") & ""))
		End If
		cds.Dispose()

		Dim pbpb13_2_PBP_B13H_ADD_SRVCS_YN As String = Nothing
		' The B13h additional-services answer is only consulted in the non-Medicare loop, for plan
		' types "48" and "49", where "2" triggers the B13h message.
		cds = Transaction.OpenRecordset("select PBP_B13H_ADD_SRVCS_YN  from pbpB13_2 where QID = '" & Replace(GetValidateValue("QID"), "'", "''") & "'", PublicDeclares.de_public.public_de_dataconn)
		If cds.Tables("BASE").Rows.Count > 0 Then
			pbpb13_2_PBP_B13H_ADD_SRVCS_YN = Trim(CStr(cds.Tables("BASE").Rows(0).Item("PBP_B13H_ADD_SRVCS_YN") & ""))
		End If
		cds.Dispose()

		'Calling Load_OSP_Cat_Names so that OSB_Collection is for current PlanType /SNP.
		'This is needed by the OSP / Non-Medicare validations in this routine.
		'There is also an extended error message situation on page H but the os_bdata needs to be updated before control
		'goes to the hidden page.
		DataEntryOSBObject.Load_OSP_Cat_Names(Deductarr)
		'Clear the list array after loading all categories
		ReDim Deductarr(56)

		On Error GoTo ErrHandler

		'Point To Point Hook *********************************  
		'------------------------------------------------------------------------
		'Run basic quick cross checks between corresponding input fields.

		Dim ReturnValue = ValidateBD("D")
		' ValidateBD and ValidateBD2 return the text "NO" when they find nothing, otherwise the
		' message to show. ValidateBD2 only runs when ValidateBD found nothing, so at most one of
		' the two messages is added per run.
		If ReturnValue <> "NO" Then
			' Added with warnmsgtype rather than errormsgtype, unlike the other cross-checks in
			' this routine.
			Fill_Warn_Array(locvars, vbNullString, ReturnValue, warnmsgtype, ErrorCollection)
		Else
			ReturnValue = ValidateBD2("D")
			If ReturnValue <> "NO" Then
				'PBPD{-166} List is to "B" senario. Frequencies were all separate
				Fill_Warn_Array(locvars, vbNullString, ReturnValue, warnmsgtype, ErrorCollection)
			End If
		End If

		' Plan type codes "04", "31", "44" and "47" get the combined, out-of-network and
		' non-network deductible cross-checks plus the dual-eligible checks. The listed variables
		' are those the helpers deal with.
		If cPlanType = "04" Or cPlanType = "31" Or cPlanType = "44" Or cPlanType = "47" Then
			'PBP_D_INN_DEDUCT_M_YN
			'PBP_D_INN_DEDUCT_M_CATS
			'PBP_D_INN_DEDUCT_NM_YN
			'PBP_D_INN_DEDUCT_NM_CATS

			'PBP_D_COMB_DEDUCT_INN__M_YN
			'PBP_D_COMB_DEDUCT_INN__M_CATS
			'PBP_D_COMB_DEDUCT_INN__NM_YN
			'PBP_D_COMB_DEDUCT_INN__NM_CATS

			'PBP_D_COMB_DEDUCT_OON__M_YN
			'PBP_D_COMB_DEDUCT_OON__M_CATS
			'PBP_D_COMB_DEDUCT_OON__NM_YN
			'PBP_D_COMB_DEDUCT_OON__NM_CATS

			ReturnValue = ValidateBD3("D", locvars, ErrorCollection)
			' The result is not acted on here; ValidateBD3 is handed locvars and ErrorCollection
			' directly.
			If ReturnValue <> "NO" Then
			End If

			'PBP_D_OON_DEDUCT_M_YN
			'PBP_D_OON_DEDUCT_M_CATS
			'PBP_D_OON_DEDUCT_NM_YN
			'PBP_D_OON_DEDUCT_NM_CATS

			'PBP_D_NON_DEDUCT_M_YN
			'PBP_D_NON_DEDUCT_M_CATS
			'PBP_D_NON_DEDUCT_NM_YN
			'PBP_D_NON_DEDUCT_NM_CATS

			'MRX_B_HI_YN
			ReturnValue = ValidateBD6("D", dualEligible, "INN")
			' ValidateBD6 is run twice with the MRX_B_HI_YN answer from pbpB15, once for "INN" and
			' once for "OON". Each non-"NO" return becomes its own error entry.
			If ReturnValue <> "NO" Then
				Fill_Warn_Array(locvars, vbNullString, ReturnValue, errormsgtype, ErrorCollection)
			End If

			' The out-of-network pass is independent of the in-network one, so both messages can
			' appear together.
			ReturnValue = ValidateBD6("D", dualEligible, "OON")
			If ReturnValue <> "NO" Then
				Fill_Warn_Array(locvars, vbNullString, ReturnValue, errormsgtype, ErrorCollection)
			End If

		End If

		' Plan types "48" and "49" use ValidateBD5 instead of the ValidateBD3 and ValidateBD6
		' pair.
		If cPlanType = "48" Or cPlanType = "49" Then
			'PBP_D_INN_DEDUCT_M_YN
			'PBP_D_INN_DEDUCT_M_CATS
			'PBP_D_INN_DEDUCT_NM_YN
			'PBP_D_INN_DEDUCT_NM_CATS

			'MRX_B_HI_YN
			ReturnValue = ValidateBD5("D", locvars, ErrorCollection)
			' As with ValidateBD3, the return value is ignored because the helper receives locvars
			' and ErrorCollection.
			If ReturnValue <> "NO" Then
			End If

		End If

		'------------------------------------------------------------------------
		Dim deductInnOonCatsList As New List(Of v()) From
			{
			New v() {v.PBP_D_INN_DEDUCT_M_YN, v.PBP_D_INN_DEDUCT_M_CATS, v.PBP_D_INN_DEDUCT_NM_YN, v.PBP_D_INN_DEDUCT_NM_CATS},
			New v() {v.PBP_D_COMB_DEDUCT_INN_M_YN, v.PBP_D_COMB_DEDUCT_INN_M_CATS, v.PBP_D_COMB_DEDUCT_INN_NM_YN, v.PBP_D_COMB_DEDUCT_INN_NM_CATS},
			New v() {v.PBP_D_COMB_DEDUCT_OON_M_YN, v.PBP_D_COMB_DEDUCT_OON_M_CATS, v.PBP_D_COMB_DEDUCT_OON_NM_YN, v.PBP_D_COMB_DEDUCT_OON_NM_CATS},
			New v() {v.PBP_D_OON_DEDUCT_M_YN, v.PBP_D_OON_DEDUCT_M_CATS, v.PBP_D_OON_DEDUCT_NM_YN, v.PBP_D_OON_DEDUCT_NM_CATS},
			New v() {v.PBP_D_NON_DEDUCT_M_YN, v.PBP_D_NON_DEDUCT_M_CATS, v.PBP_D_NON_DEDUCT_NM_YN, v.PBP_D_NON_DEDUCT_NM_CATS}}

		' Each row of four variables is ordered as mandatory Yes/No, mandatory categories,
		' non-mandatory Yes/No and non-mandatory categories. DeductPicklistsValidation evaluates
		' the five deductible groups from these rows.
		Dim deductList As New DeductPicklistsValidation(deductInnOonCatsList)
		' Every entry in DedLists is checked independently, so several groups can each add the
		' same message against their own problem variable.
		For Each listPair In deductList.DedLists
			If listPair.HasError Then
				' The message is attached to listPair.ProblemList rather than to a fixed variable,
				' so the highlighted field comes from the picklist validator.
				Fill_Warn_Array(locvars, listPair.ProblemList, "At least two categories must be selected.", errormsgtype, ErrorCollection)
			End If

		Next

		'System will validate that at least one In-Network option is selected in PBP_D_COMB_DEDUCT_BENS.
		If Trim(GetValidateValue("PBP_D_COMB_DEDUCT_BENS")) <> Nothing Then
			' PPO plans skip both positional checks on PBP_D_COMB_DEDUCT_BENS. The same checks on
			' PBP_D_COMB_MAX_ENR_OOPC_BENS further down have no such exemption.
			If isPPO(cPlanType) Then
				'PBP-6121 - This Validation should not be applicable for PPO plans.
			Else
				' The value is read as a positional string of flags: characters 2 and 3 are the
				' in-network options, characters 1 and 4 the out-of-network ones. For "1001",
				' positions 2 and 3 are both "0", so the in-network message fires while position 1
				' satisfies out-of-network. A string shorter than the position gives "" from Mid,
				' which never equals "0".
				If Mid(GetValidateValue("PBP_D_COMB_DEDUCT_BENS"), 2, 1) = "0" And Mid(GetValidateValue("PBP_D_COMB_DEDUCT_BENS"), 3, 1) = "0" Then
					Fill_Warn_Array(locvars, "PBP_D_COMB_DEDUCT_BENS", "At least one In-Network option must be selected.", errormsgtype, ErrorCollection)
				End If

				If Mid(GetValidateValue("PBP_D_COMB_DEDUCT_BENS"), 1, 1) = "0" And Mid(GetValidateValue("PBP_D_COMB_DEDUCT_BENS"), 4, 1) = "0" Then
					Fill_Warn_Array(locvars, "PBP_D_COMB_DEDUCT_BENS", "At least one Out-of-Network option must be selected.", errormsgtype, ErrorCollection)
				End If
			End If
		End If

		' The amount-ceiling and category checks for differential deductibles run only when
		' PBP_D_DIFF_DEDUCT_YN is "1". The tier checks further down run whenever the category list
		' is filled.
		If Trim(GetValidateValue("PBP_D_DIFF_DEDUCT_YN")) = "1" Then
			' Variable names are built from the v enum with ToString, so each element is a field
			' name that GetValidateValue can look up, not a value.
			Dim arrDeactutbleAmountList = New String() {v.PBP_D_DIFF_DEDUCT_1A_T1_AMT.ToString, v.PBP_D_DIFF_DEDUCT_1A_T2_AMT.ToString, v.PBP_D_DIFF_DEDUCT_1A_T3_AMT.ToString, v.PBP_D_DIFF_DEDUCT_1B_T1_AMT.ToString, v.PBP_D_DIFF_DEDUCT_1B_T2_AMT.ToString, v.PBP_D_DIFF_DEDUCT_1B_T3_AMT.ToString, v.PBP_D_DIFF_DEDUCT_2_T1_AMT.ToString, v.PBP_D_DIFF_DEDUCT_2_T2_AMT.ToString, v.PBP_D_DIFF_DEDUCT_2_T3_AMT.ToString, v.PBP_D_DIFF_DEDUCT_3_AMT.ToString, v.PBP_D_DIFF_DEDUCT_4C_AMT.ToString, v.PBP_D_DIFF_DEDUCT_5_AMT.ToString, v.PBP_D_DIFF_DEDUCT_6_AMT.ToString, v.PBP_D_DIFF_DEDUCT_7A_AMT.ToString, v.PBP_D_DIFF_DEDUCT_7B_AMT.ToString, v.PBP_D_DIFF_DEDUCT_7C_AMT.ToString, v.PBP_D_DIFF_DEDUCT_7D_AMT.ToString, v.PBP_D_DIFF_DEDUCT_7E_AMT.ToString, v.PBP_D_DIFF_DEDUCT_7F_AMT.ToString, v.PBP_D_DIFF_DEDUCT_7G_AMT.ToString, v.PBP_D_DIFF_DEDUCT_7H_AMT.ToString, v.PBP_D_DIFF_DEDUCT_7I_AMT.ToString, v.PBP_D_DIFF_DEDUCT_8A_AMT.ToString, v.PBP_D_DIFF_DEDUCT_8B_AMT.ToString, v.PBP_D_DIFF_DEDUCT_9A1_AMT.ToString, v.PBP_D_DIFF_DEDUCT_9A2_AMT.ToString, v.PBP_D_DIFF_DEDUCT_9B_AMT.ToString, v.PBP_D_DIFF_DEDUCT_9C_AMT.ToString, v.PBP_D_DIFF_DEDUCT_9D_AMT.ToString, v.PBP_D_DIFF_DEDUCT_10A1_AMT.ToString, v.PBP_D_DIFF_DEDUCT_10A2_AMT.ToString, v.PBP_D_DIFF_DEDUCT_10B_AMT.ToString, v.PBP_D_DIFF_DEDUCT_11A_AMT.ToString, v.PBP_D_DIFF_DEDUCT_11B_AMT.ToString, v.PBP_D_DIFF_DEDUCT_11C_AMT.ToString, v.PBP_D_DIFF_DEDUCT_12_AMT.ToString, v.PBP_D_DIFF_DEDUCT_13A_AMT.ToString, v.PBP_D_DIFF_DEDUCT_13B_AMT.ToString, v.PBP_D_DIFF_DEDUCT_13C_AMT.ToString, v.PBP_D_DIFF_DEDUCT_13D_AMT.ToString, v.PBP_D_DIFF_DEDUCT_13E_AMT.ToString, v.PBP_D_DIFF_DEDUCT_13F_AMT.ToString, v.PBP_D_DIFF_DEDUCT_13G_AMT.ToString, v.PBP_D_DIFF_DEDUCT_14B_AMT.ToString, v.PBP_D_DIFF_DEDUCT_14C_AMT.ToString, v.PBP_D_DIFF_DEDUCT_14D_AMT.ToString, v.PBP_D_DIFF_DEDUCT_14E1_AMT.ToString, v.PBP_D_DIFF_DEDUCT_14E2_AMT.ToString, v.PBP_D_DIFF_DEDUCT_14E3_AMT.ToString, v.PBP_D_DIFF_DEDUCT_14E4_AMT.ToString, v.PBP_D_DIFF_DEDUCT_14E5_AMT.ToString, v.PBP_D_DIFF_DEDUCT_15_AMT.ToString, v.PBP_D_DIFF_DEDUCT_16A_AMT.ToString, v.PBP_D_DIFF_DEDUCT_16B_AMT.ToString, v.PBP_D_DIFF_DEDUCT_17A_AMT.ToString, v.PBP_D_DIFF_DEDUCT_17B_AMT.ToString, v.PBP_D_DIFF_DEDUCT_18A_AMT.ToString, v.PBP_D_DIFF_DEDUCT_18B_AMT.ToString}

			' Diffdeductamt is used as a loop index despite its name. Annualdeductamt holds each
			' differential amount in turn, and Annualplandeductamt is the ceiling they are
			' compared against.
			Dim Diffdeductamt As Integer, Annualdeductamt As Double = 0, Annualplandeductamt As Double

			'Get Annual Plan Deductible Amount value
			If Trim(GetValidateValue(v.PBP_D_ANN_DEDUCT_AMT) & "") <> Nothing Then
				' An entered plan deductible always wins over the amount type. CDbl on a
				' non-numeric entry raises an error and control goes to ErrHandler.
				Annualplandeductamt = CDbl(Trim(GetValidateValue(v.PBP_D_ANN_DEDUCT_AMT)))
			Else
				' With no entered amount, type "1", "2" or "3" takes the ceiling from the Part A,
				' Part B or combined Medicare deductible value through Val. For example, type "2"
				' with a Part B value of "100" gives a ceiling of 100, and a differential amount
				' of 120 is flagged.
				If Trim(GetValidateValue(v.PBP_D_ANN_DEDUCT_AMT_TYPE) & "") = "1" Then
					Annualplandeductamt = Val(cMedicarePartA_Deductible)

				ElseIf Trim(GetValidateValue(v.PBP_D_ANN_DEDUCT_AMT_TYPE) & "") = "2" Then
					Annualplandeductamt = Val(cMedicarePartB_Deductible)

				ElseIf Trim(GetValidateValue(v.PBP_D_ANN_DEDUCT_AMT_TYPE) & "") = "3" Then
					Annualplandeductamt = Val(cMedicarePartAB_Deductible)

				Else
					' Any other type leaves a ceiling of 0, so every positive differential amount
					' is reported.
					Annualplandeductamt = 0
				End If
			End If

			'Loop through Differntial Deductible values and compare it with AnnualPlan DeductibleValue
			For Diffdeductamt = 0 To UBound(arrDeactutbleAmountList)
				' Blank differential amounts are skipped, so only fields that were filled in are
				' compared.
				If Trim(GetValidateValue(arrDeactutbleAmountList(Diffdeductamt)) & "") <> Nothing Then
					' The trimmed text is converted to Double on assignment. Each amount is
					' compared on its own, not summed.
					Annualdeductamt = Trim(GetValidateValue(arrDeactutbleAmountList(Diffdeductamt)))
					' Equal to the ceiling passes; only a strictly greater amount is reported,
					' once per offending field.
					If Annualdeductamt > Annualplandeductamt Then
						Fill_Warn_Array(locvars, arrDeactutbleAmountList(Diffdeductamt), "The Differential Deductible Amounts cannot be greater than the Annual Plan Deductible Amount.", errormsgtype, ErrorCollection)
					End If
				End If
			Next

			' "If D1 is indicated as Yes and D1 categories do not include A1a or A1b for Mandatory or Non-Mandatory categories (i.e. a category is applying to D1 without covering drugs on Part D ), then  If D3 is indicated as Yes, Differential Deductible category cannot include any other category (1a-20) unless 3-1, 3-2, or 3-3 apply. If 3-4 applies then a 3 is allowed as a category since in RPPO they allow a higher deductible in order to meet actuarial value. The differential deductible in D3 means higher members pay at the pharmacy POS. When a member purchases drugs with a differential deductible the member pays an amount up to the total difference of the deductible between deduct 1 and 2 (this is usually the same as the overall total for the point of service charge.) Deduct 1 does not have drugs in it but it will allow an A1 category to be selected in D3 as this cannot apply to 8a (drugs are covered in 8a point of service charges.)" - A1_disallows_other_categories

			'"If D1 categories do not include A1a or A1b for Mandatory or Non-Mandatory categories (i.e. a category is applying to D1 without covering drugs on Part D ), then If D3 is indicated as Yes, A1a or A1b can be selected and no other category can be combined in D3. For example, category 7b cannot be combined in D3 with A1a for Mandatory." - A1_disallows_other_categories
			Dim mcatstring As String
			Dim nmcatstring As String
			mcatstring = Nothing
			nmcatstring = Nothing
			' Builds the set of in-network deductible categories from Base 1 (mandatory) and Base
			' 2 (non-mandatory). The differential categories are then tested against this set.
			mcatstring = Trim(GetValidateValue(v.PBP_D_ANN_DEDUCT_INN_MC_CATS) & "")
			' A blank mandatory list with its Yes/No answered "1" means every category applies. In
			' that case the full list is taken from the inference dictionary entry for the
			' mandatory categories variable.
			If mcatstring = Nothing Then
				If Trim(GetValidateValue(v.PBP_D_ANN_DEDUCT_INN_MC_YN) & "") = "1" Then
					mcatstring = Inference.GetDictionaryValue(eVar(v.PBP_D_ANN_DEDUCT_INN_MC_CATS), "fieldvalue")
				Else
					' With no categories and no Yes answer, a lone ";" keeps the later
					' concatenation well-formed, without adding any category code.
					mcatstring = ";"
				End If
			End If
			nmcatstring = Trim(GetValidateValue(v.PBP_D_ANN_DEDUCT_INN_NMC_CATS) & "")
			If nmcatstring = Nothing Then
				If Trim(GetValidateValue(v.PBP_D_ANN_DEDUCT_INN_NMC_YN) & "") = "1" Then
					' The non-mandatory "all categories" case uses this fixed semicolon-terminated
					' list of codes instead of a dictionary lookup.
					nmcatstring = "1a;1b;2;3-1;3-2;3-3;3-4;4c;7b;7f;9d;10b;13a;13b;13c;13d;13e;13f;13g;14b;14c;15;16a;16b;17a;17b;18a;18b;20;"
				Else
					nmcatstring = ";"
				End If
			End If
			' A leading ";" is added so every code in the combined string sits between two
			' semicolons. For example, "1a;7b;" plus ";" becomes ";1a;7b;;", in which ";7b;" can
			' be matched exactly.
			If mcatstring <> Nothing Or nmcatstring <> Nothing Then
				mcatstring = ";" & mcatstring & nmcatstring
			End If

			Dim dictDeduct As Generic.Dictionary(Of String, String)
			' Dictionary of differential deductible category descriptions. Its values are searched
			' for the text "B" & code & ":" to find the description shown in the message.
			dictDeduct = Load_Services_SubCat("PBP_D_DIFF_DEDUCT_CATS", True)
			Dim DiffDeductCats As String
			Dim CatName As String
			DiffDeductCats = Nothing
			CatName = Nothing

			DiffDeductCats = Trim(GetValidateValue("PBP_D_DIFF_DEDUCT_CATS"))
			If DiffDeductCats <> Nothing Then
				' The entered list is semicolon-terminated, so Split leaves an empty last element.
				' For "1a;7b;" the pieces are "1a", "7b" and "".
				Dim arDeduct() As String = Split(DiffDeductCats, ";")
				' Stopping at UBound - 1 skips the empty piece after the final semicolon.
				For Diffdeductamt = 0 To UBound(arDeduct) - 1
					' Wrapping both sides in semicolons makes the match exact, so "1a" does not
					' match inside "11a". Only categories missing from both Base lists go on to
					' the exception checks.
					If InStr(";" & mcatstring, ";" & arDeduct(Diffdeductamt) & ";") = 0 Then

						' The whole-category code "3" is accepted when any sub-category 3-1 to 3-4
						' is in the Base lists.
						If (mcatstring).Contains(";3-1;") Or (mcatstring).Contains(";3-2;") Or (mcatstring).Contains(";3-3;") Or (mcatstring).Contains(";3-4;") Then
							If InStr((";" & arDeduct(Diffdeductamt) & ";"), ";3;") > 0 Then
								Continue For
							End If
						End If

						' The code "8a" is likewise accepted when 8a1 or 8a2 was chosen for the
						' Base deductible.
						If (mcatstring).Contains(";8a1;") Or (mcatstring).Contains(";8a2;") Then
							If InStr((";" & arDeduct(Diffdeductamt) & ";"), ";8a;") > 0 Then
								Continue For
							End If
						End If

						' The code "8b" is accepted when any of 8b1, 8b2 or 8b3 was chosen.
						If (mcatstring).Contains(";8b1;") Or (mcatstring).Contains(";8b2;") Or (mcatstring).Contains(";8b3;") Then
							If InStr((";" & arDeduct(Diffdeductamt) & ";"), ";8b;") > 0 Then
								Continue For
							End If
						End If

						' Only the first description containing "B<code>:" is taken; Exit For
						' stops the search. A category with no matching description adds nothing
						' to the message.
						For Each key As String In dictDeduct.Keys
							' The key names are not compared; the match is on the description text
							' itself, so the dictionary values must carry the B-prefixed code
							' followed by a colon.
							If InStr(dictDeduct.Item(key), "B" & arDeduct(Diffdeductamt) & ":") > 0 Then
								If CatName <> Nothing Then
									CatName = CatName & vbNewLine
								End If
								CatName = CatName & dictDeduct.Item(key)
								Exit For
							End If
						Next

					End If

				Next
			End If
			' All offending categories are reported together in one message, one description per
			' line, instead of one entry per category.
			If CatName <> Nothing Then
				Fill_Warn_Array(locvars, "PBP_D_DIFF_DEDUCT_CATS", "The following categories cannot be selected for the Differential Deductible since the categories are not selected for the In-Network Deductible on Base 1 or Base 2:" & vbNewLine & CatName, errormsgtype, ErrorCollection)
			End If
		End If


		'Differntial Deductible In Network mitigation validations
		If GetValidateValue(v.PBP_D_DIFF_DEDUCT_CATS) & "" <> Nothing Then
			' The tier amount checks run only when 1a or 1b is in the differential category list,
			' and they are not gated by PBP_D_DIFF_DEDUCT_YN.
			If InStr(";" & GetValidateValue("PBP_D_DIFF_DEDUCT_CATS") & "", ";1a;") > 0 Or InStr(";" & GetValidateValue("PBP_D_DIFF_DEDUCT_CATS") & "", ";1b;") > 0 Then
				Dim Deduct1atier As Boolean = False
				Dim Deduct1btier As Boolean = False
				' InStr returns a position, so any non-zero result converts to True when it is
				' stored in the Boolean.
				Deduct1atier = (InStr(";" & GetValidateValue(v.PBP_D_DIFF_DEDUCT_CATS) & "", ";1a;"))
				Deduct1btier = (InStr(";" & GetValidateValue(v.PBP_D_DIFF_DEDUCT_CATS) & "", ";1b;"))
				Dim sql1 As String = Nothing
				Dim cds1 As DataSet = Nothing

				' The tier counts come from the stored B1 tables joined on QID and keyed by
				' locqid. Nothing is checked when the join returns no row.
				sql1 = "Select PBP_B1A_COST_VARY_TIER_NUM, PBP_B1B_COST_VARY_TIER_NUM from pbpb1 a, pbpb1_2 b where a.qid = b.qid And a.qid = '" & Replace(locqid, "'", "''") & "'"
				cds1 = Transaction.OpenRecordset(sql1, PBPDataConn)

				If cds1.Tables("BASE").Rows.Count > 0 Then
					' A blank tier count is treated as one tier, so tier 1 must always be funded
					' when its category is selected.
					If Trim(cds1.Tables("base").Rows(0).Item("PBP_B1A_COST_VARY_TIER_NUM").ToString & "") = Nothing Then
						Deduct1atierbased = "1"
					Else
						Deduct1atierbased = Trim(cds1.Tables("base").Rows(0).Item("PBP_B1A_COST_VARY_TIER_NUM").ToString & "")
					End If

					If Trim(cds1.Tables("base").Rows(0).Item("PBP_B1B_COST_VARY_TIER_NUM").ToString & "") = Nothing Then
						Deduct1btierbased = "1"
					Else
						Deduct1btierbased = Trim(cds1.Tables("base").Rows(0).Item("PBP_B1B_COST_VARY_TIER_NUM").ToString & "")
					End If

					If Deduct1atier = "1" Then
						' For each tier n, an amount is required above $0 when the plan has at
						' least n tiers, and must be $0 when it has fewer. With a tier count of
						' "2", T1 and T2 must be positive, and a positive T3 gets the "3 tiers"
						' message.
						If Val(Deduct1atierbased) >= 1 And Val(GetValidateValue("PBP_D_DIFF_DEDUCT_1A_T1_AMT")) <= 0 Then
							Fill_Warn_Array(locvars, "PBP_D_DIFF_DEDUCT_1A_T1_AMT", "Must be greater than $0.", errormsgtype, ErrorCollection)
						End If
						' Val turns a blank amount into 0, so an empty tier 2 field counts as "not
						' greater than $0".
						If Val(Deduct1atierbased) >= 2 And Val(GetValidateValue("PBP_D_DIFF_DEDUCT_1A_T2_AMT")) <= 0 Then
							Fill_Warn_Array(locvars, "PBP_D_DIFF_DEDUCT_1A_T2_AMT", "Must be greater than $0.", errormsgtype, ErrorCollection)
						ElseIf Val(Deduct1atierbased) < 2 And Val(GetValidateValue("PBP_D_DIFF_DEDUCT_1A_T2_AMT")) > 0 Then
							Fill_Warn_Array(locvars, "PBP_D_DIFF_DEDUCT_1A_T2_AMT", "Must be $0 if a plan's cost sharing in Section B1A does not include 2 or more tiers.", errormsgtype, ErrorCollection)
						End If
						' Tier 3 follows the same pattern, with the cut-off at three tiers.
						If Val(Deduct1atierbased) >= 3 And Val(GetValidateValue("PBP_D_DIFF_DEDUCT_1A_T3_AMT")) <= 0 Then
							Fill_Warn_Array(locvars, "PBP_D_DIFF_DEDUCT_1A_T3_AMT", "Must be greater than $0.", errormsgtype, ErrorCollection)
						ElseIf Val(Deduct1atierbased) < 3 And Val(GetValidateValue("PBP_D_DIFF_DEDUCT_1A_T3_AMT")) > 0 Then
							Fill_Warn_Array(locvars, "PBP_D_DIFF_DEDUCT_1A_T3_AMT", "Must be $0 if a plan's cost sharing in Section B1A does not include 3 tiers.", errormsgtype, ErrorCollection)
						End If
					End If

					If Deduct1btier = "1" Then
						' The 1b tier amounts follow the same rules as 1a, using the B1B tier
						' count.
						If Val(Deduct1btierbased) >= 1 And Val(GetValidateValue("PBP_D_DIFF_DEDUCT_1B_T1_AMT")) <= 0 Then
							Fill_Warn_Array(locvars, "PBP_D_DIFF_DEDUCT_1B_T1_AMT", "Must be greater than $0.", errormsgtype, ErrorCollection)
						End If
						If Val(Deduct1btierbased) >= 2 And Val(GetValidateValue("PBP_D_DIFF_DEDUCT_1B_T2_AMT")) <= 0 Then
							Fill_Warn_Array(locvars, "PBP_D_DIFF_DEDUCT_1B_T2_AMT", "Must be greater than $0.", errormsgtype, ErrorCollection)
						ElseIf Val(Deduct1btierbased) < 2 And Val(GetValidateValue("PBP_D_DIFF_DEDUCT_1B_T2_AMT")) > 0 Then
							Fill_Warn_Array(locvars, "PBP_D_DIFF_DEDUCT_1B_T2_AMT", "Must be $0 if a plan's cost sharing in Section B1B does not include 2 or more tiers.", errormsgtype, ErrorCollection)
						End If
						If Val(Deduct1btierbased) >= 3 And Val(GetValidateValue("PBP_D_DIFF_DEDUCT_1B_T3_AMT")) <= 0 Then
							Fill_Warn_Array(locvars, "PBP_D_DIFF_DEDUCT_1B_T3_AMT", "Must be greater than $0.", errormsgtype, ErrorCollection)
						ElseIf Val(Deduct1btierbased) < 3 And Val(GetValidateValue("PBP_D_DIFF_DEDUCT_1B_T3_AMT")) > 0 Then
							Fill_Warn_Array(locvars, "PBP_D_DIFF_DEDUCT_1B_T3_AMT", "Must be $0 if a plan's cost sharing in Section B1B does not include 3 tiers.", errormsgtype, ErrorCollection)
						End If
					End If

					cds1 = Nothing
				End If

			End If
		End If

		' Checks each non-Medicare-covered deductible category against the Section B benefit
		' descriptions. A category is rejected when none of its listed benefit fields in
		' OSB_Collection equals "2".
		If Trim(GetValidateValue("PBP_D_NMC_DEDUCT_CATS")) <> Nothing Then
			Dim checkcat As String = Nothing
			Dim checkcatval As String = Nothing
			Dim isbenchecked As Boolean = False
			'PBP-6091 - Category descriptions used in the error message
			Dim dictDeduct As Generic.Dictionary(Of String, String)
			dictDeduct = Load_Services_SubCat("PBP_D_NMC_DEDUCT_CATS", True)
			Dim mand_benefit_message As String = Nothing
			Dim snpflag As Boolean = False
			' This SNP test reads the screen value rather than the stored row used for isSNP. It
			' only affects category 13g in the condition below.
			If Trim(GetValidateValue("PBP_A_SPECIAL_NEED_PLAN_TYPE") & "") = "3" Then
				snpflag = True
			End If
			' Trimmed so a value of only spaces skips the loop.
			checkcatval = Trim(GetValidateValue("PBP_D_NMC_DEDUCT_CATS") & "")
			If checkcatval <> Nothing Then
				'PBP-4883 - Message for the D-NMC category validation
				mand_benefit_message = " category cannot be selected unless at least one Mandatory Benefit is offered in "
				' The list is semicolon-terminated; the loop bound below skips the empty last
				' element.
				Dim ndAR() As String = Split(checkcatval, ";")
				' Uses the outer counter i, which the non-Medicare loop later reuses from 1.
				For i = 0 To UBound(ndAR) - 1
					checkcat = ndAR(i)
					isbenchecked = False
					' Each category code maps to a fixed set of OSB_Collection fields, and the
					' category fails only when none of them holds "2". For example, "7b" fails
					' when neither the RC nor the OTHER field for B7B is "2". Category 13g fails
					' only for SNP plans, and codes not listed here never fail.
					If (checkcat = "1a" And (Not DataEntryOSBObject.OSB_Collection("PBP_B1A_BENDESC_AMO_UP").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B1A_BENDESC_AMO_AD").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B1A_BENDESC_AMO_NMCS").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B1A_BENDESC_AMO_IACT_BONLY").value & "" = "2")) _
						  Or (checkcat = "1b" And (Not DataEntryOSBObject.OSB_Collection("PBP_B1B_BENDESC_AMO_AD").value & "" = "2") And
												(Not DataEntryOSBObject.OSB_Collection("PBP_B1B_BENDESC_AMO_NMCS").value & "" = "2") And
												(Not DataEntryOSBObject.OSB_Collection("PBP_B1B_BENDESC_AMO_BONLY").value & "" = "2")) _
						  Or (checkcat = "2" And (Not DataEntryOSBObject.OSB_Collection("PBP_B2_BENDESC_AMO_NMCS").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B2_BENDESC_AMO_AD").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B2_BENDESC_AMO_BONLY").value & "" = "2")) _
						  Or (checkcat = "3" And ((Not DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_CRS").value & "" = "2") And
												(Not DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_ICRS").value & "" = "2") And
												(Not DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_PRS").value & "" = "2") And
												(Not DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_SETPAD").value & "" = "2"))) _
						  Or (checkcat = "4c" And ((Not DataEntryOSBObject.OSB_Collection("PBP_B4C_BENDESC_AMO_WEC").value & "" = "2") And
												 (Not DataEntryOSBObject.OSB_Collection("PBP_B4C_BENDESC_AMO_WUC").value & "" = "2") And
												 (Not DataEntryOSBObject.OSB_Collection("PBP_B4C_BENDESC_AMO_WET").value & "" = "2"))) _
						  Or (checkcat = "7b" And ((Not DataEntryOSBObject.OSB_Collection("PBP_B7B_BENDESC_AMO_RC").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B7B_BENDESC_AMO_OTHER").value & "" = "2"))) _
						 Or (checkcat = "7f" And Not (DataEntryOSBObject.OSB_Collection("PBP_B7F_BENDESC_AMO_RF").value & "" = "2")) _
						 Or (checkcat = "9d" And Not (DataEntryOSBObject.OSB_Collection("PBP_B9D_BENDESC_AMO").value & "" = "2")) _
						 Or (checkcat = "10b" And ((Not DataEntryOSBObject.OSB_Collection("PBP_B10B_BENDESC_AMO_PAL").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B10B_BENDESC_AMO_AL").value & "" = "2"))) _
						 Or (checkcat = "13a" And Not (DataEntryOSBObject.OSB_Collection("PBP_B13A_BENDESC_AMO").value & "" = "2")) _
						Or (checkcat = "13b" And Not (DataEntryOSBObject.OSB_Collection("PBP_B13B_BENDESC_AMO").value & "" = "2")) _
						Or (checkcat = "13c" And Not (DataEntryOSBObject.OSB_Collection("PBP_B13C_BENDESC_AMO").value & "" = "2")) _
						Or (checkcat = "13d" And Not (DataEntryOSBObject.OSB_Collection("PBP_B13D_BENDESC_AMO").value & "" = "2")) _
						Or (checkcat = "13e" And Not (DataEntryOSBObject.OSB_Collection("PBP_B13E_BENDESC_AMO").value & "" = "2")) _
						Or (checkcat = "13f" And Not (DataEntryOSBObject.OSB_Collection("PBP_B13F_BENDESC_AMO").value & "" = "2")) _
						Or (checkcat = "13g" And (Not DataEntryOSBObject.OSB_Collection("PBP_B13G_BENDESC_AMO").value & "" = "2") And snpflag) _
						Or (checkcat = "14b" And Not (DataEntryOSBObject.OSB_Collection("PBP_B14B_BENDESC_RPE_AMO").value & "" = "2")) _
						Or (checkcat = "14c" And ((Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_HEC").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_NTB").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_SC").value & "" = "2") _
						And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_MHC").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_EDM").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_TM").value & "" = "2") _
						And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_RAT").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_BSD").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_CS").value & "" = "2") _
						And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_ISA").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_PRS").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_MNT").value & "" = "2") _
						And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_IMR").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_RP").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_WIG").value & "" = "2") _
						And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_WM").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_AT").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_THP_MSG").value & "" = "2") _
						And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_ADCS").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_HBPC").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_IHSS").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_SCE").value & "" = "2"))) _
						Or (checkcat = "16a" And ((Not DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_PC").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_FT").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_DX").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_OE").value & "" = "2"))) _
						Or (checkcat = "16b" And ((Not DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_ES").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_DS").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_RS").value & "" = "2") And
											 (Not DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_END").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_PERI").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_EXT").value & "" = "2") _
											 And (Not DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_POO").value & "" = "2"))) _
						Or (checkcat = "17a" And ((Not DataEntryOSBObject.OSB_Collection("PBP_B17A_BENDESC_AMO_REX").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B17A_BENDESC_AMO_OTHER").value & "" = "2"))) _
						Or (checkcat = "17b" And ((Not DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_CL").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGI").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGS").value & "" = "2") And
											 (Not DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGF").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_UPG").value & "" = "2"))) _
						Or (checkcat = "18a" And ((Not DataEntryOSBObject.OSB_Collection("PBP_B18A_BENDESC_AMO_RHT").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B18A_BENDESC_AMO_FHA").value & "" = "2"))) _
						Or (checkcat = "18b" And ((Not DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_IE").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_OE").value & "" = "2") And
												 (Not DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_OTE").value & "" = "2") And (Not DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_AT").value & "" = "2"))) Then
						' True here means the selected category has no offered benefit behind it,
						' which is the case that is reported.
						isbenchecked = True
					End If
					If isbenchecked Then
						'Deduct_categories value from Dictionary dictDeduct
						mand_benefit_message = Trim(Mid(Trim(dictDeduct(checkcat)), InStr(Trim(dictDeduct(checkcat)), ":") + 1, Len(Trim(dictDeduct(checkcat))) - InStr(Trim(dictDeduct(checkcat)), ":")) & mand_benefit_message & "B" & UCase(checkcat))
						Fill_Warn_Array(locvars, "PBP_D_NMC_DEDUCT_CATS", mand_benefit_message, errormsgtype, ErrorCollection)
						' The suffix is restored because the line above overwrote the variable
						' with the full message.
						mand_benefit_message = " category cannot be selected unless at least one Mandatory Benefit is offered in "
					End If
				Next
			End If
		End If

		'Non medicare rics and combo benefit validations
		ValidateNonMedicareSelectedMandtory_Or_Optional("PBP_D_RICS_NMC_CATS_1", locqid, locvars, ErrorCollection)
		' Each RICS and combo category variable is checked separately against the same plan, so
		' messages are attached to the variable that holds the category.
		ValidateNonMedicareSelectedMandtory_Or_Optional("PBP_D_RICS_NMC_CATS_2", locqid, locvars, ErrorCollection)
		ValidateNonMedicareSelectedMandtory_Or_Optional("PBP_D_RICS_NMC_CATS_3", locqid, locvars, ErrorCollection)
		' The combo lists get the same per-variable check as the RICS lists.
		ValidateNonMedicareSelectedMandtory_Or_Optional("PBP_D_COMBO_NMC_CATS_1", locqid, locvars, ErrorCollection)
		ValidateNonMedicareSelectedMandtory_Or_Optional("PBP_D_COMBO_NMC_CATS_2", locqid, locvars, ErrorCollection)
		ValidateNonMedicareSelectedMandtory_Or_Optional("PBP_D_COMBO_NMC_CATS_3", locqid, locvars, ErrorCollection)

		' Runs after the six per-variable checks and looks at the combined groups as a whole.
		ValidateNonMedicareCombinedGroups(locqid, locvars, ErrorCollection)

		Dim p1 As Boolean = False
		' Looks up whether B4a or B4b cost sharing counts toward a plan-level deductible for the
		' QID in de_public. The Using block disposes the DataSet.
		Using ds As DataSet = Transaction.OpenRecordset("SELECT PBP_B4A_DEDUCT_YN, PBP_B4B_DEDUCT_YN FROM PBPB4 WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "'", PBPDataConn)
			Dim dt As DataTable = ds.Tables(0)
			If dt.Rows.Count > 0 Then
				' Every selected column is scanned, so a "1" in either deductible answer sets p1.
				For Each col As DataColumn In dt.Columns
					' Val converts the stored value to a number before comparing it with "1"; a
					' blank column gives 0 and leaves p1 False.
					If Val(dt.Rows(0)(col.ColumnName) & "") = "1" Then
						p1 = True
					End If
				Next
			End If
			dt = Nothing
		End Using
		' When B4a or B4b counts toward a deductible, some deductible with a positive amount is
		' required. Which deductible is required depends on PPO status and the network flag.
		If p1 = True Then
			' PPO plans are tested on the plan-level deductible: answered No, or amount type "4"
			' with an amount of $0 or less.
			If isPPO(de_public.plan_type) Then
				If GetValidateValue("PBP_D_ANN_DEDUCT_YN") = "2" Or (GetValidateValue("PBP_D_ANN_DEDUCT_AMT_TYPE") = "4" AndAlso Val(GetValidateValue("PBP_D_ANN_DEDUCT_AMT")) <= 0) Then
					Fill_Warn_Array(locvars, "PBP_D_ANN_DEDUCT_AMT", "If Emergency/Post-Stabilization Services (B4a) or Urgently Needed Services (B4b) cost sharing is indicated as counting towards a plan-level deductible, an amount greater than $0 must be offered for the LPPO/RPPO Deductible.", errormsgtype, ErrorCollection)
				End If
			Else
				' Network flag "2" is tested on the non-network deductible only.
				If cNetworkFlag = "2" Then
					If GetValidateValue("PBP_D_NON_DEDUCT_YN") = "2" Or (GetValidateValue("PBP_D_NON_DEDUCT_PARTB_YN") = "2" AndAlso Val(GetValidateValue("PBP_D_NON_DEDUCT_AMT")) <= 0) Then
						Fill_Warn_Array(locvars, "PBP_D_NON_DEDUCT_AMT", "If Emergency/Post-Stabilization Services (B4a) or Urgently Needed Services (B4b) cost sharing is indicated as counting towards a plan-level deductible, an amount greater than $0 must be offered for the Non-Network Deductible.", errormsgtype, ErrorCollection)
					End If
				ElseIf cNetworkFlag = "" Then
					' A blank network flag is tested on the in-network deductible only.
					If GetValidateValue("PBP_D_INN_DEDUCT_YN") = "2" Or (GetValidateValue("PBP_D_INN_DEDUCT_PARTB_YN") = "2" AndAlso Val(GetValidateValue("PBP_D_INN_DEDUCT_AMT")) <= 0) Then
						Fill_Warn_Array(locvars, "PBP_D_INN_DEDUCT_AMT", "If Emergency/Post-Stabilization Services (B4a) or Urgently Needed Services (B4b) cost sharing is indicated as counting towards a plan-level deductible, an amount greater than $0 must be offered for the In-Network Deductible.", errormsgtype, ErrorCollection)
					End If
				Else
					' For any other network flag the message appears only when both the in-network
					' and the combined deductibles fail, so either one with a positive amount is
					' enough.
					If (GetValidateValue("PBP_D_INN_DEDUCT_YN") = "2" Or (GetValidateValue("PBP_D_INN_DEDUCT_PARTB_YN") = "2" AndAlso Val(GetValidateValue("PBP_D_INN_DEDUCT_AMT")) <= 0)) And (GetValidateValue("PBP_D_COMB_DEDUCT_YN") = "2" Or (GetValidateValue("PBP_D_COMB_DEDUCT_PARTB_YN") = "2" AndAlso Val(GetValidateValue("PBP_D_COMB_DEDUCT_AMT")) <= 0)) Then
						Fill_Warn_Array(locvars, "PBP_D_INN_DEDUCT_AMT", "If Emergency/Post-Stabilization Services (B4a) or Urgently Needed Services (B4b) cost sharing is indicated as counting towards a plan-level deductible, an amount greater than $0 must be offered for the In-Network and/or the Combined Deductible.", errormsgtype, ErrorCollection)
					End If
				End If
			End If
		End If

		'PBP-6140 - D-Explanation Document
		'Validate D2 other, explain must have corresponding narrative in D-notes
		If (Trim(GetValidateValue("PBP_D_MAX_PLAN_PERIOD")) = "6" And Trim(GetValidateValue("PBP_D_NOTES")) = Nothing And Trim(GetValidateValue("PBP_D_NOTES2")) = Nothing) Then
			' Max plan period "6" requires text in at least one of the two notes fields.
			Fill_Warn_Array(locvars, "PBP_D_MAX_PLAN_PERIOD", "'Other, Describe' option was selected but nothing has been entered into the Notes fields.", errormsgtype, ErrorCollection)
		End If

		'PBP_D_MPLUSC_PREMIUM round to nearest 10 cent
		If Trim(GetValidateValue("PBP_D_MPLUSC_PREMIUM")) <> Nothing Then
			' The premium is scaled to cents and must be a multiple of 10. For 35.25, 3525 Mod 10
			' is 5 and the entry is flagged; 35.20 gives 3520 and passes. CInt rounds to a whole
			' number first, so binary fractions such as 3520.0000001 still pass.
			If CInt(CDbl(GetValidateValue("PBP_D_MPLUSC_PREMIUM")) * 100) Mod 10 <> 0 Then
				Fill_Warn_Array(locvars, "PBP_D_MPLUSC_PREMIUM", "Value must be rounded to nearest .10 cents.", errormsgtype, ErrorCollection)
			End If
		End If
		'PBP_D_MPLUSC_BONLY_PREMIUM round to nearest 10 cent
		If Trim(GetValidateValue("PBP_D_MPLUSC_BONLY_PREMIUM")) <> Nothing Then
			' The B-only premium uses the same tenths rule as the premium above.
			If CInt(CDbl(GetValidateValue("PBP_D_MPLUSC_BONLY_PREMIUM")) * 100) Mod 10 <> 0 Then
				Fill_Warn_Array(locvars, "PBP_D_MPLUSC_BONLY_PREMIUM", "Value must be rounded to nearest .10 cents.", errormsgtype, ErrorCollection)
			End If
		End If

		'Validate PBP_D_MCO_PAY_REDUCT_AMT, if PBP_D_MCO_PAY_REDUCT_YN is checked
		If Trim(GetValidateValue("PBP_D_MCO_PAY_REDUCT_YN")) = "1" And Trim(GetValidateValue("PBP_D_MCO_PAY_REDUCT_AMT")) <> Nothing And IsNumeric(Trim(GetValidateValue("PBP_D_MCO_PAY_REDUCT_AMT"))) = False Then
			' This check and the next one cover exclusive cases of the same answered field:
			' non-numeric text gets "Invalid Entry", and numeric text goes on to the Part B
			' premium comparison.
			Fill_Warn_Array(locvars, "PBP_D_MCO_PAY_REDUCT_AMT", "Invalid Entry.", errormsgtype, ErrorCollection)
		End If
		' Only positive numeric amounts are compared; zero or negative amounts produce no message
		' here.
		If Trim(GetValidateValue("PBP_D_MCO_PAY_REDUCT_YN")) = "1" And Trim(GetValidateValue("PBP_D_MCO_PAY_REDUCT_AMT")) <> Nothing And IsNumeric(Trim(GetValidateValue("PBP_D_MCO_PAY_REDUCT_AMT"))) = True Then
			If Val(Trim(GetValidateValue("PBP_D_MCO_PAY_REDUCT_AMT"))) > 0 Then
				Dim MedicareBPremium As String
				' An empty result from GetMedicareBPremium skips the comparison entirely.
				MedicareBPremium = GetMedicareBPremium()
				If MedicareBPremium <> Nothing Then
					' CDbl converts the premium text; an amount equal to it passes, and only a
					' larger one is reported, with the premium quoted in the message.
					If Val(Trim(GetValidateValue("PBP_D_MCO_PAY_REDUCT_AMT"))) > CDbl(MedicareBPremium) Then
						Fill_Warn_Array(locvars, "PBP_D_MCO_PAY_REDUCT_AMT", "Amount cannot be greater than the estimated Part B Premium Amount of $" & MedicareBPremium & ".", errormsgtype, ErrorCollection)
					End If
				End If
			End If
		End If

		'PBP_D_MSA_ANNUAL_AMT
		If cPlanType = "07" Or cPlanType = "41" Then
			' For plan types "07" and "41" only the numeric form of the MSA amount is checked, not
			' its size.
			If Trim(GetValidateValue("PBP_D_MSA_ANNUAL_AMT")) <> Nothing And IsNumeric(Trim(GetValidateValue("PBP_D_MSA_ANNUAL_AMT"))) = False Then
				Fill_Warn_Array(locvars, "PBP_D_MSA_ANNUAL_AMT", "Invalid Entry.", errormsgtype, ErrorCollection)
			End If
		End If

		' Same positional reading as the combined deductible check: characters 2 and 3 for
		' in-network, 1 and 4 for out-of-network.
		If Trim(GetValidateValue("PBP_D_COMB_MAX_ENR_OOPC_BENS")) <> Nothing Then
			' For example, "0110" satisfies in-network through positions 2 and 3, but positions 1
			' and 4 are "0", so the out-of-network message fires.
			If Mid(GetValidateValue("PBP_D_COMB_MAX_ENR_OOPC_BENS"), 2, 1) = "0" And Mid(GetValidateValue("PBP_D_COMB_MAX_ENR_OOPC_BENS"), 3, 1) = "0" Then
				Fill_Warn_Array(locvars, "PBP_D_COMB_MAX_ENR_OOPC_BENS", "At least one In-Network option must be selected.", errormsgtype, ErrorCollection)
			End If

			' This check is not skipped for PPO plans.
			If Mid(GetValidateValue("PBP_D_COMB_MAX_ENR_OOPC_BENS"), 1, 1) = "0" And Mid(GetValidateValue("PBP_D_COMB_MAX_ENR_OOPC_BENS"), 4, 1) = "0" Then
				Fill_Warn_Array(locvars, "PBP_D_COMB_MAX_ENR_OOPC_BENS", "At least one Out-of-Network option must be selected.", errormsgtype, ErrorCollection)
			End If

		End If

		' For plan type "31" the two exclusion lists are compared as whole trimmed strings.
		' "1a;2;" and "2;1a;" therefore count as different.
		If cPlanType = "31" Then
			' The message is attached to the out-of-network field, whichever side differs.
			If Trim(GetValidateValue("PBP_D_COMB_MAX_ENR_INN_NMCATEX") & "") <> Trim(GetValidateValue("PBP_D_COMB_MAX_ENR_OON_NMCATEX") & "") Then
				Fill_Warn_Array(locvars, "PBP_D_COMB_MAX_ENR_OON_NMCATEX", "Both the In-Network and Out-of-Network Non-Medicare-covered category selections must be the same.", errormsgtype, ErrorCollection)
			End If
		End If

		'PBP_D_COMB_MAX_ENR_AMT_YN applies for Health but MA RPPO
		If Trim(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT_YN")) = "1" And Trim(GetValidateValue("PBP_A_PLAN_TYPE")) = "31" Then
			'## OOPC BENS ## - Both the In-Network and Out-of-Network Medicare-covered cost sharing categories must have data for Section D4b (if PBP_D_COMB_MAX_ENR_AMT_YN = 1 for RPPO plans)
			If Mid(GetValidateValue("PBP_D_COMB_MAX_ENR_OOPC_BENS"), 2, 1) = "1" And Mid(GetValidateValue("PBP_D_COMB_MAX_ENR_OOPC_BENS"), 4, 1) = "1" Then
			Else
				' Plan type "31" with a combined maximum requires characters 2 and 4 of
				' PBP_D_COMB_MAX_ENR_OOPC_BENS to be "1". Any other combination, including a short
				' or blank string, is reported.
				Fill_Warn_Array(locvars, "PBP_D_COMB_MAX_ENR_OOPC_BENS", "In-Network Medicare-covered benefits and Out-of-Network Medicare-covered benefits must be selected for RPPO plans.", errormsgtype, ErrorCollection)
			End If
		End If

		'PBP_D_OUT_POCKET_AMT_YN - Health and MA-RPPO
		If Trim(GetValidateValue("PBP_D_OUT_POCKET_AMT_YN")) = "1" And Trim(GetValidateValue("PBP_A_PLAN_TYPE")) = "31" Then
			'## M-COVERED OOPC ## - In-Network M-covered cost sharing for Section D4b (if PBP_D_OUT_POCKET_AMT_YN = 1 for RPPO plans)
			If Mid(GetValidateValue("PBP_D_INN_MAX_ENR_OOPC_BENS"), 2, 1) = "1" Then
			Else
				' The in-network maximum for plan type "31" requires character 2 of
				' PBP_D_INN_MAX_ENR_OOPC_BENS to be "1".
				Fill_Warn_Array(locvars, "PBP_D_INN_MAX_ENR_OOPC_BENS", "In-Network Medicare-covered benefits must be selected for RPPO plans.", errormsgtype, ErrorCollection)
			End If

		End If

		' The listed plan types skip every maximum out-of-pocket rule in this block and the
		' ValidateMOOPAmounts call below.
		If cPlanType = "18" Or cPlanType = "07" Or cPlanType = "19" Or cPlanType = "48" Or cPlanType = "49" Then
		Else

			' A blank answer passes; only an answer other than "1" is reported, and only for the
			' listed plan types. The codes are wrapped in semicolons so a plan code matches only a
			' whole entry.
			If Trim(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT_YN") & "") <> Nothing And Trim(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT_YN") & "") <> "1" And
				InStr(";04;09;31;40;08;44;47;", ";" & cPlanType & ";") > 0 Then
				Fill_Warn_Array(locvars, "PBP_D_COMB_MAX_ENR_AMT_YN", "Must equal Yes.", errormsgtype, ErrorCollection)
			End If

			' Same rule for the in-network maximum, over its own list of plan types.
			If Trim(GetValidateValue("PBP_D_OUT_POCKET_AMT_YN") & "") <> Nothing And Trim(GetValidateValue("PBP_D_OUT_POCKET_AMT_YN") & "") <> "1" And
				InStr(";04;01;02;05;28;42;43;45;31;44;47;", ";" & cPlanType & ";") > 0 Then
				Fill_Warn_Array(locvars, "PBP_D_OUT_POCKET_AMT_YN", "Must equal Yes.", errormsgtype, ErrorCollection)
			End If

			'02/20/2013 - OSC#37269 - (PBP_D_MAXENR_OOPC_AMT/TYPE) business rules insertion. 
			If Trim(GetValidateValue("PBP_D_MAXENR_OOPC_TYPE") & "") = "1" Or Trim(GetValidateValue("PBP_D_MAXENR_OOPC_TYPE") & "") = "2" Or Trim(GetValidateValue("PBP_D_MAXENR_OOPC_TYPE") & "") = "3" Then
				' The MOOP bounds for this plan type and amount type are taken from MinAmount and
				' MaxAmount after this call. Nothing is passed as the third argument here, while
				' the in-network call passes "1" and the out-of-network call "2".
				Call GetMOOPAmount(cPlanType, Trim(GetValidateValue("PBP_D_MAXENR_OOPC_TYPE")), Nothing, MinAmount, MaxAmount)
				' Type "1" is labelled Voluntary in the message; types "2" and "3" are both
				' labelled Mandatory.
				If Trim(GetValidateValue("PBP_D_MAXENR_OOPC_TYPE") & "") = "1" Then
					ErrorMessage = "Voluntary"
				Else
					ErrorMessage = "Mandatory"
				End If
				' Both bounds are inclusive. Unlike the later checks there is no MaxAmount > 0
				' guard, so bounds of zero reject any positive amount.
				If (Val(GetValidateValue("PBP_D_MAXENR_OOPC_AMT")) >= MinAmount And Val((GetValidateValue("PBP_D_MAXENR_OOPC_AMT"))) <= MaxAmount) = False Then
					Fill_Warn_Array(locvars, "PBP_D_MAXENR_OOPC_AMT", "The " & ErrorMessage & " Maximum Enrollee Out-of-Pocket Amount must be between $" & MinAmount & " and $" & MaxAmount & ".", errormsgtype, ErrorCollection)
				End If

				'02/22/2013 - PBP_D_MAXENR_OOPC_M_CATS_YN Not Equal 1  then error message. 
				If Trim(GetValidateValue("PBP_D_MAXENR_OOPC_M_CATS_YN") & "") <> "1" Then
					' Any of the three amount types also requires the mandatory categories answer
					' to be Yes.
					Fill_Warn_Array(locvars, "PBP_D_MAXENR_OOPC_M_CATS_YN", "Must equal Yes.", errormsgtype, ErrorCollection)
				End If
			End If

			If Trim(GetValidateValue("PBP_D_OUT_POCKET_AMT_TYPE") & "") = "1" Or Trim(GetValidateValue("PBP_D_OUT_POCKET_AMT_TYPE") & "") = "2" Or Trim(GetValidateValue("PBP_D_OUT_POCKET_AMT_TYPE") & "") = "3" Then
				' Plan types "09", "08" and "40" skip the in-network range check, but they still
				' get the Yes check on PBP_D_INN_MAX_ENR_M_YN.
				If cPlanType <> "09" And cPlanType <> "08" And cPlanType <> "40" Then
					' "1" selects the in-network bounds from GetMOOPAmount.
					Call GetMOOPAmount(cPlanType, Trim(GetValidateValue("PBP_D_OUT_POCKET_AMT_TYPE")), "1", MinAmount, MaxAmount)
					If Trim(GetValidateValue("PBP_D_OUT_POCKET_AMT_TYPE") & "") = "1" Then
						ErrorMessage = "Voluntary"
					Else
						ErrorMessage = "Mandatory"
					End If
					' When the returned MaxAmount is 0 or less the range check is skipped, so
					' missing bounds never produce a message here.
					If MaxAmount > 0 And (Val(GetValidateValue("PBP_D_OUT_POCKET_AMT")) >= MinAmount And Val((GetValidateValue("PBP_D_OUT_POCKET_AMT"))) <= MaxAmount) = False Then
						Fill_Warn_Array(locvars, "PBP_D_OUT_POCKET_AMT", "The " & ErrorMessage & " In-Network Maximum Enrollee Out-of-Pocket Amount must be between $" & MinAmount & " and $" & MaxAmount & ".", errormsgtype, ErrorCollection)
					End If
				End If
				'02/22/2013 - PBP_D_INN_MAX_ENR_M_YN Not Equal 1 then error message. 
				If Trim(GetValidateValue("PBP_D_INN_MAX_ENR_M_YN") & "") <> "1" Then
					' Any of the three in-network amount types requires the mandatory in-network
					' answer to be Yes.
					Fill_Warn_Array(locvars, "PBP_D_INN_MAX_ENR_M_YN", "Must equal Yes.", errormsgtype, ErrorCollection)
				End If
			End If

			' The out-of-network MOOP range applies only to plan types "40", "08" and "09", and
			' only when a type has been chosen.
			If (cPlanType = "40" Or cPlanType = "08" Or cPlanType = "09") And Trim(GetValidateValue("PBP_D_OON_MAX_ENR_OOPC_TYPE") & "") <> Nothing Then
				If Trim(GetValidateValue("PBP_D_OON_MAX_ENR_OOPC_TYPE") & "") = "1" Or Trim(GetValidateValue("PBP_D_OON_MAX_ENR_OOPC_TYPE") & "") = "2" Or Trim(GetValidateValue("PBP_D_OON_MAX_ENR_OOPC_TYPE") & "") = "3" Then
					' "2" selects the out-of-network bounds.
					Call GetMOOPAmount(cPlanType, Trim(GetValidateValue("PBP_D_OON_MAX_ENR_OOPC_TYPE")), "2", MinAmount, MaxAmount)
					If Trim(GetValidateValue("PBP_D_OON_MAX_ENR_OOPC_TYPE") & "") = "1" Then
						ErrorMessage = "Voluntary"
					Else
						ErrorMessage = "Mandatory"
					End If
					' Inclusive range with no zero guard, as in the MAXENR check.
					If (Val(GetValidateValue("PBP_D_OON_MAX_ENR_OOPC_AMT")) >= MinAmount And Val((GetValidateValue("PBP_D_OON_MAX_ENR_OOPC_AMT"))) <= MaxAmount) = False Then
						Fill_Warn_Array(locvars, "PBP_D_OON_MAX_ENR_OOPC_AMT", "The " & ErrorMessage & " Out-of-Network Maximum Enrollee Out-of-Pocket Amount must be between $" & MinAmount & " and $" & MaxAmount & ".", errormsgtype, ErrorCollection)
					End If
					'02/22/2013 - If PBP_D_OON_MAX_ENR_OOPC_YN Not Equal 1, then error message. 
					If Trim(GetValidateValue("PBP_D_OON_MAX_ENR_OOPC_YN") & "") <> "1" Then
						Fill_Warn_Array(locvars, "PBP_D_OON_MAX_ENR_OOPC_YN", "Must equal Yes.", errormsgtype, ErrorCollection)
					End If
				End If
			End If

			' Combined MOOP: the lower bound from GetMOOPAmount is replaced by the entered
			' in-network amount, so the combined amount can never be below it. With an in-network
			' amount of 5000 and a maximum of 10000, a combined amount of 4000 is flagged and 7000
			' passes.
			If Trim(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT_TYPE") & "") = "1" Or Trim(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT_TYPE") & "") = "2" Or Trim(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT_TYPE") & "") = "3" Then          'Combined moop
				Call GetMOOPAmount(cPlanType, Trim(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT_TYPE")), Nothing, MinAmount, MaxAmount)
				' Val turns a blank in-network amount into 0, which makes the lower bound $0.
				MinAmount = Val(Trim(GetValidateValue("PBP_D_OUT_POCKET_AMT") & ""))
				If Trim(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT_TYPE") & "") = "1" Then
					ErrorMessage = "Voluntary"
				Else
					ErrorMessage = "Mandatory"
				End If
				' Plan types "02", "05", "43" and "45" are exempt from the combined range and from
				' both combined Yes checks.
				If InStr(";02;05;43;45;", ";" & cPlanType & ";") = 0 And MaxAmount > 0 And (Val(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT")) >= MinAmount And Val(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT")) <= MaxAmount) = False Then
					Fill_Warn_Array(locvars, "PBP_D_COMB_MAX_ENR_AMT", "The " & ErrorMessage & " Combined Maximum Enrollee Out-of-Pocket Amount must be between $" & MinAmount & " and $" & MaxAmount & ".", errormsgtype, ErrorCollection)
				End If

				' Both the in-network and the out-of-network combined Medicare answers must be Yes
				' when a combined amount type is chosen.
				If InStr(";02;05;43;45;", ";" & cPlanType & ";") = 0 And Trim(GetValidateValue("PBP_D_COMB_MAX_ENR_INN_M_YN") & "") <> "1" Then       'Combined max_enr_inn_OOPC
					Fill_Warn_Array(locvars, "PBP_D_COMB_MAX_ENR_INN_M_YN", "Must equal Yes.", errormsgtype, ErrorCollection)
				End If

				If InStr(";02;05;43;45;", ";" & cPlanType & ";") = 0 And Trim(GetValidateValue("PBP_D_COMB_MAX_ENR_OON_M_YN") & "") <> "1" Then ' 02/22/2013 - put error message if combined OON not equal 1
					Fill_Warn_Array(locvars, "PBP_D_COMB_MAX_ENR_OON_M_YN", "Must equal Yes.", errormsgtype, ErrorCollection)
				End If
			End If

			' This second combined range check runs whenever a combined amount is entered, except
			' for plan types "40", "08" and "09". It uses bounds for the in-network amount type,
			' so it can add the same message text as the typed check above.
			If Trim(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT") & "") <> Nothing And cPlanType <> "40" And cPlanType <> "08" And cPlanType <> "09" Then
				' Bounds are looked up with PBP_D_OUT_POCKET_AMT_TYPE rather than the combined
				' type.
				Call GetMOOPAmount(cPlanType, Trim(GetValidateValue("PBP_D_OUT_POCKET_AMT_TYPE")), Nothing, MinAmount, MaxAmount)
				' As above, the entered in-network amount becomes the lower bound.
				MinAmount = Val(Trim(GetValidateValue("PBP_D_OUT_POCKET_AMT") & ""))
				If Trim(GetValidateValue("PBP_D_OUT_POCKET_AMT_TYPE") & "") = "1" Then
					ErrorMessage = "Voluntary"
				Else
					ErrorMessage = "Mandatory"
				End If

				' Same exemptions and zero-maximum guard as the typed combined check.
				If InStr(";02;05;43;45;", ";" & cPlanType & ";") = 0 And MaxAmount > 0 And (Val(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT")) >= MinAmount And Val(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT")) <= MaxAmount) = False Then
					Fill_Warn_Array(locvars, "PBP_D_COMB_MAX_ENR_AMT", "The " & ErrorMessage & " Combined Maximum Enrollee Out-of-Pocket Amount must be between $" & MinAmount & " and $" & MaxAmount & ".", errormsgtype, ErrorCollection)
				End If

				If InStr(";02;05;43;45;", ";" & cPlanType & ";") = 0 And Trim(GetValidateValue("PBP_D_COMB_MAX_ENR_INN_M_YN") & "") <> "1" Then       'Combined max_enr_inn_OOPC
					Fill_Warn_Array(locvars, "PBP_D_COMB_MAX_ENR_INN_M_YN", "Must equal Yes.", errormsgtype, ErrorCollection)
				End If
			End If

		End If     'plan types

		'Health
		If cPlanType = "18" Or cPlanType = "07" Or cPlanType = "19" Or cPlanType = "48" Or cPlanType = "49" Then
		Else
			' Same plan type exclusions as the maximum out-of-pocket block above.
			ValidateMOOPAmounts(cPlanType, "D", locvars, ErrorCollection)
		End If

		' OSB-level data checks run for the QID and connection in de_public. Their messages are
		' recorded as errors, like most others here.
		DataEntryOSBObject.Validate_OSP_data(de_public.public_de_qid, de_public.public_de_dataconn, locvars, errormsgtype, ErrorCollection)

		'PBP_D_MMP_NM_YN validation, in case it is answered no - invisible fields not being validated
		If cPlanType = "48" Or cPlanType = "49" Then
			' For plan types "48" and "49", a Yes answer needs at least one of the Medicaid or
			' plan-covered category lists to be filled.
			If Trim(GetValidateValue("PBP_D_MMP_NM_YN") & "") = "1" And Trim(GetValidateValue("PBP_D_MMP_MEDCAID_BENDESC_CATS") & "") = Nothing And Trim(GetValidateValue("PBP_D_MMP_PLANCOV_BENDESC_CATS") & "") = Nothing Then
				Fill_Warn_Array(locvars, "PBP_D_MMP_NM_YN", "Response required for either the Medicaid or the plan-covered supplemental benefit category list.", errormsgtype, ErrorCollection)
			End If
		End If

		'----------------------Begin Non-Medicare Validations------------------------
		'Non-Medicare Validation 

		Dim arrNonMedUsedVars(13) As String 'List Nonmedicare Used Vars
		' Index 0 of both arrays is unused. Index n of arrUsedFlagVars is the all-categories
		' Yes/No flag paired with the category list at the same index of arrNonMedUsedVars.
		Dim arrUsedFlagVars(13) As String 'List Nonmedicare Used Flag Vars
		' Set when some OSB_Collection entry for the category being checked has an offered
		' benefit; it is reset for every variable and every category.
		Dim CategoryHasUseData As Boolean = False
		' Declared outside the loop and only ever set to True. Once any Section B field is found
		' with "2", later variables from 9 to 13 reuse that result without the message.
		Dim MandEnhancedBenAdd As Boolean = False
		'NM1
		arrNonMedUsedVars(1) = "PBP_D_COMB_DEDUCT_INN_NM_CATS"
		'NM2
		arrNonMedUsedVars(2) = "PBP_D_COMB_DEDUCT_OON_NM_CATS"
		'NM3
		arrNonMedUsedVars(3) = "PBP_D_INN_DEDUCT_NM_CATS"
		'NM4
		arrNonMedUsedVars(4) = "PBP_D_OON_DEDUCT_NM_CATS"
		'NM5
		arrNonMedUsedVars(5) = "PBP_D_NON_DEDUCT_NM_CATS"
		'NM6
		arrNonMedUsedVars(6) = "PBP_D_INN_MAXPLAN_NM_CATS"
		'NM7 PBP_D_OON_MAXPLAN_NM_YN deleted for 2022
		arrNonMedUsedVars(7) = "PBP_D_OON_MAXPLAN_NM_CATS"
		'NM8
		arrNonMedUsedVars(8) = "PBP_D_NON_MAXPLAN_NM_CATS"
		'NM9
		arrNonMedUsedVars(9) = "PBP_D_COMB_MAX_ENR_INN_NMCATEX"
		'NM10
		arrNonMedUsedVars(10) = "PBP_D_COMB_MAX_ENR_OON_NMCATEX"
		'NM11
		arrNonMedUsedVars(11) = "PBP_D_INN_MAX_ENR_NM_CAT_EX"
		'NM12
		arrNonMedUsedVars(12) = "PBP_D_OON_MAX_ENR_NM_CAT_EX"
		'NM13
		arrNonMedUsedVars(13) = "PBP_D_MAXENR_OOPC_NM_CATS"

		'NM Used Yes Flags
		'NM1 Used flag
		arrUsedFlagVars(1) = "PBP_D_COMB_DEDUCT_INN_NM_YN"
		'NM2 Used flag
		arrUsedFlagVars(2) = "PBP_D_COMB_DEDUCT_OON_NM_YN"
		'NM3 Used flag
		arrUsedFlagVars(3) = "PBP_D_INN_DEDUCT_NM_YN"
		'NM4 Used flag
		arrUsedFlagVars(4) = "PBP_D_OON_DEDUCT_NM_YN"
		'NM5 Used flag
		arrUsedFlagVars(5) = "PBP_D_NON_DEDUCT_NM_YN"
		'NM6 Used flag
		arrUsedFlagVars(6) = "PBP_D_INN_MAXPLAN_NM_YN"
		'NM7 Used flag PBP_D_OON_MAXPLAN_NM_YN deleted for 2022
		arrUsedFlagVars(7) = "PBP_D_OON_MAXPLAN_NM_YN"
		'NM8 Used flag
		arrUsedFlagVars(8) = "PBP_D_NON_MAXPLAN_NM_YN"
		'NM9 Used flag
		arrUsedFlagVars(9) = "PBP_D_COMB_MAX_ENR_INN_NM_YN"
		'NM10 Used flag
		arrUsedFlagVars(10) = "PBP_D_COMB_MAX_ENR_OON_NM_YN"
		'NM11 Used flag
		arrUsedFlagVars(11) = "PBP_D_INN_MAX_ENR_NM_YN"
		'NM12 Used flag
		arrUsedFlagVars(12) = "PBP_D_OON_MAX_ENR_NM_YN"
		'NM13 Used flag
		arrUsedFlagVars(13) = "PBP_D_MAXENR_OOPC_NM_CATS_YN"

		'Non Medicare Check B19a (PBP_B19A_REDUCT_PACKAGE_NUM) data entry 
		Dim rPackage_Num_B19A As String
		' A non-empty package number is the only evidence used for the B19A and B19B categories;
		' they are not looked up in OSB_Collection.
		Dim aPackage_Num_B19B As String
		rPackage_Num_B19A = ""
		rPackage_Num_B19A = GetValidateValue("PBP_B19A_REDUCT_PACKAGE_NUM") & ""
		aPackage_Num_B19B = ""
		' Appending "" makes a Nothing value an empty string, so the later comparisons with
		' vbNullString behave the same for both.
		aPackage_Num_B19B = GetValidateValue("PBP_B19B_ADD_PACKAGE_NUM") & ""
		' CatNames starts as Nothing so the first load fills it fresh.
		Erase CatNames
		'Loop through checking whether all nonmedicare fields have value
		For i = 1 To 13
			' Both per-variable flags are reset here so nothing carries over from the previous
			' variable.
			CategoryHasUseData = False
			locMand = True

			'Non Medicare Check categories if there is Yes then compare with benefit sections
			If Trim(GetValidateValue(arrNonMedUsedVars(i))) <> Nothing Or Trim(GetValidateValue(arrUsedFlagVars(i)) & "") = "1" Then

				' Loads the category names that apply to this list variable. They are used to
				' build the full list when the flag is Yes and to look up names for messages.
				DataEntryOSBObject.Load_OSP_NonMedicare_Cat_Names(arrNonMedUsedVars(i), CatNames)
				' A Yes flag means every category applies, so the list to check is built from
				' CatNames rather than taken from the entry.
				If Trim(GetValidateValue(arrUsedFlagVars(i)) & "") = "1" Then
					'Get all the categories selected from list box
					NonMedcats = Nothing
					Dim pos As Integer, natcNumber As String = Nothing
					' The loop stops before the last entry of CatNames.
					For k = 0 To UBound(CatNames) - 1

						' The code sits between the first character and the last colon. For
						' "B7b:Desc", pos is 4 and Mid from character 2 for 2 characters gives
						' "7b", which is added as "7b;".
						pos = InStrRev(CatNames(k), ":")
						natcNumber = Mid(CatNames(k), 2, pos - 2)
						NonMedcats = NonMedcats & natcNumber & ";"

					Next
					' 13g is dropped for non-SNP plans so it is not required for them here; the
					' separate 13g check after the loop covers those plans.
					If Not isSNP Then
						NonMedcats = Replace(NonMedcats, "13g;", "")
					End If

					' When B15 has a status, ";15;" becomes ";", which removes 15 only when it is
					' not the first code in the list.
					If status_b15 <> Nothing Then
						NonMedcats = Replace(NonMedcats, ";15;", ";")
					End If

					' 13h stays in the list only for plan types "48" and "49", the only types for
					' which its B13h check can fire.
					If (cPlanType <> "48" And cPlanType <> "49") Then
						NonMedcats = Replace(NonMedcats, "13h;", "")
					End If

					'PBP-5956 - Additional Validation for MA only enhanced benefit categories
					If i >= 9 Then
						' For the max-enrollee variables with a Yes flag, the per-category
						' comparison is skipped. One scan checks that some Section B field is
						' offered.
						locMand = False
						' OSB_Collection is indexed from 1, as a VB Collection is, so the loop
						' runs from 1 to Count.
						For c As Integer = 1 To DataEntryOSBObject.OSB_Collection.Count
							Dim iv3 As New clsValidate
							iv3 = DataEntryOSBObject.OSB_Collection.Item(c)
							' Any field whose name contains "PBP_B" with the value "2" satisfies
							' the rule, whichever section it belongs to.
							If Trim(iv3.Value & "") = "2" And InStr(iv3.fieldname, "PBP_B") > 0 Then
								MandEnhancedBenAdd = True
							End If
						Next c
						' Attached to the flag variable, since all categories apply and no single
						' category is at fault.
						If Not MandEnhancedBenAdd Then
							'PBP-D-NMC - Error message for D-NMC variables
							Fill_Warn_Array(locvars, arrUsedFlagVars(i), "All Non-Medicare-covered categories cannot apply unless at least one Mandatory enhanced benefit is offered in Section B.", errormsgtype, ErrorCollection)
						End If

					End If

				Else
					'Need to double check B19A and B19B categories
					NonMedcats = GetValidateValue(arrNonMedUsedVars(i))
				End If

				'Validate Non-Medicare trigger variable with Benefit entries
				If locMand = True Then
					' An empty category list skips all per-category checks for this variable.
					If NonMedcats <> Nothing Then
						Dim nmCatName As String = Nothing
						' Split of the semicolon-terminated list leaves an empty last element,
						' which the bound below skips.
						Dim pr() As String = Split(NonMedcats, ";")
						' j is implicitly declared by the For statement and is separate from the
						' outer counter i.
						For j = 0 To UBound(pr) - 1
							' Looks up the display name for the category code from the names
							' loaded for this variable; it is used in the list-variable messages.
							nmCatName = GetLocCatName(CatNames, (pr(j)))
							CategoryHasUseData = False
							' The code becomes the section tag used to search field names. "7b"
							' becomes "B7B" and "3-1" becomes "B3-1".
							Dim modifynatc As String = ("B" & UCase(pr(j)))
							'Compare only those categories that are in OSB_collection
							If modifynatc = "B15" Then

								'PBP-5105 - If Dualeligible is checked in B15 then no need to show this error.
								If (dualEligible <> "1" And status_b15 <> Nothing) Then
									' With the flag Yes the message goes on the flag variable;
									' otherwise it goes on the list variable and names the
									' category.
									If Trim(GetValidateValue(arrUsedFlagVars(i))) = "1" Then
										Fill_Warn_Array(locvars, arrUsedFlagVars(i), "All Non-Medicare-covered Categories apply, so Part D home infusion drugs must be offered as a Mandatory Benefit in Section  " & modifynatc & ".", errormsgtype, ErrorCollection)
									Else
										Fill_Warn_Array(locvars, arrNonMedUsedVars(i), nmCatName & " category cannot be selected unless Part D home infusion drugs are offered as a Mandatory Benefit in" & " " & modifynatc, errormsgtype, ErrorCollection)
									End If
								End If

							ElseIf modifynatc = "B13H" Then
								' The B13h rule only applies to plan types "48" and "49", using
								' the stored B13h answer read at the start.
								If (cPlanType = "48" Or cPlanType = "49") And pbpb13_2_PBP_B13H_ADD_SRVCS_YN = "2" Then
									If Trim(GetValidateValue(arrUsedFlagVars(i))) = "1" Then
										Fill_Warn_Array(locvars, arrUsedFlagVars(i), "All Non-Medicare-covered Categories apply, so at least one benefit must be offered in B13h Additional Services.", errormsgtype, ErrorCollection)
									Else
										Fill_Warn_Array(locvars, arrNonMedUsedVars(i), nmCatName & " category cannot be selected unless at least one benefit is offered in B13h Additional Services.", errormsgtype, ErrorCollection)
									End If
								End If

							ElseIf modifynatc = "B20" And (cPlanType = "18" Or cPlanType = "19") Then
								'loop thru B20
								CategoryHasUseData = False
								' When section_b20 is not 1 in the current plan options, B20 is
								' treated as satisfied without scanning.
								If CurrentPlanOptions.Item("section_b20") = 1 Then
									For c As Integer = 1 To DataEntryOSBObject.OSB_Collection.Count
										Dim iv3 As New clsValidate
										iv3 = DataEntryOSBObject.OSB_Collection.Item(c)
										' Any field whose name contains "B20" with the value "2"
										' counts as an offered benefit.
										If InStr(iv3.fieldname, modifynatc) > 0 And iv3.Value = "2" Then
											CategoryHasUseData = True
										End If
									Next c
								Else
									CategoryHasUseData = True
								End If
								' For the list-variable message, the display name is the last
								' entry of CatNames rather than the looked-up name.
								If Not CategoryHasUseData Then
									'PBP-6244 - When variables exist and the condition is met, the error is shown for D1 and its other data types.
									If Trim(GetValidateValue(arrUsedFlagVars(i))) = "1" Then
										Fill_Warn_Array(locvars, arrUsedFlagVars(i), "All Non-Medicare-covered Categories apply, so at least one Mandatory enhanced benefit must be offered in Section  " & modifynatc & ".", errormsgtype, ErrorCollection)
									Else
										Fill_Warn_Array(locvars, arrNonMedUsedVars(i), CatNames(UBound(CatNames)) & " category cannot be selected unless at least one Mandatory Benefit is offered in " & modifynatc, errormsgtype, ErrorCollection)
									End If
								End If
							Else
								'Loop thru other categories
								For c As Integer = 1 To DataEntryOSBObject.OSB_Collection.Count
									' Each pass takes the next collection item; the New instance
									' is replaced immediately by the item.
									Dim iv3 As New clsValidate
									iv3 = DataEntryOSBObject.OSB_Collection.Item(c)
									' Each B3 sub-category maps to one B3 field: 3-1 to CRS, 3-2
									' to ICRS, 3-3 to PRS and 3-4 to SETPAD. A message fires when
									' that exact field is present and not "2".
									If modifynatc = "B3-1" Or modifynatc = "B3-2" Or modifynatc = "B3-3" Or modifynatc = "B3-4" Then

										If Trim(GetValidateValue(arrUsedFlagVars(i))) = "1" Then

											' Every other collection entry falls to the Else
											' branch and sets CategoryHasUseData, so for B3
											' sub-categories the messages come from these branches
											' rather than from the check after the loop.
											If InStr(pr(j) & "", "3-1") > 0 And iv3.fieldname = "PBP_B3_BENDESC_AMO_CRS" And iv3.Value <> "2" Then
												Fill_Warn_Array(locvars, arrUsedFlagVars(i), "All Non-Medicare-covered Categories apply, so " & nmCatName & " must be offered as a mandatory benefit in Section B3.", errormsgtype, ErrorCollection)
											ElseIf InStr(pr(j) & "", "3-2") > 0 And iv3.fieldname = "PBP_B3_BENDESC_AMO_ICRS" And iv3.Value <> "2" Then
												Fill_Warn_Array(locvars, arrUsedFlagVars(i), "All Non-Medicare-covered Categories apply, so " & nmCatName & " must be offered as a mandatory benefit in Section B3.", errormsgtype, ErrorCollection)
											ElseIf InStr(pr(j) & "", "3-3") > 0 And iv3.fieldname = "PBP_B3_BENDESC_AMO_PRS" And iv3.Value <> "2" Then
												Fill_Warn_Array(locvars, arrUsedFlagVars(i), "All Non-Medicare-covered Categories apply, so " & nmCatName & " must be offered as a mandatory benefit in Section B3.", errormsgtype, ErrorCollection)
											ElseIf InStr(pr(j) & "", "3-4") > 0 And iv3.fieldname = "PBP_B3_BENDESC_AMO_SETPAD" And iv3.Value <> "2" Then
												Fill_Warn_Array(locvars, arrUsedFlagVars(i), "All Non-Medicare-covered Categories apply, so " & nmCatName & " must be offered as a mandatory benefit in Section B3.", errormsgtype, ErrorCollection)
											Else
												' Set for every entry that is not the matching B3
												' field.
												CategoryHasUseData = True
											End If

										Else
											If InStr(pr(j) & "", "3-1") > 0 And iv3.fieldname = "PBP_B3_BENDESC_AMO_CRS" And iv3.Value <> "2" Then
												Fill_Warn_Array(locvars, arrNonMedUsedVars(i), nmCatName & " category cannot be selected unless " & nmCatName & " is offered as a Mandatory benefit in Section B3.", errormsgtype, ErrorCollection)
											ElseIf InStr(pr(j) & "", "3-2") > 0 And iv3.fieldname = "PBP_B3_BENDESC_AMO_ICRS" And iv3.Value <> "2" Then
												Fill_Warn_Array(locvars, arrNonMedUsedVars(i), nmCatName & " category cannot be selected unless " & nmCatName & " is offered as a Mandatory benefit in Section B3.", errormsgtype, ErrorCollection)
											ElseIf InStr(pr(j) & "", "3-3") > 0 And iv3.fieldname = "PBP_B3_BENDESC_AMO_PRS" And iv3.Value <> "2" Then
												Fill_Warn_Array(locvars, arrNonMedUsedVars(i), nmCatName & " category cannot be selected unless " & nmCatName & " is offered as a Mandatory benefit in Section B3.", errormsgtype, ErrorCollection)
											ElseIf InStr(pr(j) & "", "3-4") > 0 And iv3.fieldname = "PBP_B3_BENDESC_AMO_SETPAD" And iv3.Value <> "2" Then
												Fill_Warn_Array(locvars, arrNonMedUsedVars(i), nmCatName & " category cannot be selected unless " & nmCatName & " is offered as a Mandatory benefit in Section B3.", errormsgtype, ErrorCollection)
											Else
												' As in the flag branch, any entry that is not the
												' matching B3 field marks the category as used.
												CategoryHasUseData = True
											End If
										End If

									ElseIf modifynatc = "B13G" Then
										'13g is only used for SNP plans
										If isSNP And InStr(iv3.fieldname, modifynatc) > 0 And iv3.Value = "2" Then
											CategoryHasUseData = True
										End If
									ElseIf modifynatc = "B19A" Then
										' B19A is decided by the package number alone, and the
										' loop exits on the first item. If OSB_Collection is empty
										' the loop never runs and the category is reported.
										If rPackage_Num_B19A <> vbNullString Then
											CategoryHasUseData = True
										Else
											CategoryHasUseData = False
										End If
										' Leaving at once avoids scanning the rest of the
										' collection, since no item can change the result.
										Exit For
									ElseIf modifynatc = "B19B" Then
										If aPackage_Num_B19B <> vbNullString Then
											CategoryHasUseData = True
										Else
											CategoryHasUseData = False
										End If
										Exit For
									ElseIf modifynatc = "B20" AndAlso Not "18;19".Contains(cPlanType) Then
										CategoryHasUseData = True
										Exit For
									ElseIf ";B6;B7C;B7I;B11A;B11B;".Contains(";" & modifynatc & ";") AndAlso Not "48;49".Contains(cPlanType) Then
										CategoryHasUseData = True
										Exit For
									ElseIf modifynatc.Contains("B14") Then
										Dim amo As String = Nothing
										' B14cAmoDict maps some B14 categories to one specific AMO
										' field. For those, only an exact field name match with
										' "2" counts.
										If B14cAmoDict.ContainsKey(modifynatc) Then
											'if this categroy exists in the dictionary, then get AMO value from dictionary.
											amo = B14cAmoDict(modifynatc)
											' Other B14 fields are skipped for mapped categories,
											' so an offered benefit elsewhere in B14 does not
											' satisfy them.
											If iv3.fieldname = amo Then
												If iv3.Value = "2" Then
													CategoryHasUseData = True
													Exit For
												End If
											End If
										Else
											' Unmapped B14 categories fall back to a substring
											' match on the field name, as the general case below
											' does.
											amo = modifynatc
											'this is a single variable category, so just check for existence of benefit.
											If iv3.fieldname.Contains(amo) Then
												If iv3.Value = "2" Then
													CategoryHasUseData = True
													Exit For
												End If
											End If

										End If

									ElseIf InStr(iv3.fieldname, modifynatc) > 0 And iv3.Value = "2" Then
										' No Exit For here; the loop keeps scanning, but the flag
										' can only stay True.
										CategoryHasUseData = True

									End If
								Next c
								' A plain "B3" tag is never reported here. Its sub-categories are
								' handled by the B3-x branches inside the loop.
								If Not (CategoryHasUseData) And modifynatc <> "B3" Then
									If Trim(GetValidateValue(arrUsedFlagVars(i))) = "1" Then
										Fill_Warn_Array(locvars, arrUsedFlagVars(i), "All Non-Medicare-covered Categories apply, so at least one Mandatory enhanced benefit must be offered in Section  " & modifynatc & ".", errormsgtype, ErrorCollection)
									Else
										' B19A and B19B messages mention packages, since their
										' test is the package number rather than a benefit field.
										If modifynatc = "B19A" Or modifynatc = "B19B" Then
											If modifynatc = "B19A" Then
												Fill_Warn_Array(locvars, arrNonMedUsedVars(i), nmCatName & " category cannot be selected unless at least one B19A package is offered in " & modifynatc, errormsgtype, ErrorCollection)
											Else
												Fill_Warn_Array(locvars, arrNonMedUsedVars(i), nmCatName & " category cannot be selected unless at least one B19B package is offered in " & modifynatc, errormsgtype, ErrorCollection)
											End If
										Else
											Fill_Warn_Array(locvars, arrNonMedUsedVars(i), nmCatName & " category cannot be selected unless at least one Mandatory Benefit is offered in " & modifynatc, errormsgtype, ErrorCollection)
										End If
									End If
								End If
							End If

						Next
					End If
				End If
			End If
		Next

		' Releases the last loaded names before the SNP-only check, which does not use them.
		Erase CatNames
		'PBP-5383 - Show error when 13G is selected for other plan types other than dual-eligible SNP
		If Not isSNP Then
			' Runs for every list variable, whether or not its flag is Yes. For non-SNP plans any
			' entered list containing the text "13g" is reported.
			For i = 1 To 13
				If Trim(GetValidateValue(arrNonMedUsedVars(i))) <> Nothing Then
					' InStr is a plain substring test on the entered value, not a match on
					' semicolon-delimited codes.
					If InStr((GetValidateValue(arrNonMedUsedVars(i))), "13g") > 0 Then
						Fill_Warn_Array(locvars, arrNonMedUsedVars(i), "Category 13g cannot be selected for non-Dual Eligible SNP plans.", errormsgtype, ErrorCollection)
					End If
				End If
			Next
		End If
		'-------------------END Non-Medicare Validations-----------------------
		Exit Sub
' Reached only through On Error, because Exit Sub above keeps normal flow out of the handler.
ErrHandler:
		' With ShowErrors on, the error is shown and the routine ends, so any checks after the
		' failing statement do not run.
		If ShowErrors Then
			Share.MsgBox("An error occurred in ValidateD.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " & Err.Description)
		Else
			' With ShowErrors off, execution continues at the statement after the one that failed.
			' Messages already added stay in ErrorCollection.
			Resume Next
		End If

	End Sub
End Module
