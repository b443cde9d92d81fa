' Runs a form that copies chosen benefit sections from one source plan into one or more
' destination plans in a background worker. FillListBoxes loads the plans into two list boxes and
' two parallel collections. Selection handlers load the source plan's options, and
' EnableDisableCopy turns each step and section checkbox on or off from those options.
' btnCopyPlan_Click checks the choices and calls ValidCopy, which tests each target against the
' source and deselects targets that cannot receive the copy. It then starts BackgroundWorker1. The
' worker marks the targets in use while ExecutePlanCopy runs, and the completion handler clears
' that mark and reloads both lists.
Imports Softrams.AccessHelper
Imports System.ComponentModel
Imports PBP2022.Transaction
Public Class frmPlanCopy

    ''' <summary>
    ''' One Section B subcategory row. Name is the trimmed list title and is also the dictionary
    ''' key. StatusVar, from its ninth character on, gives the suffix of the "SECTION_B" plan option
    ''' that decides whether the subcategory is offered.
    ''' </summary>
    Private Structure clsSectBSubCat
        Public Name As String
        Public ScreenSet As String
        Public StatusVar As String
    End Structure
    ''' <summary>
    ''' Keyed by subcategory Name. LoadSectionBSubCats fills it when the form loads, and
    ''' EnableDisableCopy reads it to rebuild lstBSubCat for the selected source plan.
    ''' </summary>
    Private SectionBSubCategories As Dictionary(Of String, clsSectBSubCat)
    ''' <summary>
    ''' Kept in the same order as lstFrom, so list index i matches collection item i + 1 because a
    ''' VB Collection starts at 1. Items are keyed by QID.
    ''' </summary>
    Private FROMPlanSet As Collection ' Collection of clsPlan objects
    ''' <summary>
    ''' Kept in the same order as lstTo, so lstTo index i matches item i + 1. Items are keyed by
    ''' QID.
    ''' </summary>
    Private TOPlanSet As Collection ' Collection of clsPlan objects
    ''' <summary>
    ''' Options of the destination plan being checked. ValidCopy reloads it for each selected target
    ''' in turn.
    ''' </summary>
    Private locToPlanOptions As Collection 'Plan Options collection
    ''' <summary>
    ''' Options of the current source plan. lstFrom_SelectedValueChanged loads it, and
    ''' EnableDisableCopy, ValidCopy and the copy arguments read it.
    ''' </summary>
    Private locFromPlanOptions As Collection

    ''' <summary>
    ''' List index of the current source plan, or -1 for none. IsSamePlan and ValidCopy read the
    ''' source row through this index, not through lstFrom.SelectedIndex.
    ''' </summary>
    Private LastSourceIndex As Integer = -1
    Private LastDestIndex As Integer = -1 'the ItemIndex of the last Destination in the Listbox with the Target Plans
    ''' <summary>
    ''' Quoted, comma-separated list of target QIDs. DoWork builds it and RunWorkerCompleted uses it
    ''' to clear the in-use mark on those same rows, so the two handlers share it across threads in
    ''' that order.
    ''' </summary>
    Private qidstr As String = ""
    ''' <summary>
    ''' Rebuilds both plan lists and their parallel collections from one PBP and PBPMRX join. Any
    ''' row whose isinuse flag is "*" is skipped, so plans marked in use by a running copy do not
    ''' appear in either list.
    ''' </summary>
    Private Sub FillListBoxes()

        Dim motmp As String
        Dim recs As DataSet
        Dim rec As DataRow
        Dim a As Integer
        Dim plancreationstatus As String
        Dim plan As clsPlan

        ' Fresh collections keep the collection positions aligned with the list indexes, which
        ' start again at 0 after the Clear calls below.
        TOPlanSet = Nothing
        FROMPlanSet = Nothing

        TOPlanSet = New Collection

        FROMPlanSet = New Collection

        On Error GoTo errhand

        'Fill listboxes
        lstFrom.Items.Clear()
        lstTo.Items.Clear()

        recs = OpenRecordset("SELECT A.*, b.mrx_drug_ben_yn, b.MRX_BENEFIT_TYPE " _
                             & "from PBP A, PBPMRX B " _
                             & "WHERE a.qid = b.qid " _
                             & "and a.pbp_a_plan_type NOT IN ('30') ORDER BY a.qid", PBPDataConn)

        ' Each row can land in the source list, the destination list, both or neither. A row is
        ' added to a collection only when it is added to the matching list box, which keeps index
        ' i in step with item i + 1.
        For a = 0 To CInt(recs.Tables("BASE").Rows.Count - 1)
            rec = recs.Tables("BASE").Rows(a)
            ' Status codes "1" to "4" become text. Any other code gives Nothing, and that text
            ' still goes into the list line.
            plancreationstatus = Get_Status_A(Trim(rec("status_a") & Nothing))
            plan = Nothing
            plan = New clsPlan(recs.Tables("BASE").Rows(a))
            ' Appending Nothing forces a string result, so a null column reads as text instead of
            ' failing the assignment or comparison.
            plan.PartD_Type = rec("MRX_BENEFIT_TYPE") & Nothing
            If rec("isinuse") & Nothing = "*" Then GoTo 200

            ' A plan is offered as a source only if its status is not "New" and it either has an
            ' enrollee type (PlanCovCrit) or its plan type is found in the string "20;29;30;32".
            If plancreationstatus <> "New" And (Trim(plan.PlanCovCrit) <> Nothing _
            Or InStr("20;29;30;32", plan.PlanType) > 0) Then
                ' Each list line is ContractID, four spaces, PlanID, four spaces, characters 9 to
                ' 11 of the QID, four spaces, then the status. IsSamePlan and ValidCopy read this
                ' text back by fixed position. For a five-character contract "ABCDE" and plan
                ' "001", the contract is at 1 to 5, the plan at 10 to 12 and the segment at 17 to
                ' 19.
                lstFrom.Items.Add(plan.ContractID & Space(4) & plan.PlanID & Space(4) _
                    & Mid(CStr(rec("qid")), 9, 3) & Space(4) & plancreationstatus)
                ' Collection.Add raises an error on a duplicate QID key, which would jump to
                ' errhand and stop filling the lists.
                FROMPlanSet.Add(plan, plan.QID)
            End If

            ' A plan can be a destination if the user has access level "S", the plan is assigned
            ' to the current user, or the plan has no assigned user.
            If CurrentUserAccessLevel = "S" Or CurrentUser = plan.PlanAssignedUser Or plan.PlanAssignedUser = Nothing Then
                lstTo.Items.Add(plan.ContractID & Space(4) & plan.PlanID & Space(4) _
                    & Mid(CStr(rec("qid")), 9, 3) & Space(4) & plancreationstatus)
                TOPlanSet.Add(plan, plan.QID)
            End If
200:
            rec = Nothing
        Next

        ' Clearing both selections puts EnableDisableCopy into its "nothing selected" branch on
        ' the next call.
        lstFrom.SelectedIndex = -1
        lstTo.SelectedIndex = -1

        lstFrom.Enabled = True
        lstTo.Enabled = True


        recs.Dispose()

        Exit Sub

errhand:

        ' On any failure the lists keep whatever rows were added before the error, and the
        ' collections stay aligned with them.
        MsgBox("An error occurred in frmCopyPlan.FillListboxes.  Please see your System Administrator." & vbNewLine & vbNewLine _
               & "Error is:  " & Err.Description)
        If Not recs Is Nothing Then
            recs.Dispose()
        End If


    End Sub ' FillListBoxes

    ''' <summary>
    ''' Drops the form's plan collections and option sets when the form closes, then lets pending
    ''' window messages run.
    ''' </summary>
    Private Sub frmPlanCopy_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        TOPlanSet = Nothing
        FROMPlanSet = Nothing

        SectionBSubCategories = Nothing

        locFromPlanOptions = Nothing
        locToPlanOptions = Nothing
        Application.DoEvents()
    End Sub

    Private Sub frmPlanCopy_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        ' Opens the help page for copying a plan within the current year, relative to the parent
        ' form.
        GetGeneralHelpNew(Me.ParentForm, "Documents/copyplanwithinthecurrentyear.htm")
    End Sub

    ''' <summary>
    ''' Order matters here: the plan lists and the user list are filled first, then the Section B
    ''' dictionary, and then EnableDisableCopy(False) runs. With no selection, that call disables
    ''' every step except Step 1.
    ''' </summary>
    Private Sub frmPlanCopy_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim pbpusers As DataSet = Nothing

        FillListBoxes()

        pbpusers = GetPBPUsers()
        LoadUsers(pbpusers)
        pbpusers.Dispose()


        ' The selection mode decides how the user picks several destinations. MultiSimple toggles
        ' each clicked item, and MultiExtended uses Shift and Ctrl clicks.
        If AccessOptions.UsingSAPI Then lstTo.SelectionMode = SelectionMode.MultiSimple Else lstTo.SelectionMode = SelectionMode.MultiExtended

        'Need to load Section B Subcategories collection

        LoadSectionBSubCats()

        ' At first every subcategory is listed. EnableDisableCopy later cuts the list down to the
        ' ones the selected source plan enables.
        For Each key As String In SectionBSubCategories.Keys

            lstBSubCat.Items.Add(key)

        Next


        EnableDisableCopy(False)
    End Sub

    ''' <summary>
    ''' Fills SectionBSubCategories and leaves the result in that field, which the callers read.
    ''' With On Error Resume Next, a row whose Name is already a key fails on Add and is skipped, so
    ''' the first row with a given title wins.
    ''' </summary>
    Private Function LoadSectionBSubCats() As Dictionary(Of String, clsSectBSubCat)

        On Error Resume Next


        SectionBSubCategories = Nothing

        SectionBSubCategories = New Dictionary(Of String, clsSectBSubCat)

        Dim recs As DataSet = basPBPShare.GetSectionBCatNames()
        Dim rec As DataRow

        Dim lrec As clsSectBSubCat

        For i = 0 To CInt(recs.Tables("BASE").Rows.Count - 1)

            rec = recs.Tables("BASE").Rows(i)

            ' Resetting the structure clears all three fields before the next row is read.
            lrec = Nothing

            lrec.Name = Trim(rec("listtitle") & Nothing)
            lrec.ScreenSet = Trim(rec("ScreenSetName") & Nothing)
            lrec.StatusVar = Trim(rec("StatusVar") & Nothing)

            SectionBSubCategories.Add(lrec.Name, lrec)

            lrec = Nothing

            rec = Nothing

        Next

        recs.Dispose()

    End Function

    ''' <summary>
    ''' Central enable and disable routine that every selection and checkbox handler calls. Pass
    ''' True only when the source plan or the first destination has just changed. That rebuilds the
    ''' section checkboxes and the Section B list from locFromPlanOptions and clears any subcategory
    ''' choices. Pass False to keep the user's section choices and only refresh the dependent
    ''' controls.
    ''' </summary>
    Private Sub EnableDisableCopy(ByVal SourcePlanChanged As Boolean)

        On Error Resume Next

        Dim a As Integer
        Dim aBChecked As Boolean
        Dim PHASEB_VAR As String


        aBChecked = False

        ' If either list has no selection, everything is reset. Every section is unchecked and
        ' disabled, subcategory selections are cleared, and the user choice goes back to "specific
        ' user" with the combo disabled.
        If lstFrom.SelectedItems.Count = 0 Or lstTo.SelectedItems.Count = 0 Then
            'Some form of not selected
            gbStep1.Enabled = True
            gbStep2.Enabled = False
            gbStep3.Enabled = False
            gbStep4.Enabled = False

            chkSectionA.Enabled = False
            chkSectionA.Checked = False
            chkSectionB.Enabled = False
            chkSectionB.Checked = False
            lblSectionC.Enabled = False
            chkSectionC_OON.Enabled = False
            chkSectionC_OON.Checked = False
            chkSectionC_POS.Enabled = False
            chkSectionC_POS.Checked = False
            chkSectionC_VT_US.Enabled = False
            chkSectionC_VT_US.Checked = False
            chkSectionD.Enabled = False
            chkSectionD.Checked = False
            chkSectionRx.Enabled = False
            chkSectionRx.Checked = False
            chkRx_VBID.Enabled = False
            chkRx_VBID.Checked = False
            lstBSubCat.Enabled = False
            btnSelectAll.Enabled = False
            CmdClearrAll.Enabled = False

            For a = 0 To CInt(lstBSubCat.Items.Count - 1)
                lstBSubCat.SetSelected(a, False)
            Next
            rbSourceUser.Enabled = False
            rbSpecificUser.Enabled = False
            rbSpecificUser.Checked = True
            cbUsers.Enabled = False
            rbTargetUser.Enabled = False

            btnCopyPlan.Enabled = False
            btnClose.Enabled = True

        ElseIf lstFrom.SelectedItems.Count > 0 And lstTo.SelectedItems.Count > 0 Then
            ' The True branch is reached only when both lists have a selection. A source selection
            ' always loads locFromPlanOptions first in lstFrom_SelectedValueChanged, so the
            ' options read below belong to the current source.
            If SourcePlanChanged Then
                gbStep2.Enabled = True
                gbStep3.Enabled = True

                rbSourceUser.Enabled = True
                rbSpecificUser.Enabled = True
                rbTargetUser.Enabled = True

                If rbSpecificUser.Checked Then cbUsers.Enabled = True

                'Check which sections the source plan enrollee type enables
                If locFromPlanOptions("Section_A") = 1 Then
                    ' Section A is offered only when the source option is 1 and the HPMS plan type
                    ' is not 29, 30 or 32. The semicolons around each code make this an exact
                    ' match, not a substring match.
                    If InStr(";29;30;32;", CStr(locFromPlanOptions("HPMS_Plan_Type"))) = 0 Then
                        chkSectionA.Enabled = True
                    End If
                Else
                    chkSectionA.Checked = False
                    chkSectionA.Enabled = False
                End If

                ' The Section B list is rebuilt with only the subcategories the source enables.
                ' For a StatusVar whose text from character 9 on is "12", the option key is
                ' "SECTION_B12", and the subcategory is listed when that option is 1.
                lstBSubCat.Items.Clear()
                aBChecked = False

                For Each key As String In SectionBSubCategories.Keys
                    PHASEB_VAR = Trim(Mid$(SectionBSubCategories(key).StatusVar, 9))

                    If locFromPlanOptions("SECTION_B" & PHASEB_VAR) = 1 Then
                        lstBSubCat.Items.Add(SectionBSubCategories(key).Name)
                        aBChecked = True
                    End If
                Next

                btnSelectAll.Text = "Select All"
                ' In both branches every subcategory starts unselected. Section B itself is
                ' enabled only when at least one subcategory qualified.
                If aBChecked Then
                    chkSectionB.Enabled = True
                    btnSelectAll.Enabled = False
                    CmdClearrAll.Enabled = False
                    For a = 0 To CInt(lstBSubCat.Items.Count - 1)
                        lstBSubCat.SetSelected(a, False)
                    Next
                Else
                    chkSectionB.Checked = False
                    chkSectionB.Enabled = False
                    btnSelectAll.Enabled = False
                    CmdClearrAll.Enabled = False
                    For a = 0 To CInt(lstBSubCat.Items.Count - 1)
                        lstBSubCat.SetSelected(a, False)
                    Next
                End If


                If locFromPlanOptions("Section_C_OON") = 1 Then
                    chkSectionC_OON.Enabled = True
                Else
                    chkSectionC_OON.Checked = False
                    chkSectionC_OON.Enabled = False
                End If

                If locFromPlanOptions("Section_C_POS") = 1 Then
                    chkSectionC_POS.Enabled = True
                Else
                    chkSectionC_POS.Checked = False
                    chkSectionC_POS.Enabled = False
                End If


                If locFromPlanOptions("Section_C_VT_US") = 1 Then
                    chkSectionC_VT_US.Enabled = True
                Else
                    chkSectionC_VT_US.Checked = False
                    chkSectionC_VT_US.Enabled = False
                End If

                ' The Section C label follows its three checkboxes and is disabled only when all
                ' three are disabled.
                If chkSectionC_OON.Enabled = False And chkSectionC_POS.Enabled = False And chkSectionC_VT_US.Enabled = False Then
                    lblSectionC.Enabled = False
                Else
                    lblSectionC.Enabled = True
                End If

                If locFromPlanOptions("Section_D") = 1 Then
                    chkSectionD.Enabled = True
                Else
                    chkSectionD.Checked = False
                    chkSectionD.Enabled = False
                End If

                If locFromPlanOptions("Section_RX") = 1 Then
                    chkSectionRx.Enabled = True
                Else
                    chkSectionRx.Checked = False
                    chkSectionRx.Enabled = False
                End If

                If locFromPlanOptions("VBID_INDICATOR") = 1 Then
                    chkRx_VBID.Enabled = True
                Else
                    chkRx_VBID.Checked = False
                    chkRx_VBID.Enabled = False
                End If

            End If

            ' This block runs on every call. The subcategory list and its Select All and Clear All
            ' buttons are usable only while Section B is checked, and unchecking Section B clears
            ' every subcategory selection.
            If chkSectionB.Checked = False Then
                lstBSubCat.Enabled = False
                btnSelectAll.Enabled = False
                CmdClearrAll.Enabled = False
                For a = 0 To CInt(lstBSubCat.Items.Count - 1)
                    lstBSubCat.SetSelected(a, False)
                Next
            Else
                lstBSubCat.Enabled = True
                btnSelectAll.Enabled = True
                CmdClearrAll.Enabled = True
            End If

            If gbStep2.Enabled And chkSectionB.Checked And lstBSubCat.SelectedItems.Count() = 0 Then
            End If

            'Prevent selection of Source plan in Dest box
            Dim locIsSame As Boolean

            ' Every selected destination is compared with the source row at LastSourceIndex. A
            ' match is deselected, so the source plan can never also be a destination.
            For a = 0 To CInt(lstTo.Items.Count - 1)
                If lstTo.GetSelected(a) Then
                    locIsSame = IsSamePlan(LastSourceIndex, a)
                    If locIsSame Then
                        lstTo.SetSelected(a, False)
                    End If
                End If
            Next

        End If

        ' Step 4 and the Copy button follow the final selection state, which includes any
        ' destination just deselected above.
        If lstTo.SelectedItems.Count = 0 Or lstFrom.SelectedItems.Count = 0 Then
            gbStep4.Enabled = False
            btnCopyPlan.Enabled = False
        Else
            gbStep4.Enabled = True
            btnCopyPlan.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Compares the source row lsi and destination row ldi by rebuilding a QID from each list
    ''' line's fixed columns: contract at 1 to 5, plan at 10 to 12, segment at 17 to 19, trimmed. On
    ''' a match it beeps, shows a message and returns True.
    ''' </summary>
    Private Function IsSamePlan(ByVal lsi As Integer, ByVal ldi As Integer) As Boolean

        On Error Resume Next

        Dim isSame As Boolean = False

        Dim locQid1 As String
        Dim locQid2 As String

        Dim locContractNum1 As String
        Dim locPlanNum1 As String
        Dim locSegmentID1 As String

        Dim locContractNum2 As String
        Dim locPlanNum2 As String
        Dim locSegmentID2 As String

        locContractNum1 = Mid$(lstFrom.Items(lsi).ToString(), 1, 5)
        locPlanNum1 = Mid$(lstFrom.Items(lsi).ToString(), 10, 3)
        locSegmentID1 = Trim(Mid$(lstFrom.Items(lsi).ToString(), 17, 3) & "")


        locQid1 = FormatQID(locContractNum1, locPlanNum1, locSegmentID1)

        locContractNum2 = Mid$(lstTo.Items(ldi).ToString(), 1, 5)
        locPlanNum2 = Mid$(lstTo.Items(ldi).ToString(), 10, 3)
        locSegmentID2 = Trim(Mid$(lstTo.Items(ldi).ToString(), 17, 3) & "")

        locQid2 = FormatQID(locContractNum2, locPlanNum2, locSegmentID2)

        If locQid1 = locQid2 Then
            isSame = True
            Beep()
            MsgBox("The Source plan and a Destination plan, Contract  " & locContractNum2 & " Plan " & locPlanNum2 & ", Segment " & locSegmentID2 & ", may not be the same.")
        End If


        Return isSame


    End Function

    ''' <summary>
    ''' Every section checkbox re-runs EnableDisableCopy with False, so toggling Section B enables
    ''' or clears the subcategory list without rebuilding the checkboxes.
    ''' </summary>
    Private Sub CheckBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSectionC_POS.Click, chkSectionA.Click, chkSectionB.Click, chkSectionC_OON.Click, chkSectionC_VT_US.Click, chkSectionD.Click, chkSectionRx.Click, chkRx_VBID.Click
        EnableDisableCopy(False)
    End Sub

    ''' <summary>
    ''' The button has two roles. While a copy runs its caption is "Cancel" and it asks the worker
    ''' to stop. Otherwise it checks the form, runs ValidCopy, builds clsPlanCopyArgs and starts the
    ''' worker.
    ''' </summary>
    Private Sub btnCopyPlan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyPlan.Click

        On Error GoTo errhand

        Dim localPlanCopyArgs As clsPlanCopyArgs
        Dim a As Integer
        Dim b As Integer

        Dim errormsg As String

        If btnCopyPlan.Text = "Cancel" Then
            ' CancelAsync only sets a request that the running work must check. The form state is
            ' fully restored in RunWorkerCompleted, which re-enables the steps and the Close
            ' button.
            BackgroundWorker1.CancelAsync()

            ToolStripStatusLabel1.Text = "Copy Progress:"
            ToolStripProgressBar1.Value = 0

            gbStep1.Enabled = True
            gbStep2.Enabled = False
            gbStep3.Enabled = False

            btnCopyPlan.Text = "Go Copy"
            btnCopyPlan.Enabled = False

            btnClose.Enabled = False

            Exit Sub
        End If

        ' From here on the handler uses Resume Next instead of errhand, so a failing step is
        ' skipped and the next one runs.
        On Error Resume Next

        localPlanCopyArgs = Nothing

        If lstFrom.SelectedItems.Count = 0 Then
            MsgBox("A 'FROM' plan must be selected in Step 1.")
            Exit Sub
        End If

        If lstTo.SelectedItems.Count = 0 Then
            MsgBox("A 'TO' plan must be selected in Step 1.")
            Exit Sub
        End If

        ' The checks run in order and the first one that fails shows its message and stops.
        ' ValidCopy runs only after all the simple form checks pass.
        If gbStep2.Enabled And chkSectionB.Checked And lstBSubCat.SelectedItems.Count() = 0 Then
            MsgBox("At least one Section B Subcategory must be selected in Step 2.")
            Exit Sub
        End If

        If Not chkSectionA.Checked And
            Not chkSectionB.Checked And
            Not chkSectionC_OON.Checked And
            Not chkSectionD.Checked And
            Not chkSectionRx.Checked And
            Not chkSectionC_POS.Checked And
            Not chkSectionC_VT_US.Checked And
            Not chkRx_VBID.Checked Then

            MsgBox("At least one Copy Type option must be selected in Step 2.")
            Exit Sub
        End If

        ' ValidCopy may deselect destinations that fail its checks and returns False whenever it
        ' finds any error. The user must then press the button again with the remaining targets.
        If Not ValidCopy() Then
            Exit Sub
        End If

        'All is well

        localPlanCopyArgs = New clsPlanCopyArgs()

        ' Each section adds two entries under the same key. SectsSelected holds whether the box is
        ' checked. SectsAvailable holds whether it is checked or at least enabled for this source.
        ' A checked box is therefore always also available.
        With localPlanCopyArgs

            .SectsSelected = New Collection
            .SectsAvailable = New Collection

            If chkSectionA.Checked Then
                .SectsSelected.Add(True, "SECT_A")
                .SectsAvailable.Add(True, "SECT_A")

            Else
                .SectsSelected.Add(False, "SECT_A")
                If chkSectionA.Enabled Then
                    .SectsAvailable.Add(True, "SECT_A")
                Else
                    .SectsAvailable.Add(False, "SECT_A")
                End If
            End If

            If chkSectionB.Checked Then
                .SectsSelected.Add(True, "SECT_B")
                .SectsAvailable.Add(True, "SECT_B")
            Else
                .SectsSelected.Add(False, "SECT_B")
                If chkSectionB.Enabled Then
                    .SectsAvailable.Add(True, "SECT_B")
                Else
                    .SectsAvailable.Add(False, "SECT_B")
                End If
            End If

            If chkSectionC_OON.Checked Then
                .SectsSelected.Add(True, "SECT_C_OON")
                .SectsAvailable.Add(True, "SECT_C_OON")
            Else
                .SectsSelected.Add(False, "SECT_C_OON")
                If chkSectionC_OON.Enabled Then
                    .SectsAvailable.Add(True, "SECT_C_OON")
                Else
                    .SectsAvailable.Add(False, "SECT_C_OON")
                End If
            End If

            If chkSectionC_POS.Checked Then
                .SectsSelected.Add(True, "SECT_C_POS")
                .SectsAvailable.Add(True, "SECT_C_POS")
            Else
                .SectsSelected.Add(False, "SECT_C_POS")
                If chkSectionC_POS.Enabled Then
                    .SectsAvailable.Add(True, "SECT_C_POS")
                Else
                    .SectsAvailable.Add(False, "SECT_C_POS")
                End If
            End If

            If chkSectionC_VT_US.Checked Then
                .SectsSelected.Add(True, "SECT_C_VT_US")
                .SectsAvailable.Add(True, "SECT_C_VT_US")
            Else
                .SectsSelected.Add(False, "SECT_C_VT_US")
                If chkSectionC_VT_US.Enabled Then
                    .SectsAvailable.Add(True, "SECT_C_VT_US")
                Else
                    .SectsAvailable.Add(False, "SECT_C_VT_US")
                End If
            End If

            If chkSectionD.Checked Then
                .SectsSelected.Add(True, "SECT_D")
                .SectsAvailable.Add(True, "SECT_D")
            Else
                .SectsSelected.Add(False, "SECT_D")
                If chkSectionD.Enabled Then
                    .SectsAvailable.Add(True, "SECT_D")
                Else
                    .SectsAvailable.Add(False, "SECT_D")
                End If
            End If

            If chkSectionRx.Checked Then
                .SectsSelected.Add(True, "SECT_RX")
                .SectsAvailable.Add(True, "SECT_RX")
            Else
                .SectsSelected.Add(False, "SECT_RX")
                If chkSectionRx.Enabled Then
                    .SectsAvailable.Add(True, "SECT_RX")
                Else
                    .SectsAvailable.Add(False, "SECT_RX")
                End If
            End If

            If chkRx_VBID.Checked Then
                .SectsSelected.Add(True, "SECT_RX_VBID")
                .SectsAvailable.Add(True, "SECT_RX_VBID")
            Else
                .SectsSelected.Add(False, "SECT_RX_VBID")

                If chkRx_VBID.Enabled Then
                    .SectsAvailable.Add(True, "SECT_RX_VBID")
                Else
                    .SectsAvailable.Add(False, "SECT_RX_VBID")
                End If

            End If

            ' Each selected subcategory adds its first two characters and a semicolon. Names
            ' starting "01" and "05" give "01;05;".
            .BCatsSelected = Nothing
            If chkSectionB.Checked Then
                For a = 0 To CInt(lstBSubCat.Items.Count - 1)
                    If lstBSubCat.GetSelected(a) Then
                        .BCatsSelected = .BCatsSelected & Mid$(lstBSubCat.Items(a).ToString(), 1, 2) & ";"
                    End If
                Next
            End If

            .FROMPlanOptions = locFromPlanOptions

            ' The source plan comes from the current list selection. Because the list and the
            ' collection are aligned, index 3 maps to collection item 4.
            .FROMPlanInfo = FROMPlanSet(lstFrom.SelectedIndex + 1)

            ' Only the selected destinations go into the argument's own collection, keyed by QID.
            ' TOPlanInfo is used only as a temporary holder while each one is added.
            .TOPlanSet = New Collection
            For a = 0 To CInt(lstTo.Items.Count - 1)
                If lstTo.GetSelected(a) Then
                    .TOPlanInfo = TOPlanSet(a + 1)
                    .TOPlanSet.Add(.TOPlanInfo, .TOPlanInfo.QID)
                    .TOPlanInfo = Nothing
                End If
            Next

            ' Keeping the source user leaves TargetUser empty. A specific user takes the trimmed
            ' combo text, and stops here with a message if none is picked, before the worker
            ' starts. The third choice clears both.
            If rbSourceUser.Checked Then
                .KeepSourceUser = True
                .TargetUser = Nothing
            ElseIf rbSpecificUser.Checked Then
                If cbUsers.SelectedItem Is Nothing Then
                    MsgBox("A user must be selected in Step 3.")
                    Exit Sub
                End If
                .KeepSourceUser = False
                .TargetUser = Trim(cbUsers.SelectedItem.ToString)
            Else
                .KeepSourceUser = False
                .TargetUser = Nothing
            End If
            ' Steps 1 to 3 and the Close button stay disabled until RunWorkerCompleted turns them
            ' back on.
            gbStep1.Enabled = False
            gbStep2.Enabled = False
            gbStep3.Enabled = False
            btnClose.Enabled = False

            btnCopyPlan.Text = "Cancel"

            BackgroundWorker1.RunWorkerAsync(localPlanCopyArgs)

        End With

        localPlanCopyArgs = Nothing

        Exit Sub


