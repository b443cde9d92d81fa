' Checks the dental benefit entries of one screen for consistency and reports each problem through
' Fill_Warn_Array into the caller's ErrorCollection. Field values are read through
' GetValidateValue, while plan type and VBID indicator come from the first row of the PBP
' screen-set table. When no step-up is given, the cross-screen checks (BD, BD2, BC4, BD5, BC,
' VBID) run first. Then section chooses between the maximum-coverage checks and the step-up
' checks, the four-position flag strings are compared with each other, and general cost sharing is
' handed to clsB16. Nothing is returned; the result is whatever entries were added to
' ErrorCollection.
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Data.OleDb
Imports System.Reflection
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module basPBPValidate
    ''' <summary>
    ''' section "D" selects the step-up rules and any other value selects the maximum-plan rules. A
    ''' non-empty locstepup skips the whole cross-screen block. ErrorCollection is ByRef and every
    ''' message found is appended to it, so the caller must create it before the call.
    ''' </summary>
    Private Sub ValidateB16a(ByVal section As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection, ByVal locstepup As String)
        'Base1 - CSHRN B1 refers to this.
        'This sub is used in three places:  to validate Base 16a, to validate Suppl 1 (part d), and to validate Part d optional step-ups.
        '       Do not use GetScreen7Value below instead of GetValidateValue.
        On Error GoTo ErrorHandler
        Dim i As Integer, j As Integer, locFound As Boolean, locwarnmsg As String, locFieldName As String, locval As String
        Dim locans As String, locstr As String
        Dim loctype As String
        Dim FieldName As String, locSC4VBIDval As String, locBCval As String
        Dim locPlan As String, locBN As String, locEHC As String, locplantype As String

        ' Cross-screen checks run only when locstepup is empty. Each helper returns "NO" when it
        ' has nothing to report.
        If locstepup = "" Then  'Do not include if this is being called from Optional Benefit sub
            locans = ValidateBD("B16") 'BD
            ' BD2 is consulted only when BD reports nothing, so this block adds at most one
            ' warning. The returned text itself is the warning message.
            If locans <> "NO" Then
                Fill_Warn_Array(locvars, Nothing, locans, warnmsgtype, ErrorCollection, Nothing)
            Else
                locans = ValidateBD2("B16")
                If locans <> "NO" Then
                    Fill_Warn_Array(locvars, Nothing, locans, warnmsgtype, ErrorCollection, Nothing)
                End If
            End If

            locplantype = Nothing
            ' Reads row 0 directly, so the PBP table must already hold at least one row. Appending
            ' "" before Trim turns a DBNull value into an empty string instead of failing.
            Dim PBPTable As DataRow = ScreensetRecordSets("PBP").zDataTable.rows(0)
            locplantype = Trim(PBPTable("PBP_A_PLAN_TYPE") & "")
            locSC4VBIDval = Trim(PBPTable("PBP_A_VBID_INDICATOR") & "")

            ' Wrapping the code in semicolons forces an exact match against the list. For example,
            ' plan type "04" becomes ";04;" and is found, while "4" becomes ";4;" and is not.
            If InStr(";04;31;44;47;", ";" & locplantype & ";") > 0 Then     'Only done for this list of plan types
                'Edit 106
                locans = ValidateBC4("B16", locvars, ErrorCollection)
                If locans <> "NO" Then
                    'nothing
                End If
            End If
            If InStr(";47;48;", ";" & locplantype & ";") > 0 Then     'Only done for this list of plan types
                'Edit 335
                locans = ValidateBD5("B16", locvars, ErrorCollection)
                If locans <> "NO" Then
                    'nothing
                End If
            End If
            '48723 - Edit 17
            locBCval = Nothing
            ' Cleared before ValidateBC so that text from an earlier use of this variable cannot
            ' be reported. When ValidateBC returns something other than "NO", the text now held
            ' here is used as the warning.
            locBCErrorMessage = Nothing
            locBCval = ValidateBC("B16", locBCErrorMessage)
            If locBCval <> "NO" Then
                Fill_Warn_Array(locvars, Nothing, locBCErrorMessage, warnmsgtype, ErrorCollection, Nothing)
            End If

            ' The VBID and cost-sharing checks run only when the indicator is exactly "1". A blank
            ' or any other value skips both.
            If locSC4VBIDval = "1" Then
                ValidateVBID("B16")
                ValidateB19a_PartCBenefits_CostSharing("B16", locvars, ErrorCollection)
            End If

        End If
        Dim locB16d2E2 As String
        ' For any section other than "D", optional benefits are validated only when
        ' GetStandardBidFlag("D") returns "1".
        If section <> "D" Then
            locB16d2E2 = GetStandardBidFlag("D")
            If locB16d2E2 = "1" Then
                ValidateOptionalBenefits(locvars, "B16A", ErrorCollection)
            End If
            ' When the preventive maximum type is "1", the comprehensive maximum-plan flag must be
            ' "1". Blank or any other value is an error.
            If Trim(GetValidateValue("PBP_B16B_MAXBENE_TYPE")) = "1" Then 'this occur if B16d1 is filling a STANDARD bid.
                If Trim(GetValidateValue("PBP_B16A_MAXPLAN_YN")) & "" <> "1" Then
                    Fill_Warn_Array(locvars, "PBP_B16A_MAXPLAN_YN", "Must be Yes if Comprehensive Dental Maximum Plan Benefit Coverage Cost is covered under Preventive Dental Maximum Plan Benefit Coverage Cost.", errormsgtype, ErrorCollection, Nothing)
                End If
            End If
            ' This mirrors the previous rule, for the enrollee out-of-pocket maximum.
            If Trim(GetValidateValue("PBP_B16B_MAXENR_TYPE")) = "1" Then 'this occurs if B16d1 is filling STANDARD bid
                If Trim(GetValidateValue("PBP_B16A_MAXENR_YN")) & "" <> "1" Then
                    Fill_Warn_Array(locvars, "PBP_B16A_MAXENR_YN", "Must be Yes if Comprehensive Dental Maximum Enrollee Out-of-Pocket Cost is covered under Preventive Dental Maximum Enrollee Out-of-Pocket Cost.", errormsgtype, ErrorCollection, Nothing)
                End If
            End If
        Else
            'enhanced benefits - not Part E (D)
            If Trim(GetValidateValue("PBP_B16A_BENDESC_YN")) <> "1" Then
                Fill_Warn_Array(locvars, "PBP_B16A_BENDESC_YN", "Must equal Yes.  At least one Optional Step-Up benefit must be defined if optional benefit category is selected on Opt Sup Benefits Screen 2.", errormsgtype, ErrorCollection, Nothing)
            End If

            '48533 - Edit 5 - adding a second edit to potentially allow no input for part d step-up benefits
            If Trim(GetValidateValue("PBP_B16A_BENDESC_AMO_OE")) <> Nothing And Trim(GetValidateValue("PBP_B16A_BENDESC_AMO_OE")) <> "3" Then
                Fill_Warn_Array(locvars, "PBP_B16A_BENDESC_AMO_OE", errstepup, errormsgtype, ErrorCollection, Nothing)
            End If

            '48533 - Edit 5 - adding a second edit to potentially allow no input for part d step-up benefits
            If Trim(GetValidateValue("PBP_B16A_BENDESC_AMO_PC")) <> Nothing And Trim(GetValidateValue("PBP_B16A_BENDESC_AMO_PC")) <> "3" Then
                Fill_Warn_Array(locvars, "PBP_B16A_BENDESC_AMO_PC", errstepup, errormsgtype, ErrorCollection, Nothing)
            End If

            '48533 - Edit 5 - adding a second edit to potentially allow no input for part d step-up benefits
            If Trim(GetValidateValue("PBP_B16A_BENDESC_AMO_FT")) <> Nothing And Trim(GetValidateValue("PBP_B16A_BENDESC_AMO_FT")) <> "3" Then
                Fill_Warn_Array(locvars, "PBP_B16A_BENDESC_AMO_FT", errstepup, errormsgtype, ErrorCollection, Nothing)
            End If

            '48533 - Edit 5 - adding a second edit to potentially allow no input for part d step-up benefits
            If Trim(GetValidateValue("PBP_B16A_BENDESC_AMO_DX")) <> Nothing And Trim(GetValidateValue("PBP_B16A_BENDESC_AMO_DX")) <> "3" Then
                Fill_Warn_Array(locvars, "PBP_B16A_BENDESC_AMO_DX", errstepup, errormsgtype, ErrorCollection, Nothing)
            End If
        End If

        ' The EHC strings hold one flag per position: 1 Dental X-Rays, 2 Oral Exams, 3
        ' Prophylaxis, 4 Fluoride Treatment. Both strings must be non-blank for this loop to run.
        If Trim(GetValidateValue("PBP_B16A_BENDESC_EHC") & "") <> Nothing And Trim(GetValidateValue("PBP_B16A_COINS_EHC") & "") <> Nothing Then
            For i = 1 To Len(Trim(GetValidateValue("PBP_B16A_COINS_EHC")))
                ' Only an explicit "0" in the description string counts as not selected, because
                ' Mid past the end of a string returns "", which matches neither "0" nor "1". For
                ' example, BENDESC "1010" with COINS "1100" fails only at position 2, Oral Exams.
                If Mid(GetValidateValue("PBP_B16A_BENDESC_EHC"), i, 1) = "0" And Mid(GetValidateValue("PBP_B16A_COINS_EHC"), i, 1) = "1" Then
                    If i = 2 Then
                        locstr = "Oral Exams"
                    ElseIf i = 3 Then
                        locstr = "Prophylaxis (Cleaning)"
                    ElseIf i = 4 Then
                        locstr = "Fluoride Treatment"
                    ElseIf i = 1 Then
                        locstr = "Dental X-Rays"
                    End If
                    Fill_Warn_Array(locvars, "PBP_B16A_COINS_EHC", locstr & " cannot be selected unless it is also selected on Base 1.", errormsgtype, ErrorCollection, Nothing)
                End If
            Next
        End If

        ' This is the same positional rule as the coinsurance loop above, applied to the copayment
        ' EHC string.
        If Trim(GetValidateValue("PBP_B16A_BENDESC_EHC") & "") <> Nothing And Trim(GetValidateValue("PBP_B16A_COPAY_EHC") & "") <> Nothing Then
            For i = 1 To Len(Trim(GetValidateValue("PBP_B16A_COPAY_EHC")))
                If Mid(GetValidateValue("PBP_B16A_BENDESC_EHC"), i, 1) = "0" And Mid(GetValidateValue("PBP_B16A_COPAY_EHC"), i, 1) = "1" Then
                    If i = 2 Then
                        locstr = "Oral Exams"
                    ElseIf i = 3 Then
                        locstr = "Prophylaxis (Cleaning)"
                    ElseIf i = 4 Then
                        locstr = "Fluoride Treatment"
                    ElseIf i = 1 Then
                        locstr = "Dental X-Rays"
                    End If
                    Fill_Warn_Array(locvars, "PBP_B16A_COPAY_EHC", locstr & " cannot be selected unless it is also selected on Base 1.", errormsgtype, ErrorCollection, Nothing)
                End If
            Next
        End If


        ' Each position marked in the combined coinsurance field must also be "1" in the
        ' coinsurance EHC string. The loop runs to the length of the EHC string, so positions
        ' beyond it are not checked here.
        If Trim(GetValidateValue("PBP_B16A_COINS_CSERV_SC_POV") & "") <> Nothing And Trim(GetValidateValue("PBP_B16A_COINS_EHC") & "") <> Nothing Then
            For i = 1 To Len(Trim(GetValidateValue("PBP_B16A_COINS_EHC")))
                If Mid(GetValidateValue("PBP_B16A_COINS_EHC"), i, 1) = "0" And Mid(GetValidateValue("PBP_B16A_COINS_CSERV_SC_POV"), i, 1) = "1" Then
                    If i = 2 Then
                        locstr = "Oral Exams"
                    ElseIf i = 3 Then
                        locstr = "Prophylaxis (Cleaning)"
                    ElseIf i = 4 Then
                        locstr = "Fluoride Treatment"
                    ElseIf i = 1 Then
                        locstr = "Dental X-Rays"
                    End If
                    Fill_Warn_Array(locvars, "PBP_B16A_COINS_CSERV_SC_POV", locstr & " cannot be selected unless the benefit is also selected for Coinsurance.", errormsgtype, ErrorCollection, Nothing)
                End If
            Next
        End If

        ' This is the copayment counterpart: combined copayment positions must also be selected in
        ' the copayment EHC string.
        If Trim(GetValidateValue("PBP_B16A_COPAY_CSERV_SC_POV") & "") <> Nothing And Trim(GetValidateValue("PBP_B16A_COPAY_EHC") & "") <> Nothing Then
            For i = 1 To Len(Trim(GetValidateValue("PBP_B16A_COPAY_EHC")))
                If Mid(GetValidateValue("PBP_B16A_COPAY_EHC"), i, 1) = "0" And Mid(GetValidateValue("PBP_B16A_COPAY_CSERV_SC_POV"), i, 1) = "1" Then
                    If i = 2 Then
                        locstr = "Oral Exams"
                    ElseIf i = 3 Then
                        locstr = "Prophylaxis (Cleaning)"
                    ElseIf i = 4 Then
                        locstr = "Fluoride Treatment"
                    ElseIf i = 1 Then
                        locstr = "Dental X-Rays"
                    End If
                    Fill_Warn_Array(locvars, "PBP_B16A_COPAY_CSERV_SC_POV", locstr & " cannot be selected unless the benefit is also selected for Copayment.", errormsgtype, ErrorCollection, Nothing)
                End If
            Next
        End If

        ' This is a shared module-level name, and it is set here before both the blank check and
        ' the messages that use it.
        locNote_FieldName = "PBP_B16A_NOTES"
        ' This applies only when coinsurance and copayment are both "1" and the notes field is
        ' blank. A non-blank note suppresses every message in this block.
        If Trim(GetValidateValue("PBP_B16A_COINS_YN")) = "1" And Trim(GetValidateValue("PBP_B16A_COPAY_YN")) = "1" And Trim(GetValidateValue(locNote_FieldName) & "") = Nothing Then
            'Dental Coinsurance and Copayment at same time!  Confirm a note if present.
            'Note from 2009:  I am not making a note relate to a particular type of benefit, because most notes have no benefit
            '   category associated.
            If Trim(GetValidateValue("PBP_B16A_COPAY_CSERV_SC_POV") & "") <> Nothing And Trim(GetValidateValue("PBP_B16A_COINS_EHC") & "") <> Nothing Then
                ' One message is added for each position where a service has coinsurance and also
                ' appears in combined copayment. For example, "1100" against "0110" adds one
                ' message, for Oral Exams.
                For i = 1 To 4
                    If Mid(Trim(GetValidateValue("PBP_B16A_COINS_EHC") & ""), i, 1) = "1" And Mid(Trim(GetValidateValue("PBP_B16A_COPAY_CSERV_SC_POV") & ""), i, 1) = "1" Then
                        If i = 2 Then
                            locstr = "Oral Exams"
                        ElseIf i = 3 Then
                            locstr = "Prophylaxis (Cleaning)"
                        ElseIf i = 4 Then
                            locstr = "Fluoride Treatment"
                        ElseIf i = 1 Then
                            locstr = "Dental X-Rays"
                        End If
                        Fill_Warn_Array(locvars, locNote_FieldName, "You must provide a note of explanation when entering both a copayment and coinsurance for " & locstr & ".", errormsgtype, ErrorCollection, Nothing)
                    End If
                Next
            End If
            ' This is the reverse pairing: copayment EHC against combined coinsurance, with one
            ' message per shared position.
            If Trim(GetValidateValue("PBP_B16A_COINS_CSERV_SC_POV") & "") <> Nothing And Trim(GetValidateValue("PBP_B16A_COPAY_EHC") & "") <> Nothing Then
                For i = 1 To 4
                    If Mid(Trim(GetValidateValue("PBP_B16A_COPAY_EHC") & ""), i, 1) = "1" And Mid(Trim(GetValidateValue("PBP_B16A_COINS_CSERV_SC_POV") & ""), i, 1) = "1" Then
                        If i = 2 Then
                            locstr = "Oral Exams"
                        ElseIf i = 3 Then
                            locstr = "Prophylaxis (Cleaning)"
                        ElseIf i = 4 Then
                            locstr = "Fluoride Treatment"
                        ElseIf i = 1 Then
                            locstr = "Dental X-Rays"
                        End If
                        Fill_Warn_Array(locvars, locNote_FieldName, "You must provide a note of explanation when entering both a copayment and coinsurance for " & locstr & ".", errormsgtype, ErrorCollection, Nothing)
                    End If
                Next
            End If
        End If

        ' The general cost-sharing checks go to a clsB16 built from basCategoryLookup.c.B16a. It
        ' receives the same locvars, ErrorCollection and section, so its messages land in the same
        ' collection.
        Dim locB16a As clsB16
        locB16a = New clsB16(basCategoryLookup.c.B16a)
        Call locB16a.ValidateGeneralCostSharing(locvars, ErrorCollection, section)

        ' This is stricter than the earlier loop. Any value other than "1" in the description
        ' string fails, including a missing position. For example, BENDESC "11" with combined
        ' "0010" fails Prophylaxis, because Mid returns "" for position 3.
        If Trim(GetValidateValue("PBP_B16A_COINS_CSERV_SC_POV")) <> Nothing Then
            If Mid(Trim(GetValidateValue("PBP_B16A_COINS_CSERV_SC_POV")), 2, 1) = "1" And Mid(Trim(GetValidateValue("PBP_B16A_BENDESC_EHC")), 2, 1) <> "1" Then
                Fill_Warn_Array(locvars, "PBP_B16A_COINS_CSERV_SC_POV", "Oral Exams may not be selected for this field because Oral Exams benefit type was not selected for enhanced benefits on Base 1.", errormsgtype, ErrorCollection, Nothing)
            End If

            If Mid(Trim(GetValidateValue("PBP_B16A_COINS_CSERV_SC_POV")), 3, 1) = "1" And Mid(Trim(GetValidateValue("PBP_B16A_BENDESC_EHC")), 3, 1) <> "1" Then
                Fill_Warn_Array(locvars, "PBP_B16A_COINS_CSERV_SC_POV", "Prophylaxis (Cleaning) may not be selected for this field because Prophylaxis (Cleaning) benefit type was not selected for enhanced benefits on Base 1.", errormsgtype, ErrorCollection, Nothing)
            End If

            If Mid(Trim(GetValidateValue("PBP_B16A_COINS_CSERV_SC_POV")), 4, 1) = "1" And Mid(Trim(GetValidateValue("PBP_B16A_BENDESC_EHC")), 4, 1) <> "1" Then
                Fill_Warn_Array(locvars, "PBP_B16A_COINS_CSERV_SC_POV", "Fluoride Treatment may not be selected for this field because Fluoride Treatment benefit type was not selected for enhanced benefits on Base 1.", errormsgtype, ErrorCollection, Nothing)
            End If

            If Mid(Trim(GetValidateValue("PBP_B16A_COINS_CSERV_SC_POV")), 1, 1) = "1" And Mid(Trim(GetValidateValue("PBP_B16A_BENDESC_EHC")), 1, 1) <> "1" Then
                Fill_Warn_Array(locvars, "PBP_B16A_COINS_CSERV_SC_POV", "Dental X-Rays may not be selected for this field because Dental X-Rays benefit type was not selected for enhanced benefits on Base 1.", errormsgtype, ErrorCollection, Nothing)
            End If
            j = 0
            ' Counts the "1" flags across the untrimmed field.
            For i = 1 To Len(GetValidateValue("PBP_B16A_COINS_CSERV_SC_POV"))
                If Mid(GetValidateValue("PBP_B16A_COINS_CSERV_SC_POV"), i, 1) & "" = "1" Then
                    j = j + 1
                End If
            Next
            ' Zero or one selection fails. For example, "0100" gives j = 1 and an error, while
            ' "1100" gives j = 2 and passes.
            If j <= 1 Then
                Fill_Warn_Array(locvars, "PBP_B16A_COINS_CSERV_SC_POV", "At least two Combined Preventive Services must be selected.", errormsgtype, ErrorCollection, Nothing)
            End If
        End If

        If Trim(GetValidateValue("PBP_B16A_COPAY_CSERV_SC_POV")) <> Nothing Then
            If Mid(Trim(GetValidateValue("PBP_B16A_COPAY_CSERV_SC_POV")), 2, 1) = "1" And Mid(Trim(GetValidateValue("PBP_B16A_BENDESC_EHC")), 2, 1) <> "1" Then
                Fill_Warn_Array(locvars, "PBP_B16A_COPAY_CSERV_SC_POV", "Oral Exams may not be selected for this field because Oral Exams benefit type was not selected for enhanced benefits on Base 1.", errormsgtype, ErrorCollection, Nothing)
            End If

            If Mid(Trim(GetValidateValue("PBP_B16A_COPAY_CSERV_SC_POV")), 3, 1) = "1" And Mid(Trim(GetValidateValue("PBP_B16A_BENDESC_EHC")), 3, 1) <> "1" Then
                Fill_Warn_Array(locvars, "PBP_B16A_COPAY_CSERV_SC_POV", "Prophylaxis (Cleaning) may not be selected for this field because Prophylaxis (Cleaning) benefit type was not selected for enhanced benefits on Base 1.", errormsgtype, ErrorCollection, Nothing)
            End If

            If Mid(Trim(GetValidateValue("PBP_B16A_COPAY_CSERV_SC_POV")), 4, 1) = "1" And Mid(Trim(GetValidateValue("PBP_B16A_BENDESC_EHC")), 4, 1) <> "1" Then
                Fill_Warn_Array(locvars, "PBP_B16A_COPAY_CSERV_SC_POV", "Fluoride Treatment may not be selected for this field because Fluoride Treatment benefit type was not selected for enhanced benefits on Base 1.", errormsgtype, ErrorCollection, Nothing)
            End If

            If Mid(Trim(GetValidateValue("PBP_B16A_COPAY_CSERV_SC_POV")), 1, 1) = "1" And Mid(Trim(GetValidateValue("PBP_B16A_BENDESC_EHC")), 1, 1) <> "1" Then
                Fill_Warn_Array(locvars, "PBP_B16A_COPAY_CSERV_SC_POV", "Dental X-Rays may not be selected for this field because Dental X-Rays benefit type was not selected for enhanced benefits on Base 1.", errormsgtype, ErrorCollection, Nothing)
            End If
            ' j is reset so the coinsurance count above does not carry into the copayment count.
            j = 0
            For i = 1 To Len(GetValidateValue("PBP_B16A_COPAY_CSERV_SC_POV"))
                If Mid(GetValidateValue("PBP_B16A_COPAY_CSERV_SC_POV"), i, 1) & "" = "1" Then
                    j = j + 1
                End If
            Next
            If j <= 1 Then
                Fill_Warn_Array(locvars, "PBP_B16A_COPAY_CSERV_SC_POV", "At least two Combined Preventive Services must be selected.", errormsgtype, ErrorCollection, Nothing)
            End If
        End If

        ' This stops the normal path from falling into the handler and showing the error box.
        Exit Sub

ErrorHandler:
        ' Err.Description is added to the message, and the sub then ends without passing the error
        ' to the caller.
        MsgBox("An error occurred in PBPerrordll (General) ValidateB16a.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " & Err.Description)
    End Sub

End Module
