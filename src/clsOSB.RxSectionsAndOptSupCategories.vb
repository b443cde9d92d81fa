' Checks the Rx section of the current PBP record and loads picklist categories for a field. When
' status_rx is not "1", Validate_wka_Rx_sections reads the pbpmrx rows for the qid. If the plan is
' flagged pbp_a_platino_yn "1" and the first row's benefit type is "4", it saves status_rx as "2".
' It also refills any PBPMRX screenset table so the screen shows current data.
' Load_OPTSup_Categories fills caller arrays of category labels and ids in sort order.
Partial Public Class clsOSB
 Public Function Validate_wka_Rx_sections(ByVal locqid As String) As Boolean

  Dim rstmrx As DataSet
  rstmrx = Nothing


  rstmrx = New DataSet
  Dim locmrnstd As Boolean = False

Dim rstpbp As DataRow
  Dim wkarxno As String = Nothing
Dim wkapbpplatinoyn As String = Nothing
Dim ix As Integer = 0
  Validate_wka_Rx_sections = False
  rstpbp = ScreensetRecordSets("PBP").zDataTable.rows(0)

  wkarxno = Trim(rstpbp.Item("status_rx") & Nothing)
  wkapbpplatinoyn = Trim(rstpbp.Item("pbp_a_platino_yn") & Nothing)

  If wkarxno <> "1" Then 'not markedd as no rx, check if have adequate mrx
    rstmrx = OpenRecordset("SELECT * FROM pbpmrx WHERE qid = '" & Replace(Trim(locqid), "'", "''") & "'", PublicDeclares.de_public.public_de_dataconn, Nothing)
  ' AndAlso stops before Rows(0) is read when no pbpmrx row exists; only the first row's benefit
  ' type counts.
  If wkapbpplatinoyn = "1" AndAlso rstmrx.Tables("BASE").Rows.Count > 0 AndAlso Trim(rstmrx.Tables("BASE").Rows(0).Item("MRX_BENEFIT_TYPE") & Nothing) = "4" Then
    locmrnstd = True
  End If
    rstmrx.Dispose()
' Refill errors are ignored, so a failed refresh still lets the function continue.
On Error Resume Next
  If ScreensetRecordSets.Contains("PBPMRX") Then
    ScreensetRecordSets("PBPMRX").zobjAdapter.Fill(ScreensetRecordSets("PBPMRX").zDataTable)
  End If

    On Error GoTo L1
    If wkarxno <> "1" And locmrnstd Then
    'pbp.status_rx
    SaveSQLToDatabase("PBP", ScreensetRecordSets("PBP").where, "status_rx", "2")
  End If
End If
  Validate_wka_Rx_sections = True
  rstpbp = Nothing
  Exit Function
L1:
  MsgBox("Error in Validate_wka_Rx_sections:  " & Err.Description)
End Function
  Private Sub Load_OPTSup_Categories(ByVal locfieldname As String, ByRef locCatNames() As String, ByRef loccatids() As String)

    Dim xSQL As String = Nothing

    Dim xDS As DataSet = Nothing
    On Error Resume Next
    Dim ix As Integer = 0
    Dim Total As String = Nothing

    ' Category '7j' is always included whatever the field; nmc_display picks the nmc title.
    xSQL = "select * from " &
       "(select distinct mp.category_id, iif( pl.nmc_display, mp.nmc_category_title & pl.custom_display, mp.category_title & pl.custom_display) as category_title, pl.nmc_display, mp.sort_order from master_picklist mp, picklist_lookup pl where mp.category_id = pl.category_id and (pl.fieldname = '" & Replace(locfieldname, "'", "''") & "' or pl.category_id='7j')) vz order by vz.sort_order"


    xDS = OpenRecordset(xSQL, PBPDictConn, Nothing)

    With xDS.Tables(0)
      For ix = 0 To .Rows.Count - 1
        ' Labels start at index 1, so the caller's array needs Rows.Count + 1 slots.
        locCatNames(ix + 1) = .Rows(ix)("category_id") & ": " & .Rows(ix)("category_title")
        Total += ";" & .Rows(ix)("category_id")
      Next
    End With
    ' The leading ";" makes element 0 empty, aligning ids with labels: ids A, B give ";A;B" and
    ' then {"", "A", "B"}.
    loccatids = Split(Total, ";")
    xDS.Dispose()
  End Sub
End Class
