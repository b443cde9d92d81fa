' Checks whether a plan charges a deductible twice on the same Section B service category: once
' through a category-level deductible flag, and again through a plan-level deductible in Section
' D. The side being edited supplies its values through GetValidateValue, and the other side is
' read from the database by the current QID. When the caller is a Section B group, only that
' group's categories are tested. When the caller is "D", every category is tested. The first
' tested category triggers a one-time build of a semicolon list of categories covered by Section
' D, and each flagged category is then looked up in that list.
Imports PBP2022.PublicDeclares

Partial Module basPBPValidate

    ''' <summary>
    ''' Returns "NO" when no overlap is found, or the warning text plus the matching categories. If
    ''' any step raises an error, a message box is shown and the function exits without setting a
    ''' return value, so the caller gets Nothing.
    ''' </summary>
    Public Function ValidateBD2(ByVal sectionin As String) As String
        'MASTER validate
        Dim sSQL As String
        Dim dsTemp As DataSet = Nothing
        Dim i As Object
        Dim sSectionHVal As Object
        ' These three arrays run in parallel over indexes 1 to 17; index 0 is a "blank"
        ' placeholder the loop skips. Every index, including the one given by
        ' cADDITIONALGapGenBrandPCT, must name the same category in all three: its Section B
        ' group, its deductible Y/N field and its short code.
        Dim sSectionBList As String() = New String(17) {}
        Dim sSectionHList As String() = New String(17) {}
        Dim sSectionHShort As String() = New String(17) {}
        Dim sDeductName As String = ""
        Dim sFile As String
        Dim sFail As String
        Dim sOutCategories As String
        Dim sComma As Object
        Dim sFailMsg As String
        Dim first As Boolean = True
        Dim dListD As New Dictionary(Of String, String)  'using dictionaries keeps the cateogies and prod types together
        Dim ID1 As New Dictionary(Of String, String)

        On Error GoTo error_handler
        sFail = "NO"
        sOutCategories = ""
        sFailMsg = "You entered both a service category-level deductible in Section B and a plan-level deductible in Section D. Please review your plan's cost sharing. If there is one deductible amount payable for this service category, then you should remove either the service category-level deductible or the plan-level deductible. If both amounts apply then this indicates that the beneficiary pays both amounts."

        sSectionBList(0) = "blank"
        sSectionBList(1) = "B4"
        sSectionBList(2) = "B10"
        sSectionBList(3) = "B13"
        sSectionBList(4) = "B13"
        sSectionBList(5) = "B13"
        sSectionBList(6) = "B13"
        sSectionBList(7) = "B13"
        sSectionBList(8) = "B13"
        sSectionBList(9) = "B13"
        sSectionBList(10) = "B14"
        sSectionBList(11) = "B14"
        sSectionBList(12) = "B16"
        sSectionBList(13) = "B16"
        sSectionBList(14) = "B17"
        sSectionBList(cADDITIONALGapGenBrandPCT) = "B17"
        sSectionBList(16) = "B18"
        sSectionBList(17) = "B18"


        sSectionHList(0) = "blank"
        sSectionHList(1) = "PBP_B4C_DED_YN"
        sSectionHList(2) = "PBP_B10B_DED_YN"
        sSectionHList(3) = "PBP_B13A_DED_YN"
        sSectionHList(4) = "PBP_B13B_DED_YN"
        sSectionHList(5) = "PBP_B13C_DED_YN"
        sSectionHList(6) = "PBP_B13D_DED_YN"
        sSectionHList(7) = "PBP_B13E_DED_YN"
        sSectionHList(8) = "PBP_B13F_DED_YN"
        sSectionHList(9) = "PBP_B13G_DED_YN"
        sSectionHList(10) = "PBP_B14B_DED_YN"
        sSectionHList(11) = "PBP_B14C_DED_YN"
        sSectionHList(12) = "PBP_B16A_DED_YN"
        sSectionHList(13) = "PBP_B16B_DED_YN"
        sSectionHList(14) = "PBP_B17A_DED_YN"
        sSectionHList(cADDITIONALGapGenBrandPCT) = "PBP_B17B_DED_YN"
        sSectionHList(16) = "PBP_B18A_DED_YN"
        sSectionHList(17) = "PBP_B18B_DED_YN"

        sSectionHShort(0) = "blank"
        sSectionHShort(1) = "B4C"
        sSectionHShort(2) = "B10B"
        sSectionHShort(3) = "B13A"
        sSectionHShort(4) = "B13B"
        sSectionHShort(5) = "B13C"
        sSectionHShort(6) = "B13D"
        sSectionHShort(7) = "B13E"
        sSectionHShort(8) = "B13F"
        sSectionHShort(9) = "B13G"
        sSectionHShort(10) = "B14B"
        sSectionHShort(11) = "B14C"
        sSectionHShort(12) = "B16A"
        sSectionHShort(13) = "B16B"
        sSectionHShort(14) = "B17A"
        sSectionHShort(cADDITIONALGapGenBrandPCT) = "B17B"
        sSectionHShort(16) = "B18A"
        sSectionHShort(17) = "B18B"

        ' The list of covered categories is built lazily, on the first index whose group matches,
        ' so a Section B call touching no listed group never reads Section D.
        For i = 1 To UBound(sSectionHList)
            If sSectionBList(i) = sectionin Or sectionin = "D" Then
                If first Then
                    dListD = Load_Services_SubCat("PBP_D_INN_DEDUCT_NM_CATS", True)
                    ID1 = Load_Services_SubCat("PBP_D_COMB_DEDUCT_INN_NM_CATS", True)
                    sDeductName = Nothing
                    ' In "D" mode the Section D answers come from the form being validated;
                    ' otherwise they come from the saved PBPD row.
                    If sectionin = "D" Then 'grab and format all categories from bd2 - either current doc or database
                        If Trim(GetValidateValue("PBP_D_INN_DEDUCT_NM_YN") & "") = "1" Then   'a plan level deductible... could be different or the same
                            For Each Key As String In dListD.Keys   'key is the category from dlist which is from the bd2 form
                                ' When the plan-level deductible applies to defined categories,
                                ' each dictionary value's text before its first colon is taken as
                                ' the category code. Every value must contain a colon: with none,
                                ' InStr gives 0, Mid gets length -1, and error_handler runs.
                                sDeductName = sDeductName & Mid(dListD.Item(Key), 1, InStr(dListD.Item(Key), ":") - 1) & ";" 'grabs the category note from the dictonary - list will = dlist keys
                            Next
                        Else
                            ' The stored list is turned into codes by prefixing "B" to each entry
                            ' and upper-casing. For example, "4c;13a" becomes ";B4C;B13A;".
                            sDeductName = sDeductName & ";B" & Trim(GetValidateValue("PBP_D_INN_DEDUCT_NM_CATS") & "").Replace(";", ";B").ToUpper & ";"
                        End If
                        If Trim(GetValidateValue("PBP_D_COMB_DEDUCT_INN_NM_YN") & "") = "1" Or Trim(GetValidateValue("PBP_D_NON_DEDUCT_NM_YN") & "") = "1" Then 'a plan level combo deductible.
                            For Each Key As String In ID1.Keys
                                sDeductName = sDeductName & Mid(ID1.Item(Key), 1, InStr(ID1.Item(Key), ":") - 1) & ";"""
                            Next
                        Else
                            sDeductName = sDeductName & ";B" & Trim(GetValidateValue("PBP_D_COMB_DEDUCT_INN_NM_CATS") & "").Replace(";", ";B").ToUpper & ";"
                            sDeductName = sDeductName & ";B" & Trim(GetValidateValue("PBP_D_NON_DEDUCT_NM_CATS") & "").Replace(";", ";B").ToUpper & ";"
                        End If


                    Else 'grab the archived file and format all categories from bd2 - from master.. 
                        sSQL = "Select PBP_D_INN_DEDUCT_NM_YN, PBP_D_COMB_DEDUCT_INN_NM_YN, PBP_D_NON_DEDUCT_NM_YN, "
                        sSQL = sSQL & " PBP_D_INN_DEDUCT_NM_CATS,PBP_D_COMB_DEDUCT_INN_NM_CATS, PBP_D_NON_DEDUCT_NM_CATS "
                        ' The QID is quoted with single quotes doubled, so a quote inside it stays
                        ' inside the string literal.
                        sSQL = sSQL & " FROM PBPD WHERE QID = '" & Replace(de_public.public_de_qid & "", "'", "''") & "' "
                        dsTemp = Transaction.OpenRecordset(sSQL, PBPDataConn, Nothing)
                        If dsTemp.Tables("BASE").Rows.Count > 0 Then
                        If Trim(dsTemp.Tables("BASE").Rows(0).Item("PBP_D_INN_DEDUCT_NM_YN") & "" & "") = "1" Then   'a plan level deductible... could be different or the same
                            For Each Key As String In dListD.Keys   'getting the defined ones one at a time
                                sDeductName = sDeductName & Mid(dListD.Item(Key), 1, InStr(dListD.Item(Key), ":") - 1) & ";" 'grabbing the category which is a string ended by a colon 
                            Next
                        Else
                            sDeductName = sDeductName & ";B" & Trim(dsTemp.Tables("BASE").Rows(0).Item("PBP_D_INN_DEDUCT_NM_CATS") & "").Replace(";", ";B").ToUpper & ";"
                        End If
                        If Trim(dsTemp.Tables("BASE").Rows(0).Item("PBP_D_COMB_DEDUCT_INN_NM_YN") & "") = "1" Or Trim(dsTemp.Tables("BASE").Rows(0).Item("PBP_D_NON_DEDUCT_NM_YN") & "") = "1" Then
                            For Each Key As String In ID1.Keys
                                sDeductName = sDeductName & Mid(ID1.Item(Key), 1, InStr(ID1.Item(Key), ":") - 1) & ";"
                            Next
                        Else
                            sDeductName = sDeductName & ";B" & Trim(dsTemp.Tables("BASE").Rows(0).Item("PBP_D_COMB_DEDUCT_INN_NM_CATS") & "").Replace(";", ";B").ToUpper & ";"
                            sDeductName = sDeductName & ";B" & Trim(dsTemp.Tables("BASE").Rows(0).Item("PBP_D_NON_DEDUCT_NM_CATS") & "").Replace(";", ";B").ToUpper & ";"
                        End If
                        Else
                            sDeductName = ""
                        End If
                        dsTemp = Nothing
                    End If
                    ' An empty stored list produces ";B;" from the concatenation above. That
                    ' fragment is removed so a bare "B" never sits in the list.
                    sDeductName = sDeductName.Replace(";B;", "")
                    ' Clearing the flag keeps later iterations from reloading the dictionaries and
                    ' rebuilding the list.
                    first = False
                End If
                sFile = ""
                If sectionin = "D" Then 'get ded y/n value 
                    ' In "D" mode the Section B deductible flag lives in another table, found
                    ' through MasterVarcollection. A missing row counts as "0", meaning no
                    ' deductible.
                    sFile = MasterVarcollection(sSectionHList(i)).pcfile
                    sSQL = "Select " & sSectionHList(i) & " FROM " & sFile & " WHERE QID = '" & Replace(de_public.public_de_qid & "", "'", "''") & "' "
                    dsTemp = Transaction.OpenRecordset(sSQL, PBPDataConn, Nothing)
                    If dsTemp.Tables("BASE").Rows.Count > 0 Then
                        sSectionHVal = dsTemp.Tables("BASE").Rows(0).Item(sSectionHList(i)) & ""
                        dsTemp = Nothing
                    Else
                        sSectionHVal = "0"
                        dsTemp = Nothing
                    End If

                Else
                    sSectionHVal = GetValidateValue(sSectionHList(i))
                End If

                If sSectionHVal = "1" Then
                    If sOutCategories = "" Then
                        sComma = ""
                    Else
                        sComma = ","
                    End If
                    ' Wrapping the list in semicolons and searching for code plus ";" matches
                    ' whole entries. For example, "B13A;" is found in ";B4C;B13A;;", but "B13"
                    ' alone would not match "B13A".
                    If InStr(";" & sDeductName.ToUpper & ";", sSectionHShort(i) & ";") > 0 Then
                        sFail = "YES"
                        ' Each category is added once. The check searches the text already
                        ' collected, upper-cased, for the short code.
                        If InStr(sOutCategories.ToUpper, sSectionHShort(i)) = 0 Then
                            ' The dictionary is keyed by the short code without its leading "B",
                            ' lower-cased: "B13A" looks up "13a". A code missing from dListD
                            ' raises an error and ends in error_handler.
                            sOutCategories += sComma & dListD.Item(sSectionHShort(i).TrimStart("B"c).ToLower)
                        End If
                    End If
                End If
            End If


        Next
        ' The category list is appended only when at least one name was collected.
        If sFail = "YES" Then
            ValidateBD2 = sFailMsg
            If sOutCategories <> "" Then
                ValidateBD2 = sFailMsg & " Categories: " & sOutCategories
            End If
        Else
            ' "NO" is the success value, matching the initial value of sFail.
            Return "NO"
        End If


        Exit Function

error_handler:
        ' The error is not passed on; the function returns Nothing.
        Share.MsgBox("error occurred inValidateBD2")
        Exit Function

    End Function

End Module
