' Checks the B18 benefit category of the current plan and adds warnings and errors to
' ErrorCollection through Fill_Warn_Array. When locstepup is blank it first runs general checks:
' ValidateBD, or ValidateBD2 only if ValidateBD returns "NO"; ValidateBC4 and ValidateBD5
' depending on the plan type read from row 0 of the PBP screenset table; ValidateBC; and VBID
' checks. Outside section D it then checks the maximum-cost flags and optional benefits. Two later
' blocks handle B18a and B18b, each ending with clsB18 cost-sharing validation. In section D only
' the block named by locstepup, STEP18A or STEP18B, runs, with extra step-up field checks.
Imports Softrams.AccessHelper.CommonRoutines

Partial Module basPBPValidate

    Private Sub ValidateB18(ByVal locstepup As String, ByVal section As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection)

        ' Any runtime error, such as the PBP table having no row 0, skips the remaining checks and
        ' shows a message instead of raising it; messages already added to ErrorCollection remain.
        On Error GoTo PROC_ERR

        Dim locReturn As String
        Dim locPT As String
        Dim locVBID As String

        ' A blank locstepup marks a normal pass; the general checks in this block run only then.
        If locstepup = "" Then
            locReturn = ValidateBD("B18")
            ' "NO" means nothing to report; any other return value is itself the warning text.
            If locReturn <> "NO" Then
                Call Fill_Warn_Array(locvars, Nothing, locReturn, warnmsgtype, ErrorCollection, Nothing)
            Else
                locReturn = ValidateBD2("B18")
                If locReturn <> "NO" Then
                    Call Fill_Warn_Array(locvars, Nothing, locReturn, warnmsgtype, ErrorCollection, Nothing)
                End If
            End If

            locPT = Nothing
            Dim plandata As DataRow = PublicDeclares.ScreensetRecordSets("PBP").zDataTable.rows(0)
            ' Appending "" turns a DBNull field into an empty string, so Trim and the string
            ' comparisons below don't fail on nulls.
            locPT = Trim(plandata("PBP_A_PLAN_TYPE") & "")
            locVBID = Trim(plandata("PBP_A_VBID_INDICATOR") & "")

            ' Wrapping both the list and the value in semicolons matches whole codes only: "04"
            ' matches, but "4" does not, because ";4;" is not in the list. The return of
            ' ValidateBC4 is not acted on here.
            If InStr(";04;31;44;47;", ";" & locPT & ";") > 0 Then
                locReturn = ValidateBC4("B18", locvars, ErrorCollection)
                If locReturn <> "NO" Then
                End If
            End If

            locReturn = Nothing
            ' locBCErrorMessage is cleared before ValidateBC gets it; when ValidateBC returns
            ' anything but "NO", that variable's content, not locReturn, is reported.
            locBCErrorMessage = Nothing
            locReturn = ValidateBC("B18", locBCErrorMessage)
            If locReturn <> "NO" Then
                Call Fill_Warn_Array(locvars, Nothing, locBCErrorMessage, warnmsgtype, ErrorCollection, Nothing)
            End If

            ' Code 47 is in both lists, so plan type 47 gets both ValidateBC4 and ValidateBD5.
            If InStr(";47;48;", ";" & locPT & ";") > 0 Then
                locReturn = ValidateBD5("B18", locvars, ErrorCollection)
                If locReturn <> "NO" Then
                End If
            End If

            If locVBID = "1" Then
                ValidateVBID("B18")
                ValidateB19a_PartCBenefits_CostSharing("B18", locvars, ErrorCollection)
            End If

        End If

        ' Section D is the step-up pass; these cross-field checks apply to every other section.
        If section <> "D" Then

            ' If the B18b maximum plan type is "1", the B18a maximum plan flag must be "1". For
            ' example, B18b type "1" with B18a flag "2" raises an error on PBP_B18A_MAXPLAN_YN.
            If Trim(GetValidateValue("PBP_B18B_MAXPLAN_TYPE")) = "1" Then
                If Trim(GetValidateValue("PBP_B18A_MAXPLAN_YN")) <> "1" Then
                    Call Fill_Warn_Array(locvars, "PBP_B18A_MAXPLAN_YN", "Must be Yes if Hearing Aids Maximum Plan Benefit Coverage Cost is covered under Hearing Exams Maximum Plan Benefit Coverage Cost.", errormsgtype, ErrorCollection, Nothing)
                End If
            End If
            If Trim(GetValidateValue("PBP_B18B_MAXENR_TYPE")) = "1" Then
                If Trim(GetValidateValue("PBP_B18A_MAXENR_YN")) <> "1" Then
                    Call Fill_Warn_Array(locvars, "PBP_B18A_MAXENR_YN", "Must be Yes if Hearing Aids Maximum Enrollee Out-of-Pocket Cost is covered under Hearing Exams Maximum Enrollee Out-of-Pocket Cost.", errormsgtype, ErrorCollection, Nothing)
                End If
            End If
            ' Optional benefits are validated only when the standard bid flag for "D" is "1".
            Dim locbdata As String = GetStandardBidFlag("D")
            If locbdata = "1" Then
                Call ValidateOptionalBenefits(locvars, "B18", ErrorCollection)
            End If

        End If

        ' Runs for every non-D section, and in section D only for STEP18A; the B18b block below
        ' follows the same rule with STEP18B.
        If section <> "D" _
            Or (section = "D" And locstepup = "STEP18A") Then

            If section = "D" Then
                If Trim(GetValidateValue("PBP_B18A_BENDESC_YN")) <> "1" Then
                    Call Fill_Warn_Array(locvars, "PBP_B18A_BENDESC_YN", "Must equal Yes.  At least one Optional Step-Up benefit must be defined if optional benefit category is selected on Opt Sup Benefits Screen 2.", errormsgtype, ErrorCollection, Nothing)
                End If

                ' An empty amount-type field passes; any other value except "3" is flagged with
                ' errstepup.
                If Trim(GetValidateValue("PBP_B18A_BENDESC_AMO_RHT")) <> Nothing And Trim(GetValidateValue("PBP_B18A_BENDESC_AMO_RHT")) <> "3" Then
                    Call Fill_Warn_Array(locvars, "PBP_B18A_BENDESC_AMO_RHT", errstepup, errormsgtype, ErrorCollection, Nothing)
                End If

                If Trim(GetValidateValue("PBP_B18A_BENDESC_AMO_FHA")) <> Nothing And Trim(GetValidateValue("PBP_B18A_BENDESC_AMO_FHA")) <> "3" Then
                    Call Fill_Warn_Array(locvars, "PBP_B18A_BENDESC_AMO_FHA", errstepup, errormsgtype, ErrorCollection, Nothing)
                End If

                ' Takes the second character of the EHC field and appends "0". "01" gives "10",
                ' which contains "1", so it is an error. "1" or an empty field gives "0", so it is
                ' not. Only when there is no error is the first filled coinsurance field flagged.
                If InStr(Mid(Trim(GetValidateValue("PBP_B18A_COINS_EHC")) & "", 2, 1) & "0", "1") > 0 Then
                    Call Fill_Warn_Array(locvars, "PBP_B18A_COINS_EHC", MCStepUpCoinsError, errormsgtype, ErrorCollection, Nothing)
                Else
                    If Trim(GetValidateValue("PBP_B18A_MED_COINS_PCT") & "") <> Nothing Then
                        Call Fill_Warn_Array(locvars, "PBP_B18A_MED_COINS_PCT", MCStepUpCoinsError, errormsgtype, ErrorCollection, Nothing)
                    ElseIf Trim(GetValidateValue("PBP_B18A_MED_COINS_PCT_MAX") & "") <> Nothing Then
                        Call Fill_Warn_Array(locvars, "PBP_B18A_MED_COINS_PCT_MAX", MCStepUpCoinsError, errormsgtype, ErrorCollection, Nothing)
                    End If
                End If

                ' Same test as coinsurance. A second character of "1" in the copay EHC field is an
                ' error; otherwise the first filled copay amount or maximum is flagged.
                If InStr(Mid(Trim(GetValidateValue("PBP_B18A_COPAY_EHC")) & "", 2, 1) & "0", "1") > 0 _
                        Then
                    Call Fill_Warn_Array(locvars, "PBP_B18A_COPAY_EHC", MCStepUpCopayError, errormsgtype, ErrorCollection, Nothing)
                Else
                    If Trim(GetValidateValue("PBP_B18A_COPAY_AMT") & "") <> Nothing Then
                        Call Fill_Warn_Array(locvars, "PBP_B18A_COPAY_AMT", MCStepUpCopayError, errormsgtype, ErrorCollection, Nothing)
                    ElseIf Trim(GetValidateValue("PBP_B18A_MED_COPAY_AMT_MAX") & "") <> Nothing Then
                        Call Fill_Warn_Array(locvars, "PBP_B18A_MED_COPAY_AMT_MAX", MCStepUpCopayError, errormsgtype, ErrorCollection, Nothing)
                    End If
                End If
            End If
            ' B18a cost sharing runs after the step-up checks, both in section D and outside it.
            Dim objB18 As New clsB18(basCategoryLookup.c.B18a)
            objB18.ValidateCostSharing(locvars, ErrorCollection, section)
        End If
        If section <> "D" _
            Or (section = "D" And locstepup = "STEP18B") Then
            If section = "D" Then
                If Trim(GetValidateValue("PBP_B18B_BENDESC_YN")) <> "1" Then
                    Call Fill_Warn_Array(locvars, "PBP_B18B_BENDESC_YN", "Must equal Yes.  At least one Optional Step-Up benefit must be defined if optional benefit category is selected on Opt Sup Benefits Screen 2.", errormsgtype, ErrorCollection, Nothing)
                End If
                If Trim(GetValidateValue("PBP_B18B_BENDESC_AMO_AT")) <> Nothing _
                And Trim(GetValidateValue("PBP_B18B_BENDESC_AMO_AT")) <> "3" Then
                    Call Fill_Warn_Array(locvars, "PBP_B18B_BENDESC_AMO_AT", errstepup, errormsgtype, ErrorCollection, Nothing)
                End If
                If Trim(GetValidateValue("PBP_B18B_BENDESC_AMO_IE")) <> Nothing _
                And Trim(GetValidateValue("PBP_B18B_BENDESC_AMO_IE")) <> "3" Then
                    Call Fill_Warn_Array(locvars, "PBP_B18B_BENDESC_AMO_IE", errstepup, errormsgtype, ErrorCollection, Nothing)
                End If
                If Trim(GetValidateValue("PBP_B18B_BENDESC_AMO_OE")) <> Nothing _
                And Trim(GetValidateValue("PBP_B18B_BENDESC_AMO_OE")) <> "3" Then
                    Call Fill_Warn_Array(locvars, "PBP_B18B_BENDESC_AMO_OE", errstepup, errormsgtype, ErrorCollection, Nothing)
                End If
                If Trim(GetValidateValue("PBP_B18B_BENDESC_AMO_OTE")) <> Nothing _
                And Trim(GetValidateValue("PBP_B18B_BENDESC_AMO_OTE")) <> "3" Then
                    Call Fill_Warn_Array(locvars, "PBP_B18B_BENDESC_AMO_OTE", errstepup, errormsgtype, ErrorCollection, Nothing)
                End If
            End If
            ' B18b cost sharing uses the same class, built for the B18b category.
            Dim objB18 As New clsB18(basCategoryLookup.c.B18b)
            objB18.ValidateCostSharing(locvars, ErrorCollection, section)
        End If
        ' Stops normal completion from falling through into the error handler.
        Exit Sub

PROC_ERR:
        ' Err.Description is shown so the cause reaches the user; ValidateB18 itself returns
        ' normally after this.
        Share.MsgBox("An error occurred in PBPerrordll (General) ValidateB18.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
    End Sub

End Module
