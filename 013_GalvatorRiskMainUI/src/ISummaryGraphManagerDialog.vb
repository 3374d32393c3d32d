' Dialog for summary graph curve sources; QueryModelReferences asks the host to fill, ByRef, the
' model references of a given type.
Imports Galvator.Risk.Main

Public Interface ISummaryGraphManagerDialog
	Event QueryModelReferences(ByVal p_Type As Risk.Main.SimulatedResultReferenceType, ByRef p_References As List(Of Risk.Main.SimulatedResultReference))

	Sub SetDialogState(ByRef p_CurveSources As List(Of SimulatedResultReference))
	Sub GetDialogState(ByRef p_CurveSources As List(Of SimulatedResultReference))
End Interface
