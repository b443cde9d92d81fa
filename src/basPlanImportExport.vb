''' <summary>
''' Moves a chosen set of plans between the three master Access databases and a zip that holds
''' PBP2022.MDB, PBPPLANS2022.MDB and VBID_PBP2022.MDB. The masters are reached through PBPDataConn,
''' PBPPlansConn and VBIDDataConn. Export fills empty copies with Jet SELECT ... INTO statements
''' limited to the plan IDs, adds indexes from the PBP_INDEX dictionary, zips the copies, sets the
''' exported plans' isinuse flag in the master and records history through AddHistory. Import scans
''' a folder for PBP2022IE_ zips, unzips them and rejects files whose VERSION table lacks the
''' expected version strings; for each remaining table, UpdateMasterFromImport deletes the plans'
''' master rows and then inserts the file's rows. Every step goes through fixed file names in one
''' folder, so a copy or unzip must come before any connection to those names is opened, and
''' ShowErrors decides what each error handler does.
''' </summary>
Module basPlanImportExport
    ''' <summary>
    ''' Deletes every working .MDB file the export creates in ImpExpPath, so a cancelled export
    ''' leaves none of them behind.
    ''' </summary>
    Public Sub ClearExportFiles()

        ' Resume Next lets each delete run even when an earlier file is missing or locked, so
        ' cleanup works wherever the export stopped.
        On Error Resume Next

        My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "IEPBP2022.MDB")
        My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "IEPBPPLANS2022.MDB")
        My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "PBP2022.MDB")
        My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "PBPPLANS2022.MDB")
        My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "IEVBID_PBP2022.MDB")
        My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "VBID_PBP2022.MDB")

    End Sub
    ''' <summary>
    ''' Exports the plan IDs in n on a BackgroundWorker, reporting progress from 0 to 100. Returns n
    ''' on success or cancel and Nothing after an error. Cancellation is checked after the empty
    ''' copies are made and after each table, and each check removes the working files through
    ''' ClearExportFiles.
    ''' </summary>
    Public Function ExportPlans(ByVal n As List(Of String), ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As List(Of String)

        On Error GoTo ErrorHandler

        Dim strPlanList As String = Nothing
        Dim locCount As Integer
        Dim strSQL As String = Nothing
        Dim objDT As System.Data.DataTable = Nothing
        Dim objDS As DataSet = Nothing
        Dim Stamp As String = Nothing
        Dim dblProgress As Integer = Nothing
        ' Points at the export's own working copy of the PBP data, not the master, so the [user]
        ' update and the index creation below touch only the file that gets zipped.
        Dim strHistoryConn As String = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & Share.QualifyPath(My.Settings.ImpExpPath) & "iepbp2022.mdb"

        worker.ReportProgress(dblProgress, "Beginning export process...")

        ' Builds a SQL IN list with each ID quoted and inner quotes doubled. For example, n =
        ' {"A1", "B'2"} gives 'A1','B''2', and the trailing comma is cut off next.
        For locCount = 0 To n.Count - 1

            strPlanList = strPlanList & "'" & Replace(n(locCount), "'", "''") & "',"

        Next

        ' With an empty n the list is still empty and Mid gets a length of -1, which raises an
        ' error and sends control to ErrorHandler before any file is touched.
        strPlanList = Mid(strPlanList, 1, Len(strPlanList) - 1)

        'COPY EMPTY .MDB FILE TO ImpExp PATH
        My.Computer.FileSystem.CopyFile(Share.QualifyPath(System.Windows.Forms.Application.StartupPath) & "empty.MDB", Share.QualifyPath(My.Settings.ImpExpPath) & "IEPBP2022.MDB", True)
        ' Each of the three working files, including the one copied on the line above, starts as a
        ' fresh copy of empty.MDB that overwrites any leftover, so the SELECT ... INTO statements
        ' below create every table from scratch.
        My.Computer.FileSystem.CopyFile(Share.QualifyPath(System.Windows.Forms.Application.StartupPath) & "empty.MDB", Share.QualifyPath(My.Settings.ImpExpPath) & "IEPBPPLANS2022.MDB", True)
        My.Computer.FileSystem.CopyFile(Share.QualifyPath(System.Windows.Forms.Application.StartupPath) & "empty.MDB", Share.QualifyPath(My.Settings.ImpExpPath) & "IEVBID_PBP2022.MDB", True)

        ' A cancel here has only the empty copies to remove, and n goes back to the caller
        ' unchanged.
        If worker.CancellationPending = True Then
            e.Cancel = True
            ClearExportFiles()
            Return n
        End If

        dblProgress = 15
        worker.ReportProgress(dblProgress)
        ' The schema rows list the tables of the master plans database, and each TABLE_NAME drives
        ' at most one copy statement.
        objDT = basPBPTransact.GetTableSchemaDataSet(PBPPlansConn)
        worker.ReportProgress(dblProgress, "Exporting data from PBPPLANS2022.MDB")

        For locCount = 0 To objDT.Rows.Count - 1

            strSQL = ""

            ' Tables are chosen by upper-case name: the first group is copied whole, the second
            ' only for the selected plans, and any other table is skipped because strSQL stays
            ' empty.
            Select Case UCase(objDT.Rows(locCount).Item("TABLE_NAME"))
                Case "USER", "MEDPARTB_PREM", "SYSTEMINDEXES"
                    ' Jet's SELECT ... INTO ... IN 'file' creates the table inside the external
                    ' .MDB and copies the rows into it; the brackets let names such as USER pass
                    ' as table names.
                    strSQL = "SELECT [" & Trim(CStr(objDT.Rows(locCount).Item("TABLE_NAME"))) & "].* INTO [" & objDT.Rows(locCount).Item("TABLE_NAME") & "] IN '" & My.Settings.ImpExpPath & "IEPBPPLANS" & "2022" & ".MDB' FROM [" & objDT.Rows(locCount).Item("TABLE_NAME") & "]"
                Case "PBPPLANS", "PBPREGIONS", "PLAN_AREAS"
                    ' Filtered on pbp_a_squish_id, so a list of 'A1','B2' copies only those two
                    ' plans' rows of PBPPLANS, PBPREGIONS or PLAN_AREAS.
                    strSQL = "SELECT " & Trim(CStr(objDT.Rows(locCount).Item("TABLE_NAME"))) & ".* INTO " & objDT.Rows(locCount).Item("TABLE_NAME") & " IN '" & My.Settings.ImpExpPath & "IEPBPPLANS" & "2022" & ".MDB' FROM " & objDT.Rows(locCount).Item("TABLE_NAME") & " WHERE pbp_a_squish_id IN (" & strPlanList & ")"
                Case Else
            End Select

            ' Runs on the master plans connection, which reads the source table and writes into
            ' the external file named in the IN clause.
            If strSQL <> "" Then Call Transaction.TransactionExecute(PBPPlansConn, strSQL)

            If worker.CancellationPending = True Then
                e.Cancel = True
                ClearExportFiles()
                Return n
            End If

        Next

        objDT.Dispose()

        dblProgress = 30
        worker.ReportProgress(dblProgress)
        objDT = basPBPTransact.GetTableSchemaDataSet(PBPDataConn)
        worker.ReportProgress(dblProgress, "Exporting data from PBP2022.MDB")

        For locCount = 0 To objDT.Rows.Count - 1

            strSQL = ""

            Select Case UCase(objDT.Rows(locCount).Item("TABLE_NAME"))
                ' In the PBP data the listed tables go over whole. Every other table is filtered
                ' by qid, so each such table needs a qid column or its statement fails into
                ' ErrorHandler.
                Case "DELETED_PLANS", "USER", "SYSTEMINDEXES", "PATCH_HISTORY", "VERSION"
                    strSQL = "SELECT [" & Trim(CStr(objDT.Rows(locCount).Item("TABLE_NAME"))) & "].* INTO [" & objDT.Rows(locCount).Item("TABLE_NAME") & "] IN '" & My.Settings.ImpExpPath & "IEPBP" & "2022" & ".MDB' FROM [" & objDT.Rows(locCount).Item("TABLE_NAME") & "]"
                Case Else
                    strSQL = "SELECT " & Trim(CStr(objDT.Rows(locCount).Item("TABLE_NAME"))) & ".* INTO " & objDT.Rows(locCount).Item("TABLE_NAME") & " IN '" & My.Settings.ImpExpPath & "IEPBP" & "2022" & ".MDB' FROM " & objDT.Rows(locCount).Item("TABLE_NAME") & " WHERE qid IN (" & strPlanList & ")"
            End Select

            If strSQL <> "" Then Call Transaction.TransactionExecute(PBPDataConn, strSQL)

            ' Checking after each table means a cancel mid-loop leaves a partly filled copy, which
            ' ClearExportFiles then deletes.
            If worker.CancellationPending = True Then
                e.Cancel = True
                ClearExportFiles()
                Return n
            End If

        Next

        objDT.Dispose()

        dblProgress = 60
        worker.ReportProgress(dblProgress)
        objDT = basPBPTransact.GetTableSchemaDataSet(VBIDDataConn)
        worker.ReportProgress(dblProgress, "Exporting data from VBID_PBP2022.MDB")

        For locCount = 0 To objDT.Rows.Count - 1

            strSQL = ""

            Select Case UCase(objDT.Rows(locCount).Item("TABLE_NAME"))
                ' The VBID data follows the same whole-or-filtered rule as the PBP data, written
                ' into IEVBID_PBP2022.MDB.
                Case "DELETED_PLANS", "USER", "SYSTEMINDEXES", "PATCH_HISTORY", "VERSION"
                    strSQL = "SELECT [" & Trim(CStr(objDT.Rows(locCount).Item("TABLE_NAME"))) & "].* INTO [" & objDT.Rows(locCount).Item("TABLE_NAME") & "] IN '" & My.Settings.ImpExpPath & "IEVBID_PBP" & "2022" & ".MDB' FROM [" & objDT.Rows(locCount).Item("TABLE_NAME") & "]"
                Case Else
                    strSQL = "SELECT " & Trim(CStr(objDT.Rows(locCount).Item("TABLE_NAME"))) & ".* INTO " & objDT.Rows(locCount).Item("TABLE_NAME") & " IN '" & My.Settings.ImpExpPath & "IEVBID_PBP" & "2022" & ".MDB' FROM " & objDT.Rows(locCount).Item("TABLE_NAME") & " WHERE qid IN (" & strPlanList & ")"
            End Select

            If strSQL <> "" Then Call Transaction.TransactionExecute(VBIDDataConn, strSQL)

            If worker.CancellationPending = True Then
                e.Cancel = True
                ClearExportFiles()
                Return n
            End If

        Next

        objDT.Dispose()

        dblProgress = 75
        worker.ReportProgress(dblProgress)

        'SET EXPORTED BY
        objDS = Transaction.OpenRecordset("SELECT isinuse FROM [user]", strHistoryConn, Nothing)

        ' One SaveSQLToDBRaw call is made per row of [user], each naming the isinuse field, and
        ' all of them go through strHistoryConn to the exported copy rather than the master.
        For locCount = 0 To objDS.Tables("BASE").Rows.Count - 1
            Transaction.SaveSQLToDBRaw(strHistoryConn, "[user]", Nothing, "isinuse", Nothing)
        Next

        objDS.Dispose()

        dblProgress = 80
        ' Tables made by SELECT ... INTO carry no indexes, so the dictionary's indexes are rebuilt
        ' on the exported PBP copy before it is zipped.
        Call CreatePBPIndexes(strHistoryConn)

        'add files to zip

        Stamp = Replace(Replace(System.DateTime.Now.ToString, "/", "-"), ":", "-")

        ' The stamp is the current time in the machine's culture format, with slashes and colons
        ' turned into dashes because Windows file names cannot contain them. A time of 1:05:09
        ' becomes 1-05-09, and any spaces stay in the name.
        worker.ReportProgress(dblProgress, "Creating PBP2022IE_" & Stamp & ".ZIP")

        'FOLLOWING IS ADDED BECAUSE OF ERROR CORRECTION TO EXPORT
        My.Computer.FileSystem.CopyFile(Share.QualifyPath(My.Settings.ImpExpPath) & "IEPBP2022.MDB", Share.QualifyPath(My.Settings.ImpExpPath) & "PBP2022.MDB", True)
        ' The zip entries must carry the plain names PBP2022.MDB, PBPPLANS2022.MDB and
        ' VBID_PBP2022.MDB, which are the names ImportPlans opens after unzipping, so the IE
        ' copies are duplicated under those names first.
        My.Computer.FileSystem.CopyFile(Share.QualifyPath(My.Settings.ImpExpPath) & "IEPBPPLANS2022.MDB", Share.QualifyPath(My.Settings.ImpExpPath) & "PBPPLANS2022.MDB", True)
        My.Computer.FileSystem.CopyFile(Share.QualifyPath(My.Settings.ImpExpPath) & "IEVBID_PBP2022.MDB", Share.QualifyPath(My.Settings.ImpExpPath) & "VBID_PBP2022.MDB", True)

        Dim files As Collection = Nothing
        ' The Collection is keyed by full file name, so adding the same file twice would raise an
        ' error. Each clsFilesToZip carries the name and the last write time read just after the
        ' copy.
        files = New Collection
        Dim zipFile As New clsFilesToZip
        zipFile.FileName = My.Settings.ImpExpPath & "PBP2022.MDB"
        zipFile.FileDateTime = My.Computer.FileSystem.GetFileInfo(zipFile.FileName).LastWriteTime
        files.Add(zipFile, zipFile.FileName)
        zipFile = Nothing
        zipFile = New clsFilesToZip
        zipFile.FileName = My.Settings.ImpExpPath & "PBPPLANS2022.MDB"
        zipFile.FileDateTime = My.Computer.FileSystem.GetFileInfo(zipFile.FileName).LastWriteTime
        files.Add(zipFile, zipFile.FileName)
        zipFile = Nothing
        zipFile = New clsFilesToZip
        zipFile.FileName = My.Settings.ImpExpPath & "VBID_PBP2022.MDB"
        zipFile.FileDateTime = My.Computer.FileSystem.GetFileInfo(zipFile.FileName).LastWriteTime
        files.Add(zipFile, zipFile.FileName)
        zipFile = Nothing
        ' Writes one archive into ImpExpPath whose PBP2022IE_ prefix and .ZIP suffix match the
        ' pattern ImportPlans looks for.
        basZip.ZipFiles(files, My.Settings.ImpExpPath & "PBP2022IE_" & Stamp & ".ZIP")

        'remove files
        My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "IEPBP2022.MDB")
        ' Once the archive exists, all six working files are removed, so only the zip remains in
        ' ImpExpPath.
        My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "IEPBPPLANS2022.MDB")
        My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "PBP2022.MDB")
        My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "PBPPLANS2022.MDB")
        My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "IEVBID_PBP2022.MDB")
        My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "VBID_PBP2022.MDB")

        'SET QIDs TO OPEN 
        'SET TO EXPORTED 
        dblProgress = 90
        worker.ReportProgress(dblProgress, "Setting the exported plans to Open status")

        ' Here the master PBP table, not the copy, gets isinuse set to "*" for the exported IDs,
        ' which the closing message describes as the asterisk in the Open column.
        Call Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "QID IN (" & strPlanList & ")", "isinuse", "*")

        'ADD TO THE PLAN HISTORY
        For locCount = 0 To n.Count - 1
            ' Adds one history entry per exported ID, stamped with CurrentUser and the current
            ' time.
            Call AddHistory(n(locCount), "Plan exported", "EXP", CurrentUser, Now)
        Next

        dblProgress = 100
        worker.ReportProgress(dblProgress, "Export processing complete")

        Share.FuOKMsgBox("The plan(s) have been exported. The Open status for exported plans is turned on. An asterisk will appear under the Open column next to the exported plan(s) on the PBP Management Screen. The export file is located in " & My.Settings.ImpExpPath & ". Send this file to the appropriate individual.")

        Return n

