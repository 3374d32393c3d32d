' Declares the state of the two engine-settings variants. The workbook variant keeps only a
' read-only link to its workbook model, while the in-memory variant stores the engine choice,
' genetic-algorithm rates, population size and an operator list.
Option Strict On

Partial Public Class OptEngineSettingsInWorkbook
    Inherits OptEngineSettings

    Protected ReadOnly m_ModelInWorkbook As OptModelInWorkbook

End Class

Partial Public Class OptEngineSettingsInMemory
    Inherits OptEngineSettings

    Private m_OptimizationEngine As OptimizerEngine

    Private m_GACrossoverRate As Double

    Private m_GAMutationRate As Double
    Private m_GAMutationRateIsAuto As Boolean

    Private m_GAPopulationSize As Integer

    Private ReadOnly m_Operators As List(Of OptimizerOperator)

End Class
