''' <summary>
'''   Enumerates when statistic functions are updated.
''' </summary>
Public Enum StatisticFunctionUpdating
	''' <summary>
	''' Explicit values, so reordering members keeps each one's number.
	''' </summary>
	EachIteration = 0
	EachSimulation = 1
End Enum
