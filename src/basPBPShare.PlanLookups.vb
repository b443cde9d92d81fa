' Plan-level lookups and completion-status upkeep against the PBP databases. Most functions follow
' one pattern: build a SELECT on the pbp table keyed by qid, with quotes doubled by EscapeSqlText,
' read the "BASE" table of the returned DataSet, trim the value and dispose the set.
' SetPBPPlanCompletionStatus reads the columns named by GetStatusFields and weighs them against
' CurrentPlanOptions to set status_a to "4" or "3". When it sets "4", it stamps a completion time
' built with DateReplace and GetTimeZone. Errors mostly go to On Error handlers that show a
' message when ShowErrors is set, or otherwise resume at the statement after the failure.
Imports System.Net
Imports System.Net.HttpWebResponse
Imports System.Xml.XPath
Imports System.IO
Imports System.Drawing.Printing
Imports Microsoft.Office.Interop
Imports ICSharpCode.SharpZipLib
Imports System.Threading
Imports System.Data.SqlClient

Partial Module basPBPShare


    ''' <summary>
    ''' The caller's reference is replaced with a fresh config object rather than filled in. Because
    ''' of On Error Resume Next, a failing query or conversion skips only that step, so any field
    ''' can stay at its default while the rest still run.
    ''' </summary>
    Public Sub GetPBPConfig(ByRef locPBPConfig As clsPBPConfig)
        Dim locds As DataSet = Nothing
        On Error Resume Next


        locPBPConfig = Nothing
        locPBPConfig = New clsPBPConfig
        locPBPConfig.VersionID = Version_ID
        locPBPConfig.VersionDate = Version_Date

        'get PBPPlans dates
        locds = OpenRecordset("SELECT creationdate FROM [user]", PBPPlansConn, Nothing)
        If locds.Tables("BASE").Rows.Count > 0 Then
            With locds.Tables("BASE").Rows(0)
                ' Only the first row of the user table is used, formatted as two-digit month,
                ' two-digit day and four-digit year with slash separators.
                locPBPConfig.PlansDate = CDate(.Item("creationdate")).ToString("MM/dd/yyyy")
            End With
        End If
        locds.Dispose()

        'get PBP versions
        locds = OpenRecordset("SELECT test_qa_version FROM [versions]", PBPDictConn, Nothing)
        If locds.Tables("BASE").Rows.Count > 0 Then
            With locds.Tables("BASE").Rows(0)
                ' The build number comes from the first row of the versions table in the
                ' dictionary database, not from the plan database.
                locPBPConfig.BuildNumber = .Item("test_qa_version").ToString
            End With
        End If
        locds.Dispose()
    End Sub


    ''' <summary>
    ''' Re-evaluates a plan that is already at status "3" or "4" and moves it between them. A plan
    ''' becomes "4" only when every section B, C, D and Rx status fits the option chosen for that
    ''' section in CurrentPlanOptions. Plans at any other status_a are left unchanged, apart from
    ''' the optional reset.
    ''' </summary>
    Public Sub SetPBPPlanCompletionStatus(ByVal locQID As String, ByVal reset_upload_flags As Boolean)
        Dim locds As DataSet
        Dim locHour As String
        Dim locMinutes As String
        Dim locAM_PM As String
        Dim locChkFlag1 As Boolean
        Dim locChkFlag2 As Boolean
        Dim locChkFlag3 As Boolean
        Dim locChkFlag4 As Boolean
        Dim locChkFlag5 As Boolean
        Dim locChkFlag6 As Boolean
        Dim locChkFlagb As Boolean
        Dim locNow As Date
        Dim iCnter As Integer

        On Error GoTo L0

        locds = OpenRecordset("SELECT " & GetStatusFields() & " FROM pbp where qid = '" & EscapeSqlText(locQID) & "' order by qid", PBPDataConn, Nothing)
        For iCnter = 0 To locds.Tables("BASE").Rows.Count - 1
            If reset_upload_flags = True Then
                ' The reset runs once per returned row, before any status checks. A reset plan
                ' therefore loses its completion date, validation and upload marks even if it is
                ' not re-evaluated below.
                TransactionExecute(PBPDataConn, "UPDATE pbp SET CMPLTN_DT=null, acr_validate = Null, uploaded = Null " & _
                                                "WHERE qid = '" & EscapeSqlText(locQID) & "'")
            End If
            ' Appending Nothing turns a DBNull column into an empty string, so Trim and the
            ' comparisons never see DBNull.
            If Trim(locds.Tables("BASE").Rows(iCnter).Item("status_a") & Nothing) = "3" Or _
               Trim(locds.Tables("BASE").Rows(iCnter).Item("status_a") & Nothing) = "4" Then
                locChkFlagb = True
                For iSubCnter = 1 To giMaxSectBCnt
                    ' Option membership is tested by wrapping values in semicolons: option 3 gives
                    ' ";3;", which InStr finds in ";1;3;". Options 1 or 3 need the section status
                    ' to be "3", and option 2 needs it to be empty. The first section B that
                    ' breaks its rule clears the flag and stops the loop.
                    If (InStr(1, ";" & 1 & ";" & 3 & ";", ";" & CurrentPlanOptions("section_b" & Trim(Str(iSubCnter))) & ";") > 0 And _
                        Trim(locds.Tables("BASE").Rows(iCnter).Item("status_b" & Trim(Str(iSubCnter))) & Nothing) <> "3") Or _
                        (CurrentPlanOptions("section_b" & Trim(Str(iSubCnter))) = 2 And _
                        Trim(locds.Tables("BASE").Rows(iCnter).Item("status_b" & Trim(Str(iSubCnter))) & Nothing) <> Nothing) Then
                        locChkFlagb = False
                        Exit For
                    End If
                Next

                ' All three section C options are checked against the single status_c column.
                ' Unlike sections B, D and Rx, option 2 here also accepts a status of "3" as well
                ' as an empty one. Any option value other than 1, 2 or 3 makes the check false.
                If (InStr(1, ";" & 1 & ";" & 3 & ";", ";" & CurrentPlanOptions("section_c_oon") & ";") > 0 And _
                    Trim(locds.Tables("BASE").Rows(iCnter).Item("status_c") & Nothing) = "3") Or _
                    (CurrentPlanOptions("section_c_oon") = 2 And _
                    (Trim(locds.Tables("BASE").Rows(iCnter).Item("status_c") & Nothing) = Nothing Or _
                    Trim(locds.Tables("BASE").Rows(iCnter).Item("status_c") & Nothing) = "3")) Then
                    locChkFlag1 = True
                Else
                    locChkFlag1 = False
                End If

                If (InStr(1, ";" & 1 & ";" & 3 & ";", ";" & CurrentPlanOptions("section_c_pos") & ";") > 0 And _
                    Trim(locds.Tables("BASE").Rows(iCnter).Item("status_c") & Nothing) = "3") Or _
                    (CurrentPlanOptions("section_c_pos") = 2 And _
                    (Trim(locds.Tables("BASE").Rows(iCnter).Item("status_c") & Nothing) = Nothing Or _
                    Trim(locds.Tables("BASE").Rows(iCnter).Item("status_c") & Nothing) = "3")) Then
                    locChkFlag2 = True
                Else
                    locChkFlag2 = False
                End If

                If (InStr(1, ";" & 1 & ";" & 3 & ";", ";" & CurrentPlanOptions("section_c_vt_us") & ";") > 0 And _
                    Trim(locds.Tables("BASE").Rows(iCnter).Item("status_c") & Nothing) = "3") Or _
                    (CurrentPlanOptions("section_c_vt_us") = 2 And _
                    (Trim(locds.Tables("BASE").Rows(iCnter).Item("status_c") & Nothing) = Nothing Or _
                    Trim(locds.Tables("BASE").Rows(iCnter).Item("status_c") & Nothing) = "3")) Then
                    locChkFlag6 = True
                Else
                    locChkFlag6 = False
                End If

                ' Section C counts as satisfied only when the out-of-network, point-of-service and
                ' vt_us checks all pass.
                If locChkFlag1 = True And locChkFlag2 = True And locChkFlag6 = True Then
                    locChkFlag3 = True
                Else
                    locChkFlag3 = False
                End If

                ' For section D, option 2 needs status_d to be empty, and options 1 or 3 need it
                ' to be "3".
                If (InStr(1, ";" & 1 & ";" & 3 & ";", ";" & CurrentPlanOptions("section_d") & ";") > 0 And _
                    Trim(locds.Tables("BASE").Rows(iCnter).Item("status_d") & Nothing) = "3") Or _
                    (CurrentPlanOptions("section_d") = 2 And _
                    Trim(locds.Tables("BASE").Rows(iCnter).Item("status_d") & Nothing) = Nothing) Then
                    locChkFlag4 = True
                Else
                    locChkFlag4 = False
                End If
                ' Section Rx follows the same rule as section D, using the STATUS_RX column.
                If (InStr(1, ";" & 1 & ";" & 3 & ";", ";" & CurrentPlanOptions("section_rx") & ";") > 0 And _
                    Trim(locds.Tables("BASE").Rows(iCnter).Item("STATUS_RX") & Nothing) = "3") Or _
                    (CurrentPlanOptions("section_rx") = 2 And _
                    Trim(locds.Tables("BASE").Rows(iCnter).Item("STATUS_RX") & Nothing) = Nothing) Then
                    locChkFlag5 = True
                Else
                    locChkFlag5 = False
                End If
                ' When every section passes, the plan is marked complete. Otherwise it drops back
                ' to "3", as the Else branch below shows.
                If locChkFlagb = True And locChkFlag3 = True And locChkFlag4 = True And locChkFlag5 = True Then

                    locNow = Now

                    ' The 24-hour hour string decides the suffix through an implicit numeric
                    ' comparison, while the saved time uses the 12-hour "hh" format. For example,
                    ' 14:05:09 is saved as 02:05:09 followed by " PM" and the time zone name.
                    ' DateReplace turns dot or dash date separators from the current culture into
                    ' slashes.
                    locHour = locNow.ToString("HH")
                    If locHour >= 12 Then
                        locAM_PM = " PM"
                    Else
                        locAM_PM = " AM"
                    End If

                    ' CMPLTN_DT is rewritten on both branches, so re-saving a plan that is already
                    ' complete refreshes its timestamp. status_a is written only when it actually
                    ' changes.
                    If locds.Tables("BASE").Rows(iCnter).Item("status_a") <> "4" Then
                        SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & EscapeSqlText(locQID) & "'", "status_a", "4")
                        SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & EscapeSqlText(locQID) & "'", "CMPLTN_DT", DateReplace(locNow.ToString("MM/dd/yyyy hh:mm:ss")) & locAM_PM & Space(1) & GetTimeZone())
                    Else
                        SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & EscapeSqlText(locQID) & "'", "CMPLTN_DT", DateReplace(locNow.ToString("MM/dd/yyyy hh:mm:ss")) & locAM_PM & Space(1) & GetTimeZone())
                    End If
                    ' Each time a plan is judged complete, it is stamped with the running
                    ' Version_ID.
                    SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & EscapeSqlText(locQID) & "'", "[pbpver]", Version_ID)
                Else
                    ' This write is skipped when the plan is already at "3", so repeated calls
                    ' issue no update for it.
                    If locds.Tables("BASE").Rows(iCnter).Item("status_a") <> "3" Then
                        SaveSQLToDBRaw(PBPDataConn, "PBP", "qid = '" & EscapeSqlText(locQID) & "'", "status_a", "3")
                    End If
                End If
            End If
        Next
        locds.Dispose()
        locds = Nothing

        Exit Sub
' When ShowErrors is set, the message is shown and execution falls through to dispose the DataSet
' and exit. Otherwise Resume Next continues at the statement after the one that failed.
L0:
        If ShowErrors = True Then
            MsgBox("An error occurred in SetPBPPlanCompletionStatus.  Please see your System Administrator." & ControlChars.CrLf & ControlChars.CrLf & _
                    "Error is:  " & Err.Description)
        Else
            Resume Next
        End If
        locds.Dispose()
        locds = Nothing
    End Sub


    ''' <summary>
    ''' The function's own return variable is passed to AskQuestion. The value returned is whatever
    ''' that variable holds after the call.
    ''' </summary>
    Public Function FuCustomMsgBox(ByVal locMsg As String) As Integer

        Dim frmCustomMsgBoxForm As New frmCustomMsgBox

        Call frmCustomMsgBoxForm.AskQuestion(locMsg, FuCustomMsgBox)
        frmCustomMsgBoxForm = Nothing

    End Function

    ''' <summary>
    ''' Only "http" and "https" are handled; any other protocol returns the default False and leaves
    ''' locError unchanged. A WebException is turned into readable text in locError, and locError is
    ''' never cleared on success.
    ''' </summary>
    Public Function TestURLConnection(ByRef locURL As String, ByVal locProtocol As String, ByRef locError As String) As Boolean
        Dim locRequest As HttpWebRequest
        Dim locException As System.Net.WebException
        Dim locOtherException As System.Exception

        Select Case locProtocol
            Case "http", "https"
                Try
                    locRequest = WebRequest.Create(locURL)
                    locRequest.Credentials = System.Net.CredentialCache.DefaultCredentials
                    TestURLConnection = True

                Catch locException
                    TestURLConnection = False
                    Select Case locException.Status
                        Case WebExceptionStatus.ProtocolError
                            With CType(locException.Response, System.Net.HttpWebResponse)
                                ' A 401 response shows that the server answered but asked for
                                ' credentials, so the URL still counts as reachable.
                                If Trim(CInt(.StatusCode).ToString()) = "401" Then
                                    TestURLConnection = True
                                Else
                                    locError = "Protocol error:  " + CInt(.StatusCode).ToString() + " - " + .StatusCode.ToString()
                                End If
                            End With
                        Case WebExceptionStatus.CacheEntryNotFound
                            locError = "Cache entry not found"
                        Case WebExceptionStatus.ConnectFailure
                            locError = "Connect failure"
                        Case WebExceptionStatus.ConnectionClosed
                            locError = "Connection closed"
                        Case WebExceptionStatus.MessageLengthLimitExceeded
                            locError = "Message length limit exceeded"
                        Case WebExceptionStatus.NameResolutionFailure
                            locError = "Name resolution failure"
                        Case WebExceptionStatus.Pending
                            locError = "Pending"
                        Case WebExceptionStatus.PipelineFailure
                            locError = "Pipeline failure"
                        Case WebExceptionStatus.ProxyNameResolutionFailure
                            locError = "Proxy name resolution failure"
                        Case WebExceptionStatus.ReceiveFailure
                            locError = "Receive failure"
                        Case WebExceptionStatus.RequestCanceled
                            locError = "Request canceled"
                        Case WebExceptionStatus.RequestProhibitedByCachePolicy
                            locError = "Request prohibited by cache policy"
                        Case WebExceptionStatus.RequestProhibitedByProxy
                            locError = "Request prohibited by policy"
                        Case WebExceptionStatus.SecureChannelFailure
                            ' This case shows a message box instead of filling locError, so the
                            ' caller gets False with locError unchanged.
                            MsgBox("Secure channel failure")
                        Case WebExceptionStatus.SendFailure
                            locError = "Send failure"
                        Case WebExceptionStatus.ServerProtocolViolation
                            locError = "Server protocol violation"
                        Case WebExceptionStatus.Success
                            locError = "Success"
                        Case WebExceptionStatus.Timeout
                            locError = "Timeout"
                        Case WebExceptionStatus.TrustFailure
                            locError = "Trust failure"
                        Case WebExceptionStatus.UnknownError
                            locError = "Unknown error"
                    End Select
                Catch locOtherException
                    TestURLConnection = False
                End Try
                locRequest = Nothing
        End Select
    End Function

    ''' <summary>
    ''' A non-empty de_public.plan_type is returned directly and skips the query. If no row exists,
    ''' the result is Nothing.
    ''' </summary>
    Public Function GetPlanType(ByVal inPlanQID As String) As String
        Dim locds As DataSet
        On Error GoTo L0

        If de_public.plan_type <> "" Then Return de_public.plan_type

        locds = OpenRecordset("SELECT pbp_a_plan_type FROM pbp WHERE qid = '" & EscapeSqlText(inPlanQID) & "'", PBPDataConn, Nothing)

        If locds.Tables("BASE").Rows.Count > 0 Then
            GetPlanType = Trim(locds.Tables("BASE").Rows(0).Item("pbp_a_plan_type") & Nothing)
        Else
            GetPlanType = Nothing
        End If

        locds.Dispose()
        locds = Nothing
        Exit Function
