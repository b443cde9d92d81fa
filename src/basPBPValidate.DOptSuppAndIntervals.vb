' Checks the optional supplemental benefit package rows and their out-of-network rows for one QID,
' and holds helper checks for per-stay versus per-day values, drug type labels and chained
' begin/end intervals. Each public routine reads plan-level fields from the first row of the "PBP"
' screenset table, queries its package rows ordered by numeric identifier, and reports each
' problem through Fill_Warn_Array into ErrorCollection using errormsgtype. Runtime errors are
' trapped with On Error and shown in a MsgBox rather than raised, so callers keep whatever
' warnings were gathered before the failure.
Imports ClassDeclarations
Imports Microsoft.Office.Interop
Imports System.Data.OleDb

Partial Module basPBPValidate

    'Validate Screen D-Optional Supplemental
    Public Sub ValidateD_OptSupp(ByVal locvars As Collection, ByRef ErrorCollection As Collection, ByVal locQid As String)
        'Changed config info to new structure.
        Dim I As Integer

        Dim sOptOtherBenfits As String
        Dim sOptSBCats As String
        Dim sOptDeductCats As String
        Dim oSBCats As Array

        Dim bSpecialNeedsType3 As Boolean = False

        ' Only the first row of the PBP table is read; a special need plan type of "3" turns off
        ' the category 13g checks further down for every package.
        Dim zDT As DataRow = ScreensetRecordSets("PBP").zDataTable.rows(0)
        If Trim(zDT("PBP_A_SPECIAL_NEED_PLAN_TYPE") & "") = "3" Then
            bSpecialNeedsType3 = True
        End If

        Dim ocontOPPDS As DataSet = Nothing
        ' From here on, any runtime error jumps to the message box and ends validation, so
        ' packages after the failing row are not checked.
        On Error GoTo ErrorDescription

        'OK NOW GET ERROR CONFIGURATION STATUS FROM THE DATABASE---ONLY IF FIELD IS REQUIRED AND NOT WARN
        ocontOPPDS = OpenRecordset("select * from pbpd_opt where QID = '" & Replace(locQid, "'", "''") & "' " & "order by val(PBP_D_OPT_IDENTIFIER)", de_public.public_de_dataconn, Nothing)

        ' With no package rows for this QID there is nothing to validate and no warning is added.
        If ocontOPPDS.Tables("BASE").Rows.Count = 0 Then
            Exit Sub
        Else
            For x = 0 To ocontOPPDS.Tables("BASE").Rows.Count - 1
                Dim BenefitIntervalRow As DataRow = ocontOPPDS.Tables("BASE").Rows(x)
                ' Str puts a leading space before a positive number, so identifier "03" gives " 3"
                ' and messages read "Package # 3", while the CStr(Val(...)) group labels give "3".
                Dim sIdentifier As String = Str(Val(Trim(BenefitIntervalRow("PBP_D_OPT_IDENTIFIER"))))

                If Trim(BenefitIntervalRow("PBP_D_AMT_OPT_PREMIUM") & "") <> "" Then
                    If Not IsNumeric(BenefitIntervalRow("PBP_D_AMT_OPT_PREMIUM")) Then
                        Fill_Warn_Array(locvars, "PBP_D_AMT_OPT_PREMIUM", "Invalid Premium Amount for Optional Supplemental Benefit Package #" & sIdentifier, errormsgtype, ErrorCollection, "Optional Supplemental - Label and Premium #" & CStr((Val(sIdentifier))))
                    End If
                End If

                If Trim(BenefitIntervalRow("PBP_D_AMT_OPT_PREMIUM") & "") <> "" Then
                    ' Values above 100000 are flagged, so 100000 itself passes; a non-numeric
                    ' value was already reported by the check above.
                    If (IsNumeric(BenefitIntervalRow("PBP_D_AMT_OPT_PREMIUM")) And Val(Trim(BenefitIntervalRow("PBP_D_AMT_OPT_PREMIUM"))) > 100000) Then
                        Fill_Warn_Array(locvars, "PBP_D_AMT_OPT_PREMIUM", "Premium Amount must be less than or equal to $100,000 for Optional Supplemental Benefit Package #" & sIdentifier, errormsgtype, ErrorCollection, "Optional Supplemental - Label and Premium #" & CStr((Val(sIdentifier))))
                    End If
                End If

                If Trim(BenefitIntervalRow("PBP_D_AMT_OPT_PREMIUM") & "") <> "" Then
                    ' The dime rule compares the last character of a value containing a decimal
                    ' point with zero: "12.35" is flagged, "12.50" and "12" are not.
                    If (IsNumeric(BenefitIntervalRow("PBP_D_AMT_OPT_PREMIUM")) AndAlso InStr(Trim(BenefitIntervalRow("PBP_D_AMT_OPT_PREMIUM")), ".") > 0 AndAlso Mid(BenefitIntervalRow("PBP_D_AMT_OPT_PREMIUM"), Len(BenefitIntervalRow("PBP_D_AMT_OPT_PREMIUM")), 1) <> 0) Then
                        Fill_Warn_Array(locvars, "PBP_D_AMT_OPT_PREMIUM", "Premium Amount must rounded to the nearest dime for Optional Supplemental Benefit Package #" & sIdentifier, errormsgtype, ErrorCollection, "Optional Supplemental - Label and Premium #" & CStr((Val(sIdentifier))))
                    End If
                End If

                sOptOtherBenfits = BenefitIntervalRow("PBP_D_OPT_OTHER_BENEFITS") & ""
                sOptSBCats = BenefitIntervalRow("PBP_D_OPT_SECB_CATS") & ""
                sOptDeductCats = BenefitIntervalRow("PBP_D_OPT_DEDUCT_cATS") & ""

                If sOptOtherBenfits = "" Then

                End If

                If sOptSBCats = "" Then

                End If

                ' With both category lists empty, the GoTo skips the duplicate, deductible and 13g
                ' checks for this package and moves on to the next row.
                If sOptOtherBenfits = "" And sOptSBCats = "" Then
                    Fill_Warn_Array(locvars, "PBP_D_OPT_SECB_CATS", "At least one Service Item should be selected for Optional Supplemental Benefit Package #" & sIdentifier, errormsgtype, ErrorCollection, "Optional Supplemental - Service Categories #" & CStr((Val(sIdentifier))))
                    GoTo nextone
                Else
                    'validation 16: get A cats and iterate through B cats to ensure no duplicates*/
                    oSBCats = Split(sOptOtherBenfits, ";")
                    ' The loop stops one element short of the split result, so the lists are
                    ' expected to end in ";": "1a;2b;" splits to ("1a","2b","") and checks "1a"
                    ' and "2b".
                    For I = 0 To UBound(oSBCats) - 1
                        ' Wrapping both sides in semicolons matches whole items only, so item "1"
                        ' does not match inside "11;". The last item of sOptSBCats matches only if
                        ' that string ends with ";".
                        If InStr((";" & sOptSBCats), ";" & oSBCats(I) & ";") > 0 Then
                            Fill_Warn_Array(locvars, "PBP_D_OPT_SECB_CATS", "Service Items can only be included as an Optional OR Stepup benefit in Optional Supplemental Benefit Package #" & sIdentifier, errormsgtype, ErrorCollection, "Optional Supplemental - Service Categories #" & CStr((Val(sIdentifier))))
                        End If
                    Next
                End If

                'validation 17: gets A and B cats, and puts all A or B cats that aren't in deductible cats.*/
                Dim errstr As String = Nothing
                oSBCats = Split(sOptDeductCats, ";")
                For I = 0 To UBound(oSBCats) - 1
                    ' Each deductible category must appear in the other benefits list or in the
                    ' step-up list. For example, deductible "5a;7b;" with offered "5a;" collects
                    ' "7b".
                    If InStr((";" & sOptOtherBenfits & ";" & sOptSBCats), ";" & oSBCats(I) & ";") = 0 Then
                        errstr += oSBCats(I) & ", "
                    End If
                Next
                ' Comparing a String with Nothing treats Nothing as empty, so this is true once at
                ' least one category has been collected.
                If errstr <> Nothing Then
                    ' Trim removes the trailing space and TrimEnd the trailing comma, turning "7b,
                    ' 9c, " into "7b, 9c".
                    errstr = Trim(errstr).TrimEnd(",")
                    Fill_Warn_Array(locvars, "PBP_D_OPT_DEDUCT_CATS", "The following categories have been indicated as included in the deductible for Optional Supplemental Benefit Package #" & sIdentifier & ", but are not indicated as being offered in the package: " & errstr, errormsgtype, ErrorCollection, "Optional Supplemental - Service Categories #" & CStr((Val(sIdentifier))))
                End If

                'Validation 13 (D0093)
                If bSpecialNeedsType3 = False Then
                    'new cat 13 validation

                    'validation 13: Any plan (excluding Dual Eligible SNPs) may not have cat 13g in A.*/
                    If Trim(sOptOtherBenfits) <> "" Then
                        ' This is a plain substring search, so "13g" is found anywhere in the list
                        ' without semicolon boundaries.
                        If InStr(Trim(sOptOtherBenfits & vbNullString), "13g") > 0 Then
                            Fill_Warn_Array(locvars, "PBP_D_OPT_OTHER_BENEFITS", "Category 13g cannot be selected for non-Dual Eligible SNP plans.", errormsgtype, ErrorCollection, "Optional Supplemental - Service Categories #" & CStr((Val(sIdentifier))))
                        End If
                    End If

                    'validation 13: Any plan may not have cat 13g in B.*/
                    If Trim(sOptSBCats) <> "" Then
                        If InStr(Trim(sOptSBCats & vbNullString), "13g") > 0 Then
                            Fill_Warn_Array(locvars, "PBP_D_OPT_SECB_CATS", "Category 13g cannot be selected for non-Dual Eligible SNP plans.", errormsgtype, ErrorCollection, "Optional Supplemental - Service Categories #" & CStr((Val(sIdentifier))))
                        End If
                    End If

                    'validation 13: Any plan may not have cat 13g in Deductible cats.*/
                    If Trim(sOptDeductCats) <> "" Then
                        If InStr(Trim(sOptDeductCats & vbNullString), "13g") > 0 Then
                            Fill_Warn_Array(locvars, "PBP_D_OPT_DEDUCT_CATS", "Category 13g cannot be selected for non-Dual Eligible SNP plans.", errormsgtype, ErrorCollection, "Optional Supplemental - Service Categories #" & CStr((Val(sIdentifier))))
                        End If
                    End If
                End If
