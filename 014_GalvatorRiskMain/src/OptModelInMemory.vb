' An optimization model held entirely in memory. SharedConstruction gives it in-memory versions of
' the goal, settings, adjustable cell groups and constraints, and it also holds an OptResults and
' an OptEFRunInfo that stays Nothing until assigned. Both constructors set the analysis type to
' Standard before building those components, and the first one can also apply defaults of a chosen
' type.
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Partial Public Class OptModelInMemory
    Inherits OptModel
    Private m_EFRunInfo As OptEFRunInfo
    Sub New(p_Context As RiskContext, p_Workbook As Excel.Workbook, p_SetToDefaults As Boolean, _
                          Optional p_DefaultsType As OptimizerDefaultsType = OptimizerDefaultsType.User)
        MyBase.New(p_Context, p_Workbook)
        m_AnalysisType = OptimizerAnalysisType.Standard
        SharedConstruction(p_Context)
        If p_SetToDefaults Then
            SetToDefaults(p_DefaultsType)
        Else
            Throw New NotImplementedException
        End If
    End Sub
    ''' <summary>
    ''' Only the source model's context and workbook are taken here, and no defaults are applied.
    ''' </summary>
    Sub New(p_SourceModel As OptModelInWorkbook)
        MyBase.New(p_SourceModel.Context, p_SourceModel.ExcelWorkbook)
        m_AnalysisType = OptimizerAnalysisType.Standard
        SharedConstruction(p_SourceModel.Context)
    End Sub
    Private Sub SharedConstruction(p_Context As RiskContext)

        ' Each component receives Me so that it can reach this model.
        m_Goal = New OptGoalInMemory(Me)
        m_Settings = New OptOptimizationSettingsInMemory(Me)
        m_AdjustableCellGroups = New OptAdjustableCellGroupsInMemory(Me)
        m_Constraints = New OptConstraintsInMemory(Me)
        m_Results = New OptResults(Me)

    End Sub
    Overrides Property AnalysisType As OptimizerAnalysisType
        Get
            Return m_AnalysisType
        End Get
        Set(value As OptimizerAnalysisType)
            m_AnalysisType = value
        End Set
    End Property

    ReadOnly Property Results As OptResults
        Get
            Return m_Results
        End Get
    End Property
    Public Property EFRunInfo As OptEFRunInfo
        Get
            Return m_EFRunInfo
        End Get
        Set(value As OptEFRunInfo)
            m_EFRunInfo = value
        End Set
    End Property
End Class
