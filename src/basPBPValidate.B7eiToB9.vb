' Validates the B7e–B7k, B8 and B9 benefit categories of the current plan record and adds each
' failed check to the caller's error collection through Fill_Warn_Array. Each routine first reads
' the plan type, and for B8 and B9 the VBID indicator, from row 0 of the "PBP" screenset record
' set. It then decides which checks apply and hands per-category cost-sharing rules to clsB07,
' clsB08 or clsB09 objects built from basCategoryLookup categories. A section of "D" narrows B7 to
' its step-up checks. An empty locstepup turns on the bid-data checks in B8 and B9. A runtime
' error jumps to the routine's handler, which shows a message box, so every check after the
' failing line is skipped.
Imports PBP2022.basPBPShare
Imports Softrams.AccessHelper.Connections
Partial Module basPBPValidate

#Region " Variables "

#End Region
#Region "Module Code"

    ''' <summary>
    ''' Runs the B7 checks. For section "D" only the B7f step-up and B7f cost-sharing rules apply;
    ''' any other section runs the B7e and B7f–B7k rules instead.
    ''' </summary>
    Private Sub ValidateB7ei(ByVal locstepup As String, ByVal section As String, ByVal locvars As Collection, ByRef errorcollection As Collection)
        On Error GoTo err_Renamed
        On Error GoTo err_Renamed
        Dim tmpPBT As String 'plan type
        Dim locBDFlag As String
        Dim B7fVBID As Boolean
        ' Only the first row is read; the vbNullString concatenation makes the plan type a string
        ' even when the field holds no value.
        With CType(PublicDeclares.ScreensetRecordSets("PBP").zDataTable.rows(0), DataRow)
            tmpPBT = .Item("PBP_A_PLAN_TYPE") & vbNullString
        End With
        B7fVBID = True
        ' These five plan types turn off the $40 copay limits on B7e and B7h; any other value,
        ' including blank, keeps the limits on.
        If tmpPBT = "18" Or tmpPBT = "07" Or tmpPBT = "19" Or tmpPBT = "48" Or tmpPBT = "49" Then
            B7fVBID = False
        End If
        'If validating 510G then skip all this code
        If section <> "D" Then
            'For Medicare, we're automatically populating 'Part D standard benefit with Part D Categories' with a value of '1' for the Part D Sections, regardless
            'of selections for basic benefits.  Here, if the Part D standard benefit is selected (i.e. the Part D flag is '1'), then we'll need to require
            'the optional benefit (i.e. the 'Second question' required for B7) as in the code below.
            'For 510G, B7D field is not displayed on the screen but populated under B11 on EOB record.
            locBDFlag = GetStandardBidFlag("D")
            ' When the Part D standard bid flag is "1", B7F must be entered as an optional
            ' benefit.
            If locBDFlag = "1" Then
                ValidateOptionalBenefits(locvars, "B7F", errorcollection)
            End If
            'Cost Sharing
            Dim B7e As New clsB07(basCategoryLookup.c.B7e)
            ' The section is passed through so the category object can apply section-specific
            ' rules.
            B7e.ValidateCostSharing(locvars, errorcollection, section)
            'For VBID, we're now allowing a Copay/Coins max greater than $40.
            If B7fVBID Then
                ' The same $40 limit is checked separately for the two B7e sub-categories, B7e1
                ' and B7e2.
                B7e.ValidateLimitCopay(40, locvars, errorcollection, basCategoryLookup.ID(basCategoryLookup.c.B7e1))
                B7e.ValidateLimitCopay(40, locvars, errorcollection, basCategoryLookup.ID(basCategoryLookup.c.B7e2))
            End If
        End If
        'If D benefit was selected for Part D sections and Opt supp questions were left blank. Set the section level flag to "1".
        If section = "D" And locstepup <> vbNullString Then
            ' Step-up rules apply only when validating section D with a non-empty step-up value.
            If Trim$(GetValidateValue("PBP_B7F_BENDESC_YN")) <> "1" Then
                Fill_Warn_Array(locvars, "PBP_B7F_BENDESC_YN", "Must equal Yes.  An Optional Step-Up benefit must be defined if optional benefit category is selected on Opt Sup Benefits Screen 2.", errormsgtype, errorcollection, Nothing)
            End If
            ' In VB, comparing a string with Nothing treats Nothing as an empty string, so this
            ' reads "non-blank and not 3".
            If Trim$(GetValidateValue("PBP_B7F_BENDESC_AMO_RF")) <> Nothing And Trim$(GetValidateValue("PBP_B7F_BENDESC_AMO_RF")) <> "3" Then
                Fill_Warn_Array(locvars, "PBP_B7F_BENDESC_AMO_RF", errstepup, errormsgtype, errorcollection, Nothing)
            End If
            'PQ1195 - Return error on Forms Screens 5A1 and 5A2 if Medicare-covered Coinsurance is entered in Cost Sharing for this benefit.
            If InStr(Mid$(Trim$(GetValidateValue("PBP_B7F_COINS_EHC")) & "", 2, 1) & "0", "1") > 0 Then
                Fill_Warn_Array(locvars, "PBP_B7F_COINS_EHC", MCStepUpCoinsError, errormsgtype, errorcollection, Nothing)
            Else
                If Trim$(GetValidateValue("PBP_B7F_COINS_PCT_MC_MIN") & "") <> Nothing Then
                    Fill_Warn_Array(locvars, "PBP_B7F_COINS_PCT_MC_MIN", MCStepUpCoinsError, errormsgtype, errorcollection, Nothing)
                Else
                    If Trim$(GetValidateValue("PBP_B7F_COINS_PCT_MC_MAX") & "") <> Nothing Then
                        Fill_Warn_Array(locvars, "PBP_B7F_COINS_PCT_MC_MAX", MCStepUpCoinsError, errormsgtype, errorcollection, Nothing)
                    End If
                End If
            End If
            'PQ1195 - Return error on Forms Screens 5A1 and 5A2 if Medicare-covered Copayment is entered in Cost Sharing for this benefit.
            If InStr(Mid$(Trim$(GetValidateValue("PBP_B7F_COPAY_EHC")) & "", 2, 1) & "0", "1") > 0 Then
                Fill_Warn_Array(locvars, "PBP_B7F_COPAY_EHC", MCStepUpCopayError, errormsgtype, errorcollection, Nothing)
            Else
                If Trim$(GetValidateValue("PBP_B7F_COPAY_MC_AMT_MIN") & "") <> Nothing Then
                    Fill_Warn_Array(locvars, "PBP_B7F_COPAY_MC_AMT_MIN", MCStepUpCopayError, errormsgtype, errorcollection, Nothing)
                Else
                    If Trim$(GetValidateValue("PBP_B7F_COPAY_MC_AMT_MAX") & "") <> Nothing Then
                        Fill_Warn_Array(locvars, "PBP_B7F_COPAY_MC_AMT_MAX", MCStepUpCopayError, errormsgtype, errorcollection, Nothing)
                    End If
                End If
            End If
        End If
        ' B7f cost sharing is the only B7 check that runs for every section, including D.
        Dim B7f As New clsB07(basCategoryLookup.c.B7f)
        B7f.ValidateCostSharing(locvars, errorcollection, section)

        ' Everything from here on is skipped for section D.
        If section <> "D" Then
            Dim B7g As New clsB07(basCategoryLookup.c.B7g)
            B7g.ValidateCostSharing(locvars, errorcollection, section)

            Dim B7h As New clsB07(basCategoryLookup.c.B7h)
            B7h.ValidateCostSharing(locvars, errorcollection, section)
            'For VBID, we're now allowing a Copay/Coins max greater than $40.
            If B7fVBID Then
                B7h.ValidateLimitCopay(40, locvars, errorcollection, basCategoryLookup.ID(basCategoryLookup.c.B7h1))
                B7h.ValidateLimitCopay(40, locvars, errorcollection, basCategoryLookup.ID(basCategoryLookup.c.B7h2))
            End If

            Dim B7i As New clsB07(basCategoryLookup.c.B7i)
            B7i.ValidateCostSharing(locvars, errorcollection, section)
            ' Unlike B7e and B7h, the $40 limit on B7i applies whatever the plan type.
            B7i.ValidateLimitCopay(40, locvars, errorcollection, basCategoryLookup.ID(basCategoryLookup.c.B7i))

            Dim B7j As New clsB07(basCategoryLookup.c.B7j)
            B7j.ValidateCostSharing(locvars, errorcollection, section)

            Dim B7k As New clsB07(basCategoryLookup.c.B7k)
            B7k.ValidateCostSharing(locvars, errorcollection, section)

            'Cost Sharing - MMP Only - Had to add this in as part of MMP Implementation
            If isMMP(tmpPBT) Then
                ' MMP plans get an extra B7i pass, built with the additional True argument.
                Dim B7i_AddlService As New clsB07(basCategoryLookup.c.B7i, True)
                B7i_AddlService.ValidateCostSharing(locvars, errorcollection, section)
                If Trim$(GetValidateValue("PBP_B7I_MM_ADDL_SERVICE_OTHER1") & "") <> Nothing Then
                    ' Length is measured on the untrimmed value, while the blank test above uses
                    ' the trimmed one.
                    If Not Len(GetValidateValue("PBP_B7I_MM_ADDL_SERVICE_OTHER1")) > 2 Then
                        Fill_Warn_Array(locvars, "PBP_B7I_MM_ADDL_SERVICE_OTHER1", "The Other 1 name of service must be more than 2 characters.", errormsgtype, errorcollection, Nothing)
                    End If
                End If
                If Trim$(GetValidateValue("PBP_B7I_MM_ADDL_SERVICE_OTHER2") & "") <> Nothing Then
                    If Not Len(GetValidateValue("PBP_B7I_MM_ADDL_SERVICE_OTHER2")) > 2 Then
                        Fill_Warn_Array(locvars, "PBP_B7I_MM_ADDL_SERVICE_OTHER2", "The Other 2 name of service must be more than 2 characters.", errormsgtype, errorcollection, Nothing)
                    End If
                End If
            End If

        End If

        ' Keeps a normal run from falling into the error handler.
        Exit Sub

