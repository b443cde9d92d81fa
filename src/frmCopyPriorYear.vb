''' <summary>
''' Copies a plan from the prior-year data into a chosen current-year plan. On load it validates the
''' prior-year files with priorConn and fills the visible plan lists. It also fills the hidden lists
''' lstqid, lstorgtype and lstplantype, which share row indexes with lstfromplan. Choosing a prior
''' plan reloads lsttoplan and its hidden qid list lstqidto, filtered by that plan's org type and
''' plan type. Copying calls CopyPriorYear, then resets the shared publicData cache and reloads the
''' targets.
''' </summary>
Public Class frmCopyPriorYear

    ''' <summary>
    ''' Prior-year connection, first handed to ValidatePriorYearFiles in Load, then used to load
    ''' prior plans and to copy.
    ''' </summary>
    Dim priorConn As String

    Private Sub btnCopyPlan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyPlan.Click

        Dim priorYearQID As String
        Dim curYearQID As String
        Dim curOrgQID As String
        Dim fromPlanNameRow As Integer
        Dim orgtypeToPut As String
        Dim plantyptToPut As String

        ' Both selection checks must run first, because SelectedIndices(0) below would fail when
        ' nothing is selected.
        If lstfromplan.SelectedItems.Count = 0 Then
            MsgBox("Select a Previous year plan to copy from.")
            lstfromplan.Focus()
            Exit Sub
        End If

        If lsttoplan.SelectedItems.Count = 0 Then
            MsgBox("Select a Current year plan to copy to.")
            lsttoplan.Focus()
            Exit Sub
        End If

        ' Get qid of plan to, this must be in use otherwise error
        fromPlanNameRow = lstfromplan.SelectedIndices(0)
        ' The hidden lists run parallel to the visible ones, so row 2 of lsttoplan maps to row 2
        ' of lstqidto.
        curOrgQID = lstqidto.Items.Item(lsttoplan.SelectedIndices(0)).ToString
        priorYearQID = lstqid.Items.Item(lstfromplan.SelectedIndices(0)).ToString

        ' An isinuse value of "*" marks the target as open elsewhere; doubling quotes keeps the
        ' qid a valid SQL literal.
        If Get_Single_value("select isinuse from PBP where qid='" & Replace(curOrgQID, "'", "''") & "'", PBPDataConn) = "*" Then
            MsgBox("Cannot copy data when the Current year plan is open (in use) by another user.")
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor

        'Code for copy process
        CopyPriorYear(Me, Label2, priorConn, priorYearQID, curOrgQID)

        ' Label2 was passed to CopyPriorYear, so it is cleared once the copy returns.
        Label2.Text = ""

        'Refresh the CurrentYearPlan list
        orgtypeToPut = lstorgtype.Items(fromPlanNameRow).ToString
        plantyptToPut = lstplantype.Items(fromPlanNameRow).ToString

        ' The cache is replaced before reloading, so the target list is not built from data held
        ' before the copy.
        publicData = New clsDataCache
        LoadCurrentYearPlans(orgtypeToPut, plantyptToPut, lsttoplan, lstqidto)

        Cursor.Current = Cursors.Default

        Me.Refresh()

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub frmCopyPriorYear_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        GetGeneralHelpNew(Me.ParentForm, "Documents/copyplanfrompreviousyear.htm")
    End Sub

    Private Sub frmCopyPriorYear_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Try

            '' Set no plan(s) to copy message
            Label2.Text = ""

            ' Determine if we have all prior year files properly setup
            If ValidatePriorYearFiles(priorConn, False) = False Then
                ' A failed validation closes the form from inside Load, so no lists are filled.
                Me.Close()
                Exit Sub
            End If

            ' Load the prior year plans
            Call LoadPriorHeader(lstfromplan)

            ' Load the current year plans
            Call LoadCurrentHeader(lsttoplan)

            ' The off screen lists to make this easier
            LoadPriorYearPlans(lstfromplan, lstqid, lstorgtype, lstplantype, priorConn)

            ''Set the accessibility
            btnCopyPlan.AccessibleName = gbStep4.Text & " " & btnCopyPlan.Text & " " & Label1.Text

            ''Center the form
            CenterForm(Me)

        Catch ex As Exception

            MsgBox("Could not start plan copy from Previous year: " & Err.Description)

        End Try

    End Sub

    ''' <summary>
    ''' Resets every row to plain colours so the highlight painted on LostFocus does not stay
    ''' alongside the normal selection.
    ''' </summary>
    Private Sub listview_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles lstfromplan.GotFocus, lsttoplan.GotFocus

        Dim lv As ListView = sender

        If lv.Items.Count > 0 Then

            For Each item As ListViewItem In sender.Items
                item.BackColor = Color.White
                item.ForeColor = DefaultForeColor
            Next
        End If

    End Sub
    ''' <summary>
    ''' Paints the first selected row in highlight colours so the choice stays visible after focus
    ''' moves to another control.
    ''' </summary>
    Private Sub listview_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles lstfromplan.LostFocus, lsttoplan.LostFocus

        Dim lv As ListView = sender

        If lv.SelectedIndices.Count > 0 Then
            Dim idx As Integer = lv.SelectedIndices(0)
            lv.Items.Item(idx).BackColor = SystemColors.Highlight
            lv.Items.Item(idx).ForeColor = Color.White
        End If

    End Sub

    Private Sub lstfromplan_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstfromplan.SelectedIndexChanged

        Dim currentYearOrgToLoad As String
        Dim currentYearPlanTypeToLoad As String
        Dim fromPlanNameRow As Integer

        ' Selection changes also fire while the selection is cleared, and the method simply
        ' returns in that case.
        If lstfromplan.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        fromPlanNameRow = Me.lstfromplan.SelectedIndices(0)

        currentYearOrgToLoad = lstorgtype.Items(fromPlanNameRow).ToString
        currentYearPlanTypeToLoad = lstplantype.Items(fromPlanNameRow).ToString

        ' show the current year plans the user can copy to
        LoadCurrentYearPlans(currentYearOrgToLoad, currentYearPlanTypeToLoad, lsttoplan, lstqidto)

    End Sub

    Private Sub frmCopyPriorYear_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles Me.Closing

        ' Closing discards the shared cache so later forms do not reuse data loaded here.
        publicData = New clsDataCache

    End Sub
End Class
