' Holds two Section B and D cost-sharing routines that read field definitions from the MASTER
' dictionary over PBPDictConn and plan values from PBPDataConn or the open screen record sets in
' ScreensetRecordSets. One copies Medicare cost-sharing values into their non-Medicare counterpart
' fields by walking two ordered field lists side by side. The other finds Section B categories
' flagged with their own deductible that are also covered by a Section D plan-level deductible. It
' returns either a warning naming those categories or "NO". Both rely on shared state such as
' ScreensetRecordSets, MasterVarcollection and de_public.public_de_qid.
Imports Microsoft.Office.Interop.Excel
Imports System.IO.Compression
Imports System.Drawing.Brushes
Imports System.Reflection
Imports System.Data.SqlClient

Partial Module basPBPValidate
    Private Const nz As String = ""

    ''' <summary>
    ''' Returns True only when both field lists load and the copy loop finishes; an empty Medicare
    ''' list, an empty non-Medicare list or any runtime error returns False.
    ''' </summary>
    Private Function CopyMedicareCosts_to_NonMedicareCosts(ByVal InSection As String) As Boolean
        On Error GoTo L0
        Dim pz As Integer
        Dim n As Integer
        Dim aSQL As String
        Dim pRow As DataRow
        Dim rsMedicare As DataSet
        Dim rsNonMedicare As DataSet
        Dim isPlanStructured As Boolean = False

        CopyMedicareCosts_to_NonMedicareCosts = False

        ' "B-1" selects the B1A and B1B fields plus the coinsurance-percent field; any other
        ' section value selects B2 fields.
        aSQL = "SELECT fieldname,pcfile "
        aSQL = aSQL & "From MASTER "
        aSQL = aSQL & "WHERE ( (fieldname like  '%_COINS_MCS_%' AND fieldname NOT LIKE '%_LBL%') "
        aSQL = aSQL & "       OR (fieldname like '%_COPAY_MCS_%' AND fieldname NOT LIKE '%_LBL%') "
        If InSection = "B-1" Then
            aSQL = aSQL & "       OR fieldname IN ('PBP_B1B_COINS_PCT_MCS')) "
            aSQL = aSQL & "       AND (fieldname LIKE '%_B1A_%' OR fieldname LIKE '%_B1B_%') "
        Else
            aSQL = aSQL & "       OR (fieldname = 'zebraskunk')"
            aSQL = aSQL & "       ) AND fieldname LIKE '%_B2_%'"
        End If
        ' Both queries sort by ID so the Nth copied non-Medicare field lines up with the Nth
        ' Medicare field.
        aSQL = aSQL & "ORDER BY ID "
        rsMedicare = Transaction.OpenRecordset(aSQL, PBPDictConn, Nothing)
        ' With no Medicare fields there is nothing to copy, so the function exits with its default
        ' False.
        If rsMedicare.Tables("BASE").Rows.Count > 0 Then
        Else
            rsMedicare = Nothing
            Exit Function
        End If

        aSQL = "SELECT fieldname,pcfile "
        aSQL = aSQL & "From MASTER "
        aSQL = aSQL & "WHERE ( (fieldname like  '%_COINS_NMCS_%' AND fieldname NOT LIKE '%_LBL%') "
        aSQL = aSQL & "       OR (fieldname like '%_COPAY_NMCS_%' AND fieldname NOT LIKE '%_LBL%') "
        If InSection = "B-1" Then
            aSQL = aSQL & "       OR fieldname IN ('PBP_B1B_COINS_PCT_NMCS')) "
            aSQL = aSQL & "       AND (fieldname LIKE '%_B1A_%' OR fieldname LIKE '%_B1B_%') "
        Else
            aSQL = aSQL & "       ) AND fieldname LIKE '%_B2_%'"
        End If
        aSQL = aSQL & "ORDER BY ID "
        rsNonMedicare = Transaction.OpenRecordset(aSQL, PBPDictConn, Nothing)

        If rsNonMedicare.Tables("BASE").Rows.Count > 0 Then
            ' pz indexes the Medicare list separately from n, because the structure-flag rows in
            ' the non-Medicare list have no Medicare partner.
            pz = 0
            Dim pValue As Object
            For n = 0 To rsNonMedicare.Tables("BASE").Rows.Count - 1
                ' A "_NMCS_STRUC_YN" row sets whether the fields that follow it get copied, until
                ' the next such row; the flag is read from the first row of that field's screen
                ' data table.
                If InStr(1, rsNonMedicare.Tables("BASE").Rows(n).Item("fieldname"), "_NMCS_STRUC_YN") > 0 Then
                    pRow = ScreensetRecordSets(rsNonMedicare.Tables("BASE").Rows(n).Item("pcfile")).zDataTable.rows(0)
                    If pRow.Item(rsNonMedicare.Tables("BASE").Rows(n).Item("fieldname")) & nz = "1" Then
                        isPlanStructured = True
                    Else
                        isPlanStructured = False
                    End If
                ElseIf isPlanStructured Then
                    ' Reads the Medicare value at position pz from the current screen data, not
                    ' from the database.
                    pRow = ScreensetRecordSets(rsMedicare.Tables("BASE").Rows(pz).Item("pcfile")).zDataTable.rows(0)
                    pValue = pRow.Item(rsMedicare.Tables("BASE").Rows(pz).Item("fieldname")) & nz
                    ' An empty Medicare value is saved as Nothing, so the non-Medicare field is
                    ' cleared rather than set to an empty string.
                    If pValue & nz = Nothing Then
                        SaveSQLToDatabase(rsNonMedicare.Tables("BASE").Rows(n).Item("pcfile"), ScreensetRecordSets(rsNonMedicare.Tables("BASE").Rows(n).Item("pcfile")).where, rsNonMedicare.Tables("BASE").Rows(n).Item("fieldname"), Nothing)
                    Else
                        SaveSQLToDatabase(rsNonMedicare.Tables("BASE").Rows(n).Item("pcfile"), ScreensetRecordSets(rsNonMedicare.Tables("BASE").Rows(n).Item("pcfile")).where, rsNonMedicare.Tables("BASE").Rows(n).Item("fieldname"), pValue)
                    End If
                    ' pz moves only when a value is copied, so rows skipped under an unstructured
                    ' flag do not consume Medicare entries.
                    pz = pz + 1
                End If
            Next n
            rsNonMedicare.Dispose()
            rsMedicare.Dispose()

        Else
            CopyMedicareCosts_to_NonMedicareCosts = False
            rsNonMedicare = Nothing
            rsMedicare = Nothing
            Exit Function
        End If
        rsNonMedicare = Nothing
        rsMedicare = Nothing
        CopyMedicareCosts_to_NonMedicareCosts = True
        Exit Function
