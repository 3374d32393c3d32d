' Declares goal fields. The workbook variant links to its workbook model, and the in-memory
' variant stores the Excel cell to optimize, goal type, target value and statistic choice.
Option Strict On
Imports Microsoft.Office.Interop.Excel

Partial Public Class OptGoalInWorkbook
    Inherits OptGoal

    Protected ReadOnly m_ModelInWorkbook As OptModelInWorkbook

End Class

Partial Public Class OptGoalInMemory
    Inherits OptGoal

    Private m_CellToOptimize As Range

    Private m_GoalType As OptimizerGoalType

    Private m_TargetValue As Double

    Private m_StatisticToOptimize As DT.Core.OptimizerStatistic

    Private m_StatisticParameter As Double
End Class
