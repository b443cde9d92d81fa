' Starts PBP data entry for one section of the plan identified by CurrentQID. Double-clicks or
' Space on the two grids, and the C, D and RX buttons, all pass a section code to
' BeginPBPDataEntry. That routine checks the plan's completion, upload, in-use and assignment
' state and marks the plan in use. It then runs the screen-set entry and, afterwards,
' resynchronises dependent plan data before refreshing the form.
' ServiceCategoryDataGridView_SelectionChanged must set CurrentServiceCategory before a
' double-click on that grid reads it.
#Region "Imports"

Imports Excel = Microsoft.Office.Interop.Excel
Imports System
Imports System.Data.Odbc
Imports System.Windows.Forms
Imports ICSharpCode.SharpZipLib.Zip

#End Region

Partial Public Class frmPBPManagement
    Inherits System.Windows.Forms.Form

#Region "Variables"
#End Region

#Region "Controls"
#End Region

#Region "Subroutines"

    ''' <summary>
    ''' Accepts "A", "B01" to "B20", "C", "D" or "RX"; any other code leaves locServiceCategory as
    ''' Nothing but still runs the checks and entry below.
    ''' </summary>
    Private Sub BeginPBPDataEntry(ByVal locSection As String)
        On Error GoTo ErrorHandler

        Dim DBType As String
        Dim locServiceCategory As String
        Dim TheDataSet As DataSet

        Dim Validate As String
        Dim PassValidate As Boolean
        Dim PBPLocalPlan As clsPlan

        Dim PBPServerPlan As clsPlan
        Dim MRXDataSet As DataSet

        ' Fixed database type passed unchanged to BeginScreenSetDataEntry.
        DBType = "MEDQUEST"
        locServiceCategory = Nothing

        ' Maps the section code to the screen-set category, and rewrites B codes to the hyphenated
        ' label used in the title and history. For example, "B07" gives category "WKSHTB7" and
        ' label "B-7"; A, C, D and RX keep their code as the label.
        Select Case locSection
            Case "A"
                locServiceCategory = "WKSHTA"
            Case "B01"
                locServiceCategory = "WKSHTB1"
                locSection = "B-1"
            Case "B02"
                locServiceCategory = "WKSHTB2"
                locSection = "B-2"
            Case "B03"
                locServiceCategory = "WKSHTB3"
                locSection = "B-3"
            Case "B04"
                locServiceCategory = "WKSHTB4"
                locSection = "B-4"
            Case "B05"
                locServiceCategory = "WKSHTB5"
                locSection = "B-5"
            Case "B06"
                locServiceCategory = "WKSHTB6"
                locSection = "B-6"
            Case "B07"
                locServiceCategory = "WKSHTB7"
                locSection = "B-7"
            Case "B08"
                locServiceCategory = "WKSHTB8"
                locSection = "B-8"
            Case "B09"
                locServiceCategory = "WKSHTB9"
                locSection = "B-9"
            Case "B10"
                locServiceCategory = "WKSHTB10"
                locSection = "B-10"
            Case "B11"
                locServiceCategory = "WKSHTB11"
                locSection = "B-11"
            Case "B12"
                locServiceCategory = "WKSHTB12"
                locSection = "B-12"
            Case "B13"
                locServiceCategory = "WKSHTB13"
                locSection = "B-13"
            Case "B14"
                locServiceCategory = "WKSHTB14"
                locSection = "B-14"
            Case "B15"
                locServiceCategory = "WKSHTB15"
                locSection = "B-15"
            Case "B16"
                locServiceCategory = "WKSHTB16"
                locSection = "B-16"
            Case "B17"
                locServiceCategory = "WKSHTB17"
                locSection = "B-17"
            Case "B18"
                locServiceCategory = "WKSHTB18"
                locSection = "B-18"
            Case "B19"
                locServiceCategory = "WKSHTB19"
                locSection = "B-19"
            Case "B20"
                locServiceCategory = "WKSHTB20"
                locSection = "B-20"
            Case "C"
                locServiceCategory = "WKSHTC"
            Case "D"
                locServiceCategory = "SCNSETD"
            Case "RX" 'MRX Data Entry Is Selected check to see if data entry screen name needs to be changed
                locServiceCategory = "MRXSS000"
        End Select

        ' UsingSAPI is refreshed from settings before the title is built and before the message
        ' further down reads it. The title splits CurrentQID by position: characters 1-5 are the
        ' contract, 6-8 the plan and 9-11 the segment, with the segment's leading zeros removed
        ' through Val, so "002" shows as "2".
        AccessOptions.UsingSAPI = My.Settings.SAPI

        'set up form title
        FormTitle = "PBP Data Entry System - Section " & locSection & ", Contract " & Mid(CurrentQID, 1, 5) & _
            ", Plan " & Mid(CurrentQID, 6, 3) & ", Segment " & Trim(Str(Val(Mid(CurrentQID, 9, 3))))

        'reset vertical display and vdecombo
        If My.Settings.VerticalDE = True Or My.Settings.VDEUseCombo Then
            ' Both vertical-display settings are cleared and saved whenever either one is on,
            ' before the entry screens open.
            My.Settings.VerticalDE = False
            My.Settings.VDEUseCombo = False
            My.Settings.Save()
        End If

        'mark plan as being used
        TheDataSet = OpenRecordset("SELECT mrx_drug_ben_yn,MRX_BENEFIT_TYPE, pbp.* FROM pbp, pbpmrx WHERE pbp.qid=pbpmrx.qid and pbp.qid = '" _
                                & CurrentQID & "'", PBPDataConn)
        ' The query inner-joins pbp with pbpmrx, so a plan without a pbpmrx row returns no rows
        ' and is reported as no longer existing.
        If TheDataSet.Tables("BASE").Rows.Count > 0 Then
            With TheDataSet.Tables("BASE").Rows(0)
                ' A completed plan (status_a "4") whose uploaded column holds anything other than
                ' blank or "Not uploaded yet" needs confirmation; Cancel leaves without refreshing
                ' the screen.
                If Trim(.Item("status_a") & "") = "4" Then
                    If Not Trim(.Item("uploaded") & "") = "" Then
                        If Not Trim(.Item("uploaded") & "") = "Not uploaded yet" Then
                            If FuOKCancelMsgBox("This plan is completed and has been uploaded.  If you proceed with data entry, you will need " & _
                            "to validate the bid data and upload the plan again.  Click OK to continue with data entry or Cancel to abort.") = vbCancel Then
                                TheDataSet.Dispose()
                                Exit Sub
                            End If
                        End If
                    End If
                End If
                ' Snapshot of the plan before entry; for section A it is compared with a fresh
                ' read afterwards to detect changes made during entry.
                PBPLocalPlan = New clsPlan(TheDataSet.Tables("BASE").Rows(0))
                PBPLocalPlan.PartD_Type = .Item("MRX_BENEFIT_TYPE") & ""
                ' An "*" in isinuse blocks users whose access level is not "S"; "S" users may
                ' override through a Yes/No prompt.
                If Trim(.Item("isinuse") & "") = "*" Then
                    If Not CurrentUserAccessLevel = "S" Then
                        If Trim(.Item("abstraid") & "") = "" Then
                            FuOKMsgBox("This plan is currently open (in use).")
                        Else
                            FuOKMsgBox("This plan is currently open (in use) by user " & Trim(.Item("abstraid") & "") & ".")
                        End If
                        PassValidate = False
                    Else
                        If Trim(.Item("abstraid") & "") = "" Then
                            If MsgBoxYN("This plan is currently open (in use).  Override and begin data entry anyway?") = vbNo Then
                                PassValidate = False
                            Else
                                PassValidate = True
                            End If
                        Else
                            If MsgBoxYN("This plan is currently open (in use) by user " & Trim(.Item("abstraid") & "") & _
                                        ".  Override and begin data entry anyway?") = vbNo Then
                                PassValidate = False
                            Else
                                PassValidate = True
                            End If
                        End If
                    End If
                Else
                    PassValidate = True
                End If

                ' An unassigned plan is claimed by writing the current user into abstraid. "S"
                ' users may proceed on anyone's plan; other users must match abstraid, compared
                ' case-insensitively.
                If PassValidate = True Then
                    If Trim(.Item("abstraid") & "") = vbNullString Then
                        SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & CurrentQID & "'", "abstraid", CurrentUser)
                        AddHistory(CurrentQID, "Data Entry began", locSection, CurrentUser, Now)
                    Else
                        If CurrentUserAccessLevel = "S" Then
                            AddHistory(CurrentQID, "Data Entry began", locSection, CurrentUser, Now)
                        Else
                            If Not UCase(Trim(CStr(.Item("abstraid")))) = UCase(CurrentUser) Then
                                FuOKMsgBox("This plan is not assigned to you.")
                                PassValidate = False
                            Else
                                AddHistory(CurrentQID, "Data Entry began", locSection, CurrentUser, Now)
                            End If
                        End If
                    End If
                End If
            End With
            TheDataSet.Dispose()

            If PassValidate = True Then
                ' Sets the in-use flag and clears acr_validate and uploaded, which is why the
                ' prompt above warns that validation and upload must be repeated.
                Validate = "UPDATE pbp SET isinuse='*',acr_validate = Null, uploaded = Null WHERE qid = '" & CurrentQID & "'"
                TransactionExecute(PBPDataConn, Validate)

                If AccessOptions.UsingSAPI = True Then
                    ' Cuts the title from "Section" up to the first comma, and from "Contract" to
                    ' the end, giving for example "Section B-7" and "Contract H1234, Plan 001,
                    ' Segment 2".
                    FuOKMsgBox("Beginning Data Entry in " & Mid(FormTitle, InStr(FormTitle, "Section"), InStr(FormTitle, ",") - InStr(FormTitle, "Section")) & _
                        " for " & Mid(FormTitle, InStr(FormTitle, "Contract")) & ".")
                End If
                ' The "Data Entry ended" history entry is written as soon as this call returns.
                BeginScreenSetDataEntry(True, DBType, locServiceCategory, Nothing, Nothing, Application.StartupPath, _
                    "test", "I", False, "id1", CurrentUser, CurrentQID, CurrentQID, _
                    My.Settings.SBColor, Mid(CurrentQID, 1, 5), Mid(CurrentQID, 6, 3), PBPLocalPlan.PlanType, My.Settings.FontSize, AccessOptions, False, FormTitle)

                AddHistory(CurrentQID, "Data Entry ended", locSection, CurrentUser, Now)

                ' Only section A re-reads the plan and compares it with the pre-entry snapshot. A
                ' change in any standard bid flag (B, C or D) takes priority; otherwise changes in
                ' the B or C authorisation or referral categories are checked. Either case
                ' resynchronises plan types, but only when status_a is 2, 3 or 4.
                If locSection = "A" Then
                    TheDataSet = OpenRecordset("SELECT *  FROM pbp WHERE pbp.qid = '" & CurrentQID & _
                           "'", PBPDataConn)
                    If TheDataSet.Tables("BASE").Rows.Count > 0 Then
                        With TheDataSet.Tables("BASE").Rows(0)
                            PBPServerPlan = New clsPlan(TheDataSet.Tables("BASE").Rows(0))
                            If Not PBPServerPlan.StandardBid_B = PBPLocalPlan.StandardBid_B Or _
                                    Not PBPServerPlan.StandardBid_C = PBPLocalPlan.StandardBid_C Or _
                                    Not PBPServerPlan.StandardBid_D = PBPLocalPlan.StandardBid_D Then
                                If Trim(.Item("status_a") & "") = "3" Or _
                                    Trim(.Item("status_a") & "") = "2" Or _
                                    Trim(.Item("status_a") & "") = "4" Then
                                    ' The re-read does not join pbpmrx, so the Part D flag and
                                    ' benefit type are loaded separately onto the server copy
                                    ' before synchronising.
                                    Validate = "SELECT * FROM pbpmrx WHERE qid = '" & Trim(CurrentQID & "") & "'"
                                    MRXDataSet = OpenRecordset(Validate, PBPDataConn)
                                    If MRXDataSet.Tables(0).Rows.Count > 0 Then
                                        With MRXDataSet.Tables(0).Rows(0)
                                            PBPServerPlan.PartD_YN = .Item("mrx_drug_ben_yn") & ""
                                            PBPServerPlan.PartD_Type = .Item("MRX_BENEFIT_TYPE") & ""
                                        End With
                                    End If
                                    MRXDataSet.Dispose()
                                    ' Receives the re-read dataset plus the old (local) and new
                                    ' (server) plan copies.
                                    HPMSSynchPlanTypes(TheDataSet, Nothing, 0, PBPLocalPlan, PBPServerPlan)
                                End If
                            Else
                                If Not PBPServerPlan.AuthCats_B = PBPLocalPlan.AuthCats_B Or _
                                    Not PBPServerPlan.RefCats_B = PBPLocalPlan.RefCats_B Or _
                                    Not PBPServerPlan.AuthCats_C = PBPLocalPlan.AuthCats_C Or _
                                    Not PBPServerPlan.RefCats_C = PBPLocalPlan.RefCats_C Then
                                    If Trim(.Item("status_a") & "") = "3" Or _
                                        Trim(.Item("status_a") & "") = "2" Or _
                                        Trim(.Item("status_a") & "") = "4" Then
                                        Validate = "SELECT * FROM pbpmrx WHERE qid = '" & Trim(CurrentQID & "") & "'"
                                        MRXDataSet = OpenRecordset(Validate, PBPDataConn)
                                        If MRXDataSet.Tables(0).Rows.Count > 0 Then
                                            With MRXDataSet.Tables(0).Rows(0)
                                                PBPServerPlan.PartD_YN = .Item("mrx_drug_ben_yn") & ""
                                                PBPServerPlan.PartD_Type = .Item("MRX_BENEFIT_TYPE") & ""
                                            End With
                                        End If
                                        MRXDataSet.Dispose()
                                        HPMSSynchPlanTypes(TheDataSet, Nothing, 0, PBPLocalPlan, PBPServerPlan)
                                    End If
                                End If
                            End If
                            ' Tiering categories are only compared when the new standard bid B
                            ' flag is not "1". Each row of the 2x2 array pairs the new value with
                            ' the old one, for the MC and NMC categories.
                            If Not PBPServerPlan.StandardBid_B = "1" Then
                                If Not PBPServerPlan.TieringCats_MC = PBPLocalPlan.TieringCats_MC Or _
                                    Not PBPServerPlan.TieringCats_NMC = PBPLocalPlan.TieringCats_NMC Then
                                    TieringResetBCats(New Object(,) {{PBPServerPlan.TieringCats_MC, PBPLocalPlan.TieringCats_MC}, {PBPServerPlan.TieringCats_NMC, PBPLocalPlan.TieringCats_NMC}})
                                End If
                            End If
                        End With
                    End If
                    TheDataSet.Dispose()
                End If

                ' Runs for every section that passed the checks: plan options are reloaded from
                ' the pre-entry snapshot, then the standard bid is validated and the completion
                ' status recomputed.
                CurrentPlanOptions = LoadPlanOptions(PBPLocalPlan)

                ValidateStandardBid(CurrentQID & "")

                SetPBPPlanCompletionStatus(CurrentQID, False)
            End If
        Else
            ' Reached when the joined query returned no rows.
            MsgBox("The selected contract/plan/segment no longer exists in the PBP database.  The PBP Management screen will now be refreshed.")
        End If

        ' Rebuilds the management screen after entry, or after a missing plan, so grid statuses
        ' reflect the changes.
        RefreshScreen()
        Exit Sub

