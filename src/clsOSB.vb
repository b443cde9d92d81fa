' Loads one record's benefit field values, keyed by qid, into a keyed collection and resets plan
' status flags when certain values move between "2" and "3". Build_OSB_Collections must run first:
' it creates one clsValidate per field name from FillOSBTabFldCols. After that,
' Update_OSB_Collection can refresh the values. It asks BuildSQLString for a single joined SELECT
' over the main tables, then runs separate queries for the PBPB20 and PBPC fields. Every routine
' traps its own errors, shows a message box and returns early.
Imports Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6
Imports System.Data.OleDb
Imports System.Math
Imports excel = Microsoft.Office.Interop.Excel
Imports Softrams.AccessHelper

Partial Public Class clsOSB

#Region "    OSB collection is created, validated, ..."

    ''' <summary>
    ''' Items are keyed by field name, so callers can look them up by name or by 1-based index.
    ''' </summary>
    Public OSB_Collection As New Collection

    Public Sub Build_OSB_Collections()
        On Error GoTo ErrorHandler
        Dim aTmpArr_FieldCol As New Dictionary(Of String, String)
        Dim aTmpOpArr As New List(Of String)
        Dim aTmpOSBValidate As clsValidate
        Dim aKey As String

        ' The collection is filled only once; later calls do nothing until it is emptied.
        If OSB_Collection.Count = 0 Then
            FillOSBTabFldCols(aTmpArr_FieldCol, Nothing, aTmpOpArr)
            For Each aKey In aTmpArr_FieldCol.Keys
                aTmpOSBValidate = New clsValidate
                aTmpOSBValidate.fieldname = aKey
                aTmpOSBValidate.Value = Nothing
                ' Collection.Add raises an error on a duplicate key, which sends control to the
                ' handler below and stops adding the remaining fields.
                OSB_Collection.Add(aTmpOSBValidate, aTmpOSBValidate.fieldname)
                aTmpOSBValidate = Nothing
            Next aKey

        End If
        Exit Sub
ErrorHandler:
        MsgBox("An error occurred in clsOSB.Build_OSB_Collections.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
    End Sub

    ''' <summary>
    ''' Expects Build_OSB_Collections to have run already, because the PBP_B20 and PBP_C items are
    ''' read by name further down.
    ''' </summary>
    Public Sub Update_OSB_Collection(ByVal locqid As String)
        On Error GoTo ErrorHandler
        Dim aTmpArr_ValueCol As New Dictionary(Of String, String)
        Dim aTmpSQLStr As String = Nothing
        Dim aRecordSet As DataSet = Nothing
        Dim aNewValue As String = Nothing
        Dim aValueChange As Boolean = False
        Dim I As Integer


        ' The dictionary maps field name to table name: BuildSQLString uses its Values as tables
        ' and its Keys as columns.
        BuildTmpOpSupArrays(Nothing, aTmpArr_ValueCol)
        BuildSQLString(locqid, aTmpArr_ValueCol, aTmpSQLStr)
        ' A Nothing SQL string means no usable fields or tables, so the main query is skipped but
        ' the PBPB20 and PBPC queries still run.
        If aTmpSQLStr <> Nothing Then
            aRecordSet = OpenRecordset(aTmpSQLStr, PBPDataConn, Nothing)
            If aRecordSet.Tables("BASE").Rows.Count > 0 Then
                For I = 1 To OSB_Collection.Count
                    'Changed 3/27/2012 to include PBPC and PBPB20 tables
                    If InStr(OSB_Collection.Item(I).fieldname, "PBP_C") > 0 Or InStr(OSB_Collection.Item(I).fieldname, "PBP_B20") > 0 Then GoTo SkipThis
                    ' PBP_C and PBP_B20 fields are left out here because the two separate queries
                    ' below fill them.
                    If OSB_Collection.Item(I).value <> aRecordSet.Tables("BASE").Rows(0).Item(OSB_Collection.Item(I).fieldname) & vbNullString Then
                        ' And binds tighter than Or, so this reads (old is "3" or empty) and new
                        ' is "2", or old is "2" and (new is "3" or empty). For example, "3"→"2" or
                        ' ""→"2" flags a change, while "1"→"2" does not.
                        If (OSB_Collection.Item(I).value = "3" Or OSB_Collection.Item(I).value & vbNullString = vbNullString) And aRecordSet.Tables("BASE").Rows(0).Item(OSB_Collection.Item(I).fieldname) & vbNullString = "2" Or OSB_Collection.Item(I).value = "2" And (aRecordSet.Tables("BASE").Rows(0).Item(OSB_Collection.Item(I).fieldname) & vbNullString = "3" Or aRecordSet.Tables("BASE").Rows(0).Item(OSB_Collection.Item(I).fieldname) & vbNullString = vbNullString) Then
                            aValueChange = True
                        End If
                    End If
                    ' The new value is stored whether or not it differs; DBNull & vbNullString
                    ' becomes "".
                    OSB_Collection.Item(I).value = aRecordSet.Tables("BASE").Rows(0).Item(OSB_Collection.Item(I).fieldname) & vbNullString
SkipThis:
                Next I
            End If
        End If
        If aRecordSet IsNot Nothing Then aRecordSet.Dispose()


        aRecordSet = OpenRecordset("SELECT PBP_B20_BENDESC_AMO from PBPB20 where qid='" & Replace(locqid, "'", "''") & "'", PBPDataConn, Nothing)
        If aRecordSet.Tables("BASE").Rows.Count > 0 Then
            ' Unlike the loop above, only a direct "3"↔"2" switch counts here; an empty old or new
            ' value never flags a change.
            If OSB_Collection.Item("PBP_B20_BENDESC_AMO").value = "3" And aRecordSet.Tables("BASE").Rows(0).Item("PBP_B20_BENDESC_AMO") & vbNullString = "2" Or OSB_Collection.Item("PBP_B20_BENDESC_AMO").value = "2" And aRecordSet.Tables("BASE").Rows(0).Item("PBP_B20_BENDESC_AMO") & vbNullString = "3" Then
                aValueChange = True
            End If
            OSB_Collection.Item("PBP_B20_BENDESC_AMO").value = aRecordSet.Tables("BASE").Rows(0).Item("PBP_B20_BENDESC_AMO") & vbNullString
        Else
            ' With no PBPB20 row for this qid, the field is cleared rather than left with the
            ' previous record's value.
            OSB_Collection.Item("PBP_B20_BENDESC_AMO").value = Nothing
        End If
        aRecordSet.Dispose()


        ' PBPC values are only copied, so they never set aValueChange.
        aRecordSet = OpenRecordset("SELECT PBP_C_POS_BENDESC_AMO, PBP_C_VT_US_MO from PBPC where qid='" & Replace(locqid, "'", "''") & "'", PBPDataConn, Nothing)
        If aRecordSet.Tables("BASE").Rows.Count > 0 Then
            OSB_Collection.Item("PBP_C_POS_BENDESC_AMO").value = aRecordSet.Tables("BASE").Rows(0).Item("PBP_C_POS_BENDESC_AMO") & vbNullString
            OSB_Collection.Item("PBP_C_VT_US_MO").value = aRecordSet.Tables("BASE").Rows(0).Item("PBP_C_VT_US_MO") & vbNullString
        Else
            OSB_Collection.Item("PBP_C_POS_BENDESC_AMO").value = Nothing
            OSB_Collection.Item("PBP_C_VT_US_MO").value = Nothing
        End If
        aRecordSet.Dispose()

        ' When a tracked value flipped, a C or D status of "3" drops back to "2", unless that
        ' section's FFS bid flag is "1". A status_a of "4" then drops to "3".
        If aValueChange And Not IsNothing(ScreensetRecordSets) Then
            With CType(ScreensetRecordSets("PBP").zDataTable.rows(0), DataRow)
                If .Item("status_c") & vbNullString = "3" And _
                .Item("PBP_A_FFS_BID_C_YN") & vbNullString <> "1" Then
                    SaveSQLToDatabase("PBP", ScreensetRecordSets("PBP").where, "status_c", "2")
                    If .Item("status_a") & vbNullString = "4" Then 'reset to 3
                        SaveSQLToDatabase("PBP", ScreensetRecordSets("PBP").where, "status_a", "3")
                    End If
                End If
                If .Item("status_d") & vbNullString = "3" And _
                .Item("PBP_A_FFS_BID_D_YN") & vbNullString <> "1" Then
                    SaveSQLToDatabase("PBP", ScreensetRecordSets("PBP").where, "status_d", "2")
                    If .Item("status_a") & vbNullString = "4" Then 'reset to 3
                        SaveSQLToDatabase("PBP", ScreensetRecordSets("PBP").where, "status_a", "3")
                    End If
                End If
            End With
        End If
        aTmpArr_ValueCol = Nothing
        Exit Sub
ErrorHandler:
        MsgBox("An error occurred in clsOSB.Update_OSB_Collection.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
    End Sub

    ''' <summary>
    ''' Returns True when no subsection is given, or when FieldName contains any of the listed
    ''' substrings. It returns False otherwise, or on error.
    ''' </summary>
    Private Function IsAMOField(ByRef inSubSectionStr As String, ByRef aTmpInstrTest As List(Of String), ByRef FieldName As String) As Boolean
        On Error GoTo ErrorHandler
        Dim lIsAMOField As Boolean = False
        Dim I As Integer

        ' In Visual Basic a string compared with Nothing is treated as empty, so "" also returns
        ' True here.
        If inSubSectionStr = Nothing Then
            Return True
        End If

        For I = 0 To aTmpInstrTest.Count - 1
            If InStr(FieldName, aTmpInstrTest(I)) > 0 Then
                Return True
            End If
        Next
        Return lIsAMOField

ErrorHandler:
        lIsAMOField = False
        MsgBox("An error occurred in clsOSB.IsAMOField.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
        Return lIsAMOField
    End Function

    ''' <summary>
    ''' Builds one SELECT over every distinct table in InFieldCol's values, joining the tables on
    ''' qid. It returns Nothing when there are no columns or tables.
    ''' </summary>
    Private Sub BuildSQLString(ByVal locqid As String, ByRef InFieldCol As Dictionary(Of String, String), ByRef locSQLStr As String)
        On Error GoTo ErrorHandler
        'consolidate all of the tables listed in infieldvalue and  
        'dynamically create sql string to retrieve all of the field values for the ha_assessment_ta table
        Dim aFieldStr As String = Nothing
        Dim atableStr As String = Nothing
        Dim aEqualStr As String = Nothing
        Dim qidcondition_table As String = Nothing

        ' Several fields share a table, so the table names are de-duplicated before the FROM and
        ' WHERE parts are built.
        Dim aTableArr As String() = (From str In InFieldCol.Values Select str Distinct).ToArray

        Dim aTableList As New List(Of String)

        For Each table As String In aTableArr
            ' The first kept table gets the qid literal, with single quotes doubled. Each later
            ' table is tied to the first. For tables PBP and PBPD with qid 42 this gives PBP.qid =
            ' '42' and PBP.qid = PBPD.qid, joined with "AND ".
            If Not InStr(table, "PBPC") > 0 And Not table = "PBPB20" Then

                If qidcondition_table <> Nothing Then
                    aTableList.Add(qidcondition_table & Trim(table) & ".qid ")
                Else
                    aTableList.Add(Trim(table) & ".qid = '" & Trim(Replace(locqid, "'", "''")) & "'")
                    qidcondition_table = Trim(table) & ".qid = "
                End If

            End If
        Next


        ' This filter drops only names exactly equal to PBPC or PBPB20, while the loop above drops
        ' any name containing PBPC.
        atableStr = String.Join(", ", aTableArr.Where(Function(x) x <> "PBPC" And x <> "PBPB20").ToArray)

        aEqualStr = String.Join("AND ", aTableList.ToArray)
        ' Columns whose names contain PBP_C or PBP_B20 are left out, matching the tables excluded
        ' above.
        For Each aKey As String In InFieldCol.Keys
            If InStr(aKey, "PBP_C") > 0 Or InStr(aKey, "PBP_B20") > 0 Then
                GoTo SkipThis
            End If
            aFieldStr = aFieldStr & aKey & ", "
SkipThis:
        Next aKey

        'Added 5/03/2012 to prevent invalid SQL statement
        If aFieldStr = Nothing Or atableStr = Nothing Then
            locSQLStr = Nothing
            Exit Sub
        End If

        ' Trim removes the trailing space and TrimEnd the last comma, so "A, B, " becomes "A, B".
        aFieldStr = Trim(aFieldStr).TrimEnd(",")
        locSQLStr = "SELECT " & aFieldStr & " FROM " & atableStr & " WHERE " & aEqualStr

        Exit Sub
' On error the caller receives Nothing and skips the main query.
ErrorHandler:
        locSQLStr = Nothing
        MsgBox("An error occurred in clsOSB.BuildSQLString.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
    End Sub

#End Region

End Class
