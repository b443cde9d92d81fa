''' <summary>
''' The painted data-entry form: a frmdataentry whose field controls basPaint builds at run time.
''' Code that updates painted controls checks for the name "frmPaint".
''' </summary>
Public Class frmPaint
    Inherits frmdataentry

    Public Sub New()
        MyBase.New()
        Me.Name = "frmPaint"
    End Sub
End Class