' When ShowErrors is set, the message is shown and Nothing is returned. Otherwise execution
' resumes after the failing statement.
L0:
        If ShowErrors = True Then
            MsgBox("An error occurred in GetPlanType.  Please see your System Administrator." & ControlChars.CrLf & ControlChars.CrLf & _
                    "Error is:  " & Err.Description)
        Else
            Resume Next
        End If
        GetPlanType = Nothing

        locds.Dispose()
        locds = Nothing
    End Function

    ''' <summary>
    ''' Follows the same pattern as GetPlanType, but always queries because there is no cached
    ''' value.
    ''' </summary>
    Public Function GetNetworkFlag(ByVal inPlanQID As String) As String
        Dim locds As DataSet
        On Error GoTo L0
        locds = OpenRecordset("SELECT pbp_a_NETWORK_FLAG FROM pbp WHERE qid = '" & EscapeSqlText(inPlanQID) & "'", PBPDataConn, Nothing)

        If locds.Tables("BASE").Rows.Count > 0 Then
            GetNetworkFlag = Trim(locds.Tables("BASE").Rows(0).Item("pbp_a_NETWORK_FLAG") & Nothing)
        Else
            GetNetworkFlag = Nothing
        End If

        locds.Dispose()
        locds = Nothing
        Exit Function
