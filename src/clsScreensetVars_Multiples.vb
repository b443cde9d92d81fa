' Pairs a group label name with its collection of multiple variables.
Option Strict Off
Option Explicit On

Public Class clsScreensetVars_Multiples

	Public group_label_name As String

    Public multiplevariables As Collection

End Class
