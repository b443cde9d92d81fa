' Writes the Section D optional supplemental benefit packages of one case into the report
' collection. A dictionary query lists the PBPD_OPT fields in screen order. For each package row
' of the case, every field that ExcludeVarFromReport keeps and that holds a value goes to
' GetPBPData under a header built from the screen title and the package number. Step-up benefits
' chosen in a package are gathered into a quoted list of table names for ProcessStepUps, and the
' package's out-of-network rows are then reported the same way against the OPTOON1 dictionary
' fields. The ByRef order counters, header flag and header text carry state between these calls
' and back to the caller.
Imports System.IO.StringReader
Imports System.Data.OleDb
Partial Module basPBPDataReport

    ''' <summary>
    ''' CurrentCase is matched against the qid column of pbpd_opt and pbpd_oon. locrptorder,
    ''' locgrporder, prnheadrflg and newHeadrStr are ByRef and are also passed on to GetPBPData and
    ''' ProcessStepUps, so whatever those calls leave in them is seen by the next field and by the
    ''' caller.
    ''' </summary>
    Private Sub ProcessOptSupBens(ByRef CurrentCase As String, _
                                  ByRef SectsSelected As Collection, ByRef locrptorder As Integer, ByRef locgrporder As Integer, _
                                  ByRef locselectbsubcats() As Boolean, ByRef prnheadrflg As Boolean, ByRef newHeadrStr As String, _
                                  ByRef RptCollection As Collection)
        Dim local_Nrs As DataSet = Nothing
        Dim local_Ners As DataSet = Nothing
        Dim local_Ors As DataSet = Nothing
        Dim local_Ods As DataSet = Nothing
        Dim local_Nds As DataSet = Nothing
        Dim i, j, k As Integer

        Dim sqlcmd, oneline, datatypestr, prevnewHeadrStr, inputvar, answervar, fieldname As String
        Dim tabname(1), reporttag As String

        ' Passed unchanged to every ExcludeVarFromReport call; nothing in this routine sets its
        ' twenty entries.
        Dim tclookuptbls(19) As Boolean
        Dim rowcnt, pagecnt, colcnt, linecolcount As Integer

        Dim linecount As Integer
        Dim curlinecnt As Integer
        Dim count As Integer

        Dim bsf As Object
        Dim edittype As Object
        Dim prevbsf As String = Nothing
        Dim prevprog_bsf As String = Nothing
        Dim tmpgroupunderline As String
        Dim tempno As String
        Dim validrec, prntsectlabel As Boolean
        Dim CurrentSect_Header As String = Nothing
        Dim prntlkupans As String = Nothing
        Dim catTitles As String
        Dim LookupText As String = Nothing
        Dim tmpLookupAns As String
        Dim objMsgLbl As Object = Nothing
        Dim strCatIDs As String
        Dim sMsg As String
        Dim OnOn_Type As String
        Dim OnOn_Cat As String
        Dim Data_Table As String = Nothing
        Dim OptCatFieldtitle As String = Nothing
        Dim strCatType As String
        Dim iscatalog, ispcatalog As Boolean
        Dim OonOptHeader As String = Nothing
        Dim Screen_Fieldtitle As String
        Dim cat_timestamp As String = Nothing
        Dim strCategories As String = Nothing
        Dim PBP_VARS_array() As String
        Dim strstepUps As String

        Dim datacatstring As String
        Dim findprognum As Integer
        Dim LookupName As String
        Dim fielduniq, tempstr As String
        Dim findSBsubcatinstr As Integer
        Dim comma_pos As Integer
        Dim comma_pos2 As Integer
        Dim tmpstepnum As Integer
        Dim tmpstepUpID As String
        Dim totstepUps As Integer
        Dim tmpSBCategories As String
        Dim locsearchstepname As String
        Dim locStepUpCat As String
        Dim stepUpTableName As String
        Dim PBP_D_OPT_OTHER_BENEFITS, doc_pbp_id As String
        Dim strcattype_Optional, tmpstryr As String
        Dim Screen_SectionD_Header As String = Nothing
        Dim OnOn_CatType As String = Nothing
        Dim strNStepUpList As String
        Dim tmpDebugStr As String
        Dim Msg As String

        Dim errCode As Integer

        ' With ShowErrors off the handler resumes at the statement after the failing one. With it
        ' on, the message is shown and the routine ends.
        On Error GoTo ErrorHandler

        prevnewHeadrStr = Nothing

        tabname(0) = "SECTD"
        tabname(1) = "SECTDOPT"

        ' Starting with the flag set makes the first line written by GetPBPData carry a header.
        prnheadrflg = True
        newHeadrStr = Nothing
        Screen_SectionD_Header = Nothing
        CurrentSect_Header = Nothing
        count = 0

        prnheadrflg = True
        newHeadrStr = Nothing
        Screen_SectionD_Header = Nothing
        CurrentSect_Header = Nothing
        count = 0
        '************************************************* Write lines for this sect ****************************************************
        findprognum = 1

        Dim sql_sec_D_opt, sql_sec_D_oon_opt As String
        ' The sort on screenset order, screen order, screen level and view order fixes the order
        ' in which fields reach the report. Edit types 4 and 21 are already dropped here.
        sql_sec_D_opt = "SELECT a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,b.view_fieldtitle,a.fielddata,a.fieldvalue, " & _
        "a.tag,b.fieldname as view_fieldname,b.screenname as view_screenname,c.screensetname,c.order,c.screenlevel,c.screenname," & _
        "c.title as screentitle,c.tag as screenleveltag,c.fieldtitle as screen_fieldtitle,d.screensetname as screenset_screensetname," & _
        "d.order " & _
        "FROM master a, views b, screenlevel_xwalktest c, screensets d " & _
        "WHERE a.fieldname = b.fieldname AND b.screenname = c.screenname AND c.screensetname =d.screensetname AND " & _
        "a.edittype <> 4 AND a.edittype <> 21 AND a.pcfile = 'PBPD_OPT'" & _
        "ORDER BY d.order, c.order, c.screenlevel, b.order "

        'Dictionary fields for the out-of-network entries of an optional package
        sql_sec_D_oon_opt = "SELECT a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,b.view_fieldtitle,a.fielddata,a.fieldvalue,a.tag, " & _
        "b.fieldname as view_fieldname,b.screenname as view_screenname,c.screensetname,c.order,c.screenlevel,c.screenname,c.title as screentitle," & _
        "c.tag as screenleveltag,c.fieldtitle  as screen_fieldtitle,d.screensetname as screenset_screensetname,d.order " & _
        "FROM master a, views b, screenlevel_xwalktest c, screensets d " & _
        "WHERE a.fieldname = b.fieldname AND b.screenname = c.screenname AND c.screensetname =d.screensetname AND " & _
        "a.edittype <> 4 AND a.edittype <> 21 AND a.pcfile = 'PBPD_OON' AND d.screensetname = 'OPTOON1' " & _
        "ORDER BY d.order, c.order, c.screenlevel, b.order "

        ' Field definitions come from the dictionary connection, while the case data below comes
        ' from PBPDataConn.
        local_Ods = Transaction.OpenRecordset(sql_sec_D_opt, basPBPShare.PBPDictConn)

        On Error GoTo ErrorHandler

        ' Without dictionary rows there is no field list to lay out, so the user is told and
        ' nothing is written.
        If local_Ods.Tables("BASE").Rows.Count = 0 Then
            Share.MsgBox("Unable to produce Section D Optional Supplemental Benefits.  Please see your system Administrator.")
            local_Ods.Dispose()
            Exit Sub
        End If


        '*******************************************************************************************************************************
        '*********************** Report fields for SECTD fields and write OPTIONAL SUPPLEMENTAL PACKAGE text ******************************
        '*******************************************************************************************************************************

        Dim local_Optds As DataSet = Nothing
        Dim CompleteSQL As String
        ' Single quotes in the case id are doubled so they stay inside the SQL literal.
        CompleteSQL = "SELECT * FROM pbpd_opt where qid = '" & Replace(CurrentCase, "'", "''") & "' ORDER BY PBP_D_OPT_IDENTIFIER "
        local_Optds = Transaction.OpenRecordset(CompleteSQL, basPBPShare.PBPDataConn)

        'Optional Supplemental Data (pbpd_opt)
        On Error GoTo ErrorHandler
        ' A case with no optional packages writes nothing and ends quietly.
        If local_Optds.Tables("BASE").Rows.Count = 0 Then
            local_Optds.Dispose()
            local_Ods.Dispose()
            Exit Sub
        End If

        Dim ii, jj As Integer
        ' One pass per package, in PBP_D_OPT_IDENTIFIER order, and each pass also covers that
        ' package's step-ups and out-of-network rows.
        For i = 0 To local_Optds.Tables("BASE").Rows.Count - 1

            '*******************************************************************************************************
            '*******************  Report Field data from Optional Supplemental Benefits SECTD ******************************
            '*******************************************************************************************************

            For j = 0 To local_Ods.Tables("BASE").Rows.Count - 1
                With local_Ods.Tables("BASE").Rows(j)
                    reporttag = Nothing

                    ' The field is reported only when ExcludeVarFromReport returns False.
                    validrec = ExcludeVarFromReport(UCase(Trim(.Item("fieldname") & vbNullString)), (False), SectsSelected, _
                                                    tclookuptbls, local_Ods, j)

                    If validrec = False Then
                        ' A change of screen title becomes the pending header, and the flag makes
                        ' the next written line print it.
                        If CurrentSect_Header <> (.Item("screentitle") & vbNullString) Then
                            CurrentSect_Header = .Item("screentitle") & vbNullString
                            prnheadrflg = True
                            newHeadrStr = Trim((.Item("screentitle") & vbNullString))
                            Screen_SectionD_Header = Trim((.Item("screentitle") & vbNullString))
                        End If

                        If (.Item("fieldname") & vbNullString) = "PBP_D_OPT_IDENTIFIER" Then

                            ' Str puts a leading space before a positive number, so an identifier
                            ' of "03" gives Val 3 and a header ending in "Package # 3".
                            newHeadrStr = Screen_SectionD_Header & " Package #" & Str(Val(Trim(local_Optds.Tables("base").Rows(i).Item("PBP_D_OPT_IDENTIFIER") & vbNullString)))
                            OptCatFieldtitle = "Optional Supplemental Package #" & Str(Val(Trim(local_Optds.Tables("base").Rows(i).Item("PBP_D_OPT_IDENTIFIER") & vbNullString)))

                            ' Each package opens a new group, so its fields are grouped apart from
                            ' those of the previous package.
                            locgrporder = locgrporder + 1
                            prnheadrflg = True
                        End If

                        ' The query already drops types 4 and 21, so in practice this test only
                        ' leaves out edit type 5.
                        If .Item("edittype") <> 5 And _
                            .Item("edittype") <> 4 And _
                            .Item("edittype") <> 21 Then

                            ' The dictionary fieldname is used as the column name in the package
                            ' row, so every listed field must exist as a pbpd_opt column.
                            inputvar = Trim(local_Optds.Tables("base").Rows(i).Item(.Item("fieldname") & vbNullString) & vbNullString)

                            ' VB treats Nothing as an empty string in this comparison, so blank or
                            ' all-space values are skipped.
                            If inputvar <> Nothing Then
                                answervar = .Item("fieldtitle") & vbNullString
                                Call GetPBPData(local_Ods, inputvar, _
                                                 count, answervar, CurrentCase, locrptorder, _
                                                 locgrporder, prnheadrflg, _
                                                 newHeadrStr, RptCollection, _
                                                 j, UCase(Trim(.Item("fieldname") & vbNullString)))

                            End If
                        Else

                        End If
                    End If

                    ' This check runs whether or not the field was excluded above, so step-ups are
                    ' gathered even when the field itself is not printed.
                    If .Item("fieldname") & vbNullString = "PBP_D_OPT_OTHER_BENEFITS" Then

                        'To print out the stepup for That option use local_Optds
                        'indentifier.  Find the stepups from the Options fields 
                        'Step-Up Packages .Pbp_d_opt_other_benefits 
                        'Pbp_d_opt_Stepup_add_1
                        'pbp_d_opt_stepup_var_1 
                        'etc

                        reporttag = ";"

                        strstepUps = Nothing
                        PBP_D_OPT_OTHER_BENEFITS = Nothing

                        If local_Optds.Tables("BASE").Rows(i).Item("PBP_D_OPT_OTHER_BENEFITS") & vbNullString <> Nothing Then

                            ' UBound gives the last index, and the loop below includes it.
                            totstepUps = UBound(STEPUP_position_array)

                            k = 0
                            Do While k <= totstepUps

                                ' A semicolon is put in front of the stored value so that the
                                ' first entry matches too. An entry counts only when a semicolon
                                ' follows it in the stored value. For example ";A;B;" contains
                                ' ";B;", so B matches.
                                If (InStr((";" & local_Optds.Tables("BASE").Rows(i).Item("PBP_D_OPT_OTHER_BENEFITS") & vbNullString), _
                                          (";" & STEPUP_position_array(k) & ";")) > 0) Then

                                    ' reporttag serves only as a scratch variable here and is
                                    ' cleared again after the loop.
                                    reporttag = GetStepUp_TableName(STEPUP_position_array(k), Nothing)

                                    ' Each match is added as a quoted name and a comma, giving
                                    ' something like "'T1', 'T2', ", which suits an SQL IN list.
                                    strstepUps = strstepUps & "'" & reporttag & "', "

                                End If

                                k = k + 1
                            Loop

                        End If

                        reporttag = Nothing

                        If strstepUps <> Nothing And Len(strstepUps) > 2 Then
                            ' Removes the trailing comma and space, so "'T1', 'T2', " becomes
                            ' "'T1', 'T2'".
                            If Mid(strstepUps, Len(strstepUps) - 1, 2) = ", " Then
                                reporttag = Mid(strstepUps, 1, Len(strstepUps) - 2)
                                strstepUps = reporttag
                            End If
                        End If

                        If strstepUps <> Nothing Then

                            ' The key passed is the case id with the trimmed package identifier
                            ' appended, and OptCatFieldtitle supplies the package title for the
                            ' step-up lines.
                            Call ProcessStepUps(CurrentCase & Trim(local_Optds.Tables("BASE").Rows(i).Item("pbp_d_opt_identifier") & vbNullString), _
                                                locrptorder, locgrporder, locselectbsubcats, _
                                                prnheadrflg, OptCatFieldtitle, strstepUps, _
                                                RptCollection, SectsSelected)
                        End If

                    End If

                End With
            Next

            ' Two-character category ids get a leading zero, so "12" sorts as "012", ahead of a
            ' three-character id such as "100". Rows are ordered by type first.
            CompleteSQL = "SELECT * FROM pbpd_oon where qid = '" & Replace(CurrentCase, "'", "''") & "' " & _
                         "AND pbp_d_opt_oon_identifier = '" & Replace(Trim(local_Optds.Tables("BASE").Rows(i).Item("pbp_d_opt_identifier") & vbNullString), "'", "''") & "'  " & _
                         "ORDER BY PBP_D_OPT_OON_TYPE_ID,  IIF(len(PBP_D_OPT_OON_CAT_ID) = 2,'0' + PBP_D_OPT_OON_CAT_ID,PBP_D_OPT_OON_CAT_ID) "

            local_Ners = Transaction.OpenRecordset(CompleteSQL, basPBPShare.PBPDataConn)

            ' The out-of-network dictionary fields are reopened for every package and disposed at
            ' the end of each pass.
            local_Nds = Transaction.OpenRecordset(sql_sec_D_oon_opt, basPBPShare.PBPDictConn)

            For jj = 0 To local_Ners.Tables("BASE").Rows.Count - 1
                '*******************************************************************************************************************************
                '*********************** Report fields for SECTD fields and write OUT-OF-NETWORK text ******************************
                '*******************************************************************************************************************************

                If local_Ners.Tables("BASE").Rows(jj).Item("PBP_D_OPT_OON_TYPE_ID") & vbNullString = "1" Then
                    OnOn_CatType = "OPTIONAL for "
                    local_Nrs = Transaction.OpenRecordset("SELECT fielddata FROM master WHERE fieldname = 'PBP_D_OPT_SECB_CATS'", basPBPShare.PBPDictConn)
                Else
                    OnOn_CatType = "STEP-UP for "
                    local_Nrs = Transaction.OpenRecordset("SELECT fielddata FROM master WHERE fieldname = 'PBP_D_OPT_OTHER_BENEFITS'", basPBPShare.PBPDictConn)
                End If

                If local_Ners.Tables("BASE").Rows(jj).Item("PBP_D_OPT_OON_TYPE_ID") & vbNullString = "1" Then
                    OnOn_CatType = OnOn_CatType & vbNullString & _
                        GetReportPickListCategoryDescription("PBP_D_OPT_SECB_CATS", Trim(local_Ners.Tables("BASE").Rows(jj).Item("PBP_D_OPT_OON_CAT_ID") & vbNullString))
                Else
                    OnOn_CatType = OnOn_CatType & vbNullString & _
                        GetReportPickListCategoryDescription("PBP_D_OPT_OTHER_BENEFITS", Trim(local_Ners.Tables("BASE").Rows(jj).Item("PBP_D_OPT_OON_CAT_ID") & vbNullString))
                End If

                local_Nrs.Dispose()

                ' For example an identifier of "2" gives the screen header followed by " # 2
                ' OUT-OF-NETWORK OPTIONAL for " and the category description. The screen header
                ' here is the last one set in the package field loop.
                newHeadrStr = Screen_SectionD_Header & " #" & Str(Val(Trim(local_Ners.Tables("base").Rows(jj).Item("PBP_D_OPT_OON_IDENTIFIER") & vbNullString))) & _
                    " OUT-OF-NETWORK " & OnOn_CatType

                ' Every out-of-network row starts its own group and forces its header to print
                ' before its first field.
                locgrporder = locgrporder + 1
                prnheadrflg = True

                For k = 0 To local_Nds.Tables("BASE").Rows.Count - 1
                    With local_Nds.Tables("BASE").Rows(k)

                        validrec = ExcludeVarFromReport(UCase(Trim(.Item("fieldname") & vbNullString)), (False), SectsSelected, _
                                                        tclookuptbls, local_Nds, k)

                        If validrec = False Then

                            If .Item("edittype") <> 5 And _
                                .Item("edittype") <> 4 And _
                                .Item("edittype") <> 21 Then

                                ' Values come from the current pbpd_oon row, looked up by the
                                ' OPTOON1 dictionary fieldname.
                                inputvar = Trim(local_Ners.Tables("base").Rows(jj).Item(.Item("fieldname") & vbNullString) & vbNullString)

                                If inputvar <> Nothing Then
                                    answervar = .Item("fieldtitle") & vbNullString
                                    Call GetPBPData(local_Nds, inputvar, _
                                                     count, answervar, CurrentCase, locrptorder, _
                                                     locgrporder, prnheadrflg, _
                                                     newHeadrStr, RptCollection, _
                                                     k, UCase(Trim(.Item("fieldname") & vbNullString)))

                                End If
                            Else

                            End If
                        End If

                    End With
                Next

            Next
            ' These two recordsets are opened again for each package, so they are released at the
            ' end of every pass.
            local_Nds.Dispose()
            local_Ners.Dispose()
        Next i ' on-go optional package loop

        ' Reached only on normal completion. Both early exits above release their own recordsets
        ' before leaving.
        local_Ods.Dispose()
        local_Optds.Dispose()

        Exit Sub

ErrorHandler:
        'call error handling routine
        If basMain.ShowErrors = True Then
            Share.MsgBox("Error occurred in ProcessOptSupBens.  See your system administrator." & Chr(13) & Chr(10) & _
                         "Error: " & Err.Description & " (" & Trim(Str(Err.Number)) & ")" & _
                         Chr(13) & Chr(10) & Chr(13) & Chr(10) & " Debugstr = " & tmpDebugStr & "")

        Else
            Resume Next
        End If

        ' Reached only when ShowErrors is on and the message has been shown. The routine then
        ' releases both recordsets and ends.
        local_Ods.Dispose()
        local_Optds.Dispose()

    End Sub

End Module
