Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Native 'UnsafeNativeMethods
Imports Galvator.Evolver.Main
Imports Galvator.Evolver.Progress
Imports vb = Microsoft.VisualBasic

Imports com.opttek.optquest
Imports com.opttek.optquest.Model
Imports com.opttek.optquest.OptSimulation
Imports com.opttek.opttype

Partial Public Class OptimizationRunServer

#Region " OptQuest Engine Methods"

    ''' <summary>
    ''' This never throws. Failures are reported through the ByRef flag and message, and only
    ''' COptQuestException sets the error code. The returned server is Nothing if construction
    ''' failed.
    ''' </summary>
    Private Function Optimize_OptQuest_Try(ByVal p_PassLinearConstraintsToOptQuest As Boolean, _
                                           ByVal p_TightenSharpLinearConstraintsPassedToOptQuest As Boolean, _
                                           ByVal p_TightenNonSharpLinearConstraintsPassedToOptQuest As Boolean, _
                              ByRef p_ExceptionThrown As Boolean, ByRef p_ExceptionMessage As String, _
                              ByRef p_OptQuestExceptionCode As Integer) As OptQuestServer
        Dim l_OptQuestServer As OptQuestServer = Nothing
        Try
            ' Initialization tasks to be done before optimization
            l_OptQuestServer = New OptQuestServer(m_Context, OptQuestSettings, False, 0)
            Call l_OptQuestServer.PassSettings(p_PassLinearConstraintsToOptQuest, p_TightenSharpLinearConstraintsPassedToOptQuest, p_TightenNonSharpLinearConstraintsPassedToOptQuest, False, 0, 0)

            ' m_OptQuestServer is WithEvents, so its events are handled only while Optimize runs.
            ' The Finally block unhooks them even when Optimize fails.
            m_OptQuestServer = l_OptQuestServer
            l_OptQuestServer.Optimize()
            'trap a condition where we think the model is solved yet OQ claims infeasible after 0 solutions generated
            If (m_Context.OptRunInfo.NumTrialUnderWay < 1.0R) Then
                Throw New PalDisplayableException("OptQuest did not generate any solutions.")
            End If


        Catch exception As COptQuestException
            'if we get an exception on setting settings then it came from our side with a nice message and error number
            p_ExceptionThrown = True
            p_ExceptionMessage = exception.Message
            p_OptQuestExceptionCode = exception.ErrorNumber()

        Catch Exception As Exception
            p_ExceptionThrown = True
            p_ExceptionMessage = Exception.Message

        Finally

            m_OptQuestServer = Nothing

        End Try

        Return l_OptQuestServer

    End Function

    ''' <summary>
    ''' Sets OptQuest settings, and runs a Linear Assignment optimization
    ''' </summary>
    ''' <returns>boolean: True if solution found, false otherwise</returns>
    ''' <remarks>can throw exceptions</remarks>
    Public Function OptQuest_PerformLinearOptimization() As Boolean
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest_PerformLinearOptimization, Entering")

        Dim l_OptQuestServerWithoutEvents As OptQuestServer
        Try
            l_OptQuestServerWithoutEvents = New OptQuestServer(m_Context, OptQuestSettings, False, 0)
            ' The server is kept in a field without events so RunLinearProgrammingInInterface can
            ' reuse it later.
            m_OptQuestServerWithoutEvents = l_OptQuestServerWithoutEvents

            Call l_OptQuestServerWithoutEvents.PassSettings(True, True, False, True, -1000, -1000)
            l_OptQuestServerWithoutEvents.Optimize()
        Catch e As Exception
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest_PerformLinearOptimization exception: " + e.ToString())
            Return False   'some kind of error so we don't go on
        End Try

        Dim l_Success As Boolean
        ' Success requires exactly one completed iteration that ended by reaching the specified
        ' simulation count. On failure the previously stored linear solution is left as it was.
        l_Success = (l_OptQuestServerWithoutEvents.GetNumberofCompletedIterations() = 1) And (l_OptQuestServerWithoutEvents.GetTerminationReason() = OptQuestServer.OptQuestTerminationReason.SpecifiedSimCount)
        If (l_Success) Then
            ' One slot per gene. OptRunInfo receives the same array reference, not a copy.
            ReDim m_AllAdjustableCells_LinearSolution(m_Context.OptRunInfo.NumGenes - 1)
            l_OptQuestServerWithoutEvents.GetSolutionVariableValues(l_OptQuestServerWithoutEvents.GetBestSolution(), m_AllAdjustableCells_LinearSolution)
            m_Context.OptRunInfo.AllAdjustableCells_LinearSolution = m_AllAdjustableCells_LinearSolution
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(m_AllAdjustableCells_LinearSolution, "m_AllAdjustableCells_LinearSolution", 100)
        End If

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest_PerformLinearOptimization returning " & l_Success)
        Return l_Success

    End Function

    ''' <summary>
    ''' This requires OptQuest_PerformLinearOptimization to have run first, because it uses the
    ''' server that method stored in m_OptQuestServerWithoutEvents.
    ''' </summary>
    Friend Sub RunLinearProgrammingInInterface()
        'Does one complete optimization, typically on a numeric subset of cells of the loaded workbook. This function is intended to be used when the usual optimization model has a very large number of NUMERIC decision variables. It makes a lot of sense to solve a subset of the problem numerically using linear programming. If the problem is a linear one, it is solved exactly. If the optimization model has some non-linear behavior, this is still useful as an initial step to substantially reduce the running time for the much larger full numerical optimization
        'when we get here, the user has already set up a linear problem


        m_Context.OptRunInfo.OQRunningLinearProgrammingInInterface = True
        Try

            m_OptQuestServerWithoutEvents.Optimize_OptQuest_Evaluate(Nothing)
            m_OptQuestServerWithoutEvents.Optimize_OptQuest_MonitorStatus(Nothing)
            ' A StopReason of 0 means nothing has stopped the run, so the next step is still
            ' needed.
            If m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = 0 Then
                If Not OptQuestUtils.OptQuest_LinearSolutionAndOriginalAdjustableCellValuesAreSignificantlyDifferent(m_Context) Then
                    'the optimal solution found by the linear solve is
                    '  very close to my input values
                    'So seeing my own input values and calling the model solved after one iteration => doesn't make much sense. Let's let normal optimization
                    ' do the first iteration
                    m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.OptimizationStop_LinearModel_LittleImprovement
                End If
                ' do a second numeric pass
                'THIS IS NEEDED BECAUSE OptQuest assumes any integer cell you mark as such is a RANGE Cell and thus its location is not stored in the sim result.
                '   to fix that we have to convert bact ot NUMBERS
                '        the end of OptQuest LP things it is done and you pick up the solution in the cell
                '   now do a numeric pass so OptQuest will convert the range cell to a number cell and capture the cell location

                If m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = 0 Then
                    m_OptQuestServerWithoutEvents.Optimize_OptQuest_Evaluate(Nothing)
                    m_OptQuestServerWithoutEvents.Optimize_OptQuest_MonitorStatus(Nothing)
                    If m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = 0 Then
                        m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.OptimizationStop_LinearModel_LittleImprovement
                    End If
                End If

            End If
        Catch e As Exception
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("RunLinearProgrammingInInterface exceptions " + e.ToString())
            Throw New PalException("RunLinarProgrammingInInterface, Error: " & e.ToString())
        Finally
            ' This is reset even when an exception is rethrown, so the flag never stays set after
            ' a failed linear run.
            m_Context.OptRunInfo.OQRunningLinearProgrammingInInterface = False
        End Try
    End Sub


