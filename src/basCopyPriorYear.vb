''' <summary>
''' Copies one plan's data from a prior-year database into a current-year plan. The list loaders
''' fill list views and parallel list boxes so the user can pick a prior plan and a matching current
''' plan. CopyPriorYear then resets the shared vbidArr flags and runs ValidateCopy, which also fills
''' currentStatuses and priorStatuses. After two confirmations it marks the target in use and copies
''' the sections A to RX in a fixed order through UpdateTable, UpdateTable_Multiples and
''' DropInsertTable. Field rules from PRIOR_YEAR_COPY_LOOKUP steer each copy, and flags set while
''' copying B19 and Rx decide which VBID tables follow.
''' </summary>
Module basCopyPriorYear

    ''' <summary>
    ''' This module only reads it, appending it to each "Cannot read" message shown after a
    ''' recordset comes back as Nothing.
    ''' </summary>
    Public pubrecseterror As String
    ''' <summary>
    ''' Evaluates to "2021": Val("2022") gives 2022, and 2022 minus 1 is 2021. The text goes into
    ''' history entries and is used to turn the prior PBP file name into the prior VBID file name,
    ''' so it must match the year in priorConn's file name.
    ''' </summary>
    Public pubprior As String = (Val("2022") - 1).ToString
    ''' <summary>
    ''' Year text written as the destination year in the copy history entry.
    ''' </summary>
    Public pubcurrent As String = "2022"

    ''' <summary>
    ''' Wording for the source year in user messages; with pubcurrenttext it labels each side of a
    ''' mismatch in ValidateCopy.
    ''' </summary>
    Private pubpriortext As String = "Previous year"
    Private pubcurrenttext As String = "Current year"
    ''' <summary>
    ''' Shared VBID switches. CopyPriorYear creates them with the five keys isToVbid, isFromVbid,
    ''' do19a, do19b and doRx, all False. ValidateCopy sets the first two from the plans' VBID
    ''' indicators, and UpdateTable sets the do flags while scanning prior rows. The dictionary must
    ''' exist before ValidateCopy or UpdateTable runs, because both index it directly.
    ''' </summary>
    Public vbidArr As Dictionary(Of String, Boolean)
    ''' <summary>
    ''' Each column of the target plan's PBP row whose name contains STATUS, mapped to its text
    ''' value. ValidateCopy fills it and StatusArray reads it as the current-year side.
    ''' </summary>
    Public currentStatuses As Dictionary(Of String, String)
    ''' <summary>
    ''' Same capture as currentStatuses, but taken from the source plan's PBP row in the prior
    ''' database.
    ''' </summary>
    Public priorStatuses As Dictionary(Of String, String)


    ''' <summary>
    ''' Switches the list to detail view and adds the four columns #, Plan, Status and Name, in the
    ''' order LoadPriorYearPlans fills them; any error is swallowed. Nothing is cleared first, so
    ''' calling it twice on one list adds a second set of columns.
    ''' </summary>
    Public Sub LoadPriorHeader(ByVal listplan As System.Windows.Forms.ListView)

        Try
            listplan.View = System.Windows.Forms.View.Details

            listplan.Columns.Add("#", 20, System.Windows.Forms.HorizontalAlignment.Left)
            listplan.Columns.Add("Plan", 85, System.Windows.Forms.HorizontalAlignment.Left)
            listplan.Columns.Add("Status", 80, System.Windows.Forms.HorizontalAlignment.Left)
            listplan.Columns.Add("Name", 155, System.Windows.Forms.HorizontalAlignment.Left)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same four columns as LoadPriorHeader, with the Name column 170 wide instead of 155;
    ''' ResizeListView later resizes every column to its header.
    ''' </summary>
    Public Sub LoadCurrentHeader(ByVal listplan As System.Windows.Forms.ListView)

        Try
            listplan.View = System.Windows.Forms.View.Details

            listplan.Columns.Add("#", 20, System.Windows.Forms.HorizontalAlignment.Left)
            listplan.Columns.Add("Plan", 85, System.Windows.Forms.HorizontalAlignment.Left)
            listplan.Columns.Add("Status", 80, System.Windows.Forms.HorizontalAlignment.Left)
            listplan.Columns.Add("Name", 170, System.Windows.Forms.HorizontalAlignment.Left)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Lists every plan in the prior-year PBP table, ordered by qid. It fills three list boxes on
    ''' the same pass, so entry n of lstqid, lstorgtype and lstplantype describes list row n. The
    ''' org type and plan type kept here are the values a caller can hand to LoadCurrentYearPlans to
    ''' find matching current plans. When the table cannot be read, a message is shown and the
    ''' controls stay cleared.
    ''' </summary>
    Public Sub LoadPriorYearPlans(ByVal listplan As System.Windows.Forms.ListView, ByVal lstqid As ListBox, ByVal lstorgtype As ListBox, ByVal lstplantype As ListBox, priorConn As String)

        Dim rs As DataSet = Nothing
        Dim locsql As String = Nothing
        Dim i As Integer, locqid As String, locstate As String = "", loccounty As String
        Dim locstatus As String = "", loccontract As String, locname As String
        Try
            'added order by for user convenience (to have a more uniform list of plans)
            listplan.Items.Clear()
            lstorgtype.Items.Clear()
            lstplantype.Items.Clear()
            lstqid.Items.Clear()
            ' select * is used because the loop reads status_a, pbp_a_plan_name, qid,
            ' pbp_a_org_type and pbp_a_plan_type from each row.
            locsql = locsql & "select * from PBP "
            locsql = locsql & " order by qid"

            ' Rows come back in a table named BASE; every query result in this module is read
            ' through that table name.
            rs = Transaction.OpenRecordsetNew(locsql, priorConn)

            ' A Nothing dataset means the query could not run, so the sub leaves with the controls
            ' already cleared.
            If rs Is Nothing Then Share.MsgBox("Cannot read prior years data:" & pubrecseterror) : Exit Sub

            If rs.Tables("BASE").Rows.Count > 0 Then

                For i = 0 To rs.Tables("BASE").Rows.Count - 1 Step 1
                    With rs.Tables("BASE")
                        ' Get_Status_A turns status codes 1 to 4 into text. Any other code gives
                        ' Nothing, which shows as an empty cell.
                        locstatus = Get_Status_A("" & .Rows(i).Item("status_a"))
                        locname = "" & .Rows(i).Item("pbp_a_plan_name")
                        locqid = "" & .Rows(i).Item("qid")
                        ' The qid is shown split 5-3-3, so ABCDE123456 displays as ABCDE-123-456,
                        ' the same form FormatQID builds. A shorter qid gives shorter or empty
                        ' parts instead of an error, because Mid returns only the characters that
                        ' exist.
                        locstate = Mid(locqid, 1, 5)
                        loccounty = Mid(locqid, 6, 3)
                        loccontract = Mid(locqid, 9, 3)
                        ' The row text is the 1-based position and the image index is the 0-based
                        ' row number. The three sub items follow the header order Plan, Status,
                        ' Name.
                        With listplan.Items.Add("" & i + 1, i)
                            .SubItems.Add(locstate & "-" & loccounty & "-" & loccontract)
                            .SubItems.Add(locstatus)
                            .SubItems.Add(locname)
                        End With
                        ' Adding to all three list boxes inside the same iteration keeps them
                        ' aligned with the list rows by index.
                        lstqid.Items.Add(locqid)
                        lstorgtype.Items.Add("" & .Rows(i).Item("pbp_a_org_type"))
                        lstplantype.Items.Add("" & .Rows(i).Item("pbp_a_plan_type"))
                    End With
                Next i
            End If
            rs.Dispose()

            ' Resizes the columns to their header text after filling, which replaces the widths
            ' set by the header loaders.
            ResizeListView(listplan)
        Catch ex As Exception
            ' VB sets the Err object when a Catch block is entered, so Err.Description carries the
            ' caught exception's message here.
            Share.MsgBox("Could not load plans: " & Err.Description)
        End Try

    End Sub

    ''' <summary>
    ''' Lists current-year plans with the given org type and plan type. It leaves out plans marked
    ''' in use and, unless the user's access level is S, plans assigned to another user. The query
    ''' result is cached in publicData under PLANCOPYTYPES, orgtype and plantype, so later calls for
    ''' the same pair reuse the first result instead of querying again. The filtering is redone on
    ''' every call against that stored copy. Only lstqid is filled alongside the list, one entry per
    ''' shown row.
    ''' </summary>
    Public Sub LoadCurrentYearPlans(orgtype As String, plantype As String, ByVal listplan As System.Windows.Forms.ListView, ByVal lstqid As ListBox)

        Dim rs As DataSet = Nothing
        Dim locsql As String = Nothing
        Dim i As Integer, j As Integer, locqid As String, locstate As String, loccounty As String
        Dim locstatus As String = "", loccontract As String, locname As String = ""

        Try
            listplan.Items.Clear()

            lstqid.Items.Clear()
            ' Both values pass through SqlText, so a quote inside them is doubled instead of
            ' ending the SQL literal early.
            locsql = locsql & "select * from PBP where pbp_a_org_type='" & SqlText(orgtype) & "' and pbp_a_plan_type='" & SqlText(plantype) & "'"
            locsql = locsql & " order by qid"

            ' On a cache hit the query is skipped, so the rows, including isinuse and ABSTRAID,
            ' reflect the data as it was when first read for this pair.
            If publicData.Contains(CacheLookup.PLANCOPYTYPES, orgtype, plantype) Then
                rs = publicData(CacheLookup.PLANCOPYTYPES)(orgtype)(plantype)
            Else
                rs = Transaction.OpenRecordsetNew(locsql, PBPDataConn)
            End If
            If rs Is Nothing Then Share.MsgBox("Cannot read prior years data:" & pubrecseterror) : Exit Sub
            ' j counts only the rows actually shown, so row numbers and image indices stay
            ' contiguous when rows are skipped; i indexes the dataset.
            j = 0
            If rs.Tables("BASE").Rows.Count > 0 Then

                For i = 0 To rs.Tables("BASE").Rows.Count - 1 Step 1
                    With rs.Tables("BASE")
                        ' A plan whose isinuse is * is left out of the pick list. CopyPriorYear
                        ' sets that mark on its target for the length of a copy.
                        If "" & .Rows(i).Item("isinuse") = "*" Then
                            GoTo Donext
                        End If
                        ' A plan is shown when the user's access level is S, when ABSTRAID names
                        ' the current user, or when ABSTRAID is blank. Comparing a trimmed empty
                        ' value with Nothing is True in VB, because Nothing equals the empty
                        ' string.
                        If CurrentUserAccessLevel = "S" Or CurrentUser = Trim("" & .Rows(i).Item("ABSTRAID")) Or Trim("" & .Rows(i).Item("ABSTRAID")) = Nothing Then

                            locstatus = Get_Status_A("" & .Rows(i).Item("status_a"))
                            locname = "" & .Rows(i).Item("pbp_a_plan_name")
                            locqid = "" & .Rows(i).Item("qid")
                            locstate = Mid(locqid, 1, 5)
                            loccounty = Mid(locqid, 6, 3)
                            loccontract = Mid(locqid, 9, 3)


                            With listplan.Items.Add("" & j + 1, j)
                                .SubItems.Add(locstate & "-" & loccounty & "-" & loccontract)
                                .SubItems.Add(locstatus)
                                .SubItems.Add(locname)
                            End With
                            lstqid.Items.Add(locqid)
                            j = j + 1
                        End If
Donext:
                    End With

                Next i
            Else
                ' This message appears only when the query returns no rows at all. If rows exist
                ' but every one is filtered out, the list is simply left empty.
                Share.MsgBox("There are no plans available in the current year that have the same organization/plan type as the one you selected for the Previous year.")
            End If
            ' Stores the unfiltered dataset the first time this org type and plan type pair is
            ' read.
            If Not publicData.Contains(CacheLookup.PLANCOPYTYPES, orgtype, plantype) Then
                publicData.Add(rs, CacheLookup.PLANCOPYTYPES, orgtype, plantype)
            End If
            rs.Dispose()
            ResizeListView(listplan)
        Catch ex As Exception
            Share.MsgBox("Could not load plans:" & Err.Description)
        End Try

    End Sub

    ''' <summary>
    ''' Runs a query and returns the first column of the first row as text. It returns an empty
    ''' string when there are no rows, and the literal ERROR when the dataset cannot be opened or an
    ''' exception occurs, so callers can receive ERROR as a value. UpdateTable and
    ''' UpdateTable_Multiples use it to look up a screen set name for history entries.
    ''' </summary>
    Public Function Get_Single_value(locsql As String, locconn As String) As String
        Try
            Dim rs As DataSet = Nothing
            Get_Single_value = ""
            rs = Transaction.OpenRecordset(locsql, locconn, Nothing)
            If rs Is Nothing Then Share.MsgBox("Cannot read data from database:" & pubrecseterror) : Get_Single_value = "ERROR" : Exit Function
            If rs.Tables("BASE").Rows.Count > 0 Then
                ' Concatenating with an empty string turns a DBNull cell into an empty string
                ' instead of raising an exception.
                Get_Single_value = "" & rs.Tables("BASE").Rows(0)(0)
            End If
            rs.Dispose()
        Catch ex As Exception
            Share.MsgBox("Could not read data: " & Err.Description)
            Get_Single_value = "ERROR"
        End Try
    End Function

    ''' <summary>
    ''' Decides whether prior plan qidfrom may be copied into current plan qidto. It returns True
    ''' only when every check passes; each failed check shows its own message and returns False.
    ''' Along the way it rebuilds both status maps and sets isToVbid and isFromVbid. Through ByRef
    ''' it returns the target's plan type and network flag, assigned as soon as the target row is
    ''' read even if a later check fails, and copyrx, which tells CopyPriorYear whether the Rx
    ''' section may be copied.
    ''' </summary>
    Public Function ValidateCopy(qidfrom As String, qidto As String, priorConn As String, ByRef copyrx As Boolean, ByRef to_plan_type As String, ByRef to_network_flag As String) As Boolean
        Dim rs_current As DataSet = Nothing, rs_prior As DataSet = Nothing, locsql As String = Nothing
        ' Despite their names, prior_network_flag and prior_bencov hold the current-year target's
        ' values, while new_network_flag, new_bencov and new_eghp_yn hold the prior-year source's
        ' values. The messages below print each one under the matching year label.
        Dim new_network_flag As String = "", prior_network_flag As String = "",
            new_bencov As String = "", prior_bencov As String = "", new_eghp_yn As String = "",
            current_eghp_yn As String = "", current_plan_type As String = "", from_mrx_drug_yn As String = "", to_mrx_drug_yn As String = "",
            from_benefit_type As String = "", to_benefit_type As String = "", newstatusA As String = "", new_sns_flag As String = ""
        ' Stays False on every early exit or jump to Exit0.
        ValidateCopy = False

        locsql = "select * from PBP where qid='" & SqlText(qidto) & "'"
        rs_current = Transaction.OpenRecordsetNew(locsql, PBPDataConn)
        If rs_current Is Nothing Then Share.MsgBox("Cannot read current years data:" & pubrecseterror) : Exit Function
        ' Both status maps are recreated on each call, so a failed validation leaves them holding
        ' only what was read before the failure.
        currentStatuses = New Dictionary(Of String, String)
        priorStatuses = New Dictionary(Of String, String)

        If rs_current.Tables("BASE").Rows.Count > 0 Then
            With rs_current.Tables("BASE").Rows(0)
                newstatusA = "" & .Item("status_a")
                ' The target's special-needs flag is kept so it can be tested against the source's
                ' enrollee type below.
                new_sns_flag = "" & .Item("PBP_A_SPECIAL_NEED_FLAG")
                prior_network_flag = "" & .Item("pbp_a_network_flag")
                prior_bencov = "" & .Item("pbp_a_ben_cov")
                current_eghp_yn = "" & .Item("pbp_a_eghp_yn")
                current_plan_type = "" & .Item("pbp_a_plan_type")
                to_plan_type = current_plan_type
                to_network_flag = prior_network_flag

                ' The flag is set only when the indicator is 1; otherwise it keeps the False that
                ' CopyPriorYear put there.
                If "" & .Item("PBP_A_VBID_INDICATOR") = "1" Then
                    vbidArr("isToVbid") = True
                End If

                ' Every column whose name contains STATUS is captured, for example STATUS_A or
                ' STATUS_B1. StatusArray later looks these up by STATUS_ plus the section name, so
                ' a section without such a column in either plan makes that lookup raise an
                ' exception.
                For Each column As DataColumn In rs_current.Tables(0).Columns
                    If column.ColumnName.Contains("STATUS") Then
                        currentStatuses.Add(column.ColumnName, "" & .Item(column.ColumnName))
                    End If
                Next
            End With
        Else
            ' A missing target row ends validation through Exit0 with the result still False.
            Share.MsgBox("Cannot read the " & pubcurrenttext & " plan data.") : GoTo Exit0
        End If
        rs_current.Dispose()
        ' The target's Rx row supplies its drug-benefit flag and benefit type. A missing Rx row
        ' also blocks the copy.
        locsql = "select * from PBPMRX where qid='" & SqlText(qidto) & "'"
        rs_current = Transaction.OpenRecordsetNew(locsql, PBPDataConn)
        If rs_current Is Nothing Then Share.MsgBox("Cannot read current years data:" & pubrecseterror) : Exit Function

        If rs_current.Tables("BASE").Rows.Count > 0 Then

            With rs_current.Tables("BASE")
                to_mrx_drug_yn = "" & .Rows(0).Item("mrx_drug_ben_yn")
                to_benefit_type = "" & .Rows(0).Item("mrx_benefit_type")

            End With
        Else
            Share.MsgBox("Cannot read the " & pubcurrenttext & " plan data.") : GoTo Exit0
        End If
        rs_current.Dispose()
        locsql = "select * from PBP where qid='" & SqlText(qidfrom) & "'"

        ' The source rows are read through priorConn, the prior-year database, while the target
        ' rows above came from PBPDataConn.
        rs_prior = Transaction.OpenRecordsetNew(locsql, priorConn)
        If rs_prior Is Nothing Then Share.MsgBox("Cannot read prior years data:" & pubrecseterror) : Exit Function

        If rs_prior.Tables("BASE").Rows.Count > 0 Then
            With rs_prior.Tables("BASE").Rows(0)
                newstatusA = "" & .Item("status_a")
                ' Only a source plan whose status_a is 4 (Plan Ready for Upload in Get_Status_A)
                ' is accepted. newstatusA is overwritten here with the source's status, replacing
                ' the target value read above.
                If newstatusA <> "4" Then Share.MsgBox("Only completed Previous year plans can have plan data copied to current year plans.") : GoTo Exit0
                ' A source enrollee type of 2 (Part B only in LookupBenCov) cannot be copied into
                ' a target whose special-needs flag is 1.
                If "" & .Item("pbp_a_ben_cov") = "2" And new_sns_flag = "1" Then Share.MsgBox("Cannot copy from plans where the Enrollee Type in Section A is B Only (from) and the Special Needs Flag in Section A is Yes (to).") : GoTo Exit0

                new_network_flag = "" & .Item("pbp_a_network_flag")
                new_bencov = "" & .Item("pbp_a_ben_cov")
                new_eghp_yn = "" & .Item("pbp_a_eghp_yn")

                If "" & .Item("PBP_A_VBID_INDICATOR") = "1" Then
                    vbidArr("isFromVbid") = True
                End If

                ' Same STATUS capture as for the target, so the two maps are keyed by the same
                ' column names when both databases share a structure.
                For Each column As DataColumn In rs_prior.Tables(0).Columns
                    If column.ColumnName.Contains("STATUS") Then
                        priorStatuses.Add(column.ColumnName, "" & .Item(column.ColumnName))
                    End If
                Next
            End With
        Else
            Share.MsgBox("Cannot read prior years plan data.") : GoTo Exit0
        End If
        rs_prior.Dispose()
        locsql = "select * from PBPMRX where qid='" & SqlText(qidfrom) & "'"
        rs_prior = Transaction.OpenRecordsetNew(locsql, priorConn)
        If rs_prior Is Nothing Then Share.MsgBox("Cannot read prior years data:" & pubrecseterror) : Exit Function
        If rs_prior.Tables("BASE").Rows.Count > 0 Then
            With rs_prior.Tables("BASE")
                from_mrx_drug_yn = "" & .Rows(0).Item("mrx_drug_ben_yn")
                from_benefit_type = "" & .Rows(0).Item("MRX_BENEFIT_TYPE")

            End With
        Else
            Share.MsgBox("Cannot read prior years plan data.") : GoTo Exit0
        End If
        rs_prior.Dispose()
        ' The network flags must match exactly. For example, source 1 (Full Network) against
        ' target 3 (Partial Network) stops the copy, and so does one side empty with the other
        ' set.
        If new_network_flag <> prior_network_flag Then
            Share.MsgBox("The 'Is this a network plan?' question in Section A must be the same in the Previous year and the current year to copy data from the prior year." & vbCrLf & vbCrLf _
                    & pubpriortext & " Is this a network plan=" & LookupNetwork(new_network_flag) & vbCrLf _
                    & pubcurrenttext & " Is this a network plan=" & LookupNetwork(prior_network_flag) & vbCrLf _
                    & vbCrLf & "Copy cannot continue.")
            GoTo Exit0
        End If
        ' The enrollee types must match unless the target's is empty or the target plan type is
        ' 31. For example, source 1 with target 2 blocks the copy, while source 2 with an empty
        ' target passes this test.
        If new_bencov <> prior_bencov And prior_bencov <> "" And current_plan_type <> "31" Then
            Share.MsgBox("The Enrollee Type in Section A must be the same in the " & pubpriortext & " and the " & pubcurrenttext & " to copy data from the prior year." & vbCrLf & vbCrLf _
            & pubpriortext & " Enrollee Type=" & LookupBenCov(new_bencov) & vbCrLf _
            & pubcurrenttext & " Enrollee Type=" & LookupBenCov(prior_bencov) & vbCrLf _
            & vbCrLf & "Copy can continue only if you change this value in the " & pubcurrenttext & " Section A to be the same as in the " & pubpriortext & ".")
            GoTo Exit0

        End If
        ' For target plan type 31 the mismatch test above is skipped, but a source enrollee type
        ' of 2 is still refused.
        If current_plan_type = "31" And new_bencov = "2" Then
            Share.MsgBox("The Enrollee Type in Section A cannot be Part B Only in the " & pubpriortext & ".  Copy cannot continue" & vbCrLf & vbCrLf _
            & pubpriortext & " Enrollee Type=" & LookupBenCov(new_bencov) & vbCrLf _
            & pubcurrenttext & " Enrollee Type=" & LookupBenCov(prior_bencov) & vbCrLf _
            & vbCrLf & "Copy cannot continue.")
            GoTo Exit0
        End If
        ' The EGHP flags are compared for every plan type, but a mismatch blocks only plan types
        ' 29, 30, 18 and 19. For other types the copy continues, and the mismatch only turns
        ' copyrx off further down.
        If new_eghp_yn <> current_eghp_yn Then
            If current_plan_type = "29" Or current_plan_type = "30" Or current_plan_type = "18" Or current_plan_type = "19" Then
                Share.MsgBox("The EGHP Flag in Section A must be the same in the " & pubpriortext & " and the " & pubcurrenttext & " to copy data from the prior year for the selected plan type." & vbCrLf & vbCrLf _
                        & "Copy can continue only if you change this value in the " & pubcurrenttext & " Section A to be the same as in the " & pubpriortext & ".")
                GoTo Exit0
            End If
        End If
        copyrx = False
        ' If the drug-benefit flags differ, plan types 18 and 19 are blocked and all others
        ' continue with copyrx False. If the flags agree, copyrx becomes True only when the
        ' benefit types match or the target's is empty, and the EGHP flags also match. For
        ' example, flags 1 and 1 with benefit types 2 and 2 and EGHP 1 and 1 give True; the same
        ' with EGHP 1 and 2 gives False.
        If to_mrx_drug_yn <> from_mrx_drug_yn Then
            If current_plan_type = "18" Or current_plan_type = "19" Then
                Share.MsgBox("The Part D Offered Flag in Section Rx must be the same in the " & pubpriortext & " and the " & pubcurrenttext & " to copy data from the prior year for the selected plan type." & vbCrLf & vbCrLf _
                        & "Copy can continue only if you change this value in the " & pubcurrenttext & " Section Rx to be the same as in the " & pubpriortext & ".")
                GoTo Exit0
            Else
                copyrx = False
            End If
        Else
            copyrx = False
            ' Comparing a String with Nothing is True for an empty string in VB, so an unset
            ' target benefit type counts as a match.
            If to_benefit_type = from_benefit_type Or to_benefit_type = Nothing Then
                copyrx = True
                If new_eghp_yn <> current_eghp_yn Then
                    copyrx = False
                Else
                    copyrx = True
                End If
            End If
        End If
        ' Reached only when no check jumped to Exit0 or left early.
        ValidateCopy = True
Exit0:
    End Function

    ''' <summary>
    ''' Pairs one status column's current-year and prior-year values, both keyed by statusField.
    ''' Index 0 comes from currentStatuses and index 1 from priorStatuses, and UpdateTable and
    ''' UpdateTable_Multiples read them in that order as target status and source status. It relies
    ''' on ValidateCopy having filled both maps. A key missing from either map raises
    ''' KeyNotFoundException, which CopyPriorYear's Catch turns into a message.
    ''' </summary>
    Private Function StatusArray(statusField As String)
        Dim builder As KeyValuePair(Of String, String)() = {
            New KeyValuePair(Of String, String)(statusField, currentStatuses(statusField)),
            New KeyValuePair(Of String, String)(statusField, priorStatuses(statusField))}
        Return builder
    End Function

    ''' <summary>
    ''' Runs the whole copy of prior plan qidfrom into current plan qidto. It checks the target is
    ''' not open, resets vbidArr, validates, builds the field-rule collections and asks twice for
    ''' confirmation. It then marks the target in use and copies each section in key order while
    ''' updating loclabel. Afterwards it clears the mark, refreshes plan options and completion
    ''' status, and writes a history entry. Any exception shows its message and clears the mark; the
    ''' adapters are closed in Finally either way.
    ''' </summary>
    Public Sub CopyPriorYear(locform As Form, loclabel As Label, priorConn As String, qidfrom As String, qidto As String)
        ' locfield_arr(2) declares three elements, indexes 0 to 2, which matches the three key
        ' slots that ClearIDArr and DropInsertTable use. actiontype_coll is keyed by change type
        ' and holds one collection per section.
        Dim locfield_arr(2) As String, actiontype_coll As New Microsoft.VisualBasic.Collection
        Dim exclude_fields_coll As Collection = Nothing
        Dim replace_fields_coll As Collection = Nothing
        Dim picklist_fields_coll As Collection = Nothing
        Dim custom_fields_coll As Collection = Nothing
        Dim nostatusstr As String, donotcopylist As String = ""
        Dim newplantype As String = "", newnetworkflag As String = ""
        ' Meaningful only after ValidateCopy returns True, since that call sets it.
        Dim copyrx As Boolean = Nothing

        ' Checked before anything is read or written, so a plan that is open elsewhere is not
        ' copied into.
        If PlanIsInUse(qidto) Then Share.MsgBox("Plan (" & qidto & ") is currently open (in use) by another user and cannot be copied to.") : Exit Sub

        ' Recreated on every copy so VBID flags from an earlier copy do not carry over.
        ' ValidateCopy and UpdateTable index these five keys, and indexing a dictionary that was
        ' never created would raise an exception.
        vbidArr = New Dictionary(Of String, Boolean)
        vbidArr.Add("isToVbid", False)
        vbidArr.Add("isFromVbid", False)
        vbidArr.Add("do19a", False)
        vbidArr.Add("do19b", False)
        vbidArr.Add("doRx", False)

        If Not ValidateCopy(qidfrom, qidto, priorConn, copyrx, newplantype, newnetworkflag) Then Exit Sub

        ' Copy option per section, passed as status_option to UpdateTable. Every entry here is I,
        ' so a prior status of 3 or 4 ends as target status 2 rather than 3. Because no entry is
        ' X, every section goes through the copy branch below.
        Dim list As Dictionary(Of String, String) = New Dictionary(Of String, String)
        list.Add("A", "I")
        list.Add("B1", "I")
        list.Add("B2", "I")
        list.Add("B3", "I")
        list.Add("B4", "I")
        list.Add("B5", "I")
        list.Add("B6", "I")
        list.Add("B7", "I")
        list.Add("B8", "I")
        list.Add("B9", "I")
        list.Add("B10", "I")
        list.Add("B11", "I")
        list.Add("B12", "I")
        list.Add("B13", "I")
        list.Add("B14", "I")
        list.Add("B15", "I")
        list.Add("B16", "I")
        list.Add("B17", "I")
        list.Add("B18", "I")
        list.Add("B19", "I")
        list.Add("B20", "I")
        list.Add("C", "I")
        list.Add("D", "I")
        list.Add("RX", "I")

        ' This array fixes the copy order. B19 and RX each set their own VBID flags while their
        ' main table is copied, and the VBID steps for that section read those flags right
        ' afterwards.
        Dim keys() As String = {"A", "B1", "B2", "B3", "B4", "B5", "B6", "B7", "B8", "B9", "B10", "B11", "B12", "B13", "B14", "B15", "B16", "B17", "B18", "B19", "B20", "C", "D", "RX"}
        ' Each change type becomes a keyed collection in actiontype_coll. RefreshVarCollections
        ' maps New to the exclude list, Replace to replace, Custom to custom and Picklist to
        ' picklist.
        Dim dbTypeArray() As String = {"New", "Replace", "Custom", "Picklist"}

        Try
            ' Loads every field rule once per copy. Each row carries a section, a change_type and
            ' an id that sets the order in which rules are added.
            Dim tbl As DataTable = Transaction.OpenRecordset("SELECT * FROM PRIOR_YEAR_COPY_LOOKUP", PBPDictConn, Nothing).Tables(0)
            ' The distinct sections that appear in the lookup, used to skip sections that have no
            ' rules at all.
            Dim listVB = (From t As DataRow In tbl.Rows
                          Select t("section") Distinct)
            Dim listofVBL = Enumerable.ToList(listVB)

            ' Creates the four per-type collections up front, so actiontype_coll(dbtype) exists
            ' even when no section has rules of that type.
            For Each dbtype In dbTypeArray
                Dim tcollections As New Collection
                actiontype_coll.Add(tcollections, dbtype)
            Next

            For Each item In keys
                If listofVBL.Contains(item) Then
                    For Each dbtype In dbTypeArray
                        ' Rules for one section and change type, ordered by id. For example,
                        ' section B1 with type Replace gives the rows whose fieldname values will
                        ' be read from fieldname_old.
                        Dim changetypes = From t As DataRow In tbl.Rows
                                          Where t("section") = item And t("change_type") = dbtype
                                          Select t
                                          Order By t("id")
                        If changetypes.Any Then
                            Dim tcollections As New Collection
                            ' The result is keyed by fieldname, so two rules with the same
                            ' fieldname in one section and type make the Add inside
                            ' GetPriorYearCopyNewFields raise an error.
                            tcollections = GetPriorYearCopyNewFields(changetypes)
                            ' Stored under the section key, so actiontype_coll("Replace")("B1")
                            ' later yields the B1 replace rules.
                            actiontype_coll(dbtype).add(tcollections, item)
                        End If
                    Next
                End If
            Next

            tbl.Dispose()


            ' A semicolon-terminated list passed to UpdateTable as onlycopyvars for section A, so
            ' only these PBP columns are copied for that section. UpdateTable searches for the
            ' upper-cased column name followed by a semicolon, which is why every entry, including
            ' the last, ends with one.
            Dim vbidStmt = "PBP_A_BEN_COV;PBP_A_CONTINUE_COSTSHARE_DESC;PBP_A_CONTINUE_COSTSHARE_YN;PBP_A_CONTINUE_YN;PBP_A_EST_MEMB;PBP_A_HOSPICE_CARE_YN;PBP_A_SNP_STATE_CVG_YN;PBP_A_NOTES;"
            vbidStmt &= "PBP_A_TIER_YN;PBP_A_TIER_BENDESC_BENS;PBP_A_TIER_MC_BENDESC_CATS;PBP_A_TIER_NMC_BENDESC_CATS;"
            ' The note about skipped VBID data is added only when the source is VBID and the
            ' target is not, the same condition under which case B19 below copies nothing.
            If vbidArr("isFromVbid") And Not vbidArr("isToVbid") Then
                donotcopylist &= String.Format("Note: Section 19 and RX (VBID) will NOT BE COPIED because the prior year is VBID-eligible and the current year is not VBID-eligible.{0}", vbCrLf & vbCrLf)
            End If

            Dim vbidNote As String = Nothing
            ' The text holds two placeholders that are filled just below, and {2} inserts a blank
            ' line.
            Dim mssg As String = String.Format("Are you sure you want to copy data from the {0} to the {1} for the selected plan?{2}@DONOTCOPYLIST@@ADDLCOPYNOTES@ Note: this will overwrite your existing {3} data for the selected plan.", pubpriortext, pubcurrenttext, vbCrLf & vbCrLf, pubcurrenttext)

            mssg = mssg.Replace("@DONOTCOPYLIST@", donotcopylist)
            mssg = If(copyrx, mssg.Replace("@ADDLCOPYNOTES@ ", vbidNote), mssg.Replace("@ADDLCOPYNOTES@ ", ""))

            ' Cancelling either prompt leaves before anything is written, so there is no in-use
            ' mark to clear.
            If Share.FuOKCancelMsgBox(mssg) = MsgBoxResult.Ok Then

            Else
                Exit Sub
            End If

            If Share.FuOKCancelMsgBox(String.Format("Once again, are you sure you want to copy data from the {0} to the {1} for the selected plan?{2}Note: this will overwrite your {3} data for the selected plan.", pubpriortext, pubcurrenttext, vbCrLf & vbCrLf, pubcurrenttext)) = MsgBoxResult.Ok Then

            Else
                Exit Sub
            End If

            ' Marks the target in use before any section is written. LoadCurrentYearPlans hides
            ' plans with this mark, and the mark is cleared after the copy or in the Catch block.
            Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & SqlText(qidto) & "'", "ISINUSE", "*")

            ' Opens adapters for the current PBP and VBID databases and for the prior PBP and VBID
            ' databases, and registers them in DataAdapters. Transaction.CloseOpenAdapters in
            ' Finally closes them.
            DataAdapters.Add(Transaction.OpenAdapter(PBPDataConn))
            DataAdapters.Add(Transaction.OpenAdapter(VBIDDataConn))
            DataAdapters.Add(Transaction.OpenAdapter(priorConn))
            ' The prior VBID connection is priorConn upper-cased with PBP2021.MDB replaced by
            ' VBID_PBP2021.MDB when pubprior is 2021. priorConn must name the prior file in that
            ' form for the replacement to change anything.
            DataAdapters.Add(Transaction.OpenAdapter(UCase(priorConn).Replace(String.Format("PBP{0}.MDB", pubprior), String.Format("VBID_PBP{0}.MDB", pubprior))))

            For Each sectn In keys
                If list(sectn) <> "X" Then
                    ' Loads this section's four rule collections, or Nothing for a type with no
                    ' rules, before any copy call uses them.
                    RefreshVarCollections(actiontype_coll, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, sectn)

                    Select Case sectn
                        Case "A"
                            'The prior status basically doesn't matter since the questions change
                            If UpdateTable(priorConn, qidfrom, qidto, "PBP", StatusArray("STATUS_A"), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, list(sectn), vbidStmt, "", custom_fields_coll) Then
                                ' InStr returning 0 means the plan type is not in the delimited
                                ' list. Wrapping the type in semicolons prevents partial matches,
                                ' so type 2 is not found inside ;20;. For a type outside this
                                ' list, PBP_A_FFS_BID_D_YN is cleared to Null.
                                If InStr(";20;29;30;32;07;04;31;44;47;", ";" & newplantype & ";") = 0 Then
                                    Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & SqlText(qidto) & "'", "PBP_A_FFS_BID_D_YN", Nothing)

                                End If
                                ' For a type outside ;07;20;29;30;32;, the B and D bid answers are
                                ' set to 2. For example, type 01 gets both set while type 20 keeps
                                ' the copied values. For a type in neither list, the Null written
                                ' to D just above is then replaced by 2.
                                If InStr(";07;20;29;30;32;", ";" & newplantype & ";") = 0 Then
                                    Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & SqlText(qidto) & "'", "PBP_A_FFS_BID_B_YN", "2")
                                    Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & SqlText(qidto) & "'", "PBP_A_FFS_BID_D_YN", "2")
                                End If
                                ' And binds tighter than Or, so the test reads: type not in the
                                ' first list, or type in ;09;40;08; with network flag 1 or 3. The
                                ' trailing } in the lists does not affect matching. For example,
                                ' type 09 with network 1 sets C to 2, type 09 with network 2
                                ' leaves it, and type 01 sets it whatever the network.
                                If InStr(";09;40;08;07;20;29;30;32;}", ";" & newplantype & ";") = 0 Or (InStr(";09;40;08;}", ";" & newplantype & ";") > 0) And InStr(";1;3;}", ";" & newnetworkflag & ";") > 0 Then

                                    Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & SqlText(qidto) & "'", "PBP_A_FFS_BID_C_YN", "2")
                                End If
                                ' locform.Refresh repaints the form so the progress label shows
                                ' while this loop keeps the UI thread busy.
                                loclabel.Text = "Section A Copied" : locform.Refresh()
                            End If
                        Case "B1" 'copy b1 into b1 and b1-2
                            ' B1 spans PBPB1 and PBPB1_2, and both write STATUS_B1. The second
                            ' table is copied only if the first succeeded, and the label changes
                            ' only when both do.
                            If UpdateTable(priorConn, qidfrom, qidto, "PBPB1", StatusArray("STATUS_B1"), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, list(sectn), "", "", custom_fields_coll) Then
                                If UpdateTable(priorConn, qidfrom, qidto, "PBPB1_2", StatusArray("STATUS_B1"), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, list(sectn), "", "", custom_fields_coll) Then
                                    loclabel.Text = "Section B1 Copied" : locform.Refresh()
                                End If
                            End If
                            ' PBPB1_B is copied whatever the outcome above and shows no progress
                            ' label; it also writes STATUS_B1 from the same prior status.
                            If UpdateTable(priorConn, qidfrom, qidto, "PBPB1_B", StatusArray("STATUS_B1"), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, list(sectn), "", "", custom_fields_coll) Then
                            End If
                        Case "B7" 'copy b7 into b7 and b7-2
                            ' B7 spans PBPB7 and PBPB7_2, with the second copied only after the
                            ' first succeeds.
                            If UpdateTable(priorConn, qidfrom, qidto, "PBPB7", StatusArray("STATUS_B7"), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, list(sectn), "", "", custom_fields_coll) Then
                                If UpdateTable(priorConn, qidfrom, qidto, "PBPB7_2", StatusArray("STATUS_B7"), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, list(sectn), "", "", custom_fields_coll) Then
                                    loclabel.Text = "Section B7 Copied" : locform.Refresh()
                                End If
                            End If
                        Case "B2"
                            If UpdateTable(priorConn, qidfrom, qidto, "PBPB2", StatusArray("STATUS_B2"), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, list(sectn), "", "", custom_fields_coll) Then
                                loclabel.Text = "Section B2 Copied" : locform.Refresh()
                            End If
                            ' PBPB2_B is copied regardless of whether PBPB2 succeeded.
                            If UpdateTable(priorConn, qidfrom, qidto, "PBPB2_B", StatusArray("STATUS_B2"), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, list(sectn), "", "", custom_fields_coll) Then
                            End If

                        Case "B13"
                            ' Plan types 48 and 49 copy B13 across four tables, PBPB13 and
                            ' PBPB13_2 to PBPB13_4, through UpdateTable_Multiples; other types
                            ' copy only PBPB13.
                            If newplantype = "48" Or newplantype = "49" Then
                                If UpdateTable_Multiples(priorConn, qidfrom, qidto, "B13", StatusArray("STATUS_B13"), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, "", 4) Then
                                    loclabel.Text = "Section B13 Copied" : locform.Refresh()
                                End If
                            Else
                                If UpdateTable(priorConn, qidfrom, qidto, "PBPB13", StatusArray("STATUS_B13"), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, list(sectn), "", "", custom_fields_coll) Then
                                    loclabel.Text = "Section B13 Copied" : locform.Refresh()
                                End If
                            End If

                        Case "B14"
                            ' B14 spans PBPB14 and PBPB14_2, copied together through the held
                            ' prior values.
                            If UpdateTable_Multiples(priorConn, qidfrom, qidto, "B14", StatusArray("STATUS_B14"), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, "", 2) Then
                                loclabel.Text = "Section B14 Copied" : locform.Refresh()
                            End If
                        Case "B19"
                            ' Nothing in B19 is copied when the source is VBID and the target is
                            ' not, matching the note added to the confirmation message.
                            If vbidArr("isFromVbid") And Not vbidArr("isToVbid") Then
                            Else
                                ' This call sets do19a and do19b from the prior PBPB19 row, so it
                                ' must run before the checks below.
                                If UpdateTable(priorConn, qidfrom, qidto, "PBP" & sectn, StatusArray("STATUS_" & sectn), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, list(sectn), "", "", custom_fields_coll) Then

                                    ' The VBID tables are copied only when ValidatePriorYearFiles
                                    ' returns True for priorConn.
                                    If ValidatePriorYearFiles(priorConn, True) Then

                                        ' Same file-name substitution as for the adapter above,
                                        ' naming the prior VBID database the rows are read from.
                                        Dim vbidConn = UCase(priorConn).Replace(String.Format("PBP{0}.MDB", pubprior), String.Format("VBID_PBP{0}.MDB", pubprior))
                                        ClearIDArr(locfield_arr)
                                        'KeyID Fields
                                        locfield_arr(0) = "PBP_VBID_GROUP_ID"
                                        If vbidArr("do19a") Then
                                            ' packageType 1 to 3 gives the tables PBPB19_VBID,
                                            ' PBPB19_2_VBID and PBPB19_3_VBID.
                                            For packageType = 1 To 3
                                                If DropInsertTable(vbidConn, qidfrom, qidto, "PBPB19" & If(packageType = 1, "", "_" & packageType) & "_VBID", locfield_arr, False, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, vbidArr("isFromVbid"), vbidArr("isToVbid")) Then
                                                    loclabel.Text = "Section VBID B19a (" & packageType & "/3) Copied" : locform.Refresh()
                                                End If
                                            Next
                                        End If
                                        If vbidArr("do19b") Then
                                            If DropInsertTable(vbidConn, qidfrom, qidto, "PBPB19_4_VBID", locfield_arr, False, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, vbidArr("isFromVbid"), vbidArr("isToVbid")) Then
                                                loclabel.Text = "Section VBID B19b Copied" : locform.Refresh()
                                            End If

                                        End If

                                        ' Copies the other VBID tables. Their names come from the
                                        ' current VBID database's schema, and each is read from
                                        ' the prior VBID database under the same name.
                                        If vbidArr("do19a") Or vbidArr("do19b") Then
                                            Dim allTables As List(Of Object)
                                            ' Sets all rules to Nothing before the schema is read;
                                            ' each table then loads the rules of its own section.
                                            RefreshVarCollections(actiontype_coll, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll)

                                            allTables = New List(Of Object)
                                            Using vbidSchema = GetTableSchemaDataSet(VBIDDataConn)
                                                ' Tables whose names contain PBPB19, PBPMRX or
                                                ' VERSION are left out; the B19 and Rx VBID tables
                                                ' are handled by their own steps.
                                                allTables = vbidSchema.Rows.Cast(Of Object).Where(Function(obj) Not (obj.item("TABLE_NAME").Contains("PBPB19") Or obj.item("TABLE_NAME").Contains("PBPMRX") Or obj.item("TABLE_NAME").Contains("VERSION"))).Select(Function(obj) obj.item("TABLE_NAME")).ToList
                                            End Using

                                            For Each table As String In allTables
                                                ' The section name runs from position 4 up to the
                                                ' first underscore. PBPB7_VBID has its underscore at
                                                ' 6, giving length 2 and B7, while PBPC_VBID gives
                                                ' C; this picks that section's rules.
                                                Dim sectionLetter = Mid(table, 4, InStr(table, "_") - 4)
                                                RefreshVarCollections(actiontype_coll, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, sectionLetter)
                                                If DropInsertTable(vbidConn, qidfrom, qidto, table, locfield_arr, False, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, vbidArr("isFromVbid"), vbidArr("isToVbid")) Then
                                                    loclabel.Text = "Section VBID B19b (" & sectionLetter & ") Copied" : locform.Refresh()
                                                End If
                                                ' Rules are cleared after each table so the next
                                                ' table starts from none.
                                                RefreshVarCollections(actiontype_coll, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll)
                                            Next

                                        End If
                                        loclabel.Text = "Section B19 Copied" : locform.Refresh()
                                    End If
                                End If
                            End If


                        Case "C"
                            ' Section C copies PBPC, then replaces the target's rows in PBPC_OON
                            ' and PBPC_POS. The child tables are copied only when PBPC was.
                            If UpdateTable(priorConn, qidfrom, qidto, "PBPC", StatusArray("STATUS_C"), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, list(sectn), "", "", custom_fields_coll) Then
                                loclabel.Text = "Section C Copied" : locform.Refresh()
                                ' Clearing before setting slot 0 keeps keys from an earlier table
                                ' out of slots 1 and 2.
                                ClearIDArr(locfield_arr)

                                locfield_arr(0) = "PBP_C_OON_OUTPT_GROUP_NUM_ID"
                                If DropInsertTable(priorConn, qidfrom, qidto, "PBPC_OON", locfield_arr, False, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, False, False) Then
                                    loclabel.Text = "Section C OON Groups Copied" : locform.Refresh()
                                End If

                                ClearIDArr(locfield_arr)

                                locfield_arr(0) = "PBP_C_POS_OUTPT_GROUP_NUM_ID"
                                If DropInsertTable(priorConn, qidfrom, qidto, "PBPC_POS", locfield_arr, False, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, False, False) Then
                                    loclabel.Text = "Section C POS Groups Copied" : locform.Refresh()
                                End If
                                RefreshVarCollections(actiontype_coll, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll)
                            End If

                        Case "D"

                            ' D copies PBPD and PBPD_1, since UpdateTable_Multiples renames
                            ' section D's second table. It then copies the child tables and the
                            ' step-up tables.
                            If UpdateTable_Multiples(priorConn, qidfrom, qidto, "D", StatusArray("STATUS_D"), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, "", 2) Then
                                loclabel.Text = "Section D Copied" : locform.Refresh()
                                ClearIDArr(locfield_arr)

                                ' PBPD_OON rows are keyed by three columns, so DropInsertTable
                                ' matches each inserted row on all three.
                                locfield_arr(0) = "PBP_D_OPT_OON_IDENTIFIER"
                                locfield_arr(1) = "PBP_D_OPT_OON_TYPE_ID"
                                locfield_arr(2) = "PBP_D_OPT_OON_CAT_ID"
                                If DropInsertTable(priorConn, qidfrom, qidto, "PBPD_OON", locfield_arr, False, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, False, False) Then
                                    loclabel.Text = "Section D OON Groups Copied" : locform.Refresh()
                                End If
                                ClearIDArr(locfield_arr)

                                locfield_arr(0) = "PBP_D_OPT_IDENTIFIER"
                                If DropInsertTable(priorConn, qidfrom, qidto, "PBPD_OPT", locfield_arr, False, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, False, False) Then
                                    loclabel.Text = "Section D Opt. Supp. Benefits Copied" : locform.Refresh()
                                End If
                                ' Clears the D rules before the step-up tables, each of which
                                ' loads the rules of its own B section.
                                RefreshVarCollections(actiontype_coll, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll)
                                ' After upper-casing and trimming the outer semicolons this is
                                ' 7B;7F;10B;16A;16B;17A;17B;18A;18B, and Split yields nine step
                                ' names.
                                Dim str = UCase(";7b;7f;10b;16a;16b;17a;17b;18a;18b;").TrimStart(";").TrimEnd(";")
                                Dim steps = str.Split(";")
                                For Each step_up In steps
                                    Dim str2 = "B"
                                    ' Keeps only the digits to name the rule section: 7B gives B7,
                                    ' 10B gives B10 and 16A gives B16.
                                    For Each s In step_up
                                        If IsNumeric(s) Then str2 &= s
                                    Next
                                    RefreshVarCollections(actiontype_coll, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, str2)

                                    ' Tables STEP7B and the rest are copied with
                                    ' hassquish_and_status True, so each inserted row also gets
                                    ' SQUISHID and STATUS. The key array still holds
                                    ' PBP_D_OPT_IDENTIFIER from the PBPD_OPT step, which serves as
                                    ' the key column for these tables.
                                    If DropInsertTable(priorConn, qidfrom, qidto, "STEP" & step_up, locfield_arr, True, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, False, False) Then
                                        loclabel.Text = "Section D " & step_up & " Stepup Copied" : locform.Refresh()
                                    End If
                                    RefreshVarCollections(actiontype_coll, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll)

                                Next
                            End If


                        Case "RX" 'copy rx
                            ' The Rx tables are touched only when ValidateCopy set copyrx;
                            ' otherwise the target's Rx data and STATUS_RX keep their current
                            ' values.
                            If copyrx Then
                                ' Copying PBPMRX sets doRx from the prior MRX_REDUCT_COST_YN, so
                                ' the VBID Rx check below must come after it.
                                If UpdateTable(priorConn, qidfrom, qidto, "PBPMRX", StatusArray("STATUS_RX"), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, list(sectn), "", "", custom_fields_coll) Then
                                    loclabel.Text = "Section MRX Copied" : locform.Refresh()
                                    ClearIDArr(locfield_arr)
                                    locfield_arr(0) = "MRX_TIER_POST_BENEFIT_TYPE"
                                    locfield_arr(1) = "MRX_TIER_POST_TYPE_ID"
                                    locfield_arr(2) = "MRX_TIER_POST_ID"
                                    If DropInsertTable(priorConn, qidfrom, qidto, "PBPMRX_P", locfield_arr, False, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, False, False) Then
                                        loclabel.Text = "Section MRX Post Tiers Copied" : locform.Refresh()
                                    End If
                                    ClearIDArr(locfield_arr)
                                    locfield_arr(0) = "MRX_TIER_BENEFIT_TYPE"
                                    locfield_arr(1) = "MRX_TIER_TYPE_ID"
                                    locfield_arr(2) = "MRX_TIER_ID"
                                    If DropInsertTable(priorConn, qidfrom, qidto, "PBPMRX_T", locfield_arr, False, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, False, False) Then
                                        loclabel.Text = "Section MRX Tiers Copied" : locform.Refresh()
                                    End If

                                    ' The VBID Rx tables are copied only when both plans are VBID
                                    ' and the prior plan's MRX_REDUCT_COST_YN was 1.
                                    If vbidArr("isFromVbid") And vbidArr("isToVbid") And vbidArr("doRx") Then
                                        If ValidatePriorYearFiles(priorConn, True) Then

                                            Dim vbidConn = UCase(priorConn).Replace(String.Format("PBP{0}.MDB", pubprior), String.Format("VBID_PBP{0}.MDB", pubprior))
                                            'KeyID Fields
                                            ClearIDArr(locfield_arr)
                                            locfield_arr(0) = "MRX_TIER_GROUP_ID"
                                            If DropInsertTable(vbidConn, qidfrom, qidto, "PBPMRX_VBID", locfield_arr, False, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, vbidArr("isFromVbid"), vbidArr("isToVbid")) Then
                                                loclabel.Text = "Section VBID Rx (1/3) Copied" : locform.Refresh()
                                            End If

                                            ClearIDArr(locfield_arr)
                                            locfield_arr(0) = "MRX_TIER_GROUP_ID"
                                            locfield_arr(1) = "MRX_TIER_POST_TYPE_ID"
                                            locfield_arr(2) = "MRX_TIER_POST_ID"
                                            If DropInsertTable(vbidConn, qidfrom, qidto, "PBPMRX_P_VBID", locfield_arr, False, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, vbidArr("isFromVbid"), vbidArr("isToVbid")) Then
                                                loclabel.Text = "Section VBID Rx (2/3) Copied" : locform.Refresh()
                                            End If

                                            ClearIDArr(locfield_arr)
                                            locfield_arr(0) = "MRX_TIER_GROUP_ID"
                                            locfield_arr(1) = "MRX_TIER_TYPE_ID"
                                            locfield_arr(2) = "MRX_TIER_ID"
                                            If DropInsertTable(vbidConn, qidfrom, qidto, "PBPMRX_T_VBID", locfield_arr, False, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll, vbidArr("isFromVbid"), vbidArr("isToVbid")) Then
                                                loclabel.Text = "Section VBID Rx (3/3) Copied" : locform.Refresh()
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        Case Else
                            ' Sections without special handling (B3 to B6, B8 to B12, B15 to B18
                            ' and B20) copy table PBP plus the section name, with status STATUS_
                            ' plus the section. Passing QID as excludevargroup skips every column
                            ' whose name contains QID.
                            If UpdateTable(priorConn, qidfrom, qidto, "PBP" & sectn, StatusArray("STATUS_" & sectn), exclude_fields_coll, replace_fields_coll, picklist_fields_coll, list(sectn), "", "QID", custom_fields_coll) Then
                                loclabel.Text = "Section " & sectn & " Copied" : locform.Refresh()
                            End If
                    End Select
                    ' Clears all rule collections so the next section cannot pick up this
                    ' section's rules.
                    RefreshVarCollections(actiontype_coll, exclude_fields_coll, replace_fields_coll, picklist_fields_coll, custom_fields_coll)

                Else
                    ' Runs for sections whose list entry is X. It leaves the data alone and
                    ' changes a status of 3 to 2 for C and RX, and for D only when the target has
                    ' PBPD_OPT rows.
                    Select Case sectn
                        Case "C"
                            nostatusstr = "UPDATE PBP SET STATUS_C='2' WHERE QID='" & SqlText(qidto) & "' and STATUS_C='3' " ' default to incomplete status instead of No
                            Transaction.TransactionExecute(PBPDataConn, nostatusstr)

                        Case "D"
                            If HasRecord("select qid from PBPD_OPT where qid='" & SqlText(qidto) & "' ", PBPDataConn) Then
                                nostatusstr = "UPDATE PBP SET STATUS_D='2' WHERE QID='" & SqlText(qidto) & "' and STATUS_D='3' " 'default to incomplete status instead of No
                                Transaction.TransactionExecute(PBPDataConn, nostatusstr)
                            End If
                        Case "RX"
                            nostatusstr = "UPDATE PBP SET STATUS_RX='2' WHERE QID='" & SqlText(qidto) & "' and STATUS_RX='3' " 'default to incomplete status instead of No
                            Transaction.TransactionExecute(PBPDataConn, nostatusstr)
                    End Select
                End If
            Next sectn
            ' Clears the in-use mark set before the copy began.
            Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & SqlText(qidto) & "'", "ISINUSE", Nothing)


            ' Reloads the target's plan options; completion status is recalculated only when they
            ' load.
            CurrentPlanOptions = GetandLoad_PlanOptions(qidto)
            If CurrentPlanOptions IsNot Nothing Then
                SetPBPPlanCompletionStatus(qidto, True)
            End If

            ' The entry reads, for example, Copy from 2021 ABCDE-123-456 to 2022 followed by the
            ' target qid, recorded as type IMP.
            AddHistory(qidto, "Copy from " & pubprior & " " & FormatQID(qidfrom) & " to " & pubcurrent & " " & FormatQID(qidto), "IMP", CurrentUser, Now)

            Share.FuOKMsgBox("Copy complete")
            ' Runs only on success; the Catch path skips it.
            basPBPDataIntegrity.CleanupAllPlanPriroYearCopy()
        Catch ex As Exception
            ' An exception in any section stops the remaining sections. Sections already written
            ' stay written, and only the in-use mark is undone.
            Share.MsgBox(ex.Message)
            Transaction.SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & SqlText(qidto) & "'", "ISINUSE", Nothing)
        Finally
            ' Runs on success, on error and on every return inside the Try.
            Transaction.CloseOpenAdapters()
        End Try
    End Sub

    'Copies data from Prior year to Current year
    'Current year and Prior year must be identical in structure
    Public Function UpdateTable(ByVal priorConn As String, ByVal qidfrom As String, ByVal qidto As String, ByVal tablename As String, statusArr As KeyValuePair(Of String, String)(),
        ByVal exclude_fields As Collection, ByVal replace_fields As Collection, ByVal picklist_fields As Collection, ByVal status_option As String, ByVal onlycopyvars As String, ByVal excludevargroup As String,
        ByVal custom_fields As Collection) As Boolean
        ' Copies one row of tablename from qidfrom in the prior database onto the existing qidto
        ' row in the current database, walking the current table's columns. It then sets
        ' statusArr(0).Key in PBP from the prior status. It returns True only when both rows exist
        ' and no error occurred. Nothing is inserted, so a missing target row means no copy and no
        ' status change.
        Dim rs_current As DataSet = Nothing, locsql As String = Nothing
        Dim rs_prior As DataSet = Nothing, i As Integer, id_fieldname As String, id_newfieldname As String, id_oldfieldname As String
        Dim maxlen As Integer, locupdatestr As String = ""
        Dim locstr As String = "", locfieldnotmatch As Boolean = False, updatestr As String = Nothing
        Dim lng As Integer, dostr As String = Nothing
        Dim idpicklistfieldname As String, prior_status As String = "", newstatusA As String = ""
        Dim pickListIDClass As clsFieldsReplace = Nothing

        ' Errors outside the Resume Next stretches jump to updateerror, which shows the message
        ' and returns False; statements already executed stay in the database.
        On Error GoTo updateerror

        UpdateTable = False


        ' Index 0 is the target's current status and index 1 the source's, as StatusArray builds
        ' them.
        newstatusA = statusArr(0).Value
        prior_status = statusArr(1).Value

        ' A target with an empty status for this section is skipped entirely, and the result is
        ' False.
        If newstatusA = "" Then Exit Function

        ' 1.getting value if the current year table
        locsql = "select * from " & tablename & " where qid='" & SqlText(qidto) & "'"
        rs_current = Transaction.OpenRecordsetNew(locsql, PBPDataConn)
        If rs_current Is Nothing Then Share.MsgBox("Cannot read current years data:" & pubrecseterror) : Exit Function
        If rs_current.Tables("BASE").Rows.Count > 0 Then
            ' 2. get value from prior year table. qidfrom is the primary key for the Prior Year
            locsql = "select * from " & tablename & " where qid='" & SqlText(qidfrom) & "'"
            rs_prior = Transaction.OpenRecordsetNew(locsql, priorConn)
            If rs_prior Is Nothing Then Share.MsgBox("Cannot read prior years data:" & pubrecseterror) : Exit Function
            If rs_prior.Tables("BASE").Rows.Count > 0 Then
                With rs_prior.Tables(0).Rows(0)
                    ' For section A, before copying, the user is told which of the three prior bid
                    ' answers held 1. CopyPriorYear's section A step writes to these answers
                    ' afterwards depending on plan type.
                    If tablename = "PBP" And statusArr(0).Key = "STATUS_A" Then
                        Dim yesNOtAsked = False, zloc = ""
                        zloc = "The following questions will be set to ""No"" instead of ""Yes"" for plan " & FormatQID(qidto) & ":" & vbCrLf
                        If "" & .Item("PBP_A_FFS_BID_B_YN") = "1" Then
                            zloc &= "- Is your organization filing a standard bid for Section B of the PBP?" & vbCrLf
                            yesNOtAsked = True
                        End If
                        If "" & .Item("PBP_A_FFS_BID_C_YN") = "1" Then
                            zloc &= "- Is your organization filing a standard bid for Section C of the PBP?" & vbCrLf
                            yesNOtAsked = True
                        End If
                        If "" & .Item("PBP_A_FFS_BID_D_YN") = "1" Then
                            zloc &= "- Is your organization filing a standard bid for Section D of the PBP?" & vbCrLf
                            yesNOtAsked = True
                        End If
                        If yesNOtAsked Then
                            Share.FuOKMsgBox(zloc)
                        End If
                    End If
                End With
                '3. loop through all  fields of the Current Year table
                For i = 0 To rs_current.Tables("BASE").Columns.Count - 1 Step 1
                    ' start deleting or replacing fields.
                    id_fieldname = rs_current.Tables("BASE").Columns(i).ColumnName
                    ' The VBID flags are set as a side effect of the column scan. doRx comes from
                    ' MRX_REDUCT_COST_YN when the source is VBID, and do19a and do19b come from
                    ' the two B19 columns whatever the VBID state. They are only ever set to True
                    ' here, so the reset in CopyPriorYear is what clears them.
                    If vbidArr("isFromVbid") And id_fieldname = "MRX_REDUCT_COST_YN" Then
                        With rs_prior.Tables(0).Rows(0)
                            If id_fieldname = "MRX_REDUCT_COST_YN" Then
                                If "" & .Item(id_fieldname) = "1" Then
                                    vbidArr("doRx") = True
                                End If
                            End If
                        End With
                    Else
                        With rs_prior.Tables(0).Rows(0)
                            If id_fieldname = "PBP_B19A_REDUCT_COST_YN" Then
                                If "" & .Item(id_fieldname) = "1" Then
                                    vbidArr("do19a") = True
                                End If
                            ElseIf id_fieldname = "PBP_B19B_ADD_COST_YN" Then
                                If "" & .Item(id_fieldname) = "1" Then
                                    vbidArr("do19b") = True
                                End If
                            End If
                        End With
                    End If
                    ' The target column's MaxLength drives both the over-255 split and the
                    ' truncation below.
                    maxlen = rs_current.Tables("BASE").Columns(i).MaxLength
                    locfieldnotmatch = False
                    'get name of the NEW and OLD fieldname it will replace
                    id_newfieldname = "z"
                    id_oldfieldname = "z"
                    idpicklistfieldname = "z"
                    pickListIDClass = Nothing

                    ' Resume Next lets a failed Item lookup leave z in place instead of aborting
                    ' the copy.
                    On Error Resume Next

                    ' An exclude (New) rule keeps the column from being copied, and QID is always
                    ' skipped as well.
                    If Not IsNothing(exclude_fields) Then
                        id_newfieldname = If(exclude_fields.Contains(id_fieldname), exclude_fields.Item(id_fieldname).fieldname, "z")
                        On Error GoTo updateerror
                        If id_newfieldname <> "z" Then
                            locfieldnotmatch = True
                        Else
                            If UCase(id_fieldname) = "QID" Then locfieldnotmatch = True
                        End If

                    End If


                    ' A Replace rule names the prior column to read in fieldname_old. For example,
                    ' a rule for target column X with fieldname_old Y copies the prior value of Y
                    ' into X.
                    If locfieldnotmatch = False And Not IsNothing(replace_fields) Then
                        On Error Resume Next
                        id_newfieldname = If(replace_fields.Contains(id_fieldname), replace_fields.Item(id_fieldname).fieldname, "z")
                        On Error GoTo updateerror
                        If id_newfieldname <> "z" Then
                            On Error Resume Next
                            id_oldfieldname = replace_fields.Item(id_fieldname).fieldname_old
                            On Error GoTo updateerror
                        Else
                            If UCase(id_fieldname) = "QID" Then locfieldnotmatch = True
                        End If
                    End If

                    ' A Picklist rule keeps the same column name but runs the prior value through
                    ' ConvertOldPicklistValue. fieldname_data_old must be non-empty for that
                    ' conversion to be chosen below.
                    If locfieldnotmatch = False And Not IsNothing(picklist_fields) Then
                        On Error Resume Next
                        id_newfieldname = If(picklist_fields.Contains(id_fieldname), picklist_fields.Item(id_fieldname).fieldname, "z")
                        On Error GoTo updateerror
                        If id_newfieldname <> "z" Then
                            On Error Resume Next
                            idpicklistfieldname = picklist_fields.Item(id_fieldname).fieldname_data_old
                            pickListIDClass = picklist_fields.Item(id_fieldname)
                            On Error GoTo updateerror
                        Else
                            If UCase(id_fieldname) = "QID" Then locfieldnotmatch = True
                        End If
                    End If

                    ' A Custom rule reads the prior column named in fieldname_old, or the same
                    ' name when that is empty, and converts the value with Convert_Old_Fieldvalue.
                    If locfieldnotmatch = False And Not IsNothing(custom_fields) Then

                        On Error Resume Next
                        id_newfieldname = If(custom_fields.Contains(id_fieldname), custom_fields.Item(id_fieldname).fieldname, "z")
                        On Error GoTo updateerror
                        If id_newfieldname <> "z" Then
                            'it was determined that a custom replace would count as MORE than one kind of custom replace
                            'which (in effect, means that the key field would become not a key or it would be in multiple tables)
                            On Error Resume Next

                            pickListIDClass = custom_fields.Item(id_fieldname)
                            id_newfieldname = If(pickListIDClass.fieldname_old <> "", pickListIDClass.fieldname_old, id_fieldname)
                            On Error GoTo updateerror
                        Else
                            If UCase(id_fieldname) = "QID" Then locfieldnotmatch = True
                        End If


                    End If

                    ' onlycopyvars limits copying to the listed columns, as section A does.
                    ' excludevargroup drops every column whose name contains that text, and the
                    ' generic sections pass QID.
                    If locfieldnotmatch = False Then
                        If onlycopyvars <> "" Then
                            If InStr(onlycopyvars, UCase(id_fieldname) & ";") = 0 Then locfieldnotmatch = True
                        End If
                        If excludevargroup <> "" Then
                            If InStr(UCase(id_fieldname), excludevargroup) >= 1 Then locfieldnotmatch = True
                        End If
                    End If
                    ' QID is never written whatever the rules say, since it identifies the row in
                    ' every WHERE clause.
                    If UCase(id_fieldname) = "QID" Then locfieldnotmatch = True
                    If locfieldnotmatch = False Then

                        On Error Resume Next

                        updatestr = ""
                        ' Values are taken in priority order: picklist conversion, replaced
                        ' column, custom conversion, then the same-named prior column. If the
                        ' prior column is missing, the read fails under Resume Next and updatestr
                        ' stays empty, so the target column is written as Null.
                        If idpicklistfieldname <> "z" And idpicklistfieldname <> Nothing And Not pickListIDClass Is Nothing Then
                            updatestr = ConvertOldPicklistValue("" & rs_prior.Tables("BASE").Rows(0).Item(id_fieldname), pickListIDClass)

                        ElseIf id_oldfieldname <> "z" And id_oldfieldname <> Nothing Then
                            updatestr = "" & rs_prior.Tables("BASE").Rows(0).Item(id_oldfieldname)
                        Else
                            If Not pickListIDClass Is Nothing Then
                                updatestr = Convert_Old_Fieldvalue("" & rs_prior.Tables("BASE").Rows(0).Item(id_newfieldname), pickListIDClass)
                            Else
                                updatestr = "" & rs_prior.Tables("BASE").Rows(0).Item(id_fieldname)
                            End If
                        End If


                        ' Quotes are doubled because the value is placed inside a quoted SQL
                        ' literal.
                        updatestr = Replace(updatestr, "'", "''")

                        ' Fields whose master edit type is 2 must fill the target column exactly.
                        ' A 5-character value for a column of MaxLength 7 is not copied; a history
                        ' entry naming the field is written instead. The column is then set to
                        ' Null, because Nothing compares equal to an empty string.
                        If PublicDeclares.MasterVarcollection(id_fieldname).edittype = 2 AndAlso updatestr <> "" AndAlso maxlen <> updatestr.Length Then
                            ' The history's section comes from a screen set for the field that is
                            ' not a VBID or STEP set, with dashes removed. Get_Single_value may
                            ' return ERROR or an empty string, and GetSection then receives that.
                            Dim origScreenSet As String = GetSection(Get_Single_value("select screensetname from screenlevel_Xwalktest where screenname in (select screenname from views where fieldname = '" & SqlText(id_fieldname) & "') and (screensetname not like '%VBID%' and screensetname not like '%STEP%')", PBPDictConn)).Replace("-", "")
                            Dim histStatus As String = "Data Format Error-Prior Year Copy (" & id_fieldname & ")"
                            AddHistory(qidto, histStatus, origScreenSet, CurrentUser, Now)
                            updatestr = Nothing
                        End If

                        ' some data had a "-" in it from editing the rtf documents by hand
                        If Not IsNothing(updatestr) Then
                            ' A numeric value containing a dash or comma is rewritten without them
                            ' and the user is told; 1,000 becomes 1000 and -5 becomes 5. Dollar
                            ' and percent signs are also stripped in this function.
                            If IsNumeric(updatestr) And (InStr(1, updatestr, "-") > 0 Or InStr(1, updatestr, ",") > 0) Then
                                updatestr = Replace(Replace(updatestr, "-", ""), ",", "")
                                updatestr = Replace(Replace(updatestr, "$", ""), "%", "")
                                Share.MsgBox("Invalid Numeric Value for " & updatestr & ". The invalid dash (-) and comma (,) and dollar sign ($) and percent (%) will be removed from the numeric value.")
                            End If
                        End If

                        On Error GoTo updateerror

                        'WARNING -- if new value is too long to fit in the new database, this script will fail and all processes stop.

                        If maxlen > 255 Then     ' editedtext fields can not be put in an insert string (over 255 chars breaks, so they have to be updated not inserted)
                            ' Columns longer than 255 get their own UPDATE at once, and an empty
                            ' value writes Null. Shorter columns are collected into locstr for a
                            ' combined UPDATE.
                            If updatestr = "" Then
                                locupdatestr = "UPDATE " & tablename & " SET " & id_fieldname & "=Null WHERE QID='" & SqlText(qidto) & "'"
                            Else
                                locupdatestr = "UPDATE " & tablename & " SET " & id_fieldname & "='" & updatestr & "' WHERE QID='" & SqlText(qidto) & "'"
                            End If
                            Transaction.TransactionExecute(PBPDataConn, locupdatestr)
                        Else
                            If updatestr = "" Then
                                locstr = locstr & id_fieldname & "=Null,"
                            Else
                                ' A value longer than the column is cut to maxlen characters
                                ' before it is added to the batch.
                                If Len(Trim(updatestr)) > maxlen Then
                                    locstr = locstr & id_fieldname & "='" & Mid(updatestr, 1, maxlen) & "',"
                                Else
                                    locstr = locstr & id_fieldname & "='" & updatestr & "',"
                                End If
                            End If
                        End If

                    End If

                    ' 5. Commit if counter is equal to 100
                    If lng = 100 Then
                        ' lng starts at 0 and rises after each column, so the first flush happens
                        ' while processing the 101st column and later ones every 100 columns after
                        ' that. This keeps each combined UPDATE to about 100 assignments. The
                        ' trailing comma is removed before the statement is built.
                        If locstr <> "" Then
                            locstr = Mid(locstr, 1, Len(locstr) - 1)
                            locupdatestr = "UPDATE " & tablename & " SET " & locstr & " WHERE QID='" & SqlText(qidto) & "'"
                            Transaction.TransactionExecute(PBPDataConn, locupdatestr)
                            locstr = ""
                        End If
                        lng = 0
                    End If
                    lng = lng + 1
                Next i

                ' if any value left
                If locstr <> "" Then
                    ' Writes whatever the last partial batch collected.
                    locstr = Mid(locstr, 1, Len(locstr) - 1)
                    locupdatestr = "UPDATE " & tablename & " SET " & locstr & " WHERE QID='" & SqlText(qidto) & "'"
                    Transaction.TransactionExecute(PBPDataConn, locupdatestr)
                End If
                rs_current.Dispose()
                rs_prior.Dispose()

                ' at this point we can set the status code to Not Started (0), Complete(3) or Incomplete(2) based on the prior year status
                ' if status is Complete or Incomplete set it to the same value, for anything else default to Incomplete
                If prior_status = "3" Or prior_status = "4" Then
                    ' Prior status 3 or 4 gives 3 when status_option is C and 2 otherwise; prior 2
                    ' gives 2; anything else gives 1. CopyPriorYear passes I, so a prior status of
                    ' 4 ends as 2 in the target.
                    If status_option = "C" Then
                        dostr = "UPDATE PBP SET " & statusArr(0).Key & "='3' WHERE QID='" & SqlText(qidto) & "'"
                        Transaction.TransactionExecute(PBPDataConn, dostr)
                    Else
                        dostr = "UPDATE PBP SET " & statusArr(0).Key & "='2' WHERE QID='" & SqlText(qidto) & "'"
                        Transaction.TransactionExecute(PBPDataConn, dostr)
                    End If
                ElseIf prior_status = "2" Then
                    dostr = "UPDATE PBP SET " & statusArr(0).Key & "='2' WHERE QID='" & SqlText(qidto) & "'"
                    Transaction.TransactionExecute(PBPDataConn, dostr)
                Else
                    dostr = "UPDATE PBP SET " & statusArr(0).Key & "='1' WHERE QID='" & SqlText(qidto) & "'"
                    Transaction.TransactionExecute(PBPDataConn, dostr)
                End If

                ' Set only after the status write, so True means both the data and the status were
                ' written.
                UpdateTable = True
            End If
        End If

        Exit Function
