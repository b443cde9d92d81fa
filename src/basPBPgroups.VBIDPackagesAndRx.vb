' Clears and copies VBID data held beside the regular plan data, and keeps the VBID daily copay
' fields in step. Package removal nulls the package answers in PBPB19 on PBPDataConn, then deletes
' the linked VBID benefit rows on VBIDDataConn. Section clearing builds batched UPDATE statements
' from the field list in the dictionary. The Rx part first copies the one-month numerators from
' PBPMRX_T into PBPMRX_T_VBID, then derives daily copays from them, or clears those daily copays
' for the current VBID group, updating any matching textboxes on frmPaint.
Imports PBP2022.basSilverPlatter
Imports PBP2022.basIO

Imports QFR.QuestionFlowHelper
Imports PBP2022.Transaction
Imports PBP2022.PublicDeclares
Imports PBP2022.basPBPShare
Imports PBP2022.calculateBids
Imports PBP2022.basSharedFunctions
Partial Module basPBPgroups

    ''' <summary>
    ''' Acts only when vbidtype is exactly "19A" or "19B"; any other value runs no SQL. The PBPB19
    ''' answers are nulled first, then every VBID table row for the qid is deleted, with no filter
    ''' on package number.
    ''' </summary>
    Public Sub DeleteAllVBIDPackages(ByVal vbidtype As String, ByVal currQID As String, ByVal fieldname As v)

        Dim SQLStr As String = ""
        ' Doubles single quotes so the qid can sit inside the quoted SQL literals built below.
        currQID = Replace(currQID, "'", "''")

        ' When the field being answered is the cost Y/N question itself, only the package count is
        ' nulled, so the answer just given survives. Any other field nulls both the Y/N answer and
        ' the count.
        If vbidtype = "19A" Then
            If fieldname = v.PBP_B19A_REDUCT_COST_YN Then
                SQLStr = "UPDATE PBPB19 set PBP_B19A_REDUCT_PACKAGE_NUM = null WHERE qid = '" & currQID & "'"
                TransactionExecute(PBPDataConn, SQLStr)


            Else
                SQLStr = "UPDATE PBPB19 set PBP_B19A_REDUCT_COST_YN = null, PBP_B19A_REDUCT_PACKAGE_NUM = null WHERE qid = '" & currQID & "'"
                TransactionExecute(PBPDataConn, SQLStr)

            End If


            ' The 19A package tables are all deleted through VBIDDataConn, whereas the PBPB19
            ' update above used PBPDataConn.
            SQLStr = "DELETE FROM PBPB19_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB19_2_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB19_3_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB1_B19A_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB1_2_B19A_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB2_B19A_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)


        ElseIf vbidtype = "19B" Then
            ' Same pattern as 19A: keep the ADD_COST_YN answer when it is the triggering field,
            ' otherwise null it along with the package count.
            If fieldname = v.PBP_B19B_ADD_COST_YN Then
                SQLStr = "UPDATE PBPB19 set PBP_B19B_ADD_PACKAGE_NUM = null WHERE qid = '" & currQID & "'"
                TransactionExecute(PBPDataConn, SQLStr)

            Else
                SQLStr = "UPDATE PBPB19 set PBP_B19B_ADD_COST_YN = null, PBP_B19B_ADD_PACKAGE_NUM = null WHERE qid = '" & currQID & "'"
                TransactionExecute(PBPDataConn, SQLStr)

            End If

            ' 19B packages reach many more benefit sections, so rows are removed from each
            ' B-section VBID table listed here, one statement per table.
            SQLStr = "DELETE FROM PBPB19_4_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB1_B19B_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB1_2_B19B_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB2_B19B_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB3_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB4_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB7_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB9_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB10_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB13_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB13_2_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB13_3_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB14_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB14_2_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB14_3_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB16_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB17_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

            SQLStr = "DELETE FROM PBPB18_VBID WHERE qid = '" & currQID & "'"
            TransactionExecute(VBIDDataConn, SQLStr)

        End If


    End Sub

    ''' <summary>
    ''' This function sets the vbid benefit R values to null (when you switch from RXBEN to VBID)
    ''' </summary>
    ''' <param name="category">Vbid category: A, B, C, D, E (most are purposely left blank)</param>
    ''' <param name="tablename">The vbid table that matches the category being cleared</param>
    ''' <param name="where">Assumed to be like "where qid = 'currQID'" which is appended to the update batch for a particular field</param>
    ''' <remarks></remarks>
    Public Sub ClearVBIDBSection(ByVal category As String, ByVal tablename As String, ByVal where As String)
        ' rowcnt counts the fields placed in the current UPDATE batch and is reset after each
        ' flush. cnt walks the whole field list.
        Dim BDS As New DataSet, cnt As Integer, rowcnt As Integer
        Try
            Dim SQLstr As String
            ' Picks the data fields on VBID screensets whose section is "B" plus the upper-cased
            ' category, e.g. category "c" gives section 'BC'. Fields with edittype 4 or 21 are
            ' left out, so they are never nulled.
            SQLstr = "select v.fieldname from screenlevel_xwalktest x, views v, master m where screensetname like ('VBID%') and x.[section] = 'B" & UCase(Replace(category, "'", "''")) & "' And x.screenname=v.screenname and v.fieldname=m.fieldname and m.edittype not in (4,21)"

            ' The rows come back in the table named "BASE", which the loop below reads.
            BDS = OpenRecordset(SQLstr, PBPDictConn, Nothing)

            ' tablename is concatenated without quoting, so it must be a valid table name supplied
            ' by the caller.
            Dim SQLupdate As String = "UPDATE " & tablename & " SET "

            For cnt = 0 To BDS.Tables("BASE").Rows.Count - 1
                With BDS.Tables("BASE").Rows(cnt)
                    rowcnt = rowcnt + 1
                    ' The first field in each batch takes no leading comma, so every flush
                    ' restarts the list cleanly.
                    If rowcnt = 1 Then
                        SQLupdate += " " & .Item("fieldname") & "=null"
                    Else
                        SQLupdate += ", " & .Item("fieldname") & "=null"
                    End If
                End With
                ' A flush happens once the batch reaches 51 fields. For example, 120 fields run as
                ' three statements of 51, 51 and 18. The where text is appended verbatim, so it
                ' must include the WHERE keyword.
                If rowcnt > 50 Then 'up to 160 fields supported in a single update in vbid tables - implemented 50 for max reliability
                    SQLupdate += " " & where
                    TransactionExecute(de_public.public_de_vbidconn, SQLupdate)
                    rowcnt = 0
                    SQLupdate = "UPDATE " & tablename & " SET "
                End If
            Next

            ' Closes the last partial batch. If the field count is zero or an exact multiple of
            ' 51, rowcnt is 0 here and nothing more runs.
            SQLupdate += " " & where
            BDS.Dispose()
            If rowcnt > 0 Then TransactionExecute(de_public.public_de_vbidconn, SQLupdate)


        Catch ex As Exception
            Share.MsgBox("Err: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Collects all the 1 month tier cost numerators for copays and makes sure the value is pulled over into the appropriate VBID
    ''' fields for storage and calculation and display purposes
    ''' </summary>
    ''' <param name="qid"></param>
    ''' <remarks></remarks>
    Public Sub Prepop_VBID_RX(ByVal qid As String)
        ' The five PBPMRX_T numerator columns to copy. Each is saved to the PBPMRX_T_VBID column
        ' of the same name plus "_VB".
        Dim MRXFieldsArray() As String = {"MRX_TIER_RSTD_1M_NUM", "MRX_TIER_RSPLT_1M_NUM", "MRX_TIER_MOSTD_1M_NUM", "MRX_TIER_MOSPLT_1M_NUM", "MRX_TIER_LTCP_1M"}
        Dim ds As New DataSet
        qid = Replace(qid, "'", "''")
        Try
            ' Only tier type '1' rows for this qid are read, sorted by the numeric value of the
            ' tier id so that "10" follows "9".
            ds = OpenRecordset("select QID,MRX_TIER_ID,MRX_TIER_RSTD_1M_NUM,MRX_TIER_RSPLT_1M_NUM,MRX_TIER_MOSTD_1M_NUM,MRX_TIER_MOSPLT_1M_NUM,MRX_TIER_LTCP_1M from PBPMRX_T where MRX_TIER_TYPE_ID = '1' and QID = '" & qid & "' order by val(MRX_TIER_ID) asc", PBPDataConn, Nothing)

            Dim dt As DataTable = ds.Tables(0)
            If dt.Rows.Count > 0 Then
                For cnt As Integer = 0 To dt.Rows.Count - 1
                    For fld_cnt As Integer = 0 To MRXFieldsArray.Length - 1
                        ' One save per tier per field, e.g. 3 tiers give 15 saves. The target row
                        ' is matched on qid and tier id only. Appending Nothing turns DBNull into
                        ' "", so a null source value is saved as an empty string.
                        SaveSQLToDatabaseRaw("PBPMRX_T_VBID", "where QID = '" & qid & "' and MRX_TIER_ID = '" & Replace(dt.Rows(cnt).Item("MRX_TIER_ID") & Nothing, "'", "''") & "'", MRXFieldsArray(fld_cnt) & "_VB", Trim(dt.Rows(cnt).Item(MRXFieldsArray(fld_cnt)) & Nothing))
                    Next
                Next
            End If
            dt = Nothing

        Catch ex As Exception
            Share.MsgBox("Error PX7G: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sub to calculate the daily copays for all the vbid datatables - copies most of the code from basSharedFunctions.CalculateDailyCopay - 5/17/2017
    ''' </summary>
    Public Sub CalculateDailyCopay_VBID(ByRef currentscreentext As String, ByRef CurrQID As String, ByRef DEform As Form)
        Dim RXds As New DataSet
        ' These three arrays are parallel and indexed 1 to 7, with slot 0 unused. Each slot pairs
        ' a daily result column with its one-month maximum and numerator.
        Dim MRXCopayVBDailyArray(7) As String
        Dim MRXCOP_1MMaxArray(7) As String
        Dim MRXCOP_1MNumArray(7) As String
        Dim Tablename As String = "PBPMRX_T_VBID"
        Dim MRXtiergroupid As String = Nothing
        Dim MRXtierid As String = Nothing
        Dim MRXtiertypeid As String = Nothing
        Dim WhereText As String = ""
        Dim MRXQIDstr As String = ""
        MRXCopayVBDailyArray(1) = "MRX_TIER_RSTD_COPAY_DAILY_VB"
        MRXCopayVBDailyArray(2) = "MRX_TIER_RSPFD_COPAY_DAILY_VB"
        MRXCopayVBDailyArray(3) = "MRX_TIER_RSSTD_COPAY_DAILY_VB"
        MRXCopayVBDailyArray(4) = "MRX_TIER_MOSTD_COPAY_DAILY_VB"
        MRXCopayVBDailyArray(5) = "MRX_TIER_MOSPFD_COPAY_DAILY_VB"
        MRXCopayVBDailyArray(6) = "MRX_TIER_MOSSTD_COPAY_DAILY_VB"
        MRXCopayVBDailyArray(7) = "MRX_TIER_LTCP_COPAY_DAILY_VB"
        MRXCOP_1MMaxArray(1) = "MRX_TIER_RSTD_COPAY_1M_MAX"
        MRXCOP_1MMaxArray(2) = "MRX_TIER_RSPFD_COPAY_1M_MAX"
        MRXCOP_1MMaxArray(3) = "MRX_TIER_RSSTD_COPAY_1M_MAX"
        MRXCOP_1MMaxArray(4) = "MRX_TIER_MOSTD_COPAY_1M_MAX"
        MRXCOP_1MMaxArray(5) = "MRX_TIER_MOSPFD_COPAY_1M_MAX"
        MRXCOP_1MMaxArray(6) = "MRX_TIER_MOSSTD_COPAY_1M_MAX"
        MRXCOP_1MMaxArray(7) = "MRX_TIER_LTCP_COPAY_1M_MAX"
        MRXCOP_1MNumArray(1) = "MRX_TIER_RSTD_1M_NUM_VB"
        MRXCOP_1MNumArray(2) = "MRX_TIER_RSPLT_1M_NUM_VB"
        ' Slots 2 and 3 both read the RSPLT numerator, and slots 5 and 6 both read MOSPLT. So the
        ' PFD and SSTD daily values share one divisor.
        MRXCOP_1MNumArray(3) = "MRX_TIER_RSPLT_1M_NUM_VB"
        MRXCOP_1MNumArray(4) = "MRX_TIER_MOSTD_1M_NUM_VB"
        MRXCOP_1MNumArray(5) = "MRX_TIER_MOSPLT_1M_NUM_VB"
        MRXCOP_1MNumArray(6) = "MRX_TIER_MOSPLT_1M_NUM_VB"
        MRXCOP_1MNumArray(7) = "MRX_TIER_LTCP_1M_VB"
        Try
            'open pbpmrx_t and loop through all 7 single day copay fields and calculate value
            Dim MRXNum As String, MRXMax As String, Result As String

            ' A VBID screen title containing "(" limits the work to one tier group. The two
            ' characters after the first "(" are read with Val, so "(2)" gives "2" and "(12)"
            ' gives "12".
            If UCase(currentscreentext).Contains("VBID") And UCase(currentscreentext).Contains("(") Then
                Dim currVBIDType = Val(Mid(currentscreentext, InStr(currentscreentext, "(") + 1, 2)).ToString
                RXds = OpenRecordset("select * from pbpmrx_t_VBID where qid = '" & Replace(CurrQID, "'", "''") & "' and mrx_tier_group_id = '" & currVBIDType & "' order by val(mrx_tier_group_id), val(mrx_tier_type_id), val(mrx_tier_id)", VBIDDataConn, Nothing)
            Else
                ' Without a group in the title, every group for the qid is processed.
                RXds = OpenRecordset("select * from pbpmrx_t_VBID where qid = '" & Replace(CurrQID, "'", "''") & "' order by val(mrx_tier_group_id), val(mrx_tier_type_id), val(mrx_tier_id)", VBIDDataConn, Nothing)
            End If

            Dim RXdt As DataTable = RXds.Tables(0)
            If RXdt.Rows.Count > 0 Then
                For Row_Count As Integer = 0 To RXdt.Rows.Count - 1
                    With RXdt.Rows(Row_Count)
                        MRXtiergroupid = .Item("MRX_TIER_GROUP_ID") & Nothing
                        MRXtierid = .Item("MRX_TIER_ID") & Nothing
                        MRXtiertypeid = .Item("MRX_TIER_TYPE_ID") & Nothing
                        MRXQIDstr = .Item("QID") & Nothing
                        ' Each row is written back by its full key of tier type, tier id, qid and
                        ' group id, with quotes doubled in every part.
                        WhereText = " WHERE mrx_tier_type_id = '" & Replace(MRXtiertypeid, "'", "''") & "' AND mrx_tier_id = '" & Replace(MRXtierid, "'", "''") & "' AND qid = '" & Replace(MRXQIDstr, "'", "''") & "' and mrx_tier_group_id = '" & Replace(MRXtiergroupid, "'", "''") & "'"
                        For MRXNumArrayCount As Integer = 1 To 7
                            ' Only blank daily fields are filled, so an existing daily value is
                            ' never recalculated here. A blank maximum passes the >= 0 test
                            ' because Val("") is 0.
                            If Trim(.Item(MRXCopayVBDailyArray(MRXNumArrayCount)) & Nothing) = Nothing AndAlso Val(Trim(.Item(MRXCOP_1MMaxArray(MRXNumArrayCount)) & Nothing)) >= 0 Then
                                MRXNum = Trim(.Item(MRXCOP_1MNumArray(MRXNumArrayCount)) & Nothing)
                                MRXMax = Trim(.Item(MRXCOP_1MMaxArray(MRXNumArrayCount)) & Nothing)
                                ' A failure on one field shows a message and moves on to the next
                                ' field, rather than abandoning the row.
                                Try
                                    ' In VB, a string compared with Nothing equals "", so this
                                    ' asks whether both the numerator and the maximum are
                                    ' non-empty.
                                    If MRXNum <> Nothing And MRXMax <> Nothing Then
                                        'there is no difference in the calc for daily copay and the value stored in the datatable field, 3/9
                                        'but we're calculating daily copay something different so there is a difference
                                        If Val(MRXNum) <> 0 And Val(Trim(.Item(MRXCOP_1MMaxArray(MRXNumArrayCount)) & Nothing)) > 0 Then
                                            ' The daily value is the one-month maximum divided by
                                            ' the numerator, rounded to two decimals, e.g. 45 / 30
                                            ' gives "1.50".
                                            Result = FormatNumber(Val(MRXMax) / Val(MRXNum), 2)
                                            SaveSQLToDatabaseRaw(Tablename, WhereText, MRXCopayVBDailyArray(MRXNumArrayCount), Result)
                                        Else
                                            ' A zero numerator or a non-positive maximum stores
                                            ' "0.00" instead of dividing.
                                            Result = FormatNumber(0, 2)
                                            SaveSQLToDatabaseRaw(Tablename, WhereText, MRXCopayVBDailyArray(MRXNumArrayCount), Result)
                                        End If
                                        'update paint fields
                                        If DEform.Name = "frmPaint" Then
                                            For Each c As Control In DEform.Controls
                                                If TypeOf c Is TextBox Then
                                                    ' A textbox is refreshed when its Tag holds
                                                    ' "DAILY_VB" and also the result column name plus
                                                    ' "_" plus the tier id.
                                                    If InStr(c.Tag, "DAILY_VB") > 0 And InStr(c.Tag, MRXCopayVBDailyArray(MRXNumArrayCount) & "_" & MRXtierid) > 0 Then
                                                        c.Text = Result
                                                        c.Refresh()
                                                    End If
                                                End If
                                            Next
                                        End If
                                    Else
                                        ' With either input empty, the daily field is reset to
                                        ' Nothing and no textbox is touched.
                                        SaveSQLToDatabaseRaw(Tablename, WhereText, MRXCopayVBDailyArray(MRXNumArrayCount), Nothing)
                                    End If
                                Catch ex As Exception
                                    Share.MsgBox("Error calculating daily copays for row " & Row_Count & " of dataset in the " & MRXCopayVBDailyArray(MRXNumArrayCount) & " fields. " & ex.Message)
                                End Try

                            End If
                        Next
                    End With
                Next
            End If
            RXdt = Nothing

        Catch ex As Exception
            Share.MsgBox("Error in VBID Daily Copay Calculation. " & ex.Message)
        End Try

        ' The dataset is disposed after the Try, so it is released even when the outer catch has
        ' shown an error.
        RXds.Dispose()

    End Sub

    ''' <summary>
    ''' Sub that clears a dataset of calculated 1/30th copay
    ''' </summary>
    Public Sub ClearDailyCopay_VBID(ByRef currentscreentext As String, ByRef DEform As Form)
        Dim Tablename As String = "PBPMRX_T_VBID"
        Dim WhereText As String = ""
        Dim MRXQIDstr As String = Nothing
        Dim MRXtiergroupid As String = Nothing
        Dim MRXtiertypeid As String = Nothing
        Dim MRXcurrgroupid As String = Nothing
        Dim MRXQIDstrarr As String = ""
        ' Slots 1 to 7 match the daily columns used by CalculateDailyCopay_VBID. Slot 0 is unused.
        Dim MRXarray(7) As String
        Dim loopctr As Integer, MRXNumArrayCount As Integer
        Dim MRXccStartArrCnt As Integer = 1
        Dim MRXccEndArrCnt As Integer = 6
        MRXarray(1) = "MRX_TIER_RSTD_COPAY_DAILY_VB"
        MRXarray(2) = "MRX_TIER_RSPFD_COPAY_DAILY_VB"
        MRXarray(3) = "MRX_TIER_RSSTD_COPAY_DAILY_VB"
        MRXarray(4) = "MRX_TIER_MOSTD_COPAY_DAILY_VB"
        MRXarray(5) = "MRX_TIER_MOSPFD_COPAY_DAILY_VB"
        MRXarray(6) = "MRX_TIER_MOSSTD_COPAY_DAILY_VB"
        MRXarray(7) = "MRX_TIER_LTCP_COPAY_DAILY_VB"
        ' LTC screens clear only slot 7, the LTCP column. Other screens clear slots 1 to 6.
        Dim LTCCheck As Boolean = UCase(currentscreentext).Contains("LTC")
        If LTCCheck Then
            MRXccStartArrCnt = 7
            MRXccEndArrCnt = 7
        End If 'Do not process more lines beyond ltcp for LTC calculation.

        ' Unlike the calculation routine, this does not check for "(". When it is missing, InStr
        ' returns 0, so Mid starts at the first character and Val reads the first two characters
        ' of the title.
        Dim currVBIDType = Val(Mid(currentscreentext, InStr(currentscreentext, "(") + 1, 2))
        MRXcurrgroupid = currVBIDType.ToString

        Try
            ' Reads the rows already loaded for the screenset in memory, not a fresh query.
            With ScreensetRecordSets(Tablename).zDataTable
                If .rows.count > 0 Then
                    For loopctr = 0 To .Rows.Count - 1
                        With .rows(loopctr)
                            ' The names here are swapped. MRXQIDstr holds the group id,
                            ' MRXtiergroupid holds the tier id, and MRXQIDstrarr holds the qid.
                            MRXQIDstr = .Item("MRX_TIER_GROUP_ID") & Nothing
                            MRXtiergroupid = .Item("MRX_TIER_ID") & Nothing
                            MRXtiertypeid = .Item("MRX_TIER_TYPE_ID") & Nothing
                            MRXQIDstrarr = .Item("QID") & Nothing
                            WhereText = " WHERE mrx_tier_type_id = '" & Replace(MRXtiertypeid, "'", "''") & "' AND mrx_tier_id = '" & Replace(MRXtiergroupid, "'", "''") & "' AND qid = '" & Replace(MRXQIDstrarr, "'", "''") & "' and mrx_tier_group_id = '" & Replace(MRXQIDstr, "'", "''") & "'"
                            For MRXNumArrayCount = MRXccStartArrCnt To MRXccEndArrCnt
                                ' A field is cleared only when it is non-blank and the row's group
                                ' id, compared as text, equals the group taken from the title. A
                                ' stored "02" would therefore not match "2".
                                If Trim(.Item(MRXarray(MRXNumArrayCount)) & Nothing) <> Nothing And MRXQIDstr = MRXcurrgroupid Then
                                    SaveSQLToDatabaseRaw(Tablename, WhereText, MRXarray(MRXNumArrayCount), Nothing)
                                    If DEform.Name = "frmPaint" Then
                                        For Each c As Control In DEform.Controls
                                            If TypeOf c Is TextBox Then
                                                ' The Tag is matched as in the calculation routine,
                                                ' here using the tier id held in MRXtiergroupid.
                                                If InStr(c.Tag, "DAILY_VB") > 0 And InStr(c.Tag, MRXarray(MRXNumArrayCount) & "_" & MRXtiergroupid) > 0 Then
                                                    c.Text = Nothing
                                                    c.Refresh()
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End With
                    Next
                End If
            End With

        Catch ex As Exception
            Share.MsgBox("Error clearing daily copay. " & ex.Message)
        End Try

    End Sub
End Module
