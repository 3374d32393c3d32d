''' <summary>
''' Codes for table messages and progress text during copying, exporting, displaying, printing and
''' saving, numbered consecutively from zero, so an unassigned message reads as
''' NoAvailableInformation.
''' </summary>
Public Enum PalTableMessage
	NoAvailableInformation = 0
	MaxRowsToCopyExceeded = 1
	MaxColumnsToCopyExceeded = 2
	MaxRowsToExportExceeded = 3
	MaxColumnsToExportExceeded = 4
	MaxRowsToDisplayExceeded = 5
	MaxColumnsToDisplayExceeded = 6
	UnableToCopyCells = 7
	UnableToCopyMergedCells = 8
	GroupAndSortDisabled = 9
End Enum

Public Enum PalTableProgressText
	CopyingCells = 0
	ExportingTable = 1
	PreparingTableContents = 2
	PrintingTable = 3
	SavingTable = 4
	CompletingExcelExport = 5
End Enum
