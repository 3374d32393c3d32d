' Wraps EvLib calls that the add-in uses to exchange state with the optimizer and to read results
' back from its log files. The XLWatcher channels are numbered temporary-data slots kept inside
' EvLib, not in this class, so every property reads or writes that shared slot directly and caches
' nothing. ClearXLWatcherChannels resets all of them at once. The log helpers follow a two-step
' pattern: first ask EvLib how many trial or progress-step records a log holds, then compute a
' zero-based record index from that count and read that one record. The last method is a WinForms
' layout helper that collapses TableLayoutPanel rows.
Imports Galvator.DT.Core
Imports Galvator.DT.Core.EvLib
Imports Galvator.Risk.Main

Public Class OptSharedXLWatcherUtils

#Region "Class/Module-level constants"

    ''' <summary>
    ''' Upper bound for ClearXLWatcherChannels' loop; it equals the highest value in
    ''' XLWatcherChannels, so raising a channel number above it means raising this too or that
    ''' channel will never be reset.
    ''' </summary>
    Private Const MAX_CHANNEL_NUMBER As Long = 22

#End Region

#Region "Class/Module-level enumerations"

    ' Each value must match the corresponding XLWATCHER_ value defined in SharedOptApplication.h
    Private Enum XLWatcherChannels As Integer
        ''' <summary>
        ''' Numbering has gaps at 14 and 19. No member uses those slots, but ClearXLWatcherChannels
        ''' still zeroes them because it walks every number from 1 to the maximum.
        ''' </summary>
        BestTrialNumber = 1
        AtEndGenerateOptimizationSummary = 2
        AtEndWriteLogOfAllTrials = 3
        AtEndWriteLogOfProgressSteps = 4
        SolutionToKeep = 5
        GraphAllTrialsInitialNumTrialsShown = 6
        NumLastTrialsToShow = 7
        FirstTrialInfoAvailable = 8
        InitializedAfterFirstTrial = 9
        UpdateScreen = 10
        NumIterations = 11
        NumIterationsInCompletedSimulation = 12
        NumTrialUnderWay = 13
        WatcherSentCommandToShowItModally = 15
        ConstraintSolverQuery = 16
        TellWatcherToStopTimer = 17
        WatcherStoppedTimer = 18
        InconsistentConstraintsQuery = 20
        EFNumOptimizationUnderWay = 21
        EFCurrentConstrainingValue = 22
    End Enum

#End Region

    ''' <summary>
    ''' Zeroes out any resources in use (we are now finished using the unit).
    ''' </summary>
    Public Shared Sub ClearXLWatcherChannels()
        ' Any exception is swallowed, so a failure at channel i silently leaves channels i through
        ' 22 with their previous values.
        Try
            For i As Short = 1 To MAX_CHANNEL_NUMBER
                ' Every slot is reset through the Double writer, even slots the properties below
                ' access as Boolean or Integer.
                EvLib.EvWriteTempDataDouble(i, 0)
            Next
        Catch ex As Exception

        End Try

    End Sub

