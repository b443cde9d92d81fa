' Copies standard bid values and clears worksheet fields in a location's plan data, driven by
' field metadata in a data dictionary. Each method reads metadata from PBPDictConn and writes to
' PBPDataConn by building SQL strings and passing them to TransactionExecute or SaveSQLToDBRaw.
' Query results are always read from the "BASE" table of the DataSet that OpenRecordset returns.
' QIDs are passed in raw and single quotes are doubled inside each method before use in SQL
' literals. HasRecord and GetValuefromDB are small lookup helpers that return a default value
' instead of raising errors.
Imports PBP2022.Share
Imports PBP2022.Transaction
Partial Module basPBPDataIntegrity
    ''' <summary>
    ''' When a location moves to plan type 41, nulls every field flagged isamovar = -1 on the
    ''' section's worksheet screens in the target location where the field holds '2', but only if
    ''' the source location has '2' in at least one of those fields. After nulling, the section
    ''' status on the target location's pbp row is set to '2' unless it is null or '1'. Nothing
    ''' happens if the new plan type is not 41 or the old plan type was already 41.
    ''' </summary>
    Sub Clear_WKB_MSADemo_AMO_Mandatory_Fields(ByVal fromlocQID As String, ByVal tolocQID As String, ByVal oldPlanType As String, ByVal newPlanType As String, ByVal b_section As String)
        'NOTE: THE PRESET ISN'T RUN YET SO WE CANNOT CONFIRM AND OVERWRITE WITH 576 AND 577 YET IF NEEDED.
        Dim MSQL As String = ""
        Dim mds, mds2 As DataSet
        Dim m As Integer
        Dim conditions As String = ""
        Dim fromfields As String = ""
        Dim fromfilenames As String = ""
        Dim oldtablename As String = ""
        Dim cnt As Integer
        Dim UpdateQIDSQL_Array() As String
        ' Doubling single quotes lets the QIDs sit inside the quoted SQL literals built below.
        fromlocQID = Replace(fromlocQID, "'", "''")
        tolocQID = Replace(tolocQID, "'", "''")
        If newPlanType = "41" And oldPlanType <> "41" Then
            MSQL = "select m.pcfile,m.fieldname  from  master m, views v, screenlevel_xwalktest s  where(isamovar = -1)  and m.fieldname=v.fieldname  and v.screenname=s.screenname "
            If b_section = "C" Then
                MSQL = MSQL & " and s.screensetname='WKSHTC' order by pcfile "
            Else
                ' Sections other than C use screen sets named WKSHTB plus the section, for example
                ' WKSHTB7 for b_section "7".
                MSQL = MSQL & " and s.screensetname='WKSHTB" & b_section & "' order by pcfile "
            End If
            mds = OpenRecordset(MSQL, PBPDictConn, Nothing)
            If mds.Tables("BASE").Rows.Count > 0 Then
                For m = 0 To mds.Tables("BASE").Rows.Count - 1
                    With mds.Tables("BASE").Rows(m)
                        ReDim Preserve UpdateQIDSQL_Array(m)
                        ' One UPDATE per dictionary row is queued here and run only if the count
                        ' query below finds a '2' in the source location.
                        UpdateQIDSQL_Array(m) = "UPDATE " & .Item("pcfile") & " SET " & .Item("fieldname") & "=null where qid='" & tolocQID & "' and " & .Item("fieldname") & "='2'"
                        ' A new alias is added each time pcfile changes. The query orders by
                        ' pcfile, so each table gets one alias and each alias after the first is
                        ' joined to the one before on qid.
                        If oldtablename <> .Item("pcfile") & Nothing Then
                            cnt = cnt + 1
                            fromfilenames = fromfilenames & .Item("pcfile") & " a" & cnt & ","
                            If cnt > 1 Then conditions = conditions & " and a" & cnt & ".qid=a" & cnt - 1 & ".qid "
                        End If
                        fromfields = fromfields & .Item("fieldname") & " ='2' or "
                        oldtablename = .Item("pcfile")
                    End With
                Next

                ' Drops the trailing comma. Example: rows (PBPB1,F1), (PBPB1,F2), (PBPB1_2,F3)
                ' give "PBPB1 a1,PBPB1_2 a2 ", the condition " and a2.qid=a1.qid " and " (F1 ='2'
                ' or F2 ='2' or F3 ='2' ) ".
                fromfilenames = Mid(fromfilenames, 1, Len(fromfilenames) - 1) & " "
                fromfields = " (" & Mid(fromfields, 1, Len(fromfields) - 3) & ") "
                ' Counts joined source rows for fromlocQID where any listed field is '2'; a1 is
                ' always the first table, so the qid filter on a1 reaches the rest through the
                ' alias chain.
                MSQL = "select count(*) as thecnt from " & fromfilenames & " WHERE a1.qid='" & fromlocQID & "' " & conditions & " AND " & fromfields
                mds2 = OpenRecordset(MSQL, PBPDataConn, Nothing)
                If mds2.Tables("BASE").Rows.Count > 0 Then
                    With mds2.Tables("BASE").Rows(0)
                        If .Item("thecnt") > 0 Then
                            ' cnt is reused as a loop index here; its alias count is no longer
                            ' needed once the count query is built.
                            For cnt = 0 To UBound(UpdateQIDSQL_Array)
                                TransactionExecute(PBPDataConn, UpdateQIDSQL_Array(cnt))
                            Next
                            If b_section = "C" Then
                                ' For section C the status is also left alone when
                                ' PBP_A_FFS_BID_C_YN is '1'; the & '' turns a null flag into an
                                ' empty string so the comparison still holds.
                                SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & tolocQID & "' and status_c is not null and status_c <> '1' and PBP_A_FFS_BID_C_YN & '' <> '1' ", "status_c", "2")
                            Else
                                SaveSQLToDBRaw(PBPDataConn, "pbp", " qid = '" & tolocQID & "' and status_b" & b_section & " is not null and status_b" & b_section & " <> '1' ", "status_b" & b_section, "2")
                            End If

                        End If
                    End With
                End If
            End If

            mds.Dispose()
        End If

    End Sub
    ''' <summary>
    ''' Returns True when locsql returns at least one row. Any error, such as bad SQL or a missing
    ''' table, jumps to the empty handler and leaves the False set below.
    ''' </summary>
    Function HasRecord(ByVal locsql As String, ByVal dataconn As String) As Boolean
        Dim tds As DataSet = Nothing
        On Error GoTo err_Renamed
        HasRecord = False
        tds = OpenRecordset(locsql, dataconn)
        If tds.Tables("BASE").Rows.Count > 0 Then HasRecord = True
        tds.Dispose()
        Exit Function
err_Renamed:
    End Function
    ''' <summary>
    ''' Returns column thename from the first row of locsql as a string, or an empty string when
    ''' there are no rows or any error occurs. A DBNull column value fails the implicit conversion
    ''' to String, so it also yields an empty string.
    ''' </summary>
    Function GetValuefromDB(ByVal locsql As String, ByVal dataconn As String, ByVal thename As String) As String
        Dim tds As DataSet = Nothing
        On Error GoTo err_Renamed
        GetValuefromDB = ""
        tds = OpenRecordset(locsql, dataconn)
        If tds.Tables("BASE").Rows.Count > 0 Then
            GetValuefromDB = tds.Tables("BASE").Rows(0).Item(thename)

        End If
        tds.Dispose()
        Exit Function
