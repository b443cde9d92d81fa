' Pre-populates data-entry answers on prescription-drug screens by copying tier labels, tier cost
' structures and pre-ICL tier locations between the ICL, GAP and OOP stages for the current
' question. It reads plan settings from the first row of the PBPMRX record set and builds a
' semicolon-delimited list of the tier numbers flagged for gap coverage. It then picks one branch
' by matching phrases in the screen text. Within that branch, tiers come from the PBPMRX_T rows,
' the first PBPMRX_P row, the current field's tier id or a plain loop from 1 to the tier count.
' Each tier is handed to the copy helpers with the connection string.
Partial Module basPBPgroups

    Public Sub PrePopFromPreICL(ByRef currentscreentext As String, ByRef CurrQID As String, ByRef dataconn As String, ByVal CurrentDE_Fieldname As String)
        ' pre-populated data entry items on data screens for questions linked to pre-ICL data
        On Error Resume Next
        Dim myRow As DataRow
        Dim tstfld As String = Nothing
        Dim FirstDEtriervar As Integer = 0
        Dim i1 As Integer = 0
        Dim prefld As String = Nothing
        Dim priorfld As String = Nothing
        Dim copydownOOP As Boolean = False
        Dim FirstTiervar As Integer = 0
        Dim LastDEtriervar As Integer = 0
        Dim formtype As String = Nothing
        ' From here any run-time error jumps to L1, whose Resume Next continues at the statement
        ' after the failing one. A missing record set, row or column therefore leaves the affected
        ' variable at its earlier value instead of ending the routine.
        On Error GoTo L1
        myRow = ScreensetRecordSets.Item("PBPMRX").zDataTable.rows(0)

        ' Appending an empty string turns a DBNull column into an empty string. VB treats an empty
        ' string as equal to Nothing, so the later "= Nothing" tests check for a blank setting.
        Dim benefitype As String = myRow.Item("MRX_BENEFIT_TYPE") & ""
        Dim datalogictiercnt As String = myRow.Item("MRX_FORMULARY_TIERS_NUM") & ""
        Dim altpreiclmmp As String = myRow.Item("MRX_ALT_PRE_ICL_COST_SHARE_MMP") & ""
        Dim altoopptmmp As String = myRow.Item("MRX_ALT_CSTSHR_POST_OOPT_MMP") & ""
        Dim covglimit As String = myRow.Item("MRX_ALT_COV_LMT_YN") & ""
        Dim gapcovgind As String = myRow.Item("MRX_ALT_GAP_COVG_YN") & ""
        Dim explcl As String = myRow.Item("MRX_POST_EXCLUD_ONLY_YN") & ""
        Dim preiclexcllcl As String = myRow.Item("MRX_ALT_PRE_ICL_EXCLUD_ONLY_YN") & ""
        Dim alt_precicl_cstshare As String = Nothing
        Dim alt_oopt_precicl_cstshare As String = Nothing

        ' Benefit type 2 takes its pre-ICL and post-OOP cost-share settings from the MRX_AE_
        ' columns; every other type uses the MRX_ALT_ columns.
        If benefitype = "2" Then
            alt_precicl_cstshare = myRow.Item("MRX_AE_CSTSHR_APPLY") & ""
            alt_oopt_precicl_cstshare = myRow.Item("MRX_AE_OOPTCS_APPLY") & ""
        Else
            alt_precicl_cstshare = myRow.Item("MRX_ALT_PRE_ICL_COST_SHARE") & ""
            alt_oopt_precicl_cstshare = myRow.Item("MRX_ALT_CSTSHR_POST_OOPT") & ""
        End If

        formtype = Trim(myRow.Item("MRX_FORM_MODEL_TYPE") & "")
        ' A blank or DBNull form model type compares equal to Nothing, so tier labels are set only
        ' when a form type exists.
        If Not formtype = Nothing Then
            Call SetPBPTierLabelValue(CurrQID, formtype)
        End If

        prefld = myRow.Item("MRX_ALT_GAP_COVG_TIER") & ""

        If Not Trim(prefld) = Nothing Then
            ' Character k, for k of 2 or more, flags tier k-1 for gap coverage.
            For i1 = 2 To Len(prefld)
                If Mid$(prefld, i1, 1) = "1" Then
                    priorfld = priorfld & ";" & CStr(i1 - 1)
                End If
            Next
            ' After the loop i1 is one past the length, or 2 for a one-character string, so the
            ' first character stands for the last tier. For example, "1101" gives ;1;3 from the
            ' loop, then ;4, and the closing semicolon makes ;1;3;4;.
            If Mid(prefld, 1, 1) = "1" Then
                priorfld = priorfld & ";" & CStr(i1 - 1)
            End If

            priorfld = priorfld & ";"
        Else
            ' A blank setting yields ;0;, which none of the tier numbers 1 through 9 match in the
            ' later InStr tests.
            priorfld = ";0;"
        End If

        If InStr(currentscreentext, "Pre-ICL") > 0 Then
            ' OOP copies are enabled for types 2, 3 and 4 when the post-OOP cost-share setting is
            ' filled in, or for type 4 when the MMP post-OOP setting is filled in.
            If (benefitype = "2" And Not alt_oopt_precicl_cstshare = Nothing) Or ((benefitype = "3" Or benefitype = "4") And Not alt_oopt_precicl_cstshare = Nothing) Or (benefitype = "4" And Not altoopptmmp = Nothing) Then
                copydownOOP = True
            End If

            If (Not Trim(CurrentDE_Fieldname & "") = "" And (InStr(CurrentDE_Fieldname, "_LOCAT_") > 0)) Or InStr(currentscreentext, "Tier Type") > 0 Or InStr(currentscreentext, "Tier Locations") > 0 Or InStr(currentscreentext, "Retail Pharmacy") > 0 Or InStr(currentscreentext, "Mail-Order") > 0 Or InStr(currentscreentext, "OON and LTC") > 0 Or InStr(currentscreentext, "Medicaid Copayment ") > 0 Then
                FirstDEtriervar = 0
                FirstTiervar = 1
                ' On whichever screen, the tier window runs from 1 to the formulary tier count. A
                ' blank count makes CInt fail, the handler skips the assignment, and the upper
                ' bound stays 0, so no tier passes the range test.
                LastDEtriervar = CInt(datalogictiercnt)
            Else
                FirstDEtriervar = 0
                FirstTiervar = 1
                LastDEtriervar = CInt(datalogictiercnt)
            End If

            ' Only the first matching case runs, so for type 4 the MMP column is used only when
            ' the regular pre-ICL setting is blank.
            If benefitype = "2" And Not alt_precicl_cstshare = Nothing Then
                Call Populate_RX_PreICLCostSharing(benefitype, "MRX_AE_CSTSHR_APPLY", alt_precicl_cstshare, CurrQID, FirstDEtriervar, dataconn)
            ElseIf (benefitype = "3" Or benefitype = "4") And Not alt_precicl_cstshare = Nothing Then
                Call Populate_RX_PreICLCostSharing(benefitype, "MRX_ALT_PRE_ICL_COST_SHARE", alt_precicl_cstshare, CurrQID, FirstDEtriervar, dataconn)
            ElseIf benefitype = "4" And Not altpreiclmmp = Nothing Then
                Call Populate_RX_PreICLCostSharing(benefitype, "MRX_ALT_PRE_ICL_COST_SHARE_MMP", altpreiclmmp, CurrQID, FirstDEtriervar, dataconn)
            End If
            myRow = ScreensetRecordSets.Item("PBPMRX").zDataTable.rows(0)

            If ScreensetRecordSets.Contains("PBPMRX_T") Then
                If ScreensetRecordSets.Item("PBPMRX_T").zDataTable.rows.count > 0 Then
                    ' Rows are read by position, 0 to tier count minus 1, and each row's
                    ' MRX_TIER_ID, not the loop counter, identifies the tier. Rows outside the
                    ' window move straight to the next row.
                    For i1 = 1 To CInt(datalogictiercnt)
                        tstfld = ScreensetRecordSets.Item("PBPMRX_T").zDataTable.rows(i1 - 1).Item("MRX_TIER_ID") & ""
                        If CDbl(tstfld) >= FirstTiervar And CDbl(tstfld) <= LastDEtriervar Then
                            ' The screen-text tests run in this order. A title containing "Tier
                            ' Locations" therefore takes the Location case before the Tier Type
                            ' case is ever tried.
                            If InStr(currentscreentext, "Actuarially Equivalent") > 0 Then
                                'pre icl form
                                '2 Plus 2 Gap-Oop Q129 Tier Structure Tier Type Pre-ICL (t_tier_post_id)
                                If copydownOOP = True Then
                                    'Copies pre-Icl tier type to Oop
                                    Call CopyTierLabel("ICL", "OOP", CurrQID, tstfld, dataconn)
                                End If

                            ElseIf InStr(currentscreentext, "Location") > 0 Then
                                '2 Plus 2 Q126 Tier Locations  'saves from pre-icl (t_pre_icl_tier_id)
                                If InStr(priorfld, tstfld) > 0 Then
                                    Call CopyPreICLTierLocation("ICL", "GAP", CurrQID, tstfld, dataconn)
                                End If

                            ElseIf InStr(currentscreentext, "Tier Type") > 0 Then
                                'Q126 Tier Type and Cost-Share Structure (t_tier_post_id)
                                If copydownOOP = True Then
                                    'Populate ICL-Pre-ICL-OOP form

                                    'Copies ICL gap tier value to OOP tier value
                                    Call CopyTierLabel("ICL", "OOP", CurrQID, tstfld, dataconn)
                                    ' And binds before Or: the cost structure is copied for type 3
                                    ' or 4 when the post-OOP setting is 1, or for type 4 when the
                                    ' MMP setting is 1.
                                    If (benefitype = "3" Or benefitype = "4") And alt_oopt_precicl_cstshare = "1" Or (benefitype = "4" And altoopptmmp = "1") Then
                                        'Copies ICL gap tier cost structure value to OOP tier value
                                        Call CopyTierCostStruct("ICL", "OOP", CurrQID, tstfld, dataconn)
                                    End If
                                End If

                                ' Gap membership is a substring search in the delimited list; for
                                ' example, tier 3 is found in ;1;3;4;.
                                If InStr(priorfld, tstfld) > 0 And InStr(currentscreentext, "Medicare-Medicaid") = 0 Then
                                    'Populate ICL-Pre-ICL form and ICL-Pre-Icl-Gap Only form
                                    'Copies ICL gap tier value to pre-ICL tier value
                                    Call CopyTierLabel("ICL", "GAP", CurrQID, tstfld, dataconn)
                                End If
                            ElseIf InStr(currentscreentext, "Alternative - ICL") > 0 Then
                                If InStr(priorfld, tstfld) > 0 Then
                                    'ICL-Pre-ICL-Gap Only form
                                    Call CopyTierLabel("ICL", "GAP", CurrQID, tstfld, dataconn)
                                    Call CopyPreICLTierLocation("ICL", "GAP", CurrQID, tstfld, dataconn)
                                End If
                            End If
                        Else
                            Continue For
                        End If
                    Next
                End If
            End If
        ElseIf InStr(currentscreentext, "Alternative - ICL") > 0 Then
            'ICL-Pre-ICL-Gap form
            myRow = ScreensetRecordSets.Item("PBPMRX").zDataTable.rows(0)
            tstfld = Nothing
            datalogictiercnt = myRow.Item("MRX_FORMULARY_TIERS_NUM") & ""

            ' This branch does not read PBPMRX_T. Tiers are simply the numbers 1 to the tier
            ' count, and each is copied from ICL to GAP only when it is flagged in the gap list.
            For i1 = 1 To CInt(datalogictiercnt)
                tstfld = CStr(i1)
                If InStr(priorfld, tstfld) > 0 Then
                    Call CopyTierLabel("ICL", "GAP", CurrQID, tstfld, dataconn)
                    Call CopyPreICLTierLocation("ICL", "GAP", CurrQID, tstfld, dataconn)
                End If
            Next
        ElseIf InStr(currentscreentext, "Alternative ") > 0 And InStr(currentscreentext, " Gap") > 0 Then


            If InStr(currentscreentext, "Tier Type and Cost-Share Structure") > 0 Then
                ' The tier defaults to the tier id of the first PBPMRX_T row. When the current
                ' field's name differs from its rx_SaveFieldname, the field's own rx_tier_id is
                ' used instead.
                myRow = ScreensetRecordSets.Item("PBPMRX_T").zDataTable.rows(0)
                tstfld = myRow.Item("MRX_TIER_ID") & ""

                If CurrentDE_Fieldname <> Nothing Then
                    If Not MasterVarcollection.Item(CurrentDE_Fieldname).fieldname = MasterVarcollection.Item(CurrentDE_Fieldname).rx_SaveFieldname Then
                        tstfld = MasterVarcollection.Item(CurrentDE_Fieldname).rx_tier_id
                    End If
                End If

                'Q126 Tier Type and Cost-Share saves to pre-ICL
                If (Not alt_precicl_cstshare = Nothing Or preiclexcllcl = "2") And (covglimit = "1" Or covglimit = "2") And gapcovgind = "1" Then
                    ' This path needs pre-ICL cost sharing set or exclusion-only setting 2, a
                    ' coverage-limit setting of 1 or 2, and gap coverage 1. The OOP label is then
                    ' copied for any tier, but the GAP label and location only for flagged gap
                    ' tiers.
                    If InStr(priorfld, tstfld) > 0 Then
                        Call CopyTierLabel("ICL", "GAP", CurrQID, tstfld, dataconn)
                    End If
                    'Q126 Tier Type and Cost-Share Structure  saves from pre-ICL (t_tier_post_id)
                    Call CopyTierLabel("ICL", "OOP", CurrQID, tstfld, dataconn)
                    'Q133 Tier Locations saves from pre-ICL (t_pre_icl_tier_id)
                    If InStr(priorfld, tstfld) > 0 Then
                        Call CopyPreICLTierLocation("ICL", "GAP", CurrQID, tstfld, dataconn)
                    End If

                ElseIf InStr(priorfld, tstfld) > 0 And ((benefitype = "2" And alt_oopt_precicl_cstshare = "2") Or ((benefitype = "3" Or benefitype = "4") And alt_oopt_precicl_cstshare = "3") Or ((benefitype = "3" Or benefitype = "4") And explcl = "2")) Then
                    ' Otherwise the OOP label comes from the GAP stage rather than ICL. This
                    ' happens for a flagged gap tier whose post-OOP setting is 2 for type 2 or 3
                    ' for types 3 and 4, or whose post-ICL exclusion setting is 2 for types 3 and
                    ' 4.
                    Call CopyTierLabel("GAP", "OOP", CurrQID, tstfld, dataconn)
                End If
            Else
                tstfld = Nothing
                myRow = ScreensetRecordSets.Item("PBPMRX").zDataTable.rows(0)

                For i1 = 1 To CInt(datalogictiercnt)
                    tstfld = CStr(i1)

                    If Not alt_precicl_cstshare = Nothing And (covglimit = "1" Or covglimit = "2") And gapcovgind = "1" Then
                        If InStr(priorfld, tstfld) > 0 Then
                            Call CopyTierLabel("ICL", "GAP", CurrQID, tstfld, dataconn)
                            Call CopyPreICLTierLocation("ICL", "GAP", CurrQID, tstfld, dataconn)
                        End If

                        ' The final clause holds only on the last tier. For types 3 and 4 with
                        ' pre-ICL exclusion-only setting 2, only that tier (for example tier 5 of
                        ' 5) gets its label copied to OOP.
                        If ((benefitype = "2" And alt_oopt_precicl_cstshare = "2") Or ((benefitype = "3" Or benefitype = "4") And (alt_oopt_precicl_cstshare = "1" Or alt_oopt_precicl_cstshare = "3"))) Or ((benefitype = "3" Or benefitype = "4") And preiclexcllcl = "2" And i1 = CDbl(datalogictiercnt)) Then
                            Call CopyTierLabel("ICL", "OOP", CurrQID, tstfld, dataconn)
                        End If

                    End If
                Next
            End If
        ElseIf InStr(currentscreentext, "OOP Threshold") > 0 Then
            If InStr(currentscreentext, "Tier") > 0 Then
                ' Tier-level OOP Threshold screens work on one tier: the MRX_TIER_POST_ID of the
                ' first PBPMRX_P row.
                myRow = ScreensetRecordSets.Item("PBPMRX_P").zDataTable.rows(0)
                tstfld = myRow.Item("MRX_TIER_POST_ID") & ""
                Call CopyTierLabel("ICL", "OOP", CurrQID, tstfld, dataconn)

                If ((benefitype = "3" Or benefitype = "4") And alt_oopt_precicl_cstshare = "1") Or (benefitype = "4" And altoopptmmp = "1") Then
                    'Copies ICL gap tier cost structure value to OOP tier value
                    Call CopyTierCostStruct("ICL", "OOP", CurrQID, tstfld, dataconn)
                End If
            Else
                tstfld = Nothing
                ' And binds before Or, giving three alternatives: type 2 with post-OOP setting 1
                ' or 2; types 3 or 4 with setting 1, 2 or 3; or type 4 with MMP setting 1 or 2.
                If benefitype = "2" And (alt_oopt_precicl_cstshare = "2" Or alt_oopt_precicl_cstshare = "1") Or (benefitype = "3" Or benefitype = "4") And (alt_oopt_precicl_cstshare = "1" Or alt_oopt_precicl_cstshare = "2" Or alt_oopt_precicl_cstshare = "3") Or (benefitype = "4" And (altoopptmmp = "1" Or altoopptmmp = "2")) Then
                    For i1 = 1 To CInt(datalogictiercnt)
                        tstfld = CStr(i1)
                        Call CopyTierLabel("ICL", "OOP", CurrQID, tstfld, dataconn)
                        ' Labels are copied for every tier, but cost structures only when the
                        ' post-OOP or MMP setting is 1.
                        If ((benefitype = "3" Or benefitype = "4") And alt_oopt_precicl_cstshare = "1") Or (benefitype = "4" And altoopptmmp = "1") Then
                            'Copies ICL gap tier cost structure value to OOP tier value
                            Call CopyTierCostStruct("ICL", "OOP", CurrQID, tstfld, dataconn)
                        End If
                    Next
                End If
            End If
        End If

        ' Exit Sub keeps normal flow out of the handler, because Resume Next reached without an
        ' active error would itself raise one.
        Exit Sub
L1:
        Resume Next

    End Sub


End Module
