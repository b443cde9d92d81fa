Imports PBP2022.Share
Imports PBP2022.Transaction
Imports PBP2022.basPBPShare
Imports PBP2022.basMain
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports System.Runtime.InteropServices

Partial Module basBPT
    ''' <summary>
    ''' Template file names are built from this value, as in "BPT" &amp; CurrentYear &amp;
    ''' "MA.XLSM"; it is also copied into BPTContractYear, and ProcessBPTs tests CurrentYear &amp;
    ''' ".T1" for ".A" and ".B" before creating anything.
    ''' </summary>
    Private Const CurrentYear As String = basPBPShare.Contract_Year

    ''' <summary>
    ''' Fills the shared BPT* values for one plan: first the contract and plan fields from pbpplans,
    ''' then BPTRegion, then the BPTServiceAreas county list. Returns True only if every step
    ''' finishes; after an error the message is shown and it returns False with some values already
    ''' overwritten.
    ''' </summary>
    Private Function GetBPTHPMSData(ByVal inQID As String, ByVal inBPT_Type As String) As Boolean
        Dim iRow As DataRow
        Dim mySet As DataSet
        Dim sTempPlanType As String = Nothing
        Dim i As Double
        Dim j As Integer

        On Error GoTo ERROR_HANDLER

        GetBPTHPMSData = False

        ' Only the first matching row is read. When no row matches, the BPT* fields in the block
        ' below keep whatever they held before, and sTempPlanType stays Nothing.
        mySet = OpenRecordset("SELECT * FROM pbpplans WHERE pbp_a_squish_id ='" & inQID & "'", PBPPlansConn, Nothing)
        If mySet.Tables("BASE").Rows.Count > 0 Then
            iRow = mySet.Tables("BASE").Rows(0)

            ' Concatenating Nothing turns a DBNull column into an empty string before Trim, as
            ' vbNullString does elsewhere.
            BPTContractNumber = Trim(iRow("PBP_A_CONTRACT_NUMBER") & Nothing)
            BPTContractYear = CurrentYear
            BPTOrgName = Trim(iRow("PBP_A_ORG_NAME") & Nothing)
            BPTOrgType = UCase(GetDescription("PBP_A_ORG_TYPE", Trim(iRow("PBP_A_ORG_TYPE") & Nothing)))

            ' For "2Y" only the contract-level fields are filled and the plan-level ones are
            ' cleared. sTempPlanType also stays Nothing, so the region falls to "N/A" below.
            If inBPT_Type <> "2Y" Then
                BPTPlanID = Trim(iRow("PBP_A_PLAN_IDENTIFIER") & Nothing)
                BPTSegmentID = Trim(iRow("PBP_A_SEGMENT_ID") & Nothing)
                BPTPlanName = Trim(iRow("PBP_A_PLAN_NAME") & Nothing)

                BPTPlanType = UCase(GetDescription("PBP_A_PLAN_TYPE", Trim(iRow("PBP_A_PLAN_TYPE") & Nothing)))
                ' The raw code is kept apart from the upper-cased label in BPTPlanType, because
                ' the region and service-area queries below test the code.
                sTempPlanType = Trim(iRow("PBP_A_PLAN_TYPE") & Nothing)

                ' "1" gives "Y", "2" gives "N", and any other value, including blank, gives
                ' Nothing.
                If Trim(iRow("PBP_A_SPECIAL_NEED_FLAG") & Nothing) = "1" Then
                    BPTSNP = "Y"
                ElseIf Trim(iRow("PBP_A_SPECIAL_NEED_FLAG") & Nothing) = "2" Then
                    BPTSNP = "N"
                Else
                    BPTSNP = Nothing
                End If

                ' The drug-benefit flag is read from the same pbpplans row and uses the same 1/2
                ' mapping.
                If Trim(iRow("MRX_DRUG_BEN_YN") & Nothing) = "1" Then
                    BPTMAPDFlag = "Y"
                ElseIf Trim(iRow("MRX_DRUG_BEN_YN") & Nothing) = "2" Then
                    BPTMAPDFlag = "N"
                Else
                    BPTMAPDFlag = Nothing
                End If
            Else
                BPTPlanID = Nothing
                BPTSegmentID = Nothing
                BPTPlanName = Nothing
                BPTMAPDFlag = Nothing
                BPTPlanType = Nothing
                BPTSNP = Nothing
                BPTMAPDFlag = Nothing
            End If

            iRow = Nothing
        End If

        mySet.Dispose()

        ' Cleared on every call so a region from a previous plan cannot carry over.
        BPTRegion = Nothing

        ' Only plan types 29, 31 and 32 look up a region, filtered by inBPT_Type as the region
        ' type. For example, type "31" with inBPT_Type "MA" and no matching row gives "N/A", and
        ' so does every other plan type.
        If sTempPlanType = "29" Or sTempPlanType = "31" Or sTempPlanType = "32" Then
            mySet = OpenRecordset("SELECT * FROM pbpregions WHERE pbp_a_squish_id ='" & inQID & "' AND pbp_a_region_type = '" & inBPT_Type & "'", PBPPlansConn, Nothing)
            If mySet.Tables("BASE").Rows.Count > 0 Then
                iRow = mySet.Tables("BASE").Rows(0)
                BPTRegion = Trim(iRow("PBP_A_REGION_CODE") & Nothing)
                iRow = Nothing
            Else
                BPTRegion = "N/A"
            End If
            mySet.Dispose()
        Else
            BPTRegion = "N/A"
        End If

        ' Service areas are gathered only for MA and ESRD-SNP; every other type gets a one-element
        ' array holding Nothing.
        If inBPT_Type = "MA" Or inBPT_Type = "ESRD-SNP" Then
            i = 0
            ReDim BPTServiceAreas(0)

            ' Type 31 keeps only the counties filed under the same region type; other plan types
            ' take every plan_areas row of the plan.
            If sTempPlanType = "31" Then
                mySet = OpenRecordset("SELECT * FROM plan_areas WHERE pbp_a_squish_id ='" & inQID & "' AND pbp_a_region_type = '" & inBPT_Type & "'", PBPPlansConn, Nothing)
            Else
                mySet = OpenRecordset("SELECT * FROM plan_areas WHERE pbp_a_squish_id ='" & inQID & "'", PBPPlansConn, Nothing)
            End If

            If mySet.Tables("BASE").Rows.Count > 0 Then
                ' -1 marks that no county has been stored yet. The first row reuses slot 0 and
                ' each later row grows the array by one with Preserve, so three rows give indices
                ' 0 to 2. With no rows the array keeps the single empty slot made above.
                i = -1
                For j = 0 To mySet.Tables("BASE").Rows.Count - 1
                    iRow = mySet.Tables("BASE").Rows(j)
                    If i = -1 Then
                        i = 0
                        ReDim BPTServiceAreas(0)
                    Else
                        i = i + 1
                        ReDim Preserve BPTServiceAreas(i)
                    End If
                    BPTServiceAreas(i) = Trim(iRow("PBP_A_COUNTY_CODE") & Nothing)
                    iRow = Nothing
                Next j
            End If
            mySet.Dispose()
        Else
            ReDim BPTServiceAreas(0)
        End If

        GetBPTHPMSData = True
        Exit Function

' The return value stays False from the start of the function, and any shared values already
' assigned are left as they are.
ERROR_HANDLER:
        mySet = Nothing
        MsgBox("An error occurred in GetBPTHPMSData.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " & Err.Description)
        Exit Function
    End Function

    ''' <summary>
    ''' Turns a stored code into its display label for PBP_A_ORG_TYPE or PBP_A_PLAN_TYPE. A missing
    ''' lookup row, a value with no match, or a trapped error returns Nothing without a message.
    ''' </summary>
    Public Function GetDescription(ByVal inFieldName As String, ByVal inFieldValue As String) As String
        Dim mySet As DataSet = Nothing
        Dim iRow As DataRow
        Dim iCount As Integer
        Dim i As Integer

        On Error GoTo ERROR_HANDLER

        GetDescription = Nothing

        Select Case inFieldName
            Case "PBP_A_ORG_TYPE"
                mySet = OpenRecordset("SELECT fielddata,fieldvalue FROM master WHERE fieldname = '" & inFieldName & "'", PBPDictConn, Nothing)
                If mySet.Tables("BASE").Rows.Count > 0 Then
                    iRow = mySet.Tables("BASE").Rows(0)
                    ' The master row holds two parallel ';'-separated lists: codes in fieldvalue
                    ' and labels in fielddata. ParseChar is given the same index for both, so the
                    ' label comes from the position of the first code that matches.
                    iCount = CountFor(iRow("fielddata"), ";")
                    For i = 0 To iCount - 1
                        ' Wrapping both sides in commas matches whole codes only: ",02," contains
                        ' ",02," but not ",2,". Because the code is searched for inside
                        ' inFieldValue, a comma-separated list of codes is also matched.
                        If InStr(1, "," & inFieldValue & ",", "," & ParseChar(iRow("fieldvalue"), i, ";") & ",") > 0 Then
                            GetDescription = ParseChar(iRow("fielddata"), i, ";")
                            Exit For
                        End If
                    Next i
                    iRow = Nothing
                End If
            Case "PBP_A_PLAN_TYPE"
                ' The first label row for the plan type is used; when none exists the result stays
                ' Nothing.
                mySet = OpenRecordset("SELECT hpms_plan_type_label FROM plan_submission_lookup WHERE hpms_plan_type = '" & inFieldValue & "'", PBPDictConn, Nothing)
                If mySet.Tables("BASE").Rows.Count > 0 Then
                    iRow = mySet.Tables("BASE").Rows(0)
                    GetDescription = Trim(iRow("hpms_plan_type_label") & Nothing)
                    iRow = Nothing
                End If
        End Select

        mySet.Dispose()
        Exit Function

ERROR_HANDLER:
        mySet.Dispose()
        GetDescription = Nothing
        Exit Function
    End Function

    ''' <summary>
    ''' Builds at most two workbooks for one plan, first an MA-family one (MA, MSA or ESRD-SNP) and
    ''' then a PD one, each by copying a template from the startup folder and handing the copy to
    ''' PopulateBPTData. The result is a marker string: SUCCESSFUL, a failure code passed on from
    ''' PopulateBPTData, PERMISSION or ERROR.
    ''' </summary>
    Private Function CreateBPT(ByVal sBPTPath As String, ByVal inQID As String, ByVal inPlanType As String, ByVal inRxYN As String, ByVal inEGWP As String) As String
        Dim sBPTTemplate As String
        Dim sBPTSpreadsheet As String
        Dim sBPTOLDSpreadsheet As String
        Dim sReturnCode As String = Nothing
        Dim sMAReturnCode As String = Nothing
        Dim sBPTSheetsVer As Integer
        Dim mySet As DataSet = Nothing
        Dim needMABPT As Boolean
        Dim needPDBPT As Boolean
        Dim isEsrdChronicSNP As Boolean
        Dim overwriteResult As Integer = 0


        ' Marker values record progress while the work runs. Every exit below assigns its own
        ' final code.
        CreateBPT = "!@#$%INPROGRESS!@#$%"

        On Error GoTo ERROR_HANDLER

        sBPTTemplate = Nothing
        sBPTSpreadsheet = Nothing
        sBPTOLDSpreadsheet = Nothing
        ' Set to 6 here and again before the PD part, so the version tests further down pass.
        sBPTSheetsVer = 6
        needMABPT = False
        needPDBPT = False

        isEsrdChronicSNP = SetESRDChronicSNPFlag(inQID)

        ' Needs come from plan_submission_lookup for the plan type. Types 07 and 41 need an MA
        ' workbook whatever require_ma_bpt holds, inEGWP "1" cancels both workbooks, and PD also
        ' needs inRxYN "1". For example, type "41", inEGWP "0", require_pd_bpt 3 and inRxYN "1"
        ' need both. If no lookup row exists, neither workbook is made.
        mySet = OpenRecordset("SELECT require_bpt, require_ma_bpt,require_pd_bpt FROM plan_submission_lookup WHERE hpms_plan_type = '" & inPlanType & "'", PBPDictConn, Nothing)
        If mySet.Tables("BASE").Rows.Count > 0 Then
            With mySet.Tables("BASE").Rows(0)
                If .Item("require_ma_bpt") = 1 Or inPlanType = "07" Or inPlanType = "41" Then
                    needMABPT = True
                End If
                If inEGWP = "1" Then
                    needMABPT = False
                    needPDBPT = False
                Else
                    If (.Item("require_pd_bpt") = 1 Or .Item("require_pd_bpt") = 3) And inRxYN = "1" Then
                        needPDBPT = True
                    End If
                End If
            End With
        End If
        mySet.Dispose()

        ' Type 07 takes the MSA template and an ESRD/chronic SNP plan takes the ESRD-SNP one;
        ' otherwise the MA one is used. The target is the upper-cased QID plus a suffix, and its
        ' backup name adds "old_" in front.
        If needMABPT Then
            If (inPlanType = "07") Then
                sBPTTemplate = QualifyPath(Application.StartupPath) & "BPT" & CurrentYear & "MSA.XLSM"
                sBPTSpreadsheet = QualifyPath(sBPTPath) & UCase(inQID) & "_MSA.XLSM"
                sBPTOLDSpreadsheet = QualifyPath(sBPTPath) & "old_" & UCase(inQID) & "_MSA.XLSM"
            Else
                If isEsrdChronicSNP Then
                    sBPTTemplate = QualifyPath(Application.StartupPath) & "BPT" & CurrentYear & "ESRD-SNP.XLSM"
                    sBPTSpreadsheet = QualifyPath(sBPTPath) & UCase(inQID) & "_ESRD-SNP.XLSM"
                    sBPTOLDSpreadsheet = QualifyPath(sBPTPath) & "old_" & UCase(inQID) & "_ESRD-SNP.XLSM"
                Else
                    sBPTTemplate = QualifyPath(Application.StartupPath) & "BPT" & CurrentYear & "MA.XLSM"
                    sBPTSpreadsheet = QualifyPath(sBPTPath) & UCase(inQID) & "_MA.XLSM"
                    sBPTOLDSpreadsheet = QualifyPath(sBPTPath) & "old_" & UCase(inQID) & "_MA.XLSM"
                End If
            End If
        End If

        ' With strings, <> Nothing compares against the empty string, so this holds only when the
        ' paths were set above, that is, when an MA workbook is needed.
        If sBPTTemplate <> Nothing And sBPTSpreadsheet <> Nothing Then
            If My.Computer.FileSystem.FileExists(sBPTSpreadsheet) Then
                ' The overwrite and don't-ask flags are module-level and outlive this call.
                ' Answers 2 and 4 make later plans reuse the choice without a prompt, and any
                ' answer outside 1 to 4 leaves both flags as they were.
                If Not DontAskAgainMA Then
                    overwriteResult = FuCustomMsgBox("The MA BPT Spreadsheet already exists for " & inQID & ".  Do you want to overwrite the existing MA BPT Spreadsheet, " & QualifyPath(sBPTPath) & UCase(inQID) & "MA.XLSM?")
                    Select Case overwriteResult
                        Case 1
                            DontAskAgainMA = False
                            OverWriteMABPT = True
                        Case 2
                            DontAskAgainMA = True
                            OverWriteMABPT = True
                        Case 3
                            DontAskAgainMA = False
                            OverWriteMABPT = False
                        Case 4
                            DontAskAgainMA = True
                            OverWriteMABPT = False
                    End Select
                End If
                ' When an existing workbook is kept, it is copied over any earlier "old_" backup.
                ' The file still exists, so the creation step below is skipped.
                If Not OverWriteMABPT Then
                    My.Computer.FileSystem.CopyFile(sBPTSpreadsheet, sBPTOLDSpreadsheet, True)
                End If
            End If
            ' Creation runs when overwriting was chosen or no workbook exists yet. The template
            ' copy replaces any existing file before it is populated.
            If sBPTSheetsVer = 6 And (OverWriteMABPT Or Not My.Computer.FileSystem.FileExists(sBPTSpreadsheet)) Then
                'TFS 226 use SNP eligibility sheet for Chronic conditions SNP plans
                CreateBPT = "!@#$%CREATE_MA_SPREADSHEET!@#$%"
                My.Computer.FileSystem.CopyFile(sBPTTemplate, sBPTSpreadsheet, True)
                If isEsrdChronicSNP Then
                    sReturnCode = PopulateBPTData(sBPTSpreadsheet, inQID, "ESRD-SNP")
                Else
                    sReturnCode = PopulateBPTData(sBPTSpreadsheet, inQID, "MA")
                End If
                ' An Excel error removes the half-built copy but still goes on to the PD workbook,
                ' whereas an invalid workbook returns at once and skips PD.
                If sReturnCode = "!@#$%EXCELERROR!@#$%" Then
                    My.Computer.FileSystem.DeleteFile(sBPTSpreadsheet)
                End If
                If sReturnCode = "!@#$%INVALIDWORKBOOK!@#$%" Then
                    CreateBPT = "!@#$%INVALIDWORKBOOK!@#$%"
                    Exit Function
                End If
            End If
        End If
        ' Saved because sReturnCode is reused for the PD workbook.
        sMAReturnCode = sReturnCode

        sBPTTemplate = Nothing
        sBPTSpreadsheet = Nothing
        sBPTOLDSpreadsheet = Nothing
        sBPTSheetsVer = 6
        ' PD follows the same steps as MA, with its own overwrite and don't-ask flags.
        If needPDBPT Then
            sBPTTemplate = QualifyPath(Application.StartupPath) & "BPT" & CurrentYear & "PD.XLSM"
            sBPTSpreadsheet = QualifyPath(sBPTPath) & UCase(inQID) & "_PD.XLSM"
            sBPTOLDSpreadsheet = QualifyPath(sBPTPath) & "old_" & UCase(inQID) & "_PD.XLSM"
        End If


        If sBPTTemplate <> Nothing And sBPTSpreadsheet <> Nothing Then
            If My.Computer.FileSystem.FileExists(sBPTSpreadsheet) Then
                If Not DontAskAgainPD Then
                    overwriteResult = FuCustomMsgBox("The PD BPT Spreadsheet already exists for " & inQID & ".  Do you want to overwrite the existing PD BPT Spreadsheet, " & QualifyPath(sBPTPath) & UCase(inQID) & "PD.XLSM?")
                    Select Case overwriteResult
                        Case 1
                            DontAskAgainPD = False
                            OverWritePDBPT = True
                        Case 2
                            DontAskAgainPD = True
                            OverWritePDBPT = True
                        Case 3
                            DontAskAgainPD = False
                            OverWritePDBPT = False
                        Case 4
                            DontAskAgainPD = True
                            OverWritePDBPT = False
                    End Select
                End If
                If Not OverWritePDBPT Then
                    My.Computer.FileSystem.CopyFile(sBPTSpreadsheet, sBPTOLDSpreadsheet, True)
                End If
            End If
            If sBPTSheetsVer = 6 And (OverWritePDBPT Or Not My.Computer.FileSystem.FileExists(sBPTSpreadsheet)) Then
                CreateBPT = "!@#$%CREATE_PD_SPREADSHEET!@#$%"
                My.Computer.FileSystem.CopyFile(sBPTTemplate, sBPTSpreadsheet, True)
                sReturnCode = PopulateBPTData(sBPTSpreadsheet, inQID, "PD")
                If sReturnCode = "!@#$%EXCELERROR!@#$%" Then
                    My.Computer.FileSystem.DeleteFile(sBPTSpreadsheet)
                End If
                If sReturnCode = "!@#$%INVALIDWORKBOOK!@#$%" Then
                    CreateBPT = "!@#$%INVALIDWORKBOOK!@#$%"
                    Exit Function
                End If
            End If
        End If

        sBPTTemplate = Nothing
        sBPTSpreadsheet = Nothing

        ' A failed MA spreadsheet is reported even when the PD one after it succeeded.
        If sReturnCode = "!@#$%SUCCESSFUL!@#$%" Then sReturnCode = sMAReturnCode
        ' Any code outside these five counts as success, including Nothing when no workbook was
        ' needed or existing ones were kept. For example, MA NOTSAVED followed by PD SUCCESSFUL
        ' returns NOTSAVED, while a failing PD code is returned as it is.
        If sReturnCode <> "!@#$%INVALIDWORKBOOK!@#$%" And
           sReturnCode <> "!@#$%BADERROR!@#$%" And
           sReturnCode <> "!@#$%NO_HPMS_DATA!@#$%" And
           sReturnCode <> "!@#$%NOTSAVED!@#$%" And
           sReturnCode <> "!@#$%EXCELERROR!@#$%" Then
            CreateBPT = "!@#$%SUCCESSFUL!@#$%"
        Else
            CreateBPT = sReturnCode
        End If

        Exit Function

ERROR_HANDLER:
        ' Error 70 (permission denied), as when a copy into the upload folder is refused, is
        ' reported apart from other errors so the caller can word its message.
        If Err.Number = 70 Then
            CreateBPT = "!@#$%PERMISSION!@#$%"
            Exit Function
        End If

        CreateBPT = "!@#$%ERROR!@#$%"
        Exit Function

    End Function

    ''' <summary>
    ''' Checks that the templates exist, then creates this plan's workbooks in the upload folder
    ''' through CreateBPT. It turns the result into messages and clears doACRVal when creation
    ''' fails.
    ''' </summary>
    Public Function ProcessBPTs(ByRef doACRVal As Boolean, ByRef locQID As String, ByRef locPlanType As String, ByRef locRXyn As String, ByRef locEGWP As String, ByRef locNewPlanOptions As Collection) As Boolean
        On Error GoTo ERROR_HANDLER

        Dim shownNoTemplate As Boolean = False
        Dim bptResult As Object
        ' The QID is split here only for the messages: the first five characters as the contract,
        ' the next three as the plan.
        Dim contractNumber As String = Mid(locQID, 1, 5)
        Dim planNumber As String = Mid(locQID, 6, 3)

        ' Work is done only for a non-EGWP plan while doACRVal is still True, and only when the
        ' plan requires a BPT or is type 18, 19 or 20 with the drug benefit.
        If locEGWP <> "1" And doACRVal And
                (locNewPlanOptions("require_bpt") = 1 Or
                 ((locPlanType = "18" Or locPlanType = "19" Or locPlanType = "20") And locRXyn = "1")) Then

            ' The MA, MSA and ESRD-SNP templates must all exist even for a plan that uses only
            ' one; the PD template is checked only when locRXyn is "1". The first missing template
            ' shows a message and ends the call without changing doACRVal.
            If Not My.Computer.FileSystem.FileExists(QualifyPath(Application.StartupPath) & "BPT" & CurrentYear & "MA.XLSM") Then
                If Not shownNoTemplate Then
                    MsgBox("The BPT spreadsheets cannot be created.  The BPT template file BPT" & CurrentYear & "MA.XLSM does not exist in the " & Application.StartupPath & " directory.")
                    shownNoTemplate = True
                End If
                GoTo NEXT_ACTION
            End If

            'CREATE PD BPT if and only if the Drug benefit is active.
            If Not My.Computer.FileSystem.FileExists(QualifyPath(Application.StartupPath) & "BPT" & CurrentYear & "PD.XLSM") And locRXyn = "1" Then
                If Not shownNoTemplate Then
                    MsgBox("The BPT spreadsheets cannot be created.  The BPT template file BPT" & CurrentYear & "PD.XLSM does not exist in the " & Application.StartupPath & " directory.")
                    shownNoTemplate = True
                End If
                GoTo NEXT_ACTION
            End If

            'TFS 106 reopen - create bpt for MSA plan
            If Not My.Computer.FileSystem.FileExists(QualifyPath(Application.StartupPath) & "BPT" & CurrentYear & "MSA.XLSM") Then
                If Not shownNoTemplate Then
                    MsgBox("The BPT spreadsheets cannot be created. The BPT template file BPT" & CurrentYear & "MSA.XLSM does not exist in the " & Application.StartupPath & " directory.")
                    shownNoTemplate = True
                End If
                GoTo NEXT_ACTION
            End If
            'TFS 226 create bpt for ESRD chronic conditions SNP
            If Not My.Computer.FileSystem.FileExists(QualifyPath(Application.StartupPath) & "BPT" & CurrentYear & "ESRD-SNP.XLSM") Then
                If Not shownNoTemplate Then
                    MsgBox("The BPT spreadsheets cannot be created.  The BPT template file BPT" & CurrentYear & "ESRD-SNP.XLSM does not exist in the " & Application.StartupPath & " directory.")
                    shownNoTemplate = True
                End If
                GoTo NEXT_ACTION
            End If

            ' An empty upload path falls back to the data path.
            If My.Settings.UploadPath = Nothing Then
                My.Settings.UploadPath = QualifyPath(My.Settings.DataPath)
            End If

            ' And binds tighter than Or, so creation runs when CurrentYear & ".T1" contains
            ' neither ".A" nor ".B", or whenever the user is devuser.
            If InStr(CurrentYear & ".T1", ".A") = 0 And InStr(CurrentYear & ".T1", ".B") = 0 Or CurrentUser = "devuser" Then
                bptResult = CreateBPT(QualifyPath(My.Settings.UploadPath), locQID, locPlanType, locRXyn, locEGWP)
                ' PERMISSION only shows a message and keeps doACRVal, ERROR shows a message and
                ' clears it, and any other non-success code clears it silently.
                If bptResult = "!@#$%PERMISSION!@#$%" Then
                    MsgBox("You do not have the necessary permissions to the directory " & My.Settings.UploadPath & ".  The BPT spreadsheet was not generated for Contract  " & contractNumber & ", Plan " & planNumber & ".")
                ElseIf bptResult = "!@#$%ERROR!@#$%" Then
                    MsgBox("An unexpected error occurred while creating the BPT Spreadsheet for Contract  " & contractNumber & ", Plan " & planNumber & ".")
                    doACRVal = False
                ElseIf bptResult <> "!@#$%SUCCESSFUL!@#$%" Then
                    doACRVal = False
                End If
            End If

        End If

