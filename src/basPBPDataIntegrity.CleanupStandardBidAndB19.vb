' Runs data-integrity cleanups on plan benefit records. Each Sub reads offending plans through
' Transaction.OpenRecordset and writes fixes back with Transaction.TransactionExecute. Most
' routines collect qids, then rewrite a field, set a section status column on pbp to '2', or do
' both. CleanupB19MissingPackages reads package lists from the VBID connection and checks PBP
' plans against them in memory. CleanupB19 uses only set-based SQL on the VBID connection: it
' deletes orphaned benefit rows and nulls fields that do not apply to a package type. The routines
' keep no state between calls beyond the module's connections.
Imports Microsoft.VisualBasic.ControlChars

Partial Module basPBPDataIntegrity

    ''' <summary>
    ''' Fills PBP_C_OON_MC_BENDESC_CATS in pbpc with the dictionary's standard bid value for plans
    ''' that have PBP_A_FFS_BID_C_YN set to '1', a '1' in the second position of
    ''' PBP_C_OON_BENDESC_BENS and a null category field. The value is looked up once and the same
    ''' string is written to every matching plan; no status column is touched.
    ''' </summary>
    Public Sub CleanupCStandardBidOON()

        Dim Sql, Qid, Sql2 As String
        Dim Counter As Integer
        Dim RDr As System.Data.DataSet

        Dim newb7j As String = ""
        Dim oldb7j As String = ""
        Dim newc7 As String = ""
        Dim oldc7 As String = ""

        Sql = ""
        Sql2 = ""
        Qid = ""

        'Emptying b7j lost the rules connect to std bidding cost for OON
        'There is only 2 possible errors: C can be empty, C has wrong format
        'This cleanup fill Section C with standard bidding cost.

        Sql = "select a.qid from pbp a, pbpc b where 
                a.qid=b.qid and mid(PBP_C_OON_BENDESC_BENS,2,1)='1'
                and PBP_C_OON_MC_BENDESC_CATS is null
                and PBP_A_FFS_BID_C_YN='1'"

        ' Rows come back in the "BASE" table of the returned DataSet. An empty result skips the
        ' dictionary lookup and all writes.
        RDr = Transaction.OpenRecordset(Sql, PBPDataConn, Nothing)

        Using RDr
            With RDr
                If .Tables("BASE").Rows.Count > 0 Then

                    Sql = "select * from views where fieldname='PBP_C_OON_MC_BENDESC_CATS'"
                    Using DictRdr As DataSet = Transaction.OpenRecordset(Sql, PBPDictConn, Nothing)
                        ' Only the first dictionary row is read; if views has no row for this
                        ' field, Rows(0) raises and nothing is updated. Appending "" turns a
                        ' DBNull value into an empty string.
                        newc7 = DictRdr.Tables("BASE").Rows(0)("standard_bid_value") & ""
                    End Using

                    For I = 0 To .Tables("BASE").Rows.Count - 1

                        Qid = .Tables("BASE").Rows(I)("qid") & ""

                        ' Each selected qid receives the same newc7 text, one update statement per
                        ' row returned.
                        Sql = "update pbpc set PBP_C_OON_MC_BENDESC_CATS='" & newc7 & "' where qid ='" & Qid & "'"
                        Transaction.TransactionExecute(PBPDataConn, Sql)

                    Next

                End If
            End With
        End Using

    End Sub
    ''' <summary>
    ''' Finds plans whose MRX_PARTD_NETWORK_LOC has '0' in its third position while pbpmrx_t holds a
    ''' MRX_TIER_LOCAT_RSPLT value. It switches that character to '1' and sets status_rx to '2',
    ''' issuing two separate updates per row: the field first, then the status.
    ''' </summary>
    Sub CleanupRXStdPreferNotCleared()

        Dim Sql, Qid, Sql2 As String
        Dim Counter As Integer
        Dim RDr As System.Data.DataSet

        Dim NewHppt As String = ""
        Dim OldHppt As String = ""

        Sql = ""
        Sql2 = ""
        Qid = ""

        'This cleanup corrects the unwanted B7a line in Section B after the correction for the part D Pref/Std tier structures.

        Sql = "select a.qid, a.MRX_PARTD_NETWORK_LOC from pbpmrx a, pbpmrx_t b where 
                a.qid=b.qid and mid(MRX_PARTD_NETWORK_LOC,3,1)='0'
                and MRX_TIER_LOCAT_RSPLT is not null"

        RDr = Transaction.OpenRecordset(Sql, PBPDataConn, Nothing)

        Using RDr
            With RDr
                If .Tables("BASE").Rows.Count > 0 Then
                    For I = 0 To .Tables("BASE").Rows.Count - 1

                        Qid = .Tables("BASE").Rows(I)("qid") & ""
                        OldHppt = .Tables("BASE").Rows(I)("MRX_PARTD_NETWORK_LOC") & ""
                        ' Only the third character changes and the rest is kept. Example: "1001"
                        ' gives Mid(…,1,2)="10", then "1", then Mid(…,4,999)="1", so the result is
                        ' "1011"; the length 999 simply takes whatever follows position 3.
                        NewHppt = Mid(OldHppt, 1, 2) & "1" & Mid(OldHppt, 4, 999)

                        'Update Section B.7a to yes
                        Sql = "update pbpmrx set MRX_PARTD_NETWORK_LOC='" & NewHppt & "' where qid ='" & Qid & "'"
                        ' If the join to pbpmrx_t yields several rows for one qid, both updates
                        ' repeat with identical values.
                        Transaction.TransactionExecute(PBPDataConn, Sql)
                        'Update Status_RX to 2
                        Sql = "update pbp set status_rx='2' where qid ='" & Qid & "'"
                        Transaction.TransactionExecute(PBPDataConn, Sql)

                    Next

                End If
            End With
        End Using

    End Sub
    ''' <summary>
    ''' Sets status_b19 to '2' on plans whose B19 answers disagree with their package rows. Package
    ''' qids are read from VBIDDataConn into a quoted list, and plans read from PBPDataConn are
    ''' tested against that list in memory because the data sits on two connections. Four checks run
    ''' in sequence. A plan can be flagged by more than one check, and each check issues the same
    ''' update.
    ''' </summary>
    Public Sub CleanupB19MissingPackages()

        Dim Sql, Qid As String

        'Cleanup1 Update pbp set status_b19='2' (B19) 
        'where B19(1) [Do you offer any additional benefits...] = 1 ("Yes")
        'but there is no any package entries in VBID table

        'Cleanup2  Update pbp set status_b19='2' (B19) 
        'where B19(1) [Do you offer any additional benefits...] = 1 ("Yes")
        'but VBID(B19) [Select the benefit categories...] does not include SSBCI benefit (code: '6') or Enhancement of/Supplemental Benefit (code: '13b')
        'Note: select package from VBID(B19A) where [Add NMC category P/F/S benefits?] = Yes (Code:1)
        'Note: select package from VBID(B19B) where [Remove NMC category P/F/S benefits?] = Yes (Code:1)

        Sql = ""
        Qid = ""

        Dim Selections As String = ""

        'Cleanup1 Update pbp set status_b19='2' (B19) 
        'where B19(1) [Do you offer any additional benefits...] = 1 ("Yes")
        'but there is no any package entries in VBID table

        Sql = "select qid from
        (
        select  qid from pbpb19_vbid a where pbp_b19a_package_type = '2'
        union
        select  qid from pbpb19_4_vbid a where  pbp_b19b_package_type = '2'
        )
        group by qid"

        ' Builds Selections in the form "'Q1','Q2',". The union plus group by gives one entry per
        ' plan that has a type '2' package in either the B19A or the B19B table.
        Using RDr = Transaction.OpenRecordset(Sql, VBIDDataConn, Nothing)

            With RDr
                If .Tables("BASE").Rows.Count > 0 Then
                    For I = 0 To .Tables("BASE").Rows.Count - 1
                        Selections = Selections & "'" & .Tables("BASE").Rows(I)("qid") & "',"
                    Next
                End If
            End With
        End Using

        ' Candidates are plans answering '1' to PBP_B19A_UF_YN; each one missing from the list is
        ' flagged.
        Sql = "select qid from pbpb19  where PBP_B19A_UF_YN='1'"

        Using RDr = Transaction.OpenRecordset(Sql, PBPDataConn, Nothing)

            With RDr
                If .Tables("BASE").Rows.Count > 0 Then

                    For I = 0 To .Tables("BASE").Rows.Count - 1
                        Qid = .Tables("BASE").Rows(I)("qid") & ""

                        ' Membership is a case-sensitive substring search (CompareMethod.Binary)
                        ' of the qid within the quoted list. A hit leaves the plan alone and only
                        ' a miss reaches the update. Example: with Selections "'A1','B2'," and Qid
                        ' "B2", InStr returns 7, so nothing is written.
                        If InStr(Selections, Qid, CompareMethod.Binary) > 0 Then

                        Else

                            'Update status on B19 to 2 
                            Sql = "update pbp set status_b19='2' where qid ='" & Qid & "'"
                            Transaction.TransactionExecute(PBPDataConn, Sql)

                        End If

                    Next

                End If
            End With
        End Using

        'Cleanup2  Update pbp set status_b19='2' (B19) 
        'where B19(1) [Do you offer any additional benefits...] = 1 ("Yes")
        'but VBID(B19) [Select the benefit categories...] does not include SSBCI benefit (code: '6') or Enhancement of/Supplemental Benefit (code: '13b')
        'Note: select package from VBID(B19A) where [Add NMC category P/F/S benefits?] = Yes (Code:1)
        'Note: select package from VBID(B19B) where [Remove NMC category P/F/S benefits?] = Yes (Code:1)

        Selections = ""

        ' Only B19A packages of type '3' count for this check.
        Sql = "select qid from
        (
        select  qid from pbpb19_vbid a where pbp_b19a_package_type = '3'
        )
        group by qid"

        Using RDr = Transaction.OpenRecordset(Sql, VBIDDataConn, Nothing)

            With RDr
                If .Tables("BASE").Rows.Count > 0 Then
                    For I = 0 To .Tables("BASE").Rows.Count - 1
                        ' Selections is reset above, so the second check exempts only plans
                        ' listed here.
                        Selections = Selections & "'" & .Tables("BASE").Rows(I)("qid") & "',"
                    Next
                End If
            End With

        End Using

        ' Plans with '1' in the second position of PBP_B19A_SSBCI_BENDESC are flagged unless they
        ' appear in the type '3' B19A list just built.
        Sql = "select qid from pbpb19  where mid(PBP_B19A_SSBCI_BENDESC,2,1) ='1'"

        Using RDr = Transaction.OpenRecordset(Sql, PBPDataConn, Nothing)

            With RDr
                If .Tables("BASE").Rows.Count > 0 Then

                    For I = 0 To .Tables("BASE").Rows.Count - 1

                        Qid = .Tables("BASE").Rows(I)("qid") & ""

                        ' Same in-memory test as the first check, now against the type '3' B19A
                        ' list.
                        If InStr(Selections, Qid, CompareMethod.Binary) > 0 Then

                        Else

                            'Update status on B19 to 2 
                            Sql = "update pbp set status_b19='2' where qid ='" & Qid & "'"
                            Transaction.TransactionExecute(PBPDataConn, Sql)

                        End If

                    Next

                End If
            End With

        End Using


        Selections = ""

        Sql = "select qid from
        (
        select  qid from pbpb19_4_vbid a where pbp_b19b_package_type = '3'
        )
        group by qid"

        Using RDr = Transaction.OpenRecordset(Sql, VBIDDataConn, Nothing)

            With RDr
                If .Tables("BASE").Rows.Count > 0 Then
                    For I = 0 To .Tables("BASE").Rows.Count - 1
                        ' The list is reset above, so the check on the first character below
                        ' exempts only plans with a B19B type '3' package.
                        Selections = Selections & "'" & .Tables("BASE").Rows(I)("qid") & "',"
                    Next
                End If
            End With

        End Using


        ' This pass tests the first position of PBP_B19A_SSBCI_BENDESC against B19B type '3'
        ' packages. The previous pass tested the second position against B19A packages.
        Sql = "select qid from pbpb19  where mid(PBP_B19A_SSBCI_BENDESC,1,1) ='1'"

        Using RDr = Transaction.OpenRecordset(Sql, PBPDataConn, Nothing)

            With RDr
                If .Tables("BASE").Rows.Count > 0 Then

                    For I = 0 To .Tables("BASE").Rows.Count - 1

                        Qid = .Tables("BASE").Rows(I)("qid") & ""

                        If InStr(Selections, Qid, CompareMethod.Binary) > 0 Then

                        Else

                            'Update status on B19 to 2 
                            Sql = "update pbp set status_b19='2' where qid ='" & Qid & "'"
                            Transaction.TransactionExecute(PBPDataConn, Sql)

                        End If

                    Next

                End If
            End With

        End Using

        'and pbpb19_vbid cost share calculation is empty
        'update pbp status_b19=2

        Sql = "select qid from pbpb19 where 
            (PBP_B19A_REDUCT_COST_YN='1' and PBP_B19A_REDUCT_PACKAGE_NUM is null)
            OR 
            (PBP_B19B_ADD_COST_YN='1' and PBP_B19B_ADD_PACKAGE_NUM is null)"

        ' This check needs no VBID lookup. A plan is flagged when it answered '1' to
        ' PBP_B19A_REDUCT_COST_YN or PBP_B19B_ADD_COST_YN but left the matching package number
        ' null; either condition is enough.
        Using RDr = Transaction.OpenRecordset(Sql, PBPDataConn, Nothing)

            With RDr
                If .Tables("BASE").Rows.Count > 0 Then

                    For I = 0 To .Tables("BASE").Rows.Count - 1
                        Qid = .Tables("BASE").Rows(I)("qid") & ""

                        'Update status on B19 to 2
                        Sql = "update pbp set status_b19='2' where qid ='" & Qid & "'"
                        Transaction.TransactionExecute(PBPDataConn, Sql)

                    Next

                End If
            End With
        End Using

    End Sub
    ''' <summary>
    ''' For each pbpc column named in Sections, removes the "14c7;" code from plans where
    ''' PBP_B7J_BENDESC_YN is not '1' and PBP_B14C_BENDESC_AMO_RAT is not '2'. It sets status_c to
    ''' '2' for each row changed.
    ''' </summary>
    Public Sub CleanupB7jB14c7fromC()

        Dim Sql As String
        ' The column names are separated by semicolons. The split drives one select/update pass
        ' per column, and each name is pasted into the SQL text, so it must be a real pbpc column.
        Dim Sections As String = "PBP_C_OON_NMC_BENDESC_CATS;PBP_C_POS_NMC_BENDESC_SUBCATS"
        Dim Array() As String = Sections.Split(CChar(";"))
        Dim A As Integer

        Dim Section As String = ""
        Dim Qid As String = ""
        Dim data As String = ""

        Dim RDr As System.Data.DataSet

        For A = 0 To Array.Length - 1

            Section = Array(A)

            ' Concatenating '' turns a null flag into an empty string, so plans with the B7J or
            ' B14C answer unset also pass the <> tests. The like pattern matches "14c7;" anywhere
            ' in the list.
            Sql = "select pbpc.qid, " & Section & " from pbpb7_2, pbpc, PBPB14
              where pbpc.qid = PBPB14.qid and pbpc.qid = pbpb7_2.qid and  pbpb7_2.PBP_B7J_BENDESC_YN & '' <> '1' and PBPB14.PBP_B14C_BENDESC_AMO_RAT & '' <> '2' and pbpc." & Section & " like '%14c7;%'"

            RDr = Transaction.OpenRecordset(Sql, PBPDataConn, Nothing)

            Using RDr
                With RDr
                    If .Tables("BASE").Rows.Count > 0 Then
                        For I = 0 To .Tables("BASE").Rows.Count - 1

                            Qid = .Tables("BASE").Rows(I)("qid") & ""
                            data = .Tables("BASE").Rows(I)(Section) & ""

                            'Update status on C to 2
                            Sql = "update pbp set status_c='2' where qid ='" & Qid & "'"
                            Transaction.TransactionExecute(PBPDataConn, Sql)

                            ' Replace removes every occurrence. Example: "7j;14c7;14b;" becomes
                            ' "7j;14b;". A value ending in "14c7" with no trailing semicolon does
                            ' not match the like pattern, so it is never selected.
                            data = data.Replace("14c7;", "")

                            ' The cleaned list overwrites the whole column value, keyed only by
                            ' qid.
                            Sql = "update pbpc set " & Section & "='" & data & "' where qid ='" & Qid & "'"
                            Transaction.TransactionExecute(PBPDataConn, Sql)

                        Next

                    End If

                End With
            End Using

        Next

    End Sub
    ''' <summary>
    ''' Removes "14c7;" in the same way as CleanupB7jB14c7fromC, but from the group-level tables
    ''' PBPC_OON and PBPC_POS, whose rows are identified by qid plus a group number id. Two passes
    ''' run one after the other, each over its own column list, and both reuse the same locals.
    ''' </summary>
    Public Sub CleanupB7jB14c7fromCGroups()

        Dim Sql As String
        Dim Sections As String = "PBP_C_OON_OUT_NMC_BENDESC_CATS"
        Dim Array() As String = Sections.Split(CChar(";"))
        Dim A As Integer

        Dim Section As String = ""
        Dim Qid As String = ""
        Dim data As String = ""

        Dim ProcedureGroupNumberID As String = ""

        For A = 0 To Array.Length - 1

            Section = Array(A)

            ' The group id is selected along with qid so that the update can target the exact row
            ' that matched.
            Sql = "select PBPC_OON.PBP_C_OON_OUTPT_GROUP_NUM_ID,PBPC_OON.qid, " & Section & " from pbpb7_2, PBPC_OON, PBPB14
              where PBPC_OON.qid = PBPB14.qid and PBPC_OON.qid = pbpb7_2.qid and  pbpb7_2.PBP_B7J_BENDESC_YN & '' <> '1' and PBPB14.PBP_B14C_BENDESC_AMO_RAT & '' <> '2' and PBPC_OON." & Section & " like '%14c7;%'"

            Using RDr As DataSet = Transaction.OpenRecordset(Sql, PBPDataConn, Nothing)

                With RDr
                    If .Tables("BASE").Rows.Count > 0 Then
                        For I = 0 To .Tables("BASE").Rows.Count - 1

                            Qid = .Tables("BASE").Rows(I)("qid") & ""
                            ProcedureGroupNumberID = .Tables("BASE").Rows(I)("PBP_C_OON_OUTPT_GROUP_NUM_ID") & ""
                            data = .Tables("BASE").Rows(I)(Section) & ""

                            'Update status on C to 2
                            Sql = "update pbp set status_c='2' where qid ='" & Qid & "'"
                            ' A plan with several matching groups gets this status update once per
                            ' group, always to '2'.
                            Transaction.TransactionExecute(PBPDataConn, Sql)

                            data = data.Replace("14c7;", "")

                            ' Both keys are needed. With qid alone, every group row of the plan
                            ' would receive the cleaned list of this one row.
                            Sql = "update PBPC_OON set " & Section & "='" & data & "' where qid ='" & Qid & "' and PBP_C_OON_OUTPT_GROUP_NUM_ID='" & ProcedureGroupNumberID & "' "
                            Transaction.TransactionExecute(PBPDataConn, Sql)

                        Next

                    End If
                End With
            End Using

        Next

        ' The second pass repeats the logic on PBPC_POS, using its own group id column.
        Sections = "PBP_C_POS_OUTPT_NMC_BENCATS"
        Array = Sections.Split(CChar(";"))


        For A = 0 To Array.Length - 1

            Section = Array(A)

            Sql = "select PBPC_POS.PBP_C_POS_OUTPT_GROUP_NUM_ID,PBPC_POS.qid, " & Section & " from pbpb7_2, PBPC_POS, PBPB14
              where PBPC_POS.qid = PBPB14.qid and PBPC_POS.qid = pbpb7_2.qid and  pbpb7_2.PBP_B7J_BENDESC_YN & '' <> '1' and PBPB14.PBP_B14C_BENDESC_AMO_RAT & '' <> '2' and PBPC_POS." & Section & " like '%14c7;%'"

            Using RDr As DataSet = Transaction.OpenRecordset(Sql, PBPDataConn, Nothing)

                With RDr
                    If .Tables("BASE").Rows.Count > 0 Then
                        For I = 0 To .Tables("BASE").Rows.Count - 1

                            Qid = .Tables("BASE").Rows(I)("qid") & ""
                            ProcedureGroupNumberID = .Tables("BASE").Rows(I)("PBP_C_POS_OUTPT_GROUP_NUM_ID") & ""
                            data = .Tables("BASE").Rows(I)(Section) & ""

                            'Update status on C to 2
                            Sql = "update pbp set status_c='2' where qid ='" & Qid & "'"
                            Transaction.TransactionExecute(PBPDataConn, Sql)

                            data = data.Replace("14c7;", "")

                            ' Same two-key update as the OON pass, here keyed on
                            ' PBP_C_POS_OUTPT_GROUP_NUM_ID.
                            Sql = "update PBPC_POS set " & Section & "='" & data & "' where qid ='" & Qid & "' and PBP_C_POS_OUTPT_GROUP_NUM_ID='" & ProcedureGroupNumberID & "' "
                            Transaction.TransactionExecute(PBPDataConn, Sql)

                        Next

                    End If
                End With
            End Using

        Next

    End Sub
    ''' <summary>
    ''' Runs entirely on VBIDDataConn as set-based statements, with nothing read into memory. It
    ''' first deletes B7 and B14 VBID rows whose plan and group have no B19B package listing the
    ''' matching category. It then nulls fields that do not apply to each package type. No status
    ''' column is set.
    ''' </summary>
    Public Sub CleanupB19()

        Dim Sql As String = ""

        ' Prefixing ';' lets a code at the very start of the list match a pattern that needs a
        ' leading separator. Example: "7f;14b;" becomes ";7f;14b;" and matches '%;7f;%', while
        ' "17f;" becomes ";17f;" and does not. A pbpb7_vbid row survives only if some
        ' pbpb19_4_vbid row for the same qid and group lists 7f or 7b.
        Sql = "delete from pbpb7_vbid a
                where not exists (
                select * from pbpb19_4_vbid b
                where a.qid=b.qid and a.pbp_vbid_group_id=b.pbp_vbid_group_id
                and (';' & PBP_B19B_ADD_NMC_BENDESC_CATS  like '%;7f;%' or ';' & PBP_B19B_ADD_NMC_BENDESC_CATS  like '%;7b;%') 
                )"

        Transaction.TransactionExecute(VBIDDataConn, Sql)

        ' This delete and the next two use plain '%14b;%' or '%14c;%' patterns with no ';' prefix,
        ' so the code matches wherever that text appears. pbpb14_2_vbid and pbpb14_3_vbid both
        ' depend on the same 14c category.
        Sql = "delete from pbpb14_vbid a
                where not exists (
                select * from pbpb19_4_vbid b
                where a.qid=b.qid and a.pbp_vbid_group_id=b.pbp_vbid_group_id
                and (PBP_B19B_ADD_NMC_BENDESC_CATS  like '%14b;%'    )
                )"

        Transaction.TransactionExecute(VBIDDataConn, Sql)

        Sql = "delete from pbpb14_2_vbid a
                where not exists (
                select * from pbpb19_4_vbid b
                where a.qid=b.qid and a.pbp_vbid_group_id=b.pbp_vbid_group_id
                and (   PBP_B19B_ADD_NMC_BENDESC_CATS  like '%14c;%'  )
                )"

        Transaction.TransactionExecute(VBIDDataConn, Sql)

        Sql = "delete from pbpb14_3_vbid a
                where not exists (
                select * from pbpb19_4_vbid b
                where a.qid=b.qid and a.pbp_vbid_group_id=b.pbp_vbid_group_id
                and (   PBP_B19B_ADD_NMC_BENDESC_CATS  like '%14c;%'  )
                )"

        Transaction.TransactionExecute(VBIDDataConn, Sql)

        ' Joins PBPB19_3_VBID to PBPB19_VBID on qid and group id and nulls PBP_B19A_ENR_ENG_VBID
        ' where the package type is '2' or '3'. The not-null test limits the write to rows that
        ' still hold a value.
        Sql = "update PBPB19_3_VBID a, PBPB19_VBID b set PBP_B19A_ENR_ENG_VBID=null
                where ( b.PBP_B19A_PACKAGE_TYPE='3' OR PBP_B19A_PACKAGE_TYPE='2') and 
                PBP_B19A_ENR_ENG_VBID is not null
                and a.qid=b.qid and a.pbp_vbid_group_id=b.pbp_vbid_group_id"

        Transaction.TransactionExecute(VBIDDataConn, Sql)

        ' These state fields are cleared on type '1' and '3' packages, so they remain only on
        ' packages of other types, such as '2'. The OR list limits the update to rows that still
        ' hold at least one value.
        Sql = "update pbpb19_vbid set 
                PBP_B19A_STATES_EHC_UF=null,
                PBP_B19A_STATES_UF_ALL_YN=null,
                PBP_B19A_STATES_UF_CMB_YN=null,
                PBP_B19A_STATES_UF_OTHER1=null,
                PBP_B19A_STATES_UF_OTHER2=null,
                PBP_B19A_STATES_UF_OTHER3=null,
                PBP_B19A_STATES_UF_OTHER4=null,
                PBP_B19A_STATES_UF_OTHER5=null
                where PBP_B19A_PACKAGE_TYPE in ('1','3') and 
                (PBP_B19A_STATES_EHC_UF is not null
                OR PBP_B19A_STATES_UF_ALL_YN is not null
                OR PBP_B19A_STATES_UF_CMB_YN is not null
                OR PBP_B19A_STATES_UF_OTHER1 is not null
                OR PBP_B19A_STATES_UF_OTHER2 is not null
                OR PBP_B19A_STATES_UF_OTHER3 is not null
                OR PBP_B19A_STATES_UF_OTHER4 is not null
                OR PBP_B19A_STATES_UF_OTHER5 is not null)"

        Transaction.TransactionExecute(VBIDDataConn, Sql)

        Sql = "update pbpb19_4_vbid set 
                PBP_B19B_STATES_EHC_UF=null,
                PBP_B19B_STATES_UF_ALL_YN=null,
                PBP_B19B_STATES_UF_CMB_YN=null,
                PBP_B19B_STATES_UF_OTHER1=null,
                PBP_B19B_STATES_UF_OTHER2=null,
                PBP_B19B_STATES_UF_OTHER3=null,
                PBP_B19B_STATES_UF_OTHER4=null,
                PBP_B19B_STATES_UF_OTHER5=null
                where PBP_B19B_PACKAGE_TYPE in ('1','3') and 
                (PBP_B19B_STATES_EHC_UF is not null
                OR PBP_B19B_STATES_UF_ALL_YN is not null
                OR PBP_B19B_STATES_UF_CMB_YN is not null
                OR PBP_B19B_STATES_UF_OTHER1 is not null
                OR PBP_B19B_STATES_UF_OTHER2 is not null
                OR PBP_B19B_STATES_UF_OTHER3 is not null
                OR PBP_B19B_STATES_UF_OTHER4 is not null
                OR PBP_B19B_STATES_UF_OTHER5 is not null)"

        Transaction.TransactionExecute(VBIDDataConn, Sql)


        ' The B19A SSBCI state fields live in pbpb19_2_vbid, so the package type comes from
        ' PBPB19_VBID through the qid and group join. They are cleared on types '1' and '2' and
        ' remain on other types, such as '3'.
        Sql = "update pbpb19_2_vbid a, PBPB19_VBID b set 
                PBP_B19A_STATES_EHC_SSBCI=null,
                PBP_B19A_STATES_SSBCI_OTHER1=null,
                PBP_B19A_STATES_SSBCI_OTHER2=null,
                PBP_B19A_STATES_SSBCI_OTHER3=null,
                PBP_B19A_STATES_SSBCI_OTHER4=null,
                PBP_B19A_STATES_SSBCI_OTHER5=null
                where PBP_B19A_PACKAGE_TYPE in ('1','2') and 
                a.qid=b.qid and a.pbp_vbid_group_id=b.pbp_vbid_group_id and 
                (PBP_B19A_STATES_EHC_SSBCI is not null
                OR PBP_B19A_STATES_SSBCI_OTHER1 is not null
                OR PBP_B19A_STATES_SSBCI_OTHER2 is not null
                OR PBP_B19A_STATES_SSBCI_OTHER3 is not null
                OR PBP_B19A_STATES_SSBCI_OTHER4 is not null
                OR PBP_B19A_STATES_SSBCI_OTHER5 is not null)"

        Transaction.TransactionExecute(VBIDDataConn, Sql)

        ' For B19B, the package type and the SSBCI fields share pbpb19_4_vbid, so no join is
        ' needed.
        Sql = "update pbpb19_4_vbid a set 
                PBP_B19B_STATES_EHC_SSBCI=null,
                PBP_B19B_STATES_SSBCI_OTHER1=null,
                PBP_B19B_STATES_SSBCI_OTHER2=null,
                PBP_B19B_STATES_SSBCI_OTHER3=null,
                PBP_B19B_STATES_SSBCI_OTHER4=null,
                PBP_B19B_STATES_SSBCI_OTHER5=null
                where PBP_B19B_PACKAGE_TYPE in ('1','2') and 
                (PBP_B19B_STATES_EHC_SSBCI is not null
                OR PBP_B19B_STATES_SSBCI_OTHER1 is not null
                OR PBP_B19B_STATES_SSBCI_OTHER2 is not null
                OR PBP_B19B_STATES_SSBCI_OTHER3 is not null
                OR PBP_B19B_STATES_SSBCI_OTHER4 is not null
                OR PBP_B19B_STATES_SSBCI_OTHER5 is not null)"

        Transaction.TransactionExecute(VBIDDataConn, Sql)


        ' These fields are cleared on types '2' and '3'. Across the updates in this Sub, each
        ' field group keeps values on a different type: the UF fields are cleared from 1 and 3,
        ' the SSBCI fields from 1 and 2, and these from 2 and 3.
        Sql = "update pbpb19_vbid set PBP_B19A_STATES_EHC_VBD=null ,
                PBP_B19A_TM_VBID=null,
                PBP_B19A_ALL_DIS_YN=null,
                PBP_B19A_CMB_DIS_YN=null,
                PBP_B19A_LIS_VBID=null,
                PBP_B19A_ENR_TAR_VBID=null
                where PBP_B19A_PACKAGE_TYPE IN ('2','3') and (PBP_B19A_STATES_EHC_VBD is not null
                OR PBP_B19A_TM_VBID is not null
                OR PBP_B19A_ALL_DIS_YN is not null
                OR PBP_B19A_CMB_DIS_YN is not null
                OR PBP_B19A_LIS_VBID is not null
                OR PBP_B19A_ENR_TAR_VBID is not null
                )"

        Transaction.TransactionExecute(VBIDDataConn, Sql)

        ' Unlike the B19A update above, this statement also nulls the enrollment-engagement field.
        ' Its B19A counterpart was cleared earlier through the PBPB19_3_VBID join.
        Sql = "update pbpb19_4_vbid set PBP_B19B_STATES_EHC_VBD=null,
                PBP_B19B_TM_VBID=null,
                PBP_B19B_ALL_DIS_YN=null,
                PBP_B19B_CMB_DIS_YN=null,
                PBP_B19B_LIS_VBID=null,
                PBP_B19B_ENR_TAR_VBID=null,
                PBP_B19B_ENR_ENG_VBID=null
                where PBP_B19B_PACKAGE_TYPE in ('2','3') and (PBP_B19B_STATES_EHC_VBD is not null
                OR PBP_B19B_TM_VBID is not null
                OR PBP_B19B_ALL_DIS_YN is not null
                OR PBP_B19B_CMB_DIS_YN is not null
                OR PBP_B19B_LIS_VBID is not null
                OR PBP_B19B_ENR_TAR_VBID is not null
                OR PBP_B19B_ENR_ENG_VBID is not null
                )"

        Transaction.TransactionExecute(VBIDDataConn, Sql)

    End Sub

End Module
