' Two stores for the optimization goal: the cell to optimize, the goal type, the target value, the
' statistic and its parameter. OptGoalInWorkbook forwards each property to the model's hidden
' sheet and creates that sheet with user defaults on first access through HiddenSheet().
' OptGoalInMemory keeps the values in fields. Both run the same base-class checks on the cell, the
' target value and the statistic parameter before storing, while the goal type and the statistic
' are stored without a check.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Microsoft.Office.Interop
Partial Public Class OptGoalInWorkbook
    Inherits OptGoal

    Sub New(p_Model As OptModelInWorkbook)
        MyBase.New(CType(p_Model, OptModelInWorkbook))
        m_ModelInWorkbook = p_Model
    End Sub

    Public Overrides Property CellToOptimize As Excel.Range
        Get
            Return m_ModelInWorkbook.HiddenSheet().Goal_CellToOptimize
        End Get
        Set(value As Excel.Range)
            ' Checking before the write means a rejected range never reaches the hidden sheet.
            CellToOptimize_Validate(value)
            m_ModelInWorkbook.HiddenSheet().Goal_CellToOptimize = value
        End Set
    End Property

    Public Overrides Property GoalType As OptimizerGoalType
        Get
            Return m_ModelInWorkbook.HiddenSheet().Goal_GoalType
        End Get
        Set(value As OptimizerGoalType)
            m_ModelInWorkbook.HiddenSheet().Goal_GoalType = value
        End Set
    End Property

    Public Overrides Property TargetValue As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet().Goal_TargetValue
        End Get
        Set(value As Double)
            ' A value that TargetValue_Validate rejects leaves the previous target on the sheet.
            TargetValue_Validate(value)
            m_ModelInWorkbook.HiddenSheet().Goal_TargetValue = value
        End Set
    End Property

    Public Overrides Property StatisticToOptimize As OptimizerStatistic
        Get
            Return m_ModelInWorkbook.HiddenSheet().Goal_StatisticToOptimize
        End Get
        Set(value As OptimizerStatistic)
            m_ModelInWorkbook.HiddenSheet().Goal_StatisticToOptimize = value
        End Set
    End Property

    Public Overrides Property StatisticParameter As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet().Goal_StatisticParameter
        End Get
        Set(value As Double)
            StatisticParameter_Validate(value)
            m_ModelInWorkbook.HiddenSheet().Goal_StatisticParameter = value
        End Set
    End Property
End Class
Partial Public Class OptGoalInMemory
    Inherits OptGoal

    Sub New(p_Model As OptModelInMemory)
        ' Beyond what the base constructor receives, no reference to the model is kept here; every
        ' value lives in this object's fields.
        MyBase.New(CType(p_Model, OptModelInMemory))
    End Sub

    Public Overrides Property CellToOptimize As Excel.Range
        Get
            Return m_CellToOptimize
        End Get
        Set(value As Excel.Range)
            CellToOptimize_Validate(value)
            ' The Range object itself is held, so this store points at the same cells the caller's
            ' reference does.
            m_CellToOptimize = value
        End Set
    End Property

    Public Overrides Property GoalType As OptimizerGoalType
        Get
            Return m_GoalType
        End Get
        Set(value As OptimizerGoalType)
            m_GoalType = value
        End Set
    End Property

    Public Overrides Property TargetValue As Double
        Get
            Return m_TargetValue
        End Get
        Set(value As Double)
            ' This is the same check the workbook setter uses, so both stores accept and reject
            ' the same target values.
            TargetValue_Validate(value)
            m_TargetValue = value
        End Set
    End Property

    Public Overrides Property StatisticToOptimize As OptimizerStatistic
        Get
            Return m_StatisticToOptimize
        End Get
        Set(value As OptimizerStatistic)
            m_StatisticToOptimize = value
        End Set
    End Property

    Public Overrides Property StatisticParameter As Double
        Get
            Return m_StatisticParameter
        End Get
        Set(value As Double)
            StatisticParameter_Validate(value)
            m_StatisticParameter = value
        End Set
    End Property

End Class
