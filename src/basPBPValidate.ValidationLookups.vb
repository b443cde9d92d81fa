' Lookup helpers for Section A and B validation, most of which read plan data from three places:
' the loaded PBP screenset row, the current values returned by GetValidateValue, or queries run
' against the plan database by qid. The tiering check is the only routine here that reports
' problems itself, and it adds its warnings to the caller's varcoll and errcoll through
' Fill_Warn_Array. The other routines return data for callers to check. That data includes flags,
' matched picklist entries, ";"-wrapped subsection codes, an ordered list of field names, and
' three parallel arrays of deductible field, section and subsection names that are indexed the
' same way. The two database readers handle their own errors: they show a message and return a
' neutral value instead of raising.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Module basPBPValidate
	
	'====================================================================================================
	' 3/12/2022 :	This Module contains major validation.
	'               Note If you need to modify the Action for CheckValidate() Function. DO NOT MODIFY FROM
	'               THIS MODULE. DO THE MODIFICATION FROM basPBPAllVariableDeclaration.GET_ACTION Function.
	'====================================================================================================
	
	Public Function GetStandardBidFlag(ByVal inSection As String) As String
		'This function returns the contents of the standard bid screen add flag for the section that is passed
		'It will typically be used to determine if a module that should have been disabled outside of the PBP
		'environment when a section 1 was a standard bid is still enabled (due to the add flag being 0). When
		'the module is enabled, the section and flag must be checked to verify that the module is actually enabled.
		'(If the add section flag is "1", the module and the overall section should be enabled. If the flag is "0"
		'or an empty string, it means the section was initially enabled because it was a custom bid but the
		'standard bid section flag was later set to "0").
		Dim PBPdatatable As DataRow
		
		'Access the section A add flag in a data row
		PBPdatatable = PublicDeclares.ScreensetRecordSets("PBP").zDataTable.rows(0)
		' Appending vbNullString turns a DBNull column into an empty string before CStr, so a
		' missing flag comes back as "" rather than raising. The column name is built from the
		' section, so "B" reads PBP_A_FFS_BID_B_YN. Only row 0 is read, so the PBP table must
		' already hold a row.
		GetStandardBidFlag = CStr(PBPdatatable("PBP_A_FFS_BID_" & inSection & "_YN") & vbNullString)
		
	End Function
	
	
	'===============================================================================================================
	' This function retrieves the name associated with a particular territory or service area
	'===============================================================================================================
	Public Function GetLocCatName(ByVal locCatNames As Array, ByVal locCatValue As String) As String
		' The result stays Nothing when no entry matches, so callers must allow for Nothing as
		' well as a name.
		Dim i As Integer
		
		GetLocCatName = Nothing
		' With an empty array UBound is -1, so the loop body never runs.
		For i = 0 To UBound(locCatNames)
			' The match is a substring test on "B" & value & ":". Value "12" matches an entry
			' containing "B12:" but not one containing "B1:", because the colon ends the marker.
			' The first matching entry wins.
			If InStr(locCatNames(i), "B" & locCatValue & ":") > 0 Then
				GetLocCatName = locCatNames(i)
				Exit For
			End If
		Next 
		
	End Function
	
	'=================================================================
	'Name       : TieringValidation
	'Purpose    : To perform validations for both MC and NMC
	'Parameters : mincoins, maxcoins, mincopay, maxcopay - fields
	'             with 'Min' or 'Max' in their name
	'MC=> '               - (pbp_a_tier_mc_cs_range_min,
	'                        pbp_a_tier_mc_cs_range_max,
	'                        pbp_a_tier_mc_cp_range_min,
	'                        pbp_a_tier_mc_cp_range_max)
	'NMC=> '              - (pbp_a_tier_nmc_cs_range_min,
	'                        pbp_a_tier_nmc_cs_range_max,
	'                        pbp_a_tier_nmc_cp_range_min,
	'                        pbp_a_tier_nmc_cp_range_max)
	'             CatId - 2 digit category Id
	'             isNMC - If bool value is True, NMC will be perform
	'                           else, MC will be perform
	'             CatName - Category Name
	'             Note, Varcoll, Errcoll
	'Returns    : None
	'=================================================================
	Private Sub TieringValidation( _
        mincoins As String, _
        maxcoins As String, _
        mincopay As String, _
        maxcopay As String, _
        CatID As String, _
        isNMC As Boolean, _
        CatName As String, _
        NotesField As basAllVars.v, _
        ByVal varcoll As Collection, _
        ByVal errcoll As Collection)

		' The leading ";" lets the first category match the ";CatID;" search. An entry matches
		' only if a ";" follows it in the stored text. For example, a stored "01;05;" becomes
		' ";01;05;", and CatID "05" is found.
		Dim mccatgories As String = ";" & GetValidateValue("PBP_A_TIER_MC_BENDESC_CATS") & ""
		Dim nmccatgories As String = ";" & GetValidateValue("PBP_A_TIER_NMC_BENDESC_CATS") & ""
		' NotesField is a field enum, and the same value is later passed to Fill_Warn_Array so
		' that the notes warning is tied to that field.
		Dim notes As String = GetValidateValue(NotesField)
		Dim rangesErr As Boolean = False, notesErr As Boolean = False
		Dim validateItem As Boolean = False
		Dim tierType As String = Nothing
		' The two branches are identical except for the category list they search and the label
		' used in the messages.
		If isNMC = False Then
			tierType = "Medicare-covered"
			If InStr(mccatgories, ";" & CatID & ";") > 0 Then
				validateItem = True

				' Despite its name, rangesErr becomes True when the entry is acceptable: a
				' coinsurance range (min differs from max), a copay range, or both a coinsurance
				' and a copay value. For example, coins 10/10 with an empty copay leaves it False,
				' which triggers the warning at the end.
				If mincoins <> maxcoins Then
					rangesErr = True
				ElseIf mincopay <> maxcopay Then
					rangesErr = True
				ElseIf maxcoins <> vbNullString And maxcopay <> vbNullString Then
					rangesErr = True
				End If

				' notesErr is likewise True when a note exists, so an empty note is what produces
				' the notes warning.
				If notes <> vbNullString Then
					notesErr = True
				End If

			End If
		ElseIf isNMC = True Then

			tierType = "Non-Medicare-covered"
			If InStr(nmccatgories, ";" & CatID & ";") > 0 Then
				validateItem = True

				If mincoins <> maxcoins Then
					rangesErr = True
				ElseIf mincopay <> maxcopay Then
					rangesErr = True
				ElseIf maxcoins <> vbNullString And maxcopay <> vbNullString Then
					rangesErr = True
				End If

				If notes <> vbNullString Then
					notesErr = True
				End If

			End If
		End If

		' Warnings are raised only when the category is selected in the matching tier picklist.
		' Otherwise the range and note values are ignored.
		If validateItem = True Then
			If rangesErr = False Then
				' Nothing is passed as the field, so this warning is not tied to any single input.
				' The notes warning below is tied to NotesField.
				Call Fill_Warn_Array(varcoll, Nothing, "A coinsurance or copayment cost sharing range, or both a coinsurance percentage and copayment amount, is required if " & CatName & " is selected in the " & tierType & " Tiering picklist in Section A.", errormsgtype, errcoll, Nothing)
			End If
			If notesErr = False Then
				Call Fill_Warn_Array(varcoll, NotesField, "A note is required if " & CatName & " is selected in the " & tierType & " Tiering picklist in Section A.", errormsgtype, errcoll, Nothing)
			End If
		End If

	End Sub


	''' <summary>
	''' Builds field names in a fixed order, grouped by the section named in each comment. Some
	''' names repeat, so a consumer that pairs entries by position depends on both the order and the
	''' count staying as they are.
	''' </summary>
	Private Function GetValidateBD5_MMPFields() As List(Of String)
		Dim lstVariables As New List(Of String)
		'PBP_B1a_MSP
		lstVariables.Add(eVar(v.PBP_B1A_BENDESC_AMO_AD))
		lstVariables.Add(eVar(v.PBP_B1A_BENDESC_AMO_NMCS))
		lstVariables.Add(eVar(v.PBP_B1A_BENDESC_AMO_UP))
		'PBP_B1b_MSP
		lstVariables.Add(eVar(v.PBP_B1B_BENDESC_AMO_AD))
		lstVariables.Add(eVar(v.PBP_B1B_BENDESC_AMO_NMCS))
		'PBP_B2_ExtNMC
		lstVariables.Add(eVar(v.PBP_B2_BENDESC_AMO_AD))
		lstVariables.Add(eVar(v.PBP_B2_BENDESC_AMO_NMCS))
		'PBP_B3_Mammo_100P
		lstVariables.Add(eVar(v.PBP_B3_BENDESC_AMO_CRS))
		lstVariables.Add(eVar(v.PBP_B3_BENDESC_AMO_ICRS))
		lstVariables.Add(eVar(v.PBP_B3_BENDESC_AMO_PRS))
		lstVariables.Add(eVar(v.PBP_B3_BENDESC_AMO_SETPAD))
		'PBP_B4c_RefWr_MSP
		lstVariables.Add(eVar(v.PBP_B4C_BENDESC_AMO_WEC))
		lstVariables.Add(eVar(v.PBP_B4C_BENDESC_AMO_WUC))
		lstVariables.Add(eVar(v.PBP_B4C_BENDESC_AMO_WET))
		'PBP_B6_MM_SERVICES
		lstVariables.Add(eVar(v.PBP_B6_MM_SERVICES))
		' The same name is added four times in a row, giving four consecutive entries.
		lstVariables.Add(eVar(v.PBP_B6_MM_SERVICES))
		lstVariables.Add(eVar(v.PBP_B6_MM_SERVICES))
		lstVariables.Add(eVar(v.PBP_B6_MM_SERVICES))
		'PBP_B7b_OptCov_OnlineSupport
		lstVariables.Add(eVar(v.PBP_B7B_BENDESC_AMO_RC))
		lstVariables.Add(eVar(v.PBP_B7B_BENDESC_AMO_OTHER))
		'PBP_B7c_WoundDress_IncMedSupSpl
		lstVariables.Add(eVar(v.PBP_B7C_MM_NMC_YN))
		'PBP_B7f_OTCItems
		lstVariables.Add(eVar(v.PBP_B7F_BENDESC_AMO_RF))
		'PBP_B7i_PlanSpec_AdditionalServices
		lstVariables.Add(eVar(v.PBP_B7I_MM_ADDL_SERVICE_OTHER1))
		lstVariables.Add(eVar(v.PBP_B7I_MM_ADDL_SERVICE_OTHER2))
		'PBP_B9d_OOA_Emerg_Urgent_Svc
		lstVariables.Add(eVar(v.PBP_B9D_BENDESC_YN))
		'PBP_B10b_ForeignEmerg_OnCtry_Limit_Benefit
		lstVariables.Add(eVar(v.PBP_B10B_BENDESC_AMO_PAL))
		lstVariables.Add(eVar(v.PBP_B10B_BENDESC_AMO_AL))
		'PBP_B11a_ER_IP_SrvCrd
		lstVariables.Add(eVar(v.PBP_B11A_MM_SERVICES))
		lstVariables.Add(eVar(v.PBP_B11A_MM_SERVICES))
		lstVariables.Add(eVar(v.PBP_B11A_MM_SERVICES))
		'PBP_B11b_CASM_WrldWideSvc_ReimbClaim
		lstVariables.Add(eVar(v.PBP_B11B_MM_NMC_YN))
		'PBP_B13a_ADD_BEN_VO_RVI
		lstVariables.Add(eVar(v.PBP_B13A_BENDESC_YN))
		'PBP_B13b_largest_b13_service_name
		lstVariables.Add(eVar(v.PBP_B13B_BENDESC_OTC))
		'PBP_B13c_RecenMove
		lstVariables.Add(eVar(v.PBP_B13C_BENDESC_AMO))
		lstVariables.Add(eVar(v.PBP_B13D_BENDESC_SERVICE))
		lstVariables.Add(eVar(v.PBP_B13E_BENDESC_SERVICE))
		lstVariables.Add(eVar(v.PBP_B13F_BENDESC_SERVICE))
		'PBP_B13h_dynamic_addl_services
		For i As Integer = 34 To 85
			lstVariables.Add(eVar(v.PBP_B13H_ADDL_SERVICES))
		Next
		'PBP_B14b__B14 preventive and screenings(remove SDOH screenings and add descriptor text)
		lstVariables.Add(eVar(v.PBP_B14B_BENDESC_RPE_AMO))
		'PBP_B14c_dynamic_screenings
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_HEC))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_NTB))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_SC))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_MHC))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_EDM))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_TM))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_RAT))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_BSD))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_CS))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_ISA))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_PRS))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_MNT))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_IMR))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_RP))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_WIG))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_WM))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_AMO_AT))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_THP_MSG))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_ADCS))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_HBPC))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_IHSS))
		lstVariables.Add(eVar(v.PBP_B14C_BENDESC_SCE))

		'PBP_B15_drugs_primaryND secondaryD (or ND)

		lstVariables.Add(String.Format("{0}|{1}", eVar(v.MRX_B_HI_YN), eVar(v.MRX_B_HI_MCAID_YN)))

		'PBP_B16a_MOOP
		lstVariables.Add(eVar(v.PBP_B16A_BENDESC_AMO_OE))
		lstVariables.Add(eVar(v.PBP_B16A_BENDESC_AMO_PC))
		lstVariables.Add(eVar(v.PBP_B16A_BENDESC_AMO_FT))
		lstVariables.Add(eVar(v.PBP_B16A_BENDESC_AMO_DX))
		'PBP_B16b_MOOP
		lstVariables.Add(eVar(v.PBP_B16B_BENDESC_AMO_ES))
		lstVariables.Add(eVar(v.PBP_B16B_BENDESC_AMO_DS))
		lstVariables.Add(eVar(v.PBP_B16B_BENDESC_AMO_RS))
		lstVariables.Add(eVar(v.PBP_B16B_BENDESC_AMO_END))
		lstVariables.Add(eVar(v.PBP_B16B_BENDESC_AMO_PERI))
		lstVariables.Add(eVar(v.PBP_B16B_BENDESC_AMO_EXT))
		lstVariables.Add(eVar(v.PBP_B16B_BENDESC_AMO_POO))
		'PBP_B17a_MOOP
		lstVariables.Add(eVar(v.PBP_B17A_BENDESC_AMO_REX))
		lstVariables.Add(eVar(v.PBP_B17A_BENDESC_AMO_OTHER))
		'PBP_B17b_MOOP
		lstVariables.Add(eVar(v.PBP_B17B_BENDESC_AMO_CL))
		lstVariables.Add(eVar(v.PBP_B17B_BENDESC_AMO_EGS))
		lstVariables.Add(eVar(v.PBP_B17B_BENDESC_AMO_EGI))
		lstVariables.Add(eVar(v.PBP_B17B_BENDESC_AMO_EGF))
		lstVariables.Add(eVar(v.PBP_B17B_BENDESC_AMO_UPG))
		'PBP_B18a_MOOP
		lstVariables.Add(eVar(v.PBP_B18A_BENDESC_AMO_RHT))
		lstVariables.Add(eVar(v.PBP_B18A_BENDESC_AMO_FHA))
		'PBP_B18b_MOOP
		lstVariables.Add(eVar(v.PBP_B18B_BENDESC_AMO_AT))
		lstVariables.Add(eVar(v.PBP_B18B_BENDESC_AMO_IE))
		lstVariables.Add(eVar(v.PBP_B18B_BENDESC_AMO_OE))
		lstVariables.Add(eVar(v.PBP_B18B_BENDESC_AMO_OTE))

		Return lstVariables
	End Function

	''' <summary>
	''' Returns the first picklist entry, trimmed, that contains inSection either at its start or
	''' right after a ";". The comparison ignores case. "" means no match.
	''' </summary>
	Private Function GetPickListCategoryDescription(ByVal inSection As String, _
													ByVal sPicklistArray As String()) As String
		Dim lPicklistPosition As Integer
		For lPicklistPosition = LBound(sPicklistArray) To UBound(sPicklistArray)
			' Both sides are prefixed with ";" so that a code at the very start of an entry also
			' matches. For example, an entry "b7a;desc" with inSection "B7A" gives ";B7A;DESC",
			' which contains ";B7A". There is no check after the code, so "B7" would also match
			' that entry.
			If InStr(";" & sPicklistArray(lPicklistPosition).ToUpper _
					 , ";" & inSection.ToUpper) > 0 Then
				Return Trim$(sPicklistArray(lPicklistPosition))
			End If
		Next
		Return ""
	End Function
	
	'Function returns in/out of max plan entry for PPO B16, B17 and B18
	'and sets in/out BPC in address 1 and 2 fields.
	Private Function GetPPOSectionBInOutMaxPlanEntry(ByVal inQID As String) As String
		Dim SQL As String
		Dim RS As DataSet
		Dim retval As String
		
		SQL = vbNullString
		retval = Nothing
		
		' For B16b, B17b and B18b, a type value of '1' makes the query return the matching "a"
		' subsection's value instead of the "b" subsection's own value.
		SQL = "Select PBP_B16A_MAXPLAN_IN_OON As B16a, IIf(PBP_B16B_MAXBENE_TYPE = '1',PBP_B16A_MAXPLAN_IN_OON, PBP_B16B_MAXPLAN_IN_OON) as B16b,"
		SQL = SQL & " PBP_B17A_MAXPLAN_IN_OON as B17a, IIF(PBP_B17B_MAXPLAN_TYPE = '1',PBP_B17A_MAXPLAN_IN_OON, PBP_B17B_MAXPLAN_IN_OON) as B17b,"
		SQL = SQL & " PBP_B18A_MAXPLAN_IN_OON as B18a, IIF(PBP_B18B_MAXPLAN_TYPE = '1',PBP_B18A_MAXPLAN_IN_OON, PBP_B18B_MAXPLAN_IN_OON) as B18b"
		' The three tables are joined on qid, so a qid missing from any one of them returns no
		' row.
		SQL = SQL & " FROM pbpb16 a, pbpb17 b , pbpb18 c"
		' Single quotes in the qid are doubled so that it stays a single string literal inside the
		' query text.
		SQL = SQL & " where a.qid = '" & Replace(inQID, "'", "''") & "' and a.qid = b.qid and a.qid = c.qid "
		
		' The handler is set only after the SQL text is built, so it covers the database call and
		' reading the result.
		On Error GoTo GetPPOSectionBInOutMaxPlanError
		
		RS = Transaction.OpenRecordset(SQL, PublicDeclares.de_public.public_de_dataconn, Nothing)
		
		With RS

            ' Only the first returned row is examined.
            If .Tables("BASE").Rows.Count > 0 Then

                'If State Is InOnly, MD, or InPremium then go into if... else S is OON.
                If Trim(.Tables("BASE").Rows(0).Item("B16A") & vbNullString) = "2" Then

                    ' retval starts as Nothing, which concatenates as an empty string. Each hit
                    ' adds its code wrapped in ";". For example, hits on 16a and 17b give
                    ' ";16a;;17b;", which callers can search for ";16a;".
                    retval = retval & ";" & "16a" & ";"

                End If

                If Trim(.Tables("BASE").Rows(0).Item("B16B") & vbNullString) = "2" Then

                    retval = retval & ";" & "16b" & ";"

                End If

                If Trim(.Tables("BASE").Rows(0).Item("B17A") & vbNullString) = "2" Then

                    retval = retval & ";" & "17a" & ";"

                End If

                If Trim(.Tables("BASE").Rows(0).Item("B17B") & vbNullString) = "2" Then

                    retval = retval & ";" & "17b" & ";"

                End If

                If Trim(.Tables("BASE").Rows(0).Item("B18A") & vbNullString) = "2" Then

                    retval = retval & ";" & "18a" & ";"

                End If

                If Trim(.Tables("BASE").Rows(0).Item("B18B") & vbNullString) = "2" Then

                    retval = retval & ";" & "18b" & ";"

                End If


            End If
		End With
		
		Call RS.Dispose
		' The result is Nothing when no row came back or no value equalled "2".
		GetPPOSectionBInOutMaxPlanEntry = retval
		
		Exit Function
		
GetPPOSectionBInOutMaxPlanError: 
		' On failure an empty string is returned and the user sees the error message. Callers get
		' no exception.
		GetPPOSectionBInOutMaxPlanEntry = vbNullString
		
		' RS is still Nothing if OpenRecordset itself failed, hence the check before Dispose.
		If Not RS Is Nothing Then Call RS.Dispose
		
		Call Share.MsgBox("An error has occurred in GetPPOSectionBInOutMaxPlanEntry.  Please see your System Administrator for Assistance." & vbCrLf & "Error:" & Err.Description & " (" & Err.Number & ")")
		
	End Function
	
	Private Function HasZeroMOOP_DSNP(ByVal inSection As String) As Boolean
		Dim RS As DataSet
		Dim zeroMOOP As Boolean = False
		
		HasZeroMOOP_DSNP = False
		
		On Error GoTo HasZeroMOOP_DSNPError
		
		' Outside Section D, the saved Section D row is read from the database. In Section D, the
		' on-screen values are used instead, because they may differ from what is saved.
		If inSection <> "D" Then 'Get answer from DB if Section D has not been entered yet in PCMS
			RS = Transaction.OpenRecordset("select * from pbpd where qid = '" & Replace(PublicDeclares.de_public.public_de_qid, "'", "''") & "'", basPBPShare.PBPDataConn, Nothing)
			With RS

                If .Tables("BASE").Rows.Count > 0 Then

                    ' VB's And binds tighter than Or, so each line is one pair: its type field is
                    ' filled and its amount is zero. Any one pair makes the result True. Val of ""
                    ' is 0, so a type of "1" with a blank amount counts as zero.
                    If Trim(.Tables("BASE").Rows(0).Item("PBP_D_MAXENR_OOPC_TYPE") & vbNullString) <> vbNullString And Val(Trim(.Tables("BASE").Rows(0).Item("PBP_D_MAXENR_OOPC_AMT") & vbNullString)) = 0 Or _
                    Trim(.Tables("BASE").Rows(0).Item("PBP_D_OUT_POCKET_AMT_TYPE") & vbNullString) <> vbNullString And Val(Trim(.Tables("BASE").Rows(0).Item("PBP_D_OUT_POCKET_AMT") & vbNullString)) = 0 Or _
                    Trim(.Tables("BASE").Rows(0).Item("PBP_D_OON_MAX_ENR_OOPC_TYPE") & vbNullString) <> vbNullString And Val(Trim(.Tables("BASE").Rows(0).Item("PBP_D_OON_MAX_ENR_OOPC_AMT") & vbNullString)) = 0 Or _
                    Trim(.Tables("BASE").Rows(0).Item("PBP_D_COMB_MAX_ENR_AMT_TYPE") & vbNullString) <> vbNullString And Val(Trim(.Tables("BASE").Rows(0).Item("PBP_D_COMB_MAX_ENR_AMT") & vbNullString)) = 0 Then
                        zeroMOOP = True
                    End If

                End If
			End With
			
			' If no Section D row exists yet, zeroMOOP stays False.
			Call RS.Dispose
		Else
			' This branch needs all four on-screen amounts to be zero and ignores the type fields,
			' so it can give a different answer than the database branch for the same data.
			If Val(GetValidateValue("PBP_D_MAXENR_OOPC_AMT")) = 0 And Val(GetValidateValue("PBP_D_OUT_POCKET_AMT")) = 0 And Val(GetValidateValue("PBP_D_OON_MAX_ENR_OOPC_AMT")) = 0 And Val(GetValidateValue("PBP_D_COMB_MAX_ENR_AMT")) = 0 Then
				zeroMOOP = True
			End If
		End If
		
		HasZeroMOOP_DSNP = zeroMOOP
		
		Exit Function
		
HasZeroMOOP_DSNPError: 
		' Any error yields False after the message is shown.
		HasZeroMOOP_DSNP = False
		
		If Not RS Is Nothing Then Call RS.Dispose
		
		Call Share.MsgBox("An error has occurred in HasZeroMOOP_DSNP.  Please see your System Administrator for Assistance." & vbCrLf & "Error:" & Err.Description & " (" & Err.Number & ")")
		
	End Function

	''' <summary>
	''' Fills three parallel arrays so that one index gives a deductible field name, its section,
	''' and its subsection. The caller must size all three arrays to at least 40 elements, indices 0
	''' through 39.
	''' </summary>
	Public Sub Get_SectionB_Deductible_Validation_Fields(ByVal inFromWhere As String, ByRef SynchDeductBD() As String, ByRef SynchDeductSec() As String, ByRef SynchDeductSubSec() As String)
		'Out of Area or routine BD_Deductible Synchronization checks in Send Emails
		
		SynchDeductBD(0) = "blank"
		SynchDeductBD(1) = "PBP_B1A_DED_YN"
		SynchDeductBD(2) = "PBP_B1A_DED_YN_BONLY"
		SynchDeductBD(3) = "PBP_B1B_DED_YN"
		SynchDeductBD(4) = "PBP_B1B_DED_YN_BONLY"
		SynchDeductBD(5) = "PBP_B2_DED_YN"
		SynchDeductBD(6) = "PBP_B2_DED_YN_BONLY"
		SynchDeductBD(7) = "PBP_B3_DED_YN"
		SynchDeductBD(8) = "PBP_B5_DED_YN"
		SynchDeductBD(9) = "PBP_B6_DED_YN"
		SynchDeductBD(10) = "PBP_B7A_DED_YN"
		SynchDeductBD(11) = "PBP_B7B_DED_YN"
		SynchDeductBD(12) = "PBP_B7C_DED_YN"
		SynchDeductBD(13) = "PBP_B7D_DED_YN"
		SynchDeductBD(14) = "PBP_B7E_DED_YN"
		' This slot is indexed by a named constant rather than a literal. The same constant is
		' used in all three arrays, which keeps the rows aligned.
		SynchDeductBD(cADDITIONALGapGenBrandPCT) = "PBP_B7F_DED_YN"
		SynchDeductBD(16) = "PBP_B7G_DED_YN"
		SynchDeductBD(17) = "PBP_B7H_DED_YN"
		SynchDeductBD(18) = "PBP_B7I_DED_YN"
		SynchDeductBD(19) = "PBP_B7J_DED_YN"
		SynchDeductBD(20) = "PBP_B7K_DED_YN"
		SynchDeductBD(21) = "PBP_B8A_DED_YN"
		SynchDeductBD(22) = "PBP_B8B_DED_YN"
		SynchDeductBD(23) = "PBP_B9A_DED_YN"
		SynchDeductBD(24) = "PBP_B9B_DED_YN"
		SynchDeductBD(25) = "PBP_B9C_DED_YN"
		SynchDeductBD(26) = "PBP_B9D_DED_YN"
		SynchDeductBD(27) = "PBP_B10A_DED_YN"
		SynchDeductBD(28) = "PBP_B11A_DED_YN"
		SynchDeductBD(29) = "PBP_B11B_DED_YN"
		SynchDeductBD(30) = "PBP_B11C_DED_YN"
		SynchDeductBD(31) = "PBP_B12_DED_YN"
		SynchDeductBD(32) = "PBP_B14D_DED_YN"
		SynchDeductBD(33) = "PBP_B14E_DED_YN"
		SynchDeductBD(34) = "PBP_B16B_DED_YN"
		SynchDeductBD(35) = "PBP_B17A_DED_YN"
		SynchDeductBD(36) = "PBP_B17B_DED_YN"
		SynchDeductBD(37) = "PBP_B18A_DED_YN"
		' Like the earlier constant-indexed slot, Num13HOtherCats indexes the same row in all
		' three arrays, so it must be changed in all three together.
		SynchDeductBD(Num13HOtherCats) = "PBP_B20_DED_YN"
		SynchDeductBD(39) = "MRX_B_DED_YN"
		
		' Each section here must stay at the same index as its field above. For example, index 39
		' pairs MRX_B_DED_YN with section B15 and subsection B15.
		SynchDeductSec(0) = "blank"
		SynchDeductSec(1) = "B1"
		SynchDeductSec(2) = "B1"
		SynchDeductSec(3) = "B1"
		SynchDeductSec(4) = "B1"
		SynchDeductSec(5) = "B2"
		SynchDeductSec(6) = "B2"
		SynchDeductSec(7) = "B3"
		SynchDeductSec(8) = "B5"
		SynchDeductSec(9) = "B6"
		SynchDeductSec(10) = "B7"
		SynchDeductSec(11) = "B7"
		SynchDeductSec(12) = "B7"
		SynchDeductSec(13) = "B7"
		SynchDeductSec(14) = "B7"
		SynchDeductSec(cADDITIONALGapGenBrandPCT) = "B7"
		SynchDeductSec(16) = "B7"
		SynchDeductSec(17) = "B7"
		SynchDeductSec(18) = "B7"
		SynchDeductSec(19) = "B7"
		SynchDeductSec(20) = "B7"
		SynchDeductSec(21) = "B8"
		SynchDeductSec(22) = "B8"
		SynchDeductSec(23) = "B9"
		SynchDeductSec(24) = "B9"
		SynchDeductSec(25) = "B9"
		SynchDeductSec(26) = "B9"
		SynchDeductSec(27) = "B10"
		SynchDeductSec(28) = "B11"
		SynchDeductSec(29) = "B11"
		SynchDeductSec(30) = "B11"
		SynchDeductSec(31) = "B12"
		SynchDeductSec(32) = "B14"
		SynchDeductSec(33) = "B14"
		SynchDeductSec(34) = "B16"
		SynchDeductSec(35) = "B17"
		SynchDeductSec(36) = "B17"
		SynchDeductSec(37) = "B18"
		SynchDeductSec(Num13HOtherCats) = "B20"
		SynchDeductSec(39) = "B15"
		
		' Index 0 holds the placeholder "blank" in every array, so real entries run from index 1.
		SynchDeductSubSec(0) = "blank"
		SynchDeductSubSec(1) = "B1A"
		SynchDeductSubSec(2) = "B1A"
		SynchDeductSubSec(3) = "B1B"
		SynchDeductSubSec(4) = "B1B"
		SynchDeductSubSec(5) = "B2"
		SynchDeductSubSec(6) = "B2"
		SynchDeductSubSec(7) = "B3"
		SynchDeductSubSec(8) = "B5"
		SynchDeductSubSec(9) = "B6"
		SynchDeductSubSec(10) = "B7A"
		SynchDeductSubSec(11) = "B7B"
		SynchDeductSubSec(12) = "B7C"
		SynchDeductSubSec(13) = "B7D"
		SynchDeductSubSec(14) = "B7E"
		SynchDeductSubSec(cADDITIONALGapGenBrandPCT) = "B7F"
		SynchDeductSubSec(16) = "B7G"
		SynchDeductSubSec(17) = "B7H"
		SynchDeductSubSec(18) = "B7I"
		SynchDeductSubSec(19) = "B7J"
		SynchDeductSubSec(20) = "B7K"
		SynchDeductSubSec(21) = "B8A"
		SynchDeductSubSec(22) = "B8B"
		SynchDeductSubSec(23) = "B9A"
		SynchDeductSubSec(24) = "B9B"
		SynchDeductSubSec(25) = "B9C"
		SynchDeductSubSec(26) = "B9D"
		SynchDeductSubSec(27) = "B10A"
		SynchDeductSubSec(28) = "B11A"
		SynchDeductSubSec(29) = "B11B"
		SynchDeductSubSec(30) = "B11C"
		SynchDeductSubSec(31) = "B12"
		SynchDeductSubSec(32) = "B14D"
		SynchDeductSubSec(33) = "B14E"
		SynchDeductSubSec(34) = "B16B"
		SynchDeductSubSec(35) = "B17A"
		SynchDeductSubSec(36) = "B17B"
		SynchDeductSubSec(37) = "B18A"
		SynchDeductSubSec(Num13HOtherCats) = "B20"
		SynchDeductSubSec(39) = "B15"
		
	End Sub
	
End Module
