' Validates benefit categories B10, B11 and B12 of the current plan. Each sub reads the plan type
' and VBID indicator from the first row of the "PBP" screen-set table. It runs the parent-category
' checks only when no step-up value is passed, then hands the per-subcategory cost-sharing rules
' to clsB10, clsB11 or clsB12 objects. Findings reach ErrorCollection through Fill_Warn_Array as
' warnings or errors, and the helper validators return the string "NO" when they find nothing.
' ValidateB10 can also write status values back to the PBP table, and every sub turns a runtime
' error into a message box instead of raising it.
Imports System.Collections.ObjectModel

Imports PBP2022.Transaction
Imports AccessHelper

Partial Module basPBPValidate

    '***Section B10***
    Public Sub ValidateB10(ByVal locstepup As String, ByVal section As String, _
        ByRef locvars As Collection, ByRef ErrorCollection As Collection)
        ' Covers the whole sub, so any runtime error jumps to vbErrHandler and every check after
        ' the failing line is skipped.
        On Error GoTo vbErrHandler

            Dim locrow As DataRow
            Dim loc13 As String
            Dim locPlanType, locVBIDIndicator As String
            Dim locB10Cap As String

            Dim locError As String

            ' Needs at least one row in the PBP table; if it is empty, the resulting error goes
            ' straight to the handler and nothing is validated.
            locrow = CType(ScreensetRecordSets("PBP").zDataTable.rows(0), DataRow)
            ' Concatenating with "" turns a DBNull field into an empty string, so the later string
            ' comparisons do not fail on nulls.
            locPlanType = "" & locrow("PBP_A_PLAN_TYPE")
            locVBIDIndicator = Trim("" & locrow("PBP_A_VBID_INDICATOR"))

        locrow = Nothing

            'Get Category 13 information, so we can put in warning if B10b is answered 'NO'
            loc13 = Nothing
            ' Reads MRX_B_HI_YN from the B15 record with the same QID. Single quotes in the QID
            ' are doubled so the value can sit inside the quoted literal.
            Dim CmsB15RecSet As DataSet = OpenRecordset("select MRX_B_HI_YN  from pbpB15 where QID = '" & Replace(GetValidateValue("QID"), "'", "''") & "'", de_public.public_de_dataconn, Nothing)
            ' When there is no B15 row, loc13 stays Nothing and is passed to ValidateBD6 in that
            ' state.
            If CmsB15RecSet.Tables("BASE").Rows.Count > 0 Then
                loc13 = Trim("" & CmsB15RecSet.Tables("BASE").Rows(0).Item("MRX_B_HI_YN"))
            End If
            CmsB15RecSet.Dispose()

           On Error GoTo vbErrHandler

            locB10Cap = Nothing

            ' If(locstepup, "") treats Nothing as empty, so the parent-category block runs only
            ' for the non-step-up pass.
            If If(locstepup, "") = "" Then

                '===B10 Parent Category===
                locError = ValidateBD(basCategoryLookup.c.B10.ToString())
                ' ValidateBD2 runs only when ValidateBD finds nothing, so one call reports at most
                ' one of the two parent-category warnings.
                If locError <> "NO" Then
                    Fill_Warn_Array(locvars, Nothing, locError, warnmsgtype, ErrorCollection, Nothing)
                Else
                    locError = ValidateBD2(basCategoryLookup.c.B10.ToString())
                    If locError <> "NO" Then
                        Fill_Warn_Array(locvars, Nothing, locError, warnmsgtype, ErrorCollection, Nothing)
                    End If
                End If

                'If Plan Type is CMP/Pace then B10 is required - so BC validation is executed
                If InStr(";04;31;44;47;", ";" & locPlanType & ";") > 0 Then
                    locError = ValidateBC4(basCategoryLookup.c.B10.ToString(), locvars, ErrorCollection)
                    If locError <> "NO" Then
                    End If
                End If

                'If Plan Type is CMP/Pace then B10 is required - so BD.6 validation is executed
                If InStr(";04;31;44;47;", ";" & locPlanType & ";") > 0 Then
                    ' The in-network check runs first, and the out-of-network check runs only if
                    ' it passes. Either failure leads to the same two status updates below.
                    locError = ValidateBD6(basCategoryLookup.c.B10.ToString(), loc13, "INN")
                    If locError <> "NO" Then
                        ' Sets STATUS_D to "2" for the current squish id unless PBP_A_FFS_BID_D_YN
                        ' is "1". The & '' makes a null flag compare as empty text, so rows with a
                        ' null flag are updated too.
                        SaveSQLToDBRaw(PBPDataConn, "PBP", " qid = '" & Replace(de_public.public_de_squishid, "'", "''") & "' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "STATUS_D", "2")
                        ' STATUS_A is set to "3" only where it is currently "4"; other status
                        ' values are left as they are.
                        SaveSQLToDBRaw(PBPDataConn, "PBP", " qid = '" & Replace(de_public.public_de_squishid, "'", "''") & "' and status_a = '4' ", "STATUS_A", "3")
                    Else
                        locError = ValidateBD6(basCategoryLookup.c.B10.ToString(), loc13, "OON")
                        If locError <> "NO" Then
                            SaveSQLToDBRaw(PBPDataConn, "PBP", " qid = '" & Replace(de_public.public_de_squishid, "'", "''") & "' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "STATUS_D", "2")
                            SaveSQLToDBRaw(PBPDataConn, "PBP", " qid = '" & Replace(de_public.public_de_squishid, "'", "''") & "' and status_a = '4' ", "STATUS_A", "3")
                        End If
                    End If
                End If

                '-----Validation for Medicare Medical Plan (MMP)
                If isMMP(locPlanType) Then
                    ' MMP plan types also get the BD5 check on B10.
                    locError = ValidateBD5(basCategoryLookup.c.B10.ToString(), locvars, ErrorCollection)
                    If locError <> "NO" Then
                    End If
                End If

            ' Sits inside the parent-category block, so VBID checks run only when no step-up value
            ' is passed.
            If locVBIDIndicator = "1" Then
                ValidateVBID(basCategoryLookup.c.B10.ToString())
                ValidateB19a_PartCBenefits_CostSharing(basCategoryLookup.c.B10.ToString(), locvars, ErrorCollection)
            End If

                ' locBCErrorMessage is not declared in this sub. It is cleared before ValidateBC
                ' fills it, so a message left from an earlier category is not reported again. The
                ' warning uses this message, not the returned value.
                locBCErrorMessage = Nothing
                locError = ValidateBC(basCategoryLookup.c.B10.ToString(), locBCErrorMessage)
                If locError <> "NO" Then
                    Fill_Warn_Array(locvars, Nothing, locBCErrorMessage, warnmsgtype, ErrorCollection, Nothing)
                End If
            End If


        Dim B10a As clsB10
        ' B10a cost sharing is checked in every section except "D".
        If section <> "D" Then
            B10a = New clsB10(basCategoryLookup.c.B10a, Nothing)
            B10a.ValidateCostSharing(locvars, ErrorCollection, section)
        End If

        'Validating B-10b (Step-ups)
        If section = "D" And locstepup <> Nothing Then
            ' An optional step-up requires the benefit description flag to be exactly "1".
            If Trim(GetValidateValue("PBP_B10B_BENDESC_YN")) <> "1" Then
                Fill_Warn_Array(locvars, "PBP_B10B_BENDESC_YN", _
                    "Must equal Yes.  An Optional Step-Up benefit must be defined if optional benefit category is selected on Opt Sup Benefits Screen 2.", _
                    errormsgtype, ErrorCollection, Nothing)
            End If
            ' The amount field may stay blank, but once filled it must be "3"; any other value
            ' reports errstepup.
            If Trim(GetValidateValue("PBP_B10B_BENDESC_AMO_PAL")) <> Nothing And Trim(GetValidateValue("PBP_B10B_BENDESC_AMO_PAL")) <> "3" Then
                Fill_Warn_Array(locvars, "PBP_B10B_BENDESC_AMO_PAL", _
                    errstepup, _
                    errormsgtype, ErrorCollection, Nothing)
            End If
            If Trim(GetValidateValue("PBP_B10B_BENDESC_AMO_AL")) <> Nothing And Trim(GetValidateValue("PBP_B10B_BENDESC_AMO_AL")) <> "3" Then
                Fill_Warn_Array(locvars, "PBP_B10B_BENDESC_AMO_AL", _
                    errstepup, _
                    errormsgtype, ErrorCollection, Nothing)
            End If
        Else
            Dim locFlag2 As String

            ' Outside the step-up pass, optional B10b benefits are checked only when the standard
            ' bid flag for "D" returns "1".
            locFlag2 = GetStandardBidFlag("D")
            If locFlag2 = "1" Then
                ValidateOptionalBenefits(locvars, basCategoryLookup.c.B10b.ToString, ErrorCollection)
            End If
        End If

            Dim locB10DescTRN, locTable, locTier As String

            ' Assign Part B values
            locTier = Nothing
            locB10DescTRN = Trim(GetValidateValue("PBP_B10B_BENDESC_TRN"))

            'Getting the table
            locTable = ";" & Trim(GetValidateValue("PBP_A_TIER_NMC_BENDESC_CATS"))

            If section <> "D" Then
                ' Tier 1 is tested before tier 2, so a list that holds both entries yields "1".
                If InStr(locTable, ";10b") > 0 Then
                    If InStr(locTable, ";10b1;") > 0 Then
                        locTier = "1"
                    ElseIf InStr(locTable, ";10b2;") > 0 Then
                        locTier = "2"
                    End If
                    ' If the list holds ";10b" but neither ";10b1;" nor ";10b2;", locTier stays
                    ' Nothing, which compares equal to "". A mismatch is then reported only when
                    ' PBP_B10B_BENDESC_TRN is not blank.
                    If locTier <> locB10DescTRN Then
                        Fill_Warn_Array(locvars, "PBP_B10B_BENDESC_TRN", _
                          "The enhanced B-10b benefit indicated as a tiered benefit in Section A does not match the benefit offered in B-10b.", _
                          errormsgtype, ErrorCollection, Nothing)
                    End If
                End If
            End If

            ' Validate B-10b (standard and enhanced) individual values
            Dim B10b As New clsB10(basCategoryLookup.c.B10b, locB10DescTRN)
            ' B10b is built with the trimmed tier value and validated in every section, "D"
            ' included.
            B10b.ValidateCostSharing(locvars, ErrorCollection, section)

        Exit Sub

vbErrHandler:
            ' The sub ends after the message box without raising, so the caller goes on with
            ' whatever ErrorCollection already holds.
            MsgBox("An error occurred in PBPerrordll (General) ValidateB10.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " & Err.Description)
        End Sub


        Public Sub ValidateB11(ByVal section As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection, _
        ByVal locstepup As String)
            On Error GoTo vbErrHandler

            Dim locrow As DataRow
            Dim locError As String
            Dim locPlanType, locVBIDIndicator As String

            locrow = CType(ScreensetRecordSets("PBP").zDataTable.rows(0), DataRow)
            locPlanType = "" & locrow("PBP_A_PLAN_TYPE")
            locVBIDIndicator = Trim("" & locrow("PBP_A_VBID_INDICATOR"))
            locrow = Nothing

        Dim locValidatePartBCoins As Boolean
        locValidatePartBCoins = True
        ' These plan types skip every Part B coinsurance and copay limit check later in the sub.
        If locPlanType = "18" Or locPlanType = "07" Or locPlanType = "19" Or locPlanType = "48" Or locPlanType = "49" Then
            locValidatePartBCoins = False
        End If

        ' Parent-category checks run only when no step-up value is passed, as in ValidateB10.
        If If(locstepup, "") = "" Then

                '===B11 Parent Category===
                locError = ValidateBD(basCategoryLookup.c.B11.ToString())
                If locError <> "NO" Then
                    Fill_Warn_Array(locvars, Nothing, locError, warnmsgtype, ErrorCollection, Nothing)
                Else
                    locError = ValidateBD2(basCategoryLookup.c.B11.ToString())
                    If locError <> "NO" Then
                        Fill_Warn_Array(locvars, Nothing, locError, warnmsgtype, ErrorCollection, Nothing)
                    End If
                End If

            ' Here BD5 runs only for plan types "48" and "49" rather than through isMMP.
            If locPlanType = "48" Or locPlanType = "49" Then
                locError = ValidateBD5(basCategoryLookup.c.B11.ToString(), locvars, ErrorCollection)
                If locError <> "NO" Then
                End If
            End If

            ' For B11, a VBID plan gets only the B19a cost-sharing check, not ValidateVBID.
            If locVBIDIndicator = "1" Then
                ValidateB19a_PartCBenefits_CostSharing(basCategoryLookup.c.B11.ToString(), locvars, ErrorCollection)
            End If
            End If

            ' If B11b or B11c says its maximum out-of-pocket cost is covered under the DME maximum
            ' (cost type "1"), B11a must say "1" for its own maximum.
            If Trim(GetValidateValue("PBP_B11B_MAXENR_COST_TYPE")) = "1" Then
                If Trim(GetValidateValue("PBP_B11A_MAXENR_YN")) <> "1" Then
                    Fill_Warn_Array(locvars, "PBP_B11A_MAXENR_YN", _
                                    "Must be Yes if Medical Supplies Maximum Enrollee Out-of-Pocket Cost is covered under DME Maximum Enrollee Out-of-Pocket Cost.", _
                                    errormsgtype, ErrorCollection, Nothing)
                End If
            End If
            If Trim(GetValidateValue("PBP_B11C_MAXENR_COST_TYPE")) = "1" Then
                If Trim(GetValidateValue("PBP_B11A_MAXENR_YN")) <> "1" Then
                    Fill_Warn_Array(locvars, "PBP_B11A_MAXENR_YN", _
                                    "Must be Yes if Diabetes Monitoring Supplies Maximum Enrollee Out-of-Pocket Cost is covered under DME Maximum Enrollee Out-of-Pocket Cost.", _
                                    errormsgtype, ErrorCollection, Nothing)
                End If
            End If

            ' This instance, built with False, does the cost-sharing and limit checks. The True
            ' instance further down is used only for CheckEHC.
            Dim B11a As New clsB11(basCategoryLookup.c.B11a, False)
            B11a.ValidateCostSharing(locvars, ErrorCollection, section)
        Dim moop20LimitVal As Boolean
        Dim moop250LimitVal As Boolean
        moop20LimitVal = False
        moop250LimitVal = False
        If locValidatePartBCoins = True Then
            ' GetMoopType is called once, and the flag it leaves is reused for B11a, B11b and
            ' B11c. Only moop20LimitVal is read afterwards.
            GetMoopType(moop20LimitVal, moop250LimitVal)
            If moop20LimitVal = True Then
                ' Nothing checks B11a as a whole against a 20 coinsurance limit. B11b and B11c
                ' pass individual subcategory IDs instead.
                B11a.ValidateLimitCoins(20, locvars, ErrorCollection, Nothing)
            End If
        End If
        ' The EHC check runs only for MMP plans that name services and give either a coinsurance
        ' or a copay for them. If(..., "") keeps Trim away from Nothing.
        If isMMP(locPlanType) And Trim(If(GetValidateValue("PBP_B11A_MM_SERVICES"), "")) <> Nothing _
                    And (Trim(If(GetValidateValue("PBP_B11A_MM_COINS_SERVICES"), "")) <> Nothing _
                        Or Trim(If(GetValidateValue("PBP_B11A_MM_COPAY_SERVICES"), "")) <> Nothing) Then
            Dim B11aService As New clsB11(basCategoryLookup.c.B11a, True)
            B11aService.CheckEHC(locvars, ErrorCollection)

            If Trim(If(GetValidateValue("PBP_B11A_MM_ADD_SERVICE_OTHER1"), "")) <> Nothing Then
                ' Len counts the untrimmed value, so "ab" is reported but " ab" (length 3) is not.
                If Len(GetValidateValue("PBP_B11A_MM_ADD_SERVICE_OTHER1")) <= 2 Then
                    Fill_Warn_Array(locvars, "PBP_B11A_MM_ADD_SERVICE_OTHER1", _
                            "The Other 1 name of service must be more than 2 characters.", _
                            errormsgtype, ErrorCollection, Nothing)
                End If
            End If

            If Trim(If(GetValidateValue("PBP_B11A_MM_ADD_SERVICE_OTHER2"), "")) <> Nothing Then
                If Len(GetValidateValue("PBP_B11A_MM_ADD_SERVICE_OTHER2")) <= 2 Then
                    Fill_Warn_Array(locvars, "PBP_B11A_MM_ADD_SERVICE_OTHER2", _
                            "The Other 2 name of service must be more than 2 characters.", _
                            errormsgtype, ErrorCollection, Nothing)
                End If
            End If
        End If

        ' B11b is checked as a whole, then each of its two subcategories against the 20
        ' coinsurance limit.
        Dim B11b As New clsB11(basCategoryLookup.c.B11b, False)
            B11b.ValidateCostSharing(locvars, ErrorCollection, section)
        If locValidatePartBCoins = True Then
            If moop20LimitVal = True Then
                B11b.ValidateLimitCoins(20, locvars, ErrorCollection, basCategoryLookup.ID(basCategoryLookup.c.B11b1))
                B11b.ValidateLimitCoins(20, locvars, ErrorCollection, basCategoryLookup.ID(basCategoryLookup.c.B11b2))
            End If
        End If

        If isMMP(locPlanType) Then
            ' For MMP plans, a filled Non-Medicare-covered service name shorter than three
            ' characters is reported.
            If Trim(If(GetValidateValue("PBP_B11B_MM_ADD_SERVICE_OTHER1"), "")) <> Nothing Then
                If Len(GetValidateValue("PBP_B11B_MM_ADD_SERVICE_OTHER1")) <= 2 Then
                    Fill_Warn_Array(locvars, "PBP_B11B_MM_ADD_SERVICE_OTHER1", _
                            "The Non-Medicare-covered name of service must be more than 2 characters.", _
                            errormsgtype, ErrorCollection, Nothing)
                End If
            End If
        End If

        Dim B11c As New clsB11(basCategoryLookup.c.B11c, False)
            B11c.ValidateCostSharing(locvars, ErrorCollection, section)
        If locValidatePartBCoins = True Then
            If moop20LimitVal = True Then
                B11c.ValidateLimitCoins(20, locvars, ErrorCollection, basCategoryLookup.ID(basCategoryLookup.c.B11c1))
                ' B11c subcategories also get a copay limit of 10 besides the coinsurance limit of
                ' 20.
                B11c.ValidateLimitCopay(10, locvars, ErrorCollection, basCategoryLookup.ID(basCategoryLookup.c.B11c1))
                B11c.ValidateLimitCoins(20, locvars, ErrorCollection, basCategoryLookup.ID(basCategoryLookup.c.B11c2))
                B11c.ValidateLimitCopay(10, locvars, ErrorCollection, basCategoryLookup.ID(basCategoryLookup.c.B11c2))
            End If
        End If

            locrow = Nothing
            Exit Sub

vbErrHandler:
            MsgBox("An error occurred in PBPerrordll (General) ValidateB11.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " & Err.Description)
        End Sub


        ''' <summary>
        ''' Private, so only code inside basPBPValidate can call it, unlike ValidateB10 and
        ''' ValidateB11.
        ''' </summary>
        Private Sub ValidateB12(ByVal section As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection, _
                                ByVal locstepup As String)
            On Error GoTo vbErrHandler

            On Error GoTo vbErrHandler

            Dim locrow As DataRow
            Dim locError As String
            Dim locPlanType, locVBIDIndicator As String

            locrow = CType(ScreensetRecordSets("PBP").zDataTable.rows(0), DataRow)
            locPlanType = "" & locrow("PBP_A_PLAN_TYPE")
            locVBIDIndicator = Trim("" & locrow("PBP_A_VBID_INDICATOR"))
            locrow = Nothing

        Dim locValidatePartBCoins As Boolean
        locValidatePartBCoins = True
        ' Fewer plan types skip the limit checks than in ValidateB11; "18" and "19" are still
        ' checked here.
        If locPlanType = "07" Or locPlanType = "48" Or locPlanType = "49" Then
            locValidatePartBCoins = False
        End If

        ' Parent-category and VBID checks run only when no step-up value is passed.
        If If(locstepup, "") = "" Then

                '===B12 Parent Category===
                locError = ValidateBD(basCategoryLookup.c.B12.ToString())
                If locError <> "NO" Then
                    Fill_Warn_Array(locvars, Nothing, locError, warnmsgtype, ErrorCollection, Nothing)
                Else
                    locError = ValidateBD2(basCategoryLookup.c.B12.ToString())
                    If locError <> "NO" Then
                        Fill_Warn_Array(locvars, Nothing, locError, warnmsgtype, ErrorCollection, Nothing)
                    End If
                End If

            If locVBIDIndicator = "1" Then
                ValidateB19a_PartCBenefits_CostSharing(basCategoryLookup.c.B12.ToString(), locvars, ErrorCollection)
            End If
            End If

            Dim B12 As New clsB12
        ' Cost sharing is checked in every section; the limit checks below depend on the plan type
        ' and the answers given.
        B12.ValidateCostSharing(locvars, ErrorCollection, section)
        If locValidatePartBCoins = True Then
            ' The two limits are independent. Coinsurance is held to 20 only when PBP_B12_COINS_YN
            ' is "1", and copay to 30 only when PBP_B12_COPAY_YN is "1".
            If Trim(If(GetValidateValue("PBP_B12_COINS_YN"), "")) = "1" Then
                B12.ValidateLimitCoins(20, locvars, ErrorCollection, Nothing)
            End If
            If Trim(If(GetValidateValue("PBP_B12_COPAY_YN"), "")) = "1" Then
                B12.ValidateLimitCopay(30, locvars, ErrorCollection, Nothing)
            End If
        End If

            Exit Sub

vbErrHandler:
            ' The error is shown and swallowed, so checks already added to ErrorCollection stay
            ' and later ones are lost.
            MsgBox("An error occurred in PBPerrordll (General) ValidateB12.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " & Err.Description)
        End Sub

    End Module
