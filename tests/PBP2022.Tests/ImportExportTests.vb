Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms
Imports PBP2022

Public Class ImportExportTests

    ''' <summary>
    ''' Both Export and Import pass this list. The first test's source also holds H1234003000, which
    ''' must be left out.
    ''' </summary>
    Private Shared ReadOnly Chosen As New List(Of String) From {"H1234001000", "H1234002000"}

    <Fact>
    Public Sub ExportWritesOnlyTheChosenPlansAndImportReplacesThemElsewhere()
        ' In the unzipped package, each table must hold only the two chosen QIDs. The source must
        ' mark just those plans ISINUSE='*' and give each an EXP history row.
        Dim source As String = Installation({"H1234001000", "H1234002000", "H1234003000"}, "entered")
        Dim messages As List(Of String) = Export()
        Assert.Single(messages, Function(m) m.StartsWith("The plan(s) have been exported"))
        Dim zip As String = Directory.GetFiles(source & "/ie").Single(Function(f) f.Contains("PBP2022IE_"))
        basZip.UnzipFile(zip, source & "/pkg")
        For Each table As String In {"pbp2022.mdb|PBP", "pbp2022.mdb|PBPB1", "vbid_pbp2022.mdb|PBPB10_VBID"}
            Assert.Equal("H1234001000,H1234002000", Rows(source & "/pkg/" & table.Split("|"c)(0), table.Split("|"c)(1), "QID"))
        Next
        Assert.Equal("H1234001000,H1234002000", Rows(source & "/pkg/pbpplans2022.mdb", "pbpplans", "PBP_A_SQUISH_ID"))
        Assert.Equal("H1234001000,H1234002000", Rows(source & "/PBP2022.MDB", "PBP WHERE ISINUSE='*'", "QID"))
        Assert.Equal("H1234001000,H1234002000", Rows(source & "/PBP2022.MDB", "history WHERE section='EXP'", "QID"))

        ' The target's H1234001000 has notes 'stale'. Import must overwrite it with 'entered' and
        ' add H1234002000 in the plan and VBID files, each with an IMP history row.
        Dim target As String = Installation({"H1234001000"}, "stale")
        File.Copy(zip, target & "/ie/" & Path.GetFileName(zip))
        messages = Import()
        Assert.Equal({"Import processing completed. 1 files imported."}, messages)
        Assert.Equal("entered H1234001000,entered H1234002000", Rows(target & "/PBP2022.MDB", "PBPB1", "PBP_B1A_NOTES & ' ' & QID"))
        Assert.Equal("H1234001000,H1234002000", Rows(target & "/VBID_PBP2022.MDB", "PBPB10_VBID", "QID"))
        Assert.Equal("H1234001000,H1234002000", Rows(target & "/PBP2022.MDB", "history WHERE section='IMP'", "QID"))
    End Sub

    <Fact>
    Public Sub APackageWithALowerCaseNameIsImported()
        Dim source As String = Installation({"H1234001000", "H1234002000"}, "entered")
        Export()
        Dim zip As String = Directory.GetFiles(source & "/ie").Single()
        Dim target As String = Installation({"H1234001000"}, "stale")
        ' Only the file name's case differs from the first test.
        File.Copy(zip, target & "/ie/" & Path.GetFileName(zip).ToLower())
        Assert.Equal({"Import processing completed. 1 files imported."}, Import())
        Assert.Equal("entered H1234001000,entered H1234002000", Rows(target & "/PBP2022.MDB", "PBPB1", "PBP_B1A_NOTES & ' ' & QID"))
    End Sub

    <Fact>
    Public Sub APackageOfAnotherVersionIsRefused()
        Dim source As String = Installation({"H1234001000"}, "entered")
        ' The package carries this changed pbpversion, so the import must count no files, say why,
        ' and leave the target's stale row.
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, "UPDATE version SET pbpversion='2021.T1'")
        Export()
        Dim zip As String = Directory.GetFiles(source & "/ie").Single()
        Dim target As String = Installation({"H1234001000"}, "stale")
        File.Copy(zip, target & "/ie/" & Path.GetFileName(zip))
        Dim messages As List(Of String) = Import()
        Assert.StartsWith("Import processing completed. 0 files imported.", messages.Single())
        Assert.Contains("exported from a different version of PBP", messages.Single())
        Assert.Equal("stale H1234001000", Rows(target & "/PBP2022.MDB", "PBPB1", "PBP_B1A_NOTES & ' ' & QID"))
    End Sub

    ' Unzipped with its own folders, an archive's entries each land in their folder, so files of
    ' one name in two folders are both kept, and a file at its root stays at the top.
    <Fact>
    Public Sub UnzippingWithTheZipFoldersKeepsEachEntryInItsFolder()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder & "/out")
        ' Each entry holds its own name; ASCII gives one byte per character, so entry.Length is
        ' the byte count.
        Using zip As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(File.Create(folder & "/folders.zip"))
            For Each entry As String In {"top.txt", "a/x.txt", "b/x.txt"}
                zip.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry(entry))
                zip.Write(Text.Encoding.ASCII.GetBytes(entry), 0, entry.Length)
            Next
        End Using
        Dim current As String = Directory.GetCurrentDirectory()
        ' UnzipFile gets no target folder, so the current directory is moved to out. Finally
        ' restores it even if unzipping throws.
        Directory.SetCurrentDirectory(folder & "/out")
        Try
            basZip.UnzipFile(folder & "/folders.zip", True)
        Finally
            Directory.SetCurrentDirectory(current)
        End Try
        ' Reading each file back proves that a/x.txt and b/x.txt are separate files.
        For Each entry As String In {"top.txt", "a/x.txt", "b/x.txt"}
            Assert.Equal(entry, File.ReadAllText(folder & "/out/" & entry))
        Next
    End Sub

    ''' <summary>
    ''' A data folder holding the plans given, each with a row in PBP, PBPB1 (its notes set to
    ''' value), PBPB10_VBID and pbpplans, and an empty import/export folder "ie".
    ''' </summary>
    Private Shared Function Installation(qids() As String, value As String) As String
        Dim folder As String = TestData.NewDataFolder()
        Directory.CreateDirectory(folder & "/ie")
        ' Export and import use this folder, given with a trailing separator. ShowErrors stays off
        ' until Import turns it on.
        Global.PBP2022.My.Settings.ImpExpPath = folder & "/ie\"
        basPBPShare.CurrentUser = "TESTER"
        basMain.ShowErrors = False
        For Each qid As String In qids
            Transaction.TransactionExecute(basPBPShare.PBPDataConn, "INSERT INTO PBP (QID, PBP_A_SQUISH_ID) VALUES ('" & qid & "','" & qid & "')")
            Transaction.TransactionExecute(basPBPShare.PBPDataConn, "INSERT INTO PBPB1 (QID, PBP_B1A_NOTES) VALUES ('" & qid & "','" & value & "')")
            Transaction.TransactionExecute(basPBPShare.VBIDDataConn, "INSERT INTO PBPB10_VBID (QID) VALUES ('" & qid & "')")
            Transaction.TransactionExecute(basPBPShare.PBPPlansConn, "INSERT INTO pbpplans (PBP_A_SQUISH_ID) VALUES ('" & qid & "')")
        Next
        Return folder
    End Function

    ''' <summary>The values of column in the rows of table (may carry a WHERE), in order, joined by commas.</summary>
    Private Shared Function Rows(file As String, table As String, column As String) As String
        Dim ds As DataSet = Nothing
        ' Sorts by the aliased column (ORDER BY 1). Any message box shown while reading fails the
        ' test.
        Assert.Empty(Answered(Sub() ds = Transaction.OpenRecordset("SELECT " & column & " AS x FROM " & table & " ORDER BY 1", "Data Source=" & file)))
        Return String.Join(",", ds.Tables("BASE").Rows.Cast(Of DataRow).Select(Function(r) r("x").ToString()))
    End Function

    ''' <summary>
    ''' ExportPlans, with the build's empty.MDB in the startup folder (the test host's), which it
    ''' copies to the three IE*.MDB files.
    ''' </summary>
    Private Shared Function Export() As List(Of String)
        Dim emptyMdb As String = TestData.PlaceBuiltEmptyMdb()
        Try
            Return Answered(Sub() basPlanImportExport.ExportPlans(Chosen, Worker(), New DoWorkEventArgs(Nothing)))
        Finally
            ' empty.MDB is deleted in Finally, so it leaves the startup folder even when export
            ' throws.
            File.Delete(emptyMdb)
        End Try
    End Function

    ''' <summary>ImportPlans of the chosen plans, each error shown.</summary>
    Private Shared Function Import() As List(Of String)
        basMain.ShowErrors = True
        ' With errors shown, a refused package yields a message that Answered returns to the
        ' version test.
        Return Answered(Sub() basPlanImportExport.ImportPlans(Chosen, Worker(), New DoWorkEventArgs(Nothing)))
    End Function

    Private Shared Function Worker() As BackgroundWorker
        ' Progress reporting is enabled because BackgroundWorker.ReportProgress throws when it is
        ' off.
        Return New BackgroundWorker With {.WorkerReportsProgress = True}
    End Function

    ''' <summary>
    ''' Runs work, answering OK to each message box it shows (the routines end with one); returns
    ''' their texts.
    ''' </summary>
    Friend Shared Function Answered(work As Action) As List(Of String)
        Dim texts As New List(Of String)
        ' The timer ticks in the message box's own loop, on this thread.
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       ' Each visible form is treated as a message box, and its
                                       ' private msgbox_text field is read, so each such form must
                                       ' declare that field. ToArray copies the list first,
                                       ' because closing a form changes Application.OpenForms.
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible).ToArray()
                                           texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                           ' Closing the box lets the code that showed it go on;
                                           ' texts are kept in the order the boxes were closed.
                                           f.Close()
                                       Next
                                   End Sub
            timer.Start()
            ' work runs on this thread. Leaving the Using disposes the timer, so no tick fires
            ' after the call.
            work()
        End Using
        Return texts
    End Function

End Class
