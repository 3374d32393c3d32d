Imports Galvator.Risk.Main

''' <summary>
''' Members a summary graph window exposes: read-only properties for its graph control,
''' configuration and toggle states, a set of events, and UpdateWindowState.
''' </summary>
Public Interface ISummaryGraphWindow

	'------------------------------------------------------------------------
	'	Public Items
	'------------------------------------------------------------------------
	ReadOnly Property GraphControl () as DT.Graphing.GraphControl
	ReadOnly Property WindowConfiguration () as SummaryGraphWindowConfiguration
	ReadOnly Property ShowSimulationPath () As Boolean
	ReadOnly Property GraphAnimationIsOn() As Boolean

	''' <summary>
	''' GraphChanged and DisplayModeChanged both carry a SummaryGraphWindowDisplayMode.
	''' </summary>
	Event GraphChanged (p_DisplayModeOptions As SummaryGraphWindowDisplayMode)
	Event ActiveSimulationChanged (p_SimIndex as Integer)
	Event DisplayFilterDialog ()
	Event DisplayGraphFormattingOptions()
	Event ResetSettingsToDefaults()
	Event DisplayModeChanged(p_NewDisplayMode As SummaryGraphWindowDisplayMode)
	Event SwitchedShowSimulationPath()
	Event SwitchedGraphAnimation()
	Event GraphAnimationTick()
	''' <summary>
	''' p_Iteration is ByRef, so a handler can change the requested number. p_OnlyValidateNewNumber
	''' marks a check-only call.
	''' </summary>
	Event CurrentIterationChanged(ByRef p_Iteration As Integer, p_OnlyValidateNewNumber As Boolean)
	''' <summary>
	''' AddResults and ReplaceResults carry no arguments, so a handler must get any results it needs
	''' elsewhere.
	''' </summary>
	Event AddResults()
	Event ReplaceResults()
	Event DisplaySummaryGraphManager()
	Event CopyDataToClipboard()
	Event ExportDataToExcel()

	''' <summary>
	''' Takes no arguments, so an implementation refreshes from its own state.
	''' </summary>
	Sub UpdateWindowState ()

End Interface