updateerror:
        ' Shows the error and leaves the result False; columns written earlier are not rolled back
        ' here.
        Share.MsgBox("could not update table: " & Err.Description)
Exit0:
    End Function

    'Copies data from Prior year to Current year
    'Exclude 1st column (specified columns)=Database fieldname for the Prior year to be exluded from copying to Current year
    'Replace column (specified columns)=Database fieldname for the Prior year to be copied from AND fieldname for the Current year to be replaced
    ' if not the same one
    'Exclude any other fields not in replace used for PDP,GAP,EWP,COB,CRC,Network db modification
    'Current year and Prior year must be identical in structure
    Public Function UpdateTable_Multiples(ByVal priorConn As String, ByVal qidfrom As String, ByVal qidto As String, ByVal section As String, statusArr As KeyValuePair(Of String, String)(),
        ByVal exclude_fields As Collection, ByVal replace_fields As Collection, ByVal picklist_fields As Collection, ByVal custom_fields As Collection, ByVal status_option As String,
        ByRef NumTables As Integer, Optional hasNewTable As Boolean = False) As Boolean
        ' Copies a section stored across NumTables tables. It first reads every prior table and
        ' holds each column whose name contains _ plus the section. It then walks each current
        ' table, writing values from that hold, and finally sets the section status as UpdateTable
        ' does. A missing prior or current row ends the function with False, and tables written
        ' before that stay written.
        Dim rs_current As DataSet = Nothing, locsql As String = Nothing
        Dim rs_prior As DataSet = Nothing, i As Integer, id_fieldname As String, id_newfieldname As String, id_oldfieldname As String
        Dim maxlen As Integer, locupdatestr As String = "", New_String_Prior_Year As String = ""
        Dim locfieldnotmatch As Boolean = False, updatestr As String = Nothing
        Dim lng As Integer, dostr As String = Nothing
        Dim idpicklistfieldname As String, prior_status As String = "", newstatusA As String = ""
        Dim j As Integer, currentTable As String = Nothing
        Dim pickListIDClass As clsFieldsReplace = Nothing
        ' Keyed by column name across all prior tables. A name repeated in two tables makes Add
        ' raise an exception. Every target column that reaches the value lookup must also have a
        ' key here, or the lookup raises one; with no error handler here, either exception reaches
        ' the caller.
        Dim holdPicklistValues As New Dictionary(Of String, String)()

        UpdateTable_Multiples = False
        ' With hasNewTable True the last table is not read from the prior year; for example,
        ' NumTables 4 reads three prior tables but writes four.
        Dim newMultiples = If(hasNewTable, NumTables - 1, NumTables)

        newstatusA = statusArr(0).Value
        prior_status = statusArr(1).Value
        If newstatusA = "" Then Exit Function
        ' Index 0 is left unused; the tables occupy indexes 1 to NumTables.
        Dim tableArr(0) As String

        'Get table name(s) to be copied
        For j = 1 To NumTables
            ' Builds names such as PBPB13, PBPB13_2, PBPB13_3 and PBPB13_4 for section B13 with 4
            ' tables.
            ReDim Preserve tableArr(j)
            tableArr(j) = "PBP" & section
            If j > 1 Then
                tableArr(j) &= "_" & CStr(j)
            End If
        Next
        ' Section D's second table is PBPD_1 rather than PBPD_2. This needs NumTables of at least
        ' 2, which the D call passes.
        If section = "D" Then
            tableArr(2) = "PBPD_1"
        End If

        'Perform prior status check
        For j = 1 To newMultiples
            locsql = "select * from " & tableArr(j) & " where qid='" & SqlText(qidfrom) & "'"
            rs_prior = Transaction.OpenRecordsetNew(locsql, priorConn)
            If rs_prior Is Nothing Then Share.MsgBox("Cannot read prior years data:" & pubrecseterror) : GoTo Exit0

            If rs_prior.Tables("BASE").Rows.Count > 0 Then

                'Loop through columns of the Prior year table
                'look for active section to create a collection of prior year values for EACH column name
                For i = 0 To rs_prior.Tables("BASE").Columns.Count - 1
                    id_fieldname = rs_prior.Tables("BASE").Columns(i).ColumnName
                    ' Only columns containing _ plus the section are held; for section D, a column
                    ' such as PBP_D_X is kept while QID is not.
                    If id_fieldname.Contains("_" & section) Then
                        id_newfieldname = "z"
                        holdPicklistValues.Add(id_fieldname, Trim("" & rs_prior.Tables("BASE").Rows(0).Item(id_fieldname)))
                    End If
                Next
            Else
                ' A prior table with no row for qidfrom stops the copy before anything is written.
                GoTo Exit0
            End If
        Next j
        pickListIDClass = Nothing
        ' The batch counter runs across all tables rather than per table, so the first flush in a
        ' later table can come after fewer than 100 of its columns.
        lng = 0
        'Start copying
        For j = 1 To NumTables
            currentTable = tableArr(j)
            New_String_Prior_Year = ""
            ' 1.getting value if the current year table
            locsql = "select * from " & currentTable & " where qid='" & SqlText(qidto) & "'"
            rs_current = Transaction.OpenRecordsetNew(locsql, PBPDataConn)
            If rs_current Is Nothing Then Share.MsgBox("Cannot read current years data:" & pubrecseterror) : GoTo Exit0

            If rs_current.Tables("BASE").Rows.Count > 0 Then

                'Loop through columns of the current year table
                For i = 0 To rs_current.Tables("BASE").Columns.Count - 1

                    'get string of column names (separated by commas)
                    ' Also returns fields which have been replaced.  These fields replace old fields in the tables instead of being inserted in a new field.
                    ' these fields exist in other views and the dictionary should never be allowed to delete existing fields in other views.
                    ' begin ignoring fields that have been replaced

                    id_fieldname = rs_current.Tables("BASE").Columns(i).ColumnName
                    maxlen = rs_current.Tables("BASE").Columns(i).MaxLength
                    locfieldnotmatch = False
                    id_newfieldname = "z"
                    id_oldfieldname = "z"
                    idpicklistfieldname = "z"
                    pickListIDClass = Nothing

                    ' Same rule order as UpdateTable, except that errors from these lookups are
                    ' caught by empty Try blocks instead of Resume Next.
                    If Not IsNothing(exclude_fields) Then
                        Try
                            id_newfieldname = If(exclude_fields.Contains(id_fieldname), exclude_fields.Item(id_fieldname).fieldname, "z")
                        Catch

                        End Try
                        If id_newfieldname <> "z" Then locfieldnotmatch = True Else If UCase(id_fieldname) = "QID" Then locfieldnotmatch = True
                    End If

                    If locfieldnotmatch = False And Not IsNothing(replace_fields) Then
                        Try
                            id_newfieldname = If(replace_fields.Contains(id_fieldname), replace_fields.Item(id_fieldname).fieldname, "z")
                        Catch

                        End Try

                        If id_newfieldname <> "z" Then
                            id_oldfieldname = replace_fields.Item(id_fieldname).fieldname_old
                        Else
                            If UCase(id_fieldname) = "QID" Then locfieldnotmatch = True
                        End If
                    End If

                    If locfieldnotmatch = False And Not IsNothing(picklist_fields) Then
                        Try
                            id_newfieldname = If(picklist_fields.Contains(id_fieldname), picklist_fields.Item(id_fieldname).fieldname, "z")
                        Catch

                        End Try

                        If id_newfieldname <> "z" Then
                            idpicklistfieldname = picklist_fields.Item(id_fieldname).fieldname_data_old
                            pickListIDClass = picklist_fields.Item(id_fieldname)
                        Else
                            If UCase(id_fieldname) = "QID" Then locfieldnotmatch = True
                        End If

                    End If

                    If locfieldnotmatch = False And Not IsNothing(custom_fields) Then
                        id_newfieldname = If(custom_fields.Contains(id_fieldname), custom_fields.Item(id_fieldname).fieldname, "z")

                        If id_newfieldname <> "z" Then
                            pickListIDClass = custom_fields.Item(id_fieldname)
                            id_newfieldname = If(pickListIDClass.fieldname_old <> "", pickListIDClass.fieldname_old, id_fieldname)

                        Else
                            If UCase(id_fieldname) = "QID" Then locfieldnotmatch = True
                        End If
                    End If

                    If UCase(id_fieldname) = "QID" Then locfieldnotmatch = True

                    If locfieldnotmatch = False Then
                        updatestr = ""
                        ' Values come from holdPicklistValues rather than a prior row. A picklist
                        ' reads the held value under the rule's fieldname, a replace under
                        ' fieldname_old, and a custom rule under fieldname_old or the same name.
                        If idpicklistfieldname <> "z" And idpicklistfieldname <> Nothing And Not pickListIDClass Is Nothing Then
                            updatestr = ConvertOldPicklistValue(holdPicklistValues(pickListIDClass.fieldname), pickListIDClass)

                        ElseIf id_oldfieldname <> "z" And id_oldfieldname <> Nothing Then
                            updatestr = holdPicklistValues(id_oldfieldname)
                        Else
                            If Not pickListIDClass Is Nothing Then
                                ' For PBP_B13H_AUTH_SERVICES, the literal OVERRIDE is passed
                                ' together with the whole held dictionary instead of a prior
                                ' value.
                                If id_newfieldname = "PBP_B13H_AUTH_SERVICES" Then
                                    updatestr = Convert_Old_Fieldvalue("OVERRIDE", pickListIDClass, holdPicklistValues)
                                Else
                                    updatestr = Convert_Old_Fieldvalue(holdPicklistValues(id_newfieldname), pickListIDClass)
                                End If
                            Else
                                updatestr = holdPicklistValues(id_fieldname)
                            End If
                        End If


                        updatestr = Replace(updatestr, "'", "''")

                        ' Same exact-length check for edit type 2 as in UpdateTable: a mismatch
                        ' writes a history entry and the column is set to Null.
                        If PublicDeclares.MasterVarcollection(id_fieldname).edittype = 2 AndAlso updatestr <> "" AndAlso maxlen <> updatestr.Length Then
                            Dim origScreenSet As String = GetSection(Get_Single_value("select screensetname from screenlevel_Xwalktest where screenname in (select screenname from views where fieldname = '" & SqlText(id_fieldname) & "') and (screensetname not like '%VBID%' and screensetname not like '%STEP%')", PBPDictConn)).Replace("-", "")
                            Dim histStatus As String = "Data Format Error-Prior Year Copy (" & id_fieldname & ")"
                            AddHistory(qidto, histStatus, origScreenSet, CurrentUser, Now)
                            updatestr = Nothing
                        End If

                        If Not IsNothing(updatestr) Then
                            ' Unlike UpdateTable, only dashes and commas are removed here; dollar
                            ' and percent signs stay.
                            If IsNumeric(updatestr) And (InStr(1, updatestr, "-") > 0 Or InStr(1, updatestr, ",") > 0) Then
                                updatestr = Replace(Replace(updatestr, "-", ""), ",", "")
                                Share.MsgBox("Invalid Numeric Value for " & updatestr & ". The invalid dash (-) and comma (,) will be removed from the numeric value.")
                            End If
                        End If

                        'WARNING -- if new value is too long to fit in the new database, this script will fail and all processes stop.

                        If maxlen > 255 Then     ' editedtext fields can not be put in an insert string (over 255 chars breaks, so they have to be updated not inserted)
                            If updatestr = "" Then
                                locupdatestr = "UPDATE " & tableArr(j) & " SET " & id_fieldname & "=Null WHERE QID='" & SqlText(qidto) & "'"
                            Else
                                locupdatestr = "UPDATE " & tableArr(j) & " SET " & id_fieldname & "='" & updatestr & "' WHERE QID='" & SqlText(qidto) & "'"
                            End If
                            Transaction.TransactionExecute(PBPDataConn, locupdatestr)
                        Else
                            If updatestr = "" Then
                                New_String_Prior_Year = New_String_Prior_Year & id_fieldname & "=Null,"
                            Else
                                If Len(Trim(updatestr)) > maxlen Then
                                    New_String_Prior_Year = New_String_Prior_Year & id_fieldname & "='" & Mid(updatestr, 1, maxlen) & "',"
                                Else
                                    New_String_Prior_Year = New_String_Prior_Year & id_fieldname & "='" & updatestr & "',"
                                End If
                            End If
                        End If

                    End If

                    'Limits the length of strings passed to transactionexecute
                    If lng >= 100 Then    ' Run every 100 columns at once
                        ' Flushes the pending assignments for the current table once the shared
                        ' counter reaches 100.
                        If New_String_Prior_Year <> "" Then
                            New_String_Prior_Year = Mid(New_String_Prior_Year, 1, Len(New_String_Prior_Year) - 1)
                            locupdatestr = "UPDATE " & tableArr(j) & " SET " & New_String_Prior_Year & " WHERE QID='" & SqlText(qidto) & "'"
                            Transaction.TransactionExecute(PBPDataConn, locupdatestr)
                            New_String_Prior_Year = ""
                        End If
                        lng = 0
                    End If
                    lng = lng + 1
                Next i

                ' if any value left
                If New_String_Prior_Year <> "" Then
                    New_String_Prior_Year = Mid(New_String_Prior_Year, 1, Len(New_String_Prior_Year) - 1)
                    locupdatestr = "UPDATE " & tableArr(j) & " SET " & New_String_Prior_Year & " WHERE QID='" & SqlText(qidto) & "'"
                    Transaction.TransactionExecute(PBPDataConn, locupdatestr)
                End If
            Else
                GoTo Exit0
            End If
        Next j ' Repeats for next table, or exits loop if NumTables is reached

        rs_current.Dispose()
        rs_prior.Dispose()

        ' at this point we can set the status code to Not Started (0), Complete(3) or Incomplete(2) based on the prior year status
        ' if status is Complete or Incomplete set it to the same value, for anything else default to Incomplete (2)
        If prior_status = "3" Or prior_status = "4" Then
            ' Same status rule as UpdateTable. CopyPriorYear passes an empty status_option, so a
            ' prior status of 3 or 4 gives 2.
            If status_option = "C" Then
                dostr = "UPDATE PBP SET " & statusArr(0).Key & "='3' WHERE QID='" & SqlText(qidto) & "'"
                Transaction.TransactionExecute(PBPDataConn, dostr)
            Else
                dostr = "UPDATE PBP SET " & statusArr(0).Key & "='2' WHERE QID='" & SqlText(qidto) & "'"
                Transaction.TransactionExecute(PBPDataConn, dostr)
            End If
        ElseIf prior_status = "2" Then
            dostr = "UPDATE PBP SET " & statusArr(0).Key & "='2' WHERE QID='" & SqlText(qidto) & "'"
            Transaction.TransactionExecute(PBPDataConn, dostr)
        Else
            dostr = "UPDATE PBP SET " & statusArr(0).Key & "='1' WHERE QID='" & SqlText(qidto) & "'"
            Transaction.TransactionExecute(PBPDataConn, dostr)
        End If

        UpdateTable_Multiples = True
