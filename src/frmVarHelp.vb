' Shows help for one data-entry field or screen in a modal window. The help is rendered as HTML in
' WebBrowser1, and a plain-text copy is kept in RichTextBox1 for printing. DES_fillhelp is the
' entry point: it takes the help text from the dictionary database or from the field's ScreenVars
' entry, expands placeholders such as [@DefaultInstructions] and the built-in limit and rate
' tables, adds headings, sizes and centres the form, and then blocks in ShowDialog. The
' dataloading flag is raised while the text boxes are filled, so the TextChanged handler does not
' undo that text. Printing pages through RichTextBox1.Text in pdoc_PrintPage, and the shared aq
' field carries the character offset from one page to the next.
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions
Partial Public Class frmVarHelp
    ''' <summary>
    ''' True only while DES_fillhelp writes RichTextBox1, so RichTextBox1_TextChanged keeps that
    ''' text and reverts any other change.
    ''' </summary>
    Dim dataloading As Boolean
    Dim MinCoinsHelp As String = $"Instructions:{vbNewLine}Enter the Minimum Coinsurance percentage for this benefit.{vbNewLine}
                                                For example, if you have a minimum enrollee coinsurance of 10%, enter 10 in the amount field.{vbNewLine}
                                                If you do not have a coinsurance, enter 0 in the amount field."
    Dim MaxCoinsHelp As String = $"Instructions:{vbNewLine}Enter the Maximum Coinsurance percentage for this benefit.{vbNewLine}
                                                For example, if you have a maximum enrollee coinsurance of 10%, enter 10 in the amount field.{vbNewLine}
                                                If you do not have a coinsurance, enter 0 in the amount field."
    ''' <summary>
    ''' Default copayment instructions. The Min or Max variant is chosen by whether the field name
    ''' contains MAX.
    ''' </summary>
    Dim MinCopayHelp As String = $"Instructions:{vbNewLine}Enter the Minimum Copayment amount in dollars/cents for this benefit.{vbNewLine}
                                                  If you do not have a copayment, enter 0 in the amount field."
    Dim MaxCopayHelp As String = $"Instructions:{vbNewLine}Enter the Maximum Copayment amount in dollars/cents for this benefit.{vbNewLine}
                                                  If you do not have a copayment, enter 0 in the amount field."
    ''' <summary>
    ''' Default deductible texts. The DIFF variant is used when the field name also contains DIFF.
    ''' </summary>
    Dim DeductibleAmtHelp As String = $"Instructions:{vbNewLine}Enter the amount in dollars/cents for the deductible."
    Dim DiffDeductibleAmtHelp As String = $"Instructions:{vbNewLine}Enter the dollar/cents differential deductible amount for the given service category."

    ''' <summary>
    ''' Makes the box read-only: any change made outside DES_fillhelp is undone at once. Because
    ''' dataloading is checked first, the programmatic fill survives.
    ''' </summary>
    Private Sub RichTextBox1_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RichTextBox1.TextChanged
        If dataloading Then Exit Sub
        RichTextBox1.Undo()
    End Sub
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Prints RichTextBox1's plain-text copy, not the HTML view. Each page is drawn by
    ''' pdoc_PrintPage.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click

        ' Any print error restores the cursor, resets the page offset and shows the message.
        On Error GoTo ErrorHandler

        'use standard windows print'
        If de_public.accessoptions.UsingSAPI Then
            MyPrintDocument.Print()
        Else
            MyPrintDialog.Document = MyPrintDocument
            If MyPrintDialog.ShowDialog = DialogResult.OK Then
                MyPrintDocument.Print()
            End If
        End If

        Exit Sub
