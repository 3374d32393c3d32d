' Contract for the what-if analysis window covering several outputs. Its events report a changed
' simulation, a report request or a new selected output. The driver sets SelectedOutput and calls
' UpdateWindowState and GenerateReport.
Imports Galvator.Risk.Main

Public Interface IWhatIfAnalysisDataMultiWindow
	'	------------------------------------------------------------------------
	'	Public Items
	'	------------------------------------------------------------------------
	ReadOnly Property WindowConfiguration () as WhatIfAnalysisDataMultiWindowConfiguration
	
	Property SelectedOutput () as SimulatedOutput

	Event ActiveSimulationChanged (p_SimIndex as Integer)
	Event GenerateReportRequested (p_ReportType as Galvator.DT.Reporting.ReportDestinationType)
	Event SelectedOutputChanged (p_SimResult as SimulatedOutput)

	Sub UpdateWindowState ()
	Sub GenerateReport (p_Report as DT.Reporting.Report)

End Interface        '--  IWhatIfAnalysisDataMultiWindow
