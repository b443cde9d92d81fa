' Holds validation helpers for plan data. A begin/end pair of validation values is copied into a
' keyed collection when both are present. The benefit coverage code and the Part B premium are
' read from single rows. Category picklists are loaded through a shared cache keyed by picklist
' type and field name. Warnings are added when a preferred specialty tier coinsurance or copayment
' exceeds a maximum.
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports Microsoft.Office.Interop
Imports System.Data.SqlClient

Partial Module basPBPValidate

    Private Sub Fill_Interval_Collection(ByRef validate_interval_collection As Collection, ByRef inBegFieldName As String, ByRef inEndFieldName As String)
        ' Adding a key that already exists raises an error, which is skipped here, so the existing
        ' entry stays and the next step still runs.
        On Error Resume Next
        Dim minval As String
        Dim maxval As String
        Dim aclsvalidate As clsValidate


        minval = Trim(GetValidateValue(inBegFieldName))
        maxval = Trim(GetValidateValue(inEndFieldName))

        ' Trimmed blanks compare equal to vbNullString, so a begin of "5" with an end of "  " adds
        ' nothing.
        If minval <> vbNullString And maxval <> vbNullString Then
            aclsvalidate = New clsValidate
            aclsvalidate.FieldName = inBegFieldName
            aclsvalidate.Value = minval
            ' Each entry is keyed by its field name, so it can later be fetched by that name.
            validate_interval_collection.Add(aclsvalidate, aclsvalidate.FieldName)
            aclsvalidate = Nothing


            aclsvalidate = New clsValidate
            aclsvalidate.FieldName = inEndFieldName
            aclsvalidate.Value = maxval
            validate_interval_collection.Add(aclsvalidate, aclsvalidate.FieldName)
            aclsvalidate = Nothing
        End If
    End Sub
    Public Function GetBenefitCoverage() As String
        Dim row As DataRow = ScreensetRecordSets("PBP").zDatatable.rows(0)
        ' Concatenating with vbNullString turns a DBNull into an empty string. The cached table
        ' must hold at least one row.
        Return row("PBP_A_BEN_COV") & vbNullString
    End Function
    Private Function GetMedicareBPremium() As String
        Dim premium As String = Nothing
        Dim rsPBPPlans As DataSet = Nothing
        Dim strSQL As String = Nothing

        On Error GoTo MedicareBPremiumErr
        rsPBPPlans = Transaction.OpenRecordset("select * from MedPartB_Prem ", PublicDeclares.de_public.pbpplansconn, Nothing)

        If rsPBPPlans.Tables("BASE").Rows.Count > 0 Then
            If Trim(rsPBPPlans.Tables("BASE").Rows(0)("Partb_Prem_Amt") & vbNullString) <> vbNullString Then
                If IsNumeric(Trim(rsPBPPlans.Tables("BASE").Rows(0)("Partb_Prem_Amt") & vbNullString)) Then
                    ' Val then Format gives two decimals, so "96.4" becomes "96.40" and 0.5
                    ' becomes ".50", because # does not force a leading zero.
                    premium = Format(Val(Trim(rsPBPPlans.Tables("BASE").Rows(0)("Partb_Prem_Amt") & vbNullString)), "####.00")
                End If
            End If
        End If

        rsPBPPlans.Dispose()
        ' Stays Nothing when the table has no rows or the amount is blank or non-numeric.
        Return premium
