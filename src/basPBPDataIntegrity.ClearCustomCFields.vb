' Keeps a plan's stored answers and section statuses consistent after its plan type, network flag
' or Platino flag changes, or after parts of it are copied. Each routine doubles single quotes in
' the qid and compares old and new values. It then either nulls answers that no longer apply
' through Transaction.TransactionExecute, or calls Transaction.SaveSQLToDBRaw on the pbp table
' with a qid filter, a status column (status_c or status_a) and the value "2". The routines share
' only the module's PBPDataConn connection and the HasRecord lookup, and need no call order among
' themselves.
Partial Module basPBPDataIntegrity


    ''' <summary>
    ''' c_section picks the block that runs: "OON" runs the out-of-network, SNF, MC_NMC and IHS
    ''' checks, and "POS" runs the point-of-service check. "US", "FN" and any other value do nothing
    ''' beyond the plan type 18/19 check below.
    ''' </summary>
    Public Sub Clear_WKC_Custom_Fields(ByVal locQID As String, ByVal oldPlanType As String, ByVal newPlanType As String, ByVal c_section As String, ByVal oldnetworkflag As String, ByVal newnetworkflag As String)
        Dim SQL As String
        Dim Count_YN As Boolean
        Dim Update_Flag As Boolean
        Dim Update_to_2_flag As Boolean

        ' Doubling quotes lets the qid be embedded in the SQL strings built below, and every later
        ' statement uses this escaped value.
        locQID = Replace(locQID, "'", "''")

        SQL = ""
        Count_YN = False
        Update_Flag = False
        Update_to_2_flag = False


        ' Runs for every c_section. Leaving type 18 or 19 for any other type passes status_c and
        ' "2". For example, old "19" and new "04" does this, while old "18" and new "19" does not.
        If (oldPlanType = "18" Or oldPlanType = "19") And (newPlanType <> "18" And newPlanType <> "19") Then
            Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_c is not null and status_c <> '1' and PBP_A_FFS_BID_C_YN & '' <> '1' ", "status_c", "2")

        End If


        ' In the condition below, And binds tighter than Or. It holds when the plan type enters
        ' the 04/31/44/47 group from outside it, or when the network flag becomes "3" whatever the
        ' plan type.
        If c_section = "OON" Then
            'Out-of-network benefits questions 1 to 14
            If (newPlanType = "04" Or newPlanType = "31" Or newPlanType = "44" Or newPlanType = "47") And
                (oldPlanType <> "04" And oldPlanType <> "31" And oldPlanType <> "44" And oldPlanType <> "47") Or
                   (newnetworkflag = "3" And oldnetworkflag <> "3") Then
                ' Only a stored PBP_C_OON_YN of '2' is nulled, and only then is status_c passed.
                ' Any other stored answer leaves both untouched.
                If HasRecord("select qid from PBPC where qid='" & locQID & "' and  PBP_C_OON_YN='2'", PBPDataConn) = True Then
                    Count_YN = True
                End If

                If Count_YN = True Then
                    SQL = "UPDATE PBPC set PBP_C_OON_YN=null where qid='" & locQID & "'"
                    Transaction.TransactionExecute(PBPDataConn, SQL)
                    Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_c is not null and status_c <> '1' and PBP_A_FFS_BID_C_YN & '' <> '1' ", "status_c", "2")

                End If
            End If

            'SNF Section
            Count_YN = False
            ' The flags are reset so a result from the previous block cannot trigger this one.
            Update_Flag = False
            Update_to_2_flag = False

            Dim SNF_New_YN As Boolean = False
            Dim SNF_Old_YN As Boolean = False

            ' SNF applies to the 04/31/44/47 group, or to 09/08/40/38/41 with network flag "1" or
            ' "3". Example: old 09 with flag "2" is false and new 09 with flag "3" is true, so the
            ' two differ.
            If oldPlanType = "04" Or oldPlanType = "31" Or oldPlanType = "44" Or oldPlanType = "47" Then
                SNF_Old_YN = True
            ElseIf (oldPlanType = "09" Or oldPlanType = "08" Or oldPlanType = "40" Or oldPlanType = "38" Or oldPlanType = "41") And (oldnetworkflag = "1" Or oldnetworkflag = "3") Then
                SNF_Old_YN = True
            End If


            If newPlanType = "04" Or newPlanType = "31" Or newPlanType = "44" Or newPlanType = "47" Then
                SNF_New_YN = True
            ElseIf (newPlanType = "09" Or newPlanType = "08" Or newPlanType = "40" Or newPlanType = "38" Or newPlanType = "41") And (newnetworkflag = "1" Or newnetworkflag = "3") Then
                SNF_New_YN = True
            End If

            ' Nothing happens unless applicability changes. Gaining it only passes status_c, while
            ' losing it nulls the three SNF answers and then passes status_c.
            If SNF_New_YN <> SNF_Old_YN Then
                ' Because SNF_Old_YN is Boolean, this single-line If sets exactly one of Count_YN
                ' and Update_Flag.
                If SNF_Old_YN = True Then Count_YN = True Else If SNF_Old_YN = False Then Update_Flag = True

                If Update_Flag = True Then
                    Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_c is not null and status_c <> '1' and PBP_A_FFS_BID_C_YN & '' <> '1' ", "status_c", "2")
                ElseIf Count_YN = True Then
                    SQL = "UPDATE PBPC set PBP_C_OON_COINS_SNF_YN=null,PBP_C_OON_COPAY_SNF_YN=null,PBP_C_OON_SNF_DED_YN=null where qid='" & locQID & "'"
                    Transaction.TransactionExecute(PBPDataConn, SQL)
                    Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_c is not null and status_c <> '1' and PBP_A_FFS_BID_C_YN & '' <> '1' ", "status_c", "2")

                End If
            End If


            'MC_NMC items

            Count_YN = False
            Update_Flag = False
            Update_to_2_flag = False

            Dim MC_NMC_New_YN As Boolean = False
            Dim MC_NMC_Old_YN As Boolean = False
            ' MC/NMC categories apply only to 09/40/41/08/38 with network flag "3". Flag "1" alone
            ' does not count here.
            If (oldPlanType = "09" Or oldPlanType = "40" Or oldPlanType = "41" Or oldPlanType = "08" Or oldPlanType = "38") And
                oldnetworkflag = "3" Then
                MC_NMC_Old_YN = True
            End If

            If (newPlanType = "09" Or newPlanType = "40" Or newPlanType = "41" Or newPlanType = "08" Or newPlanType = "38") And
                newnetworkflag = "3" Then
                MC_NMC_New_YN = True
            End If

            ' Gaining applicability passes status_c. Losing it nulls both category columns but,
            ' unlike the SNF block, makes no status call.
            If MC_NMC_New_YN <> MC_NMC_Old_YN Then

                If MC_NMC_Old_YN = True Then
                    Count_YN = True
                ElseIf MC_NMC_Old_YN = False Then
                    Update_Flag = True
                End If

                If Update_Flag = True Then
                    Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_c is not null and status_c <> '1' and PBP_A_FFS_BID_C_YN & '' <> '1' ", "status_c", "2")
                ElseIf Count_YN = True Then
                    SQL = "UPDATE PBPC set PBP_C_OON_MC_BENDESC_CATS=null, PBP_C_OON_NMC_BENDESC_CATS = NULL where qid='" & locQID & "'"
                    Transaction.TransactionExecute(PBPDataConn, SQL)


                End If
            End If

            'IHS section

            Count_YN = False
            Update_Flag = False
            Update_to_2_flag = False

            Dim IHS_New_YN As Boolean = False
            Dim IHS_Old_YN As Boolean = False

            ' IHS applies to 09/08/40/41/38 with network flag "1", or to the 04/31/44/47 group.
            ' Flag "3" does not count, unlike in the SNF rule.
            If (oldPlanType = "09" Or oldPlanType = "08" Or oldPlanType = "40" Or oldPlanType = "41" Or oldPlanType = "38") And oldnetworkflag = "1" Then
                IHS_Old_YN = True
            ElseIf oldPlanType = "04" Or oldPlanType = "31" Or oldPlanType = "44" Or oldPlanType = "47" Then
                IHS_Old_YN = True
            End If


            If (newPlanType = "09" Or newPlanType = "08" Or newPlanType = "40" Or newPlanType = "41" Or newPlanType = "38") And newnetworkflag = "1" Then
                IHS_New_YN = True
            ElseIf newPlanType = "04" Or newPlanType = "31" Or newPlanType = "44" Or newPlanType = "47" Then
                IHS_New_YN = True
            End If

            If IHS_New_YN <> IHS_Old_YN Then
                If IHS_Old_YN = True Then Count_YN = True Else If IHS_Old_YN = False Then Update_Flag = True

                If Update_Flag = True Then
                    Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_c is not null and status_c <> '1' and PBP_A_FFS_BID_C_YN & '' <> '1' ", "status_c", "2")
                ElseIf Count_YN = True Then
                    ' Losing IHS clears three IHS answers, then the outpatient group number, then
                    ' deletes every PBPC_OON row for the qid. None of these three statements is
                    ' followed by a status call.
                    SQL = "UPDATE PBPC set PBP_C_OON_COINS_IHS_YN=null,PBP_C_OON_COPAY_IHS_YN=null,PBP_C_OON_IHS_DED_YN=null where qid='" & locQID & "'"
                    Transaction.TransactionExecute(PBPDataConn, SQL)

                    SQL = "UPDATE PBPC set PBP_C_OON_OUTPT_GROUP_NUM=null where qid='" & locQID & "'"
                    Transaction.TransactionExecute(PBPDataConn, SQL)

                    SQL = "DELETE FROM PBPC_OON WHERE qid='" & locQID & "'"
                    Transaction.TransactionExecute(PBPDataConn, SQL)
                End If

            End If

            'Sheet 3  POS
        ElseIf c_section = "POS" Then

            Count_YN = False
            Update_Flag = False
            Update_to_2_flag = False


            ' Only entering the 01/02/43/49 group from outside it is handled, and leaving the
            ' group changes nothing. As in the OON question, only a stored '2' is nulled before
            ' status_c is passed.
            If (newPlanType = "01" Or newPlanType = "02" Or newPlanType = "43" Or newPlanType = "49") And
               (oldPlanType <> "01" And oldPlanType <> "02" And oldPlanType <> "43" And oldPlanType <> "49") Then
                If HasRecord("select qid from PBPC where qid='" & locQID & "' and  PBP_C_POS_YN='2'", PBPDataConn) = True Then
                    Count_YN = True
                End If
            End If

            If Count_YN = True Then
                SQL = "UPDATE PBPC set PBP_C_POS_YN=null where qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, SQL)
                Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_c is not null and status_c <> '1'  and PBP_A_FFS_BID_C_YN & '' <> '1' ", "status_c", "2")
            End If

        ElseIf c_section = "US" Then
        ElseIf c_section = "FN" Then
        End If

    End Sub

    ''' <summary>
    ''' Runs when sections of a plan are copied, and returns at once when the qid has no PBPC_OON
    ''' rows.
    ''' </summary>
    Public Sub Clear_WKC_B_AMO_OONCat_Fields(ByVal locQID As String, ByVal b_being_copied As Boolean, ByVal bsections_being_copied As String, ByVal c_oon_being_copied As Boolean)
        Dim SQL As String
        Dim pbpc_oon_YN As Boolean

        locQID = Replace(locQID, "'", "''")

        SQL = "select qid from pbpc_oon where qid='" & locQID & "'"
        pbpc_oon_YN = HasRecord(SQL, PBPDataConn)

        If pbpc_oon_YN = False Then
            Exit Sub
        End If

        'step 1 find which b sections were selected to be copied 
        Dim sect10_being_copied As Boolean
        Dim sect13_being_copied As Boolean
        Dim sect16_being_copied As Boolean
        Dim sect18_being_copied As Boolean

        sect10_being_copied = False
        sect13_being_copied = False
        sect16_being_copied = False
        sect18_being_copied = False

        ' Matching is by substring, so any text containing "10" counts. For example, "10,16" sets
        ' the flags for sections 10 and 16 only.
        If InStr(bsections_being_copied, "10") > 0 Then sect10_being_copied = True
        If InStr(bsections_being_copied, "13") > 0 Then sect13_being_copied = True
        If InStr(bsections_being_copied, "16") > 0 Then sect16_being_copied = True
        If InStr(bsections_being_copied, "18") > 0 Then sect18_being_copied = True

        'step 2 see if items being copied are not matching
        Dim did_a_mismatch_occur As Boolean

        did_a_mismatch_occur = False

        ' If both B and C-OON are copied, a mismatch occurs unless all four sections are included.
        ' If only B is copied, any one of the four sections is a mismatch. If only C-OON is
        ' copied, there is always a mismatch, and if neither is copied there is none. Example:
        ' both copied with "10,13,16" gives a mismatch because 18 is missing.
        If b_being_copied = True And c_oon_being_copied = True Then
            If sect10_being_copied = True And sect13_being_copied = True And sect16_being_copied = True And sect18_being_copied = True Then
                did_a_mismatch_occur = False
            Else
                did_a_mismatch_occur = True
            End If
        ElseIf b_being_copied = True And c_oon_being_copied = False Then
            If sect10_being_copied = True Or sect13_being_copied = True Or sect16_being_copied = True Or sect18_being_copied = True Then
                did_a_mismatch_occur = True
            End If
        ElseIf b_being_copied = False And c_oon_being_copied = True Then
            did_a_mismatch_occur = True
        End If

        'step 3
        'update status of c section in original qid
        If did_a_mismatch_occur = True Then
            Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_c is not null and status_c <> '1' and PBP_A_FFS_BID_C_YN & '' <> '1' ", "status_c", "2")

        End If



    End Sub


    ''' <summary>
    ''' With copyonly false, the old and new flag values decide the action. With copyonly true, the
    ''' source and target answers (fromplatinoyn/toplatinoyn) decide it, together with the new flag.
    ''' </summary>
    Public Sub Clear_WKA_Platino_Fields(ByVal locQID As String, ByVal oldplatinoflag As String, ByVal newplatinoflag As String, ByVal fromplatinoyn As String, ByVal toplatinoyn As String, ByVal copyonly As Boolean)
        Dim SQL As String = ""

        locQID = Replace(locQID, "'", "''")

        If copyonly = False Then
            ' Moving off "1" nulls PBP_A_PLATINO_YN, and moving onto "1" passes status_a and "2".
            ' That filter has no FFS bid condition. Other changes, such as "2" to "3", do nothing.
            If oldplatinoflag = "1" And newplatinoflag <> "1" Then
                SQL = "UPDATE PBP set PBP_A_PLATINO_YN=null where qid='" & locQID & "'"
                Transaction.TransactionExecute(PBPDataConn, SQL)
            ElseIf oldplatinoflag <> "1" And newplatinoflag = "1" Then
                Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_a is not null and status_a <> '1' ", "status_a", "2")
            End If
        End If

        If copyonly = True Then

            ' In Visual Basic string comparison Nothing equals "", so an empty answer on one side
            ' and Nothing on the other also exits here.
            If fromplatinoyn = toplatinoyn Then
                Exit Sub
            Else

                ' If() turns a Nothing flag into "" before the comparison. When the new flag is
                ' not "1", a source answer of "1" or "2" nulls this qid's PBP_A_PLATINO_YN.
                If If(newplatinoflag, "") <> "1" Then
                    If fromplatinoyn = "1" Or fromplatinoyn = "2" Then
                        SQL = "UPDATE PBP set PBP_A_PLATINO_YN=null where qid='" & locQID & "'"
                        Transaction.TransactionExecute(PBPDataConn, SQL)
                    End If
                Else

                    ' When the new flag is "1", an empty or Nothing source answer passes status_a
                    ' and "2". Any other source answer, "1" included, leaves the row unchanged.
                    If fromplatinoyn = "" Then
                        Transaction.SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & locQID & "' and status_a is not null and status_a <> '1' ", "status_a", "2")
                    ElseIf fromplatinoyn = "1" Then
                    End If

                End If

            End If

        End If

    End Sub

End Module
