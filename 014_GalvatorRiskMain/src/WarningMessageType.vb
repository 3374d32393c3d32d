''' <summary>
'''   Warning message dialog options
''' </summary>
Public Enum WarningMessageType
	''' <summary>
	''' None is -1, outside the explicit 0 to 7 range used by the actual warning options.
	''' </summary>
	None = -1
	InputOutputMissing = 0
	SimulationMissing = 1
	TooManyOutputs = 2
	TooManyInputs = 3
	TooManyInputsOutputs = 4
	TemplatesNotAvailableDueToLicense = 5
	TemplatesNotAvailableDueToProtectedWorkbook = 6
	CalculationMethodNotSupportedWithLicense = 7
End Enum
