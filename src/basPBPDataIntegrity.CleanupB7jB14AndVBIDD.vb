' Strips category codes from semicolon-delimited list columns in the plan tables and resets or
' sets related flag columns. The two "7j;" methods read matching rows from pbpd, pbpd_1 or
' PBPD_OPT joined to pbpb7_2 through OpenRecordset. For each row they then issue two writes
' through TransactionExecute: one sets the parent pbp row's status_d to '2', the other writes the
' column back with the token removed. The "14e6;" method reads nothing and sends one set-based
' UPDATE per column, using VBIDDataConn for the PBPB19 tables and PBPDataConn for the rest. The
' last two methods run a select only to learn whether any row qualifies, then issue one bulk
' update on pbpmrx or pbpd.
Partial Module basPBPDataIntegrity

    ''' <summary>
    ''' Removes every "7j;" token from two pbpd columns and three PBPD_OPT columns for any plan that
    ''' has a pbpb7_2 row. Unlike CleanupB7jfromD, it does not look at the pbpb7_2 benefit flag, so
    ''' the join alone decides which plans are touched.
    ''' </summary>
    Public Sub CleanupB7jAlwaysfromD()
        Dim strSQL As String = ""
        ' Despite the variable name, these are column names, not tables. Each entry is spliced
        ' directly into the SELECT and UPDATE text, so it must be an exact pbpd column name with
        ' no spaces around the semicolons.
        Dim strTable As String = "PBP_D_COMB_MAX_ENR_OON_MCAT_EX;PBP_D_OON_MAX_ENR_M_CAT_EX"
        Dim arrTables As String()
        Dim intLoop1 As Integer
        Dim strField1 As String = ""
        Dim strQID As String = ""
        Dim strIden As String = ""
        Dim strValue As String = ""
        Dim intTemp As Integer
        Dim strTable2 As String
        Dim arrTables2 As String()
        arrTables = strTable.Split(";"c)
        For intLoop1 = 0 To arrTables.Length - 1
            strField1 = arrTables(intLoop1)
            ' The inner join keeps only pbpd rows whose qid also appears in pbpb7_2. If pbpb7_2
            ' holds several rows for one qid, the same pbpd row comes back several times. Each
            ' copy carries the same original value, so the repeated writes produce the same
            ' result.
            strSQL = "select pbpd.qid, " & strField1 & " from pbpb7_2, pbpd
             where pbpd.qid = pbpb7_2.qid and pbpd." & strField1 & " like '%7j;%'"
            ' OpenRecordset returns its rows in a table named "BASE", which every read in this
            ' module indexes by that name.
            Using rst As DataSet = OpenRecordset(strSQL, PBPDataConn, Nothing)
                If rst.Tables("BASE").Rows.Count > 0 Then
                    For intTemp = 0 To rst.Tables("BASE").Rows.Count - 1
                        ' Concatenating with "" turns a DBNull qid or column value into an empty
                        ' string, so the later Replace calls never see Nothing.
                        strQID = rst.Tables("BASE").Rows(intTemp).Item("qid") & ""
                        strValue = rst.Tables("BASE").Rows(intTemp).Item(strField1) & ""
                        ' This status write is a separate TransactionExecute call from the column
                        ' rewrite below, so the two are not grouped into one statement. Single
                        ' quotes are doubled so the value stays inside the SQL literal.
                        strSQL = "update pbp set status_d='2' where qid ='" & strQID.Replace("'", "''") & "'"
                        TransactionExecute(PBPDataConn, strSQL)
                        ' String.Replace removes every occurrence, not just the first. For
                        ' example, "7a;7j;7k;7j;" becomes "7a;7k;". This differs from the
                        ' mid/InStr expressions in CleanupB14e6fromDrop, which drop only the first
                        ' match.
                        strValue = strValue.Replace("7j;", "")
                        ' The WHERE clause uses qid alone, so every pbpd row with this qid
                        ' receives the cleaned value that was computed from this result row.
                        strSQL = "update pbpd set " & strField1 & "='" & strValue.Replace("'", "''") & "' where qid ='" & strQID.Replace("'", "''") & "'"
                        TransactionExecute(PBPDataConn, strSQL)
                    Next
                End If
            End Using
        Next
        ' These columns live in PBPD_OPT, where a qid can have several rows told apart by
        ' pbp_d_opt_identifier. That is why the select and the update both carry the identifier.
        strTable2 = "PBP_D_OPT_DEDUCT_CATS;PBP_D_OPT_SECB_CATS;PBP_D_OPT_OTHER_BENEFITS"
        arrTables2 = strTable2.Split(";"c)
        For intLoop1 = 0 To arrTables2.Length - 1
            strField1 = arrTables2(intLoop1)
            ' The identifier is selected alongside qid so each optional-package row can be
            ' rewritten on its own.
            strSQL = "select pbp_d_opt_identifier, PBPD_OPT.qid, " & strField1 & " from pbpb7_2, PBPD_OPT
              where PBPD_OPT.qid = pbpb7_2.qid and  PBPD_OPT." & strField1 & " like '%7j;%'"
            Using rst As DataSet = OpenRecordset(strSQL, PBPDataConn, Nothing)
                If rst.Tables("BASE").Rows.Count > 0 Then
                    For intTemp = 0 To rst.Tables("BASE").Rows.Count - 1
                        strQID = rst.Tables("BASE").Rows(intTemp).Item("qid") & ""
                        ' Without the identifier in the WHERE clause, one row's cleaned value
                        ' would overwrite sibling rows that share the qid but hold different
                        ' lists.
                        strIden = rst.Tables("BASE").Rows(intTemp).Item("pbp_d_opt_identifier") & ""
                        strValue = rst.Tables("BASE").Rows(intTemp).Item(strField1) & ""
                        ' A plan with several matching optional rows or columns gets this same
                        ' status update once per match. The result is the same each time.
                        strSQL = "update pbp set status_d='2' where qid ='" & strQID.Replace("'", "''") & "'"
                        TransactionExecute(PBPDataConn, strSQL)

                        strValue = strValue.Replace("7j;", "")
                        ' Matching on both qid and pbp_d_opt_identifier limits the write to the
                        ' exact row that was read.
                        strSQL = "update PBPD_OPT set " & strField1 & "='" & strValue.Replace("'", "''") & "' where qid ='" & strQID.Replace("'", "''") & "' and pbp_d_opt_identifier='" & strIden.Replace("'", "''") & "'"
                        TransactionExecute(PBPDataConn, strSQL)
                    Next
                End If
            End Using
        Next
    End Sub
    ''' <summary>
    ''' Performs the same "7j;" removal and status_d='2' marking as CleanupB7jAlwaysfromD. It
    ''' differs in two ways: it acts only where pbpb7_2.PBP_B7J_BENDESC_YN is '2', and it covers
    ''' thirteen pbpd columns and three pbpd_1 columns. It does not touch PBPD_OPT.
    ''' </summary>
    Public Sub CleanupB7jfromD()
        Dim strSQL As String = ""
        ' Column names for pbpd, split on ";" and substituted one at a time into the query text.
        ' Adding a column here is enough to include it in the cleanup, provided it exists in pbpd.
        Dim strTable As String = "PBP_D_OON_MAX_ENR_M_CAT_EX;PBP_D_OON_DEDUCT_M_CATS;PBP_D_NON_DEDUCT_M_CATS;PBP_D_MAXENR_OOPC_M_CATS;PBP_D_INN_MAX_ENR_M_CAT_EX;PBP_D_DIFF_DEDUCT_CATS;PBP_D_COMB_MAX_ENR_OON_MCAT_EX;PBP_D_COMB_MAX_ENR_INN_MCAT_EX;PBP_D_COMB_DEDUCT_OON_M_CATS;PBP_D_COMB_DEDUCT_INN_M_CATS;PBP_D_BALBILL_PROV_CATS;PBP_D_ANN_DEDUCT_INN_MC_CATS;PBP_D_INN_DEDUCT_M_CATS"
        Dim arrTables As String()
        Dim intLoop1 As Integer
        Dim strField1 As String = ""
        Dim strQID As String = ""
        Dim strValue As String = ""
        Dim intTemp As Integer
        Dim strTable2 As String
        Dim arrTables2 As String()
        arrTables = strTable.Split(";"c)
        For intLoop1 = 0 To arrTables.Length - 1
            strField1 = arrTables(intLoop1)
            ' Rows whose PBP_B7J_BENDESC_YN is null or any value other than '2' fail this filter,
            ' so their "7j;" tokens stay in place.
            strSQL = "select pbpd.qid, " & strField1 & " from pbpb7_2, pbpd
              where pbpd.qid = pbpb7_2.qid And pbpb7_2.PBP_B7J_BENDESC_YN ='2' and pbpd." & strField1 & " like '%7j;%'"
            Using rst As DataSet = OpenRecordset(strSQL, PBPDataConn, Nothing)
                If rst.Tables("BASE").Rows.Count > 0 Then
                    For intTemp = 0 To rst.Tables("BASE").Rows.Count - 1
                        strQID = rst.Tables("BASE").Rows(intTemp).Item("qid") & ""
                        strValue = rst.Tables("BASE").Rows(intTemp).Item(strField1) & ""
                        ' This marks the plan in pbp before the pbpd column is rewritten, the same
                        ' ordering used in CleanupB7jAlwaysfromD.
                        strSQL = "update pbp set status_d='2' where qid ='" & strQID.Replace("'", "''") & "'"
                        TransactionExecute(PBPDataConn, strSQL)

                        ' Every "7j;" occurrence is removed. For example, "7b;7j;" becomes "7b;".
                        strValue = strValue.Replace("7j;", "")
                        strSQL = "update pbpd set " & strField1 & "='" & strValue.Replace("'", "''") & "' where qid ='" & strQID.Replace("'", "''") & "'"
                        TransactionExecute(PBPDataConn, strSQL)
                    Next
                End If
            End Using
        Next
        ' Column names in pbpd_1, handled by a second loop because they sit in a different table
        ' than the first list.
        strTable2 = "PBP_D_RICS_MC_CATS_1;PBP_D_RICS_MC_CATS_2;PBP_D_RICS_MC_CATS_3"
        arrTables2 = strTable2.Split(";"c)
        For intLoop1 = 0 To arrTables2.Length - 1
            strField1 = arrTables2(intLoop1)
            ' This is the same join and flag filter as the pbpd loop, applied to pbpd_1.
            strSQL = "select pbpd_1.qid, " & strField1 & " from pbpb7_2, pbpd_1
              where pbpd_1.qid = pbpb7_2.qid And pbpb7_2.PBP_B7J_BENDESC_YN ='2' and pbpd_1." & strField1 & " like '%7j;%'"
            Using rst As DataSet = OpenRecordset(strSQL, PBPDataConn, Nothing)
                If rst.Tables("BASE").Rows.Count > 0 Then
                    For intTemp = 0 To rst.Tables("BASE").Rows.Count - 1
                        strQID = rst.Tables("BASE").Rows(intTemp).Item("qid") & ""
                        strValue = rst.Tables("BASE").Rows(intTemp).Item(strField1) & ""
                        strSQL = "update pbp set status_d='2' where qid ='" & strQID.Replace("'", "''") & "'"
                        TransactionExecute(PBPDataConn, strSQL)

                        ' Removes all "7j;" occurrences from the pbpd_1 value before it is written
                        ' back.
                        strValue = strValue.Replace("7j;", "")
                        ' The WHERE clause uses qid alone, so every pbpd_1 row for the plan
                        ' receives this value.
                        strSQL = "update pbpd_1 set " & strField1 & "='" & strValue.Replace("'", "''") & "' where qid ='" & strQID.Replace("'", "''") & "'"
                        TransactionExecute(PBPDataConn, strSQL)
                    Next
                End If
            End Using
        Next
    End Sub
    ''' <summary>
    ''' Drops the first "14e6;" from each listed column with one UPDATE per column, without reading
    ''' rows or changing status_d. The kept text is mid(col,1,p-1) &amp; mid(col,p+5,9999), where p
    ''' is the token's position. For example, "14a;14e6;14f;" gives p=5, so the result is "14a;"
    ''' plus the text from position 10, "14f;", which makes "14a;14f;". A value holding the token
    ''' twice keeps its second copy after one run.
    ''' </summary>
    Public Sub CleanupB14e6fromDrop()
        Dim strSQL As String = ""
        ' The WHERE InStr(...)>0 test keeps p at 1 or more, so the first mid never receives a
        ' negative length. When the token starts the string, mid(col,1,0) returns an empty prefix.
        ' The 9999 length keeps at most that many characters after the token.
        strSQL = "UPDATE PBP Set  PBP_A_TIER_MC_BENDESC_CATS= mid(PBP_A_TIER_MC_BENDESC_CATS, 1, InStr(PBP_A_TIER_MC_BENDESC_CATS,'14e6;')-1) & mid(PBP_A_TIER_MC_BENDESC_CATS,instr(PBP_A_TIER_MC_BENDESC_CATS,'14e6;')+5,9999) " & _
           "WHERE instr(PBP_A_TIER_MC_BENDESC_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        ' The PBPB19 tables are updated through VBIDDataConn, while every other table here goes
        ' through PBPDataConn. A new column must be paired with the connection that holds its
        ' table.
        strSQL = "UPDATE PBPB19_VBID Set  PBP_B19A_RED_MC_BENDESC_CATS= mid(PBP_B19A_RED_MC_BENDESC_CATS, 1, InStr(PBP_B19A_RED_MC_BENDESC_CATS,'14e6;')-1) & mid(PBP_B19A_RED_MC_BENDESC_CATS,instr(PBP_B19A_RED_MC_BENDESC_CATS,'14e6;')+5,9999) " & _
                   "WHERE instr(PBP_B19A_RED_MC_BENDESC_CATS,'14e6;')>0"
        TransactionExecute(VBIDDataConn, strSQL)
        strSQL = "UPDATE PBPB19_VBID Set  PBP_B19A_RED_EXEMPT_MC_CATS= mid(PBP_B19A_RED_EXEMPT_MC_CATS, 1, InStr(PBP_B19A_RED_EXEMPT_MC_CATS,'14e6;')-1) & mid(PBP_B19A_RED_EXEMPT_MC_CATS,instr(PBP_B19A_RED_EXEMPT_MC_CATS,'14e6;')+5,9999) " & _
           "WHERE instr(PBP_B19A_RED_EXEMPT_MC_CATS,'14e6;')>0"
        TransactionExecute(VBIDDataConn, strSQL)
        strSQL = "UPDATE PBPB19_VBID Set  PBP_B19A_RED_COINS_MC_CATS= mid(PBP_B19A_RED_COINS_MC_CATS, 1, InStr(PBP_B19A_RED_COINS_MC_CATS,'14e6;')-1) & mid(PBP_B19A_RED_COINS_MC_CATS,instr(PBP_B19A_RED_COINS_MC_CATS,'14e6;')+5,9999) " & _
           "WHERE instr(PBP_B19A_RED_COINS_MC_CATS,'14e6;')>0"
        TransactionExecute(VBIDDataConn, strSQL)
        strSQL = "UPDATE PBPB19_2_VBID Set  PBP_B19A_RED_DEDUCT_CATS= mid(PBP_B19A_RED_DEDUCT_CATS, 1, InStr(PBP_B19A_RED_DEDUCT_CATS,'14e6;')-1) & mid(PBP_B19A_RED_DEDUCT_CATS,instr(PBP_B19A_RED_DEDUCT_CATS,'14e6;')+5,9999) " & _
           "WHERE instr(PBP_B19A_RED_DEDUCT_CATS,'14e6;')>0"
        TransactionExecute(VBIDDataConn, strSQL)
        strSQL = "UPDATE PBPB19_2_VBID Set  PBP_B19A_RED_COPAY_MC_CATS= mid(PBP_B19A_RED_COPAY_MC_CATS, 1, InStr(PBP_B19A_RED_COPAY_MC_CATS,'14e6;')-1) & mid(PBP_B19A_RED_COPAY_MC_CATS,instr(PBP_B19A_RED_COPAY_MC_CATS,'14e6;')+5,9999) " & _
           "WHERE instr(PBP_B19A_RED_COPAY_MC_CATS,'14e6;')>0"
        TransactionExecute(VBIDDataConn, strSQL)
        strSQL = "UPDATE PBPB19_3_VBID Set  PBP_B19A_REIM_MC_BENDESC_CATS= mid(PBP_B19A_REIM_MC_BENDESC_CATS, 1, InStr(PBP_B19A_REIM_MC_BENDESC_CATS,'14e6;')-1) & mid(PBP_B19A_REIM_MC_BENDESC_CATS,instr(PBP_B19A_REIM_MC_BENDESC_CATS,'14e6;')+5,9999) " & _
            "WHERE instr(PBP_B19A_REIM_MC_BENDESC_CATS,'14e6;')>0"
        TransactionExecute(VBIDDataConn, strSQL)
        ' The PBPD statements cover the same pbpd columns that CleanupB7jfromD scans for "7j;".
        strSQL = "UPDATE PBPD Set  PBP_D_ANN_DEDUCT_INN_MC_CATS= mid(PBP_D_ANN_DEDUCT_INN_MC_CATS, 1, InStr(PBP_D_ANN_DEDUCT_INN_MC_CATS,'14e6;')-1) & mid(PBP_D_ANN_DEDUCT_INN_MC_CATS,instr(PBP_D_ANN_DEDUCT_INN_MC_CATS,'14e6;')+5,9999) " & _
          "WHERE instr(PBP_D_ANN_DEDUCT_INN_MC_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPD Set  PBP_D_COMB_DEDUCT_INN_M_CATS= mid(PBP_D_COMB_DEDUCT_INN_M_CATS, 1, InStr(PBP_D_COMB_DEDUCT_INN_M_CATS,'14e6;')-1) & mid(PBP_D_COMB_DEDUCT_INN_M_CATS,instr(PBP_D_COMB_DEDUCT_INN_M_CATS,'14e6;')+5,9999) " & _
          "WHERE instr(PBP_D_COMB_DEDUCT_INN_M_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPD Set  PBP_D_COMB_DEDUCT_OON_M_CATS= mid(PBP_D_COMB_DEDUCT_OON_M_CATS, 1, InStr(PBP_D_COMB_DEDUCT_OON_M_CATS,'14e6;')-1) & mid(PBP_D_COMB_DEDUCT_OON_M_CATS,instr(PBP_D_COMB_DEDUCT_OON_M_CATS,'14e6;')+5,9999) " & _
          "WHERE instr(PBP_D_COMB_DEDUCT_OON_M_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPD Set  PBP_D_COMB_MAX_ENR_INN_MCAT_EX= mid(PBP_D_COMB_MAX_ENR_INN_MCAT_EX, 1, InStr(PBP_D_COMB_MAX_ENR_INN_MCAT_EX,'14e6;')-1) & mid(PBP_D_COMB_MAX_ENR_INN_MCAT_EX,instr(PBP_D_COMB_MAX_ENR_INN_MCAT_EX,'14e6;')+5,9999) " & _
          "WHERE instr(PBP_D_COMB_MAX_ENR_INN_MCAT_EX,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPD Set  PBP_D_COMB_MAX_ENR_OON_MCAT_EX= mid(PBP_D_COMB_MAX_ENR_OON_MCAT_EX, 1, InStr(PBP_D_COMB_MAX_ENR_OON_MCAT_EX,'14e6;')-1) & mid(PBP_D_COMB_MAX_ENR_OON_MCAT_EX,instr(PBP_D_COMB_MAX_ENR_OON_MCAT_EX,'14e6;')+5,9999) " & _
          "WHERE instr(PBP_D_COMB_MAX_ENR_OON_MCAT_EX,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPD Set  PBP_D_INN_DEDUCT_M_CATS= mid(PBP_D_INN_DEDUCT_M_CATS, 1, InStr(PBP_D_INN_DEDUCT_M_CATS,'14e6;')-1) & mid(PBP_D_INN_DEDUCT_M_CATS,instr(PBP_D_INN_DEDUCT_M_CATS,'14e6;')+5,9999) " & _
          "WHERE instr(PBP_D_INN_DEDUCT_M_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPD Set  PBP_D_INN_MAX_ENR_M_CAT_EX= mid(PBP_D_INN_MAX_ENR_M_CAT_EX, 1, InStr(PBP_D_INN_MAX_ENR_M_CAT_EX,'14e6;')-1) & mid(PBP_D_INN_MAX_ENR_M_CAT_EX,instr(PBP_D_INN_MAX_ENR_M_CAT_EX,'14e6;')+5,9999) " & _
          "WHERE instr(PBP_D_INN_MAX_ENR_M_CAT_EX,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPD Set  PBP_D_MAXENR_OOPC_M_CATS= mid(PBP_D_MAXENR_OOPC_M_CATS, 1, InStr(PBP_D_MAXENR_OOPC_M_CATS,'14e6;')-1) & mid(PBP_D_MAXENR_OOPC_M_CATS,instr(PBP_D_MAXENR_OOPC_M_CATS,'14e6;')+5,9999) " & _
          "WHERE instr(PBP_D_MAXENR_OOPC_M_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPD Set  PBP_D_NON_DEDUCT_M_CATS= mid(PBP_D_NON_DEDUCT_M_CATS, 1, InStr(PBP_D_NON_DEDUCT_M_CATS,'14e6;')-1) & mid(PBP_D_NON_DEDUCT_M_CATS,instr(PBP_D_NON_DEDUCT_M_CATS,'14e6;')+5,9999) " & _
           "WHERE instr(PBP_D_NON_DEDUCT_M_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPD Set  PBP_D_OON_DEDUCT_M_CATS= mid(PBP_D_OON_DEDUCT_M_CATS, 1, InStr(PBP_D_OON_DEDUCT_M_CATS,'14e6;')-1) & mid(PBP_D_OON_DEDUCT_M_CATS,instr(PBP_D_OON_DEDUCT_M_CATS,'14e6;')+5,9999) " & _
          "WHERE instr(PBP_D_OON_DEDUCT_M_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPD Set  PBP_D_OON_MAX_ENR_M_CAT_EX= mid(PBP_D_OON_MAX_ENR_M_CAT_EX, 1, InStr(PBP_D_OON_MAX_ENR_M_CAT_EX,'14e6;')-1) & mid(PBP_D_OON_MAX_ENR_M_CAT_EX,instr(PBP_D_OON_MAX_ENR_M_CAT_EX,'14e6;')+5,9999) " & _
          "WHERE instr(PBP_D_OON_MAX_ENR_M_CAT_EX,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPD Set  PBP_D_DIFF_DEDUCT_CATS= mid(PBP_D_DIFF_DEDUCT_CATS, 1, InStr(PBP_D_DIFF_DEDUCT_CATS,'14e6;')-1) & mid(PBP_D_DIFF_DEDUCT_CATS,instr(PBP_D_DIFF_DEDUCT_CATS,'14e6;')+5,9999) " & _
         "WHERE instr(PBP_D_DIFF_DEDUCT_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        ' The PBPC, PBPC_OON and PBPC_POS subcategory columns follow the same first-occurrence
        ' removal pattern.
        strSQL = "UPDATE PBPC Set  PBP_C_POS_AUTH_MC_SUBCATS= mid(PBP_C_POS_AUTH_MC_SUBCATS, 1, InStr(PBP_C_POS_AUTH_MC_SUBCATS,'14e6;')-1) & mid(PBP_C_POS_AUTH_MC_SUBCATS,instr(PBP_C_POS_AUTH_MC_SUBCATS,'14e6;')+5,9999) " & _
           "WHERE instr(PBP_C_POS_AUTH_MC_SUBCATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPC Set  PBP_C_POS_REFER_MC_SUBCATS= mid(PBP_C_POS_REFER_MC_SUBCATS, 1, InStr(PBP_C_POS_REFER_MC_SUBCATS,'14e6;')-1) & mid(PBP_C_POS_REFER_MC_SUBCATS,instr(PBP_C_POS_REFER_MC_SUBCATS,'14e6;')+5,9999) " & _
         "WHERE instr(PBP_C_POS_REFER_MC_SUBCATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBP Set  PBP_A_FFS_BID_B_AUTH_CATS= mid(PBP_A_FFS_BID_B_AUTH_CATS, 1, InStr(PBP_A_FFS_BID_B_AUTH_CATS,'14e6;')-1) & mid(PBP_A_FFS_BID_B_AUTH_CATS,instr(PBP_A_FFS_BID_B_AUTH_CATS,'14e6;')+5,9999) " & _
         "WHERE instr(PBP_A_FFS_BID_B_AUTH_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBP Set  PBP_A_FFS_BID_B_REF_CATS= mid(PBP_A_FFS_BID_B_REF_CATS, 1, InStr(PBP_A_FFS_BID_B_REF_CATS,'14e6;')-1) & mid(PBP_A_FFS_BID_B_REF_CATS,instr(PBP_A_FFS_BID_B_REF_CATS,'14e6;')+5,9999) " & _
         "WHERE instr(PBP_A_FFS_BID_B_REF_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBP Set  PBP_A_FFS_BID_C_AUTH_CATS= mid(PBP_A_FFS_BID_C_AUTH_CATS, 1, InStr(PBP_A_FFS_BID_C_AUTH_CATS,'14e6;')-1) & mid(PBP_A_FFS_BID_C_AUTH_CATS,instr(PBP_A_FFS_BID_C_AUTH_CATS,'14e6;')+5,9999) " & _
        "WHERE instr(PBP_A_FFS_BID_C_AUTH_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBP Set  PBP_A_FFS_BID_C_REF_CATS= mid(PBP_A_FFS_BID_C_REF_CATS, 1, InStr(PBP_A_FFS_BID_C_REF_CATS,'14e6;')-1) & mid(PBP_A_FFS_BID_C_REF_CATS,instr(PBP_A_FFS_BID_C_REF_CATS,'14e6;')+5,9999) " & _
        "WHERE instr(PBP_A_FFS_BID_C_REF_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPD Set  PBP_D_BALBILL_PROV_CATS= mid(PBP_D_BALBILL_PROV_CATS, 1, InStr(PBP_D_BALBILL_PROV_CATS,'14e6;')-1) & mid(PBP_D_BALBILL_PROV_CATS,instr(PBP_D_BALBILL_PROV_CATS,'14e6;')+5,9999) " & _
       "WHERE instr(PBP_D_BALBILL_PROV_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPC_OON Set  PBP_C_OON_OUT_MC_BENDESC_CATS= mid(PBP_C_OON_OUT_MC_BENDESC_CATS, 1, InStr(PBP_C_OON_OUT_MC_BENDESC_CATS,'14e6;')-1) & mid(PBP_C_OON_OUT_MC_BENDESC_CATS,instr(PBP_C_OON_OUT_MC_BENDESC_CATS,'14e6;')+5,9999) " & _
        "WHERE instr(PBP_C_OON_OUT_MC_BENDESC_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPC Set  PBP_C_POS_MAXPLAN_MC_SUBCATS= mid(PBP_C_POS_MAXPLAN_MC_SUBCATS, 1, InStr(PBP_C_POS_MAXPLAN_MC_SUBCATS,'14e6;')-1) & mid(PBP_C_POS_MAXPLAN_MC_SUBCATS,instr(PBP_C_POS_MAXPLAN_MC_SUBCATS,'14e6;')+5,9999) " & _
        "WHERE instr(PBP_C_POS_MAXPLAN_MC_SUBCATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPC Set  PBP_C_OON_MC_BENDESC_CATS= mid(PBP_C_OON_MC_BENDESC_CATS, 1, InStr(PBP_C_OON_MC_BENDESC_CATS,'14e6;')-1) & mid(PBP_C_OON_MC_BENDESC_CATS,instr(PBP_C_OON_MC_BENDESC_CATS,'14e6;')+5,9999) " & _
      "WHERE instr(PBP_C_OON_MC_BENDESC_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPC Set  PBP_C_POS_MC_BENDESC_SUBCATS= mid(PBP_C_POS_MC_BENDESC_SUBCATS, 1, InStr(PBP_C_POS_MC_BENDESC_SUBCATS,'14e6;')-1) & mid(PBP_C_POS_MC_BENDESC_SUBCATS,instr(PBP_C_POS_MC_BENDESC_SUBCATS,'14e6;')+5,9999) " & _
       "WHERE instr(PBP_C_POS_MC_BENDESC_SUBCATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPC_POS Set  PBP_C_POS_OUTPT_MC_BENCATS= mid(PBP_C_POS_OUTPT_MC_BENCATS, 1, InStr(PBP_C_POS_OUTPT_MC_BENCATS,'14e6;')-1) & mid(PBP_C_POS_OUTPT_MC_BENCATS,instr(PBP_C_POS_OUTPT_MC_BENCATS,'14e6;')+5,9999) " & _
        "WHERE instr(PBP_C_POS_OUTPT_MC_BENCATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        ' This also cleans the B7J category list in PBPB7_2 itself, the table the "7j;" methods
        ' join against.
        strSQL = "UPDATE PBPB7_2 Set  PBP_B7J_MC_BENDESC_CATS= mid(PBP_B7J_MC_BENDESC_CATS, 1, InStr(PBP_B7J_MC_BENDESC_CATS,'14e6;')-1) & mid(PBP_B7J_MC_BENDESC_CATS,instr(PBP_B7J_MC_BENDESC_CATS,'14e6;')+5,9999) " & _
       "WHERE instr(PBP_B7J_MC_BENDESC_CATS,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        ' These are the three pbpd_1 columns that CleanupB7jfromD also cleans of "7j;".
        strSQL = "UPDATE PBPD_1 Set  PBP_D_RICS_MC_CATS_1= mid(PBP_D_RICS_MC_CATS_1, 1, InStr(PBP_D_RICS_MC_CATS_1,'14e6;')-1) & mid(PBP_D_RICS_MC_CATS_1,instr(PBP_D_RICS_MC_CATS_1,'14e6;')+5,9999) " & _
     "WHERE instr(PBP_D_RICS_MC_CATS_1,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPD_1 Set  PBP_D_RICS_MC_CATS_2= mid(PBP_D_RICS_MC_CATS_2, 1, InStr(PBP_D_RICS_MC_CATS_2,'14e6;')-1) & mid(PBP_D_RICS_MC_CATS_2,instr(PBP_D_RICS_MC_CATS_2,'14e6;')+5,9999) " & _
    "WHERE instr(PBP_D_RICS_MC_CATS_2,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
        strSQL = "UPDATE PBPD_1 Set  PBP_D_RICS_MC_CATS_3= mid(PBP_D_RICS_MC_CATS_3, 1, InStr(PBP_D_RICS_MC_CATS_3,'14e6;')-1) & mid(PBP_D_RICS_MC_CATS_3,instr(PBP_D_RICS_MC_CATS_3,'14e6;')+5,9999) " & _
   "WHERE instr(PBP_D_RICS_MC_CATS_3,'14e6;')>0"
        TransactionExecute(PBPDataConn, strSQL)
    End Sub
    ''' <summary>
    ''' Sets MRX_VBD_YN to '1' on pbpmrx rows where it is null and either MRX_RAI_OFF_REW_INCENT_YN
    ''' or MRX_REDUCT_COST_YN is '1'.
    ''' </summary>
    Public Sub CleanupVBID_D()
        Dim strSQL As String = ""
        Dim strIden As String = ""
        Dim strQID As String = ""
        Dim strField1 As String = ""
        Dim strValue As String = ""
        Dim intTemp As Integer
        ' The select serves only to test whether any row qualifies. No qid from it is used, and
        ' the update runs only when the count is above zero.
        strSQL = "Select a.qid from pbpmrx a where 
               MRX_VBD_YN is null and  ( MRX_RAI_OFF_REW_INCENT_YN ='1' or MRX_REDUCT_COST_YN ='1')"
        Using rst As DataSet = OpenRecordset(strSQL, PBPDataConn, Nothing)
            If rst.Tables("BASE").Rows.Count > 0 Then
                ' The update repeats the select's condition, so the two must stay identical. Rows
                ' already holding a non-null MRX_VBD_YN are never changed.
                strSQL = "update pbpmrx set MRX_VBD_YN='1'
                where 
                MRX_VBD_YN is null and  ( MRX_RAI_OFF_REW_INCENT_YN ='1' or MRX_REDUCT_COST_YN ='1')"
                TransactionExecute(PBPDataConn, strSQL)
            End If
        End Using
    End Sub
    ''' <summary>
    ''' When any pbpd row has PBP_D_MAX_PLAN_BEN_COV_YN or PBP_D_NON_MAXPLAN_YN set, sets thirteen
    ''' maximum-plan-benefit columns to null.
    ''' </summary>
    Public Sub CleanupHiddenDMaxBenePackage()
        Dim strSQL As String = ""
        Dim strIden As String = ""
        Dim strQID As String = ""
        Dim strField1 As String = ""
        Dim strValue As String = ""
        Dim intTemp As Integer
        ' This query only tests for existence. Its returned qids are not used by the update that
        ' follows.
        strSQL = "select a.qid from pbpd a where 
                PBP_D_MAX_PLAN_BEN_COV_YN Is not null or PBP_D_NON_MAXPLAN_YN is not null"
        Using rst As DataSet = OpenRecordset(strSQL, PBPDataConn, Nothing)
            If rst.Tables("BASE").Rows.Count > 0 Then
                ' The update has no WHERE clause. Once a single row qualifies, these columns are
                ' nulled in every pbpd row, including rows where both flags were already null.
                strSQL = "update pbpd set 
                PBP_D_MAX_PLAN_BEN_COV_YN=null,
                PBP_D_MAX_PLAN_BEN_COV=null,
                PBP_D_MAX_PLAN_PERIOD=null,
                PBP_D_MAX_PLAN_BENS=null,
                PBP_D_INN_MAXPLAN_NM_YN=null,
                PBP_D_INN_MAXPLAN_NM_CATS=null,
                PBP_D_OON_MAXPLAN_NM_YN=null,
                PBP_D_OON_MAXPLAN_NM_CATS=null,
                PBP_D_NON_MAXPLAN_YN=null,
                PBP_D_NON_MAXPLAN_AMT=null,
                PBP_D_NON_MAXPLAN_PER=null,
                PBP_D_NON_MAXPLAN_NM_YN=null,
                PBP_D_NON_MAXPLAN_NM_CATS=null"
                TransactionExecute(PBPDataConn, strSQL)
            End If
        End Using
    End Sub
End Module
