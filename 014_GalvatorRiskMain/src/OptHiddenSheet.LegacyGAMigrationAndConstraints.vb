' Keeps per-chromosome legacy copies of the GA mutation rate and operator selections matched to
' the shared engine settings, and exposes each optimizer constraint as typed properties over one
' row of the hidden worksheet. Each chromosome's legacy data starts at row
' m_ChromosomeStartingRows(ChromIndex - 1): column 2 of that row holds the mutation rate, and the
' selected operator names fill column 1 of the rows below it, with their count kept in
' Chromosomes_NumOperators. The two migration entry points compare every chromosome against the
' shared setting and, on the first mismatch, overwrite all chromosomes; they swallow exceptions.
' Constraint N lives in row ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + N, one column per field,
' and most accessors reject an index above Constraints_Count.
Option Strict On
Option Explicit On
Option Infer Off

#Region "Imports statements"

Imports Microsoft.Office.Interop.Excel

Imports System.Runtime.InteropServices

Imports Galvator.DT.Core
Imports Galvator.DT.Core.ListUtil
Imports Galvator.DT.Core.Message
Imports Galvator.DT.Core.MiscUtil
Imports Galvator.DT.XLUtil
Imports Galvator.DT.XLUtil.XLRange
Imports Galvator.DT.XLUtil.XLApplication
Imports Galvator.DT.XLUtil.FormulaUtil

#End Region ' Imports statements

Partial Public Class OptHiddenSheet

#Region "Private utility cell names and constants"

#End Region ' Private utility cell names and constants

#Region "Chromosomes variables"

#End Region ' Chromosomes variables

#Region "Constraint variables"

#End Region ' Constraint variables

#Region "GA mutation rate migration helpers for briefly reverted mutation rate implementation (V6.0.*)"

    ''' <summary>
    ''' ChromIndex is 1-based against a 0-based start-row array and is not validated here, so a bad
    ''' index fails on the array access. Writing -1.0 into column 2 is how this code selects
    ''' automatic mode for the legacy rate.
    ''' </summary>
    Public Sub Chromosomes_MutationRateSelectAutoLegacy(ByVal ChromIndex As Integer)

        XLRange.Cell(
                    m_ExcelWorksheet,
                    m_ChromosomeStartingRows(ChromIndex - 1),
                    2
                ).Value = -1.0

    End Sub

    ''' <summary>
    ''' True only when the shared cell is filled, both sides agree on auto versus manual, and, if
    ''' both are manual, the rates are equal. ValidateChromIndex runs outside the Try, so a bad
    ''' index still throws.
    ''' </summary>
    Public ReadOnly Property Chromosomes_MutationRate_LegacyEqualsShared(ByVal ChromIndex As Integer) _
                                                            As Boolean
        Get
            ValidateChromIndex(ChromIndex)
            ' Starts True, so an exception raised before any branch assigns b makes the chromosome
            ' count as already in sync, and it is not migrated.
            Dim b As Boolean = True
            ' To be most usable as a backward compatibility catch-all, this routine does NOT throw exceptions
            Try
                If Engine_GAMutationRate_CellIsEmpty() Then
                    ' An empty shared cell always counts as a mismatch, which triggers a copy for
                    ' every chromosome.
                    b = False
                ElseIf Chromosomes_MutationRateIsAutoLegacy(ChromIndex) _
                        <> Engine_GAMutationRateIsAuto() Then
                    ' Auto on one side and manual on the other is a mismatch.
                    b = False
                ElseIf Engine_GAMutationRateIsAuto() Then
                    ' When both sides are auto, the stored numbers do not matter.
                    b = True
                Else
                    ' Both sides are manual, so this is an exact Double comparison; for example,
                    ' 0.05 against 0.0500001 counts as different.
                    b = (Chromosomes_MutationRateLegacy(ChromIndex) = Engine_GAMutationRate)
                End If

            Catch ex As Exception

            End Try
            Return b
        End Get
    End Property

    ''' <summary>
    ''' Auto mode is copied as the -1.0 marker through Chromosomes_MutationRateSelectAutoLegacy;
    ''' otherwise the numeric shared rate is written. Errors inside the Try are dropped, so the
    ''' caller cannot tell whether the write happened.
    ''' </summary>
    Public Sub Chromosomes_MutationRate_CopySharedToLegacy(ByVal ChromIndex As Integer)
        ValidateChromIndex(ChromIndex)
        ' To be most usable as a backward compatibility catch-all, this routine does NOT throw exceptions
        Try
            If Engine_GAMutationRateIsAuto() Then
                Chromosomes_MutationRateSelectAutoLegacy(ChromIndex)
            Else
                Chromosomes_MutationRateLegacy(ChromIndex) = Engine_GAMutationRate
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' All or nothing: scanning stops at the first chromosome that differs, and then every
    ''' chromosome is rewritten. For example, with 3 chromosomes where only #2 differs, all three
    ''' get the shared rate. With zero chromosomes nothing is read.
    ''' </summary>
    Public Sub GAReplicateSharedMutationRateForPreV6UsersIfDifferent()

        If Chromosomes_Count < 1 Then
            Return
        End If

        Dim ChromIndex As Integer

        ' Defaults to False; it is set only when a mismatch is found.
        Dim CopyAllConstraintRangesLegacy As Boolean

        ' To be most usable as a backward compatibility catch-all, this routine does NOT throw exceptions
        Try
            For ChromIndex = 1 To Chromosomes_Count
                If Not Chromosomes_MutationRate_LegacyEqualsShared(ChromIndex) Then
                    CopyAllConstraintRangesLegacy = True
                    Exit For
                End If
            Next

            ' The copy pass runs only after the full scan, so chromosomes that already match are
            ' rewritten with the same values.
            If CopyAllConstraintRangesLegacy Then
                For ChromIndex = 1 To Chromosomes_Count
                    Chromosomes_MutationRate_CopySharedToLegacy(ChromIndex)
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region ' GA mutation rate migration helpers for briefly reverted mutation rate implementation (V6.0.*)

