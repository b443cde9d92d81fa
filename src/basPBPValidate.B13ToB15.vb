' Validates benefit sections B13, B14 and B15 of the plan record held in the screenset tables,
' adding each finding to ErrorCollection through Fill_Warn_Array. Each routine reads the plan type
' and VBID indicator from the first row of the "PBP" table. It then runs data sufficiency checks
' (ValidateBD, with ValidateBD2 only as a fallback), BC4 checks for some plan types, BC checks,
' BD5 checks for MMP plans and VBID alignment checks. After that it hands off to the section's
' cost sharing classes. Data sufficiency and BC results are added as warnings (warnmsgtype), and
' field rules are added as errors (errormsgtype). A runtime error in any routine is shown in a
' message box instead of reaching the caller, and findings already added stay in ErrorCollection.
Imports System.Data.OleDb
Imports Softrams.AccessHelper

Partial Module basPBPValidate

    ''' <summary>
    ''' Validates section B13 in a fixed order: sufficiency checks, plan-type checks, VBID checks,
    ''' clsB13 cost sharing, optional benefits, the Other service name rules, and finally the
    ''' MMP-only rules. A non-empty locstepup skips only the sufficiency checks; section is passed
    ''' through to the cost sharing classes.
    ''' </summary>
    Private Sub ValidateB13(
            ByVal section As String,
            ByVal locvars As Collection,
            ByRef ErrorCollection As Collection,
            ByVal locstepup As String
            )
        ' Any runtime error jumps to the handler below, which reports it and leaves the sub, so
        ' later checks in this routine are not run.
        On Error GoTo Err_Renamed

        Dim Err_No As Integer
        Dim Err_Descrip As String
        Dim locAns As String
        Dim locAns1 As String
        Dim locAnsS2 As String
        Dim locAnsP4 As String
        Dim locAnsP1 As String
        Dim locAnsS6 As String
        Dim locAnsP6 As String
        Dim locStateCode As String
        Dim locAnsP27 As String
        Dim locAnsP29 As String
        Dim W As Integer
        Dim locAnsS3 As String
        Dim locAnsC13_2 As String
        Dim locCplan As String
        Dim locplantypevalue As String
        Dim locExpectedVal As String
        Dim locoffset As String
        Dim ocs As Object
        Dim locControlType, locnotes, locError, loctab, locActualVal, locformname As String
        Dim locSectiontype, locsectionN, locSectionTD, locsect, locPBPVBIDInd As String
        Dim locAnsS6NumParts As String
        Dim locFieldNames As String
        Dim locAns2 As String
        Dim locAnsC0 As String
        Dim locAnsC1 As String
        Dim locBC4 As String
        Dim locAnsD5 As String
        Dim locAnsP11 As String
        Dim locAnsP14 As String
        Dim locAns3 As String
        Dim locAns4 As String
        Dim locAns5 As String
        Dim locAnsP36 As String
        Dim locAnsD23 As String
        Dim locPlantypesent As String
        Dim locStandardBidFlag As String
        Dim dr As DataRow
        Dim locBC As String

        ' If() turns a Nothing locstepup into "", so sufficiency is checked when no step-up value
        ' is given. ValidateBD2 is consulted only when ValidateBD answers "NO", so at most one
        ' sufficiency warning is added.
        If If(locstepup, "") = "" Then
            locAns = ValidateBD("B13")
            If locAns <> "NO" Then                  'warning/data sufficiency
                Fill_Warn_Array(locvars, Nothing, locAns, warnmsgtype, ErrorCollection, Nothing)
            Else
                locAns = ValidateBD2("B13")
                If locAns <> "NO" Then                                'warning/data sufficiency
                    Fill_Warn_Array(locvars, Nothing, locAns, warnmsgtype, ErrorCollection, Nothing)
                End If
            End If
        End If

        locAnsS6 = Nothing
        locCplan = Nothing
        ' Reads row 0 without a row count check, so an empty PBP table raises an error that goes
        ' to the handler. Appending "" turns DBNull into an empty string before Trim$.
        dr = ScreensetRecordSets("PBP").zDataTable.rows(0)
        locCplan = Trim$(dr("PBP_A_PLAN_TYPE") & "")
        locAnsS6 = Trim$(dr("PBP_A_BEN_COV") & "")
        locPBPVBIDInd = Trim$(dr("PBP_A_VBID_INDICATOR") & "")

        'this comes first
        If InStr(";04;31;44;47;", ";" & locCplan & ";") > 0 Then
            ' The plan type is wrapped in semicolons before the search so that only whole codes
            ' match; for example "4" becomes ";4;" and does not match ";04;". ValidateBC4 adds its
            ' own findings through locvars and ErrorCollection.
            locAns = ValidateBC4("B13", locvars, ErrorCollection)
            If locAns <> "NO" Then
            End If
        End If

        ' The message variable is cleared before the call so that a message left over from an
        ' earlier section cannot be reported. When ValidateBC returns anything but "NO", the text
        ' in locBCErrorMessage after the call becomes the warning.
        locBCErrorMessage = Nothing
        locBC = ValidateBC("B13", locBCErrorMessage)
        If locBC <> "NO" Then
            Fill_Warn_Array(locvars, Nothing, locBCErrorMessage, warnmsgtype, ErrorCollection, Nothing)
        End If

        ' Only plans that isMMP accepts get the BD5 checks, which report through the same
        ' collection.
        If isMMP(locCplan) Then
            locAns = ValidateBD5("B13", locvars, ErrorCollection)
            If locAns <> "NO" Then
            End If
        End If


        ' A VBID indicator of exactly "1" (after trimming) triggers both the VBID checks and the
        ' Part C cost sharing alignment for this section.
        If locPBPVBIDInd = "1" Then 'contract offering VBID plan
            ValidateVBID("B13")

            'New code for A-item and PARTC alignment
            ValidateB19a_PartCBenefits_CostSharing("B13", locvars, ErrorCollection)
        End If

        ' clsB13 cost sharing runs for every plan, whatever the earlier checks found.
        Dim clsB13_ As New clsB13
        clsB13_.ValidateCostSharing(locvars, ErrorCollection, section)

        ' Optional benefits are validated only when the standard bid flag for "D" is "1".
        locStandardBidFlag = GetStandardBidFlag("D")
        If locStandardBidFlag = "1" Then
            'NEW code
            ValidateOptionalBenefits(locvars, "B13", ErrorCollection)
        End If

        'Warning if any Other 1 field does not have a name of service entered
        If Trim$(GetValidateValue("PBP_B13D_BENDESC_SERVICE") & "") <> Nothing Then
            ' The value is tested for blankness after trimming, but its length is counted
            ' untrimmed. So "ab" (length 2) is an error, while " ab" (length 3) passes the length
            ' rule.
            If Len(GetValidateValue("PBP_B13D_BENDESC_SERVICE")) <= 2 Then
                Fill_Warn_Array(locvars, "PBP_B13D_BENDESC_SERVICE", "The Other 1 name of service must be more than 2 characters.", errormsgtype, ErrorCollection, Nothing)
            End If
            If CheckNotes_for_OtherText(GetValidateValue("PBP_B13D_BENDESC_SERVICE")) Then
                Fill_Warn_Array(locvars, "PBP_B13D_BENDESC_SERVICE", "The Other 1 name of service cannot contain ""Other"".", errormsgtype, ErrorCollection, Nothing)
            End If
        End If
        'Warning if any Other 2 field does not have a name of service entered
        If Trim$(GetValidateValue("PBP_B13E_BENDESC_SERVICE") & "") <> Nothing Then
            If Len(GetValidateValue("PBP_B13E_BENDESC_SERVICE")) <= 2 Then
                Fill_Warn_Array(locvars, "PBP_B13E_BENDESC_SERVICE", "The Other 2 name of service must be more than 2 characters.", errormsgtype, ErrorCollection, Nothing)
            End If
            If CheckNotes_for_OtherText(GetValidateValue("PBP_B13E_BENDESC_SERVICE")) Then
                Fill_Warn_Array(locvars, "PBP_B13E_BENDESC_SERVICE", "The Other 2 name of service cannot contain ""Other"".", errormsgtype, ErrorCollection, Nothing)
            End If
        End If
        'Warning if any Other 3 field does not have a name of service entered
        If Trim$(GetValidateValue("PBP_B13F_BENDESC_SERVICE") & "") <> Nothing Then
            If Len(GetValidateValue("PBP_B13F_BENDESC_SERVICE")) <= 2 Then
                Fill_Warn_Array(locvars, "PBP_B13F_BENDESC_SERVICE", "The Other 3 name of service must be more than 2 characters.", errormsgtype, ErrorCollection, Nothing)
            End If
            If CheckNotes_for_OtherText(GetValidateValue("PBP_B13F_BENDESC_SERVICE")) Then
                Fill_Warn_Array(locvars, "PBP_B13F_BENDESC_SERVICE", "The Other 3 name of service cannot contain ""Other"".", errormsgtype, ErrorCollection, Nothing)
            End If
        End If
        'Warning if Dual Eligible SNPs with Highly Integrated Services field does not have a name of service entered that has the word OTHER in it.
        If Trim$(GetValidateValue("PBP_B13G_BENDESC_SERVICE") & "") <> Nothing Then
            If Len(GetValidateValue("PBP_B13G_BENDESC_SERVICE")) <= 2 Then
                Fill_Warn_Array(locvars, "PBP_B13G_BENDESC_SERVICE", "The Dual Eligible SNPs with Highly Integrated Services name of service must be more than 2 characters.", errormsgtype, ErrorCollection, Nothing)
            End If
            ' The name is lowercased and padded with spaces, so only "other" as a whole word
            ' matches. For example, "Other care" becomes " other care " and matches " other ",
            ' while "Mother care" does not.
            If InStr(" " & LCase(GetValidateValue("PBP_B13G_BENDESC_SERVICE")) & " ", " other ") > 0 Then
                Fill_Warn_Array(locvars, "PBP_B13G_BENDESC_SERVICE", "The Dual Eligible SNPs with Highly Integrated Services name of service cannot contain ""Other"".", errormsgtype, ErrorCollection, Nothing)
            End If
        End If
        'Warning if Other 4 field does not have a name of service entered that has the word OTHER in it.
        If Trim$(GetValidateValue("PBP_B13G_BENDESC_SERVICE") & "") <> Nothing Then
            ' Applies the Other 4 length and CheckNotes_for_OtherText rules to the same B13G
            ' field, so a short B13G name produces a length error under both labels.
            If Len(GetValidateValue("PBP_B13G_BENDESC_SERVICE")) <= 2 Then
                Fill_Warn_Array(locvars, "PBP_B13G_BENDESC_SERVICE", "The Other 4 name of service must be more than 2 characters.", errormsgtype, ErrorCollection, Nothing)
            End If
            If CheckNotes_for_OtherText(GetValidateValue("PBP_B13G_BENDESC_SERVICE")) Then
                Fill_Warn_Array(locvars, "PBP_B13G_BENDESC_SERVICE", "The Other 4 name of service cannot contain ""Other"".", errormsgtype, ErrorCollection, Nothing)
            End If
        End If


        ' For MMP plans, a benefit coverage value (PBP_A_BEN_COV) of "2" combined with Additional
        ' Services answered "1" is reported as an error on PBP_B13H_ADD_SRVCS_YN.
        If isMMP(locCplan) Then
            'check additional services - Part B Only plans cannot have Additional Services
            If locAnsS6 = "2" And Trim$(GetValidateValue("PBP_B13H_ADD_SRVCS_YN") & "") = "1" Then
                Fill_Warn_Array(locvars, "PBP_B13H_ADD_SRVCS_YN", "Part B only plans cannot offer Additional Services.", errormsgtype, ErrorCollection, Nothing)
            End If

            ' B13h cost sharing is validated only inside the MMP branch.
            Dim clsB13h_ As New clsB13h
            clsB13h_.ValidateCostSharing(locvars, ErrorCollection, section)

        End If

        Exit Sub

