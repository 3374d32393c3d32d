' Dialog editing a list of what-if search ranges; its range selector event also passes the current
' range.
Imports Microsoft.Office.Interop

Public Interface IWhatIfAnalysisSearchRangesDialog
	ReadOnly Property DialogConfiguration As WhatIfAnalysisSearchRangesDialogConfiguration
	Event DisplayExcelRangeSelector (ByVal p_Args As DT.XLUtil.ExcelRangeSelectorEventArgs, ByVal p_CurrentRange As Excel.Range)

	Sub SetDialogState (ByVal p_SearchRanges As IEnumerable(Of WhatIfAnalysisSearchRange))
	Sub GetDialogState (ByRef p_SearchRanges As IEnumerable(Of WhatIfAnalysisSearchRange))
End Interface
