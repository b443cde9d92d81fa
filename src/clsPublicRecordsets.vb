''' <summary>
''' Groups the file path, SQL text, OleDb connection, adapter, command, result table and WHERE text
''' for one query.
''' </summary>
Public Class clsPublicRecordsets
	Public pcfile As String
	Public theSQL As String
	Public zobjConn As OleDb.OleDbConnection
	Public zobjAdapter As OleDb.OleDbDataAdapter
    Public zSQLCommand As OleDb.OleDbCommand
	Public zDataTable As DataTable
	Public where As String
End Class