errhand:

        ' When ShowErrors is off, the error is skipped silently and the next line runs.
        If ShowErrors Then
            MsgBox(Err.Description)
        Else
            Resume Next
        End If


    End Sub

    Private Sub lstBSubCat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstBSubCat.Click
        EnableDisableCopy(False)
    End Sub

    ''' <summary>
    ''' Checks each selected destination against the source for every checked section and collects
    ''' messages in errorcol. It returns True only when no check fails. On any failure it lists the
    ''' messages and deselects targets whose dropDelete flag was set, then returns False.
    ''' </summary>
    Private Function ValidCopy() As Boolean
        On Error GoTo errhand

        Dim errorcol As Collection 'col of clsError's
        Dim toplancol As Collection
        Dim a As Integer
        Dim b As Integer
        Dim fromqid As String
        Dim fromcontract As String
        Dim fromplan As String
        Dim fromsegment As String

        Dim toqid As String
        Dim tocontract As String 'only 1
        Dim toplan As String 'only 1
        Dim tosegment As String 'only 1
        Dim mo As Object

        Dim ISD As Boolean
        Dim ISD_SRC As Boolean
        Dim ISD_DST As Boolean

        Dim plantypeDesc As String = Nothing

        ' dropDelete is indexed from 1 by the order of the selected targets. Slot 0 is unused. A
        ' True flag means the target is deselected after the error list is shown. Some checks add
        ' an error without setting the flag, so such a target stays selected while the copy is
        ' still blocked.
        Dim dropDelete() As Boolean
        Dim DropDeleteCnt As Integer = 0

        Dim locFROMOONDCnt As String = ""
        Dim locTOOONDCnt As String = ""


        ReDim Preserve dropDelete(DropDeleteCnt)

        errorcol = New Collection

        ValidCopy = False

        ' The source row comes from LastSourceIndex, which lstFrom_SelectedValueChanged keeps in
        ' step with the list selection.
        a = LastSourceIndex

        fromcontract = Mid$(lstFrom.Items(a).ToString(), 1, 5)
        fromplan = Mid$(lstFrom.Items(a).ToString(), 10, 3)
        fromsegment = Trim(Mid$(lstFrom.Items(a).ToString(), 17, 3) & "")


        fromqid = FormatQID(fromcontract, fromplan, fromsegment)

        For b = 0 To CInt(lstTo.Items.Count - 1)
            If lstTo.GetSelected(b) Then
                ' The counter and the array grow together, so dropDelete(DropDeleteCnt) is the
                ' flag for the current target. The same counting is repeated after the loop to map
                ' each flag back to its list row.
                DropDeleteCnt = DropDeleteCnt + 1
                ReDim Preserve dropDelete(DropDeleteCnt)
                tocontract = Mid$(lstTo.Items(b).ToString(), 1, 5)
                toplan = Mid$(lstTo.Items(b).ToString(), 10, 3)
                tosegment = Trim(Mid$(lstTo.Items(b).ToString(), 17, 3) & "")

                toqid = FormatQID(tocontract, toplan, tosegment)


                ' A target already open by another user is reported as an error, but it is not
                ' flagged for deselection.
                If PlanIsInUse(toqid) Then
                    Fill_Warn_Array(toplancol, toqid, "Plan cannot be copied because it is currently open (in use) by another user" _
                                    & " (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                End If

                locToPlanOptions = Nothing
                ' Destination options are reloaded for each target, so every option comparison
                ' below uses this target's own values.
                locToPlanOptions = LoadPlanOptions(CType(TOPlanSet(b + 1), clsPlan))

                If chkSectionA.Checked = True Then

                    If locFromPlanOptions("section_a") <> locToPlanOptions("section_a") Then
                        Fill_Warn_Array(toplancol, toqid, "Section A is not enabled for both the source plan and this destination" _
                                        & " plan (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                    End If

                    'Add enrollee type check
                    Dim lto As Object
                    lto = TOPlanSet(b + 1)
                    ' When the source enrollee type is "2", Section A cannot go to a target whose
                    ' SpecialNeedsFlag is "1" or whose plan type is "31". These errors do not
                    ' deselect the target.
                    If FROMPlanSet(lstFrom.SelectedIndex + 1).PlanCovCrit = "2" And
                        Trim(lto.SpecialNeedsFlag) = "1" Then
                        Fill_Warn_Array(toplancol, toqid, "Section A cannot be copied when the source plan enrollee type is Part B Only" _
                                        & " and the destination plan is a Special Needs Plan (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                    End If

                    If FROMPlanSet(lstFrom.SelectedIndex + 1).PlanCovCrit = "2" And
                        TOPlanSet(b + 1).Plantype = "31" Then
                        Fill_Warn_Array(toplancol, toqid, "Section A cannot be copied when the source plan enrollee type is Part B Only" _
                                        & " and the destination plan type is a Regional PPO Plan (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                    End If

                    lto = Nothing

                Else

                    ' Without Section A, a target with no enrollee type can receive nothing,
                    ' unless its plan type is 29, 30, 32 or 20.
                    If TOPlanSet(b + 1).PlanCovCrit = Nothing And InStr(";29;30;32;20;", TOPlanSet(b + 1).Plantype) = 0 Then
                        Fill_Warn_Array(toplancol, toqid, "Since Section A is not checked and the enrollee type has not been specified for the target plan, nothing can be copied" _
                                        & " (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                    End If

                End If

                If chkSectionB.Checked = True Then

                    'Steps to determine if there are any VBID subcategories selected
                    Dim vbidSubCatChecked As Boolean
                    Dim k As Integer

                    ' vbidSubCatChecked is True only when exactly one subcategory is selected and
                    ' its text contains "VBID". The standard-bid check below allows only that
                    ' case.
                    If lstBSubCat.SelectedItems.Count = 1 AndAlso lstBSubCat.SelectedItem.ToString.Contains("VBID") Then
                        k = 1
                    Else
                        k = 0
                    End If

                    vbidSubCatChecked = CBool(k)
                    'End VBID subcategory checks

                    For k = 0 To CInt(lstBSubCat.Items.Count - 1)
                        ' The option key comes from the first two characters of the item. For "05
                        ' ...", Val gives 5, Str gives " 5", and Trim gives "5", so the key is
                        ' "section_b5" and the leading zero is dropped.
                        If lstBSubCat.GetSelected(k) Then

                            If locFromPlanOptions("section_b" & Trim(Str(Val(Mid$(lstBSubCat.Items(k).ToString(), 1, 2))))) <> locToPlanOptions("section_b" & Trim(Str(Val(Mid$(lstBSubCat.Items(k).ToString(), 1, 2))))) Then
                                Fill_Warn_Array(toplancol, toqid, "Section B-" & Trim(Str(Val(Mid$(lstBSubCat.Items(k).ToString(), 1, 2)))) & " is not enabled for both the source plan and this destination" _
                                                & " plan (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                                dropDelete(DropDeleteCnt) = True

                            End If


                        End If
                    Next

                    Dim lto As Object
                    lto = TOPlanSet(b + 1)

                    'Prevent Partial B copy if B3 enrolled, single B only
                    If lstBSubCat.Items.Count >= 2 Then
                        ' When the list has at least two items and either of the first two is
                        ' selected, the enrollee types must match, unless the target's type is
                        ' blank.
                        If FROMPlanSet(lstFrom.SelectedIndex + 1).PlanCovCrit <> lto.PlanCovCrit And
                            Trim(lto.PlanCovCrit) <> Nothing And
                            (lstBSubCat.GetSelected(0) Or lstBSubCat.GetSelected(1)) Then
                            Fill_Warn_Array(toplancol, toqid, "The Plan Benefit Enrollee Type selections specified in Section A for " & fromcontract & ", " & fromplan & " and " _
                                            & tocontract & ", " & toplan & " plans do not match.  The Section B Copy function cannot be performed.", "ERROR", errorcol, "FROM_COPY_PLAN")
                            dropDelete(DropDeleteCnt) = True
                        End If
                    End If

                    lto = Nothing

                    ' A mismatched Section B standard bid deselects the target. A target whose
                    ' standard bid is "1" is rejected unless only the VBID subcategory is being
                    ' copied, but that error does not deselect it.
                    If FROMPlanSet(lstFrom.SelectedIndex + 1).StandardBid_B <> TOPlanSet(b + 1).StandardBid_B Then
                        Fill_Warn_Array(toplancol, toqid, "The Section B Standard Bid Type selections specified in Section A for " & fromcontract & ", " & fromplan & " and " _
                                    & tocontract & ", " & toplan & " plans do not match.  The Section B Copy function cannot be performed.", "ERROR", errorcol, "FROM_COPY_PLAN")
                        dropDelete(DropDeleteCnt) = True
                        ' if the target plan's standard bid is 1 and the user is trying to copy any section B data not on the PLAN screen CAN'T DO
                    ElseIf TOPlanSet(b + 1).StandardBid_B = "1" And vbidSubCatChecked = False Then
                        Fill_Warn_Array(toplancol, toqid, "Data cannot be copied to Section B for plan " & tocontract & ", " & toplan & " because it has been indicated as having a Standard Bid." _
                                        & " In order to copy data to Section B, please change the Standard Bid selection in Section A.", "ERROR", errorcol, "FROM_COPY_PLAN")
                    End If
                End If

                If chkSectionC_OON.Checked Or chkSectionC_POS.Checked Or chkSectionC_VT_US.Checked = True Then

                    ' The Section C standard bid test runs once if any of the three C boxes is
                    ' checked. After it, each checked C part must have its option equal in both
                    ' plans.
                    If FROMPlanSet(lstFrom.SelectedIndex + 1).StandardBid_C <> TOPlanSet(b + 1).StandardBid_C Then
                        Fill_Warn_Array(toplancol, toqid, "The Section C Standard Bid Type selections specified in Section A for " & fromcontract & ", " & fromplan & " and " _
                                    & tocontract & ", " & toplan & " plans do not match.  The Section C Copy function cannot be performed.", "ERROR", errorcol, "FROM_COPY_PLAN")
                        dropDelete(DropDeleteCnt) = True
                        ' if the target plan's standard bid is 1 and the user is trying to copy any section C data not on the PLAN screen CAN'T DO
                    ElseIf TOPlanSet(b + 1).StandardBid_C = "1" Then
                        Fill_Warn_Array(toplancol, toqid, "Data cannot be copied to Section C for plan " & tocontract & ", " & toplan & " because it has been indicated as having a Standard Bid." _
                                        & " In order to copy data to Section C, please change the Standard Bid selection in Section A.", "ERROR", errorcol, "FROM_COPY_PLAN")
                    End If

                End If

                If chkSectionC_OON.Checked = True Then
                    If locFromPlanOptions("section_c_oon") <> locToPlanOptions("section_c_oon") Then
                        Fill_Warn_Array(toplancol, toqid, "Section C - OON is not enabled for both the source plan and this destination" _
                                        & " plan (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                        dropDelete(DropDeleteCnt) = True
                    End If
                End If
                If chkSectionC_POS.Checked = True Then
                    If locFromPlanOptions("section_c_pos") <> locToPlanOptions("section_c_pos") Then
                        Fill_Warn_Array(toplancol, toqid, "Section C - POS is not enabled for both the source plan and this destination" _
                                        & " plan (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                        dropDelete(DropDeleteCnt) = True
                    End If
                End If

                If chkSectionC_VT_US.Checked = True Then
                    If locFromPlanOptions("section_c_vt_us") <> locToPlanOptions("section_c_vt_us") Then
                        Fill_Warn_Array(toplancol, toqid, "Section C - VT - US is not enabled for both the source plan and this destination" _
                                        & " plan (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                        dropDelete(DropDeleteCnt) = True
                    End If
                End If

                If chkSectionD.Checked = True Then

                    If locFromPlanOptions("section_d") <> locToPlanOptions("section_d") Then
                        Fill_Warn_Array(toplancol, toqid, "Section D is not enabled for both the source plan and this destination" _
                                        & " plan (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                        dropDelete(DropDeleteCnt) = True
                    End If

                    ' For Section D, a standard bid present on both plans but different is a type
                    ' mismatch. A standard bid present on only one plan means the plan types are
                    ' incompatible. Equal values of "1" on the target block the copy without
                    ' deselecting it.
                    If FROMPlanSet(lstFrom.SelectedIndex + 1).StandardBid_D <> TOPlanSet(b + 1).StandardBid_D Then

                        If FROMPlanSet(lstFrom.SelectedIndex + 1).StandardBid_D <> Nothing And TOPlanSet(b + 1).StandardBid_D <> Nothing Then
                            Fill_Warn_Array(toplancol, toqid, "The Section D Standard Bid Type selections specified in Section A for " & fromcontract & ", " & fromplan & " and " _
                                        & tocontract & ", " & toplan & " plans do not match.  The Section D Copy function cannot be performed.", "ERROR", errorcol, "FROM_COPY_PLAN")
                            dropDelete(DropDeleteCnt) = True

                        Else

                            If (FROMPlanSet(lstFrom.SelectedIndex + 1).StandardBid_D = Nothing And TOPlanSet(b + 1).StandardBid_D <> Nothing) Or
                                (FROMPlanSet(lstFrom.SelectedIndex + 1).StandardBid_D <> Nothing And TOPlanSet(b + 1).StandardBid_D = Nothing) Then
                                Fill_Warn_Array(toplancol, toqid, "Section D cannot be copied between these two plans types, " & fromcontract & ", " & fromplan & " and " _
                                        & tocontract & ", " & toplan & ".  The Section D Copy function cannot be performed.", "ERROR", errorcol, "FROM_COPY_PLAN")
                                dropDelete(DropDeleteCnt) = True

                            End If

                        End If


                        ' if the target plan's standard bid is 1 and the user is trying to copy any section D data not on the PLAN screen CAN'T DO
                    ElseIf TOPlanSet(b + 1).StandardBid_D = "1" Then
                        Fill_Warn_Array(toplancol, toqid, "Data cannot be copied to Section D for plan " & tocontract & ", " & toplan & " because it has been indicated as having a Standard Bid." _
                                        & " In order to copy data to Section D, please change the Standard Bid selection in Section A.", "ERROR", errorcol, "FROM_COPY_PLAN")
                    End If
                End If

                If chkSectionRx.Checked Then

                    If locFromPlanOptions("section_rx") <> locToPlanOptions("section_rx") Then
                        Fill_Warn_Array(toplancol, toqid, "Section Rx is not enabled for both the source plan and this destination " _
                                        & "plan (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                        dropDelete(DropDeleteCnt) = True
                    End If

                    ' Rx benefit type codes "1" to "4" pick the option suffixes def_std, act_eq,
                    ' bas_alt and enh_alt. Code "2" compares "rx_act_eq" in both plans. The check
                    ' runs only when the source has a Part D type.
                    If FROMPlanSet(lstFrom.SelectedIndex + 1).PartD_Type <> Nothing Then
                        mo = FROMPlanSet(lstFrom.SelectedIndex + 1).PartD_Type
                        If mo = "1" Then
                            plantypeDesc = "def_std"
                        ElseIf mo = "2" Then
                            plantypeDesc = "act_eq"
                        ElseIf mo = "3" Then
                            plantypeDesc = "bas_alt"
                        ElseIf mo = "4" Then
                            plantypeDesc = "enh_alt"
                        End If

                        If locFromPlanOptions("rx_" & plantypeDesc) <> locToPlanOptions("rx_" & plantypeDesc) Then
                            Fill_Warn_Array(toplancol, toqid, "The Section Rx benefit type for the source plan is not a valid benefit type for the destination plan" _
                                            & " (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                            dropDelete(DropDeleteCnt) = True
                        End If

                    End If
                End If
                If chkRx_VBID.Checked Then

                    ' Rx VBID needs matching section_rx and VBID_INDICATOR options in both plans.
                    ' If both match, Section Rx itself must also be checked.
                    If locFromPlanOptions("section_rx") <> locToPlanOptions("section_rx") _
                        Or locFromPlanOptions("VBID_INDICATOR") <> locToPlanOptions("VBID_INDICATOR") Then  'check to see if the destination plan is VBID-eligible

                        Fill_Warn_Array(toplancol, toqid, "Both the source plan and destination plan must be VBID-eligible in order to copy Rx VBID Data" _
                                        & " (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                        dropDelete(DropDeleteCnt) = True

                    ElseIf chkSectionRx.Checked = False Then
                        Fill_Warn_Array(toplancol, toqid, "Both Section Rx and Section Rx - VBID options must be selected in order to copy Rx VBID Data.",
                                        "ERROR", errorcol, "FROM_COPY_PLAN")
                        dropDelete(DropDeleteCnt) = True

                    End If
                End If

                'if the source plan is VBID-eligible and the destination plan is not, we cannot copy any data to section VBID
                For k = 0 To CInt(lstBSubCat.Items.Count - 1)
                    ' This loop reads whatever subcategories are selected. EnableDisableCopy
                    ' clears that selection whenever Section B is unchecked. A selected
                    ' subcategory whose number is 19 needs a VBID-eligible target when the source
                    ' is eligible, and cannot go to a target of type 18 or 19 from another source
                    ' type.
                    If lstBSubCat.GetSelected(k) Then
                        If Trim(Str(Val(Mid$(lstBSubCat.Items(k).ToString(), 1, 2)))) = "19" Then
                            If locFromPlanOptions("VBID_INDICATOR") = "1" And locToPlanOptions("VBID_INDICATOR") <> "1" Then
                                Fill_Warn_Array(toplancol, toqid, "The destination plan must be VBID-eligible when the source plan is VBID-eligible in order to copy Section 19 Data" _
                                        & " (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                                dropDelete(DropDeleteCnt) = True
                            End If
                            'Begin Check for Cost plan to Non-Cost plan prevent S19 copy

                            If InStr(";18;19;", TOPlanSet(b + 1).Plantype) > 0 And
                                InStr("18,19,", FROMPlanSet(lstFrom.SelectedIndex + 1).Plantype) = 0 Then

                                Fill_Warn_Array(toplancol, toqid, "Section 19 cannot be copied from the selected plan type to a Cost plan type" _
                                    & " (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                                dropDelete(DropDeleteCnt) = True
                            End If

                            'End: Check for Cost plan to Non-Cost plan prevent S19 copy

                        End If
                    End If
                Next

                'MMP check for MA only plan type
                If (locFromPlanOptions("HPMS_PLAN_TYPE") = "48" Or locFromPlanOptions("HPMS_PLAN_TYPE") = "49") _
                And locToPlanOptions("HPMS_PLAN_TYPE") <> "48" And locToPlanOptions("HPMS_PLAN_TYPE") <> "49" Then

                    ' Types 48 and 49 must be on both sides or neither. A copy from 48 or 49 into
                    ' another type fails, and so does the reverse.
                    Fill_Warn_Array(toplancol, toqid, "MMP Plans can only be copied to another MMP plan" _
                                    & " (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                    dropDelete(DropDeleteCnt) = True

                ElseIf locFromPlanOptions("HPMS_PLAN_TYPE") <> "48" And locFromPlanOptions("HPMS_PLAN_TYPE") <> "49" _
                And (locToPlanOptions("HPMS_PLAN_TYPE") = "48" Or locToPlanOptions("HPMS_PLAN_TYPE") = "49") Then

                    Fill_Warn_Array(toplancol, toqid, "Non-MMP Plans cannot copy to an MMP plan" _
                                    & " (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                    dropDelete(DropDeleteCnt) = True

                End If

                'CR12007 Code
                ISD = False
                ' The POS benefit-type comparison runs when C POS is copied without D, or when D
                ' is copied without C POS and both plans enable POS.
                If chkSectionC_POS.Checked = True And chkSectionD.Checked = False Then
                    ISD = True
                End If
                If chkSectionC_POS.Checked = False And chkSectionD.Checked = True Then
                    If locFromPlanOptions("section_c_pos") = "1" And locToPlanOptions("section_c_pos") = "1" Then
                        ISD = True
                    End If
                End If

                If ISD = True Then
                    ' Embedded quotes in each QID are doubled before it is placed in the SQL
                    ' literal. A mismatch is an error but does not deselect the target.
                    locFROMOONDCnt = GetValuefromDB("select PBP_C_POS_BENDESC_AMO from PBPC where qid='" & Replace(fromqid, "'", "''") & "'", PBPDataConn, "PBP_C_POS_BENDESC_AMO")
                    locTOOONDCnt = GetValuefromDB("select PBP_C_POS_BENDESC_AMO from PBPC where qid='" & Replace(toqid, "'", "''") & "'", PBPDataConn, "PBP_C_POS_BENDESC_AMO")

                    If locFROMOONDCnt <> locTOOONDCnt Then
                        Fill_Warn_Array(toplancol, toqid, "The value for the Type of benefit for the POS option (Section C, POS - General - Base 1) must be the same" _
                                        & " when copying Section C POS or Section D separately (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                    End If

                End If

                'End of code for SPR 12007

                If chkSectionD.Checked = True Then
                    ' A plan counts here when its type is in the listed codes and its NetworkFlag
                    ' is not "2". The error fires only when the target counts and the source does
                    ' not, and it does not deselect the target.
                    ISD_SRC = False
                    ISD_DST = False

                    If InStr("04,38,31,09,40,41,08,44,47,", FROMPlanSet(lstFrom.SelectedIndex + 1).Plantype) > 0 And FROMPlanSet(lstFrom.SelectedIndex + 1).NetworkFlag <> "2" Then
                        ISD_SRC = True
                    End If

                    If InStr("04,38,31,09,40,41,08,44,47,", TOPlanSet(b + 1).Plantype) > 0 And TOPlanSet(b + 1).NetworkFlag <> "2" Then
                        ISD_DST = True
                    End If

                    If ISD_SRC <> ISD_DST _
                       Then
                        If ISD_DST = True Then
                            Fill_Warn_Array(toplancol, toqid, "Section D cannot be copied.  You cannot copy a plan that does not have D OON data to a" _
                                            & " section that may have D OON data (Contract " & tocontract & ", Plan " & toplan & ").", "ERROR", errorcol, "FROM_COPY_PLAN")
                        End If
                    End If
                End If

            End If

        Next


        ' The error list is shown modally before targets are deselected. The function then falls
        ' through to Exit Function, so it returns the False set at the start.
        If errorcol.Count > 0 Then

            Dim EL As New frmErrorList

            For a = 1 To errorcol.Count
                EL.lstErrors.Items.Add(errorcol(a).errorstring)
            Next

            EL.ShowDialog()
            EL.Dispose()

            DropDeleteCnt = 0
            For a = 0 To CInt(lstTo.Items.Count - 1)
                If lstTo.GetSelected(a) Then
                    DropDeleteCnt = DropDeleteCnt + 1
                    If dropDelete(DropDeleteCnt) Then
                        lstTo.SetSelected(a, False)
                    End If
                End If
            Next

        Else
            Return True
        End If

        Exit Function

errhand:

        MsgBox("Error in ValidCopy:  " & Err.Description)

        Return False
    End Function

    ''' <summary>
    ''' Selects every listed subcategory, then refreshes the dependent controls without rebuilding
    ''' the list.
    ''' </summary>
    Private Sub btnSelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelectAll.Click
        Dim a As Integer
        Dim locSel As Boolean
        locSel = True

        For a = 0 To CInt(lstBSubCat.Items.Count - 1)
            lstBSubCat.SetSelected(a, locSel)
        Next

        btnSelectAll.AccessibleName = btnSelectAll.Text

        EnableDisableCopy(False)

    End Sub

    Private Sub lstFrom_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFrom.GotFocus

    End Sub

    Private Sub lstFrom_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstFrom.MouseUp

    End Sub

    Private Sub lstFrom_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFrom.SelectedValueChanged
        'This Event handler is to prevent the Source plan from being a selected dest plan

        If lstFrom.SelectedIndex <> LastSourceIndex Then
            ' Runs only when the index really changes. The options must load before
            ' EnableDisableCopy(True) reads them, and LastSourceIndex must be set first because
            ' IsSamePlan and ValidCopy read the source row through it.
            locFromPlanOptions = Nothing
            locFromPlanOptions = LoadPlanOptions(CType(FROMPlanSet(lstFrom.SelectedIndex + 1), clsPlan))

            LastSourceIndex = lstFrom.SelectedIndex
            EnableDisableCopy(True)
        End If

    End Sub

    Private Sub lstTo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTo.GotFocus

    End Sub

    Private Sub lstTo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstTo.MouseUp

    End Sub

    Private Sub lstTo_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTo.SelectedValueChanged
        ' While LastDestIndex is -1, a destination change calls EnableDisableCopy(True), which
        ' rebuilds the Section B list and clears its selected categories; later changes keep them.
        If LastDestIndex = -1 Then
            EnableDisableCopy(True)
            LastDestIndex = lstTo.SelectedIndex
        Else
            EnableDisableCopy(False)
            LastDestIndex = lstTo.SelectedIndex
        End If

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It marks every target row's ISINUSE as "*" before the copy, so
    ''' FillListBoxes leaves those plans out until the completion handler clears the mark. The copy
    ''' result from ExecutePlanCopy becomes e.Result.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)

        qidstr = ""
        Dim a As Integer
        ' e.Argument is the clsPlanCopyArgs passed to RunWorkerAsync, reached here through late
        ' binding.
        Dim l As Integer = e.Argument.TOPlanSet.Count
        For a = 1 To l
            ' Each target's QID is quoted with embedded quotes doubled, then the trailing comma
            ' is cut, e.g. 'a','b', becomes 'a','b'.
            qidstr = qidstr & "'" & Replace(CStr(e.Argument.TOPlanSet(a).QID), "'", "''") & "',"
        Next
        ' With no targets the string stays empty and no rows are marked.
        If qidstr <> "" Then
            qidstr = Mid$(qidstr, 1, Len(qidstr) - 1)
            SaveSQLToDBRaw(PBPDataConn, "PBP", "qid in (" & qidstr & ")", "ISINUSE", "*")
        End If


        e.Result = ExecutePlanCopy(e.Argument, worker, e)

    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged

        On Error Resume Next

        ' ExecutePlanCopy reports progress. When it sends a message object, that text replaces the
        ' status label, and the percentage drives the progress bar.
        If e.UserState IsNot Nothing Then
            ToolStripStatusLabel1.Text = e.UserState.ToString()
        End If

        ToolStripProgressBar1.Value = e.ProgressPercentage

    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted

        On Error Resume Next

        If e.Cancelled Then
            'The user canceled the operation.
        Else
            'Operation completed/failed/interrupted
        End If

        ' The completion handler runs whether the copy finished, failed or was cancelled. It
        ' clears the in-use mark with the same QID list DoWork built, then empties the list so a
        ' later run starts fresh.
        If qidstr <> "" Then SaveSQLToDBRaw(PBPDataConn, "PBP", "qid in (" & qidstr & ")", "ISINUSE", Nothing)
        qidstr = ""
        ' Reloading the lists clears both selections, so the EnableDisableCopy(True) that follows
        ' takes its "nothing selected" branch and resets the section controls.
        FillListBoxes()

        EnableDisableCopy(True)

        ToolStripProgressBar1.Value = 0
        gbStep1.Enabled = True
        gbStep2.Enabled = True
        gbStep3.Enabled = True

        btnClose.Enabled = True
        btnClose.Focus()
        btnCopyPlan.Text = "Go Copy"

        ' Resetting both indexes makes the next source and destination picks behave like first
        ' selections, so the Section B list is rebuilt.
        LastSourceIndex = -1
        LastDestIndex = -1

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' fields_collection is released before the form closes.
        fields_collection = Nothing
        Close()
    End Sub

    ''' <summary>
    ''' Maps the plan status code to the text shown in both lists. Only "1" gives "New", which
    ''' FillListBoxes uses to keep a plan out of the source list.
    ''' </summary>
    Private Function Get_Status_A(ByVal status_code As String) As String
        On Error Resume Next
        If status_code = "1" Then
            Return "New"
        ElseIf status_code = "2" Then
            Return "Incomplete"
        ElseIf status_code = "3" Then
            Return "A Completed"
        ElseIf status_code = "4" Then
            Return "Plan Ready for Upload"
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Fills the user combo from the "username" column. It preselects the first entry that equals
    ''' My.Settings.LastUser when both are trimmed and upper-cased, so "jdoe " matches "JDOE".
    ''' </summary>
    Private Sub LoadUsers(ByRef locrecset As DataSet)

        cbUsers.Items.Clear()

        Dim i As Integer
        For i = 0 To CInt(locrecset.Tables("BASE").Rows.Count - 1)
            cbUsers.Items.Add(locrecset.Tables("BASE").Rows(i)("username").ToString())
        Next

        ' With no saved last user, the combo is left with no selection, and the copy button then
        ' asks for one if "specific user" is chosen.
        If My.Settings.LastUser <> Nothing Then
            For i = 0 To CInt(cbUsers.Items.Count - 1)
                If Trim(UCase(cbUsers.Items.Item(i).ToString())) = Trim(UCase(My.Settings.LastUser)) Then
                    cbUsers.SelectedIndex = i
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' The combo is enabled only when neither the source-user nor the target-user option is
    ''' checked, which leaves the specific-user option as the active one.
    ''' </summary>
    Private Sub rbTargetUser_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbTargetUser.CheckedChanged
        If rbSourceUser.Checked Or rbTargetUser.Checked Then
            cbUsers.Enabled = False
        Else
            cbUsers.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Shares the same rule as the target-user handler, so either radio change leaves the combo in
    ''' the same state.
    ''' </summary>
    Private Sub rbSourceUser_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSourceUser.CheckedChanged
        If rbSourceUser.Checked Or rbTargetUser.Checked Then
            cbUsers.Enabled = False
        Else
            cbUsers.Enabled = True
        End If
    End Sub


    'SPR 5798 - Cured re-enable of Select All and Clear All buttons
    Private Sub CmdClearAll_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdClearrAll.Click
        ' Deselects every subcategory, then refreshes the dependent controls without rebuilding
        ' the list.
        Dim a As Integer
        Dim locSel As Boolean
        locSel = False

        For a = 0 To CInt(lstBSubCat.Items.Count - 1)
            lstBSubCat.SetSelected(a, locSel)
        Next

        ' Copies the button caption into its accessible name, as the Select All handler does for
        ' its own button.
        sender.AccessibleName = sender.Text
        EnableDisableCopy(False)
    End Sub
End Class
