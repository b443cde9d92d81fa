''This class holds information about data in the ProvData table

Public Class clsXMLDataRpt
    Inherits clsDataRpt

    ''' <summary>
    ''' Display and raw forms are kept apart; neither is derived from the other here.
    ''' </summary>
    Public ReptDisplayData As String
    Public ReptRawData As String

    Public FieldName As String
    Public FieldValues As String
    Public FieldData As String

End Class
