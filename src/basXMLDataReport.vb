' Builds an XML data report for the plan selected on the Reports screen. GenerateXMLDataReport
' reads the plan record and, for each plan row, has GeneratePlanHeader and ProcessXMLSections
' append clsXMLDataRpt rows to one Collection; GenerateXMLFile then writes that collection as XML
' and replaces it with a saved-file message. ProcessXMLSections walks the dictionary screens in
' display order and hands repeating data to ProcessOptSupBens, ProcessStepUps and
' Process_VBID_Data, while GetScreenName builds screen headers and GetPBPData formats each value
' by its edit type. Two counters, locrptorder and locgrporder, are passed ByRef through these
' calls and give each row its collection key and its screen group, so the calls must run in report
' order. The module fields prnheadrflg and newHeadrStr hold a pending screen header that the next
' row added consumes, and CurrentCase holds the plan QID used in the output file name.
Imports System.IO

'Creates an XML file like the table created by the Create PBP Data Report button of the Reports screen.
'The XML file is written to the report directory for review only;
'at no time is the XML file to be imported into the regular PBP system.
Module basXMLDataReport
    ''' <summary>
    ''' Length limits used by GetPBPData and its branches: display values longer than MAXRPTLEN go
    ''' through PrintJustify at that width, titles longer than MAXTITLELEN are cut with Mid, and
    ''' note values are justified at MAXNOTELEN whatever their length.
    ''' </summary>
    Private Const MAXRPTLEN = 120
    Private Const MAXTITLELEN = 300
    Private Const MAXNOTELEN = 65

    ''' <summary>
    ''' QID of the plan row being processed. GenerateXMLDataReport sets it for each pbp row;
    ''' GenerateXMLFile reads it for the file name and message, and Process_VBID_Data and
    ''' ProcessStepUps pass this field, not their own case argument, to GetPBPData.
    ''' </summary>
    Private CurrentCase As String
    ''' <summary>
    ''' Pending screen header shared by the report steps. A step that starts a screen sets the flag
    ''' and the text; the next row built by GetPBPData or by the service-area loop copies the text
    ''' into ReptHeadr and clears the flag, so only that first row carries the header.
    ''' ProcessXMLSections gets these fields ByRef, so its parameters and these fields are the same
    ''' storage.
    ''' </summary>
    Dim prnheadrflg As Boolean
    Dim newHeadrStr As String

    ''' <summary>
    ''' Runs on the BackgroundWorker. Reads the pbp rows of the selected QID, adds the plan header
    ''' and the section rows of each row to one Collection, writes the XML file and returns the
    ''' collection, which GenerateXMLFile has by then swapped for the saved-file message. If
    ''' cancellation is already pending, it sets e.Cancel and still calls GenerateXMLFile with the
    ''' empty collection.
    ''' </summary>
    Public Function GenerateXMLDataReport(ByVal locSelection As clsXMLReportArgs, ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Collection
        Dim RptCollection As Collection = Nothing
        Dim index As Integer
        Dim CurrentdataRecSet As DataSet = Nothing
        Dim locService_Areas_rs As DataSet = Nothing
        Dim DriverQID As String = Nothing
        Dim sqlService_Areas As String = Nothing
        ' With ShowErrors off, a failing statement is skipped and the next one runs; with it on,
        ' the handler shows the message, disposes the recordsets and the function returns Nothing.
        On Error GoTo Hell
        ' The static counters are reset to 0 on each call, so the OrderID keys in RptCollection
        ' restart at 1 for each report. They are passed ByRef to the helpers and are only ever
        ' increased, which keeps the keys unique.
        Static locrptorder As Integer
        Static locgrporder As Integer

        RptCollection = New Collection

        locrptorder = 0
        locgrporder = 0

        ' Cancellation is tested here once before any query; inside a plan, ProcessXMLSections
        ' tests it again for each dictionary row.
        If worker.CancellationPending Then
            e.Cancel = True
        Else
            ' Quotes in the QID are doubled before it goes inside the SQL literal, as in the other
            ' queries here that embed the case.
            DriverQID = locSelection.SelectedQID
            'get the master data record for the selected case
            CurrentdataRecSet = OpenRecordset("SELECT * FROM pbp WHERE QID = '" & Replace(DriverQID, "'", "''") & "'", PBPDataConn, Nothing)

            ' One pass per pbp row returned for the QID. GeneratePlanHeader and ProcessXMLSections
            ' receive DriverQID, while CurrentCase takes the row's own qid.
            For index = 0 To CurrentdataRecSet.Tables("BASE").Rows.Count - 1
                'extract the QID/FIPS/plan/qualifier values
                Dim row As DataRow = CurrentdataRecSet.Tables("BASE").Rows(index)

                'save the current row's QID value in legibly named variable
                CurrentCase = row("qid") & Nothing

                'load the QID, FIPS, Plan and Qualifier values into the Plans Table
                GeneratePlanHeader(CurrentdataRecSet, DriverQID, locrptorder, locgrporder, RptCollection, index)

                'On Extension Waiver plans, the region is a separate PBP
                If row("pbp_a_plan_type") = "29" Or row("pbp_a_plan_type") = "31" Then
                    ' Plan types 29 and 31 read their areas from pbpregions and take only the
                    ' service area column. Other plans read plan_areas with county and state,
                    ' sorted by state and then by county. Both filter on the trimmed case, and
                    ' ProcessXMLSections reads only pbp_a_service_area from the result.
                    sqlService_Areas = "SELECT pbp_a_service_area " & _
                                    "FROM pbpregions " & _
                                    "WHERE pbp_a_squish_id = '" & Trim(Replace(CurrentCase, "'", "''")) & "' " & _
                                    "ORDER BY 1"
                Else
                    sqlService_Areas = "SELECT pbp_a_service_area, pbp_a_county_name, pbp_a_state_code " & _
                                    "FROM plan_areas " & _
                                    "WHERE pbp_a_squish_id = '" & Trim(Replace(CurrentCase, "'", "''")) & "' " & _
                                    "ORDER BY 3, 2 "
                End If

                ' Service areas come from the plans connection, not from the data connection used
                ' for the pbp table.
                locService_Areas_rs = OpenRecordset(sqlService_Areas, PBPPlansConn, Nothing)

                ' DriverQID becomes ProcessXMLSections' CurrentCase parameter, which shadows the
                ' module field inside that sub. The order counters continue from the plan header
                ' rows, so the section rows of a plan follow its header in the collection.
                ProcessXMLSections(DriverQID, locService_Areas_rs, locrptorder, locgrporder, prnheadrflg, newHeadrStr, RptCollection, worker, e)

                ' The area recordset is released for each plan row, because the next row opens its
                ' own.
                If locService_Areas_rs Is Nothing Then
                Else
                    locService_Areas_rs.Dispose()
                End If

            Next

            CurrentdataRecSet.Dispose()
        End If

        ' GenerateXMLFile takes the collection ByRef and, on success, replaces it with two
        ' strings, so the caller gets the message and path rather than the report rows. If writing
        ' fails, the rows stay in the collection.
        GenerateXMLFile(RptCollection)
        Return RptCollection

Hell:
        ' Reached only through an error, because the normal path returns before this label.
        If ShowErrors Then
            Share.MsgBox("An error has occurred in sub GenerateXMLDataReport.  Please see your System Administrator." & vbCrLf _
                  & "Error:" & Err.Description & " (" & Trim(Str(Err.Number)) & ")")
        Else
            Resume Next
        End If
        ' Disposal runs only after the message is shown, since the ShowErrors-off branch has
        ' already resumed.
        If locService_Areas_rs Is Nothing Then
        Else
            locService_Areas_rs.Dispose()
        End If
        If CurrentdataRecSet Is Nothing Then
        Else
            CurrentdataRecSet.Dispose()
        End If
    End Function
    ''' <summary>
    ''' Collects the report rows of one plan, screen by screen, including service areas, step-up and VBID package data.
    ''' </summary>
    ''' <param name="CurrentCase">QID of the plan being processed</param>
    ''' <param name="locService_Areas_rs">Service areas of the plan</param>
    ''' <param name="locrptorder">Order in which the record will show up in the report</param>
    ''' <param name="locgrporder">Screen group of the record</param>
    ''' <param name="RptCollection">Collection receiving the report rows</param>
    Private Sub ProcessXMLSections(ByRef CurrentCase As String, ByRef locService_Areas_rs As DataSet, _
                                ByRef locrptorder As Integer, ByRef locgrporder As Integer, ByRef prnheadrflg As Boolean, ByRef newHeadrStr As String, _
                                ByRef RptCollection As Collection, _
                                 worker As System.ComponentModel.BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs)
        Dim locRptData As clsXMLDataRpt = Nothing

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim sectionNum As Integer
        Dim screentitle As String = Nothing
        Dim fieldvalue As String
        Dim locRecSet As DataSet
        Dim pcfile As String
        Dim VBID_stepup_rs As DataSet = Nothing
        Dim screenOrderSql As DataSet = Nothing
        Dim rsTemp As DataSet = Nothing
        Dim pscreen As String
        Dim pscreenName As String
        Dim fileName As String = Nothing
        Dim datasql As String
        Dim ScreenFlag As Boolean
        Dim myoptions As Collection
        Dim sqlexclude As String
        Dim sqlSecExclude As String
        Dim NoStepUpVars As Boolean
        Dim VBIDflg As Boolean = False
        Dim getstepupdatasql As String
        Dim fldNames As String = Nothing
        Dim splnstr As String = Nothing
        Dim locstr_nodes As String = Nothing
        Dim fldStepup As String = Nothing
        Dim processedCount As Integer
        Dim pfieldname As String = Nothing
        Dim progressPercent As Integer = 0

        On Error GoTo ErrHandler

        NoStepUpVars = False
        datasql = Nothing
        getstepupdatasql = Nothing
        pcfile = Nothing

        ' The plan message goes out at 0 percent before any query. Later calls report the share of
        ' dictionary rows already handled.
        worker.ReportProgress(progressPercent, "Processing plan " & CurrentCase)

        'open the recordset
        locRecSet = OpenRecordset("SELECT a.*, b.mrx_drug_ben_yn FROM pbp a, pbpmrx b WHERE a.qid = b.qid and a.QID = '" & Replace(CurrentCase, "'", "''") & "'", PBPDataConn, Nothing)
        ' Only the first row of the pbp and pbpmrx join is used. Because the join is an inner
        ' join, a plan without a pbpmrx row has no row here, and reading Rows(0) then goes to
        ' ErrHandler.
        Dim CurrentPlan As New clsPlan(locRecSet.Tables("BASE").Rows(0))
        ' LoadPlanOptions gives a Collection read by option name; below, an option value of 2
        ' removes the related field or screen set from the dictionary query.
        myoptions = LoadPlanOptions(CurrentPlan)

        'Exclude the ID_DISCLOSURE Notes (ACR_VALIDATE) if not already excluded by the process
        sqlexclude = Nothing
        fieldvalue = Nothing
        ScreenFlag = True

        ' When require_bpt is 2, the ACR_VALIDATE field is left out; the clause then reads " and
        ' a.fieldname NOT IN ('ACR_VALIDATE') ".
        If myoptions("require_bpt") = 2 Then
            sqlexclude = "'ACR_VALIDATE'"
        End If
        ' An empty exclusion leaves sqlexclude Nothing, which adds no text when concatenated into
        ' the queries.
        If sqlexclude <> Nothing Then
            sqlexclude = " and a.fieldname NOT IN (" & sqlexclude & ") "
        Else
            sqlexclude = Nothing
        End If

        'Section B is excluded if not required
        sqlSecExclude = Nothing
        ' Builds a comma list of screen sets to drop, adding a comma only when the list already
        ' has an entry. For example, if section_b3 and section_d are 2, the list becomes
        ' 'WKSHTB3','SCNSETD' and the clause reads " and d.SCREENSETNAME not IN
        ' ('WKSHTB3','SCNSETD') ".
        For sectionNum = 1 To 19
            If myoptions("section_b" & Trim(Str(sectionNum))) = 2 Then 'section is NA
                If Not sqlSecExclude = Nothing Then
                    sqlSecExclude += ","
                End If
                sqlSecExclude = sqlSecExclude & "'WKSHTB" & Trim(Str(sectionNum)) & "'"
            End If
        Next

        ' Unlike B1 to B19, section_b20 goes through ToString and Val, so a value that is not
        ' numeric reads as 0 and keeps WKSHTB20 in the report.
        If Val(myoptions("section_b20").ToString) = 2 Then
            If Not sqlSecExclude = Nothing Then
                sqlSecExclude += ","
            End If
            sqlSecExclude += "'WKSHTB20'"
        End If

        'Section C is excluded if not required
        If myoptions("section_c_oon") = 2 And _
           myoptions("section_c_pos") = 2 And _
           myoptions("section_c_vt_us") = 2 Then
            ' Section C is dropped only when all three of its options are 2; one option with any
            ' other value keeps WKSHTC.
            If Not sqlSecExclude = Nothing Then
                sqlSecExclude += ","
            End If
            sqlSecExclude += "'WKSHTC'"
        End If

        'Section D is excluded if not required
        If myoptions("section_d") = 2 Then ' section is NA
            If Not sqlSecExclude = Nothing Then
                sqlSecExclude += ","
            End If
            sqlSecExclude += "'SCNSETD'"
        End If

        'Section RX is excluded if not required
        If myoptions("section_rx") = 2 Then ' section is NA
            If Not sqlSecExclude = Nothing Then
                sqlSecExclude += ","
            End If
            sqlSecExclude += "'MRXSS000'"
        End If

        ' With no section excluded, the clause stays empty and the WHERE text is unchanged.
        If sqlSecExclude <> Nothing Then
            sqlSecExclude = " and d.SCREENSETNAME not IN (" & sqlSecExclude & ") "
        Else
            sqlSecExclude = Nothing
        End If

        ' Main dictionary query. It joins master fields to their views, screens and screen sets,
        ' and drops edit types 4 and 21 and the excluded fields and screen sets. It keeps only
        ' screens without a group_screenname, because grouped screens are read by the
        ' repeating-data code below. Rows are sorted as the screens are displayed: screen set
        ' order, screen order, level, then view order.
        datasql = "SELECT a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,b.view_fieldtitle, " & _
                                "a.fielddata,a.fieldvalue,a.tag,a.fieldformat, b.fieldname as view_fieldname,b.screenname as view_screenname," & _
                     "c.screensetname,c.order,c.screenlevel,c.screenname,c.title as screentitle,c.tag as screenleveltag,c.fieldtitle as screen_fieldtitle," & _
                       "d.screensetname as screenset_screensetname,d.order " & _
                    "FROM master a, views b, screenlevel_xwalktest c, screensets d " & _
            "WHERE a.fieldname = b.fieldname " & _
                     "AND b.screenname = c.screenname " & _
                     "AND c.screensetname =d.screensetname " & _
                     " AND  a.edittype <> 4 AND a.edittype <> 21 " & sqlexclude & " AND  c.group_screenname is null " & sqlSecExclude & _
            " ORDER BY d.order, c.order, c.screenlevel, b.order;"

        ' Dictionary rows come from PBPDictConn; plan values are read later from PBPDataConn.
        screenOrderSql = OpenRecordset(datasql, PBPDictConn, Nothing)
        ' "xyaac" is a sentinel that matches no real screen or table name. The first row is
        ' therefore treated as a screen change, and the first qualifying file name opens its
        ' table.
        pscreen = "xyaac"
        pcfile = "xyaac"
        ' processedCount starts at 1, so the percent reported after the first row is 1 divided by
        ' the row count, times 100.
        processedCount = 1

        'loop through all the data records
        For i = 0 To screenOrderSql.Tables("BASE").Rows.Count - 1 Step 1
            ' Leaving the loop on cancellation still runs the disposal after the loop.
            If worker.CancellationPending Then
                e.Cancel = True
                Exit For
            End If

            'extract details for the current row and pbp information
            Dim rowDict As DataRow = screenOrderSql.Tables("BASE").Rows(i)
            ' locstr_nodes is cleared per row, so a screen-title filter set for one repeating
            ' table does not reach the next one. The PBP_C cases below rely on this because they
            ' do not set it themselves.
            locstr_nodes = Nothing

            'Handle Notes that do not have a parent field
            If ExcludeVarFromReport(screenOrderSql, i) Then
                'Handle page header for this screen
                If InStr(UCase(Trim(rowDict("fieldname") & Nothing)), "_NOTES") > 0 Then
                    'catches screens with no fields other than notes
                    If GetScreenName(screentitle, screenOrderSql, locrptorder, i, 0) Then
                        ' Prevent-print rows print nothing, but a _NOTES field among them still
                        ' sets the pending header, so the next printed row carries this screen's
                        ' title. GetScreenName has reserved an order number, while locgrporder is
                        ' not raised in this branch.
                        prnheadrflg = True
                        newHeadrStr = UCase(screentitle)
                    End If
                    ' PBP_D_NOTES2 triggers the Section D optional packages. It reaches them here
                    ' when the note is marked PREVENTPRINT, and through the Select below when it
                    ' is not.
                    If UCase(Trim(rowDict("fieldname") & Nothing)) = "PBP_D_NOTES2" Then
                        ProcessOptSupBens(CurrentCase, locrptorder, locgrporder, prnheadrflg, newHeadrStr, RptCollection)
                    End If
                End If

            Else 'process main body

                '
                ' Handle page header at screen change
                '
                If pscreen <> rowDict("screenname") & Nothing Then
                    ' A change of screenname starts a new screen group. GetScreenName builds the
                    ' header text and reserves one order number, and locgrporder rises even when
                    ' GetScreenName returns False. ScreenFlag keeps its value until the next
                    ' screen change, so a screen rejected by GetScreenName adds no field rows.
                    ScreenFlag = GetScreenName(screentitle, screenOrderSql, locrptorder, i, 0)
                    If ScreenFlag Then
                        prnheadrflg = True
                        newHeadrStr = UCase(screentitle)
                    End If
                    ' Every row added until the next screen change takes this value as its
                    ' ScreenID, which GenerateXMLFile uses to group rows under one header.
                    locgrporder += 1

                    worker.ReportProgress(progressPercent, "Processing screen " & screentitle & " of plan " & CurrentCase)
                End If
                ' For a shown screen, this decides which table holds the value of the row's field.
                If ScreenFlag Then
                    'PCFILE default logic
                    If InStr(UCase(screentitle), "STEP UP") > 0 Then
                        ' Step-up screens take their table from the title: the three characters
                        ' after "#" are upper-cased, trimmed and prefixed with STEP. A title
                        ' containing "#7B Visits" gives "STEP7B". Without a "#", InStr returns 0
                        ' and the first three characters of the title are used.
                        fileName = "STEP" & Trim(UCase(Mid(screentitle, InStr(screentitle, "#") + 1, 3)))
                    Else
                        fileName = rowDict("pcfile") & Nothing
                    End If

                    ' Edit types 5, 4 and 21 produce no value here; the other types read the value
                    ' named by the row's view_fieldname.
                    If rowDict("edittype") <> 5 And rowDict("edittype") <> 4 And rowDict("edittype") <> 21 Then
                        ' A three-character name reads from the first row of the table locRecSet
                        ' holds at that moment, by fieldname rather than view_fieldname.
                        If Len(Trim(fileName)) = 3 Then 'this is a step-up field assign the main response otherwise it will grap the table on apostrophy wehn it should not
                            fieldvalue = Trim(locRecSet.Tables("BASE").Rows(0).Item(rowDict("fieldname") & Nothing) & Nothing)
                        Else
                            ' Names of five or more characters, and PBPC, PBPD and PBPMRX, name
                            ' data tables. locRecSet is reopened on that table for the case only
                            ' when it differs from the table last opened, so consecutive rows of
                            ' one table share one query. Other short names leave locRecSet as it
                            ' is.
                            If Len(Trim(fileName)) >= 5 Or UCase(Trim(fileName & Nothing)) = "PBPC" Or UCase(Trim(fileName & Nothing)) = "PBPD" Or UCase(Trim(fileName & Nothing)) = "PBPMRX" Then
                                If pcfile <> Trim(fileName) Then 'Switch tables if needed
                                    locRecSet.Dispose()
                                    locRecSet = OpenRecordset("SELECT * FROM " & Trim(fileName) & " WHERE QID = '" & Replace(CurrentCase, "'", "''") & "'", PBPDataConn, Nothing)
                                    pcfile = Trim(fileName)
                                End If
                            End If
                        End If

                        ' When the open table has no row for the case, the field gets no value.
                        ' MRX_FORM_MODEL_TYPE shows its description column instead of its own
                        ' column.
                        If locRecSet.Tables("BASE").Rows.Count > 0 Then
                            If rowDict("view_fieldname") = "MRX_FORM_MODEL_TYPE" Then
                                fieldvalue = Trim(locRecSet.Tables("BASE").Rows(0)("MRX_FORM_MODEL_DESC") & Nothing)
                            Else
                                fieldvalue = Trim(locRecSet.Tables("BASE").Rows(0).Item(rowDict("view_fieldname") & Nothing) & Nothing)
                            End If
                        Else
                            fieldvalue = Nothing
                        End If

                        ' An empty value adds no report row, so a pending header waits for the
                        ' next field that does produce one.
                        If fieldvalue <> Nothing Then
                            GetPBPData(screenOrderSql, fieldvalue, 0, rowDict("fieldtitle") & Nothing, CurrentCase, locrptorder, locgrporder, prnheadrflg, newHeadrStr, RptCollection, i)
                        End If

                    Else
                        'skip values for spreadsheet data dictionary information
                        If rowDict("edittype") = 4 Or rowDict("edittype") = 21 Then
                        End If
                    End If
                End If

                ' The screen of this row is remembered for the screen-change test on the next row.
                pscreen = rowDict("screenname") & Nothing 'db variable for screen
                ' The area list is used only when the service-area recordset exists.
                If locService_Areas_rs Is Nothing Then

                Else

                    ' Service areas are listed under the PBP_A_SERVICE_AREA field of screen
                    ' SHEETA1, with the screen name compared upper-cased and trimmed. One report
                    ' row is added per area row, in the sort order of the area query.
                    If rowDict("fieldname") & Nothing = "PBP_A_SERVICE_AREA" And UCase(Trim(pscreen)) = "SHEETA1" Then
                        If locService_Areas_rs.Tables("BASE").Rows.Count > 0 Then
                            For j = 0 To locService_Areas_rs.Tables("BASE").Rows.Count - 1 Step 1
                                fieldvalue = Trim(locService_Areas_rs.Tables("BASE").Rows(j).Item("pbp_a_service_area") & Nothing)

                                ' Each area takes the next order number. The collection key is
                                ' that number as text, so keys stay unique because locrptorder
                                ' only increases.
                                locrptorder += 1

                                locRptData = New clsXMLDataRpt

                                ' The QID is split by position into characters 1 to 5, 6 to 8, and
                                ' the rest read as a number. For a QID "ABCDE123045" this gives
                                ' "ABCDE", "123" and " 45": Val drops the leading zero and Str
                                ' adds a leading space for a number that is not negative.
                                locRptData.Hnumber = Mid(CurrentCase, 1, 5)
                                locRptData.PlanID = Mid(CurrentCase, 6, 3)
                                locRptData.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                                locRptData.ScreenID = locgrporder
                                locRptData.OrderID = locrptorder

                                ' The first area row takes the pending header and clears the flag,
                                ' so later areas have none.
                                If prnheadrflg Then
                                    prnheadrflg = False
                                    locRptData.ReptHeadr = newHeadrStr
                                Else
                                    locRptData.ReptHeadr = Nothing
                                End If

                                ' The title is two spaces and "Service Area(s)", 17 characters,
                                ' padded with spaces to 41.
                                locRptData.ReptTitle = LJust(Space(2) & "Service Area(s)", 41)
                                locRptData.ReptDisplayData = fieldvalue
                                locRptData.ReptRawData = fieldvalue

                                ' Service-area rows carry the field name but no value list or
                                ' field data.
                                locRptData.FieldName = rowDict("fieldname") & Nothing
                                locRptData.FieldValues = Nothing
                                locRptData.FieldData = Nothing

                                ' Collection.Add raises an error on a key already present; the
                                ' increasing order number prevents that.
                                RptCollection.Add(locRptData, locRptData.OrderID & "", , )
                                locRptData = Nothing
                            Next j
                        End If
                    End If
                End If


                ' Field names that head a repeating table set up its query. fileName is the table,
                ' fldNames is extra WHERE text, fldStepup is the ORDER BY expression, and splnstr
                ' and locstr_nodes filter the dictionary rows. Setting NoStepUpVars to True here
                ' means there is repeating data to collect, and VBIDflg sends it to
                ' Process_VBID_Data.
                Select Case UCase(Trim(rowDict("fieldname") & Nothing))
                    Case "PBP_D_NOTES2"
                        ' Reached only when PBP_D_NOTES2 is not marked PREVENTPRINT, since
                        ' prevent-print rows take the other branch.
                        ProcessOptSupBens(CurrentCase, locrptorder,
                                                    locgrporder, prnheadrflg, newHeadrStr, RptCollection)
                    ' The MRX cases share the MRXSS000 screen set and a dictionary filter on
                    ' pcfile. They tell their row sets apart by the benefit type and type id
                    ' values in fldNames and by the screen-title patterns in locstr_nodes.
                    Case "MRX_AE_CSTSHR_APPLY"
                        fileName = "PBPMRX_T"
                        fldNames = "AND mrx_TIER_benefit_type = '2' AND MRX_TIER_type_id = '1' "
                        fldStepup = "val(MRX_TIER_id)"
                        splnstr = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & fileName & "' "
                        locstr_nodes = "and c.title like 'Actuarially Equivalent %' and c.title like '% - Pre-ICL%'"
                        NoStepUpVars = True
                        'Process the step-downs for the Tier DO table
                    Case "MRX_AE_OOPTCS_APPLY"
                        ' Post-OOP rows come from the PBPMRX_P table and are ordered by their own
                        ' tier id column.
                        fileName = "PBPMRX_P"
                        fldNames = "and MRX_TIER_POST_BENEFIT_TYPE = '2' and MRX_TIER_POST_TYPE_ID = '2' "
                        fldStepup = "val(MRX_TIER_POST_id)"
                        'Bring in all the regular fields on the DO table
                        splnstr = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & fileName & "' "
                        locstr_nodes = "and c.title like 'Actuarially Equivalent %' and c.title like '% Post-OOP%'"
                        NoStepUpVars = True
                    ' Alternative pre-ICL rows accept either of two benefit type values. Their
                    ' title filter also takes any screen title containing Non-Extended.
                    Case "MRX_ALT_PRE_ICL_COST_SHARE"
                        fileName = "PBPMRX_T"
                        fldNames = "and (mrx_TIER_benefit_type = '3' or mrx_TIER_benefit_type = '4') and MRX_TIER_type_id = '1' "
                        fldStepup = "val(MRX_TIER_id)"
                        'Bring in all the regular fields on the DO table
                        splnstr = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & fileName & "' "
                        locstr_nodes = "and ((c.title like 'Alternative %' and c.title like '% - Pre-ICL%') or c.title like '%Non-Extended%')"
                        NoStepUpVars = True
                    ' The alternative post-OOP rows use the same two benefit type values on the
                    ' PBPMRX_P columns.
                    Case "MRX_ALT_CSTSHR_POST_OOPT"
                        fileName = "PBPMRX_P"
                        fldNames = "and (MRX_TIER_POST_BENEFIT_TYPE = '3' or MRX_TIER_POST_BENEFIT_TYPE = '4') and MRX_TIER_POST_TYPE_ID = '2' "
                        fldStepup = "val(MRX_TIER_POST_id)"
                        'Bring in all the regular fields on the DO table
                        splnstr = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & fileName & "' "
                        locstr_nodes = "and c.title like 'Alternative %' and c.title like '% Post-OOP%'"
                        NoStepUpVars = True
                    ' Gap rows use a single benefit type value and type id 3 on the tier table.
                    Case "MRX_ALT_GAP_COVG_TIER"
                        fileName = "PBPMRX_T"
                        fldNames = "and mrx_TIER_benefit_type = '4' and MRX_TIER_type_id = '3' "
                        fldStepup = "val(MRX_TIER_id)"
                        'Bring in all the regular fields on the DO table
                        splnstr = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & fileName & "' "
                        locstr_nodes = "and c.title like 'Alternative %' and c.title like '% - Gap%'"
                        NoStepUpVars = True

                    ' The Section C outpatient group tables need no extra row filter; rows are
                    ' ordered by group number id. The title filter stays as cleared at the top of
                    ' the loop.
                    Case "PBP_C_OON_OUTPT_GROUP_NUM"

                        fileName = "PBPC_OON"
                        fldNames = Nothing
                        fldStepup = "val(PBP_C_OON_OUTPT_GROUP_NUM_ID)"
                        'Bring in all the regular fields on the DO table
                        splnstr = "and d.SCREENSETNAME IN ('WKSHTC') and a.pcfile = '" & fileName & "' "

                        NoStepUpVars = True

                    Case "PBP_C_POS_OUTPT_GROUP_NUM"

                        fileName = "PBPC_POS"
                        fldNames = Nothing
                        fldStepup = "val(PBP_C_POS_OUTPT_GROUP_NUM_ID)"
                        'Bring in all the regular fields on the DO table
                        splnstr = "and d.SCREENSETNAME IN ('WKSHTC') and a.pcfile = '" & fileName & "' "

                        NoStepUpVars = True

                    ' VBID cases also set pfieldname, the column with the package number, which
                    ' Process_VBID_Data reads to filter and label each package.
                    Case "MRX_V_BID_ATTESTATION"
                        fileName = "PBPMRX_VBID"
                        fldNames = ""
                        fldStepup = "val(MRX_TIER_GROUP_ID)"
                        'Bring in all the regular fields on the DO table
                        splnstr = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & fileName & "' "
                        locstr_nodes = ""
                        pfieldname = "MRX_TIER_GROUP_ID"
                        NoStepUpVars = True
                        VBIDflg = True

                    ' The B19A reduction package takes dictionary rows from three VBID tables at
                    ' once; Process_VBID_Data then switches tables by each dictionary row's
                    ' pcfile.
                    Case "PBP_B19A_REDUCT_PACKAGE_NUM"

                        fileName = "PBPB19_VBID"
                        fldNames = ""
                        fldStepup = "val(PBP_VBID_GROUP_ID)"
                        'Bring in all the regular fields on the DO table
                        splnstr = "and d.SCREENSETNAME IN ('WKSHTB19') and a.pcfile in ('PBPB19_VBID','PBPB19_2_VBID','PBPB19_3_VBID')"
                        locstr_nodes = ""
                        pfieldname = "PBP_VBID_GROUP_ID"
                        NoStepUpVars = True
                        VBIDflg = True
                    Case "PBP_B19B_ADD_PACKAGE_NUM"

                        ' The B19B additional package reads a single VBID table.
                        fileName = "PBPB19_4_VBID"
                        fldNames = ""
                        fldStepup = "val(PBP_VBID_GROUP_ID)"
                        'Bring in all the regular fields on the DO table
                        splnstr = "and d.SCREENSETNAME IN ('WKSHTB19') and a.pcfile = '" & fileName & "' "
                        locstr_nodes = ""
                        pfieldname = "PBP_VBID_GROUP_ID"
                        NoStepUpVars = True
                        VBIDflg = True

                    ' Any other field clears both flags, so a repeating table is read only on the
                    ' row that names it.
                    Case Else
                        NoStepUpVars = False
                        VBIDflg = False
                End Select

                'if no step up variables exist skip data collection
                If NoStepUpVars Then
                    ' Example: for PBP_C_OON_OUTPT_GROUP_NUM this gives "SELECT * FROM PBPC_OON
                    ' WHERE qid = '<case>' ORDER BY val(PBP_C_OON_OUTPT_GROUP_NUM_ID)", since
                    ' fldNames is Nothing and adds no text.
                    getstepupdatasql = "SELECT * FROM " & fileName & " WHERE qid = '" & Replace(CurrentCase, "'", "''") & "' " & fldNames & "ORDER BY " & fldStepup

                    ' When the RX section does not apply, only the views table feeds the
                    ' dictionary rows. Otherwise the query is a UNION of views rows and views_rx
                    ' rows with PREPOP_READONLY 0 and a display name matching '%_1', and UNION
                    ' removes rows repeated in both halves. Both forms keep grouped screens only
                    ' (group_screenname is not null), add the repeating-table filters, and sort in
                    ' display order.
                    If myoptions("section_rx") = 2 Then
                        datasql = "SELECT a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,b.view_fieldtitle, " & _
                                        "a.fielddata,a.fieldvalue,a.fieldformat,a.tag,b.fieldname as view_fieldname,b.screenname," & _
                                        "c.screensetname,c.order,c.screenlevel,c.title as screentitle,c.tag as screen_tag,c.fieldtitle as screen_fieldtitle," & _
                                        "d.screensetname as screenset_screensetname,d.order " & _
                                    "FROM master a, views b, screenlevel_xwalktest c, screensets d " & _
                                    "WHERE a.fieldname = b.fieldname " & _
                                        "AND b.screenname = c.screenname " & _
                                        "AND c.screensetname=d.screensetname " & _
                                        "AND a.edittype <> 4 AND a.edittype <> 21 and c.group_screenname is not null " & sqlexclude & splnstr & locstr_nodes & _
                                    "ORDER BY d.order, c.order, c.screenlevel, b.order "
                    Else
                        ' The outer SELECT renames the order columns (screenOrder, ScreensetOrder,
                        ' view_order) so the union result can be sorted by name after the
                        ' subquery.
                        datasql = " SELECT  c.fieldname,c.preventprint,c.pcfile,c.edittype,c.screen_fieldtitle,view_fieldname,fieldtitle,c.view_fieldtitle, " & _
                                         "c.fielddata,c.fieldvalue,c.fieldformat,c.screenname,c.screensetname,c.screenOrder,c.screenlevel,c.screentitle,c.screen_fieldtitle,c.ScreensetOrder,c.tag "
                        datasql += " FROM ("

                        datasql += " SELECT a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,b.fieldname as view_fieldname,b.view_fieldtitle, " & _
                                        "a.fielddata,a.fieldvalue,a.fieldformat,a.tag,b.screenname,b.[order] as view_order , c.screensetname,c.[order] as screenOrder " & _
                                           ",c.screenlevel,c.title as screentitle,c.fieldtitle as screen_fieldtitle,d.[order] as ScreensetOrder "

                        datasql += " FROM master a, views b, screenlevel_xwalktest c, screensets d "

                        datasql += " WHERE(a.fieldname = b.fieldname And b.screenname = c.screenname And c.screensetname = d.screensetname)"
                        datasql = datasql & " AND a.edittype <> 4 AND a.edittype <> 21 and c.group_screenname is not null " & sqlexclude & splnstr & locstr_nodes
                        datasql += " union"

                        datasql += " SELECT distinct a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,b.fieldname as view_fieldname,b.view_fieldtitle, " & _
                                        "a.fielddata,a.fieldvalue,a.fieldformat,a.tag,b.screenname,b.[order] as view_order ,c.screensetname,c.[order] as screenOrder " & _
                                           ",c.screenlevel,c.title as screentitle,c.fieldtitle as screen_fieldtitle, d.[order] as ScreensetOrder "

                        datasql += " FROM master a, views_rx b, screenlevel_xwalktest c, screensets d "

                        datasql += " WHERE(a.fieldname = b.fieldname And b.screenname = c.screenname And c.screensetname = d.screensetname)"
                        datasql = datasql & " AND a.edittype <> 4 AND a.edittype <> 21 and c.group_screenname is not null and PREPOP_READONLY = 0 and b.fieldname_display like '%_1'" & sqlexclude & splnstr & locstr_nodes
                        datasql += " ) c "
                        datasql += " ORDER BY ScreensetOrder, screenOrder, screenlevel,view_order"
                    End If

                    ' Tables whose query text contains VBID are read through VBIDDataConn; the
                    ' test looks at the whole upper-cased query string.
                    If UCase(getstepupdatasql).Contains("VBID") Then
                        VBID_stepup_rs = OpenRecordset(getstepupdatasql, VBIDDataConn, Nothing)
                    Else
                        VBID_stepup_rs = OpenRecordset(getstepupdatasql, PBPDataConn, Nothing)
                    End If
                    ' These are the dictionary rows for the grouped screens of the triggering
                    ' table.
                    rsTemp = OpenRecordset(datasql, PBPDictConn, Nothing)

                    ' No row is added when the repeating table has no row for the case.
                    If VBID_stepup_rs.Tables("BASE").Rows.Count > 0 Then
                        'Special processing is required for the VBID tables to handle packages 2 to N
                        'that contain only notes and step-up data and do not prepopulate from the package 1 base table.
                        'If a VBID package has no data then no blank fields are displayed; only the package 1 base record exists.
                        'Therefore a separate common routine, Process_VBID_Data, processes the VBID "tables" data (package 2 to N).

                        If VBIDflg Then
                            ' VBID tables go to Process_VBID_Data with their data rows and their
                            ' dictionary rows; that sub uses the module header fields directly.
                            Process_VBID_Data(pfieldname, locrptorder,
                                             locgrporder,
                                             RptCollection, VBID_stepup_rs,
                                             rsTemp)
                            ' Cleared after use; the Select sets it again on the next VBID field.
                            VBIDflg = False
                        Else

                            ' For the other tables, the grouped dictionary is replayed once per
                            ' repeating row, in the table's sort order. pscreenName is reset for
                            ' each row, so each repetition opens its screens again and raises
                            ' locgrporder again.
                            For j = 0 To VBID_stepup_rs.Tables("BASE").Rows.Count - 1 Step 1
                                pscreenName = "xyaac"

                                For k = 0 To rsTemp.Tables("BASE").Rows.Count - 1 Step 1
                                    If pscreenName <> (Trim(rsTemp.Tables("BASE").Rows(k)("screenname") & Nothing)) Then
                                        ' The group number passed is j + 1, so the first repeating
                                        ' row is labelled Tier #1 or Group #1 by GetScreenName,
                                        ' and the second one #2.
                                        ScreenFlag = GetScreenName(screentitle, rsTemp, locrptorder, k, j + 1)
                                        If ScreenFlag Then
                                            prnheadrflg = True
                                            newHeadrStr = UCase(screentitle)
                                        End If
                                        locgrporder += 1
                                        pscreenName = Trim(rsTemp.Tables("BASE").Rows(k)("screenname") & Nothing)

                                    End If

                                    ' Values come from repeating row j by the dictionary
                                    ' fieldname, not by view_fieldname.
                                    fieldvalue = Trim(VBID_stepup_rs.Tables("BASE").Rows(j).Item(rsTemp.Tables("BASE").Rows(k)("fieldname") & Nothing) & Nothing)
                                    If fieldvalue <> Nothing Then
                                        GetPBPData(rsTemp, fieldvalue, 0, rsTemp.Tables("BASE").Rows(k)("fieldtitle") & Nothing, CurrentCase, locrptorder,
                                                              locgrporder, prnheadrflg, newHeadrStr,
                                                              RptCollection, k)

                                    End If

                                    pscreenName = Trim(rsTemp.Tables("BASE").Rows(k)("screenname") & Nothing)
                                Next k
                            Next j
                        End If

                    End If
                    ' Both recordsets belong to this triggering row and are released before the
                    ' next dictionary row.
                    VBID_stepup_rs.Dispose()
                    rsTemp.Dispose()
                End If
            End If

            ' Example: with 200 dictionary rows, the fiftieth row reports CInt(50 / 200 * 100) =
            ' 25.
            progressPercent = CInt((processedCount / screenOrderSql.Tables("BASE").Rows.Count) * 100)
            worker.ReportProgress(progressPercent)
            processedCount += 1
        Next
        screenOrderSql.Dispose()
        If locRecSet Is Nothing Then
        Else
            locRecSet.Dispose()
        End If
        Exit Sub

' With ShowErrors off, the failing statement is skipped and the loop goes on. With it on, the
' message is shown, the recordsets are disposed and the sub ends, so the remaining screens of this
' plan are not added.
ErrHandler:
        If ShowErrors Then
            MsgBox("An error occurred in basXMLDataReport.ProcessXMLSections.  Please see your System Administrator." & vbCrLf & vbCrLf _
              & "Error is:  " & Err.Description)
        Else
            Resume Next
        End If
        screenOrderSql.Dispose()
        If locRecSet Is Nothing Then
        Else
            locRecSet.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Puts the data of the VBID package tables into the report, package by package and screen by screen.
    ''' Packages 2 to N contain only notes and step-up data, so each package record is read separately.
    ''' </summary>
    ''' <param name="GroupLabelFieldName">Field holding the package (group) number</param>
    ''' <param name="locrptorder">Order in which the record will show up in the report on the same page</param>
    ''' <param name="locgrporder">Order in which the record will show up in the report, separate page</param>
    ''' <param name="RptCollection">Collection receiving the report rows</param>
    ''' <param name="ParentData">Package data records</param>
    ''' <param name="ParentVars">Dictionary variables of the package screens</param>
    Public Sub Process_VBID_Data(GroupLabelFieldName As String,
                        ByRef locrptorder As Integer,
                        ByRef locgrporder As Integer,
                        ByRef RptCollection As Collection, ParentData As DataSet, ParentVars As DataSet)
        Dim datasql As String = Nothing
        Dim sqlConditions As String = Nothing
        Dim fldStepup As String = Nothing
        Dim sqlexclude As String = Nothing
        Dim splnstr As String = Nothing
        Dim locstr_nodes As String = Nothing
        Dim datasql_vbid As String = Nothing
        Dim screentitle As String = Nothing
        Dim fieldvalue As String = Nothing
        Dim VBID_stepup_rs As DataSet = Nothing
        Dim VBID_CurrentData_rs As DataSet = Nothing
        Dim pscreenName As String = Nothing
        Dim VBID_plan_Data As String = Nothing
        Dim NoStepUpVars As Boolean = False
        Dim stepupcats As String = Nothing
        Dim packageNum As String = Nothing
        Dim StepupFilename As String = Nothing
        Dim VBIDScreenSetName As String = Nothing
        Dim FileLabelstr As String = Nothing
        Dim pfieldname_display As String = Nothing
        Dim tierNum As Integer = 0
        Dim VBID_package_Data As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim packageCnt As Integer

        ' The outer loop runs once per package record of the triggering table, and the inner loop
        ' replays the dictionary rows for that package. The pending header fields are the module
        ' fields here, because they are not parameters of this sub.
        For i = 0 To ParentData.Tables(0).Rows.Count - 1
            ' Reset for each package, so the first dictionary row of every package opens a screen.
            pscreenName = "xyaac"
            ' The package number comes from the column named by GroupLabelFieldName. It is used in
            ' the SQL filters below and as the group number in titles, converted to
            ' GetScreenName's Integer GroupNum.
            VBID_plan_Data = ParentData.Tables(0).Rows(i)(GroupLabelFieldName) & Nothing
            For j = 0 To ParentVars.Tables(0).Rows.Count - 1
                ' Fields whose name contains 19A print nothing directly, but they still reach the
                ' While below, so the B19A package and notes fields can open their tables.
                If ParentVars.Tables(0).Rows(j)("FIELDNAME").contains("19A") Then

                Else
                    If pscreenName <> Trim(ParentVars.Tables(0).Rows(j)("screenname") & Nothing) Then
                        ' Package screens pass tier 99, which GetScreenName treats as no tier, so
                        ' the title shows only Package #n.
                        NoStepUpVars = GetScreenName(screentitle, ParentVars, locrptorder, j, VBID_plan_Data, 99)
                        If NoStepUpVars Then
                            prnheadrflg = True
                            newHeadrStr = UCase(screentitle)
                        End If
                        locgrporder += 1
                        pscreenName = Trim(ParentVars.Tables(0).Rows(j)("screenname") & Nothing)
                    End If

                    ' Package values are read by view_fieldname from the package record.
                    fieldvalue = Trim((ParentData.Tables(0).Rows(i).Item(ParentVars.Tables(0).Rows(j)("view_fieldname") & Nothing) & Nothing))
                    If fieldvalue <> Nothing Then
                        GetPBPData(ParentVars, fieldvalue, 0, ParentVars.Tables(0).Rows(j)("fieldtitle") & Nothing, CurrentCase, locrptorder,
                                              locgrporder, prnheadrflg, newHeadrStr,
                                              RptCollection, j)
                    End If

                    pscreenName = Trim(ParentVars.Tables(0).Rows(j)("screenname") & Nothing)
                End If

                ' The While makes one pass per table to read. For the notes fields it repeats
                ' until their category list is used up; for the other cases stepupcats is Nothing,
                ' so the test at the bottom ends it after one pass.
                Try
                    'loop for file switch.. this will produce the next file until all cats are processed.
                    While True
                        Select Case ParentVars.Tables(0).Rows(j)("FIELDNAME")

                            ' The base B19A table is filtered to this package. Dictionary rows of
                            ' the two other B19A tables are read by the pcfile switch inside the k
                            ' loop.
                            Case "PBP_B19A_PACKAGE_TYPE"
                                StepupFilename = "PBPB19_VBID"
                                splnstr = "and d.SCREENSETNAME IN ('WKSHTB19') and a.pcfile IN ( 'PBPB19_VBID','PBPB19_2_VBID','PBPB19_3_VBID' ) "
                                sqlConditions = "and " & GroupLabelFieldName & " = '" & Replace(VBID_plan_Data, "'", "''") & "'"
                                fldStepup = "val(" & GroupLabelFieldName & ")"

                            Case "PBP_B19A_NOTES"

                                If stepupcats = Nothing Then
                                    ' The category list is built once per notes field, as ";"
                                    ' followed by the two category fields joined. Each pass takes
                                    ' the first of 1a, 1b or 2 found as ";code;" and removes
                                    ' ";code", which leaves the next ";" in place for the
                                    ' following test. Example: ";1a;2;" yields 1a, then 2, and
                                    ' ends when ";" is left. Codes are taken in the fixed order
                                    ' 1a, 1b, 2, not in list order.
                                    stepupcats = ";" & ParentData.Tables(0).Rows(i)("PBP_B19A_RED_MC_BENDESC_CATS") & Nothing & ParentData.Tables(0).Rows(i)("PBP_B19A_RED_NMC_BENDESC_CATS") & Nothing
                                End If
                                StepupFilename = ""
                                VBIDScreenSetName = ""
                                FileLabelstr = ""
                                'get the table associated with the benefit cat
                                'Scan the string for notification that all cats are processed
                                If stepupcats.Contains(";1a;") Then
                                    packageNum = "1a"
                                    stepupcats = stepupcats.Replace(";1a", "")
                                ElseIf stepupcats.Contains(";1b;") Then
                                    packageNum = "1b"
                                    stepupcats = stepupcats.Replace(";1b", "")
                                ElseIf stepupcats.Contains(";2;") Then
                                    packageNum = "2"
                                    stepupcats = stepupcats.Replace(";2", "")
                                Else
                                    stepupcats = Nothing
                                    Exit While 'Done
                                End If
                                ' The three names are cleared before the call and read after it as
                                ' the table, the screen set and the group_screenname filter for
                                ' this category.
                                GetVBID_TableInfo(packageNum, Nothing, "1", StepupFilename, VBIDScreenSetName, FileLabelstr)
                                ' A combined name of two PBPB14 tables is cut to the first; values
                                ' that table lacks are fetched in the catch below through
                                ' Equation_GetVAR_VALUE_VBID, which gets both names.
                                If StepupFilename = "PBPB14_2_VBID;PBPB14_3_VBID" Then StepupFilename = "PBPB14_2_VBID"
                                splnstr = "and d.SCREENSETNAME = '" & Replace(VBIDScreenSetName, "'", "''") & "' and group_screenname = '" & Replace(FileLabelstr, "'", "''") & "'"
                                sqlConditions = "and " & GroupLabelFieldName & " = '" & Replace(VBID_plan_Data, "'", "''") & "'"
                                fldStepup = "val(" & GroupLabelFieldName & ")"

                            Case "PBP_B19B_NOTES"
                                If stepupcats = Nothing Then
                                    stepupcats = ParentData.Tables(0).Rows(i)("PBP_B19B_ADD_NMC_BENDESC_CATS") & Nothing
                                End If

                                If stepupcats = Nothing Then
                                    Exit While 'Done
                                End If

                                ' B19B categories are taken in list order: the text before the
                                ' first ";" is the package number, and the remainder is kept.
                                ' Example: "3;5;" gives 3, then 5, then an empty list that ends
                                ' the loop at the bottom. Each code must be followed by ";", since
                                ' without one InStr returns 0, Mid gets a negative length, and the
                                ' error goes to the outer Try.
                                packageNum = Mid(stepupcats, 1, InStr(stepupcats, ";") - 1)

                                stepupcats = Mid(stepupcats, packageNum.Length + 2)
                                StepupFilename = ""
                                VBIDScreenSetName = ""
                                FileLabelstr = ""
                                ' The B19B call passes Nothing where the B19A call passes "1", so
                                ' GetVBID_TableInfo can tell the two package kinds apart.
                                GetVBID_TableInfo(packageNum, Nothing, Nothing, StepupFilename, VBIDScreenSetName, FileLabelstr)
                                If StepupFilename = "PBPB14_2_VBID;PBPB14_3_VBID" Then StepupFilename = "PBPB14_2_VBID"
                                splnstr = "and d.SCREENSETNAME = '" & Replace(VBIDScreenSetName, "'", "''") & "' and group_screenname = '" & Replace(FileLabelstr, "'", "''") & "'"
                                sqlConditions = "and " & GroupLabelFieldName & " = '" & Replace(VBID_plan_Data, "'", "''") & "'"

                                fldStepup = "val(" & GroupLabelFieldName & ")"

                            Case "MRX_GROUP_TIERS_ICL"

                                ' Tier tables are filtered by package (MRX_TIER_GROUP_ID) and tier
                                ' type and ordered by tier id. pfieldname_display names the tier
                                ' column that numbers the Tier # in titles.
                                StepupFilename = "PBPMRX_T_VBID"
                                sqlConditions = "and MRX_TIER_GROUP_ID = '" & Replace(VBID_plan_Data, "'", "''") & "' and MRX_TIER_type_id = '1' "

                                fldStepup = "val(MRX_TIER_ID)"

                                'Bring in all the regular fields on the IC tier table table
                                splnstr = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & StepupFilename & "' "

                                locstr_nodes = "and c.title like '% - Pre-ICL%'"
                                pfieldname_display = "MRX_TIER_ID"

                            Case "MRX_GROUP_TIERS_GAP"

                                StepupFilename = "PBPMRX_T_VBID"
                                sqlConditions = "and MRX_TIER_GROUP_ID = '" & Replace(VBID_plan_Data, "'", "''") & "' and MRX_TIER_type_id = '3' "

                                fldStepup = "val(MRX_TIER_ID)"

                                'Bring in all the regular fields on the IC tier table table
                                splnstr = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & StepupFilename & "' "

                                locstr_nodes = "and c.title like '% - Gap%'"
                                pfieldname_display = "MRX_TIER_ID"
                            Case "MRX_GROUP_TIERS_OOP"

                                ' The post-OOP tier table uses its own type id and tier id columns
                                ' and is filtered by titles containing OOP Threshold.
                                StepupFilename = "PBPMRX_P_VBID"
                                sqlConditions = "and MRX_TIER_GROUP_ID = '" & Replace(VBID_plan_Data, "'", "''") & "' and MRX_TIER_POST_type_id = '2' "

                                fldStepup = "val(MRX_TIER_POST_ID)"

                                'Bring in all the regular fields on the DO table
                                splnstr = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & StepupFilename & "' "

                                locstr_nodes = "and c.title like '%OOP Threshold%'"
                                pfieldname_display = "MRX_TIER_POST_ID"

                            ' Other fields read no table; because stepupcats is then Nothing, the
                            ' loop ends after this pass.
                            Case Else
                                StepupFilename = Nothing
                        End Select
                        Try
                            ' datasql stays unchanged for the whole pass. It is reopened once per
                            ' package row and is the base text for the table-name swap and for the
                            ' fallback lookup below.
                            If StepupFilename = Nothing Then
                            Else

                                'get required data for MAIN screen vars
                                datasql = "SELECT * FROM " & StepupFilename & " WHERE qid = '" & Replace(CurrentCase, "'", "''") & "' " & sqlConditions & " ORDER BY " & fldStepup

                                'Bring in all the regular screen vars and notes and the group members
                                datasql_vbid = "SELECT  c.fieldname,c.preventprint,c.pcfile,c.edittype,c.fieldtitle,c.screen_fieldtitle,view_fieldname,c.view_fieldtitle, " & _
                                 "c.fielddata,c.fieldvalue, " & _
                                          "c.fieldformat, " & _
                                          "c.tag,c.view_screenname,c.screenname,c.group_screenname,c.screensetname,c.screenOrder,c.screenlevel,c.screentitle,c.screen_fieldtitle,c.ScreensetOrder "

                                ' Unlike ProcessXMLSections, this union is UNION ALL, which keeps
                                ' rows found in both halves. Both halves keep grouped screens only
                                ' and filter by the screen set, pcfile and titles chosen above.
                                ' sqlexclude is Nothing in this sub, so no field is excluded by
                                ' name.
                                datasql_vbid += " FROM ("

                                datasql_vbid += " SELECT a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle, " & _
                                                "a.fieldformat, " & _
                                                "b.fieldname as view_fieldname,b.view_fieldtitle, " & _
                                                "a.fielddata,a.fieldvalue,a.tag,b.screenname as view_screenname,b.[order] as view_order , c.screensetname,c.[order] as screenOrder " & _
                                                   ",c.screenlevel,c.screenname,c.group_screenname,c.title as screentitle,c.fieldtitle as screen_fieldtitle,d.[order] as ScreensetOrder "


                                datasql_vbid += " FROM master a, views b, screenlevel_xwalktest c, screensets d "

                                datasql_vbid += " WHERE(a.fieldname = b.fieldname And b.screenname = c.screenname And c.screensetname = d.screensetname)"
                                datasql_vbid = datasql_vbid & " AND a.edittype <> 4 AND a.edittype <> 21 and c.group_screenname is not null " & sqlexclude & splnstr & locstr_nodes

                                ' The second half adds views_rx rows under the same conditions as
                                ' the RX union in ProcessXMLSections.
                                datasql_vbid += " union all "

                                datasql_vbid += " SELECT distinct a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle, " & _
                                                "a.fieldformat, " & _
                                                "b.fieldname as view_fieldname,b.view_fieldtitle, " & _
                                                "a.fielddata,a.fieldvalue,a.tag,b.screenname as view_screenname,b.[order] as view_order ,c.screensetname,c.[order] as screenOrder " & _
                                                   ",c.screenlevel,c.screenname,c.group_screenname,c.title as screentitle,c.fieldtitle as screen_fieldtitle, d.[order] as ScreensetOrder "


                                datasql_vbid += " FROM master a, views_rx b, screenlevel_xwalktest c, screensets d "

                                datasql_vbid += " WHERE(a.fieldname = b.fieldname And b.screenname = c.screenname And c.screensetname = d.screensetname)"
                                datasql_vbid = datasql_vbid & " AND a.edittype <> 4 AND a.edittype <> 21 and c.group_screenname is not null and PREPOP_READONLY = 0 and b.fieldname_display like '%_1'" & sqlexclude & splnstr & locstr_nodes

                                datasql_vbid += " ) c "
                                datasql_vbid += " ORDER BY ScreensetOrder, screenOrder, screenlevel,view_order"

                                VBID_CurrentData_rs = New DataSet
                                VBID_stepup_rs = New DataSet
                                'Get the dictionary data for the next table
                                VBID_CurrentData_rs = OpenRecordset(datasql_vbid, PBPDictConn, Nothing)
                                'Get the data for the next table
                                VBID_stepup_rs = OpenRecordset(datasql, VBIDDataConn, Nothing)


                                ' For each data row packageCnt the same query is reopened, so row
                                ' packageCnt of VBID_Package_rs lines up with the row read from
                                ' VBID_stepup_rs. It is declared Object, so its member calls are
                                ' late bound.
                                Dim VBID_Package_rs As Object = New DataSet
                                'For each row in the Data repeating table
                                For packageCnt = 0 To VBID_stepup_rs.Tables(0).Rows.Count - 1 Step 1
                                    'open the package recordset for the next package for the current QID for the current file name
                                    VBID_Package_rs = OpenRecordset(datasql, VBIDDataConn, Nothing)
                                    'Get the tier number of the package row for the screen titles
                                    If pfieldname_display <> Nothing Then
                                        ' tierNum labels the screens of this package row; 99
                                        ' leaves the tier out of the title.
                                        tierNum = VBID_stepup_rs.Tables(0).Rows(packageCnt)(pfieldname_display)
                                    Else
                                        tierNum = 99
                                    End If

                                    For k = 0 To VBID_CurrentData_rs.Tables(0).Rows.Count - 1
                                        Try
                                            ' In the B19A package pass, a dictionary row whose
                                            ' pcfile names another table swaps that name into
                                            ' datasql and reopens the query, so its values come
                                            ' from that table. StepupFilename then holds the table
                                            ' now open, and later rows of the same table reuse it.
                                            ' Because datasql keeps the base name PBPB19_VBID,
                                            ' each swap starts from the base query.
                                            If ParentVars.Tables(0).Rows(j)("FIELDNAME") = "PBP_B19A_PACKAGE_TYPE" Then

                                                If VBID_CurrentData_rs.Tables(0).Rows(k)("pcfile") <> StepupFilename Then

                                                    VBID_Package_rs = Nothing
                                                    'Get the data for the other VBID B package tables
                                                    VBID_package_Data = Replace(datasql, "PBPB19_VBID", VBID_CurrentData_rs.Tables(0).Rows(k)("pcfile"))
                                                    VBID_Package_rs = OpenRecordset(VBID_package_Data, VBIDDataConn, Nothing)
                                                    StepupFilename = VBID_CurrentData_rs.Tables(0).Rows(k)("pcfile")
                                                End If
                                            Else
                                            End If

                                            ' Screen headers for package rows carry the package
                                            ' number and, for tier tables, the tier number.
                                            If pscreenName <> (Trim(VBID_CurrentData_rs.Tables(0).Rows(k)("screenname") & Nothing)) Then
                                                NoStepUpVars = GetScreenName(screentitle, VBID_CurrentData_rs, locrptorder, k, VBID_plan_Data, tierNum)
                                                If NoStepUpVars Then
                                                    prnheadrflg = True
                                                    newHeadrStr = UCase(screentitle)
                                                End If
                                                locgrporder += 1
                                                pscreenName = Trim(VBID_CurrentData_rs.Tables(0).Rows(k)("screenname") & Nothing)

                                            End If
                                            Try
                                                ' Reading a column the open table lacks raises an
                                                ' exception, and the catch then asks
                                                ' Equation_GetVAR_VALUE_VBID for the value using the
                                                ' PBPB14 table pair.
                                                fieldvalue = Trim(VBID_Package_rs.Tables(0).Rows(packageCnt).Item(VBID_CurrentData_rs.Tables(0).Rows(k)("view_fieldname") & Nothing) & Nothing)
                                            Catch exValue As Exception
                                                Dim leftValue As String = Nothing
                                                If Equation_GetVAR_VALUE_VBID(leftValue, VBID_CurrentData_rs.Tables(0).Rows(k)("view_fieldname") & Nothing, "PBPB14_2_VBID;PBPB14_3_VBID", datasql, "PBPB14_2_VBID") Then
                                                    fieldvalue = leftValue
                                                End If
                                            End Try
                                            ' As elsewhere, an empty value adds no row, and the
                                            ' pending header waits for the next value.
                                            If fieldvalue <> Nothing Then
                                                GetPBPData(VBID_CurrentData_rs, fieldvalue, 0, VBID_CurrentData_rs.Tables(0).Rows(k)("fieldtitle") & Nothing, CurrentCase, locrptorder,
                                                                        locgrporder, prnheadrflg, newHeadrStr,
                                                                        RptCollection, k)

                                            End If

                                            pscreenName = Trim(VBID_CurrentData_rs.Tables(0).Rows(k)("screenname") & Nothing)
                                        Catch exRow As Exception
                                            ' A failing dictionary row shows its message and ends
                                            ' the rows of this package record; the next package
                                            ' record starts again from the first dictionary row.
                                            MsgBox(exRow.Message)
                                            Exit For
                                        End Try

                                    Next k
                                Next

                                ' The references are dropped here; the next pass of the While
                                ' opens new ones.
                                VBID_Package_rs = Nothing
                                VBID_stepup_rs = Nothing
                                VBID_CurrentData_rs = Nothing

                                'Loop back around for another package data record until all packages are processed
                            End If
                        Catch exPackage As Exception
                            MsgBox(exPackage.Message)
                        End Try


                        ' A notes list that is used up ends the While; the next dictionary row
                        ' starts with stepupcats empty.
                        If stepupcats = Nothing Then
                            Exit While
                        End If

                    End While
                Catch ex As Exception
                    ' Any other error ends this dictionary row's While with a message, and
                    ' processing goes on with the next dictionary row.
                    MsgBox(ex.Message)
                End Try
            Next j
        Next i

    End Sub
    ''' <summary>
    ''' Checks the PREVENTPRINT field of the dictionary row.
    ''' Returns True when the variable is kept out of the regular report body.
    ''' </summary>
    ''' <param name="locrecset">Current table being processed</param>
    ''' <param name="CurrentRow">Row of the dictionary table</param>
    ''' <returns>Boolean</returns>
    ''' <remarks>Used to keep certain variables out of PBP Reports</remarks>
    Private Function ExcludeVarFromReport(ByRef locrecset As DataSet, CurrentRow As Integer) As Boolean
        On Error GoTo ErrHandler
        ExcludeVarFromReport = False

        ' PREVENTPRINT is compared with True. If the comparison raises an error, the handler
        ' resumes at the next statement.
        If locrecset.Tables("BASE").Rows(CurrentRow)("PREVENTPRINT") = True Then
            ExcludeVarFromReport = True
        End If
        Exit Function

ErrHandler:
        Resume Next
    End Function

    ''' <summary>
    ''' Builds the header text for the screen of dictionary row CurrentRow into tstr and returns
    ''' whether the screen is shown. A True result also raises locrptorder by one, reserving an
    ''' OrderID that no row uses: after plan header rows 1 to 3, the first screen takes 4 and its
    ''' first field row gets 5. GroupNum numbers packages, tiers and groups in titles, and tiernum
    ''' 99 means no tier.
    ''' </summary>
    Private Function GetScreenName(ByRef tstr As String, _
                                   ByRef locRecSet As DataSet, _
                                   ByRef locrptorder As Integer, _
                                   ByVal CurrentRow As Integer, _
                                   ByVal GroupNum As Integer, _
                                   Optional ByVal tiernum As Integer = 99) As Boolean
        Dim screensubtitle As String = Nothing
        Dim screentitle As String
        Dim screen_fieldtitle As String
        Dim i As Integer

        On Error GoTo ErrHandler

        'This function determines if the screen/table name in the dictionary is one that represents
        'all or part of a PBP survey page/table. If it is then the function switches from
        'PBP table to screen display name and breaks it into two parts, the section title and the screen title.

        tstr = Nothing
        ' Start values, kept when the screen set is rejected.
        GetScreenName = False

        Dim locscreenset As String = Trim(locRecSet.Tables("BASE").Rows(CurrentRow)("screensetname") & Nothing)
        ' Known screen sets get a section prefix. Of the others, names containing STEP get
        ' STEP-UP, WKSHTB names pass only for B1 to B20, names containing VBID get the Section B
        ' prefix, and any other name passes with no prefix.
        Select Case locscreenset
            Case "WKSHTA"
                screensubtitle = "SECTION A:  "
                GetScreenName = True
            Case "WKSHTC"
                screensubtitle = "SECTION C:  "
                GetScreenName = True
            Case "SCNSETD"
                screensubtitle = "SECTION D:  "
                GetScreenName = True
            Case "MRXSS000"
                screensubtitle = "SECTION RX:  "
                GetScreenName = True
            Case Else
                If InStr(locscreenset, "STEP") > 0 Then
                    screensubtitle = "STEP-UP:  "
                    GetScreenName = True
                Else

                    If InStr(locscreenset, "WKSHTB") > 0 Then
                        screensubtitle = "SECTION B:  "

                        ' The match is exact on WKSHTB1 to WKSHTB19 and then WKSHTB20, so any
                        ' other name containing WKSHTB returns False with no text.
                        For i = 1 To 19 Step 1
                            If locscreenset = "WKSHTB" & Trim(Str(i)) Then
                                GetScreenName = True
                                Exit For
                            End If
                        Next
                        If Not GetScreenName Then
                            If locscreenset = "WKSHTB20" Then
                                GetScreenName = True
                            End If
                        End If
                    Else
                        ' VBID screen sets use the Section B prefix because their screens belong
                        ' to Section B packages.
                        If locscreenset.Contains("VBID") Then
                            screensubtitle = "SECTION B:  "
                            GetScreenName = True
                        Else
                            GetScreenName = True
                        End If
                    End If
                End If
        End Select

        If GetScreenName Then
            screentitle = Trim(locRecSet.Tables("BASE").Rows(CurrentRow)("screentitle") & Nothing)


            screen_fieldtitle = Trim(locRecSet.Tables("BASE").Rows(CurrentRow)("screen_fieldtitle") & Nothing)
            ' Step-up headers use only the prefix and the screen's field title.
            If InStr(locscreenset, "STEP") > 0 Then
                tstr = screensubtitle & Trim(screen_fieldtitle)
            Else
                'Process VBID data screen titles
                If InStr(screentitle, "VBID") > 0 Or (locscreenset.Contains("VBID") AndAlso locRecSet.Tables("BASE").Rows(CurrentRow)("screenname") <> "rxvbid") Then
                    screen_fieldtitle = screentitle
                    If GroupNum <> 0 Then 'Create the package title if it is not there
                        screentitle = "Package #" & CStr(GroupNum)
                    End If
                    If tiernum <> 99 Then
                        screentitle += "/Tier #" & CStr(tiernum)
                    End If
                    'Clear all titles on package screens that can be covered by the prepop

                    If ";b19a;b19a2;b19b;".Contains(locRecSet.Tables("BASE").Rows(CurrentRow)("screenname")) Then
                        screentitle = Nothing
                    End If
                Else
                    'Process RX Etc.
                    If InStr(screen_fieldtitle, " Tier") > 0 And InStr(screen_fieldtitle, " Model") = 0 Or InStr(screen_fieldtitle, " Location Supply ") > 0 _
                      Or InStr(screen_fieldtitle, " Copayment and Coinsurance") > 0 Or InStr(screen_fieldtitle, " Daily Copayment Amount") > 0 _
                      Or InStr(screen_fieldtitle, "Medicare-Medicaid Copayment") > 0 Then
                        ' VB evaluates And before Or, so the test above is (" Tier" present and "
                        ' Model" absent) or any of the other phrases. A matching title becomes
                        ' "Tier #n - " followed by the text after the first "-" and one more
                        ' character; Non-Extended titles keep their whole text. Example: "Rx -
                        ' Tier Cost Sharing" with GroupNum 2 becomes "Tier #2 - Tier Cost
                        ' Sharing".
                        If InStr(screen_fieldtitle, "Non-Extended") = 0 Then
                            screen_fieldtitle = "Tier #" & Trim(Str(GroupNum)) & " - " & Mid(screen_fieldtitle, InStr(screen_fieldtitle, "-") + 2)
                        Else
                            screen_fieldtitle = "Tier #" & Trim(Str(GroupNum)) & " - " & screen_fieldtitle
                        End If

                        screentitle = screen_fieldtitle
                    Else
                        ' "- Groups -" is replaced by the group number, skipping the 10-character
                        ' marker and the space after it. Example: "Visits - Groups - Copay" with
                        ' GroupNum 3 becomes "Visits - Group #3 - Copay".
                        If (InStr(screen_fieldtitle, "- Groups -") > 0) Then
                            screen_fieldtitle = Mid(screen_fieldtitle, 1, InStr(screen_fieldtitle, "- Groups -") - 1) & "- Group #" & Trim(Str(GroupNum)) & " - " & Mid(screen_fieldtitle, InStr(screen_fieldtitle, "- Groups -") + 11)
                            screentitle = screen_fieldtitle
                        End If  'End of do group screens
                    End If

                End If
                ' A non-empty screentitle that differs from the field title is added after ": ";
                ' otherwise the header is the prefix and the field title alone.
                If Trim(screentitle) <> Nothing And Not (Trim(screen_fieldtitle) = Trim(screentitle)) Then
                    tstr = screensubtitle & Trim(screen_fieldtitle) & ": " & screentitle
                Else
                    tstr = screensubtitle & Trim(screen_fieldtitle)
                End If
            End If
            ' Only a shown screen takes an order number, so rejected screens leave no gap in
            ' OrderIDs.
            locrptorder += 1
        End If
        Exit Function

ErrHandler:
        ' With ShowErrors on, the function returns False with no text after the message; with it
        ' off, the failing statement is skipped.
        If ShowErrors Then
            MsgBox("An error has occurred in GetScreenName in PBPDataReport.  Please see your System Administrator." & vbCrLf _
                  & "Error: " & Err.Description & ", #" & Trim(Str(Err.Number)))
        Else
            Resume Next
        End If
        GetScreenName = False
        tstr = Nothing
    End Function
    ''' <summary>
    ''' Formats one data value by the edit type of its dictionary row and adds it to the report collection.
    ''' </summary>
    ''' <param name="dictionary">Current Dictionary Table including possible rows that have been duplicated due to multiple step up records</param>
    ''' <param name="fieldVal">Current Data value</param>
    ''' <param name="indent">Indent size</param>
    ''' <param name="loctitle">Title of the field</param>
    ''' <param name="CurrentCase">Current Case</param>
    ''' <param name="locrptorder">Order in which the record will show up in the report</param>
    ''' <param name="locgrporder">Screen group of the record</param>
    ''' <param name="prnheadrflg">Set when the record starts a new screen</param>
    ''' <param name="newHeadrStr">string used to assign the screen title</param>
    ''' <param name="RptCollection">Collection receiving the report rows</param>
    ''' <param name="CurrentRow">Row of the dictionary table</param>
    Private Sub GetPBPData(ByRef dictionary As DataSet, ByRef fieldVal As String, _
                                    ByRef indent As Integer,
                                    ByRef loctitle As String, ByRef CurrentCase As String,
                                    ByRef locrptorder As Integer, ByRef locgrporder As Integer, _
                                    ByRef prnheadrflg As Boolean, ByRef newHeadrStr As String, _
                                    ByRef RptCollection As Collection, ByVal CurrentRow As Integer)
        Dim locRptData As clsXMLDataRpt
        Dim j As Integer
        Dim min As Integer
        Dim result As String = Nothing
        Dim ucval As String = Nothing
        Dim rstemp As String
        Dim locmemval As String = Nothing
        Dim LocTitle1 As String = Nothing
        Dim locRptVal As String = Nothing
        Dim debugstr As String
        Dim initialpos As Integer
        Dim valueDataDictionary As String
        Dim lfile As String = Nothing
        Dim ltable As String = Nothing
        Dim lstr As String = Nothing
        Dim lcode As String = Nothing
        Dim rawFieldVal As String

        On Error GoTo ErrHandler


        Dim fieldValues As String
        Dim fieldname As String
        Dim fieldFormat As String
        Dim valuedata As String

        fieldValues = Nothing

        ' fielddata holds the ";"-separated labels (for type 39, the external list settings) and
        ' fieldvalue the matching codes. Both come from row CurrentRow, so callers must pass a row
        ' index of the same DataSet they pass as dictionary.
        valuedata = Trim(dictionary.Tables("BASE").Rows(CurrentRow)("fielddata") & Nothing)
        valueDataDictionary = Trim(dictionary.Tables("BASE").Rows(CurrentRow)("fieldvalue") & Nothing)
        fieldname = Trim(dictionary.Tables("BASE").Rows(CurrentRow)("fieldname") & Nothing)
        fieldFormat = Trim(dictionary.Tables("BASE").Rows(CurrentRow)("fieldformat") & Nothing)

        ' The edit type chooses the format. Each branch that produces non-empty text takes the
        ' next locrptorder as OrderID and key, uses locgrporder as ScreenID and consumes the
        ' pending header.
        Select Case dictionary.Tables("BASE").Rows(CurrentRow)("edittype")
            Case "1"
                LocTitle1 = Nothing
                locRptVal = Nothing

                ' Type 1 maps a code to its label. fieldValues lists every pair as CODE=label
                ' lines, and fieldVal, being ByRef, is replaced in the caller too when a code
                ' matches. Example: codes "1;2;", labels "Yes;No;" and value "2" give two pieces
                ' from the two semicolons, fieldValues lines "1=Yes" and "2=No", and the display
                ' "No". ReptRawData keeps "2".
                initialpos = CountFor(valuedata & Nothing, ";")
                rawFieldVal = fieldVal
                For j = 0 To initialpos - 1 Step 1
                    fieldValues = fieldValues & UCase(Trim(ParseChar(valueDataDictionary & Nothing, j, ";"))) & "=" & ParseChar(valuedata & Nothing, j, ";") & vbLf

                    ' Codes are compared upper-cased and trimmed, so " a" matches "A"; a value
                    ' that matches no code is shown as it is.
                    If UCase(Trim(ParseChar(valueDataDictionary & Nothing, j, ";"))) = UCase(Trim(fieldVal)) Then
                        fieldVal = ParseChar(valuedata & Nothing, j, ";")
                    End If
                Next

                ' Lengths are measured after Trim. Titles over 300 characters are cut with Mid,
                ' and values over 120 go through PrintJustify at 120.
                If Len(Trim(loctitle)) <= MAXTITLELEN And Len(Trim(fieldVal)) <= MAXRPTLEN Then
                    'TITLE AND value of EQUAL LENGTH TO MAXSIZE, SO LOAD AND EXIT
                    LocTitle1 = Trim(loctitle) & Nothing
                    locRptVal = Trim(fieldVal) & Nothing
                Else
                    If Len(Trim(loctitle)) > MAXTITLELEN And Len(Trim(fieldVal)) <= MAXRPTLEN Then
                        'TITLE TOO LONG, VALUE SHORT.  TRUNCATE TITLE AND EXIT
                        LocTitle1 = Mid(loctitle & Nothing, 1, MAXTITLELEN)
                        locRptVal = Trim(fieldVal) & Nothing
                    Else
                        If Len(Trim(loctitle)) <= MAXTITLELEN And Len(Trim(fieldVal)) > MAXRPTLEN Then
                            'TITLE SHORT, VALUE TOO LONG.  PRINTJUSTIFY VALUE AND LOAD FIRST LINE
                            LocTitle1 = Trim(loctitle) & Nothing
                            locRptVal = PrintJustify(fieldVal & Nothing, MAXRPTLEN)
                        Else
                            'TITLE TOO LONG, VALUE TOO LONG.  TRUNCATE TITLE AND PRINTJUSTIFY VALUE
                            ' LOAD FIRST LINE
                            LocTitle1 = Mid(loctitle & Nothing, 1, MAXTITLELEN)
                            locRptVal = PrintJustify(fieldVal & Nothing, MAXRPTLEN)
                        End If
                    End If
                End If
                ' A value that is empty after these steps adds no row and leaves the counters and
                ' the header flag unchanged.
                If Trim(locRptVal) & Nothing <> Nothing Then
                    locrptorder += 1

                    locRptData = New clsXMLDataRpt


                    locRptData.Hnumber = Mid(CurrentCase, 1, 5)
                    locRptData.PlanID = Mid(CurrentCase, 6, 3)
                    locRptData.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                    locRptData.ScreenID = locgrporder
                    locRptData.OrderID = locrptorder


                    If prnheadrflg Then
                        prnheadrflg = False
                        locRptData.ReptHeadr = newHeadrStr
                    Else
                        locRptData.ReptHeadr = Nothing
                    End If
                    locRptData.ReptTitle = LocTitle1
                    locRptData.ReptDisplayData = locRptVal

                    locRptData.ReptRawData = rawFieldVal

                    locRptData.FieldName = fieldname
                    locRptData.FieldValues = fieldValues

                    ' FieldData carries the label list, or the field format when the dictionary
                    ' has no labels.
                    If valuedata = Nothing And Not fieldFormat = Nothing Then
                        locRptData.FieldData = fieldFormat
                    Else
                        locRptData.FieldData = valuedata
                    End If

                    RptCollection.Add(locRptData, locRptData.OrderID & "", , )
                    locRptData = Nothing

                End If
            Case "2"
                min = 0
                locmemval = Nothing
                rawFieldVal = fieldVal
                LocTitle1 = Nothing
                locRptVal = Nothing
                If Len(Trim(loctitle)) > MAXTITLELEN Then
                    LocTitle1 = Mid(Trim(loctitle) & Nothing, 1, MAXTITLELEN)
                Else
                    LocTitle1 = Trim(loctitle) & Nothing
                End If
                ' Type 2 reads the value as a string of flags, one character per position j.
                ' Without the NOLSBF tag, a "1" at position j takes label j - 1, and a "1" at
                ' position 0 takes the last label, which is added after the loop. With NOLSBF,
                ' position j takes label j. Example: labels "A;B;C;" and value "101" give ": B"
                ' then ": C" without the tag, and ": A" then ": C" with it. Each label keeps its
                ' vbCrLf, because Trim removes only spaces.
                For j = 0 To Len(fieldVal) - 1 Step 1
                    ucval = Nothing
                    ' Here fieldValues lists label=CODE, the reverse of type 1, with one line per
                    ' character of the value.
                    fieldValues = fieldValues & ParseChar(valuedata & Nothing, j, ";") & "=" & UCase(Trim(ParseChar(valueDataDictionary & Nothing, j, ";"))) & vbLf
                    If Mid(fieldVal, j + 1, 1) = "1" Then 'Checkboxes
                        If InStr(dictionary.Tables("BASE").Rows(CurrentRow)("tag") & Nothing, "NOLSBF") > 0 Then
                            ucval = ucval & ParseChar(valuedata & Nothing, j, ";") & vbCrLf
                        Else
                            If j = 0 Then
                                'Check to see if there is a label for the last position selected
                                min = CountFor(valuedata & Nothing, ";")
                                ' min is the piece count, so min - 1 picks the last label.
                                locmemval = ParseChar(valuedata & Nothing, min - 1, ";") & vbCrLf
                                ucval = Nothing
                            Else
                                ucval = ucval & ParseChar(valuedata & Nothing, j - 1, ";") & vbCrLf 'When possible, load the previous position delimited value
                            End If
                        End If
                        ' A "1" at position 0 leaves ucval empty here; its label is added after
                        ' the loop, so it appears last.
                        If Not (ucval = Nothing) Then
                            If Len(Trim(ucval)) > MAXRPTLEN Then
                                locRptVal = locRptVal & PrintJustify(": " & Trim(ucval), MAXRPTLEN)
                            Else
                                locRptVal = locRptVal & ": " & Trim(ucval)
                            End If
                        End If
                    End If
                Next
                If InStr(dictionary.Tables("BASE").Rows(CurrentRow)("tag") & Nothing, "NOLSBF") > 0 Then
                Else
                    If Not (locmemval = Nothing) Then
                        ucval = locmemval
                        If Len(Trim(ucval)) > MAXRPTLEN Then
                            'Last select from multiple select list is greater than the report length
                            locRptVal = locRptVal & PrintJustify(": " & Trim(ucval), MAXRPTLEN)
                        Else
                            locRptVal = locRptVal & ": " & Trim(ucval)
                        End If
                    End If
                End If
                If Trim(locRptVal) & Nothing <> Nothing Then
                    locrptorder += 1
                    locRptData = New clsXMLDataRpt
                    locRptData.Hnumber = Mid(CurrentCase, 1, 5)
                    locRptData.PlanID = Mid(CurrentCase, 6, 3)
                    locRptData.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                    locRptData.ScreenID = locgrporder
                    locRptData.OrderID = locrptorder

                    If prnheadrflg Then
                        prnheadrflg = False
                        locRptData.ReptHeadr = newHeadrStr
                    Else
                        locRptData.ReptHeadr = Nothing
                    End If

                    locRptData.ReptTitle = LocTitle1
                    locRptData.ReptDisplayData = locRptVal
                    locRptData.ReptRawData = rawFieldVal

                    locRptData.FieldName = fieldname
                    locRptData.FieldValues = fieldValues

                    If valuedata = Nothing And Not fieldFormat = Nothing Then
                        locRptData.FieldData = fieldFormat
                    Else
                        locRptData.FieldData = valuedata
                    End If

                    RptCollection.Add(locRptData, locRptData.OrderID & "", , )
                    locRptData = Nothing
                End If
            ' Type 31 pairs each label with the value piece at the same index. With indent 0,
            ' LJust returns its single space unchanged, so each pair reads " : label=value".
            ' Example: labels "Min;Max;" and value "5;10;" give " : Min=5 : Max=10".
            Case "31" 'Special Case from above this one entry is for 1-N tables on the screen.
                initialpos = CountFor(valuedata & Nothing, ";")

                LocTitle1 = Nothing
                locRptVal = Nothing
                rawFieldVal = fieldVal

                If Len(Trim(loctitle)) > MAXTITLELEN Then
                    LocTitle1 = Mid(loctitle & Nothing, 1, MAXTITLELEN)
                Else
                    LocTitle1 = Trim(loctitle) & Nothing
                End If

                For j = 0 To initialpos - 1 Step 1
                    result = ParseChar(valuedata & Nothing, j, ";") & "=" & ParseChar(fieldVal & Nothing, j, ";")
                    If Len(Trim(result)) > MAXRPTLEN Then
                        locRptVal = locRptVal & PrintJustify(LJust(Space(1), indent) & ": " & Trim(result), MAXRPTLEN)
                    Else
                        locRptVal = locRptVal & LJust(Space(1), indent) & ": " & Trim(result)
                    End If
                Next
                If Trim(locRptVal) & Nothing <> Nothing Then
                    locrptorder += 1
                    locRptData = New clsXMLDataRpt
                    locRptData.Hnumber = Mid(CurrentCase, 1, 5)
                    locRptData.PlanID = Mid(CurrentCase, 6, 3)
                    locRptData.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                    locRptData.ScreenID = locgrporder
                    locRptData.OrderID = locrptorder

                    If prnheadrflg Then
                        prnheadrflg = False
                        locRptData.ReptHeadr = newHeadrStr
                    Else
                        locRptData.ReptHeadr = Nothing
                    End If

                    locRptData.ReptTitle = LocTitle1
                    locRptData.ReptDisplayData = locRptVal

                    locRptData.ReptRawData = rawFieldVal

                    locRptData.FieldName = fieldname
                    ' Types 31 and 39, notes, numbers and the default store the raw fieldvalue
                    ' text in FieldValues, while types 1 and 2 store the pair lists they built.
                    locRptData.FieldValues = valueDataDictionary

                    If valuedata = Nothing And Not fieldFormat = Nothing Then
                        locRptData.FieldData = fieldFormat
                    Else
                        locRptData.FieldData = valuedata
                    End If

                    RptCollection.Add(locRptData, locRptData.OrderID & "", , )
                    locRptData = Nothing
                End If
            Case "39" 'Special Case from above this one entry is for 1-N tables on the screen.
                ' Type 39 treats the value as a ";" list of codes and fielddata as an external
                ' file, table, display column and code column. Each code is looked up by the code
                ' column over PBPDataConn and replaced by the display column of the first match,
                ' or kept when nothing matches; each piece ends with vbCrLf.
                initialpos = CountFor(fieldVal & Nothing, ";")
                rawFieldVal = fieldVal

                If Len(Trim(loctitle)) > MAXTITLELEN Then
                    LocTitle1 = Mid(loctitle & Nothing, 1, MAXTITLELEN)
                Else
                    LocTitle1 = Trim(loctitle) & Nothing
                End If

                Dim Path As String

                ' Path is the parent of the startup folder, passed through QualifyPath.
                Path = QualifyPath(System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.StartupPath))
                ' If the external file is found in neither folder, InitializeExternalList returns
                ' False and the sub ends with no row.
                If Not (InitializeExternalList(valuedata, lfile, ltable, lstr, lcode, Path, System.Windows.Forms.Application.StartupPath)) Then
                    Exit Sub
                End If

                'If a screen has more than one external file, we need to add in code to set the correct file name
                'This is done by comparing with the next screen/fieldname against the current.
                'If the next is different, then we will need a boolean value of true and then a select against that file.

                Dim newRecSet As DataSet

                For j = 0 To initialpos - 1 Step 1
                    result = ParseChar(fieldVal & Nothing, j, ";")
                    ' The code is quote-doubled; the table and column names are used exactly as
                    ' the dictionary gives them.
                    newRecSet = OpenRecordset("SELECT * FROM " & ltable & " WHERE " & lcode & " = '" & Replace(result, "'", "''") & "'", PBPDataConn, Nothing)
                    If newRecSet.Tables("BASE").Rows.Count > 0 Then
                        ' Only the first matching row is used when several share the code.
                        result = newRecSet.Tables("BASE").Rows(0).Item(lstr)
                    End If
                    newRecSet.Dispose()
                    If Len(Trim(result)) > MAXRPTLEN Then
                        locRptVal = locRptVal & PrintJustify(LJust(Space(1), indent) & ": " & Trim(result), MAXRPTLEN) & vbCrLf
                    Else
                        locRptVal = locRptVal & LJust(Space(1), indent) & ": " & Trim(result) & vbCrLf
                    End If
                Next
                If Trim(locRptVal) & Nothing <> Nothing Then
                    locrptorder += 1

                    locRptData = New clsXMLDataRpt


                    locRptData.Hnumber = Mid(CurrentCase, 1, 5)
                    locRptData.PlanID = Mid(CurrentCase, 6, 3)
                    locRptData.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                    locRptData.ScreenID = locgrporder
                    locRptData.OrderID = locrptorder

                    If prnheadrflg Then
                        prnheadrflg = False
                        locRptData.ReptHeadr = newHeadrStr
                    Else
                        locRptData.ReptHeadr = Nothing
                    End If

                    locRptData.ReptTitle = LocTitle1
                    locRptData.ReptDisplayData = locRptVal
                    locRptData.ReptRawData = rawFieldVal

                    locRptData.FieldName = fieldname
                    locRptData.FieldValues = valueDataDictionary

                    If valuedata = Nothing And Not fieldFormat = Nothing Then
                        locRptData.FieldData = fieldFormat
                    Else
                        locRptData.FieldData = valuedata
                    End If

                    RptCollection.Add(locRptData, locRptData.OrderID & "", , )
                    locRptData = Nothing
                End If

            ' Notes are skipped when the title is EXPORT. Otherwise the value is justified at 65
            ' characters and the title follows the 300-character limit.
            Case "30", "32", "34", "35", "37" ' Notes of all types minus the memo boxes
                LocTitle1 = Nothing
                locRptVal = Nothing
                rawFieldVal = fieldVal
                If Trim(loctitle) <> "EXPORT" Then
                    debugstr = Trim(fieldVal & Nothing)
                    If Len(Trim(loctitle)) > MAXTITLELEN Then
                        LocTitle1 = Mid(loctitle & Nothing, 1, MAXTITLELEN)
                    Else
                        LocTitle1 = Trim(loctitle) & Nothing
                    End If
                    ' Unlike the other types, which justify only over-long values, this branch
                    ' passes every note through PrintJustify.
                    locRptVal = PrintJustify(Trim(debugstr) & Nothing, MAXNOTELEN)
                    If Trim(locRptVal) & Nothing <> Nothing Then
                        locrptorder += 1

                        locRptData = New clsXMLDataRpt


                        locRptData.Hnumber = Mid(CurrentCase, 1, 5)
                        locRptData.PlanID = Mid(CurrentCase, 6, 3)
                        locRptData.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                        locRptData.ScreenID = locgrporder
                        locRptData.OrderID = locrptorder


                        If prnheadrflg Then
                            prnheadrflg = False
                            locRptData.ReptHeadr = newHeadrStr
                        Else
                            locRptData.ReptHeadr = Nothing
                        End If

                        locRptData.ReptTitle = LocTitle1
                        locRptData.ReptDisplayData = locRptVal
                        locRptData.ReptRawData = rawFieldVal

                        locRptData.FieldName = fieldname
                        locRptData.FieldValues = valueDataDictionary

                        If valuedata = Nothing And Not fieldFormat = Nothing Then
                            ' Without a label list, FieldData is "Memo field " followed by the
                            ' format.
                            locRptData.FieldData = "Memo field " & fieldFormat
                        Else
                            locRptData.FieldData = valuedata
                        End If

                        RptCollection.Add(locRptData, locRptData.OrderID & "", , )
                        locRptData = Nothing
                    End If
                End If
            ' The title is a space, the title, and the first fielddata piece in parentheses,
            ' padded to 41 and followed by ": ". With indent 0, LJust returns its two spaces
            ' unchanged, so a short value is shown with two leading spaces. Example: title
            ' "Copay", first piece "X" and value "20" give " Copay(X)" padded to 41 plus ": ", and
            ' "  20".
            Case "16" ' numbers
                rawFieldVal = fieldVal
                rstemp = ParseChar(valuedata & Nothing, 0, ";")       ''  dictionary lookup, no stepup.
                LocTitle1 = LJust(Space(1) & loctitle & "(" & rstemp & ")", 41) & ": "
                If Not (Len(Trim(fieldVal)) > MAXRPTLEN) Then
                    locRptVal = LJust("  ", indent) & fieldVal
                Else
                    locRptVal = PrintJustify(fieldVal & Nothing, MAXRPTLEN)
                End If
                If Trim(locRptVal) & Nothing <> Nothing Then
                    locrptorder += 1

                    locRptData = New clsXMLDataRpt


                    locRptData.Hnumber = Mid(CurrentCase, 1, 5)
                    locRptData.PlanID = Mid(CurrentCase, 6, 3)
                    locRptData.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                    locRptData.ScreenID = locgrporder
                    locRptData.OrderID = locrptorder

                    If prnheadrflg Then
                        prnheadrflg = False
                        locRptData.ReptHeadr = newHeadrStr
                    Else
                        locRptData.ReptHeadr = Nothing
                    End If

                    locRptData.ReptTitle = LocTitle1
                    locRptData.ReptDisplayData = locRptVal
                    locRptData.ReptRawData = rawFieldVal

                    locRptData.FieldName = fieldname
                    locRptData.FieldValues = valueDataDictionary

                    If valuedata = Nothing And Not fieldFormat = Nothing Then
                        ' For numbers without labels, FieldData reads "Number, Format " and the
                        ' format.
                        locRptData.FieldData = "Number, Format " & fieldFormat
                    Else
                        locRptData.FieldData = valuedata
                    End If

                    RptCollection.Add(locRptData, locRptData.OrderID & "", , )
                    locRptData = Nothing
                End If

            Case "4", "21"
                'Memos and user notes
                Exit Sub
            ' Every other edit type uses the same length rules as type 1 but without code lookup.
            Case Else
                LocTitle1 = Nothing
                locRptVal = Nothing
                rawFieldVal = fieldVal

                If Len(Trim(loctitle)) <= MAXTITLELEN And Len(Trim(fieldVal)) <= MAXRPTLEN Then
                    'TITLE AND value of EQUAL LENGTH TO MAXSIZE, SO LOAD AND EXIT
                    LocTitle1 = Trim(loctitle) & Nothing
                    locRptVal = Trim(fieldVal)
                Else
                    If Len(Trim(loctitle)) > MAXTITLELEN And Len(Trim(fieldVal)) <= MAXRPTLEN Then
                        'TITLE TOO LONG, VALUE SHORT.  TRUNCATE TITLE AND EXIT
                        LocTitle1 = Mid(loctitle & Nothing, 1, MAXTITLELEN)
                        locRptVal = Trim(fieldVal)
                    Else
                        If Len(Trim(loctitle)) <= MAXTITLELEN And Len(Trim(fieldVal)) > MAXRPTLEN Then
                            'TITLE SHORT, VALUE TOO LONG.  PRINTJUSTIFY VALUE AND LOAD FIRST LINE
                            LocTitle1 = Trim(loctitle) & Nothing
                            locRptVal = PrintJustify(Trim(fieldVal) & Nothing, MAXRPTLEN)
                        Else
                            'TITLE TOO LONG, VALUE TOO LONG.  TRUNCATE TITLE AND PRINTJUSTIFY VALUE
                            ' LOAD FIRST LINE
                            LocTitle1 = Mid(loctitle & Nothing, 1, MAXTITLELEN)
                            locRptVal = PrintJustify(Trim(fieldVal) & Nothing, MAXRPTLEN)
                        End If
                    End If
                End If

                ' Edit type 18 on ACR_VALIDATE with the display value "3" is shown as "Yes";
                ' ReptRawData still holds "3".
                If dictionary.Tables("BASE").Rows(CurrentRow)("edittype") = "18" _
                    And Trim(dictionary.Tables("BASE").Rows(CurrentRow)("fieldname")) & Nothing = "ACR_VALIDATE" _
                    And locRptVal = "3" Then
                    locRptVal = "Yes"
                End If

                'Print all but notes and memos (edittype = varies , not 4, not 21)
                If Trim(locRptVal) & Nothing <> Nothing Then
                    locrptorder += 1


                    locRptData = New clsXMLDataRpt

                    locRptData.Hnumber = Mid(CurrentCase, 1, 5)
                    locRptData.PlanID = Mid(CurrentCase, 6, 3)
                    locRptData.SegmentID = Str(Val(Mid(CurrentCase, 9)))
                    locRptData.ScreenID = locgrporder
                    locRptData.OrderID = locrptorder


                    If prnheadrflg Then
                        prnheadrflg = False
                        locRptData.ReptHeadr = newHeadrStr
                    Else
                        locRptData.ReptHeadr = Nothing
                    End If

                    locRptData.ReptTitle = LocTitle1
                    locRptData.ReptDisplayData = locRptVal

                    locRptData.ReptRawData = rawFieldVal

                    locRptData.FieldName = fieldname
                    locRptData.FieldValues = valueDataDictionary


                    If valuedata = Nothing And Not fieldFormat = Nothing Then
                        ' Without a label list, FieldData describes the format by the first test
                        ' that matches: a "9" means Numeric, then an "A" means Alpha Numeric, then
                        ' MM/DD/YYYY means Date, and anything else is plain Format. Example:
                        ' "999.99" gives Numeric, and "MM/DD/YYYY" gives Date because it holds
                        ' neither 9 nor A.
                        Select Case InStr(fieldFormat, "9")
                            Case Is > 0
                                locRptData.FieldData = "Numeric, Format " & fieldFormat
                            Case Else
                                Select Case InStr(fieldFormat, "A")
                                    Case Is > 0
                                        locRptData.FieldData = "Alpha Numeric, Format " & fieldFormat
                                    Case Else
                                        Select Case InStr(fieldFormat, "MM/DD/YYYY")
                                            Case Is > 0
                                                locRptData.FieldData = "Date, Format " & fieldFormat
                                            Case Else
                                                locRptData.FieldData = "Format " & fieldFormat
                                        End Select
                                End Select
                        End Select
                    Else
                        locRptData.FieldData = valuedata
                    End If

                    RptCollection.Add(locRptData, locRptData.OrderID & "", , )
                    locRptData = Nothing

                End If
        End Select
        Exit Sub

' fieldVal is ByRef, so an error also clears the caller's value. With ShowErrors off, the failing
' statement is skipped and formatting continues.
ErrHandler:
        fieldVal = Nothing
        If ShowErrors Then
            MsgBox("Error in GetPBPData:  " & Err.Description)
        Else
            Resume Next
        End If
    End Sub

    ''' <summary>
    ''' Adds the Section D optional supplemental packages. For each pbpd_opt record of the case, in
    ''' identifier order, it prints the PBPD_OPT dictionary fields and hands the package's step-up
    ''' categories to ProcessStepUps. It then prints each out-of-network record of that package
    ''' under its own header and screen group. It exits with a message when the dictionary has no
    ''' rows, and silently when the case has no package record.
    ''' </summary>
    Private Sub ProcessOptSupBens(ByRef CurrentCase As String,
                                     ByRef locrptorder As Integer,
                                     ByRef locgrporder As Integer, _
                                     ByRef prnheadrflg As Boolean, ByRef newHeadrStr As String, _
                                    ByRef RptCollection As Collection)
        Dim rs As DataSet = Nothing
        Dim rso As DataSet = Nothing
        Dim rsc As DataSet = Nothing
        Dim rsd_opt As DataSet = Nothing
        Dim rsd_oon As DataSet = Nothing
        Dim sqlstr As String = Nothing
        Dim sqlOON As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim lastsubsectnote As String = Nothing
        Dim tempKey As String
        Dim locNewDelim As String = Nothing
        Dim stepupfld As String = Nothing
        Dim OONheading As String = Nothing
        Dim locsql_data As String = Nothing
        Dim locstepupval As String = Nothing
        Dim locvalstr As String
        Dim SectionHeadr As String = Nothing
        Dim locval As String = Nothing
        Dim valueDataDictionary As String = Nothing
        Dim locopt As Integer = 0
        Dim debugstr As String

        On Error GoTo ErrHandler
        ' The pending header is set with empty text; the first screen title met in the loop
        ' replaces it before any row is printed.
        prnheadrflg = True
        newHeadrStr = Nothing
        SectionHeadr = Nothing
        lastsubsectnote = Nothing
        locopt = 0

        'Set the main screen titles for the SECTION D table report group
        prnheadrflg = True
        newHeadrStr = Nothing
        SectionHeadr = Nothing
        lastsubsectnote = Nothing
        locopt = 0

        ' Dictionary rows of the PBPD_OPT table in display order. Unlike the main query, it has no
        ' screen-set exclusions and no group filter.
        sqlstr = "SELECT a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,a.fielddata,a.fieldformat,a.fieldvalue, " & _
                          "a.tag,b.screenname," & _
                          "c.screensetname,c.order,c.screenlevel,c.title as screentitle,d.screensetname,d.order " & _
                        "FROM master a, views b, screenlevel_xwalktest c, screensets d " & _
                "WHERE a.fieldname = b.fieldname " & _
                         "AND b.screenname = c.screenname " & _
                         "AND c.screensetname =d.screensetname " & _
                         "AND a.edittype <> 4 AND a.edittype <> 21 " & _
                         "AND a.pcfile = 'PBPD_OPT'" & _
                "ORDER BY d.order, c.order, c.screenlevel, b.order "


        'Out-of-network dictionary variables of the optional packages
        sqlOON = "SELECT a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,a.fielddata,a.fieldformat,a.fieldvalue,a.tag, " & _
                      "b.screenname," & _
                      "c.screensetname,c.order,c.screenlevel,c.title as screentitle,d.screensetname,d.order " & _
                    "FROM master a, views b, screenlevel_xwalktest c, screensets d " & _
            "WHERE a.fieldname = b.fieldname " & _
                     "AND b.screenname = c.screenname " & _
                     "AND c.screensetname =d.screensetname " & _
                     "AND a.edittype <> 4 AND a.edittype <> 21 " & _
                     "AND a.pcfile = 'PBPD_OON' " & _
                     "AND d.screensetname = 'OPTOON1' " & _
            "ORDER BY d.order, c.order, c.screenlevel, b.order "

        rsc = OpenRecordset(sqlstr, PBPDictConn, Nothing)

        On Error GoTo ErrHandler
        ' Without dictionary rows no package can be printed, so the sub stops here after a
        ' message.
        If rsc.Tables("BASE").Rows.Count = 0 Then
            MsgBox("Unable to produce Section D Optional Supplemental Benefits.  Please see your system Administrator.")
            rsc.Dispose()
            Exit Sub
        End If

        'SELECTS for section D Optional
        'WKSHTD1 data
        sqlstr = "SELECT * FROM pbpd_opt where qid = '" & Replace(CurrentCase, "'", "''") & "' ORDER BY PBP_D_OPT_IDENTIFIER "
        rsd_opt = OpenRecordset(sqlstr, PBPDataConn, Nothing)

        'Do for each optional supplemental benefit record in the user's table
        On Error GoTo ErrHandler
        ' A case with no optional package adds nothing and shows no message.
        If rsd_opt.Tables("BASE").Rows.Count = 0 Then
            rsd_opt.Dispose()
            Exit Sub
        End If

        ' The dictionary is replayed once per package record.
        For j = 0 To rsd_opt.Tables("BASE").Rows.Count - 1 Step 1
            For k = 0 To rsc.Tables("BASE").Rows.Count - 1 Step 1
                Dim row As DataRow = rsc.Tables("BASE").Rows(k)

                locNewDelim = Nothing
                If Not ExcludeVarFromReport(rsc, k) Then
                    ' A new screen title resets the pending header and is kept as SectionHeadr for
                    ' the package and out-of-network headers.
                    If Not (lastsubsectnote = row("screentitle") & Nothing) Then
                        lastsubsectnote = row("screentitle") & Nothing
                        prnheadrflg = True
                        newHeadrStr = Trim(row("screentitle") & Nothing)
                        SectionHeadr = Trim(row("screentitle") & Nothing)
                    End If
                    ' The identifier field starts a package with a new screen group and the header
                    ' "<title> Package # n". Str(Val(...)) turns an identifier such as "02" into "
                    ' 2".
                    If row("fieldname") & Nothing = "PBP_D_OPT_IDENTIFIER" Then
                        newHeadrStr = SectionHeadr & " Package #" & Str(Val(Trim(rsd_opt.Tables("base").Rows(j).Item("PBP_D_OPT_IDENTIFIER") & Nothing)))
                        OONheading = "Optional Supplemental Package #" & Str(Val(Trim(rsd_opt.Tables("base").Rows(j).Item("PBP_D_OPT_IDENTIFIER") & Nothing)))
                        locgrporder += 1
                        prnheadrflg = True
                    End If
                    'Skip memos and notes
                    If row("edittype") <> 5 And row("edittype") <> 4 And row("edittype") <> 21 Then
                        'Process all others
                        valueDataDictionary = Trim(rsd_opt.Tables("base").Rows(j).Item(row("fieldname") & Nothing) & Nothing)
                        ' Values are read from the package record by fieldname; empty values add
                        ' no row. locopt (0) is the indent.
                        If valueDataDictionary <> Nothing Then
                            tempKey = row("fieldtitle") & Nothing
                            GetPBPData(rsc, valueDataDictionary, locopt, tempKey, CurrentCase, locrptorder, locgrporder, prnheadrflg, newHeadrStr, RptCollection, k)

                        End If
                    Else
                    End If
                End If

                'Handle Step-Up Data
                If row("fieldname") & Nothing = "PBP_D_OPT_OTHER_BENEFITS" Then
                    ' Each code in STEPUP_position_array that appears as ";code;" in ";" plus the
                    ' OTHER_BENEFITS value adds the screen set name from GetStepUp_TableName,
                    ' quoted, to a list. Each code in the value must be followed by ";" to be
                    ' found. Example: matches on two codes build "'S1', 'S4', ", and the trailing
                    ' ", " is then removed, leaving an IN list for ProcessStepUps. Prevent-print
                    ' rows also reach this check.
                    locNewDelim = ";"

                    locvalstr = Nothing
                    For i = 0 To UBound(STEPUP_position_array) Step 1
                        'Step Through data
                        If InStr(1, ";" & rsd_opt.Tables("BASE").Rows(j).Item("PBP_D_OPT_OTHER_BENEFITS") & Nothing, ";" & STEPUP_position_array(i) & ";") > 0 Then

                            tempKey = STEPUP_position_array(i)
                            stepupfld = Nothing

                            locNewDelim = GetStepUp_TableName(tempKey, stepupfld)

                            locvalstr = locvalstr & "'" & locNewDelim & "', "

                        End If
                    Next
                    locNewDelim = Nothing
                    ' The length test keeps Mid from reading before the start of a list shorter
                    ' than three characters.
                    If Not (locvalstr = Nothing) And Len(locvalstr) > 2 Then
                        If Mid(locvalstr, Len(locvalstr) - 1, 2) = ", " Then
                            'remove delim, space
                            locNewDelim = Mid(locvalstr, 1, Len(locvalstr) - 2)
                            locvalstr = locNewDelim
                        End If
                    End If
                    If Not (locvalstr = Nothing) Then
                        ' Step-up tables are keyed by squishid, passed here as the case followed
                        ' by the trimmed package identifier. OONheading is passed ByRef as the
                        ' header text, so ProcessStepUps uses it as the prefix of its screen
                        ' titles and can change it.
                        locsql_data = CurrentCase & Trim(rsd_opt.Tables("BASE").Rows(j).Item("pbp_d_opt_identifier") & Nothing)

                        ProcessStepUps(locsql_data,
                                                    locrptorder, locgrporder, prnheadrflg, OONheading, locvalstr, RptCollection)

                    End If
                End If
            Next k
            'SELECTS for section D Optional out-of-network data
            sqlstr = "SELECT * FROM pbpd_oon where qid = '" & Replace(CurrentCase, "'", "''") & "' AND pbp_d_opt_oon_identifier = '" & Replace(Trim(rsd_opt.Tables("BASE").Rows(j).Item("pbp_d_opt_identifier") & Nothing), "'", "''") & "' " & _
                     "ORDER BY PBP_D_OPT_OON_TYPE_ID, PBP_D_OPT_OON_CAT_ID" 'Act as House numbers for D-2
            ' Out-of-network records of this package are ordered by type id and category id; their
            ' dictionary (screen set OPTOON1) is reopened for each package.
            rsd_oon = OpenRecordset(sqlstr, PBPDataConn, Nothing)

            rso = OpenRecordset(sqlOON, PBPDictConn, Nothing)

            'Loop through OON records for this optional benefit
            For i = 0 To rsd_oon.Tables("BASE").Rows.Count - 1 Step 1
                'Formulate the out-of network qualifier label
                If rsd_oon.Tables("BASE").Rows(i).Item("PBP_D_OPT_OON_TYPE_ID") & Nothing = "1" Then
                    ' Type id 1 is labelled OPTIONAL and takes its category labels from
                    ' PBP_D_OPT_SECB_CATS; other types are labelled STEP-UP and use
                    ' PBP_D_OPT_OTHER_BENEFITS.
                    locval = "OPTIONAL for "
                    rs = OpenRecordset("SELECT fielddata FROM master WHERE fieldname = 'PBP_D_OPT_SECB_CATS'", PBPDictConn, Nothing)
                Else
                    locval = "STEP-UP for "
                    rs = OpenRecordset("SELECT fielddata FROM master WHERE fieldname = 'PBP_D_OPT_OTHER_BENEFITS'", PBPDictConn, Nothing)
                End If

                'Make sure the supplemental category code is described.
                If rsd_oon.Tables("BASE").Rows(i).Item("PBP_D_OPT_OON_CAT_ID") & Nothing = "1" Then
                    ' Category id 1 takes the last label of that list, its index being the piece
                    ' count minus one; other category ids are shown as they are.
                    locval = locval & ParseChar(rs.Tables("BASE").Rows(0).Item("fielddata") & Nothing, CountFor(rs.Tables("BASE").Rows(0).Item("fielddata") & Nothing, ";") - 1, ";")
                Else
                    locval += rsd_oon.Tables("BASE").Rows(i).Item("PBP_D_OPT_OON_CAT_ID") & Nothing
                End If

                'Set the out of network data headers for criteria items
                rs.Dispose()
                ' Example: SectionHeadr "X", identifier "3" and label "STEP-UP for 7" give "X # 3
                ' OUT-OF-NETWORK STEP-UP for 7".
                newHeadrStr = SectionHeadr & " #" & Str(Val(Trim(rsd_oon.Tables("base").Rows(i).Item("PBP_D_OPT_OON_IDENTIFIER") & Nothing))) & " OUT-OF-NETWORK " & locval


                'Looping code for each OON page
                locgrporder += 1
                ' Each out-of-network record is its own screen group, with the header on its first
                ' printed row.
                prnheadrflg = True

                For k = 0 To rso.Tables("BASE").Rows.Count - 1 Step 1
                    Dim row As DataRow = rso.Tables("BASE").Rows(k)

                    ' The same prevent-print and edit-type rules as for the package fields apply
                    ' here.
                    If Not ExcludeVarFromReport(rso, k) Then
                        'Skip memos and notes
                        If row("edittype") <> 5 And row("edittype") <> 4 And row("edittype") <> 21 Then
                            'Process all others
                            valueDataDictionary = Trim(rsd_oon.Tables("base").Rows(i).Item(row("fieldname") & Nothing) & Nothing)
                            If valueDataDictionary <> Nothing Then

                                locstepupval = row("fieldtitle") & Nothing
                                GetPBPData(rso, valueDataDictionary, locopt, locstepupval, CurrentCase, locrptorder, locgrporder, prnheadrflg, newHeadrStr, RptCollection, k)

                            End If
                        Else
                        End If

                    End If
                Next k
            Next i
            ' Both are reopened for the next package.
            rso.Dispose()
            rsd_oon.Dispose()
        Next j
        rsc.Dispose()
        rsd_opt.Dispose()

        Exit Sub
' With ShowErrors off, the failing statement is skipped; with it on, the message is followed by
' disposal of the two main recordsets.
ErrHandler:
        If ShowErrors Then
            MsgBox("Error occurred in ProcessOptSupBens.  See your system administrator." & vbCrLf _
              & "Error: " & Err.Description & " (" & Trim(Str(Err.Number)) & ")" & vbCrLf & vbCrLf & " Debugstr = " & debugstr)
        Else
            Resume Next
        End If

        rsc.Dispose()
        rsd_opt.Dispose()
    End Sub


    ''' <summary>
    ''' Adds the plan system rows that open each plan: last entry date, data entry time when revtime
    ''' is not empty, and software version. The rows form one new screen group, and only the first
    ''' carries the "PLAN SYSTEM INFORMATION " header. Titles are padded to 20 characters and values
    ''' to 13 or 9; LJust does not cut longer values. For the first plan of a report the rows get
    ''' ScreenID 1 and OrderIDs starting at 1. Returns True when the end is reached.
    ''' </summary>
    Private Function GeneratePlanHeader(ByRef tempdyna As DataSet,
                                        ByRef locQID As String,
                                        ByRef locrptorder As Integer,
                                        ByRef locgrporder As Integer,
                                        ByRef RptCollection As Collection, ByVal CurrentRow As Integer) As Boolean

        Dim locRptData As clsXMLDataRpt

        On Error GoTo Hell
        GeneratePlanHeader = False

        ' The plan header is its own screen group; each row added raises locrptorder by one.
        locrptorder += 1
        locgrporder += 1

        locRptData = New clsXMLDataRpt

        locRptData.Hnumber = Mid(locQID, 1, 5)
        locRptData.PlanID = Mid(locQID, 6, 3)
        locRptData.SegmentID = Str(Val(Mid(locQID, 9)))
        locRptData.ScreenID = locgrporder
        locRptData.OrderID = locrptorder
        ' The header is written straight into the row, so the pending header fields are not
        ' touched.
        locRptData.ReptHeadr = "PLAN SYSTEM INFORMATION "

        locRptData.ReptTitle = LJust("Last entry Date:", 20)
        locRptData.ReptDisplayData = LJust(tempdyna.Tables("BASE").Rows(CurrentRow)("ABSTDATE") & Nothing, 13)

        locRptData.ReptRawData = LJust(tempdyna.Tables("BASE").Rows(CurrentRow)("ABSTDATE") & Nothing, 13)

        locRptData.FieldName = "ABSTDATE"
        locRptData.FieldValues = Nothing
        locRptData.FieldData = Nothing

        RptCollection.Add(locRptData, locRptData.OrderID & "", , )
        locRptData = Nothing

        ' The time row is skipped when revtime is empty or null, and the version row then takes
        ' the next number.
        If Not (tempdyna.Tables("BASE").Rows(CurrentRow)("revtime") & Nothing <> Nothing) Then
        Else
            locrptorder += 1
            locRptData = New clsXMLDataRpt


            locRptData.Hnumber = Mid(locQID, 1, 5)
            locRptData.PlanID = Mid(locQID, 6, 3)
            locRptData.SegmentID = Str(Val(Mid(locQID, 9)))
            locRptData.ScreenID = locgrporder
            locRptData.OrderID = locrptorder
            locRptData.ReptHeadr = Nothing

            locRptData.ReptTitle = LJust("Data entry Time:", 20)
            locRptData.ReptDisplayData = LJust(tempdyna.Tables("BASE").Rows(CurrentRow)("revtime") & Nothing, 13)

            locRptData.ReptRawData = LJust(tempdyna.Tables("BASE").Rows(CurrentRow)("revtime") & Nothing, 13)

            locRptData.FieldName = "revtime"
            locRptData.FieldValues = Nothing
            locRptData.FieldData = Nothing

            RptCollection.Add(locRptData, locRptData.OrderID & "", , )
            locRptData = Nothing
        End If

        ' The version row is added whatever the other fields hold.
        locrptorder += 1
        locRptData = New clsXMLDataRpt


        locRptData.Hnumber = Mid(locQID, 1, 5)
        locRptData.PlanID = Mid(locQID, 6, 3)
        locRptData.SegmentID = Str(Val(Mid(locQID, 9)))
        locRptData.ScreenID = locgrporder
        locRptData.OrderID = locrptorder
        locRptData.ReptHeadr = Nothing

        locRptData.ReptTitle = LJust("Software Version:", 20)
        locRptData.ReptDisplayData = LJust(tempdyna.Tables("BASE").Rows(CurrentRow)("pbpver") & Nothing, 9)

        locRptData.ReptRawData = LJust(tempdyna.Tables("BASE").Rows(CurrentRow)("pbpver") & Nothing, 9)

        locRptData.FieldName = "pbpver"
        locRptData.FieldValues = Nothing
        locRptData.FieldData = Nothing

        RptCollection.Add(locRptData, locRptData.OrderID & "", , )
        locRptData = Nothing

        ' Reached after all rows are added, or after errors skipped with ShowErrors off.
        GeneratePlanHeader = True

        Exit Function
Hell:
        If ShowErrors Then
            MsgBox("An error has occurred in GeneratePlanHeader.  Please see your System Administrator." & vbCrLf _
              & "Error:" & Err.Description & " (" & Trim(Str(Err.Number)) & ")")
        Else
            Resume Next
        End If
        GeneratePlanHeader = False
        Exit Function
    End Function

    ''' <summary>
    ''' Prints the step-up screens named in locStepUpCats for one optional package. It walks the
    ''' dictionary rows of STEP screen sets in that list in display order. For each field, the table
    ''' is chosen from the first eight characters of its name and read for squishid loccurrentcase,
    ''' and the value is formatted by GetPBPData. Headers are the incoming header text followed by
    ''' the screen title.
    ''' </summary>
    Private Sub ProcessStepUps(ByRef loccurrentcase As String,
                               ByRef locrptorder As Integer,
                               ByRef locgrporder As Integer, _
                               ByRef prnheadrflg As Boolean, ByRef newHeadrStr As String, _
                               ByRef locStepUpCats As String, _
                                ByRef RptCollection As Collection)

        Dim screentitle As String = Nothing
        Dim i As Integer
        Dim rsstepupflddata As DataSet = Nothing
        Dim ValueStepUp As String
        Dim stepupinfo_rs As DataSet = Nothing
        Dim attribstr As String = Nothing
        Dim stepupScreen As String

        On Error GoTo ErrHandler

        Dim memvalstring As String
        ' The incoming header is kept because newHeadrStr is overwritten below while the same
        ' prefix is needed for each later screen.
        Dim locScreenTitle As String = newHeadrStr
        Dim tempKey As Integer
        Dim NoStepUpVars As Boolean
        Dim listTitle As String

        memvalstring = Nothing
        ValueStepUp = Nothing

        ' In this sub NoStepUpVars holds GetScreenName's result for the current screen and gates
        ' field output; it starts True.
        NoStepUpVars = True

        'screenname, screentitle of the step-up screens
        Dim datasql_stepup As String = "select a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,a.fielddata," _
                                             & "a.fieldformat,a.fieldvalue,a.tag, b.screenname," _
                                             & "c.screensetname,c.order,c.screenlevel,c.title as screentitle,c.fieldtitle as screen_fieldtitle,d.screensetname,d.order " _
                                             & "from master a, views b, screenlevel_xwalktest c, screensets d " _
                                             & "where a.fieldname = b.fieldname " _
                                             & "and b.screenname = c.screenname " _
                                             & "and c.screensetname = d.screensetname " _
                                             & "and c.screensetname LIKE 'STEP%' " _
                                             & "and a.edittype <> 4 and a.edittype <> 21 " _
                                             & "and c.SCREENSETNAME IN (" & locStepUpCats & ") " _
                                             & "order by d.order,c.order,b.order"
        ' Both sentinels match no real name, so the first row opens a screen and the first table
        ' is queried.
        stepupinfo_rs = OpenRecordset(datasql_stepup, PBPDictConn, Nothing)
        stepupScreen = "xyaac"
        memvalstring = "xyaac"
        For i = 0 To stepupinfo_rs.Tables("BASE").Rows.Count - 1
            Dim row As DataRow = stepupinfo_rs.Tables("BASE").Rows(i)

            ' Prevent-print rows are not printed, but the four listed notes fields set a header
            ' for their screen. InStr looks for ";NAME;" with the field name upper-cased, so a
            ' field pbp_b17b_notes matches ";PBP_B17B_NOTES;". This header joins prefix and title
            ' without a space.
            If ExcludeVarFromReport(stepupinfo_rs, i) Then
                listTitle = ";PBP_B7B_NOTES;"
                listTitle += ";PBP_B17B_NOTES;"
                listTitle += ";PBP_B18A_NOTES;"
                listTitle += ";MRX_B_NOTES;"

                If InStr(listTitle, ";" & UCase(Trim(row("fieldname") & ";"))) > 0 Then
                    NoStepUpVars = GetScreenName(screentitle, stepupinfo_rs, locrptorder, i, 0)
                    If NoStepUpVars Then
                        prnheadrflg = True
                        newHeadrStr = locScreenTitle & UCase(screentitle)
                    End If
                End If

            Else

                ' A screen change builds the header and raises locgrporder, even when
                ' GetScreenName returns False.
                If stepupScreen <> (row("screenname") & Nothing) Then
                    screentitle = Nothing
                    NoStepUpVars = GetScreenName(screentitle, stepupinfo_rs, locrptorder, i, 0)
                    If NoStepUpVars Then
                        prnheadrflg = True
                        newHeadrStr = locScreenTitle & Space(1) & UCase(screentitle)
                    End If
                    locgrporder += 1
                End If
                ' Only fields of a shown screen are read.
                If NoStepUpVars Then
                    tempKey = 0
                    ValueStepUp = Nothing

                    ' The first eight characters of the field name choose the step table. An
                    ' unmatched prefix keeps the table of the previous field.
                    Select Case Mid((row("fieldname") & Nothing), 1, 8)

                        Case "PBP_B7B_"
                            attribstr = "STEP7B"
                        Case "PBP_B7F_"
                            attribstr = "STEP7F"
                        Case "PBP_B10B"
                            attribstr = "STEP10B"
                        Case "PBP_B16A"
                            attribstr = "STEP16A"
                        Case "PBP_B16B"
                            attribstr = "STEP16B"
                        Case "PBP_B17A"
                            attribstr = "STEP17A"
                        Case "PBP_B17B"
                            attribstr = "STEP17B"
                        Case "PBP_B18A"
                            attribstr = "STEP18A"
                        Case "PBP_B18B"
                            attribstr = "STEP18B"
                        Case Else
                    End Select

                    If row("edittype") <> 5 And row("edittype") <> 4 And row("edittype") <> 21 Then
                        ' memvalstring caches the open table name, so a table is queried once per
                        ' run of fields from it, and the previous table is released first.
                        If Not (memvalstring = Trim(attribstr)) Then
                            If rsstepupflddata Is Nothing Then
                            Else
                                rsstepupflddata.Dispose()
                                Err.Clear()
                            End If
                            rsstepupflddata = OpenRecordset("SELECT * FROM " & Trim(attribstr) & " WHERE squishid = '" & Replace(loccurrentcase, "'", "''") & "'", PBPDataConn, Nothing)
                            memvalstring = Trim(attribstr)
                        End If
                        tempKey = 0
                        ' Only the first row of the step table for that squishid is read.
                        ValueStepUp = Trim(rsstepupflddata.Tables("BASE").Rows(0).Item(row("fieldname") & Nothing) & Nothing)

                        If ValueStepUp = Nothing Then
                            'do Nothing
                        Else
                            ' The module field CurrentCase, not loccurrentcase, goes to
                            ' GetPBPData, so the rows carry the plan QID split into Hnumber,
                            ' PlanID and SegmentID.
                            GetPBPData(stepupinfo_rs, ValueStepUp, tempKey, row("fieldtitle"), CurrentCase, locrptorder, locgrporder, prnheadrflg, newHeadrStr, RptCollection, i)
                        End If
                    Else
                        'skip the rest
                        If row("edittype") = 4 Or row("edittype") = 21 Then

                        End If
                    End If
                End If

                ' Remembered only for printed rows, so prevent-print rows do not count as a screen
                ' change.
                stepupScreen = row("screenname") & Nothing
            End If
        Next i

        stepupinfo_rs.Dispose()

        Exit Sub

' With ShowErrors off, the failing statement is skipped; with it on, the sub ends after the
' message without disposing stepupinfo_rs.
ErrHandler:
        If ShowErrors Then
            MsgBox("An error has occurred in ProcessStepUps:  " & Err.Description & " (" & Trim(Str(Err.Number)) & ")")
        Else
            Resume Next

        End If
    End Sub

    ''' <summary>
    ''' Pads a string with spaces to fill up the justify length
    ''' </summary>
    ''' <param name="value">String to be justified</param>
    ''' <param name="length">Justify length</param>
    ''' <returns>String</returns>
    Private Function LJust(value As String, length As Integer) As String
        On Error GoTo ErrHandler
        ' Longer values come back unchanged, not cut. Example: LJust("Last entry Date:", 20) adds
        ' four spaces to the 16 characters, and LJust("  ", 0) returns the two spaces. On an
        ' error, execution reaches the label and the function returns Nothing.
        If length - Len(value) < 0 Then
            Return value
        End If
        Return value & Space(length - Len(value))
ErrHandler:
    End Function
    ''' <summary>
    ''' Sets the variables necessary to access external tables files and checks that the external file exists.
    ''' </summary>
    ''' <param name="loceditdata">file;table;display field;code field</param>
    ''' <param name="lfile">external file name</param>
    ''' <param name="ltable">external table name</param>
    ''' <param name="lstr">field used to display the value</param>
    ''' <param name="lcode">field holding the code used as where clause</param>
    ''' <param name="locdir">location of the external file</param>
    ''' <param name="locapppath">application folder, used when the file is not found in locdir</param>
    Private Function InitializeExternalList(ByRef loceditdata As String, ByRef lfile As String, ByRef ltable As String, ByRef lstr As String, ByRef lcode As String, ByRef locdir As String, ByRef locapppath As String) As Boolean
        On Error GoTo Hell

        lfile = ParseChar(loceditdata & Nothing, 0, ";")
        ltable = ParseChar(loceditdata & Nothing, 1, ";")
        lstr = ParseChar(loceditdata & Nothing, 2, ";")
        lcode = ParseChar(loceditdata & Nothing, 3, ";")

        ' The file is looked for as locdir plus the name, then as locapppath plus the name; when
        ' it is found only there, locdir is changed for the caller. If neither exists, a message
        ' is shown for each missing path and the function returns False, its default; an error
        ' also returns False.
        If My.Computer.FileSystem.FileExists(locdir & lfile) Then
        Else
            If My.Computer.FileSystem.FileExists(locapppath & lfile) Then
                locdir = locapppath & Nothing
            Else
                If My.Computer.FileSystem.FileExists(locdir & lfile) = False Then MsgBox("Option (External) file " & locdir & lfile & " does not exist.")
                If My.Computer.FileSystem.FileExists(locapppath & lfile) = False Then MsgBox("Option (External) file " & locapppath & lfile & " does not exist.")
                Exit Function
            End If
        End If

        Return True
Hell:
    End Function

    ''' <summary>
    ''' Writes the report rows to the XML data report file and replaces the collection with the saved-file message.
    ''' </summary>
    ''' <param name="inRptcollection">object containing the current report data array</param>
    Private Sub GenerateXMLFile(ByRef inRptcollection As Collection)
        Dim filename As String
        Dim sw As StreamWriter
        Dim fs As FileStream
        Dim i As Integer
        Dim outPutstring As String
        Dim max As Integer
        On Error GoTo Hell
        Dim prevScreenID As Integer = -1
        Dim screenTitle As String = Nothing
        Dim thisScreenID As Integer = -1
        Dim thisScreenTitle As String = Nothing
        Dim rptValue As String = Nothing

        ' The folder is the ReportPath setting, or the startup folder when that setting is blank.
        If Trim(My.Settings.ReportPath & "") = Nothing Then
            filename = Application.StartupPath
        Else
            filename = QualifyPath(My.Settings.ReportPath)
        End If

        ' An empty path falls back to the current folder.
        If Len(filename) = 0 Then
            filename = ".\"
        End If


        ' A trailing backslash is added when the last character is not one, so the file name can
        ' be appended.
        If Mid(filename, Len(filename)) <> "\" Then
            filename += "\"
        End If

        ' The name joins characters 1 to 5, 6 to 8 and 9 to 11 of the module's CurrentCase, the
        ' last plan row processed. Example: "ABCDE123045" gives PBPXMLData_ABCDE123045.xml.
        ' FileMode.Create overwrites an existing file of that name.
        filename = filename & "PBPXMLData_" & Mid(CurrentCase, 1, 5) & Mid(CurrentCase, 6, 3) & Mid(CurrentCase, 9, 3) & ".xml"

        ' A collection of Nothing writes no file and is returned as it is.
        If Not (IsNothing(inRptcollection)) Then
            max = inRptcollection.Count
            fs = New FileStream(filename, FileMode.Create)
            sw = New StreamWriter(fs)


            ' An empty collection still creates the file, left with no content at all.
            If max > 0 Then
                outPutstring = "<?xml version=""1.0""?>"
                sw.WriteLine(outPutstring)
                outPutstring = "<!DOCTYPE PBPReportData SYSTEM ""PBPXMLDataReport.dtd"">"
                sw.WriteLine(outPutstring)
                outPutstring = vbTab & "<PBPReportData>"
                sw.WriteLine(outPutstring)
                ' Collection indexes start at 1. Members are read late bound because the
                ' collection holds Object.
                For i = 1 To max
                    outPutstring = vbTab & "<PBPReptRow>"
                    sw.WriteLine(outPutstring)

                    ' ReptHeadr is written on every row of a screen. screenTitle changes only when
                    ' ScreenID differs from the previous row, so rows without their own header
                    ' inherit the title of their screen's first row. Example: ScreenIDs 2, 2, 3
                    ' with headers "A", none, none give "A", "A" and an empty title.
                    If Not IsNothing(inRptcollection(i).reptHeadr) Then
                        thisScreenID = inRptcollection(i).ScreenID.ToString
                        thisScreenTitle = inRptcollection(i).reptHeadr.ToString
                    Else
                        thisScreenID = inRptcollection(i).ScreenID.ToString
                        thisScreenTitle = Nothing
                    End If
                    If prevScreenID = thisScreenID Then
                        'do nothing
                    Else
                        screenTitle = thisScreenTitle
                        prevScreenID = thisScreenID
                    End If
                    rptValue = ReplaceXMLCharacters(screenTitle)

                    outPutstring = vbTab & vbTab & "<ReptHeadrID>" & CStr(prevScreenID) & "</ReptHeadrID>" & vbLf
                    outPutstring = outPutstring & vbTab & vbTab & "<ReptHeadr>" & rptValue & "</ReptHeadr>" & vbLf

                    ' A missing field name is written as "/"; other missing members give empty
                    ' elements.
                    If IsNothing(inRptcollection(i).FieldName) Then
                        outPutstring += vbTab & vbTab & "<FieldName>/</FieldName>" & vbLf
                    Else
                        outPutstring = outPutstring & vbTab & vbTab & "<FieldName>" & inRptcollection(i).FieldName.ToString & "</FieldName>" & vbLf
                    End If

                    If IsNothing(inRptcollection(i).FieldValues) Then
                        outPutstring += vbTab & vbTab & "<FieldValues></FieldValues>" & vbLf
                    Else
                        rptValue = ReplaceXMLCharacters(inRptcollection(i).FieldValues.ToString)
                        outPutstring = outPutstring & vbTab & vbTab & "<FieldValues>" & rptValue & "</FieldValues>" & vbLf
                    End If

                    If IsNothing(inRptcollection(i).FieldData) Then
                        outPutstring += vbTab & vbTab & "<FieldData></FieldData>" & vbLf
                    Else
                        rptValue = ReplaceXMLCharacters(inRptcollection(i).FieldData.ToString)
                        outPutstring = outPutstring & vbTab & vbTab & "<FieldData>" & rptValue & "</FieldData>" & vbLf
                    End If

                    If IsNothing(inRptcollection(i).ReptTitle) Then
                        outPutstring += vbTab & vbTab & "<ReptTitle></ReptTitle>" & vbLf
                    Else
                        rptValue = ReplaceXMLCharacters(inRptcollection(i).ReptTitle.ToString)
                        outPutstring = outPutstring & vbTab & vbTab & "<ReptTitle>" & rptValue & "</ReptTitle>" & vbLf
                    End If

                    If IsNothing(inRptcollection(i).ReptdisplayData) Then
                        outPutstring += vbTab & vbTab & "<ReptDisplayData></ReptDisplayData>" & vbLf
                    Else
                        rptValue = ReplaceXMLCharacters(inRptcollection(i).ReptDisplayData.ToString)
                        outPutstring = outPutstring & vbTab & vbTab & "<ReptDisplayData>" & rptValue & "</ReptDisplayData>" & vbLf
                    End If

                    ' This element has no vbLf because WriteLine ends the line.
                    If IsNothing(inRptcollection(i).ReptRawData) Then
                        outPutstring += vbTab & vbTab & "<ReptRawData></ReptRawData>"
                    Else
                        rptValue = ReplaceXMLCharacters(inRptcollection(i).ReptRawData.ToString)
                        outPutstring = outPutstring & vbTab & vbTab & "<ReptRawData>" & rptValue & "</ReptRawData>"
                    End If
                    sw.WriteLine(outPutstring)

                    outPutstring = vbTab & "</PBPReptRow>"
                    sw.WriteLine(outPutstring)
                Next i
                outPutstring = "</PBPReportData>"
                sw.WriteLine(outPutstring)
            End If
            sw.Close()
            fs.Close()

            ' On success the report rows are dropped, and the collection holds two strings, the
            ' message and the full path, which GenerateXMLDataReport returns.
            inRptcollection = Nothing
            inRptcollection = New Collection
            inRptcollection.Add("The XML PBP Data Report for " & CurrentCase & " has been saved to ", Nothing, Nothing, Nothing)
            inRptcollection.Add(filename, Nothing, Nothing, Nothing)
            sw = Nothing
            fs = Nothing
        End If

        Exit Sub
Hell:
        ' An error shows a message, closes the streams that were opened, and leaves the report
        ' rows in the collection.
        MsgBox("An error has occurred while writing the XML PBP Data Report File.  Error = " & Err.Description & " (" & Err.Number & ")")
        If Not sw Is Nothing Then sw.Close()
        If Not fs Is Nothing Then fs.Close()
        sw = Nothing
        fs = Nothing
        Exit Sub
    End Sub

    ''' <summary>
    ''' Escapes the five XML special characters for element text. Each test looks at the original
    ''' value, while each replacement runs on the copy. Example: A&lt;B &amp; "C" becomes A&amp;lt;B
    ''' &amp;amp; &amp;quot;C&amp;quot;. On an error the input is returned unchanged.
    ''' </summary>
    Private Function ReplaceXMLCharacters(ByRef locValue As String) As String
        Dim locrptvalue As String = Nothing
        Dim locrptvalue2 As String = Nothing

        locrptvalue = locValue
        'Do nothing when no value
        On Error GoTo Hell
        ' A Nothing or empty value is returned as it is, so callers get no text for it.
        If IsNothing(locrptvalue) Or locrptvalue = Nothing Then
            Return locrptvalue
        End If

        locrptvalue2 = locrptvalue
        'Test to see if record needs processing.  Otherwise, just return a reference to the original record
        If InStr(locrptvalue, "&") > 0 Then
            ' The ampersand has to be replaced first; escaping it after the others would turn
            ' "&lt;" into "&amp;lt;".
            locrptvalue2 = Replace(locrptvalue2, "&", "&amp;")
        End If
        ' Values without any of these characters are returned as an unchanged copy.
        If InStr(locrptvalue, "'") > 0 Then
            locrptvalue2 = Replace(locrptvalue2, "'", "&apos;")
        End If
        If InStr(locrptvalue, "<") > 0 Then
            locrptvalue2 = Replace(locrptvalue2, "<", "&lt;")
        End If
        If InStr(locrptvalue, ">") > 0 Then
            locrptvalue2 = Replace(locrptvalue2, ">", "&gt;")
        End If
        If InStr(locrptvalue, """") > 0 Then
            locrptvalue2 = Replace(locrptvalue2, """", "&quot;")
        End If
        'finally return the value
        Return locrptvalue2

Hell:
        Return locValue

    End Function
End Module
