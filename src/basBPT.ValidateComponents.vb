' Checks whether one plan's PBP sections and its BPT workbook are ready for upload, collecting
' readable problems in the shared BidErrorMsg string instead of stopping at the first one.
' ValidatePBPComponents reads one row of section statuses for the plan and compares each against
' that plan's upload options. CheckForFinalizedBPT opens the BPT workbook through Excel
' automation, reads a finalized flag from it, and then checks that a matching XML file exists.
' Both functions work through module-level state: BidQID and BidPlanOptions are set by the first,
' and the gObj Excel references are used after OpenExcelApp succeeds and are cleared by
' CheckForFinalizedBPT before its main paths return.
Imports VB = Microsoft.VisualBasic
Imports System.IO

Module basBPT

  ''' <summary>
  ''' BidQID and BidPlanOptions are overwritten on each call of ValidatePBPComponents;
  ''' BidPlanOptions is keyed by QID, and each item is indexed by option names such as "section_a"
  ''' or "SECTION_C_POS".
  ''' </summary>
  Public BidQID As String
  ''' <summary>
  ''' In this module BidErrorMsg is only appended to and never reset, so messages from several plans
  ''' and from both functions build up in it.
  ''' </summary>
  Public BidErrorMsg As String
  Public BidPlanOptions As Collection

  ''' <summary>
  ''' These late-bound Excel objects are shared between OpenExcelApp and CheckForFinalizedBPT, which
  ''' reads the workbook from gObjWbook once OpenExcelApp returns True.
  ''' </summary>
  Public gObjExcel As Object
  Public gObjWbook As Object
  Public gObjWsheet As Object
  Public gObjRange As Object

  ''' <summary>
  ''' Returns True whenever the query and the checks finish without a runtime error, even if
  ''' problems were appended to BidErrorMsg. It returns False only through ErrHandler, so callers
  ''' must inspect BidErrorMsg to know whether the plan passed.
  ''' </summary>
  Public Function ValidatePBPComponents(ByVal inBidQID As String, ByVal inUploadPlanOptions As Collection) As Boolean
    'THIS FUNCTION WILL DETERMINE IF EACH OF THE OTHER PBP COMPONENTS ARE BEING DEVELOPED,
    'IF YES, CHECK THE STATUS TO MAKE SURE THEY ARE COMPLETED.

    On Error GoTo ErrHandler

    ValidatePBPComponents = False

    Dim sSQL As String
    Dim SQL7 As String
    Dim SQL8 As String
    Dim SQL9 As String
    Dim SQL10 As String
    Dim rsComp As DataSet

    BidQID = inBidQID
    BidPlanOptions = inUploadPlanOptions

    ' The in-use and readiness checks only add messages; validation carries on afterwards either
    ' way.
    If PlanIsInUse(BidQID) = True Then
      BidErrorMsg = BidErrorMsg & "ERROR E1:  Plan (" & BidQID & ") is open (in use) and cannot be validated." & vbNewLine & vbNewLine
    End If

    If PlanReadyForUpload(BidQID) = False Then
      BidErrorMsg = BidErrorMsg & "ERROR E1:  Plan (" & BidQID & ") is not ready for upload and cannot be validated." & vbNewLine & vbNewLine
    End If


    ' The pbpc join and its three flag columns are added only when some section C option is 1, and
    ' the later section C checks read those columns only under the same conditions. Assigning
    ' Nothing makes each fragment add empty text to the concatenation.
    If BidPlanOptions.Item(inBidQID)("SECTION_C_OON") = 1 _
    Or BidPlanOptions.Item(inBidQID)("SECTION_C_POS") = 1 _
    Or BidPlanOptions.Item(inBidQID)("SECTION_C_VT_US") = 1 Then
      SQL7 = ", PBP_C_OON_YN, PBP_C_POS_YN, PBP_C_VT_US_YN "
      SQL8 = ", pbpc c "
      SQL9 = " and a.qid = c.qid "
    Else
      SQL7 = Nothing
      SQL8 = Nothing
      SQL9 = Nothing
    End If

    ' Single quotes in the QID are doubled before it is embedded, so AB'C becomes AB''C inside the
    ' literal.
    sSQL = "select a.status_a, a.status_b1, a.status_b2, a.status_b3, a.status_b4, a.status_b5, a.status_b6, a.status_b7, " _
         & " a.status_b8, a.status_b9, a.status_b10, a.status_b11, a.status_b12, a.status_b13, " _
         & " a.status_b14, a.status_b15, a.status_b16, a.status_b17, a.status_b18, a.status_b19, a.status_b20, " _
         & " a.status_rx, a.status_d, a.status_c, " _
         & " b.mrx_drug_ben_yn, b.mrx_benefit_type  " _
         & SQL7 _
         & " FROM pbp a, pbpmrx b " _
         & SQL8 _
         & " WHERE a.qid = b.qid " _
         & SQL9 _
         & "  and a.qid = '" & Replace(BidQID, "'", "''") & "'"
         'NOTE:  THE OTHER COMPONENT TABLES ARE ALL CONTAINED IN PBP, SO A JOIN IS UNNEEDED

    rsComp = Transaction.OpenRecordset(sSQL, PBPDataConn, Nothing)

    With rsComp.Tables("BASE")
    ' With no matching row, all section checks are skipped and the function still returns True.
    ' The inner joins mean a plan with no pbpmrx row (or no pbpc row, when joined) also yields no
    ' row.
    If .Rows.Count > 0 Then
      With .Rows(0)
      'Check if plan component data is available/finalized

      'SECTION A
      If (BidPlanOptions.Item(inBidQID)("section_a") = 1 _
      Or BidPlanOptions.Item(inBidQID)("section_a") = 3) _
      And Trim(.Item("status_a") & vbNullString) <> "4" Then
        BidErrorMsg = BidErrorMsg & "ERROR E2:  PBP Section A is required and PBP Section A status is not 'Plan Ready for Upload'." & vbNewLine & vbNewLine
      End If
      'SECTION B (1 - 20)
      Dim lCount As Integer
      lCount = 1
      Do While lCount <= 20
        ' Builds names like Status_b7 and section_b7; Trim turns the integer into text without the
        ' leading space that Str would add.
        Dim sField As String: sField = "Status_b" & Trim(lCount)
        Dim SFIELD2 As String: SFIELD2 = "section_b" & Trim(lCount)
        If (BidPlanOptions.Item(inBidQID)(SFIELD2) = 1 _
        Or BidPlanOptions.Item(inBidQID)(SFIELD2) = 3) _
        And Trim(.Item(sField) & vbNullString) <> "3" Then
          BidErrorMsg = BidErrorMsg & "ERROR E2:  PBP Section B" & Trim(lCount) & " is required and PBP Section B" & Trim(lCount) & " status is not 'Completed'." & vbNewLine & vbNewLine
        End If
        lCount = lCount + 1
      Loop
      'SECTION D
      If (BidPlanOptions.Item(inBidQID)("section_d") = 1 _
      Or BidPlanOptions.Item(inBidQID)("section_d") = 3) _
      And Trim(.Item("status_d") & vbNullString) <> "3" Then
        BidErrorMsg = BidErrorMsg & "ERROR E2:  PBP Section D is required and PBP Section D status is not 'Completed'." & vbNewLine & vbNewLine
      End If

      'SECTION C OON
      If BidPlanOptions.Item(inBidQID)("SECTION_C_OON") = 1 Then
        ' The outer test only gates the block; the inner tests report a blank flag and an
        ' incomplete status separately, so one section can add two messages.
        If Trim(.Item("PBP_C_OON_YN") & vbNullString) = vbNullString _
        Or .Item("status_c") & vbNullString <> "3" Then
          If Trim(.Item("pbp_c_oon_yn") & vbNullString) = vbNullString Then
            BidErrorMsg = BidErrorMsg & "ERROR E2:  PBP Section C OON is required and PBP Section C OON Flag is blank." & vbNewLine & vbNewLine
          End If
          If .Item("status_c") & vbNullString <> "3" Then
            BidErrorMsg = BidErrorMsg & "ERROR E2:  PBP Section C OON is required and PBP Section C status is not 'Completed'." & vbNewLine & vbNewLine
          End If
        End If
      End If

      'SECTION C POS
      If BidPlanOptions.Item(inBidQID)("SECTION_C_POS") = 1 Then
        If Trim(.Item("pbp_c_pos_yn") & vbNullString) = vbNullString _
        Or .Item("status_c") & vbNullString <> "3" Then
          If Trim(.Item("pbp_c_pos_yn") & vbNullString) = vbNullString Then
            BidErrorMsg = BidErrorMsg & "ERROR E2:  PBP Section C POS is required and PBP Section C POS Flag is blank." & vbNewLine & vbNewLine
          End If
          If .Item("status_c") & vbNullString <> "3" Then
            BidErrorMsg = BidErrorMsg & "ERROR E2:  PBP Section C POS is required and PBP Section C status is not 'Completed'." & vbNewLine & vbNewLine
          End If
        End If
      End If

      'SECTION C VT (US)

      If BidPlanOptions.Item(inBidQID)("SECTION_C_VT_US") = 1 Then
        If BidPlanOptions.Item(inBidQID)("SECTION_C_VT_US") = 1 _
        And (Trim(.Item("PBP_C_VT_US_YN") & vbNullString) = vbNullString _
        Or .Item("status_c") & vbNullString <> "3") Then
          If Trim(.Item("PBP_C_VT_US_YN") & vbNullString) = vbNullString Then
            BidErrorMsg = BidErrorMsg & "ERROR E2:  PBP Section C Vistor Travel US is required and PBP Section C Vistor Travel Flag is blank." & vbNewLine & vbNewLine
          End If
          If .Item("status_c") & vbNullString <> "3" Then
            BidErrorMsg = BidErrorMsg & "ERROR E2:  PBP Section C Vistor is required and PBP Section C status is not 'Completed'." & vbNewLine & vbNewLine
          End If
        End If
      End If

      'SECTION RX
      If (BidPlanOptions.Item(inBidQID)("section_rx") = 1 _
      Or BidPlanOptions.Item(inBidQID)("section_rx") = 3) _
      And Trim(.Item("status_rx") & vbNullString) <> "3" Then
        BidErrorMsg = BidErrorMsg & "ERROR E2:  PBP Section RX is required and PBP Section RX status is not 'Completed'." & vbNewLine & vbNewLine
      End If

      End With
    End If
    End With

    ' The data set is disposed on the success path here, and in ErrHandler on failure.
    rsComp.Dispose()

    ValidatePBPComponents = True
    Exit Function
