Option Strict Off
Option Explicit On
''' <summary>
''' One screen field definition. Some flags are Booleans and others are strings, so check each
''' member's type before comparing.
''' </summary>
Public Class clsFields
    Inherits clsBaseVariable

    ''' <summary>
    ''' This is a String, so compare it to "1" or "0", not to True.
    ''' </summary>
    Public Enabled As String '1 or 0
    Public HasEquation As Integer 'if there are no equations - the field is not in the array and 0; if there is at least one - 1
    Public HasEnableDisableAction As Integer
    Public HotKey As Boolean
    Public SkipRules As String '1 or 0
    Public ID As Integer
    Public MultChild As Boolean
    Public IsReadOnly As Boolean
    Public HasMandatoryORule As Boolean
    Public Rederive As String
    Public FieldTitle As String
    Public ScreenSetName As String 'for use with pcFile != Insured.pc
    Public ScreenName As String 'for use with pcFile != Insured.pc
    Public StepUpPCFile As String
    Public FieldLen As Long
    Public OldScreenName As String
    Public ExternalTable As String
    Public ExternalKey As String
    Public ExternalKeyValue As String
    Public PreventCopy As Boolean
    ''' <summary>
    ''' This is always stored as text, even for numeric fields.
    ''' </summary>
    Public value As String
    Public CopyThisField As String

    Public Is_OptSup_AMO_Field As Boolean

End Class
