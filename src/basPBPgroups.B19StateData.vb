' Reads the B19 VBID and supplemental-benefit flags into Boolean values, and clears stored
' state-change data for VBID groups whose package type differs from a chosen default type.
' Clear19AStateData works on PBPB19_VBID, and Clear19BStateData works on PBPB19_4_VBID. Both
' select the current QID's groups whose package type is not defaultType. They then loop over each
' group and run one or more UPDATE or DELETE statements scoped to that group and QID. Each text
' value placed into SQL passes through SqlTextLiteral first, and the QID comes from
' de_public.public_de_qid.
Partial Module basPBPgroups
    Public Sub SetB19TypeBools(ByRef vbidYn As Boolean, ByRef ufYn As Boolean, ByRef ssYncost As Boolean, ByRef ssYnadd As Boolean)
        ' A flag counts as set only when its validated value is exactly "1"; an empty value or any
        ' other value gives False.
        vbidYn = IIf(basPBPValidate.GetValidateValue(v.PBP_B19A_VBD_YN) = "1", True, False)
        ufYn = IIf(basPBPValidate.GetValidateValue(v.PBP_B19A_UF_YN) = "1", True, False)

        ' The SSBCI value is read as a two-character code in which each position is a separate
        ' yes/no flag.
        Dim ssbci As String = basPBPValidate.GetValidateValue(v.PBP_B19A_SSBCI_BENDESC)
        ' An empty value becomes "00", so both SSBCI flags come out False instead of depending on
        ' how Mid treats an empty string.
        If ssbci = "" Then ssbci = "00"
        ' Mid is 1-based, so the second character sets the cost flag and the first sets the add
        ' flag; "10" gives ssYnadd True and ssYncost False. A one-character value such as "1"
        ' makes Mid return "", so ssYncost is False.
        ssYncost = IIf(Mid(ssbci, 2, 1) = "1", True, False)
        ssYnadd = IIf(Mid(ssbci, 1, 1) = "1", True, False)
    End Sub
    'PBP-157 6b, PBP-3 2b, PBP-GGGG 6b - do not use state changes as part of the default process
    Private Sub Clear19AStateData(ByVal defaultType As String)
        ' The QID is escaped once here and reused in the select and in every per-group statement.
        Dim qid As String = SqlTextLiteral(de_public.public_de_qid)
        ' Only groups whose package type is not defaultType are returned, so groups already at the
        ' default are left alone. Under standard SQL, a NULL package type fails the <> test and is
        ' not selected either.
        Using dsValues As DataSet = OpenRecordset(String.Format("select {0} from PBPB19_VBID where {1} <> '{2}' and QID = '{3}'",
                 eVar(v.PBP_VBID_GROUP_ID), eVar(v.PBP_B19A_PACKAGE_TYPE), SqlTextLiteral(defaultType), qid), VBIDDataConn, Nothing)
            ' With no matching rows, nothing is updated.
            If dsValues.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In dsValues.Tables(0).Rows
                    Dim vbidgroupid As String = SqlTextLiteral(row.Item(eVar(v.PBP_VBID_GROUP_ID)).ToString)
                    ' Type "1" nulls the eight UF state columns and EHC_UF but keeps EHC_VBD. Type
                    ' "3" nulls all of those plus EHC_VBD. Type "2" nulls only EHC_VBD. Any other
                    ' defaultType still loops over the rows but runs no statement.
                    Dim whereText As String = String.Format("WHERE {0} = '{1}' and QID = '{2}'",
                             eVar(v.PBP_VBID_GROUP_ID), vbidgroupid, qid)
                    'from 1  GGGG 6b
                    If defaultType = "1" Then
                        'update 19a state changes
                        TransactionExecute(VBIDDataConn, "UPDATE PBPB19_VBID SET " &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19A_STATES_EHC_UF)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19A_STATES_UF_ALL_YN)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19A_STATES_UF_CMB_YN)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19A_STATES_UF_OTHER1)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19A_STATES_UF_OTHER2)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19A_STATES_UF_OTHER3)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19A_STATES_UF_OTHER4)) &
                                 String.Format("{0} = NULL ", eVar(v.PBP_B19A_STATES_UF_OTHER5)) &
                                 String.Format("{0}", whereText))
                    ElseIf defaultType = "3" Then
                        'update 19a state changes
                        TransactionExecute(VBIDDataConn, "UPDATE PBPB19_VBID SET " &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19A_STATES_EHC_VBD)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19A_STATES_EHC_UF)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19A_STATES_UF_ALL_YN)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19A_STATES_UF_CMB_YN)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19A_STATES_UF_OTHER1)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19A_STATES_UF_OTHER2)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19A_STATES_UF_OTHER3)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19A_STATES_UF_OTHER4)) &
                                 String.Format("{0} = NULL ", eVar(v.PBP_B19A_STATES_UF_OTHER5)) &
                                 String.Format("{0}", whereText))
                    ElseIf defaultType = "2" Then
                        ' Only the VBID state column is cleared here; the UF state columns keep
                        ' their values.
                        TransactionExecute(VBIDDataConn, String.Format("UPDATE PBPB19_VBID Set {0} = NULL {1}",
                                                  eVar(v.PBP_B19A_STATES_EHC_VBD), whereText))
                    End If
                Next
            End If
        End Using
    End Sub
    'PBP-157 6b, PBP-3 2b, PBP-GGGG 6b - do not use state changes as part of the default process
    Private Sub Clear19BStateData(ByVal defaultType As String)
        ' Escaped once and reused in the WHERE text of every statement below.
        Dim qid As String = SqlTextLiteral(de_public.public_de_qid)
        ' The three category-list columns are fetched along with the group id because the type "2"
        ' branch edits them from these loaded values.
        Using dsValues As DataSet = OpenRecordset(String.Format("select {0}, PBP_B19B_ADD_NMC_BENDESC_CATS,PBP_B19B_REIM_NMC_BENDESC_CATS, PBP_B19B_ADD_EXEMPT_NMC_CATS from PBPB19_4_VBID where {1} <> '{2}' and QID = '{3}'",
                 eVar(v.PBP_VBID_GROUP_ID), eVar(v.PBP_B19B_PACKAGE_TYPE), SqlTextLiteral(defaultType), qid), VBIDDataConn, Nothing)
            If dsValues.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In dsValues.Tables(0).Rows
                    Dim vbidgroupid As String = SqlTextLiteral(row.Item(eVar(v.PBP_VBID_GROUP_ID)).ToString)
                    ' DBNull.ToString yields "", so a NULL list never matches a token below and is
                    ' never rewritten.
                    Dim addNMC As String = row.Item(eVar(v.PBP_B19B_ADD_NMC_BENDESC_CATS)).ToString
                    Dim reimNMC As String = row.Item(eVar(v.PBP_B19B_REIM_NMC_BENDESC_CATS)).ToString
                    Dim addExempt As String = row.Item(eVar(v.PBP_B19B_ADD_EXEMPT_NMC_CATS)).ToString
                    Dim whereText As String = String.Format("WHERE {0} = '{1}' and QID = '{2}'",
                             eVar(v.PBP_VBID_GROUP_ID), vbidgroupid, qid)
                    'from 2 - update all changes to remove the 13 changes
                    If defaultType = "1" Then
                        'update 19b state changes
                        TransactionExecute(VBIDDataConn, "UPDATE PBPB19_4_VBID SET " &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19B_STATES_EHC_UF)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19B_STATES_UF_ALL_YN)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19B_STATES_UF_CMB_YN)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19B_STATES_UF_OTHER1)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19B_STATES_UF_OTHER2)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19B_STATES_UF_OTHER3)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19B_STATES_UF_OTHER4)) &
                                 String.Format("{0} = NULL ", eVar(v.PBP_B19B_STATES_UF_OTHER5)) &
                                 String.Format("WHERE {0} = '{1}' and QID = '{2}'",
                             eVar(v.PBP_VBID_GROUP_ID), vbidgroupid, qid))
                        ' After the UF state columns are nulled, the group's rows are deleted from
                        ' both 13 tables through de_public.public_de_vbidconn.
                        TransactionExecute(de_public.public_de_vbidconn, String.Format("DELETE FROM PBPB13_2_VBID WHERE {0} = '{1}' and QID = '{2}'",
                                eVar(v.PBP_VBID_GROUP_ID), vbidgroupid, qid))
                        ' Both 13 tables are cleared for the same group and QID.
                        TransactionExecute(de_public.public_de_vbidconn, String.Format("DELETE FROM PBPB13_3_VBID WHERE {0} = '{1}' and QID = '{2}'",
                                eVar(v.PBP_VBID_GROUP_ID), vbidgroupid, qid))
                    ElseIf defaultType = "3" Then
                        'update 19b state changes
                        TransactionExecute(VBIDDataConn, "UPDATE PBPB19_4_VBID SET " &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19B_STATES_EHC_VBD)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19B_STATES_EHC_UF)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19B_STATES_UF_ALL_YN)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19B_STATES_UF_CMB_YN)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19B_STATES_UF_OTHER1)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19B_STATES_UF_OTHER2)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19B_STATES_UF_OTHER3)) &
                                 String.Format("{0} = NULL, ", eVar(v.PBP_B19B_STATES_UF_OTHER4)) &
                                 String.Format("{0} = NULL ", eVar(v.PBP_B19B_STATES_UF_OTHER5)) &
                                 String.Format("WHERE {0} = '{1}' and QID = '{2}'",
                             eVar(v.PBP_VBID_GROUP_ID), vbidgroupid, qid))
                    ElseIf defaultType = "2" Then
                        ' Type "2" clears the VBID state column, then deletes the group's 13 rows,
                        ' then strips the 13i tokens from the category lists.
                        TransactionExecute(VBIDDataConn, String.Format("UPDATE PBPB19_4_VBID SET {0} = NULL {1}",
                                  eVar(v.PBP_B19B_STATES_EHC_VBD), whereText))
                        'PBP-408 for selection type 2 - set all 13i changes to blank
                        TransactionExecute(de_public.public_de_vbidconn, String.Format("DELETE FROM PBPB13_2_VBID WHERE {0} = '{1}' and QID = '{2}'",
                            eVar(v.PBP_VBID_GROUP_ID), vbidgroupid, qid))
                        ' Deletes the group's PBPB13_3_VBID rows, the second of the two 13 tables
                        ' cleared for type "2".
                        TransactionExecute(de_public.public_de_vbidconn, String.Format("DELETE FROM PBPB13_3_VBID WHERE {0} = '{1}' and QID = '{2}'",
                                 eVar(v.PBP_VBID_GROUP_ID), vbidgroupid, qid))
                        'remove all non-opt types and extra types from 19b #13i pbp-2729
                        '13i
                        If InStr(addNMC, "13i;") > 0 Then
                            ' Replace removes every "13i;" in the list. Reassigning the local
                            ' value means the later "13i-O;" pass starts from the already-stripped
                            ' text, so a second write keeps both removals. "13i;" does not match
                            ' inside "13i-O;" because a hyphen follows "13i" there.
                            addNMC = addNMC.Replace("13i;", "")
                            TransactionExecute(de_public.public_de_vbidconn, String.Format("UPDATE PBPB19_4_VBID SET PBP_B19B_ADD_NMC_BENDESC_CATS = '{0}' WHERE {1} = '{2}' and QID = '{3}'",
                                SqlTextLiteral(addNMC), eVar(v.PBP_VBID_GROUP_ID), vbidgroupid, qid))
                        End If
                        ' The reimbursement list is handled independently; an update is issued
                        ' only when the token is present.
                        If InStr(reimNMC, "13i;") > 0 Then
                            reimNMC = reimNMC.Replace("13i;", "")
                            TransactionExecute(de_public.public_de_vbidconn, String.Format("UPDATE PBPB19_4_VBID SET PBP_B19B_REIM_NMC_BENDESC_CATS = '{0}' WHERE {1} = '{2}' and QID = '{3}'",
                           SqlTextLiteral(reimNMC), eVar(v.PBP_VBID_GROUP_ID), vbidgroupid, qid))
                        End If
                        ' Same removal for the exempt list, written only if the token occurs.
                        If InStr(addExempt, "13i;") > 0 Then
                            addExempt = addExempt.Replace("13i;", "")
                            TransactionExecute(de_public.public_de_vbidconn, String.Format("UPDATE PBPB19_4_VBID SET PBP_B19B_ADD_EXEMPT_NMC_CATS = '{0}' WHERE {1} = '{2}' and QID = '{3}'",
                           SqlTextLiteral(addExempt), eVar(v.PBP_VBID_GROUP_ID), vbidgroupid, qid))
                        End If
                        '13i-O
                        If InStr(addNMC, "13i-O;") > 0 Then
                            ' Example: "13a;13i;13i-O;" became "13a;13i-O;" after the first pass
                            ' and becomes "13a;" here. In that case the column is written twice
                            ' for the group, and the final value is "13a;".
                            addNMC = addNMC.Replace("13i-O;", "")
                            TransactionExecute(de_public.public_de_vbidconn, String.Format("UPDATE PBPB19_4_VBID SET PBP_B19B_ADD_NMC_BENDESC_CATS = '{0}' WHERE {1} = '{2}' and QID = '{3}'",
                                SqlTextLiteral(addNMC), eVar(v.PBP_VBID_GROUP_ID), vbidgroupid, qid))
                        End If
                        ' Works from reimNMC as already stripped of "13i;", so both removals are
                        ' kept.
                        If InStr(reimNMC, "13i-O;") > 0 Then
                            reimNMC = reimNMC.Replace("13i-O;", "")
                            TransactionExecute(de_public.public_de_vbidconn, String.Format("UPDATE PBPB19_4_VBID SET PBP_B19B_REIM_NMC_BENDESC_CATS = '{0}' WHERE {1} = '{2}' and QID = '{3}'",
                           SqlTextLiteral(reimNMC), eVar(v.PBP_VBID_GROUP_ID), vbidgroupid, qid))
                        End If
                        ' Last rewrite of the exempt list for this group; a list holding neither
                        ' token is never written.
                        If InStr(addExempt, "13i-O;") > 0 Then
                            addExempt = addExempt.Replace("13i-O;", "")
                            TransactionExecute(de_public.public_de_vbidconn, String.Format("UPDATE PBPB19_4_VBID SET PBP_B19B_ADD_EXEMPT_NMC_CATS = '{0}' WHERE {1} = '{2}' and QID = '{3}'",
                           SqlTextLiteral(addExempt), eVar(v.PBP_VBID_GROUP_ID), vbidgroupid, qid))
                        End If
                    End If
                Next
            End If
        End Using
    End Sub
    'doubles single quotes so a value can stand inside a quoted SQL text literal
    Private Function SqlTextLiteral(ByVal value As Object) As String
        ' O'Neil becomes O''Neil. Convert.ToString turns Nothing into an empty string, so a null
        ' value produces '' in the SQL rather than failing.
        Return Convert.ToString(value).Replace("'", "''")
    End Function
End Module