ErrHandler:
    ' After the message box, any opened data set is disposed and False is returned.
    ValidatePBPComponents = False
    Share.MsgBox("An error occurred in ValidatePBPComponents.  Please contact your system adminstrator for assistance." & vbNewLine & vbNewLine & "ERROR: " & Err.Description & " (" & Err.Number & ")")
    If rsComp IsNot Nothing Then rsComp.Dispose()
    Exit Function

  End Function

  ''' <summary>
  ''' Returns one of the sentinel strings SUCCESSFUL, NO_HPMS_DATA, INVALIDWORKBOOK, EXCELERROR,
  ''' BADERROR or ERROR wrapped in "!@#$%", and appends a message to BidErrorMsg for each outcome
  ''' other than success.
  ''' </summary>
  Public Function CheckForFinalizedBPT(ByVal inBPTFile As String, ByVal inQID As String, ByVal inBPT_Type As String) As String
    ' If BPT User Changes cells, then this function will need to be updated.
    ' If BPT User Changes Workwsheet Name, then this function will need to be updated
    Dim iCount As Integer
    Dim sTitle As String
    Dim sError As String
    Dim CheckCell As Object, InfoSheet As Integer
    Dim CheckResult As Object

    On Error GoTo ErrHandler

    'Then check to see if the BPT file is on the system
    If My.Computer.FileSystem.FileExists(inBPTFile) = False Then
      Beep()
      ' The QID is split by position: characters 1–5 are the contract, 6–8 the plan and 9–11 the
      ' segment, with Val dropping leading zeros. For example, "H1234001002" gives H1234, 001 and
      ' 2.
      BidErrorMsg = BidErrorMsg & "The " & inBPT_Type & " BPT for Contract Number " & VB.Mid(inQID, 1, 5) & ", Plan " & VB.Mid(inQID, 6, 3) _
                                                        & ", Segment " & Trim(Val(VB.Mid(inQID, 9, 3)) & vbNullString) & " could not be found: " & inBPTFile & "." & vbNewLine
      CheckForFinalizedBPT = "!@#$%BADERROR!@#$%"
      Exit Function
    End If

    'Then check to make sure the system has Excel on it
    On Error GoTo ExcelErrHandler
    If OpenExcelApp(Trim(inBPTFile & vbNullString), True, "VALID") = False Then
      Beep()
      CheckForFinalizedBPT = "!@#$%EXCELERROR!@#$%"
      BidErrorMsg = BidErrorMsg & "The " & inBPT_Type & " BPT for Contract Number " & VB.Mid(inQID, 1, 5) & ", Plan " & VB.Mid(inQID, 6, 3) _
                                                        & ", Segment " & Trim(Val(VB.Mid(inQID, 9, 3)) & vbNullString) & " could not be opened.  " & vbNewLine
      Exit Function
    End If
    'Then check to see if the file is a valid file
    iCount = 0
    ' The sheet name is matched trimmed and case-insensitively. InfoSheet stays 0 when no sheet
    ' matches, and if several sheets match, the last one wins.
    For iCount = 1 To gObjWbook.Worksheets.Count
      If Trim(LCase(gObjWbook.Worksheets(iCount).Name) & vbNullString) = "bpt information" Then
        InfoSheet = iCount
      End If
    Next

    If InfoSheet = 0 Then
      Beep()
      BidErrorMsg = BidErrorMsg & "The " & inBPT_Type & " BPT for Contract Number " & VB.Mid(inQID, 1, 5) & ", Plan " & VB.Mid(inQID, 6, 3) _
                                                        & ", Segment " & Trim(Val(VB.Mid(inQID, 9, 3)) & vbNullString) & " is invalid." & vbNewLine
      CheckForFinalizedBPT = "!@#$%INVALIDWORKBOOK!@#$%"
      gObjWbook = Nothing
      If Not gObjExcel Is Nothing Then gObjExcel.Quit()
      gObjExcel = Nothing

      Exit Function
    End If

    gObjWsheet = gObjWbook.Worksheets(InfoSheet)
    gObjRange = gObjWsheet.Range("B5")
    ' Cell B5 of that sheet must read "true", in any letter case, for the workbook to count as
    ' finalized.
    If LCase(Trim(gObjRange.Value)) = "true" Then
      CheckForFinalizedBPT = "!@#$%SUCCESSFUL!@#$%"
    Else
      BidErrorMsg = BidErrorMsg & "The " & inBPT_Type & " BPT for Contract Number " & VB.Mid(inQID, 1, 5) & ", Plan " & VB.Mid(inQID, 6, 3) _
                                                        & ", Segment " & Trim(Val(VB.Mid(inQID, 9, 3)) & vbNullString) & " is not a finalized BPT." & vbNewLine
      CheckForFinalizedBPT = "!@#$%NO_HPMS_DATA!@#$%"
    End If

    ' With alerts off, Close(False) discards any changes without prompting, and quitting Excel
    ' keeps the automation process from lingering.
    gObjExcel.DisplayAlerts = False
    gObjExcel.ScreenUpdating = False
    gObjWbook.Close(False)
    gObjRange = Nothing
    gObjWsheet = Nothing
    gObjWbook = Nothing
    If Not gObjExcel Is Nothing Then gObjExcel.Quit()
    gObjExcel = Nothing

    'finalized BPT was found but the XML file is not there.
    If Not My.Computer.FileSystem.FileExists(inBPTFile.Replace("XLSX", "XML")) Then
      Beep()
      BidErrorMsg = BidErrorMsg & "The XML " & inBPT_Type & " BPT for Contract Number " & VB.Mid(inQID, 1, 5) & ", Plan " & VB.Mid(inQID, 6, 3) _
                                                        & ", Segment " & Trim(Val(VB.Mid(inQID, 9, 3)) & vbNullString) & " could not be found: " & inBPTFile.Replace("XLSX", "XML") & "." & vbNewLine
      CheckForFinalizedBPT = "!@#$%BADERROR!@#$%"
      Exit Function
    End If

    Exit Function
ErrHandler:
    ' Errors during cleanup are ignored so that the message box and the ERROR result still happen.
    On Error Resume Next
    gObjWbook = Nothing
    If Not gObjExcel Is Nothing Then gObjExcel.Quit()
    gObjExcel = Nothing

    Share.MsgBox("An error occurred in Check for Finalized BPT.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " & Err.Description & " (" & Err.Number & ")" & vbNewLine & vbNewLine & "Debug Message =" & sError)
    CheckForFinalizedBPT = "!@#$%ERROR!@#$%"
    Exit Function
ExcelErrHandler:
    Resume Next
    On Error Resume Next
    gObjWbook = Nothing
    If Not gObjExcel Is Nothing Then gObjExcel.Quit()
    gObjExcel = Nothing
    Share.MsgBox("An error has occurred trying to access Excel.  Please see your System Administrator for assistance." & vbNewLine & vbNewLine & "Error:" & Err.Description & " (" & Err.Number & ")" & vbNewLine & vbNewLine & "Location: " & sError)
    CheckForFinalizedBPT = "!@#$%EXCELERROR!@#$%"
    Exit Function
  End Function

End Module
