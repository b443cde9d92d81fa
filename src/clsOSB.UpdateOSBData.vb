' Removes one category token from a semicolon-delimited list and records the category's trimmed
' name in a growing warning array. It also maps a section code to an inclusive position range and
' the matching category tokens. Both methods return their results through ByRef parameters, so the
' caller's variables are changed in place.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data.OleDb
Imports Microsoft.Office
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.Data.SqlClient
Imports System.Math
Partial Public Class clsOSB


    ''' <summary>
    ''' inPosition indexes inlocwkb_cat_names, and that name is what gets recorded. inErrubound must
    ''' hold the current upper bound of inlocwarn_wkb_wkd, because it is used to size the array and
    ''' is then updated.
    ''' </summary>
    Public Function Update_OSB_Data(ByRef inlocData As String, ByRef inPosition As Integer, ByRef inErrubound As Integer, ByRef inlocwkb_cat_names() As String, ByRef inlocwarn_wkb_wkd() As String, ByRef inlocval As String) As Boolean
        Dim returnValue As Boolean = False
        Dim outlocdata As String
        outlocdata = ""
        Dim tmpval As System.Collections.Generic.List(Of String)
        ' The leading ";" lets the first token match, but the last token only matches if inlocData
        ' ends with ";". For example, "1a;1b;" with inlocval "1b" gives the split list
        ' ["1a","1b"], then ["1a"], and finally "1a;".
        If (";" & inlocData).Contains(";" & inlocval & ";") Then
            tmpval = inlocData.Split(New Char() {";"c}, System.StringSplitOptions.RemoveEmptyEntries).ToList
            ' IndexOf finds the first occurrence, so only one duplicate token is removed.
            tmpval.RemoveAt(tmpval.IndexOf(inlocval))
            outlocdata = Join(tmpval.ToArray, ";") & ";"
        End If
        ' Removing the only token yields ";" rather than "", so inlocData becomes ";". If no match
        ' was found, inlocData is left unchanged.
        If Not outlocdata = "" Then
            inlocData = outlocdata
        End If
        ' A bound of 0 is treated as an empty list. The array is recreated with slots 0 and 1, the
        ' name goes into slot 1, and slot 0 stays Nothing.
        If inErrubound = 0 Then
            ReDim inlocwarn_wkb_wkd(inErrubound + 1)
            inlocwarn_wkb_wkd(inErrubound + 1) = Trim(inlocwkb_cat_names(inPosition))
            inErrubound = UBound(inlocwarn_wkb_wkd)
        Else
            ' The name is appended only when FindCat returns False. ReDim Preserve keeps the
            ' existing entries and adds one slot.
            If Not FindCat(inlocwarn_wkb_wkd, inErrubound, inlocwkb_cat_names(inPosition)) Then
                ReDim Preserve inlocwarn_wkb_wkd(inErrubound + 1)
                inlocwarn_wkb_wkd(inErrubound + 1) = Trim(inlocwkb_cat_names(inPosition))
                inErrubound = UBound(inlocwarn_wkb_wkd)
            End If
        End If
        ' No path returns False.
        returnValue = True
        Return returnValue
    End Function


    ''' <summary>
    ''' The match is exact, including the surrounding semicolons. Begin and end are inclusive and
    ''' span as many positions as inCatval has tokens; for example, ";B3;" covers positions 4 to 7,
    ''' which is four tokens.
    ''' </summary>
    Public Sub GetBeginEndPositions(ByRef inwkb_section As String, ByRef inBegin As Integer, ByRef inEnd As Integer, ByRef inCatval As String)
        Select Case inwkb_section
            Case Is = ";B1;"
                inBegin = 1
                inEnd = 2
                inCatval = ";1a;1b;"
            Case Is = ";B2;"
                inBegin = 3
                inEnd = 3
                inCatval = ";2;"
            Case Is = ";B3;"
                inBegin = 4
                inEnd = 7
                inCatval = ";3-1;3-2;3-3;3-4;"
            Case Is = ";B4;"
                inBegin = 8
                inEnd = 10
                inCatval = ";4a;4b;4c;"
            Case Is = ";B5;"
                inBegin = 11
                inEnd = 11
                inCatval = ";5;"
            Case Is = ";B6;"
                inBegin = 12
                inEnd = 12
                inCatval = ";6;"
            Case Is = ";B7;"
                inBegin = 13
                inEnd = 23
                inCatval = ";7a;7b;7c;7d;7e;7f;7g;7h;7i;7j;7k;"
            Case Is = ";B8;"
                inBegin = 24
                inEnd = 25
                inCatval = ";8a;8b;"
            Case Is = ";B9;"
                inBegin = 26
                inEnd = 29
                inCatval = ";9a;9b;9c;9d;"
            Case Is = ";B10;"
                inBegin = 30
                inEnd = 31
                inCatval = ";10a;10b;"
            Case Is = ";B11;"
                inBegin = 32
                inEnd = 34
                inCatval = ";11a;11b;11c;"
            Case Is = ";B12;"
                inBegin = 35
                inEnd = 35
                inCatval = ";12;"
            Case Is = ";B13;"
                inBegin = 36
                inEnd = 42
                inCatval = ";13a;13b;13c;13d;13e;13f;13g;"
            Case Is = ";B14;"
                inBegin = 43
                inEnd = 47
                inCatval = ";14a;14b;14c;14d;14e;"
            Case Is = ";B15;"
                inBegin = 48
                inEnd = 48
                inCatval = ";15;"
            Case Is = ";B16;"
                inBegin = 49
                inEnd = 50
                inCatval = ";16a;16b;"
            Case Is = ";B17;"
                inBegin = 51
                inEnd = 52
                inCatval = ";17a;17b;"
            Case Is = ";B18;"
                inBegin = 53
                inEnd = 54
                inCatval = ";18a;18b;"
            Case Is = ";B20;"
                inBegin = 55
                inEnd = 55
                inCatval = ";20;"
            Case Is = ";CPOS;"
                inBegin = 56
                inEnd = 56
                inCatval = ";POS;"
            Case Is = ";CVT;"
                inBegin = 57
                inEnd = 57
                inCatval = ";VT;"
            ' Any other code, ";B19;" included, gets positions 1 to 54, which is the B1 to B18
            ' span, and the bare ";" as its token list.
            Case Else
                inBegin = 1
                inEnd = 54
                inCatval = ";"
        End Select
    End Sub

End Class
