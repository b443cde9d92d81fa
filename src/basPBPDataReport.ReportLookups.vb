Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports System.Data.SqlClient

Partial Module basPBPDataReport
#Region "Other"

    ''' <summary>
    ''' Returns True to leave the variable out of the report. Any field that matches no rule below
    ''' falls through and returns False, so it is kept.
    ''' </summary>
    Private Function ExcludeVarFromReport(ByVal locfld As String, ByVal inStepUpFlag As Boolean, ByRef SectsSelected As Collection, ByRef locSelectBSubcats() As Boolean, ByRef locrecset As DataSet, ByVal CurrentRow As Integer) As Boolean
        On Error GoTo L1

        'Intent: Return whether or not var should be included in report based on sections selected and data stored in print screen table

        'Input:
        '   locfld: Fieldname of data variable 
        '   inStepUpFlag: True when report is run for Part D subform in Step-Up view
        '   SectsSelected: collection of all sections selected
        '   locSelectBSubcats: Array of which Section B Subs are selected
        '   locrecset: print screens recordset (recordset for current screen)
        '   CurrentRow: record number of current screens' CBR record, indicating which record has been selected for review.


        Dim locret As Boolean = False

        ''-----Steps that make sure that the report only includes the screens selected
        'If user both selected d and turned off prints for section, exclude variables from this screen
        If locrecset.Tables("BASE").Rows(CurrentRow)("PREVENTPRINT") = True Then
            ' The screen's PREVENTPRINT flag overrides every section choice, so the check for
            ' status fields and data fields can come after it.
            Return True
        End If

        'checks to be sure that the screen status is selected
        If InStr(locfld, "STATUS_") = 1 Then        'is a status field
            If locfld = "STATUS_A" And SectsSelected.Item("SECT_A") = False Then
                Return True
            ElseIf InStr(locfld, "STATUS_B") = 1 And SectsSelected.Item("SECT_B") = False Then
                Return True
            ElseIf locfld = "STATUS_C" And SectsSelected.Item("SECT_C") = False Then
                Return True
            ElseIf locfld = "STATUS_D" And SectsSelected.Item("SECT_D") = False Then
                Return True
            ElseIf locfld = "STATUS_RX" And SectsSelected.Item("SECT_RX") = False Then
                Return True
            ElseIf InStr(locfld, "STATUS_B") = 1 Then
                If SectsSelected.Item("SECT_B") = True Then
                    ' Subsection number x maps to locSelectBSubcats(x - 1). For example, STATUS_B7
                    ' is checked against index 6.
                    For x = 1 To 20
                        If InStr(locfld, "STATUS_B" & Trim(Str(x))) = 1 And locSelectBSubcats(x - 1) = False Then
                            Return True
                        End If
                    Next
                Else
                    Return True
                End If
            End If
        Else
            ' A field counts as a notes field if "_NOTE" appears anywhere in its name, in any
            ' case.
            Dim blnNotesScreen As Boolean = UCase(locfld).Contains("_NOTE")
            If UCase(locfld).StartsWith("PBP_A_") Then
                ' A field is kept if it is a notes field and the section's notes are selected, or
                ' a data field and the section is selected. Any other field is excluded.
                If Not (blnNotesScreen AndAlso SectsSelected.Item("SECT_A_NOTES")) AndAlso Not (Not blnNotesScreen AndAlso SectsSelected.Item("SECT_A")) Then Return True
            ElseIf UCase(locfld).StartsWith("PBP_B") Or UCase(locfld).StartsWith("MRX_B_") Then
                ' In Step-Up view, Section B variables follow the Section D and Section D notes
                ' choices instead of the Section B ones.
                If inStepUpFlag = False Then
                    If Not (blnNotesScreen AndAlso SectsSelected.Item("SECT_B_NOTES")) AndAlso Not (Not blnNotesScreen AndAlso SectsSelected.Item("SECT_B")) Then Return True
                Else
                    If Not (blnNotesScreen AndAlso SectsSelected.Item("SECT_D_NOTES")) AndAlso Not (Not blnNotesScreen AndAlso SectsSelected.Item("SECT_D")) Then Return True
                End If

            ElseIf UCase(locfld).StartsWith("PBP_C_") Then
                If Not (blnNotesScreen AndAlso SectsSelected.Item("SECT_C_NOTES")) AndAlso Not (Not blnNotesScreen AndAlso SectsSelected.Item("SECT_C")) Then Return True
            ElseIf UCase(locfld).StartsWith("PBP_D_") Then
                If Not (blnNotesScreen AndAlso SectsSelected.Item("SECT_D_NOTES")) AndAlso Not (Not blnNotesScreen AndAlso SectsSelected.Item("SECT_D")) Then Return True
            ElseIf UCase(locfld).StartsWith("MRX_") AndAlso InStr(locfld, "MRX_B_") <= 0 Then
                If Not (blnNotesScreen AndAlso SectsSelected.Item("SECT_RX_NOTES")) AndAlso Not (Not blnNotesScreen AndAlso SectsSelected.Item("SECT_RX")) Then Return True
            End If

        End If

        Exit Function
