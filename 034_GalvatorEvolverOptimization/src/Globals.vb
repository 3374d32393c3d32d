''' <summary>
''' State shared across the optimization classes of this assembly.
''' </summary>
Friend Module Globals

    ''' <summary>
    ''' The run server of the optimization in progress: set by its constructor, cleared by cleanup.
    ''' </summary>
    Friend g_OptimizationRunServer As OptimizationRunServer

End Module
