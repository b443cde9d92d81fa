' Plain record pairing a file name with a date-time; no behavior.
Option Strict Off
Option Explicit On

Imports PBP2022.modGlobal
Imports System.Data.OleDb

Public Class clsFilesToZip

    Public FileName As String
    Public FileDateTime As Date

End Class
