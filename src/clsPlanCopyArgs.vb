'This class holds paramaters from command line or another ULM program to send Plan Copy commands to PBP
Public Class clsPlanCopyArgs

    'the selected sections
    Public SectsSelected As Collection
    'listing, listing, listing
    Public SectsAvailable As Collection
    'if the BCats are to be updated
    Public BCatsSelected As String 'empty string for no selections

    'FROM plan info
    Public FROMPlanOptions As Collection 'options enabled for this plan
    ''' <summary>
    ''' The collection fields start as Nothing; a caller must create each one before adding items.
    ''' </summary>
    Public FROMPlanInfo As clsPlan

    'TARGET plans for copy
    Public TOPlanSet As Collection 'set of selected TOPlan

    'copy user option setting
    Public KeepSourceUser As Boolean 'default is false
    ''' <summary>
    ''' Holds the user to keep when KeepSourceUser is True.
    ''' </summary>
    Public TargetUser As String 'to be retained, when keep = true

    'newly built TO plans for copy
    Public TOPlanInfo As clsPlan
End Class
