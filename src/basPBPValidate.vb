' Holds the message texts and numeric limits used by plan benefit checks, a lookup from B14c
' category keys to description variable names, and helpers that fetch a field's current value for
' validation. Both GetValidateValue overloads pass into ReturnValidateValue, which picks the
' source of the value from the field and from shared state in de_public. That source is a VBID
' query, the shared validation dataset, the screen-set record set that owns the field, an override
' lookup, or a scalar query on the plan database. Values come back as strings, with database nulls
' turned into empty strings by concatenation with "". GetSection turns a screen-set name into a
' section label.
Imports PBP2022.PublicDeclares
Imports Softrams.AccessHelper

Partial Module basPBPValidate

    Private Const errmsgpercent As String = "Percentage must be between 0 and 100 inclusive."
    Public Const errormsgtype As String = "ERROR"
    Public Const warnmsgtype As String = "WARNING"

    Private Const errmsg1 As String = "You entered both a per stay amount and a per day amount for this benefit.  Please review your plan's cost sharing.  If there is one amount payable by the beneficiary, then enter it as a cost per stay or as a cost per day for a specified number of days.  If you enter amounts for both per stay and per day, then this indicates that the beneficiary pays both amounts, and these are added together to create a total cost share amount for the beneficiary."
    Private Const errmsg2 As String = "(1a) Inpatient Hospital-Acute must be selected if Inpatient Hospital-Acute is selected as a Service Category to which the Out-Of-Network Benefit Applies"
    Private Const errmsg3 As String = "(1b) Inpatient Psychiatric Hospital must be selected if Inpatient Psych Hospital is selected as a Service Category to which the Out-Of-Network Benefit Applies"
    Private Const errmsg4 As String = "(1a) Inpatient Hospital-Acute cannot be selected unless it is selected in the list of Service Categories"
    Private Const errmsg5 As String = "(1b) Inpatient Psychiatric Hospital cannot be selected unless it is selected in the list of Service Categories"
    Private Const errminmax As String = "The maximum cannot be less than minimum."
    Private Const errblankpffsesrd1 As String = "The value must be blank for plan types that are not PFFS or ESRD I."
    Private Const errsubservcats As String = " sub-service category is selected, but should not be because it is not selected on Base 1."
    Private Const errstepup As String = "The type of benefit must be defined as Optional for Step-ups."

    Private Const Master_POS_MC = 0
    Private Const Master_POS_NMC = 1
    Public Const Medicare_covered_InNetwork_Max_Coins As Integer = 50
    Public Const Medicare_covered_OutofNetwork_Max_Coins As Integer = 50
    Public Const Exceptions_Cost_Sharing_Tier_Coinsurance_Max As Integer = 100
    ''' <summary>
    ''' Format text with two placeholders, {0} for the wording and {1} for the limit; filled with 50
    ''' it would end "greater than 50%."
    ''' </summary>
    Public Const MCerrmsgpercent As String = "Per CMS policy, a plan cannot have a {0} coinsurance greater than {1}%."
    Public Const MCerrmsgamount As String = "Per CMS policy, a plan cannot have a {0} copayment greater than ${1}."
    Public Const MCStepUpCoinsError As String = "Medicare-covered Coinsurance cannot be included in a Step-up."
    Public Const MCStepUpCopayError As String = "Medicare-covered Copayment cannot be included in a Step-up."
    ''' <summary>
    ''' Module-level array, so any value left in it is shared by every caller in the process rather
    ''' than kept per check.
    ''' </summary>
    Private MCargs As Object()

    Private Const MedicareDefinedDeductible As Integer = 480
    Private Const MedicareDefinedICL As Integer = 4430

    ''' <summary>
    ''' The two amounts are kept as strings, not numbers, so code that compares them must convert
    ''' them first.
    ''' </summary>
    Public Const cPartD_LISGenAmount As String = "3.95"
    Public Const cPartD_LISBrandAmount As String = "9.85"

    Public Const cMedicarePartAB_Deductible As Integer = 1687
    Public Const cMedicarePartB_Deductible As Integer = 203
    Public Const cMedicarePartA_Deductible As Integer = 1484

    Public Const cADDITIONALGapGenBrandPCT As Integer = 15
    Public Const cADDITIONALGapBrandONLYPCT As Integer = 50
    Public Const cMOOPCostLimit_B1A_60day_Vol As Integer = 0
    Public Const cMOOPCostLimit_B1A_60day_Man As Integer = 4816
    Public Const cMOOPCostLimit_B1A_10day_Vol As Integer = 2783
    Public Const cMOOPCostLimit_B1A_10day_Man As Integer = 2226
    Public Const cMOOPCostLimit_B1A_6day_Vol As Integer = 2524
    Public Const cMOOPCostLimit_B1A_6day_Man As Integer = 2019
    Public Const cMOOPCostLimit_B1B_60day_Vol As Integer = 3408
    Public Const cMOOPCostLimit_B1B_60day_Man As Integer = 2726
    Public Const cMOOPCostLimit_B1B_15day_Vol As Integer = 2339
    Public Const cMOOPCostLimit_B1B_15day_Man As Integer = 1871
    Public Const cMOOPCostLimit_B2_20Day_Vol As Integer = 20
    Public Const cMOOPCostLimit_B2_20Day_Man As Integer = 0
    Public Const cMOOPCostLimit_B2_21_100Day_Vol As Integer = 188
    Public Const cMOOPCostLimit_B2_21_100Day_Man As Integer = 188
    Public Const cMOOP_SNP_PERDAY_COPAY_AMT As Integer = 518
    Public Const cMOOPCostLimit_B2_20Day_CostPlan_Man As Integer = 0
    Public Const cMOOPCostLimit_B2_20Day_CostPlan_Vol As Integer = 0
    Public Const cMOOPCostLimit_B3_CRS_ManVol As Integer = 50
    Public Const cMOOPCostLimit_B3_ICRS_ManVol As Integer = 100
    Public Const cMOOPCostLimit_B3_PRS_ManVol As Integer = 30
    Public Const cMOOPCostLimit_B3_SETPAD_ManVol As Integer = 30
    Public Const cMOOPCostLimit_B4a_Emerg_Amt_Vol As Integer = 120
    Public Const cMOOPCostLimit_B4a_Emerg_Amt_Man As Integer = 90
    Public Const cMOOPCostLimit_B4b_Urgent_Amt_ManVol As Integer = 65
    Public Const cMOOPCostLimit_B5_PartHosp_Day_ManVol As Integer = 55
    Public Const cMOOPCostLimit_B6_HomeHealth_Man As Integer = 0
    Public Const cMOOPCostLimit_B6_HomeHealth_Amt_Vol As Integer = 35
    Public Const cMOOPCostLimit_B6_HomeHealth_Pct_Vol As Integer = 20

    ' #1079 set cMOOPCostLimit_B7a_PCP_Amt_ManVol to 35
    Public Const cMOOPCostLimit_B7a_PCP_Amt_ManVol As Integer = 35

    Public Const cMOOPCostLimit_B7b_Chiro_Amt_ManVol As Integer = 20
    Public Const cMOOPCostLimit_B7c_OT_Amt_ManVol As Integer = 40
    Public Const cMOOPCostLimit_B7d_PhysSpec_Amt_ManVol As Integer = 50
    Public Const cMOOPCostLimit_B7eh_PsychMental_Amt_ManVol As Integer = 40
    Public Const cMOOPCostLimit_B7i_PhysicalSpeech_Amt_ManVol As Integer = 40
    Public Const cMOOPCostLimit_B8b_TheraRadiol_Amt_ManVol As Integer = 60
    Public Const cMOOPCostLimit_B8b_TheraRadiol_PCT_ManVol As Integer = 20
    Public Const cMOOPCostLimit_B11a_DMEEquip_PCT_Man As Integer = 20
    Public Const cMOOPCostLimit_B11b_Prosthetics_PCT_Man As Integer = 20
    Public Const cMOOPCostLimit_B11b_Medical_PCT_Man As Integer = 20
    Public Const cMOOPCostLimit_B11c_DiabMonitor_PCT_Man As Integer = 20
    Public Const cMOOPCostLimit_B11c_DiabMonitor_Amt_Man As Integer = 10
    Public Const cMOOPCostLimit_B11c_DiabShoesInserts_PCT_Man As Integer = 20
    Public Const cMOOPCostLimit_B11c_DiabShoesInserts_Amt_Man As Integer = 10
    Public Const cMOOPCostLimit_B12_Renal_PCT_ManVol As Integer = 20
    Public Const cMOOPCostLimit_B12_Renal_Amt_ManVol As Integer = 30
    Public Const cMOOPCostLimit_B15_DrugsChemo_PCT_ManVol As Integer = 20
    Public Const cMOOPCostLimit_B15_DrugsChemo_Amt_ManVol As Integer = 75
    Public Const cMOOPCostLimit_B15_DrugsOther_PCT_ManVol As Integer = 20
    Public Const cMOOPCostLimit_B15_DrugsOther_Amt_ManVol As Integer = 50

    Public Const cMOOPLimit_InOutNetwork_Vol As Integer = 3450
    Public Const cMOOPLimit_Combined_Vol As Integer = 5150
    Public Const cMOOPLimit_InOutNetwork_Man As Integer = 7550
    Public Const cMOOPLimit_Combined_Man As Integer = 11300

    Public Const Max13HCategories As Integer = 52  'Number of categories
    Public Const Num13HOtherCats As Integer = 38   'Number of other categories that are not individually provided in the list. Must be the number that is the top next rank ie if #1-75 are provided then Num13HOtherCats = 76.
    ''' <summary>
    ''' Module-level state that starts as Nothing and keeps whatever was last assigned between
    ''' calls.
    ''' </summary>
    Private locNote_FieldName As String = Nothing
    Private locBCErrorMessage As String = Nothing
    ''' <summary>
    ''' Fixed text; the second constant has two format placeholders that must both be supplied when
    ''' it is formatted.
    ''' </summary>
    Private Const BothCopayCoinsNotesErrMessage As String = "You must provide a note of explanation when entering both a copayment and coinsurance"
    Private Const BothMinMaxCopayCoinsNotesErrMessage As String = "You must provide a note of explanation when entering a cost sharing range for the Minimum and Maximum {0} for {1}."

    ''' <summary>
    ''' Built once when the module is first used. Each key is "B" plus the upper-cased category ID,
    ''' and each value is the variable name that eVar returns for the matching description field.
    ''' Because the From initializer adds entries one by one, two categories with the same ID would
    ''' make initialization throw. Entries 18 to 22 map to fields outside the AMO naming pattern.
    ''' </summary>
    Public B14cAmoDict As New Dictionary(Of String, String) _
        From {
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c1)), eVar(v.PBP_B14C_BENDESC_AMO_HEC)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c2)), eVar(v.PBP_B14C_BENDESC_AMO_NTB)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c3)), eVar(v.PBP_B14C_BENDESC_AMO_SC)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c4)), eVar(v.PBP_B14C_BENDESC_AMO_MHC)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c5)), eVar(v.PBP_B14C_BENDESC_AMO_EDM)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c6)), eVar(v.PBP_B14C_BENDESC_AMO_TM)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c7)), eVar(v.PBP_B14C_BENDESC_AMO_RAT)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c8)), eVar(v.PBP_B14C_BENDESC_AMO_BSD)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c9)), eVar(v.PBP_B14C_BENDESC_AMO_CS)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c10)), eVar(v.PBP_B14C_BENDESC_AMO_ISA)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c11)), eVar(v.PBP_B14C_BENDESC_AMO_PRS)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c12)), eVar(v.PBP_B14C_BENDESC_AMO_MNT)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c13)), eVar(v.PBP_B14C_BENDESC_AMO_IMR)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c14)), eVar(v.PBP_B14C_BENDESC_AMO_RP)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c15)), eVar(v.PBP_B14C_BENDESC_AMO_WIG)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c16)), eVar(v.PBP_B14C_BENDESC_AMO_WM)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c17)), eVar(v.PBP_B14C_BENDESC_AMO_AT)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c18)), eVar(v.PBP_B14C_BENDESC_THP_MSG)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c19)), eVar(v.PBP_B14C_BENDESC_ADCS)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c20)), eVar(v.PBP_B14C_BENDESC_HBPC)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c21)), eVar(v.PBP_B14C_BENDESC_IHSS)},
        {"B" & UCase(basCategoryLookup.ID(basCategoryLookup.c.B14c22)), eVar(v.PBP_B14C_BENDESC_SCE)}
        }

    ''' <summary>
    ''' Turns the field name into its v value and then hands it to the shared lookup, which converts
    ''' it back to a name. Text and enum callers therefore follow the same path.
    ''' </summary>
    Public Function GetValidateValue(item_name As String) As String
        'convert item_name from string to variable name
        Dim tempVar As v = eVar(item_name) 'Module Function
        Return ReturnValidateValue(tempVar)
    End Function

    Public Function GetValidateValue(item_name As v) As String
        Return ReturnValidateValue(item_name)
    End Function

    ''' <summary>
    ''' Returns the field's current value as a string. On a failed lookup it shows a message box
    ''' with an error code naming the path that failed, then returns Nothing. The B19A and B19B
    ''' notes get special handling; every other field uses the multiple-record or single-record
    ''' path, chosen by de_public.UseValidateMultipleRecordset.
    ''' </summary>
    Private Function ReturnValidateValue(item_name As v) As String
        ' Starts as Nothing, so the branch taken below depends only on pItem.
        Dim returnvalue As String = Nothing
        Dim pItem As String = eVar(item_name) 'Module Function
        ' B19A notes are read straight from the VBID table on the VBID connection. The table is
        ' filtered by the same where clause as the shared dataset, and the result is "" when no
        ' row matches.
        If pItem = "PBP_B19A_NOTES" And returnvalue = Nothing Then
            returnvalue = ""
            ' The where clause from de_public is added as raw text, so it must begin with its own
            ' WHERE keyword and leading space.
            Dim pSql As String = "select " & pItem & " from PBPB19_3_VBID "
            pSql += de_public.ValidateMultipledatasetWhere
            Using ds As DataSet = Transaction.OpenRecordset(pSql, VBIDDataConn, Nothing)
                If ds.Tables("BASE").Rows.Count > 0 Then
                    returnvalue = ds.Tables("BASE").Rows(0)(pItem) & ""
                End If
            End Using
            Return returnvalue
        ElseIf pItem = v.PBP_B19B_NOTES.ToString And returnvalue = Nothing Then
            returnvalue = de_public.ValidateMultipledataset.Tables("BASE").Rows(0)(pItem) & ""
            Return returnvalue
        Else
            ' In multiple-record mode the shared dataset is the first choice, but only when its
            ' BASE table has the column. Otherwise the value is looked for in the owning record
            ' set, then in the override tables.
            If de_public.UseValidateMultipleRecordset Then
                If de_public.ValidateMultipledataset.Tables("BASE").Columns.Contains(pItem) Then
                    Try
                        ' Row 0 is read. An error here, for example when the table has no rows,
                        ' shows code 99xGVV and leaves returnvalue as Nothing.
                        returnvalue = de_public.ValidateMultipledataset.Tables("BASE").Rows(0)(pItem) & ""
                    Catch ex As Exception
                        Share.MsgBox("Error retrieving value from dataset. Item: " & pItem & ". Error Code: 99xGVV")
                    End Try
                Else
                    Try
                        ' MasterVarcollection maps the field to the file of the record set that
                        ' holds it, and the first row of that record set is read.
                        returnvalue = ScreensetRecordSets(MasterVarcollection(pItem).pcfile).zDataTable.rows(0).item(pItem) & ""
                    Catch ex As Exception
                        Dim tmp As String = ""
                        ' Fallback for fields the record sets lack: the override table settings in
                        ' de_public are passed along. On True, tmp holds the value.
                        If Equation_GetVAR_VALUE_VBID(tmp, pItem, de_public.public_validate_de_overridetable_set, de_public.public_validate_de_overridetable_sql, de_public.public_validate_de_overridetable) Then
                            returnvalue = tmp
                        Else
                            Share.MsgBox("Error retrieving value from dataset. Item: " & pItem & ". Error Code: 24xGVV")
                            ' Returns at once so the caller gets Nothing together with the 24xGVV
                            ' message.
                            Return Nothing
                        End If
                    End Try
                End If
            Else
                ' Single-record mode: the owning record set is tried first, then a scalar query on
                ' the plan connection using the generic where clause, with the result trimmed.
                Try
                    returnvalue = ScreensetRecordSets(MasterVarcollection(pItem).pcfile).zDataTable.rows(0).item(pItem) & ""
                Catch ex As Exception
                    Try
                        returnvalue = Trim(Transaction.GetScalar(pItem, PBPDataConn, de_public.GenericWhere))
                    Catch ex2 As Exception
                        ' Both sources failed. returnvalue is still Nothing, which is what the
                        ' last line returns.
                        Share.MsgBox("Error retrieving value from dataset. Item: " & pItem & ". Error Code: 85xGVV")
                    End Try
                End Try
            End If
        End If

        ' Reached by the general paths; an empty string means the field exists but holds no value.
        Return returnvalue
    End Function

    ''' <summary>
    ''' The four fixed names map to their own labels. Any other name becomes "B-" plus its
    ''' characters from the seventh on, so a name like "XXXXXX7a" gives "B-7a", and a name of six
    ''' characters or fewer gives just "B-".
    ''' </summary>
    Public Function GetSection(screensetname As String) As String
        ' Errors in the body are skipped. Mid does not throw when the start is past the end of the
        ' string; it returns an empty piece instead.
        On Error Resume Next
        If screensetname = "SCNSETD" Then
            Return "D"
        ElseIf screensetname = "MRXSS000" Then
            Return "RX"
        ElseIf screensetname = "WKSHTA" Then
            Return "A"
        ElseIf screensetname = "WKSHTC" Then
            Return "C"
        Else
            Return "B-" + Mid(screensetname, 7, 999)
        End If
    End Function

End Module
