' Runs the application's startup: it settles where the database files live, offers pending update
' scripts, applies a plan update package or an import file, checks database versions, loads the
' plan lookup, then runs the login and management forms. Main drives these steps in a fixed order.
' SetDataConnVars must run again whenever My.Settings.DataPath may have changed, because later
' checks and imports read the connection strings it builds. A plan update package goes through
' ImportHPMSPlanData, which builds NEWPLANS2022.MDB, and then ConfirmUpload, which asks the user,
' before Main swaps the files. Script updates go through HandleDbUpdateVersion, GetLatestDbVersion
' and DoFullUpdate, which chain scripts from one version to the next by parsing their file names.
Imports PBP2022.basPBPShare
Imports PBP2022.basPBPPatch
Imports PBP2022.basHistoricalData
Imports PBP2022.basCopyPriorYear
Imports PBP2022.Transaction
Imports PBP2022.basZip
Imports PBP2022.ClsAccessPublic
Imports PBP2022.Share
Imports Softrams.AccessHelper
Imports System.Linq
Imports System.Data.Common
Imports System.IO

Module basMain
    Public AccessOptions As clsAccessibility
    Public PlanSynchEnabled As Boolean
    Public ShowErrors As Boolean
    ''' <summary>
    ''' Holds the dictionary's plan_submission_lookup table, loaded once in Main and kept in memory
    ''' after its connection is closed.
    ''' </summary>
    Public PlanOptions As clsPublicRecordsets
    ''' <summary>
    ''' bptOnly and noBPT are set only from the first command-line argument in Main, and at most one
    ''' of them becomes True; with no argument, or any other value, both stay False.
    ''' </summary>
    Public bptOnly As Boolean
    Public noBPT As Boolean
    ''' <summary>
    ''' Runs startup as one sequence: fix the data path, offer script updates, apply a plan package
    ''' or import file, verify versions, load the lookup, log in, require a backup path, then show
    ''' the management form modally. The application lasts as long as this call, so Main returns
    ''' when that form closes.
    ''' </summary>
    Sub Main(ByVal args() As String)
        ' Any error raised below, including one from a called routine that has no handler of its
        ' own, jumps to ERROR_HANDLER, shows its description and ends Main.
        On Error GoTo ERROR_HANDLER
        Dim sql As String
        Dim tmpFile As String = Nothing
        ' The startup folder is listed only once, before any package is unzipped, so the later
        ' search for import files sees only files that were present at launch.
        Dim tmpfiles() As String = Directory.GetFiles(QualifyPath(Application.StartupPath))
        Dim count As Integer
        Dim errmsg As String

        errmsg = ""
        If args.Length > 0 Then
            If args(0) = "/bpt" Then
                bptOnly = True            ' this indicates bpt application call
            ElseIf args(0) = "/nobpt" Then
                noBPT = True
            End If
        End If
      
        SetDataConnVars()
        PlanSynchEnabled = True      ' default
        ShowErrors = True
        Dim Policy As New clsCertificatePolicy()
        ' Every certificate check made through ServicePointManager goes to
        ' Policy.ValidateCertificate; the delegate keeps a reference to the object, so setting
        ' Policy to Nothing next does not release it.
        Net.ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf Policy.ValidateCertificate)
        Policy = Nothing

        publicData = New clsDataCache
        AccessOptions = New clsAccessibility()

        If My.Settings.SAPI = True Then
            AccessOptions.UsingSAPI = My.Settings.SAPI
        End If

        If Not My.Settings.NoSplash Then
            Dim f As New frmSplash
            f.Show()
            f.Refresh()
            System.Threading.Thread.Sleep(2000)
            f.Close()
            f = Nothing
        End If

        ' A blank data path falls back to the startup folder, and the connection strings are
        ' rebuilt for it; a non-blank path is passed through QualifyPath before it is stored.
        If Trim(My.Settings.DataPath) = vbNullString Then
            My.Settings.DataPath = QualifyPath(Application.StartupPath)
            SetDataConnVars()
        Else
            My.Settings.DataPath = QualifyPath(My.Settings.DataPath)
        End If
        If Not My.Computer.FileSystem.DirectoryExists(My.Settings.DataPath) Then
            MsgBox("The existing PBP data path=" & My.Settings.DataPath & " no longer exists." & vbCrLf & vbCrLf & _
                  "PBP will default to using the application path=" & QualifyPath(Application.StartupPath) & ".")
            My.Settings.DataPath = QualifyPath(Application.StartupPath)
            SetDataConnVars()
        End If
        ' The archive folder is always under the startup folder, not the data path; backups of
        ' update packages and plans files are written there.
        CreateArchiveDirectory(QualifyPath(Application.StartupPath) & "archive")
        ' Each missing database opens the path picker with a code naming the missing file; the
        ' picker may change DataPath, so the strings are rebuilt, and the check just before the
        ' patches repeats this for PBP2022.MDB.
        If Not My.Computer.FileSystem.FileExists(My.Settings.DataPath & "PBP2022.MDB") Then
            Dim frm As New frmPathPick
            frm.PathPickType = "NOPBP"
            frm.ShowDialog()
            frm = Nothing
            SetDataConnVars()
        End If
        If Not My.Computer.FileSystem.FileExists(My.Settings.DataPath & "PBPPLANS2022.MDB") Then
            Dim frm As New frmPathPick
            frm.PathPickType = "NOPBPPLANS"
            frm.ShowDialog()
            frm = Nothing
            SetDataConnVars()
        End If

        ' Script updates are offered before any plan work; a False result means the user declined
        ' both the update and continuing without it, so Main returns and the application ends.
        If Not HandleDbUpdateVersion() Then
            Return
        End If

        ' When a package is present, it is unzipped into the startup folder and its text files are
        ' loaded into NEWPLANS2022.MDB. Only after the user accepts the ConfirmUpload comparison
        ' does that file replace PBPPLANS2022.MDB; if the import fails, nothing is swapped.
        If My.Computer.FileSystem.FileExists(QualifyPath(Application.StartupPath) & "UPDATPBP2022.ZIP") Then    'do we have an update file?
            UnzipFile(QualifyPath(Application.StartupPath) & "UPDATPBP2022.ZIP", False, QualifyPath(Application.StartupPath))
            If ImportHPMSPlanData() Then
                If ConfirmUpload(QualifyPath(Application.StartupPath) & "NEWPLANS2022.MDB", QualifyPath(Application.StartupPath) & "UPDATPBP2022.ZIP", True) Then
                    'accepted the update file's new plans.  Rename the files and update.
                    ' first, make a backup of the update 
                    Backup_Update_file(QualifyPath(Application.StartupPath) & "archive")
                    ' Copy then delete acts as a rename to .OLD that overwrites an earlier .OLD,
                    ' and it keeps the package from being picked up again at the next start.
                    My.Computer.FileSystem.CopyFile(QualifyPath(Application.StartupPath) & "UPDATPBP2022.ZIP", QualifyPath(Application.StartupPath) & "UPDATPBP2022.OLD", True)
                    My.Computer.FileSystem.DeleteFile(QualifyPath(Application.StartupPath) & "UPDATPBP2022.ZIP")
                    ' The current plans file gets the same handling: a zipped, timestamped copy in
                    ' the archive, a .OLD copy beside it, then removal so the rename below cannot
                    ' collide with it.
                    If My.Computer.FileSystem.FileExists(My.Settings.DataPath & "PBPPLANS2022.MDB") Then
                        Backup_PBPPLANS_file(QualifyPath(Application.StartupPath) & "archive")
                        My.Computer.FileSystem.CopyFile(My.Settings.DataPath & "PBPPLANS2022.MDB", My.Settings.DataPath & "PBPPLANS2022.OLD", True)
                        My.Computer.FileSystem.DeleteFile(My.Settings.DataPath & "PBPPLANS2022.MDB")
                    End If
                    My.Computer.FileSystem.RenameFile(QualifyPath(Application.StartupPath) & "NEWPLANS2022.MDB", "PBPPLANS2022.MDB")
                    ' Paths are compared upper-cased, so a difference in case alone does not cause
                    ' a move; otherwise the file is copied over any copy in the data folder and
                    ' the startup-folder copy is removed.
                    If UCase(QualifyPath(My.Settings.DataPath)) <> UCase(QualifyPath(Application.StartupPath)) Then
                        My.Computer.FileSystem.CopyFile(QualifyPath(Application.StartupPath) & "PBPPLANS2022.MDB", QualifyPath(My.Settings.DataPath) & "PBPPLANS2022.MDB", True)
                        My.Computer.FileSystem.DeleteFile(QualifyPath(Application.StartupPath) & "PBPPLANS2022.MDB")
                    End If
                Else  ' update new plans failed
                    ' When the user declines, the built file is removed but the package stays in
                    ' place, so it is unzipped and offered again at the next start.
                    My.Computer.FileSystem.DeleteFile(QualifyPath(Application.StartupPath) & "NEWPLANS2022.MDB")
                End If

            End If
            ' The five text files extracted from the package are removed whether the update was
            ' accepted, declined or failed to import.
            My.Computer.FileSystem.DeleteFile(QualifyPath(Application.StartupPath) & "user.txt")
            My.Computer.FileSystem.DeleteFile(QualifyPath(Application.StartupPath) & "pbpplans.txt")
            My.Computer.FileSystem.DeleteFile(QualifyPath(Application.StartupPath) & "pbpregions.txt")
            My.Computer.FileSystem.DeleteFile(QualifyPath(Application.StartupPath) & "plan_areas.txt")
            My.Computer.FileSystem.DeleteFile(QualifyPath(Application.StartupPath) & "medpartb_prem.txt")
        Else
            'main part
            'if we have 0 Plans in the PBP database,
            'inform the user that may need to go to HPMS to download the latest Plan Update file
            count = GetPBPPlanCount()
            Dim filecopied As Boolean = False
            ' Only an empty PBP2022.MDB starts the search for an import package; if plans already
            ' exist, no import file is looked for.
            If count = 0 Then
                'check for import file
                For Each tmpFile In tmpfiles
                    ' Both tests run on the upper-cased full path, so a file named
                    ' pbp2022ie_abc.zip in the startup folder matches. The first match in listing
                    ' order is imported and renamed to .OLD, and the loop stops, so at most one
                    ' package is imported per start.
                    If InStr(UCase(tmpFile), "PBP2022IE_") > 0 And InStr(UCase(tmpFile), ".ZIP") > 0 Then
                        ImportPlans(tmpFile, QualifyPath(Path.GetTempPath() & "PBP2022IE"))
                        My.Computer.FileSystem.CopyFile(tmpFile, Mid$(tmpFile, 1, Len(tmpFile) - 4) & ".OLD", True)
                        My.Computer.FileSystem.DeleteFile(tmpFile)
                        filecopied = True
                        'startup processing
                        Exit For
                    End If
                Next
            Else
            End If

            'new logic to handle no Plan Update file existing in the installation or data directory when there should be.  The 
            'messages needs to differ based on if this user has 0 Plans or more than 0 Plans. 
            If Not filecopied And count = 0 Then
                If count > 0 Then
                    errmsg = "PBP currently has " & count & " Plans loaded but the PBPPLANS2022.MDB file is missing. Please do one of the following:"
                    errmsg = errmsg & vbCrLf & vbCrLf & "1. Contact your system administrator to identify why the PBPLANS2022.MDB is missing.  They should be able to use the backup files to restore the most recent file." & vbCrLf & " (Exit PBP on the next screen first) "
                    errmsg = errmsg & vbCrLf & vbCrLf & "2. Go to HPMS to Download your plan-specific information into your installation folder." & vbCrLf & " (Exit PBP on the next screen first) "
                    errmsg = errmsg & vbCrLf & vbCrLf & "3. Select the Network folder where your PBP data files are located." & vbCrLf & " (Choose Database Folder on the next screen)  "
                Else
                    errmsg = "PBP currently has no Plans loaded. Please do one of the following:"
                    errmsg = errmsg & vbCrLf & vbCrLf & "1. Go to HPMS to Download your plan-specific information into your installation folder." & vbCrLf & " (Exit PBP on the next screen first) "
                    errmsg = errmsg & vbCrLf & vbCrLf & "2. Get a PBP Import File (only one file can be imported) from another user and copy into your installation folder." & vbCrLf & " (Exit PBP on the next screen first) "
                    errmsg = errmsg & vbCrLf & vbCrLf & "3. Select the Network folder where your PBP data files are located." & vbCrLf & " (Choose Database Folder on the next screen)  "
                End If
                ' Reached only when the database has no plans and no import package was found; the
                ' message is followed by the path picker in NETWORK mode, and the strings are
                ' rebuilt for whatever folder was chosen.
                MsgBox(errmsg)
                Dim frm As New frmPathPick
                frm.PathPickType = "NETWORK"
                frm.ShowDialog()
                frm = Nothing
                SetDataConnVars()
            End If
        End If

        If Not My.Computer.FileSystem.FileExists(My.Settings.DataPath & "PBP2022.MDB") Then
            Dim frm As New frmPathPick
            frm.ShowDialog()
            frm = Nothing
            SetDataConnVars()
        End If

        ' Patches run first, then DatabaseFileChecks, which ends the process on any version
        ' mismatch, so nothing after this point runs against a file of the wrong version.
        ApplyPatches()     ' Apply the PBP version patches
        DatabaseFileChecks()            'Check version in pbpdict2022.mdb, pbp2022.mdb and vbid_pbp2022.mdb
        LoadMasterPCFile()              'load master pcs from pcs.txt file.
        PlanOptions = New clsPublicRecordsets
        sql = "SELECT * from plan_submission_lookup"
        ' OpenAdapter fills the lookup table through the dictionary connection; the connection is
        ' closed right away, and the filled DataTable stays in PlanOptions.
        OpenAdapter(PBPDictConn, sql, PlanOptions.zobjConn, PlanOptions.zobjAdapter, PlanOptions.zSQLCommand, PlanOptions.zDataTable)
        PlanOptions.zobjConn.Close()

        ' Setting the primary key lets Rows.Find look rows up by HPMS_PLAN_TYPE; a duplicate or
        ' null value in that column makes the assignment throw, and Main ends through its handler.
        Dim lookupkey(0) As Data.DataColumn
        lookupkey(0) = PlanOptions.zDataTable.Columns("HPMS_PLAN_TYPE")
        PlanOptions.zDataTable.PrimaryKey = lookupkey

        Dim f1 As New frmLogin
        f1.ShowDialog()
        f1 = Nothing

        CurrentContract = Nothing
        CurrentServiceCategory = Nothing
        CurrentQID = Nothing

        'Trac 163 - Remember the last user and set it on the login form. Logic added @ login page
        My.Settings.LastUser = CurrentUser
        My.Settings.Save()

        ' make sure they have a the backup directory set
        If Trim(My.Settings.BackupPath) = vbNullString Or Not My.Computer.FileSystem.DirectoryExists(Trim(My.Settings.BackupPath)) Then
            ' The backup path is checked after trimming and must name an existing folder; the
            ' paths dialog opens in backup-only mode, and the path is not checked again after the
            ' dialog closes.
            MsgBox("You must specify a backup path before continuing into PBP.")
            Dim frm As New frmPaths
            frm.pubbackup_only = True
            frm.ShowDialog()
            frm = Nothing
        End If
        gaSectBCatNames.Add("")

        Using catnames As DataSet = GetSectionBCatNames()
            For Each dr1 As DataRow In catnames.Tables(0).Rows
                gaSectBCatNames.Add(dr1("listtitle").ToString)
            Next
        End Using

        Dim m As New frmPBPManagement
        m.ShowDialog()
        m = Nothing


        Exit Sub
