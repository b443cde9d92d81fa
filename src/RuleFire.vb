' Applies disable rules at screen load, then resets every variable's action_triggered flag.
Imports Excel = Microsoft.Office.Interop.Excel

Friend Module RuleFire

	Sub Run_Screen_Load_Rules(ByRef Varcollection As Collection, ByRef Rules As RuleCollection)
		FireAllDisableRules(Varcollection, Rules, True)

		Dim i As Integer
		' VB Collection indices start at 1.
		For i = 1 To Varcollection.Count
			Varcollection.Item(i).action_triggered = False
		Next i
	End Sub

End Module
