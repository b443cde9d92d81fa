''' <summary>
''' Copies chosen sections of one source plan into each plan in a destination set, running under a
''' BackgroundWorker that receives progress text and can cancel between targets. ExecutePlanCopy
''' builds the shared fields_collection with LoadFieldsCollection, fills each field's value from the
''' source plan's tables, and then, for every target, writes those values through batched UPDATE
''' statements. It then copies multi-row tables with CopyGroupData and CopyVBIDGroupData and adjusts
''' the target's STATUS_ columns. Build_OptSup_AMO_Change and SectionD_OpSup_Status_Change together
''' compare AMO values between source and target, and SectionD_Stepup_Status_Change checks step-up
''' tables; both decide whether STATUS_D moves from '3' to '2'. The field values are loaded once and
''' reused for all targets in a run, so LoadFieldsCollection must run before the value-loading loop.
''' </summary>
Module basPlanCopy
    ''' <summary>
    ''' Holds one clsFields item per copyable field, keyed by upper-case field name.
    ''' LoadFieldsCollection replaces it at the start of each ExecutePlanCopy, and the source values
    ''' stored in its items are reused for every destination plan in the run.
    ''' </summary>
    Public fields_collection As Collection = Nothing


    ''' <summary>
    ''' Runs the whole copy for the source and targets in n. The order is: load the field list, read
    ''' the source values, then for each target write the scalar fields, copy the group tables,
    ''' reconcile with the plan type, fix statuses, sync standard bids and add history. Cancellation
    ''' sets e.Cancel and stops before the next target. Both exit paths close the open adapters and
    ''' return Nothing.
    ''' </summary>
    Public Function ExecutePlanCopy(ByVal n As clsPlanCopyArgs, ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Collection
        Dim rs_temp As DataSet = Nothing,
            i As Integer,
            stdbid_changed As Boolean,
            o_startTime As Date,
            o_counter As Integer,
            prog_count As Integer
        Dim sql As String, gin_sect As String, plankid As String, ga As String
        Dim target_qid As String
        Dim all_sects_selected As Boolean
        Dim source_pbpd_opt_exists As Boolean
        Dim dest_pbpd_opt_exists As Boolean
        Dim exitcode As Boolean
        Dim modelname As String
        Dim old_source_modelname As String
        Dim temp_planname As String
        Dim source_planname As String
        Dim sectionlist As String
        Dim sourcenumber As Integer
        Dim hist_counter As Integer
        Dim topCollection As Collection
        Dim rs_gen As DataSet
        Dim sjoin() As String
        Dim newstdbid_B As String = Nothing
        Dim newstdbid_C As String = Nothing
        Dim newstdbid_d As String = Nothing

        Dim modelChange As Boolean 'used to see if a models status should be updated
        'COPY SECTION D Using Option/Supplemental AMO ValueChange
        Dim OptSup_coll As Collection = Nothing
        Dim copyingAMOValue As Boolean 'if its true there can be a demo status change without logic. 

        ' Any runtime error jumps to L2, which resumes at the statement after the failing one. A
        ' failed step therefore does not end the copy; execution carries on with whatever state
        ' that step left behind.
        On Error GoTo L2

        ' Registers adapters for both the main and the VBID connection.
        ' Transaction.CloseOpenAdapters at each exit releases them.
        PublicDeclares.DataAdapters.Add(Transaction.OpenAdapter(basPBPShare.PBPDataConn))
        PublicDeclares.DataAdapters.Add(Transaction.OpenAdapter(basPBPShare.VBIDDataConn))

        Dim locCopyPlanArgs As clsPlanCopyArgs = n
        worker.ReportProgress(prog_count, "Loading field data")

        ' Must run before anything reads fields_collection. It contains only fields whose section
        ' or B category is selected, in dictionary screen order. The list excludes group-table and
        ' VBID fields.
        LoadFieldsCollection(fields_collection, n)

        worker.ReportProgress(prog_count, "Retrieving source plan data")

        ' Seeds the "current table" tracker with the first field's table, so the recordset opened
        ' just below is reused until a field from a different table appears. The collection must
        ' therefore hold at least one field.
        old_source_modelname = fields_collection.Item(1).PCFile
        ' Reads this one source value separately because the ReconcileSectionDWithPlanType calls
        ' take it as an argument. Appending "" turns a DBNull column into an empty string.
        rs_temp = Transaction.OpenRecordset("SELECT PBP_C_POS_BENDESC_AMO" & " FROM PBPC WHERE qid = '" & locCopyPlanArgs.FROMPlanInfo.QID & "'", basPBPShare.PBPDataConn)
        If rs_temp.Tables("BASE").Rows.Count > 0 Then locCopyPlanArgs.FROMPlanInfo.PBP_C_POS_BENDESC_AMO = rs_temp.Tables("BASE").Rows(0)("PBP_C_POS_BENDESC_AMO") & ""
        rs_temp.Dispose()

        ' Opens the source row of the first field's table, matching the seed above. A new SELECT
        ' is issued only when the table changes, so fields in the same table that sit next to each
        ' other share one query.
        rs_temp = Transaction.OpenRecordset("SELECT * FROM " & fields_collection.Item(1).PCFile & " WHERE qid = '" & locCopyPlanArgs.FROMPlanInfo.QID & "'", basPBPShare.PBPDataConn)

        ' exitcode True means the current table has no row for the source QID, so every field from
        ' that table is given Nothing instead of a value.
        exitcode = False
        For i = 1 To fields_collection.Count
            fields_collection.Item(i).value = Nothing

            ' The comparison ignores case. Example: fields ordered PBP, PBP, PBPB1, PBP cause
            ' three SELECTs in total, because the return to PBP after PBPB1 counts as another
            ' table change.
            If UCase(old_source_modelname) <> UCase(fields_collection.Item(i).PCFile) Then
                'get recordset
                rs_temp.Dispose()
                rs_temp = Transaction.OpenRecordset("SELECT * FROM " & fields_collection.Item(i).PCFile & " WHERE qid = '" & locCopyPlanArgs.FROMPlanInfo.QID & "'", basPBPShare.PBPDataConn)

                If rs_temp.Tables("BASE").Rows.Count > 0 Then
                    exitcode = False
                Else
                    exitcode = True
                End If

                old_source_modelname = fields_collection.Item(i).PCFile
            End If
            If exitcode Then
                fields_collection.Item(i).value = Nothing
            Else
                ' Stored values are trimmed strings, and a DBNull column becomes "". ABSTRAID is
                ' also kept in temp_planname, which is used in the history text and when
                ' KeepSourceUser writes the source user to targets.
                fields_collection.Item(i).value = Trim(rs_temp.Tables("BASE").Rows(0).Item(fields_collection.Item(i).fieldname) & "")
                If fields_collection.Item(i).fieldname = "ABSTRAID" Then temp_planname = fields_collection.Item(i).value
            End If
        Next

        rs_temp.Dispose()

        ' Records whether the source has any PBPD_OPT rows. When section D is selected, this alone
        ' decides whether stdbid_changed is set for each target.
        rs_temp = Transaction.OpenRecordset("SELECT * FROM PBPD_OPT WHERE qid = '" & locCopyPlanArgs.FROMPlanInfo.QID & "'", basPBPShare.PBPDataConn)
        If rs_temp.Tables("BASE").Rows.Count > 0 Then source_pbpd_opt_exists = True
        rs_temp.Dispose()

        copyingAMOValue = False
        ' all_sects_selected is True only when at least one of B, C-POS or C-VT-US is selected and
        ' D is not. It seeds the per-target copyingAMOValue flag.
        If n.SectsSelected("SECT_B") Or n.SectsSelected("SECT_C_POS") Or n.SectsSelected("SECT_C_VT_US") Then
            If n.SectsSelected("SECT_D") Then
            Else
                all_sects_selected = True
            End If
        End If

        worker.ReportProgress(prog_count, "Copying source plan data to destination plans")

        ' Processes one destination plan per pass. Cancellation is checked only here, so a target
        ' already in progress is finished before the loop stops.
        For sourcenumber = 1 To locCopyPlanArgs.TOPlanSet.Count
            If worker.CancellationPending Then
                e.Cancel = True
                Exit For
            End If

            ' Splits the target QID into three fixed slices: characters 1–5, 6–8 and 9–11. For
            ' example, "ABCDE001002" gives "ABCDE", "001" and "002". FormatQID then reassembles
            ' them into the key used in every WHERE clause below.
            plankid = Microsoft.VisualBasic.Left(locCopyPlanArgs.TOPlanSet(sourcenumber).QID, 5)

            ga = Mid(locCopyPlanArgs.TOPlanSet(sourcenumber).QID, 6, 3)
            source_planname = Trim(Mid(locCopyPlanArgs.TOPlanSet(sourcenumber).QID, 9, 3) & "")
            target_qid = FormatQID(plankid, ga, source_planname)
            worker.ReportProgress(prog_count, "Copying source plan data to " & target_qid)

            topCollection = Nothing
            ' Loads the target plan's own options. They are compared with FROMPlanOptions to set
            ' modelChange and are passed to each ReconcileSectionDWithPlanType call.
            topCollection = basPBPDataIntegrity.LoadPlanOptions(locCopyPlanArgs.TOPlanSet(sourcenumber))

            dest_pbpd_opt_exists = False
            rs_temp = Transaction.OpenRecordset("SELECT * FROM PBPD_OPT WHERE qid = '" & target_qid & "'", basPBPShare.PBPDataConn)
            If rs_temp.Tables("BASE").Rows.Count > 0 Then dest_pbpd_opt_exists = True
            rs_temp.Dispose()

            ' Reset for each target because the check below can switch tracking off for a target
            ' that lacks PBPD_OPT data.
            copyingAMOValue = all_sects_selected

            If copyingAMOValue Then
                ' copyingAMOValue is True here only when D is not selected, so in practice this
                ' branch turns AMO tracking off when the target has no PBPD_OPT row. Otherwise it
                ' loads the target's current AMO values into OptSup_coll.
                If n.SectsSelected("SECT_D") = False And Not dest_pbpd_opt_exists Then
                    copyingAMOValue = False
                Else
                    OptSup_coll = Nothing
                    ' Each item's value holds the target's existing AMO value. During the field
                    ' loop, Build_OptSup_AMO_Change adds the source value as value2 and flags
                    ' whether the change crosses "3".
                    OptSup_coll = Build_OptSup_AMO_Value_Collection(target_qid)
                End If
            End If

            ' modelChange decides how STATUS_C is written in the field loop. If the three C
            ' options match between source and target, it becomes True only when every available C
            ' section is selected and either neither OON nor POS is available or both plans have
            ' the same special-needs type.
            modelChange = False
            'If nothing is changed, don't update status A or C, etc.  If an options is deleted/changed at A (with nothing added).
            If locCopyPlanArgs.FROMPlanOptions("section_c_oon") = topCollection("section_c_oon") _
                    And locCopyPlanArgs.FROMPlanOptions("section_c_pos") = topCollection("section_c_pos") _
                    And locCopyPlanArgs.FROMPlanOptions("section_c_vt_us") = topCollection("section_c_vt_us") Then

                '1. If C-oon in the source plan is not in A, and C-oon is not selected for copy then, do nothing
                If locCopyPlanArgs.SectsAvailable("SECT_C_OON") And Not locCopyPlanArgs.SectsSelected("SECT_C_OON") Then

                ElseIf locCopyPlanArgs.SectsAvailable("SECT_C_POS") And Not locCopyPlanArgs.SectsSelected("SECT_C_POS") Then


                ElseIf locCopyPlanArgs.SectsAvailable("SECT_C_VT_US") And Not locCopyPlanArgs.SectsSelected("SECT_C_VT_US") Then

                    'If (C-oon or C-pos, or both are available in source, and at target) and (sourceplantype <> targetPlantype), A will change
                ElseIf (locCopyPlanArgs.SectsAvailable("SECT_C_OON") Or locCopyPlanArgs.SectsAvailable("SECT_C_POS")) And (locCopyPlanArgs.FROMPlanInfo.SpecialNeedsType <> locCopyPlanArgs.TOPlanSet(sourcenumber).SpecialNeedsType) Then


                    '2. If C-oon is in the source plan is in A, and C-oon is selected for copy (ie 2016OON000 is a 45 day plan and 2016OON004 is a 15 day plan)
                Else
                    ' Reached only when none of the four conditions above holds. Example: with OON
                    ' and POS both available and both selected, VT-US unavailable, and equal
                    ' special-needs types, modelChange becomes True.
                    modelChange = True
                End If
            Else
                ' When the C options differ, modelChange is True only if some C section is being
                ' copied and the source's STATUS_C value is exactly "2". The lookup by key works
                ' because STATUS_C is loaded whenever any C section is selected.
                If locCopyPlanArgs.SectsSelected("SECT_C_OON") Or locCopyPlanArgs.SectsSelected("SECT_C_POS") Or locCopyPlanArgs.SectsSelected("SECT_C_VT_US") Then
                    If fields_collection("STATUS_C").value = "2" Then
                        modelChange = True
                    End If
                End If
            End If

            ' Per-target reset. old_source_modelname now tracks the destination table being
            ' written, gin_sect accumulates "FIELD = value," pairs for one UPDATE, and o_counter
            ' counts those pairs.
            old_source_modelname = Nothing
            gin_sect = Nothing
            o_counter = 0

            For i = 1 To fields_collection.Count
                If fields_collection.Item(i).fieldname = "MRX_NOTES" Then System.Windows.Forms.Application.DoEvents()

                ' Progress is the percentage of fields handled for this target. Example: field 50
                ' of 200 reports 25.
                prog_count = CInt(i / fields_collection.Count * 100)
                worker.ReportProgress(prog_count, "Copying source plan data to " & target_qid)

                ' These three columns are set to Null on the target whatever the source holds.
                If fields_collection.Item(i).fieldname = "UPLOADED" Or fields_collection.Item(i).fieldname = "ACR_VALIDATE" Or fields_collection.Item(i).fieldname = "ACTIONRS" Then
                    o_counter += 1
                    gin_sect = gin_sect & fields_collection.Item(i).fieldname & " = Null,"
                ElseIf fields_collection.Item(i).fieldname = "ABSTRAID" Then
                    o_counter += 1
                    If locCopyPlanArgs.KeepSourceUser Then
                        gin_sect = gin_sect & fields_collection.Item(i).fieldname & " = '" & EscapeSqlText(temp_planname) & "',"
                    ElseIf Not locCopyPlanArgs.TargetUser = Nothing Then
                        gin_sect = gin_sect & fields_collection.Item(i).fieldname & " = '" & EscapeSqlText(locCopyPlanArgs.TargetUser) & "',"
                    Else
                    End If
                ElseIf fields_collection.Item(i).CopyThisField = "N" Then
                ElseIf fields_collection.Item(i).PCFile = "PBPC_OON" Or fields_collection.Item(i).PCFile = "PBPC_POS" Or fields_collection.Item(i).PCFile = "PBPD_OPT" Or fields_collection.Item(i).PCFile = "PBPMRX_P" Or fields_collection.Item(i).PCFile = "PBPMRX_T" Or fields_collection.Item(i).PCFile = "PBPD_OON" Or fields_collection.Item(i).pcfile.contains("VBID") Then

                Else
                    'skip copying one of these sections based on options not being applicable
                    If old_source_modelname <> fields_collection.Item(i).PCFile Then
                        ' When the destination table changes, pending pairs are flushed to the
                        ' previous table first, so that an UPDATE never mixes columns from two
                        ' tables.
                        If gin_sect <> Nothing Then
                            ' Mid with Len-1 drops the trailing comma. Example: "A = '1',B =
                            ' Null," becomes "A = '1',B = Null".
                            sql = "UPDATE " & old_source_modelname & " SET " & Mid(gin_sect, 1, Len(gin_sect) - 1) & " WHERE qid = '" & target_qid & "'"
                            Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)
                            o_counter = 0
                            gin_sect = Nothing
                        End If
                        ' Makes sure the target has a row in the new table by inserting a bare QID
                        ' row if none exists, so the later UPDATE statements have a row to change.
                        rs_gen = Transaction.OpenRecordset("SELECT * FROM " & fields_collection.Item(i).PCFile & " WHERE QID = '" & target_qid & "'", basPBPShare.PBPDataConn)
                        If rs_gen.Tables("BASE").Rows.Count = 0 Then
                            rs_gen.Dispose()
                            sql = "INSERT INTO " & fields_collection.Item(i).PCFile & "(QID) VALUES('" & target_qid & "')"
                            Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)
                        Else
                            rs_gen.Dispose()
                        End If
                        ' Only ordinary fields move this tracker. The Null, ABSTRAID and
                        ' skipped-table branches above never open or flush a table.
                        old_source_modelname = fields_collection.Item(i).PCFile
                    End If

                    ' Non-empty NOTES fields are written one at a time through SaveSQLToDBRaw
                    ' instead of joining the batch. Empty NOTES fields fail the AndAlso test, fall
                    ' through to the general branch, and are batched as Null.
                    If InStr(Trim(fields_collection.Item(i).fieldname), "NOTES") > 0 AndAlso Trim(fields_collection.Item(i).value) <> Nothing Then
                        If Trim(fields_collection.Item(i).value) <> Nothing Then
                            Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, fields_collection.Item(i).pcfile, "QID = '" & target_qid & "'", fields_collection.Item(i).fieldname, fields_collection.Item(i).value)
                        Else
                            Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, fields_collection.Item(i).pcfile, "QID = '" & target_qid & "'", fields_collection.Item(i).fieldname, Nothing)
                        End If
                    ElseIf Trim(fields_collection.Item(i).fieldname) = "STATUS_A" AndAlso fields_collection.Item(i).value = "4" Then
                        o_counter += 1
                        gin_sect = gin_sect & fields_collection.Item(i).fieldname & " = '3'," 'Mark updated screen as needing validation
                    ElseIf Trim(fields_collection.Item(i).fieldname) = "STATUS_B17" Then
                        o_counter += 1
                        gin_sect = gin_sect & fields_collection.Item(i).fieldname & " = '2',"
                    ElseIf Trim(fields_collection.Item(i).fieldname) = "STATUS_C" Then
                        ' Without modelChange, STATUS_C becomes '2'. With it, if any available C
                        ' section is left unselected, '2' is written only when the source value is
                        ' numerically above 1 and the target is left alone otherwise. If no such
                        ' section exists, the source value is copied.
                        If Not modelChange Then
                            o_counter += 1
                            gin_sect = gin_sect & fields_collection.Item(i).fieldname & " = '2',"
                        Else
                            If (locCopyPlanArgs.SectsAvailable("SECT_C_OON") And Not locCopyPlanArgs.SectsSelected("SECT_C_OON")) Or
                                (locCopyPlanArgs.SectsAvailable("SECT_C_POS") And Not locCopyPlanArgs.SectsSelected("SECT_C_POS")) Or
                                (locCopyPlanArgs.SectsAvailable("SECT_C_VT_US") And Not locCopyPlanArgs.SectsSelected("SECT_C_VT_US")) Then
                                If Val(fields_collection("STATUS_C").value) > 1 Then
                                    o_counter += 1
                                    gin_sect = gin_sect & fields_collection.Item(i).fieldname & " = '2',"
                                End If
                            Else
                                o_counter += 1
                                gin_sect = gin_sect & fields_collection.Item(i).fieldname & " = '" & EscapeSqlText(fields_collection.Item(i).value) & "',"
                            End If
                        End If
                    ElseIf Trim(fields_collection.Item(i).fieldname) = "STATUS_D" AndAlso locCopyPlanArgs.SectsSelected("SECT_D") AndAlso fields_collection.Item(i).value = "3" AndAlso locCopyPlanArgs.FROMPlanInfo.SpecialNeedsType = locCopyPlanArgs.TOPlanSet(sourcenumber).SpecialNeedsType Then
                        o_counter += 1
                        gin_sect = gin_sect & fields_collection.Item(i).fieldname & " = '" & Replace(fields_collection.Item(i).value, "'", "''") & "',"
                    ElseIf Trim(fields_collection.Item(i).fieldname) = "STATUS_D" AndAlso locCopyPlanArgs.SectsSelected("SECT_D") AndAlso locCopyPlanArgs.FROMPlanInfo.SpecialNeedsType <> locCopyPlanArgs.TOPlanSet(sourcenumber).SpecialNeedsType And fields_collection.Item(i).value = "3" Then
                        o_counter += 1
                        gin_sect = gin_sect & fields_collection.Item(i).fieldname & " = '2',"
                    ElseIf Trim(fields_collection.Item(i).fieldname).Contains("PBP_A_FFS") Then
                        'this is unique
                        Dim clearThisField As Boolean = True
                        ' For the listed FFS bid fields, a target whose plantype matches the list
                        ' sets clearThisField False; that field adds no pair, so the target keeps
                        ' its current value. Every other case, including FFS fields not listed,
                        ' jumps to cont and copies the source value. Because And binds tighter
                        ' than Or, "18" matches only when egwp is "1". An empty plantype also
                        ' matches, because String.Contains("") is True.
                        Select Case fields_collection.Item(i).fieldname
                            Case "PBP_A_FFS_BID_B_YN", "PBP_A_FFS_BID_B_AUTH_YN", "PBP_A_FFS_BID_B_REF_YN", "PBP_A_FFS_BID_B_REF_CATS", "PBP_A_FFS_BID_B_AUTH_CATS"
                                'keep copied value if PDP destination plan
                                If ";07;20;29;30;32;48;49;".Contains(locCopyPlanArgs.TOPlanSet(sourcenumber).plantype) Or locCopyPlanArgs.TOPlanSet(sourcenumber).plantype = "18" And locCopyPlanArgs.TOPlanSet(sourcenumber).egwp = "1" Then
                                    clearThisField = False
                                Else
                                    'set to null if this is an MSA plan
                                End If
                            Case "PBP_A_FFS_BID_C_YN", "PBP_A_FFS_BID_C_AUTH_YN", "PBP_A_FFS_BID_C_REF_YN", "PBP_A_FFS_BID_C_REF_CATS", "PBP_A_FFS_BID_C_AUTH_CATS"
                                'keep copied value if PDP or MA only destination plan
                                If ";07;20;29;30;32;48;49;".Contains(locCopyPlanArgs.TOPlanSet(sourcenumber).plantype) Or locCopyPlanArgs.TOPlanSet(sourcenumber).plantype = "18" And locCopyPlanArgs.TOPlanSet(sourcenumber).egwp = "1" Or ";09;40;08;".Contains(locCopyPlanArgs.TOPlanSet(sourcenumber).plantype) And locCopyPlanArgs.TOPlanSet(sourcenumber).networkflag = "2" Then
                                    clearThisField = False
                                Else
                                    'set to null if this is an MSA plan
                                End If
                            Case "PBP_A_FFS_BID_D_YN"
                                'keep copied value if PDP destination plan
                                If ";20;29;30;32;07;04;31;44;47;48;49;".Contains(locCopyPlanArgs.TOPlanSet(sourcenumber).plantype) Or locCopyPlanArgs.TOPlanSet(sourcenumber).plantype = "18" And locCopyPlanArgs.TOPlanSet(sourcenumber).egwp = "1" Then
                                    clearThisField = False
                                Else
                                    'set to null if this is an MSA plan
                                End If

                        End Select
                        ' GoTo cont sends the field into the general copy block of the final Else,
                        ' which applies the same AMO tracking, validation and batching as any
                        ' ordinary field.
                        If clearThisField Then
                            GoTo cont
                        Else
                            'do nothing
                        End If
                        '-----------------------
                    ElseIf (Trim(fields_collection.Item(i).fieldname) = eVar(v.PBP_B19A_VBD_YN) Or Trim(fields_collection.Item(i).fieldname) = eVar(v.PBP_B19A_UF_YN)) AndAlso (locCopyPlanArgs.TOPlanSet(sourcenumber).VBID_Indicator <> "1" And locCopyPlanArgs.FROMPlanInfo.VBID_Indicator = "1") Then
                        If Trim(fields_collection.Item(i).fieldname) = eVar(v.PBP_B19A_VBD_YN) Then
                            gin_sect = gin_sect & Trim(fields_collection.Item(i).fieldname) & " = Null,"
                        Else
                            gin_sect = gin_sect & Trim(fields_collection.Item(i).fieldname) & " = '" & Replace("1", "'", "''") & "',"
                        End If
                    Else
' General path, reached by falling through the branches above or by GoTo from the FFS block.
cont:
                        ' While AMO tracking is on, each AMO field's source value is recorded
                        ' against the target's existing value in OptSup_coll.
                        ' SectionD_OpSup_Status_Change checks these pairs after the loop.
                        If copyingAMOValue Then
                            If fields_collection.Item(i).Is_OptSup_AMO_Field Then
                                'store value in a collection for later processing
                                Build_OptSup_AMO_Change(OptSup_coll, fields_collection.Item(i).fieldname, fields_collection.Item(i).value)
                            End If
                        End If
                        Dim invalidValue As Boolean
                        ' Only edittype 2 fields are validated, against the source QID. A failure
                        ' sets the target's section status to '2' (the section name from
                        ' GetSection with hyphens removed is appended to "STATUS_"), moves
                        ' STATUS_A from '4' to '3', and still copies the value.
                        If fields_collection.Item(i).edittype = 2 Then
                            invalidValue = Not ValidateData(fields_collection.Item(i), "PlanCopy", locCopyPlanArgs.FROMPlanInfo.QID)
                        Else
                            invalidValue = False
                        End If

                        If invalidValue Then
                            'update status to needs validating
                            Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "PBP", "QID = '" & target_qid & "'", "STATUS_" & basPBPValidate.GetSection(fields_collection.Item(i).screensetname).Replace("-", ""), "2")
                            Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "PBP", "QID = '" & target_qid & "' and STATUS_A = '4'", "STATUS_A", "3")
                        End If

                        o_counter = o_counter + 1
                        ' Values that are empty after trimming become Null. Other values are
                        ' quoted with their single quotes doubled.
                        If Trim(fields_collection.Item(i).value) <> Nothing Then
                            gin_sect = gin_sect & fields_collection.Item(i).fieldname & " = '" & Replace(fields_collection.Item(i).value, "'", "''") & "',"
                        Else
                            gin_sect = gin_sect & fields_collection.Item(i).fieldname & " = Null,"
                        End If
                    End If
                End If

                ' Flushes when 125 pairs have built up or at the last field. Example: 300
                ' consecutive fields in one table are written in UPDATEs of 125, 125 and 50.
                If o_counter >= 125 Or i = fields_collection.Count Then
                    If gin_sect <> Nothing Then
                        sql = "UPDATE " & fields_collection.Item(i).pcfile & " SET " & Mid(gin_sect, 1, Len(gin_sect) - 1) & " WHERE qid = '" & target_qid & "'"
                        Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)
                        o_counter = 0
                        gin_sect = Nothing
                    End If
                End If
            Next

            ' Group tables are copied after the scalar fields, and each CopyGroupData call deletes
            ' the target's existing rows first.
            worker.ReportProgress(prog_count, "Copying group/tier data for " & target_qid)
            If locCopyPlanArgs.SectsSelected("SECT_C_OON") Then
                CopyGroupData("PBPC_OON", locCopyPlanArgs.FROMPlanInfo.QID, target_qid)
            End If

            If locCopyPlanArgs.SectsSelected("SECT_C_POS") Then
                CopyGroupData("PBPC_POS", locCopyPlanArgs.FROMPlanInfo.QID, target_qid)
            End If

            If locCopyPlanArgs.SectsSelected("SECT_C_VT_US") Then
            End If

            ' Section D replaces the target's option, OON and all nine step-up tables from the
            ' source.
            If locCopyPlanArgs.SectsSelected("SECT_D") Then
                CopyGroupData("PBPD_OPT", locCopyPlanArgs.FROMPlanInfo.QID, target_qid)
                CopyGroupData("PBPD_OON", locCopyPlanArgs.FROMPlanInfo.QID, target_qid)
                CopyGroupData("STEP7B", locCopyPlanArgs.FROMPlanInfo.QID, target_qid)
                CopyGroupData("STEP7F", locCopyPlanArgs.FROMPlanInfo.QID, target_qid)
                CopyGroupData("STEP10B", locCopyPlanArgs.FROMPlanInfo.QID, target_qid)
                CopyGroupData("STEP16A", locCopyPlanArgs.FROMPlanInfo.QID, target_qid)
                CopyGroupData("STEP16B", locCopyPlanArgs.FROMPlanInfo.QID, target_qid)
                CopyGroupData("STEP17A", locCopyPlanArgs.FROMPlanInfo.QID, target_qid)
                CopyGroupData("STEP17B", locCopyPlanArgs.FROMPlanInfo.QID, target_qid)
                CopyGroupData("STEP18A", locCopyPlanArgs.FROMPlanInfo.QID, target_qid)
                CopyGroupData("STEP18B", locCopyPlanArgs.FROMPlanInfo.QID, target_qid)
            End If

            ' Prefixing ";" lets the first category match too. Example: "19;" becomes ";19;" and
            ' "07;19;" becomes ";07;19;", and both contain ";19;".
            If (";" & locCopyPlanArgs.BCatsSelected).Contains(";19;") Then
                'copy the ssm section
                Dim tableSchemaDS As DataTable = basPBPTransact.GetTableSchemaDataSet(basPBPShare.VBIDDataConn)
                Dim tableSchemaDR As DataRow
                ' Copies VBID tables listed by the VBID connection's schema, stopping before the
                ' last four rows. Each call replaces the target's rows for that table, and
                ' STATUS_B19 is then set to '2'.
                For kk = 0 To tableSchemaDS.Rows.Count - 5
                    tableSchemaDR = tableSchemaDS.Rows(kk)
                    CopyVBIDGroupData(tableSchemaDR.Item("table_name"), locCopyPlanArgs.FROMPlanInfo, locCopyPlanArgs.TOPlanSet(sourcenumber))
                Next
                Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "PBP", "QID = '" & target_qid & "'", "STATUS_B19", "2")
            End If

            ' Rx tier and post tables are replaced from the source. STATUS_RX is reset to '2' only
            ' when the target's VBID_Indicator is "1".
            If locCopyPlanArgs.SectsSelected("SECT_RX") Then
                'copy the rx section
                CopyGroupData("PBPMRX_T", locCopyPlanArgs.FROMPlanInfo.QID, target_qid)
                CopyGroupData("PBPMRX_P", locCopyPlanArgs.FROMPlanInfo.QID, target_qid)
                If locCopyPlanArgs.TOPlanSet(sourcenumber).VBID_Indicator = "1" Then
                    Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "PBP", "QID = '" & target_qid & "'", "STATUS_RX", "2")
                End If
            End If

            If locCopyPlanArgs.SectsSelected("SECT_RX_VBID") Then
                'copy the rx section
                CopyVBIDGroupData("PBPMRX_VBID", locCopyPlanArgs.FROMPlanInfo, locCopyPlanArgs.TOPlanSet(sourcenumber))
                CopyVBIDGroupData("PBPMRX_T_VBID", locCopyPlanArgs.FROMPlanInfo, locCopyPlanArgs.TOPlanSet(sourcenumber))
                CopyVBIDGroupData("PBPMRX_P_VBID", locCopyPlanArgs.FROMPlanInfo, locCopyPlanArgs.TOPlanSet(sourcenumber))
                Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "PBP", "QID = '" & target_qid & "'", "STATUS_RX", "2")
            End If

            ' Runs after the C group tables are copied, so the reconciliation sees the target's
            ' new C data against its own plan type and network flag.
            If locCopyPlanArgs.SectsSelected("SECT_C_OON") Or locCopyPlanArgs.SectsSelected("SECT_C_POS") Or locCopyPlanArgs.SectsSelected("SECT_C_VT_US") Then
                worker.ReportProgress(prog_count, "Reconciling section C data with plan type for " & target_qid)
                basPBPDataIntegrity.ReconcileSectionCWithPlanType(locCopyPlanArgs.TOPlanSet(sourcenumber).planType, target_qid, locCopyPlanArgs.TOPlanSet(sourcenumber).networkflag)
            End If

            ' Also runs when only D is copied, because D data is reconciled against the target's
            ' options held in topCollection.
            If locCopyPlanArgs.SectsSelected("SECT_C_OON") Or locCopyPlanArgs.SectsSelected("SECT_C_POS") Or locCopyPlanArgs.SectsSelected("SECT_C_VT_US") Or locCopyPlanArgs.SectsSelected("SECT_D") Then
                worker.ReportProgress(prog_count, "Reconciling section D data with Section C for " & target_qid)
                basPBPDataIntegrity.ReconcileSectionDWithPlanType(locCopyPlanArgs.FROMPlanInfo.PlanType, locCopyPlanArgs.TOPlanSet(sourcenumber).PlanType, locCopyPlanArgs.FROMPlanInfo.NetworkFlag, topCollection, target_qid, locCopyPlanArgs.FROMPlanInfo.PBP_C_POS_BENDESC_AMO, locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_D)
            End If

            ' Runs when A is copied without B, the two plans have different non-empty PlanCovCrit
            ' values, and a reset of B1 is needed. A source value of "1" resets pbpb1_b; any other
            ' value resets pbpb1 and pbpb1_2. Each reset deletes the target's rows and inserts a
            ' bare QID row.
            If locCopyPlanArgs.SectsSelected("SECT_A") And (locCopyPlanArgs.FROMPlanInfo.PlanCovCrit <> locCopyPlanArgs.TOPlanSet(sourcenumber).PlanCovCrit) And Not locCopyPlanArgs.SectsSelected("SECT_B") And ((locCopyPlanArgs.FROMPlanInfo.PlanCovCrit <> Nothing) And (locCopyPlanArgs.TOPlanSet(sourcenumber).PlanCovCrit <> Nothing)) Then
                If locCopyPlanArgs.FROMPlanInfo.PlanCovCrit = "1" Then
                    sql = "DELETE FROM pbpb1_b WHERE qid = '" & target_qid & "'"
                    Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)
                    sql = "INSERT INTO pbpb1_b (QID) VALUES ('" & target_qid & "')"
                    Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)
                Else
                    sql = "DELETE FROM pbpb1 WHERE qid = '" & target_qid & "'"
                    Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)
                    sql = "INSERT INTO pbpb1 (QID) VALUES ('" & target_qid & "')"
                    Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)
                    sql = "DELETE FROM pbpb1_2 WHERE qid = '" & target_qid & "'"
                    Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)
                    sql = "INSERT INTO pbpb1_2 (QID) VALUES ('" & target_qid & "')"
                    Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)
                End If
                ' After the B1 tables are reset, statuses B1, B2 and D are set to '2'.
                Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "PBP", "QID = '" & target_qid & "'", "STATUS_B1", "2")
                Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "PBP", "QID = '" & target_qid & "'", "STATUS_B2", "2")
                Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "PBP", "QID = '" & target_qid & "'", "STATUS_D", "2")
            End If

            ' And binds tighter than Or, so STATUS_A becomes '2' when any of these holds:
            ' PlanCovCrit differs and the target is plan type "31" with PlanCovCrit "2"; EGWP goes
            ' from "2" to "1"; plan types differ; or special-needs flags differ and the target's
            ' special-needs type is "3".
            If locCopyPlanArgs.SectsSelected("SECT_A") Then
                'need to update some specific status A fields if:
                '1. pday planconditional to msa or pdp vice versa
                '2. pday nondual egwp to msa or pdp egwp only
                If (locCopyPlanArgs.FROMPlanInfo.PlanCovCrit <> locCopyPlanArgs.TOPlanSet(sourcenumber).PlanCovCrit) And locCopyPlanArgs.TOPlanSet(sourcenumber).PlanType = "31" And locCopyPlanArgs.TOPlanSet(sourcenumber).PlanCovCrit = "2" Or (locCopyPlanArgs.FROMPlanInfo.EGWP = "2" And locCopyPlanArgs.TOPlanSet(sourcenumber).EGWP = "1") Or _
                    (locCopyPlanArgs.FROMPlanInfo.PlanType <> locCopyPlanArgs.TOPlanSet(sourcenumber).plantype) Or (locCopyPlanArgs.FROMPlanInfo.SpecialNeedsFlag <> locCopyPlanArgs.TOPlanSet(sourcenumber).specialneedsFlag And locCopyPlanArgs.TOPlanSet(sourcenumber).specialneedstype = "3") Then
                    Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "PBP", "QID = '" & target_qid & "'", "STATUS_A", "2")
                End If
            End If

            ' With D selected, stdbid_changed depends only on whether the source had PBPD_OPT
            ' rows, checked before the loop.
            stdbid_changed = False
            If n.SectsSelected("SECT_D") = True Then
                If source_pbpd_opt_exists Then
                    stdbid_changed = True
                Else
                    'potential AMO change like new suplemental benefit database
                End If
                ' Independently of stdbid_changed, sets STATUS_D from '3' to '2' when any of the
                ' listed B statuses is '3' and the FFS D flag is not '1'.
                Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "PBP", " (Status_b1 = '3' or Status_b2 = '3' or Status_b6 = '3' or status_b7 = '3' or status_b8 = '3' or status_b11 = '3' or status_b12 = '3' or status_b15 = '3') and status_d='3' and PBP_A_FFS_BID_D_YN & '' <> '1' and QID = '" & target_qid & "'", "STATUS_D", "2")
            Else
                ' Without D, an AMO change that crosses "3" is checked first. If none is found,
                ' the step-up tables are checked, but only for targets that already have PBPD_OPT
                ' rows.
                If copyingAMOValue Then
                    'Find out if a status d change is needed based on AMO value. 
                    If SectionD_OpSup_Status_Change(OptSup_coll) Then stdbid_changed = True
                End If
                If Not stdbid_changed Then
                    If dest_pbpd_opt_exists Then
                        If SectionD_Stepup_Status_Change(target_qid, n) Then stdbid_changed = True
                    End If
                End If
            End If

            ' The WHERE clause limits the change to targets whose STATUS_D is currently '3'.
            If stdbid_changed Then Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "PBP", " status_d='3' and QID = '" & target_qid & "'", "STATUS_D", "2")

            If locCopyPlanArgs.SectsSelected("SECT_A") Then
                Clear_WKA_Platino_Fields(target_qid, locCopyPlanArgs.FROMPlanInfo.PLATINO_FLAG, locCopyPlanArgs.TOPlanSet(sourcenumber).PLATINO_FLAG, locCopyPlanArgs.FROMPlanInfo.PLATINO_YN, locCopyPlanArgs.TOPlanSet(sourcenumber).PLATINO_YN, True)
            End If

            If locCopyPlanArgs.SectsSelected("SECT_B") Then
                ' BCatsSelected ends with ";", so Split leaves an empty last item, and the loop
                ' stops one short of UBound to skip it. Example: "01;07;" gives {"01","07",""},
                ' and i runs from 0 to 1.
                sjoin = Split(n.BCatsSelected, ";")

                For i = 0 To UBound(sjoin) - 1

                    ' CInt then Str then Trim strips the leading zero, so "07" becomes "7". This
                    ' matches column suffixes such as STATUS_B7.
                    Clear_WKB_Auth_Refer_Fields(Trim(target_qid & ""), locCopyPlanArgs.FROMPlanInfo.PlanType, locCopyPlanArgs.TOPlanSet(sourcenumber).PlanType, Trim(Str(CInt(sjoin(i) & ""))))

                    Clear_WKB_MSADemo_AMO_Mandatory_Fields(locCopyPlanArgs.FROMPlanInfo.QID, Trim(target_qid & ""), locCopyPlanArgs.FROMPlanInfo.PlanType, locCopyPlanArgs.TOPlanSet(sourcenumber).PlanType, Trim(Str(CInt(sjoin(i) & ""))))

                    Clear_WKB_RPPO_Deductible_Fields(locCopyPlanArgs.FROMPlanInfo.QID, Trim(target_qid & ""), locCopyPlanArgs.FROMPlanInfo.PlanType, locCopyPlanArgs.TOPlanSet(sourcenumber).PlanType, Trim(Str(CInt(sjoin(i) & ""))))

                    Clear_WKB_Custom_Fields(Trim(target_qid & ""), locCopyPlanArgs.FROMPlanInfo.PlanType, locCopyPlanArgs.TOPlanSet(sourcenumber).Plantype, Trim(Str(CInt(sjoin(i) & ""))), locCopyPlanArgs.FROMPlanInfo.PartD_YN, locCopyPlanArgs.TOPlanSet(sourcenumber).PartD_YN, locCopyPlanArgs.FROMPlanInfo.SpecialNeedsType, locCopyPlanArgs.TOPlanSet(sourcenumber).SpecialNeedsType)
                    ' For the listed categories, when the target's StandardBid_B is not "1",
                    ' STATUS_Bn moves from '3' to '2' only on rows where STATUS_D is also '3'.
                    If (InStr(";1;2;4;6;7;8;11;12;15;", ";" & Trim(Str(CInt(sjoin(i) & ""))) & ";") > 0) And locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_B <> "1" Then Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "PBP", " Status_b" & Trim(Str(CInt(sjoin(i) & ""))) & " = '3' and status_d='3' and QID = '" & target_qid & "'", "STATUS_B" & Trim(Str(CInt(sjoin(i) & ""))), "2")
                    ' The string result is compared with the integer 13 through VB conversion, so
                    ' "13" matches. A special-needs type change then resets C and D to '2' unless
                    ' the target's standard bid is "1" or the status is already '1'.
                    If Trim(Str(CInt(sjoin(i) & ""))) = 13 And locCopyPlanArgs.FROMPlanInfo.SpecialNeedsType <> locCopyPlanArgs.TOPlanSet(sourcenumber).SpecialNeedsType Then
                        If locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_C <> "1" Then Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "pbp", "qid = '" & target_qid & "' and Status_c <> '1' ", "status_c", "2")
                        If locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_D <> "1" Then Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "pbp", "qid = '" & target_qid & "' and Status_d <> '1'", "status_d", "2")
                    End If
                    ' For category 14 with a special-needs change, a '3' STATUS_B14 becomes '2',
                    ' and a '4' STATUS_A becomes '3'.
                    If Trim(Str(CInt(sjoin(i) & ""))) = 14 And locCopyPlanArgs.FROMPlanInfo.SpecialNeedsType <> locCopyPlanArgs.TOPlanSet(sourcenumber).SpecialNeedsType Then
                        Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "pbp", "qid = '" & target_qid & "' and Status_b14 = '3'", "status_b14", "2")
                        Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, "pbp", "qid = '" & target_qid & "' and Status_a = '4'", "status_a", "3")
                    End If
                Next
            End If

            ' The MSA/Demo AMO clear receives "C" as its category when any C section is copied.
            ' Each selected C part then gets its own custom-field clear, keyed by "OON", "POS" or
            ' "US".
            If locCopyPlanArgs.SectsSelected("SECT_C_OON") Or locCopyPlanArgs.SectsSelected("SECT_C_POS") Or locCopyPlanArgs.SectsSelected("SECT_C_VT_US") Then
                Clear_WKB_MSADemo_AMO_Mandatory_Fields(locCopyPlanArgs.FROMPlanInfo.QID, Trim(target_qid & ""), locCopyPlanArgs.FROMPlanInfo.PlanType, locCopyPlanArgs.TOPlanSet(sourcenumber).Plantype, "C")
                If locCopyPlanArgs.SectsSelected("SECT_C_OON") Then
                    Clear_WKC_Custom_Fields(Trim(target_qid & ""), locCopyPlanArgs.FROMPlanInfo.PlanType, locCopyPlanArgs.TOPlanSet(sourcenumber).Plantype, "OON", locCopyPlanArgs.FROMPlanInfo.NetworkFlag, locCopyPlanArgs.TOPlanSet(sourcenumber).NetworkFlag)
                End If
                If locCopyPlanArgs.SectsSelected("SECT_C_POS") Then
                    Clear_WKC_Custom_Fields(Trim(target_qid & ""), locCopyPlanArgs.FROMPlanInfo.PlanType, locCopyPlanArgs.TOPlanSet(sourcenumber).Plantype, "POS", locCopyPlanArgs.FROMPlanInfo.NetworkFlag, locCopyPlanArgs.TOPlanSet(sourcenumber).NetworkFlag)
                End If
                If locCopyPlanArgs.SectsSelected("SECT_C_VT_US") Then
                    Clear_WKC_Custom_Fields(Trim(target_qid & ""), locCopyPlanArgs.FROMPlanInfo.PlanType, locCopyPlanArgs.TOPlanSet(sourcenumber).Plantype, "US", locCopyPlanArgs.FROMPlanInfo.NetworkFlag, locCopyPlanArgs.TOPlanSet(sourcenumber).NetworkFlag)
                End If
            End If

            ' Runs again here, after the C clears, so D is reconciled against the target's final C
            ' data.
            If locCopyPlanArgs.SectsSelected("SECT_D") Then
                'finnish reconciling some fields in section d based on target plantype but egwp
                basPBPDataIntegrity.ReconcileSectionDWithPlanType(locCopyPlanArgs.FROMPlanInfo.PlanType, locCopyPlanArgs.TOPlanSet(sourcenumber).Plantype, locCopyPlanArgs.FROMPlanInfo.NetworkFlag, topCollection, target_qid, locCopyPlanArgs.FROMPlanInfo.PBP_C_POS_BENDESC_AMO, locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_D)
                basPBPDataIntegrity.Clear_WKD_Custom_Fields(Trim(target_qid & ""), locCopyPlanArgs.FROMPlanInfo.PlanType, locCopyPlanArgs.TOPlanSet(sourcenumber).Plantype, locCopyPlanArgs.FROMPlanInfo.NetworkFlag, locCopyPlanArgs.TOPlanSet(sourcenumber).NetworkFlag, locCopyPlanArgs.FROMPlanInfo.PlanCovCrit, locCopyPlanArgs.TOPlanSet(sourcenumber).PlanCovCrit)
            End If

            If locCopyPlanArgs.SectsSelected("SECT_RX") Then
                Clear_WKRx_Custom_Fields(Trim(target_qid & ""), locCopyPlanArgs.FROMPlanInfo.PlanType, locCopyPlanArgs.TOPlanSet(sourcenumber).Plantype, locCopyPlanArgs.TOPlanSet(sourcenumber).PLATINO_FLAG, True)
            End If

            ' Runs for every target, whatever sections are selected. It receives the B selection,
            ' the B category list and the OON selection.
            Clear_WKC_B_AMO_OONCat_Fields(Trim(target_qid & ""), locCopyPlanArgs.SectsSelected("SECT_B"), n.BCatsSelected, locCopyPlanArgs.SectsSelected("SECT_C_OON"))

            Dim rs_pbp As DataSet, rs_pbpmrx As DataSet
            ' Plan-type synchronization runs only when plan type, Part D flag, network flag or any
            ' of the three standard bids differs between source and target.
            If locCopyPlanArgs.FROMPlanInfo.PlanType <> locCopyPlanArgs.TOPlanSet(sourcenumber).Plantype Or locCopyPlanArgs.FROMPlanInfo.PartD_YN <> locCopyPlanArgs.TOPlanSet(sourcenumber).PartD_YN Or locCopyPlanArgs.FROMPlanInfo.NetworkFlag <> locCopyPlanArgs.TOPlanSet(sourcenumber).NetworkFlag Or locCopyPlanArgs.FROMPlanInfo.StandardBid_B <> locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_B Or locCopyPlanArgs.FROMPlanInfo.StandardBid_C <> locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_C Or locCopyPlanArgs.FROMPlanInfo.StandardBid_D <> locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_D Then

                worker.ReportProgress(prog_count, "Synchronizing copied data with plan type for " & target_qid & "...this could take some time, please wait")

                sql = "SELECT * FROM PBP WHERE qid = '" & Trim(target_qid & "") & "'"
                rs_pbp = Transaction.OpenRecordset(sql, basPBPShare.PBPDataConn)
                sql = "SELECT * FROM pbpmrx WHERE qid = '" & Trim(target_qid & "") & "'"
                rs_pbpmrx = Transaction.OpenRecordset(sql, basPBPShare.PBPDataConn)
                If locCopyPlanArgs.SectsSelected("SECT_A") Then
                    ' When A is copied and any standard bid differs, each differing bid is
                    ' recomputed. Bids that match are left Nothing and are written as Nothing onto
                    ' the target plan object below.
                    If (locCopyPlanArgs.FROMPlanInfo.StandardBid_B <> locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_B) Or (locCopyPlanArgs.FROMPlanInfo.StandardBid_C <> locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_C) Or (locCopyPlanArgs.FROMPlanInfo.StandardBid_D <> locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_D) Then
                        newstdbid_B = Nothing
                        newstdbid_C = Nothing
                        newstdbid_d = Nothing
                        ' A new bid of "1" requires the source bid to be "1", the target bid not
                        ' "1", and the target plan type outside the excluded set. Example: source
                        ' C "1", target C "2", plantype "01" gives "1"; plantype "07" gives "2".
                        If locCopyPlanArgs.FROMPlanInfo.StandardBid_C <> locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_C Then
                            '1, source block 1, and not drug only plan
                            If (locCopyPlanArgs.FROMPlanInfo.StandardBid_C = "1") And locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_C <> "1" And Not (";07;20;29;30;32;48;49;".Contains(locCopyPlanArgs.TOPlanSet(sourcenumber).plantype) Or locCopyPlanArgs.TOPlanSet(sourcenumber).plantype = "18" And locCopyPlanArgs.TOPlanSet(sourcenumber).egwp = "1" Or ";09;40;08;".Contains(locCopyPlanArgs.TOPlanSet(sourcenumber).plantype) And locCopyPlanArgs.TOPlanSet(sourcenumber).networkflag = "2") Then
                                newstdbid_C = "1"
                            Else
                                newstdbid_C = "2"
                            End If
                        End If
                        If locCopyPlanArgs.FROMPlanInfo.StandardBid_B <> locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_B Then
                            '1, source block 1 and not drug only prob hosp base
                            If (locCopyPlanArgs.FROMPlanInfo.StandardBid_B = "1") And locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_B <> "1" And Not (";07;20;29;30;32;48;49;".Contains(locCopyPlanArgs.TOPlanSet(sourcenumber).plantype) Or locCopyPlanArgs.TOPlanSet(sourcenumber).plantype = "18" And locCopyPlanArgs.TOPlanSet(sourcenumber).egwp = "1") Then
                                newstdbid_B = "1"
                            Else
                                newstdbid_B = "2"
                            End If
                        End If
                        If locCopyPlanArgs.FROMPlanInfo.StandardBid_D <> locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_D Then
                            '1, source 1 and not injectable only
                            If (locCopyPlanArgs.FROMPlanInfo.StandardBid_D = "1") And locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_D <> "1" And Not (";20;29;30;32;07;04;31;44;47;48;49;".Contains(locCopyPlanArgs.TOPlanSet(sourcenumber).plantype) Or locCopyPlanArgs.TOPlanSet(sourcenumber).plantype = "18" And locCopyPlanArgs.TOPlanSet(sourcenumber).egwp = "1") Then
                                newstdbid_d = "1"
                            Else
                                newstdbid_d = "2"
                            End If
                        End If
                    Else
                        newstdbid_B = locCopyPlanArgs.FROMPlanInfo.StandardBid_B
                        newstdbid_C = locCopyPlanArgs.FROMPlanInfo.StandardBid_C
                        newstdbid_d = locCopyPlanArgs.FROMPlanInfo.StandardBid_D
                    End If

                    ' These assignments change the shared TOPlanSet entry, so later calls for this
                    ' target, including LoadPlanOptions and history, see the new bids.
                    locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_B = newstdbid_B
                    locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_C = newstdbid_C
                    locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_D = newstdbid_d

                    ' Saves the source bids, blanks those whose sections are not being copied so
                    ' that HPMSSynchPlanTypes treats them as absent, and then restores them. The
                    ' restore is required because FROMPlanInfo is reused for the next target.
                    Dim bb4 As String = locCopyPlanArgs.FROMPlanInfo.StandardBid_B
                    Dim cc4 As String = locCopyPlanArgs.FROMPlanInfo.StandardBid_C
                    Dim dd4 As String = locCopyPlanArgs.FROMPlanInfo.StandardBid_D

                    If Not locCopyPlanArgs.SectsSelected("SECT_B") Then locCopyPlanArgs.FROMPlanInfo.StandardBid_B = Nothing
                    If Not locCopyPlanArgs.SectsSelected("SECT_C_OON") And Not locCopyPlanArgs.SectsSelected("SECT_C_POS") And Not locCopyPlanArgs.SectsSelected("SECT_C_VT_US") Then locCopyPlanArgs.FROMPlanInfo.StandardBid_C = Nothing
                    If Not locCopyPlanArgs.SectsSelected("SECT_D") Then locCopyPlanArgs.FROMPlanInfo.StandardBid_D = Nothing

                    'Target PBP record ss1
                    HPMSSynchPlanTypes(rs_pbp, "COPYPLAN_A", 0, locCopyPlanArgs.FROMPlanInfo, locCopyPlanArgs.TOPlanSet(sourcenumber))

                    locCopyPlanArgs.FROMPlanInfo.StandardBid_B = bb4
                    locCopyPlanArgs.FROMPlanInfo.StandardBid_C = cc4
                    locCopyPlanArgs.FROMPlanInfo.StandardBid_D = dd4
                Else
                    'most copy operations will follow this path.  if there isn't a change in the StandardBids between source/dest plan, then just sync
                    'target PBP record ss1
                    HPMSSynchPlanTypes(rs_pbp, "COPYPLAN", 0, locCopyPlanArgs.FROMPlanInfo, locCopyPlanArgs.TOPlanSet(sourcenumber))

                    ' On this path D is reconciled again after synchronization, using the target's
                    ' unchanged StandardBid_D.
                    basPBPDataIntegrity.ReconcileSectionDWithPlanType(locCopyPlanArgs.FROMPlanInfo.PlanType, locCopyPlanArgs.TOPlanSet(sourcenumber).Plantype, locCopyPlanArgs.FROMPlanInfo.NetworkFlag, topCollection, target_qid, locCopyPlanArgs.FROMPlanInfo.PBP_C_POS_BENDESC_AMO, locCopyPlanArgs.TOPlanSet(sourcenumber).StandardBid_D)
                End If
                rs_pbp.Dispose()
                rs_pbpmrx.Dispose()
            End If

            worker.ReportProgress(prog_count, "Setting plan completion status for " & target_qid)
            ' Refreshes the shared CurrentPlanOptions with the target's options, which by now
            ' include any standard bids changed above, before the target's completion status is
            ' set.
            CurrentPlanOptions = basPBPDataIntegrity.LoadPlanOptions(locCopyPlanArgs.TOPlanSet(sourcenumber))
            basPBPShare.SetPBPPlanCompletionStatus(target_qid, True)

            'record history for all plans
            o_startTime = Now
            ' All history entries for one target share the o_startTime captured just above. Each
            ' entry names the source QID and the name saved from ABSTRAID.
            worker.ReportProgress(prog_count, "Adding history entries for " & target_qid)
            If locCopyPlanArgs.SectsSelected("SECT_A") Then
                AddHistory(target_qid, "A copied from " & locCopyPlanArgs.FROMPlanInfo.QID & " (" & temp_planname & ")", "A", CurrentUser, o_startTime)
            End If

            If locCopyPlanArgs.SectsSelected("SECT_B") Then
                ' Checks categories 1 to 20 as zero-padded codes followed by ";". Example: 7
                ' becomes "07", which matches "07;" but not "17;", and adds a "B07" history entry.
                For hist_counter = 1 To 20
                    modelname = Trim(Str(hist_counter))
                    If Len(modelname) = 1 Then modelname = "0" & modelname
                    If InStr(locCopyPlanArgs.BCatsSelected, modelname & ";") > 0 Then
                        sectionlist = "B" & modelname
                        AddHistory(target_qid, sectionlist & " copied from " & locCopyPlanArgs.FROMPlanInfo.QID & " (" & temp_planname & ")", sectionlist, CurrentUser, o_startTime)
                    End If
                Next
            End If

            If locCopyPlanArgs.SectsSelected("SECT_C_OON") Then
                AddHistory(target_qid, "C-OON copied from " & locCopyPlanArgs.FROMPlanInfo.QID & " (" & temp_planname & ")", "C", CurrentUser, o_startTime)
            End If

            If locCopyPlanArgs.SectsSelected("SECT_C_POS") Then
                AddHistory(target_qid, "C-POS copied from " & locCopyPlanArgs.FROMPlanInfo.QID & " (" & temp_planname & ")", "C", CurrentUser, o_startTime)
            End If

            If locCopyPlanArgs.SectsSelected("SECT_C_VT_US") Then
                AddHistory(target_qid, "C-V/T-US copied from " & locCopyPlanArgs.FROMPlanInfo.QID & " (" & temp_planname & ")", "C", CurrentUser, o_startTime)
            End If

            If locCopyPlanArgs.SectsSelected("SECT_D") Then
                AddHistory(target_qid, "D copied from " & locCopyPlanArgs.FROMPlanInfo.QID & " (" & temp_planname & ")", "D", CurrentUser, o_startTime)
            End If

            If locCopyPlanArgs.SectsSelected("SECT_RX") Then
                AddHistory(target_qid, "Rx copied from " & locCopyPlanArgs.FROMPlanInfo.QID & " (" & temp_planname & ")", "RX", CurrentUser, o_startTime)

                'cleanup the Rx SSM status code fields based on RxD options set
                basPBPDataIntegrity.CleanupRxPartDModelSSMStatus(target_qid)

            End If

        Next

        ' Runs after every target is done or after cancellation. It releases references, runs
        ' CleanupPlanCopy, and reports a completion or cancellation message at 100 percent.
        locCopyPlanArgs = Nothing
        topCollection = Nothing
        basPBPDataIntegrity.CleanupPlanCopy()

        If e.Cancel = False Then
            worker.ReportProgress(100, "Copy complete!")
        Else
            worker.ReportProgress(100, "Copy cancelled!")
        End If
        Transaction.CloseOpenAdapters()
        Return Nothing

' Error handler for ExecutePlanCopy. Both branches resume at the statement after the one that
' failed.
L2:
        If basMain.ShowErrors Then
            Resume Next
            Share.MsgBox("Error in ExecutePlanCopy:  " & Err.Description)
            fields_collection = Nothing
            topCollection = Nothing
        Else
            Resume Next
        End If

        Transaction.CloseOpenAdapters()
        Return Nothing
    End Function

    ''' <summary>
    ''' Replaces the target's rows in one multi-row table. It deletes the target's rows, inserts one
    ''' row per source row holding only the key columns, then fills the other columns with UPDATE
    ''' statements keyed by hvsql. locParm, when given, narrows both the DELETE and the source
    ''' SELECT.
    ''' </summary>
    Private Sub CopyGroupData(ByRef inDestTable As String, ByVal locFromQID As String, ByVal locToQID As String, Optional ByVal locParm As String = Nothing)
        Dim sql As String
        Dim rs_grp As DataSet
        Dim rs_tempgrpcopy As DataSet = Nothing
        Dim k As Integer, j As Integer
        Dim ndx As String
        Dim localinsertcolumnnames As String
        Dim localvaluecolumnnames As String
        Dim hvsql As String = Nothing
        Dim updatesql As String = Nothing
        Dim localcounter As Integer = 0

        On Error GoTo L7

        If locParm = Nothing Then
            sql = "DELETE FROM " & inDestTable & " WHERE QID = '" & locToQID & "'"
        Else
            sql = "DELETE FROM " & inDestTable & " WHERE QID = '" & locToQID & "' AND " & locParm
        End If

        ' Errors from the DELETE are ignored so that copying still proceeds. The jump handler is
        ' restored straight after.
        On Error Resume Next
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)
        On Error GoTo L7

        If locParm = Nothing Then
            rs_grp = Transaction.OpenRecordset("SELECT * FROM " & inDestTable & " WHERE QID = '" & locFromQID & "'", basPBPShare.PBPDataConn)
        Else
            rs_grp = Transaction.OpenRecordset("SELECT * FROM " & inDestTable & " WHERE QID = '" & locFromQID & "' AND " & locParm, basPBPShare.PBPDataConn)
        End If
        ' ndx carries the current row's PBP_D_OPT_IDENTIFIER for the SQUISHID value. It is set
        ' when that column is reached, so SQUISHID picks up the current row's identifier only if
        ' that column comes earlier in column order.
        ndx = Nothing

        If rs_grp.Tables("BASE").Rows.Count > 0 Then
            ' This second SELECT is used only for its column list. Both queries are SELECT *, so
            ' column index k refers to the same column in rs_grp.
            sql = "SELECT * FROM " & inDestTable & " WHERE QID = '" & locFromQID & "'"
            rs_tempgrpcopy = Transaction.OpenRecordset(sql, basPBPShare.PBPDataConn)
            For j = 0 To rs_grp.Tables("BASE").Rows.Count - 1
                With rs_grp.Tables("BASE").Rows(j)
                    ' Chooses the key columns for each table. localinsertcolumnnames and
                    ' localvaluecolumnnames form the INSERT, and hvsql is the WHERE clause that
                    ' identifies the newly inserted target row in every later UPDATE.
                    Select Case inDestTable
                        Case "PBPMRX_T"
                            localinsertcolumnnames = "QID,MRX_TIER_BENEFIT_TYPE,MRX_TIER_TYPE_ID,MRX_TIER_ID"
                            localvaluecolumnnames = "'" & locToQID & "','" & EscapeSqlText(.Item("MRX_TIER_BENEFIT_TYPE")) _
                                & "','" & EscapeSqlText(.Item("MRX_TIER_TYPE_ID")) & "','" & EscapeSqlText(.Item("MRX_TIER_ID")) & "'"
                            hvsql = "QID = '" & locToQID & "' AND MRX_TIER_BENEFIT_TYPE = '" & EscapeSqlText(.Item("MRX_TIER_BENEFIT_TYPE")) _
                                & "' AND MRX_TIER_TYPE_ID = '" & EscapeSqlText(.Item("MRX_TIER_TYPE_ID")) _
                                & "' AND MRX_TIER_ID = '" & EscapeSqlText(.Item("MRX_TIER_ID")) & "'"
                        Case "PBPMRX_P"
                            localinsertcolumnnames = "QID,MRX_TIER_POST_BENEFIT_TYPE,MRX_TIER_POST_TYPE_ID,MRX_TIER_POST_ID"
                            localvaluecolumnnames = "'" & locToQID & "','" & EscapeSqlText(.Item("MRX_TIER_POST_BENEFIT_TYPE")) _
                                & "','" & EscapeSqlText(.Item("MRX_TIER_POST_TYPE_ID")) & "','" & EscapeSqlText(.Item("MRX_TIER_POST_ID")) & "'"
                            hvsql = "QID = '" & locToQID & "' AND MRX_TIER_POST_BENEFIT_TYPE = '" & EscapeSqlText(.Item("MRX_TIER_POST_BENEFIT_TYPE")) _
                                & "' AND MRX_TIER_POST_TYPE_ID = '" & EscapeSqlText(.Item("MRX_TIER_POST_TYPE_ID")) _
                                & "' AND MRX_TIER_POST_ID = '" & EscapeSqlText(.Item("MRX_TIER_POST_ID")) & "'"
                        Case "PBPC_OON"
                            localinsertcolumnnames = "QID,PBP_C_OON_OUTPT_GROUP_NUM_ID"
                            localvaluecolumnnames = "'" & locToQID & "','" & EscapeSqlText(.Item("PBP_C_OON_OUTPT_GROUP_NUM_ID")) & "'"
                            hvsql = " QID = '" & locToQID & "' AND PBP_C_OON_OUTPT_GROUP_NUM_ID = '" & EscapeSqlText(.Item("PBP_C_OON_OUTPT_GROUP_NUM_ID")) & "'"
                        Case "PBPC_POS"
                            localinsertcolumnnames = "QID,PBP_C_POS_OUTPT_GROUP_NUM_ID"
                            localvaluecolumnnames = "'" & locToQID & "','" & EscapeSqlText(.Item("PBP_C_POS_OUTPT_GROUP_NUM_ID")) & "'"
                            hvsql = " QID = '" & locToQID & "' AND PBP_C_POS_OUTPT_GROUP_NUM_ID = '" & EscapeSqlText(.Item("PBP_C_POS_OUTPT_GROUP_NUM_ID")) & "'"
                        Case "PBPD_OPT"
                            localinsertcolumnnames = "QID,PBP_D_OPT_IDENTIFIER"
                            localvaluecolumnnames = "'" & locToQID & "','" & EscapeSqlText(.Item("PBP_D_OPT_IDENTIFIER")) & "'"
                            hvsql = " QID = '" & locToQID & "' AND PBP_D_OPT_IDENTIFIER = '" & EscapeSqlText(.Item("PBP_D_OPT_IDENTIFIER")) & "'"
                        Case "PBPD_OON"
                            localinsertcolumnnames = "QID,PBP_D_OPT_OON_IDENTIFIER,PBP_D_OPT_OON_TYPE_ID,PBP_D_OPT_OON_CAT_ID"
                            localvaluecolumnnames = "'" & locToQID & "','" & EscapeSqlText(.Item("PBP_D_OPT_OON_IDENTIFIER")) _
                                    & "','" & EscapeSqlText(.Item("PBP_D_OPT_OON_TYPE_ID")) & "','" & EscapeSqlText(.Item("PBP_D_OPT_OON_CAT_ID")) & "'"
                            hvsql = " QID = '" & locToQID & "' AND PBP_D_OPT_OON_IDENTIFIER = '" & EscapeSqlText(.Item("PBP_D_OPT_OON_IDENTIFIER")) & "' AND PBP_D_OPT_OON_TYPE_ID = '" & EscapeSqlText(.Item("PBP_D_OPT_OON_TYPE_ID")) & "' AND PBP_D_OPT_OON_CAT_ID = '" & EscapeSqlText(.Item("PBP_D_OPT_OON_CAT_ID")) & "'"
                        Case Else
                            ' InStr returns a position, which VB treats as True when non-zero. Any
                            ' table whose name contains "STEP" is keyed on PBP_D_OPT_IDENTIFIER in
                            ' the same way as PBPD_OPT.
                            If InStr(inDestTable, "STEP") Then
                                localinsertcolumnnames = "QID,PBP_D_OPT_IDENTIFIER"
                                localvaluecolumnnames = "'" & locToQID & "','" & EscapeSqlText(.Item("PBP_D_OPT_IDENTIFIER")) & "'"
                                hvsql = " QID = '" & locToQID & "' AND PBP_D_OPT_IDENTIFIER = '" & EscapeSqlText(.Item("PBP_D_OPT_IDENTIFIER")) & "'"
                            Else
                                ' Tables with no case of their own insert only QID and do not set
                                ' hvsql here.
                                localinsertcolumnnames = "QID"
                                localvaluecolumnnames = "'" & locToQID & "'"
                            End If
                    End Select

                    sql = "INSERT INTO " & inDestTable & "(" & localinsertcolumnnames & ") VALUES(" & localvaluecolumnnames & ")"
                    Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)

                    For k = 0 To rs_tempgrpcopy.Tables("BASE").Columns.Count - 1
                        If rs_tempgrpcopy.Tables("BASE").Columns.Item(k).ColumnName = "PBP_D_OPT_IDENTIFIER" Then ndx = Trim(.Item(k) & "")
                        ' This is a substring test, so a column is skipped when its name appears
                        ' anywhere in the key list. For example, QID and every key column are
                        ' skipped because the INSERT already set them.
                        If (InStr(localinsertcolumnnames, rs_tempgrpcopy.Tables("BASE").Columns.Item(k).ColumnName) > 0) Then
                            'do nothing
                        ElseIf rs_tempgrpcopy.Tables("BASE").Columns.Item(k).ColumnName = "SQUISHID" Then
                            ' SQUISHID is rebuilt as the trimmed target QID followed by the option
                            ' identifier. Example: "ABCDE001002" with identifier "1" gives
                            ' "ABCDE0010021".
                            Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, inDestTable, hvsql, "SQUISHID", Trim(locToQID) & ndx)
                        Else
                            ' NOTES columns are written one at a time through SaveSQLToDBRaw,
                            ' outside the batch. An empty value is written as Nothing.
                            If InStr(rs_tempgrpcopy.Tables("BASE").Columns.Item(k).ColumnName, "NOTES") > 0 Then
                                If rs_grp.Tables("BASE").Rows(j).Item(k) & "" = Nothing Then
                                    Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, inDestTable, hvsql, rs_tempgrpcopy.Tables("BASE").Columns.Item(k).ColumnName, Nothing)
                                Else
                                    Transaction.SaveSQLToDBRaw(basPBPShare.PBPDataConn, inDestTable, hvsql, rs_tempgrpcopy.Tables("BASE").Columns.Item(k).ColumnName, .Item(k))
                                End If
                            Else

                                localcounter = localcounter + 1
                                If rs_grp.Tables("BASE").Rows(j).Item(k) & "" = Nothing Then
                                    updatesql = updatesql & rs_tempgrpcopy.Tables("BASE").Columns.Item(k).ColumnName & " = Null,"
                                Else
                                    updatesql = updatesql & rs_tempgrpcopy.Tables("BASE").Columns.Item(k).ColumnName _
                                        & " = '" & Replace((.Item(k)), "'", "''") & "',"
                                End If
                            End If
                        End If
                        ' Same 125-pair batching as the main field loop, applied to each copied
                        ' row.
                        If localcounter >= 125 Then
                            sql = "UPDATE " & inDestTable & " SET " & Mid(updatesql, 1, Len(updatesql) - 1) & " WHERE " & hvsql
                            Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)
                            updatesql = Nothing
                            localcounter = 0
                        End If
                    Next
                    ' Writes any remaining pairs for this row, then resets the buffer so the next
                    ' row starts empty.
                    If updatesql <> Nothing Then
                        sql = "UPDATE " & inDestTable & " SET " & Mid(updatesql, 1, Len(updatesql) - 1) & " WHERE " & hvsql
                        Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)
                    End If
                    updatesql = Nothing
                End With
            Next
            rs_tempgrpcopy.Dispose()
        End If
        rs_grp.Dispose()
        Exit Sub
' When ShowErrors is on, the message is shown and the sub ends. When it is off, execution resumes
' at the next statement.
L7:
        If basMain.ShowErrors Then
            Share.MsgBox("Error in CopyGroupData:  " & Err.Description)
        Else
            Resume Next
        End If
    End Sub

    ''' <summary>
    ''' Appending "" turns Nothing or DBNull into "", and single quotes are doubled for SQL text.
    ''' Example: O'Neil becomes O''Neil.
    ''' </summary>
    Private Function EscapeSqlText(ByVal value As Object) As String
        Return Replace(value & "", "'", "''")
    End Function

    ''' <summary>
    ''' Gets a two-digit B category from a field name, taken from characters 6–8. Example:
    ''' "PBP_B7A_X" gives "7A_", then "7A", then "7", then "07"; "PBP_B14C_X" gives "14". Errors are
    ''' ignored.
    ''' </summary>
    Private Function GetSectionName(ByVal locvar As String) As String
        On Error Resume Next

        Dim gc As String

        gc = Mid(locvar, 6, 3)
        ' Cuts the slice at the first underscore, so "1_X" becomes "1".
        If InStr(gc, "_") > 0 Then gc = Mid(gc, 1, InStr(gc, "_") - 1)
        ' Drops one trailing non-digit, such as the "A" in "7A". Only the last character is
        ' tested.
        If InStr("0123456789", Mid(gc, Len(gc), 1)) = 0 Then gc = Mid(gc, 1, Len(gc) - 1)
        ' Pads single digits so the result matches the two-digit "NN;" entries in BCatsSelected.
        If Len(gc) = 1 Then gc = "0" & gc

        Return gc
    End Function

    ''' <summary>
    ''' Builds locColl from the data dictionary. One row is read per screen and field in screen
    ''' order, and a field is added only when its section or B category is selected in n. The first
    ''' occurrence of a field name is kept, and group-table, VBID, preventcopy and excluded
    ''' edittypes are filtered out.
    ''' </summary>
    Private Sub LoadFieldsCollection(ByRef locColl As Collection, ByRef n As clsPlanCopyArgs)
        Dim Locfield As clsFields
        Dim rs_dict As DataSet = Nothing
        Dim sql As String
        Dim j As Integer
        Dim inpcfile As String = Nothing
        Dim tempstring As String
        Dim sectvar As String = "N"
        Dim locpcfile As String = Nothing

        On Error GoTo L14

        ' The caller's variable is replaced with a new collection, so no fields from a previous
        ' run remain.
        locColl = New Collection

        ' Joins screen sets, screens, views and the master field table. It leaves out STEP screen
        ' sets and edittypes 4 and 21, and orders rows by screen-set, screen and view order.
        sql = "SELECT d.screensetname as screensetname, c.screenname as screenname, b.fieldname as fieldname, a.pcfile as pcfile, a.edittype as edittype, a.preventcopy as preventcopy, a.fieldlen as fieldlen" _
            & " FROM screensets AS d, screenlevel_xwalktest AS c, views AS b, master AS a" _
            & " WHERE d.screensetname = c.screensetname AND d.screensetname NOT LIKE 'STEP%' AND (c.screenname = b.screenname)" _
            & " AND b.fieldname = a.fieldname And a.edittype <> 4 and a.edittype <> 21 ORDER BY d.order, c.order, b.order"
        rs_dict = Transaction.OpenRecordset(sql, basPBPShare.PBPDictConn)

        For j = 0 To rs_dict.Tables("BASE").Rows.Count - 1
            With rs_dict.Tables("BASE").Rows(j)
                ' inpcfile holds the upper-cased field name, which is also the collection key.
                inpcfile = UCase(.Item("fieldname") & "")
                ' Fields that appear on several screens are added only once, from their first row
                ' in the ordered result.
                If locColl.Contains(inpcfile) Then GoTo LITE
                sectvar = "N"
                locpcfile = .Item("pcfile") & ""
                ' These tables are copied whole by the group copy routines, so their fields are
                ' left out of the scalar list.
                If locpcfile = "PBPC_OON" Or locpcfile = "PBPC_POS" Or locpcfile = "PBPD_OPT" Or locpcfile = "PBPMRX_P" Or locpcfile = "PBPMRX_T" Or locpcfile = "PBPD_OON" Or locpcfile.Contains("VBID") Then GoTo LITE
                If .Item("screensetname").CONTAINS("VBID") Then GoTo LITE
                If .Item("edittype") = "4" Or .Item("edittype") = "21" Then GoTo LITE
                ' Rows flagged PreventCopy are never added.
                If .Item("PreventCopy") = True Then GoTo LITE
                If inpcfile = "PBP_D_OPT_SUP_LIST_LBL" Then GoTo LITE


                ' The eighth character of a STATUS_ field picks its section. Example: STATUS_B7
                ' yields "7", padded to "07", which must appear as "07;" in BCatsSelected;
                ' STATUS_RX goes with SECT_RX.
                If UCase(Mid(inpcfile, 1, 7)) = "STATUS_" Then
                    Select Case UCase(Mid(inpcfile, 8, 1))
                        Case "A"
                            If n.SectsSelected("SECT_A") Then sectvar = "Y"
                        Case "B"
                            If n.SectsSelected("SECT_B") Then
                                tempstring = Trim(Mid(inpcfile, 9))
                                If Len(tempstring) = 1 Then tempstring = "0" & tempstring
                                If InStr(n.BCatsSelected, tempstring & ";") <> 0 Then sectvar = "Y"
                            End If
                        Case "C"
                            If n.SectsSelected("SECT_C_OON") Or n.SectsSelected("SECT_C_POS") Or n.SectsSelected("SECT_C_VT_US") Then sectvar = "Y"
                        Case "D"
                            If n.SectsSelected("SECT_D") Then sectvar = "Y"
                        Case "R"
                            If n.SectsSelected("SECT_RX") Then sectvar = "Y"
                    End Select

                ElseIf UCase(Mid(inpcfile, 1, 6)) = "STEPUP" Then
                    If n.SectsSelected("SECT_D") Then sectvar = "Y"
                Else
                    Select Case UCase(Mid(inpcfile, 1, 5))
                        Case "PBP_A"
                            If n.SectsSelected("SECT_A") Then sectvar = "Y"
                        Case "PBP_B"
                            If n.SectsSelected("SECT_B") Then
                                If InStr(n.BCatsSelected, GetSectionName(inpcfile) & ";") > 0 Then sectvar = "Y"
                            End If
                        Case "PBP_C"
                            ' The first nine characters tell C-OON and C-POS apart. Only the
                            ' VT_US_ and VT_GEO prefixes count as C-VT-US; other VT fields are not
                            ' added.
                            Select Case UCase(Mid(inpcfile, 1, 9))
                                Case "PBP_C_OON"
                                    If n.SectsSelected("SECT_C_OON") Then sectvar = "Y"
                                Case "PBP_C_POS"
                                    If n.SectsSelected("SECT_C_POS") Then sectvar = "Y"
                                Case "PBP_C_VT_"
                                    Select Case UCase(Mid(inpcfile, 1, 12))
                                        Case "PBP_C_VT_US_", "PBP_C_VT_GEO"
                                            If n.SectsSelected("SECT_C_VT_US") Then sectvar = "Y"
                                        Case Else
                                    End Select
                            End Select

                        Case "PBP_D"
                            If n.SectsSelected("SECT_D") Then sectvar = "Y"
                        Case Else
                            ' MRX_B_ fields belong to B category 15, while other MRX_ fields
                            ' follow the Rx selection. Any field matching none of the prefixes is
                            ' always added.
                            If UCase(Mid(inpcfile, 1, 6)) = "MRX_B_" Then
                                If (n.SectsSelected("SECT_B")) Then
                                    If InStr(n.BCatsSelected, "15;") > 0 Then sectvar = "Y"
                                End If
                            ElseIf UCase(Mid(inpcfile, 1, 4)) = "MRX_" Then
                                If n.SectsSelected("SECT_RX") Then sectvar = "Y"
                            Else
                                sectvar = "Y"
                            End If

                    End Select

                End If

                If sectvar = "Y" Then
                    Locfield = New clsFields
                    Locfield.fieldname = inpcfile
                    ' And binds tighter than Or. Fields whose names contain "_AMO" are marked as
                    ' AMO fields, except MRX_ALT_DED_AMOUNT, whose name contains "_AMO" only
                    ' through "AMOUNT"; PBP_C_VT_US_MO is also marked.
                    If InStr(inpcfile, "_AMO") > 0 And inpcfile <> "MRX_ALT_DED_AMOUNT" Or inpcfile = "PBP_C_VT_US_MO" Then
                        Locfield.Is_OptSup_AMO_Field = True
                    End If
                    Locfield.pcfile = (.Item("pcfile") & "")
                    Locfield.PreventCopy = .Item("PreventCopy")
                    Locfield.ScreenSetName = .Item("ScreenSetName") & ""
                    Locfield.ScreenName = .Item("ScreenName") & ""
                    Locfield.edittype = .Item("edittype")
                    Locfield.FieldLen = .Item("FieldLen")
                    Locfield.CopyThisField = sectvar
                    ' Keyed by field name, so later lookups such as fields_collection("STATUS_C")
                    ' work.
                    locColl.Add(Locfield, Locfield.fieldname)
                    Locfield = Nothing
                End If
