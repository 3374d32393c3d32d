' Tracks the best objective value across optimization trials and reports when it has stopped
' changing enough. It keeps a ring buffer that compares each new value with the one recorded
' ProgressTrialCount calls earlier. The constructor sizes the buffer and fills it with NaN. The
' caller then passes one best value per call to
' PassCurrentBestValueAndTellIfInsufficientProgressMade, and Dispose drops the buffer. The file
' also defines a plain descriptor for an exportable statistic and a service that builds the
' localized list of these descriptors in statistical and sensitivity groups.
Imports System.Math
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

''' <summary>Class to chck the progress of optimization and signal when to end optimization</summary>
Partial Public Class OptProgressChecker
    ''' <summary>
    ''' Supplies the current optimization model, its results and the debug log used by the check
    ''' method.
    ''' </summary>
    Private m_Context As RiskContext

    ''' <summary>
    ''' When this is TargetValue, values are stored as their distance from m_TargetValue rather than
    ''' as raw values.
    ''' </summary>
    Private m_GoalType As OptimizerGoalType
    Private m_TargetValue As Double
    ''' <summary>
    ''' Window length: each value is compared with the one passed this many calls earlier; it is
    ''' held as a Double and converted with CInt wherever an array size is needed.
    ''' </summary>
    Private m_ProgressTrialCount As Double
    ''' <summary>
    ''' Threshold below which the change counts as insufficient progress; it is compared with the
    ''' change relative to the oldest value when the percent flag is set, and with the absolute
    ''' change otherwise.
    ''' </summary>
    Private m_ProgressMaxChange As Double
    Private m_ProgressMaxChangeIsPercent As Boolean
    ''' <summary>
    ''' Ring buffer of normalized values, with NaN in any slot not yet written.
    ''' </summary>
    Private m_BestValues() As Double
    ''' <summary>
    ''' Next slot to write; after each write and advance it addresses the oldest stored value.
    ''' </summary>
    Private m_ArrayPointer As Integer

    ''' <summary>Constructor for optimization progress checker</summary>
    ''' <param name="p_Context">The current risk context</param>
    ''' <param name="p_GoalType">The optimization goal type</param>
    ''' <param name="p_TargetValue">The optimization target value</param>
    ''' <param name="p_ProgressTrialCount">The number of time the change in best value has to be calculated</param>
    ''' <param name="p_ProgressMaxChange">The maximum allowable change in best value</param>
    ''' <param name="p_ProgressMaxChangeIsPercent">True if the max allowable change is precentage; false otherwise</param>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_GoalType As OptimizerGoalType, ByVal p_TargetValue As Double, ByVal p_ProgressTrialCount As Double, ByVal p_ProgressMaxChange As Double, ByVal p_ProgressMaxChangeIsPercent As Boolean)

        m_Context = p_Context
        m_GoalType = p_GoalType
        m_TargetValue = p_TargetValue
        m_ProgressTrialCount = p_ProgressTrialCount
        m_ProgressMaxChange = p_ProgressMaxChange
        m_ProgressMaxChangeIsPercent = p_ProgressMaxChangeIsPercent

        ' An upper bound of N gives N+1 slots, e.g. N=3 gives indices 0 to 3, so the slot the
        ' pointer lands on after a write holds the value from exactly N calls earlier.
        ReDim m_BestValues(CInt(m_ProgressTrialCount))

        ' NaN marks empty slots, and the check method skips the comparison while the oldest slot
        ' is NaN, so no stop is signaled before N+1 values have arrived.
        For i As Integer = 0 To CInt(p_ProgressTrialCount)
            m_BestValues(i) = Double.NaN
        Next

        m_ArrayPointer = 0

    End Sub

    ''' <summary>Releases the stored best values</summary>
    Public Sub Dispose()
        ' After this, the array access in the check method raises an error that its handler turns
        ' into False.
        m_BestValues = Nothing
    End Sub


    ''' <summary>Sends the best vaue to the function and checks if the process should continue</summary>
    ''' <param name="p_CurrentBestValue">The current best value</param>
    ''' <returns>True if the process is to be stopped</returns>
    Public Function PassCurrentBestValueAndTellIfInsufficientProgressMade _
            (ByVal p_CurrentBestValue As Double) As Boolean

        Dim currentNormalizedValue As Double
        Dim oldestNormalizedValue As Double
        Dim delta As Double
        Dim tempNumber As Double

        On Error GoTo PROC_ERR

        ' In an efficient frontier run, a NaN best value after more trials than the window length
        ' ends the run at once, without touching the buffer.
        If m_Context.OptRunInfo.CurrentOptModel.AnalysisType _
                = OptimizerAnalysisType.EfficientFrontier _
                AndAlso Double.IsNaN(p_CurrentBestValue) _
                AndAlso m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials > m_ProgressTrialCount Then
            PassCurrentBestValueAndTellIfInsufficientProgressMade = True
            Exit Function
        End If

        ' For target goals the distance is tracked, e.g. target 100 and best 97 store 3.
        If m_GoalType = OptimizerGoalType.TargetValue Then
            currentNormalizedValue = Abs(p_CurrentBestValue - m_TargetValue)
        Else
            currentNormalizedValue = p_CurrentBestValue
        End If

        ' With N=3, calls 1 to 3 write slots 0 to 2 and the pointer reaches slot 3, which is still
        ' NaN, so the run continues; call 4 writes slot 3 and the pointer wraps to 0, which holds
        ' call 1's value.
        m_BestValues(m_ArrayPointer) = currentNormalizedValue
        m_ArrayPointer = m_ArrayPointer + 1

        If m_ArrayPointer > m_ProgressTrialCount Then
            m_ArrayPointer = 0
        End If

        oldestNormalizedValue = m_BestValues(m_ArrayPointer)

        ' While either value is NaN the function returns its default False, so optimization
        ' continues.
        If Double.IsNaN(currentNormalizedValue) Or _
            Double.IsNaN(oldestNormalizedValue) Then
            Exit Function
        End If

        delta = Abs(currentNormalizedValue - oldestNormalizedValue)

        ' Relative change example: oldest 200 and current 198 give delta 2 and ratio 0.01, which
        ' signals a stop when m_ProgressMaxChange is above 0.01.
        If m_ProgressMaxChangeIsPercent Then
            tempNumber = Abs(oldestNormalizedValue)
            'if temp number is 0, then the only way to insure 
            'optimization will continue is if "delta" is 0
            If tempNumber = 0 Then
                PassCurrentBestValueAndTellIfInsufficientProgressMade = (delta = 0)
            Else
                PassCurrentBestValueAndTellIfInsufficientProgressMade = _
                    (delta / tempNumber) < m_ProgressMaxChange
            End If
        Else
            ' Absolute change example: oldest 10 and current 10.4 give delta 0.4, which stops when
            ' the threshold exceeds 0.4; otherwise the result stays False.
            If delta < m_ProgressMaxChange Then
                PassCurrentBestValueAndTellIfInsufficientProgressMade = True
            End If
        End If

' A successful run also falls through to this label; Err.Number is 0 then, so the computed result
' stands.
PROC_ERR:
        If Err.Number Then

            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText("Error in PassCurrentBestValueAndTellIfInsufficientProgressMade: " & _
                        Err.Description, False)
            End If

            ' On any error the run is told to continue.
            PassCurrentBestValueAndTellIfInsufficientProgressMade = False
        End If


    End Function
End Class

''' <summary>
''' Describes one statistic offered for custom export: its type id, display name, group label,
''' target label, and whether it takes extra options.
''' </summary>
Public Class CustomStatisticModel
    Public Property Id As RiskStatisticType
    Public Property Name As String
    Public Property Category As String
    Public Property Target As String
    Public Property HasOptions As Boolean = False

    Public Sub New(id As RiskStatisticType, name As String, category As String, target As String, Optional hasOptions As Boolean = False)
        Me.Id = id
        Me.Name = name
        Me.Category = category
        Me.Target = target
        Me.HasOptions = hasOptions
    End Sub
End Class

Public Class ExportStatisticsService
    ''' <summary>
    ''' Builds the descriptors in a fixed order: statistics, then percentiles, then sensitivity
    ''' entries.
    ''' </summary>
    Public Function GetCustomeStatisticFunctions(p_Localizer As Galvator.DT.CoreUI.FormLocalizer, p_Context As RiskContext) As List(Of CustomStatisticModel)
        Dim list = New List(Of CustomStatisticModel)
        ' This object is read only for its Statistic value, which becomes part of the
        ' change-in-output label.
        Dim sensitivitySettings = New SensitivitySettings(p_Context, False)

        Dim statisticGroup = p_Localizer.OtherText("GroupName_Statistical")
        Dim sensitivityGroup = p_Localizer.OtherText("GroupName_Sensitivity")
        Dim outputTarget = p_Localizer.OtherText("TargetName_Outputs")
        Dim inputsOutputsTarget = p_Localizer.OtherText("TargetName_InputsOutputs")

        ' Nine descriptive statistics, each named through the context's enum strings and applying
        ' to both inputs and outputs.
        list.AddRange({
            New CustomStatisticModel(RiskStatisticType.Min, p_Context.EnumString(DistributionStatistic.Minimum), statisticGroup, inputsOutputsTarget),
            New CustomStatisticModel(RiskStatisticType.Max, p_Context.EnumString(DistributionStatistic.Maximum), statisticGroup, inputsOutputsTarget),
            New CustomStatisticModel(RiskStatisticType.Mean, p_Context.EnumString(DistributionStatistic.Mean), statisticGroup, inputsOutputsTarget),
            New CustomStatisticModel(RiskStatisticType.Mode, p_Context.EnumString(DistributionStatistic.Mode), statisticGroup, inputsOutputsTarget),
            New CustomStatisticModel(RiskStatisticType.StdDev, p_Context.EnumString(DistributionStatistic.StdDeviation), statisticGroup, inputsOutputsTarget),
            New CustomStatisticModel(RiskStatisticType.Variance, p_Context.EnumString(DistributionStatistic.Variance), statisticGroup, inputsOutputsTarget),
            New CustomStatisticModel(RiskStatisticType.Kurtosis, p_Context.EnumString(DistributionStatistic.Kurtosis), statisticGroup, inputsOutputsTarget),
            New CustomStatisticModel(RiskStatisticType.Skewness, p_Context.EnumString(DistributionStatistic.Skewness), statisticGroup, inputsOutputsTarget),
            New CustomStatisticModel(RiskStatisticType.Range, p_Context.EnumString(DistributionStatistic.Range), statisticGroup, inputsOutputsTarget)}
            )

        ' Percentiles is the only entry created with HasOptions set to True.
        list.AddRange({
            New CustomStatisticModel(RiskStatisticType.Percentiles, p_Context.EnumString(DistributionStatistic.Percentile), statisticGroup, inputsOutputsTarget, True)}
            )

        ' Sensitivity entries apply to outputs only; the first entry's name joins its localized
        ' label, a colon and the current sensitivity statistic.
        list.AddRange({
            New CustomStatisticModel(RiskStatisticType.ChangeInOutStat, $"{p_Localizer.OtherText("Stat_ChangeinOutputStatistic")}: {sensitivitySettings.Statistic}", sensitivityGroup, outputTarget),
            New CustomStatisticModel(RiskStatisticType.RegressionCoefficients, p_Localizer.OtherText("Stat_RegressionCoefficients"), sensitivityGroup, outputTarget),
            New CustomStatisticModel(RiskStatisticType.RegressionMappedValues, p_Localizer.OtherText("Stat_RegressionMappedValues"), sensitivityGroup, outputTarget),
            New CustomStatisticModel(RiskStatisticType.CorrelationsCoefficients, p_Localizer.OtherText("Stat_CorrelationsCoefficients"), sensitivityGroup, outputTarget),
            New CustomStatisticModel(RiskStatisticType.ContributionToVariance, p_Localizer.OtherText("Stat_ContributiontoVariance"), sensitivityGroup, outputTarget)
        })

        Return list
    End Function
End Class
