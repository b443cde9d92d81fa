' Builds the ordered list of data-entry screens for a screenset, fills the navigation combo from
' it, keeps cached per-table recordsets for the current record key, and writes single field edits
' back with UPDATE statements. Load_One_To_One_PublicRecordsets rebuilds ScreensetRecordSets
' first, because SilverLoadAllScreens reads the cached PBP row (and the PBPMRX row for MRXSS000)
' to evaluate each screen's CONDSCREEN tag. SilverLoadAllScreens adds plain screens itself and
' hands rows flagged multiple to the Silver_Display_* helpers, which add one copy per group, tier
' or category record. Those helpers report through the ByRef loadPublicTableName and loadPublicSQL
' which table and query belong to the screen whose id equals last_selected_screen_id, and
' Load_One_To_Many_PublicRecordsets caches exactly that pair. LoadScreenCombo then turns the
' Screens collection into indented combo entries and picks the starting screen.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

Module basSilverPlatter

    ''' <summary>
    ''' Screen name compared in Silver_Display_MultipleScreens: when a WKSHTB19 multiple row with
    ''' this name and skipme False has been added for a group, the Part C screens for category "1"
    ''' (the 19A lists) are inserted straight after it. This is a public mutable field, so changing
    ''' it changes which screen triggers that expansion.
    ''' </summary>
    Public b19ANotesScreen As String = "b19_a_b21"
    ''' <summary>
    ''' Counterpart of b19ANotesScreen for category "2": the row with this name triggers the Part C
    ''' screens built from the group's PBP_B19B_ADD_NMC_BENDESC_CATS list.
    ''' </summary>
    Public b19BNotesScreen As String = "b19_b_b6"

    ''' <summary>
    ''' Writes one field of one table and mirrors the value into the cached recordset. The where
    ''' argument is appended verbatim after the SET clause, so it must carry its own WHERE keyword,
    ''' as the " where ..." strings stored in rstype.where do. Example: pcfile "PBP", where " where
    ''' qid='Q1'", fieldname "F", value " O'Neil " gives UPDATE PBP SET F='O''Neil'  where qid='Q1'.
    ''' </summary>
    Public Sub SaveSQLToDatabase(pcfile As String, where As String, fieldname As String, item_value As String)

        Dim sqlstmt As String

        ' In VB an empty string and Nothing compare equal here, so both a blank and a missing
        ' value write SQL Null instead of an empty string.
        If item_value = "" Then
            sqlstmt = "UPDATE " & pcfile & " SET " & fieldname & "=Null " & where
        Else
            ' The value is trimmed and each single quote doubled so it stays inside the quoted SQL
            ' literal; table, field and where text are inserted unchanged.
            sqlstmt = "UPDATE " & pcfile & " SET " & fieldname & "='" & Replace(Trim(item_value), "'", "''") & "' " & where
        End If

        ' Routing is a case-sensitive substring test on the whole statement, so "VBID" in the
        ' table name, the field name, the value or the where text all send the UPDATE through the
        ' VBID connection; everything else uses the main data connection.
        If sqlstmt.Contains("VBID") Then
            Transaction.TransactionExecute(de_public.public_de_vbidconn, sqlstmt)
        Else
            Transaction.TransactionExecute(de_public.public_de_dataconn, sqlstmt)
        End If

        ' This handler is only switched on after the database call, so a failure in
        ' TransactionExecute still propagates to the caller, while any failure in the cache update
        ' below (table not cached, no rows, unknown column) is silently ignored.
        On Error Resume Next

        'Update the public record sets....The purpose is to minimize disconnects/connects to the database, for the PatientPlatter screens
        'Now also update the public recordsets that are @ the @PLATTER level...This is really only needed if there is Data Copy logic
        If ScreensetRecordSets.Contains(pcfile) Then
            Dim drow As DataRow
            ' Only row 0 is touched: the one-to-one recordsets loaded by
            ' Load_One_To_One_PublicRecordsets hold the single record for the current key. The
            ' cache receives the raw item_value, untrimmed and as an empty string rather than
            ' DBNull, so it need not match exactly what the UPDATE stored.
            drow = ScreensetRecordSets.Item(pcfile).zDataTable.rows(0)
            drow.Item(fieldname) = CObj(item_value)
        End If
    End Sub
    ''' <summary>
    ''' Same statement building and VBID routing as SaveSQLToDatabase, but the cached
    ''' ScreensetRecordSets rows are left as they are; with no error handler, any failure of the
    ''' UPDATE reaches the caller.
    ''' </summary>
    Public Sub SaveSQLToDatabaseRaw(pcfile As String, where As String, fieldname As String, item_value As String)

        Dim sqlstmt As String
        If item_value = "" Then
            sqlstmt = "UPDATE " & pcfile & " SET " & fieldname & "=Null " & where
        Else
            sqlstmt = "UPDATE " & pcfile & " SET " & fieldname & "='" & Replace(Trim(item_value), "'", "''") & "' " & where
        End If
        If sqlstmt.Contains("VBID") Then
            Transaction.TransactionExecute(de_public.public_de_vbidconn, sqlstmt)
        Else
            Transaction.TransactionExecute(de_public.public_de_dataconn, sqlstmt)
        End If
    End Sub
    ''' <summary>
    ''' Variant for prefilled Rx rows: the UPDATE always runs on the main data connection whatever
    ''' the table name, and the cached copy is updated at row GroupID instead of row 0.
    ''' </summary>
    Public Sub SaveSQLToDatabase_RxPrePop(pcfile As String, where As String, fieldname As String, item_value As String, GroupID As Integer)

        Dim sqlstmt As String
        If item_value = "" Then
            sqlstmt = "UPDATE " & pcfile & " SET " & fieldname & "=Null " & where
        Else
            sqlstmt = "UPDATE " & pcfile & " SET " & fieldname & "='" & Replace(Trim(item_value), "'", "''") & "' " & where
        End If
        ' No VBID test here, unlike the other two save routines, so the statement goes to
        ' public_de_dataconn even for tables whose name contains VBID.
        Transaction.TransactionExecute(de_public.public_de_dataconn, sqlstmt)

        On Error Resume Next

        'Now also update the public recordsets that are @ the @PLATTER level...This is really only needed if there is Data Copy logic
        If GroupID < 0 Then
            Exit Sub
        End If
        ' GroupID is used as a zero-based row index into the cached table, so GroupID 1 updates
        ' rows(1), the second row. A GroupID below 0 leaves the cache alone.
        Dim drow As DataRow
        ' If pcfile is not cached or GroupID is past the last row, this assignment fails, drow
        ' stays unset and the next line fails too; both errors are swallowed by Resume Next, so
        ' the cache simply stays unchanged.
        drow = ScreensetRecordSets.Item(pcfile).zDataTable.rows(GroupID)
        drow.Item(fieldname) = CObj(item_value)

    End Sub
    ''' <summary>
    ''' Re-runs each cached adapter's Fill so the in-memory tables reflect the database again. With
    ''' clear False, Fill adds rows to those already present and refreshes matches only when the
    ''' table has a primary key, so clear True is the way to guarantee a table holds just the
    ''' current rows.
    ''' </summary>
    Public Sub RefreshPublicRecordsets(Optional clear As Boolean = False)
        Dim rstype As clsPublicRecordsets

        ' The first recordset that fails shows its message and ends the loop; recordsets after it
        ' in the collection are not refreshed.
        On Error GoTo L0

        For Each rstype In ScreensetRecordSets
            If clear = True Then
                rstype.zDataTable.Rows.Clear()
            End If
            rstype.zobjAdapter.Fill(rstype.zDataTable)
        Next
        Exit Sub

L0:
        MsgBox(Err.Description)
    End Sub
    ''' <summary>
    ''' Rebuilds the combo items from the Screens collection and chooses the starting screen, which
    ''' is also written to de_public.public_de_screenname, de_public.public_screentitle and
    ''' form_title. Combo index k always corresponds to Screens(k + 1), since the combo is
    ''' zero-based and the Collection one-based. If nothing matches, start_index stays 0 and the
    ''' first screen is chosen.
    ''' </summary>
    Public Sub LoadScreenCombo(ByRef cmbgoto As ComboBox, ByRef form_title As String, manual As Boolean, screens_id As String)
        'Whether or not the combo is based on a manually entered screenset,
        ' treat it the same, and load all screens
        Dim a As Integer
        Dim start_level As Integer
        Dim start_index As Integer
        Dim is_first_screen As Boolean

        On Error GoTo L0

        cmbgoto.Items.Clear()
        ' Fill the ComboBox.
        For a = 1 To Screens.Count
            ' Indentation is relative to the first screen: with a first level of 2, a screen at
            ' level 4 gets StringChars(2, three spaces) before its title, and the first screen
            ' gets none.
            If a = 1 Then
                'So that we can start the combo box at zero
                start_level = Screens(a).screenlevel
            End If
            cmbgoto.Items.Add(StringChars(Screens(a).screenlevel - start_level, Space(3)) & Screens(a).title)
            'Determine which screen is the first screen
            If manual Then
                ' Manual mode has no first-match guard, so when several screens match, the last
                ' one wins; with screens_id empty, the match is on the screen name currently
                ' stored in de_public.
                If (screens_id = Screens.Item(a).id) Or ((screens_id = Nothing) And (Screens.Item(a).screenname = de_public.public_de_screenname)) Then
                    start_index = a - 1
                End If
            Else
                'If this is the first time through the loop, find the first screen (if we are not currently on a screen and we are looking for a new screen)
                If ((screens_id = Nothing) Or (screens_id = Screens.Item(a).id)) And Not is_first_screen Then
                    'Depending on who called and for what reason, determine which is the first screen (the starting screen for PE or the Screen selected
                    ' from Group level
                    If screens_id = Nothing Then
                        ' With no requested id, the first screen not flagged skipme becomes the
                        ' start. Example: Screens(1).skipme True and Screens(2).skipme False give
                        ' start_index 1, so the second combo entry is selected.
                        If Screens.Item(a).skipme = False Then
                            start_index = a - 1
                            is_first_screen = True
                        End If
                    Else
                        ' A requested id is taken at its first occurrence, even when that screen
                        ' is flagged skipme.
                        start_index = a - 1
                        is_first_screen = True
                    End If
                End If
            End If
        Next a

        ' An empty Screens collection makes this lookup fail, so the handler shows its message
        ' after the combo has already been cleared.
        de_public.public_de_screenname = Screens.Item(start_index + 1).screenname
        de_public.public_screentitle = Screens.Item(start_index + 1).title

        form_title = de_public.public_screentitle
        cmbgoto.SelectedIndex = start_index

        Exit Sub
