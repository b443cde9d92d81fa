''' <summary>
''' Runs one whole screenset data entry session, driven by module-level state shared with the rest
''' of the program. BeginScreenSetDataEntry builds and then loads the OSB collections, fills a fresh
''' de_public settings object and loads the screenset variables. It then loops once per screen: it
''' fits the background window to the saved window state, loads the recordsets, keeps the original
''' flag values and lets StartDataEntry run a screen that names the next one. When the loop ends,
''' case-save validation runs and every recordset and the cache are closed.
''' ReleaseDataEntryResources does the same cleanup on failure paths, and CloseCache with
''' CloseCacheDict disposes cached DataSets.
''' </summary>
Module basDataEntry

    Public Sub BeginScreenSetDataEntry(ByVal painted As Boolean, ByVal paintoption As String, ByVal screenset_name As String, ByVal screen_name As String, ByVal screen_title As String, ByVal apppath As String, ByVal helpfile As String, _
        ByVal status As String, ByVal view_only As Boolean, ByVal password As String, ByVal userid As String, ByVal qid As String, ByVal squishid As String, ByVal colors_on As Boolean, ByVal contract_id As String, ByVal plan_id As String, ByVal plan_type As String, ByVal newfontsize As Single, _
        ByVal accessoptions As clsAccessibility, ByVal manual As Boolean, ByVal form_title As String)

        ' Any runtime error from here on jumps to L3, except inside the Resume Next block further
        ' down.
        On Error GoTo L3
        Dim I As Integer
        Dim newscreenid As String = Nothing
        Dim newscreenname As String = Nothing
        Dim prompt_id As String = Nothing
        Dim PrevRecordset As String = Nothing
        Dim dr As DataRow
        Dim oSection As String
        Dim current_screen_object As StartDataEntry
        Dim b19Status As String = Nothing
        ' A new cache for every session; it is emptied through CloseCache and Clear before the
        ' call returns.
        publicData = New clsDataCache

        'Build the OSB Collection Once
        DataEntryOSBObject.Build_OSB_Collections()

        'Load the Currently Saved OSB Rows
        DataEntryOSBObject.Update_OSB_Collection(qid)

        Screens = Nothing

        ' A fresh settings object per call, so nothing from an earlier session carries over; it is
        ' set to Nothing at the end.
        de_public = New clsPublicDeclares

        ' Only these two paint options set paintvertical; any other value leaves it at its
        ' default.
        If paintoption = "VERTICAL_RADIO" Or paintoption = "VERTICAL_COMBO" Then
            de_public.paintvertical = True
        End If

        ' VB string comparison treats Nothing and "" alike, so an empty or missing screen name
        ' turns manual off for the whole session.
        If screen_name = Nothing Then
            manual = False
        End If

        de_public.pbpplansconn = PBPPlansConn
        de_public.accessoptions = accessoptions
        de_public.pubpassword = password
        de_public.gapppath = apppath
        de_public.ghelpfile = helpfile
        de_public.pubuserid = userid
        de_public.pubviewonly = view_only
        de_public.contract_id = contract_id
        de_public.plan_id = plan_id
        de_public.plan_type = plan_type
        de_public.public_manual = manual

        de_public.public_de_screenname = screen_name
        de_public.public_screentitle = screen_title
        de_public.public_de_colorson = colors_on
        de_public.public_de_screensetname = screenset_name
        de_public.public_de_squishid = squishid
        de_public.public_de_qid = qid
        de_public.public_de_overridetable = Nothing
        de_public.public_de_dataconn = PBPDataConn
        de_public.public_de_vbidconn = VBIDDataConn

        ' Cleared once here and filled inside the loop only while still empty, so they keep the
        ' first non-empty values read across all passes.
        de_public.Original_PBP_A_BEN_COV = Nothing
        de_public.Original_PBP_C_POS_BENDESC_AMO = Nothing

        de_public.Original_Standard_Bid_B_flag = Nothing
        de_public.Original_Standard_Bid_C_flag = Nothing
        de_public.Original_Standard_Bid_D_flag = Nothing

        ScreensetRecordSets = Nothing

        Load_Screenset_Variables(ScreensetVars, screenset_name)

        ' Only these three screensets load the multiple-variable set, MRXSS000 uses the custom
        ' loader, and any other screenset loads neither.
        If screenset_name = "SCNSETD" Or screenset_name = "WKSHTC" Or screenset_name = "WKSHTB19" Then
            Load_Screenset_Multiple_Variables(ScreensetVarsMultiple, screenset_name)
        ElseIf screenset_name = "MRXSS000" Then
            Load_Screenset_Multiple_Custom_Variables(ScreensetVarsMultiple, screenset_name)
        End If

        backgroundWindow = New frmLoadingNew

        ' Each pass shows one screen and reloads recordsets and screens. It exits only when no
        ' screen applies or when the screen just run returns no next screen id.
        While True
            backgroundWindow.Text = form_title

