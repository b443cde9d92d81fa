Partial Module basPBPValidate

    '###Code last modified for PBP2022.


    Private Sub ValidateB3(section As String, locvars As Collection, ByRef ErrorCollection As Collection, locstepup As String)
        Dim locErrMsg As String
        Dim locPlanRow As DataRow
        Dim locPlanType As String
        Dim locPrevSubCat As String = ""
        Dim locturnoffnewbenestatus As String
        Dim locVbidOpt As String

        Dim vClsB03 As clsB03

        'UPGRADE_NOTE: Object locNote_FieldName may not be destroyed until it is garbage collected.
        locNote_FieldName = Nothing

        ' Any runtime error, such as an empty PBP table at rows(0), shows a message box and skips
        ' the remaining checks. Messages already added stay in ErrorCollection.
        On Error GoTo ErrorHandler

        'Performs validation on plan data related to Section B -
        '  checks that all required fields are complete
        '  & if value are fine enters an E (edit) in the grid

        If locstepup = "" Then

            ' "NO" means nothing to report. ValidateBD2 runs only when ValidateBD passes, and both
            ' run only when locstepup is blank.
            locErrMsg = ValidateBD("B3")
            If locErrMsg <> "NO" Then
                Fill_Warn_Array(locvars, , locErrMsg, warnmsgtype, ErrorCollection)
            Else
                'this must be first b/c determines whether vbid only plan
                locErrMsg = ValidateBD2("B3")
                If locErrMsg <> "NO" Then
                    Fill_Warn_Array(locvars, , locErrMsg, warnmsgtype, ErrorCollection)
                End If
            End If

        End If

        locPlanRow = ScreensetRecordSets.item("PBP").zDataTable.rows(0)

        ' Appending "" turns a DBNull column into an empty string, so the comparisons below never
        ' see DBNull.
        locPlanType = locPlanRow.item(eVar(v.PBP_A_PLAN_TYPE)) & ""
        Dim IsMA As Boolean = True
        ' Here only types 18 and 19 are non-MA. Types 48 and 49 still get the copay caps below,
        ' whereas ValidateB4 and ValidateB5 also exclude 07, 48 and 49.
        If locPlanType = "18" Or locPlanType = "19" Then
            IsMA = False
        End If

        locVbidOpt = Trim(locPlanRow.item(eVar(v.PBP_A_VBID_INDICATOR)) & "")

        locPlanRow = Nothing

        'Added 6/11/10 -- If this is an FIDE SNP, will automatically check D3 if it is blank
        If locPlanType = "48" Or locPlanType = "49" Then
            locErrMsg = ValidateBD5("B3", locvars, ErrorCollection)
            If locErrMsg <> "NO" Then
                'can't happen at this time if they answer no then they will have to come back
                'and fix this one
            End If
        End If

        'validates B3 b/c actual reuluts of B3 don't end up correctly in the screen variable collection - locvars
        locErrMsg = ValidateBC("B3", locPrevSubCat)
        ' The message reported is locPrevSubCat, not the value returned by ValidateBC.
        If locErrMsg <> "NO" Then Fill_Warn_Array(locvars, , locPrevSubCat, warnmsgtype, ErrorCollection)

        'if locVbid ='1' then make sure no B19A (part C benefits are checkedon B3) are checked
        If locVbidOpt = "1" Then
            Call ValidateVBID("B3")
            ValidateB19a_PartCBenefits_CostSharing("B3", locvars, ErrorCollection)
        End If

        locturnoffnewbenestatus = GetStandardBidFlag("D")
        ' Optional benefits are validated only when the standard bid flag for "D" is "1".
        If locturnoffnewbenestatus = "1" Then
            ValidateOptionalBenefits(locvars, "B3", ErrorCollection)
        End If

        If IsMA = True Then

            'Check if B3_COPAY_AMT_MC_MAX_CRS is less than or equal to $50 for MA-only
            If Val(GetValidateValue("PBP_B3_COPAY_AMT_MC_MAX_CRS")) > 50 Then
                ' Copay caps are reported as errors, while the step-up checks above are warnings.
                Fill_Warn_Array(locvars, "PBP_B3_COPAY_AMT_MC_MAX_CRS", "Per CMS policy, a plan cannot have a Medicare-covered Cardiac Rehabilitation Services copayment greater than $" & 50 & ".", errormsgtype, ErrorCollection)
            End If

            If Val(GetValidateValue("PBP_B3_COPAY_AMT_MC_MAX_ICRS")) > 100 Then
                Fill_Warn_Array(locvars, "PBP_B3_COPAY_AMT_MC_MAX_ICRS", "Per CMS policy, a plan cannot have a Medicare-covered Intensive Cardiac Rehabilitation Services copayment greater than $" & 100 & ".", errormsgtype, ErrorCollection)
            End If

            'Check if B3_COPAY_AMT_MC_MAX_PRS is less than or equal to $30 for MA-only
            If Val(GetValidateValue("PBP_B3_COPAY_AMT_MC_MAX_PRS")) > 30 Then
                Fill_Warn_Array(locvars, "PBP_B3_COPAY_AMT_MC_MAX_PRS", "Per CMS policy, a plan cannot have a Medicare-covered Pulmonary Rehabilitation Services copayment greater than $" & 30 & ".", errormsgtype, ErrorCollection)
            End If

            If Val(GetValidateValue("PBP_B3_COPAY_AMT_MC_MAX_SETPAD")) > 30 Then
                Fill_Warn_Array(locvars, "PBP_B3_COPAY_AMT_MC_MAX_SETPAD", "Per CMS policy, a plan cannot have a Medicare-covered Supervised Exercise Therapy (SET) for Symptomatic Peripheral Artery Disease (PAD) Services copayment greater than $" & 30 & ".", errormsgtype, ErrorCollection)
            End If

        End If

        vClsB03 = New clsB03
        vClsB03.ValidateCostSharing(locvars, ErrorCollection, section)

        Exit Sub

