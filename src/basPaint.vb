''' <summary>
''' Builds the controls of a painted screen at run time through ControlArray, one set per
''' clsSuperVar, at the top, left, height and width the dictionary gives the field. Each control's
''' Tag is the field's key in Varcollection, which the rest of data entry reads.
''' </summary>
Module basPaint
    ' One radio button or check box row inside its group box, and the space above the first row.
    Private Const ROWHEIGHT As Integer = 20
    Private Const GROUPTOP As Integer = 16

    Public Sub PaintVarsMedQuest(ByVal paintoption As String, ByRef Varcollection As Collection, ByVal DEform As Form)
        PaintVars(paintoption, Varcollection, DEform, False)
    End Sub

    ''' <summary>
    ''' The tiered Rx screens: Varcollection is keyed by fieldname_display there, so each tier copy
    ''' of a field gets its own controls, tagged with its display name (for example
    ''' MRX_TIER_RSTD_COPAY_DAILY_3).
    ''' </summary>
    Public Sub PaintVarsMedQuest_Custom(ByVal paintoption As String, ByRef Varcollection As Collection, ByVal DEform As Form)
        PaintVars(paintoption, Varcollection, DEform, True)
    End Sub

    ''' <summary>
    ''' Edit types 4 and 21 are labels (text boxes under SAPI, so they can be read out) and 5 is a
    ''' button. Every other field gets its title as a label at its top and left, with the answer
    ''' control below it: radio buttons (1) or check boxes (2) in a group box, one per lookup entry, or
    ''' a list when the view asks for one or the entries pass switch_edittype1/2_listbox; a list (3),
    ''' a number box (7), a date box (10, 11), a memo box (30), an external list (39, 40), the tier
    ''' grid (51), and a text box for anything else. Read-only fields get the read-only kinds. At the
    ''' end the form grows to hold the controls, up to the screen's working area, and scrolls.
    ''' </summary>
    Private Sub PaintVars(ByVal paintoption As String, ByRef Varcollection As Collection, ByVal DEform As Form, ByVal custom As Boolean)
        Dim i As Integer, k As Integer
        Dim sv As clsSuperVar
        Dim key As String
        Dim object_type As String
        Dim ctltop As Long, ctlheight As Long, lblheight As Integer
        Dim entries As Integer
        Dim group As Object
        Dim maxright As Integer, maxbottom As Integer
        Dim fontsize As Single = de_public.newfontsize
        ' Tops count from below the form's button panel.
        Dim headertop As Integer = If(TypeOf DEform Is frmdataentry, CType(DEform, frmdataentry).Panel1.Bottom, 0)

        VarControlArray = New ControlArray(DEform)
        For i = 1 To Varcollection.Count
            sv = Varcollection(i)
            key = Trim(If(custom, sv.fieldname_display, sv.fieldname))
            ctltop = sv.top + headertop
            ctlheight = If(sv.height > 0, sv.height, -1)

            If Val(sv.edittype) = 4 Or Val(sv.edittype) = 21 Then
                VarControlArray.AddNewControl(If(de_public.accessoptions.UsingSAPI, "sapilabel", "label"), Nothing, ctltop, sv.left, ctlheight, sv.width, sv.title, key, "", Varcollection, i, paintoption, fontsize)
                Continue For
            ElseIf Val(sv.edittype) = 5 Then
                VarControlArray.AddNewControl("button", Nothing, ctltop, sv.left, ctlheight, sv.width, sv.title, key, "", Varcollection, i, paintoption, fontsize)
                Continue For
            End If

            If Trim(sv.title & "") <> "" Then
                lblheight = TextRenderer.MeasureText(sv.title, DEform.Font, New Size(CInt(sv.width), Integer.MaxValue), TextFormatFlags.WordBreak).Height + 2
                VarControlArray.AddNewControl("label", Nothing, ctltop, sv.left, lblheight, sv.width, sv.title, key, "", Varcollection, i, paintoption, fontsize)
                ctltop = ctltop + lblheight
            End If

            entries = 0
            If sv.lookup IsNot Nothing Then entries = sv.lookup.Count
            ' Nothing means one control per lookup entry, in a group box.
            object_type = Nothing
            Select Case Val(sv.edittype)
                Case 1
                    If sv.svreadonly Then
                        object_type = "roCombobox"
                    ElseIf sv.list_display_option Or entries > de_public.switch_edittype1_listbox Then
                        object_type = "listbox"
                    End If
                Case 2
                    If sv.list_display_option Or entries > de_public.switch_edittype2_listbox Then
                        object_type = If(sv.svreadonly, "rolistbox", "listbox")
                    End If
                Case 3
                    object_type = If(sv.svreadonly, "rolistbox", "listbox")
                Case 7
                    object_type = "numberbox"
                Case 10, 11
                    object_type = "datebox"
                Case 30
                    object_type = "memobox"
                Case 39, 40
                    object_type = "externallistbox"
                Case 51
                    object_type = "datagrid"
                Case Else
                    object_type = "textbox"
            End Select

            If object_type <> Nothing Then
                VarControlArray.AddNewControl(object_type, Nothing, ctltop, sv.left, ctlheight, sv.width, sv.title, key, "", Varcollection, i, paintoption, fontsize)
            Else
                ' Each field's radio buttons need a container of their own, or all radios on the
                ' form would act as one group. itemcounter is the entry's 1-based lookup position.
                group = VarControlArray.AddNewControl("groupbox", Nothing, ctltop, sv.left, GROUPTOP + entries * ROWHEIGHT + 4, sv.width, "", key, "", Varcollection, i, paintoption, fontsize)
                For k = 1 To entries
                    object_type = If(Val(sv.edittype) = 1, "radio", If(sv.svreadonly, "rocheckbox", "checkbox"))
                    VarControlArray.AddNewControl(object_type, group, GROUPTOP + (k - 1) * ROWHEIGHT, 8, ROWHEIGHT, sv.width - 16, Varcollection(i).lookup(k).golookup, key, CStr(k), Varcollection, i, paintoption, fontsize)
                Next
            End If
        Next

        maxright = DEform.ClientSize.Width
        maxbottom = DEform.ClientSize.Height
        For Each ctrl As Control In DEform.Controls
            If ctrl.Dock = DockStyle.None Then
                maxright = Math.Max(maxright, ctrl.Right + 10)
                maxbottom = Math.Max(maxbottom, ctrl.Bottom + 10)
            End If
        Next
        DEform.AutoScroll = True
        DEform.ClientSize = New Size(Math.Min(maxright, Screen.PrimaryScreen.WorkingArea.Width - 40), Math.Min(maxbottom, Screen.PrimaryScreen.WorkingArea.Height - 80))
    End Sub

End Module
