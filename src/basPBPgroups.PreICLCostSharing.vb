' Sets up tier cost-sharing columns in PBPMRX_T and PBPMRX_P when a plan-level answer changes,
' choosing the work from the benefit type, the field that changed and the cost-share type.
' Populate_RX_PreICLCostSharing first probes PBPMRX_T for matching tier-type-1 rows and returns
' without writing if there are none. It then builds WHERE clauses that leave out tiers marked
' excluded-only in PBPMRX. These clauses go to SaveSQLToDatabaseRaw one column at a time, with
' values such as "1", "25", "0.00" or an empty value. Per-location columns are filled or cleared
' by single characters of the MRX_TIER_LOCAT_* flag strings, and the probe data set is disposed on
' every exit path.
Partial Module basPBPgroups
    ''' <summary>
    ''' Every parameter arrives as a string. locQID and locNumberofTiers are spliced into SQL text
    ''' after their quotes are doubled. dataconn is used only for the probe query; the writes go
    ''' through SaveSQLToDatabaseRaw, which is not given it.
    ''' </summary>
    Public Sub Populate_RX_PreICLCostSharing(ByVal sBenefitType As String, ByVal sCurrentFieldName As String, ByVal sCostShareType As String, ByVal locQID As String, ByVal locNumberofTiers As String, ByRef dataconn As String)
        ' iRow is never assigned, so it stays 0 and the MMP post branch reads the first row of the
        ' probe result.
        Dim iRow As Integer
        ' Any runtime error stops the remaining updates and is passed on to the caller after the
        ' probe data set is released.
        On Error GoTo errHandler
        Dim SQLStr As String
        Dim Criteria As String
        Dim sFirst As String
        Dim sSecond As String
        Dim sThird As String
        Dim MyData As DataSet = Nothing
        SQLStr = Nothing
        Dim sCriteria_t As String = Nothing
        Dim sCriteria_p As String = Nothing
        sFirst = Nothing
        Criteria = Nothing
        ' These strings become the start and length arguments of Mid in the generated SQL: arr1
        ' reads the 2nd character, arr2 the 3rd and arr3 the 1st. For a flag value "110",
        ' Mid(flag,2,1)='1', Mid(flag,3,1)='0' and Mid(flag,1,1)='1'. Columns ending in _1M are
        ' paired with arr1, _2M with arr2, and _3M and _OTHNUM with arr3.
        Dim arr1 As String = "2,1"
        Dim arr2 As String = "3,1"
        Dim arr3 As String = "1,1"
        ' Single quotes are doubled so that an ID containing one stays inside its '...' literal.
        ' The escaped values are used in every WHERE clause below, including the probe.
        Dim sQIDLiteral As String = Replace(locQID, "'", "''")
        Dim sTiersLiteral As String = Replace(locNumberofTiers, "'", "''")
        sCriteria_t = Nothing
        sCriteria_p = Nothing
        ' This is the exclusion filter for post rows. For the same qid, the correlated subquery on
        ' pbpmrx yields MRX_FORMULARY_TIERS_NUM when MRX_POST_EXCLUD_ONLY_YN is '2', and '0'
        ' otherwise. With the flag set, the tier whose ID equals the formulary tier count is
        ' skipped; for example, with 5 tiers, tier 5 is skipped. With the flag unset, only a tier
        ' ID of '0' is skipped.
        sCriteria_p = " and MRX_TIER_POST_ID NOT IN (select IIF(MRX_POST_EXCLUD_ONLY_YN='2',MRX_FORMULARY_TIERS_NUM,'0') as ExcludedDrugOnlyTier from pbpmrx where qid = '" & sQIDLiteral & "' and pbpmrx.qid = pbpmrx_p.qid) "
        ' This is the same exclusion for PBPMRX_T, keyed on MRX_ALT_PRE_ICL_EXCLUD_ONLY_YN. Its
        ' exact lowercase text "and MRX_TIER_ID NOT IN" is what the case-sensitive Replace calls
        ' in the clearing block search for. Changing its spelling or case would make those calls
        ' find nothing.
        sCriteria_t = " and MRX_TIER_ID NOT IN (select IIF(MRX_ALT_PRE_ICL_EXCLUD_ONLY_YN='2',MRX_FORMULARY_TIERS_NUM,'0') as ExcludedDrugOnlyTier from pbpmrx where qid = '" & sQIDLiteral & "' and pbpmrx.qid = pbpmrx_t.qid) "
        ' locNumberofTiers is a string compared with a number, so VB converts it before comparing.
        ' A positive value narrows both tables to the one tier with that ID; otherwise every tier
        ' of the plan is addressed.
        If locNumberofTiers > 0 Then
            ' The probe only checks that rows exist, and it leaves out sCriteria_t. A plan whose
            ' only matching tier is excluded therefore passes the empty check, while the writes
            ' that use plain Criteria skip that tier.
            MyData = OpenRecordset("SELECT * FROM PBPMRX_T WHERE mrx_tier_type_id = '1' AND MRX_TIER_ID = '" & sTiersLiteral & "' AND qid = '" & sQIDLiteral & "'", dataconn, Nothing)
            ' sFirst and Criteria address tier rows (PBPMRX_T, tier type '1'). sSecond and sThird
            ' address post rows (PBPMRX_P, post type '2'). Each branch below writes through one of
            ' these two pairs.
            sFirst = "PBPMRX_T"
            Criteria = " WHERE mrx_tier_type_id = '1' AND MRX_TIER_ID = '" & sTiersLiteral & "' AND qid = '" & sQIDLiteral & "' " & sCriteria_t
            sSecond = "PBPMRX_P"
            ' Post rows are matched by MRX_TIER_POST_ID against the same tier number that the tier
            ' rows use in MRX_TIER_ID.
            sThird = " WHERE MRX_TIER_POST_TYPE_ID = '2' AND MRX_TIER_POST_ID = '" & sTiersLiteral & "' AND qid = '" & sQIDLiteral & "' " & sCriteria_p
        Else
            ' Without a tier number, every tier-type-1 row of the plan is probed, and each clause
            ' below covers all of that plan's tiers or post rows in one write.
            MyData = OpenRecordset("SELECT * FROM PBPMRX_T WHERE mrx_tier_type_id = '1' AND qid = '" & sQIDLiteral & "'", dataconn, Nothing)
            sFirst = "PBPMRX_T"
            Criteria = " WHERE mrx_tier_type_id = '1' AND qid = '" & sQIDLiteral & "' " & sCriteria_t
            sSecond = "PBPMRX_P"
            sThird = " WHERE MRX_TIER_POST_TYPE_ID = '2' AND qid = '" & sQIDLiteral & "' " & sCriteria_p
        End If
        ' With no tier-type-1 row for the plan (or for the chosen tier), nothing is written in any
        ' branch. This includes the post-table branches, which otherwise never read PBPMRX_T.
        If MyData.Tables("BASE").Rows.Count = 0 Then
            MyData.Dispose()
            Exit Sub
        End If
        ' by holds the name of the location-flag column being tested. It is spliced into both the
        ' Mid test and the null test, so it must be set before each SQLStr is built.
        Dim by As String
        ' The branches are tried in order and at most one runs. A combination that matches none of
        ' them falls through to disposal without writing anything.
        If sBenefitType = "2" And sCurrentFieldName = "MRX_AE_CSTSHR_APPLY" Then
            If sCostShareType = "1" Or sCostShareType = "2" Then
                ' Cost-share types "1" and "2" both mark the tiers as included; only type "1" goes
                ' on to set the structure and amounts.
                SaveSQLToDatabaseRaw(sFirst, Criteria, "MRX_TIER_INCLUDES", "1")
            End If
            If sCostShareType = "1" Then
                SaveSQLToDatabaseRaw(sFirst, Criteria, "MRX_TIER_CSTSHR_STRUCT_TYPE", "1")
                ' Type "1" sets coinsurance structure "1". It then walks the flag columns RSTD,
                ' RSPLT, MOSTD, MOSPLT, OON and LTC, first with a fill pass and then, after the
                ' LTC fill, with a matching clear pass over the same columns.
                by = "MRX_TIER_LOCAT_RSTD"
                ' In the fill pass, coinsurance "25" goes only to rows whose flag character for
                ' that column is '1'. Example: MRX_TIER_LOCAT_RSTD = "011" gives Mid(...,2,1)='1',
                ' so _1M gets 25. It gives Mid(...,3,1)='1', so _2M gets 25. It gives
                ' Mid(...,1,1)='0', so _3M is left to the clear pass.
                SQLStr = " and Mid(" & by & "," & arr1 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSTD_COINS_1M", "25")
                SQLStr = " and Mid(" & by & "," & arr2 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & Replace(SQLStr, "substr", "mid"), "MRX_TIER_RSTD_COINS_2M", "25")
                SQLStr = " and Mid(" & by & "," & arr3 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSTD_COINS_3M", "25")
                by = "MRX_TIER_LOCAT_RSPLT"
                SQLStr = " and Mid(" & by & "," & arr1 & ") = '1'  "
                ' Each character of MRX_TIER_LOCAT_RSPLT controls two columns, the PFD and STD
                ' ones, so both get the same value under one filter. MOSPLT works the same way
                ' below.
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSPFD_COINS_1M", "25")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSSTD_COINS_1M", "25")
                SQLStr = " and Mid(" & by & "," & arr2 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSPFD_COINS_2M", "25")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSSTD_COINS_2M", "25")
                SQLStr = " and Mid(" & by & "," & arr3 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSPFD_COINS_3M", "25")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSSTD_COINS_3M", "25")
                by = "MRX_TIER_LOCAT_MOSTD"
                SQLStr = " and Mid(" & by & "," & arr1 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSTD_COINS_1M", "25")
                SQLStr = " and Mid(" & by & "," & arr2 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSTD_COINS_2M", "25")
                SQLStr = " and Mid(" & by & "," & arr3 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSTD_COINS_3M", "25")
                by = "MRX_TIER_LOCAT_MOSPLT"
                SQLStr = " and Mid(" & by & "," & arr1 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSPFD_COINS_1M", "25")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSSTD_COINS_1M", "25")
                SQLStr = " and Mid(" & by & "," & arr2 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSPFD_COINS_2M", "25")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSSTD_COINS_2M", "25")
                SQLStr = " and Mid(" & by & "," & arr3 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSPFD_COINS_3M", "25")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSSTD_COINS_3M", "25")
                ' MRX_TIER_LOCAT_OON is tested only at characters 2 and 1. Its third character is
                ' never read here, and the result for the first character goes to the _OTHNUM
                ' column.
                by = "MRX_TIER_LOCAT_OON"
                SQLStr = " and Mid(" & by & "," & arr1 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_OONP_COINS_1M", "25")
                SQLStr = " and Mid(" & by & "," & arr3 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_OONP_COINS_OTHNUM", "25")
                by = "MRX_TIER_LOCAT_LTC"
                ' The LTC flag is compared as a whole string, not by character. Only a value of
                ' exactly '1' is filled here, and only '0' or null is cleared below.
                SQLStr = " and MRX_TIER_LOCAT_LTC = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_LTCP_COINS_1M", "25")
                by = "MRX_TIER_LOCAT_RSTD"
                ' In the clear pass, the same columns get vbNullString where the character is '0'
                ' or the flag column is null. A null flag makes Mid return null, so the explicit
                ' null test is what catches those rows. The fill and clear filters never overlap,
                ' so their order does not change the outcome. A character other than '0' or '1',
                ' or a flag too short for the position, matches neither pass and keeps its old
                ' value.
                SQLStr = " and (Mid(" & by & "," & arr1 & ") = '0' or " & by & " is Null)  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSTD_COINS_1M", vbNullString)
                SQLStr = " and (Mid(" & by & "," & arr2 & ") = '0' or " & by & " is Null)  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & Replace(SQLStr, "substr", "mid"), "MRX_TIER_RSTD_COINS_2M", vbNullString)
                SQLStr = " and (Mid(" & by & "," & arr3 & ") = '0' or " & by & " is Null)  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSTD_COINS_3M", vbNullString)
                by = "MRX_TIER_LOCAT_RSPLT"
                SQLStr = " and (Mid(" & by & "," & arr1 & ") = '0'  or " & by & " is Null)"
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSPFD_COINS_1M", vbNullString)
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSSTD_COINS_1M", vbNullString)
                SQLStr = " and (Mid(" & by & "," & arr2 & ") = '0' or " & by & " is Null)"
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSPFD_COINS_2M", vbNullString)
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSSTD_COINS_2M", vbNullString)
                SQLStr = " and (Mid(" & by & "," & arr3 & ") = '0'  or " & by & " is Null)"
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSPFD_COINS_3M", vbNullString)
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSSTD_COINS_3M", vbNullString)
                by = "MRX_TIER_LOCAT_MOSTD"
                SQLStr = " and (Mid(" & by & "," & arr1 & ") = '0'  or " & by & " is Null)"
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSTD_COINS_1M", vbNullString)
                SQLStr = " and (Mid(" & by & "," & arr2 & ") = '0'  or " & by & " is Null)"
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSTD_COINS_2M", vbNullString)
                SQLStr = " and (Mid(" & by & "," & arr3 & ") = '0'  or " & by & " is Null)"
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSTD_COINS_3M", vbNullString)
                by = "MRX_TIER_LOCAT_MOSPLT"
                SQLStr = " and (Mid(" & by & "," & arr1 & ") = '0'  or " & by & " is Null)"
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSPFD_COINS_1M", vbNullString)
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSSTD_COINS_1M", vbNullString)
                SQLStr = " and (Mid(" & by & "," & arr2 & ") = '0'  or " & by & " is Null)"
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSPFD_COINS_2M", vbNullString)
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSSTD_COINS_2M", vbNullString)
                SQLStr = " and (Mid(" & by & "," & arr3 & ") = '0' or " & by & " is Null)"
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSPFD_COINS_3M", vbNullString)
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSSTD_COINS_3M", vbNullString)
                by = "MRX_TIER_LOCAT_OON"
                SQLStr = " and (Mid(" & by & "," & arr1 & ") = '0'  or " & by & " is Null)"
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_OONP_COINS_1M", vbNullString)
                SQLStr = " and (Mid(" & by & "," & arr3 & ") = '0'  or " & by & " is Null)"
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_OONP_COINS_OTHNUM", vbNullString)
                by = "MRX_TIER_LOCAT_LTC"
                SQLStr = " and (MRX_TIER_LOCAT_LTC = '0'  or MRX_TIER_LOCAT_LTC is Null) "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_LTCP_COINS_1M", vbNullString)
            End If
        ElseIf sBenefitType = "2" And sCurrentFieldName = "MRX_AE_OOPTCS_APPLY" Then
            If sCostShareType = "1" Or sCostShareType = "2" Then
                ' Post rows are marked included for cost-share types "1" and "2" alike.
                SaveSQLToDatabaseRaw(sSecond, sThird, "MRX_TIER_POST_INCLUDES", "1")
            End If
            If sCostShareType = "1" Then
                ' For type "1", the post structure becomes "1" and both the coinsurance percentage
                ' and the copay amount are set to "". Other types leave these three columns
                ' untouched.
                SaveSQLToDatabaseRaw(sSecond, sThird, "MRX_TIER_POST_COST_STRUCT", "1")
                SaveSQLToDatabaseRaw(sSecond, sThird, "MRX_TIER_POST_COINS_PCT", "")
                SaveSQLToDatabaseRaw(sSecond, sThird, "MRX_TIER_POST_COPAY_AMT", "")
            End If
        ElseIf (sBenefitType = "3" Or sBenefitType = "4") And sCurrentFieldName = "MRX_ALT_PRE_ICL_COST_SHARE" Then
            ' Only benefit type "3" with a non-empty cost-share type marks tiers included. Benefit
            ' type "4" never sets MRX_TIER_INCLUDES in this branch.
            If sBenefitType = "3" And sCostShareType <> vbNullString Then
                SaveSQLToDatabaseRaw(sFirst, Criteria, "MRX_TIER_INCLUDES", "1")
            End If
            ' Here type "2" fills coinsurance (structure "1", value 25) and type "1" fills copay
            ' (structure "2", value "0.00"). This is the reverse of the MRX_AE branch above, where
            ' type "1" meant coinsurance. The per-character location tests are the same as in that
            ' branch.
            If sCostShareType = "2" Then
                SaveSQLToDatabaseRaw(sFirst, Criteria, "MRX_TIER_CSTSHR_STRUCT_TYPE", "1")
                by = "MRX_TIER_LOCAT_RSTD"
                SQLStr = " and Mid(" & by & "," & arr1 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSTD_COINS_1M", "25")
                SQLStr = " and Mid(" & by & "," & arr2 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSTD_COINS_2M", "25")
                SQLStr = " and Mid(" & by & "," & arr3 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSTD_COINS_3M", "25")
                by = "MRX_TIER_LOCAT_RSPLT"
                SQLStr = " and Mid(" & by & "," & arr1 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSPFD_COINS_1M", "25")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSSTD_COINS_1M", "25")
                SQLStr = " and Mid(" & by & "," & arr2 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSPFD_COINS_2M", "25")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSSTD_COINS_2M", "25")
                SQLStr = " and Mid(" & by & "," & arr3 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSPFD_COINS_3M", "25")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSSTD_COINS_3M", "25")
                by = "MRX_TIER_LOCAT_MOSTD"
                SQLStr = " and Mid(" & by & "," & arr1 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSTD_COINS_1M", "25")
                SQLStr = " and Mid(" & by & "," & arr2 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSTD_COINS_2M", "25")
                SQLStr = " and Mid(" & by & "," & arr3 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSTD_COINS_3M", "25")
                by = "MRX_TIER_LOCAT_MOSPLT"
                SQLStr = " and Mid(" & by & "," & arr1 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSPFD_COINS_1M", "25")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSSTD_COINS_1M", "25")
                SQLStr = " and Mid(" & by & "," & arr2 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSPFD_COINS_2M", "25")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSSTD_COINS_2M", "25")
                SQLStr = " and Mid(" & by & "," & arr3 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSPFD_COINS_3M", "25")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSSTD_COINS_3M", "25")
                by = "MRX_TIER_LOCAT_OON"
                SQLStr = " and Mid(" & by & "," & arr1 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_OONP_COINS_1M", "25")
                SQLStr = " and Mid(" & by & "," & arr3 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_OONP_COINS_OTHNUM", "25")
                by = "MRX_TIER_LOCAT_LTC"
                SQLStr = " and MRX_TIER_LOCAT_LTC = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_LTCP_COINS_1M", "25")
            ElseIf sCostShareType = "1" Then
                ' The copay fill mirrors the coinsurance fill above, column for column, writing
                ' "0.00" where the flag character is '1'.
                SaveSQLToDatabaseRaw(sFirst, Criteria, "MRX_TIER_CSTSHR_STRUCT_TYPE", "2")
                by = "MRX_TIER_LOCAT_RSTD"
                SQLStr = " and Mid(" & by & "," & arr1 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSTD_COPAY_1M", "0.00")
                SQLStr = " and Mid(" & by & "," & arr2 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSTD_COPAY_2M", "0.00")
                SQLStr = " and Mid(" & by & "," & arr3 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSTD_COPAY_3M", "0.00")
                by = "MRX_TIER_LOCAT_RSPLT"
                SQLStr = " and Mid(" & by & "," & arr1 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSPFD_COPAY_1M", "0.00")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSSTD_COPAY_1M", "0.00")
                SQLStr = " and Mid(" & by & "," & arr2 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSPFD_COPAY_2M", "0.00")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSSTD_COPAY_2M", "0.00")
                SQLStr = " and Mid(" & by & "," & arr3 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSPFD_COPAY_3M", "0.00")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_RSSTD_COPAY_3M", "0.00")
                by = "MRX_TIER_LOCAT_MOSTD"
                SQLStr = " and Mid(" & by & "," & arr1 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSTD_COPAY_1M", "0.00")
                SQLStr = " and Mid(" & by & "," & arr2 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSTD_COPAY_2M", "0.00")
                SQLStr = " and Mid(" & by & "," & arr3 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSTD_COPAY_3M", "0.00")
                by = "MRX_TIER_LOCAT_MOSPLT"
                SQLStr = " and Mid(" & by & "," & arr1 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSPFD_COPAY_1M", "0.00")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSSTD_COPAY_1M", "0.00")
                SQLStr = " and Mid(" & by & "," & arr2 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSPFD_COPAY_2M", "0.00")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSSTD_COPAY_2M", "0.00")
                SQLStr = " and Mid(" & by & "," & arr3 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSPFD_COPAY_3M", "0.00")
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_MOSSTD_COPAY_3M", "0.00")
                by = "MRX_TIER_LOCAT_OON"
                SQLStr = " and Mid(" & by & "," & arr1 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_OONP_COPAY_1M", "0.00")
                SQLStr = " and Mid(" & by & "," & arr3 & ") = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_OONP_COPAY_OTHNUM", "0.00")
                by = "MRX_TIER_LOCAT_LTC"
                SQLStr = " and MRX_TIER_LOCAT_LTC = '1'  "
                SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_LTCP_COPAY_1M", "0.00")
            End If
            ' This clearing block runs for every cost-share type, including an empty value or "3",
            ' after whichever fill ran above.
            Dim sTempCriteria As String = ""
            by = "MRX_TIER_LOCAT_RSTD"
            SQLStr = " and (Mid(" & by & "," & arr1 & ") = '0' or " & by & " is null) "
            ' This builds a wider clause for clearing the structure that was not chosen. A
            ' Criteria ending "... and MRX_TIER_ID NOT IN (select ...) " becomes "... and
            ' (MRX_TIER_ID NOT IN (select ...) or (Mid(MRX_TIER_LOCAT_RSTD,2,1) = '0' or
            ' MRX_TIER_LOCAT_RSTD is null)) ". Trim drops the leading space, and the Replace turns
            ' the leading "and" into "or"; it would also change any other lowercase "and" in
            ' SQLStr. A row then qualifies if its tier is not excluded or its flag character is
            ' off, while the plan, tier type and tier ID conditions still apply.
            sTempCriteria = Replace(Criteria, "and MRX_TIER_ID NOT IN", "and (MRX_TIER_ID NOT IN") & Trim(SQLStr).Replace("and", "or") & ") "
            ' The clause is chosen by cost-share type. With "1", coinsurance columns get the wide
            ' clause and copay columns get the narrow Criteria & SQLStr; with "2" it is the
            ' reverse; with any other value both get the narrow clause. Example with type "1" and
            ' RSTD flag "010" on a non-excluded tier: RSTD_COINS_1M is cleared, while
            ' RSTD_COPAY_1M keeps the 0.00 set above, because its character is '1'.
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSTD_COINS_1M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSTD_COPAY_1M", vbNullString)
            ' The DAILY columns take the wide clause for every cost-share type except "3". They
            ' are therefore cleared on non-excluded tiers even when the type is empty.
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType <> "3", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSTD_COPAY_DAILY", vbNullString)
            SQLStr = " and (Mid(" & by & "," & arr2 & ") = '0' or " & by & " is null) "
            sTempCriteria = Replace(Criteria, "and MRX_TIER_ID NOT IN", "and (MRX_TIER_ID NOT IN") & Trim(SQLStr).Replace("and", "or") & ") "
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSTD_COINS_2M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSTD_COPAY_2M", vbNullString)
            SQLStr = " and (Mid(" & by & "," & arr3 & ") ='0' or " & by & " is null) "
            sTempCriteria = Replace(Criteria, "and MRX_TIER_ID NOT IN", "and (MRX_TIER_ID NOT IN") & Trim(SQLStr).Replace("and", "or") & ") "
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSTD_COINS_3M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSTD_COPAY_3M", vbNullString)
            by = "MRX_TIER_LOCAT_RSPLT"
            SQLStr = " and (Mid(" & by & "," & arr1 & ") = '0' or " & by & " is null) "
            sTempCriteria = Replace(Criteria, "and MRX_TIER_ID NOT IN", "and (MRX_TIER_ID NOT IN") & Trim(SQLStr).Replace("and", "or") & ") "
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSPFD_COINS_1M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSSTD_COINS_1M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSPFD_COPAY_1M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSSTD_COPAY_1M", vbNullString)
            ' Daily columns are cleared only alongside the character-2 (arr1) test of each flag
            ' column. RSPLT and MOSPLT have two daily columns each.
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType <> "3", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSSTD_COPAY_DAILY", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType <> "3", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSPFD_COPAY_DAILY", vbNullString)
            SQLStr = " and (Mid(" & by & "," & arr2 & ") = '0' or " & by & " is null) "
            sTempCriteria = Replace(Criteria, "and MRX_TIER_ID NOT IN", "and (MRX_TIER_ID NOT IN") & Trim(SQLStr).Replace("and", "or") & ") "
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSPFD_COINS_2M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSSTD_COINS_2M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSPFD_COPAY_2M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSSTD_COPAY_2M", vbNullString)
            SQLStr = " and (Mid(" & by & "," & arr3 & ") = '0' or " & by & " is null) "
            sTempCriteria = Replace(Criteria, "and MRX_TIER_ID NOT IN", "and (MRX_TIER_ID NOT IN") & Trim(SQLStr).Replace("and", "or") & ") "
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSPFD_COINS_3M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSSTD_COINS_3M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSPFD_COPAY_3M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_RSSTD_COPAY_3M", vbNullString)
            by = "MRX_TIER_LOCAT_MOSTD"
            SQLStr = " and (Mid(" & by & "," & arr1 & ") = '0' or " & by & " is null) "
            sTempCriteria = Replace(Criteria, "and MRX_TIER_ID NOT IN", "and (MRX_TIER_ID NOT IN") & Trim(SQLStr).Replace("and", "or") & ") "
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSTD_COINS_1M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSTD_COPAY_1M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType <> "3", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSTD_COPAY_DAILY", vbNullString)
            SQLStr = " and (Mid(" & by & "," & arr2 & ") = '0' or " & by & " is null) "
            sTempCriteria = Replace(Criteria, "and MRX_TIER_ID NOT IN", "and (MRX_TIER_ID NOT IN") & Trim(SQLStr).Replace("and", "or") & ") "
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSTD_COINS_2M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSTD_COPAY_2M", vbNullString)
            SQLStr = " and (Mid(" & by & "," & arr3 & ") = '0' or " & by & " is null) "
            sTempCriteria = Replace(Criteria, "and MRX_TIER_ID NOT IN", "and (MRX_TIER_ID NOT IN") & Trim(SQLStr).Replace("and", "or") & ") "
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSTD_COINS_3M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSTD_COPAY_3M", vbNullString)
            by = "MRX_TIER_LOCAT_MOSPLT"
            SQLStr = " and (Mid(" & by & "," & arr1 & ")= '0' or " & by & " is null) "
            sTempCriteria = Replace(Criteria, "and MRX_TIER_ID NOT IN", "and (MRX_TIER_ID NOT IN") & Trim(SQLStr).Replace("and", "or") & ") "
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSPFD_COINS_1M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSSTD_COINS_1M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSPFD_COPAY_1M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSSTD_COPAY_1M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType <> "3", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSSTD_COPAY_DAILY", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType <> "3", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSPFD_COPAY_DAILY", vbNullString)
            SQLStr = " and (Mid(" & by & "," & arr2 & ") = '0' or " & by & " is null) "
            sTempCriteria = Replace(Criteria, "and MRX_TIER_ID NOT IN", "and (MRX_TIER_ID NOT IN") & Trim(SQLStr).Replace("and", "or") & ") "
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSPFD_COINS_2M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSSTD_COINS_2M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSPFD_COPAY_2M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSSTD_COPAY_2M", vbNullString)
            SQLStr = " and (Mid(" & by & "," & arr3 & ") = '0' or " & by & " is null) "
            sTempCriteria = Replace(Criteria, "and MRX_TIER_ID NOT IN", "and (MRX_TIER_ID NOT IN") & Trim(SQLStr).Replace("and", "or") & ") "
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSPFD_COINS_3M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSSTD_COINS_3M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSPFD_COPAY_3M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_MOSSTD_COPAY_3M", vbNullString)
            ' OON has no daily column and, as in the fill passes, only its characters 2 and 1 are
            ' cleared.
            by = "MRX_TIER_LOCAT_OON"
            SQLStr = " and (Mid(" & by & "," & arr1 & ")= '0' or " & by & " is null) "
            sTempCriteria = Replace(Criteria, "and MRX_TIER_ID NOT IN", "and (MRX_TIER_ID NOT IN") & Trim(SQLStr).Replace("and", "or") & ") "
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_OONP_COINS_1M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_OONP_COPAY_1M", vbNullString)
            SQLStr = " and (Mid(" & by & "," & arr3 & ") = '0' or " & by & " is null) "
            sTempCriteria = Replace(Criteria, "and MRX_TIER_ID NOT IN", "and (MRX_TIER_ID NOT IN") & Trim(SQLStr).Replace("and", "or") & ") "
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_OONP_COINS_OTHNUM", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_OONP_COPAY_OTHNUM", vbNullString)
            by = "MRX_TIER_LOCAT_LTC"
            ' The LTC test covers the whole column, so the wide version ends "... or
            ' (MRX_TIER_LOCAT_LTC = '0' or MRX_TIER_LOCAT_LTC is null)) ".
            SQLStr = " and (MRX_TIER_LOCAT_LTC = '0' or MRX_TIER_LOCAT_LTC is null) "
            sTempCriteria = Replace(Criteria, "and MRX_TIER_ID NOT IN", "and (MRX_TIER_ID NOT IN") & Trim(SQLStr).Replace("and", "or") & ") "
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "1", sTempCriteria, Criteria & SQLStr), "MRX_TIER_LTCP_COINS_1M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType = "2", sTempCriteria, Criteria & SQLStr), "MRX_TIER_LTCP_COPAY_1M", vbNullString)
            SaveSQLToDatabaseRaw(sFirst, If(sCostShareType <> "3", sTempCriteria, Criteria & SQLStr), "MRX_TIER_LTCP_COPAY_DAILY", vbNullString)
        ElseIf (sBenefitType = "3" Or sBenefitType = "4") And sCurrentFieldName = "MRX_ALT_CSTSHR_POST_OOPT" Then
            If sCostShareType = "1" Or sCostShareType = "2" Then
                ' The post-row branch for benefit types "3" and "4" marks rows included for
                ' cost-share types "1" and "2".
                SaveSQLToDatabaseRaw(sSecond, sThird, "MRX_TIER_POST_INCLUDES", "1")
            End If
            If sCostShareType = "1" Then
                ' Type "1" sets copay structure "2" with a "0.00" copay and an empty coinsurance.
                ' Type "2" empties all three, including the structure itself.
                SaveSQLToDatabaseRaw(sSecond, sThird, "MRX_TIER_POST_COST_STRUCT", "2")
                SaveSQLToDatabaseRaw(sSecond, sThird, "MRX_TIER_POST_COPAY_AMT", "0.00")
                SaveSQLToDatabaseRaw(sSecond, sThird, "MRX_TIER_POST_COINS_PCT", "")
            ElseIf sCostShareType = "2" Then
                SaveSQLToDatabaseRaw(sSecond, sThird, "MRX_TIER_POST_COST_STRUCT", "")
                SaveSQLToDatabaseRaw(sSecond, sThird, "MRX_TIER_POST_COPAY_AMT", "")
                SaveSQLToDatabaseRaw(sSecond, sThird, "MRX_TIER_POST_COINS_PCT", "")
            End If
        ElseIf sBenefitType = "4" And sCurrentFieldName = "MRX_ALT_PRE_ICL_COST_SHARE_MMP" And sCostShareType = "1" Then
            ' This branch requires cost-share type "1" in its own condition. like '%1%' matches a
            ' flag with '1' at any position, so one clause covers every position. Only four flag
            ' columns are handled. Rows whose flag has no '1', or is null, are not touched, and
            ' nothing is cleared.
            by = "MRX_TIER_LOCAT_RSTD"
            SQLStr = " and " & by & " like '%1%'"
            SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_COPAY_AMT_RSTD_MMPMIN", "0.00")
            SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_COPAY_AMT_RSTD_MMPMAX", "0.00")
            by = "MRX_TIER_LOCAT_OON"
            SQLStr = " and " & by & " like '%1%'"
            SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_COPAY_AMT_OON_MMPMIN", "0.00")
            SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_COPAY_AMT_OON_MMPMAX", "0.00")
            by = "MRX_TIER_LOCAT_LTC"
            SQLStr = " and " & by & " like '%1%'"
            SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_COPAY_AMT_LTC_MMPMIN", "0.00")
            SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_COPAY_AMT_LTC_MMPMAX", "0.00")
            by = "MRX_TIER_LOCAT_MOSTD"
            SQLStr = " and " & by & " like '%1%'"
            SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_COPAY_AMT_MSTD_MMPMIN", "0.00")
            SaveSQLToDatabaseRaw(sFirst, Criteria & SQLStr, "MRX_TIER_COPAY_AMT_MSTD_MMPMAX", "0.00")
        ElseIf sBenefitType = "4" And sCurrentFieldName = "MRX_ALT_CSTSHR_POST_OOPT_MMP" Then
            ' The MMP include value is copied from a PBPMRX_T row into PBPMRX_P. It is copied only
            ' when a tier number was given, so row 0 of the probe belongs to that tier. Appending
            ' vbNullString turns a DBNull column value into an empty string.
            If (sCostShareType = "1" Or sCostShareType = "2") And locNumberofTiers > 0 Then
                SaveSQLToDatabaseRaw(sSecond, sThird, "MRX_TIER_POST_INCLUDES_MMP", MyData.Tables("BASE").Rows(iRow)("MRX_TIER_INCLUDES_MMP") & vbNullString)
            End If
            If sCostShareType = "1" Then
                ' For type "1", both MMP copay limits on the post rows are set to "0.00". Type "2"
                ' only receives the include value above.
                SaveSQLToDatabaseRaw(sSecond, sThird, "MRX_TIER_POST_COPAY_AMT_MMPMAX", "0.00")
                SaveSQLToDatabaseRaw(sSecond, sThird, "MRX_TIER_POST_COPAY_AMT_MMPMIN", "0.00")
            End If
        End If
        ' The normal exit releases the probe data set, matching the early empty-result exit and
        ' the error path.
        MyData.Dispose()
        Exit Sub
errHandler:
        ' The exception is taken from Err before Dispose runs, so the object rethrown is the one
        ' raised by the failing statement.
        Dim errEx As Exception = Err.GetException()
        If MyData IsNot Nothing Then MyData.Dispose()
        Throw errEx
    End Sub

End Module