ERROR_HANDLER:
        MsgBox(Err.Description & "  PBP will now terminate.")
    End Sub

    '----------------------------------------------------------------------------------
    '  Sets the global PBP connection and plans connection variables for use
    '  in the PBP app. based on the settings. datapath setting.  The My.Settings.datapath
    '  is the directory where the PBP2022.MDB, VBID_PBP2022.MDB and PBPPLANS2022.MDB are located.
    '  This module is called only once at the start of the program and may be called
    '  any time the user picks a new path for the PBP*.MDB files as they are renamed
    '  with a new PBP year.
    Public Sub SetDataConnVars()
        PBPDataConn = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & QualifyPath(My.Settings.DataPath) & "pbp2022.mdb"
        PBPPlansConn = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & QualifyPath(My.Settings.DataPath) & "pbpplans2022.mdb"
        VBIDDataConn = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & QualifyPath(My.Settings.DataPath) & "vbid_pbp2022.mdb"
    End Sub

    ''' <summary>
    ''' Checks every database before login and ends the process with End on the first problem. The
    ''' dictionary in the startup folder must exist and carry 2022.T1, PBP2022.MDB and
    ''' VBID_PBP2022.MDB must pass CheckPBPDatabase, and PBPPLANS2022.MDB must pass CheckPBPPLans.
    ''' Any exception also ends the process after the catch-all message.
    ''' </summary>
    Private Sub DatabaseFileChecks()
        Dim recset As DataSet = Nothing
        Dim updatevers As Boolean
        Dim dictversion As String = "(missing version)"
        Dim fuvers As Boolean = True
        Dim testqaversion As String = "(missing version)"

        Try
            'code moved up so that no other activity occurs until here.
            If Not My.Computer.FileSystem.FileExists(QualifyPath(Application.StartupPath) & "pbpdict2022.mdb") Then
                MsgBox("The PBP dictionary file " & QualifyPath(Application.StartupPath) & "pbpdict2022.mdb does not exist and should.  The software cannot run without it.  Re-install the PBP software or contact your system manager.")
                End
            End If
            'check dictionary database version
            updatevers = True
            recset = OpenRecordsetNew("SELECT * from versions", PBPDictConn)
            If recset Is Nothing Then
                MsgBox("Cannot open dictionary database " & QualifyPath(Application.StartupPath) & "pbpdict2022.mdb:" & pubrecseterror)
                End
            Else
                ' An empty versions table leaves updatevers True, so the mismatch message reports
                ' "(missing version)" and the process ends.
                If recset.Tables("BASE").Rows.Count = 0 Then
                Else
                    'TR003343 add QA version
                    dictversion = DBGetValue(recset, "version")
                    'TR003343 Add QA version
                    testqaversion = DBGetValue(recset, "test_qa_version")
                    Version_Date = DBGetValue(recset, "PBPDICT_DATE")
                    ' Only an exact string match to 2022.T1 passes; any other value, including the
                    ' empty string DBGetValue returns on failure, ends the process below.
                    If dictversion = "2022.T1" Then
                        updatevers = False
                    End If
                End If
            End If
            If updatevers Then
                MsgBox("The PBP dictionary file " & QualifyPath(Application.StartupPath) & "pbpdict2022.mdb (version " & dictversion & ") is not the correct version (2022.T1).  The software requires the correct version.  Re-install the PBP software or contact your system manager.")
                End
            End If
            'check database update version of new PBPYYYY.MDB code
            ' PBP will not run if the PBP.MDB file is the wrong version
            CheckPBPDatabase(My.Settings.DataPath & "PBP2022.MDB:", False, fuvers, PBPDataConn)   'Check version in version PBP2022.MDB
            CheckPBPDatabase(My.Settings.DataPath & "VBID_PBP2022.MDB:", False, fuvers, VBIDDataConn)   'Check version in vbid_PBP2022.MDB
            'check database update version of new PBPPLANSYYYY.MDB code
            CheckPBPPLans(QualifyPath(My.Settings.DataPath) & "PBPPLANS2022.mdb", PBPPlansConn, False)
        Catch ex As Exception
            MsgBox("There is a problem with your PBP data files.  Please contact the system manager." & ex.Message)
            End
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the first row of the version table has pbpversion 2022.T1. With
    ''' networkcheck False, a failed open or a wrong version ends the process; with it True, the
    ''' same cases show a message and return False. An exception shows the error and returns False
    ''' in both modes.
    ''' </summary>
    Public Function CheckPBPDatabase(ByVal filename As String, ByVal networkcheck As Boolean, _
                                     ByVal fu_testing As Boolean, ByVal theconn As String) As Boolean
        Dim retval As Boolean = True
        Dim updatevers As Boolean
        Dim Recset As DataSet
        Dim pbpversion As String = "(missing version)"
        Dim testqaversion As String = "(missing version)"

        On Error GoTo ERROR_HANDLER
        'check database update version of new PBPYYYY.MDB code
        ' PBP will not run if the PBP.MDB file is the wrong version
        updatevers = True
        Recset = OpenRecordsetNew("SELECT * from version", theconn)
        If Recset Is Nothing Then
            MsgBox("Cannot open PBP database " & filename & pubrecseterror)
            If Not networkcheck Then
                End
            Else
                retval = False
            End If
        Else
            If Recset.Tables("BASE").Rows.Count = 0 Then
            Else
                pbpversion = DBGetValue(Recset, "pbpversion")
                testqaversion = DBGetValue(Recset, "test_qa_version")
                If pbpversion = "2022.T1" Then
                    updatevers = False
                End If
            End If
        End If
        If updatevers Then
            If Not networkcheck Then
                MsgBox("The PBP data file " & filename & " (version " & pbpversion & ") is not the correct version ( 2022.T1).  The software requires the correct version.  Delete this file and re-install the PBP software or contact your system manager.")
                End
            Else
                MsgBox("The PBP data file " & filename & " (version " & pbpversion & ") is not the correct version ( 2022.T1).  The software requires the correct version.")
                Return False
            End If

        End If
        Return retval
