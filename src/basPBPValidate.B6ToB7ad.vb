Imports Softrams.AccessHelper
Imports System.ComponentModel
Imports PBP2022.clsErrorCollection
Partial Module basPBPValidate

    '***********************************************
    '   SUB ...... ValidateB6
    '   DESCRIPTION .. Ensures PBP data related to
    '           Category Section
    '
    '   PARAMETER .. section (Section number of the Screen set (B6 ) )
    '                locvars (Reference to Screenset variables collection)
    '           ErrorCollection - Collection of Error info found in this sub
    '
    '***********************************************
    Private Sub ValidateB6(ByVal section As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection, ByVal locstepup As String)
        On Error GoTo LocalError
        Dim locfld, loctmp, loctmp1 As String, ErrMessage As String

        Dim loccoinsyn, loccopayyn As Boolean
        Dim objB6 As clsB06
        Dim rowPBP As DataRow
        Dim locplantype, locvbidYN As String

        ' This reads the first PBP row only. If the table is empty, the error jumps to LocalError
        ' and none of the checks below run.
        rowPBP = ScreensetRecordSets("PBP").zdatatable.rows(0)
        ' Appending "" turns a null column into an empty string, so the comparisons below never
        ' see DBNull.
        locplantype = rowPBP("PBP_A_PLAN_TYPE") & ""
        locvbidYN = Trim(rowPBP("PBP_A_VBID_INDICATOR") & "")
        rowPBP = Nothing

        loccoinsyn = True
        ' For these plan types, loccoinsyn turns off the cost-share limit checks further down.
        ' Cost sharing itself is still validated.
        If (locplantype = "18") Or (locplantype = "07") Or (locplantype = "19") _
         Or (locplantype = "48") Or (locplantype = "49") Then
            loccoinsyn = False
        End If

        ' The benefit-offered checks run only for general validation. Step-up runs skip them.
        If (locstepup & "" = "") Then
            'Check to see if particular Benefit is offered. If not, No questions in table have to be filled in
            ErrMessage = ValidateBD("B6")

            ' "NO" is the value returned when no problem is found. Anything else is the message
            ' text.
            If ErrMessage <> "NO" Then
                Call Fill_Warn_Array(locvars, Nothing, ErrMessage, warnmsgtype, ErrorCollection)
            Else
                ErrMessage = ValidateBD2("B6")
                If ErrMessage <> "NO" Then
                    Call Fill_Warn_Array(locvars, Nothing, ErrMessage, warnmsgtype, ErrorCollection)
                Else
                    'Not necessary to validate anything ELSE.
                End If
            End If
        End If

        If (locplantype = "48") Or (locplantype = "49") Then
            ErrMessage = ValidateBD5("B6", locvars, ErrorCollection) 'Int/Pre
            If ErrMessage <> "NO" Then
            Else
                'Not necessary to validate anything ELSE.
            End If
        End If

        If (locvbidYN = "1") Then
            ValidateB19a_PartCBenefits_CostSharing("B6", locvars, ErrorCollection)  'Check for Part C Gap Coverage
        End If

        objB6 = New clsB06(False)
        objB6.ValidateCostSharing(locvars, ErrorCollection, section)
        If loccoinsyn Then
            ' These defaults apply unless GetMoopType changes them. If neither flag ends up set,
            ' no limit checks run at all.
            Dim isMOOP0 As Boolean = False, is20k35 As Boolean = True
            Call GetMoopType(isMOOP0, is20k35)
            If isMOOP0 Then '*** $0 MOOP ***
                If Trim(GetValidateValue("PBP_B6_COINS_YN")) = "1" Then
                    ' Under $0 MOOP the limit passed for coinsurance and copay is 0. Otherwise 20
                    ' and 35 are used.
                    objB6.ValidateLimitCoins(0, locvars, ErrorCollection)
                End If
                If Trim(GetValidateValue("PBP_B6_COPAY_YN")) = "1" Then
                    objB6.ValidateLimitCopay(0, locvars, ErrorCollection)
                End If
            Else
                If is20k35 Then '*** $20000/$35000 MOOP ***
                    If Trim(GetValidateValue("PBP_B6_COINS_YN")) = "1" Then
                        objB6.ValidateLimitCoins(20, locvars, ErrorCollection)
                    End If
                    If Trim(GetValidateValue("PBP_B6_COPAY_YN")) = "1" Then
                        objB6.ValidateLimitCopay(35, locvars, ErrorCollection)
                    End If
                End If
            End If
        End If


        ' MMP plans get a second cost-sharing pass on a separate clsB06 built with True, after the
        ' first pass above.
        If basPBPShare.isMMP(locplantype) = True Then
            objB6 = New clsB06(True)
            objB6.ValidateCostSharing(locvars, ErrorCollection, section)

            ' Both questions must be answered before they are compared. The error is raised only
            ' when both are "1".
            If Trim(GetValidateValue("PBP_B6_MM_LIMIT_YN") & "") <> "" And Trim(GetValidateValue("PBP_B6_MM_MAXPLAN_YN") & "") <> "" Then
                If Trim(GetValidateValue("PBP_B6_MM_LIMIT_YN") & "") = "1" And Trim(GetValidateValue("PBP_B6_MM_MAXPLAN_YN") & "") = "1" Then
                    Call Fill_Warn_Array(locvars, "PBP_B6_MM_LIMIT_YN", "'Is there a limit on the services provided?' and 'Is there a service-specific Maximum Plan Benefit Coverage Amount?' are both Yes.  Either a service limit or maximum plan benefit can be offered, not both.", errormsgtype, ErrorCollection)
                End If
            End If

            ' A blank name is allowed. Only a name of 1 or 2 characters is reported.
            If Trim(GetValidateValue("PBP_B6_MM_ADDL_SERVICE_OTHER1") & "") <> "" Then
                If Len(GetValidateValue("PBP_B6_MM_ADDL_SERVICE_OTHER1")) <= 2 Then
                    Call Fill_Warn_Array(locvars, "PBP_B6_MM_ADDL_SERVICE_OTHER1", "The Other 1 name of service must be more than 2 characters.", errormsgtype, ErrorCollection)
                End If
            End If
            If Trim(GetValidateValue("PBP_B6_MM_ADDL_SERVICE_OTHER2") & "") <> "" Then
                If Len(GetValidateValue("PBP_B6_MM_ADDL_SERVICE_OTHER2")) <= 2 Then
                    Call Fill_Warn_Array(locvars, "PBP_B6_MM_ADDL_SERVICE_OTHER2", "The Other 2 name of service must be more than 2 characters.", errormsgtype, ErrorCollection)
                End If
            End If
        End If
        ' Exit Sub keeps the normal path from reaching the error handler.
        Exit Sub

