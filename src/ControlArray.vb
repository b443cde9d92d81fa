''' <summary>
''' Builds Windows Forms controls at run time and places them on the form given to the constructor,
''' which is kept in HostForm. A caller passes a type string, an optional parent container, position
''' and size, a title, and a key into a collection of field objects. AddNewControl reads that
''' field's title for accessibility text, creates the matching control, adds it to HostForm, moves
''' it under the parent if one is given, and returns it, also leaving it in thecontrol. A
''' verticaloption of "MEDQUEST" keeps set sizes and skips font changes, while other values let
''' controls autosize and apply newfontsize.
''' </summary>
Public Class ControlArray
    ' The calling form.
    Private ReadOnly HostForm As Form

    ''' <summary>
    ''' Late-bound handle to the control built by the latest AddNewControl call; every branch
    ''' assigns it except groupbox and unmatched types, which leave it unchanged.
    ''' </summary>
    Public thecontrol As Object

    ''' <summary>
    ''' Picks one branch by exact match on object_type and returns the new control, or Nothing when
    ''' no branch matches. Height -1 keeps the control's default height. itemcounter is read only by
    ''' the checkbox, rocheckbox and radio branches, varlocation only by the listbox and
    ''' checkedlistbox selection rules, and varcollection is written only by the sapilabel branch.
    ''' </summary>
    Public Function AddNewControl(ByVal object_type As String, _
                                ByVal theparent As Object, _
                                ByVal top As Long, _
                                ByVal left As Long, _
                                ByVal height As Long, _
                                ByVal width As Long, _
                                ByVal title As String, _
                                ByVal fieldname As String, _
                                ByVal itemcounter As String, _
                                ByRef varcollection As Collection, _
                                ByVal varlocation As Integer, _
                                ByVal verticaloption As String, _
                                ByVal newfontsize As Single) As Object
        ' This function is used to add controls to a Windows Form at run-time

        ' Declare the controls as new instances of those types.
        ' IMPORTANT: You must make sure that HostForm holds the form
        ' that will hold the new control. It's set in the
        ' constructor. 

        Dim a_new_label As New Label
        ' Each call constructs one instance of every supported control type; only the instance
        ' matching object_type is configured, added to HostForm and returned.
        Dim a_new_textbox As New TextBox
        Dim a_new_combobox As New ComboBox
        Dim a_new_maskedtextbox As New MaskedTextBox
        Dim a_new_checkbox As New CheckBox
        Dim a_new_radiobutton As New RadioButton
        Dim a_new_groupbox As New GroupBox
        Dim a_new_listbox As New ListBox
        Dim a_new_rocombobox As New xboXComboBox
        Dim a_new_rocheckbox As New readonlyCheckBox
        Dim a_new_rolistbox As New readonlyListBox
        Dim a_new_checkedlistbox As New CheckedListBox
        Dim a_new_button As New Button
        Dim a_new_datagrid As New DataGridView
        Dim v_accessiblename As String

        ' From here, any run-time error resumes at the next statement, so a failed lookup or
        ' property set leaves that setting at its default and the control is still returned; for
        ' example, a top outside the Integer range overflows on conversion and Top stays 0.
        On Error Resume Next

        ' Looks up the field object by the key fieldname and reads its title late-bound; if no
        ' item has that key the Collection raises an error that is skipped, leaving
        ' v_accessiblename as Nothing for the AccessibleName values built from it below.
        v_accessiblename = varcollection(fieldname).title
        If object_type = "label" Then
            thecontrol = a_new_label
            ' The control is added to HostForm first and then, when theparent is given,
            ' reassigned; setting Parent moves it into the parent's Controls collection, so it
            ' ends up in a single container.
            HostForm.Controls.Add(CType(a_new_label, Control))
            If Not theparent Is Nothing Then
                a_new_label.Parent = theparent
            End If
            a_new_label.Width = width
            ' -1 is the sentinel for keeping the default height; any other value, including 0, is
            ' applied as given.
            If Not height = -1 Then
                a_new_label.Height = height
            End If
            a_new_label.Left = left
            a_new_label.Top = top
            ' Tag stores fieldname on each returned control, the same key used for the collection
            ' lookup above.
            a_new_label.Tag = fieldname
            ' Under MEDQUEST the label keeps the Width and Height just set; otherwise AutoSize
            ' lets it size itself to its text, overriding them, and a nonzero newfontsize replaces
            ' the font with the same family and style, so 10 gives the same face at 10 points.
            If verticaloption = "MEDQUEST" Then
                a_new_label.AutoSize = False
            Else
                a_new_label.AutoSize = True
                If Not newfontsize = 0 Then
                    a_new_label.Font = New Drawing.Font(a_new_label.Font.Name, newfontsize, a_new_label.Font.Style)
                End If
            End If

            ' Change the text and AccessibleName.
            a_new_label.Text = title

            ' Labels take both caption and AccessibleName from the title argument, not from the
            ' collection title used by the other branches.
            a_new_label.AccessibleName = title

            AddNewControl = a_new_label
        ElseIf object_type = "textbox" Or object_type = "memobox" Then
            ' Input controls take their screen-reader name from the field's collection title
            ' rather than from the title argument.
            a_new_textbox.AccessibleName = v_accessiblename
            If verticaloption = "MEDQUEST" Then

            Else
                If Not newfontsize = 0 Then
                    a_new_textbox.Font = New Drawing.Font(a_new_textbox.Font.Name, newfontsize, a_new_textbox.Font.Style)
                End If
            End If
            ' From here the textbox is set through thecontrol, which is typed Object, so these
            ' property assignments are late-bound.
            thecontrol = a_new_textbox
            HostForm.Controls.Add(CType(thecontrol, Control))
            If Not theparent Is Nothing Then
                thecontrol.Parent = theparent
            End If
            thecontrol.Top = top
            thecontrol.Width = width
            If Not height = -1 Then
                thecontrol.Height = height
            End If

            ' memobox gives a multiline box with a vertical scrollbar.
            If object_type = "memobox" Then
                thecontrol.Multiline = True
                thecontrol.ScrollBars = ScrollBars.Vertical
            Else
                ' A plain textbox whose fieldname contains both OTHER and SERVICE, such as
                ' OTHER_SERVICE_NOTES, becomes multiline with no scrollbars and a fixed height of
                ' 34, replacing any height passed in.
                If InStr(fieldname, "OTHER") > 0 And InStr(fieldname, "SERVICE") > 0 Then
                    thecontrol.multiline = True
                    thecontrol.ScrollBars = ScrollBars.None
                    thecontrol.height = 34
                Else
                    thecontrol.Multiline = False
                End If
            End If
            thecontrol.Left = left
            thecontrol.Tag = fieldname

            AddNewControl = thecontrol
        ElseIf object_type = "sapilabel" Then
            ' sapilabel copies the field's title into its value and sets svreadonly on the
            ' collection item before building a multiline textbox; this branch sets no
            ' AccessibleName.
            varcollection(fieldname).value = varcollection(fieldname).title
            varcollection(fieldname).svreadonly = True
            If verticaloption = "MEDQUEST" Then

            Else
                If Not newfontsize = 0 Then
                    a_new_textbox.Font = New Drawing.Font(a_new_textbox.Font.Name, newfontsize, a_new_textbox.Font.Style)
                End If
            End If
            thecontrol = a_new_textbox
            HostForm.Controls.Add(CType(thecontrol, Control))
            If Not theparent Is Nothing Then
                thecontrol.Parent = theparent
            End If
            thecontrol.Top = top
            thecontrol.Width = width
            If Not height = -1 Then
                thecontrol.Height = height
            End If
            thecontrol.Multiline = True
            thecontrol.Left = left
            thecontrol.Tag = fieldname

            AddNewControl = thecontrol
        ElseIf object_type = "timebox" Or object_type = "datebox" Then
            ' Dates and times use a single-line MaskedTextBox; no Mask is assigned in this method.
            a_new_maskedtextbox.AccessibleName = v_accessiblename
            If verticaloption = "MEDQUEST" Then

            Else
                If Not newfontsize = 0 Then
                    a_new_maskedtextbox.Font = New Drawing.Font(a_new_maskedtextbox.Font.Name, newfontsize, a_new_maskedtextbox.Font.Style)
                End If
            End If
            thecontrol = a_new_maskedtextbox
            HostForm.Controls.Add(CType(a_new_maskedtextbox, Control))
            If Not theparent Is Nothing Then
                a_new_maskedtextbox.Parent = theparent
            End If
            a_new_maskedtextbox.Top = top
            a_new_maskedtextbox.Multiline = False
            a_new_maskedtextbox.Width = width
            If Not height = -1 Then
                a_new_maskedtextbox.Height = height
            End If
            a_new_maskedtextbox.Left = left
            a_new_maskedtextbox.Tag = fieldname

            AddNewControl = a_new_maskedtextbox

        ElseIf object_type = "numberbox" Then
            ' numberbox is an ordinary single-line TextBox; nothing in this method restricts its
            ' input to digits.
            a_new_textbox.AccessibleName = v_accessiblename
            If verticaloption = "MEDQUEST" Then

            Else
                If Not newfontsize = 0 Then
                    a_new_textbox.Font = New Drawing.Font(a_new_textbox.Font.Name, newfontsize, a_new_textbox.Font.Style)
                End If
            End If
            thecontrol = a_new_textbox
            HostForm.Controls.Add(CType(a_new_textbox, Control))
            If Not theparent Is Nothing Then
                a_new_textbox.Parent = theparent
            End If
            a_new_textbox.Top = top
            a_new_textbox.Multiline = False
            a_new_textbox.Width = width
            If Not height = -1 Then
                a_new_textbox.Height = height
            End If
            a_new_textbox.Left = left
            a_new_textbox.Tag = fieldname

            AddNewControl = a_new_textbox
        ElseIf object_type = "checkbox" Then
            ' Checkbox and radio names join the field title and the item text, so a field title
            ' Symptoms with title Fever gives Symptoms, Fever, and each choice in a group is
            ' announced separately.
            a_new_checkbox.AccessibleName = v_accessiblename & ", " & title
            If verticaloption = "MEDQUEST" Then

            Else
                If Not newfontsize = 0 Then
                    a_new_checkbox.Font = New Drawing.Font(a_new_checkbox.Font.Name, newfontsize, a_new_checkbox.Font.Style)
                End If
            End If
            thecontrol = a_new_checkbox
            HostForm.Controls.Add(CType(a_new_checkbox, Control))
            If Not theparent Is Nothing Then
                a_new_checkbox.Parent = theparent
            End If
            a_new_checkbox.Top = top
            a_new_checkbox.Width = width
            If Not height = -1 Then
                a_new_checkbox.Height = height
            End If
            a_new_checkbox.Left = left
            ' Outside MEDQUEST, AutoSize fits the box to its text, so the Width set above no
            ' longer holds.
            If Not verticaloption = "MEDQUEST" Then
                a_new_checkbox.AutoSize = True
            End If
            a_new_checkbox.Text = title
            a_new_checkbox.Tag = fieldname
            ' itemcounter is kept in AccessibleDescription, marking the item's position within its
            ' field.
            a_new_checkbox.AccessibleDescription = itemcounter

            AddNewControl = a_new_checkbox
        ElseIf object_type = "rocheckbox" Then
            a_new_rocheckbox.AccessibleName = v_accessiblename & ", " & title
            If verticaloption = "MEDQUEST" Then

            Else
                If Not newfontsize = 0 Then
                    a_new_rocheckbox.Font = New Drawing.Font(a_new_rocheckbox.Font.Name, newfontsize, a_new_rocheckbox.Font.Style)
                End If
            End If
            thecontrol = a_new_rocheckbox
            HostForm.Controls.Add(CType(a_new_rocheckbox, Control))
            If Not theparent Is Nothing Then
                a_new_rocheckbox.Parent = theparent
            End If
            a_new_rocheckbox.Top = top
            a_new_rocheckbox.Width = width
            If Not height = -1 Then
                a_new_rocheckbox.Height = height
            End If
            a_new_rocheckbox.Left = left
            If Not verticaloption = "MEDQUEST" Then
                a_new_rocheckbox.AutoSize = True
            End If
            a_new_rocheckbox.Text = title
            a_new_rocheckbox.Tag = fieldname
            a_new_rocheckbox.AccessibleDescription = itemcounter
            ' AutoCheck False stops clicks from toggling the box, and the gray text shows it
            ' cannot be edited; Checked can still be changed from code.
            a_new_rocheckbox.AutoCheck = False
            a_new_rocheckbox.ForeColor = Color.Gray
            AddNewControl = a_new_rocheckbox

        ElseIf object_type = "radio" Then
            a_new_radiobutton.AccessibleName = v_accessiblename & ", " & title
            If verticaloption = "MEDQUEST" Then

            Else
                If Not newfontsize = 0 Then
                    a_new_radiobutton.Font = New Drawing.Font(a_new_radiobutton.Font.Name, newfontsize, a_new_radiobutton.Font.Style)
                End If
            End If
            thecontrol = a_new_radiobutton
            HostForm.Controls.Add(CType(a_new_radiobutton, Control))
            If Not theparent Is Nothing Then
                a_new_radiobutton.Parent = theparent
            End If
            a_new_radiobutton.Top = top
            a_new_radiobutton.Width = width
            If Not height = -1 Then
                a_new_radiobutton.Height = height
            End If
            a_new_radiobutton.Left = left
            If Not verticaloption = "MEDQUEST" Then
                a_new_radiobutton.AutoSize = True
            End If
            a_new_radiobutton.Text = title
            a_new_radiobutton.Tag = fieldname
            a_new_radiobutton.AccessibleDescription = itemcounter
            ' Only the item whose itemcounter is "1" is a tab stop, so tabbing enters a radio
            ' group once, at its first item, instead of stopping on every button.
            If itemcounter = "1" Then
                a_new_radiobutton.TabStop = True
            Else
                a_new_radiobutton.TabStop = False
            End If

            AddNewControl = a_new_radiobutton
        ElseIf object_type = "combobox" Or object_type = "externalcombobox" Then
            a_new_combobox.AccessibleName = v_accessiblename
            ' DropDownList limits the combobox to choosing an existing item; typed free text is
            ' not accepted.
            a_new_combobox.DropDownStyle = ComboBoxStyle.DropDownList
            If verticaloption = "MEDQUEST" Then

            Else
                If Not newfontsize = 0 Then
                    a_new_combobox.Font = New Drawing.Font(a_new_combobox.Font.Name, newfontsize, a_new_combobox.Font.Style)
                End If
            End If
            thecontrol = a_new_combobox
            HostForm.Controls.Add(CType(a_new_combobox, Control))
            If Not theparent Is Nothing Then
                a_new_combobox.Parent = theparent
            End If
            a_new_combobox.Top = top
            ' Width is applied only under MEDQUEST; otherwise the combobox keeps its default width
            ' and the width argument is not used.
            If verticaloption = "MEDQUEST" Then
                a_new_combobox.Width = width
            Else
                a_new_combobox.AutoSize = True
            End If
            If Not height = -1 Then
                a_new_combobox.Height = height
            End If
            a_new_combobox.Left = left
            a_new_combobox.Tag = fieldname

            AddNewControl = a_new_combobox
        ElseIf object_type = "rolistbox" Then
            a_new_rolistbox.AccessibleName = v_accessiblename
            If verticaloption = "MEDQUEST" Then

            Else
                If Not newfontsize = 0 Then
                    a_new_rolistbox.Font = New Drawing.Font(a_new_rolistbox.Font.Name, newfontsize, a_new_rolistbox.Font.Style)
                End If
            End If
            thecontrol = a_new_rolistbox
            HostForm.Controls.Add(CType(a_new_rolistbox, Control))
            If Not theparent Is Nothing Then
                a_new_rolistbox.Parent = theparent
            End If
            a_new_rolistbox.Top = top
            a_new_rolistbox.Width = width
            If Not height = -1 Then
                a_new_rolistbox.Height = height
            End If
            a_new_rolistbox.Left = left
            ' With PublicDeclares.de_public.accessoptions.UsingSAPI set, MultiSimple lets each
            ' click or Space toggle an item without modifier keys; otherwise MultiExtended uses
            ' Shift and Ctrl for multiple selection.
            If PublicDeclares.de_public.accessoptions.UsingSAPI Then
                a_new_rolistbox.SelectionMode = SelectionMode.MultiSimple
            Else
                a_new_rolistbox.SelectionMode = SelectionMode.MultiExtended
            End If
            a_new_rolistbox.Tag = fieldname
            AddNewControl = a_new_rolistbox
        ElseIf object_type = "listbox" Or object_type = "externallistbox" Then
            a_new_listbox.AccessibleName = v_accessiblename
            If verticaloption = "MEDQUEST" Then

            Else
                If Not newfontsize = 0 Then
                    a_new_listbox.Font = New Drawing.Font(a_new_listbox.Font.Name, newfontsize, a_new_listbox.Font.Style)
                End If
            End If
            thecontrol = a_new_listbox
            HostForm.Controls.Add(CType(a_new_listbox, Control))
            If Not theparent Is Nothing Then
                a_new_listbox.Parent = theparent
            End If
            a_new_listbox.Top = top
            a_new_listbox.Width = width
            If Not height = -1 Then
                a_new_listbox.Height = height
            End If
            a_new_listbox.Left = left
            ' externallistbox is made non-selectable, with a light background and an
            ' AccessibleName prefixed once with Item is Read Only, unless its name contains
            ' optional supplemental packages in any letter case, which allows a single selection
            ' instead; for example, Current Packages becomes Item is Read Only: Current Packages.
            If object_type = "externallistbox" And InStr(LCase(a_new_listbox.AccessibleName), LCase("optional supplemental packages")) = 0 Then
                a_new_listbox.SelectionMode = SelectionMode.None
                a_new_listbox.BackColor = Color.FromKnownColor(KnownColor.ControlLight)
                If InStr(a_new_listbox.AccessibleName, "Read Only") = 0 Then
                    a_new_listbox.AccessibleName = "Item is Read Only: " & a_new_listbox.AccessibleName
                End If
            Else
                If object_type = "externallistbox" And InStr(LCase(a_new_listbox.AccessibleName), LCase("optional supplemental packages")) > 0 Then
                    a_new_listbox.SelectionMode = SelectionMode.One
                Else
                    ' For other listboxes, the item at position varlocation, not the fieldname
                    ' key, decides: edittype 1 gives single selection, and anything else falls
                    ' through to the UsingSAPI choice of multiple-selection style.
                    If varcollection(varlocation).edittype = 1 Then
                        a_new_listbox.SelectionMode = SelectionMode.One
                    Else
                        If PublicDeclares.de_public.accessoptions.UsingSAPI Then
                            a_new_listbox.SelectionMode = SelectionMode.MultiSimple
                        Else
                            a_new_listbox.SelectionMode = SelectionMode.MultiExtended
                        End If
                    End If
                End If

            End If
            If object_type = "rolistbox" Then a_new_listbox.Enabled = False
            a_new_listbox.Tag = fieldname

            AddNewControl = a_new_listbox
        ElseIf object_type = "checkedlistbox" Then
            a_new_checkedlistbox.AccessibleName = v_accessiblename
            If verticaloption = "MEDQUEST" Then

            Else
                If Not newfontsize = 0 Then
                    a_new_checkedlistbox.Font = New Drawing.Font(a_new_checkedlistbox.Font.Name, newfontsize, a_new_checkedlistbox.Font.Style)
                End If
            End If
            thecontrol = a_new_checkedlistbox
            HostForm.Controls.Add(CType(a_new_checkedlistbox, Control))
            If Not theparent Is Nothing Then
                a_new_checkedlistbox.Parent = theparent
            End If
            a_new_checkedlistbox.Top = top
            a_new_checkedlistbox.Width = width
            If Not height = -1 Then
                a_new_checkedlistbox.Height = height
            End If
            a_new_checkedlistbox.Left = left
            ' Uses the same rule as listboxes: edittype 1 on the item at varlocation means single
            ' selection, otherwise the multiple-selection style follows UsingSAPI.
            If varcollection(varlocation).edittype = 1 Then
                a_new_checkedlistbox.SelectionMode = SelectionMode.One
            Else
                If PublicDeclares.de_public.accessoptions.UsingSAPI Then
                    a_new_checkedlistbox.SelectionMode = SelectionMode.MultiSimple
                Else
                    a_new_checkedlistbox.SelectionMode = SelectionMode.MultiExtended
                End If
            End If
            a_new_checkedlistbox.Tag = fieldname
            AddNewControl = a_new_checkedlistbox
        ElseIf object_type = "groupbox" Then
            If verticaloption = "MEDQUEST" Then

            Else
                If Not newfontsize = 0 Then
                    a_new_groupbox.Font = New Drawing.Font(a_new_groupbox.Font.Name, newfontsize, a_new_groupbox.Font.Style)
                End If
            End If
            ' The group box is added straight to HostForm; theparent is not applied, thecontrol is
            ' not updated, and no AccessibleName is set.
            HostForm.Controls.Add(CType(a_new_groupbox, Control))
            a_new_groupbox.Top = top
            a_new_groupbox.Width = width
            If Not height = -1 Then
                a_new_groupbox.Height = height
            End If
            a_new_groupbox.Left = left
            a_new_groupbox.Tag = fieldname

            AddNewControl = a_new_groupbox
        ElseIf object_type = "roCombobox" Then
            ' Set up like combobox but with the xboXComboBox type, and matched only by the exact
            ' string roCombobox.
            a_new_rocombobox.AccessibleName = v_accessiblename
            a_new_rocombobox.DropDownStyle = ComboBoxStyle.DropDownList
            If verticaloption = "MEDQUEST" Then

            Else
                If Not newfontsize = 0 Then
                    a_new_rocombobox.Font = New Drawing.Font(a_new_rocombobox.Font.Name, newfontsize, a_new_rocombobox.Font.Style)
                End If
            End If
            thecontrol = a_new_rocombobox
            HostForm.Controls.Add(CType(a_new_rocombobox, Control))
            If Not theparent Is Nothing Then
                a_new_rocombobox.Parent = theparent
            End If
            a_new_rocombobox.Top = top
            If verticaloption = "MEDQUEST" Then
                a_new_rocombobox.Width = width
            Else
                a_new_rocombobox.AutoSize = True
            End If
            If Not height = -1 Then
                a_new_rocombobox.Height = height
            End If
            a_new_rocombobox.Left = left
            a_new_rocombobox.Tag = fieldname

            AddNewControl = a_new_rocombobox
        ElseIf object_type = "button" Then
            a_new_button.AccessibleName = v_accessiblename
            ' InStr tests whether the upper-cased name occurs anywhere in the semicolon-delimited
            ' list, so Add Package keeps its own text, Auto-Populate Location Supplies becomes
            ' Click For Auto-Populate Location Supplies, and another name such as Vitals becomes
            ' CLICK FOR Vitals; a fragment of an entry, such as Package, also matches.
            If InStr(";ADD PACKAGE;DELETE PACKAGE;CALCULATE DAILY COPAY AMOUNT;CLEAR DAILY COPAY AMOUNT;", UCase(v_accessiblename)) > 0 Then
                a_new_button.Text = v_accessiblename
            Else
                If InStr(";AUTO-POPULATE LOCATION SUPPLIES;", UCase(v_accessiblename)) > 0 Then
                    a_new_button.Text = "Click For " & v_accessiblename
                Else
                    a_new_button.Text = "CLICK FOR " & v_accessiblename
                End If
            End If
            If verticaloption = "MEDQUEST" Then

            Else
                If Not newfontsize = 0 Then
                    a_new_button.Font = New Drawing.Font(a_new_button.Font.Name, newfontsize, a_new_button.Font.Style)
                End If
            End If
            thecontrol = a_new_button
            HostForm.Controls.Add(CType(a_new_button, Control))
            If Not theparent Is Nothing Then
                a_new_button.Parent = theparent
            End If
            a_new_button.Top = top
            ' Buttons and grids ignore height and take width minus 70, so a width of 400 yields
            ' 330.
            a_new_button.Width = width - 70
            a_new_button.Left = left
            a_new_button.Tag = fieldname

            AddNewControl = a_new_button
        ElseIf object_type = "datagrid" Then
            ' The grid's AccessibleName appends a spoken instruction to the field title.
            a_new_datagrid.AccessibleName = v_accessiblename & " Scroll up or down to select another tier model."
            If verticaloption = "MEDQUEST" Then

            Else
                If Not newfontsize = 0 Then
                    a_new_datagrid.Font = New Drawing.Font(a_new_datagrid.Font.Name, newfontsize, a_new_datagrid.Font.Style)
                End If
            End If
            thecontrol = a_new_datagrid
            HostForm.Controls.Add(CType(a_new_datagrid, Control))
            If Not theparent Is Nothing Then
                a_new_datagrid.Parent = theparent
            End If
            a_new_datagrid.Top = top
            a_new_datagrid.Width = width - 70
            a_new_datagrid.Left = left
            a_new_datagrid.Tag = fieldname

            AddNewControl = a_new_datagrid
        Else
            ' An unrecognized object_type creates nothing on the form and returns Nothing.
            AddNewControl = Nothing
        End If
    End Function

    ''' <summary>
    ''' HostForm is assigned only here and is ReadOnly, so one ControlArray adds controls to a
    ''' single form; passing Nothing makes each Controls.Add raise an error, which On Error Resume
    ''' Next then skips.
    ''' </summary>
    Public Sub New(ByVal host As Form)
        ' Set the HostForm variable to hold the calling Form
        ' passed into this method.
        HostForm = host

    End Sub


End Class
