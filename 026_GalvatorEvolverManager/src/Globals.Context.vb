' The globals the files use but the Globals module (EvolverMain.vb) does not declare.
Partial Friend Module Globals

    ''' <summary>The add-in's context (licence, preferences, models), made in EvolverApplication.New.
    ''' A property, because the files read it both as g_Context and as g_Context().</summary>
    Public Property g_Context As Galvator.Evolver.Main.EvolverContext

    ''' <summary>The product's name in ribbon command names and messages.</summary>
    Public Const PRODUCTNAME As String = "Evolver"

End Module
