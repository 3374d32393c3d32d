' Editor for stress input substitution functions that loads and returns an AnalysisInput array and
' can open the function wizard.
Imports Microsoft.Office.Interop

Public Interface IStressSubstitutionFunctionsDialog
	Event ShowFunctionWizard(ByVal p_Cell As Excel.Range, ByVal p_InitialFunction As String, p_CallbackSetNewFunction As Action(Of String))

	Sub SetDialogState (ByVal p_Settings() As Risk.Main.StressAnalysisSetup.AnalysisInput)
	Sub GetDialogState (ByRef p_Settings() As Risk.Main.StressAnalysisSetup.AnalysisInput)

End Interface
