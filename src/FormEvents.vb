''' <summary>
''' Handles the data-entry form's events: keystroke filtering, form load, item entry, button clicks,
''' focus loss, exit and OK. On_Entry confirms an item, writes it to the variable collection and
''' then to the database, and runs enable/disable and derivation rules. Lost_Focus validates and
''' derives. ButtonClick adds or deletes entries in the form's list box for the optional
''' supplemental package buttons, runs the daily copay calculate and clear routines, and writes
''' per-tier day values picked in a dialog back to pbpmrx_t. Shared state lives in de_public
''' (current qid, screen title, selected option id, warning-popup flag) and in startDataEntryflag,
''' which is True only while ButtonClick validates.
''' </summary>
Module FormEvents
    Public Function KeyStrokeOK(ByVal the_character As String, ByVal item_name As String, ByVal varcollection As Collection) As Boolean
        Dim ok As Boolean
        ' Sentinel that survives only if the field-name lookup below fails, since On Error Resume
        ' Next skips a failed assignment and leaves the old value.
        Dim fieldname As String = "zebraskunk"

        ' Any lookup error (unknown item name, missing property) falls through to the next line
        ' instead of raising, so odd input usually ends in acceptance.
        On Error Resume Next
        ok = True

        If item_name = vbNullString Then Return True
        fieldname = varcollection(item_name).fieldname
        ' The lookup failed, so the item is unknown and the key is let through.
        If fieldname = "zebraskunk" Then Return True

        ' Only edit type 7 items are filtered; every other edit type accepts any key.
        If varcollection(item_name).edittype <> 7 Then
            Return ok
        End If

        ' Without a "." in the item's data format, only backspace (8) and the digits 0-9 (48-57)
        ' pass.
        If InStr(varcollection(item_name).dataformat, ".") <= 0 Then 'edit text 7 fields
            'no decimal point
            If Asc(the_character) = 8 Or (Asc(the_character) >= 48 And Asc(the_character) <= 57) Then
                Return ok
            Else
                'not number, reject
                ok = False
            End If
        Else
            'decimal point in input, could be an amount
            If Asc(the_character) = 8 Or Asc(the_character) = 46 Or (Asc(the_character) >= 48 And Asc(the_character) <= 57) Then
                If InStr(varcollection(item_name).Value, ".") > 0 Then 'already have one.
                    If the_character = "." Then
                        ok = False 'reject duplicate decimals
                    End If
                End If
            Else
                'not decimal or number, reject
                ok = False
            End If
        End If
        KeyStrokeOK = ok
    End Function

    ''' <summary>
    ''' Sets pubcancel to True, centers the form on its screen, and clears the screen id and action
    ''' handed back to the caller.
    ''' </summary>
    Public Sub Loadform_event(ByVal inform As frmdataentry,
                                  ByRef pubcancel As Boolean,
                                  ByRef screens_id As String,
                                  ByRef screens_action As String)
        pubcancel = True

        CenterForm(inform)

        screens_id = Nothing
        screens_action = Nothing
    End Sub

    ''' <summary>
    ''' Centers using the bounds of the screen that holds the form: a 1920 by 1080 screen and an 800
    ''' by 600 form give Left 560 and Top 240.
    ''' </summary>
    Public Sub CenterForm(ByVal TheForm As System.Windows.Forms.Form)
        ' Set the form's location.
        Dim screen_size As Rectangle
        screen_size = Screen.GetBounds(TheForm)
        TheForm.Left =
            CInt((screen_size.Width - TheForm.Width) / 2)
        TheForm.Top =
            CInt((screen_size.Height - TheForm.Height) / 2)
    End Sub

    ''' <summary>
    ''' Order matters: the item is saved to Varcollection first, because the database save reads its
    ''' value back from the collection; enable/disable and derivation rules then run on the updated
    ''' value.
    ''' </summary>
    Public Sub On_Entry(ByVal item_value As String,
                            ByVal item_number As String,
                            ByVal item_name As String,
                            ByRef Varcollection As Collection,
                            ByRef Rulecollection As PublicDeclares.RuleCollection,
                            ByRef Controlcollection As PublicDeclares.ControlCollection,
                        ByVal NextButton As Control,
                        ByVal NextMenu As MenuItem)

        If item_name = vbNullString Then Return
        Dim Length_Controlcollection2_counter As Integer
        Dim confirm_answer As String

        'Check if the intent was to have NO SELECTED RADIO buttons.
        If (Varcollection(item_name).edittype = 1 Or Varcollection(item_name).edittype = 2 Or Varcollection(item_name).edittype = 3) And Varcollection(item_name).svreadonly = False Then
            For Length_Controlcollection2_counter = 0 To Controlcollection(item_name).Count - 1
                If TypeOf Controlcollection(item_name)(Length_Controlcollection2_counter) Is RadioButton Then
                    If (DirectCast(Controlcollection(item_name)(Length_Controlcollection2_counter), RadioButton)).Checked = True Then
                        DirectCast(Controlcollection(item_name)(Length_Controlcollection2_counter), RadioButton).TabStop = True 'Ok you are good.
                    Else
                        DirectCast(Controlcollection(item_name)(Length_Controlcollection2_counter), RadioButton).TabStop = False
                    End If
                End If
            Next
        End If

        confirm_answer = vbNullString

        ' Nothing is saved or derived unless ConfirmItem returns True; confirm_answer is passed in
        ' empty and may come back set.
        If ManageVars.ConfirmItem(item_value, item_number, item_name, Varcollection, Controlcollection, confirm_answer) = True Then
            Dim ok As [Boolean] = True

            If confirm_answer <> vbNullString Then
                ' A "Y" answer enables both the Next button and the Next menu item; any other
                ' answer leaves them as they are.
                If confirm_answer = "Y" Then
                    NextButton.Enabled = True
                    NextMenu.Enabled = True
                End If
            End If

            SaveItemData.Save_Item_to_Collection(item_value,
                                           item_number,
                                           item_name,
                                           Varcollection)

            SaveData.Save_Item_To_Database(
                Varcollection(item_name).value,
                de_public.public_de_dataconn,
                item_name,
                Varcollection,
                 de_public.public_de_overridetable,
                de_public.public_de_qid
                )

            EnableDisable.Enable_Disable_Item(item_name, Varcollection, Rulecollection, Controlcollection)
            RunDerived.Run_Derive_After_Item_Entry(item_name, Varcollection, Rulecollection, Controlcollection)
        End If

    End Sub

    ''' <summary>
    ''' Dispatches on item_name: the two option-supplemental buttons, the MRX calculate and clear
    ''' copay buttons, and the MRX auto-populate buttons get their own handling; any other name
    ''' shows the item's help.
    ''' </summary>
    Public Sub ButtonClick(ByRef cmbgoto As System.Windows.Forms.ComboBox,
                           ByVal theindex As Integer,
                              ByVal item_name As String,
                              ByRef Varcollection As Collection,
                              ByRef inform As Form,
                              ByRef Rulecollection As PublicDeclares.RuleCollection,
                              ByVal Incontrol As Control)

        Dim ibuttonctr As Integer = 0
        Dim mybuttonlist As ListBox
        Dim itemCtr As Integer = 0
        Dim ix As Integer = 0
        Dim newItemName As String = Nothing

        If item_name = vbNullString Then Return 'Then get out, don't validate.

        If item_name = "PBP_D_OPT_SUP_ADD_LBL" Or item_name = "PBP_D_OPT_SUP_DELETE_LBL" Then
            de_public.have_displayed_warning_popup = False
            de_public.public_de_OPTID = Nothing

            ' The first ListBox on the form is the package list; for a delete, its selected item's
            ' first three characters become the option id (for example "004 - Dental" gives "004"
            ' and ix 4).
            For ibuttonctr = 0 To inform.Controls.Count - 1
                If (
                    inform.Controls.Item(ibuttonctr).GetType() Is GetType(System.Windows.Forms.ListBox)) Then
                    mybuttonlist = CType(inform.Controls.Item(ibuttonctr), System.Windows.Forms.ListBox)

                    If item_name = "PBP_D_OPT_SUP_DELETE_LBL" Then
                        If mybuttonlist.SelectedIndex >= 0 Then
                            de_public.public_de_OPTID = Mid(CStr(mybuttonlist.SelectedItem), 1, 3)
                            ix = CInt(Val(de_public.public_de_OPTID))
                        ElseIf mybuttonlist.SelectedIndex < 0 Then
                            ' Nothing selected for a delete: the user is told to pick a package
                            ' and the method returns before any validation.
                            Share.MsgBox("Please highlight the Optional Supplemental Package you would like to Delete and then click on the Delete Package button.")
                            Exit Sub
                        End If
                    End If
                    Exit For
                End If
            Next

            startDataEntryflag = True
            ' When Validate_Item returns True, focus goes back to the button and the list is left
            ' alone; the list is only changed on the False branch.
            If ValidateFire.Validate_Item(cmbgoto, theindex, item_name, Varcollection, Rulecollection) Then
                Incontrol.Focus()
                startDataEntryflag = False
            Else
                startDataEntryflag = True

                ' ibuttonctr still holds the index where the first scan stopped, which is the list
                ' box when one was found.
                inform.Controls.Item(ibuttonctr).Focus()
                For ibuttonctr = 0 To inform.Controls.Count - 1
                    If (
                        inform.Controls.Item(ibuttonctr).GetType() Is GetType(System.Windows.Forms.ListBox)) Then
                        ' public_de_OPTID was cleared before validation and the add path does not
                        ' set it in the first scan, so a value here came from the validation call;
                        ' the new entry is appended and selected.
                        If item_name = "PBP_D_OPT_SUP_ADD_LBL" And de_public.public_de_OPTID <> Nothing Then
                            mybuttonlist = CType(inform.Controls.Item(ibuttonctr), System.Windows.Forms.ListBox)

                            mybuttonlist.Items.Add(de_public.public_de_OPTID & " - New Package")
                            mybuttonlist.SelectedIndex = mybuttonlist.Items.Count - 1
                            mybuttonlist.Refresh()
                            Exit For
                        End If
                        If item_name = "PBP_D_OPT_SUP_DELETE_LBL" Then
                            mybuttonlist = CType(inform.Controls.Item(ibuttonctr), System.Windows.Forms.ListBox)
                            ' The selected package is removed, then every remaining entry numbered
                            ' above the removed one is shifted down by one so the three-digit
                            ' numbers stay contiguous.
                            mybuttonlist.Items.RemoveAt(mybuttonlist.SelectedIndex)

                            For itemCtr = 0 To mybuttonlist.Items.Count - 1
                                If itemCtr <> mybuttonlist.SelectedIndex Then
                                    newItemName = mybuttonlist.Items(itemCtr).ToString()

                                    If Val(Mid(newItemName, 1, 3)) > ix Then
                                        ' Renumbering keeps three-digit zero padding: with ix 3,
                                        ' "005 - Vision" becomes "004 - Vision".
                                        newItemName = Right("000" & (Val(Mid(newItemName, 1, 3)) - 1), 3) & Mid(newItemName, 4)
                                        mybuttonlist.Items(itemCtr) = newItemName
                                    End If
                                End If
                            Next

                            mybuttonlist.Refresh()
                            Exit For
                        End If
                    End If
                Next
                item_name = "PBP_D_OPT_SUP_LIST_LBL"
                startDataEntryflag = False
            End If
        ElseIf item_name = "MRX_CALCULATE_DAILY_COPAY_LBL_RO_1" Then
            ' Screens whose title contains "VBID" in any letter case use the VBID variants, which
            ' also take the current qid.
            If Not UCase(de_public.public_screentitle).Contains("VBID") Then
                basPBPgroups.CalculateDailyCopay(de_public.public_screentitle, inform)
            Else
                basPBPgroups.CalculateDailyCopay_VBID(de_public.public_screentitle, de_public.public_de_qid, inform)
            End If
        ElseIf item_name = "MRX_CLEAR_DAILY_COPAY_LBL_RO_1" Then
            If Not UCase(de_public.public_screentitle).Contains("VBID") Then
                basPBPgroups.ClearDailyCopay(de_public.public_screentitle, inform)
            Else
                basPBPgroups.ClearDailyCopay_VBID(de_public.public_screentitle, inform)
            End If
        ElseIf item_name.StartsWith("MRX_AUTOPOP_LOC_SUP_LBL") Then
            ' The dialog's arrDays is read from index 1 in both dimensions; a cell of -1 means no
            ' value was entered for that location and day.
            Using frmDays As New frmCalcDailyCopay
            frmDays.QID = de_public.public_de_qid
            Dim dlgResult As DialogResult = frmDays.ShowDialog()
            If dlgResult = DialogResult.OK Then
                Dim anyDays As Boolean = False
                For locIdx As Integer = 1 To CInt(frmDays.arrDays.GetLongLength(0) - 1)
                    For dayIdx As Integer = 1 To CInt(frmDays.arrDays.GetLongLength(1) - 1)
                        If frmDays.arrDays(locIdx, dayIdx) <> -1 Then anyDays = True
                    Next
                Next
                ' If every cell is -1, nothing is queried or written.
                If Not anyDays Then Return

                Dim tierTypeId As Integer = 1
                ' The qid is taken as text, and any single quote is doubled before it goes into
                ' the SQL literals.
                Dim qidValue As String = (de_public.public_de_qid & "").Replace("'", "''")
                Dim strSQL As String = "select qid, mrx_tier_type_id, mrx_tier_id, mrx_tier_label_list," & vbCrLf &
                    "                    mrx_tier_locat_rstd," & vbCrLf &
                    "                    mrx_tier_locat_rsplt," & vbCrLf &
                    "                    mrx_tier_locat_mostd," & vbCrLf &
                    "                    mrx_tier_locat_mosplt," & vbCrLf &
                    "                    mrx_tier_locat_oon," & vbCrLf &
                    "                    mrx_tier_locat_ltc" & vbCrLf &
                    "                    FROM pbpmrx_t" & vbCrLf &
                    "                    WHERE qid = '" & qidValue & "'" & vbCrLf &
                    "                    AND mrx_tier_type_id = '" & CStr(tierTypeId) & "'"
                Dim dsTiers As DataSet = Transaction.OpenRecordset(strSQL, basPBPShare.PBPDataConn, Nothing)
                Dim dtTiers As DataTable = dsTiers.Tables(0)
                ' Both lists keep an empty string at index 0 so that location index 1 to 6 picks
                ' its locat column and field template directly.
                Dim locatColumns As New List(Of String) From {"", "mrx_tier_locat_rstd", "mrx_tier_locat_rsplt", "mrx_tier_locat_mostd", "mrx_tier_locat_mosplt", "mrx_tier_locat_oon", "mrx_tier_locat_ltc"}
                Dim fieldTemplates As New List(Of String) From {"", "mrx_tier_rstd_#m_num", "mrx_tier_rsplt_#m_num", "mrx_tier_mostd_#m_num", "mrx_tier_mosplt_#m_num", "mrx_tier_oonp_#m_num", "mrx_tier_ltcp_#m"}
                Dim anyUpdated As Boolean = False

                For Each row As DataRow In dtTiers.Rows
                    Dim updates As New Dictionary(Of String, String)
                    For locIdx As Integer = 1 To CInt(frmDays.arrDays.GetLongLength(0) - 1)
                        For dayIdx As Integer = 1 To CInt(frmDays.arrDays.GetLongLength(1) - 1)
                            If frmDays.arrDays(locIdx, dayIdx) <> -1 Then
                                Dim dayEnabled As Boolean = IsDayCellEnabled(row, locatColumns(locIdx), dayIdx)
                                If dayEnabled Then
                                    ' "#" in the template becomes the day index: location 1, day 2
                                    ' gives "mrx_tier_rstd_2m_num".
                                    Dim fieldName As String = fieldTemplates(locIdx).Replace("#", CStr(dayIdx))
                                    ' The first value set for a field wins; later duplicates are
                                    ' not added.
                                    If Not updates.Keys.Contains(fieldName) Then updates.Add(fieldName, CStr(frmDays.arrDays(locIdx, dayIdx)))
                                End If
                                ' Location 5, day 4 also sets mrx_tier_oonp_othnumn when the
                                ' tier's oon location string starts with "1", whether or not day 4
                                ' itself is enabled.
                                If locIdx = 5 AndAlso dayIdx = 4 Then
                                    If row("mrx_tier_locat_oon") & "" <> "" Then
                                        If row("mrx_tier_locat_oon").Substring(0, 1) = "1" Then
                                            If Not updates.Keys.Contains("mrx_tier_oonp_othnumn") Then updates.Add("mrx_tier_oonp_othnumn", CStr(frmDays.arrDays(locIdx, dayIdx)))
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                    ' One UPDATE per tier row, built only from fields that have a value; tiers
                    ' with no enabled, entered days are not touched.
                    If updates.Any() Then
                        anyUpdated = True
                        Dim updateSQL As String = "UPDATE pbpmrx_t SET "
                        For Each key As String In updates.Keys
                            updateSQL = updateSQL & key & " = '" & updates(key) & "', "
                        Next
                        ' Drops the trailing ", " left by the loop above.
                        updateSQL = updateSQL.Substring(0, Len(updateSQL) - 2)
                        updateSQL = updateSQL & " WHERE qid = '" & qidValue & "' AND mrx_tier_type_id = '" & tierTypeId & "' AND mrx_tier_id = '" & row("mrx_tier_id") & "'"
                        Transaction.TransactionExecute(basPBPShare.PBPDataConn, updateSQL)
                    End If
                Next

                ' The screen is reloaded only when at least one tier row was written, through the
                ' form that owns the goto combo box.
                If anyUpdated Then CType(cmbgoto.Parent, frmdataentry).ReloadDataEntryScreen()
            End If
            End Using
        Else
            FormProperties.DisplayHelp(item_name)
        End If
    End Sub

    ''' <summary>
    ''' Reads a day flag from a tier's location string. Day d reads character d (zero-based), except
    ''' when d equals the string's length, which wraps to the first character: for "10101" day 2
    ''' reads index 2 ("1") and day 5 reads index 0 ("1"). A null cell, a day beyond the length, or
    ''' any error gives False.
    ''' </summary>
    Private Function IsDayCellEnabled(ByRef myRow As DataRow, ByVal colName As String, ByVal dayIndex As Integer) As Boolean
        Dim result As Boolean = False
        Try
            Dim cellValue As Object = myRow(colName)
            If cellValue Is Nothing OrElse IsDBNull(cellValue) Then Return False
            If dayIndex > Len(cellValue) Then Return False
            Select Case dayIndex
                Case Len(cellValue)
                    result = cellValue.Substring(0, 1) = "1"
                Case Else
                    result = cellValue.Substring(dayIndex, 1) = "1"
            End Select
        Catch ex As Exception
            'unreadable cell: treat the day as not enabled
        End Try
        Return result
    End Function

    Public Sub Lost_Focus(ByRef cmbgoto As System.Windows.Forms.ComboBox,
                           ByVal theindex As Integer,
                              ByRef DidValidate As Boolean,
                              ByVal item_name As String,
                              ByRef Varcollection As Collection,
                              ByRef Rulecollection As PublicDeclares.RuleCollection,
                              ByVal Controlcollection As PublicDeclares.ControlCollection,
                              ByVal Incontrol As Control)

        ' The option-supplemental buttons and their list are validated in ButtonClick, so focus
        ' loss does nothing for them.
        If item_name = "PBP_D_OPT_SUP_ADD_LBL" Or
            item_name = "PBP_D_OPT_SUP_DELETE_LBL" Or
            item_name = "PBP_D_OPT_SUP_LIST_LBL" Then
            Exit Sub
        End If

        de_public.have_displayed_warning_popup = False
        ' When DidValidate is False and Validate_Item returns True, focus is put back on the
        ' control and derivation is skipped.
        If DidValidate = False Then
            If ValidateFire.Validate_Item(cmbgoto, theindex, item_name, Varcollection, Rulecollection) Then
                Incontrol.Focus()
                Exit Sub 'focus hasn't shifted
            End If
        End If
        ' DidValidate is reset through ByRef, so the next focus loss validates again unless the
        ' caller sets it.
        DidValidate = False 'setup for the nex iteration of the loop

        RunDerived.Run_Derive_After_Item_Entry(item_name, Varcollection, Rulecollection, Controlcollection)

    End Sub

    ''' <summary>
    ''' Only the MRXSS000 screen set gets extra work: non-VBID titles are pre-populated and get
    ''' their daily copay calculated, and a "1" in MRX_REDUCT_COST_YN on the first PBPMRX row adds
    ''' the VBID pre-population and calculation. Derivation then runs for the whole screen. The
    ''' function always returns False and never changes pubcancel.
    ''' </summary>
    Public Function Exit_Event(ByRef pubcancel As Boolean) As Boolean
        If de_public.public_de_screensetname = "MRXSS000" Then
            If Not UCase(de_public.public_screentitle).Contains("VBID") Then
                basPBPgroups.PrePopFromPreICL(de_public.public_screentitle, de_public.public_de_qid, de_public.public_de_dataconn, Nothing)
                basPBPgroups.CalculateDailyCopay(de_public.public_screentitle, frmdataentry)
            End If

            If ScreensetRecordSets("PBPMRX").zdatatable().rows(0).item("MRX_REDUCT_COST_YN") & "" = "1" Then
                basPBPgroups.Prepop_VBID_RX(de_public.public_de_qid)
                basPBPgroups.CalculateDailyCopay_VBID(de_public.public_screentitle, de_public.public_de_qid, frmdataentry)
            End If
        End If

        RunDerived.Run_Derived_After_Entry(ScreenVars, VarRules)

        Return False

    End Function

    Public Function OK_event(ByVal Index As Integer,
                                      ByRef status As String,
                                      ByRef pubcancel As Boolean,
                                      ByRef goto_screen As String,
                                      ByRef goto_item As String) As Boolean
        ' Only index 0 validates. If Validate_All_Items returns True, the function returns False
        ' and pubcancel is left as is; otherwise pubcancel is set to False and the function
        ' returns True. Any other index returns True without validating.
        If Index = 0 Then 'must be okay button
            If ValidateFire.Validate_All_Items(status, goto_screen, goto_item) = True Then
                Return False
            Else
                pubcancel = False
            End If
        End If

        Return True
    End Function


End Module
