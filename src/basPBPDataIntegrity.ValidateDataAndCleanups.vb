' Checks stored answers against their expected field lengths, repairs plan data that does not
' match, and groups cleanup routines into fixed sequences. GetPBPFormularyTierDescriptions reads
' tier text from the dictionary connection (PBPDictConn). ValidateData runs in one of three modes.
' For a mismatched answer it clears the value in the database, adds a history entry and, in two of
' the modes, sets plan status columns. The four Cleanup entry points call cleanup routines in a
' set order. The B19 routines remove package tokens from Part D category lists when the matching
' B19 package number is null.
Imports Softrams.AccessHelper
Imports VB = Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic
Imports System.Data.OleDb

Partial Module basPBPDataIntegrity


    ''' <summary>
    ''' Uses only the first formulary_model_lookup row for the model type and joins its non-blank
    ''' tier_1 to tier_7 descriptions, each followed by "|". For example, tiers 1 and 3 set to
    ''' "Generic" and "Brand" give "Generic|Brand|". The result is Nothing when there is no row, the
    ''' model type is blank, or every description is blank.
    ''' </summary>
    Public Function GetPBPFormularyTierDescriptions(ByVal inForm_Model_type As String) As String

        Dim retStr As String = Nothing
        Dim rsLocal As DataSet = Nothing
        Dim cmdvar As String = Nothing
        Dim TierVal As String = Nothing
        Dim i As Integer = 0

        ' Doubling single quotes keeps the model type inside the SQL string literal.
        cmdvar = " select * from formulary_model_lookup where MRX_FORM_MODEL_TYPE = '" & Replace(inForm_Model_type, "'", "''") & "'"
        rsLocal = Transaction.OpenRecordset(cmdvar, PBPDictConn, Nothing)

        If rsLocal.Tables("BASE").Rows.Count > 0 Then
            With rsLocal.Tables("BASE").Rows.Item(0)
                ' Appending Nothing turns a DBNull column into an empty string, so Trim and the
                ' comparison with Nothing (empty) work on null columns.
                If Trim(.Item("MRX_FORM_MODEL_TYPE") & Nothing) <> Nothing Then
                    ' The lookup table has a fixed set of seven numbered tier description columns.
                    For i = 1 To 7
                        If Trim(.Item("tier_" & i & "_description") & Nothing) <> Nothing Then
                            TierVal = TierVal & Trim(.Item("tier_" & i & "_description") & Nothing) & "|"
                        End If
                    Next
                End If
            End With
        End If

        rsLocal.Dispose()
        rsLocal = Nothing

        Return TierVal

    End Function

    ''' <summary>
    ''' Take a look at the value for the variable to make sure that it's in the right form, then save it
    ''' </summary>
    ''' <returns>'true' if data is valid. 'false' if data is bad</returns>
    Public Function ValidateData(ByRef locvar As Object, _
                                  ByVal fromWhere As String, _
                                  ByVal locQid As String, _
                                  Optional ByRef varErrs As List(Of String) = Nothing) As Boolean

        ' Only the PlanCopy branch sets this to False. LoadData and Upload always return True and
        ' report problems through history entries, status columns, message boxes and varErrs.
        Dim isValid As Boolean = True

        Try
            ' Any fromWhere value other than the three cases below does nothing and returns True.
            Select Case fromWhere
                Case "LoadData"

                    ' locvar is late-bound and must expose value, length, fieldname and title. The
                    ' length check is exact, so a value that is too short (length 3, value "12")
                    ' fails just like one that is too long.
                    If locvar.value <> Nothing Then
                        If locvar.length <> locvar.value.Length Then
                            ' Writing Nothing through Save_Item_To_Database clears the stored
                            ' column for this QID before the history entry and the in-memory
                            ' reset.
                            SaveData.Save_Item_To_Database(Nothing, PBPDataConn, locvar.fieldname, ScreenVars, Nothing, locQid)
                            Dim tmpMsg As String = "Data Format Error-Data Entry (" & locvar.fieldname & ")"
                            ' The section comes from the current screen set with hyphens stripped,
                            ' which is the same form used for the history section here and in the
                            ' other branches.
                            Dim tmpSec As String = basPBPValidate.GetSection(de_public.public_de_screensetname).Replace("-", "")
                            basPBPHistoryReport.AddHistory(locQid, tmpMsg, tmpSec, CurrentUser, Now)
                            locvar.value = Nothing
                            Share.MsgBox("The PBP has detected a discrepancy with the data format for the following question:" _
                                    & doubleHardReturn _
                                    & locvar.title _
                                    & doubleHardReturn _
                                    & "This question has been reset. Please ensure the data is properly entered using the PBP Software.")
                        End If
                    End If

                Case "PlanCopy"

                    If locvar.value <> Nothing Then
                        ' PlanCopy checks against fieldlen and clears the column directly in the
                        ' variable's own table (pcfile) in the source plan.
                        If locvar.fieldlen <> locvar.value.Length Then
                            Transaction.SaveSQLToDBRaw(PBPDataConn, locvar.pcfile, "QID = '" & Replace(locQid, "'", "''") & "'", locvar.fieldname, Nothing)
                            Dim tmpMsg As String = "Data Format Error-In-Year Copy (" & locvar.fieldname & ")"
                            Dim tmpSec As String = basPBPValidate.GetSection(locvar.screensetname).Replace("-", "")
                            basPBPHistoryReport.AddHistory(locQid, tmpMsg, tmpSec, CurrentUser, Now)
                            ' Sets STATUS_<section> to "2" for the plan. The next update changes
                            ' STATUS_A to "3" only on rows where it is currently "4".
                            Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "QID = '" & Replace(locQid, "'", "''") & "'", "STATUS_" & basPBPValidate.GetSection(locvar.screensetname).Replace("-", ""), "2")
                            Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "QID = '" & Replace(locQid, "'", "''") & "' and STATUS_A = '4'", "STATUS_A", "3")
                            locvar.value = Nothing
                            Share.MsgBox("The PBP has detected a discrepancy with the data format for the following question in the source plan (ID: " & _
                                   locQid & "):" & doubleHardReturn & _
                                   "Section " & basPBPValidate.GetSection(locvar.screensetname).Replace("-", "") & ": " & _
                                   basCopyPriorYear.Get_Single_value("SELECT FIELDTITLE FROM MASTER WHERE FIELDNAME = '" & locvar.fieldname & "'", PBPDictConn) & doubleHardReturn & _
                                   "The data for the question has been cleared from the source and will not be copied to the destination plan. Please ensure the data is properly entered using the PBP Software.")
                            ' A False return tells the caller that this value was cleared from the
                            ' source and should not be copied.
                            isValid = False
                        End If
                    End If

                ' Upload ignores locvar. It scans every table in MasterVarcollection for this QID
                ' and checks each selected column against its schema MaxLength.
                Case "Upload"

                    Try
                        'modified 10/09/2019 to not update all the variables in all the tables on upload.  This can't be done because the new tables are created on upload
                        Dim colFields As IEnumerable
                        Dim colTables As Object
                        Dim flds As Object
                        ' colFields holds the variables with edittype 2, ordered by table.
                        ' colTables holds each distinct table of all variables, so a table with no
                        ' edittype-2 fields is skipped at the flds.length check.
                        colFields = (From obj In MasterVarcollection
                                    Where obj.Value.edittype = 2
                                    Order By obj.Value.pcfile
                                    Select obj).ToArray

                        colTables = (From obj In MasterVarcollection
                                Select obj.Value.pcfile).Distinct.ToArray

                        Dim rsLocal As DataSet = Nothing

                        Dim tablename As String = Nothing
                        Dim SQLStr As String = Nothing

                        Try
                            For Each item As String In colTables
                                tablename = item
                                SQLStr = ""
                                ' Gets the field names of this table's edittype-2 variables, which
                                ' become the SELECT column list.
                                flds = (From obj In colFields
                                    Where obj.Value.pcfile = tablename
                                    Select obj.value.fieldname).ToArray

                                If flds.length > 0 Then
                                    For Each obj As String In flds
                                        tablename = obj
                                        ' In MRX tables, a field name ending in a digit is reduced
                                        ' to its stem. For example, "MRX_X_1" and "MRX_X_2" both
                                        ' become "MRX_X", which is then selected once.
                                        If item.Contains("MRX") And IsNumeric(Mid(obj, obj.Length)) Then
                                            tablename = Mid(obj, 1, obj.Length - 1).TrimEnd("_"c, ChrW(0))
                                        End If
                                        ' The leading ", " makes the test match whole names only.
                                        ' "AB" is then not treated as already listed inside "XAB,
                                        ' ", and the first name in the list can still be matched.
                                        If (", " & SQLStr).Contains(", " & tablename & ", ") = False Then
                                            SQLStr &= tablename & ", "
                                        End If
                                    Next
                                    ' Removes the trailing ", " so "A, B, " becomes "A, B".
                                    SQLStr = SQLStr.Trim.TrimEnd(",")

                                    Dim cmdStr As String = "SELECT " & SQLStr & " FROM " & item & " WHERE QID = '" & Replace(locQid, "'", "''") & "'"
                                    ' Tables whose name contains VBID are read from and cleared on
                                    ' VBIDDataConn. All other tables use PBPDataConn.
                                    If item.Contains("VBID") Then
                                        rsLocal = Transaction.OpenRecordsetNew(cmdStr, VBIDDataConn)
                                    Else
                                        rsLocal = Transaction.OpenRecordsetNew(cmdStr, PBPDataConn)
                                    End If
                                    Try
                                        With rsLocal.Tables(0)

                                            If .Rows.Count > 0 Then
                                                For i As Integer = 0 To .Rows.Count - 1
                                                    For Each col As DataColumn In .Columns
                                                        If .Rows(i).Item(col) & Nothing <> Nothing Then
                                                            ' A stored value counts as malformed whenever its
                                                            ' length differs from the column's MaxLength
                                                            ' reported in the result schema.
                                                            If .Rows(i).Item(col).length <> col.MaxLength Then
                                                                Try
                                                                    ' The section is found from the screen that shows
                                                                    ' this column, excluding VBID and STEP screen sets.
                                                                    ' The field title is added to varErrs so the caller
                                                                    ' can list every cleared question.
                                                                    Dim tmpSec1 As String = basPBPValidate.GetSection(basCopyPriorYear.Get_Single_value("select screensetname from screenlevel_Xwalktest where screenname in (select screenname from views where fieldname = '" & col.ColumnName & "') and (screensetname not like '%VBID%' and screensetname not like '%STEP%')", PBPDictConn)).Replace("-", "")
                                                                    varErrs.Add("Section " & tmpSec1 & ": " & basCopyPriorYear.Get_Single_value("SELECT FIELDTITLE FROM MASTER WHERE FIELDNAME = '" & col.ColumnName & "'", PBPDictConn) & vbCr)
                                                                    ' Clears the column, logs history, then applies the
                                                                    ' same status changes as PlanCopy, using the section
                                                                    ' looked up for this column.
                                                                    Transaction.SaveSQLToDBRaw(If(item.Contains("VBID"), VBIDDataConn, PBPDataConn), item, "QID = '" & Replace(locQid, "'", "''") & "'", col.ColumnName, Nothing)
                                                                    Dim tmpMsg As String = "Data Format Error-Upload (" & col.ColumnName & ")"
                                                                    basPBPHistoryReport.AddHistory(locQid, tmpMsg, tmpSec1, CurrentUser, Now)
                                                                    Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "QID = '" & Replace(locQid, "'", "''") & "'", "STATUS_" & tmpSec1, "2")
                                                                    Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "QID = '" & Replace(locQid, "'", "''") & "' and STATUS_A = '4'", "STATUS_A", "3")
                                                                Catch ex As Exception
                                                                    ' A failure on one column shows an error ID and the
                                                                    ' loops continue with the next column. Failures for
                                                                    ' a whole table are caught at SLC226, and failures
                                                                    ' outside the table loop at SLC896.
                                                                    Share.MsgBox("Error ID: SLC035")
                                                                End Try
                                                            End If
                                                        End If
                                                    Next
                                                Next
                                            End If
                                        End With

                                    Catch ex As Exception
                                        Share.MsgBox("Error ID: SLC226")
                                    End Try
                                End If
                            Next
                        Catch ex As Exception
                            Share.MsgBox("Error ID: SLC896")
                        End Try
                    Catch ex As Exception
                        Share.MsgBox("Error ID: SLC648")
                    End Try
            End Select

        Catch ex As Exception
            Share.MsgBox("Error ID: SLC995")
        End Try

        Return isValid

    End Function

    ''' <summary>
    ''' Fills loccoll with codes under the keys SECTION_B19 and VBID_INDICATOR. When
    ''' suggestedPermission is "2", both get 2. Otherwise SECTION_B19 gets 1, and VBID_INDICATOR
    ''' gets 1 only when vbidIndicator is "1". Collection.Add throws if a key already exists, so
    ''' loccoll must not already hold these keys.
    ''' </summary>
    Private Sub SetB19Status(ByVal vbidIndicator As String, ByVal suggestedPermission As String, ByRef loccoll As Collection)
        If suggestedPermission = "2" Then
            'no change allowed when B16 or B17=2; therefore, no cleanup
            loccoll.Add(2, "SECTION_B19")
            loccoll.Add(2, "VBID_INDICATOR")
        Else
            loccoll.Add(1, "SECTION_B19")
            If vbidIndicator = "1" Then
                loccoll.Add(1, "VBID_INDICATOR")
            Else
                loccoll.Add(2, "VBID_INDICATOR")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the cleanups used after download in a fixed order. Each routine works on whatever the
    ''' previous ones left in the database.
    ''' </summary>
    Public Sub CleanupDownload()
        CleanupRxPartDModel()
        CleanupRxVBID()
        CleanupRxVBIDDS()
        CleanupVBID()
        CleanupB14e6fromDrop()
        CleanupCStandardBidOON()
        CleanupRXStdPreferNotCleared()
        CleanupB19MissingPackages()
        CleanupRxPDSSModel()
        CleanupHiddenDMaxBenePackage()
        CleanupVBID_D()
        CleanupD_CombinedBenefitsPeriodicity()
    End Sub

    ''' <summary>
    ''' Runs the cleanups used after a plan copy. The VBID Rx pair runs twice, before the Part D
    ''' model and B19 package cleanups.
    ''' </summary>
    Public Sub CleanupPlanCopy()
        'cleanup abcd
        CleanupRxVBID()
        CleanupRxVBIDDS()
        CleanupRxVBID()
        CleanupRxVBIDDS()
        CleanupRxPartDModel()
        CleanupB19abfromD()
        CleanupB19bfromD_RICSandCombined()
        CleanupD_RICS()
        Cleanup19bPPO()
        CleanupD_RICS_Combined()
        CleanupRxPDSSModel()

    End Sub

    ''' <summary>
    ''' Cleanup sequence for the prior-year copy of all plans, starting with the B19, B14c and B13i
    ''' routines.
    ''' </summary>
    Public Sub CleanupAllPlanPriroYearCopy()
        CleanupB19()
        CleanupB14c()
        CleanupB13i()
        CleanupB7jfromD()
        CleanupB7jAlwaysfromD()
        CleanupRxVBID()
        CleanupB14e6fromDrop()
        Cleanup19bPPO()
        CleanupRxPDSSModel()
        CleanupHiddenDMaxBenePackage()
        CleanupVBID_D()
        CleanupD_CombinedBenefitsPeriodicity()
    End Sub

    ''' <summary>
    ''' Cleanup sequence used after an upload.
    ''' </summary>
    Public Sub CleanupAllUpload()
        CleanupB19()
        CleanupB14c()
        CleanupB13i()
        CleanupRxVBID()
    End Sub

    ''' <summary>
    ''' Works on five Part D category columns in pbpd. For every plan with a null B19A reduction
    ''' package number, it removes each "19a;" token. A second pass does the same with "19b;" where
    ''' the B19B package number is null. Each changed plan also gets status_d set to "2".
    ''' </summary>
    Public Sub CleanupB19abfromD()
        'new 11/1/2012 due to new package#s
        Dim SqlStr As String = ""
        Dim loopStr As String = "PBP_D_INN_MAX_ENR_NM_CAT_EX;PBP_D_COMB_MAX_ENR_INN_NMCATEX;PBP_D_COMB_MAX_ENR_OON_NMCATEX;PBP_D_OON_MAX_ENR_NM_CAT_EX;PBP_D_MAXENR_OOPC_NM_CATS"
        Dim loopArr() As String = loopStr.Split(";")
        Dim ctr As Integer
        Dim colVar As String = ""
        Dim locqid As String = ""
        Dim fldval As String = ""
        Dim cnt As Integer
        For ctr = 0 To loopArr.Length - 1
            colVar = loopArr(ctr)
            ' The LIKE pattern matches the token anywhere in the semicolon-separated list, so
            ' every pbpd row holding it is returned.
            SqlStr = "select pbpd.qid, " & colVar & " from pbpb19, pbpd
              where pbpd.qid = pbpb19.qid and  pbpb19.PBP_B19A_REDUCT_PACKAGE_NUM is null and pbpd." & colVar & " like '%19a;%'"
            Using rs As DataSet = Transaction.OpenRecordset(SqlStr, PBPDataConn, Nothing)
                If rs.Tables("BASE").Rows.Count > 0 Then
                    For cnt = 0 To rs.Tables("BASE").Rows.Count - 1
                        ' Appending Nothing turns a null qid or column value into an empty string
                        ' before Replace runs.
                        locqid = rs.Tables("BASE").Rows(cnt).Item("qid") & Nothing
                        fldval = rs.Tables("BASE").Rows(cnt).Item(colVar) & Nothing
                        ' The status update and the column rewrite are separate statements run one
                        ' after the other for each matching row.
                        SqlStr = "update pbp set status_d='2' where qid ='" & Replace(locqid, "'", "''") & "'"
                        Transaction.TransactionExecute(PBPDataConn, SqlStr)
                        ' String.Replace removes every occurrence. For example, "7b;19a;19b;"
                        ' becomes "7b;19b;".
                        fldval = fldval.Replace("19a;", "")
                        SqlStr = "update pbpd set " & colVar & "='" & Replace(fldval, "'", "''") & "' where qid ='" & Replace(locqid, "'", "''") & "'"
                        Transaction.TransactionExecute(PBPDataConn, SqlStr)
                    Next
                End If
            End Using
        Next

        ' This pass runs after the 19a pass, so a value holding both tokens loses both when both
        ' package numbers are null. "7b;19a;19b;" then ends as "7b;".
        For ctr = 0 To loopArr.Length - 1
            colVar = loopArr(ctr)
            SqlStr = "select pbpd.qid, " & colVar & " from pbpb19, pbpd
              where pbpd.qid = pbpb19.qid and  pbpb19.PBP_B19B_ADD_PACKAGE_NUM is null and pbpd." & colVar & " like '%19b;%'"
            Using rs As DataSet = Transaction.OpenRecordset(SqlStr, PBPDataConn, Nothing)
                If rs.Tables("BASE").Rows.Count > 0 Then
                    For cnt = 0 To rs.Tables("BASE").Rows.Count - 1
                        locqid = rs.Tables("BASE").Rows(cnt).Item("qid") & Nothing
                        fldval = rs.Tables("BASE").Rows(cnt).Item(colVar) & Nothing
                        SqlStr = "update pbp set status_d='2' where qid ='" & Replace(locqid, "'", "''") & "'"
                        Transaction.TransactionExecute(PBPDataConn, SqlStr)
                        fldval = fldval.Replace("19b;", "")
                        SqlStr = "update pbpd set " & colVar & "='" & Replace(fldval, "'", "''") & "' where qid ='" & Replace(locqid, "'", "''") & "'"
                        Transaction.TransactionExecute(PBPDataConn, SqlStr)
                    Next
                End If
            End Using
        Next

    End Sub

    ''' <summary>
    ''' Same as the 19b pass in CleanupB19abfromD, but against the RICS and combined category
    ''' columns in PBPD_1. The 19a token is not checked here.
    ''' </summary>
    Public Sub CleanupB19bfromD_RICSandCombined()
        'new 11/1/2012 due to new package#s
        Dim SqlStr As String = ""
        Dim loopStr As String = "PBP_D_RICS_NMC_CATS_1;PBP_D_RICS_NMC_CATS_2;PBP_D_RICS_NMC_CATS_3;PBP_D_COMBO_NMC_CATS_1;PBP_D_COMBO_NMC_CATS_2;PBP_D_COMBO_NMC_CATS_3"
        Dim loopArr() As String = loopStr.Split(";")
        Dim ctr As Integer
        Dim colVar As String = ""
        Dim locqid As String = ""
        Dim fldval As String = ""
        Dim cnt As Integer
        For ctr = 0 To loopArr.Length - 1
            colVar = loopArr(ctr)

            SqlStr = "select PBPD_1.qid, " & colVar & " from pbpb19, PBPD_1
              where PBPD_1.qid = pbpb19.qid and  pbpb19.PBP_B19B_ADD_PACKAGE_NUM is null and PBPD_1." & colVar & " like '%19b;%'"
            Using rs As DataSet = Transaction.OpenRecordset(SqlStr, PBPDataConn, Nothing)
                If rs.Tables("BASE").Rows.Count > 0 Then
                    For cnt = 0 To rs.Tables("BASE").Rows.Count - 1
                        locqid = rs.Tables("BASE").Rows(cnt).Item("qid") & Nothing
                        fldval = rs.Tables("BASE").Rows(cnt).Item(colVar) & Nothing
                        SqlStr = "update pbp set status_d='2' where qid ='" & Replace(locqid, "'", "''") & "'"
                        Transaction.TransactionExecute(PBPDataConn, SqlStr)
                        fldval = fldval.Replace("19b;", "")
                        ' The rewritten list goes back to PBPD_1, the same table it was read from,
                        ' not to pbpd.
                        SqlStr = "update PBPD_1 set " & colVar & "='" & Replace(fldval, "'", "''") & "' where qid ='" & Replace(locqid, "'", "''") & "'"
                        Transaction.TransactionExecute(PBPDataConn, SqlStr)
                    Next
                End If
            End Using
        Next

    End Sub

End Module