#End Region

#Region " EF Methods"

    Private Sub Optimize_OptQuest_EFRun()
        ' Do a solution via OptQuest
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun: entering")

        'CONVERT 11.5
        Try
            ' Initialization tasks to be done before optimization
            m_EFServer = New OptQuestServer(m_Context, OptQuestSettings, False, 0)
            Call m_EFServer.PassSettings(True, True, False, False, 0, 0)

        Catch Exception As Exception
            Throw New PalException("Error while setting up OptQuest EF Run: " & Exception.Message)
        End Try

        'CONVERT 11.6
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun: done passing settings")

        Dim l_OptModel As OptModelInMemory

        Dim l_TrialsStarted As Integer
        Do


            l_OptModel = m_Context.OptRunInfo.CurrentOptModel
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun beginning of loop")

            EF_SetApplicationStateBeforeOptimization()
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun loop, EF_SetApplicationStateBeforeOptimization returned")
            ' This snapshot of the trial count lets the check after the optimization detect an
            ' iteration that produced no new trials.
            l_TrialsStarted = CInt(l_OptModel.Results.NumTrials)

            Try
                ' Only the first optimization of the run starts OptQuest. Later ones continue the
                ' same session after ChangeVariableConstraint has been called on it.
                If (l_OptModel.EFRunInfo.EFNumOptimizationUnderWay = 1) Then
                    'CONVERT 11.7
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun: about to call Optimize")
                    m_EFServer.Optimize()
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun: Optimize returned")
                Else
                    'CONVERT 11.8
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun: about to call ContinueOptimize")
                    m_EFServer.ContinueOptimize()
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun: ContinueOptimize returned")
                End If
            Catch OptQuestException As COptQuestException
                ' Only this error number becomes a message the user sees. All other OptQuest
                ' errors are wrapped with just their error number.
                If OptQuestException.ErrorNumber() = -1201 Then
                    Throw New PalDisplayableException(m_Context.ResourceString(LocalizedStringCategory.MessageBoxDialog, "EvolverApplication_S3410_ErrorMessage_ConstraintCannotBeMet"))
                End If

                Throw New PalException("COptQuestException during OptQuest optimization: " & OptQuestException.ErrorNumber())
            Catch Exception As Exception
                Throw New PalException("Exception during OptQuest optimization: " & Exception.Message)
            End Try

            ' This runs after every optimization, including one that produced no trials, before
            ' the loop decides whether to stop.
            EF_FinalizeOptimizationWithCurrentConstrainingValue()

            'CONVERT 11.9
            'CONVERT 1.30.16: avoid infinite loop in case Optimize function fails to advance the optimization directly.
            'For example this can happen if OptQuestNET gives a "No Solution Possible" message
            'When this happens, NumTrials will not increase, and EFNumOptimizationUnderWay will not either.
            If (l_TrialsStarted = l_OptModel.Results.NumTrials) AndAlso _
                (l_OptModel.EFRunInfo.EFCurrentConstrainingValueIndex = l_OptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1) Then
                l_OptModel.Results.StopReason = OptimizerStopReason.OptimizationStop_LinearModel_LittleImprovement
                Exit Do
            End If
            ' Only these stop reasons end the whole efficient-frontier run. Any other value,
            ' including an unset StopReason, moves on to the next constraining value.
            If (l_OptModel.Results.StopReason = OptimizerStopReason.OptimizationStop_LimitReached) _
               Or (l_OptModel.Results.StopReason = OptimizerStopReason.ButtonPressed) _
               Or (l_OptModel.Results.StopReason = OptimizerStopReason.Progress) _
               Or (l_OptModel.Results.StopReason = OptimizerStopReason.OptimizationStop_MaxFailsReached) _
               Or (l_OptModel.Results.StopReason = OptimizerStopReason.OptimizationStop_InCallback) Then
                Exit Do
            End If

            l_OptModel = Nothing

        Loop

        ' A run whose optimizations all produced zero trials is an error, even when the loop
        ' exited normally.
        If m_Context.OptRunInfo.NumTrialUnderWay < 1.0R Then
            Throw New PalException("OptQuest did not generate any solutions.")
        End If

        'the rethrow code is in OptQuestServer.view.vb and works because m_Context.OptRunInfo.CurrentOptModel.Results.StopReason is non zero
        m_EFServer.StoreTerminationReason()
        ' StoreTerminationReason must run before this, because the rethrow depends on the stored
        ' reason.
        m_EFServer.RethrowOptQuestErrorFromEventHandlerIfNeeded()

    End Sub

    Public Sub EF_SetApplicationStateBeforeOptimization()
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization: Entering")

        With m_Context.OptRunInfo.CurrentOptModel
            ' Per-optimization counters and StopReason are cleared on every loop iteration. That
            ' way the stop checks in Optimize_OptQuest_EFRun only see what this one optimization
            ' produced.
            .EFRunInfo.EFNumTrialUnderWay = 0
            .EFRunInfo.EFNumEvaluatedTrials = 0
            .EFRunInfo.EFNumCompletedTrials = 0
            .Results.StopReason = Nothing
            'These lines need to be AFTER setting .OptRunInfo = 0, otherwise see TQV 30820, TQV 30664, TQV 30682
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization, RunInfo.NumTrials before starting next one: " & .Results.NumTrials)

            ' This must be incremented before the Mod test and the index calculation below,
            ' because both use the new number. The first call makes it 1, and
            ' Optimize_OptQuest_EFRun uses that to call Optimize instead of ContinueOptimize.
            .EFRunInfo.EFNumOptimizationUnderWay += 1
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization, .EFRunInfo.EFNumOptimizationUnderWay for new optimization: " & .EFRunInfo.EFNumOptimizationUnderWay)

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization, .EFRunInfo.EFNumPassUnderWay before new optimization: " & .EFRunInfo.EFNumPassUnderWay)

            ' The first optimization of each pass is the one where EFNumOptimizationUnderWay Mod
            ' the number of constraining values equals 1. For example, with 5 values,
            ' optimizations 1, 6 and 11 start passes 1, 2 and 3, and each of them resets the trial
            ' count per optimization for the new pass.
            If (.EFRunInfo.EFNumOptimizationUnderWay Mod .EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count = 1) Then

                ' So if this is the beginning of a new EF pass, increment the counter
                .EFRunInfo.EFNumPassUnderWay += 1
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization, moving on to next pass: " & .EFRunInfo.EFNumPassUnderWay)

                .EFRunInfo.EFNumTrialsPerOptimizationInCurrentPass = EfficientFrontierUtils.EF_DefaultTrialCountInPass(.EFRunInfo.EFNumPassUnderWay)

                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization, .EFRunInfo.EFNumTrialsPerOptimizationInCurrentPass: " & .EFRunInfo.EFNumTrialsPerOptimizationInCurrentPass)

            End If


            'Here we say that if the user was running optimization 12 and pass 2 it will skip ahead to optimization 13 tentatively
            'this change here and in Evolver Report explains TQV 23780 in an early version -- where we skip these points such that error metrics are out of line AND we do not monitor status
            'note it is crucial in the code later to choose right constraint value at the end but finalize with previous constraining value (to get right slope)

            .EFRunInfo.EFCurrentConstrainingValueIndex = (.EFRunInfo.EFNumOptimizationUnderWay - 1) Mod .EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization, .EFRunInfo.EFCurrentConstrainingValueIndex: " & .EFRunInfo.EFCurrentConstrainingValueIndex)

            .EFRunInfo.EFCurrentConstrainingValue = .EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final(.EFRunInfo.EFCurrentConstrainingValueIndex)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization, .EFRunInfo.EFCurrentConstrainingValue: " & .EFRunInfo.EFCurrentConstrainingValue)

            OptSharedXLWatcherUtils.WatcherXLChannel_EFNumOptimizationUnderWay = .EFRunInfo.EFNumOptimizationUnderWay
            OptSharedXLWatcherUtils.WatcherXLChannel_EFCurrentConstrainingValue = .EFRunInfo.EFCurrentConstrainingValue

        End With

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization: Exiting")

    End Sub

    Public Sub EF_FinalizeOptimizationWithCurrentConstrainingValue()

        ' Register that an EF optimization was completed
        If (m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials > 0) Then
            m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumCompletedOptimizations += 1
        End If
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteFramedText("About to call ChangeVariableConstraint", True, True)
        m_EFServer.ChangeVariableConstraint()

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(".OptQuestServer.ChangeVariableConstraint returned")

    End Sub

