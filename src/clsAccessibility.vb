''' <summary>
''' Holds a single public flag, UsingSAPI, and no behaviour.
''' </summary>
Public Class clsAccessibility
    Public UsingSAPI As Boolean
End Class