LITE:
            End With
        Next
        rs_dict.Dispose()
        Exit Sub
' Both paths resume at the next statement, so a bad dictionary row is skipped and loading
' continues.
L14:
        If basMain.ShowErrors Then
            Resume Next
        End If
        Resume Next
    End Sub

    ''' <summary>
    ''' Builds the OSB collections and loads the given plan's current values into them. The result
    ''' is used as OptSup_coll, whose items carry fieldname, value, value2 and ValueChanged.
    ''' </summary>
    Function Build_OptSup_AMO_Value_Collection(ByVal qid As String) As Collection
        Dim OSB As New clsOSB
        OSB.Build_OSB_Collections()
        OSB.Update_OSB_Collection((qid))
        Build_OptSup_AMO_Value_Collection = OSB.OSB_Collection
    End Function

    ''' <summary>
    ''' Records a source value against the target's existing AMO value for one field. A field
    ''' missing from the collection raises an error, and Resume Next then leaves the sentinel in
    ''' place.
    ''' </summary>
    Sub Build_OptSup_AMO_Change(ByRef OptSupColl As Collection, ByVal fieldname As String, ByVal new_value As String)
        'See if the value of the AMO key field has changed
        On Error Resume Next
        Dim old_value As String = "zebra"
        old_value = OptSupColl(fieldname).value
        ' The sentinel is still present when the lookup failed, so fields not tracked in
        ' OptSupColl are ignored.
        If old_value <> "zebra" Then
            ' ValueChanged is set only when a value moves between "3" and either "" or "2", in
            ' either direction. Example: "3" to "2" counts; "1" to "3" does not.
            If old_value = "3" And (new_value = "" Or new_value = "2") Then
                OptSupColl(fieldname).ValueChanged = True
            ElseIf new_value = "3" And (old_value = "" Or old_value = "2") Then
                OptSupColl(fieldname).ValueChanged = True
            End If
            ' value2 always receives the source value, even when ValueChanged stays False. The
            ' status check compares value2 with value.
            OptSupColl(fieldname).value2 = new_value
        End If
    End Sub

    ''' <summary>
    ''' Walks OptSupColl and returns True when an AMO difference should move STATUS_D. Any changed C
    ''' item returns True at once. Other sections are judged per group of adjacent items with the
    ''' same section letter, so items of one section must be next to each other.
    ''' </summary>
    Function SectionD_OpSup_Status_Change(ByVal OptSupColl As Collection) As Boolean
        'compare the amo value from the selected source plan and existing new plan and see if 
        'that difference would cause a section D Status Change to 3 = in review
        Dim i As Integer
        Dim amo_section As String = "" 'c or d
        Dim last_amo_section As String = ""
        Dim src_v As Boolean = False
        Dim dst_src As Boolean = False
        Dim dst_dst As Boolean = False
        On Error GoTo L0
        SectionD_OpSup_Status_Change = False

        For i = 1 To OptSupColl.Count
            ' The section letter is the text between the fifth character and the next underscore.
            ' Example: "PBP_D_X_AMO" gives "D_X_AMO", then "D".
            amo_section = Mid(OptSupColl(i).fieldname, 5, 999)
            amo_section = Mid(amo_section, 1, InStr(amo_section, "_") - 1)
            ' At each section boundary, the finished group returns True if any item in it changed
            ' and exactly one of the two value sets contains a "3".
            If amo_section <> last_amo_section And last_amo_section <> "" Then
                If src_v Then
                    If dst_src <> dst_dst Then
                        SectionD_OpSup_Status_Change = True
                        Exit Function
                    End If
                End If
                'reset these after each section is done
                src_v = False
                dst_src = False
                dst_dst = False
            End If
            If amo_section = "C" Then
                If OptSupColl(i).ValueChanged = True Then
                    SectionD_OpSup_Status_Change = True
                    Exit Function
                End If
            Else
                ' src_v notes a crossing change in this group. dst_src records whether any target
                ' value is "3", and dst_dst whether any source value is "3".
                If OptSupColl(i).ValueChanged = True Then src_v = True

                If OptSupColl(i).value = "3" Then dst_src = True
                If OptSupColl(i).value2 = "3" Then dst_dst = True

            End If
            last_amo_section = amo_section
        Next
        ' Applies the same test to the last group, which has no following boundary to trigger it.
        If src_v AndAlso dst_src <> dst_dst Then
            SectionD_OpSup_Status_Change = True
        End If

        Exit Function
