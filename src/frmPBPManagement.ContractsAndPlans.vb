' Runs the PBP management screen's three-step selection: a contract combo, a grid of that
' contract's plans, and a twenty-row Section B category grid with Section C, D and Rx buttons that
' show the chosen plan's statuses. Each loader queries the pbp table through
' Transaction.OpenRecordset and fills its control; the contract and plan loaders focus the
' requested item, or the first one when it is not found, and write their choice back through a
' ByRef argument into the shared Current* fields. A contract change reloads plans, then
' categories, standard bid flags and buttons. A plan change rebuilds the qid from contract, plan
' and padded segment, then repeats those last three steps. PerformingInitialLoad and
' PerformingContractLoad stop the selection handlers from reloading while a control is being
' refilled.
Partial Public Class frmPBPManagement
    Inherits System.Windows.Forms.Form

    Private Sub frmPBPManagement_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Every way of closing the form runs ExitPBP.
        ExitPBP()
    End Sub
    Private Sub frmPBPManagement_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        GetGeneralHelpNew(Me.ParentForm, "Documents/planbenefitpackagepbp.htm")
    End Sub
    Private Sub frmPBPManagement_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        ' Each accessible name starts with its group box caption, so a screen reader announces the
        ' step title followed by how to navigate the control.
        cbContract.AccessibleName = Step1GroupBox.Text & ", scroll up or down to select another contract"
        PlanDataGridView.AccessibleName = Step2GroupBox.Text & ", scroll up or down to select another plan, scroll right or left to listen to other plan properties"
        ServiceCategoryDataGridView.AccessibleName = Step3GroupBox1.Text & ", scroll up or down to select another Section B category, scroll right or left to listen to other category properties"

        RefreshScreen()
        mnuPatchHistoryReport.Visible = False


        ' Display a welcome message on the management screen.

        Const locVersionInfo As String = "2022.T1"

        Dim locReleaseLevel As String = ""

        ' The release level comes from the version constant: ".A" gives Alpha, ".B" gives Beta,
        ' and anything else gives Production. The constant here contains neither, so only the MOOP
        ' note below is shown.
        If locVersionInfo.Contains(".A") Then
            locReleaseLevel = "Alpha"
        Else
            If locVersionInfo.Contains(".B") Then
                locReleaseLevel = "Beta"
            Else
                locReleaseLevel = "Production"
            End If
        End If

        If locReleaseLevel <> "Production" Then
            FuOKMsgBox("Welcome to PBP " & locReleaseLevel & "! This is a pre-production version of the PBP and should be used solely for testing purposes." & doubleHardReturn & _
                       "Your PBP start-up folder is: " & Application.StartupPath)
        End If

        If locReleaseLevel = "Production" Then
            FuOKMsgBox("IMPORTANT NOTE: Part C maximum out-of-pocket (MOOP) limits and cost sharing standard validations in this plan benefit package software are subject to change.")
        End If

        If My.Settings.Ask508Options = True Then

            MessageBox.Show("The PBP Software contains certain features to improve 508-Accessibility such as screen reader software compatibility and informational pop-up messages. It is only recommended to enable these features if you are using a screen reader software to fill out the PBP software." & vbNewLine & vbNewLine & _
                           "To Enable the 508-Accessibility options:" & vbNewLine & vbNewLine & _
                             "From the PBP Management screen, press the Alt button so the cursor is on the File menu, then press the right arrow key to navigate to the Preferences menu. Once the cursor is on the Preferences menu, press the enter key to open the menu, and then press the down arrow key once to navigate to the Options selection. Press the enter button to open the Options selection. Press the space bar to Enable 508 Accessibility Options and then click the enter key to save the changes.", _
                            "PBP 508 Features", _
                            MessageBoxButtons.OK)

            ' The setting is cleared and saved at once, so the 508 notice appears only on the
            ' first load.
            My.Settings.Ask508Options = False
            My.Settings.Save()

        End If

        If My.Settings.NoPBPManagementInstructions = False Then

            MessageBox.Show("To begin data entry for a plan or category, double-click the left mouse button or press the space bar.", _
                            "PBP Management Screen Data Entry Instructions", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)

            ' Saving the flag straight away means the data entry hint is shown only once.
            My.Settings.NoPBPManagementInstructions = True

            My.Settings.Save()
        End If

    End Sub
    ''' <summary>
    ''' Fills the contract combo and selects a contract. On return, locSelContract holds the number
    ''' of the contract actually selected.
    ''' </summary>
    Private Sub LoadContracts(ByRef locSelContract As String)

        On Error GoTo ProcError

        Dim RecordValue As DataSet
        Dim indexcount3 As Integer, recordcount3 As Integer

        Dim indexKeep As Integer = 0
        indexcount3 = 0


        cbContract.Items.Clear()

        RecordValue = Transaction.OpenRecordset("SELECT DISTINCT pbp_a_contract_number, pbp_a_org_name" & _
                                                " FROM pbp" & _
                                                " ORDER BY pbp_a_contract_number", PBPDataConn, Nothing)

        If RecordValue.Tables("BASE").Rows.Count > 0 Then
            ' On a String, "= Nothing" is also true for an empty string, so an empty request
            ' selects the first contract as well.
            If locSelContract = Nothing Then
                locSelContract = RecordValue.Tables("BASE").Rows.Item(0).Item("pbp_a_contract_number")
            End If

            For recordcount3 = 0 To RecordValue.Tables("BASE").Rows.Count - 1
                With RecordValue.Tables("BASE").Rows.Item(recordcount3)
                    ' The item text begins with the contract number. The change handler takes its
                    ' first five characters as CurrentContract.
                    cbContract.Items.Add(.Item("pbp_a_contract_number") & " - " & .Item("pbp_a_org_name"))
                    ' The match ignores case. With no match, indexKeep stays at its initial 0,
                    ' the first contract, and the caller gets that contract's number.
                    If UCase(.Item("pbp_a_contract_number") & vbNullString) = UCase(locSelContract) Then
                        indexKeep = indexcount3
                    End If
                    indexcount3 = indexcount3 + 1
                End With
            Next

            ' The number written back is the one stored in the table. For example, a request of
            ' "h1234" that matches row "H1234" at index 1 returns "H1234".
            locSelContract = RecordValue.Tables("BASE").Rows.Item(indexKeep).Item("pbp_a_contract_number")
            ' Changing SelectedIndex raises SelectedValueChanged, so the plans load through that
            ' handler unless PerformingInitialLoad is set.
            cbContract.SelectedIndex = indexKeep
        End If

        RecordValue.Dispose()

        Exit Sub

