Imports VB = Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip

Partial Module basPBPShare

    ''' <summary>
    ''' Turns a bid's saved pick-list answers into a filing code for one authorization or referral
    ''' field. inFieldType picks the family ("AUTH" or "REF"). inCategoryListValue is the
    ''' ";"-separated list of saved answers. inFieldname names the target field, and inBenCov gives
    ''' the coverage part the benefit falls under. The result is "1", "2", a fixed code, the saved
    ''' list passed through, a six-character flag string, or Nothing when the field gets no answer.
    ''' Any other inFieldType also yields Nothing.
    ''' </summary>
    Function StandardBidPopulate_AuthRef(ByVal inFieldType As String, ByVal inCategoryListValue As String, ByVal inFieldname As String, ByVal inBenCov As String) As String
        ' Any runtime error in the body jumps to PROC_ERR, which shows a message box and returns
        ' Nothing. Callers therefore get Nothing both for failures and for fields that get no
        ' answer.
        On Error GoTo PROC_ERR

        Dim tPickListQuestionValue As String = Nothing
        Dim TempAnswer As String = Nothing
        Dim tInPackageAnswerAuth As String
        Dim tInPackageAnswerNoAuth As String = Nothing
        Dim tPickListQuestionValueRef As String = Nothing
        Dim TempAnswerRef As String = Nothing
        Dim tNoRefAnswerRef As String = Nothing
        Dim tInPackageAnswerRef As String = Nothing
        Dim TempListValue As String
        Dim TempArray As Array
        Dim tZeroArrayValue As Integer
        Dim tFieldArrayName As v

        tZeroArrayValue = 0
        ' Split always returns at least one element, so TempArray(0) can be read. For Nothing or
        ' an empty list it holds an empty string, which compares equal to Nothing in the checks
        ' below. A list that starts with ";" is therefore treated as empty too.
        TempArray = Split(inCategoryListValue, ";")
        ' The Select blocks below branch on this v member rather than on the text of the name.
        tFieldArrayName = eVar(inFieldname)
        ' Several paths leave the Select blocks without a Return. These include an inBenCov other
        ' than "1" or "2", an unexpected saved value, and an unmatched PBP_C_ referral name. They
        ' end at PROC_EXIT and return this value, so it is set to Nothing before any branching.
        StandardBidPopulate_AuthRef = Nothing

        If inFieldType = "AUTH" Then
            tInPackageAnswerAuth = "2"
            tInPackageAnswerNoAuth = "1"

            ' InStr matches "PBP_C_" anywhere in the name, not only as a prefix. Every path inside
            ' this block returns, so the standard fields below are reached only for names without
            ' that text.
            If InStr(inFieldname, "PBP_C_") > 0 Then
                ' Comparing a string with Nothing is true for both Nothing and "", so an empty
                ' saved list takes this branch.
                If inCategoryListValue = Nothing Then
                    ' With no saved answers, only the POS authorization flag gets a value ("2").
                    ' The other PBP_C_ authorization fields are left blank.
                    If inFieldname = "PBP_C_POS_AUTH_YN" Then
                        Return "2"
                    Else
                        Return Nothing
                    End If
                Else
                    ' With saved answers present, the POS fields get fixed codes. The exception is
                    ' MC_SUBCATS, which receives the whole saved list unchanged.
                    Select Case tFieldArrayName
                        Case v.PBP_C_POS_AUTH_YN : Return "1"
                        Case v.PBP_C_POS_AUTH_MC_SUBCATS
                            TempListValue = inCategoryListValue
                            Return TempListValue
                        Case v.PBP_C_POS_AUTH_NMC_SUBCATS : Return Nothing
                        Case v.PBP_C_POS_AUTH_BENS : Return "01"
                        ' An unrecognised PBP_C_ field name shows a message box and still returns
                        ' "1", so the caller gets a value either way.
                        Case Else : MsgBox("auth population error!") : Return tInPackageAnswerNoAuth
                    End Select
                End If
            End If

            ' Each of these categories appears twice. The _BONLY fields answer only when inBenCov
            ' is "2", and the plain fields only when inBenCov is "1". For a given inBenCov,
            ' exactly one of the pair gets a code and the other returns Nothing.
            Select Case tFieldArrayName
                Case v.PBP_B1A_AUTH_YN_BONLY
                    tPickListQuestionValue = "1a" 'sets which response we are interested in
                    ' An empty first element is treated as a saved answer of "0". Example:
                    ' inBenCov "2" with an empty list gives "2" for this field.
                    If TempArray(0) <> Nothing Then
                        TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                    Else
                        TempAnswer = "0"
                    End If
                    ' Mapping for the _BONLY fields: saved "1" returns "1", and saved "0" returns
                    ' "2". Any other saved value, or an inBenCov other than "1" or "2", falls
                    ' through and the function returns Nothing.
                    If inBenCov = "2" And TempAnswer = "1" Then        'benefit is only part D benefit and BID saved the answer
                        Return tInPackageAnswerNoAuth                  'benefit is "in package" for prior authorization
                    ElseIf inBenCov = "2" And TempAnswer = "0" Then    'benefit is only part D benefit and BID saved the answer
                        Return tInPackageAnswerAuth                    'benefit is "no auth needed" for prior authorization
                    ElseIf inBenCov = "1" Then
                        Return Nothing                                 'benefit is MC i.e. not requiring PCP prior authorization or referral - therefore no auth answer
                    End If
                Case v.PBP_B1B_AUTH_YN_BONLY
                    tPickListQuestionValue = "1b" 'sets which response we are interested in
                    If TempArray(0) <> Nothing Then
                        TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                    Else
                        TempAnswer = "0"
                    End If
                    If inBenCov = "2" And TempAnswer = "1" Then        'benefit is only part D benefit and BID saved the answer
                        Return tInPackageAnswerNoAuth                  'benefit is "in package" for prior authorization
                    ElseIf inBenCov = "2" And TempAnswer = "0" Then    'benefit is only part D benefit and BID saved the answer
                        Return tInPackageAnswerAuth                    'benefit is "no auth needed" for prior authorization
                    ElseIf inBenCov = "1" Then
                        Return Nothing                                 'benefit is MC i.e. not requiring PCP prior authorization or referral - therefore no auth answer
                    End If
                Case v.PBP_B2_AUTH_YN_BONLY
                    tPickListQuestionValue = "2"   'sets which response we are interested in
                    If TempArray(0) <> Nothing Then
                        TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                    Else
                        TempAnswer = "0"
                    End If
                    If inBenCov = "2" And TempAnswer = "1" Then        'benefit is only part D benefit and BID saved the answer
                        Return tInPackageAnswerNoAuth                  'benefit is "in package" for prior authorization
                    ElseIf inBenCov = "2" And TempAnswer = "0" Then    'benefit is only part D benefit and BID saved the answer
                        Return tInPackageAnswerAuth                    'benefit is "no auth needed" for prior authorization
                    ElseIf inBenCov = "1" Then
                        Return Nothing                                 'benefit is MC i.e. not requiring PCP prior authorization or referral - therefore no auth answer
                    End If
                Case v.PBP_B1A_AUTH_YN                               'key point to note with the two occurrences of bens 1a & 1b is that they overlay the regular part C 1A and 1B data
                    tPickListQuestionValue = "1a"   'sets which response we are interested in
                    If TempArray(0) <> Nothing Then
                        TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                    Else
                        TempAnswer = "0"
                    End If
                    ' Same mapping as the _BONLY fields, but gated on inBenCov "1": saved "1"
                    ' returns "1", and saved "0" returns "2". Anything else returns Nothing.
                    If inBenCov = "1" And TempAnswer = "1" Then        'if benefit is also available in Part C saved part C BID answer - yes
                        Return tInPackageAnswerNoAuth                  'benefit is "in package" for prior authorization - put into DPS this field
                    ElseIf inBenCov = "1" And TempAnswer = "0" Then    'if benefit is also available in Part C saved part C BID answer - no
                        Return tInPackageAnswerAuth                    '                                                              - put into DPS this field
                    ElseIf inBenCov = "2" Then
                        Return Nothing                                 'benefit is ONLY in Part D
                    End If
                Case v.PBP_B1B_AUTH_YN                               'key point to note with the two occurrences of bens 1a & 1b is that they overlay the regular part C 1A and 1B data
                    tPickListQuestionValue = "1b"   'sets which response we are interested in
                    If TempArray(0) <> Nothing Then
                        TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                    Else
                        TempAnswer = "0"
                    End If
                    If inBenCov = "1" And TempAnswer = "1" Then        'if benefit is also available in Part C saved part C BID answer - yes
                        Return tInPackageAnswerNoAuth                  'benefit is "in package" for prior authorization - put into DPS this field
                    ElseIf inBenCov = "1" And TempAnswer = "0" Then    'if benefit is also available in Part C saved part C BID answer - no
                        Return tInPackageAnswerAuth                    '                                                              - put into DPS this field
                    ElseIf inBenCov = "2" Then
                        Return Nothing                                 'benefit is ONLY in Part D
                    End If
                Case v.PBP_B2_AUTH_YN
                    tPickListQuestionValue = "2" 'sets which response we are interested in
                    If TempArray(0) <> Nothing Then
                        TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                    Else
                        TempAnswer = "0"
                    End If
                    If inBenCov = "1" And TempAnswer = "1" Then    'if benefit is also available in Part C saved part C BID answer - yes
                        Return tInPackageAnswerNoAuth              'benefit is "in package" for prior authorization - put into DPS this field
                    ElseIf inBenCov = "1" And TempAnswer = "0" Then    'if benefit is also available in Part C saved part C BID answer - no
                        Return tInPackageAnswerAuth                    '                                                              - put into DPS this field
                    ElseIf inBenCov = "2" Then
                        Return Nothing                                 'benefit is ONLY in Part D
                    End If
                Case Else
                    ' For the remaining categories an empty list still yields "0", and so code
                    ' "2", for every field name, including names not listed in the inner Select.
                    ' With a non-empty list, an unlisted name leaves TempAnswer as Nothing and the
                    ' result is Nothing. These fields do not look at inBenCov.
                    If TempArray(tZeroArrayValue) <> Nothing Then
                        Select Case tFieldArrayName
                            Case v.PBP_B3_AUTH_YN
                                ' Keys 3-1 to 3-4 are read in order, and the first answer that is
                                ' not "0" is kept. If every key answers "0", the answer for 3-4
                                ' stands. Example: 3-1 = "0" and 3-2 = "1" gives "1" without
                                ' reading 3-3 or 3-4.
                                tPickListQuestionValue = "3-1" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                                If TempAnswer = "0" Then
                                    tPickListQuestionValue = "3-2" 'sets which response we are interested in
                                    TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                                    If TempAnswer = "0" Then
                                        tPickListQuestionValue = "3-3" 'sets which response we are interested in
                                        TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                                        If TempAnswer = "0" Then
                                            tPickListQuestionValue = "3-4" 'sets which response we are interested in
                                            TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                                        End If
                                    End If
                                End If
                                ' tPickListQuestionValue still holds the last key tried above, so
                                ' this reads that same key again.
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B5_AUTH_YN
                                tPickListQuestionValue = "5" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B6_AUTH_YN
                                tPickListQuestionValue = "6" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)

                            Case v.PBP_B7B_AUTH_YN
                                tPickListQuestionValue = "7b" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B7C_AUTH_YN
                                tPickListQuestionValue = "7c" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B7D_AUTH_YN
                                tPickListQuestionValue = "7d" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B7E_AUTH_YN
                                tPickListQuestionValue = "7e" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B7F_AUTH_YN
                                tPickListQuestionValue = "7f" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B7G_AUTH_YN
                                tPickListQuestionValue = "7g" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B7H_AUTH_YN
                                tPickListQuestionValue = "7h" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B7I_AUTH_YN
                                tPickListQuestionValue = "7i" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B7J_AUTH_YN
                                tPickListQuestionValue = "7j" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B7K_AUTH_YN
                                tPickListQuestionValue = "7k" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B8A_AUTH_YN
                                tPickListQuestionValue = "8a" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B8B_AUTH_YN
                                ' Same cascade as category 3: 8b1, then 8b2, then 8b3, stopping at
                                ' the first answer that is not "0".
                                tPickListQuestionValue = "8b1" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                                If TempAnswer = "0" Then
                                    tPickListQuestionValue = "8b2" 'sets which response we are interested in
                                    TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                                    If TempAnswer = "0" Then
                                        tPickListQuestionValue = "8b3" 'sets which response we are interested in
                                        TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                                    End If
                                End If
                            Case v.PBP_B9A_AUTH_OHS_YN
                                tPickListQuestionValue = "9a1" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B9A_AUTH_OBS_YN
                                tPickListQuestionValue = "9a2" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B9B_AUTH_YN
                                tPickListQuestionValue = "9b" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B9C_AUTH_YN
                                tPickListQuestionValue = "9c" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B9D_AUTH_YN
                                tPickListQuestionValue = "9d" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B10A_AUTH_YN
                                tPickListQuestionValue = "10a" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B11A_AUTH_YN
                                tPickListQuestionValue = "11a" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B11B_AUTH_YN
                                tPickListQuestionValue = "11b" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B11C_AUTH_YN
                                tPickListQuestionValue = "11c" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B12_AUTH_YN
                                tPickListQuestionValue = "12"  'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B14A_AUTH_YN
                                tPickListQuestionValue = "14a" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B14D_AUTH_YN
                                tPickListQuestionValue = "14d" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B14E_AUTH_YN_GLAUC
                                ' Each 14e authorization field reads only its own key with no
                                ' cascade. On the referral side, one cascade covers all five keys.
                                tPickListQuestionValue = "14e1" 'sets which response we are interested in - note this is an insurance service so treatment as same as Part C
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B14E_AUTH_YN_DIAB
                                tPickListQuestionValue = "14e2" 'sets which response we are interested in - note this is an insurance service so treatment as same as Part C
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B14E_AUTH_YN_BAR
                                tPickListQuestionValue = "14e3" 'sets which response we are interested in - note this is an insurance service so treatment as same as Part C
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B14E_AUTH_YN_DRE
                                tPickListQuestionValue = "14e4" 'sets which response we are interested in - note this is an insurance service so treatment as same as Part C
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B14E_AUTH_YN_EKG
                                tPickListQuestionValue = "14e5" 'sets which response we are interested in - note this is an insurance service so treatment as same as Part C
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.MRX_B_AUTH_YN
                                tPickListQuestionValue = "15"  'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B16B_AUTH_YN
                                tPickListQuestionValue = "16b" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B17A_AUTH_YN
                                tPickListQuestionValue = "17a" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B17B_AUTH_YN
                                tPickListQuestionValue = "17b" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B18A_AUTH_YN
                                tPickListQuestionValue = "18a" 'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                            Case v.PBP_B20_AUTH_YN
                                tPickListQuestionValue = "20"  'sets which response we are interested in
                                TempAnswer = PickListValue(TempArray, tPickListQuestionValue)
                        End Select
                    Else
                        TempAnswer = "0"
                    End If
                    ' A "1" anywhere in the answer wins over a "0" because it is tested first. An
                    ' answer with neither digit, such as Nothing, gives Nothing.
                    If InStr(TempAnswer, "1") > 0 Then
                        Return tInPackageAnswerNoAuth
                    ElseIf InStr(TempAnswer, "0") > 0 Then
                        Return tInPackageAnswerAuth
                    Else
                        Return Nothing
                    End If
            End Select

        ElseIf inFieldType = "REF" Then
            ' The referral codes follow the same mapping as the authorization ones: saved "1"
            ' gives "1", and saved "0" gives "2".
            tNoRefAnswerRef = "2"
            tInPackageAnswerRef = "1"

            If InStr(inFieldname, "PBP_C_") > 0 Then
                ' Same empty-list rule as on the authorization side. Only the POS referral flag
                ' gets a value ("2"), and the other PBP_C_ referral fields stay blank.
                If inCategoryListValue = Nothing Then
                    If inFieldname = "PBP_C_POS_REFERRAL_YN" Then
                        Return tNoRefAnswerRef
                    Else
                        Return Nothing
                    End If
                Else
                    ' A field name that matches none of these cases leaves the block without a
                    ' Return, so the function gives Nothing.
                    Select Case tFieldArrayName
                        Case v.PBP_C_POS_REFERRAL_YN : Return "1"
                        Case v.PBP_C_POS_REFER_NMC_SUBCATS : Return Nothing   'not sure this is what must be done but maybe- put 2 am changing response to blank
                        Case 4738 : Return "01"
                        ' Like MC_SUBCATS on the authorization side, this case passes the saved
                        ' list through unchanged.
                        Case v.PBP_C_POS_REFER_MC_SUBCATS
                            TempListValue = Nothing
                            TempListValue = inCategoryListValue
                            Return TempListValue
                    End Select
                End If
            Else
                ' As on the authorization side, _BONLY referral fields answer only for inBenCov
                ' "2" and the plain ones only for inBenCov "1". An empty list counts as a saved
                ' "0".
                Select Case tFieldArrayName              'Standard PBP
                    Case v.PBP_B1A_REFER_YN_BONLY
                        tPickListQuestionValueRef = "1a" 'sets which response we are interested in
                        If TempArray(0) <> Nothing Then
                            TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                        Else
                            TempAnswerRef = "0"
                        End If
                        If inBenCov = "2" And TempAnswerRef = "1" Then        'benefit is only part D benefit and BID saved the answer
                            Return tInPackageAnswerRef                     'benefit is "in package" for referral
                        ElseIf inBenCov = "2" And TempAnswerRef = "0" Then    'benefit is only part D benefit and BID saved the answer
                            Return tNoRefAnswerRef                         'benefit is "no referral needed" for referral
                        ElseIf inBenCov = "1" Then
                            Return Nothing                                 'benefit is MC i.e. not requiring PCP referral or referral - therefore no ref answer
                        End If
                    Case v.PBP_B1B_REFER_YN_BONLY
                        tPickListQuestionValueRef = "1b" 'sets which response we are interested in
                        If TempArray(0) <> Nothing Then
                            TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                        Else
                            TempAnswerRef = "0"
                        End If
                        If inBenCov = "2" And TempAnswerRef = "1" Then        'benefit is only part D benefit and BID saved the answer
                            Return tInPackageAnswerRef                     'benefit is "in package" for referral
                        ElseIf inBenCov = "2" And TempAnswerRef = "0" Then    'benefit is only part D benefit and BID saved the answer
                            Return tNoRefAnswerRef                         'benefit is "no referral needed" for referral
                        ElseIf inBenCov = "1" Then
                            Return Nothing                                 'benefit is MC i.e. not requiring PCP referral or referral - therefore no ref answer
                        End If
                    Case v.PBP_B2_REFER_YN_BONLY
                        tPickListQuestionValueRef = "2" 'sets which response we are interested in
                        If TempArray(0) <> Nothing Then
                            TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                        Else
                            TempAnswerRef = "0"
                        End If
                        If inBenCov = "2" And TempAnswerRef = "1" Then        'benefit is only part D benefit and BID saved the answer
                            Return tInPackageAnswerRef                     'benefit is "in package" for referral
                        ElseIf inBenCov = "2" And TempAnswerRef = "0" Then    'benefit is only part D benefit and BID saved the answer
                            Return tNoRefAnswerRef                         'benefit is "no referral needed" for referral
                        ElseIf inBenCov = "1" Then
                            Return Nothing                                 'benefit is MC i.e. not requiring PCP referral or referral - therefore no ref answer
                        End If
                    Case v.PBP_B1A_REFER_YN
                        tPickListQuestionValueRef = "1a" 'sets which response we are interested in
                        If TempArray(0) <> Nothing Then
                            TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                        Else
                            TempAnswerRef = "0"
                        End If
                        If inBenCov = "1" And TempAnswerRef = "1" Then        'if benefit is also available in Part C saved part C BID answer - yes
                            Return tInPackageAnswerRef                     'benefit is "in package" for referral - put into DPS this field
                        ElseIf inBenCov = "1" And TempAnswerRef = "0" Then    'if benefit is also available in Part C saved part C BID answer - no
                            Return tNoRefAnswerRef                         '                                                              - put into DPS this field
                        ElseIf inBenCov = "2" Then
                            Return Nothing                                 'benefit is ONLY in Part D
                        End If
                    Case v.PBP_B1B_REFER_YN
                        tPickListQuestionValueRef = "1b" 'sets which response we are interested in
                        If TempArray(0) <> Nothing Then
                            TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                        Else
                            TempAnswerRef = "0"
                        End If
                        If inBenCov = "1" And TempAnswerRef = "1" Then        'if benefit is also available in Part C saved part C BID answer - yes
                            Return tInPackageAnswerRef                     'benefit is "in package" for referral - put into DPS this field
                        ElseIf inBenCov = "1" And TempAnswerRef = "0" Then    'if benefit is also available in Part C saved part C BID answer - no
                            Return tNoRefAnswerRef                         '                                                              - put into DPS this field
                        ElseIf inBenCov = "2" Then
                            Return Nothing                                 'benefit is ONLY in Part D
                        End If
                    Case v.PBP_B2_REFER_YN
                        tPickListQuestionValueRef = "2" 'sets which response we are interested in
                        If TempArray(0) <> Nothing Then
                            TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                        Else
                            TempAnswerRef = "0"
                        End If
                        If inBenCov = "1" And TempAnswerRef = "1" Then        'if benefit is also available in Part C saved part C BID answer - yes
                            Return tInPackageAnswerRef                     'benefit is "in package" for referral - put into DPS this field
                        ElseIf inBenCov = "1" And TempAnswerRef = "0" Then    'if benefit is also available in Part C saved part C BID answer - no
                            Return tNoRefAnswerRef                         '                                                              - put into DPS this field
                        ElseIf inBenCov = "2" Then
                            Return Nothing                                 'benefit is ONLY in Part D
                        End If
                    Case Else
                        ' With a non-empty list, an unlisted field name leaves TempAnswerRef as
                        ' Nothing and yields Nothing. With an empty list, every name except
                        ' PBP_B14E_REFER_EHC yields "2".
                        If TempArray(tZeroArrayValue) <> Nothing Then
                            Select Case tFieldArrayName
                                Case v.PBP_B3_REFER_YN
                                    ' Same cascade as on the authorization side: the first of 3-1
                                    ' to 3-4 whose answer is not "0" is kept.
                                    tPickListQuestionValueRef = "3-1" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                    If TempAnswerRef = "0" Then
                                        tPickListQuestionValueRef = "3-2" 'sets which response we are interested in
                                        TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                        If TempAnswerRef = "0" Then
                                            tPickListQuestionValueRef = "3-3" 'sets which response we are interested in
                                            TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                            If TempAnswerRef = "0" Then
                                                tPickListQuestionValueRef = "3-4" 'sets which response we are interested in
                                                TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                            End If
                                        End If
                                    End If
                                Case v.PBP_B5_REFER_YN
                                    tPickListQuestionValueRef = "5" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B6_REFER_YN
                                    tPickListQuestionValueRef = "6" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B7B_REFER_YN
                                    tPickListQuestionValueRef = "7b" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B7C_REFER_YN
                                    tPickListQuestionValueRef = "7c" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B7D_REFER_YN
                                    tPickListQuestionValueRef = "7d" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B7E_REFER_YN
                                    tPickListQuestionValueRef = "7e" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B7F_REFER_YN
                                    tPickListQuestionValueRef = "7f" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B7G_REFER_YN
                                    tPickListQuestionValueRef = "7g" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B7H_REFER_YN
                                    tPickListQuestionValueRef = "7h" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B7I_REFER_YN
                                    tPickListQuestionValueRef = "7i" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B7J_REFER_YN
                                    tPickListQuestionValueRef = "7j" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B7K_REFER_YN
                                    tPickListQuestionValueRef = "7k" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B8A_REFER_YN
                                    tPickListQuestionValueRef = "8a" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B8B_REFER_YN
                                    ' Same cascade as on the authorization side: 8b1, then 8b2,
                                    ' then 8b3.
                                    tPickListQuestionValueRef = "8b1" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                    If TempAnswerRef = "0" Then
                                        tPickListQuestionValueRef = "8b2" 'sets which response we are interested in
                                        TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                        If TempAnswerRef = "0" Then
                                            tPickListQuestionValueRef = "8b3" 'sets which response we are interested in
                                            TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                        End If
                                    End If
                                Case v.PBP_B9A_REFER_OHS_YN
                                    tPickListQuestionValueRef = "9a1" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B9A_REFER_OBS_YN
                                    tPickListQuestionValueRef = "9a2" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B9B_REFER_YN
                                    tPickListQuestionValueRef = "9b" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B9C_REFER_YN
                                    tPickListQuestionValueRef = "9c" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B9D_REFER_YN
                                    tPickListQuestionValueRef = "9d" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B12_REFER_YN
                                    tPickListQuestionValueRef = "12" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B14A_REFER_YN
                                    tPickListQuestionValueRef = "14a" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B14D_REFER_YN
                                    tPickListQuestionValueRef = "14d" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B14E_REFER_YN, v.PBP_B14E_REFER_EHC
                                    ' Both 14e referral fields share one cascade over 14e1 to
                                    ' 14e5, so a "1" on any of the five keys sets the referral
                                    ' code. Example: 14e1 to 14e3 answer "0" and 14e4 answers "1",
                                    ' which gives "1" without reading 14e5.
                                    tPickListQuestionValueRef = "14e1" 'sets which response we are interested in - note this is an insurance service so treatment as same as Part C
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                    If TempAnswerRef = "0" Then
                                        tPickListQuestionValueRef = "14e2"
                                        TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                        If TempAnswerRef = "0" Then
                                            tPickListQuestionValueRef = "14e3"
                                            TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                            If TempAnswerRef = "0" Then
                                                tPickListQuestionValueRef = "14e4"
                                                TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                                If TempAnswerRef = "0" Then
                                                    tPickListQuestionValueRef = "14e5"
                                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' The EHC field does not use the cascade result above. It
                                    ' returns a six-character flag string built from which 14e
                                    ' keys appear in the saved list text.
                                    If tFieldArrayName = v.PBP_B14E_REFER_EHC Then
                                        Dim TempDRAnswer As String
                                        ' Position 1 flags 14e5, positions 2 to 5 flag 14e1 to
                                        ' 14e4, and position 6 is always "0". Example: a list
                                        ' naming 14e2 and 14e5 gives "101000".
                                        TempDRAnswer = "000000"
                                        ' Contains is a plain substring test on the raw list text.
                                        ' A flag is set whenever the key text appears anywhere in
                                        ' the list, whatever else that entry holds.
                                        If inCategoryListValue.Contains("14e1") = True Then
                                            Mid(TempDRAnswer, 2, 1) = "1"
                                        End If
                                        If inCategoryListValue.Contains("14e2") = True Then
                                            Mid(TempDRAnswer, 3, 1) = "1"
                                        End If
                                        If inCategoryListValue.Contains("14e3") = True Then
                                            Mid(TempDRAnswer, 4, 1) = "1"
                                        End If
                                        If inCategoryListValue.Contains("14e4") = True Then
                                            Mid(TempDRAnswer, 5, 1) = "1"
                                        End If
                                        If inCategoryListValue.Contains("14e5") = True Then
                                            Mid(TempDRAnswer, 1, 1) = "1"
                                        End If
                                        ' No flag set gives Nothing rather than "000000", so the
                                        ' field is left blank instead of holding all zeros.
                                        If TempDRAnswer = "000000" Then TempDRAnswer = Nothing
                                        Return TempDRAnswer
                                    End If    'these are the only services that have an Ex Hlth Chk
                                Case v.PBP_B16B_REFER_YN
                                    tPickListQuestionValueRef = "16b" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B17A_REFER_YN
                                    tPickListQuestionValueRef = "17a" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B17B_REFER_YN
                                    tPickListQuestionValueRef = "17b" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                                Case v.PBP_B18A_REFER_YN
                                    tPickListQuestionValueRef = "18a" 'sets which response we are interested in
                                    TempAnswerRef = PickListValue(TempArray, tPickListQuestionValueRef)
                            End Select
                        Else
                            ' With an empty list the EHC field gets Nothing, while every other
                            ' referral field falls through to "2".
                            If tFieldArrayName = v.PBP_B14E_REFER_EHC Then Return Nothing
                            TempAnswerRef = "0"
                        End If
                        ' As on the authorization side, "1" is tested first, and an answer with
                        ' neither digit yields Nothing.
                        If InStr(TempAnswerRef, "1") > 0 Then
                            Return tInPackageAnswerRef
                        ElseIf InStr(TempAnswerRef, "0") > 0 Then
                            Return tNoRefAnswerRef
                        Else
                            Return Nothing
                        End If
                End Select
            End If
        End If

PROC_EXIT:
        Exit Function
' Reached only through On Error. It clears the result, shows the error text, and leaves through
' PROC_EXIT returning Nothing.
PROC_ERR:
        StandardBidPopulate_AuthRef = Nothing
        MsgBox("An error occurred in StandardBidPopulate_AuthRef.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error Is:    " & Err.Description)
        GoTo PROC_EXIT


    End Function

End Module
