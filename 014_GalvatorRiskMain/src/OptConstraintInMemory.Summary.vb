Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI.Optimizer
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Optimizer
Imports O = Galvator.DT.Optimizer

''' <summary>An optimizer constraint</summary>
Partial Public Class OptConstraintInMemory
    Inherits OptConstraint

End Class
