' Exposes each optimizer setting (goal statistic, analysis type, engine, genetic-algorithm rates,
' stopping conditions, multi-CPU options) as a property backed by one cell of the hidden worksheet
' m_ExcelWorksheet. Nothing is cached: every getter reads its cell through the XLRange conversion
' helpers and every setter writes straight back, so the worksheet is the single store and callers
' may read and write in any order. Enum settings are stored as numbers and cast back on read, with
' a fixed fallback when the cast fails. The stopping-condition group appears twice, once on the
' ordinary run cells and once on the separate EFRUNTIME cells.
Option Strict Off
Option Explicit On 
Option Infer Off

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Simulation
Imports Galvator.DT.TimeSeries
Imports System.Runtime.InteropServices.Marshal

Partial Public Class OptHiddenSheet

#Region "Properties Accessing Cells Objectives tab"


   Public Property Goal_StatisticToOptimize() As OptimizerStatistic
      Get
         Try
            ' The cell is read as a Double with NaN as the default and cast to the enum. A NaN
            ' cannot be converted to an integral enum and throws, which the catch turns into Mean.
            ' A fractional value is rounded by the conversion, so 2.6 becomes 3.
            Return CType(XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_GOAL_STATISTIC_TO_OPTIMIZE_CELL), Double.NaN), OptimizerStatistic)
         Catch ex As Exception
            Return OptimizerStatistic.Mean
         End Try
      End Get
      Set(ByVal value As OptimizerStatistic)
         ' Stored as its integer value so the cell holds a plain number that the getter's Double
         ' read can cast back.
         m_ExcelWorksheet(OptHiddenSheet.MODEL_GOAL_STATISTIC_TO_OPTIMIZE_CELL).Value = CType(value, Integer)
      End Set
   End Property

   Public Property Goal_StatisticParameter() As Double
      Get
         ' No fallback to a number: callers must be ready for NaN when the cell does not yield
         ' one.
         Return XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_GOAL_STATISTIC_PARAMETER_CELL), Double.NaN)
      End Get
      Set(ByVal value As Double)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_GOAL_STATISTIC_PARAMETER_CELL).Value = value
      End Set
   End Property


   Public Property Model_AnalysisType() As OptimizerAnalysisType
      Get
         Try
            ' Same read-and-cast pattern as the goal statistic; any conversion failure falls back
            ' to Standard.
            Return CType(XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_ANALYSIS_TYPE), Double.NaN), OptimizerAnalysisType)
         Catch ex As Exception
            Return OptimizerAnalysisType.Standard
         End Try
      End Get
      Set(ByVal value As OptimizerAnalysisType)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_ANALYSIS_TYPE).Value = value
      End Set
   End Property

   Public Property Engine_OptimizationEngine() As OptimizerEngine
      Get
         Try
            ' A failed read or cast falls back to Automatic.
            Return CType(XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_ENGINE_OPTIMIZATION_ENGINE), Double.NaN), OptimizerEngine)
         Catch ex As Exception
            Return OptimizerEngine.Automatic
         End Try
      End Get
      Set(ByVal value As OptimizerEngine)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_ENGINE_OPTIMIZATION_ENGINE).Value = CType(value, Integer)
      End Set
   End Property

