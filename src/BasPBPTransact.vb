''' <summary>
''' Reads table and index metadata from an OLE DB data source, opening a connection only for the
''' duration of each schema query. Table schemas are cached in publicData under TABLESCHEMA keyed by
''' connection string; index schemas are fetched fresh each call. Errors either close the connection
''' and show a message, or are skipped silently depending on basMain.ShowErrors.
''' </summary>
Module basPBPTransact

    Public Function GetTableSchemaDataSet(ByVal locConn As String) As DataTable
        Dim dt As New DataTable()
        Dim schemaFailed As Boolean = False

        On Error GoTo Err
        ' A cached entry for this exact connection string short-circuits the database query.
        If publicData.Contains(CacheLookup.TABLESCHEMA, New String() {locConn}) Then
            Return CType(publicData(CacheLookup.TABLESCHEMA)(locConn), DataTable)
        End If

        Dim listDataType(3) As String
        listDataType(0) = Nothing
        listDataType(1) = Nothing
        listDataType(2) = Nothing
        ' The fourth restriction filters by table type, so only entries typed TABLE are returned.
        listDataType(3) = "TABLE"

        Dim objConn As New OleDb.OleDbConnection(locConn)

        objConn.Open()
        dt = objConn.GetSchema(OleDb.OleDbMetaDataCollectionNames.Tables, listDataType)
        objConn.Close()
        ' A silent failure sets schemaFailed, keeping this result out of the cache so a later call
        ' queries again.
        If Not schemaFailed Then PublicDeclares.publicData.Add(dt, CacheLookup.TABLESCHEMA, New String() {locConn})
        Return dt
Err:

        If basMain.ShowErrors Then
            If objConn IsNot Nothing Then objConn.Close()
            Share.MsgBox(Err.Description)
        Else
            schemaFailed = True
            ' Execution continues at the statement after the one that failed.
            Resume Next
        End If
    End Function

    Public Sub GetIndexSchemaDataSet(ByRef locDataTable As DataTable, ByVal locConn As String)
        Dim listDataType(3) As String

        On Error GoTo Err
        listDataType(0) = Nothing
        listDataType(1) = Nothing
        listDataType(2) = Nothing
        ' With every restriction Nothing, indexes of all tables are returned.
        listDataType(3) = Nothing

        Dim objConn As New OleDb.OleDbConnection(locConn)

        objConn.Open()

        locDataTable = objConn.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Indexes, listDataType)
        objConn.Close()
        Exit Sub
Err:

        If basMain.ShowErrors Then
            If objConn IsNot Nothing Then objConn.Close()
            Share.MsgBox(Err.Description)
        Else
            ' If the schema call fails silently, locDataTable keeps whatever the caller passed in.
            Resume Next
        End If
    End Sub
End Module