' When the message is shown, the function ends and returns False, so the variable is kept.
' Otherwise execution resumes after the failing statement.
L1:
        If ShowErrors = True Then
            MsgBox("An error has occurred in ExcludeVarFromReport in PBPDataReport.  Please see your System Administrator." & vbNewLine & _
                "Error: " & Err.Description & ", #" & Trim(Str(Err.Number)))
        Else
            Resume Next
        End If

    End Function
    ''' <summary>
    ''' Returns True when the screen goes in the report and sets tstr to its heading. A tierNum of
    ''' 99 means no tier label is added.
    ''' </summary>
    Private Function GetScreenName(ByRef tstr As String, ByVal locRecSet As DataSet, ByRef locrptorder As Integer, ByVal locSelectBSubcats() As Boolean, ByVal SectsSelected As Collection, ByVal CurrentRow As Integer, ByVal GroupNum As Integer, Optional ByVal tierNum As Integer = 99) As Boolean
        On Error GoTo L5

        'Intent: Return whether current row/screen should be included in report or not based on screens selected.  
        '           If screen is a data entry screen, instruct function calling it
        '           to create variable subtitle template. Next function will replace contents of subtitle template with variable subtitles for screen

        'Input: tstr: inited for each screen and contains an empty Varsubtitle template for a screen. Will be full of variable subtitles if sub adds a template

        Dim locret As Boolean = False
        Dim templt As String = vbNullString

        ' Clears tstr first so that an excluded screen leaves an empty heading.
        tstr = vbNullString
        GetScreenName = False

        Dim locstr As String, tstrTmp As String
        ' Appending vbNullString turns a DBNull screensetname into an empty string before Trim.
        Dim screenSetName As String = Trim(locRecSet.Tables("BASE").Rows(CurrentRow)("screensetname") & vbNullString)

        Select Case screenSetName
            Case "WKSHTA"
                If SectsSelected.Item("SECT_A") = True Or SectsSelected.Item("SECT_A_NOTES") = True Then
                    templt = "SECTION A:  "
                    GetScreenName = True
                End If

            Case "WKSHTC"
                If SectsSelected.Item("SECT_C") = True Or SectsSelected.Item("SECT_C_NOTES") Then
                    templt = "SECTION C:  "
                    GetScreenName = True
                End If

            Case "SCNSETD"

                If SectsSelected.Item("SECT_D") = True Or SectsSelected.Item("SECT_D_NOTES") Then
                    templt = "SECTION D:  "
                    GetScreenName = True
                End If
            Case "MRXSS000"
                If SectsSelected.Item("SECT_RX") = True Or SectsSelected.Item("SECT_RX_NOTES") Then
                    templt = "SECTION RX:  "
                    GetScreenName = True
                End If

            Case Else
                If InStr(screenSetName, "STEP") > 0 Then
                    If SectsSelected.Item("SECT_D") = True Or SectsSelected.Item("SECT_D_NOTES") = True Then
                        templt = "STEP-UP:  "
                        GetScreenName = True
                    End If
                    'must be something in Section B
                ElseIf InStr(screenSetName, "WKSHTB") > 0 Then
                    templt = "SECTION B:  "
                    If SectsSelected.Item("SECT_B") = True Or SectsSelected.Item("SECT_B_NOTES") = True Then
                        'Check whether specific subsection is selected
                        'If subsection is selected and current screen is in that subsection, set flag to show screen and...

                        For x = 1 To 19
                            If screenSetName = "WKSHTB" & Trim(Str(x)) Then
                                If locSelectBSubcats(x - 1) = True Then
                                    GetScreenName = True
                                    Exit For
                                End If
                            End If
                        Next
                        If GetScreenName = False Then
                            If screenSetName = "WKSHTB20" Then
                                If locSelectBSubcats(19) = True Then GetScreenName = True
                            End If
                        End If
                    End If

                ElseIf screenSetName.Contains("VBID") Then
                    ' VBID screen sets are included whatever Section B choices were made.
                    templt = "SECTION B:  "
                    GetScreenName = True
                Else
                    ' Screen sets not recognised above are always included, with no section
                    ' prefix.
                    GetScreenName = True
                End If
        End Select

        'Intent: If screen set for inclusion in report, check printscreen flag. If flag is false, do not include screen (but check subform).
        '       If flag is true, determine screen title (variable subtitle template) for screen.
        '       Because multiple screens have same screen name, there may be (sometimes) screen verbiage specific to particular data entry
        '       screen. If verbiage exists (stored in screentitle field) and differs from base title for screen (in recordset screen
        '       id table, MRXSS000), then append screen specific verbiage to base title. Also adds Tier # to both titles,
        '       if this report is being run for an auto-tier module.
        '       Also checks whether screen is shown multiple times for a given group/line item, tier, etc.
        If GetScreenName = True Then
            locstr = Trim(locRecSet.Tables("BASE").Rows(CurrentRow)("screentitle") & vbNullString)
            tstrTmp = locstr
            If InStr(screenSetName, "STEP") > 0 Then
                'templt only,and need to add package/tier to it.
                tstr = templt & Trim(tstrTmp)
            Else
                ' Here locstr becomes the package and tier label. For example, GroupNum 2 and
                ' tierNum 3 give "Package #2/Tier #3".
                If InStr(locstr, "VBID") > 0 Or (screenSetName.Contains("VBID") AndAlso locRecSet.Tables("BASE").Rows(CurrentRow).Item("screenname") <> "rxvbid") Then
                    tstrTmp = locstr
                    If GroupNum <> 0 Then locstr = "Package #" & GroupNum
                    If tierNum <> 99 Then locstr = locstr & "/Tier #" & tierNum
                    ' This is a substring test against the semicolon-delimited list. Clearing
                    ' locstr leaves these screens with only their title.
                    If ";b19a;b19a2;b19b;".Contains(locRecSet.Tables("BASE").Rows(CurrentRow).Item("screenname")) Then locstr = Nothing
                Else
                    ' And binds tighter than Or, so the " Model" exclusion applies only to the "
                    ' Tier" test.
                    If InStr(tstrTmp, " Tier") > 0 And InStr(tstrTmp, " Model") = 0 Or InStr(tstrTmp, " Location Supply ") > 0 _
                            Or InStr(tstrTmp, " Copayment and Coinsurance") > 0 Or InStr(tstrTmp, " Daily Copayment Amount") > 0 _
                            Or InStr(tstrTmp, "Medicare-Medicaid Copayment") > 0 Then
                        If InStr(tstrTmp, "Non-Extended") = 0 Then
                            ' Replaces the text before the first hyphen. For example, "Cost Share
                            ' Tier - Copayment" with GroupNum 2 becomes "Tier #2 - Copayment".
                            tstrTmp = "Tier #" & Trim(Str(GroupNum)) & " - " & Mid(tstrTmp, InStr(tstrTmp, "-") + 2)
                        Else
                            tstrTmp = "Tier #" & Trim(Str(GroupNum)) & " - " & tstrTmp
                        End If
                        locstr = tstrTmp
                    Else
                        If InStr(tstrTmp, "- Groups -") > 0 Then
                            ' "- Groups -" is 10 characters, so +11 also skips the space after it.
                            ' For example, "Dental - Groups - Visits" with GroupNum 3 becomes
                            ' "Dental - Group #3 - Visits".
                            tstrTmp = Mid(tstrTmp, 1, InStr(tstrTmp, "- Groups -") - 1) & "- Group #" & Trim(Str(GroupNum)) & " - " & Mid(tstrTmp, InStr(tstrTmp, "- Groups -") + 11)
                            locstr = tstrTmp
                        End If
                    End If
                End If
                ' A suffix is added only when locstr differs from the title. Rewritten tier and
                ' group titles set locstr equal to the title, so they are not repeated.
                If Trim(locstr) <> vbNullString And Not Trim(tstrTmp) = Trim(locstr) Then
                    tstr = templt & Trim(tstrTmp) & ": " & locstr
                Else
                    tstr = templt & Trim(tstrTmp)
                End If
            End If

            ' Counts only the screens that are included.
            locrptorder = locrptorder + 1
        End If

        Exit Function

