' Builds a Collection of clsDataRpt report lines for every QID in the argument's prn_qids array,
' running inside a BackgroundWorker. For each QID it adds a header line and a "Requested By" line,
' then loads that QID's pbp row. GeneratePlanHeader and ProcessSections append further lines to
' the same collection and receive the shared OrderID and ScreenID counters. When section A is
' selected, service-area rows are loaded first and passed to ProcessSections. The finished
' collection is stored in reportcollection and also returned.
Option Explicit On

Imports System.ComponentModel

Partial Module basPBPDataReport
    Const MAXRPTLEN As Integer = 110
    Const MAXNOTELEN As Integer = 110

    Private pubWhichReportStr As String    'which report does the user want (longer desc)
    Private CurrentCase As String
    Private prnheadrflg As Boolean
    Private newHeadrStr As String
    Public reportcollection As Collection
    Private OrderID As Integer
    Private ScreenID As Integer

    Public Function GeneratePBPDataReports(ByVal n As clsDataReportArgs, ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs) As Collection
        Dim reptcoll As Collection = Nothing
        Dim histctr As Integer, rtnctr As Integer
        Dim datarp As clsDataRpt = Nothing
        Dim resflds As DataSet = Nothing
        Dim Sect3Flds As DataSet = Nothing
        Dim addtblStr As String = Nothing
        Dim CurrentQID As String = Nothing

        On Error GoTo SubError

        pubWhichReportStr = "DATA REPORT"
        reptcoll = New Collection
        ' Each line is added under the key CStr(OrderID), and Collection.Add raises an error on a
        ' duplicate key, so numbering restarts here and every added line takes a fresh value.
        OrderID = 0
        ScreenID = 0

        For histctr = LBound(n.prn_qids) To UBound(n.prn_qids)
            ' Cancellation is checked only before each QID. A cancelled run still reaches the end,
            ' so the partial collection is stored and returned.
            If worker.CancellationPending Then
                e.Cancel = True
                Exit For
            Else
                CurrentQID = n.prn_qids(histctr)
                OrderID = OrderID + 1
                datarp = New clsDataRpt
                ' The QID is sliced by position: characters 1-5 are the contract, 6-8 the plan,
                ' and the rest the segment. For example, "H1234001002" gives "H1234", "001" and "
                ' 2", because Str$ prefixes a space to positive numbers.
                datarp.Hnumber = Mid$(CurrentQID, 1, 5)
                datarp.PlanID = Mid$(CurrentQID, 6, 3)
                datarp.SegmentID = Str$(Val(Mid$(CurrentQID, 9)))
                datarp.ScreenID = ScreenID
                datarp.OrderID = OrderID
                datarp.ReptHeadr = PrintJustify(Trim$(pubWhichReportStr) & " FOR Contract  " & Mid$(CurrentQID, 1, 5) & ", PLAN " & Mid$(CurrentQID, 6, 3) & ", SEGMENT " & Val(Trim$(Mid$(CurrentQID, 9))), 30)
                datarp.ReptTitle = "Module:  "
                datarp.ReptData = "PBP"
                reptcoll.Add(datarp, CStr(datarp.OrderID))
                datarp = Nothing

                OrderID = OrderID + 1
                datarp = New clsDataRpt
                datarp.Hnumber = Mid$(CurrentQID, 1, 5)
                datarp.PlanID = Mid$(CurrentQID, 6, 3)
                datarp.SegmentID = Str$(Val(Mid$(CurrentQID, 9)))
                datarp.ScreenID = ScreenID
                datarp.OrderID = OrderID
                datarp.ReptHeadr = Nothing
                datarp.ReptTitle = "Requested By:  "
                datarp.ReptData = basPBPShare.CurrentUser

                reptcoll.Add(datarp, CStr(datarp.OrderID))
                datarp = Nothing

                'open selected fields recordset
                resflds = Nothing
                ' Single quotes in the QID are doubled so they stay inside the SQL string literal.
                resflds = Transaction.OpenRecordset("SELECT * FROM pbp WHERE QID = '" & Replace(CurrentQID, "'", "''") & "'", basPBPShare.PBPDataConn, Nothing)

                ' loop through all records of resflds recordset  - there will only be one record per QID
                For rtnctr = 0 To If(resflds Is Nothing, 0, resflds.Tables("BASE").Rows.Count) - 1
                    With resflds.Tables("BASE").Rows(rtnctr)
                        CurrentCase = .Item("qid") & ""

                        GeneratePlanHeader(resflds, CurrentQID, OrderID, ScreenID, reptcoll, rtnctr)
                        If n.SectsSelected("SECT_A") Then

                            'check if item 1 is 29 or 31
                            If .Item("pbp_a_plan_type") = "29" Or .Item("pbp_a_plan_type") = "31" Then
                                addtblStr = "SELECT pbp_a_service_area" &
                                            " FROM pbpregions" &
                                            " WHERE pbp_a_squish_id = '" & Replace(Trim$(CurrentCase), "'", "''") & "'" &
                                            " ORDER BY 1"

                            Else
                                addtblStr = "SELECT pbp_a_service_area, pbp_a_county_name, pbp_a_state_Code" &
                                                " FROM plan_areas" &
                                                " WHERE pbp_a_squish_id = '" & Replace(Trim$(CurrentCase), "'", "''") & "'" &
                                                " ORDER BY 3, 2 "
                            End If
                            ' Sect3Flds is assigned only here, so ProcessSections receives Nothing
                            ' when section A is not selected.
                            Sect3Flds = Transaction.OpenRecordset(addtblStr, basPBPShare.PBPPlansConn, Nothing)
                        End If
                        ' loop through each section
                        ProcessSections(CurrentQID, n.SectsSelected, Sect3Flds, OrderID, ScreenID, n.SelectedBSubCats, prnheadrflg, newHeadrStr, reptcoll, worker, e)

                        ' The dispose is guarded by the same condition that opened the recordset.
                        If n.SectsSelected("SECT_A") Then
                            If Sect3Flds Is Nothing Then
                            Else
                                Sect3Flds.Dispose()
                            End If
                        End If
                    End With
                Next rtnctr
                resflds.Dispose()
            End If
        Next histctr

        reportcollection = reptcoll
        GeneratePBPDataReports = reptcoll
        Exit Function

' If ShowErrors is off, Resume Next continues after the failing statement. If it is on, the
' message is shown, the open recordsets are disposed, and the function returns Nothing without
' updating reportcollection.
SubError:
        If ShowErrors Then
            Share.MsgBox("An error has occurred in sub GeneratePBPDataReports.  Please see your System Administrator." & vbCrLf & "Error:" & Err.Description & " (" & Trim$(Str$(Err.Number)) & ")")
        Else
            Resume Next
        End If
        If Sect3Flds Is Nothing Then
        Else
            Sect3Flds.Dispose()
        End If

        If resflds Is Nothing Then
            Exit Function
        Else
            resflds.Dispose()
        End If

        Exit Function
    End Function

End Module
