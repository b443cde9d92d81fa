'this class is for XML commandline calls
Public Class clsXMLReportArgs
    ''' <summary>
    ''' Both fields stay Nothing until the caller fills them.
    ''' </summary>
    Public SelectedQID As String 'qid for report
    Public OptionsSelected As Collection 'selected options
End Class
