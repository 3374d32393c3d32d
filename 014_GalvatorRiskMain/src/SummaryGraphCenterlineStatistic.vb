''' <summary>
'''   Enumerates types of centerline statistics for the summary graph.
''' </summary>
Public Enum SummaryGraphCenterlineStatistic
	''' <summary>
	'''   Statistic that describes or identifies the central point about which the data of a
	'''   distribution is centered.
	''' </summary>
	Mean
	''' <summary>
	'''   Median represents the middle point of a data set. It is the 50th percentile.
	''' </summary>
	Median
	''' <summary>
	'''   Mode is the most frequent in the data set. It is the value that appears most often in a distribution.
	''' </summary>
	Mode
End Enum
