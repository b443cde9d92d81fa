' Fills in blank daily copay fields on Part D tier rows by dividing each tier's one-month copay by
' its day count. Plan type and benefit flags come from the first PBP and PBPMRX rows. The tier
' rows come from the PBPMRX_T recordset, which this routine loads itself for plan types 48 and 49
' on the Rx General 1 screen and removes again afterwards. Each daily value is written back
' through basSilverPlatter.SaveSQLToDatabase_RxPrePop. When the form is frmPaint, the matching
' text boxes are also updated on screen.
Imports PBP2022.Share
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6
Imports System.Data.OleDb

Partial Module basPBPgroups

    ''' <summary>
    ''' currentscreentext decides, by substring tests, which columns are read and whether anything
    ''' runs at all; DEform is only touched when its name is frmPaint.
    ''' </summary>
    Sub CalculateDailyCopay(ByRef currentscreentext As String, ByRef DEform As Windows.Forms.Form)
        ' This handler covers only the declarations; the GoTo handler below replaces it before any
        ' recordset is read.
        On Error Resume Next
        Dim temprow As DataRow
        Dim It As String = Nothing
        Dim TType As String = Nothing
        Dim Table As String = ""
        Dim Where As String = ""
        Dim QID As String = ""
        Dim plan_type As String = ""
        Dim X As Integer = 0
        Dim gt As String = Nothing
        Dim gtd As String = Nothing
        Dim ln As String = Nothing
        Dim btype As String
        Dim reslt As String
        Dim cs As String
        Dim tidown As Boolean
        Dim csts As String
        Dim amt As String
        Dim dayct As String
        Dim ctrls(7) As String
        Dim vals(7) As String
        Dim nums(7) As String
        Dim R As Integer
        Dim Y As Integer
        Dim C As Control
        Dim load_tiered_flat As Boolean = False

        ' Any error ends the sub at LoadError, which reports the error and removes PBPMRX_T if
        ' this sub loaded it.
        On Error GoTo LoadError

        ' Only row 0 of PBP and of PBPMRX is read, so plan type and the cost-share flags apply to
        ' every tier row alike.
        temprow = ScreensetRecordSets("PBP").zDataTable.rows(0)
        plan_type = temprow.Item("PBP_A_PLAN_TYPE") & vbNullString

        temprow = ScreensetRecordSets("PBPMRX").zDataTable.rows(0)
        btype = temprow.Item("MRX_BENEFIT_TYPE") & vbNullString
        cs = temprow.Item("MRX_ALT_PRE_ICL_COST_SHARE_MMP") & vbNullString
        reslt = temprow.Item("MRX_ALT_PRE_ICL_EXCLUD_ONLY_YN") & vbNullString
        ' For benefit type 2 the cost-share-applies flag comes from a different column; ln later
        ' gates the calculation together with cs and reslt.
        If btype = "2" Then
            ln = temprow.Item("MRX_AE_CSTSHR_APPLY") & vbNullString
        Else
            ln = temprow.Item("MRX_ALT_PRE_ICL_COST_SHARE") & vbNullString
        End If

        gt = temprow.Item("MRX_ALT_GAP_COVG_TIER") & vbNullString
        ' Each "1" at position X (from 2) adds X-1, and a leading "1" adds Len(gt) because X ends
        ' one past the length: gt "101" gives ";2;3;". An empty or blank gt gives ";0;".
        If Trim(gt) <> Nothing Then
            For X = 2 To Len(gt)
                If Mid(gt, X, 1) = "1" Then gtd = gtd & ";" & X - 1
            Next X
            If Mid(gt, 1, 1) = "1" Then gtd = gtd & ";" & X - 1
            gtd = gtd & ";"
        Else
            gtd = ";0;"
        End If

        ' ctrls, vals and nums are parallel, indexed 1 to 7 with slot 0 unused: the daily column
        ' to fill, the amount column and the day-count column. Slots 2/3 and 5/6 share the same
        ' day-count column.
        ctrls(1) = "MRX_TIER_RSTD_COPAY_DAILY"
        ctrls(2) = "MRX_TIER_RSPFD_COPAY_DAILY"
        ctrls(3) = "MRX_TIER_RSSTD_COPAY_DAILY"
        ctrls(4) = "MRX_TIER_MOSTD_COPAY_DAILY"
        ctrls(5) = "MRX_TIER_MOSPFD_COPAY_DAILY"
        ctrls(6) = "MRX_TIER_MOSSTD_COPAY_DAILY"
        ctrls(7) = "MRX_TIER_LTCP_COPAY_DAILY"

        ' Medicare-Medicaid screens and plan types 48/49 take the MMP maximum amounts, which are
        ' shared by the three retail and the three mail-order slots. Other screens use each slot's
        ' own one-month copay.
        If InStr(currentscreentext, "Medicare-Medicaid") > 0 Or plan_type = "48" Or plan_type = "49" Then
            vals(1) = "MRX_TIER_COPAY_AMT_RSTD_MMPMAX"
            vals(2) = "MRX_TIER_COPAY_AMT_RSTD_MMPMAX"
            vals(3) = "MRX_TIER_COPAY_AMT_RSTD_MMPMAX"
            vals(4) = "MRX_TIER_COPAY_AMT_MSTD_MMPMAX"
            vals(5) = "MRX_TIER_COPAY_AMT_MSTD_MMPMAX"
            vals(6) = "MRX_TIER_COPAY_AMT_MSTD_MMPMAX"
            vals(7) = "MRX_TIER_COPAY_AMT_LTC_MMPMAX"
        Else
            vals(1) = "MRX_TIER_RSTD_COPAY_1M"
            vals(2) = "MRX_TIER_RSPFD_COPAY_1M"
            vals(3) = "MRX_TIER_RSSTD_COPAY_1M"
            vals(4) = "MRX_TIER_MOSTD_COPAY_1M"
            vals(5) = "MRX_TIER_MOSPFD_COPAY_1M"
            vals(6) = "MRX_TIER_MOSSTD_COPAY_1M"
            vals(7) = "MRX_TIER_LTCP_COPAY_1M"
        End If

        nums(1) = "MRX_TIER_RSTD_1M_NUM"
        nums(2) = "MRX_TIER_RSPLT_1M_NUM"
        nums(3) = "MRX_TIER_RSPLT_1M_NUM"
        nums(4) = "MRX_TIER_MOSTD_1M_NUM"
        nums(5) = "MRX_TIER_MOSPLT_1M_NUM"
        nums(6) = "MRX_TIER_MOSPLT_1M_NUM"
        nums(7) = "MRX_TIER_LTCP_1M"

        ' Loads only tier type 1 rows, ordered numerically by tier id; if the load fails, the sub
        ' exits before anything is written.
        If (plan_type = "48" Or plan_type = "49") And InStr(currentscreentext, "Rx General 1") > 0 Then
            load_tiered_flat = Load_One_To_Many_PublicRecordsets("PBPMRX_T", "select * from PBPMRX_T where qid='" & CurrentQID & "' and MRX_TIER_TYPE_ID='1' order by val(MRX_TIER_ID)")
            If Not load_tiered_flat Then
                MsgBox("Data entry screens could not be loaded, data is in use by another user, try again later.")
                Exit Sub
            End If
        End If

        ' Runs only on cost-share or daily-copay screens for Pre-ICL, Gap or Medicare-Medicaid, or
        ' on the two MMP screens for plan types 48/49.
        If ((InStr(currentscreentext, "Pre-ICL") > 0 Or InStr(currentscreentext, "Gap") > 0 Or InStr(currentscreentext, "Medicare-Medicaid") > 0) And (InStr(currentscreentext, "Location Supply") > 0 Or InStr(currentscreentext, "Copayment and Coinsurance") > 0 Or InStr(currentscreentext, "Daily Copayment Amount") > 0)) Or ((plan_type = "48" Or plan_type = "49") And (InStr(currentscreentext, "Rx General 1") > 0 Or InStr(currentscreentext, "Medicare-Medicaid Copayment") > 0)) Then
            If ScreensetRecordSets("PBPMRX_T").zDataTable.rows.count > 0 Then
                Table = "PBPMRX_T"
                For R = 0 To ScreensetRecordSets("PBPMRX_T").zDataTable.Rows.Count - 1
                    It = ScreensetRecordSets("PBPMRX_T").zDataTable.rows(R).Item("MRX_TIER_ID") & vbNullString
                    TType = ScreensetRecordSets("PBPMRX_T").zDataTable.rows(R).Item("MRX_TIER_TYPE_ID") & vbNullString
                    QID = ScreensetRecordSets("PBPMRX_T").zDataTable.rows(R).Item("QID") & vbNullString
                    ' The WHERE clause is built from the row's own key, so each save targets
                    ' exactly this tier row; R is passed as well.
                    Where = " WHERE mrx_tier_type_id = '" & TType & "' AND mrx_tier_id = '" & It & "' AND qid = '" & QID & "' "
                    With ScreensetRecordSets("PBPMRX_T").zDataTable.Rows(R)
                        For Y = 1 To 7
                            ' Only empty daily fields are filled, so values already entered are
                            ' never overwritten. Val of a blank amount is 0, so blanks pass the >=
                            ' 0 test, while negative amounts skip the slot with no save.
                            If Trim(.Item(ctrls(Y)) & vbNullString) = Nothing Then
                                If Val(Trim(.Item(vals(Y)) & vbNullString)) >= 0 Then
                                    dayct = Trim(.Item(nums(Y)) & vbNullString)
                                    amt = Trim(.Item(vals(Y)) & vbNullString)
                                    ' tidown is True only when MRX_TIER_INCLUDES is "2".
                                    If Not .item("MRX_TIER_INCLUDES") & vbNullString = "2" Then
                                        tidown = 0
                                    Else
                                        tidown = 1
                                    End If
                                    ' Tier type 3 is always calculated. Other tiers need cs other
                                    ' than "1" plus either ln other than "1" or (reslt "2" with
                                    ' tidown). Failing this, or a blank amount or day count,
                                    ' clears the daily field.
                                    If dayct <> Nothing And amt <> Nothing And (TType = "3" OrElse ((ln <> "1" OrElse (reslt = "2" AndAlso tidown)) And cs <> "1")) Then
                                        'not subtracting cs=1 and ce=1 case 3/13/09, also not doing a 1 for 1 calculation, 3/24/09
                                        If Val(dayct) <> 0 And Val(amt) > 0 Then 'devision by zero error fix 9-12-2016
                                            csts = FormatNumber(Val(amt) / Val(dayct), 2)
                                            basSilverPlatter.SaveSQLToDatabase_RxPrePop(Table, Where, ctrls(Y), csts, R)
                                        Else
                                            csts = FormatNumber(0, 2)
                                            basSilverPlatter.SaveSQLToDatabase_RxPrePop(Table, Where, ctrls(Y), csts, R)
                                        End If
                                        ' A text box is updated when its Tag contains "DAILY" and
                                        ' the column name joined to the tier id, e.g.
                                        ' "MRX_TIER_RSTD_COPAY_DAILY_1".
                                        If DEform.Name = "frmPaint" Then
                                            For Each C In DEform.Controls
                                                If TypeOf C Is TextBox Then
                                                    If InStr(C.Tag, "DAILY") > 0 And InStr(C.Tag, ctrls(Y) & "_" & It) > 0 Then
                                                        Debug.Print(C.Tag)
                                                        C.Text = csts
                                                        C.Refresh()
                                                    End If
                                                End If
                                            Next
                                        End If
                                    Else
                                        ' Saving Nothing blanks the stored daily value when the
                                        ' rule above excludes this tier or its inputs are missing.
                                        basSilverPlatter.SaveSQLToDatabase_RxPrePop(Table, Where, ctrls(Y), Nothing, R)
                                    End If
                                End If
                            End If
                        Next Y
                    End With
                Next R
            End If
        End If
        ' Drops PBPMRX_T under the same condition in which it was loaded at the start.
        If (plan_type = "48" Or plan_type = "49") And InStr(currentscreentext, "Rx General 1") > 0 Then
            ScreensetRecordSets.Remove("PBPMRX_T")
        End If
        Exit Sub
LoadError:
        MsgBox("Daily copayment amounts could not be calculated: " & Err.Description)
        ' load_tiered_flat is True only after a successful load here, so a PBPMRX_T loaded by
        ' other code is left in place.
        If load_tiered_flat Then
            ScreensetRecordSets.Remove("PBPMRX_T")
        End If
    End Sub

End Module
