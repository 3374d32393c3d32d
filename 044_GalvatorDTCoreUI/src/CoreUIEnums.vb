''' <summary>
''' Enumerations for an about dialog's outcome, fill patterns, a side or none, and standard
''' drop-down buttons, each numbered from zero.
''' </summary>
Public Enum AboutDialogResult
	DialogClosed = 0
	DisplayLicenseManager = 1
End Enum

Public Enum FillPattern
	SolidFill = 0
	HorizontalLines = 1
	DiagonalLines = 2
	Transparent = 3
	CrossHatchHorizontal = 4
	CrossHatchDiagonal = 5
End Enum

Public Enum Side
	None = 0
	''' <summary>
	''' None is 0, so a Side field left unassigned reads as None rather than as a real side.
	''' </summary>
	Top = 1
	Left = 2
	Bottom = 3
	Right = 4
End Enum

Public Enum StandardDropDownButton
	Settings = 0
	Export = 1
End Enum
