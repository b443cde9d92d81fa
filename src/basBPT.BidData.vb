' Loads one plan's bid data, found by its QID, into the module-level Bid* fields that other code
' in basBPT reads. It reads the plan record joined with its Part D rows, then optionally the MA
' and PD region codes, then the list of optional supplemental benefit descriptions. Each run
' resets the fields it covers, so nothing from the previous plan remains. The PD region lookup
' depends on BidPartD from the first step, so the order of the steps matters. It returns True on
' success; any runtime error shows a message and returns False, with fields possibly half updated.
Partial Module basBPT

    Public Function GetPBPBidData(ByVal inQID As String, ByRef inPlanOptions As Collection) As Boolean
        On Error GoTo Error_Handler

        Dim RecPtr As DataSet
        Dim i As Integer

        ' Stays False unless the code reaches Return True, so the error path always reports
        ' failure.
        GetPBPBidData = False

        ' Inner join: a plan with no pbpmrx or pbpb19 row returns no rows. The fields in the block
        ' below are then set to Nothing.
        RecPtr = Transaction.OpenRecordset("select a.*, b.MRX_VBD_YN, b.mrx_drug_ben_yn,b.MRX_BENEFIT_TYPE, b.MRX_ALT_EXCL_DRUGS_YN, " & _
                                           " b.MRX_ALT_PRE_ICL_COST_SHARE, b.MRX_ALT_COV_LMT_YN, b.MRX_ALT_CSTSHR_POST_OOPT, b.MRX_REDUCT_COST_YN, c.PBP_B19A_VBD_YN" & _
                                           " from pbp a, pbpmrx b, pbpb19 c" & _
                                           " where a.qid = b.qid" & _
                                           " and a.qid = c.qid" & _
                                           " and a.qid='" & Replace(inQID, "'", "''") & "'", PBPDataConn, Nothing)

        ' Only the first row is used; the QID is taken to pick out one plan.
        If RecPtr.Tables("BASE").Rows.Count > 0 Then
            With RecPtr.Tables("BASE").Rows(0)

                ' Joining vbNullString turns a null column into an empty string before Trim, so
                ' the comparisons below never see DBNull.
                BidContract = Trim(.Item("PBP_A_CONTRACT_NUMBER") & vbNullString)
                BidOrgName = Trim(.Item("PBP_A_ORG_NAME") & vbNullString)
                BidPlan = Trim(.Item("PBP_A_PLAN_IDENTIFIER") & vbNullString)
                BidSegment = Trim(.Item("PBP_A_SEGMENT_ID") & vbNullString)
                BidQID = FormatQID(BidContract, BidPlan, BidSegment)
                BidPlanName = Trim(.Item("PBP_A_PLAN_NAME") & vbNullString)
                BidPlanType = Trim(.Item("PBP_A_PLAN_TYPE") & vbNullString)
                BidPlanTypeDesc = UCase(GetDescription("PBP_A_PLAN_TYPE", Trim(.Item("PBP_A_PLAN_TYPE") & vbNullString)))
                ' Codes are compared as trimmed text, so " 1 " counts as "1"; any other code,
                ' including empty, leaves the value Nothing.
                If Trim(.Item("PBP_A_BEN_COV") & vbNullString) = "1" Then
                    BidEnrolleeType = "A/B"
                ElseIf Trim(.Item("PBP_A_BEN_COV") & vbNullString) = "2" Then
                    BidEnrolleeType = "PART B ONLY"
                Else
                    BidEnrolleeType = Nothing
                End If
                If Trim(.Item("PBP_A_SPECIAL_NEED_FLAG") & vbNullString) = "1" Then
                    BidSNPTypeYN = "Y"
                ElseIf Trim(.Item("PBP_A_SPECIAL_NEED_FLAG") & vbNullString) = "2" Then
                    BidSNPTypeYN = "N"
                Else
                    BidSNPTypeYN = Nothing
                End If

                ' Only codes 1, 3 and 4 are mapped, so code "2" or a blank gives "N/A" rather than
                ' Nothing.
                If Trim(.Item("PBP_A_SPECIAL_NEED_PLAN_TYPE") & vbNullString) = "1" Then
                    BidSNPType = "Institutional"
                ElseIf Trim(.Item("PBP_A_SPECIAL_NEED_PLAN_TYPE") & vbNullString) = "3" Then
                    BidSNPType = "Dual-Eligible"
                ElseIf Trim(.Item("PBP_A_SPECIAL_NEED_PLAN_TYPE") & vbNullString) = "4" Then
                    BidSNPType = "Chronic or Disabling Condition"
                Else
                    BidSNPType = "N/A"
                End If

                If Trim(.Item("MRX_DRUG_BEN_YN") & vbNullString) = "1" Then
                    BidPartD = "Y"
                ElseIf Trim(.Item("MRX_DRUG_BEN_YN") & vbNullString) = "2" Then
                    BidPartD = "N"
                Else
                    BidPartD = Nothing
                End If

                ' Codes 1 to 4 map to the short type codes in order; for example "3" gives "BA".
                If Trim(.Item("MRX_BENEFIT_TYPE") & vbNullString) = "1" Then
                    BidPartDType = "DS"
                ElseIf Trim(.Item("MRX_BENEFIT_TYPE") & vbNullString) = "2" Then
                    BidPartDType = "AE"
                ElseIf Trim(.Item("MRX_BENEFIT_TYPE") & vbNullString) = "3" Then
                    BidPartDType = "BA"
                ElseIf Trim(.Item("MRX_BENEFIT_TYPE") & vbNullString) = "4" Then
                    BidPartDType = "EA"
                Else
                    BidPartDType = Nothing
                End If

                BidExcludedDrugs = Trim(.Item("MRX_ALT_EXCL_DRUGS_YN") & vbNullString)
                BidNoCostPreICL = Trim(.Item("MRX_ALT_PRE_ICL_COST_SHARE") & vbNullString)
                BidCostICLGap = Trim(.Item("MRX_ALT_COV_LMT_YN") & vbNullString)
                BidNoCostCat = Trim(.Item("MRX_ALT_CSTSHR_POST_OOPT") & vbNullString)

                ' These four flags are always "Y" or "N" when a row exists: anything other than
                ' "1", even a blank, counts as "N".
                If Trim(.Item("PBP_A_VBID_INDICATOR") & vbNullString) = "1" Then
                    BidVBIDIndicator_PartC = "Y"
                Else
                    BidVBIDIndicator_PartC = "N"
                End If

                If Trim(.Item("MRX_VBD_YN") & vbNullString) = "1" Then
                    BidVBIDIndicator_PartD = "Y"
                Else
                    BidVBIDIndicator_PartD = "N"
                End If

                If Trim(.Item("PBP_A_PDSS_MODEL_FLAG") & vbNullString) = "1" Then
                    BidSSMIndicator = "Y"
                Else
                    BidSSMIndicator = "N"
                End If

                If Trim(.Item("PBP_A_PARTD_MODEL_FLAG") & vbNullString) = "1" Then
                    BidPartDModelIndicator = "Y"
                Else
                    BidPartDModelIndicator = "N"
                End If


            End With      'RecPtr.Tables("BASE").Rows(0)
        Else
            ' With no row, every field is cleared, including the flags that would otherwise
            ' default to "N".
            BidContract = Nothing
            BidOrgName = Nothing
            BidPlan = Nothing
            BidSegment = Nothing
            BidQID = Nothing
            BidPlanName = Nothing
            BidPlanType = Nothing
            BidPlanTypeDesc = Nothing
            BidEnrolleeType = Nothing
            BidSNPTypeYN = Nothing
            BidSNPType = Nothing
            BidPartD = Nothing
            BidPartDType = Nothing
            BidExcludedDrugs = Nothing
            BidNoCostPreICL = Nothing
            BidCostICLGap = Nothing
            BidNoCostCat = Nothing
            BidVBIDIndicator_PartC = Nothing
            BidVBIDIndicator_PartD = Nothing
            BidSSMIndicator = Nothing
            BidPartDModelIndicator = Nothing
        End If

        RecPtr.Dispose()

        '*****************************************************************************
        BidMARegion = Nothing
        BidPDRegion = Nothing

        ' A Collection raises an error for a missing key, so a QID absent from inPlanOptions goes
        ' to the error handler.
        If inPlanOptions(inQID)("require_ma_bpt") = 1 Then
            RecPtr = Transaction.OpenRecordset("select a.*, b.pbp_a_national_yn from PBPREGIONS a, pbpplans b where a.pbp_a_squish_id = b.pbp_a_squish_id and a.PBP_A_SQUISH_ID='" & Replace(inQID, "'", "''") & "' and a.PBP_A_REGION_TYPE = 'MA'", PBPPlansConn, Nothing)
            If RecPtr.Tables("BASE").Rows.Count > 0 Then
                ' Only the first MA region row is used; "N/A" below marks a required region that
                ' was not found, which is different from Nothing, meaning not required.
                BidMARegion = Trim(RecPtr.Tables("BASE").Rows(0).Item("PBP_A_REGION_CODE") & vbNullString)
            Else
                BidMARegion = "N/A"
            End If
            RecPtr.Dispose()
        End If

        ' Depends on BidPartD being set above. If the first query found no row, BidPartD is
        ' Nothing.
        If (inPlanOptions(inQID)("require_pd_bpt") = 1 Or _
            inPlanOptions(inQID)("require_pd_bpt") = 3) And _
            BidPartD = "Y" Then
            ' The QID is matched against PBP_A_SQUISH_ID, with single quotes doubled as in the
            ' other queries; for example A'B becomes A''B.
            RecPtr = Transaction.OpenRecordset("select a.*, b.pbp_a_national_yn from PBPREGIONS a, pbpplans b where a.pbp_a_squish_id = b.pbp_a_squish_id and a.PBP_A_SQUISH_ID='" & Replace(inQID, "'", "''") & "' and a.PBP_A_REGION_TYPE = 'PD'", PBPPlansConn, Nothing)
            If RecPtr.Tables("BASE").Rows.Count > 0 Then
                BidPDRegion = Trim(RecPtr.Tables("BASE").Rows(0).Item("PBP_A_REGION_CODE") & vbNullString)
            Else
                BidPDRegion = "N/A"
            End If
            RecPtr.Dispose()
        End If
        '*****************************************************************************

        BidOptSuppCount = 0

        ' Every slot is cleared before loading, so a plan with fewer options than the previous
        ' plan leaves no old descriptions behind.
        For i = 0 To UBound(BidOptSupDescrip)
            BidOptSupDescrip(i) = Nothing
        Next

        ' Sorting on val() orders identifiers by number, so "10" comes after "9" instead of before
        ' "2" as text.
        RecPtr = Transaction.OpenRecordset("select * from PBPD_OPT WHERE QID='" & Replace(inQID, "'", "''") & "' order by val(PBP_D_OPT_IDENTIFIER) ", PBPDataConn, Nothing)
        If RecPtr.Tables("BASE").Rows.Count > 0 Then
            ' BidOptSuppCount serves as both the row index and the array index; with 3 rows it
            ' fills slots 0 to 2 and ends at 3, which is the count callers read.
            Do While BidOptSuppCount < RecPtr.Tables("BASE").Rows.Count

                BidOptSupDescrip(BidOptSuppCount) = Trim(RecPtr.Tables("BASE").Rows(BidOptSuppCount).Item("PBP_D_OPT_DESCRIPTION") & vbNullString)

                BidOptSuppCount += 1
            Loop
        End If

        RecPtr.Dispose()

        ' Returns before the handler label, so a successful run never shows the error message.
        Return True

Error_Handler:
        Share.MsgBox("An error occurred in GetPBPBidData.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " & Err.Description)
        GetPBPBidData = False
        ' RecPtr can be Nothing when the first query itself fails, hence the check.
        If RecPtr IsNot Nothing Then RecPtr.Dispose()
        Exit Function

    End Function

End Module
