' Stores and edits each chromosome's adjustable ranges on the hidden worksheet. A chromosome owns
' a block of rows that starts at m_ChromosomeStartingRows(ChromIndex - 1), and its Nth range lives
' on the Nth row of that block. Adding a range may first insert a 30-column row segment after the
' block and push the starting rows of later chromosomes down by one. Deleting a range shifts
' columns 8 to 20 of the block up and may remove a row segment again. Each range row holds the
' adjustable cells reference in column 8, the lower bound in column 9, and the upper bound, flags,
' step size and disabled marker in the columns named by the ADJ_RANGE_ constants. The first row of
' each block also carries legacy per-group mutation (column 2) and crossover (column 3) rates,
' which the GA replication methods align with the shared engine rate.
Imports Optquest

Imports system.Runtime.InteropServices
Imports System.ComponentModel

Imports Microsoft.Office.Interop

Imports Galvator
Imports Galvator.DT.ParseExcelFormula

Imports Galvator.DT.Core

Imports Galvator.DT.XLUtil

'=======================================================================
'==  CLASS:      OptHiddenSheet
'==  PURPOSE:    Contains our "Hidden Sheet Interface" to the external
'==              Excel file.
'==
'==              The "Hidden Sheet Interface" is how we interact with
'==              our external Excel file, and it is implemented as a
'==              set of public properties and procedures that manage all
'==              the details of the Excel interaction.  All details
'==              of the Excel file are hidden inside this class.
'=======================================================================
Partial Public Class OptHiddenSheet

    'Note that the first row on the worksheet has an index of 1, not 0. A
    'worksheet can have at most 1048576 rows (index span is 1 to 1048576).




    Private Sub Chromosomes_AddRowSegmentToChromosomeArea(ByVal ChromIndex As Integer)
        ' Grows a chromosome's block by one row so another range fits, keeping the blocks of later
        ' chromosomes aligned with their stored starting rows.
        ValidateChromIndex(ChromIndex)
        Dim ChromEndRow, InsertRowSegmentAtRow As Integer

        ChromEndRow = m_ChromosomeStartingRows(ChromIndex - 1)

        ' Start row plus worksheet row count is the first row after the block. A block starting at
        ' row 10 with 3 worksheet rows covers rows 10 to 12, so the segment goes in at row 13.
        ChromEndRow = ChromEndRow + Chromosomes_NumWorksheetRows(ChromIndex)

        InsertRowSegmentAtRow = ChromEndRow

        ' Only columns 1 to 30 shift down, so cells further right stay put. The insert pushes the
        ' next chromosome's block down one row; the starting-row update that follows records that
        ' move, and it is skipped for the last chromosome because nothing lies after it.
        m_ExcelWorksheet.Range(XLRange.Cell(m_ExcelWorksheet, InsertRowSegmentAtRow, 1), XLRange.Cell(m_ExcelWorksheet, InsertRowSegmentAtRow, 30)).Insert(Shift:=Excel.XlInsertShiftDirection.xlShiftDown)

        '*** Add 1 to the starting points for all the chromosomes after this one, cell ***
        If ChromIndex < Chromosomes_Count Then Chromosome_AddToStartingRows(ChromIndex + 1, 1)
    End Sub


    ''' <summary>
    ''' Shrinks a chromosome's block by removing its last row, the reverse of
    ''' Chromosomes_AddRowSegmentToChromosomeArea.
    ''' </summary>
    Private Sub Chromosomes_DeleteRowSegmentFromChromosomeArea(ByVal ChromIndex As Integer)
        ValidateChromIndex(ChromIndex)
        Dim DeleteRowSegmentAtRow As Integer

        ' This is the block's last row: a start of 10 with 4 worksheet rows gives row 13.
        DeleteRowSegmentAtRow = m_ChromosomeStartingRows(ChromIndex - 1) + Chromosomes_NumWorksheetRows(ChromIndex) - 1

        With m_ExcelWorksheet
            .Range(XLRange.Cell(m_ExcelWorksheet, DeleteRowSegmentAtRow, 1), XLRange.Cell(m_ExcelWorksheet, DeleteRowSegmentAtRow, 30)).Delete(Shift:=Excel.XlDeleteShiftDirection.xlShiftUp)
        End With

        ' Later chromosomes move up one row to follow the xlShiftUp. The last chromosome is
        ' skipped because Chromosome_SubtractFromStartingRows rejects an index past
        ' Chromosomes_Count.
        If ChromIndex < Chromosomes_Count Then Chromosome_SubtractFromStartingRows(ChromIndex + 1, 1)
    End Sub


    ''' <summary>
    ''' Adds ValueToAdd to the stored starting row of every chromosome from ChromosomeStartIndex
    ''' through the last one. Inserts and deletes only ever move the blocks after the one being
    ''' changed, which is why index 1 is refused.
    ''' </summary>
    Private Sub Chromosome_AddToStartingRows(ByVal ChromosomeStartIndex As Integer, ByVal ValueToAdd As Integer)
        If ChromosomeStartIndex < 2 Then Throw New ArgumentException("ChromosomeStartIndex must be >=2")
        If ChromosomeStartIndex > Chromosomes_Count Then Throw New InvalidOperationException("ChromosomeStartIndex too big")


        ' m_ChromosomeStartingRows is zero-based while chromosome indices start at 1, hence I - 1.
        For I As Integer = ChromosomeStartIndex To Chromosomes_Count
            m_ChromosomeStartingRows(I - 1) = m_ChromosomeStartingRows(I - 1) + ValueToAdd
        Next I
    End Sub


    ''' <summary>
    ''' Mirror of Chromosome_AddToStartingRows that subtracts, with the same index bounds and
    ''' exceptions.
    ''' </summary>
    Private Sub Chromosome_SubtractFromStartingRows(ByVal ChromosomeStartIndex As Integer, ByVal ValueToSubtract As Integer)
        If ChromosomeStartIndex < 2 Then Throw New ArgumentException("ChromosomeStartIndex must be >=2")
        If ChromosomeStartIndex > Chromosomes_Count Then Throw New InvalidOperationException("ChromosomeStartIndex too big")


        For I As Integer = ChromosomeStartIndex To Chromosomes_Count
            m_ChromosomeStartingRows(I - 1) -= ValueToSubtract
        Next I
    End Sub


    ''' <summary>
    ''' Maps a 1-based range index to its worksheet row with no validation of its own: a block
    ''' starting at row 10 puts range 3 on row 12. Public callers validate the indices before
    ''' calling it.
    ''' </summary>
    Private Function AdjustableRange_RowIndex(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer) As Integer
        Return m_ChromosomeStartingRows(ChromIndex - 1) + RangeIndex - 1
    End Function


    '------------------------------------------------------------------------
    'Logical Properties, Shared between Optimization Engines.
    '------------------------------------------------------------------------
    Public Sub AdjustableRange_Add(ByVal ChromIndex As Integer, _
                                   ByVal p_BudgetOrRecipe As Boolean, _
                                   ByVal p_AdjustableCells As Excel.Range, _
                                   ByVal p_MinValueOrRange As Object, _
                                   ByVal p_MaxValueOrRange As Object, _
                                   Optional ByVal p_IsInteger As Boolean = False, _
                                   Optional ByVal p_ExcludeMinValue As Boolean = False, _
                                   Optional ByVal p_ExcludeMaxValue As Boolean = False, _
                                   Optional ByVal p_DiscreteStepSize As Double = 0.0#)

        'Write new cells to hidden worksheet.


        Dim NewAdjRangeIndex As Integer


        ' Throws before anything is written if the chromosome index is out of range.
        ValidateChromIndex(ChromIndex)

        'The parameters table in the hidden sheet will occupy more rows if there are many optimization variables within
        'a chromosome (group). These extended row segments is compensated below to ensure the groups beyond this one are
        'represented correctly. See key internal data that will change below:
        ' me.m_ChromosomeStartingRows(ChromNum-1) as Integer() 
        'Will be used to shift starting rows after this.

        If Chromosomes_NumWorksheetRows(ChromIndex) < Chromosomes_NumRanges(ChromIndex) + 1 Then Chromosomes_AddRowSegmentToChromosomeArea(ChromIndex)

        ' The count is raised only after any row insert. The check above therefore compares the
        ' current worksheet rows against the count needed once the new range exists: 3 rows
        ' holding 3 ranges gives 3 < 4, so a row is inserted first.
        Chromosomes_NumRanges(ChromIndex) += 1
        ' New ranges are always appended at the end of the chromosome's block.
        NewAdjRangeIndex = Chromosomes_NumRanges(ChromIndex)

        '*** Output the AdjustablecCells Range ***
        AdjustableRange_AdjustableCells(ChromIndex, NewAdjRangeIndex) = p_AdjustableCells

        '*** Output the Budget constraint min/max values to the file ***
        If p_BudgetOrRecipe Then
            ' Bounds, flags, step size and disabled marker are written only when p_BudgetOrRecipe
            ' is True. Otherwise only the adjustable cells reference is set, and the row's other
            ' columns keep their current contents.
            AdjustableRange_MinValueOrRange_Set(ChromIndex, NewAdjRangeIndex, p_MinValueOrRange)
            AdjustableRange_MaxValueOrRange_Set(ChromIndex, NewAdjRangeIndex, p_MaxValueOrRange)
            ' Each flag setter re-reads the comma-joined flags cell and rewrites all three flags.
            ' The three assignments therefore build the cell one flag at a time without losing the
            ' others.
            AdjustableRange_IsInteger(ChromIndex, NewAdjRangeIndex) = p_IsInteger
            AdjustableRange_ExcludeMinValue(ChromIndex, NewAdjRangeIndex) = p_ExcludeMinValue
            AdjustableRange_ExcludeMaxValue(ChromIndex, NewAdjRangeIndex) = p_ExcludeMaxValue
            AdjustableRange_DiscreteStepSize(ChromIndex, NewAdjRangeIndex) = p_DiscreteStepSize
            ' A newly added range always starts enabled.
            AdjustableRange_IsDisabled(ChromIndex, NewAdjRangeIndex) = False
        End If

    End Sub

    ''' <summary>
    ''' Removes one range from a chromosome and closes the gap, so the ranges after it move down one
    ''' index.
    ''' </summary>
    Public Sub AdjustableRange_Delete(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer)
        ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

        Dim LastAdjRangeIndex, lastAdjRangeRow, DeleteRangeRow As Integer

        '*** Delete the Budget constraint cells from the file. ***
        LastAdjRangeIndex = Chromosomes_NumRanges(ChromIndex)

        DeleteRangeRow = AdjustableRange_RowIndex(ChromIndex, RangeIndex)
        ' Deleting columns 8 to 20 of this row with xlShiftUp moves the chromosome's later ranges
        ' up one row. It also pulls those same columns of every row below the block up by one.
        m_ExcelWorksheet.Range(XLRange.Cell(m_ExcelWorksheet, DeleteRangeRow, 8), _
                               XLRange.Cell(m_ExcelWorksheet, DeleteRangeRow, 20)).Delete(Shift:=Excel.XlDeleteShiftDirection.xlShiftUp)

        ' LastAdjRangeIndex was read before the count changes. Inserting at the old last range's
        ' row pushes everything from there back down, which restores the rows below the block and
        ' blanks the block's last row. Example: with ranges on rows 10 to 13, deleting range 2 at
        ' row 11 moves old ranges 3 and 4 into rows 11 and 12 and row 14's data into row 13. The
        ' insert at row 13 then blanks it and returns row 14's data to its place. Columns 1 to 7
        ' and 21 to 30 are never touched.
        lastAdjRangeRow = AdjustableRange_RowIndex(ChromIndex, LastAdjRangeIndex)
        m_ExcelWorksheet.Range(XLRange.Cell(m_ExcelWorksheet, lastAdjRangeRow, 8), _
                                 XLRange.Cell(m_ExcelWorksheet, lastAdjRangeRow, 20)).Insert(Shift:=Excel.XlInsertShiftDirection.xlShiftDown)

        ' Compares the class's default indexed property for this chromosome, plus one, with the
        ' old range count; when it is smaller, the block's last row segment is removed. This runs
        ' while Chromosomes_NumRanges still holds the old count.
        If Me(ChromIndex) + 1 < LastAdjRangeIndex Then Chromosomes_DeleteRowSegmentFromChromosomeArea(ChromIndex)

        ' The count is lowered last, after all row moves, so every row calculation above used the
        ' pre-delete layout.
        Chromosomes_NumRanges(ChromIndex) -= 1
    End Sub

    Public Property AdjustableRange_AdjustableCells(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer) As Excel.Range
        Get
            Dim AdjustableCellsRowIndex As Integer

            ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

            AdjustableCellsRowIndex = AdjustableRange_RowIndex(ChromIndex, RangeIndex)
            ' The reference comes from the cell's formula text rather than its value and is parsed
            ' as a US-English address against this worksheet. The result therefore reflects
            ' whatever reference the formula holds now.
            Return XLRange.FromUSEnglishString(CStr(XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, 8).Formula), m_ExcelWorksheet)
        End Get
        Set(ByVal NewValue As Excel.Range)
            Dim RangeCell As Excel.Range

            ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

            ' The column-8 cell is fetched through
            ' AdjustableRange_AdjustableCells_HiddenSheetCell, which repeats the index checks.
            RangeCell = Me.AdjustableRange_AdjustableCells_HiddenSheetCell(ChromIndex, RangeIndex)

            ' Multi-area selections use their absolute, non-external address, qualified by
            ' FormulaUtil against the worksheet of the first area. Single-area selections use
            ' Excel's External address, which carries the workbook and sheet.
            If NewValue.Areas.Count > 1 Then
                RangeCell.Formula = "=" & FormulaUtil.QualifyDisjointRangeAddress(NewValue.Address(True, True, Excel.XlReferenceStyle.xlA1, False), _
                                                                                   DirectCast(NewValue.Areas.Item(1).Parent, _
                                                                                              Excel.Worksheet))
            Else
                ' The leading "=" makes the cell a live reference rather than stored text, which
                ' the getter and the GotDeleted checks depend on.
                RangeCell.Formula = "=" & NewValue.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, External:=True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the column-8 cell itself, not the range it refers to. It does its own index checks:
    ''' ArgumentException for indices below 1 or a range index above Chromosomes_NumRanges, and
    ''' InvalidOperationException for a chromosome index above Chromosomes_Count.
    ''' </summary>
    Public ReadOnly Property AdjustableRange_AdjustableCells_HiddenSheetCell(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer) As Excel.Range
        Get
            Dim AdjustableCellsRowIndex As Integer


            If ChromIndex < 1 Then Throw New ArgumentException("ChromIndex")
            If ChromIndex > Chromosomes_Count Then Throw New InvalidOperationException("ChromIndex")

            If RangeIndex < 1 Then Throw New ArgumentException("RangeIndex")
            If RangeIndex > Chromosomes_NumRanges(ChromIndex) Then Throw New ArgumentException("Chromosomes_NumRanges(ChromIndex)")

            AdjustableCellsRowIndex = AdjustableRange_RowIndex(ChromIndex, RangeIndex)
            Return XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, 8)
        End Get
    End Property

    ''' <summary>
    ''' Stores the lower bound in column 9 as either a live reference or a literal. A Range argument
    ''' is tested first, so even a one-cell range holding a number is stored as a reference, not as
    ''' its value. Input that is neither a Range nor numeric per OptUtilsGeneral.IsOptNumeric throws
    ''' InvalidOperationException, and the cell is not written.
    ''' </summary>
    Public Sub AdjustableRange_MinValueOrRange_Set(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer, _
                                                   ByVal NewValue As Object)

        Dim AdjustableCellsRowIndex As Integer

        ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

        AdjustableCellsRowIndex = AdjustableRange_RowIndex(ChromIndex, RangeIndex)
        If TypeOf NewValue Is Excel.Range Then
            XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, 9).Formula = "=" & DirectCast(NewValue, Excel.Range).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, External:=True)
        ElseIf OptUtilsGeneral.IsOptNumeric(NewValue) Then
            XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, 9).Value = NewValue
        Else
            Throw New InvalidOperationException("NewValue not range or numeric or date")
        End If

    End Sub

    ''' <summary>
    ''' Returns the literal lower bound. A formula cell, meaning a range bound, or a cell that
    ''' cannot convert to Double gives NaN. For a formula cell this method gives NaN and
    ''' AdjustableRange_MinRange_Get gives the range; for a literal it is the other way round, with
    ''' Nothing there.
    ''' </summary>
    Public Function AdjustableRange_MinValue_Get(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer) As Double
        Dim AdjustableCellsRowIndex As Integer
        Dim lower As Excel.Range

        ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

        AdjustableCellsRowIndex = AdjustableRange_RowIndex(ChromIndex, RangeIndex)

        lower = XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, 9)
        If Not FormulaUtil.CellContainsFormula(lower) AndAlso
            XLRange.CellIsConvertibleToDouble(lower) Then
            Return XLRange.CellToDouble(lower, Double.NaN)
        Else
            Return Double.NaN
        End If
    End Function

    ''' <summary>
    ''' Parses the lower-bound formula back into a Range. It returns Nothing when column 9 holds a
    ''' literal or nothing at all.
    ''' </summary>
    Public Function AdjustableRange_MinRange_Get(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer) As Excel.Range
        Dim AdjustableCellsRowIndex As Integer
        Dim lower As Excel.Range

        ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

        AdjustableCellsRowIndex = AdjustableRange_RowIndex(ChromIndex, RangeIndex)
        lower = XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, 9)
        If FormulaUtil.CellContainsFormula(lower) Then
            Return XLRange.FromUSEnglishString(CStr(lower.Formula), m_ExcelWorksheet)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns True when column 9 evaluates to the #REF! error, which Excel produces once the cells
    ''' a reference points at are deleted. Index validation sits outside the Try and still throws;
    ''' any failure while reading the cell yields False.
    ''' </summary>
    Public Function AdjustableRange_MinRange_GotDeleted(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer) As Boolean
        Dim AdjustableCellsRowIndex As Integer
        Dim lower As Excel.Range

        ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

        Try
            AdjustableCellsRowIndex = AdjustableRange_RowIndex(ChromIndex, RangeIndex)
            lower = XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, 9)
            Return XLApplication.IsExcelErrorValue(lower.Value, ExcelError.xlErrRef)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same rules as AdjustableRange_MinValueOrRange_Set, applied to ADJ_RANGE_MAX_COLUMN: a Range
    ''' is checked first, then numeric input, and anything else throws.
    ''' </summary>
    Public Sub AdjustableRange_MaxValueOrRange_Set(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer, _
                                                   ByVal NewValue As Object)

        Dim AdjustableCellsRowIndex As Integer

        ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

        AdjustableCellsRowIndex = AdjustableRange_RowIndex(ChromIndex, RangeIndex)


        If TypeOf NewValue Is Excel.Range Then
            XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, ADJ_RANGE_MAX_COLUMN).Formula = "=" & DirectCast(NewValue, Excel.Range).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, External:=True)
        ElseIf OptUtilsGeneral.IsOptNumeric(NewValue) Then
            XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, ADJ_RANGE_MAX_COLUMN).Value = NewValue
        Else
            Throw New InvalidOperationException("NewValue not range or numeric or date")
        End If
    End Sub

    ''' <summary>
    ''' Upper-bound counterpart of AdjustableRange_MinValue_Get. It returns NaN for a formula cell
    ''' or a non-convertible value.
    ''' </summary>
    Public Function AdjustableRange_MaxValue_Get(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer) As Double
        Dim AdjustableCellsRowIndex As Integer
        Dim upper As Excel.Range

        ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

        AdjustableCellsRowIndex = AdjustableRange_RowIndex(ChromIndex, RangeIndex)
        upper = XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, ADJ_RANGE_MAX_COLUMN)

        If Not FormulaUtil.CellContainsFormula(upper) AndAlso
            XLRange.CellIsConvertibleToDouble(upper) Then
            Return XLRange.CellToDouble(upper, Double.NaN)
        Else
            Return Double.NaN
        End If
    End Function

    ''' <summary>
    ''' Upper-bound counterpart of AdjustableRange_MinRange_Get. It returns Nothing unless the max
    ''' column holds a formula.
    ''' </summary>
    Public Function AdjustableRange_MaxRange_Get(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer) As Excel.Range
        Dim AdjustableCellsRowIndex As Integer
        Dim upper As Excel.Range

        ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

        AdjustableCellsRowIndex = AdjustableRange_RowIndex(ChromIndex, RangeIndex)
        upper = XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, ADJ_RANGE_MAX_COLUMN)
        If FormulaUtil.CellContainsFormula(upper) Then
            Return XLRange.FromUSEnglishString(CStr(upper.Formula), m_ExcelWorksheet)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Upper-bound counterpart of AdjustableRange_MinRange_GotDeleted: True only for a #REF! value,
    ''' and False if reading fails.
    ''' </summary>
    Public Function AdjustableRange_MaxRange_GotDeleted(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer) As Boolean
        Dim AdjustableCellsRowIndex As Integer
        Dim upper As Excel.Range

        ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

        Try
            AdjustableCellsRowIndex = AdjustableRange_RowIndex(ChromIndex, RangeIndex)
            upper = XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, ADJ_RANGE_MAX_COLUMN)
            Return XLApplication.IsExcelErrorValue(upper.Value, ExcelError.xlErrRef)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' All three flags share one comma-joined cell. Each getter reads all three and returns its
    ''' own. Each setter changes only its own flag and writes all three back, preserving the other
    ''' two.
    ''' </summary>
    Public Property AdjustableRange_IsInteger(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer) As Boolean
        Get
            ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

            Dim IsIntegerFlag, ExcludeMinValueFlag, ExcludeMaxValueFlag As Boolean
            AdjustableRange_FlagsRead(ChromIndex, RangeIndex, IsIntegerFlag, ExcludeMinValueFlag, ExcludeMaxValueFlag)
            Return IsIntegerFlag

        End Get
        Set(ByVal NewValue As Boolean)
            ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

            Dim IsIntegerFlag, ExcludeMinValueFlag, ExcludeMaxValueFlag As Boolean
            AdjustableRange_FlagsRead(ChromIndex, RangeIndex, IsIntegerFlag, ExcludeMinValueFlag, ExcludeMaxValueFlag)
            IsIntegerFlag = NewValue
            AdjustableRange_FlagsWrite(ChromIndex, RangeIndex, IsIntegerFlag, ExcludeMinValueFlag, ExcludeMaxValueFlag)
        End Set
    End Property

    ''' <summary>
    ''' Exclude-min flag, read and written through the same shared flags cell as
    ''' AdjustableRange_IsInteger.
    ''' </summary>
    Public Property AdjustableRange_ExcludeMinValue(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer) As Boolean
        Get
            ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

            Dim IsIntegerFlag, ExcludeMinValueFlag, ExcludeMaxValueFlag As Boolean
            AdjustableRange_FlagsRead(ChromIndex, RangeIndex, IsIntegerFlag, ExcludeMinValueFlag, ExcludeMaxValueFlag)
            Return ExcludeMinValueFlag
        End Get
        Set(ByVal NewValue As Boolean)
            ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

            Dim IsIntegerFlag, ExcludeMinValueFlag, ExcludeMaxValueFlag As Boolean
            AdjustableRange_FlagsRead(ChromIndex, RangeIndex, IsIntegerFlag, ExcludeMinValueFlag, ExcludeMaxValueFlag)
            ExcludeMinValueFlag = NewValue
            AdjustableRange_FlagsWrite(ChromIndex, RangeIndex, IsIntegerFlag, ExcludeMinValueFlag, ExcludeMaxValueFlag)
        End Set
    End Property

    ''' <summary>
    ''' Exclude-max flag, the third token of the shared flags cell.
    ''' </summary>
    Public Property AdjustableRange_ExcludeMaxValue(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer) As Boolean
        Get
            ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

            Dim IsIntegerFlag, ExcludeMinValueFlag, ExcludeMaxValueFlag As Boolean
            AdjustableRange_FlagsRead(ChromIndex, RangeIndex, IsIntegerFlag, ExcludeMinValueFlag, ExcludeMaxValueFlag)
            Return ExcludeMaxValueFlag
        End Get
        Set(ByVal NewValue As Boolean)

            ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

            Dim IsIntegerFlag, ExcludeMinValueFlag, ExcludeMaxValueFlag As Boolean
            AdjustableRange_FlagsRead(ChromIndex, RangeIndex, IsIntegerFlag, ExcludeMinValueFlag, ExcludeMaxValueFlag)
            ExcludeMaxValueFlag = NewValue
            AdjustableRange_FlagsWrite(ChromIndex, RangeIndex, IsIntegerFlag, ExcludeMinValueFlag, ExcludeMaxValueFlag)
        End Set
    End Property

    'Returns the relevant flags values 
    Private Sub AdjustableRange_FlagsRead(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer, _
                                          ByRef p_IsInteger As Boolean, _
                                          ByRef p_ExcludeMinValue As Boolean, _
                                          ByRef p_ExcludeMaxValue As Boolean)
        ' Has no index validation of its own and relies on the calling property having validated
        ' first.
        Dim AdjustableCellsRowIndex As Integer
        Dim FlagsText As String


        AdjustableCellsRowIndex = AdjustableRange_RowIndex(ChromIndex, RangeIndex)
        ' A cell that cannot be read as text falls back to "", which the next branch maps to all
        ' three flags False.
        FlagsText = XLRange.CellToString(XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, ADJ_RANGE_FLAGS_COLUMN), "", False)

        Dim Cell_IsDiscrete As String = ""
        Dim Cell_ExcludeMinValue As String = ""
        Dim Cell_ExcludeMaxValue As String = ""

        If FlagsText = "" Then
            p_IsInteger = False
            p_ExcludeMinValue = False
            p_ExcludeMaxValue = False
            Exit Sub

        ElseIf ModelOldAppVersionsCompatibility < 3 Then 'the original file format (<v6.0)
            ' When ModelOldAppVersionsCompatibility is below 3, only the first token is read, as
            ' the integer flag. Both exclude flags are reported False whatever else the cell
            ' holds.
            p_IsInteger = OptUtilsGeneral.StringInUnknownLanguageToBoolean(StringUtil.GetNextSubString(FlagsText, ","))
            p_ExcludeMinValue = False
            p_ExcludeMaxValue = False
        Else
            ' Tokens are read in the order integer, exclude-min, exclude-max, the same order
            ' AdjustableRange_FlagsWrite joins them. Each token goes through
            ' OptUtilsGeneral.StringInUnknownLanguageToBoolean rather than a fixed English
            ' comparison.
            Cell_IsDiscrete = StringUtil.GetNextSubString(FlagsText, ",")
            p_IsInteger = OptUtilsGeneral.StringInUnknownLanguageToBoolean(Cell_IsDiscrete)
            Cell_ExcludeMinValue = StringUtil.GetNextSubString(FlagsText, ",")
            p_ExcludeMinValue = OptUtilsGeneral.StringInUnknownLanguageToBoolean(Cell_ExcludeMinValue)
            Cell_ExcludeMaxValue = StringUtil.GetNextSubString(FlagsText, ",")
            p_ExcludeMaxValue = OptUtilsGeneral.StringInUnknownLanguageToBoolean(Cell_ExcludeMaxValue)
        End If
    End Sub

    Private Sub AdjustableRange_FlagsWrite(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer, _
                                           ByVal p_IsInteger As Boolean, _
                                           ByVal p_ExcludeMinValue As Boolean, _
                                           ByVal p_ExcludeMaxValue As Boolean)
        Dim AdjustableCellsRowIndex As Integer


        AdjustableCellsRowIndex = AdjustableRange_RowIndex(ChromIndex, RangeIndex)
        ' Always writes fixed English words, independent of the flag values' source. For example,
        ' integer on with both exclusions off gives "True,False,False". All three tokens are
        ' written even when the compatibility level makes the reader use only the first.
        XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, ADJ_RANGE_FLAGS_COLUMN).Value = _
         AdjustableRange_BooleanToEnglishString(p_IsInteger) & "," & _
         AdjustableRange_BooleanToEnglishString(p_ExcludeMinValue) & "," & _
         AdjustableRange_BooleanToEnglishString(p_ExcludeMaxValue)
    End Sub

    ''' <summary>
    ''' Produces the literal words "True" or "False", so the flags cell text does not depend on
    ''' Excel's language.
    ''' </summary>
    Private Function AdjustableRange_BooleanToEnglishString(ByVal p_Val As Boolean) As String
        If p_Val Then Return "True" Else Return "False"
    End Function

    Private Function AdjustableRange_BooleanStringToEnglish(ByVal s As String) As Boolean
        ' Case-insensitive match against "True": "TRUE" and "true" give True, while any other
        ' text, including an empty string, gives False.
        Return String.Compare(s, "True", True) = 0
    End Function

    Public Property AdjustableRange_DiscreteStepSize(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer) As Double
        Get
            Dim AdjustableCellsRowIndex As Integer

            ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

            AdjustableCellsRowIndex = AdjustableRange_RowIndex(ChromIndex, RangeIndex)
            ' A step-size cell that cannot be read as a number comes back as NaN.
            Return XLRange.CellToDouble(m_ExcelWorksheet, AdjustableCellsRowIndex, ADJ_RANGE_DISCRETE_STEP_SIZE_COLUMN, Double.NaN)
        End Get
        Set(ByVal NewValue As Double)

            ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

            Dim AdjustableCellsRowIndex As Integer = AdjustableRange_RowIndex(ChromIndex, RangeIndex)
            ' Writes the step size without range checks, so zero or negative values are stored as
            ' given.
            XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, ADJ_RANGE_DISCRETE_STEP_SIZE_COLUMN).Value = NewValue
        End Set
    End Property

    Public Property AdjustableRange_IsDisabled(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer) As Boolean
        Get
            ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

            Dim AdjustableCellsRowIndex As Integer = AdjustableRange_RowIndex(ChromIndex, RangeIndex)
            ' Falls back to False when the disabled cell cannot be read as a boolean, so ranges
            ' without a marker count as enabled.
            Return XLRange.CellToBoolean(m_ExcelWorksheet, AdjustableCellsRowIndex, ADJ_RANGE_IS_DISABLED_COLUMN, False)
        End Get
        Set(ByVal NewValue As Boolean)

            ValidateChromAndRangeIndices(ChromIndex, RangeIndex)

            Dim AdjustableCellsRowIndex As Integer = AdjustableRange_RowIndex(ChromIndex, RangeIndex)
            XLRange.Cell(m_ExcelWorksheet, AdjustableCellsRowIndex, ADJ_RANGE_IS_DISABLED_COLUMN).Value = NewValue
        End Set
    End Property


    ''' <summary>
    ''' Runs the crossover, mutation and operator-selection replication steps in that order, each
    ''' one checking for differences itself.
    ''' </summary>
    Public Sub GAReplicateSharedSettingsForPreV6UsersIfDifferent()
        GAReplicateSharedCrossoverRateForPreV6UsersIfDifferent()
        GAReplicateSharedMutationRateForPreV6UsersIfDifferent()
        GAReplicateSharedOperatorSelectionsForPreV6UsersIfDifferent()
    End Sub

    Public Property Chromosomes_CrossoverRateLegacy(ByVal ChromIndex As Integer) As Double
        Get
            ValidateChromIndex(ChromIndex)
            ' The legacy per-group crossover rate sits in column 3 of the chromosome's first row
            ' and reads as NaN when that cell is not numeric.
            Return XLRange.CellToDouble(XLRange.Cell(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), 3), Double.NaN)
        End Get
        Set(ByVal NewValue As Double)
            ValidateChromIndex(ChromIndex)
            XLRange.Cell(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), 3).Value = NewValue
        End Set
    End Property


    'Returns whether the Chromosome group's legacy crossover rate value equals the shared GA crossover rate's value.  Cane be used
    ' to determine if the user has chosen to set a specific rate for the selected group (Chromosome index) or not.
    Public ReadOnly Property Chromosomes_CrossoverRate_LegacyEqualsShared(ByVal ChromIndex As Integer) As Boolean
        Get
            ' retVal starts True, so if reading or comparing throws, the group counts as matching.
            ' An empty shared rate cell returns False. A legacy cell that reads as NaN never
            ' equals the shared rate, because NaN compares unequal to every Double.
            Dim retVal As Boolean = True
            ValidateChromIndex(ChromIndex)
            Try
                If Engine_GACrossoverRate_CellIsEmpty() Then 'GA_Crossover_Rate not set
                    Return False
                End If
                retVal = Chromosomes_CrossoverRateLegacy(ChromIndex) = Engine_GACrossoverRate
            Catch ex As Exception
            End Try
            Return retVal
        End Get
    End Property

    Public Sub Chromosomes_CrossoverRate_CopySharedToLegacy(ByVal ChromIndex As Integer)
        ' Validation happens outside the Try and throws. An exception from reading the shared rate
        ' or writing the cell is swallowed.
        ValidateChromIndex(ChromIndex)
        Try
            Chromosomes_CrossoverRateLegacy(ChromIndex) = Engine_GACrossoverRate
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' If any group's legacy rate differs from the shared rate, every group's legacy rate is
    ''' overwritten with the shared one. An empty shared rate cell also counts as a difference. If
    ''' all groups match, nothing is written.
    ''' </summary>
    Public Sub GAReplicateSharedCrossoverRateForPreV6UsersIfDifferent()
        Dim i As Integer
        Dim IsModified As Boolean
        ' Returns at once when there are no chromosomes, so an empty model writes nothing.
        If Chromosomes_Count < 1 Then Return

        Try
            For i = 1 To Chromosomes_Count
                ' Is the legacy custom rate active?
                If Not Chromosomes_CrossoverRate_LegacyEqualsShared(i) Then
                    IsModified = True
                    ' One differing group is enough to trigger the rewrite, so the scan stops
                    ' there.
                    Exit For
                End If
            Next i

            ' so, the user enabled the legacy customized rate, setting the same for all groups now.
            If IsModified Then
                ' Every group is rewritten, including groups whose rate already matched.
                For i = 1 To Chromosomes_Count
                    Chromosomes_CrossoverRate_CopySharedToLegacy(i)
                Next i
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Property Chromosomes_MutationRateLegacy(ByVal ChromIndex As Integer) As Double
        Get
            ValidateChromIndex(ChromIndex)
            ' The value -1 in column 2 marks an automatic rate and is reported as NaN; a
            ' non-numeric cell also gives NaN.
            If Chromosomes_MutationRateIsAutoLegacy(ChromIndex) Then
                Return Double.NaN
            End If
            Return XLRange.CellToDouble(XLRange.Cell(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), 2), Double.NaN)
        End Get
        Set(ByVal NewValue As Double)
            ValidateChromIndex(ChromIndex)
            ' Stores the value as given, so writing -1 marks the group's rate as automatic for the
            ' getter.
            XLRange.Cell(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), 2).Value = NewValue
        End Set
    End Property

    Public Function Chromosomes_MutationRateIsAutoLegacy(ByVal ChromIndex As Integer) As Boolean
        ' True only when column 2 reads exactly -1.0. A non-numeric cell converts to NaN and gives
        ' False.
        Return XLRange.CellToDouble(XLRange.Cell(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), 2), Double.NaN) = -1.0#
    End Function

End Class
