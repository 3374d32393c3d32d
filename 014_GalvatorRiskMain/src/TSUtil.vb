' Provides time-series helpers for an Excel add-in. They read and validate numeric input from
' worksheet ranges, work out the extent and a name for an input series around what the user
' selected, and replace time-series functions in a cell formula with static values.
' AdjustInputDataRange is the entry point for input detection. It first narrows multi-area or
' large selections. A single cell is then grown outward through FindNumericCellBelow and
' ExtendInputDataRange, while a multi-cell selection is trimmed through GetNameFromRange and
' GetRangeWithRemovedTrailingBadStuff; names always come from NameFromCell and ValueToName.
' RemoveTSFunctions parses a formula, keeps only non-nested time-series calls, and substitutes
' values from last to first so earlier text positions stay valid. Every user message is looked up
' through a string server that ResourseStringTSMessage creates on each call.
#Region " Imports "

Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Native
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.TimeSeries
Imports Galvator.DT.XLUtil

#End Region

Public Module TSUtil

#Region " Public Constants "

#Region " Limits "

    ''' <summary>Minimum size of the time series data.</summary>
    Public Const TS_MINIMUM_DATA_SIZE As Integer = 6

    ''' <summary>Maximum size of the time series data.</summary>
    Public Const TS_MAXIMUM_DATA_SIZE As Integer = 250000

    ''' <summary>Maximum time series data range that can be selected for define (measured in cells).</summary>
    Public Const TS_MAXIMUM_DEFINE_RANGE As Integer = 50000

#End Region

#Region " Others "

    ''' <summary>Maximum number of subranges to fit when setting a batch fitting option.</summary>
    Public Const TS_MAXIMUM_BATCH_FIT_SUBRANGES As Integer = 255

    ''' <summary>Multicolumn support enabled?</summary>
    Public Const TS_MULTICOLUMN_ENABLED As Boolean = True

    ''' <summary>Maximum length of a time series formula.</summary>
    Public Const TS_FORMULA_MAX_LENGTH As Integer = 8192

#End Region

#End Region

#Region " Public Functions "

