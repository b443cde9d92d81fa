Partial Module basPBPgroups
    ''' <summary>
    ''' Copies the cost-share structure type of one tier row to the GAP (PBPMRX_T) or OOP (PBPMRX_P)
    ''' row with the same qid and tier id, resetting the dependent amount fields on OOP.
    ''' </summary>
    Public Sub CopyTierCostStruct(ByVal SrcTierType As String, ByVal DestTierType As String, ByVal locQID As String, ByVal locTierID As String, ByRef dataconn As String)
        ' Any failing statement is skipped and execution carries on with the next one, so a
        ' missing row or column never raises to the caller.
        On Error GoTo CopyTierCostStruct_err

        Dim WhereArguemnt As String
        Dim AppendArgument As String
        Dim RS As DataSet
        ' locTier is never assigned, so it stays 0 and every read below uses the first returned
        ' row.
        Dim locTier As Integer
        Dim exclDrugTiersOOP, exclDrugTiersGAP As String

        ' The subquery yields MRX_FORMULARY_TIERS_NUM when the excluded-drug-only flag is '2',
        ' otherwise '0'; with flag '2' and 5 tiers, tier 5 is left untouched.
        exclDrugTiersOOP = " and MRX_TIER_POST_ID NOT IN (select IIF(MRX_POST_EXCLUD_ONLY_YN='2',MRX_FORMULARY_TIERS_NUM,'0') as ExcludedDrugOnlyTier from pbpmrx where qid = '" & locQID & "' and pbpmrx.qid = pbpmrx_p.qid) "
        exclDrugTiersGAP = " and MRX_TIER_ID NOT IN (select IIF(MRX_ALT_PRE_ICL_EXCLUD_ONLY_YN='2',MRX_FORMULARY_TIERS_NUM,'0') as ExcludedDrugOnlyTier from pbpmrx where qid = '" & locQID & "' and pbpmrx.qid = pbpmrx_t.qid) "

        WhereArguemnt = ""
        AppendArgument = ""
        'get data from applicable table
        Select Case SrcTierType
            ' Type id '1' selects ICL and '3' selects GAP in PBPMRX_T; OOP is type '2' in
            ' PBPMRX_P.
            Case "ICL"
                RS = OpenRecordset("SELECT * FROM PBPMRX_T WHERE mrx_tier_type_id = '1' AND mrx_tier_id = '" & locTierID & "' AND qid = '" & locQID & "'", dataconn, Nothing)
            Case "GAP"
                RS = OpenRecordset("SELECT * FROM PBPMRX_T WHERE mrx_tier_type_id = '3' AND mrx_tier_id = '" & locTierID & "' AND qid = '" & locQID & "'", dataconn, Nothing)
            Case "OOP"
                RS = OpenRecordset("SELECT * FROM PBPMRX_P WHERE mrx_tier_post_type_id = '2' AND mrx_tier_post_id = '" & locTierID & "' AND qid = '" & locQID & "'", dataconn, Nothing)
        End Select

        ' With no source row there is nothing to copy, and startDataEntryflag is left as it was.
        If RS.Tables("BASE").Rows.Count = 0 Then
            RS.Dispose()
            Exit Sub
        End If
        'set where arguement
        Select Case DestTierType
            Case "GAP"
                WhereArguemnt = "PBPMRX_T"
                AppendArgument = " WHERE mrx_tier_type_id = '3' AND mrx_tier_id = '" & locTierID & "' AND qid = '" & locQID & "' " & exclDrugTiersGAP
            Case "OOP"
                WhereArguemnt = "PBPMRX_P"
                AppendArgument = " WHERE mrx_tier_post_type_id = '2' AND mrx_tier_post_id = '" & locTierID & "' AND qid = '" & locQID & "' " & exclDrugTiersOOP
        End Select

        If DestTierType = "GAP" Then
            ' A GAP target receives the structure type alone, with no dependent fields reset.
            SaveSQLToDatabaseRaw(WhereArguemnt, AppendArgument, "MRX_TIER_CSTSHR_STRUCT_TYPE", RS.Tables("BASE").Rows(locTier)("MRX_TIER_CSTSHR_STRUCT_TYPE") & vbNullString)
        ElseIf DestTierType = "OOP" Then
            SaveSQLToDatabase(WhereArguemnt, AppendArgument, "MRX_TIER_POST_COST_STRUCT", RS.Tables("BASE").Rows(locTier)("MRX_TIER_CSTSHR_STRUCT_TYPE") & vbNullString)
            ' Types 1, 3 and 4 zero the coinsurance percent, and types 2, 3 and 4 zero the copay.
            ' So type 3 zeroes both, type 1 only coinsurance and type 2 only copay.
            If RS.Tables("BASE").Rows(locTier)("MRX_TIER_CSTSHR_STRUCT_TYPE") & vbNullString = "1" Or RS.Tables("BASE").Rows(locTier)("MRX_TIER_CSTSHR_STRUCT_TYPE") & vbNullString = "3" _
                Or RS.Tables("BASE").Rows(locTier)("MRX_TIER_CSTSHR_STRUCT_TYPE") & vbNullString = "4" Then
                SaveSQLToDatabase(WhereArguemnt, AppendArgument, "MRX_TIER_POST_COINS_PCT", "0")
            End If
            If RS.Tables("BASE").Rows(locTier)("MRX_TIER_CSTSHR_STRUCT_TYPE") & vbNullString = "2" Or RS.Tables("BASE").Rows(locTier)("MRX_TIER_CSTSHR_STRUCT_TYPE") & vbNullString = "3" _
                Or RS.Tables("BASE").Rows(locTier)("MRX_TIER_CSTSHR_STRUCT_TYPE") & vbNullString = "4" Then
                SaveSQLToDatabase(WhereArguemnt, AppendArgument, "MRX_TIER_POST_COPAY_AMT", "0.00")
            End If
            ' The MMP value is copied only when non-blank after trimming, and the MMP copay max
            ' and min are then reset to 0.00.
            If (Trim(RS.Tables("BASE").Rows(locTier)("MRX_TIER_INCLUDES_MMP") & vbNullString) <> vbNullString) Then
                SaveSQLToDatabase(WhereArguemnt, AppendArgument, "MRX_TIER_POST_INCLUDES_MMP", RS.Tables("BASE").Rows(locTier)("MRX_TIER_INCLUDES_MMP") & vbNullString)
                SaveSQLToDatabase(WhereArguemnt, AppendArgument, "MRX_TIER_POST_COPAY_AMT_MMPMAX", "0.00")
                SaveSQLToDatabase(WhereArguemnt, AppendArgument, "MRX_TIER_POST_COPAY_AMT_MMPMIN", "0.00")
            End If
        End If

        RS.Dispose()
        ' Cleared only when the copy reaches its end.
        startDataEntryflag = False
        Exit Sub
CopyTierCostStruct_err:
        Resume Next
    End Sub
End Module
