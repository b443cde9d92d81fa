Imports System.ComponentModel

''' <summary>
''' Validates the checked plans' bids against their finalized BPT workbooks (step 9), builds the
''' upload file PBPUPLOD2022.ZIP for them and takes the HPMS confirmation number (step 10).
''' </summary>
Public Class frmUpload
    Private Uploads As Collection

    Public Sub New(ByVal qids As IEnumerable(Of String))
        InitializeComponent()
        For Each qid As String In qids
            lstPlans.Items.Add(qid, True)
        Next
    End Sub

    Private Sub btnValidate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnValidate.Click
        If ValidateCheckedPlans() IsNot Nothing Then FuOKMsgBox("The bids of the checked plans are valid.")
    End Sub

    ''' <summary>
    ''' Builds the upload file only when every checked plan passes validation and the data checks.
    ''' </summary>
    Private Sub btnUpload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpload.Click
        Uploads = ValidateCheckedPlans()
        If Uploads Is Nothing OrElse Not CheckPBPIndexes() Then Exit Sub
        Dim qids As New List(Of String)
        For Each upload As clsBidUpload In Uploads
            qids.Add(upload.qid)
        Next
        Dim problemQids As New List(Of String)
        If Not CheckPBPDbRows(qids, problemQids) Then
            Share.MsgBox("These plans do not have exactly one row in each plan table, so they cannot be uploaded: " & String.Join(", ", problemQids))
            Exit Sub
        End If
        For Each qid As String In qids
            If Not CheckPlanSegment(qid) Then Exit Sub
        Next
        btnValidate.Enabled = False
        btnUpload.Enabled = False
        BackgroundWorker1.RunWorkerAsync(Uploads)
    End Sub

    ''' <summary>
    ''' Checks each checked plan: its sections, then each BPT its options call for (as CreateBPT
    ''' makes them), which must be finalized as &lt;QID&gt;&lt;type&gt;.XLSX with its .XML beside it in
    ''' the upload folder and agree with the plan. A plan without errors gets acr_validate '3' and a
    ''' 'BIDV' history row. Errors and warnings are listed in frmUploadErrorList. Returns the plans
    ''' to upload, or Nothing when a plan failed or none is checked.
    ''' </summary>
    Private Function ValidateCheckedPlans() As Collection
        Dim passedPlans As New Collection
        Dim report As String = Nothing
        For Each qid As String In lstPlans.CheckedItems
            Dim options As New Collection
            options.Add(GetandLoad_PlanOptions(qid), qid)
            Dim upload As New clsBidUpload With {.qid = qid, .VBIDPlan = Mid(qid, 3, 1) = "9"}
            BidErrorMsg = Nothing
            BidWarnMsg = Nothing
            Dim passed As Boolean = ValidatePBPComponents(qid, options) AndAlso GetPBPBidData(qid, options)
            If passed Then
                With options(qid)
                    If .Item("require_bpt") = 1 Or (.Item("require_bpt") = 3 And BidPartD = "Y") Then
                        If .Item("require_ma_bpt") = 1 Or BidPlanType = "07" Or BidPlanType = "41" Then
                            upload.hasMSABPT = BidPlanType = "07"
                            upload.hasESRDSNPBPT = Not upload.hasMSABPT AndAlso SetESRDChronicSNPFlag(qid)
                            upload.hasMABPT = Not upload.hasMSABPT And Not upload.hasESRDSNPBPT
                        End If
                        upload.hasPDBPT = (.Item("require_pd_bpt") = 1 Or .Item("require_pd_bpt") = 3) And BidPartD = "Y"
                    End If
                End With
                For Each bpt As KeyValuePair(Of String, Boolean) In New Dictionary(Of String, Boolean) From {
                        {"MA", upload.hasMABPT}, {"MSA", upload.hasMSABPT}, {"ESRD-SNP", upload.hasESRDSNPBPT}, {"PD", upload.hasPDBPT}}
                    If bpt.Value Then
                        If CheckForFinalizedBPT(UploadFolder() & qid & bpt.Key & ".XLSX", qid, bpt.Key) = "!@#$%SUCCESSFUL!@#$%" Then
                            passed = ValidateBPTData(qid & bpt.Key & ".XLSX", qid, bpt.Key, options) And passed
                        Else
                            passed = False
                        End If
                    End If
                Next
            End If
            If passed And InStr(BidErrorMsg, "ERROR") = 0 Then
                SaveSQLToDBRaw(PBPDataConn, "pbp", "qid = '" & Replace(qid, "'", "''") & "'", "acr_validate", "3")
                AddHistory(qid, "Bid Validation", "BIDV", CurrentUser, Now())
                passedPlans.Add(upload)
            End If
            If BidErrorMsg <> Nothing Then report &= "Plan " & qid & ":" & vbNewLine & BidErrorMsg & vbNewLine
        Next
        If report <> Nothing Then
            Using errorList As New frmUploadErrorList
                errorList.rtbErrorList.Text = report
                errorList.ShowDialog(Me)
            End Using
        End If
        If passedPlans.Count = 0 Or passedPlans.Count < lstPlans.CheckedItems.Count Then Return Nothing
        Return passedPlans
    End Function

    Private Function UploadFolder() As String
        If Trim(My.Settings.UploadPath & "") <> "" Then Return QualifyPath(My.Settings.UploadPath)
        Return QualifyPath(Application.StartupPath)
    End Function

    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim uploadError As String = Nothing
        Dim uploadFailed As Boolean
        UploadZip(uploadError, uploadFailed, e.Argument, CType(sender, BackgroundWorker))
        e.Result = If(uploadFailed, uploadError, Nothing)
    End Sub

    Private Sub Worker_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        If e.UserState IsNot Nothing Then lblStatus.Text = e.UserState.ToString
        ProgressBar1.Value = Math.Min(Math.Max(e.ProgressPercentage, 0), 100)
    End Sub

    ''' <summary>
    ''' The confirmation is asked on the screen's thread; a worker that is not running passes its
    ''' progress reports straight to the status line.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        btnValidate.Enabled = True
        btnUpload.Enabled = True
        If e.Result IsNot Nothing Then
            Share.MsgBox(e.Result)
            Exit Sub
        End If
        FuOKMsgBox("The upload file " & UploadFolder() & "PBPUPLOD2022.ZIP was created.  Upload it in HPMS, then enter the confirmation number HPMS gives.")
        Dim confirmWorker As New BackgroundWorker With {.WorkerReportsProgress = True}
        AddHandler confirmWorker.ProgressChanged, AddressOf Worker_ProgressChanged
        UploadConfirm(Uploads, confirmWorker)
    End Sub
End Class
