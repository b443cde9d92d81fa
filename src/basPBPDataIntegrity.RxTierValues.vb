' Derives prescription-drug tier values for a plan row identified by a QID, using the formulary
' model type code stored on that row in pbpmrx. SetPBPFormModelValue reads the type code and
' passes it to SetPBPTierLabelValue. SetPBPTierLabelValue loads that model's tier descriptions
' from the dictionary lookup table, caching the lookup DataSet in publicData by type code. It then
' writes each description to the per-tier rows and a comma-joined list to three description
' columns, using one UPDATE per column through TransactionExecute. The three Get functions each
' reread the same pbpmrx row and map the first two characters of the type code to a tier number.
Partial Module basPBPDataIntegrity
    ''' <summary>
    ''' Always returns Nothing because strReturn is never assigned, so callers get value only from
    ''' the database updates done by SetPBPTierLabelValue.
    ''' </summary>
    Public Function SetPBPFormModelValue(ByVal inQID As String) As String
        Dim strReturn As String = Nothing
        Dim pbpdata As DataSet = Nothing

        Dim strSQl As String = Nothing
        Dim strFormModelType As String = Nothing
        ' Single quotes in the QID are doubled so the value stays one SQL string literal; the same
        ' escaping is used for every value concatenated into SQL in this module.
        strSQl = " select * from pbpmrx where qid = '" & Replace(inQID, "'", "''") & "'"
        pbpdata = OpenRecordset(strSQl, PBPDataConn, Nothing)
        If pbpdata.Tables("BASE").Rows.Count > 0 Then
            ' Appending "" turns a DBNull column into an empty string before Trim, so a missing
            ' type code reads as empty instead of failing.
            strFormModelType = Trim(pbpdata.Tables("BASE").Rows(0).Item("MRX_FORM_MODEL_TYPE") & "")
            pbpdata.Dispose()
            pbpdata = Nothing
            ' In VB string comparison Nothing equals "", so an empty or whitespace-only type code
            ' skips the tier label step entirely.
            If strFormModelType <> Nothing Then
                Call SetPBPTierLabelValue(inQID, strFormModelType)
            End If
        End If
        Return strReturn
    End Function

    ''' <summary>
    ''' inFormModelType is passed ByRef but never reassigned here, so the caller's variable is left
    ''' unchanged.
    ''' </summary>
    Public Function SetPBPTierLabelValue(ByVal inQID As String, ByRef inFormModelType As String) As String
        Dim strReturn As String = Nothing
        Dim strTierLabels As String = Nothing
        Dim pbpdata As DataSet = Nothing
        Dim strSQL As String = Nothing
        Dim strUpdate As String = Nothing
        strSQL = " select * from formulary_model_lookup  where MRX_FORM_MODEL_TYPE = '" & Replace(inFormModelType, "'", "''") & "'"
        ' Lookups are cached per type code, so only the first call for a given code queries
        ' PBPDictConn and later calls reuse the stored DataSet.
        If publicData.Contains(CacheLookup.FORMMODELTYPE, inFormModelType) Then
            pbpdata = publicData(CacheLookup.FORMMODELTYPE)(inFormModelType)
        Else
            pbpdata = OpenRecordset(strSQL, PBPDictConn, Nothing)
            publicData.Add(pbpdata, CacheLookup.FORMMODELTYPE, inFormModelType)
        End If
        ' Only the first lookup row is used; if the type code has no lookup row, no UPDATE is
        ' issued and the QID's tier columns keep their old values.
        If pbpdata.Tables("BASE").Rows.Count > 0 Then
            With pbpdata.Tables("BASE").Rows(0)
                ' Each of the seven tier blocks below follows the same pattern: a blank
                ' description is skipped and writes nothing, and a non-blank one is added to the
                ' list and written to both per-tier tables.
                If Trim(.Item("Tier_1_Description") & "") <> vbNullString Then
                    ' strTierLabels starts as Nothing, which compares equal to vbNullString, so
                    ' the first label gets no leading separator. For example, tiers 1 to 3 of
                    ' "Generic", blank, "Brand" build "Generic, Brand".
                    If strTierLabels <> vbNullString Then
                        strTierLabels = strTierLabels & ", "
                    End If
                    strTierLabels = strTierLabels & Trim(.Item("Tier_1_Description") & "")
                    'Update post application table
                    strUpdate = "UPDATE pbpmrx_t set MRX_TIER_LABEL_LIST = '" & Replace(Trim(.Item("Tier_1_Description") & ""), "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' and MRX_TIER_ID = '1' "
                    ' pbpmrx_t is matched on MRX_TIER_ID and pbpmrx_p on MRX_TIER_POST_ID, both
                    ' compared as the string '1'. Rows for this QID with other tier IDs are
                    ' untouched.
                    Call TransactionExecute(PBPDataConn, strUpdate)
                    strUpdate = "UPDATE pbpmrx_p set MRX_TIER_POST_LABEL_LIST = '" & Replace(Trim(.Item("Tier_1_Description") & ""), "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' and MRX_TIER_POST_ID = '1' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                End If
                If Trim(.Item("Tier_2_Description") & "") <> vbNullString Then
                    If strTierLabels <> vbNullString Then
                        strTierLabels = strTierLabels & ", "
                    End If
                    ' The tier 2 label is placed after tier 1 in the list, so the list order
                    ' always follows tier number rather than the order of the rows in the tables.
                    strTierLabels = strTierLabels & Trim(.Item("Tier_2_Description") & "")
                    'Update post application table
                    strUpdate = "UPDATE pbpmrx_t set MRX_TIER_LABEL_LIST = '" & Replace(Trim(.Item("Tier_2_Description") & ""), "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' and MRX_TIER_ID = '2' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                    strUpdate = "UPDATE pbpmrx_p set MRX_TIER_POST_LABEL_LIST = '" & Replace(Trim(.Item("Tier_2_Description") & ""), "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' and MRX_TIER_POST_ID = '2' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                End If
                If Trim(.Item("Tier_3_Description") & "") <> vbNullString Then
                    If strTierLabels <> vbNullString Then
                        strTierLabels = strTierLabels & ", "
                    End If
                    strTierLabels = strTierLabels & Trim(.Item("Tier_3_Description") & "")
                    'Update post application table
                    strUpdate = "UPDATE pbpmrx_t set MRX_TIER_LABEL_LIST = '" & Replace(Trim(.Item("Tier_3_Description") & ""), "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' and MRX_TIER_ID = '3' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                    strUpdate = "UPDATE pbpmrx_p set MRX_TIER_POST_LABEL_LIST = '" & Replace(Trim(.Item("Tier_3_Description") & ""), "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' and MRX_TIER_POST_ID = '3' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                End If
                If Trim(.Item("Tier_4_Description") & "") <> vbNullString Then
                    If strTierLabels <> vbNullString Then
                        strTierLabels = strTierLabels & ", "
                    End If
                    strTierLabels = strTierLabels & Trim(.Item("Tier_4_Description") & "")
                    'Update post application table
                    strUpdate = "UPDATE pbpmrx_t set MRX_TIER_LABEL_LIST = '" & Replace(Trim(.Item("Tier_4_Description") & ""), "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' and MRX_TIER_ID = '4' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                    strUpdate = "UPDATE pbpmrx_p set MRX_TIER_POST_LABEL_LIST = '" & Replace(Trim(.Item("Tier_4_Description") & ""), "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' and MRX_TIER_POST_ID = '4' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                End If
                ' Tiers 5 to 7 are checked like the lower tiers. A model whose lookup row leaves
                ' them blank therefore updates only tiers 1 to 4.
                If Trim(.Item("Tier_5_Description") & "") <> vbNullString Then
                    If strTierLabels <> vbNullString Then
                        strTierLabels = strTierLabels & ", "
                    End If
                    strTierLabels = strTierLabels & Trim(.Item("Tier_5_Description") & "")
                    'Update post application table
                    strUpdate = "UPDATE pbpmrx_t set MRX_TIER_LABEL_LIST = '" & Replace(Trim(.Item("Tier_5_Description") & ""), "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' and MRX_TIER_ID = '5' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                    strUpdate = "UPDATE pbpmrx_p set MRX_TIER_POST_LABEL_LIST = '" & Replace(Trim(.Item("Tier_5_Description") & ""), "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' and MRX_TIER_POST_ID = '5' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                End If
                If Trim(.Item("Tier_6_Description") & "") <> vbNullString Then
                    If strTierLabels <> vbNullString Then
                        strTierLabels = strTierLabels & ", "
                    End If
                    strTierLabels = strTierLabels & Trim(.Item("Tier_6_Description") & "")
                    'Update post application table
                    strUpdate = "UPDATE pbpmrx_t set MRX_TIER_LABEL_LIST = '" & Replace(Trim(.Item("Tier_6_Description") & ""), "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' and MRX_TIER_ID = '6' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                    strUpdate = "UPDATE pbpmrx_p set MRX_TIER_POST_LABEL_LIST = '" & Replace(Trim(.Item("Tier_6_Description") & ""), "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' and MRX_TIER_POST_ID = '6' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                End If
                If Trim(.Item("Tier_7_Description") & "") <> vbNullString Then
                    If strTierLabels <> vbNullString Then
                        strTierLabels = strTierLabels & ", "
                    End If
                    strTierLabels = strTierLabels & Trim(.Item("Tier_7_Description") & "")
                    'Update post application table
                    strUpdate = "UPDATE pbpmrx_t set MRX_TIER_LABEL_LIST = '" & Replace(Trim(.Item("Tier_7_Description") & ""), "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' and MRX_TIER_ID = '7' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                    strUpdate = "UPDATE pbpmrx_p set MRX_TIER_POST_LABEL_LIST = '" & Replace(Trim(.Item("Tier_7_Description") & ""), "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' and MRX_TIER_POST_ID = '7' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                End If
                ' The combined list is written only when at least one tier description was
                ' non-blank. When all are blank, the three description columns keep their previous
                ' values.
                If strTierLabels <> vbNullString Then
                    'Update post application table
                    strUpdate = "UPDATE pbpmrx set MRX_FORM_MODEL_DESC = '" & Replace(strTierLabels, "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                    strUpdate = "UPDATE pbpmrx_p set MRX_TIER_POST_FORM_MODEL_DESC = '" & Replace(strTierLabels, "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                    strUpdate = "UPDATE pbpmrx_t set MRX_TIER_FORM_MODEL_DESC = '" & Replace(strTierLabels, "'", "''") & "' " & " WHERE qid = '" & Replace(inQID, "'", "''") & "' "
                    Call TransactionExecute(PBPDataConn, strUpdate)
                End If
            End With
        End If
        ' This disposes the DataSet on both the cache-hit and the fresh-query path, including the
        ' instance that was just added to publicData.
        pbpdata.Dispose()
        pbpdata = Nothing
        Return strReturn
    End Function

    ''' <summary>
    ''' Returns the specialty tier number as a string, or Nothing when the row is missing, the type
    ''' code is blank, or its prefix is not listed below.
    ''' </summary>
    Public Function GetPBPSpecialtyTierID(ByVal inQID As String) As String
        Dim strReturn As String = Nothing
        Dim pbpdata As DataSet = Nothing

        Dim strSQL As String = Nothing
        Dim strFormModelType As String = Nothing
        Dim strTier As String = Nothing

        strSQL = " select * from pbpmrx where qid = '" & Replace(inQID, "'", "''") & "'"
        pbpdata = OpenRecordset(strSQL, PBPDataConn, Nothing)
        If pbpdata.Tables("BASE").Rows.Count > 0 Then
            With pbpdata.Tables("BASE").Rows(0)
                If Trim(.Item("MRX_FORM_MODEL_TYPE") & "") <> vbNullString Then
                    ' Only the first two characters of the trimmed code decide the tier, so for
                    ' example "5K" followed by any suffix maps to "5".
                    strFormModelType = Mid(Trim(.Item("MRX_FORM_MODEL_TYPE") & ""), 1, 2)
                    ' The result always equals the leading digit of the code, but only for the
                    ' listed letters. For example, "4B" is not listed and returns Nothing even
                    ' though it starts with 4.
                    Select Case strFormModelType
                        Case "3A", "3B"
                            strTier = "3"
                        Case "4A", "4C", "4E", "4H", "4J", "4K"
                            strTier = "4"
                        Case "5A", "5C", "5D", "5E", "5F", "5H", "5I", "5J", "5K", "5L"
                            strTier = "5"
                        Case "6A", "6B", "6C", "6D", "6E", "6F", "6G", "6H"
                            strTier = "6"
                        Case "7A", "7B"
                            strTier = "7"
                    End Select
                End If
            End With
        End If
        pbpdata.Dispose()
        pbpdata = Nothing
        strReturn = strTier
        Return strReturn
    End Function
    ''' <summary>
    ''' Returns the preferred specialty tier using the same row and prefix rules as
    ''' GetPBPSpecialtyTierID, with Nothing for any unlisted prefix.
    ''' </summary>
    Public Function GetPBPPreferredSpecialtyTierID(ByVal inQID As String) As String
        Dim strReturn As String = Nothing
        Dim pbpdata As DataSet = Nothing

        Dim strSQL As String = Nothing
        Dim strFormModelType As String = Nothing
        Dim strTier As String = Nothing

        strSQL = " select * from pbpmrx where qid = '" & Replace(inQID, "'", "''") & "'"
        pbpdata = OpenRecordset(strSQL, PBPDataConn, Nothing)
        If pbpdata.Tables("BASE").Rows.Count > 0 Then
            With pbpdata.Tables("BASE").Rows(0)
                If Trim(.Item("MRX_FORM_MODEL_TYPE") & "") <> vbNullString Then
                    strFormModelType = Mid(Trim(.Item("MRX_FORM_MODEL_TYPE") & ""), 1, 2)
                    ' Every prefix listed here also appears in GetPBPSpecialtyTierID and maps to
                    ' one tier lower. For example, "6C" gives specialty tier 6 and preferred
                    ' specialty tier 5, and "4J" gives 4 and 3.
                    Select Case strFormModelType
                        Case "4J", "4K"
                            strTier = "3"
                        Case "5I", "5J", "5K", "5L"
                            strTier = "4"
                        Case "6A", "6B", "6C", "6D", "6E", "6F"
                            strTier = "5"
                        Case "7A", "7B"
                            strTier = "6"
                    End Select
                End If
            End With
        End If
        pbpdata.Dispose()
        pbpdata = Nothing
        strReturn = strTier
        Return strReturn
    End Function
    ''' <summary>
    ''' Returns the injectable tier, either "4" or "5", from the same two-character prefix, with
    ''' Nothing when no listed prefix matches.
    ''' </summary>
    Public Function GetPBPInjectableTierID(ByVal inQID As String) As String
        Dim strReturn As String = Nothing
        Dim pbpdata As DataSet = Nothing

        Dim strSQL As String = Nothing
        Dim strFormModelType As String = Nothing
        Dim strTier As String = Nothing

        strSQL = " select * from pbpmrx where qid = '" & Replace(inQID, "'", "''") & "'"
        pbpdata = OpenRecordset(strSQL, PBPDataConn, Nothing)
        If pbpdata.Tables("BASE").Rows.Count > 0 Then
            With pbpdata.Tables("BASE").Rows(0)
                If Trim(.Item("MRX_FORM_MODEL_TYPE") & "") <> vbNullString Then
                    strFormModelType = Mid(Trim(.Item("MRX_FORM_MODEL_TYPE") & ""), 1, 2)
                    ' Or evaluates every comparison, unlike OrElse, but the outcome is the same.
                    ' Some prefixes here, such as "4D", "4F", "4I", "5B" and "5G", have no
                    ' specialty tier in GetPBPSpecialtyTierID. Others, such as "5C" and "6B", have
                    ' both a specialty and an injectable tier.
                    If strFormModelType = "4D" Or strFormModelType = "4F" Or strFormModelType = "4I" Or
                       strFormModelType = "5C" Or strFormModelType = "5D" Or strFormModelType = "5E" Or
                       strFormModelType = "6B" Or strFormModelType = "6C" Or strFormModelType = "6D" Or
                       strFormModelType = "6F" Then
                        strTier = "4"
                    ElseIf strFormModelType = "5B" Or strFormModelType = "5G" Or
                        strFormModelType = "6G" Or strFormModelType = "6H" Or
                        strFormModelType = "7A" Or strFormModelType = "7B" Then
                        strTier = "5"
                    End If
                End If
            End With
        End If
        ' The DataSet is disposed before returning whether or not a row was found, and the tier is
        ' copied into strReturn after disposal.
        pbpdata.Dispose()
        pbpdata = Nothing
        strReturn = strTier
        Return strReturn
    End Function

End Module
