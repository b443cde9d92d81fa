' Runs data-entry edits for benefit categories B16 and B17 and records each failure by passing a
' field name, message and message type to Fill_Warn_Array, which collects them in ErrorCollection.
' ValidateB16 only chooses which of ValidateB16a and ValidateB16b to run. ValidateB17 runs
' plan-level edits when locstepup is empty and cross-field checks outside section D. It then runs
' step-up field checks for section D and finishes each subpart with clsB17 cost-sharing
' validation. Both routines trap runtime errors, show a message box, and return with whatever
' messages were already added.
Partial Module basPBPValidate

    '----------------------------------------------------
    'validate benefit B16
    '----------------------------------------------------
    Private Sub ValidateB16(ByVal locstepup As String, ByVal section As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection)
        ' If an error is raised, the remaining checks are skipped, but messages already added to
        ' ErrorCollection stay there.
        On Error GoTo Err_Handler


        '-- bid/sb data
        If section <> "D" Then
            ' Outside section D, both subparts are validated on every call, a before b, whatever
            ' locstepup holds. ValidateB16a takes locstepup as its last argument, while
            ' ValidateB16b takes it first.
            Call ValidateB16a(section, locvars, ErrorCollection, locstepup)
            Call ValidateB16b(locstepup, section, locvars, ErrorCollection)
        Else
            ' In section D, at most one subpart runs, chosen by the step-up name. Any other value,
            ' such as "" or "STEP17A", runs neither.
            If section = "D" And locstepup = "STEP16A" Then
                Call ValidateB16a(section, locvars, ErrorCollection, locstepup)
            ElseIf section = "D" And locstepup = "STEP16B" Then
                Call ValidateB16b(locstepup, section, locvars, ErrorCollection)
            End If
        End If

        Exit Sub

