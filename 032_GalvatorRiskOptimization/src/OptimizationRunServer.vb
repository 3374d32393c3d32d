' Prepares an optimization run on the active Excel workbook before any trial is evaluated, with
' all run state kept in m_Context.OptRunInfo. SetUpRunInfoBeforeOptimization replaces OptRunInfo
' and records the stopping options, so it has to come first: SetupOptimizationPhase1 reads
' ConstraintSolverMode from the object it creates. Phase 1 validates the model, builds a fresh
' in-memory copy of the workbook model and picks the optimization mode. It then calls
' InitializeRun, which builds groups, genes, constraints and the adjustable-cell writer through
' SetUpToWriteToAdjustableCells. Finally it builds number formatters for the target and
' constrained cells, and its Finally block restores the status bar and screen updating.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Office = Microsoft.Office.Core
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.DT.XLUtil
Imports Galvator.DT.XLUtil.AddinContextExtensions
Imports Galvator.DT.XLUtil.Dtools
Imports Galvator.DT.XLUtil.XLApplication
Imports Galvator.DT.XLUtil.XLRange
Imports Galvator.DT.XLUtil.XLWorkbook
Imports Galvator.Risk.Main

Partial Public Class OptimizationRunServer

    ''' <summary>
    ''' Distinct single bits (1 and 2), so both can be held in one Short as 3 and tested separately
    ''' with And.
    ''' </summary>
    Private Const MacroBitBeforeIter As Short = 1
    Private Const MacroBitAfterIter As Short = 2

    Private m_Context As RiskContext
    Private m_GenerateReportsAfterOptimization As Boolean
    ''' <summary>
    ''' Decides whether a missing model raises a user-facing message or a plain exception, whether
    ''' pre-run warnings are shown, and whether the model search may switch workbooks.
    ''' </summary>
    Private m_OptimizationStartedFromGUI As Boolean = False
    Private m_WatcherController As Object
    Private m_ClosedOptimizationProgressWindows As Boolean
    Private m_OptimizationProgressWindowDisplayed As Boolean
    ''' <summary>
    ''' Passed unchanged to the server object that phase 1 creates for efficient-frontier linear
    ''' constraint testing.
    ''' </summary>
    Friend OptQuestSettings As OptQuestSettings = Nothing

    ''' <summary>
    ''' Created only when the runtime engine is the non-genetic engine, so it can still be Nothing
    ''' when handed to the efficient-frontier server.
    ''' </summary>
    Private m_MCoreManager As MulticoreManager
    Private WithEvents m_OptQuestServer As OptQuestServer
    Private WithEvents m_EFServer As OptQuestServer
    Private m_SuppressProgressWindowDuringAutomatedOptimizations As Boolean
    Private m_ProgressChecker As OptProgressChecker

    Public Event RequestUpdateOfSimulationResults As RequestUpdateOfSimulationResultsEventHandler

    ''' <summary>
    ''' The stored suppression flag is ANDed with Not p_OptimizationStartedFromGUI, so a GUI-started
    ''' run never suppresses the progress window: (GUI=True, suppress=True) stores False.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_OptimizationStartedFromGUI As Boolean,
                   ByVal p_SuppressProgressWindowDuringAutomatedOptimizations As Boolean)
        m_Context = p_Context
        m_OptimizationStartedFromGUI = p_OptimizationStartedFromGUI
        m_SuppressProgressWindowDuringAutomatedOptimizations =
            p_SuppressProgressWindowDuringAutomatedOptimizations And Not p_OptimizationStartedFromGUI
        ' Registers this instance globally, so the most recently constructed server replaces any
        ' earlier one.
        Globals.g_OptimizationRunServer = Me
    End Sub

    ''' <summary>
    ''' Creates a new OptRunInfo, discarding whatever a previous run left there;
    ''' SetupOptimizationPhase1 must run after this because it reads ConstraintSolverMode and fills
    ''' Wb and ModelInWorkbook on this object.
    ''' </summary>
    Public Sub SetUpRunInfoBeforeOptimization(ByVal AtEndShowOptionsToUser As Boolean, ByVal StopRoutine As String,
                                              ByVal AtEndGenerateOptimizationSummary As Boolean,
                                              ByVal AtEndWriteLogOfAllTrials As Boolean,
                                              ByVal AtEndWriteLogOfProgressSteps As Boolean,
                                              ByVal SolutionToKeep As OptimizerWhichSolution,
                                              ByVal p_ConstraintSolverMode As Boolean)
        m_Context.OptRunInfo = New OptRunInfo
        m_Context.OptRunInfo.ConstraintSolverMode = p_ConstraintSolverMode
        m_Context.OptRunInfo.SuppressProgressWindowDuringAutomatedOptimizations =
            m_SuppressProgressWindowDuringAutomatedOptimizations
        With m_Context.OptRunInfo
            ' An empty StopRoutine leaves the new OptRunInfo's StopRoutine untouched; a non-empty
            ' name is qualified against the workbook that is active at this moment.
            If StopRoutine <> "" Then
                .StopRoutine =
                    QualifyMacroName(m_Context.ExcelApplication.ActiveWorkbook, StopRoutine)
            End If
        End With

        With m_Context.OptStoppingOptions
            .AtEndShowOptionsToUser = AtEndShowOptionsToUser
            'The next item can be false if we 
            'a) succeeded or
            'b) enabled show options
            .AtEndGenerateOptimizationSummary = AtEndGenerateOptimizationSummary
            .AtEndWriteLogOfAllTrials = AtEndWriteLogOfAllTrials
            .AtEndWriteLogOfProgressSteps = AtEndWriteLogOfProgressSteps
            .SolutionToKeep = SolutionToKeep

            ' Showing options at the end overrides the caller's SolutionToKeep, so for example
            ' SolutionToKeep=Best with AtEndShowOptionsToUser=True is stored as Undefined.
            If AtEndShowOptionsToUser Then
                .SolutionToKeep = OptimizerWhichSolution.Undefined
                'if we are showing options to user, then we haven't decided yet on whether to write out items, so
                'don't allow this to prevent us from actually writing out items later.
            End If
        End With
    End Sub

    ''' <summary>
    ''' Both parameters are ByRef outputs: p_OptimizationMode is always set (1, 2 or 0), while
    ''' p_MainOutputCell keeps the caller's value unless the goal cell ends up holding a risk
    ''' output.
    ''' </summary>
    Public Sub SetupOptimizationPhase1(ByRef p_MainOutputCell As Microsoft.Office.Interop.Excel.Range,
                                       ByRef p_OptimizationMode As Integer)

        Dim l_IncludeRiskDataExists As Boolean
        Dim l_NeedToDetectUnusedRiskPrec As Boolean
        Dim l_ScreenUpdating As Boolean
        ' The old ScreenUpdating value is saved and updating is turned off only if it was on, so
        ' the Finally block switches it back on only in that case.
        l_ScreenUpdating = m_Context.ExcelApplication.ScreenUpdating
        If l_ScreenUpdating Then m_Context.ExcelApplication.ScreenUpdating = False
        Try
            SetStatusBar(m_Context.ExcelApplication,
                         m_Context.ResourceString(LocalizedStringCategory.RiskOptimizerText,
                                                  "RISKOptimizer_S2437_ProgressMessage_InitializingOptimization",
                                                  m_Context.ProductName))
            QuickScreenUpdate(m_Context)

            'Optionally inspect PrecedentUsage associated with each selected risk data function, setting PrecedentUsage_Detect=0
            'for those that are unused.

            Dtools.RiskOptPreDetectRiskPrecedentsVB(m_Context)

            ' Set only after the pre-detect call has returned, so if that call throws, the Finally
            ' block skips the matching post-detect call.
            l_NeedToDetectUnusedRiskPrec = True

            ' When started from the GUI without a model sheet, the active workbook may change
            ' here, which is why the next check reads ActiveWorkbook again instead of reusing a
            ' cached value.
            If Not m_Context.KnownWorkbooks.Item(
                m_Context.ExcelApplication.ActiveWorkbook).OptimizerModel.HiddenSheetExists AndAlso m_OptimizationStartedFromGUI Then
                SwitchToWorkbookWithModelBasedOnReportTags()
            End If

            'Quirky things can happen if there are no risk data functions:
            If Not m_Context.KnownWorkbooks.Item(
                m_Context.ExcelApplication.ActiveWorkbook).OptimizerModel.HiddenSheetExists Then
                'for example, GAutils.AddConstraintsToEvlib has
                'no function reference to hang a constraint on, so EVLIB fails.
                If m_OptimizationStartedFromGUI Then
                    'throw only if optimization was started from gui, otherwise user doens't want to
                    'know, just cancel the optimization (within RiskOptimizationCheckCode).
                    Throw New PalDisplayableException(m_Context.ResourceString(LocalizedStringCategory.RiskOptimizerText,
                                                                               "RiskOptimizer_S3401_ErrorMessage_ModelMissing"))
                Else
                    ' Non-GUI runs get a plain PalException rather than the displayable, localized
                    ' one.
                    Throw New PalException("No model has been defined in active workbook.")
                End If
            End If

            ' This validation runs before Wb and ModelInWorkbook are filled in; the second
            ' validation runs only after the engine has been determined.
            PreOptimizationValidationWithoutOptModelInWorkbook()

            m_Context.OptRunInfo.Wb = m_Context.ExcelApplication.ActiveWorkbook
            Dim l_OptModelInWorkbook As OptModelInWorkbook =
                    m_Context.KnownWorkbooks.Item(m_Context.ExcelApplication.ActiveWorkbook).OptimizerModel
            m_Context.OptRunInfo.ModelInWorkbook = l_OptModelInWorkbook

            DetermineOptimizationEngineToUse(m_Context)

            PreOptimizationValidationWithOptModelInWorkbook()

            If m_OptimizationStartedFromGUI Then
                If m_Context.DisplayAlerts Then
                    PreOptimizationWarnings()
                End If
            End If

            ' Efficient frontier takes precedence: an efficient-frontier model in constraint
            ' solver mode still yields mode 1, not 2.
            If m_Context.OptRunInfo.ModelInWorkbook.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                p_OptimizationMode = 1
            Else
                If m_Context.OptRunInfo.ConstraintSolverMode Then
                    p_OptimizationMode = 2
                Else
                    p_OptimizationMode = 0
                End If
            End If

            ' Results of the previous in-memory model are disposed before it is replaced by a new
            ' one filled from the workbook model through CopyFrom.
            If l_OptModelInWorkbook.CurrentOptModel IsNot Nothing Then
                l_OptModelInWorkbook.CurrentOptModel.Results.Dispose()
            End If
            l_OptModelInWorkbook.CurrentOptModel = New OptModelInMemory(l_OptModelInWorkbook)
            l_OptModelInWorkbook.CurrentOptModel.CopyFrom(l_OptModelInWorkbook)
            m_Context.OptRunInfo.OptimizationInProgress = True

            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
                m_MCoreManager = New MulticoreManager(m_Context)
                ' Multicore is enabled only with more than one worker process; a count of 1 stores
                ' MCoreOptimization=False with MCoreNumWorkerProcesses=1.
                m_Context.OptRunInfo.MCoreOptimization = (m_MCoreManager.NumWorkerProcesses > 1)
                m_Context.OptRunInfo.MCoreNumWorkerProcesses = m_MCoreManager.NumWorkerProcesses
            End If

            InitializeRun()

            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
                ' EFRunInfo and EFConstrainedItem, used in this block, are created inside
                ' InitializeRun, so this block must stay after that call.
                If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                    OptQuest_TestPreconditionsForTreatingEfficientConstraintFunctionAsLinear(m_Context)
                End If

                ' Linearity testing is considered only when every adjustable group is a budget or
                ' recipe group.
                If Not m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.ThereAreGroupsOtherThanBudgetOrRecipe() Then
                    ' Stays False outside efficient frontier; in that mode it is the negation of
                    ' OQ_DecidedToNotTreatAsLinear, so the tester also runs when there are no
                    ' potential linear atomic constraints but the frontier constraint is still
                    ' treated as linear.
                    Dim dummyEFCTreatedAsLinear As Boolean
                    If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                        dummyEFCTreatedAsLinear =
                            Not m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear
                    End If
                    If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 _
                        OrElse dummyEFCTreatedAsLinear Then
                        Dim l_LinearityTester As New OptQuestLinearityTester(m_Context)
                        l_LinearityTester.TestAtomicConstraintsForLinearity()
                    End If
                End If
            End If

            ' In constraint solver mode the target formatter gets no cell number format and no
            ' date treatment, and the goal cell is not examined at all.
            If m_Context.OptRunInfo.ConstraintSolverMode Then
                m_Context.OptRunInfo.TargetCellNumberFormatter =
                    New DT.XLUtil.OptimizationNumberFormatter(m_Context, OptQuantityType.TargetCell, False, False)
            Else
                Dim l_TargetCellNumberFormat As String
                If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.Standard _
                    AndAlso m_Context.OptRunInfo.CurrentOptModel.Goal.StatisticToOptimize _
                    <> OptimizerStatistic.Custom Then
                    ' A failure to turn the goal cell into a risk output is ignored; the
                    ' CellContainsRiskOutput check that follows decides whether the cell is
                    ' reported as the main output.
                    Try
                        TurnCellIntoRiskOutput(m_Context,
                                               m_Context.OptRunInfo.CurrentOptModel.Goal.CellToOptimize)
                    Catch ex As Exception
                    End Try
                    If CellContainsRiskOutput(m_Context,
                                              m_Context.OptRunInfo.CurrentOptModel.Goal.CellToOptimize) Then
                        p_MainOutputCell = m_Context.OptRunInfo.CurrentOptModel.Goal.CellToOptimize
                    End If
                End If
                ' Date detection is based on the goal cell's type and is passed to the formatter,
                ' so date-typed cells are formatted as dates.
                m_Context.OptRunInfo.TargetCellValuesTreatedAsDates =
                    XLRange.IsDateType(m_Context.OptRunInfo.CurrentOptModel.Goal.CellToOptimize)
                If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                    m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellValuesTreatedAsDates =
                        XLRange.IsDateType(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.TheEFConstraint.
                            SimpleEntry_ConstrainedRange)

                    Dim l_EFCellNumberFormat As String
                    l_EFCellNumberFormat =
                        m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.TheEFConstraint.SimpleEntry_ConstrainedRange.
                        NumberFormat

                    ' A custom statistic uses the constructor without a statistic and with a False
                    ' flag; any other statistic passes the statistic with Double.NaN in place of
                    ' that argument.
                    If m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.TheEFConstraint.SimpleEntry_StatisticToConstrain =
                       OptimizerStatistic.Custom Then
                        m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellNumberFormatter =
                            New DT.XLUtil.OptimizationNumberFormatter(m_Context, OptQuantityType.ConstrainedCell,
                                                            m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.
                                                                EFConstrainedCellValuesTreatedAsDates, False,
                                                            l_EFCellNumberFormat)
                    Else
                        m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellNumberFormatter =
                            New DT.XLUtil.OptimizationNumberFormatter(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.TheEFConstraint.
                                SimpleEntry_StatisticToConstrain, m_Context, OptQuantityType.ConstrainedCell,
                                                            m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.
                                                                EFConstrainedCellValuesTreatedAsDates, Double.NaN,
                                                            l_EFCellNumberFormat)
                    End If
                End If
                l_TargetCellNumberFormat =
                    m_Context.OptRunInfo.CurrentOptModel.Goal.CellToOptimize.NumberFormat

                ' The same custom/non-custom split as for the efficient-frontier cell, applied to
                ' the goal cell and its own number format.
                If m_Context.OptRunInfo.CurrentOptModel.Goal.StatisticToOptimize = OptimizerStatistic.Custom Then
                    m_Context.OptRunInfo.TargetCellNumberFormatter =
                        New DT.XLUtil.OptimizationNumberFormatter(m_Context, OptQuantityType.TargetCell,
                                                        m_Context.OptRunInfo.TargetCellValuesTreatedAsDates, False,
                                                        l_TargetCellNumberFormat)
                Else
                    m_Context.OptRunInfo.TargetCellNumberFormatter =
                        New DT.XLUtil.OptimizationNumberFormatter(
                            m_Context.OptRunInfo.CurrentOptModel.Goal.StatisticToOptimize, m_Context,
                            OptQuantityType.TargetCell, m_Context.OptRunInfo.TargetCellValuesTreatedAsDates, Double.NaN,
                            l_TargetCellNumberFormat)
                End If
            End If

            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                ' A local server, not m_EFServer, so its events are not handled by this class; it
                ' is used here only to test constraint linearity.
                Dim l_EFServer As New OptQuestServer(m_Context, OptQuestSettings, m_MCoreManager, False, 0)
                l_EFServer.EF_PerformLinearConstraintTesting()
            End If

        Finally
            ' The Finally steps run in order whether or not an exception was thrown: clear the
            ' status bar, refresh the screen, undo pre-detection if it completed, then restore
            ' screen updating.
            ClearStatusBar(m_Context.ExcelApplication)
            QuickScreenUpdate(m_Context)
            If l_NeedToDetectUnusedRiskPrec Then
                Dtools.RiskOptPostDetectRiskPrecedentsVB(m_Context)
            End If
            If l_ScreenUpdating Then m_Context.ExcelApplication.ScreenUpdating = True
        End Try
    End Sub

    Private Sub InitializeRun()
        ' In manual calculation mode a recalculation is forced first, so the values the run reads
        ' from the sheets are current.
        If m_Context.ExcelApplication.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual Then
            m_Context.ExcelApplication.Calculate()
        End If

        With m_Context.OptRunInfo
            .CurrentOptModel.Results.StartTime = Now
            .OptimizeCell = .ModelInWorkbook.HiddenSheet().CellOrFormulaToOptimize_Internal
            .StopFormulaCell = .ModelInWorkbook.HiddenSheet().StopFormulaCell_Internal

            If .CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                ' Non-standard analysis reads EFRunInfo later in this method, and it is created
                ' only here for the efficient-frontier type.
                .CurrentOptModel.EFRunInfo = New OptEFRunInfo(.CurrentOptModel, .ModelInWorkbook)
            Else
                'Not efficient frontier
            End If
        End With

        ' The cast to OptConstraintsInMemory throws an InvalidCastException if Constraints holds
        ' any other type.
        CType(m_Context.OptRunInfo.CurrentOptModel.Constraints, OptConstraintsInMemory).
            StoreAtomicConstraintInformation(m_Context)
        m_Context.DebugLog.WriteText(
            "StoreAtomicConstraintInformation returned, number of atomic constraints:" &
            m_Context.OptRunInfo.AtomicConstraintObjects.Count, False)

        With m_Context.OptRunInfo
            ' Constraint solving is posed as a Solve goal whose target is the number of hard
            ' atomic constraints, read after they were stored above; with 4 hard constraints the
            ' target is 4.
            If m_Context.OptRunInfo.ConstraintSolverMode Then
                m_Context.OptRunInfo.RuntimeGoalType = OptimizerGoalType.Solve
                m_Context.OptRunInfo.RuntimeTargetValue = m_Context.OptRunInfo.AtomicConstraintHardCount
            Else
                m_Context.OptRunInfo.RuntimeGoalType = .ModelInWorkbook.Goal.GoalType
                m_Context.OptRunInfo.RuntimeTargetValue = .ModelInWorkbook.Goal.TargetValue
            End If
        End With

        If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
            InitializeEvolverPopulation()
        Else
            OptQuest_SomeInitializationTasks()
        End If

        ' All three arrays are sized by the enabled group count: 3 enabled groups give indices 0
        ' to 2, and 0 enabled groups give ReDim(-1), that is, empty arrays.
        m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK = True
        ReDim m_Context.OptRunInfo.GroupSolvingMethods(
            m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1)
        ReDim m_Context.OptRunInfo.GroupCellCounts(m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.
                                                        CountEnabled - 1)
        ReDim m_Context.OptRunInfo.GroupStartingIndices(
            m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1)

        If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
            m_Context.OptRunInfo.GroupingManager =
                New OptGroupingManager(m_Context,
                                       m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled)
        End If

        ' IDs are 1-based and count enabled groups only: groups enabled, disabled, enabled receive
        ' IDs 1 and 2.
        Dim l_WithGroupID As Integer
        Dim l_GroupIndex As Integer
        With m_Context.OptRunInfo.CurrentOptModel
            For l_GroupIndex = 0 To .AdjustableCellGroups.Count - 1
                If .AdjustableCellGroups.Item(l_GroupIndex).Enabled Then
                    l_WithGroupID += 1
                    ' The parent worksheet always comes from the first range of group 0, whatever
                    ' group is being added.
                    AddOneAdjustableGroup(l_WithGroupID, .AdjustableCellGroups.Item(l_GroupIndex),
                                          ParentWorksheet(.AdjustableCellGroups.Item(0).AdjustableCellRanges(0).
                                              AdjustableCells))
                End If
            Next
        End With

        ' Sized only after every enabled group has been added, from the NumGenes value at that
        ' point.
        ReDim m_Context.OptRunInfo.CurrentGenes(m_Context.OptRunInfo.NumGenes - 1)

        If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
            m_Context.OptRunInfo.OrderManager = New OptOrderManager(m_Context)
        End If

        QuickScreenUpdate(m_Context)

        ' The adjustable-cell writer is set up before the frontier constrained item and the
        ' constraints are built.
        SetUpToWriteToAdjustableCells()
        If m_Context.OptRunInfo.CurrentOptModel.AnalysisType <> OptimizerAnalysisType.Standard Then
            m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem =
                New OptEFConstrainedItem(m_Context,
                                         CType(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.TheEFConstraint,
                                               OptConstraint))
        End If

        If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
            ' The genetic engine adds constraints through AddConstraintsToEvLib only outside
            ' constraint solver mode, but always runs SetUpConstraints_GA.
            If Not m_Context.OptRunInfo.ConstraintSolverMode Then
                AddConstraintsToEvLib(m_Context)
            End If
            SetUpConstraints_GA(m_Context)
        Else
            SetUpConstraints_OptQuest(m_Context)

            ' The temporary constraint range exists only when there is at least one atomic
            ' constraint; its column count is cached next to it.
            If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
                m_Context.OptRunInfo.OQTempConstraintRange =
                    m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().
                    AtomicConstraintSection_OptQuest_GetRange(m_Context.OptRunInfo.AtomicConstraintObjects.Count)
                m_Context.OptRunInfo.OQTempConstraintRange_ColumnCount =
                    m_Context.OptRunInfo.OQTempConstraintRange.Columns.Count
            End If
        End If

        InitializeLog()
    End Sub

    ''' <summary>
    ''' Registers with a new writer every area of each range whose own Enabled flag is set, looping
    ''' over every group; the group's Enabled flag is not consulted here.
    ''' </summary>
    Private Sub SetUpToWriteToAdjustableCells()
        Dim l_GroupNum As Integer
        With m_Context.OptRunInfo
            .AdjustableCellWriterReader = New OptAdjustableCellWriterReader(m_Context,
                                                                            m_Context.OptRunInfo.CurrentOptModel.
                                                                                Results.ReportInformation.LogPath)
            Dim l_AdjustableCellRangeIndex As Integer
            Dim l_Range As Excel.Range
            Dim l_RangesInCurrentGroup As OptAdjustableCellRange
            For l_GroupNum = 0 To m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.Count - 1
                For l_AdjustableCellRangeIndex = 0 To _
                    m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.Item(l_GroupNum).AdjustableCellRanges.Count - 1
                    l_RangesInCurrentGroup =
                        m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.Item(l_GroupNum).
                        AdjustableCellRanges(l_AdjustableCellRangeIndex)
                    If l_RangesInCurrentGroup.Enabled Then
                        l_Range = l_RangesInCurrentGroup.AdjustableCells
                        ' Excel Areas are 1-based; a multi-area range such as A1:A3,C1 is
                        ' registered as two separate ranges.
                        For l_AreaNum = 1 To l_Range.Areas.Count
                            .AdjustableCellWriterReader.AddAdjustableRange(l_Range.Areas(l_AreaNum))
                        Next
                    End If
                Next
            Next
        End With
    End Sub

End Class
