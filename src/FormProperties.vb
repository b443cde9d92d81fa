''' <summary>
''' Applies per-field settings from a collection of field records to Windows Forms controls: tab
''' order, label colours, visibility, read-only or disabled state, text length limits, list items,
''' label text and grid data. Load_Form_Properties sets the form title, runs the recursive
''' Load_Form_Property walker over every control whose Tag is a key in the collection, and then
''' assigns tab indexes. Two refresh subs later walk the collection for triggered or disabled
''' fields, set Enabled on the matching controls and reload their values through
''' LoadData.Load_Control while the shared startDataEntryflag is raised. On the MRXSS000 screen set,
''' controls are looked up by fieldname_display when it is non-empty and differs from fieldname.
''' Most errors are skipped statement by statement through Resume Next handlers.
''' </summary>
Module FormProperties
    ''' <summary>
    ''' Properties are applied before tab indexes, and tab order follows the field's 1-based
    ''' position in Varcollection. For example, every non-label control bound to the third field
    ''' gets TabIndex 3.
    ''' </summary>
    Sub Load_Form_Properties(ByRef Varcollection As Collection, ByVal DEform As System.Windows.Forms.Form, ByVal form_title As String, ByVal Controlcollection As PublicDeclares.ControlCollection, ByVal view_only As Boolean)
        Dim i As Integer, j As Integer
        Dim varname As String
        Dim varlookup As String = Nothing
        DEform.Text = form_title
        ' L0 resumes at the statement after the one that failed, so one bad field or control does
        ' not stop the rest of the form from loading.
        On Error GoTo L0
        Call Load_Form_Property(Varcollection, DEform, view_only) 'Non controls
        For i = 1 To Varcollection.Count
            ' "zebraskunk" is the not-found marker. It is reset on every pass so a control match
            ' from the previous field cannot carry over.
            varname = "zebraskunk"
            On Error Resume Next
            ' A display name that is empty or the same as fieldname falls back to fieldname, so
            ' only renamed MRXSS000 fields use their display name for the lookup.
            If PublicDeclares.de_public.public_de_screensetname = "MRXSS000" AndAlso (Varcollection(i).fieldname <> Varcollection(i).fieldname_display And Varcollection(i).fieldname_display <> Nothing) Then
                varlookup = Varcollection(i).fieldname_display
            Else
                varlookup = Varcollection(i).fieldname
            End If
            varname = If(Controlcollection.ContainsKey(varlookup) = True, varlookup, "zebraskunk")
            On Error GoTo L0
            If varname <> "zebraskunk" Then 'is not for same page
                ' One field name can map to several controls, for example a group of radio
                ' buttons, and each of them gets the same tab index.
                With Controlcollection(varlookup)
                    For j = 0 To .Count - 1
                        ' Labels keep their own tab index, so they do not take up the field's slot
                        ' in the tab order.
                        If TypeOf .Item(j) IsNot Label Then
                            .Item(j).TabIndex = i
                        End If
                    Next j
                End With
            End If
        Next i
        Exit Sub
