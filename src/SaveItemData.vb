''' <summary>
''' Stores one edited form value into a keyed Collection of item objects, converting it by the
''' item's edittype. Save_Item_to_Collection is the entry point: radio items become a lookup entry's
''' govalue through radioLookup or comboLookup, checklist items are kept as one character per lookup
''' entry via checklist_build, and the rest are stored as given. checklist_build then calls
''' CheckClear, which applies the item's CHECKCLEAR mask.
''' </summary>
Module SaveItemData
    Public Sub Save_Item_to_Collection(ByVal item_value As String, ByVal item_number As String, _
                                       ByVal item_name As String, ByRef Varcollection As Collection)

        '  this may be a radio item so the value needs to be matched with the appropriate enumeration value

        On Error GoTo Err_Sub
        Select Case Varcollection.Item(item_name).edittype
            Case 1              ' radio button
                ' An empty item_number compares equal to Nothing, so with no number the radio
                ' choice is matched by its text instead of its position.
                If item_number <> Nothing Then
                    Varcollection.Item(item_name).value = radioLookup(Varcollection, item_number, item_name)
                Else
                    Varcollection.Item(item_name).value = comboLookup(Varcollection, item_value, item_name)
                End If
            Case 2              ' combo box OR DEATH DROPDOWN    
                ' With a number, the value is one box of a checklist and the stored string is
                ' updated at that box's position.
                If item_number = Nothing Then
                    Varcollection.Item(item_name).value = item_value
                Else
                    Varcollection.Item(item_name).value = checklist_build(item_value, item_number, Varcollection.Item(item_name).value, Varcollection, item_name)
                End If
            Case 3              ' CHECKLIST
                If item_number = Nothing Then
                    Varcollection.Item(item_name).value = item_value
                Else
                    Varcollection.Item(item_name).value = checklist_build(item_value, item_number, Varcollection.Item(item_name).value, Varcollection, item_name)
                End If
            ' These cases and Case Else all store item_value unchanged.
            Case 7
                Varcollection.Item(item_name).value = item_value
            Case 10
                Varcollection.Item(item_name).value = item_value
            Case 11
                Varcollection.Item(item_name).value = item_value
            Case 18
                Varcollection.Item(item_name).value = item_value
            Case 30
                Varcollection.Item(item_name).value = item_value
            Case Else
                Varcollection.Item(item_name).value = item_value

        End Select
Exit_Sub:
        Exit Sub
Err_Sub:
        ' An error here or in checklist_build, such as a missing item_name key, is shown to the
        ' user and leaves the stored value unchanged.
        MsgBox(Err.Description)
        Resume Exit_Sub
    End Sub

    ''' <summary>
    ''' Returns item_value unchanged when it is empty, when there is no CHECKCLEAR entry, or when
    ''' the mask holds no 1.
    ''' </summary>
    Function CheckClear( _
             ByVal last_item_selected As Integer, _
             ByVal item_value As String, _
             ByRef Varcollection As Collection, _
             ByVal item_name As String) As String    ' assumes only one option can be selected
        Dim work_str As String
        Dim work_pos As Integer
        Dim result_str As String
        Dim i As Integer
        Dim wchar As String
        Dim clear_string As String
        On Error GoTo Err_Sub
        CheckClear = item_value
        If item_value = Nothing Then Exit Function
        ' parse the additional_properties line looking for CHECKCLEAR string
        With Varcollection.Item(item_name)
            work_str = .additional_properties
            work_pos = InStr(work_str, "CHECKCLEAR")
            If work_pos <= 0 Then Exit Function
            ' found a CHECKCLEAR string
            clear_string = Nothing
            ' The mask starts 11 characters after the match, past CHECKCLEAR and one separator,
            ' and runs to the next semicolon or the end.
            For i = work_pos + 11 To Len(work_str)
                wchar = Mid(work_str, i, 1)
                If wchar = ";" Then Exit For
                clear_string = clear_string & wchar
            Next
            ' extract the string 00101 etc
            If InStr(clear_string, "1") > 0 Then
            Else
                Exit Function
            End If
        End With
        ' there is a 1 in the string that defines what options can be cleared
        'Cleared offered if they're not selected
        clear_string = Mid(clear_string, Len(clear_string), 1) & Mid(clear_string, 1, Len(clear_string) - 1)
        ' Selecting an exclusive box clears every other box: value 11010, mask 10010, box 4 gives
        ' 00010.
        If Mid(clear_string, last_item_selected, 1) = "1" Then
            For i = 1 To Len(item_value)
                If i = last_item_selected Then
                    result_str = result_str & Mid(item_value, i, 1)
                Else
                    result_str = result_str & "0"
                End If
            Next
        Else
            ' Otherwise the exclusive boxes are cleared: value 11010, mask 10010, box 2 gives
            ' 01000.
            For i = 1 To Len(item_value)
                If Mid(clear_string, i, 1) = "1" Then
                    result_str = result_str & "0"
                Else
                    result_str = result_str & Mid(item_value, i, 1)
                End If
            Next
        End If
        If item_value <> result_str Then
            Varcollection.Item(item_name).action_triggered = True
        End If
        CheckClear = result_str
Exit_Sub:
        Exit Function
Err_Sub:
        Resume Exit_Sub
    End Function
    ''' <summary>
    ''' Matches item_value against each golookup without regard to case. The last match supplies the
    ''' returned govalue and valueenglish. With no match it returns Nothing.
    ''' </summary>
    Public Function comboLookup(ByRef Varcollection As Collection, _
                                ByVal item_value As String, _
                                ByVal item_name As String) As String
        ' needs to find an equivalency to the passed value and save the value (enum value) 
        ' to the collection Varcollection's item_name's value
        Dim i As Integer
        On Error Resume Next
        comboLookup = Nothing
        For i = 1 To Varcollection.Item(item_name).lookup.Count
            If UCase(Varcollection.Item(item_name).lookup(i).golookup) = UCase(item_value) Then
                comboLookup = Varcollection.Item(item_name).lookup(i).govalue
                Varcollection.Item(item_name).valueenglish = Varcollection.Item(item_name).lookup(i).golookup
            End If
        Next
    End Function

    Public Function checklist_build(ByVal item_value As String, _
                                    ByVal item_number As String, ByVal current_value As String, _
                                    ByVal Varcollection As Collection, _
                                    ByVal item_name As String) As String
        ' builds a string of values based on checklist item
        Dim work_str As String
        Dim work_int As Integer
        ' A missing value starts a fresh string sized by the lookup count.
        If current_value = Nothing Then
            work_str = StringChars(Varcollection.Item(item_name).lookup.Count, "0")
        Else
            work_str = current_value
        End If
        ' With 5 entries, item 2 sets character 3 and item 5 wraps to character 1.
        If CInt(item_number) = Varcollection.Item(item_name).lookup.Count Then
            work_int = 1
        Else
            work_int = CInt(item_number) + 1
        End If
        Mid(work_str, work_int, 1) = item_value
        ' When no box is left set, the value becomes Nothing, and CheckClear then returns it at
        ' once.
        If InStr(work_str, "1") <= 0 Then work_str = Nothing
        work_str = CheckClear(work_int, work_str, Varcollection, item_name)
        checklist_build = work_str
    End Function

    Public Function radioLookup(ByVal Varcollection As Collection, _
                                ByVal item_number As String, _
                                ByVal item_name As String) As String
        Dim i As Integer
        Dim selected_number As Integer
        On Error Resume Next
        radioLookup = Nothing
        ' This is a 1-based index into lookup. A number outside 1 to the count, or one that fails
        ' to convert, returns Nothing.
        selected_number = CInt(item_number)
        For i = 1 To Varcollection.Item(item_name).lookup.Count
            If selected_number = i Then
                radioLookup = Varcollection.Item(item_name).lookup(i).govalue
                Varcollection.Item(item_name).valueenglish = Varcollection.Item(item_name).lookup(i).golookup
            End If
        Next
    End Function
End Module