#Region "GA operator selections migration helpers for briefly reverted mutation rate implementation (V6.0.*)"


    ''' <summary>
    ''' Reads the first Chromosomes_NumOperators rows below the chromosome's start row in column 1
    ''' into a dictionary whose key and value are both the cell text. An empty cell within that
    ''' count throws InvalidOperationException. A repeated name throws from Dictionary.Add. Keys use
    ''' the default case-sensitive string comparer.
    ''' </summary>
    Private Function Chromosomes_SelectedOperatorNamesLegacy(ByVal ChromIndex As Integer) _
                    As Dictionary(Of String, String)
        ValidateChromIndex(ChromIndex)
        Dim ChromOperatorNames As Dictionary(Of String, String) = _
                        New Dictionary(Of String, String)
        Dim PopIndex As Integer

        Dim NumOperStringRows As Integer = Chromosomes_NumOperators(ChromIndex)

        ' A zero count returns an empty dictionary without touching any cells.
        If NumOperStringRows = 0 Then
            Return ChromOperatorNames
        End If

        Dim OperString As String = ""
        For PopIndex = 1 To NumOperStringRows
            OperString = CellToString( _
                                Cell( _
                                    m_ExcelWorksheet, _
                                    m_ChromosomeStartingRows(ChromIndex - 1) + PopIndex, 1), "", False)
            If OperString = "" Then
                Throw New InvalidOperationException("p_OperString is empty")
            End If
            ' Names are stored exactly as read from the cell, so later rewrites keep their
            ' original case.
            ChromOperatorNames.Add(OperString, OperString)
        Next

        Return ChromOperatorNames
    End Function

    ''' <summary>
    ''' The operator is turned into its English name and looked up as a key in the names read from
    ''' the sheet, so it rests on the same row count and the same empty-cell rule.
    ''' </summary>
    Public Function Chromosomes_OperatorIsSelectedLegacy( _
                    ByVal ChromIndex As Integer, ByVal p_Operator As OptimizerOperator) As Boolean
        ValidateChromIndex(ChromIndex)
        Dim OperStrings As Dictionary(Of String, String) = Chromosomes_SelectedOperatorNamesLegacy(ChromIndex)
        Dim OperString As String = OptUtilsGeneral.OperatorToEnglishString(p_Operator)

        Return OperStrings.ContainsKey(OperString)
    End Function

    ''' <summary>
    ''' Appends the operator's name, upper-cased, in the row just after the last used one, then
    ''' bumps the count. Selecting an operator that is already present changes nothing.
    ''' </summary>
    Public Sub Chromosomes_OperatorSelectLegacy(ByVal ChromIndex As Integer, ByVal p_Operator As OptimizerOperator)
        ValidateChromIndex(ChromIndex)
        ' Does nothing if p_Operator is already selected
        If Chromosomes_OperatorIsSelectedLegacy(ChromIndex, p_Operator) Then
            Return
        End If

        Dim NumFuncStringRows As Integer = Chromosomes_NumOperators(ChromIndex)

        ' The area is grown first when its rows cannot hold another entry. For example, with 3
        ' names and 4 worksheet rows, 4 <= 4, so a row segment is added before writing at start
        ' row + 4.
        If Chromosomes_NumWorksheetRows(ChromIndex) <= NumFuncStringRows + 1 Then
            Chromosomes_AddRowSegmentToChromosomeArea(ChromIndex)
        End If
        Cell( _
            m_ExcelWorksheet, _
            m_ChromosomeStartingRows(ChromIndex - 1) + NumFuncStringRows + 1, 1).Value = _
                            OptUtilsGeneral.OperatorToEnglishString(p_Operator).ToUpperInvariant()
        ' The count must be updated after the write, because
        ' Chromosomes_SelectedOperatorNamesLegacy reads exactly this many rows.
        Chromosomes_NumOperators(ChromIndex) = NumFuncStringRows + 1
    End Sub

    ''' <summary>
    ''' Removes the operator's name, rewrites the remaining names packed from the first row below
    ''' the start row, blanks the row that held the old last entry, may shrink the area, and
    ''' decrements the count. If the operator is not present, nothing changes. For example, with A,
    ''' B, C selected, deselecting B writes A and C into rows +1 and +2, blanks row +3, and sets the
    ''' count to 2.
    ''' </summary>
    Public Sub Chromosomes_OperatorDeselectLegacy(ByVal ChromIndex As Integer, ByVal p_Operator As OptimizerOperator)

        ValidateChromIndex(ChromIndex)
        Dim NumFuncStringRows As Integer = Chromosomes_NumOperators(ChromIndex)
        Dim LegacyFuncStrings As Dictionary(Of String, String) = _
                        Chromosomes_SelectedOperatorNamesLegacy(ChromIndex)
        Dim OperString As String = OptUtilsGeneral.OperatorToEnglishString(p_Operator)
        Dim PopIndex As Integer

        If LegacyFuncStrings.ContainsKey(OperString) Then
            LegacyFuncStrings.Remove(OperString)

            ' Rewrites the list of selected functions
            For Each kvp As KeyValuePair(Of String, String) In LegacyFuncStrings
                ' PopIndex starts at 0, so the first remaining name goes into start row + 1.
                PopIndex = PopIndex + 1
                Cell( _
                    m_ExcelWorksheet, _
                    m_ChromosomeStartingRows(ChromIndex - 1) + PopIndex, 1).Value = kvp.Key

            Next

            ' Wipes out the last row
            PopIndex = PopIndex + 1
            ' After the loop PopIndex equals the old count, so this clears the old last row and
            ' leaves no stale name beyond the new count.
            Cell( _
                m_ExcelWorksheet, _
                m_ChromosomeStartingRows(ChromIndex - 1) + PopIndex, 1).Value = ""

            ' A row segment is removed only when Chromosomes_NumRanges is below the old operator
            ' count plus one. For example, with 3 operators and 2 ranges a segment is deleted;
            ' with 4 ranges it is kept.
            If Chromosomes_NumRanges(ChromIndex) < NumFuncStringRows + 1 Then
                Chromosomes_DeleteRowSegmentFromChromosomeArea(ChromIndex)
            End If
            Chromosomes_NumOperators(ChromIndex) = NumFuncStringRows - 1

        End If

    End Sub

    ''' <summary>
    ''' Reports whether the chromosome's legacy operator list matches the shared selection. An
    ''' exception leaves Result at True, so the chromosome counts as matching and is skipped by the
    ''' migration.
    ''' </summary>
    Public Function Chromosomes_OperatorSelections_LegacySameAsShared(ByVal ChromIndex As Integer) As Boolean
        ValidateChromIndex(ChromIndex)
        Dim OperatorIndex As Integer
        Dim Result As Boolean = True
        ' To be most usable as a backward compatibility catch-all, this routine does NOT throw exceptions
        Try
            If Engine_GAOperators_CellIsEmpty() Then
                ' An empty shared operator cell matches only a chromosome that has no legacy
                ' operators.
                Result = (Chromosomes_NumOperators(ChromIndex) = 0)
            Else
                ' Operators are compared through their enum values 1 to 11, cast to
                ' OptimizerOperator, and the method returns at the first one whose selection state
                ' differs.
                For OperatorIndex = 1 To 11
                    If Chromosomes_OperatorIsSelectedLegacy(ChromIndex, CType(OperatorIndex, OptimizerOperator)) _
                        <> Engine_GAOperatorIsSelected(CType(OperatorIndex, OptimizerOperator)) Then
                        Return False
                    End If
                Next
            End If

        Catch ex As Exception

        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Builds the legacy list from the shared selection. Select and deselect both do nothing when
    ''' the list already has the wanted state, so running this twice is harmless. An exception
    ''' partway through leaves only some operators updated.
    ''' </summary>
    Private Sub Chromosomes_OperatorSelections_CopySharedToLegacy(ByVal ChromIndex As Integer)

        ValidateChromIndex(ChromIndex)
        ' To be most usable as a backward compatibility catch-all, this routine does NOT throw exceptions
        Try
            Dim OperatorIndex As Integer
            ' Select all mandatory operators
            For OperatorIndex = 1 To 4
                Chromosomes_OperatorSelectLegacy(ChromIndex, CType(OperatorIndex, OptimizerOperator))
            Next

            ' Operators 5 to 11 follow the shared setting, being added or removed one at a time,
            ' and each change may resize the chromosome area.
            For OperatorIndex = 5 To 11
                If Engine_GAOperatorIsSelected(CType(OperatorIndex, OptimizerOperator)) Then
                    Chromosomes_OperatorSelectLegacy(ChromIndex, CType(OperatorIndex, OptimizerOperator))
                Else
                    Chromosomes_OperatorDeselectLegacy(ChromIndex, CType(OperatorIndex, OptimizerOperator))
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Uses the same scan-then-rewrite-all pattern as the mutation-rate migration: the first
    ''' chromosome whose operator list differs makes every chromosome be rebuilt from the shared
    ''' selection.
    ''' </summary>
    Public Sub GAReplicateSharedOperatorSelectionsForPreV6UsersIfDifferent()

        If Chromosomes_Count < 1 Then
            Return
        End If

        Dim ChromIndex As Integer

        Dim CopyAllRangesLegacy As Boolean

        ' To be most usable as a backward compatibility catch-all, this routine does NOT throw exceptions
        Try
            For ChromIndex = 1 To Chromosomes_Count
                If Not Chromosomes_OperatorSelections_LegacySameAsShared(ChromIndex) Then
                    CopyAllRangesLegacy = True
                    Exit For
                End If
            Next

            If CopyAllRangesLegacy Then
                For ChromIndex = 1 To Chromosomes_Count
                    Chromosomes_OperatorSelections_CopySharedToLegacy(ChromIndex)
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region   ' GA operator selections migration helpers for briefly reverted mutation rate implementation (V6.0.*)