' Both branches leave the function returning Nothing; ShowErrors only decides whether the error
' text is shown first. ClearExportFiles is not called on this path.
ErrorHandler:

        If ShowErrors = True Then
            Share.MsgBox(Err.Description)
        Else
            Exit Function
        End If

    End Function
    ''' <summary>
    ''' Imports, on a BackgroundWorker, every PBP2022IE_ zip in ImpExpPath, taking from each only
    ''' the plans whose IDs are in n. Zips with none of those plans are skipped, and zips that fail
    ''' the version check are listed in the closing message. Returns n when finished or cancelled
    ''' and Nothing after an error.
    ''' </summary>
    Public Function ImportPlans(ByVal n As List(Of String), ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As List(Of String)

        On Error GoTo ErrorHandler

        Dim strPlanList As String = Nothing
        Dim strQuid As String = Nothing
        Dim strSelectedPlan As String
        Dim locCount As Integer
        Dim strSQL As String
        Dim objDT As System.Data.DataTable = Nothing
        ' Points at the unzipped PBP2022.MDB in ImpExpPath, so it is only meaningful after
        ' UnzipFile has run for the current zip; every zip reuses the same name.
        Dim strHistoryConn As String = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & Share.QualifyPath(My.Settings.ImpExpPath) & "pbp2022.mdb"
        Dim dblProgress As Integer = Nothing
        Dim locTable As String = Nothing
        Dim locFile As String = Nothing
        ' The file list is read once before the loop, so files that appear in the folder later are
        ' not visited.
        Dim inArray() As String = System.IO.Directory.GetFiles(My.Settings.ImpExpPath, "*", System.IO.SearchOption.TopDirectoryOnly)
        Dim objDS As DataSet = Nothing
        Dim objConn As System.Data.OleDb.OleDbConnection
        Dim columnRestrictions(3) As String
        Dim VersionFound As Boolean
        Dim strFileList As String = Nothing
        Dim strVersion As String = ""
        Dim strFile As String = ""
        Dim intPlansImported As Integer

        For locCount = 0 To n.Count - 1
            strPlanList = strPlanList & "'" & Replace(n(locCount), "'", "''") & "',"
        Next
        ' As in ExportPlans, an empty n gives Mid a length of -1, which raises an error and ends
        ' the import through ErrorHandler.
        strPlanList = Mid(strPlanList, 1, Len(strPlanList) - 1)
        For Each locFile In inArray
            strQuid = Nothing
            VersionFound = False
            ' A cancel still reports how many zips were already imported and which were rejected
            ' before returning.
            If worker.CancellationPending = True Then
                e.Cancel = True
                If strFileList <> "" Then
                    strFileList = vbCrLf & vbCrLf & "The Following files could not be imported because they were exported from a different version of PBP. " & vbCrLf & strFileList
                    Share.FuOKMsgBox("Import processing completed. " & intPlansImported & " files imported." & strFileList)
                Else
                    Share.FuOKMsgBox("Import processing completed. " & intPlansImported & " files imported.")
                End If
                Return n
            End If
            ' Matching is case-insensitive and runs on the whole path, so any file whose path
            ' contains both PBP2022IE_ and .ZIP qualifies.
            If InStr(UCase(Trim(locFile)), "PBP2022IE_") > 0 And InStr(UCase(locFile), ".ZIP") > 0 Then
                Call basZip.UnzipFile(locFile, False, My.Settings.ImpExpPath)
                dblProgress = 10
                ' strFile is the path from PBP2022IE_ onward, up to 999 characters, and serves
                ' only as the file's name in the rejection list.
                strFile = Mid(locFile, InStr(UCase(locFile), "PBP2022IE_"), 999)
                Dim blnOK As Boolean = True
                'SET PLAN SQUISH ID FOR ANY PLANS IMPORTED
                strSQL = "SELECT qid FROM PBP WHERE qid IN (" & strPlanList & ")"
                ' Keeps only IDs that are both selected in n and present in the unzipped file,
                ' rebuilt as a quoted list with a trailing comma such as 'A1','B2',.
                objDS = Transaction.OpenRecordset(strSQL, strHistoryConn, Nothing)
                For locCount = 0 To objDS.Tables("BASE").Rows.Count - 1
                    With objDS.Tables("BASE").Rows(locCount)
                        strQuid = strQuid & "'" & Replace(Trim(CStr(.Item("QID") & Nothing)), "'", "''") & "',"
                    End With
                Next
                objDS.Dispose()
                'IF NO MATCHING PLANS, THEN EXIT FILE
                If strQuid = Nothing Then
                    ' With no selected plan in this zip, nothing is reported, counted or listed,
                    ' and the loop moves on to the next file.
                    GoTo Leave
                End If
                worker.ReportProgress(dblProgress, "Importing plans from " & locFile)
                'CHECK VERSIONS - OPEN TABLES

                columnRestrictions(0) = Nothing
                columnRestrictions(1) = Nothing
                ' GetSchema column restrictions are catalog, schema, table and column, so this
                ' asks whether the file has a VERSION table with a PBPVERSION column; no rows
                ' means the file is rejected.
                columnRestrictions(2) = "VERSION"
                columnRestrictions(3) = "PBPVERSION"
                objConn = New System.Data.OleDb.OleDbConnection(strHistoryConn)
                objConn.Open()
                objDT = objConn.GetSchema(OleDb.OleDbMetaDataCollectionNames.Columns, columnRestrictions)
                objConn.Close()
                ' A True VersionFound makes the import step below skip this file.
                If objDT.Rows.Count = 0 Then
                    strFileList = strFileList & vbTab & strFile & vbCrLf
                    VersionFound = True
                End If
                objDT.Dispose()
                If VersionFound = False Then
                    strSQL = "SELECT * FROM [version]"
                    objDS = Transaction.OpenRecordset(strSQL, strHistoryConn, Nothing)
                    If objDS.Tables("BASE").Rows.Count > 0 Then
                        ' The first row of [version] must hold pbpversion "2022.T1". Any other
                        ' value rejects the file and deletes its three unzipped databases.
                        If objDS.Tables("BASE").Rows(0).Item("pbpversion") <> "2022.T1" Then
                            strFileList = strFileList & vbTab & strFile & vbCrLf
                            My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "PBP2022.MDB")
                            My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "PBPPLANS2022.MDB")
                            My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "VBID_PBP2022.MDB")
                            VersionFound = True
                        Else
                            On Error Resume Next
                            ' "zebra" survives if reading test_qa_version fails, for example when
                            ' the column is absent, so such a file fails the comparison below and
                            ' is rejected.
                            strVersion = "zebra"
                            strVersion = objDS.Tables("BASE").Rows(0).Item("test_qa_version") & ""
                            On Error GoTo ErrorHandler
                            If strVersion <> "22.0.2.1T" Then
                                strFileList = strFileList & vbTab & strFile & vbCrLf
                                My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "PBP2022.MDB")
                                My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "PBPPLANS2022.MDB")
                                My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "VBID_PBP2022.MDB")
                                VersionFound = True
                            End If
                        End If
                    Else
                        ' An empty [version] table is handled the same way as a wrong version.
                        strFileList = strFileList & vbTab & strFile & vbCrLf
                        My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "PBP2022.MDB")
                        My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "PBPPLANS2022.MDB")
                        My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "VBID_PBP2022.MDB")
                        VersionFound = True
                    End If
                    objDS.Dispose()
                End If
                If VersionFound = False Then
                    ' Drops the trailing comma so strQuid can go inside IN (...). The three
                    ' plan-level tables are replaced by PBP_A_SQUISH_ID first, then the data
                    ' tables by QID.
                    strQuid = Mid(strQuid, 1, Len(strQuid) - 1)
                    'UPDATE PBPPLANS TABLES
                    Call UpdateMasterFromImport(strQuid, "PBPPLANS", "PBPPLANS", "PBP_A_SQUISH_ID", worker)
                    dblProgress = 20
                    worker.ReportProgress(dblProgress)
                    Call UpdateMasterFromImport(strQuid, "PBPREGIONS", "PBPPLANS", "PBP_A_SQUISH_ID", worker)
                    dblProgress = 30
                    worker.ReportProgress(dblProgress)
                    Call UpdateMasterFromImport(strQuid, "PLAN_AREAS", "PBPPLANS", "PBP_A_SQUISH_ID", worker)
                    dblProgress = 40
                    worker.ReportProgress(dblProgress)

                    ' The table list comes from the master PBP database, not the import file, so
                    ' each master table outside the excluded names is expected in the file as
                    ' well.
                    objDT = basPBPTransact.GetTableSchemaDataSet(PBPDataConn)
                    For locCount = 0 To objDT.Rows.Count - 1
                        locTable = Trim(UCase(objDT.Rows(locCount).Item("TABLE_NAME")))
                        Select Case locTable
                            ' These tables keep their master contents on import.
                            Case "DELETED_PLANS", "USER", "SYSTEMINDEXES", "PATCH_HISTORY", "VERSION"
                            Case Else
                                Call UpdateMasterFromImport(strQuid, locTable, "PBP", "QID", worker)
                        End Select
                    Next
                    objDT.Dispose()
                    dblProgress = 75
                    worker.ReportProgress(dblProgress, "Deleting temporary files")
                    'UPDATE VBID_PBP TABLES
                    objDT = basPBPTransact.GetTableSchemaDataSet(VBIDDataConn)
                    ' The VBID tables get the same per-table replacement, keyed by QID, against
                    ' VBIDDataConn.
                    For locCount = 0 To objDT.Rows.Count - 1
                        locTable = Trim(UCase(objDT.Rows(locCount).Item("TABLE_NAME")))
                        Select Case locTable
                            Case "DELETED_PLANS", "USER", "SYSTEMINDEXES", "PATCH_HISTORY", "VERSION"
                            Case Else
                                Call UpdateMasterFromImport(strQuid, locTable, "VBID_PBP", "QID", worker)
                        End Select
                    Next
                    objDT.Dispose()
                    dblProgress = 90
                    worker.ReportProgress(dblProgress, "Deleting temporary files")
                    'REMOVE FILES
                    My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "PBP2022.MDB")
                    ' The three unzipped databases are removed once every table is merged; the zip
                    ' itself stays in ImpExpPath.
                    My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "PBPPLANS2022.MDB")
                    My.Computer.FileSystem.DeleteFile(My.Settings.ImpExpPath & "VBID_PBP2022.MDB")
                    'PUT IMPORTED PLANS ON THE HISTORY REPORT
                    Do While strQuid <> Nothing
                        ' Walks strQuid on the rule that each ID is 11 characters with no doubled
                        ' quotes: Mid from 2 for 11 takes the first ID, and Mid from 15 skips
                        ' quote, ID, quote and comma. For 'ABCDEFGHIJK','LMNOPQRSTUV', the first
                        ' pass logs ABCDEFGHIJK and leaves 'LMNOPQRSTUV'; the second pass logs
                        ' that ID and exits because no comma is left.
                        strSelectedPlan = Mid(strQuid, 2, 11)
                        Call AddHistory(strSelectedPlan, "Plan imported", "IMP", CurrentUser, Now)
                        If InStr(strQuid, ",") > 0 Then
                            strQuid = Mid(strQuid, 15)
                        Else
                            Exit Do
                        End If
                    Loop
                    ' The counter grows once per accepted zip, not once per plan, matching the
                    ' "files imported" wording of the message.
                    intPlansImported += 1
                End If
                dblProgress = 100
