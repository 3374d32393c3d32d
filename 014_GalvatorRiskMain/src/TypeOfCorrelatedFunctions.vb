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
	''' <summary>
	''' Functions that sample a copula; the copula dialog offers no graph view for them.
	''' </summary>
	SamplingCopula
	BivariateAndMultivariate
End Enum
