''' <summary>
''' Copies stored values between a keyed collection of screen items, the database and the controls
''' on a data-entry form. LoadData_Into_Collection_From_Database fills each item's value first,
''' either by querying its table directly or by reading a cached record set. LoadData_into_Form and
''' LoadData_into_Control then walk the controls whose Tag is an item key, and Load_Control writes
''' each value into its control by control type. The checkbox, radio, combo and listbox helpers also
''' set the item's valueenglish from its lookup entries. Flag strings map character 1 to the last
''' lookup entry unless the item's additional_properties contains NOLSBF. Load_Data_into_Datagrid
''' builds a tier-model grid from a dictionary query and selects the stored model.
''' </summary>
Module LoadData
    ''' <summary>
    ''' Only the form's top-level controls are visited here. A control with no Tag is neither loaded
    ''' nor descended into, so tagged controls inside an untagged container are never reached.
    ''' </summary>
    Public Sub LoadData_into_Form(ByRef Varcollection As Collection, ByRef DEform As Form)
        Dim tempControl As Control
        For Each tempControl In DEform.Controls
            If tempControl.Tag <> Nothing Then
                Load_Control(tempControl, Varcollection)

                If tempControl.HasChildren = True Then
                    LoadData_into_Control(Varcollection, tempControl)
                End If
            End If
            ' This second pass colours top-level text boxes again, this time also consulting
            ' svreadonly. The Contains check is needed because indexing a Collection with a key it
            ' lacks raises an error, and this method has no error handler.
            If TypeOf tempControl Is TextBox AndAlso tempControl.Tag <> Nothing AndAlso Varcollection.Contains(tempControl.Tag) Then
                Select Case Varcollection(tempControl.Tag).edittype
                    Case 7
                        ' Or evaluates both sides. For edit type 7, a read-only item is both
                        ' greyed and disabled. Nested text boxes never get this pass, only the
                        ' Enabled-based colouring inside Load_Control.
                        If tempControl.Enabled = False Or Varcollection(tempControl.Tag).svreadonly = True Then
                            tempControl.BackColor = Color.Silver
                            tempControl.Enabled = False
                        Else
                            If tempControl.Enabled = True Then
                                tempControl.BackColor = Color.White
                            End If
                        End If
                    Case 18
                        If Varcollection(tempControl.Tag).svreadonly = True Then
                            tempControl.BackColor = Color.Silver
                        End If
                    Case 1
                        If Varcollection(tempControl.Tag).svreadonly = True Then
                            tempControl.BackColor = Color.Silver
                        End If
                End Select
            End If

        Next
    End Sub

    ''' <summary>
    ''' Recursive counterpart of LoadData_into_Form. It follows the same Tag rule at each level but
    ''' does none of the svreadonly colouring.
    ''' </summary>
    Public Sub LoadData_into_Control(ByRef Varcollection As Collection, ByRef parentctrl As Control)
        Dim tempcontrol As Control
        For Each tempcontrol In parentctrl.Controls
            If tempcontrol.Tag <> Nothing Then
                Load_Control(tempcontrol, Varcollection)

                If tempcontrol.HasChildren = True Then
                    LoadData_into_Control(Varcollection, tempcontrol)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each item, GetTableName supplies the table. If ScreensetRecordSets yields a pcfile for
    ''' that table, the value is read from its cached zDataTable. Otherwise a query from
    ''' GetFieldUpdateSQL is run. The qid argument reaches the query builder and
    ''' Save_Item_To_Database.
    ''' </summary>
    Public Sub LoadData_Into_Collection_From_Database(ByRef Varcollection As Collection, ByVal qid As String, ByVal overridetable As String)
        Dim x As Integer
        Dim tempstring As String
        Dim sql As String
        Dim tds As DataSet
        Dim tempfile As String
        Dim tdr As DataRow
        Dim tempRow As Integer = 0
        Dim tempField As Integer = 0
        Dim tempfield_display As String = Nothing

        ' Resume Next covers only the first pass up to the record-set probe. Once the handler is
        ' installed inside the loop, an error in any later step ends the whole load with a
        ' message, and the items after the failing one are not loaded.
        On Error Resume Next

        ' The collection is indexed by 1-based position, so items are loaded in insertion order.
        For x = 1 To Varcollection.Count
            '7/28/2011 this skips table rows
            If Varcollection(x).edittype = 4 Or
               Varcollection(x).edittype = 21 Or
               Varcollection(x).edittype = 39 Or
               Varcollection(x).edittype = 40 Then
                Continue For
            End If


            'This code is to deal with load in and Error_check_saving_3_arrays_in_one_field()
            tempstring = GetTableName(overridetable, Varcollection(x).fieldname, Nothing)
            ' This skips only this item. Later entries in the collection are still loaded.
            If tempstring = Nothing Then
                'this else is true with fieldname is not a database field
                Continue For
            End If

            On Error Resume Next
            ' "z" is set before the probe. If the lookup into ScreensetRecordSets raises, Resume
            ' Next skips the assignment, tempfile keeps "z", and the direct-query branch below is
            ' taken.
            tempfile = "z"
            tempfile = ScreensetRecordSets(tempstring).pcfile
            On Error GoTo HandleError

            If tempfile = "z" Then
                sql = GetFieldUpdateSQL(Varcollection(x).fieldname, tempstring, qid)
                ' The connection is chosen by text alone: any SQL containing "VBID" runs on
                ' VBIDDataConn, and all other SQL runs on PBPDataConn.
                If sql.Contains("VBID") Then
                    tds = Transaction.OpenRecordset(sql, VBIDDataConn, Nothing)
                Else
                    tds = Transaction.OpenRecordset(sql, PBPDataConn, Nothing)
                End If
                ' Only the first row of the "BASE" table is read, and its column must be named
                ' like the item's fieldname. With no rows, the item keeps whatever value it
                ' already had.
                If tds.Tables("BASE").Rows.Count > 0 Then
                    Varcollection(x).value = tds.Tables("BASE").Rows(0).Item(Varcollection(x).fieldname).ToString
                End If
                tds.Dispose()
            Else
                '11/16/2010 This code handles loading data from a child database into a collection
                '06/30/2017 added -VBID stuff so that VBID child databases work
                tdr = ScreensetRecordSets(tempstring).zDataTable.rows(0)
                ' Under screen set "MRXSS000", the four PBPMRX tables are matched by tier instead
                ' of using row 0.
                If de_public.public_de_screensetname = "MRXSS000" Then
                    If tempstring = "PBPMRX_P" Or tempstring = "PBPMRX_T" Or
                    tempstring = "PBPMRX_P_VBID" Or tempstring = "PBPMRX_T_VBID" Then
                        '09/18/2018 this must be first since thew loop below does not work
                        Varcollection(x).value = Nothing
                        ' The test inside does not depend on tempField. If fieldname_display is a
                        ' key of MasterVarcollection, the body runs once and the Exit For below
                        ' leaves the loop. If it is not a key, the loop does nothing and the value
                        ' stays Nothing.
                        For tempField = 1 To MasterVarcollection.Count
                            If MasterVarcollection.ContainsKey(Varcollection(x).fieldname_display) Then
                                For tempRow = 0 To (ScreensetRecordSets(tempstring).zDataTable.rows.count - 1)
                                    ' The row's tier column is MRX_TIER_ID for the _T tables and
                                    ' MRX_TIER_POST_ID for the _P tables.
                                    If tempstring = "PBPMRX_T" Or tempstring = "PBPMRX_T_VBID" Then
                                        tempfield_display = "MRX_TIER_ID"
                                    Else
                                        If tempstring = "PBPMRX_P" Or tempstring = "PBPMRX_P_VBID" Then
                                            tempfield_display = "MRX_TIER_POST_ID"
                                        End If
                                    End If
                                    ' Both sides pass through Val, so numeric text compares by
                                    ' number and a blank cell becomes 0. For example, rx_tier_id
                                    ' "2" against rows holding 1, 2 and 3 picks row index 1. The
                                    ' first matching row wins.
                                    If Val(MasterVarcollection(Varcollection(x).fieldname_display).rx_tier_id) = Val(ScreensetRecordSets(tempstring).zdatatable.rows(tempRow).item(tempfield_display).ToString & "") Then
                                        tdr = ScreensetRecordSets(tempstring).zDataTable.rows(tempRow)
                                        ' The column read is the master entry's rx_SaveFieldname.
                                        ' Appending Nothing turns a DBNull cell into an empty
                                        ' string.
                                        Varcollection(x).value = tdr(MasterVarcollection(Varcollection(x).fieldname_display).rx_SaveFieldname) & Nothing
                                        'its normal to not have a perfect matched cuz things work in PBPAPP differently than in dataentry
                                        Exit For
                                    End If
                                Next tempRow
                                Exit For
                            End If
                        Next tempField
                    Else
                        ' Outside the tier-matched tables, the value comes straight from row 0,
                        ' with DBNull becoming an empty string.
                        Varcollection(x).value = tdr.Item(Varcollection(x).fieldname) & Nothing
                        If Varcollection(x).fieldname = "MRX_PARTD_NETWORK_LOC" Then
                            If Varcollection(x).value = Nothing Then
                                ' An empty MRX_PARTD_NETWORK_LOC is given this fixed default and
                                ' written back at once, so loading can change the database.
                                Varcollection(x).value = "100100"
                                'this is my first time using the function Save_Item_To_Database
                                Save_Item_To_Database(Varcollection(x).value,
                                        de_public.public_de_dataconn,
                                        Varcollection(x).fieldname,
                                        Varcollection,
                                        overridetable, qid)
                            End If
                        End If
                    End If
                Else
                    Varcollection(x).value = tdr.Item(Varcollection(x).fieldname) & Nothing

                    ' The string "2" is compared with edittype through late binding. ValidateData
                    ' receives de_public.public_de_qid rather than this method's qid argument.
                    If Varcollection(x).edittype = "2" Then
                        Call ValidateData(Varcollection(x), "LoadData", de_public.public_de_qid, Nothing)
                    End If
                End If
            End If
        Next

        ' Exit Sub keeps the normal path from falling into the handler.
        Exit Sub