' A skipped zip jumps here, past the dblProgress = 100 step.
Leave:
            End If
        Next
        worker.ReportProgress(dblProgress, "Import processing complete.")
        If strFileList <> "" Then
            strFileList = vbCrLf & vbCrLf & "The Following files could not be imported because they were exported from a different version of PBP. " & vbCrLf & strFileList
            Share.FuOKMsgBox("Import processing completed. " & intPlansImported & " files imported." & strFileList)
        Else
            Share.FuOKMsgBox("Import processing completed. " & intPlansImported & " files imported.")
        End If
        Return n

ErrorHandler:

        If ShowErrors = True Then
            Share.MsgBox(Err.Description)
        Else
            Exit Function
        End If

    End Function
    ''' <summary>
    ''' Imports, without a worker, every PBP2022IE_ zip found in the application startup folder,
    ''' unzipping each into path and merging all of its plans plus its USER rows into the masters.
    ''' path is joined straight to file names in the deletes, so it must end with a folder
    ''' separator.
    ''' </summary>
    Public Sub ImportPlans(ByVal fileName As String, ByVal path As String)

        On Error GoTo ErrorHandler

        Dim strQuid As String = Nothing
        Dim strSelectedPlan As String
        Dim strPlanList As String = Nothing
        Dim locCount As Integer
        Dim strSQL As String
        ' Points at the PBP2022.MDB unzipped into path, so it is only meaningful after UnzipFile
        ' has run for the current zip.
        Dim strHistoryConn As String = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & Share.QualifyPath(path) & "pbp2022.mdb"
        Dim locTable As String = Nothing
        Dim locFile As String = Nothing
        Dim inArray() As String = System.IO.Directory.GetFiles(System.Windows.Forms.Application.StartupPath, "*", System.IO.SearchOption.TopDirectoryOnly)
        Dim objDS As DataSet = Nothing
        Dim objConn As System.Data.OleDb.OleDbConnection
        Dim columnRestrictions(3) As String
        Dim VersionFound As Boolean
        Dim strFileList As String = Nothing
        Dim strExportStart As String = ""
        Dim strExportDate As String = ""
        Dim intPlansImported As Integer

        For Each locFile In inArray
            strPlanList = Nothing
            VersionFound = False
            If InStr(UCase(Trim(locFile)), "PBP2022IE_") > 0 And InStr(UCase(locFile), ".ZIP") > 0 Then
                ' Unzips into path; every later connection and delete in this pass refers to the
                ' files there.
                Call basZip.UnzipFile(locFile, path)

                strExportStart = Mid(locFile, InStr(UCase(locFile), "PBP2022IE_"), 999)
                'FOR ALL PLANS IN THE FILE - UPDATE EACH PLAN, PBP EACH TABLE, THEN VBID EACH TABLE
                'GET THE QID LIST

                strQuid = Nothing
                ' Takes every QID in the file rather than a selection, quoting each one and
                ' doubling inner quotes.
                Using dsQIDs As DataSet = Transaction.OpenRecordset("select qid from pbp", strHistoryConn, Nothing)
                    For locCount = 0 To dsQIDs.Tables(0).Rows.Count - 1
                        strQuid = String.Concat(strQuid, "'", Replace(dsQIDs.Tables(0).Rows(locCount).Item("QID").ToString, "'", "''"), "',")
                    Next

                    ' A file with no PBP rows leaves strQuid as Nothing, so TrimEnd raises an
                    ' error. With ShowErrors off, Resume Next carries on and the If below skips
                    ' the file; with it on, the message ends the whole import.
                    strQuid = strQuid.TrimEnd(",")

                End Using

                strSQL = "select [username] from [user] where [access] = 'S'"
                ' Replaces the global CurrentUser with the file's user whose access is 'S'.
                ' AddHistory below records that name, and the value stays set after this sub
                ' returns.
                CurrentUser = Transaction.GetScalar(strSQL, strHistoryConn)

                'SET PLAN SQUISH ID FOR ANY PLANS IMPORTED

                Dim blnOK As Boolean = True

                strPlanList = strQuid

                ' An empty plan list means there is nothing to merge, and the file is neither
                ' counted nor listed as rejected.
                If strPlanList <> Nothing Then
                    'CHECK VERSION NUMBERS - MUST BE 2022.T1
                    columnRestrictions(0) = Nothing
                    columnRestrictions(1) = Nothing
                    columnRestrictions(2) = "VERSION"
                    columnRestrictions(3) = "PBPVERSION"
                    objConn = New System.Data.OleDb.OleDbConnection(strHistoryConn)
                    objConn.Open()

                    ' Runs the same VERSION.PBPVERSION column test as the worker import, closing
                    ' the connection as soon as the schema rows are read.
                    Using versionTable As System.Data.DataTable = objConn.GetSchema(OleDb.OleDbMetaDataCollectionNames.Columns, columnRestrictions)

                        objConn.Close()

                        If versionTable.Rows.Count = 0 Then
                            strFileList = String.Concat(strFileList, vbTab, strExportStart, vbCrLf)
                            VersionFound = True
                        End If

                    End Using

                    'CHECK VERSIONS - OPEN TABLES
                    If VersionFound = False Then
                        strSQL = "SELECT * FROM [version]"
                        objDS = Transaction.OpenRecordset(strSQL, strHistoryConn, Nothing)
                        If objDS.Tables("BASE").Rows.Count > 0 Then

                            ' Applies the same version rules as the worker import; a rejected file
                            ' loses its three unzipped databases from path.
                            If objDS.Tables("BASE").Rows(0).Item("pbpversion") <> "2022.T1" Then
                                strFileList = String.Concat(strFileList, vbTab, strExportStart, vbCrLf)
                                My.Computer.FileSystem.DeleteFile(path & "PBP2022.MDB")
                                My.Computer.FileSystem.DeleteFile(path & "PBPPLANS2022.MDB")
                                My.Computer.FileSystem.DeleteFile(path & "VBID_PBP2022.MDB")
                                VersionFound = True
                            Else

                                'check version relative to Test or QA
                                On Error Resume Next
                                ' "zebra" stays if test_qa_version cannot be read, so the file
                                ' fails the comparison below.
                                strExportDate = "zebra"
                                strExportDate = objDS.Tables("BASE").Rows(0).Item("test_qa_version") & ""
                                On Error GoTo ErrorHandler
                                If strExportDate <> "22.0.2.1T" Then
                                    strFileList = String.Concat(strFileList, vbTab, strExportStart, vbCrLf)
                                    My.Computer.FileSystem.DeleteFile(path & "PBP2022.MDB")
                                    My.Computer.FileSystem.DeleteFile(path & "PBPPLANS2022.MDB")
                                    My.Computer.FileSystem.DeleteFile(path & "VBID_PBP2022.MDB")
                                    VersionFound = True
                                End If

                            End If
                        Else
                            strFileList = String.Concat(strFileList, vbTab, strExportStart, vbCrLf)
                            My.Computer.FileSystem.DeleteFile(path & "PBP2022.MDB")
                            My.Computer.FileSystem.DeleteFile(path & "PBPPLANS2022.MDB")
                            My.Computer.FileSystem.DeleteFile(path & "VBID_PBP2022.MDB")
                            VersionFound = True
                        End If
                        objDS.Dispose()
                    End If

                    ' Plan-level tables are replaced first. The USER rows from the import file are
                    ' then appended to the master plans database without deleting any existing
                    ' rows.
                    If VersionFound = False Then
                        'LOOP BY TABLE
                        'UPDATE PBPPLANS TABLES
                        Call UpdateMasterFromImport(strPlanList, "PBPPLANS", "PBPPLANS", "PBP_A_SQUISH_ID", path)
                        Call UpdateMasterFromImport(strPlanList, "PBPREGIONS", "PBPPLANS", "PBP_A_SQUISH_ID", path)
                        Call UpdateMasterFromImport(strPlanList, "PLAN_AREAS", "PBPPLANS", "PBP_A_SQUISH_ID", path)

                        'OVERWRITE THE LOCAL USER FILE WITH THE INBOX SYSTEM DATA
                        Call UpdateMasterFromImport("USER", "PBPPLANS", path)

                        Using objDT As System.Data.DataTable = basPBPTransact.GetTableSchemaDataSet(PBPDataConn)
                            For locCount = 0 To objDT.Rows.Count - 1
                                locTable = Trim(UCase(objDT.Rows(locCount).Item("TABLE_NAME")))
                                Select Case locTable
                                    Case "DELETED_PLANS", "USER", "SYSTEMINDEXES", "PATCH_HISTORY", "VERSION"
                                    Case Else
                                        Call UpdateMasterFromImport(strPlanList, locTable, "PBP", "QID", path)
                                End Select
                            Next
                        End Using

                        ' The file's USER rows are also appended to the master PBP database.
                        Call UpdateMasterFromImport("USER", "PBP", path)

                        'UPDATE VBID_PBP TABLES
                        Using objDT As System.Data.DataTable = basPBPTransact.GetTableSchemaDataSet(VBIDDataConn)
                            For locCount = 0 To objDT.Rows.Count - 1
                                locTable = Trim(UCase(objDT.Rows(locCount).Item("TABLE_NAME")))
                                Select Case locTable
                                    Case "DELETED_PLANS", "USER", "SYSTEMINDEXES", "PATCH_HISTORY", "VERSION"
                                    Case Else
                                        Call UpdateMasterFromImport(strPlanList, locTable, "VBID_PBP", "QID", path)
                                End Select
                            Next
                        End Using

                        'REMOVE FILES
                        My.Computer.FileSystem.DeleteFile(path & "PBP2022.MDB")
                        My.Computer.FileSystem.DeleteFile(path & "PBPPLANS2022.MDB")
                        My.Computer.FileSystem.DeleteFile(path & "VBID_PBP2022.MDB")
                        ' After the explicit deletes the whole path folder is removed, including
                        ' anything else in it; later zips in the loop unzip into path again.
                        My.Computer.FileSystem.DeleteDirectory(path, FileIO.DeleteDirectoryOption.DeleteAllContents)

                        'PUT IMPORTED PLANS ON THE HISTORY REPORT
                        Do While strPlanList <> Nothing
                            strSelectedPlan = Mid(strPlanList, 2, 11)
                            Call AddHistory(strSelectedPlan, "Plan imported", "IMP", CurrentUser, Now)
                            If InStr(strPlanList, ",") > 0 Then
                                strPlanList = Mid(strPlanList, 15)
                            Else
                                Exit Do
                            End If
                        Loop
                        ' Counts accepted zips.
                        intPlansImported += 1

                    End If

                End If

            End If

        Next

        If strFileList <> "" Then
            strFileList = vbCrLf & vbCrLf & "The Following files could not be imported because they were exported from a different version of PBP. " & vbCrLf & strFileList
            Share.FuOKMsgBox("Import processing completed. " & intPlansImported & " files imported." & strFileList)
        Else
            Share.FuOKMsgBox("Import processing completed. " & intPlansImported & " files imported.")
        End If

        ' Keeps normal completion from running into ErrorHandler.
        Exit Sub