#End Region
#Region "Properties Accessing Cells Advanced tab"

   Public Property Settings_PopulationSize() As Integer
      Get
         ' Unlike the enum getters there is no catch here: if the cell yields the NaN default,
         ' CInt throws OverflowException to the caller.
         Return CInt(XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_SETTINGS_POP_SIZE_CELL), Double.NaN))
      End Get
      Set(ByVal value As Integer)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_SETTINGS_POP_SIZE_CELL).Value = value
      End Set
   End Property

   Public Property Engine_GAMutationRate() As Double
      Get
         ' The cell doubles as an auto flag: -1.0 means automatic and is reported as NaN, so a
         ' caller can never read -1 back as a real rate. For example, a cell holding -1 returns
         ' NaN, a cell holding 0.2 returns 0.2.
         If Engine_GAMutationRateIsAuto() Then
            Return Double.NaN
         Else
            ' 0.1 is returned when the cell cannot be read as a number.
            Return XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_ENGINE_GA_MUTATION_RATE), 0.1)
         End If
      End Get
      Set(ByVal value As Double)
         ' Writing any value other than -1.0 also clears the automatic selection.
         m_ExcelWorksheet(OptHiddenSheet.MODEL_ENGINE_GA_MUTATION_RATE).Value = value
      End Set
   End Property
   Public Sub Engine_GAMutationRateSelectAuto()
      ' Stores the same -1.0 marker that Engine_GAMutationRateIsAuto and the getter test for.
      m_ExcelWorksheet(OptHiddenSheet.MODEL_ENGINE_GA_MUTATION_RATE).Value = -1.0
   End Sub
   Public Function Engine_GAMutationRateIsAuto() As Boolean
      ' The default of 0 (not -1) means an empty or non-numeric cell is treated as a manual rate,
      ' not as automatic.
      Return XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_ENGINE_GA_MUTATION_RATE), 0) = -1.0
   End Function
   Private Function Engine_GAMutationRate_CellIsEmpty() As Boolean
      ' Reports only whether the cell is blank, which the auto check does not distinguish from a
      ' non-numeric value.
      Return XLRange.IsEmpty(m_ExcelWorksheet(OptHiddenSheet.MODEL_ENGINE_GA_MUTATION_RATE))
   End Function

   Public Property Engine_GACrossoverRate() As Double
      Get
         ' 0.5 is returned when the cell cannot be read as a number; there is no automatic marker
         ' for this rate.
         Return XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_ENGINE_GA_CROSSOVER_RATE), 0.5)
      End Get
      Set(ByVal value As Double)
            m_ExcelWorksheet(OptHiddenSheet.MODEL_ENGINE_GA_CROSSOVER_RATE).Value = value
      End Set
   End Property
   Private Function Engine_GACrossoverRate_CellIsEmpty() As Boolean
      Return XLRange.IsEmpty(m_ExcelWorksheet(OptHiddenSheet.MODEL_ENGINE_GA_CROSSOVER_RATE))
   End Function

   Public Property RuntimeSettings_SimulationsStopOnProjectedConvergence_V6 As Boolean
      Get
         ' An unreadable cell counts as False, so this condition stays off until explicitly set.
         Return XLRange.CellToBoolean(m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_SIM_PROJECTED_CONVERGENCE_V6), False)
      End Get
      Set(value As Boolean)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_SIM_PROJECTED_CONVERGENCE_V6).Value = value
      End Set
   End Property
#End Region

