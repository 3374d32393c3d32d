' Holds the mutable state of one optimization run: the workbook and target cells, the adjustable
' cells and their current gene values, the last objective values with and without penalties, the
' constraint objects, and the engine, goal and target chosen for the run. Every field is public
' and has no locking, so any code holding the instance reads and writes it directly, and the
' callers decide the order of those writes. The constructor starts the lists empty and leaves
' arrays and Excel references as Nothing, to be filled as the run is set up.
Imports Galvator.DT.Core
Imports Microsoft.Office
Imports Microsoft.Office.Interop
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core.EvLib
Imports Microsoft.Office.Interop.Excel

Partial Public Class OptRunInfo

#Region "Fields"

	Public Wb As Excel.Workbook
	Public PopHandle As Integer
	Public NumGenes As Integer
	Public AllAdjustableCellNames As List(Of String)
	Public AllAdjustableCells_IsInteger As List(Of Boolean)
	Public AllAdjustableCellsList As List(Of Object)
	Public CurrentGenes() As Double
	Public LastValueWithPenalties As Double
	Public LastValueWithPenaltiesToPassToOptQuest As Double
	Public LastValueWithoutPenalties As Double
	Public LastSolutionIsValid As Boolean
	Public NumTrialUnderWay As Double
	Public BestTrialTicks As Integer
	Public ElapsedTicks As Integer
	Public PreliminaryObjectiveValueWithoutPenalties As Double
	Public constraintArray() As Double
	Public OptimizeCell As Excel.Range
	Public StopFormulaCell As Excel.Range
	Public StopRoutine As String
	Public OptimizationInProgress As Boolean
	Public StoppedThroughAutomation As Boolean
	Public OptimizationSeed As Integer
	Public OptQuestRequirements() As com.opttek.optquest.COptQuestRequirement
	Public extraLogData As ExtraLogDataType
	Public AllAdjustableCells_OriginalValues() As Double
	Public AllAdjustableCells_LinearSolution() As Double
	Public AllAdjustableCells_FormatAsDate() As Boolean
	Public OQRecipeBudgetCellCount As Integer
	Public OQRecipeBudgetCellAddresses() As String
	Public OQRecipeBudgetEffectiveLowerLimits() As Double
	Public OQRecipeBudgetEffectiveUpperLimits() As Double
	Public OQRecipeBudgetIsInteger() As Boolean
	Public OQRecipeBudgetDiscreteStepSize() As Double
	Public OQRecipeBudgetAdjustableCellIndices() As Integer
	Public OQRequirementValuesToSendToLog() As Double
	Public OQRequirementsEvaluateToError As Boolean
	Public OQForcingOriginalValuesOnFirstTrial As Boolean
	Public OQOriginalValuesWereForcedOnFirstTrial As Boolean
	Public OQLinearConstraintsAddedBasedOnLinearityTesting As Boolean
	Public OQTempConstraintRange As Excel.Range
	Public OQTempConstraintRange_ColumnCount As Integer
	Public AtomicConstraintHardCount As Integer
	Public AtomicConstraintSoftCount As Integer
	''' <summary>
	''' OptUtilsConstraints.NumHardConstraintsThatAreNotMetOnCurrentTrial scans this list and counts
	''' the entries whose parent constraint is hard and which the engine reports as unmet on the
	''' current trial.
	''' </summary>
	Public AtomicConstraintObjects As List(Of OptAtomicConstraint)
	Public AtomicConstraints_NumPotentialLinear As Integer
	Public WorstObjectiveValue As Double
	Public ShowExcelRecalculations As OptimizerShowRecalculations
	Public ConstraintInfo() As ConstraintInfoVB
	Public ChromosomeInfo() As ChromosomeInfoVB
	Public RuntimeEngine As OptimizerEngine
	Public RuntimeGoalType As OptimizerGoalType
	Public RuntimeTargetValue As Double
	''' <summary>
	''' When True, OptUtilsConstraints.NumHardConstraintsThatAreNotMetOnCurrentTrial throws instead
	''' of counting.
	''' </summary>
	Public ConstraintSolverMode As Boolean
	Public ConstraintSolver_BooleanValuesDetermined As Boolean
	Public OriginalAdjustableCellValuesAreOK As Boolean
	Public AdjustableCellWriterReader As OptAdjustableCellWriterReader
	Public GroupSolvingMethods() As OptimizerSolvingMethod
	Public GroupCellCounts() As Integer
	Public GroupStartingIndices() As Integer
	Public OptQuestObjectiveFunction As OptObjectiveFunction
	Public OrderManager As OptOrderManager
	Public GroupingManager As OptGroupingManager
	Public TightenedLinearConstraintsPassedToOptQuest As Boolean
	Public TargetCellValuesTreatedAsDates As Boolean
	Public TargetCellNumberFormatter As DT.XLUtil.OptimizationNumberFormatter
	Public OQRunningLinearProgrammingInInterface As Boolean
	Public WatcherInitializedAfterFirstTrial As Boolean

#End Region

#Region "Constructor"

	Public Sub New()
		Wb = Nothing
		ModelInWorkbook = Nothing
		' The three lists start empty rather than Nothing, so callers can Add and read Count at
		' once. Arrays such as constraintArray, ConstraintInfo and ChromosomeInfo stay Nothing
		' until allocated, so indexing one of them first raises NullReferenceException.
		AllAdjustableCellNames = New List(Of String)
		AllAdjustableCells_IsInteger = New List(Of Boolean)
		AllAdjustableCellsList = New List(Of Object)
		constraintArray = Nothing
		OptimizeCell = Nothing
		StopFormulaCell = Nothing
		StopRoutine = ""
		OptimizationInProgress = False
		OQRequirementValuesToSendToLog = Nothing
		AtomicConstraintObjects = New List(Of OptAtomicConstraint)
		' NaN marks a value not yet known. Every comparison with NaN is False, so
		' WorstObjectiveValue < 3 and WorstObjectiveValue >= 3 are both False, and testing for it
		' needs Double.IsNaN.
		WorstObjectiveValue = Double.NaN
		ConstraintInfo = Nothing
		ChromosomeInfo = Nothing
		' These are the defaults for a run that has not been configured: the OptQuest engine,
		' maximising, with no target value.
		RuntimeEngine = OptimizerEngine.OptQuest
		RuntimeGoalType = OptimizerGoalType.Maximize
		RuntimeTargetValue = Double.NaN
		OriginalAdjustableCellValuesAreOK = False
		OrderManager = Nothing
		GroupingManager = Nothing
	End Sub

#End Region

#Region "Single member variables"

	''' <summary>
	''' Reads through ModelInWorkbook, which the constructor sets to Nothing, so it gives a model
	''' only after that member has been assigned.
	''' </summary>
	Public ReadOnly Property CurrentOptModel As OptModelInMemory
		Get
			Return ModelInWorkbook.CurrentOptModel
		End Get
	End Property

	''' <summary>
	''' These three properties are plain stores with no checks or side effects, and each starts
	''' False, the default for a new Boolean.
	''' </summary>
	Private _SuppressProgressWindowDuringAutomatedOptimizations As Boolean
	Public Property SuppressProgressWindowDuringAutomatedOptimizations() As Boolean
		Get
			Return _SuppressProgressWindowDuringAutomatedOptimizations
		End Get
		Set(ByVal p_value As Boolean)
			_SuppressProgressWindowDuringAutomatedOptimizations = p_value
		End Set
	End Property
	Private _SuppressTrialPopups As Boolean
	Public Property SuppressTrialPopups() As Boolean
		Get
			Return _SuppressTrialPopups
		End Get
		Set(ByVal p_value As Boolean)
			_SuppressTrialPopups = p_value
		End Set
	End Property
	Private m_ResetCommandShouldBeShown As Boolean
	Public Property ResetCommandShouldBeShown() As Boolean
		Get
			Return m_ResetCommandShouldBeShown
		End Get
		Set(ByVal p_value As Boolean)
			m_ResetCommandShouldBeShown = p_value
		End Set
	End Property
#End Region
End Class
