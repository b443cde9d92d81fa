' Reads the PBP row for the current screen set and compares the originally loaded A coverage value
' with the value stored now, then either marks B-only worksheet sections for rework or clears
' B-only fields. Validate_wkb_wkd_BONLY_data builds a list of section codes starting at index 1
' and passes it to Update_wkb_Status_To_Incomplete only when the original standard-bid flag is
' "2". That routine maps each code to a status_bN column and turns a "3" into "2". Cleared codes
' go as one semicolon-delimited string to Clear_wkb_BONLY_Fields. When stored B coverage is "2"
' and the A FFS bid flag is "1", sections B1 and B2 are populated from A's plan type and network
' flag and both statuses are set to "3".
Partial Public Class clsOSB

    Public Sub Validate_wkb_wkd_BONLY_data(ByVal locqid As String)

        'check A file for BEN plan Types
        'on the b file of either 1A or 1B
        'if a does not equal b, then delete all b file BONLY Data.
        'step a: reset all fields

        Dim y As Integer, A_BEN_COV As String = Nothing, B_BEN_COV As String = Nothing
        Dim PBP_A_FFS_BID_B_YN As String = Nothing
        Dim standard_Bid_BFlag As String = Nothing
        Dim x_wkb_wkd() As String = Nothing, clear_fields As String = Nothing, sql_update As String = Nothing
        Dim qrs As DataSet = Nothing
        Dim gloPCFile As String = Nothing, zwhere As String = Nothing
        Dim Tab_BONLY As String()

        ' Holds the three B-only section codes at indexes 0 to 2; it is walked only in the
        ' A_BEN_COV = "2" branch.
        Tab_BONLY = New String(2) {"1AB", "1BB", "2B"} '3 fields

        ' A runtime error anywhere below jumps to the message box at the end, so any remaining
        ' steps (clearing, populating, status saves) do not run.
        On Error GoTo Error_Handler

        'step a:  Read PBP Table A first
        sql_update = "select * from PBP " & ScreensetRecordSets("PBP").where
        ' zwhere and gloPCFile are kept so every later SaveSQLToDatabase call targets the same PBP
        ' row this query reads.
        zwhere = ScreensetRecordSets("PBP").where
        gloPCFile = "PBP"

        qrs = Transaction.OpenRecordset(sql_update, de_public.public_de_dataconn, Nothing)

        'step b:  Check A_BEN_COV for an 1 and Original Value
        A_BEN_COV = Nothing
        B_BEN_COV = Nothing
        ' A one-element array means UBound 0, which the later check reads as "nothing to mark
        ' incomplete"; slot 0 is never used.
        ReDim x_wkb_wkd(0)
        clear_fields = Nothing

        ' B_BEN_COV is the value in the database now, while A_BEN_COV is the original value held
        ' on de_public; concatenating turns a DBNull column into an empty string before Trim.
        B_BEN_COV = Trim(qrs.Tables("BASE").Rows(0).Item("pbp_a_ben_cov") & Nothing)
        A_BEN_COV = Trim(de_public.Original_PBP_A_BEN_COV & "")
        standard_Bid_BFlag = Trim(de_public.Original_Standard_Bid_B_flag & "")
        PBP_A_FFS_BID_B_YN = Trim(qrs.Tables("BASE").Rows(0).Item("PBP_A_FFS_BID_B_YN") & Nothing)

        '10/23/14  Change from A_BEN_COV eq "1" or A_BEN_COV eq "2" to A_BEN_COV eq "1" and <> to B:BEN_COV
        If A_BEN_COV = "1" And A_BEN_COV <> B_BEN_COV Then
            'rebuild wkb_wkd
            ReDim x_wkb_wkd(3) 'changed from 2 to 3 then to 5 and back to 3 06/15/2012
            ' Filling from index 1 matches Update_wkb_Status_To_Incomplete, whose loop starts at
            ' 1.
            x_wkb_wkd(1) = "1AB"
            x_wkb_wkd(2) = "1BB"
            x_wkb_wkd(3) = "2B"
        Else
            ' When the original was "2" and it changed, B-only fields are cleared instead of
            ' sections being flagged.
            If A_BEN_COV = "2" And A_BEN_COV <> B_BEN_COV Then

                For y = LBound(Tab_BONLY) To UBound(Tab_BONLY)
                    'clear the Bonly (carrier wide fields)
                    If clear_fields = Nothing Then clear_fields = ";"

                    ' DoClearFields gets the open dataset, the code and "B_BONLY"; only codes for
                    ' which it returns True are appended.
                    If DoClearFields(qrs, Tab_BONLY(y), "B_BONLY") = True Then clear_fields = clear_fields & Tab_BONLY(y) & ";"
                Next

            End If
        End If

        'check wkb_wkd_status, only write to incomplete, if already saved
        If UBound(x_wkb_wkd) > 0 And standard_Bid_BFlag = "2" Then
            Update_wkb_Status_To_Incomplete(gloPCFile, zwhere, qrs, x_wkb_wkd)

        End If

        'step d:  remove the unselected wkb_wkd. ezsilverbullet
        If Len(clear_fields) > 0 Then Clear_wkb_BONLY_Fields(locqid, clear_fields)

        'part D -for SB-ST-1,2,3
        'd: if A:FFS_BID_B_YN =yes, then copy abyes fields to b, if b is Std
        '   set B_plan_type = a_type then a_network + b_Market,NAtional -> UNCHK (clear these fields)

        If B_BEN_COV = "2" And PBP_A_FFS_BID_B_YN = "1" Then

            ' The same A plan type and network flag are copied into both B1 and B2.
            StandaardBid_Populate(locqid, Trim(qrs.Tables("BASE").Rows(0).Item("pbp_a_plan_type") & Nothing), "B1", Trim(qrs.Tables("BASE").Rows(0).Item("pbp_A_network_flag") & Nothing))

            StandaardBid_Populate(locqid, Trim(qrs.Tables("BASE").Rows(0).Item("pbp_a_plan_type") & Nothing), "B2", Trim(qrs.Tables("BASE").Rows(0).Item("pbp_A_network_flag") & Nothing))

            'set the status for both sections to 3
            SaveSQLToDatabase(gloPCFile, zwhere, "status_b1", "3") 'changed from true to 3
            SaveSQLToDatabase(gloPCFile, zwhere, "status_b2", "3") 'changed from true to 3
        End If

        ' The dataset is disposed only here, after the populate calls have read their values from
        ' it.
        qrs.Dispose()

        Exit Sub
