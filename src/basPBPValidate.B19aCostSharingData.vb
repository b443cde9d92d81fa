' Builds and runs SQL queries that read cost-sharing values for the current plan, identified by
' de_public.public_de_qid. Part C values come from the PBP section tables, and VBID package values
' come from the B19 VBID tables. Each query is assembled from three strings: a select list, a FROM
' list and a WHERE clause. The select list starts with z.qid and gets ",column" entries appended
' from the MC and NMC VBIDCostShare lists. Every extra table is inner-joined to z on QID (and on
' group ID for VBID), so a missing row in any joined table empties the result, and the query
' functions then return Nothing.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Data
Imports PBP2022.basValidateStructures

Partial Module basPBPValidate

    ''' <summary>
    ''' sectionin picks which section tables are joined and which field names are selected, and
    ''' "B19A" joins every section including D. For example, "B2" adds only PBPB2 and the fields
    ''' whose PartCCatID contains "B2". When fromWhere is "PPO_DEDUCT", the D tables are joined
    ''' whatever the section, but no D field names are added.
    ''' </summary>
    Public Function ValidateB19a_GetCostSharing_PartC_Data(ByVal sectionin As String, fields_MC As List(Of basValidateStructures.VBIDCostShare), fields_NMC As List(Of basValidateStructures.VBIDCostShare), Optional fromWhere As String = Nothing) As DataSet

        Dim FromString As String = " PBP z  "
        ' Single quotes in the QID are doubled so the value stays inside its SQL string literal.
        Dim WhereString As String = " z.qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' "
        Dim selectstring As String = " z.qid "

        If sectionin = "B1" Or sectionin = "B19A" Then
            FromString &= ", PBPB1 b1a, PBPB1_2 b1b "
            WhereString &= " and z.QID = b1a.QID  and z.QID = b1b.QID "
            ' B1 spans two tables, so the names are collected with the tags "B1a" and "B1b" rather
            ' than "B1".
            ValidateB19a_BuildFieldNameList("B1a", selectstring, fields_MC, fields_NMC)
            ValidateB19a_BuildFieldNameList("B1b", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B2" Or sectionin = "B19A" Then
            FromString &= ", PBPB2 b2  "
            WhereString &= " and z.QID = b2.QID   "
            ValidateB19a_BuildFieldNameList("B2", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B3" Or sectionin = "B19A" Then
            FromString &= ", PBPB3 a "
            WhereString &= " and z.QID = a.QID "
            ValidateB19a_BuildFieldNameList("B3", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B4" Or sectionin = "B19A" Then
            FromString &= ", PBPB4 b "
            WhereString &= " and z.QID = b.QID "
            ValidateB19a_BuildFieldNameList("B4", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B5" Or sectionin = "B19A" Then
            FromString &= ", PBPB5 c "
            WhereString &= " and z.QID = c.QID "
            ValidateB19a_BuildFieldNameList("B5", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B6" Or sectionin = "B19A" Then
            FromString &= ", PBPB6 d "
            WhereString &= " and z.QID = d.QID "
            ValidateB19a_BuildFieldNameList("B6", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B7" Or sectionin = "B19A" Then
            FromString &= ", PBPB7 e "
            WhereString &= " and z.QID = e.QID "
            ValidateB19a_BuildFieldNameList("B7", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B8" Or sectionin = "B19A" Then
            FromString &= ", PBPB8 f "
            WhereString &= " and z.QID = f.QID "
            ValidateB19a_BuildFieldNameList("B8", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B9" Or sectionin = "B19A" Then
            FromString &= ", PBPB9 g "
            WhereString &= " and z.QID = g.QID "
            ValidateB19a_BuildFieldNameList("B9", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B10" Or sectionin = "B19A" Then
            FromString &= ", PBPB10 h "
            WhereString &= " and z.QID = h.QID "
            ValidateB19a_BuildFieldNameList("B10", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B11" Or sectionin = "B19A" Then
            FromString &= ", PBPB11 i "
            WhereString &= " and z.QID = i.QID "
            ValidateB19a_BuildFieldNameList("B11", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B12" Or sectionin = "B19A" Then
            FromString &= ", PBPB12 j "
            WhereString &= " and z.QID = j.QID "
            ValidateB19a_BuildFieldNameList("B12", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B13" Or sectionin = "B19A" Then
            ' Three tables are joined here but names are collected with only the "B13" tag, so any
            ' field whose category contains "B13" may name a column from any of k, k3 or k4.
            FromString &= ", PBPB13 k, PBPB13_3 k3, PBPB13_4 k4 "
            WhereString &= " and z.QID = k.QID and z.QID = k3.QID and z.QID = k4.QID "
            ValidateB19a_BuildFieldNameList("B13", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B14" Or sectionin = "B19A" Then
            FromString &= ", PBPB14 l, PBPB14_2 l2  "
            WhereString &= " and z.QID = l.QID and z.QID = l2.QID"
            ValidateB19a_BuildFieldNameList("B14", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B15" Or sectionin = "B19A" Then
            FromString &= ", PBPB15 m "
            WhereString &= " and z.QID = m.QID"
            ValidateB19a_BuildFieldNameList("B15", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B16" Or sectionin = "B19A" Then
            FromString &= ", PBPB16 n "
            WhereString &= " and z.QID = n.QID"
            ValidateB19a_BuildFieldNameList("B16", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B17" Or sectionin = "B19A" Then
            FromString &= ", PBPB17 o "
            WhereString &= " and z.QID = o.QID"
            ValidateB19a_BuildFieldNameList("B17", selectstring, fields_MC, fields_NMC)
        End If

        If sectionin = "B18" Or sectionin = "B19A" Then
            FromString &= ", PBPB18 p "
            WhereString &= " and z.QID = p.QID"
            ValidateB19a_BuildFieldNameList("B18", selectstring, fields_MC, fields_NMC)
        End If

        ' This block runs if any of its three conditions holds, so a PPO_DEDUCT call with another
        ' section joins both that section's tables and the D tables.
        If sectionin = "D" Or sectionin = "B19A" Or fromWhere = "PPO_DEDUCT" Then
            FromString &= ", PBPD q, PBPD_1 r "
            WhereString &= " and z.QID = q.QID and z.QID = r.QID"
            ' D fields are tagged "_D_" in PartCCatID, and the substring test in
            ' ValidateB19a_BuildFieldNameList looks for that tag.
            If fromWhere <> "PPO_DEDUCT" Then ValidateB19a_BuildFieldNameList("_D_", selectstring, fields_MC, fields_NMC)
        End If

        ' A field entry may hold several columns separated by ";", which become commas here; for
        ' example "a.x;a.y" becomes "a.x,a.y".
        Dim qstr As String = "Select " & selectstring.Replace(";", ",") & " FROM " & FromString & " WHERE " & WhereString

        ' The replacement runs over the whole query text, so a field whose name is "Not
        ' Applicable" is selected as a constant string column instead of an unknown identifier.
        qstr = Replace(qstr, "Not Applicable", "'Not Applicable'") '<--Fixes nulls

        ' Results come back in a table named "BASE", which is the table checked below.
        Dim ds As DataSet = Transaction.OpenRecordset(qstr, basPBPShare.PBPDataConn, Nothing)

        'OK, now we have this dataset.  (IF the data wasn't empty, i.e. online failure or new start without applying XML)
        If ds.Tables("BASE").Rows.Count > 0 Then
            ValidateB19a_GetCostSharing_PartC_Data = ds
        Else
            ValidateB19a_GetCostSharing_PartC_Data = Nothing 'this condition is handled in the calling function
        End If

        ' Clearing the local only drops this variable's reference; the DataSet already assigned to
        ' the return value is unaffected.
        ds = Nothing

    End Function

    ''' <summary>
    ''' Overload that returns no query result: it writes each field's value into its PartCVal and
    ''' returns an empty DataSet. A field whose category equals sectionin exactly takes its value
    ''' from GetValidateValue, while any other field is read with its own scalar query through
    ''' GenericWhere.
    ''' </summary>
    Public Function ValidateB19a_GetCostSharing_PartC_Data(ByVal sectionin As String, ByRef fields As List(Of basValidateStructures.VBIDCostShare)) As DataSet

        For Each field As VBIDCostShare In fields
            If field.PartCField <> "Not Applicable" Then
                ' This is an exact match, unlike the substring test used when building select
                ' lists.
                If sectionin = field.PartCCatID Then
                    field.PartCVal = GetValidateValue(field._partCField)
                Else
                    field.PartCVal = Transaction.GetScalar(field._partCField, basPBPShare.PBPDataConn, de_public.GenericWhere)
                End If
            Else
                ' "Not Applicable" fields get an empty value and are never queried.
                field.PartCVal = ""
            End If

        Next

        Return New DataSet

    End Function
    ''' <summary>
    ''' Appends ",column" to inFieldList for each field whose PartCCatID contains inSection,
    ''' ignoring case. MC fields always add PartCField, even "Not Applicable", which the caller
    ''' later turns into a literal. NMC fields add fieldString when it is set; otherwise they add
    ''' PartCField unless it is "Not Applicable". For example, section "b2" with category "B2" and
    ''' field "b2.x" adds ",b2.x".
    ''' </summary>
    Public Sub ValidateB19a_BuildFieldNameList(inSection As String, ByRef inFieldList As String, fields_MC As List(Of VBIDCostShare), fields_NMC As List(Of VBIDCostShare))

        For i As Integer = 0 To fields_MC.Count - 1
            If fields_MC(i).PartCCatID.ToUpper.Contains(inSection.ToUpper) Then
                inFieldList &= ("," & fields_MC(i).PartCField)
            End If
        Next
        For i As Integer = 0 To fields_NMC.Count - 1
            If fields_NMC(i).PartCCatID.ToUpper.Contains(inSection.ToUpper) Then
                If String.IsNullOrEmpty(fields_NMC(i).fieldString) Then
                    If fields_NMC(i).PartCField <> "Not Applicable" Then
                        inFieldList &= ("," & fields_NMC(i).PartCField)
                    Else
                        Debug.Write("")
                    End If
                Else
                    inFieldList &= ("," & fields_NMC(i).fieldString)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' No section filter applies here: every MC field's B19aField and then every NMC field's
    ''' B19aField is appended, so the columns come after z.qid in list order.
    ''' </summary>
    Public Sub ValidateB19a_19aBuildFieldNameList(ByRef inFieldList As String, fields_MC As List(Of VBIDCostShare), fields_NMC As List(Of VBIDCostShare))

        For i As Integer = 0 To fields_MC.Count - 1
            inFieldList &= ("," & fields_MC(i).B19aField)
        Next
        For i As Integer = 0 To fields_NMC.Count - 1
            inFieldList &= ("," & fields_NMC(i).B19aField)
        Next
    End Sub

    ''' <summary>
    ''' Reads one VBID package, matched on both QID and PBP_VBID_GROUP_ID, through the VBID
    ''' connection. COINS, COPAY and DEDUCT all join the same two tables, while each _INP, _PSYCH or
    ''' _SNF type joins one benefit table. Any other check type joins nothing and selects only
    ''' z.qid.
    ''' </summary>
    Public Function ValidateB19a_GetCostSharing_Data(in19aCheckType As String, inCurrentPackageNum As String, fields_MC As List(Of VBIDCostShare), fields_NMC As List(Of VBIDCostShare)) As DataSet

        Dim ds As DataSet = Nothing
        Dim FromString As String = " PBPB19_VBID z  "
        ' Both values are quote-escaped; the group ID must also match on every joined table, as
        ' the blocks below add.
        Dim WhereString As String = " z.qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' AND z.PBP_VBID_GROUP_ID = '" & Replace(inCurrentPackageNum, "'", "''") & "' "
        Dim selectstring As String = " z.qid "

        If in19aCheckType = "COINS" Then
            FromString &= ", PBPB19_2_VBID a, PBPB19_3_VBID a2 "
            WhereString &= " and z.QID = a.QID  and z.PBP_VBID_GROUP_ID = a.PBP_VBID_GROUP_ID and z.qid = a2.QID and z.PBP_VBID_GROUP_ID = a2.PBP_VBID_GROUP_ID "
            ValidateB19a_19aBuildFieldNameList(selectstring, fields_MC, fields_NMC)
        End If

        If in19aCheckType = "COPAY" Then
            FromString &= ", PBPB19_2_VBID a, PBPB19_3_VBID a2 "
            WhereString &= " and z.QID = a.QID  and z.PBP_VBID_GROUP_ID = a.PBP_VBID_GROUP_ID and z.qid = a2.QID and z.PBP_VBID_GROUP_ID = a2.PBP_VBID_GROUP_ID "
            ValidateB19a_19aBuildFieldNameList(selectstring, fields_MC, fields_NMC)
        End If

        If in19aCheckType = "DEDUCT" Then
            FromString &= ", PBPB19_2_VBID a, PBPB19_3_VBID a2 "
            WhereString &= " and z.QID = a.QID  and z.PBP_VBID_GROUP_ID = a.PBP_VBID_GROUP_ID and z.qid = a2.QID and z.PBP_VBID_GROUP_ID = a2.PBP_VBID_GROUP_ID "
            ValidateB19a_19aBuildFieldNameList(selectstring, fields_MC, fields_NMC)
        End If

        ' The coinsurance and copay variants for the same benefit join the same table; only the
        ' check type name differs.
        If in19aCheckType = "COINS_INP" Then
            FromString &= ", PBPB1_B19A_VBID c "
            WhereString &= " and z.QID = c.QID AND z.PBP_VBID_GROUP_ID = c.PBP_VBID_GROUP_ID "
            ValidateB19a_19aBuildFieldNameList(selectstring, fields_MC, fields_NMC)
        End If

        If in19aCheckType = "COINS_PSYCH" Then
            FromString &= ", PBPB1_2_B19A_VBID d "
            WhereString &= " and z.QID = d.QID AND z.PBP_VBID_GROUP_ID = d.PBP_VBID_GROUP_ID "
            ValidateB19a_19aBuildFieldNameList(selectstring, fields_MC, fields_NMC)
        End If

        If in19aCheckType = "COINS_SNF" Then
            FromString &= ", PBPB2_B19A_VBID e "
            WhereString &= " and z.QID = e.QID AND z.PBP_VBID_GROUP_ID = e.PBP_VBID_GROUP_ID "
            ValidateB19a_19aBuildFieldNameList(selectstring, fields_MC, fields_NMC)
        End If

        If in19aCheckType = "COPAY_INP" Then
            FromString &= ", PBPB1_B19A_VBID c "
            WhereString &= " and z.QID = c.QID AND z.PBP_VBID_GROUP_ID = c.PBP_VBID_GROUP_ID "
            ValidateB19a_19aBuildFieldNameList(selectstring, fields_MC, fields_NMC)
        End If

        If in19aCheckType = "COPAY_PSYCH" Then
            FromString &= ", PBPB1_2_B19A_VBID d "
            WhereString &= " and z.QID = d.QID AND z.PBP_VBID_GROUP_ID = d.PBP_VBID_GROUP_ID "
            ValidateB19a_19aBuildFieldNameList(selectstring, fields_MC, fields_NMC)
        End If

        If in19aCheckType = "COPAY_SNF" Then
            FromString &= ", PBPB2_B19A_VBID e "
            WhereString &= " and z.QID = e.QID AND z.PBP_VBID_GROUP_ID = e.PBP_VBID_GROUP_ID "
            ValidateB19a_19aBuildFieldNameList(selectstring, fields_MC, fields_NMC)
        End If
        ' The same ";" to "," conversion applies here as for Part C, so a B19aField may also hold
        ' several columns.
        Dim qstr As String = "Select " & selectstring.Replace(";", ",") & " FROM " & FromString & " WHERE " & WhereString

        ' Unlike the Part C query, this one uses public_de_vbidconn rather than PBPDataConn.
        ds = Transaction.OpenRecordset(qstr, de_public.public_de_vbidconn, Nothing)

        'OK, now we have this dataset.  (IF the data wasn't empty, i.e. online failure or new start without applying XML)
        If ds.Tables("BASE").Rows.Count > 0 Then
            ValidateB19a_GetCostSharing_Data = ds
        Else
            ' Nothing means no row matched this QID and group ID across all joined tables.
            ValidateB19a_GetCostSharing_Data = Nothing 'this condition is handled in the calling function
        End If

        ds = Nothing

    End Function

End Module
