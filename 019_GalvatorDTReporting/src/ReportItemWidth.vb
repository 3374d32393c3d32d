''' <summary>
''' Item widths ordered by size: None 0, HalfWidth 1, FullWidth 2.
''' </summary>
Public Enum ReportItemWidth
	None
	HalfWidth = 1
	FullWidth = 2
End Enum