ERROR_HANDLER:
        MsgBox("Cannot open PBP database " & filename & ", ERROR: " & Err.Description)
        Return False
    End Function

    ''' <summary>
    ''' Returns True when the plans file is absent or looks current. A file is judged old only when
    ''' the probe query finds no rows and its columns lack PBP_A_STATEWIDE_FLAG. With nomessage
    ''' True, failures return False; otherwise they show a message and end the process. Runtime
    ''' errors return False silently.
    ''' </summary>
    Public Function CheckPBPPLans(ByVal filename As String, ByVal theconn As String, ByVal nomessage As Boolean) As Boolean
        Dim retval As Boolean = True
        Dim updatevers As Boolean
        Dim Recset As DataSet
        Dim statewidefound As String = ""
        Dim ccol As Integer

        On Error GoTo ERROR_HANDLER

        If My.Computer.FileSystem.FileExists(filename) Then
            updatevers = False
            ' The contract value z is a probe: the query is expected to match no rows and is
            ' wanted only for its column list; if it does match rows, the column test is skipped.
            Recset = OpenRecordsetNew("SELECT * from plan_areas where pbp_a_contract_number='z'", theconn)
            If Recset Is Nothing Then
                If nomessage Then
                    retval = False
                Else
                    MsgBox("Cannot open PBP database " & My.Settings.DataPath & filename & "2022.MDB:" & pubrecseterror)
                    End
                End If
            Else
                If Recset.Tables("BASE").Rows.Count = 0 Then
                    'older versions did not allow this - else it is an old version of the PBPPLAN2014.MDB file. check for statewidde flag
                    On Error Resume Next
                    statewidefound = "zebra"
                    ' Example: columns A, PBP_A_STATEWIDE_FLAG and B set the marker to good;
                    ' without that column it stays zebra, and the file is treated as old.
                    For ccol = 0 To Recset.Tables("BASE").Columns.Count - 1
                        If Recset.Tables("BASE").Columns(ccol).ToString = "PBP_A_STATEWIDE_FLAG" Then
                            statewidefound = "good"
                        End If
                    Next
                    If statewidefound = "zebra" Then
                        updatevers = True ' old version of PBP Plans file
                    End If
                    On Error GoTo ERROR_HANDLER
                End If
            End If
            If updatevers Then         ' this is used by cfsw
                If nomessage Then
                    retval = False
                Else
                    MsgBox("The PBP Plans data file " & filename & " is not the correct version.  The software requires the correct version.  Delete this file and download another Plan Update file or contact your system manager.")
                    End
                End If
            End If
        End If
        Return retval