MedicareBPremiumErr:
        premium = Nothing
        rsPBPPlans.Dispose()
        Share.MsgBox("An error has occurred in GetMedicareBPremium.  Please see your System Administrator for Assistance." & vbCrLf & "Error:" & Err.Description & " (" & Err.Number & ")")
        Return premium
    End Function
    Public Function Load_Services_SubCat(ByVal locfieldname As String, Optional ByVal dictOverride As Boolean = False) As ICollection
        Dim retVal As New List(Of KeyValuePair(Of String, String))

        ' A cached list for this field skips the query, so the database is read once per field
        ' name.
        If PublicDeclares.publicData.Contains(CacheLookup.PICKLIST, locfieldname) Then
            retVal = PublicDeclares.publicData.Item(CacheLookup.PICKLIST).Item(locfieldname)
        Else
            ' Single quotes in the field name are doubled to keep the SQL literal intact. The IIf
            ' picks the alternate title when nmc_display is true and always appends
            ' custom_display.
            Dim strSQL As String = "select * from (select distinct mp.category_id, iif( pl.nmc_display, mp.nmc_category_title & pl.custom_display, mp.category_title & pl.custom_display) as category_title, pl.nmc_display, mp.sort_order from master_picklist mp, picklist_lookup pl where mp.category_id = pl.category_id And pl.fieldname = '" & Replace(locfieldname, "'", "''") & "') vz order by vz.sort_order"
            Using rsCategories As DataSet = Transaction.OpenRecordset(strSQL, basPBPShare.PBPDictConn, Nothing)
                Dim i As Integer
                For i = 0 To rsCategories.Tables("BASE").Rows.Count - 1
                    ' Category 3 titled "Dental" displays as "B3: Dental", while the pair's key is
                    ' the bare ID.
                    Dim keyval As String = "B" & rsCategories.Tables("BASE").Rows(i)("category_id") & ": " & rsCategories.Tables("BASE").Rows(i)("category_title")
                    Dim textval As String = rsCategories.Tables("BASE").Rows(i)("category_id") 'makes the value the ID for easy look up later.
                    retVal.Add(New KeyValuePair(Of String, String)(textval, keyval))
                Next
            End Using

            ' The list is cached even when empty.
            PublicDeclares.publicData.Add(retVal, CacheLookup.PICKLIST, locfieldname)
        End If

        If dictOverride = True Then
            ' The pairs are keyed by category ID, and ToDictionary requires those IDs to be
            ' unique.
            Dim cDictionary As Dictionary(Of String, String) = retVal.ToDictionary(Function(x) x.Key, Function(x) x.Value)
            Return cDictionary
        Else
            Return retVal
        End If
    End Function
    ''' <summary>
    ''' location is 1-based. A thetype of "%" checks coinsurance, and any other thetype is printed
    ''' as a prefix, so a maxvalue of 50 reads "50%" or "$50".
    ''' </summary>
    Private Sub ValidateSpecialtyPreferrredValues(maxvalue As Double, thetype As String, fieldname As String, locrecset As DataSet, location As Integer, specialtier As String, locPreferredSpecialtyTierID As String, errormsgtype As String, ByRef ErrorCollection As Collection, locErrorLocation As String, locvars As Collection)
        Dim stringtoprint As String = ""

        If thetype = "%" Then
            stringtoprint = "Coinsurance Percentage"
            ' Val of a blank field is 0, so an empty value never warns unless maxvalue is
            ' negative.
            If Val(Trim(locrecset.Tables("BASE").Rows(location - 1)(fieldname) & vbNullString)) > maxvalue Then
                Fill_Warn_Array(locvars, fieldname, "Preferred Specialty Tier " & stringtoprint & " cannot be greater than " & maxvalue & thetype & ".", errormsgtype, ErrorCollection, "Tier " & locPreferredSpecialtyTierID & " - " & locErrorLocation)
            End If
        Else
            stringtoprint = "Copayment Amount"
            If Val(Trim(locrecset.Tables("BASE").Rows(location - 1)(fieldname) & vbNullString)) > maxvalue Then
                Fill_Warn_Array(locvars, fieldname, "Preferred Specialty Tier " & stringtoprint & " cannot be greater than " & thetype & maxvalue & ".", errormsgtype, ErrorCollection, "Tier " & locPreferredSpecialtyTierID & " - " & locErrorLocation)
            End If
        End If
    End Sub


End Module