L0:
        MsgBox("Error in LoadScreenCombo:  " & Err.Description)
    End Sub
    ''' <summary>
    ''' Replaces the caller's Screens collection with the screens of one screenset, in dictionary
    ''' order. Manual mode lists every screen of the set that has a view, with only name, id, title
    ''' and notes field set. Otherwise each row's CONDSCREEN tag is checked against the current plan
    ''' data, shown rows are added or expanded by the Silver_Display_* helpers, and those helpers
    ''' fill loadPublicTableName and loadPublicSQL for last_selected_screen_id. Resume Next is in
    ''' force throughout, so a missing recordset, column or duplicate key skips that step instead of
    ''' stopping the load.
    ''' </summary>
    Public Sub SilverLoadAllScreens(last_selected_screen_id As String, ByRef loadPublicTableName As String, ByRef loadPublicSQL As String, manual As Boolean, screenset_name As String, ByRef Screens As Collection)

        Dim drow As DataRow
        Dim screenSet As DataSet
        Dim i As Integer
        Dim loadScreen As Boolean
        Dim theScreen As clsScreens
        Dim screencnt As Integer
        Dim CONDSCREENTAG As String, LeftHand As String, RightHand As String, OK_1 As Boolean
        Dim OK_4 As Boolean, OK_5 As Boolean, OK_6 As Boolean, OK_7 As Boolean
        Dim OK_8 As Boolean, OK_9 As Boolean, OK_10 As Boolean, OK_11 As Boolean
        Dim PlanType As String, MAPDSNPCondition As String
        Dim NetworkFlag As String, EGHP As String, benCov As String
        Dim VBIDPosCopayAmounts As String = ""     'LC4292_vbid_xoc_1 or #1
        Dim Mrx8000Theater As String, specialNeedPlanType As String, mrx_synch_YN As String, mrx8000b3YNot As String
        Dim MRXtotalnumtierS As String

        ' Because of this handler, a missing PBP recordset leaves the plan variables below unset
        ' instead of raising; Load_One_To_One_PublicRecordsets must have run first for the
        ' condition tests to see real values.
        On Error Resume Next

        drow = ScreensetRecordSets.Item("PBP").zDataTable.rows(0)
        'LC5445
        PlanType = drow.Item("PBP_A_PLAN_TYPE") & ""
        EGHP = drow.Item("PBP_A_EGHP_YN") & ""
        NetworkFlag = drow.Item("PBP_A_NETWORK_FLAG") & ""
        benCov = drow.Item("PBP_A_BEN_COV") & ""
        'LC4292_vbid_xoc_1-begin
        MAPDSNPCondition = drow.Item("PBP_A_SNP_COND") & ""
        'End MAPDSNPCondition
        specialNeedPlanType = drow.Item("PBP_A_SPECIAL_NEED_PLAN_TYPE") & ""
        'LC4292_vbid_xoc_1-end
        Screens = Nothing
        ' Screens is ByRef, so the caller's reference now points at this new collection and every
        ' screen added below lands in it.
        Screens = New Collection
        If manual Then
            ' The manual-mode query result is not added to publicData, so without an existing
            ' cache entry for this screenset name every manual call queries the dictionary again.
            If publicData.Contains(CacheLookup.LOADALLSCREENS, screenset_name) Then        'LC2091soc-post
                screenSet = publicData(CacheLookup.LOADALLSCREENS)(screenset_name)
            Else
                screenSet = OpenRecordset("select group_screenname,screenname,notes_fieldname,multiple,CustomDisplay" _
                & ",title,skipme,screenlevel,tag from screenlevel_xwalktest a where exists " _
                & "(select * from views v where a.screenname=v.screenname) and screensetname='" _
                & screenset_name & "'  order by a.order", PBPDictConn)
            End If

            ' Each screen is keyed by its trimmed, upper-cased name; a second row with the same
            ' name makes Add fail, and Resume Next then drops it, so the first occurrence is kept.
            For i = 0 To screenSet.Tables("BASE").Rows.Count - 1
                'LC4626_sta_vbid_sss-end
                theScreen = New clsScreens
                theScreen.notes_fieldname = screenSet.Tables("BASE").Rows(i).Item("notes_fieldname") & ""

                theScreen.screenname = screenSet.Tables("BASE").Rows(i).Item("screenname")
                ' In manual mode the id is simply the screen name; multiple, skipme, screenlevel
                ' and CustomDisplay are left at the clsScreens defaults, which LoadScreenCombo
                ' then reads.
                theScreen.id = theScreen.screenname
                theScreen.title = screenSet.Tables("BASE").Rows(i).Item("title")

                Screens.Add(theScreen, UCase(Trim(theScreen.screenname)))
                theScreen = Nothing
            Next
        Else
            ' Any screenset name containing VBID is read from the WKSHTB19 definitions. The change
            ' is local: the helpers below receive de_public.public_de_screensetname, not this
            ' remapped value.
            If screenset_name.Contains("VBID") Then
                screenset_name = "WKSHTB19"
            End If
            If publicData.Contains(CacheLookup.LOADALLSCREENS, screenset_name) Then        'LC2091soc-post
                screenSet = publicData(CacheLookup.LOADALLSCREENS)(screenset_name)   'LC2091soc-post
            Else
                screenSet = OpenRecordset("select group_screenname,screenname,notes_fieldname,multiple,CustomDisplay" _
                & ",title,skipme,screenlevel,tag from screenlevel_xwalktest a where screensetname='" _
                & screenset_name & "'  order by val(a.order)", PBPDictConn)
                ' Stored under LOADALLSCREENS and the screenset name, so later non-manual loads of
                ' the same set reuse these rows without querying.
                publicData.Add(screenSet, CacheLookup.LOADALLSCREENS, screenset_name)         'LC2091soc-post
            End If
            'LC5445 Begin
            For i = 0 To screenSet.Tables("BASE").Rows.Count - 1
                ' loadScreen True means hide: a row keeps False and is shown unless its tag
                ' contains CONDSCREEN and the tests below set it to True.
                loadScreen = False
                If InStr(screenSet.Tables("BASE").Rows(i).Item("tag") & "", "CONDSCREEN") > 0 Then

                    ' The tag is matched by plain substring tests on "FIELD,operator,value" pieces
                    ' separated by ";", with "[OR]" and "[AND]" markers and value lists in braces,
                    ' for example ";PBP_A_EGHP_YN,=,{1};[AND];NOTMSA;".
                    CONDSCREENTAG = screenSet.Tables("BASE").Rows(i).Item("tag")
                    OK_1 = True
                    ' OK_1 and OK_6 stay True unless this is MRXSS000 and the tag names their
                    ' fields, so other screensets are never hidden by the MRX tests.
                    OK_6 = True

                    ' The MRX values read here stay Nothing for every other screenset and keep
                    ' their last values from row to row within this loop.
                    If screenset_name = "MRXSS000" Then 'Theaters 

                        drow = ScreensetRecordSets.Item("PBPMRX").zDataTable.rows(0)

                        Mrx8000Theater = drow.Item("MRX_BENEFIT_TYPE") & ""
                        MRXtotalnumtierS = drow.Item("MRX_FORMULARY_TIERS_NUM") & ""
                        mrx_synch_YN = drow.Item("MRX_REDUCT_COST_YN") & ""
                        mrx8000b3YNot = drow.Item("MRX_TIER_GROUP_NUM") & ""
                        If InStr(CONDSCREENTAG, "MRX_BENEFIT_TYPE") > 0 Then

                            OK_1 = False
                            ' InStr returns a position, which Option Strict Off lets stand for
                            ' True when nonzero. The longer lists are tested before their
                            ' prefixes: for a tag holding "MRX_BENEFIT_TYPE,=,3,4", the tests for
                            ' ",=,1", ",=,2,3,4" and ",=,2" fail and the ",=,3,4" branch passes
                            ' for benefit types 3 and 4.
                            If InStr(CONDSCREENTAG, "MRX_BENEFIT_TYPE,=,1") Then
                                If Mrx8000Theater = "1" Then
                                    OK_1 = True
                                End If
                            ElseIf InStr(CONDSCREENTAG, "MRX_BENEFIT_TYPE,=,2,3,4") Then    'SSM benefit
                                If Mrx8000Theater = "2" Or Mrx8000Theater = "3" Or Mrx8000Theater = "4" Then
                                    OK_1 = True
                                End If
                            ElseIf InStr(CONDSCREENTAG, "MRX_BENEFIT_TYPE,=,2") Then        'SSM benefit
                                If Mrx8000Theater = "2" Then
                                    OK_1 = True
                                End If
                            ElseIf InStr(CONDSCREENTAG, "MRX_BENEFIT_TYPE,=,3,4") Then     'EHM 1000 or 2000 benefit
                                If Mrx8000Theater = "3" Or Mrx8000Theater = "4" Then
                                    OK_1 = True
                                End If
                            ElseIf InStr(CONDSCREENTAG, "MRX_BENEFIT_TYPE,=,4") Then      'EHM refundable fee
                                If Mrx8000Theater = "4" Then
                                    OK_1 = True
                                End If
                            End If

                        End If
                        ' A tag naming the formulary tier count passes only when it has the
                        ' "<>,NULL" form and the PBPMRX row has a non-empty tier count; any other
                        ' form of this condition hides the screen.
                        If InStr(CONDSCREENTAG, "MRX_FORMULARY_TIERS_NUM") > 0 Then

                            OK_6 = False
                            If MRXtotalnumtierS <> Nothing And InStr(CONDSCREENTAG, "MRX_FORMULARY_TIERS_NUM,<>,NULL") > 0 Then

                                OK_6 = True
                            End If
                        End If

                    End If 'MRXSSM000 - End

                    'LC4926-begin
                    OK_4 = True
                    ' The plan type list is the text between the first "{" and the next "}" with a
                    ' comma appended, so a whole value is matched by value plus comma. Example:
                    ' "PBP_A_PLAN_TYPE,=,{01,02,18}" gives "01,02,18,", and plan type "02" is
                    ' found as "02,".
                    If InStr(CONDSCREENTAG, "PBP_A_PLAN_TYPE") > 0 Then
                        'LC6416_vbid_remove_ffs_mapd-begin
                        LeftHand = Mid(CONDSCREENTAG, InStr(CONDSCREENTAG & "", "{") + 1, 9999)
                        LeftHand = Mid(LeftHand, 1, InStr(LeftHand, "}") - 1) & ","
                        'LC6416_vbid_remove_ffs_mapd-end
                        If (InStr(LeftHand, PlanType & ",") > 0 And InStr(CONDSCREENTAG, "PBP_A_PLAN_TYPE,=,") > 0) Or _
                           (InStr(LeftHand, PlanType & ",") = 0 And InStr(CONDSCREENTAG, "PBP_A_PLAN_TYPE,<>,") > 0) Then
                            OK_4 = True
                        Else
                            OK_4 = False
                        End If
                    End If

                    OK_5 = True
                    If InStr(CONDSCREENTAG, "PBP_A_NETWORK_FLAG") > 0 Then
                        OK_5 = False
                        ' The combined "<>,1" and "<>,3" form is tested first, because a tag with
                        ' both would otherwise stop at the single "<>,1" branch and let network
                        ' flag 3 through.
                        If InStr(CONDSCREENTAG, "PBP_A_NETWORK_FLAG,<>,1") <> 0 And InStr(CONDSCREENTAG, "PBP_A_NETWORK_FLAG,<>,3") <> 0 Then   'LC5300
                            If NetworkFlag <> "1" And NetworkFlag <> "3" Then
                                OK_5 = True
                            End If
                        ElseIf InStr(CONDSCREENTAG, "PBP_A_NETWORK_FLAG,<>,1") <> 0 Then
                            If NetworkFlag <> "1" Then
                                OK_5 = True
                            End If
                        ElseIf InStr(CONDSCREENTAG, "PBP_A_NETWORK_FLAG,<>,2") <> 0 Then
                            If NetworkFlag <> "2" Then
                                OK_5 = True
                            End If
                        End If                                                                                                  'LC4875-end
                    End If
                    'LC5445 End
                    'LC7943 Begin
                    OK_7 = True
                    ' Benefit coverage must equal 1 or 2 as the tag states; a tag naming
                    ' PBP_A_BEN_COV in any other form fails.
                    If InStr(CONDSCREENTAG, "PBP_A_BEN_COV") > 0 Then
                        OK_7 = False
                        If InStr(CONDSCREENTAG, "PBP_A_BEN_COV,=,1") <> 0 Then
                            If benCov = "1" Then
                                OK_7 = True
                            End If
                        ElseIf InStr(CONDSCREENTAG, "PBP_A_BEN_COV,=,2") <> 0 Then
                            If benCov = "2" Then
                                OK_7 = True
                            End If
                        End If
                    End If
                    'LC4926-end
                    'LC4926

                    'LC4292_vbid_xoc_1-begin
                    OK_8 = True
                    ' Whatever operator or value the tag gives for this field, only special needs
                    ' plan type "3" passes.
                    If InStr(CONDSCREENTAG, "PBP_A_SPECIAL_NEED_PLAN_TYPE") > 0 Then
                        OK_8 = False
                        If specialNeedPlanType = "3" Then
                            OK_8 = True
                        Else
                            OK_8 = False
                        End If
                    End If
                    'LC4292_vbid_xoc_1-end

                    'LC4924_vbid_door_pos-begin
                    OK_9 = True
                    OK_10 = True
                    OK_11 = True

                    ' The part after ";[OR];" is only evaluated when the plan type or network test
                    ' of the first part failed. LeftHand starts at the marker's closing semicolon,
                    ' so its own conditions are searched without the first part's text.
                    If InStr(CONDSCREENTAG, ";[OR];") > 0 And Not (OK_4 And OK_5) Then
                        'LC4924_vbid_door_pos-end
                        'LC4292_vbid_xoc_1-begin
                        LeftHand = Mid(CONDSCREENTAG, InStr(CONDSCREENTAG, ";[OR];") + 5)

                        If InStr(LeftHand, "PBP_A_PLAN_TYPE") > 0 Then

                            'LC6416_vbid_remove_ffs_mapd-begin
                            RightHand = Mid(LeftHand, InStr(LeftHand & "", "{") + 1, 9999)
                            RightHand = Mid(RightHand, 1, InStr(RightHand, "}") - 1) & ","
                            'LC6416_vbid_remove_ffs_mapd-end

                            If InStr(RightHand, PlanType & ",") > 0 Then
                                OK_9 = True
                            Else
                                OK_9 = False
                            End If
                        End If
                        'LC5073
                        'LC4924_vbid_door_pos-begin
                        OK_10 = True
                        ' The POS copay condition reads the live value of PBP_C_POS_BENDESC_AMO
                        ' from DataEntryOSBObject, not the cached PBP row; only the ",=,2" form is
                        ' recognised, and any other form of this condition leaves OK_10 False.
                        If InStr(LeftHand, "CPOSAMOFLAG") > 0 Then
                            OK_10 = False
                            VBIDPosCopayAmounts = DataEntryOSBObject.OSB_Collection("PBP_C_POS_BENDESC_AMO").value
                            'LC5073
                            If InStr(LeftHand, "CPOSAMOFLAG,=,2") > 0 Then
                                If VBIDPosCopayAmounts = "2" Then
                                    OK_10 = True
                                Else
                                    OK_10 = False
                                End If
                            End If
                        End If
                        'LC4292_vbid_xoc_1-end
                        'LC4924_vbid_door_pos-end
                        'End MAPDSNPCondition
                        OK_11 = True
                        ' The SNP condition passes only when the tag has ",=," followed by the
                        ' exact literal and a ";", and the plan's PBP_A_SNP_COND equals that same
                        ' literal exactly.
                        If InStr(LeftHand, "PBP_A_SNP_COND") > 0 Then 'MAPDSNPStandAloneFlag
                            OK_11 = False
                            If InStr(LeftHand, "PBP_A_SNP_COND,=,00000000100000000000" & ";") > 0 Then
                                If MAPDSNPCondition = "00000000100000000000" Then
                                    OK_11 = True
                                Else
                                    OK_11 = False
                                End If
                            End If
                        End If
                        If InStr(LeftHand, "PBP_A_SNP_COND") > 0 Then 'MAPDSNPStandAloneFlag
                            OK_11 = False
                            If InStr(LeftHand, "PBP_A_SNP_COND,=,00000000100000000000" & ";") > 0 Then
                                If MAPDSNPCondition = "00000000100000000000" Then
                                    OK_11 = True
                                Else
                                    OK_11 = False
                                End If
                            End If
                        End If
                    Else
                        ' Without an OR part, or when the first part's plan type and network tests
                        ' already passed, OK_9 is False, so only the first group of flags can
                        ' decide.
                        OK_9 = False
                    End If
                    'LC4292_vbid_xoc_1-end

                    If (OK_1 = True And OK_7 = True And OK_4 = True And OK_5 = True And OK_8 = True And OK_6 = True) _
                        Or (OK_10 = True And OK_9 = True And OK_11 = True) _
                        Then
                        'LC4924_vbid_door_pos-begin
                        'LC4292_vbid_xoc_1           
                        loadScreen = False
                    Else
                        ' The screen is shown if all six flags of the first part pass or all three
                        ' flags of the OR part pass. Example: a tag holding only
                        ' "PBP_A_NETWORK_FLAG,<>,2" with network flag "2" makes OK_5 False and
                        ' OK_9 False, so the screen is hidden.
                        loadScreen = True
                    End If

                    ' The checks from here on run after the combined decision and can override it:
                    ' a screen tagged with the Part D model flag is hidden unless that PBP flag is
                    ' "1".
                    If InStr(CONDSCREENTAG, "PBP_A_PARTD_MODEL_FLAG") > 0 AndAlso (ScreensetRecordSets.Item("PBP").zDataTable.rows(0).item(eVar(v.PBP_A_PARTD_MODEL_FLAG)) & "") <> "1" Then
                        loadScreen = True
                    End If

                    ' Tagged with the PDSS model flag: hidden when the flag is not "1"; when it is
                    ' "1", the earlier decision stands only for MRX benefit type "4", otherwise
                    ' the screen is hidden.
                    If InStr(CONDSCREENTAG, "PBP_A_PDSS_MODEL_FLAG") > 0 AndAlso (ScreensetRecordSets.Item("PBP").zDataTable.rows(0).item(eVar(v.PBP_A_PDSS_MODEL_FLAG)) & "") <> "1" Then
                        loadScreen = True
                    ElseIf InStr(CONDSCREENTAG, "PBP_A_PDSS_MODEL_FLAG") > 0 AndAlso (ScreensetRecordSets.Item("PBP").zDataTable.rows(0).item(eVar(v.PBP_A_PDSS_MODEL_FLAG)) & "") = "1" Then
                        If Mrx8000Theater = "4" Then
                        Else
                            loadScreen = True
                        End If
                    End If
                    'LC4575_sta_vbid_b19_cb_screens-begin
                    If InStr(CONDSCREENTAG, "MRX_SSM_REWARDS_CNT_RDO") <> 0 Then
                        'LC8000_vbid_sync_1
                        If (ScreensetRecordSets.Item("PBP").zDataTable.rows(0).item(eVar(v.PBP_A_PDSS_MODEL_FLAG)) & "") <> "1" Then
                            ' Rewards-count screens are hidden unless the PBP PDSS model flag is
                            ' "1".
                            loadScreen = True
                        End If
                    End If
                    'LC4292_VBID_MCBS_2 Begin

                    If InStr(CONDSCREENTAG, "PBP_A_VBID_INDICATOR_DS") > 0 AndAlso (ScreensetRecordSets.Item("PBP").zDataTable.rows(0).item(eVar(v.PBP_A_VBID_INDICATOR)) & "") = "1" Then
                        ' The "_DS" tag also contains "PBP_A_VBID_INDICATOR", so it is tested
                        ' first. With the indicator at "1" it can show a screen that earlier tests
                        ' hid (benefit type "1") or hide it; with the indicator not "1" it falls
                        ' to the next branch and is hidden.
                        If Mrx8000Theater & "" = "1" Then
                            loadScreen = False
                        Else
                            loadScreen = True
                        End If
                    ElseIf InStr(CONDSCREENTAG, "PBP_A_VBID_INDICATOR") > 0 AndAlso (ScreensetRecordSets.Item("PBP").zDataTable.rows(0).item(eVar(v.PBP_A_VBID_INDICATOR)) & "") <> "1" Then
                        loadScreen = True
                    ElseIf InStr(CONDSCREENTAG, "PBP_A_VBID_INDICATOR") > 0 _
                        AndAlso (ScreensetRecordSets.Item("PBP").zDataTable.rows(0).item(eVar(v.PBP_A_VBID_INDICATOR)) & "") = "1" And (screenSet.Tables(0).Rows(i).Item("screenname") & "") = "vbidrxhd" Then
                        ' The vbidrxhd screen stays visible only when MRX_REDUCT_COST_YN is "1"
                        ' and MRX_TIER_GROUP_NUM is non-empty; outside MRXSS000 both values are
                        ' Nothing, so it is hidden.
                        If mrx_synch_YN = "1" And mrx8000b3YNot <> Nothing Then
                            loadScreen = False
                        Else
                            loadScreen = True
                        End If
                    End If
                    'Rx states and territories - LC4443
                    If InStr(CONDSCREENTAG, ";PBP_A_EGHP_YN,=,{1};[AND];NOTMSA;") > 0 Then
                        loadScreen = True
                        ' And binds tighter than Or, so this reads (EGHP "1" and plan type not
                        ' "07") or the plan type test passed. Example: EGHP "0" with OK_4 True
                        ' still shows the screen.
                        If EGHP = "1" And PlanType <> "07" Or OK_4 Then
                            loadScreen = False
                        End If
                    End If
                End If
                'End of CONDSCREEN tag

                If Not loadScreen And screenSet.Tables("BASE").Rows(i).Item("multiple") = True Then
                    'LC4427 - RRR - Custom screen
                    If screenSet.Tables("Base").Rows(i).Item("CustomDisplay") = True Then
                        ' A shown row flagged multiple is never added directly: custom-display
                        ' rows are expanded first, then skipme rows by their title and name. A
                        ' shown multiple row that is neither custom nor skipme is not added at
                        ' all, and hidden multiple rows fall to the Else and are not added either.
                        Silver_Display_RXCustomScreens(last_selected_screen_id, loadPublicTableName, loadPublicSQL, screencnt, de_public.public_de_qid, i, Screens, screenSet, de_public.public_de_screensetname)
                        'LC5983_vbid_consolidated_2-begin
                    ElseIf screenSet.Tables("BASE").Rows(i).Item("skipme") = True And (screenSet.Tables(0).Rows(i).Item("title") & "").contains("VBID") And (screenSet.Tables(0).Rows(i).Item("screenname") & "").contains("b19") Then
                        'Special Silver for Medicare Advantage
                        Silver_Display_MultipleScreens(last_selected_screen_id, loadPublicTableName, loadPublicSQL, screencnt, de_public.public_de_qid, i, Screens, screenSet, de_public.public_de_screensetname)
                        'LC5983_vbid_consolidated_2-end
                    ElseIf screenSet.Tables("BASE").Rows(i).Item("skipme") = True And (screenSet.Tables(0).Rows(i).Item("title") & "").contains("VBID") Then
                        ' This branch ends the whole load: rows after this one are not processed
                        ' and the dispose below is not reached.
                        Silver_Display_VBID_RX_Screens(last_selected_screen_id, loadPublicTableName, loadPublicSQL, screencnt, de_public.public_de_qid, i, Screens, screenSet) 'LC4443
                        Exit Sub
                    ElseIf screenSet.Tables("BASE").Rows(i).Item("skipme") = True Then
                        Silver_Display_MultipleScreens(last_selected_screen_id, loadPublicTableName, loadPublicSQL, screencnt, de_public.public_de_qid, i, Screens, screenSet, de_public.public_de_screensetname)
                    End If
                Else
                    If Not loadScreen Then
                        ' screencnt is passed ByRef to the helpers, so it counts every screen
                        ' added by this call, whether added here or by expansion.
                        screencnt = screencnt + 1
                        theScreen = New clsScreens
                        theScreen.screenname = screenSet.Tables("BASE").Rows(i).Item("screenname")
                        theScreen.notes_fieldname = screenSet.Tables("BASE").Rows(i).Item("notes_fieldname") & ""
                        theScreen.title = screenSet.Tables("BASE").Rows(i).Item("title")
                        theScreen.multiple = screenSet.Tables("BASE").Rows(i).Item("multiple")
                        theScreen.CustomDisplay = screenSet.Tables("BASE").Rows(i).Item("CustomDisplay")  'LC4427 - RRR - Custom screen
                        theScreen.skipme = screenSet.Tables("BASE").Rows(i).Item("skipme")
                        theScreen.screenlevel = screenSet.Tables("BASE").Rows(i).Item("screenlevel")
                        theScreen.id = theScreen.screenname
                        ' The key is the upper-cased id; a duplicate makes Add fail and Resume
                        ' Next drops that screen.
                        Screens.Add(theScreen, UCase(theScreen.id & ""))
                        theScreen = Nothing
                    End If
                End If
            Next i
        End If
        screenSet.Dispose()

    End Sub
    ''' <summary>
    ''' Expands the run of multiple rows starting at reccnt into one copy per child record (tier,
    ''' group or option). The screenset and the first row's screen name pick the table, the key
    ''' column, the list query zSQL and SQLstring, a single-record query left open for the key
    ''' value. Each copy gets id screenname_GROUP&lt;n&gt;&lt;append&gt; and its own screensql and
    ''' where; the copy whose id equals last_selected_screen_id also sets loadpublicSQL,
    ''' loadPublicTableName and, for tier screens, de_public.tier.
    ''' </summary>
    Public Sub Silver_Display_MultipleScreens(last_selected_screen_id As String, ByRef loadPublicTableName As String, ByRef loadpublicSQL As String, ByRef listcnt As Integer, qid As String, reccnt As Integer, ByRef theScreens As Collection, ByRef screenData As DataSet, screensetname As String)
        '
        'This sub will expand a buyup group to display all necessary buyup screens for all groups

        Dim drow As DataRow
        Dim where As String = Nothing
        Dim c As String
        Dim SQLstring As String
        Dim i As Integer
        Dim recstoload As DataSet = Nothing
        Dim recnum As Integer
        Dim MultipleNumber As Integer
        Dim keyfield As String = Nothing
        Dim addon As clsScreens
        Dim grpcnt As Integer
        Dim tablename As String = Nothing
        Dim theAppend As String = Nothing
        Dim revRecCntRequired As Boolean
        Dim MRX8000B1YNot As String, MRX8000B2YNot As String, MRX8000B4YNot As String, MRX8000B5YNot As String, MRX8000B6YNot As String, MRX8000B7YNot As String
        Dim tier_assoc_group As String = Nothing
        Dim zSQL As String = Nothing

        Try
            ' reccnt is passed by value, so resetting it to MultipleNumber only affects this call;
            ' each child record restarts the copy loop at the same first row.
            MultipleNumber = reccnt
            c = screenData.Tables("BASE").Rows(reccnt).Item("screenname")

            ' For each theater screen the copy is skipped entirely (Exit Sub) when the PBPMRX
            ' field that enables it is empty; bscgap has no such field and is always expanded.
            If screensetname = "MRXSS000" Then    'Theaters
                tier_assoc_group = " Tier #"
                drow = ScreensetRecordSets.Item("PBPMRX").zDataTable.rows(0)
                MRX8000B1YNot = Trim(drow.Item("MRX_AE_CSTSHR_APPLY") & "")           'MBAS IIC
                MRX8000B2YNot = Trim(drow.Item("MRX_AE_OOPTCS_APPLY") & "")           'MBAS OOP
                MRX8000B4YNot = Trim(drow.Item("MRX_ALT_PRE_ICL_COST_SHARE") & "")    'VBID
                MRX8000B5YNot = Trim(drow.Item("MRX_ALT_CSTSHR_POST_OOPT") & "")      'VBID
                MRX8000B6YNot = Trim(drow.Item("MRX_ALT_CSTSHR_POST_OOPT_MMP") & "")  'VBID
                MRX8000B7YNot = drow.Item("MRX_ALT_PRE_ICL_COST_SHARE_MMP") & "" 'VBID

                If c = "acteq2" Then
                    revRecCntRequired = True
                    If MRX8000B1YNot <> Nothing Then
                        theAppend = "_ACT_ICL"
                        ' The closing quote is added later. For qid "Q1", zSQL becomes select *
                        ' from PBPMRX_T where qid='Q1' and MRX_TIER_TYPE_ID='1' order by
                        ' val(MRX_TIER_ID), and SQLstring ends with " and MRX_TIER_ID='", waiting
                        ' for a tier id and a closing quote.
                        SQLstring = "select * from PBPMRX_T where qid='" & qid & "' and MRX_TIER_TYPE_ID='" & 1
                        zSQL = SQLstring & "' order by val(MRX_TIER_ID)"
                        keyfield = "MRX_TIER_ID"
                        tablename = "PBPMRX_T"
                        SQLstring = SQLstring & "' and MRX_TIER_ID='"
                    Else
                        Exit Sub
                    End If
                ElseIf c = "bscalt2" Then
                    revRecCntRequired = True
                    If MRX8000B4YNot <> Nothing Then
                        theAppend = "_ALT_ICL"
                        SQLstring = "select * from PBPMRX_T where qid='" & qid & "' and MRX_TIER_TYPE_ID='" & 1
                        zSQL = SQLstring & "' order by val(MRX_TIER_ID)"
                        SQLstring = SQLstring & "' and MRX_TIER_ID='"
                        keyfield = "MRX_TIER_ID"
                        tablename = "PBPMRX_T"
                    Else
                        Exit Sub
                    End If
                ElseIf c = "bscalt2m" Then
                    revRecCntRequired = True
                    If MRX8000B7YNot <> Nothing Then
                        theAppend = "_ALT_ICLM"
                        SQLstring = "select * from PBPMRX_T where qid='" & qid & "' and MRX_TIER_TYPE_ID='" & 1
                        zSQL = SQLstring & "' order by val(MRX_TIER_ID)"
                        SQLstring = SQLstring & "' and MRX_TIER_ID='"
                        keyfield = "MRX_TIER_ID"
                        tablename = "PBPMRX_T"
                    Else
                        Exit Sub
                    End If
                ElseIf c = "bscgap" Then
                    theAppend = "_GAP"
                    revRecCntRequired = True
                    SQLstring = "select * from PBPMRX_T where qid='" & qid & "' and MRX_TIER_TYPE_ID='" & 3
                    zSQL = SQLstring & "' order by val(MRX_TIER_ID)"
                    SQLstring = SQLstring & "' and MRX_TIER_ID='"
                    keyfield = "MRX_TIER_ID"
                    tablename = "PBPMRX_T"
                ElseIf c = "altpoop" Then
                    revRecCntRequired = True
                    If MRX8000B5YNot <> Nothing Then
                        theAppend = "_ALT_OOP"
                        SQLstring = "select * from PBPMRX_P where qid='" & qid & "' and MRX_TIER_POST_TYPE_ID='" & 2
                        zSQL = SQLstring & "' order by val(MRX_TIER_POST_ID)"
                        SQLstring = SQLstring & "' and MRX_TIER_POST_ID='"
                        keyfield = "MRX_TIER_POST_ID"
                        tablename = "PBPMRX_P"
                    Else
                        Exit Sub
                    End If
                ElseIf c = "altpoopm" Then
                    revRecCntRequired = True
                    If MRX8000B6YNot <> Nothing Then
                        theAppend = "_ALT_OOPM"
                        SQLstring = "select * from PBPMRX_P where qid='" & qid & "' and MRX_TIER_POST_TYPE_ID='" & 2
                        zSQL = SQLstring & "' order by val(MRX_TIER_POST_ID)"
                        SQLstring = SQLstring & "' and MRX_TIER_POST_ID='"
                        keyfield = "MRX_TIER_POST_ID"
                        tablename = "PBPMRX_P"
                    Else
                        Exit Sub
                    End If
                ElseIf c = "acteq3" Then
                    If MRX8000B2YNot <> Nothing Then
                        theAppend = "_ACT_OOP"
                        revRecCntRequired = True
                        SQLstring = "select * from PBPMRX_P where qid='" & qid & "' and MRX_TIER_POST_TYPE_ID='" & 2
                        zSQL = SQLstring & "' order by val(MRX_TIER_POST_ID)"
                        SQLstring = SQLstring & "' and MRX_TIER_POST_ID='"
                        keyfield = "MRX_TIER_POST_ID"
                        tablename = "PBPMRX_P"
                    Else
                        Exit Sub
                    End If
                End If
            ElseIf screensetname = "WKSHTC" Then
                tier_assoc_group = " Group #"
                ' WKSHTC and SCNSETD screens have no enabling field; any other screen name leaves
                ' zSQL Nothing and the method exits without adding anything.
                If c = "oon3_1a" Then
                    SQLstring = "select * from pbpc_oon where qid='" & qid & "' "
                    zSQL = SQLstring & " order by val(PBP_C_OON_OUTPT_GROUP_NUM_ID)"
                    keyfield = "PBP_C_OON_OUTPT_GROUP_NUM_ID"
                    tablename = "pbpc_oon"
                    SQLstring = SQLstring & " and PBP_C_OON_OUTPT_GROUP_NUM_ID='"
                ElseIf c = "posgrp" Then
                    SQLstring = "select * from pbpc_pos where qid='" & qid & "' "
                    zSQL = SQLstring & " order by val(PBP_C_POS_OUTPT_GROUP_NUM_ID)"
                    keyfield = "PBP_C_POS_OUTPT_GROUP_NUM_ID"
                    tablename = "pbpc_pos"
                    SQLstring = SQLstring & " and PBP_C_POS_OUTPT_GROUP_NUM_ID='"
                End If
            ElseIf screensetname = "SCNSETD" Then
                tier_assoc_group = " #"
                If c = "setd5.0" Then
                    SQLstring = "select * from pbpd_opt where qid='" & qid & "' "
                    zSQL = SQLstring & " order by val(PBP_D_OPT_IDENTIFIER)"
                    keyfield = "PBP_D_OPT_IDENTIFIER"
                    tablename = "pbpd_opt"
                    SQLstring = SQLstring & " and PBP_D_OPT_IDENTIFIER='"
                End If
            ElseIf screensetname = "WKSHTB19" Then
                tier_assoc_group = " Group #"
                If c = "vbidb19a" Or c = "vbidb19a2" Or c = "vbidb19a3" Then
                    revRecCntRequired = True
                    ' The list query's table comes from the selected screen's id, not the screen
                    ' being expanded. For the split tables the list query joins pbpb19_vbid, so
                    ' each group record also carries the package type and category columns used
                    ' for the Part C and state-screen decisions.
                    tablename = GetVbidScreenTable(last_selected_screen_id)  'LC6673 'LC7234 'LC7368 - removed pbpb19_vbid because final report screen is not in pbpb19_vbid PBPB19_2_VBID screen name has b19_a_b10, block 22 
                    'LC6054 begin
                    SQLstring = "select * from  " & tablename & " where qid='" & qid & "' "
                    If tablename <> "PBPB19_VBID" Then
                        SQLstring = "select * from  " & tablename & " where qid='" & qid & "' "
                        zSQL = " select a.*, b.PBP_B19A_PACKAGE_TYPE, b.PBP_B19A_RED_MC_BENDESC_CATS, b.PBP_B19A_RED_NMC_BENDESC_CATS, PBP_B19A_BENDESC_SPECIAL from  pbpb19_vbid b, " & tablename & " a where a.QID = b.QID and a.PBP_VBID_GROUP_ID  = b.PBP_VBID_GROUP_ID and b.qid='" & qid & "' order by val(b.PBP_VBID_GROUP_ID)"
                    Else
                        zSQL = SQLstring & " order by val(PBP_VBID_GROUP_ID)"
                    End If
                    'LC6054 end
                    keyfield = "PBP_VBID_GROUP_ID"
                    ' A shared open-ended single-record query; for these screens it is rebuilt per
                    ' copy below, since each copy may belong to a different table.
                    SQLstring = SQLstring & " and PBP_VBID_GROUP_ID='"
                ElseIf c = "vbidb19b" Then
                    revRecCntRequired = True
                    tablename = "PBPB19_4_VBID"
                    SQLstring = "select * from " & tablename & " where qid='" & qid & "' "
                    zSQL = SQLstring & " order by val(PBP_VBID_GROUP_ID)"
                    keyfield = "PBP_VBID_GROUP_ID"
                    SQLstring = SQLstring & " and PBP_VBID_GROUP_ID='"
                End If
            End If

            'LC5572
            'End SNPSSS000
            If zSQL = Nothing Then
                ' Nothing here means the screen name matched no branch, or the enabling field was
                ' empty in a branch that sets only part of the strings.
                Exit Sub
            End If
            If screensetname = "WKSHTB19" Then
                ' Worksheet B19 tables live behind the VBID connection; every other set reads the
                ' main data connection.
                recstoload = OpenRecordset(zSQL, de_public.public_de_vbidconn)
            Else
                recstoload = OpenRecordset(zSQL, de_public.public_de_dataconn)
            End If
            If recstoload.Tables("BASE").Rows.Count = 0 Then
                recstoload.Dispose()
                Exit Sub
            End If
            For i = 0 To recstoload.Tables("BASE").Rows.Count - 1
                ' Tier screens number their copies by the stored tier id, converted implicitly to
                ' Integer (a non-numeric id raises and is reported by the Catch). Other screens
                ' count records 1, 2, 3 in query order.
                If c = "bscgap" Or c = "bscalt2" Or c = "bscalt2m" Then
                    grpcnt = Trim(recstoload.Tables("BASE").Rows(i).Item("MRX_TIER_ID") & "")
                ElseIf c = "altpoop" Or c = "altpoopm" Then
                    grpcnt = Trim(recstoload.Tables("BASE").Rows(i).Item("MRX_TIER_POST_ID") & "")
                Else
                    grpcnt = grpcnt + 1
                End If
                ' Copies every row from reccnt on until the first row not flagged multiple; if all
                ' remaining rows are multiple, the run extends to the last row.
                For recnum = reccnt To screenData.Tables("BASE").Rows.Count - 1
                    'Ensure that duplicates are not loaded into the collection
                    If (screensetname = "SCNSETD" And i > 0) And screenData.Tables("BASE").Rows(recnum).Item("skipme") = True Then
                        'LC4485
                        Continue For
                    End If
                    ' The first non-multiple row ends this record's run of copies; the next record
                    ' starts again at the saved first row.
                    If screenData.Tables("BASE").Rows(recnum).Item("multiple") = False Then
                        reccnt = MultipleNumber
                        Exit For
                    End If
                    listcnt = listcnt + 1
                    addon = New clsScreens
                    addon.notes_fieldname = screenData.Tables("BASE").Rows(recnum).Item("notes_fieldname") & ""
                    addon.screenname = screenData.Tables("BASE").Rows(recnum).Item("screenname")

                    ' skipme rows (the group headers) carry the group label and number, others a
                    ' number in parentheses. Example: title "Cost Share", tier id 2, label " Tier
                    ' #" gives "Cost Share Tier #2" for a header and "Cost Share (2)" otherwise;
                    ' SCNSETD headers keep their plain title.
                    If screenData.Tables("BASE").Rows(recnum).Item("skipme") = True Then
                        If screensetname = "SCNSETD" Then
                            addon.title = screenData.Tables("BASE").Rows(recnum).Item("title")
                        ElseIf c = "bscgap" Or c = "bscalt2" Or c = "bscalt2m" Then
                            addon.title = screenData.Tables("BASE").Rows(recnum).Item("title") & tier_assoc_group & Trim(recstoload.Tables("BASE").Rows(i).Item("MRX_TIER_ID") & "")
                        ElseIf c = "altpoop" Or c = "altpoopm" Then  'b19f--update screen titles LC6103
                            addon.title = screenData.Tables("BASE").Rows(recnum).Item("title") & tier_assoc_group & Trim(recstoload.Tables("BASE").Rows(i).Item("MRX_TIER_POST_ID") & "")
                        Else
                            addon.title = screenData.Tables("BASE").Rows(recnum).Item("title") & tier_assoc_group & CStr(grpcnt)
                        End If
                    Else
                        If screensetname = "SCNSETD" Then
                            addon.title = screenData.Tables("BASE").Rows(recnum).Item("title") & tier_assoc_group & CStr(grpcnt)
                        ElseIf c = "bscgap" Or c = "bscalt2" Or c = "bscalt2m" Then
                            addon.title = screenData.Tables("BASE").Rows(recnum).Item("title") & " (" & Trim(recstoload.Tables("BASE").Rows(i).Item("MRX_TIER_ID") & "") & ")"
                        ElseIf c = "altpoop" Or c = "altpoopm" Then
                            addon.title = screenData.Tables("BASE").Rows(recnum).Item("title") & " (" & Trim(recstoload.Tables("BASE").Rows(i).Item("MRX_TIER_POST_ID") & "") & ")"
                        Else
                            addon.title = screenData.Tables("BASE").Rows(recnum).Item("title") & " (" & CStr(grpcnt) & ")"
                        End If
                    End If
                    addon.multiple = screenData.Tables("BASE").Rows(recnum).Item("multiple")
                    addon.CustomDisplay = screenData.Tables("BASE").Rows(recnum).Item("CustomDisplay")  'LC4427 - RRR  - Custom screen
                    addon.skipme = screenData.Tables("BASE").Rows(recnum).Item("skipme")
                    addon.screenlevel = screenData.Tables("BASE").Rows(recnum).Item("screenlevel")
                    ' Example: screen "bscgap", tier id 2, append "_GAP" gives
                    ' "bscgap_GROUP2_GAP". The match with last_selected_screen_id below is exact
                    ' and case-sensitive, while the collection key is upper-cased.
                    addon.id = addon.screenname & "_GROUP" & grpcnt & theAppend & ""

                    ' Each B19 group copy chooses its own table from its id through
                    ' GetVbidScreenTable, so screens b10–b15 and b16–b21 load from different
                    ' tables than the group's other screens.
                    If screensetname = "WKSHTB19" And (c = "vbidb19a" Or c = "vbidb19a2" Or c = "vbidb19a3") Then
                        tablename = GetVbidScreenTable(addon.id)  'LC6673 'LC7368 -  removed pbpb19_vbid because the final report screen is not in pbpb19_vbid PBPB19_2_VBID screen name has b19_a_b10, block 22 
                        SQLstring = "select * from  " & tablename & " where qid='" & qid & "' "
                        keyfield = "PBP_VBID_GROUP_ID"
                        SQLstring = SQLstring & " and PBP_VBID_GROUP_ID='"
                        If addon.id = last_selected_screen_id Then
                            If revRecCntRequired Then de_public.tier = True
                            ' The key value of this record closes the open query, so the selected
                            ' screen loads exactly one child record.
                            loadpublicSQL = SQLstring & recstoload.Tables("BASE").Rows(i).Item(keyfield) & "'"
                            loadPublicTableName = tablename
                        End If
                    Else
                        If addon.id = last_selected_screen_id Then
                            If revRecCntRequired Then de_public.tier = True
                            loadpublicSQL = SQLstring & recstoload.Tables("BASE").Rows(i).Item(keyfield) & "'"    'LC5556 'MARKERDEBUG - re-load
                            loadPublicTableName = tablename
                        End If

                    End If
                    addon.tablename = tablename
                    ' Every copy keeps its own single-record query, whether or not it is the
                    ' selected screen.
                    addon.screensql = SQLstring & recstoload.Tables("BASE").Rows(i).Item(keyfield) & "'"

                    'Retrieve a WHERE clause stored in the screensql field, so that this code does not have to be duplicated everywhere.
                    ' This WHERE clause can be had by simply the substring from the WHERE clause to the beginning of any ORDER BY clause that may exist.
                    If InStr(UCase(addon.screensql), "WHERE") > 0 Then
                        ' Example: screensql select * from pbpc_pos where qid='Q1'  and
                        ' PBP_C_POS_OUTPT_GROUP_NUM_ID='3' yields the where text from "where" up
                        ' to the end, plus one trailing space.
                        where = Mid(addon.screensql, InStr(UCase(addon.screensql), "WHERE"), 9999)

                        ' If there is an ORDER BY; remove it and everything after it
                        If InStr(UCase(where), "ORDER BY") > 0 Then where = Mid(where, 1, InStr(UCase(where), "ORDER BY") - 1)
                    End If
                    where = where & " "    ' Add a purely cosmetic space to the beginning of the ORDER BY, to spruce it up a little. This causes no harm, since this string is used as the replacement for the TAG.

                    addon.where = where
                    addon.group_screenname = screenData.Tables("BASE").Rows(reccnt).Item("group_screenname") & ""

                    ' The unconditional assignment that follows sets the same value for every
                    ' table, so group_screenname always comes from the copied row, not the first
                    ' row of the run.
                    If tablename = "PBPB19_2_VBID" Or tablename = "PBPB19_3_VBID" Then
                        addon.group_screenname = screenData.Tables("BASE").Rows(recnum).Item("group_screenname") & ""
                    End If
                    addon.group_screenname = screenData.Tables("BASE").Rows(recnum).Item("group_screenname") & "" 'screen data for PBP_B19B_ADD_NMC_BENDESC_CATS tag. LC5120

                    'LC6696
                    If screenData.Tables(0).Rows(recnum).Item("tag").ToString.Contains("VBID_UF_FLAG") Then
                        ' Rows whose tag names VBID_UF_FLAG are added only when
                        ' CustomVBIDStateScreenLogic accepts them for this group record; Continue
                        ' For also skips the follow-on expansion below for that row.
                        If CustomVBIDStateScreenLogic(screenData.Tables(0).Rows(recnum).Item("tag").ToString, recstoload.Tables(0).Rows(i)) Then
                            theScreens.Add(addon, UCase(addon.id & ""))
                        Else
                            Continue For
                        End If
                    Else
                        theScreens.Add(addon, UCase(addon.id & ""))
                    End If
                    'End LC6696
                    addon = Nothing

                    'End LC4321
                    If screenData.Tables("BASE").Rows(recnum).Item("screenname") = "setd5a" And screensetname = "SCNSETD" And screenData.Tables("BASE").Rows(recnum).Item("skipme") = False Then
                        ' After setd5a for an option, its out-of-network type 1 screens, then its
                        ' step-up screens, then its type 2 screens are added in that order, so
                        ' they follow setd5a directly in the list and share its group number.
                        Silver_Display_OptOONScreens(recstoload.Tables("BASE").Rows(i).Item("pbp_d_opt_identifier") & "", recstoload.Tables("BASE").Rows(i).Item("PBP_D_OPT_SECB_CATS") & "", "1", last_selected_screen_id, loadPublicTableName, loadpublicSQL, listcnt, theScreens, tier_assoc_group, grpcnt, qid)
                        Silver_Display_StepupScreens(recstoload.Tables("BASE").Rows(i).Item("pbp_d_opt_identifier") & "", recstoload.Tables("BASE").Rows(i).Item("PBP_D_OPT_OTHER_BENEFITS") & "", last_selected_screen_id, loadPublicTableName, loadpublicSQL, listcnt, theScreens, tier_assoc_group, grpcnt, qid)
                        Silver_Display_OptOONScreens(recstoload.Tables("BASE").Rows(i).Item("pbp_d_opt_identifier") & "", recstoload.Tables("BASE").Rows(i).Item("PBP_D_OPT_OTHER_BENEFITS") & "", "2", last_selected_screen_id, loadPublicTableName, loadpublicSQL, listcnt, theScreens, tier_assoc_group, grpcnt, qid)
                    ElseIf screenData.Tables("BASE").Rows(recnum).Item("screenname") = b19ANotesScreen And screensetname = "WKSHTB19" And screenData.Tables("BASE").Rows(recnum).Item("skipme") = False Then
                        ' The B19 notes screens are followed by the Part C screens of the same
                        ' group: category "1" from the reduced MC and non-MC category lists,
                        ' category "2" from the additional non-MC list.
                        Silver_Display_VBID_PARTC_Screens(recstoload.Tables("BASE").Rows(i).Item("pbp_vbid_group_id") & "", recstoload.Tables("BASE").Rows(i).Item("PBP_B19A_RED_MC_BENDESC_CATS") & "", recstoload.Tables("BASE").Rows(i).Item("PBP_B19A_RED_NMC_BENDESC_CATS") & "", Nothing, "1", last_selected_screen_id, loadPublicTableName, loadpublicSQL, listcnt, theScreens, tier_assoc_group, grpcnt, qid)
                    ElseIf screenData.Tables("BASE").Rows(recnum).Item("screenname") = b19BNotesScreen And screensetname = "WKSHTB19" And screenData.Tables("BASE").Rows(recnum).Item("skipme") = False Then
                        Silver_Display_VBID_PARTC_Screens(recstoload.Tables("BASE").Rows(i).Item("pbp_vbid_group_id") & "", Nothing, Nothing, recstoload.Tables("BASE").Rows(i).Item("PBP_B19B_ADD_NMC_BENDESC_CATS") & "", "2", last_selected_screen_id, loadPublicTableName, loadpublicSQL, listcnt, theScreens, tier_assoc_group, grpcnt, qid)
                    End If

                Next

            Next

            recstoload.Dispose()

        Catch ex As Exception
            ' Screens added before the failure stay in theScreens; only the rest of this expansion
            ' is lost.
            MsgBox("Cannot load multiples:" & vbNewLine & ex.Message)
            If recstoload IsNot Nothing Then recstoload.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Discards the cached recordsets and reloads the one-to-one tables for the current key: PBP
    ''' always, then only the screenset's own table for STEP* sets in manual mode, otherwise the
    ''' tables listed by GetRecordSetsWithWhere. Returns False when any adapter fails to open,
    ''' leaving the tables opened before it in the collection.
    ''' </summary>
    Public Function Load_One_To_One_PublicRecordsets(manual As Boolean, screensetname As String) As Boolean

        Dim rstype As clsPublicRecordsets
        Dim saveSQL As Boolean
        Dim i As Integer
        Dim zSQL As String = Nothing
        Dim where As String
        Dim secondaryrecstoload As DataSet = Nothing

        Load_One_To_One_PublicRecordsets = True
        Try
            If ScreensetRecordSets Is Nothing Then
            Else
                Dim xConnection As System.Data.OleDb.OleDbConnection
                Dim xAdapter As System.Data.OleDb.OleDbDataAdapter
                Dim xCommand As System.Data.OleDb.OleDbCommand
                Dim xTable As DataTable
                ' Each entry's connection, adapter, command and table go to CloseAdapter through
                ' locals and are written back afterwards, so whatever CloseAdapter leaves in those
                ' variables is what the entry keeps.
                For i = 1 To ScreensetRecordSets.Count
                    xConnection = ScreensetRecordSets.Item(i).zobjConn
                    xAdapter = ScreensetRecordSets.Item(i).zobjAdapter
                    xCommand = ScreensetRecordSets.Item(i).zSQLCommand
                    xTable = ScreensetRecordSets.Item(i).zDataTable

                    Call Transaction.CloseAdapter(xConnection, xAdapter, xCommand, xTable)
                    ScreensetRecordSets.Item(i).zDataTable = xTable
                    ScreensetRecordSets.Item(i).zSQLCommand = xCommand
                    ScreensetRecordSets.Item(i).zobjAdapter = xAdapter
                    ScreensetRecordSets.Item(i).zobjConn = xConnection
                Next
                ScreensetRecordSets = Nothing
            End If
            ScreensetRecordSets = New Collection

            'First load the PBP record, if any screens use it
            rstype = New clsPublicRecordsets
            ' The stored where starts with " where ", the form SaveSQLToDatabase appends after its
            ' SET clause when these cached tables are saved.
            where = " where " & BuildKeyFieldWhereSQL(de_public.public_de_qid)
            zSQL = "select * from PBP" & where
            rstype.pcfile = "PBP"
            rstype.theSQL = zSQL
            rstype.where = where
            saveSQL = Transaction.OpenAdapter(de_public.public_de_dataconn, zSQL, rstype.zobjConn, rstype.zobjAdapter, rstype.zSQLCommand, rstype.zDataTable)
            If Not saveSQL Then
                Load_One_To_One_PublicRecordsets = False
                Exit Function
            End If
            ' Keyed by the trimmed, upper-cased table name, which is what Item("PBP"),
            ' Item("PBPMRX") and Contains(pcfile) elsewhere look up.
            ScreensetRecordSets.Add(rstype, UCase(Trim(rstype.pcfile)))

            'If we are to save all screens, then get ALL pcfiles in the screenset
            If manual Then
                'This sub-select retrieves all PCFILES that exist in PBCRS000 for the current QID; combines that list with
                '   PCFILES that are Foreign MedDetail tables - to ensure we get all PCFILES that should be in PBP09999
                If screensetname Like "STEP*" Then
                    'Load only the SCREENSET pcfile.  This is because on Step there are duplicate fieldnames throughout  
                    ' levels.  Since this data is held in cache, DEMI won't know what table a particular field out of cache belongs to
                    rstype = New clsPublicRecordsets
                    where = " where " & BuildKeyFieldWhereSQL(de_public.public_de_qid)
                    zSQL = "select * from " & screensetname & where
                    rstype.pcfile = screensetname
                    rstype.theSQL = zSQL
                    rstype.where = where
                    saveSQL = Transaction.OpenAdapter(de_public.public_de_dataconn, zSQL, rstype.zobjConn, rstype.zobjAdapter, rstype.zSQLCommand, rstype.zDataTable)
                    If Not saveSQL Then
                        Load_One_To_One_PublicRecordsets = False
                        Exit Function
                    End If
                    ScreensetRecordSets.Add(rstype, UCase(Trim(rstype.pcfile)))
                    rstype = Nothing
                    ' Returns before the general list, so a manual STEP* load caches only PBP and
                    ' the screenset table.
                    Exit Function

                Else
                    secondaryrecstoload = GetRecordSetsWithWhere("SCREENSETPCFILEALL", screensetname)     'LC3060_drug_price-b4.vb
                End If
            Else
                'If we load only screens that exist in the screenset, then we want only those pcfiles, plus PBP
                secondaryrecstoload = GetRecordSetsWithWhere("SCREENSETPCFILE", screensetname)     'LC3060_drug_price-b4.vb
            End If

            Dim drow As DataRow
            For i = 0 To secondaryrecstoload.Tables("BASE").Rows.Count - 1
                drow = secondaryrecstoload.Tables("BASE").Rows(i)
                ' Rows with an empty pcfile are skipped.
                If (drow.Item("pcfile") & "") <> Nothing Then
                    ' The first VBID table ends the loop, so every table listed after it is not
                    ' loaded either; those tables are opened separately through the VBID
                    ' connection.
                    If InStr(drow.Item("pcfile") & "", "VBID") > 0 Then
                        Exit For
                    End If
                    rstype = New clsPublicRecordsets
                    where = " where " & BuildKeyFieldWhereSQL(de_public.public_de_qid)
                    zSQL = "select * from " & drow.Item("pcfile") & where
                    rstype.pcfile = drow.Item("pcfile")
                    rstype.theSQL = zSQL
                    rstype.where = where
                    saveSQL = Transaction.OpenAdapter(de_public.public_de_dataconn, zSQL, rstype.zobjConn, rstype.zobjAdapter, rstype.zSQLCommand, rstype.zDataTable)
                    ' The first failing table stops the load and returns False; the tables opened
                    ' before it stay cached.
                    If Not saveSQL Then
                        Load_One_To_One_PublicRecordsets = False
                        Exit Function
                    End If
                    ScreensetRecordSets.Add(rstype, UCase(Trim(rstype.pcfile)))
                    rstype = Nothing
                End If

                drow = Nothing
            Next i

            secondaryrecstoload.Dispose()

        Catch ex As Exception
            MsgBox("Cannot load one-to-one public recordset:" & vbNewLine & ex.Message)
            If secondaryrecstoload IsNot Nothing Then secondaryrecstoload.Dispose()
            rstype = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Opens the single record of the selected multiple screen, using the table and query a
    ''' Silver_Display_* helper produced, and adds it to ScreensetRecordSets under the table name.
    ''' Returns False when the adapter cannot open.
    ''' </summary>
    Public Function Load_One_To_Many_PublicRecordsets(loadPublicTableName As String, loadPublicSQL As String) As Boolean

        Dim rstype As clsPublicRecordsets
        Dim zSQL As String
        Dim where As String
        Load_One_To_Many_PublicRecordsets = True

        Try
            'Setting the SQL for the multiple record
            rstype = New clsPublicRecordsets
            'LC4270 Begin
            zSQL = loadPublicSQL 'LC4679

            ' loadPublicSQL must contain WHERE: otherwise InStr gives 0, Mid rejects a start of 0
            ' and the Catch reports the error. Example: "select * from pbpc_pos where qid='Q1' and
            ' ..." gives " where qid='Q1' and ...".
            where = " " & Mid(zSQL, InStr(UCase(zSQL), "WHERE"), 999)
            rstype.pcfile = loadPublicTableName
            rstype.theSQL = zSQL
            rstype.where = where
            Dim bool As Boolean

            ' Same case-sensitive VBID test on the query text as the save routines use, so VBID
            ' tables open on the VBID connection.
            If loadPublicSQL.Contains("VBID") Then
                bool = Transaction.OpenAdapter(de_public.public_de_vbidconn, zSQL, rstype.zobjConn, rstype.zobjAdapter, rstype.zSQLCommand, rstype.zDataTable)

            Else
                bool = Transaction.OpenAdapter(de_public.public_de_dataconn, zSQL, rstype.zobjConn, rstype.zobjAdapter, rstype.zSQLCommand, rstype.zDataTable)
            End If
            If Not bool Then
                Load_One_To_Many_PublicRecordsets = False
                Exit Function
            End If
            ' A table already cached under this name, for example by the one-to-one load, makes
            ' Add fail; the Catch then shows its message and the record is not cached.
            ScreensetRecordSets.Add(rstype, UCase(Trim(rstype.pcfile)))
            rstype = Nothing

        Catch ex As Exception
            MsgBox("Cannot load multiple public recordset:" & vbNewLine & ex.Message)
            rstype = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Adds the step-up screens of one optional benefit: for each position in STEPUP_position_array
    ''' found in the option's benefit list, every screen defined for that category's table follows,
    ''' with id screenname_GROUP&lt;n&gt;. The selected copy sets de_public.stepup, loadpublicSQL,
    ''' loadPublicTableName and the override table.
    ''' </summary>
    Public Sub Silver_Display_StepupScreens(pbp_d_opt_identifier As String, PBP_D_OPT_OTHER_BENEFITS As String, last_selected_screen_id As String, ByRef loadPublicTableName As String, ByRef loadpublicSQL As String, ByRef listcnt As Integer, ByRef theScreens As Collection, grouplabel As String, grpcnt As Integer, qid As String)

        Dim where As String = Nothing
        Dim tablename As String
        Dim Category As String
        Dim SQLstring As String
        Dim SQL_order As String
        Dim i As Int16
        Dim j As Integer
        Dim screenSet As DataSet = Nothing
        Dim addon As clsScreens

        On Error GoTo L0

        ' A missing or empty benefit list adds nothing.
        If PBP_D_OPT_OTHER_BENEFITS = Nothing Or PBP_D_OPT_OTHER_BENEFITS & "" = Nothing Then
            Exit Sub
        End If

        For i = 0 To UBound(STEPUP_position_array)

            Category = GetStepUp_Category(STEPUP_position_array(i))
            tablename = GetStepUp_TableName(-1, Category)

            SQLstring = "select * from " & tablename & " where qid='" & qid & "' "
            SQLstring = SQLstring & " and pbp_d_opt_identifier='" & pbp_d_opt_identifier & "'"
            ' A category's screens are the dictionary rows whose screenset name equals the table
            ' name, in their stored order.
            SQL_order = "select * from screenlevel_xwalktest s where screensetname='" & tablename & "' order by s.order"

            ' Membership test with a leading ";" added: list "02;05;" and position "05" give
            ' ";02;05;", which contains ";05;". The last item is only found if the list ends with
            ' ";".
            If InStr(";" & PBP_D_OPT_OTHER_BENEFITS, ";" & STEPUP_position_array(i) & ";") > 0 Then

                ' Cached per table name, so repeated options and groups reuse the same screen
                ' definitions.
                If publicData.Contains(CacheLookup.LOADSPECIALSCREENS, tablename) Then        'LC2091soc-post
                    screenSet = publicData(CacheLookup.LOADSPECIALSCREENS)(tablename)
                Else
                    screenSet = OpenRecordset(SQL_order, PBPDictConn)
                    publicData.Add(screenSet, CacheLookup.LOADSPECIALSCREENS, tablename)
                End If
                For j = 0 To screenSet.Tables("BASE").Rows.Count - 1
                    listcnt = listcnt + 1
                    addon = New clsScreens
                    addon.notes_fieldname = screenSet.Tables("BASE").Rows(j).Item("notes_fieldname") & ""
                    addon.screenname = screenSet.Tables("BASE").Rows(j).Item("screenname")
                    If screenSet.Tables("BASE").Rows(j).Item("skipme") = True Then
                        addon.title = screenSet.Tables("BASE").Rows(j).Item("title") & grouplabel & CStr(grpcnt)
                    Else
                        addon.title = screenSet.Tables("BASE").Rows(j).Item("title") & " (" & CStr(grpcnt) & ")"

                    End If
                    addon.multiple = screenSet.Tables("BASE").Rows(j).Item("multiple")
                    addon.CustomDisplay = screenSet.Tables("BASE").Rows(j).Item("customdisplay")
                    addon.skipme = screenSet.Tables("BASE").Rows(j).Item("skipme")
                    addon.screenlevel = screenSet.Tables("BASE").Rows(j).Item("screenlevel")
                    addon.id = addon.screenname & "_GROUP" & grpcnt & ""
                    If addon.id = last_selected_screen_id Then
                        de_public.stepup = True
                        ' The load query selects by qid and option identifier only; every screen
                        ' of the category shares this query.
                        loadpublicSQL = SQLstring
                        loadPublicTableName = tablename
                        PublicDeclares.de_public.public_de_overridetable = loadPublicTableName
                    End If

                    'LC4162 Populate the appropriate values in addon
                    addon.tablename = tablename
                    addon.screensql = SQLstring
                    'Retrieve a WHERE clause stored in the screensql field, so that this code does not have to be duplicated everywhere.
                    ' This WHERE clause can be had by simply the substring from the WHERE clause to the beginning of any ORDER BY clause that may exist.
                    If InStr(UCase(addon.screensql), "WHERE") > 0 Then
                        where = Mid(addon.screensql, InStr(UCase(addon.screensql), "WHERE"), 9999)

                        ' If there is an ORDER BY; remove it and everything after it
                        If InStr(UCase(where), "ORDER BY") > 0 Then where = Mid(where, 1, InStr(UCase(where), "ORDER BY") - 1)
                    End If
                    where = where & " "    ' Add a purely cosmetic space to the beginning of the ORDER BY, to spruce it up a little. This causes no harm, since this string is used as the replacement for the TAG.

                    addon.where = where
                    addon.group_screenname = screenSet.Tables("BASE").Rows(j).Item("group_screenname") & ""
                    ' A duplicate id raises here and jumps to the handler, which ends the method
                    ' after the message, so later categories are not added.
                    theScreens.Add(addon, UCase(addon.id & ""))
                    addon = Nothing

                Next
            End If
        Next

        Exit Sub