#Region " Input data "

    ''' <summary>Gets the input data from a range.</summary>
    ''' <param name="p_Range">The input data range.</param>
    ''' <param name="p_Data">The array to be populated with the input data.</param>
    ''' <param name="p_ErrorMessage">An error message is populated here if there is a problem.</param>
    ''' <returns><c>True</c> if the input data could be determined; <c>False</c> otherwise.</returns>
    Public Function GetInputDataFromRange(p_Range As Range, ByRef p_Data As Double(),
             ByRef p_ErrorMessage As String, p_Context As ProductContext) As Boolean
        ' Both flags are filled by Get2DDoubleArray. Missing cells are tested before non-numeric
        ' ones, so a range with both problems reports only MissingData.
        Dim p_missingData As Boolean
        Dim p_NonNumericData As Boolean
        ' Cast(Of Double) enumerates the multidimensional array in row-major order, so a 2x3 block
        ' yields the three values of its first row, then the three of its second.
        Dim separateData() As Double = XLRange.Get2DDoubleArray(p_Range, False, False, p_missingData, p_NonNumericData).Cast(Of Double)().ToArray()
        If p_missingData = True Then
            p_ErrorMessage = ResourseStringTSMessage(p_Context).ResourceString("MissingData")
            Return (False)
        ElseIf p_NonNumericData = True Then
            p_ErrorMessage = ResourseStringTSMessage(p_Context).ResourceString("NonnumericData")
            Return (False)
        Else
            ' p_Data is assigned only on success, so a failed read leaves the caller's array as it
            ' was; on success p_ErrorMessage is left untouched.
            p_Data = separateData
            Return True
        End If
    End Function

#End Region

#Region " Data size "

    ''' <summary>Checks the lower limit of the input data size.</summary>
    ''' <param name="p_Data">The input data.</param>
    ''' <param name="p_ErrorMessage">An error message is populated here if there is a problem.</param>
    ''' <returns><c>True</c> on success; <c>False</c> if the limit is exceeded.</returns>
    Public Function ValidateDataSizeLowerLimit(ByVal p_Data() As Double,
                   ByRef p_ErrorMessage As String, p_Context As ProductContext) As Boolean
        Const LOWER_LIMIT As Integer = TS_MINIMUM_DATA_SIZE
        ' With the minimum of 6, an array of 5 values fails and an array of 6 passes; on success
        ' the message is cleared so a caller can reuse one variable across checks.
        If p_Data.Count < LOWER_LIMIT Then
            p_ErrorMessage = ResourseStringTSMessage(p_Context).ResourceString("InvalidDataSize")
            Return (False)
        End If

        p_ErrorMessage = ""
        Return (True)
    End Function

    ''' <summary>Checks the upper limit of the input data size.</summary>
    ''' <param name="p_Data">The input data.</param>
    ''' <param name="p_ErrorMessage">An error message is populated here if there is a problem.</param>
    ''' <returns><c>True</c> on success; <c>False</c> if the limit is exceeded.</returns>
    Public Function ValidateDataSizeUpperLimit(ByVal p_Data() As Double,
                   ByRef p_ErrorMessage As String, p_Context As ProductContext) As Boolean
        ' Returns True and clears the message for every input array.
        p_ErrorMessage = ""
        Return (True)
    End Function

    ''' <summary>Validates the synchronization parameters.</summary>
    ''' <param name="p_SyncIndex">The input synchronization index.</param>
    ''' <param name="p_SyncDataMin">The minimum synchronization data.</param>
    ''' <param name="p_SyncDataMax">The maximum synchronization data.</param>
    ''' <param name="p_ErrorMessage">An error message is populated if there is a problem.</param>
    ''' <param name="p_Context">The application context.</param>
    ''' <param name="p_ThrowException">If the input parameters are invalid, an exception is thrown.</param>
    ''' <returns><c>True</c> if the synchronization limits are valid, <c>False</c> otherwise.</returns>
    Public Function ValidateSynchronizationLimits(ByVal p_SyncIndex As Integer, ByVal p_SyncDataMin As Integer,
                                                  ByVal p_SyncDataMax As Integer, ByRef p_ErrorMessage As String,
                                                  ByVal p_Context As ProductContext,
                                                  Optional ByVal p_ThrowException As Boolean = False) As Boolean
        ' The lower bound is clamped to at least 1. With min 0, max 10 and index 0, the bound
        ' becomes 1 and the index check fails.
        Dim syncDataMin As Integer = Math.Max(p_SyncDataMin, 1)
        ' The bounds are checked before the index, so min 5 with max 3 reports SyncDataTooShort
        ' whatever the index is.
        If p_SyncDataMax < syncDataMin Then
            p_ErrorMessage = ResourseStringTSMessage(p_Context).ResourceString("SyncDataTooShort", syncDataMin.ToString, p_SyncDataMax.ToString)
            ' The message is set before the throw, so a caller that catches the exception still
            ' has the text in p_ErrorMessage.
            If p_ThrowException Then
                Throw New ErrorSyncDataTooShort(p_ErrorMessage)
            End If
            Return False
        ElseIf p_SyncIndex < syncDataMin OrElse
               p_SyncIndex > p_SyncDataMax Then
            p_ErrorMessage = ResourseStringTSMessage(p_Context).ResourceString("InvalidSyncIndexLimits", syncDataMin.ToString, p_SyncDataMax.ToString)
            If p_ThrowException Then
                Throw New ErrorSyncIndexOutOfRange(p_ErrorMessage)
            End If
            Return False
        End If

        p_ErrorMessage = ""
        Return True
    End Function

#End Region

#Region " Transforms "

    ''' <summary>Gets the message of a <see cref="ErrorTransform">ErrorTransform</see> exception.</summary>
    ''' <param name="p_Exception">The exception.</param>
    ''' <returns>The exception message.</returns>
    Public Function ErrorTransformMessage(ByVal p_Exception As ErrorTransform, p_Context As ProductContext) As String
        ' Only two error types map to messages, and TooShortData shares the InvalidDataSize text
        ' of the lower-limit check; any other type propagates the exception to the caller instead
        ' of returning text.
        Select Case p_Exception.Type
            Case ErrorTransform.ErrorType.NegativeValue : Return ResourseStringTSMessage(p_Context).ResourceString("TransformNegativeValues")
            Case ErrorTransform.ErrorType.TooShortData : Return ResourseStringTSMessage(p_Context).ResourceString("InvalidDataSize")
            Case Else : Throw p_Exception
        End Select
    End Function