#Region "Temporary Data Channels used to communicate between XL or XL Watcher and the Evolver Thread"

    ''' <summary>
    ''' Set to TRUE at End to generate Optimization Summary
    ''' </summary>

    Public Shared Property WatcherXLChannel_AtEndGenerateOptimizationSummary As Boolean
        Get
            ' Boolean channels such as this one use the Boolean reader and writer, and all
            ' accesses to one channel in this class use the same typed pair.
            Return EvLib.EvReadTempDataBoolean(XLWatcherChannels.AtEndGenerateOptimizationSummary)
        End Get
        Set
            EvLib.EvWriteTempDataBoolean(XLWatcherChannels.AtEndGenerateOptimizationSummary, Value)
        End Set
    End Property

    ''' <summary>
    ''' Set to TRUE at End to write the Log of All Trials
    ''' </summary>
    Public Shared Property WatcherXLChannel_AtEndWriteLogOfAllTrials As Boolean
        Get
            Return EvLib.EvReadTempDataBoolean(XLWatcherChannels.AtEndWriteLogOfAllTrials)
        End Get
        Set
            EvLib.EvWriteTempDataBoolean(XLWatcherChannels.AtEndWriteLogOfAllTrials, Value)
        End Set
    End Property

    ''' <summary>
    ''' Set to TRUE at END to write out the log of all Progress Steps.
    ''' </summary>
    Public Shared Property WatcherXLChannel_AtEndWriteLogOfProgressSteps As Boolean
        Get
            Return EvLib.EvReadTempDataBoolean(XLWatcherChannels.AtEndWriteLogOfProgressSteps)
        End Get
        Set
            EvLib.EvWriteTempDataBoolean(XLWatcherChannels.AtEndWriteLogOfProgressSteps, Value)
        End Set
    End Property

    ''' <summary>
    ''' TRUE if First Trial Info is available, else false
    ''' </summary>
    Public Shared Property WatcherXLChannel_FirstTrialInfoAvailable As Boolean
        Get
            Return EvLib.EvReadTempDataBoolean(XLWatcherChannels.FirstTrialInfoAvailable)
        End Get
        Set
            EvLib.EvWriteTempDataBoolean(XLWatcherChannels.FirstTrialInfoAvailable, Value)
        End Set
    End Property

    ''' <summary>
    ''' Set to TRUE after First Trial.
    ''' </summary>
    Public Shared Property WatcherXLChannel_InitializedAfterFirstTrial As Boolean
        Get
            Return EvLib.EvReadTempDataBoolean(XLWatcherChannels.InitializedAfterFirstTrial)
        End Get
        Set
            EvLib.EvWriteTempDataBoolean(XLWatcherChannels.InitializedAfterFirstTrial, Value)
        End Set
    End Property

    ''' <summary>
    ''' To update screeen
    ''' </summary>
    Public Shared Property WatcherXLChannel_UpdateScreen As Boolean
        Get
            Return EvLib.EvReadTempDataBoolean(XLWatcherChannels.UpdateScreen)
        End Get
        Set
            EvLib.EvWriteTempDataBoolean(XLWatcherChannels.UpdateScreen, Value)
        End Set
    End Property

    ''' <summary>
    ''' Tell Watcher To Stop Timer
    ''' </summary>
    Public Shared Property WatcherXLChannel_TellWatcherToStopTimer As Boolean
        Get
            Return EvLib.EvReadTempDataBoolean(XLWatcherChannels.TellWatcherToStopTimer)
        End Get
        Set
            EvLib.EvWriteTempDataBoolean(XLWatcherChannels.TellWatcherToStopTimer, Value)
        End Set
    End Property

    ''' <summary>
    ''' Watcher Stopped Timer
    ''' </summary>
    Public Shared Property WatcherXLChannel_WatcherStoppedTimer As Boolean
        Get
            Return EvLib.EvReadTempDataBoolean(XLWatcherChannels.WatcherStoppedTimer)
        End Get
        Set
            EvLib.EvWriteTempDataBoolean(XLWatcherChannels.WatcherStoppedTimer, Value)
        End Set
    End Property

    ''' <summary>
    ''' Constraint Solver Query
    ''' </summary>
    Public Shared Property WatcherXLChannel_ConstraintSolverQuery As Integer
        Get
            ' Integer-typed channel; it uses the Integer reader and writer instead of the Boolean
            ' ones used for the flag channels above.
            Return EvLib.EvReadTempDataInteger(XLWatcherChannels.ConstraintSolverQuery)
        End Get
        Set
            EvLib.EvWriteTempDataInteger(XLWatcherChannels.ConstraintSolverQuery, Value)
        End Set
    End Property

    ''' <summary>
    ''' Inconsistent Constraints Query
    ''' </summary>
    Public Shared Property WatcherXLChannel_InconsistentConstraintsQuery As Integer
        Get
            Return EvLib.EvReadTempDataInteger(XLWatcherChannels.InconsistentConstraintsQuery)
        End Get
        Set
            EvLib.EvWriteTempDataInteger(XLWatcherChannels.InconsistentConstraintsQuery, Value)
        End Set
    End Property

    ''' <summary>
    ''' Graph All Trials Initial Num Trials Shown
    ''' </summary>
    Public Shared Property WatcherXLChannel_GraphAllTrialsInitialNumTrialsShown As Integer
        Get
            Return EvLib.EvReadTempDataInteger(XLWatcherChannels.GraphAllTrialsInitialNumTrialsShown)
        End Get
        Set
            EvLib.EvWriteTempDataInteger(XLWatcherChannels.GraphAllTrialsInitialNumTrialsShown, Value)
        End Set
    End Property

    ''' <summary>
    '''  Num Last Trials To Show
    ''' </summary>
    Public Shared Property WatcherXLChannel_NumLastTrialsToShow As Integer
        Get
            Return EvLib.EvReadTempDataInteger(XLWatcherChannels.NumLastTrialsToShow)
        End Get
        Set
            EvLib.EvWriteTempDataInteger(XLWatcherChannels.NumLastTrialsToShow, Value)
        End Set
    End Property

    ''' <summary>
    '''  Solution To Keep
    ''' </summary>
    Public Shared Property WatcherXLChannel_SolutionToKeep As Integer
        Get
            Return EvLib.EvReadTempDataInteger(XLWatcherChannels.SolutionToKeep)
        End Get
        Set
            EvLib.EvWriteTempDataInteger(XLWatcherChannels.SolutionToKeep, Value)
        End Set
    End Property

    ''' <summary>
    ''' Best Trial Number
    ''' </summary>
    Public Shared Property WatcherXLChannel_BestTrialNumber As Double
        Get
            ' Counters and trial numbers from here on are carried as Double through the Double
            ' reader and writer, even where the name suggests a whole number.
            Return EvLib.EvReadTempDataDouble(XLWatcherChannels.BestTrialNumber)
        End Get
        Set
            EvLib.EvWriteTempDataDouble(XLWatcherChannels.BestTrialNumber, Value)
        End Set
    End Property

    ''' <summary>
    ''' Same channel pattern for the values stored in channels 21 and 22, which are used by the
    ''' routines whose names carry the EF prefix.
    ''' </summary>
    Public Shared Property WatcherXLChannel_EFNumOptimizationUnderWay As Double
        Get
            Return EvLib.EvReadTempDataDouble(XLWatcherChannels.EFNumOptimizationUnderWay)
        End Get
        Set
            EvLib.EvWriteTempDataDouble(XLWatcherChannels.EFNumOptimizationUnderWay, Value)
        End Set
    End Property

    Public Shared Property WatcherXLChannel_EFCurrentConstrainingValue As Double
        Get
            Return EvLib.EvReadTempDataDouble(XLWatcherChannels.EFCurrentConstrainingValue)
        End Get
        Set
            EvLib.EvWriteTempDataDouble(XLWatcherChannels.EFCurrentConstrainingValue, Value)
        End Set
    End Property

    Public Shared Property WatcherXLChannel_NumIterations As Double
        Get
            Return EvLib.EvReadTempDataDouble(XLWatcherChannels.NumIterations)
        End Get
        Set
            EvLib.EvWriteTempDataDouble(XLWatcherChannels.NumIterations, Value)
        End Set
    End Property
    Public Shared Property WatcherXLChannel_NumIterationsInCompletedSimulation As Double
        Get
            Return EvLib.EvReadTempDataDouble(XLWatcherChannels.NumIterationsInCompletedSimulation)
        End Get
        Set
            EvLib.EvWriteTempDataDouble(XLWatcherChannels.NumIterationsInCompletedSimulation, Value)
        End Set
    End Property

    Public Shared Property WatcherXLChannel_NumTrialUnderWay As Double
        Get
            Return EvLib.EvReadTempDataDouble(XLWatcherChannels.NumTrialUnderWay)
        End Get
        Set
            EvLib.EvWriteTempDataDouble(XLWatcherChannels.NumTrialUnderWay, Value)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Same pattern for channel 15. It sits outside the region, but ClearXLWatcherChannels still
    ''' resets it.
    ''' </summary>
    Public Shared Property WatcherXLChannel_WatcherSentCommandToShowItModally As Double
        Get
            Return EvLib.EvReadTempDataDouble(XLWatcherChannels.WatcherSentCommandToShowItModally)
        End Get
        Set
            EvLib.EvWriteTempDataDouble(XLWatcherChannels.WatcherSentCommandToShowItModally, Value)
        End Set
    End Property

    ''' <summary>
    ''' Forwards to EvPopSetRunStatus using the global g_ProductContext rather than a
    ''' caller-supplied context.
    ''' </summary>
    Friend Shared Sub SetRunningState(ByVal p_Pophandle As Integer, ByVal p_RunStatus As EvRunStatus)
        EvLib.EvPopSetRunStatus(g_ProductContext, p_Pophandle, p_RunStatus)
    End Sub


    ''' <summary>
    ''' Gets the more valuable of two optimization solutions from their respective logs.
    ''' </summary>
    ''' <param name="p_Context">Product context</param>
    ''' <param name="p_WhichSolution">Specifies whether to retrieve the original, the best or the last solution.</param>
    ''' <param name="p_LogFileName">Log file path</param>
    ''' <param name="p_TrialCount">Number of trials in the log</param>
    ''' <param name="p_ProgressStep">Number of progress steps in the log</param>
    ''' <param name="p_ElapsedTime">Output - Elapsed time (seconds) of the best trial in the log</param>
    ''' <param name="p_ValueWithoutPenalties">Output - The objective cell value without (before) penalties</param>
    ''' <param name="p_ValueWithPenalties">Output - The objective cell value with (after) penalties</param>
    ''' <param name="p_TrialNumber">Output - The trial number in which the best result occurred</param>
    ''' <param name="p_ConstraintArray1">Output - The constraint values without penalty for the best solution</param>
    ''' <param name="p_ConstraintArray2">Output - The constraint values after penalty for the best solution</param>
    ''' <param name="p_ConstraintArray3">Output - The translated constraint values for baseline choices targeting at least a certain value</param>
    ''' <param name="p_AdjustableCellValues">Output - An array containing the values of all adjustable cells for the solution</param>
    ''' <param name="p_ExtraData">Output - Data structure containing optimization information for logging purposes</param>
    Friend Shared Function GetOptimizationResult(ByVal p_Context As ProductContext, ByVal p_WhichSolution As OptimizerWhichSolution, ByVal p_LogFileName As String, ByRef p_TrialCount As Integer, ByRef p_ProgressStep As Integer,
                                                 ByRef p_ElapsedTime As Integer, ByRef p_ValueWithoutPenalties As Double, ByRef p_ValueWithPenalties As Double, ByRef p_TrialNumber As Integer,
                                                 ByRef p_ConstraintArray1() As Double, ByRef p_ConstraintArray2() As Double, ByRef p_ConstraintArray3() As Double, ByRef p_AdjustableCellValues() As Double,
                                                 ByRef p_ExtraData As ExtraLogDataType) As Boolean

        ' Holds the return code of each EvLib call; the code from the count call is replaced by
        ' the code from the read call.
        Dim l_Err As Integer
        Dim l_Answer As Boolean = False

        Try

            ' Fills the caller's ByRef p_TrialCount and p_ProgressStep first, because the record
            ' index chosen below is derived from them. The caller therefore gets the counts back
            ' even when the function returns False.
            l_Err = EvLogGetRecordCountsWVB(p_Context, p_LogFileName, p_TrialCount, p_ProgressStep)

            ' Default values if p_WhichSolution matches none of the cases below: record 0 with
            ' flag 0, which means the first progress-step record.
            Dim l_RecordNumber As Integer = 0
            Dim l_TrialOrProgressStepsFlag As Integer = 0

            Select Case p_WhichSolution
                Case OptimizerWhichSolution.Original
                    ' An empty trial log has no original record, so the function returns False
                    ' before any read. The Finally block still runs.
                    If p_TrialCount <= 0 Then
                        Return False
                    End If
                    ' Original is the first trial record. A flag of -1 tells EvLogReadRecordWVB to
                    ' index into trials, and 0 tells it to index into progress steps.
                    l_RecordNumber = 0
                    l_TrialOrProgressStepsFlag = -1    'trials

                Case OptimizerWhichSolution.Best
                    If p_ProgressStep <= 0 Then
                        Return False
                    End If
                    ' Best is the last progress step, because a step is logged each time the
                    ' result improves. For example, with 7 progress steps the code reads step
                    ' record 6.
                    l_RecordNumber = p_ProgressStep - 1
                    l_TrialOrProgressStepsFlag = 0    'progress steps

                Case OptimizerWhichSolution.Last
                    If p_TrialCount <= 0 Then
                        Return False
                    End If
                    ' Last is the final trial record, for example record 49 when the log holds 50
                    ' trials.
                    l_RecordNumber = p_TrialCount - 1
                    l_TrialOrProgressStepsFlag = -1    'trials

            End Select

            p_Context.DebugLog.WriteText("Getting optimization results")
            p_Context.DebugLog.WriteText($"About to call EVLogReadRecordWVB LogPath={p_LogFileName} recordNumber={CType(l_RecordNumber, String)} TrialOrProgressStepNumber={CType(l_TrialOrProgressStepsFlag, String)}")
            ' Fills all the ByRef outputs, including the constraint arrays, adjustable-cell values
            ' and extra data, directly from the chosen record.
            l_Err = EvLogReadRecordWVB(p_Context, p_LogFileName, l_RecordNumber, l_TrialOrProgressStepsFlag, p_ElapsedTime,
                          p_ValueWithoutPenalties, p_ValueWithPenalties, p_TrialNumber, p_ConstraintArray1, p_ConstraintArray2, p_ConstraintArray3,
                                p_AdjustableCellValues, p_ExtraData)

            p_Context.DebugLog.WriteText($"EvLogReadRecordWVB returned rc={CType(l_Err, String)}")
            If l_Err <> 0 Then
                ' A nonzero code is passed to LogEvLibError. If that call returns normally,
                ' execution continues and the function still reports True.
                LogEvLibError(p_Context, System.Reflection.MethodBase.GetCurrentMethod().Name, "EvLogReadRecordWVB", l_Err, True)
            End If

            ' Reached only after the read call, and LogEvLibError if it ran, have completed
            ' without an exception.
            l_Answer = True

        Catch ex As Exception
            ' An exception is logged here and not rethrown, so the caller sees only a False
            ' return.
            p_Context.DebugLog.WriteText($"ERROR - {ex.Message}")
        Finally
            ' Because this is in Finally, it runs on every exit path, including the early Return
            ' False branches above.
            p_Context.DebugLog.IndentSubtract()
            p_Context.DebugLog.WriteText("Getting optimization results finished")
        End Try

        Return l_Answer

    End Function

    ''' <summary>
    ''' Retrieves miscellaneous information to describe the current investment frontier.
    ''' </summary>
    ''' <param name="p_Context">Product ocntext</param>
    ''' <param name="p_LogFileName">Log file path</param>
    ''' <param name="p_NumChormosomes">Output - The number of chromosomes</param>
    ''' <param name="p_NumGenesPerOrganism">Output - The number of genes per chorosome (i.e., number of decision variables)</param>
    ''' <param name="p_NumConstraints">Output - The number of constraints</param>
    ''' <param name="p_ExtraDataSize">Output - The size of the extra data structure used for EF</param>
    ''' <returns>True on successful retrieval, false otherwise</returns>
    Friend Shared Function GetOptCounters(ByVal p_Context As ProductContext, ByVal p_LogFileName As String,
                                                ByRef p_NumChormosomes As Integer, ByRef p_NumGenesPerOrganism As Integer,
                                                ByRef p_NumConstraints As Integer, ByRef p_ExtraDataSize As Integer) As Boolean


        ' Assigning to the function name sets the return value. It stays False unless the Try
        ' block gets through to its last statement.
        GetOptCounters = False

        Try

            p_Context.DebugLog.WriteText($"About to call EvLogGetCountsWVB LogPath={p_LogFileName}")
            ' The counts come back through the caller's ByRef arguments. The call itself and the
            ' error logging use g_ProductContext, while the debug messages use p_Context.
            Dim l_ReturnCode As Integer = EvLogGetCountsWVB(g_ProductContext, p_LogFileName, p_NumChormosomes, p_NumGenesPerOrganism, p_NumConstraints, p_ExtraDataSize)
            p_Context.DebugLog.WriteText($"EvLogGetCountsWVB returned rc={CType(l_ReturnCode, String)}")
            If l_ReturnCode <> 0 Then
                LogEvLibError(g_ProductContext, Reflection.MethodBase.GetCurrentMethod().Name, "EvLogGetCountsWVB", l_ReturnCode, True)
            End If

            ' Set once the count call has returned and any error logging has finished. An
            ' exception before this point leaves the result False.
            GetOptCounters = True

        Catch ex As Exception
            p_Context.DebugLog.WriteText($"ERROR - {System.Reflection.MethodBase.GetCurrentMethod().Name} Error message: {ex.Message}")
        Finally

            p_Context.DebugLog.WriteText("Getting optimization counter finished")

        End Try

    End Function

    ''' <summary>
    ''' Given the type of solution (Best, Original, Last) return its "user facing" string representation.
    ''' </summary>
    Friend Shared Function WhichSolutionToDisplayString(ByVal p_WhichSolution As OptimizerWhichSolution, ByVal p_Context As ProductContext) As String
        ' Builds a new localized string table on every call, in p_Context's language. The labels
        ' are looked up by the keys used in the cases below.
        Dim l_StringTable As New StringServer(CType(12, LocalizedStringCategory), "OptWatcher_Utilities", p_Context.Language)
        Select Case p_WhichSolution
            Case OptimizerWhichSolution.Best
                Return l_StringTable.ResourceString("Best")
            Case OptimizerWhichSolution.Original
                Return l_StringTable.ResourceString("Original")
            Case OptimizerWhichSolution.Last
                Return l_StringTable.ResourceString("Last")
            Case Else
                ' Any enum value other than Best, Original or Last raises an exception instead of
                ' returning an empty label.
                Throw New ArgumentOutOfRangeException
        End Select
    End Function

    ''' <summary>
    ''' Returns the penalised objective value of the last progress step recorded for one
    ''' constraining-value index, that is, one point on the frontier. The same read also fills the
    ''' step count, the trial number, the adjustable-cell values and the unpenalised value through
    ''' ByRef arguments.
    ''' </summary>
    Friend Shared Function Log_EFGetFrontierSolution(ByVal p_Context As ProductContext, ByVal p_LogPath As String, ByVal p_ConstrainingValueIndex As Integer,
                                                     ByRef p_ProgressStepNum As Integer, ByRef p_TrialNumber As Integer, ByRef p_AdjustableCellValues() As Double, ByRef p_BestValueWithoutPenalties As Double) As Double

        Dim l_TrialCount As Integer
        Dim l_TrialOrProgressStepNumber As Integer
        Dim l_RecordNumber As Integer
        Dim l_ElapsedTime As Integer
        Dim l_ExtraData As ExtraLogDataType
        ' NaN is the result when the index has no progress steps or an error occurs before the
        ' read. It lets callers tell "no point" apart from a real value such as 0.
        Log_EFGetFrontierSolution = Double.NaN
        Dim l_ConstraintArray1() As Double = {}
        Dim l_ConstraintArray2() As Double = {}
        Dim l_ConstraintArray3() As Double = {}

        ' Any runtime error jumps to ErrorHandler and the function returns its value at that
        ' moment, so a failed read can still return NaN.
        On Error GoTo ErrorHandler

        ' Get best solution
        p_Context.DebugLog.WriteText($"Log_EFGetFrontierSolution, About to call EvLogGetRecordCounts2WVB with log path: {p_LogPath}")
        ' The count call is given the constraining-value index and returns that index's
        ' progress-step count in l_TrialOrProgressStepNumber.
        Dim lErr As Integer = EvLogGetRecordCounts2WVB(p_Context, p_LogPath, l_TrialCount, p_ConstrainingValueIndex, l_TrialOrProgressStepNumber)
        p_Context.DebugLog.WriteText($"EvLogGetRecordCounts2WVB returned TrialCount={l_TrialCount}, l_TrialOrProgressStepNumber={l_TrialOrProgressStepNumber}, rc={lErr}")
        If lErr <> 0 Then
            LogEvLibError(p_Context, "Log_EFGetFrontierSolution", "EvLogGetRecordCounts2WVB", lErr, True)
        End If

        'Number of progress steps exist
        If l_TrialOrProgressStepNumber > 0 Then

            ' Zero-based index of the last step. For example, if index 3 has 5 steps, record 4 is
            ' read and p_ProgressStepNum is set to 5.
            l_RecordNumber = l_TrialOrProgressStepNumber - 1
            ' p_ProgressStepNum and p_TrialNumber are left untouched when there are no steps, so
            ' callers should rely on the NaN result instead.
            p_ProgressStepNum = l_TrialOrProgressStepNumber

            p_Context.DebugLog.WriteText($"About to call EvLogReadRecordWVB with LogPath={p_LogPath}, recordNumber={l_RecordNumber}, p_ConstrainingValueIndex={p_ConstrainingValueIndex}")
            ' The constraining-value index goes in the slot where GetOptimizationResult passes -1
            ' or 0. The function's own return variable is passed as the with-penalties output, so
            ' the read writes the result directly.
            lErr = EvLogReadRecordWVB(p_Context, p_LogPath, l_RecordNumber, p_ConstrainingValueIndex, l_ElapsedTime, p_BestValueWithoutPenalties, Log_EFGetFrontierSolution,
                                        p_TrialNumber, l_ConstraintArray1, l_ConstraintArray2, l_ConstraintArray3, p_AdjustableCellValues, l_ExtraData)
            p_Context.DebugLog.WriteText($"EvLogReadRecordWVB returned rc={lErr}, l_Answer={Log_EFGetFrontierSolution}")
            If lErr <> 0 Then
                LogEvLibError(p_Context, "Log_EFGetFrontierSolution", "EvLogReadRecordWVB", lErr, True)
            End If

        End If

