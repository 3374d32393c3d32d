' Tracks the progress of a running optimization for a watcher display by polling a population
' handle, a log file and shared channel values, and turning them into percentages, counts, times
' and status strings. The constructor stores the configuration, starts the initialization clock,
' builds number formatters and calls Update once. Callers then call Update repeatedly, and call
' StopInitiated when a stop is requested. Update locks the population, maps its run status to a
' progress mode and reads solutions from the log (or the current frontier point in
' efficient-frontier analysis). It then derives percent done and display text, in that order. Most
' properties return what the last Update stored, but the trial-count properties query the log on
' each read.
Imports Galvator.DT.Core
Imports Galvator.DT.Core.EvLib

Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main

Friend Class OptProgressInformation
  ''' <summary>
  ''' Filled only in the efficient-frontier branch of Update; in any other analysis type they stay
  ''' zero.
  ''' </summary>
  Private m_EFCurrentConstrainingValue As Double
  Private m_EFNumOptimizationUnderWay As Double

  ''' <summary>
  ''' Rewritten on every Update with that instance's call count, then replaced by the exception
  ''' message if the update fails.
  ''' </summary>
  Private m_DebugText As String

  ''' <summary>
  ''' Set from the population's run status in Update; StopInitiated sets StopPending, which lasts
  ''' only until an Update sees a status that maps to another mode.
  ''' </summary>
  Private m_ProgressMode As OptimizationProgressMode
  Private m_Configuration As OptWatcherConfiguration
  ''' <summary>
  ''' Milliseconds from Environment.TickCount at construction; CalculatePercentDone measures elapsed
  ''' initialization time against it.
  ''' </summary>
  Private m_TickCountAtInitializationStart As Long
  ''' <summary>
  ''' Starts at 0.1 and is multiplied by 0.95 on each Update made after the expected initialization
  ''' time, so the displayed progress creeps toward 100 without reaching it.
  ''' </summary>
  Private m_LastRemainingFraction As Double = 0.1
  Private m_ElapsedTime As System.TimeSpan
  Private m_TrialsUnderWay As Double
  ''' <summary>
  ''' A value of -1 means nothing has been read yet, so BestSolutionExists stays False until the log
  ''' or record counts supply a positive step.
  ''' </summary>
  Private m_ProgressStep As Integer = -1
  ''' <summary>
  ''' Population timer in milliseconds; it is the basis of both ElapsedRunTime and the time-based
  ''' percentage.
  ''' </summary>
  Private m_EVTimerValue As Integer
  Private m_NumberTrialsToDisplay As String
  Private m_RuntimeToDisplay As String
  Private m_PercentDone As Double

  Private m_ExtraLogData As ExtraLogDataType

  Private m_OptimizationSummary As String
  Private m_NumAdjustableCells As Integer
  Private m_NumGenesPerOrganism As Integer
  Private m_NumConstraints As Integer
  Private m_ExtraDataSize As Integer

  ''' <summary>
  ''' Until the original solution is read successfully, Update keeps retrying that read and never
  ''' fetches the last or best solutions.
  ''' </summary>
  Private m_OriginalValuesInitialized As Boolean

  Private m_OriginalValueWithoutPenalties As Double
  ''' <summary>
  ''' Starts as NaN, and so does m_LastValueWithPenalties; the status strings test the best value
  ''' for NaN to decide whether a best value can be shown.
  ''' </summary>
  Private m_OriginalValueWithPenalties As Double = Double.NaN
  Private m_OriginalConstraintArray1 As Double()
  Private m_OriginalConstraintArray2 As Double()
  Private m_OriginalConstraintArray3 As Double()
  Private m_OriginalAdjustableCellValues As Double()

  Private m_LastValueWithoutPenalties As Double
  Private m_LastValueWithPenalties As Double = Double.NaN
  Private m_LastConstraintArray1 As Double()
  Private m_LastConstraintArray2 As Double()
  Private m_LastConstraintArray3 As Double()
  Private m_LastAdjustableCellValues As Double()
  Private m_LastExtraData As ExtraLogDataType

  Private m_BestValueWithoutPenalties As Double = Double.NaN
  Private m_BestValueWithPenalties As Double = Double.NaN
  Private m_BestConstraintArray1 As Double()
  Private m_BestConstraintArray2 As Double()
  Private m_BestConstraintArray3 As Double()
  Private m_BestAdjustableCellValues As Double()
  Private m_BestExtraData As ExtraLogDataType
  Private m_BestTrialNumber As Integer = 0


  Private m_TargetFormatter As DT.XLUtil.OptimizationNumberFormatter
  Private m_AdjustableCellFormatter As DT.XLUtil.OptimizationNumberFormatter()
  ''' <summary>
  ''' Makes DefineValueFormatters build the formatters only once per instance.
  ''' </summary>
  Private m_FormattersDefined As Boolean

  Private m_ShowExcelRecalcuations As Galvator.Evolver.Main.OptimizerShowRecalculations

  ''' <summary>
  ''' Milliseconds of initialization after which the percentage stops growing linearly and switches
  ''' to slow creeping.
  ''' </summary>
  Private Const EXPECTED_INIT_TIME As Integer = 10000

  Private m_Context As Galvator.DT.Core.ProductContext

  Private m_AllTrialsGraphData As Double(,)
  Private m_LastTrialsGraphData As Double(,)
  Private m_VisitedTabs As New List(Of String)

  Private _EstimatedRunTime As System.TimeSpan
  Private _NumTrialsShown As Double

  Private _EFAllTrialsGraphDataArrays As List(Of Double(,))
  Private _EFGraphData As Double(,)

  Private _WatcherDisplayed As Boolean

  Public Sub New(ByVal p_Configuration As OptWatcherConfiguration)
    m_Configuration = p_Configuration

    ' Captured before the first Update so initialization progress is measured from construction.
    m_TickCountAtInitializationStart = System.Environment.TickCount
    m_OriginalValuesInitialized = False
    m_Context = g_ProductContext

    m_ShowExcelRecalcuations = p_Configuration.ShowExcelRecalcuations

    ' Formatters must exist before Update, because the status strings format values through them.
    DefineValueFormatters()

    ' Ensures every property holds a value as soon as the object is constructed.
    Update()
  End Sub

  Public Sub Update()
    ' A Static local in an instance method keeps one counter per instance; it exists only to tag
    ' the debug text.
    Static iter As Integer = 0

    Dim optNumber As Integer
    Dim originalTrialNumber As Integer
    Dim optCurrentTrialNumber As Integer

    iter += 1

    m_DebugText = $"Update = {iter}{vbCrLf}"

    Try
      ' The population stays locked for the whole read, so the run status, log reads and timer
      ' come from one consistent moment; the Finally block releases it even when a read throws.
      EvPopLock(g_ProductContext, m_Configuration.PopHandle)

      ' Any run status other than these four leaves the previous mode in place.
      Select Case EvPopGetRunStatus(g_ProductContext, m_Configuration.PopHandle)
        Case EvRunStatus.Initializing : m_ProgressMode = OptimizationProgressMode.Initializing

        Case EvRunStatus.Optimizing : m_ProgressMode = OptimizationProgressMode.Running

        Case EvRunStatus.Paused : m_ProgressMode = OptimizationProgressMode.Paused

        Case EvRunStatus.MarkToStop : m_ProgressMode = OptimizationProgressMode.Stopping
      End Select

      m_TrialsUnderWay = WatcherXLChannel_NumTrialUnderWay

      If m_Configuration.AnalysisType = OptimizerAnalysisType.Standard Then

        ' The original solution is read once; each later Update reads the last and best solutions
        ' instead.
        If Not m_OriginalValuesInitialized Then
          Dim originalExtraData As New ExtraLogDataType

          ' The problem with calling OptGetOptimizationResult is that it requires you to pass
          ' all arrays with the correct sizes.  Modified to now return the sizes.
          GetOptCounters(m_Context, m_Configuration.LogPath,
                                    m_NumAdjustableCells, m_NumGenesPerOrganism, m_NumConstraints,
                                    m_ExtraDataSize)

          ' optNumber and originalTrialNumber are discarded. m_EVTimerValue is replaced from the population
          ' below, and m_ProgressStep may be replaced from the record counts in
          ' DetermineDisplayableRuntimeVariables.
          m_OriginalValuesInitialized = GetOptimizationResult(m_Context, OptimizerWhichSolution.Original, m_Configuration.LogPath,
                                                              optNumber, m_ProgressStep, m_EVTimerValue,
                                                              m_OriginalValueWithoutPenalties,
                                                              m_OriginalValueWithPenalties,
                                                              originalTrialNumber,
                                                              m_OriginalConstraintArray1, m_OriginalConstraintArray2,
                                                              m_OriginalConstraintArray3,
                                                              m_OriginalAdjustableCellValues,
                                                              originalExtraData)

          ' Until the first Last read, the extra log data comes from the original solution.
          m_ExtraLogData = originalExtraData

        Else
          ' If downloaded while running or after paused
          GetOptimizationResult(m_Context, OptimizerWhichSolution.Last, m_Configuration.LogPath,
                                optNumber, m_ProgressStep, m_EVTimerValue,
                                m_LastValueWithoutPenalties,
                                m_LastValueWithPenalties,
                                optCurrentTrialNumber,
                                m_LastConstraintArray1,
                                m_LastConstraintArray2,
                                m_LastConstraintArray3,
                                m_LastAdjustableCellValues,
                                m_LastExtraData)


          ' Read after the last solution, so any counter values passed by reference end up holding
          ' what the best-solution read returned.
          GetOptimizationResult(m_Context, OptimizerWhichSolution.Best, m_Configuration.LogPath,
                                optNumber, m_ProgressStep, m_EVTimerValue,
                                m_BestValueWithoutPenalties,
                                m_BestValueWithPenalties,
                                m_BestTrialNumber,
                                m_BestConstraintArray1,
                                m_BestConstraintArray2,
                                m_BestConstraintArray3,
                                m_BestAdjustableCellValues,
                                m_BestExtraData)

          ' HasValidTrials reads m_LastExtraData, so it stays False until a Last read fills it.
          m_ExtraLogData = m_LastExtraData

        End If

      ElseIf m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
        m_EFCurrentConstrainingValue = WatcherXLChannel_EFCurrentConstrainingValue
        m_EFNumOptimizationUnderWay = WatcherXLChannel_EFNumOptimizationUnderWay
        ' CInt rounds the channel value to the nearest integer, with halves going to the even
        ' neighbour (2.5 gives 2), to pick the frontier point; that point's value becomes the best
        ' value, and its genes go into the last-solution array.
        m_BestValueWithPenalties = Log_EFGetFrontierSolution(m_Context, m_Configuration.LogPath, CInt(m_EFCurrentConstrainingValue),
                                                             m_ProgressStep, optNumber, m_LastAdjustableCellValues,
                                                             m_BestValueWithoutPenalties)
      End If

      ' The timer is read for every analysis type, after the log reads, so it replaces whatever
      ' value they may have written.
      m_EVTimerValue = EvPopGetTimerValue(g_ProductContext, m_Configuration.PopHandle)
      ' Converts milliseconds to a TimeSpan; for example, 90500 gives 1 minute 30.5 seconds.
      m_ElapsedTime = System.TimeSpan.FromSeconds(m_EVTimerValue / 1000.0)

      ' Must follow the mode and timer updates above, because the percentage is computed from
      ' both.
      m_PercentDone = CalculatePercentDone()

      DetermineDisplayableRuntimeVariables()
    Catch ex As Exception
      ' Any failure ends the update early, so the percentage and display text keep the values from
      ' the previous successful pass.
      m_DebugText = $"Exception = {ex.Message}"
    Finally
      EvPopUnlock(g_ProductContext, m_Configuration.PopHandle)
    End Try
  End Sub

  ''' <summary>
  ''' Setting StopPending first means the mode survives the following Update only if the population
  ''' reports a status that is not one of the four mapped cases.
  ''' </summary>
  Public Sub StopInitiated()
    m_ProgressMode = OptimizationProgressMode.StopPending
    Update()
  End Sub

  Public ReadOnly Property ProgressMode As OptimizationProgressMode
    Get
      Return m_ProgressMode
    End Get
  End Property

  Public ReadOnly Property PercentComplete As Double
    Get
      Return m_PercentDone
    End Get
  End Property

  Public ReadOnly Property ElapsedRunTime As System.TimeSpan
    Get
      Return m_ElapsedTime
    End Get
  End Property

  Public ReadOnly Property EstimatedRunTime As System.TimeSpan
    Get
      Return _EstimatedRunTime
    End Get
  End Property

  Public ReadOnly Property NumberTrialsToDisplay As String
    Get
      Return m_NumberTrialsToDisplay
    End Get
  End Property

  Public ReadOnly Property RuntimeToDisplay As String
    Get
      Return m_RuntimeToDisplay
    End Get
  End Property

  Public ReadOnly Property Runtime_TrialCount As Double
    Get
      Return m_Configuration.Runtime_TrialCount
    End Get
  End Property

  Public ReadOnly Property OriginalValueWithPenalties As Double
    Get
      Return m_OriginalValueWithPenalties
    End Get
  End Property

  Public ReadOnly Property BestValueWithPenalties As Double
    Get
      Return m_BestValueWithPenalties
    End Get
  End Property

  Public ReadOnly Property BestValueWithoutPenalties As Double
    Get
      Return m_BestValueWithoutPenalties
    End Get
  End Property

  Public ReadOnly Property OptimizationSummary As String
    Get
      Return m_OptimizationSummary
    End Get
  End Property

  Public ReadOnly Property OriginalAdjustableCellValues As Double()
    Get
      Return m_OriginalAdjustableCellValues
    End Get
  End Property

  Public ReadOnly Property BestAdjustableCellValues As Double()
    Get
      Return m_BestAdjustableCellValues
    End Get
  End Property

  Public ReadOnly Property LastAdjustableCellValues As Double()
    Get
      Return m_LastAdjustableCellValues
    End Get
  End Property

  Public ReadOnly Property LastTrial As Integer
    Get
      Return Log_GetTrialCount(m_Context, m_Configuration.LogPath)
    End Get
  End Property

  ''' <summary>
  ''' Comes from the shared channel rather than from m_BestTrialNumber, which Update fills from the
  ''' log; the summary and status strings use this channel value.
  ''' </summary>
  Public ReadOnly Property BestTrialNumber As Double
    Get
      Return WatcherXLChannel_BestTrialNumber
    End Get
  End Property

  Public ReadOnly Property LastValueWithPenalties As Double
    Get
      Return m_LastValueWithPenalties
    End Get
  End Property

  Public ReadOnly Property HasValidTrials As Boolean
    Get
      ' Counts valid trials from the last solution's extra data, not from the log.
      Return m_LastExtraData.ValidTrialCount > 0
    End Get
  End Property

  ' Changed so that this analysis window can handle the case where there are no trial solutions but we do have a base case
  '  m_ProgressStep reflects the step number for the best solution not trials.
  Public ReadOnly Property BestSolutionExists As Boolean
    Get
      ' Because the initial value is -1, this is False until a read or the record counts report a
      ' positive step.
      Return m_ProgressStep > 0
    End Get
  End Property

  Public ReadOnly Property NumValidTrials As Integer
    Get
      ' Each read queries the log, so comparing this with NumTrials costs two log calls.
      Return Log_GetValidTrialCount(m_Context, m_Configuration.LogPath)
    End Get
  End Property

  Public ReadOnly Property ProgressStep As Integer
    Get
      Return m_ProgressStep
    End Get
  End Property

  Friend ReadOnly Property TargetFormatter As DT.XLUtil.OptimizationNumberFormatter
    Get
      Return m_TargetFormatter
    End Get
  End Property

  Friend ReadOnly Property AdjustableCellFormatter As DT.XLUtil.OptimizationNumberFormatter()
    Get
      Return m_AdjustableCellFormatter
    End Get
  End Property

  Public ReadOnly Property BestStvDev() As Double
    Get
      Return m_BestExtraData.Stdev
    End Get
  End Property

  Friend Property AllTrialsGraphData As Double(,)
    Get
      Return m_AllTrialsGraphData
    End Get
    Set
      m_AllTrialsGraphData = Value
    End Set
  End Property

  Friend Property LastTrialsGraphData As Double(,)
    Get
      Return m_LastTrialsGraphData
    End Get
    Set
      m_LastTrialsGraphData = Value
    End Set
  End Property

  Friend Property NumTrialsShown As Double
    Get
      Return _NumTrialsShown
    End Get
    Set
      _NumTrialsShown = Value
    End Set
  End Property

  Public ReadOnly Property EFNumOptimizationUnderWay As Double
    Get
      Return m_EFNumOptimizationUnderWay
    End Get
  End Property

  Public ReadOnly Property EFCurrentConstrainingValue As Double
    Get
      Return m_EFCurrentConstrainingValue
    End Get
  End Property

  Public Property EFAllTrialsGraphDataArrays As List(Of Double(,))
    Get
      Return _EFAllTrialsGraphDataArrays
    End Get
    Set
      _EFAllTrialsGraphDataArrays = Value
    End Set
  End Property

  Public Property EFGraphData As Double(,)
    Get
      Return _EFGraphData
    End Get
    Set
      _EFGraphData = Value
    End Set
  End Property

  Public ReadOnly Property NumTrials As Integer
    Get
      Return Log_GetTrialCount(m_Context, m_Configuration.LogPath)
    End Get
  End Property

  Friend ReadOnly Property VisitedTabs As List(Of String)
    Get
      Return m_VisitedTabs
    End Get
  End Property

  Friend Property WatcherDisplayed As Boolean
    Get
      Return _WatcherDisplayed
    End Get
    Set
      _WatcherDisplayed = Value
    End Set
  End Property

  Public Property ShowExcelRecalculations As Galvator.Evolver.Main.OptimizerShowRecalculations
    Get
      Return m_ShowExcelRecalcuations
    End Get
    Set
      m_ShowExcelRecalcuations = Value
    End Set
  End Property

  ''' <summary>
  ''' Uses a time-based estimate while initializing, and afterwards takes the larger of the
  ''' trial-limit and time-limit percentages.
  ''' </summary>
  Private Function CalculatePercentDone() As Double
    Dim progress As Double = 0

    If m_ProgressMode = OptimizationProgressMode.Initializing Then
      ' If we are stopped prematurely, then the % done plus time to stop run will not equal 100.
      ' Rather than constantly have a small chunk of progress that might seem as if we are not
      ' progressing, we push the threshhold of not knowing when completion will occur out to the
      ' point that it will be rarely seen.

      Dim elapsedMilliSeconds As Long = System.Environment.TickCount - m_TickCountAtInitializationStart
      Dim estimatedInitializationTotalTime As Integer = EXPECTED_INIT_TIME

      ' For example, 5000 ms into initialization gives 0.9 × 0.5 × 100 = 45 percent; at 10000 ms
      ' it reaches 90.
      If elapsedMilliSeconds <= estimatedInitializationTotalTime Then
        ' Indicate a fraction (depending upon how long it has taken) of 90% done.  Note that if
        ' the multiplier is something other than 100, that we may not keep updating due to the
        ' lack of significant digits in the result.
        progress = 0.9 * (elapsedMilliSeconds / estimatedInitializationTotalTime) * 100

      Else
        ' For cases of large databases (some of the systems tend to read the whole database into
        ' RAM), we can exceed our estimated time by a long way.  In this case, we indicate slow
        ' progress but that we still haven't reached our goal.

        m_LastRemainingFraction *= 0.95

        ' On the first call past the estimate the fraction becomes 0.095, giving (0.9 + 0.005) ×
        ' 100 = 90.5; the next call gives about 90.98, and so on. The rate depends on how often
        ' Update is called, not on elapsed time.
        progress = (0.9 + (0.1 - m_LastRemainingFraction)) * 100

        ' The remaining fraction never reaches zero, so this cap is hit after about 45 late calls,
        ' once the fraction drops below 0.01.
        If progress > 99 Then
          progress = 99
        End If
      End If

    Else
      Dim trialPercentNumber As Double = 0
      Dim elapsedTimePercentNumber As Double = 0

      ' A limit of zero or less means that limit is not set; its percentage stays 0, and with no
      ' limits at all progress reads 0.
      If m_Configuration.Runtime_TrialCount > 0 Then
        trialPercentNumber = m_TrialsUnderWay / m_Configuration.Runtime_TrialCount * 100
      End If

      If m_Configuration.Runtime_Milliseconds > 0 Then
        elapsedTimePercentNumber = m_EVTimerValue / m_Configuration.Runtime_Milliseconds * 100
      End If

      ' Whichever limit is closer to being reached wins; for example, 50 of 200 trials (25) with
      ' 30 of 60 seconds (50) gives 50.
      progress = If(trialPercentNumber > elapsedTimePercentNumber, trialPercentNumber, elapsedTimePercentNumber)
    End If

    Return progress
  End Function

  ''' <summary>
  ''' Builds the trial and runtime display strings and the one-line summary. It also overwrites
  ''' m_ProgressStep from the log's record counts when those can be read.
  ''' </summary>
  Private Sub DetermineDisplayableRuntimeVariables()
    Dim optNumberTrialsUnderway As Double = 0

    If m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
      ' For efficient-frontier analysis the channel count is shown as it is, and the log record
      ' counts are not consulted.
      optNumberTrialsUnderway = WatcherXLChannel_NumTrialUnderWay

    Else
      Dim optTrialUnderway As Double = WatcherXLChannel_NumTrialUnderWay
      Dim valid As Integer
      Dim total As Integer

      ' Note that for all but the Efficient Frontier, the step number should be the number of validated trials.  We, for 
      ' consistency pull in both the number of trials reported by the optimizer but by luck (no error) the validated trial
      ' count.
      Dim retVal As Integer = EvLogGetRecordCountsWVB(g_ProductContext, m_Configuration.LogPath, valid, total)

      ' It is possible for the file to not exist when this program is run (problem reported because of a report where it 
      ' could not be opened).  We only want to modify the step number from before if we get a positive return with a solution.
      ' Otherwise, we should continue to show the same step number as before.  Interestingly, this problem was with an 
      ' Efficient Frontier problem.  Nonetheless, the status of the logging was incorrect when the optimizer exited with
      ' probably a license problem.
      If retVal <> StatusCode.StatusCode_Good Then
        ' On failure the error is logged, m_ProgressStep keeps its previous value and the
        ' displayed trial count falls back to zero.
        LogEvLibError(m_Context, System.Reflection.MethodBase.GetCurrentMethod().Name, "EvLogGetRecordCountsWVB", retVal, True)

      Else
        ' The valid-record count is what is displayed, while the total-record count becomes the
        ' progress step that drives BestSolutionExists.
        optNumberTrialsUnderway = valid
        m_ProgressStep = total
      End If
    End If

    m_NumberTrialsToDisplay = CStr(optNumberTrialsUnderway)

    ' When some trials are invalid, the plain count is replaced by a localized form that also
    ' carries the valid count, for example 40 shown with 38 valid.
    If NumValidTrials < NumTrials Then
      m_NumberTrialsToDisplay = GetWatcherLocalizedString("TrialProgressValid", CStr(optNumberTrialsUnderway), CStr(NumValidTrials))
    End If

    m_RuntimeToDisplay = OptUtilsGeneral.StandardTimeSpanText(m_ElapsedTime)

    ' Override what we will display based on what the configuration settings says (to show the user the limits
    ' that have been set).
    If m_Configuration.Runtime_TrialCount > 0 Then
      ' A configured trial limit takes priority over the valid-count form above, so the display
      ' shows the count against the limit instead.
      m_NumberTrialsToDisplay = GetWatcherLocalizedString("TrialProgress", CStr(optNumberTrialsUnderway), CStr(m_Configuration.Runtime_TrialCount))
    End If

    If m_Configuration.Runtime_Milliseconds > 0 Then
      ' A configured time limit makes the runtime read as elapsed time of the limit, both
      ' formatted by the same helper.
      m_RuntimeToDisplay = GetWatcherLocalizedString("ElapsedTimeOf", OptUtilsGeneral.StandardTimeSpanText(m_ElapsedTime), OptUtilsGeneral.StandardTimeSpanText(TimeSpan.FromMilliseconds(m_Configuration.Runtime_Milliseconds)))
    End If

    Dim summary As New System.Text.StringBuilder

    ' The elapsed time is passed as an already formatted string, so the summary shows that text
    ' after the word Time.
    summary.Append(String.Format("Best={0} (Trial #{1}) Original={2} Trials={3} Time{4:hhmmss}",
                                 m_BestValueWithPenalties,
                                 BestTrialNumber,
                                 m_OriginalValueWithPenalties,
                                 optNumberTrialsUnderway,
                                 OptUtilsGeneral.StandardTimeSpanText(m_ElapsedTime)))

    m_OptimizationSummary = summary.ToString
  End Sub

  ' Refactored code here so we don't need to act on the status string elsewhere.  We also
  '  can associate a specific name to the string construction methods so that debugging is easier.
  Friend Function GetStatusString() As String
    Dim statusText As String

    ' Efficient-frontier analysis takes priority over constraint-solver mode; only other analysis
    ' types check that flag.
    If m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
      statusText = GetStatusString_EfficientFrontier()

    Else
      If m_Configuration.ConstraintSolverMode Then
        statusText = GetStatusString_ConstraintSolver()

      Else
        statusText = GetStatusString_RegularMode()
      End If
    End If

    Return statusText
  End Function

  Private Function GetStatusString_EfficientFrontier() As String
    ' On any error, control jumps to the label and the function returns whatever its name was
    ' assigned, which is Nothing if the error came before the final assignment.
    On Error GoTo errorHandler

    Dim trialText As String

    ' Both counts query the log, so a trial logged between the two calls can make them differ
    ' briefly.
    If NumTrials = NumValidTrials Then
      trialText = GetWatcherLocalizedString("StatusLabel_Trials", CStr(NumTrials))

    Else
      trialText = GetWatcherLocalizedString("StatusLabel_TrialsValid", CStr(NumTrials), CStr(NumValidTrials))
    End If

    Dim runtimeText As String = GetWatcherLocalizedString("StatusLabel_Time", OptUtilsGeneral.StandardTimeSpanText(m_ElapsedTime))

    GetStatusString_EfficientFrontier = $"{trialText} {runtimeText}"


errorHandler:
  End Function

  ''' <summary>
  ''' Unlike the regular form, this lists the hard-constraint count first, shows valid trials only
  ''' and formats objective values with the constraint-solver helper rather than the target
  ''' formatter. Errors are handled through the label in the same way as in the other status
  ''' builders.
  ''' </summary>
  Private Function GetStatusString_ConstraintSolver() As String
    On Error GoTo ErrorHandler

    ' The count is the number of entries in the configuration's hard-constraint description list.
    Dim constraintText As String = GetWatcherLocalizedString("StatusLabel_Constraints",
                                                             CStr(m_Configuration.ConstraintSolver_HardConstraintsDescription.Count))

    Dim runtimeText As String = GetWatcherLocalizedString("StatusLabel_Time",
                                                          OptUtilsGeneral.StandardTimeSpanText(m_ElapsedTime))

    Dim trialsText As String = GetWatcherLocalizedString("StatusLabel_Trials",
                                                         CStr(NumValidTrials))

    Dim bestText As String

    ' A NaN best value selects the label that takes no trial number.
    If Double.IsNaN(BestValueWithPenalties) Then
      bestText = GetWatcherLocalizedString("StatusLabel_BestNA",
                                           Utilities.ConstraintSolver_ObjFuncValToDisplayString(BestValueWithPenalties, True))
    Else
      bestText = GetWatcherLocalizedString("StatusLabel_BestValue",
                                           Utilities.ConstraintSolver_ObjFuncValToDisplayString(BestValueWithPenalties, True),
                                           CStr(BestTrialNumber))
    End If

    Dim originalText As String = GetWatcherLocalizedString("StatusLabel_Original",
                                                           Utilities.ConstraintSolver_ObjFuncValToDisplayString(OriginalValueWithPenalties, True))

    ' Parts are separated by four spaces, whereas the other two forms use single spaces.
    GetStatusString_ConstraintSolver = $"{constraintText}    {bestText}    {originalText}    {trialsText}    {runtimeText}"


ErrorHandler:
  End Function

  ''' <summary>
  ''' Builds best, original, trial and time parts in that order, with the trial wording depending on
  ''' whether every trial was valid.
  ''' </summary>
  Private Function GetStatusString_RegularMode() As String
    On Error GoTo ErrorHandler

    Dim runtimeText As String = GetWatcherLocalizedString("StatusLabel_Time", OptUtilsGeneral.StandardTimeSpanText(m_ElapsedTime))
    Dim trialsText As String

    If NumValidTrials = NumTrials Then
      trialsText = GetWatcherLocalizedString("StatusLabel_Trials", CStr(NumValidTrials))

    Else
      trialsText = GetWatcherLocalizedString("StatusLabel_TrialsValid", CStr(NumTrials), CStr(NumValidTrials))
    End If

    Dim bestText As String

    ' We can get NaN if the best has not yet been found or it cannot be found (analysis
    '   aborted).
    If Double.IsNaN(BestValueWithPenalties) Then
      ' The NaN case passes False for the decimal-point flag, while the real values below pass
      ' True.
      bestText = GetWatcherLocalizedString("StatusLabel_BestNA",
                                           FormatOptimizationValue(BestValueWithPenalties, OptQuantityType.TargetCell, -1, False))

    Else
      bestText = GetWatcherLocalizedString("StatusLabel_BestValue",
                                           FormatOptimizationValue(BestValueWithPenalties, OptQuantityType.TargetCell, -1, True),
                                           CStr(BestTrialNumber))
    End If

    ' We should always have the original case.  It should never be NaN.
    Dim originalText As String = GetWatcherLocalizedString("StatusLabel_Original",
                                                           FormatOptimizationValue(OriginalValueWithPenalties, OptQuantityType.TargetCell, -1, True))

    GetStatusString_RegularMode = $"{bestText} {originalText} {trialsText} {runtimeText}"


ErrorHandler:
  End Function

  ''' <summary>
  ''' Returns the penalized objective value stored for the chosen solution, which is NaN if that
  ''' solution has not been read yet.
  ''' </summary>
  Public Function GetObjectiveValue(ByVal p_WhichSolution As OptimizerWhichSolution) As Double
    Dim value As Double

    Select Case p_WhichSolution
      Case OptimizerWhichSolution.Best
        value = m_BestValueWithPenalties

      Case OptimizerWhichSolution.Original
        value = m_OriginalValueWithPenalties

      Case OptimizerWhichSolution.Last
        value = m_LastValueWithPenalties

      Case Else
        ' Reflection supplies the parameter name, so the exception reports p_WhichSolution.
        Throw New ArgumentOutOfRangeException(System.Reflection.MethodBase.GetCurrentMethod.GetParameters(0).Name)
    End Select

    Return value
  End Function

  ''' <summary>
  ''' Hands back the stored array itself rather than a copy, so the caller's changes to its elements
  ''' change this object's data; before the matching read it is Nothing.
  ''' </summary>
  Public Sub GetAdjustableCellValues(whichSolution As OptimizerWhichSolution,
                                     ByRef theGenes As Double())
    Select Case whichSolution
      Case OptimizerWhichSolution.Best
        theGenes = m_BestAdjustableCellValues

      Case OptimizerWhichSolution.Original
        theGenes = m_OriginalAdjustableCellValues

      Case OptimizerWhichSolution.Last
        theGenes = m_LastAdjustableCellValues

      Case Else
        Throw New ArgumentOutOfRangeException(System.Reflection.MethodBase.GetCurrentMethod.GetParameters(0).Name)
    End Select
  End Sub

  ''' <summary>
  ''' Only the first constraint array of each solution is exposed here.
  ''' </summary>
  Public Sub GetConstraintValues(ByVal p_WhichSolution As OptimizerWhichSolution, ByRef p_ConstraintValues As Double())

    Select Case p_WhichSolution
      Case OptimizerWhichSolution.Best
        p_ConstraintValues = m_BestConstraintArray1

      Case OptimizerWhichSolution.Original
        p_ConstraintValues = m_OriginalConstraintArray1

      Case OptimizerWhichSolution.Last
        p_ConstraintValues = m_LastConstraintArray1

      Case Else
        ' An unrecognized solution leaves the caller's argument unchanged instead of throwing,
        ' unlike the two methods above.
        Return
    End Select

  End Sub

  ''' <summary>
  ''' Creates one target formatter and one formatter per adjustable cell, indexed in the same order
  ''' as the configuration's adjustable-cell lists.
  ''' </summary>
  Private Sub DefineValueFormatters()
    If Not m_FormattersDefined Then
      m_TargetFormatter = New DT.XLUtil.OptimizationNumberFormatter(g_ProductContext, OptQuantityType.TargetCell, m_Configuration.TargetCellValuesTreatedAsDates, False, m_Configuration.TargetCellNumberFormat)

      ' With an adjustable-cell count of zero this creates an empty array, and the loop below does
      ' not run.
      ReDim m_AdjustableCellFormatter(m_Configuration.AllAdjustableCellNames_Count - 1)

      For i As Integer = 0 To m_AdjustableCellFormatter.Length - 1
        m_AdjustableCellFormatter(i) = New DT.XLUtil.OptimizationNumberFormatter(g_ProductContext, OptQuantityType.AdjustableCell, m_Configuration.AllAdjustableCells_IsDate(i), m_Configuration.AllAdjustableCells_IsInteger(i), m_Configuration.AllAdjustableCellNumberFormat(i))
      Next

      m_FormattersDefined = True
    End If
  End Sub

  ''' <summary>
  ''' Picks the formatter for the quantity type and returns an empty string whenever no formatter
  ''' applies.
  ''' </summary>
  Public Function FormatOptimizationValue(ByVal p_Value As Double,
                                          ByVal p_QuantityType As OptQuantityType,
                                          Optional ByVal p_Index As Integer = -1,
                                          Optional ByVal p_DisallowDecimalPointIntegers As Boolean = False) As String

    Dim resultString As String = ""
    Dim formatter As DT.XLUtil.OptimizationNumberFormatter

    Select Case p_QuantityType

      Case OptQuantityType.TargetCell
        formatter = m_TargetFormatter

      Case OptQuantityType.AdjustableCell
        If m_AdjustableCellFormatter Is Nothing Then
          Return resultString  ' Nothing
        End If
        ' Adjustable cells need an index within the formatter array; the default of -1 is meant
        ' only for the target cell, which ignores the index.
        formatter = m_AdjustableCellFormatter(p_Index)

      Case OptQuantityType.ConstrainedCell
        ' Constrained-cell values are never formatted and always return an empty string.
        Return resultString ' Nothing

      Case Else
        Throw New ArgumentOutOfRangeException(System.Reflection.MethodBase.GetCurrentMethod.GetParameters(1).Name)
    End Select

    ' Covers a target formatter or an array entry that was never set.
    If formatter Is Nothing Then
      Return resultString  ' Nothing
    End If

    resultString = formatter.FormatValue(p_Value, True, p_DisallowDecimalPointIntegers)

    Return resultString
  End Function

  Private Function GetWatcherLocalizedString(ByVal p_ResourceString As String,
                                             Optional ByVal p_SubstitutionArg0 As String = "",
                                             Optional ByVal p_SubstitutionArg1 As String = "",
                                             Optional ByVal p_SubstitutionArg2 As String = "",
                                             Optional ByVal p_SubstitutionArg3 As String = "") As String

    ' We store all of the Watcher strings as part of the "Evolver" category.

    Dim prefix As String = "OptWatcher_"

    ' The key gets the prefix, so "StatusLabel_Time" looks up "OptWatcher_StatusLabel_Time";
    ' unused substitution arguments are passed as empty strings.
    Return g_ProductContext.ResourceString(Galvator.DT.Core.LocalizedStringCategory.StringCategoryEvolver, $"{prefix}{p_ResourceString}", p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
  End Function

End Class
