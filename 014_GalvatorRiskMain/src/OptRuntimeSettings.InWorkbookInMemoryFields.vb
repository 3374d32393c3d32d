' Declares runtime-settings state. The in-memory variant keeps the multi-CPU mode and count, plus
' stopping conditions that each pair an on/off flag with its limit values.
Option Strict On
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.XLUtil

Partial Public Class OptRuntimeSettingsInWorkbook
    Inherits OptRuntimeSettings

    Protected ReadOnly m_ModelInWorkbook As OptModelInWorkbook

End Class

Partial Public Class OptRuntimeSettingsInMemory
    Inherits OptRuntimeSettings

    Private m_MultiCPUMode As OptimizerMultiCPUMode

    Private m_MultiCPUCount As Integer
    Private m_SimulationsStopOnProjectedConvergence As Boolean

    Private m_TrialCountStoppingCondition As Boolean

    Private m_TrialCount As Double

    ''' <summary>
    ''' Time-span limit is stored as a number, with its unit kept separately in m_TimeSpanUnit.
    ''' </summary>
    Private m_TimeSpanStoppingCondition As Boolean

    Private m_TimeSpan As Double

    Private m_TimeSpanUnit As OptimizerTimeSpanUnit

    ''' <summary>
    ''' Progress stopping is described by three values: a maximum change, whether that change is a
    ''' percentage, and a trial count.
    ''' </summary>
    Private m_ProgressStoppingCondition As Boolean

    Private m_ProgressMaxChange As Double

    Private m_ProgressMaxChangeIsPercent As Boolean

    Private m_ProgressTrialCount As Double

    Private m_FormulaStoppingCondition As Boolean


    Private m_StopOnErrors As Boolean
End Class
