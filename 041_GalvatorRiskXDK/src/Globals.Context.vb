Imports Galvator.Risk.Main

' The part of the Globals module that Globals.vb leaves out.
Partial Friend Module Globals

    ''' <summary>The running add-in's context, set by Library.Initialize from the application and dropped by Free.</summary>
    Public g_Context As RiskContext

End Module