#End Region

#Region " Overwrite "

    ''' <summary>Asks the user for confirmation if the range already contains data.</summary>
    ''' <param name="p_Range">The range to be written.</param>
    ''' <param name="p_Context">The application context.</param>
    ''' <returns><c>True</c> if the range may be written; <c>False</c> otherwise.</returns>
    Public Function WarnIfOverwriteData(p_Range As Range, p_Context As AddinContext) As Boolean
        ' CountA counts every non-empty cell, including text and formulas, so any content prompts
        ' the query; an all-empty range returns True without asking.
        If p_Context.ExcelApplication.WorksheetFunction.CountA(p_Range) > 0 Then
            Return p_Context.DisplayAppOKCancelQuery(ResourseStringTSMessage(p_Context).ResourceString("OverwriteDataWarning"), DisplayAlertsOffQueryAction.ReturnTrue, Nothing)
        End If
        Return True
    End Function

#End Region

#Region " Resources "

    ''' <summary>
    ''' All messages in this module come from the TimeSeries category under the same key, and a new
    ''' server is created for each lookup.
    ''' </summary>
    Private Function ResourseStringTSMessage(p_Context As ProductContext) As StringServer
        Return p_Context.CreateStringServer(LocalizedStringCategory.TimeSeries, "TimeSeries_Message")
    End Function

#End Region

