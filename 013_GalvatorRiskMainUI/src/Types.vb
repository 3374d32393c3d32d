Imports System.ComponentModel
Imports DevExpress.Utils.Extensions
Imports Galvator.Risk.Main

''' <summary>
''' The Description attributes give the display text for each member.
''' </summary>
Public Enum WhatIfAnalysisSearchType
	<[Description]("Workbook")> Workbook ' : The search should span the whole model.
	<[Description]("Worksheet")> Worksheet ' : The search should span a worksheet, possibly multiple worksheets.
	<[Description]("Range")> Range ' : The search should span only a particular range (usually defined as a Excel defined name).
End Enum

''' <summary>
''' Called once per worksheet. The Boolean it returns decides whether that sheet is skipped.
''' </summary>
Public Delegate Function WhatIfAnalysisSearchRangeSkipSheetCallback(p_Worksheet As Microsoft.Office.Interop.Excel.Worksheet) As Boolean