ProcError:
        ' After an error the combo may be only partly filled.
        MsgBox(Err.Description)
        Exit Sub

    End Sub
    ''' <summary>
    ''' Fills the plan grid with every qid that starts with the contract number, and returns the
    ''' focused plan's qid through locSelPlan.
    ''' </summary>
    Private Sub LoadPlans(ByVal locSelContract As String, ByRef locSelPlan As String)


        On Error GoTo ProcError


        Dim RecordValue As DataSet
        Dim indexcount3 As Integer

        Dim indexKeep As Integer = -1
        Dim indexcount2 As Integer = 0

        ' An empty contract leaves the grid exactly as it was.
        If locSelContract = Nothing Then
            Exit Sub
        End If


        PlanDataGridView.Rows.Clear()

        ' Only the first five characters are used, with quotes doubled. For example, "H1234 - Org"
        ' gives WHERE qid LIKE 'H1234%'.
        RecordValue = Transaction.OpenRecordset("SELECT qid,pbp_a_plan_identifier,pbp_a_plan_name,pbp_a_segment_id,abstraid,isinuse,status_a" & _
                                        " FROM pbp" & _
                                                " WHERE qid LIKE '" & Replace(Mid(locSelContract, 1, 5), "'", "''") & "%'" & _
                                        " ORDER BY qid", PBPDataConn, Nothing)

        If RecordValue.Tables("BASE").Rows.Count > 0 Then
            If locSelPlan = Nothing Then
                locSelPlan = RecordValue.Tables("BASE").Rows.Item(0).Item("qid")
            End If

            For indexcount3 = 0 To RecordValue.Tables("BASE").Rows.Count - 1

                With RecordValue.Tables("BASE").Rows.Item(indexcount3)
                    PlanDataGridView.Rows.Add()

                    ' The grid was cleared, so indexcount2 always equals the loop index. The
                    ' selection handler depends on this column order: column 0 is the plan
                    ' identifier and column 2 is the segment.
                    PlanDataGridView.Rows(indexcount2).Cells(0).Value = .Item("pbp_a_plan_identifier") & vbNullString
                    PlanDataGridView.Rows(indexcount2).Cells(1).Value = .Item("pbp_a_plan_name") & vbNullString
                    PlanDataGridView.Rows(indexcount2).Cells(2).Value = .Item("pbp_a_segment_id") & vbNullString
                    PlanDataGridView.Rows(indexcount2).Cells(3).Value = .Item("abstraid") & vbNullString
                    PlanDataGridView.Rows(indexcount2).Cells(4).Value = .Item("isinuse") & vbNullString
                    PlanDataGridView.Rows(indexcount2).Cells(5).Value = Get_Status_A(.Item("status_a") & vbNullString)

                    ' A matching qid marks the row to focus.
                    If .Item("qid") = locSelPlan Then
                        indexKeep = indexcount2
                    End If
                    indexcount2 = indexcount2 + 1
                End With

            Next
            ' With no matching qid, the first plan is focused and its qid is written back.
            If indexKeep = -1 Then
                indexKeep = 0
                locSelPlan = RecordValue.Tables("BASE").Rows.Item(0).Item("qid")
            End If
        End If

        RecordValue.Dispose()

        On Error Resume Next
        ' The plan name cell of the chosen row is focused. With no rows, indexKeep is still -1,
        ' and the failed assignment is ignored under Resume Next.
        PlanDataGridView.CurrentCell = PlanDataGridView(1, indexKeep)

        Exit Sub