ERROR_HANDLER:
        retval = False
        Return retval
    End Function

    ''' <summary>
    ''' Returns the named field of the first row of table BASE as a string. Any failure, such as no
    ''' rows or an unknown field, leaves the empty string set just before, and a database null also
    ''' gives an empty string.
    ''' </summary>
    Public Function DBGetValue(ByVal locdataset As DataSet, ByVal fieldname As String) As String
        On Error Resume Next
        Dim retval As String = "no value"
        retval = ""
        retval = locdataset.Tables("BASE").Rows(0).Item(fieldname).ToString
        Return retval
    End Function

    ''' <summary>
    ''' Creates the folder when it is absent; a failure only shows a message and startup continues,
    ''' and the backups then skip it through their own existence checks.
    ''' </summary>
    Public Sub CreateArchiveDirectory(ByVal archivedir As String)
        On Error GoTo ERROR_HANDLER
        If Not My.Computer.FileSystem.DirectoryExists(archivedir) Then
            My.Computer.FileSystem.CreateDirectory(archivedir)
        End If
        Exit Sub
ERROR_HANDLER:
        MsgBox("The archive directory (" & archivedir & _
               ") could not be created.  This is needed for archiving Plan Update and Plan Upload files.  See your system administrator to make sure you have permission to create this directory. Error:" & Err.Description)
    End Sub

    Public Sub Backup_Update_file(ByVal archivedir As String)
        ' Uses the current time in the culture's default format with / and : replaced by -, so
        ' 10:15:30 becomes 10-15-30 in the file name; spaces stay.
        Dim curdate As String = Replace(Replace(CDate(Now).ToString, "/", "-"), ":", "-")
        On Error GoTo ERROR_HANDLER
        ' With no archive folder, the backup is skipped silently; a copy failure shows a message
        ' but returns normally, so the update continues.
        If My.Computer.FileSystem.DirectoryExists(archivedir) Then
            My.Computer.FileSystem.CopyFile(QualifyPath(Application.StartupPath) & "UPDATPBP2022.ZIP", archivedir & "/UPDATPBP2022_" & curdate & ".ZIP", True)
        Else
        End If
        Exit Sub
ERROR_HANDLER:
        MsgBox("Could not backup update file=" & QualifyPath(Application.StartupPath) & "UPDATPBP2022.ZIP" & " to " & archivedir & ". Error:" & Err.Description)
    End Sub

    ''' <summary>
    ''' Copies PBPPLANS2022.MDB into the archive, zips that copy into a timestamped archive and
    ''' deletes the copy, so only the zip remains. The collection holds one clsFilesToZip keyed by
    ''' its path, as ZipFiles takes it. The handler is empty, so a failure ends the routine quietly.
    ''' </summary>
    Public Sub Backup_PBPPLANS_file(ByVal archivedir As String)     ' easier to zip the files via vb.net since that lib is available
        Dim curdate As String = Replace(Replace(CDate(Now).ToString, "/", "-"), ":", "-")
        Dim coll As Collection = Nothing
        On Error GoTo ERROR_HANDLER
        coll = New Collection
        Dim fl As New clsFilesToZip
        fl.FileName = archivedir & "/PBPPLANS2022.MDB"
        fl.FileDateTime = Now
        coll.Add(fl, fl.FileName)
        fl = Nothing
        If My.Computer.FileSystem.DirectoryExists(archivedir) Then
            My.Computer.FileSystem.CopyFile(QualifyPath(My.Settings.DataPath) & "PBPPLANS2022.MDB", archivedir & "/PBPPLANS2022.MDB", True)
            ZipFiles(coll, archivedir & "/PBPPLANS2022_" & curdate & ".ZIP")
            My.Computer.FileSystem.DeleteFile(archivedir & "/PBPPLANS2022.MDB")
        Else
        End If
        Exit Sub
ERROR_HANDLER:
    End Sub

    ''' <summary>
    ''' Counts rows of the PBP table; an unopenable database or any error gives 0, which Main treats
    ''' like a database with no plans.
    ''' </summary>
    Public Function GetPBPPlanCount() As Integer
        Dim planrecset As DataSet = Nothing
        On Error GoTo ERROR_HANDLER
        GetPBPPlanCount = 0
        planrecset = OpenRecordsetNew("SELECT qid from PBP", PBPDataConn)
        If planrecset Is Nothing Then
            Return GetPBPPlanCount
        Else
            Return planrecset.Tables("BASE").Rows.Count
        End If

