' Holds model state. The workbook model keeps a hidden sheet and a current in-memory model, and
' the in-memory model owns its parts, analysis type and results.
Option Strict On
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.XLUtil

Partial Public Class OptModelInWorkbook
    Inherits OptModel

    Private m_HiddenSheet As OptHiddenSheet

    Private m_CurrentOptimizationModel As OptModelInMemory

End Class

Partial Public Class OptModelInMemory
    Inherits OptModel

    ''' <summary>
    ''' Creates a fresh in-memory goal, optimization settings, adjustable cell groups, constraints
    ''' and results object, passing this model to each as its owner.
    ''' </summary>
    Private Sub SharedConstruction()
        m_Goal = New OptGoalInMemory(Me)
        m_Settings = New OptOptimizationSettingsInMemory(Me)
        m_AdjustableCellGroups = New OptAdjustableCellGroupsInMemory(Me)
        m_Constraints = New OptConstraintsInMemory(Me)
        m_Results = New OptResults(Me)
    End Sub

    ' Used for new models.

    ' Used for copies of models

    Private m_AnalysisType As OptimizerAnalysisType = OptimizerAnalysisType.Standard

    Private m_Results As OptResults
End Class
