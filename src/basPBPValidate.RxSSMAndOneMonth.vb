' Checks a plan's reduced insulin cost sharing, per cohort 1 to 5, against its Part D tier setup
' and adds warnings through Fill_Warn_Array to the shared errorcollection. ValidateRx_SSM first
' needs a tier count and at least one location flag. It then checks each cohort's highest selected
' tier against that count and gathers the tiers' location data from PBPMRX_T to validate
' locations. Only if no cohort went over the tier count does it run the per-tier copay checks for
' tier types 1 and 3. It ends with the month-supply rules and the one-month Out-of-Network and
' Long-Term Care copay rules defined below.
Imports System.Data
Imports Microsoft.Office.Interop
Imports System.Math

Partial Module basPBPValidate
#Region "Rx"
    ''' <summary>
    ''' Entry point for the whole check. locqid selects the PBPMRX_T rows, and each early Exit Sub
    ''' leaves only the single warning it just added.
    ''' </summary>
    Private Sub ValidateRx_SSM(ByVal locvars As Collection, ByRef errorcollection As Collection, ByVal locqid As String)
        Dim lsql As String = ""
        Dim locntiers As String = ""
        Dim v As Integer
        Dim i As Integer
        Dim c As Integer
        Dim locmrxssmtiersrc As String = ""
        Dim maxtiers As String = ""
        Dim locskipvalidationflag As Boolean = False
        Dim locmrxssmtier As String = ""
        Dim locstdretbytestring As String = ""
        Dim locstdprefretbytestring As String = ""
        Dim locoonbytestring As String = ""
        Dim locstdmobytestring As String = ""
        Dim locstdprefmobytestring As String = ""
        Dim locltcbytestring As String = ""
        Dim locstdretchk As String = ""
        Dim locstdprefretchk As String = ""
        Dim locoonchk As String = ""
        Dim locstdmoslchk As String = ""
        Dim locstdprefmoslchk As String = ""
        Dim locltcchk As String = ""

        ' `& ""` turns a DBNull into an empty string, and in VB a String compares equal to Nothing
        ' when it is empty, so a missing and a blank tier count both stop here.
        locntiers = ScreensetRecordSets("PBPMRX").zdatatable.rows(0).item("MRX_FORMULARY_TIERS_NUM") & ""
        If locntiers = Nothing Then
            Fill_Warn_Array(locvars, "MRX_FORMULARY_TIERS_NUM",
                            "You must indicate number of Tiers in your Part D benefit before the reduced cost sharing for select Model insulin under the Part D Senior Savings Model can be validated.", errormsgtype, errorcollection, Nothing)
            Exit Sub
        End If
        locstdretchk = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item("MRX_SSM_SRCS_CHK") & ""
        locstdprefretchk = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item("MRX_SSM_PRCS_CHK") & ""
        locoonchk = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item("MRX_SSM_OONP_CHK") & ""
        locstdmoslchk = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item("MRX_SSM_SMOCS_CHK") & ""
        locstdprefmoslchk = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item("MRX_SSM_PMOCS_CHK") & ""
        locltcchk = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item("MRX_SSM_LTCP_CHK") & ""
        ' Stops only when all six location flags are blank; one set flag is enough to go on.
        If locstdretchk = Nothing And locstdprefretchk = Nothing And locoonchk = Nothing And locstdmoslchk = Nothing And locstdprefmoslchk = Nothing And locltcchk = Nothing Then
            Fill_Warn_Array(locvars, "MRX_SSM_SRCS_CHK",
                "You must select the applicable Part D Senior Savings Model location(s) which have cost share reductions before the reduced cost sharing can be validated.", errormsgtype, errorcollection, Nothing)
            Exit Sub
        End If
        ' Each cohort has its own tier check string. A blank string skips the cohort, so it adds
        ' no location warnings here.
        For c = 1 To 5
            locmrxssmtiersrc = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item("MRX_SSM_CUI_TIERS_" & c.ToString() & "_CHK") & ""
            If locmrxssmtiersrc <> Nothing Then
                ' Reset for each cohort so the byte strings gather only this cohort's tiers.
                maxtiers = ""
                locstdretbytestring = ""
                locstdprefretbytestring = ""
                locoonbytestring = ""
                locstdmobytestring = ""
                locstdprefmobytestring = ""
                locltcbytestring = ""
                ' Character 1 stands for tier 7 and characters 2 to 7 for tiers 1 to 6. So tier 7
                ' is tested first, and otherwise the scan from the right finds the highest tier.
                ' For example, "0010100" has a "0" first, then the scan finds "1" at position 5,
                ' giving maxtiers "4".
                If Mid(locmrxssmtiersrc, 1, 1) = "1" Then
                    maxtiers = "7"
                Else
                    For i = 7 To 2 Step -1
                        If Mid(locmrxssmtiersrc, i, 1) = "1" Then
                            maxtiers = (i - 1).ToString
                            Exit For
                        End If
                    Next i
                End If
                ' maxtiers stays empty when the string has no "1", so such a cohort passes this
                ' test. With maxtiers 4 and a tier count of 3, the warning fires. CInt needs
                ' locntiers to hold a whole number.
                If maxtiers <> Nothing AndAlso CInt(maxtiers) > CInt(locntiers) Then
                    Fill_Warn_Array(locvars, "MRX_SSM_CUI_TIERS_" & c.ToString() & "_CHK",
                        "The maximum tier (" & maxtiers & ") the RxCUIs are on for cohort (" & c.ToString() & ") cannot be greater than the number of tiers (" & locntiers & ") in your Part D benefit on the Medicare Rx General 3 screen. This must be corrected before any other validations can be done for the cohorts.", errormsgtype, errorcollection, Nothing)
                    ' The flag is never cleared. It is passed to every later
                    ' ValidateTierSSMLocations call and blocks the copay pass for all cohorts,
                    ' while Continue For skips gathering locations for this cohort.
                    locskipvalidationflag = True
                    Continue For
                End If
                ' For v from 2 to 7, position v gives tier v-1, and v = 8 reads position 1 for
                ' tier 7, so tiers are visited in order 1 to 7.
                For v = 2 To 8
                    locmrxssmtier = ""
                    If v = 8 Then
                        If Mid(locmrxssmtiersrc, 1, 1) = "1" Then
                            locmrxssmtier = "7"
                        End If
                    Else
                        If Mid(locmrxssmtiersrc, v, 1) = "1" Then
                            locmrxssmtier = (v - 1).ToString
                        End If
                    End If

                    If locmrxssmtier <> Nothing Then
                        ' Doubling single quotes keeps the QID inside its SQL literal. The tier id
                        ' is always a digit built just above, and only tier type '1' rows are read
                        ' here.
                        lsql = "SELECT * FROM PBPMRX_T WHERE QID='" & Replace(locqid, "'", "''") & "' and mrx_tier_type_id='1' and mrx_tier_id='" & locmrxssmtier & "'"

                        Using locTempSetMRX As DataSet = Transaction.OpenRecordset(lsql, PBPDataConn, Nothing)
                            If locTempSetMRX.Tables("BASE").Rows.Count > 0 Then
                                For i = 0 To locTempSetMRX.Tables("BASE").Rows.Count - 1
                                    ' Each of the six location columns is folded into its own
                                    ' string across every row of every selected tier. How values
                                    ' combine is decided by BuildRxLocationByteString.
                                    locstdretbytestring = BuildRxLocationByteString(locstdretbytestring, locTempSetMRX.Tables("BASE").Rows(i).Item("MRX_TIER_LOCAT_RSTD") & "")
                                    locstdprefretbytestring = BuildRxLocationByteString(locstdprefretbytestring, locTempSetMRX.Tables("BASE").Rows(i).Item("MRX_TIER_LOCAT_RSPLT") & "")
                                    locoonbytestring = BuildRxLocationByteString(locoonbytestring, locTempSetMRX.Tables("BASE").Rows(i).Item("MRX_TIER_LOCAT_OON") & "")
                                    locstdmobytestring = BuildRxLocationByteString(locstdmobytestring, locTempSetMRX.Tables("BASE").Rows(i).Item("MRX_TIER_LOCAT_MOSTD") & "")
                                    locstdprefmobytestring = BuildRxLocationByteString(locstdprefmobytestring, locTempSetMRX.Tables("BASE").Rows(i).Item("MRX_TIER_LOCAT_MOSPLT") & "")
                                    locltcbytestring = BuildRxLocationByteString(locltcbytestring, locTempSetMRX.Tables("BASE").Rows(i).Item("MRX_TIER_LOCAT_LTC") & "")
                                Next i
                            End If
                        End Using
                    End If
                Next v
                ' One call per location pairs the gathered string with that location's flag and
                ' field. The third argument is "O" for Out-of-Network, "1" for Long-Term Care and
                ' "3" for the rest.
                ValidateTierSSMLocations(locskipvalidationflag, c.ToString(), "3", locstdretbytestring, locstdretchk, "MRX_SSM_SRCS_CHK", "Standard Retail", locvars, errorcollection)
                ValidateTierSSMLocations(locskipvalidationflag, c.ToString(), "3", locstdprefretbytestring, locstdprefretchk, "MRX_SSM_PRCS_CHK", "Standard/Preferred Retail", locvars, errorcollection)
                ValidateTierSSMLocations(locskipvalidationflag, c.ToString(), "O", locoonbytestring, locoonchk, "MRX_SSM_OONP_CHK", "Out-of-Network", locvars, errorcollection)
                ValidateTierSSMLocations(locskipvalidationflag, c.ToString(), "3", locstdmobytestring, locstdmoslchk, "MRX_SSM_SMOCS_CHK", "Standard Mail-Order", locvars, errorcollection)
                ValidateTierSSMLocations(locskipvalidationflag, c.ToString(), "3", locstdprefmobytestring, locstdprefmoslchk, "MRX_SSM_PMOCS_CHK", "Standard/Preferred Mail-Order", locvars, errorcollection)
                ValidateTierSSMLocations(locskipvalidationflag, c.ToString(), "1", locltcbytestring, locltcchk, "MRX_SSM_LTCP_CHK", "Long-Term Care", locvars, errorcollection)
            End If
        Next c
        ' Any cohort whose tiers exceed the benefit's tier count stops every check below, as its
        ' warning tells the user.
        If locskipvalidationflag = True Then
            Exit Sub
        End If
        ' Derives each cohort's tiers the same way as the first pass, so both passes visit the
        ' same tiers.
        For c = 1 To 5
            locmrxssmtiersrc = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item("MRX_SSM_CUI_TIERS_" & c.ToString() & "_CHK") & ""
            If locmrxssmtiersrc <> Nothing Then
                For v = 2 To 8
                    locmrxssmtier = ""
                    If v = 8 Then
                        If Mid(locmrxssmtiersrc, 1, 1) = "1" Then
                            locmrxssmtier = "7"
                        End If
                    Else
                        If Mid(locmrxssmtiersrc, v, 1) = "1" Then
                            locmrxssmtier = (v - 1).ToString
                        End If
                    End If

                    If locmrxssmtier <> Nothing Then
                        lsql = "SELECT * FROM PBPMRX_T WHERE QID='" & Replace(locqid, "'", "''") & "' and mrx_tier_type_id='1' and mrx_tier_id='" & locmrxssmtier & "'"

                        Using locTempSetMRX As DataSet = Transaction.OpenRecordset(lsql, PBPDataConn, Nothing)
                            If locTempSetMRX.Tables("BASE").Rows.Count > 0 Then
                                For i = 0 To locTempSetMRX.Tables("BASE").Rows.Count - 1
                                    ' Tier type 1 rows are checked with "P". The
                                    ' standard/preferred and preferred retail keys share
                                    ' locstdprefretchk, and the two matching mail-order keys share
                                    ' locstdprefmoslchk. Each call receives the whole dataset, not
                                    ' row i.
                                    ValidateTierSSMCopays("P", locmrxssmtier, "STDRET", locTempSetMRX, c.ToString(), "3", locstdretchk, "Standard Retail", locvars, errorcollection)
                                    ValidateTierSSMCopays("P", locmrxssmtier, "STDPREFRET", locTempSetMRX, c.ToString(), "3", locstdprefretchk, "Standard Retail", locvars, errorcollection)
                                    ValidateTierSSMCopays("P", locmrxssmtier, "PREFRET", locTempSetMRX, c.ToString(), "3", locstdprefretchk, "Preferred Retail", locvars, errorcollection)
                                    ValidateTierSSMCopays("P", locmrxssmtier, "OON", locTempSetMRX, c.ToString(), "O", locoonchk, "Out-of-Network", locvars, errorcollection)
                                    ValidateTierSSMCopays("P", locmrxssmtier, "STDMO", locTempSetMRX, c.ToString(), "3", locstdmoslchk, "Standard Mail-Order", locvars, errorcollection)
                                    ValidateTierSSMCopays("P", locmrxssmtier, "STDPREFMO", locTempSetMRX, c.ToString(), "3", locstdprefmoslchk, "Standard Mail-Order", locvars, errorcollection)
                                    ValidateTierSSMCopays("P", locmrxssmtier, "PREFMO", locTempSetMRX, c.ToString(), "3", locstdprefmoslchk, "Preferred Mail-Order", locvars, errorcollection)
                                    ValidateTierSSMCopays("P", locmrxssmtier, "LTC", locTempSetMRX, c.ToString(), "1", locltcchk, "Long-Term Care", locvars, errorcollection)
                                Next i
                            End If
                        End Using
                        ' The same tier is read again with tier type '3', and its rows are checked
                        ' with "G".
                        lsql = "SELECT * FROM PBPMRX_T WHERE QID='" & Replace(locqid, "'", "''") & "' and mrx_tier_type_id='3' and mrx_tier_id='" & locmrxssmtier & "'"

                        Using locTempSetMRX As DataSet = Transaction.OpenRecordset(lsql, PBPDataConn, Nothing)
                            If locTempSetMRX.Tables("BASE").Rows.Count > 0 Then
                                For i = 0 To locTempSetMRX.Tables("BASE").Rows.Count - 1
                                    ValidateTierSSMCopays("G", locmrxssmtier, "STDRET", locTempSetMRX, c.ToString(), "3", locstdretchk, "Standard Retail", locvars, errorcollection)
                                    ValidateTierSSMCopays("G", locmrxssmtier, "STDPREFRET", locTempSetMRX, c.ToString(), "3", locstdprefretchk, "Standard Retail", locvars, errorcollection)
                                    ValidateTierSSMCopays("G", locmrxssmtier, "PREFRET", locTempSetMRX, c.ToString(), "3", locstdprefretchk, "Preferred Retail", locvars, errorcollection)
                                    ValidateTierSSMCopays("G", locmrxssmtier, "OON", locTempSetMRX, c.ToString(), "O", locoonchk, "Out-of-Network", locvars, errorcollection)
                                    ValidateTierSSMCopays("G", locmrxssmtier, "STDMO", locTempSetMRX, c.ToString(), "3", locstdmoslchk, "Standard Mail-Order", locvars, errorcollection)
                                    ValidateTierSSMCopays("G", locmrxssmtier, "STDPREFMO", locTempSetMRX, c.ToString(), "3", locstdprefmoslchk, "Standard Mail-Order", locvars, errorcollection)
                                    ValidateTierSSMCopays("G", locmrxssmtier, "PREFMO", locTempSetMRX, c.ToString(), "3", locstdprefmoslchk, "Preferred Mail-Order", locvars, errorcollection)
                                    ValidateTierSSMCopays("G", locmrxssmtier, "LTC", locTempSetMRX, c.ToString(), "1", locltcchk, "Long-Term Care", locvars, errorcollection)
                                Next i
                            End If
                        End Using
                    End If
                Next v
            End If
        Next c

        ' These cross-field rules run for all five cohorts, even those with a blank tier string,
        ' and each reads its values from the screen record.
        For c = 1 To 5
            ValidateSSM2and3Months("STDRET", c.ToString(), "Standard Retail", locvars, errorcollection)
            ValidateSSM2and3Months("PREFRET", c.ToString(), "Preferred Retail", locvars, errorcollection)
            ValidateSSM2and3Months("STDMO", c.ToString(), "Standard Mail-Order", locvars, errorcollection)
            ValidateSSM2and3Months("PREFMO", c.ToString(), "Preferred Mail-Order", locvars, errorcollection)
        Next c

        For c = 1 To 5
            ValidateOON1Month(c.ToString(), locvars, errorcollection)
        Next c

        For c = 1 To 5
            ValidateLTC1Month(c.ToString(), locvars, errorcollection)
        Next c
    End Sub

    ''' <summary>
    ''' Warns when a cohort's Long-Term Care one-month copay is higher than its Standard Retail
    ''' one-month copay. For example, LTC "5" against standard "3.50" warns, while "3.50" against
    ''' "3.50" passes.
    ''' </summary>
    Private Sub ValidateLTC1Month(ByVal cohort As String, locvars As Collection, ByRef errorcollection As Collection)
        Dim locStdRxCopayvalue As String = ""
        Dim LocLtCRxCopayvalue As String = ""
        Dim locmo As String = ""
        Dim loctypebase As String = ""

        loctypebase = "MRX_SSM_SRCS_COPAY_"

        locmo = "MRX_SSM_SRCS_COPAY_1M_" & cohort & "_NUM"
        locStdRxCopayvalue = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(locmo) & ""

        locmo = "MRX_SSM_LTCP_COPAY_1M_" & cohort & "_NUM"
        LocLtCRxCopayvalue = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(locmo) & ""

        ' A blank standard copay turns the rule off, and a blank LTC copay passes. CDbl needs both
        ' values to be numeric text.
        If locStdRxCopayvalue = Nothing Then Exit Sub
        If LocLtCRxCopayvalue <> Nothing Then
            If CDbl(LocLtCRxCopayvalue) > CDbl(locStdRxCopayvalue) Then
                locmo = "MRX_SSM_LTCP_COPAY_1M_" & cohort & "_NUM"
                Fill_Warn_Array(locvars, locmo,
                    "For Cohort " & cohort & " the Long-Term Care 1-month copay (" & (LocLtCRxCopayvalue) & ") cannot be greater than the Standard Retail 1-month copay(" & locStdRxCopayvalue & ").", errormsgtype, errorcollection, Nothing)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Warns when a cohort's Out-of-Network one-month copay differs from its Standard Retail
    ''' one-month copay, with the warning placed on the Out-of-Network field.
    ''' </summary>
    Private Sub ValidateOON1Month(ByVal cohort As String, locvars As Collection, ByRef errorcollection As Collection)
        Dim locStdRxCopayvalue As String = ""
        Dim LocOONRxCopayvalue As String = ""
        Dim locmo As String = ""
        Dim loctypebase As String = ""

        loctypebase = "MRX_SSM_SRCS_COPAY_"

        locmo = "MRX_SSM_SRCS_COPAY_1M_" & cohort & "_NUM"
        locStdRxCopayvalue = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(locmo) & ""

        locmo = "MRX_SSM_OONP_COPAY_1M_" & cohort & "_NUM"
        LocOONRxCopayvalue = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(locmo) & ""

        ' As in the Long-Term Care rule, a blank standard copay or a blank Out-of-Network copay
        ' means no comparison is made.
        If locStdRxCopayvalue = Nothing Then Exit Sub
        If LocOONRxCopayvalue <> Nothing Then
            ' The values are compared as numbers, so "2.00" and "2" count as equal and raise no
            ' warning.
            If CDbl(LocOONRxCopayvalue) <> CDbl(locStdRxCopayvalue) Then
                locmo = "MRX_SSM_OONP_COPAY_1M_" & cohort & "_NUM"
                Fill_Warn_Array(locvars, locmo,
                    "For Cohort " & cohort & " the OON 1-month copay (" & (LocOONRxCopayvalue) & ") must be equal to the Standard Retail 1-month copay(" & locStdRxCopayvalue & ").", errormsgtype, errorcollection, Nothing)
            End If
        End If
    End Sub

#End Region
End Module