' Any error raised after On Error lands here and returns False.
L0:
        CopyMedicareCosts_to_NonMedicareCosts = False
        rsNonMedicare = Nothing
        rsMedicare = Nothing
    End Function
	''' <summary>
	''' Takes a section identifier and returns either the warning text with an appended category
	''' list, or "NO" when no category has both deductibles.
	''' </summary>
	Public Function ValidateBD(ByVal sectionin As String) As String
        Dim pzds As DataSet = Nothing, pzaSQL As String
        Dim MSectionDSO(39) As String
        Dim SectionDSO(39) As String
        Dim SearchSectionDSO(39) As String
        Dim i As Object
        Dim BSectionsFound As String = ""
        Dim Fieldtochk As String
        Dim FieldtochkValue As Object
        Dim BDDeductExist As String
        Dim varcom As String
        Dim SearchSectionCols As Object
        Dim pzRtn As Boolean = True
        Dim BDPairs As New Generic.Dictionary(Of String, String)

        varcom = ""
        BDDeductExist = "NO"
        ' The warning text is the default result and is replaced by "NO" at the end when no
        ' overlap is found.
        ValidateBD = "You entered both a service category-level deductible in Section B and a plan-level deductible in Section D. Please review your plan's cost sharing. If there is one deductible amount payable for this service category, then you should remove either the service category-level deductible or the plan-level deductible. If both amounts apply then this indicates that the beneficiary pays both amounts."
        BSectionsFound = ""


        ' Fills three parallel arrays: the B-section deductible flag field name, the section it
        ' belongs to, and the category token searched for in the Section D category list.
        Call Get_SectionB_Deductible_Validation_Fields("VALIDATEBD", MSectionDSO, SectionDSO, SearchSectionDSO)

        ' now we will loop through to pull out the correct values

        For i = 1 To UBound(MSectionDSO) - 1

            ' When validating Section D every entry is checked, since a D deductible can overlap
            ' any B category.
            If SectionDSO(i) = sectionin Or sectionin = "D" Then
                ' The Section D category list is built only once; pzRtn turns False after a
                ' successful build, but stays True after a failure so the next matching entry
                ' tries again.
                If pzRtn Then

                    Try
                        BDPairs = Load_Services_SubCat("PBP_D_INN_DEDUCT_M_CATS", True)

                        BSectionsFound = Nothing

                        ' On the D screen the D values come from the live screen via
                        ' GetValidateValue; from a B screen they are read from the saved PBPD row
                        ' for the current QID.
                        If sectionin = "D" Then
                            If (Trim(GetValidateValue("PBP_D_INN_DEDUCT_M_YN") & nz) = "1") Or (Trim(GetValidateValue("PBP_D_COMB_DEDUCT_INN_M_YN") & nz) = "1") Or (Trim(GetValidateValue("PBP_D_NON_DEDUCT_M_YN") & nz) = "1") Then
                                'now instead of doing a mass addition of all of the categories in BDList we need to gather all the pairs and format them properly
                                For Each key In BDPairs.Keys
                                    ' Each pair value contributes the text before its first ":",
                                    ' so every category loaded into BDPairs goes into the list.
                                    BSectionsFound += Mid(BDPairs(key), 1, InStr(BDPairs(key), ":") - 1) & ";"
                                Next
                            Else
                                ' Prefixes each entry with "B" and uppercases it, e.g. "1a;7"
                                ' becomes ";B1A;B7;"; an empty field adds ";B;", which is stripped
                                ' later.
                                BSectionsFound &= ";B" & Trim(GetValidateValue("PBP_D_INN_DEDUCT_M_CATS") & nz).Replace(";", ";B").ToUpper & ";"
                                BSectionsFound &= ";B" & Trim(GetValidateValue("PBP_D_COMB_DEDUCT_INN_M_CATS") & nz).Replace(";", ";B").ToUpper & ";"
                                BSectionsFound &= ";B" & Trim(GetValidateValue("PBP_D_NON_DEDUCT_M_CATS") & nz).Replace(";", ";B").ToUpper & ";"
                            End If
                        Else
                            pzaSQL = "Select PBP_D_INN_DEDUCT_M_YN, PBP_D_COMB_DEDUCT_INN_M_YN, PBP_D_NON_DEDUCT_M_YN , "
                            pzaSQL &= " PBP_D_INN_DEDUCT_M_CATS,PBP_D_COMB_DEDUCT_INN_M_CATS, PBP_D_NON_DEDUCT_M_CATS "
                            pzaSQL &= " FROM PBPD WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "' "
                            pzds = Transaction.OpenRecordset(pzaSQL, PBPDataConn, Nothing)
                            ' If PBPD has no row for this QID, Rows(0) throws and the Catch below
                            ' leaves the category list empty.
                            If (Trim(pzds.Tables("BASE").Rows(0).Item("PBP_D_INN_DEDUCT_M_YN") & nz & nz) = "1") Or (Trim(pzds.Tables("BASE").Rows(0).Item("PBP_D_COMB_DEDUCT_INN_M_YN") & nz) = "1") Or (Trim(pzds.Tables("BASE").Rows(0).Item("PBP_D_NON_DEDUCT_M_YN") & nz) = "1") Then
                                'now instead of doing a mass addition of all of the categories in BDList we need to gather all the pairs and format them properly
                                For Each key In BDPairs.Keys
                                    BSectionsFound += Mid(BDPairs(key), 1, InStr(BDPairs(key), ":") - 1) & ";"
                                Next
                            Else
                                BSectionsFound &= ";B" & Trim(pzds.Tables("BASE").Rows(0).Item("PBP_D_INN_DEDUCT_M_CATS") & nz).Replace(";", ";B").ToUpper & ";"
                                BSectionsFound &= ";B" & Trim(pzds.Tables("BASE").Rows(0).Item("PBP_D_COMB_DEDUCT_INN_M_CATS") & nz).Replace(";", ";B").ToUpper & ";"
                                BSectionsFound &= ";B" & Trim(pzds.Tables("BASE").Rows(0).Item("PBP_D_NON_DEDUCT_M_CATS") & nz).Replace(";", ";B").ToUpper & ";"
                            End If
                            pzds = Nothing
                        End If
                        'note that the following code might not be necessary anymore, but we are going to leave it in just in case the code changes 
                        BSectionsFound = BSectionsFound.Replace(";B;", "")
                        ' Marks the category list as built so later entries reuse it.
                        pzRtn = False
                    Catch ex As Exception
                        ' On failure no category can match, so this pass reports nothing for the
                        ' list and shows an error ID instead.
                        BSectionsFound = ""
                        Call Share.MsgBox("Error ID: VxBDx33")
                    End Try
                End If

                Fieldtochk = ""
                ' For D the B flag is read from the table named by the field's pcfile in
                ' MasterVarcollection; a missing QID row counts as "0".
                If sectionin = "D" Then
                    Fieldtochk = MasterVarcollection(MSectionDSO(i)).pcfile
                    pzaSQL = "Select " & MSectionDSO(i) & " FROM " & Fieldtochk & " WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "' "
                    pzds = Transaction.OpenRecordset(pzaSQL, PBPDataConn, Nothing)
                    If pzds.Tables("BASE").Rows.Count > 0 Then
                        FieldtochkValue = pzds.Tables("BASE").Rows(0).Item(MSectionDSO(i)) & nz
                        pzds = Nothing
                    Else
                        FieldtochkValue = "0"
                        pzds = Nothing
                    End If
                Else
                    FieldtochkValue = GetValidateValue(MSectionDSO(i))
                End If

                ' Only a flag value of "1" counts as having a category-level deductible.
                If FieldtochkValue = "1" Then ' was = "Y" check box, '1' is yes
                    If varcom = "" Then
                        SearchSectionCols = ""
                    Else
                        SearchSectionCols = ","
                    End If
                    ' Wrapping the list in ";" lets a token match entries at either end, e.g.
                    ' ";B1A;B7;" contains the B7 token.
                    If InStr(";" & BSectionsFound.ToUpper & ";", SearchSectionDSO(i)) > 0 Then
                        BDDeductExist = "YES"
                        ' Skips a category whose token already appears in varcom, so each category
                        ' is listed once with commas between entries.
                        If InStr(varcom, SearchSectionDSO(i)) = 0 Then
                            Dim cat = ToEnum(SearchSectionDSO(i))
                            Dim catText As String = String.Format("B{0}: {1}", ID(cat), Title(cat))
                            varcom += SearchSectionCols & catText
                        End If
                    End If
                End If

            End If ' if section is part of section then ....check out if field = x
        Next

        ' BDDeductExist and varcom are set together, so a "YES" result always carries at least one
        ' category.
        If BDDeductExist = "YES" Then
            If varcom <> "" Then
                ValidateBD = ValidateBD & " Categories:  " & varcom
            End If
        Else
            ValidateBD = "NO"
        End If
    End Function

End Module
