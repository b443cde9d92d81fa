Imports System.ComponentModel
Imports ICSharpCode.SharpZipLib.Zip
Imports OfficeOpenXml
Imports PBP2022

''' <summary>
''' The BPT workbook the plan synch makes, its validation against the plan, the upload package and
''' the upload confirmation.
''' </summary>
Public Class UploadTests
    Private Const QID As String = "H1234001000"
    ''' <summary>
    ''' The data folder with "/" appended; it serves as the upload path and as the folder where the
    ''' BPT workbooks and the upload package are written.
    ''' </summary>
    Private ReadOnly Folder As String

    ''' <summary>A plan of type 01 (MA, no Part D) as the synch adds it, with every section complete.</summary>
    Public Sub New()
        ' xUnit constructs the class anew for each test, so every test starts from its own
        ' databases and its own Folder.
        Folder = TestData.NewDataFolder() & "/"
        Global.PBP2022.My.Settings.UploadPath = Folder
        basPBPShare.CurrentUser = "tester"
        ' The lookup is read straight into zDataTable with no adapter; the primary key on
        ' HPMS_PLAN_TYPE lets the code under test find a row by a plan type such as "01".
        basMain.PlanOptions = New clsPublicRecordsets With {.zDataTable = Transaction.OpenRecordset("SELECT * FROM plan_submission_lookup", basPBPShare.PBPDictConn).Tables("BASE")}
        basMain.PlanOptions.zDataTable.PrimaryKey = {basMain.PlanOptions.zDataTable.Columns("HPMS_PLAN_TYPE")}
        ' Only QID is in the plans database, with MRX_DRUG_BEN_YN '2' as in its pbpmrx row; its
        ' two plan_areas counties are the ones the BPT test expects in E14 and E15.
        Transaction.TransactionExecute(basPBPShare.PBPPlansConn, "INSERT INTO pbpplans(PBP_A_SQUISH_ID, PBP_A_CONTRACT_NUMBER, PBP_A_PLAN_IDENTIFIER, PBP_A_SEGMENT_ID, PBP_A_PLAN_NAME, PBP_A_PLAN_TYPE, PBP_A_ORG_NAME, PBP_A_SPECIAL_NEED_FLAG, MRX_DRUG_BEN_YN) VALUES ('H1234001000', 'H1234', '001', '000', 'Test Plan', '01', 'Test Org', '2', '2')")
        Transaction.TransactionExecute(basPBPShare.PBPPlansConn, "INSERT INTO plan_areas(PBP_A_SQUISH_ID, PBP_A_COUNTY_CODE) VALUES ('H1234001000', '01010'), ('H1234001000', '01020')")
        ' A second plan, H1234002000, is added to the data database only, so the upload and
        ' confirmation tests can show that a plan outside the collection is left alone.
        For Each plan As String In {QID, "H1234002000"}
            ' STATUS_A '4' is the status ValidationTests expects once every required section is
            ' complete.
            Transaction.TransactionExecute(basPBPShare.PBPDataConn, "INSERT INTO pbp(QID, PBP_A_CONTRACT_NUMBER, PBP_A_PLAN_IDENTIFIER, PBP_A_SEGMENT_ID, PBP_A_PLAN_NAME, PBP_A_PLAN_TYPE, PBP_A_ORG_NAME, PBP_A_BEN_COV, PBP_A_SPECIAL_NEED_FLAG, STATUS_A) VALUES ('" & plan & "', 'H1234', '" & Mid(plan, 6, 3) & "', '000', 'Test Plan', '01', 'Test Org', '1', '2', '4')")
            Transaction.TransactionExecute(basPBPShare.PBPDataConn, "INSERT INTO pbpmrx(QID, MRX_DRUG_BEN_YN) VALUES ('" & plan & "', '2')")
            Transaction.TransactionExecute(basPBPShare.PBPDataConn, "INSERT INTO pbpb19(QID) VALUES ('" & plan & "')")
        Next
    End Sub

    ''' <summary>
    ''' CreateBPT's copy and fill; under the test host the startup folder is not the program's, so
    ''' the template comes from src/.
    ''' </summary>
    Private Sub CreateBPT()
        ' The template is copied under the name QID & "_MA.XLSM", which the other tests open and
        ' check for.
        File.Copy(Path.Combine(TestData.SourceFolder(), "BPT2022MA.XLSM"), Folder & QID & "_MA.XLSM")
        ' PopulateBPTData is private and shared, so it is reached through reflection; Invoke
        ' returns an Object, compared here with the success marker.
        Dim populate = GetType(basBPT).GetMethod("PopulateBPTData", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Static)
        Assert.Equal("!@#$%SUCCESSFUL!@#$%", populate.Invoke(Nothing, {Folder & QID & "_MA.XLSM", QID, "MA"}))
    End Sub

    ''' <summary>
    ''' What the BPT's macros leave when the user finalizes it: the workbook, calculated, as
    ''' &lt;QID&gt;MA.XLSX with B5 of "BPT Information" TRUE, and its .XML beside it.
    ''' </summary>
    Private Sub FinalizeBPT(ByVal inputs As Dictionary(Of String, String))
        Using p As New ExcelPackage(New FileInfo(Folder & QID & "_MA.XLSM"))
            ' Each key is "sheet!cell": "MA Base!K5" splits into sheet "MA Base" and cell "K5".
            For Each cell As KeyValuePair(Of String, String) In inputs
                Dim parts() As String = cell.Key.Split("!"c)
                p.Workbook.Worksheets(parts(0)).Cells(parts(1)).Value = cell.Value
            Next
            p.Workbook.Worksheets("BPT Information").Cells("B5").Value = True
            ' Calculate stores computed formula results in the saved file, so the validation reads
            ' current values, not the template's.
            p.Workbook.Calculate()
            ' Removing the VBA project lets the workbook be saved in the macro-free .XLSX format.
            p.Workbook.VbaProject.Remove()
            p.SaveAs(New FileInfo(Folder & QID & "MA.XLSX"))
        End Using
        ' Only the presence of the .XML matters here, so a minimal document is written.
        File.WriteAllText(Folder & QID & "MA.XML", "<bpt/>")
    End Sub

    ''' <summary>
    ''' CreateBPT itself for a plan of type 01 with Part D, the MA and PD templates in the startup
    ''' folder (the test host's) for the call only; a broken MA template is plain text. noForAll
    ''' stands for an earlier plan's answer "No, don't ask again" to both overwrite questions.
    ''' </summary>
    Private Function CreateBPTFromTemplates(ByVal brokenMA As Boolean, ByVal noForAll As Boolean) As String
        ' noForAll True gives DontAskAgain True with OverWrite False for both MA and PD; False
        ' gives the reverse.
        basPBPShare.DontAskAgainMA = noForAll : basPBPShare.OverWriteMABPT = Not noForAll
        basPBPShare.DontAskAgainPD = noForAll : basPBPShare.OverWritePDBPT = Not noForAll
        ' CreateBPT takes its templates from the startup folder, so both are copied there,
        ' overwriting any left behind.
        Dim startup As String = Share.QualifyPath(Windows.Forms.Application.StartupPath)
        File.Copy(Path.Combine(TestData.SourceFolder(), "BPT2022PD.XLSM"), startup & "BPT2022PD.XLSM", True)
        File.Copy(Path.Combine(TestData.SourceFolder(), "BPT2022MA.XLSM"), startup & "BPT2022MA.XLSM", True)
        ' Replacing the content with text keeps the file name but makes Excel fail to open it.
        If brokenMA Then File.WriteAllText(startup & "BPT2022MA.XLSM", "not a workbook")
        Dim create = GetType(basBPT).GetMethod("CreateBPT", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Static)
        Dim result As String = Nothing
        Try
            ' Invoke returns Object, so the lambda stores the result through the captured
            ' variable.
            ImportExportTests.Answered(Sub() result = create.Invoke(Nothing, {Folder, QID, "01", "1", "2"}))
            Return result
        Finally
            ' The Finally block removes the templates even when the call throws, so no later test
            ' finds them in the startup folder.
            File.Delete(startup & "BPT2022MA.XLSM")
            File.Delete(startup & "BPT2022PD.XLSM")
        End Try
    End Function

    Private Function Validate() As Boolean
        Dim options As New Collection
        ' The plan options are added under the key QID, the form GetPBPBidData and ValidateBPTData
        ' are given.
        options.Add(basPBPDataIntegrity.GetandLoad_PlanOptions(QID), QID)
        ' BidErrorMsg is shared state; resetting it keeps an earlier test's messages out of this
        ' check.
        basBPT.BidErrorMsg = Nothing
        Assert.True(basBPT.GetPBPBidData(QID, options))
        ' The result is the validation's Boolean; field mismatches still give True and are
        ' reported only in BidErrorMsg.
        Return basBPT.ValidateBPTData(QID & "MA.XLSX", QID, "MA", options)
    End Function

    <Fact>
    Public Sub TheMABPTIsFilledFromThePlan()
        CreateBPT()
        Using p As New ExcelPackage(New FileInfo(Folder & QID & "_MA.XLSM"))
            Dim planData As ExcelWorksheet = p.Workbook.Worksheets("PlanData")
            ' The cells' displayed text is compared in order, ten cells against ten expected
            ' values.
            Assert.Equal({"H1234", "001", "000", "2022", "Test Org", "Test Plan", "PLAN TYPE 01", "N", "N", "N/A"},
                         {"B2", "B3", "B4", "B5", "B6", "B8", "B9", "B10", "B12", "B14"}.Select(Function(c) planData.Cells(c).Text))
            Assert.Equal({"01010", "01020"}, {planData.Cells("E14").Text, planData.Cells("E15").Text})
            Assert.Equal(True, p.Workbook.Worksheets("BPT Information").Cells("B4").Value)
            Assert.NotNull(p.Workbook.VbaProject)
        End Using
    End Sub

    ''' <summary>An earlier plan's "No, don't ask again" keeps existing BPTs; a plan without them still gets both.</summary>
    <Fact>
    Public Sub ANoForAllStillCreatesTheBPTsAPlanLacks()
        ' noForAll True with no BPT files yet: the "don't ask again" answer must not stop either
        ' workbook from being created.
        Assert.Equal("!@#$%SUCCESSFUL!@#$%", CreateBPTFromTemplates(False, True))
        Assert.True(File.Exists(Folder & QID & "_MA.XLSM"))
        Assert.True(File.Exists(Folder & QID & "_PD.XLSM"))
    End Sub

    ''' <summary>The MA workbook fails in Excel and is removed; the PD one made after it does not turn that into success.</summary>
    <Fact>
    Public Sub AFailedMABPTIsReportedThoughThePDBPTIsMade()
        ' The broken MA template with overwriting allowed: the Excel error marker must be returned
        ' even though the PD workbook follows it.
        Assert.Equal("!@#$%EXCELERROR!@#$%", CreateBPTFromTemplates(True, False))
        Assert.Equal({False, True}, {File.Exists(Folder & QID & "_MA.XLSM"), File.Exists(Folder & QID & "_PD.XLSM")})
    End Sub

    ''' <summary>
    ''' The synch removes a dropped plan's rows before it deletes its BPTs; the ESRD-SNP workbook
    ''' CreateBPT gave it, as a chronic-condition SNP plan of type 01, is still found.
    ''' </summary>
    <Fact>
    Public Sub DeleteBPTFindsTheESRDSNPWorkbookOfADroppedPlan()
        ' An empty file is enough, since only its existence is checked afterwards.
        File.WriteAllText(Folder & QID & "_ESRD-SNP.XLSM", "")
        ' With the pbp row gone, only the arguments "01" and "2" passed to DeleteBPT describe the
        ' plan.
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, "DELETE FROM pbp WHERE qid = '" & QID & "'")
        Assert.True(basBPT.DeleteBPT(QID, "01", "2"))
        Assert.False(File.Exists(Folder & QID & "_ESRD-SNP.XLSM"))
    End Sub

    <Fact>
    Public Sub ValidationAcceptsAFinalizedBPTThatAgreesWithThePlan()
        CreateBPT()
        FinalizeBPT(New Dictionary(Of String, String) From {{"MA Base!K5", "A/B"}, {"MA Base!O8", "N/A"}})
        Assert.Equal("!@#$%SUCCESSFUL!@#$%", basBPT.CheckForFinalizedBPT(Folder & QID & "MA.XLSX", QID, "MA"))
        Assert.True(Validate())
        ' Validate set BidErrorMsg to Nothing, so "" shows the validation wrote to it and reported
        ' no error.
        Assert.Equal("", basBPT.BidErrorMsg)
    End Sub

    <Fact>
    Public Sub ValidationReportsEachFieldThatDisagreesWithThePlan()
        CreateBPT()
        ' Three values disagree with the plan: contract H9999, plan type 02 and K5 "PART B ONLY";
        ' O8 keeps the value the passing test uses.
        FinalizeBPT(New Dictionary(Of String, String) From {{"PlanData!B2", "H9999"}, {"PlanData!B9", "PLAN TYPE 02"}, {"MA Base!K5", "PART B ONLY"}, {"MA Base!O8", "N/A"}})
        Assert.True(Validate())
        ' Each error spans two lines, "ERROR E<n>_MA: ..." then a line holding "Cell X ="; X is
        ' captured in message order.
        Dim cells = System.Text.RegularExpressions.Regex.Matches(basBPT.BidErrorMsg, "ERROR E\d+_MA: .*\r?\n.*Cell (\w+) =").Cast(Of System.Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value)
        Assert.Equal({"D5", "G7", "K5"}, cells)
    End Sub

    <Fact>
    Public Sub TheUploadPackageHoldsExactlyTheUploadedPlanAndItsBPT()
        ' Only file names are checked in the package, so any content will do.
        File.WriteAllText(Folder & QID & "MA.XLSX", "finalized workbook")
        File.WriteAllText(Folder & QID & "MA.XML", "<bpt/>")
        ' VBIDPlan True is what makes VBID_UPLD2022.MDB expected in the package.
        Dim uploads As New Collection From {New clsBidUpload With {.qid = QID, .hasMABPT = True, .VBIDPlan = True}}
        Dim uploadError As String = Nothing, failed As Boolean
        Dim emptyMdb As String = TestData.PlaceBuiltEmptyMdb()
        Try
            ' UploadZip reports through uploadError and failed, which are read after the call.
            basBidUpload.UploadZip(uploadError, failed, uploads, New BackgroundWorker With {.WorkerReportsProgress = True})
        Finally
            File.Delete(emptyMdb)
        End Try
        Assert.False(failed, uploadError)
        Dim unzipped As String = Folder & "unzipped/"
        Call New FastZip().ExtractZip(Folder & "PBPUPLOD2022.ZIP", unzipped, Nothing)
        ' Exactly four files, sorted by name; nothing of H1234002000 is packed.
        Assert.Equal({QID & "MA.XLSX", QID & "MA.XML", "UPLD2022.MDB", "VBID_UPLD2022.MDB"}, Directory.GetFiles(unzipped).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Dim plans As DataSet = Transaction.OpenRecordset("SELECT qid FROM pbp", "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & unzipped & "UPLD2022.MDB")
        Assert.Equal({QID}, plans.Tables("BASE").Rows.Cast(Of DataRow).Select(Function(r) r("qid").ToString))
        ' The upload stamps UPLOAD_DT on the plan's row in the working data database.
        Assert.NotEqual("", Transaction.GetScalarViaQuery("SELECT UPLOAD_DT FROM pbp WHERE qid = '" & QID & "'", basPBPShare.PBPDataConn))
    End Sub

    <Fact>
    Public Sub ComponentCheckReportsAnUnsavedSectionCStatus()
        ' Plan type 02 with POS '1', and STATUS_C left unset so Section C is not completed.
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, "UPDATE pbp SET PBP_A_PLAN_TYPE = '02' WHERE qid = '" & QID & "'")
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, "INSERT INTO pbpc(QID, PBP_C_POS_YN) VALUES ('" & QID & "', '1')")
        Dim options As New Collection
        options.Add(basPBPDataIntegrity.GetandLoad_PlanOptions(QID), QID)
        basBPT.BidErrorMsg = Nothing
        Dim passed As Boolean
        ' The component check returns True while recording the Section C message in BidErrorMsg.
        Assert.Empty(ImportExportTests.Answered(Sub() passed = basBPT.ValidatePBPComponents(QID, options)))
        Assert.True(passed)
        Assert.Contains("PBP Section C POS is required and PBP Section C status is not 'Completed'.", basBPT.BidErrorMsg)
    End Sub

    ''' <summary>The confirmation dialog is answered by a timer on this thread.</summary>
    <Fact>
    Public Sub UploadConfirmSavesTheConfirmationNumberAndAHistoryRow()
        ' The timer polls every 200 ms for the dialog; closing it lets UploadConfirm continue, and
        ' Using disposes the timer afterwards.
        Using TestData.Answerer(Of frmUploadErrorList)(Sub(dialog)
                                                          dialog.rdbUploadTrue.Checked = True
                                                          dialog.txtUploadConfirm.Text = "HPMS-42"
                                                          dialog.Close()
                                                      End Sub)
            Assert.Equal("HPMS-42", basBidUpload.UploadConfirm(New Collection From {New clsBidUpload With {.qid = QID}}, New BackgroundWorker With {.WorkerReportsProgress = True}))
        End Using
        Assert.Equal("HPMS-42", Transaction.GetScalarViaQuery("SELECT uploaded FROM pbp WHERE qid = '" & QID & "'", basPBPShare.PBPDataConn))
        Assert.Equal("Plan Upload,HPMS-42", Transaction.GetScalarViaQuery("SELECT event FROM history WHERE qid = '" & QID & "' AND section = 'UPLD'", basPBPShare.PBPDataConn))
        ' H1234002000 was not in the collection, so its uploaded column stays empty.
        Assert.Equal("", Transaction.GetScalarViaQuery("SELECT uploaded FROM pbp WHERE qid = 'H1234002000'", basPBPShare.PBPDataConn))
    End Sub

End Class
