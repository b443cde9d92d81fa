' Keeps the local plan database (PBPDataConn) in step with the plan list in a second database
' (PBPPlansConn), reporting percentages and status text to a BackgroundWorker. SynchWithPBPPlans
' first aligns the super user record. It then walks the local plans in QID order: a plan missing
' from the plan list is deleted through DeleteObsoletePlans when DoACRVal is set, and a plan found
' there is compared field by field in UpdatePlanHPMSData. Next it adds plans that exist only in
' the plan list, using AddPlanHPMSData plus a QID row in each child table, with CheckSectionStatus
' flagging a status_rx value that disagrees with the section_rx option. Failures are reported with
' the FailStage text, and the adapters opened at the start are closed in Finally.
Imports PBP2022.basPBPDataIntegrity

Module basPBPSynchToHPMS
    ''' <summary>
    ''' n supplies DoACRVal, which gates both plan deletion and BPT creation for new plans.
    ''' ReportProgress is called even when SpecialStartupSAPI is set (for example on the early
    ''' exit), so worker must have progress reporting enabled or the BackgroundWorker throws.
    ''' </summary>
    Public Function SynchWithPBPPlans(n As clsPlanSynchArgs, worker As System.ComponentModel.BackgroundWorker) As Collection
        Dim PBPRecset As DataSet = Nothing
        Dim TableSchema As DataTable = Nothing
        Dim locQID As String
        Dim UserRS As DataSet = Nothing
        Dim UserRS2 As DataSet = Nothing
        Dim MDB1Recset As DataSet = Nothing
        ' Answer from the BPT-deletion prompt, kept across plans for the whole run: while it is 0,
        ' 1 or 3 the prompt is shown again for the next deleted plan; 1 and 2 delete the BPT; any
        ' other value stops both prompting and deleting.
        Dim RetainDeleteAll As Integer = 0
        Dim NewHPMSRecset As DataSet = Nothing
        Dim NewHPMSRecset2 As DataSet = Nothing
        Dim FailStage As String = Nothing
        Dim fSQL As String = Nothing
        Dim fSQL2 As String = Nothing
        Dim locSQL As String = Nothing
        Dim locPlanData As clsPlan
        Dim I As Integer
        Dim J As Integer
        Dim PBPStr As System.Text.StringBuilder
        Dim SQL As String
        ' 1 when the local plan's QID is found in the plan list, 0 when it is not; 0 is the value
        ' that leads to deletion.
        Dim PlanHasDeleted As Integer
        Dim NewBPTDeleteAll As Boolean
        Dim BPT_Message As String = Nothing
        ' Ensures the leftover-BPT warning appears at most once per run.
        Dim DidBPTDeleteAdvice As Boolean
        Dim PBPPlan_Data_changed As Boolean
        Dim locColPlanInsertOptions As Collection
        Dim Progress As Integer
        Dim CurrentRow As Integer
        Dim locLastUser As String = Nothing

        'SAVE chosen progress options if multiple plans listed
        'Objects 1 and 2 are set to remember the value, 3 and 4 are not
        '3 is used for multiples, 4 is used for some selected, but not all of a multiple of one Planform

        DontAskAgainMA = False
        DontAskAgainPD = False
        OverWriteMABPT = True
        OverWritePDBPT = True

        ' FailStage holds the last stage reached and is appended to the error message in Catch, so
        ' update it before each stage that can fail.
        FailStage = "Start of Process"

        Try
            ' Both adapters are registered in PublicDeclares.DataAdapters so CloseOpenAdapters in
            ' Finally closes them on every exit path, including the early Exit Function returns
            ' below.
            PublicDeclares.DataAdapters.Add(Transaction.OpenAdapter(PBPDataConn))
            PublicDeclares.DataAdapters.Add(Transaction.OpenAdapter(PBPPlansConn))

            ' If the current user is no longer a Super User, assign 
            '    the super user id to the new super user
            UserRS = Transaction.OpenRecordset("SELECT * FROM [user] where access = 'S'", PBPDataConn)
            UserRS2 = Transaction.OpenRecordset("SELECT * FROM [user]", PBPPlansConn)
            ' First case: the local database has no super user but the plan list has a user, so
            ' that first user is copied in with its access value. Single quotes are doubled so a
            ' name containing an apostrophe still forms valid SQL.
            If UserRS.Tables("BASE").Rows.Count = 0 And UserRS2.Tables("BASE").Rows.Count > 0 Then
                SQL = "INSERT INTO [user](username,access) VALUES('" & Replace(UserRS2.Tables("BASE").Rows(0)("USERNAME") & "", "'", "''") & "','" & Replace(UserRS2.Tables("BASE").Rows(0)("ACCESS") & "", "'", "''") & "')"
                Transaction.TransactionExecute(PBPDataConn, SQL)
            Else
                ' No plan-list users means the run cannot continue; progress is forced to 100 and
                ' the function returns before any plan work.
                If UserRS2.Tables("BASE").Rows.Count = 0 Then
                    Progress = 100
                    worker.ReportProgress(Progress)
                    UserRS.Dispose() : UserRS2.Dispose()
                    MsgBox("Unable to start PBP.  A Plan Specific Update needs to be completed.")

                    Exit Function
                End If
                ' Only reached when both sets have rows, so Rows(0) exists in each: an empty local
                ' set with plan-list users took the first branch, and an empty UserRS2 returned
                ' just above.
                locLastUser = Trim(UserRS.Tables("BASE").Rows(0)("USERNAME") & Nothing)
                ' A difference in either the username or the access of the first rows means the
                ' super user changed; the local record is replaced, and plans owned by the old
                ' user through abstraid are handed to the new one.
                If (UserRS.Tables("BASE").Rows(0)("USERNAME") & Nothing <> UserRS2.Tables("BASE").Rows(0)("USERNAME") Or UserRS.Tables("BASE").Rows(0)("ACCESS") <> UserRS2.Tables("BASE").Rows(0)("ACCESS")) Then
                    'the superuser has changed from the PBP2022.mdb - make sure that there will be no userid/PBPE.MDB
                    MDB1Recset = Transaction.OpenRecordset("SELECT * FROM [user] where username = '" & Replace(UserRS2.Tables("BASE").Rows(0)("USERNAME") & "", "'", "''") & "'", PBPDataConn)
                    If MDB1Recset.Tables("BASE").Rows.Count > 0 Then
                        MsgBox("The plan update cannot continue because the new Super User ID is already in the PBP database.  Please go to the User Maintenance screen and remove user " & UserRS2.Tables("BASE").Rows(0)("USERNAME") & ".")
                        UserRS.Dispose() : UserRS2.Dispose() : MDB1Recset.Dispose()
                        Exit Function
                    Else
                        MDB1Recset.Dispose()
                    End If
                    ' Order matters: old super user rows go before the new one is inserted, and
                    ' CurrentUser is set before the abstraid UPDATE uses it, while locLastUser
                    ' still holds the old name.
                    SQL = "DELETE FROM [user] WHERE access = 'S'"
                    Transaction.TransactionExecute(PBPDataConn, SQL)
                    SQL = "INSERT INTO [user](username,access) VALUES('" & Replace(UserRS2.Tables("BASE").Rows(0)("USERNAME") & "", "'", "''") & "','" & Replace(UserRS2.Tables("BASE").Rows(0)("ACCESS") & "", "'", "''") & "')"
                    Transaction.TransactionExecute(PBPDataConn, SQL)
                    CurrentUser = UserRS2.Tables("BASE").Rows(0)("USERNAME") & Nothing
                    SQL = "UPDATE pbp SET abstraid = '" & Replace(CurrentUser, "'", "''") & "' WHERE abstraid = '" & Replace(locLastUser, "'", "''") & "'"
                    Transaction.TransactionExecute(PBPDataConn, SQL)
                End If
            End If
            ' Covers runs with no super user change where CurrentUser is still unset: it defaults
            ' to the plan list's first user.
            If CurrentUser = Nothing Then CurrentUser = UserRS2.Tables("BASE").Rows(0)("USERNAME") & Nothing
            UserRS.Dispose() : UserRS2.Dispose()


            'get HPMS Data
            PBPStr = New System.Text.StringBuilder("SELECT ")
            For Each fieldName As String In (From obj In PublicDeclares.MasterVarcollection Where obj.Value.pcfile = "PBP" And obj.Value.fieldname <> "CONTINUE").Select(Function(obj) obj.Value.fieldname).ToArray
                PBPStr.Append(fieldName & ",")
            Next

            PBPStr = New System.Text.StringBuilder(PBPStr.ToString.Trim.TrimEnd(","))

            ' The finished SELECT text is reused later as the list of comparable PBP fields in
            ' UpdatePlanHPMSData.
            PBPStr.Append(" FROM pbp ORDER BY qid")
            PBPRecset = Transaction.OpenRecordset(PBPStr.ToString, PBPDataConn)

            ' The three UNION ALL parts give matched pbpmrx/pbpc pairs, pbpmrx rows with no pbpc
            ' row, and pbpc rows with no pbpmrx row. In the last part rx.qid is Null, so the QID
            ' lookup in the plan loop never finds those rows.
            SQL = "SELECT rx.qid, rx.MRX_DRUG_BEN_YN, rx.MRX_BENEFIT_TYPE, c.pbp_c_pos_bendesc_amo
                                    FROM pbpmrx rx INNER JOIN pbpc c ON rx.qid = c.qid
                                    UNION ALL
                                    SELECT rx.qid, rx.MRX_DRUG_BEN_YN, rx.MRX_BENEFIT_TYPE, c.pbp_c_pos_bendesc_amo
                                    FROM pbpmrx rx LEFT JOIN pbpc c ON rx.qid = c.qid
                                    WHERE (((c.qid) Is Null))
                                    UNION ALL 
                                    SELECT rx.qid, rx.MRX_DRUG_BEN_YN, rx.MRX_BENEFIT_TYPE, c.pbp_c_pos_bendesc_amo
                                    FROM pbpmrx rx RIGHT JOIN pbpc c ON rx.qid = c.qid
                                    WHERE rx.qid is null"

            NewHPMSRecset = New DataSet()
            NewHPMSRecset = Transaction.OpenRecordset(SQL, PBPDataConn)

            ' The plan list, keyed by the column behind v.PBP_A_SQUISH_ID, which is matched
            ' against local QIDs both in the loop and in the new-plan query.
            SQL = String.Format("SELECT * FROM pbpplans order by {0}", eVar(v.PBP_A_SQUISH_ID))
            UserRS = New DataSet()
            UserRS = Transaction.OpenRecordset(SQL, PBPPlansConn)

            Progress = 0

            'Proceed with processing plans only if there are plans to add or change
            If PBPRecset.Tables("BASE").Rows.Count > 0 Then

                If Not SpecialStartupSAPI Then worker.ReportProgress(Progress, "Updating plan data...")

                ' Each iteration ends at Skip2, which advances the progress count even for rows
                ' that are skipped.
                For I = 0 To PBPRecset.Tables("BASE").Rows.Count - 1
                    Dim drPBPRow As DataRow = PBPRecset.Tables("BASE").Rows(I)
                    locPlanData = New clsPlan(PBPRecset.Tables("BASE").Rows(I))

                    locQID = locPlanData.QID

                    fSQL = "QID = '" & Replace(locQID, "'", "''") & "'"

                    ' First matching drug/section C row, or Nothing; when found, its values
                    ' override those taken from the PBP row, so option loading and BPT decisions
                    ' see the current drug benefit.
                    Dim drPBPD = (From dr In NewHPMSRecset.Tables(0)
                        Where dr(eVar(v.QID)) = locQID).FirstOrDefault

                    If drPBPD IsNot Nothing Then
                        locPlanData.PBP_C_POS_BENDESC_AMO = drPBPD(eVar(v.PBP_C_POS_BENDESC_AMO)).ToString
                        locPlanData.PartD_YN = drPBPD(eVar(v.MRX_DRUG_BEN_YN)).ToString
                        locPlanData.PartD_Type = drPBPD(eVar(v.MRX_BENEFIT_TYPE)).ToString
                    End If

                    ' First plan-list row with the same QID; Nothing means the plan no longer
                    ' appears there.
                    Dim drHPMS = (From dr In UserRS.Tables(0)
                              Where dr(eVar(v.PBP_A_SQUISH_ID)) = locQID).FirstOrDefault

                    PlanHasDeleted = If(drHPMS Is Nothing, 0, 1)

                    'load option info
                    locColPlanInsertOptions = LoadPlanOptions(locPlanData)

                    ' Rows already marked ISINUSE '*' are neither deleted nor updated.
                    If Trim(PBPRecset.Tables(0).Rows(I).Item(eVar(v.ISINUSE)).ToString) = "*" Then GoTo Skip2

                    ' Deletion happens only when n.DoACRVal is set; otherwise a plan missing from
                    ' the plan list is left as is. The row is marked '*' first, then logged in
                    ' DELETED_PLANS.
                    If n.DoACRVal And PlanHasDeleted = 0 Then 'delete data
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & Replace(locQID, "'", "''") & "'", "ISINUSE", "*")
                        Dim locDelDate As String = CStr(Now)
                        ' The QID is split by position: characters 1 to 5 as contract, 6 to 8 as
                        ' plan identifier and the last character as segment, so a nine-character
                        ' QID 'ABCDE123X' logs 'ABCDE', '123' and 'X'. DEL_DATE is the current
                        ' time as text in the local date format.
                        SQL = "Insert into DELETED_PLANS (PBP_A_CONTRACT_NUMBER,PBP_A_PLAN_IDENTIFIER,PBP_A_SEGMENT_ID, DEL_DATE) VALUES ('" & Replace(Mid(locQID, 1, 5), "'", "''") & "','" & Replace(Mid(locQID, 6, 3), "'", "''") & "','" & Replace(Mid(locQID, Len(locQID)), "'", "''") & "','" & locDelDate & "')"
                        Transaction.TransactionExecute(PBPDataConn, SQL)

                        FailStage = "delete data"
                        If Not SpecialStartupSAPI Then worker.ReportProgress(Progress, "Deleting plan " & locQID)
                        ' DeleteObsoletePlans expects a quoted, comma-separated list; here it
                        ' receives a single quoted QID.
                        DeleteObsoletePlans("'" & Replace(locQID, "'", "''") & "'")

                        ' A Nothing options collection skips BPT handling; an empty one jumps
                        ' straight to Skip2.
                        If IsNothing(locColPlanInsertOptions) Then
                        Else
                            If locColPlanInsertOptions.Count = 0 Then GoTo Skip2
                            If locColPlanInsertOptions("require_bpt") = 1 Then
                                FailStage = "about to delete bpt"
                                ' Once RetainDeleteAll holds 2 or a value other than 0, 1 or 3,
                                ' that answer is reused for every later deleted plan without
                                ' asking.
                                If RetainDeleteAll = 0 Or RetainDeleteAll = 1 Or RetainDeleteAll = 3 Then RetainDeleteAll = FuCustomMsgBox("The Plan " & Trim(locPlanData.PlanID) & ", Segment " & Trim(locPlanData.SegmentID & "") & " for Contract  " & Trim(locPlanData.ContractID) & " was deleted. Do you wish to delete the corresponding BPT Spreadsheet(s)?")
                                If RetainDeleteAll = 1 Or RetainDeleteAll = 2 Then
                                    NewBPTDeleteAll = DeleteBPT(locQID, locPlanData.PlanType, locPlanData.PartD_YN)
                                    ' BPT_Message is not reset during the run, so after one failed
                                    ' delete the check stays true for later deletions, while
                                    ' DidBPTDeleteAdvice limits the warning to one showing.
                                    If Not NewBPTDeleteAll Then BPT_Message = "!@#$%FAILED!@#$%"
                                    If BPT_Message = "!@#$%FAILED!@#$%" Or BPT_Message = "!@#$%CANCEL!@#$%" Then
                                        If Not DidBPTDeleteAdvice Then MsgBox("WARNING!!  One or more BPT Spreadsheets may exist for plans that are no longer recognized by the PBP software.")
                                        DidBPTDeleteAdvice = True
                                    End If
                                End If
                            End If
                        End If

                    ElseIf PlanHasDeleted = 1 Then 'update data
                        FailStage = "update data"

                        If Not SpecialStartupSAPI Then worker.ReportProgress(Progress, "Looking for plan updates to " & locQID)

                        ' Reset per plan; UpdatePlanHPMSData sets it through ByRef when any PBP or
                        ' MRX field differs.
                        PBPPlan_Data_changed = False

                        Call UpdatePlanHPMSData(PBPRecset, drPBPD, drHPMS, PBPPlan_Data_changed, PBPStr.ToString, I, locPlanData)

                        locSQL = Nothing
                        If PBPPlan_Data_changed Then
                            If Not SpecialStartupSAPI Then worker.ReportProgress(Progress, "Updating plan " & locQID)
                            FailStage = "data changed"

                            ' A REQUIRE_BPT option of 2 leaves ACR_VALIDATE and ACTIONRS as they
                            ' are; any other value clears both. UPLOADED is reset on every change.
                            If locColPlanInsertOptions("REQUIRE_BPT") = 2 Then 'ignore BPT
                            Else 'overwrite or keep both BPT
                                locSQL = locSQL & "ACR_VALIDATE = Null,"
                                locSQL = locSQL & "ACTIONRS = Null,"
                            End If
                            locSQL = locSQL & "UPLOADED = 'Not uploaded yet',"
                        Else 'row not changed
                        End If
                        If locSQL <> Nothing Then
                            ' Each fragment ends with a comma; Mid drops the last character, so
                            ' 'ACR_VALIDATE = Null,UPLOADED = 'x',' becomes a valid SET list.
                            SQL = "UPDATE pbp SET " & Mid(locSQL, 1, Len(locSQL) - 1) & " WHERE " & fSQL
                            Transaction.TransactionExecute(PBPDataConn, SQL)

                        End If
                        If PBPPlan_Data_changed Then
                            Dim locTime As Date = Now
                            ' History is written only for plans whose data changed, stamped with
                            ' the same time shown in its text.
                            Call AddHistory(Trim(locQID), "Plan Update performed on " & CStr(locTime) & ".", "UPD", CurrentUser, locTime)
                        End If

                        ' BPT processing for an updated plan runs only when bptOnly is set and the
                        ' plan requires a BPT: require_bpt 1, or 3 when PartD_YN is '1'.
                        If bptOnly AndAlso (locColPlanInsertOptions("require_bpt") = 1 Or
                            (locColPlanInsertOptions("require_bpt") = 3 And locPlanData.PartD_YN = "1")) Then

                            ProcessBPTs(n.DoACRVal, locQID, locPlanData.PlanType, locPlanData.PartD_YN, locPlanData.EGWP, locColPlanInsertOptions)

                        End If

                    End If

Skip2:              CurrentRow += 1
                    ' Percent of rows handled; CInt rounds halves to even, so row 1 of 8 gives
                    ' 12.5 and reports 12, while row 3 of 8 gives 37.5 and reports 38.
                    Progress = CInt(CurrentRow / PBPRecset.Tables("BASE").Rows.Count * 100)
                    If Not SpecialStartupSAPI Then worker.ReportProgress(Progress)
                    drPBPRow = Nothing
                Next

            End If

            PBPRecset.Dispose()

            FailStage = "about to process new plans"
            ' Selects plan-list rows whose squish id has no matching qid in the PBP table of the
            ' local database file, read through the IN clause at DataPath. Run after the loop
            ' above, it picks only plans absent locally.
            fSQL2 = "SELECT * FROM pbpplans a WHERE NOT EXISTS (SELECT qid FROM PBP b IN '" & My.MySettings.Default.DataPath & "PBP2022.MDB' WHERE a.pbp_a_squish_id = b.qid) ORDER BY pbp_a_squish_id"

            NewHPMSRecset2 = Transaction.OpenRecordset(fSQL2, PBPPlansConn)
            If NewHPMSRecset2.Tables("BASE").Rows.Count > 0 Then
                ' Progress restarts at 0 for this second pass.
                CurrentRow = 0
                Progress = 0
                If Not SpecialStartupSAPI Then worker.ReportProgress(Progress, "Looking for new plans...")

                For I = 0 To NewHPMSRecset2.Tables("BASE").Rows.Count - 1
                    Dim drImportNewPlans = NewHPMSRecset2.Tables("BASE").Rows(I)
                    locPlanData = New clsPlan(NewHPMSRecset2.Tables("BASE").Rows(I))

                    locQID = locPlanData.QID

                    fSQL = "qid = '" & Replace(Trim(locQID), "'", "''") & "'"

                    PlanHasDeleted = 0

                    If PlanHasDeleted = 0 Then 'add data
                        If Not SpecialStartupSAPI Then worker.ReportProgress(Progress, "Adding new plan data for " & locQID)

                        'load option info
                        locColPlanInsertOptions = LoadPlanOptions(locPlanData)

                        Call AddPlanHPMSData(NewHPMSRecset2, locQID, I)
                        TableSchema = GetTableSchemaDataSet(PBPDataConn)
                        ' Adds an empty QID row to child tables: each table whose name starts with
                        ' PBPB, plus PBPD and PBPD_1, and PBPC only when any section C option is
                        ' 1. PBP and PBPMRX are excluded because AddPlanHPMSData already inserted
                        ' them.
                        For J = 0 To TableSchema.Rows.Count - 1
                            If TableSchema.Rows(J)("TABLE_NAME") <> "PBP" And TableSchema.Rows(J)("TABLE_NAME") <> "PBPMRX" Then
                                If Mid(TableSchema.Rows(J)("TABLE_NAME"), 1, 4) = "PBPB" Or (TableSchema.Rows(J)("TABLE_NAME") = "PBPC" And (locColPlanInsertOptions("section_c_oon") = 1 Or locColPlanInsertOptions("section_c_pos") = 1 Or locColPlanInsertOptions("section_c_vt_us") = 1)) Or (TableSchema.Rows(J)("TABLE_NAME") = "PBPD" Or TableSchema.Rows(J)("TABLE_NAME") = "PBPD_1") Then 'add row in each non-PBP table
                                    ' PBPB20 gets a row only for plan type '18', and not even then
                                    ' when section_b20 is 2.
                                    If TableSchema.Rows(J)("TABLE_NAME") = "PBPB20" And locPlanData.PlanType <> "18" Then
                                    Else
                                        If TableSchema.Rows(J)("TABLE_NAME") = "PBPB20" And locPlanData.PlanType = "18" And locColPlanInsertOptions("section_b20") = 2 Then 'do not insert here
                                        Else
                                            SQL = "INSERT INTO " & TableSchema.Rows(J)("TABLE_NAME") & "(QID) VALUES ('" & Replace(locQID, "'", "''") & "')"
                                            Transaction.TransactionExecute(PBPDataConn, SQL)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        TableSchema.Dispose()

                        FailStage = "setting status fields"

                        'set status and last activity fields for new plan
                        locSQL = Nothing
                        ' STATUS_A is '3' for plan types 29, 30 and 32 and '1' otherwise; wrapping
                        ' the type in semicolons keeps '3' from matching inside ';30;'.
                        If locColPlanInsertOptions("section_a") = 1 Or locColPlanInsertOptions("section_a") = 3 Then
                            If InStr(1, ";29;30;32;", ";" & locPlanData.PlanType & ";") > 0 Then
                                locSQL = locSQL & "STATUS_A = '3',"
                            Else
                                locSQL = locSQL & "STATUS_A = '1',"
                            End If

                        Else

                        End If

                        ' A single STATUS_C = '1' is added if any of the three section C options
                        ' is 1 or 3.
                        If locColPlanInsertOptions("section_c_oon") = 1 Or locColPlanInsertOptions("section_c_oon") = 3 Then
                            locSQL = locSQL & "STATUS_C = '1',"
                        ElseIf locColPlanInsertOptions("section_c_pos") = 1 Or locColPlanInsertOptions("section_c_pos") = 3 Then
                            locSQL = locSQL & "STATUS_C = '1',"
                        ElseIf locColPlanInsertOptions("section_c_vt_us") = 1 Or locColPlanInsertOptions("section_c_vt_us") = 3 Then
                            locSQL = locSQL & "STATUS_C = '1',"
                        Else

                        End If

                        ' Str(5) returns ' 5' with a leading space, so Trim is needed to build
                        ' keys like section_b5 and column names like STATUS_B5.
                        For J = 1 To 20
                            If locColPlanInsertOptions("section_b" & Trim(Str(J))) = 1 Or locColPlanInsertOptions("section_b" & Trim(Str(J))) = 3 Then
                                locSQL = locSQL & "STATUS_B" & Trim(Str(J)) & " = '1',"
                            Else

                            End If
                        Next J

                        If locColPlanInsertOptions("section_d") = 1 Or locColPlanInsertOptions("section_d") = 3 Then
                            locSQL = locSQL & "STATUS_D = '1',"
                        Else

                        End If

                        If locColPlanInsertOptions("section_rx") = 1 Or locColPlanInsertOptions("section_rx") = 3 Then
                            locSQL = locSQL & "STATUS_RX = '1',"
                        Else

                        End If

                        ' Sections not chosen get no status value, and nothing is written when no
                        ' section qualifies.
                        If locSQL <> Nothing Then
                            SQL = "UPDATE pbp SET " & Mid(locSQL, 1, Len(locSQL) - 1) & " WHERE " & fSQL
                            Transaction.TransactionExecute(PBPDataConn, SQL)
                        End If

                        Dim locTime As Date = Now
                        Call AddHistory(Trim(locQID), "Plan Update performed on " & CStr(locTime) & ".", "UPD", CurrentUser, locTime)

                        FailStage = "about to create new BPT "
                        ' A BPT is created for a new plan only when noBPT is off, n.DoACRVal is on
                        ' and the require_bpt rule matches: 1, or 3 with PartD_YN '1'.
                        If (Not noBPT AndAlso n.DoACRVal) And (locColPlanInsertOptions("require_bpt") = 1 Or (locColPlanInsertOptions("require_bpt") = 3 And locPlanData.PartD_YN = "1")) Then
                            If Not SpecialStartupSAPI Then worker.ReportProgress(Progress, "Creating BPT for plan " & locQID)

                            ProcessBPTs(n.DoACRVal, locQID, locPlanData.PlanType, locPlanData.PartD_YN, locPlanData.EGWP, locColPlanInsertOptions)
                        End If

                    End If

                    CurrentRow += 1
                    Progress = CInt(CurrentRow / NewHPMSRecset2.Tables("BASE").Rows.Count * 100)

                    If Not SpecialStartupSAPI Then worker.ReportProgress(Progress)
                    drImportNewPlans = Nothing
                    locPlanData = Nothing
                Next

            End If
            NewHPMSRecset2.Dispose()

            FailStage = "done"

        Catch
            ' With ShowErrors off the error is swallowed and processing simply stops at the
            ' failing step.
            If ShowErrors Then
                MsgBox("An error occurred in SynchWithPBPPLANS.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description & vbCrLf & vbCrLf & FailStage)
            End If
        Finally
            ' Runs on every exit, so adapters registered at the start are closed even after the
            ' early returns.
            Transaction.CloseOpenAdapters()
        End Try

    End Function

    ''' <summary>
    ''' Deletes the given plans from every table in the local database except USER, VERSION,
    ''' PATCH_HISTORY and DELETED_PLANS, so the deletion log written just before survives. locQIDs
    ''' goes directly into an IN list and must already be quoted.
    ''' </summary>
    Private Sub DeleteObsoletePlans(locQIDs As String)
        Dim k As Integer
        Dim myTableName As String
        Dim sSQL As String
        Dim TableSchema As DataTable = Nothing

        ' Resume Next makes a failing DELETE on one table continue with the next table instead of
        ' ending the loop.
        On Error GoTo DeleteObsoletePlans_Err
        TableSchema = GetTableSchemaDataSet(PBPDataConn)
        For k = 0 To TableSchema.Rows.Count - 1
            myTableName = Trim(UCase(TableSchema.Rows(k)("TABLE_NAME")))
            If myTableName = "USER" Or myTableName = "VERSION" Or myTableName = "PATCH_HISTORY" Or myTableName = "DELETED_PLANS" Then

            Else
                sSQL = "DELETE FROM " & myTableName & " WHERE qid IN (" & locQIDs & ")"
                Transaction.TransactionExecute(PBPDataConn, sSQL)
            End If
        Next

        TableSchema.Dispose()

        Exit Sub

