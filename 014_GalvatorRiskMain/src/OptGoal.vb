Option Strict On
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Keeps the goal in the hidden sheet. Reading any property creates that sheet with user
''' defaults if it is missing.
''' </summary>
Public Class OptGoalInWorkbook
    Inherits OptGoal

    Sub New(ByVal p_Model As OptModelInWorkbook)
        MyBase.New(p_Model)
        m_ModelInWorkbook = p_Model
    End Sub

    Protected ReadOnly m_ModelInWorkbook As OptModelInWorkbook

    Public Overrides Property CellToOptimize As Range
        Get
            Return m_ModelInWorkbook.HiddenSheet.Goal_CellToOptimize
        End Get
        Set(value As Range)
            ' Validation runs before the write, so a range it rejects is never stored.
            CellToOptimize_Validate(value)
            m_ModelInWorkbook.HiddenSheet.Goal_CellToOptimize = value
        End Set
    End Property

    Public Overrides Property GoalType As OptimizerGoalType
        Get
            Return m_ModelInWorkbook.HiddenSheet.Goal_GoalType
        End Get
        Set(value As OptimizerGoalType)
            ' No validation here; any enum value, including one outside the named members, is
            ' stored as given.
            m_ModelInWorkbook.HiddenSheet.Goal_GoalType = value
        End Set
    End Property

    Public Overrides Property TargetValue As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet.Goal_TargetValue
        End Get
        Set(value As Double)
            TargetValue_Validate(value)
            m_ModelInWorkbook.HiddenSheet.Goal_TargetValue = value
        End Set
    End Property

    Public Overrides Property StatisticToOptimize As OptimizerStatistic
        Get
            Return m_ModelInWorkbook.HiddenSheet.Goal_StatisticToOptimize
        End Get
        Set(value As OptimizerStatistic)
            m_ModelInWorkbook.HiddenSheet.Goal_StatisticToOptimize = value
        End Set
    End Property

    Public Overrides Property StatisticParameter As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet.Goal_StatisticParameter
        End Get
        Set(value As Double)
            ' Validated before storing, like TargetValue. StatisticToOptimize is not checked
            ' against this parameter.
            StatisticParameter_Validate(value)
            m_ModelInWorkbook.HiddenSheet.Goal_StatisticParameter = value
        End Set
    End Property
End Class

''' <summary>
''' Keeps the goal in fields. Until it is assigned, CellToOptimize is Nothing, the numbers are 0
''' and the enums read their zero value.
''' </summary>
Public Class OptGoalInMemory
    Inherits OptGoal

    Sub New(ByVal p_Model As OptModelInMemory)
        MyBase.New(p_Model)
    End Sub

    ''' <summary>
    ''' Holds a reference to a live workbook range, not a copy of its address.
    ''' </summary>
    Private m_CellToOptimize As Range
    Public Overrides Property CellToOptimize As Range
        Get
            Return m_CellToOptimize
        End Get
        Set(value As Range)
            CellToOptimize_Validate(value)
            m_CellToOptimize = value
        End Set
    End Property

    Private m_GoalType As OptimizerGoalType
    Public Overrides Property GoalType As OptimizerGoalType
        Get
            Return m_GoalType
        End Get
        Set(value As OptimizerGoalType)
            m_GoalType = value
        End Set
    End Property

    Private m_TargetValue As Double
    Public Overrides Property TargetValue As Double
        Get
            Return m_TargetValue
        End Get
        Set(value As Double)
            TargetValue_Validate(value)
            m_TargetValue = value
        End Set
    End Property

    Private m_StatisticToOptimize As OptimizerStatistic
    Public Overrides Property StatisticToOptimize As OptimizerStatistic
        Get
            Return m_StatisticToOptimize
        End Get
        Set(value As OptimizerStatistic)
            m_StatisticToOptimize = value
        End Set
    End Property

    Private m_StatisticParameter As Double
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
