Imports System.ComponentModel
Imports PBP2022

''' <summary>
''' Copy Plan (basPlanCopy.ExecutePlanCopy), the copy from the previous year (the routines of
''' basCopyPriorYear.CopyPriorYear beneath its two confirmations) and the section clears of a
''' plan-type change.
''' </summary>
Public Class CopyPlanTests
    ''' <summary>
    ''' Connection string for the prior-year file made in the constructor; only the PriorYearCopy
    ''' test uses it.
    ''' </summary>
    Private ReadOnly PriorConn As String

    ''' <summary>A data folder whose PBP2021.MDB and VBID_PBP2021.MDB are made from the same scripts.</summary>
    Public Sub New()
        ' Each test gets its own data folder, because xUnit constructs the class anew for every
        ' test method.
        Dim folder As String = TestData.NewDataFolder()
        ' The copies are made before any test adds rows, so the prior-year files start with the
        ' same tables and contents as this year's.
        File.Copy(Path.Combine(folder, "PBP2022.MDB"), Path.Combine(folder, "PBP2021.MDB"))
        File.Copy(Path.Combine(folder, "VBID_PBP2022.MDB"), Path.Combine(folder, "VBID_PBP2021.MDB"))
        ' The stub OleDbConnection reads only the Data Source part of this string, so the provider
        ' and user ID here have no effect on which file opens.
        PriorConn = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & folder & "\PBP2021.MDB"
        ' Shared module state is set here rather than once, so each test starts from the same
        ' values whatever an earlier test left.
        basMain.ShowErrors = False
        ' The user set here is the one CopyPlan names as TargetUser and the one the first test
        ' expects to find in ABSTRAID.
        basPBPShare.CurrentUser = "tester"
        LoadMasterPCFile()
        ' The plan options are read from plan_submission_lookup in the dictionary file, not the
        ' data file.
        basMain.PlanOptions = New clsPublicRecordsets With {.zDataTable = Transaction.OpenRecordset("SELECT * FROM plan_submission_lookup", basPBPShare.PBPDictConn).Tables("BASE")}
        ' Making HPMS_PLAN_TYPE the primary key lets DataTable.Rows.Find look up a row by plan
        ' type; without it, Find throws.
        basMain.PlanOptions.zDataTable.PrimaryKey = {basMain.PlanOptions.zDataTable.Columns("HPMS_PLAN_TYPE")}
    End Sub

    ''' <summary>A VBID plan of contract H1234, network flag 1, with a row in each of its single-row tables.</summary>
    Private Shared Sub AddPlan(conn As String, qid As String, planType As String, benCov As String, status As String)
        ' Mid is 1-based, so for QID H1234001000 it takes characters 6 to 8, "001", as the plan
        ' identifier; the segment is always 000. The status argument goes to STATUS_A, B1, B4 and
        ' RX, while STATUS_D is always 1.
        Exec(conn, "INSERT INTO PBP(QID,PBP_A_SQUISH_ID,PBP_A_CONTRACT_NUMBER,PBP_A_PLAN_IDENTIFIER,PBP_A_SEGMENT_ID,PBP_A_PLAN_TYPE,PBP_A_NETWORK_FLAG,PBP_A_EGHP_YN,PBP_A_BEN_COV,PBP_A_FFS_BID_B_YN,PBP_A_VBID_INDICATOR,STATUS_A,STATUS_B1,STATUS_B4,STATUS_D,STATUS_RX) VALUES('" &
             qid & "','" & qid & "','H1234','" & Mid(qid, 6, 3) & "','000','" & planType & "','1','2','" & benCov & "','2','1','" & status & "','" & status & "','" & status & "','1','" & status & "')")
        ' Like "PBPB*" matches every table whose name starts with PBPB. Each matching table, and
        ' the four named ones, gets a row holding only the QID.
        For Each r As DataRow In basPBPTransact.GetTableSchemaDataSet(conn).Rows
            Dim t As String = r("TABLE_NAME")
            If t Like "PBPB*" Or t = "PBPC" Or t = "PBPD" Or t = "PBPD_1" Or t = "PBPMRX" Then Exec(conn, "INSERT INTO " & t & "(QID) VALUES('" & qid & "')")
        Next
        ' This runs after the loop, because it changes the PBPMRX row the loop inserted. Plan()
        ' joins PBP with PBPMRX, so a plan without that row would make its Rows(0) throw.
        Exec(conn, "UPDATE PBPMRX SET MRX_DRUG_BEN_YN='1',MRX_BENEFIT_TYPE='1' WHERE QID='" & qid & "'")
    End Sub

    Private Shared Sub Exec(conn As String, sql As String)
        Transaction.TransactionExecute(conn, sql)
    End Sub

    ''' <summary>The rows the query gives, each row's columns joined by "|", the rows by ";".</summary>
    Private Shared Function Value(conn As String, sql As String) As String
        ' For example, two rows (1, "a") and (2, "b") give "1|a;2|b". A null column joins as
        ' empty, so "1||2" means the middle value is null. No rows give "".
        Return String.Join(";", Transaction.OpenRecordset(sql, conn).Tables("BASE").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Function

    Private Shared Function Plan(qid As String) As clsPlan
        ' Always reads PBPDataConn, so plans added only to PriorConn cannot be loaded here.
        Return New clsPlan(Transaction.OpenRecordset("SELECT A.*, b.mrx_drug_ben_yn, b.MRX_BENEFIT_TYPE FROM PBP A, PBPMRX B WHERE a.qid = b.qid AND a.qid='" & qid & "'", basPBPShare.PBPDataConn).Tables("BASE").Rows(0))
    End Function

    ''' <summary>What frmPlanCopy hands its worker: the chosen sections, the source and one target, copied to user "tester".</summary>
    Private Shared Sub CopyPlan(fromQID As String, toQID As String, bCats As String, ParamArray sections() As String)
        ' The source plan is read before FROMPlanOptions is filled, because LoadPlanOptions takes
        ' that plan as its input.
        Dim args As New clsPlanCopyArgs With {.SectsSelected = New Collection, .SectsAvailable = New Collection, .BCatsSelected = bCats, .TOPlanSet = New Collection, .TargetUser = "tester", .FROMPlanInfo = Plan(fromQID)}
        For Each s As String In {"SECT_A", "SECT_B", "SECT_C_OON", "SECT_C_POS", "SECT_C_VT_US", "SECT_D", "SECT_RX", "SECT_RX_VBID"}
            ' Both collections are keyed by section name and hold True only for the sections
            ' passed in. Every other section is present and False.
            args.SectsSelected.Add(sections.Contains(s), s)
            args.SectsAvailable.Add(sections.Contains(s), s)
        Next
        args.FROMPlanOptions = basPBPDataIntegrity.LoadPlanOptions(args.FROMPlanInfo)
        args.TOPlanSet.Add(Plan(toQID), toQID)
        ' The worker is never started; the copy runs on the test thread. WorkerReportsProgress
        ' must be True, or any ReportProgress call throws InvalidOperationException.
        basPlanCopy.ExecutePlanCopy(args, New BackgroundWorker With {.WorkerReportsProgress = True}, New DoWorkEventArgs(args))
    End Sub

    <Fact>
    Public Sub CopyPlanCopiesTheChosenSectionsWithStatusesUserAndHistory()
        Dim conn As String = basPBPShare.PBPDataConn
        AddPlan(conn, "H1234001000", "01", "1", "3")
        AddPlan(conn, "H1234002000", "01", "1", "1")
        Exec(conn, "UPDATE PBPB1 SET PBP_B1A_AUTH_YN='1',PBP_B1A_NOTES='Stays need authorization' WHERE QID='H1234001000'")
        Exec(conn, "UPDATE PBPB4 SET PBP_B4A_COPAY_YN='1' WHERE QID='H1234001000'")
        Exec(conn, "INSERT INTO PBPMRX_T(QID,MRX_TIER_BENEFIT_TYPE,MRX_TIER_TYPE_ID,MRX_TIER_ID,MRX_TIER_COPAY_AMT_MSTD_MMPMAX) VALUES('H1234001000','1','1','1','10'),('H1234001000','1','1','2','20')")
        Exec(basPBPShare.VBIDDataConn, "INSERT INTO PBPMRX_VBID(QID,MRX_TIER_GROUP_ID,MRX_GROUP_TIERS_GAP) VALUES('H1234001000','1','1;2;')")

        ' The source has status 3 and the target status 1, and only B category 01 is chosen. The
        ' B4 copay answer set on the source is therefore expected to stay empty on the target.
        CopyPlan("H1234001000", "H1234002000", "01;", "SECT_B", "SECT_RX", "SECT_RX_VBID")

        Assert.Equal("1|Stays need authorization", Value(conn, "SELECT PBP_B1A_AUTH_YN, PBP_B1A_NOTES FROM PBPB1 WHERE QID='H1234002000'"))
        Assert.Equal("", Value(conn, "SELECT PBP_B4A_COPAY_YN FROM PBPB4 WHERE QID='H1234002000'"))
        Assert.Equal("10;20", Value(conn, "SELECT MRX_TIER_COPAY_AMT_MSTD_MMPMAX FROM PBPMRX_T WHERE QID='H1234002000' ORDER BY MRX_TIER_ID"))
        Assert.Equal("1;2;", Value(basPBPShare.VBIDDataConn, "SELECT MRX_GROUP_TIERS_GAP FROM PBPMRX_VBID WHERE QID='H1234002000'"))
        ' B1 and Rx are expected to take a status other than the target's starting 1, while B4,
        ' which was not copied, keeps 1.
        Assert.Equal("3|1|2|tester", Value(conn, "SELECT STATUS_B1, STATUS_B4, STATUS_RX, ABSTRAID FROM PBP WHERE QID='H1234002000'"))
        ' One history row is expected for each copied part, B01 and Rx, in section order.
        Assert.Equal("B01 copied from H1234001000 ();Rx copied from H1234001000 ()", Value(conn, "SELECT event FROM history WHERE QID='H1234002000' ORDER BY section"))
    End Sub

    ''' <summary>Copy Plan's worker marks the destination plan in use while it copies into it.</summary>
    <Fact>
    Public Sub CopyPlanMarksTheDestinationPlanInUseWhileCopying()
        Dim conn As String = basPBPShare.PBPDataConn
        AddPlan(conn, "H1234001000", "01", "1", "3")
        AddPlan(conn, "H1234002000", "01", "1", "1")
        ' The arguments are built as CopyPlan does, but here the form's own DoWork handler is
        ' driven, so its in-use marking can be observed.
        Dim args As New clsPlanCopyArgs With {.SectsSelected = New Collection, .SectsAvailable = New Collection, .BCatsSelected = "01;", .TOPlanSet = New Collection, .TargetUser = "tester", .FROMPlanInfo = Plan("H1234001000")}
        For Each s As String In {"SECT_A", "SECT_B", "SECT_C_OON", "SECT_C_POS", "SECT_C_VT_US", "SECT_D", "SECT_RX", "SECT_RX_VBID"}
            args.SectsSelected.Add(s = "SECT_B", s)
            args.SectsAvailable.Add(s = "SECT_B", s)
        Next
        args.FROMPlanOptions = basPBPDataIntegrity.LoadPlanOptions(args.FROMPlanInfo)
        args.TOPlanSet.Add(Plan("H1234002000"), "H1234002000")
        Dim inUse As New List(Of String)
        Dim worker As New BackgroundWorker With {.WorkerReportsProgress = True}
        ' Appending "" turns a Nothing UserState into an empty string, so progress reports without
        ' text never match. For each report about this target, isinuse is read at that moment.
        AddHandler worker.ProgressChanged, Sub(sender, e) If e.UserState & "" = "Copying source plan data to H1234002000" Then inUse.Add(Value(conn, "SELECT isinuse FROM PBP WHERE QID='H1234002000'"))

        Using copy As New frmPlanCopy
            ' The handler is private, so reflection calls it directly with this worker and the
            ' arguments.
            GetType(frmPlanCopy).GetMethod("BackgroundWorker1_DoWork", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance).Invoke(copy, {worker, New DoWorkEventArgs(args)})
        End Using

        ' Distinct must give exactly one value, "*". This fails both when no matching report came
        ' and when any reading differed.
        Assert.Equal({"*"}, inUse.Distinct())
    End Sub

    <Fact>
    Public Sub CopyPlanIntoAPFFSPlanClearsTheSectionsAuthorizationAndReopensIt()
        Dim conn As String = basPBPShare.PBPDataConn
        AddPlan(conn, "H1234001000", "01", "1", "3")
        ' The target differs from the source only in plan type, 09 against 01.
        AddPlan(conn, "H1234003000", "09", "1", "1")
        Exec(conn, "UPDATE PBPB1 SET PBP_B1A_AUTH_YN='1',PBP_B1A_NOTES='Stays need authorization' WHERE QID='H1234001000'")

        CopyPlan("H1234001000", "H1234003000", "01;", "SECT_B")

        ' The authorization answer is expected to be cleared while the notes are still copied, and
        ' B1 to be set back to status 2.
        Assert.Equal("|Stays need authorization", Value(conn, "SELECT PBP_B1A_AUTH_YN, PBP_B1A_NOTES FROM PBPB1 WHERE QID='H1234003000'"))
        Assert.Equal("2", Value(conn, "SELECT STATUS_B1 FROM PBP WHERE QID='H1234003000'"))
    End Sub

    <Fact>
    Public Sub CopyPlanIntoAPlanOfAnotherSpecialNeedsTypeMarksACompletedSectionDIncomplete()
        Dim conn As String = basPBPShare.PBPDataConn
        AddPlan(conn, "H1234001000", "01", "1", "3")
        AddPlan(conn, "H1234002000", "01", "1", "1")
        ' The source's section D is complete and the two special-needs types differ, 1 against 2.
        Exec(conn, "UPDATE PBP SET STATUS_D='3',PBP_A_SPECIAL_NEED_PLAN_TYPE='1' WHERE QID='H1234001000'")
        Exec(conn, "UPDATE PBP SET PBP_A_SPECIAL_NEED_PLAN_TYPE='2' WHERE QID='H1234002000'")

        ' No B categories are passed, because only section D is copied.
        CopyPlan("H1234001000", "H1234002000", "", "SECT_D")

        Assert.Equal("2", Value(conn, "SELECT STATUS_D FROM PBP WHERE QID='H1234002000'"))
    End Sub

    <Fact>
    Public Sub B4UrgentVisitsGoWithTheNetworkAndBothVisitQuestionsWithACostPlan()
        Dim conn As String = basPBPShare.PBPDataConn
        AddPlan(conn, "H1234002000", "01", "1", "3")
        Exec(conn, "UPDATE PBPB4 SET PBP_B4A_MAX_VISIT='1',PBP_B4B_MAX_VISIT='1' WHERE QID='H1234002000'")

        basPBPDataIntegrity.Clear_WKB4_Urgent_Fields("H1234002000", "01", "01", "4", "1", "2")
        ' The join has no QID filter, which is sound only because this test adds a single plan.
        ' With the first set of arguments, B4A keeps 1, B4B is cleared and STATUS_B4 drops from 3
        ' to 2.
        Assert.Equal("1||2", Value(conn, "SELECT PBP_B4A_MAX_VISIT, PBP_B4B_MAX_VISIT, STATUS_B4 FROM PBPB4, PBP WHERE PBPB4.QID=PBP.QID"))

        basPBPDataIntegrity.Clear_WKB4_Urgent_Fields("H1234002000", "01", "18", "4", "2", "2")
        ' With the second set of arguments, B4A is cleared as well.
        Assert.Equal("", Value(conn, "SELECT PBP_B4A_MAX_VISIT FROM PBPB4"))
    End Sub

    ''' <summary>The standard-bid fill of section C after a plan-type change answers the POS authorization question from the plan's section C categories.</summary>
    <Fact>
    Public Sub SectionCStandardBidTakesThePlansSectionCAuthorization()
        Dim conn As String = basPBPShare.PBPDataConn
        AddPlan(conn, "H1234002000", "01", "1", "3")
        Exec(conn, "UPDATE PBP SET PBP_A_FFS_BID_C_AUTH_CATS='1;' WHERE QID='H1234002000'")
        ' The dictionary is changed before a new data cache is made, so the fill runs against a
        ' cache created after the change.
        Exec(basPBPShare.PBPDictConn, "UPDATE views SET standard_bid_flag=-1 WHERE fieldname='PBP_C_POS_AUTH_YN'")
        PublicDeclares.publicData = New clsDataCache

        basPBPDataIntegrity.StandaardBid_Populate("H1234002000", "01", "C", "1")

        Assert.Equal("1", Value(conn, "SELECT PBP_C_POS_AUTH_YN FROM PBPC WHERE QID='H1234002000'"))
    End Sub

    <Fact>
    Public Sub PriorYearCopyFillsThePlanKeepsNewFieldsAndMarksTheSectionIncomplete()
        Dim conn As String = basPBPShare.PBPDataConn
        AddPlan(PriorConn, "H1234007000", "01", "1", "4")
        AddPlan(conn, "H1234002000", "01", "1", "1")
        Exec(PriorConn, "UPDATE PBPB1 SET PBP_B1A_AUTH_YN='2',PBP_B1A_BENDESC_AMT_AD='1,000',PBP_B1A_NOTES='2021 notes' WHERE QID='H1234007000'")
        Exec(conn, "UPDATE PBPB1 SET PBP_B1A_AUTH_YN='1' WHERE QID='H1234002000'")
        Exec(PriorConn, "INSERT INTO PBPC_OON(QID,PBP_C_OON_OUTPT_GROUP_NUM_ID,PBP_C_OON_OUTPT_COPAY_YN) VALUES('H1234007000','1','1'),('H1234007000','2','2')")
        ' All VBID choices are False, so this copy involves no VBID part.
        basCopyPriorYear.vbidArr = New Dictionary(Of String, Boolean) From {{"isToVbid", False}, {"isFromVbid", False}, {"do19a", False}, {"do19b", False}, {"doRx", False}}
        Dim copyRx As Boolean, planType As String = "", networkFlag As String = ""
        ' ValidateCopy returns copyRx, planType and networkFlag through its ByRef arguments.
        Assert.True(basCopyPriorYear.ValidateCopy("H1234007000", "H1234002000", PriorConn, copyRx, planType, networkFlag))
        Assert.True(copyRx)
        ' A field the lookup marks New this year keeps its current value.
        Dim newFields As New Collection
        newFields.Add(New clsFieldsReplace With {.fieldname = "PBP_B1A_AUTH_YN"}, "PBP_B1A_AUTH_YN")

        ' A prior amount written "1,000" is cleaned to 1000, and the rest of the row is still copied.
        Using closer As System.Windows.Forms.Timer = TestData.DialogCloser(New List(Of String))
            closer.Start()
            Assert.True(basCopyPriorYear.UpdateTable(PriorConn, "H1234007000", "H1234002000", "PBPB1", {New KeyValuePair(Of String, String)("STATUS_B1", "1"), New KeyValuePair(Of String, String)("STATUS_B1", "4")}, newFields, Nothing, Nothing, "I", "", "", Nothing))
        End Using
        Assert.True(basCopyPriorYear.DropInsertTable(PriorConn, "H1234007000", "H1234002000", "PBPC_OON", {"PBP_C_OON_OUTPT_GROUP_NUM_ID", "", ""}, False, Nothing, Nothing, Nothing, Nothing, False, False))

        ' AUTH_YN keeps the target's 1 because it is listed as a new field. The amount loses its
        ' comma, the notes come from the prior year, and STATUS_B1 ends at 2.
        Assert.Equal("1|1000|2021 notes|2", Value(conn, "SELECT PBP_B1A_AUTH_YN, PBP_B1A_BENDESC_AMT_AD, PBP_B1A_NOTES, STATUS_B1 FROM PBPB1, PBP WHERE PBPB1.QID=PBP.QID AND PBP.QID='H1234002000'"))
        ' The two prior rows arrive as "1|1" and "2|2", joined by ";".
        Assert.Equal("1|1;2|2", Value(conn, "SELECT PBP_C_OON_OUTPT_GROUP_NUM_ID, PBP_C_OON_OUTPT_COPAY_YN FROM PBPC_OON WHERE QID='H1234002000' ORDER BY PBP_C_OON_OUTPT_GROUP_NUM_ID"))
    End Sub

    ''' <summary>The prior Sunday-first weekday flags come over Monday-first, Saturday kept.</summary>
    <Fact>
    Public Sub PriorYearCopyMovesSundayToTheEndOfTheWeekdayFlags()
        Dim flex As New clsFieldsReplace With {.fieldname = "MRX_D_PMM_FLEX_CHK", .edittype = 2}
        ' Sunday's flag, the first character, moves to the end: "1000001" becomes "000001"
        ' followed by "1", giving "0000011".
        Assert.Equal("0000011", basCopyPriorYear.Convert_Old_Fieldvalue("1000001", flex))
    End Sub

End Class
