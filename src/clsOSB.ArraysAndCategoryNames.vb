' Turns a subsection code into a list of field-name fragments, then fills a caller's dictionary
' with the matching field names from the master table. BuildTmpOpSupArrays picks the fragments and
' hands them to FillOSBTabFldCols. FillOSBTabFldCols reads the master rows, shares one cached
' DataSet under CacheLookup.AMOVARS / "NOSCREEN", and keeps the rows IsAMOField accepts. Two
' further subs fill arrays of category labels: one from a fixed list, one from
' Load_Services_SubCat. Errors are either shown in a message box or dropped, and none is passed
' back to the caller.
Partial Public Class clsOSB


    ''' <summary>
    ''' Each parent code expands to all of its children, so ";B4;" yields "_B4A_", "_B4B_" and
    ''' "_B4C_", while ";B4B;" yields only "_B4B_". The list, the untrimmed subsection and the
    ''' caller's dictionary then go to FillOSBTabFldCols, which adds to that dictionary in place.
    ''' </summary>
    Public Sub BuildTmpOpSupArrays(ByVal inSubsection As String, ByRef inTmpFields As Dictionary(Of String, String))


        ' Description., Sorts through OSP variables and builds array for the specific subsection variables.  Array is called tmpopsup

        ' Called by , Summary_Format

        ' Calls , FillOSBTabFldCols

        ' Arguments:  1. instsubsection, String
        '           2. Byref - inTmpFields, Dictionary

        ' Local variables
        Dim inTestStrArray As New List(Of String)  'has all the items instopsubsection needs
        Dim inTestStr As String

        ' Any runtime error jumps to the message box below, so the dictionary keeps whatever was
        ' added before the failure and the caller is not told.
        On Error GoTo InnerError
        ' Trim removes only leading and trailing spaces, so the code must otherwise match a Case
        ' exactly, including both semicolons. The untrimmed value is still what FillOSBTabFldCols
        ' receives.
        inTestStr = Trim(inSubsection)     'user should not be able to send in blank

        Select Case inTestStr
            Case ";B1;" : inTestStrArray.Add("_B1A_") : inTestStrArray.Add("_B1B_")
            Case ";B1A;" : inTestStrArray.Add("_B1A_")
            ' Codes ending in an extra "B", such as ";B1AB;", ";B1BB;" and ";B2B;", give the same
            ' fragments as the code without it.
            Case ";B1AB;" : inTestStrArray.Add("_B1A_")
            Case ";B1B;" : inTestStrArray.Add("_B1B_")
            Case ";B1BB;" : inTestStrArray.Add("_B1B_")
            Case ";B2;" : inTestStrArray.Add("_B2_")
            Case ";B2B;" : inTestStrArray.Add("_B2_")
            Case ";B3;" : inTestStrArray.Add("_B3_")
            Case ";B4;" : inTestStrArray.Add("_B4A_") : inTestStrArray.Add("_B4B_") : inTestStrArray.Add("_B4C_")
            Case ";B4A;" : inTestStrArray.Add("_B4A_")
            Case ";B4B;" : inTestStrArray.Add("_B4B_")
            Case ";B4C;" : inTestStrArray.Add("_B4C_")
            Case ";B5;" : inTestStrArray.Add("_B5_")
            Case ";B6;" : inTestStrArray.Add("_B6_")
            ' ";B7;" is the widest expansion, with nine fragments from "_B7A_" to "_B7I_".
            Case ";B7;" : inTestStrArray.Add("_B7A_") : inTestStrArray.Add("_B7B_") : inTestStrArray.Add("_B7C_") : inTestStrArray.Add("_B7D_") : inTestStrArray.Add("_B7E_") : inTestStrArray.Add("_B7F_") : inTestStrArray.Add("_B7G_") : inTestStrArray.Add("_B7H_") : inTestStrArray.Add("_B7I_")
            Case ";B7A;" : inTestStrArray.Add("_B7A_")
            Case ";B7B;" : inTestStrArray.Add("_B7B_")
            Case ";B7C;" : inTestStrArray.Add("_B7C_")
            Case ";B7D;" : inTestStrArray.Add("_B7D_")
            Case ";B7E;" : inTestStrArray.Add("_B7E_")
            Case ";B7F;" : inTestStrArray.Add("_B7F_")
            Case ";B7G;" : inTestStrArray.Add("_B7G_")
            Case ";B7H;" : inTestStrArray.Add("_B7H_")
            Case ";B7I;" : inTestStrArray.Add("_B7I_")
            Case ";B8;" : inTestStrArray.Add("_B8A_") : inTestStrArray.Add("_B8B_")
            Case ";B8A;" : inTestStrArray.Add("_B8A_")
            Case ";B8B;" : inTestStrArray.Add("_B8B_")
            Case ";B9;" : inTestStrArray.Add("_B9A_") : inTestStrArray.Add("_B9B_") : inTestStrArray.Add("_B9C_") : inTestStrArray.Add("_B9D_") : inTestStrArray.Add("_B9E_")
            Case ";B9A;" : inTestStrArray.Add("_B9A_")
            Case ";B9B;" : inTestStrArray.Add("_B9B_")
            Case ";B9C;" : inTestStrArray.Add("_B9C_")
            Case ";B9D;" : inTestStrArray.Add("_B9D_")
            Case ";B9E;" : inTestStrArray.Add("_B9E_")
            Case ";B10;" : inTestStrArray.Add("_B10A_") : inTestStrArray.Add("_B10B_")
            Case ";B10A;" : inTestStrArray.Add("_B10A_")
            Case ";B10B;" : inTestStrArray.Add("_B10B_")
            ' For B11 the first child fragment is "_B11_" rather than "_B11A_", and ";B11A;" below
            ' also maps to "_B11_".
            Case ";B11;" : inTestStrArray.Add("_B11_") : inTestStrArray.Add("_B11B_") : inTestStrArray.Add("_B11C_")
            Case ";B11A;" : inTestStrArray.Add("_B11_")
            Case ";B11B;" : inTestStrArray.Add("_B11B_")
            Case ";B11C;" : inTestStrArray.Add("_B11C_")
            Case ";B12;" : inTestStrArray.Add("_B12_")
            Case ";B13;" : inTestStrArray.Add("_B13A_") : inTestStrArray.Add("_B13B_") : inTestStrArray.Add("_B13C_") : inTestStrArray.Add("_B13D_") : inTestStrArray.Add("_B13E_") : inTestStrArray.Add("_B13F_") : inTestStrArray.Add("_B13G_")
            Case ";B13A;" : inTestStrArray.Add("_B13A_")
            Case ";B13B;" : inTestStrArray.Add("_B13B_")
            Case ";B13C;" : inTestStrArray.Add("_B13C_")
            Case ";B13D;" : inTestStrArray.Add("_B13D_")
            Case ";B13E;" : inTestStrArray.Add("_B13E_")
            Case ";B13F;" : inTestStrArray.Add("_B13F_")
            Case ";B13G;" : inTestStrArray.Add("_B13G_")
            Case ";B14;" : inTestStrArray.Add("_B14A_") : inTestStrArray.Add("_B14B_") : inTestStrArray.Add("_B14C_") : inTestStrArray.Add("_B14D_") : inTestStrArray.Add("_B14E_")
            Case ";B14A;" : inTestStrArray.Add("_B14A_")
            Case ";B14B;" : inTestStrArray.Add("_B14B_")
            Case ";B14C;" : inTestStrArray.Add("_B14C_")
            Case ";B14D;" : inTestStrArray.Add("_B14D_")
            Case ";B14E;" : inTestStrArray.Add("_B14E_")
            Case ";B15;" : inTestStrArray.Add("_B15_")
            Case ";B16;" : inTestStrArray.Add("_B16A_") : inTestStrArray.Add("_B16B_")
            Case ";B16A;" : inTestStrArray.Add("_B16A_")
            Case ";B16B;" : inTestStrArray.Add("_B16B_")
            Case ";B17;" : inTestStrArray.Add("_B17A_") : inTestStrArray.Add("_B17B_")
            Case ";B17A;" : inTestStrArray.Add("_B17A_")
            Case ";B17B;" : inTestStrArray.Add("_B17B_")
            Case ";B18;" : inTestStrArray.Add("_B18A_") : inTestStrArray.Add("_B18B_")
            Case ";B18A;" : inTestStrArray.Add("_B18A_")
            Case ";B18B;" : inTestStrArray.Add("_B18B_")
            Case ";B20;" : inTestStrArray.Add("_B20_")
            ' The C codes use the fragments "_C_VT_MO" and "_C_POS_", and ";C;" adds both of them.
            Case ";C;" : inTestStrArray.Add("_C_VT_MO") : inTestStrArray.Add("_C_POS_")        'MOVED C to end of B20 per BR977-3
            Case ";CVT;" : inTestStrArray.Add("_C_VT_MO")
            Case ";CPOS;" : inTestStrArray.Add("_C_POS_")
            ' An unmatched or blank code leaves the list empty. The call still runs, and
            ' IsAMOField then decides with no fragments.
            Case Else    ' creates a blank array if the strArray is blank.

        End Select

        '10/23 changed inTempVarray content from master.varname to master.pcfileprefix
        FillOSBTabFldCols(inTmpFields, inSubsection, inTestStrArray)

        ' Leaves before the label so the error handler only runs when an error has jumped to it.
        Exit Sub

InnerError:

        ' Shows Err.Description and then exits without rethrowing.
        MsgBox("An error occurred in clsOSB.buildTmpOpSupArrays.  Please see your System Administrator." & ControlChars.CrLf &
         ControlChars.CrLf & "Error is:  " & Err.Description)

        Exit Sub

    End Sub



    ''' <summary>
    ''' Walks every master row flagged isamovar = -1. Unless the subsection is empty, it drops rows
    ''' that IsAMOField rejects for the subsection and fragment list. Each surviving fieldname
    ''' becomes a key with its pcfile as the value.
    ''' </summary>
    Public Sub FillOSBTabFldCols(ByRef InFieldCol As Dictionary(Of String, String), ByVal inSubsection As String, ByVal inTestStrArray As List(Of String))


        ' Description:  Takes the list(of string) from function buildtmpOPSupArrays and fill Array with the varname names needed for
        '               for the subsection indicated.

        ' Called by , buildtmpOPsupArrays

        ' Calls , IsAMOField, PbpDictConn, openRecordset

        'ByRef Arguments:  InFieldCol

        ' Arguments:  instsubsection, String
        '          InTestStrArray as List(Of String)

        ' Local variables
        Dim locMasterRS As DataSet
        Dim locSqlStr As String
        Dim locIdx As Integer

        On Error GoTo Inner_Error

        ' Ordering by master.id makes new keys enter the dictionary in id order.
        locSqlStr = "select pcfile,fieldname from master where isamovar=-1 order by master.id"

        ' Only the first call queries the database; later calls reuse the DataSet stored under
        ' AMOVARS / "NOSCREEN" until that entry leaves the cache.
        If publicData.Contains(CacheLookup.AMOVARS, "NOSCREEN") Then
            locMasterRS = publicData(CacheLookup.AMOVARS).Item("NOSCREEN")
        Else
            ' The loop below expects the returned DataSet to hold a table named "BASE".
            locMasterRS = Transaction.OpenRecordset(locSqlStr, PbpDictConn, Nothing)

            'Save the recordset to local cache
            publicData.Add(locMasterRS, CacheLookup.AMOVARS, "NOSCREEN")
        End If

        ' For example, with three rows and a filter that keeps two of them, only those two
        ' fieldnames can be added.
        For locIdx = 0 To locMasterRS.Tables("BASE").Rows.Count - 1
            With locMasterRS.Tables("BASE").Rows(locIdx)
                ' In VB, comparing a String with Nothing treats Nothing as "". So both an empty
                ' and a Nothing subsection skip the filter, and every flagged row is added.
                If inSubsection <> Nothing Then
                    If Not IsAMOField(inSubsection, inTestStrArray, .Item("fieldname")) Then
                        Continue For
                    End If
                End If
                '10/23 changed output from master.varname to master.pcfileprefix

                If Not InFieldCol.ContainsKey(.Item("fieldname")) Then
                    ' A fieldname already in the dictionary keeps its existing pcfile, so the
                    ' first value wins. This holds both for keys the caller put in earlier and for
                    ' duplicates across rows.
                    InFieldCol.Add(.Item("fieldname"), .Item("pcfile"))
                End If
            End With
        Next

        locMasterRS.Dispose()

        Exit Sub

