Imports Galvator
Imports Galvator.puReturn
Imports Galvator.DT.Core.EvLib
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil

''' <summary>
''' Progress snapshot of one optimization run for the watcher window. Update refreshes every field
''' from the engine and the log; the properties only return what the last Update stored, except
''' those that query the log or the shared channel on each read.
''' </summary>
Friend Class OptProgressInformation
#Region " Private Variables"
  Private m_EFCurrentConstrainingValue As Double
  Private m_EFNumOptimizationUnderWay As Double
  Private m_DebugText As String
  Private m_ProgressMode As OptimizationProgressMode
  Private m_Configuration As OptWatcherConfiguration
  Private m_TickCountAtInitializationStart As Long
  ''' <summary>
  ''' Share of the last 10% not yet shown during a long initialization. It is never reset.
  ''' </summary>
  Private m_LastRemainingFraction As Double = 0.1
  Private m_CurrentIteration As Double
  Private m_ElapsedTime As TimeSpan
  Private m_TrialsUnderWay As Double
  Private m_ProgressStep As Integer = -1
  Private m_EVTimerValue As Integer
  Private m_NumberTrialsToDisplay As String
  Private m_NumberIterationsToDisplay As String
  Private m_RuntimeToDisplay As String
  Private m_PercentDone As Double
  Private m_ExtraLogData As ExtraLogDataType
  Private m_OptimizationSummary As String

  ' Optimizer Result information
  Private m_NumAdjustableCells As Integer
  Private m_NumGenesPerOrganism As Integer
  Private m_NumConstraints As Integer
  Private m_ExtraDataSize As Integer

  Private m_OriginalValuesInitialized As Boolean
  Private m_OriginalValueWithoutPenalties As Double
  ''' <summary>
  ''' NaN marks "not read yet". The status lines test the best value for NaN to choose the
  ''' not-available text.
  ''' </summary>
  Private m_OriginalValueWithPenalties As Double = System.Double.NaN
  Private m_OriginalConstraintArray1() As Double
  Private m_OriginalConstraintArray2() As Double
  Private m_OriginalConstraintArray3() As Double
  Private m_OriginalAdjustableCellValues() As Double

  Private m_LastValueWithoutPenalties As Double
  Private m_LastValueWithPenalties As Double = System.Double.NaN
  Private m_LastConstraintArray1() As Double
  Private m_LastConstraintArray2() As Double
  Private m_LastConstraintArray3() As Double
  Private m_LastAdjustableCellValues() As Double
  Private m_LastExtraData As ExtraLogDataType

  Private m_BestValueWithoutPenalties As Double = System.Double.NaN
  Private m_BestValueWithPenalties As Double = System.Double.NaN
  Private m_BestConstraintArray1() As Double
  Private m_BestConstraintArray2() As Double
  Private m_BestConstraintArray3() As Double
  Private m_BestAdjustableCellValues() As Double
  Private m_BestExtraData As ExtraLogDataType
  Private m_BestTrialNumber As Integer = 0

  'For displaying numbers in appropriate formats
  Private m_TargetFormatter As DT.XLUtil.OptimizationNumberFormatter
  Private m_AdjustableCellFormatter As DT.XLUtil.OptimizationNumberFormatter()
  Private m_FormattersDefined As Boolean 'false unless we have done this

  ''' <summary>
  ''' Expected initialization time in milliseconds, used only to scale the first 90% of progress
  ''' during Init.
  ''' </summary>
  Private Const EXPECTED_INIT_TIME_SINGLE_CPU As Integer = 10000 'in milliseconds
  Private Const EXPECTED_INIT_TIME_MULTI_CPU As Integer = 25000 'in milliseconds

  Private m_Context As ProductContext

  Private m_AllTrialsGraphData As Double(,)
  Private m_LastTrialsGraphData As Double(,)

  Private m_VisitedTabs As New List(Of String)
#End Region

  Sub New(ByVal p_Configuration As OptWatcherConfiguration)
    Me.m_Configuration = p_Configuration
    ' Start point for the time-based estimate used while the engine reports Init.
    Me.m_TickCountAtInitializationStart = Environment.TickCount
    Me.m_OriginalValuesInitialized = False
    Me.m_Context = g_ProductContext
    DefineValueFormatters()
    ' Formatters are built before the first Update, because Update ends by adjusting the target
    ' formatter.
    Update()
  End Sub