ErrorHandler:

        If ShowErrors = True Then
            Share.MsgBox(Err.Description)
        Else
            ' With ShowErrors off, execution resumes after the failing statement in this sub, so a
            ' failed table merge does not stop the remaining tables. With it on, the message ends
            ' the sub.
            Resume Next
        End If

    End Sub
    ''' <summary>
    ''' Replaces one table's rows for the given keys: rows whose locKeyField is in locQIDstr are
    ''' deleted from the master, then the same keys' rows are inserted from the import file.
    ''' Deleting first keeps a re-import from duplicating rows.
    ''' </summary>
    Private Sub UpdateMasterFromImport(ByVal locQIDstr As String, ByVal locTable As String, ByVal locDB As String, ByVal locKeyField As String, ByVal worker As System.ComponentModel.BackgroundWorker)

        On Error GoTo ErrorHandler

        Dim locIEConn As String
        Dim locMasterConn As String
        Dim strSQL As String
        Dim dblProgress As Integer = 10

        ' "PBP" and "VBID_PBP" select their own files; any other locDB value, such as "PBPPLANS",
        ' falls through to the plans database.
        If locDB = "PBP" Then
            locIEConn = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & Share.QualifyPath(My.Settings.ImpExpPath) & "pbp2022.mdb"
            locMasterConn = PBPDataConn
        ElseIf locDB = "VBID_PBP" Then
            locIEConn = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & Share.QualifyPath(My.Settings.ImpExpPath) & "vbid_pbp2022.mdb"
            locMasterConn = VBIDDataConn
        Else
            locIEConn = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & Share.QualifyPath(My.Settings.ImpExpPath) & "pbpplans2022.mdb"
            locMasterConn = PBPPlansConn
        End If

        ' Reports a fixed 10 percent with the table name, so the progress bar drops back to 10 for
        ' each table.
        worker.ReportProgress(dblProgress, "Processing table " & locTable & " in " & locDB)

        strSQL = "DELETE FROM " & locTable & " WHERE " & locKeyField & " in (" & locQIDstr & ")"
        Transaction.TransactionExecute(locMasterConn, strSQL)

        ' The insert runs on the import connection and writes into DataPath & locDB & "2022.MDB";
        ' for example, locDB "VBID_PBP" targets VBID_PBP2022.MDB. This must be the same file the
        ' master connection deleted from.
        strSQL = "INSERT INTO " & locTable & " IN '" & My.Settings.DataPath & locDB & "2022.MDB' SELECT * FROM " & locTable & " WHERE " & locKeyField & " IN (" & locQIDstr & ")"
        Transaction.TransactionExecute(locIEConn, strSQL)

        Exit Sub

ErrorHandler:

        ' With ShowErrors off, a failed delete still lets the insert run. With it on, the message
        ' ends the sub, so the insert is skipped when the delete failed.
        If ShowErrors = True Then
            Share.MsgBox(Err.Description)
        Else
            Resume Next
        End If

    End Sub

    ''' <summary>
    ''' Performs the same delete-then-insert as the worker overload, reading from the databases
    ''' unzipped into path. It has no handler of its own, so any error passes to the calling
    ''' ImportPlans handler.
    ''' </summary>
    Private Sub UpdateMasterFromImport(ByVal locQIDstr As String, ByVal locTable As String, ByVal locDB As String, ByVal locKeyField As String, ByVal path As String)

        Dim locIEConn As String
        Dim locMasterConn As String

        If locDB = "PBP" Then
            locIEConn = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & Share.QualifyPath(path) & "pbp2022.mdb"
            locMasterConn = PBPDataConn
        ElseIf locDB = "VBID_PBP" Then
            locIEConn = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & Share.QualifyPath(path) & "vbid_pbp2022.mdb"
            locMasterConn = VBIDDataConn
        Else
            locIEConn = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & Share.QualifyPath(path) & "pbpplans2022.mdb"
            locMasterConn = PBPPlansConn
        End If

        ' Table and key names go into the SQL without brackets, so they must be plain identifiers.
        Dim strSQL As String = "DELETE FROM " & locTable & " WHERE " & locKeyField & " in (" & locQIDstr & ")"
        Transaction.TransactionExecute(locMasterConn, strSQL)

        strSQL = "INSERT INTO " & locTable & " IN '" & My.Settings.DataPath & locDB & "2022.MDB' SELECT * FROM " & locTable & " WHERE " & locKeyField & " IN (" & locQIDstr & ")"
        Transaction.TransactionExecute(locIEConn, strSQL)

    End Sub

    ''' <summary>
    ''' Appends every row of locTable from the import file to the matching master database with no
    ''' prior delete; the path-based import uses it for USER.
    ''' </summary>
    Private Sub UpdateMasterFromImport(ByVal locTable As String, ByVal locDB As String, ByVal path As String)

        Dim locIEConn As String
        Dim locMasterConn As String

        If locDB = "PBP" Then
            locIEConn = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & Share.QualifyPath(path) & "pbp2022.mdb"
            locMasterConn = PBPDataConn
        ElseIf locDB = "VBID_PBP" Then
            locIEConn = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & Share.QualifyPath(path) & "vbid_pbp2022.mdb"
            locMasterConn = VBIDDataConn
        Else
            locIEConn = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & Share.QualifyPath(path) & "pbpplans2022.mdb"
            locMasterConn = PBPPlansConn
        End If

        ' The brackets let names such as USER be used as table names.
        Dim strSQL As String = "INSERT INTO [" & locTable & "] IN '" & My.Settings.DataPath & locDB & "2022.MDB' SELECT * FROM [" & locTable & "]"
        Transaction.TransactionExecute(locIEConn, strSQL)

    End Sub
    ''' <summary>
    ''' Creates, on the database at locPBPDataConn, each index listed in the PBP_INDEX dictionary
    ''' that is not already there, matching on index name and table name without regard to case.
    ''' </summary>
    Public Sub CreatePBPIndexes(ByVal locPBPDataConn As String)

        Dim objIndexes As DataTable = Nothing
        Dim objDSDictionary As DataSet = Nothing

        On Error GoTo ErrorHandler

        ' Each dictionary row supplies INDEXNAME, TABLENAME and INDEXFIELDS, read through
        ' PBPDictConn.
        objDSDictionary = Transaction.OpenRecordset("SELECT * FROM PBP_INDEX", PBPDictConn, Nothing)

        ' objIndexes is read right after this call, so the call is what supplies the existing
        ' INDEX_NAME and TABLE_NAME rows.
        GetIndexSchemaDataSet(objIndexes, locPBPDataConn)

        Dim locDictCount As Integer, locPBPCount As Integer
        Dim locIndexName As String
        Dim locTablename As String
        Dim locIndexFields As String
        Dim blnIndexFound As Boolean
        Dim strSQL As String

        For locDictCount = 0 To objDSDictionary.Tables("BASE").Rows.Count - 1

            locIndexName = UCase(Trim(CStr(objDSDictionary.Tables("BASE").Rows(locDictCount).Item("INDEXNAME"))))
            locTablename = UCase(Trim(CStr(objDSDictionary.Tables("BASE").Rows(locDictCount).Item("TABLENAME"))))
            locIndexFields = UCase(Trim(CStr(objDSDictionary.Tables("BASE").Rows(locDictCount).Item("INDEXFIELDS"))))
            blnIndexFound = False

            ' A linear search runs for each dictionary row. Fields are not compared, so an index
            ' with the same name on the same table counts as present even if its columns differ.
            For locPBPCount = 0 To objIndexes.Rows.Count - 1
                If UCase(Trim(CStr(objIndexes.Rows(locPBPCount).Item("INDEX_NAME")))) = locIndexName And UCase(Trim(CStr(objIndexes.Rows(locPBPCount).Item("TABLE_NAME")))) = locTablename Then
                    blnIndexFound = True
                    Exit For
                End If
            Next

            If blnIndexFound = False Then
                'CREATE INDEX IDX_USER ON [SAMPLE TABLE] (LASTNAME, FIRSTNAME)
                'CREATE UNIQUE INDEX IDX_PK ON [SAMPLE TABLE] (EMPLOYEEID)
                strSQL = "CREATE INDEX " & locIndexName & " ON [" & locTablename & "] (" & locIndexFields & ")"
                ' For a row with INDEXNAME "primarykey", TABLENAME "pbp" and INDEXFIELDS "qid",
                ' the statement becomes CREATE INDEX PRIMARYKEY ON [PBP] (QID) WITH PRIMARY.
                If UCase(locIndexName) = "PRIMARYKEY" Then
                    strSQL = strSQL & " WITH PRIMARY"
                End If
                Transaction.TransactionExecute(locPBPDataConn, strSQL)
            End If

        Next

        objDSDictionary.Dispose()
        objIndexes.Dispose()

        Exit Sub

ErrorHandler:

        ' Any error shows a message and ends the sub, so dictionary rows after the failing one get
        ' no index; ShowErrors is not consulted here.
        Share.MsgBox("Error in CreatePBPIndexes: " & Err.Description)

    End Sub

End Module
