Imports System.Diagnostics

' The tests share the program's global connections and settings, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds the program's databases from src/Data/*.sql into a new temporary folder and points
''' the program's connections (dictionary and DataPath) there.
''' </summary>
Public Module TestData

    Public Function NewDataFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "pbptest_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim scripts As String = Path.Combine(SourceFolder(), "Data")
        For Each script As String In Directory.GetFiles(scripts, "*.sql")
            Dim database As String = Path.Combine(folder, Path.GetFileNameWithoutExtension(script))
            Dim info As New ProcessStartInfo("sqlite3", "-bail """ & database & """") With {
                .UseShellExecute = False, .RedirectStandardInput = True}
            Using p As Process = Process.Start(info)
                p.StandardInput.Write(File.ReadAllText(script))
                p.StandardInput.Close()
                p.WaitForExit()
            End Using
        Next
        PBP2022.My.Settings.DataPath = folder & "\"
        PBP2022.basPBPShare.PBPDictConn = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & folder & "\pbpdict2022.mdb"
        PBP2022.basMain.SetDataConnVars()
        ' A new cache, as Main starts with: a cached query or table list belongs to one data folder.
        PBP2022.PublicDeclares.publicData = New PBP2022.clsDataCache
        Return folder
    End Function

    ''' <summary>Loads plan_submission_lookup into basMain.PlanOptions, keyed by plan type, as Main does.</summary>
    Public Sub LoadPlanOptions()
        PBP2022.basMain.PlanOptions = New PBP2022.clsPublicRecordsets
        With PBP2022.basMain.PlanOptions
            PBP2022.Transaction.OpenAdapter(PBP2022.basPBPShare.PBPDictConn, "SELECT * from plan_submission_lookup", .zobjConn, .zobjAdapter, .zSQLCommand, .zDataTable)
            .zDataTable.PrimaryKey = {.zDataTable.Columns("HPMS_PLAN_TYPE")}
        End With
    End Sub

    ''' <summary>
    ''' A timer that closes every modal dialog shown on this thread and records its title and
    ''' texts in dialogs, so a test fails instead of hanging. Dispose it after the test: a Windows
    ''' Forms timer keeps ticking, closing a later test's dialogs.
    ''' </summary>
    Public Function DialogCloser(ByVal dialogs As List(Of String)) As System.Windows.Forms.Timer
        Dim closer As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).Where(Function(x) x.Modal).ToList()
                                        dialogs.Add(f.Text & ": " & String.Join(" ", f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) x.GetValue(f))))
                                        f.Close()
                                    Next
                                End Sub
        Return closer
    End Function

    ''' <summary>
    ''' A started timer that answers, once, the first form of type T opened on this thread (a modal
    ''' dialog shown by the work under test). Dispose it after the work.
    ''' </summary>
    Public Function Answerer(Of T As System.Windows.Forms.Form)(ByVal answer As Action(Of T)) As System.Windows.Forms.Timer
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As T = System.Windows.Forms.Application.OpenForms.OfType(Of T).FirstOrDefault()
                                   If dialog Is Nothing Then Exit Sub
                                   timer.Stop()
                                   answer(dialog)
                               End Sub
        timer.Start()
        Return timer
    End Function

    ''' <summary>
    ''' Puts the program build's empty.MDB (src/bin/<configuration>/net48) in the startup folder,
    ''' here the test host's, where the code copies it from; returns its path there. It copies as
    ''' the code does, which finds the file only under its exact name.
    ''' </summary>
    Public Function PlaceBuiltEmptyMdb() As String
        Dim configuration As String = Path.GetFileName(Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)))
        Dim emptyMdb As String = PBP2022.Share.QualifyPath(System.Windows.Forms.Application.StartupPath) & "empty.MDB"
        Microsoft.VisualBasic.FileIO.FileSystem.CopyFile(Path.Combine(SourceFolder(), "bin", configuration, "net48", "empty.MDB"), emptyMdb, True)
        Return emptyMdb
    End Function

    Public Function SourceFolder() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(dir, "src", "Data"))
            dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return Path.Combine(dir, "src")
    End Function

End Module
