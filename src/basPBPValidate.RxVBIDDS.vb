' Checks the DS VBID drug cost-sharing fields in row 0 of the PBPMRX screenset table and records a
' warning through Fill_Warn_Array for each value that breaks a limit. The modified deductible is
' checked first against a fixed ceiling. Then, for the pre-ICL and gap categories in turn (retail,
' out-of-network, mail-order, long-term care), each copay is read as text, skipped if blank, and
' compared numerically with the LIS brand amount. The shared locfield, locamt and loccategory
' variables are reassigned block by block, so each message uses whatever category was set last.
' Nothing is returned; all findings accumulate in errorcollection.
Imports PBP2022.PublicDeclares
Partial Module basPBPValidate

    ''' <summary>
    ''' Reads only row 0 of ScreensetRecordSets("PBPMRX").zdatatable, so that table must hold at
    ''' least one row. Apart from the deductible check, a missing row or column raises an exception
    ''' that reaches the caller.
    ''' </summary>
    Private Sub ValidateRx_VBIDDS(ByVal locvars As Collection, ByRef errorcollection As Collection)

        ' Holds the current field's value as text. Appending "" turns a DBNull cell into an empty
        ' string, which is how unanswered fields are recognised and skipped.
        Dim locamt As String = ""
        Dim locfield As String = ""
        Dim loccategory As String = ""

        ' Any exception in the deductible check is swallowed here, so a bad value or missing
        ' column only skips that one check and the copay checks still run.
        Try
            ' The ceiling is a fixed 480.0, not MedicareDefinedDeductible, even though the message
            ' quotes that value.
            Dim locdstier3deductibleamount As Double = 480.0

            ' Val returns 0 for an empty or non-numeric start, so a blank deductible never warns.
            ' For example, "500" becomes 500, which is over 480 and warns, while "480" passes.
            If Val(ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item("MRX_VBD_DS_TIER_MOD_DED_AMT") & "") > locdstier3deductibleamount Then
                Fill_Warn_Array(locvars, "MRX_VBD_DS_TIER_MOD_DED_AMT",
                              "The Rx DS VBID modified deductible must be less than or equal to the Medicare-defined Part D deductible amount $" & MedicareDefinedDeductible & ".",
                              errormsgtype, errorcollection)
            End If

        Catch ex As Exception
        End Try

        ' All three limits start from the same cPartD_LISBrandAmount, so the 1-, 2- and 3-month
        ' copays are held to one value. Separate variables let a single supply length be changed
        ' without touching the others.
        Dim loclisamount As Double = cPartD_LISBrandAmount
        Dim loclis2mamount As Double = cPartD_LISBrandAmount
        Dim loclis3mamount As Double = cPartD_LISBrandAmount

        loccategory = "Pre-ICL Standard Retail"

        locfield = "MRX_VBD_DS_SRCS_COPAY_1M_NUM"
        ' Each block below follows the same pattern: set locfield, read its text, skip it if
        ' blank, otherwise compare it with CDbl. Non-numeric text makes CDbl throw outside any
        ' Try, which stops validation of the remaining fields.
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            ' Example: with an LIS amount of 10, a value of "12.5" becomes 12.5, which is greater
            ' than 10 and warns. A value of exactly 10 does not.
            If CDbl(locamt) > loclisamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 1-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclisamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If

        locfield = "MRX_VBD_DS_SRCS_COPAY_2M_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclis2mamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 2-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclis2mamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If

        locfield = "MRX_VBD_DS_SRCS_COPAY_3M_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclis3mamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 3-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclis3mamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If

        ' Out-of-network is checked against the 1-month limit and also for equality with the
        ' standard retail 1-month value.
        loccategory = "Pre-ICL Out-of-Network"

        locfield = "MRX_VBD_DS_OONP_COPAY_1M_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclisamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 1-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclisamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If
        ' locamt still holds the out-of-network 1-month value here. VB's And evaluates both sides,
        ' which is harmless because both are plain string tests. The comparison runs only when
        ' both fields are filled in.
        If locamt <> vbNullString And ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item("MRX_VBD_DS_SRCS_COPAY_1M_NUM") & "" <> vbNullString Then
            ' The values are compared as numbers, so "5" and "5.00" count as equal. A retail value
            ' of 5 with an out-of-network value of 7 warns here, and also above if 7 exceeds the
            ' LIS amount.
            If CDbl(locamt) <> CDbl(ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item("MRX_VBD_DS_SRCS_COPAY_1M_NUM") & "") Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 1-month copay (" & locamt & ") must be the same as the Standard Retail 1-month value (Pre-ICL) .", errormsgtype, errorcollection)
            End If
        End If

        ' The "Other" copay keeps the out-of-network category label and is held to the 1-month LIS
        ' limit.
        locfield = "MRX_VBD_DS_OON_COPAY_OTH_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclisamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " Other copay (" & locamt & ") cannot be greater than the LIS copay (" & loclisamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If

        ' Mail-order fields use the SMOCS prefix before the gap and the SMOC prefix in the gap
        ' section, so field names cannot be built by simply adding the G_ prefix.
        loccategory = "Pre-ICL Standard Mail-Order"

        locfield = "MRX_VBD_DS_SMOCS_COPAY_1M_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclisamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 1-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclisamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If

        locfield = "MRX_VBD_DS_SMOCS_COPAY_2M_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclis2mamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 2-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclis2mamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If

        locfield = "MRX_VBD_DS_SMOCS_COPAY_3M_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclis3mamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 3-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclis3mamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If

        ' Long-term care has only a 1-month field, in both the pre-ICL and the gap sections.
        loccategory = "Pre-ICL Long-Term Care"

        locfield = "MRX_VBD_DS_LTCP_COPAY_1M_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclisamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 1-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclisamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If


        ' The gap section repeats the pre-ICL checks on fields that carry the G_ prefix, using the
        ' same limits.
        loccategory = "Gap Standard Retail"

        locfield = "MRX_VBD_DS_G_SRCS_COPAY_1M_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclisamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 1-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclisamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If

        locfield = "MRX_VBD_DS_G_SRCS_COPAY_2M_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclis2mamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 2-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclis2mamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If

        locfield = "MRX_VBD_DS_G_SRCS_COPAY_3M_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclis3mamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 3-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclis3mamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If

        loccategory = "Gap Out-of-Network"

        locfield = "MRX_VBD_DS_G_OONP_COPAY_1M_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclisamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 1-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclisamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If
        ' This is the gap counterpart of the pre-ICL equality rule. The gap out-of-network 1-month
        ' value must numerically match the gap standard retail 1-month value whenever both are
        ' present.
        If locamt <> vbNullString And ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item("MRX_VBD_DS_G_SRCS_COPAY_1M_NUM") & "" <> vbNullString Then
            If CDbl(locamt) <> CDbl(ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item("MRX_VBD_DS_G_SRCS_COPAY_1M_NUM") & "") Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 1-month copay (" & locamt & ") must be the same as the Standard Retail 1-month value (Gap) .", errormsgtype, errorcollection)
            End If
        End If

        ' As in pre-ICL, the gap "Other" copay is reported under the out-of-network category and
        ' uses the 1-month limit.
        locfield = "MRX_VBD_DS_G_OON_COPAY_OTH_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclisamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " Other copay (" & locamt & ") cannot be greater than the LIS copay (" & loclisamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If


        loccategory = "Gap Standard Mail-Order"

        locfield = "MRX_VBD_DS_G_SMOC_COPAY_1M_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclisamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 1-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclisamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If

        locfield = "MRX_VBD_DS_G_SMOC_COPAY_2M_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclis2mamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 2-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclis2mamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If

        locfield = "MRX_VBD_DS_G_SMOC_COPAY_3M_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclis3mamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 3-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclis3mamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If

        ' This is the last check. Any warnings added along the way remain in errorcollection for
        ' the caller.
        loccategory = "Gap Long-Term Care"

        locfield = "MRX_VBD_DS_G_LTCP_COPAY_1M_NUM"
        locamt = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item(locfield) & ""
        If locamt <> vbNullString Then
            If CDbl(locamt) > loclisamount Then
                Fill_Warn_Array(locvars, locfield, "The " & loccategory & " 1-month copay (" & locamt & ") cannot be greater than the LIS copay (" & loclisamount.ToString & ").", errormsgtype, errorcollection)
            End If
        End If

    End Sub

End Module
