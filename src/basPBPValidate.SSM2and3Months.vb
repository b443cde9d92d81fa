' Checks that the 2-month and 3-month copays of one pharmacy location type and cohort do not
' exceed 2 and 3 times its 1-month copay. All three values are read from the first row of the
' PBPMRXSSM screenset record set. Each breach is added as a warning to the caller's error
' collection through Fill_Warn_Array.
Imports PBP2022.PublicDeclares

Partial Module basPBPValidate

#Region "Validation functions"

    ''' <summary>
    ''' locationtype picks the field prefix, cohort is spliced into each field name, and errortitle
    ''' only appears in the message text.
    ''' </summary>
    Private Sub ValidateSSM2and3Months(ByVal locationtype As String, ByVal cohort As String, ByVal errortitle As String, ByVal locvars As Collection, _
   ByRef errorcollection As Collection)
        Dim msixmo As String = ""
        Dim ssixmo As String = ""
        Dim sevmo As String = ""
        Dim fldnum As String = ""
        Dim parentcheckvar As String = ""
        ' Each branch differs only in its prefix. An unrecognised locationtype leaves all three
        ' values empty, so the sub exits at the empty 1-month test.
        If locationtype = "STDRET" Then 'MRX_SSM_SRCS_COPAY_*
            parentcheckvar = "MRX_SSM_SRCS_COPAY_"
            fldnum = "MRX_SSM_SRCS_COPAY_1M_" & cohort & "_NUM"
            ' Appending vbNullString turns a DBNull field into an empty string, so a blank field
            ' counts as not entered instead of raising an error.
            msixmo = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(fldnum) & vbNullString
            fldnum = "MRX_SSM_SRCS_COPAY_2M_" & cohort & "_NUM"
            ssixmo = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(fldnum) & vbNullString
            fldnum = "MRX_SSM_SRCS_COPAY_3M_" & cohort & "_NUM"
            sevmo = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(fldnum) & vbNullString
        ElseIf locationtype = "PREFRET" Then 'MRX_SSM_PRCS_COPAY_*
            parentcheckvar = "MRX_SSM_PRCS_COPAY_"
            fldnum = "MRX_SSM_PRCS_COPAY_1M_" & cohort & "_NUM"
            msixmo = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(fldnum) & vbNullString
            fldnum = "MRX_SSM_PRCS_COPAY_2M_" & cohort & "_NUM"
            ssixmo = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(fldnum) & vbNullString
            fldnum = "MRX_SSM_PRCS_COPAY_3M_" & cohort & "_NUM"
            sevmo = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(fldnum) & vbNullString
        ElseIf locationtype = "STDMO" Then 'MRX_SSM_SMOCS_COPAY_*
            parentcheckvar = "MRX_SSM_SMOCS_COPAY_"
            fldnum = "MRX_SSM_SMOCS_COPAY_1M_" & cohort & "_NUM"
            msixmo = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(fldnum) & vbNullString
            fldnum = "MRX_SSM_SMOCS_COPAY_2M_" & cohort & "_NUM"
            ssixmo = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(fldnum) & vbNullString
            fldnum = "MRX_SSM_SMOCS_COPAY_3M_" & cohort & "_NUM"
            sevmo = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(fldnum) & vbNullString
        ElseIf locationtype = "PREFMO" Then 'MRX_SSM_PMOCS_COPAY_*
            parentcheckvar = "MRX_SSM_PMOCS_COPAY_"
            fldnum = "MRX_SSM_PMOCS_COPAY_1M_" & cohort & "_NUM"
            msixmo = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(fldnum) & vbNullString
            fldnum = "MRX_SSM_PMOCS_COPAY_2M_" & cohort & "_NUM"
            ssixmo = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(fldnum) & vbNullString
            fldnum = "MRX_SSM_PMOCS_COPAY_3M_" & cohort & "_NUM"
            sevmo = ScreensetRecordSets("PBPMRXSSM").zdatatable.rows(0).item(fldnum) & vbNullString
        End If
        ' Without a 1-month copay there is no limit to check, so neither multi-month value is
        ' examined.
        If msixmo = vbNullString Then Exit Sub
        If ssixmo <> vbNullString Then
            ' Multiplying the string msixmo by 2 forces a numeric conversion, so the values
            ' compare as numbers. With a 1-month copay of 10, a 2-month copay of 25 exceeds 20 and
            ' is flagged, while 20 passes.
            If ssixmo > (msixmo * 2) Then
                ' The warning is attached to the 2-month field itself, rebuilt from the saved
                ' prefix so the screen can point at the offending entry.
                fldnum = parentcheckvar & "2M_" & cohort & "_NUM"
                Call Fill_Warn_Array(locvars, fldnum, "For Cohort " & cohort & " the " & errortitle & " 2-month copay (" & ssixmo & ") cannot be greater than 2 times the 1-month copay(" & msixmo & ").", _
                errormsgtype, errorcollection, Nothing)
            End If
        End If
        If sevmo <> vbNullString Then
            ' The limit is inclusive. With a 1-month copay of 10, a 3-month copay of 30 passes,
            ' while 31 is flagged on the 3-month field.
            If sevmo > (msixmo * 3) Then
                fldnum = parentcheckvar & "3M_" & cohort & "_NUM"
                Call Fill_Warn_Array(locvars, fldnum, "For Cohort " & cohort & " the " & errortitle & " 3-month copay (" & sevmo & ") cannot be greater than 3 times the 1-month copay(" & msixmo & ").", _
                 errormsgtype, errorcollection, Nothing)
            End If
        End If
    End Sub

#End Region

End Module
