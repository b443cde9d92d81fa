' Converts text names to members of the v enumeration, case-insensitively, and converts members
' back to their names.
Partial Public Module basAllVars

    Public Function eVar(ByVal name As String) As v

        Try
            eVar = [Enum].Parse(GetType(v), name.ToUpper, True)
        Catch ex As Exception
            Debug.Write("cannot find variable in enumeration")
            Share.MsgBox("cannot locate variable name - " & name)
        End Try
    End Function

    Public Function eVar(ByVal name As v) As String

        eVar = name.ToString
    End Function

End Module
