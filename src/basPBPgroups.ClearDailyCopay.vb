' Clears the daily copayment amounts on every loaded prescription tier row when the current screen
' is one of the Rx cost-sharing screens. It reads the plan type from the PBP record set. For plan
' types 48 and 49 on the Rx General 1 screen it loads the tier rows itself. Each non-blank daily
' field is sent to SaveSQLToDatabase and blanked in matching text boxes on a painted form. The
' tier record set is removed again under the same condition that loaded it.
Partial Module basPBPgroups
    '/////////////////////////////////////////////////////////////////////////////////////////
    Public Sub ClearDailyCopay(ByRef currentscreentext As String, ByRef DEform As Form)
        Dim rsOBJ As DataRow
        Dim strTier, strTierType, strTable, strSQL, strQID, strPlanType As String
        Dim intCurRow, i As Integer
        Dim loadflag As Boolean = False
        ' Index 0 is left empty so that the loop from 1 to 7 maps straight onto the seven daily
        ' copay column names.
        Dim arrMRX() As String = New String(7) {"", "MRX_TIER_RSTD_COPAY_DAILY", "MRX_TIER_RSPFD_COPAY_DAILY", "MRX_TIER_RSSTD_COPAY_DAILY", "MRX_TIER_MOSTD_COPAY_DAILY", "MRX_TIER_MOSPFD_COPAY_DAILY", "MRX_TIER_MOSSTD_COPAY_DAILY", "MRX_TIER_LTCP_COPAY_DAILY"}
        strTable = ""
        strSQL = ""
        strQID = ""
        strPlanType = ""
        ' Both the PBP and PBPMRX record sets must already hold at least one row, or rows(0)
        ' fails.
        rsOBJ = ScreensetRecordSets("PBP").zdatatable.rows(0)
        strPlanType = rsOBJ.Item("PBP_A_PLAN_TYPE") & ""
        rsOBJ = ScreensetRecordSets("PBPMRX").zdatatable.rows(0)
        '   if prescription plans then make sure we have Rx_tier data loaded.
        If (strPlanType = "48" Or strPlanType = "49") And InStr(currentscreentext, "Rx General 1") > 0 Then
            ' Only tier type 1 rows for the current QID are loaded, ordered numerically by tier
            ' id. A failed load stops the routine before anything is cleared.
            loadflag = Load_One_To_Many_PublicRecordsets("PBPMRX_T", "select * from PBPMRX_T where qid='" & Replace(CurrentQID & "", "'", "''") & "' and MRX_TIER_TYPE_ID='1' order by val(MRX_TIER_ID)")
            If Not loadflag Then
                MsgBox("Data entry screens could not be loaded, data is in use by another user, try again later.")
                Exit Sub
            End If
        End If
        ' And binds tighter than Or here, so this reads (screen group And section) Or (plan 48/49
        ' on Rx General 1). For example, "Gap … Daily Copayment Amount" qualifies for any plan
        ' type.
        If (InStr(currentscreentext, "Pre-ICL") > 0 Or InStr(currentscreentext, "Gap") > 0 Or InStr(currentscreentext, "Medicare-Medicaid") > 0) And (InStr(currentscreentext, "Location Supply") > 0 Or InStr(currentscreentext, "Copayment and Coinsurance") > 0 Or InStr(currentscreentext, "Daily Copayment Amount") > 0) Or (strPlanType = "48" Or strPlanType = "49") And InStr(currentscreentext, "Rx General 1") > 0 Then
            If ScreensetRecordSets("PBPMRX_T").zdatatable.rows.count > 0 Then
                strTable = "PBPMRX_T"
                For intCurRow = 0 To ScreensetRecordSets("PBPMRX_T").zdatatable.Rows.Count - 1
                    strTier = ScreensetRecordSets("PBPMRX_T").zdatatable.rows(intCurRow).Item("MRX_TIER_ID") & ""
                    strTierType = ScreensetRecordSets("PBPMRX_T").zdatatable.rows(intCurRow).Item("MRX_TIER_TYPE_ID") & ""
                    strQID = ScreensetRecordSets("PBPMRX_T").zdatatable.rows(intCurRow).Item("QID") & ""
                    ' Restricts the save to the one tier row being processed, with quotes doubled.
                    strSQL = " WHERE mrx_tier_type_id = '" & Replace(strTierType, "'", "''") & "' AND mrx_tier_id = '" & Replace(strTier, "'", "''") & "' AND qid = '" & Replace(strQID, "'", "''") & "' "
                    '   blanks out daily limits for fields tied to mrx_tier
                    With ScreensetRecordSets("PBPMRX_T").zdatatable.Rows(intCurRow)
                        For i = 1 To 7
                            ' Blank columns are skipped, so they cause no database write or screen
                            ' change.
                            If Trim(.Item(arrMRX(i)) & "") <> "" Then
                                ' Nothing is passed as the value for this column on the row
                                ' selected by strSQL.
                                SaveSQLToDatabase(strTable, strSQL, arrMRX(i), Nothing)
                                '   blank screen out if onscreen
                                If DEform.Name = "frmPaint" Then
                                    For Each ctrlObj As Control In DEform.Controls
                                        If TypeOf ctrlObj Is TextBox Then
                                            ' A tier 2 box matches when its Tag contains DAILY
                                            ' and, for example, MRX_TIER_RSTD_COPAY_DAILY_2.
                                            If InStr(ctrlObj.Tag, "DAILY") > 0 And InStr(ctrlObj.Tag, arrMRX(i) & "_" & strTier) > 0 Then
                                                ctrlObj.Text = Nothing
                                                ctrlObj.Refresh()
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End With
                Next
            End If
        End If
        ' Uses the same test as the load above, so the record set is dropped only in the case
        ' where this routine loaded it.
        If (strPlanType = "48" Or strPlanType = "49") And InStr(currentscreentext, "Rx General 1") > 0 Then
            ScreensetRecordSets.Remove("PBPMRX_T")
        End If
    End Sub
    '/////////////////////////////////////////////////////////////////////////////////////////
End Module
