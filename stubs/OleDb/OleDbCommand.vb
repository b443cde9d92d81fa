' Stands in for System.Data.OleDb.OleDbCommand and OleDbDataAdapter of the Jet provider, which
' Mono lacks. Each statement is turned into SQLite SQL by JetSql and run through Mono.Data.Sqlite on
' the command's OleDbConnection. Only the members the program calls.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbCommand
        Implements IDisposable

        Public Property CommandText As String
        Public Property Connection As OleDbConnection

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            Me.CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Return Run(Function(c) c.ExecuteNonQuery())
        End Function

        ''' <summary>First column of the first row; Nothing when there is no row.</summary>
        Public Function ExecuteScalar() As Object
            Return Run(Function(c) c.ExecuteScalar())
        End Function

        ''' <summary>
        ''' Runs work on the translated statement. A closed connection is opened for it and closed
        ''' again, as a data adapter does; what the translation set up is undone afterwards.
        ''' </summary>
        Friend Function Run(Of T)(work As Func(Of SqliteCommand, T)) As T
            Dim opened As Boolean = Connection.State <> ConnectionState.Open
            If opened Then Connection.Open()
            Dim after As New List(Of String)
            Try
                Using command As New SqliteCommand(JetSql.Translate(CommandText, Connection.Inner, after), Connection.Inner)
                    Return work(command)
                End Using
            Finally
                For Each sql As String In after
                    JetSql.Exec(Connection.Inner, sql)
                Next
                If opened Then Connection.Close()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Public Property SelectCommand As OleDbCommand
        Public Property MissingSchemaAction As MissingSchemaAction = MissingSchemaAction.Add

        Public Function Fill(dataSet As DataSet, srcTable As String) As Integer
            Return SelectCommand.Run(Function(c) Adapter(c).Fill(dataSet, srcTable))
        End Function

        Public Function Fill(dataTable As DataTable) As Integer
            Return SelectCommand.Run(Function(c) Adapter(c).Fill(dataTable))
        End Function

        Public Function FillSchema(dataSet As DataSet, schemaType As SchemaType) As DataTable()
            Return SelectCommand.Run(Function(c) Adapter(c).FillSchema(dataSet, schemaType))
        End Function

        Private Function Adapter(command As SqliteCommand) As SqliteDataAdapter
            Return New SqliteDataAdapter(command) With {.MissingSchemaAction = MissingSchemaAction}
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