' Resetting aq matters here: a print that fails partway would otherwise leave the offset mid-text,
' and the next print would start from there.
ErrorHandler:
        Cursor.Current = Cursors.Default
        aq = 0
        MsgBox(Err.Description)

    End Sub


    ''' <summary>
    ''' Centres X on the primary screen, not on its owner. Any error is ignored. Example: a 1344×756
    ''' form on a 1920×1080 screen gets Top 540 − 378 = 162 and Left (1920 − 1344) / 2 = 288.
    ''' </summary>
    Public Sub CenterForm(ByRef X As Form)
        'Center the form on the screen
        On Error Resume Next

        Cursor.Current = Cursors.WaitCursor

        X.Top = ((Screen.PrimaryScreen.Bounds.Height / 2) - (X.Height / 2))
        X.Left = (Screen.PrimaryScreen.Bounds.Width - X.Width) / 2

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Centres the form at first load. When the shared newfontsize value tests true, the browser
    ''' font is rebuilt at that size while keeping its name and style.
    ''' </summary>
    Private Sub frmVarHelp_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        CenterForm(Me)
        If de_public.newfontsize Then
            WebBrowser1.Font = New Font(WebBrowser1.Font.Name, de_public.newfontsize, WebBrowser1.Font.Style)
        End If
    End Sub

    Private Sub RichTextBox1_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles RichTextBox1.KeyDown
    End Sub

    ''' <summary>
    ''' Filters typing in the read-only box. Ctrl-C reaches the control as character 3 and is passed
    ''' through so text can still be copied. Every other key becomes character 0 and is marked
    ''' handled, so nothing is typed.
    ''' </summary>
    Private Sub RichTextBox1_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles RichTextBox1.KeyPress
        'only Ctrl-C (ascii=3) is allowed'
        Dim Keypressed As Short
        Keypressed = Asc(eventArgs.KeyChar)

        If Keypressed = 3 Then

        Else
            Keypressed = 0
        End If

        eventArgs.KeyChar = Chr(Keypressed)
        If Keypressed = 0 Then eventArgs.Handled = True

    End Sub
    ''' <summary>
    ''' Lays out the controls from the form's current size. The browser fills the form inside a
    ''' 10-pixel margin and leaves a band at the bottom. Print and Close sit just below the browser,
    ''' with Close right-aligned and Print 10 pixels to its left. Example: on a 1344-wide form with
    ''' a 75-wide Close button, Close.Left is 1344 − 75 − 10 = 1259.
    ''' </summary>
    Sub ResizeObjects()
        WebBrowser1.Width = Me.Width - 20
        WebBrowser1.Height = Me.Height - cmdClose.Height - 80
        WebBrowser1.Top = 10
        WebBrowser1.Left = 10
        cmdPrint.Top = WebBrowser1.Top + WebBrowser1.Height + 10
        cmdClose.Top = cmdPrint.Top
        cmdClose.Left = Me.Width - cmdClose.Width - 10
        cmdPrint.Left = cmdClose.Left - 10 - cmdPrint.Width

    End Sub

    ''' <summary>
    ''' Fills and shows the help window for locfldname, and does not return until the user closes
    ''' it. Help comes from one of two sources. The first is a database row, used when the name
    ''' equals the current screen name or contains taboptsup or gridstepup in any case. The second
    ''' is the field's ScreenVars entry, which also supplies the title and the upper-cased field
    ''' name printed at the bottom.
    ''' </summary>
    Public Sub DES_fillhelp(ByVal locfldname As String)
        Dim locstr, keepstr, addstr As String

        Dim xrs As DataSet = Nothing
        dataloading = True
        cmdPrint.Visible = True
        ' forbenval marks help for the whole screen rather than a single field. It also selects
        ' the simpler HTML formatting further down.
        Dim forbenval As Boolean = CBool(de_public.public_de_screenname = locfldname)
        Dim isOptSup As Boolean = CBool(InStr(1, LCase(locfldname), "taboptsup") > 0 Or InStr(1, LCase(locfldname), "gridstepup") > 0)
        locstr = Nothing
        keepstr = Nothing

        If forbenval Or isOptSup Then


            If isOptSup Then
                ' Optional-supplemental help is looked up by the upper-cased field name. Single
                ' quotes are doubled so the name cannot break the SQL literal.
                xrs = OpenRecordset("SELECT * from D_Opt_Sup_Help where fieldname = '" & Replace(UCase(locfldname), "'", "''") & "'", PBPDictConn, Nothing)
            Else
                Dim screenname(1) As String
                ' The screen set comes from the override table only when that name starts with
                ' STEP. Otherwise the current screen-set name is used.
                If de_public.public_de_overridetable <> "" And InStr(de_public.public_de_overridetable, "STEP") = 1 Then
                    screenname(0) = de_public.public_de_overridetable
                Else
                    screenname(0) = de_public.public_de_screensetname
                End If
                screenname(1) = de_public.public_de_screenname

                ' For WKSHTB19 the lookup filters on screen name alone; every other set also
                ' filters on screen-set name. ORDER BY makes the first row deterministic, and only
                ' that row is used.
                If screenname(0) = "WKSHTB19" Then
                    addstr = "select * FROM screenlevel_xwalktest WHERE screenlevel_xwalktest.screenname='" & Replace(screenname(1), "'", "''") & "' ORDER BY screenlevel_xwalktest.order;"
                Else
                    addstr = "select * FROM screenlevel_xwalktest WHERE screenlevel_xwalktest.screensetname='" & Replace(screenname(0), "'", "''") & "' and screenlevel_xwalktest.screenname='" & Replace(screenname(1), "'", "''") & "' ORDER BY screenlevel_xwalktest.order;"
                End If
                xrs = OpenRecordset(addstr, PBPDictConn, Nothing)
            End If

            ' Only the first row's Help column is read. Concatenating vbNullString turns a null
            ' column into an empty string. When no row exists, locstr stays Nothing.
            If xrs.Tables("BASE").Rows.Count > 0 Then
                locstr = xrs.Tables("BASE").Rows(0).Item("Help") & vbNullString

            End If
            xrs.Dispose()
        Else
            ' Appending vbNullString makes a missing help value an empty string, so the Contains
            ' calls below have a string to work on.
            locstr = ScreenVars(locfldname).help & vbNullString
            Dim defaultInstructions As String = Nothing
            'change defaultinstructions to actual value
            If locstr.Contains("[@DefaultInstructions]") Then
                ' Only the first matching token counts, checked in the order COINS, COPAY, then
                ' DED with AMT. A name containing both COINS and COPAY gets the coinsurance text.
                ' The checks are case-sensitive. Any name without MAX, including one with MIN,
                ' gets the minimum text.
                If locfldname.Contains("COINS") Then
                    If locfldname.Contains("MAX") Then
                        defaultInstructions = MaxCoinsHelp
                    Else
                        defaultInstructions = MinCoinsHelp
                    End If
                ElseIf locfldname.Contains("COPAY") Then
                    If locfldname.Contains("MAX") Then
                        defaultInstructions = MaxCopayHelp
                    Else
                        defaultInstructions = MinCopayHelp
                    End If
                ElseIf locfldname.Contains("DED") AndAlso locfldname.Contains("AMT") Then
                    If locfldname.Contains("DIFF") Then
                        defaultInstructions = DiffDeductibleAmtHelp
                    Else
                        defaultInstructions = DeductibleAmtHelp
                    End If
                End If
            End If

            ' If no token matched, defaultInstructions is still Nothing, and String.Replace then
            ' simply removes the placeholder. These substitutions run before newlines become <BR>,
            ' so the vbNewLine characters inside the inserted tables become line breaks too.
            If locstr.Contains("[@DefaultInstructions]") Then locstr = locstr.Replace("[@DefaultInstructions]", defaultInstructions)
            If locstr.Contains("[@SectionDMoopTable]") Then locstr = locstr.Replace("[@SectionDMoopTable]", SectionDMoopLimits)
            If locstr.Contains("[@SectionBMoopTable]") Then locstr = locstr.Replace("[@SectionBMoopTable]", SectionBMoopLimits)
            If locstr.Contains("[@RxRateTable]") Then locstr = locstr.Replace("[@RxRateTable]", RxRateTables)

            ' Help text that already begins with QUESTION or ON-SCREEN, in any case, is assumed to
            ' carry its own heading, so no title or heading is added.
            If InStr(UCase(locstr), "QUESTION") = 1 Then GoTo SkipAllOtherStuff
            If InStr(UCase(locstr), "ON-SCREEN") = 1 Then GoTo SkipAllOtherStuff

            ' edittype 4 is shown as an on-screen label headed by the title. edittype 21 keeps the
            ' text exactly as written.
            If ScreenVars(locfldname).edittype = 4 Then
                'it is an on-screen label:'
                locstr = "On-Screen Label:" & vbNewLine & ScreenVars(locfldname).title & vbNewLine & vbNewLine & locstr

            ElseIf ScreenVars(locfldname).edittype = 21 Then

            ElseIf ScreenVars(locfldname).help & "" <> "" Then
                ' This test reads the raw ScreenVars help, not the expanded text. A help of just
                ' [@DefaultInstructions] still contains INSTRUCTION in upper case, so no second
                ' Instructions heading is added above the default text, which already has one.
                If InStr(UCase(ScreenVars(locfldname).help & ""), "INSTRUCTION") > 0 Then
                    locstr = "Question:" & vbNewLine & ScreenVars(locfldname).title & vbNewLine & vbNewLine & locstr
                Else
                    locstr = "Question:" & vbNewLine & ScreenVars(locfldname).title & vbNewLine & vbNewLine & "Instructions:" & vbNewLine & locstr
                End If
            Else
                ' Reached only when the help is empty, so the window shows just the Question
                ' heading and the field title.
                locstr = "Question:" & vbNewLine & ScreenVars(locfldname).title & vbNewLine & vbNewLine & locstr
            End If
