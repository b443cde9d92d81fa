''' <summary>
''' Chooses the data entry form to open: a new paint form when painted is True, otherwise a message
''' and Nothing.
''' </summary>
Module FormsCode
    Public Function SelectForm(ByVal painted As Boolean, ByVal screen_name As String) As frmdataentry

        Dim frm As Form = New Form
        If painted = True Then
            frm = New frmPaint()
        Else
            Dim fname As String = UCase(Trim(screen_name))

            MsgBox("No Form To Load!")
            frm = Nothing
        End If

        Return frm

    End Function
End Module