#Region " Determine Data from range "

    ''' <summary>
    ''' The values act as bit flags, with Both = Vertical Or Horizontal (1 Or 2 = 3), so the And
    ''' tests below check each direction on its own.
    ''' </summary>
    Private Enum DataOrientation
        Vertical = 1
        Horizontal = 2
        Both = 3
    End Enum

    ''' <summary>
    ''' Determine the start of the data (input/output), and if output whether it
    ''' has headers or not.
    ''' </summary>
    Public Sub AdjustInputDataRange(ByRef p_SelectedRange As Range,
                                        ByRef p_Name As String,
                                        p_Context As RiskContext)
        ' The name stays Nothing unless one is found, and p_Name is written only in that case, so
        ' the caller's existing name survives a failed search.
        Dim name As String = Nothing
        Dim dataOrientation As DataOrientation = DataOrientation.Both
        If Not p_SelectedRange Is Nothing Then
            ' Only the first area of a multi-area selection is used.
            If (p_SelectedRange.Areas.Count > 1) Then
                p_SelectedRange = p_SelectedRange.Areas(1)
            End If
            ' A large selection collapses to its top-left cell and then follows the single-cell
            ' path.
            If XLRange.IsLarge(p_SelectedRange) Then
                p_SelectedRange = XLRange.Resize(p_SelectedRange, 1, 1)
            End If

            If p_SelectedRange.Cells.Count = 1 Then
                ' If they selected an individual cell (generally anything that is not a
                ' number, then try expanding the selection downwards) to see if there is
                ' more than one cell here (Horizontally and/or Vertically)
                If Not IsNumeric(p_SelectedRange.Cells(1, 1).Value2) Then
                    ' The search works on a copy, so the narrowed orientation is kept only when a
                    ' numeric cell is actually found.
                    Dim newOrientation As DataOrientation = dataOrientation
                    Dim rangeBelow As Range = FindNumericCellBelow(p_SelectedRange, newOrientation)
                    If Not rangeBelow Is Nothing Then
                        ' There is data here (Vertically and/or Horizontally)
                        dataOrientation = newOrientation
                        ' The non-numeric cell the user picked becomes the name before the range
                        ' moves onto the data cell.
                        name = NameFromCell(p_SelectedRange, p_Context)
                        p_SelectedRange = rangeBelow
                    End If

                End If

                ' If no numeric cell was found, nothing is extended and no name is read. With
                ' orientation Both, ExtendInputDataRange tries the vertical direction first.
                If IsNumeric(p_SelectedRange.Cells(1, 1).Value2) Then
                    ExtendInputDataRange(p_SelectedRange, p_Context, dataOrientation)
                    If name Is Nothing Then
                        name = GetNameFromOutsideRange(p_SelectedRange, p_Context)
                    End If
                End If
            Else
                ' Multi-cell path: GetNameFromRange drops leading header cells from the range by
                ' reference, then trailing cells are trimmed. The outside search runs only when no
                ' header name was found.
                name = GetNameFromRange(p_SelectedRange, p_Context)
                GetRangeWithRemovedTrailingBadStuff(p_SelectedRange, p_Context)
                If name Is Nothing Then
                    name = GetNameFromOutsideRange(p_SelectedRange, p_Context)
                End If
            End If
            If Not name Is Nothing Then
                p_Name = name
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks one and two cells past the selection, so a single blank cell between header and data
    ''' is tolerated. At each distance the cell below is tried before the one to the right. With a
    ''' header in A1, A2 blank and a number in A3, it returns A3 and sets Vertical.
    ''' </summary>
    Private Function FindNumericCellBelow(p_SelectedRange As Range,
                                          ByRef p_Orientation As DataOrientation) As Range
        For offset As Integer = 1 To 2
            If (p_Orientation And DataOrientation.Vertical) Then
                Try
                    Dim rg As Range = p_SelectedRange.Cells(1 + offset, 1)
                    If IsNumeric(rg.Cells(1, 1).Value2) Then
                        p_Orientation = DataOrientation.Vertical
                        Return rg
                    End If
                Catch ex As Exception
                    ' Cell Below is empty or not existing
                End Try
            End If
            If (p_Orientation And DataOrientation.Horizontal) Then
                Try
                    Dim rg As Range = p_SelectedRange.Cells(1, 1 + offset)
                    If IsNumeric(rg.Cells(1, 1).Value2) Then
                        p_Orientation = DataOrientation.Horizontal
                        Return rg
                    End If
                Catch ex As Exception
                    ' Cell to the right is empty or not existing
                End Try
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the run of all-numeric cells on each side of the start cell with a galloping search. A
    ''' block of n cells is tested; while tests pass n doubles, and after the first failure n only
    ''' halves until it reaches 0.
    ''' </summary>
    Private Sub ExtendInputDataRange(ByRef p_SelectedRange As Range, p_Context As RiskContext, ByRef p_Orientation As DataOrientation)
        ' Determine the size of the data, try going left
        Dim n As Integer
        Dim increase As Boolean
        If (p_Orientation And DataOrientation.Vertical) Then
            Dim left As Integer = 0
            Dim right As Integer = 0
            ' Trace for five numbers below the start: 1024 down to 8 fail; 4 passes (right=4); 2
            ' fails on the sixth cell; 1 passes (right=5); n becomes 0.
            n = 1024
            increase = True ' Allows doubling
            While (n > 0)
                ' The block tested ends just above the part already accepted: rows -left-n through
                ' -left-1 relative to the start cell.
                If (RangeIsNumeric(p_SelectedRange, (-left - n), n, 0, 1, p_Context)) Then
                    left += n
                    If (increase) Then
                        n *= 2
                    Else
                        n \= 2
                    End If
                Else
                    increase = False
                    n \= 2
                End If
            End While
            n = 1024
            increase = True ' Allows doubling
            While (n > 0)
                ' The block tested begins just below the part already accepted, at row 1+right.
                If (RangeIsNumeric(p_SelectedRange, 1 + right, n, 0, 1, p_Context)) Then
                    right += n
                    If (increase) Then
                        n *= 2
                    Else
                        n \= 2
                    End If
                Else
                    increase = False
                    n \= 2
                End If
            End While
            ' If the vertical search grows the range, the method returns and the horizontal search
            ' is skipped; only a vertical search that finds nothing falls through to it.
            If left <> 0 OrElse right <> 0 Then
                ' Moves up by left, then sizes to 1+left+right rows. With left=2 and right=5, the
                ' result is 8 rows starting two rows above the original cell.
                p_SelectedRange = XLRange.Offset(p_SelectedRange, -left, 0)
                p_SelectedRange = XLRange.Resize(p_SelectedRange, 1 + left + right, 1)
                Return
            End If
        End If
        ' Mirrors the vertical search along the row, using column offsets.
        If (p_Orientation And DataOrientation.Horizontal) Then
            Dim left As Integer = 0
            Dim right As Integer = 0
            n = 1024
            increase = True ' Allows doubling
            While (n > 0)
                If (RangeIsNumeric(p_SelectedRange, 0, 1, -left - n, n, p_Context)) Then
                    left += n
                    If (increase) Then
                        n *= 2
                    Else
                        n \= 2
                    End If
                Else
                    increase = False
                    n \= 2
                End If
            End While
            n = 1024
            increase = True ' Allows doubling
            While (n > 0)
                If (RangeIsNumeric(p_SelectedRange, 0, 1, 1 + right, n, p_Context)) Then
                    right += n
                    If (increase) Then
                        n *= 2
                    Else
                        n \= 2
                    End If
                Else
                    increase = False
                    n \= 2
                End If
            End While
            If left <> 0 OrElse right <> 0 Then
                p_SelectedRange = XLRange.Offset(p_SelectedRange, 0, -left)
                p_SelectedRange = XLRange.Resize(p_SelectedRange, 1, 1 + left + right)
            End If
        End If
    End Sub

    ''' <summary>
    ''' COUNT counts only numeric cells, so equality with rows*columns means every cell in the block
    ''' is numeric. An offset past the sheet edge throws, and that is reported as False, which ends
    ''' the search in that direction.
    ''' </summary>
    Private Function RangeIsNumeric(p_Range As Microsoft.Office.Interop.Excel.Range, p_RowOffset As Integer, p_RowSize As Integer,
                                    p_ColumnOffset As Integer, p_ColumnSize As Integer, p_Context As RiskContext) As Boolean
        Try
            Dim rg As Range = XLRange.Offset(p_Range, p_RowOffset, p_ColumnOffset)
            rg = XLRange.Resize(rg, p_RowSize, p_ColumnSize)
            If (p_Context.ExcelApplication.WorksheetFunction.Count(rg) = p_RowSize * p_ColumnSize) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Find any top or side titles the user did not mean to select
    ''' Check to see if we have names in the first row/col and then data,
    ''' if so ignore these names.
    ''' </summary>
    Private Function GetNameFromRange(ByRef range As Range, p_Context As RiskContext) As String
        ' A two-dimensional block or a single cell returns Nothing and leaves the range unchanged;
        ' only a single row or column is examined.
        Dim name As String = Nothing
        'Find any top or side titles the user did not mean to select
        'Check to see if we have names in the first row/col and then data,
        'if so ignore these names.
        Dim columns As Integer = range.Columns.Count
        Dim rows As Integer = range.Rows.Count
        If ((columns > 1 AndAlso rows > 1) OrElse (columns = 1 And rows = 1)) Then
            Return Nothing
        End If
        ' Value of a multi-cell range is a 1-based two-dimensional array.
        Dim data As Object(,) = CType(range.Value(System.Reflection.Missing.Value), Object(,))
        Dim np1 As Integer = 0
        Dim np2 As Integer = 0
        ' np1 counts leading header cells up to the first number. A date counts as a header only
        ' when the next cell is not also a date and the date is not in the last two positions;
        ' otherwise it is treated as the start of the data.
        If (columns = 1) Then
            For i As Integer = 1 To rows
                If (IsNumeric(data(i, 1))) Then
                    Exit For
                End If
                If TypeOf data(i, 1) Is DateTime Then
                    If i + 1 >= rows OrElse TypeOf data(i + 1, 1) Is DateTime Then
                        Exit For
                    End If
                    np1 += 1
                Else
                    np1 += 1
                End If
            Next
            ' If every cell is a header there is no data, and the range is left unchanged.
            If np1 = rows Then
                Return Nothing
            End If
            ' np2 counts blank cells directly before the data, walking back from the last header
            ' cell, so the name comes from the nearest non-blank header.
            For i As Integer = np1 To 1 Step -1
                If Not data(i, 1) Is Nothing AndAlso Not String.IsNullOrWhiteSpace(data(i, 1).ToString()) Then
                    Exit For
                End If
                np2 += 1
            Next
            ' Resizing to rows-np1 and then offsetting by np1 drops the header cells. With 10 rows
            ' and np1=3, the result is rows 4 to 10 of the original.
            range = XLRange.Resize(range, rows - np1, 1)
            range = XLRange.Offset(range, np1, 0)
            ' When all header cells are blank the range is still trimmed, but no name is returned.
            If (np2 = np1) Then
                Return Nothing
            End If
            ' Cells is relative to the trimmed range, so Cells(0,1) is the cell just above it.
            ' With np1=3 and np2=1, the data starts at row 4 and Cells(-1,1) reads row 2.
            name = NameFromCell(range.Cells(-np2, 1), p_Context)
        Else
            ' Same scan across a single row, taking the name from the left.
            For i As Integer = 1 To columns
                If (IsNumeric(data(1, i))) Then
                    Exit For
                End If
                If TypeOf data(1, i) Is DateTime Then
                    If i + 1 >= columns OrElse TypeOf data(1, i + 1) Is DateTime Then
                        Exit For
                    End If
                    np1 += 1
                Else
                    np1 += 1
                End If
            Next
            If (np1 = columns) Then
                Return Nothing
            End If
            For i As Integer = np1 To 1 Step -1
                If Not data(1, i) Is Nothing AndAlso Not String.IsNullOrWhiteSpace(data(1, i).ToString()) Then
                    Exit For
                End If
                np2 += 1
            Next
            range = XLRange.Resize(range, 1, columns - np1)
            range = XLRange.Offset(range, 0, np1)
            If (np2 = np1) Then
                Return Nothing
            End If
            name = NameFromCell(range.Cells(1, -np2), p_Context)
        End If
        Return name
    End Function

    ''' <summary>
    ''' The range is cut back to the last non-empty row and column that XLRange reports; a zero from
    ''' either leaves a single cell.
    ''' </summary>
    Private Sub GetRangeWithRemovedTrailingBadStuff(ByRef p_Range As Range, p_Context As RiskContext)
        Dim lnr As Integer = XLRange.LastNonEmptyRow(p_Range)
        Dim lnc As Integer = XLRange.LastNonEmptyColumn(p_Range)
        If (lnr = 0 OrElse lnc = 0) Then
            lnr = 1
            lnc = 1
        End If
        p_Range = XLRange.Resize(p_Range, lnr, lnc)
        ' For a single row or column holding count numbers, the range is shortened to its first
        ' count cells only if those cells hold all count numbers. Eight cells with numbers in 1-6
        ' and text in 7-8 trim to six. Numbers in 1-3 and 5-7 give count=6, but the first six
        ' cells hold only five numbers, so nothing is trimmed.
        If (lnc = 1 OrElse lnr = 1) Then
            Dim count As Integer = p_Context.ExcelApplication.WorksheetFunction.Count(p_Range)
            If (count <> 0) Then
                Dim newRange As Range
                If (lnc = 1) Then
                    newRange = XLRange.Resize(p_Range, count, 1)
                Else
                    newRange = XLRange.Resize(p_Range, 1, count)
                End If
                Dim newCount As Integer = p_Context.ExcelApplication.WorksheetFunction.Count(newRange)
                If (count = newCount) Then
                    p_Range = newRange
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A single column is searched above, a single row to the left, and a block or a single cell in
    ''' both directions. Distances 0, -1, -2 and -3 cover the four cells just outside, nearest
    ''' first, with the cell above tried before the cell to the left at each distance. Cells past
    ''' the sheet edge are skipped.
    ''' </summary>
    Private Function GetNameFromOutsideRange(p_Range As Range, p_Context As RiskContext) As String
        Dim horizontal As Boolean = (p_Range.Columns.Count = 1)
        Dim vertical As Boolean = ((1 = 1) AndAlso (p_Range.Rows.Count = 1))
        If (p_Range.Rows.Count > 1 AndAlso p_Range.Columns.Count > 1) Then
            horizontal = True
            vertical = True
        End If
        For i As Integer = 0 To -3 Step -1
            If (horizontal) Then
                Try
                    Dim name As String = NameFromCell(p_Range.Cells(i, 1), p_Context)
                    If (name IsNot Nothing) Then
                        Return name
                    End If
                Catch
                End Try
            End If
            If (vertical) Then
                Try
                    Dim name As String = NameFromCell(p_Range.Cells(1, i), p_Context)
                    If (name IsNot Nothing) Then
                        Return name
                    End If
                Catch
                End Try
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The cell's number format is passed on so non-text values are named as they appear on the
    ''' sheet.
    ''' </summary>
    Private Function NameFromCell(p_Cell As Range, p_Context As RiskContext) As String
        Dim value As Object = p_Cell.Value
        Dim format As String = p_Cell.NumberFormat.ToString()
        Return ValueToName(value, format, p_Context)
    End Function

    ''' <summary>
    ''' Strings are used as they are, and other non-null values are formatted with TEXT. An empty or
    ''' whitespace-only result returns Nothing, so callers keep searching other cells.
    ''' </summary>
    Private Function ValueToName(p_Value As Object, p_Format As String, p_Context As RiskContext) As String
        Dim value As String = ""
        If (TypeOf p_Value Is String) Then
            value = CStr(p_Value)
        ElseIf (p_Value IsNot Nothing) Then
            value = p_Context.ExcelApplication.WorksheetFunction.Text(p_Value, p_Format)
        End If
        value = value.Trim()
        If (value <> "") Then
            Return value
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Batch selection: a single cell grows to its CurrentRegion unless the sheet's contents are
    ''' protected without user-interface-only protection. The width is then capped at
    ''' TS_MAXIMUM_BATCH_FIT_SUBRANGES columns, and the rows are left as they are.
    ''' </summary>
    Public Sub ExtendInputDataRangeBatch(ByRef p_SelectedRange As Range)
        If p_SelectedRange Is Nothing Then Return

        If (p_SelectedRange.Areas.Count > 1) Then
            p_SelectedRange = p_SelectedRange.Areas(1)
        End If
        If XLRange.IsLarge(p_SelectedRange) Then
            p_SelectedRange = p_SelectedRange.Resize(1, 1)
        End If

        If p_SelectedRange.Cells.Count = 1 Then
            With p_SelectedRange.Worksheet
                If Not (.ProtectContents AndAlso Not .ProtectionMode) Then
                    p_SelectedRange = p_SelectedRange.CurrentRegion
                End If
            End With
        End If

        If (p_SelectedRange.Columns.Count > TS_MAXIMUM_BATCH_FIT_SUBRANGES) Then
            p_SelectedRange = XLRange.Resize(p_SelectedRange, p_NewColumnSize:=TS_MAXIMUM_BATCH_FIT_SUBRANGES)
        End If
    End Sub

#End Region

#Region " Transform Excel TS Functions - Workaround PDT-1399 "

    ''' <summary>
    ''' Replaces every outermost time-series function in the cell's formula with literal values. For
    ''' an array formula, each cell of the array gets its own value. Returns False, writing nothing,
    ''' when the formula has no such functions.
    ''' </summary>
    Public Function RemoveTSFunctions(p_Context As RiskContext, p_Cell As Range) As Boolean
        Dim targetCell As Range = If(p_Cell.HasArray, p_Cell.CurrentArray, p_Cell)
        Dim rows As Integer = targetCell.Rows.Count
        Dim columns As Integer = targetCell.Columns.Count
        Dim cells As Integer = rows * columns
        Dim oldFormula As String = XLRange.GetFormulaXLocal(p_Context, p_Cell, False)
        Using parsedExcelFormula As ParsedExcelFormula = New ParsedExcelFormula(p_Context.NativeContext, True, oldFormula)
            ' Sorting by start position lets the loop below detect nesting by comparing end
            ' positions.
            Dim tsFunctions As List(Of ParsedExcelFormula.RiskFunction) = parsedExcelFormula.RiskFunctions.Where(Function(func As ParsedExcelFormula.RiskFunction) func.Token.Types.HasFlag(ParsedExcelFormula.Token.TokenTypes.RiskTimeSeriesFunction)).OrderBy(Function(func As ParsedExcelFormula.RiskFunction) func.Token.Position.Start).ToList()
            If tsFunctions.Count = 0 Then Return False
            ' A function whose end is at or before the last kept end lies inside an earlier kept
            ' one and is dropped. With outer 10-50, inner 20-30 and a later 60-70, the inner one
            ' is removed and the others are kept.
            Dim lastValidPosition As Integer = tsFunctions(0).Token.Position.End
            Dim i As Integer = 1
            While i < tsFunctions.Count
                Dim pos As Integer = tsFunctions(i).Token.Position.End
                If pos <= lastValidPosition Then
                    tsFunctions.RemoveAt(i)
                Else
                    lastValidPosition = pos
                    i += 1
                End If
            End While
            ' Each cell of the target starts from its own copy of the formula text.
            Dim baseFormulas(0 To rows - 1, 0 To columns - 1) As Object
            For r As Integer = 0 To rows - 1
                For c As Integer = 0 To columns - 1
                    baseFormulas(r, c) = oldFormula
                Next
            Next
            ' Working from the last function backward means replacing one segment never shifts the
            ' start positions of the segments still to be replaced.
            For Each tsfunc As ParsedExcelFormula.RiskFunction In Enumerable.Reverse(tsFunctions)
                Dim vals() As Double = RemoveTSFunctions_GeneratePath(p_Context, p_Cell, tsfunc, cells)
                Dim replacement As New TextSegment(tsfunc.Token.Position.Start, tsfunc.Token.Length)
                For r As Integer = 0 To rows - 1
                    For c As Integer = 0 To columns - 1
                        Dim baseFormula As String = DirectCast(baseFormulas(r, c), String)
                        Dim excelLoc As String
                        ' Cells are indexed row-major, matching the path of rows*columns values
                        ' produced for the function.
                        Dim cellIndex As Integer = r * columns + c
                        ' A missing path or a NaN or infinite value is written as the localized
                        ' value-error text instead of a number.
                        If vals Is Nothing OrElse Double.IsNaN(vals(cellIndex)) OrElse Double.IsInfinity(vals(cellIndex)) Then
                            excelLoc = p_Context.ExcelLocalization.ValueErrorText
                        Else
                            excelLoc = New FlexibleValue(p_Context, vals(cellIndex)).ExcelLocalArgument(p_Cell)
                        End If
                        baseFormulas(r, c) = replacement.ReplaceText(baseFormula, excelLoc)
                    Next
                Next
            Next
            ' All per-cell formulas are written back to the target in a single call.
            XLRange.SetFormulaXObjectLocal(p_Context, targetCell, baseFormulas)
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Static resolved values are repeated cyclically to the requested length, so three values for
    ''' length 5 become v0, v1, v2, v0, v1. Without static values, the mean from generated
    ''' statistics is used. Any failure returns Nothing, which the caller turns into error text.
    ''' </summary>
    Private Function RemoveTSFunctions_GeneratePath(p_Context As RiskContext, p_Cell As Range, p_TSFunction As ParsedExcelFormula.RiskFunction, ByVal p_Length As Integer) As Double()
        Dim definition As TSDefinition = TSDefinition.DefinitionFromFormula(p_Context, p_Cell, p_TSFunction)
        Dim value() As Double
        Try
            value = definition.GetResolvedStaticValue()
        Catch
            value = Nothing
        End Try
        If value IsNot Nothing AndAlso value.Length > 0 Then
            Dim orig_values_length As Integer = value.Length
            Dim ret() As Double = New Double(0 To p_Length - 1) {}
            For i As Integer = 0 To p_Length - 1
                ret(i) = value(i Mod orig_values_length)
            Next
            Return ret
        Else
            Try
                Return definition.GenerateStatistics(p_Length, Nothing, Nothing).Mean
            Catch
                Return Nothing
            End Try
        End If
    End Function

#End Region

#End Region

End Module
