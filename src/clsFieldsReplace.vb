Option Strict Off
Option Explicit On
''' <summary>
''' Holds a field's previous name, data field, value, file, edit type and length, so a replacement
''' can be traced.
''' </summary>
Public Class clsFieldsReplace
    Inherits clsBaseVariable

    Public fieldname_old As String
    Public fieldname_data_old As String
    Public fieldname_old_value As String
    Public PCFile_old As String
    ''' <summary>
    ''' Use only 0 or 100, as the comment lists.
    ''' </summary>
    Public edittype_old As Integer 'textboxes – legacy vbasic type: 0; SPREADSHEET - legacy vbasic type: 100
    Public FieldLen_old As Long
    Public section As String
    Public changetype As String '“A” – Add, “U” – Update, “D” – Delete, “C” – Copy

End Class
