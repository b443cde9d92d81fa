' A check box that first paints normally and then draws a disabled-style glyph over it, so it
' looks read-only while still showing whether it is checked.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Windows.Forms.VisualStyles.CheckBoxState
Public Class readonlyCheckBox
    Inherits CheckBox

    Public Sub New()
        ' Constructor - Do Nothing!
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If (Checked) Then
            ' This runs after the base paint so the glyph at the top-left corner covers the normal
            ' one. CheckedDisabled and UncheckedDisabled come from the imported CheckBoxState.
            CheckBoxRenderer.DrawCheckBox(e.Graphics, ClientRectangle.Location, CheckedDisabled)
        Else
            CheckBoxRenderer.DrawCheckBox(e.Graphics, ClientRectangle.Location, UncheckedDisabled)
        End If
    End Sub
End Class