L0:
        If ShowErrors = True Then
            MsgBox("An error occurred in GetNetworkFlag.  Please see your System Administrator." & ControlChars.CrLf & ControlChars.CrLf & _
                    "Error is:  " & Err.Description)
        Else
            Resume Next
        End If
        GetNetworkFlag = Nothing

        locds.Dispose()
        locds = Nothing
    End Function

    ''' <summary>
    ''' A plan is in use when its IsInUse column holds "*". If no row exists, Rows(0) throws, and
    ''' the error handler returns the initial False.
    ''' </summary>
    Public Function PlanIsInUse(ByVal qid As String) As Boolean
        PlanIsInUse = False
        On Error GoTo L0
        Dim locSQL As String = "SELECT isinuse from pbp where QID = '" & EscapeSqlText(qid) & "'"
        Dim locds As DataSet = Transaction.OpenRecordset(locSQL, PBPDataConn, Nothing)

        With locds.Tables("BASE").Rows(0)
            If Trim(.Item("IsInUse") & Nothing) = "*" Then PlanIsInUse = True
        End With

        locds.Dispose()
        locds = Nothing
        Exit Function
L0:
    End Function

    ''' <summary>
    ''' Status "4" is the completed state set by SetPBPPlanCompletionStatus. A missing row or any
    ''' error returns False.
    ''' </summary>
    Public Function PlanReadyForUpload(ByVal qid As String) As Boolean
        PlanReadyForUpload = False
        On Error GoTo L0
        Dim locSQL As String = "SELECT status_a from pbp where QID = '" & EscapeSqlText(qid) & "'"
        Dim locds As DataSet = Transaction.OpenRecordset(locSQL, PBPDataConn, Nothing)

        With locds.Tables("BASE").Rows(0)
            If Trim(.Item("status_a") & Nothing) = "4" Then PlanReadyForUpload = True
        End With

        locds.Dispose()
        locds = Nothing
        Exit Function
