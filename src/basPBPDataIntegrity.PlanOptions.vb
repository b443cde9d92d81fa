' Builds one plan's option values as a Collection keyed by column name, with one entry for each
' column of the shared PlanOptions table. Each value comes from the table row that matches the
' plan's type, unless the plan's EGWP, Part D, network, segment or contract flags force it to 1 or
' 2. GetandLoad_PlanOptions reads a plan by qid, fills a clsPlan with it and the joined
' drug-benefit flag, and passes it to LoadPlanOptions. LoadPlanOptions also stores the result on
' the plan's PlanOptions property. PlanOptions.zDataTable must already be loaded, keyed on plan
' type, before either function runs. Both functions return Nothing instead of raising when nothing
' is found or an error occurs.
Imports Softrams.AccessHelper
Partial Module basPBPDataIntegrity
#Region "Product Options"
    ''' <summary>
    ''' Returns the option collection for locPlanData and also assigns it to
    ''' locPlanData.PlanOptions. It returns Nothing, and leaves PlanOptions untouched, when PlanType
    ''' is empty, when the type has no options row, or when any step fails.
    ''' </summary>
    Public Function LoadPlanOptions(ByVal locPlanData As clsPlan) As Collection
        ' Each Add uses the column name as its key, so adding the same key twice raises an error
        ' and sends control to Err_Handler.
        Dim ValueCollection As New Collection
        Dim i As Integer
        Dim rowCurrentPlanOption As DataRow

        On Error GoTo Err_Handler

        ' Every early exit returns Nothing unless a later line replaces this value.
        LoadPlanOptions = Nothing

        rowCurrentPlanOption = Nothing


        ' Rows.Find takes one value for each primary-key column, so this single-element array
        ' matches a table whose primary key is only the plan type.
        Dim strKeys(0 To 0) As String
        ' An empty PlanType skips the lookup entirely and returns Nothing.
        If locPlanData.PlanType <> vbNullString Then
            strKeys(0) = locPlanData.PlanType
            ' Find raises an error if zDataTable has no primary key, which lands in Err_Handler.
            rowCurrentPlanOption = PlanOptions.zDataTable.Rows.Find(strKeys)

            If rowCurrentPlanOption Is Nothing Then
                ' A plan type with no row in the options table returns Nothing and leaves the
                ' plan's PlanOptions as it was.
                LoadPlanOptions = Nothing
                Exit Function
            Else
                ' Each column is tested against one ElseIf chain, and the first matching test
                ' wins. Most branches add exactly one entry named after the column. SECTION_B19 is
                ' handed to SetB19Status together with the collection.
                For i = 0 To PlanOptions.zDataTable.Columns.Count - 1
                    ' EGWP is compared as text, so only the exact string "1" takes this branch.
                    If locPlanData.EGWP = "1" Then
                        ' InStr returns the position of PlanType inside the list. For example,
                        ' "19" is found at position 5 of ";18;19;29;30;", which is greater than 0.
                        If InStr(";18;19;29;30;", locPlanData.PlanType) > 0 Then
                            ' These are substring matches, so names such as SECTION_B19 or
                            ' SECTION_C_OON are also forced to 2 here. SetB19Status is never
                            ' called for these plan types.
                            If InStr(UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)), "SECTION_B") > 0 _
                            Or InStr(UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)), "SECTION_C") > 0 _
                            Or InStr(UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)), "SECTION_D") > 0 _
                            Or InStr(UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)), "SECTION_RX") > 0 Then
                                ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                            ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "REQUIRE_PD_BPT" Then
                                ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                            ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "PLAN_SEGMENTS" Then
                                ' Only SegmentID "0" gives 2. Any other text, including an empty
                                ' string, gives 1.
                                If locPlanData.SegmentID = "0" Then
                                    ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                Else
                                    ValueCollection.Add(1, PlanOptions.zDataTable.Columns(i).ColumnName)
                                End If
                            Else
                                ValueCollection.Add(rowCurrentPlanOption(i), PlanOptions.zDataTable.Columns(i).ColumnName)
                            End If
                        Else
                            ' In this branch SECTION_RX is matched as a substring. The other
                            ' branches only match the exact name SECTION_RX.
                            If locPlanData.PartD_YN = "1" Then
                                If InStr(UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)), "SECTION_RX") > 0 Then
                                    ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "REQUIRE_PD_BPT" Then
                                    ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                ElseIf (locPlanData.PlanType = "09" Or locPlanData.PlanType = "40" Or locPlanData.PlanType = "08") And UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_C_OON" Then
                                    If locPlanData.NetworkFlag = "1" Or locPlanData.NetworkFlag = "3" Then
                                        ValueCollection.Add(1, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    Else
                                        ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    End If
                                ElseIf (locPlanData.PlanType = "18" Or locPlanData.PlanType = "19") And UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_B15" Then
                                    ' Contract_PartD_Flag "2" gives 2 for SECTION_B15, and any
                                    ' other flag gives 1.
                                    If locPlanData.Contract_PartD_Flag = "2" Then
                                        ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    Else
                                        ValueCollection.Add(1, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    End If
                                ElseIf (locPlanData.PlanType = "18" Or locPlanData.PlanType = "19") And UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_B20" Then
                                    ' Only type 18 with Contract_PartD_Flag "2" gets 1. Type 19
                                    ' with the same flag gets 2.
                                    If locPlanData.Contract_PartD_Flag = "2" And locPlanData.PlanType = "18" Then
                                        ValueCollection.Add(1, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    Else
                                        ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    End If
                                ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "PLAN_SEGMENTS" Then
                                    If locPlanData.SegmentID = "0" Then
                                        ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    Else
                                        ValueCollection.Add(1, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    End If
                                ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_C_VT_US" And locPlanData.NetworkFlag = "1" Then
                                    ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "REQUIRE_MA_BPT" Then
                                    ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "REQUIRE_BPT" Then
                                    ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_B19" Then 'Can show if we provide options
                                    ' No Add happens on this line, so the SECTION_B19 entry exists
                                    ' only if SetB19Status adds it to the collection it is given.
                                    SetB19Status(locPlanData.VBID_Indicator, rowCurrentPlanOption(i), ValueCollection)
                                ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "REQUIRE_MSA_BPT" Then
                                    ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                Else
                                    ValueCollection.Add(rowCurrentPlanOption(i), PlanOptions.zDataTable.Columns(i).ColumnName)
                                End If
                            Else
                                ' Part D is not "1" here, so the drug columns are decided below by
                                ' the row's PARTD_OPTION field instead of always being forced.
                                If (locPlanData.PlanType = "09" Or locPlanData.PlanType = "40" Or locPlanData.PlanType = "08") And UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_C_OON" Then
                                    If locPlanData.NetworkFlag = "1" Or locPlanData.NetworkFlag = "3" Then
                                        ValueCollection.Add(1, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    Else
                                        ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    End If
                                ElseIf (locPlanData.PlanType = "18" Or locPlanData.PlanType = "19") And UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_B15" Then
                                    If locPlanData.Contract_PartD_Flag = "2" Then
                                        ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    Else
                                        ValueCollection.Add(1, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    End If
                                ElseIf (locPlanData.PlanType = "18" Or locPlanData.PlanType = "19") And UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_B20" Then
                                    If locPlanData.Contract_PartD_Flag = "2" And locPlanData.PlanType = "18" Then
                                        ValueCollection.Add(1, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    Else
                                        ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    End If
                                ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "PLAN_SEGMENTS" Then
                                    If locPlanData.SegmentID = "0" Then
                                        ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    Else
                                        ValueCollection.Add(1, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    End If
                                ElseIf (UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_RX" Or UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "REQUIRE_PD_BPT") And Trim(rowCurrentPlanOption("PARTD_OPTION") & vbNullString) = "1" Then
                                    If locPlanData.PartD_YN = "2" Then
                                        ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    Else
                                        ValueCollection.Add(1, PlanOptions.zDataTable.Columns(i).ColumnName)
                                    End If
                                ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_C_VT_US" And locPlanData.NetworkFlag = "1" Then
                                    ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "REQUIRE_MA_BPT" Then
                                    ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "REQUIRE_BPT" Then
                                    ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_B19" Then 'Can show if we provide options
                                    SetB19Status(locPlanData.VBID_Indicator, rowCurrentPlanOption(i), ValueCollection)
                                ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "REQUIRE_MSA_BPT" Then
                                    ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                                Else
                                    ValueCollection.Add(rowCurrentPlanOption(i), PlanOptions.zDataTable.Columns(i).ColumnName)
                                End If
                            End If
                        End If
                    Else
                        ' Outside EGWP plans, REQUIRE_MA_BPT, REQUIRE_BPT and REQUIRE_MSA_BPT are
                        ' not forced, so they keep the row's values.
                        If (locPlanData.PlanType = "09" Or locPlanData.PlanType = "40" Or locPlanData.PlanType = "08") And UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_C_OON" Then
                            If locPlanData.NetworkFlag = "1" Or locPlanData.NetworkFlag = "3" Then
                                ValueCollection.Add(1, PlanOptions.zDataTable.Columns(i).ColumnName)
                            Else
                                ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                            End If
                        ElseIf (locPlanData.PlanType = "18" Or locPlanData.PlanType = "19") And UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_B15" Then
                            If locPlanData.Contract_PartD_Flag = "2" Then
                                ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                            Else
                                ValueCollection.Add(1, PlanOptions.zDataTable.Columns(i).ColumnName)
                            End If
                        ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_B19" Then
                            SetB19Status(locPlanData.VBID_Indicator, rowCurrentPlanOption(i), ValueCollection)
                        ElseIf (locPlanData.PlanType = "18" Or locPlanData.PlanType = "19") And UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_B20" Then
                            If locPlanData.Contract_PartD_Flag = "2" And locPlanData.PlanType = "18" Then
                                ValueCollection.Add(1, PlanOptions.zDataTable.Columns(i).ColumnName)
                            Else
                                ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                            End If
                        ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "PLAN_SEGMENTS" Then
                            If locPlanData.SegmentID = "0" Then
                                ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                            Else
                                ValueCollection.Add(1, PlanOptions.zDataTable.Columns(i).ColumnName)
                            End If
                        ElseIf (locPlanData.PlanType = "48" Or locPlanData.PlanType = "49") And UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "REQUIRE_PD_BPT" Then
                            ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                        ElseIf (UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_RX" Or UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "REQUIRE_PD_BPT") And Trim(rowCurrentPlanOption("PARTD_OPTION") & vbNullString) = "1" Then
                            If locPlanData.PartD_YN = "2" Then '9/20/2022 Get Drug and B19 newly shared from the contract's part D plan 1/25/2023
                                ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                            Else
                                ValueCollection.Add(1, PlanOptions.zDataTable.Columns(i).ColumnName)
                            End If
                        ElseIf UCase(Trim(PlanOptions.zDataTable.Columns(i).ColumnName)) = "SECTION_C_VT_US" And locPlanData.NetworkFlag = "1" Then
                            ValueCollection.Add(2, PlanOptions.zDataTable.Columns(i).ColumnName)
                        Else
                            ' The raw field is stored as it is, which may be DBNull if the column
                            ' is empty.
                            ValueCollection.Add(rowCurrentPlanOption(i), PlanOptions.zDataTable.Columns(i).ColumnName)
                        End If
                    End If
                Next i
            End If
            ' This runs only after every column has been added. An error partway through leaves
            ' the plan's existing PlanOptions in place.
            locPlanData.PlanOptions = ValueCollection
            LoadPlanOptions = ValueCollection
        End If

        ' This clears only the local variable. The collection stays reachable through
        ' locPlanData.PlanOptions and the return value.
        ValueCollection = Nothing

        Exit Function

' Reached on any runtime error in the lookup or the loop, such as a missing primary key or a
' duplicate collection key.
Err_Handler:
        If ShowErrors = True Then
            ' Any further error while showing the message is ignored, so the function still exits
            ' returning Nothing.
            On Error Resume Next
            Share.MsgBox("An error has occurred in LoadPlanOptions.  Please contact your System Administrator for assistance." & vbCrLf & vbCrLf & _
                   "Error:" & Err.Description & " (" & CStr(Err.Number) & ")")
        Else
            On Error Resume Next
        End If
        ValueCollection = Nothing
        ' A failed load never returns a partial collection.
        LoadPlanOptions = Nothing
        Exit Function
    End Function

    ''' <summary>
    ''' Loads one plan by qid and returns its option collection. It returns Nothing when there is no
    ''' matching row or on any error.
    ''' </summary>
    Public Function GetandLoad_PlanOptions(ByVal qid As String) As Collection
        Dim rs As DataSet = Nothing
        Dim FlatDCollection As Collection = Nothing

        On Error GoTo Err_Handler
        ' Single quotes in qid are doubled so that the value stays inside the SQL string literal.
        ' The join has no outer form, so a qid that has no PBPMRX row returns no rows.
        rs = Transaction.OpenRecordset("Select a.*, b.mrx_drug_ben_yn FROM PBP a, PBPMRX b WHERE a.qid=b.qid and a.qid = '" & Replace(qid, "'", "''") & "'", PBPDataConn, Nothing)
        ' The query result is read from a table named "BASE" inside the returned DataSet.
        If rs.Tables("BASE").Rows.Count > 0 Then
            With rs.Tables("BASE").Rows(0)
                ' Only the first matching row is used, even if the join returns several.
                Dim locPlanInfo As clsPlan = New clsPlan(rs.Tables("BASE").Rows(0))
                ' PartD_YN is set from the joined drug-benefit column, which steers the Part D
                ' branches in LoadPlanOptions.
                locPlanInfo.PartD_YN = Trim(.Item("mrx_drug_ben_yn") & vbNullString)

                ' The plan object is local, so the returned collection is the caller's only handle
                ' on these options.
                FlatDCollection = LoadPlanOptions(locPlanInfo)
            End With
        Else
        End If
        rs.Dispose()

        ' Still Nothing when the query returned no rows.
        Return FlatDCollection

Err_Handler:
        ' Unlike LoadPlanOptions, errors here are never shown to the user. The caller only sees
        ' Nothing.
        Return Nothing
    End Function

#End Region

End Module
