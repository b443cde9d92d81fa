''' <summary>
''' Lists the current contract's plans with their open flag and their statuses, and lets users with
''' access level "S" clear a plan's open flag. The grid is rebuilt from the pbp table on load and
''' after each reset, so it always shows the flag as stored.
''' </summary>
Public Class frmPlanMaintenance

    Private Sub frmPlanMaintenance_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        GetGeneralHelpNew(Me.ParentForm, "Documents/viewresetopenplans.htm")
    End Sub

    Private Sub frmPlanMaintenance_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only access level "S" may reset; all other users can only view.
        btnReset.Enabled = CurrentUserAccessLevel = "S"
        FillPlans()
    End Sub

    ''' <summary>
    ''' Lists the current contract's plans with their user, open flag and statuses.
    ''' </summary>
    Private Sub FillPlans()
        ' Cleared first so that each refill does not add the rows a second time.
        dgvPlans.Rows.Clear()
        Dim locPlans As DataSet = OpenRecordset("SELECT qid, pbp_a_plan_name, abstraid, isinuse, status_a, status_c, status_d, status_rx FROM pbp ORDER BY qid", PBPDataConn)
        For Each locRow As DataRow In locPlans.Tables("BASE").Rows
            ' Keeps a row when the first five characters of its qid equal the first five of the
            ' contract.
            If Mid(locRow("qid"), 1, 5) = Mid(CurrentContract & "", 1, 5) Then
                dgvPlans.Rows.Add(locRow("qid"), locRow("pbp_a_plan_name") & "", locRow("abstraid") & "", locRow("isinuse") & "", _
                    Get_Status_A(locRow("status_a") & ""), StatusText(locRow("status_c") & ""), StatusText(locRow("status_d") & ""), StatusText(locRow("status_rx") & ""))
            End If
        Next
        locPlans.Dispose()
    End Sub

    ''' <summary>
    ''' Codes are trimmed first; any value other than 1, 2 or 3, including blank, shows as N/A.
    ''' </summary>
    Private Function StatusText(ByVal status_code As String) As String
        Select Case Trim(status_code)
            Case "1" : Return "New"
            Case "2" : Return "Incomplete"
            Case "3" : Return "Completed"
            Case Else : Return "N/A"
        End Select
    End Function

    ''' <summary>
    ''' Clears the plan's open (in use) flag, as the program does when a copy ends.
    ''' </summary>
    Public Shared Sub ResetPlanOpenFlag(ByVal qid As String)
        SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & Replace(qid, "'", "''") & "'", "ISINUSE", Nothing)
    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' With no selected row there is nothing to reset.
        If dgvPlans.CurrentRow Is Nothing Then Exit Sub
        ' Cell 0 holds the qid, as FillPlans adds it.
        ResetPlanOpenFlag(dgvPlans.CurrentRow.Cells(0).Value)
        ' Refilled so the cleared flag shows at once.
        FillPlans()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
