' Builds the printable data report for one plan by turning the chosen report sections into SQL
' filters, reading the plan's field dictionary in screen order and adding each non-blank value to
' a shared report collection. ProcessSections loads the plan row and its options, decides which
' screen sets to drop or to limit to note or non-note fields, then walks the dictionary rows. It
' raises a header whenever the screen changes and reads each value from whichever plan table the
' field's pcfile names. Some trigger fields start a second pass over repeating tables, which is
' handed to Process_VBID_Data or printed group by group. The order counters, the pending-header
' flag and its text are ByRef state passed through every helper, so rows must be emitted in
' dictionary order.
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports System.ComponentModel

Partial Module basPBPDataReport
    ''' <summary>
    ''' CurrentCase is the plan QID, and its characters 1-5, 6-8 and 9 onward become the H number,
    ''' plan ID and segment. locrptorder, locgrporder, prnheadrflg, newHeadrStr and RptCollection
    ''' are carried in and out of every helper called here, so the order values keep rising across
    ''' the whole report. locselectbsubcats is zero-based, with element N-1 standing for
    ''' sub-category WKSHTBN (N from 1 to 20). worker and e let the loop report progress and stop on
    ''' cancellation.
    ''' </summary>
    Private Sub ProcessSections(ByRef CurrentCase As String, ByRef SectsSelected As Collection,
                                ByRef locService_Areas_rs As DataSet, ByRef locrptorder As Integer, ByRef locgrporder As Integer,
                                ByRef locselectbsubcats() As Boolean, ByRef prnheadrflg As Boolean,
                                ByRef newHeadrStr As String, ByRef RptCollection As Collection, ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)
        ' A runtime error anywhere below, including the missing-row case at Rows(0) and a
        ' duplicate key in RptCollection.Add, jumps to ErrHandler. The sub then returns normally
        ' and does not re-raise the error.
        On Error GoTo ErrHandler
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim DR As clsDataRpt = Nothing
        Dim screenStr As String = Nothing
        Dim DataValue As String
        Dim rs As DataSet
        Dim dRow As DataRow
        Dim sCurrQueryTbl As String
        Dim rsGroup As DataSet = Nothing
        Dim rs_dict As DataSet = Nothing
        Dim rs_dict_group As DataSet = Nothing
        Dim OldScreen As String
        Dim prevTbl As String
        Dim rowY As String
        Dim sqlStr As String
        Dim SectionSelectBString As String
        Dim j1 As Integer
        Dim IsValidTbl As Boolean = False
        Dim VBIDFlg As Boolean = False
        Dim Runsql1 As String = Nothing
        Dim Runsql2 As String = Nothing
        Dim PBPTbl As String = Nothing
        Dim CondWhere As String = Nothing
        Dim GrpByScreen As String = Nothing
        Dim AddCondWhere As String = Nothing
        Dim CompareField As String = Nothing
        Dim RecCount As Integer
        Dim rowID As Integer = 0
        Dim SectionSelectCriteria As String = Nothing
        Dim ScreenNameSelectB1 As String = Nothing
        Dim ScreenNameSelectB2 As String = Nothing
        Dim ScreenNameSelectC As String = Nothing
        Dim ScreenNameSelectD As String = Nothing
        Dim ScreenNameSelectRX As String = Nothing
        Dim sortfieldname As String = Nothing
        Dim currIDStr As String = Nothing
        sCurrQueryTbl = Nothing
        ' rowID is still 0 here, so this first message only names the plan. Later calls report a
        ' percentage.
        worker.ReportProgress(rowID, "Processing plan " + CurrentCase)
        ' Quotes in the QID are doubled before it is put into the literal. The join with pbpmrx
        ' adds mrx_drug_ben_yn to the plan row. A QID with no matching rows makes Rows(0) fail,
        ' and control goes to ErrHandler.
        rs = Transaction.OpenRecordset("SELECT a.*, b.mrx_drug_ben_yn FROM pbp a, pbpmrx b WHERE a.qid = b.qid and a.QID = '" + Replace(CurrentCase, "'", "''") + "'", basPBPShare.PBPDataConn, Nothing)
        Dim cls_Plan As New clsPlan(rs.Tables(0).Rows(0))

        ' opts is read by key throughout this method. Reading a key the collection lacks raises an
        ' error and goes to ErrHandler.
        Dim opts As Collection = LoadPlanOptions(cls_Plan)

        'Exclude Requirement to Obtain Prior authorization condition
        Dim AcrValNoCond As String = Nothing
        DataValue = Nothing
        Dim cont As Boolean = True

        ' An option value of 2 adds ACR_VALIDATE to the fields dropped from the dictionary query.
        If opts("require_bpt") = 2 Then
            AcrValNoCond = "'ACR_VALIDATE'"
        End If

        If AcrValNoCond <> vbNullString Then
            ' Whichever branch runs, the MRX tier and VBID group ID fields are always in the
            ' exclusion list. They are therefore never printed by the main pass or by the grouped
            ' passes that reuse AcrValNoCond.
            AcrValNoCond = AcrValNoCond & ",'MRX_TIER_TYPE_ID','MRX_TIER_ID','MRX_TIER_POST_TYPE_ID','MRX_TIER_FORM_MODEL_DESC','MRX_TIER_POST_FORM_MODEL_DESC','MRX_TIER_GROUP_ID','PBP_VBID_GROUP_ID'"
        Else
            AcrValNoCond = "'MRX_TIER_TYPE_ID','MRX_TIER_ID','MRX_TIER_POST_TYPE_ID','MRX_TIER_FORM_MODEL_DESC','MRX_TIER_POST_FORM_MODEL_DESC','MRX_TIER_GROUP_ID','PBP_VBID_GROUP_ID'"
        End If

        If AcrValNoCond <> vbNullString Then
            ' The result is a clause such as " and a.fieldname NOT IN ('MRX_TIER_TYPE_ID',...) ".
            ' It is spliced into sqlStr and into both forms of Runsql2.
            AcrValNoCond = " and a.fieldname NOT IN (" & AcrValNoCond & ") "
        Else
            AcrValNoCond = Nothing
        End If

        SectionSelectBString = Nothing
        SectionSelectCriteria = Nothing
        ScreenNameSelectB1 = Nothing
        ScreenNameSelectB2 = Nothing
        ScreenNameSelectC = Nothing
        ScreenNameSelectD = Nothing
        ScreenNameSelectRX = Nothing
        'Initial Section B Criteria selects screen name = 'WKSHTA' and fieldname not *_NOTE*
        '10/17/2006 if 'Screen B selected then select all of Screen B else select subcats
        If SectsSelected("SECT_A") = False And SectsSelected("SECT_A_NOTES") = False Then
            SectionSelectBString = SectionSelectBString & "'WKSHTA'"
        Else
            If SectsSelected("SECT_A") = True And SectsSelected("SECT_A_NOTES") = False Then
                ScreenNameSelectB1 = " (d.SCREENSETNAME = 'WKSHTA' and a.fieldname NOT like '%_NOTE%' ) "
            Else
                If SectsSelected("SECT_A") = False And SectsSelected("SECT_A_NOTES") = True Then
                    ScreenNameSelectB1 = " (d.SCREENSETNAME = 'WKSHTA' and a.fieldname like '%_NOTE%' ) "
                End If
            End If
        End If

        ' j1 runs from 1 to 19, building screen set names WKSHTB1 to WKSHTB19. Trim(Str(j1))
        ' strips the leading space that Str gives positive numbers, so j1 = 7 yields 'WKSHTB7',
        ' checked against locselectbsubcats(6).
        For j1 = 1 To 19
            'see if wkshtb? is to to be excluded from selection
            If ((opts("section_b" & Trim(Str(j1))) = 2 And cls_Plan.StandardBid_B <> "1") Or (SectsSelected("SECT_B") = False And SectsSelected("SECT_B_NOTES") = False)) Or Not locselectbsubcats(j1 - 1) Then
                If SectionSelectBString <> vbNullString Then
                    SectionSelectBString = SectionSelectBString & ","
                End If
                SectionSelectBString = SectionSelectBString & "'WKSHTB" & Trim(Str(j1)) & "'"
            Else
                If locselectbsubcats(j1 - 1) And SectsSelected("SECT_B") = True And SectsSelected("SECT_B_NOTES") = False Then
                    ' Clauses for each kept sub-category are joined with " or ", so a row matches
                    ' if it belongs to any of them.
                    If ScreenNameSelectB2 <> vbNullString Then
                        ScreenNameSelectB2 &= " or "
                    End If
                    ScreenNameSelectB2 &= " (d.SCREENSETNAME = 'WKSHTB" & Trim(Str(j1)) & "' and a.fieldname NOT like '%_NOTE%' ) "
                Else
                    If locselectbsubcats(j1 - 1) And SectsSelected("SECT_B") = False And SectsSelected("SECT_B_NOTES") = True Then
                        If ScreenNameSelectB2 <> vbNullString Then
                            ScreenNameSelectB2 &= " or "
                        End If
                        ScreenNameSelectB2 &= " (d.SCREENSETNAME = 'WKSHTB" & Trim(Str(j1)) & "' ) "
                    End If
                End If
            End If
        Next

        ' WKSHTB20 is handled outside the loop with index 19. Its option is read through
        ' Val(...ToString) but is judged by the same rule as the other B sub-categories.
        If Val(opts("section_b20").ToString) = 2 And cls_Plan.StandardBid_B <> "1" Or (SectsSelected("SECT_B") = False And SectsSelected("SECT_B_NOTES") = False) Or Not locselectbsubcats(19) Then
            If SectionSelectBString <> vbNullString Then
                SectionSelectBString = SectionSelectBString & ","
            End If
            SectionSelectBString = SectionSelectBString & "'WKSHTB20'"
        Else
            If locselectbsubcats(19) And SectsSelected("SECT_B") = True And SectsSelected("SECT_B_NOTES") = False Then
                If ScreenNameSelectB2 <> vbNullString Then
                    ScreenNameSelectB2 &= " or "
                End If
                ScreenNameSelectB2 &= " (d.SCREENSETNAME = 'WKSHTB20' and a.fieldname NOT like '%_NOTE%' ) "
            Else
                If locselectbsubcats(19) And SectsSelected("SECT_B") = False And SectsSelected("SECT_B_NOTES") = True Then
                    If ScreenNameSelectB2 <> vbNullString Then
                        ScreenNameSelectB2 &= " or "
                    End If
                    ScreenNameSelectB2 &= " (d.SCREENSETNAME = 'WKSHTB20' and a.fieldname like '%_NOTE%' ) "
                End If
            End If
        End If

        ' Section C is dropped for non-standard bids only when all three C options (oon, pos,
        ' vt_us) are 2. A single active option keeps the section.
        If (opts("section_c_oon") = 2 And opts("section_c_pos") = 2 And opts("section_c_vt_us") = 2 And cls_Plan.StandardBid_C <> "1") Or (SectsSelected("SECT_C") = False And SectsSelected("SECT_C_NOTES") = False) Then
            If SectionSelectBString <> vbNullString Then
                SectionSelectBString = SectionSelectBString & ","
            End If
            SectionSelectBString = SectionSelectBString & "'WKSHTC'"
        Else

            If SectsSelected("SECT_C") = True And SectsSelected("SECT_C_NOTES") = False Then
                ScreenNameSelectC = " (d.SCREENSETNAME = 'WKSHTC' and a.fieldname NOT like '%_NOTE%' ) "
            Else
                If SectsSelected("SECT_C") = False And SectsSelected("SECT_C_NOTES") = True Then
                    ScreenNameSelectC = " (d.SCREENSETNAME = 'WKSHTC' and a.fieldname like '%_NOTE%' ) "
                End If

            End If
        End If

        ' Section D uses one option plus the standard-bid test.
        If (opts("section_d") = 2 And cls_Plan.StandardBid_D <> "1") Or (SectsSelected("SECT_D") = False And SectsSelected("SECT_D_NOTES") = False) Then
            If SectionSelectBString <> vbNullString Then
                SectionSelectBString = SectionSelectBString & ","
            End If
            SectionSelectBString = SectionSelectBString & "'SCNSETD'"
        Else
            If SectsSelected("SECT_D") = True And SectsSelected("SECT_D_NOTES") = False Then
                ScreenNameSelectD = " (d.SCREENSETNAME = 'SCNSETD' and a.fieldname NOT like '%_NOTE%' ) "
            Else
                If SectsSelected("SECT_D") = False And SectsSelected("SECT_D_NOTES") = True Then
                    ScreenNameSelectD = " (d.SCREENSETNAME = 'SCNSETD' and a.fieldname like '%_NOTE%') "
                End If
            End If
        End If

        ' The Rx section ignores the standard-bid flag, so an option value of 2 always drops
        ' MRXSS000.
        If (opts("section_rx") = 2 Or (SectsSelected("SECT_RX") = False And SectsSelected("SECT_RX_NOTES") = False)) Then
            If SectionSelectBString <> vbNullString Then
                SectionSelectBString = SectionSelectBString & ","
            End If
            SectionSelectBString = SectionSelectBString & "'MRXSS000'"
        Else
            If SectsSelected("SECT_RX") = True And SectsSelected("SECT_RX_NOTES") = False Then
                ScreenNameSelectRX = " (d.SCREENSETNAME = 'MRXSS000' and a.fieldname NOT like '%_NOTE%' ) "
            Else
                If SectsSelected("SECT_RX") = False And SectsSelected("SECT_RX_NOTES") = True Then
                    ScreenNameSelectRX = " (d.SCREENSETNAME = 'MRXSS000' and a.fieldname like '%_NOTE%' ) "
                End If
            End If
        End If

        If SectionSelectBString <> vbNullString Then
            ' For example, with sections A and C both unticked this becomes " and d.SCREENSETNAME
            ' not IN ('WKSHTA','WKSHTC') " plus any B, D or Rx screen sets dropped above.
            SectionSelectBString = " and d.SCREENSETNAME not IN (" & SectionSelectBString & ") "
        Else
            SectionSelectBString = Nothing
        End If

        ' The per-section clauses are joined with " or " and only non-empty pieces are used. With
        ' B1 and C set, the result is " and ( B1 or C )". When none are set, the query gets no
        ' extra criterion.
        If ScreenNameSelectB1 <> vbNullString Then
            SectionSelectCriteria = ScreenNameSelectB1
        End If

        If SectionSelectCriteria <> vbNullString And ScreenNameSelectB2 <> vbNullString Then
            SectionSelectCriteria = SectionSelectCriteria & " or " & ScreenNameSelectB2
        Else
            SectionSelectCriteria = SectionSelectCriteria & ScreenNameSelectB2
        End If

        If SectionSelectCriteria <> vbNullString And ScreenNameSelectC <> vbNullString Then
            SectionSelectCriteria = SectionSelectCriteria & " or " & ScreenNameSelectC
        Else
            SectionSelectCriteria = SectionSelectCriteria & ScreenNameSelectC
        End If

        If SectionSelectCriteria <> vbNullString And ScreenNameSelectD <> vbNullString Then
            SectionSelectCriteria = SectionSelectCriteria & " or " & ScreenNameSelectD
        Else
            SectionSelectCriteria = SectionSelectCriteria & ScreenNameSelectD
        End If

        If SectionSelectCriteria <> vbNullString And ScreenNameSelectRX <> vbNullString Then
            SectionSelectCriteria = SectionSelectCriteria & " or " & ScreenNameSelectRX
        Else
            SectionSelectCriteria = SectionSelectCriteria & ScreenNameSelectRX
        End If


        If SectionSelectCriteria <> vbNullString Then
            SectionSelectCriteria = " and (" & SectionSelectCriteria & ")"
        End If

        ' The main dictionary query keeps only rows with a null group_screenname. The grouped
        ' screens are read later by Runsql2 with group_screenname not null. Sorting by screen set,
        ' screen, level and view order keeps each screen's fields together, and the screen-change
        ' test below depends on that.
        sqlStr = "SELECT a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,b.view_fieldtitle, a.fielddata," _
                & "a.fieldvalue,a.tag, b.fieldname as view_fieldname,b.screenname as view_screenname,c.screensetname,c.order,c.screenlevel," _
                & "c.screenname,c.title as screentitle,c.tag as screenleveltag,c.fieldtitle as screen_fieldtitle,d.screensetname as screenset_screensetname," _
                & "d.order FROM master a, views b, screenlevel_xwalktest c, screensets d " _
                & "WHERE a.fieldname = b.fieldname AND b.screenname = c.screenname AND c.screensetname =d.screensetname " _
                & " AND  a.edittype <> 4 AND a.edittype <> 21 " _
                & AcrValNoCond _
                & " AND  c.group_screenname is null " _
                & SectionSelectBString _
                & SectionSelectCriteria _
                & " ORDER BY d.order, c.order, c.screenlevel, b.order;"

        ' rs_dict is read from the dictionary connection, while rs holds plan data from the data
        ' connection. The loop below reads from both.
        rs_dict = Transaction.OpenRecordset(sqlStr, basPBPShare.PBPDictConn, Nothing)
        ' "xyaac" is a sentinel that matches no real screen or table name. The first dictionary
        ' row therefore always triggers a screen header, and the first table-backed field always
        ' loads its table.
        OldScreen = "xyaac"
        sCurrQueryTbl = "xyaac"
        ' RecCount starts at 1 so that the last row reports exactly 100 percent.
        RecCount = 1

        ' Table lookup by name in a DataSet ignores case when only one table matches, so "BASE"
        ' and "base" refer to the same table here. An empty result skips the loop entirely.
        For i = 0 To rs_dict.Tables("BASE").Rows.Count - 1
            dRow = rs_dict.Tables("base").Rows(i)
            ' Cancellation is checked once per dictionary row. Exit For still falls through to the
            ' normal disposal code below.
            If (worker.CancellationPending = True) Then
                e.Cancel = True
                Exit For
            End If

            With dRow

                'First check if this is a variable to be excluded.  If sat the variable must be excluded then move to the next record
                AddCondWhere = Nothing

                ' An excluded field skips printing, the OldScreen update and the service-area
                ' step, but still passes through NextVar. A trigger field can therefore start its
                ' grouped pass even when it is not printed itself.
                If ExcludeVarFromReport(UCase(Trim(.Item("view_fieldname") & Nothing)), False, SectsSelected, locselectbsubcats, rs_dict, i) = True Then
                    ' An excluded note field can still raise a pending header for its screen. This
                    ' keeps the screen title in the report when only notes were dropped.
                    If InStr(UCase(Trim(.Item("view_fieldname") & Nothing)), "_NOTE") > 0 Then
                        'Trigger a dummy screen changed event to print the screen header
                        If GetScreenName(screenStr, rs_dict, locrptorder, locselectbsubcats, SectsSelected, i, 0, 99) Then
                            prnheadrflg = True
                            newHeadrStr = UCase(screenStr)
                        End If
                        ' This covers D-without-notes when PBP_D_NOTES2 is excluded. The NextVar
                        ' case for PBP_D_NOTES2 only fires when D notes are also selected, so
                        ' ProcessOptSupBens is not called twice for the same field.
                        If UCase(Trim(.Item("view_fieldname") & Nothing)) = "PBP_D_NOTES2" AndAlso SectsSelected("SECT_D") AndAlso SectsSelected("SECT_D_NOTES") = False Then
                            'Hack to print unchanged BendOpts
                            Call ProcessOptSupBens(CurrentCase, SectsSelected, locrptorder, locgrporder, locselectbsubcats, prnheadrflg, newHeadrStr, RptCollection)
                        End If
                    End If
                    'Move to next variable
                    GoTo NextVar
                End If


                ' The header is not printed here. prnheadrflg and newHeadrStr are set, and the
                ' next emitted row (GetPBPData or a service-area row) takes the header and clears
                ' the flag.
                If OldScreen <> (.Item("view_screenname") & Nothing) Then 'print screen name
                    ' cont keeps this result for every later row until the next screen change. A
                    ' False result skips the data lookup for all fields on that screen.
                    cont = GetScreenName(screenStr, rs_dict, locrptorder, locselectbsubcats, SectsSelected, i, 0, 99)
                    If cont Then
                        prnheadrflg = True
                        newHeadrStr = UCase(screenStr)
                    End If
                    ' locgrporder rises on every screen change, even when no header is shown. It
                    ' becomes ScreenID, which keeps each screen's rows together when sorted.
                    locgrporder = locgrporder + 1
                    worker.ReportProgress(rowID, "Processing screen " + screenStr + " of plan " + CurrentCase)
                End If

                'these lines must be after the GetScreenname call or the program just errors out
                'we dont want to check for the conditions here because we still need to get the screen info
                If cont Then
                    'figure out which page you want to reference
                    'this works for now
                    If InStr(UCase(screenStr), "STEP UP") > 0 Then
                        ' The table name comes from the text after '#' in the screen title. For
                        ' example, "Step Up #12" gives Mid("12", 1, 3) = "12" and rowY "STEP12".
                        ' Its length of 6 then routes it to the table-loading branch below.
                        rowY = "STEP" & Trim(UCase(Mid(screenStr, InStr(screenStr, "#") + 1, 3)))
                    Else
                        rowY = .Item("pcfile") & Nothing
                    End If
                    If .Item("edittype") <> 5 And .Item("edittype") <> 4 And .Item("edittype") <> 21 Then
                        ' A three-character pcfile reads from whatever table rs currently holds.
                        ' rs starts as the joined pbp/pbpmrx plan row.
                        If Len(Trim(rowY)) = 3 Then
                            'original rs is data returned from PBP, the dictionary for category 2 has 4 additional records for
                            'page 3 where edittype = 1, need to pull data from PBP
                            DataValue = Trim$(rs.Tables("BASE").Rows(0).Item(.Item("view_fieldname") & Nothing) & Nothing)


                        ElseIf Len(Trim(rowY)) >= 5 Or UCase(Trim(rowY & Nothing)) = "PBPC" Or UCase(Trim(rowY & Nothing)) = "PBPD" Or UCase(Trim(rowY & Nothing)) = "PBPMRX" Then
                            ' The table is re-queried only when the pcfile differs from the one
                            ' already loaded. Consecutive fields from the same table, which the
                            ' screen ordering groups together, therefore share one query. The old
                            ' DataSet is disposed before it is replaced.
                            If sCurrQueryTbl <> Trim(rowY) Then
                                rs.Dispose()
                                rs = Transaction.OpenRecordset("SELECT * FROM " & Trim(rowY) & " WHERE QID = '" & Replace(CurrentCase, "'", "''") & "'", basPBPShare.PBPDataConn, Nothing)
                                sCurrQueryTbl = Trim(rowY)
                            End If
                        End If

                        'This logic change is due to the addition of MRX_Form_Model_id field in PBP tbl
                        'When the field is present in MRX print directly from MRX else print description from
                        'MRX_Form_model to match HPMS_PBP
                        If rs.Tables("BASE").Rows.Count > 0 Then
                            If (dRow("view_fieldname") = "MRX_FORM_MODEL_TYPE") Then
                                DataValue = Trim$(rs.Tables("BASE").Rows(0).Item("MRX_FORM_MODEL_DESC") & Nothing)
                            Else
                                DataValue = Trim$(rs.Tables("BASE").Rows(0).Item(.Item("view_fieldname") & Nothing) & Nothing)
                            End If

                        Else
                            DataValue = Nothing
                        End If
                        ' Blank values are not passed to GetPBPData, so fields with no data add no
                        ' line and use no order number there.
                        If DataValue <> vbNullString Then
                            Call GetPBPData(rs_dict, DataValue, 0, .Item("fieldtitle") & Nothing, CurrentCase, locrptorder, locgrporder, prnheadrflg, newHeadrStr, RptCollection, i, Trim$(.Item("view_fieldname") & Nothing))

                        End If
                    ElseIf .Item("edittype") = 4 Or .Item("edittype") = 21 Then  'NOTE:  This logic causes a problem with processing screen names if the note is the first field on the screen
                        GoTo Continueloop
                    End If
