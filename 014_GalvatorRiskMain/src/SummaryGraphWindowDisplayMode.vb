''' <summary>
'''   Enumerates the types of display
''' </summary>
Public Enum SummaryGraphWindowDisplayMode
	''' <summary>
	''' Explicit values 0 to 2 fix each display mode's number.
	''' </summary>
	SummaryTrend = 0
	SummaryBoxPlot = 1
	SummaryLetterValue = 2
End Enum
