' Runs SQL against OleDb data sources. It builds named SELECT queries over the master, views and
' equations tables, fills DataSets, reads single scalar values and executes updates. Before
' opening a new connection, most entry points ask FindConnection for an already-open adapter in
' the shared DataAdapters list or in ScreensetRecordSets, and reuse that adapter's connection;
' otherwise they use a short-lived connection of their own. GetRecordSetsWithWhere caches what it
' returns in publicData, keyed by query name, where text and, for two queries, a tier. Several
' methods retry a failing statement up to three times, pausing between tries, before reporting
' through Share.MsgBox; OpenAdapter hands its objects back by reference so that the matching
' CloseAdapter overload can release them later.
Imports System.Text
Imports System.Data
Imports System.Data.OleDb

Module Transaction

    ''' <summary>
    ''' Builds one UPDATE that sets a single field, either on every row of pcfile (when where is
    ''' empty) or only on the rows matching where, and runs it through TransactionExecute. An empty
    ''' item_value writes Null. Any other value is trimmed and each single quote is doubled before
    ''' it is wrapped in quotes, so " it's " is written as 'it''s'. fieldname, pcfile and where are
    ''' inserted as given.
    ''' </summary>
    Public Sub SaveSQLToDBRaw(locdataconn As String, pcfile As String, ByVal where As String, fieldname As String, item_value As String)
        On Error GoTo ErrHandler
        Dim New_Sql As String
        ' In VB a string compared with = to vbNullString is equal both when it is Nothing and when
        ' it is "", so either one takes this branch.
        If where = vbNullString Then
            If item_value = vbNullString Then
                New_Sql = "UPDATE " & pcfile & " SET " & fieldname & "=Null"
            Else
                New_Sql = "UPDATE " & pcfile & " SET " & fieldname & "='" & Replace(Trim(item_value), "'", "''") & "'"
            End If
            TransactionExecute(locdataconn, New_Sql)
        Else
            If item_value = vbNullString Then
                New_Sql = "UPDATE " & pcfile & " SET " & fieldname & "=Null WHERE " & where
            Else
                New_Sql = "UPDATE " & pcfile & " SET " & fieldname & "='" & Replace(Trim(item_value), "'", "''") & "' WHERE " & where
            End If
            TransactionExecute(locdataconn, New_Sql)
        End If
        Exit Sub
' When ShowErrors is set the error text is shown and the Sub ends. Otherwise Resume Next carries
' on with the statement after the one that failed.
ErrHandler:
        If ShowErrors Then
            Share.MsgBox(Err.Description)
        Else
            Resume Next
        End If
    End Sub
    ''' <summary>
    ''' Picks the SQL for the query named by incase, fills a new DataSet with it as table "BASE",
    ''' and returns that DataSet. locwhere is used in one of three ways depending on the case: it is
    ''' appended raw as a SQL condition, it is used as a table name (SCREENSETS), or it is quoted
    ''' into a literal after quote-doubling (locvalue). Results are stored in and read from
    ''' publicData for every case except ALLMASTERVARS. An incase value matching no Case leaves the
    ''' command text empty.
    ''' </summary>
    Public Function GetRecordSetsWithWhere(incase As String, locwhere As String, Optional screentitle As String = Nothing) As DataSet

        Dim sql As New StringBuilder
        Dim locPubRec As New DataSet
        Dim dataconn As OleDbConnection
        Dim dataadap As OleDbDataAdapter
        Dim datacomm As OleDbCommand
        ' rectr counts the errors caught by ErrHandler and decides whether the failing statement
        ' is retried.
        Dim rectr As Integer
        Dim myError As String = ""


        ' The connection is never opened here. DataAdapter.Fill opens a closed connection itself
        ' and closes it again when it finishes.
        dataconn = New OleDbConnection(PBPDictConn)
        dataadap = New OleDbDataAdapter
        datacomm = New OleDbCommand
        ' The error handler is armed only after the connection, adapter and command objects exist.
        ' The handler's cleanup depends on those objects being in place.
        On Error GoTo ErrHandler

        ' "none" is the tier key for titles outside the six listed below. All such titles
        ' therefore share one cache slot per incase and locwhere.
        Dim tier As String = "none"
        ' locvalue is locwhere with single quotes doubled, for cases that place it inside a '...'
        ' literal. Cases that append locwhere as a condition use the raw text.
        Dim locvalue As String = Replace(locwhere, "'", "''")
        If incase = "SCREENSETRULESMULTIPLES" Or incase = "SCREENRULESMEDQUEST" Then

            ' A screentitle argument, when given, takes precedence over the global
            ' de_public.public_screentitle.
            Dim locscreentitle As String = If(String.IsNullOrEmpty(screentitle), de_public.public_screentitle, screentitle)
            If String.IsNullOrEmpty(locscreentitle) = False AndAlso (locscreentitle.Contains("VBID/UF/SSBCI 19A #1a") Or locscreentitle.Contains("VBID/UF/SSBCI 19A #1b") Or locscreentitle.Contains("VBID/UF/SSBCI 19A #2") Or locscreentitle.Contains("VBID/UF/SSBCI 19B #1a") Or locscreentitle.Contains("VBID/UF/SSBCI 19B #1b") Or locscreentitle.Contains("VBID/UF/SSBCI 19B #2")) Then
                ' Keeps the title up to and including the two characters after '#', then trims.
                ' For "VBID/UF/SSBCI 19A #1a", IndexOf("#") is 18, so Mid takes 21 characters,
                ' ending at "#1a". For a title containing "19B #2 ", the result is "VBID/UF/SSBCI
                ' 19B #2 ", which Trim reduces to "...19B #2". The query text for these two cases
                ' depends on the title, which locwhere does not carry, so the tier keeps their
                ' cache entries apart.
                tier = Trim(Mid(locscreentitle, 1, locscreentitle.IndexOf("#") + 3))
            End If
            If publicData IsNot Nothing Then
                ' On a cache hit the stored entry is returned at once and no query runs.
                If publicData.Contains(CacheLookup.GETRECORDSETS, incase, locwhere, tier) Then
                    Return publicData(CacheLookup.GETRECORDSETS)(incase)(locwhere)(tier)
                End If
            End If
        Else
            ' ALLMASTERVARS is never looked up in the cache or stored there, so every call queries
            ' the database.
            If incase = "ALLMASTERVARS" Then
            Else
                If publicData IsNot Nothing Then
                    If publicData.Contains(CacheLookup.GETRECORDSETS, incase, locwhere) Then
                        Return publicData(CacheLookup.GETRECORDSETS)(incase)(locwhere)
                    End If
                End If
            End If
        End If

        Select Case incase

            'ALLMASTERVARS
            Case "ALLMASTERVARS"
                ' Three unioned parts. The first gives fields outside the four rx pcfiles with
                ' null tier columns, skipping edittype 4 and 21. The second gives rx pcfile fields
                ' with tier '1' and their own name as the save name. The third gives views_rx
                ' display names, whose tier is the last character of the display name and whose
                ' save name is the underlying master field. A display name ending in "3" gets
                ' rx_tier_id "3". UNION also drops exact duplicate rows.
                sql.Append("select b.fieldname,pcfile, edittype, null as rx_tier_id , null as rx_savefieldname from master  b where edittype<>4 and edittype<>21 and pcfile is not null and pcfile not in ('PBPMRX_T','PBPMRX_P','PBPMRX_T_VBID','PBPMRX_P_VBID')  ")
                sql.Append(" union ")
                sql.Append(" select b.fieldname, b.pcfile, edittype,'1' as rx_tier_id, b.fieldname as rx_savefieldname from master b where (pcfile like 'PBPMRX_T%' or pcfile like 'PBPMRX_P%')  ")
                sql.Append(" union ")
                sql.Append(" select a.fieldname_display as fieldname, b.pcfile, edittype, mid(a.fieldname_display,len(a.fieldname_display),1) as rx_tier_id, a.fieldname as rx_savefieldname from views_rx a, master b where a.fieldname = b.fieldname and (pcfile like 'PBPMRX_T%' or pcfile like 'PBPMRX_P%') ")
                sql.Append(" order by fieldname ")
            Case "HELPLOOKUP"
                ' The caller supplies a complete SQL condition in locwhere; it is appended
                ' unchanged.
                sql.Append("select * from HELPLOOKUP where  " & locwhere & " ")


            Case "SCREENVARS" 'Screen Rule Variables
                ' Joins master to views on fieldname, filters by the caller's raw condition, and
                ' keeps the views display order.
                sql.Append("select v.minimum,v.maximum,v.minmax_message,v.medicare_covered_innetwork_max, v.medicare_covered_outnetwork_max,v.invisible,v.invisible_label,v.invisible_text,v.list_display_option, m.mreadonly,m.pcfile,v.top,v.left,v.height,v.width,m.fieldname, help, fieldtitle,view_fieldtitle, memotitle, title, readonly, mandatory, fieldformat, fieldlen, edittype, fielddata, fieldvalue, m.tag, PREPOP_READONLY from master m, views v where m.fieldname = v.fieldname and " & locwhere & " order by v.order")

            Case "SCREENVARS_CUSTOM"
                ' Unions master+views rows, where the display name is the field's own name, with
                ' master+views_rx rows, where the display name comes from views_rx. The outer
                ' query then sorts by val(vieworder), the numeric value of the order column, so an
                ' order of 10 follows 9.
                sql.Append("select vieworder, minimum, maximum,minmax_message,medicare_covered_innetwork_max, medicare_covered_outnetwork_max, ")
                sql.Append(" invisible,invisible_label,invisible_text,list_display_option, mreadonly,pcfile,top,left, ")
                sql.Append(" height,width,fieldname, fieldname_display, help, fieldtitle, view_fieldtitle, memotitle, title, readonly, mandatory, fieldformat, ")
                sql.Append(" fieldlen, edittype, fielddata, fieldvalue, m.tag,PREPOP_READONLY ")
                sql.Append(" from ( ")
                sql.Append(" select v.[order] as vieworder , v.minimum,v.maximum,v.minmax_message,v.medicare_covered_innetwork_max, v.medicare_covered_outnetwork_max, ")
                sql.Append(" v.invisible,v.invisible_label,v.invisible_text,v.list_display_option, m.mreadonly,m.pcfile,v.top,v.left, ")
                sql.Append(" v.height,v.width,m.fieldname,  m.fieldname  as fieldname_display, help, fieldtitle, view_fieldtitle, memotitle, title, readonly, mandatory, fieldformat, ")
                sql.Append(" fieldlen, edittype, fielddata, fieldvalue, m.tag,PREPOP_READONLY ")
                ' The same locwhere text is applied to both halves of the union, so the column
                ' names it uses must resolve in both joins.
                sql.Append(" from master m, views v where m.fieldname = v.fieldname and " & locwhere)
                sql.Append(" union ")
                sql.Append(" select v.[order] as vieworder ,v.minimum,v.maximum,v.minmax_message,v.medicare_covered_innetwork_max, v.medicare_covered_outnetwork_max, ")
                sql.Append(" v.invisible,v.invisible_label,v.invisible_text,v.list_display_option, m.mreadonly,m.pcfile,v.top,v.left, ")
                sql.Append(" v.height,v.width,m.fieldname,v.fieldname_display, help, fieldtitle,view_fieldtitle, memotitle, title, readonly, mandatory, fieldformat, ")
                sql.Append(" fieldlen, edittype, fielddata, fieldvalue, m.tag,PREPOP_READONLY ")
                sql.Append(" from master m, views_rx v where m.fieldname = v.fieldname and " & locwhere)
                sql.Append(" ) order by val(vieworder) ")

            Case "SCREENSETRULESMULTIPLES" 'Screenset Multiple Logic Equations
                ' Selects equations that act on editable, visible fields (not read-only, not
                ' invisible, edittype not 4 or 21) of the screens whose group_screenname is
                ' locvalue. An equation qualifies when it is global ('allall') or belongs to the
                ' same screen, and when it has event type OEENABLE or CUSTOMRULE.
                sql.Append("select e2.actionfieldname, ")
                sql.Append("e.equationid,e.equation,PREPOP_READONLY from equations e, ")
                sql.Append("equation_actionfieldnames e2, ")
                sql.Append("screenlevel_xwalktest s, views v, master m ")
                sql.Append("where s.group_screenname='" & locvalue & "' and v.screenname=s.screenname ")
                sql.Append("and v.fieldname = m.fieldname ")
                sql.Append(" and m.fieldname not in('PBP_A_EST_MEMB') and mreadonly <> true and v.readonly <> true and v.invisible <> true and m.edittype not in (4,21) ")
                sql.Append(" and e2.equationid=e.equationid ")
                sql.Append(" and e2.actionfieldname=v.fieldname ")
                sql.Append(" and (e.screenname='allall' or  e.screenname=v.screenname) ")
                sql.Append(" and (e.eventtype='OEENABLE' or e.eventtype='CUSTOMRULE')")
                ' Titles in the 19A set keep equations flagged 'A' or unflagged, and titles in the
                ' 19B set keep 'B' or unflagged. Any other title adds no flag filter. These are
                ' the same six titles that produce a tier at the top, so each filtered variant
                ' gets its own cache entry.
                Dim rulestitle As String = If(String.IsNullOrEmpty(screentitle), de_public.public_screentitle, screentitle)
                If String.IsNullOrEmpty(rulestitle) = False Then
                    If rulestitle.Contains("VBID/UF/SSBCI 19A #1a") Or rulestitle.Contains("VBID/UF/SSBCI 19A #1b") Or rulestitle.Contains("VBID/UF/SSBCI 19A #2") Then
                        sql.Append(" and (e.VBIDABFLAG = 'A' or e.VBIDABFLAG IS NULL)")
                    ElseIf rulestitle.Contains("VBID/UF/SSBCI 19B #1a") Or rulestitle.Contains("VBID/UF/SSBCI 19B #1b") Or rulestitle.Contains("VBID/UF/SSBCI 19B #2") Then
                        sql.Append(" and (e.VBIDABFLAG = 'B' or e.VBIDABFLAG IS NULL)")
                    End If
                End If
                sql.Append(" order by s.order,v.order,e.order")

            Case "SCREENSETRULESMULTIPLES_RX" 'Screenset Multiple Logic Equations
                ' Five UNION ALL branches. The first matches views fields with non-tier equations
                ' (tier_equation 0 or null). The second matches views fields with tier_equation
                ' -1. The third matches views_rx display names with tier_equation -1. The fourth
                ' and fifth match '@tiernum' action names against views_rx and views field names.
                ' UNION ALL keeps duplicates, so a row qualifying in more than one branch appears
                ' more than once.
                sql.Append(" select screenorder,vieworder,actionfieldname,equationid,equation, equationorder ,PREPOP_READONLY from ")
                sql.Append("( ")
                sql.Append("select s.[order] as screenorder, v.[order] as vieworder, e2.actionfieldname, ")
                sql.Append("e.equationid,e.equation, e.[order] as equationorder,PREPOP_READONLY  from equations_rx e, ")
                sql.Append("equation_actionfieldnames_rx e2, ")
                sql.Append("screenlevel_xwalktest s, views v, master m ")
                sql.Append("where s.group_screenname='" & locvalue & "' and v.screenname=s.screenname ")
                sql.Append("and v.fieldname = m.fieldname ")
                sql.Append(" and m.fieldname not in('PBP_A_EST_MEMB') and mreadonly <> true and v.readonly <> true and v.invisible <> true and m.edittype not in (4,21) ")
                sql.Append(" and e2.equationid=e.equationid ")
                sql.Append(" and e2.actionfieldname=v.fieldname ")
                sql.Append(" and (e.screenname='allall' or  e.screenname=v.screenname) ")
                sql.Append(" and e.eventtype IN ('OEENABLE')  and (e.tier_equation = 0 or e.tier_equation is null) ")
                sql.Append(" union all ")
                sql.Append("select s.[order] as screenorder, v.[order] as vieworder, e2.actionfieldname, ")
                sql.Append("e.equationid,e.equation, e.[order] as equationorder ,PREPOP_READONLY from equations_rx e, ")
                sql.Append("equation_actionfieldnames_rx e2, ")
                sql.Append("screenlevel_xwalktest s, views v, master m ")
                sql.Append("where s.group_screenname='" & locvalue & "' and v.screenname=s.screenname ")
                sql.Append("and v.fieldname = m.fieldname ")
                sql.Append(" and m.fieldname not in('PBP_A_EST_MEMB') and mreadonly <> true and v.readonly <> true and v.invisible <> true and m.edittype not in (4,21) ")
                sql.Append(" and e2.equationid=e.equationid ")
                sql.Append(" and e2.actionfieldname=v.fieldname ")
                sql.Append(" and (e.screenname='allall' or  e.screenname=v.screenname) ")
                sql.Append(" and e.eventtype IN ('OEENABLE')  and (e.tier_equation = -1 ) ")
                sql.Append(" union all ")
                sql.Append("select s.[order] as screenorder, v.[order] as vieworder, e2.actionfieldname, ")
                sql.Append("e.equationid,e.equation, e.[order] as equationorder ,PREPOP_READONLY from equations_rx e, ")
                sql.Append("equation_actionfieldnames_rx e2, ")
                sql.Append("screenlevel_xwalktest s, views_rx v, master m ")
                sql.Append("where s.group_screenname='" & locvalue & "' and v.screenname=s.screenname ")
                sql.Append("and v.fieldname = m.fieldname ")
                sql.Append(" and m.fieldname not in('PBP_A_EST_MEMB') and mreadonly <> true and v.readonly <> true and v.invisible <> true and m.edittype not in (4,21) ")
                sql.Append(" and e2.equationid=e.equationid ")
                sql.Append(" and e2.actionfieldname=v.fieldname_display ")
                sql.Append(" and (e.screenname='allall' or  e.screenname=v.screenname) ")
                sql.Append(" and e.eventtype IN ('OEENABLE')  and (e.tier_equation = -1 ) ")
                sql.Append(" union all ")
                sql.Append(" select s.[order] as screenorder, v.[order] as vieworder, e2.actionfieldname, e.equationid,e.equation, e.[order] as equationorder,PREPOP_READONLY from  equations_rx e,")
                ' The derived table removes the last eight characters, the length of '@tiernum',
                ' from matching action names. "FIELD_A@tiernum" therefore becomes trimmedname
                ' "FIELD_A" and joins to view field FIELD_A. These two branches apply no
                ' tier_equation filter.
                sql.Append(" (SELECT Trim(Left([actionfieldname],Len([actionfieldname])-8)) AS trimmedname, equation_actionfieldnames_rx.*")
                sql.Append(" FROM(equation_actionfieldnames_rx)")
                sql.Append(" WHERE (((equation_actionfieldnames_rx.actionfieldname) Like '%@tiernum%')))")
                sql.Append(" e2, screenlevel_xwalktest s, views_rx v, master m where ")
                sql.Append(" s.group_screenname='" & locvalue & "' and v.screenname=s.screenname and v.fieldname = m.fieldname  and m.fieldname not in('PBP_A_EST_MEMB') and mreadonly <> true and v.readonly <> true ")
                sql.Append(" and v.invisible <> true and m.edittype not in (4,21)  and e2.equationid=e.equationid  and e2.trimmedname=v.fieldname  and (e.screenname='allall' or  ")
                sql.Append(" e.screenname=v.screenname)  and e.eventtype IN ('OEENABLE') ")
                sql.Append(" union all ")
                sql.Append(" select s.[order] as screenorder, v.[order] as vieworder, e2.actionfieldname, e.equationid,e.equation, e.[order] as equationorder,PREPOP_READONLY from  equations_rx e,")
                sql.Append(" (SELECT Trim(Left([actionfieldname],Len([actionfieldname])-8)) AS trimmedname, equation_actionfieldnames_rx.*")
                sql.Append(" FROM(equation_actionfieldnames_rx)")
                sql.Append(" WHERE (((equation_actionfieldnames_rx.actionfieldname) Like '%@tiernum%')))")
                sql.Append(" e2, screenlevel_xwalktest s, views v, master m where ")
                sql.Append(" s.group_screenname='" & locvalue & "' and v.screenname=s.screenname and v.fieldname = m.fieldname  and m.fieldname not in('PBP_A_EST_MEMB') and mreadonly <> true and v.readonly <> true ")
                sql.Append(" and v.invisible <> true and m.edittype not in (4,21)  and e2.equationid=e.equationid  and e2.trimmedname=v.fieldname  and (e.screenname='allall' or  ")
                sql.Append(" e.screenname=v.screenname)  and e.eventtype IN ('OEENABLE') ")
                sql.Append(" )")
                ' Sorts numerically by screen order and view order, then by equation id and
                ' equation order, so the equations for one field stay together in their defined
                ' sequence.
                sql.Append(" order by val(screenorder), val(vieworder) ,equationid,equationorder")


            Case "SCREENSETRULESMULTIPLES_RX_GROUP" 'Screenset Multiple Logic Equations
                ' Group variant with two branches: non-tier equations on views fields, and tier -1
                ' equations on views_rx display names. Both also accept the OEENABLEGROU event
                ' type, and the first branch also accepts CUSTOMRULE. The outer select does not
                ' return PREPOP_READONLY, although the inner branches select it.
                sql.Append(" select screenorder,vieworder,actionfieldname,equationid,equation, equationorder from ")
                sql.Append("( ")
                sql.Append("select s.[order] as screenorder, v.[order] as vieworder, e2.actionfieldname, ")
                sql.Append("e.equationid,e.equation, e.[order] as equationorder,PREPOP_READONLY  from equations_rx e, ")
                sql.Append("equation_actionfieldnames_rx e2, ")
                sql.Append("screenlevel_xwalktest s, views v, master m ")
                sql.Append("where s.group_screenname='" & locvalue & "' and v.screenname=s.screenname ")
                sql.Append("and v.fieldname = m.fieldname ")
                sql.Append(" and m.fieldname not in('PBP_A_EST_MEMB') and mreadonly <> true and v.readonly <> true and v.invisible <> true and m.edittype not in (4,21) ")
                sql.Append(" and e2.equationid=e.equationid ")
                sql.Append(" and e2.actionfieldname=v.fieldname ")
                sql.Append(" and (e.screenname='allall' or  e.screenname=v.screenname) ")
                sql.Append(" and e.eventtype IN ('OEENABLE','OEENABLEGROU','CUSTOMRULE') and (e.tier_equation = 0 or e.tier_equation is null) ")
                sql.Append(" union all ")
                sql.Append("select s.[order] as screenorder, v.[order] as vieworder, e2.actionfieldname, ")
                sql.Append("e.equationid,e.equation, e.[order] as equationorder ,PREPOP_READONLY from equations_rx e, ")
                sql.Append("equation_actionfieldnames_rx e2, ")
                sql.Append("screenlevel_xwalktest s, views_rx v, master m ")
                sql.Append("where s.group_screenname='" & locvalue & "' and v.screenname=s.screenname ")
                sql.Append("and v.fieldname = m.fieldname ")
                sql.Append(" and m.fieldname not in('PBP_A_EST_MEMB') and mreadonly <> true and v.readonly <> true and v.invisible <> true and m.edittype not in (4,21) ")
                sql.Append(" and e2.equationid=e.equationid ")
                sql.Append(" and e2.actionfieldname=v.fieldname_display ")
                sql.Append(" and (e.screenname='allall' or  e.screenname=v.screenname) ")
                sql.Append(" and e.eventtype IN ('OEENABLE','OEENABLEGROU') and (e.tier_equation = -1 )")
                sql.Append(" )")
                sql.Append(" order by val(screenorder), val(vieworder) ,equationid,equationorder")

            Case "SCREENSETRULES_RX"
                ' Filters by screensetname rather than group, keeps only screens that are not
                ' marked multiple, and takes only non-tier rx equations with OEENABLE or
                ' CUSTOMRULE events.
                sql.Append(" select screenorder,vieworder,actionfieldname,equationid,equation,equationorder,PREPOP_READONLY from ")
                sql.Append("( ")
                sql.Append("select  s.[order] as screenorder, v.[order] as vieworder, e2.actionfieldname, ")
                sql.Append("e.equationid,e.equation,e.[order] as equationorder ,PREPOP_READONLY  from equations_rx e, ")
                sql.Append("equation_actionfieldnames_rx e2, ")
                sql.Append("screenlevel_xwalktest s, views v, master m ")
                sql.Append("where s.screensetname='" & locvalue & "' and v.screenname=s.screenname ")
                sql.Append("and v.fieldname = m.fieldname ")
                sql.Append(" and m.fieldname not in('PBP_A_EST_MEMB') and s.multiple <> true and mreadonly <> true and v.readonly <> true and v.invisible <> true and m.edittype not in (4,21) ")
                sql.Append(" and e2.equationid=e.equationid ")
                sql.Append(" and e2.actionfieldname=v.fieldname ")
                sql.Append(" and (e.screenname='allall' or  e.screenname=v.screenname) ")
                sql.Append(" and (e.eventtype='OEENABLE' or e.eventtype = 'CUSTOMRULE') and (e.tier_equation = 0 or e.tier_equation is null) ")
                sql.Append(" )")
                sql.Append(" order by screenorder,vieworder,equationid,equationorder ")

            Case "SCREENSETRULES" 'Screenset & Allrules Logic Equations
                ' Same joins and field filters as SCREENSETRULESMULTIPLES, but selected by
                ' screensetname, restricted to screens not marked multiple, and with no ORDER BY.
                sql.Append("select e2.actionfieldname, ")
                sql.Append("e.equationid,e.equation,PREPOP_READONLY from equations e, ")
                sql.Append("equation_actionfieldnames e2, ")
                sql.Append("screenlevel_xwalktest s, views v, master m ")
                sql.Append("where s.screensetname='" & locvalue & "' and v.screenname=s.screenname ")
                sql.Append("and v.fieldname = m.fieldname ")
                sql.Append(" and m.fieldname not in('PBP_A_EST_MEMB') and s.multiple <> true and mreadonly <> true and v.readonly <> true and v.invisible <> true and m.edittype not in (4,21) ")
                sql.Append(" and e2.equationid=e.equationid ")
                sql.Append(" and e2.actionfieldname=v.fieldname ")
                sql.Append(" and (e.screenname='allall' or  e.screenname=v.screenname) ")
                sql.Append(" and (e.eventtype='OEENABLE' or e.eventtype='CUSTOMRULE')")
                ' Unless the global screenset name is WKSHTB19, only equations whose vbidflag is
                ' false are kept.
                If de_public.public_de_screensetname <> "WKSHTB19" Then sql.Append(" and e.vbidflag = No ")

            Case "SCREENRULESMEDQUEST"
                ' Nested query. The innermost union pairs each equation with its trigger fieldname
                ' and action field, from both the plain and the _rx tables. That result is joined
                ' to views for the field order and screen, and then to screenlevel_xwalktest for
                ' the screen order. @temp stands in for the screenset condition until it is
                ' replaced below.
                sql.Append("select * from (select zh.*, screenlevel_xwalktest.[order] as screenorder from (SELECT z.*, views.[order] as fieldorder, views.screenname from (")
                ' This text and each optional filter after it end with "AND", so locwhere
                ' completes the WHERE expression and must not be empty.
                sql.Append("select e.[order], e1.fieldname,e2.actionfieldname, e.equationid,e.message,e.savevalue,e.equation,e.eventtype,e.editmode, e.vbidabflag from equations e, equation_fieldnames e1, equation_actionfieldnames e2 where e1.equationid=e.equationid and e2.equationid=e.equationid  AND ")
                If de_public.public_de_screensetname <> "WKSHTB19" Then
                    sql.Append("(vbidflag = No) AND ")
                End If
                ' These checks read the global de_public.public_screentitle, not the screentitle
                ' argument.
                If de_public.public_screentitle.Contains("VBID/UF/SSBCI 19A #1a") Or de_public.public_screentitle.Contains("VBID/UF/SSBCI 19A #1b") Or de_public.public_screentitle.Contains("VBID/UF/SSBCI 19A #2") Then
                    sql.Append("(VBIDABFLAG = 'A' or VBIDABFLAG IS NULL) AND ")
                ElseIf de_public.public_screentitle.Contains("VBID/UF/SSBCI 19B #1a") Or de_public.public_screentitle.Contains("VBID/UF/SSBCI 19B #1b") Or de_public.public_screentitle.Contains("VBID/UF/SSBCI 19B #2") Then
                    sql.Append("(VBIDABFLAG = 'B' or VBIDABFLAG IS NULL) AND ")
                End If
                sql.Append(locwhere)
                sql.Append(" union all ")
                ' The rx branch gets the same locwhere condition but no vbidflag filter, and
                ' supplies NULL for vbidabflag so its columns line up with the first branch.
                sql.Append(" select e.[order], e1.FIELDNAME,e2.actionfieldname, e.equationid,e.message,e.savevalue,e.equation,e.eventtype,e.editmode, NULL as vbidabflag from equations_rx e, equation_fieldnames_rx e1, equation_actionfieldnames_rx e2 where e1.equationid=e.equationid and e2.equationid=e.equationid AND " & locwhere)
                sql.Append(") z inner join views on z.fieldname = views.fieldname) zh inner join screenlevel_xwalktest on zh.screenname = screenlevel_xwalktest.screenname where screenlevel_xwalktest.screensetname @temp) order by screenorder, fieldorder")
                ' Extra sort keys are added only when one of the two VBIDABFLAG filters above was
                ' appended. Contains is case-sensitive, so the lowercase e.vbidabflag in the
                ' select list does not trigger it. For a title containing "19B #2", the order
                ' becomes screenorder, fieldorder, fieldname, vbidabflag.
                If sql.ToString.Contains("VBIDABFLAG =") Then
                    If de_public.public_screentitle.Contains("VBID/UF/SSBCI 19A #2") Or de_public.public_screentitle.Contains("VBID/UF/SSBCI 19B #2") Then
                        sql.Append(", fieldname, vbidabflag")
                    Else
                        sql.Append(", vbidabflag")
                    End If
                End If
                ' Fills @temp with the screenset condition. In stepup mode it matches the override
                ' table name (quote-doubled) or OPTOON1. In vbidPartC mode it uses a like-pattern
                ' chosen by the 19A or 19B title. Otherwise it excludes screensets starting with
                ' STEP or containing VBID. StringBuilder.Replace changes the builder itself and
                ' returns it.
                If de_public.stepup Then
                    sql = sql.Replace("@temp", "= '" & Replace(de_public.public_de_overridetable, "'", "''") & "' or screenlevel_xwalktest.screensetname = 'OPTOON1'")
                ElseIf de_public.vbidPartC Then
                    If de_public.public_screentitle.Contains("VBID/UF/SSBCI 19A") Then
                        sql = sql.Replace("@temp", "like '%VBIDA%'")
                    ElseIf de_public.public_screentitle.Contains("VBID/UF/SSBCI 19B") Then
                        sql = sql.Replace("@temp", "like '%VBIDB%'")
                    Else
                        sql = sql.Replace("@temp", "like '%VBID%'")
                    End If
                Else
                    sql = sql.Replace("@temp", "not like 'STEP%' and screenlevel_xwalktest.screensetname not like '%VBID%'")
                End If

            Case "SCREENRULESMEDQUEST_RX"
                sql.Append("SELECT * from ( ")
                ' Lists every rx equation with its trigger and action fields for the caller's
                ' condition, ordered by field, equation and action field.
                sql.Append(" select e.*, e1.FIELDNAME,e2.actionfieldname from equations_rx e, equation_fieldnames_rx e1, equation_actionfieldnames_rx e2 where e1.equationid=e.equationid and e2.equationid=e.equationid AND " & locwhere & ")")
                sql.Append(" order by e1.fieldname, e.equationid, e2.actionfieldname")


            Case "SCREENRULESXML"
                sql.Append("select rule_logic from screenlevel_xwalktest where " & locwhere)


            Case "SCREENSETS" 'Loading the colllection controls sections
                ' Here locwhere is a table name, not a condition; the query returns its distinct
                ' screens values in sorted order.
                sql.Append("select distinct screens from " & locwhere & " order by screens")

            Case "SCREENSETVARIABLES"  'Loading the collection controls variables

                ' Fields on screens of screenset locvalue that are not marked multiple and are
                ' editable and visible, ordered by screen order and then view order.
                sql.Append("select v.may_require_notes,m.edittype,m.fieldvalue,m.fielddata,m.fieldlen,v.notes,v.optional,m.fieldtitle,view_fieldtitle, m.memotitle,m.fieldname,v.screenname ,PREPOP_READONLY ")

                sql.Append("from screensets x, screenlevel_xwalktest s, views v, master m ")
                sql.Append("where x.screensetname=s.screensetname and ")
                sql.Append("v.screenname=s.screenname and ")
                sql.Append("v.fieldname = m.fieldname and ")
                sql.Append(" s.multiple <> true and mreadonly <> true and v.readonly <> true and v.invisible <> true and m.edittype not in (4,21) ")
                sql.Append(" and x.screensetname='" & locvalue & "' order by s.order, v.order")


            Case "SCREENSETVARIABLES_CUSTOM"  'Loading the collection controls variables

                ' Adds views_rx fields to the plain views fields through a UNION, excludes
                ' PBP_A_EST_MEMB, and sorts numerically by screen and view order.
                sql.Append("select screenorder, vieworder,may_require_notes,edittype,fieldvalue,fielddata,fieldlen,notes,optional,fieldtitle,view_fieldtitle, memotitle,fieldname,fieldname_display,screenname ,PREPOP_READONLY")
                sql.Append(" from ( ")
                sql.Append(" select s.order as screenorder, v.order as vieworder,v.may_require_notes,m.edittype,m.fieldvalue,m.fielddata,m.fieldlen,v.notes,v.optional,m.fieldtitle,view_fieldtitle,m.memotitle,m.fieldname,m.fieldname as fieldname_display, v.screenname ,PREPOP_READONLY from screensets x, screenlevel_xwalktest s, views v, master m ")
                sql.Append(" where x.screensetname=s.screensetname and ")
                sql.Append(" v.screenname=s.screenname and ")
                sql.Append(" v.fieldname = m.fieldname and ")
                sql.Append(" m.fieldname not in('PBP_A_EST_MEMB') and s.multiple <> true and mreadonly <> true and v.readonly <> true and v.invisible <> true and m.edittype not in (4,21) ")
                sql.Append(" and x.screensetname='" & locvalue & "'")
                sql.Append(" union ")
                sql.Append(" select s.order as screenorder, v.order as vieworder, v.may_require_notes,m.edittype,m.fieldvalue,m.fielddata,m.fieldlen,v.notes,v.optional,m.fieldtitle, view_fieldtitle, m.memotitle,m.fieldname,v.fieldname_display,v.screenname ,PREPOP_READONLY from screensets x, screenlevel_xwalktest s, views_rx v, master m ")
                sql.Append(" where x.screensetname=s.screensetname and ")
                sql.Append(" v.screenname=s.screenname and ")
                sql.Append(" v.fieldname = m.fieldname and ")
                sql.Append(" m.fieldname not in('PBP_A_EST_MEMB') and s.multiple <> true and mreadonly <> true and v.readonly <> true and v.invisible <> true and m.edittype not in (4,21) ")
                sql.Append(" and x.screensetname='" & locvalue & "'")

                sql.Append(")  order by val(screenorder), val(vieworder) ")

            Case "SCREENSETVARIABLESMULTIPLE" 'Screenset Multiple Variables

                ' Same field filters as SCREENSETVARIABLES, but only for screens marked multiple.
                sql.Append("select v.may_require_notes,m.edittype,m.fieldvalue,m.fielddata,m.fieldlen,s.group_screenname,v.notes,v.optional,m.fieldtitle,view_fieldtitle, m.memotitle,m.fieldname,v.screenname,PREPOP_READONLY ")

                sql.Append("from screensets x, screenlevel_xwalktest s, views v, master m ")
                sql.Append("where x.screensetname=s.screensetname and ")
                sql.Append("v.screenname=s.screenname and ")
                sql.Append("v.fieldname = m.fieldname and ")
                sql.Append(" s.multiple = true and mreadonly <> true and v.readonly <> true and v.invisible <> true and m.edittype not in (4,21) ")
                ' locwhere is compared with fixed screenset names to widen the search. SCNSETD
                ' also takes STEP% sets and the two OPTOON sets. WKSHTB19 also takes VBID% sets
                ' except the two listed. Both of these sort by screenset name first. Any other
                ' value matches only locvalue.
                If locwhere = "SCNSETD" Then
                    sql.Append(" and (x.screensetname='" & locvalue & "' or x.screensetname LIKE 'STEP%' or x.screensetname = 'OPTOON1' or x.screensetname = 'OPTOON2') order by s.screensetname,s.order, v.order")
                ElseIf locwhere = "WKSHTB19" Then
                    sql.Append(" and (x.screensetname='" & locvalue & "' or x.screensetname LIKE 'VBID%') ")
                    sql.Append(" and (x.screensetname<>'VBIDBB1' and x.screensetname <> 'VBIDBB2') ")
                    sql.Append("  order by s.screensetname,s.order, v.order")
                Else
                    sql.Append(" and x.screensetname='" & locvalue & "' order by s.order, v.order")
                End If

            Case "SCREENSETVARIABLESMULTIPLE_CUSTOM" 'Screenset Multiple Variables

                ' Multiple-screen variant of SCREENSETVARIABLES_CUSTOM, with views and views_rx
                ' fields unioned and then sorted numerically by screen and view order.
                sql.Append(" select  screenorder, vieworder,may_require_notes,edittype,fieldvalue, fielddata,fieldlen,group_screenname,notes, ")
                sql.Append(" optional,fieldtitle,view_fieldtitle, memotitle,fieldname, fieldname_display ,screenname,PREPOP_READONLY  from (")
                sql.Append(" select  s.[order] as screenorder, v.[order] as vieworder,v.may_require_notes,m.edittype,m.fieldvalue, m.fielddata,m.fieldlen,s.group_screenname,v.notes,")
                sql.Append(" v.optional,m.fieldtitle,view_fieldtitle, m.memotitle,m.fieldname, m.fieldname as fieldname_display ,v.screenname,PREPOP_READONLY ")

                sql.Append(" from screensets x, screenlevel_xwalktest s, views v,  master m ")
                sql.Append(" where x.screensetname=s.screensetname and v.screenname=s.screenname ")
                sql.Append(" and v.fieldname = m.fieldname and s.multiple = true and mreadonly <> true ")
                sql.Append(" and v.readonly <> true and v.invisible <> true and m.edittype not in (4,21)  ")
                sql.Append(" and x.screensetname='" & locvalue & "' ")

                sql.Append(" union")

                sql.Append(" select s.[order] as screenorder, v.[order] as vieworder,v.may_require_notes,m.edittype,m.fieldvalue,m.fielddata,m.fieldlen,s.group_screenname,v.notes,")
                sql.Append(" v.optional,m.fieldtitle,view_fieldtitle,m.memotitle,m.fieldname,v.fieldname_display,v.screenname,PREPOP_READONLY ")
                sql.Append(" from screensets x, screenlevel_xwalktest s,views_rx v, master m ")
                sql.Append(" where x.screensetname=s.screensetname and v.screenname=s.screenname ")
                sql.Append(" and v.fieldname = m.fieldname and v.fieldname = m.fieldname and  s.multiple = true and mreadonly <> true ")
                sql.Append(" and v.readonly <> true and v.invisible <> true and m.edittype not in (4,21)  ")
                sql.Append(" and x.screensetname='" & locvalue & "' ")

                sql.Append(" ) order by val(screenorder),val(vieworder)")

            Case "SCREENSETPCFILE" 'Loading the collection controls variables
                ' Distinct pcfile table names behind the fields of the screenset's screens that
                ' are not marked multiple, excluding 'PBP'.
                sql.Append("select distinct pcfile from screensets x, screenlevel_xwalktest s, views v, master m ")
                sql.Append("where x.screensetname=s.screensetname and ")
                sql.Append("v.screenname=s.screenname and ")
                sql.Append("v.fieldname = m.fieldname and ")
                sql.Append("s.multiple <> true and ")
                sql.Append("x.screensetname='" & locvalue & "' and pcfile <>'PBP'")

            Case "SCREENSETPCFILEALL" 'Loading the collection controls variables
                ' Same as SCREENSETPCFILE but without the multiple filter, so pcfiles used on
                ' multiple screens are included.
                sql.Append("select distinct pcfile from screensets x, screenlevel_xwalktest s, views v, master m ")
                sql.Append("where x.screensetname=s.screensetname and ")
                sql.Append("v.screenname=s.screenname and ")
                sql.Append("v.fieldname = m.fieldname and ")
                sql.Append("x.screensetname='" & locvalue & "' and pcfile <>'PBP'")


            Case "MASTER" 'Loading all the fields in the sequence they appear on the screen
                sql.Append("select * from master where " & locwhere & " order by fieldname")

            Case "MASTERORDERBYNUMB" 'Loading all the fields in the sequence they appear on the screen
                sql.Append("select * from master where " & locwhere & " order by fieldnumb")

            Case "SCREENS"
                ' An empty locwhere omits the WHERE clause and returns every screenset; both IIf
                ' arguments are plain strings.
                sql.Append("SELECT * from SCREENSETS " & IIf(locwhere = "", "", " WHERE " & locwhere) & " ORDER BY SCREENSETS.ORDER")

            Case "SCREENSETLOGIC"
                sql.Append("SELECT rule_logic from SCREENSETS WHERE " & locwhere)

            Case "VIEWS"
                ' Returns a single row holding the highest report_page_number among the views
                ' matching the condition.
                sql.Append("select max(report_page_number)as max_page_num from views where " & locwhere & " ")

        End Select


        ' The command runs on the new connection, which Fill opens and closes around the query.
        datacomm.CommandText = sql.ToString
        datacomm.Connection = dataconn
        dataadap.SelectCommand = datacomm
        dataadap.Fill(locPubRec, "BASE")
        ' The cache key repeats the lookup at the top: incase, locwhere and tier for the two
        ' title-dependent queries, incase and locwhere for the others, and no entry for
        ' ALLMASTERVARS.
        If incase = "SCREENSETRULESMULTIPLES" Or incase = "SCREENRULESMEDQUEST" Then
            If publicData IsNot Nothing Then
                publicData.Add(locPubRec, CacheLookup.GETRECORDSETS, incase, locwhere, tier)
            End If
        Else
            If incase = "ALLMASTERVARS" Then
            Else
                If publicData IsNot Nothing Then
                    publicData.Add(locPubRec, CacheLookup.GETRECORDSETS, incase, locwhere)
                End If
            End If
        End If
        datacomm.Dispose()
        dataadap.Dispose()

        GetRecordSetsWithWhere = locPubRec
        ' Clearing the local variable leaves the returned DataSet, already assigned to the
        ' function result, untouched.
        locPubRec = Nothing

        Exit Function
ErrHandler:
        ' The first error's text is kept. The first two errors each wait four seconds and then
        ' Resume, which reruns the statement that failed, so a statement gets three attempts in
        ' all. A third error shows the SQL and the first error and returns Nothing.
        rectr += 1
        If rectr = 1 Then
            myError = Err.Description & ":" & CStr(Err.Number)
        End If

        If rectr <= 2 Then
            System.Threading.Thread.Sleep(4000)
            Resume
        End If

        Share.MsgBox("Error in GetRecordSetsWithWhere - the DataSet could not be loaded:" & vbCrLf & sql.ToString & vbCrLf & myError)
        GetRecordSetsWithWhere = Nothing
        locPubRec.Dispose()
        dataconn.Close()
        datacomm.Dispose()
        dataadap.Dispose()

        Exit Function
    End Function
    ''' <summary>
    ''' Runs a SELECT into table "BASE" of a new DataSet. It uses existingAdapter when one is
    ''' supplied, otherwise an open adapter found by FindConnection. With an adapter,
    ''' PingOpenAdapter runs the query on that adapter's connection without schema. Without one, a
    ''' new connection is created, which Fill opens and closes itself.
    ''' </summary>
    Public Function OpenRecordset(locsql As String, locconnect As String, Optional existingAdapter As OleDbDataAdapter = Nothing) As DataSet
        Dim dataconn As OleDbConnection
        Dim dataadap As OleDbDataAdapter
        Dim datacomm As OleDbCommand
        Dim reterror As Integer
        Dim myError As String = ""
        Dim locPubRec As New DataSet

        If existingAdapter Is Nothing Then
            dataadap = FindConnection(locconnect)
        Else
            dataadap = existingAdapter
        End If
        If dataadap Is Nothing Then

            dataconn = New OleDbConnection(locconnect)
            dataadap = New OleDbDataAdapter
            datacomm = New OleDbCommand

            ' Armed only on the new-connection path, just before the objects it cleans up are
            ' first used. Errors inside PingOpenAdapter are handled there instead.
            On Error GoTo ErrHandler
            datacomm.CommandText = locsql
            datacomm.Connection = dataconn
            dataadap.SelectCommand = datacomm
            dataadap.Fill(locPubRec, "BASE")

            datacomm.Dispose()
            dataadap.Dispose()

            OpenRecordset = locPubRec
            locPubRec = Nothing
        Else
            OpenRecordset = PingOpenAdapter(locsql, dataadap, False)
            Exit Function
        End If
        Exit Function
ErrHandler:
        ' Same retry pattern as GetRecordSetsWithWhere, but with a two-second pause. After the
        ' third error the SQL and the first error text are shown and Nothing is returned.
        reterror += 1
        If reterror = 1 Then
            myError = Err.Description & ":" & CStr(Err.Number)
        End If

        If reterror <= 2 Then
            System.Threading.Thread.Sleep(2000)
            Resume
        End If

        Share.MsgBox("Error in OpenRecordset - the DataSet could not be loaded:" & vbCrLf & locsql & vbCrLf & myError)
        dataconn.Close()
        datacomm.Dispose()
        dataadap.Dispose()
        OpenRecordset = Nothing
        locPubRec.Dispose()
        Exit Function
    End Function
    ''' <summary>
    ''' Returns the first column of the first row of a raw SQL query as a string. Failures follow
    ''' GetScalarVal.
    ''' </summary>
    Public Function GetScalar(locsql As String, locconnect As String) As String
        GetScalar = GetScalarVal(locsql, locconnect)
    End Function
    ''' <summary>
    ''' Builds "select &lt;name&gt; from &lt;pcfile of that field&gt; &lt;where&gt;", with the name
    ''' taken from eVar and the table from MasterVarcollection. where is inserted verbatim and must
    ''' include its WHERE keyword: passing "WHERE id=1" gives "select F from T WHERE id=1". Nothing
    ''' interpolates as an empty string, which reads the first row of the whole table.
    ''' </summary>
    Public Function GetScalar(variable As v, locconnect As String, Optional where As String = Nothing) As String
        Dim vn As String = eVar(variable)
        Dim sql As String = $"select {vn} from {MasterVarcollection(vn).pcfile} {where}"
        GetScalar = GetScalarVal(sql, locconnect)
    End Function
    ''' <summary>
    ''' Same as the previous overload, but the field name is given directly and also serves as the
    ''' MasterVarcollection key.
    ''' </summary>
    Public Function GetScalar(variable As String, locconnect As String, Optional where As String = Nothing) As String
        Dim sql As String = $"select {variable} from {MasterVarcollection(variable).pcfile} {where}"
        GetScalar = GetScalarVal(sql, locconnect)
    End Function
    Public Function GetScalarViaQuery(locsql As String, locconnect As String) As String
        GetScalarViaQuery = GetScalarVal(locsql, locconnect)
    End Function
    ''' <summary>
    ''' Runs the query on a reused open connection when FindConnection finds one, otherwise on a
    ''' Using connection opened for this call. A database Null converts to "". When no row is
    ''' returned, ExecuteScalar yields Nothing and the ToString call throws. Every exception is
    ''' shown by Share.MsgBox and ends with String.Empty returned.
    ''' </summary>
    Private Function GetScalarVal(locsql As String, locconnect As String) As String
        Dim _val As String = String.Empty
        Try
            Dim da As OleDbDataAdapter = FindConnection(locconnect)
            If da Is Nothing Then
                Using dataconn As New OleDbConnection(locconnect)
                    Dim datacomm As New OleDbCommand(locsql, dataconn)
                    dataconn.Open()
                    _val = datacomm.ExecuteScalar().ToString()
                    dataconn.Close()
                End Using
            Else
                ' The shared connection belongs to the registered adapter, so it is left open
                ' here.
                Dim datacomm As New OleDbCommand(locsql, da.SelectCommand.Connection)
                _val = datacomm.ExecuteScalar().ToString()
            End If
        Catch ex As Exception
            Share.MsgBox(ex.Message)
        End Try
        Return _val
    End Function
    ''' <summary>
    ''' Executes a non-query statement. It reuses the connection of an open registered adapter when
    ''' one matches, otherwise it opens a connection that its Using block disposes. A failing
    ''' statement is retried twice after two-second pauses.
    ''' </summary>
    Public Sub TransactionExecute(theconnect As String, theSQL As String)
        Dim reportError As Integer
        Dim theError As String = ""

        On Error GoTo ErrHandler
        Dim da As OleDbDataAdapter = FindConnection(theconnect)
        If da Is Nothing Then
            Using theConnection = New OleDbConnection(theconnect)
                Using theCommand As OleDbCommand = New OleDbCommand(theSQL, theConnection)
                    theConnection.Open()
                    theCommand.ExecuteNonQuery()
                End Using
            End Using
        Else
            Using theCommand As OleDbCommand = New OleDbCommand(theSQL, da.SelectCommand.Connection)
                theCommand.ExecuteNonQuery()
            End Using
        End If
        Exit Sub
ErrHandler:
        reportError += 1
        If reportError = 1 Then
            theError = Err.Description & ":" & CStr(Err.Number)
        End If
        If reportError <= 2 Then
            System.Threading.Thread.Sleep(2000)
            Resume
        End If
        ' After the third failure the SQL and the first error are shown when ShowErrors is set.
        ' Otherwise Resume Next continues after the failing statement and the Sub returns
        ' normally.
        If ShowErrors Then
            Share.MsgBox("Could not save data " & theSQL & ", " & theError)
        Else
            Resume Next
        End If
    End Sub

    ''' <summary>
    ''' Like OpenRecordset, but fills with AddWithKey and then FillSchema, so the table carries key
    ''' and constraint information from the source. On final failure it shows no message box: it
    ''' stores the first error in pubrecseterror and returns Nothing. pubrecseterror is cleared only
    ''' on the new-connection path; the reuse path passes withSchema True to PingOpenAdapter.
    ''' </summary>
    Public Function OpenRecordsetNew(locsql As String, locconnect As String) As DataSet
        Dim dataconn As OleDbConnection
        Dim dataadap As OleDbDataAdapter
        Dim datacomm As OleDbCommand
        Dim reterror As Integer
        Dim myError As String = ""
        Dim locPubRec As New DataSet

        dataadap = FindConnection(locconnect)
        If dataadap Is Nothing Then

            dataconn = New OleDbConnection(locconnect)
            dataadap = New OleDbDataAdapter
            datacomm = New OleDbCommand

            On Error GoTo ErrHandler
            pubrecseterror = ""
            datacomm.CommandText = locsql
            datacomm.Connection = dataconn
            dataadap.SelectCommand = datacomm
            ' AddWithKey makes Fill add primary key information for tables and columns it creates,
            ' not just the data.
            dataadap.MissingSchemaAction = MissingSchemaAction.AddWithKey
            dataadap.Fill(locPubRec, "BASE")
            dataadap.FillSchema(locPubRec, SchemaType.Source)
            datacomm.Dispose()
            dataadap.Dispose()

            OpenRecordsetNew = locPubRec
            locPubRec = Nothing
        Else
            OpenRecordsetNew = PingOpenAdapter(locsql, dataadap, True)
            Exit Function
        End If
        Exit Function
ErrHandler:
        reterror += 1
        If reterror = 1 Then
            myError = Err.Description & ":" & CStr(Err.Number)
        End If

        If reterror <= 2 Then
            System.Threading.Thread.Sleep(4000)
            Resume
        End If

        pubrecseterror = myError
        dataconn.Close()
        datacomm.Dispose()
        dataadap.Dispose()
        OpenRecordsetNew = Nothing
        locPubRec.Dispose()
        Exit Function
    End Function

    ''' <summary>
    ''' Opens a connection, fills a new DataTable with zsql, and returns True. The connection,
    ''' adapter, command and table all stay alive through the ByRef parameters; the caller releases
    ''' them with the four-argument CloseAdapter. After three failed attempts it shows the SQL,
    ''' closes and disposes what was created, sets zDataTable to Nothing and returns False, the
    ''' value set before any work.
    ''' </summary>
    Public Function OpenAdapter(ByVal dataconn As String, ByVal zsql As String, ByRef zobjConn As OleDbConnection, ByRef zobjAdapter As OleDbDataAdapter, ByRef zSQLCommand As OleDbCommand, ByRef zDataTable As DataTable) As Boolean
        ' This faction will return values that should be used in the CloseAdapter function.

        Dim reportError As Integer = 0
        Dim errorString As String = ""


        On Error GoTo ErrHandler
        OpenAdapter = False

        zobjConn = New OleDbConnection(dataconn)
        zobjAdapter = New OleDbDataAdapter
        zSQLCommand = New OleDbCommand
        zDataTable = New DataTable

        zobjConn.Open()
        zSQLCommand.CommandText = zsql
        zSQLCommand.Connection = zobjConn
        zobjAdapter.SelectCommand = zSQLCommand
        zobjAdapter.Fill(zDataTable)
        OpenAdapter = True

        Exit Function
ErrHandler:
        reportError += 1
        If reportError = 1 Then
            errorString = Err.Description & ":" & CStr(Err.Number)
        End If

        If reportError <= 2 Then
            System.Threading.Thread.Sleep(4000)
            Resume
        End If

        Share.MsgBox("Error in OpenAdapter - the DataSet could not be loaded.:" & vbCrLf & zsql & vbCrLf & errorString)
        zobjConn.Close()
        zSQLCommand.Dispose()
        zDataTable.Dispose()
        zobjAdapter.Dispose()
        zDataTable = Nothing

    End Function

    ''' <summary>
    ''' Returns an adapter whose SelectCommand holds an opened connection and no command text, ready
    ''' to be registered for reuse through FindConnection and PingOpenAdapter. On failure the
    ''' message is shown and the adapter is still returned, possibly without a SelectCommand or with
    ''' a closed connection.
    ''' </summary>
    Public Function OpenAdapter(dataconn As String) As OleDbDataAdapter
        Dim retAdapter As New OleDbDataAdapter
        Try
            Dim oleDbConnection As New OleDbConnection(dataconn)
            Dim oleDbCommand As New OleDbCommand
            oleDbCommand.Connection = oleDbConnection
            retAdapter.SelectCommand = oleDbCommand
            oleDbConnection.Open()

        Catch ex As Exception
            Share.MsgBox(ex.Message)
        End Try
        Return retAdapter
    End Function

    ''' <summary>
    ''' Runs sql on an adapter that already holds a connection and returns a new DataSet with table
    ''' "BASE". The command text is swapped in for the call and restored in Finally, so the adapter
    ''' keeps its own query. Fill leaves an already-open connection open. On error the message is
    ''' shown and the empty or partly filled DataSet is returned. With withSchema, the AddWithKey
    ''' setting stays on the adapter after the call.
    ''' </summary>
    Public Function PingOpenAdapter(ByVal sql As String,
        ByRef dataAdapter As OleDbDataAdapter,
        Optional withSchema As Boolean = False) As DataSet
        Dim ds As New DataSet
        Dim originalSql As String = dataAdapter.SelectCommand.CommandText
        Try
            dataAdapter.SelectCommand.CommandText = sql
            If withSchema Then
                dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
                dataAdapter.Fill(ds, "BASE")
                dataAdapter.FillSchema(ds, SchemaType.Source)
            Else
                dataAdapter.Fill(ds, "BASE")
            End If
            Return ds

        Catch ex As Exception
            Share.MsgBox(ex.Message)
        Finally
            dataAdapter.SelectCommand.CommandText = originalSql
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Closes every registered adapter and its connection, then clears DataAdapters. Clear is what
    ''' removes the entries, because CloseAdapter only resets the loop variable.
    ''' </summary>
    Public Sub CloseOpenAdapters()
        If Not IsNothing(DataAdapters) AndAlso DataAdapters.Count > 0 Then
            For Each adapter In DataAdapters
                CloseAdapter(adapter)
            Next
            DataAdapters.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Closes and disposes the connection, command and adapter, in that order, and then sets the
    ''' caller's variable to Nothing. An adapter without a SelectCommand throws here, and the error
    ''' is shown instead.
    ''' </summary>
    Public Sub CloseAdapter(ByRef zobjAdapter As OleDbDataAdapter)

        Try
            If Not IsNothing(zobjAdapter) Then
                zobjAdapter.SelectCommand.Connection.Close()
                zobjAdapter.SelectCommand.Connection.Dispose()
                zobjAdapter.SelectCommand.Dispose()
                zobjAdapter.Dispose()
                zobjAdapter = Nothing
            End If
        Catch ex As Exception
            Share.MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first adapter in DataAdapters whose connection string matches exactly and whose
    ''' connection is open. ScreensetRecordSets is searched only when DataAdapters is Nothing or
    ''' empty; it is compared through each entry's command connection and returns that entry's
    ''' adapter. Any exception during the search, such as an adapter with no SelectCommand, ends it
    ''' with Nothing.
    ''' </summary>
    Private Function FindConnection(ByVal connectionString As String) As OleDbDataAdapter

        Try
            If Not IsNothing(DataAdapters) AndAlso DataAdapters.Count > 0 Then
                For Each adapter In DataAdapters
                    If adapter.SelectCommand.Connection.ConnectionString = connectionString AndAlso
                    adapter.SelectCommand.Connection.State = ConnectionState.Open Then
                        Return adapter
                    End If
                Next
            ElseIf Not IsNothing(ScreensetRecordSets) AndAlso ScreensetRecordSets.Count > 0 Then
                For Each rs As clsPublicRecordsets In ScreensetRecordSets
                    If rs.zSQLCommand.Connection.ConnectionString = connectionString AndAlso
                    rs.zSQLCommand.Connection.State = ConnectionState.Open Then
                        Return rs.zobjAdapter
                    End If
                Next
            End If
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Companion to the ByRef OpenAdapter. Any error, such as a Nothing argument, skips the
    ''' remaining releases without a message.
    ''' </summary>
    Public Sub CloseAdapter(ByRef zobjConn As OleDbConnection, ByRef zobjAdapter As OleDbDataAdapter, ByRef zSQLCommand As OleDbCommand, ByRef zDataTable As DataTable)

        On Error GoTo ErrHandler
        zobjConn.Close()
        zSQLCommand.Dispose()
        zDataTable.Dispose()
        zobjAdapter.Dispose()
        Exit Sub
ErrHandler:

    End Sub
    ''' <summary>
    ''' Executes one statement on a connection of its own, without reusing registered connections,
    ''' retrying or reporting. Errors are swallowed, and the connection is closed on both paths.
    ''' </summary>
    Public Sub TransactionExecuteNoMessage(theconnect As String, theSQL As String)

        Dim myDB As OleDbConnection = New OleDbConnection(theconnect)
        Dim theCommand As OleDbCommand = New OleDbCommand()
        On Error GoTo ErrHandler
        theCommand.Connection = myDB
        Dim sql As String = theSQL
        theCommand.CommandText = sql
        theCommand.Connection.Open()
        theCommand.ExecuteNonQuery()
        myDB.Close()
        theCommand.Dispose()
        Exit Sub
ErrHandler:
        myDB.Close()
        theCommand.Dispose()
    End Sub


    ''' <summary>
    ''' Executes one statement on its own connection, making one attempt. On failure outErrorMessage
    ''' receives "description:number". On success it is not assigned, so the caller must clear it
    ''' beforehand to tell the two cases apart.
    ''' </summary>
    Public Sub TransactionExecuteReturnMessage(theconnect As String, theSQL As String, ByRef outErrorMessage As String)

        Dim myError As String = ""
        On Error GoTo ErrHandler
        Dim sql As String
        Using myDB As OleDbConnection = New OleDbConnection(theconnect)
            Dim theCommand As OleDbCommand = New OleDbCommand()
            theCommand.Connection = myDB
            sql = theSQL
            theCommand.CommandText = sql
            theCommand.Connection.Open()
            theCommand.ExecuteNonQuery()
            theCommand.Dispose()
        End Using
        Exit Sub
ErrHandler:
        myError = Err.Description & ":" & CStr(Err.Number)


        outErrorMessage = myError

    End Sub

    ''' <summary>
    ''' Collects executed SQL text in sqlList, creating the list on first use. Connections whose
    ''' uppercased string contains the one database file name in the code are ignored. A statement
    ''' already in the list is not added again unless it contains "username"; such statements are
    ''' added on every call.
    ''' </summary>
    Private Sub logSql(sql As String, dictConn As String)
        If sqlList Is Nothing Then
            sqlList = New List(Of String)
        End If
        If Not UCase(dictConn).Contains("PBP2022.MDB") Then
            If sqlList.Contains(sql) AndAlso Not sql.Contains("username") Then
                Debug.Write("")
            Else
                sqlList.Add(sql)
            End If
        End If
    End Sub
End Module