#Region "Properties Accessing Cells Run Conditions tab"


   Public Property RuntimeSettings_StopOnErrors() As Boolean
      Get
         ' Each enabled flag in this group defaults to False, so an empty sheet enables no
         ' stopping condition.
         Return XLRange.CellToBoolean(m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_STOP_ON_ERRORS_CELL), False)
      End Get
      Set(ByVal value As Boolean)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_STOP_ON_ERRORS_CELL).Value = value
      End Set
   End Property

   Public Property RuntimeSettings_FormulaStoppingCondition() As Boolean
      Get
         Return XLRange.CellToBoolean(m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_FORMULA_ENABLED_CELL), False)
      End Get
      Set(ByVal value As Boolean)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_FORMULA_ENABLED_CELL).Value = value
      End Set
   End Property
   Public Property RuntimeSettings_Formula() As String
      Get
         ' Returns the cell's Formula text rather than its computed value, so the caller gets the
         ' expression as entered.
         Return CStr(m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_FORMULA_CELL).Formula)
      End Get
      Set(ByVal value As String)
         ' The current alert setting is saved so the Finally block can restore it whatever
         ' happens.
         Dim prevDisplayAlerts As Boolean = m_Context.ExcelApplication.DisplayAlerts
         Try
            ' Alerts are turned off so that assigning the text does not raise an Excel dialog
            ' while the value is written; assigning text that starts with an equals sign makes
            ' Excel store it as a formula.
            m_Context.ExcelApplication.DisplayAlerts = False
            m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_FORMULA_CELL).Value = value
         Catch ex As System.Exception
            ' pass the error on to the caller
            Throw
         Finally
            ' Runs on success and on failure, so the application never stays with alerts
            ' suppressed.
            m_Context.ExcelApplication.DisplayAlerts = prevDisplayAlerts
         End Try
      End Set
   End Property
   Public Property RuntimeSettings_ProgressStoppingCondition() As Boolean
      Get
         Return XLRange.CellToBoolean(m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_PROGRESS_ENABLED_CELL), False)
      End Get
      Set(ByVal value As Boolean)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_PROGRESS_ENABLED_CELL).Value = value
      End Set
   End Property


   Public Property RuntimeSettings_ProgressMaxChange() As Double
      Get
         ' The change threshold; whether it is a percentage or an absolute amount is held in the
         ' separate IsPercent cell.
         Return XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_PROGRESS_MAX_CHANGE_CELL), Double.NaN)
      End Get
      Set(ByVal value As Double)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_PROGRESS_MAX_CHANGE_CELL).Value = value
      End Set
   End Property

   Public Property RuntimeSettings_ProgressMaxChangeIsPercent() As Boolean
      Get
         ' Read together with the max-change value; False when the cell is unreadable.
         Return XLRange.CellToBoolean(m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_PROGRESS_CHANGE_IS_PERCENT_CELL), False)
      End Get
      Set(ByVal value As Boolean)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_PROGRESS_CHANGE_IS_PERCENT_CELL).Value = value
      End Set
   End Property

   Public Property RuntimeSettings_ProgressTrialCount() As Double
      Get
         ' Stored as a Double like the other counts; NaN means no usable value.
         Return XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_PROGRESS_TRIAL_COUNT_CELL), Double.NaN)
      End Get
      Set(ByVal value As Double)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_PROGRESS_TRIAL_COUNT_CELL).Value = value
      End Set
   End Property

   Public Property RuntimeSettings_TimeSpanStoppingCondition() As Boolean
      Get
         Return XLRange.CellToBoolean(m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_TIMESPAN_ENABLED_CELL), False)
      End Get
      Set(ByVal value As Boolean)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_TIMESPAN_ENABLED_CELL).Value = value
      End Set
   End Property
   Public Property RuntimeSettings_TimeSpan() As Double
      Get
         ' The amount only; its unit comes from RuntimeSettings_TimeSpanUnit, so both must be read
         ' to interpret it.
         Return XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_TIMESPAN_CELL), Double.NaN)
      End Get
      Set(ByVal value As Double)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_TIMESPAN_CELL).Value = value
      End Set
   End Property

   Public Property RuntimeSettings_TimeSpanUnit() As OptimizerTimeSpanUnit
      Get
         ' Minutes is the fallback for both an empty cell and a failed conversion.
         Dim units As OptimizerTimeSpanUnit = OptimizerTimeSpanUnit.Minutes
         Try
            Dim cell As Microsoft.Office.Interop.Excel.Range = m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_TIMESPAN_UNIT_CELL)
            ' An empty cell is skipped so the NaN default never reaches the enum cast.
            If Not (XLRange.IsEmpty(cell)) Then
               ' If the cast throws, the catch below swallows it and the Minutes default is
               ' returned.
               units = CType(XLRange.CellToDouble(cell, Double.NaN), OptimizerTimeSpanUnit)
            End If
         Catch ex As Exception

         End Try
         Return units
      End Get
      Set(ByVal value As OptimizerTimeSpanUnit)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_TIMESPAN_UNIT_CELL).Value = value
      End Set
   End Property

   Public Property RuntimeSettings_TrialCountStoppingCondition() As Boolean
      Get
         Return XLRange.CellToBoolean(m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_TRIAL_ENABLED_CELL), False)
      End Get
      Set(ByVal value As Boolean)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_TRIAL_ENABLED_CELL).Value = value
      End Set
   End Property

   Public Property RuntimeSettings_TrialCount() As Double
      Get
         ' NaN is returned when the cell is empty or non-numeric.
         Return XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_TRIAL_COUNT_CELL), Double.NaN)
      End Get
      Set(ByVal value As Double)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_TRIAL_COUNT_CELL).Value = value
      End Set
   End Property

   Public Property RuntimeSettings_MultiCPUMode() As OptimizerMultiCPUMode
      Get
         Try
            ' A failed read or cast falls back to Enabled.
            Return CType(XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_MULTI_CPU_MODE), Double.NaN), OptimizerMultiCPUMode)
         Catch ex As Exception
            Return OptimizerMultiCPUMode.Enabled
         End Try
      End Get
      Set(ByVal value As OptimizerMultiCPUMode)
         ' Unlike the other enum setters this writes the enum without an explicit integer cast.
         m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_MULTI_CPU_MODE).Value = value
      End Set
   End Property

   Public Property RuntimeSettings_MultiCPUCount() As Integer
      Get
         Try
            ' CInt throws on a NaN read, which the catch handles like any other failure.
            Dim value As Integer = CInt(XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_MULTI_CPU_COUNT), Double.NaN))
            ' Checked by OptRuntimeSettings.MultiCPUCount_Validate before it is returned; anything
            ' that throws there also lands in the catch.
            OptRuntimeSettings.MultiCPUCount_Validate(value)
            Return value
         Catch ex As Exception
            ' -1 is the single failure result for an empty, non-numeric or rejected cell, so
            ' callers must test for it before using the count.
            Return -1
         End Try
      End Get
      Set(ByVal value As Integer)
         ' Written without validation; the check happens only on read.
         m_ExcelWorksheet(OptHiddenSheet.MODEL_RUNTIME_MULTI_CPU_COUNT).Value = value
      End Set
   End Property

