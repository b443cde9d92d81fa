'This class holds validation values for all objects
Public Class clsValidate
    Inherits clsBaseVariable
    ''' <summary>
    ''' Plain fields with no defaults; each stays Nothing until a caller sets it.
    ''' </summary>
    Public Value As String  'original value
    Public Value2 As String  'for contract mother
    Public ValueChanged As Boolean 'did  value change?
End Class
