' Drives the OptQuest engine for a spreadsheet risk optimization by subclassing its optimization
' class: PassSettings registers the objective, variables, requirements and linear constraints,
' then the engine's Evaluate and MonitorStatus callbacks are answered. In single-core runs
' Evaluate writes a trial's values into the workbook, runs a simulation and reports requirement
' and objective values back, and MonitorStatus then records results, writes the log and checks the
' stopping rules. In multicore runs solutions are queued on a MulticoreManager, collected in
' consecutive order, and buffered by iteration ID so MonitorStatus handles them in sequence.
' Errors inside callbacks are stored, not thrown, and surfaced later by
' RethrowOptQuestErrorFromEventHandlerIfNeeded.
Imports System.IO
Imports Galvator.DT.Core.EvLib
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core

''' <summary>
''' Represents the interaction with the OptQuest optimization engine.
''' </summary>
Public Class OptQuestServer
    Inherits com.opttek.optquest.COptQuestOptimization

    ''' <summary>
    ''' Used only when MCoreOptimization is on: PassSettings passes it to SetEvaluate. Single-core
    ''' runs never call SetEvaluate, so there Evaluate handles one solution per call and calls
    ''' EvaluateComplete itself at the end.
    ''' </summary>
    Private Const NUM_PARALLEL_SOLUTIONS_REQUESTED_FROM_OPTQUEST As Integer = 16
    ''' <summary>
    ''' Shared state for the whole run. Nearly every method reads and writes m_Context.OptRunInfo
    ''' (current genes, trial counters, last and best values, stop reason), so updates made here are
    ''' visible to everything else holding the context. The EF testing servers built by
    ''' EF_LinearConstraintTesting_CreateServerAndPassSettings are given this same context, which is
    ''' why each probe is followed by a cleanup.
    ''' </summary>
    Private m_Context As RiskContext
    ''' <summary>
    ''' Supplies the engine variables, budget constraints and EF constraint during PassSettings; the
    ''' same settings object is handed unchanged to every EF testing server.
    ''' </summary>
    Private m_OptQuestSettings As OptQuestSettings
    ''' <summary>
    ''' Created in PassSettings; every evaluation path hands the trial's objective to the engine
    ''' through SetObjectiveValue on this object. It is set to maximize only for a Maximize goal;
    ''' every other goal type, target value included, is minimized.
    ''' </summary>
    Private m_UserControlledObjective As com.opttek.optquest.COptQuestUserControlledObjective
    ''' <summary>
    ''' Engine variables in gene order: PassSettings pairs m_Variables(i) with gene i for i = 0 to
    ''' NumGenes - 1, and the same list is passed to every conversion between an engine solution and
    ''' a gene array, so its order must match the adjustable cells.
    ''' </summary>
    Private m_Variables As List(Of com.opttek.optquest.COptQuestVariable)
    ''' <summary>
    ''' Environment.TickCount when the first trial starts, set by Optimize_OptQuest_Evaluate while
    ''' NumTrials is 0 or by the first multicore Evaluate call. On trial 1 each MonitorStatus path
    ''' subtracts it from the current TickCount to give InitializeAfterFirstTrial the first trial's
    ''' duration in milliseconds.
    ''' </summary>
    Private m_FirstTrialStartingTickCount As Integer
    ''' <summary>
    ''' Multicore only: holds the queue of solutions waiting to be simulated, the store of evaluated
    ''' results handed out in consecutive order, and EvaluatedSolutionsToMonitor, the table Evaluate
    ''' fills and the multicore MonitorStatus handlers read.
    ''' </summary>
    Private m_MCoreManager As MulticoreManager
    ''' <summary>
    ''' Multicore cutoff; 0 means none. It is set to the ID of the solution whose processing met a
    ''' stopping condition, after which the multicore MonitorStatus handlers skip any solution with
    ''' a larger ID, so solutions still finishing after a stop leave counts, bests and logs
    ''' untouched. Optimize_OptQuest_MonitorStatus_MultiCore stores and compares a Dtools ID, the EF
    ''' variant an OptQuest iteration.
    ''' </summary>
    Private m_IdOfLastSolutionToProcess As Integer
    ''' <summary>
    ''' Reorder buffer for multicore MonitorStatus callbacks, keyed by iteration. A solution waits
    ''' here until every lower iteration has been processed, so trial numbering, logs and bests
    ''' follow iteration order even if the callbacks arrive out of order. A repeated iteration makes
    ''' Dictionary.Add throw, which MonitorStatus only logs.
    ''' </summary>
    Private m_IDsOfOptQuestSolutionsToProcessInMonitorStatus As New Dictionary(Of Integer, com.opttek.optquest.COptQuestSolution)
    ''' <summary>
    ''' Highest iteration drained from the buffer above; starting at 0 makes iteration 1 the first
    ''' one processed.
    ''' </summary>
    Private m_IDOfLastOptQuestSolutionProcessedInMonitorStatus As Integer
    ''' <summary>
    ''' True only on the throwaway servers built by
    ''' EF_LinearConstraintTesting_CreateServerAndPassSettings. It makes PassSettings skip the
    ''' user-controlled variable constraint, the suggested starting solution and all requirements,
    ''' and it is passed on to EFAddConstraint.
    ''' </summary>
    Private m_EFLinearConstraintTesting As Boolean
    ''' <summary>
    ''' Constraining-value index being tested. A value above 0 is also appended to the log file
    ''' names so each probe writes its own files; index 0 uses the plain names.
    ''' </summary>
    Private m_EFLinearConstraintTesting_Index As Integer
    ''' <summary>
    ''' Created on first use by IsChangeConditionMet and then kept, so it receives the best value
    ''' after every progress check; the progress settings are read once, when it is created.
    ''' </summary>
    Private m_ProgressChecker As OptProgressChecker
    ''' <summary>
    ''' Soft-constraint penalties per atomic constraint, refreshed from the hidden sheet by
    ''' single-core Optimize_OptQuest_Evaluate and read afterwards by
    ''' Optimize_OptQuest_MonitorStatus and Optimize_OptQuest_MonitorStatus_EF for soft constraints,
    ''' where a penalty of 0 counts as met. The multicore handlers read each solution's penalties
    ''' into local arrays instead.
    ''' </summary>
    Private m_SoftConstraintPenalties() As Double

    ''' <summary>
    ''' Holds an error message that occurred in an OptQuest event handler method.
    ''' </summary>
    ''' <remarks>
    ''' This is populated by code in an event handler that produces a specific error message,
    ''' and is to be consumed by code that is not in an event handler, so that as little work
    ''' as possible is done within event handlers.
    ''' </remarks>
    Public Property OptQuestErrorInEventHandler_Message As String = Nothing
    ''' <summary>
    ''' Holds an exception corresponding to <see cref="OptQuestErrorInEventHandler_Message"/>.
    ''' </summary>
    Public Property OptQuestErrorInEventHandler_Exception As Exception = Nothing

    ''' <summary>
    ''' This event is fired after a trial during optimization, so that the simulation results
    ''' can be updated before a user macro is run.
    ''' </summary>
    ''' <param name="p_OptimizationCompleted">
    ''' If True, tells event handlers that data has been finalized.
    ''' </param>
    Public Event RequestUpdateOfSimulationResults(p_OptimizationCompleted As Boolean)


    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="p_Context">A Risk Optimizer context</param>
    ''' <param name="p_OptQuestSettings">Settings for which OptQuest will run</param>
    ''' <param name="p_MCoreManager">For MultiCore optimizations, multicore manager for Risk Optimizer</param>
    ''' <param name="p_EFLinearConstraintTesting">If True, then in this instance OptQuest will just be used to test if constraints are met.</param>
    ''' <param name="p_EFLinearConstraintTesting_Index">Index into a list of values against which to test if constraints are met</param>
    Sub New(p_Context As RiskContext, p_OptQuestSettings As OptQuestSettings, p_MCoreManager As MulticoreManager, Optional p_EFLinearConstraintTesting As Boolean = False, Optional p_EFLinearConstraintTesting_Index As Integer = 0)
        MyBase.New(Galvator.DT.Native.Library.GetOptQuestUsageCount())
        ' The constructor only stores its arguments; nothing is sent to the engine until
        ' PassSettings runs, and m_Variables and m_UserControlledObjective stay unset until then,
        ' so PassSettings must come before any optimization callback.
        Me.m_Context = p_Context
        Me.m_OptQuestSettings = p_OptQuestSettings
        Me.m_MCoreManager = p_MCoreManager
        Me.m_EFLinearConstraintTesting = p_EFLinearConstraintTesting
        Me.m_EFLinearConstraintTesting_Index = p_EFLinearConstraintTesting_Index

    End Sub
    ''' <summary>
    ''' Passes the configuration settings to OptQuest, including general settings, variables, constraints, an objective,
    ''' and initial suggested solution.
    ''' </summary>
    ''' <param name="p_PassLinearConstraintsToOptQuest">If True, linear registration constraints are passed to OptQuest to help it explore the solution space.</param>
    ''' <param name="p_TightenSharpLinearConstraintsPassedToOptQuest">If True, linear registration constraints that correspond to sharp constraints in the model are tightened.</param>
    ''' <param name="p_TightenNonSharpLinearConstraintsPassedToOptQuest">If True, linear registration constraints that correspond to non-sharp constraints in the model are tightened.</param>
    ''' <param name="p_MILPTighteningDegreeForSharpConstraints">Value returned by UI that represents how much tightening is be performed on linear registration constraints that correspond to sharp constraints in the model.</param>
    ''' <param name="p_MILPTighteningDegreeForNonsharpConstraints">Value returned by UI that represents how much tightening is be performed on linear registration constraints that correspond to non-sharp constraints in the model.</param>
    Public Sub PassSettings(p_PassLinearConstraintsToOptQuest As Boolean, p_TightenSharpLinearConstraintsPassedToOptQuest As Boolean, p_TightenNonSharpLinearConstraintsPassedToOptQuest As Boolean, p_MILPTighteningDegreeForSharpConstraints As Integer, p_MILPTighteningDegreeForNonsharpConstraints As Integer)
        Dim l_OptQuestLogPath As String = ""
        Dim l_OptQuestSolutionFileLogName As String = ""

        ' Working copy of the original adjustable-cell values, converted into the engine's form
        ' before it becomes the suggested starting solution.
        Dim l_AdjustableCellValuesForSuggestedSolution() As Double

        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ": " & "p_PassLinearConstraintsToOptQuest=" & p_PassLinearConstraintsToOptQuest & ", " & "p_TightenSharpLinearConstraintsPassedToOptQuest=" & p_TightenSharpLinearConstraintsPassedToOptQuest & ", " & "p_TightenNonSharpLinearConstraintsPassedToOptQuest=" & p_TightenNonSharpLinearConstraintsPassedToOptQuest)
        End If

        ' Order in this block matters: engine options first, then the objective, then the
        ' variables. Budget constraints, the suggested solution and the linear constraints all use
        ' m_Variables, so they can only follow AddVariablesToEngine.
        With m_Context.OptRunInfo
            UseEnglishOnly(True)
            SetRandomSeed(.OptimizationSeed) 'Initialize random number generator
            SetUseMinimizeError(True)
            SetHandleNonLinear(False)

            '-------------------------------------------------------------------------
            '                       Create OptQuest Log file paths
            '-------------------------------------------------------------------------
            l_OptQuestLogPath = StringUtil.AddTrailingString(Path.GetTempPath, "\") & "OptQuestLog_Setup" & If(m_EFLinearConstraintTesting_Index > 0, m_EFLinearConstraintTesting_Index, "") & ".htm"
            l_OptQuestSolutionFileLogName = StringUtil.AddTrailingString(Path.GetTempPath, "\") & "OptQuestLog_Solutions" & If(m_EFLinearConstraintTesting_Index > 0, m_EFLinearConstraintTesting_Index, "") & ".csv"
            ' Old files are removed only when debug logging is on; each delete has its own empty
            ' Catch, so a locked or missing file neither aborts setup nor skips the second delete.
            If m_Context.DebugLog.Enabled Then
                Try
                    File.Delete(l_OptQuestLogPath)
                Catch e As Exception
                End Try
                Try
                    File.Delete(l_OptQuestSolutionFileLogName)
                Catch e As Exception
                End Try
            End If

            '-------------------------------------------------------------------------
            '                       Create and add objective
            '-------------------------------------------------------------------------
            m_UserControlledObjective = New com.opttek.optquest.COptQuestUserControlledObjective("myObjective")
            ' Any goal other than Maximize becomes a minimization. For a target-value goal the
            ' evaluation paths pass the objective through
            ' IfLookingForTargetValueConvertObjectiveFunctionBeforePassingToEngine before handing
            ' it to the engine.
            If .RuntimeGoalType = OptimizerGoalType.Maximize Then
                m_UserControlledObjective.SetMaximize()
            Else
                m_UserControlledObjective.SetMinimize()
            End If
            AddObjective(m_UserControlledObjective)

            '-------------------------------------------------------------------------
            '                       UserControlledStop
            '-------------------------------------------------------------------------
            SetUserControlledStop(True)

            '-------------------------------------------------------------------------
            '                       Create and add variables
            '-------------------------------------------------------------------------

            'This method returns the OptQuest variables that are passed to OptQuest
            m_Variables = m_OptQuestSettings.AddVariablesToEngine(m_Context, Me)

            '-------------------------------------------------------------------------
            '      Add budget constraints to engine
            '-------------------------------------------------------------------------
            m_OptQuestSettings.AddBudgetConstraintsToEngine(Me, m_Variables)

            ' The EF-specific steps run only for constraint analyses; a testing server still gets
            ' the EF constraint for its index but not the user-controlled variable constraint.
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.ConstraintAnalysis Then
                If Not m_EFLinearConstraintTesting Then
                    'We set IsUserControlledVariableConstraint to true when we are running an EF analysis.
                    'The user-controlled variable is that corresponding to the constrainedCellOrFormula field,
                    'and variables corresponding to decision variables are not user-controlled variables.
                    Me.SetUserControlledVariableConstraint(True)
                End If
                '-------------------------------------------------------------------------
                '      Add constraints required for EF analysis
                '-------------------------------------------------------------------------
                m_OptQuestSettings.EFAddConstraint(Me, Me.m_EFLinearConstraintTesting, Me.m_EFLinearConstraintTesting_Index)
            End If

            If Not m_EFLinearConstraintTesting Then
                '  We do not pass an initial suggested solution for the EF linear constraint testing phase, because
                '  it is really only intended to test if a given constraining value is feasible.
                l_AdjustableCellValuesForSuggestedSolution = CType(m_Context.OptRunInfo.AllAdjustableCells_OriginalValues.Clone, Double())
                ' No starting solution is suggested when the original values are not usable; for a
                ' forced first trial, Optimize_OptQuest_MonitorStatus likewise makes validity
                ' depend on OriginalAdjustableCellValuesAreOK.
                If .OriginalAdjustableCellValuesAreOK Then
                    Dim l_InitialSuggestedSolutionOQForm As com.opttek.optquest.COptQuestSolution = CreateSolution()
                    ' The array is converted in place, first for order groups and then for
                    ' grouping groups, before its values are copied onto the suggested solution,
                    ' so the suggestion is in the form the engine expects for those variables.
                    If m_Context.OptRunInfo.OrderManager.ThereAreGroupsWithOrderSolvingMethod Then
                        m_Context.OptRunInfo.OrderManager.OptQuest_TransformArrayBeforeSuggestingToEngine(l_AdjustableCellValuesForSuggestedSolution)
                    End If
                    If m_Context.OptRunInfo.GroupingManager.ThereAreGroupsWithGroupingSolvingMethod Then
                        m_Context.OptRunInfo.GroupingManager.OptQuest_TransformArrayBeforeSuggestingToEngine(l_AdjustableCellValuesForSuggestedSolution)
                    End If
                    ' Copies gene i onto variable i for i = 0 to NumGenes - 1, relying on the
                    ' order AddVariablesToEngine returned.
                    For lIndex As Integer = 0 To .NumGenes - 1
                        l_InitialSuggestedSolutionOQForm.SetVariableValue(m_Variables(lIndex), l_AdjustableCellValuesForSuggestedSolution(lIndex))
                    Next
                    AddSuggestedSolution(l_InitialSuggestedSolutionOQForm)
                End If
            End If

            '-------------------------------------------------------------------------
            '                       Create and add requirements
            '-------------------------------------------------------------------------
            If Not m_EFLinearConstraintTesting Then
                'We don't pass requirements to OptQuest at all when testing if constraints are met
                'during the EF linear constraint testing phase.
                OptQuest_AddRequirementsToEngine()
            End If

            ' The flag is cleared first and set again only by
            ' AddLinearConstraintsCorrespondingToHardConstraints when it actually adds
            ' constraints; Optimize_OptQuest_Evaluate retests linearity during the run only while
            ' it is True.
            m_Context.OptRunInfo.OQLinearConstraintsAddedBasedOnLinearityTesting = False
            ' All five conditions must hold: the caller asks for linear constraints, there is at
            ' least one budget cell, no group uses the order or grouping method, and some atomic
            ' constraint may be linear. EF testing servers always ask for them, so a probe's
            ' engine receives the linear form of the hard constraints without any requirements.
            If p_PassLinearConstraintsToOptQuest AndAlso _
                    m_Context.OptRunInfo.OQRecipeBudgetCellCount > 0 And _
                    Not m_Context.OptRunInfo.OrderManager.ThereAreGroupsWithOrderSolvingMethod And _
                    Not m_Context.OptRunInfo.GroupingManager.ThereAreGroupsWithGroupingSolvingMethod AndAlso _
                    m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
                'This block is executed for regular optimizations and EF optimizations.
                'We also check OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 because if there are no constraints then there is no point in
                'passing anything to OptQuest.
                AddLinearConstraintsCorrespondingToHardConstraints(p_TightenSharpLinearConstraintsPassedToOptQuest, p_TightenNonSharpLinearConstraintsPassedToOptQuest, False, p_MILPTighteningDegreeForSharpConstraints, p_MILPTighteningDegreeForNonsharpConstraints)
            End If

            SetCannotGenerateAsTermReason(True)

            '--------------------------------------------------------------------------
            '           Mark that OptQuest will call Evaluate multiple times in parallel
            '--------------------------------------------------------------------------
            If .MCoreOptimization Then
                SetEvaluate(NUM_PARALLEL_SOLUTIONS_REQUESTED_FROM_OPTQUEST)
            End If

            '--------------------------------------------------------------------------
            '                  Delete existing OptQuest log files
            '--------------------------------------------------------------------------
            If m_Context.DebugLog.Enabled Then
                ' The same two file names as at the top of the method are rebuilt (IIf returns
                ' Object, hence the Object variables and the CType casts) and any existing file is
                ' removed, again swallowing failures so logging problems never stop the
                ' optimization.
                Dim l_PathName As Object
                l_PathName = StringUtil.AddTrailingString(Path.GetTempPath, "\") & "OptQuestLog_Setup" & IIf(m_EFLinearConstraintTesting_Index > 0, m_EFLinearConstraintTesting_Index, "") & ".htm"
                Dim l_PathNameForSolutions As Object
                l_PathNameForSolutions = StringUtil.AddTrailingString(Path.GetTempPath, "\") & "OptQuestLog_Solutions" & IIf(m_EFLinearConstraintTesting_Index > 0, m_EFLinearConstraintTesting_Index, "") & ".csv"

                Try
                    If File.Exists(CType(l_PathName, String)) Then
                        File.Delete(CType(l_PathName, String))
                    End If
                Catch
                End Try

                Try
                    If File.Exists(CType(l_PathNameForSolutions, String)) Then
                        File.Delete(CType(l_PathNameForSolutions, String))
                    End If
                Catch
                End Try
            End If
        End With
    End Sub

    ''' <summary>
    ''' Add the formula and requirement thresholds to OptQuest
    ''' </summary>
    Public Sub OptQuest_AddRequirementsToEngine()
        Dim l_AtomicConstraint As OptAtomicConstraint
        ' OptQuestRequirements is indexed by atomic-constraint position, but only hard constraints
        ' get an entry. The other slots stay Nothing, so every reader checks ConstraintType =
        ' Hard before indexing. With no atomic constraints the array is left as it was
        ' and the loop does nothing.
        If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
            m_Context.OptRunInfo.OptQuestRequirements = New com.opttek.optquest.COptQuestRequirement(m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1) {}
        End If
        For lAtomicConstraintIndex As Integer = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            l_AtomicConstraint = m_Context.OptRunInfo.AtomicConstraintObjects(lAtomicConstraintIndex)
            ' Only hard constraints become engine requirements. Soft constraints get none; their
            ' penalties are read from the hidden sheet after each simulation and folded into the
            ' objective by GetObjectiveFunctionValueWithPenalties.
            If l_AtomicConstraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard Then
                AddAtomicConstraintToOptQuest(lAtomicConstraintIndex, l_AtomicConstraint.OQ_LowerRequirementLimit, l_AtomicConstraint.OQ_UpperRequirementLimit)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Picks the requirement shape from which limit is NaN, NaN meaning no bound on that side:
    ''' lower 5 with upper NaN gives a lower requirement (value at least 5), lower NaN with upper 10
    ''' an upper requirement, and 5 with 10 a dual requirement. It is stored at the atomic
    ''' constraint's own index, which the callbacks later use to set and query it.
    ''' </summary>
    Private Sub AddAtomicConstraintToOptQuest(ByVal p_AtomicConstraintIndex As Integer, ByVal p_LowerRequirementLimit As Double, ByVal p_UpperRequirementLimit As Double)
        With m_Context.OptRunInfo
            If Double.IsNaN(p_UpperRequirementLimit) Then   'Just Cell >= 
                .OptQuestRequirements(p_AtomicConstraintIndex) = New com.opttek.optquest.COptQuestLowerRequirement(.AtomicConstraintObjects(p_AtomicConstraintIndex).AtomicFormula, p_LowerRequirementLimit)
            ElseIf Double.IsNaN(p_LowerRequirementLimit) Then  'Just Cell <= 
                .OptQuestRequirements(p_AtomicConstraintIndex) = New com.opttek.optquest.COptQuestUpperRequirement(.AtomicConstraintObjects(p_AtomicConstraintIndex).AtomicFormula, p_UpperRequirementLimit)
            Else 'Cell1 <= Cell <= Cell3
                .OptQuestRequirements(p_AtomicConstraintIndex) = New com.opttek.optquest.COptQuestDualRequirement(.AtomicConstraintObjects(p_AtomicConstraintIndex).AtomicFormula, p_LowerRequirementLimit, p_UpperRequirementLimit)
            End If
            AddRequirement(.OptQuestRequirements(p_AtomicConstraintIndex))
            ' Zero tolerance is set on the requirement held in OptQuestRequirements, the one later
            ' passed to SetRequirementValue and IsFeasible, so requirement values are checked
            ' against their limits with no tolerance.
            .OptQuestRequirements(p_AtomicConstraintIndex).SetTolerance(0)
        End With
    End Sub

    ''' <summary>
    ''' Add linear constraints that correspond to atomic hard constraints to OptQuest
    ''' </summary>
    Private Sub AddLinearConstraintsCorrespondingToHardConstraints(ByVal p_TightenSharpLinearConstraintsPassedToOptQuest As Boolean, ByVal p_TightenNonSharpLinearConstraintsPassedToOptQuest As Boolean, p_UseLinearProgramming As Boolean, ByVal p_MILPTighteningDegreeForSharpConstraints As Integer, ByVal p_MILPTighteningDegreeForNonsharpConstraints As Integer)
        ' Nothing is added unless some atomic constraint may be linear. Each hard constraint not
        ' already ruled out as linear adds its own linear constraints through m_Variables, and one
        ' addition is enough to set OQLinearConstraintsAddedBasedOnLinearityTesting. PassSettings
        ' always passes False for p_UseLinearProgramming.
        If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear <> 0 Then
            'Add Atomic constraints
            For lAtomicConstraintIndex As Integer = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                If m_Context.OptRunInfo.AtomicConstraintObjects(lAtomicConstraintIndex).ParentConstraint.ConstraintType = OptimizerConstraintType.Hard AndAlso _
                        Not m_Context.OptRunInfo.AtomicConstraintObjects(lAtomicConstraintIndex).TheFunction.OQ_DecidedToNotTreatAsLinear Then
                    m_Context.OptRunInfo.AtomicConstraintObjects(lAtomicConstraintIndex).OQ_AddLinearConstraintsToOptQuest(Me, m_Variables, p_TightenSharpLinearConstraintsPassedToOptQuest, p_TightenNonSharpLinearConstraintsPassedToOptQuest, p_UseLinearProgramming, p_MILPTighteningDegreeForSharpConstraints, p_MILPTighteningDegreeForNonsharpConstraints)
                    m_Context.OptRunInfo.OQLinearConstraintsAddedBasedOnLinearityTesting = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Work to determine for which constraining values the constrained cell value is infeasible.
    ''' </summary>
    Public Sub EF_PerformLinearConstraintTesting()
        ' Finds how many constraining values, counted from index 0 in optimization order, cannot
        ' satisfy the constraints, using one-off testing servers; a True result from
        ' EF_LinearConstraintTesting_WithSpecificConstrainingValue means that value fails. If
        ' index 0 passes, nothing changes. If both ends fail, the run aborts; otherwise a
        ' bisection finds the first passing index and the user is asked whether to continue with
        ' the remaining values.
        Dim l_Msg As String = ""
        Dim l_LowestConstrainingValueThatVioltesConstraint As Integer
        Dim l_HighestConstrainingValueThatViolatesConstraint As Integer
        Dim l_LowestConstrainingValueThatViolatesConstraintAsAString As String
        Dim l_HighestConstrainingValueThatViolatesConstraintAsAString As String
        Dim l_LastConstrainingValueThatViolatesConstraint As Integer

        ' Testing applies only to constraint analyses, and only when the constrained item has not
        ' been ruled out as linear; otherwise the list of constraining values is left untouched.
        If Not m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.ConstraintAnalysis Then
            Exit Sub
        End If

        If m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear Then
            Exit Sub
        End If

        Try
            ' The status bar message stays up during the probes and is cleared by the Finally
            ' below on every exit path.
            m_Context.ExcelApplication.StatusBar = m_Context.ResourceString(LocalizedStringCategory.ExceptionStringTable, "RISKOptimizer_S5300_StatusMessage_AnalyzingListOfConstrainingValues")

            With m_Context.OptRunInfo.CurrentOptModel.EFRunInfo
                ' Index 0 is probed first; when it passes, no value is removed and the list is
                ' left as it is.
                If EF_LinearConstraintTesting_WithSpecificConstrainingValue(0) Then
                    ' If the last value also fails, every value is taken to fail and the run stops
                    ' with an error listing the first and last values, with ", ..., " between them
                    ' when there are more than two.
                    If EF_LinearConstraintTesting_WithSpecificConstrainingValue(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - 1) Then
                        'Constraints for all constraining value cannot be met; inform the user and quit the EF calculation.
                        l_Msg = "(" & .EFConstrainedCellNumberFormatter.FormatValue(CType(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(0), Double), True) & ", " & IIf(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count > 2, "..., ", "") & .EFConstrainedCellNumberFormatter.FormatValue(CType(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - 1), Double), True) & ")"
                        Throw New PalException(m_Context.ResourceString(LocalizedStringCategory.ExceptionStringTable, "RISKOptimizer_S5301_ErrorMessage_ConstraintsCannotBeMetForAny", .TheEFConstraint.EFDisplayFormula_LHSide(True, True)) & " " & l_Msg & ".")
                    Else  'There is at least one constraining value for which constraints are met
                        ' l_LastConstrainingValueThatViolatesConstraint ends up as the index of
                        ' the first passing value, which is also the number of leading values that
                        ' fail. With only two values, index 0 failed and index 1 passed, so it is
                        ' 1 without further probing.
                        If .EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count = 2 Then
                            l_LastConstrainingValueThatViolatesConstraint = 1
                        Else
                            ' Bisection over indices 1 to Count; index 0 already failed and the
                            ' last index passed. Example with six values where indices 0 to 2
                            ' fail: bracket (1, 6) probes 3, which passes, giving (1, 3); then
                            ' probes 2, which fails, giving (2, 3); the gap is now 1, so the
                            ' result is 3.
                            EF_LinearConstraintTesting_FindNarrowerBracket(1, .EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count, l_LowestConstrainingValueThatVioltesConstraint, l_HighestConstrainingValueThatViolatesConstraint)
                            ' The gap is an integer, so > 1.5 means a gap of at least 2, the same
                            ' bound FindNarrowerBracket checks before each step.
                            While l_HighestConstrainingValueThatViolatesConstraint - l_LowestConstrainingValueThatVioltesConstraint > 1.5
                                'We still haven't reached the narrowest bracket, with constraints met on only one side of the bracket.
                                EF_LinearConstraintTesting_FindNarrowerBracket(l_LowestConstrainingValueThatVioltesConstraint, l_HighestConstrainingValueThatViolatesConstraint, l_LowestConstrainingValueThatVioltesConstraint, l_HighestConstrainingValueThatViolatesConstraint)
                            End While
                            l_LastConstrainingValueThatViolatesConstraint = l_HighestConstrainingValueThatViolatesConstraint
                        End If

                        ' A result of Count - 1 means only the last value passes. Example with
                        ' five values where indices 0 to 3 fail: the bracket goes (1, 5), (3, 5),
                        ' (3, 4), the result is 4 and the run stops with an error naming that last
                        ' value.
                        If l_LastConstrainingValueThatViolatesConstraint = .EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - 1 Then
                            Throw New PalDisplayableException(m_Context.ResourceString(LocalizedStringCategory.ExceptionStringTable, "RISKOptimizer_S5302_ErrorMessage_ConstraintsCanBeMetForOneValueOnly", .TheEFConstraint.EFDisplayFormula_LHSide(True, True), .EFConstrainedCellNumberFormatter.FormatValue(CType(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - 1), Double), True)))
                        End If
                        ' The message lists the failing values: the single value at index 0 for a
                        ' result of 1, both values for 2, and otherwise the first value, an
                        ' ellipsis and the value at index result - 1.
                        If l_LastConstrainingValueThatViolatesConstraint = 1 Then
                            l_Msg = m_Context.ResourceString(LocalizedStringCategory.ExceptionStringTable, "RISKOptimizer_S5303_Message_ConstraintsCannotBeMetForConstrainingValue", .TheEFConstraint.EFDisplayFormula_LHSide(True, True), .EFConstrainedCellNumberFormatter.FormatValue(CType(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(0), Double), True))
                        ElseIf l_LastConstrainingValueThatViolatesConstraint = 2 Then
                            l_LowestConstrainingValueThatViolatesConstraintAsAString = .EFConstrainedCellNumberFormatter.FormatValue(CType(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(0), Double), True)
                            l_HighestConstrainingValueThatViolatesConstraintAsAString = .EFConstrainedCellNumberFormatter.FormatValue(CType(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(1), Double), True)
                            l_Msg = m_Context.ResourceString(LocalizedStringCategory.ExceptionStringTable, "RISKOptimizer_S5304_Message_ConstraintsCannotBeMeForConstrainingValues", .TheEFConstraint.EFDisplayFormula_LHSide(True, True), l_LowestConstrainingValueThatViolatesConstraintAsAString & ", " & l_HighestConstrainingValueThatViolatesConstraintAsAString)
                        Else
                            l_LowestConstrainingValueThatViolatesConstraintAsAString = .EFConstrainedCellNumberFormatter.FormatValue(CType(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(0), Double), True)
                            l_HighestConstrainingValueThatViolatesConstraintAsAString = .EFConstrainedCellNumberFormatter.FormatValue(CType(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(l_LastConstrainingValueThatViolatesConstraint - 1), Double), True)
                            l_Msg = m_Context.ResourceString(LocalizedStringCategory.ExceptionStringTable, "RISKOptimizer_S5304_Message_ConstraintsCannotBeMeForConstrainingValues", .TheEFConstraint.EFDisplayFormula_LHSide(True, True), l_LowestConstrainingValueThatViolatesConstraintAsAString & ", ..., " & l_HighestConstrainingValueThatViolatesConstraintAsAString)
                        End If
                        XLApplication.ClearStatusBar(m_Context.ExcelApplication)
                        ' Yes trims the final list so the EF run starts at the first passing
                        ' index; No cancels with OperationCanceledException, which the Catch below
                        ' logs and rethrows like any other error.
                        If m_Context.DisplayAppYesNoQuery(l_Msg & " " & m_Context.ResourceString(LocalizedStringCategory.ExceptionStringTable, "RISKOptimizer_S5305_Query_PerformEFWithRemainingValues")) Then
                            'Modify the collection of constraining values so only those values that might be feasible are included.
                            .ModifyFinalCollectionOfConstrainingValues(l_LastConstrainingValueThatViolatesConstraint)
                        Else
                            Throw New OperationCanceledException()
                        End If
                    End If
                End If
            End With
        Catch eX As Exception
            ' Every error, the user's cancel included, is logged and rethrown; the Finally still
            ' clears the status bar.
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText("EFPerformLinearConstraintTesting, caught error and will rethrow it: " & eX.Message)
            End If
            Throw eX
        Finally
            XLApplication.ClearStatusBar(m_Context.ExcelApplication)
        End Try
    End Sub

    ''' <summary>
    ''' One bisection step. The bracket must span at least two indices (checked below); the midpoint
    ''' is probed and becomes the new lower end if it fails or the new upper end if it passes, so
    ''' the bracket always shrinks and the loop in EF_PerformLinearConstraintTesting ends.
    ''' </summary>
    Public Sub EF_LinearConstraintTesting_FindNarrowerBracket(ByVal p_OldMinIndex As Integer, ByVal p_OldMaxIndex As Integer, ByRef p_NewMinIndex As Integer, ByRef p_NewMaxIndex As Integer)
        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.WriteText("EF_LinearConstraintTesting_FindNarrowerBracket called with p_OldMinIndex=" & p_OldMinIndex & ", p_OldMaxIndex=" & p_OldMaxIndex)
        End If

        If p_OldMinIndex >= p_OldMaxIndex Then
            Throw New PalException("EF_LinearConstraintTesting_FindNarrowerBracket: p_OldMinIndex >= p_OldMaxIndex")
        End If
        If Math.Abs(p_OldMinIndex - p_OldMaxIndex) <= 1.5 Then
            Throw New PalException("EF_LinearConstraintTesting_FindNarrowerBracket: Math.Abs(p_OldMinIndex - p_OldMaxIndex) <= 1.5")
        End If

        ' Midpoint rounded down: (1, 6) gives 1 + Int(2.5) = 3, and (2, 4) gives 3. With a gap of
        ' at least 2 this lies strictly inside the bracket; the check below keeps the probe inside
        ' regardless.
        Dim l_CenterIndex As Integer = CType(p_OldMinIndex + Int((p_OldMaxIndex - p_OldMinIndex) / 2), Integer)
        If l_CenterIndex <= p_OldMinIndex Or l_CenterIndex >= p_OldMaxIndex Then
            l_CenterIndex = p_OldMinIndex + 1
        End If
        ' Each probe builds and checks a whole testing server, so the number of probes, about log2
        ' of the number of values, sets the cost of this phase.
        If EF_LinearConstraintTesting_WithSpecificConstrainingValue(l_CenterIndex) Then
            p_NewMinIndex = l_CenterIndex
            p_NewMaxIndex = p_OldMaxIndex
        Else
            p_NewMinIndex = p_OldMinIndex
            p_NewMaxIndex = l_CenterIndex
        End If

        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.WriteText("EF_LinearConstraintTesting_FindNarrowerBracket exiting with p_NewMinIndex=" & p_NewMinIndex & ", p_NewMaxIndex=" & p_NewMaxIndex)
        End If
    End Sub

    ''' <summary>
    ''' Builds a fresh testing server for the given index, runs CheckOptimization, and returns True
    ''' only when that raises a COptQuestException whose ErrorNumber is -1201; the callers above
    ''' read True as the value failing the constraints. Every other outcome, including a server that
    ''' could not be created, returns False.
    ''' </summary>
    Public Function EF_LinearConstraintTesting_WithSpecificConstrainingValue(ByVal p_ConstrainingValueIndex As Integer) As Boolean
        Dim l_Result As Boolean
        Dim l_OptQuestServer As OptQuestServer = Nothing
        Try
            l_OptQuestServer = EF_LinearConstraintTesting_CreateServerAndPassSettings(p_ConstrainingValueIndex)
            If l_OptQuestServer IsNot Nothing Then
                l_OptQuestServer.CheckOptimization()
            End If

        Catch eOptQuestException As com.opttek.optquest.COptQuestException
            ' Any other engine error, and every non-engine exception, leaves l_Result at its
            ' default False, so the value is treated as passing.
            l_Result = (eOptQuestException.ErrorNumber() = -1201)
        Catch e As Exception
        End Try

        ' Runs after every probe, successful or not, because the testing server was set up on the
        ' shared context and its atomic constraint objects; the next probe then does not find
        ' constraints or the linearity flag left by this one.
        EF_LinearConstraintTesting_Cleanup()
        Return l_Result
    End Function

    ''' <summary>
    ''' Resets what a probe's PassSettings changed on the shared context: the linear-constraint flag
    ''' and, through CleanUpOptQuestConstraintObjects, each atomic constraint's engine constraints.
    ''' Errors are swallowed so cleanup never changes the probe's result.
    ''' </summary>
    Public Sub EF_LinearConstraintTesting_Cleanup()
        Try
            m_Context.OptRunInfo.OQLinearConstraintsAddedBasedOnLinearityTesting = False
            CleanUpOptQuestConstraintObjects()
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Calls CleanUpConstraints on every atomic constraint, hard or soft, in index order.
    ''' </summary>
    Private Sub CleanUpOptQuestConstraintObjects()
        For lConstraintIndex As Integer = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            m_Context.OptRunInfo.AtomicConstraintObjects(lConstraintIndex).CleanUpConstraints()
        Next
    End Sub

    ''' <summary>
    ''' Any failure during construction or setup returns Nothing, which
    ''' EF_LinearConstraintTesting_WithSpecificConstrainingValue then treats as a passing value.
    ''' </summary>
    Public Function EF_LinearConstraintTesting_CreateServerAndPassSettings(ByVal p_EFLinearConstraintTesting_Index As Integer) As OptQuestServer
        Dim l_OptQuestServer As OptQuestServer = Nothing
        Try
            l_OptQuestServer = New OptQuestServer(m_Context, m_OptQuestSettings, m_MCoreManager, True, p_EFLinearConstraintTesting_Index)
            ' Probe settings: pass linear constraints, tighten those for sharp constraints only,
            ' both tightening degrees 0. Together with the testing flag, the probe's engine gets
            ' the linear forms of the hard constraints plus the EF constraint for this index, but
            ' no requirements and no suggested solution.
            l_OptQuestServer.PassSettings(True, True, False, 0, 0)
        Catch
            Return Nothing
        End Try
        Return l_OptQuestServer
    End Function

    ''' <summary>
    ''' Evaluate event handler called by OptQuest for each solution it proposes.
    ''' </summary>
    Public Overrides Sub [Evaluate](ByVal p_Solution As com.opttek.optquest.COptQuestSolution)
        ' Engine callback for a proposed solution. In a value analysis, if OptQuest's first
        ' solution differs from the original cell values, the originals are first run as an extra
        ' trial (Nothing passed down in place of a solution) and the proposed solution is
        ' evaluated afterwards. Exceptions are only logged here; the Optimize_ methods record
        ' their own errors for a later rethrow.
        Dim l_ConsiderForcingOriginalSolutionOnFirstTrial As Boolean
        Dim l_AdjustableCellValues() As Double = Nothing

        Try
            If p_Solution Is Nothing Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override, entering with p_Solution=Nothing")
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override, entering with p_Solution.GetIteration()=" & p_Solution.GetIteration())
            End If

            ' These values are read only for the debug log; the evaluation itself reads the
            ' solution again inside Optimize_OptQuest_Evaluate.
            If p_Solution IsNot Nothing Then
                ReDim l_AdjustableCellValues(m_Context.OptRunInfo.NumGenes - 1)

                'We must get the values in Risk Optimizer's internal form because there is some
                'glue code in between OptQuest variable values and Risk Optimizer's internal data structures
                OptQuestUtils.OptQuestGetSolutionVariableValues(m_Context, p_Solution, m_Variables, l_AdjustableCellValues)

                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override: obtained solution with iteration ID: " & p_Solution.GetIteration())
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(l_AdjustableCellValues, "EvaluateEvent.l_AdjustableCellValues obtained from OptQuest", 10)
            End If

            If p_Solution IsNot Nothing Then
                ' Original values can be forced only in value analyses and only on iteration 1, so
                ' this happens at most once per run.
                If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.ValueAnalysis Then
                    l_ConsiderForcingOriginalSolutionOnFirstTrial = (p_Solution.GetIteration = 1)
                End If
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("l_ConsiderForcingOriginalSolutionOnFirstTrial: " & l_ConsiderForcingOriginalSolutionOnFirstTrial)
            End If

            ' AndAlso keeps the comparison from running when forcing is not considered, which also
            ' keeps a Nothing p_Solution from being read. Example: originals (10, 20) and first
            ' solution (10, 25) differ, so the originals become trial 1 and that solution trial 2.
            If l_ConsiderForcingOriginalSolutionOnFirstTrial AndAlso Not OptQuestSolutionVariableValuesAreTheSameAsTheOriginalSuggestedValues(p_Solution) Then
                'OptQuest suggested values that are not the original values first, so the original values are evaluated
                'on the first trial before the values suggested by OptQuest.
                m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial = True
                ' Unlike OQForcingOriginalValuesOnFirstTrial, which is cleared below, this flag
                ' stays set for the rest of the run; Optimize_OptQuest_MonitorStatus_MultiCore
                ' passes it to OptQuestSolutionID_To_DtoolsSolutionID when mapping iteration
                ' numbers to simulation IDs.
                m_Context.OptRunInfo.OQOriginalValuesWereForcedOnFirstTrial = True
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override, forcing original values on first trial")

                ' Each path runs the original values through evaluation and then monitoring,
                ' passing Nothing. If either asks to stop, StopOptimization is called and Exit Sub
                ' leaves the method at once, so in single-core runs the EvaluateComplete call
                ' below is not reached for p_Solution.
                If m_Context.OptRunInfo.MCoreOptimization Then
                    If Optimize_OptQuest_Evaluate_MultiCore(Nothing) Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override_MultiCore, calling StopOptimization based on return value from Optimize_OptQuest_Evaluate")
                        StopOptimization()
                        'We need this to ensure that StopOptimization gets called only once in multicore optimizations
                        m_Context.OptRunInfo.OptQuest_Multicore_CalledStopOptimization = True
                        Exit Sub
                    End If

                    If Optimize_OptQuest_MonitorStatus_MultiCore(Nothing) Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override_MultiCore, calling StopOptimization based on return value from Optimize_OptQuest_MonitorStatus")
                        StopOptimization()
                        'We need this to ensure that StopOptimization gets called only once in multicore optimizations
                        m_Context.OptRunInfo.OptQuest_Multicore_CalledStopOptimization = True
                        Exit Sub
                    End If
                Else
                    If Optimize_OptQuest_Evaluate(Nothing) Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override, calling StopOptimization based on return value from Optimize_OptQuest_Evaluate")
                        StopOptimization()
                        Exit Sub
                    End If

                    If Optimize_OptQuest_MonitorStatus(Nothing) Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override, calling StopOptimization based on return value from Optimize_OptQuest_MonitorStatus")
                        StopOptimization()
                        Exit Sub
                    End If
                End If
            End If

            ' Forcing ends here, so the pass below takes its values from p_Solution and reports
            ' requirement and objective values to the engine.
            m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial = False

            If m_Context.OptRunInfo.MCoreOptimization Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Inside m_Context.OptRunInfo.MCoreOptimization clause")
                If p_Solution Is Nothing Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to call Optimize_OptQuest_Evaluate_MultiCore with p_Solution=Nothing")
                Else
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to call Optimize_OptQuest_Evaluate_MultiCore with iteration ID: " & p_Solution.GetIteration())
                End If

                ' The multicore call queues the solution and may collect finished ones, calling
                ' EvaluateComplete for each one it collects; the single-core EvaluateComplete
                ' below is skipped for multicore runs.
                If Optimize_OptQuest_Evaluate_MultiCore(p_Solution) Then
                    '- Called only when stop criteria is met
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override, calling StopOptimization")
                    StopOptimization()
                    'We need this to ensure that StopOptimization gets called only once in multicore optimizations
                    m_Context.OptRunInfo.OptQuest_Multicore_CalledStopOptimization = True
                End If
            Else 'For single core
                ' Single-core path: simulation, requirement values and objective all happen inside
                ' this one call.
                If Optimize_OptQuest_Evaluate(p_Solution) Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override, calling StopOptimization")
                    StopOptimization()
                End If
            End If
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override: no error in try/catch block")
        Catch e As Exception
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override - Error: " & e.Message)
        End Try

        'This code needs to be outside the Try/Catch because EvaluateComplete is a call that goes into OptQuest's code
        If Not m_Context.OptRunInfo.MCoreOptimization Then
            ' Single-core only: EvaluateComplete is called even when the Try above caught an
            ' error, and a failure in it is only logged.
            Try
                EvaluateComplete(p_Solution)
            Catch eX As Exception
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override - Error calling EvaluateComplete: " & eX.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Engine callback after a solution has been evaluated. Constraint analyses go to the EF
    ''' handlers and other analyses to the regular ones; in multicore runs solutions pass through
    ''' the reorder buffer first. A Nothing p_Solution makes GetIteration throw, which is caught and
    ''' logged like any other error.
    ''' </summary>
    Public Overrides Sub MonitorStatus(ByVal p_Solution As com.opttek.optquest.COptQuestSolution)
        Dim l_iter As Integer ' iteration of the current solution
        Try
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest MonitorStatus Override, entering")

            l_iter = p_Solution.GetIteration()

            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.ConstraintAnalysis Then
                If m_Context.OptRunInfo.MCoreOptimization Then
                    'Store current solution into a dictionary
                    m_IDsOfOptQuestSolutionsToProcessInMonitorStatus.Add(l_iter, p_Solution)

                    'Process the stored solutions in the order of their iteration IDs.
                    While m_IDsOfOptQuestSolutionsToProcessInMonitorStatus.ContainsKey(m_IDOfLastOptQuestSolutionProcessedInMonitorStatus + 1)
                        ' Example: callbacks for iterations 2, 1, 3. On 2 nothing is processed
                        ' because 1 is missing; on 1, iterations 1 and 2 are processed in that
                        ' order; on 3, only 3. Draining continues after a stop is requested; the
                        ' handlers themselves skip solutions past the recorded cutoff.
                        If Optimize_OptQuest_MonitorStatus_EF_Multicore(m_IDsOfOptQuestSolutionsToProcessInMonitorStatus(m_IDOfLastOptQuestSolutionProcessedInMonitorStatus + 1)) Then
                            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest MonitorStatus Override, calling StopOptimization")
                            StopOptimization()
                            'We need this to ensure that StopOptimization gets called only once in multicore optimizations
                            m_Context.OptRunInfo.OptQuest_Multicore_CalledStopOptimization = True
                        End If
                        ' Removing and advancing after each processed entry keeps the dictionary
                        ' holding only iterations not yet reached.
                        m_IDsOfOptQuestSolutionsToProcessInMonitorStatus.Remove(m_IDOfLastOptQuestSolutionProcessedInMonitorStatus + 1)
                        m_IDOfLastOptQuestSolutionProcessedInMonitorStatus += 1
                    End While
                Else
                    If Optimize_OptQuest_MonitorStatus_EF(p_Solution) Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest MonitorStatus Override, calling StopOptimization")
                        StopOptimization()
                    End If
                End If
            Else
                ' Same draining scheme as the EF branch above, feeding
                ' Optimize_OptQuest_MonitorStatus_MultiCore and sharing the same buffer and
                ' counter.
                If m_Context.OptRunInfo.MCoreOptimization Then
                    'Store current solution into a dictionary
                    m_IDsOfOptQuestSolutionsToProcessInMonitorStatus.Add(l_iter, p_Solution)

                    'Process the stored solutions in the order of their iteration IDs.
                    While m_IDsOfOptQuestSolutionsToProcessInMonitorStatus.ContainsKey(m_IDOfLastOptQuestSolutionProcessedInMonitorStatus + 1)
                        If Optimize_OptQuest_MonitorStatus_MultiCore(m_IDsOfOptQuestSolutionsToProcessInMonitorStatus(m_IDOfLastOptQuestSolutionProcessedInMonitorStatus + 1)) Then
                            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest MonitorStatus Override, calling StopOptimization")
                            StopOptimization()
                            'We need this to ensure that StopOptimization gets called only once in multicore optimizations
                            m_Context.OptRunInfo.OptQuest_Multicore_CalledStopOptimization = True
                        End If
                        m_IDsOfOptQuestSolutionsToProcessInMonitorStatus.Remove(m_IDOfLastOptQuestSolutionProcessedInMonitorStatus + 1)
                        m_IDOfLastOptQuestSolutionProcessedInMonitorStatus += 1
                    End While
                Else
                    ' Single-core runs handle each callback at once, since only one solution is
                    ' evaluated at a time.
                    If Optimize_OptQuest_MonitorStatus(p_Solution) Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest MonitorStatus Override, calling StopOptimization")
                        StopOptimization()
                    End If
                End If
            End If

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest MonitorStatus Override: no error in try/catch block")
        Catch e As Exception
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest MonitorStatus Override - Error: " & e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This is part of the Evaluate event handler for single-core optimizations.
    ''' </summary>
    ''' <param name="p_Solution">
    ''' A solution instance obtained from OptQuest.  If Nothing is passed, then the original values are used.
    ''' </param>
    ''' <returns>True if the optimization should be stopped.</returns>
    Public Function Optimize_OptQuest_Evaluate(ByVal p_Solution As com.opttek.optquest.COptQuestSolution) As Boolean
        ' Single-core trial: writes the genes to the workbook, runs the simulation, reads
        ' requirement values and soft penalties from the hidden sheet, and reports requirement and
        ' objective values on p_Solution, or decides constraint status locally when the originals
        ' are forced. It returns True only when the simulation failed and the stop check says
        ' stop; on an exception the error is recorded and StopOptimization called directly, and
        ' the result is False.
        Dim lConf As Double
        Dim l_AtomicConstraint As OptAtomicConstraint
        Dim l_EFUserControlledVariableValue As Double

        Const CALL_NAME = "Optimize_OptQuest_Evaluate"

        Try
            If p_Solution Is Nothing Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering " & CALL_NAME & " with p_Solution = Nothing")
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering " & CALL_NAME & ", p_Solution.GetIteration =" & p_Solution.GetIteration())
            End If
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentAdd()

            ' Marks the constraint solver's Boolean values as not yet determined for this trial.
            If m_Context.OptRunInfo.ConstraintSolverMode Then
                m_Context.OptRunInfo.ConstraintSolver_BooleanValuesDetermined = False
            End If

            ' The trial under way is one past the completed count, which only the MonitorStatus
            ' handlers increment: after 7 completed trials this is 8.
            m_Context.OptRunInfo.NumTrialUnderWay = m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials + 1

            'This is for Efficient Frontier analyses, during which a separate trial counter is used.
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.ConstraintAnalysis Then
                ' EFNumTrialUnderWay is the counter
                ' Optimize_OptQuest_Stopping_EFCheckIfTimeToMoveOnToNextConstrainingValue compares
                ' with the per-pass trial count.
                m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumTrialUnderWay += 1
            End If

            ' The watcher's iteration count is zeroed before the simulation and set to
            ' RiskOptItersRun only after a successful one.
            Galvator.Risk.Progress.OptSharedXLWatcherUtils.WatcherXLChannel_NumIterations = 0

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Sending NumTrialUnderWay to Watcher: " & m_Context.OptRunInfo.NumTrialUnderWay)
            Galvator.Risk.Progress.OptSharedXLWatcherUtils.WatcherXLChannel_NumTrialUnderWay = m_Context.OptRunInfo.NumTrialUnderWay

            If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 0 Then
                m_FirstTrialStartingTickCount = Environment.TickCount
            End If

            ' When forcing there is no engine solution, so the genes come from a clone of the
            ' original values; otherwise they are converted from p_Solution through m_Variables
            ' into CurrentGenes.
            If m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial Then
                m_Context.OptRunInfo.CurrentGenes = DirectCast(m_Context.OptRunInfo.AllAdjustableCells_OriginalValues.Clone, Double())
            Else
                OptQuestUtils.OptQuestGetSolutionVariableValues(m_Context, p_Solution, m_Variables, m_Context.OptRunInfo.CurrentGenes)
            End If

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(m_Context.OptRunInfo.CurrentGenes, "OptRunInfo.CurrentGenes in " & System.Reflection.MethodBase.GetCurrentMethod.Name, 10)

            ' This must precede the simulation, which evaluates the model at the values just
            ' written.
            m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(m_Context.OptRunInfo.CurrentGenes) 'This writes gene values to Excel cells.

            Dim l_RequirementValuesForCurrentTrialNeedRecalc As Boolean
            Dim l_ErrorInTrial As Boolean
            ' The simulation is repeated only after a failed run during which the watcher asked to
            ' pause and then resumed: Optimize_OptQuest_Pausing returns the
            ' WaitForWatcherToUnpause result then, and False when no pause was requested. Any
            ' other failed run ends the trial with the stop check's result, without a requirement
            ' or objective value being set on the solution.
            Do
                l_RequirementValuesForCurrentTrialNeedRecalc = False

                ' A failed simulation is reported through l_ErrorInTrial, which the code below
                ' checks after each run.
                Globals.g_OptimizationRunServer.RunRiskOptSimulation(m_Context.OptRunInfo.constraintArray, l_ErrorInTrial)

                If l_ErrorInTrial Then
                    Galvator.Risk.Progress.OptSharedXLWatcherUtils.WatcherXLChannel_NumIterations = 0
                    If Optimize_OptQuest_Pausing() Then
                        l_RequirementValuesForCurrentTrialNeedRecalc = True
                    Else
                        Return Optimize_OptQuest_PausingAndStopping()
                    End If
                Else
                    Galvator.Risk.Progress.OptSharedXLWatcherUtils.WatcherXLChannel_NumIterations = m_Context.OptRunInfo.RiskOptItersRun
                    Galvator.Risk.Progress.OptSharedXLWatcherUtils.WatcherXLChannel_NumIterationsInCompletedSimulation = m_Context.OptRunInfo.RiskOptItersRun
                End If
            Loop While l_RequirementValuesForCurrentTrialNeedRecalc


            ' Penalties are refreshed only when constraints exist; with none, every loop over
            ' constraints is empty and the array is not read.
            If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
                OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, OptimizerOQConstraintTempColumn.SoftConstraintPenalty, m_SoftConstraintPenalties)
            End If

            Dim l_RequirementValues() As Double = Nothing, l_LinearFunctionEvaluations() As Double = Nothing
            If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
                ' One log slot per atomic constraint, hard or soft; constraints whose value is an
                ' error are logged as NaN.
                ReDim m_Context.OptRunInfo.OQRequirementValuesToSendToLog(m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)
                OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, OptimizerOQConstraintTempColumn.RequirementValueFinal, l_RequirementValues)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(l_RequirementValues, "l_RequirementValues (final values of constraints)", 100)
                ' Linearity is retested during the run only outside constraint analyses, only when
                ' linear constraints were actually passed to the engine, and only when some
                ' constraint may be linear. With macros other than the finish macro, the values
                ' captured before the macros ran are tested instead of the final ones.
                If m_Context.OptRunInfo.CurrentOptModel.AnalysisType <> OptimizerAnalysisType.ConstraintAnalysis AndAlso m_Context.OptRunInfo.OQLinearConstraintsAddedBasedOnLinearityTesting AndAlso m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to test linearity of constraints during optimization, m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear:" & m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear)
                    If m_Context.OptRunInfo.ModelInWorkbook.OptimizationSettings.Macro.ThereAreMacrosNotCountingFinishMacro(m_Context) Then
                        'With macros, the linearity is tested on the values evaluated before the macros are run.
                        OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, OptimizerOQConstraintTempColumn.RequirementValueInitial, l_LinearFunctionEvaluations)
                        OptQuestUtils.TestIfRequirementValuesCorrespondToLinearFunctions(m_Context, m_Context.OptRunInfo.CurrentGenes, l_LinearFunctionEvaluations, True, Me)
                    Else
                        OptQuestUtils.TestIfRequirementValuesCorrespondToLinearFunctions(m_Context, m_Context.OptRunInfo.CurrentGenes, l_RequirementValues, True, Me)
                    End If
                End If

                m_Context.OptRunInfo.OQRequirementsEvaluateToError = False
                For lAtomicConstraintIndex As Integer = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                    l_AtomicConstraint = m_Context.OptRunInfo.AtomicConstraintObjects(lAtomicConstraintIndex)
                    ' A NaN requirement value means the constraint cell gave an error: the engine
                    ' receives OQ_GetBadRequirementValue instead, the log keeps NaN, and
                    ' OQRequirementsEvaluateToError is set if any constraint fails this way in the
                    ' trial.
                    If Double.IsNaN(l_RequirementValues(lAtomicConstraintIndex)) Then
                        'We tag OQRequirementsEvaluateToError if ANY of the requirements yield an error.
                        lConf = l_AtomicConstraint.OQ_GetBadRequirementValue()
                        m_Context.OptRunInfo.OQRequirementValuesToSendToLog(lAtomicConstraintIndex) = Double.NaN
                        m_Context.OptRunInfo.OQRequirementsEvaluateToError = True
                    Else
                        lConf = l_RequirementValues(lAtomicConstraintIndex)
                        m_Context.OptRunInfo.OQRequirementValuesToSendToLog(lAtomicConstraintIndex) = l_RequirementValues(lAtomicConstraintIndex)
                    End If

                    ' With forced original values there is no solution to report to, so whether
                    ' the constraint is met is decided locally and later counted by
                    ' NumHardConstraintsThatAreNotMetOnCurrentTrial_DeterminedOutsideEngine.
                    ' Otherwise only hard constraints, the ones with requirements, report a value;
                    ' soft constraints act through penalties.
                    If m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial Then
                        l_AtomicConstraint.IsMetOnCurrentTrial_DeterminedOutsideEngine = l_AtomicConstraint.OQ_DetermineOutsideEngineIfMetOnCurrentTrial(lConf)
                    Else
                        If l_AtomicConstraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard Then
                            p_Solution.SetRequirementValue(m_Context.OptRunInfo.OptQuestRequirements(lAtomicConstraintIndex), lConf)
                        End If
                    End If

                Next
            End If


            ' In ConstraintSolverMode this read is skipped and
            ' PreliminaryObjectiveValueWithoutPenalties keeps whatever it already holds; penalties
            ' are not applied in that mode either.
            If Not m_Context.OptRunInfo.ConstraintSolverMode Then
                If XLRange.CellIsConvertibleToDouble(m_Context.OptRunInfo.OptimizeCell) Then
                    m_Context.OptRunInfo.PreliminaryObjectiveValueWithoutPenalties = XLRange.CellToDouble(m_Context.OptRunInfo.OptimizeCell, Double.NaN)
                Else
                    m_Context.OptRunInfo.PreliminaryObjectiveValueWithoutPenalties = Double.NaN
                End If
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ", PreliminaryObjectiveValueWithoutPenalties: " & m_Context.OptRunInfo.PreliminaryObjectiveValueWithoutPenalties.ToString)
            End If
            ' An objective cell holding an error or a non-numeric value gives NaN; the last values
            ' become NaN and the engine receives GetBadObjectiveFunctionValue instead.
            If Double.IsNaN(m_Context.OptRunInfo.PreliminaryObjectiveValueWithoutPenalties) Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("m_Context.OptRunInfo.OptimizeCell.value is error or not convertible do double")

                'This assures us that the solution is marked as infeasible.
                m_Context.OptRunInfo.LastValueWithoutPenalties = Double.NaN
                m_Context.OptRunInfo.LastValueWithPenalties = Double.NaN
                m_Context.OptRunInfo.LastValueWithPenaltiesToPassToOptQuest = OptQuestUtils.GetBadObjectiveFunctionValue(m_Context)
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("m_Context.OptRunInfo.OptimizeCell.value=" & m_Context.OptRunInfo.PreliminaryObjectiveValueWithoutPenalties & " (trial #" & m_Context.OptRunInfo.NumTrialUnderWay & ")")

                m_Context.OptRunInfo.LastValueWithoutPenalties = m_Context.OptRunInfo.PreliminaryObjectiveValueWithoutPenalties
                If m_Context.OptRunInfo.ConstraintSolverMode Then
                    m_Context.OptRunInfo.LastValueWithPenalties = m_Context.OptRunInfo.LastValueWithoutPenalties
                Else
                    m_Context.OptRunInfo.LastValueWithPenalties = m_Context.OptRunInfo.LastValueWithoutPenalties
                    m_Context.OptRunInfo.LastValueWithPenalties = OptQuestUtils.GetObjectiveFunctionValueWithPenalties(m_Context, m_SoftConstraintPenalties, m_Context.OptRunInfo.LastValueWithoutPenalties)
                End If
                ' Only the value sent to the engine goes through the target-value conversion;
                ' LastValueWithPenalties keeps the unconverted value used for bests, logs and
                ' stopping.
                m_Context.OptRunInfo.LastValueWithPenaltiesToPassToOptQuest = OptQuestUtils.IfLookingForTargetValueConvertObjectiveFunctionBeforePassingToEngine(m_Context, m_Context.OptRunInfo.LastValueWithPenalties)
            End If

            ' No solution exists when forcing, so the objective is kept in OptRunInfo only.
            If Not m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial Then
                p_Solution.SetObjectiveValue(m_UserControlledObjective, m_Context.OptRunInfo.LastValueWithPenaltiesToPassToOptQuest)
            End If

            ' For constraint analyses the constrained cell is read after every simulation. When an
            ' EF user-controlled variable exists, its value on the solution is set to that
            ' reading, or to EF_GetBadConstrainedCellValue when the cell gives an error, so the
            ' engine receives the constrained quantity as a variable value.
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.ConstraintAnalysis Then
                m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellValue = XLRange.CellToDouble(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellOrFormula_Cached, Double.NaN)
                If m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFUserControlledVariable IsNot Nothing Then
                    If Double.IsNaN(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellValue) Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Efficient Frontier: constrained cell evaluates to error.")
                        l_EFUserControlledVariableValue = EfficientFrontierUtils.EF_GetBadConstrainedCellValue(m_Context)
                    Else
                        l_EFUserControlledVariableValue = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellValue
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Efficient Frontier: constrained cell value = " & Str(l_EFUserControlledVariableValue))
                    End If
                    p_Solution.SetVariableValue(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFUserControlledVariable, l_EFUserControlledVariableValue)
                End If
            End If

        Catch eOptQuest As com.opttek.optquest.COptQuestException
            ' The error is stored for RethrowOptQuestErrorFromEventHandlerIfNeeded and the run
            ' stopped directly; the function then returns False.
            SetOptQuestErrorInEventHandler("COptQuestException in Evaluate event handler: " & eOptQuest.ErrorNumber, eOptQuest)
            StopOptimization()
        Catch eX As Exception
            SetOptQuestErrorInEventHandler("Error in OptQuest Evaluate event handler: " & eX.Message, eX)
            StopOptimization()
        Finally
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentSubtract()
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Exiting " & CALL_NAME)
        End Try

    End Function


    ''' <summary>
    ''' Single-core bookkeeping after a trial: decides validity and whether it is a new best,
    ''' records per-constraint results, updates the worst value, counts, best and original-solution
    ''' data, runs the after-storage macro, writes the log record, refreshes the display, and
    ''' returns whether a stopping condition holds. l_LocationReached only marks progress so an
    ''' error message can tell how far the method got.
    ''' </summary>
    Public Function Optimize_OptQuest_MonitorStatus(ByVal p_Solution As com.opttek.optquest.COptQuestSolution) As Boolean
        Dim l_NewBestFound As Boolean
        Dim l_AtomicConstraintEvaluationResults() As Double = Nothing
        Dim l_AtomicConstraint As OptAtomicConstraint
        Dim l_RequirementValues() As Double = Nothing
        Dim l_Retcode As Integer
        Dim l_LocationReached As Double
        Const CALL_NAME = "Optimize_OptQuest_MonitorStatus"


        If p_Solution Is Nothing Then
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering " & CALL_NAME & " with p_Solution = Nothing")
        Else
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering " & CALL_NAME & ", p_Solution.GetIteration =" & p_Solution.GetIteration())
        End If
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentAdd()
        Try
            l_LocationReached = 10
            If m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial Then
                l_LocationReached = 20
                ' For the forced original trial, validity is decided locally: no hard constraint
                ' found unmet by the local test and the original values usable. Otherwise the
                ' engine's IsFeasible decides.
                m_Context.OptRunInfo.LastSolutionIsValid = ((NumHardConstraintsThatAreNotMetOnCurrentTrial_DeterminedOutsideEngine() = 0) AndAlso m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK)
                l_LocationReached = 25
            Else
                l_LocationReached = 30
                If p_Solution Is Nothing Then
                    Throw New PalException(System.Reflection.MethodBase.GetCurrentMethod.Name & ": should not be in this section of code with p_Solution=Nothing")
                End If
                'This is determined by OptQuest
                m_Context.OptRunInfo.LastSolutionIsValid = p_Solution.IsFeasible()
                l_LocationReached = 35
            End If

            ' BestValueWithPenalties stays NaN until the first valid trial, so that trial is
            ' always a new best; after it, a valid trial must beat the best under
            ' ObjectiveFunctionValueIsBetter, which also takes the goal type and target into
            ' account.
            If Double.IsNaN(m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties) Then
                l_LocationReached = 40
                'This occurs for the first valid trial.
                l_NewBestFound = m_Context.OptRunInfo.LastSolutionIsValid
                l_LocationReached = 45
            Else
                l_LocationReached = 50
                l_NewBestFound = m_Context.OptRunInfo.LastSolutionIsValid AndAlso OptUtilsGeneral.ObjectiveFunctionValueIsBetter(m_Context.OptRunInfo.LastValueWithPenalties, m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties, m_Context.OptRunInfo.RuntimeGoalType, m_Context.OptRunInfo.RuntimeTargetValue)
                l_LocationReached = 55
            End If

            If l_NewBestFound Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Solution is a new best.")
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Solution is not a new best.")
            End If

            ' Invalid trials carry NaN from here on, so logs, bests and the original-solution
            ' record never hold an infeasible objective; the best check above already excluded
            ' invalid trials.
            If Not m_Context.OptRunInfo.LastSolutionIsValid Then
                m_Context.OptRunInfo.LastValueWithoutPenalties = Double.NaN
                m_Context.OptRunInfo.LastValueWithPenalties = Double.NaN
            End If

            ' Per-constraint results for the log: hard constraints use -1 for met and 0 for not
            ' met, soft constraints their penalty, met when the penalty is 0. NumberOfTrialsMet
            ' counts met trials per constraint, and StoreBooleanInfoInParentConstraintObjects
            ' passes the results up to the parent constraints.
            If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
                'Put constraint values for the current trial in an array.
                ReDim l_AtomicConstraintEvaluationResults(m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)

                For lAtomicConstraintIndex As Integer = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                    l_AtomicConstraint = m_Context.OptRunInfo.AtomicConstraintObjects(lAtomicConstraintIndex)
                    If l_AtomicConstraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard Then
                        l_LocationReached = 70
                        If m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial Then
                            l_LocationReached = 80
                            'We are evaluating the original values, so constraint metness is determined outside the engine.
                            l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) = IIf(l_AtomicConstraint.IsMetOnCurrentTrial_DeterminedOutsideEngine, -1, 0)
                            l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine = (l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) <> 0)
                            l_LocationReached = 90
                        Else
                            l_LocationReached = 100
                            ' The engine judges each hard constraint against the requirement at
                            ' the same index that Optimize_OptQuest_Evaluate set a value on.
                            l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) = IIf(p_Solution.IsFeasible(m_Context.OptRunInfo.OptQuestRequirements(lAtomicConstraintIndex)), -1, 0)
                            l_LocationReached = 110
                            l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine = (l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) <> 0)
                            l_LocationReached = 120
                        End If
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus, l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine=" & l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine)
                    Else
                        l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) = m_SoftConstraintPenalties(lAtomicConstraintIndex)
                        l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine = (l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) = 0)
                    End If

                    With l_AtomicConstraint
                        If .IsMetOnCurrentTrialAsSeenByOptimizationEngine Then
                            .NumberOfTrialsMet += 1
                        End If
                    End With
                Next
                l_LocationReached = 130
                OptimizationUtils.StoreBooleanInfoInParentConstraintObjects(m_Context)
                l_LocationReached = 140
            End If

            If m_Context.OptRunInfo.LastSolutionIsValid Then
                l_LocationReached = 150
                If Double.IsNaN(m_Context.OptRunInfo.WorstObjectiveValue) Then
                    m_Context.OptRunInfo.WorstObjectiveValue = m_Context.OptRunInfo.LastValueWithPenalties
                Else
                    l_LocationReached = 160
                    ' WorstObjectiveValue tracks the worst valid value: it starts with the first
                    ' valid trial and is replaced whenever the stored worst is better than the new
                    ' value. Example when maximizing: worst 12, new 9; 12 is better, so the worst
                    ' becomes 9.
                    If OptUtilsGeneral.ObjectiveFunctionValueIsBetter(m_Context.OptRunInfo.WorstObjectiveValue, m_Context.OptRunInfo.LastValueWithPenalties, m_Context.OptRunInfo.RuntimeGoalType, m_Context.OptRunInfo.RuntimeTargetValue) Then
                        l_LocationReached = 170
                        m_Context.OptRunInfo.WorstObjectiveValue = m_Context.OptRunInfo.LastValueWithPenalties
                        l_LocationReached = 180
                    End If
                End If
            End If

            l_LocationReached = 190
            If m_Context.OptRunInfo.LastSolutionIsValid Then
                m_Context.OptRunInfo.CurrentOptModel.Results.NumValidTrials += 1
            End If
            ' NumTrials now includes this trial, so the best trial number and the trial-1 checks
            ' below use the trial's own number.
            m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials += 1
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus, m_Context.OptRunInfo.ModelInWorkbook.CurrentOM.Results.NumTrials=" & m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus, m_Context.OptRunInfo.ModelInWorkbook.CurrentOM.Results.NumValidTrials=" & m_Context.OptRunInfo.CurrentOptModel.Results.NumValidTrials)

            m_Context.OptRunInfo.ElapsedTicks = EvPopGetTimerValue(m_Context, m_Context.OptRunInfo.PopHandle)

            l_LocationReached = 200
            If l_NewBestFound Then               'Get the new best
                l_LocationReached = 210
                m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialNumber = m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials
                Galvator.Risk.Progress.OptSharedXLWatcherUtils.WatcherXLChannel_BestTrialNumber = m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialNumber
                l_LocationReached = 220
                m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties = m_Context.OptRunInfo.LastValueWithPenalties
                m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithoutPenalties = m_Context.OptRunInfo.LastValueWithoutPenalties
                l_LocationReached = 230

                'Set ElapsedTicks at moment new best is found
                m_Context.OptRunInfo.BestTrialTicks = m_Context.OptRunInfo.ElapsedTicks
                ' ElapsedTicks is in milliseconds (the time limits compare it with
                ' TimeSpanInMilliseconds), so 2500 ticks gives 2.5 seconds.
                m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialSecondsToGet = (m_Context.OptRunInfo.ElapsedTicks / 1000)
                l_LocationReached = 240
                Dtools.RiskOptNewBestJustFoundVB(m_Context)
                l_LocationReached = 250
            End If

            'Set the conditions at the original solution
            If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1 Then
                l_LocationReached = 260
                ' The first completed trial is stored as the original solution; when the original
                ' values were forced, it is the trial they formed.
                m_Context.OptRunInfo.CurrentOptModel.Results.OriginalSolutionIsValid = m_Context.OptRunInfo.LastSolutionIsValid
                m_Context.OptRunInfo.CurrentOptModel.Results.OriginalValueWithPenalties = m_Context.OptRunInfo.LastValueWithPenalties
                m_Context.OptRunInfo.CurrentOptModel.Results.OriginalValueWithoutPenalties = m_Context.OptRunInfo.LastValueWithoutPenalties
                l_LocationReached = 270
            End If

            l_LocationReached = 280
            ' Listeners are asked to refresh simulation results before the user macro runs, so the
            ' macro sees this trial's data.
            If m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro.AfterStorageMacroEnabled Then
                RaiseEvent RequestUpdateOfSimulationResults(False)
                l_LocationReached = 285
                OptimizationUtils.RunUserMacro(m_Context, XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro.AfterStorageMacro))
            End If
            l_LocationReached = 290

            With m_Context.OptRunInfo
                .extraLogData.ValidTrialCount = CInt(.CurrentOptModel.Results.NumValidTrials)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to call EvLogWriteRecordVB with path=" & .CurrentOptModel.Results.ReportInformation.LogPath & ", newBest=" & If(l_NewBestFound, -1, 0) & ", LastValueWithoutPenalties=" & .LastValueWithoutPenalties & ", LastValueWithPenalties" & .LastValueWithPenalties)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(.CurrentGenes, ".CurrentGenes", 20)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(m_Context.OptRunInfo.OQRequirementValuesToSendToLog, "OptRunInfo.OQRequirementValuesToSendToLog", 20)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(l_AtomicConstraintEvaluationResults, "l_AtomicConstraintEvaluationResults", 20)
                l_LocationReached = 300

                'Write info to Report and Log Files
                l_Retcode = EvLogWriteRecordWVB(
                    m_Context, .CurrentOptModel.Results.ReportInformation.LogPath, If(l_NewBestFound, -1, 0), EvPopGetTimerValue(m_Context, m_Context.OptRunInfo.PopHandle),
                    .LastValueWithoutPenalties, .LastValueWithPenalties,
                    l_AtomicConstraintEvaluationResults, m_Context.OptRunInfo.OQRequirementValuesToSendToLog,
                    l_RequirementValues, .CurrentGenes, .extraLogData)
                l_LocationReached = 310

                ' The record flags a new best as -1 and otherwise 0; a nonzero return code is
                ' raised as an EvLib exception, which the Catch below turns into a stored error
                ' and a stop.
                If l_Retcode <> 0 Then ThrowEvLibException(m_Context, CALL_NAME, "EvLogWriteRecordWVB", l_Retcode, True)
            End With

            ' After the first trial the progress display is initialized with that trial's
            ' duration, unless automated runs suppress it.
            If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1 Then
                l_LocationReached = 320
                If Not m_Context.OptRunInfo.SuppressProgressWindowDuringAutomatedOptimizations Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus method, about to call Watcher.InitializeAfterFirstTrial")
                    OptimizationUtils.InitializeAfterFirstTrial(m_Context, Environment.TickCount - m_FirstTrialStartingTickCount)
                End If
                l_LocationReached = 330
            End If

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus: about to call UpdateStatusBarAndProgressForm")
            l_LocationReached = 340
            OptimizationUtils.UpdateStatusBar(m_Context, True, False, False)
            l_LocationReached = 350


            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus: entering screen updating section")
            l_LocationReached = 380
            If l_NewBestFound Then
                'Now write out the values immediately if a new best is found
                OptimizationUtils.QuickScreenUpdate(m_Context)
            End If
            l_LocationReached = 390
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus: exiting screen updating section")
            ' The stop decision comes last, after everything for this trial has been recorded and
            ' displayed.
            Return Optimize_OptQuest_PausingAndStopping()
        Catch eOptQuest As com.opttek.optquest.COptQuestException
            SetOptQuestErrorInEventHandler("COptQuestException in MonitorStatus event handler: " & eOptQuest.ErrorNumber & ", l_LocationReached: " & l_LocationReached, eOptQuest)
            StopOptimization()
        Catch eX As Exception
            SetOptQuestErrorInEventHandler("Error in OptQuest MonitorStatus event handler: " & eX.Message & ", l_LocationReached: " & l_LocationReached, eX)
            StopOptimization()
        Finally
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentSubtract()
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Exiting " & CALL_NAME)
        End Try
    End Function

    ''' <summary>
    ''' Handles a pause request: if the run status is MarkToPause, the status bar is updated, the
    ''' status set to Paused and the method waits for the watcher, with PopTimer called with False
    ''' before the wait and True after it. Returns the WaitForWatcherToUnpause result, or False when
    ''' no pause was requested.
    ''' </summary>
    Private Function Optimize_OptQuest_Pausing() As Boolean
        Dim l_Result As Short

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ": about to check if Watcher marked status as EvRunStatusMarkToPause, RunInfo.popHandle=" & m_Context.OptRunInfo.PopHandle)
        If EvPopGetRunStatus(m_Context, m_Context.OptRunInfo.PopHandle) = EvRunStatus.MarkToPause Then
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ": marked status was EvRunStatusMarkToPause")
            OptimizationUtils.UpdateStatusBar(m_Context, False, False, True)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ": about to call PopTimer")
            PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, False)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ": about to call set status to EvRunStatusPaused")
            l_Result = EvPopSetRunStatus(m_Context, m_Context.OptRunInfo.PopHandle, EvRunStatus.Paused)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ": EvRunStatusPaused returned: " & l_Result)
            Optimize_OptQuest_Pausing = OptimizationUtils.WaitForWatcherToUnpause(m_Context, m_Context.OptRunInfo.PopHandle)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ": WaitForWatcherToUnpause returned")
            PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, True)
        End If
    End Function

    ''' <summary>
    ''' Sets StopReason from the first matching group: stop button, then acceleration, then
    ''' automation, then the EF or regular runtime limits. Within a group each enabled check runs
    ''' and a later match overwrites an earlier one: with both the trial limit and the time limit
    ''' reached in a regular run, Time is recorded. This method never clears StopReason, so a reason
    ''' set earlier keeps the result True.
    ''' </summary>
    Private Function Optimize_OptQuest_PausingAndStopping() As Boolean
        ' The pause check comes first, so a run paused here is checked for stopping only after it
        ' resumes.
        Optimize_OptQuest_Pausing()
        If EvPopGetRunStatus(m_Context, m_Context.OptRunInfo.PopHandle) = EvRunStatus.MarkToStop Then
            m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.ButtonPressed
        ElseIf EvPopGetRunStatus(m_Context, m_Context.OptRunInfo.PopHandle) = EvRunStatus.EvRunStatusAccelerated Then
            m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.StoppedByCompletionOfRankAndSelection
        Else
            If m_Context.OptRunInfo.StoppedThroughAutomation Then
                m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Automation
            ElseIf m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.ConstraintAnalysis Then
                'This is an Efficient Frontier. Check the Runtime Limit criteria
                With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.EfficientFrontierRuntime
                    If .EFTrialCountStoppingConditionEnabled Then
                        ' The EF trial budget is the per-value trial count times the number of
                        ' constraining values: 200 per value over 5 values stops at 1000 trials.
                        Dim l_TotalTrialsInEF As Double = .EFTrialCountPerConstrainingValue * m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count
                        If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials >= l_TotalTrialsInEF Then m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Trials
                    End If

                    If .EFTimeSpanStoppingConditionEnabled Then
                        If m_Context.OptRunInfo.ElapsedTicks >= .EFTimeSpanInMilliseconds Then m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Time
                    End If

                    If .EFProgressStoppingConditionEnabled Then
                        If m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.UpdateProgressCheckersWithBestValuesAndTellIfProgressStoppingConditionMet Then m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Progress
                    End If

                    ' Only when no limit was hit does the EF run check whether this optimization's
                    ' trials for the current constraining value are used up; setting
                    ' TimeToMoveOnToTheNextConstrainingValue there also makes the result True.
                    If m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.None Then
                        Optimize_OptQuest_Stopping_EFCheckIfTimeToMoveOnToNextConstrainingValue()
                    End If

                End With

            Else
                'This section handles all optimizations other than efficient frontier analyses.

                With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime
                    ' Abs(difference) <= 0 holds only for an exact match, so a target of 100 is
                    ' reached by 100 but not by 100.0000001.
                    If m_Context.OptRunInfo.RuntimeGoalType = OptimizerGoalType.TargetValue AndAlso m_Context.OptRunInfo.LastSolutionIsValid AndAlso System.Math.Abs(m_Context.OptRunInfo.LastValueWithPenalties - m_Context.OptRunInfo.RuntimeTargetValue) <= 0 Then
                        'if goal is "Target" and goal cell matches target then stop execution
                        m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.TargetReached
                    End If

                    If .TrialCountStoppingCondition Then
                        'Check if number of trials reaches limit for this optimization
                        If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials >= .TrialCount Then m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Trials
                    End If
                    'See if time exceeds limit
                    If .TimeSpanStoppingCondition Then
                        If m_Context.OptRunInfo.ElapsedTicks >= .TimeSpanInMilliseconds Then m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Time
                    End If
                    'This enables the user to stop the optimization when a formula evaluates to True
                    If .FormulaStoppingCondition Then
                        If XLRange.CellToBoolean(m_Context.OptRunInfo.StopFormulaCell) Then m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Formula
                    End If
                    If .ProgressStoppingCondition Then
                        If IsChangeConditionMet(m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties) Then m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Progress
                    End If

                    ' With StopOnErrors, the run stops as soon as the objective cell holds an
                    ' error or a non-numeric value.
                    If .StopOnErrors Then
                        'Stop Optimization as soon as we find an error
                        If Not XLRange.CellIsConvertibleToDouble(m_Context.OptRunInfo.OptimizeCell) Then
                            m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.AnError
                        End If
                    End If

                End With
            End If
        End If
        Return (m_Context.OptRunInfo.CurrentOptModel.Results.StopReason <> 0)
    End Function

    ''' <summary>
    ''' Multicore Evaluate: queues the proposed solution, or the original values when forcing, and
    ''' lets the MulticoreManager work. When forcing, or when an EF optimization has used up its
    ''' trials for the current constraining value, it then loops, collecting evaluated solutions in
    ''' consecutive order, reporting requirement, EF variable and objective values, calling
    ''' EvaluateComplete and parking each result in EvaluatedSolutionsToMonitor for MonitorStatus.
    ''' Returns True when the time or button check says stop.
    ''' </summary>
    Public Function Optimize_OptQuest_Evaluate_MultiCore(ByVal p_Solution As com.opttek.optquest.COptQuestSolution) As Boolean
        ' Static, so the count survives between calls on this server; the first call marks the
        ' start time of the first trial.
        Static l_TrialNumber As Integer
        Dim l_NeedToEvaluateAllOutstandingSolutions As Boolean
        Dim l_EvaluatedSolutionsHaveAllBeenReceivedForThisTrial As Boolean
        Dim l_AtomicConstraint As OptAtomicConstraint
        Dim l_ConstrainedValueForCurrentSolution As Double
        Dim l_EvaluatedSolution As EvaluatedSolution

        Const CALL_NAME = "Optimize_OptQuest_Evaluate_MultiCore"

        Try
            If p_Solution Is Nothing Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering " & CALL_NAME & " with p_Solution=Nothing")
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering " & CALL_NAME & " for solution with iteration ID =" & p_Solution.GetIteration())
            End If
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentAdd()

            l_TrialNumber += 1
            ' The screen is refreshed before the first trial, for the forced originals or for
            ' iteration 1.
            If p_Solution Is Nothing OrElse p_Solution.GetIteration = 1 Then
                OptimizationUtils.QuickScreenUpdate(m_Context)
            End If

            If p_Solution IsNot Nothing Then
                m_Context.OptRunInfo.NumTrialUnderWay += 1
                If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.ConstraintAnalysis Then
                    m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumTrialUnderWay += 1
                    ' In EF runs, reaching the per-pass trial count means every outstanding
                    ' solution must be collected before this call returns.
                    l_NeedToEvaluateAllOutstandingSolutions = Optimize_OptQuest_Stopping_EFCheckIfTimeToMoveOnToNextConstrainingValue_Multicore(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumTrialUnderWay)
                End If
            End If
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Evaluate_MultiCore: l_NeedToEvaluateAllOutstandingSolutions=" & l_NeedToEvaluateAllOutstandingSolutions)

            If l_TrialNumber = 1 Then
                m_FirstTrialStartingTickCount = Environment.TickCount
            End If

            If m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Evaluate_MultiCore: about to add original solution to queue")
                ' A Nothing solution inside the EvaluableSolution stands for the original values.
                m_MCoreManager.EvaluableSolutions.Enqueue(New EvaluableSolution(m_Context, Nothing))
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Evaluate_MultiCore: Added original solution to queue")
            ElseIf p_Solution IsNot Nothing Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Evaluate_MultiCore: about to add solution to queue: " & p_Solution.GetIteration())
                m_MCoreManager.EvaluableSolutions.Enqueue(New EvaluableSolution(m_Context, p_Solution))
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Evaluate_MultiCore: Added solution to queue")
            End If

            ' Draining waits for all queued simulations to finish; otherwise one round of
            ' interaction is done and the call may return before this solution is evaluated.
            If l_NeedToEvaluateAllOutstandingSolutions Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Evaluate_MultiCore: about to call m_MCoreManager.InteractWithDtoolsUntilSimulationsFinishedForAllQueuedSolutionsInteractWithDtools")
                m_MCoreManager.InteractWithDtoolsUntilSimulationsFinishedForAllQueuedSolutions(m_Variables, Me)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Evaluate_MultiCore: m_MCoreManager.InteractWithDtools returned")
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Evaluate_MultiCore: about to call RunInfo.MCoreManager.InteractWithDtools outside loop")
                m_MCoreManager.InteractWithDtools(m_Variables, Me)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Evaluate_MultiCore: RunInfo.MCoreManager.InteractWithDtools outside loop returned")
            End If


            '####-handle MultiCore solutions

            If p_Solution Is Nothing Or l_NeedToEvaluateAllOutstandingSolutions Then
                ' Collects results until the exit test at the bottom holds. When forcing, no
                ' engine solutions are in flight, so no further interaction happens inside the
                ' loop and it ends once the original's result or a stop mark is found.
                Do
                    If Not m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial Then

                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Evaluate_MultiCore: about to call m_MCoreManager.InteractWithDtools inside loop")
                        m_MCoreManager.InteractWithDtools(m_Variables, Me)
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Evaluate_MultiCore: m_MCoreManager.InteractWithDtools inside loop returned")
                    End If

                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Evaluate_MultiCore: about to call RunInfo.MCoreManager.EvaluatedSolutions.GetNextConsecutiveSolution")
                    ' Nothing means no result is available yet in consecutive order; the loop then
                    ' tries again.
                    l_EvaluatedSolution = m_MCoreManager.EvaluatedSolutions.GetAndRemoveNextConsecutiveSolution()

                    If l_EvaluatedSolution Is Nothing Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Evaluate_MultiCore: l_EvaluatedSolution Is Nothing")
                    Else
                        ' Stored under its Dtools ID; Optimize_OptQuest_MonitorStatus_MultiCore
                        ' looks it up by that ID and removes it after processing.
                        m_MCoreManager.EvaluatedSolutionsToMonitor.Add(l_EvaluatedSolution.solutionID_Dtools, l_EvaluatedSolution)
                        If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
                            For lAtomicConstraintIndex As Integer = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                                l_AtomicConstraint = m_Context.OptRunInfo.AtomicConstraintObjects(lAtomicConstraintIndex)

                                ' For the forced originals, whether each constraint is met is
                                ' decided locally, since there is no engine solution; otherwise
                                ' hard constraints report their value to the engine solution
                                ' carried by the result.
                                If m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial Then
                                    l_AtomicConstraint.IsMetOnCurrentTrial_DeterminedOutsideEngine = l_AtomicConstraint.OQ_DetermineOutsideEngineIfMetOnCurrentTrial(l_EvaluatedSolution.GetRequirementValueToPassToOptQuest(lAtomicConstraintIndex))

                                Else
                                    If l_AtomicConstraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard Then
                                        l_EvaluatedSolution.OptQuestSolution.SetRequirementValue(m_Context.OptRunInfo.OptQuestRequirements(lAtomicConstraintIndex), l_EvaluatedSolution.GetRequirementValueToPassToOptQuest(lAtomicConstraintIndex))
                                    End If
                                End If
                            Next
                        End If

                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Evaluate_MultiCore: got l_EvaluatedSolution with OptQuest id=" & l_EvaluatedSolution.SolutionID_OptQuest)

                        ' The EF variable is set only when EF run info and a user-controlled
                        ' variable exist; a constrained cell that gave an error sends
                        ' EF_GetBadConstrainedCellValue instead.
                        If m_Context.OptRunInfo.CurrentOptModel.EFRunInfo IsNot Nothing Then
                            If m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFUserControlledVariable IsNot Nothing Then
                                If Double.IsNaN(l_EvaluatedSolution.EFConstrainedCellValue) Then
                                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Efficient Frontier: constrained cell evaluates to error for " & l_EvaluatedSolution.SolutionID_OptQuest)
                                    l_ConstrainedValueForCurrentSolution = EfficientFrontierUtils.EF_GetBadConstrainedCellValue(m_Context)
                                Else
                                    l_ConstrainedValueForCurrentSolution = l_EvaluatedSolution.EFConstrainedCellValue
                                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Efficient Frontier: constrained cell value = " & l_ConstrainedValueForCurrentSolution & " for " & l_EvaluatedSolution.SolutionID_OptQuest)
                                End If
                                l_EvaluatedSolution.OptQuestSolution.SetVariableValue(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFUserControlledVariable, l_ConstrainedValueForCurrentSolution)
                                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EF: SetVariableValue returned.")
                            End If
                        End If

                        ' For an engine solution the objective is set and EvaluateComplete called
                        ' here, once per collected result; Evaluate itself calls EvaluateComplete
                        ' only in single-core runs.
                        If Not m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial Then
                            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Returning objective function value for " & l_EvaluatedSolution.SolutionID_OptQuest & ": " & Format(l_EvaluatedSolution.ObjectiveFunctionValueWithPenaltiesToPassToOptQuestAsDouble, "0.00"))
                            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Objective function value for " & l_EvaluatedSolution.SolutionID_OptQuest & ": " & Format(l_EvaluatedSolution.ObjectiveFunctionValueWithPenaltiesToPassToOptQuestAsDouble, "0.00"))
                            l_EvaluatedSolution.OptQuestSolution.SetObjectiveValue(m_UserControlledObjective, l_EvaluatedSolution.ObjectiveFunctionValueWithPenaltiesToPassToOptQuestAsDouble)

                            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Evaluate_MultiCore: returned objective value to OptQuest=" & Format(l_EvaluatedSolution.ObjectiveFunctionValueWithPenaltiesToPassToOptQuestAsDouble, "0.00") & " for solutionID=" & l_EvaluatedSolution.SolutionID_OptQuest)
                            EvaluateComplete(l_EvaluatedSolution.OptQuestSolution)
                            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Called EvaluateComplete for solutionID=" & l_EvaluatedSolution.SolutionID_OptQuest)
                        End If
                    End If

                    ' In drain mode the loop ends when the result for p_Solution's own iteration
                    ' has been collected (p_Solution is never Nothing in this mode) or a stop was
                    ' marked; otherwise it ends after any one result or a stop mark.
                    If l_NeedToEvaluateAllOutstandingSolutions Then

                        If OptimizationUtils.CheckIfOptimizationMarkedToStop(m_Context) Then
                            l_EvaluatedSolutionsHaveAllBeenReceivedForThisTrial = True
                        ElseIf l_EvaluatedSolution IsNot Nothing AndAlso l_EvaluatedSolution.SolutionID_OptQuest = p_Solution.GetIteration Then
                            l_EvaluatedSolutionsHaveAllBeenReceivedForThisTrial = True
                        End If
                    Else
                        l_EvaluatedSolutionsHaveAllBeenReceivedForThisTrial = (l_EvaluatedSolution IsNot Nothing Or OptimizationUtils.CheckIfOptimizationMarkedToStop(m_Context))
                    End If
                Loop While Not l_EvaluatedSolutionsHaveAllBeenReceivedForThisTrial
            End If

            ' Skipped once any multicore path has already called StopOptimization.
            If Not m_Context.OptRunInfo.OptQuest_Multicore_CalledStopOptimization Then
                'We need this to ensure that StopOptimization gets called only once in multicore optimizations

                Dim l_ErrorStop As Boolean

                ' Only the stop button, automation and time limit are checked here; trial count,
                ' progress, formula and target checks run after MonitorStatus.
                l_ErrorStop = Optimize_OptQuest_Stopping_MultiCore_ToBeCalledFromEvaluateEvent()
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_Stopping_MultiCore_ToBeCalledFromEvaluateEvent returned: " & l_ErrorStop)
                If l_ErrorStop Then
                    Optimize_OptQuest_Evaluate_MultiCore = True
                End If
            End If
        Catch eOptQuest As com.opttek.optquest.COptQuestException
            SetOptQuestErrorInEventHandler("COptQuestException in Evaluate_Multicore event handler: " & eOptQuest.ErrorNumber, eOptQuest)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("COptQuestException in OptQuest Evaluate event handler: " & eOptQuest.ErrorNumber)
            StopOptimization()
            'We need this to ensure that StopOptimization gets called only once in multicore optimizations
            m_Context.OptRunInfo.OptQuest_Multicore_CalledStopOptimization = True
        Catch eX As Exception
            SetOptQuestErrorInEventHandler("Error in OptQuest Evaluate event handler: " & eX.Message, eX)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Error in OptQuest Evaluate event handler: " & eX.Message)
            StopOptimization()
            'We need this to ensure that StopOptimization gets called only once in multicore optimizations
            m_Context.OptRunInfo.OptQuest_Multicore_CalledStopOptimization = True
        Finally
            If p_Solution Is Nothing Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Exiting " & CALL_NAME & " with p_Solution=Nothing")
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Exiting " & CALL_NAME & " with iteration ID=" & p_Solution.GetIteration() & ", return value=" & Optimize_OptQuest_Evaluate_MultiCore)
            End If
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentSubtract()

            If p_Solution Is Nothing Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Exiting " & CALL_NAME & " with p_Solution=Nothing")
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Exiting " & CALL_NAME & " for p_Solution with iteration ID " & p_Solution.GetIteration())

            End If
        End Try
    End Function


    ''' <summary>
    ''' Reads the timer directly rather than ElapsedTicks, which only the MonitorStatus handlers
    ''' update.
    ''' </summary>
    Private Function Optimize_OptQuest_Stopping_MultiCore_ToBeCalledFromEvaluateEvent() As Boolean
        If EvPopGetRunStatus(m_Context, m_Context.OptRunInfo.PopHandle) = EvRunStatus.MarkToStop Then
            m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.ButtonPressed
        Else
            If m_Context.OptRunInfo.StoppedThroughAutomation Then
                m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Automation
            ElseIf m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.ConstraintAnalysis Then
                'This is an Efficient Frontier. Check the Runtime Limit criteria
                With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.EfficientFrontierRuntime
                    ' EF runs check only the EF time limit at this point.
                    If .EFTimeSpanStoppingConditionEnabled Then
                        If EvPopGetTimerValue(m_Context, m_Context.OptRunInfo.PopHandle) >= .EFTimeSpanInMilliseconds Then
                            m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Time
                        End If
                    End If
                End With
            Else
                'This section handles all optimizations other than efficient frontier analyses.
                With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime
                    'see if time exceeds limit
                    If .TimeSpanStoppingCondition Then
                        If EvPopGetTimerValue(m_Context, m_Context.OptRunInfo.PopHandle) >= .TimeSpanInMilliseconds Then
                            m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Time
                        End If
                    End If
                End With
            End If
        End If
        Return (m_Context.OptRunInfo.CurrentOptModel.Results.StopReason <> 0)
    End Function

    ''' <summary>
    ''' Checks the stopping conditions for a multicore optimization after MonitorStatus is called for an evaluated solution.
    ''' </summary>
    ''' <param name="p_EvaluatedSolution">
    ''' The evaluated solution that prompted MonitorStatus to be called for it.
    ''' </param>
    Private Function Optimize_OptQuest_PausingAndStopping_MultiCore_ToBeCalledFromMonitorStatusEvent(p_EvaluatedSolution As EvaluatedSolution) As Boolean
        ' Multicore stop check after a solution is monitored. EF runs check the total trial
        ' budget, then progress, then whether the completed trials for the current constraining
        ' value are used up, each only when no earlier reason is set. Other runs check target,
        ' trial count, formula and progress, a later match overwriting an earlier one; the
        ' objective and formula values come from the evaluated solution itself.
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_PausingAndStopping_MultiCore_ToBeCalledFromMonitorStatusEvent: Entering for " & p_EvaluatedSolution.SolutionID_OptQuest)

        If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.ConstraintAnalysis Then
            'This is an Efficient Frontier. Check the Runtime Limit criteria
            With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.EfficientFrontierRuntime

                If .EFTrialCountStoppingConditionEnabled Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Checking EFTrialCountStoppingCondition, RunInfo.NumTrials=" & m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials & ", .EFTrialCountPerConstrainingValue * RunInfo.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count" & CInt(.EFTrialCountPerConstrainingValue * m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count))
                    If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials >= .EFTrialCountPerConstrainingValue * m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Checking EFTrialCountStoppingCondition, condition met")
                        m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Trials
                    End If
                End If

                If m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.None Then
                    If .EFProgressStoppingConditionEnabled Then
                        If m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.UpdateProgressCheckersWithBestValuesAndTellIfProgressStoppingConditionMet Then m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Progress
                    End If
                End If

                If m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.None Then
                    ' Uses EFNumCompletedTrials, counted in the MonitorStatus handlers, whereas
                    ' the Evaluate side passes EFNumTrialUnderWay.
                    If Optimize_OptQuest_Stopping_EFCheckIfTimeToMoveOnToNextConstrainingValue_Multicore(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumCompletedTrials) Then
                        m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.TimeToMoveOnToTheNextConstrainingValue
                    End If
                End If

            End With
        Else
            'This section handles all optimizations other than efficient frontier analyses.

            With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime
                ' The target check uses this solution's own objective with penalties; as in the
                ' single-core check, only an exact match counts.
                If m_Context.OptRunInfo.RuntimeGoalType = OptimizerGoalType.TargetValue AndAlso p_EvaluatedSolution.SolutionIsValid_ForNonEFOptimizations AndAlso System.Math.Abs(p_EvaluatedSolution.ObjectiveFunctionValueWithPenaltiesAsDouble(True, p_EvaluatedSolution.SolutionIsValid_ForNonEFOptimizations) - m_Context.OptRunInfo.RuntimeTargetValue) <= 0 Then
                    'if goal is "Target" and goal cell matches target then stop execution
                    m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.TargetReached
                End If

                If .TrialCountStoppingCondition Then
                    'Check if number of trials reaches limit for this optimization
                    If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials >= .TrialCount Then
                        m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Trials
                    End If
                End If

                'This enables the user to stop the optimization when a formula evaluates to True
                If .FormulaStoppingCondition Then
                    ' The formula value was captured with the evaluated solution, so the check
                    ' refers to this solution and not to whatever the workbook currently holds.
                    If p_EvaluatedSolution.FormulaInFormulaStoppingCondition_Value Then m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Formula
                End If

                If .ProgressStoppingCondition Then
                    If IsChangeConditionMet(m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties) Then m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Progress
                End If
            End With
        End If

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_PausingAndStopping_MultiCore_ToBeCalledFromMonitorStatusEvent: exiting")

        Return (m_Context.OptRunInfo.CurrentOptModel.Results.StopReason <> 0)
    End Function


#Region "Multicore Preamble"

    ''' <summary>
    ''' This gets called after an evaluation is complete in a multicore optimization.  This is where the bulk of the
    ''' processing of the evaluated solution is done.
    ''' </summary>
    Public Function Optimize_OptQuest_MonitorStatus_MultiCore(ByVal p_Solution As com.opttek.optquest.COptQuestSolution) As Boolean
        ' Multicore counterpart of Optimize_OptQuest_MonitorStatus: maps the OptQuest iteration to
        ' a simulation ID, fetches the stored EvaluatedSolution, and updates constraint results,
        ' counts, bests, the original-solution record, the log and the display from that stored
        ' result rather than from OptRunInfo's last values. A new best is also written back into
        ' the model. When a stop condition holds, this solution's ID becomes the cutoff for later
        ' calls.
        Dim adjustableCells_CurrentGeneValuesForTrial() As Double
        Dim l_NewBestFound As Boolean
        Dim l_AtomicConstraintEvaluationResults() As Double = Nothing
        Dim l_AtomicConstraint As OptAtomicConstraint
        Dim l_Retcode As Integer
        Dim LinearFunctionEvaluations() As Double = Nothing
        Dim l_EvaluatedSolution As EvaluatedSolution = Nothing
        Dim l_TempSoftConstraintPenalties() As Double = Nothing
        Dim l_LocationReached As Double
        Dim l_DtoolsSolutionIDToProcess As Integer

        If p_Solution Is Nothing Then
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering Optimize_OptQuest_MonitorStatus, p_Solution=Nothing")
        Else
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering Optimize_OptQuest_MonitorStatus, p_Solution.GetIteration=" & p_Solution.GetIteration())
        End If
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentAdd()

        ' Nothing stands for the forced originals, which are given simulation ID 1; otherwise the
        ' mapping takes into account whether the originals were forced.
        If p_Solution Is Nothing Then
            l_DtoolsSolutionIDToProcess = 1
        Else
            l_DtoolsSolutionIDToProcess = OptQuestUtils.OptQuestSolutionID_To_DtoolsSolutionID(p_Solution.GetIteration(), m_Context.OptRunInfo.OQOriginalValuesWereForcedOnFirstTrial)
        End If

        ' Solutions after the one that caused a stop are skipped entirely, including the table
        ' cleanup at the end, since nothing is fetched for them.
        If m_IdOfLastSolutionToProcess > 0 And l_DtoolsSolutionIDToProcess > m_IdOfLastSolutionToProcess Then
            'We do nothing in this method if we are receiving an EvaluatedSolution instance after the one
            'that caused the stopping condition.
        Else
            Try
                l_LocationReached = 10
                l_EvaluatedSolution = m_MCoreManager.EvaluatedSolutionsToMonitor(l_DtoolsSolutionIDToProcess)
                If l_EvaluatedSolution Is Nothing Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus_MultiCore, did not get l_EvaluatedSolution for p_SolutionID=" & l_DtoolsSolutionIDToProcess)
                Else
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus_MultiCore, got l_EvaluatedSolution for p_SolutionID=" & l_DtoolsSolutionIDToProcess)

                End If

                l_LocationReached = 20
                If Double.IsNaN(m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties) Then
                    'This occurs for the first valid trial.
                    l_LocationReached = 30
                    l_NewBestFound = l_EvaluatedSolution.SolutionIsValid_ForNonEFOptimizations
                    l_LocationReached = 40
                Else
                    l_LocationReached = 50
                    ' Same new-best rule as the single-core method, applied to this solution's own
                    ' validity and objective with penalties.
                    l_NewBestFound = l_EvaluatedSolution.SolutionIsValid_ForNonEFOptimizations AndAlso OptUtilsGeneral.ObjectiveFunctionValueIsBetter(l_EvaluatedSolution.ObjectiveFunctionValueWithPenaltiesAsDouble(True, l_EvaluatedSolution.SolutionIsValid_ForNonEFOptimizations), m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties, m_Context.OptRunInfo.RuntimeGoalType, m_Context.OptRunInfo.RuntimeTargetValue)
                    l_LocationReached = 60
                End If
                ' Penalties come from this solution's own results instead of the shared
                ' m_SoftConstraintPenalties.
                OptQuestUtils.ReadSoftConstraintPenalties_MultiCore(m_Context, l_EvaluatedSolution, l_TempSoftConstraintPenalties)


                'Put constraint values for the current trial in an array.
                If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
                    ReDim l_AtomicConstraintEvaluationResults(m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)
                    For lAtomicConstraintIndex As Integer = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                        l_AtomicConstraint = m_Context.OptRunInfo.AtomicConstraintObjects(lAtomicConstraintIndex)
                        ' Same encoding as the single-core method: hard constraints -1 for met and
                        ' 0 for not met, soft constraints their penalty, met when it is 0.
                        If l_AtomicConstraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard Then
                            l_LocationReached = 70
                            If m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial Then
                                l_LocationReached = 80
                                l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) = IIf(l_AtomicConstraint.IsMetOnCurrentTrial_DeterminedOutsideEngine, -1, 0)
                                l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine = (l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) <> 0)
                                l_LocationReached = 90
                            Else
                                l_LocationReached = 100
                                l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) = IIf(p_Solution.IsFeasible(m_Context.OptRunInfo.OptQuestRequirements(lAtomicConstraintIndex)), -1, 0)
                                l_LocationReached = 110
                                l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine = (l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) <> 0)
                                l_LocationReached = 120
                            End If
                            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus_MultiCore, l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine=" & l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine)
                        Else
                            l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) = l_TempSoftConstraintPenalties(lAtomicConstraintIndex)
                            l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine = (l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) = 0)
                        End If

                        With l_AtomicConstraint
                            If .IsMetOnCurrentTrialAsSeenByOptimizationEngine Then
                                .NumberOfTrialsMet += 1
                            End If
                        End With
                    Next
                    l_LocationReached = 130
                    OptimizationUtils.StoreBooleanInfoInParentConstraintObjects(m_Context)
                    l_LocationReached = 140
                End If

                l_LocationReached = 190
                If l_EvaluatedSolution.SolutionIsValid_ForNonEFOptimizations Then
                    m_Context.OptRunInfo.CurrentOptModel.Results.NumValidTrials += 1
                End If
                ' Counting happens in iteration order because MonitorStatus drains its buffer in
                ' order, so trial numbers match OptQuest's sequence.
                m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials += 1
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus_MultiCore, NumTrials=" & m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus_MultiCore, NumValidTrials=" & m_Context.OptRunInfo.CurrentOptModel.Results.NumValidTrials)

                m_Context.OptRunInfo.ElapsedTicks = EvPopGetTimerValue(m_Context, m_Context.OptRunInfo.PopHandle)

                l_LocationReached = 200
                ' The watcher shows this solution's iteration count and the completed trial count.
                Galvator.Risk.Progress.OptSharedXLWatcherUtils.WatcherXLChannel_NumIterations = l_EvaluatedSolution.NumIters
                Galvator.Risk.Progress.OptSharedXLWatcherUtils.WatcherXLChannel_NumTrialUnderWay = m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials

                If l_NewBestFound Then
                    l_LocationReached = 210
                    m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialNumber = m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials
                    Galvator.Risk.Progress.OptSharedXLWatcherUtils.WatcherXLChannel_BestTrialNumber = m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialNumber
                    l_LocationReached = 220
                    m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties = l_EvaluatedSolution.ObjectiveFunctionValueWithPenaltiesAsDouble(True, l_EvaluatedSolution.SolutionIsValid_ForNonEFOptimizations)
                    m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithoutPenalties = l_EvaluatedSolution.ObjectiveFunctionValueWithoutPenaltiesAsDouble(True, l_EvaluatedSolution.SolutionIsValid_ForNonEFOptimizations)

                    'Set ElapsedTicks at moment new best is found
                    l_LocationReached = 230
                    m_Context.OptRunInfo.BestTrialTicks = m_Context.OptRunInfo.ElapsedTicks
                    ' ElapsedTicks in milliseconds converted to seconds, so 2500 gives 2.5.
                    m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialSecondsToGet = (m_Context.OptRunInfo.ElapsedTicks / 1000)

                End If

                'Set the conditions at the original solution
                If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1 Then
                    l_LocationReached = 260
                    m_Context.OptRunInfo.CurrentOptModel.Results.OriginalSolutionIsValid = l_EvaluatedSolution.SolutionIsValid_ForNonEFOptimizations
                    m_Context.OptRunInfo.CurrentOptModel.Results.OriginalValueWithPenalties = l_EvaluatedSolution.ObjectiveFunctionValueWithPenaltiesAsDouble(True, l_EvaluatedSolution.SolutionIsValid_ForNonEFOptimizations)
                    m_Context.OptRunInfo.CurrentOptModel.Results.OriginalValueWithoutPenalties = l_EvaluatedSolution.ObjectiveFunctionValueWithoutPenaltiesAsDouble(True, l_EvaluatedSolution.SolutionIsValid_ForNonEFOptimizations)
                    l_LocationReached = 270
                End If

                l_LocationReached = 280
                With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro
                    If .AfterStorageMacroEnabled Then
                        OptimizationUtils.RunUserMacro(m_Context, XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, .AfterStorageMacro))
                    End If
                End With
                l_LocationReached = 290

                Dim TempValuesToSendToLog() As Double = Nothing
                ' A fresh gene array for this solution, filled from the original values when
                ' forcing and otherwise from p_Solution, and used for the log record and for
                ' writing a new best back into the model.
                adjustableCells_CurrentGeneValuesForTrial = New Double(m_Context.OptRunInfo.NumGenes - 1) {}
                With l_EvaluatedSolution
                    m_Context.OptRunInfo.extraLogData.Iters = .NumIters
                    m_Context.OptRunInfo.extraLogData.Mean = .GoalCellStatisticValue(Galvator.DT.Core.OptimizerStatistic.Mean)
                    m_Context.OptRunInfo.extraLogData.Stdev = .GoalCellStatisticValue(Galvator.DT.Core.OptimizerStatistic.StdDeviation)
                    m_Context.OptRunInfo.extraLogData.Min = .GoalCellStatisticValue(Galvator.DT.Core.OptimizerStatistic.Minimum)
                    m_Context.OptRunInfo.extraLogData.Max = .GoalCellStatisticValue(Galvator.DT.Core.OptimizerStatistic.Maximum)
                End With
                With m_Context.OptRunInfo
                    .extraLogData.ValidTrialCount = CInt(.CurrentOptModel.Results.NumValidTrials)

                    If .OQForcingOriginalValuesOnFirstTrial Then
                        adjustableCells_CurrentGeneValuesForTrial = (DirectCast(.AllAdjustableCells_OriginalValues.Clone, Double()))
                    Else
                        OptQuestUtils.OptQuestGetSolutionVariableValues(m_Context, p_Solution, m_Variables, adjustableCells_CurrentGeneValuesForTrial)
                    End If

                    If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
                        ' Requirement values for the log come from this solution's stored results.
                        l_EvaluatedSolution.GetRequirementValuesToSendToLog(TempValuesToSendToLog)
                    End If


                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to call EvLogWriteRecordVB with path=" & m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath & ", newBest=" & IIf(l_NewBestFound, -1, 0) & ", l_EvaluatedSolution.ObjectiveFunctionValueWithoutPenaltiesAsDouble=" & l_EvaluatedSolution.ObjectiveFunctionValueWithoutPenaltiesAsDouble(True, l_EvaluatedSolution.SolutionIsValid_ForNonEFOptimizations) & ", l_EvaluatedSolution.ObjectiveFunctionValueWithPenaltiesAsDouble=" & l_EvaluatedSolution.ObjectiveFunctionValueWithPenaltiesAsDouble(True, l_EvaluatedSolution.SolutionIsValid_ForNonEFOptimizations))
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(.CurrentGenes, ".CurrentGenes", 20)
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(TempValuesToSendToLog, "l_RequirementValuesToSendToLog", 20)
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(l_AtomicConstraintEvaluationResults, "l_AtomicConstraintEvaluationResults", 20)
                    l_LocationReached = 300

                    'Write info to Report and Log Files
                    l_Retcode = EvLogWriteRecordWVB(
                         m_Context, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, IIf(l_NewBestFound, -1, 0), EvPopGetTimerValue(m_Context, m_Context.OptRunInfo.PopHandle),
                          l_EvaluatedSolution.ObjectiveFunctionValueWithoutPenaltiesAsDouble(True, l_EvaluatedSolution.SolutionIsValid_ForNonEFOptimizations), l_EvaluatedSolution.ObjectiveFunctionValueWithPenaltiesAsDouble(True, l_EvaluatedSolution.SolutionIsValid_ForNonEFOptimizations),
                          l_AtomicConstraintEvaluationResults, TempValuesToSendToLog, LinearFunctionEvaluations, adjustableCells_CurrentGeneValuesForTrial, .extraLogData)
                    l_LocationReached = 310
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EvLogWriteRecordVB returned result=" & l_Retcode)

                    If l_Retcode <> 0 Then ThrowEvLibException(m_Context, "Optimize_OptQuest_MonitorStatus_MultiCore", "EvLogWriteRecordVB", l_Retcode, True)

                End With

                ' After the first trial the progress display is initialized with its duration
                ' unless automated runs suppress it.
                If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1 AndAlso Not m_Context.OptRunInfo.SuppressProgressWindowDuringAutomatedOptimizations Then
                    l_LocationReached = 320
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus_MultiCore method, about to call Watcher.InitializeAfterFirstTrial")
                    OptimizationUtils.InitializeAfterFirstTrial(m_Context, Environment.TickCount - m_FirstTrialStartingTickCount)
                    l_LocationReached = 330
                End If

                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus_MultiCore: about to call UpdateStatusBarAndProgressForm")
                l_LocationReached = 340
                OptimizationUtils.UpdateStatusBar(m_Context, True, False, False)
                l_LocationReached = 350

                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus_MultiCore: entering screen updating section")
                l_LocationReached = 380
                ' Results are saved for this simulation ID in every case; for a new best its
                ' values are also written into the model and its simulation values restored before
                ' the screen refresh, so the workbook shows the best solution.
                Dtools.RiskOptMultiCoreSaveResultsVB(m_Context, l_DtoolsSolutionIDToProcess, l_NewBestFound)
                If l_NewBestFound Then
                    'Return values to the model and wait for calculation
                    m_Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel2(adjustableCells_CurrentGeneValuesForTrial)
                    Dtools.RiskOptMultiCoreRestoreSimulationValuesVB(l_DtoolsSolutionIDToProcess)
                    OptimizationUtils.QuickScreenUpdate(m_Context)
                End If
                l_LocationReached = 390
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus_MultiCore: exiting screen updating section")
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus_MultiCore, about to check for pausing and stopping conditions.")
                ' The stop check runs only while no path has stopped the run; when it says stop,
                ' this solution's Dtools ID becomes the cutoff.
                If Not m_Context.OptRunInfo.OptQuest_Multicore_CalledStopOptimization Then
                    'We need this to ensure that StopOptimization gets called only once in multicore optimizations
                    Optimize_OptQuest_MonitorStatus_MultiCore = Optimize_OptQuest_PausingAndStopping_MultiCore_ToBeCalledFromMonitorStatusEvent(l_EvaluatedSolution)
                    If Optimize_OptQuest_MonitorStatus_MultiCore Then
                        m_IdOfLastSolutionToProcess = l_EvaluatedSolution.solutionID_Dtools
                    End If
                End If
            Catch eOptQuest As com.opttek.optquest.COptQuestException
                ' Errors are stored and the run stopped; the flag set afterwards keeps the other
                ' multicore paths from calling StopOptimization again.
                SetOptQuestErrorInEventHandler("COptQuestException in Optimize_OptQuest_MonitorStatus_MultiCore event handler: " & eOptQuest.ErrorNumber & ", l_LocationReached: " & l_LocationReached, eOptQuest)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("COptQuestException in MonitorStatus_Multicore event handler: " & eOptQuest.ErrorNumber)
                StopOptimization()
                'We need this to ensure that StopOptimization gets called only once in multicore optimizations
                m_Context.OptRunInfo.OptQuest_Multicore_CalledStopOptimization = True
            Catch eX As Exception
                SetOptQuestErrorInEventHandler("Error in OptQuest Optimize_OptQuest_MonitorStatus_MultiCore event handler: " & eX.Message & ", l_LocationReached: " & l_LocationReached & ", dtoolsSolutionID: " & l_DtoolsSolutionIDToProcess, eX)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Error in OptQuest MonitorStatus event handler: " & eX.Message & ", l_LocationReached: " & l_LocationReached & ", dtoolsSolutionID: " & l_DtoolsSolutionIDToProcess)
                StopOptimization()
                'We need this to ensure that StopOptimization gets called only once in multicore optimizations
                m_Context.OptRunInfo.OptQuest_Multicore_CalledStopOptimization = True
            End Try
        End If

        ' The stored result is removed whether processing succeeded or failed; solutions skipped
        ' by the cutoff were never fetched and stay in the table.
        If l_EvaluatedSolution IsNot Nothing Then
            m_MCoreManager.EvaluatedSolutionsToMonitor.Remove(l_EvaluatedSolution.solutionID_Dtools)
        End If

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentSubtract()

        If p_Solution Is Nothing Then
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Exiting Optimize_OptQuest_MonitorStatus with p_Solution=Nothing")
        Else
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Exiting Optimize_OptQuest_MonitorStatus with p_Solution.GetIteration=" & p_Solution.GetIteration())
        End If
    End Function
#End Region

    ''' <summary>
    ''' Single-core EF bookkeeping: records constraint results from the engine, lets EFRunInfo
    ''' compare the constrained value and objective with every constraining value, decides validity,
    ''' updates counts, logs the list of constraining values that got a new best, and returns the
    ''' stop check. A solution is valid only when every hard constraint is met and the constrained
    ''' value meets some EF constraint.
    ''' </summary>
    Public Function Optimize_OptQuest_MonitorStatus_EF(ByVal p_Solution As com.opttek.optquest.COptQuestSolution) As Boolean
        '  This is called only if Not p_Solution Is Nothing
        Dim l_AtomicConstraintEvaluationResults() As Double = Nothing
        Dim l_AtomicConstraint As OptAtomicConstraint
        Dim l_NewBestForCurrentConstrainingValueFound As Boolean
        Dim l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest() As Integer = Nothing
        Dim l_NumHardConstraintsThatAreNotMetOnCurrentTrial As Integer
        Dim l_ConstrainedCellValueMeetsSomeEFConstraint As Boolean
        Dim l_LocationReached As Double
        Dim l_EFConsiderLastSolutionNonOptimum As Boolean
        Dim l_Retcode As Integer
        Dim l_LinearFunctionEvaluations() As Double = Nothing

        ' MonitorStatus catches this exception and only logs it.
        If p_Solution Is Nothing Then
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering Optimize_OptQuest_MonitorStatus_EF with p_Solution = Nothing")
            Throw New PalException(System.Reflection.MethodBase.GetCurrentMethod.Name & ": this section of code is not supposed to be called with p_Solution=Nothing")
        Else
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering Optimize_OptQuest_MonitorStatus_EF, p_Solution.GetIteration =" & p_Solution.GetIteration())
        End If
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentAdd()

        Try
            With m_Context.OptRunInfo

                'Put constraint values for the current trial in an array.
                l_LocationReached = 10
                If .AtomicConstraintObjects.Count > 0 Then
                    ReDim l_AtomicConstraintEvaluationResults(.AtomicConstraintObjects.Count - 1)

                    For lAtomicConstraintIndex As Integer = 0 To .AtomicConstraintObjects.Count - 1
                        l_AtomicConstraint = .AtomicConstraintObjects(lAtomicConstraintIndex)
                        ' Constraint status always comes from the engine here, since original
                        ' values are forced only in value analyses.
                        If l_AtomicConstraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard Then
                            l_LocationReached = 100
                            l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) = IIf(p_Solution.IsFeasible(.OptQuestRequirements(lAtomicConstraintIndex)), -1, 0)
                            l_LocationReached = 110
                            l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine = (l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) <> 0)
                            l_LocationReached = 120
                            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ", atomic constraint " & lAtomicConstraintIndex & ": IsMetOnCurrentTrialAsSeenByOptimizationEngine=" & l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine)
                        Else
                            l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) = m_SoftConstraintPenalties(lAtomicConstraintIndex)
                            l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine = (l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) = 0)
                        End If

                        With l_AtomicConstraint
                            If .IsMetOnCurrentTrialAsSeenByOptimizationEngine Then
                                .NumberOfTrialsMet += 1
                            End If
                        End With

                    Next
                    l_LocationReached = 130
                    OptimizationUtils.StoreBooleanInfoInParentConstraintObjects(m_Context)
                    l_LocationReached = 140

                End If

                l_LocationReached = 150
                ' Returns whether the current constraining value got a new best and fills the list
                ' of constraining-value indices for which this trial is a new best; a non-Nothing
                ' list marks the trial for RiskOptNewBestJustFoundVB.
                l_NewBestForCurrentConstrainingValueFound = .CurrentOptModel.EFRunInfo.ProcessValueOfConstrainedCellInRelationToDifferentConstrainingValues(.CurrentOptModel.EFRunInfo.EFConstrainedCellValue, .LastValueWithPenaltiesToPassToOptQuest, l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ", l_NewBestForCurrentConstrainingValueFound=" & l_NewBestForCurrentConstrainingValueFound)
                l_EFConsiderLastSolutionNonOptimum = (l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest IsNot Nothing)
                l_LocationReached = 160
                l_NumHardConstraintsThatAreNotMetOnCurrentTrial = OptUtilsConstraints.NumHardConstraintsThatAreNotMetOnCurrentTrial(m_Context)
                l_ConstrainedCellValueMeetsSomeEFConstraint = .CurrentOptModel.EFRunInfo.ConstrainedValueMeetsSomeEFConstraint(.CurrentOptModel.EFRunInfo.EFConstrainedCellValue)
                .LastSolutionIsValid = ((l_NumHardConstraintsThatAreNotMetOnCurrentTrial = 0) And l_ConstrainedCellValueMeetsSomeEFConstraint)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ", RunInfo.LastSolutionIsValid=" & m_Context.OptRunInfo.LastSolutionIsValid)

                ' A trial with any unmet hard constraint never counts as a new best for any
                ' constraining value, whatever EFRunInfo reported.
                If l_NumHardConstraintsThatAreNotMetOnCurrentTrial > 0 Then
                    l_NewBestForCurrentConstrainingValueFound = False
                    l_EFConsiderLastSolutionNonOptimum = False
                End If

                If l_EFConsiderLastSolutionNonOptimum OrElse m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1 Then
                    Dtools.RiskOptNewBestJustFoundVB(m_Context)
                End If

                l_LocationReached = 170

                ' Invalid trials are logged with NaN objective values.
                If Not m_Context.OptRunInfo.LastSolutionIsValid Then
                    m_Context.OptRunInfo.LastValueWithoutPenalties = Double.NaN
                    m_Context.OptRunInfo.LastValueWithPenalties = Double.NaN
                End If
                l_LocationReached = 190
                If m_Context.OptRunInfo.LastSolutionIsValid Then
                    m_Context.OptRunInfo.CurrentOptModel.Results.NumValidTrials += 1
                End If
                m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials += 1
                ' EFNumCompletedTrials counts trials finished within the EF run and feeds the log
                ' and the multicore move-on check.
                m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumCompletedTrials += 1
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ", RunInfo.NumTrials=" & m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ", RunInfo.NumValidTrials=" & m_Context.OptRunInfo.CurrentOptModel.Results.NumValidTrials)

                m_Context.OptRunInfo.ElapsedTicks = EvPopGetTimerValue(m_Context, .PopHandle)
                'Set the conditions at the original solution
                l_LocationReached = 200
                If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1 Then
                    l_LocationReached = 260
                    m_Context.OptRunInfo.CurrentOptModel.Results.OriginalSolutionIsValid = m_Context.OptRunInfo.LastSolutionIsValid
                    m_Context.OptRunInfo.CurrentOptModel.Results.OriginalValueWithPenalties = m_Context.OptRunInfo.LastValueWithPenalties
                    m_Context.OptRunInfo.CurrentOptModel.Results.OriginalValueWithoutPenalties = m_Context.OptRunInfo.LastValueWithoutPenalties
                    l_LocationReached = 270
                End If
                l_LocationReached = 280
                ' As in the regular handler, listeners refresh simulation results before the user
                ' macro runs.
                If m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro.AfterStorageMacroEnabled Then
                    RaiseEvent RequestUpdateOfSimulationResults(False)
                    l_LocationReached = 285
                    OptimizationUtils.RunUserMacro(m_Context, XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro.AfterStorageMacro))
                End If
                l_LocationReached = 290
                m_Context.OptRunInfo.extraLogData.ValidTrialCount = CInt(m_Context.OptRunInfo.CurrentOptModel.Results.NumValidTrials)
                ' EF log fields: the constrained value, 1 or 0 for whether it meets some
                ' constraining value, the EF completed trial count, and the number of the EF
                ' optimization under way.
                m_Context.OptRunInfo.extraLogData.EFConstrainedValue = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellValue
                m_Context.OptRunInfo.extraLogData.EFConstraintMetForSomeConstrainingValue = IIf(l_ConstrainedCellValueMeetsSomeEFConstraint, 1, 0)
                m_Context.OptRunInfo.extraLogData.EFTrialCount = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumCompletedTrials
                m_Context.OptRunInfo.extraLogData.EFOptimizationNumber = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumOptimizationUnderWay
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to call EvLogWriteRecord2WVB with path=" & m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath & ", LastValueWithoutPenalties=" & m_Context.OptRunInfo.LastValueWithoutPenalties & ", LastValueWithPenalties=" & m_Context.OptRunInfo.LastValueWithPenalties & ", .extraLogData.EFConstrainedValue: " & m_Context.OptRunInfo.extraLogData.EFConstrainedValue & ", .extraLogData.EFConstraintMetForSomeConstrainingValue: " & m_Context.OptRunInfo.extraLogData.EFConstraintMetForSomeConstrainingValue & ", .extraLogData.EFTrialCount: " & m_Context.OptRunInfo.extraLogData.EFTrialCount & ", .extraLogData.EFOptimizationNumber: " & m_Context.OptRunInfo.extraLogData.EFOptimizationNumber)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(m_Context.OptRunInfo.CurrentGenes, ".CurrentGenes", 20)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(m_Context.OptRunInfo.OQRequirementValuesToSendToLog, ".OQRequirementValuesToSendToLog", 20)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(l_AtomicConstraintEvaluationResults, "l_AtomicConstraintEvaluationResults", 20)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest, "l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest", 20)

                ' EF records carry the list of indices that got a new best instead of the -1/0
                ' flag used by the regular log.
                l_LocationReached = 300
                'Write info to Report and Log Files
                l_Retcode = EvLogWriteRecord2WVB(
                    m_Context, .CurrentOptModel.Results.ReportInformation.LogPath, l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest, EvPopGetTimerValue(m_Context, .PopHandle),
                    .LastValueWithoutPenalties, .LastValueWithPenalties, l_AtomicConstraintEvaluationResults, .OQRequirementValuesToSendToLog, l_LinearFunctionEvaluations, .CurrentGenes, .extraLogData)
                l_LocationReached = 310

                If l_Retcode <> 0 Then ThrowEvLibException(m_Context, System.Reflection.MethodBase.GetCurrentMethod.Name, "EvLogWriteRecord2WVB", l_Retcode, True)

                If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1 Then
                    l_LocationReached = 320
                    If Not m_Context.OptRunInfo.SuppressProgressWindowDuringAutomatedOptimizations Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & " method, about to call Watcher.InitializeAfterFirstTrial")
                        OptimizationUtils.InitializeAfterFirstTrial(m_Context, Environment.TickCount - m_FirstTrialStartingTickCount)
                    End If
                    l_LocationReached = 330
                End If

                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ": about to call UpdateStatusBarAndProgressForm")
                l_LocationReached = 340
                OptimizationUtils.UpdateStatusBar(m_Context, True, False, False)
                l_LocationReached = 350


                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ": entering screen updating section")
                l_LocationReached = 380
                ' The screen is refreshed only when the current constraining value got a new best.
                If l_NewBestForCurrentConstrainingValueFound Then
                    OptimizationUtils.QuickScreenUpdate(m_Context)
                End If
                l_LocationReached = 390
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ": exiting screen updating section")
            End With
            ' The stop check may also set TimeToMoveOnToTheNextConstrainingValue, which ends only
            ' the current constraining value's optimization.
            Return Optimize_OptQuest_PausingAndStopping()
        Catch eOptQuest As com.opttek.optquest.COptQuestException
            SetOptQuestErrorInEventHandler("COptQuestException MonitorStatus_EF event handler: " & eOptQuest.ErrorNumber & ", l_LocationReached: " & l_LocationReached, eOptQuest)
            StopOptimization()
        Catch eX As Exception
            SetOptQuestErrorInEventHandler("Error in OptQuest MonitorStatus_EF event handler: " & eX.Message & ", l_LocationReached: " & l_LocationReached, eX)
            StopOptimization()
        Finally
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentSubtract()
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Exiting Optimize_OptQuest_MonitorStatus_EF")
        End Try
    End Function

    ''' <summary>
    ''' Checks if time to stop optimization and move on to the next constraining value in the the EF procedure.
    ''' </summary>
    Private Sub Optimize_OptQuest_Stopping_EFCheckIfTimeToMoveOnToNextConstrainingValue()
        ' Exact equality: with 50 trials per optimization in this pass, the move-on reason is set
        ' by the check made while the 50th trial is under way.
        If m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumTrialUnderWay = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumTrialsPerOptimizationInCurrentPass Then
            m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.TimeToMoveOnToTheNextConstrainingValue
        End If
    End Sub

    ''' <summary>
    ''' Multicore EF bookkeeping for one solution, using the stored EvaluatedSolution for penalties,
    ''' the constrained value and the objective instead of OptRunInfo's last values. Validity is
    ''' kept in a local, results are saved under the simulation ID, and the log record uses a gene
    ''' array read from p_Solution. A stop for any reason other than moving on to the next
    ''' constraining value makes this solution's iteration the cutoff.
    ''' </summary>
    Public Function Optimize_OptQuest_MonitorStatus_EF_Multicore(ByVal p_Solution As com.opttek.optquest.COptQuestSolution) As Boolean
        Dim l_AdjustableCellValues() As Double           'Gene values for the current trial
        Dim l_AtomicConstraintEvaluationResults() As Double = Nothing
        Dim l_AtomicConstraint As OptAtomicConstraint
        Dim l_Retcode As Integer
        Dim l_NewBestFound As Boolean
        Dim l_EFConsiderLastSolutionNonOptimum As Boolean
        Dim l_ConstrainedCellValueMeetsSomeEFConstraint As Boolean
        Dim l_EvaluatedSolution As EvaluatedSolution
        Dim l_LastSolutionIsValid As Boolean
        Dim l_TempSoftConstraintPenalties() As Double = Nothing
        Dim l_LocationReached As Double
        Dim l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest() As Integer = Nothing
        Dim l_Prob_CI_IsMetOnCurrentTrial() As Double = Nothing


        ' This check is outside the Try, so the exception reaches MonitorStatus's own Catch, which
        ' only logs it.
        If p_Solution Is Nothing Then
            Throw New PalException(System.Reflection.MethodBase.GetCurrentMethod.Name & "_Multicore: this section of code is not supposed to be called with p_Solution=Nothing")
        End If

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering Optimize_OptQuest_MonitorStatus_EF, SolutionID=" & p_Solution.GetIteration())
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentAdd()

        ' The cutoff is compared with the OptQuest iteration, the ID this method stores below.
        If m_IdOfLastSolutionToProcess > 0 And p_Solution.GetIteration() > m_IdOfLastSolutionToProcess Then
            'We do nothing in this method if we are receiving an EvaluatedSolution instance after the one
            'that caused the stopping condition.
        Else
            Try
                l_LocationReached = 10

                ' The stored result is looked up by the OptQuest iteration number.
                l_EvaluatedSolution = m_MCoreManager.EvaluatedSolutionsToMonitor(p_Solution.GetIteration())
                Dim l_RequirementValuesToSendToLog() As Double = Nothing

                With m_Context.OptRunInfo
                    l_LocationReached = 50
                    OptQuestUtils.ReadSoftConstraintPenalties_MultiCore(m_Context, l_EvaluatedSolution, l_TempSoftConstraintPenalties)

                    'Put constraint values for the current trial in an array.
                    If .AtomicConstraintObjects.Count > 0 Then
                        ReDim l_AtomicConstraintEvaluationResults(.AtomicConstraintObjects.Count - 1)
                        For lAtomicConstraintIndex As Integer = 0 To .AtomicConstraintObjects.Count - 1
                            l_AtomicConstraint = .AtomicConstraintObjects(lAtomicConstraintIndex)
                            If l_AtomicConstraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard Then
                                l_LocationReached = 100
                                l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) = IIf(p_Solution.IsFeasible(.OptQuestRequirements(lAtomicConstraintIndex)), -1, 0)
                                l_LocationReached = 110
                                l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine = (l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) <> 0)
                                l_LocationReached = 120
                                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ", atomic constraint " & lAtomicConstraintIndex & ": IsMetOnCurrentTrialAsSeenByOptimizationEngine=" & l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine)
                            Else
                                l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) = l_TempSoftConstraintPenalties(lAtomicConstraintIndex)
                                l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine = (l_AtomicConstraintEvaluationResults(lAtomicConstraintIndex) = 0)
                            End If

                            With l_AtomicConstraint
                                If .IsMetOnCurrentTrialAsSeenByOptimizationEngine Then
                                    .NumberOfTrialsMet += 1
                                End If
                            End With
                        Next
                        l_LocationReached = 130
                        OptimizationUtils.StoreBooleanInfoInParentConstraintObjects(m_Context)
                        l_LocationReached = 140
                    End If

                    l_LocationReached = 150
                    ' As in the single-core EF handler, the objective compared is the value passed
                    ' to the engine.
                    l_NewBestFound = .CurrentOptModel.EFRunInfo.ProcessValueOfConstrainedCellInRelationToDifferentConstrainingValues(l_EvaluatedSolution.EFConstrainedCellValue, l_EvaluatedSolution.ObjectiveFunctionValueWithPenaltiesToPassToOptQuestAsDouble, l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest)
                    l_EFConsiderLastSolutionNonOptimum = (l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest IsNot Nothing)
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ", l_NewBestForCurrentConstrainingValueFound=" & l_NewBestFound)
                    l_LocationReached = 160
                    Dim l_NumHardConstraintsThatAreNotMetOnCurrentTrial As Integer = OptUtilsConstraints.NumHardConstraintsThatAreNotMetOnCurrentTrial(m_Context)
                    l_ConstrainedCellValueMeetsSomeEFConstraint = .CurrentOptModel.EFRunInfo.ConstrainedValueMeetsSomeEFConstraint(l_EvaluatedSolution.EFConstrainedCellValue)
                    ' Validity is kept in this local and not written to
                    ' OptRunInfo.LastSolutionIsValid.
                    l_LastSolutionIsValid = ((l_NumHardConstraintsThatAreNotMetOnCurrentTrial = 0) And l_ConstrainedCellValueMeetsSomeEFConstraint)
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ", l_LastSolutionIsValid=" & l_LastSolutionIsValid)

                    ' Any unmet hard constraint rules out a new best for every constraining value.
                    If l_NumHardConstraintsThatAreNotMetOnCurrentTrial > 0 Then
                        l_NewBestFound = False
                        l_EFConsiderLastSolutionNonOptimum = False
                    End If
                    ' Results are saved under the simulation ID and flagged when the solution got
                    ' a new best for some constraining value or when NumTrials is 1 at this point.
                    Dtools.RiskOptMultiCoreSaveResultsVB(m_Context, l_EvaluatedSolution.solutionID_Dtools, l_EFConsiderLastSolutionNonOptimum OrElse .CurrentOptModel.Results.NumTrials = 1)

                    l_LocationReached = 170
                    l_LocationReached = 190
                    If l_LastSolutionIsValid Then
                        .CurrentOptModel.Results.NumValidTrials += 1
                    End If
                    .CurrentOptModel.Results.NumTrials += 1

                    .CurrentOptModel.EFRunInfo.EFNumCompletedTrials += 1

                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ", RunInfo.NumTrials=" & .CurrentOptModel.Results.NumTrials)
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ", RunInfo.NumValidTrials=" & .CurrentOptModel.Results.NumValidTrials)

                    .ElapsedTicks = EvPopGetTimerValue(m_Context, .PopHandle)
                    l_LocationReached = 200
                    Galvator.Risk.Progress.OptSharedXLWatcherUtils.WatcherXLChannel_NumIterations = l_EvaluatedSolution.NumIters
                    Galvator.Risk.Progress.OptSharedXLWatcherUtils.WatcherXLChannel_NumTrialUnderWay = .CurrentOptModel.Results.NumTrials

                    With .CurrentOptModel.OptimizationSettings.Macro
                        l_LocationReached = 280
                        If .AfterStorageMacroEnabled Then
                            OptimizationUtils.RunUserMacro(m_Context, XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, .AfterStorageMacro))
                        End If
                    End With
                    l_LocationReached = 290

                    If .AtomicConstraintObjects.Count > 0 Then
                        l_EvaluatedSolution.GetRequirementValuesToSendToLog(l_RequirementValuesToSendToLog)
                    End If

                    ' Gene values for the log record are read from p_Solution, so they belong to
                    ' this solution.
                    ReDim l_AdjustableCellValues(.NumGenes - 1)
                    OptQuestUtils.OptQuestGetSolutionVariableValues(m_Context, p_Solution, m_Variables, l_AdjustableCellValues)

                    .extraLogData.Iters = l_EvaluatedSolution.NumIters
                    .extraLogData.Mean = l_EvaluatedSolution.GoalCellStatisticValue(Galvator.DT.Core.OptimizerStatistic.Mean)
                    .extraLogData.Stdev = l_EvaluatedSolution.GoalCellStatisticValue(Galvator.DT.Core.OptimizerStatistic.StdDeviation)
                    .extraLogData.Min = l_EvaluatedSolution.GoalCellStatisticValue(Galvator.DT.Core.OptimizerStatistic.Minimum)
                    .extraLogData.Max = l_EvaluatedSolution.GoalCellStatisticValue(Galvator.DT.Core.OptimizerStatistic.Maximum)

                    .extraLogData.ValidTrialCount = CInt(.CurrentOptModel.Results.NumValidTrials)

                    ' EF log fields come from this solution's stored results, matching the
                    ' single-core EF record.
                    .extraLogData.EFConstrainedValue = l_EvaluatedSolution.EFConstrainedCellValue
                    .extraLogData.EFConstraintMetForSomeConstrainingValue = IIf(l_ConstrainedCellValueMeetsSomeEFConstraint, 1, 0)

                    .extraLogData.EFTrialCount = .CurrentOptModel.EFRunInfo.EFNumCompletedTrials
                    .extraLogData.EFOptimizationNumber = .CurrentOptModel.EFRunInfo.EFNumOptimizationUnderWay


                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to call EvLogWriteRecordVB with path=" & .CurrentOptModel.Results.ReportInformation.LogPath & ", .ObjectiveFunctionValueWithoutPenaltiesAsDouble(True)=" & l_EvaluatedSolution.ObjectiveFunctionValueWithoutPenaltiesAsDouble(True, l_LastSolutionIsValid) & ", .ObjectiveFunctionValueWithPenaltiesAsDouble(True)" & l_EvaluatedSolution.ObjectiveFunctionValueWithPenaltiesAsDouble(True, l_LastSolutionIsValid) & ", .extraLogData.EFConstrainedValue: " & .extraLogData.EFConstrainedValue & ", .extraLogData.EFConstraintMetForSomeConstrainingValue: " & .extraLogData.EFConstraintMetForSomeConstrainingValue & ", .extraLogData.EFTrialCount: " & .extraLogData.EFTrialCount & ", .extraLogData.EFOptimizationNumber: " & .extraLogData.EFOptimizationNumber)
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(l_AdjustableCellValues, "l_CurrentGeneValues", 20)
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(l_RequirementValuesToSendToLog, "l_RequirementValuesToSendToLog", 20)
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(l_AtomicConstraintEvaluationResults, "l_AtomicConstraintEvalutationResults", 20)
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest, "l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest", 20)

                    l_LocationReached = 300
                    'Write info to Report and Log Files
                    l_Retcode = EvLogWriteRecord2WVB(
                         m_Context, .CurrentOptModel.Results.ReportInformation.LogPath,
                         l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest, EvPopGetTimerValue(m_Context, .PopHandle),
                         l_EvaluatedSolution.ObjectiveFunctionValueWithoutPenaltiesAsDouble(True, l_LastSolutionIsValid), l_EvaluatedSolution.ObjectiveFunctionValueWithPenaltiesAsDouble(True, l_LastSolutionIsValid), l_AtomicConstraintEvaluationResults, l_RequirementValuesToSendToLog, l_Prob_CI_IsMetOnCurrentTrial, l_AdjustableCellValues, .extraLogData)
                    l_LocationReached = 310

                    If l_Retcode <> 0 Then ThrowEvLibException(m_Context, System.Reflection.MethodBase.GetCurrentMethod.Name, "EvLogWriteRecord2WVB", l_Retcode, True)

                    If .CurrentOptModel.Results.NumTrials = 1 Then
                        l_LocationReached = 320
                        If Not m_Context.OptRunInfo.SuppressProgressWindowDuringAutomatedOptimizations Then
                            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & " method, about to call Watcher.InitializeAfterFirstTrial")
                            OptimizationUtils.InitializeAfterFirstTrial(m_Context, Environment.TickCount - m_FirstTrialStartingTickCount)
                        End If

                        l_LocationReached = 330
                    End If

                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ": about to call UpdateStatusBarAndProgressForm")
                    l_LocationReached = 340
                    OptimizationUtils.UpdateStatusBar(m_Context, True, False, False)

                    l_LocationReached = 350

                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ": entering screen updating section")
                    l_LocationReached = 380

                    If l_NewBestFound Then
                        OptimizationUtils.QuickScreenUpdate(m_Context)
                    End If
                    l_LocationReached = 390
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.Name & ": exiting screen updating section")

                    ' Runs only while no path has stopped the run yet.
                    If Not .OptQuest_Multicore_CalledStopOptimization Then
                        'We need this to ensure that StopOptimization gets called only once in multicore optimizations
                        Optimize_OptQuest_MonitorStatus_EF_Multicore = Optimize_OptQuest_PausingAndStopping_MultiCore_ToBeCalledFromMonitorStatusEvent(l_EvaluatedSolution)
                        If Optimize_OptQuest_MonitorStatus_EF_Multicore Then
                            If m_Context.OptRunInfo.CurrentOptModel.Results.StopReason <> OptimizerStopReason.TimeToMoveOnToTheNextConstrainingValue Then
                                'If we stopped for a reason other than a constraining value being reached, this is the last solution we process.
                                m_IdOfLastSolutionToProcess = l_EvaluatedSolution.SolutionID_OptQuest
                            End If
                        End If
                    End If

                End With

            Catch eOptQuest As com.opttek.optquest.COptQuestException
                SetOptQuestErrorInEventHandler("COptQuestException in Optimize_OptQuest_MonitorStatus_EF_Multicore event handler: " & eOptQuest.ErrorNumber & ", l_LocationReached: " & l_LocationReached, eOptQuest)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("COptQuestException in MonitorStatus_Multicore event handler: " & eOptQuest.ErrorNumber)
                StopOptimization()
                'We need this to ensure that StopOptimization gets called only once in multicore optimizations
                m_Context.OptRunInfo.OptQuest_Multicore_CalledStopOptimization = True
            Catch eX As Exception
                SetOptQuestErrorInEventHandler("Error in OptQuest Optimize_OptQuest_MonitorStatus_EF_Multicore event handler: " & eX.Message & ", l_LocationReached: " & l_LocationReached, eX)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Error in OptQuest MonitorStatus event handler: " & eX.Message & ", l_LocationReached: " & l_LocationReached)
                StopOptimization()
                'We need this to ensure that StopOptimization gets called only once in multicore optimizations
                m_Context.OptRunInfo.OptQuest_Multicore_CalledStopOptimization = True
            End Try

        End If

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentSubtract()

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Exiting Optimize_OptQuest_MonitorStatus_EF_Multicore")
    End Function

    ''' <summary>
    ''' True when the given count equals the per-pass trial count. Evaluate passes
    ''' EFNumTrialUnderWay to decide whether to drain outstanding solutions; the MonitorStatus stop
    ''' check passes EFNumCompletedTrials to set the move-on reason.
    ''' </summary>
    Private Function Optimize_OptQuest_Stopping_EFCheckIfTimeToMoveOnToNextConstrainingValue_Multicore(p_NumTrials As Integer) As Boolean
        If p_NumTrials = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumTrialsPerOptimizationInCurrentPass Then
            Optimize_OptQuest_Stopping_EFCheckIfTimeToMoveOnToNextConstrainingValue_Multicore = True
        End If
    End Function

    ''' <summary>
    ''' Converts the solution into gene form through m_Variables and compares every gene with the
    ''' originals using exact equality, returning False at the first difference: originals (1.5, 2)
    ''' against (1.5, 2.0000001) give False. Evaluate calls this only for a real iteration-1
    ''' solution, so p_Solution is never Nothing here.
    ''' </summary>
    Public Function OptQuestSolutionVariableValuesAreTheSameAsTheOriginalSuggestedValues(ByVal p_Solution As com.opttek.optquest.COptQuestSolution) As Boolean
        Dim l_AdjustableCellValues() As Double           'Gene values for the current trial
        Dim lVarInd As Integer

        ReDim l_AdjustableCellValues(m_Context.OptRunInfo.NumGenes - 1)
        OptQuestUtils.OptQuestGetSolutionVariableValues(m_Context, p_Solution, m_Variables, l_AdjustableCellValues)
        For lVarInd = 0 To m_Context.OptRunInfo.NumGenes - 1
            If m_Context.OptRunInfo.AllAdjustableCells_OriginalValues(lVarInd) <> l_AdjustableCellValues(lVarInd) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Reads OptQuest's termination code after a run. Code 5 sets OptimalSolutionFound, except in a
    ''' constraint analysis that already has a stop reason; code 13 always sets
    ''' StoppedByCompletionOfRankAndSelection. The text built for the other codes is only written to
    ''' the debug log, with unknown codes using the engine's own string. Any error is swallowed.
    ''' </summary>
    Public Sub StoreTerminationReason()
        Dim l_TerminationReason As Integer, l_TerminationReasonString As String = ""

        Try
            ' Nothing is read when the genetic algorithm engine was used.
            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                Exit Sub
            End If

            l_TerminationReason = GetTerminationReason()
            ' In a constraint analysis an existing stop reason, such as moving on to the next
            ' constraining value, is kept rather than replaced by OptimalSolutionFound.
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType <> OptimizerAnalysisType.ConstraintAnalysis OrElse m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.None Then
                If l_TerminationReason = 5 Then    'The optimal solution was found
                    m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.OptimalSolutionFound
                End If
            End If

            If l_TerminationReason = 13 Then
                m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.StoppedByCompletionOfRankAndSelection
            End If
            Select Case l_TerminationReason
                Case 0
                    l_TerminationReasonString = "The optimization has not been started."
                Case 1
                    l_TerminationReasonString = "The optimization is still running."
                Case 3
                    l_TerminationReasonString = "The optimization was solved using a Linear/Integer/Mixed Integer Program."
                Case 4
                    l_TerminationReasonString = "The optimization stopped due to the Auto Stop feature."
                Case 5
                    l_TerminationReasonString = "The optimal solution was found."
                Case 6
                    l_TerminationReasonString = "The optimization stopped when the maximum number of iterations was reached."
                Case 7
                    l_TerminationReasonString = "The optimization stopped when the maximum time was reached."
                Case 8
                    l_TerminationReasonString = "The optimization was stopped by the user."
                Case 9
                    l_TerminationReasonString = "Rank And Selection completed."
                Case 10
                    l_TerminationReasonString = "The optimization stopped due to an exception."
                Case 12
                    l_TerminationReasonString = "There are no solutions that satisfy the constraints."
                Case Else
                    l_TerminationReasonString = GetTerminationReasonString()
            End Select

            ' Example: code 7 is logged as the maximum-time text followed by " (OptQuest
            ' termination code: 7)".
            l_TerminationReasonString = l_TerminationReasonString & " (OptQuest termination code: " & l_TerminationReason & ")"
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(l_TerminationReasonString)
        Catch eX As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Counts hard constraints whose locally decided status is not met. Any error returns 0, which
    ''' Optimize_OptQuest_MonitorStatus reads as every hard constraint met.
    ''' </summary>
    Public Function NumHardConstraintsThatAreNotMetOnCurrentTrial_DeterminedOutsideEngine() As Integer
        Try
            Dim l_NumHardConstraintsThatAreNotMetOnCurrentTrial_DeterminedOutsideEngine As Integer
            For lAtomicConstraintIndex As Integer = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                With m_Context.OptRunInfo.AtomicConstraintObjects(lAtomicConstraintIndex)
                    If .ParentConstraint.ConstraintType = OptimizerConstraintType.Hard AndAlso Not .IsMetOnCurrentTrial_DeterminedOutsideEngine Then
                        l_NumHardConstraintsThatAreNotMetOnCurrentTrial_DeterminedOutsideEngine += 1
                    End If
                End With
            Next

            Return l_NumHardConstraintsThatAreNotMetOnCurrentTrial_DeterminedOutsideEngine
        Catch eX As Exception
            Return 0
        End Try
    End Function

    Private Function IsChangeConditionMet(ByVal p_BestValueSoFar As Double) As Boolean
        If m_ProgressChecker Is Nothing Then
            ' The checker is created once from the progress settings, with ProgressMaxChange
            ' divided by 100 (a setting of 1 becomes 0.01) and the percent flag passed alongside.
            m_ProgressChecker = New OptProgressChecker(m_Context, m_Context.OptRunInfo.RuntimeGoalType, m_Context.OptRunInfo.RuntimeTargetValue, m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.ProgressTrialCount, m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.ProgressMaxChange / 100, m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.ProgressMaxChangeIsPercent)
        End If
        ' Each call feeds the current best and returns True when progress over the configured
        ' trial count is judged insufficient.
        Return m_ProgressChecker.PassCurrentBestValueAndTellIfInsufficientProgressMade(p_BestValueSoFar)
    End Function

    ''' <summary>
    ''' Records an error that was the result of failure within an OptQuest event handler.
    ''' </summary>
    ''' <param name="p_Message">
    ''' The message to be associated with the error.
    ''' </param>
    ''' <param name="p_Exception">
    ''' The exception to be associated with the error.
    ''' </param>
    Private Sub SetOptQuestErrorInEventHandler(ByVal p_Message As String, p_Exception As Exception)
        ' A later error overwrites an earlier one, so only the last recorded handler error is
        ' rethrown.
        OptQuestErrorInEventHandler_Message = p_Message
        OptQuestErrorInEventHandler_Exception = p_Exception
    End Sub

    ''' <summary>
    ''' Rethrows an error from within OptQuest that has been stored within this class as a string and possibly an exception.
    ''' </summary>
    ''' <remarks>
    ''' An exception is thrown only if OptQuestErrorInEventHandler_Message is populated.
    ''' </remarks>
    Friend Sub RethrowOptQuestErrorFromEventHandlerIfNeeded()
        ' Nothing is thrown when no message was recorded. A recorded OperationCanceledException
        ' comes back as a new OperationCanceledException so callers can still tell cancellation
        ' apart; any other error becomes a PalException carrying only the message.
        If Not String.IsNullOrEmpty(OptQuestErrorInEventHandler_Message) Then
            If GetType(OperationCanceledException).IsInstanceOfType(OptQuestErrorInEventHandler_Exception) Then
                Throw New OperationCanceledException()
            Else
                Throw New PalException(OptQuestErrorInEventHandler_Message)
            End If
        End If
    End Sub

End Class