Inner_Error:

        ' Error 457 resumes at the statement after the one that failed. Any other error shows the
        ' message and ends the sub with the loop unfinished.
        If Err.Number = 457 Then
            Resume Next
        End If
        MsgBox("An error occurred in clsOSB.FillOSBTabFldCols.  Please see your System Administrator." & ControlChars.CrLf &
               ControlChars.CrLf & "Error is:  " & Err.Description)

    End Sub

    'OSP Category List,Expanded Benefits
    Public Sub Load_OSP_Cat_Names(ByVal locOSP_Cat_Names As String())
        'NOTE: Matching DB is in PC_OSP table, in PC_DB.mdb

        On Error Resume Next

        ' Slots 1 to 57 are filled and slot 0 is never written. The array is passed ByVal, but
        ' because an array is a reference, the caller's own elements change. Under On Error Resume
        ' Next, an array shorter than 58 elements just skips the assignments that fall out of
        ' range. The labels carry uneven trailing spaces, so their lengths differ.
        locOSP_Cat_Names(1) = "#1a Inpat Hosp Acute             "
        locOSP_Cat_Names(2) = "#1b Inpatient Psych Hosp         "
        locOSP_Cat_Names(3) = "#2  SNF                          "
        locOSP_Cat_Names(4) = "#3  Cardiac Rehabilitation Services "
        locOSP_Cat_Names(5) = "#3  Intensive Cardiac Rehabilitation Services "
        locOSP_Cat_Names(6) = "#3  Pulmonary Rehabilitation Services "
        locOSP_Cat_Names(7) = "#3  SET for PAD Services             "
        locOSP_Cat_Names(8) = "#4a Emergency/Post-Stabilization Services "
        locOSP_Cat_Names(9) = "#4b Urgently Needed Services         "
        locOSP_Cat_Names(10) = "#4c Worldwide Coverage         "
        locOSP_Cat_Names(11) = "#5  Partial Hospitalization      "
        locOSP_Cat_Names(12) = "#6  Home Health Services         "
        locOSP_Cat_Names(13) = "#7a Primary Care Physician       "
        locOSP_Cat_Names(14) = "#7b Chiropractic Services        "
        locOSP_Cat_Names(15) = "#7c Occupational Therapy         "
        locOSP_Cat_Names(16) = "#7d Physician Specialist         "
        locOSP_Cat_Names(17) = "#7e Mental Health                "
        locOSP_Cat_Names(18) = "#7f Podiatry Services            "
        locOSP_Cat_Names(19) = "#7g Other Health Care            "
        locOSP_Cat_Names(20) = "#7h Psychiatric Services         "
        locOSP_Cat_Names(21) = "#7i PT and SP Services           "
        locOSP_Cat_Names(22) = "#7j Additional Telehealth Services  "
        locOSP_Cat_Names(23) = "#7k Opioid Treatment Services       "
        locOSP_Cat_Names(24) = "#8a Diabetes Procedures/Test/Lab Benefits"
        locOSP_Cat_Names(25) = "#8b Outpat X-Rays                "
        locOSP_Cat_Names(26) = "#9a Outpat Hospital              "
        locOSP_Cat_Names(27) = "#9b Ambulatory Surgical Center (ASC) Services"
        locOSP_Cat_Names(28) = "#9c Outpatient Substance Abuse   "
        locOSP_Cat_Names(29) = "#9d Outpatient Blood Services     "
        locOSP_Cat_Names(30) = "#10a Ambulance                   "
        locOSP_Cat_Names(31) = "#10b Transportation              "
        locOSP_Cat_Names(32) = "#11a DME                         "
        locOSP_Cat_Names(33) = "#11b Prosthetics/Medical Supplies"
        locOSP_Cat_Names(34) = "#11c Diabetic Supplies and Services"
        locOSP_Cat_Names(35) = "#12 Dialysis Services      "
        locOSP_Cat_Names(36) = "#13a Acupuncture                 "
        locOSP_Cat_Names(37) = "#13b Over-the-Counter (OTC) Items and Services"
        locOSP_Cat_Names(38) = "#13c Meal Benefit                "
        locOSP_Cat_Names(39) = "#13d Other 1                     "
        locOSP_Cat_Names(40) = "#13e Other 2                     "
        locOSP_Cat_Names(41) = "#13f Other 3                     "
        locOSP_Cat_Names(42) = "#13g Higly Integrated D-SNP      "
        locOSP_Cat_Names(43) = "#14a Medicare-covered Zero Dollar Preventive Services"
        locOSP_Cat_Names(44) = "#14b Supplemental Preventive Health "
        locOSP_Cat_Names(45) = "#14c Supplemental Education/Health Management Programs "
        locOSP_Cat_Names(46) = "#14d Kidney Disease Education Services       "
        locOSP_Cat_Names(47) = "#14e Other Medicare-covered Preventive Services       "
        locOSP_Cat_Names(48) = "#15 N/A                          "
        locOSP_Cat_Names(49) = "#16a Preventive Dental           "
        locOSP_Cat_Names(50) = "#16b Comprehensive Dental        "
        locOSP_Cat_Names(51) = "#17a Eye Exams                   "
        locOSP_Cat_Names(52) = "#17b Eyewear                    "
        locOSP_Cat_Names(53) = "#18a Hearing Exams               "
        locOSP_Cat_Names(54) = "#18b Hearing Aids                "
        locOSP_Cat_Names(55) = "#20 Outpatient Prescription Drugs"
        ' The last two slots, 56 and 57, hold labels with no "#" number.
        locOSP_Cat_Names(56) = "POS Option                       "
        locOSP_Cat_Names(57) = "Visitor/Travel Program           "

locExit:

    End Sub

    ''' <summary>
    ''' Unlike Load_OSP_Cat_Names, this sub replaces the caller's array (ByRef) with a new
    ''' zero-based array. The values come from Load_Services_SubCat(inFieldname, False).
    ''' </summary>
    Public Sub Load_OSP_NonMedicare_Cat_Names(ByVal inFieldname As String, ByRef locOSP_Cat_Names As String())

        Dim locServiceCatList As List(Of KeyValuePair(Of String, String))
        On Error GoTo ExitThis

        ' Any error from here on jumps straight to ExitThis. If it happens before the assignment
        ' below, the caller's array is left unchanged.
        locServiceCatList = Load_Services_SubCat(inFieldname, False)

        ' Only the Value of each pair is kept, in list order, so the first pair's value ends up at
        ' index 0 and the keys are dropped.
        locOSP_Cat_Names = locServiceCatList.Select(Function(x) x.Value).ToArray()

' Errors end here silently, and the caller cannot tell a failure from an empty list.
ExitThis:

    End Sub

End Class