If_Match_Window_State:
            ' A window not already in the wanted state is disposed and recreated before the state
            ' is set. Any value other than MAX gives a normal window.
            If DEWindowState = "MAX" Then

                If backgroundWindow.WindowState = FormWindowState.Maximized Then
                    'THIS IS NEEDED IN CASE MAXIMIZED PROPERTIES ARE NOT WANTED. 04/03/2013
                Else
                    backgroundWindow.Dispose()

                    'ADDED IN CASE BACKGROUND WINDOW DEFAULTS TO NORMAL. 04/03/2013
                    backgroundWindow = New frmLoadingNew
                End If

                'PUT IN CALL. 07/21/2011
                backgroundWindow.Top = 0

                backgroundWindow.WindowState = FormWindowState.Maximized
            Else

                If backgroundWindow.WindowState = FormWindowState.Normal Then
                Else
                    backgroundWindow.Dispose()

                    'ADDED IN CASE BACKGROUND WINDOW DEFAULTS TO MAXIMIZED. 04/03/2013
                    backgroundWindow = New frmLoadingNew
                End If

                ' A numeric value is used as the height, so "600" gives a normal window 600 high;
                ' top and left are applied only when they are numeric as well.
                If IsNumeric(DEWindowState) Then
                    backgroundWindow.Height = CLng(DEWindowState)
                End If

                If IsNumeric(DEWindowTop) Then
                    If DEWindowTop <> Nothing Then
                        backgroundWindow.Top = DEWindowTop
                    End If
                End If

                If IsNumeric(DEWindowLeft) Then
                    If DEWindowLeft <> Nothing Then
                        backgroundWindow.Left = DEWindowLeft
                    End If
                End If

                backgroundWindow.WindowState = FormWindowState.Normal
            End If

            backgroundWindow.Activate()
            backgroundWindow.Show()

            ' These per-screen flags are reset on every pass before the recordsets are reloaded.
            de_public.public_de_overridetable = Nothing
            de_public.stepup = False
            de_public.vbidPartC = False
            de_public.tier = False

            Dim rvalue As Boolean

            ' A failed load ends the call with a message and the shared cleanup.
            rvalue = Load_One_To_One_PublicRecordsets(manual, screenset_name)

            ' A failed load ends the call here, before validation.
            If rvalue = False Then
                MsgBox("Data entry screens could not be loaded, data is in use by another user, try again later.")
                ReleaseDataEntryResources()
                Exit Sub
            End If

            ' Reading the PBP row goes on past errors, so a missing column leaves that value unset
            ' instead of aborting the session.
            On Error Resume Next

            dr = ScreensetRecordSets("PBP").zDataTable.rows(0)

            'DISPLAY VALUE IN MAIN PBP A_BEN_COV FIELD JIC USER CHANGES THE VALUE CONTINUOSLY WHICH WILL AFFECT COMBO FPL COLOR CODING. 05/15/2019
            If de_public.Original_PBP_A_BEN_COV = Nothing Then
                ' Appending Nothing turns the field value into a String before it is stored.
                de_public.Original_PBP_A_BEN_COV = dr("PBP_A_BEN_COV") & Nothing
            End If

            'ADDED IN FOR PBP CASE SAVES. 08/15/2019
            b19Status = dr("STATUS_A") & Nothing

            'ADDED IN FOR PBP CASE SAVES - CURRENT RUN BID B FLAG. 08/15/2019
            If de_public.Original_Standard_Bid_B_flag = Nothing Then
                de_public.Original_Standard_Bid_B_flag = dr("PBP_A_FFS_BID_B_YN") & Nothing
            End If

            'ADDED IN FOR PBP CASE SAVES - CURRENT RUN BID C FLAG. 09/05/2019
            If de_public.Original_Standard_Bid_C_flag = Nothing Then
                de_public.Original_Standard_Bid_C_flag = dr("PBP_A_FFS_BID_C_YN") & Nothing
            End If

            'ADDED IN FOR PBP CASE SAVES - CURRENT RUN BID D FLAG. 12/19/2022
            If de_public.Original_Standard_Bid_D_flag = Nothing Then
                de_public.Original_Standard_Bid_D_flag = dr("PBP_A_FFS_BID_D_YN") & Nothing
            End If

            ' The PBPC recordset is optional; the value is read only when the screenset has one.
            If de_public.Original_PBP_C_POS_BENDESC_AMO = Nothing Then
                If ScreensetRecordSets.Contains("PBPC") Then
                    dr = ScreensetRecordSets("PBPC").zDataTable.rows(0)
                    de_public.Original_PBP_C_POS_BENDESC_AMO = dr("PBP_C_POS_BENDESC_AMO") & Nothing
                End If
            End If

            'BACK IN ERROR HANDLER
            On Error GoTo L3

            ' Cleared on every pass, so the one-to-many load below runs only when
            ' SilverLoadAllScreens supplies a value.
            PrevRecordset = Nothing

            SilverLoadAllScreens(newscreenid, prompt_id, PrevRecordset, manual, screenset_name, Screens)

            ' No screens ends the loop with a message, but validation still runs after it.
            If Screens.Count = 0 Then
                'Screens does not contain screens
                backgroundWindow.Refresh()
                MsgBox("This Section Does Not Apply")
                backgroundWindow.Close()
                Exit While
            End If

            If PrevRecordset <> Nothing Then

                'NEED TO CHANGE MODULE IF PBP_B19 USED.'
                If prompt_id = "PBPB19_VBID" Or prompt_id = "PBPB19_2_VBID" Or prompt_id = "PBPB19_3_VBID" Then
                    rvalue = Load_One_To_Many_PublicRecordsets("PBPB19_VBID", Replace(UCase(PrevRecordset), UCase(prompt_id), "PBPB19_VBID"))
                    If rvalue = False Then
                        MsgBox("Data entry screens could not be loaded, data is in use by another user, try again later.")
                        ReleaseDataEntryResources()
                        Exit Sub
                    End If
                    rvalue = Load_One_To_Many_PublicRecordsets("PBPB19_2_VBID", Replace(UCase(PrevRecordset), UCase(prompt_id), "PBPB19_2_VBID"))
                    If rvalue = False Then
                        MsgBox("Data entry screens could not be loaded, data is in use by another user, try again later.")
                        ReleaseDataEntryResources()
                        Exit Sub
                    End If
                    rvalue = Load_One_To_Many_PublicRecordsets("PBPB19_3_VBID", Replace(UCase(PrevRecordset), UCase(prompt_id), "PBPB19_3_VBID"))
                    If rvalue = False Then
                        MsgBox("Data entry screens could not be loaded, data is in use by another user, try again later.")
                        ReleaseDataEntryResources()
                        Exit Sub
                    End If

                Else
                    ' Every other prompt loads just its own one-to-many recordset.
                    rvalue = Load_One_To_Many_PublicRecordsets(prompt_id, PrevRecordset)
                    If rvalue = False Then
                        MsgBox("Data entry screens could not be loaded, data is in use by another user, try again later.")
                        ReleaseDataEntryResources()
                        Exit Sub
                    End If
                End If
            End If

            'DATA ENTRY IS OBJECT
            current_screen_object = New StartDataEntry

            ' The screen run here reports the next screen through newscreenid, which the checks
            ' below read.
            current_screen_object.BeginDataEntry(manual, painted, paintoption, de_public.public_de_screenname, de_public.public_screentitle, status, newscreenid, newscreenname, view_only, newfontsize, form_title)

            'THIS WILL HAPPEN WHEN THERE ARE NO MORE SCREENS IN THE SCREENSET, WHEN USER USERS PREVCONTROL AND DOES NOT CLICK NEXTCONTROL ON FIRST SCREEN OR WHEN MULTIPLE INCLUSION RECONCILIATION SCREEN HAS NO REJECTS
            If newscreenid = Nothing Then     'No more screens in screenset or current screen's out of scope
                Exit While
            End If

            ' Screens is indexed from 1. A matching id sets the name and title for the next pass,
            ' and with no match the previous ones stay.
            For I = 1 To Screens.Count
                If Screens(I).id = newscreenid Then

                    de_public.public_de_screenname = Screens(I).screenname
                    de_public.public_screentitle = Screens(I).title
                    Exit For
                End If
            Next

            current_screen_object = Nothing
        End While

        'EXECUTE ENTITY VALIDATION HERE.'
        oSection = GetSection(screenset_name)

        'ONLY VALIDATE INTO CASES/EPI/EVE. 08/15/2019
        PBPValidate_CaseSaves(status, view_only, oSection, de_public.Original_PBP_A_BEN_COV, de_public.Original_PBP_C_POS_BENDESC_AMO, b19Status, qid)

        ' The closing message is shown only when speech output is in use, and only a status of "C"
        ' picks the success text.
        If de_public.accessoptions.UsingSAPI = True Then
            If status = "C" Then
                FuOKMsgBox("Validation Successful. Returning to PBP Management screen.")
            Else
                FuOKMsgBox("Exited without Validation. Returning to PBP Management screen.")
            End If
        End If

        ' Module-level state is cleared so the next call starts from nothing.
        ScreensetVars = Nothing
        de_public = Nothing
        VarControlArray = Nothing
        ScreenVars = Nothing
        VarRules = Nothing
        ScreenControls = Nothing

        ' Each recordset releases its connection, adapter, command and table before the collection
        ' is dropped.
        If ScreensetRecordSets Is Nothing Then
        Else
            For I = 1 To ScreensetRecordSets.Count
                With ScreensetRecordSets(I)
                    CloseAdapter(.zobjConn, .zobjAdapter, .zSQLCommand, .zDataTable)
                End With
            Next
            ScreensetRecordSets = Nothing
        End If

        ScreensetRecordSets = Nothing
        Screens = Nothing

        ' DataSets inside the cache are disposed first, then Clear empties the cache itself.
        CloseCache(publicData)

        publicData.Clear()

        backgroundWindow.Close()
        Exit Sub