' With ShowErrors on, the message is shown and the function returns its current result. Otherwise
' execution resumes at the next statement.
L0:

        If basMain.ShowErrors Then
            Share.MsgBox("Error in SectionD_OpSup_Status_Change:  " & Err.Description)

        Else
            Resume Next
        End If

        Exit Function
    End Function

    Function SectionD_Stepup_Status_Change(ByVal qid As String, ByRef n As clsPlanCopyArgs) As Boolean
        'compare the stepup table values from the selected source plan and existing new plan and see if 
        'that difference would cause a section D Status Change to 3 = in review
        Dim tagNames() As String = New String() {"07", "07", "10", "16", "16", "17", "17", "18", "18"}

        ' Matched by position with tagNames, so both arrays must keep the same order and length.
        ' Categories 07, 16, 17 and 18 each map to two tables.
        Dim stepupTables() As String = New String() {"STEP7B", "STEP7F", "STEP10B", "STEP16A", "STEP16B", "STEP17A", "STEP17B", "STEP18A", "STEP18B"}
        Dim j As Integer
        Dim rs_test As DataSet = Nothing

        For j = 0 To UBound(tagNames)
            ' For each selected B category, returns True as soon as the target already has rows in
            ' a related step-up table. Example: "16;" checks STEP16A, then STEP16B.
            If InStr(n.BCatsSelected, tagNames(j) & ";") Then
                rs_test = Transaction.OpenRecordset("SELECT * FROM " & stepupTables(j) & " WHERE qid = '" & qid & "'", basPBPShare.PBPDataConn)
                If rs_test.Tables("BASE").Rows.Count > 0 Then
                    SectionD_Stepup_Status_Change = True
                    rs_test.Dispose()
                    Exit Function
                End If
                rs_test.Dispose()
            End If
        Next

        SectionD_Stepup_Status_Change = False
    End Function

    ''' <summary>
    ''' Same replace-and-copy steps as CopyGroupData, but on the VBID connection and using full plan
    ''' objects. It adds value rules for state and package-type columns that depend on the two
    ''' plans' VBID_Indicator values. Any exception shows a message and stops copying this table.
    ''' </summary>
    Private Sub CopyVBIDGroupData(ByRef inDestTable As String, ByVal fromPlan As clsPlan, ByVal toPlan As clsPlan, Optional ByVal locParm As String = Nothing)
        Dim sql As String
        Dim rs_grp As DataSet
        Dim rs_tempgrpcopy As DataSet = Nothing
        Dim k As Integer, j As Integer
        Dim localinsertcolumnnames As String = Nothing
        Dim localvaluecolumnnames As String = Nothing
        Dim hvsql As String = Nothing
        Dim updatesql As String = Nothing
        Dim localcounter As Integer = 0

        'don't copy special B19A structures to non applicable plans
        If isCostPlan(toPlan.PlanType) AndAlso (inDestTable = "PBPB19_4_VBID" OrElse Not inDestTable.Contains("PBPB19_") And Not inDestTable.Contains("B19A")) Then Exit Sub

        ' Indicator "1", "2" and "3" flags feed the column rules below.
        Dim fromPlanCMS As Boolean = fromPlan.VBID_Indicator = "1"
        Dim toPlanCMS As Boolean = toPlan.VBID_Indicator = "1"
        Dim fromPlanMA As Boolean = fromPlan.VBID_Indicator = "2"
        Dim fromPlanNSS As Boolean = fromPlan.VBID_Indicator = "3"

        Try
            If locParm = Nothing Then
                sql = "DELETE FROM " & inDestTable & " WHERE QID = '" & toPlan.QID & "'"
            Else
                sql = "DELETE FROM " & inDestTable & " WHERE QID = '" & toPlan.QID & "' AND " & locParm
            End If
            Transaction.TransactionExecute(basPBPShare.VBIDDataConn, sql)
            If locParm = Nothing Then
                rs_grp = Transaction.OpenRecordset("SELECT * FROM " & inDestTable & " WHERE QID = '" & fromPlan.QID & "'", basPBPShare.VBIDDataConn)
            Else
                rs_grp = Transaction.OpenRecordset("SELECT * FROM " & inDestTable & " WHERE QID = '" & fromPlan.QID & "' AND " & locParm, basPBPShare.VBIDDataConn)
            End If

            If rs_grp.Tables("BASE").Rows.Count > 0 Then
                sql = "SELECT * FROM " & inDestTable & " WHERE QID = '" & fromPlan.QID & "'"
                rs_tempgrpcopy = Transaction.OpenRecordset(sql, basPBPShare.VBIDDataConn)
                For j = 0 To rs_grp.Tables("BASE").Rows.Count - 1
                    With rs_grp.Tables("BASE").Rows(j)
                        Select Case inDestTable
                            Case "PBPMRX_VBID"
                                localinsertcolumnnames = "QID,MRX_TIER_GROUP_ID"
                                localvaluecolumnnames = "'" & toPlan.QID & "','" & EscapeSqlText(.Item("MRX_TIER_GROUP_ID")) & "'"
                                hvsql = "QID = '" & toPlan.QID & "' AND MRX_TIER_GROUP_ID = '" & EscapeSqlText(.Item("MRX_TIER_GROUP_ID")) & "'"
                            Case "PBPMRX_T_VBID"
                                localinsertcolumnnames = "QID,MRX_TIER_GROUP_ID,MRX_TIER_TYPE_ID,MRX_TIER_ID"
                                localvaluecolumnnames = "'" & toPlan.QID & "','" & EscapeSqlText(.Item("MRX_TIER_GROUP_ID")) & "','" & EscapeSqlText(.Item("MRX_TIER_TYPE_ID")) & "','" & EscapeSqlText(.Item("MRX_TIER_ID")) & "'"
                                hvsql = "QID = '" & toPlan.QID & "' AND MRX_TIER_GROUP_ID = '" & EscapeSqlText(.Item("MRX_TIER_GROUP_ID")) & "' AND MRX_TIER_TYPE_ID = '" & EscapeSqlText(.Item("MRX_TIER_TYPE_ID")) _
                                    & "' AND MRX_TIER_ID = '" & EscapeSqlText(.Item("MRX_TIER_ID")) & "'"
                            Case "PBPMRX_P_VBID"
                                localinsertcolumnnames = "QID,MRX_TIER_GROUP_ID,MRX_TIER_POST_TYPE_ID,MRX_TIER_POST_ID"
                                localvaluecolumnnames = "'" & toPlan.QID & "','" & EscapeSqlText(.Item("MRX_TIER_GROUP_ID")) & "','" & EscapeSqlText(.Item("MRX_TIER_POST_TYPE_ID")) & "','" & EscapeSqlText(.Item("MRX_TIER_POST_ID")) & "'"
                                hvsql = "QID = '" & toPlan.QID & "' AND MRX_TIER_GROUP_ID = '" & EscapeSqlText(.Item("MRX_TIER_GROUP_ID")) & "' AND MRX_TIER_POST_TYPE_ID = '" & EscapeSqlText(.Item("MRX_TIER_POST_TYPE_ID")) _
                                    & "' AND MRX_TIER_POST_ID = '" & EscapeSqlText(.Item("MRX_TIER_POST_ID")) & "'"
                            Case Else
                                localinsertcolumnnames = "QID,PBP_VBID_GROUP_ID"
                                localvaluecolumnnames = "'" & toPlan.QID & "','" & EscapeSqlText(.Item("PBP_VBID_GROUP_ID")) & "'"
                                hvsql = "QID = '" & toPlan.QID & "' AND PBP_VBID_GROUP_ID = '" & EscapeSqlText(.Item("PBP_VBID_GROUP_ID")) & "'"
                        End Select

                        ' Inserts the key-only target row. The rest of the columns are filled by
                        ' the per-column loop that follows.
                        sql = "INSERT INTO " & inDestTable & "(" & localinsertcolumnnames & ") VALUES(" & localvaluecolumnnames & ")"
                        Transaction.TransactionExecute(basPBPShare.VBIDDataConn, sql)
                        Dim idtemp As String = ""

                        For k = 0 To rs_tempgrpcopy.Tables("BASE").Columns.Count - 1
                            idtemp = rs_tempgrpcopy.Tables("BASE").Columns.Item(k).ColumnName
                            ' Substring match against the key list, as in CopyGroupData. Key
                            ' columns are never overwritten.
                            If (InStr(localinsertcolumnnames, idtemp) > 0) Then
                                'do nothing
                            ElseIf InStr(idtemp, "NOTES") > 0 Then
                                If rs_grp.Tables("BASE").Rows(j).Item(k) & "" = Nothing Then
                                    Transaction.SaveSQLToDBRaw(basPBPShare.VBIDDataConn, inDestTable, hvsql, idtemp, Nothing)
                                Else
                                    Transaction.SaveSQLToDBRaw(basPBPShare.VBIDDataConn, inDestTable, hvsql, idtemp, .Item(k))
                                End If
                            ElseIf fromPlanCMS And Not toPlanCMS AndAlso (idtemp = eVar(v.PBP_B19A_PACKAGE_TYPE) Or idtemp = eVar(v.PBP_B19B_PACKAGE_TYPE) Or idtemp.Contains("STATE")) Then
                                'just modify each field based on source and dest plan about state restrictions
                                'PBP_B19A_PACKAGE_TYPE-by edit spec and default is set to mulit state plan
                                'special set of logic here
                                'dont worry about elements in a1 B19 or B1 group or tables like that
                                '%_state_%
                                Dim VBID_STATE_NEW_VALUE As String = Nothing
                                ' When the source indicator is "1" and the target's is not, the
                                ' two package-type columns are set to '2' and every other column
                                ' containing STATE is set to Null, instead of copying the source
                                ' values.
                                If idtemp = eVar(v.PBP_B19A_PACKAGE_TYPE) Or idtemp = eVar(v.PBP_B19B_PACKAGE_TYPE) Then VBID_STATE_NEW_VALUE = "2" Else VBID_STATE_NEW_VALUE = Nothing
                                localcounter += 1
                                If String.IsNullOrEmpty(VBID_STATE_NEW_VALUE) Then
                                    updatesql = updatesql & idtemp & " = Null,"
                                Else
                                    updatesql = updatesql & idtemp _
                                        & " = '" & Replace((VBID_STATE_NEW_VALUE), "'", "''") & "',"
                                End If
                            ElseIf fromPlanMA And (toPlan.VBID_Indicator = "3") AndAlso idtemp.Contains("STATE") Then
                                'assume they may be a state bid sscreen that we want to clear for a NSS toplan because the MA has more than one drug bid
                                localcounter += 1
                                ' When the source indicator is "2" and the target's is "3", STATE
                                ' columns are set to Null instead of copied.
                                updatesql = updatesql & idtemp & " = Null,"
                            Else
                                localcounter += 1
                                If rs_grp.Tables("BASE").Rows(j).Item(k) & "" = Nothing Then
                                    updatesql = updatesql & idtemp & " = Null,"
                                Else
                                    updatesql = updatesql & idtemp _
                                        & " = '" & Replace((.Item(k)), "'", "''") & "',"
                                End If
                            End If

                            ' Batches 125 pairs per UPDATE, keyed by hvsql for the current row.
                            If localcounter >= 125 Then
                                sql = "UPDATE " & inDestTable & " SET " & Mid(updatesql, 1, Len(updatesql) - 1) & " WHERE " & hvsql

                                Transaction.TransactionExecute(basPBPShare.VBIDDataConn, sql)
                                updatesql = Nothing

                                localcounter = 0
                            End If
                        Next
                        ' Writes any remaining pairs for this row, then resets the buffer so the
                        ' next row starts empty.
                        If updatesql <> Nothing Then
                            sql = "UPDATE " & inDestTable & " SET " & Mid(updatesql, 1, Len(updatesql) - 1) & " WHERE " & hvsql
                            Transaction.TransactionExecute(basPBPShare.VBIDDataConn, sql)
                        End If
                        updatesql = Nothing
                    End With
                Next

                rs_tempgrpcopy.Dispose()
            End If
            rs_grp.Dispose()
        Catch ex As Exception
            ' The exception ends this table's copy, and rows not yet written stay missing. The
            ' caller moves on to the next table.
            Share.MsgBox("Error copying VBID Data")
        End Try

    End Sub

End Module
