' Fills the "plandata" sheet of a BPT Excel workbook with contract, plan, segment, organization,
' region and service-area values, driving Excel through COM automation. OpenExcelApp creates the
' shared Excel objects gObjExcel and gObjWbook, and PopulateBPTData then writes through gObjWsheet
' and gObjRange before saving, closing and quitting. PopulateBPTData calls GetBPTHPMSData first
' and only opens Excel when that returns True. The values it writes come from the private BPT
' fields, which PopulateBPTData reads but never assigns. PopulateBPTData reports its outcome as a
' marker string wrapped in "!@#$%" rather than by raising errors.
Partial Module basBPT
    ''' <summary>
    ''' Private values written into the plandata sheet; ESRD-SNP workbooks receive only the first
    ''' six of these plus the service areas.
    ''' </summary>
    Dim BPTContractNumber As String
    Dim BPTPlanID As String
    Dim BPTSegmentID As String
    Dim BPTContractYear As String
    Dim BPTOrgName As String
    Dim BPTOrgType As String
    Dim BPTPlanName As String
    Dim BPTPlanType As String
    Dim BPTSNP As String
    Dim BPTMAPDFlag As String
    Dim BPTRegion As String
    ''' <summary>
    ''' One county code per element, written top-down into column E starting at the row constant
    ''' that matches the BPT type.
    ''' </summary>
    Dim BPTServiceAreas() As String

    Public BidContract As String
    Public BidPlan As String
    Public BidSegment As String
    Public BidPlanName As String
    Public BidOrgName As String
    Public BidPlanType As String
    Public BidPlanTypeDesc As String
    Public BidPartD As String
    Public BidPartDType As String
    Public BidEnrolleeType As String
    Public BidSNPType As String
    Public BidSNPTypeYN As String
    Public BidMARegion As String
    Public BidPDRegion As String
    Public BidWarnMsg As String
    ''' <summary>
    ''' Declared with upper bound 5, so it holds six elements, indexes 0 through 5.
    ''' </summary>
    Public BidOptSupDescrip(5) As String
    Public BidOptSuppCount As Integer
    Public BidExcludedDrugs As String
    Public BidNoCostPreICL As String
    Public BidCostICLGap As String
    Public BidNoCostCat As String
    Public BidVBIDIndicator_PartC As String
    Public BidVBIDIndicator_PartD As String
    Public BidSSMIndicator As String
    Public BidPartDModelIndicator As String
    Private Const Err_ExcelNotFound = 429   ' Excel not installed error


    Public gObjRange2

    Const PLANDATA_COL_B = 2
    Const PLANDATA_COL_E = 5
    ''' <summary>
    ''' First plandata row for county codes in MA and MSA workbooks; ESRD-SNP workbooks use the next
    ''' constant instead.
    ''' </summary>
    Const PLANDATA_ROW_START_COUNTY_CODE = 14
    Const ESRDSNP_PLANDATA_ROW_START_COUNTY_CODE = 9
    Const MA_BPT_VALIDATE_WORKSHEET = "MA Base"
    Const MSA_BPT_VALIDATE_WORKSHEET = "MSA Base"
    Const PD_BPT_VALIDATE_WORKSHEET = "Drug Plan Base Financials"
    Const ESRDSNP_BPT_VALIDATE_WORKSHEET = "Enrollment"
    Const PD_BPT_VALIDATE_WORKSHEET_COVERAGE = "Alternative Coverage"
    Const PD_BPT_VALIDATE_WORKSHEET_SCRIPT = "Script Projection"

    Const PD_BPT_MC_PARTD_MC_ICL = "4,430"

    ''' <summary>
    ''' Starts a hidden Excel instance and, when the path names an existing file, opens it into
    ''' gObjWbook. It returns True even when no workbook was opened because the path was empty or
    ''' absent, which is why PopulateBPTData checks the file before calling it. With UseSecurity
    ''' set, macros are force-disabled before opening.
    ''' </summary>
    Public Function OpenExcelApp(BPTFile As String, UseSecurity As Boolean, openfrom As String) As Boolean
        OpenExcelApp = False

        On Error GoTo ErrHandler
        gObjExcel = New Microsoft.Office.Interop.Excel.ApplicationClass
        ' Errors from the display and security property settings are ignored; only creating Excel
        ' and opening the workbook branch to the handler.
        On Error Resume Next
        Err.Clear()
        ' Comparing a String with Nothing treats Nothing as an empty string, so this is a
        ' non-empty-path test.
        If BPTFile <> Nothing And My.Computer.FileSystem.FileExists(BPTFile) Then
            gObjExcel.DisplayAlerts = False
            gObjExcel.ScreenUpdating = False
            gObjExcel.Visible = False
            If (UseSecurity = True) Then
                gObjExcel.AutomationSecurity = Microsoft.Office.Core.MsoAutomationSecurity.msoAutomationSecurityForceDisable
            End If
            On Error GoTo ErrHandler
            gObjWbook = gObjExcel.Workbooks.Open(BPTFile)
        End If
        OpenExcelApp = True
        Exit Function

ErrHandler:
        ' The "VALID" caller gets the error appended to BidErrorMsg for later display, while every
        ' other caller sees a message box immediately.
        If openfrom = "VALID" Then
            BidErrorMsg = BidErrorMsg & "The Excel file " & BPTFile & " could not be opened.  " & vbNewLine & "(Excel 2007 or later must be installed and the BPT spreadsheet cannot be open by another user or be an invalid format)." & vbNewLine & "Error:" & Err.Description & vbNewLine
        Else
            If Err.Number = Err_ExcelNotFound Then
                Share.MsgBox("Please note that you do not have Excel installed on this computer so the BPT spreadsheets will not be created/prepopulated with your contract, plan and service area information." & vbNewLine & vbNewLine & "Error:" & Err.Description & " (" & Err.Number & ")")
            ElseIf Err.Number = 32792 Then  ' Regional Settings Error
                Share.MsgBox("Please note that there was a problem opening Excel on this computer. The regional settings must be English (United States) for the BPT Excel files to be created/prepopulated." & vbNewLine & vbNewLine)
            Else
                Share.MsgBox("Please note that there was a problem opening Excel on this computer, so the BPT spreadsheet will not be created/prepopulated with your contract, plan and service area information." & vbNewLine & vbNewLine & "Error:" & Err.Description & " (" & Err.Number & ")")
            End If
        End If
        OpenExcelApp = False
        ' Quitting here keeps a failed open from leaving an invisible Excel process running.
        If gObjExcel Is Nothing = False Then
            gObjExcel.Quit()
        End If
        gObjExcel = Nothing
        Exit Function
    End Function

    ''' <summary>
    ''' Returns one marker string: BADERROR (file missing), NO_HPMS_DATA, EXCELERROR,
    ''' INVALIDWORKBOOK, SUCCESSFUL or ERROR.
    ''' </summary>
    Private Function PopulateBPTData(ByVal inBPTFile As String, ByVal inQID As String, ByVal inBPT_Type As String) As String

        Dim i As Integer
        Dim DebugMsg As String


        On Error GoTo ErrHandler

        ' Check if BPT File (Excel Spreadsheet) exists. If not, get out immediately and
        ' return error to caller
        If My.Computer.FileSystem.FileExists(inBPTFile) = False Then
            Beep()
            ' inQID is sliced by position: characters 1-5 give the contract, 6-8 the plan and 9-11
            ' the segment, and Val strips leading zeros, so "H1234001002" reports plan 001,
            ' segment 2.
            Share.MsgBox("The " & inBPTFile & " BPT for Contract Number " & Mid(inQID, 1, 5) & ", Plan " & Mid(inQID, 6, 3) & ", Segment " & Trim(CStr(Val(Mid(inQID, 9, 3)))) & " does not exist.  The BPT will not be pre-populated.")
            PopulateBPTData = "!@#$%BADERROR!@#$%"
            Exit Function
        End If

        ' Open Excel Application if it isn't already open

        Dim HPMSGetStatus As Boolean = GetBPTHPMSData(inQID, inBPT_Type)

        If HPMSGetStatus = True Then
            ' From here on, errors jump to errHandler1 instead of the general handler.
            On Error GoTo errHandler1
            ' Despite its name, this holds the trimmed workbook path.
            Dim BPT_Type As String = Trim(inBPTFile)
            ' check if spreadsheet is valid and it has a plandata worksheet
            If OpenExcelApp(BPT_Type, False, "PREPOP") = False Then
                Beep()
                PopulateBPTData = "!@#$%EXCELERROR!@#$%"
                Exit Function
            End If
            Dim PlanWS As Integer = 0
            Dim InfoWS As Integer
            Dim r As Integer
            Dim ws_cnt As Integer = gObjWbook.Worksheets.Count
            For i = 1 To ws_cnt
                ' Sheet names are matched trimmed and lower-cased; if two sheets match, the later
                ' index wins.
                If Trim(LCase(gObjWbook.Worksheets(i).Name) & Nothing) = "bpt information" Then
                    InfoWS = i
                End If
                If Trim(LCase(gObjWbook.Worksheets(i).Name) & Nothing) = "plandata" Then
                    PlanWS = i
                End If
            Next
            ' If plandata sheet not found, give user a message and exit
            If PlanWS = 0 Then
                Beep()
                Share.MsgBox("The " & inBPTFile & " BPT for Contract Number " & Mid(inQID, 1, 5) & ", Plan " & Mid(inQID, 6, 3) & ", Segment " & Trim(CStr(Val(Mid(inQID, 9, 3)))) & " is invalid.  The BPT will not be pre-populated.")
                PopulateBPTData = "!@#$%INVALIDWORKBOOK!@#$%"
                gObjWbook = Nothing
                If gObjExcel Is Nothing = False Then
                    gObjExcel.Quit()
                End If
                gObjExcel = Nothing
                Exit Function
            End If

            ' set worksheet to plandata and populate information
            gObjWsheet = gObjWbook.Worksheets(PlanWS)
            gObjRange = gObjWsheet.Range("E1")
            gObjRange.Value = "new"
            gObjRange = gObjWsheet.Range("B2")
            gObjRange.Value = BPTContractNumber
            gObjRange = gObjWsheet.Range("B3")
            gObjRange.Value = BPTPlanID
            gObjRange = gObjWsheet.Range("B4")
            gObjRange.Value = BPTSegmentID
            gObjRange = gObjWsheet.Range("B5")
            gObjRange.Value = BPTContractYear
            gObjRange = gObjWsheet.Range("B6")
            gObjRange.Value = BPTOrgName
            gObjRange = gObjWsheet.Range("B7")
            gObjRange.Value = BPTOrgType
            ' ESRD-SNP workbooks stop after B7; every other type also gets name, plan type, SNP
            ' and the MA-PD flag, with B11 left untouched.
            If inBPT_Type <> "ESRD-SNP" Then
                gObjRange = gObjWsheet.Range("B8")
                gObjRange.Value = BPTPlanName
                gObjRange = gObjWsheet.Range("B9")
                gObjRange.Value = BPTPlanType
                gObjRange = gObjWsheet.Range("B10")
                gObjRange.Value = BPTSNP
                gObjRange = gObjWsheet.Range("B12")
                gObjRange.Value = BPTMAPDFlag
            End If
            ' The region cell differs by type: B13 for PD and B14 for MA or MSA, while ESRD-SNP
            ' gets no region.
            If inBPT_Type = "PD" Then
                gObjRange = gObjWsheet.Range("B13")
                gObjRange.Value = BPTRegion
            ElseIf inBPT_Type = "MA" Or inBPT_Type = "MSA" Then
                gObjRange = gObjWsheet.Range("B14")
                gObjRange.Value = BPTRegion
            End If

            If inBPT_Type = "MA" Or inBPT_Type = "MSA" Then
                r = PLANDATA_ROW_START_COUNTY_CODE
                ' Each service area goes one row lower in column E, so three MA areas fill E14,
                ' E15 and E16; column B14 holds the region in the same row.
                For i = LBound(BPTServiceAreas) To UBound(BPTServiceAreas)
                    gObjRange = gObjWsheet.Range("E" & Trim(Str(r)))
                    gObjRange.Value = Trim(BPTServiceAreas(i))
                    r = r + 1
                Next
            ElseIf inBPT_Type = "ESRD-SNP" Then
                ' ESRD-SNP starts at row 9, so three areas fill E9 through E11.
                r = ESRDSNP_PLANDATA_ROW_START_COUNTY_CODE
                For i = LBound(BPTServiceAreas) To UBound(BPTServiceAreas)
                    gObjRange = gObjWsheet.Range("E" & Trim(Str(r)))
                    gObjRange.Value = Trim(BPTServiceAreas(i))
                    r = r + 1
                Next
            End If

            ' InfoWS stays 0 when there is no "bpt information" sheet, in which case the flag in
            ' B4 is skipped.
            If InfoWS <> 0 Then
                gObjWsheet = gObjWbook.Worksheets(InfoWS)
                gObjRange = gObjWsheet.Range("B4")
                gObjRange.Value = "True"
            End If
            gObjExcel.DisplayAlerts = False
            gObjExcel.ScreenUpdating = False
            ' After saving, the workbook is marked saved and closed with SaveChanges False so
            ' Excel raises no prompt before Quit.
            gObjWbook.Save()
            gObjWbook.Saved = True
            gObjWbook.Close(False)
            gObjRange = Nothing
            gObjWsheet = Nothing
            gObjWbook = Nothing
            If gObjExcel Is Nothing = False Then
                gObjExcel.Quit()
            End If
            gObjExcel = Nothing
            PopulateBPTData = "!@#$%SUCCESSFUL!@#$%"
        Else
            PopulateBPTData = "!@#$%NO_HPMS_DATA!@#$%"
        End If
        Exit Function

ErrHandler:
        ' Cleanup runs with errors suppressed so a failing Quit cannot re-enter this handler.
        On Error Resume Next
        gObjWbook = Nothing
        If gObjExcel Is Nothing = False Then
            gObjExcel.Quit()
        End If
        gObjExcel = Nothing
        Share.MsgBox("An error occurred in PopulateBPTData.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " & Err.Description & " (" & Err.Number & ")" & vbNewLine & vbNewLine & "Debug Message =" & DebugMsg)
        PopulateBPTData = "!@#$%ERROR!@#$%"
        Exit Function
errHandler1:
        ' Execution continues at the statement after the one that raised the error, so a failed
        ' cell write does not stop the remaining writes or the save.
        Resume Next
        On Error Resume Next
        gObjWbook = Nothing
        If gObjExcel Is Nothing = False Then
            gObjExcel.Quit()
        End If
        gObjExcel = Nothing
        Share.MsgBox("An error has occurred trying to access Excel.  Please see your System Administrator for assistance." & vbNewLine & vbNewLine & "Error:" & Err.Description & " (" & Err.Number & ")" & vbNewLine & vbNewLine & "Location: " & DebugMsg)
        PopulateBPTData = "!@#$%EXCELERROR!@#$%"
        Exit Function

        gObjWbook = Nothing
        If gObjExcel Is Nothing = False Then
            gObjExcel.Quit()
        End If
        gObjExcel = Nothing
        PopulateBPTData = "!@#$%NOTSAVED!@#$%"
    End Function


End Module
