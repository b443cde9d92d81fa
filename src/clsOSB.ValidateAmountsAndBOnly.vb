' Clears Section D premium fields and Section B "B only" benefit fields after Section A answers
' change, and warns the user about what was deleted. Validate_wka_wkd_Amts reads the first PBP
' screen row and, unless status_d is "1", works on the PBPD record for the qid. It either blanks a
' premium that no longer fits NewBenCov, or handles an empty premium by marking the record
' incomplete or calling StandaardBid_Populate. Clear_wkb_BONLY_Fields picks dictionary fields for
' the categories named in a semicolon-delimited list, blanks them, shows warnings from
' Load_BONLYWarn_Cat, and then refreshes optional benefits.
Imports System.Windows.Forms
Imports System.Data
Imports Microsoft.Office
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.Constants
Imports System.Data.OleDb
Imports Microsoft.VisualBasic

Partial Public Class clsOSB
    ''' <summary>
    ''' Returns True once the checks finish and False only when an error reaches ErrorHandler.
    ''' NewBenCov is compared with "1" for the Part A/B premium and "2" for the B-only premium.
    ''' </summary>
    Function Validate_wka_wkd_Amts(ByVal locqid As String, ByRef NewBenCov As String) As Boolean
        Dim locStmt As String
        Dim locReturnErrorMessage As String
        Dim locDataSetStr As String
        Dim locDataSet As System.Data.DataSet
        Dim locSaid_d As String
        Dim locFieldname As String
        Dim locTable As String
        Dim locPBP_A_FFS_BID_D_YN As String
        Dim locPBP_A_PLAN_TYPE As String
        Dim locpbp_a_network_flag As String
        Dim locrowpbp As DataRow
        Dim locwka_became_incomplete As Boolean
        Dim loc_d_prem_cost_yn As Boolean

        locDataSet = New System.Data.DataSet
        locwka_became_incomplete = False
        loc_d_prem_cost_yn = False
        locSaid_d = vbNullString
        Validate_wka_wkd_Amts = False

        On Error GoTo ErrorHandler
        ' Row 0 of the PBP screen table is the plan record; if the table is empty the error goes
        ' to ErrorHandler and the result stays False.
        locrowpbp = ScreensetRecordSets.Item("PBP").zDataTable.rows(0)
        ' Appending vbNullString turns a DBNull into "" before Trim, so null columns compare as
        ' empty strings.
        locSaid_d = Trim(locrowpbp("status_d") & vbNullString)
        locPBP_A_FFS_BID_D_YN = Trim(locrowpbp("PBP_A_FFS_BID_D_YN") & vbNullString)
        locPBP_A_PLAN_TYPE = Trim(locrowpbp("PBP_A_PLAN_TYPE") & vbNullString)
        locpbp_a_network_flag = Trim(locrowpbp("pbp_A_network_flag") & vbNullString)

        ' Only status_d "1" skips the Section D work; any other value, including empty, runs it.
        If locSaid_d <> "1" Then
            ' Single quotes in qid are doubled so the value stays inside the SQL string literal.
            locDataSetStr = "SELECT * FROM pbpd WHERE qid = '" & Replace(Trim(locqid), "'", "''") & "'"
            locDataSet = OpenRecordset(locDataSetStr, de_public.public_de_dataconn, Nothing)

            locTable = "PBPD"
            locStmt = " WHERE qid = '" & Replace(Trim(locqid), "'", "''") & "'"
            ' VB And does not short-circuit, so both sides are always evaluated and Rows(0) must
            ' exist. Example: NewBenCov "2" with a premium of "25" blanks the premium and sets the
            ' warning flag. NewBenCov "1" with an empty premium falls to the ElseIf.
            If NewBenCov & vbNullString <> "1" And Trim(CType(locDataSet.Tables("BASE").Rows(0).Item("PBP_D_MPLUSC_PREMIUM") & vbNullString, String)) <> vbNullString Then
                SaveSQLToDatabase(locTable, locStmt, "PBP_D_MPLUSC_PREMIUM", vbNullString)
                loc_d_prem_cost_yn = True
                locFieldname = "Part A/B Plan Premium Amount"
            ElseIf NewBenCov & vbNullString = "1" And Trim(CType(locDataSet.Tables("BASE").Rows(0).Item("PBP_D_MPLUSC_PREMIUM") & vbNullString, String)) = vbNullString Then
                ' When the FFS bid flag is "2", the record is marked incomplete later; "1" fills
                ' values from the standard bid and sets status_d to "3". Any other value changes
                ' nothing.
                If locPBP_A_FFS_BID_D_YN = "2" Then
                    locwka_became_incomplete = True
                ElseIf locPBP_A_FFS_BID_D_YN = "1" Then
                    StandaardBid_Populate(locqid, locPBP_A_PLAN_TYPE, "D-PREM", locpbp_a_network_flag)
                    SaveSQLToDatabase("PBP", ScreensetRecordSets.Item("PBP").where, "status_d", "3")
                End If
            End If

            ' This mirrors the Part A/B block for the B-only premium. If both blocks clear a
            ' value, locFieldname keeps the later B-only name, so the warning names only that
            ' field.
            If NewBenCov & vbNullString <> "2" And Trim(CType(locDataSet.Tables("BASE").Rows(0).Item("PBP_D_MPLUSC_BONLY_PREMIUM") & vbNullString, String)) <> vbNullString Then
                SaveSQLToDatabase(locTable, locStmt, "PBP_D_MPLUSC_BONLY_PREMIUM", vbNullString)
                loc_d_prem_cost_yn = True
                locFieldname = "Part B Only Plan Premium Amount"
            ElseIf NewBenCov & vbNullString = "2" And Trim(CType(locDataSet.Tables("BASE").Rows(0).Item("PBP_D_MPLUSC_BONLY_PREMIUM") & vbNullString, String)) = vbNullString Then
                If locPBP_A_FFS_BID_D_YN = "2" Then
                    locwka_became_incomplete = True
                ElseIf locPBP_A_FFS_BID_D_YN = "1" Then
                    StandaardBid_Populate(locqid, locPBP_A_PLAN_TYPE, "D-PREM", locpbp_a_network_flag)
                    SaveSQLToDatabase("PBP", ScreensetRecordSets.Item("PBP").where, "status_d", "3")
                End If
            End If

            locDataSet.Dispose()

            On Error Resume Next
            ' The PBPD screen table is refilled so it shows the blanked values; errors during the
            ' refill are ignored so they do not abort validation.
            ScreensetRecordSets.Item("PBPD").zobjAdapter.Fill(ScreensetRecordSets.Item("PBPD").zDataTable)
            On Error GoTo ErrorHandler

            If locSaid_d <> "1" And locwka_became_incomplete = True Then
                ' The extra condition leaves rows whose bid flag is "1" untouched, so records
                ' populated from the standard bid keep status "3".
                Call SaveSQLToDatabase("PBP", ScreensetRecordSets.Item("PBP").where + " and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
            End If
        End If

        Validate_wka_wkd_Amts = True

        ' A warning is shown only when a premium was actually blanked.
        If loc_d_prem_cost_yn = True Then
            Beep()
            If Trim(locFieldname & vbNullString) <> vbNullString Then
                locReturnErrorMessage = "WARNING!  The " & locFieldname & " entered in Section D has been deleted based upon the changes to Section A."
            End If
            Call MsgBox(locReturnErrorMessage)
        End If

        locrowpbp = Nothing
        Exit Function

ErrorHandler:
        Call MsgBox("Error in Validate_wka_wkd_Amts:  " & Err.Description)
        Exit Function
    End Function

    ''' <summary>
    ''' in_wkb_BONLY_fields holds category codes wrapped in semicolons, for example ";1AB;2B;". Each
    ''' code selects dictionary fields by a name fragment.
    ''' </summary>
    Sub Clear_wkb_BONLY_Fields(ByVal locqid As String, ByRef in_wkb_BONLY_fields As String)
        Dim locDataSet As System.Data.DataSet
        Dim locDataRow As System.Data.DataRow

        Dim locFieldname As String
        Dim locStmt As String
        Dim locPCFile As String
        Dim locPrevPCFile As String
        Dim locWarnBONLYcat As String

        Dim locVALIDATE As clsValidate
        Dim locLoop As Integer
        Dim locMustValidate As Boolean
        Dim locRemember As String
        Dim loccol As Microsoft.VisualBasic.Collection
        Dim locoptional As Boolean
        Dim locBcatnames(2) As String
        Dim locVALIDOptional As clsValidate
        Dim locvaloptcol As Microsoft.VisualBasic.Collection

        loccol = New Microsoft.VisualBasic.Collection
        locvaloptcol = New Microsoft.VisualBasic.Collection

        On Error GoTo ErrorHandler
        Dim locWarnBONLY(0) As String

        Call Load_BONLYWarn_Cat(in_wkb_BONLY_fields, locWarnBONLY, locBcatnames)

        ' Fields containing _LABEL or _LBL are label fields and are excluded. Ordering by pcfile
        ' keeps fields of the same table together for the save loop below.
        locStmt = "select fieldname,pcfile " & _
        "from master m " & _
        "where InStr(m.fieldname, '_BONLY') > 0 " & _
        "And InStr(m.fieldname, '_LABEL') <= 0 " & _
        "And InStr(m.fieldname, '_LBL') <= 0 " & _
        "order by pcfile "

        locDataSet = OpenRecordset(locStmt, PBPDictConn, Nothing)

        For locLoop = 0 To locDataSet.Tables("BASE").Rows.Count - 1
            locDataRow = locDataSet.Tables("BASE").Rows(locLoop)
            locMustValidate = False
            locoptional = False
            If InStr(in_wkb_BONLY_fields, ";1AB;") > 0 Then
                ' Example: with ";1AB;" a field name containing "B_1A" is blanked; if it also
                ' contains "_AMO" it is recorded as optional with "B1A". If a field matches
                ' several categories, locRemember holds the last one.
                If InStr(CType(locDataRow("fieldname"), String), "B_1A") > 0 Or InStr(CType(locDataRow("fieldname"), String), "B1A") > 0 Then
                    locMustValidate = True
                    If InStr(CType(locDataRow("fieldname"), String), "_AMO") > 0 Then
                        locoptional = True
                        locRemember = "B1A"
                    End If
                End If
            End If
            If InStr(in_wkb_BONLY_fields, ";1BB;") > 0 Then
                If InStr(CType(locDataRow("fieldname"), String), "B_1B") > 0 Or InStr(CType(locDataRow("fieldname"), String), "B1B") > 0 Then
                    locMustValidate = True
                    If InStr(CType(locDataRow("fieldname"), String), "_AMO") > 0 Then
                        locoptional = True
                        locRemember = "B1B"
                    End If
                End If
            End If
            If InStr(in_wkb_BONLY_fields, ";2B;") > 0 Then
                If InStr(CType(locDataRow("fieldname"), String), "B_2") > 0 Or InStr(CType(locDataRow("fieldname"), String), "B2") > 0 Then
                    locMustValidate = True
                    If InStr(CType(locDataRow("fieldname"), String), "_AMO") > 0 Then
                        locoptional = True
                        locRemember = "B2"
                    End If
                End If
            End If
            If locMustValidate Then
                locVALIDATE = New clsValidate
                locVALIDATE.pcfile = CType(locDataRow("pcfile"), String)
                locVALIDATE.fieldname = CType(locDataRow("fieldname"), String)
                locVALIDATE.Value = CType(locDataRow("fieldname") & vbNullString, String)
                ' The collection is keyed by fieldname, so a second row with the same fieldname
                ' raises an error that ends in ErrorHandler.
                Call loccol.Add(locVALIDATE, locVALIDATE.fieldname)
                If locoptional Then
                    locVALIDOptional = New clsValidate
                    locVALIDOptional.fieldname = CType(locDataRow("fieldname"), String)
                    locVALIDOptional.Value = locRemember
                    Call locvaloptcol.Add(locVALIDOptional, locVALIDOptional.fieldname)
                    locVALIDOptional = Nothing
                End If
                locVALIDATE = Nothing
            End If
            locDataRow = Nothing
        Next locLoop

        locDataSet.Dispose()
        locPCFile = vbNullString
        locStmt = vbNullString
        ' VB Collections are 1-based. The WHERE clause is rebuilt only when pcfile changes, and it
        ' holds the same qid filter each time.
        For locLoop = 1 To loccol.Count
            If locPrevPCFile <> loccol(locLoop).pcfile Then
                locPCFile = loccol(locLoop).pcfile
                locStmt = " WHERE qid = '" & Replace(Trim(locqid), "'", "''") & "'"
            End If
            If locPCFile <> vbNullString Then
                ' Each selected field is set to Nothing in its own table for this qid.
                SaveSQLToDatabaseRaw(locPCFile, locStmt, loccol(locLoop).fieldname, Nothing)
            End If
            locPrevPCFile = loccol(locLoop).pcfile
        Next locLoop

        Call DisplayWarn(locWarnBONLY, 0, "BONLY", Nothing)
        ' Update_OSB_Collection runs once per optional (_AMO) field, with the same qid each time.
        For locLoop = 1 To locvaloptcol.Count
            locRemember = locvaloptcol(locLoop).Value & vbNullString
            Call Update_OSB_Collection(locqid)
        Next locLoop
        ' Optional benefits are cleared last, after the B-only fields have been blanked and the
        ' collection updated.
        Call Clear_wkd_Op_Benefits(locqid, "BONLYOPT")

        loccol = Nothing
        locvaloptcol = Nothing
        Exit Sub

ErrorHandler:
        Call MsgBox("An error occurred in Clear_wkb_BONLY_fields.  Please see your " & _
        "System Administrator." & vbCrLf & vbCrLf & _
        "Error is:  " & Err.Description)
        Exit Sub
    End Sub

    ''' <summary>
    ''' locBcatnames must allow index 2. Index 0 of the result stays empty and the names start at 1.
    ''' Example: ";1BB;2B;" gives "", then the #1b name, then the #2 SNF name.
    ''' </summary>
    Sub Load_BONLYWarn_Cat(ByRef in_wkb_BONLY_fields As String, ByRef locWarnBONLYcat() As String, ByRef locBcatnames() As String)
        Dim locB As Integer
        Dim locBarray() As String

        ReDim locWarnBONLYcat(0)
        On Error Resume Next
        ReDim locBarray(2)

        locBarray(0) = "1AB"
        locBarray(1) = "1BB"
        locBarray(2) = "2B"

        locBcatnames(0) = "#1a Inpat Hosp Acute - B Only    "
        locBcatnames(1) = "#1b Inpatient Psych Hosp - B Only"
        locBcatnames(2) = "#2  SNF - B Only                 "

        For locB = LBound(locBarray) To UBound(locBarray)
            ' InStr returns a position, and any nonzero position counts as True.
            If InStr(in_wkb_BONLY_fields, ";" & Trim(locBarray(locB)) & ";") Then
                ' On the first match a fresh two-slot array replaces the one-slot placeholder.
                ' Each later match grows the array by one and preserves the earlier names.
                If LBound(locWarnBONLYcat) = 0 And UBound(locWarnBONLYcat) = 0 Then
                    ReDim locWarnBONLYcat(1)
                Else
                    ReDim Preserve locWarnBONLYcat(UBound(locWarnBONLYcat) + 1)
                End If
                locWarnBONLYcat(UBound(locWarnBONLYcat)) = locBcatnames(locB)
            End If
        Next
    End Sub
End Class