ERROR_HANDLER:
        Return GetPBPPlanCount
    End Function

    ' modified 6/10/19 for BPT Only files to check for BPT Only access level
    Public Function ConfirmUpload(ByVal newplansfile As String, ByVal updatefile As String, ByVal loginmsg As Boolean) As Boolean
        ' Compares the plans in the new file with the current ones and returns True only if the
        ' update should go ahead. Plans match by id: PBP_A_SQUISH_ID in plans files, QID in
        ' PBP2022.MDB, which is used whenever it exists. A No answer, an empty or old new file, no
        ' current database, or a runtime error returns False.
        Dim retval As Boolean = True
        Dim adconn As String = ""
        Dim planrecset As DataSet = Nothing
        Dim newplanscol As Collection = Nothing
        Dim tmpplancol As Collection = Nothing
        Dim bidupload As clsBidUpload
        Dim count As Integer
        Dim adds As Integer
        Dim deletes As Integer
        Dim existingupdates As Integer
        Dim notfound As String = ""
        Dim mainapp As String = ""
        Dim topapp As String = ""
        Dim newu As String = ""
        Dim curu As String = ""

        On Error GoTo ERROR_HANDLER

        adconn = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & newplansfile
        retval = True

        ' find the Super user in the temp terybed plans update file
        planrecset = OpenRecordsetNew("SELECT * from [user] u where u.access='S'", adconn)
        ' The Super User is the first user row with access S; if the query fails or finds none,
        ' newu stays empty.
        If planrecset Is Nothing Then
        Else
            If planrecset.Tables("BASE").Rows.Count <> 0 Then
                newu = planrecset.Tables("BASE").Rows(0).Item("username") & ""
            End If
            planrecset.Dispose()
        End If


        planrecset = OpenRecordsetNew("SELECT * from pbpplans", adconn)
        ' If the new file's pbpplans table cannot be read, the function returns True with no
        ' comparison, so the update proceeds.
        If planrecset Is Nothing Then
            'if pbpplans does not exist, we have a bad file - that should not happen
            'For now, just process the update file.
            Return retval
        Else
            If planrecset.Tables("BASE").Rows.Count = 0 Then      ' no plans in update file 
                MsgBox("A Plan Update file=" & updatefile & " is present but cannot be used." & vbCrLf & vbCrLf & _
                       "It contains zero (0) plans.")
                retval = False        ' bad update file (just check for this sanity).  Do nothing.
                Return retval
            End If
        End If

        ' Is the update file a bad version???
        If Not CheckPBPPLans(QualifyPath(Application.StartupPath) & "NEWPLANS2022.mdb", adconn, True) Then
            MsgBox("A Plan Update file=" & updatefile & " is present but cannot be used because it is the wrong version.")
            retval = False        ' bad update file.  Do nothing.
            Return retval
        End If

        newplanscol = New Collection
        For count = 0 To planrecset.Tables("BASE").Rows.Count - 1
            Dim dr As DataRow = planrecset.Tables("BASE").Rows(count)
            bidupload = New clsBidUpload
            bidupload.qid = Trim(dr.Item("PBP_A_SQUISH_ID") & "")
            ' Keys are trimmed squish ids, so a duplicate id in the new file makes Add raise an
            ' error, and the function returns False through the handler.
            newplanscol.Add(bidupload, bidupload.qid)
            bidupload = Nothing
            dr = Nothing
        Next
        planrecset.Dispose()
        ' find out what plans are  currently in PBP
        If My.Computer.FileSystem.FileExists(My.Settings.DataPath & "PBP2022.MDB") Then    ' is there a PBP2022.MDB version
            ' PBP2022.MDB takes priority as the source of current plans and Super User;
            ' PBPPLANS2022.MDB is used only when it is absent, and with neither, topapp stays
            ' empty and the update is refused.
            topapp = "pbp"
            planrecset = OpenRecordsetNew("SELECT * from [user] u where u.access='S'", PBPDataConn)
            If planrecset Is Nothing Then
            Else
                If planrecset.Tables("BASE").Rows.Count <> 0 Then
                    curu = planrecset.Tables("BASE").Rows(0).Item("username") & ""
                End If
                planrecset.Dispose()
            End If
        Else
            If My.Computer.FileSystem.FileExists(My.Settings.DataPath & "PBPPLANS2022.MDB") Then    ' file is not in PBP2022.MDB - is there a PBPPLANS2022.MDB version
                topapp = "pbpplans"
                planrecset = OpenRecordsetNew("SELECT * from [user] u where u.access='S'", PBPPlansConn)
                If planrecset Is Nothing Then
                Else
                    If planrecset.Tables("BASE").Rows.Count <> 0 Then
                        curu = planrecset.Tables("BASE").Rows(0).Item("username") & ""
                    End If
                    planrecset.Dispose()
                End If
            End If
        End If
        If topapp <> "" Then
            If topapp = "pbp" Then
                planrecset = OpenRecordsetNew("SELECT * from pbp", PBPDataConn)
            Else
                planrecset = OpenRecordsetNew("SELECT * from pbpplans", PBPPlansConn)
            End If
            If planrecset Is Nothing Then      ' an error opening database!
                'Should not happen so this is just a failsafe
                'In the teribe bed case they could have none.
                Return retval
            Else
                ' With no current plans, there is nothing to delete or update, so the user is
                ' asked only to accept adding every new plan.
                If planrecset.Tables("BASE").Rows.Count = 0 Then       ' there are no plans.
                    If MsgBoxYN("A Plan Update file=" & updatefile & " has been detected." & vbCrLf & vbCrLf & _
                                CStr(newplanscol.Count) & " Plans will be added to PBP" & vbCrLf & vbCrLf & _
                                "Do you want accept the changes in this update file?" & vbCrLf & vbCrLf & _
                                "(Note: updates only take effect when the Super User logs in)") = MsgBoxResult.No Then
                        retval = False
                        Return retval
                    End If
                Else
                    tmpplancol = New Collection
                    For count = 0 To planrecset.Tables("BASE").Rows.Count - 1
                        Dim dr As DataRow = planrecset.Tables("BASE").Rows(count)
                        bidupload = New clsBidUpload
                        If topapp = "pbp" Then
                            bidupload.qid = Trim(dr.Item("QID") & "")
                        Else
                            bidupload.qid = Trim(dr.Item("PBP_A_SQUISH_ID") & "")
                        End If
                        tmpplancol.Add(bidupload, bidupload.qid)
                        bidupload = Nothing
                        dr = Nothing
                    Next

                    planrecset.Dispose()
                    For count = 1 To newplanscol.Count
                        On Error Resume Next          ' if not found, get an error and want to supress it.
                        notfound = "zebra"
                        ' If evaluates only the chosen branch, so the keyed lookup runs only after
                        ' Contains confirms the key; a missing key leaves the marker at zebra,
                        ' which counts as an add.
                        notfound = If(tmpplancol.Contains(newplanscol(count).qid), tmpplancol(newplanscol(count).qid).qid, "zebra")
                        On Error GoTo ERROR_HANDLER
                        If notfound = "zebra" Then     ' this plan was not in the first update file; it is a new plan to be added
                            adds = adds + 1
                        End If
                    Next

                    ' The reverse pass counts current plans absent from the new file as deletes
                    ' and the rest as updates. Example: current A, B, C and new B, C, D give 1 add
                    ' (D), 1 delete (A) and 2 updates (B, C).
                    For count = 1 To tmpplancol.Count
                        On Error Resume Next          ' if not found, get an error and want to supress it.
                        notfound = "zebra"
                        notfound = If(newplanscol.Contains(tmpplancol(count).qid), newplanscol(tmpplancol(count).qid).qid, "zebra")
                        On Error GoTo ERROR_HANDLER
                        If notfound = "zebra" Then     ' this plan was not in the second update file so its qid=zebra; found means it was in the first update file and will be an update
                            deletes = deletes + 1
                        Else      ' found a plan in both the "new" update file and in pbpplans.
                            existingupdates = existingupdates + 1
                        End If
                    Next
                    ' Adds or deletes get the detailed summary, and lines with a zero count are
                    ' left out; with neither, the simpler all-updates message is shown.
                    If adds <> 0 Or deletes <> 0 Then
                        mainapp = "A Plan Update file=" & updatefile & " has been detected." & vbCrLf & vbCrLf
                        If adds <> 0 Then
                            mainapp = mainapp & CStr(adds) & " Plan(s) will be ADDED to PBP" & vbCrLf
                        End If
                        If deletes <> 0 Then
                            mainapp = mainapp & CStr(deletes) & " Plan(s) will be DELETED from PBP (this will destoy any data entered for those plans)" & vbCrLf
                        End If
                        If existingupdates <> 0 Then
                            mainapp = mainapp & CStr(existingupdates) & " Plan(s) will be UPDATED in PBP (only if there are any changes)" & vbCrLf
                        End If
                        mainapp = mainapp & vbCrLf & "Do you want accept these changes in this update file?" & vbCrLf & vbCrLf
                        If loginmsg Then
                            mainapp = mainapp & "(Note: changes only take effect when the Super User logs in)"
                        End If
                        If MsgBoxYN(mainapp) = MsgBoxResult.No Then
                            retval = False
                            Return retval
                        End If
                        ' Deletes destroy entered data, so they need a second Yes; a No to either
                        ' prompt refuses the whole update.
                        If deletes <> 0 Then
                            mainapp = "Are you sure you want to delete the " & CStr(deletes) & " plan(s)?" & vbCrLf & vbCrLf & "(Any data you have entered for these plans will be lost.)"
                            If MsgBoxYN(mainapp) = MsgBoxResult.No Then
                                retval = False
                                Return retval
                            End If
                        End If
                    Else     ' must be all updates
                        mainapp = "A Plan Update file=" & updatefile & " has been detected." & vbCrLf & vbCrLf
                        If existingupdates <> 0 Then
                            mainapp = mainapp & CStr(existingupdates) & " Plan(s) will be UPDATED in PBP (only if there are any changes)" & vbCrLf
                        End If
                        mainapp = mainapp & vbCrLf & "Do you want accept these changes in this update file?" & vbCrLf & vbCrLf
                        If loginmsg Then
                            mainapp = mainapp & "(Note: changes only take effect when the Super User logs in)"
                        End If
                        If MsgBoxYN(mainapp) = MsgBoxResult.No Then
                            retval = False
                            Return retval
                        End If
                    End If
                End If
            End If
        Else      ' No PBP2022.mdb and PBPPLANS2022.mdb file
            ' With no current database to compare against, the update is refused without a prompt.
            retval = False          ' bad file for update (should have a plan.mdb but do not).
            Return retval
        End If

        ' The prompt appears only when the current Super User is known and differs from the new
        ' one; a blank current name skips it, while a blank new name still triggers it.
        If curu <> newu Then       ' different user
            If curu <> "" Then      ' current user is not blank
                mainapp = "The Super User in the Plan Update file=" & updatefile & " is different than the current Super User." & vbCrLf & vbCrLf
                mainapp = mainapp & "Current Super User=" & curu & vbCrLf
                mainapp = mainapp & "New Plan Update Super User=" & newu & vbCrLf
                mainapp = mainapp & vbCrLf & "When you next log in as " & curu & " the Super User will be changed to " & newu & _
                          " (the old Super User will be dropped). Continue?"
                If MsgBoxYN(mainapp) = MsgBoxResult.No Then
                    retval = False
                    Return retval
                End If
            End If
        End If
        Return retval
