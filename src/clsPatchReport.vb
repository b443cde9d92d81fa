'This class holds values for the PBP Patch Report.
'See Command Line Report Arguments section in the PBP ULM for details of use
Public Class clsPatchReport

    Public PBPVersion As String 'PBP user version
    Public PBPVersionDate As String 'date of build release
    Public PBPDictDate As String 'date of dictionary release
    Public PatchAppDate As String 'date and time of current tracker app release
    Public Target As String 'section/table/sub lineitem of concern
    ''' <summary>
    ''' Free text. Nothing here limits it to the four listed actions, so readers must check the
    ''' value.
    ''' </summary>
    Public Action As String 'Refresh Target, Unlock Target, Verify Target, Compare Target
    Public UserAction As String
    Public Tag1 As String 'any info about tag
    Public Tag2 As String 'any info about tag
    Public Tag3 As String 'any info about tag

End Class