' Target of the GoTo above, so a package with no categories still advances to the next row.
nextone:
                BenefitIntervalRow = Nothing
            Next
        End If
        Exit Sub
ErrorDescription:
        MsgBox("An error occurred in PBPerrordll (General) ValidateD Opt Sup.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " & Err.Description)
    End Sub

    'Validate Screen D-Out of Network Optional Supplemental Benefit Package
    Public Sub ValidateD_OONOptSupp(ByVal locvars As Collection, ByRef ErrorCollection As Collection, ByVal group_screenname As String)
        Dim I As Integer
        Dim ocontOPPDS As DataSet = Nothing
        Dim sStepup As String
        Dim sPlanType As String = Nothing
        Dim sNetworkFlag As String = Nothing

        Dim zDT As DataRow = ScreensetRecordSets("PBP").zDataTable.rows(0)
        sPlanType = Trim(zDT("PBP_A_PLAN_TYPE") & "")
        sNetworkFlag = Trim(zDT("PBP_A_NETWORK_FLAG") & "")

        On Error GoTo ErrorDescription

        ' Only the two screen names listed trigger the out-of-network query; for any other screen
        ' the routine does nothing.
        If group_screenname = "setd5b01" Or group_screenname = "setd5b02" Then
            ocontOPPDS = OpenRecordset("select * from pbpd_oon where QID = '" & Replace(GetValidateValue("QID"), "'", "''") & "' order by val(PBP_D_OPT_OON_IDENTIFIER)", de_public.public_de_dataconn, Nothing)
            For I = 0 To ocontOPPDS.Tables("BASE").Rows.Count - 1
                Dim BenefitIntervalRow As DataRow = ocontOPPDS.Tables("BASE").Rows(I)
                ' The step-up category label with its "D-" prefix removed is used only to word the
                ' warning text.
                sStepup = Replace(GetStepUp_Category(BenefitIntervalRow("PBP_D_OPT_OON_CAT_ID")), "D-", "")
                ' A warning is raised when the OON flag is "2" and the plan type is 04, 31, 44 or
                ' 47, or is 09, 40 or 08 with network flag "1". Because And binds tighter than Or,
                ' plan type "09" with flag "0" is not flagged.
                If Trim(BenefitIntervalRow("PBP_D_OPT_OON_YN") & "") = "2" And _
                        (InStr(";04;31;44;47;", ";" & sPlanType & ";") > 0 Or _
                         InStr(";09;40;08;", ";" & sPlanType & ";") And sNetworkFlag = "1") _
                        Then
                    Fill_Warn_Array(locvars, "PBP_D_OPT_OON_YN", "Plan must offer Optional Supplemental Out-of-Network benefits. Must select Yes for " & Trim(BenefitIntervalRow("PBP_D_OPT_OON_IDENTIFIER") & "") & " OON " & sStepup & ".", errormsgtype, ErrorCollection, "Opt Sup Package " & Trim(BenefitIntervalRow("PBP_D_OPT_OON_IDENTIFIER") & "") & " -  OON " & sStepup)
                End If
                BenefitIntervalRow = Nothing
            Next
            ' The dataset is disposed only on the normal path; an error jumps past this line.
            ocontOPPDS.Dispose()
        End If
        Exit Sub
