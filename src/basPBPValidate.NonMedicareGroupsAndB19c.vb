' Checks benefit entries and reports each problem by calling Fill_Warn_Array with a field name, a
' message, errormsgtype and the caller's ErrorCollection. ValidateNonMedicareCombinedGroups reads
' three semicolon-delimited category lists for combined benefit groups. It warns when a group
' holds a single category and when a category appears in two groups. ValidateB19c loads the PBPB19
' row for the current QID and compares each second-set amount with its first-set counterpart. When
' the notes field is blank, it also asks for a note where copay and coinsurance are both entered
' or where a minimum and maximum differ.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic

Partial Module basPBPValidate
	

    ''' <summary>
    ''' Reads all three group lists itself through GetValidateValue; locvars and ErrorCollection are
    ''' only passed on to Fill_Warn_Array. Each overlap is reported on the field of the
    ''' lower-numbered group.
    ''' </summary>
    Public Sub ValidateNonMedicareCombinedGroups(ByVal locqid As String, ByVal locvars As Collection, ByRef ErrorCollection As Collection)
        Dim Combo1Cat As Object
        Dim Combo2Cat As Object
        Dim Combo3Cat As Object

        Dim Combo1Cats() As String
        Dim Combo2Cats() As String
        Dim Combo3Cats() As String

        Dim catval As String
        Dim Checkcat As Boolean

        ' Values are trimmed here. Later they are compared with Nothing, which VB string
        ' comparison treats as equal to an empty string, so a blank list skips its whole block.
        Combo1Cat = Trim(GetValidateValue("PBP_D_COMBO_NMC_CATS_1"))
        Combo2Cat = Trim(GetValidateValue("PBP_D_COMBO_NMC_CATS_2"))
        Combo3Cat = Trim(GetValidateValue("PBP_D_COMBO_NMC_CATS_3"))

        ' Split keeps empty pieces. For example, "a;b;" becomes {"a","b",""} with UBound 2, and
        ' "a" becomes {"a"} with UBound 0.
        Combo1Cats = Split(Combo1Cat, ";")
        Combo2Cats = Split(Combo2Cat, ";")
        Combo3Cats = Split(Combo3Cat, ";")

        Dim messtext As String = Nothing
        Dim SubCats As Dictionary(Of String, String)
        Dim i As Integer
        Dim ErrorFound As Boolean = False

        ' SubCats maps a category code to its description text. It is loaded with group 1's key
        ' but is looked up with codes from every group. The Dictionary indexer throws
        ' KeyNotFoundException for a code it does not hold.
        SubCats = Load_Services_SubCat("PBP_D_COMBO_NMC_CATS_1", True)

        Dim tempstring_error As String = Nothing

        If Not Trim(Combo1Cat) = Nothing Then
            ' UBound of 1 means two pieces. For "a;" that is {"a",""}, one real category, so the
            ' warning fires. A single category written without a trailing semicolon gives UBound 0
            ' and no warning.
            If UBound(Combo1Cats) = 1 Then
                Fill_Warn_Array(locvars, "PBP_D_COMBO_NMC_CATS_1", "At least 2 categories must be selected for a combined benefit group 1.", errormsgtype, ErrorCollection, Nothing)
            End If
            ' The loop stops one short of UBound, so the last split piece is never visited. In a
            ' list ending with a semicolon, that piece is the empty text after it.
            For i = 0 To UBound(Combo1Cats) - 1
                catval = Combo1Cats(i)

                If Combo2Cat <> Nothing Then
                    tempstring_error = " category cannot exist in Group 1 and Group 2.  It can only be selected in one group. "
                    Checkcat = False
                    ' Wrapping both texts in semicolons makes InStr match whole entries only, so
                    ' ";1;" is not found in ";11;12;". InStr returns 0 when the text is absent, so
                    ' a result below 1 means the category is not in group 2.
                    If Not (InStr(";" & Combo2Cat & ";", ";" & catval & ";") < 1) Then Checkcat = True
                    If Checkcat Then
                        ' The message begins with the description text after its first colon,
                        ' trimmed, and ends with "B" plus the upper-cased code. For a description
                        ' "x1: Extra Care" and code "x1", this gives "Extra Care category cannot
                        ' exist in Group 1 and Group 2.  It can only be selected in one group.
                        ' BX1". With no colon, InStr gives 0, so Mid keeps the whole description.
                        tempstring_error = Trim(Mid(Trim(SubCats(catval)), InStr(Trim(SubCats(catval)), ":") + 1, Len(Trim(SubCats(catval))) - InStr(Trim(SubCats(catval)), ":")) & tempstring_error & "B" & UCase(catval))
                        Fill_Warn_Array(locvars, "PBP_D_COMBO_NMC_CATS_1", tempstring_error, errormsgtype, ErrorCollection, Nothing)
                        tempstring_error = " category cannot exist in Group 1 and Group 2.  It can only be selected in one group. "

                    End If
                End If

                If Combo3Cat <> Nothing Then
                    tempstring_error = " category cannot exist in Group 1 and Group 3.  It can only be selected in one group. "
                    Checkcat = False
                    If Not (InStr(";" & Combo3Cat & ";", ";" & catval & ";") < 1) Then Checkcat = True
                    If Checkcat Then
                        tempstring_error = Trim(Mid(Trim(SubCats(catval)), InStr(Trim(SubCats(catval)), ":") + 1, Len(Trim(SubCats(catval))) - InStr(Trim(SubCats(catval)), ":")) & tempstring_error & "B" & UCase(catval))
                        ' A category shared by groups 1 and 3 is reported on the group 1 field,
                        ' not on the group 3 field.
                        Fill_Warn_Array(locvars, "PBP_D_COMBO_NMC_CATS_1", tempstring_error, errormsgtype, ErrorCollection, Nothing)
                        tempstring_error = " category cannot exist in Group 1 and Group 3.  It can only be selected in one group. "

                    End If
                End If
            Next
        End If
        If Not Trim(Combo2Cat) = Nothing Then
            If UBound(Combo2Cats) = 1 Then
                Fill_Warn_Array(locvars, "PBP_D_COMBO_NMC_CATS_2", "At least 2 categories must be selected for a combined benefit group 2.", errormsgtype, ErrorCollection, Nothing)
            End If
            ' Group 2 is checked only against group 3, because overlaps with group 1 were already
            ' reported from group 1's loop.
            For i = 0 To UBound(Combo2Cats) - 1
                catval = Combo2Cats(i)

                ' This test is always met inside this block; the search below looks in group 3.
                ' When group 3 is blank, the searched text is ";;", which contains no non-empty
                ' entry.
                If Combo2Cat <> Nothing Then
                    tempstring_error = " category cannot exist in Group 2 and Group 3.  It can only be selected in one group. "
                    Checkcat = False
                    If Not (InStr(";" & Combo3Cat & ";", ";" & catval & ";") < 1) Then Checkcat = True
                    If Checkcat Then
                        tempstring_error = Trim(Mid(Trim(SubCats(catval)), InStr(Trim(SubCats(catval)), ":") + 1, Len(Trim(SubCats(catval))) - InStr(Trim(SubCats(catval)), ":")) & tempstring_error & "B" & UCase(catval))
                        Fill_Warn_Array(locvars, "PBP_D_COMBO_NMC_CATS_2", tempstring_error, errormsgtype, ErrorCollection, Nothing)
                        tempstring_error = " category cannot exist in Group 2 and Group 3.  It can only be selected in one group. "

                    End If
                End If

            Next
        End If
        ' Group 3 gets only the count check, because its overlaps are found from the loops for
        ' groups 1 and 2.
        If Not Trim(Combo3Cat) = Nothing Then
            If UBound(Combo3Cats) = 1 Then
                Fill_Warn_Array(locvars, "PBP_D_COMBO_NMC_CATS_3", "At least 2 categories must be selected for a combined benefit group 3.", errormsgtype, ErrorCollection, Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the values straight from the database rather than from locvars. The QID comes from
    ''' PublicDeclares.de_public.public_de_qid, so that value must be set before the call.
    ''' </summary>
    Public Sub ValidateB19c(ByRef locvars As Collection, ByRef ErrorCollection As Collection)
        ' s is never assigned and stays 0, so only the first returned row is examined.
        Dim s As Integer
        Dim vbd_hospice_notes As String = ""

        Dim coins_pct_minov As String = ""
        Dim coins_pct_maxov As String = ""
        Dim copay_amt_minov As String = ""
        Dim copay_amt_maxov As String = ""
        Dim coins_pct_resp_min As String = ""
        Dim coins_pct_resp_max As String = ""
        Dim resp_care_max As String = ""
        Dim pres_drug_max As String = ""

        Dim coins_pct2_minov As String = ""
        Dim coins_pct2_maxov As String = ""
        Dim copay_amt2_minov As String = ""
        Dim copay_amt2_maxov As String = ""
        Dim coins_pct_resp2_min As String = ""
        Dim coins_pct_resp2_max As String = ""
        Dim resp_care2_max As String = ""
        Dim pres_drug2_max As String = ""

        Dim tempstring_error As String = ""

        ' Doubling single quotes stops a quote inside the QID from ending the SQL string literal
        ' early.
        Dim sqlstring As String = "Select PBP_B19C_PRES_DRUG_MAX,PBP_B19C_RESP_CARE_MAX,PBP_B19C_PRES_DRUG2_MAX,PBP_B19C_RESP_CARE2_MAX,PBP_B19C_VBD_HOSPICE_NOTES,PBP_B19C_COINS_PCT_MINOV,PBP_B19C_COINS_PCT_MAXOV,PBP_B19C_COPAY_AMT_MINOV,PBP_B19C_COPAY_AMT_MAXOV,PBP_B19C_COINS_PCT_RESP_MIN,PBP_B19C_COINS_PCT_RESP_MAX,PBP_B19C_COINS_PCT2_MINOV,PBP_B19C_COINS_PCT2_MAXOV,PBP_B19C_COPAY_AMT2_MINOV,PBP_B19C_COPAY_AMT2_MAXOV,PBP_B19C_COINS_PCT_RESP2_MIN,PBP_B19C_COINS_PCT_RESP2_MAX FROM PBPB19 WHERE  PBPB19.QID = '" & Replace(PublicDeclares.de_public.public_de_qid, "'", "''") & "'  "

        Using Detailds As DataSet = Transaction.OpenRecordset(sqlstring, PBPDataConn, Nothing)
            ' When no row exists for the QID, nothing is checked and no warning is raised.
            If Detailds.Tables("BASE").Rows.Count > 0 Then
                With Detailds.Tables("BASE")
                    ' Concatenating with vbNullString turns a DBNull column into an empty string
                    ' under VB's & operator. The IsNullOrEmpty tests below therefore treat missing
                    ' database values as blank.
                    vbd_hospice_notes = .Rows(s)("PBP_B19C_VBD_HOSPICE_NOTES") & vbNullString
                    coins_pct_minov = .Rows(s)("PBP_B19C_COINS_PCT_MINOV") & vbNullString
                    coins_pct_maxov = .Rows(s)("PBP_B19C_COINS_PCT_MAXOV") & vbNullString
                    pres_drug_max = .Rows(s)("PBP_B19C_PRES_DRUG_MAX") & vbNullString
                    copay_amt_minov = .Rows(s)("PBP_B19C_COPAY_AMT_MINOV") & vbNullString
                    copay_amt_maxov = .Rows(s)("PBP_B19C_COPAY_AMT_MAXOV") & vbNullString
                    coins_pct_resp_min = .Rows(s)("PBP_B19C_COINS_PCT_RESP_MIN") & vbNullString
                    coins_pct_resp_max = .Rows(s)("PBP_B19C_COINS_PCT_RESP_MAX") & vbNullString
                    resp_care_max = .Rows(s)("PBP_B19C_RESP_CARE_MAX") & vbNullString

                    coins_pct2_minov = .Rows(s)("PBP_B19C_COINS_PCT2_MINOV") & vbNullString
                    coins_pct2_maxov = .Rows(s)("PBP_B19C_COINS_PCT2_MAXOV") & vbNullString
                    pres_drug2_max = .Rows(s)("PBP_B19C_PRES_DRUG2_MAX") & vbNullString
                    copay_amt2_minov = .Rows(s)("PBP_B19C_COPAY_AMT2_MINOV") & vbNullString
                    copay_amt2_maxov = .Rows(s)("PBP_B19C_COPAY_AMT2_MAXOV") & vbNullString
                    coins_pct_resp2_min = .Rows(s)("PBP_B19C_COINS_PCT_RESP2_MIN") & vbNullString
                    coins_pct_resp2_max = .Rows(s)("PBP_B19C_COINS_PCT_RESP2_MAX") & vbNullString
                    resp_care2_max = .Rows(s)("PBP_B19C_RESP_CARE2_MAX") & vbNullString


                    ' Only a filled second-set value is compared. Val reads the leading number and
                    ' gives 0 for blank text, so an empty first-set value counts as 0. For
                    ' example, "10" against "20" gives 10 < 20, which raises the warning.
                    If Not String.IsNullOrEmpty(coins_pct2_minov) Then
                        If Val(coins_pct2_minov) < Val(coins_pct_minov) Then
                            Fill_Warn_Array(locvars, "PBP_B19C_COINS_PCT2_MINOV", "The In-Network coinsurance must be less than or equal to the Out-of-Network coinsurance (prescription drugs and biologicals).", errormsgtype, ErrorCollection, Nothing)
                        End If
                    End If
                    If Not String.IsNullOrEmpty(coins_pct2_maxov) Then
                        If Val(coins_pct2_maxov) < Val(coins_pct_maxov) Then
                            Fill_Warn_Array(locvars, "PBP_B19C_COINS_PCT2_MAXOV", "The In-Network coinsurance must be less than or equal to the Out-of-Network coinsurance (prescription drugs and biologicals).", errormsgtype, ErrorCollection, Nothing)
                        End If
                    End If
                    ' The same rule applies to each pair that follows: the second-set value must
                    ' not be below its first-set counterpart, and each warning is attached to the
                    ' second-set field.
                    If Not String.IsNullOrEmpty(pres_drug2_max) Then
                        If Val(pres_drug2_max) < Val(pres_drug_max) Then
                            Fill_Warn_Array(locvars, "PBP_B19C_PRES_DRUG2_MAX", "The In-Network coinsurance maximum per drug amount must be less than or equal to the Out-of-Network coinsurance maximum per drug amount (prescription drugs and biologicals).", errormsgtype, ErrorCollection, Nothing)
                        End If
                    End If
                    If Not String.IsNullOrEmpty(copay_amt2_minov) Then
                        If Val(copay_amt2_minov) < Val(copay_amt_minov) Then
                            Fill_Warn_Array(locvars, "PBP_B19C_COPAY_AMT2_MINOV", "The In-Network copay must be less than or equal to the Out-of-Network copay (prescription drugs and biologicals).", errormsgtype, ErrorCollection, Nothing)
                        End If
                    End If
                    If Not String.IsNullOrEmpty(copay_amt2_maxov) Then
                        If Val(copay_amt2_maxov) < Val(copay_amt_maxov) Then
                            Fill_Warn_Array(locvars, "PBP_B19C_COPAY_AMT2_MAXOV", "The In-Network copay must be less than or equal to the Out-of-Network copay (prescription drugs and biologicals).", errormsgtype, ErrorCollection, Nothing)
                        End If
                    End If
                    If Not String.IsNullOrEmpty(coins_pct_resp2_min) Then
                        If Val(coins_pct_resp2_min) < Val(coins_pct_resp_min) Then
                            Fill_Warn_Array(locvars, "PBP_B19C_COINS_PCT_RESP2_MIN", "The In-Network coinsurance must be less than or equal to the Out-of-Network coinsurance (respite day care).", errormsgtype, ErrorCollection, Nothing)
                        End If
                    End If
                    If Not String.IsNullOrEmpty(coins_pct_resp2_max) Then
                        If Val(coins_pct_resp2_max) < Val(coins_pct_resp_max) Then
                            Fill_Warn_Array(locvars, "PBP_B19C_COINS_PCT_RESP2_MAX", "The In-Network coinsurance must be less than or equal to the Out-of-Network coinsurance (respite day care).", errormsgtype, ErrorCollection, Nothing)
                        End If
                    End If
                    If Not String.IsNullOrEmpty(resp_care2_max) Then
                        If Val(resp_care2_max) < Val(resp_care_max) Then
                            Fill_Warn_Array(locvars, "PBP_B19C_RESP_CARE2_MAX", "The In-Network coinsurance maximum per day amount must be less than or equal to the Out-of-Network coinsurance maximum per day amount (respite day care).", errormsgtype, ErrorCollection, Nothing)
                        End If
                    End If

                    ' Every note-related check below runs only when the notes field is empty, so
                    ' any note text suppresses all of them.
                    If vbd_hospice_notes = vbNullString Then
                        ' Only the maximum values decide whether copay and coinsurance are both
                        ' present. For example, coinsurance max "20" and copay max "5" trigger the
                        ' warning. VB's And evaluates both sides.
                        If Val(coins_pct_maxov) > 0 And Val(copay_amt_maxov) > 0 Then
                            Fill_Warn_Array(locvars, "PBP_B19C_VBD_HOSPICE_NOTES", "You must provide a note of explanation when entering both a copayment and coinsurance for In-Network prescription drugs and biologicals.", errormsgtype, ErrorCollection, Nothing)
                        End If
                        If Not String.IsNullOrEmpty(coins_pct_minov) And Not String.IsNullOrEmpty(coins_pct_maxov) Then
                            ' The comparison is on text, not numbers, so "5" and "5.0" count as
                            ' different and trigger the message. If either value is blank, the
                            ' comparison is skipped.
                            If coins_pct_minov <> coins_pct_maxov Then
                                Fill_Warn_Array(locvars, "PBP_B19C_VBD_HOSPICE_NOTES", String.Format(BothMinMaxCopayCoinsNotesErrMessage, "Coinsurance", "In-Network prescription drugs and biologicals"), errormsgtype, ErrorCollection, Nothing)
                            End If
                        End If
                        If Not String.IsNullOrEmpty(copay_amt_minov) And Not String.IsNullOrEmpty(copay_amt_maxov) Then
                            If copay_amt_minov <> copay_amt_maxov Then
                                Fill_Warn_Array(locvars, "PBP_B19C_VBD_HOSPICE_NOTES", String.Format(BothMinMaxCopayCoinsNotesErrMessage, "Copayment", "In-Network prescription drugs and biologicals"), errormsgtype, ErrorCollection, Nothing)
                            End If
                        End If
                        ' Respite day care has only a coinsurance range check; no copay field
                        ' exists for it in this query.
                        If Not String.IsNullOrEmpty(coins_pct_resp_min) And Not String.IsNullOrEmpty(coins_pct_resp_max) Then
                            If coins_pct_resp_min <> coins_pct_resp_max Then
                                Fill_Warn_Array(locvars, "PBP_B19C_VBD_HOSPICE_NOTES", String.Format(BothMinMaxCopayCoinsNotesErrMessage, "Coinsurance", "In-Network respite day care"), errormsgtype, ErrorCollection, Nothing)
                            End If
                        End If

                        ' The second-set fields repeat the same three kinds of check, labelled
                        ' Out-of-Network in these messages.
                        If Val(coins_pct2_maxov) > 0 And Val(copay_amt2_maxov) > 0 Then
                            Fill_Warn_Array(locvars, "PBP_B19C_VBD_HOSPICE_NOTES", "You must provide a note of explanation when entering both a copayment and coinsurance for Out-of-Network prescription drugs and biologicals.", errormsgtype, ErrorCollection, Nothing)
                        End If
                        If Not String.IsNullOrEmpty(coins_pct2_minov) And Not String.IsNullOrEmpty(coins_pct2_maxov) Then
                            If coins_pct2_minov <> coins_pct2_maxov Then
                                Fill_Warn_Array(locvars, "PBP_B19C_VBD_HOSPICE_NOTES", String.Format(BothMinMaxCopayCoinsNotesErrMessage, "Coinsurance", "Out-of-Network prescription drugs and biologicals"), errormsgtype, ErrorCollection, Nothing)
                            End If
                        End If
                        If Not String.IsNullOrEmpty(copay_amt2_minov) And Not String.IsNullOrEmpty(copay_amt2_maxov) Then
                            If copay_amt2_minov <> copay_amt2_maxov Then
                                Fill_Warn_Array(locvars, "PBP_B19C_VBD_HOSPICE_NOTES", String.Format(BothMinMaxCopayCoinsNotesErrMessage, "Copayment", "Out-of-Network prescription drugs and biologicals"), errormsgtype, ErrorCollection, Nothing)
                            End If
                        End If
                        If Not String.IsNullOrEmpty(coins_pct_resp2_min) And Not String.IsNullOrEmpty(coins_pct_resp2_max) Then
                            If coins_pct_resp2_min <> coins_pct_resp2_max Then
                                Fill_Warn_Array(locvars, "PBP_B19C_VBD_HOSPICE_NOTES", String.Format(BothMinMaxCopayCoinsNotesErrMessage, "Coinsurance", "Out-of-Network respite day care"), errormsgtype, ErrorCollection, Nothing)
                            End If
                        End If

                    End If
                End With
            End If
        End Using
    End Sub
End Module
