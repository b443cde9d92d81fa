Option Strict Off
Option Explicit On
''' <summary>
''' One line of change history, either a header or an event record.
''' </summary>
Public Class clsHistory
    Public sQID As String 'QID for history record
    Public sSection As String 'Section (F1, F2, F2B, etc.)
    Public bHeader As Boolean 'True - QID & Name header; False - history record
    Public sUserName As String 'User name
    ''' <summary>
    ''' This is text, not a Date, so any ordering is by string.
    ''' </summary>
    Public sDayTime As String 'Day & time
    Public sEvent As String 'Event
End Class
