''' <summary>
''' Item heights ordered by size: None 0, third 1, half 2, full 3.
''' </summary>
Public Enum ReportItemHeight
	None
	ThirdHeight = 1
	HalfHeight = 2
	FullHeight = 3
End Enum
