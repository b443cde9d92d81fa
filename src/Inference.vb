' Loads field-keyed screen rules from a "BASE" result table into a RuleCollection and runs them
' against a Collection of screen variables. Disable, enable and group rules flip each target
' variable's disabled flag and may clear, persist and cascade. Save rules compute a value with
' Save_Item and write it. Validate rules report warnings, errors, two-list and interval
' violations. EvaluateLogic picks the expression and sets ExpressionID, which callers then use to
' reach action_variables and action. The Fire routines replace the shared ValidatedVariables
' dictionary on entry and read screen context from de_public; Option Strict Off lets Collection
' items be late-bound and strings mix with numbers.
Option Strict Off

Module Inference


    ''' <summary>
    ''' Builds one List(Of clsRule) per field name and adds it to rulevars under that name. Each run
    ''' of neighbouring rows sharing fieldname and equationid becomes one rule with a single
    ''' expression, and each row in the run adds its actionfieldname to that expression's
    ''' action_variables. Grouping only compares neighbouring rows, so rows must arrive ordered by
    ''' fieldname and then equationid, or one field's rules are split across several lists.
    ''' </summary>
    Sub Load_Skip_Medquest(ByRef rulevars As RuleCollection, ByVal locrs As DataSet)
        Dim lastid As String = Nothing
        Dim lastkey As String = Nothing
        Dim i As Integer
        Dim key As String

        Try
            ' The body also moves i forward and back. Each pass leaves i on the last row it
            ' consumed, so Next lands on the first row of the next field.
            For i = 0 To locrs.Tables("BASE").Rows.Count - 1
                ' A new list is made for each field. The GoTo L0 below jumps past this line, so
                ' further rules of the same field are appended to the same list.
                Dim vett As New List(Of clsRule)
                key = locrs.Tables("BASE").Rows(i).Item("fieldname")
' Re-entry point for the next equation of the same field; key still holds the field name read at
' the top of this pass.
L0:
                Dim rulet As New clsRule

                rulet.rule_type = Nothing
                ' Maps the stored event type to the rule_type the Fire routines test. For AEWARN,
                ' TWOLISTCHECK and INTERVALRULE, editmode "R" picks the blocking ERROR form and
                ' any other editmode picks the WARN form; e.g. AEWARN with editmode "R" becomes
                ' "ERROR". Unlisted event types are kept as they are, so names tested later, such
                ' as AESAVEDAILY, FIRERULE or CUSTOMRULE, must match the stored event type
                ' exactly.
                If locrs.Tables("BASE").Rows(i).Item("eventtype") = "AESAVE" Then
                    rulet.rule_type = "SAVE"
                ElseIf locrs.Tables("BASE").Rows(i).Item("eventtype") = "AEWARN" Then
                    If locrs.Tables("BASE").Rows(i).Item("editmode") & Nothing = "R" Then
                        rulet.rule_type = "ERROR"
                    Else
                        rulet.rule_type = "WARN"
                    End If
                ElseIf locrs.Tables("BASE").Rows(i).Item("eventtype") = "TWOLISTCHECK" Then
                    If locrs.Tables("BASE").Rows(i).Item("editmode") & Nothing = "R" Then
                        rulet.rule_type = "TWOLISTCHECKERROR"
                    Else
                        rulet.rule_type = "TWOLISTCHECKWARN"
                    End If
                ElseIf locrs.Tables("BASE").Rows(i).Item("eventtype") = "INTERVALRULE" Then
                    If locrs.Tables("BASE").Rows(i).Item("editmode") & Nothing = "R" Then
                        rulet.rule_type = "INTERVALRULEERROR"
                    Else
                        rulet.rule_type = "INTERVALRULEWARN"
                    End If
                ElseIf locrs.Tables("BASE").Rows(i).Item("eventtype") = "OEENABLE" Then
                    rulet.rule_type = "ENABLE"
                ElseIf locrs.Tables("BASE").Rows(i).Item("eventtype") = "OEENABLEGROU" Then
                    rulet.rule_type = "ENABLEGROUP"
                Else
                    rulet.rule_type = locrs.Tables("BASE").Rows(i).Item("eventtype")
                End If

                rulet.expressions = New Collection()
                ' Only screen sets whose name contains "MRX" (case-sensitive binary compare) copy
                ' benefit type and network location onto the rule. Process_Rx_Equation, which is
                ' only called on such screens, checks each rule with network_Ok and bentype_Ok.
                If InStr(de_public.public_de_screensetname, "MRX", CompareMethod.Binary) > 0 Then
                    rulet.PartD_bentype = locrs.Tables("BASE").Rows(i).Item("partd_ben_type") & Nothing
                    rulet.network_location = locrs.Tables("BASE").Rows(i).Item("network_location") & Nothing
                End If

                Dim expression As New clsExpression

                ' Every expression built here is type "M", the only type EvaluateLogic evaluates;
                ' any other type only raises a message there.
                expression.Inference_Type = "M"
                expression.Expression_Type = "IF"
                ' Text longer than 240 characters is not taken from the row. It is read by
                ' equationid through GetDictionaryEquationMemoValue, which looks in equations and
                ' then equations_rx. The message and savevalue columns below follow the same
                ' 240-character rule.
                If Len(locrs.Tables("BASE").Rows(i).Item("equation")) > 240 Then
                    expression.medquest_logical_expression = GetDictionaryEquationMemoValue("equation", locrs.Tables("BASE").Rows(i).Item("equationid") & Nothing)
                Else
                    expression.medquest_logical_expression = locrs.Tables("BASE").Rows(i).Item("equation")
                End If
                expression.logic = New Collection()
                ' WARN/ERROR and the two-list types get the message text, SAVE gets savevalue (the
                ' action Save_Item later interprets), and every other type, interval rules
                ' included, gets Nothing. Interval rules build their message in EvalInterval
                ' instead.
                If rulet.rule_type = "ERROR" Or rulet.rule_type = "WARN" Or rulet.rule_type = "TWOLISTCHECKERROR" Or rulet.rule_type = "TWOLISTCHECKWARN" Then
                    If Len(locrs.Tables("BASE").Rows(i).Item("message")) > 240 Then
                        expression.action = GetDictionaryEquationMemoValue("message", locrs.Tables("BASE").Rows(i).Item("equationid") & Nothing)
                    Else
                        expression.action = locrs.Tables("BASE").Rows(i).Item("message") & Nothing
                    End If
                ElseIf rulet.rule_type = "SAVE" Then

                    If Len(locrs.Tables("BASE").Rows(i).Item("savevalue")) > 240 Then
                        expression.action = GetDictionaryEquationMemoValue("savevalue", locrs.Tables("BASE").Rows(i).Item("equationid") & Nothing)
                    Else
                        expression.action = locrs.Tables("BASE").Rows(i).Item("savevalue") & Nothing
                    End If

                Else
                    expression.action = Nothing
                End If
                expression.action_variables = New List(Of String)

                Dim sstr As String

                lastid = Nothing
                ' Consumes rows while both equationid and fieldname match the row just read,
                ' adding each actionfieldname. When the next row differs or the table ends, i is
                ' stepped back so it still points at this rule's last row. Example: rows
                ' (F1,E1,A), (F1,E1,B), (F1,E2,C), (F2,E3,D) give a first rule with actions A and
                ' B, and i is left on the B row.
                Do
                    sstr = locrs.Tables("BASE").Rows(i).Item("actionfieldname") & Nothing
                    expression.action_variables.Add(sstr)
                    sstr = Nothing
                    lastid = locrs.Tables("BASE").Rows(i).Item("equationid") & Nothing
                    lastkey = locrs.Tables("BASE").Rows(i).Item("fieldname")
                    i = i + 1
                    If i > locrs.Tables("BASE").Rows.Count - 1 Then
                        i = i - 1
                        Exit Do
                    Else
                        If lastid <> locrs.Tables("BASE").Rows(i).Item("equationid") Then
                            i = i - 1
                            Exit Do
                        End If
                        If lastkey <> locrs.Tables("BASE").Rows(i).Item("fieldname") Then
                            i = i - 1
                            Exit Do
                        End If
                    End If
                Loop
                rulet.expressions.Add(expression)

                expression = Nothing

                vett.Add(rulet)

                rulet = Nothing
                ' Peeks at the row after this rule. The same field jumps back to L0 to add its
                ' next equation to vett; in the example C becomes F1's second rule. A different
                ' field steps i back so Next moves onto it, and D starts F2's list. At the table
                ' end i is left past the last row and the For loop ends.
                lastkey = locrs.Tables("BASE").Rows(i).Item("fieldname")
                i = i + 1
                If i <= locrs.Tables("BASE").Rows.Count - 1 Then
                    If lastkey <> locrs.Tables("BASE").Rows(i).Item("fieldname") Then
                        i = i - 1
                    Else
                        GoTo L0
                    End If
                End If
                ' Added once per field, after all of that field's equations are gathered.
                rulevars.Add(key, vett)
                vett = Nothing
            Next
        Catch ex As Exception
            ' Any failure stops loading. Lists already added to rulevars stay there, and the
            ' message names the field whose rules were being read.
            Share.MsgBox("Cannot Load Medquest Screen Rules.  Key:" & key & " " & ex.Message & "")
            Exit Sub
        End Try


    End Sub

    ''' <summary>
    ''' Evaluates the first expression of type "M" through Equation_Screaming_Parse and returns its
    ''' result. Its 1-based position is stored in ExpressionID so callers can read that expression's
    ''' action_variables and action. Expressions of other types raise a message and are skipped. An
    ''' empty collection, or one with no "M" expression, returns False and leaves ExpressionID
    ''' unchanged. lastequation and lastequationresult are handed to the parser ByRef.
    ''' </summary>
    Function EvaluateLogic(ByRef expressions As Collection, ByRef Varcollection As Collection, ByRef ExpressionID As Integer, ByRef lastequation As String, ByRef lastequationresult As Boolean) As Boolean
        Dim i As Integer
        Dim inferencework As Boolean
        Try

            'loop through all expressions within the rule
            For i = 1 To expressions.Count

                If expressions(i).Inference_Type = "M" Then

                    ' Callers index expressions(ExpressionID) right after this call, so the value
                    ' must point at the expression that was evaluated.
                    ExpressionID = i
                    'vb old function
                    inferencework = Equation_Screaming_Parse(expressions(i).medquest_logical_expression, lastequation, lastequationresult, Varcollection, de_public.public_de_overridetable, de_public.public_de_qid, de_public.public_de_screenname)

                    ' Only one expression is ever evaluated; any later expressions in the
                    ' collection are not looked at.
                    EvaluateLogic = inferencework
                    Exit Function
                Else

                    'display message if rule is not M
                    Share.MsgBox("Variable equation error ID: PZ99-Fc")
                End If
            Next i

            EvaluateLogic = False
            Exit Function
        Catch ex As Exception
            ' A parse failure counts as a false condition, so disable rules enable and save rules
            ' do nothing, and the error is shown.
            EvaluateLogic = False
            Share.MsgBox("error:" & ex.Message)
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Checks expression 1 of a two-list rule and returns True when the rule is violated. The value
    ''' of one variable is walked position by position against a mask. At each mask position holding
    ''' "0", the next character of the other variable's value is consumed. A violation is a "0" in
    ''' var_varlist_trad at such a position while the matching consumed character of var_varlist_var
    ''' is "1". ExpressionID is always set to 1.
    ''' </summary>
    Function EvalTwoList(ByRef expressions As Collection, ByRef Varcollection As Collection, ByRef ExpressionID As Integer) As Boolean

        Dim i As Integer
        Dim j As String
        Dim rule_varlist As String = ""
        Dim rule_tradlist As String = ""
        Dim rule_tradcheck As String = ""
        Dim rule_count As Integer = 0
        Dim var_varlist_var As String = ""
        Dim var_varlist_trad As String = ""
        Dim loc_varlist_var As Integer = 0

        Try
            ExpressionID = 1

            ' Splits expression 1 on ';'. Segment 0 names the variable read into var_varlist_var,
            ' segment 1 the one read into var_varlist_trad, and segment 2 is the mask. Any later
            ' segments are ignored.
            For i = 1 To Len(expressions(1).medquest_logical_expression)
                j = Mid(expressions(1).medquest_logical_expression, i, 1)

                If j = ";" Then
                    rule_count = rule_count + 1
                Else
                    If rule_count = 0 Then
                        rule_varlist = rule_varlist & j
                    ElseIf rule_count = 1 Then
                        rule_tradlist = rule_tradlist & j
                    ElseIf rule_count = 2 Then
                        rule_tradcheck = rule_tradcheck & j
                    End If
                End If
            Next

            ' The first five characters of the mask segment are dropped. The remainder must line
            ' up character for character with var_varlist_trad.
            rule_tradcheck = Mid(rule_tradcheck, 6, 9999)

            var_varlist_trad = Trim(Equation_GetVar_Value(Varcollection, rule_tradlist, de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & Nothing)
            var_varlist_var = Trim(Equation_GetVar_Value(Varcollection, rule_varlist, de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & Nothing)

            ' An empty first value means nothing to check, so the result is False. A value there
            ' with an empty second value counts as a violation, so the result is True.
            If var_varlist_var & Nothing = "" Then
                EvalTwoList = False
                Exit Function
            End If
            If var_varlist_trad & Nothing = "" Then
                EvalTwoList = True
                Exit Function
            End If

            ' A length mismatch between the value and the mask cannot be walked, so it is reported
            ' and treated as no violation.
            If Len(var_varlist_trad) <> Len(rule_tradcheck) Then
                Share.MsgBox("Bad Programming Logic, Rule Must Be Fixed")
                EvalTwoList = False
                Exit Function
            End If

            ' Example: mask "010", var_varlist_trad "100", var_varlist_var "01". Position 1 is a
            ' mask "0", so var character 1 is consumed; trad has "1", so there is no hit. Position
            ' 2 is skipped. Position 3 consumes var character 2, which is "1", while trad has "0",
            ' so the result is True.
            For i = 1 To Len(var_varlist_trad)

                If Mid(rule_tradcheck, i, 1) = "0" Then
                    loc_varlist_var = loc_varlist_var + 1

                    If Mid(var_varlist_trad, i, 1) = "0" And Mid(var_varlist_var, loc_varlist_var, 1) = "1" Then
                        EvalTwoList = True
                        Exit Function
                    End If

                End If


            Next

            EvalTwoList = False
            Exit Function

        Catch ex As Exception
            EvalTwoList = False
            Share.MsgBox("error:" & ex.Message)
            Exit Function

        End Try


    End Function
    ''' <summary>
    ''' Checks up to three day intervals, each a begin and end variable, for order and contiguity.
    ''' Only the checks that involve current_fieldname are run. It returns True with return_message
    ''' set at the first failed check. It returns False when nothing fails or when current_fieldname
    ''' is none of the six variables. Values are compared through CDbl, so a non-numeric value
    ''' throws into the Catch, which shows the error and returns False.
    ''' </summary>
    Function EvalInterval(ByVal current_fieldname As String, ByRef expressions As Collection, ByRef Varcollection As Collection, ByRef ExpressionID As Integer, ByRef return_message As String) As Boolean

        Dim i As Integer
        Dim j As String
        Dim rule_List As String = Nothing
        Dim rule_tradlist As String = Nothing
        Dim rule_tradcheck As String = Nothing
        Dim rule_count As Integer = 0
        Dim rule_begin_day_interval1_var As String = Nothing
        Dim rule_begin_day_interval2_var As String = Nothing
        Dim rule_begin_day_interval3_var As String = Nothing
        Dim rule_end_day_interval1_var As String = Nothing
        Dim rule_end_day_interval2_var As String = Nothing
        Dim rule_end_day_interval3_var As String = Nothing
        Dim begin_day_interval1_var_val As String = Nothing
        Dim begin_day_interval2_var_val As String = Nothing
        Dim begin_day_interval3_var_val As String = Nothing
        Dim end_day_interval1_var_val As String = Nothing
        Dim end_day_interval2_var_val As String = Nothing
        Dim end_day_interval3_var_val As String = Nothing
        Dim rule_end_day_interval1_text As String = Nothing
        Dim rule_end_day_interval2_text As String = Nothing
        Dim rule_end_day_interval3_text As String = Nothing

        Try
            ExpressionID = 1
            ' Splits expression 1 on ';' into up to three interval segments. rule_List feeds
            ' interval 1, rule_tradlist interval 2 and rule_tradcheck interval 3.
            For i = 1 To Len(expressions(1).medquest_logical_expression)
                j = Mid(expressions(1).medquest_logical_expression, i, 1)

                If j = ";" Then
                    rule_count = rule_count + 1
                Else
                    If rule_count = 0 Then
                        rule_List = rule_List & j
                    ElseIf rule_count = 1 Then
                        rule_tradlist = rule_tradlist & j
                    ElseIf rule_count = 2 Then
                        rule_tradcheck = rule_tradcheck & j
                    End If
                End If
            Next

            ' Each segment is read from its 11th character on and split on '^' into begin
            ' variable, end variable and an optional text part. A String compared with Nothing is
            ' also equal when it is empty, so empty segments are skipped, and a segment of ten
            ' characters or fewer yields no names.
            rule_count = 0
            If rule_List <> Nothing Then
                For i = 11 To Len(rule_List)
                    j = Mid(rule_List, i, 1)

                    If j = "^" Then
                        rule_count = rule_count + 1
                    Else
                        If rule_count = 0 Then
                            rule_begin_day_interval1_var += j
                        ElseIf rule_count = 1 Then
                            rule_end_day_interval1_var += j
                        ElseIf rule_count = 2 Then
                            rule_end_day_interval1_text += j
                        End If
                    End If
                Next
            End If
            rule_count = 0
            If rule_tradlist <> Nothing Then
                For i = 11 To Len(rule_tradlist)
                    j = Mid(rule_tradlist, i, 1)

                    If j = "^" Then
                        rule_count = rule_count + 1
                    Else
                        If rule_count = 0 Then
                            rule_begin_day_interval2_var += j
                        ElseIf rule_count = 1 Then
                            rule_end_day_interval2_var += j
                        ElseIf rule_count = 2 Then
                            rule_end_day_interval2_text += j
                        End If
                    End If
                Next
            End If
            rule_count = 0
            If rule_tradcheck <> Nothing Then
                For i = 11 To Len(rule_tradcheck)
                    j = Mid(rule_tradcheck, i, 1)

                    If j = "^" Then
                        rule_count = rule_count + 1
                    Else
                        If rule_count = 0 Then
                            rule_begin_day_interval3_var += j
                        ElseIf rule_count = 1 Then
                            rule_end_day_interval3_var += j
                        ElseIf rule_count = 2 Then
                            rule_end_day_interval3_text += j
                        End If
                    End If
                Next
            End If

            ' Only variables named in the rule are looked up. The others stay Nothing, and every
            ' later check against them is skipped because of the same Nothing comparison.
            If rule_begin_day_interval1_var <> Nothing Then
                begin_day_interval1_var_val = Trim(Equation_GetVar_Value(Varcollection, rule_begin_day_interval1_var, de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & Nothing)
            End If
            If rule_begin_day_interval2_var <> Nothing Then
                begin_day_interval2_var_val = Trim(Equation_GetVar_Value(Varcollection, rule_begin_day_interval2_var, de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & Nothing)
            End If
            If rule_begin_day_interval3_var <> Nothing Then
                begin_day_interval3_var_val = Trim(Equation_GetVar_Value(Varcollection, rule_begin_day_interval3_var, de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & Nothing)
            End If
            If rule_end_day_interval1_var <> Nothing Then
                end_day_interval1_var_val = Trim(Equation_GetVar_Value(Varcollection, rule_end_day_interval1_var, de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & Nothing)
            End If
            If rule_end_day_interval2_var <> Nothing Then
                end_day_interval2_var_val = Trim(Equation_GetVar_Value(Varcollection, rule_end_day_interval2_var, de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & Nothing)
            End If
            If rule_end_day_interval3_var <> Nothing Then
                end_day_interval3_var_val = Trim(Equation_GetVar_Value(Varcollection, rule_end_day_interval3_var, de_public.public_de_overridetable, de_public.public_de_qid, Nothing) & Nothing)
            End If

            ' Only the branch for the field being edited runs. If one variable is named twice in
            ' the rule, the first matching branch wins.
            If current_fieldname = rule_begin_day_interval1_var Then
                If begin_day_interval1_var_val <> Nothing Then
                    If rule_end_day_interval1_text <> Nothing Then
                        ' The text part is cut to what follows its '='. With no '=', InStr returns
                        ' 0 and the whole text is kept. Begin 1 must then equal that text as a
                        ' string; e.g. text "X=1" requires the begin value "1".
                        rule_end_day_interval1_text = Mid(rule_end_day_interval1_text, InStr(rule_end_day_interval1_text, "=") + 1, 999)
                        If Trim(rule_end_day_interval1_text) <> begin_day_interval1_var_val Then
                            return_message = "Begin Day Interval 1 must be equal to " & rule_end_day_interval1_text & "."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If end_day_interval1_var_val <> Nothing Then
                        ' Begin 1 may equal End 1, but it must be strictly below every later begin
                        ' or end that has a value.
                        If CDbl(begin_day_interval1_var_val) > CDbl(end_day_interval1_var_val) Then

                            return_message = "Begin Day Interval 1 cannot be greater than End Day Interval 1."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If begin_day_interval2_var_val <> Nothing Then
                        If CDbl(begin_day_interval1_var_val) >= CDbl(begin_day_interval2_var_val) Then
                            return_message = "Begin Day Interval 1 must be less than later intervals."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If end_day_interval2_var_val <> Nothing Then
                        If CDbl(begin_day_interval1_var_val) >= CDbl(end_day_interval2_var_val) Then
                            return_message = "Begin Day Interval 1 must be less than later intervals."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If begin_day_interval3_var_val <> Nothing Then
                        If CDbl(begin_day_interval1_var_val) >= CDbl(begin_day_interval3_var_val) Then
                            return_message = "Begin Day Interval 1 must be less than later intervals."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If end_day_interval3_var_val <> Nothing Then
                        If CDbl(begin_day_interval1_var_val) >= CDbl(end_day_interval3_var_val) Then
                            return_message = "Begin Day Interval 1 must be less than later intervals."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                End If
            ElseIf current_fieldname = rule_end_day_interval1_var Then
                'if end_day_interval1_var_val is less than begin_day_interval1_var_val error
                If end_day_interval1_var_val <> Nothing Then
                    If rule_end_day_interval1_text <> Nothing Then
                        rule_end_day_interval1_text = Mid(rule_end_day_interval1_text, InStr(rule_end_day_interval1_text, "=") + 1, 999)
                        ' Here the text after '=' is a numeric floor for End 1. With text "X=30",
                        ' an end value of 29 fails.
                        If CDbl(end_day_interval1_var_val) < CDbl(rule_end_day_interval1_text) Then
                            return_message = "End Day Interval 1 cannot be less than " & rule_end_day_interval1_text & "."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If begin_day_interval1_var_val <> Nothing Then
                        If CDbl(end_day_interval1_var_val) < CDbl(begin_day_interval1_var_val) Then
                            return_message = "End Day Interval 1 cannot be less than Begin Day Interval 1."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If

                    If begin_day_interval2_var_val <> Nothing Then
                        If rule_end_day_interval2_text <> Nothing Then
                            ' Contiguity is enforced only when interval 2 has a text part: End 1
                            ' must equal Begin 2 minus one. Option Strict Off makes the mixed
                            ' string and number arithmetic numeric. So End 1 "30" with Begin 2
                            ' "31" passes, while "35" fails here before the later overlap check is
                            ' reached.
                            If end_day_interval1_var_val <> begin_day_interval2_var_val - 1 Then
                                return_message = "The end day for this interval must be equal to the begin day for the next interval minus one."
                                EvalInterval = True
                                Exit Function
                            End If
                        End If
                        If CDbl(end_day_interval1_var_val) >= CDbl(begin_day_interval2_var_val) Then
                            return_message = "End Day Interval 1 cannot be greater than or equal to a later interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If end_day_interval2_var_val <> Nothing Then
                        If CDbl(end_day_interval1_var_val) >= CDbl(end_day_interval2_var_val) Then
                            return_message = "End Day Interval 1 cannot be greater than or equal to a later interval."
                            EvalInterval = True
                            Exit Function
                        End If

                    End If
                    If begin_day_interval3_var_val <> Nothing Then
                        If CDbl(end_day_interval1_var_val) >= CDbl(begin_day_interval3_var_val) Then
                            return_message = "End Day Interval 1 cannot be greater than or equal to a later interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If end_day_interval3_var_val <> Nothing Then
                        If CDbl(end_day_interval1_var_val) >= CDbl(end_day_interval3_var_val) Then
                            return_message = "End Day Interval 1 cannot be greater than or equal to a later interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                End If

            ElseIf current_fieldname = rule_begin_day_interval2_var Then

                If begin_day_interval2_var_val <> Nothing Then
                    If begin_day_interval1_var_val <> Nothing Then
                        If CDbl(begin_day_interval2_var_val) <= CDbl(begin_day_interval1_var_val) Then
                            return_message = "Begin Day Interval 2 cannot be less than or equal to an earlier interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If end_day_interval1_var_val <> Nothing Then
                        If rule_end_day_interval2_text <> Nothing Then
                            ' Mirror of the contiguity check from interval 2's side. A matching
                            ' pair falls through the empty Then branch to the overlap test below.
                            If end_day_interval1_var_val + 1 = begin_day_interval2_var_val Then
                            Else
                                return_message = "The begin day for this interval must be equal to the end day for the previous interval plus one."
                                EvalInterval = True
                                Exit Function
                            End If
                        End If
                        If CDbl(begin_day_interval2_var_val) <= CDbl(end_day_interval1_var_val) Then
                            return_message = "Begin Day Interval 2 cannot be less than or equal to an earlier interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If end_day_interval2_var_val <> Nothing Then
                        If CDbl(begin_day_interval2_var_val) > CDbl(end_day_interval2_var_val) Then
                            return_message = "Begin Day Interval 2 cannot be greater than End Day Interval 2."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If begin_day_interval3_var_val <> Nothing Then
                        If CDbl(begin_day_interval2_var_val) >= CDbl(begin_day_interval3_var_val) Then
                            return_message = "Begin Day Interval 2 cannot be greater than or equal to a later interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If end_day_interval3_var_val <> Nothing Then
                        If CDbl(begin_day_interval2_var_val) >= CDbl(end_day_interval3_var_val) Then
                            return_message = "Begin Day Interval 2 cannot be greater than or equal to a later interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                End If

            ElseIf current_fieldname = rule_end_day_interval2_var Then

                If end_day_interval2_var_val <> Nothing Then
                    If begin_day_interval1_var_val <> Nothing Then
                        If CDbl(end_day_interval2_var_val) <= CDbl(begin_day_interval1_var_val) Then
                            return_message = "End Day Interval 2 cannot be less than or equal to an earlier interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If end_day_interval1_var_val <> Nothing Then
                        If CDbl(end_day_interval2_var_val) <= CDbl(end_day_interval1_var_val) Then
                            return_message = "End Day Interval 2 cannot be less than or equal to an earlier interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If begin_day_interval2_var_val <> Nothing Then
                        If CDbl(end_day_interval2_var_val) < CDbl(begin_day_interval2_var_val) Then
                            return_message = "End Day Interval 2 cannot be less than Begin Day Interval 2."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If begin_day_interval3_var_val <> Nothing Then
                        If rule_end_day_interval3_text <> Nothing Then
                            ' Same contiguity rule between intervals 2 and 3, applied only when
                            ' interval 3 has a text part.
                            If end_day_interval2_var_val <> begin_day_interval3_var_val - 1 Then
                                return_message = "The end day for this interval must be equal to the begin day for the next interval minus one."
                                EvalInterval = True
                                Exit Function
                            End If
                        End If
                        If CDbl(end_day_interval2_var_val) >= CDbl(begin_day_interval3_var_val) Then
                            return_message = "End Day Interval 2 cannot be greater than or equal to a later interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If end_day_interval3_var_val <> Nothing Then
                        If CDbl(end_day_interval2_var_val) >= CDbl(end_day_interval3_var_val) Then
                            return_message = "End Day Interval 2 cannot be greater than or equal to a later interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                End If

            ElseIf current_fieldname = rule_begin_day_interval3_var Then
                If begin_day_interval3_var_val <> Nothing Then
                    If begin_day_interval1_var_val <> Nothing Then
                        If CDbl(begin_day_interval3_var_val) <= CDbl(begin_day_interval1_var_val) Then
                            return_message = "Begin Day Interval 3 cannot be less than or equal to an earlier interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If end_day_interval1_var_val <> Nothing Then
                        If CDbl(begin_day_interval3_var_val) <= CDbl(end_day_interval1_var_val) Then
                            return_message = "Begin Day Interval 3 cannot be less than or equal to an earlier interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If begin_day_interval2_var_val <> Nothing Then
                        If CDbl(begin_day_interval3_var_val) <= CDbl(begin_day_interval2_var_val) Then
                            return_message = "Begin Day Interval 3 cannot be less than or equal to an earlier interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If end_day_interval2_var_val <> Nothing Then
                        If rule_end_day_interval3_text <> Nothing Then
                            ' Interval 3's side of that contiguity rule: Begin 3 must equal End 2
                            ' plus one.
                            If end_day_interval2_var_val + 1 = begin_day_interval3_var_val Then
                            Else
                                return_message = "The begin day for this interval must be equal to the end day for the previous interval plus one."
                                EvalInterval = True
                                Exit Function
                            End If
                        End If
                        If CDbl(begin_day_interval3_var_val) <= CDbl(end_day_interval2_var_val) Then
                            return_message = "Begin Day Interval 3 cannot be less than or equal to an earlier interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If

                    If end_day_interval3_var_val <> Nothing Then
                        If CDbl(begin_day_interval3_var_val) > CDbl(end_day_interval3_var_val) Then
                            return_message = "Begin Day Interval 3 cannot be greater than End Day Interval 3."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                End If

            ElseIf current_fieldname = rule_end_day_interval3_var Then
                If end_day_interval3_var_val <> Nothing Then
                    If begin_day_interval1_var_val <> Nothing Then
                        If CDbl(end_day_interval3_var_val) <= CDbl(begin_day_interval1_var_val) Then
                            return_message = "End Day Interval 3 cannot be less than or equal to an earlier interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If end_day_interval1_var_val <> Nothing Then
                        If CDbl(end_day_interval3_var_val) <= CDbl(end_day_interval1_var_val) Then
                            return_message = "End Day Interval 3 cannot be less than or equal to an earlier interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If begin_day_interval2_var_val <> Nothing Then
                        If CDbl(end_day_interval3_var_val) <= CDbl(begin_day_interval2_var_val) Then
                            return_message = "End Day Interval 3 cannot be less than or equal to an earlier interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If end_day_interval2_var_val <> Nothing Then
                        If CDbl(end_day_interval3_var_val) <= CDbl(end_day_interval2_var_val) Then
                            return_message = "End Day Interval 3 cannot be less than or equal to an earlier interval."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                    If begin_day_interval3_var_val <> Nothing Then
                        If CDbl(end_day_interval3_var_val) < CDbl(begin_day_interval3_var_val) Then
                            return_message = "End Day Interval 3 cannot be less than Begin Day Interval 3."
                            EvalInterval = True
                            Exit Function
                        End If
                    End If
                End If
            End If

            ' Reached when no check fails or when the edited field is not part of this rule.
            EvalInterval = False
            Exit Function
        Catch ex As Exception
            EvalInterval = False
            Share.MsgBox("Error:" & ex.Message)
            Exit Function

        End Try
    End Function

    ''' <summary>
    ''' Runs every DISABLE, ENABLE, ENABLEGROUP and CUSTOMRULE rule in Rulecollection against
    ''' Varcollection, for example to set a whole screen's enabled state. Each target whose state
    ''' changes gets disabled and action_triggered set. With clear_values, a newly disabled value is
    ''' cleared and saved as Nothing. Unlike FireItemDisableRules, it does not cascade to the
    ''' cleared fields' own rules.
    ''' </summary>
    Sub FireAllDisableRules(ByRef Varcollection As Collection, ByVal Rulecollection As RuleCollection, _
                                ByVal clear_values As Boolean)
        Dim lastequation As String = Nothing
        Dim lastequationresult As Boolean
        Dim ExpressionID As Integer
        Dim I2 As Integer
        Dim disabled As Boolean
        Dim I As Integer
        Dim rule_type As String
        Dim actionvariable As String
        Dim DISABLEDvariable As String = Nothing
        Dim networkloc As String = Nothing
        Dim bentype As String = Nothing
        Dim monthrx As String = Nothing
        Dim gapcov As String = Nothing

        ' MRX rule context is fetched once per pass, but only when the set name is exactly
        ' "MRXSS000". Other MRX sets still reach Process_Rx_Equation, with these four values left
        ' Nothing.
        If de_public.public_de_screensetname = "MRXSS000" Then
            networkloc = GetValidateValue("MRX_PARTD_NETWORK_LOC")
            bentype = GetValidateValue("MRX_BENEFIT_TYPE")
            monthrx = GetValidateValue("MRX_FORMULARY_TIERS_NUM")
            gapcov = GetValidateValue("MRX_ALT_GAP_COVG_TIER")
        End If

        ' Every Fire routine replaces this shared dictionary on entry, so earlier entries are
        ' dropped.
        ValidatedVariables = New Dictionary(Of String, String)

        ' An unexpected error jumps to Handler, which shows it and abandons every remaining key
        ' and rule.
        On Error GoTo Handler

        For Each j As String In Rulecollection.Keys

            Dim vett = Rulecollection(j)

            For I = 0 To vett.Count - 1
                rule_type = vett(I).rule_type

                If rule_type = "DISABLE" Or rule_type = "ENABLE" Then

                    disabled = False
                    ' On MRX screens, Process_Rx_Equation applies the rule itself and returns True
                    ' on every path that completes. The generic evaluation below therefore runs
                    ' only for other screen sets.
                    If InStr(de_public.public_de_screensetname, "MRX", CompareMethod.Binary) > 0 Then
                        disabled = Process_Rx_Equation(j, Varcollection, Rulecollection, I, rule_type, networkloc, bentype, monthrx, gapcov)
                        If disabled = True Then
                            Continue For
                        End If
                    End If

                    ' The equation result is the disabled state for DISABLE. ENABLE inverts it, so
                    ' a true ENABLE condition enables its fields.
                    disabled = EvaluateLogic(vett(I).expressions, Varcollection, ExpressionID, lastequation, lastequationresult)
                    If rule_type = "ENABLE" Then
                        If disabled = True Then
                            disabled = False
                        Else
                            disabled = True
                        End If
                    End If
                    For I2 = 0 To vett(I).expressions(ExpressionID).action_variables.Count - 1
                        actionvariable = vett(I).expressions(ExpressionID).action_variables(I2)
                        ' "zebraskunk" is a sentinel. It survives only when actionvariable is
                        ' missing from Varcollection, and that selects the else branch below.
                        DISABLEDvariable = "zebraskunk"

                        On Error Resume Next
                        DISABLEDvariable = If(Varcollection.Contains(actionvariable), Varcollection(actionvariable).fieldname, "zebraskunk")
                        On Error GoTo Handler
                        If DISABLEDvariable <> "zebraskunk" Then
                            ' Only a change of state is acted on, so repeating the pass does not
                            ' resave anything. A newly disabled field with clear_values and a
                            ' non-empty value is cleared in memory and saved as Nothing.
                            If Varcollection(actionvariable).disabled <> disabled Then
                                Varcollection(actionvariable).action_triggered = True
                                Varcollection(actionvariable).disabled = disabled
                                If disabled = True Then
                                    If clear_values = True Then
                                        If Varcollection(actionvariable).value <> "" Then
                                            If ValidatedVariables.ContainsKey(actionvariable) Then
                                                ValidatedVariables.Remove(DISABLEDvariable)
                                            End If
                                            Varcollection(actionvariable).value = Nothing
                                            SaveData.Save_Item_To_Database(Nothing, de_public.public_de_dataconn, actionvariable, Varcollection, de_public.public_de_overridetable, de_public.public_de_qid)
                                        End If
                                    End If
                                End If
                            End If

                        Else
                            ' A target missing from Varcollection is still written as Nothing to
                            ' the database when disabling with clear_values; the save is given
                            ' only the name.
                            If disabled = True Then
                                If clear_values = True Then
                                    If ValidatedVariables.ContainsKey(actionvariable) Then
                                        ValidatedVariables.Remove(actionvariable)
                                    End If
                                    SaveData.Save_Item_To_Database(Nothing, de_public.public_de_dataconn, actionvariable, Varcollection, de_public.public_de_overridetable, de_public.public_de_qid)
                                End If
                            End If
                        End If

                    Next
                ElseIf rule_type = "ENABLEGROUP" Then

                    ' ENABLEGROUP inverts the result and only toggles disabled and
                    ' action_triggered; this branch clears no values. It is skipped entirely when
                    ' the screen title contains "Pre-ICL".
                    disabled = False
                    disabled = EvaluateLogic(vett(I).expressions, Varcollection, ExpressionID, lastequation, lastequationresult)
                    If disabled = True Then
                        disabled = False
                    Else
                        disabled = True
                    End If
                    If InStr(de_public.public_screentitle, "Pre-ICL", CompareMethod.Binary) > 0 Then
                    Else
                        For I2 = 0 To vett(I).expressions(ExpressionID).action_variables.Count - 1
                            actionvariable = vett(I).expressions(ExpressionID).action_variables(I2)
                            DISABLEDvariable = "zebraskunk"
                            On Error Resume Next
                            ' On MRXSS000, the display name is taken when it differs from a
                            ' non-empty fieldname. Here the name is only used as the presence
                            ' test; the flags are still set through actionvariable.
                            If de_public.public_de_screensetname = "MRXSS000" Then
                                If (Varcollection(actionvariable).fieldname <> Varcollection(actionvariable).fieldname_DISPLAY) And (Varcollection(actionvariable).fieldname <> Nothing) Then


                                    DISABLEDvariable = Varcollection(actionvariable).fieldname_DISPLAY
                                Else
                                    DISABLEDvariable = Varcollection(actionvariable).fieldname
                                End If
                            Else
                                DISABLEDvariable = Varcollection(actionvariable).fieldname
                            End If
                            On Error GoTo Handler

                            If DISABLEDvariable <> "zebraskunk" Then
                                If Varcollection(actionvariable).disabled <> disabled Then
                                    Varcollection(actionvariable).action_triggered = True
                                    Varcollection(actionvariable).disabled = disabled
                                End If
                            End If

                        Next
                    End If


                ElseIf rule_type = "CUSTOMRULE" Then
                    ' CUSTOMRULE hands only the first action variable of expression 1 to
                    ' ManageVars.CustomEnableRules; the rule's own equation is not evaluated.
                    actionvariable = (vett(I).expressions(1).action_variables(0))
                    ManageVars.CustomEnableRules(Varcollection, Nothing, actionvariable)

                End If
            Next
            vett = Nothing
        Next

        Exit Sub
Handler:
        Share.MsgBox(Err.Description)

    End Sub

    ''' <summary>
    ''' Runs only the disable-family rules stored under item_name and cascades. A value cleared by a
    ''' rule re-fires this routine for the cleared variable, and FIRERULE chains to another key's
    ''' rules. cascade_rule_number is a ByRef depth budget: zero ends the call at once, otherwise it
    ''' is decremented in the caller's variable. Handler is empty, so an unexpected error silently
    ''' ends this call and leaves its remaining rules unfired.
    ''' </summary>
    Sub FireItemDisableRules(ByVal item_name As String, ByRef Varcollection As Collection, _
                                ByVal Rulecollection As RuleCollection, _
                                ByVal clear_values As Boolean, ByRef cascade_rule_number As Integer, ByRef do_firerule As Boolean)
        Dim lastequation As String = Nothing
        Dim lastequationresult As Boolean
        Dim ExpressionID As Integer
        Dim i2 As Integer
        Dim disabled As Boolean
        Dim I As Integer
        Dim rule_type As String
        Dim actionvariable As String
        Dim DISABLEDvariable As String = Nothing
        Dim networkloc As String = Nothing
        Dim bentype As String = Nothing
        Dim monthrx As String = Nothing
        Dim gapcov As String = Nothing

        Dim zcascade_rule_number As Integer

        ' Unlike FireAllDisableRules, the MRX context here is loaded for any set name containing
        ' "MRX".
        If InStr(de_public.public_de_screensetname, "MRX", CompareMethod.Binary) > 0 Then
            networkloc = GetValidateValue("MRX_PARTD_NETWORK_LOC")
            bentype = GetValidateValue("MRX_BENEFIT_TYPE")
            monthrx = GetValidateValue("MRX_FORMULARY_TIERS_NUM")
            gapcov = GetValidateValue("MRX_ALT_GAP_COVG_TIER")
        End If

        ValidatedVariables = New Dictionary(Of String, String)

        On Error GoTo Handler


        actionvariable = Nothing
        ' zcascade_rule_number keeps the depth as received, before the decrement below.
        zcascade_rule_number = cascade_rule_number
        If cascade_rule_number = 0 Then
            Exit Sub
        Else
            cascade_rule_number = cascade_rule_number - 1
        End If
        If Rulecollection.ContainsKey(item_name) Then

            Dim vett As List(Of clsRule) = Rulecollection(item_name)

            For I = 0 To vett.Count - 1
                rule_type = vett(I).rule_type

                If rule_type = "FIRERULE" Then
                    ' The parentheses pass a copy of the received depth, so the callee's decrement
                    ' cannot change this call's counters.
                    Call FireItemDisableRules(vett(I).fire_rule_id, Varcollection, Rulecollection, clear_values, (zcascade_rule_number), do_firerule)

                ElseIf rule_type = "DISABLE" Or rule_type = "ENABLE" Then

                    disabled = False
                    If InStr(de_public.public_de_screensetname, "MRX", CompareMethod.Binary) > 0 Then
                        disabled = Process_Rx_Equation(item_name, Varcollection, Rulecollection, I, rule_type, networkloc, bentype, monthrx, gapcov)
                        If disabled = True Then
                            Continue For
                        End If
                    End If

                    disabled = EvaluateLogic(vett(I).expressions, Varcollection, ExpressionID, lastequation, lastequationresult)
                    If rule_type = "ENABLE" Then
                        If disabled = True Then
                            disabled = False
                        Else
                            disabled = True
                        End If
                    End If
                    For i2 = 0 To vett(I).expressions(ExpressionID).action_variables.Count - 1
                        actionvariable = vett(I).expressions(ExpressionID).action_variables(i2)
                        DISABLEDvariable = "zebraskunk"

                        On Error Resume Next
                        ' With tiers active on MRXSS000, the display name is read unguarded as the
                        ' presence test. A lookup error leaves the sentinel in place.
                        If (de_public.tier = True) And (de_public.public_de_screensetname = "MRXSS000") Then
                            DISABLEDvariable = Varcollection(actionvariable).fieldname_display
                        Else
                            DISABLEDvariable = If(Varcollection.Contains(actionvariable), Varcollection(actionvariable).fieldname, "zebraskunk")
                        End If
                        On Error GoTo Handler
                        If DISABLEDvariable <> "zebraskunk" Then
                            If Varcollection(actionvariable).disabled <> disabled Then
                                Varcollection(actionvariable).action_triggered = True
                                Varcollection(actionvariable).disabled = disabled
                                If disabled = True Then
                                    If clear_values = True Then
                                        ' The value is cleared in memory and in the database, then
                                        ' the cleared variable's own rules are fired.
                                        ' cascade_rule_number + 1 is an expression, so it passes a
                                        ' copy equal to the depth this call received; e.g. 2
                                        ' received, 1 locally, 2 passed.
                                        If Varcollection(actionvariable).value <> Nothing Then
                                            If ValidatedVariables.ContainsKey(actionvariable) Then
                                                ValidatedVariables.Remove(DISABLEDvariable)
                                            End If
                                            Varcollection(actionvariable).value = Nothing
                                            SaveData.Save_Item_To_Database(Nothing, de_public.public_de_dataconn, actionvariable, Varcollection, de_public.public_de_overridetable, de_public.public_de_qid)

                                            Call FireItemDisableRules(actionvariable, Varcollection, Rulecollection, clear_values, cascade_rule_number + 1, do_firerule)
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' A missing target loses its validated entry whenever it is disabled,
                            ' but it is written to the database only with clear_values.
                            If disabled = True Then
                                If ValidatedVariables.ContainsKey(actionvariable) Then
                                    ValidatedVariables.Remove(actionvariable)
                                End If
                                If clear_values = True Then
                                    SaveData.Save_Item_To_Database(Nothing, de_public.public_de_dataconn, actionvariable, Varcollection, de_public.public_de_overridetable, de_public.public_de_qid)
                                End If

                            End If
                        End If
                    Next

                ElseIf rule_type = "ENABLEGROUP" Then

                    disabled = False
                    disabled = EvaluateLogic(vett(I).expressions, Varcollection, ExpressionID, lastequation, lastequationresult)
                    If disabled = True Then
                        disabled = False
                    Else
                        disabled = True
                    End If
                    If InStr(de_public.public_screentitle, "Pre-ICL", CompareMethod.Binary) > 0 Then
                    Else
                        For i2 = 0 To vett(I).expressions(ExpressionID).action_variables.Count - 1
                            actionvariable = vett(I).expressions(ExpressionID).action_variables(i2)
                            DISABLEDvariable = "zebraskunk"
                            On Error Resume Next
                            DISABLEDvariable = Varcollection(actionvariable).fieldname
                            On Error GoTo Handler
                            If DISABLEDvariable <> "zebraskunk" Then
                                If Varcollection(actionvariable).disabled <> disabled Then
                                    Varcollection(actionvariable).action_triggered = True
                                    Varcollection(actionvariable).disabled = disabled
                                End If
                            End If


                        Next
                    End If


                ElseIf rule_type = "CUSTOMRULE" Then
                    ' CUSTOMRULE runs here only for the item that basAllVars.eVar returns for
                    ' v.MRX_FORM_MODEL_TYPE.
                    If item_name = basAllVars.eVar(basAllVars.v.MRX_FORM_MODEL_TYPE) Then
                        actionvariable = (vett(I).expressions(1).action_variables(0))
                        ManageVars.CustomEnableRules(Varcollection, Nothing, actionvariable)
                    End If

                End If
            Next
            vett = Nothing
        End If


        Exit Sub

Handler:

    End Sub

    ''' <summary>
    ''' Runs every SAVE rule in Rulecollection. For each rule whose equation is true, it writes the
    ''' Save_Item result into each target variable and the database. Each changed target then has
    ''' its own disable and save rules fired once, at depth 1.
    ''' </summary>
    Sub FireAllSaveRules(ByRef Varcollection As Collection, ByVal Rulecollection As RuleCollection)
        Dim lastequation As String = Nothing
        Dim lastequationresult As Boolean
        Dim ExpressionID As Integer
        Dim I2 As Integer
        Dim save As Boolean
        Dim I As Integer
        Dim rule_type As String
        Dim actionvariable As String
        Dim DISABLEDvariable As String = Nothing


        On Error GoTo Handler

        ValidatedVariables = New Dictionary(Of String, String)

        For Each j As String In Rulecollection.Keys

            Dim vett As List(Of clsRule) = Rulecollection(j)

            For I = 0 To vett.Count - 1
                rule_type = vett(I).rule_type

                If rule_type = "SAVE" Then

                    save = False
                    save = EvaluateLogic(vett(I).expressions, Varcollection, ExpressionID, lastequation, lastequationresult)
                    If save = True Then
                        For I2 = 0 To vett(I).expressions(ExpressionID).action_variables.Count - 1
                            actionvariable = vett(I).expressions(ExpressionID).action_variables(I2)
                            DISABLEDvariable = "zebraskunk"
                            On Error Resume Next
                            DISABLEDvariable = Varcollection(actionvariable).fieldname
                            On Error GoTo Handler
                            If DISABLEDvariable <> "zebraskunk" Then
                                ' The current value is compared with the raw action text, not with
                                ' Save_Item's result. So computed actions such as "A-B" or
                                ' "VARIABLE=NAME" are recomputed and saved whenever the value
                                ' differs from that text.
                                If Varcollection(actionvariable).value <> vett(I).expressions(ExpressionID).action Then  ' dont save if it is the same

                                    Varcollection(actionvariable).action_triggered = True
                                    Varcollection(actionvariable).value = Save_Item(vett(I).expressions(ExpressionID).action, Varcollection, actionvariable)
                                    SaveData.Save_Item_To_Database(Varcollection(actionvariable).value, de_public.public_de_dataconn, actionvariable, Varcollection, de_public.public_de_overridetable, de_public.public_de_qid)

                                    ' The changed variable's disable rules run first, with
                                    ' clearing on and depth 1. Then its save rules run with depth
                                    ' 1 and FIRERULE chaining off.
                                    Call FireItemDisableRules(actionvariable, Varcollection, Rulecollection, True, 1, False)
                                    Call FireItemSaveRules(actionvariable, Varcollection, Rulecollection, 1, False, False)
                                End If
                            Else
                                ' A target missing from Varcollection is written only to the
                                ' database, with the value computed for its name.
                                SaveData.Save_Item_To_Database(Save_Item(vett(I).expressions(ExpressionID).action, Varcollection, actionvariable), de_public.public_de_dataconn, actionvariable, Varcollection, de_public.public_de_overridetable, de_public.public_de_qid)
                            End If

                        Next
                    End If
                End If
            Next
            vett = Nothing
        Next

        Exit Sub
Handler:
        ' Any error ends the whole pass here with a generic message; rules not yet reached are not
        ' fired.
        Share.MsgBox("oops ")


    End Sub

    ''' <summary>
    ''' Runs the save-family rules stored under item_name. SAVE writes action values and cascades to
    ''' the target's own rules. The AESAVE* types call a fixed routine when their equation is true,
    ''' and FIRERULE chains to another key. cascade_rule_number is a ByRef budget shared with the
    ''' caller. fired_by_dataentry and do_firerule are passed on to chained calls unchanged.
    ''' </summary>
    Sub FireItemSaveRules(ByVal item_name As String, ByRef Varcollection As Collection, ByVal Rulecollection As RuleCollection, _
                           ByRef cascade_rule_number As Integer, ByRef do_firerule As Boolean, ByRef fired_by_dataentry As Boolean)

        Dim lastequation As String = Nothing
        Dim lastequationresult As Boolean
        Dim ExpressionID As Integer
        Dim I2 As Integer
        Dim save As Boolean
        Dim I As Integer
        Dim rule_type As String
        Dim actionvariable As String
        Dim DISABLEDvariable As String = Nothing
        Dim zcascade_rule_number As Integer

        On Error GoTo Handler

        ValidatedVariables = New Dictionary(Of String, String)

        zcascade_rule_number = cascade_rule_number
        ' Depth 0 stops here, as does DATA_ENTRY_START when no rules are stored under it. Any
        ' other missing key fails at the lookup below and ends silently in the empty Handler.
        If cascade_rule_number = 0 Or (item_name = "DATA_ENTRY_START" AndAlso (Not Rulecollection.ContainsKey("DATA_ENTRY_START"))) Then
            Exit Sub
        Else
            cascade_rule_number = cascade_rule_number - 1
        End If


        Dim vett As List(Of clsRule) = Rulecollection(item_name)
        For I = 0 To vett.Count - 1
            rule_type = vett(I).rule_type

            ' FIRERULE is followed only when do_firerule is True; otherwise the rule is passed
            ' over.
            If rule_type = "FIRERULE" And do_firerule = True Then

                Call FireItemSaveRules(vett(I).fire_rule_id, Varcollection, Rulecollection, (zcascade_rule_number), do_firerule, fired_by_dataentry)

            ElseIf rule_type = "AESAVEDAILY" Then
                save = False
                save = EvaluateLogic(vett(I).expressions, Varcollection, ExpressionID, lastequation, lastequationresult)

                If save = True Then
                    ' AESAVEDAILY, AESAVEGROUP, AESAVELOCT and AESAVEMODEL ignore action and
                    ' action_variables. A true equation only triggers the named routine with the
                    ' current screen, qid or connection.
                    CalculateDailyCopay(de_public.public_screentitle, frmdataentry)
                End If

            ElseIf rule_type = "AESAVEGROUP" Then
                save = False
                save = EvaluateLogic(vett(I).expressions, Varcollection, ExpressionID, lastequation, lastequationresult)
                If save = True Then
                    PrePopFromPreICL(de_public.public_screentitle, de_public.public_de_qid, de_public.public_de_dataconn, item_name)
                End If
            ElseIf rule_type = "AESAVELOCT" Then
                save = False
                save = EvaluateLogic(vett(I).expressions, Varcollection, ExpressionID, lastequation, lastequationresult)
                If save = True Then
                    Call ClearNetworkLocations(de_public.public_de_qid)
                End If

            ElseIf rule_type = "AESAVEMODEL" Then
                save = False
                save = EvaluateLogic(vett(I).expressions, Varcollection, ExpressionID, lastequation, lastequationresult)
                If save = True Then
                    Call basPBPDataIntegrity.SetPBPFormModelValue(de_public.public_de_qid)
                End If

            ElseIf rule_type = "SAVE" Then
                save = False
                save = EvaluateLogic(vett(I).expressions, Varcollection, ExpressionID, lastequation, lastequationresult)
                If save = True Then
                    For I2 = 0 To vett(I).expressions(ExpressionID).action_variables.Count - 1
                        actionvariable = vett(I).expressions(ExpressionID).action_variables(I2)
                        DISABLEDvariable = "zebraskunk"
                        On Error Resume Next
                        DISABLEDvariable = Varcollection(actionvariable).fieldname
                        On Error GoTo Handler
                        If DISABLEDvariable <> "zebraskunk" Then
                            If Varcollection(actionvariable).value <> vett(I).expressions(ExpressionID).action Then  ' dont save if it is the same

                                Varcollection(actionvariable).action_triggered = True
                                Varcollection(actionvariable).value = Save_Item(vett(I).expressions(ExpressionID).action, Varcollection, actionvariable)
                                SaveData.Save_Item_To_Database(Varcollection(actionvariable).value, de_public.public_de_dataconn, actionvariable, Varcollection, de_public.public_de_overridetable, de_public.public_de_qid)
                                Call FireItemDisableRules(actionvariable, Varcollection, Rulecollection, True, 1, do_firerule)
                                ' The budget is passed ByRef without parentheses, so each cascade
                                ' shares and decrements this call's counter. Example: 3 received
                                ' leaves 2; the first cascade takes it to 1, the second to 0, and
                                ' a third cascade exits at once.
                                Call FireItemSaveRules(actionvariable, Varcollection, Rulecollection, cascade_rule_number, do_firerule, fired_by_dataentry)
                            End If
                        Else
                            ' A target missing from Varcollection is written only to the database,
                            ' and nothing cascades from it.
                            SaveData.Save_Item_To_Database(Save_Item(vett(I).expressions(ExpressionID).action, Varcollection, actionvariable), de_public.public_de_dataconn, actionvariable, Varcollection, de_public.public_de_overridetable, de_public.public_de_qid)
                        End If

                    Next
                End If
            End If
        Next
        vett = Nothing

        Exit Sub

Handler:


    End Sub


    ''' <summary>
    ''' Runs the validation rules stored under item_name. It returns True when entry should be
    ''' stopped: an error was shown, the user answered No to a warning, a group edit returned
    ''' "CANCEL", or a LIMITZERO value is zero. With display_message False, results are stored on
    ''' the variables instead. validation_warning_message gets the text, and ERROR types also set
    ''' warning_must_be_fixed. The result starts False, and an error exits through Handler keeping
    ''' whatever was already set.
    ''' </summary>
    Function FireItemValidateRules(ByRef cmbgoto As ComboBox, ByVal theindex As Integer, ByVal item_name As String, ByRef Varcollection As Collection, _
                                    ByVal Rulecollection As RuleCollection, _
                                    ByVal warning_type As String, ByRef clear_action_triggered As Boolean, ByRef do_firerule As Boolean, ByRef display_message As Boolean) As Boolean

        Dim lastequation As String
        Dim lastequationresult As Boolean
        Dim ExpressionID As Integer
        Dim I2 As Integer
        Dim validated As Boolean
        Dim I As Integer
        Dim rule_type As String
        Dim message As String
        Dim interval_message As String = ""


        On Error GoTo Handler

        lastequation = Nothing

        ' Clearing action_triggered on every variable first (the Collection is 1-based) lets later
        ' rule runs mark afresh which variables they touched. FIRERULE recursion passes False, so
        ' this is not repeated.
        If clear_action_triggered Then
            For I = 1 To Varcollection.Count
                Varcollection(I).action_triggered = False
            Next I
        End If

        ValidatedVariables = New Dictionary(Of String, String)

        ' A key with no stored rules fails here and exits through Handler with False.
        Dim vett = Rulecollection(item_name)
        For I = 0 To vett.Count - 1
            rule_type = vett(I).rule_type

            If rule_type = "FIRERULE" Then
                ' A chained rule's True is kept; a False result never resets an earlier True.
                If FireItemValidateRules(cmbgoto, theindex, vett(I).fire_rule_id, Varcollection, Rulecollection, warning_type, False, do_firerule, display_message) Then
                    FireItemValidateRules = True
                End If
            ElseIf rule_type = "EDITGROUP" Then
                ' Group, step-up and OPTOON records go to the Screens entry at theindex + 1. Only
                ' EDITGROUP can block, when it returns "CANCEL".
                With Screens(theindex + 1)
                    If Equation_Process_Group_Record(cmbgoto, .id, de_public.public_de_qid, UCase(item_name) & Nothing, Varcollection, de_public.public_de_screensetname) = "CANCEL" Then
                        FireItemValidateRules = True
                    End If

                End With
            ElseIf rule_type = "EDITSTEPUP" Then
                With Screens(theindex + 1)
                    Equation_Process_Stepup_Record(cmbgoto, .id, de_public.public_de_qid, UCase(item_name) & Nothing, Varcollection)
                End With
            ElseIf rule_type = "EDITOPTOON" Then
                With Screens(theindex + 1)
                    Equation_Process_OPTOON_Record(cmbgoto, .id, de_public.public_de_qid, UCase(item_name) & Nothing, Varcollection)
                End With
            ElseIf rule_type = "WARN" Or rule_type = "ERROR" Then
                validated = False
                validated = EvaluateLogic(vett(I).expressions, Varcollection, ExpressionID, lastequation, lastequationresult)
                If validated = True Then
                    For I2 = 0 To vett(I).expressions(ExpressionID).action_variables.Count - 1
                        ' Built under Resume Next, so a missing action variable does not send the
                        ' whole routine to Handler.
                        On Error Resume Next
                        message = "For Item '" & Varcollection(vett(I).expressions(ExpressionID).action_variables(I2)).title & "' " & vett(I).expressions(ExpressionID).action
                        On Error GoTo Handler
                        If message <> Nothing Then
                            ' A popup is shown only while have_displayed_warning_popup is False,
                            ' and showing one sets it. An ERROR blocks outright; a WARN blocks
                            ' only when the user answers No.
                            If display_message And (Not de_public.have_displayed_warning_popup) Then
                                If rule_type = "ERROR" Then
                                    de_public.have_displayed_warning_popup = True
                                    Share.MsgBox(message)
                                    FireItemValidateRules = True
                                Else
                                    If rule_type = "WARN" Then
                                        de_public.have_displayed_warning_popup = True
                                        If Share.MsgBoxYN(message & doubleHardReturn & " Continue?") = MsgBoxResult.No Then
                                            FireItemValidateRules = True
                                        End If

                                    End If
                                End If
                            Else
                                If rule_type = "ERROR" Then
                                    Varcollection(vett(I).expressions(ExpressionID).action_variables(I2)).warning_must_be_fixed = True
                                    Varcollection(vett(I).expressions(ExpressionID).action_variables(I2)).validation_warning_message = "Error: " & message & vbCrLf
                                Else
                                    Varcollection(vett(I).expressions(ExpressionID).action_variables(I2)).validation_warning_message = "Warning: " & message & vbCrLf
                                End If
                            End If
                        End If
                    Next
                End If

            ElseIf rule_type = "TWOLISTCHECKERROR" Or rule_type = "TWOLISTCHECKWARN" Then
                validated = False
                validated = EvalTwoList(vett(I).expressions, Varcollection, ExpressionID)
                If validated = True Then
                    For I2 = 0 To vett(I).expressions(ExpressionID).action_variables.Count - 1
                        On Error Resume Next
                        message = "For Item '" & Varcollection(vett(I).expressions(ExpressionID).action_variables(I2)).title & "' " & vett(I).expressions(ExpressionID).action
                        On Error GoTo Handler
                        ' The two-list and interval branches pop up whenever display_message is
                        ' True, without testing have_displayed_warning_popup, though they still
                        ' set it.
                        If display_message Then
                            If rule_type = "TWOLISTCHECKERROR" Then
                                de_public.have_displayed_warning_popup = True
                                Share.MsgBox(message)
                                FireItemValidateRules = True
                            Else
                                If rule_type = "TWOLISTCHECKWARN" Then
                                    de_public.have_displayed_warning_popup = True
                                    If Share.MsgBoxYN(message & " Continue?") = MsgBoxResult.No Then
                                        FireItemValidateRules = True
                                    End If
                                End If
                            End If
                        Else
                            If rule_type = "TWOLISTCHECKERROR" Then
                                Varcollection(vett(I).expressions(ExpressionID).action_variables(I2)).warning_must_be_fixed = True
                                Varcollection(vett(I).expressions(ExpressionID).action_variables(I2)).validation_warning_message = "Error: " & message & vbCrLf
                            Else
                                Varcollection(vett(I).expressions(ExpressionID).action_variables(I2)).validation_warning_message = "Warning: " & message & vbCrLf
                            End If
                        End If
                    Next
                End If

            ElseIf rule_type = "INTERVALRULEERROR" Or rule_type = "INTERVALRULEWARN" Then
                validated = False
                ' EvalInterval judges item_name itself, so its message is attached to item_name
                ' rather than to the action variables.
                validated = EvalInterval(item_name, vett(I).expressions, Varcollection, ExpressionID, interval_message)
                If validated = True Then
                    On Error Resume Next
                    message = "For Item '" & Varcollection(item_name).title & "' " & interval_message
                    On Error GoTo Handler
                    If display_message Then
                        If rule_type = "INTERVALRULEERROR" Then
                            de_public.have_displayed_warning_popup = True
                            Share.MsgBox(message)
                            FireItemValidateRules = True
                        Else
                            If rule_type = "INTERVALRULEWARN" Then
                                de_public.have_displayed_warning_popup = True
                                If Share.MsgBoxYN(message & " Continue?") = MsgBoxResult.No Then
                                    FireItemValidateRules = True
                                End If
                            End If
                        End If
                    Else
                        If rule_type = "INTERVALRULEERROR" Then
                            Varcollection(item_name).warning_must_be_fixed = True
                            Varcollection(item_name).validation_warning_message = "Error: " & message & vbCrLf
                        Else
                            Varcollection(item_name).validation_warning_message = "Warning: " & message & vbCrLf
                        End If
                    End If
                End If
            ElseIf rule_type = "LIMITZERO" Then
                ' LIMITZERO blocks whenever the trimmed value is exactly "0", and the popup is
                ' shown regardless of display_message. A value such as "0.0" passes.
                If Trim(Varcollection(item_name).value) = "0" Then
                    On Error Resume Next
                    message = "Item '" & Varcollection(item_name).title & "' " & vett(I).expressions(1).action
                    message = message + "must have a value greater than zero."
                    On Error GoTo Handler
                    If message <> Nothing Then
                        de_public.have_displayed_warning_popup = True
                        Share.MsgBox(message)
                        FireItemValidateRules = True
                    End If
                End If
            End If

        Next
        vett = Nothing
        Exit Function
Handler:
        Exit Function

    End Function

    Function FireLookup(ByVal action As String) As String
        Dim s As String

        s = Mid(action, 8, 9999)
        s = Mid(s, 1, Len(s) - 1)

        FireLookup = Nothing
        Exit Function

    End Function


    ''' <summary>
    ''' Turns a SAVE action into the value to store in item_name. The forms are tested in this
    ''' order: a leading "LOOKUP(" goes to FireLookup, any '-' means "A-B" between two variables,
    ''' "VARIABLE=NAME" copies NAME's value, and anything else is stored literally. Because '-' is
    ''' tested first, a literal or VARIABLE= action containing a hyphen is treated as a subtraction.
    ''' Errors exit through err_, returning Nothing or any value already set.
    ''' </summary>
    Function Save_Item(ByVal action As String, ByRef Varcollection As Collection, ByVal item_name As String) As String
        On Error GoTo err_

        Dim varname As String
        Dim varname2 As String
        Dim value1 As String
        Dim value2 As String

        Save_Item = Nothing

        If InStr(action, "LOOKUP(", CompareMethod.Binary) = 1 Then
            Save_Item = FireLookup(action)
        ElseIf InStr(action, "-", CompareMethod.Binary) > 0 Then

            ' The split is at the first '-', so "A-B-C" gives A and "B-C".
            varname = Mid(action, 1, InStr(action, "-", CompareMethod.Binary) - 1)
            varname2 = Mid(action, InStr(action, "-", CompareMethod.Binary) + 1, 999)
            value1 = Varcollection(varname).value
            value2 = Varcollection(varname2).value

            ' Edit type 7 on both sides gives a numeric difference; e.g. 10 and 3 give "7", and
            ' Trim removes the leading space Str puts on non-negative numbers. Type 10 on either
            ' side gives whole days from B to A, and type 11 on both sides gives hours. Any other
            ' pairing, or a non-numeric, non-date or empty value, leaves Nothing.
            If Varcollection(varname).edittype = 7 And Varcollection(varname2).edittype = 7 Then
                If IsNumeric(value1) And IsNumeric(value2) And value1 <> Nothing And value2 <> Nothing Then
                    Save_Item = Trim(Str(Val(value1) - Val(value2)))
                End If
            ElseIf Varcollection(varname).edittype = 10 Or Varcollection(varname2).edittype = 10 Then
                If IsDate(value1) And IsDate(value2) And value1 <> Nothing And value2 <> Nothing Then
                    Save_Item = Trim(Str(DateDiff("d", DateValue(value2), DateValue(value1))))
                End If
            ElseIf Varcollection(varname).edittype = 11 And Varcollection(varname2).edittype = 11 Then
                If IsDate(value1) And IsDate(value2) And value1 <> Nothing And value2 <> Nothing Then
                    Save_Item = Trim(Str(DateDiff("h", CDate(value2), CDate(value1))))
                End If
            End If
        Else
            If InStr(action, "VARIABLE=", CompareMethod.Binary) > 0 Then
                ' The name is read from the 10th character on, so "VARIABLE=" must start the
                ' action.
                Save_Item = Varcollection(Mid(action, 10, 999)).value
            Else
                Save_Item = action
            End If
        End If

        ' A result that does not fit the target field is dropped; e.g. a 4-character field rejects
        ' a computed "12345".
        If Len(Trim(Save_Item)) > Varcollection(item_name).length Then
            Save_Item = Nothing
        End If
        Exit Function

err_:

    End Function

    ''' <summary>
    ''' Returns the trimmed text of column infieldname for an equationid, cached in publicData under
    ''' MEMOVALUE by field and then id. The equations table is queried first, and equations_rx only
    ''' when equations has no row. With several rows, the last one read wins. The result is cached
    ''' even when nothing is found, so a missing id is not queried again. Single quotes in the id
    ''' are doubled, while infieldname is inserted as given.
    ''' </summary>
    Function GetDictionaryEquationMemoValue(ByVal infieldname As String, ByVal Inequationid As String) As String
        On Error GoTo ErrHandler
        Dim DictRS As DataSet
        Dim dictsql As String
        Dim anstr As String = Nothing

        GetDictionaryEquationMemoValue = Nothing
        If publicData.Contains(CacheLookup.MEMOVALUE, infieldname, Inequationid) Then
            Return publicData(CacheLookup.MEMOVALUE)(infieldname)(Inequationid)
        End If
        dictsql = "select " & infieldname & " from equations where equationid  = '" & Replace(Inequationid, "'", "''") & "' "

        DictRS = Transaction.OpenRecordset(dictsql, PBPDictConn, Nothing)

        Dim i As Integer

        If DictRS.Tables("BASE").Rows.Count > 0 Then

            For i = 0 To DictRS.Tables("BASE").Rows.Count - 1
                anstr = Trim(DictRS.Tables("BASE").Rows(i).Item(infieldname) & Nothing)
            Next
        Else

            dictsql = "select " & infieldname & " from equations_rx where equationid  = '" & Replace(Inequationid, "'", "''") & "' "

            DictRS = Transaction.OpenRecordset(dictsql, PBPDictConn, Nothing)

            If DictRS.Tables("BASE").Rows.Count > 0 Then

                For i = 0 To DictRS.Tables("BASE").Rows.Count - 1
                    anstr = Trim(DictRS.Tables("BASE").Rows(i).Item(infieldname) & Nothing)
                Next
            End If
        End If


        GetDictionaryEquationMemoValue = anstr

        DictRS.Dispose()
        publicData.Add(GetDictionaryEquationMemoValue, CacheLookup.MEMOVALUE, infieldname, Inequationid)
        Exit Function

' Errors set the result to Nothing and resume at the next statement instead of leaving the
' function.
ErrHandler:
        GetDictionaryEquationMemoValue = Nothing
        Resume Next

    End Function

    ''' <summary>
    ''' Reads one column of the master table for a field name, using two caches. Variables in
    ''' MasterVarcollection keep HELP, MEMOTITLE or FIELDVALUE on their own properties. Any other
    ''' name is cached in publicData under MEMOVALUE, keyed by column and then field. A cached empty
    ''' string counts as missing and is queried again. For MasterVarcollection names, other columns
    ''' are never cached. Errors are swallowed, and whatever retstr holds is returned.
    ''' </summary>
    Function GetDictionaryValue(ByVal infieldname As String, ByVal dict_field As String) As String
        Dim retstr As String = Nothing
        Try
            If MasterVarcollection.ContainsKey(infieldname) Then
                Select Case UCase(dict_field)
                    Case "HELP"
                        If Not String.IsNullOrEmpty(MasterVarcollection(infieldname).help) Then
                            Return MasterVarcollection(infieldname).help
                        End If
                    Case "MEMOTITLE"
                        If Not String.IsNullOrEmpty(MasterVarcollection(infieldname).memotitle) Then
                            Return MasterVarcollection(infieldname).memotitle
                        End If
                    Case "FIELDVALUE"
                        If Not String.IsNullOrEmpty(MasterVarcollection(infieldname).fieldvalue) Then
                            Return MasterVarcollection(infieldname).fieldvalue
                        End If
                End Select
            Else
                If publicData.Contains(CacheLookup.MEMOVALUE, dict_field, infieldname) Then
                    Return publicData(CacheLookup.MEMOVALUE)(dict_field)(infieldname)
                End If
            End If

            ' Reached when no non-empty cached value was found. The field name has its quotes
            ' doubled, while dict_field is inserted as the column name.
            Dim SQL As String = "select " & dict_field & " from master where fieldname  = '" & Replace(infieldname, "'", "''") & "' "

            retstr = Transaction.GetScalar(SQL, PBPDictConn)

            If MasterVarcollection.ContainsKey(infieldname) Then
                Select Case UCase(dict_field)
                    Case "HELP"
                        MasterVarcollection(infieldname).help = retstr
                    Case "MEMOTITLE"
                        MasterVarcollection(infieldname).memotitle = retstr
                    Case "FIELDVALUE"
                        MasterVarcollection(infieldname).fieldvalue = retstr
                End Select
            Else
                publicData.Add(retstr, CacheLookup.MEMOVALUE, dict_field, infieldname)
            End If
        Catch
        End Try

        Return retstr
    End Function


    ''' <summary>
    ''' Applies DISABLE or ENABLE rule i of key on MRX screens, once for each tier pass. On a pass
    ''' that passes network_Ok, bentype_Ok and tier_Ok, expression 1 is evaluated, with any '@'
    ''' placeholders first filled by Equation_Fixer. Every action variable then goes to
    ''' Disable_Response with the result, inverted for ENABLE. The function returns True on every
    ''' path that completes, and callers use that to skip their own evaluation.
    ''' </summary>
    Function Process_Rx_Equation( _
        ByVal key As Object, _
        ByRef varcollection As Collection, _
        ByRef rulecollection As RuleCollection, _
        ByVal i As Integer, _
        ByVal ruletype As String, _
        ByVal networkloc As String, _
        ByVal bentype As String, _
        ByVal tiernum As String, _
        ByVal gapcov As String) As Boolean

        Dim actionvariable As String = Nothing
        Dim I2 As Integer
        Dim action_count As Integer
        Dim response As Boolean = True
        Dim rule_matched As Boolean = True
        Dim tieractive As Boolean = False
        Dim tier_temp As Integer

        Dim myrulet As clsRule
        Dim arule = rulecollection(key)
        myrulet = arule(i)

        ' Only expression 1 is used; having more than one expression only raises a message.
        If myrulet.expressions.Count > 1 Then
            Share.MsgBox("Error Code: 52x00542w. Please report.")
        End If

        myrulet.Pre_ICL_Tiers = tiernum
        myrulet.Gap_Tiers = gapcov

        ' ti counts passes from 1. The loop ends after pass 7, after any pass where tieractive is
        ' True, or as soon as the last action variable is a plain name.
        Dim ti As Integer = 1

        Do
            response = True
            ' A rule whose network location, benefit type or tier does not match is treated as not
            ' matched. A DISABLE rule then enables its fields, and an ENABLE rule disables them.
            ' response is set back to True for each tier, so every tier is checked on its own.
            If (myrulet.network_Ok(networkloc) = False) Or (myrulet.bentype_Ok(bentype) = False) Or (myrulet.tier_Ok(tieractive, tier_temp, key, tiernum, ti) = False) Then
                rule_matched = False
                response = False
            End If

            If response = False Then
            ElseIf InStr(myrulet.expressions(1).medquest_logical_expression, "@", CompareMethod.Binary) > 0 Then
                Dim e As String = myrulet.expressions(1).medquest_logical_expression
                Dim sl As String = e
                ' The placeholder gets tier_temp when tieractive is True, and the pass number ti
                ' otherwise.
                If tieractive Then
                    sl = myrulet.Equation_Fixer(sl, CStr(tier_temp))
                Else
                    sl = myrulet.Equation_Fixer(sl, CStr(ti))
                End If

                Dim el As String = ""
                Dim elID As Short = 0
                ' Unlike EvaluateLogic, this passes the screen title to the parser and discards
                ' the last-equation outputs.
                rule_matched = Equation_Screaming_Parse(sl, el, elID, varcollection, de_public.public_de_overridetable, de_public.public_de_qid, de_public.public_screentitle)
            Else
                Dim el As String = ""
                Dim elID As Short = 0
                rule_matched = Equation_Screaming_Parse(myrulet.expressions(1).medquest_logical_expression, el, elID, varcollection, de_public.public_de_overridetable, de_public.public_de_qid, de_public.public_screentitle)
            End If

            If ruletype = "ENABLE" Then
                If rule_matched = True Then
                    rule_matched = False
                Else
                    rule_matched = True
                End If
            End If

            action_count = myrulet.expressions(1).action_variables.Count
            For I2 = 0 To action_count - 1

                Dim action As Object = myrulet.expressions(1)

                Dim sk As String = action.action_variables(I2)
                ' Names containing '@' are rewritten per pass by Variable_Fixer and use ti as the
                ' cascade counter. Plain names use I2, so in Disable_Response the first one
                ' cascades with depth 1. A plain last name ends the whole loop after this pass, so
                ' a rule without templated targets runs once.
                If InStr(sk, "@", CompareMethod.Binary) > 0 Then
                    actionvariable = myrulet.Variable_Fixer(sk, ti, tier_temp)
                    Call Disable_Response(varcollection, rulecollection, actionvariable, rule_matched, ti)
                Else
                    actionvariable = sk
                    Call Disable_Response(varcollection, rulecollection, actionvariable, rule_matched, I2)
                    If action_count - 1 = I2 Then
                        Exit Do
                    End If
                End If
            Next
            ti = ti + 1

            If ti > 7 Or tieractive Then
                Exit Do
            End If
        Loop

        Return True

    End Function

    ''' <summary>
    ''' Sets actionvariable's disabled flag to rule_response. When a field holding a value is newly
    ''' disabled, it clears the value, writes Nothing to the database and fires that field's own
    ''' disable rules with depth counter + 1 and FIRERULE chaining on. A name missing from
    ''' varcollection is still written as Nothing when disabling. Resume Next covers the whole
    ''' routine, so a failing statement is skipped without stopping the rest.
    ''' </summary>
    Sub Disable_Response(ByRef varcollection As Collection, _
        ByRef rulecollection As RuleCollection, _
        ByVal actionvariable As String, _
        ByVal rule_response As Boolean, _
        ByVal counter As Integer)

        ' "zebraskunk" stays only when actionvariable is not in varcollection, and that selects
        ' the database-only branch below.
        Dim displayvariable As String = "zebraskunk"
        On Error Resume Next
        If (de_public.tier = True) And (de_public.public_de_screensetname = "MRXSS000") Then
            displayvariable = If(varcollection.Contains(actionvariable), varcollection(actionvariable).fieldname_display, "zebraskunk")
        Else
            displayvariable = If(varcollection.Contains(actionvariable), varcollection(actionvariable).fieldname, "zebraskunk")
        End If
        If displayvariable <> "zebraskunk" Then
            If varcollection(actionvariable).disabled <> rule_response Then
                varcollection(actionvariable).action_triggered = True
                varcollection(actionvariable).disabled = rule_response
                If rule_response = True Then
                    If varcollection(actionvariable).value <> Nothing Then
                        If ValidatedVariables.ContainsKey(displayvariable) Or ValidatedVariables.ContainsKey(actionvariable) Then
                            ValidatedVariables.Remove(displayvariable)
                        End If
                        varcollection(actionvariable).value = Nothing
                        SaveData.Save_Item_To_Database(Nothing, de_public.public_de_dataconn, actionvariable, varcollection, de_public.public_de_overridetable, de_public.public_de_qid)
                        Call FireItemDisableRules(actionvariable, varcollection, rulecollection, True, counter + 1, rule_response)
                    End If
                End If
            End If
        Else
            If rule_response = True Then
                If ValidatedVariables.ContainsKey(actionvariable) Then
                    ValidatedVariables.Remove(actionvariable)
                End If
                SaveData.Save_Item_To_Database(Nothing, de_public.public_de_dataconn, actionvariable, varcollection, de_public.public_de_overridetable, de_public.public_de_qid)
            End If
        End If
        ' Disabling MRX_REDUCT_COST_YN deletes the current qid's rows from the three VBID tables
        ' on the VBID connection. This happens on every such call, whether or not the flag
        ' changed.
        If rule_response = True And actionvariable = "MRX_REDUCT_COST_YN" Then

            Dim Tables() As String = {"PBPMRX_VBID", "PBPMRX_T_VBID", "PBPMRX_P_VBID"}

            For ti As Integer = 0 To Tables.Length - 1
                Call Transaction.TransactionExecute(de_public.public_de_vbidconn, "DELETE FROM " & Tables(ti) & " WHERE qid = '" & Replace(de_public.public_de_qid, "'", "''") & "'")
            Next
        End If

    End Sub

End Module
