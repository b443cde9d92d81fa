' Plain record with no behavior: a qid string, six public Boolean fields and one date-time value.
Option Strict Off
Option Explicit On
Public Class clsBidUpload
    Public qid As String
    Public hasSB As Boolean
    Public hasMABPT As Boolean
    Public hasMSABPT As Boolean
    Public hasPDBPT As Boolean
    Public hasESRDSNPBPT As Boolean
    Public daytime As Date
    Public VBIDPlan As Boolean 'this is qid.Substring(2, 1) = "9"
End Class