' With ShowErrors on, the error text is shown and the routine ends without RefreshScreen;
' otherwise execution resumes at the statement after the failing one.
ErrorHandler:
        If ShowErrors Then MsgBox(Err.Description) Else Resume Next

    End Sub

    ''' <summary>
    ''' Shared by mouse double-click and Space. Rows marked "N/A" are skipped, and so are
    ''' "Completed" rows while CurrentStandBid_B_Flag is "1", except category 19.
    ''' </summary>
    Private Sub DataGrid_DoubleClick(ByVal datagrid As DataGridView)
        datagrid.Cursor = Cursors.WaitCursor

        If datagrid.Name = "ServiceCategoryDataGridView" Then
            If Me.ServiceCategoryDataGridView(1, Me.ServiceCategoryDataGridView.CurrentRow.Index).Value = "N/A" Or _
                (Me.ServiceCategoryDataGridView(1, Me.ServiceCategoryDataGridView.CurrentRow.Index).Value = "Completed" And _
                    CurrentStandBid_B_Flag = "1" And Not CurrentServiceCategory = 19) Then
                Me.ServiceCategoryDataGridView.Cursor = Cursors.Default
                Exit Sub
            End If

            ' Zero-pads the category to two digits so it matches the codes in BeginPBPDataEntry: 7
            ' becomes "B07" and 12 becomes "B12".
            If CurrentServiceCategory > 9 Then
                BeginPBPDataEntry("B" + Trim(Str(CurrentServiceCategory)))
            Else
                BeginPBPDataEntry("B0" + Trim(Str(CurrentServiceCategory)))
            End If
        ElseIf datagrid.Name = "PlanDataGridView" Then
            BeginPBPDataEntry("A")
        End If

        ' Re-reads SAPI after entry, since entry is given AccessOptions and may leave UsingSAPI
        ' changed.
        AccessOptions.UsingSAPI = My.Settings.SAPI

        Me.Focus()
        datagrid.Cursor = Cursors.Default
    End Sub

    Private Sub DataGridView_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles ServiceCategoryDataGridView.CellMouseDoubleClick, _
        PlanDataGridView.CellMouseDoubleClick
        DataGrid_DoubleClick(CType(sender, DataGridView))
    End Sub

    Private Sub DataGridView_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ServiceCategoryDataGridView.KeyPress, _
        PlanDataGridView.KeyPress
        ' Space acts as a double-click on the current row.
        If e.KeyChar = Chr(Keys.Space) Then
            DataGrid_DoubleClick(CType(sender, DataGridView))
        End If
    End Sub

    ''' <summary>
    ''' Drops the highlight when the grid loses focus; CurrentServiceCategory keeps its last value.
    ''' </summary>
    Private Sub ServiceCategoryDataGridView_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ServiceCategoryDataGridView.LostFocus
        ServiceCategoryDataGridView.ClearSelection()
    End Sub

    ''' <summary>
    ''' Errors such as a missing current row are ignored, so the handler never interrupts the grid.
    ''' </summary>
    Private Sub ServiceCategoryDataGridView_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ServiceCategoryDataGridView.SelectionChanged
        On Error Resume Next

        ' Category changes are ignored while the form, a contract or a plan is loading. The number
        ' is taken from the first two characters of column 0; for example "07 ..." gives 7.
        If PerformingInitialLoad = False And PerformingContractLoad = False And PerformingPlanLoad = False Then
            CurrentServiceCategory = Val(Mid(Me.ServiceCategoryDataGridView(0, Me.ServiceCategoryDataGridView.CurrentRow.Index).Value, 1, 2))
        End If

        ' For "N/A" rows the button states are left as they were.
        If Me.ServiceCategoryDataGridView(1, Me.ServiceCategoryDataGridView.CurrentRow.Index).Value = "N/A" Then
            Exit Sub
        End If

        EnableDisableButtons()
    End Sub


    ''' <summary>
    ''' The C, D and RX buttons follow the same pattern as the grids: wait cursor, entry for a fixed
    ''' section, SAPI resync, then focus and cursor restored.
    ''' </summary>
    Private Sub CEditButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CEditButton.Click
        Me.CEditButton.Cursor = Cursors.WaitCursor

        BeginPBPDataEntry("C")

        AccessOptions.UsingSAPI = My.Settings.SAPI

        Me.Focus()
        Me.CEditButton.Cursor = Cursors.Default
    End Sub

    Private Sub DEditButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DEditButton.Click
        Me.DEditButton.Cursor = Cursors.WaitCursor

        BeginPBPDataEntry("D")

        AccessOptions.UsingSAPI = My.Settings.SAPI

        Me.Focus()
        Me.DEditButton.Cursor = Cursors.Default
    End Sub

    Private Sub RxEditButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RxEditButton.Click
        Me.RxEditButton.Cursor = Cursors.WaitCursor

        BeginPBPDataEntry("RX")

        AccessOptions.UsingSAPI = My.Settings.SAPI

        Me.Focus()
        Me.RxEditButton.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' The toolstrip is hidden exactly when UsingSAPI is on.
    ''' </summary>
    Private Sub HideButtons()
        If AccessOptions.UsingSAPI = True Then
            ToolStrip1.Visible = False
        Else
            ToolStrip1.Visible = True
        End If
    End Sub

#End Region

End Class
