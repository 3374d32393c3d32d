' Abstract base that holds an optimization goal's settings behind five overridable properties,
' with shared validation helpers that derived setters can call. SetToDefaults_Factory and CopyFrom
' assign through those properties, so each derived class's setter logic runs for every value.
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core

''' <summary>This class exists to share settings between OptGoals of different goal types (namely, OptMaxSim against OptChanceConstraint),
''' each of which holds a member of this class type.</summary>
Public MustInherit Class OptGoal
    Private m_Model As OptModel

    Protected Sub New(ByVal p_Model As OptModel)
        m_Model = p_Model
    End Sub

    Protected ReadOnly Property Model As OptModel
        Get
            Return m_Model
        End Get
    End Property

    Public MustOverride Property CellToOptimize As Range
    Public MustOverride Property GoalType As OptimizerGoalType
    Public MustOverride Property TargetValue As Double
    Public MustOverride Property StatisticToOptimize As OptimizerStatistic
    Public MustOverride Property StatisticParameter As Double

    Protected Friend Sub CellToOptimize_Validate(ByVal value As Range)
        Dim p_CellToOptimize As Range = value
        If p_CellToOptimize Is Nothing Then Throw New ArgumentNullException("CellToOptimize")
        ' The workbook that owns the cell's worksheet is matched to the model workbook by name
        ' only.
        If CType(CType(p_CellToOptimize.Parent, Worksheet).Parent, Workbook).Name <> m_Model.ExcelWorkbook.Name Then Throw New ArgumentException("CellToOptimize must be in model workbook.")
        ' The count is read as CountLarge and converted to Integer before the single-cell check.
        If CInt(p_CellToOptimize.Cells.CountLarge) > 1 Then Throw New ArgumentException("range passed for CellToOptimize must be a single cell")
    End Sub

    Protected Friend Sub TargetValue_Validate(ByVal value As Double)
        ' NaN, in either .NET or VB6 form, passes unchecked. Any other value must lie within the
        ' VB6 infinity bounds.
        If Not (Double.IsNaN(value) OrElse DoubleUtil.IsVB6NaN(value)) Then
            If value < DoubleUtil.VB6NegativeInfinity Then Throw New ArgumentOutOfRangeException("TargetValue too small.")
            If value > DoubleUtil.VB6PositiveInfinity Then Throw New ArgumentOutOfRangeException("TargetValue too big.")
        End If
    End Sub

    Protected Friend Sub StatisticParameter_Validate(ByVal value As Double)
        If Not (Double.IsNaN(value) OrElse DoubleUtil.IsVB6NaN(value)) Then
            If value < DoubleUtil.VB6NegativeInfinity Then Throw New ArgumentOutOfRangeException("StatisticParameter too small.")
            If value > DoubleUtil.VB6PositiveInfinity Then Throw New ArgumentOutOfRangeException("StatisticParameter too big.")
        End If
    End Sub

    ''' <summary>
    ''' CellToOptimize is left unchanged; only the goal type, target, statistic and statistic
    ''' parameter get defaults.
    ''' </summary>
    Friend Sub SetToDefaults_Factory()
        GoalType = OptimizerGoalType.Maximize
        TargetValue = 0.0
        StatisticToOptimize = OptimizerStatistic.Mean
        StatisticParameter = 0.5
    End Sub

    Public Sub CopyFrom(ByVal p_Settings As OptGoal)
        With p_Settings
            CellToOptimize = .CellToOptimize
            GoalType = .GoalType
            TargetValue = .TargetValue
            StatisticToOptimize = .StatisticToOptimize
            StatisticParameter = .StatisticParameter
        End With
    End Sub
End Class
