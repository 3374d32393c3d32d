''' <summary>
'''   Enumerates the types of correlated functions
''' </summary>
Public Enum TypeOfCorrelatedFunctions
	''' <summary>
	''' Unspecified is 0, so an unset value reads as unspecified.
	''' </summary>
	Unspecified
	RegularDistribution
	TimeSeries
End Enum
