Option Strict Off
Option Explicit On

Imports System.Text

Partial Module basPBPValidate
	
    Sub FireAllScreenset_EnableRules(ByVal screensetname As String, ByRef ScreensetVarCollection As Collection, ByVal varcollection As Collection, ByVal group_screenname As String, ByVal screentitle As String)

        On Error GoTo ErrorHandler

        Dim EleCount As Integer
        Dim ds_rules As DataSet
        Dim i As Integer
        Dim screaming As Boolean
        Dim thistype As String
        Dim ar As String
        Dim theequation As String

        Dim anerror As String = Nothing
        Dim Enable_List As String = Nothing
        Dim rx_num_tiers As String = Nothing
        Dim vbid_icl_post_excl As String = Nothing
        Dim rx_alt_excl As String = Nothing
        Dim x As String
        Dim lchar As Integer
        Dim zz As String
        Dim debugger As Boolean = False

        'see if the combination of the group_screenname and screentitle determine whether screen is disabled for a particular tier or group
        'if disabled, the screenname and the tier will be at the end of the screentitle separated by a space

        'set all screen variables to Enabled

        For EleCount = 1 To ScreensetVarCollection.Count
            ' Later steps only ever set disabled to True, so everything is re-enabled first.
            ' Without this, fields disabled on an earlier pass would stay disabled.
            ScreensetVarCollection.Item(EleCount).disabled = False
        Next EleCount

        ValidatedVariables = New Dictionary(Of String, String)

        'determine if the group_screenname is being validated.  if so, we are refering back to a basic screen with multiple occurrences within PBPAPP
        '   populate the enable_list string with the tiers that should be disabled for each screen and variable

        If group_screenname <> Nothing Then
            If de_public.public_de_screensetname = "MRXSS000" Then
                ds_rules = GetRecordSetsWithWhere("SCREENSETRULESMULTIPLES_RX", group_screenname, Nothing)
            Else
                ' Non-RX multiple-occurrence rules are also filtered by screen title. The RX rules
                ' use the group name only.
                ds_rules = GetRecordSetsWithWhere("SCREENSETRULESMULTIPLES", group_screenname, screentitle)
            End If

            If group_screenname = "bscgap" Or group_screenname = "vbid_icl" Or group_screenname = "vbid_gap" Or group_screenname = "vbid_oop" Then

                'the following statement is used to force a 0 value for tiers that shoud not be enabled
                Enable_List = ""
                If group_screenname = "bscgap" Then

                    rx_num_tiers = Equation_GetVar_Value(varcollection, "MRX_ALT_GAP_COVG_TIER", "PBPMRX", de_public.public_de_qid, Nothing)

                Else
                    Dim vbid_sql As String = Nothing
                    Dim vbidgroup As String = Nothing
                    Select Case group_screenname
                        Case "vbid_icl"
                            vbidgroup = "MRX_GROUP_TIERS_ICL"
                        Case "vbid_gap"
                            vbidgroup = "MRX_GROUP_TIERS_GAP"
                        Case "vbid_oop"
                            vbidgroup = "MRX_GROUP_TIERS_OOP"

                    End Select
                    ' The tier group id is the number in the two characters after the first "(" of
                    ' the screen title. For example, "Tier Group (3)" gives Mid = "3)", and Val
                    ' turns that into 3. Quotes in the qid are doubled for the SQL literal.
                    vbid_sql = "SELECT " & vbidgroup & " FROM PBPMRX_VBID WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "' AND MRX_TIER_GROUP_ID = '" & Val(Mid(screentitle, InStr(screentitle, "(") + 1, 2)).ToString & "'"
                    rx_num_tiers = Get_Single_value(vbid_sql, VBIDDataConn)

                End If
                If Trim(rx_num_tiers) <> Nothing Then
                    lchar = Len(rx_num_tiers)

                    ' Position i maps to tier i - 1, and position 1 maps to the last tier. For
                    ' example, "1010001" gives ";2;6;7;".
                    For i = 2 To lchar
                        If Mid(rx_num_tiers, i, 1) = "1" Then
                            Enable_List = Enable_List & ";" & CStr(i - 1)
                        End If
                    Next i
                    If Mid(rx_num_tiers, 1, 1) = "1" Then
                        Enable_List = Enable_List & ";" & CStr(i - 1)
                    End If
                    Enable_List = Enable_List & ";"
                Else
                    ' A blank tier setting yields ";0;". No tier 1 to 7 is listed, so every tiered
                    ' field on the screen is disabled.
                    Enable_List = ";0;"
                End If

            ElseIf group_screenname = "altpoop" Or group_screenname = "altpoopm" Or group_screenname = "acteq3" Or group_screenname = "bscalt2" Or group_screenname = "bscalt2m" Then
                rx_num_tiers = Equation_GetVar_Value(varcollection, "MRX_FORMULARY_TIERS_NUM", "PBPMRX", de_public.public_de_qid, Nothing)
                vbid_icl_post_excl = Equation_GetVar_Value(varcollection, "MRX_POST_EXCLUD_ONLY_YN", "PBPMRX", de_public.public_de_qid, Nothing)
                rx_alt_excl = Equation_GetVar_Value(varcollection, "MRX_ALT_PRE_ICL_EXCLUD_ONLY_YN", "PBPMRX", de_public.public_de_qid, Nothing)
            ElseIf group_screenname = "vbidb19a3" Then

            End If
        Else
            If de_public.public_de_screensetname = "MRXSS000" Then
                ds_rules = GetRecordSetsWithWhere("SCREENSETRULES_RX", screensetname, Nothing)
            Else
                ds_rules = GetRecordSetsWithWhere("SCREENSETRULES", screensetname, Nothing)
            End If

        End If


        'new parsing of screening equations required AIC1 change 4/09 for Blues 9 tier
        Dim SB As StringBuilder

        'this is for blues 9 tier:  when a tier is disabled, it can be enabled again if the same variable name is used by another tier, for example
        'the group name for enable and sv_readonly equations will be used as a basket, so only one screen DB-H159 can be validated on, not both
        SB = New StringBuilder(";")

        For i = 0 To ds_rules.Tables("BASE").Rows.Count - 1
            Dim rowss As DataRow = ds_rules.Tables("BASE").Rows.Item(i)
            Dim no_pass As Boolean = False
            ' Equations longer than 240 characters are loaded in full by equationid instead of
            ' being read from the row.
            If Trim(Len(rowss("equation") & Nothing)) > 240 Then
                theequation = GetDictionaryEquationMemoValue("equation", rowss("equationid"))
            Else
                theequation = rowss("equation")
            End If

            ar = rowss("actionfieldname")

            If InStr(theequation, "@") > 0 Or InStr(ar, "@") > 0 Then
                ar = ar.Replace("@TIERNUM", "")
                ' amI counts how often this action field name already sits in SB, so the nth rule
                ' row for the same field is tier n (amI = n - 1). Rows are numbered in table
                ' order, so reordering the rules reorders the tiers.
                Dim amI As Integer = CInt((SB.Length - SB.ToString.Replace(ar, String.Empty).Length) / ar.Length)
                ' A name is added at most seven times, so amI never goes above 7 and only tiers 1
                ' to 7 exist.
                If amI < 7 Then
                    SB.Append(ar & ";")
                End If

                Select Case amI
                    ' An eighth or later row for the same field is skipped entirely.
                    Case 7
                        Continue For
                    Case 0 To 6

                End Select

                'fieldnames for blue items are like mrx_tier_post_drug_typee_1 for tier 2, etc
                If IsNumeric(Mid(ar, ar.Length)) = False Then
                    ' A name with no trailing digit gets the tier suffix, e.g. the third
                    ' MRX_TIER_POST_DRUG_TYPE row (amI = 2) becomes MRX_TIER_POST_DRUG_TYPE_3.
                    ar = ar + "_" & CStr(amI + 1)
                End If

                ' The 7-character tier string uses the same layout as the Enable_List parse below:
                ' positions 2 to 7 are tiers 1 to 6 and position 1 is tier 7.
                Select Case amI
                    Case 0
                        theequation = theequation.Replace("@TIERBTSTR", "0100000")
                    Case 1
                        theequation = theequation.Replace("@TIERBTSTR", "0010000")
                    Case 2
                        theequation = theequation.Replace("@TIERBTSTR", "0001000")
                    Case 3
                        theequation = theequation.Replace("@TIERBTSTR", "0000100")
                    Case 4
                        theequation = theequation.Replace("@TIERBTSTR", "0000010")
                    Case 5
                        theequation = theequation.Replace("@TIERBTSTR", "0000001")
                    Case 6
                        theequation = theequation.Replace("@TIERBTSTR", "1000000")
                End Select

                theequation = theequation.Replace("@TIERNUM", "_" & CStr(amI + 1)).Replace("@TIERID", CStr(amI + 1))
            End If
            ' Any "@" left after substitution means a placeholder was not recognised. The message
            ' is shown, but the row is still evaluated.
            If InStr(theequation, "@") > 0 Or InStr(ar, "@") > 0 Then
                Call MsgBox("Error Code: 88x04325h. Please report.")
            End If

            ' if the screen is group, see if the tier for that row is disabled.  if it is, disable it, else, fire validation
            If (group_screenname = "bscgap" Or group_screenname = "vbid_icl" Or group_screenname = "vbid_gap" Or group_screenname = "vbid_oop") And Enable_List <> Nothing Then

                ' Enable_List is searched for the bare digit. This only works because tier ids are
                ' single digits. Fields whose rx_tier_id is not 1 to 7 are not disabled here and
                ' go on to the equation.
                If (InStr(Enable_List, "1") = 0 And MasterVarcollection.Item(ar).rx_tier_id = "1") Or (InStr(Enable_List, "2") = 0 And MasterVarcollection.Item(ar).rx_tier_id = "2") Or (InStr(Enable_List, "3") = 0 And MasterVarcollection.Item(ar).rx_tier_id = "3") Or (InStr(Enable_List, "4") = 0 And MasterVarcollection.Item(ar).rx_tier_id = "4") Or (InStr(Enable_List, "5") = 0 And MasterVarcollection.Item(ar).rx_tier_id = "5") Or (InStr(Enable_List, "6") = 0 And MasterVarcollection.Item(ar).rx_tier_id = "6") Or (InStr(Enable_List, "7") = 0 And MasterVarcollection.Item(ar).rx_tier_id = "7") Then
                    no_pass = True
                    ScreensetVarCollection.Item(ar).disabled = True
                End If
            ElseIf (group_screenname = "altpoop" Or group_screenname = "altpoopm" Or group_screenname = "acteq3" Or group_screenname = "bscalt2" Or group_screenname = "bscalt2m") And rx_num_tiers <> Nothing Then

                If group_screenname = "altpoop" Then
                    ' For the alternate-tier groups, fields for tiers above the plan's formulary
                    ' tier count are disabled. If the tier count is blank, this branch is not
                    ' entered.
                    If Val(MasterVarcollection.Item(ar).rx_tier_id) > Val(rx_num_tiers) Then
                        no_pass = True
                        ScreensetVarCollection.Item(ar).disabled = True
                    Else
                        ' With the post-exclusion flag at "2", the base and last-tier includes and
                        ' drug-type fields stay visible but become read-only.
                        If vbid_icl_post_excl = "2" And (ar = "MRX_TIER_POST_INCLUDES" Or ar = "MRX_TIER_POST_INCLUDES_" & rx_num_tiers Or ar = "MRX_TIER_POST_DRUG_TYPE" Or ar = "MRX_TIER_POST_DRUG_TYPE_" & rx_num_tiers) Then
                            no_pass = True
                            ScreensetVarCollection.Item(ar).svreadonly = True

                        End If
                    End If
                ElseIf group_screenname = "altpoopm" Then
                    If Val(MasterVarcollection.Item(ar).rx_tier_id) > Val(rx_num_tiers) Then
                        no_pass = True
                        ScreensetVarCollection.Item(ar).disabled = True
                    End If
                Else
                    If Val(MasterVarcollection.Item(ar).rx_tier_id) > Val(rx_num_tiers) Then
                        no_pass = True
                        ScreensetVarCollection.Item(ar).disabled = True
                    ElseIf rx_alt_excl = "2" And (ar = "MRX_TIER_POST_INCLUDES" Or ar = "MRX_TIER_POST_INCLUDES_" & rx_num_tiers Or ar = "MRX_TIER_POST_DRUG_TYPE" Or ar = "MRX_TIER_POST_DRUG_TYPE_" & rx_num_tiers) Then
                        no_pass = True
                        ScreensetVarCollection.Item(ar).svreadonly = True
                    End If

                End If
            ElseIf group_screenname = "vbidb19a3" Then
            Else
                ' Only rows outside the group branches above reach the custom rule hook, and those
                ' rows skip the equation parse.
                If UCase(theequation).Contains("CUSTOMENABLERULES") Then
                    CustomEnableRules(ScreensetVarCollection, Nothing, ar)
                    no_pass = True
                End If
            End If

            ' Rows already disabled or made read-only above are not passed to the equation parser.
            If no_pass = False Then
                zz = Nothing
                screaming = Equation_Screaming_Parse(theequation, thistype, debugger, varcollection, zz, de_public.public_de_qid, screentitle)
                If screaming = False Then
                    ' A missing action field must not abort the remaining rules, so errors are
                    ' ignored for this one assignment.
                    On Error Resume Next
                    ScreensetVarCollection.Item(ar).disabled = True
                    On Error GoTo ErrorHandler
                End If
            End If

            rowss = Nothing

        Next i

        'Add a hack for blues 9 tier for ceh areas
        'currently, CEH areas come from HPMS, so we are populating some variables in validate.  We are also checking to see if the variable is write
        '    protectected in FireAllDbValidBase

        If de_public.public_de_screensetname = "MRXSS000" Then

            For i = 1 To ScreensetVarCollection.Count

                ' "zeeddd" marks a field that is not found in varcollection, and it survives if
                ' the lookup raises an error.
                x = "zeeddd"
                On Error Resume Next
                x = If(varcollection.Contains(ScreensetVarCollection.Item(i).fieldname_display & Nothing), varcollection.Item(ScreensetVarCollection.Item(i).fieldname_display).fieldname_display, "zeeddd")
                On Error GoTo ErrorHandler

                If InStr(ScreensetVarCollection.Item(i).fieldname_display, "_RO_") > 0 And (InStr(ScreensetVarCollection.Item(i).id, "rxbas9a") > 0 Or InStr(ScreensetVarCollection.Item(i).id, "vbidrxb6") > 0 Or InStr(ScreensetVarCollection.Item(i).id, "vbidrxb7") > 0) Then
                    ScreensetVarCollection.Item(i).svreadonly = True
                    ScreensetVarCollection.Item(i).disabled = True
                End If

                ' This runs after the "_RO_" rule, so for a field found in varcollection,
                ' svreadonly ends up as varcollection's value while disabled stays True.
                If x <> "zeeddd" Then
                    ScreensetVarCollection.Item(i).svreadonly = varcollection.Item(ScreensetVarCollection.Item(i).fieldname_display).svreadonly
                End If

            Next i
        End If



        Exit Sub

ErrorHandler:
        ' Any other error ends the pass. Rows not yet processed stay enabled from the reset at the
        ' top.
        Call MsgBox("An error occurred in fireallvalidaterules.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)

    End Sub

    ' This validation should be called from the Validate function of any screen that has a checkbox/listbox question and an accompanying
    '    'other' field.  It will return a suggestion if the user chooses a 'special' choice in the checkbox/listbox and there is nothing
    '    'entered in the 'other' field.  The suggestion should be tailored to the specific screen.
    '
    '    item_name is the name of the checkbox listbox field
    '    notes_fieldname is the name of the 'other' notes field (use the notes_fieldname method)
    '    fielddata is the list of select items in the checkbox listbox field
    '    fieldvalue is the list of selected items in the listbox field
    '    ErrorCollection is the current Error Collection
    Public Sub CheckItem_for_Notes(ByVal item_name As String, ByVal notes_fieldname As String, ByVal edittype As Integer, ByVal fielddata As String, ByVal fieldvalue As String, ByRef ErrorCollection As Collection, ByRef locvars As Collection)
        On Error GoTo ErrorHandler
        Dim ff As Object
        Dim dd() As String
        Dim vv() As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim arrlen As Integer


        ' Any text in the notes field means no warning is needed.
        If GetValidateValue(notes_fieldname) <> Nothing Then Exit Sub

        If edittype = 1 Then
            dd = Split(fielddata & "", ";")
            vv = Split(fieldvalue & "", ";")

            ' The last element of dd is never checked, so fielddata is expected to end with ";".
            ' For example, "A;Other, describe;" splits into three elements and checks 0 to 1. vv
            ' must have at least as many entries as are checked.
            arrlen = UBound(dd) - 1
            ' The match is case-insensitive. Any option text containing ", DESCRIBE" qualifies.
            For i = 0 To arrlen
                'Med Spend has two "Other" options but both share a Notes box.  Need to check both
                If InStr(UCase(dd(i)), "OTHER, DESCRIBE") > 0 Or
                InStr(UCase(dd(i)), "OTHER (DESCRIBE)") > 0 Or
                InStr(UCase(dd(i)), "SOMETIMES, DESCRIBE") > 0 Or InStr(UCase(dd(i)), "DESCRIBE IN NOTES") > 0 Or InStr(UCase(dd(i)), ", DESCRIBE") > 0 Then
                    ' Single-select: the stored value must equal this option's code.
                    If GetValidateValue(item_name) = vv(i) Then
                        Call Fill_Warn_Array(locvars, item_name, "'" & dd(i) & "' option was selected but nothing has been entered into the Notes field.", errormsgtype, ErrorCollection, Nothing)
                    End If
                End If
            Next i
        ElseIf edittype = 2 Then
            dd = Split(fielddata & "", ";")
            vv = Split(fieldvalue & "", ";")

            arrlen = UBound(dd) - 1
            For i = 0 To arrlen
                'Med Spend has two "Other" options but both share a Notes box.  Need to check both
                If InStr(UCase(dd(i)), "OTHER, DESCRIBE") > 0 Or
                InStr(UCase(dd(i)), "OTHER (DESCRIBE)") > 0 Or
                InStr(UCase(dd(i)), "SOMETIMES, DESCRIBE") > 0 Or InStr(UCase(dd(i)), "DESCRIBE IN NOTES") > 0 Or InStr(UCase(dd(i)), ", DESCRIBE") > 0 Then
                    ' Checkbox: the code holds "in" followed by the option's character position in
                    ' the stored value. For example, "in3" with stored "0010" warns.
                    j = InStr(vv(i), "in")
                    k = Val(Mid(vv(i), j + 2))
                    If Mid(GetValidateValue(item_name), k, 1) = "1" Then
                        Call Fill_Warn_Array(locvars, item_name, "'" & dd(i) & "' option was selected but nothing has been entered into the Notes field.", errormsgtype, ErrorCollection, Nothing)
                    End If
                End If
            Next i
        End If

        Exit Sub

ErrorHandler:
        Call MsgBox("An error occurred in " & "CheckNotes" & ".  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description & " (" & Err.Number & ")")
    End Sub


    ' Most of following code deals with the Notes / Other Specify fields.
    '
    ' This function will check the Notes for the word "other" as an indication of an 'other' field
    '
    Private Function CheckNotes_for_OtherText(ByVal item_value As String) As Boolean
        ' LOGIC:
        '   1. IF Notes is empty, return false
        '   2. IF " other " exists in Notes, return  true
        '
        Const OTHER_TEXT As String = " other "
        ' The function defaults to False, so the error path also returns False.
        CheckNotes_for_OtherText = False

        On Error GoTo ERRHandler

        ' Null or blank notes return False.
        If Trim(item_value & "") = Nothing Then Exit Function
        ' Replace common punctuation with a space to standardize the sting for searching
        ' Plus there is no need to see if the word 'Other' was part of the nest or smoother as an example, ex:  Nester
        If InStr(" " & Replace(Replace(Replace(Replace(Replace(Replace(LCase(item_value), ".", " "), ",", " "), "?", " "), "!", " "), ";", " "), ")", " ") & " ", OTHER_TEXT) = 0 Then
        Else
            ' The text is padded with spaces and . , ? ! ; ) are turned into spaces, so "Other."
            ' or a trailing "other" matches. "others", "smoother" and "(other" do not.
            CheckNotes_for_OtherText = True
        End If

        Exit Function

ERRHandler:
        MsgBox("An error occurred in " & "CheckNotes_for_OtherText" & ".  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description & " (" & Err.Number & ")")
    End Function

End Module