ErrorHandler:
        MsgBox("An error occurred in PBPerrordll (General) ValidateB3.  " & _
              "Please see your System Administrator." & vbCrLf & vbCrLf & _
              "Error is:  " & Err.Description)
        Exit Sub

    End Sub

    Private Sub ValidateB4(section As String, locvars As Collection, ByRef ErrorCollection As Collection, locstepup As String)

        Dim locerrmsg As String
        Dim locPlanRow As DataRow
        Dim locPlanType As String
        Dim locturnoffnewbenestatus As String
        Dim locvbidopt As String

        Dim vclsB4a As clsB4a
        Dim vclsB4b As clsB4b
        Dim vclsB4c As clsB4c

        On Error GoTo ErrorHandler

        'Performs validation on plan data related to Section B -
        '  checks that all required fields are complete
        '  & if value are fine enters an E (edit) in the grid

        locPlanRow = ScreensetRecordSets.item("PBP").zDataTable.rows(0)

        locPlanType = locPlanRow.item(eVar(v.PBP_A_PLAN_TYPE)) & ""
        locvbidopt = Trim(locPlanRow.item(eVar(v.PBP_A_VBID_INDICATOR)) & "")

        locPlanRow = Nothing

        Dim IsMA As Boolean = True
        If locPlanType = "18" Or locPlanType = "07" Or locPlanType = "19" Or locPlanType = "48" Or locPlanType = "49" Then
            IsMA = False
        End If


        'FutureStateQM 2017-279 begin
        'when B4A_MAX_VISIT = 1, B4B_MAX_VISIT must equal 1 or blank, when B4A_MAX_VISIT = 1, B4B_MAX_VISIT must equal 1 or blank
        If GetValidateValue(v.PBP_B4A_MAX_VISIT) = "1" Then
            If ("18;19".Contains(locPlanType) = False) Then
                If GetValidateValue(v.PBP_B4B_MAX_VISIT) <> "1" And GetValidateValue(v.PBP_B4B_MAX_VISIT) <> "" Then
                    Fill_Warn_Array(ScreensetVars, v.PBP_B4A_MAX_VISIT, "Response required.", errormsgtype, ErrorCollection)
                End If
            End If
        End If

        If GetValidateValue(v.PBP_B4B_MAX_VISIT) = "1" Then
            If ("18;19".Contains(locPlanType) = False) Then
                If GetValidateValue(v.PBP_B4A_MAX_VISIT) = "" Then
                    Fill_Warn_Array(ScreensetVars, v.PBP_B4B_MAX_VISIT, "Response required.", errormsgtype, ErrorCollection)
                End If
            End If
        End If
        'FutureStateQM 2017-279 end

        If locstepup = "" Then

            locerrmsg = ValidateBD("B4")
            If locerrmsg <> "NO" Then
                Fill_Warn_Array(locvars, , locerrmsg, warnmsgtype, ErrorCollection)
            Else
                locerrmsg = ValidateBD2("B4")
                If locerrmsg <> "NO" Then
                    Fill_Warn_Array(locvars, , locerrmsg, warnmsgtype, ErrorCollection)
                End If
            End If

        End If

        'Added 6/11/10 -- If this is an FIDE SNP, will automatically check D3 if it is blank
        If locPlanType = "48" Or locPlanType = "49" Then
            locerrmsg = ValidateBD5("B4", locvars, ErrorCollection)
            If locerrmsg <> "NO" Then
                'can't happen at this time if they answer no then they will have to come back
                'and fix this one
            End If
        End If

        'if locVbid ='1' then make sure no B19A (part C benefits are checkedon B4) are checked
        If locvbidopt = "1" Then
            Call ValidateVBID("B4")
            ValidateB19a_PartCBenefits_CostSharing("B4", locvars, ErrorCollection)
        End If

        locturnoffnewbenestatus = GetStandardBidFlag("D")
        If locturnoffnewbenestatus = "1" Then
            ValidateOptionalBenefits(locvars, "B4", ErrorCollection)
        End If

        ' A B4B MOOP type of 1 means urgent care is counted under the emergency MOOP, so B4A must
        ' declare a MOOP of its own.
        If Trim(GetValidateValue("PBP_B4B_MAXENR_TYPE") & "") = "1" Then
            If Trim(GetValidateValue("PBP_B4A_MAXENR_YN") & "") <> "1" Then
                Fill_Warn_Array(locvars, "PBP_B4A_MAXENR_YN", "Must be Yes if Urgent Care Maximum Enrollee Out-of-Pocket Cost is covered under Emergency/Post-Stabilization Services Maximum Enrollee Out-of-Pocket Cost.", errormsgtype, ErrorCollection)
            End If
        End If

        ' Cost sharing is validated before the limit checks, which read subCats(0) from this same
        ' instance.
        vclsB4a = New clsB4a
        vclsB4a.ValidateCostSharing(locvars, ErrorCollection, section)

        'Check if the copayment amount is less than or equal to allowed cost limit
        'For B4A Emergency Care Section, the cost limit is different for value-added and mandatory supplemental benefits
        'Verify if the MOOP indicator is Y before doing this validation for B4A Emergency Care
        If IsMA = True Then
            Dim ElienNoted As Boolean = False
            Dim VolNoted As Boolean = False
            Call GetMoopType(ElienNoted, VolNoted)
            If ElienNoted Or VolNoted Then
                Dim locCostLimit As Integer
                ' ElienNoted wins when both flags are set, so the lower mandatory cap applies. The
                ' block is skipped when neither flag is set, so locCostLimit is never 0 here.
                If ElienNoted Then locCostLimit = cMOOPCostLimit_B4a_Emerg_Amt_Man Else If VolNoted Then locCostLimit = cMOOPCostLimit_B4a_Emerg_Amt_Vol

                ' Both overloads are called with the same cap. The first is given the max-visit
                ' field and the first subcategory title.
                vclsB4a.ValidateLimitCopay(v.PBP_B4A_MAX_VISIT, locCostLimit, vclsB4a.subCats(0).SubCatTitle, locvars, ErrorCollection)
                vclsB4a.ValidateLimitCopay(locCostLimit, locvars, ErrorCollection)
            End If
        End If

        vclsB4b = New clsB4b
        vclsB4b.ValidateCostSharing(locvars, ErrorCollection, section)
        If IsMA = True Then
            ' Unlike B4a, the urgent care cap runs for every MA plan regardless of MOOP type.
            vclsB4b.ValidateLimitCopay(v.PBP_B4B_MAX_VISIT, cMOOPCostLimit_B4b_Urgent_Amt_ManVol, vclsB4b.subCats(0).SubCatTitle, locvars, ErrorCollection)
            vclsB4b.ValidateLimitCopay(cMOOPCostLimit_B4b_Urgent_Amt_ManVol, locvars, ErrorCollection)
        End If

        'B4 is the same as B15 except B4C so deductFlag B4A, B4b good enought
        'Changed to B19b specific to columns B, D, E, F
        If ScreensetRecordSets("PBP").zdatatable.rows(0).item("STATUS_D") & "" = "3" _
         AndAlso (GetValidateValue("PBP_B4A_DEDUCT_YN") = "1" Or GetValidateValue("PBP_B4B_DEDUCT_YN") = "1") Then
            Dim locflag As Boolean = False
            ' Single quotes in the QID are doubled so that they cannot end the SQL string literal.
            Using ds4 As DataSet = OpenRecordset("SELECT PBP_D_ANN_DEDUCT_YN,PBP_D_ANN_DEDUCT_AMT_TYPE,PBP_D_ANN_DEDUCT_AMT,PBP_D_INN_DEDUCT_YN,PBP_D_INN_DEDUCT_PARTB_YN,PBP_D_INN_DEDUCT_AMT,PBP_D_COMB_DEDUCT_YN,PBP_D_COMB_DEDUCT_PARTB_YN,PBP_D_COMB_DEDUCT_AMT,PBP_D_NON_DEDUCT_YN,PBP_D_NON_DEDUCT_PARTB_YN,PBP_D_NON_DEDUCT_AMT FROM PBPD WHERE QID = '" & Replace(de_public.public_de_qid & "", "'", "''") & "'", PBPDataConn, Nothing)
                With ds4.Tables.Item(0)
                    ' With no PBPD row, locflag stays False, so the warnings fire and Section D is
                    ' marked incomplete.
                    If .Rows.Count > 0 Then
                        ' Any one of these four tests is enough to count a deductible as present.
                        ' For the type test, a blank value goes through Val to "0", which is not
                        ' in the ;1;2;3; list.
                        If Val(.Rows.Item(0).Item("PBP_D_ANN_DEDUCT_AMT") & "") > 0 OrElse ";1;2;3;".Contains(Trim(Val(.Rows.Item(0).Item("PBP_D_ANN_DEDUCT_AMT_TYPE") & ""))) Then locflag = True
                        If Val(.Rows.Item(0).Item("PBP_D_INN_DEDUCT_AMT") & "") > 0 OrElse .Rows.Item(0).Item("PBP_D_INN_DEDUCT_PARTB_YN") & "" = "1" Then locflag = True
                        If Val(.Rows.Item(0).Item("PBP_D_COMB_DEDUCT_AMT") & "") > 0 OrElse .Rows.Item(0).Item("PBP_D_COMB_DEDUCT_PARTB_YN") & "" = "1" Then locflag = True
                        If Val(.Rows.Item(0).Item("PBP_D_NON_DEDUCT_AMT") & "") > 0 OrElse .Rows.Item(0).Item("PBP_D_NON_DEDUCT_PARTB_YN") & "" = "1" Then locflag = True
                    End If
                End With
            End Using
            If locflag = False Then
                If GetValidateValue("PBP_B4A_DEDUCT_YN") = "1" Then Fill_Warn_Array(locvars, "PBP_B4A_DEDUCT_YN", "If Emergency/Post-Stabilization Services cost sharing is indicated as counting towards a plan-level deductible, an amount greater than $0 must be entered for the In-Network or Combined deductible in Section D. The Status of Section D has been set to 'Incomplete.'", warnmsgtype, ErrorCollection)
                If GetValidateValue("PBP_B4B_DEDUCT_YN") = "1" Then Fill_Warn_Array(locvars, "PBP_B4B_DEDUCT_YN", "If Urgently Needed Services cost sharing is indicated as counting towards a plan-level deductible, an amount greater than $0 must be entered for the In-Network or Combined deductible in Section D. The Status of Section D has been set to 'Incomplete.'", warnmsgtype, ErrorCollection)
                ' This write to the database is a side effect of validation. Status_D becomes "2",
                ' which the warnings above describe to the user as 'Incomplete.'
                SaveSQLToDatabase("PBP", ScreensetRecordSets.item("PBP").where, "Status_D", "2")
            End If
        End If

        ' B4c gets cost-sharing validation only, with no copay cap or deductible check.
        vclsB4c = New clsB4c
        vclsB4c.ValidateCostSharing(locvars, ErrorCollection, section)

        Exit Sub

