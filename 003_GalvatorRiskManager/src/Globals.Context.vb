' Globals the files use but neither Globals file declares.
Partial Public Module Globals

    ''' <summary>The add-in's context (licence, preferences, results), made in RiskApplication.New.
    ''' A property, because the files read it both as g_Context and as g_Context().</summary>
    Public Property g_Context As Galvator.Risk.Main.RiskContext

    ''' <summary>The late-bound Risk object library (update checks, advanced-tools root object).</summary>
    Public g_RiskOL As Object

    ''' <summary>The last return value of a Dtools call made at shutdown.</summary>
    Public g_returnVal As Integer

End Module
