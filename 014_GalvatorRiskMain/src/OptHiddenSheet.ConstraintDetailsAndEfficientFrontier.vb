' Stores and retrieves each optimization constraint's settings in a hidden worksheet, with one row
' per constraint and one column per setting, so a constraint's state lives in workbook cells
' rather than in object fields. Each accessor turns a zero-based constraint index into a row by
' adding ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, checks the index against Constraints_Count,
' then reads or writes one cell through the XLUtil helpers. Cell references, such as the
' right-hand side range and the efficient-frontier range, are kept as formulas holding an external
' A1 address and are parsed back into ranges on read. Numbers, flags and enumeration members are
' kept as plain values. Deleting a constraint shifts the rows beneath it upward, so any index a
' caller holds for a later constraint changes after a delete.
Option Strict On
Option Explicit On

Imports Excel = Microsoft.Office.Interop.Excel
Imports XLUtil = Galvator.DT.XLUtil
Imports SimUtil = Galvator.DT.Simulation.Util
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting.Util
Imports Rpt = Galvator.DT.Reporting

Partial Public Class OptHiddenSheet

#Region " public methods "

#Region " instance methods "

#Region " optimization constraints "

#Region " OptModel or OptAdvancedSetting or OptSpecificSetting "

#Region " constraint "

    ''' <summary>
    ''' Set right hand value to absolute value.
    ''' </summary>
    Public Sub Constraints_RightValueOrRange_Set(ByVal ConstraintIndex As Integer, _
                                                 ByVal NewValue As Object)

        ' Rejects indices beyond Constraints_Count before any cell is touched. Every public and
        ' Friend accessor below repeats this guard.
        If ConstraintIndex > Me.Constraints_Count Then
            Throw New ArgumentException("ConstraintIndex")
        End If

        Dim ConstraintRowInHiddenSheet As Integer
        ' Example: if the base row were 10, constraint 3 would live in row 13. All of a
        ' constraint's settings share that row and differ only by column.
        ConstraintRowInHiddenSheet = ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW

        ' A range argument is stored as a formula link, so the right-hand side follows the
        ' referenced cells. Any other argument must pass IsOptNumeric and is stored as a plain
        ' value.
        If TypeOf (NewValue) Is Excel.Range Then
            ' Workbook names are compared, so a range from another open workbook is refused even
            ' when its sheet names match those in the model.
            If XLUtil.XLRange.ParentWorkbook(CType(NewValue, Excel.Range)).Name <> _
               (CType(m_ExcelWorksheet.Parent, Excel.Workbook)).Name Then
                Throw New ArgumentException("Range must be in model workbook.")
            End If

            ' A multi-area range is refused, so the stored link always names one contiguous block.
            If (CType(NewValue, Excel.Range)).Areas.Count > 1 Then
                Throw New ArgumentException("Range must not be disjoint.")
            End If

            ' Writes "=" followed by the external address, which carries the workbook and sheet,
            ' so the link resolves from the hidden sheet. Constraints_RightValue_Get and
            ' Constraints_RightRange_Get later test for this formula to tell the two kinds of
            ' right-hand side apart.
            XLUtil.XLRange.Cell(m_ExcelWorksheet, ConstraintRowInHiddenSheet, CONSTRAINT_RIGHT_VAL_OR_RANGE_COLUMN).Formula = _
                String.Concat(CStr("="), CType(NewValue, Excel.Range).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, External:=True))
        ElseIf Not IsOptNumeric(NewValue) Then
            Throw New System.InvalidOperationException("NewValue not range or numeric")
        Else
            ' Both bounds are strict, so a value equal to either VB6 infinity constant is refused
            ' along with anything beyond it. A NaN fails both comparisons and is refused as well.
            If Not (CDbl(NewValue) > DoubleUtil.VB6NegativeInfinity And _
                    CDbl(NewValue) < DoubleUtil.VB6PositiveInfinity) Then
                Throw New ArgumentOutOfRangeException("RightValue out of range")
            End If

            ' Assigning a plain value replaces any earlier link formula in the cell, so the
            ' right-hand side switches from range to number.
            XLUtil.XLRange.Cell(m_ExcelWorksheet, ConstraintRowInHiddenSheet, CONSTRAINT_RIGHT_VAL_OR_RANGE_COLUMN).Value = NewValue
        End If

    End Sub

    ''' <summary>
    ''' Get right hand value when stored as numeric.
    ''' Return NaN if it has been set to range.
    ''' </summary>
    Public Function Constraints_RightValue_Get(ByVal ConstraintIndex As Integer) As Double

        If ConstraintIndex > Me.Constraints_Count Then
            Throw New ArgumentException("ConstraintIndex")
        End If

        Dim ConstraintRowInHiddenSheet As Integer
        ConstraintRowInHiddenSheet = ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW

        Dim objXlRange As Excel.Range

        objXlRange = XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                                         ConstraintRowInHiddenSheet, _
                                         CONSTRAINT_RIGHT_VAL_OR_RANGE_COLUMN)

        ' A formula means the right-hand side was set to a range. NaN tells the caller that
        ' Constraints_RightRange_Get holds the answer instead.
        If XLUtil.FormulaUtil.CellContainsFormula(objXlRange) Then
            Return Double.NaN
        End If

        ' Otherwise the stored number is read, with NaN passed to CellToDouble as the fallback.
        Return XLUtil.XLRange.CellToDouble(objXlRange, Double.NaN)

    End Function

    ''' <summary>
    ''' Return Nothing if the right value or range has
    ''' been set to a value. 
    ''' 
    ''' Cannot raise error if no range exists because 
    ''' test is needed many times and exceptions are 
    ''' to be avoided.
    ''' </summary>
    Public Function Constraints_RightRange_Get(ByVal ConstraintIndex As Integer) As Excel.Range

        If ConstraintIndex > Me.Constraints_Count Then
            Throw New ArgumentException("ConstraintIndex")
        End If

        Dim ConstraintRowInHiddenSheet As Integer
        ConstraintRowInHiddenSheet = ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW

        Dim objXlRange As Excel.Range

        objXlRange = XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                                         ConstraintRowInHiddenSheet, _
                                         CONSTRAINT_RIGHT_VAL_OR_RANGE_COLUMN)

        If XLUtil.FormulaUtil.CellContainsFormula(objXlRange) Then
            ' Formula returns the link in US-English syntax whatever the user's locale, so it is
            ' parsed with FromUSEnglishString, relative to the hidden sheet.
            Return XLUtil.XLRange.FromUSEnglishString(CStr(objXlRange.Formula), m_ExcelWorksheet)
        End If

        ' No formula means the cell holds a number or nothing. Nothing is returned instead of
        ' raising, as the summary requires.
        Return Nothing

    End Function

    ''' <summary>
    ''' Determines whether the RangeTo field of the 
    ''' constraint right hand side contains a bombed 
    ''' range.
    ''' </summary>
    ''' <param name="ConstraintIndex">0 based</param>
    Friend Function Constraints_RightRange_GotDeleted(ByVal ConstraintIndex As Integer) As Boolean

        If ConstraintIndex > Me.Constraints_Count Then
            Throw New ArgumentException("ConstraintIndex")
        End If

        ' Any error while reading the cell jumps to err_handler.
        On Error GoTo err_handler

        Dim ConstraintRowInHiddenSheet As Integer
        ConstraintRowInHiddenSheet = ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW
        ' When a referenced range is deleted, Excel turns the link formula into #REF!. A #REF!
        ' error value in the cell therefore marks the right-hand side range as lost, and anything
        ' else in the cell gives False.
        Constraints_RightRange_GotDeleted = XLUtil.XLApplication.IsExcelErrorValue(XLUtil.XLRange.Cell(m_ExcelWorksheet, ConstraintRowInHiddenSheet, CONSTRAINT_RIGHT_VAL_OR_RANGE_COLUMN).Value(), XLUtil.ExcelError.xlErrRef)

        Exit Function

' Reached only after an error. The function ends without assigning a result, so it returns the
' default False.
err_handler:
    End Function

#Region " constraint penaltyFunction "

    ''' <param name="ConstraintIndex">0 based</param>
    Public Property Constraints_PenaltyFunctionFormulaUS(ByVal ConstraintIndex As Integer) As String

        Get

            ' Formula returns the penalty formula in US-English syntax, the same syntax the setter
            ' expects, so a read value can be written back unchanged.
            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            Return CStr(XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                  ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                  CONSTRAINT_PENALTY_FUNCTION_COLUMN).Formula)

        End Get

        Set(ByVal NewValue As String)

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            ' The current alert setting is captured before alerts are switched off. This stops
            ' Excel from showing a modal dialog while it accepts the formula.
            Dim blnOrgDisplayAlerts As Boolean
            blnOrgDisplayAlerts = m_Context.ExcelApplication.DisplayAlerts()
            m_Context.ExcelApplication.DisplayAlerts = False
            Try

                XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                    ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                    CONSTRAINT_PENALTY_FUNCTION_COLUMN).Formula = NewValue

            Finally
                ' Restored in Finally, so the user's alert setting comes back even if assigning
                ' the formula throws.
                m_Context.ExcelApplication.DisplayAlerts = blnOrgDisplayAlerts
            End Try

        End Set

    End Property

    ''' <param name="ConstraintIndex">0 based</param>
    Public ReadOnly Property Constraints_PenaltyFunctionFormulaLocal(ByVal ConstraintIndex As Integer) As String

        Get

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            ' FormulaLocal gives the same formula in the user's locale, for example with local
            ' separators and function names. It is read-only here, so writes go through the US
            ' property.
            Return CStr(XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                  ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                  CONSTRAINT_PENALTY_FUNCTION_COLUMN).FormulaLocal)

        End Get

    End Property

#End Region

#End Region

#End Region

#Region " OptModel "

#Region " constraint "

    ''' <param name="ConstraintIndex">0 based</param>
    Public Property Constraints_Precision(ByVal ConstraintIndex As Integer) As Double

        Get

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            ' An empty cell returns -1 rather than NaN. This lets callers tell an unset precision
            ' apart from the NaN fallback used for non-empty cells.
            If XLUtil.XLRange.IsEmpty(XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                                                          ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                                                          CONSTRAINT_PRECISION_COLUMN)) Then
                Return -1
            Else
                Return XLUtil.XLRange.CellToDouble(m_ExcelWorksheet, _
                                                   ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                                                   CONSTRAINT_PRECISION_COLUMN, Double.NaN)
            End If

        End Get

        Set(ByVal NewValue As Double)

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                                ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                                CONSTRAINT_PRECISION_COLUMN).Value = NewValue

        End Set

    End Property

    ''' <summary>
    ''' Sets the evaluation time for the constraint.
    ''' </summary>
    Public Property Constraints_EvaluationTime(ByVal ConstraintIndex As Integer) As OptimizerConstraintEvaluationTime

        Get
            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            Dim lngEvaluationTime As Integer

            ' The automatic flag wins. When its column reads True, the numeric time column is not
            ' consulted at all.
            If XLUtil.XLRange.CellToBoolean(m_ExcelWorksheet, _
                                            ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                                            CONSTRAINT_RO_EVAL_TIME_IS_AUTO_COLUMN, False) Then
                Return OptimizerConstraintEvaluationTime.Automatic
            Else
                lngEvaluationTime = CInt(XLUtil.XLRange.CellToDouble(m_ExcelWorksheet, _
                                                                     ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                                                                     CONSTRAINT_RO_EVAL_TIME_COLUMN, Double.NaN))

                ' Only 0 and 1 are cast to the enumeration, and any other stored number is
                ' reported as Automatic. Example: a stored 2 gives Automatic, while a stored 1
                ' gives the member whose value is 1.
                If lngEvaluationTime <> 0 And _
                   Not lngEvaluationTime = 1 Then
                    Return OptimizerConstraintEvaluationTime.Automatic
                Else
                    Return CType(lngEvaluationTime, OptimizerConstraintEvaluationTime)
                End If
            End If

        End Get

        Set(ByVal NewValue As OptimizerConstraintEvaluationTime)

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            ' Automatic is stored as two cells: the flag set to True, and EachSimulation written
            ' to the time column. The time column therefore holds a concrete member even in
            ' automatic mode.
            If NewValue = OptimizerConstraintEvaluationTime.Automatic Then
                XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                                    ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                                    CONSTRAINT_RO_EVAL_TIME_IS_AUTO_COLUMN).Value = True

                XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                                    ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                                    CONSTRAINT_RO_EVAL_TIME_COLUMN).Value = OptimizerConstraintEvaluationTime.EachSimulation
            Else
                ' Any other member clears the flag and stores the member's number. The getter
                ' returns that number only when it is 0 or 1.
                XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                                    ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                                    CONSTRAINT_RO_EVAL_TIME_IS_AUTO_COLUMN).Value = False

                XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                                    ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                                    CONSTRAINT_RO_EVAL_TIME_COLUMN).Value = NewValue
            End If

        End Set

    End Property

    ''' <param name="ConstraintIndex">0 based</param>
    Public Property Constraints_StatisticToConstrain(ByVal ConstraintIndex As Integer) As OptimizerStatistic

        Get

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            Dim lngStatistic As Integer
            ' CInt rounds the stored double to the nearest integer, with halves going to the even
            ' number, before the bounds check.
            lngStatistic = CInt(XLUtil.XLRange.CellToDouble(m_ExcelWorksheet, _
                                                            ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                                                            CONSTRAINT_RO_STATISTIC_COLUMN, Double.NaN))

            ' Numbers below 1 or above ADJ_RANGE_DISCRETE_STEP_SIZE_COLUMN are replaced by that
            ' same constant cast to OptimizerStatistic. Numbers inside the bounds are cast
            ' unchanged.
            If lngStatistic < 1 _
                Or lngStatistic > ADJ_RANGE_DISCRETE_STEP_SIZE_COLUMN Then

                Return CType(ADJ_RANGE_DISCRETE_STEP_SIZE_COLUMN, OptimizerStatistic)
            Else
                Return CType(lngStatistic, OptimizerStatistic)
            End If

        End Get

        Set(ByVal NewValue As OptimizerStatistic)

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            ' The enumeration member is stored as its underlying number, which is what the getter
            ' reads and rounds back.
            XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                                ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                                CONSTRAINT_RO_STATISTIC_COLUMN).Value = NewValue

        End Set

    End Property

    ''' <param name="ConstraintIndex">0 based</param>
    Public Property Constraints_StatisticParameter(ByVal ConstraintIndex As Integer) As Double

        Get

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            Dim objXlRange As Excel.Range

            objXlRange = XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                  ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                  CONSTRAINT_RO_STATISTIC_PARAMETER_COLUMN)

            ' An empty cell returns NaN directly, without calling CellToDouble.
            If XLUtil.XLRange.IsEmpty(objXlRange) Then
                Return Double.NaN
            End If

            Return XLUtil.XLRange.CellToDouble(objXlRange, Double.NaN)

        End Get

        Set(ByVal NewValue As Double)

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                  ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                  CONSTRAINT_RO_STATISTIC_PARAMETER_COLUMN).Value = NewValue

        End Set

    End Property

    ''' <summary>
    ''' Remove the constraint from the OptHiddenSheet sheet.
    ''' </summary>
    ''' <param name="ConstraintIndex">0 based</param>
    Public Sub Constraints_Delete(ByVal ConstraintIndex As Integer)

        If ConstraintIndex > Me.Constraints_Count Then
            Throw New ArgumentException("ConstraintIndex")
        End If

        ' The count is lowered before the row is removed. After the call, constraints that
        ' followed this one sit one row higher, and their indices drop by one.
        Constraints_Count = Constraints_Count - 1

        With m_ExcelWorksheet

            Dim lngConstraintRowInHiddenSheet As Integer
            lngConstraintRowInHiddenSheet = ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW

            ' Only the cells from CONSTRAINT_TYPE_COLUMN through column 150 of this row are
            ' deleted, with xlShiftUp. Every setting held in that span moves up together, so rows
            ' stay aligned across those columns while cells outside the span do not move.
            .Range(XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                                       lngConstraintRowInHiddenSheet, _
                                       CONSTRAINT_TYPE_COLUMN), _
                   XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                                       lngConstraintRowInHiddenSheet, _
                                       150)).Delete(Excel.XlDeleteShiftDirection.xlShiftUp)
        End With

    End Sub

    ''' <param name="ConstraintIndex">0 based</param>
    Public Property Constraints_IsDisabled(ByVal ConstraintIndex As Integer) As Boolean

        Get

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            ' False is the fallback passed to CellToBoolean, so a constraint counts as enabled
            ' unless the cell yields True.
            Return XLUtil.XLRange.CellToBoolean(m_ExcelWorksheet, _
                                                ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                                                CONSTRAINT_IS_DISABLED_COLUMN, False)

        End Get

        Set(ByVal NewValue As Boolean)

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                  ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                  CONSTRAINT_IS_DISABLED_COLUMN).Value = NewValue

        End Set

    End Property

    ''' <param name="ConstraintIndex">0 based</param>
    Public Property Constraints_UseForEfficientFrontier(ByVal ConstraintIndex As Integer) As Boolean

        Get

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            ' False is again the fallback, so a constraint takes no part in the efficient frontier
            ' unless its cell yields True.
            Return XLUtil.XLRange.CellToBoolean(m_ExcelWorksheet, ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, CONSTRAINT_USE_FOR_EFFICIENT_FRONTIER_COLUMN, False)

        End Get

        Set(ByVal NewValue As Boolean)

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            XLUtil.XLRange.Cell(m_ExcelWorksheet, ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, CONSTRAINT_USE_FOR_EFFICIENT_FRONTIER_COLUMN).Value = NewValue

        End Set

    End Property

    ''' <summary>
    ''' Reports whether the flag cell is empty at all, a state the Boolean getter cannot express.
    ''' </summary>
    Private Function Constraints_UseForEfficientFrontier_CellIsEmpty(ByVal ConstraintIndex As Integer) As Boolean

        Return XLUtil.XLRange.IsEmpty(XLUtil.XLRange.Cell(m_ExcelWorksheet, ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, CONSTRAINT_USE_FOR_EFFICIENT_FRONTIER_COLUMN))

    End Function

    ''' <param name="ConstraintIndex">0 based</param>
    Public Property Constraints_EF_SettingsHaveBeenDefined(ByVal ConstraintIndex As Integer) As Boolean

        Get
            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            ' Uses the same row with a False fallback, so an unset flag reads as settings not yet
            ' defined.
            Return XLUtil.XLRange.CellToBoolean(m_ExcelWorksheet, _
              ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
              CONSTRAINT_EF_SETTINGS_HAVE_BEEN_DEFINED, False)

        End Get

        Set(ByVal NewValue As Boolean)

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            XLUtil.XLRange.Cell(m_ExcelWorksheet, ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                  CONSTRAINT_EF_SETTINGS_HAVE_BEEN_DEFINED).Value = NewValue

        End Set

    End Property

    Public Property Constraints_EF_LocationOfConstrainingValues(ByVal ConstraintIndex As Integer) As OptimizerLocationOfEfficientFrontierConstrainingValues

        Get

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            ' The cell is read as a Double and converted to the enumeration, which rounds it to
            ' the nearest whole number before casting.
            Return CType(XLUtil.XLRange.CellToDouble(m_ExcelWorksheet, ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, CONSTRAINT_EF_LOCATION_OF_CONSTRAINING_VALUES_COLUMN, Double.NaN), OptimizerLocationOfEfficientFrontierConstrainingValues)

        End Get

        Set(ByVal NewValue As OptimizerLocationOfEfficientFrontierConstrainingValues)

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            XLUtil.XLRange.Cell(m_ExcelWorksheet, ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, CONSTRAINT_EF_LOCATION_OF_CONSTRAINING_VALUES_COLUMN).Value = NewValue

        End Set

    End Property

    ''' <summary>
    ''' Lets a caller see whether a location has been stored, since the getter returns an
    ''' enumeration value rather than a sign of emptiness.
    ''' </summary>
    Private Function Constraints_EF_LocationOfConstrainingValues_CellIsEmpty(ByVal ConstraintIndex As Integer) As Boolean

        Return XLUtil.XLRange.IsEmpty(XLUtil.XLRange.Cell(m_ExcelWorksheet, ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, CONSTRAINT_EF_LOCATION_OF_CONSTRAINING_VALUES_COLUMN))

    End Function

    Public Property Constraints_EF_MinimumConstrainingValue(ByVal ConstraintIndex As Integer) As Double

        Get

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            Return XLUtil.XLRange.CellToDouble(m_ExcelWorksheet, _
                                               ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                                               CONSTRAINT_EF_MINIMUM_CONSTRAINING_VALUE_COLUMN, Double.NaN)

        End Get

        Set(ByVal NewValue As Double)

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            ' Applies the same IsOptNumeric test that Constraints_RightValueOrRange_Set applies
            ' before it stores a number.
            If Not IsOptNumeric(NewValue) Then
                Throw New ArgumentException("NewValue")
            End If

            XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                  ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                  CONSTRAINT_EF_MINIMUM_CONSTRAINING_VALUE_COLUMN).Value = NewValue

        End Set

    End Property

    ''' <summary>
    ''' Reports whether the minimum cell is empty. The getter instead returns a Double, with NaN as
    ''' its fallback.
    ''' </summary>
    Private Function Constraints_EF_MinimumConstrainingValue_CellIsEmpty(ByVal ConstraintIndex As Integer) As Boolean

        Return XLUtil.XLRange.IsEmpty(XLUtil.XLRange.Cell(m_ExcelWorksheet, _
              ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
              CONSTRAINT_EF_MINIMUM_CONSTRAINING_VALUE_COLUMN))

    End Function

    ''' <summary>
    ''' Mirrors the minimum property against CONSTRAINT_EF_MAXIMUM_CONSTRAINING_VALUE_COLUMN, with
    ''' the same NaN fallback and IsOptNumeric check.
    ''' </summary>
    Public Property Constraints_EF_MaximumConstrainingValue(ByVal ConstraintIndex As Integer) As Double

        Get

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            Return XLUtil.XLRange.CellToDouble(m_ExcelWorksheet, _
              ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
              CONSTRAINT_EF_MAXIMUM_CONSTRAINING_VALUE_COLUMN, Double.NaN)

        End Get

        Set(ByVal NewValue As Double)

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            If Not IsOptNumeric(NewValue) Then
                Throw New ArgumentException("NewValue")
            End If

            XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                                ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                                CONSTRAINT_EF_MAXIMUM_CONSTRAINING_VALUE_COLUMN).Value = NewValue

        End Set

    End Property

    Private Function Constraints_EF_MaximumConstrainingValue_CellIsEmpty(ByVal ConstraintIndex As Integer) As Boolean
        Return XLUtil.XLRange.IsEmpty(XLUtil.XLRange.Cell(m_ExcelWorksheet, _
              ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
              CONSTRAINT_EF_MAXIMUM_CONSTRAINING_VALUE_COLUMN))
    End Function

    ''' <summary>
    ''' Calculated by Optimizer from min and max 
    ''' and can be used to make an Excel range.
    ''' </summary>
    Public Property Constraints_EF_NumberOfConstrainingValuesBetweenMinAndMax(ByVal ConstraintIndex As Integer) As Integer

        Get
            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            ' CInt rounds the stored double to a whole count. Example: 4.5 becomes 4 and 5.5
            ' becomes 6, because halves go to the even number.
            Return CInt(XLUtil.XLRange.CellToDouble(m_ExcelWorksheet, _
                  ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                  CONSTRAINT_EF_NUMBER_OF_CONSTRAINING_VALUES_BETWEEN_MIN_AND_MAX_COLUMN, _
                  Double.NaN))

        End Get

        Set(ByVal NewValue As Integer)

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                                ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                                CONSTRAINT_EF_NUMBER_OF_CONSTRAINING_VALUES_BETWEEN_MIN_AND_MAX_COLUMN).Value = NewValue

        End Set

    End Property

    Private Function Constraints_EF_NumberOfConstrainingValuesBetweenMinAndMax_CellIsEmpty(ByVal ConstraintIndex As Integer) As Boolean
        Return XLUtil.XLRange.IsEmpty(XLUtil.XLRange.Cell(m_ExcelWorksheet, _
              ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
              CONSTRAINT_EF_NUMBER_OF_CONSTRAINING_VALUES_BETWEEN_MIN_AND_MAX_COLUMN))
    End Function

    Public Property Constraints_EF_ExcelRangeWithConstrainingValues(ByVal ConstraintIndex As Integer) As Excel.Range

        Get

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            ' The cell holds the link formula written by the setter. FromUSEnglishString turns
            ' that US-syntax text back into a Range, resolved against the hidden sheet.
            Return XLUtil.XLRange.FromUSEnglishString( _
                                            CStr(XLUtil.XLRange.Cell(m_ExcelWorksheet, _
                                                                     ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                                                                     CONSTRAINT_EF_RANGE_WITH_CONSTRAINING_VALUES_COLUMN).Formula), _
                                            m_ExcelWorksheet)

        End Get

        Set(ByVal NewValue As Excel.Range)

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            ' Stored as "=" plus the external A1 address, the same form used for the right-hand
            ' side range, so the getter can parse it back.
            XLUtil.XLRange.Cell(m_ExcelWorksheet, _
              ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
              CONSTRAINT_EF_RANGE_WITH_CONSTRAINING_VALUES_COLUMN).Formula = _
                  String.Concat(CStr("="), _
                            NewValue.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, External:=True))
        End Set

    End Property

    ''' <summary>
    ''' Both accessors address column 73 by its literal number, so the getter and setter must change
    ''' together if the sheet layout moves.
    ''' </summary>
    Public Property Constraints_EF_NumberOfConstrainingValuesListed(ByVal ConstraintIndex As Integer) As Integer

        Get

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            ' CInt rounds the stored double to a whole count before it is returned.
            Return CInt(XLUtil.XLRange.CellToDouble(m_ExcelWorksheet, _
                                                    ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
                                                    73, _
                                                    Double.NaN))

        End Get

        Set(ByVal NewValue As Integer)

            If ConstraintIndex > Me.Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If

            XLUtil.XLRange.Cell(m_ExcelWorksheet, _
              ConstraintIndex + ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, _
              73).Value = NewValue

        End Set

    End Property

#End Region

#End Region

#End Region

#End Region

#End Region

End Class
