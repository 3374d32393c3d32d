' Contract between the sensitivity analysis window and whatever drives it. The window raises
' events for user requests: filter, graph, report and settings dialogs, and changes of selected
' output, calculation method or focus. The driver sets selection and settings through the
' properties, and calls UpdateWindowState to refresh the view and GenerateReport to fill a report.
Imports Galvator.Risk.Main

Public Interface ISensitivityAnalysisWindow
	'	------------------------------------------------------------------------
	'	Public Items
	'	------------------------------------------------------------------------
	ReadOnly Property WindowConfiguration () as SensitivityAnalysisWindowConfiguration
	
	Property SelectedOutput () as SimulatedResult
	Property SensitivitySettings () As SensitivitySettings
	Property ShowScatterPlotMatrix () As Boolean
	''' <summary>
	''' Each focus property pairs with its Changed event below, which carries the new reference.
	''' </summary>
	Property FocusedInput() As SimulatedResultReference
	Property FocusedOutput() As SimulatedResultReference

	Event ActiveSimulationChanged (p_SimIndex as Integer)

	Event DisplayFilterDialog(p_SimResult As Main.SimulatedResult)
	Event DisplayDistributionGraph(p_DistributionDisplayFormat as Main.DistDisplayFormat, p_DistributionSecondaryOverlay as Main.DistSecondaryAxisOverlay, p_IsOverlay as Boolean)
	Event DisplaySensitivityGraph(p_SensitivityGraphType as Main.SensitivityGraphType, p_IsOverlay as Boolean)
	Event DisplayScenarioGraph(p_ScenarioIndex As Integer)
	Event GenerateReportRequested(p_ReportType as Galvator.DT.Reporting.ReportDestinationType)

	Event SelectedOutputChanged(p_SimResult As Main.SimulatedResult)	'	The selected sim is the sim whose sensitivity results are being reviewed	
	Event SelectedCalculationMethodChanged(p_CalculationMethod As Main.SensitivityTornadoFormat)	'	The method by which sensitivity value is calculate (Spearman's rank correlation, etc.)	
	Event ShowScatterPlotMatrixChecked(p_Checked As Boolean)
	Event DisplaySensitivitySettingsDialog()
	Event GraphDragStart()
	Event FocusedInputChanged(p_SimResultRef As SimulatedResultReference)
	Event FocusedOutputChanged(p_SimResultRef As SimulatedResultReference)


	Sub UpdateWindowState ()
	Sub GenerateReport (p_Report as DT.Reporting.Report)

End Interface        '--  ISensitivityAnalysisWindow
