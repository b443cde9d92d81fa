Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Partial Module basPBPShare
	' Help file constants (see hlpMSKDocViewer.bas)
	
	Public Const HH_HELP_CONTEXT As Integer = 15
	' Opens the Help creating context-sensitive windows.
	' dwData points to a mapped numeric value in the [MAP] section of the help file.
	Public gsPBPHelpFileName As String = "PBPHELP2022.CHM"

    ''' <summary>
    ''' Ansi marshalling matches the HtmlHelpA entry point. With HH_HELP_CONTEXT, dwData carries the
    ''' numeric context ID from the help file's [MAP] section.
    ''' </summary>
    Public Declare Ansi Function HTMLHelp_BaseCall Lib "hhctrl.ocx" Alias "HtmlHelpA" (ByVal hWnd As IntPtr, ByVal lpHelpFile As String, ByVal uCommand As Integer, ByVal dwData As Integer) As Integer

    Public SpecialStartupSAPI As Boolean ' For launching PBP or MSKView that is properly communicating with its sibling.

    Public DEWindowTop As Integer
    Public DEWindowLeft As Integer
    ''' <summary>
    ''' "MAX" is the starting window-state value.
    ''' </summary>
    Public DEWindowState As String = "MAX"

    Public Const MAXLEN_NOTES_FIELD As Integer = 3000
    Public Const MAXLEN_PARTD_NOTES_FIELD As Integer = 225
    Public Const MAXLEN_B14C_NOTES_FIELD As Integer = 1000
    Public Const MAXLEN_B19AB_NOTES_FIELD As Integer = 2000
    Public Const MAXLEN_MRX_DISEASE_STATES_NOTES_FIELD As Integer = 250

    Public Const nonsense As String = "xyaac"

    Public CurrentPlanOptions As Collection
    Public Const cPlanOptionYES As Integer = 1
    Public Const cPlanOptionNO As Integer = 2
    Public Const cPlanOptionOPTIONAL As Integer = 3

    Public CurrentPlan As String = Nothing
    Public CurrentContract As String = Nothing
    Public CurrentServiceCategory As Integer = 1
    Public CurrentQID As String = Nothing
    Public CurrentUser As String = Nothing
    Public CurrentUserAccessLevel As String = Nothing
    Public CurrentStandBid_B_Flag As String = Nothing
    Public CurrentStandBid_C_Flag As String = Nothing
    Public CurrentStandBid_D_Flag As String = Nothing

    ''' <summary>
    ''' The Jet 4.0 OLE DB provider is available only to 32-bit processes. This string is built
    ''' once, when the module is first used.
    ''' </summary>
    Public PBPDictConn As String = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" & Share.QualifyPath(Application.StartupPath) & "pbpdict2022.mdb"
    Public PBPDataConn As String = Nothing
    Public PBPPlansConn As String = Nothing
    Public VBIDDataConn As String = Nothing

    Public doubleHardReturn As String = vbCrLf & vbCrLf
    Public gaSectBCatNames As New List(Of String)

    ' //////////////////////////////////////////////////////////////////
    ' GLOBAL CONSTANTS
    ' //////////////////////////////////////////////////////////////////
    '
    ' Version Control System (Version ID String) constants
    Public Const fu_internal_version As String = "22.0.2.1T"
    '
    Public Const Version_ID As String = "2022.T1"
    ' Version Control System (Version Date String) constants
    Public Version_Date As String
    '
    ' Names of the Bid Pricing Tool files.
    Public Const BPT_MA_FILENAME As String = "BPT2022MA.XLSM"
    Public Const BPT_PD_FILENAME As String = "BPT2022PD.XLSM"
    Public Const BPT_MSA_FILENAME As String = "BPT2022MSA.XLSM"
    '2012 BPT: rename SNP to ESRD-SNP
    Public Const BPT_ESRDSNP_FILENAME As String = "BPT2022ESRD-SNP.XLSM"
    '
    ' Beginning with 2008, move the entire MSS structure two backwards for step-up.
    ' Step-up for eligibility in MSS & PLC is now based on Cat 13 being the last Cat
    ' prior to the Data Categories and the OON Categories.
    Public Const STEPUP_DATAPOSITIONS As String = ";7b;7f;10b;16a;16b;17a;17b;18a;18b;"

    ''' <summary>
    ''' This array holds the same codes, in the same order, as STEPUP_DATAPOSITIONS.
    ''' </summary>
    Public STEPUP_position_array() As String = {"7b", "7f", "10b", "16a", "16b", "17a", "17b", "18a", "18b"}
    '
    Public Const PFFS_PLAN_TYPES As String = ";09;40;08;"
    ' FORMAT: see GetCitationNumber
    Public Const PLANTYPES_FOR_SERVICE_AREA_REGIONS As String = ";29;31;"
    ' FORMAT: see GetCitationNumber
    Public Const gSubmitDeadlineDate As String = "June 09th"

    Public hasSeenMembershipPopup As Boolean
    Public DontAskAgainMA As Boolean
    Public DontAskAgainPD As Boolean
    Public OverWriteMABPT As Boolean
    Public OverWritePDBPT As Boolean

    Public Const Contract_Year As String = "2022"

    Public Const PARTD_ONLY_PLANTYPES As String = ";29;30;32;"

    Public Const cMRX_ICL_GROUPTYPE As Integer = 1
    Public Const cMRX_OOPT_GROUPTYPE As Integer = 2
    Public Const cMRX_GAP_GROUPTYPE As Integer = 3
    Public Const cMRX_PS_GROUPTYPE As Integer = 4

    Public Const giMaxOSBCnt As Integer = 57
    Public Const giMaxSectBCnt As Integer = 20

    ' List of positions supporting VBID
    Public VBID_position_array() As String = {"1a", "1b", "2", "3", "4c", "7b", "7f", "9d", "10b", "13a", "13b", "13c", "13d", "13e", "13f", "13i", "13i-O", "14b", "14c", "16a", "16b", "17a", "17b", "18a", "18b"}
    ''' <summary>
    ''' These titles follow the same nine positions, in the same order, as STEPUP_position_array, so
    ''' one index serves both arrays.
    ''' </summary>
    Public OPTOON_title_array() As String = {"#7b Chiropractic Services", "#7f Podiatry Services", "#10b Transportation", "#16a Preventive Dental", "#16b Comp Dental", "#17a Eye Exams", "#17b Eyewear", "#18a Hearing Exams", "#18b Hearing Aids"}

    ' Formats the QID from contract, plan and segment.
    ' This handles Makeb3id and MKSView
    Public Function FormatQID(ByVal ContractId As String, ByVal PlanID As String, ByVal SegmentID As String) As String
        ' On Error Resume Next

        Dim strQid As String

        ' The segment is zero-padded to three characters. For example, "H1234", "001", "1" gives
        ' "H1234001001". Segments that are empty or have three or more characters are appended
        ' unchanged.
        If Len(SegmentID) = 1 Then

            strQid = ContractId & PlanID & "00" & SegmentID

        Else

            If Len(SegmentID) = 2 Then

                strQid = ContractId & PlanID & "0" & SegmentID

            Else

                strQid = ContractId & PlanID & SegmentID

            End If

        End If

        FormatQID = strQid

    End Function

    ' Does the work of displaying the help topic for specific forms.
    Public Sub GetGeneralHelpNew(ByVal lochWnd As Form, ByVal locHelpContext As String)
        ' On Error Resume Next


        If My.Computer.FileSystem.FileExists(Share.QualifyPath(My.Application.Info.DirectoryPath) & gsPBPHelpFileName) = True Then

            ' Here the context is passed as a string topic to the managed help API, not as a
            ' numeric ID.
            Help.ShowHelp(lochWnd, Share.QualifyPath(My.Application.Info.DirectoryPath) & gsPBPHelpFileName, locHelpContext)


        Else

            Call Share.MsgBox("The help file, " & Share.QualifyPath(My.Application.Info.DirectoryPath) & gsPBPHelpFileName & ", could not be found.")

        End If

    End Sub


    ' Does the work of displaying the help topic for specific forms.
    Public Sub GetGeneralHelp(ByVal lochWnd As Long, ByVal locHelpContextID As Integer)
        ' On Error Resume Next

        If My.Computer.FileSystem.FileExists(Share.QualifyPath(My.Application.Info.DirectoryPath) & gsPBPHelpFileName) = True Then

            GetHTMLHelp(lochWnd, Share.QualifyPath(My.Application.Info.DirectoryPath) & gsPBPHelpFileName, locHelpContextID)

        Else

            Call Share.MsgBox("The help file, " & Share.QualifyPath(My.Application.Info.DirectoryPath) & gsPBPHelpFileName & ", could not be found.")

        End If

    End Sub


    ' Displays the help for a given form
    Public Sub GetHTMLHelp(ByVal ParentWindow As Long, ByVal HelpFile As String, ByVal ContextID As Integer)
        ' Any error, such as hhctrl.ocx failing to load, is shown in a message box and not raised
        ' to the caller.
        On Error GoTo ErrorHandler

        ' The Long window handle is wrapped in an IntPtr for the native call.
        HTMLHelp_BaseCall(New IntPtr(ParentWindow), HelpFile, HH_HELP_CONTEXT, ContextID)
        Exit Sub

