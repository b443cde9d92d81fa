''' <summary>
''' Checks entered values for form items, one item at a time or for a whole screen set, and shows
''' message boxes for any problems. Validate_Item reads an item's value, edit type and limits from
''' the item collection and runs checks chosen by edit type. On the first failure it shows a
''' message, sets de_public.have_displayed_warning_popup in most cases and returns True. If nothing
''' fails and the rules collection has an entry for the item, it hands off to
''' Inference.FireItemValidateRules. Validate_All_Items gathers screen-set errors through
''' PBPValidate, removes duplicates and shows them in a message form, while Valid_Value repeats the
''' basic format checks silently.
''' </summary>
Module ValidateFire
    ''' <summary>
    ''' Returns True when a check fails and a message was shown, or when the rule engine call
    ''' returns True; False means the value passed and other validation may continue. cmbgoto and
    ''' theIndex are only passed through to the rule engine, and every item lookup goes through
    ''' Varcollection(item_name), so the item must exist under that key.
    ''' </summary>
    Public Function Validate_Item(ByRef cmbgoto As ComboBox, ByVal theIndex As Integer, ByVal item_name As String, ByRef Varcollection As Collection, ByRef Rules As RuleCollection) As Boolean
        ' Any runtime error, such as a missing collection key or a failed conversion, prints its
        ' description to debug output and resumes at the following statement, so checks after the
        ' failing one still run.
        On Error GoTo err_handler

        Dim v_answer As String
        Dim temp As String = Nothing
        Dim month, day, hour, min As String
        Dim i, temp_decimal1, temp_decimal2 As Integer
        Dim have_selected_one As Boolean

        ' Edit type selects the checks: 7 numbers, 10 dates, 11 date/time, 2 text, 30 and 18 free
        ' text; any other type goes straight to the rule lookup below.
        Select Case Varcollection(item_name).edittype
            Case 7 'Number
                v_answer = Varcollection(item_name).value
                ' An empty value skips every number check, including the minimum/maximum pairing,
                ' but still reaches the rule engine at the end.
                If v_answer <> Nothing Then
                    ' This first failure returns without setting the warning-popup flag, unlike
                    ' the checks after it.
                    If Not IsNumeric(v_answer) Then
                        Share.MsgBox("Please enter a valid number")
                        Validate_Item = True
                        Exit Function
                    End If

                    'minimum value validation
                    Dim val_minimum As String = Varcollection(item_name).minimum
                    ' A limit is applied only when it is present and numeric; both sides are
                    ' compared as Double, so "10" against a limit of "9.5" compares numerically.
                    If val_minimum <> Nothing And IsNumeric(val_minimum) Then
                        If CDbl(v_answer) < CDbl(val_minimum) Then
                            Share.MsgBox(Varcollection(item_name).minmax_message)
                            de_public.have_displayed_warning_popup = True
                            Validate_Item = True
                            Exit Function
                        End If
                    End If

                    'maximum value validation
                    Dim val_maximum As String = Varcollection(item_name).maximum
                    If val_maximum <> Nothing And IsNumeric(val_maximum) Then
                        If CDbl(v_answer) > CDbl(val_maximum) Then
                            Share.MsgBox(Varcollection(item_name).minmax_message)
                            de_public.have_displayed_warning_popup = True
                            Validate_Item = True
                            Exit Function
                        End If
                    End If

                    '--- In-Network ---
                    Dim innetMax As String = Varcollection(item_name).medicare_covered_innetwork_max
                    ' The network maximums are checked in turn after the item's own maximum;
                    ' exceeding any one of them stops with a coinsurance-percentage message that
                    ' names that limit.
                    If innetMax <> Nothing And IsNumeric(innetMax) Then
                        If CDbl(v_answer) > CDbl(innetMax) Then
                            Share.MsgBox("Coinsurance Percentage must be less than or equal to " + innetMax + "%")
                            de_public.have_displayed_warning_popup = True
                            Validate_Item = True
                            Exit Function
                        End If
                    End If

                    '--- Out-of-Network ---
                    Dim outnetMax As String = Varcollection(item_name).medicare_covered_outnetwork_max
                    If outnetMax <> Nothing And IsNumeric(outnetMax) Then
                        If CDbl(v_answer) > CDbl(outnetMax) Then
                            Share.MsgBox("Coinsurance Percentage must be less than or equal to " + outnetMax + "%")
                            de_public.have_displayed_warning_popup = True
                            Validate_Item = True
                            Exit Function
                        End If
                    End If

                    ' A lone "." is rejected here; a single "0" passes because the leading-zero
                    ' test below only applies to values of two or more characters.
                    If Len(v_answer) = 1 Then
                        If v_answer = "." Then
                            Share.MsgBox("Please enter a valid number")
                            de_public.have_displayed_warning_popup = True
                            Validate_Item = True
                            Exit Function
                        End If
                    Else
                        If v_answer <> Nothing Then
                            ' A multi-character value starting with 0 must continue with a decimal
                            ' point: "0.5" passes, "05" and "00" are rejected.
                            If Mid(v_answer, 1, 1) = "0" Then
                                If Mid(v_answer, 2, 1) <> "." Then
                                    Share.MsgBox("Please enter a valid number")
                                    de_public.have_displayed_warning_popup = True
                                    Validate_Item = True
                                    Exit Function
                                End If
                            End If
                        End If
                    End If

                    Dim varDataFormat As String = Varcollection(item_name).dataformat
                    ' The data format decides the decimal rules: no "." means integer only, a
                    ' trailing "." means integer with a digit limit, and otherwise the digits
                    ' after the dot set the decimal limit. An empty format has no "." because
                    ' InStr returns 0, so it is treated as integer only.
                    If InStr(varDataFormat, ".") > 0 Then
                        If Mid(varDataFormat, Len(varDataFormat), 1) = "." Then
                            'No Decimals allowed
                            If InStr(v_answer, ".") > 0 Then
                                Share.MsgBox("Number entered must be an integer.  Decimal points not allowed.")
                                de_public.have_displayed_warning_popup = True
                                Validate_Item = True
                                Exit Function
                            End If
                            ' With format "999." the limit is 3, so "1234" fails; the length
                            ' counts every character of the answer, including any sign.
                            temp_decimal2 = Len(varDataFormat) - 1
                            If Len(v_answer) > temp_decimal2 Then
                                Share.MsgBox("The number of digits before the decimal point is limited to " + CStr(temp_decimal2) + ".")
                                de_public.have_displayed_warning_popup = True
                                Validate_Item = True
                                Exit Function
                            End If
                        Else
                            ' For format "999.99" the dot is at position 4 and the length is 6,
                            ' giving 2 decimal places allowed and 6 - 2 - 1 = 3 digits before the
                            ' point.
                            temp_decimal1 = Len(varDataFormat) - InStr(varDataFormat, ".")
                            temp_decimal2 = Len(varDataFormat) - temp_decimal1 - 1

                            Dim decimal_places As Integer
                            If InStr(v_answer, ".") > 0 Then
                                ' For the answer "12.345" the dot is at position 3, so 6 - 3 = 3
                                ' decimal places, which exceeds 2 and fails.
                                decimal_places = Len(v_answer) - InStr(v_answer, ".")
                                If decimal_places > temp_decimal1 Then
                                    Share.MsgBox("The number of digits after the decimal point is limited to " + CStr(temp_decimal1) + ".")
                                    de_public.have_displayed_warning_popup = True
                                    Validate_Item = True
                                    Exit Function
                                End If
                                ' From here on temp_decimal1 is reused to hold the count of
                                ' characters before the point; "1234.5" gives 4, which is above
                                ' the limit of 3.
                                temp_decimal1 = Len(Mid(v_answer, 1, InStr(v_answer, ".") - 1))
                            Else
                                temp_decimal1 = Len(v_answer)
                            End If
                            If temp_decimal1 > temp_decimal2 Then
                                Share.MsgBox("The number of digits before the decimal point is limited to " + CStr(temp_decimal2) + ".")
                                de_public.have_displayed_warning_popup = True
                                Validate_Item = True
                                Exit Function
                            End If
                        End If
                    Else
                        If InStr(v_answer, ".") > 0 Then
                            Share.MsgBox("Number entered must be an integer.  Decimal points not allowed.")
                            de_public.have_displayed_warning_popup = True
                            Validate_Item = True
                            Exit Function
                        Else
                            ' Only integer-format items check lookup codes: the answer must equal
                            ' one govalue as a string, and temp gathers every code as "a, b, c, "
                            ' for the message.
                            If Varcollection(item_name).lookup.count > 0 Then
                                have_selected_one = False
                                For i = 1 To Varcollection(item_name).lookup.count
                                    temp = temp & Varcollection(item_name).lookup(i).govalue & ", "
                                    If v_answer = Varcollection(item_name).lookup(i).govalue Then
                                        have_selected_one = True
                                    End If
                                Next i
                                If have_selected_one = False Then
                                    ' The last two characters, the trailing ", ", are cut off
                                    ' before the list is shown.
                                    Share.MsgBox("Number entered must be equal to: " & Mid(temp, 1, Len(temp) - 2))
                                    de_public.have_displayed_warning_popup = True
                                    Validate_Item = True
                                    Exit Function
                                End If
                            End If
                        End If
                    End If

                    Dim this_number_item As Object
                    ' this_number_item first holds the item's rule, if there is one. The
                    ' minimum/maximum pairing below runs only when the rules collection has no
                    ' entry for this item, and the variable then holds the paired item's value.
                    this_number_item = (If(Rules.ContainsKey(item_name), Rules(item_name), Nothing))

                    Dim medicare_item As String = If(item_name.Contains("COPAY"), "Copayment amount", "Coinsurance percentage")

                    If this_number_item Is Nothing Then
                        ' And binds tighter than Or, so this reads as (COPAY or COINS) and (AMT or
                        ' PCT) and (MIN or MAX), or else a PBP_B19A_ item whose master edit type
                        ' is "7".
                        If (item_name.Contains("COPAY") Or item_name.Contains("COINS")) And _
                                (item_name.Contains("AMT") Or item_name.Contains("PCT")) And _
                                (item_name.Contains("MIN") Or item_name.Contains("MAX")) Or _
                                (item_name.Contains("PBP_B19A_") AndAlso MasterVarcollection(item_name).edittype = "7") Then
                            If item_name.Contains("MIN") Then
                                ' The paired item is found by swapping MIN for MAX in the name. A
                                ' blank partner, or one equal as text to the answer, is skipped.
                                ' Otherwise the values are compared with Val, so "15" against a
                                ' maximum of "10" fails.
                                this_number_item = Varcollection(item_name.Replace("MIN", "MAX")).value
                                If this_number_item <> Nothing AndAlso this_number_item <> v_answer Then
                                    If Val(v_answer) > Val(this_number_item) Then
                                        Share.MsgBox("For Item '" & Varcollection(item_name).title & "' The Minimum " & medicare_item & " cannot be greater than the Maximum " & medicare_item & ".")
                                        de_public.have_displayed_warning_popup = True
                                        Validate_Item = True
                                        Exit Function
                                    End If
                                End If
                            Else
                                ' Names without MIN land here and are treated as maximums,
                                ' compared against the item named by swapping MAX for MIN.
                                this_number_item = Varcollection(item_name.Replace("MAX", "MIN")).value
                                If this_number_item <> Nothing AndAlso this_number_item <> v_answer Then
                                    If Val(v_answer) < Val(this_number_item) Then
                                        Share.MsgBox("For Item '" & Varcollection(item_name).title & "' The Minimum " & medicare_item & " cannot be greater than the Maximum " & medicare_item & ".")
                                        de_public.have_displayed_warning_popup = True
                                        Validate_Item = True
                                        Exit Function
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            Case 10 'Date
                v_answer = Varcollection(item_name).value
                If v_answer <> Nothing Then
                    ' IsDate accepts many layouts, so the exact 10-character length and the month
                    ' and day positions are checked separately to enforce MM/dd/yyyy.
                    If Not IsDate(v_answer) Then
                        Share.MsgBox("Please enter a valid date (MM/dd/yyyy)")
                        de_public.have_displayed_warning_popup = True
                        Validate_Item = True
                        Exit Function
                    End If
                    If Len(v_answer) <> 10 Then
                        Share.MsgBox("Please enter a valid date (MM/dd/yyyy)")
                        de_public.have_displayed_warning_popup = True
                        Validate_Item = True
                        Exit Function
                    End If

                    ' Month is taken from characters 1-2 and day from characters 4-5. The day
                    ' range is 1 to 31 for every month, and whether the date exists on the
                    ' calendar is left to IsDate above.
                    month = Mid(v_answer, 1, 2)
                    day = Mid(v_answer, 4, 2)
                    If Val(month) > 12 Or Val(month) < 1 Then
                        Share.MsgBox("Please enter a valid month" & Chr(13) & Chr(10) & "(MM/dd/yyyy)")
                        de_public.have_displayed_warning_popup = True
                        Validate_Item = True
                        Exit Function
                    End If
                    If Val(day) > 31 Or Val(day) < 1 Then
                        Share.MsgBox("Please enter a valid day (MM/dd/yyyy)")
                        de_public.have_displayed_warning_popup = True
                        Validate_Item = True
                        Exit Function
                    End If

                    ' A future date only prompts: the popup flag is set before asking, No returns
                    ' True, and Yes continues to the rule lookup.
                    If DateDiff("d", DateValue(v_answer), Now) < 0 Then
                        de_public.have_displayed_warning_popup = True
                        If Share.MsgBoxYN("Date entered is later than todays date, continue?") = MsgBoxResult.No Then
                            Validate_Item = True
                            Exit Function
                        End If
                    End If

                End If

            Case 11 'Date/Time
                v_answer = Varcollection(item_name).value
                If v_answer <> Nothing Then
                    If Not IsDate(v_answer) Then
                        Share.MsgBox("Please enter a valid date/time (MM/dd/yyyy HH:MM or MM/dd/yyyy)")
                        de_public.have_displayed_warning_popup = True
                        Validate_Item = True
                        Exit Function
                    End If

                    ' A trimmed length of 16 means date plus HH:MM and 10 means date only; any
                    ' other length fails even if IsDate accepts it.
                    If Not (Len(Trim(v_answer)) = 16 Or Len(Trim(v_answer)) = 10) Then
                        Share.MsgBox("Please enter a valid date/time (MM/dd/yyyy HH:MM or MM/dd/yyyy)")
                        de_public.have_displayed_warning_popup = True
                        Validate_Item = True
                        Exit Function
                    End If

                    month = Mid(v_answer, 1, 2)
                    day = Mid(v_answer, 4, 2)
                    If Val(month) > 12 Or Val(month) < 1 Then
                        Share.MsgBox("Please enter a valid month (MM/dd/yyyy HH:MM or MM/dd/yyyy)")
                        de_public.have_displayed_warning_popup = True
                        Validate_Item = True
                        Exit Function
                    End If
                    If Val(day) > 31 Or Val(day) < 1 Then
                        Share.MsgBox("Please enter a valid day (MM/dd/yyyy HH:MM or MM/dd/yyyy)")
                        de_public.have_displayed_warning_popup = True
                        Validate_Item = True
                        Exit Function
                    End If

                    If Len(Trim(v_answer)) = 16 Then
                        ' Hour comes from characters 12-13 and minute from characters 15-16, both
                        ' read from the untrimmed value.
                        hour = Mid(v_answer, 12, 2)
                        min = Mid(v_answer, 15, 2)
                        If Val(hour) > 23 Or Val(hour) < 0 Then
                            Share.MsgBox("Please enter a valid hour (MM/dd/yyyy HH:MM or MM/dd/yyyy)")
                            de_public.have_displayed_warning_popup = True
                            Validate_Item = True
                            Exit Function
                        End If
                        If Val(min) > 59 Or Val(min) < 0 Then
                            Share.MsgBox("Please enter a valid minute (MM/dd/yyyy HH:MM or MM/dd/yyyy)")
                            de_public.have_displayed_warning_popup = True
                            Validate_Item = True
                            Exit Function
                        End If
                    End If

                    ' DateValue drops the time part, so the hour difference is measured from
                    ' midnight of the entered day; a later time today gives a non-negative
                    ' difference and no prompt.
                    If DateDiff("h", DateValue(v_answer), Now) < 0 Then
                        de_public.have_displayed_warning_popup = True
                        If Share.MsgBoxYN("Date entered is later than todays date, continue?") = MsgBoxResult.No Then
                            Validate_Item = True
                            Exit Function
                        End If
                    End If

                End If

            Case 2 'Text
                ' For these two items the last four characters plus the first character are
                ' joined, and any "0" followed by "1" is rejected; for "10110" this gives "0110" +
                ' "1" = "01101", which fails.
                If item_name.Contains("PBP_B19A_STATES_EHC_UF") _
                Or item_name.Contains("PBP_B19B_STATES_EHC_UF") Then
                    Dim v_answer_full As String = Varcollection(item_name).value
                    Dim states_ehc_values As String = Mid(v_answer_full, v_answer_full.Length - 3) + Mid(v_answer_full, 1, 1)
                    If states_ehc_values.Contains("01") Then
                        Share.MsgBox("Please fill out the ""Other"" disease states in sequential order.")
                        de_public.have_displayed_warning_popup = True
                        Validate_Item = True
                        Exit Function
                    End If
                End If

            Case 30, 18  'Notepad & Comments
                v_answer = Varcollection(item_name).value
                ' Semicolons and angle brackets are refused in free-text fields.
                If v_answer.Contains(";") Or v_answer.Contains("<") Or v_answer.Contains(">") Then
                    Share.MsgBox("The following characters aren't allowed in this field:  ; < >")
                    de_public.have_displayed_warning_popup = True
                    Validate_Item = True
                    Exit Function
                End If

        End Select

        ' Reached only when no check above exited; the rule engine's result becomes the return
        ' value.
        If Rules.ContainsKey(item_name) Then
            Validate_Item = Inference.FireItemValidateRules(cmbgoto, theIndex, item_name, Varcollection, Rules, "", True, True, True)
        Else
            'this will let other validation continue
            Validate_Item = False
        End If

    Exit_Function:
        ' Ends the normal flow so execution does not fall into the error handler below.
        Exit Function

    err_handler:
        Debug.Print(Err.Description)
        ' Resume Next continues after the failing statement instead of leaving the function, so
        ' the return value is whatever was last assigned, or False if nothing was.
        Resume Next

    End Function


    ''' <summary>
    ''' Returns the message form's result, or False when the error collection holds exactly one
    ''' entry. status, goto_screen and goto_item are ByRef outputs, and status is set to "C" in the
    ''' one-entry case.
    ''' </summary>
    Public Function Validate_All_Items(ByRef status As String, ByRef goto_screen As String, ByRef goto_item As String) As Boolean
        Dim frmmsg As New frmmessage
        Dim et_errors As New Collection


        ' PBPValidate fills et_errors for the current question id and screen set held in
        ' de_public.
        PBPValidate(de_public.public_de_qid, de_public.public_de_screensetname, et_errors)

        ' For this screen set, validation is rerun and the last run is the one de-duplicated below.
        If (de_public.public_de_screensetname = "WKSHTB14") Then
            ' rerun validation but errors/warnings are filtered based on plan type and auto_calc_ui settings
            ' We filtered this way so that we can preserve industry audits
            et_errors = New Collection
            ' Each rerun starts from a fresh collection, so only the third run's entries reach the
            ' de-duplication step.
            PBPValidate(de_public.public_de_qid, de_public.public_de_screensetname, et_errors)
            et_errors = New Collection
            PBPValidate(de_public.public_de_qid, de_public.public_de_screensetname, et_errors)
        End If

        'Engine should not report how many times the condition was met only report once
        Dim errors As New List(Of clserror)
        ' Two entries count as duplicates when their ToString text matches; the first one in
        ' collection order is kept, so the original order survives.
        Dim uniqueValues As New HashSet(Of String)

        For Each item As clserror In et_errors
            If Not uniqueValues.Contains(item.ToString) Then
                uniqueValues.Add(item.ToString)
                errors.Add(item)
            End If
        Next

        et_errors.Clear()
        For Each item As clserror In errors
            ' The collection is rebuilt with string keys "1", "2" and so on, taken from its own
            ' running count, which keeps the keys unique and in order.
            et_errors.Add(item, CStr(et_errors.Count + 1))
        Next

        ' Exactly one entry sets status to "C" and returns False without showing the form, leaving
        ' goto_screen and goto_item unchanged.
        If et_errors.Count = 1 Then
            status = "C"
            Exit Function
        End If

        ' Both targets are cleared before the form is loaded.
        goto_screen = Nothing
        goto_item = Nothing

        Validate_All_Items = frmmsg.LoadForm(et_errors, status, "Errors/Warnings", goto_screen, goto_item)

    End Function

    ''' <summary>
    ''' Silent counterpart of the format checks in Validate_Item: it shows no messages and checks no
    ''' limits, lookups or rules, only whether the value has the right shape for its edit type.
    ''' </summary>
    Public Function Valid_Value(ByVal item_name As String, ByRef Varcollection As Collection) As Boolean
        ' Errors are ignored, so a missing item leaves the result at True.
        On Error Resume Next

        Dim v_answer As String
        Valid_Value = True

        v_answer = Varcollection(item_name).value
        ' An empty value counts as valid.
        If v_answer = Nothing Then Exit Function

        Select Case Varcollection(item_name).edittype
            Case 7 'Number
                If Not IsNumeric(v_answer) Then
                    Valid_Value = False
                End If
            Case 10 'Date
                ' Both tests run, so either a wrong length or an unparseable date gives False; a
                ' value shorter than 10 characters fails on length alone even if IsDate accepts
                ' it.
                If Len(v_answer) <> 10 Then
                    Valid_Value = False
                End If
                If Not IsDate(v_answer) Then
                    Valid_Value = False
                End If
            Case 11 'Date/Time
                If Not (Len(Trim(v_answer)) = 16 Or Len(Trim(v_answer)) = 10) Then
                    Valid_Value = False
                End If
                If Not IsDate(v_answer) Then
                    Valid_Value = False
                End If
            ' Text and every other edit type are always valid here.
            Case Else
        End Select
    End Function

End Module