err_Renamed:
        ' Runtime errors are only shown in a message box and are not added to the error
        ' collection.
        Share.MsgBox("An error occurred in PBPerrordll (General) ValidateB7ei.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)

    End Sub

    ''' <summary>
    ''' Validates B8. The parameters come in a different order from ValidateB7ei: section first and
    ''' step-up last.
    ''' </summary>
    Sub ValidateB8(ByVal section As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection, ByVal locstepup As String)
        On Error GoTo Err_Renamed
        On Error GoTo Err_Renamed
        Dim tmpPBT As String
        Dim tmpVBID As String
        With CType(PublicDeclares.ScreensetRecordSets("PBP").zDataTable.rows(0), DataRow)
            tmpPBT = .Item("PBP_A_PLAN_TYPE") & vbNullString
            tmpVBID = Trim(.Item("PBP_A_VBID_INDICATOR") & vbNullString)
        End With
        Dim TmpB8VBID As Boolean
        TmpB8VBID = True
        ' These are the same plan types that turn off the limits in B7, here applied to the B8b
        ' coinsurance and copay limits.
        If tmpPBT = "18" Or tmpPBT = "07" Or tmpPBT = "19" Or tmpPBT = "48" Or tmpPBT = "49" Then
            TmpB8VBID = False
        End If
        ' Bid-data checks run only when no step-up value is given. ValidateBD2 runs only if
        ' ValidateBD returned "NO", so at most one of the two messages is added, as a warning.
        If (locstepup & vbNullString) = "" Then
            Dim B8_ScreenMessage As String
            B8_ScreenMessage = ValidateBD(basCategoryLookup.c.B8.ToString)
            If B8_ScreenMessage <> "NO" Then
                Fill_Warn_Array(locvars, Nothing, B8_ScreenMessage, warnmsgtype, ErrorCollection, Nothing)
            Else
                B8_ScreenMessage = ValidateBD2(basCategoryLookup.c.B8.ToString)
                If B8_ScreenMessage <> "NO" Then
                    Fill_Warn_Array(locvars, Nothing, B8_ScreenMessage, warnmsgtype, ErrorCollection, Nothing)
                End If
            End If
            'Cost Sharing - 510H veneer in B8 loop if multiple Part C benefits selected
            If tmpVBID = "1" Then
                ' Runs only when the VBID indicator is exactly "1".
                ValidateB19a_PartCBenefits_CostSharing(basCategoryLookup.c.B8.ToString, locvars, ErrorCollection)
            End If
        End If
        ' Requires notes when the periodicity is "6" and both the DMC and LAB notes are blank; the
        ' message is attached to the DMC notes field.
        If (Trim(GetValidateValue("PBP_B8A_MAXENR_PER") & "") = "6" AndAlso
           Trim(GetValidateValue("PBP_B8A_DMC_NOTES") & "") = Nothing) And
           Trim(GetValidateValue("PBP_B8A_LAB_NOTES") & "") = Nothing Then
            Fill_Warn_Array(locvars, "PBP_B8A_DMC_NOTES", "Notes are required when Other, Describe is selected for the Maximum Enrollee Out-of-Pocket Cost periodicity.", errormsgtype, ErrorCollection, Nothing)
        End If
        Dim B8a As New clsB08(basCategoryLookup.c.B8a)
        B8a.ValidateCostSharing(locvars, ErrorCollection, section)

        Dim B8b As New clsB08(basCategoryLookup.c.B8b)
        B8b.ValidateCostSharing(locvars, ErrorCollection, section)

        If TmpB8VBID Then
            ' Both limits are checked against the B8b2 sub-category: coinsurance against 20, and
            ' copay against the named MOOP cost constant.
            B8b.ValidateLimitCoins(20, locvars, ErrorCollection, basCategoryLookup.ID(basCategoryLookup.c.B8b2))

            'PQ2625/P-5 Changes
            B8b.ValidateLimitCopay(cMOOPCostLimit_B8b_TheraRadiol_Amt_ManVol, locvars, ErrorCollection, basCategoryLookup.ID(basCategoryLookup.c.B8b2))
        End If
        ' Raised only when the periodicity is "6" and all three notes fields (CMC, DRS, TMC) are
        ' blank.
        If (Trim(GetValidateValue("PBP_B8B_MAXENR_PER") & "") = "6" AndAlso
           Trim(GetValidateValue("PBP_B8B_CMC_NOTES") & "") = Nothing) And Trim(GetValidateValue("PBP_B8B_DRS_NOTES") & "") = Nothing _
           And Trim(GetValidateValue("PBP_B8B_TMC_NOTES") & "") = Nothing Then
            Fill_Warn_Array(locvars, "PBP_B8B_CMC_NOTES", "Notes are required when Other, Describe is selected for the Maximum Enrollee Out-of-Pocket Cost periodicity.", errormsgtype, ErrorCollection, Nothing)
        End If

        Exit Sub

Err_Renamed:
        Share.MsgBox("An error occurred in PBPerrordll (General) ValidateB8.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
    End Sub

    ''' <summary>
    ''' Validates B9. Unlike ValidateB7ei, section "D" does not skip any of these checks.
    ''' </summary>
    Sub ValidateB9(ByVal section As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection, ByVal locstepup As String)
        On Error GoTo Err_Renamed
        Dim tmpPBT As String
        Dim tmpVBID As String
        With CType(PublicDeclares.ScreensetRecordSets("PBP").zDataTable.rows(0), DataRow)
            tmpPBT = .Item("PBP_A_PLAN_TYPE") & vbNullString
            tmpVBID = Trim(.Item("PBP_A_VBID_INDICATOR") & vbNullString)
        End With
        Dim errormessage As String
        Dim retval As String

        ' Same ValidateBD then ValidateBD2 order as in ValidateB8, so at most one bid-data warning
        ' is added.
        If (locstepup & vbNullString) = "" Then
            errormessage = ValidateBD(basCategoryLookup.c.B9.ToString)
            If errormessage <> "NO" Then
                Fill_Warn_Array(locvars, Nothing, errormessage, warnmsgtype, ErrorCollection, Nothing)
            Else
                errormessage = ValidateBD2(basCategoryLookup.c.B9.ToString)
                If errormessage <> "NO" Then
                    Fill_Warn_Array(locvars, Nothing, errormessage, warnmsgtype, ErrorCollection, Nothing)
                End If
            End If
            'Cost Sharing  - 510H veneer in B9 loop if multiple Part C benefits selected
            If tmpVBID = "1" Then
                ValidateB19a_PartCBenefits_CostSharing(basCategoryLookup.c.B9.ToString, locvars, ErrorCollection)
            End If
        End If

        'Cost Sharing - 510G veneer in b9a-d loops  if multiple Part D benefits selected
        Dim locBDFlag As String
        ' Runs whatever the step-up value, unlike the bid-data checks above.
        locBDFlag = GetStandardBidFlag("D")
        If locBDFlag = "1" Then
            ValidateOptionalBenefits(locvars, basCategoryLookup.c.B9.ToString, ErrorCollection)
        End If
        'MMP BEGIN:Adding below section for Validation popup MMP Screens
        If isMMP(tmpPBT) Then
            ' The MMP check receives locvars and the error collection directly.
            errormessage = ValidateBD5(basCategoryLookup.c.B9.ToString, locvars, ErrorCollection)
            If errormessage <> "NO" Then
            End If
        End If
        'MMP END:Adding below section for Validation popup MMP Screens
        Dim retvar As String = ""
        'Beneficiary Costs
        retval = ValidateBC(basCategoryLookup.c.B9.ToString, retvar)
        ' When the result is not "NO", the warning text comes from retvar, not from the returned
        ' value.
        If retval <> "NO" Then
            Fill_Warn_Array(locvars, Nothing, retvar, warnmsgtype, ErrorCollection, Nothing)
        End If

        Dim B9a As New clsB09(basCategoryLookup.c.B9a)
        B9a.ValidateCostSharing(locvars, ErrorCollection, section)
        ' If either ASC (B9b) or substance abuse (B9c) has maximum type "1", B9a's maximum flag
        ' must be "1". Both checks target the same field, so both messages can be added.
        If Trim(GetValidateValue(v.PBP_B9B_MAXENR_TYPE)) & "" = "1" Then
            If Trim(GetValidateValue(v.PBP_B9A_MAXENR_YN)) & "" <> "1" Then
                Fill_Warn_Array(locvars, v.PBP_B9A_MAXENR_YN, "Must be Yes If Ambulatory Surgical Center (ASC) Services Maximum Enrollee Out-Of-Pocket Cost Is covered under Outpatient Hospital Maximum Enrollee Out-Of-Pocket Cost.", errormsgtype, ErrorCollection, Nothing)
            End If
        End If
        If Trim(GetValidateValue(v.PBP_B9C_MAXENR_TYPE)) & "" = "1" Then
            If Trim(GetValidateValue(v.PBP_B9A_MAXENR_YN)) & "" <> "1" Then
                Fill_Warn_Array(locvars, v.PBP_B9A_MAXENR_YN, "Must be Yes If Outpatient Substance Abuse Maximum Enrollee Out-Of-Pocket Cost Is covered under Outpatient Hospital Maximum Enrollee Out-Of-Pocket Cost.", errormsgtype, ErrorCollection, Nothing)
            End If
        End If
        ' The remaining B9 categories only get the standard cost-sharing checks, without extra
        ' limits.
        Dim B9b As New clsB09(basCategoryLookup.c.B9b)
        B9b.ValidateCostSharing(locvars, ErrorCollection, section)

        Dim B9c As New clsB09(basCategoryLookup.c.B9c)
        B9c.ValidateCostSharing(locvars, ErrorCollection, section)

        Dim B9d As New clsB09(basCategoryLookup.c.B9d)
        B9d.ValidateCostSharing(locvars, ErrorCollection, section)


        Exit Sub

Err_Renamed:
        ' As in the other routines, the error is only shown and not recorded in the error
        ' collection.
        Share.MsgBox("An Error occurred In PBPerrordll (General) ValidateB9.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error Is:  " & Err.Description)

    End Sub

#End Region

End Module
