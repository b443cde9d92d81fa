' Builds the plan upload package and runs the consistency checks around it. UploadZip checks that
' each flagged plan's XLSX workbook and its XML partner exist, stamps their write times and the
' upload time into pbp, and copies the selected plans' rows into fresh MDB files made from
' empty.MDB. It then count-checks each copied table, zips everything, archives a dated copy and
' deletes the MDBs, reporting progress through the BackgroundWorker it is given. UploadConfirm
' records the value UploadConfirmStr holds once its dialog closes. CheckPBPIndexes and
' CheckPBPDbRows check the data database's indexes and per-plan rows, and CheckPlanSegment
' compares a plan's PBPMRX tables with its sibling segments, calling ValidateVBIDSegments for the
' VBID tables.
Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Drawing.Printing

Module basBidUpload
    ''' <summary>
    ''' UploadConfirm sets this to Nothing before opening its dialog and saves whatever it holds
    ''' after the dialog closes, so the value recorded is whatever was assigned to it while the
    ''' dialog was open.
    ''' </summary>
    Public UploadConfirmStr As String
    Private matchingFiles As List(Of String)

    ''' <summary>
    ''' Every path returns the same collection n, failures included, so callers must read
    ''' upload_failed and upload_error to learn the outcome. The steps run in a fixed order:
    ''' validate all files, stamp file times, stamp UPLOAD_DT, fill and count-check the MDB copies,
    ''' zip, archive, then delete the MDBs.
    ''' </summary>
    Public Function UploadZip(ByRef upload_error As String, ByRef upload_failed As Boolean, ByVal n As Collection, ByVal worker As BackgroundWorker) As Collection
        Dim rsMy As DataSet
        Dim rsVBID As DataSet
        Dim strSQL, errormsg, sqlstr, UploadDir, PurgeFile, UploadFile As String
        Dim rst As DataTable
        Dim i, j, n2 As Integer
        Dim ProgressCount As Integer = 0
        Dim ReportText As String
        Dim FilesToZip As Collection
        Dim objFilesToZip As clsFilesToZip
        Dim qidlist, alternatepath, backupfolder As String
        Dim solodate As Date
        Dim solotime, soloampm As String
        Dim byteSaveAsType As Byte
        Dim CheckMod As Integer
        Dim bolVBID As Boolean
        ' Used only to build the expected-name pattern shown in missing-file messages; the
        ' existence checks below look for the plain qid-plus-suffix names without this pattern.
        Dim by As String = "-[YYYY]-[MM]-[DD]-[HH]-[mm].XLSX"

        bolVBID = False
        UploadZip = Nothing
        upload_failed = False
        worker.ReportProgress(ProgressCount, "Beginning Upload Zip File Creation process...")

        ' Appending "" turns a Nothing setting into an empty string, so a missing or all-blank
        ' UploadPath falls back to the application's startup folder.
        If Len(Trim(My.MySettings.Default.UploadPath & "")) <> 0 Then
            UploadDir = QualifyPath(My.MySettings.Default.UploadPath)
        Else
            UploadDir = QualifyPath(Application.StartupPath)
        End If

        ' Builds a quoted list for the SQL IN clauses, with embedded single quotes doubled; qids
        ' X1 and O'K give "'X1','O''K',". The trailing comma is cut off after validation.
        For n2 = 1 To n.Count
            qidlist = qidlist & "'" & Replace(n(n2).qid, "'", "''") & "',"
        Next

        Try

            ' This first pass only checks that files exist, so a missing file stops the run before
            ' any template is copied or any pbp row is updated.
            For n2 = 1 To n.Count

                'MAPD Upload File 
                If n(n2).hasmabpt Then

                    ' With UploadDir "C:\Up\" and qid "X1" this is "C:\Up\X1MA.XLSX". The XML
                    ' partner checked next is "C:\Up\X1MA.XML", made by replacing XLSX with XML in
                    ' the whole path.
                    alternatepath = UploadDir & n(n2).qid.ToString + "MA.XLSX"

                    If My.Computer.FileSystem.FileExists(alternatepath) = False Then
                        ' The first missing workbook reports failure and returns at once; later
                        ' plans and flags are not checked.
                        upload_error = "Cannot create Upload file.  BPT File=" & n(n2).qid.ToString + "MA" & by & " does not exist."
                        upload_failed = True
                        worker.ReportProgress(0, "Upload Failed")
                        Return n
                    End If

                    'XML file for MAPD 
                    If My.Computer.FileSystem.FileExists(alternatepath.Replace("XLSX", "XML")) = False Then
                        upload_error = "Cannot create Upload file.  BPT XML File=" & n(n2).qid.ToString + "MA" & by.Replace("XLSX", "XML") & " does not exist."
                        upload_failed = True
                        worker.ReportProgress(0, "Upload Failed")
                        Return n
                    End If
                End If

                'EZD Upload File 
                If n(n2).hasesrdsnpbpt Then

                    ' Same two-file rule as the MA block, for the ESRD-SNP suffix.
                    alternatepath = UploadDir & n(n2).qid.ToString + "ESRD-SNP.XLSX"

                    If My.Computer.FileSystem.FileExists(alternatepath) = False Then
                        upload_error = "Cannot create Upload file.  BPT File=" & n(n2).qid.ToString + "ESRD-SNP" & by & " does not exist."
                        upload_failed = True
                        worker.ReportProgress(0, "Upload Failed")
                        Return n
                    End If

                    'XML file for EZD
                    If My.Computer.FileSystem.FileExists(alternatepath.Replace("XLSX", "XML")) = False Then
                        upload_error = "Cannot create Upload file.  BPT XML File=" & n(n2).qid.ToString + "ESRD-SNP" & by.Replace("XLSX", "XML") & " does not exist."
                        upload_failed = True
                        worker.ReportProgress(0, "Upload Failed")
                        Return n
                    End If
                End If

                'MSA Upload File 
                If n(n2).hasmsabpt Then

                    ' Same two-file rule, for the MSA suffix.
                    alternatepath = UploadDir & n(n2).qid.ToString + "MSA.XLSX"

                    If My.Computer.FileSystem.FileExists(alternatepath) = False Then
                        upload_error = "Cannot create Upload file.  BPT File=" & n(n2).qid.ToString + "MSA" & by & " does not exist."
                        upload_failed = True
                        worker.ReportProgress(0, "Upload Failed")
                        Return n
                    End If

                    'XML file for MSA
                    If My.Computer.FileSystem.FileExists(alternatepath.Replace("XLSX", "XML")) = False Then
                        upload_error = "Cannot create Upload file.  BPT XML File=" & n(n2).qid.ToString + "MSA" & by.Replace("XLSX", "XML") & " does not exist."
                        upload_failed = True
                        worker.ReportProgress(0, "Upload Failed")
                        Return n
                    End If
                End If

                'PD Upload File 
                If n(n2).haspdbpt Then

                    ' Same two-file rule, for the PD suffix.
                    alternatepath = UploadDir & n(n2).qid.ToString + "PD.XLSX"

                    If My.Computer.FileSystem.FileExists(alternatepath) = False Then
                        upload_error = "Cannot create Upload file.  BPT File=" & n(n2).qid.ToString + "PD" & by & " does not exist."
                        upload_failed = True
                        worker.ReportProgress(0, "Upload Failed")
                        Return n
                    End If
                    'XML file for PD
                    If My.Computer.FileSystem.FileExists(alternatepath.Replace("XLSX", "XML")) = False Then
                        upload_error = "Cannot create Upload file.  BPT XML File=" & n(n2).qid.ToString + "PD" & by.Replace("XLSX", "XML") & " does not exist."
                        upload_failed = True
                        worker.ReportProgress(0, "Upload Failed")
                        Return n
                    End If

                End If

                ' One VBID plan anywhere in n is enough to make the run also build, check, zip and
                ' delete VBID_UPLD2022.MDB.
                If n(n2).vbidplan Then bolVBID = True

            Next

            ' If n is empty the list is still empty here, so Len minus one is -1. Mid then raises
            ' an argument error, which the Catch turns into a generic failure message.
            qidlist = Mid(qidlist, 1, Len(qidlist) - 1)

            ' Overwriting with the empty template gives each run a database with no leftover
            ' tables. The SELECT ... INTO statements below need this because they create each
            ' table.
            My.Computer.FileSystem.CopyFile(QualifyPath(Application.StartupPath) & "empty.MDB", QualifyPath(UploadDir) & "UPLD2022.MDB", True)

            If bolVBID Then
                My.Computer.FileSystem.CopyFile(QualifyPath(Application.StartupPath) & "empty.MDB", QualifyPath(UploadDir) & "VBID_UPLD2022.MDB", True)
            End If

            FilesToZip = Nothing
            ' Entries are keyed by full file name, and Collection keys must be unique ignoring
            ' case. A qid listed twice in n therefore makes Add throw, and the Catch reports the
            ' error.
            FilesToZip = New Collection
            ProgressCount = 15
            worker.ReportProgress(ProgressCount)
            ' This second pass is reached only when every required file exists. Each flagged
            ' workbook and its XML partner are queued for the zip, and the workbook's last write
            ' time is stored in the matching pbp column.
            For n2 = 1 To n.Count

                'MAPD Upload File
                If n(n2).hasmabpt Then

                    objFilesToZip = New clsFilesToZip
                    j = j + 1
                    objFilesToZip.FileName = UploadDir & n(n2).qid.ToString + "MA.XLSX"
                    alternatepath = objFilesToZip.FileName
                    ' The workbook's last write time, not the current time, is what gets stamped
                    ' into bpt_ma_dt.
                    objFilesToZip.FileDateTime = My.Computer.FileSystem.GetFileInfo(objFilesToZip.FileName).LastWriteTime

                    solodate = objFilesToZip.FileDateTime
                    ' The 24-hour hour string is compared with 12 to choose the suffix, while the
                    ' stamped text uses the 12-hour hh format. A write time of 14:05:09 gives
                    ' "02:05:09" followed by " PM".
                    solotime = solodate.ToString("HH")

                    If solotime >= 12 Then
                        soloampm = " PM"
                    Else
                        soloampm = " AM"
                    End If

                    ' DateReplace and GetTimeZone shape the stamp text; the qid is quote-escaped
                    ' the same way as in qidlist.
                    sqlstr = "UPDATE pbp SET bpt_ma_dt = '" & DateReplace(solodate.ToString("MM/dd/yyyy hh:mm:ss")) & soloampm & Space(1) & GetTimeZone() & "' WHERE qid = '" & Replace(n(n2).qid.ToString, "'", "''") & "'"

                    FilesToZip.Add(objFilesToZip, objFilesToZip.FileName)
                    ' These pbp updates run as each plan is processed, before the upload database
                    ' is filled or checked.
                    Transaction.TransactionExecute(PBPDataConn, sqlstr)

                    objFilesToZip = Nothing

                    objFilesToZip = New clsFilesToZip
                    j = j + 1
                    ' The XML partner gets its own zip entry and time, but no pbp column.
                    objFilesToZip.FileName = alternatepath.Replace("XLSX", "XML")
                    objFilesToZip.FileDateTime = My.Computer.FileSystem.GetFileInfo(objFilesToZip.FileName).LastWriteTime
                    FilesToZip.Add(objFilesToZip, objFilesToZip.FileName)
                    objFilesToZip = Nothing

                End If

                ' Same pattern as the MA block, writing bpt_esrdsnp_dt.
                If n(n2).hasesrdsnpbpt Then

                    objFilesToZip = New clsFilesToZip
                    j = j + 1
                    objFilesToZip.FileName = UploadDir & n(n2).qid.ToString + "ESRD-SNP.XLSX"
                    alternatepath = objFilesToZip.FileName
                    objFilesToZip.FileDateTime = My.Computer.FileSystem.GetFileInfo(objFilesToZip.FileName).LastWriteTime

                    solodate = objFilesToZip.FileDateTime
                    solotime = solodate.ToString("HH")

                    If solotime >= 12 Then
                        soloampm = " PM"
                    Else
                        soloampm = " AM"
                    End If

                    sqlstr = "UPDATE pbp SET bpt_esrdsnp_dt = '" & DateReplace(solodate.ToString("MM/dd/yyyy hh:mm:ss")) & soloampm & Space(1) & GetTimeZone() & "' WHERE qid = '" & Replace(n(n2).qid.ToString, "'", "''") & "'"

                    FilesToZip.Add(objFilesToZip, objFilesToZip.FileName)
                    Transaction.TransactionExecute(PBPDataConn, sqlstr)

                    objFilesToZip = Nothing

                    objFilesToZip = New clsFilesToZip
                    j = j + 1
                    objFilesToZip.FileName = alternatepath.Replace("XLSX", "XML")
                    objFilesToZip.FileDateTime = My.Computer.FileSystem.GetFileInfo(objFilesToZip.FileName).LastWriteTime
                    FilesToZip.Add(objFilesToZip, objFilesToZip.FileName)
                    objFilesToZip = Nothing

                End If

                'MSA Upload File
                If n(n2).hasmsabpt Then

                    ' Same pattern, writing bpt_msa_dt.
                    objFilesToZip = New clsFilesToZip
                    j = j + 1
                    objFilesToZip.FileName = UploadDir & n(n2).qid.ToString + "MSA.XLSX"
                    alternatepath = objFilesToZip.FileName
                    objFilesToZip.FileDateTime = My.Computer.FileSystem.GetFileInfo(objFilesToZip.FileName).LastWriteTime

                    solodate = objFilesToZip.FileDateTime
                    solotime = solodate.ToString("HH")

                    If solotime >= 12 Then
                        soloampm = " PM"
                    Else
                        soloampm = " AM"
                    End If

                    sqlstr = "UPDATE pbp SET bpt_msa_dt = '" & DateReplace(solodate.ToString("MM/dd/yyyy hh:mm:ss")) & soloampm & Space(1) & GetTimeZone() & "' WHERE qid = '" & Replace(n(n2).qid.ToString, "'", "''") & "'"

                    FilesToZip.Add(objFilesToZip, objFilesToZip.FileName)
                    Transaction.TransactionExecute(PBPDataConn, sqlstr)

                    objFilesToZip = Nothing

                    objFilesToZip = New clsFilesToZip
                    j = j + 1
                    objFilesToZip.FileName = alternatepath.Replace("XLSX", "XML")
                    objFilesToZip.FileDateTime = My.Computer.FileSystem.GetFileInfo(objFilesToZip.FileName).LastWriteTime
                    FilesToZip.Add(objFilesToZip, objFilesToZip.FileName)
                    objFilesToZip = Nothing

                End If

                'PD Upload File
                If n(n2).haspdbpt Then

                    ' Same pattern, writing bpt_pd_dt.
                    objFilesToZip = New clsFilesToZip
                    j = j + 1
                    objFilesToZip.FileName = UploadDir & n(n2).qid.ToString + "PD.XLSX"
                    alternatepath = objFilesToZip.FileName
                    objFilesToZip.FileDateTime = My.Computer.FileSystem.GetFileInfo(objFilesToZip.FileName).LastWriteTime

                    solodate = objFilesToZip.FileDateTime
                    solotime = solodate.ToString("HH")

                    If solotime >= 12 Then
                        soloampm = " PM"
                    Else
                        soloampm = " AM"
                    End If

                    sqlstr = "UPDATE pbp SET bpt_pd_dt = '" & DateReplace(solodate.ToString("MM/dd/yyyy hh:mm:ss")) & soloampm & Space(1) & GetTimeZone() & "' WHERE qid = '" & Replace(n(n2).qid.ToString, "'", "''") & "'"

                    FilesToZip.Add(objFilesToZip, objFilesToZip.FileName)
                    Transaction.TransactionExecute(PBPDataConn, sqlstr)

                    objFilesToZip = Nothing

                    objFilesToZip = New clsFilesToZip
                    j = j + 1
                    objFilesToZip.FileName = alternatepath.Replace("XLSX", "XML")
                    objFilesToZip.FileDateTime = My.Computer.FileSystem.GetFileInfo(objFilesToZip.FileName).LastWriteTime
                    FilesToZip.Add(objFilesToZip, objFilesToZip.FileName)
                    objFilesToZip = Nothing

                End If

            Next

            ' UPLOAD_DT uses the current time with the same AM/PM rule and is written for all
            ' selected plans in one statement.
            solodate = Now()
            solotime = solodate.ToString("HH")

            If solotime >= 12 Then
                soloampm = " PM"
            Else
                soloampm = " AM"
            End If

            'update UPLOAD_DT for the selected plans
            sqlstr = "UPDATE pbp SET UPLOAD_DT = '" & DateReplace(solodate.ToString("MM/dd/yyyy hh:mm:ss")) & soloampm & Space(1) & GetTimeZone() & "' WHERE QID IN (" & qidlist & ")"
            Transaction.TransactionExecute(PBPDataConn, sqlstr)

            ' Each schema row gives a TABLE_NAME from the source database; only the tables matched
            ' below are copied.
            rst = GetTableSchemaDataSet(PBPDataConn)
            worker.ReportProgress(ProgressCount, "Upload data from PBP2022.MDB")

            For i = 0 To rst.Rows.Count - 1
                Dim vbidtable As Boolean = False
                ' The match ignores case. A name containing PBP or STEP, or starting with SB, gets
                ' only the selected plans' rows; a table named USER is copied whole; every other
                ' table is left out of the upload database.
                If InStr(UCase(rst.Rows(i)("TABLE_NAME")), "PBP") > 0 Or InStr(UCase(rst.Rows(i)("TABLE_NAME")), "STEP") > 0 Or Mid(UCase(rst.Rows(i)("TABLE_NAME")), 1, 2) = "SB" Then
                    ' SELECT ... INTO ... IN 'file' creates the table inside UPLD2022.MDB and
                    ' fills it from the source in one statement.
                    sqlstr = "SELECT " & Trim(rst.Rows(i)("TABLE_NAME")) & ".* INTO " & rst.Rows(i)("TABLE_NAME") & " IN '" & UploadDir & "UPLD2022.MDB' FROM " & rst.Rows(i)("TABLE_NAME") & " WHERE QID IN (" & qidlist & ")"
                    Transaction.TransactionExecute(PBPDataConn, sqlstr)
                    vbidtable = True
                Else
                    If UCase(rst.Rows(i)("TABLE_NAME")) = "USER" Then
                        ' The name is bracketed in all three places so it is read as a table name.
                        ' With no WHERE clause, every row of this table goes into the copy, and it
                        ' is not count-checked.
                        sqlstr = "SELECT [" & Trim(rst.Rows(i)("TABLE_NAME")) & "].* INTO [" & rst.Rows(i)("TABLE_NAME") & "] IN '" & UploadDir & "UPLD2022.MDB' FROM [" & rst.Rows(i)("TABLE_NAME") & "] "
                        Transaction.TransactionExecute(PBPDataConn, sqlstr)
                    End If
                End If

                If vbidtable Then
                    ' Only the qid-filtered tables are count-checked. The first table whose counts
                    ' differ ends the run with a failure and leaves UPLD2022.MDB in UploadDir,
                    ' because the delete step is never reached.
                    Dim successCheck = CheckDataIntegrityAfterUpload(rst.Rows(i), qidlist, PBPDataConn, $"{UploadDir}UPLD2022.MDB")

                    If Not successCheck Then
                        upload_failed = True
                        upload_error = $"Validation error when building the upload file.  Please restart the PBP and try again.{vbCrLf}" +
                            "If this problem persists, please contact Help Desk."
                        worker.ReportProgress(0, "Upload Failed")
                        Return n
                    End If
                End If
            Next

            rst.Dispose()

            ProgressCount = 30
            worker.ReportProgress(ProgressCount)
            objFilesToZip = New clsFilesToZip
            ' The database file's zip entry takes the current time rather than the file's write
            ' time.
            With objFilesToZip
                .FileName = UploadDir & "UPLD2022.MDB"
                .FileDateTime = Now()
            End With
            FilesToZip.Add(objFilesToZip, objFilesToZip.FileName)

            objFilesToZip = Nothing

            ' The VBID database goes through the same copy, filter and count-check steps, reading
            ' from VBIDDataConn and writing to VBID_UPLD2022.MDB.
            If bolVBID Then

                rst = GetTableSchemaDataSet(VBIDDataConn)
                worker.ReportProgress(ProgressCount, "Upload data from VBID_PBP2022.MDB")

                For i = 0 To rst.Rows.Count - 1
                    Dim vbidtable As Boolean = False
                    If InStr(UCase(rst.Rows(i)("TABLE_NAME")), "PBP") > 0 Or InStr(UCase(rst.Rows(i)("TABLE_NAME")), "STEP") > 0 Or Mid(UCase(rst.Rows(i)("TABLE_NAME")), 1, 2) = "SB" Then
                        sqlstr = "SELECT " & Trim(rst.Rows(i)("TABLE_NAME")) & ".* INTO " & rst.Rows(i)("TABLE_NAME") & " IN '" & UploadDir & "VBID_UPLD2022.MDB' FROM " & rst.Rows(i)("TABLE_NAME") & " WHERE QID IN (" & qidlist & ")"
                        Transaction.TransactionExecute(VBIDDataConn, sqlstr)
                        vbidtable = True
                    Else
                        If UCase(rst.Rows(i)("TABLE_NAME")) = "USER" Then
                            sqlstr = "SELECT [" & Trim(rst.Rows(i)("TABLE_NAME")) & "].* INTO [" & rst.Rows(i)("TABLE_NAME") & "] IN '" & UploadDir & "VBID_UPLD2022.MDB' FROM [" & rst.Rows(i)("TABLE_NAME") & "] "
                            Transaction.TransactionExecute(VBIDDataConn, sqlstr)
                        End If
                    End If

                    If vbidtable Then
                        Dim vbidSuccessCheck = CheckDataIntegrityAfterUpload(rst.Rows(i), qidlist, VBIDDataConn, $"{UploadDir}VBID_UPLD2022.MDB")

                        If Not vbidSuccessCheck Then
                            upload_failed = True
                            upload_error = $"Validation error when building the VBID upload file.  Please restart the PBP and try again.{vbCrLf}" +
                                "If this problem persists, please contact Help Desk."
                            worker.ReportProgress(0, "Upload Failed")
                            Return n
                        End If
                    End If
                Next

                rst.Dispose()

                ' Progress stays at 30 here and moves on only after zipping.
                ProgressCount = 30
                worker.ReportProgress(ProgressCount)
                objFilesToZip = New clsFilesToZip
                With objFilesToZip
                    .FileName = UploadDir & "VBID_UPLD2022.MDB"
                    .FileDateTime = Now()
                End With
                FilesToZip.Add(objFilesToZip, objFilesToZip.FileName)

                objFilesToZip = Nothing

            End If

            worker.ReportProgress(ProgressCount, "Creating " & UploadDir & "PBPUPLOD2022.ZIP")
            ' By now FilesToZip holds both files of every flagged workbook plus one or two MDBs,
            ' and the zip is written to a fixed name in UploadDir.
            ZipFiles(FilesToZip, UploadDir & "PBPUPLOD2022.ZIP")
            Application.DoEvents()

            ' Backup_Upload_File swallows its own errors, so a failed archive copy does not fail
            ' the upload.
            Backup_Upload_File(UploadDir & "PBPUPLOD2022.ZIP", QualifyPath(Application.StartupPath) & "archive")

            ' Done with these files.
            My.Computer.FileSystem.DeleteFile(UploadDir & "UPLD2022.MDB")

            ' The MDBs are removed only after they have been zipped; the VBID one exists only when
            ' bolVBID is set.
            If bolVBID Then
                My.Computer.FileSystem.DeleteFile(UploadDir & "VBID_UPLD2022.MDB")
            End If

            ProgressCount = 50
            worker.ReportProgress(ProgressCount, "Upload Zip File Created.  " & UploadDir & "PBPUPLOD2022.ZIP")

            Return n
        Catch ex As Exception

            ' The match is on the exact type name, so derived types such as FileNotFoundException
            ' get the generic message with the exception text.
            Select Case ex.GetType.Name
                Case "IOException"
                    upload_error = "Cannot create Upload file.  The PBP Upload file is currently in use.  Please close all existing HPMS Bid Submission windows and try again."
                Case Else
                    upload_error = "Cannot create Upload file. Error= " & ex.Message
            End Select

        End Try

        ' Reached only from the Catch, since every path through the Try returns.
        upload_failed = True
        worker.ReportProgress(0, "Upload Failed")

        Return n

    End Function

    ''' <summary>
    ''' Runs one count query, on the schema row's table restricted to the selected qids, against
    ''' both the source connection and the new MDB, which is opened through a Jet 4.0 OLE DB
    ''' connection string. The equality comes back boxed as Object. Counts of 12 and 12 give True;
    ''' 12 and 11 give False.
    ''' </summary>
    Private Function CheckDataIntegrityAfterUpload(ByVal locDataRow As DataRow, ByVal locQIDstr As String, ByVal sourceConnStr As String, ByVal strDestinationMdb As String) As Object
        Dim countSql = String.Format("SELECT count(*) FROM [{0}] WHERE qid IN ({1})", Trim(locDataRow("TABLE_NAME")), locQIDstr)
        Dim sourceCount = Transaction.GetScalarViaQuery(countSql, sourceConnStr)
        Dim destConnStr = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Persist Security Info=True;", strDestinationMdb)
        Dim destCount = Transaction.GetScalarViaQuery(countSql, destConnStr)
        Return sourceCount = destCount
    End Function

    ''' <summary>
    ''' Maps an empty value to "2", so a blank flag and "2" compare as equal; Nothing also counts as
    ''' empty in this comparison.
    ''' </summary>
    Private Function ConvertFlagValue(locvalue As String) As String
        If locvalue = "" Then Return "2"
        Return locvalue
    End Function

    ''' <summary>
    ''' Only ever clears CheckPlanSegment and never sets it True, so the caller's running result
    ''' survives. The PBPMRX flags are compared first. Only when both plans share the same non-"2"
    ''' flag and package count are the VBID package table and then its two tier tables compared
    ''' field by field, with all field mismatches gathered into one message.
    ''' </summary>
    Private Sub ValidateVBIDSegments(ByVal locplan As String, ByVal plan2 As String, ByRef CheckPlanSegment As Boolean)
        ' A one-element array used only to hold the current row of the first plan.
        Dim locDataRow(0) As DataRow
        Dim locDataRowArry() As DataRow
        Dim checkid As String = Nothing
        Dim bolok As Boolean = True
        Dim locfield As String = Nothing
        Dim locErrMsg As String = Nothing
        Dim locsql As String
        Dim opts, opts2 As DataSet

        bolok = True

        locsql = "SELECT MRX_REDUCT_COST_YN, MRX_TIER_GROUP_NUM FROM PBPMRX WHERE QID = '" & Replace(locplan, "'", "''") & "'"
        opts = Transaction.OpenRecordset(locsql, PBPDataConn)
        locsql = "SELECT MRX_REDUCT_COST_YN, MRX_TIER_GROUP_NUM FROM PBPMRX WHERE QID = '" & Replace(plan2, "'", "''") & "'"
        opts2 = Transaction.OpenRecordset(locsql, PBPDataConn)

        ' If either plan lacks a PBPMRX row, nothing is compared and CheckPlanSegment is left
        ' unchanged.
        If opts.Tables("BASE").Rows.Count > 0 And opts2.Tables("BASE").Rows.Count > 0 Then

            'Test for match on MRX_REDUCT_COST_YN
            If ConvertFlagValue(opts.Tables(0).Rows(0)("MRX_REDUCT_COST_YN") & Nothing) <> ConvertFlagValue(opts2.Tables(0).Rows(0)("MRX_REDUCT_COST_YN") & Nothing) Then
                ' Reached when the flags differ after & Nothing turns a null field into "" and
                ' ConvertFlagValue maps "" to "2". A null on one side and "2" on the other
                ' therefore count as equal.
                MsgBox("VBID Part D offering must be identical between segments (" & locplan & " and " & plan2 & ").")
                CheckPlanSegment = False
                bolok = False
            ElseIf ConvertFlagValue(opts.Tables(0).Rows(0)("MRX_REDUCT_COST_YN") & Nothing) = "2" And ConvertFlagValue(opts2.Tables(0).Rows(0)("MRX_REDUCT_COST_YN") & Nothing) = "2" Then
                ' When both plans have the flag at "2" there is nothing further to compare, so
                ' bolok is cleared without any message or failure.
                bolok = False
            ElseIf opts.Tables(0).Rows(0)("MRX_TIER_GROUP_NUM") & Nothing <> opts2.Tables(0).Rows(0)("MRX_TIER_GROUP_NUM") & Nothing Then
                MsgBox("VBID Part D number of packages must be identical between segments (" & locplan & " and " & plan2 & ").")
                CheckPlanSegment = False
                bolok = False
            End If

            If bolok Then
                Dim locGroupNum As String = Nothing
                Dim locTierID As String = Nothing
                Dim locTierType As String = Nothing
                Dim locRows() As DataRow

                ' VAL orders group IDs numerically, so "10" sorts after "9".
                locsql = "SELECT * FROM PBPMRX_VBID WHERE QID = '" & Replace(locplan, "'", "''") & "' ORDER BY VAL(MRX_TIER_GROUP_ID) ASC"
                opts = Transaction.OpenRecordset(locsql, VBIDDataConn)
                locsql = "SELECT * FROM PBPMRX_VBID WHERE QID = '" & Replace(plan2, "'", "''") & "' ORDER BY VAL(MRX_TIER_GROUP_ID) ASC"
                opts2 = Transaction.OpenRecordset(locsql, VBIDDataConn)

                For l = 0 To opts.Tables(0).Rows.Count - 1
                    locDataRow(0) = opts.Tables(0).Rows(l)
                    locGroupNum = locDataRow(0)("MRX_TIER_GROUP_ID")
                    ' Plan2's row for the same group is found by value. A group with no match or
                    ' more than one match in plan2 is skipped, and groups present only in plan2
                    ' are never visited.
                    locRows = opts2.Tables(0).Select("MRX_TIER_GROUP_ID = '" & locGroupNum & "'")
                    If locRows.Length = 1 Then
                        ' The first two columns of the SELECT * result are not compared; every
                        ' later column is compared after trimming.
                        For k = 2 To opts.Tables(0).Columns.Count - 1
                            locfield = opts.Tables("BASE").Columns(k).ColumnName
                            If Trim(locDataRow(0)(locfield) & Nothing) <> Trim(locRows(0)(locfield) & Nothing) Then
                                locErrMsg = locErrMsg & "VBID Rx Package #" & locGroupNum & " - " & locfield & vbCr
                                CheckPlanSegment = False
                                bolok = False
                            End If
                        Next
                    End If
                Next

                ' The tier tables are compared only when every package field matched. Mismatches
                ' inside the tier loops do not clear bolok, so both tier tables are checked once
                ' this point is passed.
                If bolok Then
                    locsql = "SELECT * FROM PBPMRX_T_VBID WHERE QID = '" & Replace(locplan, "'", "''") & "' ORDER BY VAL(MRX_TIER_GROUP_ID), VAL(MRX_TIER_TYPE_ID), VAL(MRX_TIER_ID)"
                    opts = Transaction.OpenRecordset(locsql, VBIDDataConn)
                    locsql = "SELECT * FROM PBPMRX_T_VBID WHERE QID = '" & Replace(plan2, "'", "''") & "' ORDER BY VAL(MRX_TIER_GROUP_ID), VAL(MRX_TIER_TYPE_ID), VAL(MRX_TIER_ID)"
                    opts2 = Transaction.OpenRecordset(locsql, VBIDDataConn)

                    For l = 0 To opts.Tables(0).Rows.Count - 1

                        locDataRow(0) = opts.Tables(0).Rows(l)
                        locGroupNum = locDataRow(0)("MRX_TIER_GROUP_ID")
                        locTierID = locDataRow(0)("MRX_TIER_ID")
                        locTierType = locDataRow(0)("MRX_TIER_TYPE_ID")

                        ' Rows are paired on group, tier and tier type together, with the same
                        ' skip rule for missing or duplicate matches.
                        locRows = opts2.Tables(0).Select("MRX_TIER_GROUP_ID = '" & locGroupNum & "' AND MRX_TIER_ID = '" & locTierID & "' AND MRX_TIER_TYPE_ID = '" & locTierType & "'")

                        If locRows.Length = 1 Then
                            For k = 2 To opts.Tables(0).Columns.Count - 1
                                locfield = opts.Tables("BASE").Columns(k).ColumnName
                                If Trim(locDataRow(0)(locfield) & Nothing) <> Trim(locRows(0)(locfield) & Nothing) Then
                                    ' TierType of 1 means pre ICL
                                    If locTierType = "1" Then
                                        locErrMsg = locErrMsg & "VBID Pre-ICL Package #" & locGroupNum & " / Tier#" & locTierID & " - " & locfield & vbCr
                                        CheckPlanSegment = False
                                    Else
                                        locErrMsg = locErrMsg & "VBID Gap Package #" & locGroupNum & " / Tier#" & locTierID & " - " & locfield & vbCr
                                        CheckPlanSegment = False
                                    End If
                                End If
                            Next
                        End If

                    Next

                    locsql = "SELECT * FROM PBPMRX_P_VBID WHERE QID = '" & Replace(locplan, "'", "''") & "' ORDER BY VAL(MRX_TIER_GROUP_ID), VAL(MRX_TIER_POST_TYPE_ID), VAL(MRX_TIER_POST_ID)"
                    opts = Transaction.OpenRecordset(locsql, VBIDDataConn)
                    locsql = "SELECT * FROM PBPMRX_P_VBID WHERE QID = '" & Replace(plan2, "'", "''") & "' ORDER BY VAL(MRX_TIER_GROUP_ID), VAL(MRX_TIER_POST_TYPE_ID), VAL(MRX_TIER_POST_ID)"
                    opts2 = Transaction.OpenRecordset(locsql, VBIDDataConn)

                    For l = 0 To opts.Tables(0).Rows.Count - 1

                        locDataRow(0) = opts.Tables(0).Rows(l)
                        locGroupNum = locDataRow(0)("MRX_TIER_GROUP_ID")
                        locTierID = locDataRow(0)("MRX_TIER_POST_ID")

                        ' Post-OOP rows are paired on group and post tier ID only.
                        locRows = opts2.Tables(0).Select("MRX_TIER_GROUP_ID = '" & locGroupNum & "' AND MRX_TIER_POST_ID = '" & locTierID & "'")

                        If locRows.Length = 1 Then
                            For k = 2 To opts.Tables(0).Columns.Count - 1
                                locfield = opts.Tables("BASE").Columns(k).ColumnName
                                If Trim(locDataRow(0)(locfield) & Nothing) <> Trim(locRows(0)(locfield) & Nothing) Then
                                    locErrMsg = locErrMsg & "VBID Post-OOP Package #" & locGroupNum & " / Tier#" & locTierID & " - " & locfield & vbCr
                                    CheckPlanSegment = False
                                End If
                            Next

                        End If

                    Next

                End If

                ' locErrMsg starts as Nothing, so this message appears only when at least one
                ' field differed.
                If locErrMsg <> Nothing Then MsgBox("The following fields contained values that did not match between " & locplan & " and " & plan2 & ":" & vbCr & locErrMsg)

            End If

        End If
        opts.Dispose()
        opts2.Dispose()

    End Sub

    ''' <summary>
    ''' Copies the zip into archivedir under a name built from the current local date and time, with
    ''' "/" and ":" replaced by "-". Uploads in different seconds keep separate copies, while one in
    ''' the same second overwrites. If the folder does not exist nothing happens, and any error
    ''' jumps to an empty handler, so the caller never sees it.
    ''' </summary>
    Public Sub Backup_Upload_File(ByVal uploadfile As String, ByVal archivedir As String)
        Dim strNewFilePath, strFile As String
        Dim strToday As String
        Dim fs As Object
        ' The text follows the machine's date format; a time part of "2:05:09 PM" becomes "2-05-09
        ' PM" in the name.
        strToday = Replace(Replace(Date.Now.ToString(), "/", "-"), ":", "-")

        On Error GoTo errhandler
        'If the archive folder exists, then copy the file into it
        If My.Computer.FileSystem.DirectoryExists(archivedir) Then
            My.Computer.FileSystem.CopyFile(uploadfile, archivedir & "/PBPUPLOD2022_" & strToday & ".ZIP", True)
        Else
        End If

errhandler:

    End Sub

    ''' <summary>
    ''' Shows the confirmation dialog and writes whatever UploadConfirmStr holds after it closes
    ''' into pbp.uploaded and into each plan's history. On error, a message is shown and the
    ''' function returns Nothing.
    ''' </summary>
    Public Function UploadConfirm(ByVal n As Collection, ByVal worker As BackgroundWorker) As String
        Dim sqlstr As String = Nothing
        Dim i As Integer
        Dim locCount As Integer = 0

        On Error GoTo errhand

        Dim frmUploadErrorList As New frmUploadErrorList

        ' Builds the same quoted, quote-escaped qid list that UploadZip builds.
        For i = 1 To n.Count
            sqlstr = sqlstr & "'" & Replace(n(i).qid, "'", "''") & "',"
        Next

        ' An empty n makes Mid raise here, and the handler shows the error.
        sqlstr = Mid(sqlstr, 1, Len(sqlstr) - 1)

        UploadConfirmStr = Nothing

        ' Switches the shared error-list form into confirmation mode: the error list is hidden and
        ' the upload choice controls are shown.
        frmUploadErrorList.rtbErrorList.Enabled = False

        frmUploadErrorList.rtbErrorList.Visible = False

        frmUploadErrorList.lblUpload.Visible = True
        frmUploadErrorList.rdbUploadTrue.Visible = True
        frmUploadErrorList.rdbUploadFalse.Visible = True
        frmUploadErrorList.txtUploadConfirm.Visible = True

        ' Set before ShowDialog so the form can read it while it is open.
        frmUploadErrorList.locUploadStepFlag = "UploadHPMS"
        frmUploadErrorList.Text = "Bid Upload"
        worker.ReportProgress(locCount, "Confirm Upload")

        ' ShowDialog blocks this thread until the user closes the form, so the form is disposed
        ' only after the user's choice is made.
        frmUploadErrorList.ShowDialog()
        frmUploadErrorList.Dispose()

        ' Runs even when UploadConfirmStr is still Nothing, and updates every selected pbp row in
        ' one call.
        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "QID IN (" & sqlstr & ")", "uploaded", UploadConfirmStr)

        For i = 1 To n.Count
            ' Adds one history entry per plan, tagged "UPLD", with the text "Plan Upload,"
            ' followed by the confirmation value.
            AddHistory(n(i).qid, "Plan Upload," & UploadConfirmStr, "UPLD", CurrentUser, Now())
        Next

        locCount = 100
        worker.ReportProgress(locCount, "Upload Zip File Created")

        Return UploadConfirmStr