Err_Handler:

        Call MsgBox("An error occurred in PBPerrordll (General) ValidateB16.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
        Exit Sub


    End Sub
    '----------------------------------------------------
    'validate benefit B17
    '----------------------------------------------------
    Private Sub ValidateB17(ByVal locstepup As String, ByVal section As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection)
        ' Same handling as in ValidateB16: an error ends the routine after a message box, keeping
        ' any messages already added.
        On Error GoTo Err_Handler

        Dim ReturnVar As String
        Dim vbid_flag As String
        Dim DataRow As DataRow
        Dim PT As String
#Region "Bleed Through Edits"
        'bleed though edits
        If locstepup = "" Then
            ' Bleed-through edits run only when locstepup is empty. A helper result other than
            ' "NO" is the message text itself. ValidateBD2 is consulted only when ValidateBD
            ' returned "NO", so at most one of the two warnings is added.
            ReturnVar = ValidateBD("B17")
            If ReturnVar <> "NO" Then
                Call Fill_Warn_Array(locvars, Nothing, ReturnVar, warnmsgtype, ErrorCollection)
            Else
                ReturnVar = ValidateBD2("B17")
                If ReturnVar <> "NO" Then
                    Call Fill_Warn_Array(locvars, Nothing, ReturnVar, warnmsgtype, ErrorCollection)
                End If
            End If
            PT = Nothing
            ' Only the first row of the PBP record set is read. If that table has no rows, rows(0)
            ' raises an error and control goes to Err_Handler.
            DataRow = PublicDeclares.ScreensetRecordSets("PBP").zDataTable.rows(0)
            PT = Trim(CStr(DataRow("PBP_A_PLAN_TYPE") & Nothing))
            vbid_flag = Trim(CStr(DataRow("PBP_A_VBID_INDICATOR") & Nothing))
            ' Each code is wrapped in semicolons so only whole codes match. For example, PT "04"
            ' gives ";04;", which is found, but PT "4" gives ";4;" and an empty PT gives ";;", and
            ' neither is found.
            If InStr(";04;31;44;47;", ";" & PT & ";") > 0 Then
                ReturnVar = ValidateBC4("B17", locvars, ErrorCollection)
                If ReturnVar <> "NO" Then
                    'this test was eliminated from edit specs 6/15/2010
                End If
            End If

            ' Location only decides whether to warn. The message added is locGroupHeader, which
            ' starts as "" before being handed to ValidateBC.
            Dim locGroupHeader, Location As String : locGroupHeader = ""
            Location = ValidateBC("B17", locGroupHeader)
            If Location <> "NO" Then
                Call Fill_Warn_Array(locvars, Nothing, locGroupHeader, warnmsgtype, ErrorCollection)
            End If

            ' This check runs only for plan types 47 and 48, which is a different list from the
            ' one used for ValidateBC4.
            If InStr(";47;48;", ";" & PT & ";") > 0 Then
                ReturnVar = ValidateBD5("B17", locvars, ErrorCollection)
                If ReturnVar <> "NO" Then
                    'this test is eliminated in CY2012 specs
                End If
            End If

            '----------------------------------------------------
            'new Part-C benefit validations
            '----------------------------------------------------
            If vbid_flag = "1" Then
                'If a VBID Model plan type, for the benefit, Screen 2 Benefit Indicator cannot equal to 0, or C.
                'IL:VBID1 occurs on every page so don't add a Warning message to every page, put on a Warning text on the first benefit which should be the Admin.
                Call ValidateVBID("B17")

                'call new benefit in edits
                Call ValidateB19a_PartCBenefits_CostSharing("B17", locvars, ErrorCollection)
            End If
            'end the new edits
        End If
#End Region
        ' These checks produce errors (errormsgtype), while the bleed-through edits above produce
        ' warnings (warnmsgtype). The optional-benefit check runs only when the flag returned for
        ' "D" is "1".
        If section <> "D" Then
            'dont check b17 for part D plans.
            Dim StandardizedBenefit As String = GetStandardBidFlag("D")
            If StandardizedBenefit = "1" Then Call ValidateOptionalBenefits(locvars, "B17", ErrorCollection)
            '------------------------------------------------------------------------------
            '  Opt Sup PBP_B17A_MAXPLAN_YN Must be Yes if Eyewear Maximum Plan Benefit Coverage Cost is covered under Eye Exams Maximum Plan Benefit Coverage Cost. 
            '------------------------------------------------------------------------------
            If Trim(GetValidateValue("PBP_B17B_MAXPLAN_TYPE") & Nothing) = "1" Then
                If Trim(GetValidateValue("PBP_B17A_MAXPLAN_YN") & Nothing) <> "1" Then
                    Call Fill_Warn_Array(locvars, "PBP_B17A_MAXPLAN_YN", "Must be Yes if Eyewear Maximum Plan Benefit Coverage Cost is covered under Eye Exams Maximum Plan Benefit Coverage Cost.", errormsgtype, ErrorCollection)
                End If
            End If

            ' The same rule applies to the enrollee out-of-pocket maximum: type "1" on 17b
            ' requires "1" on the 17a yes/no field.
            If Trim(GetValidateValue("PBP_B17B_MAXENR_TYPE") & Nothing) = "1" Then
                If Trim(GetValidateValue("PBP_B17A_MAXENR_YN") & Nothing) <> "1" Then
                    Call Fill_Warn_Array(locvars, "PBP_B17A_MAXENR_YN", "Must be Yes if Eyewear Maximum Enrollee Out-of-Pocket Cost is covered under Eye Exams Maximum Enrollee Out-of-Pocket Cost.", errormsgtype, ErrorCollection)
                End If
            End If

        End If
        ' Outside section D, this block and the 17b block below both run. In section D, only the
        ' subpart named by locstepup runs.
        If section <> "D" Or (section = "D" And locstepup = "STEP17A") Then
            'steps for 17a only
            If section = "D" Then
                If Trim(GetValidateValue("PBP_B17A_BENDESC_YN")) <> "1" Then
                    Call Fill_Warn_Array(locvars, "PBP_B17A_BENDESC_YN", "Must equal Yes.  An Optional Step-Up benefit must be defined if optional benefit category is selected on Opt Sup Benefit Screen 2.", errormsgtype, ErrorCollection)
                End If
                ' Comparing a String with Nothing tests for the empty string, so each amount field
                ' must be blank or "3". For example, "2" adds errstepup, while "" and "3" pass.
                If Trim(GetValidateValue("PBP_B17A_BENDESC_AMO_REX")) <> Nothing And Trim(GetValidateValue("PBP_B17A_BENDESC_AMO_REX")) <> "3" Then
                    Call Fill_Warn_Array(locvars, "PBP_B17A_BENDESC_AMO_REX", errstepup, errormsgtype, ErrorCollection)
                End If
                If Trim(GetValidateValue("PBP_B17A_BENDESC_AMO_OTHER")) <> Nothing And Trim(GetValidateValue("PBP_B17A_BENDESC_AMO_OTHER")) <> "3" Then
                    Call Fill_Warn_Array(locvars, "PBP_B17A_BENDESC_AMO_OTHER", errstepup, errormsgtype, ErrorCollection)
                End If
                ' Mid takes only the second character of the EHC value, so the test is true
                ' exactly when that character is "1". For example, "01" gives "10" and errors,
                ' "10" gives "00" and passes, and a value shorter than two characters gives "0"
                ' and passes. Because of the If/ElseIf chain, at most one of the three coinsurance
                ' errors is reported.
                If InStr(Mid(Trim(GetValidateValue("PBP_B17A_COINS_EHC") & Nothing), 2, 1) & "0", "1") > 0 Then
                    'error - should not allow step ups for medicare covered services
                    Call Fill_Warn_Array(locvars, "PBP_B17A_COINS_EHC", MCStepUpCoinsError, errormsgtype, ErrorCollection)
                ElseIf Trim(GetValidateValue("PBP_B17A_COINS_PCT_MC_MIN") & Nothing) <> Nothing Then
                    'if min percent is populated, error
                    Call Fill_Warn_Array(locvars, "PBP_B17A_COINS_PCT_MC_MIN", MCStepUpCoinsError, errormsgtype, ErrorCollection)
                ElseIf Trim(GetValidateValue("PBP_B17A_COINS_PCT_MC_MAX") & Nothing) <> Nothing Then
                    'if max percent is populated, error
                    Call Fill_Warn_Array(locvars, "PBP_B17A_COINS_PCT_MC_MAX", MCStepUpCoinsError, errormsgtype, ErrorCollection)
                End If
                ' The same second-character test and at-most-one error rule apply to copay, with
                ' min and max amounts checked only when EHC does not already fail.
                If InStr(Mid(Trim(GetValidateValue("PBP_B17A_COPAY_EHC") & Nothing), 2, 1) & "0", "1") > 0 Then
                    'error - should not allow step ups for medicare covered services
                    Call Fill_Warn_Array(locvars, "PBP_B17A_COPAY_EHC", MCStepUpCopayError, errormsgtype, ErrorCollection)
                ElseIf Trim(GetValidateValue("PBP_B17A_COPAY_AMT_MC_MIN") & Nothing) <> Nothing Then
                    'if min copay amount is populated, error
                    Call Fill_Warn_Array(locvars, "PBP_B17A_COPAY_AMT_MC_MIN", MCStepUpCopayError, errormsgtype, ErrorCollection)
                ElseIf Trim(GetValidateValue("PBP_B17A_COPAY_AMT_MC_MAX") & Nothing) <> Nothing Then
                    'if max copay amount is populated, error
                    Call Fill_Warn_Array(locvars, "PBP_B17A_COPAY_AMT_MC_MAX", MCStepUpCopayError, errormsgtype, ErrorCollection)
                End If
            End If
            ' A separate clsB17 instance is built for each subpart from its category constant. The
            ' section is passed on to the cost-sharing checks.
            Dim B17a As New clsB17(basCategoryLookup.c.B17a)
            B17a.ValidateCostSharing(locvars, ErrorCollection, section)

        End If
        ' In section D, this block runs only on STEP17B, so STEP17A and STEP17B never validate the
        ' same subpart twice in one call.
        If section <> "D" Or (section = "D" And locstepup = "STEP17B") Then
            'steps for 17b only
            If section = "D" Then
                If Trim(GetValidateValue("PBP_B17B_BENDESC_YN")) <> "1" Then
                    Call Fill_Warn_Array(locvars, "PBP_B17B_BENDESC_YN", "Must equal Yes.  At least one Optional Step-Up benefit must be defined if optional benefit category is selected on Opt Sup Benefits Screen 2.", errormsgtype, ErrorCollection)
                End If
                ' The five 17b amount fields follow the same blank-or-"3" rule used for 17a.
                If Trim(GetValidateValue("PBP_B17B_BENDESC_AMO_CL")) <> Nothing And Trim(GetValidateValue("PBP_B17B_BENDESC_AMO_CL")) <> "3" Then
                    Call Fill_Warn_Array(locvars, "PBP_B17B_BENDESC_AMO_CL", errstepup, errormsgtype, ErrorCollection)
                End If
                If Trim(GetValidateValue("PBP_B17B_BENDESC_AMO_EGS")) <> Nothing And Trim(GetValidateValue("PBP_B17B_BENDESC_AMO_EGS")) <> "3" Then
                    Call Fill_Warn_Array(locvars, "PBP_B17B_BENDESC_AMO_EGS", errstepup, errormsgtype, ErrorCollection)
                End If
                If Trim(GetValidateValue("PBP_B17B_BENDESC_AMO_EGI")) <> Nothing And Trim(GetValidateValue("PBP_B17B_BENDESC_AMO_EGI")) <> "3" Then
                    Call Fill_Warn_Array(locvars, "PBP_B17B_BENDESC_AMO_EGI", errstepup, errormsgtype, ErrorCollection)
                End If
                If Trim(GetValidateValue("PBP_B17B_BENDESC_AMO_EGF")) <> Nothing And Trim(GetValidateValue("PBP_B17B_BENDESC_AMO_EGF")) <> "3" Then
                    Call Fill_Warn_Array(locvars, "PBP_B17B_BENDESC_AMO_EGF", errstepup, errormsgtype, ErrorCollection)
                End If
                If Trim(GetValidateValue("PBP_B17B_BENDESC_AMO_UPG")) <> Nothing And Trim(GetValidateValue("PBP_B17B_BENDESC_AMO_UPG")) <> "3" Then
                    Call Fill_Warn_Array(locvars, "PBP_B17B_BENDESC_AMO_UPG", errstepup, errormsgtype, ErrorCollection)
                End If
            End If
            Dim B17b As New clsB17(basCategoryLookup.c.B17b)
            B17b.ValidateCostSharing(locvars, ErrorCollection, section)


        End If

        ' This Exit Sub keeps a normal run from falling through into Err_Handler and showing a
        ' message box.
        Exit Sub

Err_Handler:

        Call MsgBox("An error occurred in PBPerrordll (General) ValidateB17.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
        Exit Sub


    End Sub

End Module