L0:
    End Function


    ''' <summary>
    ''' Returns True as soon as at least one pbp row is flagged "*".
    ''' </summary>
    Public Function AnyPlansAreInUse() As Boolean
        Dim locds As DataSet
        On Error GoTo L0
        locds = OpenRecordset("SELECT IsInUse FROM pbp WHERE isinuse = '*'", PBPDataConn, Nothing)

        If locds.Tables("BASE").Rows.Count > 0 Then
            locds.Dispose()
            locds = Nothing
            Return True
        Else
            locds.Dispose()
            locds = Nothing
            Return False
        End If
' This point is reached only through an error, because both branches above return.
L0:
        If ShowErrors = True Then
            MsgBox("An error occurred in AnyPlansAreInUse.  Please see your System Administrator." & ControlChars.CrLf & ControlChars.CrLf & _
                    "Error is:  " & Err.Description)
        Else
            Resume Next
        End If
        locds.Dispose()
        locds = Nothing
    End Function

    ''' <summary>
    ''' The name reflects whether daylight saving time is in effect at the moment of the call, not
    ''' at the time being stamped.
    ''' </summary>
    Public Function GetTimeZone() As String
        GetTimeZone = IIf(System.TimeZone.CurrentTimeZone.IsDaylightSavingTime(Now) = True, System.TimeZone.CurrentTimeZone.DaylightName, System.TimeZone.CurrentTimeZone.StandardName)
    End Function


    ''' <summary>
    ''' Dots and dashes anywhere in the string become slashes, not only those between the date
    ''' parts.
    ''' </summary>
    Public Function DateReplace(ByVal thedate As String) As String
        thedate = Replace(thedate, ".", "/")
        thedate = Replace(thedate, "-", "/")
        Return thedate
    End Function

    ''' <summary>
    ''' Any error jumps to L0 with no message, so the function returns Nothing.
    ''' </summary>
    Public Function GetBenCov(ByVal inPlanQID As String) As String
        Dim locds As DataSet
        On Error GoTo L0
        locds = OpenRecordset("SELECT pbp_a_ben_cov FROM pbp WHERE qid = '" & EscapeSqlText(inPlanQID) & "'", PBPDataConn, Nothing)

        If locds.Tables("BASE").Rows.Count > 0 Then
            GetBenCov = Trim(locds.Tables("BASE").Rows(0).Item("pbp_a_ben_cov") & Nothing)
        Else
            GetBenCov = Nothing
        End If

        locds.Dispose()
        locds = Nothing
        Exit Function