ProcError:
        MsgBox(Err.Description)
        Exit Sub
    End Sub


    Private Sub cbContract_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbContract.SelectedValueChanged


        On Error GoTo ProcError

        ' During the initial load nothing is reloaded here.
        If PerformingInitialLoad = True Then
        Else

            ' This flag must be set before LoadPlans. Clearing and refilling the plan grid raises
            ' SelectionChanged, and the handler skips its own reload while the flag is on. It is
            ' cleared after the flags and buttons are loaded, or when an error occurs.
            PerformingContractLoad = True

            ' Works only because each item text begins with the five-character contract number.
            CurrentContract = Mid(cbContract.SelectedItem.ToString, 1, 5)
            ' Emptying CurrentQID makes LoadPlans pick the first plan and write its qid back. The
            ' flags are cleared so that, if no row is found, none of the previous plan's flags
            ' remain.
            CurrentQID = vbNullString
            CurrentStandBid_B_Flag = vbNullString
            CurrentStandBid_C_Flag = vbNullString
            CurrentStandBid_D_Flag = vbNullString

            LoadPlans(CurrentContract, CurrentQID)

            ' CurrentServiceCategory is passed unchanged, so the same Section B category stays
            ' focused when the plan changes.
            LoadSectCatStatus(CurrentQID, CurrentServiceCategory)

            LoadStandardBidFlags(CurrentQID)

            EnableDisableButtons()

            PerformingContractLoad = False

        End If

        Exit Sub

ProcError:
        PerformingContractLoad = False
        MsgBox(Err.Description)
        Exit Sub

    End Sub
    Private Sub LoadSectCatStatus(ByVal locSelPlan As String, ByRef locSelCat As Integer)


        On Error GoTo ProcError

        Dim RecordValue As DataSet
        Dim indexcount2 As Integer
        Dim indexcount3 As Integer
        ' Row index 1 is the fallback, so a category outside 1 to 20 focuses the second row.
        Dim indexKeep As Integer = 1

        ' indexKeep will determine which record in the grid is placed on focus
        ' indexcount2 is the increment of the list of item in the grid


        indexcount2 = 0
        PerformingPlanLoad = True

        ServiceCategoryDataGridView.Rows.Clear()

        RecordValue = Transaction.OpenRecordset("SELECT " & GetStatusFields() & _
                                                " FROM pbp WHERE qid = '" & _
                                                Replace(locSelPlan, "'", "''") & "'", PBPDataConn, Nothing)

        If RecordValue.Tables("BASE").Rows.Count > 0 Then


            With RecordValue.Tables("BASE").Rows.Item(0)

                ' Zero means no category has been chosen yet. Category 1 is written back to the
                ' caller through ByRef.
                If locSelCat = 0 Then locSelCat = 1

                For indexcount3 = 1 To 20

                    ServiceCategoryDataGridView.Rows.Add()

                    ServiceCategoryDataGridView.Rows(indexcount2).Cells(0).Value = gaSectBCatNames(indexcount3)
                    ' Str puts a leading space before positive numbers, so Trim is needed. For
                    ' example, 7 gives " 7" and then "status_b7". The row index is one less than
                    ' the category, so category 3 sits in row 2.
                    ServiceCategoryDataGridView.Rows(indexcount2).Cells(1).Value = Get_Status_BCD(.Item("status_b" & (Trim(Str(indexcount3)))) & vbNullString)

                    If indexcount3 = locSelCat Then
                        indexKeep = indexcount2
                    End If

                    indexcount2 = indexcount2 + 1

                Next


                ' If the qid has no row, the category grid stays empty and these buttons keep the
                ' text from the previous plan.
                CEditButton.Text = "Section C - " & Get_Status_BCD(.Item("status_c") & vbNullString)
                Me.CEditButton.AccessibleName = "Section C - " & Get_Status_BCD(.Item("status_c") & vbNullString)
                DEditButton.Text = "Section D - " & Get_Status_BCD(.Item("status_d") & vbNullString)
                Me.DEditButton.AccessibleName = "Section D - " & Get_Status_BCD(.Item("status_d") & vbNullString)
                RxEditButton.Text = "Section Rx - " & Get_Status_BCD(.Item("status_rx") & vbNullString)
                Me.RxEditButton.AccessibleName = "Section Rx - " & Get_Status_BCD(.Item("status_rx") & vbNullString)

            End With
        End If

        RecordValue.Dispose()

        On Error Resume Next
        ' Setting CurrentCell fails when the grid is empty, and Resume Next ignores that error.
        ServiceCategoryDataGridView.CurrentCell = ServiceCategoryDataGridView(0, indexKeep)
        PerformingPlanLoad = False

        Exit Sub

