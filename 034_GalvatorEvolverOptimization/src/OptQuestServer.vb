' Connects a spreadsheet optimization model to the OptQuest engine by subclassing the engine's
' optimization class. PassSettings must run first: it sets up the engine, its variables, the
' objective, the requirements, the linear constraints and a suggested starting solution. The
' engine then calls Evaluate and MonitorStatus for each solution. Evaluate writes the trial values
' into the adjustable cells, recalculates and reports the objective and requirement values back.
' MonitorStatus scores the trial, logs it and decides whether to stop. Both share run state
' through m_Context.OptRunInfo. Errors inside these callbacks are only recorded and the engine is
' stopped; the caller rethrows them through RethrowOptQuestErrorFromEventHandlerIfNeeded once the
' engine has returned.
Option Explicit On

Imports Galvator.DT.Core.EvLib
Imports Galvator.DT.Core
Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil.XLApplication
Imports Galvator.DT.XLUtil.XLRange
Imports Galvator.DT.XLUtil.XLCell
Imports Galvator.DT.XLUtil.XLWorkbook
Imports Galvator.DT.XLUtil.XLWorksheet
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.Evolver.Main
Imports Galvator.Evolver.Progress
Imports com.opttek.optquest

''' <summary>
''' The engine calls back into the Evaluate and MonitorStatus overrides. The main instance is
''' configured once through PassSettings. Extra short-lived instances, built with the testing flag
''' set, exist only to check efficient-frontier constraining values for feasibility.
''' </summary>
Public Class OptQuestServer

    Inherits COptQuestOptimization

    Private Const NUM_PARALLEL_SOLUTIONS_REQUESTED_FROM_OPTQUEST As Integer = 16

    ''' <summary>
    ''' Nearly every method reads and writes m_Context.OptRunInfo, so Evaluate and MonitorStatus
    ''' pass per-trial results to each other through that object, not through fields of this class.
    ''' </summary>
    Private m_Context As EvolverContext

    ''' <summary>
    ''' Supplies the methods that add variables, budget constraints and efficient-frontier
    ''' constraints to the engine; PassSettings calls them with this instance as the target.
    ''' </summary>
    Private m_OptQuestSettings As OptQuestSettings

    ''' <summary>
    ''' Created only when PassSettings runs without linear programming. Optimize_OptQuest_Evaluate
    ''' sends each objective value through it, except in linear-programming-interface mode or while
    ''' the original values are being forced.
    ''' </summary>
    Private m_UserControlledObjective As COptQuestUserControlledObjective

    ''' <summary>
    ''' Filled by PassSettings, and position i holds the engine variable for gene i, as the
    ''' suggested-solution loop shows. Every method that reads values out of a solution depends on
    ''' this ordering and on PassSettings having run first.
    ''' </summary>
    Private m_Variables As List(Of COptQuestVariable)

    ''' <summary>
    ''' Environment.TickCount captured when the first trial starts evaluating. MonitorStatus
    ''' subtracts it from the current tick count to pass the first trial's duration to
    ''' InitializeAfterFirstTrial.
    ''' </summary>
    Private m_FirstTrialStartingTickCount As Integer

    Private m_IdOfLastSolutionToProcess As Integer

    Private m_IDsOfOptQuestSolutionsToProcessInMonitorStatus As New Dictionary(Of Integer, COptQuestSolution)

    Private m_IDOfLastOptQuestSolutionProcessedInMonitorStatus As Integer

    ''' <summary>
    ''' True only for throwaway instances made by
    ''' EF_LinearConstraintTesting_CreateServerAndPassSettings. For them PassSettings skips the
    ''' suggested solution, the requirements and the user-controlled variable constraint.
    ''' </summary>
    Private m_EFLinearConstraintTesting As Boolean

    ''' <summary>
    ''' Index of the constraining value under test. When it is above zero it is also appended to the
    ''' log file names, so the setup log becomes OptQuestLog_Setup3.htm for index 3 and several test
    ''' instances do not overwrite each other's logs.
    ''' </summary>
    Private m_EFLinearConstraintTesting_Index As Integer

    ''' <summary>
    ''' Created lazily by IsChangeConditionMet on its first call. It then keeps state across trials,
    ''' since each call feeds it the current best value.
    ''' </summary>
    Private m_ProgressChecker As OptProgressChecker

    ''' <summary>
    ''' Written by Optimize_OptQuest_Evaluate from the hidden sheet and read by the MonitorStatus
    ''' methods for soft constraints, using the same index as AtomicConstraintObjects. For each
    ''' trial, Evaluate must therefore run before MonitorStatus.
    ''' </summary>
    Private m_SoftConstraintPenalties() As Double

    ''' <summary>
    ''' Set by SetOptQuestErrorInEventHandler when a callback fails. A non-empty message is what
    ''' makes RethrowOptQuestErrorFromEventHandlerIfNeeded throw once control is back outside the
    ''' engine.
    ''' </summary>
    Public Property OptQuestErrorInEventHandler_Message As String = Nothing
    Public Property OptQuestErrorInEventHandler_Exception As Exception = Nothing


    ''' <summary>
    ''' Raised with False just before the after-storage user macro runs, in both the standard and
    ''' the efficient-frontier status handlers.
    ''' </summary>
    Public Event RequestUpdateOfSimulationResults(ByVal p_OptimizationCompleted As Boolean)


    ''' <summary>
    ''' Only stores its arguments. The engine is not configured until PassSettings is called, so the
    ''' two testing parameters keep their defaults of False and 0 for the main optimization
    ''' instance.
    ''' </summary>
    Public Sub New(ByVal p_Context As EvolverContext, ByVal p_OptQuestSettings As OptQuestSettings, Optional ByVal p_EFLinearConstraintTesting As Boolean = False, Optional ByVal p_EFLinearConstraintTesting_Index As Integer = 0)
        ' The base engine object is built with the usage count reported by the native library.
        MyBase.New(Galvator.DT.Native.Library.GetOptQuestUsageCount())

        m_Context = p_Context
        m_OptQuestSettings = p_OptQuestSettings
        m_EFLinearConstraintTesting = p_EFLinearConstraintTesting
        m_EFLinearConstraintTesting_Index = p_EFLinearConstraintTesting_Index

    End Sub

    ''' <summary>
    ''' Configures the engine in a fixed order: general options, optional log files, variables,
    ''' objective, budget constraints, efficient-frontier constraint, suggested solution,
    ''' requirements and linear constraints. The objective and requirement choices depend on
    ''' p_UseLinearProgramming, so a single instance is set up for either linear programming or
    ''' normal search, not both.
    ''' </summary>
    Public Sub PassSettings(ByVal p_PassLinearConstraintsToOptQuest As Boolean, ByVal p_TightenSharpLinearConstraintsPassedToOptQuest As Boolean, ByVal p_TightenNonSharpLinearConstraintsPassedToOptQuest As Boolean, ByVal p_UseLinearProgramming As Boolean, ByVal p_MILPTighteningDegreeForSharpConstraints As Integer, ByVal p_MILPTighteningDegreeForNonsharpConstraints As Integer)
        Dim l_SuggestedValues() As Double
        Dim l_SetupLogPath As String = ""
        Dim l_SolutionsLogPath As String = ""

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ": p_UseLinearProgramming=" & CStr(p_UseLinearProgramming) & ", p_PassLinearConstraintsToOptQuest=" & CStr(p_PassLinearConstraintsToOptQuest) &
                                                                    ", p_TightenSharpLinearConstraintsPassedToOptQuest=" & CStr(p_TightenSharpLinearConstraintsPassedToOptQuest) & ", p_TightenNonSharpLinearConstraintsPassedToOptQuest=" & CStr(p_TightenNonSharpLinearConstraintsPassedToOptQuest), False)

        ' Inside this block, members with a leading dot belong to m_Context.OptRunInfo, while
        ' unqualified calls such as SetRandomSeed go to the engine base class.
        With m_Context.OptRunInfo
            UseEnglishOnly(True)
            ' Iterations are unbounded here so that stopping is decided by this class's own checks
            ' through the user-controlled stop. The linear-programming branch below lowers the
            ' limit to 2.
            SetMaximumIterations(Integer.MaxValue)
            SetRandomSeed(.OptimizationSeed)
            SetUseMinimizeError(True)
            SetHandleNonLinear(False)

            Dim l_SetupLogName As String = If(p_UseLinearProgramming, "OptQuestLog_Setup_LP", "OptQuestLog_Setup")
            Dim l_SolutionsLogName As String = If(p_UseLinearProgramming, "OptQuestLog_Solutions_LP", "OptQuestLog_Solutions")
            ' Both log paths sit in the system temp folder, and the index suffix is added only
            ' when the testing index is positive. With index 0 the names are OptQuestLog_Setup.htm
            ' and OptQuestLog_Solutions.csv, or the _LP variants when linear programming is used.
            l_SetupLogPath = StringUtil.AddTrailingString(System.IO.Path.GetTempPath(), "\") & l_SetupLogName & If(m_EFLinearConstraintTesting_Index > 0, m_EFLinearConstraintTesting_Index, "") & ".htm"
            l_SolutionsLogPath = StringUtil.AddTrailingString(System.IO.Path.GetTempPath(), "\") & l_SolutionsLogName & If(m_EFLinearConstraintTesting_Index > 0, m_EFLinearConstraintTesting_Index, "") & ".csv"

            ' Engine logging is switched on only when the debug log is enabled. Each old file is
            ' deleted first, and any failure to delete, such as a missing or locked file, is
            ' ignored so that it cannot block the run.
            If m_Context.DebugLog.Enabled Then
                Try
                    System.IO.File.Delete(l_SetupLogPath)
                Catch l_ExcOK As Exception
                End Try
                LogSetup(l_SetupLogPath)
                Try
                    System.IO.File.Delete(l_SolutionsLogPath)
                Catch l_ExcOK As Exception
                End Try
                LogSolutions(l_SolutionsLogPath)
            End If

            ' The settings object creates the engine variables and returns them in gene order;
            ' every later step that indexes m_Variables depends on this call.
            m_Variables = m_OptQuestSettings.AddVariablesToEngine(m_Context, Me)

            ' In linear-programming mode the objective is a linear function over the variables,
            ' built from the model's objective function, and no user-controlled objective is
            ' created.
            If p_UseLinearProgramming Then
                Dim l_LPObjective As New COptQuestObjectiveFunction("myLPObjective")
                .OptQuestObjectiveFunction.OQ_AddVariablesToOptQuestLinearObjectiveFunction(l_LPObjective, m_Variables)
                If m_Context.OptRunInfo.RuntimeGoalType = OptimizerGoalType.Maximize Then
                    l_LPObjective.SetMaximize()
                Else
                    l_LPObjective.SetMinimize()
                End If
                AddObjectiveFunction(l_LPObjective)
                ' Two iterations combined with stopping on a successful MILP solve keeps the
                ' engine from continuing into a search once the linear program has been solved.
                SetMaximumIterations(2)
                StopOnSuccessfulMILP(True)
            Else
                ' Outside linear programming, the objective is user-controlled: its value is
                ' supplied for each solution by Optimize_OptQuest_Evaluate. Stopping is also left
                ' to this class.
                m_UserControlledObjective = New COptQuestUserControlledObjective("myObjective")
                If .RuntimeGoalType = OptimizerGoalType.Maximize Then
                    m_UserControlledObjective.SetMaximize()
                Else
                    m_UserControlledObjective.SetMinimize()
                End If
                AddObjective(m_UserControlledObjective)
                SetUserControlledStop(True)
            End If

            ' Budget constraints are added in both modes, after the objective, and they use the
            ' same ordered variable list.
            m_OptQuestSettings.AddBudgetConstraintsToEngine(Me, m_Variables)

            ' Efficient-frontier runs need the frontier constraint. The user-controlled variable
            ' constraint is turned on only for the real run, because test instances add their
            ' constraint for a single constraining value by index.
            If Not p_UseLinearProgramming AndAlso m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                If Not m_EFLinearConstraintTesting Then
                    SetUserControlledVariableConstraint(True)
                End If
                m_OptQuestSettings.EFAddConstraint(Me, m_EFLinearConstraintTesting, m_EFLinearConstraintTesting_Index)
            End If

            ' Only the main, non-linear-programming instance suggests the workbook's current
            ' values as a starting point, so the engine can consider them before its own guesses.
            If Not p_UseLinearProgramming AndAlso Not m_EFLinearConstraintTesting Then
                ' suggest the original values of the adjustable cells as the first solution
                l_SuggestedValues = CType(.AllAdjustableCells_OriginalValues.Clone(), Double())
                ' If the original values were judged invalid, no suggestion is made at all and the
                ' engine starts from its own solutions.
                If .OriginalAdjustableCellValuesAreOK Then
                    Dim l_SuggestedSolution As COptQuestSolution = CreateSolution()
                    ' The order and grouping transforms receive the cloned array, so
                    ' AllAdjustableCells_OriginalValues keeps the values exactly as read from the
                    ' workbook.
                    If m_Context.OptRunInfo.OrderManager.ThereAreGroupsWithOrderSolvingMethod Then
                        m_Context.OptRunInfo.OrderManager.OptQuest_TransformArrayBeforeSuggestingToEngine(l_SuggestedValues)
                    End If
                    If m_Context.OptRunInfo.GroupingManager.ThereAreGroupsWithGroupingSolvingMethod Then
                        m_Context.OptRunInfo.GroupingManager.OptQuest_TransformArrayBeforeSuggestingToEngine(l_SuggestedValues)
                    End If
                    ' Gene lL1 is written to m_Variables(lL1). This assumes the list from
                    ' AddVariablesToEngine holds at least NumGenes entries, in gene order.
                    For lL1 As Integer = 0 To .NumGenes - 1
                        l_SuggestedSolution.SetVariableValue(m_Variables(lL1), l_SuggestedValues(lL1))
                    Next lL1
                    AddSuggestedSolution(l_SuggestedSolution)
                End If
            End If

            ' Requirements, the engine's form of hard constraints, are registered only for the
            ' main non-linear-programming run. Test instances rely on linear constraints alone.
            If Not p_UseLinearProgramming AndAlso Not m_EFLinearConstraintTesting Then
                OptQuest_AddRequirementsToEngine()
            End If

            ' The flag is cleared first so that it ends up True only if
            ' AddLinearConstraintsCorrespondingToHardConstraints actually adds something during
            ' this call.
            m_Context.OptRunInfo.OQLinearConstraintsAddedBasedOnLinearityTesting = False
            ' Linear constraints are passed only when all of these hold: the caller asks for them,
            ' there is at least one budget cell, no groups use the order or grouping solving
            ' methods, and at least one atomic constraint may be linear.
            If p_PassLinearConstraintsToOptQuest AndAlso (m_Context.OptRunInfo.OQRecipeBudgetCellCount > 0 And Not m_Context.OptRunInfo.OrderManager.ThereAreGroupsWithOrderSolvingMethod And Not m_Context.OptRunInfo.GroupingManager.ThereAreGroupsWithGroupingSolvingMethod) AndAlso
               m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
                AddLinearConstraintsCorrespondingToHardConstraints(p_TightenSharpLinearConstraintsPassedToOptQuest, p_TightenNonSharpLinearConstraintsPassedToOptQuest, False, p_MILPTighteningDegreeForSharpConstraints, p_MILPTighteningDegreeForNonsharpConstraints)
            End If

            SetCannotGenerateAsTermReason(True)
        End With
    End Sub

    ''' <summary>
    ''' The requirement array is sized to the full list of atomic constraints, so requirement i
    ''' always lines up with atomic constraint i. Slots belonging to soft constraints stay Nothing.
    ''' Optimize_OptQuest_Evaluate and the MonitorStatus methods rely on this alignment when they
    ''' index OptQuestRequirements.
    ''' </summary>
    Public Sub OptQuest_AddRequirementsToEngine()
        If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
            ' With no atomic constraints the array is not resized, and the loop below does not
            ' run.
            ReDim m_Context.OptRunInfo.OptQuestRequirements(m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)
        End If

        For lL1 As Integer = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            With m_Context.OptRunInfo.AtomicConstraintObjects(lL1)
                ' only hard constraints are passed to the engine as requirements
                If .ParentConstraint.ConstraintType = OptimizerConstraintType.Hard Then
                    AddAtomicConstraintToOptQuest(lL1, .OQ_LowerRequirementLimit, .OQ_UpperRequirementLimit)
                End If
            End With
        Next lL1
    End Sub

    ''' <summary>
    ''' A NaN limit means that side has no bound. A NaN upper limit gives a lower-only requirement,
    ''' a NaN lower limit gives an upper-only requirement, and two numeric limits give a two-sided
    ''' requirement on the constraint's formula.
    ''' </summary>
    Private Sub AddAtomicConstraintToOptQuest(ByVal p_AtomicConstraintIndex As Integer, ByVal p_LowerRequirementLimit As Double, ByVal p_UpperRequirementLimit As Double)
        With m_Context.OptRunInfo
            If Double.IsNaN(p_UpperRequirementLimit) Then
                .OptQuestRequirements(p_AtomicConstraintIndex) = New COptQuestLowerRequirement(.AtomicConstraintObjects(p_AtomicConstraintIndex).AtomicFormula, p_LowerRequirementLimit)
            ElseIf Double.IsNaN(p_LowerRequirementLimit) Then
                .OptQuestRequirements(p_AtomicConstraintIndex) = New COptQuestUpperRequirement(.AtomicConstraintObjects(p_AtomicConstraintIndex).AtomicFormula, p_UpperRequirementLimit)
            Else
                .OptQuestRequirements(p_AtomicConstraintIndex) = New COptQuestDualRequirement(.AtomicConstraintObjects(p_AtomicConstraintIndex).AtomicFormula, p_LowerRequirementLimit, p_UpperRequirementLimit)
            End If
            AddRequirement(.OptQuestRequirements(p_AtomicConstraintIndex))
            ' The tolerance is set to zero after the requirement has been registered, so the
            ' engine treats any violation, however small, as infeasible.
            .OptQuestRequirements(p_AtomicConstraintIndex).SetTolerance(0)
        End With
    End Sub

    ''' <summary>
    ''' Adds linear versions of hard constraints only. Constraints whose function has been marked as
    ''' not to be treated as linear are skipped, and soft constraints are never passed, because they
    ''' affect only the objective through penalties.
    ''' </summary>
    Private Sub AddLinearConstraintsCorrespondingToHardConstraints(ByVal p_TightenSharpLinearConstraintsPassedToOptQuest As Boolean, ByVal p_TightenNonSharpLinearConstraintsPassedToOptQuest As Boolean, ByVal p_UseLinearProgramming As Boolean, ByVal p_MILPTighteningDegreeForSharpConstraints As Integer, ByVal p_MILPTighteningDegreeForNonsharpConstraints As Integer)
        If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear <> 0 Then
            For lL1 As Integer = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                If m_Context.OptRunInfo.AtomicConstraintObjects(lL1).ParentConstraint.ConstraintType = OptimizerConstraintType.Hard AndAlso Not m_Context.OptRunInfo.AtomicConstraintObjects(lL1).TheFunction.OQ_DecidedToNotTreatAsLinear Then
                    m_Context.OptRunInfo.AtomicConstraintObjects(lL1).OQ_AddLinearConstraintsToOptQuest(Me, m_Variables, p_TightenSharpLinearConstraintsPassedToOptQuest, p_TightenNonSharpLinearConstraintsPassedToOptQuest, p_UseLinearProgramming, p_MILPTighteningDegreeForSharpConstraints, p_MILPTighteningDegreeForNonsharpConstraints)
                    ' Setting this flag is what later makes Optimize_OptQuest_Evaluate test,
                    ' during the run, whether the requirement values still behave linearly.
                    m_Context.OptRunInfo.OQLinearConstraintsAddedBasedOnLinearityTesting = True
                End If
            Next lL1
        End If
    End Sub

    ' Finds the first constraining value of the efficient frontier for which the linear constraints can be met,
    ' and asks the user whether to continue with the remaining values.
    Public Sub EF_PerformLinearConstraintTesting()
        ' The search relies on EF_LinearConstraintTesting_WithSpecificConstrainingValue, which
        ' builds a throwaway engine for one constraining value and returns True when that value
        ' cannot be met. The first and last values are tested directly, then a bracket is narrowed
        ' to find the first index that can be met, and the user is asked whether to continue from
        ' that index.
        Dim l_OldMinIndex As Integer
        Dim l_OldMaxIndex As Integer
        Dim l_NewMinIndex As Integer
        Dim l_NewMaxIndex As Integer
        Dim l_Message As String = ""

        ' Testing runs only for efficient-frontier analyses whose constrained item is still being
        ' treated as linear; otherwise the method does nothing.
        If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier AndAlso Not m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear Then
            Try
                m_Context.ExcelApplication.StatusBar = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication, "EvolverApplication_S5300_StatusMessage_AnalyzingListOfConstrainingValues", Nothing, Nothing, Nothing, Nothing)

                Dim l_FirstUsableIndex As Integer
                With m_Context.OptRunInfo.CurrentOptModel.EFRunInfo
                    ' When the first value can be met, nothing is changed and no question is
                    ' asked. The work starts only if index 0 fails. If the last index fails as
                    ' well, every value is reported as unmeetable. With a single value, index 0
                    ' and the last index coincide, so a failure throws straight away.
                    If EF_LinearConstraintTesting_WithSpecificConstrainingValue(0) Then
                        If EF_LinearConstraintTesting_WithSpecificConstrainingValue(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - 1) Then
                            l_Message = "(" & .EFConstrainedCellNumberFormatter.FormatValue(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(0), True, False) & ", " &
                                IIf(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count > 2, "..., ", "") &
                                .EFConstrainedCellNumberFormatter.FormatValue(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - 1), True, False) & ")"
                            Throw New PalException(m_Context.ResourceString(LocalizedStringCategory.EvolverApplication, "EvolverApplication_S5301_ErrorMessage_ConstraintsCannotBeMetForAny", .TheEFConstraint.EFDisplayFormula_LHSide(True, True), Nothing, Nothing, Nothing) & " " & l_Message & ".")
                        End If

                        ' With two values, index 0 has failed and index 1 has passed, so the
                        ' answer is 1. That equals Count - 1, so the single-usable-value exception
                        ' below is thrown.
                        If .EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count = 2 Then
                            l_FirstUsableIndex = 1
                        Else
                            ' The bracket starts at min = 1 and max = Count, one past the last
                            ' index, and each call either raises min to the midpoint or lowers max
                            ' to it. With Count = 6, the first midpoint is 3; if 3 fails, min
                            ' becomes 3 and the next midpoint is 4; if 4 passes, max becomes 4.
                            ' The gap is then 1, so the first usable index is 4.
                            l_OldMinIndex = 1
                            l_OldMaxIndex = .EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count
                            Do
                                EF_LinearConstraintTesting_FindNarrowerBracket(l_OldMinIndex, l_OldMaxIndex, l_NewMinIndex, l_NewMaxIndex)
                                If l_NewMaxIndex - l_NewMinIndex <= 1.5 Then
                                    l_FirstUsableIndex = l_NewMaxIndex
                                    Exit Do
                                End If
                                l_OldMinIndex = l_NewMinIndex
                                l_OldMaxIndex = l_NewMaxIndex
                            Loop
                        End If

                        ' If only the last constraining value can be met, a frontier cannot be
                        ' drawn, so the run is aborted with a message that shows that value.
                        If l_FirstUsableIndex = .EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - 1 Then
                            Throw New PalDisplayableException(m_Context.ResourceString(LocalizedStringCategory.EvolverApplication, "EvolverApplication_S5302_ErrorMessage_ConstraintsCanBeMetForOneValueOnly", .TheEFConstraint.EFDisplayFormula_LHSide(True, True),
                                .EFConstrainedCellNumberFormatter.FormatValue(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - 1), True, False), Nothing, Nothing))
                        End If

                        ' The message lists the values being dropped: just index 0, indices 0 and
                        ' 1, or "first, ..., last-dropped" when three or more are skipped.
                        If l_FirstUsableIndex = 1 Then
                            l_Message = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication, "EvolverApplication_S5303_Message_ConstraintsCannotBeMetForConstrainingValue", .TheEFConstraint.EFDisplayFormula_LHSide(True, True),
                                .EFConstrainedCellNumberFormatter.FormatValue(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(0), True, False), Nothing, Nothing)
                        ElseIf l_FirstUsableIndex = 2 Then
                            l_Message = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication, "EvolverApplication_S5304_Message_ConstraintsCannotBeMeForConstrainingValues", .TheEFConstraint.EFDisplayFormula_LHSide(True, True),
                                .EFConstrainedCellNumberFormatter.FormatValue(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(0), True, False) & ", " & .EFConstrainedCellNumberFormatter.FormatValue(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(1), True, False), Nothing, Nothing)
                        Else
                            l_Message = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication, "EvolverApplication_S5304_Message_ConstraintsCannotBeMeForConstrainingValues", .TheEFConstraint.EFDisplayFormula_LHSide(True, True),
                                .EFConstrainedCellNumberFormatter.FormatValue(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(0), True, False) & ", ..., " & .EFConstrainedCellNumberFormatter.FormatValue(.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(l_FirstUsableIndex - 1), True, False), Nothing, Nothing)
                        End If

                        ' The status bar is cleared before the yes/no query so the query is not
                        ' shown next to the analysis message. Answering no cancels the run through
                        ' OperationCanceledException.
                        Galvator.DT.XLUtil.XLApplication.ClearStatusBar(m_Context.ExcelApplication)
                        If m_Context.DisplayAppYesNoQuery(l_Message & " " & m_Context.ResourceString(LocalizedStringCategory.EvolverApplication, "EvolverApplication_S5305_Query_PerformEFWithRemainingValues", Nothing, Nothing, Nothing, Nothing), DisplayAlertsOffQueryAction.ReturnTrue, Nothing) Then
                            ' The final list of constraining values is changed to start at the
                            ' first usable index.
                            .ModifyFinalCollectionOfConstrainingValues(l_FirstUsableIndex)
                        Else
                            Throw New OperationCanceledException()
                        End If
                    End If
                End With
            Catch l_Exception As Exception
                ' The error is logged and rethrown unchanged. The Finally block below clears the
                ' status bar whether the method succeeds, throws or is cancelled.
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EFPerformLinearConstraintTesting, caught error and will rethrow it: " & l_Exception.Message, False)
                Throw l_Exception
            Finally
                Galvator.DT.XLUtil.XLApplication.ClearStatusBar(m_Context.ExcelApplication)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Works on a half-open bracket in which p_OldMinIndex is treated as failing and p_OldMaxIndex
    ''' as meetable. It tests one midpoint with a fresh engine and returns the narrower bracket
    ''' through the ByRef parameters. Callers must pass indices at least 2 apart, or it throws.
    ''' </summary>
    Public Sub EF_LinearConstraintTesting_FindNarrowerBracket(ByVal p_OldMinIndex As Integer, ByVal p_OldMaxIndex As Integer, ByRef p_NewMinIndex As Integer, ByRef p_NewMaxIndex As Integer)
        Dim l_MiddleIndex As Integer

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EF_LinearConstraintTesting_FindNarrowerBracket called with p_OldMinIndex=" & CStr(p_OldMinIndex) & ", p_OldMaxIndex=" & CStr(p_OldMaxIndex), False)

        If p_OldMinIndex >= p_OldMaxIndex Then
            Throw New PalException("EF_LinearConstraintTesting_FindNarrowerBracket: p_OldMinIndex >= p_OldMaxIndex")
        End If
        If Math.Abs(p_OldMinIndex - p_OldMaxIndex) <= 1.5 Then
            Throw New PalException("EF_LinearConstraintTesting_FindNarrowerBracket: Math.Abs(p_OldMinIndex - p_OldMaxIndex) <= 1.5")
        End If

        ' The midpoint is min plus half the gap, rounded down. For min 3 and max 6 the gap is 3,
        ' half of it rounds down to 1, and the midpoint is 4. The fallback to min + 1 only keeps
        ' the midpoint strictly inside the bracket.
        l_MiddleIndex = CInt(p_OldMinIndex + Int((p_OldMaxIndex - p_OldMinIndex) / 2))
        If l_MiddleIndex <= p_OldMinIndex Or l_MiddleIndex >= p_OldMaxIndex Then
            l_MiddleIndex = p_OldMinIndex + 1
        End If

        ' A True result means the constraints cannot be met at the midpoint, so it becomes the new
        ' failing lower end; otherwise it becomes the new meetable upper end.
        If EF_LinearConstraintTesting_WithSpecificConstrainingValue(l_MiddleIndex) Then
            p_NewMinIndex = l_MiddleIndex
            p_NewMaxIndex = p_OldMaxIndex
        Else
            p_NewMinIndex = p_OldMinIndex
            p_NewMaxIndex = l_MiddleIndex
        End If

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EF_LinearConstraintTesting_FindNarrowerBracket exiting with p_NewMinIndex=" & CStr(p_NewMinIndex) & ", p_NewMaxIndex=" & CStr(p_NewMaxIndex), False)
    End Sub

    ' returns True if the engine reports that the constraints cannot be met for the given constraining value
    Public Function EF_LinearConstraintTesting_WithSpecificConstrainingValue(ByVal p_ConstrainingValueIndex As Integer) As Boolean
        ' The result starts as False, and only a COptQuestException with error number -1201 raised
        ' by CheckOptimization turns it to True. A failure to create the test server, any other
        ' exception, or a clean check all leave the answer as "can be met".
        Dim l_ConstraintsCannotBeMet As Boolean
        Dim l_TestServer As OptQuestServer = Nothing

        Try
            ' The test server is built with the testing flag and this index, so it sets up the
            ' frontier constraint only for this one constraining value.
            l_TestServer = EF_LinearConstraintTesting_CreateServerAndPassSettings(p_ConstrainingValueIndex)
            If l_TestServer IsNot Nothing Then
                l_TestServer.CheckOptimization()
            End If
        Catch l_OptQuestException As COptQuestException
            l_ConstraintsCannotBeMet = (l_OptQuestException.ErrorNumber() = -1201)
        Catch l_ExcOK As Exception
        End Try

        ' Cleanup runs on every path, because building the test server changes the shared
        ' constraint objects and the linearity flag in OptRunInfo.
        EF_LinearConstraintTesting_Cleanup()
        Return l_ConstraintsCannotBeMet
    End Function

    ''' <summary>
    ''' Resets the linear-constraint flag and releases the engine constraint objects held by each
    ''' atomic constraint. Any exception is swallowed so that cleanup can never hide the test's
    ''' result.
    ''' </summary>
    Public Sub EF_LinearConstraintTesting_Cleanup()
        Try
            m_Context.OptRunInfo.OQLinearConstraintsAddedBasedOnLinearityTesting = False
            CleanUpOptQuestConstraintObjects()
        Catch l_ExcOK As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each atomic constraint clears its own engine constraints. This must happen between test
    ''' instances, because every new instance adds them again.
    ''' </summary>
    Private Sub CleanUpOptQuestConstraintObjects()
        For lL1 As Integer = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            m_Context.OptRunInfo.AtomicConstraintObjects(lL1).CleanUpConstraints()
        Next lL1
    End Sub

    ''' <summary>
    ''' Builds a testing instance that passes linear constraints and tightens only the sharp ones,
    ''' with no linear programming and tightening degrees of 0. Any failure during construction or
    ''' setup returns Nothing, which the caller treats as not testable.
    ''' </summary>
    Public Function EF_LinearConstraintTesting_CreateServerAndPassSettings(ByVal p_EFLinearConstraintTesting_Index As Integer) As OptQuestServer
        Dim l_TestServer As OptQuestServer = Nothing

        Try
            l_TestServer = New OptQuestServer(m_Context, m_OptQuestSettings, True, p_EFLinearConstraintTesting_Index)
            l_TestServer.PassSettings(True, True, False, False, 0, 0)
        Catch l_Exception As Exception
            Return Nothing
        End Try

        Return l_TestServer
    End Function

    ' An exception caught in an eventhandler before returning to the engine may exhibit the following behavior:
    ' if we here in vb just rethrow the exception without calling StopOptimization, the engine will continue as if
    ' everything were fine; whether we call StopOptimization or not, the solutions get processed by the engine
    ' before starting the next iteration, so Evolver's Event handlers do not see them.
    ' StopOptimization sets a flag that causes the engine to quit requesting more solutions, although the engine
    ' sometimes has already requested the next solutions.  
    Public Overrides Sub Evaluate(ByVal p_Solution As COptQuestSolution)
        ' This is the engine's evaluation callback. On the first simulation iteration it may first
        ' run a whole trial with the workbook's original values, including the status step. Then
        ' it evaluates the engine's solution and reports completion back to the engine.
        Dim l_ConsiderForcingOriginalSolutionOnFirstTrial As Boolean
        Dim l_adjustableCelldValues() As Double

        ' The whole override, including EvaluateComplete, runs only when the objective function is
        ' flagged as not to be treated as linear; otherwise the call does nothing.
        If m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear Then
            ' If we may be forcing OptQuest's first suggested value, just go ahead and try to do it;
            ' we unfortunately don't get much help for this from OptQuest.  It is suppose to respect
            ' the originally suggested values on its first guess automatically, but doesn't always do
            ' so, and doesn't tell us whether it has done so or not.  Since we can now pass objective
            ' function values immediately, there is an opportunity for OptQuest to decide to look for
            ' better values before seeing whether the initial values are better.

            Try
                If p_Solution Is Nothing Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override, entering with p_Solution=Nothing", False)
                Else
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override, entering with p_Solution.GetIteration()=" & p_Solution.GetIteration(), False)
                End If

                ' These values are read only to be written to the debug log; the values actually
                ' used come from Optimize_OptQuest_Evaluate.
                If p_Solution IsNot Nothing Then
                    ReDim l_adjustableCelldValues(m_Context.OptRunInfo.NumGenes - 1)
                    OptQuestUtils.OptQuestGetSolutionVariableValues(m_Context, p_Solution, m_Variables, l_adjustableCelldValues)

                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override: obtained solution with iteration ID: " & p_Solution.GetIteration(), False)

                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(l_adjustableCelldValues, "EvaluateEvent.l_AdjustableCellValues obtained from OptQuest", 10)
                End If

                If p_Solution IsNot Nothing Then
                    ' Note:  This is written this way so that later we can test to see if the solution
                    ' returned by OptQuest is the same as the original suggested values; i.e., see if OptQuest followed
                    ' our suggestion
                    If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.Simulation Then
                        l_ConsiderForcingOriginalSolutionOnFirstTrial = (p_Solution.GetIteration() = 1)
                    End If

                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("l_ConsiderForcingOriginalSolutionOnFirstTrial: " & CStr(l_ConsiderForcingOriginalSolutionOnFirstTrial), False)
                End If

                ' Forcing happens only when the engine's first solution differs from the original
                ' values in at least one gene. If they match exactly, the engine's own solution is
                ' evaluated as usual.
                If l_ConsiderForcingOriginalSolutionOnFirstTrial = True AndAlso OptQuestSolutionVariableValuesAreTheSameAsTheOriginalSuggestedValues(p_Solution) = False Then
                    ' note that we have decided to force the first suggestion
                    m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial = True
                    m_Context.OptRunInfo.OQOriginalValuesWereForcedOnFirstTrial = True
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override, forcing original values on first trial", False)

                    ' The forced trial runs evaluation and status with Nothing as the solution.
                    ' That trial takes the first trial number, so the engine's own first solution
                    ' is scored as trial 2. If either step returns True, the engine is stopped and
                    ' the Return leaves without calling EvaluateComplete.
                    If Optimize_OptQuest_Evaluate(Nothing) Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override, calling StopOptimization based on return value from Optimize_OptQuest_Evaluate", False)
                        StopOptimization()
                        Return
                    ElseIf Optimize_OptQuest_MonitorStatus(Nothing) Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override, calling StopOptimization based on return value from Optimize_OptQuest_MonitorStatus", False)
                        StopOptimization()
                        Return
                    End If
                End If

                ' the solution suggested by OptQuest is evaluated now
                m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial = False

                If Optimize_OptQuest_Evaluate(p_Solution) Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override, calling StopOptimization", False)
                    StopOptimization()
                End If

                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override: no error in try/catch block", False)
            Catch l_ExceptionFromOQOptimizeCallback As Exception
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override - Error: " & l_ExceptionFromOQOptimizeCallback.Message, False)
            End Try

            Try
                ' EvaluateComplete has its own Try so that the engine is told the evaluation
                ' finished even when the evaluation above failed and was only logged.
                EvaluateComplete(p_Solution)
            Catch l_ExceptionFromEvaluateComplete As Exception
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest Evaluate Override - Error calling EvaluateComplete: " & l_ExceptionFromEvaluateComplete.Message, False)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The engine's status callback, guarded by the same linearity flag as Evaluate. It sends
    ''' efficient-frontier runs to the frontier handler and all others to the standard handler, and
    ''' stops the engine when the chosen handler returns True.
    ''' </summary>
    Public Overrides Sub MonitorStatus(ByVal p_Solution As COptQuestSolution)

        If m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear Then
            Try

                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest MonitorStatus Override, entering", False)

                ' The iteration value is discarded. If p_Solution is Nothing, this call throws,
                ' and the Catch below logs the error.
                p_Solution.GetIteration()

                If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                    If Optimize_OptQuest_MonitorStatus_EF(p_Solution) Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest MonitorStatus Override, calling StopOptimization", False)
                        StopOptimization()
                    End If
                ElseIf Optimize_OptQuest_MonitorStatus(p_Solution) Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest MonitorStatus Override, calling StopOptimization", False)
                    StopOptimization()
                End If

                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest MonitorStatus Override: no error in try/catch block", False)
            Catch l_ExceptionFromOQOptimizeCallback As Exception
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest MonitorStatus Override - Error: " & l_ExceptionFromOQOptimizeCallback.Message, False)
            End Try

        End If
    End Sub

    ' we need to be able to run the evaluate code again as if OptQuest had called evaluate on the first suggested solution
    ' even though sometimes it doesn't call "first" evaluate on the first suggested solution
    Public Function Optimize_OptQuest_Evaluate(ByVal p_Solution As COptQuestSolution) As Boolean
        ' Runs one trial: it chooses which gene values to use, writes them to the workbook,
        ' recalculates, reads the constraint and objective values, and hands them to the engine
        ' solution. It can run with p_Solution set to Nothing only in the forcing and
        ' linear-programming-interface modes, since every use of p_Solution sits behind a check of
        ' those flags.
        Dim l_RequirementValues() As Double = Nothing
        Dim l_AtomicConstraintEvaluationResults() As Double = Nothing
        Dim l_Constraint As OptAtomicConstraint
        Dim l_ConstraintValue As Double
        Dim l_LastEFConstrainedCellValue As Double

        Try
            If p_Solution Is Nothing Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering Optimize_OptQuest_Evaluate with p_Solution = Nothing", False)
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering Optimize_OptQuest_Evaluate, p_Solution.GetIteration =" & p_Solution.GetIteration(), False)
            End If

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentAdd()

            ' In constraint-solver mode the per-trial Boolean values must be determined again for
            ' each trial.
            If m_Context.OptRunInfo.ConstraintSolverMode Then
                m_Context.OptRunInfo.ConstraintSolver_BooleanValuesDetermined = False
            End If

            ' The trial number comes from completed trials plus one. After 4 completed trials this
            ' is trial 5. MonitorStatus later increments NumTrials, so the count moves on only
            ' once the status step has run.
            m_Context.OptRunInfo.NumTrialUnderWay = m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials + 1
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumTrialUnderWay += 1
            End If
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Sending NumTrialUnderWay to Watcher: " & CStr(m_Context.OptRunInfo.NumTrialUnderWay), False)
            OptSharedXLWatcherUtils.WatcherXLChannel_NumTrialUnderWay = m_Context.OptRunInfo.NumTrialUnderWay

            ' if this is the first trial, remember when it started
            If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 0 Then
                m_FirstTrialStartingTickCount = System.Environment.TickCount
            End If

            ' In linear-programming-interface mode the engine's values are ignored. Trial 1 uses
            ' the original values and every later trial uses the stored linear solution. Both are
            ' assigned by reference, not copied.
            If m_Context.OptRunInfo.OQRunningLinearProgrammingInInterface Then
                ' In linear programming mode we first pass the original values and then
                ' the linear solution rather than the values returned by OQ 
                If m_Context.OptRunInfo.NumTrialUnderWay = 1 Then
                    m_Context.OptRunInfo.CurrentGenes = m_Context.OptRunInfo.AllAdjustableCells_OriginalValues
                Else
                    m_Context.OptRunInfo.CurrentGenes = m_Context.OptRunInfo.AllAdjustableCells_LinearSolution
                End If

            ElseIf (m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial) Then
                ' instead of just assuming the first suggested solution is OK, we will only treat it as OK if we
                ' determine the solution is OK according to our rules
                m_Context.OptRunInfo.CurrentGenes = DirectCast(m_Context.OptRunInfo.AllAdjustableCells_OriginalValues.Clone, Double())
            Else
                ' The engine's values are read into the existing CurrentGenes array in gene order,
                ' using m_Variables.
                OptQuestUtils.OptQuestGetSolutionVariableValues(m_Context, p_Solution, m_Variables, m_Context.OptRunInfo.CurrentGenes)
            End If

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(m_Context.OptRunInfo.CurrentGenes, "OptRunInfo.CurrentGenes in " & System.Reflection.MethodInfo.GetCurrentMethod.Name(), 10)

            ' this writes the current solution being tested to the adjustable cells
            m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(m_Context.OptRunInfo.CurrentGenes)


            ' An optional user macro runs before each recalculation. Its name is qualified with
            ' the workbook being optimized.
            With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro
                If .BeforeRecalculationMacroEnabled Then
                    OptimizationUtils.RunUserMacro(m_Context, QualifyMacroName(m_Context.OptRunInfo.Wb, .BeforeRecalculationMacro))
                End If
            End With
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to call ExcelApplication.Calculate()", False)

            m_Context.ExcelApplication.Calculate()
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("ExcelApplication.Calculate() returned", False)

            With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro
                If .AfterRecalculationMacroEnabled Then
                    OptimizationUtils.RunUserMacro(m_Context, QualifyMacroName(m_Context.OptRunInfo.Wb, .AfterRecalculationMacro))
                End If
            End With

            ' second recalc so any data table results will be ready to be read 
            m_Context.ExcelApplication.Calculate()

            ' Soft-constraint penalties are read here and kept in a field because the
            ' MonitorStatus methods use them for the same trial. Linear-programming-interface mode
            ' skips the read.
            If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 AndAlso m_Context.OptRunInfo.OQRunningLinearProgrammingInInterface = False Then
                ' read the penalties of the soft constraints
                OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, OptimizerOQConstraintTempColumn.SoftConstraintPenalty, m_SoftConstraintPenalties)

            End If
            ' used in linearity testing and constraints
            l_RequirementValues = Nothing
            l_AtomicConstraintEvaluationResults = Nothing

            ' The log array is sized to the full atomic-constraint list so that entry i always
            ' matches constraint i, even when its value is missing.
            If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
                ReDim m_Context.OptRunInfo.OQRequirementValuesToSendToLog(m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)

                ' This now actually gets return values
                OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, OptimizerOQConstraintTempColumn.RequirementValueFinal, l_RequirementValues)

                ' This call is the only debug-log write in the method not guarded by
                ' DebugLog.Enabled.
                m_Context.DebugLog.WriteEnumerable(l_RequirementValues, "l_RequirementValues (final values of constraints)", 100)

                ' Linearity is checked again during the run only when linear constraints were
                ' actually passed to the engine, outside linear-programming-interface mode and
                ' efficient-frontier runs. Otherwise a constraint that proves non-linear would
                ' still constrain the engine.
                If m_Context.OptRunInfo.OQRunningLinearProgrammingInInterface = False AndAlso
                      m_Context.OptRunInfo.CurrentOptModel.AnalysisType <> OptimizerAnalysisType.EfficientFrontier AndAlso
                      m_Context.OptRunInfo.OQLinearConstraintsAddedBasedOnLinearityTesting AndAlso
                      m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then

                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to test linearity of constraints during optimization, m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear:" & CStr(m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear), False)

                    ' When macros other than the finish macro exist, the initial requirement
                    ' values are tested instead of the final ones.
                    If m_Context.OptRunInfo.ModelInWorkbook.OptimizationSettings.Macro.ThereAreMacrosNotCountingFinishMacro Then
                        OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, OptimizerOQConstraintTempColumn.RequirementValueInitial, l_AtomicConstraintEvaluationResults)
                        OptQuestUtils.TestIfRequirementValuesCorrespondToLinearFunctions(m_Context, m_Context.OptRunInfo.CurrentGenes, l_AtomicConstraintEvaluationResults, True, Me)
                    Else
                        OptQuestUtils.TestIfRequirementValuesCorrespondToLinearFunctions(m_Context, m_Context.OptRunInfo.CurrentGenes, l_RequirementValues, True, Me)
                    End If

                End If

                m_Context.OptRunInfo.OQRequirementsEvaluateToError = False
                For lL1 As Integer = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1

                    l_Constraint = m_Context.OptRunInfo.AtomicConstraintObjects(lL1)

                    ' A NaN requirement value is replaced by the constraint's designated bad value
                    ' for scoring. NaN is still logged, and the error flag is set for the trial.
                    If Double.IsNaN(l_RequirementValues(lL1)) Then
                        l_ConstraintValue = l_Constraint.OQ_GetBadRequirementValue
                        m_Context.OptRunInfo.OQRequirementValuesToSendToLog(lL1) = Double.NaN
                        m_Context.OptRunInfo.OQRequirementsEvaluateToError = True
                    Else
                        l_ConstraintValue = l_RequirementValues(lL1)
                        m_Context.OptRunInfo.OQRequirementValuesToSendToLog(lL1) = l_RequirementValues(lL1)
                    End If

                    ' In forcing or linear-programming-interface mode there may be no engine
                    ' solution, so whether the constraint is met is decided here and stored on the
                    ' constraint for
                    ' NumHardConstraintsThatAreNotMetOnCurrentTrial_DeterminedOutsideEngine.
                    ' Otherwise the value of each hard constraint is reported on its aligned
                    ' engine requirement.
                    If m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial Or m_Context.OptRunInfo.OQRunningLinearProgrammingInInterface Then
                        l_Constraint.IsMetOnCurrentTrial_DeterminedOutsideEngine = l_Constraint.OQ_DetermineOutsideEngineIfMetOnCurrentTrial(l_ConstraintValue)
                    Else
                        If l_Constraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard Then
                            p_Solution.SetRequirementValue(m_Context.OptRunInfo.OptQuestRequirements(lL1), l_ConstraintValue)
                        End If
                    End If

                Next lL1
            End If

            ' In constraint-solver mode the objective cell is not read, so the preliminary value
            ' left from before is used unchanged.
            If Not m_Context.OptRunInfo.ConstraintSolverMode Then
                ' there are two values of the objective function; one before penalties are added
                ' and one after

                If XLRange.CellIsConvertibleToDouble(m_Context.OptRunInfo.OptimizeCell) Then
                    m_Context.OptRunInfo.PreliminaryObjectiveValueWithoutPenalties = XLRange.CellToDouble(m_Context.OptRunInfo.OptimizeCell, Double.NaN)
                Else
                    m_Context.OptRunInfo.PreliminaryObjectiveValueWithoutPenalties = Double.NaN
                End If
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ", PreliminaryObjectiveValueWithoutPenalties: " & m_Context.OptRunInfo.PreliminaryObjectiveValueWithoutPenalties.ToString(), False)

            End If


            ' When the objective cannot be read, both stored values become NaN and the engine
            ' receives the bad objective value from GetBadObjectiveFunctionValue, which keeps the
            ' trial from looking attractive.
            If Double.IsNaN(m_Context.OptRunInfo.PreliminaryObjectiveValueWithoutPenalties) Then
                ' if you cannot get the objective function, pass a bad value
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("m_Context.OptRunInfo.OptimizeCell.value is error or not convertible do double", False)


                m_Context.OptRunInfo.LastValueWithoutPenalties = Double.NaN
                m_Context.OptRunInfo.LastValueWithPenalties = Double.NaN

                m_Context.OptRunInfo.LastValueWithPenaltiesToPassToOptQuest = OptQuestUtils.GetBadObjectiveFunctionValue(m_Context)
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("m_Context.OptRunInfo.OptimizeCell.value=" & CStr(m_Context.OptRunInfo.PreliminaryObjectiveValueWithoutPenalties) & " (trial #" & CStr(m_Context.OptRunInfo.NumTrialUnderWay) & ")", False)

                m_Context.OptRunInfo.LastValueWithoutPenalties = m_Context.OptRunInfo.PreliminaryObjectiveValueWithoutPenalties

                ' This is designed so that if we are running constraint solver, we won't get penalties

                If m_Context.OptRunInfo.ConstraintSolverMode Then
                    m_Context.OptRunInfo.LastValueWithPenalties = m_Context.OptRunInfo.LastValueWithoutPenalties
                Else
                    ' Penalties are based on the soft constraint penalties read for this trial
                    m_Context.OptRunInfo.LastValueWithPenalties = m_Context.OptRunInfo.LastValueWithoutPenalties
                    m_Context.OptRunInfo.LastValueWithPenalties = OptQuestUtils.GetObjectiveFunctionValueWithPenalties(m_Context, m_SoftConstraintPenalties, m_Context.OptRunInfo.LastValueWithoutPenalties, Nothing)
                End If

                ' When the goal is a target value, the penalised value is converted before it goes
                ' to the engine. The unconverted value stays in LastValueWithPenalties for
                ' best-value comparisons.
                m_Context.OptRunInfo.LastValueWithPenaltiesToPassToOptQuest = CDbl(OptQuestUtils.IfLookingForTargetValueConvertObjectiveFunctionBeforePassingToEngine(m_Context, m_Context.OptRunInfo.LastValueWithPenalties))
            End If


            ' The objective is sent only when a real engine solution is being evaluated; in
            ' forcing and linear-programming-interface modes the values are only stored in
            ' OptRunInfo.
            If m_Context.OptRunInfo.OQRunningLinearProgrammingInInterface = False AndAlso m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial = False Then
                p_Solution.SetObjectiveValue(m_UserControlledObjective, m_Context.OptRunInfo.LastValueWithPenaltiesToPassToOptQuest)
            End If

            ' pass the value of the constrained cell to the user controlled variable when doing EF
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellValue = XLRange.CellToDouble(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellOrFormula_Cached, Double.NaN)

                If Not (m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFUserControlledVariable Is Nothing) Then
                    If Double.IsNaN(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellValue) Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Efficient Frontier: constrained cell evaluates to error.", False)
                        l_LastEFConstrainedCellValue = EfficientFrontierUtils.EF_GetBadConstrainedCellValue(m_Context)
                    Else
                        l_LastEFConstrainedCellValue = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellValue
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Efficient Frontier: constrained cell value = " & Str(l_LastEFConstrainedCellValue), False)
                    End If
                    p_Solution.SetVariableValue(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFUserControlledVariable, l_LastEFConstrainedCellValue)
                End If
            End If

        Catch l_OptQuestException As COptQuestException
            ' The error is stored with the engine's error number for rethrowing later, and the
            ' engine is stopped here, because an exception thrown back into the engine would not
            ' stop it.
            SetOptQuestErrorInEventHandler("COptQuestException in Evaluate event handler: " & CStr(l_OptQuestException.ErrorNumber), l_OptQuestException)

            ' if an error is thrown here, OptQuest goes on to MonitorStatus without paying attention to the score we set in the Evaluation callback or whether we stopped the optimization
            ' thus we want to make sure we trigger stopping the optimization with the StopOptimization() method
            StopOptimization()

        Catch l_SomeException As Exception
            SetOptQuestErrorInEventHandler("Error in OptQuest Evaluate event handler: " & l_SomeException.Message, l_SomeException)

            ' if an error is thrown here, OptQuest goes on to MonitorStatus without paying attention to the score we set in the Evaluation callback or whether we stopped the optimization
            ' thus we want to make sure we trigger stopping the optimization with the StopOptimization() method
            StopOptimization()
        Finally
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentSubtract()
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Exiting Optimize_OptQuest_Evaluate", False)
        End Try

    End Function


    ''' <summary>
    ''' Processes one evaluated trial. It decides whether the trial is valid and whether it is a new
    ''' best, updates the per-constraint statistics and trial counts, runs the after-storage macro,
    ''' writes the log record and refreshes the display, then returns the stopping decision. It must
    ''' follow Optimize_OptQuest_Evaluate for the same trial, because it relies on the values that
    ''' call stored.
    ''' </summary>
    Public Function Optimize_OptQuest_MonitorStatus(ByVal p_Solution As COptQuestSolution) As Boolean
        Dim l_AtomicConstraint As OptAtomicConstraint
        Dim l_AtomicConstraintEvaluationResults() As Double = Nothing
        Dim l_EvLogError As Integer
        Dim l_FirstLastSolutionIsValid As Boolean
        Dim l_LocationReached As Double
        Dim lL1 As Integer

        If p_Solution Is Nothing Then
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering Optimize_OptQuest_MonitorStatus with p_Solution = Nothing", False)
        Else
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering Optimize_OptQuest_MonitorStatus, p_Solution.GetIteration =" & p_Solution.GetIteration(), False)
        End If

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentAdd()

        Try
            ' l_LocationReached marks progress through the method and is included in any error
            ' message, so a failure can be traced to a section.
            l_LocationReached = 10

            OptimizationUtils.GetShowExcelRecalculationsOptionFromWatcher(m_Context)
            l_LocationReached = 15
            ' In linear-programming-interface mode trial 1 compares the original values with the
            ' linear solution. If they are not significantly different, trial 1 is simply valid.
            ' Otherwise it is valid only when every hard constraint is met and the original values
            ' are OK. Every later trial is valid and counted as a new best.
            If m_Context.OptRunInfo.OQRunningLinearProgrammingInInterface Then
                ' the solution is automatically valid if the new solution gets a benefit and there were no violations on the original soluton
                If m_Context.OptRunInfo.NumTrialUnderWay = 1 Then
                    ' this is basically a draw if not significantly different
                    If Not OptQuestUtils.OptQuest_LinearSolutionAndOriginalAdjustableCellValuesAreSignificantlyDifferent(m_Context) Then
                        m_Context.OptRunInfo.LastSolutionIsValid = True
                    Else
                        m_Context.OptRunInfo.LastSolutionIsValid = (NumHardConstraintsThatAreNotMetOnCurrentTrial_DeterminedOutsideEngine() = 0) And
                               m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK

                    End If
                    l_FirstLastSolutionIsValid = m_Context.OptRunInfo.LastSolutionIsValid
                Else
                    m_Context.OptRunInfo.LastSolutionIsValid = True
                    l_FirstLastSolutionIsValid = True
                End If

            ElseIf (m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial) Then
                l_LocationReached = 20
                m_Context.OptRunInfo.LastSolutionIsValid = (NumHardConstraintsThatAreNotMetOnCurrentTrial_DeterminedOutsideEngine() = 0) And
                       m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK
                l_LocationReached = 25
            Else
                l_LocationReached = 30
                ' Only the forcing and linear-programming-interface branches can work without an
                ' engine solution, so a Nothing solution in this branch is treated as an error.
                If p_Solution Is Nothing Then
                    ' monitor status should be called with p_Solution equal to Nothing only when forcing original values on the first trial
                    Throw New PalException(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ": should not be in this section of code with p_Solution=Nothing")
                End If

                m_Context.OptRunInfo.LastSolutionIsValid = p_Solution.IsFeasible()

                l_LocationReached = 35
                ' While no best value has been recorded yet (NaN), any valid trial becomes the
                ' first best. After that, a trial must be valid and strictly better than the
                ' stored best.
                If Double.IsNaN(m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties) Then
                    l_LocationReached = 40
                    l_FirstLastSolutionIsValid = m_Context.OptRunInfo.LastSolutionIsValid
                    l_LocationReached = 45
                Else
                    ' Do we have a new best solution?
                    l_LocationReached = 50
                    l_FirstLastSolutionIsValid = ((m_Context.OptRunInfo.LastSolutionIsValid) AndAlso
                               (OptUtilsGeneral.ObjectiveFunctionValueIsBetter(m_Context.OptRunInfo.LastValueWithPenalties,
                                m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties, m_Context.OptRunInfo.RuntimeGoalType, m_Context.OptRunInfo.RuntimeTargetValue)))

                    l_LocationReached = 55
                End If
                If l_FirstLastSolutionIsValid Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Solution is a new best.", False)
                Else
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Solution is not a new best.", False)
                End If
            End If

            ' this is the first opportunity to suppress saving last value with and without penalties
            If Not m_Context.OptRunInfo.LastSolutionIsValid Then
                m_Context.OptRunInfo.LastValueWithoutPenalties = Double.NaN
                m_Context.OptRunInfo.LastValueWithPenalties = Double.NaN
            End If

            ' Each entry is encoded for the log. A hard constraint is -1 when met and 0 when not.
            ' A soft constraint stores its penalty, and it counts as met only when the penalty is
            ' exactly 0.
            If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then

                ReDim l_AtomicConstraintEvaluationResults(m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)

                For lL1 = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                    l_AtomicConstraint = m_Context.OptRunInfo.AtomicConstraintObjects(lL1)


                    ' determine whether the current constraint is met on the current trial, store that in the 
                    ' l_AtomicConstraintEvaluationResults vector
                    If l_AtomicConstraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard Then
                        l_LocationReached = 70
                        ' In forcing and linear-programming-interface modes the result comes from
                        ' the outside check made during evaluation; otherwise it comes from the
                        ' engine's feasibility for the aligned requirement.
                        If m_Context.OptRunInfo.OQForcingOriginalValuesOnFirstTrial OrElse m_Context.OptRunInfo.OQRunningLinearProgrammingInInterface Then
                            l_LocationReached = 80
                            l_AtomicConstraintEvaluationResults(lL1) = IIf(l_AtomicConstraint.IsMetOnCurrentTrial_DeterminedOutsideEngine, -1, 0)
                            l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine = (l_AtomicConstraintEvaluationResults(lL1) <> 0)
                            l_LocationReached = 90
                        Else
                            l_LocationReached = 100
                            l_AtomicConstraintEvaluationResults(lL1) = IIf(p_Solution.IsFeasible(m_Context.OptRunInfo.OptQuestRequirements(lL1)), -1, 0)
                            l_LocationReached = 110
                            l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine = (l_AtomicConstraintEvaluationResults(lL1) <> 0)
                            l_LocationReached = 120

                        End If
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus, l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine=" & CStr(l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine), False)
                    Else
                        ' Soft constraint:  this difference will only be reflected in the objective function.
                        l_AtomicConstraintEvaluationResults(lL1) = m_SoftConstraintPenalties(lL1)

                        l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine = (l_AtomicConstraintEvaluationResults(lL1) = 0)
                    End If

                    With l_AtomicConstraint
                        If .IsMetOnCurrentTrialAsSeenByOptimizationEngine Then
                            .NumberOfTrialsMet += 1
                        End If
                    End With
                Next
                l_LocationReached = 130
                ' Once every atomic constraint has its per-trial result, those results are rolled
                ' up into the parent constraint objects.
                OptimizationUtils.StoreBooleanInfoInParentConstraintObjects(m_Context)
                l_LocationReached = 140

            End If
            ' The worst value starts at the first valid trial's value and is replaced whenever the
            ' stored worst beats the new value, so a later, poorer valid value takes its place.
            ' Invalid trials never change it.
            If m_Context.OptRunInfo.LastSolutionIsValid Then
                If Double.IsNaN(m_Context.OptRunInfo.WorstObjectiveValue) Then
                    l_LocationReached = 150
                    m_Context.OptRunInfo.WorstObjectiveValue = m_Context.OptRunInfo.LastValueWithPenalties
                Else
                    l_LocationReached = 160
                    If OptUtilsGeneral.ObjectiveFunctionValueIsBetter(m_Context.OptRunInfo.WorstObjectiveValue, m_Context.OptRunInfo.LastValueWithPenalties,
                                                               m_Context.OptRunInfo.RuntimeGoalType, m_Context.OptRunInfo.RuntimeTargetValue) Then
                        l_LocationReached = 170
                        m_Context.OptRunInfo.WorstObjectiveValue = m_Context.OptRunInfo.LastValueWithPenalties
                        l_LocationReached = 180
                    End If
                End If
            End If

            l_LocationReached = 190
            ' NumTrials is incremented here, not in evaluation, so NumTrialUnderWay for the next
            ' trial becomes this count plus one.
            If m_Context.OptRunInfo.LastSolutionIsValid Then
                m_Context.OptRunInfo.CurrentOptModel.Results.NumValidTrials += 1
            End If
            m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials += 1

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus, m_Context.OptRunInfo.ModelInWorkbook.CurrentOM.Results.NumTrials=" & CStr(m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials), False)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus, m_Context.OptRunInfo.ModelInWorkbook.CurrentOM.Results.NumValidTrials=" & CStr(m_Context.OptRunInfo.CurrentOptModel.Results.NumValidTrials), False)

            ' ElapsedTicks comes from the population timer and is also used by the time-based
            ' stopping checks.
            m_Context.OptRunInfo.ElapsedTicks = EvPopGetTimerValue(m_Context, m_Context.OptRunInfo.PopHandle)


            l_LocationReached = 200
            ' For a new best, the trial number is also sent to the watcher. The best time is the
            ' tick count divided by 1000, so 2500 ticks are stored as 2.5 seconds.
            If l_FirstLastSolutionIsValid = True Then
                l_LocationReached = 210
                m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialNumber = m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials
                OptSharedXLWatcherUtils.WatcherXLChannel_BestTrialNumber = m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialNumber
                l_LocationReached = 220
                m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties = m_Context.OptRunInfo.LastValueWithPenalties
                m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithoutPenalties = m_Context.OptRunInfo.LastValueWithoutPenalties
                l_LocationReached = 230
                m_Context.OptRunInfo.BestTrialTicks = m_Context.OptRunInfo.ElapsedTicks
                m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialSecondsToGet = m_Context.OptRunInfo.ElapsedTicks / 1000
                l_LocationReached = 240

            End If


            ' The first trial's outcome is stored as the original solution's result. It comes from
            ' the original values when forcing or in linear-programming-interface mode, and from
            ' the engine's first solution otherwise.
            If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1 Then
                l_LocationReached = 260
                m_Context.OptRunInfo.CurrentOptModel.Results.OriginalSolutionIsValid = m_Context.OptRunInfo.LastSolutionIsValid
                m_Context.OptRunInfo.CurrentOptModel.Results.OriginalValueWithPenalties = m_Context.OptRunInfo.LastValueWithPenalties
                m_Context.OptRunInfo.CurrentOptModel.Results.OriginalValueWithoutPenalties = m_Context.OptRunInfo.LastValueWithoutPenalties
                l_LocationReached = 270
            End If



            With (m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro)
                l_LocationReached = 280

                ' Listeners are asked to update the simulation results before the after-storage
                ' macro runs, so the macro sees the stored trial.
                If .AfterStorageMacroEnabled Then
                    RaiseEvent RequestUpdateOfSimulationResults(False)

                    l_LocationReached = 285
                    OptimizationUtils.RunUserMacro(m_Context, QualifyMacroName(m_Context.OptRunInfo.Wb, .AfterStorageMacro))

                End If
            End With


            l_LocationReached = 290

            m_Context.OptRunInfo.extraLogData.ValidTrialCount = CInt(m_Context.OptRunInfo.CurrentOptModel.Results.NumValidTrials)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to call EvLogWriteRecordVB with path=" & m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath & ", newBest=" & CStr(CInt(l_FirstLastSolutionIsValid)) &
                                        ", LastValueWithoutPenalties=" & m_Context.OptRunInfo.LastValueWithoutPenalties & ", LastValueWithPenalties" & m_Context.OptRunInfo.LastValueWithPenalties, False)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(m_Context.OptRunInfo.CurrentGenes, ".CurrentGenes", 20)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(m_Context.OptRunInfo.OQRequirementValuesToSendToLog, "OptRunInfo.OQRequirementValuesToSendToLog", 20)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(l_AtomicConstraintEvaluationResults, "l_AtomicConstraintEvaluationResults", 20)
            l_LocationReached = 300
            ' One log record is written per trial, with the new-best flag, the timer, both
            ' objective values, the encoded constraint results, the requirement values and the
            ' genes. Any non-zero return is turned into an exception, and that exception reaches
            ' the Catch below.
            l_EvLogError = EvLogWriteRecordWVB(m_Context, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, l_FirstLastSolutionIsValid, EvPopGetTimerValue(m_Context, m_Context.OptRunInfo.PopHandle), m_Context.OptRunInfo.LastValueWithoutPenalties,
                                        m_Context.OptRunInfo.LastValueWithPenalties, l_AtomicConstraintEvaluationResults, m_Context.OptRunInfo.OQRequirementValuesToSendToLog, Nothing, m_Context.OptRunInfo.CurrentGenes, m_Context.OptRunInfo.extraLogData)

            l_LocationReached = 310
            If (l_EvLogError <> 0) Then
                EvLib.ThrowEvLibException(m_Context, "Optimize_OptQuest_MonitorStatus", "EvLogWriteRecordWVB", l_EvLogError, True)
            End If

            ' The watcher is initialised only after the first trial and only when the progress
            ' window is not suppressed, using the first trial's duration.
            If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1 AndAlso Not m_Context.OptRunInfo.SuppressProgressWindowDuringAutomatedOptimizations Then
                l_LocationReached = 320
                ' this was set up so we could initialize the worst objective function value 
                ' only after the first trial
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus method, about to call Watcher.InitializeAfterFirstTrial", False)

                OptimizationUtils.InitializeAfterFirstTrial(m_Context, System.Environment.TickCount - m_FirstTrialStartingTickCount)

                l_LocationReached = 330
            End If

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus: about to call UpdateStatusBarAndProgressForm", False)

            l_LocationReached = 340
            OptimizationUtils.UpdateStatusBar(m_Context, True, False, False, 0)
            l_LocationReached = 350
            ' Perform screen updates
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus: entering screen updating section", False)

            l_LocationReached = 380
            ' A new best refreshes the screen when best-only recalculation display is chosen or on
            ' trial 1. Other trials refresh on every trial only when recalculation display is
            ' fully on.
            If l_FirstLastSolutionIsValid = True Then
                If m_Context.OptRunInfo.ShowExcelRecalculations = OptimizerShowRecalculations.ShowRecalcBest Or m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1 Then
                    OptimizationUtils.QuickScreenUpdate(m_Context)
                End If
            ElseIf m_Context.OptRunInfo.ShowExcelRecalculations = OptimizerShowRecalculations.ShowRecalcOn Then
                OptimizationUtils.QuickScreenUpdateEveryTrial(m_Context)
            End If

            l_LocationReached = 390
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_OptQuest_MonitorStatus: exiting screen updating section", False)

            ' look for stopping criteria
            Return Optimize_OptQuest_PausingAndStopping()
        Catch l_OptQuestException As COptQuestException
            SetOptQuestErrorInEventHandler("COptQuestException in MonitorStatus event handler: " & CStr(l_OptQuestException.ErrorNumber) &
                                           ", l_LocationReached: " & CStr(l_LocationReached), l_OptQuestException)
            StopOptimization()
        Catch l_SomeException As Exception
            SetOptQuestErrorInEventHandler("Error in OptQuest MonitorStatus event handler: " & l_SomeException.Message & ", l_LocationReached: " & CStr(l_LocationReached), l_SomeException)
            StopOptimization()
        Finally
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentSubtract()
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Exiting Optimize_OptQuest_MonitorStatus", False)
        End Try

    End Function


    ''' <summary>
    ''' Acts only when the watcher has marked the run to pause. It updates the status bar, calls
    ''' PopTimer with False, sets the status to paused, waits for the watcher to unpause, and calls
    ''' PopTimer with True. It returns whether the user stopped the run while it was paused.
    ''' </summary>
    Private Function Optimize_OptQuest_Pausing() As Boolean

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ": about to check if Watcher marked status as EvRunStatusMarkToPause, RunInfo.popHandle=" & CStr(m_Context.OptRunInfo.PopHandle), False)

        If EvPopGetRunStatus(m_Context, m_Context.OptRunInfo.PopHandle) = EvRunStatus.MarkToPause Then
            Dim l_EvRetVal As Short
            Dim l_UserStoppedWhilePaused As Boolean

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ": marked status was EvRunStatusMarkToPause", False)

            OptimizationUtils.UpdateStatusBar(m_Context, False, False, True, 0)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ": about to call PopTimer", False)
            PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, False)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ": about to call set status to EvRunStatusPaused", False)
            l_EvRetVal = EvPopSetRunStatus(m_Context, m_Context.OptRunInfo.PopHandle, EvRunStatus.Paused)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ": EvRunStatusPaused returned: " & CStr(l_EvRetVal), False)
            l_UserStoppedWhilePaused = OptimizationUtils.WaitForWatcherToUnpause(m_Context, m_Context.OptRunInfo.PopHandle)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ": WaitForWatcherToUnpause returned", False)
            PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, True)
            Return l_UserStoppedWhilePaused
        End If
    End Function


    ' The return value tells whether the optimization should be stopped.
    Private Function Optimize_OptQuest_PausingAndStopping() As Boolean

        ' Pausing is handled before any stopping check, so conditions are checked as they stand
        ' when the run resumes.
        Optimize_OptQuest_Pausing()

        ' If the population is already marked as complete, we don't want to change the status to stopped.

        If EvPopGetRunStatus(m_Context, m_Context.OptRunInfo.PopHandle) = EvRunStatus.EvRunStatusComplete Then
            m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.SystemRanOutOfMemory
        ElseIf EvPopGetRunStatus(m_Context, m_Context.OptRunInfo.PopHandle) = EvRunStatus.EvRunStatusFailed Then
            m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.StoppedDueToException
        ElseIf m_Context.OptRunInfo.StoppedThroughAutomation Then
            m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.StoppedByAnotherProcess
        ElseIf m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            Dim l_EFRuntime As OptEFRuntimeSettings = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.EfficientFrontierRuntime

            ' The frontier trial limit is the per-value trial count times the initial number of
            ' constraining values. With 100 trials per value and 5 values, the run stops at 500
            ' trials.
            If l_EFRuntime.EFTrialCountStoppingConditionEnabled AndAlso
                (m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials >= (l_EFRuntime.EFTrialCountPerConstrainingValue * m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count)) Then
                m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Trials
            End If

            If l_EFRuntime.EFTimeSpanStoppingConditionEnabled AndAlso m_Context.OptRunInfo.ElapsedTicks >= l_EFRuntime.EFTimeSpanInMilliseconds Then
                m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Time
            End If

            If l_EFRuntime.EFProgressStoppingConditionEnabled Then
                If m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.UpdateProgressCheckersWithBestValuesAndTellIfProgressStoppingConditionMet() Then
                    m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Progress
                End If
            End If

            ' Only when no frontier condition fired does the run check whether the current
            ' constraining value has received its share of trials.
            If m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.None Then
                Optimize_OptQuest_Stopping_EFCheckIfTimeToMoveOnToNextConstrainingValue()
            End If
        Else
            Dim l_Runtime As OptRunTimeSettings = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime

            ' Automatically Stop Optimization if the last valid solution is the target value
            If (m_Context.OptRunInfo.RuntimeGoalType = OptimizerGoalType.TargetValue AndAlso m_Context.OptRunInfo.LastSolutionIsValid) Then

                If Math.Abs(m_Context.OptRunInfo.LastValueWithPenalties - m_Context.OptRunInfo.RuntimeTargetValue) <= 0 Then
                    ' this is the strictest check
                    m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.OptimizationConverged
                End If
            End If

            ' If both the trial and the time conditions hold, Time wins because it is checked
            ' later. The same applies to the later formula, progress and error checks.
            If l_Runtime.TrialCountStoppingCondition AndAlso
                (m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials >= l_Runtime.TrialCount) Then
                m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Trials
            End If

            If l_Runtime.TimeSpanStoppingCondition AndAlso m_Context.OptRunInfo.ElapsedTicks >= l_Runtime.TimeSpanInMilliseconds Then
                m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Time
            End If

            If l_Runtime.FormulaStoppingCondition AndAlso XLRange.CellToBoolean(m_Context.OptRunInfo.StopFormulaCell, False) Then
                m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Formula
            End If

            ' note that the progress checker is updated with the current best solution
            If l_Runtime.ProgressStoppingCondition AndAlso IsChangeConditionMet(m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties) Then
                m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Progress
            End If

            ' With StopOnErrors set, an objective cell that cannot be converted to a number stops
            ' the run.
            If l_Runtime.StopOnErrors AndAlso Not XLRange.CellIsConvertibleToDouble(m_Context.OptRunInfo.OptimizeCell) Then
                m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.AnError
            End If

        End If


        ' The result is True whenever any stop reason, including moving on to the next
        ' constraining value, has been set.
        Return (m_Context.OptRunInfo.CurrentOptModel.Results.StopReason <> OptimizerStopReason.None)

    End Function
    ''' <summary>
    ''' Status handler for efficient-frontier trials. It always relies on engine feasibility, and
    ''' the frontier run info decides whether the trial is a new best for any constraining value. A
    ''' trial is valid only when all hard constraints hold and the constrained value meets some
    ''' frontier constraint. It then logs, refreshes the display and checks stopping like the
    ''' standard handler.
    ''' </summary>
    Public Function Optimize_OptQuest_MonitorStatus_EF(ByVal p_Solution As COptQuestSolution) As Boolean
        Dim l_LocationReached As Double
        Dim l_NewBestWasFound As Boolean

        Dim lL1 As Integer
        Dim l_ConstraintIsMet As Boolean
        Dim l_AtomicConstraintEvaluationResults() As Double = Nothing

        Dim l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest As Integer() = Nothing

        Dim l_AtomicConstraint As OptAtomicConstraint
        Dim l_EvLogError As Integer

        ' This exception is raised before the Try, so it reaches the caller, the MonitorStatus
        ' override, instead of being recorded through SetOptQuestErrorInEventHandler.
        If p_Solution Is Nothing Then
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering Optimize_OptQuest_MonitorStatus_EF with p_Solution = Nothing", False)
            ' monitor status should be called with p_Solution equal to Nothing only when forcing original values on the first trial
            ' it should not be called so with EF
            Throw New PalException(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ": this section of code is not supposed to be called with p_Solution=Nothing")
        Else
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Entering Optimize_OptQuest_MonitorStatus_EF, p_Solution.GetIteration =" & p_Solution.GetIteration(), False)
        End If

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentAdd()

        Try
            With m_Context.OptRunInfo

                l_LocationReached = 10

                ' find which atomic constraints are met on the current trial and
                ' store this in l_AtomicConstraintEvaluationResults
                If .AtomicConstraintObjects.Count > 0 Then

                    ReDim l_AtomicConstraintEvaluationResults(.AtomicConstraintObjects.Count - 1)

                    ' The encoding matches the standard handler: -1 or 0 for hard constraints from
                    ' engine feasibility, and the penalty for soft constraints, which count as met
                    ' only at 0.
                    For lL1 = 0 To .AtomicConstraintObjects.Count - 1
                        l_AtomicConstraint = .AtomicConstraintObjects(lL1)

                        If l_AtomicConstraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard Then
                            l_LocationReached = 100
                            l_AtomicConstraintEvaluationResults(lL1) = IIf(p_Solution.IsFeasible(m_Context.OptRunInfo.OptQuestRequirements(lL1)), -1, 0)
                            l_LocationReached = 110
                            l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine = (l_AtomicConstraintEvaluationResults(lL1) <> 0)
                            l_LocationReached = 120
                            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ", atomic constraint " & CStr(lL1) & ": IsMetOnCurrentTrialAsSeenByOptimizationEngine=" & CStr(l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine), False)

                        Else
                            ' Soft constraint:  this difference will only be reflected in the value of the objective function 
                            l_AtomicConstraintEvaluationResults(lL1) = m_SoftConstraintPenalties(lL1)

                            l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine = (l_AtomicConstraintEvaluationResults(lL1) = 0)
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
                ' The constrained cell value from evaluation and the objective value sent to the
                ' engine are compared against every constraining value. The call fills in the
                ' indices of the values that gained a new best.
                l_NewBestWasFound = .CurrentOptModel.EFRunInfo.ProcessValueOfConstrainedCellInRelationToDifferentConstrainingValues(
                    .CurrentOptModel.EFRunInfo.EFConstrainedCellValue, .LastValueWithPenaltiesToPassToOptQuest,
                    l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest)

                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ", l_NewBestForCurrentConstrainingValueFound=" & CStr(l_NewBestWasFound), False)

                l_LocationReached = 160
                ' lL1 is reused here as a count of unmet hard constraints, not as a loop index.
                lL1 = OptUtilsConstraints.NumHardConstraintsThatAreNotMetOnCurrentTrial(m_Context)
                l_ConstraintIsMet = .CurrentOptModel.EFRunInfo.ConstrainedValueMeetsSomeEFConstraint(.CurrentOptModel.EFRunInfo.EFConstrainedCellValue)

                ' keep track of the number of constraints met to determine if any constraints are not met
                .LastSolutionIsValid = ((lL1 = 0) And l_ConstraintIsMet)

                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ", RunInfo.LastSolutionIsValid=" & CStr(.LastSolutionIsValid), False)

                ' Any unmet hard constraint cancels a new best, even if the frontier run info
                ' reported one.
                If lL1 > 0 Then l_NewBestWasFound = False

                l_LocationReached = 170
                ' this should stop this from being considered the best
                If Not .LastSolutionIsValid Then
                    .LastValueWithoutPenalties = Double.NaN
                    .LastValueWithPenalties = Double.NaN
                End If

                l_LocationReached = 190
                If .LastSolutionIsValid Then
                    .CurrentOptModel.Results.NumValidTrials += 1
                End If

                .CurrentOptModel.Results.NumTrials += 1
                ' The frontier's completed-trial counter is incremented alongside the overall
                ' trial count and is written to the log record as the frontier trial count.
                .CurrentOptModel.EFRunInfo.EFNumCompletedTrials += 1

                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ", RunInfo.NumTrials=" & CStr(.CurrentOptModel.Results.NumTrials), False)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ", RunInfo.NumValidTrials=" & CStr(.CurrentOptModel.Results.NumValidTrials), False)
                .ElapsedTicks = EvPopGetTimerValue(m_Context, .PopHandle)

                l_LocationReached = 200

                If .CurrentOptModel.Results.NumTrials = 1 Then
                    l_LocationReached = 260
                    .CurrentOptModel.Results.OriginalSolutionIsValid = .LastSolutionIsValid
                    .CurrentOptModel.Results.OriginalValueWithPenalties = .LastValueWithPenalties
                    .CurrentOptModel.Results.OriginalValueWithoutPenalties = .LastValueWithoutPenalties
                    l_LocationReached = 270
                End If

                With .CurrentOptModel.OptimizationSettings.Macro

                    l_LocationReached = 280

                    If .AfterStorageMacroEnabled Then
                        RaiseEvent RequestUpdateOfSimulationResults(False)

                        l_LocationReached = 285
                        OptimizationUtils.RunUserMacro(m_Context, QualifyMacroName(m_Context.OptRunInfo.Wb, .AfterStorageMacro))

                    End If
                End With
                l_LocationReached = 290

                ' The frontier fields of the extra log data record the constrained value, whether
                ' it met some constraint (1 or 0), the frontier trial count and the frontier
                ' optimization number.
                .extraLogData.ValidTrialCount = CInt(.CurrentOptModel.Results.NumValidTrials)
                .extraLogData.EFConstrainedValue = .CurrentOptModel.EFRunInfo.EFConstrainedCellValue
                .extraLogData.EFConstraintMetForSomeConstrainingValue = IIf(l_ConstraintIsMet, 1, 0)
                .extraLogData.EFTrialCount = .CurrentOptModel.EFRunInfo.EFNumCompletedTrials
                .extraLogData.EFOptimizationNumber = .CurrentOptModel.EFRunInfo.EFNumOptimizationUnderWay

                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to call EvLogWriteRecord2WVB with path=" & .CurrentOptModel.Results.ReportInformation.LogPath & ", LastValueWithoutPenalties=" & .LastValueWithoutPenalties &
                                                ", LastValueWithPenalties=" & .LastValueWithPenalties & ", .extraLogData.EFConstrainedValue: " & .extraLogData.EFConstrainedValue & ", .extraLogData.EFConstraintMetForSomeConstrainingValue: " & .extraLogData.EFConstraintMetForSomeConstrainingValue &
                                                ", .extraLogData.EFTrialCount: " & .extraLogData.EFTrialCount & ", .extraLogData.EFOptimizationNumber: " & .extraLogData.EFOptimizationNumber, False)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(.CurrentGenes, ".CurrentGenes", 20)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(.OQRequirementValuesToSendToLog, ".OQRequirementValuesToSendToLog", 20)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(l_AtomicConstraintEvaluationResults, "l_AtomicConstraintEvaluationResults", 20)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest, "l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest", 20)
                l_LocationReached = 300
                ' The frontier log record carries the list of constraining-value indices that
                ' gained a new best, in place of the single new-best flag of the standard log
                ' record.
                l_EvLogError = EvLogWriteRecord2WVB(m_Context, .CurrentOptModel.Results.ReportInformation.LogPath, l_EFIndicesOfConstrainingValuesForWhichWeGotNewBest,
                                                    EvPopGetTimerValue(m_Context, .PopHandle), .LastValueWithoutPenalties, .LastValueWithPenalties,
                                                    l_AtomicConstraintEvaluationResults, .OQRequirementValuesToSendToLog, Nothing, .CurrentGenes, .extraLogData)

                l_LocationReached = 310
                If (l_EvLogError <> 0) Then
                    EvLib.ThrowEvLibException(m_Context, System.Reflection.MethodInfo.GetCurrentMethod.Name(), "EvLogWriteRecord2WVB", l_EvLogError, True)
                End If


                ' The watcher is initialised after the first trial, unless the progress window is
                ' suppressed for automated runs.
                If (.CurrentOptModel.Results.NumTrials = 1) Then
                    l_LocationReached = 320
                    ' this was set up so we could initialize the worst objective function value 
                    ' only after the first trial
                    If Not m_Context.OptRunInfo.SuppressProgressWindowDuringAutomatedOptimizations Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & " method, about to call Watcher.InitializeAfterFirstTrial", False)
                        OptimizationUtils.InitializeAfterFirstTrial(m_Context, System.Environment.TickCount - m_FirstTrialStartingTickCount)
                    End If
                    l_LocationReached = 330
                End If

                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ": about to call UpdateStatusBarAndProgressForm", False)
                l_LocationReached = 340
                OptimizationUtils.UpdateStatusBar(m_Context, True, False, False, 0)
                l_LocationReached = 350


                ' Perform screen updates
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ": entering screen updating section", False)

                l_LocationReached = 380
                ' Screen updates follow the same rules as the standard handler, keyed on the
                ' frontier's new-best result.
                If l_NewBestWasFound = True Then
                    If m_Context.OptRunInfo.ShowExcelRecalculations = OptimizerShowRecalculations.ShowRecalcBest Or m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1 Then
                        OptimizationUtils.QuickScreenUpdate(m_Context)
                    End If
                Else
                    If m_Context.OptRunInfo.ShowExcelRecalculations = OptimizerShowRecalculations.ShowRecalcOn Then
                        OptimizationUtils.QuickScreenUpdateEveryTrial(m_Context)
                    End If
                End If

                l_LocationReached = 390
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(System.Reflection.MethodInfo.GetCurrentMethod.Name() & ": exiting screen updating section", False)

                Return Optimize_OptQuest_PausingAndStopping()
            End With

        Catch l_OptQuestException As COptQuestException
            SetOptQuestErrorInEventHandler("COptQuestException MonitorStatus_EF event handler: " & CStr(l_OptQuestException.ErrorNumber) & ", l_LocationReached: " & CStr(l_LocationReached), l_OptQuestException)
            StopOptimization()
        Catch l_SomeException As Exception
            SetOptQuestErrorInEventHandler("Error in OptQuest MonitorStatus_EF event handler: " & l_SomeException.Message & ", l_LocationReached: " & CStr(l_LocationReached), l_SomeException)
            StopOptimization()
        Finally
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.IndentSubtract()
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Exiting Optimize_OptQuest_MonitorStatus_EF", False)
        End Try
    End Function


    ' EF Automatically stops once you get a certain number of trials for the current constraining value
    Private Sub Optimize_OptQuest_Stopping_EFCheckIfTimeToMoveOnToNextConstrainingValue()


        ' The check is equality, so the move-on reason is set exactly when the trial under way
        ' reaches the per-optimization count. With 50 trials per optimization in this pass, it
        ' fires on the 50th trial.
        If (m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumTrialUnderWay = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumTrialsPerOptimizationInCurrentPass) Then
            m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.TimeToMoveOnToTheNextConstrainingValue
        End If
    End Sub

    ' p_NumTrials is the number of trials that ran the current optimization
    Private Function Optimize_OptQuest_Stopping_EFCheckIfTimeToMoveOnToNextConstrainingValue_Multicore(ByVal p_NumTrials As Integer) As Boolean

        ' Compares a supplied trial count with the per-optimization count, for example 50 of 50,
        ' and otherwise returns False by default.
        If p_NumTrials = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFNumTrialsPerOptimizationInCurrentPass Then
            Return True
        End If
    End Function


    ' this routine is placed to be used at a point
    ' in the code where we have not yet incremented the trial under way
    Public Function OptQuestSolutionVariableValuesAreTheSameAsTheOriginalSuggestedValues(ByVal p_Solution As COptQuestSolution) As Boolean
        ' Compares the engine solution's gene values with the original values exactly, gene by
        ' gene, and returns False at the first difference. Exact equality is required, so even a
        ' tiny rounding difference counts as not following the suggestion.
        Dim l_adjustableCelldValues() As Double
        Dim lL1 As Integer

        ReDim l_adjustableCelldValues(m_Context.OptRunInfo.NumGenes - 1)
        OptQuestUtils.OptQuestGetSolutionVariableValues(m_Context, p_Solution, m_Variables, l_adjustableCelldValues)

        For lL1 = 0 To m_Context.OptRunInfo.NumGenes - 1
            If m_Context.OptRunInfo.AllAdjustableCells_OriginalValues(lL1) <> l_adjustableCelldValues(lL1) Then
                Return False
            End If
        Next lL1

        Return True
    End Function

    ''' <summary>
    ''' Maps the engine's termination code to a stop reason in two cases and builds a readable
    ''' message that goes only to the debug log. Any exception is swallowed.
    ''' </summary>
    Public Sub StoreTerminationReason()
        Dim l_OptQuestStatus As Integer
        Dim l_TerminationReasonString As String = ""

        Try
            ' Runs on the ReactivEvolver engine produce no termination message, so they return
            ' before the engine is asked for a code.
            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.ReactivEvolver Then
                ' no message for rank and select
                Return
            End If

            l_OptQuestStatus = GetTerminationReason()

            ' Code 5 sets the stop reason only when it would not overwrite one already set by a
            ' frontier run; other analyses always take it. Code 13 always overwrites the stop
            ' reason.
            If (Not m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier) OrElse (m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.None) Then
                If l_OptQuestStatus = 5 Then
                    m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.OptimalSolutionFound
                End If
            End If

            If (l_OptQuestStatus = 13) Then
                m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.NoSolutionsSatisfyConstraints
            End If


            ' Codes without their own text fall back to the engine's own termination string, so
            ' the message is never empty.
            Select Case l_OptQuestStatus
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

            ' The numeric code is appended so that the log line can be matched to the engine's
            ' code even when the text came from the engine.
            l_TerminationReasonString = l_TerminationReasonString & " (OptQuest termination code: " & l_OptQuestStatus & ")"
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(l_TerminationReasonString, False)

            Return
        Catch l_ExcOK As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Counts hard constraints whose outside-engine check for the current trial failed. These flags
    ''' are set by Optimize_OptQuest_Evaluate only in forcing and linear-programming-interface
    ''' modes, which are the modes in which the MonitorStatus handler calls this count.
    ''' </summary>
    Public Function NumHardConstraintsThatAreNotMetOnCurrentTrial_DeterminedOutsideEngine() As Integer

        Try
            Dim lL1 As Integer
            Dim l_AtomicConstraint As OptAtomicConstraint
            With m_Context.OptRunInfo
                For lL1 = 0 To .AtomicConstraintObjects.Count - 1
                    l_AtomicConstraint = .AtomicConstraintObjects(lL1)
                    If l_AtomicConstraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard AndAlso Not l_AtomicConstraint.IsMetOnCurrentTrial_DeterminedOutsideEngine Then
                        NumHardConstraintsThatAreNotMetOnCurrentTrial_DeterminedOutsideEngine = NumHardConstraintsThatAreNotMetOnCurrentTrial_DeterminedOutsideEngine + 1
                    End If
                Next
            End With
        Catch l_ExcOK As Exception
            ' On an exception the partial count is discarded and 0 is returned, so the trial is
            ' treated as having no unmet hard constraints.
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Lazily builds the progress checker from the runtime settings the first time it is needed,
    ''' then passes it the current best value on each call.
    ''' </summary>
    Private Function IsChangeConditionMet(ByVal p_BestValueSoFar As Double) As Boolean
        If (m_ProgressChecker Is Nothing) Then
            ' The maximum change is divided by 100 before it reaches the checker, so a setting of
            ' 0.5 becomes 0.005.
            m_ProgressChecker = New OptProgressChecker(m_Context, m_Context.OptRunInfo.RuntimeGoalType, m_Context.OptRunInfo.RuntimeTargetValue,
                                                                m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.ProgressTrialCount,
                                                                m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.ProgressMaxChange / 100,
                                                                m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.ProgressMaxChangeIsPercent)
        End If
        Return m_ProgressChecker.PassCurrentBestValueAndTellIfInsufficientProgressMade(p_BestValueSoFar)
    End Function

    ''' <summary>
    ''' Stores the error so it can be rethrown after the engine returns, instead of throwing inside
    ''' the engine callback.
    ''' </summary>
    Private Sub SetOptQuestErrorInEventHandler(ByVal p_Message As String, ByVal p_Exception As Exception)
        ' remember the error to throw after returning from the event
        OptQuestErrorInEventHandler_Message = p_Message
        OptQuestErrorInEventHandler_Exception = p_Exception
    End Sub

    ''' <summary>
    ''' Must be called after the engine has returned control. It throws only when a message was
    ''' recorded. A recorded cancellation is rethrown as a new OperationCanceledException so that
    ''' callers can tell a user cancel from a failure.
    ''' </summary>
    Friend Sub RethrowOptQuestErrorFromEventHandlerIfNeeded()
        ' We don't want to throw "real" exceptions through the p-invoke, so the error is rethrown here
        If Not String.IsNullOrEmpty(OptQuestErrorInEventHandler_Message) Then

            ' Our controls throw OperationCanceledException when Cancel is clicked.  Other error conditions throw PalException.
            If GetType(OperationCanceledException).IsInstanceOfType(OptQuestErrorInEventHandler_Exception) Then
                ' For any other error only the recorded message is kept, wrapped in a
                ' PalException; the original exception object is not passed on.
                Throw New OperationCanceledException
            Else
                Throw New PalException(OptQuestErrorInEventHandler_Message)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads an engine solution's values into the caller's array in gene order, using m_Variables,
    ''' so PassSettings must have run first.
    ''' </summary>
    Friend Sub GetSolutionVariableValues(ByVal p_Solution As COptQuestSolution, ByRef p_DestinationArray() As Double)
        OptQuestUtils.OptQuestGetSolutionVariableValues(m_Context, p_Solution, m_Variables, p_DestinationArray)
    End Sub
End Class