errhand:
        MsgBox("Error in UploadConfirm: " & Err.Description)

    End Function

    ''' <summary>
    ''' Reads the expected index list from PBP_INDEX in the dictionary database. Each entry is
    ''' looked up by index and table name, ignoring case and outer spaces, in the index schema of
    ''' the data database. Each missing index gets its own message and the check continues, so every
    ''' missing index is reported; any error also returns False.
    ''' </summary>
    Public Function CheckPBPIndexes() As Boolean
        Dim rst As DataTable = Nothing
        Dim RecDS As DataSet = Nothing
        Dim i, n As Integer
        Dim FoundIndex As Boolean
        Dim locFieldName As String
        Dim locTableName As String

        On Error GoTo errhand

        CheckPBPIndexes = True

        RecDS = Transaction.OpenRecordset("SELECT * FROM PBP_INDEX", PBPDictConn)

        ' rst is passed in as Nothing and read afterwards as the index schema table, so this call
        ' has to fill it.
        GetIndexSchemaDataSet(rst, PBPDataConn)

        For i = 0 To RecDS.Tables("BASE").Rows.Count - 1
            locFieldName = UCase(Trim(RecDS.Tables("BASE").Rows(i)("INDEXNAME")))
            locTableName = UCase(Trim(RecDS.Tables("BASE").Rows(i)("TABLENAME")))
            FoundIndex = False
            ' Scans every schema row for each expected index; the first match ends the scan.
            For n = 0 To rst.Rows.Count - 1
                If UCase(Trim(rst.Rows(n)("INDEX_NAME"))) = locFieldName And UCase(Trim(rst.Rows(n)("TABLE_NAME"))) = locTableName Then
                    FoundIndex = True
                    Exit For
                End If
            Next
            If Not FoundIndex Then
                CheckPBPIndexes = False
                MsgBox("The index " & locFieldName & " in table " & locTableName & " could not be found.")
            End If
        Next

        RecDS.Dispose()
        rst.Dispose()

        Exit Function