#End Region


#Region "Properties used to access cells on Run conditions page"

   '==============================================
   ' Everfeasible conditions
   '==============================================

   Public Property EFRuntimeSettings_TrialCountStoppingConditionEnabled() As Boolean
      Get
         ' Mirrors the ordinary run conditions above but on the EFRUNTIME cells, so changing one
         ' set leaves the other untouched. Defaults to False.
         Return XLRange.CellToBoolean(m_ExcelWorksheet(OptHiddenSheet.MODEL_EFRUNTIME_TRIAL_ENABLED_CELL), False)
      End Get
      Set(ByVal value As Boolean)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_EFRUNTIME_TRIAL_ENABLED_CELL).Value = value
      End Set
   End Property

   Public Property EFRuntimeSettings_TrialCountPerConstrainingValue() As Double
      Get
         ' The trial count applied per constraining value; NaN when the cell cannot be read.
         Return XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_EFRUNTIME_TRIAL_COUNT_CELL), Double.NaN)
      End Get
      Set(ByVal value As Double)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_EFRUNTIME_TRIAL_COUNT_CELL).Value = value
      End Set
   End Property


   Public Property EFRuntimeSettings_TimeSpanStoppingConditionEnabled() As Boolean
      Get
         ' False when the cell is unreadable, so the time-span condition starts disabled.
         Return XLRange.CellToBoolean(m_ExcelWorksheet(OptHiddenSheet.MODEL_EFRUNTIME_TIMESPAN_ENABLED_CELL), False)
      End Get
      Set(ByVal value As Boolean)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_EFRUNTIME_TIMESPAN_ENABLED_CELL).Value = value
      End Set
   End Property

   Public Property EFRuntimeSettings_TimeSpan() As Double
      Get
         ' Interpreted together with EFRuntimeSettings_TimeSpanUnit.
         Return XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_EFRUNTIME_TIMESPAN_CELL), Double.NaN)
      End Get
      Set(ByVal value As Double)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_EFRUNTIME_TIMESPAN_CELL).Value = value
      End Set
   End Property

   Public Property EFRuntimeSettings_TimeSpanUnit() As OptimizerTimeSpanUnit
      Get
         ' Same rule as the ordinary unit: Minutes unless the cell holds a value that casts
         ' cleanly.
         Dim units As OptimizerTimeSpanUnit = OptimizerTimeSpanUnit.Minutes

         Try
            Dim cell As Microsoft.Office.Interop.Excel.Range = m_ExcelWorksheet(OptHiddenSheet.MODEL_EFRUNTIME_TIMESPAN_UNIT_CELL)
            If Not (XLRange.IsEmpty(cell)) Then
               ' A failing cast is swallowed by the empty catch and leaves Minutes in place.
               units = CType(XLRange.CellToDouble(cell, Double.NaN), OptimizerTimeSpanUnit)
            End If
         Catch ex As Exception

         End Try
         Return units
      End Get
      Set(ByVal value As OptimizerTimeSpanUnit)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_EFRUNTIME_TIMESPAN_UNIT_CELL).Value = value
      End Set
   End Property

   Public Property EFRuntimeSettings_ProgressStoppingConditionEnabled() As Boolean
      Get
         ' Only the enabled flag and the max change exist in this group; there is no percent flag
         ' or trial-count cell for it.
         Return XLRange.CellToBoolean(m_ExcelWorksheet(OptHiddenSheet.MODEL_EFRUNTIME_PROGRESS_ENABLED_CELL), False)
      End Get
      Set(ByVal value As Boolean)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_EFRUNTIME_PROGRESS_ENABLED_CELL).Value = value
      End Set
   End Property


   Public Property EFRuntimeSettings_ProgressMaxChange() As Double
      Get
         ' NaN when the cell cannot be read as a number.
         Return XLRange.CellToDouble(m_ExcelWorksheet(OptHiddenSheet.MODEL_EFRUNTIME_PROGRESS_MAX_CHANGE_CELL), Double.NaN)
      End Get
      Set(ByVal value As Double)
         m_ExcelWorksheet(OptHiddenSheet.MODEL_EFRUNTIME_PROGRESS_MAX_CHANGE_CELL).Value = value
      End Set
   End Property


#End Region


End Class
