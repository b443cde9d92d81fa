' Stores the trimmed benefit type in module state when screen set MRXSS000 loads, and leaves it
' unchanged for any other screen set.
Partial Module basPBPgroups

    Dim CurrentBenefitType As String

    Public Sub PBPScreenLoadCustom(varcollection As Collection, ScreensetName As String)
        Select Case ScreensetName
            Case "MRXSS000"
                ' Concatenating an empty string turns a Nothing result into an empty string before
                ' Trim.
                CurrentBenefitType = Trim(basInferenceOld.Equation_GetVar_Value(varcollection, "MRX_BENEFIT_TYPE", PublicDeclares.de_public.public_de_overridetable, PublicDeclares.de_public.public_de_qid, Nothing) & "")
        End Select
    End Sub


End Module
