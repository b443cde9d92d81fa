' Reconciles a plan's stored Part D answers after its plan type, network flag or benefit coverage
' code changes. One routine compares each old value with its new one in a series of independent
' blocks. Each block either nulls columns in PBPD or PBPD_OPT, deletes PBPD_OON rows, or only
' calls SaveSQLToDBRaw on pbp with a status_d filter and "2". The blocks run in a fixed order on
' PBPDataConn and share the escaped qid plus two flags that are reset before each block, so no
' block's outcome carries into the next.
Imports PBP2022.basPBPShare
Imports PBP2022.Transaction
Partial Module basPBPDataIntegrity

    ''' <summary>
    ''' Callers pass each value from before and after an edit; when every old value equals its new
    ''' one, no block acts. Plan types are compared as strings, so "8" and "08" differ.
    ''' </summary>
    Public Sub Clear_WKD_Custom_Fields(ByVal locQID As String, ByVal oldPlanType As String, ByVal newPlanType As String, ByVal oldnetworkflag As String, ByVal newnetworkflag As String, ByVal oldbenecov As String, ByVal newbenecov As String)

        Dim comb2, blnChanged As Boolean
        Dim sql As String = ""

        Dim oldaftienr As Boolean = False
        Dim newaftienr As Boolean = False

        blnChanged = False
        comb2 = False

        ' Doubling single quotes lets the qid sit inside the quoted literals of every query below,
        ' so this must run before any of them.
        locQID = Replace(locQID, "'", "''")

        ' A coverage switch to "1" clears the B-only premium and a switch to "2" clears the other
        ' premium; any other new code changes nothing. Each clear runs only if the column holds a
        ' value, so the status call is skipped when nothing was removed.
        If oldbenecov <> newbenecov Then

            If newbenecov = "1" Then

                If HasRecord("select qid from PBPD where PBP_D_MPLUSC_BONLY_PREMIUM is not null and qid='" & locQID & "' ", PBPDataConn) Then
                    sql = "UPDATE PBPD set PBP_D_MPLUSC_BONLY_PREMIUM=null where qid='" & locQID & "'"
                    Transaction.TransactionExecute(PBPDataConn, sql)
                    ' This filter recurs after every change and reaches only pbp rows for this qid
                    ' whose status_d is set and not '1' and whose PBP_A_FFS_BID_D_YN, joined with
                    ' '', is not '1'.
                    SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_d is not null and status_d <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
                End If


            ElseIf newbenecov = "2" Then

                If HasRecord("select qid from PBPD where PBP_D_MPLUSC_PREMIUM is not null and qid='" & locQID & "' ", PBPDataConn) Then
                    sql = "UPDATE PBPD set PBP_D_MPLUSC_PREMIUM=null where qid='" & locQID & "'"
                    Transaction.TransactionExecute(PBPDataConn, sql)
                    SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_d is not null and status_d <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
                End If
            End If

        End If

        blnChanged = False
        comb2 = False
        ' comb2 marks entering the 18/19 group and blnChanged marks leaving it: "20" to "18" sets
        ' comb2, "18" to "20" sets blnChanged, and "18" to "19" sets neither.
        If (newPlanType = "18" Or newPlanType = "19") And oldPlanType <> "18" And oldPlanType <> "19" Then
            comb2 = True
        ElseIf (oldPlanType = "18" Or oldPlanType = "19") And newPlanType <> "18" And newPlanType <> "19" Then
            blnChanged = True
        End If

        ' Nothing here runs without a PBPD_OPT row; entering the group only makes the status call,
        ' while leaving it also clears the optional premium.
        If HasRecord("select qid from PBPD_OPT where qid='" & locQID & "' ", PBPDataConn) Then

            If comb2 Then
                SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_d is not null and status_d <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")

            ElseIf blnChanged Then
                sql = "UPDATE PBPD_OPT set PBP_D_AMT_OPT_PREMIUM=null where qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_d is not null and status_d <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
            End If

        End If

        blnChanged = False
        comb2 = False
        ' Only a move into type "31" checks these six indicator columns; each one equal to '2' is
        ' nulled separately and sets comb2, so one status call covers any number of cleared
        ' columns.
        If newPlanType = "31" And oldPlanType <> "31" Then

            If HasRecord("select qid from PBPD where PBP_D_COMB_MAX_ENR_AMT_YN='2' and qid='" & locQID & "' ", PBPDataConn) Then
                sql = "UPDATE PBPD set PBP_D_COMB_MAX_ENR_AMT_YN=null where qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                comb2 = True
            End If

            If HasRecord("select qid from PBPD where PBP_D_COMB_MAX_ENR_INN_M_YN='2' and qid='" & locQID & "' ", PBPDataConn) Then
                sql = "UPDATE PBPD set PBP_D_COMB_MAX_ENR_INN_M_YN=null where qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                comb2 = True
            End If

            If HasRecord("select qid from PBPD where PBP_D_COMB_MAX_ENR_OON_M_YN='2' and qid='" & locQID & "' ", PBPDataConn) Then
                sql = "UPDATE PBPD set PBP_D_COMB_MAX_ENR_OON_M_YN=null where qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                comb2 = True
            End If

            If HasRecord("select qid from PBPD where PBP_D_OUT_POCKET_AMT_YN='2' and qid='" & locQID & "' ", PBPDataConn) Then
                sql = "UPDATE PBPD set PBP_D_OUT_POCKET_AMT_YN=null where qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                comb2 = True
            End If

            If HasRecord("select qid from PBPD where PBP_D_INN_MAX_ENR_M_YN='2' and qid='" & locQID & "' ", PBPDataConn) Then
                sql = "UPDATE PBPD set PBP_D_INN_MAX_ENR_M_YN=null where qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                comb2 = True
            End If

            If HasRecord("select qid from PBPD where PBP_D_OON_MAX_ENR_M_YN='2' and qid='" & locQID & "' ", PBPDataConn) Then
                sql = "UPDATE PBPD set PBP_D_OON_MAX_ENR_M_YN=null where qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, sql)
                comb2 = True
            End If

            ' Unequal category values set comb2 but are not changed; if either side is null the
            ' SQL comparison is not true, so that case counts as equal.
            If HasRecord("select qid from PBPD where PBP_D_COMB_MAX_ENR_INN_NMCATEX<>PBP_D_COMB_MAX_ENR_OON_NMCATEX and qid='" & locQID & "' ", PBPDataConn) Then
                comb2 = True
            End If


            If comb2 Then
                SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_d is not null and status_d <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
            End If

        End If

        blnChanged = False
        comb2 = False
        ' Same enter/leave pattern as the 18/19 block; leaving the 07/41 group clears both MSA
        ' amounts in one update with no prior HasRecord check, so the status call follows in that
        ' branch.
        If (newPlanType = "07" Or newPlanType = "41") And oldPlanType <> "07" And oldPlanType <> "41" Then
            comb2 = True
        ElseIf (oldPlanType = "07" Or oldPlanType = "41") And newPlanType <> "07" And newPlanType <> "41" Then
            blnChanged = True
        End If

        If comb2 Then
            SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_d is not null and status_d <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")

        ElseIf blnChanged Then
            sql = "UPDATE PBPD set PBP_D_MSA_ANNUAL_AMT=null,PBP_D_MSA_DED_AMT=null where qid='" & locQID & "'"
            Transaction.TransactionExecute(PBPDataConn, sql)
            SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_d is not null and status_d <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
        End If

        blnChanged = False
        comb2 = False
        If (newPlanType = "38" Or newPlanType = "39") And oldPlanType <> "38" And oldPlanType <> "39" Then
            comb2 = True
        ElseIf (oldPlanType = "38" Or oldPlanType = "39") And newPlanType <> "38" And newPlanType <> "39" Then
            blnChanged = True
        End If

        If comb2 Then
            SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_d is not null and status_d <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
        ElseIf blnChanged Then
            ' Leaving the 38/39 group clears this flag, again without first checking that it holds
            ' a value.
            sql = "UPDATE PBPD set PBP_D_MCO_PAY_REDUCT_YN=null where qid='" & locQID & "'"
            Transaction.TransactionExecute(PBPDataConn, sql)
            SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_d is not null and status_d <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
        End If

        ' Repeats the leaving-18/19 test from above and, when a PBPD_OPT row exists, makes the
        ' same status call again.
        If ((oldPlanType = "18") Or (oldPlanType = "19")) And newPlanType <> "18" And newPlanType <> "19" Then
            If HasRecord("select qid from PBPD_OPT where qid='" & locQID & "' ", PBPDataConn) Then
                SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_d is not null and status_d <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
            End If
        End If

        blnChanged = False
        comb2 = False

        oldaftienr = False
        newaftienr = False

        ' Worked for both old and new values: True for types 09, 40, 41 or 08 with network flag
        ' "2", or for any type InStr does not find in the list. For example "09" with flag "2"
        ' gives True, "09" with flag "1" gives False, and "01" gives True because it is not
        ' listed.
        If ((oldPlanType = "09") Or (oldPlanType = "40") Or (oldPlanType = "41") Or (oldPlanType = "08")) And (oldnetworkflag = "2") Then
            oldaftienr = True
        Else
            If InStr("02,04,05,06,08,09,31,37,38,39,40,41,43,44,45,", oldPlanType) = 0 Then
                oldaftienr = True
            End If
        End If

        If ((newPlanType = "09") Or (newPlanType = "40") Or (newPlanType = "41") Or (newPlanType = "08")) And (newnetworkflag = "2") Then
            newaftienr = True
        Else
            If InStr("02,04,05,06,08,09,31,37,38,39,40,41,43,44,45,", newPlanType) = 0 Then
                newaftienr = True
            End If
        End If

        ' Only a change from False to True acts, and only when PBP_D_MAX_PLAN_BENS is '10' or
        ' '11'; a change from True to False leaves the column alone.
        If oldaftienr <> newaftienr Then
            If newaftienr Then
                If HasRecord("select qid from PBPD where (PBP_D_MAX_PLAN_BENS='10' or PBP_D_MAX_PLAN_BENS='11') and qid='" & locQID & "' ", PBPDataConn) Then
                    sql = "UPDATE PBPD set PBP_D_MAX_PLAN_BENS=null where qid='" & locQID & "'"
                    Transaction.TransactionExecute(PBPDataConn, sql)
                    SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_d is not null and status_d <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
                End If
            End If
        End If


        blnChanged = False
        comb2 = False

        oldaftienr = False
        newaftienr = False

        ' Here the flag means the type is in this shorter list and the network flag is not "2":
        ' "31" with flag "1" gives True, "31" with flag "2" gives False.
        If InStr("04,38,31,09,40,41,08,44,", oldPlanType) > 0 And oldnetworkflag <> "2" Then
            oldaftienr = True
        End If

        If InStr("04,38,31,09,40,41,08,44,", newPlanType) > 0 And newnetworkflag <> "2" Then
            newaftienr = True
        End If

        If oldaftienr <> newaftienr Then
            ' Turning the flag off deletes every PBPD_OON row for the qid with no status call;
            ' turning it on only makes the status call, since the ElseIf is the sole remaining
            ' case.
            If oldaftienr Then
                If HasRecord("select qid from PBPD_OON where qid='" & locQID & "' ", PBPDataConn) Then
                    sql = "DELETE FROM PBPD_OON where qid='" & locQID & "'"
                    Transaction.TransactionExecute(PBPDataConn, sql)
                End If
            ElseIf Not oldaftienr Then
                SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_d is not null and status_d <> '1' and PBP_A_FFS_BID_D_YN & '' <> '1' ", "status_d", "2")
            End If
        End If


    End Sub



End Module
