' Holds one error with its description, field, type, id, screen title and selection flag. toString
' joins all seven fields as name:value pairs separated by "|".
Option Strict Off
Option Explicit On

Public Class clserror
	Public description As String
	Public fieldname As String
	Public type As String
	Public id As String
	Public last_error_selected As Boolean
	Public screentitle As String
    Public errorstring As String

    Public Overrides Function toString() As String
        Return String.Format("description:{0}|fieldname:{1}|type:{2}|id:{3}|last_error_selected:{4}|screentitle:{5}|errorstring:{6}", _
                             description, fieldname, type, id, last_error_selected, screentitle, errorstring)
    End Function

End Class
