' Stands in for mathparser in math32.dll, the native expression evaluator of the rule engine
' (basInferenceOld.Equation_Screaming_Parse). It evaluates the text that function builds, such as
' ((-1=-1)&(6>=3))|(010<>1): comparisons in parentheses joined by & (and) and | (or), & binding
' tighter than |. A comparison is value op value with op one of = <> >= <= > <; two numbers are
' compared as numbers, anything else as text without regard to case.
Public Module Math32

    ''' <summary>
    ''' Sets res to -1 when codeline is true and 0 when it is false, and returns 0. Text that does
    ''' not parse sets res to 0 and returns 1.
    ''' </summary>
    Public Function mathparser(ByVal codeline As String, ByRef res As Double) As Short
        Dim pos As Integer = 0
        Try
            Dim value As Boolean = ParseOr(If(codeline, ""), pos)
            If pos <> Len(If(codeline, "")) Then Throw New FormatException()
            res = If(value, -1, 0)
            Return 0
        Catch ex As Exception
            res = 0
            Return 1
        End Try
    End Function

    Private Function ParseOr(ByVal s As String, ByRef pos As Integer) As Boolean
        Dim value As Boolean = ParseAnd(s, pos)
        While pos < s.Length AndAlso s(pos) = "|"c
            pos += 1
            value = ParseAnd(s, pos) Or value
        End While
        Return value
    End Function

    Private Function ParseAnd(ByVal s As String, ByRef pos As Integer) As Boolean
        Dim value As Boolean = ParseTerm(s, pos)
        While pos < s.Length AndAlso s(pos) = "&"c
            pos += 1
            value = ParseTerm(s, pos) And value
        End While
        Return value
    End Function

    ' A term is a parenthesised expression or a single comparison.
    Private Function ParseTerm(ByVal s As String, ByRef pos As Integer) As Boolean
        If pos < s.Length AndAlso s(pos) = "("c Then
            pos += 1
            Dim value As Boolean = ParseOr(s, pos)
            If pos >= s.Length OrElse s(pos) <> ")"c Then Throw New FormatException()
            pos += 1
            Return value
        End If
        Dim a As String = ReadValue(s, pos)
        Dim op As String = ""
        While pos < s.Length AndAlso "<>=".IndexOf(s(pos)) >= 0
            op &= s(pos)
            pos += 1
        End While
        Dim b As String = ReadValue(s, pos)
        Dim x As Double, y As Double
        Dim c As Integer
        If Double.TryParse(a, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, x) AndAlso
            Double.TryParse(b, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, y) Then
            c = x.CompareTo(y)
        Else
            c = String.Compare(a, b, StringComparison.OrdinalIgnoreCase)
        End If
        Select Case op
            Case "=" : Return c = 0
            Case "<>" : Return c <> 0
            Case ">=" : Return c >= 0
            Case "<=" : Return c <= 0
            Case ">" : Return c > 0
            Case "<" : Return c < 0
        End Select
        Throw New FormatException()
    End Function

    ' A value runs up to the next operator, connector or parenthesis.
    Private Function ReadValue(ByVal s As String, ByRef pos As Integer) As String
        Dim start As Integer = pos
        While pos < s.Length AndAlso "<>=&|()".IndexOf(s(pos)) < 0
            pos += 1
        End While
        Return s.Substring(start, pos - start).Trim()
    End Function

End Module