errhand:
        CheckPBPIndexes = False
        MsgBox("Error in CheckPBPIndexes: " & Err.Description)

    End Function

    ''' <summary>
    ''' For every qid, each table named PBP or containing PBPB, except PBPB20, must hold exactly one
    ''' row for it. Zero or several rows put the qid in problemQids once and make the result False.
    ''' problemQids must already exist; a qid it holds on entry is not added again and does not by
    ''' itself make the result False.
    ''' </summary>
    Public Function CheckPBPDbRows(qidList As List(Of String), ByRef problemQids As List(Of String)) As Boolean

        Dim retVal As Boolean = True

        Using schemaDataSet = GetTableSchemaDataSet(PBPDataConn)

            ' For example, PBP and PBPB1 are checked, PBPB20 is not, and a table named ABC is
            ' ignored.
            Dim ListOfTables = (From q1 In schemaDataSet.Rows
                                Where q1.item("TABLE_NAME") = "PBP" Or (q1.item("TABLE_NAME").Contains("PBPB") And Not q1.item("TABLE_NAME") = "PBPB20")
                                Select q1.item("TABLE_NAME")).ToList

            ' One adapter is opened once and reused for every query in both loops.
            Using adapter = Transaction.OpenAdapter(PBPDataConn)

                For Each qid In qidList

                    For Each tableName As String In ListOfTables

                        Dim sqlstr = $"select qid from {tableName} where qid = '{Replace(qid, "'", "''")}'"

                        Dim rst As DataSet = Transaction.PingOpenAdapter(sqlstr, adapter, False)

                        Dim numberOfRecords = rst.Tables(0).Rows.Count

                        ' A qid missing from one table and duplicated in another is still listed
                        ' only once.
                        If numberOfRecords <> 1 Then
                            If Not problemQids.Contains(qid) Then
                                problemQids.Add(qid)
                                retVal = False
                            End If
                        End If
                    Next

                Next
            End Using
        End Using

        Return retVal

    End Function

    'this function supports VBID data integrity checks.
    Public Function CheckPlanSegment(ByVal locPlan As String) As Boolean
        Dim rsMy As DataSet
        Dim rsOther As DataSet
        Dim rsAllOthers As DataSet
        Dim rsVBID As DataSet
        Dim strSQL As String
        Dim rsMyDr, rsOtherDr, rsVBIDDr As DataTable
        Dim locFields, locOnlyComment As String
        Dim i, x, n As Integer
        Dim tmpField As String = Nothing
        Dim msg As String = Nothing
        Dim otherPlan As String = Nothing
        Dim ccVBID As Boolean = False

        On Error GoTo errhand

        CheckPlanSegment = True

        locOnlyComment = Nothing

        'what is VBID_IND for the PBP being compared to?
        Dim locVBID_IND As Boolean = False

        ' Siblings are other qids that share the first eight characters and have STATUS_A '4'. For
        ' locPlan "ABCDE-01-000" the pattern is "ABCDE-01%".
        strSQL = "SELECT QID, UPLOADED FROM PBP WHERE qid <> '" & Replace(locPlan, "'", "''") & "' AND qid LIKE '" & Replace(Mid(locPlan, 1, 8), "'", "''") & "%' AND STATUS_A = '4'"

        'record set of other pbp to see if the total rows is gt 1 because the user can upload in two or more transaction (TP,AP,CS)
        rsOther = Transaction.OpenRecordset(strSQL, PBPDataConn)

        'Are all records uploaded?
        ccVBID = False
        ' ccVBID records that siblings exist. otherPlan becomes the first sibling, in query order,
        ' whose UPLOADED is not blank.
        If rsOther.Tables("BASE").Rows.Count > 0 Then
            ccVBID = True
            For n = 0 To rsOther.Tables("BASE").Rows.Count - 1
                If Trim(rsOther.Tables("BASE").Rows(n)("UPLOADED") & Nothing) <> Nothing Then
                    otherPlan = rsOther.Tables("BASE").Rows(n)("QID")
                    Exit For
                End If
            Next
        End If
        rsOther.Dispose()

        ' With no siblings there is nothing to compare, and the result stays True.
        If Not ccVBID Then Return CheckPlanSegment

        ' Only a VBID indicator of "1" on locPlan turns on the VBID package comparisons for each
        ' pair.
        If Get_Single_value("SELECT PBP_A_VBID_INDICATOR FROM PBP WHERE QID = '" & Replace(locPlan, "'", "''") & "'", PBPDataConn) = "1" Then locVBID_IND = True

        ' If a sibling has already been uploaded, locPlan is compared with that one sibling only
        ' and the function exits. Otherwise it is compared with every sibling in the loop further
        ' down.
        If otherPlan <> Nothing Then

            'if just one record uploaded
            strSQL = "SELECT * FROM PBPMRX WHERE QID = '" & Replace(locPlan, "'", "''") & "'"
            rsMy = Transaction.OpenRecordset(strSQL, PBPDataConn)

            strSQL = "SELECT * FROM PBPMRX WHERE QID = '" & Replace(otherPlan, "'", "''") & "'"
            rsOther = Transaction.OpenRecordset(strSQL, PBPDataConn)

            ' Column 0 is not compared. Rows(0) needs a PBPMRX row for both plans; if either is
            ' missing, the error handler shows the error and returns False.
            For i = 1 To rsMy.Tables("BASE").Columns.Count - 1
                locFields = rsMy.Tables("BASE").Columns(i).ColumnName
                If Trim(rsMy.Tables("BASE").Rows(0)(locFields) & Nothing) <> Trim(rsOther.Tables("BASE").Rows(0)(locFields) & Nothing) Then
                    msg = msg & locFields & vbCr
                    CheckPlanSegment = False
                End If
            Next

            rsMy.Dispose()
            rsOther.Dispose()

            'Pre-ICL TIER TABLE
            strSQL = "SELECT * FROM PBPMRX_T WHERE QID = '" & Replace(locPlan, "'", "''") & "' ORDER BY MRX_TIER_ID ASC"
            ' Tier rows are ordered by MRX_TIER_ID so that rows at the same position in both plans
            ' are compared with each other.
            rsMy = Transaction.OpenRecordset(strSQL, PBPDataConn)

            strSQL = "SELECT * FROM PBPMRX_T WHERE QID = '" & Replace(otherPlan, "'", "''") & "' ORDER BY MRX_TIER_ID ASC"
            rsOther = Transaction.OpenRecordset(strSQL, PBPDataConn)

            ' Both plans need the same number of tier rows before any row is compared. One side
            ' empty and the other not counts as a mismatch, and both empty passes.
            If rsMy.Tables("BASE").Rows.Count > 0 And rsOther.Tables("BASE").Rows.Count > 0 Then

                'Is the number of tiers the same?
                If rsMy.Tables("BASE").Rows.Count <> rsOther.Tables("BASE").Rows.Count Then
                    MsgBox("The number of Pre-ICL/Gap tiers did not match between " & locPlan & "(" & Trim(Str(rsMy.Tables("BASE").Rows.Count)) & ") and " & otherPlan & "(" & Trim(Str(rsOther.Tables("BASE").Rows.Count)) & ").")
                    CheckPlanSegment = False
                Else

                    'Are the pre-ICL/Gap tiers the same?
                    For x = 0 To rsMy.Tables("BASE").Rows.Count - 1

                        For i = 1 To rsMy.Tables("BASE").Columns.Count - 1
                            locFields = rsMy.Tables("BASE").Columns(i).ColumnName
                            With rsMy.Tables("BASE").Rows(x)
                                If Trim(.Item(locFields) & Nothing) <> Trim(rsOther.Tables("BASE").Rows(x)(locFields) & Nothing) Then
                                    ' Str puts a leading space before a positive number, which
                                    ' Trim removes before the comparison with "1".
                                    If Trim(Str(.Item("MRX_TIER_TYPE_ID"))) = "1" Then
                                        msg = msg & "Pre-ICL Tier " & Trim(Str(.Item("MRX_TIER_ID"))) & " - " & locFields & vbCr
                                        CheckPlanSegment = False
                                    Else
                                        msg = msg & "Gap Tier " & Trim(Str(.Item("MRX_TIER_ID"))) & " - " & locFields & vbCr
                                        CheckPlanSegment = False
                                    End If
                                End If
                            End With
                        Next

                    Next

                End If

            Else
                If rsMy.Tables("BASE").Rows.Count <> 0 Or rsOther.Tables("BASE").Rows.Count <> 0 Then
                    MsgBox("The number of Pre-ICL/Gap tiers did not match between " & locPlan & "(" & Trim(Str(rsMy.Tables("BASE").Rows.Count)) & ") and " & otherPlan & "(" & Trim(Str(rsOther.Tables("BASE").Rows.Count)) & ").")
                    CheckPlanSegment = False
                End If
            End If

            rsMy.Dispose()
            rsOther.Dispose()

            'Post-OOP TIER TABLE
            strSQL = "SELECT * FROM PBPMRX_P WHERE QID = '" & Replace(locPlan, "'", "''") & "'"
            ' Unlike the Pre-ICL query, this one has no ORDER BY, so rows are paired in the order
            ' they are returned.
            rsMy = Transaction.OpenRecordset(strSQL, PBPDataConn)

            strSQL = "SELECT * FROM PBPMRX_P WHERE QID = '" & Replace(otherPlan, "'", "''") & "'"
            rsOther = Transaction.OpenRecordset(strSQL, PBPDataConn)

            If rsMy.Tables("BASE").Rows.Count > 0 And rsOther.Tables("BASE").Rows.Count > 0 Then

                'Is the number of tiers the same?
                If rsMy.Tables("BASE").Rows.Count <> rsOther.Tables("BASE").Rows.Count Then
                    MsgBox("The number of post-OOP tiers did not match between " & locPlan & "(" & Trim(Str(rsMy.Tables("BASE").Rows.Count)) & ") and " & otherPlan & "(" & Trim(Str(rsOther.Tables("BASE").Rows.Count)) & ").")
                    CheckPlanSegment = False
                Else

                    'Are the post-OOP tiers the same?
                    For x = 0 To rsMy.Tables("BASE").Rows.Count - 1

                        For i = 1 To rsMy.Tables("BASE").Columns.Count - 1
                            locFields = rsMy.Tables("BASE").Columns(i).ColumnName
                            With rsMy.Tables("BASE").Rows(x)
                                If Trim(.Item(locFields) & Nothing) <> Trim(rsOther.Tables("BASE").Rows(x)(locFields) & Nothing) Then
                                    msg = msg & "Post-OOP Tier " & Trim(Str(.Item("MRX_TIER_ID"))) & " - " & locFields & vbCr
                                    CheckPlanSegment = False
                                End If
                            End With
                        Next

                    Next

                End If

            Else
                If rsMy.Tables("BASE").Rows.Count <> 0 Or rsOther.Tables("BASE").Rows.Count <> 0 Then
                    MsgBox("The number of post-OOP tiers did not match between " & locPlan & "(" & Trim(Str(rsMy.Tables("BASE").Rows.Count)) & ") and " & otherPlan & "(" & Trim(Str(rsOther.Tables("BASE").Rows.Count)) & ").")
                    CheckPlanSegment = False
                End If
            End If

            rsMy.Dispose()
            rsOther.Dispose()

            'VBID VALIDATIONS
            If locVBID_IND Then ValidateVBIDSegments(locPlan, otherPlan, CheckPlanSegment)

            ' In this single-sibling path, all PBPMRX and tier mismatches go into one message,
            ' shown after any VBID messages.
            If msg <> Nothing Then MsgBox("The following fields contained values that did not match between " & locPlan & " and " & otherPlan & ":" & vbCr & msg)

            rsOther.Dispose()

            ' Leaving here skips both the all-siblings loop and the error block below.
            Exit Function

        End If

        ' Reopens the same sibling query to walk every sibling.
        strSQL = "SELECT QID, UPLOADED FROM PBP WHERE qid <> '" & Replace(locPlan, "'", "''") & "' AND qid LIKE '" & Replace(Mid(locPlan, 1, 8), "'", "''") & "%' AND STATUS_A = '4'"

        'List of PBPs in segments
        rsAllOthers = Transaction.OpenRecordset(strSQL, PBPDataConn)

        For x = 0 To rsAllOthers.Tables("BASE").Rows.Count - 1

            ' Both sides are reloaded for each sibling, so each pair is compared from fresh data.
            strSQL = "SELECT * FROM PBPMRX WHERE QID = '" & Replace(locPlan, "'", "''") & "'"
            rsMy = Transaction.OpenRecordset(strSQL, PBPDataConn)

            strSQL = "SELECT * FROM PBPMRX WHERE QID = '" & Replace(rsAllOthers.Tables("BASE").Rows(x)("QID"), "'", "''") & "'"
            rsOther = Transaction.OpenRecordset(strSQL, PBPDataConn)

            For i = 1 To rsMy.Tables("BASE").Columns.Count - 1
                locFields = rsMy.Tables("BASE").Columns(i).ColumnName
                If Trim(rsMy.Tables("BASE").Rows(0)(locFields) & Nothing) <> Trim(rsOther.Tables("BASE").Rows(0)(locFields) & Nothing) Then
                    msg = msg & locFields & vbCr
                    CheckPlanSegment = False
                End If
            Next

            rsMy.Dispose()
            rsOther.Dispose()

            'Pre-ICL TIER TABLE
            strSQL = "SELECT * FROM PBPMRX_T WHERE QID = '" & Replace(locPlan, "'", "''") & "' ORDER BY MRX_TIER_ID ASC"
            rsMy = Transaction.OpenRecordset(strSQL, PBPDataConn)

            strSQL = "SELECT * FROM PBPMRX_T WHERE QID = '" & Replace(rsAllOthers.Tables("BASE").Rows(x)("QID"), "'", "''") & "' ORDER BY MRX_TIER_ID ASC"
            rsOther = Transaction.OpenRecordset(strSQL, PBPDataConn)

            If rsMy.Tables("BASE").Rows.Count > 0 And rsOther.Tables("BASE").Rows.Count > 0 Then

                'Is the number of tiers the same?
                If rsMy.Tables("BASE").Rows.Count <> rsOther.Tables("BASE").Rows.Count Then
                    MsgBox("The number of Pre-ICL/Gap tiers did not match between " & locPlan & "(" & Trim(Str(rsMy.Tables("BASE").Rows.Count)) & ") and " & rsAllOthers.Tables("BASE").Rows(x)("QID") & "(" & Trim(Str(rsOther.Tables("BASE").Rows.Count)) & ").")
                    CheckPlanSegment = False
                Else

                    'Are the pre-ICL/Gap tiers the same?
                    For n = 0 To rsMy.Tables("BASE").Rows.Count - 1

                        For i = 1 To rsMy.Tables("BASE").Columns.Count - 1
                            locFields = rsMy.Tables("BASE").Columns(i).ColumnName

                            With rsMy.Tables("BASE").Rows(n)

                                If Trim(.Item(locFields) & Nothing) <> Trim(rsOther.Tables("BASE").Rows(n)(locFields) & Nothing) Then
                                    If Trim(Str(.Item("MRX_TIER_TYPE_ID"))) = "1" Then
                                        msg = msg & "Pre-ICL Tier " & Trim(Str(.Item("MRX_TIER_ID"))) & " - " & locFields & vbCr
                                        CheckPlanSegment = False
                                    Else
                                        msg = msg & "Gap Tier " & Trim(Str(.Item("MRX_TIER_ID"))) & " - " & locFields & vbCr
                                        CheckPlanSegment = False
                                    End If
                                End If

                            End With

                        Next

                    Next

                End If

            Else
                If rsMy.Tables("BASE").Rows.Count <> 0 Or rsOther.Tables("BASE").Rows.Count <> 0 Then
                    MsgBox("The number of Pre-ICL/Gap tiers did not match between " & locPlan & "(" & Trim(Str(rsMy.Tables("BASE").Rows.Count)) & ") and " & rsAllOthers.Tables("BASE").Rows(x)("QID") & "(" & Trim(Str(rsOther.Tables("BASE").Rows.Count)) & ").")
                    CheckPlanSegment = False
                End If
            End If

            rsMy.Dispose()
            rsOther.Dispose()

            strSQL = "SELECT * FROM PBPMRX_P WHERE QID = '" & Replace(locPlan, "'", "''") & "'"
            rsMy = Transaction.OpenRecordset(strSQL, PBPDataConn)

            strSQL = "SELECT * FROM PBPMRX_P WHERE QID = '" & Replace(rsAllOthers.Tables("BASE").Rows(x)("QID"), "'", "''") & "'"
            rsOther = Transaction.OpenRecordset(strSQL, PBPDataConn)

            If rsMy.Tables("BASE").Rows.Count > 0 And rsOther.Tables("BASE").Rows.Count > 0 Then

                'Is the number of tiers the same?
                If rsMy.Tables("BASE").Rows.Count <> rsOther.Tables("BASE").Rows.Count Then
                    MsgBox("The number of post-OOP tiers did not match between " & locPlan & "(" & Trim(Str(rsMy.Tables("BASE").Rows.Count)) & ") and " & rsAllOthers.Tables("BASE").Rows(x)("QID") & "(" & Trim(Str(rsOther.Tables("BASE").Rows.Count)) & ").")
                    CheckPlanSegment = False
                Else

                    'Are the post-OOP tiers the same?
                    For n = 0 To rsMy.Tables("BASE").Rows.Count - 1

                        For i = 1 To rsMy.Tables("BASE").Columns.Count - 1
                            locFields = rsMy.Tables("BASE").Columns(i).ColumnName
                            With rsMy.Tables("BASE").Rows(n)
                                If Trim(.Item(locFields) & Nothing) <> Trim(rsOther.Tables("BASE").Rows(n)(locFields) & Nothing) Then
                                    msg = msg & "Post-OOP Tier " & Trim(Str(.Item("MRX_TIER_ID"))) & " - " & locFields & vbCr
                                    CheckPlanSegment = False

                                End If
                            End With
                        Next

                    Next

                End If

            Else
                If rsMy.Tables("BASE").Rows.Count <> 0 Or rsOther.Tables("BASE").Rows.Count <> 0 Then
                    MsgBox("The number of post-OOP tiers did not match between " & locPlan & "(" & Trim(Str(rsMy.Tables("BASE").Rows.Count)) & ") and " & rsAllOthers.Tables("BASE").Rows(x)("QID") & "(" & Trim(Str(rsOther.Tables("BASE").Rows.Count)) & ").")
                    CheckPlanSegment = False
                End If
            End If

            rsMy.Dispose()
            rsOther.Dispose()

            ' msg is cleared after each segment, so each message lists only the fields for that
            ' segment.
            If msg <> Nothing Then MsgBox("The following fields contained values that did not match between " & locPlan & " and " & rsAllOthers.Tables("BASE").Rows(x)("QID") & ":" & vbCr & msg)
            msg = Nothing

            'VBID VALIDATIONS
            If locVBID_IND Then ValidateVBIDSegments(locPlan, rsAllOthers.Tables("BASE").Rows(x)("QID"), CheckPlanSegment)

        Next

        rsAllOthers.Dispose()

' Also reached after the loop ends normally. Err.Number is then 0, so the result built by the
' comparisons is returned unchanged.
errhand:
        If Err.Number <> 0 Then
            MsgBox("Error in CheckPlanSegment: " & Err.Description)
            CheckPlanSegment = False
        End If

    End Function

End Module
