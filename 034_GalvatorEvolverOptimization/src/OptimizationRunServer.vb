' Prepares an optimization run on the active Excel workbook. SetUpRunInfoBeforeOptimization
' replaces m_Context.OptRunInfo with a new object and records the end-of-run options, so it must
' be called before SetUpOptimization. SetUpOptimization then checks the model, chooses an engine
' and a mode, and copies the workbook model into memory. It calls InitializeRun, which fills the
' run state shared through m_Context.OptRunInfo: the goal, the per-group arrays, the genes, the
' constraints and the writer for adjustable cells. Some outcomes end setup by throwing
' PalException with one of the public message constants.
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main
Imports Galvator.Evolver.Progress
Imports PalOQS = OptQuestNET.OptQuestSolver

Partial Public Class OptimizationRunServer

    ''' <summary>
    ''' These are distinct bit values, so both can be set together in one Short by combining them
    ''' with Or.
    ''' </summary>
    Private Const MacroBitBeforeIter As Short = &H1
    Private Const MacroBitAfterIter As Short = &H2

    ''' <summary>
    ''' SetUpOptimization throws these texts as PalException messages on the first-pass path. A
    ''' caller compares the message to learn which outcome the engine choice and the linearity
    ''' checks reached.
    ''' </summary>
    Public Const LINEAR_CONSTRAINTS_DETECTED_IN_EVOLVER_PRO As String = "LinearConstraintsDetectedInEvolverPro"
    Public Const LINEAR_OPTIMIZATION_PROBLEM_DETECTED_IN_EVOLVER_PRO As String = "LinearOptimizationProblemDetectedInEvolverPro"
    Public Const LINEAR_CONSTRAINTS_NOT_DETECTED_IN_EVOLVER_PRO As String = "LinearConstraintsNotDetectedInEvolverPro"

    Dim m_Context As EvolverContext
    Dim m_GenerateReportsAfterOptimization As Boolean
    Dim m_OptimizationStartedFromGUI As Boolean = False
    Private m_WatcherController As Object
    Private m_ClosedOptimizationProgressWindows As Boolean
    Private m_OptimizationProgressWindowDisplayed As Boolean

    Friend OptQuestSettings As OptQuestSettings = Nothing
    Private WithEvents m_OptQuestServer As OptQuestServer
    Private WithEvents m_EFServer As OptQuestServer
    Private m_OptQuestServerWithoutEvents As OptQuestServer

    Private m_SuppressProgressWindowDuringAutomatedOptimizations As Boolean
    Private m_ProgressChecker As OptProgressChecker
    Private m_MinimizedWindows As MinimizedWindows = Nothing
    Private m_AllAdjustableCells_LinearSolution As Double()
    Private m_FirstPassInEvolverPro As Boolean

    Public Event RequestUpdateOfSimulationResults As RequestUpdateOfSimulationResultsEventHandler

    ''' <summary>
    ''' The constructor stores this instance in the shared g_OptimizationRunServer. Each new server
    ''' replaces the previous one there.
    ''' </summary>
    Public Sub New(ByVal p_Context As Galvator.Evolver.Main.EvolverContext,
                   ByVal p_OptimizationStartedFromGUI As Boolean,
                   ByVal p_SuppressProgressWindowDuringAutomatedOptimizations As Boolean,
                   ByVal p_FirstPassInEvolverPro As Boolean)

        m_Context = p_Context
        m_OptimizationStartedFromGUI = p_OptimizationStartedFromGUI
        ' Suppression only applies to runs not started from the GUI. For example, passing True for
        ' suppression with a GUI start gives True And Not True, which is False.
        m_SuppressProgressWindowDuringAutomatedOptimizations = p_SuppressProgressWindowDuringAutomatedOptimizations And Not p_OptimizationStartedFromGUI
        m_FirstPassInEvolverPro = p_FirstPassInEvolverPro
        g_OptimizationRunServer = Me
    End Sub

    ''' <summary>
    ''' Call this before SetUpOptimization. It creates a new OptRunInfo, so any run state set on the
    ''' earlier object is dropped.
    ''' </summary>
    Public Sub SetUpRunInfoBeforeOptimization(ByVal AtEndShowOptionsToUser As Boolean, ByVal StopRoutine As String,
         ByVal AtEndGenerateOptimizationSummary As Boolean,
         ByVal AtEndWriteLogOfAllTrials As Boolean,
         ByVal AtEndWriteLogOfProgressSteps As Boolean,
         ByVal SolutionToKeep As Galvator.Evolver.Main.OptimizerWhichSolution,
         ByVal p_ConstraintSolverMode As Boolean,
         ByVal p_SuppressTrialPopups As Boolean)

        m_Context.OptRunInfo = New OptRunInfo
        m_Context.OptRunInfo.ConstraintSolverMode = p_ConstraintSolverMode
        m_Context.OptRunInfo.SuppressProgressWindowDuringAutomatedOptimizations = m_SuppressProgressWindowDuringAutomatedOptimizations
        m_Context.OptRunInfo.SuppressTrialPopups = p_SuppressTrialPopups

        With m_Context.OptRunInfo
            ' The literal SuppressTrialPopups is accepted here but not stored as a stop macro. Any
            ' other non-empty name is qualified against the active workbook before it is stored.
            If StopRoutine <> "" And StopRoutine.CompareTo("SuppressTrialPopups") <> 0 _
                Then .StopRoutine = XLWorkbook.QualifyMacroName(m_Context.ExcelApplication.ActiveWorkbook, StopRoutine)
        End With

        With m_Context.OptStoppingOptions
            .AtEndShowOptionsToUser = AtEndShowOptionsToUser
            .AtEndGenerateOptimizationSummary = AtEndGenerateOptimizationSummary
            .AtEndWriteLogOfAllTrials = AtEndWriteLogOfAllTrials
            .AtEndWriteLogOfProgressSteps = AtEndWriteLogOfProgressSteps
            .SolutionToKeep = SolutionToKeep
            ' Asking to show options at the end overrides the SolutionToKeep that was passed and
            ' sets it to UserChooses.
            If AtEndShowOptionsToUser Then .SolutionToKeep = OptimizerWhichSolution.UserChooses
        End With

    End Sub

    ''' <summary>
    ''' The mode is returned by reference. It is EF for an efficient-frontier analysis; otherwise it
    ''' is ConstraintSolver or Normal, following the run-info flag. Exceptions reach the caller, and
    ''' the Finally block only clears the status bar and refreshes the screen.
    ''' </summary>
    Public Sub SetUpOptimization(ByRef p_OptimizationMode As OptimizationMode)
        Try
            XLApplication.SetStatusBar(m_Context.ExcelApplication, m_Context.ResourceString(LocalizedStringCategory.Manual2, "EvolverApplication_S2437_ProgressMessage_InitializingOptimization", m_Context.ProductName, Nothing, Nothing, Nothing))
            QuickScreenUpdate(m_Context)

            ' When the active workbook has no hidden model sheet and the run came from the GUI,
            ' the code tries to switch to a workbook found through report tags. The check below is
            ' then repeated on whichever workbook is active after that.
            If Not m_Context.KnownWorkbooks.Item(m_Context.ExcelApplication.ActiveWorkbook).OptimizerModel.HiddenSheetExists Then
                If m_OptimizationStartedFromGUI Then SwitchToWorkbookWithModelBasedOnReportTags()
            End If

            If Not m_Context.KnownWorkbooks.Item(m_Context.ExcelApplication.ActiveWorkbook).OptimizerModel.HiddenSheetExists Then
                If m_OptimizationStartedFromGUI Then
                    ' A GUI run gets a localized message meant for display, while an automated run
                    ' gets a plain PalException.
                    Throw New PalDisplayableException(m_Context.ResourceString(LocalizedStringCategory.Manual2, "EvolverApplication_S3401_ErrorMessage_ModelMissing", Nothing, Nothing, Nothing, Nothing))
                Else
                    Throw New PalException("No model has been defined in active workbook.")
                End If
            End If

            PreOptimizationValidationWithoutOptModelInWorkbook()

            m_Context.OptRunInfo.Wb = m_Context.ExcelApplication.ActiveWorkbook
            Dim theWorkbookInMemory As OptModelInWorkbook = m_Context.KnownWorkbooks.Item(m_Context.ExcelApplication.ActiveWorkbook).OptimizerModel

            m_Context.OptRunInfo.ModelInWorkbook = theWorkbookInMemory

            m_InterfaceState = XLApplication.SetInterfaceState(m_Context.ExcelApplication, String.Empty, False, True, True, True, True, False)

            If m_Context.OptRunInfo.ModelInWorkbook.OptimizationSettings.ViewSettings.MinimizeExcelAtStart Then
                MinimizeExcelWindows()
            End If

            m_Context.AppEnabledState = AppEnabledState.EnabledWhileRunning

            DetermineOptimizationEngineToUse(m_Context, m_FirstPassInEvolverPro)

            ' On the first pass, choosing the genetic algorithm ends setup at once with the
            ' not-detected message. This happens before the model copy or any linearity testing.
            If (m_FirstPassInEvolverPro AndAlso m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm) _
            Then Throw New PalException(LINEAR_CONSTRAINTS_NOT_DETECTED_IN_EVOLVER_PRO)

            PreOptimizationValidationWithOptModelInWorkbook()

            If m_OptimizationStartedFromGUI AndAlso m_Context.DisplayAlerts Then PreOptimizationWarnings()

            If m_Context.OptRunInfo.ModelInWorkbook.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                p_OptimizationMode = OptimizationMode.EF
            Else
                If m_Context.OptRunInfo.ConstraintSolverMode Then
                    p_OptimizationMode = OptimizationMode.ConstraintSolver
                Else
                    p_OptimizationMode = OptimizationMode.Normal
                End If
            End If

            ' Results held by the previous in-memory model are disposed before a fresh copy of the
            ' workbook model replaces it.
            If theWorkbookInMemory.CurrentOptModel IsNot Nothing Then
                theWorkbookInMemory.CurrentOptModel.Results.Dispose()
            End If
            theWorkbookInMemory.CurrentOptModel = New OptModelInMemory(theWorkbookInMemory)
            CType(theWorkbookInMemory.CurrentOptModel, OptModelInMemory).CopyFrom(theWorkbookInMemory)
            m_Context.OptRunInfo.ShowExcelRecalculations = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.ViewSettings.ShowExcelRecalculations

            m_Context.OptRunInfo.OptimizationInProgress = True

            ' InitializeRun sizes the per-group and gene arrays, so later steps depend on it
            ' having run here.
            InitializeRun()  'Redim'd here

            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
                OptQuest_TestPreconditionsForTreatingObjectiveFunctionAsLinear(m_Context)
                If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier _
                Then OptQuest_TestPreconditionsForTreatingEfficientConstraintFunctionAsLinear(m_Context)

                ' Linearity testing only happens when every adjustable group is a budget or recipe
                ' group. It also needs something that may still be linear: an atomic constraint
                ' that could be linear, an objective not yet ruled out, or, for an efficient
                ' frontier, a constrained function not yet ruled out.
                If Not m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.ThereAreGroupsOtherThanBudgetOrRecipe() Then
                    Dim EFConstrainedFunctionMayBeLinear As Boolean

                    If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier _
                    Then EFConstrainedFunctionMayBeLinear = Not m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear

                    If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 _
                    OrElse Not m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear _
                    OrElse EFConstrainedFunctionMayBeLinear _
                    Then
                        Dim theLinearityTester As OptQuestLinearityTester
                        theLinearityTester = New OptQuestLinearityTester(m_Context)
                        theLinearityTester.TestAtomicConstraintsAndObjectiveFunctionForLinearity()
                    End If
                End If

                ' On the first pass with OptQuest, every branch throws, so setup never completes.
                ' A linear objective gives the linear-problem message. With a nonlinear objective,
                ' 2 potentially linear constraints give the constraints-detected message and 0
                ' give the not-detected message.
                If m_FirstPassInEvolverPro Then
                    If m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear Then
                        If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 _
                        Then Throw New PalException(LINEAR_CONSTRAINTS_DETECTED_IN_EVOLVER_PRO) _
                        Else Throw New PalException(LINEAR_CONSTRAINTS_NOT_DETECTED_IN_EVOLVER_PRO)
                    Else
                        Throw New PalException(LINEAR_OPTIMIZATION_PROBLEM_DETECTED_IN_EVOLVER_PRO)
                    End If
                End If

            End If

            ' Constraint-solver runs format the target with no date handling and no cell format.
            ' Other runs take date handling and number format from the cell being optimized, and
            ' an efficient frontier also takes them from its constrained range.
            If m_Context.OptRunInfo.ConstraintSolverMode Then
                m_Context.OptRunInfo.TargetCellNumberFormatter = New DT.XLUtil.OptimizationNumberFormatter(m_Context, OptQuantityType.TargetCell, False, False, Nothing)
            Else
                m_Context.OptRunInfo.TargetCellValuesTreatedAsDates = XLRange.IsDateType(m_Context.OptRunInfo.CurrentOptModel.Goal.CellToOptimize)

                If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                    m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellValuesTreatedAsDates = XLRange.IsDateType(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.TheEFConstraint.SimpleEntry_ConstrainedRange)
                    Dim EFConstrainedCellNumberFormat As String = CType(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.TheEFConstraint.SimpleEntry_ConstrainedRange.NumberFormat,
                                                        String)
                    m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellNumberFormatter = New DT.XLUtil.OptimizationNumberFormatter(m_Context, OptQuantityType.ConstrainedCell, m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellValuesTreatedAsDates, False, EFConstrainedCellNumberFormat)
                End If

                Dim TargetCellNumberFormat As String = CType(m_Context.OptRunInfo.CurrentOptModel.Goal.CellToOptimize.NumberFormat, String)
                m_Context.OptRunInfo.TargetCellNumberFormatter = New DT.XLUtil.OptimizationNumberFormatter(m_Context, OptQuantityType.TargetCell, m_Context.OptRunInfo.TargetCellValuesTreatedAsDates, False, TargetCellNumberFormat)
            End If

            ' This OptQuestServer is local and is not kept in any field. It exists here only to
            ' run the efficient-frontier linear constraint tests.
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                Dim theOptQuestServer As OptQuestServer
                theOptQuestServer = New OptQuestServer(m_Context, Me.OptQuestSettings, False, PalOQS.ComparisonOpt_Type.NOTHING_SPECIFIED)
                theOptQuestServer.EF_PerformLinearConstraintTesting()
            End If

        Finally
            XLApplication.ClearStatusBar(m_Context.ExcelApplication)
            QuickScreenUpdate(m_Context)
        End Try
    End Sub

    ''' <summary>
    ''' The order of steps matters. Atomic constraints are stored before the goal is set, because
    ''' the constraint-solver target is the count of hard constraints. The cell writer is created
    ''' before the constrained item. Logging starts last, after the check that can throw.
    ''' </summary>
    Private Sub InitializeRun()
        Dim theOptimizerModelInMemory As OptModelInMemory
        Dim AdjGrpCtr As Integer
        Dim EnabledGroupCount As Integer

        ' In manual calculation mode the workbook is recalculated first, so the cell values read
        ' below reflect the current formulas.
        If m_Context.ExcelApplication.Calculation = Excel.XlCalculation.xlCalculationManual Then m_Context.ExcelApplication.Calculate()

        With m_Context.OptRunInfo
            .CurrentOptModel.Results.StartTime = Now
            .OptimizeCell = .ModelInWorkbook.HiddenSheet(True).Goal_CellToOptimize
            .StopFormulaCell = .ModelInWorkbook.HiddenSheet(True).StopFormulaCell_Internal

            If .CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier _
            Then .CurrentOptModel.EFRunInfo = New OptEFRunInfo(.CurrentOptModel, .ModelInWorkbook)

        End With

        CType(m_Context.OptRunInfo.CurrentOptModel.Constraints, OptConstraintsInMemory).StoreAtomicConstraintInformation(m_Context)
        m_Context.DebugLog.WriteText("StoreAtomicConstraintInformation returned, number of atomic constraints:" & m_Context.OptRunInfo.AtomicConstraintObjects.Count, False)

        With m_Context.OptRunInfo
            If m_Context.OptRunInfo.ConstraintSolverMode Then
                m_Context.OptRunInfo.RuntimeGoalType = OptimizerGoalType.ConstraintSolver
                ' In constraint-solver mode the target value is the number of hard atomic
                ' constraints; for example, 5 hard constraints give a target of 5.
                m_Context.OptRunInfo.RuntimeTargetValue = m_Context.OptRunInfo.AtomicConstraintHardCount
            Else
                m_Context.OptRunInfo.RuntimeGoalType = .ModelInWorkbook.Goal.GoalType
                m_Context.OptRunInfo.RuntimeTargetValue = .ModelInWorkbook.Goal.TargetValue
            End If
        End With

        If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm _
        Then InitializeEvolverPopulation() _
        Else OptQuest_SomeInitializationTasks()

        m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK = True

        ' Each of the three arrays gets one slot per enabled group, so 3 enabled groups give an
        ' upper bound of 2. With no enabled group the bound is -1, which gives empty arrays.
        ReDim m_Context.OptRunInfo.GroupSolvingMethods(CType(m_Context.OptRunInfo.CurrentOptModel,
                            OptModelInMemory).AdjustableCellGroups.CountEnabled - 1),
              m_Context.OptRunInfo.GroupCellCounts(CType(m_Context.OptRunInfo.CurrentOptModel,
                            OptModelInMemory).AdjustableCellGroups.CountEnabled - 1),
              m_Context.OptRunInfo.GroupStartingIndices(CType(m_Context.OptRunInfo.CurrentOptModel,
                            OptModelInMemory).AdjustableCellGroups.CountEnabled - 1)
        If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest _
        Then m_Context.OptRunInfo.GroupingManager = New OptGroupingManager(m_Context,
                  m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled)

        theOptimizerModelInMemory = m_Context.OptRunInfo.CurrentOptModel
        With theOptimizerModelInMemory

            ' EnabledGroupCount is 1-based and counts only enabled groups, so the first enabled
            ' group is passed as 1 even when disabled groups come before it. The worksheet passed
            ' is always the one holding the first range of group 0.
            For AdjGrpCtr = 0 To .AdjustableCellGroups.Count - 1
                If .AdjustableCellGroups.Item(AdjGrpCtr).Enabled Then
                    EnabledGroupCount += 1
                    AddOneAdjustableGroup(EnabledGroupCount, .AdjustableCellGroups.Item(AdjGrpCtr),
                             XLRange.ParentWorksheet(.AdjustableCellGroups.Item(0).AdjustableCellRanges.Item(0).AdjustableCells))
                End If
            Next

            ' The gene array is sized to NumGenes as it stands after every enabled group has been
            ' added.
            ReDim m_Context.OptRunInfo.CurrentGenes(m_Context.OptRunInfo.NumGenes - 1)

        End With  'With theOptimizerModelInMemory

        If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
            m_Context.OptRunInfo.OptQuestObjectiveFunction = New OptObjectiveFunction(m_Context)
            m_Context.OptRunInfo.OrderManager = New OptOrderManager(m_Context)
        End If

        QuickScreenUpdate(m_Context)

        SetUpToWriteToAdjustableCells()

        ' Created for every analysis type but Standard (the efficient frontier, whose run info exists). It is set
        ' after the adjustable-cell writer exists.
        If m_Context.OptRunInfo.CurrentOptModel.AnalysisType <> OptimizerAnalysisType.Standard _
        Then m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem = New OptEFConstrainedItem(m_Context, m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.TheEFConstraint)

        ' With the genetic algorithm, constraints are added to the library only outside
        ' constraint-solver mode, but the GA constraint setup runs in both cases. With OptQuest
        ' and at least one atomic constraint, a hidden-sheet range sized to that count is fetched
        ' and its column count is cached.
        If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
            If Not m_Context.OptRunInfo.ConstraintSolverMode Then AddConstraintsToEvLib(m_Context)
            SetUpConstraints_GA(m_Context)
        Else
            SetUpConstraints_OptQuest(m_Context)
            If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
                m_Context.OptRunInfo.OQTempConstraintRange = _
                m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_OptQuest_GetRange(m_Context.OptRunInfo.AtomicConstraintObjects.Count)
                m_Context.OptRunInfo.OQTempConstraintRange_ColumnCount = m_Context.OptRunInfo.OQTempConstraintRange.Columns.Count
            End If
        End If

        If m_Context.OptRunInfo.ConstraintSolverMode Then
            ' This flag ends True only when every hard constraint is already
            ' met. It starts True and drops to False at the first unmet one. With no atomic
            ' constraints it stays True, so the run also stops with the message below.
            Dim AllHardConstraintsMetInHiddenSheet As Boolean = True
            Dim AtomicConstraintCtr As Integer
            For AtomicConstraintCtr = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                If Not m_Context.OptRunInfo.AtomicConstraintObjects(AtomicConstraintCtr).ConstraintSolver_HardConstraintIsMetBaseOnHiddenSheet _
                Then AllHardConstraintsMetInHiddenSheet = False : Exit For
            Next
            If AllHardConstraintsMetInHiddenSheet _
            Then Throw New PalDisplayableException(m_Context.ResourceString(LocalizedStringCategory.Manual2, "EvolverApplication_Message_ConstraintsSolver_AllHardConstraintsMet", Nothing, Nothing, Nothing, Nothing))
        End If

        ' Logging is initialized only after every check above has passed, so a run stopped by an
        ' exception here starts no log.
        InitializeLog()
    End Sub

    ''' <summary>
    ''' The code creates the reader and writer with the results' log path, then registers each area
    ''' of every enabled range in group order, then range order. Only the Enabled flag on each range
    ''' filters here; the group-level flag is not checked.
    ''' </summary>
    Private Sub SetUpToWriteToAdjustableCells()

        m_Context.OptRunInfo.AdjustableCellWriterReader = New OptAdjustableCellWriterReader(m_Context, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath)

        Dim ArrayAreaCtr As Integer
        Dim theAdjustableCellRange As OptAdjustableCellRange
        Dim theAdjustableCells As Excel.Range

        For AdjGrpCtr As Integer = 0 To m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.Count - 1
            For AdjRangeCtr As Integer = 0 To m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.Item(AdjGrpCtr).AdjustableCellRanges.Count - 1
                theAdjustableCellRange = m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.Item(AdjGrpCtr).AdjustableCellRanges.Item(AdjRangeCtr)
                If theAdjustableCellRange.Enabled Then
                    theAdjustableCells = theAdjustableCellRange.AdjustableCells

                    ' Excel's Areas collection is 1-based. A multi-area range such as A1:A3,C1:C3
                    ' is registered as two separate areas.
                    For ArrayAreaCtr = 1 To theAdjustableCells.Areas.Count
                        m_Context.OptRunInfo.AdjustableCellWriterReader.AddAdjustableRange(theAdjustableCells.Areas.Item(ArrayAreaCtr))
                    Next

                End If
            Next
        Next

    End Sub

End Class