' After the message is shown, the screen is reported as excluded with an empty heading.
L5:
        If ShowErrors = True Then
            MsgBox("An error has occurred in GetScreenNameNEW in PBPDataReport.  Please see your System Administrator." & vbNewLine & _
                "Error: " & Err.Description & ", #" & Trim(Str(Err.Number)))
        Else
            Resume Next
        End If
        GetScreenName = False
        tstr = vbNullString

    End Function

    Private Function GetReportPickListCategoryDescription(ByRef inFieldname As String, ByRef sListCategoryID As String) As String
        On Error GoTo L0

        Dim X As Integer
        Dim locret As String = Nothing

        Dim locRecSet As DataSet
        ' Single quotes are doubled so the values stay inside the SQL string literals. The NMC
        ' title is used when NMC_DISPLAY is set.
        locRecSet = Transaction.OpenRecordset( _
            "SELECT PICKLIST_LOOKUP.CATEGORY_ID, IIF( PICKLIST_LOOKUP.NMC_DISPLAY, MASTER_PICKLIST.NMC_CATEGORY_TITLE, MASTER_PICKLIST.CATEGORY_TITLE) AS CATEGORY_TITLE " & _
            "FROM PICKLIST_LOOKUP, MASTER_PICKLIST WHERE fieldname='" & Replace(inFieldname & vbNullString, "'", "''") & "' and PICKLIST_LOOKUP.CATEGORY_ID = '" & Replace(sListCategoryID & vbNullString, "'", "''") & "' AND MASTER_PICKLIST.CATEGORY_ID = PICKLIST_LOOKUP.CATEGORY_ID " & _
            "ORDER BY MASTER_PICKLIST.SORT_ORDER", _
            PBPDictConn, Nothing)

        ' Each row overwrites the last, so the row with the highest SORT_ORDER wins. With no rows
        ' the result is Nothing. The format is "CATEGORY_ID:CATEGORY_TITLE".
        For X = 0 To locRecSet.Tables("BASE").Rows.Count - 1
            locret = locRecSet.Tables("BASE").Rows(X)("category_id") & ":" & locRecSet.Tables("BASE").Rows(X)("category_title")
        Next

        locRecSet.Dispose()
        Return locret

' After the message is shown, the function returns Nothing.
L0:
        If ShowErrors = True Then
            MsgBox("An error has occurred in GetReportPickListCategoryDescription in PBPDataReport.  Please see your System Administrator." & vbNewLine & _
                "Error: " & Err.Description & ", #" & Trim(Str(Err.Number)))
        Else
            Resume Next
        End If

        GetReportPickListCategoryDescription = Nothing

    End Function
#End Region

End Module