ErrorHandler:

        Call Share.MsgBox(Err.Description)
        Exit Sub

    End Sub


    ' Determines the number of structural sequences used in a given plan.
    Public Function GetMax(ByRef locVals() As Integer, ByRef WhichItem As Integer) As Integer
        ' On Error Resume Next

        Dim Pntr As Integer, CurrMax As Integer

        CurrMax = 0
        ' Scanning starts at index 1, so element 0 is never considered.
        For Pntr = 1 To UBound(locVals)

            ' Ties keep the first index. If no value is above 0, the result is 0 and WhichItem
            ' keeps its incoming value.
            If locVals(Pntr) > CurrMax Then

                CurrMax = locVals(Pntr)
                WhichItem = Pntr

            End If

        Next Pntr
        GetMax = CurrMax

    End Function


    ' Sets min and max amount based on oop_type and oop_network
    Public Sub GetMOOPAmount(ByVal inPlanType As String, ByVal inOOPType As String, ByVal inOOPNetworkType As String, ByRef MinMOOPAmount As Double, ByRef MaxMOOPAmount As Double)

        Dim locMinAmount As Double = 0
        Dim locMaxAmount As Double = 0

        ' Plan type codes are matched by searching the semicolon-delimited lists, so each list
        ' keeps its leading and trailing semicolons. Any code not in a list, and not "31", leaves
        ' both amounts at 0.
        If (InStr(";01;42;", ";" & inPlanType & ";") > 0) Then ' Remove HMOPOS per REQ-28
            If (inOOPType = "1") Then
                locMinAmount = 0
                locMaxAmount = 3450
            ElseIf (inOOPType = "2") Then
                ' Type 2 starts one cent above the type 1 ceiling of 3450, so the two ranges never
                ' overlap.
                locMinAmount = 3450.01
                locMaxAmount = 7550
            End If

        ElseIf (InStr(";02;43;05;45;", ";" & inPlanType & ";") > 0) Then

            If (inOOPType = "1") Then
                locMinAmount = 0
                locMaxAmount = 3450
            ElseIf (inOOPType = "2") Then
                locMinAmount = 3450.01
                locMaxAmount = 7550
            End If

        ElseIf (InStr(";04;44;47;", ";" & inPlanType & ";") > 0) Then

            If (inOOPType = "1") Then
                If (inOOPNetworkType = "1") Then
                    locMinAmount = 0
                    locMaxAmount = 3450
                ElseIf (inOOPNetworkType = "2") Then
                    ' Amounts stay at zero for network option 2
                Else
                    locMinAmount = 0
                    locMaxAmount = 5150
                End If

            ElseIf (inOOPType = "2") Then

                If (inOOPNetworkType = "1") Then
                    locMinAmount = 3450.01
                    locMaxAmount = 7550
                ElseIf (inOOPNetworkType = "2") Then
                    ' Amounts stay at zero for network option 2
                Else
                    locMinAmount = 3450.01
                    locMaxAmount = 11300
                End If

            End If
            ' ********************************************************
            ' SPECIAL CASE FOR PLAN TYPE = 31
            ' ********************************************************
        ElseIf (inPlanType = "31") Then

            If (inOOPType = "1") Then

                If (inOOPNetworkType = "1") Then
                    locMinAmount = 0
                    locMaxAmount = 3450
                ElseIf (inOOPNetworkType = "2") Then
                    ' Amounts stay at zero for network option 2
                Else
                    locMinAmount = 0
                    locMaxAmount = 5150
                End If

            ElseIf (inOOPType = "2") Then

                If (inOOPNetworkType = "1") Then
                    locMinAmount = 3450.01
                    locMaxAmount = 7550
                ElseIf (inOOPNetworkType = "2") Then
                    ' Amounts stay at zero for network option 2
                Else
                    locMinAmount = 3450.01
                    locMaxAmount = 11300
                End If

            End If

        ElseIf (InStr(";08;09;40;", ";" & inPlanType & ";") > 0) Then

            'Added as per BPT instruction
            '
            If (inOOPType = "1") Then
                locMinAmount = 0
                locMaxAmount = 3450
            ElseIf (inOOPType = "2") Then
                locMinAmount = 3450.01
                locMaxAmount = 7550
            End If

        End If


        ' The ByRef outputs are written only here, so callers always get both values, even when
        ' nothing matched.
        MinMOOPAmount = locMinAmount
        MaxMOOPAmount = locMaxAmount

    End Sub
End Module
