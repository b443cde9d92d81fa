'This class holds important PBP version and date information for the clsPBP class
'It is flexible and allows additional properties to be added at an upper level.
Public Class clsPBPConfig

    Public VersionID As String  '---> config.ini, default.defaultconfig == pbp_dict_2020.version
    Public VersionDate As String '---> config.ini, default.defaultconfig == pbp_dict_2020.date
    Public DictionaryDate As String '---> config.ini, dictionary == pbp_dict_2020.date
    Public PlansDate As String '---> config.ini, dictionary == pbp_dict_2020.date

    ''' <summary>
    ''' These defaults stay until set-up code overwrites them. The four fields above start as
    ''' Nothing.
    ''' </summary>
    Public SBVersion As String = "N/A" 'from set-up values --- not yet set
    Public SBDataVersion As String = "N/A" ' --- not yet set

    ''' <summary>
    ''' A fixed string, not read from the assembly version.
    ''' </summary>
    Public BuildNumber As String = "20.0.0.0" ' --- not yet set

End Class
