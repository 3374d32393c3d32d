' Results view of a time series fit. UpdateWindow shows the setup, input and results, and
' BackToSettings tells whether to return to the settings.
Imports Galvator.Risk.Main

Public Interface ITSFittingResultsDialog
	ReadOnly Property BackToSettings() As Boolean
	Event DisplayExcelRangeSelector(ByVal p_Args As DT.XLUtil.ExcelRangeSelectorEventArgs)
	Event ChartInExcel(ByVal p_Graph As DT.Graphing.Graph)
	Event DisplayGraphFormattingOptions(p_GraphControl As DT.Graphing.GraphControl)

	Sub UpdateWindow(ByVal p_Setup As TSFittingSetup, ByVal p_Input As DT.TimeSeries.FitInput, ByVal p_Results As DT.TimeSeries.FitResults)
End Interface
