' Maps Part C data positions such as "13b" to category codes such as "B-13B", maps either kind of
' key to the VBID screen, table and group names that hold its data, and writes the B19 package
' type for the current QID. The output of GetVBIDPartC_Category is a valid category key for
' GetVBID_TableInfo, and both branches of that sub return the same three names for a position and
' its category. PrePopB19 reads four B19 flags through SetB19TypeBools and turns them into package
' type "1", "2" or "3" for the 19A side, the 19B side or both. It then clears that side's state
' data and updates PBPB19_VBID or PBPB19_4_VBID.
Option Explicit On
Imports System.Data.OleDb


Partial Module basPBPgroups
    ''' <summary>
    ''' Only keys spelled exactly as listed match. Each match prefixes "B-" and upper-cases the
    ''' letters while keeping any suffix, e.g. "13i-O" gives "B-13I-O" and "10b" gives "B-10B".
    ''' </summary>
    Public Function GetVBIDPartC_Category(ByVal inDataPosition As String) As String

        'Returns the part c category based on the input datapostion.
        On Error GoTo ErrorHandler

        ' Starting as Nothing means an unlisted position returns Nothing, so a caller has to test
        ' for it before using the result as a category key.
        GetVBIDPartC_Category = Nothing

        Select Case inDataPosition

            Case "1a"
                GetVBIDPartC_Category = "B-1A"
            Case "1b"
                GetVBIDPartC_Category = "B-1B"
            Case "2"
                GetVBIDPartC_Category = "B-2"
            Case "3"
                GetVBIDPartC_Category = "B-3"
            Case "4c"
                GetVBIDPartC_Category = "B-4C"
            Case "7b"
                GetVBIDPartC_Category = "B-7B"
            Case "7f"
                GetVBIDPartC_Category = "B-7F"
            Case "9d"
                GetVBIDPartC_Category = "B-9D"
            Case "10b"
                GetVBIDPartC_Category = "B-10B"
            Case "13a"
                GetVBIDPartC_Category = "B-13A"
            Case "13b"
                GetVBIDPartC_Category = "B-13B"
            Case "13c"
                GetVBIDPartC_Category = "B-13C"
            Case "13d"
                GetVBIDPartC_Category = "B-13D"
            Case "13e"
                GetVBIDPartC_Category = "B-13E"
            Case "13f"
                GetVBIDPartC_Category = "B-13F"
            Case "13i"
                GetVBIDPartC_Category = "B-13I"
            Case "13i-O"
                GetVBIDPartC_Category = "B-13I-O"
            Case "14b"
                GetVBIDPartC_Category = "B-14B"
            Case "14c"
                GetVBIDPartC_Category = "B-14C"
            Case "16a"
                GetVBIDPartC_Category = "B-16A"
            Case "16b"
                GetVBIDPartC_Category = "B-16B"
            Case "17a"
                GetVBIDPartC_Category = "B-17A"
            Case "17b"
                GetVBIDPartC_Category = "B-17B"
            Case "18a"
                GetVBIDPartC_Category = "B-18A"
            Case "18b"
                GetVBIDPartC_Category = "B-18B"
            ' Unlisted positions, including the "-1" sentinel used by GetVBID_TableInfo, leave the
            ' result Nothing.
            Case Else

        End Select
        Exit Function

