Imports Galvator.DT.Graphing

''' <summary>
''' What a product's controller sees of the data viewer's single-graph window.
''' </summary>
Public Interface ISingleGraphWindow

    Event DisplayHelp()
    Event ChartInExcel(ByVal p_Graph As Graph)
    Event ApplyPreferencesToGraph(ByVal p_Graph As Graph)

End Interface