ErrorDescription:
        MsgBox("An error occurred in PBPerrordll (General) ValidateD.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " & Err.Description)
    End Sub

    'validate 1a
    Private Function Validate_PerStay_PerDay(ByVal inPerStay As String, ByVal inPerDayVal1 As String, ByVal inPerDayVal2 As String, ByVal inPerDayVal3 As String) As Boolean
        On Error GoTo Error_description
        ' Returns False only when the per-stay value is numerically nonzero and at least one of
        ' the three per-day fields is non-blank. For example, ("100", "", "25", "") gives False,
        ' and ("abc", "5", "", "") gives True because Val("abc") is 0.
        If Val(inPerStay) <> 0 And (Trim(inPerDayVal1 & vbNullString) <> "" Or Trim(inPerDayVal2 & vbNullString) <> "" Or Trim(inPerDayVal3 & vbNullString) <> "") Then
            Return False
        End If
        Return True
Error_description:
        Validate_PerStay_PerDay = False
        MsgBox("An error has occurred in (General) Validate_PerStay_PerDay.  Please contact your system administrator for assistance." & vbNewLine & vbNewLine & "Error: = " & Err.Description & "(" & CStr(Err.Number) & ")")
    End Function

    ''' <summary>
    ''' Maps codes 1 to 13 to drug type labels. A blank input returns Nothing, and so does an
    ''' unlisted number such as 14, because errstr stays Nothing. Val lets "2.0" map like "2".
    ''' </summary>
    Private Function GetDrugBenefitDescription(ByVal inVal1 As String) As String
        On Error GoTo error_description
        Dim sReturnVal As String = Nothing
        Dim errstr As String = Nothing
        If Trim(inVal1 & vbNullString) <> "" Then
            errstr = Nothing
            If Val(Trim(inVal1 & vbNullString)) = 1 Then
                errstr += "Formulary Generic"
            ElseIf Val(Trim(inVal1 & vbNullString)) = 2 Then
                errstr += "Formulary Preferred Brand"
            ElseIf Val(Trim(inVal1 & vbNullString)) = 3 Then
                errstr += "Formulary Brand"
            ElseIf Val(Trim(inVal1 & vbNullString)) = 4 Then
                errstr += "Non-formulary Generic"
            ElseIf Val(Trim(inVal1 & vbNullString)) = 5 Then
                errstr += "Non-formulary Brand"
            ElseIf Val(Trim(inVal1 & vbNullString)) = 6 Then
                errstr += "Generic"
            ElseIf Val(Trim(inVal1 & vbNullString)) = 7 Then
                errstr += "Brand"
            ElseIf Val(Trim(inVal1 & vbNullString)) = 8 Then
                errstr += "Tier 1"
            ElseIf Val(Trim(inVal1 & vbNullString)) = 9 Then
                errstr += "Tier 2"
            ElseIf Val(Trim(inVal1 & vbNullString)) = 10 Then
                errstr += "Tier 3"
            ElseIf Val(Trim(inVal1 & vbNullString)) = 11 Then
                errstr += "Tier 4"
            ElseIf Val(Trim(inVal1 & vbNullString)) = 12 Then
                errstr += "Tier 5"
            ElseIf Val(Trim(inVal1 & vbNullString)) = 13 Then
                errstr += "Preferred Brand"
            End If
        Else
            Return sReturnVal
        End If
        Return errstr
