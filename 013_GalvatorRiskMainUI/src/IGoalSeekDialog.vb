' Declares the goal seek dialog, which loads and returns a GoalSeekAnalysisSetup and reports
' through ActionToPerform which action was chosen.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main
Imports MSExcel = Microsoft.Office.Interop.Excel

Public Interface IGoalSeekDialog

#Region "Events"

    Event DisplayExcelRangeSelector(ByVal p_Args As DT.XLUtil.ExcelRangeSelectorEventArgs)

    Event UpdateCallout(ByVal p_GoalCell As MSExcel.Range)

#End Region

#Region "Properties"
    ''' <summary>
    ''' None is member 0, so an Action value that was never set defaults to None.
    ''' </summary>
    Enum Action
        None
        SaveAndExit
        PerformAnalysis
    End Enum
    ReadOnly Property ActionToPerform As Action
#End Region

#Region "Public Methods"
    Sub SetDialogState(ByVal p_Settings As GoalSeekAnalysisSetup)
    Sub GetDialogState(ByRef p_Settings As GoalSeekAnalysisSetup)
#End Region

End Interface
