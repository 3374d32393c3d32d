''' -----------------------------------------------------------------------------
''' <summary>
''' kind of scenario report
''' </summary>
''' -----------------------------------------------------------------------------
''' <summary>
''' None is implicitly 0, the default of an unset field.
''' </summary>
Public Enum ReportScenarioType
	None
	GreaterThan75P = 1
	LessThan25P = 2
	GreaterThan90P = 3
End Enum
