''' <summary>
''' Runs the SAVE rules that derive field values: at screen start, after one item, and on leaving
''' the screen, and pushes the changed fields into the controls.
''' </summary>
Module RunDerived

    ''' <summary>
    ''' After the data loads and before the screen-load rules: the rules filed under
    ''' DATA_ENTRY_START. A screen without such rules derives nothing.
    ''' </summary>
    Public Sub Run_Derived_Before_Entry(ByRef Varcollection As Collection, ByVal Rules As PublicDeclares.RuleCollection)
        Inference.FireItemSaveRules("DATA_ENTRY_START", Varcollection, Rules, 1, True, True)
    End Sub

    ''' <summary>
    ''' On leaving the screen every SAVE rule whose condition holds is applied.
    ''' </summary>
    Public Sub Run_Derived_After_Entry(ByRef Varcollection As Collection, ByVal Rules As PublicDeclares.RuleCollection)
        Inference.FireAllSaveRules(Varcollection, Rules)
    End Sub

    ''' <summary>
    ''' The item's own SAVE rules, then every field they marked action_triggered is reloaded into
    ''' its controls.
    ''' </summary>
    Public Sub Run_Derive_After_Item_Entry(ByVal item_name As String, ByRef Varcollection As Collection, ByVal Rulecollection As PublicDeclares.RuleCollection, ByVal Controlcollection As PublicDeclares.ControlCollection)
        Inference.FireItemSaveRules(item_name, Varcollection, Rulecollection, 1, True, True)
        FormProperties.Load_Changed_Items_Enable_Value_Properties(Varcollection, Controlcollection)
    End Sub

    ''' <summary>
    ''' After a valid entry: changed fields are reloaded and disabled fields are cleared on screen.
    ''' </summary>
    Public Sub Update_Controls_After_Item_Entry(ByVal item_name As String, ByRef Varcollection As Collection, ByVal Controlcollection As PublicDeclares.ControlCollection)
        FormProperties.Load_Changed_Items_Enable_Value_Properties(Varcollection, Controlcollection)
        FormProperties.Load_All_Disabled_Value_Properties(Varcollection, Controlcollection)
    End Sub

End Module
