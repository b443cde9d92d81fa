' Holds a semicolon-separated selection string and exposes it in several forms: a list of selected
' IDs, a lookup of category IDs to titles, and a bitstring that marks which loaded categories are
' selected. DataList, ValueList, Lookup, BitString and ListType are each built on first read and
' then cached, so later changes to DataString do not rebuild them. Remove edits DataList and then
' calls ToString, which writes the joined list back into DataString. Compare and CompareSame walk
' BitString against another bitstring with the same layout and return 1-based positions.
Option Strict On

Public Class Picklist
    Inherits clsBaseVariable

    Private _dataString As String
    Private _dataList As List(Of String)
    Private _valueList As List(Of KeyValuePair(Of String, String))
    Private _lookup As Dictionary(Of String, String)
    Private _bitstring As String
    Private _listType As String

    Public Property DataString As String
        Get
            Return _dataString
        End Get
        Set(value As String)
            _dataString = value
        End Set
    End Property

    Public ReadOnly Property DataList As List(Of String)
        Get
            If (IsNothing(_dataList)) Then
                ' Split drops empty entries, so "A;;B;" gives A and B. DataString must be set
                ' before the first read.
                _dataList = New List(Of String)(_dataString.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries).ToList)
            End If
            Return _dataList
        End Get
    End Property

    Private ReadOnly Property ValueList As List(Of KeyValuePair(Of String, String))
        Get
            If (IsNothing(_valueList)) Then
                ' Loads the key/title pairs for fieldname. The order of this list fixes the bit
                ' positions that BitString uses.
                _valueList = New List(Of KeyValuePair(Of String, String))(CType(basPBPValidate.Load_Services_SubCat(fieldname, False), IEnumerable(Of KeyValuePair(Of String, String))))
            End If
            Return _valueList
        End Get
    End Property

    Public ReadOnly Property Lookup As Dictionary(Of String, String)
        Get
            If (IsNothing(_lookup)) Then
                ' If ValueList holds a duplicate key, ToDictionary throws.
                _lookup = ValueList.ToDictionary(Function(x) x.Key, Function(x) x.Value)
            End If
            Return _lookup
        End Get
    End Property

    Public ReadOnly Property BitString As String
        Get
            If (String.IsNullOrEmpty(_bitstring) AndAlso Not String.IsNullOrEmpty(DataString)) Then
                ' One character per loaded category, set to "1" at position i+1 when key i is
                ' selected. For example, keys K1, K2, K3 with DataString "K3;K1" give "101".
                _bitstring = New String("0"c, ValueList.Count)
                For i As Integer = 0 To _valueList.Count - 1
                    If (Contains(_valueList(i).Key)) Then
                        Mid(_bitstring, i + 1, 1) = "1"
                    End If
                Next
            ElseIf (String.IsNullOrEmpty(_bitstring) AndAlso String.IsNullOrEmpty(DataString)) Then
                ' With no selection the result is all zeros, with the same length as the loaded
                ' list.
                _bitstring = New String("0"c, ValueList.Count)
            End If
            Return _bitstring
        End Get
    End Property

    Public ReadOnly Property ListType As String
        Get
            If (String.IsNullOrEmpty(_listType)) Then
                ' The checks run in order and the first matching substring wins, so a name
                ' containing both "COPAY" and "LIMIT" gets "Copayment". If nothing matches,
                ' _listType stays empty and the checks run again on the next read.
                If (fieldname.Contains("MAXPLAN")) Then
                    _listType = "Maximum Plan Benefit Coverage"
                ElseIf (fieldname.Contains("MAXENR")) Then
                    _listType = "Maximum Enrollee Out-of-Pocket Cost"
                ElseIf (fieldname.Contains("COINS")) Then
                    _listType = "Coinsurance"
                ElseIf (fieldname.Contains("COPAY")) Then
                    _listType = "Copayment"
                ElseIf (fieldname.Contains("LIMIT")) Then
                    _listType = "Limit"
                ElseIf (fieldname.Contains("REF")) Then
                    _listType = "Referral"
                ElseIf (fieldname.Contains("AUTH")) Then
                    _listType = "Authorization"
                ElseIf (fieldname.Contains("WAIVER")) Then
                    _listType = "Waiver"
                ElseIf (fieldname.Contains("PAYAMT")) Then
                    _listType = "Payment Amount"
                End If
            End If
            Return _listType
        End Get
    End Property

    Public Function CatTitle(ByVal id As String) As String
        If (Lookup.ContainsKey(id)) Then
            Return Lookup(id)
        End If
        ' An unknown id gives an empty string rather than throwing.
        Return "" 'nothing here... maybe it's the wrong cat
    End Function

    Public Sub New(ByVal name As basAllVars.v)
        ' fieldname has to be set here because ValueList loads by it. The string constructor
        ' leaves fieldname as the base class leaves it.
        Me.fieldname = basAllVars.eVar(name)
        Me.DataString = basPBPValidate.GetValidateValue(name)
    End Sub

    Public Sub New(ByVal data As String)
        DataString = data
    End Sub

    Public Overrides Function ToString() As String
        ' With an empty list DataString is cleared.
        If (DataList Is Nothing OrElse DataList.Count = 0) Then
            DataString = ""
            Return ""
        End If
        ' Rebuilds the string from the list so that edits made through DataList reach DataString.
        Dim currentString As String = String.Join(";", DataList.ToArray)
        If (currentString <> DataString) Then
            DataString = currentString
            Return DataString
        Else
            Return DataString
        End If
    End Function

    Public Function Contains(ByVal lookFor As String) As Boolean
        If (DataList.Contains(lookFor)) Then Return True
        Return False
    End Function

    Public Function Contains(ByVal lookFor As basCategoryLookup.c) As Boolean
        Dim t As String = basCategoryLookup.ID(lookFor)
        If (DataList.Contains(t)) Then Return True
        Return False
    End Function

    Public Function Remove(ByVal removeThis As String) As Boolean
        If (Contains(removeThis)) Then
            DataList.Remove(removeThis)
            ' Called to write the shortened list back into DataString. A BitString that is already
            ' cached is not recomputed.
            ToString()
            Return True
        End If
        Return False
    End Function

    Public Function Compare(ByVal compareTo As String) As List(Of Integer)
        Dim result As List(Of Integer) = New List(Of Integer)
        If (Not String.IsNullOrEmpty(BitString)) Then
            For i As Integer = 0 To _bitstring.Length - 1
                ' compareTo is indexed at the same positions, so it needs at least as many
                ' characters as BitString. Finds positions unset here but set there: own "010"
                ' against "110" gives {1}.
                If (CStr(_bitstring(i)) = "0" And CStr(compareTo(i)) = "1") Then
                    result.Add(i + 1)
                End If
            Next
        End If
        Return result
    End Function

    Public Function CompareSame(ByVal compareTo As String) As List(Of Integer)
        Dim result As List(Of Integer) = New List(Of Integer)
        If (Not String.IsNullOrEmpty(BitString)) Then
            For i As Integer = 0 To _bitstring.Length - 1
                ' Finds positions set in both strings: own "011" against "110" gives {2}.
                If (CStr(_bitstring(i)) = "1" And CStr(compareTo(i)) = "1") Then
                    result.Add(i + 1)
                End If
            Next
        End If
        Return result
    End Function


End Class
