' Validates Senior Savings Model settings for a plan against its base tier data and emits warnings
' through Fill_Warn_Array into the caller's error collection. Selections arrive as strings of
' "0"/"1" characters, where each position is one location or supply slot and its label depends on
' the model code ("3", "O" or "1"). The copay check reads the cohort's SSM copay from the first
' row of the "PBPMRXSSM" screenset and flags it when it exceeds the matching base tier copay. The
' location check flags SSM slots the tier does not select, and BuildRxLocationByteString merges
' two such flag strings position by position.
Partial Module basPBPValidate

#Region "MRX-B100 - ZSRMRX-13 - Senior Savings Model (SSM)"

    Private Sub ValidateTierSSMCopays(ByVal tiertype As String, ByVal tier As String, ByVal locationtype As String, ByVal locdata As DataSet, ByVal cohort As String, ByVal model As String, ByVal ssmlocation As String, ByVal errortitle As String, ByVal locvars As Collection, ByRef errorcollection As Collection)
        Dim i As Integer = 0
        Dim fieldtitle1 As String = ""
        Dim fieldtitle2 As String = ""
        Dim longname As String = ""
        Dim shortname As String = ""
        Dim fieldname As String = ""

        ' With no SSM slots selected there is nothing to compare.
        If ssmlocation = vbNullString Then Exit Sub

        ' Each character is one slot flag, and only slots marked "1" are compared.
        For i = 1 To Len(ssmlocation)
            If Mid(ssmlocation, i, 1) = "1" Then
                ' All five values are cleared per slot so an unmatched slot ends up empty and is
                ' skipped below, rather than reusing the previous slot's values.
                fieldtitle1 = ""
                fieldtitle2 = ""
                longname = ""
                shortname = ""
                fieldname = ""

                ' In model "3", slot 1 means 3-month and slot n otherwise means (n-1)-month; for
                ' example "0101" checks slot 2 as 1-month with suffix "1M" and slot 4 as 3-month
                ' with suffix "3M".
                If model = "3" Then
                    If i = 1 Then
                        fieldtitle1 = "3-month"
                        shortname = "3"
                    Else
                        fieldtitle1 = (i - 1) & "-month"
                        shortname = (i - 1).ToString
                    End If

                    'Standard Retail
                    If locationtype = "STDRET" Then
                        ' For 1-month and cohort "2" this builds MRX_SSM_SRCS_COPAY_1M_2_NUM.
                        ' Appending vbNullString turns a DBNull cell into "", so a missing value
                        ' is skipped later instead of compared.
                        longname = "MRX_SSM_SRCS_COPAY_" & shortname & "M_" & cohort & "_NUM"
                        fieldtitle2 = PublicDeclares.ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(longname) & vbNullString
                        fieldname = locdata.Tables("BASE").Rows(0).Item("MRX_TIER_RSTD_COPAY_" & shortname & "M") & vbNullString
                        'Standard Pre-ICL Retail
                    ElseIf locationtype = "STDPREFRET" Then
                        ' Pre-ICL retail uses the same SSM column as standard retail and differs
                        ' only in the base column it compares against; mail order pairs STDMO and
                        ' STDPREFMO the same way.
                        longname = "MRX_SSM_SRCS_COPAY_" & shortname & "M_" & cohort & "_NUM"
                        fieldtitle2 = PublicDeclares.ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(longname) & vbNullString
                        fieldname = locdata.Tables("BASE").Rows(0).Item("MRX_TIER_RSSTD_COPAY_" & shortname & "M") & vbNullString
                        'Preferred Retail
                    ElseIf locationtype = "PREFRET" Then
                        longname = "MRX_SSM_PRCS_COPAY_" & shortname & "M_" & cohort & "_NUM"
                        fieldtitle2 = PublicDeclares.ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(longname) & vbNullString
                        fieldname = locdata.Tables("BASE").Rows(0).Item("MRX_TIER_RSPFD_COPAY_" & shortname & "M") & vbNullString
                        'Standard Mail Order
                    ElseIf locationtype = "STDMO" Then
                        longname = "MRX_SSM_SMOCS_COPAY_" & shortname & "M_" & cohort & "_NUM"
                        fieldtitle2 = PublicDeclares.ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(longname) & vbNullString
                        fieldname = locdata.Tables("BASE").Rows(0).Item("MRX_TIER_MOSTD_COPAY_" & shortname & "M") & vbNullString
                        'Standard Pre-ICL Mail Order
                    ElseIf locationtype = "STDPREFMO" Then
                        longname = "MRX_SSM_SMOCS_COPAY_" & shortname & "M_" & cohort & "_NUM"
                        fieldtitle2 = PublicDeclares.ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(longname) & vbNullString
                        fieldname = locdata.Tables("BASE").Rows(0).Item("MRX_TIER_MOSSTD_COPAY_" & shortname & "M") & vbNullString
                        'Preferred Mail Order
                    ElseIf locationtype = "PREFMO" Then
                        longname = "MRX_SSM_PMOCS_COPAY_" & shortname & "M_" & cohort & "_NUM"
                        fieldtitle2 = PublicDeclares.ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(longname) & vbNullString
                        fieldname = locdata.Tables("BASE").Rows(0).Item("MRX_TIER_MOSPFD_COPAY_" & shortname & "M") & vbNullString
                    End If
                ElseIf model = "O" Then
                    ' MRX_TIER_OONP_COPAY_OTHNUM
                    If i = 1 Then
                        fieldtitle1 = "Other"
                        longname = "MRX_SSM_OONP_COPAY_OTH_" & cohort & "_NUM"
                        fieldtitle2 = PublicDeclares.ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(longname) & vbNullString
                        fieldname = locdata.Tables("BASE").Rows(0).Item("MRX_TIER_OONP_COPAY_OTHNUM") & vbNullString
                    ElseIf i = 2 Then
                        fieldtitle1 = "1-month"
                        longname = "MRX_SSM_OONP_COPAY_1M_" & cohort & "_NUM"
                        fieldtitle2 = PublicDeclares.ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(longname) & vbNullString
                        fieldname = locdata.Tables("BASE").Rows(0).Item("MRX_TIER_OONP_COPAY_1M") & vbNullString
                    End If
                ElseIf model = "1" Then
                    ' Model "1" ignores the slot position, so every selected slot reads the same
                    ' two columns.
                    fieldtitle1 = "1-month"
                    longname = "MRX_SSM_LTCP_COPAY_1M_" & cohort & "_NUM"
                    fieldtitle2 = PublicDeclares.ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(longname) & vbNullString
                    fieldname = locdata.Tables("BASE").Rows(0).Item("MRX_TIER_LTCP_COPAY_1M") & vbNullString
                End If

                ' This also covers a locationtype that matched no branch.
                If fieldtitle2 = vbNullString Or fieldname = vbNullString Then Continue For

                ' CDbl compares the values as numbers; as strings "10" would sort below "8", but
                ' here 10 > 8 raises the warning.
                If CDbl(fieldtitle2) > CDbl(fieldname) Then
                    ' A tiertype other than "P" or "G" produces no warning, even when the SSM
                    ' copay is higher.
                    If tiertype = "P" Then
                        Fill_Warn_Array(locvars, longname, "For Cohort " & cohort & " the " & errortitle & " " & fieldtitle1 & " copay (" & fieldtitle2 & ") cannot be greater than the Pre-ICL copay (" & fieldname & ") On Pre-ICL tier " & tier & ".", errormsgtype, errorcollection, Nothing)
                    ElseIf tiertype = "G" Then
                        Fill_Warn_Array(locvars, longname, "For Cohort " & cohort & " the " & errortitle & " " & fieldtitle1 & " copay (" & fieldtitle2 & ") cannot be greater than the Gap copay (" & fieldname & ") On Gap " & tier & ".", errormsgtype, errorcollection, Nothing)
                    End If
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' exitsub is only ever set to True here and never cleared, so the caller's flag accumulates
    ''' across calls.
    ''' </summary>
    Private Sub ValidateTierSSMLocations(ByRef exitsub As Boolean, ByVal cohort As String, ByVal model As String, ByVal tierlocation As String, ByVal ssmlocation As String, ByVal fieldname As String, ByVal errortitle As String, ByVal locvars As Collection, ByRef errorcollection As Collection)
        Dim i As Integer = 0
        Dim fieldtitle As String = ""

        ' Both strings empty means neither side selected anything, so there is nothing to check.
        If tierlocation = vbNullString And ssmlocation = vbNullString Then Exit Sub

        ' An empty tier string is padded with "0" to the SSM length, so every selected SSM slot is
        ' flagged; for example SSM "101" gives tier "000" and warnings for slots 1 and 3.
        If tierlocation = vbNullString Then
            For i = 1 To Len(ssmlocation)
                tierlocation = tierlocation & "0"
            Next i
        ElseIf ssmlocation = vbNullString Then
            For i = 1 To Len(tierlocation)
                ssmlocation = tierlocation & "0"
            Next i
        End If

        ' Strings of different lengths cannot be aligned slot by slot, so no check runs.
        If Not Len(ssmlocation) = Len(tierlocation) Then Exit Sub

        For i = 1 To Len(ssmlocation)
            ' Only slots selected for SSM but missing from the tier are flagged; a tier slot
            ' without SSM is allowed.
            If Mid(ssmlocation, i, 1) = "1" And Mid(tierlocation, i, 1) = "0" Then
                fieldtitle = ""

                If model = "3" Then
                    If i = 1 Then
                        fieldtitle = "3-month"
                    Else
                        fieldtitle = (i - 1) & "-month"
                    End If
                ElseIf model = "O" Then
                    If i = 1 Then
                        fieldtitle = "Other"
                    ElseIf i = 2 Then
                        fieldtitle = "1-month"
                    End If
                ElseIf model = "1" Then
                    fieldtitle = "1-month"
                End If

                ' The warning is attached to the single fieldname passed in, whichever slot caused
                ' it.
                Fill_Warn_Array(locvars, fieldname, "For Cohort " & cohort & " the " & errortitle & " " & fieldtitle & " location cannot be selected because it is NOT a location selected on the 'Alternative - Tier Locations = Pre-ICL' screen for the tiers selected for the Cohort.  You cannot expand the Senior Savings Model cost sharing beyond what you offer in the standard Part D benefit.", errormsgtype, errorcollection, Nothing)
                exitsub = True
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Combines two slot-flag strings with a per-position OR; for example "1001" and "0110" give
    ''' "1111".
    ''' </summary>
    Private Function BuildRxLocationByteString(ByVal basestr As String, ByVal locstr As String) As String
        Dim i As Integer = 0
        Dim astr As String = ""

        ' An empty input contributes nothing, so the other string is returned unchanged, and both
        ' empty yields "".
        If basestr = vbNullString Then
            Return locstr
        ElseIf locstr = vbNullString Then
            Return basestr
        Else
            ' On a length mismatch the merge is abandoned and basestr is returned as is; for
            ' example "10" with "100" returns "10".
            If Not Len(basestr) = Len(locstr) Then Return basestr
            For i = 1 To Len(basestr)
                ' Any character other than "1", including an unexpected one, counts as not
                ' selected.
                If Mid(basestr, i, 1) = "1" Or Mid(locstr, i, 1) = "1" Then
                    astr = astr & "1"
                Else
                    astr = astr & "0"
                End If
            Next i
            Return astr
        End If
    End Function

#End Region

End Module