err_Renamed:
    End Function
    ''' <summary>
    ''' For one location and section, writes each dictionary field marked standard_bid_flag = Yes
    ''' into the section's data table using views.standard_bid_value. Plan type, network flags and
    ''' field-specific rules can replace or suppress that value. The Boolean result is not assigned
    ''' anywhere, so it is False on every return.
    ''' </summary>
    Public Function StandaardBid_Populate(ByVal inQID As String, ByVal inPlanType As String, ByVal inSection As String, ByVal inNetworkFlag As String) As Boolean
        ' ----- This procedure automatically populates fields for standard bid values for locale in a location
        Dim mSQL As String
        Dim mds As DataSet = Nothing
        Dim mpcfile As String = Nothing
        Dim mcpcfile As String = Nothing
        Dim mFieldName As String = Nothing
        Dim mBidValue As String = Nothing
        Dim mUpd As String = Nothing
        Dim mAuth As String = Nothing
        Dim mLBPPARC As String = Nothing
        Dim mRefer As String = Nothing
        Dim mRefer_R As String = Nothing
        Dim MExtrawhereclause As String = Nothing
        Dim cnt As Integer
        Dim MAddExtraCond As String
        Dim NetworkFlag As String
        Dim auth_cd As String
        Dim ref_cd As String

        On Error GoTo err_Renamed
        MAddExtraCond = ""
        ' NetworkFlag is only looked up for B1, B2 and D sections and stays unassigned for the
        ' rest. When it is "2", a B section gets "_B" appended, so B1 reads table PBPB1_B.
        ' "D-PREM" becomes "D", limited to the two premium fields.
        If inSection = "B1" Or inSection = "B2" Or Mid(inSection, 1, 1) = "D" Then
            NetworkFlag = GetBenCov(inQID)
            If NetworkFlag = "2" And Mid(inSection, 1, 1) = "B" Then
                inSection = inSection & "_B"
            Else
                If inSection = "D-PREM" Then
                    inSection = "D"
                    MAddExtraCond = " and a.fieldname IN ('PBP_D_MPLUSC_BONLY_PREMIUM','PBP_D_MPLUSC_PREMIUM') "
                End If
            End If
        End If


        If Mid(inSection, 1, 1) = "B" Or Mid(inSection, 1, 1) = "C" Then
            ' The four variables passed here are then read as the authorization and referral
            ' codes. Section C uses the second and fourth, and B sections use the first and third.
            Call basPBPShare.GetStandardBidAuthandReferral(inQID, mAuth, mLBPPARC, mRefer, mRefer_R)
            auth_cd = If(Mid(inSection, 1, 1) = "C", mLBPPARC, mAuth)
            ref_cd = If(Mid(inSection, 1, 1) = "C", mRefer_R, mRefer)
        End If
        inQID = Replace(inQID, "'", "''")

        mSQL = " select a.fieldname,a.pcfile,b.standard_bid_value from master a, views b "
        ' B1, B14 and B7 also read their "_2" companion tables; every other section maps to a
        ' single table named PBP plus the section.
        If inSection = "B1" And NetworkFlag <> "2" Then
            mSQL = mSQL & " where a.fieldname = b.fieldname and standard_bid_flag = Yes and pcfile IN ('PBP" & inSection & "','PBPB1_2') "
        ElseIf inSection = "B14" Then
            mSQL = mSQL & " where a.fieldname = b.fieldname and standard_bid_flag = Yes and pcfile IN ('PBPB14','PBPB14_2') "
        ElseIf inSection = "B7" Then
            mSQL = mSQL & " where a.fieldname = b.fieldname and standard_bid_flag = Yes and pcfile IN ('PBPB7','PBPB7_2') "
        Else
            mSQL = mSQL & " where a.fieldname = b.fieldname and standard_bid_flag = Yes and pcfile = 'PBP" & inSection & "'"
        End If

        MExtraWhereClause = Nothing

        If inSection = "D" Then
            ' Plan types are wrapped in semicolons so only an exact code such as "04" matches;
            ' these types skip screens starting with sectd or setd.
            If InStr(";04;31;44;47;", ";" & inPlanType & ";") > 0 Then
                MExtraWhereClause = MExtraWhereClause & " (screenname not like 'sectd%' and screenname not like 'setd%') "
            End If
        End If
        If inSection = "C" Then
            ' These plan-type tests look for the code anywhere in an undelimited list string. The
            ' clauses built here are joined with " or " and later wrapped in one pair of
            ' parentheses.
            If InStr("02;05;43;45;", inPlanType) > 0 Then
                MExtraWhereClause = MExtraWhereClause & " screenname like 'pos%'"
            End If
            If InStr("01;02;04;05;18;19;31;42;43;44;45;47", inPlanType) > 0 And inNetworkFlag <> "1" Then
                If MExtraWhereClause <> Nothing Then MExtraWhereClause = MExtraWhereClause & " or "
                MExtraWhereClause = MExtraWhereClause & " screenname like 'vt%'"
            End If
            ' And binds tighter than Or, so the inNetworkFlag test applies only to the 09, 40 and
            ' 08 check, not to 04, 31, 44 or 47.
            If InStr("04;31;44;47", inPlanType) > 0 Or InStr("09,40,08", inPlanType) > 0 And inNetworkFlag <> "2" Then
                If MExtraWhereClause <> Nothing Then MExtraWhereClause = MExtraWhereClause & " or "
                MExtraWhereClause = MExtraWhereClause & " screenname like 'oon%'"
            End If
        End If

        If MExtraWhereClause <> Nothing Then
            mSQL = mSQL & " and (" & MExtraWhereClause & ") "
        End If
        If MAddExtraCond <> Nothing Then
            mSQL = mSQL & MAddExtraCond
        End If

        ' Ordering by pcfile groups each table's fields together, and within a table by screen and
        ' the dictionary's display order.
        mSQL = mSQL & " order by pcfile, SCREENNAME,[order] "
        mds = OpenRecordset(mSQL, PBPDictConn)
        If mds.Tables("BASE").Rows.Count > 0 Then
            For cnt = 0 To mds.Tables("BASE").Rows.Count - 1
                With mds.Tables("BASE").Rows(cnt)
                    mcpcfile = .Item("pcfile").ToString
                    ' mpcfile ends up equal to the row's pcfile on every row and is the table the
                    ' UPDATE below targets.
                    If mpcfile <> mcpcfile Then
                        mpcfile = .Item("pcfile").ToString
                        mcpcfile = mpcfile
                    End If
                    mFieldName = .Item("fieldname").ToString & ""
                    ' Out-of-pocket amounts use the inNetworkFlag parameter, not the looked-up
                    ' NetworkFlag. Plan types 09/40/08 outside network "2" get 7550. For
                    ' 02/43/05/45 the two maximum amounts are left unwritten and the out-of-pocket
                    ' amount gets 7550.
                    If mFieldName = "PBP_D_COMB_MAX_ENR_AMT" Or mFieldName = "PBP_D_OON_MAX_ENR_OOPC_AMT" Or mFieldName = "PBP_D_OUT_POCKET_AMT" Then
                        If InStr("09,40,08", inPlanType) > 0 And inNetworkFlag <> "2" Then
                            mBidValue = "7550"
                        ElseIf InStr("02,43,05,45", inPlanType) > 0 And (mFieldName = "PBP_D_COMB_MAX_ENR_AMT" Or mFieldName = "PBP_D_OON_MAX_ENR_OOPC_AMT") Then
                            mBidValue = Nothing
                        ElseIf InStr("02,43,05,45", inPlanType) > 0 And mFieldName = "PBP_D_OUT_POCKET_AMT" Then
                            mBidValue = "7550"
                        Else
                            mBidValue = .Item("standard_bid_value").ToString & ""
                        End If
                    ElseIf (mFieldName = "PBP_D_COMB_MAX_ENR_AMT_YN" Or mFieldName = "PBP_D_OON_MAX_ENR_OOPC_YN") And InStr("02,43,05,45", inPlanType) > 0 Then
                        mBidValue = "2"
                    ElseIf (mFieldName = "PBP_D_COMB_MAX_ENR_AMT_TYPE" Or mFieldName = "PBP_D_COMB_MAX_ENR_OOPC_BENS" Or mFieldName = "PBP_D_COMB_MAX_ENR_INN_M_YN" Or mFieldName = "PBP_D_COMB_MAX_ENR_OON_M_YN" Or mFieldName = "PBP_D_OON_MAX_ENR_M_YN" Or mFieldName = "PBP_D_OON_MAX_ENR_OOPC_AMT" Or mFieldName = "PBP_D_OON_MAX_ENR_OOPC_BENS" Or mFieldName = "PBP_D_OON_MAX_ENR_OOPC_TYPE") And InStr("02,43,05,45", inPlanType) > 0 Then
                        mBidValue = Nothing
                    Else
                        If mFieldName = "PBP_D_MPLUSC_BONLY_PREMIUM" Then
                            ' The B-only premium is filled only when the benefit coverage is "2"
                            ' and the plan type is 18 or 19, and the other premium only when the
                            ' coverage is "1". Otherwise the field is not written.
                            If NetworkFlag = "2" And InStr("18,19", inPlanType) > 0 Then
                                mBidValue = .Item("standard_bid_value").ToString & ""
                            Else
                                mBidValue = Nothing
                            End If
                        ElseIf mFieldName = "PBP_D_MPLUSC_PREMIUM" Then
                            If NetworkFlag = "1" And InStr("18,19", inPlanType) > 0 Then
                                mBidValue = .Item("standard_bid_value").ToString & ""
                            Else
                                mBidValue = Nothing
                            End If
                        Else
                            ' B sections compute AUTH and REF fields through
                            ' StandardBidPopulate_AuthRef. A blank code is passed as Nothing, and
                            ' a name containing both AUTH and REF takes this AUTH branch.
                            If InStr(mFieldName, "AUTH") > 0 And Mid(inSection, 1, 1) = "B" Then
                                If Trim(mAuth & "") = Nothing Then mAuth = Nothing
                                mBidValue = basPBPShare.StandardBidPopulate_AuthRef("AUTH", mAuth, mFieldName, NetworkFlag)

                            ElseIf InStr(";" & mFieldName, ";PBP_C_POS_AUTH") > 0 And Mid(inSection, 1, 1) = "C" Then
                                mBidValue = basPBPShare.StandardBidPopulate_AuthRef("AUTH", auth_cd, mFieldName, NetworkFlag)
                            ElseIf InStr(mFieldName, "REF") > 0 And Mid(inSection, 1, 1) = "B" Then
                                If Trim(mRefer & "") = Nothing Then mRefer = Nothing
                                mBidValue = basPBPShare.StandardBidPopulate_AuthRef("REF", mRefer, mFieldName, NetworkFlag)
                            ElseIf InStr(mFieldName, "REF") > 0 And Mid(inSection, 1, 1) = "C" Then
                                mBidValue = basPBPShare.StandardBidPopulate_AuthRef("REF", ref_cd, mFieldName, NetworkFlag)
                            Else
                                mBidValue = .Item("standard_bid_value").ToString & ""
                            End If

                        End If
                    End If
                    ' For plan types 18 and 19 these category lists get code 20 appended. For
                    ' example, "01;02;" becomes "01;02;20;". An empty value gets nothing appended.
                    If InStr("|PBP_C_POS_REFER_MC_SUBCATS|PBP_C_OON_MC_BENDESC_CATS|PBP_C_POS_AUTH_MC_SUBCATS|PBP_C_POS_MC_BENDESC_SUBCATS|PBP_D_OON_DEDUCT_M_CATS|PBP_D_NON_DEDUCT_M_CATS|PBP_D_INN_DEDUCT_M_CATS|PBP_D_COMB_DEDUCT_INN_M_CATS|PBP_D_COMB_DEDUCT_OON_M_CATS|", mFieldName) > 0 And (inPlanType = "18" Or inPlanType = "19") Then
                        If mBidValue <> Nothing Then mBidValue = mBidValue & "20;"
                    End If

                    ' An empty string compares equal to Nothing in VB, so fields whose chosen
                    ' value is Nothing or empty are left untouched rather than overwritten.
                    If mBidValue <> Nothing Then
                        mUpd = "UPDATE " & mpcfile & " set " & mFieldName & "='" & mBidValue & "' where qid='" & inQID & "'"
                        TransactionExecute(PBPDataConn, mUpd)
                        ' Writing the POS outpatient group count also inserts two PBPC_POS group
                        ' rows. They take their medicare categories from the standard value of
                        ' PBP_C_POS_OUTPT_MC_BENCATS, split on "|" with empty pieces dropped. If
                        ' that split gives fewer than two entries, reading arrBC(1) raises an
                        ' error and goes to the handler.
                        If mFieldName = "PBP_C_POS_OUTPT_GROUP_NUM" Then
                            Dim arrBC As String() = GetScalar("select standard_bid_value from views where fieldname = 'PBP_C_POS_OUTPT_MC_BENCATS'", PBPDictConn).ToString.Split("|".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            mSQL = Nothing
                            mSQL = mSQL & " INSERT INTO PBPC_POS (qid, PBP_C_POS_OUTPT_GROUP_NUM_ID, "
                            mSQL = mSQL & " PBP_C_POS_OUTPT_MC_BENCATS,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_NMC_BENCATS,"
                            mSQL = mSQL & " PBP_C_POS_OUPT_BENCAT_BENS,"
                            mSQL = mSQL & " PBP_C_POS_GROUP_LBL,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_COINS_YN,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_COINS_MIN_PCT,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_COINS_MAX_PCT,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_COPAY_YN,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_COPAY_MIN_AMT,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_COPAY_MAX_AMT,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_MAXPLAN_YN,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_MAXPLAN_AMT,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_MAXPLAN_PER,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_DEDUCT_YN,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_DEDUCT_AMT) VALUES"
                            ' Group 1 uses the first category set with coinsurance '1' at 0 to 0
                            ' percent, and copay, maximum plan and deductible set to '2'. The 17
                            ' values match the 17 listed columns in order.
                            mSQL = mSQL & String.Format(" ('{0}','1','{1}',Null,'01',Null,'1','0','0','2',Null,Null,'2',Null,Null,'2',Null)", inQID, arrBC(0))
                            TransactionExecute(PBPDataConn, mSQL)

                            mSQL = Nothing
                            mSQL = mSQL & " INSERT INTO PBPC_POS (qid, PBP_C_POS_OUTPT_GROUP_NUM_ID, "
                            mSQL = mSQL & " PBP_C_POS_OUTPT_MC_BENCATS,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_NMC_BENCATS,"
                            mSQL = mSQL & " PBP_C_POS_OUPT_BENCAT_BENS,"
                            mSQL = mSQL & " PBP_C_POS_GROUP_LBL,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_COINS_YN,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_COINS_MIN_PCT,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_COINS_MAX_PCT,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_COPAY_YN,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_COPAY_MIN_AMT,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_COPAY_MAX_AMT,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_MAXPLAN_YN,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_MAXPLAN_AMT,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_MAXPLAN_PER,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_DEDUCT_YN,"
                            mSQL = mSQL & " PBP_C_POS_OUTPT_DEDUCT_AMT) VALUES"
                            ' Group 2 uses the second category set with coinsurance fixed at 20
                            ' percent. For plan types 18 and 19 its category list also gets code
                            ' 20 appended.
                            If inPlanType = "18" Or inPlanType = "19" Then
                                mSQL = mSQL & String.Format(" ('{0}','2','{1}20;',Null,'01',Null,'1','20','20','2',Null,Null,'2',Null,Null,'2',Null)", inQID, arrBC(1))
                            Else
                                mSQL = mSQL & String.Format(" ('{0}','2','{1}',Null,'01',Null,'1','20','20','2',Null,Null,'2',Null,Null,'2',Null)", inQID, arrBC(1))
                            End If
                            TransactionExecute(PBPDataConn, mSQL)
                        ElseIf mFieldName = "PBP_C_OON_OUTPT_GROUP_NUM" Then
                            ' Same two-group insert as the POS branch, for PBPC_OON. It has 16
                            ' columns, ends with deductible then maximum plan, and takes
                            ' categories from PBP_C_OON_OUT_MC_BENDESC_CATS.
                            Dim arrBC As String() = GetScalar("select standard_bid_value from views where fieldname = 'PBP_C_OON_OUT_MC_BENDESC_CATS'", PBPDictConn).ToString.Split("|".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            mSQL = Nothing
                            mSQL = mSQL & " INSERT INTO PBPC_OON (QID, PBP_C_OON_OUTPT_GROUP_NUM_ID, "
                            mSQL = mSQL & " PBP_C_OON_OUT_MC_BENDESC_CATS, PBP_C_OON_OUT_NMC_BENDESC_CATS,PBP_C_OON_OUTPT_BENDESC_BEN, PBP_C_OON_OUTPT_GRP_LBL, "
                            mSQL = mSQL & " PBP_C_OON_OUTPT_COINS_YN,		"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_COINS_MIN_PCT,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_COINS_MAX_PCT,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_COPAY_YN,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_COPAY_MIN_AMT,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_COPAY_MAX_AMT,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_DED_YN,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_DED_AMT,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_MAXPLAN_YN,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_MAXPLAN_AMT) "
                            mSQL = mSQL & String.Format(" VALUES ('{0}','1','{1}',Null,'01',Null,'1','0','0','2',Null,Null,'2',Null,'2',Null)", inQID, arrBC(0))
                            TransactionExecute(PBPDataConn, mSQL)

                            mSQL = Nothing
                            mSQL = mSQL & " INSERT INTO PBPC_OON (QID, PBP_C_OON_OUTPT_GROUP_NUM_ID, "
                            mSQL = mSQL & " PBP_C_OON_OUT_MC_BENDESC_CATS, PBP_C_OON_OUT_NMC_BENDESC_CATS,PBP_C_OON_OUTPT_BENDESC_BEN, PBP_C_OON_OUTPT_GRP_LBL, "
                            mSQL = mSQL & " PBP_C_OON_OUTPT_COINS_YN,		"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_COINS_MIN_PCT,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_COINS_MAX_PCT,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_COPAY_YN,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_COPAY_MIN_AMT,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_COPAY_MAX_AMT,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_DED_YN,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_DED_AMT,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_MAXPLAN_YN,"
                            mSQL = mSQL & " PBP_C_OON_OUTPT_MAXPLAN_AMT)"
                            If inPlanType = "18" Or inPlanType = "19" Then
                                mSQL = mSQL & String.Format(" VALUES ('{0}','2','{1}20;',Null,'01',Null,'1','20','20','2',Null,Null,'2',Null,'2',Null)", inQID, arrBC(1))
                            Else
                                mSQL = mSQL & String.Format(" VALUES ('{0}','2','{1}',Null,'01',Null,'1','20','20','2',Null,Null,'2',Null,'2',Null)", inQID, arrBC(1))
                            End If
                            TransactionExecute(PBPDataConn, mSQL)
                        End If
                    End If
                End With
            Next
        End If


        mds.Dispose()


        Exit Function
err_Renamed:
        ' With ShowErrors set, a message box is shown and the function returns at the first error.
        ' Otherwise Resume Next continues after the failing statement, so a failed UPDATE or
        ' insert is skipped and the loop goes on.
        If ShowErrors Then MsgBox("An error has occurred in StandaardBid_Populate.  Please see your System Administrator for assistance." & vbNewLine & vbNewLine & "Error: " & Err.Description & " (" & Err.Number & ")") Else Resume Next
    End Function
End Module
