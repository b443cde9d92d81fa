' Checks the value-based insurance design (VBID) Rx packages of the current plan against the
' regular Rx benefit and adds a warning for each rule a package breaks. ValidateRx_VBID loads four
' VBID tables for the current QID, then walks the package rows one by one. For each package it
' decides which phases apply from a flag string, then runs a fixed series of checks on that
' package's tier rows: allowed tiers, pharmacy locations, maximum cost sharing, post-OOP cost
' sharing, daily copays and the modified deductible. Each series has its own Try, so one failing
' check shows a message and the later checks still run.
Imports Microsoft.Office.Interop
Imports PBP2022.basPBPValidate.Validate_Elements
Partial Module basPBPValidate

    ''' <summary>
    ''' RxTables is read by position: index 0 holds the regular tier rows (looked up by
    ''' MRX_TIER_ID), 1 the alternative tier rows, and 2 the post-OOP tier rows (looked up by
    ''' MRX_TIER_POST_ID). Every warning goes through Fill_Warn_Array into errorcollection, together
    ''' with locvars and a screen label naming the package and tier.
    ''' </summary>
    Private Sub ValidateRx_VBID(locvars As Collection, ByRef errorcollection As Collection, RxTables As Array)
        ' A plan whose benefit type on the PBPMRX record is "1" gets no VBID checks at all.
        ' Appending vbNullString turns a DBNull cell into "", so the comparison does not throw.
        If (ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item("MRX_BENEFIT_TYPE") & vbNullString) = "1" Then Exit Sub
        Dim cntRx As Integer
        Dim cntTier As Integer
        ' Val turns a blank or non-numeric tier count into 0. With 0, every tier a package selects
        ' fails the "offered in the regular Rx benefit" test below.
        Dim FormularyTiers As Integer = CInt(Val(ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item("MRX_FORMULARY_TIERS_NUM") & vbNullString))
        Dim tiername As String = Nothing
        Dim GapRefBrandPCT As Double
        Dim Drug_Type As String
        Dim TierPhase As String
        Dim hasGap As Boolean
        Dim hasPhase1 As Boolean
        Dim hasPhase2 As Boolean
        Dim EppTierGroupsIcl As String
        Dim Tiervals As String
        Dim OldVal As String
        Dim NewVal As String
        ' These empty DataSets are replaced by the query results in the Try below.
        Dim Tiers As New DataSet()
        Dim OOPTiers As New DataSet()
        Dim GapTiers As New DataSet()
        Dim VBIDTiers As New DataSet()
        Try
            ' The QID is quoted with single quotes doubled so it stays a single SQL literal.
            ' Ordering by val(MRX_TIER_GROUP_ID) puts package rows in numeric group order, and
            ' cntRx later relies on that order. The tier queries split one table by
            ' MRX_TIER_TYPE_ID: type '1' rows go to GapTiers and type '3' rows go to VBIDTiers.
            Tiers = Transaction.OpenRecordset("SELECT * FROM PBPMRX_VBID WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "' order by val(MRX_TIER_GROUP_ID) asc", VBIDDataConn, Nothing)
            GapTiers = Transaction.OpenRecordset("SELECT * FROM PBPMRX_T_VBID WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "' and MRX_TIER_TYPE_ID = '1' order by val(MRX_TIER_GROUP_ID), val(MRX_TIER_ID) asc", VBIDDataConn, Nothing)
            VBIDTiers = Transaction.OpenRecordset("SELECT * FROM PBPMRX_T_VBID WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "' and MRX_TIER_TYPE_ID = '3' order by val(MRX_TIER_GROUP_ID), val(MRX_TIER_ID) asc", VBIDDataConn, Nothing)
            OOPTiers = Transaction.OpenRecordset("SELECT * FROM PBPMRX_P_VBID WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "' order by val(MRX_TIER_GROUP_ID), val(MRX_TIER_POST_ID) asc", VBIDDataConn, Nothing)
        Catch ex As Exception
            ' If any of the four loads fails, the user sees one message and no VBID check runs.
            Share.MsgBox("Error loading VBID Data")
            Exit Sub
        End Try
        If Tiers.Tables(0).Rows.Count > 0 Then
            ' Each row of Tiers is one package. The checks below use only that row and the tier
            ' rows whose group id matches it.
            For i = 0 To Tiers.Tables(0).Rows.Count - 1
                ' cntRx is the 1-based position of the package in the ordered Tiers table. Tier
                ' rows are matched to the package by comparing their MRX_TIER_GROUP_ID with this
                ' number, so group ids are expected to run 1, 2, 3 in order.
                cntRx = i + 1
                ' EppTierGroupsIcl is a string of "0"/"1" flags. Only positions 8 and 11 are read
                ' here.
                EppTierGroupsIcl = CStr(Tiers.Tables(0).Rows(i).Item("MRX_TIER_GRP_EHC") & vbNullString)
                Dim TierNotes As String = CStr(Tiers.Tables(0).Rows(i).Item("MRX_TIER_NOTES") & vbNullString)
                ' The note warnings apply only when the notes are empty and the flag string has
                ' content. A package with any note text passes both checks.
                If String.IsNullOrEmpty(TierNotes) AndAlso String.IsNullOrEmpty(EppTierGroupsIcl) = False Then
                    ' Mid is 1-based, so position 11 is the eleventh flag character. A string
                    ' shorter than 11 yields "" and raises no warning.
                    If Mid(EppTierGroupsIcl, 11, 1) = "1" Then Fill_Warn_Array(locvars, v.MRX_TIER_NOTES, "A note is required if ""Other CMS-Approved Disease State"" is selected as an applicable disease state.", errormsgtype, errorcollection, "VBID Package Notes - Package #" & cntRx)
                    If Mid(EppTierGroupsIcl, 8, 1) = "1" Then Fill_Warn_Array(locvars, v.MRX_TIER_NOTES, "A note is required if ""Mood Disorders"" is selected as an applicable disease state.", errormsgtype, errorcollection, "VBID Package Notes - Package #" & cntRx)
                End If
                ' The three phase flags are reset for each package, so one package's phases never
                ' carry over to the next.
                hasPhase2 = False : hasGap = False : hasPhase1 = False
                ' TierPhase is read by position: character 1 turns on hasPhase2 (post-OOP rows),
                ' character 2 turns on hasGap (type '1' rows), and character 3 turns on hasPhase1
                ' (type '3' rows). For example, "011" sets hasGap and hasPhase1, provided those
                ' tables are not empty.
                TierPhase = CStr(Tiers.Tables(0).Rows(i).Item("MRX_TIER_PHASE") & vbNullString)
                If TierPhase <> "" Then
                    ' The row-count test looks at the whole table for this QID, not at this
                    ' package's rows. A flag can therefore be True even when no tier row has this
                    ' package's group id; the loops below then simply find no match.
                    If Mid(TierPhase, 1, 1) = "1" And OOPTiers.Tables(0).Rows.Count > 0 Then
                        hasPhase2 = True
                    End If
                    If Mid(TierPhase, 2, 1) = "1" And GapTiers.Tables(0).Rows.Count > 0 Then
                        hasGap = True
                    End If
                    If Mid(TierPhase, 3, 1) = "1" And VBIDTiers.Tables(0).Rows.Count > 0 Then
                        hasPhase1 = True
                    End If
                End If
                ' Continue For skips only this package, so later packages are still
                ' examined.
                If hasPhase2 = False And hasGap = False And hasPhase1 = False Then Continue For
                ' A package with hasPhase1 on a plan whose benefit type is not "4" is warned once.
                ' hasPhase1 is then cleared, so none of the type '3' checks below run for that
                ' package.
                If (ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item("MRX_BENEFIT_TYPE") & vbNullString) <> "4" And hasPhase1 = True Then
                    Fill_Warn_Array(locvars, "MRX_TIER_PHASE", "Only Enhanced Alternative plans may offer Gap Coverage.", errormsgtype, errorcollection, "VBID Package Setup - Package #" & cntRx)
                    hasPhase1 = False
                End If
                ' This block checks the tier-selection strings of the package. Within each string,
                ' position 1 stands for tier 7 and position j (from 2 on) stands for tier j-1.
                Try
                    ' The _ICL selection string is checked only when hasGap is set, and only when
                    ' the string is not blank.
                    If hasGap = True AndAlso (Tiers.Tables(0).Rows(i).Item("MRX_GROUP_TIERS_ICL") & vbNullString) <> "" Then
                        Tiervals = Tiers.Tables(0).Rows(i).Item("MRX_GROUP_TIERS_ICL")
                        ' Worked example: Tiervals "0110000" with FormularyTiers 1. At j=2 tier 1
                        ' is allowed; at j=3 tier 2 exceeds 1 and is warned.
                        For j = 2 To Tiervals.Length
                            If Mid(Tiervals, j, 1) = "1" Then
                                If j - 1 > FormularyTiers Then Fill_Warn_Array(locvars, "MRX_GROUP_TIERS_ICL", "Tier " & j - 1 & " can only be selected for Package " & cntRx & " if that tier is offered in the regular Rx benefit.", errormsgtype, errorcollection, "VBID - Package Tiers - Pre-ICL - Package #" & cntRx)
                            End If
                        Next
                        ' Position 1 is treated as tier 7. When it is "1", the warning fires
                        ' whenever the regular benefit offers fewer than 7 tiers.
                        If Mid(Tiervals, 1, 1) = "1" Then
                            If 7 > FormularyTiers Then Fill_Warn_Array(locvars, "MRX_GROUP_TIERS_ICL", "Tier 7 can only be selected for Package " & cntRx & " if that tier is offered in the regular Rx benefit.", errormsgtype, errorcollection, "VBID - Package Tiers - Pre-ICL - Package #" & cntRx)
                        End If
                    End If
                    ' The _GAP selection string is checked under hasPhase1, using the same
                    ' position-to-tier mapping as the _ICL string.
                    If hasPhase1 = True AndAlso (Tiers.Tables(0).Rows(i).Item("MRX_GROUP_TIERS_GAP") & vbNullString) <> "" Then
                        Tiervals = Tiers.Tables(0).Rows(i).Item("MRX_GROUP_TIERS_GAP")
                        For j = 2 To Tiervals.Length
                            If Mid(Tiervals, j, 1) = "1" Then
                                If j - 1 > FormularyTiers Then Fill_Warn_Array(locvars, "MRX_GROUP_TIERS_GAP", "Tier " & j - 1 & " can only be selected for Package " & cntRx & " if that tier is offered in the regular Rx benefit.", errormsgtype, errorcollection, "VBID - Package Tiers - Gap - Package #" & cntRx)
                            End If
                        Next
                        If Mid(Tiervals, 1, 1) = "1" Then
                            If 7 > FormularyTiers Then Fill_Warn_Array(locvars, "MRX_GROUP_TIERS_GAP", "Tier 7 can only be selected for Package " & cntRx & " if that tier is offered in the regular Rx benefit.", errormsgtype, errorcollection, "VBID - Package Tiers - Gap - Package #" & cntRx)
                        End If
                    End If
                    ' The _OOP selection string is checked under hasPhase2, using the same
                    ' position-to-tier mapping.
                    If hasPhase2 = True AndAlso (Tiers.Tables(0).Rows(i).Item("MRX_GROUP_TIERS_OOP") & vbNullString) <> "" Then
                        Tiervals = Tiers.Tables(0).Rows(i).Item("MRX_GROUP_TIERS_OOP")
                        For j = 2 To Tiervals.Length
                            If Mid(Tiervals, j, 1) = "1" Then
                                If j - 1 > FormularyTiers Then Fill_Warn_Array(locvars, "MRX_GROUP_TIERS_OOP", "Tier " & j - 1 & " can only be selected for Package " & cntRx & " if that tier is offered in the regular Rx benefit.", errormsgtype, errorcollection, "VBID - Package Tiers - OOP - Package #" & cntRx)
                            End If
                        Next
                        If Mid(Tiervals, 1, 1) = "1" Then
                            If 7 > FormularyTiers Then Fill_Warn_Array(locvars, "MRX_GROUP_TIERS_OOP", "Tier 7 can only be selected for Package " & cntRx & " if that tier is offered in the regular Rx benefit.", errormsgtype, errorcollection, "VBID - Package Tiers - OOP - Package #" & cntRx)
                        End If
                    End If
                Catch
                    ' Any exception in the tier-string checks shows this message, and validation
                    ' goes on with the location checks for the same package.
                    Share.MsgBox("Error validating VBID tier selections")
                End Try

                ' These are the regular-benefit location columns. The matching VBID column for
                ' each one is the same name with "_VB" appended.
                Dim locFields() As String = New String() {"MRX_TIER_LOCAT_RSTD", "MRX_TIER_LOCAT_RSPLT", "MRX_TIER_LOCAT_MOSTD", "MRX_TIER_LOCAT_MOSPLT", "MRX_TIER_LOCAT_OON", "MRX_TIER_LOCAT_LTC"}
                ' NameString is followed by the tier number in every message below, for example "
                ' Package #2/Tier #3".
                Dim NameString As String = " Package #" & cntRx & "/Tier #"
                Try
                    ' This block checks pharmacy locations for type '1' tier rows. A VBID tier may
                    ' not turn on a supply flag that is "0" in the matching regular tier, and it
                    ' must select at least one location.
                    If hasGap = True Then
                        For l = 0 To GapTiers.Tables(0).Rows.Count - 1
                            ' The group id cell is a string and cntRx is an Integer. Only rows of
                            ' the current package pass this test.
                            If (GapTiers.Tables(0).Rows(l).Item("MRX_TIER_GROUP_ID") & vbNullString) = cntRx Then
                                ' CInt throws on a blank tier id. The Catch below then ends this
                                ' location block for the package.
                                cntTier = CInt((GapTiers.Tables(0).Rows(l).Item("MRX_TIER_ID") & vbNullString))
                                Dim hasLoc As Boolean = False
                                ' The regular tier row is looked up by MRX_TIER_ID in RxTables(0).
                                ' The location checks run only when exactly one row matches; with
                                ' zero or several matches the tier is skipped, including the "at
                                ' least one location" check.
                                Dim tierTypeRows() As DataRow = RxTables(0).select("MRX_TIER_ID = '" & cntTier & "'")
                                If tierTypeRows.Length = 1 Then
                                    For x = 0 To locFields.Length - 1
                                        ' OldVal and NewVal are "0"/"1" flag strings for one
                                        ' location, compared position by position.
                                        OldVal = CStr(tierTypeRows(0).Item(locFields(x)) & vbNullString)
                                        NewVal = CStr(GapTiers.Tables(0).Rows(l).Item(locFields(x) & "_VB") & vbNullString)
                                        ' hasLoc becomes True as soon as any of the six _VB fields
                                        ' contains a "1".
                                        If NewVal.Contains("1") Then hasLoc = True
                                        ' When either string is blank, the position comparison is
                                        ' skipped, but the "1" found above still counts toward
                                        ' hasLoc.
                                        If Not (OldVal = "" Or NewVal = "") Then
                                            ' Only positions up to the length of the regular
                                            ' string are compared. Where NewVal is shorter, Mid
                                            ' returns "" and no warning follows.
                                            For j = 1 To OldVal.Length
                                                ' A warning is raised only where the regular tier
                                                ' has "0" and the VBID tier has "1". Worked example:
                                                ' OldVal "010" and NewVal "110" warn at j=1.
                                                If Mid(OldVal, j, 1) = "0" AndAlso Mid(NewVal, j, 1) = "1" Then
                                                    ' The supply label depends on the length of the
                                                    ' regular string. Length 1 means 1-month. Length 2
                                                    ' means position 1 is "Other Day" and position 2 is
                                                    ' 1-month. Length 3 means 3-month, 1-month and
                                                    ' 2-month for positions 1, 2 and 3. So j=1 in "010"
                                                    ' is labelled 3-month.
                                                    Select Case OldVal.Length
                                                        Case 1
                                                            tiername = "1-month"
                                                        Case 2
                                                            Select Case j
                                                                Case 1
                                                                    tiername = "Other Day"
                                                                Case 2
                                                                    tiername = "1-month"
                                                            End Select
                                                        Case 3
                                                            Select Case j
                                                                Case 1
                                                                    tiername = "3-month"
                                                                Case 2
                                                                    tiername = "1-month"
                                                                Case 3
                                                                    tiername = "2-month"
                                                            End Select
                                                    End Select
                                                    Fill_Warn_Array(locvars, locFields(x) & "_VB", tiername & " supply can only be selected if it is offered in the regular Rx benefit." & NameString & cntTier, errormsgtype, errorcollection, "VBID - Tier Locations - Pre-ICL" & NameString & cntTier)
                                                End If
                                            Next j
                                        End If
                                    Next x
                                    ' The "no location selected" warning is given no field name,
                                    ' only a message and a label.
                                    If hasLoc = False Then
                                        Fill_Warn_Array(locvars, , "At least one pharmacy location must be selected for" & NameString & cntTier, errormsgtype, errorcollection, "VBID - Tier Locations - Pre-ICL" & NameString & cntTier)
                                    End If
                                End If
                            End If
                        Next
                    End If
                Catch
                    ' A failure here stops the location checks for the remaining type '1' rows of
                    ' this package, but the type '3' location block still runs.
                    Share.MsgBox("Error validating VBID Pre-ICL locations")
                End Try

                Try
                    ' This block repeats the location checks for type '3' rows under hasPhase1,
                    ' with labels reading "Gap". It compares against the same regular table,
                    ' RxTables(0).
                    If hasPhase1 = True Then
                        For l = 0 To VBIDTiers.Tables(0).Rows.Count - 1
                            If (VBIDTiers.Tables(0).Rows(l).Item("MRX_TIER_GROUP_ID") & vbNullString) = cntRx Then
                                cntTier = CInt((VBIDTiers.Tables(0).Rows(l).Item("MRX_TIER_ID") & vbNullString))
                                Dim hasLoc As Boolean = False
                                ' The regular tier is again taken from RxTables(0), not from the
                                ' alternative table used by the cost-sharing block for these rows.
                                Dim tierTypeRows() As DataRow = RxTables(0).select("MRX_TIER_ID = '" & cntTier & "'")
                                If tierTypeRows.Length = 1 Then
                                    For x = 0 To locFields.Length - 1
                                        OldVal = CStr(tierTypeRows(0).Item(locFields(x)) & vbNullString)
                                        NewVal = CStr(VBIDTiers.Tables(0).Rows(l).Item(locFields(x) & "_VB") & vbNullString)
                                        If NewVal.Contains("1") Then hasLoc = True
                                        If Not (OldVal = "" Or NewVal = "") Then
                                            For j = 1 To OldVal.Length
                                                If Mid(OldVal, j, 1) = "0" AndAlso Mid(NewVal, j, 1) = "1" Then
                                                    Select Case OldVal.Length
                                                        Case 1
                                                            tiername = "1-month"
                                                        Case 2
                                                            Select Case j
                                                                Case 1
                                                                    tiername = "Other Day"
                                                                Case 2
                                                                    tiername = "1-month"
                                                            End Select
                                                        Case 3
                                                            Select Case j
                                                                Case 1
                                                                    tiername = "3-month"
                                                                Case 2
                                                                    tiername = "1-month"
                                                                Case 3
                                                                    tiername = "2-month"
                                                            End Select
                                                    End Select
                                                    Fill_Warn_Array(locvars, locFields(x) & "_VB", tiername & " supply can only be selected if it is offered in the regular Rx benefit." & NameString & cntTier, errormsgtype, errorcollection, "VBID - Tier Locations - Gap" & NameString & cntTier)
                                                End If
                                            Next j
                                        End If
                                    Next x
                                    If hasLoc = False Then
                                        Fill_Warn_Array(locvars, , "At least one pharmacy location must be selected for" & NameString & cntTier, errormsgtype, errorcollection, "VBID - Tier Locations - Gap" & NameString & cntTier)
                                    End If
                                End If
                            End If
                        Next
                    End If
                Catch
                    Share.MsgBox("Error validating VBID Gap locations")
                End Try

                ' New String(20) holds 21 names, indices 0 to 20. The Select Case ranges below
                ' depend on this order: 0–8 are retail, 9 and 10 are out-of-network, 11–19 are
                ' mail-order, and 20 is LTC.
                Dim costshareFields As String() = New String(20) {"MRX_TIER_RSTD_COINS_1M",
                                                                   "MRX_TIER_RSTD_COINS_2M",
                                                                   "MRX_TIER_RSTD_COINS_3M",
                                                                   "MRX_TIER_RSSTD_COINS_1M",
                                                                   "MRX_TIER_RSSTD_COINS_2M",
                                                                   "MRX_TIER_RSSTD_COINS_3M",
                                                                   "MRX_TIER_RSPFD_COINS_1M",
                                                                   "MRX_TIER_RSPFD_COINS_2M",
                                                                   "MRX_TIER_RSPFD_COINS_3M",
                                                                   "MRX_TIER_OONP_COINS_1M",
                                                                   "MRX_TIER_OONP_COINS_OTHNUM",
                                                                   "MRX_TIER_MOSTD_COINS_1M",
                                                                   "MRX_TIER_MOSTD_COINS_2M",
                                                                   "MRX_TIER_MOSTD_COINS_3M",
                                                                   "MRX_TIER_MOSPFD_COINS_1M",
                                                                   "MRX_TIER_MOSPFD_COINS_2M",
                                                                   "MRX_TIER_MOSPFD_COINS_3M",
                                                                   "MRX_TIER_MOSSTD_COINS_1M",
                                                                   "MRX_TIER_MOSSTD_COINS_2M",
                                                                   "MRX_TIER_MOSSTD_COINS_3M",
                                                                   "MRX_TIER_LTCP_COINS_1M"}
                ' copayFields must stay index-aligned with costshareFields, because one index j
                ' gives the same location and supply in both arrays.
                Dim copayFields As String() = New String(20) {"MRX_TIER_RSTD_COPAY_1M",
                                                                "MRX_TIER_RSTD_COPAY_2M",
                                                                "MRX_TIER_RSTD_COPAY_3M",
                                                                "MRX_TIER_RSSTD_COPAY_1M",
                                                                "MRX_TIER_RSSTD_COPAY_2M",
                                                                "MRX_TIER_RSSTD_COPAY_3M",
                                                                "MRX_TIER_RSPFD_COPAY_1M",
                                                                "MRX_TIER_RSPFD_COPAY_2M",
                                                                "MRX_TIER_RSPFD_COPAY_3M",
                                                                "MRX_TIER_OONP_COPAY_1M",
                                                                "MRX_TIER_OONP_COPAY_OTHNUM",
                                                                "MRX_TIER_MOSTD_COPAY_1M",
                                                                "MRX_TIER_MOSTD_COPAY_2M",
                                                                "MRX_TIER_MOSTD_COPAY_3M",
                                                                "MRX_TIER_MOSPFD_COPAY_1M",
                                                                "MRX_TIER_MOSPFD_COPAY_2M",
                                                                "MRX_TIER_MOSPFD_COPAY_3M",
                                                                "MRX_TIER_MOSSTD_COPAY_1M",
                                                                "MRX_TIER_MOSSTD_COPAY_2M",
                                                                "MRX_TIER_MOSSTD_COPAY_3M",
                                                                "MRX_TIER_LTCP_COPAY_1M"}
                ' x=0 walks the copay names and x=1 the coinsurance names. The x value decides
                ' whether a label ends in "Copayment" or "Coinsurance".
                Dim costshareArrays As Array() = New Array() {copayFields, costshareFields}
                Try
                    ' For type '1' rows, each VBID maximum must not exceed the regular tier's
                    ' value in the same column.
                    If hasGap = True Then
                        For l = 0 To GapTiers.Tables(0).Rows.Count - 1
                            If (GapTiers.Tables(0).Rows(l).Item("MRX_TIER_GROUP_ID") & vbNullString) = cntRx Then
                                cntTier = CInt((GapTiers.Tables(0).Rows(l).Item("MRX_TIER_ID") & vbNullString))
                                ' As in the location checks, the tier is compared only when
                                ' exactly one row in RxTables(0) has its tier id.
                                Dim tierTypeRows() As DataRow = RxTables(0).select("MRX_TIER_ID = '" & cntTier & "'")
                                If tierTypeRows.Length = 1 Then
                                    For x = 0 To costshareArrays.Length - 1
                                        For j = 0 To costshareArrays(x).Length - 1
                                            ' OldVal is read from the regular column name exactly
                                            ' as listed in the arrays.
                                            OldVal = CStr(tierTypeRows(0).Item(costshareArrays(x)(j)) & vbNullString)
                                            ' The VBID column name is derived from the regular
                                            ' one: "OTHNUM" becomes "OTH" and "_MAX" is appended.
                                            ' For example, MRX_TIER_OONP_COPAY_OTHNUM becomes
                                            ' MRX_TIER_OONP_COPAY_OTH_MAX, and
                                            ' MRX_TIER_RSTD_COPAY_1M becomes
                                            ' MRX_TIER_RSTD_COPAY_1M_MAX.
                                            NewVal = CStr(GapTiers.Tables(0).Rows(l).Item(costshareArrays(x)(j).replace("OTHNUM", "OTH") & "_MAX") & vbNullString)
                                            ' If either side is blank, the pair is not compared.
                                            If OldVal = "" Or NewVal = "" Then
                                            Else
                                                ' Values are compared numerically with Val. A
                                                ' maximum of 10 against a regular 10 passes; 15
                                                ' against 10 is warned. The Continue For here only
                                                ' moves to the next j.
                                                If Val(NewVal) <= Val(OldVal) Then
                                                    Continue For
                                                Else
                                                    ' The location label is chosen from the index j.
                                                    ' Indices 9, 10 and 20 share one label that already
                                                    ' names LTC cost sharing.
                                                    Select Case j
                                                        Case 0 To 8
                                                            tiername = "Retail "
                                                        Case 9, 10, 20
                                                            tiername = "Out-of-Network and LTC Cost-Sharing "
                                                        Case 11 To 19
                                                            tiername = "Mail-Order "
                                                    End Select
                                                    ' Because that shared label contains "LTC", it gets
                                                    ' no "Copayment" or "Coinsurance" suffix; retail and
                                                    ' mail-order labels do.
                                                    If x = 0 And Not tiername.Contains("LTC") Then
                                                        tiername = tiername & "Copayment"
                                                    ElseIf x = 1 And Not tiername.Contains("LTC") Then
                                                        tiername = tiername & "Coinsurance"
                                                    End If
                                                    Fill_Warn_Array(locvars, costshareArrays(x)(j).replace("OTHNUM", "OTH") & "_MAX", "The maximum cost-sharing amount must be equal to or less than the cost sharing entered in the regular Rx benefit." & NameString & cntTier, errormsgtype, errorcollection, "VBID - " & tiername & " - Pre-ICL" & NameString & cntTier)
                                                End If
                                            End If
                                        Next j
                                    Next x
                                End If
                            End If
                        Next l
                    End If
                Catch ex As Exception
                    ' On failure the generic message is followed by the exception text, and the
                    ' remaining Pre-ICL cost checks for this package are dropped.
                    Share.MsgBox("Error validating VBID Pre-ICL cost sharing")
                    Share.MsgBox(ex.Message)
                End Try

                Try
                    ' For type '3' rows, the comparison base depends on the PBPMRX record. When
                    ' MRX_ALT_GAP_COVG_YN is "1" and MRX_ALT_COV_LMT_YN is not "3", the VBID
                    ' maximums are compared with the alternative tier in RxTables(1). Otherwise
                    ' they are compared with a fixed coinsurance percentage.
                    If hasPhase1 = True Then
                        Dim altTierRows() As DataRow
                        For l = 0 To VBIDTiers.Tables(0).Rows.Count - 1
                            If (VBIDTiers.Tables(0).Rows(l).Item("MRX_TIER_GROUP_ID") & vbNullString) = cntRx Then
                                cntTier = CInt((VBIDTiers.Tables(0).Rows(l).Item("MRX_TIER_ID") & vbNullString))
                                ' The alternative tier rows are looked up once per tier. The Else
                                ' branch below also uses them to find the drug type.
                                altTierRows = RxTables(1).select("MRX_TIER_ID = '" & cntTier & "'")
                                ' & binds tighter than = in Visual Basic, so each cell is first
                                ' turned into a string and then compared.
                                If ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item("MRX_ALT_GAP_COVG_YN") & vbNullString = "1" And ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item("MRX_ALT_COV_LMT_YN") & vbNullString <> "3" Then
                                    If altTierRows.Length = 1 Then
                                        ' This is the same copay and coinsurance walk as in the
                                        ' Pre-ICL block, but OldVal comes from the alternative
                                        ' tier row.
                                        For x = 0 To costshareArrays.Length - 1
                                            For j = 0 To costshareArrays(x).Length - 1
                                                OldVal = CStr(altTierRows(0).Item(costshareArrays(x)(j)) & vbNullString)
                                                NewVal = CStr(VBIDTiers.Tables(0).Rows(l).Item(costshareArrays(x)(j).replace("OTHNUM", "OTH") & "_MAX") & vbNullString)
                                                If OldVal = "" Or NewVal = "" Then
                                                Else
                                                    If Val(NewVal) <= Val(OldVal) Then
                                                        Continue For
                                                    Else
                                                        Select Case j
                                                            Case 0 To 8
                                                                tiername = "Retail "
                                                            Case 9, 10, 20
                                                                tiername = "Out-of-Network and LTC Cost-Sharing "
                                                            Case 11 To 19
                                                                tiername = "Mail-Order "
                                                        End Select
                                                        If x = 0 And Not tiername.Contains("LTC") Then
                                                            tiername = tiername & "Copayment"
                                                        ElseIf x = 1 And Not tiername.Contains("LTC") Then
                                                            tiername = tiername & "Coinsurance"
                                                        End If
                                                        Fill_Warn_Array(locvars, costshareArrays(x)(j).replace("OTHNUM", "OTH") & "_MAX", "The maximum cost-sharing amount must be equal to or less than the cost-sharing entered in the regular Rx benefit." & NameString & cntTier, errormsgtype, errorcollection, "VBID - " & tiername & " - Gap" & NameString & cntTier)
                                                    End If
                                                End If
                                            Next j
                                        Next x
                                    End If
                                Else
                                    ' When the alternative comparison does not apply, a reference
                                    ' percentage is built from which drugs the tier covers. The
                                    ' percentage is then the upper limit for every coinsurance
                                    ' maximum of the tier.
                                    Dim RefBrand As String = Nothing
                                    Dim RefGen As String = Nothing
                                    ' A non-blank MRX_TIER_PART_DRUGS_VB decides the drug flags:
                                    ' "2" means brand only, "3" means brand and generic, and any
                                    ' other value means generic only.
                                    Dim GapRefBrand As String = CStr(VBIDTiers.Tables(0).Rows(l).Item("MRX_TIER_PART_DRUGS_VB") & vbNullString)
                                    Drug_Type = Nothing
                                    ' The drug type is taken from the single alternative tier row.
                                    ' If there is no alternative row, it falls back to the first
                                    ' regular tier row with the same id. With more than one
                                    ' alternative row it stays Nothing.
                                    If altTierRows.Length = 1 Then
                                        Drug_Type = CStr(altTierRows(0).Item("MRX_TIER_DRUG_TYPE") & vbNullString)
                                    ElseIf altTierRows.Length = 0 Then
                                        altTierRows = RxTables(0).select("MRX_TIER_ID = '" & cntTier & "'")
                                        If altTierRows.Length > 0 Then
                                            Drug_Type = CStr(altTierRows(0).Item("MRX_TIER_DRUG_TYPE") & vbNullString)
                                        End If
                                    End If
                                    ' A string compared with Nothing treats "" as equal to
                                    ' Nothing, so a blank MRX_TIER_PART_DRUGS_VB falls through to
                                    ' the drug type.
                                    If GapRefBrand <> Nothing Then
                                        If GapRefBrand = "2" Then
                                            RefBrand = "1"
                                            RefGen = "0"
                                        ElseIf GapRefBrand = "3" Then
                                            RefBrand = "1"
                                            RefGen = "1"
                                        Else
                                            RefBrand = "0"
                                            RefGen = "1"
                                        End If
                                    ElseIf Drug_Type <> Nothing Then
                                        ' In the drug-type string, character 2 is the brand flag
                                        ' and character 1 the generic flag.
                                        RefBrand = If(Mid(Drug_Type, 2, 1), "")
                                        RefGen = Mid(Drug_Type, 1, 1)
                                    Else
                                        RefBrand = "0"
                                        RefGen = "0"
                                    End If
                                    ' If brand drugs are included, the limit is 15; if only
                                    ' generic drugs are included, it is 50. With neither flag, the
                                    ' Continue For skips to the next tier row. For example,
                                    ' PART_DRUGS_VB "3" gives 15, so a coinsurance maximum of 20
                                    ' is warned.
                                    If InStr(RefBrand, "1", CompareMethod.Binary) > 0 Then
                                        GapRefBrandPCT = 15
                                    ElseIf InStr(RefGen, "1", CompareMethod.Binary) > 0 Then
                                        GapRefBrandPCT = 50
                                    Else : Continue For
                                    End If
                                    ' Only the coinsurance names, costshareArrays(1), are checked
                                    ' against the percentage. Copay maximums are not checked in
                                    ' this branch.
                                    For x = 0 To costshareArrays(1).Length - 1
                                        ' OldVal is the percentage as text, so it is never blank,
                                        ' and the blank test only skips empty VBID maximums.
                                        OldVal = CStr(GapRefBrandPCT)
                                        NewVal = CStr(VBIDTiers.Tables(0).Rows(l).Item(costshareArrays(1)(x).replace("OTHNUM", "OTH") & "_MAX") & vbNullString)
                                        If OldVal = "" Or NewVal = "" Then
                                        Else
                                            If Val(NewVal) <= Val(OldVal) Then
                                                Continue For
                                            Else
                                                ' The index ranges match the field order of the
                                                ' array, so a label always exists for indices 0 to
                                                ' 20.
                                                Select Case x
                                                    Case 0 To 8
                                                        tiername = "Retail "
                                                    Case 9, 10, 20
                                                        tiername = "Out-of-Network and LTC Cost-Sharing "
                                                    Case 11 To 19
                                                        tiername = "Mail-Order "
                                                End Select
                                                ' Here the suffix is added to every label, including
                                                ' the out-of-network/LTC one.
                                                tiername = tiername & "Coinsurance"
                                                Fill_Warn_Array(locvars, costshareArrays(1)(x).replace("OTHNUM", "OTH") & "_MAX", "The maximum cost-sharing amount must be equal to or less than the cost sharing entered in the regular Rx benefit." & NameString & cntTier, errormsgtype, errorcollection, "VBID - " & tiername & " - Gap" & NameString & cntTier)
                                            End If
                                        End If
                                    Next x
                                End If
                            End If
                        Next l
                    End If
                Catch
                    Share.MsgBox("Error validating VBID Gap cost sharing")
                End Try

                Try
                    ' For post-OOP rows, the copay and coinsurance maximums are compared with the
                    ' regular post-OOP tier. The coinsurance maximum also has a fixed cap of 5.
                    If hasPhase2 = True Then
                        For l = 0 To OOPTiers.Tables(0).Rows.Count - 1
                            If (OOPTiers.Tables(0).Rows(l).Item("MRX_TIER_GROUP_ID") & vbNullString) = cntRx Then
                                ' Post-OOP rows carry MRX_TIER_POST_ID rather than MRX_TIER_ID, so
                                ' both the tier number and the lookup use that column.
                                cntTier = CInt((OOPTiers.Tables(0).Rows(l).Item("MRX_TIER_POST_ID") & vbNullString))
                                ' This row is matched in RxTables(2) by post id. With zero or
                                ' several matches, the tier is skipped.
                                Dim altTierRows() As DataRow = RxTables(2).select("MRX_TIER_POST_ID = '" & cntTier & "'")
                                If altTierRows.Length = 1 Then
                                    ' A copay maximum above the regular post-OOP copay amount is
                                    ' warned, and blanks on either side are skipped.
                                    OldVal = CStr(altTierRows(0).Item("MRX_TIER_POST_COPAY_AMT") & vbNullString)
                                    NewVal = CStr(OOPTiers.Tables(0).Rows(l).Item("MRX_TIER_POST_COPAY_MAX") & vbNullString)
                                    If OldVal = "" Or NewVal = "" Then
                                    Else
                                        If Val(NewVal) <= Val(OldVal) Then
                                        Else
                                            Fill_Warn_Array(locvars, "MRX_TIER_POST_COPAY_MAX", "The maximum cost-sharing amount must be equal to or less than the cost sharing entered in the regular Rx benefit." & NameString & cntTier, errormsgtype, errorcollection, "VBID - Post-OOP Threshold Cost-Sharing" & NameString & cntTier)
                                        End If
                                    End If
                                    ' OldVal and NewVal are reused for the coinsurance pair after
                                    ' the copay pair has been handled.
                                    OldVal = CStr(altTierRows(0).Item("MRX_TIER_POST_COINS_PCT") & vbNullString)
                                    NewVal = CStr(OOPTiers.Tables(0).Rows(l).Item("MRX_TIER_POST_COINS_MAX") & vbNullString)
                                    ' The comparison with the regular percentage takes precedence.
                                    ' Only when that warning does not fire is the cap of 5
                                    ' applied, so at most one coinsurance warning is given per
                                    ' tier.
                                    If Not (OldVal = "" Or NewVal = "") AndAlso Val(NewVal) > Val(OldVal) Then
                                        Fill_Warn_Array(locvars, "MRX_TIER_POST_COINS_MAX", "The maximum cost-sharing amount must be equal to or less than the cost sharing entered in the regular Rx benefit." & NameString & cntTier, errormsgtype, errorcollection, "VBID - Post-OOP Threshold Cost-Sharing" & NameString & cntTier)
                                    ElseIf Val(NewVal) > 5 Then
                                        Fill_Warn_Array(locvars, "MRX_TIER_POST_COINS_MAX", "The maximum coinsurance value must be equal to or less than 5%" & NameString & cntTier, errormsgtype, errorcollection, "VBID - Post-OOP Threshold Cost-Sharing" & NameString & cntTier)
                                    End If
                                End If
                            End If
                        Next l
                    End If
                Catch
                    Share.MsgBox("Error validating VBID Post-OOP cost sharing")
                End Try

                ' These arrays are sized 0 to 7, but only indices 1 to 7 are filled and used.
                ' Index x names, in order, the daily copay column (Fields1), the 1-month copay
                ' maximum (Fields2) and the 1-month day count (Fields3) for one location.
                Dim Fields1(7) As String
                Dim Fields2(7) As String
                Dim Fields3(7) As String
                ' Entries 1–6 are retail and mail-order locations and entry 7 is LTC; that split
                ' drives the label chosen below.
                Fields1(1) = "MRX_TIER_RSTD_COPAY_DAILY_VB"
                Fields1(2) = "MRX_TIER_RSPFD_COPAY_DAILY_VB"
                Fields1(3) = "MRX_TIER_RSSTD_COPAY_DAILY_VB"
                Fields1(4) = "MRX_TIER_MOSTD_COPAY_DAILY_VB"
                Fields1(5) = "MRX_TIER_MOSPFD_COPAY_DAILY_VB"
                Fields1(6) = "MRX_TIER_MOSSTD_COPAY_DAILY_VB"
                Fields1(7) = "MRX_TIER_LTCP_COPAY_DAILY_VB"
                Fields2(1) = "MRX_TIER_RSTD_COPAY_1M_MAX"
                Fields2(2) = "MRX_TIER_RSPFD_COPAY_1M_MAX"
                Fields2(3) = "MRX_TIER_RSSTD_COPAY_1M_MAX"
                Fields2(4) = "MRX_TIER_MOSTD_COPAY_1M_MAX"
                Fields2(5) = "MRX_TIER_MOSPFD_COPAY_1M_MAX"
                Fields2(6) = "MRX_TIER_MOSSTD_COPAY_1M_MAX"
                Fields2(7) = "MRX_TIER_LTCP_COPAY_1M_MAX"
                ' Entries 2 and 3, and entries 5 and 6, name the same day-count column, so two
                ' locations share one day count.
                Fields3(1) = "MRX_TIER_RSTD_1M_NUM_VB"
                Fields3(2) = "MRX_TIER_RSPLT_1M_NUM_VB"
                Fields3(3) = "MRX_TIER_RSPLT_1M_NUM_VB"
                Fields3(4) = "MRX_TIER_MOSTD_1M_NUM_VB"
                Fields3(5) = "MRX_TIER_MOSPLT_1M_NUM_VB"
                Fields3(6) = "MRX_TIER_MOSPLT_1M_NUM_VB"
                Fields3(7) = "MRX_TIER_LTCP_1M_VB"
                ' The daily copay check reads every value from the VBID tier row itself; no
                ' regular-benefit table is involved.
                Try
                    If hasGap = True Then
                        For l = 0 To GapTiers.Tables(0).Rows.Count - 1
                            If (GapTiers.Tables(0).Rows(l).Item("MRX_TIER_GROUP_ID") & vbNullString) = cntRx Then
                                cntTier = CInt((GapTiers.Tables(0).Rows(l).Item("MRX_TIER_ID") & vbNullString))
                                ' The loop starts at 1 because index 0 of each array is never set.
                                For x = 1 To Fields1.Length - 1
                                    ' In this loop OldVal holds the day count and NewVal holds the
                                    ' 1-month copay maximum, not an old and a new value.
                                    OldVal = Trim(CStr(GapTiers.Tables(0).Rows(l).Item(Fields3(x)) & vbNullString))
                                    NewVal = Trim(CStr(GapTiers.Tables(0).Rows(l).Item(Fields2(x)) & vbNullString))
                                    Try
                                        ' A blank or zero day count skips the location, which also
                                        ' avoids dividing by zero.
                                        If Val(OldVal) = 0 Then
                                        Else
                                            ' NewVal becomes the 1-month copay per day, rounded to
                                            ' two places. For example, a maximum of 30 over 30
                                            ' days gives "1.00".
                                            NewVal = FormatNumber((Val(NewVal) / Val(OldVal)), 2)
                                            ' With 30 over 30 days, a daily copay of 1.5 exceeds
                                            ' 1.00 and is warned. A blank daily copay reads as 0
                                            ' and passes.
                                            If Val(Trim(CStr(GapTiers.Tables(0).Rows(l).Item(Fields1(x)) & vbNullString))) > NewVal Then
                                                ' Index 7 is the LTC location. All other indices
                                                ' share the retail and mail-order label.
                                                If x = 7 Then tiername = "VBID - Daily LTC Copay" Else tiername = "VBID - Daily Retail and Mail-Order Copay"
                                                Fill_Warn_Array(locvars, Fields1(x), "The daily copay cannot exceed the one (1) month copay amount divided by the 1-month supply of " & OldVal & " day(s). " & NameString & cntTier, errormsgtype, errorcollection, tiername & " - Pre-ICL" & NameString & cntTier)
                                            End If
                                        End If
                                    Catch ex As Exception
                                        Share.MsgBox("Error calculating daily copays for row " & l & " of dataset in the " & Fields1(x) & " fields. " & ex.Message)
                                    End Try
                                Next
                            End If
                        Next l
                    End If
                Catch ex As Exception
                    Share.MsgBox("Error in VBID Daily Copay Calculation. " & ex.Message)
                End Try
                ' This is the same daily-copay check for type '3' rows under hasPhase1, with
                ' labels ending in "Gap".
                Try
                    ' Because hasPhase1 may have been cleared by the benefit-type check above,
                    ' this block does not run for plans whose benefit type is not "4".
                    If hasPhase1 = True Then
                        For l = 0 To VBIDTiers.Tables(0).Rows.Count - 1
                            If (VBIDTiers.Tables(0).Rows(l).Item("MRX_TIER_GROUP_ID") & vbNullString) = cntRx Then
                                cntTier = CInt((VBIDTiers.Tables(0).Rows(l).Item("MRX_TIER_ID") & vbNullString))
                                For x = 1 To Fields1.Length - 1
                                    OldVal = Trim(CStr(VBIDTiers.Tables(0).Rows(l).Item(Fields3(x)) & vbNullString))
                                    NewVal = Trim(CStr(VBIDTiers.Tables(0).Rows(l).Item(Fields2(x)) & vbNullString))
                                    Try
                                        If Val(OldVal) = 0 Then
                                        Else
                                            NewVal = FormatNumber((Val(NewVal) / Val(OldVal)), 2)
                                            If Val(Trim(CStr(VBIDTiers.Tables(0).Rows(l).Item(Fields1(x)) & vbNullString))) > NewVal Then
                                                If x = 7 Then tiername = "VBID - Daily LTC Copay" Else tiername = "VBID - Daily Retail and Mail-Order Copay"
                                                Fill_Warn_Array(locvars, Fields1(x), "The daily copay cannot exceed the one (1) month copay amount divided by the 1-month supply of " & OldVal & " day(s). " & NameString & cntTier, errormsgtype, errorcollection, tiername & " - Gap" & NameString & cntTier)
                                            End If
                                        End If
                                    Catch ex As Exception
                                        Share.MsgBox("Error calculating daily copays for row " & l & " of dataset in the " & Fields1(x) & " fields. " & ex.Message)
                                    End Try
                                Next
                            End If
                        Next l
                    End If
                Catch ex As Exception
                    Share.MsgBox("Error in VBID Daily Copay Calculation. " & ex.Message)
                End Try
                ' The package's modified deductible must not exceed the plan deductible taken from
                ' the validation values.
                Try
                    Dim DedAmount As Double
                    ' When MRX_ALT_DED_CHARGE is "1", a fixed limit of 480 is used; otherwise the
                    ' amount entered in MRX_ALT_DED_AMOUNT is the limit. A blank amount makes the
                    ' limit 0.
                    If GetValidateValue("MRX_ALT_DED_CHARGE") = "1" Then
                        DedAmount = 480
                    Else
                        DedAmount = Val(GetValidateValue("MRX_ALT_DED_AMOUNT"))
                    End If
                    ' This reads the current package row i of Tiers. Unlike the blocks above, the
                    ' Catch for this check is empty, so an exception here shows no message.
                    If Val(Tiers.Tables(0).Rows(i).Item("MRX_TIER_MOD_DED_AMT") & vbNullString) > DedAmount Then Fill_Warn_Array(locvars, "MRX_TIER_MOD_DED_AMT", "The Rx VBID modified deductible for Package #" & cntRx & " must be less than or equal to the deductible amount provided on the ""Alternative - Deductible"" screen.", errormsgtype, errorcollection, "VBID - Package Setup - Package #" & cntRx)
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub
End Module
