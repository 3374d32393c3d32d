Imports System.Runtime.InteropServices

Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core
Imports Galvator.Risk.Main
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Main = Galvator.Risk.Main
Imports XLUtil = Galvator.DT.XLUtil
Imports CoreUI = Galvator.DT.CoreUI
Imports Core = Galvator.DT.Core
Imports QuestNetLib

''' <summary>
'''   Tools for running a multiple-statistic optimization using simulation.
''' </summary>
Partial Public Class OptimizationRunServer
  
#Region " One-Time-Only Function: Initialize Constraint Arrays or Matrices of Real Values "

  '******************************************************************************************************************
  '* Procedure      : ConstructConstraintTable
  '* Description    : Load an array or matrix with values from a "constraint" range.                         *
  '* Parameters     : Source Range, output parameters.
  '******************************************************************************************************************
  ' Translation issues:
  ' * ByVal vs. ByRef in static arrays.
  '******************************************************************************************************************
  Private Sub ConstructConstraintTable(ByRef theRange As Excel.Range, _
                                       ByRef a() As Double, _
                                       ByVal translateScheduleCodes As Boolean)
    ' If translateScheduleCodes is true, it will take words like "before", "with", "not at", etc...
    '   Formulas entered in the simulation workbook are real numbers.
    '   When "converted" to an array/matrix to send to Evolver, they are
    '   just a bunch of neutral, real numbers.  If it's a schedule constraint,
    '   we produce internally the opt-specific codes that Evolver can understand.

    Dim c As Excel.Range
    Dim cnt As Integer, i As Integer
    Dim entryValue As Double
    Dim ScheduleCodeTranslated As Boolean = False
    Dim StringScheduleEntry As String

    'Locate the limits of the constraint array (it's not necessarily a 1-D array)-
    cnt = CInt(theRange.Cells.CountLarge)
    ' On an empty range the ByRef array is left exactly as the caller passed it.
    If cnt = 0 Then
      'Nothing needs to be done.  No cells included in the FIRST constraints
    Else
      ' Declare an array big enough to hold the values.
      ReDim a(cnt - 1)

      i = 0
      ' Cells are read in the range's own enumeration order, so a(i) follows that order and ends
      ' up with exactly cnt entries.
      For Each c In theRange

        ' When translation is off, ScheduleCodeTranslated keeps its initial False for every cell,
        ' so every cell takes the numeric path below.
        If translateScheduleCodes Then
          StringScheduleEntry = XLUtil.XLRange.CellToString(c)
          ' Set before the match and cleared only by Case Else, so an unmatched word falls through
          ' to the numeric check and the flag never carries over from the previous cell.
          ScheduleCodeTranslated = True
          ' Both the English word and its localized resource string map to the same term, so
          ' either spelling is accepted.
          Select Case StringScheduleEntry
            Case "with"
              entryValue = OptConstant.ScheduleConstraintTerm.With_Renamed
            Case m_Context.ResourceString(LocalizedStringCategory.Risk, "RISKOptimizer_S2445_ScheduleConstraintTerm_With")
              entryValue = OptConstant.ScheduleConstraintTerm.With_Renamed
            Case "not with"
              entryValue = OptConstant.ScheduleConstraintTerm.NotWith_Renamed
            Case m_Context.ResourceString(LocalizedStringCategory.Risk, "RISKOptimizer_S2446_ScheduleConstraintTerm_NotWith")
              entryValue = OptConstant.ScheduleConstraintTerm.NotWith_Renamed
            Case "before"
              entryValue = OptConstant.ScheduleConstraintTerm.Before
            Case m_Context.ResourceString(LocalizedStringCategory.Risk, "RISKOptimizer_S2447_ScheduleConstraintTerm_Before")
              entryValue = OptConstant.ScheduleConstraintTerm.Before
            Case "at"
              entryValue = OptConstant.ScheduleConstraintTerm.At_Renamed
            Case m_Context.ResourceString(LocalizedStringCategory.Risk, "RISKOptimizer_S2448_ScheduleConstraintTerm_At")
              entryValue = OptConstant.ScheduleConstraintTerm.At_Renamed
            Case "not after"
              entryValue = OptConstant.ScheduleConstraintTerm.NotAfter
            Case m_Context.ResourceString(LocalizedStringCategory.Risk, "RISKOptimizer_S2449_ScheduleConstraintTerm_NotAfter")
              entryValue = OptConstant.ScheduleConstraintTerm.NotAfter
            Case "not before"
              entryValue = OptConstant.ScheduleConstraintTerm.NotBefore
            Case m_Context.ResourceString(LocalizedStringCategory.Risk, "RISKOptimizer_S2450_ScheduleConstraintTerm_NotBefore")
              entryValue = OptConstant.ScheduleConstraintTerm.NotBefore
            Case "not at"
              entryValue = OptConstant.ScheduleConstraintTerm.NotAt
            Case m_Context.ResourceString(LocalizedStringCategory.Risk, "RISKOptimizer_S2451_ScheduleConstraintTerm_NotAt")
              entryValue = OptConstant.ScheduleConstraintTerm.NotAt
            Case "after"
              entryValue = OptConstant.ScheduleConstraintTerm.After
            Case m_Context.ResourceString(LocalizedStringCategory.Risk, "RISKOptimizer_S2452_ScheduleConstraintTerm_After")
              entryValue = OptConstant.ScheduleConstraintTerm.After
            Case Else
              ScheduleCodeTranslated = False
          End Select
        End If

        If Not ScheduleCodeTranslated Then
          If XLUtil.XLRange.IsEmpty(c) Then
            ' An empty cell still takes a slot, holding EV_TABLE_ENTRY_EMPTY (-1.0E+300), so the
            ' positions of the remaining values do not shift.
            entryValue = EvLib.EV_TABLE_ENTRY_EMPTY
          Else
            If XLUtil.XLRange.CellIsConvertibleToDouble(c) Then
              entryValue = XLUtil.XLRange.CellToDouble(c)
            Else
              'Something went wrong.  It's not convertible to a double.
              '   We know it's not empty.  It's not a recognized schedule constraint "term".
              '   A possible reason for failure would be an empty string ("") or an unrecognized string.
              Throw New PalDisplayableException(m_Context.ResourceString(LocalizedStringCategory.Risk, "RISKOptimizer_S2101_ErrorMessage_InvalidConstraints"))
            End If
          End If
        End If

        a(i) = entryValue
        i = i + 1
      Next c

    End If

  End Sub

#End Region


#Region " One-Time-Only Function: Determine Effective Min and Max for an Adjustable Range "

  '******************************************************************************************************************
  '* Procedure      : GetRangeEffectiveMinMax
  '* Description    :
  ' * Determines the effective minimum and maximum of one adjustable cell of the range,
  ' *   taking into account integer and discrete settings and excluded limits.
  ' *   The cells holding the min and max (if any) are returned in p_MinCell and p_MaxCell.
  ' *   If the current value of the adjustable cell violates the limits, the original
  ' *   adjustable cell values are flagged as not OK.
  '* Parameters     : inputRange, output parameters.
  '******************************************************************************************************************
  Private Sub GetRangeEffectiveMinMax(ByVal inputRange As Main.OptAdjustableCellRange, _
                                      ByVal p_IndexWithinRange As Integer, _
                                      ByVal p_AdjustableCell As Excel.Range, _
                                      ByRef Min As Double, _
                                      ByRef Max As Double, _
                                      ByRef p_MinCell As Excel.Range, _
                                      ByRef p_MaxCell As Excel.Range)
    Dim dMinValue As Double
    Dim dMaxValue As Double
    Dim CurrentExcelValue As Double
    Dim nStepsIncrement As Integer

    With inputRange

      ' Read first so the limit checks further down can compare against it.
      If XLUtil.XLRange.CellIsConvertibleToDouble(p_AdjustableCell) Then
        CurrentExcelValue = XLUtil.XLRange.CellToDouble(p_AdjustableCell)
      Else
        ' A non-numeric adjustable cell gets this oversized value, which makes the max check below
        ' clear the OK flag.
        CurrentExcelValue = DT.Core.DoubleUtil.VB6PositiveInfinity * 1.1
      End If
      If .MaxRange Is Nothing Then
        dMaxValue = .MaxValue
        p_MaxCell = Nothing
      Else
        ' The min and max ranges are indexed with the same position as the adjustable cell, so
        ' each adjustable cell gets its own bound.
        dMaxValue = XLUtil.XLRange.CellToDouble(XLUtil.XLRange.Cell(.MaxRange, p_IndexWithinRange))
        p_MaxCell = XLUtil.XLRange.Cell(.MaxRange, p_IndexWithinRange)
      End If
      If .MinRange Is Nothing Then
        dMinValue = .MinValue
        p_MinCell = Nothing
      Else
        dMinValue = XLUtil.XLRange.CellToDouble(XLUtil.XLRange.Cell(.MinRange, p_IndexWithinRange))
        p_MinCell = XLUtil.XLRange.Cell(.MinRange, p_IndexWithinRange)
      End If

      If .IsInteger Then
        If DT.Core.DoubleUtil.IsIntegerDoubleValue(dMinValue) Then
          ' Range does have integers, check whether include minimum or exclude minimum
          ' Excluding min value then increment by one
          If .ExcludeMinValue Then
            ' Example: integer min 3, excluded, gives Min 4.
            Min = dMinValue + 1
          Else ' Include min value
            Min = dMinValue ' includes min value
          End If
        Else
          ' A fractional min cannot itself be reached, so exclusion does not matter here. Example:
          ' 2.5 gives Int(3.5) = 3, and -2.5 gives Int(-1.5) = -2.
          Min = Int(dMinValue + 1)
        End If

        If DT.Core.DoubleUtil.IsIntegerDoubleValue(dMaxValue) Then
          ' Range does have integers, check whether include maximum or exclude maximum
          ' Excluding max value then decrement by one
          If .ExcludeMaxValue Then
            Max = dMaxValue - 1
          Else ' Include max value
            Max = dMaxValue ' includes max value
          End If
        Else
          ' Int floors the value. Example: 7.8 gives 7, and -2.5 gives -3.
          Max = Int(dMaxValue)
        End If
      Else
        ' Step sizes apply only to the GA_Discrete engine with a positive step. Any other case
        ' uses the continuous bounds below.
        If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm And .DiscreteStepSize > 0 Then

          ' In this branch ExcludeMinValue is not applied, so Min is always dMinValue.
          Min = dMinValue
          If OptUtilsGeneral.DiscreteVariable_ValueCoincidesWithAStep(dMinValue, .DiscreteStepSize, dMaxValue, nStepsIncrement) Then
            If .ExcludeMaxValue Then
              If nStepsIncrement >= 2 Then
                ' The included and excluded scenarios both amount to the same thing, because the next value to the
                ' max on the min-max ray is not a permitted value.
                ' Find the greatest value on the ray from min to max which is permitted, but less than max.  It's easy.
                Max = OptUtilsGeneral.DiscreteVariable_GetBiggestPermittedValueInRange(dMinValue, dMaxValue - .DiscreteStepSize / 2, .DiscreteStepSize)
              Else
                Max = dMaxValue
              End If
            Else
              Max = dMaxValue
            End If
          Else
            ' A max that is off the step grid is brought down to the largest step value within the
            ' range.
            Max = OptUtilsGeneral.DiscreteVariable_GetBiggestPermittedValueInRange(dMinValue, dMaxValue, .DiscreteStepSize)
          End If

        Else
          If .ExcludeMinValue Then
            ' NextDouble and PreviousDouble move one representable double inward, so an excluded
            ' bound is shut out with the least possible change.
            Min = DT.Core.DoubleUtil.NextDouble(dMinValue)
          Else
            Min = dMinValue
          End If
          If .ExcludeMaxValue Then
            Max = DT.Core.DoubleUtil.PreviousDouble(dMaxValue)
          Else
            Max = dMaxValue
          End If
        End If
      End If

      ' The checks below use the raw dMinValue and dMaxValue, not the adjusted Min and Max. They
      ' only ever clear the OK flag and never set it back to True.
      If .IsInteger Then
        If Int(CurrentExcelValue) <> CurrentExcelValue Then
          'Original adjustable values do not satisfy the constraints.
          m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK = False
        End If
      End If

      If .ExcludeMaxValue Then
        If CurrentExcelValue >= dMaxValue Then
          m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK = False
        End If
      Else
        If CurrentExcelValue > dMaxValue Then
          m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK = False
        End If
      End If
      If .ExcludeMinValue Then
        If CurrentExcelValue <= dMinValue Then
          m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK = False
        End If
      Else
        If CurrentExcelValue < dMinValue Then
          m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK = False
        End If
      End If

    End With

    ' Adjusted bounds can cross. Example: an integer range from 2.2 to 2.8 gives Min 3 and Max 2.
    ' Min 3 excluded with Max 3 included gives 4 and 3.
    If Min > Max Then
      Throw New Core.PalException("Min > Max")
    End If
  End Sub

#End Region

  '******************************************************************************************************************
  '* Procedure      : InitializeLog
  '******************************************************************************************************************
  Private Sub InitializeLog()

    Dim p As Main.OptModelInMemory = m_Context.OptRunInfo.CurrentOptModel

    ' With no constraints, ConstraintInfo is not resized and is passed to the log as it already
    ' is.
    If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
      ReDim m_Context.OptRunInfo.ConstraintInfo(m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)
    End If
    For i As Integer = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
      Dim c As Main.OptAtomicConstraint = m_Context.OptRunInfo.AtomicConstraintObjects(i)
      Dim Hard As Integer
      ' Hard maps to 0 and soft to 1. InitRiskOpt uses the same coding when it adds constraints.
      If c.ParentConstraint.ConstraintType = Main.OptimizerConstraintType.Hard Then
        Hard = 0
      Else
        Hard = 1
      End If
      ' define a constraint
      With m_Context.OptRunInfo.ConstraintInfo(i)
        .Name = c.AtomicDescription
        .HardOrSoft = Hard
        .ReportedAsNumber = c.ReportedAsNumber
      End With
    Next
    Dim r As Integer = Core.EvLib.EvLogCreateWVB(m_Context, p.Results.ReportInformation.LogPath, m_Context.OptRunInfo.ChromosomeInfo, m_Context.OptRunInfo.ConstraintInfo, 64)
    ' Any nonzero result from EvLogCreateWVB is treated as failure and turned into an exception.
    If r <> 0 Then
      Core.EvLib.ThrowEvLibException(m_Context, "InitializeLog", "EvLogCreateWVB", r, True)
    End If

    p = Nothing
  End Sub


  '******************************************************************************************************************
  '* Procedure      : InitRiskOpt
  '******************************************************************************************************************
  Public Sub InitRiskOpt()

    Dim FuncFormula As String = ""
    Dim SimOutputCell As String = ""

    ' Start by hiding the program from Excel while it's initializing.  
    '   This will be done at a point where Excel is locked between user intervention, and before the big simulation
    '       is about to run.  This will give more feedback to the user, the overall impression should be that the
    '       product's interface is much more reactive.


    If m_Context.DebugLog.Enabled Then
      m_Context.DebugLog.WriteText("InitRiskOpt: entering", False)
    End If
    Dim origInterface As XLUtil.InterfaceState = Nothing

    ' The Finally block restores the Excel interface even when setup throws. If SetInterfaceState
    ' itself fails, origInterface stays Nothing and nothing is restored.
    Try
      origInterface = XLUtil.XLApplication.SetInterfaceState(m_Context.ExcelApplication, m_Context.ResourceString(LocalizedStringCategory.Risk, "RISKOptimizer_S2437_ProgressMessage_InitializingOptimization", m_Context.ProductName), True, True, False, True, True)

      With m_Context.OptRunInfo

        FuncFormula = Main.OptUtilsGeneral.RiskOptCreateFuncFormula(m_Context, .CurrentOptModel.Goal.StatisticToOptimize, .CurrentOptModel.Goal.StatisticParameter, .CurrentOptModel.Goal.CellToOptimize.Address(, , , True), False, False)

        ' The function text is built without a leading "=", so AddEqual is needed before it is
        ' assigned as a formula.
        .ModelInWorkbook.HiddenSheet.CellOrFormulaToOptimize_Internal.Formula = XLUtil.FormulaUtil.AddEqual(FuncFormula)
        SimOutputCell = .ModelInWorkbook.HiddenSheet.CellToOptimize_StorageCell.Address(External:=True)
        ' The mean, standard deviation, min and max cells are written only when a statistic is
        ' optimized rather than the raw cell value.
        If .ModelInWorkbook.Goal.StatisticToOptimize <> OptimizerStatistic.CellToOptimize Then
          .ModelInWorkbook.HiddenSheet.ROStatisticCell_Mean.Formula = "=RiskMean(" & SimOutputCell & ")"
          .ModelInWorkbook.HiddenSheet.ROStatisticCell_StdDev.Formula = "=RiskStdDev(" & SimOutputCell & ")"
          .ModelInWorkbook.HiddenSheet.ROStatisticCell_Min.Formula = "=RiskMin(" & SimOutputCell & ")"
          .ModelInWorkbook.HiddenSheet.ROStatisticCell_Max.Formula = "=RiskMax(" & SimOutputCell & ")"
        End If

        'Set up the objective function within the @Risk interface
        Dtools_RiskOptRunSetup_Prepare_Parameters_And_Call()

        '************************************************************************************
        ' ADD CONSTRAINTS TO @RISK INTERFACE

        If Not m_Context.OptRunInfo.MCoreOptimization Then
          Dim NumConstraints As Integer = m_Context.OptRunInfo.AtomicConstraintObjects.Count
          Dim ConstraintType As Integer
          Dim rOutput As Excel.Range = Nothing
          ' The loop index is 1-based to match the hidden-sheet row helpers, while
          ' AtomicConstraintObjects is 0-based, hence i - 1.
          For i As Integer = 1 To NumConstraints
            If .AtomicConstraintObjects(i - 1).ParentConstraint.ConstraintType = Main.OptimizerConstraintType.Hard Then
              ConstraintType = 0
            Else
              ConstraintType = 1
            End If
            ' Only GA_Continuous reads from the GA section. Every other engine, GA_Discrete
            ' included, reads from the OptQuest section.
            If .RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
              rOutput = m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet.AtomicConstraintSection_GA_GetCell(i, Main.OptimizerGAConstraintTempColumn.ConstraintValue)
            Else
              rOutput = m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet.AtomicConstraintSection_OptQuest_GetCell(i, Main.OptimizerOQConstraintTempColumn.RequirementValueFinal)
            End If
            XLUtil.Dtools.RiskOptAddConstraintVB(rOutput, ConstraintType, CInt(.AtomicConstraintObjects(i - 1).RuntimeEvaluationTime))
          Next i
        End If

        ' The simulation seed is set to the optimization seed only after all formulas and
        ' constraints are in place.
        .SimulationSeed = .OptimizationSeed

      End With
    Finally
      If origInterface IsNot Nothing Then
        origInterface.Restore(m_Context.ExcelApplication, False)
      End If
    End Try

    If m_Context.DebugLog.Enabled Then
      m_Context.DebugLog.WriteText("InitRiskOpt: exiting without error", False)
    End If

  End Sub


End Class
