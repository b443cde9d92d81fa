' Shows a modal dialog that lists entries from a caller's error collection and lets the user read
' each entry's details, print them all, or jump to the screen and field of a chosen entry.
' LoadForm puts item 1 in the label and items 2 onward in the list, so list row i always maps to
' collection item i+2. It then blocks in ShowDialog and reads back what the button handlers left
' in pubcancel, pubstatus and last_item_selected. Printing builds text in RichTextBox1 and spreads
' it over pages across PrintPage calls, using the ap offset.
Option Strict Off
Option Explicit On
Public Class frmmessage
	Inherits System.Windows.Forms.Form
	
	Private pubcancel As Boolean
	Private puberrors_exist As Boolean
	Private pubstatus As String
	Dim last_item_selected As Integer
	Dim puberrorcollection As Collection
	
	''' <summary>
	''' Returns True when the dialog ends on the cancel path. Otherwise it returns False and sets
	''' status from pubstatus. goto_screen and goto_item change only when an entry was picked to
	''' jump to.
	''' </summary>
	Public Function LoadForm(ByRef errorcollection As Collection, ByRef status As String, ByVal title As String, ByRef goto_screen As String, ByRef goto_item As String) As Boolean
		
		_cmd_2.Enabled = True
		
		puberrorcollection = errorcollection
		puberrors_exist = False
		If errorcollection.Count >= 1 Then
			Label2.Text = errorcollection.Item(1).errorstring & " " & errorcollection.Item(1).description
		End If
		
		Dim i As Integer
		For i = 2 To errorcollection.Count
			ListBox1.Items.Add(errorcollection.Item(i).errorstring & " " & errorcollection.Item(i).description)
			If errorcollection.Item(i).type = "ERROR" Then
				puberrors_exist = True
			End If
		Next i
		
		' Selecting row 0 raises SelectedIndexChanged, which fills TextBox1 and Button1 from item
		' 2. The collection therefore needs at least two items for row 0 to exist.
		ListBox1.SetSelected(0, True)
		' Defaults to cancel, so closing through the window's close box also counts as cancel.
		pubcancel = True
		
		Text = title
		Call FormEvents.CenterForm(Me)
		
		last_item_selected = -1
		ShowDialog()
		' last_item_selected holds a collection index, not a list row, and only
		' GoToScreenWithError sets it.
		If last_item_selected <> -1 Then
			errorcollection.Item(last_item_selected).last_error_selected = True
			goto_screen = errorcollection.Item(last_item_selected).id
			goto_item = errorcollection.Item(last_item_selected).fieldname
		End If
		
		If pubcancel = True Then
			LoadForm = True
		Else
			status = pubstatus
		End If
	End Function
	
	Private Sub frmmessage_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		TextBox1.ReadOnly = True
	End Sub
	
	Private Sub frmmessage_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		If pubcancel = True Then
		End If
		' Status is computed however the dialog closes, but LoadForm uses it only when not
		' cancelled. Only items 2 onward can set puberrors_exist.
		If puberrors_exist = True Then
			pubstatus = "I"
		Else
			pubstatus = "C"
		End If
	End Sub
	
	Private Sub _cmd_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmd_2.Click
		On Error GoTo ErrorHandler
		
		Dim i As Integer
		Dim rtftext As String
		
		rtftext = "Errors for " & Label2.Text & vbCrLf & vbCrLf
		For i = 0 To ListBox1.Items.Count - 1
			' Item i+2 is the entry shown in list row i.
			rtftext = rtftext & Trim(puberrorcollection.Item(i + 2).errorstring) & vbCrLf
			If puberrorcollection.Item(i + 2).type <> Nothing Then
				rtftext = rtftext & Trim(puberrorcollection.Item(i + 2).description) & vbCrLf
				rtftext = rtftext & Trim(puberrorcollection.Item(i + 2).screentitle) & vbCrLf
			End If
			rtftext = rtftext & vbCrLf & vbCrLf
		Next i
		
		RichTextBox1.Text = rtftext
		
		' With UsingSAPI set, printing goes straight to the printer without showing a print
		' dialog.
		If de_public.accessoptions.UsingSAPI Then
			MyPrintDocument.Print()
		Else
			MyPrintDialog.Document = MyPrintDocument
			If MyPrintDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
				MyPrintDocument.Print()
			End If
		End If
		
		
		Exit Sub
		
ErrorHandler: 
		Cursor.Current = Cursors.Default
		' Resets the page offset so the next print starts from the beginning of the text.
		ap = 0
		MsgBox("Printing failed: " & Err.Description)
	End Sub
	
	Private Sub _cmd_0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmd_0.Click
		' The OK path clears UsingSAPI and lets LoadForm report the computed status.
		de_public.accessoptions.UsingSAPI = False
		pubcancel = False
		Close()
	End Sub
	
	Private Sub _cmd_1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmd_1.Click
		pubcancel = True
		Close()
	End Sub
	
	Private Sub GoToScreenWithError()
		pubcancel = False
		' Converts the list row to a collection index; for example, row 0 becomes item 2.
		last_item_selected = ListBox1.SelectedIndex + 2
		Me.Close()
	End Sub
	
	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
		GoToScreenWithError()
	End Sub
	
	Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
		Dim txt As String
		txt = Trim(puberrorcollection.Item(ListBox1.SelectedIndex + 2).errorstring) & vbCrLf
		If puberrorcollection.Item(ListBox1.SelectedIndex + 2).type <> Nothing Then
			txt = txt & Trim(puberrorcollection.Item(ListBox1.SelectedIndex + 2).description) & vbCrLf
			txt = txt & Trim(puberrorcollection.Item(ListBox1.SelectedIndex + 2).screentitle) & vbCrLf
		End If
		txt = txt & vbCrLf
		TextBox1.Text = txt
		' The jump button is enabled only when the entry has an id to go to.
		If puberrorcollection.Item(ListBox1.SelectedIndex + 2).id = Nothing Then
			Button1.Enabled = False
		Else
			Button1.Enabled = True
		End If
	End Sub
	
	''' <summary>
	''' Counts the characters of RichTextBox1.Text already printed. It persists between PrintPage
	''' calls so each page continues where the last one stopped.
	''' </summary>
	Dim ap As Integer
	Private Sub pdoc_PrintPage(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs) Handles MyPrintDocument.PrintPage
		Dim PrintFont As New Font(RichTextBox1.Font.Name, RichTextBox1.Font.Size, RichTextBox1.Font.Style)
		
		Dim PrintW, PrintH, MarginLeft, MarginTop As Integer
		With MyPrintDocument.DefaultPageSettings
			PrintH = .PaperSize.Height - .Margins.Top - .Margins.Bottom
			PrintW = .PaperSize.Width - .Margins.Left - .Margins.Right
			MarginLeft = .Margins.Left
			MarginTop = .Margins.Top
		End With
		' Landscape swaps the usable width and height.
		If MyPrintDocument.DefaultPageSettings.Landscape Then
			Dim temp As Integer
			temp = PrintH
			PrintH = PrintW
			PrintW = temp
		End If
		Dim PrintRect As New RectangleF(MarginLeft, MarginTop, PrintW, PrintH)
		Dim fmt As New StringFormat(StringFormatFlags.LineLimit)
		Dim linesFilled, charsFilled As Integer
		' With LineLimit, charsFilled counts only characters on whole lines that fit the page. Mid
		' is 1-based, hence ap+1. For example, 5000 characters with 2000 per page gives ap values
		' of 2000, 4000 and 5000, so three pages print and ap then resets to 0.
		e.Graphics.MeasureString(Mid(RichTextBox1.Text, ap + 1), PrintFont, New SizeF(PrintW, PrintH), fmt, charsFilled, linesFilled)
		e.Graphics.DrawString(Mid(RichTextBox1.Text, ap + 1), PrintFont, Brushes.Black, PrintRect, fmt)
		ap += charsFilled
		If ap < RichTextBox1.Text.Length Then
			e.HasMorePages = True
		Else
			e.HasMorePages = False
			ap = 0
		End If
		PrintFont.Dispose()
		fmt.Dispose()
	End Sub
	
	''' <summary>
	''' Double-clicking a row jumps only under the same condition that enables Button1.
	''' </summary>
	Private Sub frmMessage_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
		If Button1.Enabled Then GoToScreenWithError()
	End Sub
	
	
End Class
