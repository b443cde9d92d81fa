' Checks a plan row against the optional supplemental benefit entries held in DataEntryOSBObject,
' and reverts section statuses where a benefit is marked "3" while the standard-bid flags are set.
' It reads the flag and status columns for one qid from the pbp table first. Each benefit section
' then gets its own test, which may update that section's status column and add a line to a
' running message. Section D is checked afterwards against PBPD_OPT rows. Any reverted section
' also moves status_a from '4' to '3', and one summary dialog lists every section that was
' changed.
Partial Module basPBPDataIntegrity

    Function ValidateStandardBid(ByVal inQID As String) As Boolean
        ' Each flag stays Nothing when no pbp row matches, so every later comparison against "1",
        ' "2" or "3" is False and nothing is updated.
        Dim BidStatus As String = Nothing
		Dim BidCFlag As String = Nothing
		Dim BidDFlag As String = Nothing
        Dim BidRs As DataSet = Nothing
        Dim commandString As String = Nothing
		' Set by any section that gets reverted; only this flag decides whether status_a is
		' touched at the end.
		Dim ErrorLog As Boolean = False
		Dim ErrorMessage As String = Nothing
		Dim BidStatusD As String = Nothing

        ' Any runtime error, such as a column missing from the selected fields, jumps to
        ' ErrorHandler, and the function then returns False.
        On Error GoTo ErrorHandler
        ' Doubles each single quote so the qid can be placed inside the quoted SQL literals here
        ' and in every WHERE clause below.
        Dim SafeQID As String = Replace(inQID, "'", "''")
        ' The row reads below expect GetStatusFields to return the three FFS bid flag columns,
        ' STATUS_D and every status_bN and status_c column used in this function.
        commandString = "SELECT " & GetStatusFields() & " FROM pbp WHERE qid = '" & SafeQID & "'"
        BidRs = Transaction.OpenRecordset(commandString, PBPDataConn, Nothing)
        ' With no matching row, the section checks are skipped and control goes straight to
        ' Dispose and the Section D test.
        If BidRs.Tables("BASE").Rows.Count > 0 Then
            ' Appending vbNullString turns a DBNull column into an empty string before Trim, so
            ' null flags compare as unequal rather than raising an error.
            BidStatus = Trim(BidRs.Tables("BASE").Rows(0).Item("PBP_A_FFS_BID_B_YN") & vbNullString)
            BidCFlag = Trim(BidRs.Tables("BASE").Rows(0).Item("PBP_A_FFS_BID_C_YN") & vbNullString)
            BidDFlag = Trim(BidRs.Tables("BASE").Rows(0).Item("PBP_A_FFS_BID_D_YN") & vbNullString)
            ' STATUS_D is captured here while the first recordset is open, because the Section D
            ' check runs after that recordset has been disposed.
            BidStatusD = Trim(BidRs.Tables("BASE").Rows(0).Item("STATUS_D") & vbNullString)
            ' Example: C flag "1", D flag "0", B flag "2" passes; B flag "1" fails whatever C and
            ' D hold, and all section checks are skipped.
            If (BidDFlag = "1" Or BidCFlag = "1") And BidStatus = "2" Then
                ' VB's Or does not short-circuit, so every listed OSB key is read on each call
                ' even after an earlier one has matched.
                If (DataEntryOSBObject.OSB_Collection("PBP_B1A_BENDESC_AMO_UP").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B1A_BENDESC_AMO_AD").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B1A_BENDESC_AMO_NMCS").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B1A_BENDESC_AMO_IACT_BONLY").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B1B_BENDESC_AMO_AD").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B1B_BENDESC_AMO_NMCS").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B1B_BENDESC_AMO_BONLY").VALUE & vbNullString = "3") Then

                    ' The section is reverted only when its stored status is "3"; a matching OSB
                    ' value with any other status leaves the row unchanged and adds nothing to the
                    ' message.
                    If Trim(BidRs.Tables("BASE").Rows(0).Item("status_b1") & vbNullString) = "3" Then
                        ' The WHERE clause re-checks status_b1 on the server and excludes null and
                        ' '1', so a row changed since the read is not overwritten; the column is
                        ' then set to "2".
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_b1 is not null and status_b1 <> '1'", "status_b1", "2")
                        ErrorLog = True
                        ' The label added is "Section B1A" even though the test also covers the
                        ' B1B fields and status_b1 is shared by both.
                        ErrorMessage &= "Section B1A" & vbCrLf
                    End If
                End If
                ' The same three-step pattern follows for each section: test the OSB values, check
                ' that section's stored status for "3", then update the status and add a label.
                If (DataEntryOSBObject.OSB_Collection("PBP_B2_BENDESC_AMO_NMCS").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B2_BENDESC_AMO_AD").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B2_BENDESC_AMO_BONLY").VALUE & vbNullString = "3") Then

                    If Trim(BidRs.Tables("BASE").Rows(0).Item("status_b2") & vbNullString) = "3" Then
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_b2 is not null and status_b2 <> '1'", "status_b2", "2")
                        ErrorLog = True
                        ErrorMessage &= "Section B2" & vbCrLf
                    End If
                End If
                If (DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_CRS").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_ICRS").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_PRS").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B3_BENDESC_AMO_SETPAD").VALUE & vbNullString = "3") Then

                    If Trim(BidRs.Tables("BASE").Rows(0).Item("status_b3") & vbNullString) = "3" Then
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_b3 is not null and status_b3 <> '1'", "status_b3", "2")
                        ErrorLog = True
                        ErrorMessage &= "Section B3" & vbCrLf
                    End If
                End If
                If (DataEntryOSBObject.OSB_Collection("PBP_B4C_BENDESC_AMO_WEC").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B4C_BENDESC_AMO_WUC").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B4C_BENDESC_AMO_WET").VALUE & vbNullString = "3") Then

                    If Trim(BidRs.Tables("BASE").Rows(0).Item("status_b4") & vbNullString) = "3" Then
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_b4 is not null and status_b4 <> '1'", "status_b4", "2")
                        ErrorLog = True
                        ErrorMessage &= "Section B4" & vbCrLf
                    End If
                End If
                ' This group mixes B7B and B7F fields, and both are reported under status_b7.
                If (DataEntryOSBObject.OSB_Collection("PBP_B7B_BENDESC_AMO_RC").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B7B_BENDESC_AMO_OTHER").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B7F_BENDESC_AMO_RF").VALUE & vbNullString = "3") Then

                    If Trim(BidRs.Tables("BASE").Rows(0).Item("status_b7") & vbNullString) = "3" Then
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_b7 is not null and status_b7 <> '1'", "status_b7", "2")
                        ErrorLog = True
                        ErrorMessage &= "Section B7" & vbCrLf
                    End If
                End If
                ' B9 and B20 each depend on a single OSB field, so no Or chain is needed.
                If DataEntryOSBObject.OSB_Collection("PBP_B9D_BENDESC_AMO").VALUE & vbNullString = "3" Then

                    If Trim(BidRs.Tables("BASE").Rows(0).Item("status_b9") & vbNullString) = "3" Then
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_b9 is not null and status_b9 <> '1'", "status_b9", "2")
                        ErrorLog = True
                        ErrorMessage &= "Section B9" & vbCrLf
                    End If
                End If
                If (DataEntryOSBObject.OSB_Collection("PBP_B10B_BENDESC_AMO_PAL").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B10B_BENDESC_AMO_AL").VALUE & vbNullString = "3") Then

                    If Trim(BidRs.Tables("BASE").Rows(0).Item("status_b10") & vbNullString) = "3" Then
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_b10 is not null and status_b10 <> '1'", "status_b10", "2")
                        ErrorLog = True
                        ErrorMessage &= "Section B10" & vbCrLf
                    End If
                End If
                If (DataEntryOSBObject.OSB_Collection("PBP_B13A_BENDESC_AMO").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B13B_BENDESC_AMO").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B13C_BENDESC_AMO").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B13D_BENDESC_AMO").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B13E_BENDESC_AMO").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B13F_BENDESC_AMO").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B13G_BENDESC_AMO").VALUE & vbNullString = "3") Then

                    If Trim(BidRs.Tables("BASE").Rows(0).Item("status_b13") & vbNullString) = "3" Then
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_b13 is not null and status_b13 <> '1'", "status_b13", "2")
                        ErrorLog = True
                        ErrorMessage &= "Section B13" & vbCrLf
                    End If
                End If
                ' Several B14C keys here lack the AMO segment (THP_MSG, ADCS, HBPC, IHSS, SCE), so
                ' renaming the OSB fields means checking each key by hand.
                If (DataEntryOSBObject.OSB_Collection("PBP_B14B_BENDESC_RPE_AMO").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_HEC").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_NTB").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_SC").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_MHC").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_EDM").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_TM").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_RAT").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_BSD").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_CS").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_ISA").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_PRS").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_MNT").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_IMR").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_RP").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_WIG").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_WM").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_AMO_AT").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_THP_MSG").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_ADCS").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_HBPC").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_IHSS").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B14C_BENDESC_SCE").VALUE & vbNullString = "3") Then

                    If Trim(BidRs.Tables("BASE").Rows(0).Item("status_b14") & vbNullString) = "3" Then
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_b14 is not null and status_b14 <> '1'", "status_b14", "2")
                        ErrorLog = True
                        ErrorMessage &= "Section B14" & vbCrLf
                    End If
                End If
                ' B16A and B16B fields share the single status_b16 column.
                If (DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_PC").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_FT").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_DX").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B16A_BENDESC_AMO_OE").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_ES").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_DS").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_RS").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_END").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_PERI").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_EXT").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B16B_BENDESC_AMO_POO").VALUE & vbNullString = "3") Then

                    If Trim(BidRs.Tables("BASE").Rows(0).Item("status_b16") & vbNullString) = "3" Then
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_b16 is not null and status_b16 <> '1'", "status_b16", "2")
                        ErrorLog = True
                        ErrorMessage &= "Section B16" & vbCrLf
                    End If
                End If
                If (DataEntryOSBObject.OSB_Collection("PBP_B17A_BENDESC_AMO_REX").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B17A_BENDESC_AMO_OTHER").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_CL").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGI").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGS").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_EGF").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B17B_BENDESC_AMO_UPG").VALUE & vbNullString = "3") Then

                    If Trim(BidRs.Tables("BASE").Rows(0).Item("status_b17") & vbNullString) = "3" Then
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_b17 is not null and status_b17 <> '1'", "status_b17", "2")
                        ErrorLog = True
                        ErrorMessage &= "Section B17" & vbCrLf
                    End If
                End If
                If (DataEntryOSBObject.OSB_Collection("PBP_B18A_BENDESC_AMO_RHT").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B18A_BENDESC_AMO_FHA").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_IE").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_OE").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_OTE").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_B18B_BENDESC_AMO_AT").VALUE & vbNullString = "3") Then

                    If Trim(BidRs.Tables("BASE").Rows(0).Item("status_b18") & vbNullString) = "3" Then
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_b18 is not null and status_b18 <> '1'", "status_b18", "2")
                        ErrorLog = True
                        ErrorMessage &= "Section B18" & vbCrLf
                    End If
                End If
                If DataEntryOSBObject.OSB_Collection("PBP_B20_BENDESC_AMO").VALUE & vbNullString = "3" Then

                    If Trim(BidRs.Tables("BASE").Rows(0).Item("status_b20") & vbNullString) = "3" Then
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_b20 is not null and status_b20 <> '1'", "status_b20", "2")
                        ErrorLog = True
                        ErrorMessage &= "Section B20" & vbCrLf
                    End If
                End If
                ' Section C tests one BENDESC field plus PBP_C_VT_US_MO, and it updates status_c
                ' instead of a status_bN column.
                If (DataEntryOSBObject.OSB_Collection("PBP_C_POS_BENDESC_AMO").VALUE & vbNullString = "3" Or _
                    DataEntryOSBObject.OSB_Collection("PBP_C_VT_US_MO").VALUE & vbNullString = "3") Then

                    If Trim(BidRs.Tables("BASE").Rows(0).Item("status_c") & vbNullString) = "3" Then
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_c is not null and status_c <> '1'", "status_c", "2")
                        ErrorLog = True
                        ErrorMessage &= "Section C" & vbCrLf
                    End If
                End If
            End If
        End If
        ' Disposed before reuse because BidRs is reassigned to the PBPD_OPT count query below.
        BidRs.Dispose()
        ' This condition differs from the earlier one: the D flag must be "2", and either the B
        ' flag or the C flag must be "1". Example: B "1", C "0", D "2" passes.
        If (BidStatus = "1" Or BidCFlag = "1") And BidDFlag = "2" Then
            ' LIKE '%1%' counts rows whose category string contains a 1 in any position, so both
            ' "1" and "0100" are counted.
            commandString = "SELECT count(*) as TotalCount" & " FROM PBPD_OPT WHERE PBP_D_OPT_SECB_CATS like '%1%' and QID = '" & SafeQID & "'"
            BidRs = Transaction.OpenRecordset(commandString, PBPDataConn, Nothing)
            If BidRs.Tables("BASE").Rows.Count > 0 Then
                ' Val turns the count text into a number; e.g. "2" becomes 2, which is > 0, so the
                ' update runs only if STATUS_D was also "3" in the first read.
                If Val(Trim(BidRs.Tables("BASE").Rows(0).Item("TotalCount") & vbNullString)) > 0 And BidStatusD = "3" Then
                    ' As with the B sections, the server-side guard skips a status_d that is null
                    ' or '1', and the column is set to "2".
                    Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_d is not null and status_d <> '1'", "status_d", "2")
                    ErrorLog = True
                    ErrorMessage &= "Section D" & vbCrLf
                End If
            End If
            ' Reached only inside the Section D branch, so BidRs is disposed once per query.
            BidRs.Dispose()
        End If
        If ErrorLog = True Then
			' status_a changes only when it is currently '4'; any other value, including null, is
			' left unchanged, even though section statuses were reverted.
			Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & SafeQID & "' and status_a = '4'", "status_a", "3")
		End If

        ' Nothing and an empty string compare equal in VB, so this is True only when at least one
        ' section label has been appended.
        If ErrorMessage <> Nothing Then
            Dim Message As String = "Optional Supplemental Benefits cannot be offered in the following categories when the Standard Bid is offered "
            ' Example: C "1" and D "1" selects the combined sentence; C "0" and D "1" reaches the
            ' Section D sentence in the nested Else.
            If BidCFlag = "1" And BidDFlag = "1" Then
                Message &= " for Sections C and D.  The status for these categories have been set to Incomplete. " & vbCrLf
            Else
                If BidCFlag = "1" Then
                    Message &= " for Section C.  The status for these categories have been set to Incomplete. " & vbCrLf
                Else
                    ' When the message comes only from the Section D path with B "1", C "0" and D
                    ' "2", none of these branches applies, and the header is shown without a
                    ' suffix.
                    If BidDFlag = "1" Then
                        Message &= " for Section D.  The status for these categories have been set to Incomplete. " & vbCrLf
                    End If
                End If
            End If

            ' The header and the list of section labels are shown together in a single dialog, one
            ' label per line.
            Share.FuOKMsgBox(Message & ErrorMessage)
        End If

        ' True is returned even when sections were reverted; the result reports only whether the
        ' checks finished without a runtime error.
        ValidateStandardBid = True
        ' Exit Function is needed so the normal path does not fall through into ErrorHandler and
        ' show the error dialog.
        Exit Function

ErrorHandler:
        ' The message includes Err.Description and Err.Number. Any updates already sent before the
        ' error are not undone here.
        Share.MsgBox("An error has occurred in " & "PBPerrordll (general) " & "ValidateStandardBid.  Please see your System Administrator. " & vbCrLf & vbCrLf & "Error: " & Err.Description & " (" & CStr(Err.Number) & ")")
        ' Callers can tell this failure apart from a completed check only through this False
        ' result, since the dialog is shown either way.
        Return False
    End Function
End Module
