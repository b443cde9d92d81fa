' Holds the data shapes used by validation code. VBIDCostShare pairs two basAllVars.v fields with
' a category ID, an optional string and a settable value. BASKETBEN groups string key/value pairs.
' DeductPicklistsValidation turns rows of four variables into ListPair entries. Each entry splits
' into an MC and an NMC TypePair, and its HasError sums their selection counts. HasError also sets
' ProblemList, so that field should be read only after HasError has run.
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Reflection

Module basValidateStructures
    Public Class VBIDCostShare
        Private _b19aField As basAllVars.v
        Public _partCField As basAllVars.v
        ''' <summary>
        ''' compstring defaults to Nothing, so fieldString stays Nothing when the caller omits it.
        ''' </summary>
        Public Sub New(b19field As basAllVars.v, cfield As basAllVars.v, catid As String, Optional compstring As String = Nothing)
            _b19aField = b19field
            _partCField = cfield
            Me.PartCCatID = catid
            Me.fieldString = compstring
        End Sub
        Public ReadOnly Property B19aField As String
            Get
                Return _b19aField.ToString
            End Get
        End Property
        Public ReadOnly Property PartCField As String
            Get
                ' A NoVar field is reported as "Not Applicable" instead of its enum name.
                If _partCField = basAllVars.v.NoVar Then
                    Return "Not Applicable"
                Else
                    Return _partCField.ToString
                End If
            End Get
        End Property
        Public PartCCatID As String
        Public fieldString As String
        Private _partCVal As String
        Public Property PartCVal As String
            Get
                Return _partCVal
            End Get
            Set(value As String)
                _partCVal = value
            End Set
        End Property
    End Class
    Public Structure BASKETBEN
        Public isActive As Boolean
        Public amoVar As KeyValuePair(Of String, String)
        Public maxPlanAmt As KeyValuePair(Of String, String)
        Public maxPlanPer As KeyValuePair(Of String, String)
        Public visitUnlim As KeyValuePair(Of String, String)
        Public visitLim As KeyValuePair(Of String, String)
        Public visitPer As KeyValuePair(Of String, String)
    End Structure
    Public Class DeductPicklistsValidation

        ''' <summary>
        ''' Holds one ListPair per input row, in the same order as varList.
        ''' </summary>
        Friend DedLists As List(Of ListPair)

        Public Sub New(varList As List(Of basAllVars.v()))
            DedLists = New List(Of ListPair)
            For Each row In varList
                DedLists.Add(New ListPair(row))
            Next
        End Sub
        Protected Friend Structure TypePair
            Public applyAll As basAllVars.v
            Public picklist As basAllVars.v
            ''' <summary>
            ''' An applyAll value of "1" counts as 2 whatever the picklist holds. Otherwise the
            ''' count is the number of non-empty ";"-separated entries, so "A;;B;" gives 2. A
            ''' missing or empty picklist gives 0.
            ''' </summary>
            Friend Function Count() As Integer
                Dim getApplyAll As String = basPBPValidate.GetValidateValue(applyAll)
                Dim getPickList As String = basPBPValidate.GetValidateValue(picklist)
                If getApplyAll = "1" Then
                    Return 2
                Else
                    If getPickList <> Nothing Then
                        Return getPickList.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries).Count
                    Else
                        Return 0
                    End If
                End If
            End Function
        End Structure

        Public Structure ListPair
            Friend ProblemList As basAllVars.v
            Public MCList As TypePair
            Public NMCList As TypePair

            ''' <summary>
            ''' Expects at least four variables, in the order MC applyAll, MC picklist, NMC
            ''' applyAll, NMC picklist. The second and fourth names must contain "CATS", otherwise
            ''' it throws.
            ''' </summary>
            Friend Sub New(ParamArray vars As basAllVars.v())
                If vars.Count < 4 OrElse
                    Not vars(1).ToString.Contains("CATS") OrElse
                    Not vars(3).ToString.Contains("CATS") Then
                    Throw New Exception("Deductible Picklist Validation Error ID: DPlV442x")
                End If
                MCList.applyAll = vars(0)
                MCList.picklist = vars(1)
                NMCList.applyAll = vars(2)
                NMCList.picklist = vars(3)
            End Sub

            ''' <summary>
            ''' Returns True only when MC and NMC together count exactly 1. For example, MC 0 plus
            ''' NMC "X" gives 1 and an error, while an MC applyAll of "1" counts 2 and never errors.
            ''' ProblemList is set on the instance this runs on.
            ''' </summary>
            Public Function HasError() As Boolean
                Dim mCCount As Integer = MCList.Count
                ProblemList = MCList.picklist
                Dim nMCCount As Integer = NMCList.Count
                If nMCCount > 0 Then
                    If mCCount = 0 Then
                        ' Only when MC has no selections is the NMC picklist the one to report.
                        ProblemList = NMCList.picklist
                    End If
                    mCCount = mCCount + nMCCount
                End If
                If mCCount = 1 Then
                    Return True
                Else
                    Return False
                End If
            End Function
        End Structure
    End Class
End Module