#Region "Constraint properties"

    ''' <summary>
    ''' Read from a single utility cell. An empty or non-numeric cell yields NaN, and CInt on NaN
    ''' throws, so callers of the index checks below see that exception. CInt rounds to the nearest
    ''' even, for example 2.5 becomes 2.
    ''' </summary>
    Public Property Constraints_Count() As Integer
        Get
            Return CInt(CellToDouble(m_ExcelWorksheet.Range(UTILITY_NUM_CONSTRAINTS_CELL), Double.NaN))
        End Get
        Set(ByVal NewValue As Integer)
            m_ExcelWorksheet.Range(UTILITY_NUM_CONSTRAINTS_CELL).Value = NewValue
        End Set
    End Property

    ''' <summary>
    ''' Constraint N uses row ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + N. Only the upper bound of
    ''' the index is checked, so zero or a negative index reaches rows above the first constraint.
    ''' </summary>
    Public Property Constraints_Type(ByVal ConstraintIndex As Integer) As Galvator.Risk.Main.OptimizerConstraintType
        Get
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            Try
                Return CType( _
                    CInt( _
                        CellToDouble( _
                            m_ExcelWorksheet, _
                            ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                            CONSTRAINT_TYPE_COLUMN, _
                            Double.NaN)), Galvator.Risk.Main.OptimizerConstraintType)
            Catch ex As Exception          ' Catches if constraints not defined
                ' Any failure, such as an empty cell giving NaN that CInt rejects, falls back to
                ' Hard instead of throwing.
                Return Galvator.Risk.Main.OptimizerConstraintType.Hard
            End Try
        End Get
        Set(ByVal NewValue As Galvator.Risk.Main.OptimizerConstraintType)
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            Cell( _
                m_ExcelWorksheet, _
                ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                CONSTRAINT_TYPE_COLUMN).Value = NewValue
        End Set
    End Property

    ''' <summary>
    ''' Stored as the enum's integer value. Reading goes through Double and CInt, as for the
    ''' constraint type.
    ''' </summary>
    Public Property Constraints_EntryMode(ByVal ConstraintIndex As Integer) As Galvator.Risk.Main.OptimizerConstraintEntryMode
        Get
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            Try
                Return CType( _
                    CInt( _
                        CellToDouble( _
                            m_ExcelWorksheet, _
                            ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                            CONSTRAINT_ENTRY_MODE_COLUMN, _
                            Double.NaN)), Galvator.Risk.Main.OptimizerConstraintEntryMode)
            Catch ex As Exception          ' Catches if constraints not defined
                ' Read failures fall back to Simple.
                Return Galvator.Risk.Main.OptimizerConstraintEntryMode.Simple
            End Try
        End Get
        Set(ByVal NewValue As Galvator.Risk.Main.OptimizerConstraintEntryMode)
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            Cell( _
                m_ExcelWorksheet, _
                ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                CONSTRAINT_ENTRY_MODE_COLUMN).Value = NewValue
        End Set
    End Property

    ''' <remarks>
    ''' Underlying cell always contains an Excel formula with references in us_english
    ''' </remarks>
    Public Property Constraints_FormulaUS(ByVal ConstraintIndex As Integer) As String
        Get
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            ' Range.Formula returns the formula in US-English A1 form whatever the Excel locale
            ' is.
            Return CStr(Cell( _
                    m_ExcelWorksheet, _
                    ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                    CONSTRAINT_FORMULA_COLUMN).Formula)
        End Get
        Set(ByVal NewValue As String)
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            ' Alerts are turned off so that Excel shows no dialog while the formula is assigned.
            ' The previous setting is saved and restored in Finally, even when the assignment
            ' throws.
            Dim Displays As Boolean = m_Context.ExcelApplication.DisplayAlerts
            m_Context.ExcelApplication.DisplayAlerts = False
            Try
                Cell( _
                    m_ExcelWorksheet, _
                    ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                    CONSTRAINT_FORMULA_COLUMN).Formula = NewValue
            Finally
                m_Context.ExcelApplication.DisplayAlerts = Displays
            End Try
        End Set
    End Property

    ''' <remarks>
    ''' Underlying cell always contains an Excel formula with references in current locale
    ''' </remarks>
    Public ReadOnly Property Constraints_FormulaLocal(ByVal ConstraintIndex As Integer) As String
        Get
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            ' Same cell as Constraints_FormulaUS, but FormulaLocal returns the text in the user's
            ' locale, for example with a different list separator.
            Return CStr(Cell( _
                    m_ExcelWorksheet, _
                    ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                    CONSTRAINT_FORMULA_COLUMN).FormulaLocal)
        End Get
    End Property

    Public ReadOnly Property Constraints_FormulaHasMissingReference(ByVal ConstraintIndex As Integer) As Boolean
        Get
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            Try
                ' True only when the formula cell currently evaluates to #REF!, which is what a
                ' deleted referenced cell produces. Any error while reading gives False.
                Return IsExcelErrorValue(Cell( _
                                            m_ExcelWorksheet, _
                                            ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                                            CONSTRAINT_FORMULA_COLUMN).Value, _
                                        ExcelError.xlErrRef)
            Catch
                Return False
            End Try
        End Get
    End Property

    Public ReadOnly Property Constraints_FormulaCell(ByVal ConstraintIndex As Integer) As Microsoft.Office.Interop.Excel.Range
        Get
            ' Unlike the other accessors there is no index check, so any index returns a cell,
            ' including one beyond Constraints_Count.
            Return Cell( _
                    m_ExcelWorksheet, _
                    ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                    CONSTRAINT_FORMULA_COLUMN)
        End Get
    End Property

    Public Property Constraints_Description(ByVal ConstraintIndex As Integer) As String
        Get
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            ' An empty description reads as "".
            Return CellToString( _
                    m_ExcelWorksheet, _
                    ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                    CONSTRAINT_DESCRIPTION_COLUMN, _
                    "")
        End Get
        Set(ByVal NewValue As String)
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            Cell( _
                m_ExcelWorksheet, _
                ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                CONSTRAINT_DESCRIPTION_COLUMN).Value = NewValue
        End Set
    End Property

    ''' <summary>
    ''' Stores the left-hand side either as a formula referencing a range or as a plain number. A
    ''' Range must belong to the model workbook, compared by workbook Name, and must have a single
    ''' area. A non-range must be numeric and lie strictly between the VB6 infinities.
    ''' </summary>
    Public Sub Constraints_LeftValueOrRange_Set(ByVal ConstraintIndex As Integer, ByVal NewValue As Object)
        If ConstraintIndex > Constraints_Count Then
            Throw New ArgumentException("ConstraintIndex")
        End If
        Dim iRow As Integer = ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex
        If TypeOf NewValue Is Microsoft.Office.Interop.Excel.Range Then 'range
            If ParentWorkbook(CType(NewValue, Microsoft.Office.Interop.Excel.Range)).Name _
                                <> CType(m_ExcelWorksheet.Parent, Workbook).Name Then
                Throw New ArgumentException("Range must be in model workbook.")
            End If
            If CType(NewValue, Microsoft.Office.Interop.Excel.Range).Areas.Count > 1 Then
                Throw New ArgumentException("Range must not be disjoint.")
            End If
            ' AddressLocal with RowAbsolute and ColumnAbsolute left at their default of True and
            ' External set to True gives an absolute address that includes the workbook and sheet
            ' names, so the stored formula points back at exactly that block.
            Cell( _
                m_ExcelWorksheet, _
                iRow, _
                CONSTRAINT_LEFT_VAL_OR_RANGE_COLUMN).Formula = "=" & CType(NewValue, Microsoft.Office.Interop.Excel.Range).AddressLocal(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True)
        ElseIf Not OptUtilsGeneral.IsOptNumeric(NewValue) Then
            Throw New InvalidOperationException("NewValue not range or numeric")
        ElseIf Not (CDbl(NewValue) > DoubleUtil.VB6NegativeInfinity And CDbl(NewValue) < DoubleUtil.VB6PositiveInfinity) Then
            Throw New ArgumentOutOfRangeException("LeftValue out of range")
        Else 'value
            Cell(m_ExcelWorksheet, iRow, CONSTRAINT_LEFT_VAL_OR_RANGE_COLUMN).Value = NewValue
        End If
    End Sub

    ''' <param name="ConstraintIndex">1-based</param>
    ''' <returns>value or <see cref="Double.NaN"/> if range</returns>
    Public Function Constraints_LeftValue_Get(ByVal ConstraintIndex As Integer) As Double
        If ConstraintIndex > Constraints_Count Then
            Throw New ArgumentException("ConstraintIndex")
        End If
        Dim iRow As Integer = ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex
        Dim c As Microsoft.Office.Interop.Excel.Range = Cell(m_ExcelWorksheet, iRow, CONSTRAINT_LEFT_VAL_OR_RANGE_COLUMN)
        ' A formula in the cell means a range was stored, so NaN is returned. A constant is
        ' returned as a Double, and an empty or non-numeric cell also gives NaN.
        If CellContainsFormula(c) Then
            Return Double.NaN
        Else
            Return CellToDouble(c, Double.NaN)
        End If
    End Function

    ''' <param name="ConstraintIndex">1-based</param>
    ''' <returns>range or Nothing if value</returns>
    Public Function Constraints_LeftRange_Get(ByVal ConstraintIndex As Integer) As Microsoft.Office.Interop.Excel.Range
        If ConstraintIndex > Constraints_Count Then
            Throw New ArgumentException("ConstraintIndex")
        End If
        Dim iRow As Integer = ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex
        Dim c As Microsoft.Office.Interop.Excel.Range = Cell(m_ExcelWorksheet, iRow, CONSTRAINT_LEFT_VAL_OR_RANGE_COLUMN)
        If CellContainsFormula(c) Then
            ' The stored formula is parsed back into a Range on this sheet's workbook. A plain
            ' value gives Nothing, so the value and range getters split the cases between them.
            Return FromUSEnglishString(CStr(c.Formula), m_ExcelWorksheet)
        Else
            Return Nothing
        End If
    End Function

    Friend Function Constraints_LeftRange_GotDeleted(ByVal ConstraintIndex As Integer) As Boolean
        If ConstraintIndex > Constraints_Count Then
            Throw New ArgumentException("ConstraintIndex")
        End If
        ' Set after the index check, so a bad index still throws ArgumentException. Any later
        ' error jumps to ReturnFalse and the function returns its default of False.
        On Error GoTo ReturnFalse
        Dim iRow As Integer = ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex
        ' True when the left-hand reference formula evaluates to #REF!, which means the referenced
        ' cells were deleted. A stored number is never an error value and gives False.
        Constraints_LeftRange_GotDeleted = IsExcelErrorValue( _
                                                          Cell(m_ExcelWorksheet, iRow, CONSTRAINT_LEFT_VAL_OR_RANGE_COLUMN).Value, _
                                                          ExcelError.xlErrRef)