SkipAllOtherStuff:
            ' keepstr is set only on the ScreenVars path. Database help therefore shows no field
            ' name at the bottom.
            keepstr = UCase(ScreenVars(locfldname).fieldname)
        End If
        ' The form is sized to 70% of the primary screen in each direction before layout and
        ' centring. For example, 1920×1080 gives 1344×756.
        Me.Width = Screen.PrimaryScreen.Bounds.Width - (Screen.PrimaryScreen.Bounds.Width * 0.3)
        Me.Height = Screen.PrimaryScreen.Bounds.Height - (Screen.PrimaryScreen.Bounds.Height * 0.3)
        ResizeObjects()
        CenterForm(Me)
        ' Both views are cleared before refilling. dataloading is already true, so clearing
        ' RichTextBox1 is not undone.
        RichTextBox1.Text = Nothing
        WebBrowser1.DocumentText = Nothing
        If Not forbenval Then
            ' Headings are bolded and given their own line. Because Note: is handled before Please
            ' Note - is rewritten, "Please Note - x" becomes "Please Note: x" with no break, while
            ' an existing "Please Note:" becomes "Please Note:<BR>".
            locstr = Replace(locstr, "Question:", "<b>Question:</b><BR>")
            locstr = Replace(locstr, "Instructions:", "<b>Instructions:</b><BR>")
            locstr = Replace(locstr, "Note:", "Note:<BR>")
            locstr = Replace(locstr, "Please Note -", "Please Note:")
            locstr = Replace(locstr, "On-Screen Label:", "On-Screen Label:<BR>")
            locstr = Replace(locstr, vbNewLine, "<BR>")
            ' The print copy turns <BR> and table rows back into line breaks and drops other tags;
            ' six blank lines separate the field name.
            RichTextBox1.Text = PlainPrintText(locstr) & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & keepstr
            ' The same six breaks as the printed copy separate the help from the upper-cased field
            ' name.
            WebBrowser1.DocumentText = locstr & "<BR><BR><BR><BR><BR><BR>" & keepstr
        Else
            ' Screen-level help keeps headings plain. Here Please Note - is rewritten first, so
            ' "Please Note - x" becomes "Please Note:<BR> x".
            locstr = Replace(locstr, "Question:", "Question:<BR>")
            locstr = Replace(locstr, "Instructions:", "Instructions:<BR>")
            locstr = Replace(locstr, "Benefit Description:", "Benefit Description:<BR>")
            locstr = Replace(locstr, "Please Note -", "Please Note:")
            locstr = Replace(locstr, "Note:", "Note:<BR>")
            locstr = Replace(locstr, vbNewLine, "<BR>")
            ' This print copy only turns <BR> back into newlines; any other tags in database help
            ' stay in the printed text.
            RichTextBox1.Text = Replace(locstr, "<BR>", vbNewLine)
            WebBrowser1.DocumentText = locstr
        End If
        ' Lowered before ShowDialog, so from here on any edit in RichTextBox1 is undone by the
        ' TextChanged handler.
        dataloading = False
        ' Screen readers get the full help text through the accessible names of both views.
        RichTextBox1.AccessibleName = "PBP variable help: " & RichTextBox1.Text
        WebBrowser1.AccessibleName = "PBP variable help: " & WebBrowser1.DocumentText

        ' Modal: execution stays here until Close or the window's own close button.
        Me.ShowDialog()

        Exit Sub

    End Sub

    ''' <summary>
    ''' Keeps the browser and buttons in place whenever the user resizes the window.
    ''' </summary>
    Private Sub frmVarHelp_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ResizeObjects()
    End Sub

    ''' <summary>
    ''' 0-based count of RichTextBox1 characters already printed in the current job. It is shared
    ''' across PrintPage calls and reset to 0 when the job ends or fails.
    ''' </summary>
    Dim aq As Integer

    ''' <summary>
    ''' Draws one page from character aq onward and reports whether another page is needed. The
    ''' print loop keeps calling this method while HasMorePages is true.
    ''' </summary>
    Private Sub pdoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles MyPrintDocument.PrintPage
        ' Print the content of the RichTextBox. Store the last character printed.
        Dim doBody As New Font(RichTextBox1.Font.Name, RichTextBox1.Font.Size, RichTextBox1.Font.Style)
        ' Layout uses the document's default page settings, not e.PageSettings, so choices made in
        ' the print dialog for a single page are not reflected here.
        Dim mypagesetting As PageSettings = MyPrintDocument.DefaultPageSettings

        '// Set some local variables.'
        Dim iLinesPerPage As Int32
        Dim iTextWidth As Int32
        Dim iTextHeight As Int32
        Dim iMarginX As Int32
        Dim iMarginY As Int32

        '//Compute the length of the printable area of the page.'
        iTextHeight = mypagesetting.PaperSize.Height - mypagesetting.Margins.Top - mypagesetting.Margins.Bottom

        '//Compute the width of the printable area of the page.'
        iTextWidth = mypagesetting.PaperSize.Width - mypagesetting.Margins.Left - mypagesetting.Margins.Right

        '//Get the page margins.'
        iMarginX = mypagesetting.Margins.Left
        ' PaperSize is given in portrait orientation. For landscape, the printable width and
        ' height computed above are swapped.
        iMarginY = mypagesetting.Margins.Top

        ' Swap the text dimensions when landscape is being used.'
        If MyPrintDocument.DefaultPageSettings.Landscape Then
            Dim tmp As Int32 = iTextHeight
            iTextHeight = iTextWidth
            iTextWidth = tmp
        End If

        ' Get number of lines to be printed on one page.'
        iLinesPerPage = iTextHeight / doBody.Height


        '//Create a graphics region for the detail print area at the top'
        '//of the page.'
        Dim gr As RectangleF = New RectangleF(iMarginX, iMarginY, iTextWidth, iTextHeight)

        '//Create a StringFormat object that prints only whole lines.'
        Dim sf As StringFormat = New StringFormat(StringFormatFlags.LineLimit)

        Dim fnt_offset, carries_linenum As Integer
        ' MeasureString returns, in its fifth argument, how many characters fit in the area as
        ' whole lines. That count is what advances aq, so the next page starts exactly after the
        ' last whole line drawn. Mid is 1-based, hence aq + 1.
        e.Graphics.MeasureString(Mid(RichTextBox1.Text, aq + 1), doBody, New SizeF(iTextWidth, iTextHeight), sf, carries_linenum, fnt_offset)
        e.Graphics.DrawString(Mid(RichTextBox1.Text, aq + 1), doBody, Brushes.Black, gr, sf)
        ' Example: with 5000 characters and 3200 fitting on page one, aq becomes 3200 and another
        ' page follows. If the remaining 1800 all fit on page two, aq reaches 5000 and printing
        ' stops.
        aq += carries_linenum
        If aq < RichTextBox1.Text.Length Then
            'more to print
            e.HasMorePages = True
        Else
            e.HasMorePages = False
            ' Resetting here lets the next Print start again from the top of the text.
            aq = 0
        End If
        sf.Dispose()
        doBody.Dispose()

    End Sub

    ''' <summary>
    ''' Turns the HTML help into printable text. &lt;BR&gt; and &lt;/tr&gt; become newlines in any
    ''' case, so each table row prints on its own line. Tags starting with a letter or a slash are
    ''' then removed, and &amp;nbsp; becomes a space. Example:
    ''' "&lt;td&gt;Generic&lt;/td&gt;&lt;td&gt;&lt;$20*&lt;/td&gt;&lt;/tr&gt;" prints as
    ''' "Generic&lt;$20*" and a newline. &lt;$20* survives because $ is not a letter. Other entities
    ''' are left as written.
    ''' </summary>
    Private Function PlainPrintText(ByVal html As String) As String
        Dim txt As String = Regex.Replace(html, "<BR>|</tr>", vbNewLine, RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "<[/a-zA-Z][^>]*>", "")
        Return Replace(txt, "&nbsp;", " ")
    End Function
    Private Function SectionDMoopLimits() As String
        Dim sb As New System.Text.StringBuilder
        sb.Append("<table><tr><th align =left>Plan Type&nbsp;&nbsp;&nbsp;</th>")
        sb.Append("<th align =left>Voluntary&nbsp;&nbsp;&nbsp;</th>")
        sb.Append("<th align =left>Mandatory&nbsp;&nbsp;&nbsp;</th></tr>")
        sb.Append("<tr><td>HMO&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(3450) & "&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(7550) & "&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>HMO POS&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(3450) & "&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(7550) & "&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Local PPO&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(3450) & " In-network and " & FormatLimit(5150) & " Combined&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(7550) & " In-network and " & FormatLimit(11300) & " Combined&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Regional PPO&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(3450) & " In-network and " & FormatLimit(5150) & " Combined&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(7550) & " In-network and " & FormatLimit(11300) & " Combined&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>PFFS (full network)&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(3450) & " In- and Out-of-Network&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(7550) & " In- and Out-of-Network&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>PFFS (partial network)&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(3450) & " In- and Out-of-Network&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(7550) & " In- and Out-of-Network&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>PFFS (non-network)&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(3450) & "&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(7550) & "&nbsp;&nbsp;</td></tr></table>" & vbNewLine)
        Return sb.ToString
    End Function
    Private Function SectionBMoopLimits() As String
        Dim sb As New System.Text.StringBuilder

        sb.Append("<table><tr><th colspan=4 align =center>CY 2022 Limits</th></tr>")
        sb.Append("<tr><th align=left>Parts A and B Services&nbsp;&nbsp;&nbsp;</th>")
        sb.Append("<th align=left>PBP Location&nbsp;&nbsp;&nbsp;</th>")
        sb.Append("<th align=left>Voluntary MOOP&nbsp;&nbsp;&nbsp;</th>")
        sb.Append("<th align=left>Mandatory MOOP&nbsp;&nbsp;&nbsp;</th></tr>")
        sb.Append("<tr><td>Inpatient – 60 Days&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>1a&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>N/A&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(4816) & " &nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Inpatient – 10 Days&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>1a&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(2783) & " &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(2226) & " &nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Inpatient – 6 Days&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>1a&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(2524) & " &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(2019) & " &nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Mental Health Inpatient-60 Days&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>1b&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(3408) & " &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(2726) & " &nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Mental Health Inpatient-15 Days&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>1b&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(2339) & " &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(1871) & " &nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>SNF-First 20 days&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>2&nbsp;&nbsp;&nbsp;</td>")
        ' Per-day rows append /day to the formatted amount; FormatLimit(0) still prints as a zero
        ' currency value.
        sb.Append("<td>" & FormatLimit(20) & "/day&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(0) & "/day&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>SNF-Days 21-100&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>2&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(188) & "/day&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(188) & "/day&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Cardiac Rehabilitation Services &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>3-1&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(50) & " &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(50) & " &nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Intensive Cardiac Rehabilitation Services &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>3-2&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(100) & " &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(100) & " &nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Pulmonary Rehabilitation Services &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>3-3&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(30) & " &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(30) & " &nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Supervised exercise therapy (SET) for Symptomatic peripheral artery disease (PAD) &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>3-4&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(30) & " &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(30) & " &nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Emergency/Post-Stabilization Services &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>4a&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(120) & " &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(90) & " &nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Urgently Needed Services &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>4b&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(65) & " &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(65) & "  &nbsp;&nbsp;&nbsp;</td></tr></tr>")
        sb.Append("<tr><td>Partial Hospitalization &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>5&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(55) & " /day &nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(55) & "/day &nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Home Health  (37 avg. # visits)&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>6&nbsp;&nbsp;&nbsp;</td>")
        ' The literal 20 is concatenated as text, so the cell reads as "20% or" followed by the
        ' formatted copay.
        sb.Append("<td>" & 20 & "% or " & FormatLimit(35) & " co-pay&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>$0 (No Copay or Coinsurance)&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Primary Care Physician&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>7a&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(35) & " co-pay&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(35) & " co-pay&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Chiropractic Care&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>7b&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(20) & " co-pay&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(20) & " co-pay&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Occupational Therapy&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>7c&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(40) & " co-pay&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(40) & " co-pay&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td> Physician  Specialist&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>7d&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(50) & " co-pay&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(50) & " co-pay&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td> Psychiatric  Services&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>7e & 7h&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(40) & " co-pay&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(40) & " co-pay&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Phys. & Speech Therapy&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>7i&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(40) & " co-pay&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & FormatLimit(40) & " co-pay&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Therapeutic Radiological Services&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>8b&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & 20 & "% or " & FormatLimit(60) & " co-pay&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & 20 & "% or " & FormatLimit(60) & " co-pay&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>DME-Equipment&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>11a&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>N/A&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & 20 & "%&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>DME-Prosthetics&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>11b&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>N/A&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & 20 & "%&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>DME-Medical Supplies&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>11b&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>N/A&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & 20 & "%&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>DME-Diabetes Monitoring Supplies&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>11c&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>N/A&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & 20 & "% or " & FormatLimit(10) & " co-pay&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>DME-Diabetic Shoes or Inserts&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>11c&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>N/A&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & 20 & "% or " & FormatLimit(10) & " co-pay&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Dialysis Services&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>12&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & 20 & "% or " & FormatLimit(30) & " co-pay&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & 20 & "% or " & FormatLimit(30) & " co-pay&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Part B Drugs-Chemotherapy/Radiation&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>15&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & 20 & "% or " & FormatLimit(75) & " co-pay&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & 20 & "% or " & FormatLimit(75) & " co-pay&nbsp;&nbsp;&nbsp;</td></tr>")
        sb.Append("<tr><td>Part B Drugs-Other&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>15&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & 20 & "% or " & FormatLimit(50) & " co-pay&nbsp;&nbsp;&nbsp;</td>")
        sb.Append("<td>" & 20 & "% or " & FormatLimit(50) & " co-pay&nbsp;&nbsp;&nbsp;</td></tr></table>")

        Return sb.ToString
    End Function
    Private Function RxRateTables() As String
        Dim sb As New System.Text.StringBuilder
        sb.Append("<u>Value limits should a sponsor choose to split their generic tiers</u>" & doubleHardReturn)
        sb.Append("Maximum 1-month Pre-ICL cost-sharing value limitations")
        sb.Append("<table> <tr><td>")
        sb.Append("<b>Tier Label</b>")
        sb.Append("</td><td>")
        sb.Append("<b>Copay</b>")
        sb.Append("</td><td>")
        sb.Append("<b>Coinsurance</b>")
        sb.Append("</td></tr><tr><td>")
        sb.Append("Preferred Generic Tier")
        sb.Append("</td><td>")
        ' The browser shows <$ as text because a tag name cannot start with $; PlainPrintText
        ' likewise leaves it in the printed copy.
        sb.Append("<$20*")
        sb.Append("</td><td>")
        sb.Append("25%")
        sb.Append("</td></tr><tr><td>")
        sb.Append("Generic Tier")
        sb.Append("</td><td>")
        sb.Append("$20")
        sb.Append("</td><td>")
        sb.Append("25%")
        sb.Append("</td></tr><tr><td>")
        sb.Append("Preferred Brand/Brand Tier")
        sb.Append("</td><td>")
        sb.Append("$47")
        sb.Append("</td><td>")
        sb.Append("25%")
        sb.Append("</td></tr><tr><td>")
        sb.Append("Non-Preferred Drug Tier")
        sb.Append("</td><td>")
        sb.Append("$100")
        sb.Append("</td><td>")
        sb.Append("50%")
        sb.Append("</td></tr><tr><td>")
        sb.Append("Non-Preferred Brand Tier")
        sb.Append("</td><td>")
        sb.Append("$100")
        sb.Append("</td><td>")
        sb.Append("50%")
        sb.Append("</td></tr>")
        sb.Append("<tr><td>")
        sb.Append("Injectable Tier")
        sb.Append("</td><td>")
        sb.Append("$100")
        sb.Append("</td><td>")
        sb.Append("33%")
        sb.Append("</td></tr><tr><td>")
        sb.Append("Select Care/Diabetic Tier")
        sb.Append("</td><td>")
        sb.Append("$11")
        sb.Append("</td><td>")
        sb.Append("15%")
        sb.Append("</td></tr></table>")
        sb.Append(vbNewLine & "*The validation for this entry is that it must be better than the copay entry for the Non-preferred Generic Tier. For example, if a sponsor enters a $12 copay for their non-preferred generic tier, then the preferred generic tier has to be less than $12.")
        sb.Append(doubleHardReturn & "<u>Value limits if sponsor chooses to have a single generic tier</u>" & doubleHardReturn)
        sb.Append("Maximum 1-month Pre-ICL cost-sharing value limitations")
        sb.Append("<table> <tr><td>")
        sb.Append("<b>Tier Label</b>")
        sb.Append("</td><td>")
        sb.Append("<b>Copay</b>")
        sb.Append("</td><td>")
        sb.Append("<b>Coinsurance</b>")
        sb.Append("</td></tr><tr><td>")
        sb.Append("Generic Tier")
        sb.Append("</td><td>")
        sb.Append("$20")
        sb.Append("</td><td>")
        sb.Append("25%")
        sb.Append("</td></tr><tr><td>")
        sb.Append("Preferred Brand/Brand Tier")
        sb.Append("</td><td>")
        sb.Append("$47")
        sb.Append("</td><td>")
        sb.Append("25%")
        sb.Append("</td></tr><tr><td>")
        sb.Append("Non-Preferred Drug Tier")
        sb.Append("</td><td>")
        sb.Append("$100")
        sb.Append("</td><td>")
        sb.Append("50%")
        sb.Append("</td></tr><tr><td>")
        sb.Append("Non-Preferred Brand Tier")
        sb.Append("</td><td>")
        sb.Append("$100")
        sb.Append("</td><td>")
        sb.Append("50%")
        sb.Append("</td></tr><tr><td>")
        sb.Append("Injectable Tier")
        sb.Append("</td><td>")
        sb.Append("$100")
        sb.Append("</td><td>")
        sb.Append("33%")
        sb.Append("</td></tr><tr><td>")
        sb.Append("Select Care/Diabetic Tier")
        sb.Append("</td><td>")
        sb.Append("$11")
        sb.Append("</td><td>")
        sb.Append("15%")
        sb.Append("</td></tr></table>")
        sb.Append(doubleHardReturn & "NOTES:" & vbNewLine)
        sb.Append("1) This will NOT apply to a Specialty Tier." & vbNewLine)
        sb.Append("2) This will ONLY apply to the standard In-Network Retail amounts. By default it will apply to both because the preferred cost-sharing amount must always be at or below the standard cost-sharing value.")

        'gap table
        sb.Append(doubleHardReturn & doubleHardReturn)

        ' The ^ and ** marks pair with the footnote text appended after this table.
        sb.Append("Maximum 1-month Gap cost-sharing value limitations^")

        sb.Append("<table><tr><td>")

        sb.Append("<b>Tier Label</b>")

        sb.Append("</td><td>")

        sb.Append("<b>Copay</b>")

        sb.Append("</td><td>")

        sb.Append("<b>Coinsurance</b>")

        sb.Append("</td></tr><tr><td>")

        sb.Append("Preferred Generic Tier")

        sb.Append("</td><td>")

        sb.Append("<$20*")

        sb.Append("</td><td>")

        sb.Append("15%")

        sb.Append("</td></tr><tr><td>")

        sb.Append("Generic/ Non-Preferred Generic Tier")

        sb.Append("</td><td>")

        sb.Append("$20")

        sb.Append("</td><td>")

        sb.Append("15%")

        sb.Append("</td></tr><tr><td>")

        sb.Append("Preferred Brand/Brand Tier")

        sb.Append("</td><td>")

        sb.Append("$47")

        sb.Append("</td><td>")

        sb.Append("50%**")

        sb.Append("</td></tr><tr><td>")

        sb.Append("Non-Preferred Drug Tier")

        sb.Append("</td><td>")

        sb.Append("$100")

        sb.Append("</td><td>")

        sb.Append("50%**")

        sb.Append("</td></tr><tr><td>")

        sb.Append("Non-Preferred Brand Tier")

        sb.Append("</td><td>")

        sb.Append("$100")

        sb.Append("</td><td>")

        sb.Append("50%**")

        sb.Append("</td></tr><tr><td>")

        sb.Append("Injectable Tier")

        sb.Append("</td><td>")

        sb.Append("$100")

        sb.Append("</td><td>")

        sb.Append("50%**")

        sb.Append("</td></tr><tr><td>")

        sb.Append("Select Care/Diabetic Tier")

        sb.Append("</td><td>")

        sb.Append("$11")

        sb.Append("</td><td>")

        sb.Append("50%**")

        sb.Append("</td></tr></table>" & vbNewLine)

        sb.Append(doubleHardReturn & "**If additional gap coverage of a brand tier, injectable tier or select care/diabetic tier includes generic drugs, then the coinsurance maximum for generic tiers applies to all drugs on that tier.")

        sb.Append(doubleHardReturn & "NOTES:" & vbNewLine)

        sb.Append("1) This will NOT apply to a Specialty Tier." & vbNewLine)

        sb.Append("2) This will ONLY apply to the standard In-Network Retail amounts. By default it will apply to both because the preferred cost-sharing amount must always be at or below the standard cost-sharing value.")
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Formats a limit as currency in the current culture. Double values keep two decimals; every
    ''' other type, including the Integer literals passed throughout this form, is rounded to whole
    ''' units. For example, under a US culture 3450 gives "$3,450" and 3450.5 gives "$3,450.50".
    ''' </summary>
    Private Function FormatLimit(ByVal number As Object) As String
        If TypeOf (number) Is Double Then
            Return FormatCurrency(number, 2)
        Else
            Return FormatCurrency(number, 0)
        End If
    End Function
End Class 'end form
