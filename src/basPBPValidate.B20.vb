Partial Module basPBPValidate

#Region "Constants"

#End Region 'Constants

#Region "Cross Variable Edits"

    Private Sub ValidateB20(ByVal section As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection, ByVal locstepup As String)
        Dim litcount As Integer
        Dim loopvar, loopvar2 As Integer
        ' Bounds run from 0 to 5. Index 0 is left unused so that each index matches its group
        ' number.
        Dim lablengroups(5) As String
        ' Any runtime error jumps to LocalError. The later checks do not run unless the error is
        ' number 5. Entries already added stay in ErrorCollection.
        On Error GoTo LocalError
        Dim resp As String
        Dim B20 As clsB20


        'B20XX1
        '====================================================================
        '   If Section B3 was NOT completed and the Standard Part C & D Enhancement of Benefits checkbox
        '   is selected OR Section B3 "Fallback" for Part C Enhancement of Benefits Medical Cost Sharing for
        '   In-Network Benefits" (PBP_B3_ENH_MED_INNET_CBX:1) and/or "Fallback" for Part C Enhancement of Benefits
        '   Medical Cost Sharing for Out-of-Network Benefits" (PBP_B3_ENH_MED_OONET_CBX:1) checkbox are selected AND
        '   the Part D Defined Standard Benefit checkbox (PBP_B20_COVERED_D_STDFLAG:X), and the Defined Standard Alternative
        '   Benefit checkbox (PBP_B20_COVERED_D_ALTFLAG:X) and the Actuarially Determined Equivalent checkbox
        '   (PBP_B20_COVERED_D_EQUFLAG:X) and the Enhancement of Benefits checkbox (PBP_B20_COVERED_D_ENHFLAG:X) on
        '   Section B20 are not selected, display the following warning message.
        '   locstepup: Not completed and PBP_B3_ENH_MED_OONET_CBX and PBP_B3_ENH_MED_INNET_CBX selected AND section B20(D_STDFLAG, D_ALTFLAG, D_EQUFLAG, ENHFLAG) not selected,
        '              display warning message: "If the Part C & D Enhancement of Benefits was selected,
        '              at least one of the Part D Benefit descriptions must be selected. If Part D benefits are not
        '              provided, please proceed to Section B21, otherwise, Part D Benefit descriptions need to be
        '              selected or the Part D Benefits will be removed from the system."
        'If the 'Part C & D Enhancement of Benefit' flag was selected need to check at least one of the Part D descriptions
        'flags should be checked (PBP_B20_COVERED_D_ENHFLAG, PBP_B20_COVERED_D_STDFLAG, PBP_B20_COVERED_D_EQUFLAG)
        'If the Part C & D Enhancement of Benefit was selected in Section B3 the display the warning.
        '====================================================================
        If locstepup & "" = "" Then
            ' Appending "" above turns a Nothing locstepup into an empty string. ValidateBD2 is
            ' consulted only when ValidateBD returns "NO", so at most one of the two warnings is
            ' added. Any other returned text becomes the warning message.
            resp = ValidateBD("B20")
            If resp <> "NO" Then 'added invert logic 12-09-2019
                ' The parentheses pass locvars by value, so Fill_Warn_Array cannot replace the
                ' caller's reference even if its parameter is ByRef.
                Fill_Warn_Array((locvars), Nothing, resp, warnmsgtype, ErrorCollection, Nothing)
            Else
                'Added B3 check for enhancement 17-03-2024
                resp = ValidateBD2("B20")
                If resp <> "NO" Then
                    Fill_Warn_Array((locvars), Nothing, resp, warnmsgtype, ErrorCollection, Nothing)
                End If
            End If
        End If

        ' Optional benefit checks run only when the Part D standard bid flag returns "1".
        resp = GetStandardBidFlag("D")
        If resp = "1" Then
            ValidateOptionalBenefits((locvars), "B20", ErrorCollection)
        End If
        B20 = New clsB20
        Call B20.ValidateCostSharing(locvars, ErrorCollection, section)

        'B20XX11
        '====================================================================
        '   If the Copayment Percentage fields (PBP_B20_GRP1-5_COINS_PCT_DRP:XXX,
        '   PBP_B20_GRP1-5_COINS_PCT_HMO:XXX, PBP_B20_GRP1-5_COINS_PCT_MO:XXX and PBP_B20_GRP1-5_COINS_PCT_OTH:XXX)
        '   is greater than 100, display the following error message.
        'If the Copay Percentage fields are greater than 100 then display the error message
        '====================================================================
        For loopvar = 1 To 5
            ' Only the upper bound is tested here. Val returns 0 for blank or non-numeric text, so
            ' such values pass, while "150abc" reads as 150 and fails. The check covers the four
            ' fields of each of groups 1 to 5.
            If Val(GetValidateValue(eVar("PBP_B20_GRP" & loopvar & "_COINS_PCT_DRP"))) > 100 Then
                Fill_Warn_Array((locvars), eVar("PBP_B20_GRP" & loopvar & "_COINS_PCT_DRP"), errmsgpercent, errormsgtype,
                    ErrorCollection, Nothing)
            End If
            If Val(GetValidateValue(eVar("PBP_B20_GRP" & loopvar & "_COINS_PCT_HMO"))) > 100 Then
                Fill_Warn_Array((locvars), eVar("PBP_B20_GRP" & loopvar & "_COINS_PCT_HMO"), errmsgpercent, errormsgtype,
                    ErrorCollection, Nothing)
            End If
            If Val(GetValidateValue(eVar("PBP_B20_GRP" & loopvar & "_COINS_PCT_MO"))) > 100 Then
                Fill_Warn_Array((locvars), eVar("PBP_B20_GRP" & loopvar & "_COINS_PCT_MO"), errmsgpercent, errormsgtype,
                    ErrorCollection, Nothing)
            End If
            If Val(GetValidateValue(eVar("PBP_B20_GRP" & loopvar & "_COINS_PCT_OTH"))) > 100 Then
                Fill_Warn_Array((locvars), eVar("PBP_B20_GRP" & loopvar & "_COINS_PCT_OTH"), errmsgpercent, errormsgtype,
                    ErrorCollection, Nothing)
            End If
        Next

        'B20XX14
        '====================================================================
        'If the Combined Drug Type fields are blank, display the following error message.
        'If the Combined Drug Type fields are blank, display the error message.
        '====================================================================
        If Trim(GetValidateValue("PBP_B20_MAXPLAN_CDT")) <> Nothing Then
            ' Mid returns an empty string when the value is shorter than the position, so a short
            ' value matches neither "0" nor "1" and raises nothing. This group 1 rule fires only
            ' when the group count is exactly 1. A blank count gives 0 from Val and does not
            ' match.
            If Mid(Trim(GetValidateValue("PBP_B20_MAXPLAN_CDT")), 2, 1) = "0" And Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) = "1" Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXPLAN_CDT", "Group 1 must be selected for this field because only " & Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")) & " grouping was selected on Base 1.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            ' Group n sits at position n + 1 and is an error when fewer than n groups are defined.
            ' For example, a count of 2 with "1" at position 4 flags group 3.
            If Mid(Trim(GetValidateValue("PBP_B20_MAXPLAN_CDT")), 3, 1) = "1" And Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) < 2 Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXPLAN_CDT", "Group 2 may Not be selected for this field because only " & Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")) & " groupings are selected on Base 1.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            If Mid(Trim(GetValidateValue("PBP_B20_MAXPLAN_CDT")), 4, 1) = "1" And Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) < 3 Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXPLAN_CDT", "Group 3 may Not be selected for this field because only " & Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")) & " groupings are selected on Base 1.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            If Mid(Trim(GetValidateValue("PBP_B20_MAXPLAN_CDT")), 5, 1) = "1" And Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) < 4 Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXPLAN_CDT", "Group 4 may Not be selected for this field because only " & Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")) & " groupings are selected on Base 1.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            ' Group 5 is read from position 1 of PBP_B20_MAXPLAN_CDT, while groups 1 to 4 sit at
            ' positions 2 to 5. For example, with PBP_B20_BENDESC_GRP_NUM = 3 and a value of
            ' "100110", group 4 (position 5) and group 5 (position 1) are both flagged.
            If Mid(Trim(GetValidateValue("PBP_B20_MAXPLAN_CDT")), 1, 1) = "1" And Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) < 5 Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXPLAN_CDT", "Group 5 may Not be selected for this field because only " & Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")) & " groupings are selected on Base 1.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            'B20XX16
            '===============================================================
            'If fewer than 2 Combined Drug Types are selected display the error message.
            '===============================================================
            litcount = 0
            ' Counts every "1" in the untrimmed value, including positions 1 and 6. "010100" gives
            ' 2 and passes. "010000" gives 1 and raises the error, and so does a value with no "1"
            ' at all.
            For loopvar = 1 To Len(GetValidateValue("PBP_B20_MAXPLAN_CDT"))
                If Mid(GetValidateValue("PBP_B20_MAXPLAN_CDT"), loopvar, 1) & "" = "1" Then
                    litcount = litcount + 1
                End If
            Next

            If litcount <= 1 Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXPLAN_CDT", "At least two Combined Drug Types must be selected.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
        End If

        'B20XX14
        '====================================================================
        '   If the "Professed only for enrollees according to plan design" Type fields
        '   (PBP_B20_MAXENR_CDT:XXXXXX) are blank, display the following error message.
        '   PBP_B20_MAXENR_CDT:XXXXXX
        'Professed only for enrollees according to plan design" Type fields (PBP_B20_MAXENR_CDT)
        'if blank then display the error message
        'If the "Professed only for enrollees according to plan design" Type fields (PBP_B20_MAXENR_CDT) Are blank, display the error message
        '====================================================================
        If Trim(GetValidateValue("PBP_B20_MAXENR_CDT")) <> Nothing Then
            ' Unlike the Maximum Plan Benefit check, "<= 1" also fires when the group count is
            ' blank or zero, because Val returns 0 for those.
            If Mid(Trim(GetValidateValue("PBP_B20_MAXENR_CDT")), 2, 1) = "0" And Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) <= 1 Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXENR_CDT", "Group 1 must be selected for this field because only " & Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")) & " grouping was selected on Base 1.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            If Mid(Trim(GetValidateValue("PBP_B20_MAXENR_CDT")), 3, 1) = "1" And Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) < 2 Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXENR_CDT", "Group 2 may Not be selected for this field because only " & Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")) & " groupings are selected on Base 1.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            If Mid(Trim(GetValidateValue("PBP_B20_MAXENR_CDT")), 4, 1) = "1" And Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) < 3 Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXENR_CDT", "Group 3 may Not be selected for this field because only " & Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")) & " groupings are selected on Base 1.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            If Mid(Trim(GetValidateValue("PBP_B20_MAXENR_CDT")), 5, 1) = "1" And Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) < 4 Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXENR_CDT", "Group 4 may Not be selected for this field because only " & Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")) & " groupings are selected on Base 1.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            ' For this field group 5 is read from position 6, not position 1 as in
            ' PBP_B20_MAXPLAN_CDT, and position 1 is never tested here.
            If Mid(Trim(GetValidateValue("PBP_B20_MAXENR_CDT")), 6, 1) = "1" And Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) < 5 Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXENR_CDT", "Group 5 may Not be selected for this field because only " & Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")) & " groupings are selected on Base 1.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
        End If
        'B20XX15
        '====================================================================
        'If the "Part D Maximum Plan Benefit waived for enrollees according to plan design" field selection (PBP_B20_MAXPLAN_GRP_WAIVED:XXXXX)
        '  has been selected and the 'Part D Maximum Plan Benefit for beneficiaries without exception' field selection (PBP_B20_MAXPLAN_CDT:XXXXXX) has not been selected,
        'display the following error message.
        'If the 'Part D Maximum Plan Benefit waived for enrollees according to plan design' checkbox has been selected and the Part D Maximum Plan Benefit for beneficiaries
        'without exception checkbox has not been selected display the error message
        '====================================================================
        If Trim(GetValidateValue("PBP_B20_MAXPLAN_GRP_WAIVED")) <> Nothing And Trim(GetValidateValue("PBP_B20_MAXPLAN_CDT")) <> Nothing Then
            ' Positions follow the PBP_B20_MAXPLAN_CDT layout, with group 5 at position 1. A
            ' waived group is an error only when the matching CDT position is explicitly "0". A
            ' missing position yields "" and passes. Both fields must be non-blank for any of
            ' these checks to run.
            If Mid(Trim(GetValidateValue("PBP_B20_MAXPLAN_GRP_WAIVED")), 2, 1) = "1" And Mid(Trim(GetValidateValue("PBP_B20_MAXPLAN_CDT")), 2, 1) = "0" Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXPLAN_GRP_WAIVED", "Group 1 may Not be selected for this field because Group 1 was Not selected for the Maximum Plan Benefit grouping on Base 2.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            If Mid(Trim(GetValidateValue("PBP_B20_MAXPLAN_GRP_WAIVED")), 3, 1) = "1" And Mid(Trim(GetValidateValue("PBP_B20_MAXPLAN_CDT")), 3, 1) = "0" Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXPLAN_GRP_WAIVED", "Group 2 may Not be selected for this field because Group 2 was Not selected for the Maximum Plan Benefit grouping on Base 2.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            If Mid(Trim(GetValidateValue("PBP_B20_MAXPLAN_GRP_WAIVED")), 4, 1) = "1" And Mid(Trim(GetValidateValue("PBP_B20_MAXPLAN_CDT")), 4, 1) = "0" Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXPLAN_GRP_WAIVED", "Group 3 may Not be selected for this field because Group 3 was Not selected for the Maximum Plan Benefit grouping on Base 2.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            If Mid(Trim(GetValidateValue("PBP_B20_MAXPLAN_GRP_WAIVED")), 5, 1) = "1" And Mid(Trim(GetValidateValue("PBP_B20_MAXPLAN_CDT")), 5, 1) = "0" Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXPLAN_GRP_WAIVED", "Group 4 may Not be selected for this field because Group 4 was Not selected for the Maximum Plan Benefit grouping on Base 2.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            If Mid(Trim(GetValidateValue("PBP_B20_MAXPLAN_GRP_WAIVED")), 1, 1) = "1" And Mid(Trim(GetValidateValue("PBP_B20_MAXPLAN_CDT")), 1, 1) = "0" Then
                Fill_Warn_Array((locvars), "PBP_B20_MAXPLAN_GRP_WAIVED", "Group 5 may Not be selected for this field because Group 5 was Not selected for the Maximum Plan Benefit grouping on Base 2.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
        End If

        'B20XX16
        '====================================================================
        'If Section B20 Combined Deductible Types (PBP_B20_DED_CDT:XXXXXX) fields are blank, display the following error message.
        'If the Combined Deductible Type fields are blank, display the error message.
        '====================================================================
        If Trim(GetValidateValue("PBP_B20_DED_CDT")) <> Nothing Then
            If Mid(Trim(GetValidateValue("PBP_B20_DED_CDT")), 2, 1) = "0" And Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) <= 1 Then
                Fill_Warn_Array((locvars), "PBP_B20_DED_CDT", "Group 1 must be selected for this field because only " & Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")) & " grouping was selected on Base 1.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            If Mid(Trim(GetValidateValue("PBP_B20_DED_CDT")), 3, 1) = "1" And Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) < 2 Then
                Fill_Warn_Array((locvars), "PBP_B20_DED_CDT", "Group 2 may Not be selected for this field because only " & Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")) & " groupings are selected on Base 1.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            If Mid(Trim(GetValidateValue("PBP_B20_DED_CDT")), 4, 1) = "1" And Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) < 3 Then
                Fill_Warn_Array((locvars), "PBP_B20_DED_CDT", "Group 3 may Not be selected for this field because only " & Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")) & " groupings are selected on Base 1.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            If Mid(Trim(GetValidateValue("PBP_B20_DED_CDT")), 5, 1) = "1" And Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) < 4 Then
                Fill_Warn_Array((locvars), "PBP_B20_DED_CDT", "Group 4 may Not be selected for this field because only " & Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")) & " groupings are selected on Base 1.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
            ' As with PBP_B20_MAXENR_CDT, group 5 is read from position 6 and position 1 is never
            ' tested.
            If Mid(Trim(GetValidateValue("PBP_B20_DED_CDT")), 6, 1) = "1" And Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) < 5 Then
                Fill_Warn_Array((locvars), "PBP_B20_DED_CDT", "Group 5 may Not be selected for this field because only " & Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")) & " groupings are selected on Base 1.", errormsgtype,
                    ErrorCollection, Nothing)
            End If
        End If

        'B20XX12
        '====================================================================
        '   If Section B20 PBP_B20_BENDESC_GRP_NUM is greater than zero, validate that the user inputs a unique
        '   label to differentiate the groups into the "Label Group " fields, PBP_B20_GRP X _LABEL(X = 1 - 5).
        'Make sure that the client only enters 5 unique label names for PBP_B20_BENDESC_GRP_NUM (1-5) fields.
        '====================================================================
        'If PBP_B20_BENDESC_GRP_NUM is greater than zero, then validate that user inputs a unique label
        Dim lablecount, labstrt As Integer
        ' A blank or zero group count skips the label check entirely.
        If Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM"))) >= 1 Then
            lablecount = CInt((Val(Trim(GetValidateValue("PBP_B20_BENDESC_GRP_NUM")))))
            'Loop thru the number of groups selected
            For loopvar = 1 To lablecount
                'Fill an array with the labels of each group
                lablengroups(loopvar) = GetDrugBenefitDescription(Trim(GetValidateValue("PBP_B20_GRP" & loopvar & "_LABEL")))
            Next loopvar
            labstrt = 1
            For loopvar = 1 To lablecount
                ' labstrt is one ahead of loopvar when the inner loop starts, so each pair of
                ' groups is compared once. With three groups the pairs are 1-2, 1-3 and 2-3. The
                ' loopvar <> loopvar2 test below therefore always holds.
                labstrt = labstrt + 1
                'Verify that there are values in the array for each group label
                If lablengroups(loopvar) <> Nothing Then
                    'Verify that the labels in the array are not duplicated
                    For loopvar2 = labstrt To lablecount
                        If loopvar <> loopvar2 Then
                            ' Labels that come back blank are skipped, so several empty labels
                            ' never count as duplicates.
                            If lablengroups(loopvar2) <> Nothing And lablengroups(loopvar) <> Nothing Then
                                If Trim(lablengroups(loopvar) & "") = Trim(lablengroups(loopvar2) & "") Then
                                    ' The error goes on the later group's label field. If groups
                                    ' 1, 2 and 3 share a label, group 2 gets one error and group 3
                                    ' gets two.
                                    Fill_Warn_Array((locvars), "PBP_B20_GRP" & loopvar2 & "_LABEL", Trim(lablengroups(loopvar2) & "") & " label has already been defined in Group " & loopvar & ".", errormsgtype,
                                        ErrorCollection, Nothing)

                                End If
                            End If
                        End If
                    Next loopvar2
                End If
            Next loopvar
        End If
        ' Keeps normal flow from falling into the error handler.
        Exit Sub
LocalError:
        Share.MsgBox("An error occurred in ValidateB20.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error Is:          " & Err.Description)
        ' Only error 5 resumes, at the statement after the one that failed. For any other error
        ' the sub ends after the message box.
        If Err.Number = 5 Then Resume Next
    End Sub

#End Region 'Cross Variable Edits

End Module