' Any error outside the Resume Next block lands here, so the validation steps above do
' not run on this path.
L3:
        ' The error text is shown, then the shared cleanup releases whatever was loaded before the
        ' failure.
        MsgBox("Begin Data Entry:" & Err.Description)
        ReleaseDataEntryResources()

    End Sub

    ''' <summary>
    ''' Cleanup shared by the load failures and the error handler. Every step checks for Nothing and
    ''' errors are ignored, so it can release state left half-built at any point. de_public and the
    ''' variable collections are left as they are.
    ''' </summary>
    Private Sub ReleaseDataEntryResources()
        Dim I As Integer
        On Error Resume Next
        If Not ScreensetRecordSets Is Nothing Then
            For I = 1 To ScreensetRecordSets.Count
                With ScreensetRecordSets(I)
                    CloseAdapter(.zobjConn, .zobjAdapter, .zSQLCommand, .zDataTable)
                End With
            Next
            ScreensetRecordSets = Nothing
        End If
        Screens = Nothing
        If Not publicData Is Nothing Then
            CloseCache(publicData)
            publicData.Clear()
        End If
        If Not backgroundWindow Is Nothing Then
            backgroundWindow.Close()
        End If
    End Sub

    ''' <summary>
    ''' DataSets are disposed and nested dictionaries are walked recursively; other values are left
    ''' alone. Any exception silently ends the whole walk.
    ''' </summary>
    Private Sub CloseCacheDict(ByVal zdata As Dictionary(Of String, Object))
        Dim x As Integer
        Dim y As Integer
        Dim z As Integer
        Dim data As Object
        Dim key As String

        Try
            For Each kvp As KeyValuePair(Of String, Object) In zdata
                key = kvp.Key
                data = kvp.Value
                If TypeOf data Is DataSet Then
                    CType(data, DataSet).Dispose()
                ElseIf TypeOf data Is Dictionary(Of String, Object) Then
                    CloseCacheDict(data)
                End If

            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each cache entry's value is a dictionary, so the work is passed to CloseCacheDict. A failure
    ''' while enumerating ends quietly in the Catch.
    ''' </summary>
    Private Sub CloseCache(ByVal zdata As clsDataCache)
        Dim x As Integer
        Dim y As Integer
        Dim z As Integer
        Dim data As Object
        Dim key As String

        Try
            For Each kvp As KeyValuePair(Of CacheLookup, Dictionary(Of String, Object)) In zdata
                key = CInt(kvp.Key)
                data = kvp.Value

                If TypeOf data Is DataSet Then
                    CType(data, DataSet).Dispose()
                ElseIf TypeOf data Is Dictionary(Of String, Object) Then
                    CloseCacheDict(data)
                End If

            Next
        Catch ex As Exception

        End Try
    End Sub


End Module
