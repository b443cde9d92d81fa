' Resets the stored data for one QID across several tables. Every statement is run through
' TransactionExecute on PBPDataConn. In PBPMRX, all columns except QID and MRX_DRUG_BEN_YN are set
' to NULL, and the matching PBPMRX_T and PBPMRX_P rows are deleted. PBPD and PBPD_1 are emptied
' for the QID and then given a new row holding only the QID, while the PBPD_OON and PBPD_OPT rows
' are deleted. Each function returns True when it reaches its end.
Partial Module basPBPDataIntegrity

    Private Function Clear_WKMRX_Fields(inQID As String) As Boolean

        On Error GoTo Error_Handler

        Dim intloop As Integer
        Dim strSQL As String
        Dim rs As DataSet
        Dim strUpdate As String = Nothing

        Clear_WKMRX_Fields = False

        ' Doubling single quotes keeps the QID inside the quoted SQL literal, and this escaped
        ' value is reused by every statement below.
        inQID = Replace(inQID, "'", "''")

        strSQL = "select * from pbpmrx where qid='" & inQID & "'"
        rs = OpenRecordset(strSQL, PBPDataConn, Nothing)

        ' With no PBPMRX row for the QID nothing is nulled, but the PBPMRX_T and PBPMRX_P deletes
        ' below still run.
        If rs.Tables("BASE").Rows.Count > 0 Then

            For intloop = 0 To rs.Tables("BASE").Columns.Count - 1
                If rs.Tables("BASE").Columns.Item(intloop).ColumnName = "QID" Or rs.Tables("BASE").Columns.Item(intloop).ColumnName = "MRX_DRUG_BEN_YN" Then

                    'Do not null out QID or MRX_DRUG_BEN_YN
                ElseIf InStr(rs.Tables("BASE").Columns.Item(intloop).ColumnName, "NOTES") > 0 Or
                       InStr(rs.Tables("BASE").Columns.Item(intloop).ColumnName, "MRX_VBD_DS") > 0 Then

                    ' Columns whose names contain NOTES or MRX_VBD_DS each get their own UPDATE
                    ' instead of joining the combined SET list.
                    strSQL = "UPDATE PBPMRX SET " & rs.Tables("BASE").Columns.Item(intloop).ColumnName & "= NULL WHERE QID = '" & (inQID) & "'"


                    TransactionExecute(PBPDataConn, strSQL)
                Else

                    ' For example, columns A and B build "A= NULL,B= NULL,", and the trailing
                    ' comma is removed before the update runs.
                    strUpdate = strUpdate & rs.Tables("BASE").Columns.Item(intloop).ColumnName & "= NULL,"


                End If
            Next

            ' strUpdate stays Nothing when every column was kept or updated separately, so no
            ' empty SET clause is sent.
            If strUpdate <> Nothing Then
                ' Mid from position 1 for Len-1 characters drops the final comma, turning "A=
                ' NULL,B= NULL," into "A= NULL,B= NULL".
                strSQL = "UPDATE PBPMRX SET " & Mid(strUpdate, 1, Len(strUpdate) - 1) & " WHERE QID = '" & (inQID) & "'"
                TransactionExecute(PBPDataConn, strSQL)
            End If

        End If 'Finish running global update
        rs.Dispose()

        'Delete for the OON tables
        strSQL = "DELETE FROM PBPMRX_T WHERE qid='" & inQID & "'"
        TransactionExecute(PBPDataConn, strSQL)

        strSQL = "DELETE FROM PBPMRX_P WHERE qid='" & inQID & "'"
        TransactionExecute(PBPDataConn, strSQL)

        Clear_WKMRX_Fields = True
        Exit Function
Error_Handler:
        ' Either way the result is False, because the function was set to False at its start and
        ' is only set to True after the last delete.
        If ShowErrors = True Then
            MsgBox("An error has occurred in Clear_wkmrx_fields.  Please see your System Administrator for assistance." & vbCrLf & vbCrLf & "Error: " & Err.Description & " (" & Err.Number & ")")
        Else
            ' When ShowErrors is False, the function ends without a message and returns False.
            Exit Function
        End If
        Clear_WKMRX_Fields = False
        rs = Nothing
    End Function


    Private Function Clear_WKD_Fields(inQID As String) As Boolean

        On Error GoTo Error_Handler

        Dim strSQL As String

        inQID = Replace(inQID, "'", "''")

        'Clear and re-initialize the pbpd table for the entire QID
        strSQL = "DELETE FROM pbpd where qid='" & inQID & "'"
        ' Deleting and then inserting leaves one row for the QID with only the QID value supplied.
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "INSERT INTO pbpd(QID) VALUES ('" & inQID & "')"
        TransactionExecute(PBPDataConn, strSQL)

        'Clear and re-initialize the pbpd_1 table for the entire QID
        strSQL = "DELETE FROM pbpd_1 where qid='" & inQID & "'"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "INSERT INTO pbpd_1(QID) VALUES ('" & inQID & "')"
        TransactionExecute(PBPDataConn, strSQL)

        strSQL = "DELETE FROM PBPD_OON WHERE qid='" & inQID & "'"
        TransactionExecute(PBPDataConn, strSQL)

        strSQL = "DELETE FROM PBPD_OPT WHERE qid='" & inQID & "'"
        TransactionExecute(PBPDataConn, strSQL)

        Clear_WKD_Fields = True
        Exit Function
Error_Handler:
        If ShowErrors = True Then
            MsgBox("An error has occurred in Clear_wkd_Fields.  Please see your System Administrator for assistance." & vbCrLf & vbCrLf & "Error: " & Err.Description & " (" & Err.Number & ")")
        Else
            ' Resume Next continues with the statement after the one that failed, so later
            ' statements still run and the function can still return True.
            Resume Next
        End If
        Clear_WKD_Fields = False

    End Function

End Module
