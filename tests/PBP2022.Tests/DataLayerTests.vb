Imports PBP2022

''' <summary>
''' The Jet SQL the program sends, run through Transaction.vb on databases built from src/Data.
''' A failing statement shows a message box, which Answered closes so that the test fails.
''' </summary>
Public Class DataLayerTests

    <Fact>
    Public Sub ExpressionsKeepJetMeaning()
        ' Setup leaves PBP_A_PLAN_NAME Null. Traced: val('4') - 1 is 3, '000' & 3 is '0003' and
        ' right 3 gives '003'; the Null name adds nothing; left, mid and len add 'H1234', '001'
        ' and '11'; the iif adds 'y'.
        Setup()
        ' & binds looser than -, Null joins as ''; val gives whole numbers; Left/Right/Mid/Len; Yes/No.
        Assert.Equal("003H123400111y", Scalar("SELECT right('000' & val('4') - 1, 3) & PBP_A_PLAN_NAME & left(QID,5) & mid(QID,6,3) & len(QID) & iif(-1 = True AND 0 = No AND Yes <> False, 'y', 'n') FROM PBP WHERE QID='H1234001000'"))
    End Sub

    <Fact>
    Public Sub SelectsSortDistinctRowsAndSeeInnerAliases()
        Setup()
        ' Setup inserts H9999 first, yet the expected list is ascending. The second query's ORDER
        ' BY names the alias a from inside the derived table.
        Assert.Equal("H1234,H9999", Query("SELECT DISTINCT PBP_A_CONTRACT_NUMBER FROM PBP", basPBPShare.PBPDataConn))
        Assert.Equal("H9999001000", Query("SELECT a.QID FROM (SELECT a.QID FROM PBP a WHERE a.QID LIKE 'H9%') ORDER BY a.QID", basPBPShare.PBPDataConn))
    End Sub

    <Fact>
    Public Sub UpdatesAndDeletesWithAliases()
        Setup()
        ' The join on PBP limits the two-table update to H9999's row. H1234's row, given 'alias'
        ' next, is then deleted from PBP and removed from PBPB1 as an orphan, leaving one row.
        Execute("update PBPB1 a, PBP b set PBP_B1A_NOTES='two tables' where a.qid=b.qid and b.PBP_A_CONTRACT_NUMBER='H9999'")
        Execute("update PBPB1 a set PBP_B1A_NOTES='alias' where a.qid='H1234001000'")
        Execute("delete from PBP a where a.qid='H1234001000'")
        Execute("delete from PBPB1 a where not exists (select qid from PBP b where b.qid=a.qid)")
        Assert.Equal("two tables", Scalar("SELECT PBP_B1A_NOTES FROM PBPB1"))
        Assert.Equal("1", Scalar("SELECT count(*) FROM PBPB1"))
    End Sub

    <Fact>
    Public Sub MakeTablesAndPrimaryIndexes()
        Setup()
        ' SELECT INTO creates TEMP_DATA from H9999's one PBPB1 row and TEMP_QIDS from both QIDs,
        ' hence '1 2'. The new index must then appear by name in the index schema.
        Execute("SELECT PBPB1.* INTO TEMP_DATA FROM PBPB1 WHERE QID = 'H9999001000'")
        Execute("SELECT QID INTO TEMP_QIDS FROM PBP")
        Execute("CREATE INDEX PrimaryKey ON [TEMP_DATA] (QID) WITH PRIMARY")
        Assert.Equal("1 2", Scalar("SELECT count(*) & ' ' & (SELECT count(*) FROM TEMP_QIDS) FROM TEMP_DATA"))
        Dim indexes As DataTable = Nothing
        basPBPTransact.GetIndexSchemaDataSet(indexes, basPBPShare.PBPDataConn)
        Assert.Contains(indexes.Rows.Cast(Of DataRow), Function(r) r("TABLE_NAME").ToString() = "TEMP_DATA" AndAlso r("INDEX_NAME").ToString() = "PrimaryKey")
    End Sub

    <Fact>
    Public Sub PlanUpdateTextFilesLoadThroughTheTextIsam()
        Dim folder As String = Setup()
        ' The header names the columns. In the data row the quoted squish ID loses its quotes, and
        ' the empty third field makes PBP_A_STATEWIDE_FLAG Null, which the WHERE below needs for a
        ' count of 1.
        File.WriteAllText(folder & "/plan_areas.txt", "PBP_A_SQUISH_ID" & vbTab & "PBP_A_CONTRACT_NUMBER" & vbTab & "PBP_A_STATEWIDE_FLAG" & vbCrLf & """H1234001000""" & vbTab & "H1234" & vbTab & vbCrLf)
        Execute("INSERT INTO PLAN_areas (PBP_A_SQUISH_ID, PBP_A_CONTRACT_NUMBER, PBP_A_STATEWIDE_FLAG) select * from [Text;Database=" & folder & "\;HDR=YES;FMT=TabDelimited].[plan_areas.txt]", basPBPShare.PBPPlansConn)
        Assert.Equal("H1234001000 H1234 1", Query("SELECT PBP_A_SQUISH_ID & ' ' & PBP_A_CONTRACT_NUMBER & ' ' & count(*) FROM plan_areas WHERE PBP_A_STATEWIDE_FLAG Is Null", basPBPShare.PBPPlansConn))
    End Sub

    <Fact>
    Public Sub VbidFileSectionBNamesAndPlanOptionsPassTheStartup()
        Setup()
        Dim names As DataSet = Nothing
        ' Any message box shown inside Answered fails the test. The section B screen sets must be
        ' WKSHTB1 through WKSHTB20, in that order.
        Assert.Empty(ImportExportTests.Answered(Sub() Assert.True(basMain.CheckPBPDatabase("VBID_PBP2022.MDB", True, False, basPBPShare.VBIDDataConn))))
        Assert.Empty(ImportExportTests.Answered(Sub() names = basPBPShare.GetSectionBCatNames()))
        Assert.Equal(Enumerable.Range(1, 20).Select(Function(i) "WKSHTB" & i), names.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("screensetname").ToString()))
        Dim options As New clsPublicRecordsets
        Assert.Empty(ImportExportTests.Answered(Sub() Transaction.OpenAdapter(basPBPShare.PBPDictConn, "SELECT * from plan_submission_lookup", options.zobjConn, options.zobjAdapter, options.zSQLCommand, options.zDataTable)))
        ' DataTable.Rows.Find needs a primary key, so one is set first.
        options.zDataTable.PrimaryKey = {options.zDataTable.Columns("HPMS_PLAN_TYPE")}
        Assert.NotNull(options.zDataTable.Rows.Find("48"))
    End Sub

    ''' <summary>Two plans, H9999001000 and H1234001000, in PBP and PBPB1.</summary>
    Private Shared Function Setup() As String
        Dim folder As String = TestData.NewDataFolder()
        ' With errors shown, a failing statement raises a message box. Answered records it, so the
        ' Assert.Empty in Execute, Scalar and Query fails.
        basMain.ShowErrors = True
        For Each qid As String In {"H9999001000", "H1234001000"}
            ' The contract number is the QID's first five characters.
            Execute("INSERT INTO PBP (QID, PBP_A_CONTRACT_NUMBER) VALUES ('" & qid & "','" & Left(qid, 5) & "')")
            Execute("INSERT INTO PBPB1 (QID) VALUES ('" & qid & "')")
        Next
        Return folder
    End Function

    Private Shared Sub Execute(sql As String, Optional conn As String = Nothing)
        Assert.Empty(ImportExportTests.Answered(Sub() Transaction.TransactionExecute(If(conn, basPBPShare.PBPDataConn), sql)))
    End Sub

    Private Shared Function Scalar(sql As String) As String
        Dim value As String = Nothing
        Assert.Empty(ImportExportTests.Answered(Sub() value = Transaction.GetScalar(sql, basPBPShare.PBPDataConn)))
        Return value
    End Function

    Private Shared Function Query(sql As String, conn As String) As String
        Dim ds As DataSet = Nothing
        Assert.Empty(ImportExportTests.Answered(Sub() ds = Transaction.OpenRecordset(sql, conn)))
        ' Joins column 0 of the returned DataSet's 'BASE' table; no rows give "".
        Return String.Join(",", ds.Tables("BASE").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()))
    End Function

    <Fact>
    Public Sub ClearingRxWhoseQueryFailsWithErrorsHiddenReportsFalse()
        Setup()
        ' Once PBPMRX is dropped, the routine's query fails. With errors hidden it must return
        ' False, and this PBPMRX_T row must survive.
        Execute("INSERT INTO PBPMRX_T (QID, MRX_TIER_ID) VALUES ('H1234001000', '1')")
        Execute("DROP TABLE PBPMRX")
        basMain.ShowErrors = False
        Dim cleared As Object = Nothing
        ' Clear_WKMRX_Fields is non-public and Shared, so it is invoked by reflection with the
        ' QID.
        ImportExportTests.Answered(Sub() cleared = GetType(basPBPDataIntegrity).GetMethod("Clear_WKMRX_Fields", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Static).Invoke(Nothing, {"H1234001000"}))
        Assert.False(CBool(cleared))
        Assert.Equal("1", Scalar("SELECT count(*) FROM PBPMRX_T"))
    End Sub

End Class