L0:
    End Function
    ''' <summary>
    ''' Results are cached per qid in publicData under STANDARDBIDDATA, so only the first call for a
    ''' plan queries the database. If no row exists, all four outputs become Nothing. On an error,
    ''' the outputs are left as the caller passed them.
    ''' </summary>
    Public Sub GetStandardBidAuthandReferral(ByVal inPlanQID As String, ByRef sBAuth As String, ByRef sCAuth As String, ByRef sBRef As String, ByRef sCRef As String)
        Dim locds As DataSet
        On Error GoTo L0

        If publicData.Contains(CacheLookup.STANDARDBIDDATA, inPlanQID) Then
            locds = publicData.Item(CacheLookup.STANDARDBIDDATA)(inPlanQID)
        Else
            locds = OpenRecordset("SELECT PBP_A_FFS_BID_B_AUTH_CATS,PBP_A_FFS_BID_C_AUTH_CATS,PBP_A_FFS_BID_B_REF_CATS,PBP_A_FFS_BID_C_REF_CATS FROM pbp WHERE qid = '" & EscapeSqlText(inPlanQID) & "'", PBPDataConn, Nothing)
            publicData.Add(locds, CacheLookup.STANDARDBIDDATA, inPlanQID)
        End If

        If locds.Tables("BASE").Rows.Count > 0 Then
            sBAuth = Trim(locds.Tables("BASE").Rows(0).Item("PBP_A_FFS_BID_B_AUTH_CATS") & Nothing)
            sCAuth = Trim(locds.Tables("BASE").Rows(0).Item("PBP_A_FFS_BID_C_AUTH_CATS") & Nothing)
            sBRef = Trim(locds.Tables("BASE").Rows(0).Item("PBP_A_FFS_BID_B_REF_CATS") & Nothing)
            sCRef = Trim(locds.Tables("BASE").Rows(0).Item("PBP_A_FFS_BID_C_REF_CATS") & Nothing)
        Else
            sBAuth = Nothing
            sCAuth = Nothing
            sBRef = Nothing
            sCRef = Nothing
        End If
        locds.Dispose()
        locds = Nothing
        Exit Sub
L0:

    End Sub

    ''' <summary>
    ''' Only reads the plan. It returns True only when pbp_a_snp_cond matches that exact
    ''' 20-character string after trimming. A missing row, any other value or any error gives False.
    ''' </summary>
    Public Function SetESRDChronicSNPFlag(ByVal inPlanQID As String) As Boolean
        Dim locds As DataSet
        Dim locSNP
        Dim locAns As Boolean = False
        On Error GoTo L0
        locds = OpenRecordset("SELECT pbp_a_snp_cond FROM pbp WHERE qid = '" & EscapeSqlText(inPlanQID) & "'", PBPDataConn, Nothing)
        If locds.Tables("BASE").Rows.Count > 0 Then
            If Trim(locds.Tables("BASE").Rows(0).Item("pbp_a_snp_cond") & Nothing) = "00000000100000000000" Then
                locAns = True
            End If
        End If
        locds.Dispose()
        locds = Nothing
        Return locAns
L0:
        Return False
    End Function
    ''' <summary>
    ''' This is the column list for SetPBPPlanCompletionStatus. Its section B loop reads status_b1
    ''' up to giMaxSectBCnt, and only status_b1 through status_b20 are selected here.
    ''' </summary>
    Public Function GetStatusFields() As String
        Return "status_a,status_c,status_d,status_rx,status_b1, status_b2, status_b3, status_b4, status_b5, status_b6, status_b7, status_b8, status_b9, status_b10, status_b11, status_b12, status_b13, status_b14, status_b15, status_b16, status_b17, status_b18, status_b19, status_b20, PBP_A_FFS_BID_B_YN, PBP_A_FFS_BID_C_YN, PBP_A_FFS_BID_D_YN"

    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal. For example, a'b
    ''' becomes a''b.
    ''' </summary>
    Private Function EscapeSqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

End Module
