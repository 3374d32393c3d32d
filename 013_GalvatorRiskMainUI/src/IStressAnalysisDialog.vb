' Stress analysis setup dialog. Input group events pass the group ByRef so a handler can create or
' change it, and UpdateCallout names a cell to monitor. ActionToPerform reports whether to save
' and exit, run the analysis or do nothing.
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports Microsoft.Office.Interop

Public Interface IStressAnalysisDialog
    Enum Action
      None
      SaveAndExit
      PerformAnalysis
    End Enum   '-- Action
	Event AddInputGroup(ByRef p_InputGroup As Risk.Main.StressAnalysisSetup.InputGroup)
	Event EditInputGroup (ByRef p_InputGroup As Risk.Main.StressAnalysisSetup.InputGroup)
	Event DisplayExcelRangeSelector(ByVal p_Args As DT.XLUtil.ExcelRangeSelectorEventArgs)
	Event UpdateCallout (ByVal p_CellToMonitor As Excel.Range)

    ReadOnly Property ActionToPerform() As Action
    Sub SetDialogState (ByVal p_Settings As Risk.Main.StressAnalysisSetup)
    Sub GetDialogState(ByRef p_Settings As Risk.Main.StressAnalysisSetup)
End Interface