ErrorHandler:
        ' A runtime error also yields Nothing after the message, so the caller sees the same
        ' result as for an unknown position.
        GetVBIDPartC_Category = Nothing
        Share.MsgBox("An error has occurred in basPBPGroups.GetVBIDPartC_Category (General) function.  Please see your system adminsitrator for assistance." & vbNewLine & vbNewLine & "Error:" & Err.Description & " (" & Err.Number & ")")
        Exit Function

    End Function

    ''' <summary>
    ''' Results come back only through the three ByRef arguments. When neither key matches, they
    ''' keep whatever the caller passed in, so a caller that needs to detect no match has to preset
    ''' them.
    ''' </summary>
    Public Sub GetVBID_TableInfo(ByVal inDataPosition As String, ByVal inCategory As String, _
                                 ByVal in19ABCategory As String, _
                                 ByRef VBID_TableName As String, _
                                 ByRef VBID_ScreenName As String, _
                                 ByRef VBID_GroupName As String)

        'If inDataPosition is "-1" use the category to return the table and screen name.
        'Otherwise, use the inDataPosition of the VBID window.
        'input in19ABCategory - Based on the in1 2 3 variable, 1 = A category, 2 = B category
        '3 = not applicable. Ive passed it as a string to simplify the comparisons.

        On Error GoTo ErrorHandler

        ' The "-1" sentinel means no position is known and the lookup uses inCategory; any other
        ' value is treated as a position and inCategory is ignored.
        Select Case inDataPosition
            Case "-1"

                Select Case inCategory

                    Case "B-1A"
                        ' Only the exact string "1" selects the 19A screen and table; "2", "3" or
                        ' any other value falls to the 19B pair. The group name is the same either
                        ' way.
                        If in19ABCategory = "1" Then
                            'The packagetype was B-1A or B-1B.  Need to use the flag to return this package.
                            VBID_ScreenName = "VBIDAB1"
                            VBID_TableName = "PBPB1_B19A_VBID"
                        Else
                            VBID_ScreenName = "VBIDBB1"
                            VBID_TableName = "PBPB1_B19B_VBID"
                        End If
                        VBID_GroupName = "s_b1_1a"

                    Case "B-1B"
                        If in19ABCategory = "1" Then
                            'The packagetype was B-1A or B-1B.  Need to use the flag to return this package.
                            VBID_ScreenName = "VBIDAB1"
                            ' B-1B uses the PBPB1_2 tables rather than PBPB1, but it keeps the
                            ' same VBIDAB1/VBIDBB1 screens as B-1A.
                            VBID_TableName = "PBPB1_2_B19A_VBID"
                        Else
                            VBID_ScreenName = "VBIDBB1"
                            VBID_TableName = "PBPB1_2_B19B_VBID"
                        End If
                        VBID_GroupName = "s_b1_1b"

                    Case "B-2"
                        If in19ABCategory = "1" Then
                            'The packagetype was B-1A or B-1B.  Need to use the flag to return this package.
                            VBID_ScreenName = "VBIDAB2"
                            VBID_TableName = "PBPB2_B19A_VBID"
                        Else
                            VBID_ScreenName = "VBIDBB2"
                            VBID_TableName = "PBPB2_B19B_VBID"
                        End If

                        VBID_GroupName = "s_b2_b"

                    ' From B-3 on, in19ABCategory plays no part and each category has a single
                    ' screen and table.
                    Case "B-3"
                        VBID_ScreenName = "VBIDB3"
                        VBID_TableName = "PBPB3_VBID"
                        VBID_GroupName = "s_b3"

                    Case "B-4C"
                        VBID_ScreenName = "VBIDB4"
                        VBID_GroupName = "s_b4_4c"
                        VBID_TableName = "PBPB4_VBID"

                    Case "B-7B"
                        VBID_ScreenName = "VBIDB7"
                        VBID_GroupName = "s_b7_7b"
                        VBID_TableName = "PBPB7_VBID"

                    Case "B-7F"
                        ' 7b and 7f share one screen and table and differ only in group name; the
                        ' 13a to 13f cases below follow the same pattern on PBPB13_VBID.
                        VBID_ScreenName = "VBIDB7"
                        VBID_GroupName = "s_b7_7f"
                        VBID_TableName = "PBPB7_VBID"

                    Case "B-9D"
                        VBID_ScreenName = "VBIDB9"
                        VBID_GroupName = "s_b9d"
                        VBID_TableName = "PBPB9_VBID"


                    Case "B-10B"
                        VBID_ScreenName = "VBIDB10"
                        VBID_GroupName = "sb10_10b"
                        VBID_TableName = "PBPB10_VBID"

                    Case "B-13A"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13a"
                        VBID_TableName = "PBPB13_VBID"

                    Case "B-13B"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13b"
                        VBID_TableName = "PBPB13_VBID"

                    Case "B-13C"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13c"
                        VBID_TableName = "PBPB13_VBID"

                    Case "B-13D"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13d"
                        VBID_TableName = "PBPB13_VBID"

                    Case "B-13E"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13e"
                        VBID_TableName = "PBPB13_VBID"

                    Case "B-13F"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13f"
                        VBID_TableName = "PBPB13_VBID"

                    Case "B-13I"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13i"
                        ' 13i and 13i-O move to their own tables, PBPB13_2_VBID and PBPB13_3_VBID,
                        ' while keeping the VBIDB13 screen.
                        VBID_TableName = "PBPB13_2_VBID"

                    Case "B-13I-O"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13io"
                        VBID_TableName = "PBPB13_3_VBID"

                    Case "B-14B"
                        VBID_ScreenName = "VBIDB14"
                        VBID_GroupName = "sb1414_b"
                        VBID_TableName = "PBPB14_VBID"

                    Case "B-14C"
                        VBID_ScreenName = "VBIDB14"
                        VBID_GroupName = "sb14_14c"
                        ' This table name holds two tables separated by a semicolon, so a caller
                        ' has to split on ";" before treating it as one table.
                        VBID_TableName = "PBPB14_2_VBID;PBPB14_3_VBID"

                    Case "B-16A"
                        VBID_ScreenName = "VBIDB16"
                        ' B-16A returns group "sb16b" and B-16B returns "sb16a"; both read
                        ' PBPB16_VBID on the VBIDB16 screen.
                        VBID_GroupName = "sb16b"
                        VBID_TableName = "PBPB16_VBID"


                    Case "B-16B"
                        'both a and b are stored in pbp16
                        VBID_ScreenName = "VBIDB16"
                        VBID_GroupName = "sb16a"
                        VBID_TableName = "PBPB16_VBID"

                    Case "B-17A"
                        VBID_ScreenName = "VBIDB17"
                        VBID_GroupName = "b17a"
                        VBID_TableName = "PBPB17_VBID"

                    Case "B-17B"
                        VBID_ScreenName = "VBIDB17"
                        VBID_GroupName = "b17b"
                        VBID_TableName = "PBPB17_VBID"

                    Case "B-18A"
                        VBID_ScreenName = "VBIDB18"
                        VBID_GroupName = "b18a"
                        VBID_TableName = "PBPB18_VBID"


                    Case "B-18B"
                        VBID_ScreenName = "VBIDB18"
                        VBID_GroupName = "b18b"
                        VBID_TableName = "PBPB18_VBID"

                    ' An unknown category leaves all three ByRef outputs unchanged.
                    Case Else

                End Select

            ' Each position here yields the same three names as the category GetVBIDPartC_Category
            ' maps it to. For example, "14c" and "B-14C" both give VBIDB14, sb14_14c and the two
            ' PBPB14 tables, so a change to one list has to be made in the other.
            Case Else

                'Choose based on position
                Select Case inDataPosition

                    Case "1a"

                        If in19ABCategory = "1" Then
                            'The packagetype was B-1A or B-1B.  Need to use the flag to return this package.
                            VBID_ScreenName = "VBIDAB1"
                            VBID_TableName = "PBPB1_B19A_VBID"
                        Else
                            VBID_ScreenName = "VBIDBB1"
                            VBID_TableName = "PBPB1_B19B_VBID"
                        End If
                        VBID_GroupName = "s_b1_1a"

                    Case "1b"
                        If in19ABCategory = "1" Then
                            'The packagetype was B-1A or B-1B.  Need to use the flag to return this package.
                            VBID_ScreenName = "VBIDAB1"
                            VBID_TableName = "PBPB1_2_B19A_VBID"
                        Else
                            VBID_ScreenName = "VBIDBB1"
                            VBID_TableName = "PBPB1_2_B19B_VBID"
                        End If
                        VBID_GroupName = "s_b1_1b"

                    Case "2"
                        If in19ABCategory = "1" Then
                            'The packagetype was B-1A or B-1B.  Need to use the flag to return this package.
                            VBID_ScreenName = "VBIDAB2"
                            VBID_TableName = "PBPB2_B19A_VBID"
                        Else
                            VBID_ScreenName = "VBIDBB2"
                            VBID_TableName = "PBPB2_B19B_VBID"
                        End If
                        VBID_GroupName = "s_b2_b"

                    Case "3"
                        VBID_ScreenName = "VBIDB3"
                        VBID_TableName = "PBPB3_VBID"
                        VBID_GroupName = "s_b3"

                    Case "4c"
                        VBID_ScreenName = "VBIDB4"
                        VBID_GroupName = "s_b4_4c"
                        VBID_TableName = "PBPB4_VBID"

                    Case "7b"
                        VBID_ScreenName = "VBIDB7"
                        VBID_GroupName = "s_b7_7b"
                        VBID_TableName = "PBPB7_VBID"

                    Case "7f"
                        VBID_ScreenName = "VBIDB7"
                        VBID_GroupName = "s_b7_7f"
                        VBID_TableName = "PBPB7_VBID"

                    Case "9d"
                        VBID_ScreenName = "VBIDB9"
                        VBID_GroupName = "s_b9d"
                        VBID_TableName = "PBPB9_VBID"

                    Case "10b"
                        VBID_ScreenName = "VBIDB10"
                        VBID_GroupName = "sb10_10b"
                        VBID_TableName = "PBPB10_VBID"

                    Case "13a"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13a"
                        VBID_TableName = "PBPB13_VBID"

                    Case "13b"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13b"
                        VBID_TableName = "PBPB13_VBID"

                    Case "13c"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13c"
                        VBID_TableName = "PBPB13_VBID"

                    Case "13d"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13d"
                        VBID_TableName = "PBPB13_VBID"

                    Case "13e"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13e"
                        VBID_TableName = "PBPB13_VBID"

                    Case "13f"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13f"
                        VBID_TableName = "PBPB13_VBID"

                    Case "13i"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13i"
                        VBID_TableName = "PBPB13_2_VBID"

                    Case "13i-O"
                        VBID_ScreenName = "VBIDB13"
                        VBID_GroupName = "sb13_13io"
                        VBID_TableName = "PBPB13_3_VBID"

                    Case "14b"
                        VBID_ScreenName = "VBIDB14"
                        VBID_GroupName = "sb1414_b"
                        VBID_TableName = "PBPB14_VBID"

                    Case "14c"
                        VBID_ScreenName = "VBIDB14"
                        VBID_GroupName = "sb14_14c"
                        VBID_TableName = "PBPB14_2_VBID;PBPB14_3_VBID"

                    Case "16a"
                        VBID_ScreenName = "VBIDB16"
                        VBID_GroupName = "sb16b"
                        VBID_TableName = "PBPB16_VBID"


                    Case "16b"
                        'both a and b are stored in pbp16
                        VBID_ScreenName = "VBIDB16"
                        VBID_GroupName = "sb16a"
                        VBID_TableName = "PBPB16_VBID"

                    Case "17a"
                        VBID_ScreenName = "VBIDB17"
                        VBID_GroupName = "b17a"
                        VBID_TableName = "PBPB17_VBID"

                    Case "17b"
                        VBID_ScreenName = "VBIDB17"
                        VBID_GroupName = "b17b"
                        VBID_TableName = "PBPB17_VBID"

                    Case "18a"
                        VBID_ScreenName = "VBIDB18"
                        VBID_GroupName = "b18a"
                        VBID_TableName = "PBPB18_VBID"

                    Case "18b"
                        VBID_ScreenName = "VBIDB18"
                        VBID_GroupName = "b18b"
                        VBID_TableName = "PBPB18_VBID"

                    ' An unknown position also leaves the outputs untouched.
                    Case Else

                End Select

        End Select

        Exit Sub

ErrorHandler:
        ' Only the table name is cleared on error, while screen and group names keep their current
        ' values. Callers should therefore test the table name for vbNullString to spot a failure.
        VBID_TableName = vbNullString
        Share.MsgBox("An error has occurred in Wkd_Opt VBID_TableName (General) function.  Please see your system adminsitrator for assistance." & vbNewLine & vbNewLine & "Error:" & Err.Description & " (" & Err.Number & ")")

    End Sub

    ''' <summary>
    ''' var narrows the write: PBP_B19A_REDUCT_PACKAGE_NUM touches only the 19A table,
    ''' PBP_B19B_ADD_PACKAGE_NUM only the 19B table, and the default NoVar both. Any other value
    ''' writes nothing. Both return statements give False, so the result does not tell callers
    ''' whether an update ran.
    ''' </summary>
    Public Function PrePopB19(Optional ByVal var As v = v.NoVar) As Boolean
        'noVar picks up all variables.

        Dim PackageType As String = Nothing
        Dim blnPreD As Boolean, blnPreE As Boolean, blnPostG As Boolean, blnPostP As Boolean

        ' The four flags start False and are handed to SetB19TypeBools; every later choice of
        ' package type and side reads them.
        SetB19TypeBools(blnPreD, blnPreE, blnPostG, blnPostP)

        ' These record which side, 19A or 19B, the chosen package type applies to; the first three
        ' branches below set both.
        Dim picked_a_package_for_state As Boolean
        Dim picked_b_package_for_state As Boolean

        ' One pre flag set with both post flags clear gives "1" (PreD) or "2" (PreE), and either
        ' post flag with no pre flag gives "3"; all three pick both sides.
        If blnPreD = True And blnPreE = False And blnPostG = False And blnPostP = False Then
            PackageType = "1"
            picked_a_package_for_state = True
            picked_b_package_for_state = True
        ElseIf blnPreD = False And blnPreE = True And blnPostG = False And blnPostP = False Then
            PackageType = "2"
            picked_a_package_for_state = True
            picked_b_package_for_state = True
        ElseIf (blnPostG = True Or blnPostP = True) And blnPreD = False And blnPreE = False Then
            PackageType = "3"
            picked_a_package_for_state = True
            picked_b_package_for_state = True
        Else
            ' In mixed cases a pre flag is kept only for a side whose post flag is clear, with 19A
            ' (PostG) checked first. E.g. with PreE and PostP set and PreD and PostG clear, this
            ' line picks "2" for 19A only, and 19B is not written.
            If blnPostG = False And blnPreE = True And blnPreD = False Then
                PackageType = "2"
                picked_a_package_for_state = True
            ElseIf blnPostP = False And blnPreE = True And blnPreD = False Then
                PackageType = "2"
                picked_b_package_for_state = True
            End If
            ' The same test for PreD. Because the PreE block requires PreD clear and this one
            ' requires PreE clear, at most one of the two blocks sets a package.
            If blnPostG = False And blnPreE = False And blnPreD = True Then
                PackageType = "1"
                picked_a_package_for_state = True
            ElseIf blnPostP = False And blnPreE = False And blnPreD = True Then
                PackageType = "1"
                picked_b_package_for_state = True
            End If
            ' This is reached when both pre flags are set, when no flag is set, or when the only
            ' pre flag has both post flags set. E.g. PreE with PostG and PostP set picks nothing
            ' and returns without touching the database.
            If picked_a_package_for_state = False And picked_b_package_for_state = False Then
                Return False
            End If
        End If
        If PackageType = Nothing Then
            'do nothing
        Else
            ' Column names come from eVar and the row from de_public.public_de_qid. PackageType
            ' sits inside quotes, so the column receives the text "1", "2" or "3".
            Dim sqlA As String = String.Format(
                "UPDATE PBPB19_VBID SET {0} = '{1}' WHERE QID = '{2}'", eVar(v.PBP_B19A_PACKAGE_TYPE), PackageType, de_public.public_de_qid)
            ' The 19B package type lives in a separate table, PBPB19_4_VBID, so each side needs
            ' its own statement.
            Dim sqlB As String = String.Format(
                "UPDATE PBPB19_4_VBID SET {0} = '{1}' WHERE QID = '{2}'", eVar(v.PBP_B19B_PACKAGE_TYPE), PackageType, de_public.public_de_qid)

            If var = v.PBP_B19A_REDUCT_PACKAGE_NUM Then

                If picked_a_package_for_state = True Then
                    ' The side's state data is cleared with the new package type first, and only
                    ' then is the update sent through VBIDDataConn.
                    Clear19AStateData(PackageType)
                    TransactionExecute(VBIDDataConn, sqlA)
                End If

            ElseIf var = v.PBP_B19B_ADD_PACKAGE_NUM Then

                If picked_b_package_for_state = True Then
                    Clear19BStateData(PackageType)
                    TransactionExecute(VBIDDataConn, sqlB)
                End If

            ElseIf var = v.NoVar Then

                ' With NoVar each side also needs a flag of its own: 19A needs PostG or a pre
                ' flag, and 19B needs PostP or a pre flag. So a type "3" chosen from PostP alone
                ' writes only the 19B table.
                If picked_a_package_for_state = True And (blnPostG = True Or blnPreD = True Or blnPreE = True) Then
                    Clear19AStateData(PackageType)
                    TransactionExecute(VBIDDataConn, sqlA)
                End If

                If picked_b_package_for_state = True And (blnPostP = True Or blnPreD = True Or blnPreE = True) Then
                    Clear19BStateData(PackageType)
                    TransactionExecute(VBIDDataConn, sqlB)
                End If

            End If


        End If

        ' Reached whether or not any update ran.
        Return False

    End Function

End Module
