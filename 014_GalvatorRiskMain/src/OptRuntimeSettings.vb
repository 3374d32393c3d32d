' Defines the shared contract for optimizer run settings: stopping by trial count, elapsed time,
' lack of progress or a formula, plus error handling and multi-CPU options, with storage left to
' derived classes. The base keeps the model passed at construction, converts the time limit to
' milliseconds, copies settings between instances, and offers shared range checks that throw on
' bad values.
Imports Galvator.DT

Public MustInherit Class OptRuntimeSettings
    Protected m_Model As OptModel

    ''' <summary>
    ''' Only derived classes can construct; the model is set once here and exposed to them read-only
    ''' through Model.
    ''' </summary>
    Protected Sub New(p_Model As OptModel)
        m_Model = p_Model
    End Sub

    Protected ReadOnly Property Model As OptModel
        Get
            Return m_Model
        End Get
    End Property

    Public MustOverride Property SimulationsStopOnProjectedConvergence As Boolean

    Public MustOverride Property TrialCountStoppingCondition As Boolean
    Public MustOverride Property TrialCount As Double

    Public MustOverride Property TimeSpanStoppingCondition As Boolean
    Public MustOverride Property TimeSpan As Double
    Public MustOverride Property TimeSpanUnit As OptimizerTimeSpanUnit
    ''' <summary>
    ''' Scales TimeSpan by the selected unit, e.g. 2.5 with Minutes gives 150000; a unit outside
    ''' these three leaves the Select without a Return, so the Double default 0 comes back.
    ''' </summary>
    Public ReadOnly Property TimeSpanInMilliseconds As Double
        Get
            Select Case TimeSpanUnit
                Case OptimizerTimeSpanUnit.Seconds
                    Return TimeSpan * 1000
                Case OptimizerTimeSpanUnit.Minutes
                    Return TimeSpan * 60000
                Case OptimizerTimeSpanUnit.Hours
                    Return TimeSpan * 3600000
            End Select
        End Get
    End Property

    Public MustOverride Property ProgressStoppingCondition As Boolean
    Public MustOverride Property ProgressMaxChange As Double
    Public MustOverride Property ProgressMaxChangeIsPercent As Boolean
    Public MustOverride Property ProgressTrialCount As Double

    Public MustOverride Property FormulaStoppingCondition As Boolean
    Public MustOverride Property Formula As String
    Public MustOverride Property FormulaLocal As String

    Public MustOverride Property StopOnErrors As Boolean

    Public MustOverride Property MultiCPUMode As OptimizerMultiCPUMode
    Public MustOverride Property MultiCPUCount As Integer

    ''' <summary>
    ''' Assigns each overridable setting from the source through this instance's own property
    ''' implementations; the model is not copied, and a Nothing source fails on the first member
    ''' access. TimeSpan is assigned before TimeSpanUnit, so TimeSpanInMilliseconds reflects the
    ''' source only after both are set.
    ''' </summary>
    Public Sub CopyFrom(p_RuntimeSettings As OptRuntimeSettings)
        With p_RuntimeSettings
            SimulationsStopOnProjectedConvergence = .SimulationsStopOnProjectedConvergence
            TrialCountStoppingCondition = .TrialCountStoppingCondition
            TrialCount = .TrialCount
            TimeSpanStoppingCondition = .TimeSpanStoppingCondition
            TimeSpan = .TimeSpan
            TimeSpanUnit = .TimeSpanUnit
            ProgressStoppingCondition = .ProgressStoppingCondition
            ProgressMaxChange = .ProgressMaxChange
            ProgressMaxChangeIsPercent = .ProgressMaxChangeIsPercent
            ProgressTrialCount = .ProgressTrialCount
            FormulaStoppingCondition = .FormulaStoppingCondition
            Formula = .Formula
            FormulaLocal = .FormulaLocal
            StopOnErrors = .StopOnErrors
            MultiCPUMode = .MultiCPUMode
            MultiCPUCount = .MultiCPUCount
        End With
    End Sub

    ''' <summary>
    ''' Accepts -1 or any count of 2 or more; 0, 1 and other negatives throw
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Friend Shared Sub MultiCPUCount_Validate(p_Value As Integer)
        If p_Value <> -1 AndAlso p_Value < 2 Then Throw New ArgumentOutOfRangeException("MultiCPUCount")
    End Sub

    ''' <summary>
    ''' Checks run in order: below 1 fails first, then above Int32.MaxValue, then fractions, so 0.5
    ''' reports the range error while 3.5 reports the integer error; a passing value fits an
    ''' Integer.
    ''' </summary>
    Friend Shared Sub TrialCount_Validate(p_Value As Double)
        If p_Value < 1 Then Throw New ArgumentOutOfRangeException("p_Value", "TrialCount must be >= 1")
        If p_Value > Int32.MaxValue Then Throw New ArgumentOutOfRangeException("p_Value", "TrialCount too big")
        If p_Value <> Math.Round(p_Value, 0) Then Throw New ArgumentException("TrialCount must be an integer", "p_Value")
    End Sub

    ''' <summary>
    ''' Requires a strictly positive value no larger than Core.DoubleUtil.VB6PositiveInfinity; zero
    ''' and negatives throw.
    ''' </summary>
    Friend Shared Sub TimeSpan_Validate(p_Value As Double)
        If p_Value <= 0 Then Throw New ArgumentOutOfRangeException("p_Value", "TimeSpan must be > 0")
        If p_Value > Core.DoubleUtil.VB6PositiveInfinity Then Throw New ArgumentOutOfRangeException("p_Value", "TimeSpan too big")
    End Sub

    ''' <summary>
    ''' Same bounds as TimeSpan_Validate, so zero is rejected whether or not the change is a
    ''' percent.
    ''' </summary>
    Friend Shared Sub ProgressMaxChange_Validate(p_Value As Double)
        If p_Value <= 0 Then Throw New ArgumentOutOfRangeException("p_Value", "ProgressMaxChange must be > 0")
        If p_Value > Core.DoubleUtil.VB6PositiveInfinity Then Throw New ArgumentOutOfRangeException("p_Value", "ProgressMaxChange too big")
    End Sub

    ''' <summary>
    ''' Same three checks as TrialCount_Validate, e.g. 10 passes while 0 and 2.5 throw.
    ''' </summary>
    Friend Shared Sub ProgressTrialCount_Validate(p_Value As Double)
        If p_Value < 1 Then Throw New ArgumentOutOfRangeException("p_Value", "ProgressTrialCount must be positive")
        If p_Value > Int32.MaxValue Then Throw New ArgumentOutOfRangeException("p_Value", "ProgressTrialCount is too big")
        If p_Value <> Math.Round(p_Value, 0) Then Throw New ArgumentException("ProgressTrialCount must be an integer", "p_Value")
    End Sub

End Class
