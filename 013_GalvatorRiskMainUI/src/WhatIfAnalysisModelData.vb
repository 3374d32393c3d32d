''' <summary>
''' Totals of outputs, varied and auto-varied inputs, and recalculations for a what-if model.
''' </summary>
Public Structure WhatIfAnalysisModelData
	Public TotalOutputs As Integer
    Public TotalInputsToVary As Integer
    Public TotalInputsWithAutoVary As Integer
    Public TotalRecalcs As Integer
	Public TotalMultiRecalcs As Integer

End Structure
