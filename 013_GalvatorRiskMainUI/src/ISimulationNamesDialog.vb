''' <summary>
''' Simulation names dialog that loads and saves SimulationNamesSettings, asks for an Excel range
''' selector through its event, and fills names from a range starting at p_StartIndex.
''' </summary>
Public Interface ISimulationNamesDialog
	ReadOnly Property DialogConfiguration as SimulationNamesDialogConfiguration
	Event DisplayExcelRangeSelector As DisplayExcelRangeSelectorEventHandler

	Delegate Sub DisplayExcelRangeSelectorEventHandler(p_Args as DT.XLUtil.ExcelRangeSelectorEventArgs)

	Sub SetDialogState (p_SimulationNamesSettings As SimulationNamesSettings)
	Sub GetDialogState (p_SimulationNamesSettings As SimulationNamesSettings)

	Sub LoadExcelRange(p_Range As Microsoft.Office.Interop.Excel.Range, Optional p_StartIndex As Integer = 0)

End Interface