L0:
        Resume Next
    End Sub

    ''' <summary>
    ''' Recurses through the whole control tree. A control is changed only when its Tag indexes an
    ''' entry in Varcollection, but children are still visited under untagged containers.
    ''' </summary>
    Sub Load_Form_Property(ByRef Varcollection As Collection, ByVal parentctrl As Control, ByVal view_only As Boolean)
        'call from load_form_properties will get all controls/objects with tag (name) and add tabindex (order) and color and if invisible will set it
        'call from menu load_allsheetcontrols when need default color, place direction mins or maxs, group_scoring color, zoom, tab orders set
        On Error GoTo L0
        Dim i As Integer
        Dim tabx As Integer
        Dim name As String
        For Each ctrl As Control In parentctrl.Controls
            'Check if we want to do something to this Control.
            If ctrl.Tag <> Nothing Then
                ' If the Tag is not a key in Varcollection, the indexing at the next step raises
                ' an error. Resume Next then leaves the marker in place, and the control is left
                ' unchanged.
                name = "zebraskunk"
                On Error Resume Next
                name = Varcollection(ctrl.Tag).fieldname
                On Error GoTo L0
                If name <> "zebraskunk" Then
                    ' A control that has focus keeps its current text colour. All others start
                    ' from black before the label colour rules below are applied.
                    If Not ctrl.Focused Then ctrl.ForeColor = Color.Black
                    'BLUE must be used around the notes verbage while black on all other verbage!
                    'BLUE use for Tiering Post Verbage & 1 if it truly impacts claims payment methodology (excludes MRx 1M & OTHER ITEMS BOXES)
                    'Black for 1 if if purely related to DOCUMENTATION (REQUIREMENTS) AND 2 for MRx 1M & OTHER ITEMS bOXES 
                    If PublicDeclares.de_public.public_de_colorson = True AndAlso TypeOf ctrl Is System.Windows.Forms.Label Then
                        ' For edittype 4 or 21 labels, the checks run in order and later ones win.
                        ' MRX_TIER_POST_INCLUDES_1_LBL contains "TIER_POST_INCLUDES", so it is
                        ' first painted blue, then set back to black by the next check. Labels
                        ' with any other edittype are always blue.
                        If Varcollection(ctrl.Tag).edittype = 4 Or Varcollection(ctrl.Tag).edittype = 21 Then
                            If Varcollection(ctrl.Tag).fieldname = "MRX_TIER_GAP_PART_DRUGS_LBL" Or Varcollection(ctrl.Tag).fieldname = "MRX_TIER_GAP_PART_INCLUDES_LBL" Or (InStr(Varcollection(ctrl.Tag).fieldname, "TIER_INCLUDES") > 0) Or (InStr(Varcollection(ctrl.Tag).fieldname, "TIER_POST_INCLUDES") > 0) Then
                                ctrl.ForeColor = Color.Blue
                            End If
                            If Varcollection(ctrl.Tag).fieldname = "MRX_TIER_POST_INCLUDES_1_LBL" Or Varcollection(ctrl.Tag).fieldname = "MRX_TIER_POST_INCLUDES_2_LBL" Or Varcollection(ctrl.Tag).fieldname = "MRX_TIER_POST_INCLUDES_3_LBL" Then
                                ctrl.ForeColor = Color.Black
                            End If
                            If Varcollection(ctrl.Tag).fieldname = "MRX_TIER_FORM_EX" Or Varcollection(ctrl.Tag).fieldname = "MRX_1M_LBL" Or Varcollection(ctrl.Tag).fieldname = "MRX_OTHNUM_LBL" Or Varcollection(ctrl.Tag).fieldname = "MRX_TIER_RETAIL_COPAY_DALY_LBL" Or Varcollection(ctrl.Tag).fieldname = "MRX_TIER_RETAIL_COINS_AVG_LBL" Or Varcollection(ctrl.Tag).fieldname = "MRX_TIER_RETAIL_COPAY_DALY_LBL" Or Varcollection(ctrl.Tag).fieldname = "MRX_TIER_COST_SHR_COPAY_LBL" Or Varcollection(ctrl.Tag).fieldname = "MRX_TIER_COST_SHR_COINS_LBL" Or Varcollection(ctrl.Tag).fieldname = "MRX_1M_COPAY_LBL" Or Varcollection(ctrl.Tag).fieldname = "MRX_OTHER_COPAY_LBL" Or Varcollection(ctrl.Tag).fieldname = "MRX_1M_COINS_LBL" Or Varcollection(ctrl.Tag).fieldname = "MRX_OTHER_COINS_LBL" Then
                                ctrl.ForeColor = Color.Black
                            End If
                        Else
                            ctrl.ForeColor = Color.Blue
                        End If
                    End If
                    ' invisible hides any control. Otherwise invisible_label hides labels only:
                    ' "V" hides them when paintvertical is on, and "M" hides them when it is off.
                    If Varcollection(ctrl.Tag).invisible Then
                        ctrl.Visible = False
                    Else
                        If Varcollection(ctrl.Tag).invisible_label <> Nothing Then
                            If TypeOf ctrl Is Label Then
                                If PublicDeclares.de_public.paintvertical And Varcollection(ctrl.Tag).invisible_label = "V" Then
                                    ctrl.Visible = False
                                ElseIf Not PublicDeclares.de_public.paintvertical And Varcollection(ctrl.Tag).invisible_label = "M" Then
                                    ctrl.Visible = False
                                End If
                            End If
                        End If
                    End If
                    ' Read-only fields are shown differently by control type. Text boxes become
                    ' ReadOnly, list boxes get a grey background, and check boxes and labels get
                    ' grey text. Any other control type is disabled instead.
                    If Varcollection(ctrl.Tag).svreadonly Then
                        If TypeOf ctrl Is System.Windows.Forms.TextBox Then
                            Dim tmpox = CType(ctrl, System.Windows.Forms.TextBox)
                            tmpox.ReadOnly = True
                            ' The prefix check keeps the accessible-name prefix from being added
                            ' again each time this sub runs on the same control.
                            If InStr(ctrl.AccessibleName, "Reed Only") = 0 Then
                                ctrl.AccessibleName = "Item is Reed Only: " & ctrl.AccessibleName
                            End If
                            ctrl.ForeColor = Color.Black
                        ElseIf TypeOf ctrl Is MaskedTextBox Then
                            Dim tmpox = CType(ctrl, System.Windows.Forms.MaskedTextBox)
                            tmpox.ReadOnly = True
                        ElseIf TypeOf ctrl Is System.Windows.Forms.ListBox Then
                            ctrl.BackColor = Color.FromKnownColor(KnownColor.ControlLight)
                            ' Only this second BackColor assignment takes effect, so read-only
                            ' list boxes end up LightGray.
                            ctrl.BackColor = Color.FromKnownColor(KnownColor.LightGray)
                        ElseIf TypeOf ctrl Is System.Windows.Forms.CheckedListBox Then
                        ElseIf TypeOf ctrl Is System.Windows.Forms.CheckBox Then
                            ctrl.ForeColor = Color.FromKnownColor(KnownColor.Gray)
                        ElseIf TypeOf ctrl Is Label Then
                            ctrl.ForeColor = Color.FromKnownColor(KnownColor.Gray)
                        Else
                            ctrl.Enabled = False
                        End If
                    Else
                        ' The disabled flag is used only for fields that are not read-only. A
                        ' read-only field is handled in the branch above.
                        If Varcollection(ctrl.Tag).disabled Then
                            ctrl.Enabled = False
                        Else
                        End If
                    End If
                    ' view_only is applied after all per-field state, so it disables every tagged
                    ' non-label control, whatever the field flags say.
                    If view_only = True AndAlso TypeOf ctrl IsNot Label Then
                        ctrl.Enabled = False
                    End If
                    If TypeOf ctrl Is System.Windows.Forms.TextBox Then
                        ' Only text boxes with edittype 7 or 18 get their MaxLength from the
                        ' field's length.
                        If (Varcollection(ctrl.Tag).edittype = 7 Or Varcollection(ctrl.Tag).edittype = 18) Then
                            Dim tmpox = CType(ctrl, System.Windows.Forms.TextBox)
                            tmpox.MaxLength = Varcollection(ctrl.Tag).length 'this is what creates the test line in the field
                        End If
                    ElseIf TypeOf ctrl Is MaskedTextBox Then
                        If Varcollection(ctrl.Tag).edittype = 10 Then
                        ElseIf Varcollection(ctrl.Tag).edittype = 11 Then
                        ElseIf Varcollection(ctrl.Tag).edittype = 7 Then
                            If InStr(Varcollection(ctrl.Tag).dataformat, ".") > 0 Then
                            Else
                            End If
                        End If
                    ElseIf TypeOf ctrl Is System.Windows.Forms.ComboBox Then
                        ' The combo box lookup is indexed from 1 to Count, the same as a VB
                        ' Collection.
                        tabx = Varcollection(ctrl.Tag).lookup.Count
                        For i = 1 To tabx
                            CType(ctrl, System.Windows.Forms.ComboBox).Items.Add(Varcollection(ctrl.Tag).lookup(i).golookup)
                        Next i
                    ElseIf TypeOf ctrl Is System.Windows.Forms.ListBox Then
                        ' A generic List of KeyValuePair is indexed from 0 and its entries are
                        ' read through .Value. Any other lookup is indexed from 1. For three
                        ' entries, the list is read at 0–2 and the collection at 1–3.
                        If TypeOf Varcollection(ctrl.Tag).lookup Is System.Collections.Generic.List(Of System.Collections.Generic.KeyValuePair(Of String, clsSuperVar.clsLookup)) Then
                            tabx = Varcollection(ctrl.Tag).lookup.Count - 1
                            For i = 0 To tabx
                                CType(ctrl, System.Windows.Forms.ListBox).Items.Add(Varcollection(ctrl.Tag).lookup(i).Value.golookup)
                            Next i
                        Else
                            tabx = Varcollection(ctrl.Tag).lookup.Count
                            For i = 1 To tabx
                                CType(ctrl, System.Windows.Forms.ListBox).Items.Add(Varcollection(ctrl.Tag).lookup(i).golookup)
                            Next i
                        End If
                    ElseIf TypeOf ctrl Is Label Then
                        ' Each label's text is replaced by the field's title.
                        CType(ctrl, Label).Text = Varcollection(ctrl.Tag).title
                    ElseIf TypeOf ctrl Is System.Windows.Forms.DataGridView Then
                        'Don't do lookups on datagrids during initial load!
                        Call Load_Data_into_Datagrid(Varcollection, ctrl)
                    End If
                Else
                End If
            Else
            End If
            ' Recursion happens whether or not this control was tagged, so nested panels and group
            ' boxes are processed too.
            If ctrl.HasChildren Then Load_Form_Property(Varcollection, ctrl, view_only)
        Next
        Exit Sub
