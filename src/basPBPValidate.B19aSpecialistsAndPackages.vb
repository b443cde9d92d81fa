' Validates plan benefit entries for the current QID and records problems as warnings through
' Fill_Warn_Array in the caller's locvars and error collections. Each routine builds SQL from
' de_public.public_de_qid with single quotes doubled, opens a DataSet through
' Transaction.OpenRecordset, and compares the returned field values as text or with Val.
' ValidateB19a_Specialists caps one package's specialist cost sharing at a supplied amount.
' ValidateB19PackageInfoSelections checks each package's MMP and Non-Medicare-Covered choices and
' cross-checks MMP service flags against Section B yes/no fields. GetMoopType reports the MOOP
' kind through ByRef flags, and ValidatePOS_OOPGropuNotes requires group notes for OON and POS
' outpatient groups whose cost sharing is mixed or ranged.
Imports System.Data.SqlClient
Imports PBP2022.basPBPShare
Imports System.Text
Imports PBP2022.Errors
Imports PBP2022.PublicDeclares

Partial Module basPBPValidate

    ''' <summary>
    ''' Returns True only when the screen set is WKSHTB19 and at least one of the package's
    ''' specialist columns is numerically greater than checkVal; each such column gets its own
    ''' warning. A Nothing or empty checkVal skips every comparison, because VB treats Nothing and
    ''' "" as equal, so the result is False.
    ''' </summary>
    Private Function ValidateB19a_Specialists(checkType As String, checkVal As String, groupNum As Integer, locvars As Collection, ByRef ErrorCollection As Collection) As Boolean
        ' The constant equals its own token, so the Replace below swaps the whole string for "19a
        ' - Package N".
        Const locVarPackageNum = "[XXX_PackageNum_XXX]"
        Const errMsg = "[XXX_CategoryName1_XXX] amount must be equal to or less than the cost sharing amount entered in [XXX_CategoryName2_XXX]."
        ' Twenty-five category suffixes, each producing one column in the SELECT list and one
        ' comparison below.
        Dim CostShareIDs = Split("004;007;008;011;012;013;014;015;016;017;018;019;020;021;022;023;025;026;027;030;031;033;034;035;000", ";")
        Dim i As Integer
        Dim dc As DataColumn
        ' Only the QID needs its quotes doubled; groupNum is an Integer, so its text is digits and
        ' an optional sign.
        Dim strSQL As New StringBuilder("SELECT [FIELDS] FROM PBPB19_3_VBID WHERE QID = '{0}' AND PBP_VBID_GROUP_ID = '{1}'".Replace("{0}", Replace(de_public.public_de_qid, "'", "''")).Replace("{1}", groupNum.ToString))
        Dim strFields As New StringBuilder
        Dim DBCheckBase = "PBP_B19A_"
        Dim ds As DataSet
        'Determine field prefix based on checkType
        Select Case checkType
            ' The [NUM] token is filled per suffix, so "Copayment" with "004" gives
            ' PBP_B19A_COPAY_AMT_004_MAX.
            Case "Coinsurance"
                DBCheckBase &= "COINS_PCT_[NUM]_MAX"
            Case "Deductible"
                DBCheckBase &= "DED_AMT_[NUM]"
            Case "Copayment"
                DBCheckBase &= "COPAY_AMT_[NUM]_MAX"
        End Select
        'create a list of columns
        For i = 0 To UBound(CostShareIDs)
            ' Every name gets a trailing comma; the last one is trimmed when the list is placed
            ' into the query.
            strFields.Append(DBCheckBase.Replace("[NUM]", CostShareIDs(i)) + ",")
        Next
        strSQL.Replace("[FIELDS]", strFields.ToString.TrimEnd(","))
        ' This call is outside the Try, so a failure while opening the recordset reaches the
        ' caller instead of the message box.
        ds = Transaction.OpenRecordset(strSQL.ToString, VBIDDataConn, Nothing)
        ' Set before the loop so that every path that does not record a warning, including the
        ' Catch, returns False.
        ValidateB19a_Specialists = False
        Try
            With ds.Tables(0)
                Dim rowVal As String = Nothing
                For Each dc In .Columns
                    ' Only the first row is read; with no rows Rows(0) throws, and the Catch shows
                    ' the message and returns False. Concatenating with Nothing turns a DBNull
                    ' value into "".
                    rowVal = .Rows(0)(dc.ColumnName) & Nothing
                    ' Val gives 0 for empty or non-numeric text, so a blank column never exceeds
                    ' the limit. Example: checkVal "20" and column value "25.5" gives 25.5 > 20,
                    ' so the column is flagged.
                    If checkVal <> Nothing AndAlso Val(rowVal) > Val(checkVal) Then
                        ' On any other screen set an excess is detected but neither recorded nor
                        ' reflected in the return value.
                        If de_public.public_de_screensetname = "WKSHTB19" Then
                            Fill_Warn_Array(locvars,
                                            dc.ColumnName,
                                            locVarPackageNum.Replace("[XXX_PackageNum_XXX]", "19a - Package " & groupNum) & " - " & errMsg.Replace("[XXX_CategoryName1_XXX]", checkType).Replace("[XXX_CategoryName2_XXX]", "B7d"),
                                            errormsgtype,
                                            ErrorCollection,
                                            "19a - Package " & groupNum)
                            ValidateB19a_Specialists = True
                        End If
                    End If
                Next
            End With
            ' The function name serves as the result flag; True here means at least one warning
            ' was recorded.
            If ValidateB19a_Specialists Then
                Return True
            Else
                ValidateB19a_Specialists = False
            End If
        Catch ex As Exception
            ' Exit Function returns the value the function name holds at that point, which is True
            ' if a warning was recorded before the exception.
            Share.MsgBox("Error validating VBID Sub-Specialist Cost sharing" & vbCrLf & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Checks every package row for the QID in order of group ID, reading PBPB19_VBID for section
    ''' "19A" and PBPB19_4_VBID for any other section. When MMPUFYN is set, a package must pick MMP
    ''' benefits, Non-Medicare-Covered benefits, or both; for 19A, MMP service flags are also
    ''' matched against Section B. When MMPUFYN is not set, the Non-Medicare-Covered field alone is
    ''' required.
    ''' </summary>
    Private Sub ValidateB19PackageInfoSelections(MMPUFYN As Boolean, section As String,
                                                 locvars As Collection,
                                                 ByRef errorcollection As Collection)
        ' Column names are derived from section, so "19A" gives PBP_B19A_MMP_YN and
        ' PBP_B19A_MMP_EHC.
        Dim CheckMMPYNField = String.Format("PBP_B{0}_MMP_YN", section)
        Dim CheckMMPB19Field = String.Format("PBP_B{0}_MMP_EHC", section)
        ' The Non-Medicare-Covered column name comes from eVar, with one field for 19A and a
        ' different field for every other section value.
        Dim checkNMCB19Field = If(section = "19A", eVar(v.PBP_B19A_RED_BENS), eVar(v.PBP_B19B_ADD_NMC_BENDESC_CATS))

        Dim tbl = If(section = "19A", "PBPB19_VBID", "PBPB19_4_VBID")
        Dim errmsg_Package = "{0} - Package {1}"
        Dim errorLoc = ""
        ' Selected columns are chosen by section, and rows are limited to the current QID.
        Dim strSQL = $"SELECT QID, PBP_VBID_GROUP_ID, {CheckMMPYNField}, {CheckMMPB19Field}, {checkNMCB19Field} FROM {tbl} " &
            $"WHERE QID = '{Replace(de_public.public_de_qid, "'", "''")}' ORDER BY PBP_VBID_GROUP_ID"
        Dim ds As DataSet = Transaction.OpenRecordset(strSQL, VBIDDataConn, Nothing)

        If ds.Tables(0).Rows.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                ' With section "19A" and group 2, the location reads "19a - Package 2"; it labels
                ' every warning raised for this row.
                errorLoc = String.Format(errmsg_Package, LCase(section), dr(eVar(v.PBP_VBID_GROUP_ID)))
                If MMPUFYN Then
                    ' Both operands are evaluated because And does not short-circuit; a DBNull
                    ' field yields "" from ToString, so it counts as empty.
                    If dr(CheckMMPYNField).ToString <> "1" And String.IsNullOrEmpty(dr(checkNMCB19Field).ToString) Then
                        'not selected for either
                        Fill_Warn_Array(locvars,
                                        CheckMMPYNField,
                                        "MMP Uniformity Flexibility/SSBCI packages must select either MMP-specific benefits, standard Non-Medicare-Covered benefits, or both.",
                                        errormsgtype,
                                        errorcollection,
                                        errorLoc)
                    ElseIf section = "19A" AndAlso dr(CheckMMPYNField).ToString = "1" AndAlso dr(CheckMMPB19Field).ToString <> Nothing Then
                        'To validate if MMP services provided are also selected in Section B 19a by flags in field. 
                        Dim mmpflags = CStr(dr(CheckMMPB19Field))
                        ' invalid_mmpflags collects one line per failing B6, B7c, B7i, B11a or
                        ' B11b flag.
                        Dim invalid_mmpflags = ""
                        ' B13h text is assigned, not appended, so flags 1, 8 and 9 together add
                        ' one B13h line, which is placed last in the message.
                        Dim missing_mmpflags_txt = ""
                        ' Set by any failing flag; it alone decides whether the combined warning
                        ' is raised.
                        Dim any_missing_mmp_flags As Boolean = False
                        Dim MMP_YN_SectionB_res = ""
                        '1 Ambulance / 13h MMP Emergency Response Services
                        '2 Financial Counseling / 6 Medicare Shared Savings
                        '3 Translation / Interpretation for Non-Medicare Covered Services / 7c More MMP Covered and Non-Covered Services
                        '4 Distance/ Telehealth / 7I More MMP Covered and Non-Covered Services
                        '5 Unlimited Meals / 11 Other MMP Dental, Vision, Hearing, Podiatry, Mobility Aid and Sundry Services
                        '6 Dental / 11 Part B Medically Necessary
                        '7 Completion of HRAs /
                        '8 Transportation / 13h MMP Emergency Response Services
                        '9 Chiropractic Care /13h MMP Emergency Response Services

                        For i As Integer = 1 To mmpflags.Length
                            ' Mid is 1-based, so character i of the flag string is service i. For
                            ' "101", services 1 (B13h) and 3 (B7c) are checked. Only positions 1
                            ' to 6, 8 and 9 are acted on; a "1" at 7 or after 9 adds nothing.
                            If Mid(mmpflags, i, 1) = "1" Then
                                ' Each flagged position runs its own GetScalar query against the
                                ' plan data using de_public.GenericWhere, so positions 1, 8 and 9
                                ' each read the same B13h field again.
                                Select Case i
                                    Case 1, 8, 9
                                        'Section 13H
                                        MMP_YN_SectionB_res = Transaction.GetScalar(v.PBP_B13H_ADD_SRVCS_YN, PBPDataConn, de_public.GenericWhere)
                                        ' Any value other than "1", including an empty result,
                                        ' means Section B does not offer the service.
                                        If MMP_YN_SectionB_res <> "1" Then
                                            any_missing_mmp_flags = True
                                            missing_mmpflags_txt = String.Format("{0}: {1}", basCategoryLookup.ID(basCategoryLookup.c.B13h), basCategoryLookup.Title(basCategoryLookup.c.B13h)) & vbCrLf
                                        End If
                                    ' Position 2 checks the B6 Non-Medicare-Covered flag.
                                    Case 2
                                        'Section B6 
                                        MMP_YN_SectionB_res = Transaction.GetScalar(v.PBP_B6_MM_NMC_YN, PBPDataConn, de_public.GenericWhere)
                                        If MMP_YN_SectionB_res <> "1" Then
                                            any_missing_mmp_flags = True
                                            invalid_mmpflags = invalid_mmpflags & String.Format("{0}: {1}", basCategoryLookup.ID(basCategoryLookup.c.B6), basCategoryLookup.Title(basCategoryLookup.c.B6)) & vbCrLf
                                        End If
                                    ' Positions 3 and 4 share a case but read different fields,
                                    ' B7c for 3 and B7i for 4.
                                    Case 3, 4
                                        'B7C, B7I
                                        If i = 3 Then
                                            MMP_YN_SectionB_res = Transaction.GetScalar(v.PBP_B7C_MM_NMC_YN, PBPDataConn, de_public.GenericWhere)
                                            If MMP_YN_SectionB_res <> "1" Then
                                                any_missing_mmp_flags = True
                                                invalid_mmpflags = invalid_mmpflags & String.Format("{0}: {1}", basCategoryLookup.ID(basCategoryLookup.c.B7c), basCategoryLookup.Title(basCategoryLookup.c.B7c)) & vbCrLf
                                            End If
                                        ElseIf i = 4 Then
                                            MMP_YN_SectionB_res = Transaction.GetScalar(v.PBP_B7I_MM_NMC_YN, PBPDataConn, de_public.GenericWhere)
                                            If MMP_YN_SectionB_res <> "1" Then
                                                any_missing_mmp_flags = True
                                                invalid_mmpflags = invalid_mmpflags & String.Format("{0}: {1}", basCategoryLookup.ID(basCategoryLookup.c.B7i), basCategoryLookup.Title(basCategoryLookup.c.B7i)) & vbCrLf
                                            End If
                                        End If
                                    ' Positions 5 and 6 likewise split into B11a for 5 and B11b
                                    ' for 6.
                                    Case 5, 6
                                        'b11a, b11b
                                        If i = 5 Then
                                            MMP_YN_SectionB_res = Transaction.GetScalar(v.PBP_B11A_MM_NMC_YN, PBPDataConn, de_public.GenericWhere)
                                            If MMP_YN_SectionB_res <> "1" Then
                                                any_missing_mmp_flags = True
                                                invalid_mmpflags = invalid_mmpflags & String.Format("{0}: {1}", basCategoryLookup.ID(basCategoryLookup.c.B11a), basCategoryLookup.Title(basCategoryLookup.c.B11a)) & vbCrLf
                                            End If
                                        ElseIf i = 6 Then
                                            MMP_YN_SectionB_res = Transaction.GetScalar(v.PBP_B11B_MM_NMC_YN, PBPDataConn, de_public.GenericWhere)
                                            If MMP_YN_SectionB_res <> "1" Then
                                                any_missing_mmp_flags = True
                                                invalid_mmpflags = invalid_mmpflags & String.Format("{0}: {1}", basCategoryLookup.ID(basCategoryLookup.c.B11b), basCategoryLookup.Title(basCategoryLookup.c.B11b)) & vbCrLf
                                            End If
                                        End If

                                End Select
                            End If
                        Next
                        ' One warning per package lists every service that failed, with any B13h
                        ' line after the others.
                        If any_missing_mmp_flags Then
                            If missing_mmpflags_txt <> Nothing Then
                                invalid_mmpflags = invalid_mmpflags & missing_mmpflags_txt
                            End If
                            ' Attached to the MMP yes/no column rather than the flag column.
                            Fill_Warn_Array(locvars,
                                        CheckMMPYNField,
                                        "The following MMP Services have been indicated as included in this Uniformity Flexibility/SSBCI package, but are not offered in Section B:" & vbCrLf & invalid_mmpflags,
                                        errormsgtype,
                                        errorcollection,
                                        errorLoc)
                        End If
                    End If
                Else
                    'not mmp
                    If String.IsNullOrEmpty(dr(checkNMCB19Field).ToString) Then
                        ' Outside MMP uniformity flexibility the Non-Medicare-Covered selection is
                        ' mandatory, and the warning points at that column.
                        Fill_Warn_Array(locvars,
                                        checkNMCB19Field,
                                        "Response Required.",
                                        errormsgtype,
                                        errorcollection,
                                        errorLoc)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only ever sets a flag to True, never to False, so callers must initialise both. mandatory
    ''' wins: when its condition holds, voluntary is not examined. With no PBPD row for the QID,
    ''' both flags are left untouched.
    ''' </summary>
    Public Sub GetMoopType(ByRef mandatory As Boolean, ByRef voluntary As Boolean)
        ' Rows are limited to the current QID, with quotes doubled when the placeholder is filled.
        Const strSQL = "Select PBP_D_MAXENR_OOPC_TYPE,PBP_D_OUT_POCKET_AMT_TYPE, PBP_D_OON_MAX_ENR_OOPC_TYPE, PBP_D_COMB_MAX_ENR_AMT_TYPE " &
                      "FROM PBPD WHERE QID = '{0}'"
        ' Using disposes the DataSet on exit, and the read uses the table named "BASE".
        Using ds As DataSet = Transaction.OpenRecordset(strSQL.Replace("{0}", Replace(de_public.public_de_qid, "'", "''")), PBPDataConn, Nothing)

            With ds.Tables("BASE")
                If .Rows.Count > 0 Then
                    ' And binds tighter than Or, so this reads: MAXENR type "2", or out-of-pocket
                    ' type "2" with a plan type from the first list, or combined type "2" with a
                    ' plan type from the second list. Example: plan type "08" with combined type
                    ' "2" sets mandatory.
                    If Trim(.Rows(0)("PBP_D_MAXENR_OOPC_TYPE") & Nothing) = "2" _
                        Or Trim(.Rows(0)("PBP_D_OUT_POCKET_AMT_TYPE") & Nothing) = "2" And
                            InStr(";01;04;31;02;43;05;45;44;47;", ";" & de_public.plan_type & ";") > 0 _
                        Or
                        Trim(.Rows(0)("PBP_D_COMB_MAX_ENR_AMT_TYPE") & Nothing) = "2" And
                            InStr(";08;09;40;", ";" & de_public.plan_type & ";") > 0 Then
                        mandatory = True
                    ElseIf Trim(.Rows(0)("PBP_D_MAXENR_OOPC_TYPE") & Nothing) = "1" _
                           Or Trim(.Rows(0)("PBP_D_OUT_POCKET_AMT_TYPE") & Nothing) = "1" And
                               InStr(";01;04;31;02;43;05;45;44;47;", ";" & de_public.plan_type & ";") > 0 _
                           Or
                           Trim(.Rows(0)("PBP_D_COMB_MAX_ENR_AMT_TYPE") & Nothing) = "1" And
                               InStr(";08;09;40;", ";" & de_public.plan_type & ";") > 0 Then
                        ' Reached only when no "2" condition held; the same three tests are
                        ' repeated with type "1".
                        voluntary = True
                    End If

                End If

            End With
        End Using
    End Sub

    ''' <summary>
    ''' Runs the same three checks over OON groups and then POS groups. A check applies only to a
    ''' group whose group notes are empty, and it can add up to three warnings: both coinsurance and
    ''' copayment maximums above zero, coinsurance minimum and maximum that differ, and copayment
    ''' minimum and maximum that differ.
    ''' </summary>
    Public Sub ValidatePOS_OOPGropuNotes(ByRef locvars As Collection, ByRef ErrorCollection As Collection)
        Dim i As Integer
        ' These variables are shared by both passes and reassigned on every row, so no value
        ' carries over between groups.
        Dim Groupnum As String = ""
        Dim Notes As String = ""
        Dim Coins_Min As String = ""
        Dim Coins_Max As String = ""
        Dim Copay_min As String = ""
        Dim copay_max As String = ""
        Dim groupID As String = ""
        'OON
        Dim strSQL As String
        ' Each OON group row is joined to the plan's PBPC row for the same QID and read in
        ' group-number order.
        strSQL = "Select PBP_C_OON_GROUP_NOTES,PBP_C_OON_OUTPT_GROUP_NUM_ID,PBP_C_OON_NOTES,PBP_C_OON_OUTPT_COINS_MIN_PCT,PBP_C_OON_OUTPT_COINS_MAX_PCT,PBP_C_OON_OUTPT_COPAY_MIN_AMT,PBP_C_OON_OUTPT_COPAY_MAX_AMT " &
                 "FROM PBPC_OON, PBPC WHERE PBPC_OON.qid=PBPC.qid and PBPC_OON.QID = '" & Replace(de_public.public_de_qid, "'", "''") & "' order by PBP_C_OON_OUTPT_GROUP_NUM_ID "
        Using ds As DataSet = Transaction.OpenRecordset(strSQL, PBPDataConn, Nothing)
            With ds.Tables("BASE")
                If .Rows.Count > 0 Then
                    For i = 0 To .Rows.Count - 1
                        ' Concatenating with Nothing turns DBNull into "", so absent values become
                        ' empty strings.
                        Groupnum = .Rows(i)("PBP_C_OON_OUTPT_GROUP_NUM_ID") & Nothing
                        Notes = .Rows(i)("PBP_C_OON_GROUP_NOTES") & Nothing
                        Coins_Min = .Rows(i)("PBP_C_OON_OUTPT_COINS_MIN_PCT") & Nothing
                        Coins_Max = .Rows(i)("PBP_C_OON_OUTPT_COINS_MAX_PCT") & Nothing
                        copay_min = .Rows(i)("PBP_C_OON_OUTPT_COPAY_MIN_AMT") & Nothing
                        copay_max = .Rows(i)("PBP_C_OON_OUTPT_COPAY_MAX_AMT") & Nothing
                        ' An empty string also equals Nothing here, so a blank note counts as
                        ' missing.
                        If Notes = Nothing Then
                            ' Example: group 3 is labelled "OON Group 3" in the message, while the
                            ' location passed is "Group 3 -  OON ".
                            GroupID = "OON Group " & Groupnum
                            ' Val treats blank or non-numeric text as 0. Example: coinsurance max
                            ' "20" and copay max "15" both exceed 0, so a note is required.
                            If Val(Coins_Max) > 0 And Val(copay_max) > 0 Then
                                Fill_Warn_Array(locvars, "PBP_C_OON_GROUP_NOTES", "You must provide a note of explanation when entering both a copayment and coinsurance for " & groupID & ".",
                                                errormsgtype, ErrorCollection, "Group " & Trim(Groupnum & "") & " -  OON ")
                            End If
                            ' The range check applies only when both ends are entered.
                            If Not String.IsNullOrEmpty(Coins_Min) And Not String.IsNullOrEmpty(Coins_Max) Then
                                ' The values are compared as text, so "10" and "20" differ, and so
                                ' do "20" and "20.00".
                                If Coins_Min <> Coins_Max Then
                                    ' BothMinMaxCopayCoinsNotesErrMessage is filled with
                                    ' "Coinsurance" and the group label.
                                    Fill_Warn_Array(locvars,
                                      "PBP_C_OON_GROUP_NOTES",
                                      String.Format(BothMinMaxCopayCoinsNotesErrMessage,
                                      "Coinsurance",
                                      GroupID),
                                          errormsgtype, ErrorCollection, "Group " & Trim(Groupnum & "") & " -  OON ")
                                End If
                            End If
                            ' The same range rule applied to the copayment minimum and maximum.
                            If Not String.IsNullOrEmpty(copay_min) And Not String.IsNullOrEmpty(copay_max) Then
                                If copay_min <> copay_max Then
                                    Fill_Warn_Array(locvars,
                                    "PBP_C_OON_GROUP_NOTES",
                                    String.Format(BothMinMaxCopayCoinsNotesErrMessage,
                                     "Copayment",
                                     GroupID),
                                        errormsgtype, ErrorCollection, "Group " & Trim(Groupnum & "") & " -  OON ")
                                End If
                            End If

                        End If
                    Next
                End If
            End With
        End Using
        'POS
        strSQL = "Select PBP_C_POS_GROUP_NOTES,PBP_C_POS_OUTPT_GROUP_NUM_ID,PBP_C_POS_NOTES,PBP_C_POS_OUTPT_COINS_MIN_PCT,PBP_C_POS_OUTPT_COINS_MAX_PCT,PBP_C_POS_OUTPT_COPAY_MIN_AMT,PBP_C_POS_OUTPT_COPAY_MAX_AMT " &
   "FROM PBPC_POS, PBPC WHERE PBPC_POS.qid=PBPC.qid and PBPC_POS.QID = '" & Replace(de_public.public_de_qid, "'", "''") & "' order by PBP_C_POS_OUTPT_GROUP_NUM_ID "
        ' The POS pass repeats the OON logic against the PBPC_POS columns, using "POS Group N"
        ' labels and "Group N -  POS " locations.
        Using ds As DataSet = Transaction.OpenRecordset(strSQL, PBPDataConn, Nothing)
            With ds.Tables("BASE")
                If .Rows.Count > 0 Then
                    For i = 0 To .Rows.Count - 1
                        Groupnum = .Rows(i)("PBP_C_POS_OUTPT_GROUP_NUM_ID") & Nothing
                        Notes = .Rows(i)("PBP_C_POS_GROUP_NOTES") & Nothing
                        Coins_Min = .Rows(i)("PBP_C_POS_OUTPT_COINS_MIN_PCT") & Nothing
                        Coins_Max = .Rows(i)("PBP_C_POS_OUTPT_COINS_MAX_PCT") & Nothing
                        copay_min = .Rows(i)("PBP_C_POS_OUTPT_COPAY_MIN_AMT") & Nothing
                        copay_max = .Rows(i)("PBP_C_POS_OUTPT_COPAY_MAX_AMT") & Nothing
                        If Notes = Nothing Then
                            GroupID = "POS Group " & Groupnum
                            ' A POS group with both a coinsurance and a copayment maximum above
                            ' zero needs a note.
                            If Val(Coins_Max) > 0 And Val(copay_max) > 0 Then
                                Fill_Warn_Array(locvars, "PBP_C_POS_GROUP_NOTES", "You must provide a note of explanation when entering both a copayment and coinsurance for " & groupID & ".",
                                                errormsgtype, ErrorCollection, "Group " & Trim(Groupnum & "") & " -  POS ")
                            End If
                            If Not String.IsNullOrEmpty(Coins_Min) And Not String.IsNullOrEmpty(Coins_Max) Then
                                ' Text comparison again, so unequal strings trigger the warning
                                ' even when the amounts are numerically equal.
                                If Coins_Min <> Coins_Max Then
                                    Fill_Warn_Array(locvars,
                                                    "PBP_C_POS_GROUP_NOTES",
                                                    String.Format(BothMinMaxCopayCoinsNotesErrMessage,
                                                    "Coinsurance",
                                                    GroupID),
                                                        errormsgtype, ErrorCollection, "Group " & Trim(Groupnum & "") & " -  POS ")
                                End If
                            End If
                            If Not String.IsNullOrEmpty(copay_min) And Not String.IsNullOrEmpty(copay_max) Then
                                ' A copayment range with differing ends also requires a POS group
                                ' note.
                                If copay_min <> copay_max Then
                                    Fill_Warn_Array(locvars,
                                "PBP_C_POS_GROUP_NOTES",
                                String.Format(BothMinMaxCopayCoinsNotesErrMessage,
                                "Copayment",
                                GroupID),
                                    errormsgtype, ErrorCollection, "Group " & Trim(Groupnum & "") & " -  POS ")
                                End If
                            End If
                        End If
                    Next
                End If
            End With
        End Using
    End Sub

End Module
