' Data holder for one data-entry screen: its names, title, flags, level, notes field, and the SQL,
' table and WHERE text used to load it.
Option Strict Off
Option Explicit On
Public Class clsScreens
    
    Public screenname As String

    Public title As String
    Public multiple As Boolean

    Public CustomDisplay As Boolean

    Public skipme As Boolean

    Public screenlevel As Integer

    Public group_screenname As String

    Public notes_fieldname As String


    Public id As String

    Public screensql As String

    Public tablename As String
    Public screensql2 As String
    Public where As String
End Class