ErrorHandler:
        MsgBox("An error occurred in PBPerrordll (General) ValidateB4.  " & _
              "Please see your System Administrator." & vbCrLf & vbCrLf & _
              "Error is:  " & Err.Description)
        Exit Sub

    End Sub

    Private Sub ValidateB5(section As String, locvars As Collection, ByRef ErrorCollection As Collection, locstepup As String)

        Dim locerrmsg As String
        Dim locPlanRow As DataRow
        Dim locPlanType As String
        Dim locVbidOpt As String

        Dim vClsB05 As clsB05

        On Error GoTo ErrorHandler

        'Performs validation on plan data related to Section B -
        '  checks that all required fields are complete
        '  & if value are fine enters an E (edit) in the grid

        locPlanRow = ScreensetRecordSets.item("PBP").zDataTable.rows(0)

        ' Columns are read by literal name here, not through eVar as in B3 and B4.
        locPlanType = locPlanRow.item("PBP_A_PLAN_TYPE") & ""
        locVbidOpt = Trim(locPlanRow.item("PBP_A_VBID_INDICATOR") & "")

        locPlanRow = Nothing

        Dim IsMA As Boolean = True
        If locPlanType = "18" Or locPlanType = "07" Or locPlanType = "19" Or locPlanType = "48" Or locPlanType = "49" Then
            IsMA = False
        End If


        If locstepup = "" Then

            locerrmsg = ValidateBD("B5")
            If locerrmsg <> "NO" Then
                Fill_Warn_Array(locvars, , locerrmsg, warnmsgtype, ErrorCollection)
            Else
                locerrmsg = ValidateBD2("B5")
                If locerrmsg <> "NO" Then
                    Fill_Warn_Array(locvars, , locerrmsg, warnmsgtype, ErrorCollection)
                End If
            End If

            'if locVbidOpt ='1' then make sure no B19A (part C benefits are checkedon B5) are checked
            If locVbidOpt = "1" Then
                ValidateB19a_PartCBenefits_CostSharing("B5", locvars, ErrorCollection)
            End If

        End If

        ' After cost sharing, MA plans get the partial hospitalization cap of 55, passed together
        ' with the B5 category ID.
        vClsB05 = New clsB05
        vClsB05.ValidateCostSharing(locvars, ErrorCollection, section)

        'Check if the copayment amount is less than or equal to allowed cost limit
        If IsMA = True Then vClsB05.ValidateLimitCopay(cMOOPCostLimit_B5_PartHosp_Day_ManVol, locvars, ErrorCollection, ID(c.B5))

        Exit Sub

ErrorHandler:
        MsgBox("An error occurred in PBPerrordll (General) ValidateB5.  " & _
              "Please see your System Administrator." & vbCrLf & vbCrLf & _
              "Error is:  " & Err.Description)
        Exit Sub

    End Sub

End Module
