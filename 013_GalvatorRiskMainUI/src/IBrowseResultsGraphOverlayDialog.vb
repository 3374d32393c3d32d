Imports Galvator.Risk.Main

''' <summary>
''' Both state methods take the curve list ByRef, so an implementation may swap the caller's
''' list instead of editing it.
''' </summary>
Public Interface IBrowseResultsGraphOverlayDialog

#Region "Events"

    ''' <summary>
    ''' p_References is ByRef, so the handler can return a new list of references of the
    ''' requested type.
    ''' </summary>
    Event QueryModelReferences(p_Type As SimulatedResultReferenceType, ByRef p_References As List(Of SimulatedResultReference))

#End Region

    ''' <summary>
    ''' Initializes the state of the Browse Results Graph Overlay dialog
    ''' </summary>
    ''' <param name="p_CurveSources">List of SimulatedResultReferenceSpecifications</param>
    Sub SetDialogState(ByRef p_CurveSources As List(Of SimulatedResultReference))

    ''' <summary>
    ''' Returns the state of the Browse Results Graph Overlay dialog when closed
    ''' </summary>
    ''' <param name="p_CurveSources">Reference to existing list of SimulatedResultReferenceSpecifications</param>
    Sub GetDialogState(ByRef p_CurveSources As List(Of SimulatedResultReference))

End Interface
