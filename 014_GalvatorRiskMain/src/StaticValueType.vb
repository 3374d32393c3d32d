''' <summary>
'''   Enumerates the types of statistics that the static value function (RISKSTATIC) can return.
''' </summary>
Public Enum StaticValueType
	''' <summary>
	''' Implicit values run 0 to 3; reordering members changes their numbers.
	''' </summary>
	CorrectedExpectedValue
	TrueExpectedValue
	Mode
	Percentile
	Min
	Max
	CurrentValue
	DefinedValue
	NoChange
	Median
End Enum
