' Dialog for one stress input group. Its events ask for a range selector, the substitution
' functions editor, or the function wizard, which returns its result through the given callback.
Imports Microsoft.Office.Interop

Public Interface IStressInputDialog
	Event DisplayExcelRangeSelector (ByVal p_Args As DT.XLUtil.ExcelRangeSelectorEventArgs)
	Event EditSubstitutionFunctions (ByRef p_Inputs() as Risk.Main.StressAnalysisSetup.AnalysisInput)
	Event ShowFunctionWizard(ByVal p_Cell As Excel.Range, ByVal p_InitialFunction As String, p_CallbackSetNewFunction As Action(Of String))

	Sub SetDialogState (ByVal p_Settings As Risk.Main.StressAnalysisSetup.InputGroup)
	Sub GetDialogState (ByRef p_Settings As Risk.Main.StressAnalysisSetup.InputGroup)

End Interface
