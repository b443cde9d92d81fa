' Checks a BPT Excel workbook against the plan values held in the module's shared Bid variables,
' collecting readable error and warning lines instead of stopping at the first problem. The file
' is looked up in the configured upload folder or the startup folder, opened through OpenExcelApp
' into the shared gObjExcel and gObjWbook, and its sheets are located by name. The version label
' and finalization flag are checked first. Then inBPT_Type selects one of three cell layouts to
' compare: MA and MSA, ESRD-SNP, or PD. gObjWsheet and gObjRange serve as a cursor that moves
' across sheets and cells, and BidPlanOptions points at the caller's option collection for the
' length of the call. Excel is closed and quit at the normal end and in every error handler.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.FileIO.FileSystem

Partial Module basBPT
	
    ''' <summary>
    ''' This function performs some checks in the BPT XLS file.
    ''' </summary>
    Public Function ValidateBPTData(inBPTFile As String, inQID As String, inBPT_Type As String, ByVal UploadPlanOptions As Collection) As Boolean
        '******************************************************************************
        '* Description
        '******************************************************************************
        '*   validates BPT data to confirm that key fields are in correct location
        '******************************************************************************
        Dim i As Integer
        ' Each index below holds the 1-based position of a sheet that the loop further down found
        ' by name, and zero means no sheet matched. PDBPTWsheetIndex is used by every plan type
        ' and is the only sheet the run cannot continue without.
        Dim PDBPTWsheetIndex As Integer        'This is the Drug Plan BPT Runtime sheet location
        Dim PDBPTCoverageWsheetIndex As Integer
        Dim PDBPTScriptWsheetIndex As Integer
        Dim PDOptSupWsheetIndex As Integer             'This is the OSB Runtime sheet location
        Dim BPTInfoWsheetIndex As Integer
        Dim BPT_Path As String = Nothing
        ' lWbkCompare builds one warning block at a time. Each finished block is added to both
        ' lBPTFileErr and lBatchMsg, so these warnings reach BidErrorMsg and BidWarnMsg alike,
        ' while plain errors reach only BidErrorMsg.
        Dim lWbkCompare As String
        Dim lBPTFileErr As String
        Dim lBatchMsg As String
        Dim lCellValue As String
        Dim ErrString As String

        ' The result starts False and every early exit leaves it that way; only the normal end of
        ' the function sets it to True.
        ValidateBPTData = False

        ' BidPlanOptions is module-level, and pointing it at the caller's collection lets the PD
        ' enrollee check look up inQID's options. Only the normal end clears it again, and the
        ' error exits leave the reference in place.
        BidPlanOptions = Nothing
        BidPlanOptions = UploadPlanOptions

        ' Until Excel is opened, any runtime error jumps to Cleanup, which shows a message box and
        ' returns False.
        On Error GoTo Cleanup
        ' Appending "" turns a Nothing setting into an empty string before Trim, so an unset or
        ' blank UploadPath falls back to the application's startup folder.
        If Trim(My.Settings.UploadPath & "") <> vbNullString Then
            BPT_Path = Share.QualifyPath(My.Settings.UploadPath)
        Else
            BPT_Path = Share.QualifyPath(Application.StartupPath)
        End If
        ' The qualified folder is joined to inBPTFile by plain concatenation, both here and when
        ' opening. A missing file adds an E1 (a) line to BidErrorMsg and returns False before
        ' Excel is started.
        If Not My.Computer.FileSystem.FileExists(BPT_Path & inBPTFile) Then
            Beep()
            lBPTFileErr = "ERROR E1_" & inBPT_Type & " (a): " & BPT_Path & inBPTFile & " " & inBPT_Type & " BPT File does not exist.  " & vbNewLine
            BidErrorMsg = BidErrorMsg & lBPTFileErr
            ValidateBPTData = False
            Exit Function
        End If


        ' From here until the close step, any runtime error lands in Cleanup1. That includes
        ' errors from a cell read or from the option lookup in the PD branch. Text already
        ' gathered in lBPTFileErr and lBatchMsg is not added to the shared messages on that path.
        On Error GoTo Cleanup1
        ' The sheet loop below reads the shared gObjWbook, so a True result from OpenExcelApp must
        ' leave that workbook available. A False result adds an E1 (b) line and returns False.
        If Not OpenExcelApp(Trim(BPT_Path & inBPTFile & ""), False, "VALID") Then
            Beep()
            lBPTFileErr = "ERROR E1_" & inBPT_Type & "(b): " & "Invalid " & inBPT_Type & " BPT File.  Problems occurred opening the " & inBPTFile & " BPT in Excel." & vbNewLine
            BidErrorMsg = BidErrorMsg & lBPTFileErr
            ValidateBPTData = False
            Exit Function
        End If

        'Check worksheet locations. If none of the worksheets can be found, BPT should not be accepted.
        PDBPTWsheetIndex = 0
        BPTInfoWsheetIndex = 0
        PDOptSupWsheetIndex = 0
        PDBPTCoverageWsheetIndex = 0
        PDBPTScriptWsheetIndex = 0

        ' Sheet names are compared after Trim. The info and optional sheets also ignore case, but
        ' the type-specific names must equal their constants exactly. When two sheets pass the
        ' same test, the later one wins because the index is simply overwritten. The info and
        ' optional tests are separate Ifs, while the ElseIf chain lets one sheet fill at most one
        ' type-specific index.
        For i = 1 To gObjWbook.Worksheets.Count
            If Trim(LCase(gObjWbook.Worksheets(i).Name)) = "bpt information" Then
                BPTInfoWsheetIndex = i
            End If
            'use 'or' because some states do not update the BPT Information, and have the validation worksheet called "OPT SUPPL"
            If Trim(LCase(gObjWbook.Worksheets(i).Name)) = "optional supplemental" Or Trim(LCase(gObjWbook.Worksheets(i).Name)) = "opt suppl" Then
                PDOptSupWsheetIndex = i
            End If
            'PDBPTWsheetIndex (Drug Plan worksheet validation) - check to make sure that the Runtime worksheet is available on BPT
            If inBPT_Type = "PD" And Trim(gObjWbook.Worksheets(i).Name) = PD_BPT_VALIDATE_WORKSHEET Then
                PDBPTWsheetIndex = i
            ElseIf inBPT_Type = "PD" And Trim(gObjWbook.Worksheets(i).Name) = PD_BPT_VALIDATE_WORKSHEET_COVERAGE Then
                PDBPTCoverageWsheetIndex = i
            ElseIf inBPT_Type = "PD" And Trim(gObjWbook.Worksheets(i).Name) = PD_BPT_VALIDATE_WORKSHEET_SCRIPT Then
                PDBPTScriptWsheetIndex = i
                '(MA_PD worksheet validation)
            ElseIf inBPT_Type = "MA" And Trim(gObjWbook.Worksheets(i).Name) = MA_BPT_VALIDATE_WORKSHEET Then
                PDBPTWsheetIndex = i
                '(MSA worksheet validation)
            ElseIf inBPT_Type = "MSA" And Trim(gObjWbook.Worksheets(i).Name) = MSA_BPT_VALIDATE_WORKSHEET Then
                PDBPTWsheetIndex = i
                '(Special Needs Plan worksheet validation)
            ElseIf inBPT_Type = "ESRD-SNP" And Trim(gObjWbook.Worksheets(i).Name) = ESRDSNP_BPT_VALIDATE_WORKSHEET Then
                PDBPTWsheetIndex = i
            End If
        Next

        ' Only the main type sheet is required; a missing info, optional, coverage or script sheet
        ' just skips its checks later. An inBPT_Type other than "PD", "MA", "MSA" or "ESRD-SNP"
        ' matches no sheet, so it also ends here. The message wording is chosen by type, and the
        ' last wording is the one used for "MA".
        If PDBPTWsheetIndex = 0 Then  'Note:  If one of the worksheets is found then move on to check worksheet version and check each field
            Beep()
            'Add Drug Plan (or MA or MSA or Special Needs Plan) BPT Runtime sheet does not exist Message to Bid Error Message
            If inBPT_Type = "PD" Then
                lBPTFileErr = "ERROR E1_" & inBPT_Type & "(c): " & "Invalid " & inBPT_Type & " BPT File.  The " & inBPT_Type & " Drug Plan Base Financials Worksheet did not exist in the " & inBPTFile & " BPT Spreadsheet.  " & vbNewLine
            ElseIf inBPT_Type = "MSA" Then
                lBPTFileErr = "ERROR E1_" & inBPT_Type & "(c): " & "Invalid " & inBPT_Type & " BPT File.  The " & inBPT_Type & " MSA Base Worksheet did not exist in the " & inBPTFile & " BPT Spreadsheet.  " & vbNewLine
            ElseIf inBPT_Type = "ESRD-SNP" Then
                lBPTFileErr = "ERROR E1_" & inBPT_Type & "(c): " & "Invalid " & inBPT_Type & " BPT File.  The " & inBPT_Type & " Enrollment Worksheet did not exist in the " & inBPTFile & " BPT Spreadsheet.  " & vbNewLine
            Else
                lBPTFileErr = "ERROR E1_" & inBPT_Type & "(c): " & "Invalid " & inBPT_Type & " BPT File.  The " & inBPT_Type & " MA Base Worksheet did not exist in the " & inBPTFile & " BPT Spreadsheet.  " & vbNewLine
            End If
            BidErrorMsg = BidErrorMsg & lBPTFileErr

            ' This exit drops the shared workbook reference and quits the Excel instance before
            ' returning False.
            gObjWbook = Nothing
            If Not gObjExcel Is Nothing Then
                gObjExcel.Quit()
            End If
            gObjExcel = Nothing
            ValidateBPTData = False
            Exit Function
        End If

        ' Under Option Strict Off a nonzero Integer counts as True. Zero has already returned
        ' above, so this block always runs.
        If PDBPTWsheetIndex Then
            gObjWsheet = gObjWbook.Worksheets(PDBPTWsheetIndex)
            'Check the BPT label here and make sure the correct Marketing Year and Version is used
            If inBPT_Type = "MA" Then
                gObjRange = gObjWsheet.Range("Q3")
            ElseIf inBPT_Type = "PD" Then
                gObjRange = gObjWsheet.Range("N3")
            ElseIf inBPT_Type = "MSA" Then
                gObjRange = gObjWsheet.Range("P3")
            ElseIf inBPT_Type = "ESRD-SNP" Then
                gObjRange = gObjWsheet.Range("C1")
            End If

            ' The label is upper-cased and tested four ways, and any failing test adds an E15 line
            ' while the run goes on. It fails when it contains "BETA" and the user is not
            ' "devuser" (the literal InStr("2022.T1", ".B") is 0, so that term is always true). It
            ' also fails when it lacks "2022", when a non-ESRD label lacks the type code, or when
            ' an ESRD-SNP label lacks "ESRD". Example: "PD BPT 2022" passes for type "PD".
            If ((InStr(UCase(Trim(gObjRange.Value & "")), "BETA") > 0) And (InStr("2022.T1", ".B") = 0) And (CurrentUser <> "devuser")) Or (InStr(UCase(Trim(gObjRange.Value & "")), "2022") = 0) Or ((InStr(UCase(Trim(gObjRange.Value & "")), inBPT_Type) = 0) And (inBPT_Type <> "ESRD-SNP")) Or (InStr(UCase(Trim(gObjRange.Value & "")), "ESRD") = 0 And inBPT_Type = "ESRD-SNP") Then
                lBPTFileErr = "ERROR E15_" & inBPT_Type & "(e): " & "Invalid " & inBPT_Type & " BPT File (" & inBPTFile & ") Version. " & vbNewLine
                BidErrorMsg = BidErrorMsg & lBPTFileErr
                ' Setting False here does not stop the run. The later checks still execute, and
                ' the normal end still returns True.
                ValidateBPTData = False
            End If
        End If

        ' B5 on the information sheet must read "true" in any letter case after trimming. A
        ' Boolean TRUE cell converts to the string "True" under Option Strict Off and so passes.
        ' Both branches build the same E1 (d) text, and the check is skipped when the info sheet
        ' is absent.
        If BPTInfoWsheetIndex Then
            gObjWsheet = gObjWbook.Worksheets(BPTInfoWsheetIndex)
            gObjRange = gObjWsheet.Range("B5")
            If LCase(Trim(gObjRange.Value)) <> "true" Then
                Beep()
                If inBPT_Type = "PD" Then
                    lBPTFileErr = "ERROR E1_" & inBPT_Type & "(d): " & "Invalid " & inBPT_Type & " BPT File (" & inBPTFile & ").  The BPT has not been finalized.  " & vbNewLine
                Else
                    lBPTFileErr = "ERROR E1_" & inBPT_Type & "(d): " & "Invalid " & inBPT_Type & " BPT File (" & inBPTFile & ").  The BPT has not been finalized.  " & vbNewLine
                End If
                BidErrorMsg = BidErrorMsg & lBPTFileErr
                ValidateBPTData = False
            End If
        End If

        ' From here the return value only records whether the checks ran to completion. The
        ' outcome of each check is the text appended to BidErrorMsg and BidWarnMsg at the end.
        ValidateBPTData = False

        ' Concatenating onto Nothing behaves like concatenating onto an empty string, so every
        ' check below can append without a first-use case.
        lBPTFileErr = Nothing
        lWbkCompare = Nothing
        lBatchMsg = ""

        ' PDBPTWsheetIndex is known to be nonzero here, so the main type sheet is always read
        ' first. The branches below move gObjWsheet to other sheets as they go.
        gObjWsheet = gObjWbook.Worksheets(PDBPTWsheetIndex)

        ' MA and MSA share the header checks in columns D and G, and MA alone adds the G8 to Q7
        ' checks. ESRD-SNP has its own shorter layout. The final Else can only be reached by "PD",
        ' since any other type has already returned.
        If inBPT_Type = "MA" Or inBPT_Type = "MSA" Then
            ' The contract check trims only the cell and compares the two strings exactly, so
            ' letter case counts.
            gObjRange = gObjWsheet.Range("D5")
            'Check Prefix of contract number
            If Trim(gObjRange.Value) <> BidContract Then
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E3_" & inBPT_Type & ": " & "Invalid Contract Number.  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Contract Number, Cell D5 = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Contract Number = " & BidContract
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If

            ' Both plan IDs are padded with zeros and cut to their last three characters. A
            ' numeric cell 5 becomes "005" and matches a BidPlan of "5" or "005". The cell is not
            ' trimmed first, so surrounding spaces stay inside those three characters.
            gObjRange = gObjWsheet.Range("D6")
            'Check for the current plan id
            If Right("000" & gObjRange.Value, 3) <> Right("000" & BidPlan, 3) Then
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E4_" & inBPT_Type & ": " & "Invalid Plan ID.  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Plan ID, Cell D6 = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Plan ID = " & BidPlan
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If

            ' Segments use the same three-character zero padding as plan IDs.
            gObjRange = gObjWsheet.Range("D7")
            If Right("000" & gObjRange.Value, 3) <> Right("000" & BidSegment, 3) Then
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E5_" & inBPT_Type & ": " & "Invalid Segment.  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Segment, Cell D7 = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Segment = " & BidSegment
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If

            ' Organization and plan name mismatches are warnings, so each block goes into both
            ' lBPTFileErr and lBatchMsg. These name comparisons are exact and case-sensitive,
            ' unlike the plan-type check below, which upper-cases both sides.
            gObjRange = gObjWsheet.Range("G5")
            If Trim(gObjRange.Value) <> BidOrgName Then
                lWbkCompare = ""
                lWbkCompare = lWbkCompare & vbNewLine & "WARNING E19_" & inBPT_Type & ": " & "Organization Name mismatch.  "
                lWbkCompare = lWbkCompare & vbNewLine & inBPT_Type & " Spreadsheet Organization Name, Cell G5 = " & Trim(gObjRange.Value)
                lWbkCompare = lWbkCompare & vbNewLine & "PBP Organization Name = " & BidOrgName
                lWbkCompare = lWbkCompare & vbNewLine & vbNewLine
                lBPTFileErr = lBPTFileErr & lWbkCompare
                lBatchMsg = lBatchMsg & lWbkCompare
            End If

            gObjRange = gObjWsheet.Range("G6")
            If Trim(gObjRange.Value) <> BidPlanName Then
                lWbkCompare = ""
                lWbkCompare = lWbkCompare & vbNewLine & "WARNING E20_" & inBPT_Type & ": " & "Plan Name mismatch.  "
                lWbkCompare = lWbkCompare & vbNewLine & inBPT_Type & " Spreadsheet Plan Name, Cell G6 = " & Trim(gObjRange.Value)
                lWbkCompare = lWbkCompare & vbNewLine & "PBP Plan Name = " & BidPlanName
                lWbkCompare = lWbkCompare & vbNewLine & vbNewLine
                lBPTFileErr = lBPTFileErr & lWbkCompare
                lBatchMsg = lBatchMsg & lWbkCompare
            End If

            gObjRange = gObjWsheet.Range("G7")
            If UCase(Trim(gObjRange.Value)) <> UCase(BidPlanTypeDesc) Then
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E7_" & inBPT_Type & ": " & "Invalid Plan Type.  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Plan Type, Cell G7 = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Plan Type Description Label = " & BidPlanTypeDesc
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If

            If inBPT_Type = "MA" Then
                ' The MA-only checks on G8, K5, K8 and O8 compare upper-cased, trimmed cell text
                ' with the matching Bid variable, so letter case never causes a mismatch there.
                gObjRange = gObjWsheet.Range("G8")
                If UCase(Trim(gObjRange.Value)) <> UCase(BidPartD) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E6_" & inBPT_Type & ": " & "Invalid Part D Indicator.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet MA-PD Indicator, Cell G8 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Part D Indicator = " & BidPartD
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("K5")
                If UCase(Trim(gObjRange.Value)) <> UCase(BidEnrolleeType) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E8_" & inBPT_Type & ": " & "Invalid Enrollee Type.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Enrollee Type, Cell K5 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Enrollee Type = " & BidEnrolleeType
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                ' K6 may hold "N/A" only when BidMARegion is "N/A"; otherwise it must equal
                ' BidMARegion padded to two digits. Only the Bid side is padded. Example:
                ' BidMARegion "3" requires "03", so a cell reading "3" is reported.
                gObjRange = gObjWsheet.Range("K6")
                If (Trim(gObjRange.Value) <> "N/A" And Trim(gObjRange.Value) <> Right("00" & BidMARegion, 2)) Or (Trim(gObjRange.Value) = "N/A" And BidMARegion <> "N/A") Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E10_" & inBPT_Type & ": " & "Invalid MA Region.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet MA Region, Cell K6 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP MA Region = " & BidMARegion
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("K8")
                If UCase(Trim(gObjRange.Value)) <> UCase(BidSNPTypeYN) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E9_" & inBPT_Type & ": " & "Invalid SNP Indicator.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet SNP Indicator, Cell K8 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP SNP Indicator = " & BidSNPTypeYN
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("O8")
                If UCase(Trim(gObjRange.Value)) <> UCase(BidSNPType) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E25_" & inBPT_Type & ": " & "Invalid SNP Type.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet SNP Type, Cell O8 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP SNP Type Indicator = " & BidSNPType
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                ' The Xor makes a blank cell count as "N". A cell of "" against "N" gives True Xor
                ' True, so there is no error. A cell of "Y" against "N" gives True Xor False,
                ' which is an error. Matching values give False Xor False. A blank cell against
                ' "Y" is still reported.
                gObjRange = gObjWsheet.Range("Q7")
                If (UCase(Trim(gObjRange.Value)) <> UCase(BidVBIDIndicator_PartC) Xor (Trim(gObjRange.Value) = "" And UCase(BidVBIDIndicator_PartC) = "N")) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E25_" & inBPT_Type & ": " & "Invalid VBID Indicator Part C.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet VBID Indicator, Cell Q7 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP VBID Indicator Part C = " & BidVBIDIndicator_PartC
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If
            End If

            If PDOptSupWsheetIndex > 0 Then
                gObjWsheet = gObjWbook.Worksheets(PDOptSupWsheetIndex)

                gObjRange = gObjWsheet.Range("C16")
                ' Descriptions are compared after trimming and lower-casing. Appending "" turns a
                ' Nothing array element into an empty string, so an empty C cell matches a missing
                ' description. Mismatches are labelled WARNING but go only into lBPTFileErr, not
                ' lBatchMsg.
                If LCase(Trim(gObjRange.value)) <> LCase(Trim(BidOptSupDescrip(0) & "")) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "WARNING E26_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits Description. PBP & BPT Opt Sup Package descriptions do not match. "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell C16 = " & Trim(gObjRange.value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package Description = " & Trim(BidOptSupDescrip(0))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("I16")
                ' Row n (1 to 5) must be nonzero when the package count is at least n, and every
                ' row must be zero when the count is zero. Example: with BidOptSuppCount 2, a zero
                ' in I16 or I17 is an error, while I18 may be zero or any amount. Val reads only
                ' leading digits, so text such as "$50" counts as zero.
                If (Val(Trim(gObjRange.value)) = 0 And BidOptSuppCount >= 1) Or (Val(Trim(gObjRange.value)) > 0 And BidOptSuppCount = 0) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E13_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits value.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell I16 = " & Trim(gObjRange.value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package count = " & Trim(Str(BidOptSuppCount))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("C17")
                If LCase(Trim(gObjRange.value)) <> LCase(Trim(BidOptSupDescrip(1) & "")) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "WARNING E26_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits Description. PBP & BPT Opt Sup Package descriptions do not match. "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell C17 = " & Trim(gObjRange.value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package Description = " & Trim(BidOptSupDescrip(1))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("I17")
                If (Val(Trim(gObjRange.Value)) = 0 And BidOptSuppCount >= 2) Or (Val(Trim(gObjRange.Value)) > 0 And BidOptSuppCount = 0) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E13_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits value.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell I17 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package count = " & Trim(Str(BidOptSuppCount))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("C18")
                If LCase(Trim(gObjRange.value)) <> LCase(Trim(BidOptSupDescrip(2) & "")) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "WARNING E26_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits Description. PBP & BPT Opt Sup Package descriptions do not match. "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell C18 = " & Trim(gObjRange.value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package Description = " & Trim(BidOptSupDescrip(2))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("I18")
                If (Val(Trim(gObjRange.Value)) = 0 And BidOptSuppCount >= 3) Or (Val(Trim(gObjRange.Value)) > 0 And BidOptSuppCount = 0) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E13_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits value.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell I18 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package count = " & Trim(Str(BidOptSuppCount))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("C19")
                If LCase(Trim(gObjRange.value)) <> LCase(Trim(BidOptSupDescrip(3) & "")) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "WARNING E26_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits Description. PBP & BPT Opt Sup Package descriptions do not match. "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell C19 = " & Trim(gObjRange.value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package Description = " & Trim(BidOptSupDescrip(3))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("I19")
                If (Val(Trim(gObjRange.Value)) = 0 And BidOptSuppCount >= 4) Or (Val(Trim(gObjRange.Value)) > 0 And BidOptSuppCount = 0) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E13_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits value.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell I19 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package count = " & Trim(Str(BidOptSuppCount))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("C20")
                If LCase(Trim(gObjRange.value)) <> LCase(Trim(BidOptSupDescrip(4) & "")) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "WARNING E26_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits Description. PBP & BPT Opt Sup Package descriptions do not match. "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell C20 = " & Trim(gObjRange.value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package Description = " & Trim(BidOptSupDescrip(4))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("I20")
                ' Without parentheses this still groups as (A And B) Or (C And D), because And
                ' binds tighter than Or in VB. Row 20 reports E14 instead of E13.
                If Val(Trim(gObjRange.Value)) = 0 And BidOptSuppCount >= 5 Or Val(Trim(gObjRange.Value)) > 0 And BidOptSuppCount = 0 Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E14_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits value.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell I20 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package count = " & Trim(Str(BidOptSuppCount))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If
            End If
        ElseIf inBPT_Type = "ESRD-SNP" Then
            ' The ESRD-SNP sheet uses the same D5 to D7 contract, plan and segment cells, but
            ' keeps the organization name in B8. It has no plan type, indicator or region checks.
            gObjRange = gObjWsheet.Range("D5")
            'Check Prefix of contract number
            If Trim(gObjRange.Value) <> BidContract Then
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E3_" & inBPT_Type & ": " & "Invalid Contract Number.  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Contract Number, Cell D5 = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Contract Number = " & BidContract
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If

            gObjRange = gObjWsheet.Range("D6")
            'Check for the current plan id
            If Right("000" & gObjRange.Value, 3) <> Right("000" & BidPlan, 3) Then
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E4_" & inBPT_Type & ": " & "Invalid Plan ID.  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Plan ID, Cell D6 = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Plan ID = " & BidPlan
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If

            gObjRange = gObjWsheet.Range("D7")
            If Right("000" & gObjRange.Value, 3) <> Right("000" & BidSegment, 3) Then
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E5_" & inBPT_Type & ": " & "Invalid Segment.  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Segment, Cell D7 = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Segment = " & BidSegment
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If

            gObjRange = gObjWsheet.Range("B8")
            If Trim(gObjRange.Value) <> BidOrgName Then
                lWbkCompare = ""
                lWbkCompare = lWbkCompare & vbNewLine & "WARNING E19_" & inBPT_Type & ": " & "Organization Name mismatch.  "
                lWbkCompare = lWbkCompare & vbNewLine & inBPT_Type & " Spreadsheet Organization Name, Cell B8 = " & Trim(gObjRange.Value)
                lWbkCompare = lWbkCompare & vbNewLine & "PBP Organization Name = " & BidOrgName
                lWbkCompare = lWbkCompare & vbNewLine & vbNewLine
                lBPTFileErr = lBPTFileErr & lWbkCompare
                lBatchMsg = lBatchMsg & lWbkCompare
            End If

            ' These optional supplemental rows follow the MA and MSA rules exactly, with the same
            ' row-to-index pairing and the same count thresholds.
            If PDOptSupWsheetIndex > 0 Then
                gObjWsheet = gObjWbook.Worksheets(PDOptSupWsheetIndex)

                gObjRange = gObjWsheet.Range("C16")
                If LCase(Trim(gObjRange.value)) <> LCase(Trim(BidOptSupDescrip(0) & "")) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "WARNING E26_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits Description. PBP & BPT Opt Sup Package descriptions do not match. "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell C16 = " & Trim(gObjRange.value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package Description = " & Trim(BidOptSupDescrip(0))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("I16")
                If Val(Trim(gObjRange.value)) = 0 And BidOptSuppCount >= 1 Or Val(Trim(gObjRange.value)) > 0 And BidOptSuppCount = 0 Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E13_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits value.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell I16 = " & Trim(gObjRange.value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package count = " & Trim(Str(BidOptSuppCount))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("C17")
                If LCase(Trim(gObjRange.value)) <> LCase(Trim(BidOptSupDescrip(1) & "")) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "WARNING E26_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits Description. PBP & BPT Opt Sup Package descriptions do not match. "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell C17 = " & Trim(gObjRange.value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package Description = " & Trim(BidOptSupDescrip(1))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("I17")
                If Val(Trim(gObjRange.Value)) = 0 And BidOptSuppCount >= 2 Or Val(Trim(gObjRange.Value)) > 0 And BidOptSuppCount = 0 Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E13_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits value.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell I17 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package count = " & Trim(Str(BidOptSuppCount))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("C18")
                If LCase(Trim(gObjRange.value)) <> LCase(Trim(BidOptSupDescrip(2) & "")) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "WARNING E26_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits Description. PBP & BPT Opt Sup Package descriptions do not match. "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell C18 = " & Trim(gObjRange.value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package Description = " & Trim(BidOptSupDescrip(2))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("I18")
                If Val(Trim(gObjRange.Value)) = 0 And BidOptSuppCount >= 3 Or Val(Trim(gObjRange.Value)) > 0 And BidOptSuppCount = 0 Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E13_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits value.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell I18 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package count = " & Trim(Str(BidOptSuppCount))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("C19")
                If LCase(Trim(gObjRange.value)) <> LCase(Trim(BidOptSupDescrip(3) & "")) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "WARNING E26_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits Description. PBP & BPT Opt Sup Package descriptions do not match. "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell C19 = " & Trim(gObjRange.value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package Description = " & Trim(BidOptSupDescrip(3))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("I19")
                If Val(Trim(gObjRange.Value)) = 0 And BidOptSuppCount >= 4 Or Val(Trim(gObjRange.Value)) > 0 And BidOptSuppCount = 0 Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E13_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits value.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell I19 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package count = " & Trim(Str(BidOptSuppCount))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("C20")
                If LCase(Trim(gObjRange.value)) <> LCase(Trim(BidOptSupDescrip(4) & "")) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "WARNING E26_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits Description. PBP & BPT Opt Sup Package descriptions do not match. "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell C20 = " & Trim(gObjRange.value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package Description = " & Trim(BidOptSupDescrip(4))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If

                gObjRange = gObjWsheet.Range("I20")
                If Val(Trim(gObjRange.Value)) = 0 And BidOptSuppCount >= 5 Or Val(Trim(gObjRange.Value)) > 0 And BidOptSuppCount = 0 Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E14_" & inBPT_Type & ": " & "Invalid Optional Supplemental Benefits value.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Cell I20 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Optional Supplemental Benefit Package count = " & Trim(Str(BidOptSuppCount))
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If
            End If
        Else
            'Check Prefix of contract number
            gObjRange = gObjWsheet.Range("D5")
            If Trim(gObjRange.Value) <> BidContract Then
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E3_" & inBPT_Type & ": " & "Invalid Contract Number.  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Contract Number, Cell D5 = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Contract Number = " & BidContract
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If

            ' Unlike the MA and MSA branch, the cell is trimmed before padding, so " 7 " compares
            ' as "007".
            gObjRange = gObjWsheet.Range("D6")
            'Check for the current plan id
            If Right("000" & Trim(gObjRange.Value), 3) <> Right("000" & BidPlan, 3) Then 'QC 95
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E4_" & inBPT_Type & ": " & "Invalid Plan ID.  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Plan ID, Cell D6 = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Plan ID = " & BidPlan
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If

            gObjRange = gObjWsheet.Range("D7")
            If Right("000" & Trim(gObjRange.Value), 3) <> Right("000" & BidSegment, 3) Then 'QC 95
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E5_" & inBPT_Type & ": " & "Invalid Segment.  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Segment, Cell D7 = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Segment = " & BidSegment
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If

            ' In this layout the plan and organization name mismatches carry codes E15 and E14.
            ' Like the other warnings, they are copied into lBatchMsg as well as lBPTFileErr.
            gObjRange = gObjWsheet.Range("I5")
            If Trim(gObjRange.Value) <> BidPlanName Then
                lWbkCompare = ""
                lWbkCompare = lWbkCompare & vbNewLine & "WARNING E15_" & inBPT_Type & ": " & "Plan Name mismatch.  "
                lWbkCompare = lWbkCompare & vbNewLine & inBPT_Type & " Spreadsheet Plan Name, Cell I5 = " & Trim(gObjRange.Value)
                lWbkCompare = lWbkCompare & vbNewLine & "PBP Plan Name = " & BidPlanName
                lWbkCompare = lWbkCompare & vbNewLine & vbNewLine
                lBPTFileErr = lBPTFileErr & lWbkCompare
                lBatchMsg = lBatchMsg & lWbkCompare
            End If

            gObjRange = gObjWsheet.Range("I6")
            If UCase(Trim(gObjRange.Value)) <> UCase(BidPlanTypeDesc) Then
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E7_" & inBPT_Type & ": " & "Invalid Plan Type.  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Plan Type, Cell I6 = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Plan Type Description Label = " & BidPlanTypeDesc
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If

            gObjRange = gObjWsheet.Range("F6")
            If Trim(gObjRange.Value) <> BidOrgName Then
                lWbkCompare = ""
                lWbkCompare = lWbkCompare & vbNewLine & "WARNING E14_" & inBPT_Type & ": " & "Organization Name mismatch.  "
                lWbkCompare = lWbkCompare & vbNewLine & inBPT_Type & " Spreadsheet Organization Name, Cell F6 = " & Trim(gObjRange.Value)
                lWbkCompare = lWbkCompare & vbNewLine & "PBP Organization Name = " & BidOrgName
                lWbkCompare = lWbkCompare & vbNewLine & vbNewLine
                lBPTFileErr = lBPTFileErr & lWbkCompare
                lBatchMsg = lBatchMsg & lWbkCompare
            End If

            gObjRange = gObjWsheet.Range("F7")
            If UCase(Trim(gObjRange.Value)) <> UCase(BidSNPTypeYN) Then
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E9_" & inBPT_Type & ": " & "Invalid SNP Indicator.  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet SNP Indicator, Cell F7 = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP SNP Indicator = " & BidSNPTypeYN
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If


            ' Region codes are compared by their last two characters after zero padding, so a cell
            ' value 5 and a BidPDRegion of "05" both become "05".
            gObjRange = gObjWsheet.Range("N5")                                         ' QC - 2019 - added line for CY2019 Baseline Region Codes
            If Right("00" & Trim(gObjRange.Value), 2) <> Right("00" & BidPDRegion, 2) Then
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E11_" & inBPT_Type & ": " & "Invalid PD Region.  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet PD Region, Cell N5  = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP PD Region = " & BidPDRegion
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If

            gObjRange = gObjWsheet.Range("I7")                                          ' QC - 2019 - added line for CY2019 Baseline Enrollee Type
            ' The enrollee type is checked only when inQID's entry in BidPlanOptions has a
            ' "section_a" value whose text equals 1, and Option Strict Off converts the string for
            ' that comparison. A key missing from the Collection raises an error, which goes to
            ' Cleanup1.
            If BidPlanOptions.Item(inQID)("section_a").ToString = 1 Then
                If UCase(Trim(gObjRange.Value)) <> UCase(BidEnrolleeType) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E8_" & inBPT_Type & ": " & "Invalid Enrollee Type.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Enrollee Type, Cell I7 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Enrollee Type = " & BidEnrolleeType
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If
            End If

            gObjRange = gObjWsheet.Range("L5")
            If (UCase(Trim(gObjRange.Value)) <> UCase(BidVBIDIndicator_PartD) Xor (Trim(gObjRange.Value) = "" And UCase(BidVBIDIndicator_PartD) = "N")) Then
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E25_" & inBPT_Type & ": " & "Invalid VBID Indicator Part D.  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet VBID Indicator, Cell L5 = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP VBID Indicator Part D = " & BidVBIDIndicator_PartD
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If

            ' The PMM cell follows the same rule as the VBID cells, where a blank cell is read as
            ' "N" through the Xor.
            gObjRange = gObjWsheet.Range("P5")
            If (UCase(Trim(gObjRange.Value)) <> UCase(BidPartDModelIndicator) Xor (Trim(gObjRange.Value) = "" And UCase(BidPartDModelIndicator) = "N")) Then
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E27_" & inBPT_Type & ": " & "Invalid Payment Modernization Model (PMM) Part D.  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet PMM, Cell P5 = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Part D Payment Modernization Demonstration Benefit = " & BidPartDModelIndicator
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If

            gObjRange = gObjWsheet.Range("P6")
            ' The two sides can never both be true, so the Xor acts as an Or. It reports an error
            ' when BidSSMIndicator is "Y" but the upper-cased cell is not "Y". It also reports one
            ' when the cell is "Y" and the indicator is "N" or empty. Any other indicator value
            ' alongside a "Y" cell passes.
            If ((UCase(Trim(gObjRange.Value)) <> "Y" And UCase(BidSSMIndicator) = "Y") Xor (Trim(gObjRange.Value) = "Y" And (UCase(BidSSMIndicator) = "N" Or BidSSMIndicator = vbNullString))) Then
                lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E28_" & inBPT_Type & ": " & "Invalid Part D Senior Savings Model Benefit (SMM).  "
                lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet SSM, Cell P6 = " & Trim(gObjRange.Value)
                lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Part D Senior Savings Model Benefit= " & BidSSMIndicator
                lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
            End If

            ' The drug type check runs only when BidPlanType is not "20", inQID does not start
            ' with "E" and its sixth character is not "8". An inQID shorter than six characters
            ' gives "" from Mid, which passes the last test.
            If BidPlanType <> "20" And Mid(inQID, 1, 1) <> "E" And Mid(inQID, 6, 1) <> "8" Then
                gObjRange = gObjWsheet.Range("N6")
                If UCase(Trim(gObjRange.Value)) <> UCase(BidPartDType) Then
                    lBPTFileErr = lBPTFileErr & vbNewLine & "ERROR E12_" & inBPT_Type & ": " & "Invalid Part D Drug Type.  "
                    lBPTFileErr = lBPTFileErr & vbNewLine & inBPT_Type & " Spreadsheet Part D Drug Type, Cell N6 = " & Trim(gObjRange.Value)
                    lBPTFileErr = lBPTFileErr & vbNewLine & "PBP Part D Drug Type = " & BidPartDType
                    lBPTFileErr = lBPTFileErr & vbNewLine & vbNewLine
                End If
            End If

            'Non-Part D covered Drugs - Validation Rule changed to WARNING as of 2012.Q1 (v. 6.0.1).
            If PDBPTCoverageWsheetIndex Then
                ' O21 is judged against BidExcludedDrugs. A value of "1" expects a nonzero amount,
                ' and any other value expects zero. Both failures are warnings, and the message
                ' says "No" only for "2", treating every other non-"1" value as blank.
                gObjWsheet = gObjWbook.Worksheets(PDBPTCoverageWsheetIndex)
                gObjRange = gObjWsheet.Range("O21")
                If BidExcludedDrugs <> "1" And Val(Trim(gObjRange.Value)) <> 0 Then 'Changes made to BPT 2011 with new value 2 for "No Part D Drugs, no PD 102" QC 1140
                    lWbkCompare = ""
                    lWbkCompare = lWbkCompare & vbNewLine & "WARNING E22_" & inBPT_Type & ": " & "Non-Part D covered Drugs must equal zero.  "
                    lWbkCompare = lWbkCompare & vbNewLine & inBPT_Type & " Spreadsheet Non-Part D covered Drugs, Cell O21 = " & Trim(gObjRange.Value)
                    If BidExcludedDrugs = "2" Then
                        lWbkCompare = lWbkCompare & vbNewLine & "PBP Excluded Drugs = No"
                    Else
                        lWbkCompare = lWbkCompare & vbNewLine & "PBP Excluded Drugs = Blank"
                    End If
                    lWbkCompare = lWbkCompare & vbNewLine & vbNewLine
                    lBPTFileErr = lBPTFileErr & lWbkCompare
                    lBatchMsg = lBatchMsg & lWbkCompare
                ElseIf BidExcludedDrugs = "1" And Val(Trim(gObjRange.Value)) = 0 Then 'Changes made to BPT 2011 with new value 2 for "No Part D Drugs, no PD 102"     QC 1140
                    lWbkCompare = ""
                    lWbkCompare = lWbkCompare & vbNewLine & "WARNING E22_" & inBPT_Type & ": " & "Non-Part D covered Drugs must be greater than zero.  "
                    lWbkCompare = lWbkCompare & vbNewLine & inBPT_Type & " Spreadsheet Non-Part D covered Drugs, Cell O21 = " & Trim(gObjRange.Value)
                    lWbkCompare = lWbkCompare & vbNewLine & "PBP Excluded Drugs = Yes"
                    lWbkCompare = lWbkCompare & vbNewLine & vbNewLine
                    lBPTFileErr = lBPTFileErr & lWbkCompare
                    lBatchMsg = lBatchMsg & lWbkCompare
                End If

                gObjRange = gObjWsheet.Range("M34")
                ' BidCostICLGap picks the rule for M34. "1" requires the amount to equal
                ' PD_BPT_MC_PARTD_MC_ICL, "2" requires it to be neither zero nor that amount, and
                ' "3" requires zero. Any other value skips the cell.
                If BidCostICLGap = "1" And Val(Trim(gObjRange.Value)) <> PD_BPT_MC_PARTD_MC_ICL Then
                    lWbkCompare = ""
                    lWbkCompare = lWbkCompare & vbNewLine & "WARNING E24_" & inBPT_Type & ": " & "Alternative Coverage ICL Invalid Amount, must equal the Medicare Defined Amount of 4,430.  "
                    lWbkCompare = lWbkCompare & vbNewLine & inBPT_Type & " Spreadsheet Alternative Coverage ICL , Cell M34 = " & Trim(gObjRange.Value)
                    lWbkCompare = lWbkCompare & vbNewLine & "PBP Alternative Coverage ICL = Medicare defined amount"
                    lWbkCompare = lWbkCompare & vbNewLine & vbNewLine
                    lBPTFileErr = lBPTFileErr & lWbkCompare
                    lBatchMsg = lBatchMsg & lWbkCompare
                ElseIf BidCostICLGap = "2" And (Val(Trim(gObjRange.Value)) = 0 Or Val(Trim(gObjRange.Value)) = PD_BPT_MC_PARTD_MC_ICL) Then
                    lWbkCompare = ""
                    lWbkCompare = lWbkCompare & vbNewLine & "WARNING E24_" & inBPT_Type & ": " & "Alternative Coverage ICL Invalid Amount, must not equal $0 and must not equal the Medicare Defined Amount of 4,430.  "
                    lWbkCompare = lWbkCompare & vbNewLine & inBPT_Type & " Spreadsheet Alternative Coverage ICL Drugs, Cell M34 = " & Trim(gObjRange.Value)
                    lWbkCompare = lWbkCompare & vbNewLine & "PBP Alternative Coverage ICL = Plan Defined Amount"
                    lWbkCompare = lWbkCompare & vbNewLine & vbNewLine
                    lBPTFileErr = lBPTFileErr & lWbkCompare
                    lBatchMsg = lBatchMsg & lWbkCompare
                ElseIf BidCostICLGap = "3" And Val(Trim(gObjRange.Value)) <> 0 Then
                    lWbkCompare = ""
                    lWbkCompare = lWbkCompare & vbNewLine & "WARNING E24_" & inBPT_Type & ": " & "Alternative Coverage ICL  must be zero.  "
                    lWbkCompare = lWbkCompare & vbNewLine & inBPT_Type & " Spreadsheet Alternative Coverage ICL Drugs, Cell M34 = " & Trim(gObjRange.Value)
                    lWbkCompare = lWbkCompare & vbNewLine & "PBP Alternative Coverage ICL = No ICL (Full Gap Coverage)"
                    lWbkCompare = lWbkCompare & vbNewLine & vbNewLine
                    lBPTFileErr = lBPTFileErr & lWbkCompare
                    lBatchMsg = lBatchMsg & lWbkCompare
                End If
            End If

            'This section applies to the Drug Plan Part D tab
            If PDBPTScriptWsheetIndex Then
                gObjWsheet = gObjWbook.Worksheets(PDBPTScriptWsheetIndex)
                gObjRange = gObjWsheet.Range("K19")
                gObjRange2 = gObjWsheet.Range("K42")
                ' Both cells are stripped of "$" and joined as text before Val, so the test sees
                ' one number built from the two. Example: "$0" and "$12" give "012", which Val
                ' reads as 12, raising the warning. "$0" and "$0" give "00", which reads as 0.
                lCellValue = Replace(gObjRange.value, "$", "") & Replace(gObjRange2.value, "$", "")
                If BidNoCostPreICL = "1" And Val(Trim(lCellValue)) <> 0 Then
                    lWbkCompare = ""
                    lWbkCompare = lWbkCompare & vbNewLine & "WARNING E23_" & inBPT_Type & ": " & "No cost sharing Pre-ICL must equal zero.  "
                    lWbkCompare = lWbkCompare & vbNewLine & inBPT_Type & " Spreadsheet No cost-sharing Pre-ICL, Cell K19 = " & Trim(gObjRange.Value) & " and Cell K42 = " & Trim(gObjRange2.Value)
                    lWbkCompare = lWbkCompare & vbNewLine & "PBP pre ICL = No Cost Sharing"
                    lWbkCompare = lWbkCompare & vbNewLine & vbNewLine
                    lBPTFileErr = lBPTFileErr & lWbkCompare
                    lBatchMsg = lBatchMsg & lWbkCompare
                End If

                ' The cell is copied into lCellValue, and an empty cell ends up as 0 after Trim
                ' and Val, so it never triggers the warning.
                gObjRange = gObjWsheet.Range("K53")
                lCellValue = gObjRange.value
                If BidNoCostCat = "1" And Val(Trim(lCellValue)) <> 0 Then
                    lWbkCompare = ""
                    lWbkCompare = lWbkCompare & vbNewLine & "WARNING E25_" & inBPT_Type & ": " & "No cost sharing catastrophic coverage must equal zero.  "
                    lWbkCompare = lWbkCompare & vbNewLine & inBPT_Type & " Spreadsheet No cost sharing catastrophic coverage, Cell K53 = " & Trim(gObjRange.Value)
                    lWbkCompare = lWbkCompare & vbNewLine & "PBP catastrophic coverage = No Cost Sharing"
                    lWbkCompare = lWbkCompare & vbNewLine & vbNewLine
                    lBPTFileErr = lBPTFileErr & lWbkCompare
                    lBatchMsg = lBatchMsg & lWbkCompare
                End If
            End If
        End If

        ' The close step has its own handler, Cleanup2, so a failure while closing still passes
        ' the gathered text to BidErrorMsg and BidWarnMsg before returning False.
        On Error GoTo Cleanup2
        ' Close(False) closes without saving, and with alerts off Excel shows no prompt while
        ' doing so.
        gObjExcel.DisplayAlerts = False
        gObjExcel.ScreenUpdating = False
        gObjWbook.Close(False)

        ' After this block all four shared Excel references are Nothing and the instance has been
        ' told to quit.
        gObjRange = Nothing
        gObjWsheet = Nothing
        gObjWbook = Nothing
        If Not gObjExcel Is Nothing Then
            gObjExcel.Quit()
        End If
        gObjExcel = Nothing

        ' Errors and warnings are appended rather than assigned, so messages from earlier calls
        ' build up. True here means the checks completed, however many lines were appended.
        BidErrorMsg &= lBPTFileErr
        BidWarnMsg &= lBatchMsg
        BidPlanOptions = Nothing
        ValidateBPTData = True

        Exit Function

' Cleanup handles failures raised before Excel was opened. Under Resume Next, calls on a gObjExcel
' that is Nothing are skipped instead of raising again, and the message box shows the error number
' and description.
Cleanup:
        On Error Resume Next    'Ignore if there is an error during the Cleanup process
        gObjExcel.DisplayAlerts = False
        gObjExcel.ScreenUpdating = False
        gObjWbook = Nothing
        If Not gObjExcel Is Nothing Then
            gObjExcel.Quit()
        End If
        gObjExcel = Nothing
        Share.MsgBox("An error occurred in clsBidSubmission (General)ValidateBPTData.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " & Err.Description & " (" & Err.Number & ")" & vbNewLine & vbNewLine & "Debug Message =" & ErrString & "")
        ValidateBPTData = False
        Exit Function

' Cleanup1 drops the shared workbook, quits Excel and returns False. Any failed checks already
' gathered in this run are left out of BidErrorMsg and BidWarnMsg.
Cleanup1:
        On Error Resume Next    'Ignore if there is an error during the Cleanup process
        gObjExcel.DisplayAlerts = False
        gObjExcel.ScreenUpdating = False
        gObjWbook = Nothing
        If Not gObjExcel Is Nothing Then
            gObjExcel.Quit()
        End If
        gObjExcel = Nothing
        Share.MsgBox("An error has occurred trying to access Excel.  Please see your System Administrator for assistance." & vbNewLine & vbNewLine & "Error:" & Err.Description & " (" & Err.Number & ")" & vbNewLine & vbNewLine & "Location: " & ErrString & "")
        ValidateBPTData = False
        Exit Function

' Cleanup2 appends the gathered messages first and then releases Excel the same way the other
' handlers do. The result is False even though every check has run.
Cleanup2:
        On Error Resume Next    'Ignore if there is an error during the Cleanup process
        BidErrorMsg &= lBPTFileErr
        BidWarnMsg &= lBatchMsg
        gObjExcel.DisplayAlerts = False
        gObjExcel.ScreenUpdating = False
        gObjWbook = Nothing
        If Not gObjExcel Is Nothing Then
            gObjExcel.Quit()
        End If
        gObjExcel = Nothing

        ValidateBPTData = False

    End Function
	
End Module
