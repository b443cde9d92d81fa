' Stands in for Softrams.AccessHelper.DbHelper, the small database helper that HandleDbUpdateVersion
' (basMain.vb) uses to read versions.test_qa_version and to run the Updates\*.sql scripts. It works
' through the System.Data.OleDb stand-in (stubs/OleDb) on the SQLite file of the name given:
' pbpdict2022.mdb in the program folder, the others in My.Settings.DataPath.
Imports System.IO
Imports System.Data.OleDb

Namespace Global.Softrams.AccessHelper

    Public Class DbHelper

        Private ReadOnly _connectionString As String

        Public Sub New(fileName As String)
            Dim folder As String = If(fileName.Equals("pbpdict2022.mdb", StringComparison.OrdinalIgnoreCase), Application.StartupPath, Global.PBP2022.My.Settings.DataPath)
            _connectionString = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & Path.Combine(If(folder, ""), fileName)
        End Sub

        ''' <summary>
        ''' The first column of the first row as T; Nothing when there is no row or the value is Null.
        ''' </summary>
        Public Function ExecuteScalar(Of T)(sql As String) As T
            Dim value As Object = Run({sql})
            If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            Return CType(Convert.ChangeType(value, GetType(T)), T)
        End Function

        ''' <summary>
        ''' Runs a script statement by statement, in order; the statements are separated by ";"
        ''' outside quotes. The first failing statement throws and stops the script.
        ''' </summary>
        Public Sub ExecuteQuery(script As String)
            Dim statements As New List(Of String)
            Dim start As Integer = 0
            Dim quoted As Boolean = False
            For i As Integer = 0 To script.Length
                If i = script.Length OrElse (script(i) = ";"c AndAlso Not quoted) Then
                    If script.Substring(start, i - start).Trim() <> "" Then statements.Add(script.Substring(start, i - start))
                    start = i + 1
                ElseIf script(i) = "'"c Then
                    quoted = Not quoted
                End If
            Next
            Run(statements)
        End Sub

        Private Function Run(statements As IEnumerable(Of String)) As Object
            Dim value As Object = Nothing
            Using connection As New OleDbConnection(_connectionString)
                connection.Open()
                For Each sql As String In statements
                    value = New OleDbCommand(sql, connection).ExecuteScalar()
                Next
            End Using
            Return value
        End Function

    End Class

End Namespace
