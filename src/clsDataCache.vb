' A nested cache in which each CacheLookup key maps to a tree of string-keyed dictionaries, and a
' chain of string keys walks down that tree. Add creates any missing intermediate dictionaries and
' stores the data under the last key, while Contains walks the same chain and reports whether it
' got through. Both shadow the base members, so they apply only when called through the
' clsDataCache type.
Imports System.Linq

Public Class clsDataCache
    Inherits Dictionary(Of CacheLookup, Dictionary(Of String, Object))

    Public Shadows Function Contains(ByVal parentKey As CacheLookup, ByVal ParamArray keys() As String) As Boolean
        Contains = False
        If Me IsNot Nothing Then
            If Me.ContainsKey(parentKey) Then
                Dim val As Object = Me.Item(parentKey)
                ' With no keys the loop never runs, so the result stays False.
                For Each k As String In keys
                    If TypeOf val Is IDictionary Then
                        ' val is typed Object, so ContainsKey and the indexer are resolved at run
                        ' time.
                        Dim x = val.ContainsKey(k)
                        If CBool(x) Then
                            val = val(k)
                            Contains = True
                        Else
                            Contains = False
                            Exit Function
                        End If
                    Else
                        ' If a non-dictionary value is reached before the keys run out, the
                        ' remaining keys are not checked. For example, keys ("a","b") where "a"
                        ' holds a string give True.
                        Contains = True 'if we've made it this far then we've reached the end and return true
                    End If
                Next
            End If
        Else
            Exit Function
        End If
    End Function

    Public Shadows Sub Add(ByVal data As Object, ByVal parentKey As CacheLookup, ByVal ParamArray keys() As String)
        If Me IsNot Nothing Then
            If Me.ContainsKey(parentKey) Then
                Dim dictA As Dictionary(Of String, Object) = Me.Item(parentKey)
                ' Every key except the last becomes a nested dictionary level.
                If keys.Count > 1 Then
                    For i As Integer = 0 To keys.Count - 2
                        If Not dictA.ContainsKey(keys(i)) Then
                            Dim dictB As New Dictionary(Of String, Object)
                            dictA.Add(keys(i), dictB)
                            dictA = dictA(keys(i))
                        Else 'if the key already exists do not try to add it again
                            dictA = dictA(keys(i))
                        End If
                    Next
                End If
                ' Dictionary.Add throws if the last key already exists, so a stored value is never
                ' overwritten. An empty key list makes Last throw.
                dictA.Add(keys.Last, data)

            Else 'new data
                Dim dictB As New Dictionary(Of String, Object)
                MyBase.Add(parentKey, dictB)
                ' Once the top-level entry exists, this recursion takes the existing-key branch
                ' above.
                Add(data, parentKey, keys)
            End If
        Else
            PublicDeclares.publicData = New clsDataCache
            Add(data, parentKey, keys)
        End If
    End Sub

End Class
