' A rule with its type, fired id and expressions, plus filters that decide whether it applies to a
' network, a Part D benefit type and a tier. network_Ok, bentype_Ok and tier_Ok each start as True
' and return False only when a filter rejects the input. The Pre_ICL_Tiers and Gap_Tiers setters
' turn their input into comma-wrapped tier lists that tier_Ok searches. Equation_Fixer and
' Variable_Fixer replace tier placeholders in expression text and show a message if any "@" is
' left.
Option Strict Off
Option Explicit On

Public Class clsRule

    Public rule_type As String
    Public fire_rule_id As String
    Public expressions As Collection

	Public PartD_bentype As String
	Public network_location As String
	Private _PreICLTiers As String
    Private _GapTiers As String
    Public Function network_Ok(ByVal selected_network As String) As Boolean
        network_Ok = True
        If network_location <> "" And selected_network <> "" Then
            ' network_location is a 1-based position into selected_network. For example, location
            ' "3" with "1101" reads "0", so the rule is rejected.
            If CDbl(Mid(selected_network, CInt(network_location), 1)) <> 1 Then
                network_Ok = False
            End If
        End If

    End Function

    Public Function bentype_Ok(ByVal selected_bentype As String) As Boolean
        bentype_Ok = True
        If PartD_bentype <> "" And selected_bentype <> "" Then
            ' This is a substring test, so PartD_bentype "ABC" accepts both "B" and "BC".
            If InStr(PartD_bentype, selected_bentype) = 0 Then
                bentype_Ok = False
            End If
        End If

    End Function
    Public Function tier_Ok(ByRef tier_sender As Boolean, ByRef tier_sender_id As Integer, ByVal key As String, ByVal tiernum As String, ByVal counter As Integer) As Boolean
        tier_Ok = True
        If tiernum = "" And Pre_ICL_Tiers = "" Then
            tier_Ok = True
        Else
            ' Only the last character of key is read as the tier, and the result goes back to the
            ' caller through the ByRef arguments. For example, key "X_3" with tiernum "2" fails.
            If IsNumeric(Mid(key, key.Length, 1)) Then
                tier_sender = True
                tier_sender_id = CInt(Val(Mid(key, key.Length, 1)))
                If tiernum <> "" AndAlso tier_sender_id > CDbl(tiernum) Then
                    tier_Ok = False
                End If
            End If
            Dim test_counter As Integer
            ' tier_sender is ByRef and may already be True on entry, in which case the passed
            ' tier_sender_id is used instead of counter.
            If tier_sender Then
                test_counter = tier_sender_id
            Else
                test_counter = counter
            End If
            ' Gap keys are checked against Gap_Tiers, except for the two named keys, which are
            ' exempt. All other keys are checked against Pre_ICL_Tiers.
            If InStr(key, "_GAP_") > 0 Then
                If (key = "MRX_ALT_GAP_COVG_YN" Or key = "MRX_ALT_GAP_COVG_TIER") Then

                ElseIf InStr(Gap_Tiers, test_counter.ToString) = 0 Then
                    tier_Ok = False
                End If
            Else
                ' The search is for the bare digits, so with Pre_ICL_Tiers ",1,,2," a counter of 2
                ' is found and 3 is not.
                If InStr(Pre_ICL_Tiers, test_counter.ToString) = 0 Then
                    tier_Ok = False
                End If
            End If
            ' Keys containing "_VB_" pass whatever the earlier checks decided.
            If key.Contains("_VB_") Then
                tier_Ok = True
            End If
        End If
    End Function
    Public Property Pre_ICL_Tiers As String
        Get
            Return _PreICLTiers
        End Get
        Set(value As String)
            Dim i_Tiers As Integer
            i_Tiers = CInt(Val(value))
            Dim i As Integer
            ' The setter appends rather than replaces, so each assignment adds to the list. "3"
            ' gives ",1,,2,,3,", and text that Val reads as 0 adds nothing.
            For i = 1 To i_Tiers
                _PreICLTiers += "," & i.ToString & ","
            Next
        End Set
    End Property

    Public Property Gap_Tiers As String
        Get
            Return _GapTiers
        End Get
        Set(value As String)
            ' Position 1 maps to tier 7 and position i above 1 maps to tier i-1, so "1010000"
            ' gives ",7,,2,".
            For i As Integer = 1 To value.Length
                If Mid(value, i, 1) = "1" Then
                    If i = 1 Then
                        _GapTiers += ",7,"
                    Else
                        _GapTiers += "," & i - 1 & ","
                    End If
                End If
            Next
        End Set
    End Property
    ''' <summary>
    ''' expression is ByRef, so the caller's string changes too. A placeholder at any position,
    ''' including position 1, is replaced.
    ''' </summary>
    Public Function Equation_Fixer(ByRef expression As String, ByVal token As String) As String

        If InStr(expression, "@TIERNUM") > 0 Then
            expression = expression.Replace("@TIERNUM", "_" & token)
        End If
        If InStr(expression, "@TIERID") > 0 Then
            expression = expression.Replace("@TIERID", token)
        End If
        If InStr(expression, "@TIERBTSTR") > 0 Then
            Dim s As String = Nothing
            ' Uses the same layout as Gap_Tiers, with the first character for tier 7 and character
            ' n+1 for tier n. Any other token leaves s as Nothing, and Replace then removes the
            ' placeholder.
            Select Case token
                Case "1"
                    s = "0100000"
                Case "2"
                    s = "0010000"
                Case "3"
                    s = "0001000"
                Case "4"
                    s = "0000100"
                Case "5"
                    s = "0000010"
                Case "6"
                    s = "0000001"
                Case "7"
                    s = "1000000"
            End Select
            expression = expression.Replace("@TIERBTSTR", s)
        End If
        ' A leftover "@" means a placeholder that none of the replacements above handled.
        If InStr(expression, "@") > 0 Then
            Share.MsgBox("Error Code: 88x09944f. Please report.")
        End If
        Equation_Fixer = expression
    End Function

    Public Function Variable_Fixer(ByVal tempactionvariable As String, ByVal token As Integer, ByVal tier_sender_id As Integer) As String
        'for functions of a single variable.

        If tier_sender_id = 0 Then
            ' A tier_sender_id of 0 means no tier came from the key, so the token is used instead:
            ' "COPAY@TIERNUM" with token 2 becomes "COPAY_2".
            Variable_Fixer = tempactionvariable.Replace("@TIERNUM", "_" & token)
        Else
            Variable_Fixer = tempactionvariable.Replace("@TIERNUM", "_" & tier_sender_id)
        End If

        If InStr(Variable_Fixer, "@") > 0 Then
            Share.MsgBox("Error Code: 88x03432f. Please report.")
        End If
    End Function

End Class
