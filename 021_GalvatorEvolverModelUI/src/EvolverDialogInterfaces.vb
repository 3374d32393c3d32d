' The members the Evolver's dialogs add to the shared dialog interfaces (compiled here from 013 under Galvator.Evolver.MainUI).
Namespace Global.Galvator.Evolver.MainUI

    Partial Public Interface IOptimizationConstraintDialog
        ''' <summary>Tells the user that the Excel formula entered for the constraint is not valid.</summary>
        Sub DisplayExcelFunctionDefinitionError(ByVal p_Exception As Exception)
    End Interface

End Namespace
