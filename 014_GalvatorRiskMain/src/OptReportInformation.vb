' Two containers of optimization state, with behaviour only for temporary-file handling and for
' recording constraint cells. OptReportInformation is built with its parent results and a risk
' context, and the constructor fixes randomised temp-folder paths for three graph metafiles and a
' population log. Its public properties collect simulation settings, adjustable-cell values and
' constraint details for the report. Dispose deletes those three graph files and then the log, so
' the paths must stay unchanged between construction and disposal. OptRunInfo is a field-only
' record of one optimization run's workbook, engine, gene, constraint and progress state, with
' CurrentOptModel reading through ModelInWorkbook.
Imports System.IO
Imports Galvator.DT
Imports Galvator.DT.XLUtil
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class OptReportInformation
	Implements IDisposable
	''' <summary>
	''' Used by ClearLog to delete the log and by DeleteGraphFile to write to the debug log, so it
	''' must be set before Dispose runs.
	''' </summary>
	Private m_RiskContext As RiskContext

	Private m_Parent As OptResults

	Public Sub New(p_Parent As OptResults, p_RiskContext As RiskContext)
		MyBase.New()

		m_Parent = p_Parent
		m_RiskContext = p_RiskContext

		' Each graph path gets its own suffix from MakeNewGUID, so a second report object normally
		' writes to different file names than the first.
		m_ProgressGraphPath = Path.GetTempPath & "\OptProgressGraph_" & MakeNewGUID() & ".wmf"
		m_BestGraphPath = Path.GetTempPath & "\OptBestGraph_" & MakeNewGUID() & ".wmf"
		m_BestVsOriginalGraphPath = Path.GetTempPath & "\OptBestVsOriginalGraph_" & MakeNewGUID() & ".wmf"
		' The log path is assigned here rather than at its declaration, which leaves it Nothing;
		' Dispose later passes this exact path to the log deletion.
		m_LogPath = Galvator.DT.Core.StringUtil.AddTrailingString(Path.GetTempPath, "\") & "RISKOptimizer_PopLog_" & MakeNewGUID() & ".log"
	End Sub

	''' <summary>
	''' Builds a file-name suffix from two Rnd draws, each scaled to the range 0 to 1,000,000 and
	''' written in hexadecimal. A draw of 0.5 gives 500000, which becomes 7A120, and the two parts
	''' are joined with an underscore.
	''' </summary>
	Private Function MakeNewGUID() As String
		Return Hex(1000000 * Rnd()) & "_" & Hex(1000000 * Rnd())
	End Function

	'------------------------------------------------------------------------------------------
	'Optimization Specific -for the report
	'------------------------------------------------------------------------------------------
	Public Property Simulation_NumIterations As Integer
	Public Property Simulation_SamplingType As SamplingType
	Public Property Simulation_RandomNumberGenerator As RandomNumberGenerator
	Public Property Simulation_RandomSeedChangesForMultipleSimulations As Boolean
	Public Property Simulation_MacroBeforeSimulationEnabled As Boolean
	Public Property Simulation_MacroBeforeSimulation As String
	Public Property Simulation_MacroBeforeRecalculationEnabled As Boolean
	Public Property Simulation_MacroBeforeRecalculation As String
	Public Property Simulation_MacroAfterRecalculationEnabled As Boolean
	Public Property Simulation_MacroAfterRecalculation As String
	Public Property Simulation_MacroAfterSimulationEnabled As Boolean
	Public Property Simulation_MacroAfterSimulation As String

	Public Property RandomNumberSeedIsAuto As Boolean
	Public Property RandomNumberSeed As Integer

	Public Property AdjustableCellNumberFormatCol As New List(Of String)
	Public Property AdjustableCellAddressStringsCol As New List(Of String)
	Public Property AdjustableCellOriginalValCol As New List(Of Double)
	Public Property AdjustableCellBestValCol As New List(Of Double)

	''' <summary>
	''' Key and value are the same dequalified address, so the dictionary acts as a set.
	''' AddCellToSimpleConstraintDefiningCells appends to it and to the two lists below in one step,
	''' which keeps their counts equal when that method is the only writer.
	''' </summary>
	Public Property SimpleConstraintDefiningCells As New Dictionary(Of String, String)
	Public Property SimpleConstraintDefiningCellNumFormatStringsLocal As New List(Of String)
	Public Property SimpleConstraintDefiningValues As New List(Of Double)

	'Convey information for adjustable cell min max values/cells to the report
	Public Property AdjustableCellMinMaxCells As New List(Of String)
	Public Property AdjustableCellMinMaxCellNumFormatStringsLocal As New List(Of String)
	Public Property AdjustableCellMinMaxValues As New List(Of String)

	'Convey information for atomic constraints to the report
	Public Property AtomicConstraintHardCount As Integer
	Public Property AtomicConstraintSoftCount As Integer
	Public Property AtomicConstraintDescriptions As New List(Of String)
	Public Property AtomicConstraintDefinitions As New List(Of String)
	Public Property AtomicConstraintTypes As New List(Of OptimizerConstraintType)
	Public Property AtomicConstraintEvalTimes As New List(Of OptimizerConstraintEvaluationTime)
	Public Property AtomicConstraintSatisfiedPercentTrials As New List(Of Double)
	Public Property AtomicConstraintPenaltyFunctions As New List(Of String)
	Public Property AtomicConstraintPrecision As New List(Of Double)
	Public Property AtomicConstraintReportedAsNumber As New List(Of Boolean)
	Public Property AtomicConstraintNumberFormatters As New List(Of OptimizationNumberFormatter)

	'Convey information about the optimization log
	Private m_ProgressGraphPath As String = ""
	Private m_BestGraphPath As String = ""
	Private m_BestVsOriginalGraphPath As String = ""
	Private m_LogPath As String = Nothing

	Public ReadOnly Property LogPath() As String
		Get
			Return m_LogPath
		End Get
	End Property

	Public ReadOnly Property ProgressGraphPath() As String
		Get
			Return m_ProgressGraphPath
		End Get
	End Property


	''' <summary>
	''' True selects the best-versus-original graph file and False selects the best-only graph file.
	''' </summary>
	Public ReadOnly Property BestGraphPath(ByVal p_IncludeOriginalSimulation As Boolean) As String
		Get
			If p_IncludeOriginalSimulation Then
				Return m_BestVsOriginalGraphPath
			Else
				Return m_BestGraphPath
			End If
		End Get
	End Property

	Public Property TargetCellNumberFormatter() As OptimizationNumberFormatter
	Public Property TargetCellNumberFormat() As String
	Public Property TargetCellValuesTreatedAsDates() As Boolean

	'Convey information about the optimization engine used
	Public Property RuntimeOptimizationEngine() As OptimizerEngine

	''' <summary>
	''' Records a constraint-defining cell only once. The address is made relative to the cell's own
	''' workbook, and an address already present is ignored, so repeated calls for the same cell add
	''' nothing. For a new cell, its number format and its value (read by CellToDouble with
	''' Double.NaN as the fallback argument) are appended together with the dictionary key.
	''' </summary>
	Friend Sub AddCellToSimpleConstraintDefiningCells(ByVal p_Cell As Excel.Range)
		Dim l_Address As String
		Dim l_Workbook As Excel.Workbook

		l_Workbook = XLUtil.XLRange.ParentWorkbook(p_Cell)
		l_Address = XLUtil.XLRange.GetWorkbookDequalifiedAddress(p_Cell, l_Workbook, True, False, True)
		If Not SimpleConstraintDefiningCells.ContainsKey(l_Address) Then
			SimpleConstraintDefiningCells.Add(l_Address, l_Address)
			SimpleConstraintDefiningCellNumFormatStringsLocal.Add(p_Cell.NumberFormat)
			SimpleConstraintDefiningValues.Add(Galvator.DT.XLUtil.XLRange.CellToDouble(p_Cell, Double.NaN))
		End If
	End Sub

	''' <summary>
	''' Every exception from the log deletion is swallowed, so Dispose still finishes even if the
	''' log was never written.
	''' </summary>
	Private Sub ClearLog()
		Try
			Galvator.DT.Core.EvLib.EvLogDeleteWVB(m_RiskContext, m_LogPath)
		Catch ex As Exception
			'- It is an exception .... a missing log is just bad luck at this point.
		End Try
	End Sub

	''' <summary>
	''' Deletes the two best graphs, then the progress graph, then the log. DeleteGraphFile catches
	''' only IOException, so any other exception from a graph deletion ends Dispose before ClearLog
	''' runs.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose

		'- Clean up the graph files when complete.
		DeleteGraphFile(m_BestGraphPath)
		DeleteGraphFile(m_BestVsOriginalGraphPath)
		DeleteGraphFile(m_ProgressGraphPath)
		ClearLog()
	End Sub

	''' <summary>
	''' A missing file is skipped. A file held open by another process raises IOException, which is
	''' written to the debug log instead of propagating, and the file stays on disk.
	''' </summary>
	Private Sub DeleteGraphFile(ByVal strFileName As String)
		If Galvator.DT.Core.FileUtil.FileExists(strFileName) Then
			Try
				Kill(strFileName)
			Catch ex As System.IO.IOException
				m_RiskContext.DebugLog.WriteText(String.Format("The specified report graph couldn't be deleted due to the file is opened by another application. {0}", ex.Message), False)
			End Try
		End If
	End Sub
End Class

Partial Public Class OptRunInfo

	'----------------------------------------------------------------
	'  Subroutine Class
	'----------------------------------------------------------------

	'Constructor/Destructor
	Sub New()
	End Sub

	'Workbook(s)
	Public Wb As Excel.Workbook = Nothing
	Public ModelInWorkbook As OptModelInWorkbook = Nothing
	''' <summary>
	''' Reads through ModelInWorkbook, which starts as Nothing, so that field must be assigned
	''' before this property is used or a NullReferenceException follows.
	''' </summary>
	Public ReadOnly Property CurrentOptModel() As OptModelInMemory
		Get
			Return ModelInWorkbook.CurrentOptModel
		End Get
	End Property

	Public PopHandle As Integer
	Public NumGenes As Integer

	Public AllAdjustableCellNames As New List(Of String)
	Public AllAdjustableCells_IsInteger As New List(Of Boolean)
	Public AllAdjustableCellsList As New List(Of Object)
	Public CurrentGenes() As Double

	Public LastValueWithPenalties As Double
	Public LastValueWithPenaltiesToPassToOptQuest As Double
	Public LastValueWithoutPenalties As Double
	Public LastSolutionIsValid As Boolean
	'---
	Public NumTrialUnderWay As Double
	Public BestTrialTicks As Integer
	Public ElapsedTicks As Integer
	Public PreliminaryObjectiveValueWithoutPenalties As Double
	'---
	Public constraintArray() As Double = Nothing
	Public OptimizeCell As Excel.Range = Nothing
	Public StopFormulaCell As Excel.Range = Nothing
	Public StopRoutine As String = ""

	Public RiskOptPausedInMiddleOfSimulation As Boolean
	Public RiskOptItersRun As Integer
	Public OptimizationInProgress As Boolean = False
	Public RiskOptRunSetupSuccess As Boolean = False
	Public StoppedThroughAutomation As Boolean
	Public OptimizationSeed As Integer
	Public SimulationSeed As Integer

	Public OptQuestRequirements() As com.opttek.optquest.COptQuestRequirement
	Public extraLogData As Galvator.DT.Core.EvLib.ExtraLogDataType

	Public AllAdjustableCells_OriginalValues() As Double
	Public AllAdjustableCells_FormatAsDate() As Boolean

	Public OQRecipeBudgetCellCount As Integer
	Public OQRecipeBudgetCellAddresses() As String
	Public OQRecipeBudgetEffectiveLowerLimits() As Double
	Public OQRecipeBudgetEffectiveUpperLimits() As Double
	Public OQRecipeBudgetIsInteger() As Boolean
	Public OQRecipeBudgetDiscreteStepSize() As Double
	Public OQRecipeBudgetAdjustableCellIndices() As Integer

	Public OQRequirementValuesToSendToLog() As Double = Nothing
	Public OQRequirementsEvaluateToError As Boolean
	Public OQForcingOriginalValuesOnFirstTrial As Boolean
	Public OQOriginalValuesWereForcedOnFirstTrial As Boolean

	Public OQLinearConstraintsAddedBasedOnLinearityTesting As Boolean
	Public OQTempConstraintRange As Excel.Range
	Public OQTempConstraintRange_ColumnCount As Integer

	'-----------------------------------
	'Atomic Constraint Data Structures
	'-----------------------------------
	Public AtomicConstraintHardCount As Integer
	Public AtomicConstraintSoftCount As Integer
	Public AtomicConstraintObjects As New List(Of OptAtomicConstraint)
	Public AtomicConstraints_NumPotentialLinear As Integer

	''' <summary>
	''' NaN means no worst value has been stored yet. Any comparison with NaN is False, so a test
	''' for it needs Double.IsNaN.
	''' </summary>
	Public WorstObjectiveValue As Double = Double.NaN

	Public ConstraintInfo() As Galvator.DT.Core.EvLib.ConstraintInfoVB = Nothing
	Public ChromosomeInfo() As Galvator.DT.Core.EvLib.ChromosomeInfoVB = Nothing

	''' <summary>
	''' Defaults until the run sets them: the OptQuest engine, a maximise goal and a NaN target
	''' value.
	''' </summary>
	Public RuntimeEngine As OptimizerEngine = OptimizerEngine.OptQuest
	Public RuntimeGoalType As OptimizerGoalType = OptimizerGoalType.Maximize
	Public RuntimeTargetValue As Double = Double.NaN

	Public ConstraintSolverMode As Boolean
	Public ConstraintSolver_BooleanValuesDetermined As Boolean

	Public OriginalAdjustableCellValuesAreOK As Boolean = False

	Public AdjustableCellWriterReader As OptAdjustableCellWriterReader
	Public GroupSolvingMethods() As OptimizerSolvingMethod
	Public GroupCellCounts() As Integer
	Public GroupStartingIndices() As Integer
	Public OrderManager As OptOrderManager = Nothing
	Public GroupingManager As OptGroupingManager = Nothing

	Public GotIterationConstraintsTreatedAsStochastic As Boolean
	Public TightenedLinearConstraintsPassedToOptQuest As Boolean
	'----------------

	Public TargetCellValuesTreatedAsDates As Boolean
	Public TargetCellNumberFormatter As OptimizationNumberFormatter

	'Public Variables specific to RuntimeEngine
	Public MCoreOptimization As Boolean
	Public MCoreNumWorkerProcesses As Integer
	Public OptQuest_Multicore_CalledStopOptimization As Boolean
	Public WatcherInitializedAfterFirstTrial As Boolean

	Private m_ResetCommandShouldBeShown As Boolean
	Public Property ResetCommandShouldBeShown As Boolean
		Get
			Return m_ResetCommandShouldBeShown
		End Get
		Set(value As Boolean)
			m_ResetCommandShouldBeShown = value
		End Set
	End Property

	Public Property SuppressProgressWindowDuringAutomatedOptimizations As Boolean

End Class
