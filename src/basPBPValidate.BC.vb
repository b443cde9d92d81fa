' Checks one benefit section of a plan at a time against two category lists. For each section,
' some benefits are flagged by an amount code of "2", and the check requires every flagged benefit
' to appear in those lists and no unflagged benefit to appear in them. ValidateBC does any work
' only for the plan types in its fixed list whose STATUS_C is "3". For the current qid it loads
' one text value from PBPC into TempBenesNetwork and joins every PBPC_OON row into
' TempBenesOutNetwork. The Select Case on the section name then compares that section's flags with
' both strings using case-insensitive substring searches. Each failed rule appends a sentence to
' one running message and sets a YES marker. When the marker is set, the message goes back through
' the ByRef parameter, STATUS_C is written as "2" through Transaction.SaveSQLToDBRaw, and "YES" is
' returned; otherwise "NO" is returned with the message cleared.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports ICSharpCode.SharpZipLib.Zip


Partial Module basPBPValidate

    ''' <summary>
    ''' Returns the string "YES" when at least one rule for sectionin failed and "NO" otherwise,
    ''' with the joined error text in BCErrorMessage. The cases handled are "B3", "B7", "B9", "B10",
    ''' "B13", "B14", "B15", "B16", "B17" and "B18". Any other section name, or a plan that fails
    ''' the opening type and status test, matches no case and comes back "NO" with BCErrorMessage
    ''' set to Nothing.
    ''' </summary>
    Public Function ValidateBC(ByVal sectionin As String, ByRef BCErrorMessage As String) As String
        ' Collects every failed-rule sentence in the order the checks run. It starts as Nothing,
        ' and VB treats Nothing as empty text in &=, so the first append needs no special case.
        Dim tempstring As String = Nothing
        ' Cleared before any work so the caller never keeps text from an earlier call, even when
        ' the gate below skips every check.
        BCErrorMessage = Nothing
        ' Although the name reads "NO", this holds "YES" once any rule in the chosen section has
        ' failed. It is the only value tested at the end to choose the return value and the
        ' database write.
        Dim NetworkFlagNo As String
        ' Stays False unless the opening plan-type and status test passes. Inside a section, a
        ' failed in-network check sets it back to False, which skips every later check in that
        ' section: the out-of-network checks and the reverse checks alike. In that case only one
        ' sentence is reported.
        Dim coveredbenerror As Boolean
        ' The ";" starting value matters only if the gate fails. When the gate passes, the
        ' variable is always overwritten by the PBPC read.
        Dim TempBenesNetwork As String = ";"
        ' The leading ";" stays in place and each PBPC_OON row is appended after it. This gives
        ' the first entry a delimiter in front of it for the ";7b;"-style searches in B7.
        Dim TempBenesOutNetwork As String = ";"

        Dim rs As DataSet = Nothing
        Dim rsC As DataSet = Nothing

        ' These seven flags are reused with a different meaning in each section. Each case assigns
        ' only the flags it tests, and each flag is True when its amount field is exactly "2"
        ' after trimming (B15 instead tests for "1"). Any flag a case does not assign keeps the
        ' Boolean default of False.
        Dim BENRC As Boolean
        Dim BENRF As Boolean
        Dim BENCR As Boolean
        Dim BENPR As Boolean
        Dim BENSE As Boolean
        Dim BENAC As Boolean
        Dim BENIC As Boolean

        ' Reset to the "no failures" state. Only the Case branches below can change it to "YES".
        NetworkFlagNo = "NO"
        ' The plan type is wrapped in ";" so only a whole code from the list matches. For example,
        ' "31" becomes ";31;" and is found, while "3" becomes ";3;" and is not. The status must
        ' also trim to exactly "3". Both sides are evaluated because the test uses And rather than
        ' AndAlso.
        If InStr(1, ";04;08;09;31;40;44;47;", ";" & Trim(GetValidateValue("PBP_A_PLAN_TYPE")) & ";") > 0 And Trim(GetValidateValue("STATUS_C") & "") = "3" Then
            coveredbenerror = True
            ' Reads the single category column for the record keyed by de_public.public_de_qid.
            ' The DataSet returned by OpenRecordset exposes its rows as the table named "BASE".
            rsC = Transaction.OpenRecordset("Select PBP_C_OON_NMC_BENDESC_CATS FROM PBPC WHERE QID = '" & de_public.public_de_qid & "'", PBPDataConn, Nothing)
            If rsC.Tables("BASE").Rows.Count > 0 Then
                ' Only the first row's first column is used. Concatenating Nothing turns the field
                ' into a String, so a database null becomes empty text.
                TempBenesNetwork = rsC.Tables("BASE").Rows(0)(0) & Nothing
            Else
                ' With no PBPC row the list is Nothing. InStr returns 0 on a Nothing source, so
                ' every "code missing" test below is True and every "code present" test is False.
                TempBenesNetwork = Nothing
            End If
            ' Released before rs is filled with the second query. The two reads share no state
            ' apart from the qid.
            rsC.Dispose()
            ' Unlike PBPC, the out-of-network table can return several rows for one qid, and all
            ' of them are gathered below.
            rs = Transaction.OpenRecordset("Select PBP_C_OON_OUT_NMC_BENDESC_CATS FROM PBPC_OON WHERE QID = '" & de_public.public_de_qid & "'", PBPDataConn, Nothing)
            With rs.Tables("BASE")
                If .Rows.Count > 0 Then
                    ' Each row's text is appended directly, with no separator added between rows.
                    ' For example, rows holding "7b;" and "16a;" produce ";7b;16a;". A code
                    ' matches only where the row text itself supplies its delimiters.
                    For kkk As Integer = 0 To .Rows.Count - 1
                        TempBenesOutNetwork += (rs.Tables("BASE").Rows(kkk)(0) & Nothing)
                    Next
                Else
                    ' No rows replaces the list with Nothing and drops the leading ";". Every
                    ' out-of-network "missing" test then fires for each flagged benefit, and no
                    ' "present" test fires.
                    TempBenesOutNetwork = Nothing
                End If
            End With
            ' Both result sets are released before any section check runs. From here on, the
            ' checks use only the two strings and GetValidateValue.
            rs.Dispose()
            ' Only the branch for the one section named by sectionin runs per call. A caller
            ' wanting every section checked must call once per section name.
            Select Case sectionin
                ' B3 maps four flags to the category codes "3-1" through "3-4". The codes are
                ' found by plain substring search, so they are not tied to ";" delimiters.
                Case "B3"
                    ' The B3 benefit checks run only when the section's yes/no field trims to "1".
                    ' Otherwise no flag is set and nothing is reported for B3.
                    If Trim(GetValidateValue("PBP_B3_BENDESC_YN") & "") = "1" Then
                        If Trim(GetValidateValue("PBP_B3_BENDESC_AMO_CRS") & "") = "2" Then
                            BENRC = True
                        Else
                            BENRC = False
                        End If
                        If Trim(GetValidateValue("PBP_B3_BENDESC_AMO_ICRS") & "") = "2" Then
                            BENRF = True
                        Else
                            BENRF = False
                        End If
                        If Trim(GetValidateValue("PBP_B3_BENDESC_AMO_PRS") & "") = "2" Then
                            BENCR = True
                        Else
                            BENCR = False
                        End If
                        If Trim(GetValidateValue("PBP_B3_BENDESC_AMO_SETPAD") & "") = "2" Then
                            BENPR = True
                        Else
                            BENPR = False
                        End If
                        ' The in-network list is consulted only when the network flag trims to
                        ' "3". For any other value, TempBenesNetwork is loaded but never read.
                        If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                            ' Fails when any flagged benefit lacks its code in the in-network
                            ' list. The last term has no parentheses but groups the same way as
                            ' the others, because = binds tighter than And, and And binds tighter
                            ' than Or.
                            If (BENRC And InStr(TempBenesNetwork, "3-1", vbTextCompare) = 0) Or (BENRF And InStr(TempBenesNetwork, "3-2", vbTextCompare) = 0) Or (BENCR And InStr(TempBenesNetwork, "3-3", vbTextCompare) = 0) Or BENPR And InStr(TempBenesNetwork, "3-4", vbTextCompare) = 0 Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Cardiac and Pulmonary Rehabilitation Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                                ' Turning coveredbenerror off here means the out-of-network and
                                ' reverse checks below are skipped. After this failure, B3 reports
                                ' only this one sentence.
                                coveredbenerror = False
                            End If
                        End If
                        ' Reached only when the gate passed and the in-network check above did not
                        ' fail. This includes every case where the network flag is not "3".
                        If coveredbenerror = True Then
                            ' A summary sentence is added when any flagged code is missing from
                            ' the out-of-network list. The tests below then add one sentence per
                            ' missing code, so one missing code produces two sentences.
                            If (BENRC And InStr(TempBenesOutNetwork, "3-1", vbTextCompare) = 0) Or (BENRF And InStr(TempBenesOutNetwork, "3-2", vbTextCompare) = 0) Or (BENCR And InStr(TempBenesOutNetwork, "3-3", vbTextCompare) = 0) Or BENPR And InStr(TempBenesOutNetwork, "3-4", vbTextCompare) = 0 Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Cardiac and Pulmonary Rehabilitation Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            ' BENRC with "3-1" missing from the out-of-network list. For example,
                            ' a list of ";3-2;3-3;" with BENRC True adds this sentence after the
                            ' summary above.
                            If (BENRC And InStr(TempBenesOutNetwork, "3-1", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for B3 Additional Cardiac Rehabilitation Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENRF And InStr(TempBenesOutNetwork, "3-2", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for B3 Additional Intensive Cardiac Rehabilitation Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENCR And InStr(TempBenesOutNetwork, "3-3", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for B3 Additional Pulmonary Rehabilitation Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENPR And InStr(TempBenesOutNetwork, "3-4", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for B3 Additional Supervised Exercise Therapy (SET) for Symptomatic Peripheral Artery Disease (PAD) Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If

                            ' The reverse rule: a code present in the out-of-network list whose
                            ' benefit is not flagged. For example, BENPR False with ";3-4;" in the
                            ' list fails here. This sentence has no trailing space, unlike the
                            ' ones above.
                            If (BENRC = False And InStr(TempBenesOutNetwork, "3-1", vbTextCompare) > 0) Or (BENRF = False And InStr(TempBenesOutNetwork, "3-2", vbTextCompare) > 0) Or (BENCR = False And InStr(TempBenesOutNetwork, "3-3", vbTextCompare) > 0) Or (BENPR = False And InStr(TempBenesOutNetwork, "3-4", vbTextCompare) > 0) Then
                                tempstring &= "Section C Out-of-Network benefits are offered for Cardiac and Pulmonary Rehabilitation Services, so Mandatory Supplemental Benefits must be offered in-network for B3."
                                NetworkFlagNo = "YES"
                            End If
                            ' The same reverse rule for the in-network list, again only for
                            ' network flag "3". It can run only when the forward in-network test
                            ' above passed.
                            If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                                If (BENRC = False And InStr(TempBenesNetwork, "3-1", vbTextCompare) > 0) Or (BENRF = False And InStr(TempBenesNetwork, "3-2", vbTextCompare) > 0) Or (BENCR = False And InStr(TempBenesNetwork, "3-3", vbTextCompare) > 0) Or (BENPR = False And InStr(TempBenesNetwork, "3-4", vbTextCompare) > 0) Then
                                    tempstring &= "Section C Out-of-Network benefits are offered for Cardiac and Pulmonary Rehabilitation Services, so Mandatory Supplemental Benefits must be offered in-network for B3."
                                    NetworkFlagNo = "YES"
                                End If
                            End If
                        End If
                    End If
                ' B7 runs when either of its two yes/no fields is "1". BENRC stands for the 7b
                ' code and BENRF for the 7f code.
                Case "B7"
                    If Trim(GetValidateValue("PBP_B7B_BENDESC_YN") & "") = "1" Or Trim(GetValidateValue("PBP_B7F_BENDESC_YN") & "") = "1" Then
                        ' BENRC is set when either of the two 7b amount fields is "2". Both fields
                        ' feed the same category code.
                        If Trim(GetValidateValue("PBP_B7B_BENDESC_AMO_RC") & "") = "2" Or Trim(GetValidateValue("PBP_B7B_BENDESC_AMO_OTHER") & "") = "2" Then
                            BENRC = True
                        Else
                            BENRC = False
                        End If
                        If Trim(GetValidateValue("PBP_B7F_BENDESC_AMO_RF") & "") = "2" Then
                            BENRF = True
                        Else
                            BENRF = False
                        End If
                        If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                            ' The B7 codes are matched together with their ";" delimiters. A bare
                            ' "7b" would also be found inside "17b", the code checked in B17. The
                            ' in-network list is wrapped in ";" so its first and last entries
                            ' match as well.
                            If (BENRC And InStr(";" & TempBenesNetwork & ";", ";7b;", vbTextCompare) = 0) Or (BENRF And InStr(";" & TempBenesNetwork & ";", ";7f;", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Health Care Prof Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                                coveredbenerror = False
                            End If
                        End If
                        If coveredbenerror = True Then
                            ' Unlike the in-network test, the out-of-network list is searched
                            ' unwrapped. Its leading ";" comes from the initial value, so a ";"
                            ' after an entry must come from the row text itself.
                            If (BENRC And InStr(TempBenesOutNetwork, ";7b;", vbTextCompare) = 0) Or (BENRF And InStr(TempBenesOutNetwork, ";7f;", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Health Care Prof Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            ' The per-code sentence for 7b is added in addition to the summary
                            ' above. A missing 7b yields two sentences, and missing both 7b and 7f
                            ' yields three.
                            If (BENRC And InStr(TempBenesOutNetwork, ";7b;", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for B7b Routine Care/Other when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENRF And InStr(TempBenesOutNetwork, ";7f;", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for B7f Routine Foot care when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If

                            ' The reverse rule for B7 uses the same ";"-bounded codes. A listed
                            ' ";7f;" with BENRF False fails here.
                            If (BENRC = False And InStr(TempBenesOutNetwork, ";7b;", vbTextCompare) > 0) Or (BENRF = False And InStr(TempBenesOutNetwork, ";7f;", vbTextCompare) > 0) Then
                                tempstring &= "Section C Out-of-Network benefits are offered for Health Care Prof Services, so Mandatory Supplemental Benefits must be offered in-network for B7."
                                NetworkFlagNo = "YES"
                            End If
                            If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                                ' The in-network list is wrapped in ";" exactly as in the forward
                                ' test above, so entries at either end of the text still count as
                                ' present.
                                If (BENRC = False And InStr(";" & TempBenesNetwork & ";", ";7b;", vbTextCompare) > 0) Or (BENRF = False And InStr(";" & TempBenesNetwork & ";", ";7f;", vbTextCompare) > 0) Then
                                    tempstring &= "Section C Out-of-Network benefits are offered for Health Care Prof Services, so Mandatory Supplemental Benefits must be offered in-network for B7."
                                    NetworkFlagNo = "YES"
                                End If
                            End If
                        End If
                    End If
                ' B9 tests a single benefit, flagged in BENRC, against the code "9d". Because
                ' vbTextCompare ignores case, "9D" in the data also matches.
                Case "B9"

                    If Trim(GetValidateValue("PBP_B9D_BENDESC_YN") & "") = "1" Then
                        If Trim(GetValidateValue("PBP_B9D_BENDESC_AMO") & "") = "2" Then
                            BENRC = True
                        Else
                            BENRC = False
                        End If
                        ' As in B3, this in-network test applies only when the network flag is
                        ' "3". A failure here stops the out-of-network checks for B9.
                        If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                            If (BENRC And InStr(TempBenesNetwork, "9d", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Outpatient Blood Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                                coveredbenerror = False
                            End If
                        End If
                        If coveredbenerror = True Then
                            ' B9 has only one code, so a single sentence covers it. There is no
                            ' separate summary sentence and per-code sentence here.
                            If (BENRC And InStr(TempBenesOutNetwork, "9d", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Outpatient Blood Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            ' The reverse rule for B9: "9d" listed out-of-network while the amount
                            ' field is not "2".
                            If (BENRC = False And InStr(TempBenesOutNetwork, "9d", vbTextCompare) > 0) Then
                                tempstring &= "Section C Out-of-Network benefits are offered for Outpatient Blood Services, so Mandatory Supplemental Benefits must be offered in-network for 9D."
                                NetworkFlagNo = "YES"
                            End If
                            If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                                If (BENRC = False And InStr(TempBenesNetwork, "9d", vbTextCompare) > 0) Then
                                    tempstring &= "Section C Out-of-Network benefits are offered for Outpatient Blood Services, so Mandatory Supplemental Benefits must be offered in-network for 9D."
                                    NetworkFlagNo = "YES"
                                End If
                            End If
                        End If
                    End If
                ' B10 tests one benefit, BENRC, against the code "10b".
                Case "B10"
                    If Trim(GetValidateValue("PBP_B10B_BENDESC_YN") & "") = "1" Then
                        ' Either of the two 10b amount fields being "2" is enough to flag the
                        ' benefit.
                        If Trim(GetValidateValue("PBP_B10B_BENDESC_AMO_AL") & "") = "2" Or Trim(GetValidateValue("PBP_B10B_BENDESC_AMO_PAL") & "") = "2" Then
                            BENRC = True
                        Else
                            BENRC = False
                        End If
                        If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                            If (BENRC And InStr(TempBenesNetwork, "10b", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Transportation Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                                coveredbenerror = False
                            End If
                        End If
                        If coveredbenerror = True Then
                            ' A single sentence when "10b" is missing from the out-of-network list
                            ' for a flagged benefit. Because the search is by substring, any entry
                            ' containing "10b" counts as present.
                            If (BENRC And InStr(TempBenesOutNetwork, "10b", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Transportation Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            ' The reverse rule for B10, checked against the out-of-network list
                            ' first and then the in-network list.
                            If (BENRC = False And InStr(TempBenesOutNetwork, "10b", vbTextCompare) > 0) Then
                                tempstring &= "Section C Out-of-Network benefits are offered for Transportation Services, so Mandatory Supplemental Benefits must be offered in-network for 10B."
                                NetworkFlagNo = "YES"
                            End If
                            If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                                If (BENRC = False And InStr(TempBenesNetwork, "10b", vbTextCompare) > 0) Then
                                    tempstring &= "Section C Out-of-Network benefits are offered for Transportation Services, so Mandatory Supplemental Benefits must be offered in-network for 10B."
                                    NetworkFlagNo = "YES"
                                End If
                            End If
                        End If
                    End If
                ' B13 uses all seven flags, mapped in order to the codes "13a" through "13g".
                Case "B13"

                    ' The gate passes when any of three fields is "1" or any of the four 13d–13g
                    ' service fields is non-empty. In VB, comparing a String with Nothing treats
                    ' Nothing as "", so <> Nothing here means "not empty after Trim". For example,
                    ' a service field of "  " trims to "" and does not open the gate.
                    If Trim(GetValidateValue("PBP_B13A_BENDESC_YN") & "") = "1" Or Trim(GetValidateValue("PBP_B13B_BENDESC_OTC") & "") = "1" Or Trim(GetValidateValue("PBP_B13C_BENDESC_SERVICE") & "") = "1" Or Trim(GetValidateValue("PBP_B13D_BENDESC_SERVICE") & "") <> Nothing Or Trim(GetValidateValue("PBP_B13E_BENDESC_SERVICE") & "") <> Nothing Or Trim(GetValidateValue("PBP_B13F_BENDESC_SERVICE") & "") <> Nothing Or Trim(GetValidateValue("PBP_B13G_BENDESC_SERVICE") & "") <> Nothing Then
                        ' Each flag below follows its own amount field independently. A plan can
                        ' flag any mix of the seven codes.
                        If Trim(GetValidateValue("PBP_B13A_BENDESC_AMO") & "") = "2" Then
                            BENRC = True
                        Else
                            BENRC = False
                        End If
                        If Trim(GetValidateValue("PBP_B13B_BENDESC_AMO") & "") = "2" Then
                            BENRF = True
                        Else
                            BENRF = False
                        End If
                        If Trim(GetValidateValue("PBP_B13C_BENDESC_AMO") & "") = "2" Then
                            BENCR = True
                        Else
                            BENCR = False
                        End If
                        If Trim(GetValidateValue("PBP_B13D_BENDESC_AMO") & "") = "2" Then
                            BENPR = True
                        Else
                            BENPR = False
                        End If
                        If Trim(GetValidateValue("PBP_B13E_BENDESC_AMO") & "") = "2" Then
                            BENSE = True
                        Else
                            BENSE = False
                        End If
                        If Trim(GetValidateValue("PBP_B13F_BENDESC_AMO") & "") = "2" Then
                            BENAC = True
                        Else
                            BENAC = False
                        End If
                        If Trim(GetValidateValue("PBP_B13G_BENDESC_AMO") & "") = "2" Then
                            BENIC = True
                        Else
                            BENIC = False
                        End If

                        ' One combined in-network test covers all seven codes. Its failure sets
                        ' coveredbenerror to False and suppresses the seven per-code sentences
                        ' below.
                        If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                            If (BENRC And InStr(TempBenesNetwork, "13a", vbTextCompare) = 0) Or (BENRF And InStr(TempBenesNetwork, "13b", vbTextCompare) = 0) Or (BENCR And InStr(TempBenesNetwork, "13c", vbTextCompare) = 0) Or (BENPR And InStr(TempBenesNetwork, "13d", vbTextCompare) = 0) Or (BENSE And InStr(TempBenesNetwork, "13e", vbTextCompare) = 0) Or (BENAC And InStr(TempBenesNetwork, "13f", vbTextCompare) = 0) Or (BENIC And InStr(TempBenesNetwork, "13g", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Other Supplemental Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                                coveredbenerror = False
                            End If
                        End If
                        If coveredbenerror = True Then
                            ' The summary sentence fires if any of the seven flagged codes is
                            ' missing from the out-of-network list. The per-code tests that follow
                            ' name each missing code separately.
                            If (BENRC And InStr(TempBenesOutNetwork, "13a", vbTextCompare) = 0) Or (BENRF And InStr(TempBenesOutNetwork, "13b", vbTextCompare) = 0) Or (BENCR And InStr(TempBenesOutNetwork, "13c", vbTextCompare) = 0) Or (BENPR And InStr(TempBenesOutNetwork, "13d", vbTextCompare) = 0) Or (BENSE And InStr(TempBenesOutNetwork, "13e", vbTextCompare) = 0) Or (BENAC And InStr(TempBenesOutNetwork, "13f", vbTextCompare) = 0) Or (BENIC And InStr(TempBenesOutNetwork, "13g", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Other Supplemental Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            ' Each per-code test is independent. For example, a list with only
                            ' ";13b;" and BENRC and BENRF both True adds the summary plus the 13a
                            ' sentence.
                            If (BENRC And InStr(TempBenesOutNetwork, "13a", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for 13a Acupuncture Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENRF And InStr(TempBenesOutNetwork, "13b", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for 13b OTC Items and Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENCR And InStr(TempBenesOutNetwork, "13c", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for 13c Meal Benefit Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENPR And InStr(TempBenesOutNetwork, "13d", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for 13D Other Supplemental Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENSE And InStr(TempBenesOutNetwork, "13e", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for 13E Other Supplemental Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENAC And InStr(TempBenesOutNetwork, "13f", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for 13F Other Supplemental Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENIC And InStr(TempBenesOutNetwork, "13g", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for 13g Dual Eligible SNPs with Highly Integrated Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            ' The reverse rule over all seven codes gives one combined sentence,
                            ' however many codes are listed without their flag.
                            If (BENRC = False And InStr(TempBenesOutNetwork, "13a", vbTextCompare) > 0) Or (BENRF = False And InStr(TempBenesOutNetwork, "13b", vbTextCompare) > 0) Or (BENCR = False And InStr(TempBenesOutNetwork, "13c", vbTextCompare) > 0) Or (BENPR = False And InStr(TempBenesOutNetwork, "13d", vbTextCompare) > 0) Or (BENSE = False And InStr(TempBenesOutNetwork, "13e", vbTextCompare) > 0) Or (BENAC = False And InStr(TempBenesOutNetwork, "13f", vbTextCompare) > 0) Or (BENIC = False And InStr(TempBenesOutNetwork, "13g", vbTextCompare) > 0) Then
                                tempstring &= "Section C Out-of-Network benefits are offered for Other Supplemental Services, so Mandatory Supplemental Benefits must be offered in-network for B13."
                                NetworkFlagNo = "YES"
                            End If
                            ' The in-network reverse rule uses the same seven pairs and the same
                            ' combined sentence, and applies only for network flag "3".
                            If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                                If (BENRC = False And InStr(TempBenesNetwork, "13a", vbTextCompare) > 0) Or (BENRF = False And InStr(TempBenesNetwork, "13b", vbTextCompare) > 0) Or (BENCR = False And InStr(TempBenesNetwork, "13c", vbTextCompare) > 0) Or (BENPR = False And InStr(TempBenesNetwork, "13d", vbTextCompare) > 0) Or (BENSE = False And InStr(TempBenesNetwork, "13e", vbTextCompare) > 0) Or (BENAC = False And InStr(TempBenesNetwork, "13f", vbTextCompare) > 0) Or (BENIC = False And InStr(TempBenesNetwork, "13g", vbTextCompare) > 0) Then
                                    tempstring &= "Section C Out-of-Network benefits are offered for Other Supplemental Services, so Mandatory Supplemental Benefits must be offered in-network for B13."
                                    NetworkFlagNo = "YES"
                                End If
                            End If
                        End If
                    End If
                ' B14 compares BENRC with "14b" and BENCR with "14c".
                Case "B14"

                    ' Either the 14b or the 14c yes/no field being "1" runs the checks. The flag
                    ' for the side that was not selected still follows its own amount fields.
                    If Trim(GetValidateValue("PBP_B14B_BENDESC_YN") & "") = "1" Or Trim(GetValidateValue("PBP_B14C_BENDESC_YN") & "") = "1" Then
                        If Trim(GetValidateValue("PBP_B14B_BENDESC_RPE_AMO") & "") = "2" Then
                            BENRC = True
                        Else
                            BENRC = False
                        End If
                        ' BENCR becomes True when any one of the listed 14c fields is "2". A
                        ' single match among them is enough to require "14c" in the lists.
                        If Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_HEC") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_NTB") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_SC") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_MHC") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_EDM") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_TM") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_RAT") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_BSD") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_CS") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_ISA") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_PRS") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_MNT") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_IMR") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_RP") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_WIG") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_WM") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_AMO_AT") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_THP_MSG") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_ADCS") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_HBPC") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_IHSS") & "") = "2" Or Trim(GetValidateValue("PBP_B14C_BENDESC_SCE") & "") = "2" Then
                            BENCR = True
                        Else
                            BENCR = False
                        End If
                        If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                            ' This is a forward in-network failure for either code. It reports the
                            ' combined Preventive Services sentence and ends B14's checks for this
                            ' call.
                            If (BENRC And InStr(TempBenesNetwork, "14b", vbTextCompare) = 0) Or (BENCR And InStr(TempBenesNetwork, "14c", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Preventive Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                                coveredbenerror = False
                            End If
                        End If
                        If coveredbenerror = True Then
                            If (BENRC And InStr(TempBenesOutNetwork, "14b", vbTextCompare) = 0) Or (BENCR And InStr(TempBenesOutNetwork, "14c", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Preventive Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            ' A per-code sentence for 14b follows the combined one above, and 14c
                            ' gets its own sentence below.
                            If (BENRC And InStr(TempBenesOutNetwork, "14b", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for 14b Annual Physical Exam when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENCR And InStr(TempBenesOutNetwork, "14c", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for 14c Eligible Supplemental Benefits when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            ' The reverse rule for both B14 codes gives one combined sentence,
                            ' whichever code caused it.
                            If (BENRC = False And InStr(TempBenesOutNetwork, "14b", vbTextCompare) > 0) Or (BENCR = False And InStr(TempBenesOutNetwork, "14c", vbTextCompare) > 0) Then
                                tempstring &= "Section C Out-of-Network benefits are offered for Preventive Services, so Mandatory Supplemental Benefits must be offered in-network for B14."
                                NetworkFlagNo = "YES"
                            End If
                            If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                                If (BENRC = False And InStr(TempBenesNetwork, "14b", vbTextCompare) > 0) Or (BENCR = False And InStr(TempBenesNetwork, "14c", vbTextCompare) > 0) Then
                                    tempstring &= "Section C Out-of-Network benefits are offered for Preventive Services, so Mandatory Supplemental Benefits must be offered in-network for B14."
                                    NetworkFlagNo = "YES"
                                End If
                            End If
                        End If
                    End If
                ' B15 has no yes/no gate of its own. Its flag comes from MRX_B_HI_YN being "1",
                ' not "2", so once the opening gate passes, its checks always run.
                Case "B15"
                    ' OON benefit for home infusion
                    If Trim(GetValidateValue("MRX_B_HI_YN") & "") = "1" Then
                        BENRC = True
                    Else
                        BENRC = False
                    End If
                    ' The in-network forward test searches for a bare "15", so any entry
                    ' containing those characters counts as present. The later B15 tests use the
                    ' ";15;" form instead.
                    If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                        If (BENRC And InStr(TempBenesNetwork, "15", vbTextCompare) = 0) Then
                            tempstring &= "Section C Out-of-Network benefit must be offered for Part D home infusion drugs when Mandatory Supplemental Benefits are offered in-network. "
                            NetworkFlagNo = "YES"
                            coveredbenerror = False
                        End If
                    End If
                    If coveredbenerror = True Then
                        ' Wrapping adds a ";" at each end even though the list already starts with
                        ' one. For example, ";15" becomes ";;15;", which contains ";15;", so a
                        ' last entry with no trailing ";" still matches.
                        If (BENRC And InStr(";" & TempBenesOutNetwork & ";", ";15;", vbTextCompare) = 0) Then
                            tempstring &= "Section C Out-of-Network benefit must be offered for B15 Home Infusion Drugs when Mandatory Supplemental Benefits are offered in-network. "
                            NetworkFlagNo = "YES"
                        End If
                        ' The reverse rule for B15: ";15;" listed out-of-network while MRX_B_HI_YN
                        ' is not "1".
                        If (BENRC = False And InStr(";" & TempBenesOutNetwork & ";", ";15;", vbTextCompare) > 0) Then
                            tempstring &= "Section C Out-of-Network benefits are offered for Part D home infusion drugs, so Mandatory Supplemental Benefits must be offered in-network for B15."
                            NetworkFlagNo = "YES"
                        End If
                        If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                            ' The in-network reverse test wraps the list the same way, so an entry
                            ' at either end of the in-network text is found.
                            If (BENRC = False And InStr(";" & TempBenesNetwork & ";", ";15;", vbTextCompare) > 0) Then
                                tempstring &= "Section C Out-of-Network benefits are offered for Part D home infusion drugs, so Mandatory Supplemental Benefits must be offered in-network for B15."
                                NetworkFlagNo = "YES"
                            End If
                        End If
                    End If
                ' B16 compares BENRC with "16a" and BENRF with "16b".
                Case "B16"

                    If Trim(GetValidateValue("PBP_B16A_BENDESC_YN") & "") = "1" Or Trim(GetValidateValue("PBP_B16B_BENDESC_YN") & "") = "1" Then
                        ' Any of the four 16a amount fields being "2" flags "16a".
                        If Trim(GetValidateValue("PBP_B16A_BENDESC_AMO_OE") & "") = "2" Or Trim(GetValidateValue("PBP_B16A_BENDESC_AMO_PC") & "") = "2" Or Trim(GetValidateValue("PBP_B16A_BENDESC_AMO_FT") & "") = "2" Or Trim(GetValidateValue("PBP_B16A_BENDESC_AMO_DX") & "") = "2" Then
                            BENRC = True
                        Else
                            BENRC = False
                        End If
                        ' Any of the seven 16b amount fields being "2" flags "16b".
                        If Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_ES") & "") = "2" Or Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_DS") & "") = "2" Or Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_RS") & "") = "2" Or Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_END") & "") = "2" Or Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_PERI") & "") = "2" Or Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_EXT") & "") = "2" Or Trim(GetValidateValue("PBP_B16B_BENDESC_AMO_POO") & "") = "2" Then
                            BENRF = True
                        Else
                            BENRF = False
                        End If
                        If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                            ' A combined in-network test for both dental codes. A failure for
                            ' either code reports the Dental Services sentence and skips the rest
                            ' of B16.
                            If (BENRC And InStr(TempBenesNetwork, "16a", vbTextCompare) = 0) Or (BENRF And InStr(TempBenesNetwork, "16b", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Dental Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                                coveredbenerror = False
                            End If
                        End If
                        If coveredbenerror = True Then
                            If (BENRC And InStr(TempBenesOutNetwork, "16a", vbTextCompare) = 0) Or (BENRF And InStr(TempBenesOutNetwork, "16b", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Dental Services when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENRC And InStr(TempBenesOutNetwork, "16a", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for B16a Preventive Dental when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENRF And InStr(TempBenesOutNetwork, "16b", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for B16b Comprehensive Dental when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            ' B16 gives the out-of-network reverse rule one sentence per code
                            ' rather than a combined one, so listing both unflagged codes adds two
                            ' sentences.
                            If (BENRC = False And InStr(TempBenesOutNetwork, "16a", vbTextCompare) > 0) Then
                                tempstring &= "Section C Out-of-Network benefits are offered for Preventive Dental Services, so Mandatory Supplemental Benefits must be offered in-network for B16A."
                                NetworkFlagNo = "YES"
                            End If
                            If (BENRF = False And InStr(TempBenesOutNetwork, "16b", vbTextCompare) > 0) Then
                                tempstring &= "Section C Out-of-Network benefits are offered for Comprehensive Dental Services, so Mandatory Supplemental Benefits must be offered in-network for B16B."
                                NetworkFlagNo = "YES"
                            End If
                            If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                                ' The in-network reverse rule, by contrast, stays combined into a
                                ' single B16 sentence.
                                If (BENRC = False And InStr(TempBenesNetwork, "16a", vbTextCompare) > 0) Or (BENRF = False And InStr(TempBenesNetwork, "16b", vbTextCompare) > 0) Then
                                    tempstring &= "Section C Out-of-Network benefits are offered for Dental Services, so Mandatory Supplemental Benefits must be offered in-network for B16."
                                    NetworkFlagNo = "YES"
                                End If
                            End If
                        End If
                    End If
                ' B17 compares BENRC with "17a" and BENRF with "17b".
                Case "B17"

                    If Trim(GetValidateValue("PBP_B17A_BENDESC_YN") & "") = "1" Or Trim(GetValidateValue("PBP_B17B_BENDESC_YN") & "") = "1" Then
                        ' Either of the two 17a amount fields being "2" flags "17a".
                        If Trim(GetValidateValue("PBP_B17A_BENDESC_AMO_REX") & "") = "2" Or Trim(GetValidateValue("PBP_B17A_BENDESC_AMO_OTHER") & "") = "2" Then
                            BENRC = True
                        Else
                            BENRC = False
                        End If
                        ' Any of the five 17b amount fields being "2" flags "17b".
                        If Trim(GetValidateValue("PBP_B17B_BENDESC_AMO_CL") & "") = "2" Or Trim(GetValidateValue("PBP_B17B_BENDESC_AMO_EGS") & "") = "2" Or Trim(GetValidateValue("PBP_B17B_BENDESC_AMO_EGI") & "") = "2" Or Trim(GetValidateValue("PBP_B17B_BENDESC_AMO_EGF") & "") = "2" Or Trim(GetValidateValue("PBP_B17B_BENDESC_AMO_UPG") & "") = "2" Then
                            BENRF = True
                        Else
                            BENRF = False
                        End If

                        If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                            ' Both codes are searched as bare substrings of the in-network text.
                            If (BENRC And InStr(TempBenesNetwork, "17a", vbTextCompare) = 0) Or (BENRF And InStr(TempBenesNetwork, "17b", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Eye Exams/Eyewear when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                                coveredbenerror = False
                            End If
                        End If
                        If coveredbenerror = True Then
                            If (BENRC And InStr(TempBenesOutNetwork, "17a", vbTextCompare) = 0) Or (BENRF And InStr(TempBenesOutNetwork, "17b", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Eye Exams/Eyewear when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENRC And InStr(TempBenesOutNetwork, "17a", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for B17a Eye Exams when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENRF And InStr(TempBenesOutNetwork, "17b", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for B17b Eyewear when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            ' As in B16, each B17 code gets its own reverse sentence for the
                            ' out-of-network list.
                            If (BENRC = False And InStr(TempBenesOutNetwork, "17a", vbTextCompare) > 0) Then
                                tempstring &= "Section C Out-of-Network benefits are offered for Eye Exams, so Mandatory Supplemental Benefits must be offered in-network for B17A."
                                NetworkFlagNo = "YES"
                            End If
                            If (BENRF = False And InStr(TempBenesOutNetwork, "17b", vbTextCompare) > 0) Then
                                tempstring &= "Section C Out-of-Network benefits are offered for Eye Eyewear, so Mandatory Supplemental Benefits must be offered in-network for B17B."
                                NetworkFlagNo = "YES"
                            End If
                            If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                                ' The in-network reverse rule for B17 is a single combined
                                ' sentence, checked only for network flag "3".
                                If (BENRC = False And InStr(TempBenesNetwork, "17a", vbTextCompare) > 0) Or (BENRF = False And InStr(TempBenesNetwork, "17b", vbTextCompare) > 0) Then
                                    tempstring &= "Section C Out-of-Network benefits are offered for Eye Exams/Eyewear, so Mandatory Supplemental Benefits must be offered in-network for B17."
                                    NetworkFlagNo = "YES"
                                End If
                            End If

                        End If
                    End If
                ' B18 compares BENRC with "18a" and BENRF with "18b".
                Case "B18"

                    If Trim(GetValidateValue("PBP_B18A_BENDESC_YN") & "") = "1" Or Trim(GetValidateValue("PBP_B18B_BENDESC_YN") & "") = "1" Then
                        ' Either of the two 18a amount fields being "2" flags "18a".
                        If Trim(GetValidateValue("PBP_B18A_BENDESC_AMO_RHT") & "") = "2" Or Trim(GetValidateValue("PBP_B18A_BENDESC_AMO_FHA") & "") = "2" Then
                            BENRC = True
                        Else
                            BENRC = False
                        End If
                        ' Any of the four 18b amount fields being "2" flags "18b".
                        If Trim(GetValidateValue("PBP_B18B_BENDESC_AMO_AT") & "") = "2" Or Trim(GetValidateValue("PBP_B18B_BENDESC_AMO_IE") & "") = "2" Or Trim(GetValidateValue("PBP_B18B_BENDESC_AMO_OE") & "") = "2" Or Trim(GetValidateValue("PBP_B18B_BENDESC_AMO_OTE") & "") = "2" Then
                            BENRF = True
                        Else
                            BENRF = False
                        End If
                        If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                            ' A failure here reports the combined Hearing Exams/Aids sentence and,
                            ' by clearing coveredbenerror, ends B18's checks.
                            If (BENRC And InStr(TempBenesNetwork, "18a", vbTextCompare) = 0) Or (BENRF And InStr(TempBenesNetwork, "18b", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Hearing Exams/Aids when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                                coveredbenerror = False
                            End If
                        End If
                        If coveredbenerror = True Then
                            If (BENRC And InStr(TempBenesOutNetwork, "18a", vbTextCompare) = 0) Or (BENRF And InStr(TempBenesOutNetwork, "18b", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for Hearing Exams/Aids when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENRC And InStr(TempBenesOutNetwork, "18a", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for B18a Hearing Exams when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            If (BENRF And InStr(TempBenesOutNetwork, "18b", vbTextCompare) = 0) Then
                                tempstring &= "Section C Out-of-Network benefit must be offered for B18b Hearing Aids when Mandatory Supplemental Benefits are offered in-network. "
                                NetworkFlagNo = "YES"
                            End If
                            ' Separate reverse sentences for 18a and 18b on the out-of-network
                            ' list. Both can be added in one call.
                            If (BENRC = False And InStr(TempBenesOutNetwork, "18a", vbTextCompare) > 0) Then
                                tempstring &= "Section C Out-of-Network benefits are offered for Hearing Exams, so Mandatory Supplemental Benefits must be offered in-network for B18A."
                                NetworkFlagNo = "YES"
                            End If
                            If (BENRF = False And InStr(TempBenesOutNetwork, "18b", vbTextCompare) > 0) Then
                                tempstring &= "Section C Out-of-Network benefits are offered for Hearing Aids, so Mandatory Supplemental Benefits must be offered in-network for B18B."
                                NetworkFlagNo = "YES"
                            End If
                            If Trim(GetValidateValue("PBP_A_NETWORK_FLAG")) = "3" Then
                                ' The combined in-network reverse rule for B18, reached only after
                                ' the forward in-network test passed.
                                If (BENRC = False And InStr(TempBenesNetwork, "18a", vbTextCompare) > 0) Or (BENRF = False And InStr(TempBenesNetwork, "18b", vbTextCompare) > 0) Then
                                    tempstring &= "Section C Out-of-Network benefits are offered for  Hearing Exams/Aids, so Mandatory Supplemental Benefits must be offered in-network for B18."
                                    NetworkFlagNo = "YES"
                                End If
                            End If
                        End If
                    End If
            End Select
        End If
        ' This is the only place the outcome is decided. Any single sentence added above has
        ' already set the marker to "YES".
        If NetworkFlagNo = "YES" Then
            ' The caller receives every sentence joined in check order, with no separator beyond
            ' any trailing space a sentence carries.
            BCErrorMessage = tempstring
            'put in BC error into status_C status
            Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", " qid = '" & de_public.public_de_squishid & "'  and PBP_A_FFS_BID_C_YN & '' <> '1' ", "STATUS_C", "2")
            ' "YES" is returned only after the status write call has been made.
            Return "YES"
        Else
            ' Cleared again so that a "NO" result always comes with Nothing, whatever tempstring
            ' holds.
            BCErrorMessage = Nothing
            Return "NO"
        End If
    End Function
End Module
