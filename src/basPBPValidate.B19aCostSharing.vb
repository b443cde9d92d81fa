Partial Module basPBPValidate
    ''' <summary>
    ''' For each value-based insurance design (VBID) package of the current QID, compares the
    ''' reduced 19a coinsurance, copay and deductible amounts with the Part C values held in the
    ''' category lists. A finding is any case where 19a is higher. When inSection contains "B19",
    ''' every category is checked and each finding goes to Fill_Warn_Array. Otherwise only
    ''' categories whose PartCCatID contains inSection are checked, no warnings are written, and a
    ''' finding instead triggers the status updates at the end. Exceptions are caught and shown in a
    ''' message box, never rethrown.
    ''' </summary>
    Public Sub ValidateB19a_PartCBenefits_CostSharing(ByVal inSection As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection)
        'This routine will validate Part C Benefits in section B19a.  These edits are from the Part C Benefits printout only.

        Dim db As DataSet = Nothing
        ' Holds the package query. It returns one row per VBID group, with the flags and category
        ' columns that decide which of the three checks run for that package.
        Dim sql As String = Nothing
        Dim strPkgNum As String
        Dim strCatValue As String = Nothing
        Dim strParts As Array
        Dim rsBen As DataSet = Nothing
        Dim iRow As Integer = 0
        Dim iCol As Integer = 0
        ' Prefix template for every warning. Its placeholder becomes "19a - Package n", and the
        ' detail text is appended after " - ".
        Dim sErr As String = "[XXX_PackageNum_XXX]"
        ' Detail template shared by the coinsurance, copay and deductible checks. Placeholder 1
        ' takes the kind of cost sharing and placeholder 2 takes the Part C category ID.
        Dim sErrMsg As String = "[XXX_CategoryName1_XXX] amount must be equal to or less than the cost sharing amount entered in [XXX_CategoryName2_XXX]."
        ' Acts as the overall result flag. It switches to "YES" on the first excess found, never
        ' resets within the call, and at the end decides whether the status columns are updated.
        Dim strDesc As String = "NO"
        ' These three flags start True, so within one call each pair of category lists is built
        ' exactly once, before the package loop reads them.
        Dim bChkCostShare As Boolean = True
        Dim bChkCopay As Boolean = True
        Dim bChkDeduct As Boolean = True

        ' Joins the two VBID tables on both qid and group ID. The QID has its apostrophes doubled
        ' before being quoted. Rows are ordered by the numeric value of the group ID, so package
        ' "10" follows "9" rather than "1".
        sql = "select a.PBP_VBID_GROUP_ID, PBP_B19A_RED_BENS, PBP_B19A_RED_MC_BENDESC_CATS, PBP_B19A_RED_NMC_BENDESC_CATS, PBP_B19A_RED_EXEMPT_BENS, " & _
    "PBP_B19A_RED_EXEMPT_MC_CATS, PBP_B19A_RED_EXEMPT_NMC_CATS, PBP_B19A_RED_COINS_BENS, PBP_B19A_RED_COINS_NMC_CATS, PBP_B19A_RED_COINS_MC_CATS, " & _
    "PBP_B19A_RED_DEDUCT_CATS, PBP_B19A_RED_COPAY_BENS, PBP_B19A_RED_COPAY_MC_CATS, PBP_B19A_BENDESC_SPECIAL, PBP_B19A_RED_COPAY_NMC_CATS " & _
    "from PBPB19_VBID a, PBPB19_2_VBID b where a.qid = b.qid and a.PBP_VBID_GROUP_ID = b.PBP_VBID_GROUP_ID   " & _
    "and a.qid = '" & Replace(GetValidateValue("QID"), "'", "''") & "' order by val(a.PBP_VBID_GROUP_ID)"

        ' Category lists come in pairs per cost-sharing kind. The "Cat" list is walked when the
        ' package's *_MC_CATS column is filled; the "NCat" list is walked when its *_NMC_CATS
        ' column is filled, or for the PPO plan types in the deductible case.
        Dim lCostCat As New List(Of VBIDCostShare)
        Dim lCostNCat As New List(Of VBIDCostShare)
        Dim lCopayCat As New List(Of VBIDCostShare)
        Dim lCopayNCat As New List(Of VBIDCostShare)
        Dim lDeductCat As New List(Of VBIDCostShare)
        Dim lDeductNCat As New List(Of VBIDCostShare)
        Dim scKey As String

        ' Scratch values for the 16a path. CostVal1 and CostVal2 come from GetScalar, and CostVal3
        ' is the category's Part C value. They are reassigned for every 16a category before being
        ' read.
        Dim CostVal1 As String = Nothing
        Dim CostVal2 As String = Nothing
        Dim CostVal3 As String = Nothing

        Try
            ' Opens the package query on the VBID connection. Only the "BASE" table of the result
            ' is iterated, apart from the specialist flag read.
            db = Transaction.OpenRecordset(sql, PublicDeclares.de_public.public_de_vbidconn, Nothing)
            ' With no package rows nothing is loaded or compared, so strDesc stays "NO" and no
            ' status is changed.
            If db.Tables("BASE").Rows.Count > 0 Then
                If bChkCostShare = True Then
                    ' The field lists are built first, and then Part C data is loaded into both
                    ' lists for inSection. The package loop below only reads PartCVal, PartCField,
                    ' PartCCatID and B19aField from these entries, so this order must be kept.
                    ValidateB19a_GetCostSharingFields("COINS", lCostCat, lCostNCat)
                    ValidateB19a_GetCostSharing_PartC_Data(inSection, lCostCat)
                    ValidateB19a_GetCostSharing_PartC_Data(inSection, lCostNCat)
                    bChkCostShare = False
                End If

                If bChkCopay = True Then
                    ValidateB19a_GetCostSharingFields("COPAY", lCopayCat, lCopayNCat)
                    ValidateB19a_GetCostSharing_PartC_Data(inSection, lCopayCat)
                    ValidateB19a_GetCostSharing_PartC_Data(inSection, lCopayNCat)
                    bChkCopay = False
                End If

                If bChkDeduct = True Then
                    ' The same plan-type list is tested again before the deductible NCat loop.
                    ' Both places must agree on which plan types use the PPO deductible fields.
                    scKey = Nothing
                    'to differentiate PPO OOP max from Section B19 deductible
                    If InStr(";04;31;44;47;", ";" & PublicDeclares.de_public.plan_type & ";") > 0 Then
                        ' Plan types 04, 31, 44 and 47 load the "DEDUCT_PPO" field set. All other
                        ' plan types load "DEDUCT_SectionB".
                        ValidateB19a_GetCostSharingFields("DEDUCT_PPO", lDeductCat, lDeductNCat)
                        scKey = "PPO_DEDUCT"
                    Else
                        ValidateB19a_GetCostSharingFields("DEDUCT_SectionB", lDeductCat, lDeductNCat)
                    End If

                    ' Deductible Part C values are loaded for both lists, even though the NCat
                    ' list is only compared for the plan types listed above.
                    ValidateB19a_GetCostSharing_PartC_Data(inSection, lDeductCat)
                    ValidateB19a_GetCostSharing_PartC_Data(inSection, lDeductNCat)
                    bChkDeduct = False
                End If

                'EDITS ARE PER BENEFITS CATEGORY ACCROSS ALL PACKAGES.
                For iRow = 0 To db.Tables("BASE").Rows.Count - 1
                    'variable for package number
                    strPkgNum = Trim(db.Tables("BASE").Rows(iRow).Item("PBP_VBID_GROUP_ID") & vbNullString)

                    'Flag when Specialist copay available.
                    Dim sChk As Boolean = False
                    ' The specialist flag is set only when PBP_B19A_BENDESC_SPECIAL is exactly
                    ' "2", untrimmed. It gates the three specialist checks for this package only.
                    If (db.Tables(0).Rows(iRow).Item("PBP_B19A_BENDESC_SPECIAL") & vbNullString) = "2" Then sChk = True

                    'PART A:
                    'If package has a cost sharing benefit, get the cost share amount for that package.  Loop through categories and validate amounts.
                    If Trim(db.Tables("BASE").Rows(iRow).Item("PBP_B19A_RED_COINS_BENS") & vbNullString).Contains("1") Then
                        ' rsBen holds this package's 19a coinsurance amounts. Every check below
                        ' reads only its first row, looking up each category's B19aField column by
                        ' name.
                        rsBen = ValidateB19a_GetCostSharing_Data("COINS", strPkgNum, lCostCat, lCostNCat)

                        'If category is "X", then there is a copay benefit.  If Not, validate category copays.
                        If Trim(db.Tables("BASE").Rows(iRow).Item("PBP_B19A_RED_COINS_MC_CATS") & vbNullString) <> vbNullString Then
                            For iCol = 0 To lCostCat.Count - 1
                                ' This is the scope test. When called from B19, every category
                                ' passes; otherwise a category passes only when its PartCCatID
                                ' contains the inSection text.
                                If lCostCat(iCol).PartCCatID.Contains(inSection) Or inSection.Contains("B19") Then
                                    'CHECK VALUES
                                    If Trim(rsBen.Tables("BASE").Rows(0).Item(lCostCat(iCol).B19aField) & vbNullString) <> vbNullString And Trim(lCostCat(iCol).PartCVal) <> vbNullString Then
                                        ' Val takes the leading numeric part of each string. For
                                        ' example, 19a "25" against Part C "20" gives 25 > 20, so
                                        ' a finding is recorded. Equal values pass, and empty
                                        ' values never reach this comparison because of the check
                                        ' above.
                                        If Val(Trim(rsBen.Tables("BASE").Rows(0).Item(lCostCat(iCol).B19aField) & vbNullString)) > Val(Trim(lCostCat(iCol).PartCVal)) Then
                                            strDesc = "YES"
                                            If inSection.Contains("B19") Then
                                                ' For package 3 and category "B7d", the message
                                                ' reads "19a - Package 3 - Coinsurance amount must
                                                ' be equal to or less than the cost sharing amount
                                                ' entered in B7d." The B19aField passed is the field
                                                ' the warning is tied to.
                                                Fill_Warn_Array(locvars, lCostCat(iCol).B19aField, sErr.Replace("[XXX_PackageNum_XXX]", "19a - Package " & strPkgNum) & " - " & sErrMsg.Replace("[XXX_CategoryName1_XXX]", "Coinsurance").Replace("[XXX_CategoryName2_XXX]", lCostCat(iCol).PartCCatID), errormsgtype, ErrorCollection, "19a - Package " & strPkgNum)
                                            End If
                                        End If
                                    End If

                                    'Specialist check
                                    If lCostCat(iCol).PartCField = "PBP_B7D_COINS_PCT_MC_MAX" Then
                                        If sChk = True Then
                                            ' CInt needs a numeric group ID. A non-numeric one
                                            ' raises an exception that lands in the Catch and
                                            ' stops validation of all remaining packages.
                                            If ValidateB19a_Specialists("Coinsurance", lCostCat(iCol).PartCVal, CInt(strPkgNum), locvars, ErrorCollection) = True Then strDesc = "YES"
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        'if category is "X", then there is a copay benefit.  If Not, validate category copays.
                        If Trim(db.Tables("BASE").Rows(iRow).Item("PBP_B19A_RED_COINS_NMC_CATS") & vbNullString) <> vbNullString Then
                            For iCol = 0 To lCostNCat.Count - 1
                                If lCostNCat(iCol).PartCCatID.Contains(inSection) Or inSection.Contains("B19") Then
                                    ' A 16a category whose fieldString contains a comma takes this
                                    ' path. The string must split into at least three parts: two
                                    ' expressions for GetScalar, then the name of the 16a max
                                    ' field. Fewer parts raise an index exception.
                                    If lCostNCat(iCol).PartCCatID.Contains("16a") AndAlso lCostNCat(iCol).fieldString.ToString.Contains(",") Then
                                        strParts = Split(lCostNCat(iCol).fieldString, ",")
                                        ' Both scalars are fetched from the PBP data connection
                                        ' with the plan's GenericWhere. CostVal3 is the category's
                                        ' already-loaded Part C value.
                                        CostVal1 = Trim(Transaction.GetScalar(strParts(0), PBPDataConn, PublicDeclares.de_public.GenericWhere))
                                        CostVal2 = Trim(Transaction.GetScalar(strParts(1), PBPDataConn, PublicDeclares.de_public.GenericWhere))
                                        CostVal3 = Trim(lCostNCat(iCol).PartCVal)
                                        strCatValue = Nothing

                                        'CHECK VALUES
                                        If CostVal1 <> vbNullString Then
                                            ' The 16a max field chooses one character of CostVal1:
                                            ' DX uses position 0, OE 1, PC 2 and FT 3. For
                                            ' example, CostVal1 "0110" with
                                            ' PBP_B16A_COINS_PCT_MAXPC gives "1". A CostVal1 too
                                            ' short for the chosen position raises an exception
                                            ' into the Catch.
                                            If strParts(2) = "PBP_B16A_COINS_PCT_MAXOE" Then
                                                strCatValue = CostVal1.Substring(1, 1)
                                            ElseIf strParts(2) = "PBP_B16A_COINS_PCT_MAXPC" Then
                                                strCatValue = CostVal1.Substring(2, 1)
                                            ElseIf strParts(2) = "PBP_B16A_COINS_PCT_MAXFT" Then
                                                strCatValue = CostVal1.Substring(3, 1)
                                            ElseIf strParts(2) = "PBP_B16A_COINS_PCT_MAXDX" Then
                                                strCatValue = CostVal1.Substring(0, 1)
                                            End If
                                        End If

                                        ' The outer test needs a 19a value plus at least one
                                        ' usable comparison: CostVal2 with the selected flag "1",
                                        ' or a non-empty CostVal3. In the inner test And binds
                                        ' tighter than Or, so it reads as (19a > CostVal2 with
                                        ' flag "1") or (19a > CostVal3).
                                        If Trim(rsBen.Tables("BASE").Rows(0).Item(lCostNCat(iCol).B19aField) & vbNullString) <> vbNullString And _
                                            ((CostVal2 <> vbNullString And strCatValue = "1") Or CostVal3 <> vbNullString) Then
                                            'Check if coinsurance is a percentage (16a) and if it exceeds (in percentage) the benefit amount in 19a
                                            'OR if the coinsurance is not a percentage (16a) but still exceeds the benefit amount in 19a.
                                            'This means the coinsurance amount at least matches the benefit amount.
                                            If Val(Trim(rsBen.Tables("BASE").Rows(0).Item(lCostNCat(iCol).B19aField) & vbNullString)) > Val(CostVal2) And strCatValue = "1" And CostVal2 <> vbNullString _
                                                Or Val(Trim(rsBen.Tables("BASE").Rows(0).Item(lCostNCat(iCol).B19aField) & vbNullString)) > Val(CostVal3) And CostVal3 <> vbNullString Then
                                                ' For example, 19a 30 with CostVal2 "20", flag "1"
                                                ' and CostVal3 "40" is still a finding, because the
                                                ' first comparison alone suffices.
                                                strDesc = "YES"
                                                If inSection.Contains("B19") Then
                                                    Fill_Warn_Array(locvars,
                                                                    lCostNCat(iCol).B19aField,
                                                                    sErr.Replace("[XXX_PackageNum_XXX]", "19a - Package " & strPkgNum) & " - " & sErrMsg.Replace("[XXX_CategoryName1_XXX]", "Coinsurance").Replace("[XXX_CategoryName2_XXX]", lCostNCat(iCol).PartCCatID),
                                                                    errormsgtype,
                                                                    ErrorCollection,
                                                                    "19a - Package " & strPkgNum)
                                                End If
                                            End If
                                        End If
                                    Else
                                        'Else, 16a is NOT a % so just check if 19a is greater than 16a.
                                        If Trim(rsBen.Tables("BASE").Rows(0).Item(lCostNCat(iCol).B19aField) & vbNullString) <> vbNullString And Trim(lCostNCat(iCol).PartCVal) <> vbNullString Then
                                            'CHECK VALUES
                                            If Val(Trim(rsBen.Tables("BASE").Rows(0).Item(lCostNCat(iCol).B19aField) & vbNullString)) > Val(Trim(lCostNCat(iCol).PartCVal)) Then
                                                ' This non-16a branch compares 19a directly with the
                                                ' category's Part C value, the same way as the MC
                                                ' loop.
                                                strDesc = "YES"
                                                If inSection.Contains("B19") Then
                                                    Fill_Warn_Array(locvars,
                                                                    lCostNCat(iCol).B19aField,
                                                                    sErr.Replace("[XXX_PackageNum_XXX]", "19a - Package " & strPkgNum) & " - " & sErrMsg.Replace("[XXX_CategoryName1_XXX]", "Coinsurance").Replace("[XXX_CategoryName2_XXX]", lCostNCat(iCol).PartCCatID),
                                                                    errormsgtype,
                                                                    ErrorCollection,
                                                                    "19a - Package " & strPkgNum)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                            ' rsBen is released only when the NMC block runs. Each later section
                            ' reassigns it before reading, so a value left over from the MC block
                            ' is never reused for another package.
                            rsBen = Nothing
                        End If
                    End If


                    'PART B:
                    'If package has a copay benefit, get the copay amt for that pkg number.  Loop through categories and validate amounts.
                    If Trim(db.Tables("BASE").Rows(iRow).Item("PBP_B19A_RED_COPAY_BENS") & vbNullString).Contains("1") Then
                        ' rsBen is replaced with this package's 19a copay amounts. The same
                        ' first-row, B19aField lookup applies as for coinsurance.
                        rsBen = ValidateB19a_GetCostSharing_Data("COPAY", strPkgNum, lCopayCat, lCopayNCat)

                        'if category is "X", then there is a copay benefit.  If Not, validate category copays
                        If Trim(db.Tables("BASE").Rows(iRow).Item("PBP_B19A_RED_COPAY_MC_CATS") & vbNullString) <> vbNullString Then
                            For iCol = 0 To lCopayCat.Count - 1
                                If lCopayCat(iCol).PartCCatID.Contains(inSection) Or inSection.Contains("B19") Then
                                    'CHECK VALUES
                                    If Trim(rsBen.Tables("BASE").Rows(0).Item(lCopayCat(iCol).B19aField) & vbNullString) <> vbNullString And Trim(lCopayCat(iCol).PartCVal) <> vbNullString Then
                                        'Get rid of dollar signs and other characters
                                        Dim strBenefit As String = Val(Trim(rsBen.Tables("BASE").Rows(0).Item(lCopayCat(iCol).B19aField) & vbNullString)).ToString
                                        ' Both sides pass through Val and ToString before the
                                        ' comparison. For example, "15.50" becomes "15.5", and any
                                        ' trailing non-numeric text is dropped, so only the
                                        ' numeric part is compared.
                                        Dim strPartC As String = Val(Trim(lCopayCat(iCol).PartCVal)).ToString
                                        If Val(Trim(strBenefit)) > Val(Trim(strPartC)) Then
                                            strDesc = "YES"
                                            If inSection.Contains("B19") Then
                                                Fill_Warn_Array(locvars, lCopayCat(iCol).B19aField, sErr.Replace("[XXX_PackageNum_XXX]", "19a - Package " & strPkgNum) & " - " & sErrMsg.Replace("[XXX_CategoryName1_XXX]", "Copayment").Replace("[XXX_CategoryName2_XXX]", lCopayCat(iCol).PartCCatID), errormsgtype, ErrorCollection, "19a - Package " & strPkgNum)
                                            End If
                                        End If
                                    End If

                                    '----------------------------'
                                    'Specialist check
                                    If lCopayCat(iCol).PartCField = "PBP_B7D_COPAY_AMT_MC_MAX" Then
                                        ' The specialist check runs for the category mapped to
                                        ' PBP_B7D_COPAY_AMT_MC_MAX, and only when the package has
                                        ' the specialist flag.
                                        If sChk = True Then
                                            If ValidateB19a_Specialists("Copayment", lCopayCat(iCol).PartCVal, CInt(strPkgNum), locvars, ErrorCollection) = True Then strDesc = "YES"
                                        End If
                                    End If

                                    '----------------------------'
                                    'Copay Part C vs. Section B 19a copay for Emergency/Post-stabilization & Urgency Care
                                    If inSection.Contains("B19") Then
                                        ' The fixed emergency and urgent caps apply only when
                                        ' called from B19, and only for plan types that isCostPlan
                                        ' does not report as cost plans.
                                        If isCostPlan(PublicDeclares.de_public.plan_type) = False Then
                                            If lCopayCat(iCol).B19aField = "PBP_B19A_COPAY_EMERG_MAX" Then
                                                'Existing code in error checking has issue with setValue and if statement. If called by Cost or MSA, throws null error.
                                                If Val(rsBen.Tables("BASE").Rows(0).Item(lCopayCat(iCol).B19aField) & vbNullString) <> vbNullString Then
                                                    Dim isCreditable As Boolean = False
                                                    Dim isNonCreditable As Boolean = False
                                                    Dim creditableM As Double
                                                    ' The two flags are read after GetMoopType.
                                                    ' Creditable is tested first, so if both were set
                                                    ' the cap is 90. If neither is set, the emergency
                                                    ' copay gets no cap check at all.
                                                    GetMoopType(isCreditable, isNonCreditable) 'Need to get creditable Moop type to set limits on B4a and B4b.
                                                    If isCreditable = True Or isNonCreditable = True Then
                                                        If isCreditable = True Then
                                                            creditableM = 90
                                                        ElseIf isNonCreditable = True Then
                                                            creditableM = 120
                                                        End If
                                                        ' For example, an emergency copay of 100 produces no
                                                        ' warning under the non-creditable cap of 120. Under
                                                        ' the creditable cap of 90 it warns "cannot be
                                                        ' greater than $90".
                                                        If Val(rsBen.Tables("BASE").Rows(0).Item(lCopayCat(iCol).B19aField) & vbNullString) > creditableM Then
                                                            Fill_Warn_Array(locvars, lCopayCat(iCol).B19aField, sErr.Replace("[XXX_PackageNum_XXX]", "19a - Package " & strPkgNum) & " - The copay for B4a: Emergency/Post-Stabilization Services cannot be greater than $" & creditableM, errormsgtype, ErrorCollection, "19a - Package " & strPkgNum)
                                                            strDesc = "YES" 'Make sure the status is updated when errors are found.
                                                        End If
                                                    End If
                                                End If

                                            ElseIf lCopayCat(iCol).B19aField = "PBP_B19A_COPAY_URGENT_MAX" Then 'Check values in Section B19a only since we have separate fields for Section B and Part C.
                                                If isCostPlan(PublicDeclares.de_public.plan_type) = False Then
                                                    ' An urgent copay above 65 produces the B4b warning
                                                    ' and marks the result as a finding.
                                                    If Val(rsBen.Tables("BASE").Rows(0).Item(lCopayCat(iCol).B19aField) & vbNullString) > 65 Then
                                                        Fill_Warn_Array(locvars, lCopayCat(iCol).B19aField, sErr.Replace("[XXX_PackageNum_XXX]", "19a - Package " & strPkgNum) & " - The copay for B4b: Urgently Needed Services cannot be greater than $" & cMOOPCostLimit_B4b_Urgent_Amt_ManVol, errormsgtype, ErrorCollection, "19a - Package " & strPkgNum)
                                                        strDesc = "YES" 'Make sure the status is updated when errors are found.
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    '----------------------------'

                                End If
                            Next
                        End If

                        'if category is "X", then there is a copay benefit.  If Not, validate category copays
                        If Trim(db.Tables("BASE").Rows(iRow).Item("PBP_B19A_RED_COPAY_NMC_CATS") & vbNullString) <> vbNullString Then
                            For iCol = 0 To lCopayNCat.Count - 1
                                If lCopayNCat(iCol).PartCCatID.Contains(inSection) Or inSection.Contains("B19") Then
                                    ' This is the copay counterpart of the 16a split path. The
                                    ' same three-part fieldString is expected, with the
                                    ' COPAY_AMT_*MAX names choosing the CostVal1 position.
                                    If lCopayNCat(iCol).PartCCatID.Contains("16a") AndAlso lCopayNCat(iCol).fieldString.Contains(",") Then
                                        strParts = Split(lCopayNCat(iCol).fieldString, ",")
                                        CostVal1 = Trim(Transaction.GetScalar(strParts(0), PBPDataConn, PublicDeclares.de_public.GenericWhere))
                                        CostVal2 = Trim(Transaction.GetScalar(strParts(1), PBPDataConn, PublicDeclares.de_public.GenericWhere))
                                        CostVal3 = Trim(lCopayNCat(iCol).PartCVal)
                                        strCatValue = Nothing

                                        'CHECK VALUES
                                        If CostVal1 <> vbNullString Then
                                            ' The character mapping is the same as for
                                            ' coinsurance: DX uses 0, OE 1, PC 2 and FT 3. A
                                            ' non-matching name leaves strCatValue as Nothing, so
                                            ' only the CostVal3 comparison can fire.
                                            If strParts(2) = "PBP_B16A_COPAY_AMT_OEMAX" Then
                                                strCatValue = CostVal1.Substring(1, 1)
                                            ElseIf strParts(2) = "PBP_B16A_COPAY_AMT_PCMAX" Then
                                                strCatValue = CostVal1.Substring(2, 1)
                                            ElseIf strParts(2) = "PBP_B16A_COPAY_AMT_FTMAX" Then
                                                strCatValue = CostVal1.Substring(3, 1)
                                            ElseIf strParts(2) = "PBP_B16A_COPAY_AMT_DXMAX" Then
                                                strCatValue = CostVal1.Substring(0, 1)
                                            End If
                                        End If

                                        ' And binds tighter than Or here as well. A finding needs
                                        ' 19a above CostVal2 with flag "1" and CostVal2 present,
                                        ' or 19a above a non-empty CostVal3.
                                        If Trim(rsBen.Tables("BASE").Rows(0).Item(lCopayNCat(iCol).B19aField) & vbNullString) <> vbNullString And
                                            ((CostVal2 <> vbNullString And strCatValue = "1") Or CostVal3 <> vbNullString) Then
                                            'Check if coinsurance is a percentage (16a) and if it exceeds (in percentage) the benefit amount in 19a AND vice versa.
                                            'This means the coinsurance amount at least matches the benefit amount.
                                            If _
                                                Val(Trim(rsBen.Tables("BASE").Rows(0).Item(lCopayNCat(iCol).B19aField) & vbNullString)) > Val(CostVal2) And strCatValue = "1" And CostVal2 <> vbNullString Or
                                                Val(Trim(rsBen.Tables("BASE").Rows(0).Item(lCopayNCat(iCol).B19aField) & vbNullString)) > Val(CostVal3) And CostVal3 <> vbNullString Then
                                                strDesc = "YES"
                                                If inSection.Contains("B19") Then
                                                    Fill_Warn_Array(locvars,
                                                                    lCopayNCat(iCol).B19aField,
                                                                    sErr.Replace("[XXX_PackageNum_XXX]", "19a - Package " & strPkgNum) & " - " & sErrMsg.Replace("[XXX_CategoryName1_XXX]", "Copayment").Replace("[XXX_CategoryName2_XXX]", lCopayNCat(iCol).PartCCatID),
                                                                    errormsgtype,
                                                                    ErrorCollection,
                                                                    "19a - Package " & strPkgNum)
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' This non-16a copay path compares the 19a value with the
                                        ' category's Part C value, trimmed and converted through
                                        ' Val.
                                        If Trim(rsBen.Tables("BASE").Rows(0).Item(lCopayNCat(iCol).B19aField) & vbNullString) <> vbNullString And
                                            Trim(lCopayNCat(iCol).PartCVal) <> vbNullString Then
                                        'CHECK VALUES
                                            Dim strBenefit As String = Val(Trim(lCopayNCat(iCol).PartCVal)).ToString
                                            Dim strPartC As String = Val(Trim(lCopayNCat(iCol).PartCVal)).ToString
                                            If Val(Trim(rsBen.Tables("BASE").Rows(0).Item(lCopayNCat(iCol).B19aField) & vbNullString)) > Val(Trim(lCopayNCat(iCol).PartCVal)) Then
                                                strDesc = "YES"
                                                If inSection.Contains("B19") Then
                                                    Fill_Warn_Array(locvars, lCopayNCat(iCol).B19aField, sErr.Replace("[XXX_PackageNum_XXX]", "19a - Package " & strPkgNum) & " - " & sErrMsg.Replace("[XXX_CategoryName1_XXX]", "Copayment").Replace("[XXX_CategoryName2_XXX]", lCopayNCat(iCol).PartCCatID), errormsgtype, ErrorCollection, "19a - Package " & strPkgNum)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                            ' The copay recordset is dropped once both copay category loops for
                            ' this package are done.
                            rsBen = Nothing
                        End If
                    End If

                    'PART B:
                    'If package has a Deductible benefit, get the deduct amt for that pkg number.  Loop through categories and validate amounts.
                    If Trim(db.Tables("BASE").Rows(iRow).Item("PBP_B19A_RED_DEDUCT_CATS") & vbNullString) <> vbNullString Then
                        ' Deductibles run whenever PBP_B19A_RED_DEDUCT_CATS is non-empty, with no
                        ' separate benefit flag. Only the Cat list is passed here, and a fresh
                        ' empty list stands in for the second list argument.
                        rsBen = ValidateB19a_GetCostSharing_Data("DEDUCT", strPkgNum, lDeductCat, New List(Of VBIDCostShare))

                        For iCol = 0 To lDeductCat.Count - 1 'LoopB19
                            ' Entries whose Part C field is "Not Applicable" are skipped entirely,
                            ' including their specialist check.
                            If Trim(lDeductCat(iCol).PartCField) = "Not Applicable" Then Continue For

                            If lDeductCat(iCol).PartCCatID.Contains(inSection) Or inSection.Contains("B19") Then '- not equal to nothing for Scope check 
                                'CHECK VALUES
                                '18d PPO$ REstrict
                                If Trim(rsBen.Tables("BASE").Rows(0).Item(lDeductCat(iCol).B19aField) & vbNullString) <> vbNullString And _
                                    Trim(lDeductCat(iCol).PartCVal) <> vbNullString Then
                                    ' The comparison is the same as the other kinds: a 19a
                                    ' deductible numerically above the Part C deductible is a
                                    ' finding. For example, 500 against 250 is a finding.
                                    If Val(Trim(rsBen.Tables("BASE").Rows(0).Item(lDeductCat(iCol).B19aField) & vbNullString)) > Val(Trim(lDeductCat(iCol).PartCVal)) Then
                                        strDesc = "YES"
                                        If inSection.Contains("B19") Then
                                            Fill_Warn_Array(locvars, lDeductCat(iCol).B19aField, sErr.Replace("[XXX_PackageNum_XXX]", "19a - Package " & strPkgNum) & " - " & sErrMsg.Replace("[XXX_CategoryName1_XXX]", "Deductible").Replace("[XXX_CategoryName2_XXX]", lDeductCat(iCol).PartCCatID), errormsgtype, ErrorCollection, "19a - Package " & strPkgNum)
                                        End If
                                    End If
                                End If

                                'Specialist check
                                If lDeductCat(iCol).PartCField = "PBP_B7D_DED_AMT" Then
                                    ' The specialist deductible check applies only to the category
                                    ' mapped to PBP_B7D_DED_AMT.
                                    If sChk = True Then
                                        If ValidateB19a_Specialists("Deductible", lDeductCat(iCol).PartCVal, CInt(strPkgNum), locvars, ErrorCollection) = True Then strDesc = "YES"
                                    End If
                                End If
                            End If
                        Next

                        ' The NCat deductible loop runs only for the same plan types that loaded
                        ' the PPO deductible fields earlier.
                        If InStr(";04;31;44;47;", ";" & PublicDeclares.de_public.plan_type & ";") > 0 Then
                            For iCol = 0 To lDeductNCat.Count - 1
                                If Trim(lDeductNCat(iCol).PartCField) = "Not Applicable" Then Continue For

                                ' Unlike the other loops, scope here is tested against PartCField
                                ' rather than PartCCatID.
                                If lDeductNCat(iCol).PartCField.ToString.Contains(inSection) Or inSection.Contains("B19") Then '- not equal to nothing for Scope check 
                                    'CHECK VALUES
                                    '18d PPO$ REstrict
                                    If Trim(rsBen.Tables("BASE").Rows(0).Item(lDeductCat(iCol).B19aField) & vbNullString) <> vbNullString And _
                                        Trim(lDeductNCat(iCol).PartCVal) <> vbNullString Then
                                        If Val(Trim(rsBen.Tables("BASE").Rows(0).Item(lDeductCat(iCol).B19aField) & vbNullString)) > Val(Trim(lDeductNCat(iCol).PartCVal)) Then
                                            strDesc = "YES"
                                            If inSection.Contains("B19") Then
                                                ' This warning is tied to the Part C field name and
                                                ' uses it as the category name in the message.
                                                Fill_Warn_Array(locvars, lDeductNCat(iCol).PartCField, sErr.Replace("[XXX_PackageNum_XXX]", "19a - Package " & strPkgNum) & " - " & sErrMsg.Replace("[XXX_CategoryName1_XXX]", "Deductible").Replace("[XXX_CategoryName2_XXX]", lDeductNCat(iCol).PartCField), errormsgtype, ErrorCollection, "19a - Package " & strPkgNum)
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        ' The deductible recordset is released before the next package row is
                        ' processed.
                        rsBen = Nothing
                    End If
                Next
            End If
            ' Disposal happens only on the success path. On an exception the Catch just drops the
            ' reference.
            db.Dispose()

            ' Status columns change only when a finding was recorded and the call did not come
            ' from B19. Calls from B19 report through warnings instead.
            If strDesc = "YES" Then
                If Not inSection.Contains("B19") Then
                    ' Each where clause restricts the change to the current squish ID, with
                    ' apostrophes doubled, and to a specific current status. STATUS_B19 moves from
                    ' "3" to "2" and STATUS_A from "4" to "3"; rows in any other status are left
                    ' as they are.
                    Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", " qid = '" + Replace(PublicDeclares.de_public.public_de_squishid, "'", "''") + "' and status_B19 = '3' ", "STATUS_B19", "2")
                    Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", " qid = '" + Replace(PublicDeclares.de_public.public_de_squishid, "'", "''") + "' and status_a = '4' ", "STATUS_A", "3")
                End If
            End If
        Catch
            ' Any failure ends validation of the remaining packages, whether from SQL, a missing
            ' column, Substring or CInt. Warnings already added to ErrorCollection stay there, and
            ' no status update is made.
            db = Nothing
            ' The user sees the error description from the Err object. The caller gets no other
            ' signal that validation stopped early.
            Share.MsgBox("Error validating Section B19a and Part C Cost Sharing: " + Err.Description)
        End Try
    End Sub

End Module