L0:
        Resume Next
    End Sub

    ''' <summary>
    ''' Handles only fields whose action_triggered flag is set and that are not marked
    ''' additional_item_to_ignore.
    ''' </summary>
    Sub Load_Changed_Items_Enable_Value_Properties(ByRef Varcollection As Collection, ByVal Controlcollection As PublicDeclares.ControlCollection)
        'Fired by various (9) .Control_Changed subs!
        'This sub will check the varcollection for action_triggered set to true and enable not disable (that is done elsewhere)
        On Error GoTo L0
        Dim i As Integer, j As Integer
        Dim varname As String
        Dim ignore_item As Boolean
        Dim mintabx_use As Boolean
        Dim varlookup As String
        For i = 1 To Varcollection.Count
            If PublicDeclares.de_public.public_de_screensetname = "MRXSS000" AndAlso (Varcollection(i).fieldname <> Varcollection(i).fieldname_display And Varcollection(i).fieldname_display <> Nothing) Then
                varlookup = Varcollection(i).fieldname_display
            Else
                varlookup = Varcollection(i).fieldname
            End If
            If Varcollection(i).additional_item_to_ignore = False Then
                If Varcollection(i).action_triggered = True Then
                    ' The flag is cleared before the controls are refreshed, so each trigger is
                    ' handled only once, even if a later step fails.
                    Varcollection(i).action_triggered = False
                    varname = "zebraskunk"
                    On Error Resume Next
                    varname = If(Controlcollection.ContainsKey(varlookup) = True, varlookup, "zebraskunk")
                    On Error GoTo L0
                    If varname <> "zebraskunk" Then
                        ignore_item = False
                        mintabx_use = False
                        With Controlcollection(varlookup)
                            For j = 0 To .Count - 1
                                ' Enabled is changed only for fields that are not read-only, so
                                ' read-only controls keep the state Load_Form_Property gave them.
                                If Varcollection(i).svreadonly = False Then ' there are items marked readonly but actually edit the controls that do not match the md097 and dta builds (that is not correct but current!)
                                    .Item(j).Enabled = Not Varcollection(i).disabled
                                    If TypeOf .Item(j) Is System.Windows.Forms.RadioButton Then
                                        ' When the field has no value, only the first radio button
                                        ' in the group gets TabStop, because ignore_item blocks
                                        ' the rest.
                                        If Varcollection(i).value = Nothing And ignore_item = False Then
                                            ignore_item = True
                                            mintabx_use = True 'setting first radio with tabstop since may have been turned off due to a mis match on tabx number!
                                            .Item(j).TabStop = True
                                        End If
                                    End If
                                End If
                                ' The flag is lowered after each control. Because a failing
                                ' Load_Control call resumes at the next statement, the reset still
                                ' runs.
                                PublicDeclares.de_public.startDataEntryflag = True 'yes stops the update control change subs
                                Call LoadData.Load_Control(.Item(j), Varcollection)
                                ' TabStop is set both before and after Load_Control, so the first
                                ' radio always ends with TabStop on, whatever the load does to it.
                                If mintabx_use = True Then
                                    .Item(j).TabStop = True
                                    mintabx_use = False
                                End If
                                PublicDeclares.de_public.startDataEntryflag = False
                            Next j
                        End With
                        If Varcollection(i).edittype = 11 Then
                            'Should never happen as a dropdown is not a group only a datagrid is!
                        End If
                    End If
                End If
            End If
        Next i
        Exit Sub