ERROR_HANDLER:
        retval = False
        Return retval
    End Function

    ''' <summary>
    ''' Builds NEWPLANS2022.MDB in the startup folder from the package's five tab-delimited text
    ''' files. Each table's columns are copied without rows from the current PBPPLANS2022.MDB, then
    ''' filled from the text files, then rows without a contract are dropped and the PDSS flag is
    ''' rewritten from the raw text. Each failure shows a message and returns False.
    ''' </summary>
    Public Function ImportHPMSPlanData() As Boolean
        Dim retval As Boolean = False
        On Error GoTo ERROR_HANDLER3

        Dim adconn As String = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=newplans2022.mdb"
        ' All five files must be in the startup folder; they are the same files Main deletes after
        ' the update attempt.
        Dim tabledata() As String = {"user.txt", "pbpplans.txt", "pbpregions.txt", "plan_areas.txt", "medpartb_prem.txt"}
        Dim count As Integer
        Dim idata As String = QualifyPath(Application.StartupPath)
        Dim schemaerror As String
        Dim notfound As String = Nothing
        Dim stage As String
        Dim sql As String
        Dim errmsg As String = Nothing

        Const schemaini As String = "Schema.ini"

        ' The text driver reads column definitions for these files from Schema.ini in the same
        ' folder, so the import cannot start without it.
        If Not My.Computer.FileSystem.FileExists(idata & schemaini) Then    'need to have a schema file
            schemaerror = "The " & idata & schemaini & " file could not be found.  The PBP plan specific updated cannot be processed.  Please contact your System Administrator for assistance."
            MsgBox(schemaerror)
            Return False
        End If
        notfound = Nothing
        For count = LBound(tabledata) To UBound(tabledata)
            If Not My.Computer.FileSystem.FileExists(idata & tabledata(count)) Then
                notfound = notfound & tabledata(count) & vbCrLf
            End If
        Next
        ' notfound collects each missing name on its own line; comparing it with Nothing treats an
        ' empty string as Nothing, so the test is True only when at least one file is missing.
        If notfound <> Nothing Then
            schemaerror = "The following files could not be found in the " & idata & " directory, therefore the PBP plan specific update cannot be processed.  Please contact your System Administrator for assistance." & vbCrLf & vbCrLf & notfound
            MsgBox(schemaerror)
            Return False
        End If

        'we have a schema file and all 5 table files.  
        ' Go ahead and process - within single transaction

        If My.Computer.FileSystem.FileExists(QualifyPath(My.Settings.DataPath) & "PBPPLANS2022.MDB") Then
            'copy prototype empty database to newplans2022.mdb
            If Not My.Computer.FileSystem.FileExists(idata & "Empty.MDB") Then
                errmsg = "PBP System file Empty.MDB does not exist."
                retval = False
                MsgBox("There as a problem importing the PBP Plan Specific data. " & errmsg)
                Return retval
            End If
            ' The empty prototype is copied over any NEWPLANS2022.MDB left by an earlier attempt,
            ' so each run starts from a blank file.
            My.Computer.FileSystem.CopyFile(idata & "Empty.MDB", idata & "NEWPLANS2022.MDB", True)
            On Error GoTo ERROR_HANDLER
            'handle the tables with COPY TO sql statement
            stage = "PLAN_AREAS"
            Dim ret As String = Nothing
            ' SELECT INTO with WHERE 0=1 creates each table in the new file with the current
            ' file's columns and no rows; SYSTEMINDEXES below has no filter, so its rows are
            ' copied too. Failures here go to ERROR_HANDLER with the stage name.
            sql = "SELECT [PLAN_AREAS].* INTO [PLAN_AREAS] IN '" & idata & "newPLANS2022.MDB" & "' FROM [PLAN_AREAS]  where 0=1"
            TransactionExecuteReturnMessage(PBPPlansConn, sql, ret)
            stage = "pbpplans"
            sql = "SELECT [pbpplans].* INTO [pbpplans] IN '" & idata & "newPLANS2022.MDB" & "' FROM [pbpplans] where 0=1 "
            TransactionExecuteReturnMessage(PBPPlansConn, sql, ret)
            stage = "pbpregions"
            sql = "SELECT [pbpregions].* INTO [pbpregions] IN '" & idata & "newPLANS2022.MDB" & "' FROM [pbpregions] where 0=1 "
            TransactionExecuteReturnMessage(PBPPlansConn, sql, ret)
            stage = "user"
            sql = "SELECT [user].* INTO [user] IN '" & idata & "newPLANS2022.MDB" & "' FROM [user] where 0=1 "
            TransactionExecuteReturnMessage(PBPPlansConn, sql, ret)
            stage = "medpartb_prem"
            sql = "SELECT [medpartb_prem].* INTO [medpartb_prem] IN '" & idata & "newPLANS2022.MDB" & "' FROM [medpartb_prem] where 0=1 "
            TransactionExecuteReturnMessage(PBPPlansConn, sql, ret)

            stage = "SYSTEMINDEXES"
            sql = "SELECT [SYSTEMINDEXES].* INTO [SYSTEMINDEXES] IN '" & idata & "newPLANS2022.MDB" & "' FROM [SYSTEMINDEXES]  "
            TransactionExecuteReturnMessage(PBPPlansConn, sql, ret)

            'handle copy data from tables to  prototype empty plan table, 1 by 1
            On Error GoTo ERROR_HANDLER2
            stage = "PLAN_areas"
            ' Each load reads a text file through the text driver, with a header row and tab
            ' separators, and appends every row; from here on, errors go to ERROR_HANDLER2.
            TransactionExecuteReturnMessage(adconn, "INSERT INTO PLAN_areas select * from [Text;Database=" & idata & ";HDR=YES;FMT=TabDelimited].[plan_areas.txt]", ret)
            'added to fix possible QID = nothing  add to other txt files.  Prior logic looped shen Qid= nothing plans were added
            'even though those records are heading or blank so the txt files may have added empty records
            TransactionExecuteReturnMessage(adconn, "DELETE FROM PLAN_AREAS where PBP_A_CONTRACT_NUMBER is Null", ret)

            stage = "pbpregions"
            TransactionExecuteReturnMessage(adconn, "INSERT INTO pbpregions select * from [Text;Database=" & idata & ";HDR=YES;FMT=TabDelimited].[pbpregions.txt]", ret)
            TransactionExecuteReturnMessage(adconn, "DELETE FROM pbpregions where PBP_A_CONTRACT_NUMBER is Null", ret)

            stage = "user"
            TransactionExecuteReturnMessage(adconn, "INSERT INTO [user] select * from [Text;Database=" & idata & ";HDR=YES;FMT=TabDelimited].[user.txt]", ret)

            stage = "medpartb_prem"
            TransactionExecuteReturnMessage(adconn, "INSERT INTO medpartb_prem select * from [Text;Database=" & idata & ";HDR=YES;FMT=TabDelimited].[medpartb_prem.txt]", ret)

            stage = "pbpplans"
            TransactionExecuteReturnMessage(adconn, "INSERT INTO [pbpplans] select * from [Text;Database=" & idata & ";HDR=YES;FMT=TabDelimited].[pbpplans.txt]", ret)
            TransactionExecuteReturnMessage(adconn, "DELETE FROM pbpplans where PBP_A_CONTRACT_NUMBER is Null", ret)
            ' fix up the PDSS model flag again at the data base level
            Dim reader As StreamReader = New StreamReader(idata & "pbpplans.txt")
            ' The flag pass rereads pbpplans.txt line by line, header included, and updates rows
            ' in the new database by squish id.
            While reader.Peek > -1
                Dim data As String = reader.ReadLine
                Dim field As Array = data.Split(Chr(9))      ' tab is the field character
                ' Fields are counted from 0 after splitting on tabs: field 64 is the flag and
                ' field 3 is the squish id. A line with fewer than 65 fields is skipped.
                Dim swflag As String = ""
                Dim squishid As String = ""
                If field.Length > 64 Then
                    swflag = field(64)
                    squishid = field(3)
                End If
                'Set the record to 1 or a 0, no nulls or blanks in this file, except on header row.
                'set the 0 value as it may have bee updated in the Central Data Update as the file is being created.  
                'that update does not change the text file.  There is a file mismatch in teh cfsw files
                'warehouse and the txt files
                If swflag = "1" Or swflag = "0" Then 'sometimes this is blank instead of 0
                    ' Only a value of exactly 1 or 0 is written, so the header row and blank
                    ' fields leave the loaded value alone; quotes in the id are doubled to keep
                    ' the SQL literal intact.
                    TransactionExecuteReturnMessage(adconn, "UPDATE pbpplans set PBP_A_PDSS_MODEL_FLAG='" & _
                    swflag & "' where PBP_A_SQUISH_ID ='" & Replace(squishid, "'", "''") & "'", ret)
                End If
            End While
            reader.Close()
        Else
            errmsg = "The PBPPLANS2022.MDB file could not be found in the " & QualifyPath(My.Settings.DataPath) & " directory, therefore the PBP plan specific update cannot be processed.  Please contact your System Administrator for assistance."
            MsgBox(errmsg)
            Return False
        End If
        Return True
        'end of main processing

