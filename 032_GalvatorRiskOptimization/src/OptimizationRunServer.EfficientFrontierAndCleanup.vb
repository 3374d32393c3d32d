' Runs an efficient-frontier optimization as a series of OptQuest runs, one per constraining
' value, and then tears down the run and its workbook state. Optimize_OptQuest_EFRun creates the
' EF server and loops through three steps. EF_SetApplicationStateBeforeOptimization advances the
' counters and picks the next constraining value. The server then optimizes.
' EF_FinalizeOptimizationWithCurrentConstrainingValue counts the finished run and changes the
' constraint. All steps share state through EFRunInfo and Results on
' m_Context.OptRunInfo.CurrentOptModel. RISKOptimizerCleanup, with StopRiskOpt, resets run flags,
' clears hidden-sheet cells, closes progress UI and releases the engine.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Globalization
Imports System.Windows.Forms
Imports com.opttek.optquest
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Progress

Partial Public Class OptimizationRunServer
    'MEMBER VARIABLES & OBJECTS

    'corresponds to Solver array

    ' MulticoreManager object

    Private Sub Optimize_OptQuest_EFRun()
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun: entering", False)

        Try
            ' Any failure while building the server or passing its settings is rethrown as a
            ' PalException carrying the original message, so the loop below never starts.
            m_EFServer = New OptQuestServer(m_Context, Me.OptQuestSettings, m_MCoreManager, False, 0)
            m_EFServer.PassSettings(True, True, False, 0, 0)
        Catch ex As Exception
            Throw New PalException("Error while setting up OptQuest EF Run: " & ex.Message)
        End Try
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun: done passing settings", False)

        Dim p_CurrentModel As OptModelInMemory
        Dim startRunInfoNumberOfTrials As Integer
        ' Do Until False never ends by its own test; only the two Exit Do checks below or an
        ' exception leave the loop.
        Do Until False
            ' The model is read again on each pass because the reference is set to Nothing at the
            ' end of every iteration.
            p_CurrentModel = m_Context.OptRunInfo.CurrentOptModel
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun beginning of loop", False)
            'FIRST, INCREMENT APPLICATION WAYPOINTS
            EF_SetApplicationStateBeforeOptimization()
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun loop, EF_SetApplicationStateBeforeOptimization returned", False)


            'Run OptQuest APIC code
            startRunInfoNumberOfTrials = CInt(p_CurrentModel.Results.NumTrials)
            Try
                ' EFNumOptimizationUnderWay has just been incremented, so it equals 1 only on the
                ' very first optimization. Every later constraining value continues the same
                ' OptQuest session through ContinueOptimize.
                If p_CurrentModel.EFRunInfo.EFNumOptimizationUnderWay = 1 Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun: about to call Optimize", False)
                    m_EFServer.Optimize()
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun: Optimize returned", False)
                Else
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun: about to call ContinueOptimize", False)
                    m_EFServer.ContinueOptimize()
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_EFRun: ContinueOptimize returned", False)
                End If
            Catch ex As COptQuestException
                ' OptQuest error -1201 becomes a localized, user-displayable message. Any other
                ' OptQuest error is rethrown with just its number.
                If ex.ErrorNumber = -1201 Then
                    Dim errorMsg As String = m_Context.ResourceString(LocalizedStringCategory.Ver9Msg,
                                                                    "RISKOptimizer_S3410_ErrorMessage_ConstraintCannotBeMet", Nothing, Nothing, Nothing, Nothing)
                    Throw New PalDisplayableException(errorMsg)
                End If
                Throw New PalException("COptQuestException during OptQuest optimization: " & CStr(ex.ErrorNumber))
            Catch exAll As Exception
                Throw New PalException("Exception during OptQuest optimization: " & exAll.Message)
            End Try

            'THIRD, TIDY UP AFTER OPTIMIZATION IS FINISHED
            EF_FinalizeOptimizationWithCurrentConstrainingValue()

            ' The frontier stops early when the run added no trials and the index is the last in
            ' the collection. For example, with 4 values, a run at index 3 that leaves NumTrials
            ' unchanged ends the loop with FinishedConstrainingValues.
            If startRunInfoNumberOfTrials = p_CurrentModel.Results.NumTrials And p_CurrentModel.EFRunInfo.EFCurrentConstrainingValueIndex = (p_CurrentModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1) Then
                'The optimization didn't get anywhere on the last pass.  Assumption is that it won't get anywhere on the next pass, so we are through now.
                p_CurrentModel.Results.StopReason = OptimizerStopReason.FinishedConstrainingValues
                Exit Do
            End If


            ' A time limit, a button press, an unmeetable constraint or a progress stop ends the
            ' whole frontier. Any other reason, such as None set before the run, moves on to the
            ' next constraining value.
            If p_CurrentModel.Results.StopReason = OptimizerStopReason.Time Or
                                p_CurrentModel.Results.StopReason = OptimizerStopReason.ButtonPressed Or
                                p_CurrentModel.Results.StopReason = OptimizerStopReason.ConstraintCannotBeMet Or
                                p_CurrentModel.Results.StopReason = OptimizerStopReason.Progress Or
                                p_CurrentModel.Results.StopReason = OptimizerStopReason.Progress Then
                Exit Do
            End If

            p_CurrentModel = Nothing
        Loop

        ' At least one trial must exist across all optimizations. Otherwise the run fails; if
        ' trials exist, the termination reason is stored and any OptQuest error captured in an
        ' event handler is rethrown.
        If m_Context.OptRunInfo.NumTrialUnderWay < 1 Then
            Throw New PalException("OptQuest did not generate any solutions.")
        Else
            m_EFServer.StoreTerminationReason()
            m_EFServer.RethrowOptQuestErrorFromEventHandlerIfNeeded()
        End If
    End Sub

    ''' <summary>
    ''' Prepares the current model for the next optimization in the loop. It resets the
    ''' per-optimization counters, advances the optimization number, starts a new pass when the
    ''' constraining values wrap around, and selects the value to use.
    ''' </summary>
    Public Sub EF_SetApplicationStateBeforeOptimization()

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization: Entering", False)
        With m_Context.OptRunInfo.CurrentOptModel

            'Clear counters for each optimization; use StartTrial rather than .RunInfo.NumTrialsUnderWay because
            'it will properly account for a previous attempt that reached maxtime, its trials got processed, and then
            'the next attempt went all the way to completion
            .EFRunInfo.EFNumTrialUnderWay = 0
            .EFRunInfo.EFNumEvaluatedTrials = 0
            .EFRunInfo.EFNumCompletedTrials = 0

            ' Both stop indicators are cleared so a stop from the previous optimization does not
            ' end this one; the caller checks StopReason again after the run.
            m_Context.OptRunInfo.OptQuest_Multicore_CalledStopOptimization = False
            .Results.StopReason = OptimizerStopReason.None

            If m_Context.DebugLog.Enabled Then _
                m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization, RunInfo.NumTrials before starting next one: " & CStr(.Results.NumTrials), False)
            .EFRunInfo.EFNumOptimizationUnderWay += 1
            If m_Context.DebugLog.Enabled Then _
                m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization, .EFRunInfo.EFNumOptimizationUnderWay for new optimization: " & CStr(.EFRunInfo.EFNumOptimizationUnderWay), False)
            If m_Context.DebugLog.Enabled Then _
                m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization, .EFRunInfo.EFNumPassUnderWay before new optimization: " & CStr(.EFRunInfo.EFNumPassUnderWay), False)
            ' A pass starts on optimizations 1, N+1, 2N+1 and so on, where N is the number of
            ' constraining values. For example, with N = 4, optimization 5 gives 5 Mod 4 = 1, so
            ' pass 2 begins and its trial count per optimization is looked up.
            If (.EFRunInfo.EFNumOptimizationUnderWay Mod (.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count) = 1) Then
                .EFRunInfo.EFNumPassUnderWay += 1
                If m_Context.DebugLog.Enabled Then _
                    m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization, moving on to next pass: " & CStr(.EFRunInfo.EFNumPassUnderWay), False)
                .EFRunInfo.EFNumTrialsPerOptimizationInCurrentPass = EfficientFrontierUtils.EF_DefaultTrialCountInPass(.EFRunInfo.EFNumPassUnderWay)
                If m_Context.DebugLog.Enabled Then _
                    m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization, .EFRunInfo.EFNumTrialsPerOptimizationInCurrentPass: " & CStr(.EFRunInfo.EFNumTrialsPerOptimizationInCurrentPass), False)
            End If
            ' The index cycles from 0 to N-1. For example, with N = 4, optimization 5 gives (5-1)
            ' Mod 4 = 0, so pass 2 starts again from the first value.
            .EFRunInfo.EFCurrentConstrainingValueIndex = (.EFRunInfo.EFNumOptimizationUnderWay - 1) Mod (.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count)
            If m_Context.DebugLog.Enabled Then _
                m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization, .EFRunInfo.EFCurrentConstrainingValueIndex: " & CStr(.EFRunInfo.EFCurrentConstrainingValueIndex), False)
            .EFRunInfo.EFCurrentConstrainingValue = .EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final(.EFRunInfo.EFCurrentConstrainingValueIndex)
            If m_Context.DebugLog.Enabled Then _
                m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization, .EFRunInfo.EFCurrentConstrainingValue: " & CStr(.EFRunInfo.EFCurrentConstrainingValue), False)

            ' The optimization number and constraining value are copied to shared watcher fields
            ' so code outside this model can read the current frontier position.
            OptSharedXLWatcherUtils.WatcherXLChannel_EFNumOptimizationUnderWay = .EFRunInfo.EFNumOptimizationUnderWay
            OptSharedXLWatcherUtils.WatcherXLChannel_EFCurrentConstrainingValue = .EFRunInfo.EFCurrentConstrainingValue

        End With
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EF_SetApplicationStateBeforeOptimization: Exiting", False)

    End Sub


    ''' <summary>
    ''' Called after each run in the loop. It counts an optimization as completed when the model's
    ''' cumulative NumTrials is positive, then tells the server to switch the variable constraint.
    ''' </summary>
    Public Sub EF_FinalizeOptimizationWithCurrentConstrainingValue()
        If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials > 0 Then
            m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumCompletedOptimizations += 1
        End If

        If m_Context.DebugLog.Enabled() Then m_Context.DebugLog.WriteFramedText("About to call ChangeVariableConstraint", True, True, False)
        m_EFServer.ChangeVariableConstraint()
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(".OptQuestServer.ChangeVariableConstraint returned", False)
    End Sub

    Public Sub RISKOptimizerCleanup(p_ErrorOrCanceledMessage As String)
        'Cleanup that is the same whether the cleanup is being done because of a canceled run or because an error has occured
        'p_ErrorOrCanceledMessage might be empty string if cleanup being done to prepare for a new run without an error message; else normally will have contents

        Dim optimizationNotCanceled As Boolean = False

        ' The message decides whether results are disposed later. Without a message, or with one
        ' containing "cancel" in any case, results are kept; any other message counts as an error.
        If Not String.IsNullOrEmpty(p_ErrorOrCanceledMessage) Then
            optimizationNotCanceled = (CultureInfo.InvariantCulture.CompareInfo.IndexOf(p_ErrorOrCanceledMessage, "cancel", CompareOptions.IgnoreCase) < 0)
        End If

        m_Context.OptRunInfo.OptimizationInProgress = False
        XLApplication.SetStatusBar(m_Context.ExcelApplication, m_Context.ResourceString(LocalizedStringCategory.Ver9Msg, "RISKOptimizer_S2439_ProgressMessage_EndOfOptimizationTasks", Nothing, Nothing, Nothing, Nothing))

        'Clear out hidden sheet info that we might have stored for an OptQuest run
        Try
            ' Each cleanup step has its own Try with an empty Catch, so one failing step does not
            ' skip the steps after it.
            If m_Context.OptRunInfo.ModelInWorkbook IsNot Nothing Then
                m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).EFCellOrFormulaToConstrain_Internal.ClearContents()
            End If
        Catch ex As Exception
        End Try

        ' The engine is shut down and the statistic cells are cleared before the chosen solution
        ' is written back into the model.
        StopRiskOpt(m_Context.OptStoppingOptions.SolutionToKeep)

        Try
            If m_Context.OptStoppingOptions.SolutionToKeep = OptimizerWhichSolution.UserSelectsWorkbookDisplay Then
                m_Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel(OptimizerWhichSolution.UserSelectsWorkbookDisplay, False)
            End If
        Catch exS As Exception
        End Try

        Try
            ' The hidden-sheet constraint section matches the engine in use and is cleared for as
            ' many entries as there are atomic constraint objects.
            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_GA_Clear(m_Context.OptRunInfo.AtomicConstraintObjects.Count)
            Else
                m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_OptQuest_Clear(m_Context.OptRunInfo.AtomicConstraintObjects.Count)
            End If
        Catch ex As Exception
        End Try


        XLApplication.ClearStatusBar(m_Context.ExcelApplication)

        If m_OptimizationProgressWindowDisplayed Then
            Try
                CloseProgressWindow()
            Catch ex As Exception
            End Try
        End If

        Try
            ' Results are disposed and the workbook's model reference dropped only for an error
            ' message, not for a cancel or an empty message.
            If optimizationNotCanceled Then
                m_Context.OptRunInfo.CurrentOptModel.Results.Dispose()
                m_Context.OptRunInfo.ModelInWorkbook.CurrentOptModel = Nothing
            End If
        Catch ex As Exception
        End Try

        Try
            ' A handle of zero means there is no population to destroy.
            If m_Context.OptRunInfo.PopHandle <> 0 Then
                DestroyEvolverPopulation(m_Context.OptRunInfo.PopHandle)
            End If
        Catch ex As Exception
        End Try

        ' The global reference to this server is released last, after every other step that uses
        ' it has finished.
        m_OptimizationStartedFromGUI = False
        Globals.g_OptimizationRunServer = Nothing
    End Sub

    ''' <summary>
    ''' Engine cleanup runs only when run setup succeeded, using the multicore or single-core call
    ''' to match how the run was set up. The hidden-sheet formula and statistic cells are cleared
    ''' whenever a model workbook exists, even if setup failed.
    ''' </summary>
    Private Sub StopRiskOpt(ByRef DisplayWhatResult As OptimizerWhichSolution)
        If m_Context.OptRunInfo.RiskOptRunSetupSuccess Then
            'now shut down the Evolver/OptQuest engine if necessary
            If m_Context.OptRunInfo.MCoreOptimization Then
                m_Context.DebugLog.WriteText("About to call RiskOptMultiCoreRunCleanupVB", False)
                Dtools.RiskOptMultiCoreRunCleanupVB()
                m_Context.DebugLog.WriteText("RiskOptMultiCoreRunCleanupVB returned", False)
            Else
                m_Context.DebugLog.WriteText("About to call RiskOptRunCleanupVB", False)
                Dtools.RiskOptRunCleanupVB()
                m_Context.DebugLog.WriteText("RiskOptRunCleanupVB returned", False)
            End If
        End If

        If m_Context.OptRunInfo.ModelInWorkbook IsNot Nothing Then
            With m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True)
                .ROFormulaToOptimize_Internal.ClearContents()
                .ROStatisticCell_Mean.ClearContents()
                .ROStatisticCell_StdDev.ClearContents()
                .ROStatisticCell_Min.ClearContents()
                .ROStatisticCell_Max.ClearContents()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Chooses the workbook to activate. It uses the only open workbook with a hidden model sheet;
    ''' with none or several, it falls back to the report-sheet tag, then the last-used-model tag.
    ''' The workbook is activated only if it has a hidden sheet, and DoEvents lets Excel process the
    ''' switch; any error is ignored.
    ''' </summary>
    Private Sub SwitchToWorkbookWithModelBasedOnReportTags()
        Dim wbToSwitchTo As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim wbWithHiddenSheets As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try
            For Each wbWithHiddenSheets In m_Context.ExcelApplication.Workbooks
                If m_Context.KnownWorkbooks.Item(wbWithHiddenSheets).OptimizerModel.HiddenSheetExists Then
                    If wbToSwitchTo Is Nothing Then
                        wbToSwitchTo = wbWithHiddenSheets
                    Else
                        ' A second workbook with a hidden sheet makes the choice ambiguous, so the
                        ' candidate is dropped and the search stops.
                        wbToSwitchTo = Nothing
                        Exit For
                    End If
                End If
            Next

            If wbToSwitchTo Is Nothing Then
                wbToSwitchTo = GetWorkbookFromReportSheet()
            End If

            If wbToSwitchTo Is Nothing Then
                wbToSwitchTo = GetWorkbookFromLastUsedModel()
            End If

            If wbToSwitchTo IsNot Nothing Then
                If m_Context.KnownWorkbooks.Item(wbToSwitchTo).OptimizerModel.HiddenSheetExists Then
                    wbToSwitchTo.Activate()
                    Application.DoEvents()
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Evaluates the report-sheet model tag name on the active sheet and looks up an open workbook
    ''' by that text. Any failure, such as a missing name or no such workbook, returns Nothing.
    ''' </summary>
    Private Function GetWorkbookFromReportSheet() As Microsoft.Office.Interop.Excel.Workbook
        Dim wb As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim modelTag As String = ""

        Try
            Dim aSheet As Microsoft.Office.Interop.Excel.Worksheet = CType(m_Context.ExcelApplication.ActiveWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
            modelTag = CStr(aSheet.Evaluate("RISKOptimizerReportSheetModelTag"))
            wb = m_Context.ExcelApplication.Workbooks.Item(modelTag)
        Catch ex As Exception
        End Try

        Return wb
    End Function

    ''' <summary>
    ''' Same lookup as the report-sheet version, but it evaluates the last-model tag name on the
    ''' first worksheet of the active workbook.
    ''' </summary>
    Private Function GetWorkbookFromLastUsedModel() As Microsoft.Office.Interop.Excel.Workbook
        Dim modelTag As String = ""
        Dim wb As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            Dim aSheet As Microsoft.Office.Interop.Excel.Worksheet = CType(m_Context.ExcelApplication.ActiveWorkbook.Worksheets.Item(1), Microsoft.Office.Interop.Excel.Worksheet)
            modelTag = CStr(aSheet.Evaluate("RISKOptimizerReportWorkbookLastModelTag"))
            wb = m_Context.ExcelApplication.Workbooks.Item(modelTag)
        Catch ex As Exception
        End Try

        Return wb
    End Function

    Private Sub OptQuest_SomeInitializationTasks()
        ' Fresh settings are built from the context before the timekeeping population is created
        ' and the seed is set.
        Me.OptQuestSettings = New OptQuestSettings(m_Context)
        OptQuestUtils.OptQuest_CreateEvolverPopulationForTimeKeeping(m_Context)
        OptQuestUtils.OptQuest_SetOptimizationSeed(m_Context)
    End Sub

    ''' <summary>
    ''' Copies the engine's per-constraint results onto the atomic constraint objects, where
    ''' position i in constraintArray belongs to object i. A nonzero entry means the constraint is
    ''' met. In constraint-solver mode the same flag is also stored as the outside-engine result.
    ''' </summary>
    Public Sub GA_StoreBooleanInfoInAtomicConstraintObjects()
        Dim i As Integer
        Dim tempAtomicConstraintObject As OptAtomicConstraint
        With m_Context.OptRunInfo
            For i = 0 To .AtomicConstraintObjects.Count - 1
                tempAtomicConstraintObject = .AtomicConstraintObjects(i)
                tempAtomicConstraintObject.IsMetOnCurrentTrialAsSeenByOptimizationEngine = Not (.constraintArray(i) = 0)
                If .ConstraintSolverMode Then
                    'there is no engine, so the constraint has been checked outside the engine and .constraintArray(i) is not set at all.
                    tempAtomicConstraintObject.IsMetOnCurrentTrial_DeterminedOutsideEngine = tempAtomicConstraintObject.IsMetOnCurrentTrialAsSeenByOptimizationEngine
                End If
                tempAtomicConstraintObject = Nothing
            Next
        End With
    End Sub

    ''' <summary>
    ''' Builds the progress checker on the first call from the current runtime settings, dividing
    ''' the maximum change by 100 (5 becomes 0.05). Later calls reuse that checker until
    ''' m_ProgressChecker is cleared, and return its verdict for the best value so far.
    ''' </summary>
    Private Function IsChangeConditionMet(p_BestValueSoFar As Double) As Boolean

        If m_ProgressChecker Is Nothing Then
            m_ProgressChecker = New OptProgressChecker(m_Context,
                                                        m_Context.OptRunInfo.RuntimeGoalType,
                                                        m_Context.OptRunInfo.RuntimeTargetValue,
                                                        m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.ProgressTrialCount,
                                                        m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.ProgressMaxChange / 100,
                                                        m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.ProgressMaxChangeIsPercent)
        End If

        Return m_ProgressChecker.PassCurrentBestValueAndTellIfInsufficientProgressMade(p_BestValueSoFar)
    End Function

End Class
