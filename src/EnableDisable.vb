Module EnableDisable

    ''' <summary>
    ''' Fires the DISABLE, ENABLE and ENABLEGROUP rules of one item after it is saved. Fields that
    ''' become disabled lose their value, and the change cascades into their own rules. The controls
    ''' are refreshed by the caller afterwards.
    ''' </summary>
    Public Sub Enable_Disable_Item(ByVal item_name As String, ByRef Varcollection As Collection, ByVal Rulecollection As PublicDeclares.RuleCollection, ByVal Controlcollection As PublicDeclares.ControlCollection)
        Inference.FireItemDisableRules(item_name, Varcollection, Rulecollection, True, 1, True)
    End Sub

End Module
