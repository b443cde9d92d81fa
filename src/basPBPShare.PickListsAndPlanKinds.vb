' Provides shared helpers: a membership test over a picklist array, a query for screen sets whose
' names start with WKSHTB, a check that locates last year's PBP data files before a copy, and
' string tests that classify plan type codes. ValidatePriorYearFiles reads the DataPath setting
' and the shared pubcurrent and pubprior values. When it succeeds in the non-VBID case, it leaves
' a Jet connection string in its ByRef argument for the caller to use. The plan-type tests all go
' through Equals, which matches one string against a list of candidates.
Imports Microsoft.VisualBasic.FileIO

Partial Module basPBPShare

    Public Structure OSB_SECTD_VAL_TYPE
        Dim AMOField() As Boolean
        Dim SectDOSB() As Boolean
        Dim CategoryID() As String
    End Structure
    ''' <summary>
    ''' Scans PicklistArr from index 0 for an element equal to PicklistCheck and returns the string
    ''' "1" if one is found, otherwise "0". The loop stops at a match or once Looper passes UBound -
    ''' 1, so it never moves past the last index. For an array 0 to 2, it stops at Looper = 2 at the
    ''' latest, and the check after the loop tests that last element.
    ''' </summary>
    Function PickListValue(ByVal PicklistArr As Array, ByVal PicklistCheck As String) As Object

        ' Runtime errors in the scan are not raised to the caller; execution carries on at the
        ' next statement.
        On Error Resume Next

        Dim Looper As Integer
        Dim ThisPicklistCheck As Object

        ThisPicklistCheck = Nothing
        Looper = 0
        Do Until PicklistArr(Looper) = PicklistCheck Or Looper > UBound(PicklistArr) - 1
            Looper = Looper + 1
        Loop

        ' This second test is needed because the loop also ends, without a match, when it reaches
        ' the last index.
        If PicklistArr(Looper) = PicklistCheck Then
            ThisPicklistCheck = "1"
        Else
            ThisPicklistCheck = "0"
        End If

        PickListValue = ThisPicklistCheck

    End Function

    ''' <summary>
    ''' Returns the name, list title and status variable of each screen set whose name begins with
    ''' WKSHTB, from the dictionary connection and sorted by the order column.
    ''' </summary>
    Function GetSectionBCatNames() As DataSet
        Dim ssql As String
        Dim rs As DataSet
        ssql = "SELECT screensetname,listtitle,statusvar FROM screensets WHERE screensetname LIKE 'WKSHTB%' ORDER BY screensets.order"
        rs = OpenRecordset(ssql, PBPDictConn, Nothing)
        Return rs
    End Function

    ''' <summary>
    ''' Confirms that the prior-year data files can be found before a copy, and returns False after
    ''' telling the user why if they cannot. With isVbid False, both the PBP and VBID_PBP files are
    ''' required and the user must accept a confirmation. With isVbid True, only the VBID_PBP file
    ''' is looked for and no prompt appears.
    ''' </summary>
    Function ValidatePriorYearFiles(ByRef priorConn As String, Optional ByVal isVbid As Boolean = False) As Boolean

        Dim DataPath As String, DataPath2 As String
        Dim pathP As String, pathP2 As String
        Dim pathV As Object, pathV2 As Object
        Dim NoPathFound As Boolean = False
        Dim NoFileFound As Boolean = False
        Dim prefix As String = If(isVbid, "VBID_PBP", "PBP")
        DataPath = My.MySettings.Default.DataPath
        ' The first folder is the configured DataPath with the pubcurrent text changed to
        ' pubprior; the second is DataPath unchanged. If DataPath does not contain the pubcurrent
        ' text, both folders are the same path.
        DataPath = Replace(DataPath, pubcurrent, pubprior)
        DataPath2 = My.MySettings.Default.DataPath

        ' The folder check fails only when neither folder exists.
        If Not My.Computer.FileSystem.DirectoryExists(DataPath) Then
            If Not My.Computer.FileSystem.DirectoryExists(DataPath2) Then
                NoPathFound = True
            End If
        End If

        If NoPathFound = True Then
            MsgBox("The PBP data from " + pubprior + " can only be copied from one of the following folders: " + vbCrLf + vbCrLf + DataPath + " (used first if file found in folder)" + vbCrLf + vbCrLf + DataPath2 + " (used if file not found in first folder)" + vbCrLf + vbCrLf + "Neither folder exists so the copy action cannot continue." + vbCrLf + vbCrLf + "Copy PBP" + pubprior + ".MDB and VBID_PBP" + pubprior + ".MDB from last year's PBP software installation (local or network) into one of these folders and try again.")
            Return False
        Else
            pathP = QualifyPath(DataPath) + prefix + pubprior + ".MDB"
            pathP2 = QualifyPath(DataPath2) + prefix + pubprior + ".MDB"
            ' pathV and pathV2 are tested only when isVbid is False, where prefix is PBP and they
            ' therefore name VBID_PBP files.
            pathV = QualifyPath(DataPath) + "VBID_" + prefix + pubprior + ".MDB"
            pathV2 = QualifyPath(DataPath2) + "VBID_" + prefix + pubprior + ".MDB"

            Dim pathV2Flag As Object = False
            If Not My.Computer.FileSystem.FileExists(pathP) Then
                If Not My.Computer.FileSystem.FileExists(pathP2) Then
                    NoFileFound = True
                Else
                    pathP = pathP2
                    ' priorConn is rewritten only in the non-VBID case, pointing at whichever
                    ' folder held the PBP file; with isVbid True the caller's value is kept.
                    priorConn = If(isVbid, priorConn, "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" + QualifyPath(DataPath2) + prefix + pubprior + ".mdb")

                End If
            Else
                priorConn = If(isVbid, priorConn, "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Data Source=" + QualifyPath(DataPath) + prefix + pubprior + ".mdb")
            End If
            If Not isVbid Then
                ' The VBID file is accepted from either folder, regardless of which folder the PBP
                ' file was found in.
                If Not My.Computer.FileSystem.FileExists(pathV) Then
                    'NOTE: Will get here if no Location 1 for the PathV
                    'So then it jumps to the -2 path and if data file does not exist in Location 2 then sets both files to Nothing Found ("true" flag)
                    If Not My.Computer.FileSystem.FileExists(pathV2) Then
                        pathV2Flag = True
                    End If
                Else
                    'NOTE: No need to do anything else
                End If

                ' A file missing from both folders fails the whole check.
                If NoFileFound = True Or pathV2Flag = True Then
                    NoFileFound = True
                End If
            End If

            If NoFileFound = True Then
                MsgBox("The PBP data from " + pubprior + " can only be copied from one of the following locations: " + vbCrLf + vbCrLf + _
                                "Location 1: (used first if found)" + vbCrLf + QualifyPath(DataPath) + "PBP" + pubprior + ".MDB" + vbCrLf + "and" + vbCrLf + QualifyPath(DataPath) + "VBID_PBP" + pubprior + ".MDB" + vbCrLf + vbCrLf + _
                                "Location 2: (used if file not found in first folder)" + vbCrLf + QualifyPath(DataPath2) + "PBP" + pubprior + ".MDB" + vbCrLf + "and" + vbCrLf + QualifyPath(DataPath2) + "VBID_PBP" + pubprior + ".MDB" + vbCrLf + vbCrLf + _
                                  "Neither location contains the 2 required files so the copy action cannot continue." + vbCrLf + vbCrLf + _
                                  "Copy PBP" + pubprior + ".MDB and VBID_PBP" + pubprior + ".MDB from last year's PBP software installation (local or network) into one of these folders and try again.")
                Return False
            End If
        End If


        ' Only the non-VBID path asks for confirmation, and any answer other than OK cancels with
        ' False.
        If Not isVbid Then
            'NOTE: If we got to this point then pathP is pointing to Location 1 if the file was found there
            'Otherwise, it is looking in Location 2 or if "NoFileFound" then we have already exited above
            If FuOKCancelMsgBox("Note: The following required data files have been detected in the following location: " + vbCrLf + vbCrLf + pathP + vbCrLf + "and" + vbCrLf + pathP.Replace("PBP" + pubprior, "VBID_PBP" + pubprior) + vbCrLf + vbCrLf + _
                        "These are the data files that will be used to copy " & pubprior & " data from.  If you wish to use a different data files from " & pubprior & " then you should replace the data files in this folder with the PBP" + pubprior + ".MDB and VBID_PBP" + pubprior + ".MDB files that you want to copy from. OK to continue?") <> MsgBoxResult.Ok Then
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Plan type codes are compared as exact strings, so "48" matches but "048" or " 48" does not.
    ''' </summary>
    Function isMMP(ByVal plantype As String) As Boolean
        Return Equals(plantype, "48", "49")
    End Function
    Function isPPO(ByVal plantype As String) As Boolean
        Return Equals(plantype, "04", "31", "44", "47")
    End Function
    Function isCostPlan(ByVal plantype As String) As Boolean
        Return Equals(plantype, "18", "19")
    End Function
    ''' <summary>
    ''' Returns True when item_value equals any entry of checkFor, testing in order and stopping at
    ''' the first match; for Equals("31", "04", "31", "44", "47") the second entry matches. VB
    ''' string comparison treats Nothing and "" alike, so an unset or empty value returns False at
    ''' once. An empty checkFor list also gives False.
    ''' </summary>
    Function Equals(ByVal item_value As String, ByVal ParamArray checkFor() As String) As Boolean
        Dim val As String
        If item_value = Nothing Then Return False
        For Each val In checkFor
            If item_value = val Then
                Return True
            End If
        Next
        Return False
    End Function
End Module
