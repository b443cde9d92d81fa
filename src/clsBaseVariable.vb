''' <summary>
''' Abstract base holding one field's descriptive strings in public fields, plus three string
''' properties that each just store and return their own private backing field with no checks. It
''' cannot be created directly, only through derived classes.
''' </summary>
Public MustInherit Class clsBaseVariable
    Public fieldname As String
    Public fielddata As String
    Public length As String
    Public edittype As String
    Public title As String
    Public pcfile As String
    Public Property fieldvalue() As String
        Get
            Return _fieldvalue
        End Get
        Set(ByVal value As String)
            _fieldvalue = value
        End Set
    End Property
    Private _fieldvalue As String
    Public Property help() As String
        Get
            Return Me._help
        End Get
        Set(ByVal value As String)
            _help = value
        End Set
    End Property
    Private _help As String
    Public Property memotitle() As String
        Get
            Return Me._memotitle
        End Get
        Set(ByVal value As String)
            _memotitle = value
        End Set
    End Property
    Private _memotitle As String

End Class
