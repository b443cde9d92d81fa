''' <summary>
''' Read-only combo box. Like readonlyListBox it is disabled at creation and swallows mouse and key
''' input, so it only shows the value that code selects.
''' </summary>
Public Class xboXComboBox
    Inherits ComboBox

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Do Nothing
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Do Nothing
    End Sub

    Public Sub New()
        Me.Enabled = False
    End Sub
End Class