Error_Handler:
        MsgBox("An error occurred in clsOSB.Validate_wkb_wkd_BONLY_data.  " & _
         "Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)

    End Sub

    ''' <summary>
    ''' Each code maps to one status_bN column in row 0 of BASE, and only a stored "3" is rewritten
    ''' as "2". Example: "1BB" with status_b1 = "3" saves "2"; with status_b1 = "2" nothing is
    ''' saved.
    ''' </summary>
    Private Sub Update_wkb_Status_To_Incomplete(ByVal pcfile As String, ByVal zwhere As String, ByRef locrs As DataSet, ByRef in_wkb_status() As String)
        Dim y As Integer
        On Error GoTo Error_Handler
        ' Index 0 is skipped, so the caller's entries must start at 1.
        For y = 1 To UBound(in_wkb_status)

            ' Codes 1A, 1AB, 1B and 1BB all share status_b1, and the 7x, 9x, 13x and other groups
            ' below likewise share one column each.
            If in_wkb_status(y) = "1A" Or in_wkb_status(y) = "1AB" Or in_wkb_status(y) = "1B" Or in_wkb_status(y) = "1BB" Then
                If locrs.Tables("BASE").Rows(0).Item("status_b1") & Nothing = "3" Then
                    SaveSQLToDatabase(pcfile, zwhere, "status_b1", "2")
                End If

            ElseIf in_wkb_status(y) = "2" Or in_wkb_status(y) = "2B" Then

                If locrs.Tables("BASE").Rows(0).Item("status_b2") & Nothing = "3" Then
                    SaveSQLToDatabase(pcfile, zwhere, "status_b2", "2")
                End If

            ElseIf in_wkb_status(y) = "3" Then
                If locrs.Tables("BASE").Rows(0).Item("status_b3") & Nothing = "3" Then
                    SaveSQLToDatabase(pcfile, zwhere, "status_b3", "2")

                End If

            ElseIf in_wkb_status(y) = "5" Then
                If locrs.Tables("BASE").Rows(0).Item("status_b5") & Nothing = "3" Then
                    SaveSQLToDatabase(pcfile, zwhere, "status_b5", "2")

                End If

            ElseIf in_wkb_status(y) = "6" Then
                If locrs.Tables("BASE").Rows(0).Item("status_b6") & Nothing = "3" Then
                    SaveSQLToDatabase(pcfile, zwhere, "status_b6", "2")

                End If

            ElseIf in_wkb_status(y) = "7A" Or in_wkb_status(y) = "7B" Or in_wkb_status(y) = "7C" Or in_wkb_status(y) = "7D" Or in_wkb_status(y) = "7E" Or in_wkb_status(y) = "7F" Or in_wkb_status(y) = "7G" Or in_wkb_status(y) = "7H" Or in_wkb_status(y) = "7I" Or in_wkb_status(y) = "7J" _
                Or in_wkb_status(y) = "7K" Then
                If locrs.Tables("BASE").Rows(0).Item("status_b7") & Nothing = "3" Then
                    SaveSQLToDatabase(pcfile, zwhere, "status_b7", "2")
                End If

            ElseIf in_wkb_status(y) = "8A" Or in_wkb_status(y) = "8B" Then
                If locrs.Tables("BASE").Rows(0).Item("status_b8") & Nothing = "3" Then
                    SaveSQLToDatabase(pcfile, zwhere, "status_b8", "2")
                End If

            ElseIf in_wkb_status(y) = "9A" Or in_wkb_status(y) = "9B" Or in_wkb_status(y) = "9C" Or in_wkb_status(y) = "9D" Or in_wkb_status(y) = "9E" Then
                If locrs.Tables("BASE").Rows(0).Item("status_b9") & Nothing = "3" Then
                    SaveSQLToDatabase(pcfile, zwhere, "status_b9", "2")
                End If

            ElseIf in_wkb_status(y) = "11A" Or in_wkb_status(y) = "11B" Or in_wkb_status(y) = "11C" Then
                If locrs.Tables("BASE").Rows(0).Item("status_b11") & Nothing = "3" Then
                    SaveSQLToDatabase(pcfile, zwhere, "status_b11", "2")

                End If

            ElseIf in_wkb_status(y) = "13A" Or in_wkb_status(y) = "13B" Or in_wkb_status(y) = "13C" Or in_wkb_status(y) = "13D" Or in_wkb_status(y) = "13E" Or in_wkb_status(y) = "13F" Or in_wkb_status(y) = "13G" Then
                If locrs.Tables("BASE").Rows(0).Item("status_b13") & Nothing = "3" Then
                    SaveSQLToDatabase(pcfile, zwhere, "status_b13", "2")

                End If

            ElseIf in_wkb_status(y) = "14A" Or in_wkb_status(y) = "14B" Or in_wkb_status(y) = "14C" Or in_wkb_status(y) = "14D" Or in_wkb_status(y) = "14E" Then
                If locrs.Tables("BASE").Rows(0).Item("status_b14") & Nothing = "3" Then
                    SaveSQLToDatabase(pcfile, zwhere, "status_b14", "2")

                End If

            ElseIf in_wkb_status(y) = "16A" Or in_wkb_status(y) = "16B" Then
                If locrs.Tables("BASE").Rows(0).Item("status_b16") & Nothing = "3" Then
                    SaveSQLToDatabase(pcfile, zwhere, "status_b16", "2")

                End If

            ElseIf in_wkb_status(y) = "17A" Or in_wkb_status(y) = "17B" Then
                If locrs.Tables("BASE").Rows(0).Item("status_b17") & Nothing = "3" Then
                    SaveSQLToDatabase(pcfile, zwhere, "status_b17", "2")

                End If

            ElseIf in_wkb_status(y) = "18A" Or in_wkb_status(y) = "18B" Then
                If locrs.Tables("BASE").Rows(0).Item("status_b18") & Nothing = "3" Then
                    SaveSQLToDatabase(pcfile, zwhere, "status_b18", "2")
                End If


            Else
                ' An unrecognised code shows this message and leaves the loop, so codes after it
                ' in the array are not processed.
                MsgBox("An error occurred in clsOSB.Update_wkb_Status_To_Incomplete.  " & _
             "Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
                Exit Sub
            End If
        Next

        Exit Sub
Error_Handler:
        MsgBox("An error occurred in clsOSB.Update_wkb_Status_To_Incomplete.  " & _
         "Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)

    End Sub

End Class