ReturnFalse:
    End Function

    Public Property Constraints_LeftOperator(ByVal ConstraintIndex As Integer) As OptimizerConstraintOperator
        Get
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            ' Unlike the type and entry-mode getters there is no fallback, so an empty or
            ' non-numeric cell makes CInt throw.
            Return CType( _
                    CInt( _
                        CellToDouble( _
                            m_ExcelWorksheet, _
                            ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                            CONSTRAINT_LEFT_OPER_COLUMN, _
                            Double.NaN)), OptimizerConstraintOperator)
        End Get
        Set(ByVal NewValue As OptimizerConstraintOperator)
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            Cell( _
                m_ExcelWorksheet, _
                ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                CONSTRAINT_LEFT_OPER_COLUMN).Value = NewValue
        End Set
    End Property

    ''' <remarks>
    ''' Underlying cell always contains an Excel formula
    ''' </remarks>
    Public Property Constraints_ConstrainedRange(ByVal ConstraintIndex As Integer) As Microsoft.Office.Interop.Excel.Range
        Get
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            ' The cell always holds a "=" reference formula, which FromUSEnglishString turns back
            ' into a Range.
            Return FromUSEnglishString( _
                CStr(Cell( _
                        m_ExcelWorksheet.Cells, _
                        ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                        CONSTRAINT_CONSTRAINED_CELLS_COLUMN).Formula), _
                m_ExcelWorksheet)
        End Get
        Set(ByVal NewValue As Microsoft.Office.Interop.Excel.Range)
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            ' Written in the same absolute, external A1 form as a left-hand range, but without the
            ' workbook and single-area checks.
            Cell( _
                m_ExcelWorksheet.Cells, _
                ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                CONSTRAINT_CONSTRAINED_CELLS_COLUMN).Formula = "=" & _
                    NewValue.AddressLocal( _
                                    , , _
                                    Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True)
        End Set
    End Property

    Public ReadOnly Property Constraints_ConstrainedRange_GotDeleted(ByVal ConstraintIndex As Integer) As Boolean
        Get
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            Try
                ' Detects a deleted constrained range through a #REF! result. Any error reading
                ' the cell gives False.
                Return IsExcelErrorValue( _
                                        Cell(m_ExcelWorksheet, _
                                             ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                                             CONSTRAINT_CONSTRAINED_CELLS_COLUMN).Value, _
                                        ExcelError.xlErrRef)
            Catch
                Return False
            End Try
        End Get
    End Property

    Public Property Constraints_RightOperator(ByVal ConstraintIndex As Integer) As OptimizerConstraintOperator
        Get
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            ' Read without a fallback, so an empty or non-numeric cell throws from CInt.
            Return CType( _
                    CInt( _
                        CellToDouble( _
                            m_ExcelWorksheet, _
                            ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                            CONSTRAINT_RIGHT_OPER_COLUMN, _
                            Double.NaN)), OptimizerConstraintOperator)
        End Get
        Set(ByVal NewValue As OptimizerConstraintOperator)
            If ConstraintIndex > Constraints_Count Then
                Throw New ArgumentException("ConstraintIndex")
            End If
            ' Stored as the enum's integer value and read back through Double and CInt.
            Cell( _
                m_ExcelWorksheet, _
                ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, _
                CONSTRAINT_RIGHT_OPER_COLUMN).Value = NewValue
        End Set
    End Property

#End Region ' Constraint properties

End Class
