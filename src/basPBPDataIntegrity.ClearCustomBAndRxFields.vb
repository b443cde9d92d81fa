' Clears or resets dependent benefit fields and status flags in the PBP data tables when a plan's
' type, special-needs type or drug-benefit flag changes. Each routine doubles the quotes in the
' QIDs it receives. It then compares an old value with a new one and issues SQL through
' Transaction on PBPDataConn: it nulls dependent columns, recreates rows that hold only the QID,
' or moves status columns in the pbp table to 2. Callers choose the B-section work by passing
' b_section, and each section's checks run only when it matches. The deductible routine also reads
' field metadata from PBPDictConn to find which columns to clear.
Partial Module basPBPDataIntegrity

    ''' <summary>
    ''' Works on one QID and one worksheet section per call. The blocks for sections 4, 13 and 15
    ''' act only on a change between the old and new values they compare, so equal old and new
    ''' values leave them untouched. Sections 16 to 18 instead test membership in a plan-type list.
    ''' </summary>
    Public Sub Clear_WKB_Custom_Fields(ByVal locQID As String, _
                                       ByVal oldPlanType As String, _
                                       ByVal newPlanType As String, _
                                       ByVal b_section As String, _
                                       ByVal oldMRX_DRUG_BEN_YN As String, _
                                       ByVal newMRX_DRUG_BEN_YN As String, _
                                       ByVal oldSNPPlanType As String, _
                                       ByVal newSNPPlanType As String)

        Dim sql As String
        Dim hasrec As Boolean
        '*************************************************************
        hasrec = False
        sql = ""
        ' Doubles single quotes so the QID can sit inside the quoted SQL literals below; O'B
        ' becomes O''B, and every statement in this routine uses this copy.
        locQID = Replace(locQID, "'", "''")


        If b_section = "4" Then
            hasrec = False
            ' Only a move away from plan type 18 is checked here; a move into 18 leaves section 4
            ' as it is.
            If oldPlanType = "18" And newPlanType <> "18" Then
                ' Appending an empty string turns a Null copay into text, so Val yields 0 for it.
                ' A minimum or a maximum above 65 is each enough to set hasrec.
                If HasRecord("select qid from PBPB4 where val(PBP_B4A_COPAY_AMT_MC_MIN & '') > 65 and qid='" & locQID & "' ", PBPDataConn) = True Then
                    hasrec = True
                End If
                If HasRecord("select qid from PBPB4 where val(PBP_B4A_COPAY_AMT_MC_MAX & '') > 65 and qid='" & locQID & "' ", PBPDataConn) = True Then
                    hasrec = True
                End If
                If hasrec = True Then
                    ' Calls SaveSQLToDBRaw with table pbp, a filter, the column status_b4 and the
                    ' value 2; the filter skips rows whose status is null or already 1.
                    Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_b" & b_section & " is not null and status_b" & b_section & " <> '1' ", "status_b" & b_section, "2")

                End If

            End If

        End If


        If b_section = "13" Then
            ' The two SNP branches exclude each other. Entering type 3 only touches the status,
            ' and leaving type 3 only nulls the 13G fields. A move between two types other than 3
            ' does neither.
            If oldSNPPlanType <> "3" And newSNPPlanType = "3" Then
                sql = "UPDATE PBP set "
                ' In SQL a null STATUS_B13 fails the <> '1' test, so a null status stays null
                ' here, as it does with the explicit is not null filter used elsewhere.
                sql = sql & "STATUS_B13='2'" & " where qid='" & locQID & "' and STATUS_B13 <> '1' "
                Transaction.TransactionExecute(PBPDataConn, sql)
            ElseIf oldSNPPlanType = "3" And newSNPPlanType <> "3" Then
                ' Leaving SNP type 3 wipes every listed 13G entry for the QID, notes and
                ' attestation included.
                sql = "UPDATE PBPB13 set "
                sql = sql & " PBP_B13G_ATTESTATION = Null, "
                sql = sql & " PBP_B13G_AUTH_YN = Null, "
                sql = sql & " PBP_B13G_BENDESC_AMO = Null, "
                sql = sql & " PBP_B13G_BENDESC_SERVICE = Null, "
                sql = sql & " PBP_B13G_COINS_MAX_PCT = Null, "
                sql = sql & " PBP_B13G_COINS_MIN_PCT = Null, "
                sql = sql & " PBP_B13G_COINS_YN = Null, "
                sql = sql & " PBP_B13G_COPAY_MIN_AMT = Null, "
                sql = sql & " PBP_B13G_COPAY_MAX_AMT = Null, "
                sql = sql & " PBP_B13G_COPAY_YN = Null, "
                sql = sql & " PBP_B13G_DED_AMT = Null, "
                sql = sql & " PBP_B13G_DED_YN = Null, "
                sql = sql & " PBP_B13G_MAXENR_AMT = Null, "
                sql = sql & " PBP_B13G_MAXENR_PER = Null, "
                sql = sql & " PBP_B13G_MAXENR_YN = Null, "
                sql = sql & " PBP_B13G_MAXPLAN_AMT = Null, "
                sql = sql & " PBP_B13G_MAXPLAN_PER = Null, "
                sql = sql & " PBP_B13G_MAXPLAN_YN = Null, "
                sql = sql & " PBP_B13G_NOTES = Null, "
                sql = sql & " PBP_B13G_REFER_YN = Null"
                sql = sql & " WHERE  qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
            End If

            ' This MMP test is independent of the SNP test above, so one call can run both.
            ' Although it sits under section 13, it also edits the tables of sections 6, 7, 11 and
            ' 15.
            If isMMP(oldPlanType) = True And isMMP(newPlanType) = False Then
                ' The delete runs before the insert so that only a fresh row holding just the QID
                ' remains; its other columns take the table defaults. The pair also creates the
                ' row when none existed, and it is repeated for pbpb13_3 and pbpb13_4.
                sql = "DELETE FROM pbpb13_2 where qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                sql = "INSERT INTO pbpb13_2 (QID) VALUES ('" & locQID & "')"
                Transaction.TransactionExecute(PBPDataConn, sql)

                sql = "DELETE FROM pbpb13_3 where qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                sql = "INSERT INTO pbpb13_3 (QID) VALUES ('" & locQID & "')"
                Transaction.TransactionExecute(PBPDataConn, sql)

                sql = "DELETE FROM pbpb13_4 where qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                sql = "INSERT INTO pbpb13_4 (QID) VALUES ('" & locQID & "')"
                Transaction.TransactionExecute(PBPDataConn, sql)

                ' Leaving MMP nulls only the MM columns in the section 6, 7, 11 and 15 tables.
                ' Each UPDATE changes nothing if the QID has no row in that table.
                sql = "UPDATE PBPB6 set "
                sql = sql & "PBP_B6_MM_ADDL_SERVICE_OTHER1 = Null, "
                sql = sql & "PBP_B6_MM_MAXPLAN_PER = Null, "
                sql = sql & "PBP_B6_MM_COPAY_ADDL_MAX = Null, "
                sql = sql & "PBP_B6_MM_AUTH_YN = Null, "
                sql = sql & "PBP_B6_MM_COINS_OTHER1_MIN = Null, "
                sql = sql & "PBP_B6_MM_NMC_YN = Null, "
                sql = sql & "PBP_B6_MM_COPAY_OTHER2_MAX = Null, "
                sql = sql & "PBP_B6_MM_COPAY_OTHER1_MIN = Null, "
                sql = sql & "PBP_B6_MM_COPAY_OTHER1_MAX = Null, "
                sql = sql & "PBP_B6_MM_COINS_ADDL_MAX = Null, "
                sql = sql & "PBP_B6_MM_MAXPLAN_YN = Null, "
                sql = sql & "PBP_B6_MM_COINS_PCS_MIN = Null, "
                sql = sql & "PBP_B6_MM_COPAY_SERVICES = Null, "
                sql = sql & "PBP_B6_MM_COPAY_YN = Null, "
                sql = sql & "PBP_B6_MM_COPAY_PCS_MIN = Null, "
                sql = sql & "PBP_B6_MM_COPAY_PCS_MAX = Null, "
                sql = sql & "PBP_B6_MM_COPAY_OTHER2_MIN = Null, "
                sql = sql & "PBP_B6_MM_COINS_ADDL_MIN = Null, "
                sql = sql & "PBP_B6_MM_COINS_SERVICES = Null, "
                sql = sql & "PBP_B6_MM_COINS_YN = Null, "
                sql = sql & "PBP_B6_MM_MAXPLAN_AMT = Null, "
                sql = sql & "PBP_B6_MM_ADDL_SERVICE_OTHER2 = Null, "
                sql = sql & "PBP_B6_MM_LIMIT_UNIT_NUM_AHC = Null, "
                sql = sql & "PBP_B6_MM_LIMIT_UNIT_PER_OTH2 = Null, "
                sql = sql & "PBP_B6_MM_LIMIT_UNIT_NUM_OTH2 = Null, "
                sql = sql & "PBP_B6_MM_LIMIT_UNIT_TYPE_OTH2 = Null, "
                sql = sql & "PBP_B6_MM_LIMIT_UNIT_PER_OTH1 = Null, "
                sql = sql & "PBP_B6_MM_LIMIT_UNIT_NUM_OTH1 = Null, "
                sql = sql & "PBP_B6_MM_LIMIT_UNIT_TYPE_OTH1 = Null, "
                sql = sql & "PBP_B6_MM_LIMIT_UNIT_PER_PC = Null, "
                sql = sql & "PBP_B6_MM_LIMIT_UNIT_NUM_PC = Null, "
                sql = sql & "PBP_B6_MM_COPAY_ADDL_MIN = Null, "
                sql = sql & "PBP_B6_MM_LIMIT_UNIT_PER_AHC = Null, "
                sql = sql & "PBP_B6_MM_NOTES = Null, "
                sql = sql & "PBP_B6_MM_LIMIT_UNIT_TYPE_AHC = Null, "
                sql = sql & "PBP_B6_MM_LIMIT_SERVICES = Null, "
                sql = sql & "PBP_B6_MM_LIMIT_YN = Null, "
                sql = sql & "PBP_B6_MM_REFER_YN = Null, "
                sql = sql & "PBP_B6_MM_COINS_OTHER2_MAX = Null, "
                sql = sql & "PBP_B6_MM_COINS_OTHER2_MIN = Null, "
                sql = sql & "PBP_B6_MM_COINS_OTHER1_MAX = Null, "
                sql = sql & "PBP_B6_MM_SERVICES = Null, "
                sql = sql & "PBP_B6_MM_COINS_PCS_MAX = Null, "
                sql = sql & "PBP_B6_MM_LIMIT_UNIT_TYPE_PC = Null "
                sql = sql & " WHERE  qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)

                ' One statement covers both the 7C and the 7I MM groups.
                sql = "UPDATE PBPB7 set "
                sql = sql & "PBP_B7C_MM_ADDL_SERVICE_OTHER1 = Null, "
                sql = sql & "PBP_B7C_MM_AUTH_YN = Null, "
                sql = sql & "PBP_B7C_MM_COINS_PCT_MIN = Null, "
                sql = sql & "PBP_B7C_MM_COINS_PCT_MAX = Null, "
                sql = sql & "PBP_B7C_MM_COINS_YN = Null, "
                sql = sql & "PBP_B7C_MM_COPAY_AMT_MIN = Null, "
                sql = sql & "PBP_B7C_MM_COPAY_AMT_MAX = Null, "
                sql = sql & "PBP_B7C_MM_COPAY_YN = Null, "
                sql = sql & "PBP_B7C_MM_MAXPLAN_AMT = Null, "
                sql = sql & "PBP_B7C_MM_MAXPLAN_PER = Null, "
                sql = sql & "PBP_B7C_MM_MAXPLAN_YN = Null, "
                sql = sql & "PBP_B7C_MM_NMC_YN = Null, "
                sql = sql & "PBP_B7C_MM_NOTES = Null, "
                sql = sql & "PBP_B7C_MM_REFER_YN = Null, "
                sql = sql & "PBP_B7I_MM_ADDL_SERVICE_OTHER1 = Null, "
                sql = sql & "PBP_B7I_MM_ADDL_SERVICE_OTHER2 = Null, "
                sql = sql & "PBP_B7I_MM_AUTH_YN = Null, "
                sql = sql & "PBP_B7I_MM_COINS_OTHER1_MAX = Null, "
                sql = sql & "PBP_B7I_MM_COINS_OTHER1_MIN = Null, "
                sql = sql & "PBP_B7I_MM_COINS_OTHER2_MAX = Null, "
                sql = sql & "PBP_B7I_MM_COINS_OTHER2_MIN = Null, "
                sql = sql & "PBP_B7I_MM_COINS_SERVICES = Null, "
                sql = sql & "PBP_B7I_MM_COINS_YN = Null, "
                sql = sql & "PBP_B7I_MM_COPAY_OTHER1_MAX = Null, "
                sql = sql & "PBP_B7I_MM_COPAY_OTHER1_MIN = Null, "
                sql = sql & "PBP_B7I_MM_COPAY_OTHER2_MAX = Null, "
                sql = sql & "PBP_B7I_MM_COPAY_OTHER2_MIN = Null, "
                sql = sql & "PBP_B7I_MM_COPAY_SERVICES = Null, "
                sql = sql & "PBP_B7I_MM_COPAY_YN = Null, "
                sql = sql & "PBP_B7I_MM_MAXPLAN_AMT = Null, "
                sql = sql & "PBP_B7I_MM_MAXPLAN_PER = Null, "
                sql = sql & "PBP_B7I_MM_MAXPLAN_YN = Null, "
                sql = sql & "PBP_B7I_MM_NMC_YN = Null, "
                sql = sql & "PBP_B7I_MM_NOTES = Null, "
                sql = sql & "PBP_B7I_MM_REFER_YN = Null, "
                sql = sql & "PBP_B7I_MM_SERVICES = Null "
                sql = sql & " WHERE  qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)

                ' One statement covers both the 11A and the 11B MM groups.
                sql = "UPDATE PBPB11 set "
                sql = sql & "PBP_B11A_MM_ADD_SERVICE_OTHER1 = Null, "
                sql = sql & "PBP_B11A_MM_ADD_SERVICE_OTHER2 = Null, "
                sql = sql & "PBP_B11A_MM_AUTH_YN = Null, "
                sql = sql & "PBP_B11A_MM_COINS_DME_MAX = Null, "
                sql = sql & "PBP_B11A_MM_COINS_DME_MIN = Null, "
                sql = sql & "PBP_B11A_MM_COINS_OTHER1_MAX = Null, "
                sql = sql & "PBP_B11A_MM_COINS_OTHER1_MIN = Null, "
                sql = sql & "PBP_B11A_MM_COINS_OTHER2_MAX = Null, "
                sql = sql & "PBP_B11A_MM_COINS_OTHER2_MIN = Null, "
                sql = sql & "PBP_B11A_MM_COINS_SERVICES = Null, "
                sql = sql & "PBP_B11A_MM_COINS_YN = Null, "
                sql = sql & "PBP_B11A_MM_COPAY_DME_MAX = Null, "
                sql = sql & "PBP_B11A_MM_COPAY_DME_MIN = Null, "
                sql = sql & "PBP_B11A_MM_COPAY_OTHER1_MAX = Null, "
                sql = sql & "PBP_B11A_MM_COPAY_OTHER1_MIN = Null, "
                sql = sql & "PBP_B11A_MM_COPAY_OTHER2_MAX = Null, "
                sql = sql & "PBP_B11A_MM_COPAY_OTHER2_MIN = Null, "
                sql = sql & "PBP_B11A_MM_COPAY_SERVICES = Null, "
                sql = sql & "PBP_B11A_MM_COPAY_YN = Null, "
                sql = sql & "PBP_B11A_MM_MAXPLAN_AMT = Null, "
                sql = sql & "PBP_B11A_MM_MAXPLAN_PER = Null, "
                sql = sql & "PBP_B11A_MM_MAXPLAN_YN = Null, "
                sql = sql & "PBP_B11A_MM_NMC_YN = Null, "
                sql = sql & "PBP_B11A_MM_NOTES = Null, "
                sql = sql & "PBP_B11A_MM_REFER_YN = Null, "
                sql = sql & "PBP_B11A_MM_SERVICES = Null, "
                sql = sql & "PBP_B11B_MM_ADD_SERVICE_OTHER1 = Null, "
                sql = sql & "PBP_B11B_MM_AUTH_YN = Null, "
                sql = sql & "PBP_B11B_MM_COINS_PCT = Null, "
                sql = sql & "PBP_B11B_MM_COINS_YN = Null, "
                sql = sql & "PBP_B11B_MM_COPAY_AMT = Null, "
                sql = sql & "PBP_B11B_MM_COPAY_YN = Null, "
                sql = sql & "PBP_B11B_MM_MAXPLAN_AMT = Null, "
                sql = sql & "PBP_B11B_MM_MAXPLAN_PER = Null, "
                sql = sql & "PBP_B11B_MM_MAXPLAN_YN = Null, "
                sql = sql & "PBP_B11B_MM_NMC_YN = Null, "
                sql = sql & "PBP_B11B_MM_NOTES = Null, "
                sql = sql & "PBP_B11B_MM_REFER_YN = Null "
                sql = sql & " WHERE  qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)

                sql = "UPDATE PBPB15 set "
                ' For section 15 only the Medicaid flag is cleared here; MRX_B_HI_YN keeps its
                ' value.
                sql = sql & " MRX_B_HI_MCAID_YN = Null "
                sql = sql & " WHERE  qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
            ElseIf isMMP(oldPlanType) = False And isMMP(newPlanType) = True Then
                ' Joining MMP moves each listed section status from 3 to 2 and status_a from 4 to
                ' 3. The where clauses leave rows with any other status as they are.
                hasrec = False
                sql = "UPDATE pbp set status_b13='2' where status_b13 = '3' and qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                sql = "UPDATE pbp set status_b6='2' where status_b6 = '3' and qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                sql = "UPDATE pbp set status_b7='2' where status_b7 = '3' and qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                sql = "UPDATE pbp set status_b11='2' where status_b11 = '3' and qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                sql = "UPDATE pbp set status_b15='2' where status_b15 = '3' and qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                sql = "UPDATE pbp set status_a='3' where status_a = '4' and qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
            End If

        End If


        If b_section = "15" Then
            hasrec = False
            ' When the drug benefit flag leaves 1, both HI flags are nulled. When it becomes 1,
            ' only status_b15 is set to 2, through the same filter used for section 4. A change
            ' between two values other than 1 does neither.
            If oldMRX_DRUG_BEN_YN = "1" And newMRX_DRUG_BEN_YN <> "1" Then
                sql = "UPDATE PBPB15 set "
                sql = sql & "MRX_B_HI_YN=null, MRX_B_HI_MCAID_YN=null where qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
            ElseIf newMRX_DRUG_BEN_YN = "1" And oldMRX_DRUG_BEN_YN <> "1" Then
                Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_b" & b_section & " is not null and status_b" & b_section & " <> '1' ", "status_b" & b_section, "2")

            End If

        End If

        ' Comparison binds tighter than And, so this reads (old found) And (new position). With a
        ' True left side the And returns the InStr position, which is nonzero only when the new
        ' type is found. The fields are cleared unless both types appear in the list: old 04 and
        ' new 31 keep them, while old 04 with new 01, or old 01 with new 01, clear them.
        If b_section = "16" And Not CBool(InStr(";04;31;09;40;08;44;47;", oldPlanType) > 0 And InStr(";04;31;09;40;08;44;47;", newPlanType)) Then
            hasrec = False
            sql = "UPDATE PBPB16 set PBP_B16A_MAXPLAN_IN_OON=null,PBP_B16B_MAXPLAN_IN_OON=null where qid='" & locQID & "'"
            Transaction.TransactionExecute(PBPDataConn, sql)
        End If

        ' Uses the same list test as section 16, applied to the PBPB17 max-plan in and
        ' out-of-network fields.
        If b_section = "17" And Not CBool(InStr(";04;31;09;40;08;44;47;", oldPlanType) > 0 And InStr(";04;31;09;40;08;44;47;", newPlanType)) Then
            hasrec = False
            sql = "UPDATE PBPB17 set PBP_B17A_MAXPLAN_IN_OON=null,PBP_B17B_MAXPLAN_IN_OON=null where qid='" & locQID & "'"
            Transaction.TransactionExecute(PBPDataConn, sql)
        End If

        ' Uses the same list test again, for the PBPB18 max-plan fields.
        If b_section = "18" And Not CBool(InStr(";04;31;09;40;08;44;47;", oldPlanType) > 0 And InStr(";04;31;09;40;08;44;47;", newPlanType)) Then
            hasrec = False
            sql = "UPDATE PBPB18 set PBP_B18A_MAXPLAN_IN_OON=null,PBP_B18B_MAXPLAN_IN_OON=null where qid='" & locQID & "'"
            Transaction.TransactionExecute(PBPDataConn, sql)
        End If


    End Sub

    ''' <summary>
    ''' Applies the drug-side resets for a plan type change. It takes no section number, so every
    ''' call evaluates both checks below.
    ''' </summary>
    Public Sub Clear_WKRx_Custom_Fields(ByVal locQID As String, _
                                       ByVal oldPlanType As String, _
                                       ByVal newPlanType As String, _
                                       ByVal newplatinoflag As String, _
                                       ByVal iscopy As Boolean)

        Dim sql As String
        '*************************************************************
        sql = ""
        locQID = Replace(locQID, "'", "''")

        'MRX plans
        If newPlanType = "32" And oldPlanType <> "32" Then
            'check for record in MRXYY
            If HasRecord("select qid from PBPMRX where MRX_BENEFIT_TYPE not in ('1','2') and qid='" & locQID & "' ", PBPDataConn) Then
                ' Reached only when MRX_BENEFIT_TYPE holds a value other than 1 or 2. A null type
                ' does not match NOT IN, so a value of 3 is cleared here while a null or 1 is
                ' kept.
                sql = "UPDATE PBPMRX set MRX_BENEFIT_TYPE=null" & " where qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                ' Marks status_rx as 2 after the reset, with the same null and 1 exclusions used
                ' for the B sections.
                Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_rx is not null and status_rx <> '1' ", "status_rx", "2")

            End If
        End If
        'PDP plans
        If (newPlanType = "48" Or newPlanType = "49") And oldPlanType <> "48" And oldPlanType <> "49" Or newPlanType <> "48" And newPlanType <> "49" And (oldPlanType = "48" Or oldPlanType = "49") Then
            ' Because And binds before Or, the test above reads (into 48 or 49 from outside) Or
            ' (out of 48 or 49 from inside). A switch from 48 to 49 matches neither side and
            ' leaves status_rx alone, while 48 to 01 sets it to 2.
            Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_rx is not null and status_rx <> '1' ", "status_rx", "2")

        End If

        If iscopy Then
            'if from PY
            If newplatinoflag = "1" Then
                If HasRecord("select qid from PBP where qid='" & locQID & "' and PBP_A_PLATINO_YN='1'", PBPDataConn) Then

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checks the deductible Y/N answers of fromlocQID and, if any field shown on this section's
    ''' worksheet is 1 there, clears those answers on tolocQID. The check reads one QID while the
    ''' updates and the status change apply to the other.
    ''' </summary>
    Public Sub Clear_WKB_RPPO_Deductible_Fields(ByVal fromlocQID As String, _
                                       ByVal tolocQID As String, _
                                       ByVal oldPlanType As String, _
                                       ByVal newPlanType As String, _
                                       ByVal b_section As String)
        '******************************************************************
        Dim sql As String = ""
        Dim pname As System.Data.DataSet = Nothing
        Dim pname2 As System.Data.DataSet = Nothing
        Dim i, j, k As Integer
        Dim fs1 As String = ""
        Dim fs2 As String = ""
        Dim fromclause As String = ""
        Dim fromclause2 As String = ""
        Dim wc As String = ""
        Dim wc2 As String = ""
        Dim cnt, cnt2 As Integer
        Dim savefilename As String = ""
        Dim prevfilename As String = ""
        Dim filecount As Integer
        ' Grows by one slot per metadata row, so index i holds the UPDATE for row i and UBound is
        ' the row count minus one when the statements run.
        Dim zsql() As String = Nothing

        fromlocQID = Replace(fromlocQID, "'", "''")
        tolocQID = Replace(tolocQID, "'", "''")

        'PC
        '04,31-no b1a,b1b,b2 b7
        'RX
        '--b13g
        '***********************
        If (newPlanType = "31" Or newPlanType = "04") And oldPlanType <> "31" Then
            'Clear MC plan only fields

            'Get fieldnames for deductible y/n on screen
            sql = " select m.fieldname, m.pcfile  "
            ' The joins keep only fields that appear on a view in the screen set WKSHTB plus the
            ' section number, such as WKSHTB7 for section 7, so listed fields of other sections
            ' drop out.
            sql = sql & " from  master m, views v, screenlevel_xwalktest s "
            sql = sql & " where m.fieldname=v.fieldname "
            sql = sql & " and v.screenname=s.screenname "
            sql = sql & " and s.screensetname='WKSHTB" & b_section & "' "
            sql = sql & " and m.fieldname in( "
            sql = sql & " 'PBP_B1A_DED_YN', "
            sql = sql & " 'PBP_B1A_DED_YN_BONLY', "
            sql = sql & " 'PBP_B1B_DED_YN', "
            sql = sql & " 'PBP_B1B_DED_YN_BONLY', "
            sql = sql & " 'PBP_B2_DED_YN', "
            sql = sql & " 'PBP_B2_DED_YN_BONLY', "
            sql = sql & " 'PBP_B3_DED_YN', "
            sql = sql & " 'PBP_B4C_DED_YN', "
            sql = sql & " 'PBP_B5_DED_YN', "
            sql = sql & " 'PBP_B6_DED_YN', "
            sql = sql & " 'PBP_B7A_DED_YN', "
            sql = sql & " 'PBP_B7B_DED_YN', "
            sql = sql & " 'PBP_B7C_DED_YN', "
            sql = sql & " 'PBP_B7D_DED_YN', "
            sql = sql & " 'PBP_B7E_DED_YN', "
            sql = sql & " 'PBP_B7F_DED_YN', "
            sql = sql & " 'PBP_B7G_DED_YN', "
            sql = sql & " 'PBP_B7H_DED_YN', "
            sql = sql & " 'PBP_B7I_DED_YN', "
            sql = sql & " 'PBP_B7J_DED_YN', "
            sql = sql & " 'PBP_B7K_DED_YN', "
            sql = sql & " 'PBP_B8A_DED_YN', "
            sql = sql & " 'PBP_B8B_DED_YN', "
            sql = sql & " 'PBP_B9A_DED_YN', "
            sql = sql & " 'PBP_B9B_DED_YN', "
            sql = sql & " 'PBP_B9C_DED_YN', "
            sql = sql & " 'PBP_B9D_DED_YN', "
            sql = sql & " 'PBP_B10A_DED_YN', "
            sql = sql & " 'PBP_B10B_DED_YN', "
            sql = sql & " 'PBP_B11A_DED_YN', "
            sql = sql & " 'PBP_B11B_DED_YN', "
            sql = sql & " 'PBP_B11C_DED_YN', "
            sql = sql & " 'PBP_B12_DED_YN', "
            sql = sql & " 'PBP_B13A_DED_YN', "
            sql = sql & " 'PBP_B13B_DED_YN', "
            sql = sql & " 'PBP_B13C_DED_YN', "
            sql = sql & " 'PBP_B13D_DED_YN', "
            sql = sql & " 'PBP_B13E_DED_YN', "
            sql = sql & " 'PBP_B13F_DED_YN', "
            sql = sql & " 'PBP_B13G_DED_YN', "
            sql = sql & " 'PBP_B14B_DED_YN', "
            sql = sql & " 'PBP_B14C_DED_YN', "
            sql = sql & " 'PBP_B14D_DED_YN', "
            sql = sql & " 'PBP_B14E_DED_YN', "
            sql = sql & " 'MRX_B_DED_YN', "
            sql = sql & " 'PBP_B16A_DED_YN', "
            sql = sql & " 'PBP_B16B_DED_YN', "
            sql = sql & " 'PBP_B17A_DED_YN', "
            sql = sql & " 'PBP_B17B_DED_YN', "
            sql = sql & " 'PBP_B18A_DED_YN', "
            sql = sql & " 'PBP_B18B_DED_YN', "
            sql = sql & " 'PBP_B20_DED_YN') "
            ' Ordering by pcfile keeps each file's fields contiguous, which the from-clause
            ' builder below needs to add each file only once.
            sql = sql & " order by m.pcfile "
            ' The metadata comes from the dictionary connection, while the data check and the
            ' updates below go to PBPDataConn.
            pname = Transaction.OpenRecordset(sql, PBPDictConn, Nothing)

            ' With no matching fields nothing is built or run, and only pname is disposed.
            If pname.Tables("BASE").Rows.Count > 0 Then
                For i = 0 To pname.Tables("BASE").Rows.Count - 1
                    With pname.Tables("BASE").Rows(i)


                        ReDim Preserve zsql(i)
                        ' Each UPDATE nulls its field only where it is 1 on the target QID, so
                        ' other answers survive.
                        zsql(i) = "UPDATE " & .Item("pcfile") & " SET " & .Item("fieldname") & "=null where qid='" & tolocQID & "' and " & .Item("fieldname") & "='1'"


                        'build from clause for delete query
                        If prevfilename <> .Item("pcfile") & vbNullString Then
                            ' A change of pcfile from the previous row opens a new alias a1, a2
                            ' and so on. prevfilename starts empty, so the first row always opens
                            ' a1, and appending vbNullString turns a DBNull pcfile into text for
                            ' the comparison.
                            filecount = filecount + 1
                            savefilename = savefilename & .Item("pcfile") & " a" & filecount & ","

                            If filecount > 1 Then
                                ' Chains each new alias to the one before it on qid; three files
                                ' give ' and a2.qid=a1.qid  and a3.qid=a2.qid '.
                                fromclause = fromclause & " and a" & filecount & ".qid=a" & filecount - 1 & ".qid "
                            End If
                        End If
                        ' Field names go in unqualified, ORed together.
                        wc = wc & .Item("fieldname") & " ='1' or "

                        prevfilename = .Item("pcfile")
                    End With
                Next
                ' Drops the trailing comma, so 'X a1,Y a2,' becomes 'X a1,Y a2 '.
                savefilename = Mid(savefilename, 1, Len(savefilename) - 1) & " "

                ' Cutting three characters removes the final 'or ', so "A ='1' or B ='1' or "
                ' becomes "(A ='1' or B ='1' )".
                wc = " (" & Mid(wc, 1, Len(wc) - 3) & ") "


                'if a record exists in these files and these elements are 1 then delete from that file
                sql = "select count(*) as thecnt from " & savefilename & " WHERE a1.qid='" & fromlocQID & "' " & fromclause & " AND " & wc
                ' The files are joined on qid, so the count is nonzero only when every listed file
                ' has a row for fromlocQID and at least one listed field there is 1.
                pname2 = Transaction.OpenRecordset(sql, PBPDataConn, Nothing)

                If pname2.Tables("BASE").Rows.Count > 0 Then
                    With pname2.Tables("BASE").Rows(0)
                        ' Any positive count runs every prepared UPDATE, not only those for fields
                        ' that were 1, yet each UPDATE still changes a field only where it equals
                        ' 1 on tolocQID.
                        If .Item("thecnt") > 0 Then
                            For k = 0 To UBound(zsql)
                                Transaction.TransactionExecute(PBPDataConn, zsql(k))
                            Next

                            ' The status change uses tolocQID and the caller's section, with the
                            ' same null and 1 exclusions as the other routines.
                            Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & tolocQID & "' and status_b" & b_section & " is not null and status_b" & b_section & " <> '1' ", "status_b" & b_section, "2")

                        End If
                    End With
                End If
            End If

            ' Disposes the metadata set on every path inside the type check, including when it had
            ' no rows.
            pname.Dispose()
        End If
        '***********************


    End Sub

End Module
