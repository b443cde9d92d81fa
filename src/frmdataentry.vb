' Runs one screen of a multi-screen data-entry set as a modal dialog. FormDataEntry loads the
' screen's variables, rules and stored values into the shared PublicDeclares collections, paints
' and wires every tagged control, fills the controls and then blocks in ShowDialog. While the form
' is open, each control's Tag names its variable, and the shared handlers send edits through
' On_Entry, validation and derived-value updates; the global startDataEntryflag keeps events
' raised during loading from counting as input. Navigation (Next, Back, OK, Cancel, the screen
' combo and Alt shortcuts) goes through FormEvents.OK_event, stores the target screen in form
' fields and closes the form, after which FormDataEntry hands the status and screen id back to its
' caller. The form also prints itself, clears single values from a context menu and copies VBID
' package data between package numbers in the database.
Imports Microsoft.VisualBasic.FileIO

Imports System.Data.OleDb
Imports Softrams.AccessHelper
Public Class frmdataentry
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set True when the form loads. The navigation, OK and Cancel paths set it False before they
    ''' call Close, and while it is True FormClosing cancels a close started by the user.
    ''' </summary>
    Dim give_exit_warning As Boolean

    ''' <summary>
    ''' Passed to Loadform_event, OK_event and Exit_Event. The Closing handler hands it to
    ''' Exit_Event, whose result decides whether the close is cancelled.
    ''' </summary>
    Public pubcancel As Boolean
    ''' <summary>
    ''' Set True whenever a tagged control's Validating handler runs, and handed to Lost_Focus along
    ''' with the control that lost focus.
    ''' </summary>
    Private DidValidate As Boolean
    ''' <summary>
    ''' Filled through OK_event by the closing paths. FormDataEntry copies it into its ByRef status
    ''' argument once the dialog returns.
    ''' </summary>
    Private pubstatus As String

    ''' <summary>
    ''' Overrides the window creation parameters so the form's window class gets a fixed class
    ''' style.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim intingval As Integer
            ' "200" is read as hexadecimal, giving 512. It is assigned to ClassStyle outright, so
            ' it replaces any class style bits the base class supplied rather than adding to them.
            intingval = Integer.Parse("200", Globalization.NumberStyles.HexNumber)
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ClassStyle = intingval
            Return cp
        End Get
    End Property

    ' Added for use in adding events controls on screen to save data
    Private Sub AddEvents(ByVal ctrlParent As Control)
        Dim ctrlChild As Control
        ' Walks the control tree recursively. Only controls whose Tag is non-empty are wired, and
        ' a Nothing Tag compares equal to "" in Visual Basic, so untagged controls are skipped.
        ' Because the HasChildren check sits inside the Tag test, children of an untagged
        ' container are never reached. The Tag is the key into ScreenVars that every handler below
        ' uses.
        For Each ctrlChild In ctrlParent.Controls
            If ctrlChild.Tag <> "" Then
                ' TextBoxes are the only controls that also get KeyPress, where each keystroke is
                ' checked by KeyStrokeOK.
                If TypeOf ctrlChild Is TextBox Then
                    AddHandler CType(ctrlChild, TextBox).GotFocus, AddressOf ProcessGetFocus
                    AddHandler CType(ctrlChild, TextBox).TextChanged, AddressOf ProcessChange
                    AddHandler CType(ctrlChild, TextBox).Validating, AddressOf ProcessValidate
                    AddHandler CType(ctrlChild, TextBox).Leave, AddressOf ProcessLostFocus
                    AddHandler CType(ctrlChild, TextBox).KeyUp, AddressOf ProcessKeyUp
                    AddHandler CType(ctrlChild, TextBox).KeyPress, AddressOf ProcessKeyPress
                ElseIf TypeOf ctrlChild Is MaskedTextBox Then
                    AddHandler CType(ctrlChild, MaskedTextBox).GotFocus, AddressOf ProcessGetFocus
                    AddHandler CType(ctrlChild, MaskedTextBox).TextChanged, AddressOf ProcessChange
                    AddHandler CType(ctrlChild, MaskedTextBox).Validating, AddressOf ProcessValidate
                    AddHandler CType(ctrlChild, MaskedTextBox).Leave, AddressOf ProcessLostFocus
                    AddHandler CType(ctrlChild, MaskedTextBox).KeyUp, AddressOf ProcessKeyUp
                ElseIf TypeOf ctrlChild Is ComboBox Then
                    AddHandler CType(ctrlChild, ComboBox).GotFocus, AddressOf ProcessGetFocus
                    ' Combo and list boxes report edits through SelectedIndexChanged instead of
                    ' TextChanged. Both routes end in ProcessChange.
                    AddHandler CType(ctrlChild, ComboBox).SelectedIndexChanged, AddressOf ProcessChange
                    AddHandler CType(ctrlChild, ComboBox).Validating, AddressOf ProcessValidate
                    AddHandler CType(ctrlChild, ComboBox).Leave, AddressOf ProcessLostFocus
                    AddHandler CType(ctrlChild, ComboBox).KeyUp, AddressOf ProcessKeyUp
                    ' The shared context menu holds Clear Value, whose handler reads the variable
                    ' name from ContextMenu1.SourceControl.Tag. Only controls given this menu can
                    ' be cleared that way.
                    ctrlChild.ContextMenuStrip = ContextMenu1
                ElseIf TypeOf ctrlChild Is ListBox Then
                    AddHandler CType(ctrlChild, ListBox).GotFocus, AddressOf ProcessGetFocus
                    AddHandler CType(ctrlChild, ListBox).SelectedIndexChanged, AddressOf ProcessChange
                    AddHandler CType(ctrlChild, ListBox).Validating, AddressOf ProcessValidate
                    AddHandler CType(ctrlChild, ListBox).Leave, AddressOf ProcessLostFocus
                    AddHandler CType(ctrlChild, ListBox).KeyUp, AddressOf ProcessKeyUp
                    ctrlChild.ContextMenuStrip = ContextMenu1
                ElseIf TypeOf ctrlChild Is CheckBox Then
                    AddHandler CType(ctrlChild, CheckBox).GotFocus, AddressOf ProcessGetFocus
                    ' Check boxes use Click rather than CheckedChanged, so the value is sent on a
                    ' user click, and ProcessChange reads Checked as it stands at that moment.
                    AddHandler CType(ctrlChild, CheckBox).Click, AddressOf ProcessChange
                    AddHandler CType(ctrlChild, CheckBox).Validating, AddressOf ProcessValidate
                    AddHandler CType(ctrlChild, CheckBox).Leave, AddressOf ProcessLostFocus
                    AddHandler CType(ctrlChild, CheckBox).KeyUp, AddressOf ProcessKeyUp
                ElseIf TypeOf ctrlChild Is readonlyCheckBox Then
                    AddHandler CType(ctrlChild, readonlyCheckBox).GotFocus, AddressOf ProcessGetFocus
                    AddHandler CType(ctrlChild, readonlyCheckBox).Click, AddressOf ProcessChange
                    AddHandler CType(ctrlChild, readonlyCheckBox).Validating, AddressOf ProcessValidate
                    AddHandler CType(ctrlChild, readonlyCheckBox).Leave, AddressOf ProcessLostFocus
                    AddHandler CType(ctrlChild, readonlyCheckBox).KeyUp, AddressOf ProcessKeyUp
                ElseIf TypeOf ctrlChild Is RadioButton Then
                    ' Radio buttons get no Validating or Leave handlers; their choice is recorded
                    ' on Click only.
                    AddHandler CType(ctrlChild, RadioButton).GotFocus, AddressOf ProcessGetFocus
                    AddHandler CType(ctrlChild, RadioButton).Click, AddressOf ProcessChange
                    AddHandler CType(ctrlChild, RadioButton).KeyUp, AddressOf ProcessKeyUp
                    ctrlChild.ContextMenuStrip = ContextMenu1
                ElseIf TypeOf ctrlChild Is GroupBox Then
                    ' Group boxes are validated and left as a whole, so the group's own Tag is
                    ' validated when focus leaves the group.
                    AddHandler CType(ctrlChild, GroupBox).Validating, AddressOf ProcessValidate
                    AddHandler CType(ctrlChild, GroupBox).Leave, AddressOf ProcessLostFocus
                ElseIf TypeOf ctrlChild Is Button Then
                    AddHandler CType(ctrlChild, Button).GotFocus, AddressOf ProcessGetFocus

                    ' A tagged Button's Click also goes through ProcessChange, which sends it to
                    ' FormEvents.ButtonClick rather than On_Entry.
                    AddHandler CType(ctrlChild, Button).Click, AddressOf ProcessChange
                    AddHandler CType(ctrlChild, Button).Validating, AddressOf ProcessValidate
                    AddHandler CType(ctrlChild, Button).Leave, AddressOf ProcessLostFocus
                    AddHandler CType(ctrlChild, Button).KeyUp, AddressOf ProcessKeyUp
                ElseIf TypeOf ctrlChild Is Label Then
                    Try
                        ' Labels only get right-click help. A failure while wiring it is ignored.
                        AddHandler CType(ctrlChild, Label).MouseUp, AddressOf ProcessMouseUp
                    Catch ex As Exception

                    End Try
                ElseIf TypeOf ctrlChild Is DataGridView Then
                    ' A grid's value is validated and stored when focus leaves it, through the
                    ' DataGridView branch of ProcessChange.
                    AddHandler CType(ctrlChild, DataGridView).Leave, AddressOf ProcessChange
                    ctrlChild.ContextMenuStrip = ContextMenu1
                End If

                ' Recursion lets tagged containers such as group boxes pass wiring on to their own
                ' tagged children.
                If ctrlChild.HasChildren Then
                    AddEvents(ctrlChild)
                End If
            End If
        Next
    End Sub

    ' Added for use in saving data
    Private Sub ProcessGetFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Shows the member-month instructions when this item gains focus. hasSeenMembershipPopup
        ' is cleared again in ProcessLostFocus, so the message reappears on each fresh visit but
        ' not when focus returns to the field after the message box closes.
        If sender.tag = "PBP_A_EST_MEMB" And hasSeenMembershipPopup = False Then
            hasSeenMembershipPopup = True
            Share.FuOKMsgBox("For this item: """ & PublicDeclares.ScreenVars(sender.tag).title & """" & ControlChars.NewLine & _
            "Enter the contract year total projected member months for this Plan ID. This question only needs to be answered by organizations that do not submit Bid Pricing Tools (BPTs).")
        End If

    End Sub

    ''' <summary>
    ''' Central change handler that turns each control's current state into the value string
    ''' On_Entry records for the variable named by the Tag.
    ''' </summary>
    Private Sub ProcessChange(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Untagged senders have no ScreenVars entry, so nothing is recorded for them. Every branch
        ' except the grid one also exits while startDataEntryflag is set, so values written into
        ' controls during loading are not taken as user entries.
        If sender.tag = "" Then Exit Sub

        If TypeOf sender Is TextBox Then
            If PublicDeclares.startDataEntryflag Then Exit Sub
            ' On_Entry receives the new value, a second value, the variable name and the shared
            ' collections, plus the Next button and its menu item.
            FormEvents.On_Entry(sender.Text, "", sender.Tag, PublicDeclares.ScreenVars, _
                               PublicDeclares.VarRules, PublicDeclares.ScreenControls, cmdnext, mnunext)
        ElseIf TypeOf sender Is MaskedTextBox Then
            If PublicDeclares.startDataEntryflag Then Exit Sub
            FormEvents.On_Entry(sender.Text, "", sender.Tag, PublicDeclares.ScreenVars, _
                               PublicDeclares.VarRules, PublicDeclares.ScreenControls, cmdnext, mnunext)
        ElseIf TypeOf sender Is ComboBox Then
            If PublicDeclares.startDataEntryflag Then Exit Sub
            ' SelectedIndex is -1 when the combo box has no selection, and that event is ignored
            ' rather than entered.
            If sender.SelectedIndex < 0 Then Exit Sub
            FormEvents.On_Entry(sender.Items(sender.SelectedIndex), "", sender.Tag, PublicDeclares.ScreenVars, _
                            PublicDeclares.VarRules, PublicDeclares.ScreenControls, cmdnext, mnunext)
        ElseIf TypeOf sender Is ListBox Then
            If PublicDeclares.startDataEntryflag Then Exit Sub
            ' Single-selection lists send the selected item itself. Multi-selection lists send the
            ' encoded string built by Build_Multi_List_String.
            If sender.SelectionMode = SelectionMode.One Then
                If sender.SelectedIndex < 0 Then Exit Sub
                FormEvents.On_Entry(sender.Items(sender.SelectedIndex), "", sender.Tag, PublicDeclares.ScreenVars, _
                            PublicDeclares.VarRules, PublicDeclares.ScreenControls, cmdnext, mnunext)
            Else  'multi list
                FormEvents.On_Entry(Build_Multi_List_String(sender, PublicDeclares.ScreenVars, sender.tag), "", sender.Tag, PublicDeclares.ScreenVars, _
                                PublicDeclares.VarRules, PublicDeclares.ScreenControls, cmdnext, mnunext)

            End If

        ElseIf TypeOf sender Is CheckBox Then
            If PublicDeclares.startDataEntryflag Then Exit Sub
            ' Check boxes are stored as "1" or "0", and their AccessibleDescription travels as the
            ' second argument.
            FormEvents.On_Entry(IIf(sender.checked, "1", "0"), sender.AccessibleDescription, sender.Tag, PublicDeclares.ScreenVars, _
                                 PublicDeclares.VarRules, PublicDeclares.ScreenControls, cmdnext, mnunext)
        ElseIf TypeOf sender Is readonlyCheckBox Then
            If PublicDeclares.startDataEntryflag Then Exit Sub
            FormEvents.On_Entry(IIf(sender.checked, "1", "0"), sender.AccessibleDescription, sender.Tag, PublicDeclares.ScreenVars, _
                                 PublicDeclares.VarRules, PublicDeclares.ScreenControls, cmdnext, mnunext)

        ElseIf TypeOf sender Is RadioButton Then
            If PublicDeclares.startDataEntryflag Then Exit Sub
            ' A radio button always sends "1", because clicking it can only select it. What varies
            ' between buttons is the AccessibleDescription passed as the second argument.
            FormEvents.On_Entry("1", sender.AccessibleDescription, sender.Tag, PublicDeclares.ScreenVars, _
                                 PublicDeclares.VarRules, PublicDeclares.ScreenControls, cmdnext, mnunext)
        ElseIf TypeOf sender Is Button Then
            If PublicDeclares.startDataEntryflag Then Exit Sub
            ' The combo box and its index are passed along so ButtonClick knows the current
            ' screen.
            FormEvents.ButtonClick(cmbgoto, cmbgoto.SelectedIndex, sender.Tag, PublicDeclares.ScreenVars, Me, PublicDeclares.VarRules, sender)
        ElseIf TypeOf sender Is DataGridView Then
            ' Leaving a grid with no selected row records nothing.
            If sender.SelectedRows.count < 1 Then Exit Sub
            Dim sFail As Boolean
            ' DataGrid_Validate returns True on failure. On_Entry is therefore called only when
            ' the row passed, and it gets the value DataGrid_Validate has just copied into
            ' ScreenVars.
            sFail = DataGrid_Validate(sender)
            If sFail = False Then FormEvents.On_Entry(PublicDeclares.ScreenVars(sender.tag).value, "", sender.tag, PublicDeclares.ScreenVars, _
                           PublicDeclares.VarRules, PublicDeclares.ScreenControls, cmdnext, mnunext)

        End If
    End Sub
    ''' <summary>
    ''' Lock object used only by ReplaceUtfChars.
    ''' </summary>
    Dim ReplaceUtfCharsLock As New Object
    Private Sub ReplaceUtfChars(ByVal sender As TextBox)
        SyncLock ReplaceUtfCharsLock
            ' The caret position is captured first because assigning Text moves it, and it is
            ' restored after the cleaned text is written. Text is written only when cleaning
            ' changed something, so TextChanged is not raised for nothing.
            Dim SelectionStart = sender.SelectionStart
            Dim newText = Share.GetCleanString(sender.Text, SelectionStart, "", "")
            If sender.Text <> newText Then
                sender.Text = newText
                sender.SelectionStart = SelectionStart
            End If
        End SyncLock
    End Sub


    ''' <summary>
    ''' Encodes the selections of a multi-select ListBox into the string stored for item_name and
    ''' rebuilds the variable's valueenglish text. The format depends on the variable's edittype: 3
    ''' produces a semicolon-terminated code list, and any other value produces a string of 1/0
    ''' flags. With nothing selected, e1 stays Nothing in both formats.
    ''' </summary>
    Private Function Build_Multi_List_String(ByVal TheItem As ListBox, ByVal VarCollection As Collection, ByVal item_name As String) As String
        Dim e1 As String
        Dim i As Integer
        Dim goodi As String
        Dim j As Integer
        Dim firstdiff As Integer
        Dim oldvalue As String


        ' The previous value is kept so the first flag the user changed can be found below.
        oldvalue = VarCollection(item_name).value
        e1 = Nothing
        If VarCollection(item_name).edittype = 3 Then  'stepup checkbox
            If TheItem.SelectedIndices.Count = 0 Then

            Else

                Try
                    For i = 0 To TheItem.Items.Count - 1
                        If TheItem.GetSelected(i) = True Then
                            ' Each item is expected as code:text. j is the position of the last
                            ' colon, so for an item "07:Dental" j is 3, the code is "07", and
                            ' "Dental" is appended to valueenglish followed by " and ".
                            j = InStrRev(TheItem.Items(i), ":")
                            ' For names containing 13H, 14C or SPECIAL, the code comes from the
                            ' lookup entry at the same index instead of from the item text.
                            If item_name.Contains("13H") Or item_name.Contains("14C") Or item_name.Contains("SPECIAL") Then
                                goodi = VarCollection(item_name).lookup(i).value.govalue
                            Else
                                goodi = Mid(TheItem.Items(i), 1, j - 1)
                            End If
                            ' Codes build up with a trailing semicolon, so two selections give a
                            ' string such as "07;12;".
                            e1 = e1 + goodi + ";"
                            VarCollection(item_name).valueenglish = VarCollection(item_name).valueenglish & Mid(TheItem.Items(i), j + 1, Len(TheItem.Items(i))) & " and "
                        End If
                    Next
                    VarCollection(item_name).valueenglish = Mid(VarCollection(item_name).valueenglish, 1, Len(VarCollection(item_name).valueenglish) - 4)  'get rid of last " and "
                Catch r As Exception
                End Try
            End If
        Else

            If TheItem.SelectedIndices.Count = 0 Then

            Else
                ' The flag for the last list item is written first, then one flag for each
                ' remaining item in list order. With four items and the first and last selected,
                ' this gives "1" and then "100", which is "1100".
                If TheItem.GetSelected(TheItem.Items.Count - 1) = True Then
                    e1 = "1"
                Else
                    e1 = "0"
                End If
                For i = 0 To TheItem.Items.Count - 2
                    If TheItem.GetSelected(i) = True Then
                        e1 = e1 + "1"
                    Else
                        e1 = e1 + "0"
                    End If
                Next
                If oldvalue = Nothing Then
                    'nothing to worry about; deal with values first time through
                Else
                    ' Finds the first 1-based position where the new flags differ from the old
                    ' ones; firstdiff stays 0 if none differs. For an old value of "0100" and a
                    ' new one of "1100" it is 1. CheckClear receives that position, and the string
                    ' it returns replaces e1.
                    For i = 1 To Len(oldvalue)
                        If Mid(oldvalue, i, 1) <> Mid(e1, i, 1) Then
                            firstdiff = i
                            Exit For
                        End If
                    Next
                    e1 = SaveItemData.CheckClear(firstdiff, e1, VarCollection, item_name)
                End If
            End If
            ' valueenglish is rebuilt from the final flags, so any change CheckClear made is
            ' reflected in the text.
            VarCollection(item_name).valueenglish = Nothing
            If InStr(e1, "1") = 0 Then
                'do nothing
            Else
                ' A leading 1 means the last list item is selected, and then only the text of the
                ' last lookup entry is used. Otherwise flag position i (from 2) maps to lookup(i -
                ' 1): with "0101", positions 2 and 4 give lookup(1) and lookup(3), joined by " and
                ' ".
                If Mid(e1, 1, 1) = "1" Then
                    VarCollection(item_name).valueenglish = VarCollection(item_name).lookup(VarCollection(item_name).lookup.count).golookup
                Else
                    For i = 2 To Len(e1)
                        If Mid(e1, i, 1) = "1" Then
                            VarCollection(item_name).valueenglish = VarCollection(item_name).valueenglish & VarCollection(item_name).lookup(i - 1).golookup & " and "
                        End If
                    Next
                    VarCollection(item_name).valueenglish = Mid(VarCollection(item_name).valueenglish, 1, Len(VarCollection(item_name).valueenglish) - 4)
                End If
            End If  'if nothing selected
        End If  'if not stepup checkbox
        Return e1
    End Function

    ''' <summary>
    ''' Copies the current row's value into ScreenVars for the grid's variable and validates it,
    ''' returning True when the data is bad. The column that holds the tier choice is given by the
    ''' NUMTIERS lookup of that variable.
    ''' </summary>
    Private Function DataGrid_Validate(ByVal sender As Object) As Boolean
        Dim BadData As Boolean
        Dim thecolumn As Integer
        Dim cell As Object
        thecolumn = PublicDeclares.ScreenVars(sender.tag).lookup("NUMTIERS").golookup
        BadData = False
        cell = sender.currentrow.cells(thecolumn)
        If TypeOf cell Is DataGridViewComboBoxCell Then
            cell = sender.currentrow.cells(thecolumn)
            ' A combo cell still in edit mode has not yet committed its choice to Value, so the
            ' edit is committed before the cell is read.
            If cell.isineditmode Then
                sender.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
            cell = sender.currentrow.cells(thecolumn)
            ' An empty tier choice fails at once. errorflag is set, the user is told, focus goes
            ' back to the grid, and Validate_Item is skipped.
            If cell.value = Nothing Then
                BadData = True
                de_public.errorflag = True
                Share.MsgBox("Please select a tier option.")
                sender.select()
                Return BadData
            Else
                PublicDeclares.ScreenVars(sender.Tag).value = sender.currentrow.cells(thecolumn).value
                de_public.errorflag = False
            End If
        Else
            ' When that column holds no combo cell, the first cell of the current row is stored
            ' instead.
            PublicDeclares.ScreenVars(sender.Tag).value = sender.currentrow.cells(0).value
            de_public.errorflag = False
        End If  'cell is a combobox

        ' The stored value then goes through the item's validation rules, which decide the final
        ' result and errorflag.
        BadData = ValidateFire.Validate_Item(cmbgoto, cmbgoto.SelectedIndex, sender.Tag, PublicDeclares.ScreenVars, PublicDeclares.VarRules)

        If BadData Then
            de_public.errorflag = True
            sender.select()
        Else
            de_public.errorflag = False
        End If
        DataGrid_Validate = BadData
    End Function

    ''' <summary>
    ''' On grids with more than five columns, this clears the last-column combo value on every row
    ''' except the current one, so only one row keeps a tier choice. When a row is selected, it then
    ''' moves the current cell to that column of the current row.
    ''' </summary>
    Public Sub SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer
        If sender.columns.count > 5 Then
            For i = 0 To sender.rows.count - 1
                If i <> sender.currentrow.index Then
                    If TypeOf sender.rows(i).cells(sender.columns.count - 1) Is DataGridViewComboBoxCell Then
                        CType(sender, DataGridView).Rows(i).Cells(sender.columns.count - 1).value = Nothing
                    End If
                End If
            Next
            If sender.selectedrows.count > 0 Then
                CType(sender, DataGridView).CurrentCell = CType(sender, DataGridView).Rows(sender.currentrow.index).Cells(sender.columns.count - 1)

            End If
        End If
    End Sub
    Private Sub ProcessValidate(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' On Error GoTo PROC_EXIT followed by Resume Next means a failing statement is skipped and
        ' execution carries on with the next one, so an error during validation never reaches the
        ' user.
        On Error GoTo PROC_EXIT
        ' Records that validation ran. ProcessLostFocus passes this flag to Lost_Focus.
        DidValidate = True

        ' These two tags are never validated here.
        If sender.Tag = "PBP_D_OPT_SUP_ADD_LBL" Or sender.tag = "PBP_D_OPT_SUP_DELETE_LBL" Then
            Exit Sub
        End If
        ' Setting e.Cancel keeps focus in the control while its value breaks a rule.
        e.Cancel = ValidateFire.Validate_Item(cmbgoto, cmbgoto.SelectedIndex, sender.tag, PublicDeclares.ScreenVars, PublicDeclares.VarRules)
        If e.Cancel = False Then
            ' After a good value, dependent controls are refreshed. On VBID screens the package
            ' copy menu is rebuilt; on other screens that menu is hidden and emptied.
            RunDerived.Update_Controls_After_Item_Entry(sender.Tag, PublicDeclares.ScreenVars, PublicDeclares.ScreenControls)
            If PublicDeclares.de_public.public_screentitle.Contains("VBID") Then
                Me.LoadVBIDPackageMenu()
            Else
                Me.mnuVBIDPacks.Visible = False
                Me.mnuCopyVBID.MenuItems.Clear()
            End If
            ' errorflag mirrors the result. hotkeys ignores Alt shortcuts while it is True.
            PublicDeclares.de_public.errorflag = False
        Else
            PublicDeclares.de_public.errorflag = True
        End If

        Exit Sub

PROC_EXIT:
        Resume Next
    End Sub


    ''' <summary>
    ''' Right-clicking a tagged label opens help for its variable.
    ''' </summary>
    Private Sub ProcessMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If TypeOf sender Is Label Then
            If e.Button = MouseButtons.Right Then
                FormProperties.DisplayHelp(sender.Tag)
            End If
        End If
    End Sub

    Private Sub ProcessLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Clearing the flag here lets ProcessGetFocus show the member-month message again the next
        ' time the field is entered.
        If sender.tag = "PBP_A_EST_MEMB" And hasSeenMembershipPopup = True Then
            hasSeenMembershipPopup = False
        End If

        ' Lost_Focus receives DidValidate together with the control, so it can act on whether
        ' Validating has fired.
        FormEvents.Lost_Focus(cmbgoto, cmbgoto.SelectedIndex, DidValidate, sender.Tag, PublicDeclares.ScreenVars, _
                                  PublicDeclares.VarRules, PublicDeclares.ScreenControls, sender)

    End Sub

    Private Sub ProcessKeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Enter moves focus forward by sending Tab, unless the variable's edittype is 30, a
        ' warning popup has just been shown, or the item is PBP_A_EST_MEMB. When the popup flag or
        ' PBP_A_EST_MEMB holds Enter back, the flag is reset, so after a popup only one Enter is
        ' swallowed. Any other key except F1 also resets it.
        If e.KeyCode = Keys.Enter Then 'if key is enter/return, pass cursor to next
            If PublicDeclares.ScreenVars(sender.tag).edittype <> 30 Then
                If ((e.KeyCode = Keys.Enter) And de_public.have_displayed_warning_popup = False) _
                    And sender.tag <> "PBP_A_EST_MEMB" Then
                    System.Windows.Forms.SendKeys.Send("{TAB}")
                Else
                    de_public.have_displayed_warning_popup = False
                End If
            End If 'if vbpackages list box, don't try to go next on enter next -- interferes with edit process
        ElseIf e.KeyCode = Keys.F1 Then
            ' F1 opens help for the focused control's variable.
            FormProperties.DisplayHelp(sender.Tag)
        Else
            de_public.have_displayed_warning_popup = False
        End If
    End Sub


    Private Sub ProcessKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Errors in the keystroke check or in the assignment are ignored, so typing is never
        ' stopped by an exception.
        On Error Resume Next
        ' KeyStrokeOK is given the typed character, the variable name and ScreenVars. A rejected
        ' character is overwritten with an empty string.
        If FormEvents.KeyStrokeOK(e.KeyChar, sender.tag, PublicDeclares.ScreenVars) = False Then
            e.KeyChar = ""
        End If
    End Sub

    ''' <summary>
    ''' Builds the screen, shows it modally and reports where to go next. The steps run in a fixed
    ''' order: variables are loaded before painting, rules and stored data are loaded before events
    ''' are wired, and the controls exist before data is put into them. startDataEntryflag stays
    ''' True until the data is in the form, so the change handlers and the screen combo ignore
    ''' everything raised during setup.
    ''' </summary>
    Public Sub FormDataEntry(ByVal manual As Boolean, ByVal painted As Boolean, ByVal paintoption As String, ByRef status As String, ByRef screens_id As String, ByVal screens_action As String, ByVal view_only As Boolean, ByVal screen_title As String, ByVal form_title As String)
        On Error GoTo PROC_ERR

        PublicDeclares.startDataEntryflag = True
        ' Filling the combo selects the current screen and raises SelectedIndexChanged. While the
        ' flag is set, ReloadDataEntryScreen only updates the back and next buttons.
        basSilverPlatter.LoadScreenCombo(cmbgoto, screen_title, manual, screens_id)

        ManageVars.Load_Dictionary_Variables(PublicDeclares.ScreenVars, de_public.public_de_screenname)

        If PublicDeclares.de_public.public_de_screensetname = "MRXSS000" Then
            're-key off GO value to avoid worrying about language
            ManageVars.SwitchToReadOnlyVars(PublicDeclares.ScreenVars, screens_id)
            ManageVars.CustomEnableRules(PublicDeclares.ScreenVars, screens_id, Nothing)
        End If

        ' Controls are painted only for the MEDQUEST paint option. The custom painter is used when
        ' de_public.tier is set on the MRXSS000 screen set.
        If painted Then
            If paintoption = "MEDQUEST" Then
                If de_public.tier And PublicDeclares.de_public.public_de_screensetname = "MRXSS000" Then
                    basPaint.PaintVarsMedQuest_Custom(paintoption, PublicDeclares.ScreenVars, Me)
                Else
                    basPaint.PaintVarsMedQuest(paintoption, PublicDeclares.ScreenVars, Me)
                End If
            Else

            End If
        End If

        ' The rule collection is replaced with a new one each time, so rules from the previous
        ' screen do not carry over.
        PublicDeclares.VarRules = Nothing
        PublicDeclares.VarRules = New PublicDeclares.RuleCollection
        ManageVars.Load_Dictionary_Rules_Medquest(PublicDeclares.VarRules, PublicDeclares.ScreenVars)

        ' Stored values are loaded into ScreenVars before derived values and screen-load rules run
        ' on them.
        LoadData.LoadData_Into_Collection_From_Database(PublicDeclares.ScreenVars, PublicDeclares.de_public.public_de_qid, PublicDeclares.de_public.public_de_overridetable)

        ' Handlers are wired after painting, so the painted controls are included.
        AddEvents(Me)

        RunDerived.Run_Derived_Before_Entry(PublicDeclares.ScreenVars, PublicDeclares.VarRules)

        RuleFire.Run_Screen_Load_Rules(PublicDeclares.ScreenVars, PublicDeclares.VarRules)

        ' Fills the map from variable name to controls on this form. ItemSetFocus and many of the
        ' calls in this form look controls up through it.
        ManageVars.Load_Controls_Into_Collection(PublicDeclares.ScreenVars, PublicDeclares.ScreenControls, Me)

        FormProperties.Load_Form_Properties(PublicDeclares.ScreenVars, Me, form_title, PublicDeclares.ScreenControls, view_only)
        ' The Opt Sup Packages menu (Step Up copy) is offered on step-up screens only.
        MenuItem5.Visible = PublicDeclares.de_public.stepup

        ' Values are copied into the controls while the flag is still set, so the change events
        ' this raises are ignored.
        LoadData.LoadData_into_Form(PublicDeclares.ScreenVars, Me)

        PublicDeclares.startDataEntryflag = False


        PBPScreenLoadCustom(PublicDeclares.ScreenVars, PublicDeclares.de_public.public_de_screensetname)

        ' Loadform_event runs before the dialog opens and receives pubcancel and the requested
        ' screen id and action.
        FormEvents.Loadform_event(Me, pubcancel, screens_id, screens_action)

        ' Show the dialog.
        ShowDialog()

        ' ShowDialog blocks until the form closes. Only then are the status and the next screen id
        ' handed back through the ByRef arguments.
        status = pubstatus
        screens_id = screen_id_after_entry
        screens_action = screen_action_after_entry
        Exit Sub
PROC_ERR:
        ' An error anywhere above jumps here, shows the message, and leaves status and screens_id
        ' as they were.
        Share.MsgBox("Error in FormDataEntry:  " + Err.Description)
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuexitvalidate.Click
        ' Moving focus to OK first makes the field being edited run its Validating handler. If a
        ' warning popup has been shown by then, the command stops; otherwise it acts as a click on
        ' OK.
        cmdOK.Focus()
        If PublicDeclares.de_public.have_displayed_warning_popup Then
            Exit Sub
        End If
        cmdOK.performclick()
    End Sub

    ''' <summary>
    ''' Filled by the navigation handlers before they close the form, and copied to the caller's
    ''' screens_id after ShowDialog returns.
    ''' </summary>
    Dim screen_id_after_entry As String
    Dim screen_action_after_entry As String

    Private Sub cmdnext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdnext.Click
        Dim i As Integer


        cmdOK.Cursor = Cursors.WaitCursor

        ' Being on the last combo entry ends the move at once.
        If cmbgoto.SelectedIndex = cmbgoto.Items.Count - 1 Then
            Share.MsgBox("On Last Screen, Cannot Move Next")
            Exit Sub
        End If

        ' Screens is indexed from 1 while cmbgoto is indexed from 0, so the current screen is
        ' Screens(SelectedIndex + 1) and the search starts at the screen after it. With
        ' SelectedIndex 2, the current screen is Screens(3), and the loop checks Screens(4) onward
        ' for the first screen not marked skipme.
        For i = cmbgoto.SelectedIndex + 2 To PublicDeclares.Screens.Count

            If PublicDeclares.Screens(i).skipme = False Then
                screen_id_after_entry = PublicDeclares.Screens(i).id
                screen_action_after_entry = "SHOW"
                ' Forward moves call OK_event with 3. The form closes only if it returns True, and
                ' the search ends either way after the first usable screen.
                If FormEvents.OK_event(3, pubstatus, pubcancel, Nothing, Nothing) Then
                    give_exit_warning = False
                    Me.Close()
                End If
                Exit Sub
            End If
        Next i
        ' Reached when every later screen is marked skipme.
        Share.MsgBox("On Last Screen, Cannot Move Next")
    End Sub

    Private Sub cmdback_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdback.Click
        Dim i As Integer

        cmdOK.Cursor = Cursors.WaitCursor

        If cmbgoto.SelectedIndex = 0 Then
            Share.MsgBox("On First Screen, Cannot Move Previous")
            Exit Sub
        End If

        ' The loop starts at Screens(SelectedIndex), the screen before the current one, and walks
        ' back to Screens(1), taking the first screen not marked skipme. Screens(i - 1 + 1) is
        ' simply Screens(i).
        For i = cmbgoto.SelectedIndex To 1 Step -1
            If PublicDeclares.Screens(i).skipme = False Then
                screen_id_after_entry = PublicDeclares.Screens(i - 1 + 1).id
                Exit For
            End If
        Next i
        ' If no target id is set, nothing happens.
        If screen_id_after_entry = Nothing Then Exit Sub

        screen_action_after_entry = "SHOW"
        ' Backward moves call OK_event with 2 and close only if it returns True.
        If FormEvents.OK_event(2, pubstatus, pubcancel, Nothing, Nothing) Then
            give_exit_warning = False
            Me.Close()
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim next_screen_id As String
        Dim item_name As String
        Dim ok As Boolean

        cmdOK.Cursor = Cursors.WaitCursor

        ' OK_event with 0 can veto the close and may supply a screen id and item name. With no id,
        ' the form closes. An id equal to the current screen sends the user to item_name on this
        ' screen instead. Any other id becomes the next screen, and the form closes.
        ok = FormEvents.OK_event(0, pubstatus, pubcancel, next_screen_id, item_name)
        If ok = False Then
            cmdOK.Cursor = Cursors.Arrow
            Exit Sub
        End If
        give_exit_warning = False


        If next_screen_id = Nothing Then
            Me.Close()
        Else
            If PublicDeclares.Screens(cmbgoto.SelectedIndex + 1).id = next_screen_id Then
                ItemSetFocus(item_name)
                cmdOK.Cursor = Cursors.Arrow
                Exit Sub
            Else
                screen_id_after_entry = next_screen_id
            End If
            Me.Close()

        End If
        cmdOK.Cursor = Cursors.Arrow

    End Sub
    ''' <summary>
    ''' Focuses the first control registered for item_name that is neither a Label nor a GroupBox.
    ''' If a RadioButton is met first, nothing is focused. Any error ends the routine silently.
    ''' </summary>
    Private Sub ItemSetFocus(ByVal item_name As String)
        On Error GoTo EXIT_SUB

        Dim i As Integer
        Dim thiscontrol As Control
        'THIS ROUTINE SETS FOCUS AND SELECTS THE APPROPRIATE ITEM
        For i = 0 To PublicDeclares.ScreenControls(item_name).Count - 1
            thiscontrol = PublicDeclares.ScreenControls(item_name).Item(i)
            If TypeOf thiscontrol Is Label Or TypeOf thiscontrol Is GroupBox Then
                GoTo JUST_SKIP_IT
            ElseIf TypeOf thiscontrol Is RadioButton Then
                Exit Sub
            Else
                thiscontrol.Focus()
                Exit For
            End If
JUST_SKIP_IT:
        Next
        Exit Sub

EXIT_SUB:


    End Sub
    Private Sub cmdcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdcancel.Click
        ' Cancel calls OK_event with 1 and closes only if it returns True.
        If FormEvents.OK_event(1, pubstatus, pubcancel, Nothing, Nothing) Then
            give_exit_warning = False
            Me.Close()
        End If
    End Sub

    Private Sub frmdataentry_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' The close is cancelled whenever Exit_Event returns True for the current pubcancel.
        e.Cancel = FormEvents.Exit_Event(pubcancel)
    End Sub

    Private Sub MenuItem13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuexit.Click
        ' Uses the same focus-then-check pattern as the other menu commands, then acts as a click
        ' on Cancel.
        cmdOK.Focus()
        If PublicDeclares.de_public.have_displayed_warning_popup Then
            Exit Sub
        End If
        cmdcancel.performclick()
    End Sub

    Private Sub cmbgoto_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbgoto.KeyUp
        If e.KeyCode = Keys.F1 Then
            ' F1 on the screen combo shows help for the whole screen rather than one item.
            FormProperties.DisplayHelp(de_public.public_de_screenname)
        End If
    End Sub

    ''' <summary>
    ''' Set by cmbgoto_KeyDown when Up is pressed. ReloadDataEntryScreen reads it once to choose
    ''' which way to search past skipped screens.
    ''' </summary>
    Dim arrowup As Boolean


    ''' <summary>
    ''' Runs on every change of the screen combo. It first enables or disables Back and Next for the
    ''' new position, which also happens during loading. After that it picks a target screen and
    ''' closes the form through OK_event with 2, so the caller can show that screen.
    ''' </summary>
    Public Sub ReloadDataEntryScreen()
        Dim i As Integer
        Dim movingup As Boolean

        ' arrowup is cleared as soon as it is read, so it affects only the move that followed the
        ' Up key.
        If arrowup = True Then
            arrowup = False
            movingup = True
        End If

        If cmbgoto.SelectedIndex = 0 Then
            cmdback.Enabled = False
            mnuback.Enabled = False
        Else
            cmdback.Enabled = True
            mnuback.Enabled = True
        End If
        If cmbgoto.SelectedIndex = cmbgoto.Items.Count - 1 Then
            cmdnext.Enabled = False
            mnunext.Enabled = False
        Else
            cmdnext.Enabled = True
            mnunext.Enabled = True
        End If

        If PublicDeclares.startDataEntryflag Then
            Exit Sub
        End If

        ' If the chosen screen is skipped, an Up move searches backward from
        ' Screens(SelectedIndex) to Screens(2), and any other move searches forward from the
        ' screen after it. With SelectedIndex 4 after Up, Screens(5) is skipped, and Screens(4), 3
        ' and 2 are tried in turn. An Up move at index 0 or 1 searches forward instead.
        If PublicDeclares.Screens(cmbgoto.SelectedIndex + 1).skipme = True Then
            If movingup And cmbgoto.SelectedIndex > 1 Then
                For i = cmbgoto.SelectedIndex To 2 Step -1
                    If PublicDeclares.Screens(i).skipme = False Then
                        screen_id_after_entry = PublicDeclares.Screens(i).id
                        Exit For
                    End If
                Next i
            Else
                For i = cmbgoto.SelectedIndex + 2 To PublicDeclares.Screens.Count
                    If PublicDeclares.Screens(i).skipme = False Then
                        screen_id_after_entry = PublicDeclares.Screens(i).id
                        Exit For
                    End If
                Next i
            End If
        Else
            screen_id_after_entry = PublicDeclares.Screens(cmbgoto.SelectedIndex + 1).id
        End If

        screen_action_after_entry = "SHOW"
        If FormEvents.OK_event(2, pubstatus, pubcancel, Nothing, Nothing) Then
            give_exit_warning = False
            Me.Close()
        End If
    End Sub

    Private Sub cmbgoto_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbgoto.SelectedIndexChanged
        ReloadDataEntryScreen()
    End Sub

    ''' <summary>
    ''' After validating all controls, reads the squishid and option identifier from the first row
    ''' of the override table's record set and passes them to CopyStepUps. Concatenating with
    ''' Nothing turns a DBNull field into an empty string.
    ''' </summary>
    Private Sub MenuItem12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStepUp.Click
        Dim squishid As String
        Dim qid As String
        cmdOK.Focus()
        If PublicDeclares.de_public.have_displayed_warning_popup Then
            Exit Sub
        End If
        ' Errors are trapped only from here on, after the popup check, and they end the command
        ' without a message.
        On Error GoTo EXIT_SUB

        ValidateChildren()
        Dim optgender As DataRow
        optgender = PublicDeclares.ScreensetRecordSets(PublicDeclares.de_public.public_de_overridetable).zDataTable.rows(0)
        squishid = optgender.Item("squishid") & Nothing
        qid = optgender.Item("pbp_d_opt_identifier") & Nothing
        CopyStepUps(PublicDeclares.de_public.public_de_overridetable, squishid, PublicDeclares.de_public.public_de_dataconn, PublicDeclares.de_public.public_de_qid, qid, PublicDeclares.de_public.pubuserid)
EXIT_SUB:

    End Sub

    Private Sub frmdataentry_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closes started by the user are blocked while give_exit_warning is True. The hint appears
        ' only under UsingSAPI, but the close is cancelled either way. Me.Close also counts as a
        ' user close, which is why the button paths clear the flag before closing.
        If give_exit_warning Then
            If e.CloseReason = CloseReason.UserClosing Then
                If PublicDeclares.de_public.accessoptions.UsingSAPI Then
                    Share.FuOKMsgBox("Select Exit (Validate) or Exit (No Validate) to close window.")
                Else

                End If
                e.Cancel = True
            Else
            End If
        Else
        End If
    End Sub
    ''' <summary>
    ''' Sets the starting state of the navigation buttons and menu items from the combo position.
    ''' </summary>
    Private Sub frmdataentry_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        give_exit_warning = True

        'GO BACK BUTTON
        If cmbgoto.SelectedIndex > 1 Then

            ' Here Back is enabled only past the second entry. Index 1 is handled by the checks at
            ' the end of this handler.
            cmdback.Enabled = True
            cmdback.ForeColor = System.Drawing.Color.Black

            mnuback.Enabled = True
        Else

            cmdback.Enabled = False
            mnuback.Enabled = False
        End If

        'GO NEXT BUTTON
        'disable go next button for last screen

        If cmbgoto.SelectedIndex = cmbgoto.Items.Count - 1 Then

            cmdnext.Enabled = False
            mnunext.Enabled = False
        Else
            cmdnext.Enabled = True
            cmdnext.ForeColor = System.Drawing.Color.Black
            mnunext.Enabled = True
        End If

        cmdOK.ForeColor = System.Drawing.Color.Black
        cmdcancel.ForeColor = System.Drawing.Color.Black
        Me.KeyPreview = True

        ' On a Tier Model screen whose model grid was not pre-populated, the grid starts with no
        ' selected row, so no tier is chosen until the user picks one.
        If InStr(cmbgoto.SelectedItem, "Tier Model") Then
            If ScreenVars("MRX_FORM_MODEL_TYPE").lookup("PREPOPPED").golookup = "False" Then

                CType(Controls("MRX_FORM_MODEL_TYPE"), DataGridView).ClearSelection()

            End If
        End If

        'ENABLE BACK BUTTON FOR SCREEN # 2 (SINCE SCREEN # 1 SKIPPED (19 - 19A)
        If ((InStr(cmbgoto.SelectedItem, "19b Additional Benefits for VBID")) And (Screens.Count >= 2) And (cmbgoto.SelectedIndex = 1)) Then
            cmdback.Enabled = True
            mnuback.Enabled = True
        End If
        ' At index 1, Back is enabled when the first screen is not skipped. The VBID 19b check
        ' above enables it at index 1 regardless of that.
        If Screens.Count >= 2 And cmbgoto.SelectedIndex = 1 And Screens(1).skipme = False Then
            cmdback.Enabled = True
            mnuback.Enabled = True
        End If

    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        cmdOK.Focus()
        If PublicDeclares.de_public.have_displayed_warning_popup Then
            Exit Sub
        End If

        ' Validates all controls and asks for a printer. It then waits three seconds while still
        ' processing messages, so the form can repaint before PrintForm1 prints its client area.
        ' Printing errors are ignored.
        Me.ValidateChildren()
        Try
            Dim DialogResult As Integer
            DialogResult = MyPrintDialog.ShowDialog ' Display the printer dialog window

            ' If we press "OK", Then print the selected document
            If DialogResult = System.Windows.Forms.DialogResult.OK Then
                PrintForm1.PrinterSettings = MyPrintDialog.PrinterSettings
                Pause(3000)
                PrintForm1.Print(Me, PowerPacks.Printing.PrintForm.PrintOption.ClientAreaOnly)
            End If
        Catch ex As Exception
        End Try

    End Sub
    Private Sub mnuPreICLLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub mnuGapLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub mnuPostOOPLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub
    'Multiline textbox print
    Private formImage As Drawing.Bitmap
    ''' <summary>
    ''' GDI raster operation that copies source pixels straight to the destination.
    ''' </summary>
    Const SRCCOPY As Integer = &HCC0020                                    ' Raster Operation
    Declare Function BitBlt Lib "gdi32.dll" (ByVal hdcDest As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal hdcSrc As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Boolean

    ''' <summary>
    ''' Captures the form into formImage with BitBlt and prints it through MyPrintDocument, whose
    ''' PrintPage handler draws the image. Under UsingSAPI it prints without showing the print
    ''' dialog.
    ''' </summary>
    Public Sub PrintForm(Optional ByVal fullWindow As Boolean = False)
        Dim frmGraphics As Drawing.Graphics = Me.CreateGraphics(),                                     ' Graphics object of the Form
            imgGraphics As Drawing.Graphics                                                            ' Graphics object of the Bitmap

        If fullWindow Then                                                                             ' Capture the Entire Window
            formImage = New Drawing.Bitmap(Me.Width, Me.Height, frmGraphics)
        Else                                                                                           ' Capture just the Client Area
            formImage = New Drawing.Bitmap(Me.ClientRectangle.Width, Me.ClientRectangle.Height, frmGraphics)
        End If

        imgGraphics = Drawing.Graphics.FromImage(formImage)                                            ' Create graphics thru our Bitmap

        ' Both device contexts are taken before the copy and released after it. A Graphics object
        ' cannot be drawn on while its handle is held.
        Dim dc1 As IntPtr = frmGraphics.GetHdc, dc2 As IntPtr = imgGraphics.GetHdc                     ' Get device context handles

        If fullWindow Then                                                                             ' Again Enitre Window vs Client Area?
            ' Assumes the window has equal side borders, with the rest of the extra height at the
            ' top. For an 800×600 window with a 784×562 client area, widthDelta is 16 and
            ' heightDelta is 38, so copying starts 8 pixels left of and 30 pixels above the client
            ' origin.
            Dim widthDelta As Integer = Me.Width - Me.ClientRectangle.Width, _
                heightDelta As Integer = Me.Height - Me.ClientRectangle.Height                          ' Calculate borders total sizes

            BitBlt(dc2, 0, 0, Me.ClientRectangle.Width + widthDelta, Me.ClientRectangle.Height + heightDelta, _
                     dc1, -widthDelta \ 2, -(heightDelta - widthDelta \ 2), SRCCOPY)                    ' Center offset the capture 
        Else
            BitBlt(dc2, 0, 0, Me.ClientRectangle.Width, Me.ClientRectangle.Height, _
                     dc1, Me.ClientRectangle.X, Me.ClientRectangle.Y, SRCCOPY)                          ' Perform the capture
        End If

        frmGraphics.ReleaseHdc(dc1)                                                                    '{ Release the device contexts
        imgGraphics.ReleaseHdc(dc2)                                                                    '}
        imgGraphics.Dispose()                                                                          ' Kill old image graphics object

        If de_public.accessoptions.UsingSAPI Then
            MyPrintDocument.Print()
        Else

            MyPrintDialog.Document = MyPrintDocument                                                       ' Set the documnet being Printed
            If MyPrintDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then                             ' Show print dialog to user
                MyPrintDocument.Print()                                                                    ' Print it
            End If
        End If

        frmGraphics.Dispose()                                                                          ' Kill old form graphics object
    End Sub

    Private Sub PrintDocument1_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles MyPrintDocument.PrintPage
        ' Draws the captured image at 100, 200 on the page. PrintForm must have set formImage
        ' first.
        e.Graphics.DrawImage(formImage, 100, 200)                                                      ' Draw the image
    End Sub


    Private Sub MenuItem15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnunext.Click
        ' Focusing Next first lets the edited field validate. The command stops if a warning popup
        ' has been shown; otherwise it validates all controls and clicks Next.
        cmdnext.Focus()
        If PublicDeclares.de_public.have_displayed_warning_popup Then
            Exit Sub
        End If
        Me.ValidateChildren()
        cmdnext.PerformClick()
    End Sub

    Private Sub MenuItem14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuback.Click
        ' Same pattern as the Next menu command, ending in a click on Back.
        cmdback.Focus()
        If PublicDeclares.de_public.have_displayed_warning_popup Then
            Exit Sub
        End If
        Me.ValidateChildren()
        cmdback.PerformClick()
    End Sub

    Private Sub mnugeneralhelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnugeneralhelp.Click
        cmdOK.Focus()
        If PublicDeclares.de_public.have_displayed_warning_popup Then
            Exit Sub
        End If

        Me.ValidateChildren()

        ' Under UsingSAPI, closing instructions are shown before the general help page opens.
        If PublicDeclares.de_public.accessoptions.UsingSAPI Then
            MessageBox.Show("NOTE:  Instructions for closing the Help window:  " + vbNewLine + "To Close the Help Window, please the Alt and F4 keys", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        GetGeneralHelpNew(Me.ParentForm, "Documents/dataentryscreen.htm")

    End Sub

    Private Sub mnuabout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuabout.Click
        cmdOK.Focus()
        If PublicDeclares.de_public.have_displayed_warning_popup Then
            Exit Sub
        End If
        Me.ValidateChildren()
        frmAbout.ShowDialog()
    End Sub

    Private Sub mnucategoryhelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucategoryhelp.Click
        cmdOK.Focus()
        If PublicDeclares.de_public.have_displayed_warning_popup Then
            Exit Sub
        End If
        Me.ValidateChildren()
        FormProperties.DisplayHelp(de_public.public_de_screenname)
    End Sub

    ''' <summary>
    ''' Clears the variable of the control the context menu was opened on, saves the empty value and
    ''' reruns the dependent logic.
    ''' </summary>
    Private Sub mnuClearValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuclearvalue.Click
        Dim Varname As String
        Varname = ContextMenu1.SourceControl.Tag

        ' Read-only variables, edittypes 39 and 40, and the listed names cannot be cleared. The
        ' list test is a substring search, so a name counts as listed when it appears anywhere in
        ' the semicolon-joined string.
        If PublicDeclares.ScreenVars(Varname).svreadonly _
            Or PublicDeclares.ScreenVars(Varname).edittype = 39 Or PublicDeclares.ScreenVars(Varname).edittype = 40 _
            Or InStr("PBP_C_OON_YN;PBP_C_POS_YN;PBP_C_VT_US_YN;MRX_BENEFIT_TYPE;", Varname) > 0 Then
            Share.MsgBox("This variable may not be cleared.")
            Exit Sub
        ElseIf PublicDeclares.ScreenVars(Varname).edittype = 51 Then 'clear multi list all a violation of tier validation routines
            Dim this_cell = CType(ContextMenu1.SourceControl(), DataGridView).CurrentRow.Cells(CType(ContextMenu1.SourceControl(), DataGridView).CurrentRow.Cells.Count - 1)
            If TypeOf this_cell Is DataGridViewComboBoxCell Then
                CType(ContextMenu1.SourceControl(), DataGridView).EndEdit()
                CType(ContextMenu1.SourceControl(), DataGridView).CurrentRow.Cells(CType(ContextMenu1.SourceControl(), DataGridView).CurrentRow.Cells.Count - 1).Value = Nothing
            End If
            CType(ContextMenu1.SourceControl(), DataGridView).ClearSelection()
            PublicDeclares.ScreenVars(Varname).value = Nothing
            SaveData.Save_Item_To_Database(PublicDeclares.ScreenVars(Varname).value, PublicDeclares.de_public.public_de_dataconn, Varname, PublicDeclares.ScreenVars, PublicDeclares.de_public.public_de_overridetable, PublicDeclares.de_public.public_de_qid)
            SaveData.Save_Item_To_Database(Nothing, PublicDeclares.de_public.public_de_dataconn, eVar(v.MRX_FORM_MODEL_DESC), PublicDeclares.ScreenVars, PublicDeclares.de_public.public_de_overridetable, PublicDeclares.de_public.public_de_qid)
            basSilverPlatter.SaveSQLToDatabaseRaw("PBPMRX_T", PublicDeclares.de_public.GenericWhere, eVar(v.MRX_TIER_LABEL_LIST), Nothing)
            basSilverPlatter.SaveSQLToDatabaseRaw("PBPMRX_P", PublicDeclares.de_public.GenericWhere, eVar(v.MRX_TIER_POST_LABEL_LIST), Nothing)
        Else

            ' Other variables are emptied, marked action_triggered and saved. Enable/disable
            ' state, derived values, changed control properties and validation rules are then
            ' rerun in that order, and the disabled controls' values are reloaded last.
            PublicDeclares.ScreenVars(Varname).value = Nothing
            PublicDeclares.ScreenVars(ContextMenu1.SourceControl.Tag).action_triggered = True
            SaveData.Save_Item_To_Database(PublicDeclares.ScreenVars(Varname).value, PublicDeclares.de_public.public_de_dataconn, Varname, PublicDeclares.ScreenVars, PublicDeclares.de_public.public_de_overridetable, PublicDeclares.de_public.public_de_qid)
            EnableDisable.Enable_Disable_Item(Varname, PublicDeclares.ScreenVars, PublicDeclares.VarRules, PublicDeclares.ScreenControls)
            RunDerived.Run_Derive_After_Item_Entry(Varname, PublicDeclares.ScreenVars, PublicDeclares.VarRules, PublicDeclares.ScreenControls)
            FormProperties.Load_Changed_Items_Enable_Value_Properties(PublicDeclares.ScreenVars, PublicDeclares.ScreenControls)
            Inference.FireItemValidateRules(cmbgoto, cmbgoto.SelectedIndex, Varname, PublicDeclares.ScreenVars, PublicDeclares.VarRules, "", True, True, True)
            FormProperties.Load_All_Disabled_Value_Properties(PublicDeclares.ScreenVars, PublicDeclares.ScreenControls)
        End If
    End Sub


    ''' <summary>
    ''' Waits by polling the clock and calling DoEvents, so the form keeps painting and handling
    ''' input during the wait, and other event handlers can run inside it.
    ''' </summary>
    Public Sub Pause(ByVal Milliseconds As Integer)
        Dim StopTime As Date = Now.AddMilliseconds(Milliseconds)

        Do While StopTime > Now
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    Private Sub mnuGapLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub mnuPreICLLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Turns a semicolon-separated list of field names into their titles from the dictionary's
    ''' master table, each title preceded by one space. Apostrophes are doubled before a name goes
    ''' into the SQL text. A name with no master row adds nothing. Nothing or an empty string
    ''' returns Nothing, because an empty string equals Nothing in a Visual Basic string comparison.
    ''' </summary>
    Function SpeakLabels(ByVal speak_labels As String) As String
        Dim thislabel As String
        Dim allspoken As String
        Dim i As Integer
        Dim number_of_labels As Integer
        Dim speak_items As DataSet
        allspoken = Nothing
        thislabel = Nothing
        speak_items = Nothing
        If speak_labels = Nothing Then
            Return Nothing
        Else
            number_of_labels = Share.CountFor(speak_labels, ";")
            For i = 0 To number_of_labels - 1
                thislabel = Share.ParseChar(speak_labels, i, ";")
                speak_items = Transaction.OpenRecordset("SELECT fieldtitle from master WHERE fieldname = '" + Replace(thislabel, "'", "''") + "'", PBPDictConn, Nothing)
                If speak_items.Tables("BASE").Rows.Count > 0 Then
                    allspoken = allspoken + Space(1) + Trim(speak_items.Tables("BASE").Rows(0).Item("fieldtitle") & Nothing)
                End If
                speak_items.Dispose()
            Next
            Return (allspoken)
        End If
    End Function

    ''' <summary>
    ''' Builds the same space-prefixed title string as SpeakLabels through the same per-name
    ''' lookups.
    ''' </summary>
    Function SpeakLabelsEnd(ByVal speak_labels As String) As String
        Dim thislabel As String
        Dim allspoken As String
        Dim i As Integer
        Dim number_of_labels As Integer
        Dim speak_items As DataSet
        allspoken = Nothing
        thislabel = Nothing
        speak_items = Nothing
        If speak_labels = Nothing Then
            Return Nothing
        Else
            number_of_labels = Share.CountFor(speak_labels, ";")
            For i = 0 To number_of_labels - 1
                thislabel = Share.ParseChar(speak_labels, i, ";")
                speak_items = Transaction.OpenRecordset("SELECT fieldtitle from master WHERE fieldname = '" + Replace(thislabel, "'", "''") + "'", PBPDictConn, Nothing)
                If speak_items.Tables("BASE").Rows.Count > 0 Then
                    allspoken = allspoken + Space(1) + Trim(speak_items.Tables("BASE").Rows(0).Item("fieldtitle") & Nothing)
                End If
                speak_items.Dispose()
            Next
            Return (allspoken)
        End If
    End Function

    ''' <summary>
    ''' Handles Alt shortcuts at form level. KeyPreview, set in the Load handler, lets the form see
    ''' keys before the focused control does. Shortcuts are ignored while errorflag is set, so a
    ''' field that failed validation cannot be bypassed this way.
    ''' </summary>
    Private Sub hotkeys(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If de_public.errorflag Then
            Exit Sub
        End If

        ' Keys below 37 are skipped; every key handled here has a code above 36, and Left is 37.
        ' Focus moves to the button first so the current field validates, and then its click
        ' handler is called directly. Alt+Right or Alt+N goes next, Alt+Left or Alt+P goes back,
        ' Alt+V is OK and Alt+X is Cancel.
        If e.Alt And e.KeyCode > 36 Then
            Try
                Select Case e.KeyCode
                    Case Keys.Right, Keys.N
                        cmdnext.Focus()
                        cmdnext_Click(cmdnext, e)
                    Case Keys.Left, Keys.P
                        cmdback.Focus()
                        cmdback_Click(cmdback, e)
                    Case Keys.V
                        cmdOK.Focus()
                        cmdOK_Click(cmdOK, e)
                    Case Keys.X
                        cmdcancel.Focus()
                        cmdcancel_Click(cmdcancel, e)
                End Select
            Catch
                'do nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The four command buttons show white text while the mouse is over them and black text once it
    ''' leaves.
    ''' </summary>
    Private Sub DataEntryMouseEnter(ByVal sender As Object, _
                                    ByVal e As System.EventArgs) _
                                    Handles cmdback.MouseEnter, cmdcancel.MouseEnter, cmdnext.MouseEnter, cmdOK.MouseEnter

        Dim clickedButton As Button = DirectCast(sender, Button)
        clickedButton.ForeColor = Color.White
    End Sub

    Private Sub Button_Leave(ByVal sender As Object, _
                            ByVal e As System.EventArgs) _
                            Handles cmdback.MouseLeave, cmdcancel.MouseLeave, cmdnext.MouseLeave, cmdOK.MouseLeave

        Dim clickedButton As Button = DirectCast(sender, Button)
        clickedButton.ForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' Runs when a To Package item is clicked. The sender's text gives the target number, and its
    ''' parent From Package item gives the source. Val reads the digits after '#', so "From Package
    ''' #3" gives 3. After two confirmations, each table for the screen has its target-package rows
    ''' replaced with a copy of the source rows, and the screen data is reloaded.
    ''' </summary>
    Sub CopyVBIDPackage(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ans As Object
        Dim from As Integer
        Dim toPackage As Integer
        Dim tableslist, idfieldname, tablenames, onetable, thetable, qidsql As String
        If Not de_public.public_screentitle.Contains("VBID") Then
            Exit Sub
        End If

        cmdOK.Focus()
        If PublicDeclares.de_public.have_displayed_warning_popup Then
            Exit Sub
        End If
        ans = Share.MsgBoxYN("Copy " & sender.parent.text & " " & sender.text & "?")
        If ans = MsgBoxResult.Yes Then
            Cursor.Current = Cursors.WaitCursor
            from = Val(Mid(sender.parent.text, InStr(sender.parent.text, "#") + 1))
            toPackage = Val(Mid(sender.text, InStr(sender.text, "#") + 1))

            tableslist = Nothing
            idfieldname = Nothing
            tablenames = Nothing
            ' The QID is escaped once and reused in every statement.
            qidsql = Replace(PublicDeclares.de_public.public_de_qid, "'", "''")
            Try
                ' The screen title decides which tables and which id column are copied. Each list
                ' ends with ';' because the loops below cut the text at each semicolon.
                If UCase(PublicDeclares.de_public.public_screentitle).Contains("19A") Or PublicDeclares.de_public.public_screentitle.Contains("#19 VBID") Then
                    idfieldname = "PBP_VBID_GROUP_ID"
                    tableslist = "PBPB19_VBID;PBPB19_2_VBID;PBPB19_3_VBID;PBPB1_B19A_VBID;PBPB1_2_B19A_VBID;PBPB2_B19A_VBID;"
                ElseIf UCase(PublicDeclares.de_public.public_screentitle).Contains("19B") Then
                    idfieldname = "PBP_VBID_GROUP_ID"
                    Dim listtotable As String
                    ' On 19B screens, the table set depends on the source package's category list,
                    ' read from PBPB19_4_VBID. GetVBID_TableInfo maps each category to its table
                    ' names, which are appended once each.
                    listtotable = Trim(basCopyPriorYear.Get_Single_value("SELECT PBP_B19B_ADD_NMC_BENDESC_CATS FROM PBPB19_4_VBID WHERE QID = '" & qidsql & "' and PBP_VBID_GROUP_ID = '" & from & "'", basPBPShare.VBIDDataConn))
                    onetable = Nothing
                    tableslist = "PBPB19_4_VBID;"
                    Do
                        ' Each pass takes the text before the first ';' and drops it together with
                        ' its separator, so the list read from the database must end in ';'.
                        onetable = Mid(listtotable, 1, InStr(listtotable, ";") - 1)
                        listtotable = Mid(listtotable, onetable.Length + 2)
                        GetVBID_TableInfo(onetable, Nothing, Nothing, tablenames, Nothing, Nothing)
                        If Not tableslist.contains(tablenames) Then
                            tableslist = tableslist + tablenames + ";"
                        End If
                        If tablenames = "PBPB14_2_VBID;PBPB14_3_VBID" Then
                            tablenames = "PBPB14_2_VBID"
                        End If
                        tablenames = ""
                    Loop Until listtotable = ""

                ElseIf PublicDeclares.de_public.public_de_screensetname = "MRXSS000" Then
                    idfieldname = "MRX_TIER_GROUP_ID"
                    tableslist = "PBPMRX_VBID;PBPMRX_T_VBID;PBPMRX_P_VBID;"
                Else
                    Share.MsgBox("Copy error 67ERg. Data has not been affected.")

                End If
            Catch
            End Try
            Cursor.Current = Cursors.Default
            ' tableslist stays Nothing when the title matched no case or a failure happened above,
            ' and then nothing is copied.
            If tableslist <> Nothing Then
                ans = Share.MsgBoxYN("This will delete and replace any and all data in Package #" & toPackage & ". Continue?")
                If ans = MsgBoxResult.Yes Then
                    Cursor.Current = Cursors.WaitCursor
                    Try
                        Try
                            ' Record set connections other than the VBID one are closed during the
                            ' copy and reopened afterwards.
                            For Each set_record_set As clsPublicRecordsets In ScreensetRecordSets
                                If set_record_set.zobjConn.ConnectionString <> VBIDDataConn Then
                                    set_record_set.zobjConn.Close()
                                End If
                            Next
                        Catch r As Exception
                        End Try
                        Do
                            ' For each table, the target package rows are deleted, SELECT INTO
                            ' creates the scratch table TEMP_DATA from the source package rows,
                            ' the copy is renumbered to the target, inserted back, and TEMP_DATA
                            ' is dropped. TEMP_DATA must not already exist, because SELECT INTO
                            ' creates it.
                            thetable = Mid(tableslist, 1, InStr(tableslist, ";") - 1)
                            tableslist = Mid(tableslist, thetable.Length + 2)
                            If thetable = "" Then
                                'nothing to do
                            Else
                                Transaction.TransactionExecute(basPBPShare.VBIDDataConn, "DELETE FROM " & thetable & " WHERE QID = '" & qidsql & "' and " & idfieldname & "= '" & toPackage & "'")
                                Transaction.TransactionExecute(basPBPShare.VBIDDataConn, "SELECT " & thetable & ".* INTO TEMP_DATA FROM " & thetable & " WHERE QID = '" & qidsql & "' and " & idfieldname & "= '" & from & "'")
                                Transaction.TransactionExecute(basPBPShare.VBIDDataConn, "UPDATE TEMP_DATA SET " & idfieldname & " = '" & toPackage & "'")
                                Transaction.TransactionExecute(basPBPShare.VBIDDataConn, "INSERT INTO " + thetable + " SELECT * FROM TEMP_DATA")
                                Transaction.TransactionExecute(basPBPShare.VBIDDataConn, "DROP TABLE TEMP_DATA")
                                ' PBPB14_2_VBID rows are always copied together with
                                ' PBPB14_3_VBID, using the same steps.
                                If thetable = "PBPB14_2_VBID" Then
                                    Transaction.TransactionExecute(basPBPShare.VBIDDataConn, "DELETE FROM PBPB14_3_VBID WHERE QID = '" & qidsql & "' and " & idfieldname & "= '" & toPackage & "'")
                                    Transaction.TransactionExecute(basPBPShare.VBIDDataConn, "SELECT PBPB14_3_VBID.* INTO TEMP_DATA FROM PBPB14_3_VBID WHERE QID = '" & qidsql & "' and " & idfieldname & "= '" & from & "'")
                                    Transaction.TransactionExecute(basPBPShare.VBIDDataConn, "UPDATE TEMP_DATA SET " & idfieldname & " = '" & toPackage & "'")
                                    Transaction.TransactionExecute(basPBPShare.VBIDDataConn, "INSERT INTO PBPB14_3_VBID SELECT * FROM TEMP_DATA")
                                    Transaction.TransactionExecute(basPBPShare.VBIDDataConn, "DROP TABLE TEMP_DATA")
                                End If

                            End If
                        Loop Until tableslist = ""
                        ' The thread sleeps five seconds before the connections are reopened, and
                        ' the window does not respond during that time.
                        Threading.Thread.Sleep(5000)
                        Try
                            For Each set_record_set As clsPublicRecordsets In ScreensetRecordSets
                                If set_record_set.zobjConn.State <> ConnectionState.Open Then
                                    set_record_set.zobjConn.Open()
                                End If
                            Next
                        Catch r As Exception
                        End Try
                        basSilverPlatter.RefreshPublicRecordsets(True)
                        ' The reload runs with startDataEntryflag set, so refilling the combo and
                        ' the controls is not taken as user entry. The flag is cleared again on
                        ' both success and failure.
                        PublicDeclares.startDataEntryflag = True
                        basSilverPlatter.SilverLoadAllScreens(PublicDeclares.Screens(cmbgoto.SelectedIndex + 1).id, Nothing, Nothing, de_public.public_manual, de_public.public_de_screensetname, PublicDeclares.Screens)

                        basSilverPlatter.LoadScreenCombo(cmbgoto, PublicDeclares.Screens(cmbgoto.SelectedIndex + 1).title, de_public.public_manual, PublicDeclares.Screens(cmbgoto.SelectedIndex + 1).id)
                        LoadData.LoadData_Into_Collection_From_Database(PublicDeclares.ScreenVars, PublicDeclares.de_public.public_de_qid, PublicDeclares.de_public.public_de_overridetable)
                        RunDerived.Run_Derived_Before_Entry(PublicDeclares.ScreenVars, PublicDeclares.VarRules)
                        RuleFire.Run_Screen_Load_Rules(PublicDeclares.ScreenVars, PublicDeclares.VarRules)

                        LoadData.LoadData_into_Form(PublicDeclares.ScreenVars, de_public.currentform)
                        For i As Integer = 1 To PublicDeclares.ScreenVars.Count
                            PublicDeclares.ScreenVars(i).action_triggered = True
                        Next
                        FormProperties.Load_Changed_Items_Enable_Value_Properties(PublicDeclares.ScreenVars, PublicDeclares.ScreenControls)
                        PublicDeclares.startDataEntryflag = False
                        Cursor.Current = Cursors.Default
                        Share.FuOKMsgBox("Package #" & from & " successfully copied to Package #" & toPackage)
                    Catch r As Exception
                        PublicDeclares.startDataEntryflag = False
                        Share.MsgBox(r.Message + "Error Copying VBID Package data")

                    End Try

                Else
                    Exit Sub
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the Copy VBID submenu on VBID screens. The package count is read from the screen's
    ''' table unless maxPackage is passed in. For each package i, a From Package #i item gets a To
    ''' Package #j child for every other j, so three packages give three From items with two targets
    ''' each, six handlers in all. With one package or none, the menu is hidden.
    ''' </summary>
    Sub LoadVBIDPackageMenu(Optional ByVal maxPackage As Integer = 0)
        Dim thispackagemenu As MenuItem
        Dim inpackages As MenuItem
        Dim idfield As String
        Dim tablename As String
        If Not de_public.public_screentitle.Contains("VBID") Then
            Exit Sub
        End If
        Dim i, j As Integer
        tablename = Nothing
        idfield = Nothing
        Me.mnuCopyVBID.MenuItems.Clear()
        Me.mnuVBIDPacks.Text = "VBID/UF/SSBCI Packages"
        Try
            ' 19C screens and titles that match no case hide the menu. 19A and 19B use PBPB19 with
            ' different id columns, and the MRXSS000 screen set uses PBPMRX and relabels the menu.
            If UCase(PublicDeclares.de_public.public_screentitle).Contains("19C") Then
                tablename = "PBPB19"
                idfield = "PBP_B19A_REDUCT_PACKAGE_NUM"
                Me.mnuVBIDPacks.Visible = False
                Exit Sub

            ElseIf UCase(PublicDeclares.de_public.public_screentitle).Contains("19A") Then
                tablename = "PBPB19"
                idfield = "PBP_B19A_REDUCT_PACKAGE_NUM"
            ElseIf UCase(PublicDeclares.de_public.public_screentitle).Contains("19B") Then
                tablename = "PBPB19"
                idfield = "PBP_B19B_ADD_PACKAGE_NUM"
            ElseIf PublicDeclares.de_public.public_de_screensetname = "MRXSS000" Then
                Me.mnuVBIDPacks.Text = "VBID Packages"
                tablename = "PBPMRX"
                idfield = "MRX_TIER_GROUP_NUM"
            Else
                tablename = "PBPB19"
                idfield = "PBP_B19A_REDUCT_PACKAGE_NUM"
                Me.mnuVBIDPacks.Visible = False
                Exit Sub
            End If
            If maxPackage = 0 Then
                ' Val turns the single value read into the package count. A value Val cannot read
                ' as a number gives 0, which hides the menu.
                maxPackage = Val(basCopyPriorYear.Get_Single_value("SELECT " + idfield + " FROM " + tablename + " WHERE QID = '" + Replace(PublicDeclares.de_public.public_de_qid, "'", "''") + "'", basPBPShare.PBPDataConn))
            End If
            If maxPackage > 1 Then
                Me.mnuVBIDPacks.Visible = True
                For i = 1 To maxPackage
                    thispackagemenu = New MenuItem
                    thispackagemenu.Text = "From Package #" & i
                    For j = 1 To maxPackage
                        If j <> i Then
                            inpackages = New MenuItem
                            inpackages.Text = "To Package #" & j
                            AddHandler inpackages.Click, AddressOf CopyVBIDPackage
                            thispackagemenu.MenuItems.Add(inpackages)
                        End If
                    Next
                    Me.mnuCopyVBID.MenuItems.Add(thispackagemenu)
                Next
            Else
                Me.mnuVBIDPacks.Visible = False
            End If
        Catch
        End Try
    End Sub

    Private Sub mnuCopyVBID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopyVBID.Click
        ' Only the focus move and the popup check happen here. Copying is done by the handlers on
        ' the submenu items.
        cmdOK.Focus()
        If PublicDeclares.de_public.have_displayed_warning_popup Then
            Exit Sub
        End If
    End Sub

    Private Sub cmbgoto_KeyDown(sender As Object, e As KeyEventArgs) Handles cmbgoto.KeyDown
        ' Every key clears arrowup and only Up sets it, so ReloadDataEntryScreen searches backward
        ' only when the combo changed through the Up arrow.
        arrowup = False
        Select Case e.KeyCode
            Case Keys.Up
                arrowup = True
            Case Keys.Down

        End Select
    End Sub

End Class
