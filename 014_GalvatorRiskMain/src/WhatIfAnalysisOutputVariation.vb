''' <summary>For storing info for output variations.</summary>
Public Structure WhatIfAnalysisOutputVariation
	''' <summary>Records the index of the variation.</summary>
	Public DataIndex As Integer
	''' <summary>Records the value.</summary>
	Public Value As Double
	''' <summary>Records the change in value.</summary>
	Public ChangeValue As Double
	''' <summary>Records the percent change in value.</summary>
	Public PercentChange As Double
End Structure
