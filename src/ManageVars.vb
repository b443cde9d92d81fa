' Loads a screen's variable definitions from dictionary recordsets into keyed VB Collections. It
' builds the lookup lists their controls show, groups a form's controls by variable name, and then
' adjusts which variables are read-only or enabled from the plan's saved tier data in the pbpmrx
' tables. Load_Dictionary_Variables fills the Varcollection that Load_Controls_Into_Collection,
' Load_Dictionary_Rules_Medquest, SwitchToReadOnlyVars and CustomEnableRules then read. Most
' branches depend on shared de_public state: screenset name, tier mode and plan ids.
' LoadMasterPCFile fills the global MasterVarcollection, which GetFieldData caches into and
' SwitchToReadOnlyVars reads, so it should be loaded before those two calls.
Imports System.Text.RegularExpressions

Module ManageVars

    ''' <summary>
    ''' Replaces the caller's Varcollection with one clsSuperVar per SCREENVARS row for screen_name.
    ''' It reads SCREENVARS_CUSTOM instead when the screenset is MRXSS000 in tier mode. Each entry
    ''' is keyed by its upper-cased, trimmed name: fieldname_display in the MRXSS000 tier case,
    ''' fieldname otherwise. A duplicate key or an unconvertible column value throws inside the
    ''' loop. The Catch then shows a message, and the caller keeps the entries added before the
    ''' failure.
    ''' </summary>
    Public Sub Load_Dictionary_Variables(ByRef Varcollection As Collection, ByVal screen_name As String)
        Dim i As Integer
        Dim supervar As clsSuperVar
        Dim recordset As System.Data.DataSet = Nothing
        Dim recdMaster As DataRow
        Dim tabCount As Integer
        Try
            ' Varcollection is ByRef, so the caller's variable points at the new, empty Collection
            ' even if loading fails below.
            Varcollection = Nothing
            Varcollection = New Collection

            If (de_public.public_de_screensetname = "MRXSS000" And de_public.tier) Then
                ' A quote inside screen_name is doubled so it stays inside the SQL string literal.
                recordset = GetRecordSetsWithWhere("SCREENVARS_CUSTOM", " screenname='" & Replace(screen_name, "'", "''") & "'")
            Else
                recordset = GetRecordSetsWithWhere("SCREENVARS", " screenname='" & Replace(screen_name, "'", "''") & "'")
            End If
            For i = 0 To recordset.Tables("BASE").Rows.Count - 1
                recdMaster = recordset.Tables("BASE").Rows(i)
                supervar = New clsSuperVar
                ' tabCount starts at 0 and is incremented before use, so the first row gets tab
                ' index 1, the second 2, and so on in recordset order.
                tabCount = tabCount + 1
                ' Appending "" turns a DBNull pcfile into an empty string; fieldname is read
                ' without that step.
                supervar.pcfile = recdMaster("pcfile") & ""
                supervar.fieldname = recdMaster("fieldname")
                If Trim(recdMaster("help") & "") <> "" Then
                    ' From 240 trimmed characters up, the help text is fetched by field name
                    ' through GetDictionaryValue; shorter text is taken from the row, and an empty
                    ' or null column leaves help as Nothing.
                    If Len(Trim(recdMaster("help") & "")) >= 240 Then
                        supervar.help = GetDictionaryValue(supervar.fieldname, "HELP")
                    Else
                        supervar.help = recdMaster("help")
                    End If
                Else
                    supervar.help = Nothing
                End If
                ' Title precedence is memotitle first, fetched through GetDictionaryValue when 240
                ' or more characters long, then view_fieldtitle, then fieldtitle.
                If Trim(recdMaster("memotitle") & "") <> "" Then
                    If Len(Trim(recdMaster("memotitle") & "")) >= 240 Then
                        supervar.title = GetDictionaryValue(supervar.fieldname, "MEMOTITLE")
                    Else
                        supervar.title = recdMaster("memotitle")
                    End If
                Else
                    If Trim(recdMaster("view_fieldtitle") & "") <> "" Then
                        supervar.title = recdMaster("view_fieldtitle")
                    Else
                        supervar.title = recdMaster("fieldtitle")
                    End If
                End If

                supervar.shorttitle = recdMaster("title")
                supervar.disabled = False

                ' Either read-only column being True makes the field read-only; a PREPOP_READONLY
                ' of -1 then also disables it and forces read-only regardless of those two
                ' columns.
                If (recdMaster("mreadonly") = True Or recdMaster("readonly") = True) Then
                    supervar.svreadonly = True
                Else
                    supervar.svreadonly = False
                End If
                If recdMaster("PREPOP_READONLY") = -1 Then
                    supervar.disabled = True
                    supervar.svreadonly = True
                End If
                ' The range values and their message are kept as strings, with nulls turned into
                ' "".
                supervar.minimum = recdMaster("minimum") & ""
                supervar.maximum = recdMaster("maximum") & ""
                supervar.minmax_message = recdMaster("minmax_message") & ""

                'MMP Min Max 
                supervar.medicare_covered_outnetwork_max = recdMaster("medicare_covered_outnetwork_max") & ""
                supervar.medicare_covered_innetwork_max = recdMaster("medicare_covered_innetwork_max") & ""

                supervar.mandatory = recdMaster("mandatory")
                supervar.dataformat = recdMaster("fieldformat") & ""
                supervar.length = recdMaster("fieldlen")
                supervar.edittype = recdMaster("edittype")
                ' Comparing a string with Nothing in VB treats Nothing as "", so the first test
                ' means fielddata is non-empty. Edit types 39, 40 and 3 skip this branch because
                ' they build their lists from other sources below. Edit type 51 reaches its own
                ' branch only when fielddata is empty, since a non-empty value is taken here
                ' first.
                If recdMaster("fielddata") & "" <> Nothing And recdMaster("edittype") <> 39 And recdMaster("edittype") <> 40 And recdMaster("edittype") <> 3 Then
                    ' These six MRX_TIER_LOCAT fields take their item list from GetFieldData, that
                    ' is, the master table, instead of the row; the value list still comes from
                    ' the row's fieldvalue.
                    If recdMaster("fieldname") = "MRX_TIER_LOCAT_RSTD" Then
                        supervar.lookup = Build_Lookup(GetFieldData("MRX_TIER_LOCAT_RSTD") & "", recdMaster("fieldvalue") & "")
                    ElseIf recdMaster("fieldname") = "MRX_TIER_LOCAT_RSPLT" Then
                        supervar.lookup = Build_Lookup(GetFieldData("MRX_TIER_LOCAT_RSPLT") & "", recdMaster("fieldvalue") & "")
                    ElseIf recdMaster("fieldname") = "MRX_TIER_LOCAT_OON" Then
                        supervar.lookup = Build_Lookup(GetFieldData("MRX_TIER_LOCAT_OON") & "", recdMaster("fieldvalue") & "")
                    ElseIf recdMaster("fieldname") = "MRX_TIER_LOCAT_MOSTD" Then
                        supervar.lookup = Build_Lookup(GetFieldData("MRX_TIER_LOCAT_MOSTD") & "", recdMaster("fieldvalue") & "")
                    ElseIf recdMaster("fieldname") = "MRX_TIER_LOCAT_MOSPLT" Then
                        supervar.lookup = Build_Lookup(GetFieldData("MRX_TIER_LOCAT_MOSPLT") & "", recdMaster("fieldvalue") & "")
                    ElseIf recdMaster("fieldname") = "MRX_TIER_LOCAT_LTC" Then
                        supervar.lookup = Build_Lookup(GetFieldData("MRX_TIER_LOCAT_LTC") & "", recdMaster("fieldvalue") & "")
                    ElseIf recdMaster("fielddata").length > 240 Then
                        supervar.lookup = Build_Lookup(GetFieldData(recdMaster("fieldname")) & "", recdMaster("fieldvalue") & "")
                    Else
                        supervar.lookup = Build_Lookup(recdMaster("fielddata") & "", recdMaster("fieldvalue") & "")
                    End If
                ElseIf recdMaster("edittype") = 39 Then
                    ' Edit types 39 and 40 query a table described by fielddata, filtered by the
                    ' current plan's squish id; they differ only in the connection passed in.
                    supervar.lookup = Build_External_Lookup(recdMaster("fielddata") & "", de_public.public_de_squishid, basPBPShare.PBPPlansConn)
                ElseIf recdMaster("edittype") = 40 Then
                    supervar.lookup = Build_External_Lookup(recdMaster("fielddata") & "", de_public.public_de_squishid, basPBPShare.PBPDataConn)
                ElseIf recdMaster("edittype") = 3 Then
                    ' Edit type 3 builds a picklist from the dictionary database; its result is a
                    ' List of key/value pairs, not a Collection.
                    supervar.lookup = Build_Picklist_Lookup(recdMaster("fielddata") & "", supervar.fieldname)
                ElseIf recdMaster("edittype") = 51 Then
                    ' Edit type 51 ignores fielddata and builds the benefit type, tier count and
                    ' MMP entries used by a data grid.
                    supervar.lookup = Build_DataGrid_Lookup()
                Else
                    ' Fields with no list of their own get an empty Collection instead of Nothing.
                    supervar.lookup = New Collection
                End If


                supervar.tabindex = tabCount
                supervar.additional_properties = recdMaster("tag") & ""


                supervar.top = recdMaster("top")
                supervar.left = recdMaster("left")
                supervar.height = recdMaster("height")
                supervar.width = recdMaster("width")

                supervar.invisible = recdMaster("invisible")
                supervar.invisible_label = recdMaster("invisible_label") & ""
                supervar.invisible_text = recdMaster("invisible_text") & ""

                supervar.list_display_option = recdMaster("list_display_option") & ""

                ' In MRXSS000 tier mode a field can appear once per tier under a display name that
                ' differs from its fieldname. The tier is the display name's last character,
                ' quoted for a SQL filter, so MRX_TIER_INCLUDES_3 gives '3'. When the two names
                ' match, tier '1' is used. The id column the filter applies to is MRX_TIER_POST_ID
                ' for the PBPMRX_P and PBPMRX_P_VBID files and MRX_TIER_ID for the rest.
                If (de_public.public_de_screensetname = "MRXSS000" And de_public.tier) Then

                    supervar.fieldname_display = recdMaster("fieldname_display")
                    If supervar.fieldname <> supervar.fieldname_display Then
                        supervar.custom_tier_where = "'" & Mid(supervar.fieldname_display, Len(supervar.fieldname_display)) & "'"
                        If supervar.pcfile = "PBPMRX_P" Or supervar.pcfile = "PBPMRX_P_VBID" Then
                            supervar.custom_tier_where_id_fieldname = "MRX_TIER_POST_ID"
                        Else
                            supervar.custom_tier_where_id_fieldname = "MRX_TIER_ID"
                        End If
                    Else
                        supervar.custom_tier_where = "'" & "1" & "'"
                        If supervar.pcfile = "PBPMRX_P" Or supervar.pcfile = "PBPMRX_P_VBID" Then
                            supervar.custom_tier_where_id_fieldname = "MRX_TIER_POST_ID"

                        Else
                            supervar.custom_tier_where_id_fieldname = "MRX_TIER_ID"
                        End If
                    End If
                    ' Keying by display name lets several tier copies of one fieldname sit in the
                    ' same collection without clashing.
                    Varcollection.Add(supervar, UCase(Trim(supervar.fieldname_display)))
                ElseIf de_public.public_de_screensetname = "WKSHTB19" And de_public.tier Then
                    supervar.fieldname_display = Trim(supervar.fieldname)
                    supervar.custom_tier_where_id_fieldname = "PBP_VBID_GROUP_ID" 'get tier id field name
                    ' The tier comes from the last parenthesised part of the screen title.
                    ' LastIndexOf is zero-based and Mid one-based, so adding 2 starts just after
                    ' the "(". For "Package (4)" the "(" is at index 8 and Mid starts at 10,
                    ' giving "4)"; stripping parentheses leaves '4'. A title without "(" gives -1
                    ' + 2 = 1, so the whole title is used.
                    supervar.custom_tier_where = "'" & Mid(de_public.public_screentitle, de_public.public_screentitle.LastIndexOf("(") + 2).Replace("(", "").Replace(")", "") & "'"

                    Varcollection.Add(supervar, UCase(Trim(supervar.fieldname)))
                Else
                    Varcollection.Add(supervar, UCase(Trim(supervar.fieldname)))
                End If
                supervar = Nothing
                recdMaster = Nothing
            Next
            ' The DataSet is disposed both here and in the Catch, so it is released whether or not
            ' the loop finishes.
            recordset.Dispose() : recordset = Nothing
            Exit Sub
        Catch ex As Exception
            MsgBox("Cannot load dictionary variables:" & vbCrLf & ex.Message)
            If recordset IsNot Nothing Then recordset.Dispose() : recordset = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Builds a Collection of clsScreensetVars_Multiples, one per run of consecutive rows sharing
    ''' group_screenname, keyed by the upper-cased group name. Each group holds its rows as
    ''' clsscreensetvars keyed by upper-cased display name. A group closes as soon as the name
    ''' changes, so rows must arrive grouped. A name that reappears later starts a second group with
    ''' the same key, and the Add throws into the Catch. MRXSS000 reads the _CUSTOM source and its
    ''' fieldname_display column; other screensets use fieldname as the display name.
    ''' </summary>
    Public Sub Load_Screenset_Multiple_Variables(ByRef ScreensetVarsMultipleCollection As Collection, ByVal screensetname As String)
        Dim i As Integer
        Dim ScreensetVars As clsscreensetvars
        Dim recdMaster As DataRow
        Dim recordset As System.Data.DataSet = Nothing
        Dim ScreensetVarsMultiples As clsScreensetVars_Multiples = Nothing
        Dim group_screenname As String = Nothing
        Try
            ScreensetVarsMultipleCollection = Nothing
            ScreensetVarsMultipleCollection = New Collection
            If screensetname = "MRXSS000" Then
                recordset = GetRecordSetsWithWhere("SCREENSETVARIABLESMULTIPLE_CUSTOM", screensetname)
            Else
                recordset = GetRecordSetsWithWhere("SCREENSETVARIABLESMULTIPLE", screensetname)
            End If

            For i = 0 To recordset.Tables("BASE").Rows.Count - 1
                recdMaster = recordset.Tables("BASE").Rows(i)
                ' group_screenname starts as Nothing, which VB compares as "", so the first row
                ' with a non-empty group name opens a group. The pending group is stored only when
                ' a previous name exists, so nothing is added before the first group has rows.
                ' Rows need a non-empty group name: an empty first name opens no group, and the
                ' Add below then fails on Nothing and lands in the Catch.
                If recdMaster("group_screenname") <> group_screenname Then
                    If group_screenname <> vbNullString Then
                        ScreensetVarsMultipleCollection.Add(ScreensetVarsMultiples, UCase(Trim(ScreensetVarsMultiples.group_label_name)))
                    End If
                    ScreensetVarsMultiples = Nothing
                    ScreensetVarsMultiples = New clsScreensetVars_Multiples
                    ScreensetVarsMultiples.group_label_name = recdMaster("group_screenname")
                    ScreensetVarsMultiples.multiplevariables = New Collection
                End If
                ScreensetVars = New clsscreensetvars
                ScreensetVars.fieldname = recdMaster("fieldname")
                If screensetname = "MRXSS000" Then
                    ScreensetVars.fieldname_display = recdMaster("fieldname_display")
                Else
                    ScreensetVars.fieldname_display = recdMaster("fieldname")

                End If
                ScreensetVars.edittype = recdMaster("edittype")
                ScreensetVars.fieldvalue = recdMaster("fieldvalue") & ""
                ScreensetVars.fielddata = recdMaster("fielddata") & ""
                ScreensetVars.fieldlen = recdMaster("fieldlen") & ""
                ScreensetVars.may_require_notes = recdMaster("may_require_notes")
                ScreensetVars.disabled = False
                ScreensetVars.svReadOnly = False
                ScreensetVars.screenname = recdMaster("screenname")
                If Trim(recdMaster("memotitle") & "") <> vbNullString Then
                    ScreensetVars.title = recdMaster("memotitle")
                Else
                    If Trim(recdMaster("view_fieldtitle") & "") <> vbNullString Then
                        ScreensetVars.title = recdMaster("view_fieldtitle")
                    Else
                        ScreensetVars.title = recdMaster("fieldtitle")
                    End If
                End If
                ScreensetVars.isoptional = recdMaster("optional")
                ScreensetVars.notes = recdMaster("notes")

                ScreensetVarsMultiples.multiplevariables.Add(ScreensetVars, UCase(Trim(ScreensetVars.fieldname_display)))
                ScreensetVars = Nothing
                ' Remembering this row's group lets the next row detect a group boundary.
                group_screenname = recdMaster("group_screenname")
                recdMaster = Nothing
            Next
            ' The loop stores a group only when the next one starts, so the last group is added
            ' here. With no rows, group_screenname stays Nothing and the result is an empty
            ' Collection.
            If group_screenname <> vbNullString Then
                ScreensetVarsMultipleCollection.Add(ScreensetVarsMultiples, UCase(Trim(ScreensetVarsMultiples.group_label_name)))
            End If
            ScreensetVarsMultiples = Nothing
            recordset.Dispose() : recordset = Nothing

            Exit Sub

        Catch ex As Exception
            MsgBox("Cannot load screenset variables:" & "Key: " & vbCrLf & ex.Message)
            If recordset IsNot Nothing Then recordset.Dispose() : recordset = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same grouping as Load_Screenset_Multiple_Variables, but always reads
    ''' SCREENSETVARIABLESMULTIPLE_CUSTOM. It also gives each variable a tier filter and an id
    ''' column for tier-specific saving. Memo titles of 240 or more characters are fetched through
    ''' GetDictionaryValue.
    ''' </summary>
    Public Sub Load_Screenset_Multiple_Custom_Variables(ByRef ScreensetVarsMultipleCollection As Collection, ByVal screensetname As String)
        Dim i As Integer
        Dim ScreensetVars As clsscreensetvars
        Dim recdMaster As DataRow
        Dim recordset As System.Data.DataSet = Nothing
        Dim ScreensetVarsMultiples As clsScreensetVars_Multiples = Nothing
        Dim group_screenname As String = Nothing

        Try
            ScreensetVarsMultipleCollection = Nothing
            ScreensetVarsMultipleCollection = New Collection
            recordset = GetRecordSetsWithWhere("SCREENSETVARIABLESMULTIPLE_CUSTOM", screensetname)
            For i = 0 To recordset.Tables("BASE").Rows.Count - 1
                recdMaster = recordset.Tables("BASE").Rows(i)
                If recdMaster("group_screenname") <> group_screenname Then
                    If group_screenname <> vbNullString Then
                        ScreensetVarsMultipleCollection.Add(ScreensetVarsMultiples, UCase(Trim(ScreensetVarsMultiples.group_label_name)))
                    End If
                    ScreensetVarsMultiples = Nothing
                    ScreensetVarsMultiples = New clsScreensetVars_Multiples
                    ScreensetVarsMultiples.group_label_name = recdMaster("group_screenname")
                    ScreensetVarsMultiples.multiplevariables = New Collection
                End If
                ScreensetVars = New clsscreensetvars
                ScreensetVars.fieldname = recdMaster("fieldname")
                ScreensetVars.fieldname_display = recdMaster("fieldname_display")

                ' The tier is the display name's last character, so "MRX_TIER_INCLUDES_4" gives
                ' '4'; a display name equal to fieldname means tier '1'. The id column follows the
                ' table that GetTableName reports for the display name: PBPMRX_T gives
                ' MRX_TIER_ID, PBPMRX_P gives MRX_TIER_POST_ID, and anything else gives Nothing.
                ' The PBPMRX_T test runs first, so a name containing both strings counts as
                ' PBPMRX_T.
                If ScreensetVars.fieldname_display <> ScreensetVars.fieldname Then
                    ScreensetVars.custom_tier_where = "'" & Right(ScreensetVars.fieldname_display, 1) & "'"
                    If GetTableName("", ScreensetVars.fieldname_display).Contains("PBPMRX_T") Then
                        ScreensetVars.custom_tier_where_id_fieldname = "MRX_TIER_ID"
                    ElseIf GetTableName("", ScreensetVars.fieldname_display).Contains("PBPMRX_P") Then
                        ScreensetVars.custom_tier_where_id_fieldname = "MRX_TIER_POST_ID"
                    Else
                        ScreensetVars.custom_tier_where_id_fieldname = Nothing
                    End If
                Else
                    ScreensetVars.custom_tier_where = "'" & "1" & "'"
                    If GetTableName("", ScreensetVars.fieldname_display).Contains("PBPMRX_T") Then
                        ScreensetVars.custom_tier_where_id_fieldname = "MRX_TIER_ID"
                    ElseIf GetTableName("", ScreensetVars.fieldname_display).Contains("PBPMRX_P") Then
                        ScreensetVars.custom_tier_where_id_fieldname = "MRX_TIER_POST_ID"
                    Else
                        ScreensetVars.custom_tier_where_id_fieldname = Nothing
                    End If
                End If
                ScreensetVars.edittype = recdMaster("edittype")
                ScreensetVars.fieldvalue = recdMaster("fieldvalue") & ""
                ScreensetVars.fielddata = recdMaster("fielddata") & ""
                ScreensetVars.fieldlen = recdMaster("fieldlen") & ""
                ScreensetVars.may_require_notes = recdMaster("may_require_notes")
                ScreensetVars.disabled = False
                ScreensetVars.svReadOnly = False
                ScreensetVars.screenname = recdMaster("screenname")
                If Trim(recdMaster("memotitle") & "") <> "" Then
                    If Len(Trim(recdMaster("memotitle") & "")) >= 240 Then
                        ScreensetVars.title = GetDictionaryValue(ScreensetVars.fieldname, "MEMOTITLE")
                    Else
                        ScreensetVars.title = recdMaster("memotitle")
                    End If
                Else
                    If Trim(recdMaster("view_fieldtitle") & "") <> vbNullString Then
                        ScreensetVars.title = recdMaster("view_fieldtitle")
                    Else
                        ScreensetVars.title = recdMaster("fieldtitle")
                    End If
                End If
                ScreensetVars.isoptional = recdMaster("optional")
                ScreensetVars.notes = recdMaster("notes")

                ScreensetVarsMultiples.multiplevariables.Add(ScreensetVars, UCase(Trim(ScreensetVars.fieldname_display)))
                ScreensetVars = Nothing
                group_screenname = recdMaster("group_screenname")
                recdMaster = Nothing
            Next
            If group_screenname <> vbNullString Then
                ScreensetVarsMultipleCollection.Add(ScreensetVarsMultiples, UCase(Trim(ScreensetVarsMultiples.group_label_name)))
            End If
            ScreensetVarsMultiples = Nothing
            recordset.Dispose() : recordset = Nothing
            Exit Sub
        Catch ex As Exception
            MsgBox("Cannot load screenset variables:" & vbCrLf & ex.Message)
            If recordset IsNot Nothing Then recordset.Dispose() : recordset = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Flat version of the screenset loader: one clsscreensetvars per row, keyed by upper-cased
    ''' fieldname, or by fieldname_display in MRXSS000 tier mode. The custom source is chosen by the
    ''' global screenset name and tier flag, not by the screensetname argument, which is only passed
    ''' on as the where argument. Titles use the memotitle, view_fieldtitle, fieldtitle order
    ''' without a GetDictionaryValue lookup.
    ''' </summary>
    Public Sub Load_Screenset_Variables(ByRef ScreensetVarsCollection As Collection, ByVal screensetname As String)
        Dim i As Integer
        Dim ScreensetVars As clsscreensetvars
        Dim recordset As System.Data.DataSet = Nothing
        Dim recdMaster As DataRow
        Try
            ScreensetVarsCollection = Nothing
            ScreensetVarsCollection = New Collection
            If de_public.public_de_screensetname = "MRXSS000" And de_public.tier Then
                recordset = GetRecordSetsWithWhere("SCREENSETVARIABLES_CUSTOM", screensetname)
            Else
                recordset = GetRecordSetsWithWhere("SCREENSETVARIABLES", screensetname)
            End If
            For i = 0 To recordset.Tables("BASE").Rows.Count - 1
                recdMaster = recordset.Tables("BASE").Rows(i)
                ScreensetVars = New clsscreensetvars
                ScreensetVars.fieldname = recdMaster("fieldname")
                ScreensetVars.edittype = recdMaster("edittype")
                ScreensetVars.fieldvalue = recdMaster("fieldvalue") & ""
                ScreensetVars.fielddata = recdMaster("fielddata") & ""
                ScreensetVars.fieldlen = recdMaster("fieldlen") & ""
                ScreensetVars.may_require_notes = recdMaster("may_require_notes")
                ScreensetVars.disabled = False
                ScreensetVars.svReadOnly = False
                ScreensetVars.screenname = recdMaster("screenname")
                If Trim(recdMaster("memotitle") & "") <> vbNullString Then
                    ScreensetVars.title = recdMaster("memotitle")
                Else
                    If Trim(recdMaster("view_fieldtitle") & "") <> vbNullString Then
                        ScreensetVars.title = recdMaster("view_fieldtitle")
                    Else
                        ScreensetVars.title = recdMaster("fieldtitle")
                    End If
                End If
                ScreensetVars.isoptional = recdMaster("optional")
                ScreensetVars.notes = recdMaster("notes")
                If de_public.public_de_screensetname = "MRXSS000" And de_public.tier Then
                    ScreensetVars.fieldname_display = recdMaster("fieldname_display")
                    ScreensetVarsCollection.Add(ScreensetVars, UCase(Trim(ScreensetVars.fieldname_display)))
                Else
                    ScreensetVarsCollection.Add(ScreensetVars, UCase(Trim(ScreensetVars.fieldname)))
                End If
                ScreensetVars = Nothing
                recdMaster = Nothing
            Next
            recordset.Dispose() : recordset = Nothing
            Exit Sub
        Catch ex As Exception
            MsgBox("Cannot load screenset variables:" & vbCrLf & ex.Message)
            If recordset IsNot Nothing Then recordset.Dispose() : recordset = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Pairs the display items in fielddata with the values in fieldvalue, both ';'-separated,
    ''' position by position. Item n of each becomes one clsLookup, keyed by its upper-cased,
    ''' trimmed value. The loop count is CountFor(fielddata, ";"), so fieldvalue is read at the same
    ''' positions whatever its own item count. Nothing here catches errors, so a repeated value
    ''' makes Collection.Add throw to the caller. In Load_Dictionary_Variables that ends the load in
    ''' its Catch.
    ''' </summary>
    Public Function Build_Lookup(ByVal fielddata As String, ByVal fieldvalue As String) As Collection
        Dim Lookups As Collection = New Collection
        Dim Lookup As clsSuperVar.clsLookup
        Dim numlookups As Integer
        Dim lu_index As Integer
        Dim parseitem As String
        numlookups = CountFor(fielddata, ";")
        For lu_index = 0 To (numlookups - 1)
            Lookup = New clsSuperVar.clsLookup
            parseitem = ParseChar(fielddata, lu_index, ";")
            Lookup.golookup = parseitem
            parseitem = ParseChar(fieldvalue, lu_index, ";")
            Lookup.govalue = parseitem
            Lookups.Add(Lookup, UCase(Trim(parseitem)))
            Lookup = Nothing
        Next
        Return Lookups
    End Function

    '############################
    Public Function Build_External_Lookup(ByVal fielddata As String, ByVal squishid As String, ByVal dataconn As String) As Collection
        ' Builds a lookup from a table outside the dictionary. fielddata is ';'-separated: item 0
        ' names the location appended to the connection's folder part, item 1 the table, item 2
        ' the display column, item 3 the value column, item 5 the column compared with squishid,
        ' and item 6 an optional extra display column. Item 4 is not read. With Resume Next in the
        ' handler, a failing statement is skipped and the next one runs. A failure therefore gives
        ' a partial, empty or Nothing result instead of an exception.
        On Error GoTo skiperror
        Dim txtSQL As String
        Dim rs As DataSet = Nothing
        Dim lookups As Collection
        Dim lookup As clsSuperVar.clsLookup
        Dim lu_index As Integer
        Dim theTable As String
        Dim lookuptable As String
        Dim valuefield As String
        Dim lookupfield As String
        Dim lookupfieldadditional As String

        theTable = ParseChar(fielddata, 0, ";")
        'temp for year rollover
        theTable = Regex.Replace(theTable, "20[0-9]{2}", "2022")
        lookuptable = ParseChar(fielddata, 1, ";")
        lookupfield = ParseChar(fielddata, 2, ";")
        valuefield = ParseChar(fielddata, 3, ";")
        Dim thewhere As String = ParseChar(fielddata, 5, ";")
        lookupfieldadditional = ParseChar(fielddata, 6, ";")
        ' Service-area lookups merge pbpregions and plan_areas. The region columns are renamed so
        ' both halves of the UNION share county and state column names, and the result is sorted
        ' by state code, then county name.
        If lookupfield = "PBP_A_SERVICE_AREA" Then
            txtSQL = "select pbp_a_service_area, pbp_a_region_code as pbp_a_county_code, pbp_a_region_name as pbp_a_county_name, pbp_a_region_code as pbp_a_state_code from pbpregions where " _
            & thewhere & " ='" & Replace(squishid, "'", "''") & "' " & _
            "UNION select pbp_a_service_area, pbp_a_county_code, pbp_A_county_name, pbp_A_state_code from plan_areas where " _
            & thewhere & " ='" & Replace(squishid, "'", "''") & "' " & _
            "order by pbp_a_state_code, pbp_a_county_name "
        Else
            ' Other lookups read every column of the named table, filtered on the item 5 column
            ' equal to squishid and sorted by the value column.
            txtSQL = "select * from " & lookuptable & " where " & thewhere & " ='" & Replace(squishid, "'", "''") & "' order by " & valuefield
        End If

        ' StripDB keeps dataconn up to its last separator, so the trailing part is swapped for
        ' theTable: "x=a\b" with theTable "T" becomes "x=a\T".
        Dim mytableloc As String = StripDB(dataconn) & theTable

        rs = OpenRecordset(txtSQL, mytableloc)
        lookups = New Collection
        For lu_index = 0 To rs.Tables("BASE").Rows.Count - 1
            lookup = New clsSuperVar.clsLookup
            ' Null display values become "", and an empty package description is shown as "New
            ' package".
            lookup.golookup = Trim(rs.Tables("BASE").Rows(lu_index)(lookupfield) & "")
            If lookupfield = "PBP_D_OPT_DESCRIPTION" And lookup.golookup = vbNullString Then
                lookup.golookup = "New package"
            End If
            ' The extra column is appended only when it has text, and a premium is written in
            ' money form. For example, lookup "Basic" with premium 12.5 becomes "Basic, $12.5
            ' Premium".
            If lookupfieldadditional <> vbNullString Then
                If Trim(rs.Tables("BASE").Rows(lu_index)(lookupfieldadditional) & "") <> "" Then
                    If lookupfieldadditional = "PBP_D_AMT_OPT_PREMIUM" Then
                        lookup.golookup = lookup.golookup & ", $" & rs.Tables("BASE").Rows(lu_index)(lookupfieldadditional) & " Premium"
                    Else
                        lookup.golookup = lookup.golookup & " " & rs.Tables("BASE").Rows(lu_index)(lookupfieldadditional)
                    End If
                End If
            End If

            lookup.govalue = rs.Tables("BASE").Rows(lu_index)(valuefield)
            ' Except for county codes, the value is put in front of the text, so value "01" with
            ' the example above shows "01 - Basic, $12.5 Premium".
            If valuefield <> "PBP_A_COUNTY_CODE" Then
                lookup.golookup = lookup.govalue & " - " & lookup.golookup
            End If
            ' Keys are the upper-cased, trimmed values; a repeated value makes Add fail, and under
            ' Resume Next that row is simply left out.
            lookups.Add(lookup, UCase(Trim(lookup.govalue)))
            lookup = Nothing
        Next
        ' The result is assigned before rs is disposed, so an error during disposal still returns
        ' the built list.
        Build_External_Lookup = lookups
        rs.Dispose() : rs = Nothing
        Exit Function
skiperror:
        Resume Next
    End Function
    ''' <summary>
    ''' Returns the picklist for fieldname as (upper-cased value, clsLookup) pairs, read from
    ''' master_picklist joined to picklist_lookup in sort_order. A List is used instead of a
    ''' Collection, so repeated values are kept instead of throwing. fielddata supplies column
    ''' names: item 3 is the display column and item 4 the value column. Results are cached in
    ''' Publicdata under PICKLISTBUILD and fieldname, so later calls for the same field return the
    ''' cached list without a query.
    ''' </summary>
    Public Function Build_Picklist_Lookup(ByVal fielddata As String, fieldname As String) As List(Of KeyValuePair(Of String, clsSuperVar.clsLookup))

        ' Any run-time error resumes at the next statement. The result can then be Nothing or
        ' partly filled, and whatever was built reaches the cache below.
        On Error GoTo Cleanup

        Dim whereClause As String = ParseChar(fielddata, 3, ";")
        Dim filterClause As String = ParseChar(fielddata, 4, ";")

        'Return from global if exists
        If Publicdata.Contains(CacheLookup.PICKLISTBUILD, fieldname) Then
            Return Publicdata.Item(CacheLookup.PICKLISTBUILD).Item(fieldname)
        End If

        ' iif picks nmc_category_title when pl.nmc_display is true and category_title otherwise,
        ' appending custom_display to either.
        Dim picklistLookupSql = "select  mp.category_id, iif( pl.nmc_display, mp.nmc_category_title & pl.custom_display, mp.category_title & pl.custom_display) as category_title, pl.nmc_display "
        picklistLookupSql += "from master_picklist mp, picklist_lookup pl where mp.category_id = pl.category_id and "
        picklistLookupSql += "pl.fieldname = '" & Replace(fieldname, "'", "''") & "'  order by mp.sort_order"

        Dim sqlConnection = basPBPShare.PBPDictConn
        Using rs As System.Data.DataSet = OpenRecordset(picklistLookupSql, sqlConnection)
            Build_Picklist_Lookup = New List(Of KeyValuePair(Of String, clsSuperVar.clsLookup))
            Dim lu_index As Integer
            Dim Lookup As clsSuperVar.clsLookup
            Dim parseItem As String
            For lu_index = 0 To rs.Tables("BASE").Rows.Count - 1
                Lookup = New clsSuperVar.clsLookup
                parseItem = (rs.Tables("BASE").Rows(lu_index)(filterClause) & "")
                ' Fields whose names contain "13H" or "SPECIAL" show just the text; the rest show
                ' "value: text", such as "5: Dental" for value 5.
                If fieldname.Contains("13H") Or fieldname.Contains("SPECIAL") Then
                    Lookup.golookup = Trim((rs.Tables("BASE").Rows(lu_index)(whereClause) & ""))
                Else
                    Lookup.golookup = Trim(parseItem) & ": " & Trim((rs.Tables("BASE").Rows(lu_index)(whereClause) & ""))
                End If
                Lookup.govalue = parseItem

                Build_Picklist_Lookup.Add(New KeyValuePair(Of String, clsSuperVar.clsLookup)(UCase(Trim(Lookup.govalue)), Lookup))
                Lookup = Nothing
            Next

        End Using

        'Add to global
        Publicdata.Add(Build_Picklist_Lookup, CacheLookup.PICKLISTBUILD, fieldname)

        Exit Function
Cleanup:
        Resume Next
    End Function



    ''' <summary>
    ''' Returns four entries keyed BENTYPE, NUMTIERS, MMP and PREPOPPED, each with its setting in
    ''' golookup. BENTYPE and NUMTIERS hold the plan's MRX_BENEFIT_TYPE and MRX_FORMULARY_TIERS_NUM
    ''' from PBPMRX. MMP holds "True" or "False" from isMMP on the plan type, and PREPOPPED holds
    ''' "False". With no qid, or no matching PBPMRX row, the Collection is returned empty.
    ''' </summary>
    Public Function Build_DataGrid_Lookup() As Collection
        Dim lookups As Collection
        Dim lookup As clsSuperVar.clsLookup
        Dim rs As New DataSet

        Dim mmp As String = "False"

        If de_public.public_de_qid <> vbNullString Then
            rs = OpenRecordset("SELECT MRX_BENEFIT_TYPE, MRX_FORMULARY_TIERS_NUM FROM PBPMRX WHERE QID = '" & Replace(de_public.public_de_qid, "'", "''") & "'", de_public.public_de_dataconn)
        End If

        If isMMP(de_public.plan_type) Then
            mmp = "True"
        End If
        'creates a collection of the benefit type, number of tiers and mmp in order to get tier edits dataset
        lookups = New Collection

        ' rs starts as an empty DataSet, so when no query ran the table count is 0. AndAlso then
        ' stops before Tables(0) is touched; a qid with no row gives zero rows and also skips.
        If rs.Tables.Count > 0 AndAlso rs.Tables(0).Rows.Count > 0 Then
            lookup = New clsSuperVar.clsLookup
            lookup.govalue = "BENTYPE"
            lookup.golookup = rs.Tables(0).Rows(0).Item(0).ToString
            lookups.Add(lookup, UCase(Trim(lookup.govalue)))
            lookup = Nothing

            lookup = New clsSuperVar.clsLookup
            lookup.govalue = "NUMTIERS"
            lookup.golookup = rs.Tables(0).Rows(0).Item(1).ToString
            lookups.Add(lookup, UCase(Trim(lookup.govalue)))
            lookup = Nothing

            lookup = New clsSuperVar.clsLookup
            lookup.govalue = "MMP"
            lookup.golookup = mmp
            lookups.Add(lookup, UCase(Trim(lookup.govalue)))
            lookup = Nothing

            lookup = New clsSuperVar.clsLookup
            lookup.govalue = "PREPOPPED"
            lookup.golookup = "False"
            lookups.Add(lookup, UCase(Trim(lookup.govalue)))
            lookup = Nothing

        End If

        rs.Dispose() : rs = Nothing
        Return lookups

    End Function

    ''' <summary>
    ''' Scans theconn from the end and returns it up to and including the last "/", "\", ":" or "=":
    ''' "x=a\b" becomes "x=a\". A string with none of these characters comes back unchanged, and ""
    ''' returns "".
    ''' </summary>
    Public Function StripDB(ByVal theconn As String) As String
        Dim i As Integer
        Dim mychar As String
        For i = Len(theconn) To 1 Step -1
            mychar = Mid(theconn, i, 1)
            If (mychar = "/" Or mychar = "\" Or mychar = ":" Or mychar = "=") Then
                Return Mid(theconn, 1, i)
            End If
        Next i
        Return theconn
    End Function


    ''' <summary>
    ''' Collects the names of the screen's variables into a quoted, comma-separated list. It then
    ''' loads the rules for this screen or for "allall" whose trigger or action field is in that
    ''' list, and passes them to Load_Skip_Medquest. Edit type 4 variables are left out.
    ''' Varcollection must already be loaded, and Rulecollection is touched only when at least one
    ''' rule row comes back.
    ''' </summary>
    Public Sub Load_Dictionary_Rules_Medquest(ByRef Rulecollection As RuleCollection, ByRef Varcollection As Collection)
        Dim recordset As System.Data.DataSet = Nothing
        Dim i As Integer
        Dim fieldnames As String = Nothing
        Try
            For i = 1 To Varcollection.Count
                If Varcollection(i).edittype <> 4 Then


                    ' A variable with a display name contributes that name when it differs from
                    ' fieldname, as tier copies do, and fieldname otherwise; without a display
                    ' name, fieldname is used.
                    If Trim(Varcollection(i).fieldname_DISPLAY & "") <> vbNullString Then
                        ' Names ending in a digit are also added in template form, with the final
                        ' "_<digit>" replaced by "@TIERNUM". Example: "MRX_TIER_INCLUDES_3" adds
                        ' "'MRX_TIER_INCLUDES@TIERNUM'", and the template is added once however
                        ' many tiers share it.
                        If IsNumeric(Mid(Varcollection(i).fieldname_DISPLAY, Varcollection(i).fieldname_DISPLAY.length, 1)) Then
                            'need to make a change here for year rollover - issue #PBPV10-218

                            If InStr(fieldnames & "',", "'" & Mid(Varcollection(i).fieldname_DISPLAY, 1, Varcollection(i).fieldname_DISPLAY.length - 2) & Replace(Right(Varcollection(i).fieldname_DISPLAY, 2), "_" & Right(Varcollection(i).fieldname_DISPLAY, 1), "@TIERNUM") & "',") = 0 Then

                                ' A name ending in two digits keeps its full form. For ABC_12,
                                ' Right gives "12", which does not contain "_2", so the template
                                ' is ABC_12 itself, and the check below then finds it already
                                ' listed.
                                fieldnames = fieldnames & "'" & Mid(Varcollection(i).fieldname_DISPLAY, 1, Varcollection(i).fieldname_DISPLAY.length - 2) & Replace(Right(Varcollection(i).fieldname_DISPLAY, 2), "_" & Right(Varcollection(i).fieldname_DISPLAY, 1), "@TIERNUM") & "',"

                            End If
                        End If

                        If Trim(Varcollection(i).fieldname) <> Trim(Varcollection(i).fieldname_DISPLAY) Then
                            ' Searching for the quoted name followed by "'," matches whole entries
                            ' only, so 'MRX_A' is not found inside 'MRX_AB',; the extra "',"
                            ' appended to fieldnames does not change that.
                            If InStr(fieldnames & "',", "'" & Varcollection(i).fieldname_DISPLAY & "',") = 0 Then

                                fieldnames = fieldnames & "'" & Varcollection(i).fieldname_DISPLAY & "',"
                            End If
                        Else
                            If InStr(fieldnames & "',", "'" & Varcollection(i).fieldname & "',") = 0 Then
                                fieldnames = fieldnames & "'" & Varcollection(i).fieldname & "',"
                            End If
                        End If

                    Else
                        If InStr(fieldnames & "',", "'" & Varcollection(i).fieldname & "',") = 0 Then
                            fieldnames = fieldnames & "'" & Varcollection(i).fieldname & "',"
                        End If

                    End If
                End If
            Next i

            ' With no names, the IN lists get a single placeholder so the SQL still parses;
            ' otherwise the trailing comma is cut.
            If fieldnames = vbNullString Then
                fieldnames = "'zebraskunk'"
            Else
                fieldnames = Mid(fieldnames, 1, Len(fieldnames) - 1)
            End If

            ' Screensets whose name contains MRX use the _RX rule source, which adds AESAVEMODEL
            ' events; the others add LIMITZERO, EDITOPTOON and EDITSTEPUP. Both read AEWARN,
            ' ENABLE-ending, EDITGROUP and CUSTOMRULE events.
            If InStr(de_public.public_de_screensetname, "MRX") > 0 Then
                recordset = GetRecordSetsWithWhere("SCREENRULESMEDQUEST_RX", " (eventtype like '%AEWARN%' or eventtype like '%ENABLE' or eventtype like '%EDITGROUP%' or eventtype = 'AESAVEMODEL' or eventtype = 'CUSTOMRULE') and (screenname='allall' or screenname='" & Replace(de_public.public_de_screenname, "'", "''") & "') AND (e1.fieldname IN (" & fieldnames & ") OR e2.actionfieldname IN (" & fieldnames & "))")
            Else
                recordset = GetRecordSetsWithWhere("SCREENRULESMEDQUEST", " (eventtype like '%AEWARN%' or eventtype like '%ENABLE' or eventtype like '%EDITGROUP%' or eventtype = 'LIMITZERO' or eventtype = 'EDITOPTOON' or eventtype = 'EDITSTEPUP' or eventtype = 'CUSTOMRULE') and (screenname='allall' or screenname='" & Replace(de_public.public_de_screenname, "'", "''") & "') AND (e1.fieldname IN (" & fieldnames & ") OR e2.actionfieldname IN (" & fieldnames & "))")
            End If
            If recordset.Tables("BASE").Rows.Count > 0 Then
                Load_Skip_Medquest(Rulecollection, recordset)
            End If
            recordset.Dispose() : recordset = Nothing
            Exit Sub
        Catch ex As Exception
            MsgBox("Cannot load dictionary rules:" & vbCrLf & ex.Message)

            If recordset IsNot Nothing Then recordset.Dispose() : recordset = Nothing
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Replaces Controlcollection with a new one and fills it by walking DEform's control tree; an
    ''' error ends the sub silently, keeping whatever was added so far.
    ''' </summary>
    Public Sub Load_Controls_Into_Collection(ByRef Varcollection As Collection, ByRef Controlcollection As ControlCollection, ByVal DEform As System.Windows.Forms.Form)
        ' Puts all ocxes on a form into our form's control collection
        On Error GoTo Cleanup
        Controlcollection = New ControlCollection
        Load_Control_Into_Collection(Varcollection, Controlcollection, DEform)
        Exit Sub
Cleanup:
    End Sub

    ''' <summary>
    ''' Recursively adds each control with a non-empty Tag to Controlcollection under its variable's
    ''' name. The list is created on first use, so radio buttons and other controls sharing one
    ''' variable end up together. The Tag is looked up in Varcollection upper-cased; a Tag with no
    ''' matching variable keeps the placeholder name, and that control is skipped. Children are
    ''' visited whether or not their parent has a Tag.
    ''' </summary>
    Public Sub Load_Control_Into_Collection(ByRef Varcollection As Collection, ByRef Controlcollection As ControlCollection, ByVal ctrlparent As System.Windows.Forms.Control)
        On Error GoTo Cleanup
        Dim varName As String
        Dim groupName As String

        For Each ctrl As System.Windows.Forms.Control In ctrlparent.Controls
            If (ctrl.Tag <> "") Then
                varName = "zebraskunk"
                On Error Resume Next
                ' On MRXSS000 a tier copy is filed under its display name, so each tier's controls
                ' form a separate group; other screensets and non-tier fields use fieldname.
                If de_public.public_de_screensetname = "MRXSS000" Then
                    If Varcollection(UCase(ctrl.Tag)).fieldname_display <> Varcollection(UCase(ctrl.Tag)).fieldname And Varcollection(UCase(ctrl.Tag)).fieldname_display <> Nothing Then
                        varName = Varcollection(UCase(ctrl.Tag)).fieldname_display
                    Else
                        varName = Varcollection(UCase(ctrl.Tag)).fieldname
                    End If
                Else
                    varName = Varcollection(UCase(ctrl.Tag)).fieldname
                End If
                ' Outside the lookup, errors jump to Cleanup and end this level of the walk. A
                ' parent level that called in here then carries on with its next control.
                On Error GoTo Cleanup
                If varName <> "zebraskunk" Then
                    On Error Resume Next
                    ' groupName only flags whether varName is already a key: if so the existing
                    ' list is extended, otherwise a new one-item list is added.
                    groupName = If(Controlcollection.ContainsKey(varName), varName, "zebraskunk")
                    On Error GoTo Cleanup
                    If groupName <> "zebraskunk" Then
                        Dim O As New System.Windows.Forms.Control
                        O = ctrl
                        Controlcollection(varName).Add(O)
                        O = Nothing
                    Else
                        Dim O As New System.Windows.Forms.Control
                        O = ctrl
                        Dim tempList As List(Of System.Windows.Forms.Control) = New List(Of System.Windows.Forms.Control)
                        tempList.Add(O)
                        Controlcollection.Add(varName, tempList)
                    End If
                End If
            End If
            If (ctrl.HasChildren) Then
                Load_Control_Into_Collection(Varcollection, Controlcollection, ctrl)
            End If
        Next
        Exit Sub
Cleanup:
    End Sub

    ''' <summary>
    ''' Rebuilds the global MasterVarcollection from ALLMASTERVARS, one clsdictmaster per row with a
    ''' non-empty pcfile. Entries are keyed by fieldname exactly as stored, and a generic Dictionary
    ''' compares keys case-sensitively by default. fielddata is not loaded here; GetFieldData fills
    ''' it on first request. A repeated fieldname makes Add throw, ending the load in the Catch with
    ''' the earlier rows kept.
    ''' </summary>
    Public Sub LoadMasterPCFile()
        Dim master As clsdictmaster
        Dim vcount As Integer
        Dim recordset As System.Data.DataSet = Nothing
        Dim recdMaster As DataRow

        Try
            MasterVarcollection = Nothing
            MasterVarcollection = New Generic.Dictionary(Of String, clsdictmaster)
            recordset = GetRecordSetsWithWhere("ALLMASTERVARS", "")

            For vcount = 0 To recordset.Tables("BASE").Rows.Count - 1
                recdMaster = recordset.Tables("BASE").Rows(vcount)
                If recdMaster("pcfile") & "" <> Nothing Then
                    master = New clsdictmaster
                    master.fieldname = recdMaster("fieldname")
                    master.pcfile = recdMaster("pcfile")
                    master.rx_tier_id = Trim(recdMaster("rx_tier_id") & "")
                    master.rx_SaveFieldname = Trim(recdMaster("rx_SaveFieldname") & "")
                    ' Val of blank text is 0, so a missing edittype becomes 0 instead of failing.
                    master.edittype = Val(Trim(recdMaster("edittype") & ""))

                    MasterVarcollection.Add(master.fieldname, master)
                    master = Nothing
                End If
                recdMaster = Nothing
            Next vcount
            recordset.Dispose() : recordset = Nothing
            Exit Sub
        Catch ex As Exception
            MsgBox("Cannot load dictionary variables:" & vbCrLf & ex.Message)
            If recordset IsNot Nothing Then recordset.Dispose() : recordset = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' In tier mode, marks variables read-only and disabled from the plan's pbpmrx row. screens_id
    ''' picks one of three rule sets: pre-ICL screens (_ACT_ICL or _ALT_ICL), gap screens (_GAP) and
    ''' post-OOP screens (_ALT_OOP or _ACT_OOP). Each set also stores de_public flags describing the
    ''' plan. Apart from the excluded post-OOP tier, which is set editable, variables are only
    ''' switched to read-only here. A variable's tier is its custom_tier_where with quotes removed,
    ''' so '3' gives "3".
    ''' </summary>
    Public Sub SwitchToReadOnlyVars(ByRef Varcollection As Collection, ByVal screens_id As String)
        Dim vcount As Integer
        Dim recordset As System.Data.DataSet = Nothing
        Dim recordset1 As System.Data.DataSet = Nothing
        Dim recordset2 As System.Data.DataSet = Nothing
        Dim sqlStr As String
        Dim rowMRXTiers As DataRow
        Dim rowMRXPost As DataRow
        Dim maxrxtier As String = Nothing
        Dim incrxtier As String = Nothing
        Dim amtrxtier As String = Nothing
        Dim costsharetype As String = Nothing
        Dim preicl_cost_share As String = Nothing
        Dim preicl_doesnot_cover As String = Nothing
        Dim allvariablestocheck As String
        Dim costsharevartocheck As String
        Dim tierNum As String
        ' Any run-time error jumps to skiperror, which clears two locals and leaves the sub.
        ' Variables after the failing one are not processed, and flags already stored keep their
        ' values.
        On Error GoTo skiperror


        If de_public.tier And (InStr(screens_id, "_ACT_ICL") > 0 Or (InStr(screens_id, "_ALT_ICL") > 0)) Then
            sqlStr = "select MRX_BENEFIT_TYPE,MRX_FORMULARY_TIERS_NUM,MRX_AE_CSTSHR_APPLY,MRX_ALT_PRE_ICL_COST_SHARE,mrx_alt_pre_icl_cost_share_MMP,MRX_ALT_PRE_ICL_EXCLUD_ONLY_YN, MRX_ALT_COV_LMT_YN,MRX_ALT_GAP_COVG_YN ,MRX_ALT_GAP_COVG_TIER from pbpmrx where qid = '" & Replace(de_public.public_de_squishid, "'", "''") & "' "
            recordset = OpenRecordset(sqlStr, PBPDataConn)
            If recordset.Tables("BASE").Rows.Count > 0 Then
                rowMRXTiers = recordset.Tables("base").Rows(0)
                costsharetype = rowMRXTiers("MRX_BENEFIT_TYPE") & ""
                preicl_cost_share = rowMRXTiers("MRX_ALT_GAP_COVG_TIER") & ""
                incrxtier = rowMRXTiers("MRX_FORMULARY_TIERS_NUM") & ""
                ' An answer of "2" to the excluded-only question makes the highest formulary tier
                ' the excluded one: amtrxtier takes the tier count, and that tier is spared below.
                ' Otherwise amtrxtier is "0", which no tier from 1 up matches.
                If Trim(rowMRXTiers("MRX_ALT_PRE_ICL_EXCLUD_ONLY_YN") & "") = "2" Then
                    amtrxtier = rowMRXTiers("MRX_FORMULARY_TIERS_NUM") & ""
                    de_public.ReadOnly_Excluded_PreICL_Tier = True
                Else
                    de_public.ReadOnly_Excluded_PreICL_Tier = False
                    amtrxtier = "0"
                End If
                ' InStr(";1;2;", ";" & x & ";") tests membership: x = "2" finds ";2;", while ""
                ' gives ";;", which is not found. The pre-ICL lock applies when that cost share is
                ' 1 or 2, when either of the other two answers is "1", or on an rxbas9a screen.
                If InStr(";1;2;", ";" & Trim(rowMRXTiers("mrx_alt_pre_icl_cost_share") & "") & ";") > 0 Or
            Trim(rowMRXTiers("MRX_AE_CSTSHR_APPLY") & "") = "1" Or Trim(rowMRXTiers("mrx_alt_pre_icl_cost_share_MMP") & "") = "1" Or
             InStr(screens_id, "rxbas9a") > 0 Or
             InStr(screens_id, "rxbas9a2") > 0 Then
                    de_public.ReadOnly_PreICL_Tier = True
                Else
                    de_public.ReadOnly_PreICL_Tier = False
                End If
                For vcount = 1 To Varcollection.Count
                    ' A tier copy is checked under its display name, such as
                    ' MRX_TIER_RSTD_COPAY_1M_3; other variables are checked under fieldname.
                    If Varcollection(vcount).fieldname <> Varcollection(vcount).fieldname_display And Varcollection(vcount).fieldname_display <> Nothing Then
                        allvariablestocheck = Varcollection(vcount).fieldname_display
                    Else
                        allvariablestocheck = Varcollection(vcount).fieldname
                    End If
                    tierNum = Replace(Varcollection(vcount).custom_tier_where & "", "'", "")

                    ' The list carries this variable's tier suffix, so for tier 3 it contains
                    ' ";MRX_TIER_RSTD_COPAY_1M_3;". Wrapping the name in ";" keeps one name from
                    ' matching inside a longer one.
                    costsharevartocheck = GetPreICL_CostShare_FieldNames(tierNum)

                    If de_public.ReadOnly_PreICL_Tier Then
                        ' A cost-share field locks when its tier is within the formulary tier
                        ' count, it is not a _LBL label, and it is not the excluded tier. With 5
                        ' tiers and exclusion on, amtrxtier is 5, so tiers 1 to 4 lock and tier 5
                        ' stays editable. Tier 6 fields exceed the count and are not locked by
                        ' this test.
                        If InStr(costsharevartocheck, ";" & allvariablestocheck & ";") > 0 And Val(incrxtier) >= Val(tierNum) And InStr(allvariablestocheck, "_LBL") = 0 And Val(amtrxtier) <> Val(tierNum) Then
                            Varcollection(vcount).svreadonly = True
                            Varcollection(vcount).disabled = True
                        End If
                        'For each Pre ICL Tier:
                        'If Cost Share Type is PM Total Rx Costs, make all pre-ICL Tier variables from '4' to Amount & Range Tiers read only
                        If costsharetype = "4" Then
                            ' This test is the reverse of the one above: MRX_TIER_INCLUDES fields
                            ' of tiers above the count lock, excluding labels, the MMP variant and
                            ' the excluded tier. With 5 tiers, tiers 6 and 7 lock.
                            If InStr(allvariablestocheck, "MRX_TIER_INCLUDES") > 0 And Val(tierNum) > Val(incrxtier) And InStr(allvariablestocheck, "_LBL") = 0 And InStr(allvariablestocheck, "MRX_TIER_INCLUDES_MMP") = 0 And Val(amtrxtier) <> Val(tierNum) Then
                                Varcollection(vcount).svreadonly = True
                                Varcollection(vcount).disabled = True
                            End If

                        End If
                    End If

                    'For each Pre ICL Tier:
                    'If Cost Share Type is PM Total Rx Costs or Days Supply, make all pre-ICL Tier variables that are less than the # of Formulary Tiers read only (will only have one Cost Share Type selected, so don't need two checks 
                    If costsharetype = "2" Or costsharetype = "3" Then
                        ' For benefit types 2 and 3, MRX_TIER_INCLUDES fields of tiers within the
                        ' count lock whether or not the pre-ICL flag is set, and the excluded tier
                        ' is not spared by this test.
                        If InStr(allvariablestocheck, "MRX_TIER_INCLUDES") > 0 And Val(incrxtier) >= Val(tierNum) And InStr(allvariablestocheck, "_LBL") = 0 And InStr(allvariablestocheck, "MRX_TIER_INCLUDES_MMP") = 0 Then
                            Varcollection(vcount).svreadonly = True
                            Varcollection(vcount).disabled = True
                        End If
                    End If

                    'If Daily Cost Share Type is PM Total Rx Costs, make all pre-ICL Tier Daily Copay RO variables read only. 
                    If InStr(screens_id, "rxbas9a") > 0 Or InStr(screens_id, "rxbas9a2") > 0 Then

                        tierNum = Replace(Varcollection(vcount).custom_tier_where & "", "'", "")
                        ' These names end in _RO plus the tier, such as
                        ' MRX_TIER_RSTD_COPAY_1M_RO_2, and must match the variable's name exactly.
                        costsharevartocheck = GetPreICL_DailyCopayRO_FieldNames(tierNum)
                        If tierNum = "5" Then
                        End If
                        If InStr(costsharevartocheck, ";" & allvariablestocheck & ";") > 0 Then
                            Varcollection(vcount).svreadonly = True
                            Varcollection(vcount).disabled = True
                        End If

                    End If
                Next
            End If
        Else
            ' Gap screens read the gap-coverage answers. MRX_ALT_GAP_COVG_TIER is kept as a string
            ' of per-position flags read below, not as a number.
            If de_public.tier And InStr(screens_id, "_GAP") > 0 Then
                sqlStr = "select MRX_BENEFIT_TYPE,MRX_FORMULARY_TIERS_NUM,MRX_ALT_PRE_ICL_COST_SHARE,MRX_ALT_PRE_ICL_EXCLUD_ONLY_YN, MRX_ALT_COV_LMT_YN,MRX_ALT_GAP_COVG_YN ,MRX_ALT_GAP_COVG_TIER from pbpmrx where qid = '" & Replace(de_public.public_de_squishid, "'", "''") & "' "
                recordset = OpenRecordset(sqlStr, PBPDataConn)
                If recordset.Tables("BASE").Rows.Count > 0 Then
                    rowMRXTiers = recordset.Tables("base").Rows(0)
                    preicl_cost_share = rowMRXTiers("MRX_ALT_GAP_COVG_TIER") & ""
                    incrxtier = rowMRXTiers("MRX_FORMULARY_TIERS_NUM") & ""
                    ' ReadOnly_Gap_Tier is set True when a pre-ICL cost share is chosen, the
                    ' coverage-limit answer is 1 or 2 or this is an rxbas9a screen, and gap
                    ' coverage is "1". It is not reset to False in this sub, so in the other case
                    ' it keeps whatever value it had.
                    If Trim(rowMRXTiers("mrx_alt_pre_icl_cost_share") & "") <> vbNullString And (Trim(rowMRXTiers("MRX_ALT_COV_LMT_YN") & "") = "1" Or Trim(rowMRXTiers("MRX_ALT_COV_LMT_YN") & "") = "2" Or InStr(screens_id, "rxbas9a") > 0 Or InStr(screens_id, "rxbas9a2") > 0) And rowMRXTiers("mrx_alt_gap_covg_yn") & "" = "1" Then
                        de_public.ReadOnly_Gap_Tier = True
                    Else 'If the plan has a non-gap pre-ICL tier selected (asks which tier covers most affordable druf for you) AND that tier was selected as a Catostrophic Cost Shared Gap Coverage, then: 
                        ' In the other case ReadOnly_Cost_GAP_Tier starts False. When cost share
                        ' is 1 or 2, excluded-only is "2", coverage limit is 1 or 2 and gap
                        ' coverage is "1", the highest type 3 tier id in pbpmrx_t is compared with
                        ' the tier count. Equal values keep that id in maxrxtier and set the flag,
                        ' so max id 5 with 5 tiers gives maxrxtier "5".
                        de_public.ReadOnly_Cost_GAP_Tier = "False"
                        'If Cost Share Type is PM Total Rx Costs or Days Supply and is not greater than the # of Formulary Tiers, make all Catostrophic variables read only
                        If ((Trim(rowMRXTiers("mrx_alt_pre_icl_cost_share") & "") = "1" Or Trim(rowMRXTiers("mrx_alt_pre_icl_cost_share") & "") = "2") And Trim(rowMRXTiers("MRX_ALT_PRE_ICL_EXCLUD_ONLY_YN") & "") = "2" And (Trim(rowMRXTiers("MRX_ALT_COV_LMT_YN") & "") = "1" Or Trim(rowMRXTiers("MRX_ALT_COV_LMT_YN") & "") = "2")) And rowMRXTiers("mrx_alt_gap_covg_yn") & "" = "1" Then
                            sqlStr = "select max(mrx_tier_id) as maxid from pbpmrx_t where qid = '" & Replace(de_public.public_de_squishid, "'", "''") & "' and MRX_TIER_TYPE_ID = '3' "
                            recordset2 = OpenRecordset(sqlStr, PBPDataConn)
                            If recordset2.Tables("BASE").Rows.Count > 0 Then
                                rowMRXPost = recordset2.Tables("base").Rows(0)
                                maxrxtier = Trim(rowMRXPost("maxid") & "")
                                If maxrxtier = Trim(rowMRXTiers("MRX_FORMULARY_TIERS_NUM") & "") Then
                                    de_public.ReadOnly_Cost_GAP_Tier = True
                                Else
                                    maxrxtier = Nothing
                                    de_public.ReadOnly_Cost_GAP_Tier = False
                                End If
                            End If
                            recordset2.Dispose() : recordset2 = Nothing
                        End If
                    End If
                End If
                ' The main recordset is released before the loop, which needs only the values
                ' already copied out of it.
                recordset.Dispose() : recordset = Nothing
                rowMRXTiers = Nothing

                For vcount = 1 To Varcollection.Count
                    If Varcollection(vcount).fieldname <> Varcollection(vcount).fieldname_display And Varcollection(vcount).fieldname_display <> Nothing Then
                        allvariablestocheck = Varcollection(vcount).fieldname_display
                    Else
                        allvariablestocheck = Varcollection(vcount).fieldname
                    End If
                    ' Variables are matched by exact name, tier by tier. Each branch lists the
                    ' same field stems with one tier's number as suffix. A name in none of the
                    ' lists is left as it is, apart from the daily-copay check after them.
                    If allvariablestocheck = "MRX_TIER_INCLUDES_1" Or allvariablestocheck = "MRX_TIER_DRUG_TYPE_1" Or allvariablestocheck = "MRX_TIER_LOCAT_RSTD_1" Or allvariablestocheck = "MRX_TIER_LOCAT_RSPLT_1" Or
                allvariablestocheck = "MRX_TIER_LOCAT_OON_1" Or allvariablestocheck = "MRX_TIER_LOCAT_MOSTD_1" Or allvariablestocheck = "MRX_TIER_LOCAT_MOSPLT_1" Or
                 allvariablestocheck = "MRX_TIER_LOCAT_LTC_1" Or allvariablestocheck = "MRX_TIER_RSTD_1M_NUM_1" Or
                allvariablestocheck = "MRX_TIER_RSTD_2M_NUM_1" Or allvariablestocheck = "MRX_TIER_RSTD_3M_NUM_1" Or allvariablestocheck = "MRX_TIER_RSPLT_1M_NUM_1" Or allvariablestocheck = "MRX_TIER_RSPLT_2M_NUM_1" Or allvariablestocheck = "MRX_TIER_RSPLT_3M_NUM_1" Or allvariablestocheck = "MRX_TIER_EXTD_DAYS_YN_1" Or
                allvariablestocheck = "MRX_TIER_MOSTD_1M_NUM_1" Or allvariablestocheck = "MRX_TIER_MOSTD_2M_NUM_1" Or allvariablestocheck = "MRX_TIER_MOSTD_3M_NUM_1" Or allvariablestocheck = "MRX_TIER_MOSPLT_1M_NUM_1" Or allvariablestocheck = "MRX_TIER_MOSPLT_2M_NUM_1" Or allvariablestocheck = "MRX_TIER_MOSPLT_3M_NUM_1" Or allvariablestocheck = "MRX_TIER_OONP_1M_NUM_1" Or allvariablestocheck = "MRX_TIER_OONP_OTHNUMN_1" Or allvariablestocheck = "MRX_TIER_EXTD_FIRST_FILL_1" Or allvariablestocheck = "MRX_TIER_LTCP_1M_1" _
                        Then
                        ' preicl_cost_share holds MRX_ALT_GAP_COVG_TIER and is read one character
                        ' at a time. Tier 1 fields look at position 2; the later branches use
                        ' positions 3 and 4 (tiers 2 and 3), 5, 6, 7 and 1. Example: "0100000" has "1" at position 2, so
                        ' tier 1 fields are checked here.
                        If Mid(preicl_cost_share, 2, 1) = "1" Or maxrxtier = "1" Then ''' OTHER PHASE OR CATASTROPHIC TIER
                            ' Within the tier test, a set ReadOnly_Gap_Tier locks the field;
                            ' otherwise the field locks only when this tier is the catastrophic
                            ' one found above. With "0100000" and ReadOnly_Gap_Tier True, tier 1
                            ' fields lock.
                            If de_public.ReadOnly_Gap_Tier = True Then
                                Varcollection(vcount).svreadonly = True
                                Varcollection(vcount).disabled = True
                            ElseIf de_public.ReadOnly_Cost_GAP_Tier And maxrxtier = "1" Then
                                Varcollection(vcount).svreadonly = True
                                Varcollection(vcount).disabled = True
                            End If
                        End If
                    ElseIf allvariablestocheck = "MRX_TIER_INCLUDES_2" Or allvariablestocheck = "MRX_TIER_DRUG_TYPE_2" Or allvariablestocheck = "MRX_TIER_LOCAT_RSTD_2" Or allvariablestocheck = "MRX_TIER_LOCAT_RSPLT_2" Or
                allvariablestocheck = "MRX_TIER_LOCAT_OON_2" Or allvariablestocheck = "MRX_TIER_LOCAT_MOSTD_2" Or allvariablestocheck = "MRX_TIER_LOCAT_MOSPLT_2" Or
                 allvariablestocheck = "MRX_TIER_LOCAT_LTC_2" Or allvariablestocheck = "MRX_TIER_RSTD_1M_NUM_2" Or
                allvariablestocheck = "MRX_TIER_RSTD_2M_NUM_2" Or allvariablestocheck = "MRX_TIER_RSTD_3M_NUM_2" Or allvariablestocheck = "MRX_TIER_RSPLT_1M_NUM_2" Or allvariablestocheck = "MRX_TIER_RSPLT_2M_NUM_2" Or allvariablestocheck = "MRX_TIER_RSPLT_3M_NUM_2" Or allvariablestocheck = "MRX_TIER_EXTD_DAYS_YN_2" Or allvariablestocheck = "MRX_TIER_EXTD_FIRST_FILL_2" Or
                allvariablestocheck = "MRX_TIER_MOSTD_1M_NUM_2" Or allvariablestocheck = "MRX_TIER_MOSTD_2M_NUM_2" Or allvariablestocheck = "MRX_TIER_MOSTD_3M_NUM_2" Or allvariablestocheck = "MRX_TIER_MOSPLT_1M_NUM_2" Or allvariablestocheck = "MRX_TIER_MOSPLT_2M_NUM_2" Or allvariablestocheck = "MRX_TIER_MOSPLT_3M_NUM_2" Or allvariablestocheck = "MRX_TIER_OONP_1M_NUM_2" Or allvariablestocheck = "MRX_TIER_OONP_OTHNUMN_2" Or allvariablestocheck = "MRX_TIER_LTCP_1M_2" _
                        Or allvariablestocheck = "MRX_TIER_INCLUDES_3" Or allvariablestocheck = "MRX_TIER_DRUG_TYPE_3" Or allvariablestocheck = "MRX_TIER_LOCAT_RSTD_3" Or allvariablestocheck = "MRX_TIER_LOCAT_RSPLT_3" Or
                allvariablestocheck = "MRX_TIER_LOCAT_OON_3" Or allvariablestocheck = "MRX_TIER_LOCAT_MOSTD_3" Or allvariablestocheck = "MRX_TIER_LOCAT_MOSPLT_3" Or
                 allvariablestocheck = "MRX_TIER_LOCAT_LTC_3" Or allvariablestocheck = "MRX_TIER_RSTD_1M_NUM_3" Or
                allvariablestocheck = "MRX_TIER_RSTD_2M_NUM_3" Or allvariablestocheck = "MRX_TIER_RSTD_3M_NUM_3" Or allvariablestocheck = "MRX_TIER_RSPLT_1M_NUM_3" Or allvariablestocheck = "MRX_TIER_RSPLT_2M_NUM_3" Or allvariablestocheck = "MRX_TIER_RSPLT_3M_NUM_3" Or allvariablestocheck = "MRX_TIER_EXTD_DAYS_YN_3" Or allvariablestocheck = "MRX_TIER_EXTD_FIRST_FILL_3" Or
                allvariablestocheck = "MRX_TIER_MOSTD_1M_NUM_3" Or allvariablestocheck = "MRX_TIER_MOSTD_2M_NUM_3" Or allvariablestocheck = "MRX_TIER_MOSTD_3M_NUM_3" Or allvariablestocheck = "MRX_TIER_MOSPLT_1M_NUM_3" Or allvariablestocheck = "MRX_TIER_MOSPLT_2M_NUM_3" Or allvariablestocheck = "MRX_TIER_MOSPLT_3M_NUM_3" Or allvariablestocheck = "MRX_TIER_OONP_1M_NUM_3" Or allvariablestocheck = "MRX_TIER_OONP_OTHNUMN_3" Or allvariablestocheck = "MRX_TIER_LTCP_1M_3" Then
                        'If Cost Share Type is PM Total Rx Costs and (Mid(preicl_cost_share, tier + 1, 1) = "1" Or maxrxtier = tier), tier being the field's own (2 or 3, its last character), make all pre-ICL Tier variables from '4' to Amount & Range Tiers read only
                        If Mid(preicl_cost_share, Val(Right(allvariablestocheck, 1)) + 1, 1) = "1" Or maxrxtier = Right(allvariablestocheck, 1) Then ''' OTHER PHASE OR CATASTROPHIC TIER 
                            If de_public.ReadOnly_Gap_Tier = True Then
                                Varcollection(vcount).svreadonly = True
                                Varcollection(vcount).disabled = True
                            ElseIf de_public.ReadOnly_Cost_GAP_Tier And maxrxtier = Right(allvariablestocheck, 1) Then
                                Varcollection(vcount).svreadonly = True
                                Varcollection(vcount).disabled = True
                            End If
                        End If
                    ElseIf allvariablestocheck = "MRX_TIER_INCLUDES_4" Or allvariablestocheck = "MRX_TIER_DRUG_TYPE_4" Or allvariablestocheck = "MRX_TIER_LOCAT_RSTD_4" Or allvariablestocheck = "MRX_TIER_LOCAT_RSPLT_4" Or
                allvariablestocheck = "MRX_TIER_LOCAT_OON_4" Or allvariablestocheck = "MRX_TIER_LOCAT_MOSTD_4" Or allvariablestocheck = "MRX_TIER_LOCAT_MOSPLT_4" Or
                 allvariablestocheck = "MRX_TIER_LOCAT_LTC_4" Or allvariablestocheck = "MRX_TIER_RSTD_1M_NUM_4" Or
                allvariablestocheck = "MRX_TIER_RSTD_2M_NUM_4" Or allvariablestocheck = "MRX_TIER_RSTD_3M_NUM_4" Or allvariablestocheck = "MRX_TIER_RSPLT_1M_NUM_4" Or allvariablestocheck = "MRX_TIER_RSPLT_2M_NUM_4" Or allvariablestocheck = "MRX_TIER_RSPLT_3M_NUM_4" Or allvariablestocheck = "MRX_TIER_EXTD_DAYS_YN_4" Or allvariablestocheck = "MRX_TIER_EXTD_FIRST_FILL_4" Or
                allvariablestocheck = "MRX_TIER_MOSTD_1M_NUM_4" Or allvariablestocheck = "MRX_TIER_MOSTD_2M_NUM_4" Or allvariablestocheck = "MRX_TIER_MOSTD_3M_NUM_4" Or allvariablestocheck = "MRX_TIER_MOSPLT_1M_NUM_4" Or allvariablestocheck = "MRX_TIER_MOSPLT_2M_NUM_4" Or allvariablestocheck = "MRX_TIER_MOSPLT_3M_NUM_4" Or allvariablestocheck = "MRX_TIER_OONP_1M_NUM_4" Or allvariablestocheck = "MRX_TIER_OONP_OTHNUMN_4" Or allvariablestocheck = "MRX_TIER_LTCP_1M_4" _
                    Then
                        'If Cost Share Type is PM Total Rx Costs and (Mid(preicl_cost_share, 5, 1) = "1" Or maxrxtier = "4"), make all pre-ICL Tier variables from '4' to Amount & Range Tiers read only
                        If Mid(preicl_cost_share, 5, 1) = "1" Or maxrxtier = "4" Then ''' OTHER PHASE OR CATASTROPHIC TIER 
                            If de_public.ReadOnly_Gap_Tier = True Then
                                Varcollection(vcount).svreadonly = True
                                Varcollection(vcount).disabled = True
                            ElseIf de_public.ReadOnly_Cost_GAP_Tier And maxrxtier = "4" Then
                                Varcollection(vcount).svreadonly = True
                                Varcollection(vcount).disabled = True
                            End If
                        End If
                    ElseIf allvariablestocheck = "MRX_TIER_INCLUDES_5" Or allvariablestocheck = "MRX_TIER_DRUG_TYPE_5" Or allvariablestocheck = "MRX_TIER_LOCAT_RSTD_5" Or allvariablestocheck = "MRX_TIER_LOCAT_RSPLT_5" Or
                allvariablestocheck = "MRX_TIER_LOCAT_OON_5" Or allvariablestocheck = "MRX_TIER_LOCAT_MOSTD_5" Or allvariablestocheck = "MRX_TIER_LOCAT_MOSPLT_5" Or
                 allvariablestocheck = "MRX_TIER_LOCAT_LTC_5" Or allvariablestocheck = "MRX_TIER_RSTD_1M_NUM_5" Or
                allvariablestocheck = "MRX_TIER_RSTD_2M_NUM_5" Or allvariablestocheck = "MRX_TIER_RSTD_3M_NUM_5" Or allvariablestocheck = "MRX_TIER_RSPLT_1M_NUM_5" Or allvariablestocheck = "MRX_TIER_RSPLT_2M_NUM_5" Or allvariablestocheck = "MRX_TIER_RSPLT_3M_NUM_5" Or allvariablestocheck = "MRX_TIER_EXTD_DAYS_YN_5" Or allvariablestocheck = "MRX_TIER_EXTD_FIRST_FILL_5" Or
                allvariablestocheck = "MRX_TIER_MOSTD_1M_NUM_5" Or allvariablestocheck = "MRX_TIER_MOSTD_2M_NUM_5" Or allvariablestocheck = "MRX_TIER_MOSTD_3M_NUM_5" Or allvariablestocheck = "MRX_TIER_MOSPLT_1M_NUM_5" Or allvariablestocheck = "MRX_TIER_MOSPLT_2M_NUM_5" Or allvariablestocheck = "MRX_TIER_MOSPLT_3M_NUM_5" Or allvariablestocheck = "MRX_TIER_OONP_1M_NUM_5" Or allvariablestocheck = "MRX_TIER_OONP_OTHNUMN_5" Or allvariablestocheck = "MRX_TIER_LTCP_1M_5" _
                    Then
                        'If Cost Share Type is PM Total Rx Costs and (Mid(preicl_cost_share, 6, 1) = "1" Or maxrxtier = "5"), make all pre-ICL Tier variables from '5' to Amount & Range Tiers read only
                        If Mid(preicl_cost_share, 6, 1) = "1" Or maxrxtier = "5" Then ''' OTHER PHASE OR CATASTROPHIC TIER 
                            If de_public.ReadOnly_Gap_Tier = True Then
                                Varcollection(vcount).svreadonly = True
                                Varcollection(vcount).disabled = True
                            ElseIf de_public.ReadOnly_Cost_GAP_Tier And maxrxtier = "5" Then
                                Varcollection(vcount).svreadonly = True
                                Varcollection(vcount).disabled = True
                            End If
                        End If
                    ElseIf allvariablestocheck = "MRX_TIER_INCLUDES_6" Or allvariablestocheck = "MRX_TIER_DRUG_TYPE_6" Or allvariablestocheck = "MRX_TIER_LOCAT_RSTD_6" Or allvariablestocheck = "MRX_TIER_LOCAT_RSPLT_6" Or
                allvariablestocheck = "MRX_TIER_LOCAT_OON_6" Or allvariablestocheck = "MRX_TIER_LOCAT_MOSTD_6" Or allvariablestocheck = "MRX_TIER_LOCAT_MOSPLT_6" Or
                 allvariablestocheck = "MRX_TIER_LOCAT_LTC_6" Or allvariablestocheck = "MRX_TIER_RSTD_1M_NUM_6" Or
                allvariablestocheck = "MRX_TIER_RSTD_2M_NUM_6" Or allvariablestocheck = "MRX_TIER_RSTD_3M_NUM_6" Or allvariablestocheck = "MRX_TIER_RSPLT_1M_NUM_6" Or allvariablestocheck = "MRX_TIER_RSPLT_2M_NUM_6" Or allvariablestocheck = "MRX_TIER_RSPLT_3M_NUM_6" Or allvariablestocheck = "MRX_TIER_EXTD_DAYS_YN_6" Or allvariablestocheck = "MRX_TIER_EXTD_FIRST_FILL_6" Or
                allvariablestocheck = "MRX_TIER_MOSTD_1M_NUM_6" Or allvariablestocheck = "MRX_TIER_MOSTD_2M_NUM_6" Or allvariablestocheck = "MRX_TIER_MOSTD_3M_NUM_6" Or allvariablestocheck = "MRX_TIER_MOSPLT_1M_NUM_6" Or allvariablestocheck = "MRX_TIER_MOSPLT_2M_NUM_6" Or allvariablestocheck = "MRX_TIER_MOSPLT_3M_NUM_6" Or allvariablestocheck = "MRX_TIER_OONP_1M_NUM_6" Or allvariablestocheck = "MRX_TIER_OONP_OTHNUMN_6" Or allvariablestocheck = "MRX_TIER_LTCP_1M_6" _
                    Then
                        'If Cost Share Type is PM Total Rx Costs and (Mid(preicl_cost_share, 6, 1) = "1" Or maxrxtier = "5"), make all pre-ICL Tier variables from '5' to Amount & Range Tiers read only
                        If Mid(preicl_cost_share, 7, 1) = "1" Or maxrxtier = "6" Then ''' OTHER PHASE OR CATASTROPHIC TIER 
                            If de_public.ReadOnly_Gap_Tier = True Then
                                Varcollection(vcount).svreadonly = True
                                Varcollection(vcount).disabled = True
                            ElseIf de_public.ReadOnly_Cost_GAP_Tier And maxrxtier = "6" Then
                                Varcollection(vcount).svreadonly = True
                                Varcollection(vcount).disabled = True
                            End If
                        End If
                    ElseIf allvariablestocheck = "MRX_TIER_INCLUDES_7" Or allvariablestocheck = "MRX_TIER_DRUG_TYPE_7" Or allvariablestocheck = "MRX_TIER_LOCAT_RSTD_7" Or allvariablestocheck = "MRX_TIER_LOCAT_RSPLT_7" Or
                allvariablestocheck = "MRX_TIER_LOCAT_OON_7" Or allvariablestocheck = "MRX_TIER_LOCAT_MOSTD_7" Or allvariablestocheck = "MRX_TIER_LOCAT_MOSPLT_7" Or
                 allvariablestocheck = "MRX_TIER_LOCAT_LTC_7" Or allvariablestocheck = "MRX_TIER_RSTD_1M_NUM_7" Or
                allvariablestocheck = "MRX_TIER_RSTD_2M_NUM_7" Or allvariablestocheck = "MRX_TIER_RSTD_3M_NUM_7" Or allvariablestocheck = "MRX_TIER_RSPLT_1M_NUM_7" Or allvariablestocheck = "MRX_TIER_RSPLT_2M_NUM_7" Or allvariablestocheck = "MRX_TIER_RSPLT_3M_NUM_7" Or allvariablestocheck = "MRX_TIER_EXTD_DAYS_YN_7" Or allvariablestocheck = "MRX_TIER_EXTD_FIRST_FILL_7" Or
                allvariablestocheck = "MRX_TIER_MOSTD_1M_NUM_7" Or allvariablestocheck = "MRX_TIER_MOSTD_2M_NUM_7" Or allvariablestocheck = "MRX_TIER_MOSTD_3M_NUM_7" Or allvariablestocheck = "MRX_TIER_MOSPLT_1M_NUM_7" Or allvariablestocheck = "MRX_TIER_MOSPLT_2M_NUM_7" Or allvariablestocheck = "MRX_TIER_MOSPLT_3M_NUM_7" Or allvariablestocheck = "MRX_TIER_OONP_1M_NUM_7" Or allvariablestocheck = "MRX_TIER_OONP_OTHNUMN_7" Or allvariablestocheck = "MRX_TIER_LTCP_1M_7" Then
                        If Mid(preicl_cost_share, 1, 1) = "1" Or maxrxtier = "7" Then
                            'If Cost Share Type is PM Total Rx Costs and (Mid(preicl_cost_share, 1, 1) = "1" Or maxrxtier = "7"), make all pre-ICL Tier variables from the 7th to the Amount & Range Tiers read only. 
                            'We no longer permit 7 cost share tiers for single enrollee PDPs, so the 7th tier should never be a catastrophic tier, but the catastrophic tier could be the 7th tier on a star cost share for a MMP Plan. 
                            If de_public.ReadOnly_Gap_Tier = True And (Trim(MasterVarcollection(allvariablestocheck).rx_tier_id & "") <> preicl_cost_share) Then
                                Varcollection(vcount).svreadonly = True
                                Varcollection(vcount).disabled = True
                            ElseIf de_public.ReadOnly_Cost_GAP_Tier And Trim(MasterVarcollection(allvariablestocheck).rx_tier_id & "") = preicl_cost_share Then
                                Varcollection(vcount).svreadonly = True
                                Varcollection(vcount).disabled = True
                            End If
                        End If
                    End If

                    'If Daily Cost Share Type is PM Total Rx Costs, make all pre-ICL Tier Daily Copay RO variables read only. 
                    If InStr(screens_id, "rxbas9a") > 0 Or InStr(screens_id, "rxbas9a2") > 0 Then

                        tierNum = Replace(Varcollection(vcount).custom_tier_where & "", "'", "")
                        ' Same daily-copay read-only check as on the pre-ICL screens, applied
                        ' after the tier lists.
                        costsharevartocheck = GetPreICL_DailyCopayRO_FieldNames(tierNum)
                        If tierNum = "5" Then
                        End If
                        If InStr(costsharevartocheck, ";" & allvariablestocheck & ";") > 0 Then
                            Varcollection(vcount).svreadonly = True
                            Varcollection(vcount).disabled = True
                        End If

                    End If
                Next
            Else
                ' Post-OOP screens read the post-threshold answers and clear both OOP flags before
                ' deciding them from this row.
                If de_public.tier And (InStr(screens_id, "_ALT_OOP") > 0 Or InStr(screens_id, "_ACT_OOP") > 0) Then
                    sqlStr = "select MRX_BENEFIT_TYPE,MRX_FORMULARY_TIERS_NUM,MRX_AE_OOPTCS_APPLY,MRX_AE_CSTSHR_APPLY,MRX_ALT_PRE_ICL_COST_SHARE,MRX_ALT_PRE_ICL_COST_SHARE_MMP,MRX_ALT_PRE_ICL_EXCLUD_ONLY_YN,MRX_POST_EXCLUD_ONLY_YN,MRX_ALT_COV_LMT_YN,MRX_ALT_GAP_COVG_YN,MRX_ALT_GAP_COVG_TIER,MRX_ALT_CSTSHR_POST_OOPT , MRX_ALT_CSTSHR_POST_OOPT_MMP from pbpmrx where qid = '" & Replace(de_public.public_de_squishid, "'", "''") & "' "
                    recordset = OpenRecordset(sqlStr, PBPDataConn)
                    If recordset.Tables("BASE").Rows.Count > 0 Then
                        rowMRXTiers = recordset.Tables("base").Rows(0)
                        de_public.ReadOnly_OOPT_Tier = False
                        de_public.ReadOnly_Cost_OOPT_Tier = "False"
                        costsharetype = rowMRXTiers("MRX_BENEFIT_TYPE") & ""
                        incrxtier = rowMRXTiers("MRX_FORMULARY_TIERS_NUM") & ""
                        ' ReadOnly_OOPT_Tier is set by a pre-ICL cost share of 1, 2 or 3, or by an
                        ' answer of 1 or 2 to either cost-share-apply question.
                        If InStr(";1;2;3;", ";" & Trim(rowMRXTiers("mrx_alt_pre_icl_cost_share") & "") & ";") > 0 Or
                    InStr(";1;2;", ";" & Trim(rowMRXTiers("MRX_AE_CSTSHR_APPLY") & "") & ";") > 0 Or
                     InStr(";1;2;", ";" & Trim(rowMRXTiers("mrx_alt_pre_icl_cost_share_MMP") & "") & ";") > 0 Then

                            de_public.ReadOnly_OOPT_Tier = True
                        Else
                            de_public.ReadOnly_OOPT_Tier = False
                        End If

                        ' ReadOnly_Cost_OOPT_Tier is set in three cases: benefit type 2 with
                        ' MRX_AE_OOPTCS_APPLY "1", type 3 or 4 with post-OOP cost share 1 or 2, or
                        ' type 4 with the MMP post-OOP cost share "1".
                        If ((costsharetype = "2" And Trim(rowMRXTiers("MRX_AE_OOPTCS_APPLY") & "") = "1") Or
                             (InStr(";3;4;", costsharetype) > 0 And InStr(";1;2;", ";" & Trim(rowMRXTiers("MRX_ALT_CSTSHR_POST_OOPT") & "") & ";") > 0) Or
                            (InStr(";4;", costsharetype) > 0 And InStr(";1;", ";" & Trim(rowMRXTiers("MRX_ALT_CSTSHR_POST_OOPT_MMP") & "") & ";") > 0)
                            ) Then

                            de_public.ReadOnly_Cost_OOPT_Tier = True
                        Else
                            de_public.ReadOnly_Cost_OOPT_Tier = False
                        End If

                        de_public.ReadOnly_Excluded_OOPT_Tier = False
                        'If Cost Share Type is PM Total Rx Costs in Greater Than or Less than, make all pre-ICL Tier variables from '4' to Amount & Range Tiers read only


                        If (Trim(rowMRXTiers("MRX_ALT_CSTSHR_POST_OOPT") & "") = "1" Or Trim(rowMRXTiers("MRX_ALT_CSTSHR_POST_OOPT") & "") = "2") _
                            And
                                Trim(rowMRXTiers("MRX_POST_EXCLUD_ONLY_YN") & "") = "2" Then
                            ' This step runs when post-OOP cost share is 1 or 2 and post
                            ' excluded-only is "2". It compares the highest type 2 post tier in
                            ' pbpmrx_p with the tier count. On the rxbaseo1 and rxbaseo2 ALT_OOP
                            ' screens, a match makes that tier the excluded one, kept editable
                            ' below. For example, 6 tiers and max post id 6 give amtrxtier "6".
                            sqlStr = "select max(MRX_TIER_POST_ID) as maxid from pbpmrx_p where qid = '" & Replace(de_public.public_de_squishid, "'", "''") & "' and MRX_TIER_POST_TYPE_ID = '2' "
                            recordset1 = OpenRecordset(sqlStr, PBPDataConn)
                            If recordset1.Tables("BASE").Rows.Count > 0 Then
                                ' rowMRXTiers now holds the max-id row, so the tier count is read
                                ' again from the first recordset's row.
                                rowMRXTiers = recordset1.Tables("base").Rows(0)
                                If Trim(rowMRXTiers("maxid") & "") = Trim(recordset.Tables("base").Rows(0)("MRX_FORMULARY_TIERS_NUM")) And
                                (InStr(screens_id, "rxbaseo2__ALT_OOP") > 0 Or InStr(screens_id, "rxbaseo1__ALT_OOP") > 0) Then
                                    amtrxtier = Trim(recordset.Tables("base").Rows(0)("MRX_FORMULARY_TIERS_NUM"))
                                    de_public.ReadOnly_Excluded_OOPT_Tier = True
                                End If
                            End If
                            recordset1.Dispose() : recordset1 = Nothing
                        End If
                    End If
                    recordset.Dispose() : recordset = Nothing
                    rowMRXTiers = Nothing

                    For vcount = 1 To Varcollection.Count
                        If Varcollection(vcount).fieldname <> Varcollection(vcount).fieldname_display And Varcollection(vcount).fieldname_display <> Nothing Then
                            allvariablestocheck = Varcollection(vcount).fieldname_display
                        Else
                            allvariablestocheck = Varcollection(vcount).fieldname
                        End If
                        tierNum = Replace(Varcollection(vcount).custom_tier_where & "", "'", "")
                        ' Post includes and drug-type fields of tiers within the count lock under
                        ' ReadOnly_OOPT_Tier; _LBL labels are left alone.
                        If (InStr(allvariablestocheck, "MRX_TIER_POST_INCLUDES") > 0 Or InStr(allvariablestocheck, "MRX_TIER_POST_INCLUDES_MMP") > 0 Or InStr(allvariablestocheck, "MRX_TIER_POST_DRUG_TYPE") > 0) And Val(incrxtier) >= Val(tierNum) And de_public.ReadOnly_OOPT_Tier And InStr(allvariablestocheck, "_LBL") = 0 Then
                            Varcollection(vcount).svreadonly = True
                            Varcollection(vcount).disabled = True
                        End If

                        ' For benefit types 3 and 4 under ReadOnly_Cost_OOPT_Tier, cost-structure
                        ' fields of tiers within the count lock. The excluded tier is the
                        ' exception and is set editable.
                        If (costsharetype = "3" Or costsharetype = "4") And de_public.ReadOnly_Cost_OOPT_Tier And InStr(allvariablestocheck, "MRX_TIER_POST_COST_STRUCT") > 0 And Val(incrxtier) >= Val(tierNum) And InStr(allvariablestocheck, "_LBL") = 0 Then
                            If de_public.ReadOnly_Excluded_OOPT_Tier And Val(tierNum) = Val(amtrxtier) Then

                                Varcollection(vcount).svreadonly = False
                                Varcollection(vcount).disabled = False
                            Else
                                Varcollection(vcount).svreadonly = True
                                Varcollection(vcount).disabled = True
                            End If

                        End If
                        preicl_doesnot_cover = "MRX_TIER_POST_COINS_PCT;" _
               + "MRX_TIER_POST_COPAY_AMT;" _
               + "MRX_TIER_POST_COPAY_AMT_MMPMIN;" _
               + "MRX_TIER_POST_COPAY_AMT_MMPMAX;"
                        tierNum = Replace(Varcollection(vcount).custom_tier_where & "", "'", "")
                        ' Suffixing each name with the tier turns the four stems into exact names.
                        ' Tier "2" gives
                        ' ";MRX_TIER_POST_COINS_PCT_2;MRX_TIER_POST_COPAY_AMT_2;..."; the same
                        ' excluded-tier exception then applies.
                        preicl_doesnot_cover = ";" & Replace(preicl_doesnot_cover, ";", "_" & tierNum & ";") 'add the tier # to get the variable name
                        If InStr(preicl_doesnot_cover, ";" & allvariablestocheck & ";") > 0 And Val(incrxtier) >= Val(tierNum) And de_public.ReadOnly_Cost_OOPT_Tier Then
                            If de_public.ReadOnly_Excluded_OOPT_Tier And Val(tierNum) = Val(amtrxtier) Then
                                Varcollection(vcount).svreadonly = False
                                Varcollection(vcount).disabled = False
                            Else
                                Varcollection(vcount).svreadonly = True
                                Varcollection(vcount).disabled = True
                            End If


                        End If
                    Next
                End If
            End If
        End If

        Exit Sub
' Reached on any error: it clears the row and recordset references and ends the sub without
' undoing flags or variables already changed.
skiperror:
        rowMRXTiers = Nothing
        recordset = Nothing
    End Sub

    ''' <summary>
    ''' Returns the master table's fielddata for a field, trimmed, or Nothing when no row exists. A
    ''' value already cached in MasterVarcollection is returned without a query. Otherwise the
    ''' master table is read through PBPDictConn, and the last matching row wins. The result is
    ''' cached only when the field already has an entry in MasterVarcollection. Errors resume at the
    ''' next statement instead of raising.
    ''' </summary>
    Public Function GetFieldData(ByVal infieldname As String) As String
        Dim fielddata As String = Nothing

        On Error GoTo Cleanup
        Dim recdMaster As DataRow
        Dim recordset As System.Data.DataSet = Nothing
        Dim sqlstr As String

        GetFieldData = Nothing
        If MasterVarcollection.ContainsKey(infieldname) Then
            ' An empty cached string is still returned; only Nothing leads to the query.
            If Not IsNothing(MasterVarcollection(infieldname).fielddata) Then
                Return MasterVarcollection(infieldname).fielddata
            End If
        End If


        sqlstr = "select fielddata from master where fieldname = '" & Replace(infieldname, "'", "''") & "' "
        recordset = OpenRecordset(sqlstr, PBPDictConn)
        For i As Integer = 0 To recordset.Tables("BASE").Rows.Count - 1
            recdMaster = recordset.Tables("BASE").Rows(i)
            fielddata = Trim(recdMaster("fielddata") & "")
        Next
        GetFieldData = fielddata

        If MasterVarcollection.ContainsKey(infieldname) Then
            MasterVarcollection(infieldname).fielddata = fielddata
        End If
        recordset.Dispose() : recordset = Nothing
        Exit Function
Cleanup:
        Resume Next
    End Function

    ''' <summary>
    ''' Returns the pre-ICL cost-share field names for one tier as ";name_tier;name_tier;...", so
    ''' callers can test membership with ";" &amp; name &amp; ";". Tier "2" gives
    ''' ";MRX_TIER_CSTSHR_STRUCT_TYPE_2;MRX_TIER_RSTD_COINS_1M_2;...". A tier whose Val is below 1,
    ''' including "", gets the bare names without a suffix.
    ''' </summary>
    Public Function GetPreICL_CostShare_FieldNames(ByVal inTier As String) As String
        Dim strpreICLCoverFieldNames As String = Nothing
        On Error GoTo Cleanup
        strpreICLCoverFieldNames = Nothing
        strpreICLCoverFieldNames = "" _
                + "MRX_TIER_CSTSHR_STRUCT_TYPE;" _
                + "MRX_TIER_RSTD_COINS_1M;MRX_TIER_RSTD_COPAY_1M;" _
                + "MRX_TIER_RSTD_COINS_2M;MRX_TIER_RSTD_COPAY_2M;" _
                + "MRX_TIER_RSTD_COINS_3M;MRX_TIER_RSTD_COPAY_3M;" _
                + "MRX_TIER_RSPFD_COINS_1M;MRX_TIER_RSPFD_COPAY_1M;" _
                + "MRX_TIER_RSPFD_COINS_2M;MRX_TIER_RSPFD_COPAY_2M;" _
                + "MRX_TIER_RSPFD_COINS_3M;MRX_TIER_RSPFD_COPAY_3M;" _
                + "MRX_TIER_RSSTD_COINS_1M;MRX_TIER_RSSTD_COPAY_1M;" _
                + "MRX_TIER_RSSTD_COINS_2M;MRX_TIER_RSSTD_COPAY_2M;" _
                + "MRX_TIER_RSSTD_COINS_3M;MRX_TIER_RSSTD_COPAY_3M;" _
                + "MRX_TIER_MOSTD_COINS_1M;MRX_TIER_MOSTD_COPAY_1M;" _
                + "MRX_TIER_MOSTD_COINS_2M;MRX_TIER_MOSTD_COPAY_2M;" _
                + "MRX_TIER_MOSTD_COINS_3M;MRX_TIER_MOSTD_COPAY_3M;" _
                + "MRX_TIER_MOSPFD_COINS_1M;MRX_TIER_MOSPFD_COPAY_1M;" _
                + "MRX_TIER_MOSPFD_COINS_2M;MRX_TIER_MOSPFD_COPAY_2M;" _
                + "MRX_TIER_MOSPFD_COINS_3M;MRX_TIER_MOSPFD_COPAY_3M;" _
                + "MRX_TIER_MOSSTD_COINS_1M;MRX_TIER_MOSSTD_COPAY_1M;" _
                + "MRX_TIER_MOSSTD_COINS_2M;MRX_TIER_MOSSTD_COPAY_2M;" _
                + "MRX_TIER_MOSSTD_COINS_3M;MRX_TIER_MOSSTD_COPAY_3M;" _
                + "MRX_TIER_OONP_COINS_1M;MRX_TIER_OONP_COPAY_1M;" _
                + "MRX_TIER_OONP_COINS_OTHNUM;MRX_TIER_OONP_COPAY_OTHNUM;" _
                + "MRX_TIER_LTCP_COINS_1M;MRX_TIER_LTCP_COPAY_1M;" _
                + "MRX_TIER_COPAY_AMT_RSTD_MMPMIN;MRX_TIER_COPAY_AMT_RSTD_MMPMAX;" _
                + "MRX_TIER_COPAY_AMT_OON_MMPMIN;MRX_TIER_COPAY_AMT_OON_MMPMAX;" _
                + "MRX_TIER_COPAY_AMT_MSTD_MMPMIN;MRX_TIER_COPAY_AMT_MSTD_MMPMAX;" _
                + "MRX_TIER_COPAY_AMT_LTC_MMPMIN;MRX_TIER_COPAY_AMT_LTC_MMPMAX;"
        If Val(inTier) >= 1 Then
            ' Every name in the list ends in ";", so replacing each ";" with "_tier;" appends the
            ' tier to every name.
            GetPreICL_CostShare_FieldNames = ";" & Replace(strpreICLCoverFieldNames, ";", "_" & inTier & ";") 'add the tier # to get the variable name

        Else
            GetPreICL_CostShare_FieldNames = ";" & strpreICLCoverFieldNames
        End If
        Exit Function
Cleanup:
        GetPreICL_CostShare_FieldNames = Nothing
        Resume Next
    End Function

    ''' <summary>
    ''' Builds the daily-copay read-only names in the same shape, but always appends the tier. Tier
    ''' "3" gives ";MRX_TIER_LTCP_1M_RO_3;...", and an empty tier leaves names ending in "_".
    ''' </summary>
    Public Function GetPreICL_DailyCopayRO_FieldNames(ByVal inTier As String) As String
        Dim strDailyCopayFieldNames As String = Nothing
        On Error GoTo Cleanup
        strDailyCopayFieldNames = Nothing
        strDailyCopayFieldNames = "" _
            + "MRX_TIER_LTCP_1M_RO;" _
            + "MRX_TIER_LTCP_COPAY_1M_RO;" _
            + "MRX_TIER_MOSTD_1M_NUM_RO;" _
            + "MRX_TIER_MOSTD_COPAY_1M_RO;" _
            + "MRX_TIER_MOSPFD_COPAY_1M_RO;" _
            + "MRX_TIER_MOSSTD_COPAY_1M_RO;" _
            + "MRX_TIER_MOSPLT_1M_NUM_RO;" _
            + "MRX_TIER_RSTD_1M_NUM_RO;" _
            + "MRX_TIER_RSTD_COPAY_1M_RO;" _
            + "MRX_TIER_RSPFD_COPAY_1M_RO;" _
            + "MRX_TIER_RSSTD_COPAY_1M_RO;" _
            + "MRX_TIER_RSPLT_1M_NUM_RO;" _
            + "MRX_TIER_COPAY_AMT_RSTD_MMPMIN_RO;MRX_TIER_COPAY_AMT_RSTD_MMPMAX_RO;" _
            + "MRX_TIER_COPAY_AMT_MSTD_MMPMIN_RO;MRX_TIER_COPAY_AMT_MSTD_MMPMAX_RO;" _
            + "MRX_TIER_COPAY_AMT_LTC_MMPMIN_RO;MRX_TIER_COPAY_AMT_LTC_MMPMAX_RO;"

        GetPreICL_DailyCopayRO_FieldNames = ";" & Replace(strDailyCopayFieldNames, ";", "_" & inTier & ";")
        Exit Function
Cleanup:
        GetPreICL_DailyCopayRO_FieldNames = Nothing
        Resume Next
    End Function
    ''' <summary>
    ''' Applies field-specific enable and read-only rules that depend on other saved plan data. On a
    ''' non-tier ptd9 screen it handles MRX_SNP_ZEROCOST_ATTEST; otherwise it acts on the named
    ''' fieldname and does nothing without one. Errors inside the Try are swallowed by the empty
    ''' Catch. The PBP row is read before the Try, so an error there reaches the caller.
    ''' </summary>
    Public Sub CustomEnableRules(ByRef Varcollection As Collection, ByVal screens_id As String, Optional ByVal fieldname As String = Nothing)
        Dim rs As DataSet = Nothing
        Dim pbpRow As DataRow = Nothing
        Dim spnf As String = Nothing
        Dim enable_field_rule As Boolean = False
        Dim ctrl_IsClsSupervar As Boolean = False

        ' ctrl_IsClsSupervar records whether the entry is a clsSuperVar, the type whose value this
        ' sub writes; other entry types keep their value.
        If fieldname <> Nothing Then
            If Varcollection.Contains(fieldname) Then
                ctrl_IsClsSupervar = (Varcollection.Item(fieldname).GetType Is GetType(clsSuperVar))
            End If
        End If

        ' The first loaded PBP row supplies PBP_A_SPECIAL_NEED_PLAN_TYPE for the zero-cost
        ' attestation rule.
        pbpRow = ScreensetRecordSets("PBP").zDataTable.rows(0)
        spnf = Trim(pbpRow("PBP_A_SPECIAL_NEED_PLAN_TYPE") & "")

        Dim mydt As New DataTable
        Try
            If Not de_public.tier And InStr(screens_id, "ptd9") > 0 Then
                ' The attestation is enabled only when that type is "3" and HasRXZeroCostTier
                ' returns True. It is saved through SaveData before its disabled flag changes, and
                ' only when the flag would actually change.
                If spnf = "3" Then enable_field_rule = HasRXZeroCostTier()
                If Varcollection.Item("MRX_SNP_ZEROCOST_ATTEST").disabled <> Not enable_field_rule Then SaveData.Save_Item_To_Database(Nothing, PBPDataConn, "MRX_SNP_ZEROCOST_ATTEST", Varcollection, "PBPMRX", de_public.public_de_squishid)
                Varcollection("MRX_SNP_ZEROCOST_ATTEST").disabled = Not enable_field_rule
            ElseIf fieldname <> Nothing Then
                Select Case fieldname
                    ' These are the tier 1 daily-copay calculate and clear buttons. They are
                    ' enabled on vbid screens or screens whose title contains GAP. Otherwise they
                    ' are enabled when pre-ICL cost share or its excluded-only answer is not "1",
                    ' and the MMP cost share is not "1".
                    Case "MRX_CALCULATE_DAILY_COPAY_LBL_RO_1", "MRX_CLEAR_DAILY_COPAY_LBL_RO_1"
                        If de_public.public_de_screenname.Contains("vbid") Or UCase(de_public.public_screentitle).Contains("GAP") Then
                            enable_field_rule = True
                        Else
                            'validate 105 prevents ScreensetRecordSets from containing PBPMRX
                            If ScreensetRecordSets.Contains("PBPMRX") Then
                                With ScreensetRecordSets("PBPMRX").zdatatable.rows(0)
                                    If (CBool(.item("MRX_ALT_PRE_ICL_COST_SHARE") & "" <> "1") OrElse CBool(.item("MRX_ALT_PRE_ICL_EXCLUD_ONLY_YN") & "" <> "1")) And (.item("MRX_ALT_PRE_ICL_COST_SHARE_MMP") & "" <> "1") Then
                                        enable_field_rule = True
                                    End If
                                End With
                            Else
                                ' If PBPMRX was not loaded, the user sees the error id and the
                                ' buttons are enabled instead of disabled.
                                MsgBox("Error ID: DCB332x")

                                enable_field_rule = True
                            End If
                        End If
                    Case "MRX_AVG_EXP_COST_SHARE_ATTEST"
                        Dim strsql = String.Format("select qid, mrx_tier_type_id, MRX_TIER_CSTSHR_STRUCT_TYPE,MRX_TIER_LABEL_LIST from PBPMRX_T where  qid='{0}'", Replace(de_public.public_de_qid, "'", "''"))

                        rs = OpenRecordset(strsql, PBPDataConn)
                        mydt = rs.Tables(0)

                        With mydt
                            For i As Integer = 0 To .Rows.Count - 1
                                ' The attestation is enabled when some tier row in PBPMRX_T has
                                ' cost-share structure 1, 3 or 4 and a label list without
                                ' "Specialty" (a case-sensitive test). The first such row ends the
                                ' scan.
                                If CBool(InStr(";1;3;4;", ";" & Trim(.Rows(i).Item("MRX_TIER_CSTSHR_STRUCT_TYPE") & "") & ";") > 0 AndAlso Not (.Rows(i).Item("MRX_TIER_LABEL_LIST") & "").contains("Specialty")) Then
                                    enable_field_rule = True
                                    Exit For
                                End If

                            Next
                        End With

                        ' When the state is about to change, the field is saved first and, for
                        ' clsSuperVar entries, its value is cleared; the disabled flag itself is
                        ' set after the Select.
                        If Varcollection(fieldname).disabled <> Not CBool(enable_field_rule) Then
                            SaveData.Save_Item_To_Database(Nothing, PBPDataConn, fieldname, Varcollection, MasterVarcollection(fieldname).pcfile, de_public.public_de_squishid)
                            If ctrl_IsClsSupervar Then Varcollection(fieldname).value = Nothing
                        End If

                    Case "MRX_FORM_MODEL_TYPE", "MRX_TIER_INCLUDES_5", "MRX_TIER_INCLUDES_6", "MRX_TIER_INCLUDES_7"
                        Dim numTiers As String = basPBPValidate.GetValidateValue(basAllVars.v.MRX_FORMULARY_TIERS_NUM)
                        Dim FORM_MODEL_TYPE As String = basPBPValidate.GetValidateValue(basAllVars.v.MRX_FORM_MODEL_TYPE)

                        ' These rules need at least five tiers and a formulary model type;
                        ' otherwise the sub returns without changes.
                        If Val(numTiers) < 5 OrElse FORM_MODEL_TYPE = Nothing Then Exit Sub

                        Dim fmt As String = String.Empty

                        ' The description for the plan's tier count comes from the FORMMODELTYPE
                        ' cache when present, else from formulary_model_lookup. The column name is
                        ' built from the count, so 6 tiers read tier_6_description.
                        If publicData.Contains(CacheLookup.FORMMODELTYPE, FORM_MODEL_TYPE) Then
                            fmt = publicData(CacheLookup.FORMMODELTYPE)(FORM_MODEL_TYPE).Tables(0).Rows(0).Item(String.Format("tier_{0}_description", numTiers))
                        Else
                            fmt = Transaction.GetScalar(String.Format("select tier_{0}_description from formulary_model_lookup where MRX_FORM_MODEL_TYPE = '{1}'", numTiers, Replace(FORM_MODEL_TYPE, "'", "''")), basPBPShare.PBPDictConn)
                        End If

                        ' When the highest tier's description contains "supplemental" in any case,
                        ' that tier's MRX_TIER_INCLUDES is saved as "2" directly in PBPMRX_T. The
                        ' on-screen field is also locked and set to "2" when fieldname contains
                        ' the tier count, as MRX_TIER_INCLUDES_6 does with 6 tiers. This also
                        ' requires the gap flag to be off or the highest catastrophic tier to be
                        ' that tier. MRX_FORM_MODEL_TYPE contains no digit, so it is not locked
                        ' here.
                        If LCase(fmt).Contains("supplemental") Then
                            basSilverPlatter.SaveSQLToDatabaseRaw("PBPMRX_T", String.Format(" WHERE mrx_tier_type_id = '1' AND mrx_tier_id = '{0}' AND qid = '{1}' ", Replace(numTiers, "'", "''"), Replace(de_public.public_de_qid, "'", "''")), basAllVars.eVar(basAllVars.v.MRX_TIER_INCLUDES), "2")
                            If fieldname.Contains(numTiers) Then
                                Dim maxTier As String = Transaction.GetScalar(String.Format("select max(mrx_tier_id) from pbpmrx_t where mrx_tier_type_id = '3' and qid = '{0}'", Replace(de_public.public_de_qid, "'", "''")), basPBPShare.PBPDataConn)
                                If de_public.ReadOnly_Gap_Tier = False OrElse maxTier = numTiers Then
                                    With Varcollection(fieldname)
                                        .disabled = True
                                        .svreadonly = True
                                        If ctrl_IsClsSupervar Then
                                            .value = "2"
                                        End If
                                    End With
                                End If
                            End If
                        End If

                        Exit Sub
                    Case "PBP_B19A_PACKAGE_TYPE"
                        Dim invarsa As Boolean, invarsb As Boolean, invarsc As Boolean, invarsd As Boolean
                        basPBPgroups.SetB19TypeBools(invarsa, invarsb, invarsc, invarsd)
                        ' The field becomes read-only when exactly one of the first three
                        ' package-type flags is set. This case returns from the sub, so the
                        ' disabled assignment after the Select does not run for it.
                        If ((invarsa And Not invarsb And Not invarsc) Or
                          (Not invarsa And invarsb And Not invarsc) Or
                          (Not invarsa And Not invarsb And invarsc)) Then
                            If Varcollection.Contains(fieldname) And ctrl_IsClsSupervar Then
                                Varcollection(fieldname).svreadonly = True
                            End If

                        Else
                            If (invarsb And invarsa And invarsc) = False Then
                                enable_field_rule = False

                            Else
                                enable_field_rule = True
                            End If
                        End If
                        Exit Sub
                    Case "PBP_B19B_PACKAGE_TYPE"
                        Dim invarsa As Boolean, invarsb As Boolean, invarsc As Boolean, invarsd As Boolean
                        basPBPgroups.SetB19TypeBools(invarsa, invarsb, invarsc, invarsd)
                        ' Same exactly-one rule as the 19a case, over flags a, b and d, and it
                        ' also returns before the disabled assignment.
                        If ((invarsa And Not invarsb And Not invarsd) Or
                          (Not invarsa And invarsb And Not invarsd) Or
                          (Not invarsa And Not invarsb And invarsd)) Then
                            If Varcollection.Contains(fieldname) And ctrl_IsClsSupervar Then
                                Varcollection(fieldname).svreadonly = True
                            End If

                        Else
                            If (invarsb And invarsa And invarsc And invarsd) = False Then
                                enable_field_rule = False
                            Else
                                enable_field_rule = True
                            End If
                        End If
                        Exit Sub
                    Case Else
                        Exit Sub
                End Select
                ' Only the daily-copay button and average-expense attestation cases reach this
                ' line; an enable_field_rule of False disables the field.
                Varcollection(fieldname).disabled = Not enable_field_rule
            End If
        Catch
        Finally
            rs = Nothing
        End Try
    End Sub
    Public Function ConfirmItem(item_value As String, item_number As String, item_name As String, ByRef Varcollection As Collection, ByRef controlCollection As ControlCollection, ByRef enablenext As String) As Boolean
        'Return True if normal processing should advance the screen
        'Return False if normal processing should be canceled
        'Beware! If a person answers no to confirmation, the radio buttons will be ripped off all
        'items in the group that have been toggled.

        If Not (item_name <> eVar(v.PBP_B19A_VBD_YN) AndAlso
            item_name <> eVar(v.PBP_B19A_UF_YN) AndAlso
            item_name <> eVar(v.PBP_B19A_SSBCI_YN)) OrElse
             item_name = eVar(v.PBP_B19A_SSBCI_BENDESC) Then
            ' This branch runs only for PBP_B19A_VBD_YN, PBP_B19A_UF_YN, PBP_B19A_SSBCI_YN or
            ' PBP_B19A_SSBCI_BENDESC. Any error in the Try is shown and cancels the change.
            Try
                ' SetB19TypeBools supplies the current four package-type flags, and the change
                ' being confirmed is then applied to them. Answering "2" to a yes/no item clears
                ' its flag; the SSBCI item clears both c and d. An SSBCI_BENDESC value of "0"
                ' clears c for item 1 or d for item 2. Any other change returns True without a
                ' prompt.
                Dim invarsa As Boolean, invarsb As Boolean, invarsc As Boolean, invarsd As Boolean
                basPBPgroups.SetB19TypeBools(invarsa, invarsb, invarsc, invarsd)
                If item_number = "2" And item_name = eVar(v.PBP_B19A_VBD_YN) Then
                    invarsa = False
                ElseIf item_number = "2" And item_name = eVar(v.PBP_B19A_UF_YN) Then
                    invarsb = False
                ElseIf item_number = "2" And item_name = eVar(v.PBP_B19A_SSBCI_YN) Then
                    invarsc = False
                    invarsd = False
                ElseIf item_name = eVar(v.PBP_B19A_SSBCI_BENDESC) Then
                    If item_value = "0" And item_number = "1" Then
                        invarsc = False
                    ElseIf item_value = "0" And item_number = "2" Then
                        invarsd = False
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
                Dim wasssbci As Boolean = False
                Dim wasssbci_VBD As Boolean = False
                Dim nec_sup As Boolean = True
                Dim nec_uf As Boolean = True
                Dim enableCode As String
                Dim enableValue As String
                Dim updateMode As String
                ' Select Case True takes the first matching case. A single flag left picks VBID
                ' ("1") or UF ("2"), and c with d alone picks SSBCI ("3"). In these cases nec_sup
                ' and nec_uf keep their True defaults, so both 19a and 19b packages of another
                ' type are listed.
                Select Case True
                    Case invarsa AndAlso Not invarsb AndAlso Not invarsc AndAlso Not invarsd
                        enableCode = "VBID"
                        enableValue = "1"
                    Case invarsb AndAlso Not invarsa AndAlso Not invarsc AndAlso Not invarsd
                        enableCode = "UF"
                        enableValue = "2"
                    Case invarsc AndAlso invarsd AndAlso Not invarsb AndAlso Not invarsa
                        enableCode = "SSBCI"
                        enableValue = "3"
                    ' With only one of c or d left, the code is still SSBCI, but only one section
                    ' is listed, chosen by which item changed. On SSBCI_BENDESC with c kept and d
                    ' cleared, nec_uf stays True and only the 19b section is checked.
                    Case (invarsc OrElse invarsd) AndAlso Not invarsb AndAlso Not invarsa
                        If item_name = eVar(v.PBP_B19A_SSBCI_BENDESC) Then
                            If invarsc AndAlso Not invarsd Then
                                nec_sup = False
                                nec_uf = True
                                wasssbci = True
                            ElseIf Not invarsc AndAlso invarsd Then
                                nec_sup = True
                                nec_uf = False
                                wasssbci = True
                            End If
                        ElseIf item_name = eVar(v.PBP_B19A_VBD_YN) OrElse
                               item_name = eVar(v.PBP_B19A_UF_YN) Then
                            If invarsc AndAlso Not invarsd Then
                                nec_sup = True
                                nec_uf = False
                                wasssbci_VBD = True
                            ElseIf Not invarsc AndAlso invarsd Then
                                nec_sup = False
                                nec_uf = True
                                wasssbci_VBD = True
                            End If
                        End If
                        enableCode = "SSBCI"
                        enableValue = "3"
                    ' No flags left: wasssbci selects the delete-all warning below, with both
                    ' sections checked.
                    Case Not invarsc AndAlso Not invarsd AndAlso Not invarsb AndAlso Not invarsa
                        wasssbci = True
                    ' With mixed flags, the remaining type picks the code and the missing SSBCI
                    ' flag picks the section. With a and c set and b and d clear, the result is
                    ' VBID, "1" and nec_uf True, so 19b packages not of type 1 are listed. When
                    ' neither section applies, the change goes through without a prompt.
                    Case Else
                        nec_sup = False
                        nec_uf = False
                        If Not invarsc AndAlso invarsb AndAlso Not invarsa Then
                            enableCode = "UF"
                            enableValue = "2"
                            nec_sup = True
                        ElseIf Not invarsd AndAlso invarsb AndAlso Not invarsa Then
                            enableCode = "UF"
                            enableValue = "2"
                            nec_uf = True
                        End If
                        If Not invarsc AndAlso Not invarsb AndAlso invarsa Then
                            enableCode = "VBID"
                            enableValue = "1"
                            nec_sup = True
                        ElseIf Not invarsd AndAlso Not invarsb AndAlso invarsa Then
                            enableCode = "VBID"
                            enableValue = "1"
                            nec_uf = True
                        End If
                        If nec_sup = False AndAlso nec_uf = False Then
                            Return True
                        End If

                End Select

                ' ########
                'SHOW CONVERSION MESSAGE
                'Get the _values_ of the wasssbci, wasssbci_vbd, nec_sup and nec_uf bools
                'Using those bools, the following cases can be handled
                'The resulting SQL will only capture changes in variables 
                '   related to the Tiers that will be affected by the conversion change.

                Dim crtmsg As String, sql_cnts As String, newmsg As String, packageType As String = Nothing
                Dim cnts As DataSet
                ' Conversion path: lists the affected packages, those whose type differs from the
                ' new one, and asks before continuing. With wasssbci_VBD, the message also names
                ' the section to be deleted: 19a when c is clear, 19b when d is clear.
                If Not wasssbci Then
                    'we already know 1-item was not changed
                    If wasssbci_VBD Then
                        If invarsc = False Then
                            crtmsg = "If you change this selection, " &
                                     "the following packages will be changed to " &
                                     enableCode & " packages and the 19a packages will be deleted:" & doubleHardReturn
                        ElseIf invarsd = False Then
                            crtmsg = "If you change this selection, " &
                                     "the following packages will be changed to " &
                                     enableCode & " packages and the 19b packages will be deleted:" & doubleHardReturn
                        Else
                            crtmsg = "If you change this selection, " &
                                     "the following packages will be changed to " &
                                     enableCode & " packages:" & doubleHardReturn

                        End If

                    Else
                        crtmsg = "If you change this selection, " &
                                    "the following packages will be changed to " &
                                    enableCode & " packages:" & doubleHardReturn

                    End If

                    ' nec_sup reads 19a packages from pbpb19_vbid and nec_uf reads 19b packages
                    ' from pbpb19_4_vbid, both for the current qid; val() sorts package ids
                    ' numerically.
                    If nec_sup And nec_uf Then
                        sql_cnts = "select * from " &
                        "(select '19a' as [section], pbp_vbid_group_id,pbp_b19a_package_type as package_type from pbpb19_vbid " &
                        "where qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' and pbp_b19a_package_type <> '" & enableValue & "'" &
                        "union select '19b' as [section], pbp_vbid_group_id,pbp_b19b_package_type as package_type from pbpb19_4_vbid " &
                        "where qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' and pbp_b19b_package_type <> '" & enableValue & "' ) " &
                        "order by [section], val(pbp_vbid_group_id)"

                    ElseIf nec_sup Then
                        sql_cnts = "select * from " &
                        "(select '19a' as [section], pbp_vbid_group_id,pbp_b19a_package_type as package_type from pbpb19_vbid " &
                        "where qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' and pbp_b19a_package_type <> '" & enableValue & "'" &
                        " ) " &
                        "order by [section], val(pbp_vbid_group_id)"
                    ElseIf nec_uf Then
                        sql_cnts = "select * from " & "(" &
                         " select '19b' as [section], pbp_vbid_group_id,pbp_b19b_package_type as package_type from pbpb19_4_vbid " &
                         "where qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' and pbp_b19b_package_type <> '" & enableValue & "' ) " &
                         "order by [section], val(pbp_vbid_group_id)"
                    End If

                    cnts = OpenRecordset(sql_cnts, VBIDDataConn)
                    ' With no such packages nothing is asked, and the method goes on to return
                    ' True.
                    If cnts.Tables(0).Rows.Count > 0 Then
                        For Each R1 As System.Data.DataRow In cnts.Tables(0).Rows
                            ' Package type codes map back to names for the message: 1 is VBID, 2
                            ' is UF and 3 is SSBCI.
                            If R1.Item("package_type") = "1" Then
                                packageType = "VBID"
                            Else
                                If R1.Item("package_type") = "2" Then
                                    packageType = "UF"
                                Else
                                    If R1.Item("package_type") = "3" Then
                                        packageType = "SSBCI"
                                    End If
                                End If
                            End If
                            newmsg = String.Format("{0} - Package: #{1}, Package Type: {2}", R1.Item("section"), R1.Item("pbp_vbid_group_id"), packageType) & vbCrLf
                            crtmsg = crtmsg & newmsg
                        Next
                        crtmsg = crtmsg & doubleHardReturn & "Continue?"
                        Dim ans As MsgBoxResult = MsgBoxYN(crtmsg)
                        If ans = MsgBoxResult.No Then
                            ' Answering No re-checks the first unchecked radio button or checkbox
                            ' found in the item's control group and returns False, so the change
                            ' is cancelled.
                            For Each R1 As Object In controlCollection(item_name)
                                If TypeOf R1 Is RadioButton Then
                                    If Not CType(R1, RadioButton).Checked Then
                                        CType(R1, RadioButton).Checked = True
                                        Exit For
                                    End If
                                Else
                                    If TypeOf R1 Is CheckBox Then
                                        If Not CType(R1, CheckBox).Checked Then
                                            CType(R1, CheckBox).Checked = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                            Return False
                        End If
                        updateMode = "UPDATE"

                    End If

                ElseIf wasssbci Then
                    ' Delete path: any package in the affected sections triggers the warning, and
                    ' an empty result lets the change through.
                    If nec_sup And nec_uf Then
                        sql_cnts = "select * from " &
                        "(select '19a' as [section], pbp_vbid_group_id,pbp_b19a_package_type as package_type from pbpb19_vbid " &
                        "where qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' " &
                        "union select '19b' as [section], pbp_vbid_group_id,pbp_b19b_package_type as package_type from pbpb19_4_vbid " &
                        "where qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' ) " &
                        "order by [section], val(pbp_vbid_group_id)"
                        newmsg = "If you change this selection, all B19 packages will be deleted."
                    ElseIf nec_sup Then
                        sql_cnts = "select * from " &
                        "(select '19a' as [section], pbp_vbid_group_id,pbp_b19a_package_type as package_type from pbpb19_vbid " &
                        "where qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' " &
                        " ) " &
                        "order by [section], val(pbp_vbid_group_id)"
                        newmsg = "If you change this selection, all B19a packages will be deleted."
                    ElseIf nec_uf Then
                        sql_cnts = "select * from " & "( " &
                         " select '19b' as [section], pbp_vbid_group_id,pbp_b19b_package_type as package_type from pbpb19_4_vbid " &
                         "where qid = '" & Replace(de_public.public_de_qid, "'", "''") & "' ) " &
                         "order by [section], val(pbp_vbid_group_id)"
                        newmsg = "If you change this selection, all B19b packages will be deleted."
                    End If
                    cnts = OpenRecordset(sql_cnts, VBIDDataConn)
                    If cnts.Tables(0).Rows.Count > 0 Then
                        Dim ans As MsgBoxResult = MsgBoxYN(newmsg & doubleHardReturn & "Continue?")
                        If ans = MsgBoxResult.No Then
                            For Each R1 As Object In controlCollection(item_name)
                                If TypeOf R1 Is RadioButton Then
                                    If Not CType(R1, RadioButton).Checked Then
                                        CType(R1, RadioButton).Checked = True
                                        Exit For
                                    End If
                                Else
                                    If TypeOf R1 Is CheckBox Then
                                        If Not CType(R1, CheckBox).Checked Then
                                            CType(R1, CheckBox).Checked = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                            Return False
                        End If
                    End If
                End If
            Catch ex As Exception
                MsgBox("Cannot check the existing B19 packages:" & vbCrLf & ex.Message)
                Return False
            End Try
            Return True
        ElseIf Not (item_name <> eVar(v.PBP_B19B_ADD_PACKAGE_NUM) AndAlso
            item_name <> eVar(v.PBP_C_OON_OUTPT_GROUP_NUM)) OrElse
            item_name = eVar(v.PBP_C_POS_OUTPT_GROUP_NUM) Then

            'Enforce # packages allowed on tier 1 B19's and 2 and 3 tier C OON B and POS R
            enablenext = "N"
            ' Counts from 1 to 15 are accepted: "3" sets enablenext to Y, while "16" or "0" leaves
            ' N. "2.5" passes IsNumeric but makes Convert.ToInt32 throw, so it also stays N. The
            ' method returns True either way, and the caller reads enablenext.
            If IsNumeric(item_value) = True Then
                Try
                    Dim vl As Integer = Convert.ToInt32(item_value)
                    If vl > 0 And vl <= 15 Then
                        enablenext = "Y"
                    End If
                Catch
                End Try
            End If
            Return True
        Else
            Return True
        End If

    End Function


End Module