DeleteObsoletePlans_Err:
        Resume Next

    End Sub

    ''' <summary>
    ''' Creates the base rows for a new plan and fills them from row CurrentHPMSRow of the plan
    ''' list; the contract period is always written as '2022'.
    ''' </summary>
    Private Sub AddPlanHPMSData(ByRef HPMSRecSet As DataSet, locQID As String, CurrentHPMSRow As Integer)
        On Error GoTo Add_PBPRecord_Err

        Dim locFieldName As String
        Dim locSQL As String = Nothing
        Dim locMRXSQL As String = Nothing
        Dim fSQL As String

        Dim SQL As String
        Dim AddPBPSql As String = Nothing
        Dim AddMRXSql As String = Nothing

        Dim x As Integer

        fSQL = "QID = '" & Replace(locQID, "'", "''") & "'"

        AddPBPSql = "UPDATE PBP SET "
        AddMRXSql = "UPDATE PBPMRX SET "

        ' The PBP, PBPMRX and PBPMRXSSM rows are inserted first so the UPDATE statements built
        ' below have rows to change.
        SQL = "INSERT INTO PBP(QID,PBP_A_CONTRACT_PERIOD) VALUES('" & Replace(locQID, "'", "''") & "','2022')"
        Transaction.TransactionExecute(PBPDataConn, SQL)

        SQL = "INSERT INTO PBPMRX(QID) VALUES('" & Replace(locQID, "'", "''") & "')"
        Transaction.TransactionExecute(PBPDataConn, SQL)

        SQL = "INSERT INTO PBPMRXSSM(QID) VALUES('" & Replace(locQID, "'", "''") & "')"
        Transaction.TransactionExecute(PBPDataConn, SQL)

        'insert fields from HPMS data
        For x = 0 To HPMSRecSet.Tables("BASE").Columns.Count - 1

            locFieldName = Trim(UCase(HPMSRecSet.Tables("BASE").Columns(x).ColumnName))

            ' InStr is a substring test against the semicolon list, so any column name contained
            ' in that text is skipped as well.
            If InStr("PBP_DELETE_FLAG;PBP_A_SERVICE_HOURS;PBP_A_SERVICE_HOURS_2;PBP_A_NATIONAL_YN;", locFieldName) = 0 Then 'passed quick (mostly) check for meaningful field, i.e. only attributes existing in PBP
                ' PBP_ columns go to PBP and MRX_ columns to PBPMRX, others are ignored; blank or
                ' Null values are left out, leaving those columns unset.
                If Mid(locFieldName, 1, 4) = "PBP_" Then 'PBP field
                    If Trim(HPMSRecSet.Tables("BASE").Rows(CurrentHPMSRow).Item(locFieldName) & Nothing) <> Nothing Then
                        locSQL = locSQL & locFieldName & "='" & Replace(Trim(HPMSRecSet.Tables("BASE").Rows(CurrentHPMSRow).Item(locFieldName) & Nothing), "'", "''") & "',"
                    End If

                Else
                    If Mid(locFieldName, 1, 4) = "MRX_" Then 'MRX field
                        If Trim(HPMSRecSet.Tables("BASE").Rows(CurrentHPMSRow).Item(locFieldName) & Nothing) <> Nothing Then
                            locMRXSQL = locMRXSQL & locFieldName & "='" & Replace(Trim(HPMSRecSet.Tables("BASE").Rows(CurrentHPMSRow).Item(locFieldName) & Nothing), "'", "''") & "',"
                        End If

                    End If

                End If
            End If

        Next

        'update fields inserted above
        If locSQL <> Nothing Then
            AddPBPSql = AddPBPSql & Mid(locSQL, 1, Len(locSQL) - 1) & " WHERE " & fSQL
            Transaction.TransactionExecute(PBPDataConn, AddPBPSql)
        End If

        If locMRXSQL <> Nothing Then
            AddMRXSql = AddMRXSql & Mid(locMRXSQL, 1, Len(locMRXSQL) - 1) & " WHERE " & fSQL
            Transaction.TransactionExecute(PBPDataConn, AddMRXSql)
        End If

        Exit Sub

