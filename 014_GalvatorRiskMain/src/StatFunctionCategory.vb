''' <summary>
'''   Enumerates types of results categories for the three types of stats functions (result, six
'''   sigma, and theoretical).
''' </summary>
Public Enum StatFunctionCategory
	''' <summary>
	''' Implicit values 0 to 3; ResultsGraph is a fourth, beyond the three above.
	''' </summary>
	SimResult
	SixSigma
	Theoretical
	ResultsGraph
	SimulatedOptimizerStatistic
	NonEmbeddedRISK
End Enum
