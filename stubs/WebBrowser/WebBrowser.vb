' Stands in for System.Windows.Forms.WebBrowser, which has no engine under Mono (DocumentText
' reads back empty, Url loads nothing, ShowPrintDialog throws). This one keeps the HTML it is
' given, shows it as formatted text in a read-only RichTextBox (rows and line breaks become lines,
' cells are separated by tabs) and prints that text. Only the members the program uses.
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions

Namespace Global.System.Windows.Forms

    Public Class WebBrowser
        Inherits RichTextBox

        Private _documentText As String = ""
        Private _url As Uri
        Private printRemainder As String

        Public Sub New()
            Me.ReadOnly = True
            BackColor = SystemColors.Window
        End Sub

        Public Property AllowNavigation As Boolean = True
        Public Property AllowWebBrowserDrop As Boolean = True
        Public Property IsWebBrowserContextMenuEnabled As Boolean = True

        ''' <summary>The HTML exactly as set; the control shows it as text.</summary>
        Public Property DocumentText As String
            Get
                Return _documentText
            End Get
            Set(ByVal value As String)
                _documentText = If(value, "")
                Text = HtmlToText(_documentText)
            End Set
        End Property

        ''' <summary>A local file is loaded and shown; any other address is shown as a link.</summary>
        Public Property Url As Uri
            Get
                Return _url
            End Get
            Set(ByVal value As Uri)
                _url = value
                If value Is Nothing Then Exit Property
                If value.IsFile Then
                    If IO.File.Exists(value.LocalPath) Then DocumentText = IO.File.ReadAllText(value.LocalPath)
                Else
                    DocumentText = "<p>" & Net.WebUtility.HtmlEncode(value.AbsoluteUri) & "</p>"
                End If
            End Set
        End Property

        Private Shared Function HtmlToText(ByVal html As String) As String
            Dim s As String = Regex.Replace(html, "<(head|style|script)[^>]*>.*?</\1>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            s = Regex.Replace(s, "\s+", " ")
            s = Regex.Replace(s, "<br\s*/?>|</br>|</tr>|</h\d>|</li>", vbLf, RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "</t[dh]>\s*(?=<t[dh])", vbTab, RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "<[^>]*>", "")
            s = Net.WebUtility.HtmlDecode(s)
            Return Regex.Replace(s, " *\n *", vbLf).Trim()
        End Function

        ''' <summary>Prints the text shown, with word wrap, over as many pages as it needs.</summary>
        Public Sub ShowPrintDialog()
            Using dialog As New PrintDialog, document As New PrintDocument
                document.DocumentName = FindForm()?.Text
                AddHandler document.PrintPage, AddressOf PrintPage
                dialog.Document = document
                dialog.UseEXDialog = True
                If dialog.ShowDialog(Me) = DialogResult.OK Then
                    printRemainder = Text
                    document.Print()
                End If
            End Using
        End Sub

        Private Sub PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
            Dim fitted, lines As Integer
            e.Graphics.MeasureString(printRemainder, Font, e.MarginBounds.Size, StringFormat.GenericTypographic, fitted, lines)
            e.Graphics.DrawString(printRemainder.Substring(0, fitted), Font, Brushes.Black, e.MarginBounds, StringFormat.GenericTypographic)
            printRemainder = printRemainder.Substring(fitted)
            e.HasMorePages = fitted > 0 AndAlso printRemainder.Length > 0
        End Sub

    End Class

End Namespace