Continueloop:
                End If

                ' OldScreen is only updated for rows that were not excluded. If a screen's first
                ' field is excluded, the header is raised by the next field that is kept.
                OldScreen = .Item("view_screenname") & Nothing

                If locService_Areas_rs Is Nothing Then
                    'do nothing just skip this step
                Else
                    ' The service-area rows are added right after the PBP_A_SERVICE_AREA field on
                    ' SHEETA1, one report row per entry in locService_Areas_rs.
                    If ((.Item("view_fieldname") & Nothing) = "PBP_A_SERVICE_AREA" And (UCase(Trim(OldScreen)) = "SHEETA1")) Then
                        'Service Areas are stored in PBP as additional instance data
                        If locService_Areas_rs.Tables("BASE").Rows.Count > 0 Then
                            For k = 0 To locService_Areas_rs.Tables("BASE").Rows.Count - 1
                                DataValue = Trim$(locService_Areas_rs.Tables("BASE").Rows(k).Item("pbp_a_service_area") & Nothing)
                                ' locrptorder is advanced before each Add. Its value becomes the
                                ' collection key, and VB's Collection.Add raises an error on a
                                ' duplicate key, so every writer of locrptorder must keep it
                                ' rising.
                                locrptorder = locrptorder + 1
                                'Print incrementing row order to keep the service areas together
                                DR = New clsDataRpt
                                ' For example, a CurrentCase of "H1234005001" gives Hnumber
                                ' "H1234", PlanID "005", and SegmentID Str(Val("001")) = " 1",
                                ' with the leading space that Str adds.
                                DR.Hnumber = ((Mid(CurrentCase, 1, 5)))
                                DR.PlanID = ((Mid(CurrentCase, 6, 3)))
                                DR.SegmentID = Str(Val(Mid(CurrentCase, 9)))

                                DR.ScreenID = locgrporder 'keeps the data sorted
                                DR.OrderID = locrptorder

                                ' Only the first service-area row carries the pending header, and
                                ' clearing the flag stops later rows from repeating it.
                                If prnheadrflg = True Then
                                    prnheadrflg = False
                                    DR.ReptHeadr = newHeadrStr
                                Else
                                    DR.ReptHeadr = Nothing
                                End If

                                DR.ReptTitle = LJust((Space(2) & "Service Area(s):") & "", 41)

                                DR.ReptData = DataValue
                                RptCollection.Add(DR, DR.OrderID & "")
                                DR = Nothing
                            Next
                        End If
                    End If
                End If

