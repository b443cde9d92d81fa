Imports PBP2022
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Xml
Imports OfficeOpenXml

''' <summary>
''' The Data, History and PBP XML reports of one plan with entered data, and the Excel export, run
''' through the report modules beneath the forms. Any message box is closed and recorded, so a
''' test fails instead of hanging.
''' </summary>
Public Class ReportTests
    Implements IDisposable

    ''' <summary>
    ''' Every test works on this one plan, which NewPlan creates.
    ''' </summary>
    Private Const QID As String = "H1234001000"
    ''' <summary>
    ''' The closer timer adds the text of each message box it closes to Dialogs. Each test ends by
    ''' asserting that the list is empty.
    ''' </summary>
    Private ReadOnly Dialogs As New List(Of String)
    ''' <summary>
    ''' Each test instance gets its own closer, started in the constructor and disposed when xUnit
    ''' disposes the instance.
    ''' </summary>
    Private ReadOnly Closer As Timer = TestData.DialogCloser(Dialogs)

    Public Sub New()
        Closer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Closer.Dispose()
    End Sub
    ''' <summary>
    ''' This worker is passed to the report generators as a progress target only; it is never run.
    ''' </summary>
    Private ReadOnly Worker As New BackgroundWorker With {.WorkerReportsProgress = True}

    ''' <summary>A fresh data folder holding one plan with Section A and B-1 answers, a B-1 note and two history rows.</summary>
    Private Function NewPlan() As String
        Dim folder As String = TestData.NewDataFolder()
        ' Errors are shown here rather than hidden, so any error box is caught by the closer and
        ' fails Assert.Empty(Dialogs).
        basMain.ShowErrors = True
        basPBPShare.CurrentUser = "ANNE"
        TestData.LoadPlanOptions()
        ' The two history rows carry different event codes and users, so the history test can
        ' filter one out. The stored codes '1' and '2' come back in the reports as Yes and No.
        For Each sql As String In {
            "INSERT INTO PBP(QID,PBP_A_CONTRACT_NUMBER,PBP_A_PLAN_IDENTIFIER,PBP_A_SEGMENT_ID,PBP_A_PLAN_TYPE,PBP_A_CONTINUE_COSTSHARE_YN,PBP_A_CONTINUE_COSTSHARE_DESC) VALUES('H1234001000','H1234','001','000','01','1','Kept from last year')",
            "INSERT INTO PBPMRX(QID) VALUES('H1234001000')",
            "INSERT INTO PBPB1(QID,PBP_B1A_AUTH_YN,PBP_B1A_NOTES) VALUES('H1234001000','2','Inpatient note')",
            "INSERT INTO history VALUES('H1234001000','1/2/2022 10:00:00 AM','Data entry','A','ANNE')",
            "INSERT INTO history VALUES('H1234001000','1/3/2022 10:00:00 AM','Plans exported','EXP','BOB')"}
            Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)
        Next
        Return folder
    End Function

    ''' <summary>The selection form's arguments: the given plan and sections, notes on or off, all categories and events.</summary>
    Private Function ReportArgs(notes As Boolean, ParamArray sections() As String) As clsDataReportArgs
        basPBPShare.CurrentQID = QID
        ' This fills the shared list of Section B category names with 21 empty entries before the
        ' form is created.
        basPBPShare.gaSectBCatNames = Enumerable.Repeat("", 21).ToList()
        Using form As New frmDataReport
            form.Show()
            form.chkNotes.Checked = notes
            ' Items are matched by their text. Every listed section is checked and every other
            ' section unchecked, so no earlier choice carries over.
            For i As Integer = 0 To form.lstSections.Items.Count - 1
                form.lstSections.SetItemChecked(i, sections.Contains(form.lstSections.Items(i)))
            Next
            ' The arguments are taken while the form is still open; the form is disposed when the
            ' Using block ends.
            Return form.GetReportArgs()
        End Using
    End Function

    <Fact>
    Public Sub DataReportHoldsThePlansAnswersForTheChosenSectionsOnly()
        NewPlan()
        Dim rows As Collection = basPBPDataReport.GeneratePBPDataReports(ReportArgs(False, "Section A", "Section B"), Worker, New DoWorkEventArgs(Nothing))
        ' Each row is reduced to "title=display value", so one string checks both the question's
        ' title and its decoded answer.
        Dim lines = rows.Cast(Of clsDataRpt).Select(Function(r) r.ReptTitle & "=" & r.ReptData).ToList()
        Assert.Contains("Continue cost sharing?=Yes", lines)
        Assert.Contains("Description=Kept from last year", lines)
        Assert.Contains("Authorization required?=No", lines)
        ' With notes off, the B-1 note is left out even though Section B is chosen.
        Assert.DoesNotContain("Notes=Inpatient note", lines)
        Assert.Contains("<td><p>Kept from last year</p></td>", basPBPDataReport.Data_Report_to_HTML(rows))

        ' The second run has Section B only with notes on: the note now appears and the Section A
        ' description is gone.
        rows = basPBPDataReport.GeneratePBPDataReports(ReportArgs(True, "Section B"), Worker, New DoWorkEventArgs(Nothing))
        lines = rows.Cast(Of clsDataRpt).Select(Function(r) r.ReptTitle & "=" & r.ReptData).ToList()
        Assert.Contains("Notes=Inpatient note", lines)
        Assert.DoesNotContain("Description=Kept from last year", lines)
        Assert.Empty(Dialogs)
    End Sub

    ''' <summary>Section D's package buttons (edit type 5) are passed over; the plan's Rx answers follow them, with their titles.</summary>
    <Fact>
    Public Sub DataReportPassesOverSectionDButtonsAndHoldsRx()
        NewPlan()
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, "UPDATE PBPMRX SET MRX_BENEFIT_TYPE='1' WHERE QID='H1234001000'")
        Dim rows As Collection = basPBPDataReport.GeneratePBPDataReports(ReportArgs(False, "Section D", "Section Rx"), Worker, New DoWorkEventArgs(Nothing))
        Dim lines = rows.Cast(Of clsDataRpt).Select(Function(r) r.ReptTitle & "=" & r.ReptData).ToList()
        ' The stored benefit type '1' is reported under its display text.
        Assert.Contains("Benefit type=Defined Standard", lines)
        Assert.Empty(Dialogs)
    End Sub

    <Fact>
    Public Sub HistoryReportHoldsThePlansHistoryForTheChosenEvents()
        NewPlan()
        Dim args As clsDataReportArgs = ReportArgs(True, "Section A")
        ' The generator's result goes straight into the HTML builder, which prints the event in
        ' upper case before the text, user and time.
        Dim html As String = basPBPHistoryReport.History_Report_to_HTML(basPBPHistoryReport.GeneratePBPHistoryReports(args, Worker, New DoWorkEventArgs(Nothing)))
        Assert.Contains("SECTION A</p></td><td><p>Data entry by ANNE on 1/2/2022 10:00:00 AM", html)
        Assert.Contains("EXPORT</p></td><td><p>Plans exported by BOB", html)

        ' OptionsSelected is a VB Collection keyed by event, and its items cannot be reassigned in
        ' place. The key is therefore removed and added again with False.
        args.OptionsSelected.Remove("EXPORT")
        args.OptionsSelected.Add(False, "EXPORT")
        html = basPBPHistoryReport.History_Report_to_HTML(basPBPHistoryReport.GeneratePBPHistoryReports(args, Worker, New DoWorkEventArgs(Nothing)))
        Assert.Contains("Data entry by ANNE", html)
        Assert.DoesNotContain("Plans exported", html)
        Assert.Empty(Dialogs)
    End Sub

    <Fact>
    Public Sub XmlReportIsWrittenToTheReportFolderAndValidatesAgainstItsDtd()
        Dim folder As String = NewPlan()
        ' The returned path is ReportPath followed directly by the file name, so the trailing
        ' backslash is needed for the equality check at the end.
        Global.PBP2022.My.Settings.ReportPath = folder & "\"
        ' The DTD is copied next to the XML so the validating reader below can resolve it from
        ' there.
        File.Copy(Path.Combine(TestData.SourceFolder(), "PBPXMLDataReport.dtd"), Path.Combine(folder, "PBPXMLDataReport.dtd"))
        ' The returned Collection is 1-based; its second item is the full path of the written
        ' file.
        Dim message As Collection = basXMLDataReport.GenerateXMLDataReport(New clsXMLReportArgs With {.SelectedQID = QID}, Worker, New DoWorkEventArgs(Nothing))
        Dim xmlFile As String = Path.Combine(folder, "PBPXMLData_" & QID & ".xml")
        Assert.Equal(folder & "\PBPXMLData_" & QID & ".xml", message(2))

        ' DTD processing is on and a resolver is given so the DTD loads from disk. The handler
        ' throws on the first validation error, which fails the test.
        Dim settings As New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Parse, .ValidationType = ValidationType.DTD, .XmlResolver = New XmlUrlResolver}
        AddHandler settings.ValidationEventHandler, Sub(s, e) Throw e.Exception
        Dim doc As New XmlDocument
        Using reader As XmlReader = XmlReader.Create(xmlFile, settings)
            doc.Load(reader)
        End Using
        ' Report rows are found by their FieldName child. The raw value and the display value are
        ' separate children of the row.
        Dim row As XmlNode = doc.SelectSingleNode("//PBPReptRow[FieldName='PBP_A_CONTINUE_COSTSHARE_DESC']")
        Assert.Equal("Kept from last year", row("ReptRawData").InnerText)
        Assert.Equal("No", doc.SelectSingleNode("//PBPReptRow[FieldName='PBP_B1A_AUTH_YN']/ReptDisplayData").InnerText)
        Assert.Empty(Dialogs)
    End Sub

    ''' <summary>The XML report's plan system information holds the plan's software version.</summary>
    <Fact>
    Public Sub XmlReportHoldsThePlansSoftwareVersion()
        Dim folder As String = NewPlan()
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, "UPDATE PBP SET PBPVER='2022.T1' WHERE QID='" & QID & "'")
        Global.PBP2022.My.Settings.ReportPath = folder & "\"
        basXMLDataReport.GenerateXMLDataReport(New clsXMLReportArgs With {.SelectedQID = QID}, Worker, New DoWorkEventArgs(Nothing))
        ' With no resolver, the DTD reference is not followed, so no DTD needs to be copied for
        ' this test.
        Dim doc As New XmlDocument With {.XmlResolver = Nothing}
        doc.Load(Path.Combine(folder, "PBPXMLData_" & QID & ".xml"))
        Dim row As XmlNode = doc.SelectSingleNode("//PBPReptRow[FieldName='pbpver']")
        Assert.NotNull(row)
        ' The field name is matched in lower case, and the value is trimmed before comparing.
        Assert.Equal("2022.T1", row("ReptRawData").InnerText.Trim())
        Assert.Empty(Dialogs)
    End Sub

    ''' <summary>
    ''' A package's step-up categories are stored as codes ("16a;"): its step-up answers are
    ''' reported, and so is the next package. The shipped dictionary puts neither PBP_D_NOTES2,
    ''' which brings in the packages, nor a step-up screen set in the report, so both are added.
    ''' </summary>
    <Fact>
    Public Sub XmlReportHoldsAPackagesStepUpsAndTheNextPackage()
        Dim folder As String = NewPlan()
        ' "order" is quoted because it is an SQL keyword.
        Transaction.TransactionExecute(basPBPShare.PBPDictConn, "INSERT INTO screensets(screensetname,listtitle,""order"") VALUES('STEP16A','Step-Up: Preventive Dental',90)")
        Transaction.TransactionExecute(basPBPShare.PBPDictConn, "INSERT INTO views(screenname,fieldname,""order"") VALUES('d1','PBP_D_NOTES2',9)")
        ' Only the first package lists the step-up code and has a step-up row. The second package
        ' has a premium and nothing else.
        For Each sql As String In {
            "INSERT INTO PBPD_OPT(QID,PBP_D_OPT_IDENTIFIER,PBP_D_OPT_OTHER_BENEFITS,PBP_D_AMT_OPT_PREMIUM) VALUES('H1234001000','001','16a;','10')",
            "INSERT INTO PBPD_OPT(QID,PBP_D_OPT_IDENTIFIER,PBP_D_AMT_OPT_PREMIUM) VALUES('H1234001000','002','20')",
            "INSERT INTO STEP16A(QID,PBP_D_OPT_IDENTIFIER,SQUISHID,PBP_B16A_BENDESC_YN) VALUES('H1234001000','001','H1234001000001','1')"}
            Transaction.TransactionExecute(basPBPShare.PBPDataConn, sql)
        Next
        Global.PBP2022.My.Settings.ReportPath = folder & "\"
        basXMLDataReport.GenerateXMLDataReport(New clsXMLReportArgs With {.SelectedQID = QID}, Worker, New DoWorkEventArgs(Nothing))
        Dim doc As New XmlDocument With {.XmlResolver = Nothing}
        doc.Load(Path.Combine(folder, "PBPXMLData_" & QID & ".xml"))
        Assert.NotNull(doc.SelectSingleNode("//PBPReptRow[FieldName='PBP_B16A_BENDESC_YN']"))
        ' Two premium rows, one per package, show that the second package is still reported after
        ' the first package's step-ups.
        Assert.Equal(2, doc.SelectNodes("//PBPReptRow[FieldName='PBP_D_AMT_OPT_PREMIUM']").Count)
        Assert.Empty(Dialogs)
    End Sub

    <Fact>
    Public Sub ExcelExportsHoldTheReports()
        Dim folder As String = NewPlan()
        Dim args As clsDataReportArgs = ReportArgs(True, "Section A", "Section B")
        ' Each export takes only a file path, so it writes what the preceding Generate call
        ' produced. Each Generate must therefore run before its export.
        basPBPDataReport.GeneratePBPDataReports(args, Worker, New DoWorkEventArgs(Nothing))
        basPBPDataReport.Export_Data_to_Excel(Path.Combine(folder, "data.xlsx"))
        basPBPHistoryReport.GeneratePBPHistoryReports(args, Worker, New DoWorkEventArgs(Nothing))
        basPBPHistoryReport.Export_History_to_Excel(Path.Combine(folder, "history.xlsx"))

        Dim data As List(Of String) = SheetRows(Path.Combine(folder, "data.xlsx"))
        Assert.Contains("Description=Kept from last year", data)
        Assert.Contains("Notes=Inpatient note", data)
        ' Only the start of the history row is checked, since the text goes on after the user.
        Assert.Contains(SheetRows(Path.Combine(folder, "history.xlsx")), Function(r) r.StartsWith("EXPORT=Plans exported by BOB"))
        Assert.Empty(Dialogs)
    End Sub

    ''' <summary>An answer written on two lines goes to Excel one line a row, each line whole.</summary>
    <Fact>
    Public Sub ExcelDataExportKeepsEveryLineOfAnAnswerWhole()
        Dim folder As String = NewPlan()
        ' The CR LF is embedded in the SQL literal, so the stored answer spans two lines.
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, "UPDATE PBP SET PBP_A_CONTINUE_COSTSHARE_DESC='Kept from" & vbCrLf & "last year' WHERE QID='H1234001000'")
        basPBPDataReport.GeneratePBPDataReports(ReportArgs(False, "Section A"), Worker, New DoWorkEventArgs(Nothing))
        basPBPDataReport.Export_Data_to_Excel(Path.Combine(folder, "data.xlsx"))

        Dim data As List(Of String) = SheetRows(Path.Combine(folder, "data.xlsx"))
        ' The first line ends with ";" and keeps the title. The second line gets a row of its own
        ' with an empty title.
        Assert.Contains("Description=Kept from;", data)
        Assert.Contains("=last year", data)
        Assert.Empty(Dialogs)
    End Sub

    <Fact>
    Public Sub PatchReportOpensInTheViewerAndExportsToExcel()
        Dim folder As String = NewPlan()
        Transaction.TransactionExecute(basPBPShare.PBPDataConn, "INSERT INTO patch_history(pbpversion,pbptarget,pbpaction,useraction,APPLYSTAMP) VALUES('2022.T1','PBPB1','Added a column','None','1/5/2022')")
        ' RunPatchReport leaves a viewer open. It is found through OpenForms, and Single fails if
        ' none or more than one is open; Using closes it afterwards.
        basPBPPatch.RunPatchReport()
        Using viewer As frmPBPReportViewer = Application.OpenForms.OfType(Of frmPBPReportViewer).Single()
            Assert.Contains("<td>1/5/2022</td><td>PBPB1</td><td>Added a column</td>", viewer.HTMLViewer.DocumentText)
        End Using
        basPBPPatch.Export_Patch_to_Excel(Path.Combine(folder, "patch.xlsx"))
        ' In the patch sheet, the first column holds the apply stamp and the second the target
        ' table.
        Assert.Contains("1/5/2022=PBPB1", SheetRows(Path.Combine(folder, "patch.xlsx")))
        Assert.Empty(Dialogs)
    End Sub

    ''' <summary>Each row of the first sheet as "A=B", read back with EPPlus.</summary>
    Private Shared Function SheetRows(file As String) As List(Of String)
        Using book As New ExcelPackage(New FileInfo(file))
            Dim sheet As ExcelWorksheet = book.Workbook.Worksheets(1)
            ' Dimension.End.Row is the last used row, so every row from 1 is read. Cell Text is
            ' the displayed text, not the raw value.
            Return Enumerable.Range(1, sheet.Dimension.End.Row).Select(Function(r) sheet.Cells(r, 1).Text & "=" & sheet.Cells(r, 2).Text).ToList()
        End Using
    End Function

End Class
