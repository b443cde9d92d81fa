' Clears and copies the pharmacy-location and tier-label columns of one plan's drug benefit rows,
' keyed by qid, in the PBPMRX, PBPMRX_T and PBPMRX_P tables. ClearNetworkLocations reads a
' position-coded flag string from the cached PBPMRX record. For each location flagged '0' it nulls
' that location's columns, then refreshes the shared record sets. CopyTierLabel and
' CopyPreICLTierLocation each load one source tier row through Transaction.OpenRecordset and
' choose a destination row by tier type, tier id and qid. They then write that row field by field
' through SaveSQLToDatabase or SaveSQLToDatabaseRaw. All three double single quotes in the keys
' before placing them in SQL, and their error handlers resume at the next statement.
Partial Module basPBPgroups

    ''' <summary>
    ''' Nulls the columns of every pharmacy location whose flag is '0' in MRX_PARTD_NETWORK_LOC, for
    ''' the plan named by CurrQID. The flag's position in the string picks the location, and the
    ''' benefit type picks the table. CurrQID is passed ByRef but is only read.
    ''' </summary>
    Public Sub ClearNetworkLocations(ByRef CurrQID As String)
        On Error Resume Next
        Dim dr As DataRow, LocalLocItem As Integer, LocalDBChange As Boolean
        Dim MRXtier As String, MRXNetworkLoc As String, LocalTable As String, LocalSQL As String
        Dim LocalWhere As String, LocalUpdateSQL As String

        On Error GoTo CNL_Err
        ' Only the first row of the cached PBPMRX table held in ScreensetRecordSets is consulted.
        dr = ScreensetRecordSets.Item("PBPMRX").zDataTable.rows(0)

        ' Appending "" turns a null field into an empty string. A benefit type of "1" sends the
        ' updates to the general columns of PBPMRX, and any other value sends them to PBPMRX_T.
        MRXtier = dr.Item("MRX_BENEFIT_TYPE") & ""
        MRXNetworkLoc = dr.Item("MRX_PARTD_NETWORK_LOC") & ""

        ' With no flags there is nothing to clear. The refresh at the end is also skipped, because
        ' LocalDBChange is still False.
        If MRXNetworkLoc = "" Then ' nothing to do
            GoTo CNL_Done
        End If

        ' Each character is one location flag, read by position. For example, "101100" has '0' at
        ' positions 2, 5 and 6, so retail, mail order and mail order split fill are cleared.
        ' Characters other than '0', and positions past the sixth, issue no update.
        For LocalLocItem = 1 To Len(MRXNetworkLoc)
            ' This is reset on every pass, so a position that matches no branch cannot reuse the
            ' previous pass's table and SQL.
            LocalTable = ""

            ' Each position builds its own SET list, which is run as a separate UPDATE before the
            ' next character is read.
            If Mid(MRXNetworkLoc, LocalLocItem, 1) = "0" Then
                If LocalLocItem = 1 Then ' LTC stuff
                    If MRXtier = "1" Then
                        LocalTable = "PBPMRX"
                        LocalSQL = "MRX_GEN_LOC_LTC = Null, MRX_GEN_LTC_1M=Null "
                    Else
                        LocalTable = "PBPMRX_T"
                        LocalSQL = "MRX_TIER_LOCAT_LTC = Null, MRX_TIER_LTCP_1M=Null,"
                        LocalSQL += " MRX_TIER_LTCP_COPAY_DAILY = Null,MRX_TIER_LTCP_COPAY_1M = Null,MRX_TIER_LTCP_COINS_1M = Null, "
                        LocalSQL += " MRX_TIER_COPAY_AMT_LTC_MMPMIN = Null, MRX_TIER_COPAY_AMT_LTC_MMPMAX = Null "
                    End If
                ElseIf LocalLocItem = 2 Then ' Retail stuff
                    If MRXtier = "1" Then
                        LocalTable = "PBPMRX"
                        LocalSQL = "MRX_GEN_LOC_RSTD = Null, MRX_GEN_RSTD_1M=Null,MRX_GEN_RSTD_2M = Null, MRX_GEN_RSTD_3M = Null"
                    Else
                        LocalTable = "PBPMRX_T"
                        LocalSQL = "MRX_TIER_LOCAT_RS = Null, MRX_TIER_RSTD_1M_NUM=Null,MRX_TIER_RSTD_2M_NUM = Null, MRX_TIER_RSTD_3M_NUM = Null,"
                        LocalSQL += " MRX_TIER_RSTD_COPAY_DAILY = Null,MRX_TIER_RSTD_COPAY_1M = Null,MRX_TIER_RSTD_COPAY_2M = Null,MRX_TIER_RSTD_COPAY_3M= Null,  "
                        LocalSQL += " MRX_TIER_RSTD_COINS_AVG_1M = Null,MRX_TIER_RSTD_COINS_1M = Null,MRX_TIER_RSTD_COINS_2M = Null,MRX_TIER_RSTD_COINS_3M= Null,  "
                        LocalSQL += " MRX_TIER_COPAY_AMT_RSTD_MMPMIN = Null, MRX_TIER_COPAY_AMT_RSTD_MMPMAX = Null"
                    End If
                ElseIf LocalLocItem = 3 Then ' Split Fill stuff
                    If MRXtier = "1" Then
                        ' Benefit type "1" writes to PBPMRX, which has no split-fill columns here,
                        ' so this position is skipped.
                        LocalTable = ""
                    Else
                        LocalTable = "PBPMRX_T"
                        LocalSQL = "MRX_TIER_LOCAT_RSPLT = Null, MRX_TIER_RSPLT_1M_NUM=Null,MRX_TIER_RSPLT_2M_NUM = Null, MRX_TIER_RSPLT_3M_NUM = Null,"
                        LocalSQL += " MRX_TIER_RSPFD_COPAY_DAILY = Null,MRX_TIER_RSPFD_COPAY_1M = Null,MRX_TIER_RSPFD_COPAY_2M = Null,MRX_TIER_RSPFD_COPAY_3M= Null,  "
                        LocalSQL += " MRX_TIER_RSPFD_COINS_AVG_1M = Null,MRX_TIER_RSPFD_COINS_1M = Null,MRX_TIER_RSPFD_COINS_2M = Null,MRX_TIER_RSPFD_COINS_3M= Null,  "
                        LocalSQL += " MRX_TIER_RSSTD_COPAY_DAILY = Null,MRX_TIER_RSSTD_COPAY_1M = Null,MRX_TIER_RSSTD_COPAY_2M = Null,MRX_TIER_RSSTD_COPAY_3M= Null,  "
                        LocalSQL += " MRX_TIER_RSSTD_COINS_AVG_1M = Null,MRX_TIER_RSSTD_COINS_1M = Null,MRX_TIER_RSSTD_COINS_2M = Null,MRX_TIER_RSSTD_COINS_3M= Null  "
                    End If
                ElseIf LocalLocItem = 4 Then ' OON stuff
                    If MRXtier = "1" Then
                        LocalTable = "PBPMRX"
                        LocalSQL = "MRX_GEN_LOC_OON = Null, MRX_GEN_OON_1M=Null,MRX_GEN_OON_OS = Null "
                    Else
                        LocalTable = "PBPMRX_T"
                        LocalSQL = "MRX_TIER_LOCAT_OON = Null, MRX_TIER_OONP_1M_NUM=Null,MRX_TIER_OONP_OTHNUMN = Null, "
                        LocalSQL += " MRX_TIER_OONP_COPAY_1M = Null, MRX_TIER_OONP_COPAY_OTHNUM  = Null, "
                        LocalSQL += " MRX_TIER_OONP_COINS_1M = Null, MRX_TIER_OONP_COINS_OTHNUM  = Null, "
                        LocalSQL += " MRX_TIER_COPAY_AMT_OON_MMPMIN = Null,MRX_TIER_COPAY_AMT_OON_MMPMAX = Null "
                    End If
                ElseIf LocalLocItem = 5 Then ' Mail Order stuff
                    If MRXtier = "1" Then
                        LocalTable = "PBPMRX"
                        LocalSQL = "MRX_GEN_LOC_MOSTD = Null, MRX_GEN_MOSTD_1M=Null,MRX_GEN_MOSTD_2M = Null, MRX_GEN_MOSTD_3M = Null"
                    Else
                        LocalTable = "PBPMRX_T"
                        LocalSQL = "MRX_TIER_LOCAT_MO = Null, MRX_TIER_MOSTD_1M_NUM=Null,MRX_TIER_MOSTD_2M_NUM = Null, MRX_TIER_MOSTD_3M_NUM = Null,"
                        LocalSQL += " MRX_TIER_MOSTD_COPAY_DAILY = Null,MRX_TIER_MOSTD_COPAY_1M = Null,MRX_TIER_MOSTD_COPAY_2M = Null,MRX_TIER_MOSTD_COPAY_3M= Null,  "
                        LocalSQL += " MRX_TIER_MOSTD_COINS_1M = Null,MRX_TIER_MOSTD_COINS_2M = Null,MRX_TIER_MOSTD_COINS_3M= Null,  "
                        LocalSQL += " MRX_TIER_COPAY_AMT_MSTD_MMPMIN = Null, MRX_TIER_COPAY_AMT_MSTD_MMPMAX = Null"
                    End If
                ElseIf LocalLocItem = 6 Then ' Mail Order Split Fill stuff
                    If MRXtier = "1" Then
                        LocalTable = ""
                    Else
                        LocalTable = "PBPMRX_T"
                        LocalSQL = "MRX_TIER_LOCAT_MOP = Null, MRX_TIER_MOSPLT_1M_NUM=Null,MRX_TIER_MOSPLT_2M_NUM = Null, MRX_TIER_MOSPLT_3M_NUM = Null,"
                        LocalSQL += " MRX_TIER_MOSPFD_COPAY_DAILY = Null,MRX_TIER_MOSPFD_COPAY_1M = Null,MRX_TIER_MOSPFD_COPAY_2M = Null,MRX_TIER_MOSPFD_COPAY_3M= Null,  "
                        LocalSQL += " MRX_TIER_MOSPFD_COINS_1M = Null,MRX_TIER_MOSPFD_COINS_2M = Null,MRX_TIER_MOSPFD_COINS_3M= Null,  "
                        LocalSQL += " MRX_TIER_MOSSTD_COPAY_DAILY = Null,MRX_TIER_MOSSTD_COPAY_1M = Null,MRX_TIER_MOSSTD_COPAY_2M = Null,MRX_TIER_MOSSTD_COPAY_3M= Null,  "
                        LocalSQL += " MRX_TIER_MOSSTD_COINS_1M = Null,MRX_TIER_MOSSTD_COINS_2M = Null,MRX_TIER_MOSSTD_COINS_3M= Null  "
                    End If
                End If

                ' The WHERE clause filters only by qid. For PBPMRX_T this means every tier row of
                ' the plan has these columns nulled by one statement.
                If LocalTable <> "" Then
                    LocalDBChange = True
                    ' Doubling single quotes keeps a quote inside the qid from ending the SQL
                    ' string literal.
                    LocalWhere = " qid = '" & Replace(CurrQID, "'", "''") & "' "
                    LocalUpdateSQL = "UPDATE " & LocalTable & " set " & LocalSQL & " WHERE " & LocalWhere
                    Transaction.TransactionExecute(PBPDataConn, LocalUpdateSQL)
                End If
            End If
        Next
CNL_Done:
        ' The shared record sets are reloaded once, after all the updates, and only if at least
        ' one UPDATE ran.
        If LocalDBChange Then
            RefreshPublicRecordsets(False)
        End If
        Exit Sub
CNL_Err:
        ' Any runtime error continues at the statement after the one that failed, so a failed
        ' UPDATE does not stop the remaining positions.
        Resume Next
    End Sub

    ''' <summary>
    ''' Copies drug type, includes, label list and form/model description from a source tier row to
    ''' the destination row with the same tier id and qid. An ICL source reads PBPMRX_T type '1',
    ''' GAP reads PBPMRX_T type '3', and OOP reads PBPMRX_P post type '2'. The destination is GAP
    ''' (PBPMRX_T type '3') or OOP (PBPMRX_P post type '2'). dataconn is used only for the read.
    ''' </summary>
    Public Sub CopyTierLabel(ByVal SrcTierType As String, ByVal DestTierType As String, ByVal locQID As String, ByVal locTierID As String, ByRef dataconn As String)
        On Error GoTo cpTL_Done

        Dim LocTable As String = "", LocWhere As String = "", LocCtr As Integer
        Dim SrcRecordSet As DataSet = Nothing

        ' Quotes are doubled once here, and the escaped values feed both the source SELECT and the
        ' destination WHERE.
        locQID = Replace(locQID, "'", "''")
        locTierID = Replace(locTierID, "'", "''")

        Select Case SrcTierType
            Case Is = "ICL"
                SrcRecordSet = Transaction.OpenRecordset("SELECT * FROM PBPMRX_T WHERE mrx_tier_type_id = '1' AND mrx_tier_id = '" & locTierID & "' AND qid = '" & locQID & "'", dataconn, Nothing)
            Case Is = "GAP"
                SrcRecordSet = Transaction.OpenRecordset("SELECT * FROM PBPMRX_T WHERE mrx_tier_type_id = '3' AND mrx_tier_id = '" & locTierID & "' AND qid = '" & locQID & "'", dataconn, Nothing)
            Case Is = "OOP"
                SrcRecordSet = Transaction.OpenRecordset("SELECT * FROM PBPMRX_P WHERE mrx_tier_post_type_id = '2' AND mrx_tier_post_id = '" & locTierID & "' AND qid = '" & locQID & "'", dataconn, Nothing)
        End Select

        ' An empty source leaves the destination untouched. It returns with no message and without
        ' clearing startDataEntryflag.
        If SrcRecordSet.Tables("BASE").Rows.Count = 0 Then
            SrcRecordSet.Dispose()
            Exit Sub
        End If

        ' Any other destination leaves LocTable and LocWhere empty, and neither branch below
        ' writes anything.
        Select Case DestTierType
            Case Is = "GAP"
                LocTable = "PBPMRX_T"
                LocWhere = " WHERE mrx_tier_type_id = '3' AND mrx_tier_id = '" & locTierID & "' AND qid = '" & locQID & "'"
            Case Is = "OOP"
                LocTable = "PBPMRX_P"
                LocWhere = " WHERE mrx_tier_post_type_id = '2' AND mrx_tier_post_id = '" & locTierID & "' AND qid = '" & locQID & "'"
        End Select

        If DestTierType = "GAP" Then
            ' LocCtr is never assigned, so it stays 0 and only the first matching source row is
            ' copied.
            ' PBPMRX_P (OOP source) uses the POST column names.
            Dim LocSrcPrefix As String = If(SrcTierType = "OOP", "MRX_TIER_POST_", "MRX_TIER_")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_DRUG_TYPE", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item(LocSrcPrefix & "DRUG_TYPE") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_INCLUDES", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item(LocSrcPrefix & "INCLUDES") & "")
            SaveSQLToDatabase(LocTable, LocWhere, "MRX_TIER_LABEL_LIST", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item(LocSrcPrefix & "LABEL_LIST") & "")
            SaveSQLToDatabase(LocTable, LocWhere, "MRX_TIER_FORM_MODEL_DESC", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item(LocSrcPrefix & "FORM_MODEL_DESC") & "")
        ElseIf DestTierType = "OOP" Then
            ' The OOP destination reads the MRX_TIER_ column names used by PBPMRX_T. It is the
            ' only branch that also copies INCLUDES_MMP.
            SaveSQLToDatabase(LocTable, LocWhere, "MRX_TIER_POST_LABEL_LIST", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_LABEL_LIST") & "")
            SaveSQLToDatabase(LocTable, LocWhere, "MRX_TIER_POST_FORM_MODEL_DESC", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_FORM_MODEL_DESC") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_POST_DRUG_TYPE", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_DRUG_TYPE") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_POST_INCLUDES", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_INCLUDES") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_POST_INCLUDES_MMP", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_INCLUDES_MMP") & "")
        End If
        ' The source DataSet is released on both the empty-source path and the copy path.
        SrcRecordSet.Dispose()
        ' startDataEntryflag is cleared only once a copy has reached this point, not on the
        ' empty-source return.
        startDataEntryflag = False
        Exit Sub
cpTL_Done:
        ' Errors resume at the next statement, so one failed write does not stop the remaining
        ' fields from being copied.
        Resume Next
    End Sub
    ''' <summary>
    ''' Copies the location flags, the day-supply counts and the extended-days fields from an ICL or
    ''' GAP source row in PBPMRX_T to the GAP row with the same tier id and qid. The day-supply
    ''' counts cover retail, split fill, mail order, mail order split fill, out-of-network and LTC.
    ''' Only a GAP destination is written; any other value just releases the source data.
    ''' </summary>
    Public Sub CopyPreICLTierLocation(ByVal SrcTierType As String, ByVal DestTierType As String, ByVal locQID As String, ByVal locTierID As String, ByRef dataconn As String)
        On Error GoTo cptl_done
        Dim LocTable As String = Nothing, LocWhere As String = Nothing, LocCtr As Integer
        Dim SrcRecordSet As DataSet = Nothing

        ' The escaped keys are used in both the source SELECT and the GAP WHERE clause.
        locQID = Replace(locQID, "'", "''")
        locTierID = Replace(locTierID, "'", "''")

        Select Case SrcTierType
            Case Is = "ICL"
                SrcRecordSet = Transaction.OpenRecordset("SELECT * FROM PBPMRX_T WHERE mrx_tier_type_id = '1' AND mrx_tier_id = '" & locTierID & "' AND qid = '" & locQID & "'", dataconn, Nothing)
            Case Is = "GAP"
                SrcRecordSet = Transaction.OpenRecordset("SELECT * FROM PBPMRX_T WHERE mrx_tier_type_id = '3' AND mrx_tier_id = '" & locTierID & "' AND qid = '" & locQID & "'", dataconn, Nothing)
        End Select

        ' Unlike CopyTierLabel, this method tells the user when the source row is missing before
        ' it returns.
        If SrcRecordSet.Tables("BASE").Rows.Count = 0 Then
            Share.MsgBox("Tier location data could not be found in the specified location.")
            SrcRecordSet.Dispose()
            Exit Sub
        End If

        ' Each column is copied to the column of the same name. For example, the ICL tier '2'
        ' row's MRX_TIER_LOCAT_RSTD becomes the GAP tier '2' row's MRX_TIER_LOCAT_RSTD. Every
        ' value is written through SaveSQLToDatabaseRaw.
        If DestTierType = "GAP" Then
            LocTable = "PBPMRX_T"
            LocWhere = " WHERE mrx_tier_type_id = '3' AND mrx_tier_id = '" & locTierID & "' AND qid = '" & locQID & "'"
            ' LocCtr is never assigned and stays 0, so the first matching source row supplies
            ' every value.
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_LOCAT_RSTD", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_LOCAT_RSTD") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_LOCAT_RSPLT", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_LOCAT_RSPLT") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_LOCAT_OON", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_LOCAT_OON") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_LOCAT_MOSTD", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_LOCAT_MOSTD") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_LOCAT_MOSPLT", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_LOCAT_MOSPLT") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_LOCAT_LTC", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_LOCAT_LTC") & "")

            ' Each location's 1-, 3- and 2-month counts are copied as a group, so one location's
            ' settings arrive together.
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_RSTD_1M_NUM", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_RSTD_1M_NUM") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_RSTD_3M_NUM", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_RSTD_3M_NUM") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_RSTD_2M_NUM", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_RSTD_2M_NUM") & "")

            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_RSPLT_1M_NUM", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_RSPLT_1M_NUM") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_RSPLT_3M_NUM", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_RSPLT_3M_NUM") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_RSPLT_2M_NUM", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_RSPLT_2M_NUM") & "")

            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_MOSTD_1M_NUM", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_MOSTD_1M_NUM") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_MOSTD_3M_NUM", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_MOSTD_3M_NUM") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_MOSTD_2M_NUM", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_MOSTD_2M_NUM") & "")

            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_MOSPLT_1M_NUM", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_MOSPLT_1M_NUM") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_MOSPLT_3M_NUM", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_MOSPLT_3M_NUM") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_MOSPLT_2M_NUM", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_MOSPLT_2M_NUM") & "")

            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_OONP_1M_NUM", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_OONP_1M_NUM") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_OONP_OTHNUMN", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_OONP_OTHNUMN") & "")

            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_LTCP_1M", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_LTCP_1M") & "")

            ' The extended-days fields are copied last, after all the location and count columns.
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_EXTD_DAYS_YN", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_EXTD_DAYS_YN") & "")
            SaveSQLToDatabaseRaw(LocTable, LocWhere, "MRX_TIER_EXTD_FIRST_FILL", SrcRecordSet.Tables("BASE").Rows(LocCtr).Item("MRX_TIER_EXTD_FIRST_FILL") & "")
        End If
        SrcRecordSet.Dispose()
        Exit Sub
cptl_done:
        ' Errors resume at the next statement, so a column that fails to copy does not stop the
        ' later ones.
        Resume Next
    End Sub
End Module
