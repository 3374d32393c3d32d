' Holds the outcome of an optimization run, the data gathered to report on it, and the settings
' that steer and stop a run. OptResults builds one OptReportInformation in its constructor,
' passing the model's context, and disposing the results disposes that object. Disposal deletes
' the three temporary graph files and the population log whose paths were fixed when the object
' was built. OptRuntimeSettings and OptViewSettings are abstract: derived classes provide the
' storage, while the base classes keep the model and copy values from another instance through the
' overridable properties.
#Region " Imports "

Imports System.IO
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Excel = Microsoft.Office.Interop.Excel

#End Region

Partial Public Class OptReportInformation
	Implements IDisposable

#Region " Constructor "

	''' <summary>
	''' Builds every temp path once, so later writers and Dispose agree on the same names. The
	''' random suffix keeps reports from separate runs apart in the shared temp folder.
	''' </summary>
	Public Sub New(ByVal p_Parent As OptResults, p_EvolverContext As EvolverContext)
		m_Parent = p_Parent
		m_EvolverContext = p_EvolverContext

		'create temp file paths for OptQuest graphs and the log
		m_ProgressGraphPath =
			Path.GetTempPath & "\" & "OptProgressGraph_" & MakeNewGUID() & ".wmf"
		m_BestGraphPath =
			Path.GetTempPath & "\" & "OptBestGraph_" & MakeNewGUID() & ".wmf"
		m_BestVsOriginalGraphPath =
			Path.GetTempPath & "\" & "OptBestVsOriginalGraph_" & MakeNewGUID() & ".wmf"
		' Unlike the graph paths, this one goes through AddTrailingString, so the separator is
		' only added when the temp path lacks it.
		m_LogPath =
			StringUtil.AddTrailingString(Path.GetTempPath, "\") & "Evolver_PopLog_" & MakeNewGUID() & ".log"
	End Sub

	''' <summary>
	''' Rnd returns a value in [0, 1), so each half is CInt of 0 to 1000000 written in hex. For
	''' example, 0.5 gives 500000, which is 7A120. Rnd is not reseeded here, so the suffixes are
	''' random but not guaranteed unique.
	''' </summary>
	Private Function MakeNewGUID() As String
		Return Hex(CInt(1000000 * Rnd())) & "_" & Hex(CInt(1000000 * Rnd()))
	End Function

#End Region

#Region " OptReportInformation: Report information "

	Public Property RandomNumberSeedIsAuto As Boolean
	Public Property RandomNumberSeed As Integer

#Region " OptReportInformation: These refer to the literal Adjustable Cells, to be used for all kinds of things "

	''' <summary>
	''' These four lists are read by position: index i in each refers to the same adjustable cell.
	''' </summary>
	Public Property AdjustableCellNumberFormatCol As New List(Of String)
	Public Property AdjustableCellAddressStringsCol As New List(Of String)
	Public Property AdjustableCellOriginalValCol As New List(Of Double)
	Public Property AdjustableCellBestValCol As New List(Of Double)

#End Region

#Region "Properties for the Simple Constraints report summary"

	''' <summary>
	''' Keyed and valued by the same dequalified address, so ContainsKey can drop duplicates. The
	''' two lists below stay aligned with the order in which addresses were first added.
	''' </summary>
	Public Property SimpleConstraintDefiningCells As New Dictionary(Of String, String)
	Public Property SimpleConstraintDefiningCellNumFormatStringsLocal As New List(Of String)
	Public Property SimpleConstraintDefiningValues As New List(Of Double)

#End Region

#Region "Properties for the Adjustable Cells Min. Max. report summary"

	Public Property AdjustableCellMinMaxCells As New List(Of String)
	Public Property AdjustableCellMinMaxCellNumFormatStringsLocal As New List(Of String)
	Public Property AdjustableCellMinMaxValues As New List(Of String)

#End Region

#Region "Properties for the Atomic Constraints report summary"

	''' <summary>
	''' The Atomic lists that follow are parallel and are indexed per constraint, alongside the hard
	''' and soft counts.
	''' </summary>
	Public Property AtomicConstraintHardCount As Integer
	Public Property AtomicConstraintSoftCount As Integer
	Public Property AtomicConstraintDescriptions As New List(Of String)
	Public Property AtomicConstraintDefinitions As New List(Of String)
	Public Property AtomicConstraintTypes As New List(Of OptimizerConstraintType)
	Public Property AtomicConstraintSatisfiedPercentTrials As New List(Of Double)
	Public Property AtomicConstraintPenaltyFunctions As New List(Of String)
	Public Property AtomicConstraintPrecision As New List(Of Double)
	Public Property AtomicConstraintReportedAsNumber As New List(Of Boolean)
	Public Property AtomicConstraintNumberFormatters As New List(Of DT.XLUtil.OptimizationNumberFormatter)

#End Region

#End Region

	Public Property OptimizedWithLinearProgramming As Boolean
#Region " OptReportInformation: graph and log paths, target cell formatting "
	Private m_Parent As OptResults
	Private m_ProgressGraphPath As String = ""
	Private m_BestGraphPath As String = ""
	Private m_BestVsOriginalGraphPath As String = ""

	Public ReadOnly Property LogPath As String
		Get
			Return m_LogPath
		End Get
	End Property
	Private m_LogPath As String = Nothing

	Public ReadOnly Property ProgressGraphPath As String
		Get
			Return m_ProgressGraphPath
		End Get
	End Property

	''' <summary>
	''' A single indexed property chooses between two files. True gives the graph that also plots
	''' the original simulation.
	''' </summary>
	Public ReadOnly Property BestGraphPath(p_IncludeOriginalSimulation As Boolean) As String
		Get
			If (p_IncludeOriginalSimulation) Then
				Return m_BestVsOriginalGraphPath
			Else
				Return m_BestGraphPath
			End If
		End Get
	End Property

	Public Property TargetCellNumberFormatter As DT.XLUtil.OptimizationNumberFormatter
	Public Property TargetCellNumberFormat As String
	Public Property TargetCellValuesTreatedAsDates As Boolean
	Public Property RuntimeOptimizationEngine As OptimizerEngine
#End Region

	''' <summary>
	''' The address is built relative to the cell's own workbook, so the same cell always gives the
	''' same key. A cell that was already recorded is skipped, which keeps the three collections the
	''' same length. A cell that cannot be read as a number is stored with the NaN fallback rather
	''' than raising an error.
	''' </summary>
	Friend Sub AddCellToSimpleConstraintDefiningCells(p_Cell As Excel.Range)
		Dim strAddress = XLRange.GetWorkbookDequalifiedAddress(p_Cell, XLRange.ParentWorkbook(p_Cell), True,
			False, True)
		If (Not SimpleConstraintDefiningCells.ContainsKey(strAddress)) Then
			SimpleConstraintDefiningCells.Add(strAddress, strAddress)
			SimpleConstraintDefiningCellNumFormatStringsLocal.Add(p_Cell.NumberFormat)
			SimpleConstraintDefiningValues.Add(XLRange.CellToDouble(p_Cell, Double.NaN))
		End If
	End Sub

	''' <summary>
	''' Any failure while deleting the log is swallowed, so Dispose always finishes after the graph
	''' files have been handled.
	''' </summary>
	Private Sub ClearLog()
		Try
			EvLib.EvLogDeleteWVB(m_EvolverContext, m_LogPath)
		Catch ex As Exception
			'do nothing
		End Try
	End Sub

	''' <summary>
	''' Graph files go first and the log last. A graph that cannot be removed only writes a debug
	''' message, so the steps that follow still run.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		DeleteGraphFile(m_BestGraphPath)
		DeleteGraphFile(m_BestVsOriginalGraphPath)
		DeleteGraphFile(m_ProgressGraphPath)

		ClearLog()
	End Sub


	''' <summary>
	''' Only IOException is caught, for the case where another program holds the file open. Other
	''' exceptions from Kill still propagate to Dispose.
	''' </summary>
	Private Sub DeleteGraphFile(strFileName As String)
		If (FileUtil.FileExists(strFileName)) Then
			Try
				Kill(strFileName)
			Catch ex As IO.IOException
				m_EvolverContext.DebugLog.WriteText(String.Format("The specified report graph couldn't be deleted due to the file is opened by another application. {0}", ex.Message), False)
			End Try
		End If
	End Sub
End Class

Partial Public Class OptResults
	Implements IDisposable

#Region " constructor "

	''' <summary>
	''' The report information is created here and belongs to these results. Its lifetime ends when
	''' Dispose below is called.
	''' </summary>
	Public Sub New(p_Model As OptModelInMemory)
		m_Model = p_Model
		m_ReportInformation = New OptReportInformation(Me, m_Model.Context)
	End Sub

	''' <summary>
	''' Forwards to the report information, which removes its temporary files and the log.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		Me.m_ReportInformation.Dispose()
	End Sub

#End Region

#Region " Creators for internal objects "

	Public ReadOnly Property ReportInformation As OptReportInformation
		Get
			Return m_ReportInformation
		End Get
	End Property

#End Region

#Region " results members "

	Public Property StopReason As OptimizerStopReason
		Get
			Return m_StopReason
		End Get
		Set(ByVal Value As OptimizerStopReason)
			m_StopReason = Value
		End Set
	End Property

	''' <summary>
	''' NaN marks a value that has not been recorded yet, so a reader can tell it apart from a real
	''' result of 0.
	''' </summary>
	Public BestValueWithoutPenalties As Double = Double.NaN
	Public BestValueWithPenalties As Double = Double.NaN
	Public OriginalValueWithoutPenalties As Double = Double.NaN
	Public OriginalValueWithPenalties As Double = Double.NaN
	Public OriginalSolutionIsValid As Boolean = False

	''' <summary>
	''' The stored value is a Double, so a count can exceed Integer range. Whatever the guard does,
	''' the setter always ends up storing the value it was given.
	''' </summary>
	Public Property NumTrials As Double
		Get
			Return m_NumTrials

		End Get
		Set(ByVal Value As Double)
			If Value > 500 Then
				m_NumTrials = Value
			End If

			m_NumTrials = Value
		End Set
	End Property

	Public Property NumValidTrials As Double
		Get
			Return m_NumValidTrials
		End Get
		Set(ByVal Value As Double)
			m_NumValidTrials = Value
		End Set
	End Property

	Public Property BestTrialNumber As Double
		Get
			Return m_BestTrialNumber
		End Get
		Set(ByVal Value As Double)
			m_BestTrialNumber = Value
		End Set
	End Property

	Public Property OptimizationTimeInSeconds As Double
		Get
			Return m_OptimizationTimeInSeconds
		End Get
		Set(ByVal Value As Double)
			m_OptimizationTimeInSeconds = Value
		End Set
	End Property

	Public Property BestTrialSecondsToGet As Double
		Get
			Return m_BestTrialSecondsToGet
		End Get
		Set(ByVal Value As Double)
			m_BestTrialSecondsToGet = Value
		End Set
	End Property

	Public Property StartTime As Date
		Get
			Return m_StartTime
		End Get
		Set(ByVal Value As Date)
			m_StartTime = Value
		End Set
	End Property

	Public Property FinishTime As Date
		Get
			Return m_FinishTime
		End Get
		Set(ByVal Value As Date)
			m_FinishTime = Value
		End Set
	End Property

#End Region

#Region " OptResults: "

	''' <summary>
	''' Set by the code that drives the run. Nothing in this class changes it.
	''' </summary>
	Public CompletedOptimization As Boolean
	Private m_StopReason As OptimizerStopReason
	Private m_NumTrials As Double

	Private m_NumValidTrials As Double

	Private m_BestTrialNumber As Double

	Private m_OptimizationTimeInSeconds As Double

	Private m_BestTrialSecondsToGet As Double

	Private m_StartTime As Date

	Private m_FinishTime As Date
	Private m_ReportInformation As OptReportInformation

#End Region

End Class


''' <summary>
''' Derived classes supply the storage for each stopping condition. The validators below are Friend
''' Shared so that their setters can reject bad values.
''' </summary>
Public MustInherit Class OptRuntimeSettings

	Public MustOverride Property TrialCountStoppingCondition As Boolean
	Public MustOverride Property TrialCount As Double
	Public MustOverride Property TimeSpanStoppingCondition As Boolean
	Public MustOverride Property TimeSpan As Double
	Public MustOverride Property TimeSpanUnit As OptimizerTimeSpanUnit
	Public MustOverride Property ProgressStoppingCondition As Boolean
	Public MustOverride Property ProgressMaxChange As Double
	Public MustOverride Property ProgressMaxChangeIsPercent As Boolean
	Public MustOverride Property ProgressTrialCount As Double
	Public MustOverride Property FormulaStoppingCondition As Boolean
	Public MustOverride Property Formula As String
	Public MustOverride Property FormulaLocal As String
	Public MustOverride Property StopOnErrors As Boolean

#Region " constructor "

	Protected Sub New(ByVal p_Model As OptModel)
		m_Model = p_Model
	End Sub

#End Region

	Protected ReadOnly Property Model As OptModel
		Get
			Return m_Model
		End Get
	End Property

	Protected m_Model As OptModel

#Region " helper function "

	''' <summary>
	''' Turns TimeSpan into milliseconds according to its unit. For example, 2.5 minutes gives 2.5 ×
	''' 60000 = 150000, and 1 hour gives 3600000.
	''' </summary>
	Public ReadOnly Property TimeSpanInMilliseconds As Double
		Get
			Select Case TimeSpanUnit
				Case OptimizerTimeSpanUnit.Seconds
					Return TimeSpan * 1000

				Case OptimizerTimeSpanUnit.Minutes
					Return TimeSpan * 60000

				Case OptimizerTimeSpanUnit.Hours
					Return TimeSpan * 3600000

			End Select
		End Get
	End Property

#End Region

#Region " CopyFrom "

	''' <summary>
	''' Goes through the overridable setters rather than fields, so any checks in a derived class
	''' also run on copied values. TimeSpan is set before TimeSpanUnit, so the pair only matches
	''' once both lines have run.
	''' </summary>
	Public Sub CopyFrom(ByVal p_RuntimeSettings As OptRuntimeSettings)
		With p_RuntimeSettings
			Me.TrialCountStoppingCondition = .TrialCountStoppingCondition
			Me.TrialCount = .TrialCount
			Me.TimeSpanStoppingCondition = .TimeSpanStoppingCondition
			Me.TimeSpan = .TimeSpan
			Me.TimeSpanUnit = .TimeSpanUnit
			Me.ProgressStoppingCondition = .ProgressStoppingCondition
			Me.ProgressMaxChange = .ProgressMaxChange
			Me.ProgressMaxChangeIsPercent = .ProgressMaxChangeIsPercent
			Me.ProgressTrialCount = .ProgressTrialCount
			Me.FormulaStoppingCondition = .FormulaStoppingCondition
			Me.Formula = .Formula
			Me.FormulaLocal = .FormulaLocal
			Me.StopOnErrors = .StopOnErrors
		End With

	End Sub

#End Region

#Region " helper functions to validate properties "

	''' <summary>
	''' Checks, in order, that the value is at least 1, within Int32 range, and whole. For example,
	''' 0.5 fails the first check, 1E10 the second, and 3.5 the third because Math.Round gives 4.
	''' NaN passes the two range checks but fails the whole-number test, because NaN never equals
	''' itself.
	''' </summary>
	Friend Shared Sub TrialCount_Validate(ByVal p_Value As Double)
		If p_Value < 1 Then
			Throw New ArgumentOutOfRangeException("p_Value", "TrialCount must be >= 1")
		ElseIf p_Value > Int32.MaxValue Then
			Throw New ArgumentOutOfRangeException("p_Value", "TrialCount too big")
		ElseIf p_Value <> Math.Round(p_Value, 0) Then
			Throw New ArgumentException("TrialCount must be an integer", "p_Value")
		End If
	End Sub

	''' <summary>
	''' Zero and negative values are rejected. The upper bound is the library's VB6PositiveInfinity,
	''' not Double.MaxValue.
	''' </summary>
	Friend Shared Sub TimeSpan_Validate(ByVal p_Value As Double)
		If p_Value <= 0 Then
			Throw New ArgumentOutOfRangeException("p_Value", "TimeSpan must be > 0")
		ElseIf p_Value > DoubleUtil.VB6PositiveInfinity Then
			Throw New ArgumentOutOfRangeException("p_Value", "TimeSpan too big")
		End If
	End Sub

	''' <summary>
	''' Uses the same bounds as TimeSpan. Whether the value is a percentage is held separately in
	''' ProgressMaxChangeIsPercent, so no percentage range is checked here.
	''' </summary>
	Friend Shared Sub ProgressMaxChange_Validate(ByVal p_Value As Double)
		If p_Value <= 0 Then
			Throw New ArgumentOutOfRangeException("p_Value", "ProgressMaxChange must be > 0")
		ElseIf p_Value > DoubleUtil.VB6PositiveInfinity Then
			Throw New ArgumentOutOfRangeException("p_Value", "ProgressMaxChange too big")
		End If
	End Sub

	''' <summary>
	''' Uses the same three checks as TrialCount_Validate, in the same order, so 2.5 raises
	''' ArgumentException and 0 raises ArgumentOutOfRangeException.
	''' </summary>
	Friend Shared Sub ProgressTrialCount_Validate(ByVal p_Value As Double)
		If p_Value < 1 Then
			Throw New ArgumentOutOfRangeException("p_Value", "ProgressTrialCount must be positive")
		ElseIf p_Value > Int32.MaxValue Then
			Throw New ArgumentOutOfRangeException("p_Value", "ProgressTrialCount is too big")
		ElseIf p_Value <> Math.Round(p_Value, 0) Then
			Throw New ArgumentException("ProgressTrialCount must be an integer", "p_Value")
		End If
	End Sub

#End Region

End Class


''' <summary>
''' A plain holder with defaults: show options at the end, produce no summary or logs, keep the best
''' solution, and write reports to a new workbook.
''' </summary>
Public Class OptStoppingOptions

	Public Property AtEndShowOptionsToUser As Boolean = True
	Public Property AtEndGenerateOptimizationSummary As Boolean = False
	Public Property AtEndWriteLogOfAllTrials As Boolean = False
	Public Property AtEndWriteLogOfProgressSteps As Boolean = False
	Public Property SolutionToKeep As OptimizerWhichSolution = OptimizerWhichSolution.Best
	Public Property ReportsGenerateIn As Galvator.DT.Reporting.ReportExcelWorkbookType = Galvator.DT.Reporting.ReportExcelWorkbookType.NewWorkbook

	Public Property StopConstraintSolver_FixedSeed As Boolean

End Class

''' <summary>
''' Holds only how Excel is shown during a run. Storage comes from derived classes, in the same way
''' as OptRuntimeSettings.
''' </summary>
Public MustInherit Class OptViewSettings

	Public MustOverride Property MinimizeExcelAtStart As Boolean
	Public MustOverride Property ShowExcelRecalculations As OptimizerShowRecalculations

#Region " constructor "

	Protected Sub New(ByVal p_Model As OptModel)
		m_Model = p_Model
	End Sub

#End Region

	Protected ReadOnly Property Model As OptModel
		Get
			Return m_Model
		End Get
	End Property

	Protected m_Model As OptModel

	''' <summary>
	''' Copies both values through the overridable setters, so any logic a derived class puts in
	''' them also runs.
	''' </summary>
	Public Sub CopyFrom(ByVal p_Settings As OptViewSettings)
		With p_Settings
			Me.MinimizeExcelAtStart = .MinimizeExcelAtStart
			Me.ShowExcelRecalculations = .ShowExcelRecalculations
		End With

	End Sub

End Class
