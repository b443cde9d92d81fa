' Cross-checks the inpatient hospital cost-sharing answers in Section B against the plan's Section
' D deductible setup and records a warning for each conflict. ValidateBD3 first gathers the
' Section D deductible values, through GetValidateValue when Section D is the section being
' validated and from the stored PBPD row otherwise. It then queries the Section B Medicare-defined
' cost-sharing flags for the acute (B1A) and psychiatric (B1B) categories. Each flagged category
' is tested against the deductible's category list, amount type, differential picklist and amount,
' and the findings are collected in text accumulators and reported through Fill_Warn_Array. When a
' Section B form is validated, it also compares tier counts with the differential deductible tier
' amounts and, if any problem was found, updates status columns of the pbp row.
Imports PBP2022.PublicDeclares

Partial Module basPBPValidate

    ''' <summary>
    ''' sectionin selects both which tables are queried and where warnings attach ("D" ties them to
    ''' Section D fields). The function returns "YES" when any check failed, "NO" otherwise, and
    ''' Nothing after a runtime error, so callers can tell a failure from a clean pass.
    ''' </summary>
    Public Function ValidateBD3(ByVal sectionin As String, ByVal locvars As Collection, ByRef Errorcollection As Collection) As String

        On Error GoTo ValidateBD3_Error

        Dim l_ds As DataSet = Nothing
        Dim l_sql As String

        Dim l_field_id(12) As String
        Dim l_result_YN As String = "NO"
        Dim l_result_a As String = Nothing
        Dim l_result_b As String = Nothing
        Dim l_result_c As String = Nothing
        Dim l_result_d As String = Nothing
        Dim l_result_e As String = Nothing
        Dim l_cat As Integer
        Dim l_from As String = Nothing
        Dim l_where As String = Nothing
        Dim l_select As String = Nothing
        Dim l_section_Bcats As String = Nothing
        Dim l_check As Boolean = False
        Dim l_D_ANN_DEDUCT_INN_MC_CATS As String = Nothing
        Dim l_D_ANN_DEDUCT_AMT As String = Nothing
        Dim l_D_ANN_DEDUCT_AMT_TYPE As String = Nothing
        Dim l_D_DIFF_DEDUCT_CATS As String = Nothing
        Dim l_D_ANN_DEDUCT_COMB_TYPE As String = Nothing
        Dim l_qid As String

        Dim sErrorHeader As String = Nothing
        Dim sErrorType As String = Nothing
        Dim sDiffDeductHeader As String = Nothing

        Dim SQL As String

        l_result_YN = "NO"
        l_result_a = Nothing
        l_result_c = Nothing
        l_result_b = Nothing
        l_result_d = Nothing

        '<- Medicare-Defined cost sharing check
        sErrorHeader = "The following categories must be offered in the Section D Annual Deductible if Medicare-defined Cost sharing is offered in the following Section B "

        ' Used as the header of the list of categories found while the deductible amount type is
        ' "2".
        sErrorType = "Medicare-Defined Part B Deductible amount cannot be offered when Medicare Defined cost sharing is offered in the following Section B "

        ' The [XXSectionBCatsXX] placeholder is replaced with the flagged Section B names only
        ' when the plan-level amount check fails. The Part A amount is formatted with no decimal
        ' places.
        l_result_e = "In [XXSectionBCatsXX] you indicated Medicare-Defined cost sharing which includes the Medicare-Defined Part A deductible amount. In 2021 that amount was $" & FormatNumber(cMedicarePartA_Deductible, 0) & ", please indicate a Plan-level annual deductible of $1,000 or more."

        sDiffDeductHeader = "A separate Differential Deductibles cannot be offered in Section D when Medicare-defined Cost sharing is offered for the following Section B categories:"

        ' Index 0 is never read, because the loops run over 1 to 6 (B1A flags in PBPB1) and 7 to
        ' 12 (B1B flags in PBPB1_2).
        l_field_id(0) = "blank"
        l_field_id(1) = "PBP_B1A_MC_COINS_CSTSHR_YN_T1"
        l_field_id(2) = "PBP_B1A_MC_COINS_CSTSHR_YN_T2"
        l_field_id(3) = "PBP_B1A_MC_COINS_CSTSHR_YN_T3"
        l_field_id(4) = "PBP_B1A_MC_COPAY_CSTSHR_YN_T1"
        l_field_id(5) = "PBP_B1A_MC_COPAY_CSTSHR_YN_T2"
        l_field_id(6) = "PBP_B1A_MC_COPAY_CSTSHR_YN_T3"
        l_field_id(7) = "PBP_B1B_MC_COINS_CSTSHR_YN_T1"
        l_field_id(8) = "PBP_B1B_MC_COINS_CSTSHR_YN_T2"
        l_field_id(9) = "PBP_B1B_MC_COINS_CSTSHR_YN_T3"
        l_field_id(10) = "PBP_B1B_MC_COPAY_CSTSHR_YN_T1"
        l_field_id(11) = "PBP_B1B_MC_COPAY_CSTSHR_YN_T2"
        l_field_id(12) = "PBP_B1B_MC_COPAY_CSTSHR_YN_T3"

        ' Single quotes are doubled because the qid is concatenated into the quoted SQL literals
        ' below.
        l_qid = Replace(de_public.public_de_qid, "'", "''")

        If sectionin = "B1A" Then
            l_from = " PBPB1 a "
            l_where = "a.QID ='" & l_qid & "' "
            l_select = " a.qid "
            For l_cat = 1 To 6
                l_select = l_select & "," & l_field_id(l_cat)
            Next l_cat
        ElseIf sectionin = "B1B" Then
            l_from = " PBPB1_2 b "
            l_where = "b.QID ='" & l_qid & "' "
            l_select = " b.qid "
            For l_cat = 7 To 12
                l_select = l_select & "," & l_field_id(l_cat)
            Next l_cat
        Else
            ' Any section other than B1A or B1B, including "D" and "B1", joins both tables on qid
            ' so that all twelve flag columns are available to both checks.
            l_from = " PBPB1 a, PBPB1_2 b "
            l_where = " a.qid = b.qid and a.QID ='" & l_qid & "' "
            l_select = " a.qid "
            For l_cat = 1 To 12
                l_select = l_select & "," & l_field_id(l_cat)
            Next l_cat

        End If

        ' For Section D the current values come through GetValidateValue rather than from the
        ' saved PBPD row, which is read only when another section is being validated.
        If sectionin = "D" Then
            ' Comparing with Nothing treats Nothing as an empty string, so this tests for a
            ' non-blank category list. When the list is blank, a YN answer of "1" stands for all
            ' of "1a;1b;2;". Otherwise a single space is used, which contains no category token.
            If Trim(GetValidateValue("PBP_D_ANN_DEDUCT_INN_MC_CATS") & "") <> Nothing Then
                l_D_ANN_DEDUCT_INN_MC_CATS = Trim(GetValidateValue("PBP_D_ANN_DEDUCT_INN_MC_CATS"))
            Else
                If Trim(GetValidateValue("PBP_D_ANN_DEDUCT_INN_MC_YN")) = "1" Then
                    l_D_ANN_DEDUCT_INN_MC_CATS = "1a;1b;2;"
                Else
                    l_D_ANN_DEDUCT_INN_MC_CATS = " "
                End If
            End If

            l_D_ANN_DEDUCT_AMT = Trim(GetValidateValue("PBP_D_ANN_DEDUCT_AMT"))
            l_D_ANN_DEDUCT_AMT_TYPE = Trim(GetValidateValue("PBP_D_ANN_DEDUCT_AMT_TYPE"))
            l_D_DIFF_DEDUCT_CATS = Trim(GetValidateValue("PBP_D_DIFF_DEDUCT_CATS"))
            l_D_ANN_DEDUCT_COMB_TYPE = Trim(GetValidateValue("PBP_D_ANN_DEDUCT_COMB_TYPE"))

        Else
            l_sql = "Select PBP_D_ANN_DEDUCT_INN_MC_CATS,PBP_D_ANN_DEDUCT_INN_MC_YN,PBP_D_ANN_DEDUCT_AMT_TYPE,PBP_D_ANN_DEDUCT_AMT, PBP_D_DIFF_DEDUCT_CATS, PBP_D_ANN_DEDUCT_COMB_TYPE FROM PBPD WHERE QID = '" & l_qid & "' "
            l_ds = Transaction.OpenRecordset(l_sql, PBPDataConn, Nothing)
            ' If no PBPD row exists, all deductible values stay Nothing, so the category checks
            ' below treat every category as missing from the deductible.
            If l_ds.Tables("BASE").Rows.Count > 0 Then
                If Trim(l_ds.Tables("BASE").Rows(0).Item("PBP_D_ANN_DEDUCT_INN_MC_CATS") & "") <> Nothing Then
                    l_D_ANN_DEDUCT_INN_MC_CATS = Trim(l_ds.Tables("BASE").Rows(0).Item("PBP_D_ANN_DEDUCT_INN_MC_CATS") & "")
                Else
                    If Trim(l_ds.Tables("BASE").Rows(0).Item("PBP_D_ANN_DEDUCT_INN_MC_YN") & "") = "1" Then
                        l_D_ANN_DEDUCT_INN_MC_CATS = "1a;1b;2;"
                    Else
                        l_D_ANN_DEDUCT_INN_MC_CATS = " "
                    End If
                End If

                l_D_ANN_DEDUCT_AMT = Trim(l_ds.Tables("BASE").Rows(0).Item("PBP_D_ANN_DEDUCT_AMT") & "")
                l_D_ANN_DEDUCT_AMT_TYPE = Trim(l_ds.Tables("BASE").Rows(0).Item("PBP_D_ANN_DEDUCT_AMT_TYPE") & "")
                l_D_DIFF_DEDUCT_CATS = Trim(l_ds.Tables("BASE").Rows(0).Item("PBP_D_DIFF_DEDUCT_CATS") & "")
                l_D_ANN_DEDUCT_COMB_TYPE = Trim(l_ds.Tables("BASE").Rows(0).Item("PBP_D_ANN_DEDUCT_COMB_TYPE") & "")
            End If
            l_ds = Nothing
        End If

        ' The SELECT, FROM and WHERE parts built above are assembled into one query. Only the
        ' first returned row is examined.
        SQL = "Select " & l_select & " FROM " & l_from & " WHERE " & l_where
        l_ds = Transaction.OpenRecordset(SQL, PBPDataConn, Nothing)

        If l_ds.Tables("BASE").Rows.Count > 0 Then
            If sectionin = "B1A" Or sectionin = "D" Or sectionin = "B1" Then
                ' A single "1" among the six B1A coinsurance or copay tier flags marks B1A as
                ' offering Medicare-defined cost sharing.
                For l_cat = 1 To 6
                    If Trim(l_ds.Tables("BASE").Rows(0).Item(l_field_id(l_cat)) & "") = "1" Then
                        l_check = True
                        Exit For
                    End If
                Next l_cat
                If l_check = True Then
                    l_result_b = l_result_b & "B1A"
                    ' A ";" is prepended so every token, including the first, is matched as
                    ' ";token;". For example, "1b;2;" becomes ";1b;2;", which has no ";1a;", so
                    ' acute is reported as missing.
                    If InStr(";" & l_D_ANN_DEDUCT_INN_MC_CATS, ";1a;") = 0 Then
                        l_result_a = l_result_a & "Inpatient Hospital-Acute"
                        l_result_YN = "YES"
                    End If
                    ' Amount type "2" on the annual deductible conflicts with Medicare-defined
                    ' cost sharing for this category.
                    If l_D_ANN_DEDUCT_AMT_TYPE = "2" Then
                        l_result_c = l_result_c & "Inpatient Hospital-Acute"
                        l_result_YN = "YES"
                    End If
                    If l_D_DIFF_DEDUCT_CATS <> "" Then
                        If InStr(";" & l_D_DIFF_DEDUCT_CATS, ";1a;") > 0 Then
                            l_result_d = l_result_d & "Inpatient Hospital-Acute"
                            l_result_YN = "YES"
                        End If
                    End If
                End If
            End If
            ' The flag is reset so that a B1A hit does not carry over into the B1B decision.
            l_check = False
            If sectionin = "B1B" Or sectionin = "D" Or sectionin = "B1" Then
                For l_cat = 7 To 12
                    If Trim(l_ds.Tables("BASE").Rows(0).Item(l_field_id(l_cat)) & "") = "1" Then
                        l_check = True
                        Exit For
                    End If
                Next l_cat
                If l_check = True Then
                    ' Separators are added only after the first entry. For example, when both
                    ' categories are flagged, the label becomes "B1A and B1B" and the category
                    ' lists gain one line each.
                    If l_result_b <> Nothing Then l_result_b = l_result_b & " and "
                    l_result_b = l_result_b & "B1B"
                    If InStr(";" & l_D_ANN_DEDUCT_INN_MC_CATS, ";1b;") = 0 Then
                        If l_result_a <> Nothing Then l_result_a = l_result_a & vbCrLf
                        l_result_a = l_result_a & "Inpatient Hospital Psych"
                        l_result_YN = "YES"
                    End If
                    If l_D_ANN_DEDUCT_AMT_TYPE = "2" Then
                        If l_result_c <> Nothing Then l_result_c = l_result_c & vbCrLf
                        l_result_c = l_result_c & "Inpatient Hospital Psych"
                        l_result_YN = "YES"
                    End If
                    If l_D_DIFF_DEDUCT_CATS <> "" Then
                        If InStr(";" & l_D_DIFF_DEDUCT_CATS, ";1b;") > 0 Then
                            If l_result_d <> Nothing Then l_result_d = l_result_d & vbCrLf
                            l_result_d = l_result_d & "Inpatient Hospital Psych"
                            l_result_YN = "YES"
                        End If
                    End If
                End If
            End If

            ' The label is set only when a Section B category was flagged. Amount type "4"
            ' requires a plan-level amount of at least 1000. Val returns 0 for a blank amount, so
            ' an empty amount also fails.
            If l_result_b <> Nothing And l_D_ANN_DEDUCT_AMT_TYPE = "4" And Val(l_D_ANN_DEDUCT_AMT) < 1000 Then
                l_result_e = Replace(l_result_e, "[XXSectionBCatsXX]", l_result_b)
                l_result_YN = "YES"
                If sectionin = "D" Then
                    ' The warning is tied to a field only when Section D is validated. For other
                    ' sections it is recorded without a field.
                    Fill_Warn_Array(locvars, "PBP_D_ANN_DEDUCT_AMT", l_result_e, errormsgtype, Errorcollection, Nothing)
                Else
                    Fill_Warn_Array(locvars, Nothing, l_result_e, errormsgtype, Errorcollection, Nothing)
                End If
            End If
        End If
        l_ds = Nothing

        ' This picklist check runs whether or not the Section B row was found. Token "2" (skilled
        ' nursing) is always reported as not allowed.
        If InStr(";" & l_D_DIFF_DEDUCT_CATS, ";2;") > 0 Then
            If sectionin = "D" Then
                Fill_Warn_Array(locvars, "PBP_D_DIFF_DEDUCT_CATS", "Skilled Nursing Facility cannot be selected in the Section D LPPO/RPPO Differential Deductible Picklist.", errormsgtype, Errorcollection, Nothing)
            Else
                Fill_Warn_Array(locvars, Nothing, "Skilled Nursing Facility cannot be selected in the Section D LPPO/RPPO Differential Deductible Picklist.", errormsgtype, Errorcollection, Nothing)
            End If
            l_result_YN = "YES"
        End If

        ' Tier consistency is checked only from the Section B side. A mismatch here only sets the
        ' result flag, so it can reach the status updates below without adding a message of its
        ' own.
        If sectionin <> "D" Then
            'Check differential deductible for Hospital
            SQL = "select " &
                "a.PBP_B1A_COST_VARY_TIER_NUM, " &
                "b.PBP_B1B_COST_VARY_TIER_NUM, " &
                "c.PBP_B2_COST_VARY_TIER_NUM, " &
                "d.PBP_D_DIFF_DEDUCT_1A_T1_AMT, " &
                "d.PBP_D_DIFF_DEDUCT_1A_T2_AMT, " &
                "d.PBP_D_DIFF_DEDUCT_1A_T3_AMT, " &
                "d.PBP_D_DIFF_DEDUCT_1B_T1_AMT, " &
                "d.PBP_D_DIFF_DEDUCT_1B_T2_AMT, " &
                "d.PBP_D_DIFF_DEDUCT_1B_T3_AMT, " &
                "d.PBP_D_DIFF_DEDUCT_2_T1_AMT, " &
                "d.PBP_D_DIFF_DEDUCT_2_T2_AMT, " &
                "d.PBP_D_DIFF_DEDUCT_2_T3_AMT " &
                "from ((pbpb1 a inner join pbpb1_2 b on a.qid = b.qid) inner join pbpb2 c on a.qid = c.qid) inner join pbpd d on a.qid = d.qid " &
                "where a.qid = '" & l_qid & "'"
            Dim l_dt As DataTable = Transaction.OpenRecordset(SQL, PBPDataConn, Nothing).Tables(0)
            ' The four-way join must yield exactly one row. If any of the four tables lacks the
            ' qid, the tier check is skipped.
            If l_dt.Rows.Count = 1 Then
                For Each catnum As String In {"1A", "1B", "2"}

                    ' Two tiers require a T2 amount and no T3 amount. Three tiers require a T3
                    ' amount. Any other value, including blank, allows neither. For example,
                    ' category 1A with two tiers and amounts only in T1 and T2 passes.
                    Select Case l_dt.Rows(0)("PBP_B" & catnum & "_COST_VARY_TIER_NUM") & ""
                        Case "2"
                            If l_dt.Rows(0)("PBP_D_DIFF_DEDUCT_" & catnum & "_T2_AMT") & "" = "" _
                                Or l_dt.Rows(0)("PBP_D_DIFF_DEDUCT_" & catnum & "_T3_AMT") & "" <> "" Then
                                l_result_YN = "YES"
                            End If
                        Case "3"
                            If l_dt.Rows(0)("PBP_D_DIFF_DEDUCT_" & catnum & "_T3_AMT") & "" = "" Then
                                l_result_YN = "YES"
                            End If
                        Case Else
                            If l_dt.Rows(0)("PBP_D_DIFF_DEDUCT_" & catnum & "_T2_AMT") & "" <> "" _
                                Or l_dt.Rows(0)("PBP_D_DIFF_DEDUCT_" & catnum & "_T3_AMT") & "" <> "" Then
                                l_result_YN = "YES"
                            End If

                    End Select
                Next
            End If

        End If

        If l_result_YN = "YES" Then
            ' Blank accumulators compare equal to "", so they are skipped. Combination type "2"
            ' suppresses the missing-categories warning, but the other warnings still apply.
            If l_result_a <> "" And l_D_ANN_DEDUCT_COMB_TYPE <> "2" Then
                If sectionin = "D" Then
                    Fill_Warn_Array(locvars, "PBP_D_ANN_DEDUCT_INN_MC_CATS", sErrorHeader & " Categories: " & vbCrLf & l_result_a, errormsgtype, Errorcollection, Nothing)
                Else
                    Fill_Warn_Array(locvars, Nothing, sErrorHeader & " Categories: " & vbCrLf & l_result_a, errormsgtype, Errorcollection, Nothing)
                End If
            End If
            If l_result_c <> "" Then
                If sectionin = "D" Then
                    Fill_Warn_Array(locvars, "PBP_D_ANN_DEDUCT_AMT_TYPE", sErrorType & " Categories: " & vbCrLf & l_result_c, errormsgtype, Errorcollection, Nothing)
                Else
                    Fill_Warn_Array(locvars, Nothing, sErrorType & " Categories: " & vbCrLf & l_result_c, errormsgtype, Errorcollection, Nothing)
                End If
            End If
            If l_result_d <> "" Then
                If sectionin = "D" Then
                    Fill_Warn_Array(locvars, "PBP_D_DIFF_DEDUCT_CATS", sDiffDeductHeader & vbCrLf & l_result_d, errormsgtype, Errorcollection, Nothing)
                Else
                    Fill_Warn_Array(locvars, Nothing, sDiffDeductHeader & vbCrLf & l_result_d, errormsgtype, Errorcollection, Nothing)
                End If
            End If
            ' The updates affect only the row for this qid, and only when its status column is set
            ' to a value other than '1'. status_d is also left alone when PBP_A_FFS_BID_D_YN is
            ' '1'.
            If sectionin <> "D" Then
                'PBP segment needs to be marked 'In Progress'
                Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & l_qid & "' and status_A is not null and status_A  <> '1' ", "status_A", "3")
                Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & l_qid & "' and status_d is not null and status_d  <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
            End If

            ' Any "YES" from the earlier checks reaches here, whether or not a message was
            ' written.
            ValidateBD3 = l_result_YN
        Else
            ValidateBD3 = "NO"
        End If

        Exit Function

ValidateBD3_Error:
        ' The error handler shows a message box and returns Nothing instead of "YES" or "NO".
        ' Warnings recorded before the error stay in Errorcollection.
        Share.MsgBox("error occurred inValidateBD3")
        ValidateBD3 = Nothing
    End Function

End Module
