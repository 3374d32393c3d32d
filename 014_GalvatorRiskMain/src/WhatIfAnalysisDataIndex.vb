''' <summary>For storing an address in the colDistributions collection.</summary>
Public Structure WhatIfAnalysisDataIndex
	''' <summary>Index of the variation in the whatif analysis object.</summary>
	Public IterationIndex As Integer
	''' <summary>Index of the input in the whatif analysis object.</summary>
	Public InputIndex As Integer
	''' <summary>Index of the simulation in the whatif analysis object.</summary>
	Public SimIndex As Integer
	''' <summary>Index of the step in the whatif analysis object.</summary>
	Public StepIndex As Integer
End Structure