ERROR_HANDLER:
        retval = False
        If stage <> Nothing Then
            MsgBox("There as a problem importing the PBP Plan Specific data. Error processing file " & stage)
        Else
            MsgBox("There as a problem importing the PBP Plan Specific data.")
        End If
        Return retval

ERROR_HANDLER2:
        retval = False
        MsgBox("There as a problem inserting the PBP Plan Specific data. Error processing file " & stage)
        Return retval

ERROR_HANDLER3:
        retval = False
        MsgBox("There as a problem importing the PBP Plan Specific data.")
        Return retval
    End Function

    ''' <summary>
    ''' Compares the dictionary's current script version with the newest version that update scripts
    ''' can reach. When newer scripts exist, the user can install them, skip them and continue, or
    ''' stop. Returns False only when the user declines both, which makes Main exit.
    ''' </summary>
    Private Function HandleDbUpdateVersion() As Boolean
        Dim versionNumber As String = GetCurrentDbVersion()

        Dim nextVersion As String = GetLatestDbVersion(versionNumber)

        ' Both versions go through CInt, so they must be whole numbers; an empty nextVersion means
        ' no dictionary scripts and skips the prompt. Example: current 4 and newest 6 prompt,
        ' while 6 and 6 do not.
        If Not String.IsNullOrEmpty(nextVersion) AndAlso CInt(versionNumber) < CInt(nextVersion) Then
            Dim result = MessageBox.Show($"A new version of the PBP exists (version {nextVersion}).{Environment.NewLine}Do you want to install it now?", $"Install Update {nextVersion}", MessageBoxButtons.YesNo)
            If result <> DialogResult.OK AndAlso result <> DialogResult.Yes Then
                Dim cont = MessageBox.Show("Do you want to use the PBP without installing the update?", "Continue Without Update", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                If cont = DialogResult.Yes Then
                    Return True
                Else
                    Return False
                End If
            End If

            DoFullUpdate(versionNumber)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads test_qa_version from the dictionary and keeps the part after the last dot, or the
    ''' whole value when it has no dot; script names are matched against this value.
    ''' </summary>
    Private Function GetCurrentDbVersion() As String
        Dim helper = New DbHelper("pbpdict2022.mdb")
        Dim currentVersionString As String = helper.ExecuteScalar(Of String)("select test_qa_version from versions;")
        Dim inPieces() As String = currentVersionString.Split("."c)
        currentVersionString = inPieces.Last()
        Return currentVersionString
    End Function

    ''' <summary>
    ''' Returns the highest to-version among dictionary scripts named PBPDICT2022_v..._to_v....sql
    ''' in the Updates folder, or an empty string when there are none; the folder is created when it
    ''' is missing.
    ''' </summary>
    Private Function GetLatestDbVersion(currentDbVersion) As String
        Dim update = Share.QualifyPath(Application.StartupPath) & "Updates\"
        If Not Directory.Exists(update) Then
            Directory.CreateDirectory(update)
        End If
        Dim allFiles As List(Of String) = GetAllUpdateFiles(update)
        ' Only dictionary scripts with a "_to_" part decide the newest version, and the script
        ' with the highest "to" version wins.
        Dim allUpdateFiles As IEnumerable(Of String) = allFiles.Where(Function([file]) [file].Contains("_to_") AndAlso [file].StartsWith($"{update}PBPDICT2022_") AndAlso [file].EndsWith(".sql"))
        ' Val compares versions as numbers, so _to_v10 ranks above _to_v9, which plain text order
        ' would reverse.
        Dim sortedFiles As IOrderedEnumerable(Of String) = allUpdateFiles.OrderByDescending(Function([file]) Val(GetFileNameUpdateTo([file])))
        Dim latestFile = sortedFiles.Select(Function([file]) [file]).FirstOrDefault()
        If String.IsNullOrEmpty(latestFile) Then Return String.Empty
        Dim update_to_version = GetFileNameUpdateTo(latestFile)

        Return update_to_version
    End Function

    ''' <summary>
    ''' Applies scripts in batches, each holding every script from the current version to the next
    ''' for the dictionary, VBID and PBP2022 databases. After a batch, the version becomes its
    ''' dictionary script's to-version and the next batch is fetched, until none starts there.
    ''' Example: v4_to_v5 scripts run, then v5_to_v6.
    ''' </summary>
    Private Sub DoFullUpdate(currentDbVersion As String)
        Dim updateFiles As List(Of String) = GetUpdateFiles(currentDbVersion)
        Dim completed = False
        While updateFiles.Any()
            Dim latestReleaseFile As String = String.Empty
            For Each ufile As String In updateFiles
                ' The database is chosen by the part of the name before the first underscore, so
                ' VBID_PBP2022_... goes to the VBID file and PBP2022_... to pbp2022.mdb; other
                ' prefixes are reported and skipped.
                Dim dbchoice = ufile.Split("\"c).Last().Split("_"c)(0)
                Dim db As DbHelper
                Select Case dbchoice
                    Case "PBPDICT2022"
                        db = New DbHelper("pbpdict2022.mdb")
                        latestReleaseFile = ufile
                    Case "VBID"
                        db = New DbHelper("vbid_pbp2022.mdb")
                    Case "PBP2022"
                        db = New DbHelper("pbp2022.mdb")
                    Case Else
                        MessageBox.Show($"Database '{dbchoice}' is not supported; check the update scripts.  No updates were made for this database.", "Update Failure", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Continue For
                End Select

                Try
                    ' The whole file text is passed to ExecuteQuery in one call; a failure shows a
                    ' warning naming the script, and the loop moves on to the next file.
                    Dim sql = File.ReadAllText(ufile)
                    db.ExecuteQuery(sql)
                    completed = True
                Catch ex As Exception
                    MessageBox.Show($"Problem running script '{ufile.Split("\"c).Last()}'; check the script.  (Is the database in the current directory?)", "Update Failure", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
            Next
            ' The next version is read from the dictionary script's name after the batch, so the
            ' chain advances even when a script in the batch showed a warning.
            currentDbVersion = GetFileNameUpdateTo(latestReleaseFile)
            updateFiles = GetUpdateFiles(currentDbVersion)
        End While
        If completed Then
            MessageBox.Show($"Successfully updated the PBP databases to version {currentDbVersion}.", "Update Successful", MessageBoxButtons.OK, MessageBoxIcon.None)
        End If
    End Sub

    Private Function GetAllUpdateFiles(fullPath As String) As List(Of String)
        ' Paths are rebuilt from the folder string and the bare file name, so the callers'
        ' StartsWith tests compare against exactly the prefix they were built from.
        Return Directory.GetFiles(fullPath).Select(Function(f) fullPath & Path.GetFileName(f)).ToList()
    End Function

    Private Function GetUpdateFiles(currentDbVersion As String) As List(Of String)
        Dim update = Share.QualifyPath(Application.StartupPath) & "Updates\"
        If Not Directory.Exists(update) Then
            Directory.CreateDirectory(update)
        End If
        Dim allFiles As List(Of String) = GetAllUpdateFiles(update)
        ' A batch exists only when a dictionary script starts at the current version; without one,
        ' scripts for the other databases are not picked up.
        Dim allUpdateFiles As IEnumerable(Of String) = allFiles.Where(Function([file]) [file].Contains($"PBPDICT2022_v{currentDbVersion}_to_v") AndAlso [file].StartsWith($"{update}PBP") AndAlso [file].EndsWith(".sql"))
        Dim sortedFiles As IOrderedEnumerable(Of String) = allUpdateFiles.OrderByDescending(Function([file]) [file])
        Dim latestFile As String = sortedFiles.Select(Function([file]) [file]).ToList().FirstOrDefault()
        If Not String.IsNullOrEmpty(latestFile) Then
            Dim update_to_version As String = GetFileNameUpdateTo(latestFile)
            ' The batch is every PBP or VBID_PBP script whose name contains v<current>_to_v<next>;
            ' the dictionary script is included because PBPDICT2022 also starts with PBP.
            Dim currentFiles = allFiles.Where(Function([file]) [file].Contains($"v{currentDbVersion}_to_v{update_to_version}") AndAlso ([file].StartsWith($"{update}PBP") OrElse [file].StartsWith($"{update}VBID_PBP")) AndAlso [file].EndsWith(".sql")).Select(Function([file]) [file]).ToList()
            Return currentFiles
        Else
            Return New List(Of String)
        End If
    End Function

    Private Function GetFileNameUpdateFrom(Filename As String) As String
        ' Takes the second underscore-separated part of the bare file name and drops its first
        ' character: PBPDICT2022_v4_to_v5.sql gives 4.
        Dim retVal = Filename.Split("\"c).Last().Split("_"c)(1).Substring(1)
        Return retVal
    End Function

    Private Function GetFileNameUpdateTo(Filename As String) As String
        ' Takes the fourth underscore-separated part, cuts it at the first dot and drops its first
        ' character: PBPDICT2022_v4_to_v5.sql gives 5. A name with fewer than four parts raises an
        ' error.
        Dim retVal = Filename.Split("\"c).Last().Split("_"c)(3).Split("."c)(0).Substring(1)
        Return retVal
    End Function

End Module