#Region "Update Function"

  Public Sub Update()
    ' A Static local in an instance method is kept per instance. It counts Update calls on this
    ' object for the debug text.
    Static IterationCount As Integer = 0
    IterationCount += 1
    ' Following text stuff for diagnostic purposes.
    m_DebugText = String.Format("Update = {0}{1}", IterationCount, vbCrLf)

    Try
      ' Statuses not listed leave the previous mode in place. This is how StopPending survives an
      ' Update unless the engine reports one of these four.
      Select Case EvPopGetRunStatus(g_ProductContext, m_Configuration.PopHandle)
        Case EvRunStatus.Initializing '1
          m_ProgressMode = OptimizationProgressMode.Initializing
        Case EvRunStatus.Optimizing '2
          m_ProgressMode = OptimizationProgressMode.Running
        Case EvRunStatus.Paused '5
          m_ProgressMode = OptimizationProgressMode.Paused
        Case EvRunStatus.MarkToStop '6
          m_ProgressMode = OptimizationProgressMode.Stopping
      End Select
      m_CurrentIteration = OptSharedXLWatcherUtils.WatcherXLChannel_NumIterations
      m_TrialsUnderWay = OptSharedXLWatcherUtils.WatcherXLChannel_NumTrialUnderWay
      If m_Configuration.AnalysisType = OptimizerAnalysisType.Standard Then
        Dim l_WVB As Integer
        Dim l_Trial As Integer

        ' The original trial is requested on every Update until the read succeeds. Last and best
        ' are only read on later passes, so the first successful pass leaves them at their initial
        ' values.
        If Not m_OriginalValuesInitialized Then
          Dim l_ExtraData As New ExtraLogDataType 'used of returning header info; not used by this calling routine
          Call OptSharedXLWatcherUtils.GetOptCounters(m_Context, m_Configuration.LogPath, _
                                                      m_NumAdjustableCells, m_NumGenesPerOrganism, m_NumConstraints, m_ExtraDataSize)
          ' l_WVB and l_Trial are discarded. The timer value written here is replaced from the
          ' engine further down.
          m_OriginalValuesInitialized = _
          OptSharedXLWatcherUtils.GetOptimizationResult(m_Context, OptimizerWhichSolution.Original, m_Configuration.LogPath, _
                                                        l_WVB, m_ProgressStep, m_EVTimerValue, _
                                                        m_OriginalValueWithoutPenalties, _
                                                        m_OriginalValueWithPenalties, l_Trial, _
                                                        m_OriginalConstraintArray1, m_OriginalConstraintArray2, m_OriginalConstraintArray3, _
                                                        m_OriginalAdjustableCellValues, l_ExtraData)
          m_ExtraLogData = l_ExtraData
        Else
          'Update the last information
          OptSharedXLWatcherUtils.GetOptimizationResult(m_Context, OptimizerWhichSolution.Last, m_Configuration.LogPath, _
                                                        l_WVB, m_ProgressStep, m_EVTimerValue, _
                                                        Me.m_LastValueWithoutPenalties, _
                                                        Me.m_LastValueWithPenalties, l_Trial, _
                                                        Me.m_LastConstraintArray1, Me.m_LastConstraintArray2, Me.m_LastConstraintArray3, _
                                                        Me.m_LastAdjustableCellValues, Me.m_LastExtraData)

          'Update the best information
          OptSharedXLWatcherUtils.GetOptimizationResult(m_Context, OptimizerWhichSolution.Best, m_Configuration.LogPath, _
                                                        l_WVB, m_ProgressStep, m_EVTimerValue, _
                                                        m_BestValueWithoutPenalties, _
                                                        m_BestValueWithPenalties, m_BestTrialNumber, _
                                                        m_BestConstraintArray1, m_BestConstraintArray2, m_BestConstraintArray3, _
                                                        m_BestAdjustableCellValues, m_BestExtraData)
          ' Extra log data follows the last trial once the original has been read.
          m_ExtraLogData = m_LastExtraData 'Used to display times of optimization.
        End If

      ElseIf m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
        ' Efficient Frontier refreshes only the best values and the last adjustable cells.
        ' Original and last objective values keep their NaN defaults. The constraining value is
        ' rounded to an integer by CInt before it indexes the frontier.
        m_EFCurrentConstrainingValue = OptSharedXLWatcherUtils.WatcherXLChannel_EFCurrentConstrainingValue
        m_EFNumOptimizationUnderWay = OptSharedXLWatcherUtils.WatcherXLChannel_EFNumOptimizationUnderWay
        Dim l_WVB As Integer 'we are not currently using the WVB status

        'get Best
        m_BestValueWithPenalties = OptSharedXLWatcherUtils.Log_EFGetFrontierSolution(m_Context, m_Configuration.LogPath, _
                                                                                     CInt(m_EFCurrentConstrainingValue), _
                                                                                     m_ProgressStep, l_WVB, _
                                                                                     Me.m_LastAdjustableCellValues, Me.m_BestValueWithoutPenalties)
      End If
      ' The engine timer is in milliseconds. Example: 61500 becomes 61.5 seconds.
      m_EVTimerValue = EvPopGetTimerValue(g_ProductContext, m_Configuration.PopHandle)
      m_ElapsedTime = TimeSpan.FromSeconds(m_EVTimerValue / 1000)
      ' Must follow the timer read: the percentage uses m_EVTimerValue, and the display texts use
      ' m_ElapsedTime.
      m_PercentDone = CalculatePercentDone()
      DetermineDisplayableRuntimeVariables()

      UpdateValueFormatters()

    Catch ex As System.Exception
      ' Following text stuff for diagnostic purposes.
      m_DebugText = String.Format("Exception = {0}", ex.Message)
    End Try

  End Sub

  Public Sub StopInitiated()
    ' Set before Update so the pending state is visible at once. Update replaces it if the engine
    ' reports a listed status.
    m_ProgressMode = OptimizationProgressMode.StopPending
    Update()
  End Sub