NextVar:
                ' Each case below names a field that heads a repeating group. It sets the group
                ' table (PBPTbl), row filter (CondWhere), sort key (CompareField), dictionary
                ' screen filter (GrpByScreen, AddCondWhere) and ID column (currIDStr) that the
                ' grouped pass below uses.
                Select Case UCase(Trim(.Item("view_fieldname") & Nothing))
                    Case "PBP_D_COMBO_ENROLLEE_LIM_YN_3"
                        ' Optional supplemental benefits print here when D is selected without
                        ' notes, and after PBP_D_NOTES2 when notes are also selected. The two
                        ' conditions cannot both hold, so each plan gets at most one call from
                        ' this block.
                        If SectsSelected("SECT_D") And SectsSelected("SECT_D_NOTES") = False Then Call ProcessOptSupBens(CurrentCase, SectsSelected, locrptorder, locgrporder, locselectbsubcats, prnheadrflg, newHeadrStr, RptCollection)
                    Case "PBP_D_NOTES2"
                        If SectsSelected("SECT_D") And SectsSelected("SECT_D_NOTES") Then Call ProcessOptSupBens(CurrentCase, SectsSelected, locrptorder, locgrporder, locselectbsubcats, prnheadrflg, newHeadrStr, RptCollection)
                    Case "MRX_AE_CSTSHR_APPLY"
                        PBPTbl = "PBPMRX_T"
                        CondWhere = "AND mrx_TIER_benefit_type = '2' AND MRX_TIER_type_id = '1' "
                        CompareField = "val(MRX_TIER_id)"
                        GrpByScreen = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & PBPTbl & "' "
                        AddCondWhere = "and c.title like 'Actuarially Equivalent %' and c.title like '% - Pre-ICL%' and c.title not like '%Medicare-Medicaid%' "
                        currIDStr = "MRX_TIER_id"
                        IsValidTbl = True
                    Case "MRX_AE_OOPTCS_APPLY"
                        PBPTbl = "PBPMRX_P"
                        CondWhere = "and MRX_TIER_POST_BENEFIT_TYPE = '2' and MRX_TIER_POST_TYPE_ID = '2' "
                        CompareField = "val(MRX_TIER_POST_id)"
                        GrpByScreen = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & PBPTbl & "' "
                        AddCondWhere = "and c.title like 'Actuarially Equivalent %' and c.title like '% Post-OOP%' and c.title not like '%Medicare-Medicaid%' "
                        currIDStr = "MRX_TIER_POST_id"
                        IsValidTbl = True
                    Case "MRX_ALT_PRE_ICL_COST_SHARE"
                        PBPTbl = "PBPMRX_T"
                        CondWhere = "and (mrx_TIER_benefit_type = '3' or mrx_TIER_benefit_type = '4') and MRX_TIER_type_id = '1' "
                        CompareField = "val(MRX_TIER_id)"
                        GrpByScreen = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & PBPTbl & "' "
                        AddCondWhere = "and (c.group_screenname = 'bscalt2' and c.skipme = false) "
                        currIDStr = "MRX_TIER_id"
                        ' Plan types 48 and 49 use the _MMP variant of this field instead. The two
                        ' cases' IsValidTbl tests are opposites, so only one of the pair runs its
                        ' grouped pass.
                        If cls_Plan.PlanType <> "48" And cls_Plan.PlanType <> "49" Then
                            IsValidTbl = True
                        Else
                            IsValidTbl = False
                        End If
                    Case "MRX_ALT_PRE_ICL_COST_SHARE_MMP"
                        PBPTbl = "PBPMRX_T"
                        CondWhere = "and mrx_TIER_benefit_type = '4' and MRX_TIER_type_id = '1' "
                        CompareField = "val(MRX_TIER_id)"
                        GrpByScreen = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & PBPTbl & "' "
                        AddCondWhere = "and (c.group_screenname = 'bscalt2m' and c.skipme = false) "
                        currIDStr = "MRX_TIER_id"
                        If cls_Plan.PlanType = "48" Or cls_Plan.PlanType = "49" Then
                            IsValidTbl = True
                        Else
                            IsValidTbl = False
                        End If
                    Case "MRX_ALT_CSTSHR_POST_OOPT"
                        PBPTbl = "PBPMRX_P"
                        CondWhere = "and (MRX_TIER_POST_BENEFIT_TYPE = '3' or MRX_TIER_POST_BENEFIT_TYPE = '4') and MRX_TIER_POST_TYPE_ID = '2' "
                        CompareField = "val(MRX_TIER_POST_id)"
                        GrpByScreen = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & PBPTbl & "' "
                        AddCondWhere = "and c.title like 'Alternative %' and c.title like '% Post-OOP%' and c.title not like '%Medicare-Medicaid%' "
                        currIDStr = "MRX_TIER_POST_id"
                        If cls_Plan.PlanType <> "48" And cls_Plan.PlanType <> "49" Then
                            IsValidTbl = True
                        Else
                            IsValidTbl = False
                        End If
                    Case "MRX_ALT_CSTSHR_POST_OOPT_MMP"
                        PBPTbl = "PBPMRX_P"
                        CondWhere = "and  MRX_TIER_POST_BENEFIT_TYPE = '4' and MRX_TIER_POST_TYPE_ID = '2' "
                        CompareField = "val(MRX_TIER_POST_id)"
                        GrpByScreen = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & PBPTbl & "' "
                        AddCondWhere = "and c.title like 'Alternative %' and c.title like '% Post-OOP%' and c.title like '%Medicare-Medicaid%' "
                        currIDStr = "MRX_TIER_POST_id"
                        If cls_Plan.PlanType = "48" Or cls_Plan.PlanType = "49" Then
                            IsValidTbl = True
                        Else
                            IsValidTbl = False
                        End If
                    Case "MRX_ALT_GAP_COVG_TIER"
                        PBPTbl = "PBPMRX_T"
                        CondWhere = "and mrx_TIER_benefit_type = '4' and MRX_TIER_type_id = '3' "
                        CompareField = "val(MRX_TIER_id)"
                        GrpByScreen = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & PBPTbl & "' "
                        AddCondWhere = "and c.title like 'Alternative %' and c.title like '% - Gap%'"
                        currIDStr = "MRX_TIER_id"
                        IsValidTbl = True
                    Case "PBP_C_OON_OUTPT_GROUP_NUM"
                        PBPTbl = "PBPC_OON"
                        CondWhere = Nothing
                        CompareField = "val(PBP_C_OON_OUTPT_GROUP_NUM_ID)"
                        GrpByScreen = "and d.SCREENSETNAME IN ('WKSHTC') and a.pcfile = '" & PBPTbl & "' "
                        currIDStr = "PBP_C_OON_OUTPT_GROUP_NUM_ID"
                        IsValidTbl = True
                    Case "PBP_C_POS_OUTPT_GROUP_NUM"
                        PBPTbl = "PBPC_POS"
                        CondWhere = Nothing
                        CompareField = "val(PBP_C_POS_OUTPT_GROUP_NUM_ID)"
                        GrpByScreen = "and d.SCREENSETNAME IN ('WKSHTC') and a.pcfile = '" & PBPTbl & "' "
                        currIDStr = "PBP_C_POS_OUTPT_GROUP_NUM_ID"
                        IsValidTbl = True

                    Case "MRX_V_BID_ATTESTATION"
                        PBPTbl = "PBPMRX_VBID"
                        CondWhere = ""
                        CompareField = "val(MRX_TIER_GROUP_ID)"
                        GrpByScreen = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & PBPTbl & "' "
                        AddCondWhere = ""
                        currIDStr = "MRX_TIER_GROUP_ID"
                        IsValidTbl = True
                        ' VBIDFlg sends the group rows to Process_VBID_Data instead of the generic
                        ' loop below. It is cleared after use and in Case Else.
                        VBIDFlg = True
                    Case "PBP_B19A_REDUCT_PACKAGE_NUM"
                        PBPTbl = "PBPB19_VBID"
                        CondWhere = ""
                        CompareField = "val(PBP_VBID_GROUP_ID)"
                        ' Unlike the other cases, this dictionary filter spans three VBID pcfiles.
                        ' The data query still reads only PBPB19_VBID.
                        GrpByScreen = "and d.SCREENSETNAME IN ('WKSHTB19') and a.pcfile in ('PBPB19_VBID','PBPB19_2_VBID','PBPB19_3_VBID')"
                        AddCondWhere = ""
                        currIDStr = "PBP_VBID_GROUP_ID"
                        IsValidTbl = True
                        VBIDFlg = True
                    Case "PBP_B19B_ADD_PACKAGE_NUM"
                        PBPTbl = "PBPB19_4_VBID"
                        CondWhere = ""
                        CompareField = "val(PBP_VBID_GROUP_ID)"
                        GrpByScreen = "and d.SCREENSETNAME IN ('WKSHTB19') and a.pcfile = '" & PBPTbl & "' "
                        AddCondWhere = ""
                        currIDStr = "PBP_VBID_GROUP_ID"
                        IsValidTbl = True
                        VBIDFlg = True
                    ' Any non-trigger field clears IsValidTbl, so the values set for the previous
                    ' trigger are not reused.
                    Case Else
                        IsValidTbl = False
                        VBIDFlg = False
                End Select



                ' Sets up for the query needed to get the variable value.
                If IsValidTbl Then
                    ' CondWhere either starts with "and" or is empty, and when set it ends with a
                    ' space before ORDER BY. The group rows come back sorted by CompareField, so
                    ' groups print in ID order.
                    Runsql1 = "SELECT * FROM " & PBPTbl & " WHERE qid = '" & Replace(CurrentCase, "'", "''") & "' " & CondWhere & "ORDER BY " & CompareField
                    ' When the Rx option is 2, only the views table drives the grouped dictionary.
                    ' Otherwise a UNION also brings in views_rx rows that are not
                    ' prepopulated-read-only and whose display name ends in _1. UNION drops rows
                    ' that appear in both.
                    If opts("section_rx") = 2 Then
                        Runsql2 = "SELECT a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,b.view_fieldtitle," _
                        & " a.fielddata,a.fieldvalue,a.tag,b.fieldname as view_fieldname,b.screenname as view_screenname," _
                        & "c.screensetname,c.order,c.screenlevel,c.screenname,c.title as screentitle,c.tag as screen_tag," _
                        & "c.fieldtitle as screen_fieldtitle,d.screensetname as screenset_screensetname," _
                        & "d.order FROM master a, views b, screenlevel_xwalktest c, screensets d " _
                        & "WHERE a.fieldname = b.fieldname AND b.screenname = c.screenname AND c.screensetname=d.screensetname" _
                        & " AND a.edittype <> 4 AND a.edittype <> 21 and c.group_screenname is not null " _
                        & AcrValNoCond _
                        & GrpByScreen _
                        & AddCondWhere _
                        & "ORDER BY d.order, c.order, c.screenlevel, b.order "
                    Else
                        Runsql2 = " SELECT  c.fieldname,c.preventprint,c.pcfile,c.edittype,c.fieldtitle,c.screen_fieldtitle,view_fieldname,c.view_fieldtitle," _
                        & " c.fielddata,c.fieldvalue,c.tag,c.view_screenname,c.screenname,c.screensetname,c.screenOrder,c.screenlevel,c.screentitle,c.screen_fieldtitle,c.ScreensetOrder "
                        Runsql2 = Runsql2 & " FROM ("
                        Runsql2 = Runsql2 & " SELECT a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,b.fieldname as view_fieldname,b.view_fieldtitle," _
                        & " a.fielddata,a.fieldvalue,a.tag,b.screenname as view_screenname,b.[order] as view_order , c.screensetname,c.[order] as screenOrder ,c.screenlevel," _
                        & "c.screenname,c.title as screentitle,c.fieldtitle as screen_fieldtitle,d.[order] as ScreensetOrder "
                        Runsql2 = Runsql2 & " FROM master a, views b, screenlevel_xwalktest c, screensets d "
                        Runsql2 = Runsql2 & " WHERE(a.fieldname = b.fieldname And b.screenname = c.screenname And c.screensetname = d.screensetname)"
                        Runsql2 = Runsql2 & " AND a.edittype <> 4 AND a.edittype <> 21 and c.group_screenname is not null " _
                        & AcrValNoCond _
                        & GrpByScreen _
                        & AddCondWhere
                        Runsql2 = Runsql2 & " union"
                        Runsql2 = Runsql2 & " SELECT distinct a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,b.fieldname as view_fieldname,b.view_fieldtitle," _
                        & " a.fielddata,a.fieldvalue,a.tag,b.screenname as view_screenname,b.[order] as view_order ,c.screensetname,c.[order] as screenOrder ,c.screenlevel," _
                        & "c.screenname,c.title as screentitle,c.fieldtitle as screen_fieldtitle, d.[order] as ScreensetOrder "
                        Runsql2 = Runsql2 & " FROM master a, views_rx b, screenlevel_xwalktest c, screensets d "
                        Runsql2 = Runsql2 & " WHERE(a.fieldname = b.fieldname And b.screenname = c.screenname And c.screensetname = d.screensetname)"
                        Runsql2 = Runsql2 & " AND a.edittype <> 4 AND a.edittype <> 21 and c.group_screenname is not null and PREPOP_READONLY = 0 and b.fieldname_display like '%_1'" _
                        & AcrValNoCond _
                        & GrpByScreen _
                        & AddCondWhere
                        Runsql2 = Runsql2 & " ) c "
                        Runsql2 = Runsql2 & " ORDER BY ScreensetOrder, screenOrder, screenlevel,view_order"
                    End If

                    ' The connection is chosen from the SQL text. Any table name containing VBID,
                    ' such as PBPB19_4_VBID or PBPMRX_VBID, is read from VBIDDataConn, and all
                    ' others from PBPDataConn.
                    If UCase(Runsql1).Contains("VBID") Then
                        rsGroup = Transaction.OpenRecordset(Runsql1, basPBPShare.VBIDDataConn, Nothing)
                    Else
                        rsGroup = Transaction.OpenRecordset(Runsql1, basPBPShare.PBPDataConn, Nothing)
                    End If

                    rs_dict_group = Transaction.OpenRecordset(Runsql2, basPBPShare.PBPDictConn, Nothing)
                    'call get data here
                    If rsGroup.Tables("BASE").Rows.Count > 0 Then
                        If VBIDFlg = True Then
                            Process_VBID_Data(currIDStr, locrptorder, locgrporder, locselectbsubcats, SectsSelected, RptCollection, rsGroup, rs_dict_group)
                            VBIDFlg = False
                        Else
                            ' Every group row (for example, each tier) walks the full grouped
                            ' dictionary. With 3 tiers and 2 screens, each screen header is raised
                            ' 3 times and locgrporder rises by 6.
                            For j = 0 To rsGroup.Tables("BASE").Rows.Count - 1
                                ' prevTbl is reset per group row so that the first dictionary row
                                ' of each group always raises its screen header again.
                                prevTbl = "xyaac"
                                For k = 0 To rs_dict_group.Tables("BASE").Rows.Count - 1
                                    sortfieldname = rsGroup.Tables("BASE").Rows(j).Item(currIDStr) & Nothing
                                    If prevTbl <> Trim$(rs_dict_group.Tables("BASE").Rows(k).Item("screenname") & Nothing) Then
                                        ' The group's ID value goes to GetScreenName in place of
                                        ' the 0 used by the main pass. Its result also overwrites
                                        ' cont.
                                        cont = GetScreenName(screenStr, rs_dict_group, locrptorder, locselectbsubcats, SectsSelected, k, sortfieldname, 99)
                                        If cont Then
                                            prnheadrflg = True
                                            newHeadrStr = UCase(screenStr)
                                        End If
                                        locgrporder = locgrporder + 1
                                        prevTbl = Trim$(rs_dict_group.Tables("BASE").Rows(k).Item("screenname") & Nothing)
                                    End If
                                    ' The column to read is named by the dictionary row's
                                    ' view_fieldname, and the value comes from group row j.
                                    DataValue = Trim$(rsGroup.Tables("BASE").Rows(j).Item(rs_dict_group.Tables("BASE").Rows(k).Item("view_fieldname") & Nothing) & Nothing)
                                    If DataValue <> vbNullString Then
                                        Call GetPBPData(rs_dict_group, DataValue, 0, rs_dict_group.Tables("BASE").Rows(k).Item("fieldtitle") & Nothing, CurrentCase, locrptorder, locgrporder, prnheadrflg, newHeadrStr, RptCollection, k, rs_dict_group.Tables("BASE").Rows(k).Item("view_fieldname"))
                                    End If
                                    prevTbl = Trim$(rs_dict_group.Tables("BASE").Rows(k).Item("screenname") & Nothing)
                                Next
                            Next
                        End If
                    End If
                    rsGroup.Dispose()
                    rs_dict_group.Dispose()
                End If

                ' This is a percentage of dictionary rows processed. With 4 rows it reports 25,
                ' 50, 75 and 100, and CInt rounds fractions to the nearest whole number.
                rowID = CInt((CDbl(RecCount) / CDbl(rs_dict.Tables("BASE").Rows.Count)) * 100)
                worker.ReportProgress(rowID)
                RecCount = RecCount + 1
            End With

        Next i

        ' rs can be absent only if the first query failed. That path goes to ErrHandler, so here
        ' it normally holds the last table loaded.
        rs_dict.Dispose()
        If rs Is Nothing Then
        Else
            rs.Dispose()
        End If

        ' This skips the handler on the normal path.
        Exit Sub

ErrHandler:
        ' On Error Resume Next is set in both branches so that a failure while showing the message
        ' or disposing cannot raise a second error out of the handler.
        If ShowErrors = True Then
            On Error Resume Next
            Share.MsgBox("An error occurred in basPBPDataReport.ProcessSections.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
        Else
            On Error Resume Next
        End If
        ' Disposal mirrors the normal exit, so recordsets opened before the error are released.
        rs_dict.Dispose()
        If rs Is Nothing Then
            Exit Sub
        Else
            rs.Dispose()
        End If

    End Sub
End Module