L0:
        MsgBox("An error has occurred in Silver Stepup Loadscreen.  Please contact your System Administrator for assistance." & vbNewLine & vbNewLine & "Error: " & Err.Description & " (" & Err.Number & ")")
        If screenSet IsNot Nothing Then screenSet.Dispose()

    End Sub
    ''' <summary>
    ''' Adds the out-of-network screens of one optional benefit and one OON type (the caller passes
    ''' "1" or "2"). For each category in the list it may first create the missing pbpd_oon record,
    ''' then adds the OPTOON&lt;type&gt; screens that pass their CONDSCREEN tests, with id
    ''' screenname_GROUP&lt;n&gt;_&lt;type&gt;_&lt;category&gt;. The selected copy sets
    ''' de_public.stepup, the load SQL, the table and the override table.
    ''' </summary>
    Public Sub Silver_Display_OptOONScreens(ByVal pbp_d_opt_identifier As String, PBP_D_CATEGORYLIST_FIELD As String, PBP_D_OON_TYPE As String, last_selected_screen_id As String, ByRef loadPublicTableName As String, ByRef loadpublicSQL As String, ByRef listcnt As Integer, ByRef theScreens As Collection, grouplabel As String, grpcnt As Integer, qid As String)

        Dim tablename As String
        Dim Category As String
        Dim SQLstring As String
        Dim CategoryDescription As String = Nothing
        Dim SQL_order As String
        Dim i As Int16
        Dim j As Integer
        Dim screenSet As DataSet = Nothing
        Dim addon As clsScreens

        Dim CONDSCREENTAG As String, LeftHand As String, OK_1 As Boolean
        Dim OK_6 As Boolean, OK_7 As Boolean, OK_8 As Boolean
        Dim PlanType As String
        Dim NetworkFlag As String, benCov As String
        Dim mrxRecordset As DataRow

        On Error GoTo L0

        ' Requires the PBP recordset in the cache; without it the handler shows the error and no
        ' screens are added.
        mrxRecordset = ScreensetRecordSets.Item("PBP").zDataTable.rows(0)
        PlanType = mrxRecordset.Item("PBP_A_PLAN_TYPE") & ""
        NetworkFlag = mrxRecordset.Item("PBP_A_NETWORK_FLAG") & ""
        benCov = mrxRecordset.Item("PBP_A_BEN_COV") & ""
        ' A missing or empty category list adds nothing.
        If PBP_D_CATEGORYLIST_FIELD = Nothing Or PBP_D_CATEGORYLIST_FIELD & "" = Nothing Then
            Exit Sub
        End If

        For i = 0 To UBound(STEPUP_position_array)
            Category = GetStepUp_Category(STEPUP_position_array(i))
            ' The title array is read at the same index as STEPUP_position_array, so the two
            ' arrays must stay aligned.
            CategoryDescription = OPTOON_title_array(i)     'LC3239 CF - Display Service Category on separate line
            tablename = "pbpd_oon"
            SQLstring = "select * from pbpd_oon where qid='" & qid & "' "
            SQLstring = SQLstring & " and pbp_d_opt_OON_identifier='" & pbp_d_opt_identifier & "'"
            SQLstring = SQLstring & " and PBP_D_OPT_OON_TYPE_ID = '" & PBP_D_OON_TYPE & "'"
            ' Each category has its own record, selected by option identifier, OON type and
            ' category id.
            SQLstring = SQLstring & " and PBP_D_OPT_OON_CAT_ID = '" & STEPUP_position_array(i) & "'"
            SQL_order = "select * from screenlevel_xwalktest s where screensetname='" & "OPTOON" & PBP_D_OON_TYPE & "' order by s.order"

            ' Same ";"-wrapped membership test as the step-up screens; the nonzero InStr position
            ' stands for True.
            If InStr(";" & PBP_D_CATEGORYLIST_FIELD, ";" & STEPUP_position_array(i) & ";") Then
                ' The plan type is searched as a substring of the semicolon list; an empty plan
                ' type also passes, because InStr of an empty string returns 1.
                If InStr(";04;08;09;31;38;40;41;44;47;02", PlanType) > 0 And NetworkFlag <> "2" Then
                    ' The record is only created when OPTOONExists reports it missing, so repeated
                    ' loads do not add duplicates; the result of AddOptSupOON is not used.
                    If OPTOONExists(STEPUP_position_array(i), PBP_D_OON_TYPE, de_public.public_de_qid, pbp_d_opt_identifier) = False Then
                        If AddOptSupOON(STEPUP_position_array(i), PBP_D_OON_TYPE, de_public.public_de_qid, pbp_d_opt_identifier) = True Then
                        End If
                    End If
                End If
                ' Screen definitions are cached per OON type under "OPTOON", so types 1 and 2 keep
                ' separate lists.
                If publicData.Contains(CacheLookup.LOADSPECIALSCREENS, "OPTOON", PBP_D_OON_TYPE) Then        'LC2091-pre
                    screenSet = publicData(CacheLookup.LOADSPECIALSCREENS)("OPTOON")(PBP_D_OON_TYPE)
                Else
                    screenSet = OpenRecordset(SQL_order, PBPDictConn)
                    publicData.Add(screenSet, CacheLookup.LOADSPECIALSCREENS, "OPTOON", PBP_D_OON_TYPE)
                End If
                For j = 0 To screenSet.Tables("BASE").Rows.Count - 1
                    ' Here False means add the screen; rows without a CONDSCREEN tag are always
                    ' added.
                    OK_1 = False
                    If InStr(CStr(screenSet.Tables("BASE").Rows(j).Item("tag") & ""), "CONDSCREEN") > 0 Then  'LC5515
                        CONDSCREENTAG = screenSet.Tables("BASE").Rows(j).Item("tag")
                        'LC5445 Begin
                        'LC4926-begin
                        OK_6 = True
                        ' Unlike SilverLoadAllScreens, only membership in the braces list is
                        ' tested; the operator written in the tag is not read.
                        If InStr(CONDSCREENTAG, "PBP_A_PLAN_TYPE") > 0 Then
                            'LC6416_vbid_remove_ffs_mapd-begin
                            LeftHand = Mid(CONDSCREENTAG, InStr(CONDSCREENTAG & "", "{") + 1, 9999)
                            LeftHand = Mid(LeftHand, 1, InStr(LeftHand, "}") - 1) & ","
                            'LC6416_vbid_remove_ffs_mapd-end
                            If InStr(LeftHand, PlanType & ",") > 0 Then
                                OK_6 = True
                            Else
                                OK_6 = False
                            End If
                        End If

                        'LC4875
                        OK_7 = True
                        If InStr(CONDSCREENTAG, "PBP_A_NETWORK_FLAG") > 0 Then
                            OK_7 = False
                            If InStr(CONDSCREENTAG, "PBP_A_NETWORK_FLAG,<>,1") <> 0 Then
                                If NetworkFlag <> "1" Then
                                    OK_7 = True
                                End If
                            ElseIf InStr(CONDSCREENTAG, "PBP_A_NETWORK_FLAG,<>,2") <> 0 Then
                                If NetworkFlag <> "2" Then
                                    OK_7 = True
                                End If
                            End If
                        End If

                        'LC7943 Begin
                        OK_8 = True
                        If InStr(CONDSCREENTAG, "PBP_A_BEN_COV") > 0 Then
                            OK_8 = False
                            If InStr(CONDSCREENTAG, "PBP_A_BEN_COV,=,1") <> 0 Then
                                If benCov = "1" Then
                                    OK_8 = True
                                End If
                            ElseIf InStr(CONDSCREENTAG, "PBP_A_BEN_COV,=,2") <> 0 Then
                                If benCov = "2" Then
                                    OK_8 = True
                                End If
                            End If
                        End If
                        'LC4926-end

                        If OK_8 = True And OK_6 = True And OK_7 = True Then
                            OK_1 = False
                        Else
                            OK_1 = True
                        End If

                    End If 'LC5445 'End SNPSSS000

                    If OK_1 = False Then
                        listcnt = listcnt + 1
                        addon = New clsScreens
                        addon.notes_fieldname = screenSet.Tables("BASE").Rows(j).Item("notes_fieldname") & ""
                        addon.screenname = screenSet.Tables("BASE").Rows(j).Item("screenname")
                        If screenSet.Tables("BASE").Rows(j).Item("skipme") = True Then
                            addon.title = screenSet.Tables("BASE").Rows(j).Item("title") & grouplabel & CStr(grpcnt)
                        Else
                            ' Example: title "Cost", category description "Lab", group 2 gives
                            ' "Cost Lab #2", so each category's copy is distinct in the combo.
                            addon.title = screenSet.Tables("BASE").Rows(j).Item("title") & " " & CategoryDescription & " #" & CStr(grpcnt)  'LC3039 - RXTEAM - Support for multiple OPT OON services per category

                        End If
                        addon.multiple = screenSet.Tables("BASE").Rows(j).Item("multiple")
                        'LC3239 CF - Display Service Category on separate line

                        addon.CustomDisplay = screenSet.Tables("base").Rows(j).Item("customDisplay")
                        addon.skipme = screenSet.Tables("BASE").Rows(j).Item("skipme")
                        addon.screenlevel = screenSet.Tables("BASE").Rows(j).Item("screenlevel")
                        ' Including the OON type and category keeps type 1 and type 2 copies of
                        ' the same screen from colliding on the collection key.
                        addon.id = addon.screenname & "_GROUP" & grpcnt & "_" & PBP_D_OON_TYPE & "_" & Category & ""

                        If addon.id = last_selected_screen_id Then
                            de_public.stepup = True
                            loadpublicSQL = SQLstring
                            loadPublicTableName = tablename
                            PublicDeclares.de_public.public_de_overridetable = loadPublicTableName
                        End If

                        'populate addon fields here
                        addon.tablename = tablename
                        addon.screensql = SQLstring
                        addon.group_screenname = screenSet.Tables("BASE").Rows(j).Item("group_screenname") & ""
                        theScreens.Add(addon, UCase(addon.id & ""))
                        addon = Nothing
                    End If
                Next
            End If
        Next

        Exit Sub
L0:
        MsgBox("An error has occurred in Silver OptOON Loadscreen.  Please contact your System Administrator for assistance." & vbNewLine & vbNewLine & "Error: " & Err.Description & " (" & Err.Number & ")")
        If screenSet IsNot Nothing Then screenSet.Dispose()

    End Sub

    ''' <summary>
    ''' Adds the theater custom-display screens of MRXSS000 once each, not once per tier: the tier
    ''' query only proves that tiers exist. Each copy keeps the full tier list query in screensql
    ''' and its key column name in screensql2, and the selected copy loads that whole list.
    ''' </summary>
    Public Sub Silver_Display_RXCustomScreens(last_selected_screen_id As String, ByRef loadPublicTableName As String, ByRef loadpublicSQL As String, ByRef listcnt As Integer, qid As String, reccnt As Integer, ByRef theScreens As Collection, ByRef screenData As DataSet, screensetname As String)
        '
        'This sub will serve as the row parser to display all necessary RX screens
        '
        Dim drow As DataRow
        Dim where As String = Nothing
        Dim c As String
        Dim SQLstring As String
        Dim recstoload As DataSet = Nothing ' LC5991_vbid_mrx_1
        Dim recnum As Integer
        Dim MultipleNumber As Integer
        Dim addon As clsScreens
        Dim tablename As String = Nothing
        Dim theAppend As String = Nothing
        Dim revRecCntRequired As Boolean
        Dim MRX8000B1YNot As String, MRX8000B2YNot As String, MRX8000B4YNot As String, MRX8000B5YNot As String, MRX8000B6YNot As String, MRX8000B7YNot As String
        Dim CurrentPlanType As String

        Dim zSQL As String = ""
        Dim zSQL2 As String = ""

        Try
            MultipleNumber = reccnt
            c = screenData.Tables("BASE").Rows(reccnt).Item("screenname")

            If screensetname = "MRXSS000" Then    'Theaters
                'LC5124_vbid_rrr_pc-begin
                drow = ScreensetRecordSets.Item("PBP").zDataTable.rows(0)
                CurrentPlanType = drow.Item("PBP_A_PLAN_TYPE") & ""
                drow = ScreensetRecordSets.Item("PBPMRX").zDataTable.rows(0)
                'LC5124_vbid_rrr_pc-end
                MRX8000B1YNot = drow.Item("MRX_AE_CSTSHR_APPLY") & ""           'MBAS IIC
                MRX8000B2YNot = drow.Item("MRX_AE_OOPTCS_APPLY") & ""           'MBAS OOP
                'LC4292_vbid_xoc_1-begin
                MRX8000B4YNot = drow.Item("MRX_ALT_PRE_ICL_COST_SHARE") & ""    'VBID
                MRX8000B5YNot = drow.Item("MRX_ALT_CSTSHR_POST_OOPT") & ""      'VBID
                MRX8000B6YNot = drow.Item("MRX_ALT_CSTSHR_POST_OOPT_MMP") & ""  'VBID
                MRX8000B7YNot = drow.Item("MRX_ALT_PRE_ICL_COST_SHARE_MMP") & ""
                'LC4292_vbid_xoc_1 End

                If c = "acteq2" Then
                    revRecCntRequired = True
                    If MRX8000B1YNot <> Nothing Then
                        theAppend = "_ACT_ICL"
                        ' Unlike Silver_Display_MultipleScreens, the type literal is closed here
                        ' and the tier id comparison is left unquoted, ending in "MRX_TIER_ID = ".
                        SQLstring = "select * from PBPMRX_T where qid='" & qid & "' and MRX_TIER_TYPE_ID='" & 1 & "'"
                        zSQL = SQLstring & " order by val(MRX_TIER_ID)"
                        zSQL2 = "MRX_TIER_ID"
                        tablename = "PBPMRX_T"
                        SQLstring = SQLstring & " and MRX_TIER_ID = "
                    Else
                        Exit Sub
                    End If
                ElseIf c = "bscalt2" Then
                    revRecCntRequired = True
                    If MRX8000B4YNot <> Nothing Then
                        theAppend = "_ALT_ICL"
                        SQLstring = "select * from PBPMRX_T where qid='" & qid & "' and MRX_TIER_TYPE_ID='" & 1 & "'"
                        zSQL = SQLstring & " order by val(MRX_TIER_ID)"
                        SQLstring = SQLstring & " and MRX_TIER_ID = "
                        zSQL2 = "MRX_TIER_ID"
                        tablename = "PBPMRX_T"
                    Else
                        Exit Sub
                    End If
                ElseIf c = "bscalt2m" Then
                    revRecCntRequired = True
                    If MRX8000B7YNot <> Nothing Then
                        theAppend = "_ALT_ICLM"
                        SQLstring = "select * from PBPMRX_T where qid='" & qid & "' and MRX_TIER_TYPE_ID='" & 1 & "'"
                        zSQL = SQLstring & " order by val(MRX_TIER_ID)"
                        SQLstring = SQLstring & " and MRX_TIER_ID = "
                        zSQL2 = "MRX_TIER_ID"
                        tablename = "PBPMRX_T"
                    Else
                        Exit Sub
                    End If
                ElseIf c = "bscgap" Then
                    theAppend = "_GAP"
                    revRecCntRequired = True
                    SQLstring = "select * from PBPMRX_T where qid='" & qid & "' and MRX_TIER_TYPE_ID='" & 3 & "'"
                    zSQL = SQLstring & " order by val(MRX_TIER_ID)"
                    SQLstring = SQLstring & " and MRX_TIER_ID = "
                    zSQL2 = "MRX_TIER_ID"
                    tablename = "PBPMRX_T"
                ElseIf c = "altpoop" Then
                    revRecCntRequired = True
                    ' The non-MMP and MMP post-OOP screens exclude each other: altpoop needs a
                    ' plan type isMMP rejects, altpoopm one it accepts, besides their enabling
                    ' fields.
                    If Not isMMP(CurrentPlanType) And MRX8000B5YNot <> Nothing Then ' LC7319
                        theAppend = "_ALT_OOP"
                        SQLstring = "select * from PBPMRX_P where qid='" & qid & "' and MRX_TIER_POST_TYPE_ID='" & 2 & "'"
                        zSQL = SQLstring & " order by val(MRX_TIER_POST_ID)"
                        SQLstring = SQLstring & " and MRX_TIER_POST_ID = "
                        zSQL2 = "MRX_TIER_POST_ID"
                        tablename = "PBPMRX_P"
                    Else
                        Exit Sub
                    End If
                ElseIf c = "altpoopm" Then  'LC7319 
                    revRecCntRequired = True
                    If MRX8000B6YNot <> Nothing And isMMP(CurrentPlanType) Then
                        theAppend = "_ALT_OOPM"
                        SQLstring = "select * from PBPMRX_P where qid='" & qid & "' and MRX_TIER_POST_TYPE_ID='" & 2 & "'"
                        zSQL = SQLstring & " order by val(MRX_TIER_POST_ID)"
                        SQLstring = SQLstring & " and MRX_TIER_POST_ID = "
                        zSQL2 = "MRX_TIER_POST_ID"
                        tablename = "PBPMRX_P"
                    Else
                        Exit Sub
                    End If
                ElseIf c = "acteq3" Then
                    If MRX8000B2YNot <> Nothing Then
                        theAppend = "_ACT_OOP"
                        revRecCntRequired = True
                        SQLstring = "select * from PBPMRX_P where qid='" & qid & "' and MRX_TIER_POST_TYPE_ID='" & 2 & "'"
                        zSQL = SQLstring & " order by val(MRX_TIER_POST_ID)"
                        SQLstring = SQLstring & " and MRX_TIER_POST_ID = "
                        zSQL2 = "MRX_TIER_POST_ID"
                        tablename = "PBPMRX_P"
                    Else
                        Exit Sub
                    End If

                End If

            End If

            'End SNPSSS000
            If zSQL = Nothing Then
                Exit Sub
            End If

            ' Only the row count of this result is used; an empty tier list adds no screens.
            recstoload = OpenRecordset(zSQL, de_public.public_de_dataconn) 'LC5991_vbid_mrx_1

            If recstoload.Tables("BASE").Rows.Count = 0 Then
                recstoload.Dispose()
                Exit Sub
            End If

            For recnum = reccnt To screenData.Tables("BASE").Rows.Count - 1
                'In case there is duplicates of the tag
                'Make Sure this does not load duplicates into the collection level
                'LC8754
                If screenData.Tables("BASE").Rows(recnum).Item("multiple") = False Or screenData.Tables("BASE").Rows(recnum).Item("CustomDisplay") = False Then
                    reccnt = MultipleNumber
                    Exit For
                End If
                listcnt = listcnt + 1
                addon = New clsScreens
                addon.notes_fieldname = screenData.Tables("BASE").Rows(recnum).Item("notes_fieldname") & ""
                addon.screenname = screenData.Tables("BASE").Rows(recnum).Item("screenname")
                addon.title = screenData.Tables("BASE").Rows(recnum).Item("title")
                addon.multiple = screenData.Tables("BASE").Rows(recnum).Item("multiple")
                addon.skipme = screenData.Tables("BASE").Rows(recnum).Item("skipme")
                addon.screenlevel = screenData.Tables("BASE").Rows(recnum).Item("screenlevel")
                addon.CustomDisplay = screenData.Tables("BASE").Rows(recnum).Item("CustomDisplay")
                ' theAppend already begins with "_", so "bscgap" gives the id "bscgap__GAP" with a
                ' double underscore.
                addon.id = addon.screenname & "_" & theAppend

                If addon.id = last_selected_screen_id Then 'This is where users enter a screen
                    If revRecCntRequired Then de_public.tier = True
                    ' The selected custom screen loads every tier of the type, ordered by tier id,
                    ' instead of a single record.
                    loadpublicSQL = zSQL
                    loadPublicTableName = tablename
                End If
                addon.tablename = tablename
                addon.screensql = zSQL
                addon.screensql2 = zSQL2

                'Retrieve a WHERE clause stored in the screensql field, so that this code does not have to be duplicated everywhere.
                ' This WHERE clause can be had by simply the substring from the WHERE clause to the beginning of any ORDER BY clause that may exist.
                If InStr(UCase(addon.screensql), "WHERE") > 0 Then
                    ' The where text is cut from SQLstring, not from screensql, so it ends with
                    ' the open tier comparison: "where qid='Q1' and MRX_TIER_TYPE_ID='3' and
                    ' MRX_TIER_ID =  ".
                    where = Mid(SQLstring, InStr(UCase(SQLstring), "WHERE"), 9999)

                    ' If there is an ORDER BY; remove it and everything after it
                    If InStr(UCase(where), "ORDER BY") > 0 Then where = Mid(where, 1, InStr(UCase(where), "ORDER BY") - 1)
                End If
                where = where & " " ' Add a purely cosmetic space to the beginning of the ORDER BY, to spruce it up a little. This causes no harm, since this string is used as the replacement for the TAG.

                addon.where = where
                addon.group_screenname = screenData.Tables("BASE").Rows(reccnt).Item("group_screenname") & ""
                theScreens.Add(addon, UCase(addon.id & ""))
                addon = Nothing
            Next

            recstoload.Dispose()

        Catch ex As Exception
            MsgBox("Cannot load Custom RX Screens:" & vbNewLine & ex.Message)
            If recstoload IsNot Nothing Then recstoload.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Adds the VBID drug screens for each PBPMRX_VBID tier group and then ends the whole screen
    ''' load in SilverLoadAllScreens. Each group's MRX_TIER_PHASE says which of its OOP, ICL and GAP
    ''' screens apply; the rows from reccnt to the end of the definitions are walked in order and a
    ''' group of rows is added or skipped together. Copies get id
    ''' screenname_GROUP&lt;n&gt;&lt;suffix&gt;, and the selected one sets the load table and
    ''' single-record query.
    ''' </summary>
    Public Sub Silver_Display_VBID_RX_Screens(last_selected_screen_id As String, ByRef loadPublicTableName As String, ByRef loadpublicSQL As String, ByRef listcnt As Integer, qid As String, reccnt As Integer, ByRef theScreens As Collection, ByRef screenData As DataSet)
        'LC4443
        'Option A, LC4444
        'LC4445
        Dim where As String = Nothing
        Dim i As Integer
        Dim recstoload As DataSet = Nothing
        Dim VBID_MRX_ITEM_REC As DataSet = Nothing
        Dim recnum As Integer
        Dim addon As clsScreens
        Dim VBIDAppend As String = ""
        Dim grpcnt As Integer
        Dim zSQL As String = Nothing
        Dim zSQL2 As String = Nothing
        Dim zSQLGROUPNOTES As String = Nothing
        Dim zReattach1_1 As String = Nothing
        Dim group_screenname As String = Nothing
        Dim GroupOrder As String = Nothing

        Dim PBP_VBID_GROUP_ID As String = ""

        Try
            ' zSQL2 stays open for a group id and is rebuilt per screen group below;
            ' zSQLGROUPNOTES names the key column whose value closes it.
            zSQL2 = "select * from PBPMRX_VBID where qid='" & qid & "' "
            zSQL = zSQL2 & " order by val(MRX_TIER_GROUP_ID)"
            zSQLGROUPNOTES = "MRX_TIER_GROUP_ID"   'Column header for MRX_TIER_GROUP_ID
            zReattach1_1 = "PBPMRX_VBID"
            zSQL2 = zSQL2 & " and MRX_TIER_GROUP_ID='"

            If zSQL = Nothing Then Exit Sub

            'LC5445
            recstoload = OpenRecordset(zSQL, de_public.public_de_vbidconn)
            If recstoload.Tables("BASE").Rows.Count = 0 Then
                recstoload.Dispose()
                Exit Sub
            End If
            For i = 0 To recstoload.Tables("BASE").Rows.Count - 1

                ' The phase gets "000" appended so positions 1–3 always exist: characters 1, 2 and
                ' 3 switch the OOP, ICL and GAP screens. Example: phase "11" gives "11000", so OOP
                ' and ICL appear and GAP does not; an empty phase gives "000" and none do.
                PBP_VBID_GROUP_ID = recstoload.Tables(0).Rows(i).Item("MRX_TIER_PHASE") & "000" 'LC6465_vbid_display_group_sequence
                ' Groups are numbered 1, 2, 3 in MRX_TIER_GROUP_ID order, and the number appears
                ' in titles and ids.
                grpcnt += 1

                ' Unlike the other expansions, this walk does not stop at a non-multiple row; it
                ' runs to the last definition row.
                For recnum = reccnt To screenData.Tables("BASE").Rows.Count - 1
                    group_screenname = screenData.Tables("BASE").Rows(recnum).Item("group_screenname") & ""

                    'LC6407_vbid_sequencing 
                    If group_screenname <> GroupOrder Then

                        'In case there is duplicates of the tag
                        If screenData.Tables("BASE").Rows(recnum).Item("skipme") Then
                            Continue For
                        End If
                        ' Note screens always apply and load the group record itself from
                        ' PBPMRX_VBID.
                        If group_screenname = "vbidnote" Then
                            zSQL2 = "select * from PBPMRX_VBID where qid='" & qid & "' "
                            zReattach1_1 = "PBPMRX_VBID"
                            zSQL2 = zSQL2 & " and MRX_TIER_GROUP_ID='"
                            VBIDAppend = ""
                        ElseIf group_screenname = "vbidicl" Then
                            If Mid(PBP_VBID_GROUP_ID, 2, 1) = "1" Then
                                VBIDAppend = "_ICL"
                                zSQL = "select * from PBPMRX_T_VBID where qid='" & qid & "' and MRX_TIER_TYPE_ID='" & 1 & "' and MRX_TIER_GROUP_ID='"
                                zSQL2 = "select * from PBPMRX_VBID where qid='" & qid & "' and MRX_TIER_GROUP_ID='"
                                zReattach1_1 = "PBPMRX_VBID"  '_T_VBID, MRX_TIER_GROUP_ID
                                ' The item rows of this group are kept in VBID_MRX_ITEM_REC; the
                                ' later vbid_icl, vbid_gap and vbid_oop rows are skipped when this
                                ' result is empty.
                                VBID_MRX_ITEM_REC = OpenRecordset(zSQL & recstoload.Tables(0).Rows(i).Item("MRX_TIER_GROUP_ID") & "'", VBIDDataConn)
                            Else
                                Continue For
                            End If
                        ElseIf group_screenname = "vbidgap" Then
                            If Mid(PBP_VBID_GROUP_ID, 3, 1) = "1" Then
                                VBIDAppend = "_GAP"
                                zSQL = "select * from PBPMRX_T_VBID where qid='" & qid & "' and MRX_TIER_TYPE_ID='" & 3 & "' and MRX_TIER_GROUP_ID='"
                                zSQL2 = "select * from PBPMRX_VBID where qid='" & qid & "' and MRX_TIER_GROUP_ID='"
                                zReattach1_1 = "PBPMRX_VBID"
                                VBID_MRX_ITEM_REC = OpenRecordset(zSQL & recstoload.Tables(0).Rows(i).Item("MRX_TIER_GROUP_ID") & "'", VBIDDataConn)
                            Else
                                Continue For
                            End If
                        ElseIf group_screenname = "vbidoop" Then
                            If Mid(PBP_VBID_GROUP_ID, 1, 1) = "1" Then
                                VBIDAppend = "_OOP"
                                zSQL = "select * from PBPMRX_P_VBID where qid='" & qid & "' and MRX_TIER_POST_TYPE_ID='" & 2 & "' and MRX_TIER_GROUP_ID='"
                                zSQL2 = "select * from PBPMRX_VBID where qid='" & qid & "' and MRX_TIER_GROUP_ID='"
                                zReattach1_1 = "PBPMRX_VBID"
                                VBID_MRX_ITEM_REC = OpenRecordset(zSQL & recstoload.Tables(0).Rows(i).Item("MRX_TIER_GROUP_ID") & "'", VBIDDataConn)
                            Else
                                Continue For
                            End If
                        Else
                            ' These detail groups load from the tier tables instead of the group
                            ' table, but are still selected by the group id.
                            If group_screenname = "vbid_icl" Then
                                If Mid(PBP_VBID_GROUP_ID, 2, 1) = "1" Then
                                    VBIDAppend = "_ICL"
                                    zSQL2 = "select * from PBPMRX_T_VBID where qid='" & qid & "' and MRX_TIER_TYPE_ID='" & 1 & "'"
                                    zSQL2 = zSQL2 & " and MRX_TIER_GROUP_ID='"
                                    zReattach1_1 = "PBPMRX_T_VBID"
                                Else
                                    Continue For
                                End If
                            ElseIf group_screenname = "vbid_gap" Then
                                If Mid(PBP_VBID_GROUP_ID, 3, 1) = "1" Then
                                    VBIDAppend = "_GAP"
                                    zSQL2 = "select * from PBPMRX_T_VBID where qid='" & qid & "' and MRX_TIER_TYPE_ID='" & 3 & "'"
                                    zSQL2 = zSQL2 & " and MRX_TIER_GROUP_ID='"
                                    zReattach1_1 = "PBPMRX_T_VBID"
                                Else
                                    Continue For
                                End If
                            ElseIf group_screenname = "vbid_oop" Then
                                If Mid(PBP_VBID_GROUP_ID, 1, 1) = "1" Then
                                    VBIDAppend = "_OOP"
                                    zSQL2 = "select * from PBPMRX_P_VBID where qid='" & qid & "' and MRX_TIER_POST_TYPE_ID='" & 2 & "'"
                                    zSQL2 = zSQL2 & " and MRX_TIER_GROUP_ID='"
                                    zReattach1_1 = "PBPMRX_P_VBID"
                                Else
                                    Continue For
                                End If
                            End If

                            If VBID_MRX_ITEM_REC IsNot Nothing AndAlso VBID_MRX_ITEM_REC.Tables(0).Rows.Count = 0 Then
                                Continue For
                            End If
                        End If
                    ElseIf VBID_MRX_ITEM_REC IsNot Nothing AndAlso VBID_MRX_ITEM_REC.Tables(0).Rows.Count = 0 Then
                        Continue For
                    End If
                    'End LC6407_vbid_sequencing

                    listcnt = listcnt + 1
                    addon = New clsScreens
                    addon.notes_fieldname = screenData.Tables("BASE").Rows(recnum).Item("notes_fieldname") & ""
                    addon.screenname = screenData.Tables("BASE").Rows(recnum).Item("screenname")

                    addon.title = screenData.Tables("BASE").Rows(recnum).Item("title") & " (" & CStr(grpcnt) & ")"

                    addon.multiple = screenData.Tables("BASE").Rows(recnum).Item("multiple")
                    addon.CustomDisplay = screenData.Tables("BASE").Rows(recnum).Item("CustomDisplay")  'LC4427 - RRR - Custom screen
                    addon.skipme = screenData.Tables("BASE").Rows(recnum).Item("skipme")
                    addon.screenlevel = screenData.Tables("BASE").Rows(recnum).Item("screenlevel")
                    addon.id = addon.screenname & "_GROUP" & CStr(grpcnt) & VBIDAppend & ""
                    ' The tier flag is set whenever the selected id mentions VBID in any case,
                    ' even when no copy here matches it.
                    If UCase(last_selected_screen_id).Contains("VBID") Then
                        de_public.tier = True
                    End If

                    If addon.id = last_selected_screen_id Then 'This is where users enter a screen

                        ' The load query uses the record's own MRX_TIER_GROUP_ID, as screensql
                        ' below does, so the selected screen loads its own group record.
                        loadpublicSQL = zSQL2 & recstoload.Tables("BASE").Rows(i).Item(zSQLGROUPNOTES) & "'"

                        loadPublicTableName = zReattach1_1
                    End If
                    addon.tablename = zReattach1_1
                    ' Each copy's screensql selects its own group's record, so copies differ only
                    ' by group id.
                    addon.screensql = zSQL2 & recstoload.Tables("BASE").Rows(i).Item(zSQLGROUPNOTES) & "'"
                    'Retrieve a WHERE clause stored in the screensql field, so that this code does not have to be duplicated everywhere.
                    ' This WHERE clause can be had by simply the substring from the WHERE clause to the beginning of any ORDER BY clause that may exist.
                    If InStr(UCase(addon.screensql), "WHERE") > 0 Then
                        where = Mid(addon.screensql, InStr(UCase(addon.screensql), "WHERE"), 9999)

                        ' If there is an ORDER BY; remove it and everything after it
                        If InStr(UCase(where), "ORDER BY") > 0 Then where = Mid(where, 1, InStr(UCase(where), "ORDER BY") - 1)
                    End If
                    where = where & " "    ' Add a purely cosmetic space to the beginning of the ORDER BY, to spruce it up a little. This causes no harm, since this string is used as the replacement for the TAG.

                    addon.where = where
                    addon.group_screenname = screenData.Tables("BASE").Rows(recnum).Item("group_screenname") & ""
                    theScreens.Add(addon, UCase(addon.id & ""))
                    addon = Nothing
                    GroupOrder = screenData.Tables("BASE").Rows(recnum).Item("group_screenname") & ""     'LC6407_vbid_sequencing

                Next

                ' Reset per group, so one group's empty item list does not suppress the next
                ' group's detail screens.
                VBID_MRX_ITEM_REC = Nothing
            Next
            recstoload.Dispose()

        Catch ex As Exception
            MsgBox("Cannot load multiples:" & vbNewLine & ex.Message)
            If recstoload IsNot Nothing Then recstoload.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Adds the Part C screens of one VBID group after its B19 notes screen. Category19AB "1"
    ''' collects which of "1a", "1b" and "2" appear in either 19A list, and "2" uses the 19B list as
    ''' given. For each position in VBID_position_array found there, GetVBID_TableInfo gives the
    ''' table, screenset and group name, and every matching screen definition is added with id
    ''' screenname + suffix + _GROUP&lt;n&gt;. The selected copy sets de_public.vbidPartC and the
    ''' override table, set and SQL.
    ''' </summary>
    Public Sub Silver_Display_VBID_PARTC_Screens(PBP_VBID_GROUP_ID As String, PBP_B19A_RED_MC_BENDESC_CATS As String, PBP_B19A_RED_NMC_BENDESC_CATS As String, PBP_B19B_ADD_NMC_BENDESC_CATS As String, Category19AB As String, last_selected_screen_id As String, ByRef loadPublicTableName As String, ByRef loadpublicSQL As String, ByRef listcnt As Integer, ByRef theScreens As Collection, grouplabel As String, grpcnt As Integer, qid As String)
        'This data source for Part C depends on where the user is coming from.  Use Public_de_overrideTable and Tag overrideTable
        'Options are:
        '   PBPB14_2_VBID
        '   PBPB14_3_VBID
        '   PBPB14_4_VBID
        '   PBPB14_5_VBID
        'However, the overriding factor is The Group Screen.
        '   The way to identify it is to look at item.mid
        '   The supported groups are:
        '       1a
        '       1b
        '       2
        '       3
        '       4
        '       5
        'The tier group is based upon the response on the OSB screens (stuffed into Interceptor)
        'The Part A load screens will look at these fields for the "1a", to determine if the users clicked on:
        '   PBP_B19A_RED_MC_BENDESC_CATS - MC PARTC Category
        '   PBP_B19A_RED_NMC_BENDESC_CATS - NonMC PARTC Category
        '   PBP_B19B_ADD_NMC_BENDESC_CATS - Nonh-MC PartC Category

        Dim where As String = Nothing
        Dim Category As String
        Dim SQLstring As String
        Dim SQL_order As String
        Dim i As Int16
        Dim j As Integer
        Dim screenSet As DataSet = Nothing
        Dim addon As clsScreens

        Dim PartC_Category_19 As String = Nothing
        Dim Category_define As String = Nothing
        Dim sql_groupname As String = Nothing
        Dim tablecol As String = Nothing
        Dim screen_suffix As String = Nothing
        Dim cmp_tag As String
        Dim save_VBID_PARTC_tag As String

        On Error GoTo L0

        ' And binds tighter than Or: the method exits when category "1" has both 19A lists empty,
        ' or category "2" has an empty 19B list.
        If Category19AB = "1" And PBP_B19A_RED_MC_BENDESC_CATS & "" = Nothing And PBP_B19A_RED_NMC_BENDESC_CATS & "" = Nothing Or _
            Category19AB = "2" And PBP_B19B_ADD_NMC_BENDESC_CATS & "" = Nothing Then
            Exit Sub
        End If

        If Category19AB = "1" Then
            ' Example: MC list "1a;2;" and an empty NMC list give "1a;2;", so only positions "1a"
            ' and "2" are expanded.
            If InStr(";" & PBP_B19A_RED_MC_BENDESC_CATS, ";" & "1a" & ";") > 0 Or InStr(";" & PBP_B19A_RED_NMC_BENDESC_CATS, ";" & "1a" & ";") > 0 Then
                PartC_Category_19 = "1a" & ";"
            End If
            If InStr(";" & PBP_B19A_RED_MC_BENDESC_CATS, ";" & "1b" & ";") > 0 Or InStr(";" & PBP_B19A_RED_NMC_BENDESC_CATS, ";" & "1b" & ";") > 0 Then
                PartC_Category_19 = PartC_Category_19 & "1b" & ";"
            End If
            If InStr(";" & PBP_B19A_RED_MC_BENDESC_CATS, ";" & "2" & ";") > 0 Or InStr(";" & PBP_B19A_RED_NMC_BENDESC_CATS, ";" & "2" & ";") > 0 Then
                PartC_Category_19 = PartC_Category_19 & "2" & ";"
            End If
            ' Category "1" lists holding none of "1a", "1b" or "2" add nothing.
            If PartC_Category_19 = Nothing Then
                Exit Sub
            End If
            screen_suffix = "_VBID19A"
        Else
            PartC_Category_19 = PBP_B19B_ADD_NMC_BENDESC_CATS
            screen_suffix = "_VBID19B"
        End If

        For i = 0 To UBound(VBID_position_array)  '3
            Category_define = Nothing
            sql_groupname = Nothing
            tablecol = Nothing

            Category = GetVBIDPartC_Category(VBID_position_array(i))
            GetVBID_TableInfo(-1, Category, Category19AB, Category_define, sql_groupname, tablecol)
            ' The table info may name several ";"-separated tables; the full text is kept for
            ' de_public.public_de_overridetable_set and only the first name is queried.
            save_VBID_PARTC_tag = Category_define
            If InStr(Category_define, ";") > 0 Then
                Dim partC_category2() As String
                partC_category2 = Category_define.Split(";")
                Category_define = partC_category2(0)
            End If
            SQLstring = "select * from " & Category_define & " where qid='" & qid & "' "
            SQLstring = SQLstring & " and pbp_vbid_group_id='" & PBP_VBID_GROUP_ID & "'"
            ' cmp_tag keeps the query built from the first table, so screensql is unaffected by
            ' the rewrite below for the selected screen.
            cmp_tag = SQLstring

            SQL_order = "select * from screenlevel_xwalktest s where screensetname='" & sql_groupname & "'"
            ' When the table info gives a group name, only that group's rows of the screenset are
            ' used.
            If tablecol <> Nothing Then
                SQL_order = SQL_order & " and group_screenname='" & tablecol & "' "
            End If
            SQL_order = SQL_order & " order by s.order"

            'End LC4487_vbid_4

            If InStr(";" & PartC_Category_19, ";" & VBID_position_array(i) & ";") > 0 Then

                ' These definitions are not cached, so every group and category queries the
                ' dictionary again.
                screenSet = OpenRecordset(SQL_order, PBPDictConn)
                For j = 0 To screenSet.Tables("BASE").Rows.Count - 1
                    Dim gTagCmp As String = Nothing
                    listcnt = listcnt + 1
                    gTagCmp = screenSet.Tables("BASE").Rows(j).Item("tag") & "" 'LC5962_vbid_ei
                    addon = New clsScreens
                    addon.notes_fieldname = screenSet.Tables("BASE").Rows(j).Item("notes_fieldname") & ""
                    addon.screenname = screenSet.Tables("BASE").Rows(j).Item("screenname")
                    If screenSet.Tables("BASE").Rows(j).Item("skipme") = True Then
                        addon.title = screenSet.Tables("BASE").Rows(j).Item("title") & grouplabel & CStr(grpcnt)
                    Else
                        addon.title = screenSet.Tables("BASE").Rows(j).Item("title") & " (" & CStr(grpcnt) & ")"
                    End If
                    addon.multiple = screenSet.Tables("BASE").Rows(j).Item("multiple")
                    addon.CustomDisplay = screenSet.Tables("BASE").Rows(j).Item("customdisplay")  'LC4427 - RRR 
                    addon.skipme = screenSet.Tables("BASE").Rows(j).Item("skipme")
                    addon.screenlevel = screenSet.Tables("BASE").Rows(j).Item("screenlevel")
                    addon.id = addon.screenname & screen_suffix & "_GROUP" & grpcnt & ""
                    ''LC4391_vbid_load_m_a_i
                    'End LC4499_vbid_save_part_b2
                    If addon.id = last_selected_screen_id Then
                        de_public.vbidPartC = True

                        ' VBID_19A - special case - If tier 2 (tier list 2) = 2 then the load screen +1 = 15 should be load screen +2 = 16 

                        If Category_define = "PBPB14_2_VBID" And InStr(UCase(gTagCmp), UCase(Category_define)) <= 0 Then       'LC5962_vbid_ei - If the current tag stored in SCR_SCR_LOADY is NOT b19_a_b10
                            Category_define = "PBPB14_3_VBID"
                            SQLstring = "select * from " & Category_define & " where qid='" & qid & "' "
                            SQLstring = SQLstring & " and pbp_vbid_group_id='" & PBP_VBID_GROUP_ID & "'"

                        End If
                        loadpublicSQL = SQLstring
                        loadPublicTableName = Category_define
                        de_public.public_de_overridetable = loadPublicTableName     'LC4536_vbid_hunt
                        'LC4910_vbid_consolidated
                        de_public.public_de_overridetable_set = save_VBID_PARTC_tag
                        de_public.public_de_overridetable_sql = SQLstring
                    End If
                    addon.tablename = Category_define
                    addon.screensql = cmp_tag
                    If InStr(UCase(addon.screensql), "WHERE") > 0 Then
                        where = Mid(addon.screensql, InStr(UCase(addon.screensql), "WHERE"), 9999)
                        If InStr(UCase(where), "ORDER BY") > 0 Then where = Mid(where, 1, InStr(UCase(where), "ORDER BY") - 1)
                    End If
                    where = where & " "    ' Add a purely cosmetic space to the beginning of the ORDER BY, to spruce it up a little. This causes no harm, since this string is used as the replacement for the TAG.
                    addon.where = where
                    addon.group_screenname = screenSet.Tables("BASE").Rows(j).Item("group_screenname") & ""
                    theScreens.Add(addon, UCase(addon.id & ""))
                    addon = Nothing
                Next
            End If
            ' For category "1" only the first four positions (indexes 0 to 3) are examined;
            ' category "2" runs to the end of VBID_position_array.
            If i = 3 And Category19AB = "1" Then
                Exit Sub
            End If
        Next
        Exit Sub
L0:
        MsgBox("An error has occurred in Silver VBID PARTC Loadscreen.  Please contact your System Administrator for assistance." & vbNewLine & vbNewLine & "Error: " & Err.Description & " (" & Err.Number & ")")
        If screenSet IsNot Nothing Then screenSet.Dispose()


    End Sub

    ''' <summary>
    ''' Chooses the B19 table from a screen name or id by substring, with a trailing underscore so
    ''' "b19_a_b1_" style names are not mistaken for b10–b21. Example: "b19_a_b21_GROUP3" contains
    ''' "b19_a_b21_" and gives PBPB19_3_VBID; an empty or unlisted name gives PBPB19_VBID.
    ''' </summary>
    Private Function GetVbidScreenTable(screenname As String) As String
        If InStr(screenname, "b19_a_b10_") > 0 Or InStr(screenname, "b19_a_b11_") > 0 Or InStr(screenname, "b19_a_b12_") > 0 Or InStr(screenname, "b19_a_b13_") > 0 Or InStr(screenname, "b19_a_b14_") > 0 Or InStr(screenname, "b19_a_b15_") > 0 Then
            Return "PBPB19_2_VBID"
        ElseIf InStr(screenname, "b19_a_b16_") > 0 Or InStr(screenname, "b19_a_b17_") > 0 Or InStr(screenname, "b19_a_b18_") > 0 Or InStr(screenname, "b19_a_b19_") > 0 Or InStr(screenname, "b19_a_b20_") > 0 Or InStr(screenname, "b19_a_b21_") > 0 Then
            Return "PBPB19_3_VBID"
        Else
            Return "PBPB19_VBID"
        End If
    End Function


    ''' <summary>
    ''' Decides whether a screen tagged VBID_UF_FLAG_* is shown for one B19 group record. It needs
    ''' the PBPB19 recordset cached, and takes four flags from SetB19TypeBools plus a fifth derived
    ''' here. Package type comes from the record's 19A column if present, otherwise its 19B column,
    ''' otherwise "0". Flags A and D pass on their own, B, C and F need package types 1, 2 and 3.
    ''' Flag E passes only when exactly one of Status_60 and (Status_87 or Status_105) holds, for an
    ''' MMP plan with package type 2 or 3.
    ''' </summary>
    Private Function CustomVBIDStateScreenLogic(tag As String, groupData As DataRow) As Boolean
        'LC6696
        Dim Status_60, Status_87, Status_75, Status_100, Status_105 As Boolean
        ' Without the PBPB19 recordset cached, every tagged screen is rejected.
        If ScreensetRecordSets.Contains("PBPB19") Then
            Call SetB19TypeBools(Status_60, Status_87, Status_75, Status_100)

            Dim PackageType As String = "0"
            If groupData.Table.Columns.Contains(eVar(v.PBP_B19A_PACKAGE_TYPE)) Then
                PackageType = groupData(eVar(v.PBP_B19A_PACKAGE_TYPE)).ToString
                ' Status_105 follows Status_75 for 19A records and Status_100 for 19B records.
                If Status_75 Then
                    Status_105 = True
                End If
            ElseIf groupData.Table.Columns.Contains(eVar(v.PBP_B19B_PACKAGE_TYPE)) Then
                PackageType = groupData(eVar(v.PBP_B19B_PACKAGE_TYPE)).ToString
                If Status_100 Then
                    Status_105 = True
                End If
            End If

            If Status_60 And (Status_87 Or Status_105) Then
                If tag.Contains("VBID_UF_FLAG_A") Then
                    Return True
                ElseIf PackageType = "1" AndAlso tag.Contains("VBID_UF_FLAG_B") Then
                    Return True
                ElseIf PackageType = "2" AndAlso tag.Contains("VBID_UF_FLAG_C") Then
                    Return True
                ElseIf PackageType = "3" AndAlso tag.Contains("VBID_UF_FLAG_F") Then
                    Return True
                ElseIf tag.Contains("VBID_UF_FLAG_D") Then
                    Return True
                Else
                    Return False
                End If
            ElseIf Status_60 Xor (Status_87 Or Status_105) Then

                If tag.Contains("VBID_UF_FLAG_A") Then
                    Return True
                ElseIf PackageType = "1" AndAlso tag.Contains("VBID_UF_FLAG_B") Then
                    Return True
                ElseIf PackageType = "2" AndAlso tag.Contains("VBID_UF_FLAG_C") Then
                    Return True
                ElseIf PackageType = "3" AndAlso tag.Contains("VBID_UF_FLAG_F") Then
                    Return True
                ElseIf tag.Contains("VBID_UF_FLAG_D") Then
                    Return True
                ElseIf isMMP(de_public.plan_type) AndAlso (PackageType = "2" Or PackageType = "3") AndAlso tag.Contains("VBID_UF_FLAG_E") Then
                    Return True
                Else
                    Return False
                End If
            End If


        End If
        ' Also reached when neither Status_60 nor (Status_87 or Status_105) holds, so no tagged
        ' screen is shown then.
        Return False
    End Function

End Module
