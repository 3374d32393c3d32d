Imports Microsoft.Office.Interop

''' <summary>
''' Buffers values or formulas in a grid with 1-based rows and columns, then writes them to a range
''' one column at a time.
''' </summary>
Public Class ExcelColumnWriter

    Private m_RowCount As Integer
    Private m_Columncount As Integer
    Private m_ColumnIsAFormulaColumn() As Boolean
    Private m_Cache(,) As Object
    Private m_GotValuesForTheColumn() As Boolean
    'same length as number of columns, used to flag if any values gotten  for that column
    'NOTE: ^^^ If none for that column, w do NOT write the column to that colum. This situation 
    'arises when only some *parts* of a multi-part distribution are "optimized" (because a 
    'change/margin has been defined for that part, the rest are simulated. No need to write them.

    Public Sub New(p_RowCount As Integer,
                   p_ColumnCount As Integer,
                   p_ColumnIsAFormulaColumn() As Boolean)
        If p_ColumnIsAFormulaColumn Is Nothing Then
            Throw New NullReferenceException("p_ColumnIsAFormulaColumn")
        End If
        If p_ColumnIsAFormulaColumn.Length <> p_ColumnCount Then
            Throw New Galvator.DT.Core.PalException("Bad array length.")
        End If
        Me.m_RowCount = p_RowCount
        Me.m_Columncount = p_ColumnCount
        ' The flags are copied, so later changes to the caller's array do not affect writing.
        ReDim Me.m_ColumnIsAFormulaColumn(p_ColumnCount - 1)
        p_ColumnIsAFormulaColumn.CopyTo(Me.m_ColumnIsAFormulaColumn, 0)
        ' The cache is 0-based, while callers pass 1-based indexes.
        ReDim Me.m_Cache(p_RowCount - 1, p_ColumnCount - 1)
        ReDim Me.m_GotValuesForTheColumn(p_ColumnCount - 1)
    End Sub 'New

    ''' <summary>
    ''' Rows must be in 1 to RowCount and columns in 1 to ColumnCount, or
    ''' ArgumentOutOfRangeException is thrown.
    ''' </summary>
    Public Sub CacheValueOrFormula(p_Row As Integer,
                                   p_Column As Integer,
                                   p_ValueOrFormula As Object)
        If p_Row < 1 Then
            Throw New ArgumentOutOfRangeException("p_Row")
        End If
        If p_Row > Me.m_RowCount Then
            Throw New ArgumentOutOfRangeException("p_Row")
        End If
        If p_Column < 1 Then
            Throw New ArgumentOutOfRangeException("p_Column")
        End If
        If p_Column > Me.m_Columncount Then
            Throw New ArgumentOutOfRangeException("p_Column")
        End If
        ' Caching even Nothing flags the column, so the whole column is then written, including
        ' rows that were never cached.
        Me.m_GotValuesForTheColumn(p_Column - 1) = True
        Me.m_Cache(p_Row - 1, p_Column - 1) = p_ValueOrFormula
    End Sub

    Public Sub WriteValuesAndFormulas(p_DestinationRange As Excel.Range)
        If p_DestinationRange Is Nothing Then
            Throw New ArgumentNullException("p_DestinationRange")
        End If
        Dim ColVals() As Object
        Dim n As Integer = p_DestinationRange.Rows.Count
        Dim m As Integer = p_DestinationRange.Columns.Count

        ' The destination must match the cached row and column counts exactly.
        If (n <> Me.m_RowCount) Then
            Throw New Galvator.DT.Core.PalException("Bad number of rows in the passed in range.")
        End If
        If (m <> Me.m_Columncount) Then
            Throw New Galvator.DT.Core.PalException("Bad number of columns in the passed in range.")
        End If

        Dim r As Integer
        Dim c As Integer
        Dim DestinationRange As Excel.Range

        'we write ONE COLUMN at a time
        Dim SheetRef As Excel.Worksheet = XLRange.ParentWorksheet(p_DestinationRange)

        ' One buffer is reused for every column. Each row of it is overwritten before each write,
        ' so no values carry over between columns.
        ReDim ColVals(m_RowCount - 1) 'holds the array of stuff to write to this column

        For c = 1 To m
            ' A column with nothing cached is skipped, so the existing cells in that column of the
            ' destination keep their contents.
            If (Not Me.m_GotValuesForTheColumn(c - 1)) Then
                GoTo NextColumn
            End If
            'this is the range for 1 column - from top to bottom, in other words from  (1,c) to (RC, c)
            DestinationRange = SheetRef.Range(p_DestinationRange.Cells(1, c), p_DestinationRange.Cells(Me.m_RowCount, c)) 'as a range object
            For r = 1 To Me.m_RowCount
                ColVals(r - 1) = Me.m_Cache(r - 1, c - 1)
            Next

            ' The per-column flag decides whether the cached items are written as formulas or as
            ' values.
            If (Me.m_ColumnIsAFormulaColumn(c - 1)) Then
                XLRange.Write1DimensionalObjectArrayToRange(DestinationRange, ColVals, True)
            Else
                XLRange.Write1DimensionalObjectArrayToRange(DestinationRange, ColVals, False)
            End If
NextColumn:
            'dest range can be an arbitrary 2dim range, so we are writing to it COLUMN by column

        Next

    End Sub

End Class