' An error skips the failing statement; fields after the failing one are still refreshed.
L0:
        Resume Next
    End Sub

    ''' <summary>
    ''' For every disabled field except the three excluded tier-post fields, clears the stored
    ''' value, sets Enabled from the disabled flag and reloads the controls, so they show empty.
    ''' </summary>
    Sub Load_All_Disabled_Value_Properties(ByRef Varcollection As Collection, ByVal Controlcollection As PublicDeclares.ControlCollection)
        'item disabled uses the has_mrx_tier as a trigger to set the visible property to default value nothing and disabled to yes this locks those fields
        On Error GoTo L0
        Dim i As Integer, j As Integer
        Dim varname As String
        Dim varlookup As String
        For i = 1 To Varcollection.Count
            ' Adding ";" to the name means a shorter name such as "MRX_TIER_POST" is not excluded,
            ' because "MRX_TIER_POST;" does not appear in the list.
            If InStr("MRX_TIER_POST_LABEL_LIST;MRX_TIER_POST_DRUG_TYPE;MRX_TIER_POST_INCLUDES;", Varcollection(i).fieldname & ";") = 0 Then
                If Varcollection(i).disabled = True Then
                    ' The value is cleared before Load_Control runs, so the controls are reloaded
                    ' with the empty value.
                    Varcollection(i).value = ""
                    If PublicDeclares.de_public.public_de_screensetname = "MRXSS000" AndAlso (Varcollection(i).fieldname <> Varcollection(i).fieldname_display And Varcollection(i).fieldname_display <> Nothing) Then
                        varlookup = Varcollection(i).fieldname_display
                    Else
                        varlookup = Varcollection(i).fieldname
                    End If
                    On Error Resume Next
                    ' As in the subs above, controls are found by display name on the MRXSS000
                    ' screen set when it differs from the field name.
                    varname = If(Controlcollection.ContainsKey(varlookup) = True, varlookup, "zebraskunk")
                    On Error GoTo L0
                    If varname <> "zebraskunk" Then
                        With Controlcollection(varlookup)
                            For j = 0 To .Count - 1
                                ' As in the triggered refresh, read-only fields keep whatever
                                ' Enabled state they already have.
                                If Varcollection(i).svreadonly = False Then
                                    .Item(j).Enabled = Not Varcollection(i).disabled
                                End If
                                PublicDeclares.de_public.startDataEntryflag = True 'yes stops the update control change subs
                                Call LoadData.Load_Control(.Item(j), Varcollection)
                                PublicDeclares.de_public.startDataEntryflag = False
                            Next j
                        End With
                    End If
                End If
            End If
        Next i
        Exit Sub
' Unlike the other handlers, this one does not resume. An error lowers startDataEntryflag and ends
' the sub, so fields after the failing one are not refreshed.
L0:
        PublicDeclares.de_public.startDataEntryflag = False
    End Sub

    ''' <summary>
    ''' Creates a new frmVarHelp and passes the item name to its DES_fillhelp. The handler is empty,
    ''' so any error ends the sub without a message.
    ''' </summary>
    Sub DisplayHelp(ByVal item_name As String)
        On Error GoTo L0
        Dim help_form As New frmVarHelp
        help_form.DES_fillhelp(item_name)
        Exit Sub
L0:
    End Sub

End Module