#End Region

#Region " Properties"

  'Indicates the current state of optimization process. (e.g., initusing, running, pending,...)
  Public ReadOnly Property ProgressMode() As OptimizationProgressMode
    Get
      Return m_ProgressMode
    End Get
  End Property

  ' Percentage of optimization steps which have been completed.  
  Public ReadOnly Property PercentComplete() As Double
    Get
      Return m_PercentDone
    End Get
  End Property

  '  The current iteration.  
  Public ReadOnly Property CurrentIteration() As Double
    Get
      Return m_CurrentIteration
    End Get
  End Property

  'The maximum number of iterations to calculate.
  Public ReadOnly Property MaxIterations() As Double
    Get
      Return m_Configuration.Runtime_NumIterations
    End Get
  End Property

  ' Provides the time that the session has been running for
  Public ReadOnly Property ElapsedRunTime() As TimeSpan
    Get
      Return m_ElapsedTime
    End Get
  End Property

  Public ReadOnly Property EstimatedRunTime() As TimeSpan

  'The total number of trials that have completed. 
  Public ReadOnly Property NumberTrialsToDisplay() As String
    Get
      Return m_NumberTrialsToDisplay
    End Get
  End Property

  'The current iteration (also includes total number of iterations
  Public ReadOnly Property NumberIterationsToDisplay() As String
    Get
      Return m_NumberIterationsToDisplay
    End Get
  End Property

  ' Provides the string that displays the run time (time that the current optimization session has been running.)
  Public ReadOnly Property RuntimeToDisplay() As String
    Get
      Return Me.m_RuntimeToDisplay
    End Get
  End Property

  ':   Provides the requested trial counts
  Public ReadOnly Property Runtime_TrialCount() As Double
    Get
      Return m_Configuration.Runtime_TrialCount
    End Get
  End Property

  'The objective value after the original trial.
  Public ReadOnly Property OriginalValueWithPenalties() As Double
    Get
      Return Me.m_OriginalValueWithPenalties
    End Get
  End Property

  'The best objective value found by the optimization.
  Public ReadOnly Property BestValueWithPenalties() As Double
    Get
      Return Me.m_BestValueWithPenalties
    End Get
  End Property

  'The best objective value found by the optimization.
  Public ReadOnly Property BestValueWithoutPenalties() As Double
    Get
      Return Me.m_BestValueWithoutPenalties
    End Get
  End Property


  Public ReadOnly Property OptimizationSummary() As String
    Get
      Return Me.m_OptimizationSummary
    End Get
  End Property


  'Value of the adjustable cells used in original trial    
  Public ReadOnly Property OriginalAdjustableCellValues() As Double()
    Get
      Return Me.m_OriginalAdjustableCellValues
    End Get
  End Property

  ' Value of the adjustable cells corresponding to the best solution found 
  Public ReadOnly Property BestAdjustableCellValues() As Double()
    Get
      Return Me.m_BestAdjustableCellValues
    End Get
  End Property

  Public ReadOnly Property LastAdjustableCellValues() As Double()
    Get
      Return Me.m_LastAdjustableCellValues
    End Get
  End Property

  'Trial Number for last trial in display.
  Public ReadOnly Property LastTrial() As Integer
    Get
      ' Reads the log on every access; Update does not cache this.
      Return OptSharedXLWatcherUtils.Log_GetTrialCount(m_Context, m_Configuration.LogPath)
    End Get
  End Property

  'Trial Number for best solution found. 
  Public ReadOnly Property BestTrialNumber() As Double
    Get
      ' Read from the shared channel on each access, not from the value stored by Update.
      Return OptSharedXLWatcherUtils.WatcherXLChannel_BestTrialNumber
    End Get
  End Property

  Public ReadOnly Property OriginalTrialNumber() As Integer
    Get
      ' The original trial is always reported as trial 1.
      Return 1
    End Get
  End Property

  ':   The last objective value found by the optimization (with penalties).
  Public ReadOnly Property LastValueWithPenalties() As Double
    Get
      Return Me.m_LastValueWithPenalties
    End Get
  End Property

  Public ReadOnly Property HasValidTrials() As Boolean
    Get
      ' m_LastExtraData is filled only in regular mode after the original trial was read. Until
      ' then this is False.
      Return Me.m_LastExtraData.ValidTrialCount > 0
    End Get
  End Property

  '':   Tells you if best value has been found yet or is it just the Original (reference) value.
  Public ReadOnly Property BestSolutionExists() As Boolean
    Get
      ' A progress step above zero means the engine has moved past the original (reference)
      ' solution.
      Return (m_ProgressStep > 0)
    End Get
  End Property

  ' The number of valid trials completed. 
  Public ReadOnly Property NumValidTrials() As Integer
    Get
      Return OptSharedXLWatcherUtils.Log_GetValidTrialCount(m_Context, m_Configuration.LogPath)
    End Get
  End Property

  'The particular solution (a set of values for X) seen by display right now.
  Public ReadOnly Property ProgressStep() As Integer
    Get
      Return m_ProgressStep
    End Get
  End Property

  ' The existence of valid trials is indicated by the m_LastExtraData.ValidTrialCount > 0  (then you can use Last values)
  '    so whether you look at LastTrial part or BestTrial part does not really matter much.

  Friend ReadOnly Property TargetFormatter() As DT.XLUtil.OptimizationNumberFormatter
    Get
      Return Me.m_TargetFormatter
    End Get
  End Property

  Friend ReadOnly Property AdjustableCellFormatter() As DT.XLUtil.OptimizationNumberFormatter()
    Get
      Return Me.m_AdjustableCellFormatter
    End Get
  End Property

  Public ReadOnly Property BestStvDev() As Double
    Get
      Return m_BestExtraData.Stdev
    End Get
  End Property

  ' Used in the Graph form
  Friend Property AllTrialsGraphData() As Double(,)
    Get
      Return Me.m_AllTrialsGraphData
    End Get
    Set(ByVal value As Double(,))
      Me.m_AllTrialsGraphData = value
    End Set
  End Property

  Friend Property LastTrialsGraphData() As Double(,)
    Get
      Return Me.m_LastTrialsGraphData
    End Get
    Set(ByVal value As Double(,))
      Me.m_LastTrialsGraphData = value
    End Set
  End Property

  Friend Property NumTrialsShown() As Double

  'Efficient Frontier
  'XLS: EFNumOptimizationUnderWay
  'Log records upto this, completed (would contain transposed version)
  '   EfGetStatus (in Main Watch object) (We don't want current when we are flipping)
  'Not EFNumTotalRecordsWithFinalTrailOfOptimizing
  Public ReadOnly Property EFNumOptimizationUnderWay() As Double
    Get
      Return Me.m_EFNumOptimizationUnderWay
    End Get
  End Property

  Public ReadOnly Property EFCurrentConstrainingValue() As Double
    Get
      Return Me.m_EFCurrentConstrainingValue
    End Get
  End Property

  '   Constraint values across all trials for the current model setting (Efficient Frontier).
  ' Same trend of data as m_AllTrialsGraphData but now will contain all trials over all EF runs
  ' For the entire Efficient Frontier data we will get values based off of EFNumOptimizationUnderWay and 
  '   all previous records.
  Public Property EFAllTrialsGraphDataArrays() As List(Of Double(,))

  ' This will contain the full set of EF Points. They will be a packaged version of the data stored in 
  ' EFAllTrialsGraphDataArrays. This array will be reversed depending on if we will flip the x and y axis.
  Public Property EFGraphData() As Double(,)

  Friend Property WatcherDisplayed() As Boolean

  Public ReadOnly Property NumTrials As Integer
    Get
      Return OptSharedXLWatcherUtils.Log_GetTrialCount(m_Context, m_Configuration.LogPath)
    End Get
  End Property

  ''' <summary>List of the tabs that have been visited in order to track efficiency of the optimizer.</summary>
  Friend ReadOnly Property VisitedTabs() As List(Of String)
    Get
      Return m_VisitedTabs
    End Get
  End Property

#End Region

#Region "Private functions to compute above values"

  Private Function CalculatePercentDone() As Double
    Dim l_PercentDone As Double = 0
    Dim l_RunTimePercentage As Double = 0
    Dim l_TrialPercentage As Double = 0
    If m_ProgressMode = OptimizationProgressMode.Initializing Then
      ' Initializing phase. The first 90% is spread linearly over the expected init time. Example:
      ' single CPU, 5000 ms elapsed of 10000 gives 0.9 * 0.5 * 100 = 45%.
      Dim l_MillisecondsSinceInitBegan As Long = Environment.TickCount - m_TickCountAtInitializationStart
      Dim l_ExpectedInitTime As Integer 'Time in milliseconds for Log intialization.

      If m_Configuration.MCoreOptimization Then
        l_ExpectedInitTime = EXPECTED_INIT_TIME_MULTI_CPU
      Else
        l_ExpectedInitTime = EXPECTED_INIT_TIME_SINGLE_CPU
      End If

      If l_MillisecondsSinceInitBegan <= l_ExpectedInitTime Then
        l_PercentDone = 0.9 * (l_MillisecondsSinceInitBegan / l_ExpectedInitTime) * 100
      Else
        ' Past the expected time, each call shrinks the remaining tenth by 5%, so progress depends
        ' on how often Update runs, not on clock time. Example: 0.1 -> 0.095 gives 90.5%, then
        ' 0.09025 gives 90.975%. It approaches 100 but is held at 99.
        Me.m_LastRemainingFraction = Me.m_LastRemainingFraction * 0.95
        l_PercentDone = (0.9 + (0.1 - Me.m_LastRemainingFraction)) * 100
        If l_PercentDone > 99 Then
          l_PercentDone = 99
        End If
      End If

    Else ' We have passed initialization and are actually optimizing
      'Determine how complete according to the 'run' conditions
      If m_Configuration.Runtime_TrialCount > 0 Then
        l_TrialPercentage = (m_TrialsUnderWay) / m_Configuration.Runtime_TrialCount * 100
      End If

      If m_Configuration.Runtime_Milliseconds > 0 Then
        l_RunTimePercentage = (m_EVTimerValue) / m_Configuration.Runtime_Milliseconds * 100
      End If

      ' Take the max of the calculated percentages
      l_PercentDone = If(l_TrialPercentage > l_RunTimePercentage, l_TrialPercentage, l_RunTimePercentage)
    End If

    Return l_PercentDone
  End Function

  Private Sub DetermineDisplayableRuntimeVariables()
    Dim l_UseParallelTrials As Boolean = (m_Configuration.MCoreOptimization)
    Dim l_NumTrials As Double = 0
    Dim l_NumIterations As Double = 0

    If l_UseParallelTrials Or (m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier) Then
      l_NumTrials = OptSharedXLWatcherUtils.WatcherXLChannel_NumTrialUnderWay
      l_NumIterations = OptSharedXLWatcherUtils.WatcherXLChannel_NumIterations
    Else
      Dim l_runningTotalIterations As Double
      Dim l_CumulativeIterationCount As Double
      Dim l_runningTotalTrials As Double
      l_runningTotalIterations = OptSharedXLWatcherUtils.WatcherXLChannel_NumIterations
      l_CumulativeIterationCount = OptSharedXLWatcherUtils.WatcherXLChannel_NumIterationsInCompletedSimulation
      l_runningTotalTrials = OptSharedXLWatcherUtils.WatcherXLChannel_NumTrialUnderWay

      ' Serial runs, at start or between simulations (the running iteration total equals the
      ' completed-simulation total). Counts come from the log instead of the channel. This also
      ' overwrites m_ProgressStep with the log's iteration count.
      If l_runningTotalIterations = 0 Or l_runningTotalIterations = l_CumulativeIterationCount Then
        Dim l_ClassicalTrialCount As Integer
        Dim l_ClassicalIterationCount As Integer
        Dim l_ErrCode As Integer
        l_ErrCode = EvLogGetRecordCountsWVB(g_ProductContext, m_Configuration.LogPath, _
                                          l_ClassicalTrialCount, l_ClassicalIterationCount)
        ' On a log error the trial count stays 0, so the iteration text also shows 0 for this
        ' pass.
        If l_ErrCode <> 0 Then
          LogEvLibError(m_Context, _
                  System.Reflection.MethodInfo.GetCurrentMethod().Name, ("EvLogGetRecordCountsWVB"), l_ErrCode, True)
        Else
          l_NumTrials = l_ClassicalTrialCount
          m_ProgressStep = l_ClassicalIterationCount
        End If
        If l_NumTrials = 0 Then
          l_NumIterations = 0
        Else
          l_NumIterations = l_CumulativeIterationCount
        End If
      Else
        l_NumIterations = l_runningTotalIterations
        ' The trial under way has not completed yet, so it is not counted.
        l_NumTrials = l_runningTotalTrials - 1
      End If
    End If

    ' Relies on implicit Double-to-String conversion. It is replaced below when an iteration limit
    ' is configured.
    m_NumberIterationsToDisplay = l_NumIterations

    'Check that m_Configuration.Runtime_NumIterations is meaningful. We, by default, set it to zero and notify
    ' if no value is set.
    If Me.m_Configuration.Runtime_NumIterations > 0 Then
      m_NumberIterationsToDisplay = GetWatcherLocalizedString("IterationsProgress", m_NumberIterationsToDisplay, m_Configuration.Runtime_NumIterations)
    End If

    m_NumberTrialsToDisplay = l_NumTrials
    If NumValidTrials < NumTrials Then
      m_NumberTrialsToDisplay = GetWatcherLocalizedString("TrialProgressValid", l_NumTrials, NumValidTrials)
    End If

    m_RuntimeToDisplay = OptUtilsGeneral.StandardTimeSpanText(Me.m_ElapsedTime)

    ' This runs after the valid-trials text and overrides it. The valid count therefore appears
    ' only when no trial limit is set.
    If Me.m_Configuration.Runtime_TrialCount > 0 Then
      m_NumberTrialsToDisplay = GetWatcherLocalizedString("TrialProgress", l_NumTrials, m_Configuration.Runtime_TrialCount)
    End If

    If Me.m_Configuration.Runtime_Milliseconds > 0 Then
      m_RuntimeToDisplay = GetWatcherLocalizedString("ElapsedTimeOf", OptUtilsGeneral.StandardTimeSpanText(Me.m_ElapsedTime), OptUtilsGeneral.StandardTimeSpanText(TimeSpan.FromMilliseconds(m_Configuration.Runtime_Milliseconds)))
    End If
    Dim l_OptimizationSummary As New System.Text.StringBuilder
    l_OptimizationSummary.Append(String.Format("Best={0} (Trial #{1}) Original={2} Trials={3} Time{4:hhmmss}", Me.m_BestValueWithPenalties, Me.BestTrialNumber, Me.m_OriginalValueWithPenalties, l_NumTrials, OptUtilsGeneral.StandardTimeSpanText(Me.m_ElapsedTime)))
    Me.m_OptimizationSummary = l_OptimizationSummary.ToString
  End Sub

  Friend Function GetStatusString() As String

    ' Efficient Frontier takes precedence over constraint solver mode.
    If m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
      Return GetStatusString_EfficientFrontier()
    ElseIf m_Configuration.ConstraintSolverMode Then
      Return GetStatusString_ConstraintSolver()
    Else
      Return GetStatusString_RegularMode()
    End If

  End Function

  Private Function GetStatusString_EfficientFrontier() As String

    ' Any error jumps to the end and the function returns Nothing.
    On Error GoTo L0

    Dim strTrialsLine As String
    If Me.NumTrials = Me.NumValidTrials Then
      strTrialsLine = GetWatcherLocalizedString("StatusLabel_Trials", NumTrials)
    Else
      strTrialsLine = GetWatcherLocalizedString("StatusLabel_TrialsValid", NumTrials, NumValidTrials)
    End If

    Dim strTimeLine As String = GetWatcherLocalizedString("StatusLabel_Time", OptUtilsGeneral.StandardTimeSpanText(Me.ElapsedRunTime))

    GetStatusString_EfficientFrontier = String.Format("{0} {1}", strTrialsLine, strTimeLine)

L0:
  End Function

  Private Function GetStatusString_ConstraintSolver() As String

    'In constraint solver mode, the optimizer ignores the user-specified objective and works to optimize 
    'a special "penalty function" associated with conforming to specified hard and soft constraints. In this mode we
    'report the number of constraints sought and some diagnostic data associated with the penalty functions and 
    'the number of violated constraints associated with the best solution found.

    On Error GoTo L0

    Dim strConstraintLine As String = GetWatcherLocalizedString("StatusLabel_Constraints", m_Configuration.ConstraintSolver_HardConstraintsDescription.Count)
    Dim strBestValueLine As String
    If Double.IsNaN(BestValueWithPenalties) Then
      strBestValueLine = GetWatcherLocalizedString("StatusLabel_BestNA", Utilities.ConstraintSolver_ObjFuncValToDisplayString(BestValueWithPenalties, True))
    Else
      strBestValueLine = GetWatcherLocalizedString("StatusLabel_BestValue", Utilities.ConstraintSolver_ObjFuncValToDisplayString(BestValueWithPenalties, True), BestTrialNumber)
    End If

    Dim strOrigBestValueLine As String = GetWatcherLocalizedString("StatusLabel_Original", Utilities.ConstraintSolver_ObjFuncValToDisplayString(OriginalValueWithPenalties, True))
    ' Constraint solver mode reports only valid trials.
    Dim strTrialsLine As String = GetWatcherLocalizedString("StatusLabel_Trials", NumValidTrials)
    Dim strTimeLine As String = GetWatcherLocalizedString("StatusLabel_Time", OptUtilsGeneral.StandardTimeSpanText(Me.ElapsedRunTime))

    GetStatusString_ConstraintSolver = String.Format("{0}    {1}    {2}    {3}    {4}", strConstraintLine, strBestValueLine, strOrigBestValueLine, strTrialsLine, strTimeLine)

L0:
  End Function

  Private Function GetStatusString_RegularMode() As String

    On Error GoTo L0
    Dim l_strTimeLine As String = GetWatcherLocalizedString("StatusLabel_Time", OptUtilsGeneral.StandardTimeSpanText(ElapsedRunTime))
    Dim l_strTrialsLine As String
    If NumValidTrials = NumTrials Then
      l_strTrialsLine = GetWatcherLocalizedString("StatusLabel_Trials", NumValidTrials)
    Else
      l_strTrialsLine = GetWatcherLocalizedString("StatusLabel_TrialsValid", NumTrials, NumValidTrials)
    End If

    Dim strBestValueLine As String
    If Double.IsNaN(Me.BestValueWithPenalties) Then
      strBestValueLine = GetWatcherLocalizedString("StatusLabel_BestNA", Me.FormatOptimizationValue(Me.BestValueWithPenalties, OptQuantityType.TargetCell))
    Else
      strBestValueLine = GetWatcherLocalizedString("StatusLabel_BestValue", Me.FormatOptimizationValue(Me.BestValueWithPenalties, OptQuantityType.TargetCell), Me.BestTrialNumber)
    End If

    Dim strOrigBestValueLine As String = GetWatcherLocalizedString("StatusLabel_Original", Me.FormatOptimizationValue(Me.OriginalValueWithPenalties, OptQuantityType.TargetCell))

    GetStatusString_RegularMode = String.Format("{0} {1} {2} {3}", strBestValueLine, strOrigBestValueLine, l_strTrialsLine, l_strTimeLine)

L0:
  End Function

  'BEST - For indicating that the 'best' solution is desired
  'ORIG - For indicating that the original optimization trial is desired (should have same adjustable
  'LAST - For indicating that the last trial is desired
  Public Function GetObjectiveValue(ByVal p_WhichSolution As OptimizerWhichSolution) As Double
    Select Case p_WhichSolution
      Case OptimizerWhichSolution.Best
        Return m_BestValueWithPenalties
      Case OptimizerWhichSolution.Original
        Return m_OriginalValueWithPenalties
      Case OptimizerWhichSolution.Last
        Return m_LastValueWithPenalties
      Case Else
        ' The parameter name is taken from the method's first parameter by reflection.
        Throw New ArgumentOutOfRangeException(System.Reflection.MethodInfo.GetCurrentMethod().GetParameters(0).Name)
    End Select
  End Function

  'BEST - For indicating that the 'best' solution is desired
  'ORIG - For indicating that the original optimization trial is desired (should have same adjustable
  'LAST - For indicating that the last trial is desired
  Public Sub GetAdjustableCellValues(ByVal whichSolution As OptimizerWhichSolution, ByRef theGenes As Double())
    Select Case whichSolution
      Case OptimizerWhichSolution.Best
        theGenes = m_BestAdjustableCellValues
      Case OptimizerWhichSolution.Original
        theGenes = m_OriginalAdjustableCellValues
      Case OptimizerWhichSolution.Last
        theGenes = m_LastAdjustableCellValues
      Case Else
        Throw New ArgumentOutOfRangeException(System.Reflection.MethodInfo.GetCurrentMethod().GetParameters(0).Name)
    End Select
  End Sub

  'BEST - For indicating that the 'best' solution is desired
  'ORIG - For indicating that the original optimization trial is desired (should have same adjustable
  'LAST - For indicating that the last trial is desired
  Public Sub GetConstraintValues(ByVal p_WhichSolution As OptimizerWhichSolution, ByRef p_ConstraintValues As Double())
    ' There is no Case Else. Unlisted values leave p_ConstraintValues unchanged, and only the
    ' first constraint array is ever returned.
    Select Case p_WhichSolution
      Case OptimizerWhichSolution.Best
        p_ConstraintValues = m_BestConstraintArray1
      Case OptimizerWhichSolution.Original
        p_ConstraintValues = m_OriginalConstraintArray1
      Case OptimizerWhichSolution.Last, _
                OptimizerWhichSolution.Last, OptimizerWhichSolution.Last
        p_ConstraintValues = m_LastConstraintArray1
    End Select
  End Sub

#End Region

#Region "Define number formatters etc up front to maximize efficiency when they are used at rendering time"

  Private Sub DefineValueFormatters()
    ' The guard keeps the formatters from being rebuilt; they are created once per instance.
    If Not m_FormattersDefined Then
      m_TargetFormatter = New DT.XLUtil.OptimizationNumberFormatter( _
                  m_Configuration.TargetDistributionStatistic, _
                  g_ProductContext, _
                  OptQuantityType.TargetCell, _
                  m_Configuration.TargetCellValuesTreatedAsDates, _
                  Double.NaN, _
                  m_Configuration.TargetCellNumberFormat)
      ' The upper bound is count - 1, giving one formatter per adjustable cell; a count of zero
      ' gives an empty array.
      m_AdjustableCellFormatter = New DT.XLUtil.OptimizationNumberFormatter(m_Configuration.AllAdjustableCellNames_Count - 1) {}
      For l_I As Integer = 0 To m_AdjustableCellFormatter.Length - 1
        m_AdjustableCellFormatter(l_I) = New DT.XLUtil.OptimizationNumberFormatter( _
                    g_ProductContext, _
                    OptQuantityType.AdjustableCell, _
                    m_Configuration.AllAdjustableCells_IsDate(l_I), _
                    m_Configuration.AllAdjustableCells_IsInteger(l_I), _
                    m_Configuration.AllAdjustableCellNumberFormat(l_I))
      Next
      m_FormattersDefined = True
    End If
  End Sub

  ''' <summary>
  ''' For AdjustableCell, p_Index must be a valid formatter index; the default of -1 is out of
  ''' range.
  ''' </summary>
  Public Function FormatOptimizationValue(ByVal p_Value As Double, ByVal p_QuantityType As OptQuantityType, _
                                          Optional ByVal p_Index As Integer = -1) As String
    Dim resultString As String = ""
    Dim l_Formatter As DT.XLUtil.OptimizationNumberFormatter
    Select Case p_QuantityType
      Case OptQuantityType.TargetCell
        l_Formatter = m_TargetFormatter
      Case OptQuantityType.AdjustableCell
        If m_AdjustableCellFormatter Is Nothing Then
          Return resultString
        Else
          l_Formatter = m_AdjustableCellFormatter(p_Index)
        End If
      Case OptQuantityType.Linkages
        Return resultString 'No legit formatter is needed for this.
      Case Else
        Throw New ArgumentOutOfRangeException(System.Reflection.MethodInfo.GetCurrentMethod().GetParameters(1).Name)
    End Select

    If l_Formatter Is Nothing Then
      Return resultString
    Else
      resultString = l_Formatter.FormatValue(p_Value, True, False)
      Return resultString
    End If
  End Function

  Private Sub UpdateValueFormatters()

    If Not Me.m_TargetFormatter Is Nothing Then
      ' Only while the target is distributed and the formatter has no statistic. Each Update with
      ' a positive best standard deviation replaces the range.
      If Me.m_Configuration.TargetIsDistributed And Double.IsNaN(Me.m_TargetFormatter.OptimizerStatistic) Then
        If Me.m_BestExtraData.Stdev > 0 Then 'We know the standard deviation at this time.
          Me.m_TargetFormatter.DistributedRange = Me.m_BestExtraData.Stdev
        End If
      End If
    End If

  End Sub

#End Region

#Region "Utility Function"
  Private Function GetWatcherLocalizedString(ByVal p_ResourceString As String, _
     Optional ByVal p_SubstitutionArg0 As String = "", _
     Optional ByVal p_SubstitutionArg1 As String = "", _
     Optional ByVal p_SubstitutionArg2 As String = "", _
     Optional ByVal p_SubstitutionArg3 As String = "") As String
    ' Keys are prefixed, e.g. "StatusLabel_Time" is looked up as "OptWatcher_StatusLabel_Time".
    ' Numeric arguments arrive converted to strings.
    Dim l_Prefix As String = "OptWatcher_" : Return g_ProductContext.ResourceString(LocalizedStringCategory.Optimizer, String.Format("{0}{1}", l_Prefix, p_ResourceString), _
                p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
  End Function
#End Region

End Class