Err_Renamed:
        ' Err.Description is shown to the user, and the sub then ends without rethrowing.
        MsgBox("An Error occurred In PBPerrordll (General) " &
                "ValidateB13.  Please see your System Administrator." & vbCrLf & vbCrLf &
                "Error Is:  " & Err.Description)

    End Sub

    ''' <summary>
    ''' Delegates to ValidateB14New. Errors raised inside ValidateB14New are caught by that
    ''' routine's own handler, so this handler only catches failures of the call itself.
    ''' </summary>
    Private Sub ValidateB14(
            ByVal section As String,
            ByVal locvars As Collection,
            ByRef ErrorCollection As Collection
            )
        On Error GoTo err_handler

        ValidateB14New(section, locvars, ErrorCollection)
        Exit Sub

err_handler:
        MsgBox("An error occurred in PBPerrordll (General) ValidateB14.  " & _
                "Please see your System Administrator." & vbCrLf & vbCrLf & _
                "Error is:  " & Err.Description)
    End Sub

    ''' <summary>
    ''' Validates section B14. Unlike B13, it always runs the sufficiency checks because there is no
    ''' step-up argument, and it runs the cleanup routines and the optional benefits check before
    ''' them. It ends with cost sharing for subsections b, c, d and e, in that order.
    ''' </summary>
    Private Sub ValidateB14New(
            ByVal section As String,
            ByVal locvars As Collection,
            ByRef ErrorCollection As Collection
            )
        On Error GoTo err_handler

        Dim locAns As String
        Dim locCplan As String
        Dim locAns2 As String
        Dim locBC4 As String
        Dim locBC As String
        Dim dr As DataRow
        Dim ocs As Object
        Dim locPBPVBIDInd As String

        ' Both cleanup routines run before any check, so every later validation sees the data as
        ' they leave it.
        CleanupB7jB14c7fromC()
        CleanupB7jB14c7fromCGroups()

        ' The flag is declared without a type and takes its type from what GetStandardBidFlag
        ' returns; only "1" triggers optional benefits validation.
        Dim locStandardBidFlag = GetStandardBidFlag("D")
        If locStandardBidFlag = "1" Then
            ValidateOptionalBenefits(locvars, "B14", ErrorCollection)
        End If

        'Allow APTC data sufficiency if missing
        locAns = ValidateBD("B14")
        If locAns <> "NO" Then                        'data sufficiency
            Fill_Warn_Array(locvars, Nothing, locAns, warnmsgtype, ErrorCollection, Nothing)
        Else
            ' As in B13, the second sufficiency check runs only when the first answers "NO".
            locAns = ValidateBD2("B14")
            If locAns <> "NO" Then                          'data sufficiency
                Fill_Warn_Array(locvars, Nothing, locAns, warnmsgtype, ErrorCollection, Nothing)
            End If
        End If

        locCplan = Nothing
        dr = ScreensetRecordSets("PBP").zDataTable.rows(0)
        locCplan = Trim$(dr("PBP_A_PLAN_TYPE") & "")
        locPBPVBIDInd = Trim$(dr("PBP_A_VBID_INDICATOR") & "")

        'this comes first
        If InStr(";04;31;44;47;", ";" & locCplan & ";") > 0 Then
            ' Uses the same whole-code match on plan types 04, 31, 44 and 47 as B13.
            locAns = ValidateBC4("B14", locvars, ErrorCollection)
            If locAns <> "NO" Then
            End If
        End If


        ' Both results are cleared so that a previous call's message cannot be added as a warning
        ' here.
        locBC = Nothing
        locBCErrorMessage = Nothing
        locBC = ValidateBC("B14", locBCErrorMessage)
        If locBC <> "NO" Then
            Fill_Warn_Array(locvars, Nothing, locBCErrorMessage, warnmsgtype, ErrorCollection, Nothing)
        End If

        If isMMP(locCplan) Then
            locAns = ValidateBD5("B14", locvars, ErrorCollection)
            If locAns <> "NO" Then
            End If
        End If


        ' As in B13, the VBID checks and Part C alignment run only when the indicator is "1".
        If locPBPVBIDInd = "1" Then 'contract offering VBID plan
            ValidateVBID("B14")

            'New code for A-item and PARTC alignment
            ValidateB19a_PartCBenefits_CostSharing("B14", locvars, ErrorCollection)
        End If


        'part B
        Dim clsB14b As New clsB14(c.B14b)
        ' Subsections b and d share clsB14, told apart by the constructor argument, while c and e
        ' have their own classes. All four run for every plan.
        clsB14b.ValidateCostSharing(locvars, ErrorCollection, section)


        'part C
        Dim clsB14c As New clsB14c
        clsB14c.ValidateCostSharing(locvars, ErrorCollection, section)

        'part d
        Dim clsB14d As New clsB14(c.B14d)
        clsB14d.ValidateCostSharing(locvars, ErrorCollection, section)

        'part E
        Dim clsB14e As New clsB14e
        clsB14e.ValidateCostSharing(locvars, ErrorCollection, section)

        Exit Sub

err_handler:
        MsgBox("An error occurred in PBPerrordll (General) ValidateB14.  " & _
                "Please see your System Administrator." & vbCrLf & vbCrLf & _
                "Error is:  " & Err.Description)
    End Sub

    ''' <summary>
    ''' Validates section B15. Beyond the usual sequence, it checks the Part B step therapy choice
    ''' when the Rx status is empty, applies coinsurance and copay limits to B15_1 and B15_2 for
    ''' most plan types, and enforces an MMP home infusion rule.
    ''' </summary>
    Private Sub ValidateB15(
            ByVal section As String,
            ByVal locvars As Collection,
            ByRef ErrorCollection As Collection,
            ByVal locstepup As String
            )
        On Error GoTo Err_Renamed
        On Error GoTo Err_Renamed

        Dim locAns As String
        Dim locAns1 As String
        Dim locAns4 As String
        Dim locStateCode As String
        Dim locAns2 As String
        Dim locAns29 As String
        Dim locAns31 As String
        Dim locAnsC51 As String
        Dim locAns16 As String
        Dim locAns17 As String
        Dim locCplan As String
        Dim locControlType As String
        Dim locnotes As String
        Dim locActualVal As String
        Dim locExpectedVal As String
        Dim locError As String
        Dim locSectiontype As String
        Dim locAns3 As String
        Dim locLimitAllPharmacy As DataRow
        Dim locLimitMailOrder As DataRow
        Dim locAns27 As String
        Dim locAns28 As String
        Dim locAnsS8 As String
        Dim locFieldNames As String
        Dim locBC As String
        Dim dr As DataRow
        Dim locPBPVBIDInd As String
        Dim getOtherB15_1_NameOfService As String
        Dim locMRX_B_STP_TPY_CHK As String
        Dim locStatus As String
        Dim locRX As Boolean = False

        dr = ScreensetRecordSets("PBP").zDataTable.rows(0)
        ' Unlike B13 and B14, the plan type here is used without Trim$ in the comparisons below.
        locCplan = dr("PBP_A_PLAN_TYPE") & ""
        locPBPVBIDInd = Trim$(dr("PBP_A_VBID_INDICATOR") & "")
        dr = Nothing
        Dim plansNotApplicableForVbidB15 As Boolean = True

        ' Plan types 07, 48 and 49 clear the flag, which skips the limit checks further down. All
        ' other plan types get them.
        If locCplan = "07" Or locCplan = "48" Or locCplan = "49" Then
            plansNotApplicableForVbidB15 = False
        End If

        dr = Nothing
        ' The STATUS_RX table is read only if the screenset holds it. locRX becomes True only when
        ' the table exists and its STATUS_RX value is empty, with DBNull counted as empty.
        If ScreensetRecordSets.Contains(GetTableName(Nothing, "STATUS_RX", Nothing)) Then
            dr = ScreensetRecordSets(GetTableName(Nothing, "STATUS_RX", Nothing)).zDataTable.rows(0)
            locStatus = dr("STATUS_RX") & ""

            If "" = locStatus Then
                locRX = True
            End If
        End If

        If locRX Then
            dr = Nothing
            If ScreensetRecordSets.Contains(GetTableName(Nothing, "MRX_B_STP_TPY_CHK", Nothing)) Then
                dr = ScreensetRecordSets(GetTableName(Nothing, "MRX_B_STP_TPY_CHK", Nothing)).zDataTable.rows(0)
                locMRX_B_STP_TPY_CHK = dr("MRX_B_STP_TPY_CHK") & ""

                ' An empty value or "010" is accepted; any other code, such as "110", adds an
                ' error on MRX_B_STP_TPY_CHK.
                If locMRX_B_STP_TPY_CHK <> "" And locMRX_B_STP_TPY_CHK <> "010" Then
                    Fill_Warn_Array(locvars, "MRX_B_STP_TPY_CHK", "Only 'Part B to Part B?' may be selected.", errormsgtype, ErrorCollection, Nothing)
                End If
            End If
        End If

        ' A non-empty step-up value skips this whole block: sufficiency, BD5, BC and VBID
        ' alignment. In B13, the same value skips only sufficiency.
        If If(locstepup, "") = "" Then
            locAns = ValidateBD("B15")
            If locAns <> "NO" Then                  'warning/data sufficiency
                Fill_Warn_Array(locvars, Nothing, locAns, warnmsgtype, ErrorCollection, Nothing)
            Else
                locAns = ValidateBD2("B15")
                If locAns <> "NO" Then                                'warning/data sufficiency
                    Fill_Warn_Array(locvars, Nothing, locAns, warnmsgtype, ErrorCollection, Nothing)
                End If
            End If

            If isMMP(locCplan) Then
                locAns = ValidateBD5("B15", locvars, ErrorCollection)
                If locAns <> "NO" Then
                End If
            End If

            ' A local message variable is declared here and passed to ValidateBC, and its text
            ' becomes the warning when the result is not "NO".
            Dim locBCErrorMessage As String = ""
            locBC = ValidateBC("B15", locBCErrorMessage)
            If locBC <> "NO" Then
                Fill_Warn_Array(locvars, Nothing, locBCErrorMessage, warnmsgtype, ErrorCollection, Nothing)
            End If

            If locPBPVBIDInd = "1" Then
                ValidateB19a_PartCBenefits_CostSharing("B15", locvars, ErrorCollection)
            End If
        End If

        ' Cost sharing for B15 runs for every plan, whether or not a step-up value was given.
        Dim clsB15 As New clsB15
        clsB15.ValidateCostSharing(locvars, ErrorCollection, section)

        ' For B15_1, the limit checks pass 20 as the coinsurance limit and a constant as the copay
        ' limit. For B15_2, they pass 20 and 50. Each call targets its subsection through ID().
        If plansNotApplicableForVbidB15 Then
            'Only edit for Non-VBID plan
            clsB15.ValidateLimitCoins(20, locvars, ErrorCollection, ID(c.B15_1))
            clsB15.ValidateLimitCopay(cMOOPCostLimit_B15_DrugsChemo_Amt_ManVol, locvars, ErrorCollection, ID(c.B15_1))


            clsB15.ValidateLimitCoins(20, locvars, ErrorCollection, ID(c.B15_2))
            clsB15.ValidateLimitCopay(50, locvars, ErrorCollection, ID(c.B15_2))
        End If

        If isMMP(locCplan) Then
            ' For MMP plans, answering "1" to both home infusion questions is an error, and it is
            ' reported on MRX_B_HI_MCAID_YN only.
            If Trim$(GetValidateValue("MRX_B_HI_MCAID_YN") & "") = "1" And _
                 Trim$(GetValidateValue("MRX_B_HI_YN") & "") = "1" Then
                Fill_Warn_Array(locvars, "MRX_B_HI_MCAID_YN", "Cannot select Yes for 'Does the plan " & _
                    "pay for Part D drug home infusion services and supplies as a Medicaid benefit?' " & _
                    "and 'Does the plan provide Part D home infusion drugs as part of a bundled " & _
                    "service as a mandatory supplemental benefit?' questions.", errormsgtype, _
                    ErrorCollection, Nothing)
            End If
        End If

        Exit Sub

Err_Renamed:
        MsgBox("An error occurred in PBPerrordll (General) ValidateB15.  " & _
                "Please see your System Administrator." & vbCrLf & vbCrLf & _
                "Error is:  " & Err.Description)
        ' Error number 5 (invalid procedure call or argument) resumes at the statement after the
        ' one that failed, so the remaining B15 checks still run. Any other error ends the sub
        ' after the message.
        If Err.Number = 5 Then
            Resume Next
        End If
    End Sub

End Module
