''' <summary>
''' Filter dialog for one SimulatedResult, with an event asking to open the dialog of all filters.
''' </summary>
Public Interface ISingleFilterDialog
	Event DisplayAllFiltersDialog as DisplayAllFiltersDialogEventHandler
	
	Delegate Sub DisplayAllFiltersDialogEventHandler ()
	
	Sub SetDialogState (ByRef p_SimResult as Risk.Main.SimulatedResult)
	Sub GetDialogState (byref p_SimResult as Risk.Main.SimulatedResult)

End Interface
