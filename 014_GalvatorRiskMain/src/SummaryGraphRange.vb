''' <summary>
'''   Enumerates the types of ranges in the summary graph.
''' </summary>
Public Enum SummaryGraphRange
	''' <summary>
	''' Implicit values 0 to 7: percentile spans, MinMax, then standard deviations.
	''' </summary>
	P25P75
	P10P90
	P5P95
	P1P99
	MinMax
	SD1
	SD2
	SD3
End Enum
