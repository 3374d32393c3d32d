' Contract for the what-if analysis data window, which tracks a focused result and a focused
' iteration. Each focus property and the iteration step mode has a matching Changed event. Other
' events report a changed simulation, changed default categories or ranges, and report requests.
Imports Galvator.Risk.Main

Public Interface IWhatIfAnalysisDataWindow

	'------------------------------------------------------------------------
	'	Public Items
	'------------------------------------------------------------------------
	ReadOnly Property WindowConfiguration () as WhatIfAnalysisDataWindowConfiguration

	Property FocusedResult () as SimulatedResultReference
	Property FocusedIteration () as Integer
	Property IterationStepModeEnabled () as Boolean

	Event ActiveSimulationChanged (p_SimIndex as Integer)
	Event FocusedResultChanged (p_SimResultRef as SimulatedResultReference)
	Event FocusedIterationChanged (p_Iteration as Integer)
	Event IterationStepModeChanged (p_IterationStepModeEnabled as Boolean)
	Event DefaultCategoriesOrRangesChanged (p_HeadingType as HeadingType)
	Event GenerateReportRequested (p_ReportType as Galvator.DT.Reporting.ReportDestinationType)

	Sub UpdateWindowState ()
	Sub GenerateReport (p_Report as DT.Reporting.Report)

End Interface