#End Region

#Region " Cleanup of optimization"

    ''' <summary>
    ''' Each step has its own Try, so one failing step does not skip the rest of the cleanup.
    ''' </summary>
    Public Sub OptimizationCleanup(ByVal p_ErrorOrCanceledMessage As String)
        Dim l_DeleteResultsOptModel As Boolean = False

        'Note that we will want to delete all the results. If the optimization is being stopped due to a cell error,
        '  the results are often not reliable
        If Not String.IsNullOrEmpty(p_ErrorOrCanceledMessage) Then
            ' Results are deleted only when a message exists and it does not contain "cancel",
            ' compared case-insensitively and culture-invariantly. "Canceled by user" keeps the
            ' results, a cell error message deletes them, and an empty message keeps them.
            l_DeleteResultsOptModel = (CultureInfo.InvariantCulture.CompareInfo.IndexOf(p_ErrorOrCanceledMessage, "cancel", CompareOptions.IgnoreCase) < 0)
        End If

        ' This is cleared first and outside any Try, so the run is always marked as finished.
        m_Context.OptRunInfo.OptimizationInProgress = False
        XLApplication.SetStatusBar(m_Context.ExcelApplication, m_Context.ResourceString(LocalizedStringCategory.MessageBoxDialog, "EvolverApplication_S2439_ProgressMessage_EndOfOptimizationTasks"))

        Try
            If m_Context.OptRunInfo.ModelInWorkbook IsNot Nothing Then m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).EFCellOrFormulaToConstrain_Internal.ClearContents()
        Catch exception As Exception
        End Try
        Try
            ' This writes the best solution back before the results may be disposed below.
            If m_Context.OptStoppingOptions.SolutionToKeep = OptimizerWhichSolution.Best Then
                m_Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel(OptimizerWhichSolution.Best, False)
            End If
        Catch exception As Exception
        End Try

        Try
            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_GA_Clear(m_Context.OptRunInfo.AtomicConstraintObjects.Count)
            Else
                m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_OptQuest_Clear(m_Context.OptRunInfo.AtomicConstraintObjects.Count)
            End If
        Catch exception As Exception
        End Try

        Try
            XLApplication.ClearStatusBar(m_Context.ExcelApplication)
        Catch exception As Exception
        End Try

        If m_OptimizationProgressWindowDisplayed Then
            Try
                Call CloseProgressWindow()
            Catch exception As Exception
            End Try
        End If

        Try
            If l_DeleteResultsOptModel Then
                'clear out data unless it is what the user asked - a save of the report! - TQV 31224 - let the report save system decide what to save
                'lets see its a silent app error - don't bother to dump the unsaveable result to the user - if they ask 
                ' for a report then we will redo the optimization - don't keep those values, they may not check out
                m_Context.OptRunInfo.CurrentOptModel.Results.Dispose()
                ' The reference is cleared after Dispose so the disposed results cannot be reached
                ' through the workbook model.
                m_Context.OptRunInfo.ModelInWorkbook.CurrentOptModel = Nothing
            End If
        Catch Exception As Exception
            'Evolver 7.7.4 if you click Don't Save and just shut the window after an optimization - exceptions get thrown on sniffing the model
        End Try

        Try
            If m_Context.OptRunInfo.PopHandle <> 0 Then
                'TQV 23030 get rid of population file too via basic timer pointer in interface
                DestroyEvolverPopulation(m_Context.OptRunInfo.PopHandle)
            End If
        Catch exception As Exception

        End Try

        Try
            If (Not m_InterfaceState Is Nothing) Then
                m_InterfaceState.Restore(m_Context.ExcelApplication, False)
            End If
        Catch exception As Exception
        End Try

        Try
            m_Context.AppEnabledState = AppEnabledState.FullyEnabled
        Catch exception As Exception
        End Try

        Try
            If m_Context.OptRunInfo.ModelInWorkbook.OptimizationSettings.ViewSettings.MinimizeExcelAtStart Then
                ' UnminimizeExcelWindows does nothing if no windows were minimized, so calling it
                ' here when nothing was minimized has no effect.
                UnminimizeExcelWindows()
            End If
        Catch exception As Exception
        End Try

        m_OptimizationStartedFromGUI = False
        ' This is done last, after every step that uses this instance.
        Globals.g_OptimizationRunServer = Nothing

    End Sub

#End Region

#Region " Utils"

    ''' <summary>
    ''' If exactly one open workbook has a model hidden sheet, it is used. Two or more count as none
    ''' found, and the report-sheet tag is tried next, then the last-used-model tag. Any failure
    ''' leaves the active workbook unchanged.
    ''' </summary>
    Private Sub SwitchToWorkbookWithModelBasedOnReportTags()
        '-- sort though the workbooks until we find one with an optimizer model tag
        ' if we are running exactly one in the front then go there
        ' if not stay and not give the user a vote

        Dim l_OptWorkbook As Excel.Workbook = Nothing
        Dim l_Workbook As Excel.Workbook = Nothing
        Try
            ' See if only one workbook has a model
            For Each l_Workbook In m_Context.ExcelApplication.Workbooks
                If m_Context.KnownWorkbooks.Item(l_Workbook).OptimizerModel.HiddenSheetExists Then
                    If l_OptWorkbook Is Nothing Then
                        l_OptWorkbook = l_Workbook
                    Else
                        ' Already found at least one model. Forget both findings and get out of the loop
                        l_OptWorkbook = Nothing
                        Exit For
                    End If
                End If
            Next
            If l_OptWorkbook Is Nothing Then
                '-- find from a report sheet in this named workbook
                l_OptWorkbook = GetWorkbookFromReportSheet()
            End If
            If l_OptWorkbook Is Nothing Then
                '-- see if we can find in the last modeled started and running
                ' 9.5.4 tq: 37032
                l_OptWorkbook = GetWorkbookFromLastUsedModel()
            End If
            If l_OptWorkbook IsNot Nothing Then
                ' Workbooks found through the tags are checked for a model too before being
                ' activated.
                If m_Context.KnownWorkbooks.Item(l_OptWorkbook).OptimizerModel.HiddenSheetExists Then
                    l_OptWorkbook.Activate()
                    ' Lets the activation be processed before the caller continues.
                    Application.DoEvents()
                End If
            End If
        Catch Exception As Exception
        End Try
    End Sub

    Private Function GetWorkbookFromReportSheet() As Excel.Workbook

        Dim l_OptWorkbook As Excel.Workbook = Nothing
        Dim l_TagString As String = ""

        'we deduce the workbook from the report sheet in the active book
        'if evaluate fails to find the named structure tag we get an exception in the .evaluate call
        Try
            ' If the tag name is missing, or the workbook it names is not open, an exception is
            ' thrown and Nothing is returned.
            l_TagString = CType(m_Context.ExcelApplication.ActiveWorkbook.ActiveSheet, Excel.Worksheet).Evaluate("EvolverReportSheetModelTag")
            l_OptWorkbook = m_Context.ExcelApplication.Workbooks.Item(l_TagString)
        Catch Exception As Exception
        End Try
        Return l_OptWorkbook

    End Function

    Private Function GetWorkbookFromLastUsedModel() As Excel.Workbook

        Dim l_LastUsedWorkbookName As String = ""
        Dim l_OptWorkbook As Excel.Workbook = Nothing

        Try
            ' This reads the tag from the first worksheet of the active workbook, not from the
            ' active sheet.
            l_LastUsedWorkbookName = CType(m_Context.ExcelApplication.ActiveWorkbook.Worksheets.Item(1), Excel.Worksheet).Evaluate("EvolverReportWorkbookLastModelTag")
            l_OptWorkbook = m_Context.ExcelApplication.Workbooks(l_LastUsedWorkbookName)
        Catch Exception As Exception
        End Try

        Return l_OptWorkbook
    End Function

    Private Sub OptQuest_SomeInitializationTasks()
        ' The order is settings first, then the time-keeping population, then the seed.
        OptQuestSettings = New OptQuestSettings(m_Context)
        'First call OptQuest_CreateEvolverPopulationForTimeKeeping to see if population file exists in the first place
        OptQuestUtils.OptQuest_CreateEvolverPopulationForTimeKeeping(m_Context)
        'if we specified a special seed in the model
        OptQuestUtils.OptQuest_SetOptimizationSeed(m_Context)
    End Sub

    Public Sub GA_StoreBooleanInfoInAtomicConstraintObjects()

        Dim l_ModelConstraintIndex As Integer

        For l_ModelConstraintIndex = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1

            With m_Context.OptRunInfo.AtomicConstraintObjects(l_ModelConstraintIndex)
                'constraintArray is filled by CppCallback or INFO_EVALUATE and is used only when evaluating constraints
                .IsMetOnCurrentTrialAsSeenByOptimizationEngine = (m_Context.OptRunInfo.constraintArray(l_ModelConstraintIndex) <> 0)
                ' The flag for the check done outside the engine is copied only in constraint
                ' solver mode. Otherwise it keeps its previous value.
                If m_Context.OptRunInfo.ConstraintSolverMode Then
                    'for KB and SS engine (only) evaluate constraints to determine which trials met hard constraints
                    .IsMetOnCurrentTrial_DeterminedOutsideEngine = .IsMetOnCurrentTrialAsSeenByOptimizationEngine
                End If
            End With

        Next

    End Sub
    Private Function IsChangeConditionMet(ByVal p_BestValueSoFar As Double) As Boolean
        'should not happen but does occasionally for unknown reasons
        'but evolved optimizations break in freeze screen if we just null out so build on the fly
        'TQV 26702, 26703 had to create new progress checker
        If m_ProgressChecker Is Nothing Then         'TQV 26702 had to create new progress checker if null occurs
            ' The checker is created on demand. ProgressMaxChange is divided by 100, so a setting
            ' of 5 is passed as 0.05.
            m_ProgressChecker = New OptProgressChecker(m_Context, m_Context.OptRunInfo.RuntimeGoalType, m_Context.OptRunInfo.RuntimeTargetValue, _
                                                       m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.ProgressTrialCount, _
                                                       m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.ProgressMaxChange / 100, _
                                                       m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.ProgressMaxChangeIsPercent)
        End If
        Return m_ProgressChecker.PassCurrentBestValueAndTellIfInsufficientProgressMade(p_BestValueSoFar)
    End Function

#End Region

    Protected Sub MinimizeExcelWindows()
        m_MinimizedWindows = XLApplication.MinimizeAllWindows(m_Context.ExcelApplication)
    End Sub

    Protected Sub UnminimizeExcelWindows()
        If (Not m_MinimizedWindows Is Nothing) Then
            m_MinimizedWindows.Restore()
            ' Clearing the field makes a second call do nothing.
            m_MinimizedWindows = Nothing
            ' Setting topmost on and then off brings the Excel window to the front without leaving
            ' it always on top.
            WindowAPI.SetTopmost(XLApplication.Hwnd(m_Context.ExcelApplication), True)
            WindowAPI.SetTopmost(XLApplication.Hwnd(m_Context.ExcelApplication), False)
        End If
    End Sub

End Class
