' Stands in for Microsoft.VisualBasic.PowerPacks.Printing.PrintForm (Visual Basic Power Packs),
' used by frmdataentry and frmPBPManagement. It draws the form's client area control by control
' and hands the image on to System.Drawing.Printing: printer, preview or file, per PrintAction.
Imports System.ComponentModel
Imports System.Drawing.Printing

Namespace Global.Microsoft.VisualBasic.PowerPacks.Printing

    Public Class PrintForm
        Inherits Component

        Public Enum PrintOption
            ClientAreaOnly
        End Enum

        Public Property Form As Form
        Public Property PrintAction As PrintAction
        Public Property PrinterSettings As PrinterSettings
        Public Property PrintFileName As String

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>
        ''' Prints the client area of form, scaled to fit the page margins.
        ''' </summary>
        Public Sub Print(ByVal form As Form, ByVal printFlags As PrintOption)
            Dim image As New Bitmap(Math.Max(form.ClientSize.Width, 1), Math.Max(form.ClientSize.Height, 1))
            Using g As Graphics = Graphics.FromImage(image)
                g.Clear(form.BackColor)
            End Using
            DrawChildren(form, form, image)

            Dim doc As New PrintDocument()
            If PrinterSettings IsNot Nothing Then doc.PrinterSettings = PrinterSettings
            AddHandler doc.PrintPage,
                Sub(sender As Object, e As PrintPageEventArgs)
                    Dim m As Rectangle = e.MarginBounds
                    Dim scale As Double = Math.Min(1.0, Math.Min(m.Width / image.Width, m.Height / image.Height))
                    e.Graphics.DrawImage(image, m.Left, m.Top, CInt(image.Width * scale), CInt(image.Height * scale))
                End Sub
            Select Case PrintAction
                Case PrintAction.PrintToPreview
                    Using dlg As New PrintPreviewDialog()
                        dlg.Document = doc
                        dlg.ShowDialog()
                    End Using
                Case PrintAction.PrintToFile
                    doc.PrinterSettings.PrintToFile = True
                    doc.PrinterSettings.PrintFileName = PrintFileName
                    doc.Print()
                Case Else
                    doc.Print()
            End Select
        End Sub

        ' Mono's Form.DrawToBitmap paints no child controls, so each visible child is drawn at its
        ' place in the form's client area, back to front, then its own children over it.
        Private Sub DrawChildren(ByVal form As Form, ByVal parent As Control, ByVal image As Bitmap)
            For i As Integer = parent.Controls.Count - 1 To 0 Step -1
                Dim c As Control = parent.Controls(i)
                If c.Visible AndAlso c.Width > 0 AndAlso c.Height > 0 Then
                    Dim at As Point = form.PointToClient(parent.PointToScreen(c.Location))
                    c.DrawToBitmap(image, New Rectangle(at, c.Size))
                    DrawChildren(form, c, image)
                End If
            Next
        End Sub

    End Class

End Namespace