HandleError:
        ' After the message the sub returns. The item that failed and all items after it keep
        ' their previous values.
        MsgBox("Oops! (Error loading data from Database: Error ID " & Err.Number & "; " & Err.Description & ")")
    End Sub

    ''' <summary>
    ''' the_counter is the checkbox's 1-based position among the item's lookup entries. With NOLSBF,
    ''' position n reads character n. Otherwise the last position reads character 1 and every other
    ''' position n reads character n+1. For value "1010" with four entries and no NOLSBF: position 4
    ''' reads "1" (True), 1 reads "0", 2 reads "1" and 3 reads "0".
    ''' </summary>
    Public Function Load_Data_Into_Checkbox(ByVal the_value As String, ByVal the_counter As String, ByVal Varcollection As Collection, ByVal item_name As String) As Boolean
        Dim temp As Boolean
        ' String comparison treats Nothing and "" alike, so an empty value unchecks every box.
        If the_value = Nothing Then
            temp = False
            Return temp
        End If

        If InStr(Varcollection(item_name).additional_properties, "NOLSBF") > 0 Then
            ' Mid past the end of the string returns "", so a flag string shorter than the lookup
            ' list reads as unchecked for the missing positions.
            If Mid(the_value, the_counter, 1) = "1" Then
                temp = True
            Else
                temp = False
            End If
        Else
            ' This function has no error handler, so an item_name that is not a key raises to the
            ' caller.
            If Varcollection(item_name).lookup.Count = CInt(the_counter) Then
                If Mid(the_value, 1, 1) = "1" Then
                    temp = True
                Else
                    temp = False
                End If
            Else
                If Mid(the_value, (CInt(the_counter) + 1), 1) = "1" Then
                    temp = True
                Else
                    temp = False
                End If
            End If
        End If
        Return temp
    End Function

    ''' <summary>
    ''' Matching is case-insensitive on govalue. Index counter-1 assumes the combo's items are in
    ''' the same order as the 1-based lookup entries.
    ''' </summary>
    Public Sub Load_Data_Into_Combo(ByRef combo As ComboBox, ByRef Varcollection As Collection, ByVal item_value As String, ByVal item_name As String)
        Dim counter As Integer
        ' If no lookup entry matches, combo_value stays -1 and no item is selected. When
        ' several entries match, the last one wins.
        Dim combo_value As Integer = -1
        ' With Resume Next, a missing key or bad lookup entry skips the search, and the
        ' SelectedIndex line still runs with whatever combo_value holds.
        On Error Resume Next
        With Varcollection(item_name)
            For counter = 1 To .lookup.Count
                If UCase(.lookup(counter).govalue) = UCase(item_value) Then
                    .valueenglish = .lookup(counter).golookup
                    combo_value = counter - 1

                End If
            Next counter
        End With
        combo.SelectedIndex = combo_value

        ' For read-only items, the displayed text is appended to AccessibleName. Any earlier "
        ' Read only value=" suffix is cut off first so repeated loads do not stack. For example,
        ' "X Item is Read Only Read only value=Yes", reloaded showing No, becomes "X Item is Read
        ' Only Read only value=No".
        If InStr(combo.AccessibleName, "Item is Read Only") > 0 Then
            If InStr(combo.AccessibleName, " Read only value=") > 0 Then
                combo.AccessibleName = Mid(combo.AccessibleName, 1, InStr(combo.AccessibleName, " Read only value=") - 1)
            End If
            combo.AccessibleName = combo.AccessibleName & " Read only value=" & combo.Text
        End If
    End Sub

    ''' <summary>
    ''' A single-select list is handled like a combo and selects index counter-1 for each match. A
    ''' multi-select list reads either a semicolon list of keys (edit type 3) or a flag string.
    ''' </summary>
    Public Sub Load_Data_Into_Listbox(ByRef thelistbox As ListBox, ByRef Varcollection As Collection, ByVal item_value As String, ByVal item_name As String)
        Dim counter As Integer, mappedtovalue As Integer
        On Error Resume Next
        With Varcollection(item_name)
            If thelistbox.SelectionMode = SelectionMode.One Then
                For counter = 1 To .lookup.Count
                    If UCase(.lookup(counter).govalue) = UCase(item_value) Then
                        .valueenglish = .lookup(counter).golookup
                        mappedtovalue = counter - 1
                        thelistbox.SelectedIndex = mappedtovalue
                    End If
                Next counter
                'this is a wtf kind of way to do it
                '08-11-09 fixed an bug that in an absolute case worked, so i fix it,
                '        but it goes back exactly the same way it was before. 
                'should produce the same results as before
                .valueenglish = Mid(.valueenglish, 1, Len(.valueenglish = .valueenglish) - 4)
            Else
                ' valueenglish is cleared for multi-select lists and is not rebuilt in either
                ' branch below.
                .valueenglish = Nothing
                If .edittype = 3 Then
                    ' The value is split on ";", empty pieces are dropped and the rest
                    ' upper-cased, so "a;;b" gives "A" and "B". The lookup keys are compared as
                    ' stored, not upper-cased.
                    Dim listOfNotPrepoppedItems As New List(Of String)(item_value.Split((";").ToCharArray, StringSplitOptions.RemoveEmptyEntries).ToList.ConvertAll(Function(x) x.ToUpper()))
                    For counter = 0 To .lookup.count - 1
                        ' Each index is selected exactly when its lookup entry's key appears in
                        ' the list, and deselected otherwise, so earlier selections do not
                        ' survive.
                        If listOfNotPrepoppedItems.Contains(.lookup(counter).key) Then
                            thelistbox.SetSelected(counter, True)
                        Else
                            thelistbox.SetSelected(counter, False)
                        End If
                    Next counter
                Else
                    ' This branch maps flag characters to list indexes with the checkbox rotation.
                    ' The length of .value sets how many items are touched. For "1010" without
                    ' NOLSBF and four lookup entries, character 1 sets index 3 and characters 2 to 4
                    ' set indexes 0 to 2.
                    For counter = 1 To Len(.value)
                        ' With NOLSBF, character n simply sets index n-1. An index outside the
                        ' list raises, and Resume Next skips that character.
                        If InStr(.additional_properties, "NOLSBF") > 0 Then
                            mappedtovalue = counter - 1
                        Else
                            If counter = 1 Then
                                mappedtovalue = .lookup.Count - 1
                            Else
                                mappedtovalue = counter - 2
                            End If
                        End If

                        If Mid(.value, counter, 1) = "1" Then
                            thelistbox.SetSelected(mappedtovalue, True)
                        Else
                            thelistbox.SetSelected(mappedtovalue, False)
                        End If
                    Next
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' The loop only reaches the button's own position, item_counter, taken from
    ''' AccessibleDescription. The result is True only if that position's govalue equals the value,
    ''' ignoring case, and valueenglish is set only then.
    ''' </summary>
    Public Function Load_Data_Into_Radio(ByRef item_counter As String, ByRef Varcollection As Collection, ByVal item_value As String, ByVal item_name As String) As Boolean
        Dim counter As Integer
        On Error Resume Next
        With Varcollection(item_name)
            For counter = 1 To .lookup.Count
                If CInt(item_counter) = counter Then
                    If UCase(.lookup(counter).govalue) = UCase(item_value) Then
                        .valueenglish = .lookup(counter).golookup
                        Load_Data_Into_Radio = True
                        Exit Function
                    End If
                End If
            Next counter
        End With
        Load_Data_Into_Radio = False
    End Function

    ''' <summary>
    ''' The control's Tag is the item key. Under Resume Next, a Tag that is not a key makes the
    ''' failing statements be skipped, not abort the load.
    ''' </summary>
    Public Sub Load_Control(ByRef loccontrol As Control, ByRef Varcollection As Collection)
        Dim tempvar As String
        Dim x As Integer, y As Integer, tempstring As String = ""
        On Error Resume Next

        If TypeOf loccontrol Is TextBox Then
            ' Edit type 1 shows the text of the first lookup entry whose govalue matches the
            ' value, ignoring case. With no match it shows an empty string.
            If Varcollection(loccontrol.Tag).edittype = 1 Then
                With Varcollection(loccontrol.Tag)
                    .valueenglish = ""
                    For y = 1 To .lookup.Count
                        If UCase(.lookup(y).govalue) = UCase(Varcollection(loccontrol.Tag).value) Then
                            .valueenglish = .lookup(y).golookup
                            Exit For
                        End If
                    Next y
                End With
                loccontrol.Text = Varcollection(loccontrol.Tag).valueenglish
            ElseIf Varcollection(loccontrol.Tag).edittype = 39 Then
                For x = 1 To Varcollection(loccontrol.Tag).lookup.Count
                    tempstring = tempstring & (Varcollection(loccontrol.Tag).lookup.Item(x).golookup) & vbCrLf
                Next x
                loccontrol.Text = tempstring
            ElseIf Varcollection(loccontrol.Tag).edittype = 2 Then
                ' An empty value returns at once, leaving the box's previous text and skipping the
                ' colouring at the end of this method.
                If (Varcollection(loccontrol.Tag).value & "") = "" Then
                    Exit Sub
                End If
                ' These are the same position rules as Load_Data_Into_Checkbox. For value "110"
                ' with entries A, B and C and no NOLSBF, the loop adds B from character 2, skips
                ' character 3, then character 1 adds C, giving "B" and "C" on separate lines.
                If InStr(Varcollection(loccontrol.Tag).additional_properties, "NOLSBF") > 0 Then
                    For x = 1 To Varcollection(loccontrol.Tag).lookup.Count
                        If Mid((Varcollection(loccontrol.Tag).value & ""), x, 1) = "1" Then
                            tempstring = tempstring & (Varcollection(loccontrol.Tag).lookup.Item(x).golookup) & vbCrLf
                        End If
                    Next x
                Else
                    For x = 1 To Varcollection(loccontrol.Tag).lookup.Count - 1
                        If Mid((Varcollection(loccontrol.Tag).value & ""), x + 1, 1) = "1" Then
                            tempstring = tempstring & (Varcollection(loccontrol.Tag).lookup.Item(x).golookup) & vbCrLf
                        End If
                    Next x
                    If Mid((Varcollection(loccontrol.Tag).value & ""), 1, 1) = "1" Then
                        tempstring = tempstring & (Varcollection(loccontrol.Tag).lookup(Varcollection(loccontrol.Tag).lookup.count).golookup) & vbCrLf

                    End If
                End If
                loccontrol.Text = tempstring
            Else
                loccontrol.Text = Varcollection(loccontrol.Tag).value
            End If
        ElseIf TypeOf loccontrol Is MaskedTextBox Then
            If Varcollection(loccontrol.Tag).edittype = 11 Then
                loccontrol.Text = Varcollection(loccontrol.Tag).value
            Else
                loccontrol.Text = Varcollection(loccontrol.Tag).value
            End If
        ElseIf TypeOf loccontrol Is CheckBox Then
            ' AccessibleDescription carries the checkbox's position within the item's lookup list.
            CType(loccontrol, CheckBox).Checked = Load_Data_Into_Checkbox(Varcollection(loccontrol.Tag).value, loccontrol.AccessibleDescription, Varcollection, loccontrol.Tag)
            'this way disabled checkbox do not get screwed up
            'PRC244 screen sets up a bug. this stops that bug by setting the tier combination to disabled
            If Varcollection(loccontrol.Tag).fieldname = "MRX_PARTD_NETWORK_LOC" Then
                If loccontrol.AccessibleDescription = "3" Or loccontrol.AccessibleDescription = "6" Then
                    CType(loccontrol, CheckBox).Enabled = False
                End If
            End If
        ElseIf TypeOf loccontrol Is RadioButton Then

            Dim thisRadioButton As RadioButton = CType(loccontrol, RadioButton)
            ' The radio helper only reports a match, so a button whose position does not match the
            ' value ends up unchecked.
            CType(loccontrol, RadioButton).Checked = Load_Data_Into_Radio(thisRadioButton.AccessibleDescription, Varcollection, Varcollection(loccontrol.Tag).value, loccontrol.Tag)
        ElseIf TypeOf loccontrol Is ComboBox Then
            tempvar = Varcollection(loccontrol.Tag).value
            ' A Nothing or empty value clears the combo's selection instead of searching the
            ' lookup.
            If tempvar <> Nothing Then
                If TypeOf loccontrol Is ComboBox Then
                    Dim thisComboBox As ComboBox = loccontrol
                    Load_Data_Into_Combo(thisComboBox, Varcollection, tempvar, loccontrol.Tag)
                    loccontrol = thisComboBox
                Else
                End If
            Else
                If TypeOf loccontrol Is ComboBox Then
                    CType(loccontrol, ComboBox).SelectedIndex = -1
                Else
                End If
            End If
        ElseIf TypeOf loccontrol Is ListBox Then
            tempvar = Varcollection(loccontrol.Tag).value
            ' A Nothing or empty value clears every selection. Otherwise the listbox helper
            ' applies the value.
            If tempvar <> Nothing Then
                Dim thislistbox As ListBox = CType(loccontrol, ListBox)
                Load_Data_Into_Listbox(thislistbox, Varcollection, tempvar, loccontrol.Tag)
                loccontrol = thislistbox
            Else
                CType(loccontrol, ListBox).ClearSelected()
            End If
        End If
        ' Edit types 7 and 18 are coloured by the Enabled state only. Edit type 1 turns silver
        ' when svreadonly is set and is never set back to white here.
        If TypeOf loccontrol Is TextBox Then
            Select Case Varcollection(loccontrol.Tag).edittype
                Case 7
                    If loccontrol.Enabled = False Then
                        loccontrol.BackColor = Color.Silver
                    Else
                        If loccontrol.Enabled = True Then
                            loccontrol.BackColor = Color.White
                        End If
                    End If
                Case 18
                    If loccontrol.Enabled = False Then
                        loccontrol.BackColor = Color.Silver
                    Else
                        If loccontrol.Enabled = True Then
                            loccontrol.BackColor = Color.White
                        End If
                    End If
                Case 1
                    If Varcollection(loccontrol.Tag).svreadonly = True Then
                        loccontrol.BackColor = Color.Silver
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' NUMTIERS and MMP are read from the item's keyed lookup entries. The grid gets a hidden model
    ''' column and one column per tier. One row is added per model type, or per group of four for
    ''' three-character types. The stored value then selects a row.
    ''' </summary>
    Public Sub Load_Data_into_Datagrid(ByRef Varcollection As Collection, ByRef datagrid As DataGridView)
        Dim numtiers As String = Varcollection(datagrid.Tag).lookup("NUMTIERS").golookup
        Dim mmp As Boolean = Varcollection(datagrid.Tag).lookup("MMP").golookup
        Dim sql As String = Nothing
        Dim rec As Integer = 0
        Dim ds As DataSet
        Dim model As String = ""

        'Compile a list of all templates with current numtiers and MMP flag
        If numtiers = 6 Then
            sql = "SELECT * FROM FORMULARY_MODEL_LOOKUP WHERE TIER_6_DESCRIPTION IS NOT NULL and TIER_7_DESCRIPTION is null "
        ElseIf numtiers = 7 Then
            sql = "SELECT * FROM FORMULARY_MODEL_LOOKUP WHERE TIER_7_DESCRIPTION IS NOT NULL"
        Else
            sql = "SELECT * FROM FORMULARY_MODEL_LOOKUP WHERE TIER_" & numtiers & "_DESCRIPTION IS NOT NULL AND TIER_" & (numtiers + 1) & "_DESCRIPTION IS NULL"
        End If
        ' The MMP flag keeps only model types containing "MM", or only those without it.
        If mmp = True Then
            sql = sql & " AND MRX_FORM_MODEL_TYPE LIKE '%MM%'"
        Else
            sql = sql & " AND MRX_FORM_MODEL_TYPE NOT LIKE '%MM%'"
        End If
        sql = sql & " ORDER BY MRX_FORM_MODEL_TYPE"
        ds = Transaction.OpenRecordset(sql, PBPDictConn, Nothing)

        'Format the grid and create the correct number of columns
        With datagrid
            ' The grid is display-only apart from the combo cells, with no user add, delete or
            ' resize.
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
            .BackgroundColor = Color.White
            .BorderStyle = BorderStyle.None
            .CellBorderStyle = DataGridViewCellBorderStyle.None
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            Dim gridCellStyle As New DataGridViewCellStyle
            With gridCellStyle
                .Alignment = DataGridViewContentAlignment.MiddleLeft
                .BackColor = SystemColors.Window
                .ForeColor = SystemColors.ControlText
                .Padding = New Padding(0, 0, 0, 0)
                .SelectionBackColor = SystemColors.Highlight
                .SelectionForeColor = SystemColors.HighlightText
                .WrapMode = DataGridViewTriState.False
            End With
            .DefaultCellStyle = gridCellStyle
            .GridColor = Color.White
            .MultiSelect = False
            .Name = Varcollection(datagrid.Tag).fieldname
            .RowHeadersVisible = False
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .RowTemplate.Height = 25
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .ShowCellErrors = False
            .ShowCellToolTips = False
            .ShowEditingIcon = False
            .ShowRowErrors = False
            .StandardTab = True
            ' Cell 0 of each row holds the model type. The selection code further down matches the
            ' stored value against it.
            Dim col0 As New DataGridViewTextBoxColumn
            col0.Name = "MODELID"
            col0.HeaderText = "TIER MODEL ID"
            col0.Visible = False
            col0.ReadOnly = True ' added Feb 27, 2014
            .Columns.Add(col0)
            For i As Integer = 1 To numtiers
                .Columns.Add("TIER" & i, "Tier " & i)
                With CType(.Columns("TIER" & i), DataGridViewTextBoxColumn)
                    .ReadOnly = True
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .Resizable = DataGridViewTriState.NotSet
                End With
            Next
        End With

        ' With no matching models, the grid keeps its columns but gets no rows.
        If ds.Tables(0).Rows.Count = 0 Then
            MsgBox("error collecting inital tier data")
            Exit Sub
        End If

        'Create the correct number of columns and pre-populate with tier descriptions
        Dim comboCell As DataGridViewComboBoxCell = Nothing
        Dim mapping As String, combodatasource As List(Of KeyValuePair(Of String, String)), tempTierDesc As String
        Dim tempModel As String, tempWidth As SizeF
        Dim grid_max_minDataGridViewTextBoxColumnWidth As Double = 0
        Try
            For r = 0 To ds.Tables(0).Rows.Count - 1
                model = ds.Tables(0).Rows(r).Item("MRX_FORM_MODEL_TYPE")
                ' The temp array grows from three entries to numtiers+1: index 0 holds the model
                ' type and index k holds the tier k description. For 5 tiers, indexes 3 to 5 are
                ' added.
                Dim temp(2) As String
                temp(0) = ds.Tables(0).Rows(r).Item("MRX_FORM_MODEL_TYPE") & Nothing
                temp(1) = ds.Tables(0).Rows(r).Item("tier_1_description") & Nothing
                temp(2) = ds.Tables(0).Rows(r).Item("tier_2_description") & Nothing
                Do Until UBound(temp) = numtiers
                    ReDim Preserve temp(UBound(temp) + 1)
                    temp(UBound(temp)) = ds.Tables(0).Rows(r).Item("tier_" & UBound(temp) & "_description") & Nothing
                Loop
                datagrid.Rows.Add(temp)
                ' The last tier column is read-only unless it is replaced by a combo cell below.
                datagrid.Rows.Item(rec).Cells("TIER" & numtiers).ReadOnly = True
                If model.Length = 3 Then
                    mapping = "TIER_" & numtiers & "_DESCRIPTION" 'lookup id
                    comboCell = New DataGridViewComboBoxCell

                    combodatasource = New List(Of KeyValuePair(Of String, String))
                    ' Each option shows the tier-N description, with any description containing
                    ' "vaccines" given a fixed label, and carries the full model type as its
                    ' value. The widest option text, measured in frmdataentry's font, sets the
                    ' combo column's width.
                    For i = 0 To 3
                        tempModel = ds.Tables(0).Rows(r + i).Item("MRX_FORM_MODEL_TYPE") & Nothing
                        If Mid(model, 1, 2) = Mid(tempModel, 1, 2) Then
                            tempTierDesc = ds.Tables(0).Rows(r + i).Item(mapping) & Nothing
                            If InStr(LCase(tempTierDesc), "vaccines") Then
                                tempTierDesc = "Vaccines ($0 cost sharing)"
                            End If
                            combodatasource.Add(New KeyValuePair(Of String, String) _
                                (tempTierDesc, CStr(ds.Tables(0).Rows(r + i).Item("MRX_FORM_MODEL_TYPE"))))
                            tempWidth = TextRenderer.MeasureText(tempTierDesc, frmdataentry.Font)
                            If tempWidth.Width > grid_max_minDataGridViewTextBoxColumnWidth Then
                                grid_max_minDataGridViewTextBoxColumnWidth = tempWidth.Width
                            End If
                        End If
                    Next i
                    ' Each three-character model stands for a group of four consecutive rows.
                    ' Those rows share its first two characters and are adjacent because of the
                    ' ORDER BY. Skipping three here, plus the loop's own step, leaves one grid row
                    ' per group. If fewer than four rows remain, the read at r+i raises an error
                    ' and the Catch below stops the build and reports it.
                    r = r + 3
                    ' The cell is re-read from the grid after assignment so that Items reflects
                    ' the bound list. The list length then sets how many items drop down without
                    ' scrolling.
                    comboCell.DataSource = combodatasource
                    comboCell.DisplayMember = "Key"
                    comboCell.ValueMember = "Value"
                    datagrid.Rows.Item(rec).Cells("TIER" & numtiers) = comboCell
                    comboCell = datagrid.Rows.Item(rec).Cells("TIER" & numtiers)
                    comboCell.MaxDropDownItems = comboCell.Items.Count
                    comboCell.ReadOnly = False
                    ' No option is chosen until the stored value is applied below.
                    comboCell.Value = Nothing
                    comboCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
                    ' The combo column is widened to the widest option, plus the scrollbar width,
                    ' plus one pixel.
                    If numtiers = 6 Then
                        CType(datagrid.Columns("TIER6"), DataGridViewTextBoxColumn).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                        CType(datagrid.Columns("TIER6"), DataGridViewTextBoxColumn).Width =
                            grid_max_minDataGridViewTextBoxColumnWidth + SystemInformation.VerticalScrollBarWidth + 1
                    ElseIf numtiers = 7 Then
                        CType(datagrid.Columns("TIER7"), DataGridViewTextBoxColumn).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                        CType(datagrid.Columns("TIER7"), DataGridViewTextBoxColumn).Width =
                            grid_max_minDataGridViewTextBoxColumnWidth + SystemInformation.VerticalScrollBarWidth + 1
                    Else
                        CType(datagrid.Columns("TIER5"), DataGridViewTextBoxColumn).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                        CType(datagrid.Columns("TIER5"), DataGridViewTextBoxColumn).Width =
                            grid_max_minDataGridViewTextBoxColumnWidth + SystemInformation.VerticalScrollBarWidth + 1
                    End If
                End If
                ' rec counts grid rows separately from r, because r skips ahead over combo groups.
                rec += 1
            Next r

            'Size the datagrid and its container form
            Dim gridwidth As Integer = 0
            Dim gridheight As Integer = 0
            For t As Integer = 1 To numtiers
                ' Plain visible columns get their preferred width plus 50. Columns holding a combo
                ' cell in row 0 add the widest option width instead. Height is the rows times row
                ' 0's preferred height, times 1.3, plus 60.
                If datagrid.Columns("TIER" & t).Visible = True And (Not TypeOf datagrid.Rows(0).Cells("TIER" & t) Is DataGridViewComboBoxCell) Then
                    With datagrid.Columns("TIER" & t)
                        .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                        .Width = datagrid.Columns("TIER" & t).GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, True) + 50
                        gridwidth = gridwidth + .Width
                    End With
                Else
                    gridwidth = gridwidth + grid_max_minDataGridViewTextBoxColumnWidth
                End If
            Next t
            gridheight = datagrid.Rows.Count * datagrid.Rows(0).GetPreferredHeight(0, DataGridViewAutoSizeRowMode.AllCells, True)
            datagrid.Height = gridheight * 1.3 + 60
            datagrid.Width = gridwidth + SystemInformation.VerticalScrollBarWidth + 30

            'Set the datagrid to existing values if any
            Dim FormularyModelType As String = Varcollection(datagrid.Tag).value
            If FormularyModelType <> "" Then
                If mmp Then
                    'Fixes a pre-existing bug in dataentry having to do with loading dataentry screens.
                    'Normall loading dataentry screens does not trigger dataentry events.
                    'So even when PBPAPP removed a save item from the database dataentry drop still
                    'held a value.  As a result a save item could get saved even though it was no longer in PBPAPP.
                    'I now set every thing that was in PBPAPP but is not in dataentry to "" (nothing).
                    'I want to see if I can fix this problem with current and .value alone and creating a save event if I do so.
                    'Here is some code to test if I'm screwing up MMP
                    If Mid(FormularyModelType, 4, 1) <> numtiers Then
                        ScreenVars(datagrid.Tag).value = ""
                        'this is my first time using the function Save_Item_To_Database
                        Save_Item_To_Database(
                            ScreenVars(datagrid.Tag).value,
                            de_public.public_de_dataconn,
                            datagrid.Tag,
                            ScreenVars, de_public.public_de_overridetable,
                            de_public.public_de_qid)
                    Else
                        For i = 0 To datagrid.Rows.Count - 1
                            'added the if statement below to make model 0 work
                            If FormularyModelType = datagrid.Rows(i).Cells(0).Value Then
                                datagrid.CurrentCell = datagrid.Rows(i).Cells(1)
                                Varcollection(datagrid.Tag).lookup("PREPOPPED").golookup = "True"
                                Exit For
                            End If
                        Next i
                    End If
                Else

                    ' Only a two-character value whose first character differs from numtiers is
                    ' blanked and saved. A three-character value is never blanked here.
                    If FormularyModelType.Length = 2 And Mid(FormularyModelType, 1, 1) <> numtiers Then
                        ScreenVars(datagrid.Tag).value = ""
                        'this is my first time using the function Save_Item_To_Database
                        Save_Item_To_Database(
                            ScreenVars(datagrid.Tag).value,
                            de_public.public_de_dataconn,
                            datagrid.Tag,
                            ScreenVars, de_public.public_de_overridetable,
                            de_public.public_de_qid)
                    Else
                        For i = 0 To datagrid.Rows.Count - 1
                            'added the if statement below to make model 0 work
                            If Mid(FormularyModelType, 1, 2) = Mid(datagrid.Rows(i).Cells(0).Value, 1, 2) Then
                                datagrid.CurrentCell = datagrid.Rows(i).Cells(1)
                                If FormularyModelType.Length = 3 Then
                                    comboCell = CType(datagrid.Rows(i).Cells("TIER" & numtiers), DataGridViewComboBoxCell)
                                    comboCell.Value = comboCell.Items(Val(Mid(FormularyModelType, 3, 1)) - 1).value
                                End If
                                Varcollection(datagrid.Tag).lookup("PREPOPPED").golookup = "True"
                                Exit For
                            End If
                        Next i
                    End If
                End If
            End If

            ' The selection handler is attached only for grids with five or more tiers.
            If numtiers >= 5 Then
                AddHandler datagrid.SelectionChanged, AddressOf frmdataentry.SelectionChanged
            End If
        Catch ex As Exception
            ' Any failure from row filling through selection ends here with a message, and the
            ' grid is left as far as it was built.
            MsgBox("Oops! (Error loading data into grid: " & ex.Message & ")")
        End Try
    End Sub

End Module