NEXT_ACTION:
        Exit Function

' Either way Resume Next carries on at the statement after the one that failed; ShowErrors only
' adds the message.
ERROR_HANDLER:
        If ShowErrors Then
            MsgBox(Err.Description)
            Resume Next
        End If
        Resume Next
    End Function

#Region "Delete Existing BPTs"
    ''' <summary>
    ''' Deletes a plan's workbooks from the upload folder, choosing by plan type, the ESRD/chronic
    ''' SNP flag and the drug-benefit flag. Reaching the end returns True whether or not any file
    ''' existed.
    ''' </summary>
    Public Function DeleteBPT(ByVal inQID As String, ByVal inPlanType As String, ByVal inDrugBenYN As String) As Boolean
        Dim sFile As String = Nothing
        Dim isEsrdChronicSNP As Boolean = False

        On Error GoTo ERROR_HANDLER

        DeleteBPT = False
        isEsrdChronicSNP = SetESRDChronicSNPFlag(inQID)

        ' Semicolons around the code force a whole-code match: ";20;" is found, but a bare "2"
        ' would not be.
        If InStr(1, ";01;02;04;05;06;09;20;31;33;34;35;36;10;08;42;43;44;45;", ";" & inPlanType & ";") > 0 Then
            sFile = My.Settings.UploadPath & UCase(inQID) & "_MA.XLSM"
            If My.Computer.FileSystem.FileExists(sFile) Then
                My.Computer.FileSystem.DeleteFile(sFile)
                DeleteBPT = True
            End If
        End If

        'TFS 226
        ' The synch has deleted the plan's rows by now, so the flag can read False; a plan type
        ' given an MA workbook (sFile set above) may have had the ESRD-SNP one instead.
        If isEsrdChronicSNP Or sFile <> Nothing Then
            sFile = My.Settings.UploadPath & UCase(inQID) & "_ESRD-SNP.XLSM"
            If My.Computer.FileSystem.FileExists(sFile) Then
                My.Computer.FileSystem.DeleteFile(sFile)
                DeleteBPT = True
            End If
        End If

        ' Only type 07 has an MSA workbook.
        If InStr(1, ";07;", ";" & inPlanType & ";") > 0 Then
            sFile = My.Settings.UploadPath & UCase(inQID) & "_MSA.XLSM"
            If My.Computer.FileSystem.FileExists(sFile) Then
                My.Computer.FileSystem.DeleteFile(sFile)
                DeleteBPT = True
            End If
        End If

        ' The PD workbook is removed only when the drug benefit is "1".
        If inDrugBenYN = "1" Then
            sFile = My.Settings.UploadPath & UCase(inQID) & "_PD.XLSM"
            If My.Computer.FileSystem.FileExists(sFile) Then
                My.Computer.FileSystem.DeleteFile(sFile)
                DeleteBPT = True
            End If
        End If

EXIT_ROUTINE:

        DeleteBPT = True
        Exit Function

' With ShowErrors the message is shown and False returned. Without it, Resume Next goes on to the
' remaining deletions and the call ends with True.
ERROR_HANDLER:
        If ShowErrors Then
            MsgBox(Err.Description)
        Else
            Resume Next
        End If
        DeleteBPT = False
        Exit Function
    End Function
#End Region


End Module