Exit0:
    End Function

    ''' <summary>
    ''' Maps status codes 1 to 4 to the text shown in the plan lists. Any other code, including
    ''' empty, returns Nothing, because the function ends without a Return.
    ''' </summary>
    Friend Function Get_Status_A(status_code As String) As String

        On Error Resume Next
        If status_code = "1" Then
            Return "New"
        ElseIf status_code = "2" Then
            Return "Incomplete"
        ElseIf status_code = "3" Then
            Return "A Complete"
        ElseIf status_code = "4" Then
            Return "Plan Ready for Upload"
        End If
    End Function

    ''' <summary>
    ''' Sizes each column to the width of its header text.
    ''' </summary>
    Public Sub ResizeListView(ByVal listview1 As System.Windows.Forms.ListView)
        Dim i As Integer
        For i = 0 To listview1.Columns.Count - 1
            listview1.AutoResizeColumn(i, System.Windows.Forms.ColumnHeaderAutoResizeStyle.HeaderSize)
        Next i
    End Sub

    ''' <summary>
    ''' Replaces all of qidto's rows in a multi-row table with copies of qidfrom's rows. It deletes
    ''' the target rows, then, for each prior row, inserts a row holding QID and the key columns,
    ''' reads it back by those keys and updates the remaining columns using UpdateTable's rule
    ''' handling. Tables whose names contain VBID are written through VBIDDataConn and others
    ''' through PBPDataConn. Reads come from priorConn, which callers point at the prior VBID file
    ''' for VBID tables. It returns True when the prior table had at least one row.
    ''' </summary>
    Public Function DropInsertTable(ByVal priorConn As String, ByVal qidfrom As String, ByVal qidto As String, ByVal tablename As String, ByVal keyidfield_arr() As String, ByVal hassquish_and_status As Boolean,
        ByVal exclude_fields As Collection, ByVal replace_fields As Collection, ByVal picklist_fields As Collection, ByVal custom_fields As Collection,
        ByVal fromVBID As Boolean, ByVal toVBID As Boolean) As Boolean
        Dim rs_current As DataSet = Nothing, locsql As String = Nothing
        Dim rs_prior As DataSet = Nothing, i As Integer, id_fieldname As String, id_newfieldname As String, id_customIDfieldname As String
        Dim maxlen As Integer, locupdatestr As String = "", New_String_Prior_Year As String, locvaluesstr As String = ""
        Dim valuesstr As String = "", keystring As String = ""
        Dim locfieldnotmatch As Boolean
        Dim locid As String, j As Integer, picklistValue As String
        Dim pickListIDClass As clsFieldsReplace
        Dim lng As Integer
        On Error GoTo updateerror


        DropInsertTable = False

        ' The delete runs before the prior rows are read. If there are no prior rows or the read
        ' fails, the target ends with no rows and the result is False.
        locupdatestr = "DELETE FROM " & tablename & " WHERE QID='" & SqlText(qidto) & "'"

        If tablename.Contains("VBID") Then
            Transaction.TransactionExecute(VBIDDataConn, locupdatestr)
        Else
            Transaction.TransactionExecute(PBPDataConn, locupdatestr)
        End If

        locsql = "select * from " & tablename & " where qid='" & SqlText(qidfrom) & "'"
        rs_prior = Transaction.OpenRecordsetNew(locsql, priorConn)
        If rs_prior Is Nothing Then Share.MsgBox("Cannot read prior years data:" & pubrecseterror) : Exit Function


        If rs_prior.Tables("BASE").Rows.Count > 0 Then
            'number of records to be inserted

            For j = 0 To rs_prior.Tables("BASE").Rows.Count - 1 Step 1
                keystring = ""
                locvaluesstr = ""
                locsql = ""
                ' Up to three key columns are used, skipping empty slots. For example, the keys
                ' MRX_TIER_BENEFIT_TYPE, MRX_TIER_TYPE_ID and MRX_TIER_ID with prior values 1, 2
                ' and 3 give that column list, the values '1','2','3', and a filter of AND key =
                ' value for each, used to find the inserted row again.
                For i = 0 To 2 Step 1 ' fairly safe assumption that key will not contain more than 3 fields
                    If keyidfield_arr(i) <> "" Then
                        keystring = keystring & keyidfield_arr(i) & ","
                        id_customIDfieldname = rs_prior.Tables(0).Rows(j)(keyidfield_arr(i)) & ""
                        locvaluesstr = locvaluesstr & "'" & SqlText(id_customIDfieldname) & "',"
                        locsql = locsql & " AND " & keyidfield_arr(i) & "='" & SqlText(id_customIDfieldname) & "' "
                    End If
                Next i
                ' Removes the trailing commas. Every caller here sets slot 0, so neither list is
                ' empty.
                keystring = UCase(Mid(keystring, 1, Len(keystring) - 1))
                locvaluesstr = Mid(locvaluesstr, 1, Len(locvaluesstr) - 1)
                If hassquish_and_status Then
                    ' With hassquish_and_status, SQUISHID is the target qid followed by the first
                    ' key's value, so ABCDE123456 with key value 7 gives ABCDE1234567. STATUS is
                    ' copied from the prior row.
                    locupdatestr = "INSERT INTO " & tablename & " (QID,SQUISHID,STATUS," & keystring & ") VALUES('" & SqlText(qidto) & "','" & SqlText(qidto & rs_prior.Tables("BASE").Rows(j).Item(keyidfield_arr(0))) & "','" & SqlText("" & rs_prior.Tables("BASE").Rows(j).Item("status")) & "'," & locvaluesstr & ")"
                Else
                    locupdatestr = "INSERT INTO " & tablename & " (QID," & keystring & ") VALUES('" & SqlText(qidto) & "'," & locvaluesstr & ")"
                End If
                If tablename.Contains("VBID") Then
                    Transaction.TransactionExecute(VBIDDataConn, locupdatestr)
                Else
                    Transaction.TransactionExecute(PBPDataConn, locupdatestr)
                End If

                ' Reads back the newly inserted row through the key filter, so the column updates
                ' below touch only that row.
                locupdatestr = "select * from " & tablename & " where qid='" & SqlText(qidto) & "' " & " " & locsql

                If tablename.Contains("VBID") Then
                    rs_current = Transaction.OpenRecordsetNew(locupdatestr, VBIDDataConn)
                Else
                    rs_current = Transaction.OpenRecordsetNew(locupdatestr, PBPDataConn)
                End If


                If rs_current Is Nothing Then Share.MsgBox("Cannot read current years data:" & pubrecseterror) : Exit Function
                If rs_current.Tables("BASE").Rows.Count > 0 Then
                Else
                    ' If the inserted row cannot be found, this prior row's other columns are
                    ' skipped and the next row is processed.
                    GoTo exitfor
                End If

                'Iterates for each column of fields
                For i = 0 To rs_current.Tables("BASE").Columns.Count - 1 Step 1
                    ' start deleting or replacing fields.
                    id_fieldname = rs_current.Tables("BASE").Columns(i).ColumnName
                    maxlen = rs_current.Tables("BASE").Columns(i).MaxLength
                    pickListIDClass = Nothing
                    locfieldnotmatch = False
                    'get name of the NEW and OLD fieldname it will replace
                    locid = "z"
                    id_newfieldname = "z"
                    picklistValue = "z"
                    On Error Resume Next

                    locid = If((exclude_fields IsNot Nothing) AndAlso exclude_fields.Contains(id_fieldname), exclude_fields.Item(id_fieldname).fieldname, "z")
                    On Error GoTo updateerror
                    If locid <> "z" Then
                        locfieldnotmatch = True
                    Else
                        ' QID, SQUISHID, STATUS and the key columns were set by the insert, so
                        ' they are not updated again. The key test looks for the upper-cased name
                        ' followed by a comma in the key list.
                        If UCase(id_fieldname) <> "QID" And UCase(id_fieldname) <> "SQUISHID" And UCase(id_fieldname) <> "STATUS" And InStr(keystring & ",", UCase(id_fieldname) & ",") = 0 Then
                        Else
                            locfieldnotmatch = True
                        End If
                    End If


                    ' For a Replace rule, id_newfieldname holds the prior column to read, taken
                    ' from fieldname_old.
                    If locfieldnotmatch = False And replace_fields IsNot Nothing Then
                        On Error Resume Next
                        locid = If(replace_fields.Contains(id_fieldname), replace_fields.Item(id_fieldname).fieldname, "z")
                        On Error GoTo updateerror
                        If locid <> "z" Then
                            id_newfieldname = replace_fields.Item(id_fieldname).fieldname_old
                        Else
                            If UCase(id_fieldname) <> "QID" And UCase(id_fieldname) <> "SQUISHID" And UCase(id_fieldname) <> "STATUS" And InStr(keystring & ",", UCase(id_fieldname) & ",") = 0 Then
                            Else
                                locfieldnotmatch = True
                            End If
                        End If
                    End If
                    If locfieldnotmatch = False And picklist_fields IsNot Nothing Then
                        On Error Resume Next

                        locid = If(picklist_fields.Contains(id_fieldname), picklist_fields.Item(id_fieldname).fieldname, "z")
                        On Error GoTo updateerror
                        If locid <> "z" Then
                            picklistValue = picklist_fields.Item(id_fieldname).fieldname_data_old
                            pickListIDClass = picklist_fields.Item(id_fieldname)
                        Else
                            If UCase(id_fieldname) <> "QID" And UCase(id_fieldname) <> "SQUISHID" And UCase(id_fieldname) <> "STATUS" And InStr(keystring & ",", UCase(id_fieldname) & ",") = 0 Then
                            Else
                                locfieldnotmatch = True
                            End If
                        End If
                    End If
                    If locfieldnotmatch = False And custom_fields IsNot Nothing Then

                        On Error Resume Next

                        locid = If(custom_fields.Contains(id_fieldname), custom_fields.Item(id_fieldname).fieldname, "z")
                        On Error GoTo updateerror
                        If locid <> "z" Then
                            'it was determined that a custom replace would count as MORE than one kind of custom replace
                            'which (in effect, means that the key field would become not a key or it would be in multiple tables)
                            On Error Resume Next
                            ' For a Custom rule, locid becomes the prior column to read:
                            ' fieldname_old, or the same name when that is empty.
                            pickListIDClass = custom_fields.Item(id_fieldname)
                            locid = If(pickListIDClass.fieldname_old <> "", pickListIDClass.fieldname_old, id_fieldname)
                            On Error GoTo updateerror
                        Else
                            If UCase(id_fieldname) = "QID" Then
                                locfieldnotmatch = True
                            End If
                        End If
                    End If
                    ' end making any changes to a custom replace in the prior year
                    If locfieldnotmatch = False Then

                        On Error Resume Next

                        New_String_Prior_Year = ""
                        ' Values are taken in the same order as in UpdateTable: picklist
                        ' conversion, replaced column, custom conversion through the prior column
                        ' in locid, then the same-named column. Each reads prior row j.
                        If picklistValue <> "z" And picklistValue <> Nothing And pickListIDClass IsNot Nothing Then
                            New_String_Prior_Year = ConvertOldPicklistValue("" & rs_prior.Tables("BASE").Rows(j).Item(id_fieldname), pickListIDClass)

                        ElseIf id_newfieldname <> "z" And id_newfieldname <> Nothing Then
                            New_String_Prior_Year = "" & rs_prior.Tables("BASE").Rows(j).Item(id_newfieldname)
                        Else
                            If pickListIDClass IsNot Nothing Then
                                New_String_Prior_Year = Convert_Old_Fieldvalue("" & rs_prior.Tables("BASE").Rows(j).Item(locid), pickListIDClass)
                            Else
                                New_String_Prior_Year = "" & rs_prior.Tables("BASE").Rows(j).Item(id_fieldname)
                            End If
                        End If

                        New_String_Prior_Year = Replace(New_String_Prior_Year, "'", "''")

                        On Error GoTo updateerror


                        'WARNING -- if new value is too long to fit in the new database, this script will fail and all processes stop.

                        If maxlen > 255 Then     ' editedtext fields can not be put in an insert string (over 255 chars breaks, so they have to be updated not inserted)
                            ' Long columns get an immediate UPDATE restricted by the key filter;
                            ' other columns collect in valuesstr.
                            If New_String_Prior_Year = "" Then
                                locupdatestr = "UPDATE " & tablename & " SET " & id_fieldname & "=Null WHERE QID='" & SqlText(qidto) & "' " & locsql
                            Else
                                locupdatestr = "UPDATE " & tablename & " SET " & id_fieldname & "='" & New_String_Prior_Year & "' WHERE QID='" & SqlText(qidto) & "' " & locsql
                            End If
                            If tablename.Contains("VBID") Then
                                Transaction.TransactionExecute(VBIDDataConn, locupdatestr)
                            Else
                                Transaction.TransactionExecute(PBPDataConn, locupdatestr)
                            End If

                        Else
                            If New_String_Prior_Year = "" Then
                                valuesstr = valuesstr & id_fieldname & "=Null,"
                            Else
                                If Len(Trim(New_String_Prior_Year)) > maxlen Then
                                    valuesstr = valuesstr & id_fieldname & "='" & Mid(New_String_Prior_Year, 1, maxlen) & "',"
                                Else
                                    valuesstr = valuesstr & id_fieldname & "='" & New_String_Prior_Year & "',"
                                End If
                            End If
                        End If

                    End If
                    ' Batches are flushed every 100 columns with the key filter appended, so only
                    ' the row inserted for prior row j is updated.
                    If lng = 100 Then
                        If valuesstr <> "" Then
                            valuesstr = Mid(valuesstr, 1, Len(valuesstr) - 1)
                            locupdatestr = "UPDATE " & tablename & " SET " & valuesstr & " WHERE QID='" & SqlText(qidto) & "' " & locsql
                            If tablename.Contains("VBID") Then
                                Transaction.TransactionExecute(VBIDDataConn, locupdatestr)
                            Else
                                Transaction.TransactionExecute(PBPDataConn, locupdatestr)
                            End If

                            valuesstr = ""
                        End If
                        lng = 0   ' Resets counter
                    End If
                    lng = lng + 1

                Next i
                ' if any value left
                If valuesstr <> "" Then
                    valuesstr = Mid(valuesstr, 1, Len(valuesstr) - 1)
                    locupdatestr = "UPDATE " & tablename & " SET " & valuesstr & " WHERE QID='" & SqlText(qidto) & "' " & locsql
                    If tablename.Contains("VBID") Then
                        Transaction.TransactionExecute(VBIDDataConn, locupdatestr)
                    Else
                        Transaction.TransactionExecute(PBPDataConn, locupdatestr)
                    End If
                    valuesstr = ""
                End If
exitfor:
            Next j

            rs_current.Dispose()
            rs_prior.Dispose()
            DropInsertTable = True
        End If
        Exit Function
updateerror:
        Share.MsgBox("could not update table: " & Err.Description)
    End Function

    ''' <summary>
    ''' Empties the three key slots so a table with fewer keys does not inherit keys from the
    ''' previous DropInsertTable call. The array must have at least three elements.
    ''' </summary>
    Public Sub ClearIDArr(ByRef keyidfield_arr() As String)
        keyidfield_arr(0) = ""
        keyidfield_arr(1) = ""
        keyidfield_arr(2) = ""
    End Sub

    ''' <summary>
    ''' Turns an enrollee type code into the text shown in ValidateCopy's messages; any code other
    ''' than 1 or 2 reads as Not Entered.
    ''' </summary>
    Public Function LookupBenCov(thevalue As String) As String

        If thevalue = "" Then
            Return "Not Entered"
        ElseIf thevalue = "1" Then
            Return "Part A and Part B"
        ElseIf thevalue = "2" Then
            Return "Part B only"
        Else
            Return "Not Entered"
        End If
    End Function

    ''' <summary>
    ''' Codes 1, 2 and 3 give Full, No and Partial Network; anything else, including empty, reads as
    ''' Not Entered.
    ''' </summary>
    Public Function LookupNetwork(thevalue As String) As String

        If thevalue = "" Then
            Return "Not Entered"
        ElseIf thevalue = "1" Then
            Return "Full Network"
        ElseIf thevalue = "2" Then
            Return "No Network"
        ElseIf thevalue = "3" Then
            Return "Partial Network"
        Else
            Return "Not Entered"
        End If
    End Function

    ''' <summary>
    ''' Formats a qid as 5-3-3 with dashes, so ABCDE123456 gives ABCDE-123-456. It is used in
    ''' history entries and messages.
    ''' </summary>
    Private Function FormatQID(qid As String) As String
        Return Mid(qid, 1, 5) & "-" & Mid(qid, 6, 3) & "-" & Mid(qid, 9, 3)
    End Function

    ''' <summary>
    ''' Turns the lookup rows for one section and change type into a Collection of clsFieldsReplace
    ''' keyed by fieldname. The copy functions query it with Contains and Item by target column
    ''' name. Text fields are trimmed and the numeric ones go through Val, so an empty edittype or
    ''' length becomes 0 and 12x becomes 12.
    ''' </summary>
    Private Function GetPriorYearCopyNewFields(lookup As IEnumerable(Of DataRow)) As Collection
        Dim rs_current As DataSet = New DataSet, current_fields_collection As Microsoft.VisualBasic.Collection
        Dim j As Integer = 0
        Dim newfieldvar As clsFieldsReplace
        Try
            ' CopyToDataTable raises on an empty sequence, which the caller avoids by checking Any
            ' first; any error here is swallowed.
            rs_current.Tables.Add(lookup.CopyToDataTable)
            rs_current.Tables(0).TableName = "BASE"
        Catch

        End Try
        If rs_current Is Nothing Then Share.MsgBox("Cannot read current years data dictionary:" & pubrecseterror) : Exit Function
        current_fields_collection = New Microsoft.VisualBasic.Collection
        While j <= rs_current.Tables("BASE").Rows.Count - 1
            newfieldvar = New clsFieldsReplace
            newfieldvar.fieldname = Trim("" & rs_current.Tables("BASE").Rows(j).Item("fieldname"))
            newfieldvar.fieldname_old = Trim("" & rs_current.Tables("BASE").Rows(j).Item("fieldname_old"))
            newfieldvar.section = Trim("" & rs_current.Tables("BASE").Rows(j).Item("section"))
            newfieldvar.changetype = Trim("" & rs_current.Tables("BASE").Rows(j).Item("change_type"))
            newfieldvar.fieldvalue = Trim("" & rs_current.Tables("BASE").Rows(j).Item("fieldvalue"))
            newfieldvar.fieldname_old_value = Trim("" & rs_current.Tables("BASE").Rows(j).Item("fieldvalue_old"))
            newfieldvar.edittype = Val(Trim("" & rs_current.Tables("BASE").Rows(j).Item("edittype")))
            newfieldvar.edittype_old = Val(Trim("" & rs_current.Tables("BASE").Rows(j).Item("edittype_old")))
            newfieldvar.length = Val(Trim("" & rs_current.Tables("BASE").Rows(j).Item("fieldlen")))
            newfieldvar.FieldLen_old = Val(Trim("" & rs_current.Tables("BASE").Rows(j).Item("fieldlen_old")))
            newfieldvar.fielddata = Trim("" & rs_current.Tables("BASE").Rows(j).Item("fielddata"))
            newfieldvar.fieldname_data_old = Trim("" & rs_current.Tables("BASE").Rows(j).Item("fielddata_old"))
            ' Collection keys must be unique, so a second rule with the same fieldname makes this
            ' Add raise an ArgumentException.
            current_fields_collection.Add(newfieldvar, newfieldvar.fieldname)
            newfieldvar = Nothing
            j = j + 1
        End While
        rs_current.Dispose()
        rs_current = Nothing
        Return current_fields_collection
    End Function

    ''' <summary>
    ''' Removes from a semicolon-separated value each entry that fieldname_old_value lists and
    ''' fieldvalue does not. For example, oldVal 1;2;3; with fieldname_old_value 2;3 and fieldvalue
    ''' 3; gives 1;3;, because 2 is dropped and 3 is kept. Adding a leading semicolon makes each
    ''' entry match whole. An entry is found only when a semicolon follows it, so the last entries
    ''' of oldVal and fieldvalue need a trailing one to take part.
    ''' </summary>
    Public Function ConvertOldPicklistValue(oldVal As String, locField As clsFieldsReplace) As String
        If oldVal = "" Then Return ""

        Dim stripList = ";" & oldVal
        Dim keepList() = locField.fieldname_old_value.TrimEnd(";").Split(";")
        Dim isNew = ";" & locField.fieldvalue
        For Each val As String In keepList
            If Not isNew.Contains(";" & val & ";") AndAlso stripList.Contains(";" & val & ";") Then
                stripList = stripList.Replace(";" & val & ";", ";")
            End If
        Next

        Return stripList.TrimStart(";")

    End Function

    ''' <summary>
    ''' Converts a prior value according to the rule's edittype. Types 1 and 7 return it unchanged.
    ''' Type 2 reorders characters for a few named fields and returns other fields unchanged. Any
    ''' other type shows an error code and returns an empty string, and empty input returns empty.
    ''' </summary>
    Public Function Convert_Old_Fieldvalue(oldvalue As String, locField As clsFieldsReplace, Optional dataCollection As Dictionary(Of String, String) = Nothing) As String
        If oldvalue = "" Then Return ""
        Try


            Select Case locField.edittype
                Case 2
                    ' Moves the first character to the end: ABCDEFG becomes BCDEFGA.
                    If locField.fieldname = "MRX_D_PMM_FLEX_CHK" Then
                        ' convert Sun, Mon, Tue , Wed, Thur, Fri, Sat to Mon, Tue, Wed, Thur, Fri, Sat and Sun
                        Return Mid(oldvalue, 2, 1) & Mid(oldvalue, 3, 1) & Mid(oldvalue, 4, 1) & Mid(oldvalue, 5, 1) & Mid(oldvalue, 6, 1) & Mid(oldvalue, 7, 1) & Mid(oldvalue, 1, 1)
                    ElseIf locField.fieldname = "PBP_B14E_MAXENR_EHC" Then
                        ' Puts the sixth character first and drops the first, so ABCDEF becomes
                        ' FBCDE; the three fields below follow the same rule.
                        Return Mid(oldvalue, 6, 1) & Mid(oldvalue, 2, 1) & Mid(oldvalue, 3, 1) & Mid(oldvalue, 4, 1) & Mid(oldvalue, 5, 1)
                    ElseIf locField.fieldname = "PBP_B14E_COINS_EHC" Then
                        Return Mid(oldvalue, 6, 1) & Mid(oldvalue, 2, 1) & Mid(oldvalue, 3, 1) & Mid(oldvalue, 4, 1) & Mid(oldvalue, 5, 1)
                    ElseIf locField.fieldname = "PBP_B14E_COPAY_EHC" Then
                        Return Mid(oldvalue, 6, 1) & Mid(oldvalue, 2, 1) & Mid(oldvalue, 3, 1) & Mid(oldvalue, 4, 1) & Mid(oldvalue, 5, 1)
                    ElseIf locField.fieldname = "PBP_B14E_DED_EHC" Then
                        Return Mid(oldvalue, 6, 1) & Mid(oldvalue, 2, 1) & Mid(oldvalue, 3, 1) & Mid(oldvalue, 4, 1) & Mid(oldvalue, 5, 1)
                    ElseIf locField.fieldname = "PBP_B19A_VBD_TYPE" Then
                        ' Gives 0 followed by the second and first characters, so AB becomes 0BA;
                        ' any characters after the second are dropped.
                        Return "0" & Mid(oldvalue, 2, 1) & Mid(oldvalue, 1, 1)
                    Else
                        Return oldvalue
                    End If
                Case 1
                    Return oldvalue
                Case 7
                    Return oldvalue
            End Select
            ' Reached only for edittypes not handled above.
            Share.MsgBox("Error ID: COF447x")
        Catch
            Share.MsgBox("Error converting from prior year data. Field: " & locField.fieldname & doubleHardReturn & Err.Description)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Sets the four rule collections the copy functions take for one section, or Nothing for a
    ''' change type with no rules there. Called without a section, it sets all four to Nothing. New
    ''' rules become the exclude list. The ByRef parameters are the caller's own variables, so
    ''' CopyPriorYear's collections change in place.
    ''' </summary>
    Private Sub RefreshVarCollections(priorYearCollection As Microsoft.VisualBasic.Collection, ByRef excluded As Microsoft.VisualBasic.Collection,
    ByRef replace As Microsoft.VisualBasic.Collection,
    ByRef picklist As Microsoft.VisualBasic.Collection,
      ByRef custom As Microsoft.VisualBasic.Collection, Optional section As String = Nothing)
        excluded = Nothing
        replace = Nothing
        picklist = Nothing
        custom = Nothing
        If Not String.IsNullOrEmpty(section) Then
            excluded = If(priorYearCollection("New").contains(section), priorYearCollection("New").item(section), Nothing)
            replace = If(priorYearCollection("Replace").contains(section), priorYearCollection("Replace").item(section), Nothing)
            picklist = If(priorYearCollection("Picklist").contains(section), priorYearCollection("Picklist").item(section), Nothing)
            custom = If(priorYearCollection("Custom").contains(section), priorYearCollection("Custom").item(section), Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Doubles single quotes so text can sit inside a quoted SQL literal; it's becomes it''s.
    ''' </summary>
    Private Function SqlText(value As String) As String
        Return Replace(value, "'", "''")
    End Function

End Module
