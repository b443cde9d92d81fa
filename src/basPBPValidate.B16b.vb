' Validates the B16b benefit entries and appends warnings to the caller's ErrorCollection through
' Fill_Warn_Array. When the section is "D" and a step-up value is supplied, it checks that a
' benefit is described, that each filled amount field holds "3", and that no coinsurance or copay
' data is entered for the fields marked MC. Otherwise it runs the optional-benefit checks when the
' standard bid flag for "D" is "1". Both paths end with the shared cost-sharing validation.
Imports PBP2022.basCategoryLookup
Imports PBP2022.basEnum
Imports PBP2022.basValidate

Partial Module basPBPValidate
    Private Sub ValidateB16b(locstepup As String, section As String, locvars As Collection, ByRef ErrorCollection As Collection)
        ' A runtime error in any step jumps to eerror, so later checks, including cost sharing,
        ' are skipped while warnings already added stay in ErrorCollection.
        On Error GoTo eerror
        ' A blank locstepup, or any section other than "D", sends control to the bid-flag branch
        ' instead.
        If section = "D" And locstepup <> vbNullString Then
            If Trim(GetValidateValue("PBP_B16B_BENDESC_YN")) <> "1" Then
                Fill_Warn_Array(locvars, "PBP_B16B_BENDESC_YN", "Must equal Yes.  At least one Optional Step-Up benefit must be defined if optional benefit category is selected on Opt Sup Benefits Screen 2.", errormsgtype, ErrorCollection, Nothing)
            End If

            ' Blank amount fields pass; each non-blank one that is not "3" gets its own errstepup
            ' warning, so these seven checks can add up to seven warnings.
            If Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_ES")) <> vbNullString And Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_ES")) <> "3" Then _
              Fill_Warn_Array(locvars, "PBP_B16B_BENDESC_AMO_ES", errstepup, errormsgtype, ErrorCollection, Nothing)

            If Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_DS")) <> vbNullString And Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_DS")) <> "3" Then _
              Fill_Warn_Array(locvars, "PBP_B16B_BENDESC_AMO_DS", errstepup, errormsgtype, ErrorCollection, Nothing)

            If Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_RS")) <> vbNullString And Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_RS")) <> "3" Then _
              Fill_Warn_Array(locvars, "PBP_B16B_BENDESC_AMO_RS", errstepup, errormsgtype, ErrorCollection, Nothing)

            If Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_END")) <> vbNullString And Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_END")) <> "3" Then _
                    Fill_Warn_Array(locvars, "PBP_B16B_BENDESC_AMO_END", errstepup, errormsgtype, ErrorCollection, Nothing)

            If Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_PERI")) <> vbNullString And Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_PERI")) <> "3" Then _
              Fill_Warn_Array(locvars, "PBP_B16B_BENDESC_AMO_PERI", errstepup, errormsgtype, ErrorCollection, Nothing)

            If Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_EXT")) <> vbNullString And Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_EXT")) <> "3" Then _
                    Fill_Warn_Array(locvars, "PBP_B16B_BENDESC_AMO_EXT", errstepup, errormsgtype, ErrorCollection, Nothing)

            If Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_POO")) <> vbNullString And Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_POO")) <> "3" Then _
              Fill_Warn_Array(locvars, "PBP_B16B_BENDESC_AMO_POO", errstepup, errormsgtype, ErrorCollection, Nothing)

            ' Only the second character of the EHC value is tested. For "01", Mid gives "1", the
            ' test string is "10", which contains "1", so it warns. For "1", Mid gives "", the
            ' test string is "0", so it passes. The ElseIf chain adds at most one coinsurance
            ' warning, checking EHC first, then the minimum, then the maximum.
            If InStr(Mid(Trim(GetValidateValue("PBP_B16B_COINS_EHC")) & "", 2, 1) & "0", "1") > 0 Then
                Fill_Warn_Array(locvars, "PBP_B16B_COINS_EHC", MCStepUpCoinsError, errormsgtype, ErrorCollection, Nothing)
            ElseIf Trim(GetValidateValue("PBP_B16B_COINS_PCT_MC_MIN") & "") <> vbNullString Then
                Fill_Warn_Array(locvars, "PBP_B16B_COINS_PCT_MC_MIN", MCStepUpCoinsError, errormsgtype, ErrorCollection, Nothing)
            ElseIf Trim(GetValidateValue("PBP_B16B_COINS_PCT_MC_MAX") & "") <> vbNullString Then
                Fill_Warn_Array(locvars, "PBP_B16B_COINS_PCT_MC_MAX", MCStepUpCoinsError, errormsgtype, ErrorCollection, Nothing)
            End If
            ' Uses the same second-character test and single-warning order as the coinsurance
            ' block, applied to the copay fields.
            If InStr(Mid(Trim(GetValidateValue("PBP_B16B_COPAY_EHC")) & "", 2, 1) & "0", "1") > 0 Then
                Fill_Warn_Array(locvars, "PBP_B16B_COPAY_EHC", MCStepUpCopayError, errormsgtype, ErrorCollection, Nothing)
            ElseIf Trim(GetValidateValue("PBP_B16B_COPAY_AMT_MC_MIN") & "") <> vbNullString Then
                Fill_Warn_Array(locvars, "PBP_B16B_COPAY_AMT_MC_MIN", MCStepUpCopayError, errormsgtype, ErrorCollection, Nothing)
            ElseIf Trim(GetValidateValue("PBP_B16B_COPAY_AMT_MC_MAX") & "") <> vbNullString Then
                Fill_Warn_Array(locvars, "PBP_B16B_COPAY_AMT_MC_MAX", MCStepUpCopayError, errormsgtype, ErrorCollection, Nothing)
            End If
        Else
            Dim bidflag As String = GetStandardBidFlag("D")
            If bidflag = "1" Then
                ValidateOptionalBenefits(locvars, "B16B", ErrorCollection)
            End If
        End If
        ' Runs after either branch, so cost sharing is checked whenever no error occurred earlier.
        Dim benefit As New clsB16(c.B16b)
        benefit.ValidateCostSharing(locvars, ErrorCollection, section)
        ' Keeps a normal finish from falling into the error handler.
        Exit Sub
eerror:
        ' The error is shown but not raised again, so the caller gets no signal beyond the message
        ' box.
        Share.MsgBox("An error occurred in PBPerrordll (General) ValidateB16b.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
    End Sub
End Module
