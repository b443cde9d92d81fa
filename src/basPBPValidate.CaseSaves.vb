' Handles the save of one section of a plan benefit record: it runs the cross-section checks for
' that section, then writes one UPDATE that resets the record's completion and upload fields and
' sets status columns. The PBP row, and for section C the PBPC row, are read from
' PublicDeclares.ScreensetRecordSets. The checks go through PublicDeclares.DataEntryOSBObject,
' keyed by locqid. When the enrollee type (section A) or the POS benefit (section C) changes, the
' user is asked to confirm, and a refusal writes the original value back. Status fragments are
' built up in StatusSQL and appended to the final UPDATE, so each check that runs can add its own
' column.
Partial Module basPBPValidate
    Public Sub PBPValidate_CaseSaves(ByVal status As String, ByVal view_only As Boolean, ByVal section As String, ByVal theOriginal_PBP_A_BEN_COV As String, ByVal theOriginal_PBP_C_POS_BENDESC_AMO As String, ByVal theOriginal_STATUS_A As String, ByVal locqid As String)

        On Error GoTo Err_PBP_validate
        Dim Sectiond_string As String = vbNullString
        Dim SQL As String = ""
        Dim StatusSQL As String = ""
        Dim prevbencov As String
        Dim plantypedesc As String = ""
        Dim zTable As DataRow
        ' A view-only session returns here, before any row is read or any database write is made.
        If view_only = True Then
            Exit Sub
        End If
        ' This reads the first row of the PBP table, so the screenset must already hold at least
        ' one row. The two values taken from it next are read before zTable is switched to PBPC in
        ' the section C branch.
        zTable = PublicDeclares.ScreensetRecordSets.Item("PBP").zDataTable.rows(0)
        If status = "C" Or status = "I" Then
            prevbencov = zTable.Item("PBP_A_PLAN_TYPE") & ""
            plantypedesc = zTable.Item("PBP_A_FFS_BID_B_YN") & ""
            If section = "B-1" Or section = "B-2" Then
                ' For B-1 and B-2, costs are copied before the OSB checks run, so those checks see
                ' the copied values.
                CopyMedicareCosts_to_NonMedicareCosts(section)
            End If
            If section = "A" Then
                If theOriginal_STATUS_A <> "1" Then
                    ' The prompt appears only when the stored enrollee type differs from the
                    ' original and prevbencov (read from PBP_A_PLAN_TYPE) is not one of the six
                    ' listed codes.
                    If theOriginal_PBP_A_BEN_COV <> Trim$("" & zTable.Item("pbp_a_ben_cov")) And prevbencov <> "32" And prevbencov <> "20" And prevbencov <> "29" And prevbencov <> "30" And prevbencov <> "07" And prevbencov <> "03" Then
                        Dim message As String = vbNullString
                        ' Only the original values "1" and "2" produce a message. Any other
                        ' original leaves the message empty, so there is no prompt and no OSB
                        ' rework.
                        If theOriginal_PBP_A_BEN_COV = "1" Then
                            message = message & "The Plan Benefit Enrollee Type has been changed.  Any Part A/B data in Section B1, Section B2, and Section D will be deleted.  Are you sure you want to change the Plan Benefit Enrollee Type?" & vbNewLine & vbNewLine & "Select OK to save the change OR select Cancel to undo the change."
                        ElseIf theOriginal_PBP_A_BEN_COV = "2" Then
                            message = message & "The Plan Benefit Enrollee Type has been changed.  Any Part B Only data in Section B1, Section B2, and Section D will be deleted.  Are you sure you want to change the Plan Benefit Enrollee Type?" & vbNewLine & vbNewLine & "Select OK to save the change OR select Cancel to undo the change."
                        End If
                        If message <> vbNullString Then
                            If Share.FuOKCancelMsgBox(message) = MsgBoxResult.Ok Then  'Disassociate OSB/PBP Rows
                                ' On OK, cached standard bid data is cleared, and then the three
                                ' OSB checks run against the new enrollee type.
                                If PublicDeclares.publicData.Contains(CacheLookup.STANDARDBIDDATA, locqid) Then
                                    PublicDeclares.publicData(CacheLookup.STANDARDBIDDATA).Clear()
                                End If
                                PublicDeclares.DataEntryOSBObject.Validate_wka_wkd_Amts(locqid, Trim$("" & zTable.Item("pbp_a_ben_cov")))
                                PublicDeclares.DataEntryOSBObject.Validate_wkb_wkd_BONLY_data(locqid)
                                PublicDeclares.DataEntryOSBObject.Validate_wkb_wkd_PARTAB_data(locqid)
                                ' For example, with prevbencov "48" and PBP_A_FFS_BID_B_YN not
                                ' "1", this adds ",STATUS_B13='2' ".
                                If plantypedesc <> "1" And (prevbencov = "48" Or prevbencov = "49") Then
                                    StatusSQL = StatusSQL & ",STATUS_B13='2' "
                                End If
                            Else 'Change the Plan Benefit Enrollee Type back
                                ' On Cancel, the original enrollee type is written back to the PBP
                                ' row.
                                SaveSQLToDatabase("PBP", PublicDeclares.ScreensetRecordSets.Item("PBP").where, "pbp_a_ben_cov", Trim$(theOriginal_PBP_A_BEN_COV & ""))
                            End If
                        End If
                    End If
                End If
                ' This runs on every section A save that reaches this point, whatever the prompt
                ' outcome was.
                PublicDeclares.DataEntryOSBObject.Validate_wka_Rx_sections(locqid)
            ElseIf Mid(section, 1, 1) = "B" And section <> "B-19" Then
                ' For section "B-14", Mid from position 3 gives "14", so the string becomes
                ' ";B14;". Section B-19 skips these OSB checks but still gets its status set
                ' below.
                Sectiond_string = ";B" & Trim$(Mid(section, 3)) & ";"
                PublicDeclares.DataEntryOSBObject.Update_OSB_Collection(locqid)
                PublicDeclares.DataEntryOSBObject.Validate_OSB_SectD_data_new(locqid, Sectiond_string)
            ElseIf section = "C" Then
                PublicDeclares.DataEntryOSBObject.Update_OSB_Collection(locqid)
                Sectiond_string = ";CPOS;"
                PublicDeclares.DataEntryOSBObject.Validate_OSB_SectD_data_new(locqid, Sectiond_string)
                Sectiond_string = ";CVT;"
                PublicDeclares.DataEntryOSBObject.Validate_OSB_SectD_data_new(locqid, Sectiond_string)
                zTable = PublicDeclares.ScreensetRecordSets.Item("PBPC").zDataTable.rows(0)
                ' For example, a prevbencov of "05" becomes ";05;", which is found in the list, so
                ' a change to the POS value is checked.
                If theOriginal_PBP_C_POS_BENDESC_AMO <> Trim$("" & zTable.Item("PBP_C_POS_BENDESC_AMO")) And InStr(";02;05;06;37;39;43;45;", ";" & prevbencov & ";") > 0 Then
                    Dim message As String = vbNullString
                    If theOriginal_PBP_C_POS_BENDESC_AMO = "2" Then
                        message = message & "The Section C POS Benefit has been changed.  Any Section D Plan Deductible and Maximum Enrollee Out of Pocket for Combined and Out-of-network benefit data will be deleted.   Are you sure you want to change the POS benefit?" & vbNewLine & vbNewLine & "Select Yes to save the change OR select No to undo the change."
                    ElseIf theOriginal_PBP_C_POS_BENDESC_AMO = "3" And Trim$("" & zTable.Item("PBP_C_POS_BENDESC_AMO")) = "2" Then
                        message = message & "The Section C POS Benefit has been changed.  Section D Plan Deductible and Maximum Enrollee Out of Pocket Data Entry screens for Combined and Out-of-Network benefit data are now available in Section D.  Are you sure you want to change the POS Benefit?" & vbNewLine & vbNewLine & "Select Yes to save the change OR select No to undo the change."
                    ElseIf theOriginal_PBP_C_POS_BENDESC_AMO = vbNullString And CBool(Trim$("" & zTable.Item("PBP_C_POS_BENDESC_AMO"))) Then
                        status = "I"
                        PublicDeclares.DataEntryOSBObject.Validate_wkc_wkd_POSOON_data(locqid)
                    End If
                    If message <> vbNullString Then
                        If Share.MsgBoxYN(message) = MsgBoxResult.Yes Then
                            PublicDeclares.DataEntryOSBObject.Validate_wkc_wkd_POSOON_data(locqid)
                        Else
                            ' On No, the original POS value is restored, PBP_C_POS_YN is set to
                            ' '1', section C is marked '2', and status becomes "I". Because status
                            ' is passed ByVal, only the status branches below see this change.
                            SQL = "UPDATE PBPC SET PBP_C_POS_BENDESC_AMO='" & Replace(Trim$(theOriginal_PBP_C_POS_BENDESC_AMO & ""), "'", "''") & "',PBP_C_POS_YN='1' " & PublicDeclares.ScreensetRecordSets.Item("PBPC").where
                            Transaction.TransactionExecute(PBPDataConn, SQL)
                            StatusSQL = StatusSQL & ",STATUS_C='2' "
                            status = "I"
                        End If
                    End If
                End If
            End If
        End If
        ' A status of "C" marks the saved section '3'. Any other status marks it '2' and also sets
        ' STATUS_A to '3', except when A itself is the section being saved.
        If status = "C" Then
            Select Case section
                Case "A", "C", "D", "RX"
                    ' Trim$ of the section name gives the column name directly, so "RX" becomes
                    ' STATUS_RX.
                    StatusSQL = StatusSQL & ",STATUS_" & Trim$(section) & "='3' "
                Case Else
                    If Mid(section, 1, 1) = "B" Then
                        Sectiond_string = ";B" & Trim$(Mid(section, 3)) & ";"
                        StatusSQL = StatusSQL & ",STATUS_B" & Trim$(Mid(section, 3)) & "='3' "
                    Else
                        Sectiond_string = vbNullString
                        ' An unrecognised section adds no status fragment, but the UPDATE below
                        ' still runs.
                        Share.MsgBox("An error occurred in PBPValidate_CaseSaves.  Please see your System Administrator.")
                    End If
            End Select
        Else
            Select Case section
                Case "A", "C", "D", "RX"
                    ' This is empty on purpose: if the section C undo already added STATUS_C='2',
                    ' a second STATUS_C assignment is not appended.
                    If section = "C" And InStr(StatusSQL, "STATUS_C") > 0 Then 'user already marked section C as invalid in the same dataentry
                    Else
                        StatusSQL = StatusSQL & ",STATUS_" & Trim$(section) & "='2' "
                    End If
                    If section <> "A" Then
                        StatusSQL = StatusSQL & ",STATUS_A='3' "
                    End If
                Case Else
                    If Mid(section, 1, 1) = "B" Then
                        Sectiond_string = ";B" & Trim$(Mid(section, 3)) & ";"
                        StatusSQL = StatusSQL & ",STATUS_B" & Trim$(Mid(section, 3)) & "='2' "
                        StatusSQL = StatusSQL & ",STATUS_A='3' "
                    Else
                        Sectiond_string = vbNullString
                        Share.MsgBox("An error occurred in PBPValidate_CaseSaves.  Please see your System Administrator.")
                    End If
            End Select
        End If
        ' Each StatusSQL fragment begins with a comma, so fragments join directly after
        ' pbp_a_service_area=Null and come before the WHERE clause from the screenset. The
        ' abstract date is today's date, formatted and passed through DateReplace.
        SQL = "UPDATE PBP SET CMPLTN_DT=null, acr_validate = Null, uploaded = Null, isinuse=Null,pbpver='2022.T1', ABSTDATE='" & DateReplace(Now().ToString("MM/dd/yyyy")) & "',pbp_a_service_area=Null " & StatusSQL & PublicDeclares.ScreensetRecordSets.Item("PBP").where
        Transaction.TransactionExecute(PBPDataConn, SQL)
        Exit Sub
Err_PBP_validate:
        Resume Next
    End Sub
End Module