error_description:
        Return Nothing
    End Function

    ''' <summary>
    ''' The collection holds begin and end items in alternating order, each with Value and
    ''' fieldname. Problems are reported only through Fill_Warn_Array, so the result is True unless
    ''' an error is trapped.
    ''' </summary>
    Private Function Validate_Interval_BegEnd_Fields(ByVal locvars As Collection, ByRef validate_interval_collection As Collection, ByRef ErrorCollection As Collection, ByRef InMinBegValue As String, Optional ByRef InMaxEndValue As String = Nothing, Optional ByRef inBenefitTypeStr As String = Nothing, Optional ByRef inIntervalTypeStr As String = Nothing) As Boolean
        'Created 02-01-2004
        'Purpose is to loop through all the fields sent in collection to validate that begin and end intervals
        'follow one another.
        'Paramters are (1) collection of locvars field names to validate (2) Error collection where to place errors
        Dim bValid As Boolean
        On Error GoTo Error_Description
        Dim PrevEndInterval As Integer = 0
        Dim BeginValue As Integer = 0
        Dim EndValue As Integer = 0
        Dim Add_Part As Integer = 0
        Dim I As Integer

        bValid = True

        If validate_interval_collection.Count > 0 Then
            For I = 1 To validate_interval_collection.Count Step 2
                'set values for this loop
                Add_Part = Add_Part + 1
                If I > 1 Then
                    PrevEndInterval = EndValue
                End If
                BeginValue = Val(validate_interval_collection(I).Value)
                EndValue = Val(validate_interval_collection(I + 1).Value)

                ' The first begin must equal InMinBegValue. Each later begin must be the previous
                ' end plus one: with minimum 1, pairs (1,10),(11,20) pass, but (1,10),(12,20) flag
                ' interval 2.
                If I = 1 And BeginValue <> Val(InMinBegValue) Then
                    Fill_Warn_Array(locvars, validate_interval_collection(I).fieldname, inBenefitTypeStr & " Begin " & inIntervalTypeStr & " Interval " & CStr(Add_Part) & " must be equal to " & CStr((Val(InMinBegValue))) & ".", errormsgtype, ErrorCollection, Nothing)
                Else
                    If I > 1 Then
                        If BeginValue <> (PrevEndInterval + 1) Then
                            Fill_Warn_Array(locvars, validate_interval_collection(I).fieldname, inBenefitTypeStr & " Begin " & inIntervalTypeStr & " Interval " & CStr(Add_Part) & " must equal the previous " & inBenefitTypeStr & " End " & inIntervalTypeStr & " Interval " & Add_Part - 1 & " plus 1.", errormsgtype, ErrorCollection, Nothing)
                        End If
                    End If
                End If

                ' This warning is attached to the begin field of the pair, not to its end field.
                If EndValue < BeginValue Then
                    Fill_Warn_Array(locvars, validate_interval_collection(I).fieldname, inBenefitTypeStr & " End " & inIntervalTypeStr & " Interval " & CStr(Add_Part) & " cannot be less than " & inBenefitTypeStr & " Begin " & inIntervalTypeStr & " Interval " & Add_Part & ".", errormsgtype, ErrorCollection, Nothing)
                End If
            Next I

            'see if there was a max value inputted...if not done
            If Trim(InMaxEndValue & vbNullString) = "" Then
                Return bValid
            Else
                ' When a maximum is given, only the last collection item, the final end value, is
                ' compared with it, and Add_Part still holds the last interval number for the
                ' message.
                If Val(validate_interval_collection(validate_interval_collection.Count).Value) <> Val(InMaxEndValue) Then
                    Fill_Warn_Array(locvars, validate_interval_collection(validate_interval_collection.Count).fieldname, inBenefitTypeStr & " End " & inIntervalTypeStr & " Interval " & CStr(Add_Part) & " must be equal to " & InMaxEndValue & ".", errormsgtype, ErrorCollection, Nothing)
                End If
            End If
        End If
        Return bValid
Error_Description:
        MsgBox("An error has occurred in PBPerrordll (general) Validate_Interval_BegEnd_Fields.  Please see your System Administrator. " & vbNewLine & vbNewLine & "Error: " & Err.Description & " (" & Err.Number & ")")
        Return False
    End Function

End Module
