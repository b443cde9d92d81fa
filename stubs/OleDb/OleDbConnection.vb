' Stands in for System.Data.OleDb.OleDbConnection (with OleDbMetaDataCollectionNames and
' OleDbSchemaGuid) of the Jet provider, which Mono lacks. The program's Access files are SQLite
' files of the same names: the connection string's Data Source names one (found without regard to
' case), and the connection hands on to Mono.Data.Sqlite. Only the members the program calls.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Private ReadOnly _connectionString As String
        Friend ReadOnly Inner As SqliteConnection

        Shared Sub New()
            JetSql.Register()
        End Sub

        Public Sub New(connectionString As String)
            _connectionString = connectionString
            Dim source As String = ""
            For Each part As String In connectionString.Split(";"c)
                Dim pair() As String = part.Split(New Char() {"="c}, 2)
                If pair.Length = 2 AndAlso pair(0).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then source = pair(1).Trim()
            Next
            Inner = New SqliteConnection("Data Source=" & JetSql.FindFile(source) & ";FailIfMissing=True")
        End Sub

        ''' <summary>The connection string exactly as given.</summary>
        Public ReadOnly Property ConnectionString As String
            Get
                Return _connectionString
            End Get
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        ''' <summary>
        ''' Opens the file; other connections to it may be open at once, and a statement waits up to
        ''' 30 seconds for another connection's write to end.
        ''' </summary>
        Public Sub Open()
            Inner.Open()
            JetSql.Exec(Inner, "PRAGMA busy_timeout = 30000")
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub

        ''' <summary>
        ''' Tables: TABLE_NAME and TABLE_TYPE of the user tables. Columns: TABLE_NAME and COLUMN_NAME,
        ''' restricted to the table (restriction 2) and column (restriction 3) given, matched without
        ''' regard to case.
        ''' </summary>
        Public Function GetSchema(collectionName As String, restrictionValues() As String) As DataTable
            Dim columns As Boolean = collectionName = OleDbMetaDataCollectionNames.Columns
            Dim result As New DataTable(collectionName)
            result.Columns.Add("TABLE_NAME")
            result.Columns.Add(If(columns, "COLUMN_NAME", "TABLE_TYPE"))
            For Each table As DataRow In Query("SELECT name FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite%' ORDER BY name COLLATE NOCASE").Rows
                Dim name As String = CStr(table(0))
                If Not Matches(name, restrictionValues, 2) Then Continue For
                If Not columns Then
                    result.Rows.Add(name, "TABLE")
                    Continue For
                End If
                For Each column As DataRow In Query("SELECT name FROM pragma_table_info(@p0)", name).Rows
                    If Matches(CStr(column("name")), restrictionValues, 3) Then result.Rows.Add(name, column("name"))
                Next
            Next
            Return result
        End Function

        ''' <summary>
        ''' Indexes: TABLE_NAME and INDEX_NAME of every index. A table's own key is PrimaryKey, as
        ''' Access names it; an index made through CREATE INDEX keeps the name given there.
        ''' </summary>
        Public Function GetOleDbSchemaTable(schema As Guid, restrictions() As Object) As DataTable
            Dim result As New DataTable("Indexes")
            result.Columns.Add("TABLE_NAME")
            result.Columns.Add("INDEX_NAME")
            For Each index As DataRow In Query("SELECT tbl_name, name FROM sqlite_master WHERE type='index' ORDER BY tbl_name, name").Rows
                Dim name As String = CStr(index(1))
                result.Rows.Add(index(0), If(name.StartsWith("sqlite_autoindex_"), "PrimaryKey", name.Substring(name.IndexOf("$"c) + 1)))
            Next
            Return result
        End Function

        Private Function Query(sql As String, ParamArray values() As Object) As DataTable
            Dim result As New DataTable
            Using command As New SqliteCommand(sql, Inner), adapter As New SqliteDataAdapter(command)
                For n As Integer = 0 To values.Length - 1
                    command.Parameters.Add(New SqliteParameter("@p" & n, values(n)))
                Next
                adapter.Fill(result)
            End Using
            Return result
        End Function

        Private Shared Function Matches(value As String, restrictions() As String, i As Integer) As Boolean
            Return restrictions Is Nothing OrElse restrictions.Length <= i OrElse restrictions(i) Is Nothing OrElse value.Equals(restrictions(i), StringComparison.OrdinalIgnoreCase)
        End Function

    End Class

    Public NotInheritable Class OleDbMetaDataCollectionNames
        Public Const Tables As String = "Tables"
        Public Const Columns As String = "Columns"
    End Class

    Public NotInheritable Class OleDbSchemaGuid
        ' Only GetOleDbSchemaTable reads it, and it knows only this one schema.
        Public Shared ReadOnly Indexes As Guid = Guid.NewGuid()
    End Class

End Namespace
