''' <summary>
''' Starts disabled and overrides mouse-down and key-down with empty bodies, so the base handlers
''' for those events do not run.
''' </summary>
Public Class readonlyListBox
    Inherits ListBox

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
