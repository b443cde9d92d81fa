'This class holds paramaters from command line or another ULM program to send Plan Synch commands to PBP
Public Class clsPlanSynchArgs

    ''' <summary>
    ''' Starts as False unless a caller sets it.
    ''' </summary>
    Public DoACRVal As Boolean 'default to false value
End Class
