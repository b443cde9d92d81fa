' Validation routines that check plan benefit values and record problems through Fill_Warn_Array
' into the shared locvars and ErrorCollection collections, which callers pass in and read
' afterwards. One routine checks a subcategory's coinsurance and copayment minimum and maximum
' fields: notes that must accompany certain entries, minimum not above maximum, percentages not
' above 100. It then passes the same trimmed values to TieringValidation. The other routine is a
' dispatcher that picks the section-specific checks from a section code and an optional step name.
' It runs the section A checks inline against the first PBP record row.
Partial Module basPBPValidate

    ''' <summary>
    ''' Each field is read through GetValidateValue and trimmed, so an empty string means nothing
    ''' was entered. The checks do not stop at the first failure, so several warnings can be added
    ''' for the same subcategory.
    ''' </summary>
    Public Sub CostShareRangeValidation(subCat As clsBaseCategory.SubCat, ByRef locvars As Collection, ByRef ErrorCollection As Collection, ByVal section As String)

        With subCat
            Dim coinsMin As String = Trim(GetValidateValue(.coinsMin))
            Dim coinsMax As String = Trim(GetValidateValue(.coinsMax))
            Dim copayMin As String = Trim(GetValidateValue(.copayMin))
            Dim copayMax As String = Trim(GetValidateValue(.copayMax))
            Dim notesValue As String = Trim(GetValidateValue(.notesField))
            ' The three note-related warnings are raised only while the notes field is blank;
            ' entering any note suppresses all of them.
            If notesValue = vbNullString Then
                'Check that we have a numeric value to display this warning message.
                If section = "B-7" Then
                    ' In B-7 both maximums must be non-blank and Val must be at least 0, so "0"
                    ' and "0" still require a note. Val returns 0 for non-numeric text, so text
                    ' also passes this test.
                    If (coinsMax <> vbNullString And copayMax <> vbNullString) And (Val(coinsMax) >= 0 And Val(copayMax) >= 0) Then
                        Fill_Warn_Array(locvars, .notesField, "You must provide a note of explanation when entering both a copayment and coinsurance for " & .SubCatTitle & ".", errormsgtype, ErrorCollection, Nothing)
                    End If
                Else
                    ' Outside B-7 both maximums must be above zero. A blank field gives Val 0, so
                    ' it never triggers; for example, coinsurance "20" with copay "0" raises no
                    ' warning.
                    If (Val(coinsMax) > 0 And Val(copayMax) > 0) Then
                        Fill_Warn_Array(locvars, .notesField, "You must provide a note of explanation when entering both a copayment and coinsurance for " & .SubCatTitle & ".", errormsgtype, ErrorCollection, Nothing)
                    End If
                End If

                ' The minimum and maximum are compared as text, so "10" and "10.0" count as a
                ' range and still require a note.
                If (Not String.IsNullOrEmpty(coinsMin) And Not String.IsNullOrEmpty(coinsMax)) AndAlso coinsMin <> coinsMax Then
                    Fill_Warn_Array(locvars, .notesField, String.Format(BothMinMaxCopayCoinsNotesErrMessage, "Coinsurance", .SubCatTitle), errormsgtype, ErrorCollection, Nothing)
                End If

                If (Not String.IsNullOrEmpty(copayMin) And Not String.IsNullOrEmpty(copayMax)) AndAlso copayMin <> copayMax Then
                    Fill_Warn_Array(locvars, .notesField, String.Format(BothMinMaxCopayCoinsNotesErrMessage, "Copayment", .SubCatTitle), errormsgtype, ErrorCollection, Nothing)
                End If
            End If


            ' This runs whether or not a note exists. It compares the numeric values and puts the
            ' warning on the maximum field; for example, min "20" and max "10" flags coinsMax.
            If (Not String.IsNullOrEmpty(coinsMin) And Not String.IsNullOrEmpty(coinsMax)) AndAlso Val(coinsMax) < Val(coinsMin) Then
                Fill_Warn_Array(locvars, .coinsMax, errminmax, errormsgtype, ErrorCollection, Nothing)
            End If
            If (Not String.IsNullOrEmpty(copayMin) And Not String.IsNullOrEmpty(copayMax)) AndAlso Val(copayMax) < Val(copayMin) Then
                Fill_Warn_Array(locvars, .copayMax, errminmax, errormsgtype, ErrorCollection, Nothing)
            End If

            ' Only coinsurance is capped at 100. A blank value gives Val 0 and passes.
            If Val(coinsMin) > 100 Then
                Fill_Warn_Array(locvars, .coinsMin, errmsgpercent, errormsgtype, ErrorCollection, Nothing)
            End If

            If Val(coinsMax) > 100 Then
                Fill_Warn_Array(locvars, .coinsMax, errmsgpercent, errormsgtype, ErrorCollection, Nothing)
            End If

            ' Tiering checks run only when the subcategory has a pick list ID and the section is
            ' not D. Because this is the last step, the early exit skips only the tiering call.
            If .pickListID = String.Empty Or section = "D" Then Exit Sub
            TieringValidation(coinsMin, coinsMax, copayMin, copayMax, .pickListID, .isNMC, .SubCatTitle, .notesField, locvars, ErrorCollection)


        End With

    End Sub

    ''' <summary>
    ''' Section codes seen here are "A", "B-n", "C", "D" and "RX". A non-blank step name can send
    ''' the call to a B handler whatever the section code is.
    ''' </summary>
    Public Sub PBPValidateSectionSpecial(ByVal locstepup As String, ByVal locqid As String, ByRef locvars As Collection, ByVal section As String, ByRef ErrorCollection As Collection)

        ' A runtime error in any section check jumps to the handler, which shows a message and
        ' returns. Warnings already added before the error stay in ErrorCollection.
        On Error GoTo ErrorHandler

        If section = "A" Then
            'call the cal specific to A
            With CType(PublicDeclares.ScreensetRecordSets("PBP").zDataTable.rows(0), DataRow)
                If Trim(.Item("PBP_A_PLAN_TYPE") & "") = "40" And Trim(.Item("PBP_A_EGHP_YN") & "") <> "1" Then
                    Fill_Warn_Array(locvars, "PBP_A_EGHP_YN", "Must equal Yes for Employer-Only plan type.  Data must be updated on HPMS and downloaded to the PBP.", errormsgtype, ErrorCollection, Nothing)
                End If

                ' And binds tighter than Or, so this reads as: estimate blank AND ((employer "1"
                ' and type not 29 or 30) OR type "18"). For example, type "18" with employer "2"
                ' and a blank estimate still warns.
                If Trim(.Item("PBP_A_EST_MEMB") & "") = vbNullString And (Trim(.Item("PBP_A_EGHP_YN") & "") = "1" And Trim(.Item("PBP_A_PLAN_TYPE") & "") <> "29" And Trim(.Item("PBP_A_PLAN_TYPE") & "") <> "30" Or Trim(.Item("PBP_A_PLAN_TYPE") & "") = "18") Then
                    Fill_Warn_Array(locvars, "PBP_A_EST_MEMB", "This field is required for all MA and 1876 Cost plans who are not required to submit a BPT.", errormsgtype, ErrorCollection, Nothing)
                End If

                If Trim(.Item("PBP_A_CONTINUE_COSTSHARE_DESC") & "") = vbNullString And Trim(.Item("PBP_A_CONTINUE_COSTSHARE_YN") & "") = "2" Then
                    Fill_Warn_Array(locvars, "PBP_A_CONTINUE_COSTSHARE_DESC", "The Continuation Area Cost Sharing Differences must be described.", errormsgtype, ErrorCollection, Nothing)
                End If

                If Trim(.Item("PBP_A_PLAN_TYPE") & "") = "31" And Trim(.Item("PBP_A_BEN_COV") & "") = "2" Then
                    Fill_Warn_Array(locvars, "PBP_A_BEN_COV", "Regional PPO plans cannot select Part B Only.", errormsgtype, ErrorCollection, Nothing)
                End If

                If Trim(.Item("PBP_A_PLATINO_FLAG") & "") = "1" And Trim(.Item("PBP_A_PLATINO_YN") & "") = "2" Then
                    Fill_Warn_Array(locvars, "PBP_A_PLATINO_YN", "Platino plans must select Yes.", errormsgtype, ErrorCollection, Nothing)
                End If
                ' The tier list is searched with InStr, so a code matches wherever it appears
                ' inside the stored text.
                Dim sectionAtier As String = Trim(.Item("PBP_A_TIER_NMC_BENDESC_CATS") & "")
                If InStr(sectionAtier, "10b1") > 0 And InStr(sectionAtier, "10b2") > 0 Then
                    Fill_Warn_Array(locvars, "PBP_A_TIER_NMC_BENDESC_CATS", "Both enhanced benefits in category 10b: Transportation Services are selected in the Non-Medicare-covered Tiering picklist while only one can be offered. Please de-select the benefit that is not offered.", errormsgtype, ErrorCollection, Nothing)
                End If


                If InStr(sectionAtier, "18b1") > 0 And (InStr(sectionAtier, "18b2") > 0 Or InStr(sectionAtier, "18b3") > 0 Or InStr(sectionAtier, "18b4") > 0) Then
                    Fill_Warn_Array(locvars, "PBP_A_TIER_NMC_BENDESC_CATS", "Category 18b1: Hearing Aids (All Types) is selected in the Non-Medicare-covered Tiering picklist with one or more of the other benefits in category 18: Hearing Aids though they cannot be offered in conjunction. Please de-select the benefit or benefits that are not offered.", errormsgtype, ErrorCollection, Nothing)
                End If

                ' Unlike the other reads, this one uses ToString. The lookup ID is matched by the
                ' same substring search as the codes above.
                If Trim(.Item("PBP_A_SPECIAL_NEED_PLAN_TYPE").ToString) = "4" And InStr(sectionAtier, basCategoryLookup.ID(basCategoryLookup.c.B14c5)) > 0 Then
                    Fill_Warn_Array(locvars, "PBP_A_TIER_NMC_BENDESC_CATS", "C-SNP plans cannot offer 14c5: Enhanced Disease Management. Please de-select it from the Non-Medicare-covered Tiering picklist.", errormsgtype, ErrorCollection, Nothing)
                End If
            End With
            ' This runs only on the section A path, after all section A warnings have been added.
            basPBPDataIntegrity.CleanupD_RICS_Combined()
        ElseIf Mid(section, 1, 1) = "B" Or locstepup <> vbNullString Then
            'call the cal specific to section
            If section = "B-1" Then
                ' This branch is taken when the section starts with "B" or any step name is given.
                ' So section "C" with a non-blank step lands here; if no B condition matches,
                ' nothing runs and neither ValidateC nor the error message is reached.
                ValidateB1(locvars, ErrorCollection, locstepup)
            ElseIf section = "B-2" Then
                ValidateB2(locvars, ErrorCollection, locstepup)
            ElseIf section = "B-3" Then
                ValidateB3(section, locvars, ErrorCollection, locstepup)
            ElseIf section = "B-4" Then
                ValidateB4(section, locvars, ErrorCollection, locstepup)
            ElseIf section = "B-5" Then
                ValidateB5(section, locvars, ErrorCollection, locstepup)
            ElseIf section = "B-6" Then
                ValidateB6(section, locvars, ErrorCollection, locstepup)
            ElseIf section = "B-7" Or locstepup = "STEP7B" Or locstepup = "STEP7F" Then
                ' STEP7B and STEP7F reach ValidateB7 only if none of the earlier section tests
                ' (B-1 to B-6) matched first, so the order of these tests decides the handler.
                ValidateB7(locstepup, section, locvars, ErrorCollection)
            ElseIf section = "B-8" Then
                ValidateB8(section, locvars, ErrorCollection, locstepup)
            ElseIf section = "B-9" Then
                ValidateB9(section, locvars, ErrorCollection, locstepup)
            ElseIf section = "B-10" Or locstepup = "STEP10B" Then
                ValidateB10(locstepup, section, locvars, ErrorCollection)
            ElseIf section = "B-11" Then
                ValidateB11(section, locvars, ErrorCollection, locstepup)
            ElseIf section = "B-12" Then
                ValidateB12(section, locvars, ErrorCollection, locstepup)
            ElseIf section = "B-13" Then
                ValidateB13(section, locvars, ErrorCollection, locstepup)
            ElseIf section = "B-14" Then
                ValidateB14(section, locvars, ErrorCollection)
            ElseIf section = "B-15" Then
                ValidateB15(section, locvars, ErrorCollection, locstepup)
            ElseIf section = "B-16" Or locstepup = "STEP16A" Or locstepup = "STEP16B" Then
                ValidateB16(locstepup, section, locvars, ErrorCollection)
            ElseIf section = "B-17" Or locstepup = "STEP17A" Or locstepup = "STEP17B" Then
                ValidateB17(locstepup, section, locvars, ErrorCollection)
            ElseIf section = "B-19" Then
                ' B-19 is tested before B-18. A call with section "B-19" and step STEP18A
                ' therefore goes to ValidateB19.
                ValidateB19(section, locvars, ErrorCollection)
            ElseIf section = "B-18" Or locstepup = "STEP18A" Or locstepup = "STEP18B" Then
                ValidateB18(locstepup, section, locvars, ErrorCollection)
            ElseIf section = "B-20" Then
                ValidateB20(section, locvars, ErrorCollection, locstepup)
            End If

        Else
            ''call the cal specific to C
            If section = "C" Then
                ' The C, D and RX checks are reached only when the section does not start with "B"
                ' and the step name is blank.
                ValidateC(locvars, ErrorCollection)
            ElseIf section = "D" Then
                ValidateD(locqid, locvars, ErrorCollection)
            ElseIf section = "RX" Then
                ValidateRx(locqid, locvars, ErrorCollection)
            Else
                ' Any other code, including a blank section, runs no checks and only shows the
                ' generic message.
                Share.MsgBox("An error occurred in PBPValidateSectionSpecial.  Please see your System Administrator.")
            End If

        End If

        ' This keeps normal completion from falling through into the error handler's message.
        Exit Sub

ErrorHandler:
        Share.MsgBox("An error occurred in PBPValidateSectionSpecial.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)

    End Sub

End Module
