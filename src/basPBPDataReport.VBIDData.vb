' Builds report output for VBID plan data. For each parent data row it first prints the parent's
' own field values. Then certain trigger fields cause child rows to be loaded from a VBID table,
' and each field the dictionary lists for that table's screens is printed. ParentVars drives the
' parent stage, a dictionary query (PrimVIEW) chooses fields and screens for the child stage, and
' a data query (PrimData, secBData) supplies the values. GetScreenName decides screen headers and
' GetPBPData emits values; both share the module-level header flag, the header text and the
' caller's ByRef order counters.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.DataGrid
Imports System.Data.OleDb
Imports ICSharpCode
Imports Excel = Microsoft.Office.Interop.Excel
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Zip


Partial Module basPBPDataReport

    ''' <summary>
    ''' ParentData holds one row per group, keyed by the column named in GroupLabelFieldName.
    ''' ParentVars lists the fields to print, using its FIELDNAME, screenname, view_fieldname and
    ''' fieldtitle columns. SectsSelected must contain SECT_B and SECT_RX for every printed value,
    ''' and SECT_B_NOTES and SECT_RX_NOTES whenever a field name contains NOTE, because the section
    ''' test indexes the Collection and a missing key raises.
    ''' </summary>
    Sub Process_VBID_Data(ByVal GroupLabelFieldName As String, ByRef locrptorder As Integer, ByRef locgrporder As Integer, ByVal locselectbsubcats() As Boolean, ByVal SectsSelected As Collection, ByRef RptCollection As Collection, ByVal ParentData As DataSet, ByVal ParentVars As DataSet)
        '08/22/2022 - added section B and Rx logic
        Dim strSQL As String = Nothing
        ' ORDER BY expression for the data query; every case wraps a single column in val(...).
        Dim QIDWhere As String = Nothing
        ' Extra WHERE text that narrows the data table to the current group value, with single
        ' quotes doubled.
        Dim VARWhere As String = Nothing
        Dim joinDctScr As String = Nothing
        ' Dictionary filter that limits which screen sets, screen groups or pcfiles supply fields.
        Dim ScrGrpWhere As String = Nothing
        ' Data table to query. Nothing means the current ParentVars field triggers no child query.
        ' In the package type case it is switched per view row and restored from secBPCFLE for
        ' each data row.
        Dim PCFLEVar As String = Nothing
        ' Optional screen-title filter used only by the Rx tier cases; it is cleared each pass so
        ' it cannot leak into another case.
        Dim PrevOOP_Where As String = Nothing
        Dim PrimData As DataSet = Nothing
        Dim PrimVIEW As DataSet = Nothing
        ' Data column whose value becomes the screen order passed to GetScreenName; when it is
        ' Nothing, 99 is used.
        Dim RSScrOrd As String = Nothing
        Dim tempholdscr As String = Nothing
        Dim prnheads As Boolean
        Dim tempRsVal As String
        Dim tempCOLTI As String
        Dim tempDefault As Object
        Dim tempColScr As String
        Dim PrevPrimScr As String
        Dim ScreenOrder As Integer
        ' Section B categories not yet visited for the current notes field. It persists across
        ' passes of the Do loop so that one ParentVars row can yield one block per category, and
        ' it is cleared when the list runs out or an error is caught.
        Dim SectBCatStr As String
        Dim NextSectBCat As String
        Dim SectBSCREENSETNAME As String
        Dim SectBSSGROUPNAME As String

        ScreenOrder = 0


        For trow1 As Integer = 0 To ParentData.Tables(0).Rows.Count - 1
            ' A value not expected to match any real screenname, reset for each parent row so that
            ' the row's first field always starts a new header check and group.
            PrevPrimScr = "xyaac"

            ' Group key of this parent row; appending "" turns DBNull into an empty string. It
            ' feeds every VARWhere below.
            tempRsVal = ParentData.Tables(0).Rows(trow1)(GroupLabelFieldName) & ""

            ' Each ParentVars row is handled in two stages: a direct print from the parent row,
            ' skipped when FIELDNAME contains 19A, and then the Do loop that loads child rows when
            ' the field is a trigger.
            For trow2 As Integer = 0 To ParentVars.Tables(0).Rows.Count - 1
                '08/22/2022 - added section B and Rx logic

                If ParentVars.Tables(0).Rows(trow2)("FIELDNAME").contains("19A") Then
                Else
                    If PrevPrimScr <> Trim(ParentVars.Tables(0).Rows(trow2)("screenname") & "") Then
                        ' On a screen change, GetScreenName is asked (with screen order 99)
                        ' whether a header is due. True raises the module-level header flag and
                        ' text that are handed to GetPBPData. The group counter advances either
                        ' way.
                        prnheads = GetScreenName(tempholdscr, ParentVars, locrptorder, locselectbsubcats, SectsSelected, trow2, tempRsVal, 99)
                        If prnheads = True Then
                            prnheadrflg = True
                            newHeadrStr = UCase(tempholdscr)
                        End If
                        locgrporder = locgrporder + 1
                        PrevPrimScr = Trim(ParentVars.Tables(0).Rows(trow2)("screenname") & "")
                    End If

                    ' Reads the parent row's column named by view_fieldname; a blank or null value
                    ' skips the field.
                    tempColScr = Trim(ParentData.Tables(0).Rows(trow1).Item(ParentVars.Tables(0).Rows(trow2)("view_fieldname") & "") & "")

                    If tempColScr <> Nothing Then
                        ''********* how report/export checks field values based on VARIABLE data type for CEO or Admin screens - handled in GetPBPData
                        tempDefault = ParentVars.Tables(0).Rows(trow2)("view_fieldname")
                        ' AndAlso binds tighter than Or, so this reads (note field and
                        ' SECT_B_NOTES) or SECT_B or SECT_RX or (note field and SECT_RX_NOTES).
                        ' With only SECT_B_NOTES chosen, a field whose name contains NOTE prints
                        ' and any other field does not.
                        If UCase(tempDefault).Contains("NOTE") AndAlso SectsSelected("SECT_B_NOTES") Or SectsSelected("SECT_B") Or SectsSelected("SECT_RX") Or (UCase(tempDefault).Contains("NOTE") AndAlso SectsSelected("SECT_RX_NOTES")) Then

                            tempCOLTI = ParentVars.Tables(0).Rows(trow2)("fieldtitle") & ""
                            GetPBPData(ParentVars, tempColScr, 0, tempCOLTI, CurrentCase, locrptorder, locgrporder, prnheadrflg, newHeadrStr, RptCollection, trow2, tempDefault)
                        End If
                    End If
                    PrevPrimScr = Trim(ParentVars.Tables(0).Rows(trow2)("screenname") & "")
                End If

                ' Any error in the loop shows its message and clears SectBCatStr, so the next
                ' ParentVars row does not resume a half-walked category list.
                Try
                    ' Runs once for most fields. Only the two Section B notes cases keep it going,
                    ' one category per pass.
                    Do While True

                        RSScrOrd = Nothing
                        PrevOOP_Where = Nothing
                        ' Each trigger field sets the data table, its group filter, its sort
                        ' column and the dictionary filter. Every other field sets PCFLEVar to
                        ' Nothing, so the pass runs no query.
                        Select Case ParentVars.Tables(0).Rows(trow2)("FIELDNAME")
                            Case "PBP_B19A_PACKAGE_TYPE"

                                PCFLEVar = "PBPB19_VBID"
                                ' Package type spans three tables in one screen set. The query
                                ' starts on PBPB19_VBID, and the view loop swaps in the other two
                                ' by name.
                                ScrGrpWhere = "and d.SCREENSETNAME IN ('WKSHTB19') and a.pcfile IN ( 'PBPB19_VBID','PBPB19_2_VBID','PBPB19_3_VBID' ) "
                                VARWhere = "and " & GroupLabelFieldName & " = '" & Replace(tempRsVal, "'", "''") & "'"
                                QIDWhere = "val(" & GroupLabelFieldName & ")"
                                Exit Select
                            Case "PBP_B19A_NOTES"
                                If SectBCatStr = Nothing Then
                                    ' Built once per notes field from the MC and NMC category
                                    ' columns with a leading ';'. For example, '1a;' and '2;' give
                                    ' ';1a;2;'.
                                    SectBCatStr = ";" & ParentData.Tables(0).Rows(trow1)("PBP_B19A_RED_MC_BENDESC_CATS") & "" & ParentData.Tables(0).Rows(trow1)("PBP_B19A_RED_NMC_BENDESC_CATS") & ""
                                End If
                                PCFLEVar = ""
                                SectBSCREENSETNAME = ""
                                SectBSSGROUPNAME = ""
                                ' Categories are taken in the fixed order 1a, 1b, 2, and each is
                                ' removed as it is used. ';1a;2;' gives 1a and leaves ';2;'; then
                                ' 2 leaves ';'; the next pass matches nothing and leaves the loop.
                                If SectBCatStr.Contains(";1a;") Then
                                    NextSectBCat = "1a"
                                    SectBCatStr = SectBCatStr.Replace(";1a", "")
                                ElseIf SectBCatStr.Contains(";1b;") Then
                                    NextSectBCat = "1b"
                                    SectBCatStr = SectBCatStr.Replace(";1b", "")
                                ElseIf SectBCatStr.Contains(";2;") Then
                                    NextSectBCat = "2"
                                    SectBCatStr = SectBCatStr.Replace(";2", "")
                                Else
                                    '' if here - end of categories
                                    SectBCatStr = Nothing
                                    Exit Do
                                End If

                                ' The category chooses the table, screen set and screen group. The
                                ' three variables were cleared just above so values from the
                                ' previous category are not carried into this one.
                                GetVBID_TableInfo(NextSectBCat, Nothing, "1", PCFLEVar, SectBSCREENSETNAME, SectBSSGROUPNAME)
                                ' A combined answer naming both PBPB14 tables is narrowed to the
                                ' first so it fits a FROM clause. The combined name is passed
                                ' later to Equation_GetVAR_VALUE_VBID when a column cannot be
                                ' read.
                                If PCFLEVar = "PBPB14_2_VBID" & ";" & "PBPB14_3_VBID" Then
                                    PCFLEVar = "PBPB14_2_VBID"
                                End If
                                ScrGrpWhere = "and d.SCREENSETNAME = '" & SectBSCREENSETNAME & "' and group_screenname = '" & SectBSSGROUPNAME & "'"

                                VARWhere = "and " & GroupLabelFieldName & " = '" & Replace(tempRsVal, "'", "''") & "'"
                                QIDWhere = "val(" & GroupLabelFieldName & ")"

                            Case "PBP_B19B_NOTES"
                                '' make up loop here - loading categories, pcfile and screenname and new VARWhere after trow1 changes

                                If SectBCatStr = Nothing Then
                                    ' NMC categories only; an empty column ends the loop at once.
                                    SectBCatStr = ParentData.Tables(0).Rows(trow1)("PBP_B19B_ADD_NMC_BENDESC_CATS") & ""
                                End If
                                If SectBCatStr = Nothing Then Exit Do

                                ' Takes the text before the first ';' and keeps the rest. '3;5;'
                                ' gives 3 and then 5, and the empty remainder ends the loop at the
                                ' bottom check. Every entry therefore needs a trailing ';'.
                                NextSectBCat = Mid(SectBCatStr, 1, InStr(SectBCatStr, ";") - 1)
                                SectBCatStr = Mid(SectBCatStr, NextSectBCat.Length + 2)


                                PCFLEVar = ""
                                SectBSCREENSETNAME = ""
                                SectBSSGROUPNAME = ""
                                ' Same lookup as the 19A notes case, but with Nothing instead of
                                ' "1" as the third argument.
                                GetVBID_TableInfo(NextSectBCat, Nothing, Nothing, PCFLEVar, SectBSCREENSETNAME, SectBSSGROUPNAME)
                                If PCFLEVar = "PBPB14_2_VBID" & ";" & "PBPB14_3_VBID" Then
                                    PCFLEVar = "PBPB14_2_VBID"
                                End If

                                ScrGrpWhere = "and d.SCREENSETNAME = '" & SectBSCREENSETNAME & "' and group_screenname = '" & SectBSSGROUPNAME & "'"


                                VARWhere = "and " & GroupLabelFieldName & " = '" & Replace(tempRsVal, "'", "''") & "'"
                                QIDWhere = "val(" & GroupLabelFieldName & ")"

                            ' The three Rx tier cases follow one pattern. The tier group id must
                            ' equal the group value, a tier type id picks the rows, a title filter
                            ' picks the screens, and the tier id column serves as both sort key
                            ' and screen order.
                            Case "MRX_GROUP_TIERS_ICL"
                                PCFLEVar = "PBPMRX_T_VBID"
                                VARWhere = "and MRX_TIER_GROUP_ID = '" & Replace(tempRsVal, "'", "''") & "' and MRX_TIER_type_id = '1' "
                                QIDWhere = "val(MRX_TIER_ID)"
                                ScrGrpWhere = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & PCFLEVar & "' "
                                PrevOOP_Where = "and c.title like '% - Pre-ICL%'"
                                RSScrOrd = "MRX_TIER_ID"
                            Case "MRX_GROUP_TIERS_GAP"
                                PCFLEVar = "PBPMRX_T_VBID"
                                VARWhere = "and MRX_TIER_GROUP_ID = '" & Replace(tempRsVal, "'", "''") & "' and MRX_TIER_type_id = '3' "
                                QIDWhere = "val(MRX_TIER_ID)"
                                ScrGrpWhere = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & PCFLEVar & "' "
                                PrevOOP_Where = "and c.title like '% - Gap%'"
                                RSScrOrd = "MRX_TIER_ID"
                            Case "MRX_GROUP_TIERS_OOP"
                                PCFLEVar = "PBPMRX_P_VBID"
                                VARWhere = "and MRX_TIER_GROUP_ID = '" & Replace(tempRsVal, "'", "''") & "' and MRX_TIER_POST_type_id = '2' "
                                QIDWhere = "val(MRX_TIER_POST_ID)"
                                ScrGrpWhere = "and d.SCREENSETNAME IN ('MRXSS000') and a.pcfile = '" & PCFLEVar & "' "
                                PrevOOP_Where = "and c.title like '%OOP Threshold%'"
                                RSScrOrd = "MRX_TIER_POST_ID"

                            Case Else
                                PCFLEVar = Nothing
                        End Select

                        Try
                            If PCFLEVar <> Nothing Then
                                ''  QIDWhere set based on section variable.
                                ''  PCFLEVar = table holding the section data
                                ''  VARWhere = always where QIDWhere = current row value
                                strSQL = "SELECT * FROM " & PCFLEVar & " WHERE qid = '" & Replace(CurrentCase, "'", "''") & "' " & VARWhere & " ORDER BY " & QIDWhere

                                ' Dictionary query over views and views_rx, each joined to master,
                                ' screenlevel_xwalktest and screensets. It yields one row per
                                ' printable field in report order and carries pcfile through, so
                                ' the view loop can tell which table a field lives in.
                                Dim strSQLbse As String = "SELECT  c.fieldname,c.preventprint,c.pcfile,c.edittype,c.fieldtitle,c.screen_fieldtitle,view_fieldname,c.view_fieldtitle, c.fielddata,c.fieldvalue,c.tag,c.view_screenname,c.screenname,c.group_screenname,c.screensetname,c.screenOrder,c.screenlevel,c.screentitle,c.screen_fieldtitle,c.ScreensetOrder "
                                '  following code expects pcfile be included on the views
                                strSQLbse &= " FROM ("
                                strSQLbse &= " SELECT a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,b.fieldname as view_fieldname,b.view_fieldtitle, a.fielddata,a.fieldvalue,a.tag,b.screenname as view_screenname,b.[order] as view_order , c.screensetname,c.[order] as screenOrder ,c.screenlevel,c.screenname,c.group_screenname,c.title as screentitle,c.fieldtitle as screen_fieldtitle,d.[order] as ScreensetOrder "
                                strSQLbse &= " FROM master a, views b, screenlevel_xwalktest c, screensets d "
                                strSQLbse &= " WHERE(a.fieldname = b.fieldname And b.screenname = c.screenname And c.screensetname = d.screensetname)"
                                ' Edit types 4 and 21 and rows with no group screen are dropped;
                                ' the case filters are appended after that.
                                strSQLbse &= " AND a.edittype <> 4 AND a.edittype <> 21 and c.group_screenname is not null " & joinDctScr & ScrGrpWhere & PrevOOP_Where
                                strSQLbse &= " union all "
                                strSQLbse &= " SELECT distinct a.fieldname,a.preventprint,a.pcfile,a.edittype,a.fieldtitle,b.fieldname as view_fieldname,b.view_fieldtitle, a.fielddata,a.fieldvalue,a.tag,b.screenname as view_screenname,b.[order] as view_order ,c.screensetname,c.[order] as screenOrder ,c.screenlevel,c.screenname,c.group_screenname,c.title as screentitle,c.fieldtitle as screen_fieldtitle, d.[order] as ScreensetOrder "
                                strSQLbse &= " FROM master a, views_rx b, screenlevel_xwalktest c, screensets d "
                                strSQLbse &= " WHERE(a.fieldname = b.fieldname And b.screenname = c.screenname And c.screensetname = d.screensetname)"
                                ' The Rx branch also keeps only distinct rows with PREPOP_READONLY
                                ' = 0 and a display name matching '%_1'.
                                strSQLbse &= " AND a.edittype <> 4 AND a.edittype <> 21 and c.group_screenname is not null and PREPOP_READONLY = 0 and b.fieldname_display like '%_1'" & joinDctScr & ScrGrpWhere & PrevOOP_Where
                                strSQLbse &= " ) c "
                                strSQLbse &= " ORDER BY ScreensetOrder, screenOrder, screenlevel,view_order"

                                ''  PrimVIEW used to get list of required views for PrimData loaded from  PCFLEVar
                                PrimVIEW = New DataSet
                                PrimData = New DataSet
                                ' Dictionary and data come from two different connections,
                                ' PBPDictConn and VBIDDataConn.
                                PrimVIEW = Transaction.OpenRecordset(strSQLbse, PBPDictConn, Nothing)
                                PrimData = Transaction.OpenRecordset(strSQL, VBIDDataConn, Nothing)
                                Dim secBData As Object = New DataSet
                                ' Keeps the base table name so each data row starts from it after
                                ' the package type branch has switched PCFLEVar.
                                Dim secBPCFLE As String = PCFLEVar
                                For trow As Integer = 0 To PrimData.Tables(0).Rows.Count - 1
                                    ''  secBData is changed at the top of view loop based on criteria in that loop
                                    secBData = Transaction.OpenRecordset(strSQL, VBIDDataConn, Nothing)
                                    PCFLEVar = secBPCFLE
                                    If RSScrOrd <> Nothing Then
                                        ScreenOrder = PrimData.Tables(0).Rows(trow)(RSScrOrd)
                                    Else
                                        ''  for now all other tables will get '99' as last on the page
                                        ScreenOrder = 99
                                    End If

                                    ' Walks every dictionary field once per data row, so each
                                    ' child row prints a full set of screens.
                                    For v As Integer = 0 To PrimVIEW.Tables(0).Rows.Count - 1
                                        ''  PrimData is main query - PrimVIEW is used to select the correct data row for each field on the screen
                                        Try
                                            If ParentVars.Tables(0).Rows(trow2)("FIELDNAME") = "PBP_B19A_PACKAGE_TYPE" Then
                                                ' When a view row belongs to another package table,
                                                ' the data query is rerun with that table's name
                                                ' substituted. PCFLEVar then moves to that table, so
                                                ' consecutive fields from the same table reuse the
                                                ' result.
                                                If PrimVIEW.Tables(0).Rows(v)("pcfile") <> PCFLEVar Then
                                                    secBData = Nothing
                                                    Dim tmpsecBSQL As String = Replace(strSQL, "PBPB19_VBID", PrimVIEW.Tables(0).Rows(v)("pcfile"))

                                                    secBData = Transaction.OpenRecordset(tmpsecBSQL, VBIDDataConn, Nothing)

                                                    ''***** have to change to use pcfile of actual table for that row
                                                    PCFLEVar = PrimVIEW.Tables(0).Rows(v)("pcfile")
                                                End If
                                            Else
                                                ''try if fails go to next view -- should fail only on gap and oop be in svc/catg
                                            End If


                                            If PrevPrimScr <> Trim(PrimVIEW.Tables(0).Rows(v)("screenname") & "") Then
                                                ' Same header logic as the parent stage, compared
                                                ' against the dictionary's screenname and passed
                                                ' this data row's screen order.
                                                prnheads = GetScreenName(tempholdscr, PrimVIEW, locrptorder, locselectbsubcats, SectsSelected, v, tempRsVal, ScreenOrder)
                                                If prnheads = True Then
                                                    prnheadrflg = True
                                                    newHeadrStr = UCase(tempholdscr)
                                                End If

                                                locgrporder = locgrporder + 1
                                                PrevPrimScr = Trim(PrimVIEW.Tables(0).Rows(v)("screenname") & "")
                                            End If


                                            Try
                                                ' A missing column or row raises here. The Catch
                                                ' then asks Equation_GetVAR_VALUE_VBID, passing the
                                                ' PBPB14 table names and the current data query, and
                                                ' uses its value only when the call returns True.
                                                tempColScr = Trim(secBData.Tables(0).Rows(trow).Item(PrimVIEW.Tables(0).Rows(v)("view_fieldname") & "") & "")
                                            Catch ex As Exception
                                                Dim newvalue As String = Nothing
                                                tempColScr = Nothing
                                                If Equation_GetVAR_VALUE_VBID(newvalue, PrimVIEW.Tables(0).Rows(v)("view_fieldname") & "", "PBPB14_2_VBID" & ";" & "PBPB14_3_VBID", strSQL, "PBPB14_2_VBID") Then
                                                    tempColScr = newvalue
                                                End If
                                            End Try

                                            If tempColScr <> Nothing Then
                                                ''********* how report/export checks field values based on VARIABLE data type for CEO or Admin screens - handled in GetPBPData
                                                tempDefault = PrimVIEW.Tables(0).Rows(v)("view_fieldname")
                                                ' Same And-before-Or grouping as the parent-stage
                                                ' test.
                                                If UCase(tempDefault).Contains("NOTE") AndAlso SectsSelected("SECT_B_NOTES") Or SectsSelected("SECT_B") Or SectsSelected("SECT_RX") Or (UCase(tempDefault).Contains("NOTE") AndAlso SectsSelected("SECT_RX_NOTES")) Then
                                                    tempCOLTI = PrimVIEW.Tables(0).Rows(v)("fieldtitle") & ""
                                                    GetPBPData(PrimVIEW, tempColScr, 0, tempCOLTI, CurrentCase, locrptorder, locgrporder, prnheadrflg, newHeadrStr, RptCollection, v, tempDefault)
                                                End If
                                            End If
                                            PrevPrimScr = Trim(PrimVIEW.Tables(0).Rows(v)("screenname") & "")
                                        Catch ex As Exception
                                            ' An error on one field shows its message and abandons
                                            ' only the remaining fields of this data row; the next
                                            ' data row starts the view loop again.
                                            Share.MsgBox(ex.Message)
                                            Exit For
                                        End Try

                                    Next v
                                Next trow
                                secBData = Nothing
                                PrimData = Nothing
                                PrimVIEW = Nothing
                            End If
                        Catch ex As Exception
                            ' A failure while building or running the queries is reported, and the
                            ' pass continues to the exit check below, so a notes field still moves
                            ' on to its next category.
                            Share.MsgBox(ex.Message)
                        End Try

                        ' With no category list this ends the loop after one pass; the notes cases
                        ' repeat with their next category. An emptied list counts as Nothing here
                        ' because VB compares an empty string equal to Nothing.
                        If SectBCatStr = Nothing Then Exit Do

                    Loop
                Catch ex As Exception
                    Share.MsgBox(ex.Message)
                    SectBCatStr = Nothing
                End Try

            Next trow2

        Next trow1


    End Sub


End Module
