''' <summary>
''' Builds the text of a SELECT that reads one field plus qid for a single qid.
''' </summary>
Module basSQL
    Public Function GetFieldUpdateSQL(ByVal item_name As String, ByVal loctable As String, _
                                      ByVal qid As String) As String ' builds sql needed to retrieve value of a single field
        Dim workstring As String
        workstring = "select " & BuildItemNames(item_name) & " from " & loctable & " where " _
            & BuildKeyFieldWhereSQL(qid)
        GetFieldUpdateSQL = workstring
    End Function
    Public Function BuildItemNames(ByVal item_name As String) As String ' builds a string of item names
        Dim workstring As String
        ' Appending and then trimming two characters gives "x, qid" for item x.
        workstring = item_name & ", qid, "
        BuildItemNames = Mid(workstring, 1, Len(workstring) - 2)
    End Function
    Public Function BuildKeyFieldWhereSQL(ByVal qid As String) As String
        ' Doubling single quotes keeps qid one literal: a'b becomes 'a''b'.
        BuildKeyFieldWhereSQL = " qid='" & Replace(qid, "'", "''") & "' "
    End Function
End Module
