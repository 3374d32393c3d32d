''' <summary>
''' None is 0, so an unset criterion reads as None. The values are explicit, so reordering
''' members does not change their stored numbers.
''' </summary>
Public Enum TextManagerComparisonCriteria
	None = 0
	Greater = 1
	Less = 2
	GreaterExcludingBounds = 3
	LessExcludingBounds = 4
End Enum

''' <summary>
''' Value to indicate how % is handled
''' </summary>
Public Enum TextManagerPercentSupport
	''' <summary>
	''' do not allow the % character (do not convert to a thousandth)
	''' </summary>
	DisallowPercent

	''' <summary>
	''' Require the % character
	''' If not present, display an error
	''' </summary>
	RequirePercent

	''' <summary>
	''' Allow the % character
	''' If not present, assume it is a percent (0.100 -> 0.001)
	''' </summary>
	AllowPercentDefaultPercent

	''' <summary>
	''' Allow the % character
	''' If not present, assume it is a non-percent (100 -> 100.000 &lt;&gt; 0.001)
	''' </summary>
	AllowPercentDefaultNonPercent
End Enum