LocalError:
        ' Any runtime error stops the remaining checks. Messages already added to ErrorCollection
        ' stay there.
        Share.MsgBox("An error occurred in PBPerrordll (General) ValidateB6.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
    End Sub

    '***********************************************
    '   SUB ...... ValidateB7
    '   DESCRIPTION .. Ensures PBP data related to
    '           Category Section
    '
    '   PARAMETER .. locstepup (Step Up type - STEP7B or STEP7F , if NULL then general Validation )
    '                section (Section number of the Screen set (B7 or D ) )
    '                locvars (Reference to Screenset variables collection)
    '           ErrorCollection - Collection of Error info found in this sub
    '
    '***********************************************
    Private Sub ValidateB7(ByVal locstepup As String, ByVal section As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection)
        On Error GoTo LocalError

        ' Outside D, both halves run. In D, only the half that matches the step-up type runs, and
        ' any other step-up value validates nothing.
        If section <> "D" Then
            If (section = "B-7") Then
                ' The cleanups run only when section is exactly "B-7", and they run before the
                ' validations below read the data.
                CleanupB7jB14c7fromC()
                CleanupB7jB14c7fromCGroups()
                CleanupB7jfromD()               'Cleanup B-7j benefit from D Benefits section if the screens were already completed in D section 
            End If
            Call ValidateB7ad(locstepup, section, locvars, ErrorCollection)
            Call ValidateB7ei(locstepup, section, locvars, ErrorCollection)
        Else
            If (section = "D") And (locstepup = "STEP7B") Then
                Call ValidateB7ad(locstepup, section, locvars, ErrorCollection)
            ElseIf (section = "D") And (locstepup = "STEP7F") Then
                Call ValidateB7ei(locstepup, section, locvars, ErrorCollection)
            End If
        End If

        Exit Sub

LocalError:
        Share.MsgBox("An error occurred in PBPerrordll (General) ValidateB7.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
    End Sub

    '***********************************************
    '   SUB ...... ValidateB7ad
    '   DESCRIPTION .. Ensures PBP data related to
    '           Category Section
    '
    '   PARAMETER .. section (Section number of the Screen set (B7 or D) )
    '                locvars (Reference to Screenset variables collection)
    '           ErrorCollection - Collection of Error info found in this sub
    '
    '***********************************************
    Private Sub ValidateB7ad(ByVal locstepup As String, ByVal section As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection)
        On Error GoTo LocalError
        Dim locfld, loctmp As String, ErrMessage As String
        Dim loccoinsyn As Boolean
        Dim loccategory As String
        Dim objB7 As clsB07
        Dim rowPBP As DataRow
        Dim locplantype, locvbidYN As String
        rowPBP = ScreensetRecordSets("PBP").zdatatable.rows(0)
        locplantype = rowPBP("PBP_A_PLAN_TYPE") & ""
        locvbidYN = Trim(rowPBP("PBP_A_VBID_INDICATOR") & "")
        rowPBP = Nothing
        loccoinsyn = True
        If (locplantype = "18") Or (locplantype = "07") Or (locplantype = "19") _
         Or (locplantype = "48") Or (locplantype = "49") Then
            loccoinsyn = False
        End If

        If (locstepup & "" = "") Then
            'Check to see if particular Benefit is offered. If not, No questions in table have to be filled in
            ErrMessage = ValidateBD(c.B7.ToString)

            If ErrMessage <> "NO" Then
                Call Fill_Warn_Array(locvars, Nothing, ErrMessage, warnmsgtype, ErrorCollection)
            Else
                ErrMessage = ValidateBD2(c.B7.ToString)
                If ErrMessage <> "NO" Then
                    Call Fill_Warn_Array(locvars, Nothing, ErrMessage, warnmsgtype, ErrorCollection)
                Else
                    'Not necessary to validate anything ELSE.
                End If
            End If

            'New BC4 check
            If InStr(";04;31;44;47;", ";" & locplantype & ";") > 0 Then
                ErrMessage = ValidateBC4(c.B7.ToString, locvars, ErrorCollection)
                If ErrMessage <> "NO" Then
                Else
                    'Not necessary to validate anything ELSE.
                End If
            End If

            Dim locmsg As String = ""
            ' ValidateBC puts its message in locmsg, so locmsg is reported, not the return value.
            ErrMessage = ValidateBC(c.B7.ToString, locmsg)
            If ErrMessage <> "NO" Then
                Call Fill_Warn_Array(locvars, Nothing, locmsg, warnmsgtype, ErrorCollection)
            Else
                'Not necessary to validate anything ELSE.
            End If

            If locvbidYN = "1" Then
                ' VBID checks run only in general validation, when there is no step-up.
                ValidateVBID(c.B7.ToString) 'Only validate VBID on the Included In Package screen
                ValidateB19a_PartCBenefits_CostSharing(c.B7.ToString, locvars, ErrorCollection) 'Check for Part C Gap Coverage only on Included In Package pages
            End If
        End If

        If basPBPShare.isMMP(locplantype) = True Then
            'Check to see if particular Benefit is offered. If not, No questions in table have to be filled in
            ErrMessage = ValidateBD5(c.B7.ToString, locvars, ErrorCollection) 'MMP/All
            If ErrMessage <> "NO" Then
            Else
                'Not necessary to validate anything ELSE.
            End If
        End If

        ' B7a cost sharing and its copay limit of 35 are checked only outside D.
        If section <> "D" Then
            'Validate Cost Sharing
            Dim objB7ci As New clsB07(c.B7a, False)
            objB7ci.ValidateCostSharing(locvars, ErrorCollection, section)
            'Validate Cost Share Limits
            If loccoinsyn Then
                objB7ci.ValidateLimitCopay(35, locvars, ErrorCollection)
            End If
        End If

        ' Step-up rules in D: the benefit description must be Yes, and each benefit type field
        ' must be blank or "3".
        If (section = "D") And (locstepup <> "") Then
            If Trim(GetValidateValue("PBP_B7B_BENDESC_YN")) <> "1" Then
                Call Fill_Warn_Array(locvars, "PBP_B7B_BENDESC_YN", "Must equal Yes.  An Optional Step-Up benefit must be defined if optional benefit category is selected on Opt Sup Benefits Screen 2.", errormsgtype, ErrorCollection)
            End If
            If Trim(GetValidateValue("PBP_B7B_BENDESC_AMO_RC")) <> "" And Trim(GetValidateValue("PBP_B7B_BENDESC_AMO_RC")) <> "3" Then
                Call Fill_Warn_Array(locvars, "PBP_B7B_BENDESC_AMO_RC", errstepup, errormsgtype, ErrorCollection)
            End If
            If Trim(GetValidateValue("PBP_B7B_BENDESC_AMO_OTHER")) <> "" And Trim(GetValidateValue("PBP_B7B_BENDESC_AMO_OTHER")) <> "3" Then
                Call Fill_Warn_Array(locvars, "PBP_B7B_BENDESC_AMO_OTHER", errstepup, errormsgtype, ErrorCollection)
            End If

            ' The second character of the field is tested: "01" gives "1" and is flagged, "10"
            ' gives "0" and is not. Appending "0" makes a blank or one-character value test as
            ' "0", so it is never flagged. Within each group only the first offending field gets
            ' an error.
            If InStr(Mid(Trim(GetValidateValue("PBP_B7B_COINS_EHC")) & "", 2, 1) & "0", "1") > 0 Then
                Call Fill_Warn_Array(locvars, "PBP_B7B_COINS_EHC", MCStepUpCoinsError, errormsgtype, ErrorCollection)
            Else
                If Trim(GetValidateValue("PBP_B7B_COINS_PCT_MC_MIN") & "") <> "" Then
                    Call Fill_Warn_Array(locvars, "PBP_B7B_COINS_PCT_MC_MIN", MCStepUpCoinsError, errormsgtype, ErrorCollection)
                Else
                    If Trim(GetValidateValue("PBP_B7B_COINS_PCT_MC_MAX") & "") <> "" Then
                        Call Fill_Warn_Array(locvars, "PBP_B7B_COINS_PCT_MC_MAX", MCStepUpCoinsError, errormsgtype, ErrorCollection)
                    End If
                End If
            End If

            If InStr(Mid(Trim(GetValidateValue("PBP_B7B_COPAY_EHC")) & "", 2, 1) & "0", "1") > 0 Then
                Call Fill_Warn_Array(locvars, "PBP_B7B_COPAY_EHC", MCStepUpCopayError, errormsgtype, ErrorCollection)
            Else
                If Trim(GetValidateValue("PBP_B7B_COPAY_MC_AMT_MIN") & "") <> "" Then
                    Call Fill_Warn_Array(locvars, "PBP_B7B_COPAY_MC_AMT_MIN", MCStepUpCopayError, errormsgtype, ErrorCollection)
                Else
                    If Trim(GetValidateValue("PBP_B7B_COPAY_MC_AMT_MAX") & "") <> "" Then
                        Call Fill_Warn_Array(locvars, "PBP_B7B_COPAY_MC_AMT_MAX", MCStepUpCopayError, errormsgtype, ErrorCollection)
                    End If
                End If
            End If
        End If

        'Validate Cost Sharing
        Dim objB7cii As New clsB07(c.B7b, False)
        ' B7b is validated in both D and the general section. Its copay limit of 20 also takes the
        ' category ID.
        objB7cii.ValidateCostSharing(locvars, ErrorCollection, section)
        'Validate Cost Share Limits
        If loccoinsyn Then
            objB7cii.ValidateLimitCopay(20, locvars, ErrorCollection, basCategoryLookup.ID(c.B7b))
        End If

        ' The MMP extra benefit name and the B7c and B7d checks apply only outside D.
        If section <> "D" Then
            '* MMP Extra Benefits
            If basPBPShare.isMMP(locplantype) = True Then
                If Trim(GetValidateValue("PBP_B7C_MM_ADDL_SERVICE_OTHER1") & "") <> "" Then
                    If Len(GetValidateValue("PBP_B7C_MM_ADDL_SERVICE_OTHER1")) <= 2 Then
                        Call Fill_Warn_Array(locvars, "PBP_B7C_MM_ADDL_SERVICE_OTHER1", "The Non-Medicare-covered Occupational Therapy name of service must be more than 2 characters.", errormsgtype, ErrorCollection)
                    End If
                End If
            End If

            'Validate Cost Sharing
            Dim objB7civ As New clsB07(c.B7c, False)
            objB7civ.ValidateCostSharing(locvars, ErrorCollection, section)
            'Validate Cost Share Limits
            If loccoinsyn Then
                objB7civ.ValidateLimitCopay(40, locvars, ErrorCollection)
            End If

            'Validate Cost Sharing
            Dim objB7cv As New clsB07(c.B7d, False)
            objB7cv.ValidateCostSharing(locvars, ErrorCollection, section)
            'Validate Cost Share Limits
            If loccoinsyn Then
                ' The copay limit for B7d is 50 and, like B7a and B7b, is skipped for the plan
                ' types that set loccoinsyn to False.
                objB7cv.ValidateLimitCopay(50, locvars, ErrorCollection)
            End If
        End If
        Exit Sub

LocalError:
        Share.MsgBox("An error occurred in PBPerrordll (General) ValidateB7ad.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)

    End Sub

End Module
