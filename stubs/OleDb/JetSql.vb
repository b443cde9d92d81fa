' Stands in for the Jet SQL engine behind System.Data.OleDb: rewrites the Access SQL that the
' program sends into SQLite SQL for Mono.Data.Sqlite, and supplies as SQLite functions the VBA
' functions the statements call (Mid, Len, Val, Left, Right, CDbl, Switch, and & as jetcat).
' Only the forms the code uses are handled: .order, True/False/Yes/No, & with Jet's Null rule and
' precedence, aliases in DELETE/UPDATE and the two-table UPDATE, SELECT ... INTO, IN '<file>',
' the Text ISAM of the plan update package, CREATE INDEX ... WITH PRIMARY, outer references to
' the aliases of an unnamed derived table, and the sorted result of SELECT DISTINCT.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend NotInheritable Class JetSql

        ' Tokens that end an operand of &: & binds looser than arithmetic, tighter than these.
        Private Shared ReadOnly Bounds As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            ",", "=", "<>", "<", ">", "<=", ">=", "SELECT", "DISTINCT", "FROM", "WHERE", "AND", "OR", "NOT",
            "LIKE", "IS", "IN", "BETWEEN", "AS", "ON", "ORDER", "BY", "GROUP", "HAVING", "SET", "UNION", "ALL",
            "VALUES", "INTO", "JOIN", "THEN", "WHEN", "ELSE", "END", "CASE", "ASC", "DESC"}

        ''' <summary>
        ''' Returns the SQLite form of one Jet statement for the open connection conn. What the
        ''' statement needs first (ATTACH of IN files, temporary tables of text files, the table of a
        ''' SELECT ... INTO) is done here; the statements that undo it are added to after.
        ''' </summary>
        Friend Shared Function Translate(sql As String, conn As SqliteConnection, after As List(Of String)) As String
            Dim pos As Integer = 0
            Dim items As List(Of Object) = Parse(sql.Trim().TrimEnd(";"c), pos)
            Rewrite(items, conn, after)
            Dim kind As String = Word(items, 0)
            Dim f As Integer = Index(items, "FROM")
            If kind = "DELETE" AndAlso f = 1 AndAlso items.Count > 3 AndAlso Word(items, 3) <> "WHERE" Then
                items.Insert(3, "AS")
            ElseIf kind = "UPDATE" AndAlso Word(items, 2) <> "SET" Then
                If Word(items, 3) = "," Then
                    ' update t a, t2 b set ... where ...  ->  update t as a set ... from t2 b where ...
                    Dim s As Integer = Index(items, "SET")
                    Dim others As List(Of Object) = items.GetRange(4, s - 4)
                    items.RemoveRange(3, s - 3)
                    Dim w As Integer = Index(items, "WHERE")
                    If w < 0 Then w = items.Count
                    others.Insert(0, "FROM")
                    items.InsertRange(w, others)
                End If
                items.Insert(2, "AS")
            ElseIf kind = "SELECT" AndAlso Index(items, "INTO") > 0 AndAlso f > Index(items, "INTO") Then
                Dim i As Integer = Index(items, "INTO")
                Dim target As String = CStr(items(i + 1))
                Dim ddl As Object = Nothing
                ' A whole-table copy keeps the source's column types and collations.
                If "*".Equals(items(i - 1)) Then
                    ddl = Exec(conn, "SELECT sql FROM sqlite_master WHERE type='table' AND name=@p0 COLLATE NOCASE", Unbracket(items(f + 1)))
                End If
                items.RemoveRange(i, 2)
                If TypeOf ddl Is String Then
                    Exec(conn, "CREATE TABLE " & target & " " & CStr(ddl).Substring(CStr(ddl).IndexOf("("c)))
                    items.InsertRange(0, {"INSERT", "INTO", target})
                Else
                    items.InsertRange(0, {"CREATE", "TABLE", target, "AS"})
                End If
            ElseIf kind = "SELECT" AndAlso f > 0 Then
                If f + 1 < items.Count AndAlso TypeOf items(f + 1) Is List(Of Object) AndAlso (f + 2 = items.Count OrElse Word(items, f + 2) = "ORDER") Then
                    ' select m.tag from ( ... m ... ) order by e1.fieldname: the aliases live only inside.
                    For k As Integer = items.Count - 2 To 1 Step -1
                        If ".".Equals(items(k)) AndAlso Not "*".Equals(items(k + 1)) Then items.RemoveRange(k - 1, 2)
                    Next
                End If
                If Word(items, 1) = "DISTINCT" AndAlso Index(items, "ORDER") < 0 AndAlso Not items.GetRange(2, f - 2).Contains("*") Then
                    ' Jet returns DISTINCT rows sorted; SQLite keeps scan order.
                    items.Add("ORDER BY " & String.Join(",", Enumerable.Range(1, items.GetRange(2, f - 2).Where(Function(x) ",".Equals(x)).Count() + 1)))
                End If
            ElseIf kind = "CREATE" AndAlso Word(items, 1) = "INDEX" Then
                ' Jet names indexes per table (every table's key is PrimaryKey); SQLite per file.
                items(2) = "[" & Unbracket(items(4)) & "$" & Unbracket(items(2)) & "]"
                If Word(items, items.Count - 1) = "PRIMARY" Then
                    items.RemoveRange(items.Count - 2, 2)
                    items.Insert(1, "UNIQUE")
                End If
            End If
            Return Emit(items)
        End Function

        ''' <summary>
        ''' Splits sql into tokens; each parenthesised part becomes a nested list.
        ''' </summary>
        Private Shared Function Parse(sql As String, ByRef i As Integer) As List(Of Object)
            Dim items As New List(Of Object)
            While i < sql.Length
                Dim c As Char = sql(i)
                Dim j As Integer = i + 1
                If Char.IsWhiteSpace(c) Then
                ElseIf c = "("c Then
                    i += 1
                    items.Add(Parse(sql, i))
                    Continue While
                ElseIf c = ")"c Then
                    i += 1
                    Return items
                ElseIf c = "'"c OrElse c = """"c Then
                    Do
                        j = sql.IndexOf(c, j) + 1
                        If j = 0 Then j = sql.Length
                        If j >= sql.Length OrElse sql(j) <> c Then Exit Do
                        j += 1
                    Loop
                ElseIf c = "["c Then
                    j = sql.IndexOf("]"c, i) + 1
                    If j = 0 Then j = sql.Length
                ElseIf Char.IsLetterOrDigit(c) OrElse "_@#$".Contains(c) Then
                    While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse "_@#$".Contains(sql(j)))
                        j += 1
                    End While
                ElseIf j < sql.Length AndAlso {"<>", "<=", ">="}.Contains(sql.Substring(i, 2)) Then
                    j += 1
                End If
                If Not Char.IsWhiteSpace(c) Then items.Add(sql.Substring(i, Math.Min(j, sql.Length) - i))
                i = j
            End While
            Return items
        End Function

        ''' <summary>
        ''' Rewrites the tokens of one level and, first, of every nested level.
        ''' </summary>
        Private Shared Sub Rewrite(items As List(Of Object), conn As SqliteConnection, after As List(Of String))
            Dim k As Integer = 0
            While k < items.Count
                Dim t As String = TryCast(items(k), String)
                If t Is Nothing Then
                    Rewrite(CType(items(k), List(Of Object)), conn, after)
                    k += 1
                    Continue While
                End If
                Dim u As String = t.ToUpperInvariant()
                Dim prev As String = If(k > 0, TryCast(items(k - 1), String), Nothing)
                Dim nxt As Object = If(k + 1 < items.Count, items(k + 1), Nothing)
                If prev = "." Then
                    If u = "ORDER" Then items(k) = "[order]"
                ElseIf u = "TRUE" OrElse u = "YES" Then
                    items(k) = "-1"
                ElseIf u = "FALSE" OrElse u = "NO" Then
                    items(k) = "0"
                ElseIf (u = "LEFT" OrElse u = "RIGHT") AndAlso TypeOf nxt Is List(Of Object) Then
                    items(k) = "jet" & u.ToLowerInvariant()
                ElseIf t = "+" AndAlso (IsLiteral(prev) OrElse IsLiteral(nxt)) Then
                    items(k) = "&"
                ElseIf u = "IN" AndAlso IsLiteral(nxt) Then
                    ' FROM t [alias] IN 'file', INTO t IN 'file': the table of the attached file.
                    Dim name As String = "jetin" & after.Count
                    Exec(conn, "ATTACH DATABASE @p0 AS " & name, FindFile(CStr(nxt).Trim("'"c).Replace("''", "'")))
                    after.Add("DETACH DATABASE " & name)
                    Dim table As Integer = If(Bounds.Contains(Word(items, k - 2)), k - 1, k - 2)
                    items(table) = name & "." & CStr(items(table))
                    items.RemoveRange(k, 2)
                    Continue While
                ElseIf u.StartsWith("[TEXT;") AndAlso ".".Equals(nxt) Then
                    ' [Text;Database=<folder>;HDR=YES;FMT=TabDelimited].[<file>]: a temporary table
                    ' of the tab-separated file, its first line naming the columns.
                    Dim folder As String = t.Substring(u.IndexOf("DATABASE=") + 9).Split(";"c)(0)
                    Dim lines() As String = File.ReadAllLines(FindFile(folder & "/" & Unbracket(items(k + 2))))
                    Dim cols() As String = Fields(lines(0))
                    Dim name As String = "jettext" & after.Count
                    Exec(conn, "CREATE TEMP TABLE " & name & " ([" & String.Join("],[", cols) & "])")
                    after.Add("DROP TABLE temp." & name)
                    Dim insert As String = "INSERT INTO temp." & name & " VALUES (" & String.Join(",", cols.Select(Function(c, n) "@p" & n)) & ")"
                    For Each line As String In lines.Skip(1).Where(Function(l) l.Trim() <> "")
                        Dim values() As String = Fields(line)
                        Exec(conn, insert, cols.Select(Function(c, n) If(n < values.Length AndAlso values(n) <> "", CObj(values(n)), DBNull.Value)).ToArray())
                    Next
                    items(k) = "temp." & name
                    items.RemoveRange(k + 1, 2)
                End If
                k += 1
            End While
            Concat(items)
        End Sub

        ''' <summary>
        ''' a &amp; b &amp; c, each operand running to the nearest bound -> jetcat(jetcat(a, b), c).
        ''' </summary>
        Private Shared Sub Concat(items As List(Of Object))
            If Not items.Contains("&") Then Return
            Dim result As New List(Of Object)
            Dim parts As New List(Of List(Of Object)) From {New List(Of Object)}
            For Each it As Object In items.Concat({Nothing})
                If it Is Nothing OrElse (TypeOf it Is String AndAlso Bounds.Contains(CStr(it))) Then
                    Dim acc As List(Of Object) = parts(0)
                    For Each p As List(Of Object) In parts.Skip(1)
                        Dim args As New List(Of Object)(acc) From {","}
                        args.AddRange(p)
                        acc = New List(Of Object) From {"jetcat", args}
                    Next
                    result.AddRange(acc)
                    If it IsNot Nothing Then result.Add(it)
                    parts = New List(Of List(Of Object)) From {New List(Of Object)}
                ElseIf "&".Equals(it) Then
                    parts.Add(New List(Of Object))
                Else
                    parts.Last().Add(it)
                End If
            Next
            items.Clear()
            items.AddRange(result)
        End Sub

        Private Shared Function Emit(items As List(Of Object)) As String
            Dim sb As New StringBuilder
            Dim dot As Boolean = True
            For Each it As Object In items
                Dim s As String = If(TypeOf it Is String, CStr(it), "(" & Emit(CType(it, List(Of Object))) & ")")
                If Not dot AndAlso s <> "." Then sb.Append(" ")
                sb.Append(s)
                dot = (s = ".")
            Next
            Return sb.ToString()
        End Function

        Private Shared Function Word(x As Object) As String
            Return If(TypeOf x Is String, CStr(x).ToUpperInvariant(), "")
        End Function

        Private Shared Function Word(items As List(Of Object), i As Integer) As String
            Return If(i >= 0 AndAlso i < items.Count, Word(items(i)), "")
        End Function

        Private Shared Function Index(items As List(Of Object), w As String) As Integer
            Return items.FindIndex(Function(x) Word(x) = w)
        End Function

        Private Shared Function IsLiteral(x As Object) As Boolean
            Return TypeOf x Is String AndAlso CStr(x).StartsWith("'")
        End Function

        Private Shared Function Unbracket(x As Object) As String
            Return CStr(x).Trim("["c, "]"c)
        End Function

        Private Shared Function Fields(line As String) As String()
            Return line.Split(ControlChars.Tab).Select(Function(v) If(v.Length > 1 AndAlso v.StartsWith("""") AndAlso v.EndsWith(""""), v.Substring(1, v.Length - 2), v)).ToArray()
        End Function

        ''' <summary>
        ''' Runs sql on conn with values as @p0, @p1, ...; returns the first column of the first row.
        ''' </summary>
        Friend Shared Function Exec(conn As SqliteConnection, sql As String, ParamArray values() As Object) As Object
            Using cmd As New SqliteCommand(sql, conn)
                For n As Integer = 0 To values.Length - 1
                    cmd.Parameters.Add(New SqliteParameter("@p" & n, values(n)))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>
        ''' The file an Access path names: backslashes become slashes, a relative name is taken from
        ''' the program folder, and each part of the path is matched without regard to case (the code
        ''' upper-cases whole connection strings, folders included).
        ''' </summary>
        Friend Shared Function FindFile(name As String) As String
            Dim p As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name.Replace("\"c, "/"c)))
            Dim folder As String = Path.GetDirectoryName(p)
            If Not File.Exists(p) AndAlso Not Directory.Exists(p) AndAlso folder IsNot Nothing Then
                folder = FindFile(folder)
                p = Path.Combine(folder, Path.GetFileName(p))
                If Directory.Exists(folder) Then p = If(Directory.GetFileSystemEntries(folder).FirstOrDefault(Function(x) String.Equals(Path.GetFileName(x), Path.GetFileName(p), StringComparison.OrdinalIgnoreCase)), p)
            End If
            Return p
        End Function

        Friend Shared Sub Register()
            For Each t As Type In GetType(JetSql).GetNestedTypes(BindingFlags.NonPublic)
                SqliteFunction.RegisterFunction(t)
            Next
        End Sub

        ' The VBA functions, with Jet's rule that Null in gives Null out (Switch and & aside).
        Private MustInherit Class Fn
            Inherits SqliteFunction
            Public Overrides Function Invoke(args() As Object) As Object
                Try
                    Return Calc(Me.GetType().Name, args)
                Catch
                    Return DBNull.Value
                End Try
            End Function
        End Class
        <SqliteFunction(Name:="mid", Arguments:=-1, FuncType:=FunctionType.Scalar)> Private Class FnMid : Inherits Fn : End Class
        <SqliteFunction(Name:="len", Arguments:=1, FuncType:=FunctionType.Scalar)> Private Class FnLen : Inherits Fn : End Class
        <SqliteFunction(Name:="val", Arguments:=1, FuncType:=FunctionType.Scalar)> Private Class FnVal : Inherits Fn : End Class
        <SqliteFunction(Name:="jetleft", Arguments:=2, FuncType:=FunctionType.Scalar)> Private Class FnLeft : Inherits Fn : End Class
        <SqliteFunction(Name:="jetright", Arguments:=2, FuncType:=FunctionType.Scalar)> Private Class FnRight : Inherits Fn : End Class
        <SqliteFunction(Name:="cdbl", Arguments:=1, FuncType:=FunctionType.Scalar)> Private Class FnCDbl : Inherits Fn : End Class
        <SqliteFunction(Name:="switch", Arguments:=-1, FuncType:=FunctionType.Scalar)> Private Class FnSwitch : Inherits Fn : End Class
        <SqliteFunction(Name:="jetcat", Arguments:=2, FuncType:=FunctionType.Scalar)> Private Class FnCat : Inherits Fn : End Class

        Private Shared Function Calc(name As String, a() As Object) As Object
            Select Case name
                Case "FnSwitch"
                    For n As Integer = 0 To a.Length - 2 Step 2
                        If Not IsDBNull(a(n)) AndAlso CDbl(a(n)) <> 0 Then Return a(n + 1)
                    Next
                    Return DBNull.Value
                Case "FnCat"
                    If IsDBNull(a(0)) AndAlso IsDBNull(a(1)) Then Return DBNull.Value
                    Return AsText(a(0)) & AsText(a(1))
            End Select
            If IsDBNull(a(0)) Then Return DBNull.Value
            Dim s As String = AsText(a(0))
            Select Case name
                Case "FnMid"
                    Return If(a.Length > 2, Mid(s, CInt(a(1)), Math.Max(0, CInt(a(2)))), Mid(s, CInt(a(1))))
                Case "FnLen"
                    Return s.Length
                Case "FnVal"
                    Dim d As Double = Val(s)
                    Return If(d = Math.Floor(d) AndAlso Math.Abs(d) < 1.0E+15, CObj(CLng(d)), d)
                Case "FnLeft"
                    Return Left(s, Math.Max(0, CInt(a(1))))
                Case "FnRight"
                    Return Right(s, Math.Max(0, CInt(a(1))))
                Case Else
                    Return Convert.ToDouble(a(0), CultureInfo.InvariantCulture)
            End Select
        End Function

        Private Shared Function AsText(x As Object) As String
            Return If(IsDBNull(x), "", Convert.ToString(x, CultureInfo.InvariantCulture))
        End Function

    End Class

End Namespace