ProcError:
        MsgBox(Err.Description)
        Exit Sub
    End Sub

    ' Load the Standard Bid yes/no flags

    Private Sub LoadStandardBidFlags(ByVal locSelPlan As String)

        On Error GoTo ProcError

        Dim RecordValue As DataSet

        ' Reads the plan's three FFS standard bid Y/N flags into the shared CurrentStandBid
        ' fields. A null value becomes an empty string.
        PerformingPlanLoad = True

        RecordValue = Transaction.OpenRecordset("SELECT PBP_A_FFS_BID_B_YN,PBP_A_FFS_BID_C_YN,PBP_A_FFS_BID_D_YN" & _
                                                " FROM pbp" & _
                                                " WHERE qid = '" & Replace(locSelPlan, "'", "''") & "'", PBPDataConn, Nothing)


        ' If no row matches, the flags keep whatever value they had before. The contract handler
        ' empties them first.
        If RecordValue.Tables("BASE").Rows.Count > 0 Then

            With RecordValue.Tables("BASE").Rows.Item(0)

                CurrentStandBid_B_Flag = .Item("PBP_A_FFS_BID_B_YN") & vbNullString
                CurrentStandBid_C_Flag = .Item("PBP_A_FFS_BID_C_YN") & vbNullString
                CurrentStandBid_D_Flag = .Item("PBP_A_FFS_BID_D_YN") & vbNullString

            End With
        End If

        RecordValue.Dispose()
        On Error Resume Next

        PerformingPlanLoad = False


        Exit Sub

ProcError:
        MsgBox(Err.Description)
        Exit Sub
    End Sub

    Private Sub PlanDataGridView_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PlanDataGridView.SelectionChanged

        On Error GoTo ProcError
        Dim buildQID As String = Nothing

        ' Both load flags mean a loader is refilling the grid, so its selection events are
        ' ignored.
        If PerformingInitialLoad = True Or PerformingContractLoad Then

            'Do not load anything

        Else

            PerformingPlanLoad = True

            ' When several plans are selected there is no single current plan, so the category
            ' grid and edit buttons are disabled.
            If PlanDataGridView.SelectedRows.Count > 1 Then

                ' With several plans selected there is no single current plan. CurrentQID,
                ' however, keeps its last value.
                CurrentPlan = vbNullString

                PlanDataGridView.Enabled = True
                ServiceCategoryDataGridView.Enabled = False
                CEditButton.Enabled = False
                DEditButton.Enabled = False
                RxEditButton.Enabled = False
                UploadButton.Enabled = False
                enabledbuttonbackimage()

            Else



                ' Column 0 holds the plan identifier. If there is no current row, this line errors
                ' and control goes to ProcError.
                CurrentPlan = PlanDataGridView.Item(0, PlanDataGridView.CurrentRow.Index).Value.ToString

                PlanDataGridView.Enabled = True
                ServiceCategoryDataGridView.Enabled = True
                CEditButton.Enabled = True
                DEditButton.Enabled = True
                RxEditButton.Enabled = True

                buildQID = Trim(PlanDataGridView.Item(2, PlanDataGridView.CurrentRow.Index).Value)
                ' The segment is left-padded to three characters: "1" becomes "001" and "12"
                ' becomes "012". Values of length 0 or 3 or more are left unchanged.
                Select Case Len(buildQID)
                    Case 1
                        buildQID = "00" & buildQID
                    Case 2
                        buildQID = "0" & buildQID
                End Select

                ' The qid is assembled from its parts rather than read from the grid. For example,
                ' contract "H1234", plan "001" and segment "2" give "H1234001002".
                CurrentQID = CurrentContract & CurrentPlan & buildQID
                LoadSectCatStatus(CurrentQID, CurrentServiceCategory)

                LoadStandardBidFlags(CurrentQID)


                EnableDisableButtons()

            End If

            PerformingPlanLoad = False

        End If 'Not performing initial load

        Exit Sub

ProcError:
        MsgBox(Err.Description)
        Exit Sub
    End Sub


End Class
