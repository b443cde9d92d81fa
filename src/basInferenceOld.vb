' Evaluates rule equations against stored plan data. Equation_Screaming_Parse splits an equation
' into tests (before the ':') and a pipe-delimited boolean expression (after it). It turns each
' test into a raw value or a -1/0 flag, substitutes those into the expression and hands the
' resulting text to mathparser. Each test's field value comes from Equation_GetVar_Value, which
' tries a preloaded validation dataset, the caller's VarCollection, the screen's recordsets, a
' sibling override table through Equation_GetVAR_VALUE_VBID, and finally direct queries. Two
' caches carry state between calls: the caller-held last equation text and result, and
' PublicDeclares.ValidatedVariables, which keeps each looked-up value by field name; -1 stands for
' true and 0 for false throughout.
Option Explicit On

Module basInferenceOld




    ''' <summary>
    ''' Returns True only when the expression built from eqstrin evaluates to -1. Input looks like
    ''' E01(FIELD,=,{1,3,4});E02(FIELD2,=,{010});:|T01|=|-1|AND|T02|=|-1|. Each ';'-terminated test
    ''' before the ':' becomes T01, T02 and so on, in order, and the part after the ':' is read in
    ''' groups of operand|operator|operand|connector. lastequation and lastequationresult are a
    ''' one-entry cache held by the caller and are updated here.
    ''' </summary>
    Public Function Equation_Screaming_Parse(ByRef eqstrin As String, ByRef lastequation As String, ByRef lastequationresult As Short, ByRef VarCollection As Collection, ByRef overridetable As String, ByVal qid As String, ByVal ScreenTitle As String) As Boolean

        Dim cnt As Integer
        ' erroranswers holds each test's result and erroransanswercode its type code; both are
        ' filled in the first loop and read through T references in the second.
        Dim erroranswers() As Object, erroransanswercode() As Object
        Dim atpos As Integer, tblpos As Integer, ptn As Integer, nextpos As Integer, lastpos As Integer, endparenpos As Integer
        Dim equation As String, equationinfo As String, compareinfo As String, tblinfo As String, chartoeval As String
        Dim p2 As Integer, p3 As Integer, BarPos As Integer, i As Integer, x As Integer, tier_id_index As Integer, p4 As Integer, atpos2 As Integer, ipos As Integer, lastteirpos As Integer, tblpos2 As Integer, p1 As Integer, tblpo3 As Integer
        Dim ptra As String, compareop As String, ptrb As String, searchtier As String, searchid As String, formtier1 As String, formtier2 As String, formtier3 As String, savetierbool As String, leftstr As String, jjj As String, formresult As String, allsort() As String, startparen As String, endparen As String
        Dim tblname As String
        Dim tblType As Integer
        Dim SavFieldName As String
        Dim SavTierIDwhere As String
        Dim rsitem As DataRow
        Dim counter As Integer
        Dim found As Boolean = False
        Dim ptr As Integer
        Dim zitemvalue As Double
        Dim gotvalue As Boolean

        ' A runtime error anywhere (bad index, failed parse, unknown T number) ends in
        ' errorhandler, and the function returns False.
        On Error GoTo errorhandler
        erroransanswercode = Nothing
        erroranswers = Nothing
        chartoeval = Nothing
        ' found is set for a fixed list of equation texts, the first matched by containment and
        ' the rest exactly, so that the built expression is shown in a message box after
        ' evaluation.
        If InStr(eqstrin, "xxxxE02(MRX_TIER_LOCAT_IN_6,=,{010});E01(MRX_TIER_CSTSHR_STRUCT_TYPE_6,=,{1,3,4});E01(MRX_AE_CSTSHR_APPLY,=,{2});E01(MRX_ALT_PRE_ICL_COST_SHARE,=,{3});E01(MRX_POST_EXCLUD_ONLY_YN,=,{2});E07(MRX_FORMULARY_TIERS_NUM,);:|T01|=|-1|AND|T02|=|-1|AND|(T03|=|-1|OR|T04|=|-1|OR|(T05|=|-1|AND|T06|=|6))|") > 0 Or eqstrin = "X E02(MRX_PARTD_NETWORK_LOC,=,{100000});E02(MRX_TIER_LOCAT_LTC,=,{1});E01(MRX_TIER_CSTSHR_STRUCT_TYPE,=,{1,3,4});:|T01|=|-1|AND|T02|=|-1|AND|T03|=|-1|" Or eqstrin = "X E07(MRX_FORMULARY_TIERS_NUM,);E01(MRX_ALT_PRE_ICL_COST_SHARE,=,{3});E01(MRX_AE_CSTSHR_APPLY,=,{2});:|(T01|>=|3|AND|T03|=|-1)|OR|(T01|>=|3|AND|T02|=|-1)|" Or eqstrin = "X E07(MRX_FORMULARY_TIERS_NUM,);E01(MRX_ALT_PRE_ICL_COST_SHARE,=,{3});E02(MRX_ALT_GAP_COVG_TIER,=,{000100});E01(MRX_ALT_GAP_COVG_YN,=,{1});:|T01|>=|3|AND|T02|=|-1|AND|T03|=|-1|AND|T04|=|-1|" Or eqstrin = "X E07(MRX_FORMULARY_TIERS_NUM,);E01(MRX_ALT_PRE_ICL_COST_SHARE,=,{3});E01(MRX_AE_CSTSHR_APPLY,=,{2});:|(T01|=|6|AND|T03|=|-1)|OR|(T01|=|6|AND|T02|=|-1)|" Or eqstrin = "X E01(MRX_AE_OOPTCS_APPLY,=,{2});E01(MRX_ALT_CSTSHR_POST_OOPT,=,{3});E01(MRX_POST_EXCLUD_ONLY_YN,=,{2});E07(MRX_FORMULARY_TIERS_NUM,);:|(T01|=|-1|AND|T04|>=|5)|OR|(T02|=|-1|AND|T04|>=|5)|OR|(T03|=|0|AND|T04|>=|5)|" Or eqstrin = "X E01(MRX_BENEFIT_TYPE,=,{4});E01(MRX_ALT_PRE_ICL_COST_SHARE,=,{1,2});E01(MRX_ALT_COV_LMT_YN,=,{1,2});E01(MRX_ALT_GAP_COVG_YN,=,{1});E02(MRX_ALT_GAP_COVG_TIER,=,{010000});:|T01|=|-1|AND|T02|=|-1|AND|T03|=|-1|AND|T04|=|-1|AND|T05|=|-1|" Or eqstrin = "X E01(MRX_BENEFIT_TYPE,=,{2});E01(MRX_AE_CSTSHR_APPLY,=,{2});E01(MRX_BENEFIT_TYPE,=,{3,4});E01(MRX_ALT_PRE_ICL_COST_SHARE,=,{3});:|(T01|=|-1|AND|T02|=|-1)|OR|(T03|=|-1|AND|T04|=|-1)|" Or eqstrin = "X E02(MRX_TIER_LOCAT_RS,=,{010});:|T01|=|-1|" Or eqstrin = "X E07(MRX_TIER_ID,);E02(MRX_TIER_LOCAT_RS,=,{010});E01(MRX_TIER_CSTSHR_STRUCT_TYPE,=,{2,3,4});E01(MRX_ALT_PRE_ICL_COST_SHARE,=,{3});E01(MRX_AE_CSTSHR_APPLY,=,{2});E07(MRX_TIER_TYPE_ID,);E01(MRX_ALT_PRE_ICL_COST_SHARE_MMP,=,{2});:|T07|=|-1|OR|(T01|=|1|AND|T02|=|-1|AND|T03|=|-1|AND|(T04|=|-1|OR|T05|=|-1|OR|T06|=|3))|" Or eqstrin = "X E03(PBP_B19A_RED_COPAY_NMC_CATS,=,{14c13});:|T01|=|-1|" Or eqstrin = "X E03(PBP_B19A_RED_COPAY_NMC_CATS,=,{16a1});:|T01|=|-1|" Then
            found = True
        End If
        ' Cache hit: the same text as the previous call returns the stored result without reading
        ' any variable again. The key is the text alone, so a change in the underlying data is not
        ' seen until a different equation is evaluated in between.
        If lastequation = eqstrin Then Return (lastequationresult <> 0)
        ' The text is recorded before evaluation and the result is reset to 0, so an error or a
        ' false result both leave 0 cached for this text.
        lastequation = eqstrin
        lastequationresult = 0
        Equation_Screaming_Parse = False

        ' tblpos marks the ':' that separates the test list from the expression; the second loop
        ' starts just past it.
        tblpos = InStr(eqstrin, ":")
        ' endparenpos starts at 0, so this finds the first ';'. Each test runs from just after the
        ' previous ';' (lastteirpos) to the next one, and the loop stops when no ';' remains.
        endparenpos = InStr(endparenpos + 1, eqstrin, ";")
        While endparenpos > 0
            searchtier = Mid(eqstrin, lastteirpos + 1, endparenpos - 1 - lastteirpos)
            ' The field name runs from character 5 to the first comma, past the three-letter code
            ' and '('; e.g. E01(MRX_AE_CSTSHR_APPLY,=,{2}) reads MRX_AE_CSTSHR_APPLY.
            searchid = Equation_GetVar_Value(VarCollection, Mid(searchtier, 5, InStr(searchtier, ",") - 5), overridetable, qid, ScreenTitle) 'de column name
            ' Both are cleared for each test so the previous test's text does not carry over.
            formtier2 = Nothing
            formtier1 = Nothing
            Select Case Mid(searchtier, 1, 3)
                ' E01 is set membership. The result starts as the no-match answer (0 when the test
                ' contains '=', -1 otherwise) and flips when the value is one element of the
                ' braced list. An empty value becomes 999a99 so that it matches no element.
                Case "E01"
                    If searchid = Nothing Then searchid = "999a99"
                    If InStr(searchtier, "=") > 0 Then
                        formtier1 = "0"
                    Else
                        formtier1 = "-1"
                    End If
                    ' formtier2 keeps everything from the first comma, e.g. ',=,{1,3,4})'. The
                    ' four patterns below find the value as a middle, only, first or last element,
                    ' so value 3 matches ',3,' and value 1 matches '{1,'.
                    formtier2 = Mid(searchtier, InStr(searchtier, ","), Len(searchtier))

                    If InStr(formtier2, "," & searchid & ",") > 0 Or InStr(formtier2, "{" & searchid & "}") > 0 Or
                        InStr(formtier2, "{" & searchid & ",") > 0 Or InStr(formtier2, "," & searchid & "}") > 0 Then
                        If InStr(searchtier, "=") > 0 Then
                            formtier1 = "-1"
                        Else
                            formtier1 = "0"
                        End If
                    End If
                    'TIER_ID is a number
                    tblType = 1
                ' E02 is bit-mask overlap: the test matches when any position holds '1' in both
                ' the braced mask and the value.
                Case "E02"
                    If InStr(searchtier, "=") > 0 Then
                        formtier1 = "0"
                    Else
                        formtier1 = "-1"
                    End If

                    ' formtier2 was cleared at the top of the loop, so Len(formtier2) is 0 here
                    ' and an empty value becomes an empty string, which the NULL check below
                    ' compares against.
                    If searchid = Nothing Then searchid = New String("9", Len(formtier2))
                    ' A test naming NULL matches when the value is missing: -1 with '=', otherwise
                    ' 0.
                    If InStr(searchtier, "NULL") > 0 Then
                        If searchid = New String("9", Len(formtier2)) Then
                            If InStr(searchtier, "=") > 0 Then
                                formtier1 = "-1"
                            Else
                                formtier1 = "0"
                            End If
                        End If
                    Else
                        formtier2 = Mid(searchtier, InStr(searchtier, "{") + 1, InStr(searchtier, "}") - InStr(searchtier, "{") - 1)

                        ' Positions are compared pairwise. For example, mask 000100 and value
                        ' 100100 share a '1' at position 4, so E02(...,=,{000100}) yields -1. A
                        ' value shorter than the mask has no '1' at the extra positions.
                        For x = 1 To Len(formtier2)
                            If Mid(formtier2, x, 1) = "1" And Mid(searchid, x, 1) = "1" Then
                                If InStr(searchtier, "=") <> 0 Then
                                    formtier1 = "-1"
                                Else
                                    formtier1 = "0"
                                End If
                                Exit For
                            End If
                        Next
                    End If
                    tblType = 2
                ' E03 is list overlap: the items in the braced list are compared with the
                ' comma-separated items of the value.
                Case "E03"
                    If InStr(searchtier, "=") > 0 Then
                        formtier1 = "0"
                    Else
                        formtier1 = "-1"
                    End If

                    If searchid = Nothing Then searchid = New String("9", Len(formtier2))
                    If InStr(searchtier, "NULL") > 0 Then
                        If searchid = New String("9", Len(formtier2)) Then
                            If InStr(searchtier, "=") > 0 Then
                                formtier1 = "-1"
                            Else
                                formtier1 = "0"
                            End If
                        End If
                    Else
                        formtier2 = Mid(searchtier, InStr(searchtier, "{") + 1, InStr(searchtier, "}") - InStr(searchtier, "{") - 1)
                        allsort = Split(formtier2, ",")
                        ' The value's items are rewritten with ';' delimiters and each mask item
                        ' is searched as ';item;', so a partial item such as 13 cannot match
                        ' 14c13. For example, value 14c13,16a1 becomes ';14c13;16a1', and mask
                        ' item 14c13 is found.
                        jjj = ";" & searchid.Replace(",", ";")

                        For x = 0 To UBound(allsort)
                            If InStr(jjj, ";" & allsort(x) & ";") > 0 Then
                                If InStr(searchtier, "=") <> 0 Then
                                    formtier1 = "-1"
                                Else
                                    formtier1 = "0"
                                End If
                                Exit For
                            End If
                        Next
                    End If
                    tblType = 3

                ' E07 and E18 pass the raw field value through so the expression can compare it
                ' numerically, e.g. T01|>=|3.
                Case "E07"
                    formtier1 = searchid
                    tblType = 7

                ' E09, E10 and E11 also keep the raw value; their type codes are recorded for the
                ' tblType check made when operands are substituted.
                Case "E09"
                    If searchid = Nothing Then
                        formtier1 = searchid
                    Else
                        formtier1 = searchid
                    End If
                    tblType = 9

                Case "E10"
                    If searchid = Nothing Then
                        formtier1 = searchid
                    Else
                        formtier1 = searchid
                    End If
                    tblType = 10

                Case "E11"
                    If searchid = Nothing Then
                        formtier1 = searchid
                    Else
                        formtier1 = searchid
                    End If
                    tblType = 11

                Case "E18"
                    formtier1 = searchid
                    tblType = 18

                ' E19 counts the '1' characters in a string of 0s and 1s and compares that count
                ' with the braced integer; a value with any other character is false.
                Case "E19"
                    Dim StringBoolean As Boolean
                    Dim IntSearchTier As Integer
                    Dim substringsearch
                    Dim leftstrlength

                    StringBoolean = True
                    ' Int32.Parse raises on non-numeric brace content, which sends control to
                    ' errorhandler.
                    IntSearchTier = Int32.Parse((Mid(searchtier, InStr(searchtier, "{") + 1, InStr(searchtier, "}") - InStr(searchtier, "{") - 1)))  ' E19(MRX_TIER_LOCATION_ID,<,{3})

                    ' Appending "" turns Nothing into an empty string so that Replace can run; an
                    ' empty value then counts as zero ones.
                    substringsearch = (searchid & "").Replace("0", "")
                    leftstrlength = Len(substringsearch)
                    If Len(substringsearch.Replace("1", "")) > 0 Then
                        StringBoolean = False
                    Else
                        ' Two-character operators are tested first because '>=' also contains '>'
                        ' and '='. For example, value 010110 with E19(X,>=,{3}) leaves '111',
                        ' whose length is 3, and 3 >= 3 gives -1.
                        If searchtier.Contains(">=") Then
                            StringBoolean = leftstrlength >= IntSearchTier
                        ElseIf searchtier.Contains("<=") Then
                            StringBoolean = leftstrlength <= IntSearchTier
                        ElseIf searchtier.Contains("<>") Then
                            StringBoolean = leftstrlength <> IntSearchTier
                        ElseIf searchtier.Contains(">") Then
                            StringBoolean = leftstrlength > IntSearchTier
                        ElseIf searchtier.Contains("<") Then
                            StringBoolean = leftstrlength < IntSearchTier
                        ElseIf searchtier.Contains("=") Then
                            StringBoolean = leftstrlength = IntSearchTier
                        End If
                    End If

                    If StringBoolean = True Then
                        formtier1 = "-1"
                    Else
                        formtier1 = "0"
                    End If
                    tblType = 19


                ' Any other code keeps the raw value and takes its type from the two digits after
                ' the first character, e.g. E05 gives 5.
                Case Else
                    formtier1 = searchid
                    tblType = Val(Mid(searchtier, 2, 2))

            End Select

            ' Results and type codes share one zero-based index, so token T01 reads index 0, T02
            ' index 1, and so on.
            ReDim Preserve erroranswers(cnt)
            ReDim Preserve erroransanswercode(cnt)
            erroranswers(cnt) = formtier1
            erroransanswercode(cnt) = tblType
            cnt = cnt + 1
            lastteirpos = endparenpos
            endparenpos = InStr(endparenpos + 1, eqstrin, ";")
        End While

        ' Parsing starts at the '|' that follows the ':'. Each pass reads the left operand, the
        ' operator and the right operand, then an optional connector.
        lastteirpos = tblpos + 1
        nextpos = InStr(lastteirpos + 1, eqstrin, "|")

        ' For example, |T01|=|-1|AND|T02|=|-1| yields T01, =, -1, AND and then T02, =, -1. After
        ' the final operand no '|' remains, so leftstr is Nothing and the loop ends.
        While nextpos > 0
            formresult = Mid(eqstrin, lastteirpos + 1, nextpos - 1 - lastteirpos)
            lastteirpos = nextpos

            nextpos = InStr(nextpos + 1, eqstrin, "|")
            compareop = Mid(eqstrin, lastteirpos + 1, nextpos - 1 - lastteirpos)
            lastteirpos = nextpos

            nextpos = InStr(nextpos + 1, eqstrin, "|")
            ptrb = Mid(eqstrin, lastteirpos + 1, nextpos - 1 - lastteirpos)
            lastteirpos = nextpos

            nextpos = InStr(nextpos + 1, eqstrin, "|")
            ' The AND and OR connectors become the '&' and '|' symbols that mathparser reads.
            If nextpos > 0 Then
                leftstr = UCase(Mid(eqstrin, lastteirpos + 1, nextpos - 1 - lastteirpos))
                If InStr(leftstr, "OR") > 0 Then
                    equation = (Replace(leftstr, "OR", "|"))
                Else
                    equation = (Replace(leftstr, "AND", "&"))
                End If
                leftstr = Trim(equation)
                lastteirpos = nextpos
                nextpos = InStr(nextpos + 1, eqstrin, "|")
            Else
                leftstr = Nothing
            End If
            ptra = Nothing
            tblType = 0
            startparen = Nothing
            ' Leading '(' characters move to startparen so the operand itself can be looked up;
            ' e.g. '((T05' gives startparen '((' and operand T05.
            If InStr(formresult, "(") > 0 Then
                For counter = 1 To Len(formresult)
                    If Mid(formresult, counter, 1) = "(" Then
                        startparen = startparen & "("
                    Else
                        formresult = Mid(formresult, counter, Len(formresult))
                        Exit For
                    End If
                Next
            End If
            'here w/ formresult
            tblpos2 = InStr(formresult, "T")
            ' A T reference is replaced by its test's result. The two digits after T pick the
            ' index (T03 reads entry 2), and any text after those digits is appended. When the
            ' test result is empty, the operand becomes only the text before the T, which is empty
            ' when the T comes first.
            If tblpos2 > 0 Then
                tblType = erroransanswercode(Val(Mid(formresult, tblpos2 + 1, 2)) - 1)
                searchtier = Nothing
                If erroranswers(Val(Mid(formresult, tblpos2 + 1, 2)) - 1) <> Nothing Then
                    searchtier = searchtier + erroranswers(Val(Mid(formresult, tblpos2 + 1, 2)) - 1)
                    If tblpos2 + 2 = Len(formresult) Then
                    Else
                        searchtier = searchtier + Mid(formresult, tblpos2 + 3, Len(formresult))
                    End If
                Else
                    If tblpos2 > 1 Then
                        searchtier = Mid(formresult, 1, tblpos2 - 1)
                    End If
                End If
                formresult = searchtier
            Else
                ' A literal left operand is kept in ptra with tier_id_index 1, which records which
                ' side it came from.
                ptra = formresult
                tier_id_index = 1
            End If

            ' An operand containing ANY is never treated as a T reference; the empty-value rules
            ' below handle it.
            If InStr(ptrb, "ANY") = 0 Then
                tblpos2 = InStr(ptrb, "T")
            Else
                tblpos2 = 0
            End If
            endparen = Nothing
            ' Trailing ')' characters move to endparen, mirroring the left side; e.g. '-1))' gives
            ' ptrb '-1' and endparen '))'.
            If InStr(ptrb, ")") > 0 Then
                For counter = Len(ptrb) To 1 Step -1
                    If Mid(ptrb, counter, 1) = ")" Then
                        endparen = endparen & ")"
                    Else
                        ptrb = Mid(ptrb, 1, counter)
                        Exit For
                    End If
                Next
            End If
            ' This is the same substitution for the right operand, except that text before the T
            ' is kept ahead of the value. A non-empty reference here replaces the type code taken
            ' from the left side.
            If tblpos2 > 0 Then
                searchtier = Nothing
                If erroranswers(Val(Mid(ptrb, tblpos2 + 1, 2)) - 1) <> Nothing Then
                    If tblpos2 > 1 Then
                        searchtier = Mid(ptrb, 1, tblpos2 - 1)
                    End If
                    searchtier = searchtier + erroranswers(Val(Mid(ptrb, tblpos2 + 1, 2)) - 1)
                    If tblpos2 + 2 = Len(ptrb) Then
                    Else
                        searchtier = searchtier + Mid(ptrb, tblpos2 + 3, Len(ptrb))
                    End If
                    tblType = erroransanswercode(Val(Mid(ptrb, tblpos2 + 1, 2)) - 1)
                Else
                    If tblpos2 > 1 Then
                        searchtier = Mid(ptrb, 1, tblpos2 - 1)
                    End If
                End If
                ptrb = searchtier
            Else
                ' A literal right operand replaces any literal left one in ptra and sets
                ' tier_id_index to 2.
                ptra = ptrb
                tier_id_index = 2
            End If
            If ptra <> Nothing And Mid(ptra, 1, 3) <> "ANY" And (tblType = 11 Or tblType = 10 Or tblType = 9) Then
                searchtier = Nothing
                If tblType = 11 Then
                    searchtier = ptra
                ElseIf tblType = 10 Then
                    searchtier = ptra
                ElseIf tblType = 9 Then
                    searchtier = ptra
                End If

                If tier_id_index = 1 Then
                    formresult = searchtier
                Else
                    ptrb = searchtier
                End If
            End If

            ' Missing values cannot go to mathparser, so any comparison with an empty side, ANY or
            ' NULL is rewritten as the constant (-1=-1) for true or (-1=0) for false.
            If formresult = Nothing Or ptrb = Nothing Or Mid(ptrb, 1, 3) = "ANY" Or ptrb = "NULL" Then
                ' '<>' with exactly one side empty is true, e.g. an empty T01 compared with 3.
                If (compareop = "<>") And ((formresult = Nothing And ptrb <> Nothing) Or ((ptrb = Nothing And formresult <> Nothing))) And (ptrb <> "NULL") Then
                    formresult = "-1"
                    ptrb = "-1"
                    compareop = "="
                Else
                    ' An operator containing '=' is true when both sides are empty, or when the
                    ' left side has a value and the right side is ANY.
                    If InStr(compareop, "=") > 0 And ((formresult = Nothing And ptrb = Nothing) Or (formresult <> Nothing And Mid(ptrb, 1, 3) = "ANY")) And (ptrb <> "NULL") Then
                        formresult = "-1"
                        ptrb = "-1"
                        compareop = "="
                    Else
                        ' Against NULL, the left side is tested for blankness. T01|=|NULL is true
                        ' when the value is blank, and T01|<>|NULL is true when it is not.
                        If ptrb = "NULL" Then
                            ptrb = "-1"
                            If Len(Trim(formresult)) > 0 Then
                                If compareop = "<>" Then
                                    formresult = "-1"

                                Else
                                    formresult = "0"
                                End If
                            Else
                                If compareop = "<>" Then
                                    formresult = "0"
                                Else
                                    formresult = "-1"
                                End If
                            End If
                            compareop = "="
                        Else '<> NULL
                            ' Every remaining case with a missing side is false, e.g. an empty
                            ' value compared with '=' against 3.
                            formresult = "-1"
                            ptrb = "0"
                            compareop = "="

                        End If
                    End If
                End If
            End If

            ' Each comparison gets its own parentheses. For example,
            ' (T01|>=|3|AND|T03|=|-1)|OR|... with T01=4 and T03=-1 builds ((4>=3)&(-1=-1))| before
            ' the next group.
            chartoeval = chartoeval + startparen + "(" + formresult + compareop + ptrb + ")" + endparen + leftstr
        End While
        ' mathparser evaluates the assembled text; only a value of -1 left in zitemvalue counts as
        ' true below, so 0 or any other number leaves the function False.
        mathparser(chartoeval, zitemvalue)

        If found Then
            ' Shows the equation and its built expression for the texts flagged by found.
            MsgBox(eqstrin & ": " & chartoeval)
            found = False
        End If
        If zitemvalue = -1 Then
            Equation_Screaming_Parse = True
            lastequationresult = -1
        End If

        Exit Function
errorhandler:

        ' On error the cursor is reset and the function exits with its False result.
        Cursor.Current = Cursors.Default
        Exit Function

    End Function

    ''' <summary>
    ''' Returns the stored value of one field by trying its sources in a fixed order and returning
    ''' the first that gives a value. The string zed marks "not found yet" between steps. Every path
    ''' ends at point3, which records the result in ValidatedVariables, so a later call for the same
    ''' name returns it even when it is Nothing.
    ''' </summary>
    Public Function Equation_GetVar_Value(ByVal VarCollection As Collection, ByVal item_name As String, ByVal overridetable As String, ByVal qid As String, ByVal screeninfo As String)
        Dim svfld As String = Nothing
        Dim svwhr As String = Nothing
        Dim svpcf As String
        Dim svwhrtiertype As String = Nothing
        Dim svwhrtiertypeend As String = Nothing
        Dim SavFieldName As String = Nothing
        Dim it As Integer = 0
        Dim gotit As Boolean = False
        Dim rspos As DataRow = Nothing
        Dim zitemvalue As String
        Dim vbidgroup As String
        Dim tblname As String
        Dim rs As DataSet
        Dim sql As String

        ' Errors in the preloaded-dataset step are skipped, leaving the zed marker so the next
        ' source is tried.
        zitemvalue = "zed"
        On Error Resume Next

        ' Cached values come first; the cache is keyed by field name only, not by qid or screen.
        If PublicDeclares.ValidatedVariables.ContainsKey(item_name) Then
            Return PublicDeclares.ValidatedVariables(item_name)
        End If
        ' The preloaded path reads the BASE table of de_public.ValidateMultipledataset instead of
        ' querying.
        If de_public.UseValidateMultipleRecordset Then
            tblname = SaveData.GetTableName("", item_name, screeninfo)
            If tblname = "PBPMRX_T" Or tblname = "PBPMRX_P" Or tblname = "PBPMRX_T_VBID" Or tblname = "PBPMRX_P_VBID" Then
                If tblname = "PBPMRX_T" Or tblname = "PBPMRX_T_VBID" Then
                    svfld = "MRX_TIER_ID"
                    svwhrtiertype = "MRX_TIER_TYPE_ID"
                    ' The tier type is cut from the dataset's where text, between
                    ' MRX_TIER_TYPE_ID=' and ' and MRX_TIER; the offset 18 is the length of
                    ' MRX_TIER_TYPE_ID='. When that key is absent, the screen title decides: ICL
                    ' gives type 1 and GAP gives type 3.
                    If InStr(de_public.ValidateMultipledatasetWhere, "MRX_TIER_TYPE_ID") > 0 Then
                        vbidgroup = Mid(de_public.ValidateMultipledatasetWhere, InStr(de_public.ValidateMultipledatasetWhere, "MRX_TIER_TYPE_ID='") + 18)
                        svwhrtiertypeend = Mid(vbidgroup, 1, InStr(vbidgroup, "' and MRX_TIER") - 1)
                    Else
                        If de_public.public_screentitle.Contains("ICL") Then
                            svwhrtiertypeend = "1"
                        ElseIf de_public.public_screentitle.Contains("GAP") Then
                            svwhrtiertypeend = "3"
                        End If
                    End If

                ElseIf tblname = "PBPMRX_P" Or tblname = "PBPMRX_P_VBID" Then
                    svfld = "MRX_TIER_POST_ID"
                    svwhrtiertype = "MRX_TIER_POST_TYPE_ID"
                    ' Post-tier rows always use type 2.
                    svwhrtiertypeend = "2"
                End If
                svwhr = SaveData.GetSaveTierIDwhere(item_name)
                SavFieldName = SaveData.GetSaveFieldName(item_name)

                With de_public.ValidateMultipledataset.Tables("BASE")
                    If .Rows.Count > 0 AndAlso
                    (.Columns.Contains(svfld) And .Columns.Contains(svwhrtiertype) And .Columns.Contains(SavFieldName)) Then
                        ' Rows are matched numerically through Val on tier id and tier type, so
                        ' '01' equals '1'; the first match wins.
                        For it = 0 To de_public.ValidateMultipledataset.Tables("BASE").Rows.Count - 1
                            If Val(svwhr) = Val(Trim(de_public.ValidateMultipledataset.Tables("BASE").Rows(it)(svfld) & Nothing)) And Val(svwhrtiertypeend) = Val(Trim(de_public.ValidateMultipledataset.Tables("BASE").Rows(it)(svwhrtiertype) & Nothing)) Then
                                zitemvalue = de_public.ValidateMultipledataset.Tables("BASE").Rows(it)(SavFieldName) & Nothing
                                Exit For
                            End If
                        Next
                    End If
                End With
            ElseIf tblname = "PBPB19_VBID" Or tblname = "PBPB19_2_VBID" Or tblname = "PBPB19_3_VBID" Or tblname = "PBPB19_4_VBID" Then
                svfld = "PBP_VBID_GROUP_ID"
                svwhrtiertype = Nothing
                ' The group id is taken from the where text after PBP_VBID_GROUP_ID, and its
                ' quotes are stripped.
                If InStr(UCase(de_public.ValidateMultipledatasetWhere), "PBP_VBID_GROUP_ID") > 0 Then
                    vbidgroup = Mid(de_public.ValidateMultipledatasetWhere, InStr(UCase(de_public.ValidateMultipledatasetWhere), "PBP_VBID_GROUP_ID='") + 18)
                    vbidgroup = vbidgroup.Replace("'", "").Trim()
                    svwhr = vbidgroup.Trim()
                    SavFieldName = item_name
                    With de_public.ValidateMultipledataset.Tables("BASE")
                        If .Rows.Count > 0 Then
                            For it = 0 To .Rows.Count - 1
                                If Val(svwhr) = Val(Trim(.Rows(it)(svfld) & Nothing)) Then
                                    ' When the BASE row lacks the column, the field is queried
                                    ' from the table itself for this qid and group.
                                    zitemvalue = If(.Columns.Contains(SavFieldName), .Rows(it)(SavFieldName) & Nothing, "zed")
                                    If zitemvalue = "zed" Then
                                        sql = "select " & SavFieldName & " from " & tblname & " where " & basSQL.BuildKeyFieldWhereSQL(qid)
                                        sql = sql & " AND " & svfld & "='" & svwhr & "' "
                                        rs = Transaction.OpenRecordset(sql, basPBPShare.VBIDDataConn, Nothing)
                                        If rs.Tables("BASE").Rows.Count > 0 Then
                                            zitemvalue = rs.Tables("BASE").Rows(0)(SavFieldName) & Nothing
                                            rs.Dispose()
                                        End If
                                        rs.Dispose()
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                    End With
                End If
            Else
                ' Other tables read the column from the first BASE row.
                zitemvalue = If(de_public.ValidateMultipledataset.Tables("BASE").Columns.Contains(item_name), de_public.ValidateMultipledataset.Tables("BASE").Rows(0)(item_name) & Nothing, "zed")
            End If
            ' A hit is returned through point3 so that it is cached.
            If zitemvalue <> "zed" Then
                Equation_GetVar_Value = zitemvalue
                GoTo point3
            End If
        End If

        'first check local var_array 
        zitemvalue = If(VarCollection.Contains(item_name), VarCollection(item_name).Value, "zed")

        ' From here errors go to errorhandler, which still caches the current result. A miss in
        ' VarCollection clears the marker to Nothing, so a field with no table returns Nothing.
        On Error GoTo errorhandler
        If zitemvalue = "zed" Then
            zitemvalue = Nothing

            ' tblname stays zed if GetTableName raises, and that ends the lookup with Nothing.
            tblname = "zed"
            On Error Resume Next
            tblname = SaveData.GetTableName(overridetable, item_name, screeninfo)
            On Error GoTo errorhandler
            If tblname = "zed" Then
                Equation_GetVar_Value = Nothing
                GoTo point3
            End If
            On Error Resume Next
            ' svpcf is the physical table behind the screen's recordset, or zed when the screen
            ' has no recordset of that name.
            svpcf = If(ScreensetRecordSets.Contains(tblname), ScreensetRecordSets(tblname).pcfile, "zed")
            On Error GoTo errorhandler
            If svpcf <> "zed" Then
                If svpcf = "PBPMRX_T" Or svpcf = "PBPMRX_P" Or svpcf = "PBPMRX_T_VBID" Or svpcf = "PBPMRX_P_VBID" Then
                    If svpcf = "PBPMRX_T" Or svpcf = "PBPMRX_T_VBID" Then
                        svfld = "MRX_TIER_ID"
                        svwhrtiertype = "MRX_TIER_TYPE_ID"
                        ' Here only the single character after MRX_TIER_TYPE_ID=' is taken as the
                        ' tier type.
                        If InStr(ScreensetRecordSets(tblname).where, "MRX_TIER_TYPE_ID") > 0 Then
                            vbidgroup = Mid(ScreensetRecordSets(tblname).where, InStr(ScreensetRecordSets(tblname).where, "MRX_TIER_TYPE_ID='") + 18)
                            svwhrtiertypeend = Mid(vbidgroup, 1, 1)
                        End If
                    ElseIf svpcf = "PBPMRX_P" Or svpcf = "PBPMRX_P_VBID" Then
                        svfld = "MRX_TIER_POST_ID"
                        svwhrtiertype = "MRX_TIER_POST_TYPE_ID"
                        svwhrtiertypeend = "2"
                    End If
                    svwhr = SaveData.GetSaveTierIDwhere(item_name)
                    SavFieldName = SaveData.GetSaveFieldName(item_name)

                    If ScreensetRecordSets(tblname).zDataTable.rows.count > 0 Then
                        gotit = False
                        ' The loop does not stop at a match, so the last row with the given tier
                        ' id and type is used; no match returns Nothing.
                        For it = 0 To ScreensetRecordSets(tblname).zDataTable.rows.count - 1
                            If Val(svwhr) = Val(Trim(ScreensetRecordSets(tblname).zDataTable.rows(it).Item(svfld) & Nothing)) And
                            Val(svwhrtiertypeend) = Val(Trim(ScreensetRecordSets(tblname).zDataTable.rows(it).Item(svwhrtiertype) & Nothing)) Then
                                rspos = ScreensetRecordSets(tblname).zDataTable.rows(it)
                                gotit = True
                            End If
                        Next

                        If gotit = False Then
                            Equation_GetVar_Value = Nothing
                            GoTo point3
                        End If

                    End If
                ElseIf svpcf = "PBPB19_2_VBID" Or svpcf = "PBPB19_3_VBID" Or svpcf = "PBPB19_4_VBID" Or svpcf = "PBPB19_VBID" Then
                    If screeninfo <> Nothing Then
                        If InStr(screeninfo, "(") > 0 Then
                            ' The group id comes from the two characters after '(' in screeninfo,
                            ' passed through Val; e.g. 'Screen (03)' gives 3. Without a '(' the
                            ' recordset's where text is used.
                            svwhr = Val(Mid(screeninfo, InStr(screeninfo, "(") + 1, 2)).ToString
                        Else
                            svwhr = Mid(ScreensetRecordSets(tblname).where, InStr(ScreensetRecordSets(tblname).where, "PBP_VBID_GROUP_ID='") + 18)
                        End If
                    Else
                        svwhr = Mid(ScreensetRecordSets(tblname).where, InStr(ScreensetRecordSets(tblname).where, "PBP_VBID_GROUP_ID='") + 18)
                    End If
                    ' Quotes, '=' and trailing spaces are removed so that only the id goes into
                    ' the query.
                    svwhr = Replace(svwhr, "'", "")
                    svwhr = RTrim(Replace(svwhr, "=", ""))
                    svfld = "PBP_VBID_GROUP_ID"
                    SavFieldName = item_name
                    sql = "select " & SavFieldName & " from " & svpcf & " where " & basSQL.BuildKeyFieldWhereSQL(qid)
                    sql = sql & " AND " & svfld & "='" & svwhr & "' "
                    rs = Transaction.OpenRecordset(sql, basPBPShare.VBIDDataConn, Nothing)
                    If rs.Tables("BASE").Rows.Count > 0 Then
                        zitemvalue = rs.Tables("BASE").Rows(0)(SavFieldName) & Nothing
                        rs.Dispose()
                    End If
                    rs.Dispose()
                    ' The queried value is returned even when no row was found; in that case it is
                    ' Nothing from the reset above.
                    Equation_GetVar_Value = zitemvalue
                    GoTo point3

                Else
                    svwhr = Nothing
                    svfld = Nothing
                    SavFieldName = item_name
                    ' Other tables read from the first row of the screen's recordset.
                    rspos = ScreensetRecordSets(tblname).zDataTable.rows(0)
                End If
                zitemvalue = "zed"
                On Error Resume Next
                ' A missing column yields zed, and any read error is skipped with zed kept, which
                ' sends control to the fallbacks.
                zitemvalue = If(ScreensetRecordSets(tblname).zdatatable.columns.contains(SavFieldName), rspos(SavFieldName) & Nothing, "zed")
                On Error GoTo errorhandler
                If zitemvalue = "zed" Then

                    ' First fallback: the same item read from the sibling override table.
                    If Equation_GetVAR_VALUE_VBID(zitemvalue, SavFieldName, de_public.public_de_overridetable_set, de_public.public_de_overridetable_sql, de_public.public_de_overridetable) Then
                        Equation_GetVar_Value = zitemvalue
                        GoTo point3
                    End If

                    tblname = "zed"
                    On Error Resume Next
                    ' The table is looked up again without the override table, so the query
                    ' targets the field's own table.
                    tblname = SaveData.GetTableName("", SavFieldName, screeninfo)
                    On Error GoTo errorhandler
                    sql = "select " & SavFieldName & " from " & tblname & " where " & basSQL.BuildKeyFieldWhereSQL(qid)

                    If tblname = "PBPMRX_T" Or tblname = "PBPMRX_P" Or tblname = "PBPMRX_T_VBID" Or tblname = "PBPMRX_P_VBID" Then
                        sql = sql & " and " & svfld & "='" & svwhr & "'"
                    ElseIf tblname = "PBPB19_2_VBID" Then
                        sql = sql & " AND " & svfld & "='" & svwhr & "' "
                    ElseIf tblname = "PBPB19_VBID" Or tblname = "PBPB19_3_VBID" Or tblname = "PBPB19_4_VBID" Then
                        svfld = "PBP_VBID_GROUP_ID"
                        If de_public.public_screentitle <> Nothing Then
                            If InStr(de_public.public_screentitle, "(") > 0 Then
                                svwhr = Val(Mid(de_public.public_screentitle, InStr(de_public.public_screentitle, "(") + 1, 2)).ToString
                            Else
                                svwhr = Mid(ScreensetRecordSets(tblname).where, InStr(ScreensetRecordSets(tblname).where, "PBP_VBID_GROUP_ID='") + 18)
                            End If
                        Else
                            svwhr = Mid(ScreensetRecordSets(tblname).where, InStr(ScreensetRecordSets(tblname).where, "PBP_VBID_GROUP_ID='") + 18)
                        End If

                        sql = sql & " AND " & svfld & "='" & svwhr & "' "
                    End If
                    ' The connection is chosen from the query text. PBP_A_VBID_INDICATOR is
                    ' checked first because it also contains VBID, and it goes to PBPDataConn;
                    ' other VBID tables go to VBIDDataConn.
                    If sql.Contains("PBP_A_VBID_INDICATOR") Then
                        rs = Transaction.OpenRecordset(sql, basPBPShare.PBPDataConn, Nothing)
                    ElseIf sql.Contains("PBPB19") And sql.Contains("VBID") Then
                        rs = Transaction.OpenRecordset(sql, basPBPShare.VBIDDataConn, Nothing)
                    ElseIf sql.Contains("VBID") Then
                        rs = Transaction.OpenRecordset(sql, basPBPShare.VBIDDataConn, Nothing)
                    Else
                        rs = Transaction.OpenRecordset(sql, basPBPShare.PBPDataConn, Nothing)
                    End If

                    If rs.Tables("BASE").Rows.Count > 0 Then
                        zitemvalue = rs.Tables("BASE").Rows(0)(SavFieldName) & Nothing
                        Equation_GetVar_Value = zitemvalue
                        rs.Dispose()
                        GoTo point3
                    End If
                    rs.Dispose()
                End If
            Else
                ' With no screen recordset, the query is built directly from the table returned
                ' for the field.
                tblname = SaveData.GetTableName("", item_name, screeninfo)
                If tblname = "PBPMRX_T" Or tblname = "PBPMRX_P" Or tblname = "PBPMRX_T_VBID" Or tblname = "PBPMRX_P_VBID" Then
                    If tblname = "PBPMRX_T" Or tblname = "PBPMRX_T_VBID" Then
                        svfld = "MRX_TIER_ID"
                    ElseIf tblname = "PBPMRX_P" Or tblname = "PBPMRX_P_VBID" Then
                        svfld = "MRX_TIER_POST_ID"
                    End If

                    svwhr = SaveData.GetSaveTierIDwhere(item_name)
                    SavFieldName = SaveData.GetSaveFieldName(item_name)
                ElseIf tblname = "PBPB19_2_VBID" Or tblname = "PBPB19_3_VBID" Or tblname = "PBPB19_4_VBID" Or tblname = "PBPB19_VBID" Then
                    If screeninfo <> Nothing Then
                        If InStr(screeninfo, "(") > 0 Then
                            ' Here the group id is everything after '(' with ')' removed, without
                            ' Val, unlike the recordset path.
                            svwhr = Mid(screeninfo, InStr(screeninfo, "(") + 1).Replace(")", "")
                        Else
                            On Error Resume Next
                            If ScreensetRecordSets.Contains(tblname) Then
                                svwhr = Mid(ScreensetRecordSets(tblname).where, InStr(ScreensetRecordSets(tblname).where, "PBP_VBID_GROUP_ID='") + 18)
                            End If
                            On Error GoTo errorhandler
                        End If
                    Else
                        On Error Resume Next
                        svwhr = Mid(ScreensetRecordSets(tblname).where, InStr(ScreensetRecordSets(tblname).where, "PBP_VBID_GROUP_ID='") + 18)
                        On Error GoTo errorhandler
                    End If
                    If svwhr = Nothing And InStr(de_public.public_screentitle, "(") > 0 Then
                        ' LastIndexOf is zero-based and Mid is one-based, so +2 starts just after
                        ' the last '('.
                        svwhr = Mid(de_public.public_screentitle, de_public.public_screentitle.LastIndexOf("(") + 2).Replace(")", "").Trim()
                    End If
                    svfld = "PBP_VBID_GROUP_ID"
                    SavFieldName = item_name
                Else
                    svwhr = Nothing
                    svfld = Nothing
                    SavFieldName = item_name
                End If

                sql = "select " & SavFieldName & " from " & tblname & " where " & basSQL.BuildKeyFieldWhereSQL(qid)
                If tblname = "PBPMRX_T" Or tblname = "PBPMRX_P" Then
                    sql = sql & " and " & svfld & " = '" & svwhr & "'"
                ElseIf tblname = "PBPMRX_T_VBID" Or tblname = "PBPMRX_P_VBID" Or tblname = "PBPMRX_VBID" Then
                    ' VBID tier tables also filter on the group id, taken from the two characters
                    ' after '(' in screeninfo. They filter on tier type too when the screen name
                    ' contains GAP (type 3) or ICL (type 1).
                    Dim grpid As String = Nothing
                    If screeninfo <> Nothing Then
                        If InStr(screeninfo, "(") > 0 Then
                            grpid = Val(Mid(screeninfo, InStr(screeninfo, "(") + 1, 2)).ToString
                        End If
                    End If
                    If tblname = "PBPMRX_T_VBID" Or tblname = "PBPMRX_P_VBID" Then
                        sql = sql & " and " & svfld & " = '" & svwhr & "' and MRX_TIER_GROUP_ID = '" & grpid & "'"

                        If screeninfo <> Nothing Then
                            If UCase(screeninfo).Contains("GAP") Then
                                sql = sql & " and MRX_TIER_TYPE_ID = '3'"
                            ElseIf UCase(screeninfo).Contains("ICL") Then
                                sql = sql & " and MRX_TIER_TYPE_ID = '1'"
                            End If
                        End If

                    ElseIf tblname = "PBPMRX_VBID" Then
                        sql = sql & " and MRX_TIER_GROUP_ID = '" & grpid & "'"
                    End If

                ElseIf tblname = "PBPB19_2_VBID" Or tblname = "PBPB19_3_VBID" Or tblname = "PBPB19_4_VBID" Or tblname = "PBPB19_VBID" Then
                    sql = sql & " AND " & svfld & "='" & svwhr & "' "
                End If
                ' A failed query jumps to point1 to retry with the qid key from de_public.
                On Error GoTo point1
                If sql.Contains("PBPB19") And sql.Contains("VBID") Then
                    rs = Transaction.OpenRecordset(sql, basPBPShare.VBIDDataConn, Nothing)
                ElseIf sql.Contains("VBID") Then
                    rs = Transaction.OpenRecordset(sql, basPBPShare.VBIDDataConn, Nothing)
                Else
                    rs = Transaction.OpenRecordset(sql, basPBPShare.PBPDataConn, Nothing)
                End If
                If rs.Tables("BASE").Rows.Count > 0 Then
                    zitemvalue = rs.Tables("BASE").Rows(0)(SavFieldName) & Nothing
                    Equation_GetVar_Value = zitemvalue
                    rs.Dispose()
                    GoTo point3
                End If
                ' A query that runs but finds no row also falls through into point1, so the second
                ' query runs as well.
                rs.Dispose()
point1:
                ' On Error GoTo -1 clears the active error so the handlers set below can catch a
                ' new one.
                On Error GoTo -1
                On Error GoTo errorhandler
                If tblname = "PBPMRX_T" Or tblname = "PBPMRX_P" Or tblname = "PBPMRX_T_VBID" Or tblname = "PBPMRX_P_VBID" Then
                    If tblname = "PBPMRX_T" Or tblname = "PBPMRX_T_VBID" Then
                        svfld = "MRX_TIER_ID"
                    ElseIf tblname = "PBPMRX_P" Or tblname = "PBPMRX_P_VBID" Then
                        svfld = "MRX_TIER_POST_ID"
                    End If

                    svwhr = SaveData.GetSaveTierIDwhere(item_name)
                    SavFieldName = SaveData.GetSaveFieldName(item_name)
                ElseIf tblname = "PBPB19_2_VBID" Or tblname = "PBPB19_3_VBID" Or tblname = "PBPB19_4_VBID" Or tblname = "PBPB19_VBID" Then
                    If screeninfo <> Nothing Then
                        If InStr(screeninfo, "(") > 0 Then
                            svwhr = Mid(screeninfo, InStr(screeninfo, "(") + 1).Replace(")", "")
                        Else
                            On Error Resume Next
                            svwhr = Mid(ScreensetRecordSets(tblname).where, InStr(ScreensetRecordSets(tblname).where, "PBP_VBID_GROUP_ID='") + 18)
                            On Error GoTo errorhandler
                        End If
                    Else
                        On Error Resume Next
                        svwhr = Mid(ScreensetRecordSets(tblname).where, InStr(ScreensetRecordSets(tblname).where, "PBP_VBID_GROUP_ID='") + 18)
                        On Error GoTo errorhandler
                    End If
                    If svwhr = Nothing And InStr(de_public.public_screentitle, "(") > 0 Then
                        svwhr = Mid(de_public.public_screentitle, InStr(de_public.public_screentitle, "(") + 1).Replace(")", "").Trim()
                    End If

                    svfld = "PBP_VBID_GROUP_ID"
                    SavFieldName = item_name
                Else
                    svwhr = Nothing
                    svfld = Nothing
                    SavFieldName = item_name
                End If
                ' The retry keys on qid=de_public.public_de_qid instead of
                ' BuildKeyFieldWhereSQL(qid) and drops the group and type filters used for VBID
                ' tier tables.
                sql = "select " & SavFieldName & " from " & tblname & " where qid='" & de_public.public_de_qid & "'"
                If tblname = "PBPMRX_T" Or tblname = "PBPMRX_P" Or tblname = "PBPMRX_T_VBID" Or tblname = "PBPMRX_P_VBID" Then
                    sql = sql & " and " & svfld & " = '" & svwhr & "'"
                ElseIf tblname = "PBPB19_2_VBID" Or tblname = "PBPB19_3_VBID" Or tblname = "PBPB19_4_VBID" Or tblname = "PBPB19_VBID" Then
                    sql = sql & " AND " & svfld & "='" & svwhr & "' "
                End If
                ' If the retry also fails, control skips to point2 and the function returns
                ' Nothing.
                On Error GoTo point2
                If sql.Contains("PBPB19") And sql.Contains("VBID") Then
                    rs = Transaction.OpenRecordset(sql, basPBPShare.VBIDDataConn, Nothing)
                ElseIf sql.Contains("VBID") Then
                    rs = Transaction.OpenRecordset(sql, basPBPShare.VBIDDataConn, Nothing)
                Else
                    rs = Transaction.OpenRecordset(sql, basPBPShare.PBPDataConn, Nothing)
                End If

                If rs.Tables("BASE").Rows.Count > 0 Then
                    zitemvalue = rs.Tables("BASE").Rows(0)(SavFieldName) & Nothing
                    Equation_GetVar_Value = zitemvalue
                    rs.Dispose()
                    GoTo point3
                End If
                rs.Dispose()
point2:
            End If
        End If
        Equation_GetVar_Value = zitemvalue
' Both labels share the caching step, so results reached through an error are cached too.
errorhandler:
point3:

        ' A name already cached at this point is reported in a message instead of being added
        ' again with a duplicate key.
        If PublicDeclares.ValidatedVariables.ContainsKey(item_name) Then
            MsgBox("Equation parse error ID: Jx55D")
        Else
            PublicDeclares.ValidatedVariables.Add(item_name, Equation_GetVar_Value)
        End If

    End Function

    ''' <summary>
    ''' For PBPB19_3_VBID and PBPB19_2_VBID only, runs SELECT * on pcfile with the caller's where
    ''' text appended after a space, so where carries its own WHERE keyword. On a row it puts
    ''' fieldname from the first row into retval and returns True, leaving the Try through point1.
    ''' Any other table, no row or an exception returns False and leaves retval unchanged.
    ''' </summary>
    Public Function Equation_OutofOrder_GetVAR_VALUE_VBID(ByRef retval As String, ByVal pcfile As String, ByVal fieldname As String, ByVal where As String, ByVal tablename As String) As Boolean
        Dim rs As DataSet
        Dim sql As String = Nothing

        Try
            If pcfile = "PBPB19_3_VBID" Then
                If pcfile & "" <> Nothing Then
                    sql = "SELECT * from " & pcfile & " " & where
                    If sql <> Nothing Then
                        rs = Transaction.OpenRecordset(sql, basPBPShare.VBIDDataConn, Nothing)
                        If rs.Tables("BASE").Rows.Count > 0 Then
                            retval = rs.Tables("BASE").Rows(0)(fieldname) & Nothing
                            rs.Dispose()
                            Equation_OutofOrder_GetVAR_VALUE_VBID = True
                            GoTo point1
                        End If
                        rs.Dispose()
                    End If
                End If
            ElseIf pcfile = "PBPB19_2_VBID" Then
                If pcfile & "" <> Nothing Then
                    sql = "SELECT * from " & pcfile & " " & where
                    If sql <> Nothing Then
                        rs = Transaction.OpenRecordset(sql, basPBPShare.VBIDDataConn, Nothing)
                        If rs.Tables("BASE").Rows.Count > 0 Then
                            retval = rs.Tables("BASE").Rows(0)(fieldname) & Nothing
                            rs.Dispose()
                            Equation_OutofOrder_GetVAR_VALUE_VBID = True
                            GoTo point1
                        End If
                        rs.Dispose()
                    End If
                End If
            End If
            Equation_OutofOrder_GetVAR_VALUE_VBID = False
        Catch ex As Exception
            Equation_OutofOrder_GetVAR_VALUE_VBID = False
        End Try
point1:
        Exit Function


    End Function

    ''' <summary>
    ''' Runs only when the screen has a set of override tables, marked by a ';' in
    ''' public_de_overridetable_set. It reruns the override SQL against the sibling table, with
    ''' PBPB14_2_VBID and PBPB14_3_VBID swapping for each other, and returns the item from the first
    ''' row. Other override tables, no row or an error return False.
    ''' </summary>
    Public Function Equation_GetVAR_VALUE_VBID(ByRef retval As String, ByVal zItem_Name As String,
ByVal public_de_overridetable_set As String, ByVal public_de_overridetable_sql As String,
ByVal public_de_overridetable As String) As Boolean
        Dim rs As DataSet
        Dim sql As String = Nothing

        Try
            If InStr(public_de_overridetable_set, ";") > 0 Then
                If public_de_overridetable = "PBPB14_2_VBID" Then
                    ' The whole statement is upper-cased, literals included, before the swap; e.g.
                    ' select * from pbpb14_2_vbid where ... becomes SELECT * FROM PBPB14_3_VBID
                    ' WHERE ...
                    sql = Replace(UCase(public_de_overridetable_sql), "PBPB14_2_VBID", "PBPB14_3_VBID")
                ElseIf public_de_overridetable = "PBPB14_3_VBID" Then
                    sql = Replace(UCase(public_de_overridetable_sql), "PBPB14_3_VBID", "PBPB14_2_VBID")
                End If
                If sql <> Nothing Then
                    rs = Transaction.OpenRecordset(sql, basPBPShare.VBIDDataConn, Nothing)
                    If rs.Tables("BASE").Rows.Count > 0 Then
                        retval = rs.Tables("BASE").Rows(0)(zItem_Name) & Nothing
                        rs.Dispose()
                        Equation_GetVAR_VALUE_VBID = True
                        GoTo point1
                    End If
                    rs.Dispose()
                End If
            End If
            Equation_GetVAR_VALUE_VBID = False
        Catch ex As Exception
            Equation_GetVAR_VALUE_VBID = False
        End Try
point1:
        Exit Function


    End Function


End Module