ErrorHandler:

    End Function

    ''' <summary>
    ''' Reads only the trial count from the log and discards the progress-step count. There is no
    ''' error handler, so exceptions from the count call reach the caller.
    ''' </summary>
    Friend Shared Function Log_GetTrialCount(ByVal p_Context As ProductContext, ByVal p_LogPath As String) As Integer

        Dim l_TrialCount As Integer
        Dim l_ProgressStepCount As Integer
        Dim lErr As Integer

        p_Context.DebugLog.WriteText($"Log_GetTrialCount, About to call EvLogGetRecordCountsWVB with log path: {p_LogPath}")
        lErr = EvLogGetRecordCountsWVB(p_Context, p_LogPath, l_TrialCount, l_ProgressStepCount)
        p_Context.DebugLog.WriteText($"EvLogGetRecordCountsWVB returned TrialCount={l_TrialCount}, l_TrialOrProgressStepNumber={l_ProgressStepCount}, rc={lErr}")
        If lErr <> 0 Then
            LogEvLibError(p_Context, "Log_GetTrialCount", "EvLogGetRecordCountsWVB", lErr, True)
        End If

        Return l_TrialCount

    End Function

    ''' <summary>
    ''' Same call as Log_GetTrialCount, but returns the progress-step count instead. Its log
    ''' messages carry the Log_GetTrialCount name.
    ''' </summary>
    Friend Shared Function Log_GetProgressStep(ByVal p_Context As ProductContext, ByVal p_LogPath As String) As Integer

        Dim l_TrialCount As Integer
        Dim l_ProgressStepCount As Integer
        Dim lErr As Integer

        p_Context.DebugLog.WriteText($"Log_GetTrialCount, About to call EvLogGetRecordCountsWVB with log path: {p_LogPath}")
        lErr = EvLogGetRecordCountsWVB(p_Context, p_LogPath, l_TrialCount, l_ProgressStepCount)
        p_Context.DebugLog.WriteText($"EvLogGetRecordCountsWVB returned TrialCount={l_TrialCount}, l_TrialOrProgressStepNumber={l_ProgressStepCount}, rc={lErr}")
        If lErr <> 0 Then
            LogEvLibError(p_Context, "Log_GetTrialCount", "EvLogGetRecordCountsWVB", lErr, True)
        End If

        Return l_ProgressStepCount

    End Function

    ''' <summary>
    ''' Get the most recent valid trial count
    ''' </summary>
    Friend Shared Function Log_GetValidTrialCount(ByVal p_Context As ProductContext, ByVal p_LogPath As String) As Integer

        Dim l_TrialOrProgressStepNumber As Integer
        Dim l_RecordNumber As Integer
        Dim l_ElapsedTime As Integer
        Dim l_ExtraData As ExtraLogDataType
        Dim l_ValueWithPenalties As Double
        Dim l_ValueWithoutPenalties As Double
        Dim l_ConstraintArray1() As Double = Nothing
        Dim l_ConstraintArray2() As Double = Nothing
        Dim l_ConstraintArray3() As Double = Nothing
        Dim l_AdjustableCellValues() As Double = Nothing
        Dim l_TrialNumber As Integer
        Dim lErr As Integer

        On Error GoTo ErrorHandler

        ' An empty log gives -1, so the read is skipped.
        l_RecordNumber = Log_GetTrialCount(p_Context, p_LogPath) - 1

        If l_RecordNumber >= 0 Then

            ' -1 selects the trial records, so the final trial is read, for example record 49 of
            ' 50.
            l_TrialOrProgressStepNumber = -1    'trials
            p_Context.DebugLog.WriteText($"About to call EvLogReadRecordVB with LogPath={p_LogPath}, recordNumber={l_RecordNumber}, TrialOrProgressStepNumber={l_TrialOrProgressStepNumber}")
            ' Only l_ExtraData is used from this read; every other output is filled and then
            ' discarded.
            lErr = EvLogReadRecordWVB(p_Context, p_LogPath, l_RecordNumber, l_TrialOrProgressStepNumber, l_ElapsedTime,
                                      l_ValueWithoutPenalties, l_ValueWithPenalties, l_TrialNumber,
                                      l_ConstraintArray1, l_ConstraintArray2, l_ConstraintArray3, l_AdjustableCellValues, l_ExtraData)
            p_Context.DebugLog.WriteText($"EvLogReadRecordVB returned rc={lErr}")
            If lErr <> 0 Then
                LogEvLibError(p_Context, "Log_GetValidTrialCount", "EvLogReadRecordVB", lErr, True)
            End If

        End If

' Both normal completion and any runtime error arrive here, so the function returns whatever
' ValidTrialCount holds at that point.
ErrorHandler:

        ' This value is filled only when at least one trial exists and the read has completed.
        Return l_ExtraData.ValidTrialCount

    End Function

    ''' <summary>
    ''' Returns the number of progress steps recorded for one constraining-value index, that is, one
    ''' frontier point.
    ''' </summary>
    Friend Shared Function Log_EFGetProgressStepCount(ByVal p_Context As ProductContext, ByVal p_LogPath As String, ByVal p_ConstrainingValueIndex As Integer) As Integer

        Dim l_TrialCount As Integer

        ' On any runtime error the function returns its return variable as it stands: 0 if the
        ' count call never assigned it.
        On Error GoTo ErrorHandler

        Dim lErr As Integer
        p_Context.DebugLog.WriteText($"Log_EFGetProgressStepCount, About to call EvLogGetRecordCounts2WVB with log path: {p_LogPath}")
        ' The function's return variable is passed as the ByRef output, so the count written by
        ' EvLib becomes the result with no separate assignment.
        lErr = EvLogGetRecordCounts2WVB(p_Context, p_LogPath, l_TrialCount, p_ConstrainingValueIndex, Log_EFGetProgressStepCount)
        p_Context.DebugLog.WriteText($"EvLogGetRecordCounts2WVB returned TrialCount={l_TrialCount}, l_TrialOrProgressStepNumber={Log_EFGetProgressStepCount}, rc={lErr}")
        If lErr <> 0 Then
            LogEvLibError(p_Context, "Log_EFGetProgressStepCount", "EvLogGetRecordCounts2WVB", lErr, True)
        End If

ErrorHandler:

    End Function

    ''' <summary>
    ''' Hide Table Layout Panel Rows
    ''' </summary>
    Public Shared Function HideTableLayoutRows(ByVal p_TableLayoutControl As System.Windows.Forms.TableLayoutPanel, ByVal p_ListRows As List(Of Integer)) As Integer

        ' Running total of the heights that are being collapsed, which the caller can use to
        ' shrink the form by the same amount.
        Dim l_TotalHeight As Integer = 0
        Dim l_RowStyle As System.Windows.Forms.RowStyle

        For Each i As Integer In p_ListRows
            ' A row index outside the RowStyles collection throws, and this method has no handler
            ' for it.
            l_RowStyle = p_TableLayoutControl.RowStyles(i)
            ' Switching to Absolute before zeroing makes a height of 0 collapse the row whatever
            ' its earlier size type.
            l_RowStyle.SizeType = SizeType.Absolute
            ' Adds the height before it is cleared, so a duplicate index adds 0 the second time.
            ' For example, rows 2 and 4 at 30 and 25 give 55, and listing row 2 twice still gives
            ' 55.
            l_TotalHeight += CInt(l_RowStyle.Height)
            l_RowStyle.Height = 0
            l_RowStyle = Nothing
        Next i

        ' Hiding the controls as well stops them from drawing or taking focus inside a zero-height
        ' row.
        For Each c As System.Windows.Forms.Control In p_TableLayoutControl.Controls
            ' GetRow returns the row where a control starts, so a control that spans rows stays
            ' visible unless its first row is in the list.
            If p_ListRows.Contains(p_TableLayoutControl.GetRow(c)) Then
                c.Visible = False
            End If
        Next

        Return l_TotalHeight

    End Function

End Class