' With ShowErrors on, the message is shown and the sub ends at the error without the remaining
' updates; otherwise execution resumes at the next statement.
Add_PBPRecord_Err:
        If ShowErrors Then
            MsgBox("Error in AddPlanHPMSData:  " & Err.Description)
        Else
            Resume Next
        End If

    End Sub

    ''' <summary>
    ''' Compares one stored plan with its plan-list row and writes only differing fields. Row
    ''' CurrentPlanRow of PlanRecset holds stored PBP values, PlanDrugData stored MRX values and
    ''' HPMSData the new values; locSQL is the SELECT text listing comparable PBP fields, and
    ''' PBPPlan_Data_changed becomes True on any difference.
    ''' </summary>
    Private Sub UpdatePlanHPMSData(ByRef PlanRecset As DataSet, ByRef PlanDrugData As DataRow, ByRef HPMSData As DataRow, ByRef PBPPlan_Data_changed As Boolean, ByRef locSQL As String, CurrentPlanRow As Integer, locPlanData As clsPlan)

        On Error GoTo UpdatePlanHPMSData_Err

        Dim locFieldName As String
        Dim x As Integer
        Dim fSQL As String
        Dim AddPBPSql As String
        Dim AddMRXSql As String
        Dim locPBPSQL As String = Nothing
        Dim locMRXSQL As String = Nothing
        Dim locQID As String = Nothing
        Dim ACFlagOriginal As Boolean

        locQID = locPlanData.QID
        fSQL = "QID = '" & Replace(locQID, "'", "''") & "'"
        AddPBPSql = "UPDATE PBP SET "
        AddMRXSql = "UPDATE PBPMRX SET "
        ACFlagOriginal = False

        ' locColFieldData describes the plan as the plan list now defines it; PartD_YN is taken
        ' from the new MRX_DRUG_BEN_YN before options load, so the options follow the new drug
        ' benefit.
        Dim locColFieldData As New clsPlan(HPMSData)

        locColFieldData.PartD_YN = HPMSData("mrx_drug_ben_yn") & Nothing
        locColFieldData.PlanOptions = LoadPlanOptions(locColFieldData)

        For x = 0 To HPMSData.Table.Columns.Count - 1

            locFieldName = Trim(UCase(HPMSData.Table.Columns(x).ColumnName))

            If InStr("PBP_DELETE_FLAG;PBP_A_SERVICE_HOURS;PBP_A_SERVICE_HOURS_2;PBP_A_NATIONAL_YN;", locFieldName) = 0 Then
                If Mid(locFieldName, 1, 4) = "PBP_" Then 'PBP field
                    ' Only PBP_ fields found in the local SELECT text are compared, which also
                    ' keeps the lookup in PlanRecset to existing columns.
                    If InStr(locSQL, locFieldName) > 0 Then
                        ' Null and blank compare equal because & Nothing turns a database Null
                        ' into an empty string before trimming.
                        If Trim(PlanRecset.Tables("BASE").Rows(CurrentPlanRow).Item(locFieldName) & Nothing) <> Trim(HPMSData(locFieldName) & Nothing) Then

                            ' A change to one of these plan-defining fields marks the plan '*' and
                            ' re-runs plan type synchronisation with the new plan-list values
                            ' before the field itself is queued.
                            If locFieldName = "PBP_A_PLAN_TYPE" Or locFieldName = "PBP_A_NETWORK_FLAG" Or locFieldName = "PBP_A_CONTRACT_PARTD_FLAG" Or locFieldName = "PBP_A_EGHP_YN" Or locFieldName = "PBP_A_PLATINO_FLAG" Or locFieldName = "PBP_A_SPECIAL_NEED_FLAG" Or locFieldName = "PBP_A_SPECIAL_NEED_PLAN_TYPE" Or locFieldName = "PBP_A_VBID_INDICATOR" Or locFieldName = "PBP_A_PARTD_MODEL_FLAG" Or locFieldName = "PBP_A_PDSS_MODEL_FLAG" Then
                                Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & Replace(locQID, "'", "''") & "'", "ISINUSE", "*")
                                locColFieldData.TryFillStandardBidData()
                                HPMSSynchPlanTypes(PlanRecset, "UPDATEPLAN", CurrentPlanRow, locPlanData, locColFieldData)
                                ACFlagOriginal = False
                            End If

                            ' A value that is blank after trimming is stored as Null rather than
                            ' an empty string.
                            If Trim(HPMSData(locFieldName) & Nothing) = Nothing Then 'update field to Null
                                locPBPSQL = locPBPSQL & locFieldName & "=Null,"
                            Else 'update field to current value in HPMS file
                                locPBPSQL = locPBPSQL & locFieldName & "='" & Replace(Trim(HPMSData(locFieldName) & Nothing), "'", "''") & "',"
                            End If
                            ' ISINUSE is cleared on the first changed PBP field and again after a
                            ' plan-defining field sets it. MRX changes below clear it on every change.
                            If Not ACFlagOriginal Then
                                Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & Replace(locQID, "'", "''") & "'", "ISINUSE", Nothing)
                                ACFlagOriginal = True
                            End If

                            ' Changes to these fields also reset STATUS_RX to '2', and a VBID
                            ' indicator change resets STATUS_B19 to '2'.
                            If locFieldName = "PBP_A_VBID_INDICATOR" Or locFieldName = "PBP_A_PARTD_MODEL_FLAG" Or locFieldName = "PBP_A_PDSS_MODEL_FLAG" Then
                                Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", fSQL, "STATUS_RX", "2")
                            End If

                            If locFieldName = "PBP_A_VBID_INDICATOR" Then
                                Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", fSQL, "STATUS_B19", "2")
                            End If

                            PBPPlan_Data_changed = True
                        End If
                    End If
                Else
                    If Mid(locFieldName, 1, 4) = "MRX_" Then 'MRX field
                        ' MRX fields are compared with the stored drug row; a changed
                        ' MRX_DRUG_BEN_YN also triggers plan type synchronisation, and every MRX
                        ' difference clears ISINUSE.
                        If Trim(PlanDrugData(locFieldName) & Nothing) <> Trim(HPMSData(locFieldName) & Nothing) Then

                            If locFieldName = "MRX_DRUG_BEN_YN" Then
                                Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & Replace(locQID, "'", "''") & "'", "ISINUSE", "*")
                                locColFieldData.TryFillStandardBidData()
                                HPMSSynchPlanTypes(PlanRecset, "UPDATEPLAN", CurrentPlanRow, locPlanData, locColFieldData)
                            End If

                            If Trim(HPMSData(locFieldName) & Nothing) = Nothing Then 'update field to Null
                                locMRXSQL = locMRXSQL & locFieldName & "=Null,"
                            Else 'update field to current value in HPMS file
                                locMRXSQL = locMRXSQL & locFieldName & "='" & Replace(Trim(HPMSData(locFieldName) & Nothing), "'", "''") & "',"
                            End If

                            Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & Replace(locQID, "'", "''") & "'", "ISINUSE", Nothing)
                            PBPPlan_Data_changed = True
                        End If

                    End If

                End If
            End If

        Next

        ' Even without a field change, a status_rx that contradicts the new section_rx option
        ' triggers plan type synchronisation, with ISINUSE set before it and cleared after.
        If CheckSectionStatus(locColFieldData, PlanRecset.Tables(0).Rows(CurrentPlanRow).Item("status_rx") & Nothing) = False Then 'this should prevent a crash for one user when other users have BPT's open.
            Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & Replace(locQID, "'", "''") & "'", "ISINUSE", "*")
            HPMSSynchPlanTypes(PlanRecset, "UPDATEPLAN", CurrentPlanRow, locPlanData, locColFieldData)
            Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & Replace(locQID, "'", "''") & "'", "ISINUSE", Nothing)
        End If

        ' The collected PBP and PBPMRX changes are written only after all synchronisation calls.
        If locPBPSQL <> Nothing Then
            AddPBPSql = AddPBPSql & Mid(locPBPSQL, 1, Len(locPBPSQL) - 1) & " WHERE " & fSQL
            Transaction.TransactionExecute(PBPDataConn, AddPBPSql)
        End If

        If locMRXSQL <> Nothing Then
            AddMRXSql = AddMRXSql & Mid(locMRXSQL, 1, Len(locMRXSQL) - 1) & " WHERE " & fSQL
            Transaction.TransactionExecute(PBPDataConn, AddMRXSql)
            ' After MRX changes, STATUS_B15 is reset to '2' when the plan now has a drug benefit,
            ' section B15 is active and StandardBid_B is not '1'.
            If (HPMSData("MRX_DRUG_BEN_YN") & Nothing) = "1" AndAlso locColFieldData.PlanOptions("SECTION_B15") = "1" AndAlso locColFieldData.StandardBid_B <> "1" Then
                Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", fSQL, "STATUS_B15", "2")
            End If
        End If

        Exit Sub

UpdatePlanHPMSData_Err:
        If ShowErrors Then
            MsgBox("Error in UpdatePlanHPMSData: " & Err.Description)
        Else
            Resume Next
        End If

    End Sub

    ''' <summary>
    ''' True when status_rx fits the section_rx option: option 2 needs an empty status, option 1 a
    ''' non-empty one, and other option values pass. Comparing with Nothing treats an empty string
    ''' as blank, and any exception, such as a missing option key, leaves the result True.
    ''' </summary>
    Public Function CheckSectionStatus(newPlanData As clsPlan, status_rx As String) As Boolean


        CheckSectionStatus = True

        Try
            If newPlanData.PlanOptions("section_rx") = 2 AndAlso status_rx <> Nothing Then 'should be blank
                CheckSectionStatus = False
            ElseIf newPlanData.PlanOptions("section_rx") = 1 AndAlso status_rx = Nothing Then 'should NOT be blank
                CheckSectionStatus = False
            End If

        Catch ex As Exception

        End Try


    End Function

End Module
