''' <summary>
''' Shared helpers for the user interface and for string handling. Message-box wrappers turn the
''' WinForms DialogResult into a MsgBoxResult and ignore any display error. String helpers repeat
''' characters, add a trailing backslash to paths, count and split on a delimiter, replace text
''' ignoring case, check numbers, and clean text. The split helpers first try String.Split and fall
''' back to a scan one character at a time if it throws. GetCleanString finds characters that change
''' when the text passes through the default encoding, maps them to replacements, and moves the
''' caller's caret to match.
''' </summary>
Public Module Share
    Public Sub FuOKMsgBox(ByVal prompt)
        On Error Resume Next
        MessageBox.Show(prompt, "Message", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Function FuOKCancelMsgBox(ByVal prompt) As MsgBoxResult
        On Error Resume Next
        Dim r = MessageBox.Show(prompt, "Message", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If r = Windows.Forms.DialogResult.OK Then
            ' Only an OK click gives Ok; closing the dialog gives Cancel.
            FuOKCancelMsgBox = MsgBoxResult.Ok
        Else
            FuOKCancelMsgBox = MsgBoxResult.Cancel
        End If
    End Function

    Public Sub MsgBox(ByVal prompt)
        On Error Resume Next
        MessageBox.Show(prompt, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Public Function MsgBoxYN(ByVal prompt) As MsgBoxResult
        On Error Resume Next
        Dim r = MessageBox.Show(prompt, "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        ' Any result other than No maps to Yes.
        If r = Windows.Forms.DialogResult.No Then
            MsgBoxYN = MsgBoxResult.No
        Else
            MsgBoxYN = MsgBoxResult.Yes
        End If
    End Function

    Public Function StringChars(ByVal number_of_characters As Integer, ByVal character As String) As String
        Dim ci As Integer
        StringChars = Nothing
        ' A zero or negative count skips the loop and returns Nothing; (3, "-") gives "---".
        For ci = 1 To number_of_characters
            StringChars = StringChars & character
        Next
    End Function

    Function QualifyPath(ByVal cDir As String) As String
        On Error GoTo chkend
        If cDir = "" Then Return Nothing
        ' Adds a backslash only when one is missing, so "C:\Data" and "C:\Data\" both become
        ' "C:\Data\".
        QualifyPath = cDir & IIf(Mid$(cDir, Len(cDir), 1) = "\", "", "\")
chkend:
    End Function

    Public Function CountFor(ByVal locstr As String, ByVal srchfor As String) As Integer
        Try
            ' The number of pieces minus one is the number of delimiters, so "a,b,c" with ","
            ' gives 2.
            Return locstr.Split(srchfor).Count - 1
        Catch
            Dim a As Integer
            Dim b As String
            Dim cnts As Integer = 0
            CountFor = 0
            ' In VB, Nothing compares equal to "", so empty input also returns 0.
            If locstr = Nothing Or srchfor = Nothing Then Exit Function
            For a = 1 To Len(locstr)
                b = Mid(locstr, a, 1)
                If b = srchfor Then cnts = cnts + 1
            Next
            CountFor = cnts
        End Try
    End Function

    Public Function ParseChar(ByVal LOCPARS As String, ByVal locnumb As Integer, ByVal matchchar As String) As String
        Try
            ' The index is zero-based, so ("a|b|c", 1, "|") gives "b". An index past the end
            ' throws and falls through to the scan below.
            Return LOCPARS.Split(matchchar)(locnumb)
        Catch
            Dim i As Integer, locparse As String
            Dim CNTS As Integer = 0
            Dim OUTSTR As String = Nothing
            ParseChar = Nothing
            If Len(Trim(LOCPARS)) > 0 Then
                For i = 1 To Len(Trim(LOCPARS))
                    locparse = Mid$(Trim(LOCPARS), i, 1)
                    If locparse = matchchar Then
                        CNTS = CNTS + 1
                        ' The scan returns a field only when a delimiter follows it, so the last
                        ' field or a missing one gives Nothing.
                        If CNTS = locnumb + 1 Then Return OUTSTR
                        OUTSTR = Nothing
                    Else
                        OUTSTR = OUTSTR + locparse
                    End If
                Next
                ParseChar = Nothing
            End If
        End Try
    End Function

    Public Function Replace_String_With(ByVal chstr As String, ByVal chfrom As String, ByVal chto As String) As String
        On Error GoTo finito
        Replace_String_With = chstr
        Dim regen As String = chstr
        Dim lf As Long
        Do While True
            ' Each pass finds the first match ignoring case and searches again from the start of
            ' the changed text.
            lf = InStr(UCase(regen), UCase(chfrom))
            If lf <= 0 Then Exit Do
            regen = Mid$(regen, 1, lf - 1) & chto & Mid$(regen, lf + Len(chfrom), Len(chstr))
            ' If the replacement contains the search text, rescanning would find the inserted text
            ' forever, so only one replacement is made; "a" to "aa" stops after one.
            If InStr(UCase(chto), UCase(chfrom)) > 0 Then Exit Do
        Loop
        Return regen
finito:
        Return chstr
    End Function

    Public Function IsCleanNumeric(ByVal strInput As String) As Boolean
        Dim blRtn As Boolean = True
        Dim nmb As Decimal

        ' Empty or whitespace-only input counts as numeric.
        If String.IsNullOrEmpty(strInput) Then Return blRtn

        If Trim$(strInput) = "" Then Return blRtn

        If Decimal.TryParse(strInput, nmb) = False Then Return False

        ' Rejects commas even when TryParse accepts them as group separators, as in "1,000".
        If strInput.Contains(",") Then Return False

        Return blRtn

    End Function

    Public Function GetCleanString(ByVal source As String, ByRef selectionStart As Integer, Optional ByVal strNewKeys As String = "", Optional ByVal strNewValues As String = "")

        Dim cleanSource As String = ""

        Dim e As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

        e = System.Text.Encoding.[Default]

        ' Encodes with the default encoding and reads the bytes back with a StreamReader; a
        ' character that comes back different marks a position to clean.
        Using ms As New System.IO.MemoryStream(e.GetBytes(source))
            ms.Position = 0
            Using sr As New System.IO.StreamReader(ms)
                cleanSource = sr.ReadToEnd()
            End Using
        End Using

        If source = cleanSource Then
            Return source
        End If

        Dim SelStart = selectionStart
        ' Keys and values are comma-separated lists paired by index, and the caller's lists
        ' override the settings.
        Dim Keys = (If(String.IsNullOrEmpty(strNewKeys), My.Settings.InvalidTextboxCharsKeys, strNewKeys)).Split(","c).ToList()
        Dim Values = (If(String.IsNullOrEmpty(strNewValues), My.Settings.InvalidTextboxCharsValues, strNewValues)).Split(","c).ToList()
        Dim mapping As New Dictionary(Of String, String)()

        For i As Integer = 0 To Keys.Count - 1
            ' A duplicate key, or fewer values than keys, throws here.
            mapping.Add(Keys(i), Values(i))
        Next

        Dim Dest As String = source
        Dim m = 0
        Dim n As Integer

        For i As Integer = 0 To source.Length - 1
            n = 0
            If source.Chars(i) <> cleanSource.Chars(i) Then
                Dim r As String
                If mapping.ContainsKey(source.Chars(i)) Then
                    r = mapping(source.Chars(i))
                    n = mapping(source.Chars(i)).Length - 1
                    ' m counts the extra length added by multi-character replacements, so i + m is
                    ' the position in Dest; a two-character replacement before a caret at 5 moves
                    ' the caret to 6.
                    If SelStart > i + m Then
                        SelStart = SelStart - 1 + mapping(source.Chars(i)).Length
                    End If
                Else
                    ' Changed characters with no mapping become "?".
                    r = "?"
                End If
                Dest = Dest.Substring(0, i + m) + r & Dest.Substring(i + 1 + m, Dest.Length - i - m - 1)
                m = m + n
            End If
        Next i

        selectionStart = SelStart
        ' Keeps the adjusted caret within 0 to Dest.Length.
        If selectionStart > Dest.Length Then
            selectionStart = Dest.Length
        End If
        If selectionStart < 0 Then
            selectionStart = 0
        End If

        Return Dest

    End Function

End Module
