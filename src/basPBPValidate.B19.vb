' Validates the B19 package data for the plan in de_public.public_de_qid. It reads plan answers
' through de_public.public_de_dataconn and package rows through VBIDDataConn. It first deletes or
' resets package data that the B19 answers no longer support, then runs the cleanup routines. Next
' it compares per-type package counts with the flags from SetB19TypeBools, and checks notes,
' disease-state and prerequisite selections for each package. Finally it hands off to the other
' B19 validators in a fixed order. Every finding goes through Fill_Warn_Array into
' ErrorCollection, and exceptions end in message boxes tagged 19-1 (inner block) or 19-2 (outer
' block).
Imports PBP2022.Share
Imports PBP2022.basPBPDataIntegrity

Partial Module basPBPValidate
#Region "B19 VALIDATIONS"

    ''' <summary>
    ''' Appends warnings for B19 to ErrorCollection, with locvars passed through to Fill_Warn_Array.
    ''' An exception in the first block only shows message 19-1, and the later validators still run.
    ''' An exception after that block shows 19-2 and skips whatever follows it.
    ''' </summary>
    Private Sub ValidateB19(section As String, ByRef locvars As Collection, ByRef ErrorCollection As Collection)
        Dim vbidYN As Boolean
        Dim sbcRedBenefitsUFYN As Boolean
        Dim ssbciYN As Boolean
        Dim ssbciYN_A As Boolean

        Try
            ' Supplies the four flags read by the count checks and by the package-info calls after
            ' the inner block. A flag this call does not set stays False.
            SetB19TypeBools(vbidYN, sbcRedBenefitsUFYN, ssbciYN, ssbciYN_A)

            Try

                'Delete IDs if UF/VBD was changed to 2.
                Dim ssbciBenDesc As String = ""
                ' Removal flags come from the SSBCI benefit description. Position 2 governs the
                ' 19A packages and position 1 governs the 19B packages.
                Dim ssbciYN_A_Remove As Boolean = False
                Dim ssbciYN_B_Remove As Boolean = False

                Dim sql As String = $"select PBP_B19A_UF_YN, PBP_B19A_VBD_YN, PBP_B19A_SSBCI_YN, PBP_B19A_SSBCI_BENDESC
                        from pbpb19 where qid= '{de_public.public_de_qid}'"
                Using ds As DataSet = OpenRecordset(sql, de_public.public_de_dataconn)

                    'if UF/VBD 2, Delete VBID IDs.
                    If ds.Tables("BASE").Rows.Count > 0 Then
                        ' Concatenating "" turns a DBNull column into an empty string, so the
                        ' comparisons below never see DBNull.
                        ssbciBenDesc = ds.Tables("BASE").Rows(0)("PBP_B19A_SSBCI_BENDESC") & ""
                        If ssbciBenDesc <> vbNullString Then
                            If Mid(ssbciBenDesc, 2, 1) = "1" Then ssbciYN_A_Remove = True
                            If Mid(ssbciBenDesc, 1, 1) = "1" Then ssbciYN_B_Remove = True
                        End If
                        ' 19A packages are deleted when UF is "2", VBD is "2" or blank, and either
                        ' SSBCI is "2" or description position 2 is not "1". Example: UF "2", VBD
                        ' blank, SSBCI "1", description "01". Here position 2 is "1", so the 19A
                        ' packages are kept, while the next test deletes the 19B packages because
                        ' position 1 is "0".
                        If (ds.Tables("BASE").Rows(0)("PBP_B19A_UF_YN") & "" = "2" And (ds.Tables("BASE").Rows(0)("PBP_B19A_VBD_YN") & "" = "2" Or ds.Tables("BASE").Rows(0)("PBP_B19A_VBD_YN") & "" = vbNullString)) And (ds.Tables("BASE").Rows(0)("PBP_B19A_SSBCI_YN") & "" = "2" Or ssbciYN_A_Remove = False) Then
                            DeleteAllVBIDPackages("19A", de_public.public_de_qid, v.PBP_VBID_GROUP_ID)
                        End If
                        ' Same test as for 19A, but the SSBCI escape uses description position 1
                        ' (ssbciYN_B_Remove) to decide about the 19B packages.
                        If (ds.Tables("BASE").Rows(0)("PBP_B19A_UF_YN") & "" = "2" And (ds.Tables("BASE").Rows(0)("PBP_B19A_VBD_YN") & "" = "2" Or ds.Tables("BASE").Rows(0)("PBP_B19A_VBD_YN") & "" = vbNullString)) And (ds.Tables("BASE").Rows(0)("PBP_B19A_SSBCI_YN") & "" = "2" Or ssbciYN_B_Remove = False) Then
                            DeleteAllVBIDPackages("19B", de_public.public_de_qid, v.PBP_VBID_GROUP_ID)
                        End If
                    End If
                End Using

                ' A stored 19a package count with no matching rows in pbpb19_vbid is treated as
                ' stale.
                sql = $"select qid
                        from pbpb19 a where qid= '{de_public.public_de_qid}'
                        and (PBP_B19A_REDUCT_PACKAGE_NUM is not null)"
                Using ds As DataSet = OpenRecordset(sql, de_public.public_de_dataconn)
                    If ds.Tables("BASE").Rows.Count > 0 Then
                        sql = $"select qid
                        from pbpb19_vbid a where qid= '{de_public.public_de_qid}'"
                        Using ds2 As DataSet = OpenRecordset(sql, VBIDDataConn)
                            If ds2.Tables("BASE").Rows.Count <= 0 Then
                                ' Clears the stale count through PBPDataConn and then warns. For
                                ' example, a count of 2 with zero 19a package rows becomes null,
                                ' and the user is told to enter the missing packages.
                                TransactionExecute(PBPDataConn, "UPDATE PBPB19 set PBP_B19A_REDUCT_PACKAGE_NUM=null where qid='" & de_public.public_de_qid & "'")
                                Fill_Warn_Array(
                                    locvars,
                                    v.PBP_B19A_REDUCT_PACKAGE_NUM,
                                    "19a packages are missing.  You must enter data for the number of 19a packages you have indicated exist.",
                                    errormsgtype,
                                    ErrorCollection
                                )
                            End If
                        End Using
                    End If
                End Using

                ' Same stale-count check for 19b, using PBP_B19B_ADD_PACKAGE_NUM against
                ' pbpb19_4_vbid.
                sql = $"select qid
                        from pbpb19 a where qid= '{de_public.public_de_qid}'
                        and (PBP_B19B_ADD_PACKAGE_NUM is not null )"
                Using ds As DataSet = OpenRecordset(sql, de_public.public_de_dataconn)
                    If ds.Tables("BASE").Rows.Count > 0 Then

                        sql = $"select qid
                        from pbpb19_4_vbid a where qid= '{de_public.public_de_qid}'"
                        Using ds2 As DataSet = OpenRecordset(sql, VBIDDataConn)
                            If ds2.Tables("BASE").Rows.Count <= 0 Then
                                ' Nulls the 19b count when no 19b package rows exist, then raises
                                ' the 19b warning.
                                TransactionExecute(PBPDataConn, "UPDATE PBPB19 set PBP_B19B_ADD_PACKAGE_NUM=null where qid='" & de_public.public_de_qid & "'")
                                Fill_Warn_Array(
                                    locvars,
                                    v.PBP_B19B_ADD_PACKAGE_NUM,
                                    "19b packages are missing.  You must enter data for the number of 19b packages you have indicated exist.",
                                    errormsgtype,
                                    ErrorCollection
                                )
                            End If
                        End Using
                    End If
                End Using

                ' The cleanup routines run after the deletions and resets above and before the
                ' counting query, so the counts reflect the tables as these routines leave them.
                CleanupB19()
                CleanupB13i()
                CleanupB19abfromD()
                CleanupB19bfromD_RICSandCombined()

                ' Counts packages by type: 1 as vbid, 2 as uf, and 3 split into ssc for 19a and
                ' ssa for 19b. The 'A'/'B' suffix on qid keeps a 19a and a 19b package with the
                ' same group ID distinct inside each union. For example, group 1 of type 1 in both
                ' tables counts as 2, not 1.
                sql = $"select 'vbid' as [type], count(*) as cnt from (
                                        select (qid & 'A') as qidz, pbp_vbid_group_id from pbpb19_vbid where qid = '{de_public.public_de_qid}' and pbp_b19a_package_type = '1'
                                        union
                                        select (qid & 'B') as qidz, pbp_vbid_group_id from pbpb19_4_vbid where qid = '{de_public.public_de_qid}' and pbp_b19b_package_type = '1')
                                    union
                                    select 'uf' as [type], count(*) as cnt from (
                                        select (qid & 'A') as qidz, pbp_vbid_group_id from pbpb19_vbid where qid = '{de_public.public_de_qid}' and pbp_b19a_package_type = '2'
                                        union
                                        select (qid & 'B') as qidz, pbp_vbid_group_id from pbpb19_4_vbid where qid = '{de_public.public_de_qid}' and pbp_b19b_package_type = '2')
                                    union
                                    select 'ssc' as [type], count(*) as cnt from (
                                        select (qid & 'A') as qidz, pbp_vbid_group_id from pbpb19_vbid where qid = '{de_public.public_de_qid}' and pbp_b19a_package_type = '3'
                                        )
                                  union
                                    select 'ssa' as [type], count(*) as cnt from (
                                        select (qid & 'B') as qidz, pbp_vbid_group_id from pbpb19_4_vbid where qid = '{de_public.public_de_qid}' and pbp_b19b_package_type = '3'
                                        )"

                Dim dsB19a As DataSet = OpenRecordset(sql, VBIDDataConn)

                'save off counts

                Dim vbidCount As Integer = 0
                Dim ufCount As Integer = 0
                Dim sscCount As Integer = 0
                Dim ssaCount As Integer = 0

                Dim dr As DataRow = Nothing

                ' Each count(*) select yields exactly one row, and the four rows differ by type,
                ' so the union never removes any of them. Each lookup therefore finds a row, with
                ' cnt 0 when no package matches.
                dr = (From obj As DataRow In dsB19a.Tables(0).Rows Where obj("type") = "vbid").FirstOrDefault
                vbidCount = Val(dr("cnt").ToString)

                'If vbid = 1 then vbd=1
                If ScreensetRecordSets("PBP").zdatatable.rows(0).item("PBP_A_VBID_INDICATOR") & "" = "1" Then

                    Dim x As String = vbNullString


                    If x <> vbNullString Then
                        If Mid(x, 2, 1) = "1" Then
                            If vbidYN = True Then
                                If vbidCount < 1 Then
                                    Fill_Warn_Array(locvars, , "VBID Plans must offer at least 1 VBID package In 19a Or 19b when 'Value-Based Design Flexibilities by Condition or Socioeconomic Status' is selected as other interventions they have been approved by CMMI to offer.", errormsgtype, ErrorCollection)
                                End If
                            End If
                        End If
                    End If
                Else
                    ' The other branch covers plans whose PBP_A_VBID_INDICATOR is not "1". For
                    ' those, any type-1 package is reported when vbidYN is False.
                    If vbidYN = False Then
                        If vbidCount > 0 Then
                            Fill_Warn_Array(locvars, , "A VBID package exists In 19a Or 19b. The Plan Is Not indicated In HPMS To be VBID type plan.", errormsgtype, ErrorCollection)
                        End If
                    End If
                End If

                dr = (From obj As DataRow In dsB19a.Tables(0).Rows Where obj("type") = "uf").FirstOrDefault
                ufCount = Val(dr("cnt").ToString)
                ' A UF flag requires at least one type-2 package across 19a and 19b. Without the
                ' flag, any type-2 package is reported.
                If sbcRedBenefitsUFYN = True Then
                    If (Val(ufCount.ToString) < 1) Then
                        Fill_Warn_Array(locvars, , "Plans having indicated an MA Uniformity Flexibility benefit In B19 must offer at least 1 Uniformity Flexibility package In 19a Or 19b.", errormsgtype, ErrorCollection)
                    End If
                Else
                    If Val(ufCount.ToString) > 0 Then
                        Fill_Warn_Array(locvars, , "A Uniformity Flexibility package exists In 19a Or 19b. The Plan Is Not indicated As having MA Uniformity Flexibility benefits.", errormsgtype, ErrorCollection)
                    End If
                End If

                dr = (From obj As DataRow In dsB19a.Tables(0).Rows Where obj("type") = "ssc").FirstOrDefault
                sscCount = Val(dr("cnt").ToString)
                ' With ssbciYN set, 19a must hold exactly one type-3 package, so a count of 0 and
                ' a count of 2 each raise a different warning. Without the flag, any 19a type-3
                ' package is reported.
                If ssbciYN = True Then
                    If Val(sscCount.ToString) < 1 Then
                        Fill_Warn_Array(locvars, , "Plans having indicated Special Supplemental Benefits For the Chronically Ill In B19 must offer 1 (And only one) SSBCI package In 19a.", errormsgtype, ErrorCollection)
                    End If
                    If Val(sscCount.ToString) > 1 Then
                        Fill_Warn_Array(locvars, , "Plans having indicated Special Supplemental Benefits For the Chronically Ill In B19 can only offer 1 SSBCI package In 19a.", errormsgtype, ErrorCollection)
                    End If
                Else
                    If Val(sscCount.ToString) > 0 Then
                        Fill_Warn_Array(locvars, , "A SSBCI package exists In 19a. The Plan Is Not indicated As having  Special Supplemental Benefits For the Chronically Ill benefits In 19a.", errormsgtype, ErrorCollection)
                    End If
                End If

                dr = (From obj As DataRow In dsB19a.Tables(0).Rows Where obj("type") = "ssa").FirstOrDefault
                ssaCount = Val(dr("cnt").ToString)
                ' The same exactly-one rule applied to 19b type-3 packages, driven by ssbciYN_A.
                If ssbciYN_A = True Then
                    If Val(ssaCount.ToString) < 1 Then
                        Fill_Warn_Array(locvars, , "Plans having indicated Special Supplemental Benefits For the Chronically Ill In B19 must offer 1 (And only one) SSBCI package In 19b.", errormsgtype, ErrorCollection)
                    End If
                    If Val(ssaCount.ToString) > 1 Then
                        Fill_Warn_Array(locvars, , "Plans having indicated Special Supplemental Benefits For the Chronically Ill In B19 can only offer 1 SSBCI package In 19b.", errormsgtype, ErrorCollection)
                    End If
                Else
                    If Val(ssaCount.ToString) > 0 Then
                        Fill_Warn_Array(locvars, , "A SSBCI package exists In 19b. The Plan Is Not indicated As having  Special Supplemental Benefits For the Chronically Ill benefits In 19b.", errormsgtype, ErrorCollection)
                    End If
                End If

                ' Builds one row per package with its type, both state-flag strings, its notes and
                ' a section tag. 19a notes come from PBPB19_3_VBID through an inner join, so a 19a
                ' package without a row there does not appear. Rows are ordered by section, then
                ' by the numeric value of the group ID, so "10" sorts after "2".
                sql = $"Select * from 
                        (
                        select a.*, b.notesfield, '19a' as [section] 
                        from 
                            (
                                select QID, PBP_VBID_GROUP_ID, PBP_B19A_PACKAGE_TYPE as [type], PBP_B19A_STATES_EHC_VBD as vbidstates, PBP_B19A_STATES_EHC_UF as ufstates 
                                from PBPB19_VBID where QID = '{de_public.public_de_qid}'
                                ) a
                                inner join
                                (
                                select QID, PBP_VBID_GROUP_ID, PBP_B19A_NOTES as notesfield 
                                from PBPB19_3_VBID 
                                where QID = '{de_public.public_de_qid}'
                                ) b
                                on a.qid = b.qid and a.PBP_VBID_GROUP_ID = b.PBP_VBID_GROUP_ID
                            union
                                select QID, PBP_VBID_GROUP_ID, PBP_B19B_PACKAGE_TYPE as [type], PBP_B19B_STATES_EHC_VBD as vbidstates, PBP_B19B_STATES_EHC_UF as ufstates, PBP_B19B_NOTES as notesfield,'19b' as [section] 
                                from PBPB19_4_VBID where QID = '{de_public.public_de_qid}'
                        )
                        order by [section], val(PBP_VBID_GROUP_ID)"

                dsB19a = OpenRecordset(sql, VBIDDataConn)
                If dsB19a.Tables(0).Rows.Count > 0 Then
                    Dim pkgTypeStr As String = ""
                    Dim pkgType As v
                    Dim pkgID As String = ""
                    Dim dst_state_val As String = ""
                    For Each tr As DataRow In dsB19a.Tables(0).Rows

                        pkgTypeStr = UCase(tr("section").ToString)

                        ' The uppercased section tag selects the notes variable, giving
                        ' PBP_B19A_NOTES or PBP_B19B_NOTES. Warnings are attached to that variable
                        ' and labelled like "19a - Package 3".
                        pkgType = eVar($"PBP_B{pkgTypeStr}_NOTES")
                        pkgID = tr("PBP_VBID_GROUP_ID").ToString

                        ' Type 1 is the VBID package type used in the counts above. It needs a
                        ' note only when position 1 or position 8 of the VBD state flags is "1".
                        If tr("type").ToString = "1" Then
                            dst_state_val = tr("vbidstates").ToString
                            'Just need to check the "other" field if that is blank and CMS-approved disease state is "other".  If so, a note is required for that pkg ID
                            If tr("notesfield").ToString = vbNullString Then
                                If Not String.IsNullOrEmpty(dst_state_val) Then
                                    ' Both position tests run independently, so one package with a
                                    ' blank note can produce two warnings.
                                    If Mid(dst_state_val, 1, 1) = "1" Then 'other disease = 1
                                        Fill_Warn_Array(
                                            locvars,
                                            pkgType,
                                            "A note is required if ""Other CMS-Approved Disease State"" is selected as an applicable disease state.",
                                            errormsgtype,
                                            ErrorCollection,
                                            $"{LCase(pkgTypeStr)} - Package {pkgID}"
                                            )
                                    End If
                                    If Mid(dst_state_val, 8, 1) = "1" Then ' character 8 = mood disorder =1
                                        Fill_Warn_Array(
                                            locvars,
                                            pkgType,
                                            "A note is required if ""Mood Disorders"" is selected as an applicable disease state.",
                                            errormsgtype,
                                            ErrorCollection,
                                            $"{LCase(pkgTypeStr)} - Package {pkgID}"
                                            )
                                    End If
                                End If
                            End If

                        ElseIf tr("type").ToString = "2" Or tr("type").ToString = "3" Then '2 or 3 are UF or SSC.  Check the UF field
                            ' UF packages (type 2) and SSBCI packages (type 3) both take their
                            ' state flags from the UF states column. A blank note warns for either
                            ' type, with wording chosen by type.
                            dst_state_val = tr("ufstates").ToString
                            If tr("notesfield").ToString = vbNullString Then
                                If tr("type").ToString = "2" Then
                                    Fill_Warn_Array(
                                        locvars,
                                        pkgType,
                                        "A note is required for Uniformity Flexibility packages.",
                                        errormsgtype,
                                        ErrorCollection,
                                        $"{LCase(pkgTypeStr)} - Package {pkgID}"
                                        )
                                Else
                                    Fill_Warn_Array(
                                        locvars,
                                        pkgType,
                                        "A note is required for SSBCI packages.",
                                        errormsgtype,
                                        ErrorCollection,
                                        $"{LCase(pkgTypeStr)} - Package {pkgID}"
                                        )
                                End If
                            End If

                            ' The state check is independent of the note check, so it also runs on
                            ' packages that have notes.
                            If Not String.IsNullOrEmpty(dst_state_val) Then
                                ' Joins the last four flags with the first flag. Any "01" in that
                                ' sequence means a later flag is set after an unset one, so the
                                ' flags must read as a run of "1"s followed by "0"s. Example:
                                ' "0000010001" gives "0001" & "0" = "00010", which warns. A string
                                ' shorter than four characters gives Mid a start position of zero
                                ' or less, which raises an error that ends at the 19-1 handler.
                                Dim test = Mid(dst_state_val, dst_state_val.Length - 3) & Mid(dst_state_val, 1, 1)
                                If test.Contains("01") Then
                                    ' This warning is attached to the STATES_EHC_UF variable of
                                    ' the section rather than to the notes variable.
                                    Fill_Warn_Array(
                                        locvars,
                                        eVar($"PBP_B{pkgTypeStr}_STATES_EHC_UF"),
                                        "Please fill out the ""Other"" disease states in sequential order.",
                                        errormsgtype,
                                        ErrorCollection,
                                        $"{LCase(pkgTypeStr)} - Package {pkgID}"
                                        )
                                End If
                            End If
                        End If

                    Next
                End If

                'Prerequisites selection cannot be "other"
                sql = $"select * from (select qid, pbp_vbid_group_id, PBP_B19A_REDUCT_PREREQ as [prereq], '19a' as [section] from pbpb19_vbid where qid = '{de_public.public_de_qid}' and (PBP_B19A_PACKAGE_TYPE = '2' or PBP_B19A_PACKAGE_TYPE = '3') 
                                union 
                                select qid, pbp_vbid_group_id, PBP_B19B_ADD_PREREQ as [prereq], '19b' as [section] from pbpb19_4_vbid where qid = '{de_public.public_de_qid}' and (PBP_B19B_PACKAGE_TYPE = '2' or PBP_B19B_PACKAGE_TYPE = '3')) order by [section]"

                ' Only type-2 and type-3 packages are checked. In each section's prerequisite
                ' string, a "1" in position 1 triggers the warning that "Other, Describe" cannot
                ' be selected.
                dsB19a = OpenRecordset(sql, VBIDDataConn)
                If dsB19a.Tables(0).Rows.Count > 0 Then
                    Dim warningMsg As String = "Uniformity Flexibility/SSBCI packages cannot select ""Other, Describe"" as a prerequisite."

                    For Each tr As DataRow In dsB19a.Tables(0).Rows
                        If tr("prereq").ToString <> vbNullString Then
                            If Mid(tr("prereq").ToString, 1, 1) = "1" Then
                                Dim pkgID As String = tr("pbp_vbid_group_id").ToString
                                ' The section tag decides which prerequisite variable the warning
                                ' is attached to: the 19a reduction variable or the 19b addition
                                ' variable.
                                Select Case tr("section").ToString
                                    Case "19a"
                                        Fill_Warn_Array(
                                            locvars,
                                            v.PBP_B19A_REDUCT_PREREQ,
                                            warningMsg,
                                            errormsgtype,
                                            ErrorCollection,
                                            $"19a - Package {pkgID}"
                                            )
                                    Case "19b"
                                        Fill_Warn_Array(
                                            locvars,
                                            v.PBP_B19B_ADD_PREREQ,
                                            warningMsg,
                                            errormsgtype,
                                            ErrorCollection,
                                            $"19b - Package {pkgID}"
                                            )
                                End Select

                            End If
                        End If
                    Next
                End If

                'Special Supp Benefits and combined UF/SSBCI packages that use Value=-Based Design (vbd)
                sql = $"Select {v.PBP_VBID_GROUP_ID.ToString}, {v.PBP_B14C_BENDESC_EHC.ToString}, {v.PBP_B14C_MAXPLAN_EHC.ToString},{v.PBP_B14C_MAXENR_EHC.ToString}, {v.PBP_B14C_COINS_EHC.ToString}, {v.PBP_B14C_COPAY_EHC.ToString} 
                            from PBPB14_2_VBID 
                            where {v.PBP_VBID_GROUP_ID.ToString} in 
                            (
                                select {v.PBP_VBID_GROUP_ID.ToString} from PBPB19_4_VBID where QID = '{de_public.public_de_qid}' and {v.PBP_B19B_PACKAGE_TYPE.ToString} IN ('2','3')
                            ) 
                            and qid = '{de_public.public_de_qid}'"

                ' The query takes the 14c columns for 19b packages of type 2 or 3 from
                ' PBPB14_2_VBID. The column names come from the ToString of v members, so they
                ' follow those member names. The group ID is selected first, which is why the
                ' column loop starts at index 1.
                dsB19a = OpenRecordset(sql, VBIDDataConn)
                If dsB19a.Tables(0).Rows.Count > 0 Then
                    Dim pkgID As String = ""
                    Dim colName As String = ""
                    Dim colValue As String = ""
                    For Each tr As DataRow In dsB19a.Tables(0).Rows
                        pkgID = tr.Item(v.PBP_VBID_GROUP_ID.ToString).ToString
                        For i As Integer = 1 To tr.Table.Columns.Count - 1
                            colName = tr.Table.Columns(i).ColumnName
                            If tr.Item(colName).ToString <> vbNullString Then
                                colValue = tr.Item(colName).ToString
                            End If
                        Next
                    Next
                End If

            Catch ex As Exception
                ' Reports a failure in the package checks above and then continues, so the
                ' validators below still run.
                MsgBox("Error in ValidateB19 Exit Validations. ID:  19-1")
            End Try

            ' The first argument is True only for MMP plans that have UF or either SSBCI flag set.
            ' The 19B call further down uses the UF flag alone.
            ValidateB19PackageInfoSelections((isMMP(de_public.plan_type) AndAlso (sbcRedBenefitsUFYN Or ssbciYN_A Or ssbciYN)), "19A", locvars, ErrorCollection)

            Dim hip_hi As String = Nothing
            ' The pbpB15 answer is cached under key "3268" in the VARVALUE cache. On a cache miss
            ' it is read and stored. If no pbpB15 row exists, hip_hi stays Nothing and nothing is
            ' cached, so the next validation queries again.
            If publicData.Contains(CacheLookup.VARVALUE, "3268") Then
                hip_hi = publicData(CacheLookup.VARVALUE)(3268)
            Else
                ' This query takes its QID from GetValidateValue("QID"), whereas the queries above
                ' use de_public.public_de_qid.
                Using ds As DataSet = OpenRecordset($"select MRX_B_HI_YN  from pbpB15 where QID = '{GetValidateValue("QID")}'", de_public.public_de_dataconn)
                    If ds.Tables("BASE").Rows.Count > 0 Then
                        hip_hi = Trim(ds.Tables("BASE").Rows(0)("MRX_B_HI_YN") & "")
                        publicData.Add(hip_hi, CacheLookup.VARVALUE, "3268")
                    End If
                End Using
            End If

            'validate B19 section
            ValidateB19ACategorySections(locvars, ErrorCollection)


            'validate B19 as Part C package benefits as we edit sections
            ValidateB19_PartCBenefits("B19A", "PBP_B19A_RED_NMC_BENDESC_CATS", locvars, ErrorCollection, hip_hi)

            ' The Part C benefit checks and the cost-sharing checks for 19A run before the
            ' sub-specialist note check, so their warnings come earlier in ErrorCollection.
            ValidateB19a_PartCBenefits_CostSharing("B19A", locvars, ErrorCollection)

            'make sure that if "other" is selected in B19 sub-specialist picklists that require a note, it exists.
            Using ds_b19 As DataSet = OpenRecordset($"SELECT PBP_VBID_GROUP_ID, PBP_B19A_SPECIAL_COINS_CATS, PBP_B19A_SPECIAL_DEDUCT_CATS, PBP_B19A_SPECIAL_COPAY_CATS, PBP_B19A_NOTES FROM PBPB19_3_VBID where QID = '{de_public.public_de_qid}' order by val(PBP_VBID_GROUP_ID)", VBIDDataConn)
                Dim dt_b19 As DataTable = ds_b19.Tables(0)

                If dt_b19.Rows.Count > 0 Then
                    For i As Integer = 0 To dt_b19.Rows.Count - 1
                        ' CInt of a blank or non-numeric group ID raises an error. That error is
                        ' caught by the 19-2 handler, which skips every check after this point.
                        Dim pkgID As Integer = CInt(dt_b19.Rows(i)("PBP_VBID_GROUP_ID") & "")
                        ' A note is required when the notes are blank and any of the three
                        ' sub-specialist category strings contains "000", which this check treats
                        ' as an "Other" selection. All three strings are tested on every row.
                        If dt_b19.Rows(i)("PBP_B19A_NOTES") & "" = vbNullString AndAlso ((dt_b19.Rows(i)("PBP_B19A_SPECIAL_COINS_CATS") & "").contains("000") Or
                                (dt_b19.Rows(i)("PBP_B19A_SPECIAL_DEDUCT_CATS") & "").contains("000") Or (dt_b19.Rows(i)("PBP_B19A_SPECIAL_COPAY_CATS") & "").contains("000")) Then
                            ' Here the variable is passed by its name string, and the package
                            ' label is repeated both inside the message and as the last argument.
                            Fill_Warn_Array(
                                locvars,
                                "PBP_B19A_NOTES",
                                $"19a - Package {pkgID} - A note is required if ""Other"" is selected in one of the 19a sub-specialist picklists.",
                                errormsgtype,
                                ErrorCollection,
                                $"19a - Package {pkgID}"
                                )
                        End If
                    Next
                End If
                dt_b19 = Nothing
            End Using

            ' Runs the 19B package-info validation after the 19a checks. It is enabled only for
            ' MMP plans with the UF flag.
            ValidateB19PackageInfoSelections((isMMP(de_public.plan_type) AndAlso sbcRedBenefitsUFYN), "19B", locvars, ErrorCollection)

            'new 19b separate validation
            ValidateB19BCategorySections(locvars, ErrorCollection)

            ' ValidateB19c receives ScreensetVars instead of locvars, and it runs last among the
            ' B19 validators.
            ValidateB19c(ScreensetVars, ErrorCollection)

        Catch ex As Exception
            ' Any error outside the inner block, including one from a called validator, lands here
            ' and skips the remaining calls.
            MsgBox("Error in ValidateB19 Exit Validations. ID: 19-2")
        End Try

    End Sub

#End Region


End Module
