' Two plain public-field records with no behavior: report selection arguments, and one report row
' of identifiers and text.
Option Strict Off
Option Explicit On
Public Class clsDataReportArgs
    ''' <summary>
    ''' Declared without bounds, so it stays Nothing until a caller assigns or ReDims it.
    ''' </summary>
    Public prn_qids() As String
    Public SectsSelected As Collection
    Public SelectedBSubCats() As Boolean
    Public OptionsSelected As Collection
End Class

Public Class clsDataRpt

    Public Hnumber As String
    Public PlanID As String
    Public SegmentID As String
    Public ScreenID As Integer
    Public OrderID As Integer
    Public ReptHeadr As String
    Public ReptTitle As String
    Public ReptData As String

End Class
