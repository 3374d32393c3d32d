Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

''' <summary>
''' Provides utility methods for processing Excel Ranges.
''' </summary>
Public Class XLRange

#Region "Range Functions"

    ''' <summary>
    ''' Determines whether the definition of two ranges is the same.
    ''' </summary>
    ''' <param name="rangeA"></param>
    ''' <param name="rangeB"></param>
    ''' <returns></returns>
    Public Shared Function Equivalent(rangeA As Range, rangeB As Range) As Boolean
        ' Two Nothing ranges are treated as equivalent, and one Nothing range as different.
        If rangeA Is Nothing AndAlso rangeB Is Nothing Then Return True
        If rangeA Is Nothing OrElse rangeB Is Nothing Then Return False

        ' Compares full external A1 addresses, so workbook, sheet and cells must all match. Areas
        ' listed in a different order ("A1,B1" against "B1,A1") compare as different.
        Return rangeA.Address(, , XlReferenceStyle.xlA1, True) = rangeB.Address(, , XlReferenceStyle.xlA1, True)
    End Function

    ''' <summary>
    ''' Returns whether the range includes more than one cell.
    ''' </summary>
    ''' <param name="r"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Version 4.1 improves the speed when iterating over columns
    ''' or rows etc.  However, this function now returns the wrong
    ''' result for the case where the number of cells exceeds number
    ''' Long allows (the range is so large that we don't want to get
    ''' the number of cells).  This is considered acceptable given
    ''' that you'd almost certainly need to page through such a large
    ''' range.
    ''' </remarks>
    Public Shared Function ContainsMultipleCells(r As Range) As Boolean
        If r Is Nothing Then Return False

        On Error Resume Next
        ContainsMultipleCells = (r.Cells.Count > 1)
        ' Error 6 (overflow) from Cells.Count can only mean a very large range, so it is treated
        ' as multiple cells. Other errors leave the result False.
        If Err().Number = 6 Then '6 says the cell count exceeds number supported by Long.  This implies range > 1 cell
            ContainsMultipleCells = True
        End If
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Returns whether the range includes more than p_Count cells.
    ''' </summary>
    ''' <param name="r">Excel Range</param>
    ''' <param name="p_Count">Integer describing the minimum size of the Range test</param>
    Public Shared Function ContainsMoreCellsThan(r As Range, p_Count As Integer) As Boolean
        ' IsLarge is checked first so that Cells.Count is never read on a range big enough to
        ' overflow it. A Nothing range throws from IsLarge.
        If IsLarge(r) Then Return True
        If r.Cells.Count > p_Count Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns whether the range is empty.
    ''' </summary>
    ''' <param name="p_Range"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Works for single cells or multicell ranges.
    ''' </remarks>
    Public Shared Function IsEmpty(p_Range As Range) As Boolean
        If p_Range Is Nothing Then Throw New ArgumentNullException("Range")

        ' COUNTA counts any non-blank cell, including formulas that return "". Such cells make the
        ' range non-empty.
        IsEmpty = (p_Range.Application.WorksheetFunction.CountA(p_Range) = 0)
    End Function

    ''' <summary>
    ''' Returns whether the parent workbook is the same as p_Workbook.
    ''' </summary>
    ''' <param name="p_Range">Excel Range</param>
    ''' <param name="p_Workbook">Excel Workbook</param>
    '''<remarks>
    ''' an ArgumentOutOfRangeException is thrown if p_Workbook is Nothing
    '''</remarks>
    Public Shared Function IsInWorkbook(p_Range As Range, p_Workbook As Workbook) As Boolean
        If p_Range Is Nothing Then Throw New ArgumentNullException("Range")
        If p_Workbook Is Nothing Then Throw New ArgumentOutOfRangeException("Workbook")

        Return XLWorkbook.Equivalent(XLRange.ParentWorkbook(p_Range), p_Workbook)
    End Function

    ''' <summary>
    ''' Returns whether the parent worksheet is the same as p_Worsheet
    ''' </summary>
    ''' <param name="p_Range">Excel Range</param>
    ''' <param name="p_Worksheet">Excel Worksheet</param>
    ''' <remarks>
    ''' An ArgumentOutOfRangeException is thrown if p_Worksheet is Nothing.
    ''' This is to prevent accidental Nothing being treated as Nothing.ActiveSheet.
    ''' </remarks>
    Public Shared Function IsInWorksheet(p_Range As Range, p_Worksheet As Worksheet) As Boolean
        If p_Range Is Nothing Then Throw New ArgumentNullException("Range")
        If p_Worksheet Is Nothing Then Throw New ArgumentOutOfRangeException("Worksheet")

        Return XLWorksheet.Equivalent(XLRange.ParentWorksheet(p_Range), p_Worksheet)
    End Function

    ''' <summary>
    ''' Returns True if input range is of a size that cannot be resolved 
    ''' accurately by simply using the Cells.Count property.
    ''' </summary>
    ''' <param name="p_Range"></param>
    ''' <remarks>
    ''' Cells.Count property returns an integer that cannot accurately represent 
    ''' sizes larger than 2^31 - 1 (approximately 2.1e9), while Excel 2007 
    ''' has 1.7e10 cells.  This returns whether the Range is large enough to force error.
    ''' </remarks>
    Public Shared Function IsLarge(p_Range As Range) As Boolean
        If p_Range Is Nothing Then Throw New ArgumentNullException("Range")
        ' CountLarge does not overflow, so any count above 2,147,483,647 marks a range that
        ' Cells.Count cannot report.
        Return (CLng(p_Range.Cells.CountLarge) > Integer.MaxValue)
    End Function

    Public Shared Function IsDateType(p_Range As Range) As Boolean
        If p_Range Is Nothing Then Throw New ArgumentNullException("Range")

        Dim c As Range
        ' For a multi-cell range, only the top-left cell's format is tested.
        If p_Range.Cells.Count = 1 Then
            c = p_Range
        Else
            c = p_Range.Resize(1, 1)
        End If
        Return Dtools.RiskCellIsFormattedAsDate(c)
    End Function

    ''' <summary>
    ''' Returns the parent worksheet to the Excel Range
    ''' </summary>
    ''' <param name="p_Range">Excel Range</param>
    Public Shared Function ParentWorksheet(p_Range As Range) As Worksheet
        If p_Range Is Nothing Then Return Nothing
        Return DirectCast(p_Range.Parent, Worksheet)
    End Function

    ''' <summary>
    ''' Returns the parent workbook to the Excel Range
    ''' </summary>
    ''' <param name="p_Range">Excel Range</param>
    Public Shared Function ParentWorkbook(p_Range As Range) As Workbook
        If p_Range Is Nothing Then Return Nothing
        ' Assumes the range's parent is a Worksheet whose parent is a Workbook.
        Return DirectCast(DirectCast(p_Range.Parent, Worksheet).Parent, Workbook)
    End Function

    ''' <summary>
    ''' Returns whether two Ranges have at least one cell in common.
    ''' </summary>
    ''' <param name="p_RangeA">Excel Range</param>
    ''' <param name="p_RangeB">Excel Range</param>
    ''' <remarks>If either range is empty, no overlap</remarks>
    Public Shared Function Overlap(p_RangeA As Range, p_RangeB As Range) As Boolean
        Return (Not IsNothing(Intersect(p_RangeA, p_RangeB)))
    End Function

    ''' <summary>
    ''' Returns the intersection of two Ranges.
    ''' </summary>
    Public Shared Function Intersect(p_RangeA As Range, p_RangeB As Range,
                    Optional p_ReturnException As Boolean = False) As Range
        ' Excel's Application.Intersect generates an exception (and throws Error 13) if there is no intersection
        ' or if either input Range is Nothing.

        Intersect = Nothing
        Try
            If p_RangeA Is Nothing Then Throw New ArgumentNullException("p_RangeA")
            If p_RangeB Is Nothing Then Throw New ArgumentNullException("p_RangeB")

            Intersect = p_RangeA.Application.Intersect(p_RangeA, p_RangeB)

        Catch ex As Exception
            ' Unless p_ReturnException is set, a Nothing input and a missing intersection both
            ' give Nothing. Overlap therefore returns False when either range is Nothing.
            If p_ReturnException Then Throw
        End Try
    End Function

    ''' <summary>
    ''' Checks whether the given range has any direct (or all) precedents
    ''' </summary>
    ''' <param name="p_Range">Range to check if it has precedents</param>
    ''' <param name="p_DirectOnly">If True, only checks for direct precedents</param>
    ''' <returns>True if p_Range has (direct) precedents</returns>
    Public Shared Function HasPrecedents(p_Range As Range, p_DirectOnly As Boolean) As Boolean

        If p_Range Is Nothing Then Throw New ArgumentNullException("Range")

        ' Reading Precedents or DirectPrecedents raises an error when there are none. Resume Next
        ' then falls through to the final Return False.
        On Error Resume Next
        If p_DirectOnly Then
            Return (p_Range.DirectPrecedents.Count > 0)
        Else
            Return (p_Range.Precedents.Count > 0)
        End If
        On Error GoTo 0

        Return False
    End Function

    ''' <summary>
    ''' Checks whether the given range has any direct (or all) dependents
    ''' </summary>
    ''' <param name="p_Range">Range to check if it has dependents</param>
    ''' <param name="p_DirectOnly">If True, only checks for direct dependents</param>
    ''' <returns>True if p_Range has dependents</returns>
    Public Shared Function HasDependents(p_Range As Range, p_DirectOnly As Boolean) As Boolean

        If p_Range Is Nothing Then Throw New ArgumentNullException("Range")

        ' Dependents behaves the same way: an error when there are none leads to Return False.
        On Error Resume Next
        If p_DirectOnly Then
            Return (p_Range.DirectDependents.Count > 0)
        Else
            Return (p_Range.Dependents.Count > 0)
        End If
        On Error GoTo 0

        Return False
    End Function

    ''' <summary>
    ''' Returns a collection of Ranges pointing to all the dependent (or precedent) cells of an input cell.
    ''' </summary>
    ''' <param name="p_Range">Range containing one cell to find dependents of</param>
    ''' <param name="p_DoPrecedents">If True returns all precedent cells, if False returns all dependent cells</param>
    ''' <returns>Array of Ranges containing all dependent (or precedent) cells</returns>
    ''' <remarks>
    ''' Implemented by showing the auditing arrows and navigating along each arrow (and each link
    ''' of an arrow pointing to another worksheet) with Excel's NavigateArrow method.
    ''' </remarks>
    Public Shared Function CellDependents(p_Range As Range,
                                    Optional p_DoPrecedents As Boolean = False) As IEnumerable(Of Range)
        ' Finds linked cells by drawing the auditing arrows and walking them with NavigateArrow,
        ' which moves the selection. The caller's selection and ScreenUpdating are saved first so
        ' that Finally can restore them. Any failure returns Nothing, but the cleanup in Finally
        ' still runs.
        Dim outputList As New List(Of Range)
        Dim arrowIndex As Integer
        Dim linkIndex As Integer
        Dim userScreenUpdating As Boolean
        Dim chosenRng As Range = Nothing
        Dim xlApp As Application = Nothing

        Try
            xlApp = p_Range.Application

            userScreenUpdating = xlApp.ScreenUpdating
            ' Provide reference for first ("A1") cell
            chosenRng = CType(xlApp.Selection, Range)
            arrowIndex = 1

            ' Stop flickering while getting precedent cell information
            xlApp.ScreenUpdating = False

            With p_Range
                ' Both arrow sets are drawn, so navigation works in either direction chosen by
                ' p_DoPrecedents.
                .ShowPrecedents()
                .ShowDependents()

                ' The first arrow is followed before the loop test. When arrow 1 exists, this
                ' moves the active cell off the input cell, so the loop body runs.
                NavigateArrow(p_Range, p_DoPrecedents, 1)

                ' While input cell is not reached again
                Do While Not Equivalent(xlApp.ActiveCell, p_Range)
                    ' The loop ends once navigation leaves the active cell on the input cell
                    ' again. Each pass follows the current arrow, records the cell it lands on,
                    ' then moves to the next arrow number.
                    NavigateArrow(p_Range, p_DoPrecedents, arrowIndex)
                    If Not XLWorksheet.Equivalent(CType(xlApp.ActiveSheet, Worksheet), .Worksheet) Then
                        ' On a different worksheet ... check for multiple links
                        linkIndex = 0
                        Do
                            linkIndex = linkIndex + 1
                            ' An arrow to another sheet can carry several links. Links are read
                            ' from 1 upward while probing link n+1 still succeeds, which relies on
                            ' NavigateArrow returning False on failure.
                            NavigateArrow(p_Range, p_DoPrecedents, arrowIndex, linkIndex)
                            outputList.Add(CType(xlApp.Selection, Range))
                        Loop While NavigateArrow(p_Range, p_DoPrecedents, arrowIndex, linkIndex + 1)
                    Else
                        ' In same worksheet
                        outputList.Add(CType(xlApp.Selection, Range))
                    End If

                    ' Get next precedent
                    arrowIndex = arrowIndex + 1
                    NavigateArrow(p_Range, p_DoPrecedents, arrowIndex)
                Loop
            End With

        Catch ex As Exception
            Return Nothing

        Finally
            If p_Range IsNot Nothing Then
                ' Runs on success and on failure. It removes the arrows, restores screen updating
                ' and puts the user's original selection back, because the navigation above
                ' replaced it.
                XLRange.ParentWorksheet(p_Range).ClearArrows()
            End If
            If xlApp IsNot Nothing Then
                xlApp.ScreenUpdating = userScreenUpdating
            End If
            If chosenRng IsNot Nothing Then
                XLRange.SetAsSelection(chosenRng, False)
            End If
        End Try

        Return outputList.ToArray()
    End Function

    ''' <summary>
    ''' Used for an auditing function. Chooses the next cell in an audit trail or the arrows.
    ''' </summary>
    ''' <param name="p_Range">Range to find the relative cell of</param>
    ''' <param name="p_TowardPrecedent">The direction in which to navigate.</param>
    ''' <param name="p_ArrowNumber">Which arrow number is getting precedents or dependents</param>
    ''' <param name="p_LinkNumber">Used when the precedents are on a different worksheet</param>
    ''' <returns>Returns True if successful, otherwise returns False if precedent/dependent doesn't exists</returns>
    ''' <remarks>
    ''' Gets the cell of the range one value is dependent upon or depends upon that value.
    ''' Any error while navigating is caught and reported as False.
    ''' </remarks>
    Private Shared Function NavigateArrow(ByRef p_Range As Range, p_TowardPrecedent As Boolean,
                                    Optional p_ArrowNumber As Object = Nothing,
                                    Optional p_LinkNumber As Object = Nothing) As Boolean

        Try
            ' The arguments are Object so that a missing arrow or link number is left out of the
            ' call instead of being passed as 0. The four branches cover each combination.
            If p_ArrowNumber Is Nothing And p_LinkNumber Is Nothing Then
                p_Range.NavigateArrow(p_TowardPrecedent)
            End If
            If p_ArrowNumber IsNot Nothing And p_LinkNumber Is Nothing Then
                p_Range.NavigateArrow(p_TowardPrecedent, p_ArrowNumber)
            End If
            If p_ArrowNumber Is Nothing And p_LinkNumber IsNot Nothing Then
                p_Range.NavigateArrow(p_TowardPrecedent, LinkNumber:=p_LinkNumber)
            End If
            If p_ArrowNumber IsNot Nothing And p_LinkNumber IsNot Nothing Then
                p_Range.NavigateArrow(p_TowardPrecedent, p_ArrowNumber, p_LinkNumber)
            End If

            Return True

        Catch ex As Exception
            ' Every error becomes False. CellDependents uses this False as its signal that there
            ' are no more links.
            Return False
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Returns the cell at the specified index in a given cell range.
    ''' </summary>
    ''' <param name="p_Range">Excel Range</param>
    ''' <param name="p_Row">Index of the cell to be retrieved</param>
    ''' <param name="p_Column">Index of the cell to be retrieved</param>
    ''' <remarks>
    ''' This provides a slightly more efficient way to access cells within a range 
    ''' though may slow down if iterating through cells and the range has been
    ''' reset each iteration
    ''' </remarks>
    Public Shared Function Cell(p_Range As Range, p_Row As Integer, p_Column As Integer) As Range
        If p_Range Is Nothing Then Return Nothing
        Return CType(p_Range.Cells(p_Row, p_Column), Range)
    End Function

    ''' <summary>
    ''' Returns the cell at the specified index in a given worksheet.
    ''' </summary>
    ''' <param name="p_Worksheet"></param>
    ''' <param name="p_Row"></param>
    ''' <param name="p_Column"></param>
    ''' <returns></returns>
    Public Shared Function Cell(p_Worksheet As Worksheet, p_Row As Integer, p_Column As Integer) As Range
        If p_Worksheet Is Nothing Then Throw New ArgumentNullException("p_Worksheet")
        Return CType(p_Worksheet.Cells(p_Row, p_Column), Range)
    End Function

    ''' <summary>
    ''' Returns the cell at the specified index in a given cell range.
    ''' </summary>
    ''' <param name="p_Range">Excel Range</param>
    ''' <param name="p_Index">The row-wise index of the cell to be retrieved</param>
    ''' <remarks>
    ''' This provides a slightly more efficient way to access cells within a range 
    ''' though may slow down if iterating through cells and the range has been
    ''' reset each iteration
    ''' </remarks>
    Public Shared Function Cell(p_Range As Range, p_Index As Integer) As Range
        If p_Range Is Nothing Then Return Nothing
        ' The index counts row by row from 1.
        Return CType(p_Range.Cells(p_Index), Range)
    End Function

    ''' <summary>
    ''' Offsets a given Range by an number of rows and columns.
    ''' </summary>
    ''' <param name="p_Range">Excel Range object</param>
    ''' <param name="p_RowOffset">Integer (may be negative) indicating the amount to offset the Range by in 
    ''' the direction of the rows</param>
    ''' <param name="p_ColumnOffset">Integer (may be negative) indicating the amount to offset the Range by in
    ''' the direction of the columns</param>
    ''' <returns>An offset Range with the same size as the input Range</returns>
    ''' <remarks>
    ''' Excel's own Offset runs into problems (overflow error) if it's asked to offset
    ''' too far so we're providing a safe way to do this.
    ''' </remarks>
    Public Shared Function Offset(p_Range As Range,
                        Optional p_RowOffset As Long = 0,
                        Optional p_ColumnOffset As Long = 0) As Range

        If p_Range Is Nothing Then Throw New ArgumentNullException("Range")
        If p_Range.Areas.Count > 1 Then Throw New ArgumentException("Range must not be disjoint.")

        ' Long arithmetic keeps the sums clear of Integer overflow. The new block is built from
        ' two corner cells of the parent sheet, so it keeps the input size. For example, B2:C4
        ' offset by (1, 2) becomes D3:E5.
        Dim topLeftRow As Long = p_Range.Row + p_RowOffset
        Dim topLeftColumn As Long = p_Range.Column + p_ColumnOffset
        Dim botRightRow As Long = topLeftRow + p_Range.Rows.Count - 1
        Dim botRightColumn As Long = topLeftColumn + p_Range.Columns.Count - 1

        Dim parentSheet As Worksheet = CType(p_Range.Parent, Worksheet)

        ' Corners outside the sheet still reach Worksheet.Cells and fail there.
        Return parentSheet.Range(parentSheet.Cells(topLeftRow, topLeftColumn),
                                parentSheet.Cells(botRightRow, botRightColumn))
    End Function

    ''' <summary>
    ''' Increases or decreases the size of a given Range starting at the top left cell.
    ''' </summary>
    ''' <param name="p_Range">Excel Range object</param>
    ''' <param name="p_NewRowSize">An integer providing the new desired row size</param>
    ''' <param name="p_NewColumnSize">An integer providing the new desired column size</param>
    ''' <returns>A resized Range</returns>
    Public Shared Function Resize(p_Range As Range,
                                    Optional p_NewRowSize As Integer = System.Int32.MinValue,
                                    Optional p_NewColumnSize As Integer = System.Int32.MinValue) As Range

        If p_Range Is Nothing Then Throw New ArgumentNullException("Range")
        If p_Range.Areas.Count > 1 Then Throw New ArgumentException("Range cannot be disjoint.")
        ' Int32.MinValue is the "not given" marker and keeps the current size. Any other value of
        ' zero or less is rejected.
        If p_NewRowSize = System.Int32.MinValue Then
            p_NewRowSize = p_Range.Rows.Count
        ElseIf p_NewRowSize <= 0 Then
            Throw New ArgumentOutOfRangeException("NewRowSize")
        End If
        If p_NewColumnSize = System.Int32.MinValue Then
            p_NewColumnSize = p_Range.Columns.Count
        ElseIf p_NewColumnSize <= 0 Then
            Throw New ArgumentOutOfRangeException("NewColumnSize")
        End If

        Dim topLeftRow As Long = p_Range.Row
        Dim topLeftColumn As Long = p_Range.Column
        ' The top-left cell stays fixed. For B2 resized to 3 rows and 2 columns the result is
        ' B2:C4.
        Dim botRightRow As Long = topLeftRow + p_NewRowSize - 1
        Dim botRightColumn As Long = topLeftColumn + p_NewColumnSize - 1

        Dim parentSheet As Worksheet = CType(p_Range.Parent, Worksheet)

        Return parentSheet.Range(parentSheet.Cells(topLeftRow, topLeftColumn),
                                parentSheet.Cells(botRightRow, botRightColumn))
    End Function

    ''' <summary>
    ''' Checks whether a resized range fits onto the spreadsheet.
    ''' </summary>
    ''' <param name="p_Range">Excel Range to check</param>
    ''' <param name="p_RequiredSize">Must be positive</param>
    ''' <returns>True if p_Range.Resize(p_RequiredSize) fits on the spreadsheet, false otherwise</returns>
    Public Shared Function ResizeFitsOnSpreadsheet(p_Range As Range, p_RequiredSize As RangeSize) As Boolean
        If p_Range Is Nothing Then Throw New ArgumentNullException("Range")
        If p_RequiredSize.NumRows <= 0 Or p_RequiredSize.NumColumns <= 0 Then Throw New ArgumentOutOfRangeException("RequiredSize")

        Dim maxRow As Integer = p_Range.Worksheet.Rows.Count
        Dim maxColumn As Integer = p_Range.Worksheet.Columns.Count

        ' True only when the bottom-right corner of the resized block lies on the sheet. On a
        ' sheet with 1,048,576 rows, a range starting at row 1,048,570 fits at most 7 rows.
        Return (p_Range.Row + p_RequiredSize.NumRows - 1 <= maxRow) And
            (p_Range.Column + p_RequiredSize.NumColumns - 1 <= maxColumn)
    End Function

    ''' <summary>
    ''' Returns the union of two Ranges.
    ''' </summary>
    ''' <param name="p_RangeA">Excel Range</param>
    ''' <param name="p_RangeB">Excel Range</param>
    Public Shared Function Union(p_RangeA As Range, p_RangeB As Range) As Range
        ' Avoids possible exception (or incorrect range) from Application.Union
        If p_RangeA Is Nothing And p_RangeB Is Nothing Then
            Union = Nothing
        ElseIf p_RangeA Is Nothing Then
            Union = p_RangeB
        ElseIf p_RangeB Is Nothing Then
            Union = p_RangeA
        ElseIf p_RangeA.Worksheet Is p_RangeB.Worksheet Then
            ' Ranges on different sheets give Nothing instead of an exception.
            Union = p_RangeA.Application.Union(p_RangeA, p_RangeB)
        Else
            ' The Ranges are on different worksheets!
            Union = Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns a sub-set Range after applying the Range.SpecialCells method on the input Range.
    ''' </summary>
    ''' <param name="p_Range">Excel Range</param>
    ''' <param name="p_CellType">Type of cell to find. See Excel's XlCellType for details.</param>
    ''' <param name="p_Value">Optional value (e.g for error type)</param>
    ''' <returns></returns>
    ''' <remarks>Excel docs for SpecialCells said it returns Nothing if value is not found but it doesn't.</remarks>
    Public Shared Function SpecialCells(p_Range As Range,
                                        p_CellType As XlCellType,
                                        Optional p_Value As Object = Nothing) As Range
        Try
            ' The COMException raised when no cells match becomes Nothing. Other exceptions
            ' propagate.
            If p_Value Is Nothing Then
                Return p_Range.SpecialCells(p_CellType)
            Else
                Return p_Range.SpecialCells(p_CellType, p_Value)
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            ' Handled error - will get this if the value wasn't found
            Return Nothing
        End Try
    End Function

#Region "Converting to and Reading from a string-style definition"

    ''' <summary>
    ''' Converts an Excel Range output into its localized string equivalent 
    ''' (normally with $ signs) as displayed in dialogs.
    ''' </summary>
    ''' <param name="r">An instance of <see cref="Range">Range</see> to convert</param>
    ''' <returns>String representing the input Range</returns>
    ''' <remarks>
    ''' This is the format for how ranges are shown in dialogs.
    ''' </remarks>
    Public Shared Function ToDialogDisplayString(r As Range) As String
        If r Is Nothing Then Return ""

        ' The address is relative to the active sheet. It reads "$A$1" on the active sheet and
        ' "Sheet2!$A$1" elsewhere, in localized form.
        Return DequalifiedAddress(r, CType(r.Application.ActiveSheet, Worksheet), True, False)
    End Function

    Public Shared Function ToDialogDisplayString_SupportExcelNames(r As Range) As String

        ' A visible defined name, when one exists, is shown instead of the address.
        ToDialogDisplayString_SupportExcelNames = GetExcelDefinedNameIfVisible(r)
        If ToDialogDisplayString_SupportExcelNames = "" Then
            ToDialogDisplayString_SupportExcelNames = ToDialogDisplayString(r)
        End If

    End Function

    ''' <summary>
    ''' Converts from an Excel Range output into its localized string equivalent 
    ''' (normally with $ signs) as displayed in dialogs.
    ''' </summary>
    ''' <param name="s">String in the format of the localized string</param>
    ''' <param name="xlApp">Excel Application object</param>
    ''' <returns>A new <see cref="Range">Range</see> represented by the input string</returns>
    Public Shared Function FromDialogDisplayString(s As String,
                                        xlApp As Application) As Range

        s = Trim(s)

        If xlApp Is Nothing Then Throw New ArgumentNullException("xlApp")
        If s = "" Then
            FromDialogDisplayString = Nothing
            Exit Function
        End If

        ' Use the sheet address if toplevel address in string
        Dim evaluationWS As Worksheet
        On Error Resume Next
        ' The sheet named in the string is used as the evaluation context, so unqualified parts
        ' resolve there. Any failure here falls back to the active sheet.
        evaluationWS = XLRange.EvaluationSheetFromRangeString(s, CType(CType(xlApp.ActiveSheet, Worksheet).Parent, Workbook))
        On Error GoTo 0
        If evaluationWS Is Nothing Then evaluationWS = CType(xlApp.ActiveSheet, Worksheet)

        ' Carefully go from localized string to Range
        s = Replace(s, CStr(xlApp.International(XlApplicationInternational.xlListSeparator)), ",")
        ' The local list separator is swapped for "," because Evaluate takes US syntax. A failed
        ' evaluation, or a result that is not a Range, gives Nothing.
        On Error Resume Next
        FromDialogDisplayString = CType(evaluationWS.Evaluate(s), Range)
        If Err().Number <> 0 Then FromDialogDisplayString = Nothing
        On Error GoTo 0

    End Function

    ''' <summary>
    ''' Converts from the US-English string representation used by Excel macros 
    ''' help to the Excel Range it represents.
    ''' </summary>
    ''' <param name="s">String in the format of a macro defined Range (using Comma for delimiters)</param>
    ''' <param name="worksheetContext">A Worksheet used to contextually dequalify the input string</param>
    ''' <returns>A new instance of a <see cref="Range">Range</see> representing the input string</returns>
    Public Shared Function FromUSEnglishString(s As String, worksheetContext As Worksheet) As Range

        If worksheetContext Is Nothing Then Throw New ArgumentNullException("worksheetContext")
        ' A1 reference style is required. This call then evaluates the A1-style string against the
        ' resolved sheet.
        If worksheetContext.Application.ReferenceStyle = XlReferenceStyle.xlR1C1 Then
            Throw New InvalidOperationException("Operation requires Excel to be useing A1 reference style.")
        End If

        s = Trim(s)
        If s = "" Then
            FromUSEnglishString = Nothing
            Exit Function
        End If

        Try
            ' Setup a sheet in case the input s is addressed at the sheet level rather than given a sheet name in the ws context
            Dim evaluationWS As Worksheet = XLRange.EvaluationSheetFromRangeString(s, CType(worksheetContext.Parent, Workbook))
            ' A string without a resolvable sheet is evaluated on worksheetContext. Any failure,
            ' including a result that is not a Range, gives Nothing.
            If evaluationWS Is Nothing Then evaluationWS = worksheetContext

            ' Convert the text representation to a Range
            FromUSEnglishString = CType(evaluationWS.Evaluate(s), Range)
        Catch ex As Exception
            FromUSEnglishString = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts from the string representation used by the active users 
    ''' settings to the Excel Range it represents.
    ''' </summary>
    ''' <param name="p_DefinitionString">String according to local specified users Windows Region and Language
    '''  settings</param>
    ''' <param name="p_WorksheetContext">A Worksheet used for the worksheet context</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Translates to US formatting from current Excel settings and then calls XLRange.FromUSEnglishString
    ''' </remarks>
    Public Shared Function FromLocalString(p_DefinitionString As String,
                                        p_WorksheetContext As Worksheet) As Range

        If p_WorksheetContext Is Nothing Then Throw New ArgumentNullException("WorksheetContext")

        Dim xlApp As Application = p_WorksheetContext.Application
        ' Replace using unlikely to occur substrings
        p_DefinitionString = Replace(p_DefinitionString, CStr(xlApp.International(XlApplicationInternational.xlListSeparator)), Chr(1))
        p_DefinitionString = Replace(p_DefinitionString, CStr(xlApp.International(XlApplicationInternational.xlDecimalSeparator)), Chr(2))
        p_DefinitionString = Replace(p_DefinitionString, CStr(xlApp.International(XlApplicationInternational.xlRowSeparator)), Chr(3))
        p_DefinitionString = Replace(p_DefinitionString, CStr(xlApp.International(XlApplicationInternational.xlColumnSeparator)), Chr(4))
        p_DefinitionString = Replace(p_DefinitionString, CStr(xlApp.International(XlApplicationInternational.xlAlternateArraySeparator)), Chr(5))
        ' Replace in desired symbols
        p_DefinitionString = Replace(p_DefinitionString, Chr(1), ",")
        p_DefinitionString = Replace(p_DefinitionString, Chr(2), ".")
        p_DefinitionString = Replace(p_DefinitionString, Chr(3), ";")
        p_DefinitionString = Replace(p_DefinitionString, Chr(4), ",")
        ' The alternate array separator is mapped only when the decimal separator collides with
        ' the column or row separator. It takes the US symbol of whichever separator it stands in
        ' for.
        If CStr(xlApp.International(XlApplicationInternational.xlDecimalSeparator)) = CStr(xlApp.International(XlApplicationInternational.xlColumnSeparator)) Then
            p_DefinitionString = Replace(p_DefinitionString, Chr(5), ",")
        ElseIf CStr(xlApp.International(XlApplicationInternational.xlDecimalSeparator)) = CStr(xlApp.International(XlApplicationInternational.xlRowSeparator)) Then
            p_DefinitionString = Replace(p_DefinitionString, Chr(5), ";")
        End If
        xlApp = Nothing
        Return XLRange.FromUSEnglishString(p_DefinitionString, p_WorksheetContext)
    End Function

    ''' <summary>
    ''' If a Range style string is addressed at the Top Level, try to find the worksheet
    ''' associated with the sheet.
    ''' </summary>
    ''' <param name="s">A worksheet delimited string. Required for evaluation function.</param>
    ''' <param name="referenceWorkbook">Used for contextual name resolution</param>
    ''' <returns>Nothing if string is not referencing a specific resolvable worksheet, 
    ''' the <see cref="Worksheet">Worksheet</see> otherwise</returns>
    Private Shared Function EvaluationSheetFromRangeString(s As String,
                                             referenceWorkbook As Workbook) As Worksheet
        ' Reads the sheet part before the last "!". Accepted forms are "[Book]Sheet" (a sheet in
        ' that open workbook), "[Book]" alone (the first sheet of that workbook) and "Sheet". A
        ' plain name is tried as a sheet of referenceWorkbook first, then as an open workbook
        ' whose first sheet is used. Any failure or unmatched name gives Nothing, and callers then
        ' fall back to their own context sheet.
        Try
            ' Extract the worksheet name from the string.

            ' It is of the form COMPONENT!Ref and will have a single "!" separating it from the
            ' Range reference that may be a defined name or A1 style range address string
            ' The worksheet component is of two forms
            '    SHEETNAME
            '    [WORKBOOK_NAME]SHEETNAME
            Dim searchIx As Integer = s.LastIndexOf("!")
            ' The test is < 1 rather than < 0, so a "!" at position 0 (no sheet text before it)
            ' also counts as no sheet part.
            If searchIx < 1 Then Return Nothing

            Dim bookAndSheetComponent As String = s.Substring(0, searchIx)

            ' Remove a leading "=" and the quotes around the component
            bookAndSheetComponent = StringUtil.RemoveLeadingString(bookAndSheetComponent, "=")
            ' "'[Book1.xlsx]Data'!A1" gives the component "[Book1.xlsx]Data" after the leading "="
            ' and the outer quotes are stripped.
            bookAndSheetComponent = StringUtil.RemoveLeadingString(bookAndSheetComponent, "'")
            bookAndSheetComponent = StringUtil.RemoveTrailingString(bookAndSheetComponent, "'")

            'Get workbook name

            Dim workbook_LeftBracketIndex As Integer = bookAndSheetComponent.IndexOf("[")
            Dim workbook_RightBracketIndex As Integer = bookAndSheetComponent.LastIndexOf("]")
            ' The bracket must open the component, and the closing bracket must sit beyond index 1
            ' so that the workbook name is at least one character.
            If workbook_LeftBracketIndex = 0 And
                workbook_RightBracketIndex > 1 Then

                Dim workbookName As String = bookAndSheetComponent.Substring(workbook_LeftBracketIndex + 1, (workbook_RightBracketIndex - workbook_LeftBracketIndex - 1))
                Dim targetWorkbook As Workbook
                ' Use workbook name in string to get the workbook the reference refers to
                If XLWorkbook.Exists(referenceWorkbook.Application, workbookName) = False Then Return Nothing
                targetWorkbook = referenceWorkbook.Application.Workbooks(workbookName)

                ' If the component ends with the workbook name, it means "1st sheet" in the workbook
                If workbook_RightBracketIndex = bookAndSheetComponent.Length - 1 Then
                    ' A component that ends at "]" names only a workbook, and this maps to its
                    ' first worksheet.
                    Return CType(targetWorkbook.Worksheets(1), Worksheet)
                End If

                ' Otherwise the sheet name follows the workbook name
                Dim sheetName As String = bookAndSheetComponent.Substring(workbook_RightBracketIndex + 1)
                If XLWorksheet.Exists(targetWorkbook, sheetName) Then
                    Return CType(targetWorkbook.Worksheets(sheetName), Worksheet)
                Else
                    Return Nothing
                End If
            End If

            ' Finally, the form "SHEETNAME"
            ' Try the local workbook first
            If XLWorksheet.Exists(referenceWorkbook, bookAndSheetComponent) Then Return CType(referenceWorkbook.Worksheets(bookAndSheetComponent), Worksheet)
            ' Perhaps a workbook of that name ?
            If XLWorkbook.Exists(referenceWorkbook.Application, bookAndSheetComponent) Then Return CType(referenceWorkbook.Application.Workbooks(bookAndSheetComponent).Worksheets(1), Worksheet)
            Return Nothing

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts a range address of any supported type to an Excel Range.
    ''' </summary>
    ''' <param name="s">String containing a range address in the form used by Excel when using the INDIRECT function</param>
    ''' <param name="p_ExcelApplication">The Excel Application</param>
    ''' <returns>
    ''' An instance of a <see cref="Range">Range</see> 
    ''' or Nothing if the string is invalid
    ''' </returns>
    Public Shared Function FromFullyQualifiedString(s As String,
                                        p_ExcelApplication As Application) As Range
        Try
            ' Evaluate at the application level resolves unqualified references against the active
            ' sheet. Any failure or result that is not a Range gives Nothing.
            Return CType(p_ExcelApplication.Evaluate(s), Range)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts an Excel Range output into its localized string equivalent 
    ''' (normally without $ signs) so it can be used with a function returning a range
    ''' </summary>
    ''' <param name="r">Excel Range to convert</param>
    ''' <param name="wsContext">Worksheet to use as a basis for contextual dequalification</param>
    ''' <param name="inLocalizedFormat">Whether to convert to a localized string</param>
    ''' <param name="absolute">Whether to use absolute references</param>
    ''' <param name="p_ReturnDefinedNameIfAvailable">An optional parameter, if True, the name will be returned rather than the address</param>
    ''' <returns>String representing the input Range that can be used with a function</returns>
    Public Shared Function DequalifiedAddress(r As Range,
                                            wsContext As Worksheet,
                                            Optional inLocalizedFormat As Boolean = False,
                                            Optional absolute As Boolean = True,
                                            Optional p_ReturnDefinedNameIfAvailable As Boolean = False) As String

        ' This overload applies one absolute flag to both rows and columns, and the flag defaults
        ' to True. The other overload defaults both to False.
        Return DequalifiedAddress(wsContext, r, inLocalizedFormat, absolute, absolute, p_ReturnDefinedNameIfAvailable)

    End Function

    Public Shared Function DequalifiedAddress(wsContext As Worksheet,
                                        r As Range,
                                        inLocalizedFormat As Boolean,
                                        Optional rowAbsolute As Boolean = False,
                                        Optional colAbsolute As Boolean = False,
                                        Optional p_ReturnDefinedNameIfAvailable As Boolean = False) As String
        If r Is Nothing Then Throw New ArgumentNullException("r")
        If wsContext Is Nothing Then Throw New ArgumentNullException("wsContext")

        If p_ReturnDefinedNameIfAvailable Then
            Try
                Dim userDefinedRangeName As String = XLRange.GetExcelDefinedNameIfVisible(r)
                If Not String.IsNullOrEmpty(userDefinedRangeName) Then Return userDefinedRangeName
            Catch

            End Try
        End If

        Dim retVal As String

        ' On the context sheet the address has no sheet or book prefix, e.g. "$K$13:$K$17".
        If wsContext Is r.Parent Then
            ' worksheet is in same workbook and same context
            ' @RISK.RiskOutput(Range:=DiscountFactorsWithDefault1)
            ' can be dequalified to 
            ' @RISK.RiskOutput(Range:=$K$13:$K$17)
            ' R1C1 style is not dequalified due to lack of readability of both formats 
            '-----------------------------
            If inLocalizedFormat Then
                retVal = r.AddressLocal(rowAbsolute, colAbsolute, XlReferenceStyle.xlA1, False)
            Else
                retVal = r.Address(rowAbsolute, colAbsolute, XlReferenceStyle.xlA1, False)
            End If
        Else
            ' worksheet is in different workbook name - dequalifaction not apt here.
            '-----------------------------
            If inLocalizedFormat Then
                retVal = r.AddressLocal(rowAbsolute, colAbsolute, XlReferenceStyle.xlA1, True)
            Else
                retVal = r.Address(rowAbsolute, colAbsolute, XlReferenceStyle.xlA1, True)
            End If
            ' worksheet is in same workbook name 
            '-----------------------------
            If wsContext.Parent Is CType(r.Parent, Worksheet).Parent Then
                ' On another sheet of the same workbook, the "[Book]" part is cut out of the
                ' external address. "'[Book1.xlsx]Sheet 2'!$A$1" becomes "'Sheet 2'!$A$1".
                Dim n1 As Integer = retVal.IndexOf("[")
                Dim n2 As Integer = retVal.IndexOf("]")
                ' found "["  or "]" and "[" comes before "]"
                If n1 > -1 And n2 > -1 And n2 > n1 Then
                    retVal = retVal.Remove(n1, n2 - n1 + 1)
                End If
            End If

        End If
        Return retVal
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    Public Shared Function DequalifiedAddress_SupportExcelNames(r As Range, wsContext As Worksheet, inLocalizedFormat As Boolean, absolute As Boolean) As String
        DequalifiedAddress_SupportExcelNames = GetExcelDefinedNameIfVisible(r)
        If DequalifiedAddress_SupportExcelNames = "" Then
            DequalifiedAddress_SupportExcelNames = DequalifiedAddress(r, wsContext, inLocalizedFormat, absolute)
        End If
    End Function

    ''' <summary>
    ''' Removes the top level string from the range address.  Should only be called on refs in same worksheet.
    ''' </summary>
    ''' <param name="s"></param>
    ''' <returns></returns>
    ''' <remarks>If the string has no "!", returns the original string</remarks>
    Public Shared Function DequalifiedRangeReference(s As String) As String
        Dim n As Integer = s.LastIndexOf("!")
        ' A "!" as the last character, or no "!" at all, returns the input unchanged instead of an
        ' empty string. "Sheet1!A1:B2" gives "A1:B2".
        If n < 0 Or
             n >= s.Length - 1 Then Return s
        Return s.Substring(n + 1)
    End Function

    ''' <summary>
    ''' Returns the string Address of a range minus the workbook context.
    ''' </summary>
    ''' <param name="p_Range"></param>
    ''' <param name="wbContext"></param>
    ''' <param name="p_LocalAddress"></param>
    ''' <param name="p_AbsoluteRange"></param>
    ''' <param name="p_ReturnDefinedNameIfAvailable">An optional parameter, if True, the name will be returned rather than the address</param>
    ''' <returns></returns>
    ''' <remarks>Does not dequalify the worksheet name.</remarks>
    Public Shared Function GetWorkbookDequalifiedAddress(p_Range As Range, wbContext As Workbook,
            Optional p_LocalAddress As Boolean = True,
            Optional p_AbsoluteRange As Boolean = False,
            Optional p_ReturnDefinedNameIfAvailable As Boolean = False) As String

        If p_Range Is Nothing Then Throw New ArgumentNullException
        If wbContext Is Nothing Then Throw New ArgumentNullException

        If p_ReturnDefinedNameIfAvailable Then
            Try
                Dim userDefinedRangeName As String = XLRange.GetExcelDefinedNameIfVisible(p_Range)
                If Not String.IsNullOrEmpty(userDefinedRangeName) Then Return userDefinedRangeName
            Catch

            End Try
        End If

        Dim regionAddress As String
        If p_LocalAddress Then
            regionAddress = p_Range.AddressLocal(p_AbsoluteRange, p_AbsoluteRange, XlReferenceStyle.xlA1, True)
        Else
            regionAddress = p_Range.Address(p_AbsoluteRange, p_AbsoluteRange, XlReferenceStyle.xlA1, True)
        End If

        ' First, name is specified, eg. [Book.xls]Sheet!A1
        ' Substitute the workbook name with blank
        Dim workbookName As String = wbContext.Name
        ' Only "[Name]" of wbContext is removed, and the sheet part stays. A range in another
        ' workbook keeps its full prefix.
        Return regionAddress.Replace("[" & workbookName & "]", String.Empty)
    End Function

    ''' <summary>
    ''' Returns a range's defined name if visible; otherwise returns ""
    ''' </summary>
    ''' <param name="p_Range"></param>
    ''' <param name="p_StripUnderscoreSigns"></param>
    ''' <returns></returns>
    Public Shared Function GetExcelDefinedNameIfVisible(p_Range As Range,
                Optional p_StripUnderscoreSigns As Boolean = False) As String
        Dim definedName As String = ""
        ' Any failure reading the range's name gives "", as does a hidden name. Callers use "" to
        ' mean "fall back to the address".
        Try
            Dim rangeName As Name = CType(p_Range.Name, Name)
            If rangeName.Visible Then
                definedName = rangeName.Name
            End If
            If p_StripUnderscoreSigns Then
                ' Underscores become spaces, e.g. "Sales_Total" becomes "Sales Total".
                definedName = definedName?.Replace("_"c, " "c)
            End If
        Catch ex As Exception
            Return definedName
        End Try

        Return definedName
    End Function

#End Region

    Public Shared Function ValueAsString(p_Cell As Range) As String
        Dim v As Object = p_Cell.Value()
        If v Is Nothing Then Return Nothing
        Try
            Return CStr(v)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    '-------------------------------------------------------------------------------
    ' ContainsDuplicateValues
    '-------------------------------------------------------------------------------
    Public Shared Function ContainsDuplicateValues(r As Range) As Boolean

        'Establish a default value
        Dim returnValue As Boolean = False
        ' Values are compared as text, so 1 and "1" count as duplicates. The comparison is
        ' case-sensitive, so "a" and "A" do not. Blank cells and error values are ignored.
        Dim unique As New Dictionary(Of String, String)

        For Each thisCell As Range In r.Cells
            If Not XLRange.IsEmpty(thisCell) Then
                If Not XLApplication.IsExcelErrorValue(thisCell.Value()) Then
                    Dim cellValue As String = XLRange.ValueAsString(thisCell)
                    If cellValue IsNot Nothing Then
                        If unique.ContainsKey(cellValue) Then
                            Return True
                        Else
                            unique.Add(cellValue, cellValue)
                        End If
                    End If
                End If
            End If
        Next thisCell
        Return returnValue
    End Function

    Public Shared Function ContentType(p_Cell As Range,
                        p_ResolveDegenerateFormulas As Boolean,
                        p_Context As AddinContext) As CellContentType

        If ContainsMultipleCells(p_Cell) Then Throw New ArgumentException("Single cell range required.")

        If CType(p_Cell.HasFormula, Boolean) Then
            ' With p_ResolveDegenerateFormulas False, any formula counts as RangeOrFormula.
            ' Otherwise a formula that reduces to a constant, such as =5, is classified by that
            ' constant.
            If Not p_ResolveDegenerateFormulas Then Return CellContentType.RangeOrFormula
            ' The local formula text is parsed without its leading "=". A parse failure is
            ' reported as OtherValue.
            Dim formula As String = StringUtil.RemoveLeadingString(CType(p_Cell.FormulaLocal, String), "=")
            Try
                Dim value As FlexibleValue =
                    FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_Cell, formula,
                        FlexibleValueAllowedType.All)
                'If definitely a range or in doubt, return RangeOrFormula
                If value.Source <> FlexibleValueSource.Value Then Return CellContentType.RangeOrFormula
                'Otherwise, a value
                If value.Type = BasicValueType.Number Then Return CellContentType.NumericValue
                If value.Type = BasicValueType.DateTime Then Return CellContentType.DateValue
                Return CellContentType.OtherValue
            Catch
                ' Expression wouldn't parse cleanly
                Return CellContentType.OtherValue
            End Try
        End If

        Dim v As Object = p_Cell.Value()
        ' A date value is not numeric to IsNumeric, so dates reach the IsDate test.
        ' Numeric-looking text such as "12" counts as numeric.
        If IsNumeric(v) Then Return CellContentType.NumericValue
        If IsDate(v) Then Return CellContentType.DateValue
        If v Is Nothing Then Return CellContentType.EmptyCell
        If TypeOf v Is String Then Return CellContentType.TextCell
        Return CellContentType.OtherValue

    End Function

    ''' <summary>
    ''' Returns a one-dimensional string-array reflecting the contents of the 
    ''' Range which must be a single row.
    ''' </summary>
    ''' <param name="p_Range">Excel range to extract the values from</param>
    ''' <returns>String array containing contents of the given range (in order)</returns>
    ''' <remarks>
    ''' Intended for use when a range of text cells is used as an enum for a DT.
    ''' Should work with blanks.
    ''' </remarks>
    Public Shared Function Get1DStringArrayFromRow(p_Range As Range) As String()

        Dim xl As Object(,)
        Dim rowCount As Integer = p_Range.Rows.Count
        Dim colCount As Integer = p_Range.Columns.Count

        If rowCount <> 1 Then
            Throw New ArgumentException("Range")
        End If
        Dim v As Object = p_Range.Value
        If TypeOf v Is Object(,) Then
            xl = CType(v, Object(,))
        Else
            xl = New Object(1, 1) {}
            xl(1, 1) = v
        End If
        Dim m As Integer = xl.GetLength(0)
        Dim n As Integer = xl.GetLength(1)

        Dim d(colCount - 1) As String
        For c As Integer = 0 To colCount - 1
            ' Value gives a 1-based array, so element (1, c+1) is column c of the row.
            d(c) = CStr(xl(1, c + 1))
        Next

        Return d

    End Function

    Public Shared Function CellToDouble(p_Cell As Range,
        Optional errorReturnValue As Double = Double.NaN) As Double
        If p_Cell Is Nothing Then Throw New ArgumentNullException("p_Cell")
        If CInt(p_Cell.CountLarge) > 1 Then Throw New ArgumentException("p_Cell")

        ' An empty cell reads as 0, not as the error value.
        If p_Cell.Value Is Nothing Then Return 0 'Empty cell will convert to Zero
        If XLApplication.IsExcelErrorValue(p_Cell.Value) Then Return errorReturnValue

        Try
            ' Value2 returns dates as serial numbers and currency as Double. Text that CDbl can
            ' parse converts, and other text returns errorReturnValue.
            Return CDbl(p_Cell.Value2)      'Use Value 2 to avoid Type casting from Currency and Date.
        Catch ex As Exception
            Return errorReturnValue
        End Try
    End Function

    '-----------------------------------------------------------------------------
    ' CellIsConvertibleToDouble
    ' Returns False if cell contains an error or a string.
    '-----------------------------------------------------------------------------
    Public Shared Function CellIsConvertibleToDouble(p_Cell As Range) As Boolean
        ' Any failure is signalled as NaN, so this is True for numbers, empty cells and numeric
        ' text, and False for error values and other text.
        If p_Cell Is Nothing Then Throw New ArgumentNullException("p_Cell")
        If CInt(p_Cell.CountLarge) > 1 Then Throw New ArgumentException("p_Cell")

        'Empty cells convert to 0, hence this function will return True for them.
        Return Not Double.IsNaN(XLRange.CellToDouble(p_Cell, Double.NaN))
    End Function

    '-----------------------------------------------------------------------------
    ' CellToDateOrDouble
    ' Convert cell contents to an Excel date or double
    ' These are the two formats granular parameters can take
    '-----------------------------------------------------------------------------
    Public Shared Function CellToDateOrDouble(p_Cell As Range) As Object
        Dim errorRetVal As Double = Double.NaN
        Dim cellVal As Object = p_Cell.Value

        If cellVal Is Nothing Then
            CellToDateOrDouble = 0
        ElseIf IsDate(cellVal) Then
            ' Value, not Value2, is read so that date-formatted cells arrive as DateTime and are
            ' returned as they are. An empty cell returns a boxed Integer 0, not a Double.
            CellToDateOrDouble = cellVal
        Else
            CellToDateOrDouble = CellToDouble(p_Cell, errorRetVal)
        End If
    End Function

    Public Shared Function CellToDouble(p_Worksheet As Worksheet, p_Row As Integer, p_Column As Integer,
            Optional errorReturnValue As Double = Double.NaN) As Double
        Return XLRange.CellToDouble(XLRange.Cell(p_Worksheet, p_Row, p_Column), errorReturnValue)
    End Function

    Public Shared Function CellToString(p_Cell As Range,
            Optional p_ErrorReturnValue As String = "",
            Optional p_ReturnFormattedText As Boolean = False) As String

        If p_Cell Is Nothing Then Throw New ArgumentNullException("p_Cell")
        If CInt(p_Cell.CountLarge) > 1 Then Throw New ArgumentException("p_Cell")

        ' An empty cell always gives "", whatever p_ErrorReturnValue is.
        If p_Cell.Value Is Nothing Then Return ""
        If XLApplication.IsExcelErrorValue(p_Cell.Value) Then Return p_ErrorReturnValue

        Try
            Return If(p_ReturnFormattedText,
                CStr(Galvator.DT.Simulation.Excel.RunningExcelSimLibContext.ResolveCellValueToDisplayText(CObj(p_Cell), True)),
                CStr(p_Cell.Value2))
        Catch ex As Exception
            Return p_ErrorReturnValue
        End Try
    End Function

    Public Shared Function CellToString(p_Worksheet As Worksheet, p_Row As Integer, p_Column As Integer,
            Optional errorReturnValue As String = "") As String
        Return XLRange.CellToString(XLRange.Cell(p_Worksheet, p_Row, p_Column), errorReturnValue, False)
    End Function

    Public Shared Function CellToBoolean(p_Cell As Range,
        Optional errorReturnValue As Boolean = False) As Boolean

        If p_Cell Is Nothing Then Throw New ArgumentNullException("p_Cell")
        If CInt(p_Cell.CountLarge) > 1 Then Throw New ArgumentException("p_Cell")

        If p_Cell.Value Is Nothing Then Return False
        If XLApplication.IsExcelErrorValue(p_Cell.Value) Then Return errorReturnValue

        Try
            ' Non-zero numbers give True, and "True"/"False" text parses. Any other text gives
            ' errorReturnValue, and empty gives False.
            Return CBool(p_Cell.Value2)     'Use Value2 to avoid Type casting from Currency and Date.
        Catch ex As Exception
            Return errorReturnValue
        End Try

    End Function

    Public Shared Function CellToBoolean(p_Worksheet As Worksheet, p_Row As Integer, p_Column As Integer,
                Optional errorReturnValue As Boolean = False) As Boolean
        Return XLRange.CellToBoolean(XLRange.Cell(p_Worksheet, p_Row, p_Column), errorReturnValue)
    End Function

    Public Shared Function GetStringListFromRange(p_Range As Range) As List(Of String)
        Dim rowCount As Integer = p_Range.Rows.Count
        Dim colCount As Integer = p_Range.Columns.Count
        Dim s As String = Nothing

        Dim stringList As New List(Of String)

        ' A single cell's Value is a scalar, so it is read on its own.
        If p_Range.Cells.Count = 1 Then
            s = ObjectReadFromExcelToString(CType(p_Range.Cells(1, 1), Range).Value)
            stringList.Add(s)

        Else
            ' Read the cells column by column

            Dim v As Object(,) = CType(p_Range.Value, Object(,))
            ' Cells are read column by column. For A1:B2 the order is A1, A2, B1, B2.
            For c As Integer = 0 To colCount - 1
                For r As Integer = 0 To rowCount - 1
                    s = ObjectReadFromExcelToString(v(r + 1, c + 1))
                    stringList.Add(s)
                Next

            Next
        End If

        Return stringList
    End Function

    Private Shared Function ObjectReadFromExcelToString(o As Object) As String

        Dim s As String = ""

        Try
            s = CStr(o)
        Catch ex As Exception
            s = ""
        End Try
        Return s

    End Function

    Public Shared Function Get2DDoubleArray(p_Range As Range,
                                            Optional p_StripRowsWithBlanksOrNonNumericValues As Boolean = False,
                                            Optional p_ReadZerosForBlanks As Boolean = False,
                                            Optional ByRef p_DataHasBlankValues As Boolean = False,
                                            Optional ByRef p_DataHasNonNumericValues As Boolean = False) As Double(,)

        ' Value2 gives dates and currency as plain Doubles. Only Double entries count as numeric;
        ' text, booleans and error values become NaN and set p_DataHasNonNumericValues.
        Dim v As Object = p_Range.Value2

        Dim rowCount As Integer
        Dim colCount As Integer
        Dim xl As Object(,)
        ' If input range is a single cell, set the size correctly.
        If TypeOf v Is Object(,) Then
            xl = CType(v, Object(,))
            rowCount = xl.GetLength(0)
            colCount = xl.GetLength(1)
        Else
            ' A single cell's Value2 is a scalar, not an array. It is placed at (1,1) of a 2x2
            ' array so that the 1-based indexing below works unchanged.
            xl = New Object(2 - 1, 2 - 1) {}
            xl(1, 1) = v
            rowCount = 1
            colCount = 1
        End If

        p_DataHasBlankValues = False
        p_DataHasNonNumericValues = False

        'Read back the data from Excel
        Dim xlValid As Double(,) = New Double(rowCount - 1, colCount - 1) {}
        Dim rowIsValid(rowCount - 1) As Boolean
        Dim validRowCount As Integer = 0
        Dim c As Integer
        Dim r As Integer
        For r = 0 To rowCount - 1
            Dim thisRowIsValid As Boolean = True
            For c = 0 To colCount - 1
                If xl(r + 1, c + 1) Is Nothing Then
                    p_DataHasBlankValues = True
                    thisRowIsValid = False
                    ' A blank marks the row invalid even when it is read as 0.
                    xlValid(r, c) = If(p_ReadZerosForBlanks, 0.0, Double.NaN)

                ElseIf TypeOf xl(r + 1, c + 1) Is Double Then
                    xlValid(r, c) = CType(xl(r + 1, c + 1), Double)

                Else
                    xlValid(r, c) = Double.NaN
                    p_DataHasNonNumericValues = True
                    thisRowIsValid = False
                End If
            Next

            rowIsValid(r) = thisRowIsValid
            If thisRowIsValid Then
                validRowCount += 1
            End If
        Next

        If p_StripRowsWithBlanksOrNonNumericValues And (p_DataHasBlankValues Or p_DataHasNonNumericValues) Then
            ' Stripping bad rows

            If validRowCount = 0 Then
                ' When every row is invalid, Nothing is returned rather than an empty array.
                Return Nothing
            End If
            'strip out invalid rows from xlValid to make xlStripped
            Dim xlStripped As Double(,) = New Double(validRowCount - 1, colCount - 1) {}

            Dim xlValidCount As Integer = 0
            For r = 0 To rowCount - 1
                Dim badValResultForThisRow As Boolean = Not rowIsValid(r)
                For c = 0 To colCount - 1
                    If Double.IsNaN(xlValid(r, c)) Then
                        badValResultForThisRow = True
                        Exit For
                    End If
                Next
                If Not badValResultForThisRow Then
                    For c = 0 To colCount - 1
                        xlStripped(xlValidCount, c) = xlValid(r, c)
                    Next
                    xlValidCount += 1
                End If
            Next
            Return xlStripped
        End If
        Return xlValid

    End Function

    ' ------------------------------------------------------------------------------------------------
    '
    ' LastNonEmptyRow/FirstNonEmptyRow/LastNonEmptyColumn/FirstNonEmptyColumn
    '
    ' Returns the last/first row of a range that isn't fully empty (from 1 to Rows.Count).  Returns
    ' 0 if all rows in a range are fully empty.
    '
    ' ------------------------------------------------------------------------------------------------
    Public Shared Function LastNonEmptyRow(p_Range As Range) As Integer
        ' Putting this branch in FirstNonEmptyRow leads to improved performance (about 50% in a simple
        ' test case).  I hypothesize that the underlying grid data is stored sequentially and that
        ' the IsEmpty case involves loading the entire grid into RAM (it seemed to run out of resources
        ' in a bad way if I removed it from that function)

        If p_Range Is Nothing Then Return 0
        ' This early exit is what makes 0 mean "all empty". Without it the search would end on row
        ' 1 for a fully empty range. It also guarantees the search has at least one non-empty row
        ' to find.
        If XLRange.IsEmpty(p_Range) Then
            Return 0
        End If

        ' Binary search for first/last non-empty row
        Dim i_Low As Integer = 1
        Dim i_High As Integer = p_Range.Rows.Count
        Dim i_Pivot As Integer
        Do
            ' Binary search for the last non-empty row, counted from 1 within p_Range. The answer
            ' always lies between i_Low and i_High. The pivot is the rounded-down midpoint, and
            ' the block tested is rows i_Pivot+1 to i_High. If that block is empty, the last
            ' non-empty row is at or before the pivot. For 10 rows, the first pass tests rows
            ' 6–10.
            i_Pivot = (i_Low + i_High) \ 2
            If i_Low = i_High Then
                Return i_Pivot
            ElseIf XLRange.IsEmpty(XLRange.Offset(XLRange.Resize(p_Range, i_High - i_Pivot), i_Pivot, 0)) Then
                ' i_Pivot is always below i_High here, so the Resize size i_High - i_Pivot is at
                ' least 1 and never reaches the exception Resize throws for sizes of zero or less.
                i_High = i_Pivot
            Else
                i_Low = i_Pivot + 1
            End If
        Loop

    End Function

    Public Shared Function FirstNonEmptyRow(p_Range As Range) As Integer
        If p_Range Is Nothing Then Return 0
        ' Returns 0 for an all-empty range. Without this check the search would settle on the last
        ' row.
        If XLRange.IsEmpty(p_Range) Then
            Return 0
        End If

        ' Binary search
        Dim i_Low As Integer = 1
        Dim i_High As Integer = p_Range.Rows.Count
        Dim i_Pivot As Integer
        Do
            ' Mirror of LastNonEmptyRow, searching for the first non-empty row. The pivot is the
            ' rounded-up midpoint, so it is always above i_Low. The block tested is rows i_Low to
            ' i_Pivot-1, which always has at least one row. If that block is empty, the first
            ' non-empty row is at or after the pivot. For 10 rows, the first pass tests rows 1–5.
            i_Pivot = CInt(Math.Ceiling((i_Low + i_High) / 2.0))
            If i_Low = i_High Then
                Return i_Pivot
            ElseIf XLRange.IsEmpty(XLRange.Offset(XLRange.Resize(p_Range, i_Pivot - i_Low), i_Low - 1, 0)) Then
                i_Low = i_Pivot
            Else
                i_High = i_Pivot - 1
            End If
        Loop

    End Function

    Public Shared Function LastNonEmptyColumn(p_Range As Range) As Integer
        If p_Range Is Nothing Then Return 0
        If XLRange.IsEmpty(p_Range) Then
            Return 0
        End If

        ' Binary search
        Dim i_Low As Integer = 1
        Dim i_High As Integer = p_Range.Columns.Count
        Dim i_Pivot As Integer
        Do
            ' Same search as LastNonEmptyRow, run over columns. The result is relative to p_Range,
            ' not a sheet column number.
            i_Pivot = (i_Low + i_High) \ 2
            If i_Low = i_High Then
                Return i_Pivot
            ElseIf XLRange.IsEmpty(XLRange.Offset(XLRange.Resize(p_Range, , i_High - i_Pivot), 0, i_Pivot)) Then
                i_High = i_Pivot
            Else
                i_Low = i_Pivot + 1
            End If
        Loop

    End Function

    Public Shared Function FirstNonEmptyColumn(p_Range As Range) As Integer
        If p_Range Is Nothing Then Return 0
        If XLRange.IsEmpty(p_Range) Then
            Return 0
        End If

        ' Binary search
        Dim i_Low As Integer = 1
        Dim i_High As Integer = p_Range.Columns.Count
        Dim i_Pivot As Integer
        Do
            ' Same search as FirstNonEmptyRow, run over columns. The rounded-up pivot keeps the
            ' tested block at one column or more.
            i_Pivot = CInt(Math.Ceiling((i_Low + i_High) / 2.0))
            If i_Low = i_High Then
                Return i_Pivot
            ElseIf XLRange.IsEmpty(XLRange.Offset(XLRange.Resize(p_Range, , i_Pivot - i_Low), 0, i_Low - 1)) Then
                i_Low = i_Pivot
            Else
                i_High = i_Pivot - 1
            End If
        Loop

    End Function

    ' ------------------------------------------------------------------------------------------------
    '
    ' Write1DimensionalDoubleArrayToRange
    '
    ' Writes a 1D array of values into a range
    '
    ' The values must be passed
    ' via a one-dimensional Double array or equivalent (e.g. the Scalar+Data VBA user type).
    ' The range p_Range must be the exact size.
    '
    ' Function supports Range objects with non-contiguous ranges as defined using e.g.
    '
    '    Set myRange = Application.Union(Worksheets(1).Range("A1:B4"), Worksheets(1).Range("E7"))
    '
    ' ------------------------------------------------------------------------------------------------
    Public Shared Sub Write1DimensionalDoubleArrayToRange(p_Range As Range, ByRef p_Array As Double())

        If p_Range Is Nothing Then Throw New ArgumentNullException("p_Range")

        ' The array length must equal the total cell count over all areas.
        If p_Array.Length <> CInt(p_Range.Cells.CountLarge) Then
            Throw New ArgumentException("Lenght of p_Array incorrect")
        End If

        If p_Range.Areas.Count = 1 Then
            Dim nRows As Integer = p_Range.Rows.Count
            Dim nCols As Integer = p_Range.Columns.Count
            Dim xl(0 To nRows - 1, 0 To nCols - 1) As Double
            For i As Integer = 1 To nRows
                For j As Integer = 1 To nCols
                    ' Fills the area row by row. With 2 rows and 3 columns, cell (2,1) takes
                    ' p_Array(3).
                    xl(i - 1, j - 1) = p_Array((i - 1) * nCols + (j - 1))
                Next
            Next
            p_Range.Value2 = xl

        Else 'Make a recursive call to ea subrange
            Dim Start As Integer = 0
            ' Each area takes the next block of the array, in area order. For A1:B4 plus E7, the
            ' first 8 values go to A1:B4 and the 9th to E7.
            For Each R As Range In p_Range.Areas
                Dim theValues As Double() = ArrayUtil.MakeSubArrayOfDoubleArray(p_Array, Start, CInt(R.Cells.CountLarge))
                XLRange.Write1DimensionalDoubleArrayToRange(R, theValues)
                Start += CInt(R.Cells.CountLarge)
            Next

        End If

    End Sub

    ' ------------------------------------------------------------------------------------------------
    '
    ' Read1DimensionalDoubleArrayFromRange
    '
    ' The result is a double array with one element per cell, read row by row.
    '
    ' Function supports Range objects with non-contiguous ranges as defined using e.g.
    '
    '    Set myRange = Application.Union(Worksheets(1).Range("A1:B4"), Worksheets(1).Range("E7"))
    '
    ' ------------------------------------------------------------------------------------------------
    Public Shared Function Read1DimensionalDoubleArrayFromRange(p_Range As Range) As Double()

        Dim oSingleArea As Double()
        Dim Result As Double() = Nothing
        Dim row As Integer
        Dim col As Integer
        Dim rowCount As Integer
        Dim colCount As Integer
        Dim cellCount As Integer
        Dim iTotalCell As Integer

        If p_Range Is Nothing Then Throw New ArgumentNullException("p_Range")

        If p_Range.Areas.Count = 1 Then

            With p_Range
                cellCount = CInt(.Cells.CountLarge)
                rowCount = .Rows.Count
                colCount = .Columns.Count
            End With

            ReDim Result(cellCount - 1)

            ' Single value needs to be return back as a single element double array
            If cellCount = 1 Then
                ' A single cell's Value2 is a scalar, so it is read on its own. Empty gives 0 and
                ' errors give NaN.
                Result(0) = XLRange.CellToDouble(p_Range, Double.NaN)

            Else
                Dim xlData As System.Array = CType(p_Range.Value2, System.Array)
                Dim v As Double
                For row = 1 To rowCount
                    For col = 1 To colCount
                        Try
                            ' Values that cannot convert to Double, including text, error values
                            ' and blanks, become NaN.
                            If XLApplication.IsExcelErrorValue(xlData.GetValue(row, col)) Then
                                v = Double.NaN
                            Else
                                v = CType(xlData.GetValue(row, col), Double)
                            End If
                        Catch ex As Exception
                            v = Double.NaN
                        End Try

                        Result(iTotalCell) = v
                        iTotalCell += 1
                    Next    'Column
                Next    'Row
                xlData = Nothing
            End If
        Else
            For Each subarea As Range In p_Range.Areas
                cellCount = CInt(subarea.Cells.CountLarge)
                oSingleArea = XLRange.Read1DimensionalDoubleArrayFromRange(subarea)

                ' Areas are appended in area order, growing the result each time.
                ReDim Preserve Result(iTotalCell + cellCount - 1)
                For col = 0 To cellCount - 1
                    Result(iTotalCell + col) = oSingleArea(col)
                Next
                iTotalCell += cellCount
            Next
        End If

        Return Result
    End Function

    Public Shared Sub Write1DimensionalObjectArrayToRange(p_Range As Range, p_Array As Object(), p_WriteFormulasNotValues As Boolean)

        If p_Range Is Nothing Then Throw New ArgumentNullException("p_Range")
        If p_Array.Rank <> 1 Then Throw New ArgumentException("p_Array")
        If p_Array.Length <> CInt(p_Range.Cells.CountLarge) Then
            Throw New PalException("Incorrect length of array.")
        End If

        If p_Range.Areas.Count = 1 Then
            Dim nRows As Integer = p_Range.Rows.Count
            Dim nCols As Integer = p_Range.Columns.Count
            Dim xl(0 To nRows - 1, 0 To nCols - 1) As Object
            For i As Integer = 0 To nRows - 1
                For j As Integer = 0 To nCols - 1
                    xl(i, j) = p_Array(i * nCols + j)
                Next
            Next
            ' With p_WriteFormulasNotValues, strings are entered as formulas; otherwise they are
            ' stored as literal values. Cells fill row by row, and areas in order, as in the
            ' Double version.
            If p_WriteFormulasNotValues Then
                p_Range.Formula = xl
            Else
                p_Range.Value2 = xl
            End If

        Else 'Make a recursive call to ea subrange

            Dim Start As Integer = 0
            For Each R As Range In p_Range.Areas
                Dim nItems As Integer = CInt(R.Cells.CountLarge)
                Dim values(0 To nItems - 1) As Object
                For i As Integer = 0 To nItems - 1
                    values(i) = p_Array(Start + i)
                Next
                XLRange.Write1DimensionalObjectArrayToRange(R, values, p_WriteFormulasNotValues)
                Start += nItems
            Next
        End If

    End Sub

    ' XL2010
#Region " XL2013 Formula and Legacy array Substitution"

    Public Shared Sub SetFormulaX(p_Context As AddinContext, p_Range As Range, p_FormulaText As String)
        If p_Context.ExcelSupportsDynamicArrays Then
            ' Formula2 is reached late-bound and only when the context reports dynamic array
            ' support. Other hosts use Formula.
            CallByName(p_Range, "Formula2", CallType.Let, p_FormulaText)
        Else
            p_Range.Formula = p_FormulaText
        End If
    End Sub

    Public Shared Function GetFormulaX(p_Context As AddinContext, p_Range As Range,
                Optional p_ReturnEmptyStringIfNoFormula As Boolean = False) As String
        If p_ReturnEmptyStringIfNoFormula Then
            Try
                ' Formula also returns constants as text, so this flag separates real formulas. A
                ' failed HasFormula read, such as a mixed multi-cell range, falls through to
                ' return the formula text.
                If CType(p_Range.HasFormula, Boolean) = False Then
                    Return ""
                End If
            Catch ex As Exception
            End Try
        End If

        If p_Context.ExcelSupportsDynamicArrays Then
            Return CStr(CallByName(p_Range, "Formula2", CallType.Get))
        Else
            Return CStr(p_Range.Formula)
        End If
    End Function

    Public Shared Function GetFormulaXObjectLocal(p_Context As AddinContext, p_Range As Range) As Object
        If p_Context.ExcelSupportsDynamicArrays Then
            Return CallByName(p_Range, "Formula2Local", CallType.Get)
        Else
            Return p_Range.FormulaLocal
        End If
    End Function

    Public Shared Sub SetFormulaXLocal(p_Context As AddinContext, p_Range As Range, p_FormulaText As String)
        If p_Context.ExcelSupportsDynamicArrays Then
            CallByName(p_Range, "Formula2Local", CallType.Let, p_FormulaText)
        Else
            p_Range.FormulaLocal = p_FormulaText
        End If
    End Sub

    Public Shared Sub SetFormulaXObjectLocal(p_Context As AddinContext, p_Range As Range, p_Formula As Object)
        If p_Context.ExcelSupportsDynamicArrays Then
            CallByName(p_Range, "Formula2Local", CallType.Let, p_Formula)
        Else
            p_Range.FormulaLocal = p_Formula
        End If
    End Sub

    Public Shared Sub SetFormulaXR1C1Local(p_Context As AddinContext, p_Range As Range, p_FormulaText As String)
        If p_Context.ExcelSupportsDynamicArrays Then
            CallByName(p_Range, "Formula2R1C1Local", CallType.Let, p_FormulaText)
        Else
            p_Range.FormulaR1C1Local = p_FormulaText
        End If
    End Sub

    Public Shared Function GetFormulaXLocal(p_Context As AddinContext, p_Range As Range,
                Optional p_ReturnEmptyStringIfNoFormula As Boolean = False) As String
        If p_ReturnEmptyStringIfNoFormula Then
            Try
                If CType(p_Range.HasFormula, Boolean) = False Then
                    Return ""
                End If
            Catch ex As Exception
            End Try
        End If
        If p_Context.ExcelSupportsDynamicArrays Then
            Return CStr(CallByName(p_Range, "Formula2Local", CallType.Get))
        Else
            Return CStr(p_Range.FormulaLocal)
        End If
    End Function

    Public Shared Function GetFormulaXR1C1Local(p_Context As AddinContext, p_Range As Range,
                Optional p_ReturnEmptyStringIfNoFormula As Boolean = False) As String
        If p_ReturnEmptyStringIfNoFormula Then
            Try
                If CType(p_Range.HasFormula, Boolean) = False Then
                    Return ""
                End If
            Catch ex As Exception
            End Try
        End If
        If p_Context.ExcelSupportsDynamicArrays Then
            Return CStr(CallByName(p_Range, "Formula2R1C1Local", CallType.Get))
        Else
            Return CStr(p_Range.FormulaR1C1Local)
        End If
    End Function

#End Region

    Public Shared Function Get1DFormulaArray(p_Range As Range) As String()
        Dim rowCount As Integer = p_Range.Rows.Count
        Dim colCount As Integer = p_Range.Columns.Count

        If Not (colCount = 1 Or rowCount = 1) Then Throw New ArgumentException("Range")

        Dim itemCount As Integer = Math.Max(rowCount, colCount)
        Dim stringArr(itemCount - 1) As String

        ' Formula returns a 1-based 2-D array for a multi-cell row or column, read here along its
        ' one non-unit dimension.
        Dim formulaValue As Object = p_Range.Formula
        Dim Value As Object(,)
        If TypeOf formulaValue Is Object(,) Then
            Value = CType(formulaValue, Object(,))
        Else
            Value = New Object(1, 1) {}
            Value(1, 1) = formulaValue
        End If
        Dim m As Integer = Value.GetLength(0)   'Row count
        Dim n As Integer = Value.GetLength(1)   'Column count

        If colCount = 1 Then    'One column wide - Values down
            For row As Integer = 0 To itemCount - 1
                stringArr(row) = CStr(Value(row + 1, 1))
            Next
        Else                    'Column values across
            For Col As Integer = 0 To itemCount - 1
                stringArr(Col) = CStr(Value(1, Col + 1))
            Next
        End If

        Return stringArr
    End Function

    Public Shared Function Get1DStringArray(p_Range As Range, Optional p_ReturnFormattedText As Boolean = False) As String()
        Dim returnList As New List(Of String)

        Dim thisArea As Range
        ' Areas are taken in order and cells row by row within each area. Error values become "".
        For Each thisArea In p_Range.Areas
            For Each thisCell As Range In thisArea.Cells
                returnList.Add(CellToString(thisCell, "", p_ReturnFormattedText))
            Next
        Next
        Return returnList.ToArray
    End Function

    ''' <summary>
    ''' Determines whether a cell is protected or not by Excel's standards.
    ''' Returns False if the sheet is not protected or is in Protection Mode.
    ''' </summary>
    ''' <param name="p_CellRange">Excel range to be checked</param>
    ''' <returns>True if the worksheet has ProtectContents set, is not in ProtectionMode and the range is locked</returns>
    Public Shared Function FormulaIsProtected(p_CellRange As Range) As Boolean
        If p_CellRange Is Nothing Then Throw New ArgumentNullException("Range")
        If Not p_CellRange.Worksheet.ProtectContents Then
            'Very simple and fast check
            Return False
        End If
        If p_CellRange.Worksheet.ProtectionMode Then
            'The macro must be running in protection mode. In this mode, code can trigger operations that
            'would fail if performed manually.
            Return False
        End If
        'Finally, check whether the cells are locked
        Dim isLocked As Object = p_CellRange.Locked
        ' Locked is a Boolean only when all cells agree. A mixed range counts as protected.
        If TypeOf isLocked Is Boolean Then
            Return CBool(isLocked) = True
        Else
            Return True     'Assign protected value to mixed cells
        End If
    End Function

    ''' <summary>
    ''' Checks whether a cell or cell array is protected and throws if so.
    ''' </summary>
    ''' <param name="p_Context"></param>
    ''' <param name="p_CellRange">The cell or existing array to test.</param>
    Public Shared Sub CheckFormulaIsProtected(p_Context As AddinContext, p_CellRange As Range)
        If XLRange.FormulaIsProtected(p_CellRange) Then
            Throw New PalDisplayableException(
                p_Context.CommonString(CommonString.CannotChangeCell_CellIsLocked, XLRange.ToDialogDisplayString(p_CellRange)))
        End If
    End Sub

    Public Shared Sub CheckSingleCellFormulaIsEditable(p_Context As AddinContext, p_Cell As Range,
                Optional p_CheckIfProtected As Boolean = True)
        If XLRange.ContainsMultipleCells(p_Cell) Then
            Throw New ArgumentException("Cell needs to be a single cell.")
        End If

        If p_CheckIfProtected AndAlso XLRange.FormulaIsProtected(p_Cell) Then
            Throw New PalDisplayableException(
                p_Context.CommonString(CommonString.CannotChangeCell_CellIsLocked, XLRange.ToDialogDisplayString(p_Cell)))
        End If

        ' Array formulas cannot be edited on a protected sheet unless it is in protection mode,
        ' even when the cell is unlocked. A multi-cell array cannot be changed through one of its
        ' cells.
        If CType(p_Cell.HasArray, Boolean) Then
            ' Array formulas on a protected sheet cannot be changed unless
            ' the sheet is in protection mode.

            Dim ws As Worksheet = p_Cell.Worksheet
            Dim stringServer As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Message, "Message")
            If ws.ProtectContents AndAlso
                Not ws.ProtectionMode Then
                Throw New PalDisplayableException(stringServer.ResourceString("CannotOperateOnArrayFormulas"))
            End If
            If ContainsMultipleCells(p_Cell.CurrentArray) Then
                Throw New PalDisplayableException(stringServer.ResourceString("CannotChangePartOfAnArray"))
            End If
        End If
    End Sub

    Public Shared Function IsSingleCellCSEArray(p_Cell As Range) As Boolean
        If ContainsMultipleCells(p_Cell) Then Throw New ArgumentException("Cell needs to be a single cell.")
        ' True only for an array formula that occupies this one cell alone.
        Return CType(p_Cell.HasArray, Boolean) AndAlso
            Not ContainsMultipleCells(p_Cell.CurrentArray)
    End Function

    ' XL2010
#Region " XL2013 Spilling "

    Public Shared Function HasSpill(p_Context As AddinContext, p_Cell As Range) As Boolean
        If p_Context.ExcelSupportsDynamicArrays Then
            ' Without dynamic array support nothing spills, so HasSpill is False and SpillParent
            ' and SpillingToRange return Nothing.
            Return CType(CallByName(p_Cell, "HasSpill", CallType.Get), Boolean)
        Else
            Return False
        End If
    End Function

    Public Shared Function SpillParent(p_Context As AddinContext, p_Cell As Range) As Range
        If p_Context.ExcelSupportsDynamicArrays Then
            Return CType(CallByName(p_Cell, "SpillParent", CallType.Get), Range)
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function SpillingToRange(p_Context As AddinContext, p_Cell As Range) As Range
        If p_Context.ExcelSupportsDynamicArrays Then
            Return CType(CallByName(p_Cell, "SpillingToRange", CallType.Get), Range)
        Else
            Return Nothing
        End If
    End Function

#End Region

    ''' <summary>
    ''' Prompts a user to select an Excel range and returns the result as an Excel Range
    ''' </summary>
    ''' <param name="p_ExcelApplication">Excel Application</param>
    ''' <param name="p_Prompt">String containing prompt Or instruction to display To the user</param>
    ''' <param name="p_Title">String containing Title To display On the Prompt dialog</param>
    ''' <param name="p_DefaultText">Initial value displayed in the prompt dialog</param>
    ''' <param name="p_HideExcelChildWindows">True / False indicating whether the [visible] child
    ''' windows should be hidden during the QueryUser operation</param>
    ''' <param name="p_ValidationCallback">An optional callback to a function delegate used to 
    ''' validate the User defined range</param>
    ''' <returns>An Excel Range object defining the Range selected by the user</returns>
    Public Shared Function QueryUser(p_ExcelApplication As Application,
                                p_Prompt As String,
                                p_Title As String,
                                p_DefaultText As String,
                                p_HideExcelChildWindows As Boolean,
                                Optional p_ValidationCallback As ExcelRangeSelectorValidationCallback = Nothing) As Range

        Dim rr As RangeQueryResult =
            XLRange.QueryUserEx(p_ExcelApplication,
                    p_Prompt, p_Title, p_DefaultText, p_HideExcelChildWindows, p_ValidationCallback)
        If rr IsNot Nothing Then Return rr.Range
        Return Nothing
    End Function

    ''' <summary>
    ''' Prompts a user to select an Excel range and returns the range together with the text entered.
    ''' </summary>
    ''' <param name="p_ExcelApplication">
    ''' An instance of <see cref="Application">Application</see>
    ''' </param>
    ''' <param name="p_Prompt">Prompt to display the user</param>
    ''' <param name="p_Title">Title of the prompt dialog</param>
    ''' <param name="p_DefaultText">Pre-filled value displayed to the user</param>
    ''' <param name="p_HideExcelChildWindows">If true, hides all Excel child windows while range input 
    ''' form is display</param>
    ''' <returns></returns>
    Public Shared Function QueryUserEx(p_ExcelApplication As Application,
                                p_Prompt As String,
                                p_Title As String,
                                p_DefaultText As String,
                                p_HideExcelChildWindows As Boolean,
                                Optional p_ValidationCallback As ExcelRangeSelectorValidationCallback = Nothing) As RangeQueryResult

        ' Shows Excel's InputBox with Type 0, which returns the entry as formula text; any other
        ' result, such as the False given on Cancel, means cancel. The prompt is repeated until a
        ' range parses and passes p_ValidationCallback, or until the user cancels or enters
        ' nothing. Window state, screen updating and Excel's enabled state are restored in
        ' Finally.
        Dim userScreenUpdating As Boolean
        Dim isExcelDisabled As Boolean
        Dim numIterationCount As Integer
        Dim hWnds() As IntPtr = Nothing
        If p_ExcelApplication Is Nothing Then Throw New ArgumentNullException("xlApp")
        If XLApplication.HasActiveWorksheet(p_ExcelApplication) = False Then
            Throw New InvalidOperationException("Requires an active Excel worksheet.")
        End If

        Dim ourHandle As IntPtr = WindowAPI.GetForegroundWindow
        Try
            System.Windows.Forms.Application.DoEvents()  ' Ensure any ongoing animations stop

            userScreenUpdating = p_ExcelApplication.ScreenUpdating
            ' Screen updating is forced on while the box is open. Finally restores the caller's
            ' setting.
            If p_ExcelApplication.ScreenUpdating = False Then p_ExcelApplication.ScreenUpdating = True
            Dim excelHWnd As IntPtr = XLApplication.Hwnd(p_ExcelApplication)
            WindowAPI.SetForegroundWindow(excelHWnd, False)
            ' Excel may be disabled if called from a thread other than the one with which it was created.
            ' This situation arises with DT.NET.  There, however, usually Excel is started on the main thread
            ' and so SimMgr's call to SimulationWorksheetsForm's StartProcessingCallback.StartProcessing is
            ' processed by Excel before the call is made to this Excel Recalc event handler.

            If Not WindowAPI.IsEnabled(excelHWnd) Then isExcelDisabled = True
            If isExcelDisabled Then WindowAPI.Enable(excelHWnd)

            ' Hide child windows as requested
            If p_HideExcelChildWindows Then numIterationCount = Utilities.HideChildWindows(XLApplication.Hwnd(p_ExcelApplication), hWnds)

            p_DefaultText = StringUtil.RemoveLeadingString(Trim(p_DefaultText), "=")
            ' InputBox prompts are limited to 255 characters: 252 characters plus "..." makes
            ' exactly 255.
            If p_Prompt.Length > 255 Then p_Prompt = p_Prompt.Substring(0, 252) & "..." 'the InputBox prompt is limited to 255 characters
            Dim excelReturnValue As Object

            Do
                excelReturnValue =
                    p_ExcelApplication.InputBox(p_Prompt, p_Title, p_DefaultText, , , , , 0)
                WindowAPI.SetForegroundWindow(excelHWnd, False)

                'If the user pressed Cancel, leave the function and return Nothing
                If Not TypeOf excelReturnValue Is String Then Return Nothing

                Dim resultString As String = Trim(CStr(excelReturnValue))
                If resultString = "" Then Return Nothing

                Dim userResultsInR1C1Style As Boolean
                ' Text that is not a reference comes back as a quoted formula string such as
                ' ="Sheet1!A1". The inner text is taken and parsed with local separators.
                If resultString.StartsWith("=""") And resultString.EndsWith("""") Then
                    'Handle a result returned as a quoted string
                    resultString = resultString.Substring(2, resultString.Length - 3)
                    userResultsInR1C1Style = False

                Else 'Convert from the R1C1 style returned by the InputBox
                    Try
                        ' A typed reference such as A1:B2 comes back in R1C1 form (=R1C1:R2C2). It
                        ' is converted to A1 text, which is then parsed as US syntax. A failed
                        ' conversion leaves "", which parses to Nothing and re-shows the prompt.
                        resultString = XLApplication.ConvertR1C1Reference(p_ExcelApplication, resultString)
                        userResultsInR1C1Style = True
                    Catch ex As Exception
                        resultString = ""
                    End Try
                End If

                Dim result As Range
                If userResultsInR1C1Style Then
                    result = XLRange.FromUSEnglishString(resultString, CType(p_ExcelApplication.ActiveSheet, Worksheet))
                Else
                    result = XLRange.FromLocalString(resultString, CType(p_ExcelApplication.ActiveSheet, Worksheet))
                End If

                If result IsNot Nothing Then
                    If p_ValidationCallback Is Nothing OrElse p_ValidationCallback(result) Then
                        Return New RangeQueryResult(result, resultString)
                    Else
                        ' A rejected but valid range is offered again as the default text. An
                        ' unparseable entry keeps the previous default.
                        p_DefaultText = resultString
                        ' Repeat and try again !!!
                    End If
                End If

            Loop

        Finally
            ' Child windows are restored only when some were hidden, since numIterationCount stays
            ' 0 otherwise.
            If numIterationCount > 0 Then Utilities.RestoreHiddenChildWindows(hWnds)
            If ourHandle <> IntPtr.Zero Then WindowAPI.SetForegroundWindow(ourHandle, False)
            If p_ExcelApplication.ScreenUpdating <> userScreenUpdating Then
                p_ExcelApplication.ScreenUpdating = userScreenUpdating
            End If
            ' Excel's window is returned to the disabled state it had on entry.
            If isExcelDisabled Then WindowAPI.Disable(XLApplication.Hwnd(p_ExcelApplication))
        End Try

    End Function

    ''' <summary>
    ''' Returns the screen position (in Windows coordinates) of the given Range
    ''' as a Rectangle.
    ''' </summary>
    ''' <param name="p_Range"></param>
    ''' <param name="p_CoordinateTransformer">An optional ExcelCoordinateTransformer</param>
    ''' <returns>A Rectangle containing the screen position of the Range, or
    ''' Rectangle.Empty if the Range isn't showing.</returns>
    ''' <remarks>
    ''' This function will not be able to return a valid result for the top and left of ranges that
    ''' are obscured, i.e. extend off the top or left of the visible area.
    ''' </remarks>
    Public Shared Function ScreenPosition(p_Range As Range, Optional p_CoordinateTransformer As ExcelCoordinateTransformer = Nothing) As System.Drawing.Rectangle

        Dim xlWindow As Window = p_Range.Application.ActiveWindow
        Dim parentSheet As Worksheet = XLRange.ParentWorksheet(p_Range)
        ' A range on a sheet other than the one in the active window has no screen position, and
        ' Rectangle.Empty is returned.
        If xlWindow.ActiveSheet IsNot parentSheet Then
            Return System.Drawing.Rectangle.Empty
        End If

        Dim ect As ExcelCoordinateTransformer = p_CoordinateTransformer
        If ect Is Nothing Then ect = New ExcelCoordinateTransformer(xlWindow, p_Range)

        Dim topLeft = ect.TransformExcelToScreenCoordinates(New System.Drawing.PointF(CSng(p_Range.Left), CSng(p_Range.Top)))
        If Not topLeft.HasValue Then Return System.Drawing.Rectangle.Empty

        Dim bottomRight = ect.TransformExcelToScreenCoordinates(New System.Drawing.PointF(CSng(p_Range.Left) + CSng(p_Range.Width),
                                                                 CSng(p_Range.Top) + CSng(p_Range.Height)))
        If Not bottomRight.HasValue Then Return System.Drawing.Rectangle.Empty

        ' Width and height are the screen distances between the transformed top-left and
        ' bottom-right corners.
        Return New System.Drawing.Rectangle(topLeft.Value.X, topLeft.Value.Y, bottomRight.Value.X - topLeft.Value.X, bottomRight.Value.Y - topLeft.Value.Y)
    End Function

    ''' <summary>
    ''' Determines the best location in screen coordinates at which to show the form so
    ''' that it is visible and next to the given Range.
    ''' </summary>
    ''' <param name="p_Cell">A Range which will typically indicate the cell associated with
    ''' the form</param>
    ''' <param name="p_Form">This form will ultimately be shown</param>
    ''' <param name="p_OKToMoveFormToDifferentScreen">True if moving the form to another
    ''' monitor is acceptable (e.g. so it will fit!)</param>
    ''' <param name="p_PreferrredSeparation">The distance between the form and selected cell
    ''' IF POSSIBLE</param>
    ''' <param name="p_MinimumSeparation">The distance between the form and selected cell
    ''' in a good scenario</param>
    ''' <param name="p_CoordinateTransformer">An optional ExcelCoordinateTransformer that
    ''' aids in transformation process</param>
    ''' <returns>A DT Class representing the Form position, or Nothing if the cell is 
    ''' off-screen or the form's size is unknown.</returns>
    ''' <remarks>
    ''' The algorithm first tries to place the form to the right, then
    ''' to the left, then below, and finally above.
    ''' </remarks>
    Public Shared Function AutoFormPosition(p_Cell As Range,
                            p_Form As Form,
                            Optional p_OKToMoveFormToDifferentScreen As Boolean = True,
                            Optional p_PreferrredSeparation As Integer = 100,
                            Optional p_MinimumSeparation As Integer = 25,
                            Optional p_CoordinateTransformer As ExcelCoordinateTransformer = Nothing) As FormPosition

        Try
            'Scale separation according to DPI scale for the form
            Dim f As Double = WindowAPI.DPIScaleFactor(p_Form)
            ' Separations scale with the form's DPI. At a factor of 1.5, 100 becomes 150 and 25
            ' becomes 38 (CInt rounds 37.5 to even).
            p_MinimumSeparation = CInt(p_MinimumSeparation * f)
            p_PreferrredSeparation = CInt(p_PreferrredSeparation * f)

            If p_Form.WindowState <> FormWindowState.Normal Then Return Nothing
            'Screen on which Excel is displayed
            Dim venueScreen As Screen = Screen.FromHandle(XLApplication.Hwnd(p_Cell.Application))
            If p_OKToMoveFormToDifferentScreen = False AndAlso
                    Not Screen.FromControl(p_Form).Equals(venueScreen) Then
                Return Nothing
            End If

            Dim cellScreenPos As System.Drawing.Rectangle = XLRange.ScreenPosition(p_Cell, p_CoordinateTransformer)
            If cellScreenPos.IsEmpty Then Return Nothing

            Dim formSize As System.Drawing.Size = p_Form.Size()
            If formSize.IsEmpty Then Return Nothing

            Dim screenPos As System.Drawing.Rectangle = venueScreen.WorkingArea
            Dim screenWidthToRight As Integer = screenPos.Right - cellScreenPos.Right
            Dim screenWidthToLeft As Integer = cellScreenPos.Left - screenPos.Left
            Dim screenWidthAbove As Integer = cellScreenPos.Top - screenPos.Top
            Dim screenWidthBelow As Integer = screenPos.Bottom - cellScreenPos.Bottom

            Dim leftSide As Integer
            Dim topSide As Integer
            Dim preferredOrientaion As Side = Side.None
            ' A side is chosen only if its free space exceeds the form size plus the minimum
            ' separation. Sides are tried in the order right, left, below, above.
            If screenWidthToRight > formSize.Width + p_MinimumSeparation Then
                preferredOrientaion = Side.Right
            ElseIf screenWidthToLeft > formSize.Width + p_MinimumSeparation Then
                preferredOrientaion = Side.Left
            ElseIf screenWidthBelow > formSize.Height + p_MinimumSeparation Then
                preferredOrientaion = Side.Bottom
            ElseIf screenWidthAbove > formSize.Height + p_MinimumSeparation Then
                preferredOrientaion = Side.Top
            End If

            Select Case preferredOrientaion
                Case Side.Left ' Use left          
                    leftSide = cellScreenPos.Left - formSize.Width - p_PreferrredSeparation
                    ' Centres the form on the cell along the other axis. For a cell spanning
                    ' 400–420 and a form 300 high, the top is (820 - 300) \ 2 = 260.
                    topSide = (cellScreenPos.Top + cellScreenPos.Bottom - formSize.Height) \ 2
                Case Side.Right 'Use right          
                    leftSide = cellScreenPos.Right + p_PreferrredSeparation
                    topSide = (cellScreenPos.Top + cellScreenPos.Bottom - formSize.Height) \ 2
                Case Side.Top 'Use top           
                    leftSide = (cellScreenPos.Left + cellScreenPos.Right - formSize.Width) \ 2
                    topSide = cellScreenPos.Top - formSize.Height - p_PreferrredSeparation
                Case Side.Bottom 'Use bottom        
                    leftSide = (cellScreenPos.Left + cellScreenPos.Right - formSize.Width) \ 2
                    topSide = cellScreenPos.Bottom + p_PreferrredSeparation

                Case Else
                    ' This algorithm can't be used next to the given Range (e.g. the form is too big)
                    Return Nothing
            End Select

            ' Clamp the position onto screen

            If leftSide < screenPos.Left Then
                ' Clamping to the working area can shrink the preferred separation. Because the
                ' chosen side had more room than form plus minimum separation, the gap after
                ' clamping is still at least the minimum.
                leftSide = screenPos.Left
            End If
            If leftSide + formSize.Width > screenPos.Right Then
                leftSide = screenPos.Right - formSize.Width
            End If
            If topSide < screenPos.Top Then topSide = screenPos.Top
            If topSide + formSize.Height > screenPos.Bottom Then topSide = screenPos.Bottom - formSize.Height

            Return New FormPosition(New System.Drawing.Point(leftSide, topSide), False, 1)

        Catch

            Return Nothing

        End Try

    End Function

    ' ------------------------------------------------------------------------------------------------
    '
    ' CellsToRange
    '
    ' Converts a collection of Range objects of Excel-defined Cells into a single Range object.  The
    ' single range will be a "Union Range" if it has subranges.
    '
    ' ------------------------------------------------------------------------------------------------
    Public Shared Function CellsToRange(p_Context As AddinContext, p_Cells As Range()) As Range

        'Step 1.  Compile an address string for the Cells and evaluate it as a whole.

        Dim v As Integer = 0
        Dim p As Range = Nothing
        Dim address As String = ""
        Dim q As Range = Nothing

        ' Consecutive cells are grouped into row or column runs. Each group is added once to a
        ' comma-joined address, which is evaluated as a whole, and group order follows the input
        ' order.
        While v < p_Cells.Length
            p = GetNextPieceOfRowOrColumWithCorrectOutputOrder(p_Context, p_Cells, v)
            ' A single-column piece is written straight away. Any pending multi-column block is
            ' flushed before it, so output order is kept.
            If p.Columns.Count = 1 Then
                If q IsNot Nothing Then
                    AddToListOfRangesInAddress(address, q)
                    q = Nothing
                End If
                AddToListOfRangesInAddress(address, p)

            ElseIf q Is Nothing Then
                q = p
            ElseIf CType(p.Cells(1, 1), Range).Row > CType(q.Cells(1, 1), Range).Row AndAlso
                    p_Context.ExcelApplication.Union(p, q).Areas.Count = 1 Then
                ' A row run directly below the pending block is merged into it when the union
                ' stays one rectangle. For example, A1:C1 followed by A2:C2 becomes A1:C2.
                q = p_Context.ExcelApplication.Union(q, p)
            Else
                AddToListOfRangesInAddress(address, q)
                q = p
            End If
        End While
        If q IsNot Nothing Then
            AddToListOfRangesInAddress(address, q)
        End If
        ' Address strings longer than 255 characters are refused. The user gets a message, and the
        ' operation is cancelled with OperationCanceledException.
        If address.Length > 255 Then
            p_Context.DisplayAppMessage(p_Context.ResourceString(LocalizedStringCategory.Message, "Message_UnableToHandleOutputRange"), False, Nothing)
            Throw New OperationCanceledException
        End If

        Return XLRange.FromUSEnglishString(address, CType(p_Cells(0).Parent, Worksheet))

    End Function

    Private Shared Sub AddToListOfRangesInAddress(ByRef p_AddressString As String, p_Range As Range)
        If p_AddressString.Length > 0 Then
            p_AddressString &= ","
        End If
        p_AddressString &= XLRange.DequalifiedAddress(p_Range, CType(p_Range.Parent, Worksheet), True)
    End Sub

    Private Shared Function GetNextPieceOfRowOrColumWithCorrectOutputOrder(p_Context As AddinContext,
                                                            p_Cells As Range(),
                                                            ByRef p_Index As Integer) As Range

        Dim q As Range = Nothing
        Dim result As Range = Nothing
        ' Starts a piece at p_Index and extends it while the next cell is adjacent to the previous
        ' one. For a row that means the next column; for a column, the next row. The union must
        ' also stay one area. On return p_Index points at the first unused cell; for A1, B1, C1,
        ' A2 the piece is A1:C1 and p_Index is 3.
        result = p_Cells(p_Index)

        Do
            p_Index += 1
            If p_Index >= p_Cells.Length Then Return result

            Dim expandResultWithThisRange As Boolean = False
            q = p_Context.ExcelApplication.Union(result, p_Cells(p_Index))
            If q.Areas.Count = 1 Then
                ' Check whether new cell extends the range length ways
                ' If it extends length ways, this new cell is used to extend result
                If q.Rows.Count = 1 Then
                    If p_Cells(p_Index).Column = p_Cells(p_Index - 1).Column + 1 Then
                        expandResultWithThisRange = True
                    End If
                End If

                ' Check whether new cell extends the range depth ways.
                ' If it extends depth ways, this new cell is used to extend result
                If q.Columns.Count = 1 Then
                    If p_Cells(p_Index).Row = p_Cells(p_Index - 1).Row + 1 Then
                        expandResultWithThisRange = True
                    End If
                End If
            End If
            ' A cell that is not adjacent, or that breaks the run's shape, ends the piece. That
            ' cell then starts the next piece.
            If Not expandResultWithThisRange Then Exit Do

            result = q
        Loop
        Return result
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    ''' <summary>
    ''' Given an array of Excel Ranges, returns an array of Ranges without any cell duplicated between them.
    ''' </summary>
    ''' <param name="p_Ranges"></param>
    ''' <param name="p_MaxNumCells">An optional limit on the number of Cells. If the resulting ranges would
    ''' hold more than this many Cells, Nothing is returned and p_ExceededMaxNumCells is set</param>
    ''' <returns>Array of ranges without duplicated cells.</returns>
    Public Shared Function RemoveDuplicatedCells(p_Context As AddinContext,
        p_Ranges As Range(),
        Optional p_MaxNumCells As Integer = -1,
        Optional ByRef p_ExceededMaxNumCells As Boolean = False) As Range()

        ' Keeps the first occurrence of each cell. A later range that overlaps earlier ones
        ' contributes only its new cells. Entries that are Nothing are skipped, and a
        ' p_MaxNumCells of 0 or less means no limit.
        Dim removedDuplicatedRanges As New List(Of Range)

        ' first, separate ranges into groups for different worksheets
        Dim groupedRanges =
            From rng As Range In p_Ranges
            Group By RangeWorksheet = XLRange.ParentWorksheet(rng)
                Into Group

        Dim totalNumCells As Integer = 0
        ' Ranges are grouped by sheet because XLRange.Union returns Nothing for ranges on
        ' different sheets. Overlap is therefore only tracked within one sheet.
        For Each sheetGroup In groupedRanges
            Dim unionRange As Range = Nothing

            ' sheetGroup is a combination of parent worksheet and the ranges for that worksheet
            For Each currentRange As Range In sheetGroup.Group

                If currentRange IsNot Nothing Then
                    ' 1. Check current range against union of previous ranges.
                    ' 2. (Iteratively) add ranges without duplicated cells

                    If XLRange.Overlap(currentRange, unionRange) Then
                        ' The current range has some duplicated parts, we would like to add 
                        ' only non-duplicated part of this range
                        Dim duplicatedPart As Range = p_Context.ExcelApplication.Intersect(unionRange, currentRange)

                        ' The limit is checked before anything from this range is added, so
                        ' crossing it returns Nothing with nothing partial exposed.
                        totalNumCells += (currentRange.Cells.Count - duplicatedPart.Cells.Count)
                        If p_MaxNumCells > 0 AndAlso totalNumCells > p_MaxNumCells Then
                            p_ExceededMaxNumCells = True
                            Return Nothing
                        End If

                        ' Add non-duplicated cells only
                        Dim nonDuplicatedRange As Range = Nothing
                        ' Partly overlapping ranges are split cell by cell. This costs one COM
                        ' round trip per cell of the range.
                        For Each thisCell As Range In currentRange.Cells
                            If Not XLRange.Overlap(thisCell, unionRange) Then
                                ' non-duplicated cell
                                nonDuplicatedRange = XLRange.Union(nonDuplicatedRange, thisCell)
                            End If
                        Next thisCell

                        If nonDuplicatedRange IsNot Nothing Then
                            ' If there're some new cell, add them
                            removedDuplicatedRanges.Add(nonDuplicatedRange)
                        End If

                        ' Union and exclude duplicated cells
                        unionRange = XLRange.Union(unionRange, nonDuplicatedRange)
                    Else
                        ' If the current range has no duplicated cells then just add it directly
                        totalNumCells += currentRange.Cells.Count
                        If p_MaxNumCells > 0 AndAlso totalNumCells > p_MaxNumCells Then
                            p_ExceededMaxNumCells = True
                            Return Nothing
                        End If
                        removedDuplicatedRanges.Add(currentRange)
                        unionRange = XLRange.Union(unionRange, currentRange)
                    End If
                End If
            Next currentRange
        Next sheetGroup

        Return removedDuplicatedRanges.ToArray
    End Function

    ''' <summary>
    ''' Writes summary information about a given Range to the debug file.
    ''' </summary>
    ''' <param name="p_Context">The App to which the range belongs</param>
    ''' <param name="theRange">Range to be written</param>
    ''' <param name="p_Description">Optional brief string describing the Range (to aid debugging)</param>
    ''' <param name="p_MaxToWrite">Optional limit on the number of cells in the Range to write
    ''' to the debug file</param>
    Public Shared Sub WriteToDebugLog(p_Context As AddinContext,
                        theRange As Range,
                        Optional p_Description As String = Nothing,
                        Optional p_MaxToWrite As Integer = 100)

        If theRange Is Nothing Then
            If p_Description Is Nothing Then
                p_Context.DebugLog.WriteText("******Details about a range******", False)
            Else
                p_Context.DebugLog.WriteText("******Details about range (description: " & p_Description & ")******", False)
            End If

        Else
            If p_Description Is Nothing Then
                p_Context.DebugLog.WriteText("******Details about range (address: " & theRange.Address(, , XlReferenceStyle.xlA1, True) & ")******", False)
            Else
                p_Context.DebugLog.WriteText("******Details about range (address: " & theRange.Address(, , XlReferenceStyle.xlA1, True) &
                               ",description: " & p_Description & ")******", False)
            End If
        End If
        p_Context.DebugLog.IndentAdd()

        If theRange Is Nothing Then
            p_Context.DebugLog.WriteText("The range object is Nothing.", False)
        Else
            Dim n As Integer = 0
            For Each thisCell As Range In theRange.Cells
                p_Context.DebugLog.WriteText(
                    String.Format("{0,-10}{1,-30}{2,-300}", thisCell.Address(, , XlReferenceStyle.xlA1),
                    "Value: " & CellToString(thisCell, "Error"),
                    "Formula: " & CStr(thisCell.Formula)), False)
                n += 1
                If n >= p_MaxToWrite Then Exit For
            Next thisCell
        End If

        p_Context.DebugLog.IndentSubtract()
    End Sub

    Public Shared Sub CreateDefinedName(r As Range, rangeName As String, Optional visible As Boolean = True, Optional worksheetLevelName As Boolean = False)
        If r Is Nothing Then Throw New ArgumentNullException("r")
        If rangeName = "" Then Throw New ArgumentException("rangeName")

        If worksheetLevelName Then
            ' Quotes inside the sheet name are doubled and the whole name is quoted. For the sheet
            ' Plan's this gives "'Plan''s'!Total".
            If r.Worksheet.Name.Contains("'") Then
                rangeName = "'" & r.Worksheet.Name.Replace("'", "''") & "'!" & rangeName
            Else
                rangeName = "'" & r.Worksheet.Name & "'!" & rangeName
            End If
        End If

        Try
            Dim ActiveWB As Workbook = CType(r.Worksheet.Parent, Workbook)
            Dim xlName As Name = ActiveWB.Names.Add(rangeName, r, visible)
            ' If the new name does not end up referring to exactly r, it is deleted and added
            ' again using r's full external address as its formula.
            If Not XLRange.Equivalent(xlName.RefersToRange, r) Then
                ' Delete doesn't seem to work on worksheet-level names !!!
                xlName.Delete()
                ActiveWB.Names.Add(rangeName, "=" & r.Address(, , XlReferenceStyle.xlA1, True))
            End If
        Catch ex As Exception
            Throw New InvalidOperationException("Unable to create defined name '" & rangeName & "'.")
        End Try

    End Sub

    '-----------------------------------------------------------------------------
    ' ValidateSelection
    ' Checks the user range against minimum and maximum numbers of rows, columns
    ' and cells and returns a message describing the first violation (if any).
    '-----------------------------------------------------------------------------
    ' A value of zero is considered disabled for a given property.
    ' Any dialog that calls this function is expected to not allow
    ' an upper limit to be set BELOW 40, whether for columns, rows or cells.
    ' This is consistent with our fixed static @RISK function limitations.
    Public Shared Function ValidateSelection(p_Context As AddinContext,
            p_RangeAddress As String,
            Optional p_MinimumNumRows As Integer = 0,
            Optional p_MaximumNumRows As Integer = 0,
            Optional p_MinimumNumColumns As Integer = 0,
            Optional p_MaximumNumColumns As Integer = 0,
            Optional p_MinimumNumCells As Integer = 0,
            Optional p_MaximumNumCells As Integer = 0,
            Optional p_AllowLargeRanges As Boolean = False,
            Optional p_AllowBlank As Boolean = False,
            Optional p_AllowDisjoint As Boolean = False) As String

        ' Text that does not parse gives the invalid-reference message. A valid selection returns
        ' Nothing.
        Dim r As Range = XLRange.FromDialogDisplayString(p_RangeAddress, p_Context.ExcelApplication)
        If r Is Nothing Then
            Return p_Context.CommonString(CommonString.InvalidSpecificReference)
        End If

        If Not p_AllowLargeRanges AndAlso XLRange.IsLarge(r) Then
            Return p_Context.CommonString(CommonString.ReferenceTooLargeToUse)
        End If

        If Not p_AllowDisjoint AndAlso r.Areas.Count > 1 Then
            Return p_Context.CommonString(CommonString.InvalidSpecificReference)
        End If

        Dim numRows As Integer = r.Rows.Count
        Dim numColumns As Integer = r.Columns.Count
        Dim numCells As Long = CLng(numRows) * numColumns

        ' Message builder
        Dim Message As Func(Of String, Integer, String) =
            Function(p_ResourceKey As String, p_Count As Integer) _
            p_Context.CreateStringServer(LocalizedStringCategory.Message, "Message").ResourceString(p_ResourceKey, p_Count.ToString("N0"))

        ' Zero disables a limit. Checks run in the order rows, columns, cells, minimum before
        ' maximum, and the first failure is returned. Counts are shown with group separators, e.g.
        ' 1,000.
        If (p_MinimumNumRows > 0 And numRows < p_MinimumNumRows) Then
            Return Message("SelectAtLeastXRows", p_MinimumNumRows)
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ElseIf (p_MaximumNumRows > 0 And numRows > p_MaximumNumRows) Then
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
            Return Message("SelectAtMostXRows", p_MaximumNumRows)
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ElseIf (p_MinimumNumColumns > 0 And numColumns < p_MinimumNumColumns) Then
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
            Return Message("SelectAtLeastXColumns", p_MinimumNumColumns)
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ElseIf (p_MaximumNumColumns > 0 And numColumns > p_MaximumNumColumns) Then
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
            Return Message("SelectAtMostXColumns", p_MaximumNumColumns)
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ElseIf (p_MinimumNumCells > 0 And numCells < p_MinimumNumCells) Then
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
            Return Message("SelectAtLeastXCells", p_MinimumNumCells)
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ElseIf (p_MaximumNumCells > 0 And numCells > p_MaximumNumCells) Then
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
            Return Message("SelectAtMostXCells", p_MaximumNumCells)
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        Else
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
            Return Nothing 'Valid
        End If
    End Function

    ''' <summary>
    ''' Safely select the current range from the users point of view.
    ''' </summary>
    ''' <param name="r"></param>
    ''' <param name="p_PreventEvents">If True, (temporarily) disables event processing so
    ''' Worksheet Change events, etc, won't throw</param>
    Public Shared Sub SetAsSelection(r As Range, Optional p_PreventEvents As Boolean = False)
        If r Is Nothing Then
            Throw New ArgumentNullException("r")
        End If

        Dim xlApp As Application = Nothing
        Dim xlWS As Worksheet
        Dim wasEnabled As Boolean
        Try
            xlApp = r.Application
            xlWS = CType(r.Parent, Worksheet)

            ' Events are disabled only when requested, and only if they were on.
            If p_PreventEvents Then
                wasEnabled = xlApp.EnableEvents
                If wasEnabled Then xlApp.EnableEvents = False
            End If

            ' The parent sheet is activated first, since a range can only be selected on the
            ' active sheet. Any failure is swallowed.
            If xlApp.ActiveSheet IsNot xlWS Then
                xlWS.Activate()
            End If

            r.Select()

        Catch ex As Exception
            ' avoid exception when trying to select a range
        Finally
            If p_PreventEvents AndAlso wasEnabled AndAlso xlApp IsNot Nothing Then xlApp.EnableEvents = True
        End Try
    End Sub

    '-------------------------------------------------------------------------------
    'Returns whether the cell in in the visible range of the sheet
    '-------------------------------------------------------------------------------
    Public Shared Function CellIsInVisibleRange(p_Cell As Range,
                        Optional p_DefaultOnError As Boolean = True) As Boolean

        Try
            CellIsInVisibleRange = p_Cell.Application.Intersect(
                p_Cell.Application.ActiveWindow.VisibleRange, p_Cell) IsNot Nothing
        Catch ex As Exception
            Return p_DefaultOnError
        End Try
    End Function

    ''' <summary>
    ''' Returns the first visible cell in the range.
    ''' Returns Nothing if the Range does not overlap the view.
    ''' </summary>
    Public Shared Function GetFirstVisibleCellInRange(p_Range As Range) As Range

        Try
            ' Returns Nothing when the range lies outside the active window's visible area.
            GetFirstVisibleCellInRange =
            CType(p_Range.Application.Intersect(p_Range.Application.ActiveWindow.VisibleRange, p_Range).Cells(1, 1), Range)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function GetNthCellInRange(r As Range, n As Integer) As Range
        ' n is 1-based, row by row. With 3 columns, n = 5 gives row 2, column 2.
        Dim adjustedI As Integer = ((n - 1) \ r.Columns.Count) + 1
        Dim adjustedJ As Integer = ((n - 1) Mod (r.Columns.Count)) + 1
        Return CType(r.Cells(adjustedI, adjustedJ), Range)
    End Function

    ''' <summary>
    ''' Process merged cells. Each merged area is replaced by its first cell.
    ''' </summary>
    ''' <param name="p_Context"></param>
    ''' <param name="p_Range"></param>
    ''' <returns></returns>
    ''' <remarks>
    '''  If the range is a merged cell, its first cell is returned.  If the range has a mixed
    '''  merge status, the union of its cells is built with each merged area replaced by
    '''  its first cell.
    ''' </remarks>
    Public Shared Function ProcessMergedCells(p_Context As AddinContext, p_Range As Range) As Range
        '15 January 2004
        '---------------
        ' Must handle a merged-cell Range
        ' Convert its Range to the first cell of the Range
        Try
            ' MergeCells is True only when the whole range is merged, and it maps to its first
            ' cell. A mixed range cannot be cast to Boolean and drops into the per-cell path
            ' below.
            If CType(p_Range.MergeCells, Boolean) Then
                Return XLRange.Cell(p_Range, 1)
                'No matter how large, converted to the single cell Range.
            Else
                Return p_Range
            End If

        Catch
            ' =============
            ' Merge test produced an error (Mixed merge status in a multicell range).
            ' This happens when the Range is disjoint, so even a one-cell ExcelRangeSelector's
            ' Range could include a merged cell.  Work out if the range is manageable
            ' If large with merged cells in it, return error.
            ' =============
        End Try

        ' The per-cell path is refused above 1000 cells.
        If p_Range.Cells.Count > 1000 Then
            Throw New PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.Message, "Message_UnableToHandleMergedCells"))
        End If

        Dim result As Range = Nothing
        Dim xlApp As Application = p_Range.Application
        Try
            For Each iCell As Range In p_Range
                ' Each merged cell is replaced by the first cell of its merge area before the
                ' union.
                If CType(iCell.MergeCells, Boolean) Then iCell = XLRange.Cell(iCell.MergeArea, 1)
                If IsNothing(result) Then
                    result = iCell
                Else
                    result = xlApp.Union(result, iCell)
                End If
            Next
        Catch
            ' =============
            ' Merge test produced an error
            ' This happens when the Range is disjoint, so even a one-cell selection
            ' could include a merged cell.  Work out if the selection is managable
            ' If not, return error.
            ' =============
            Throw New PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.Message, "Message_UnableToHandleMergedCells"))
        End Try

        Return result
    End Function

    Public Shared Sub UpdateNumberFormatLocal(p_Range As Range, Optional p_Format As String = "General")
        ' Work around the problem with Excel updating values after changing number format

        With p_Range
            .NumberFormatLocal = p_Format
            ' Writing Value back makes Excel re-enter every cell under the new format. Formulas in
            ' the range are replaced by their values.
            .Value = .Value
        End With
    End Sub

    Public Shared Sub ConvertNumberStoredAsText(p_Context As AddinContext, p_Range As Range)
        If p_Range Is Nothing Then Exit Sub
        ' Every exit, normal or error, runs through L0, where the status bar message and the saved
        ' application settings are restored.
        On Error GoTo L0
        ' Expands on method http://support.microsoft.com/kb/290136
        ' Converts numbers stored as text to normal numbers

        Dim stringServer As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Message, "ExcelStatus")
        Dim xlApp As Application = p_Range.Worksheet.Application
        Dim interfaceState As InterfaceState =
            XLApplication.SetInterfaceState(xlApp, stringServer.ResourceString("FormattingCells"), True, True, False, True, True, False)

        Dim priorScreenUpdating As Boolean = xlApp.ScreenUpdating
        Dim priorEnableCancelKey As XlEnableCancelKey = xlApp.EnableCancelKey

        xlApp.ScreenUpdating = True
        ' With xlErrorHandler, an Esc press surfaces as error 18, which L0 reports as a user
        ' interruption.
        xlApp.EnableCancelKey = XlEnableCancelKey.xlErrorHandler

        Dim maxI As Integer = p_Range.Cells.Count
        For i As Integer = 1 To maxI
            Dim nextCell As Range = CType(p_Range.Cells(i), Range)

            Dim v As Object = nextCell.Value()
            If v IsNot Nothing AndAlso Not CType(nextCell.HasFormula, Boolean) Then
                Dim s As String = CStr(v)
                ' A trailing percent sign is removed before parsing, and the value is divided by
                ' 100, so "50%" is stored as 0.5. The number format is taken from the original
                ' text.
                Dim isPercentage As Boolean = s.EndsWith(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.PercentSymbol)
                Dim d As Double
                Dim success As Boolean =
                Double.TryParse(If(isPercentage,
                                    s.TrimEnd(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.PercentSymbol.ToCharArray()),
                                    s),
                                System.Globalization.NumberStyles.Any,
                                System.Globalization.CultureInfo.CurrentCulture,
                                d)
                If success Then
                    Dim f As String = ParsedExcelNumberFormat.ExcelNumberFormatString(s, "General")
                    Dim v2 As Double = If(isPercentage, d / 100, d)
                    nextCell.NumberFormatLocal = f
                    nextCell.Value = v2
                End If
            End If

            ' Progress is shown every 1000 cells.
            If i Mod 1000 = 0 Then
                Dim cancelHint As String = If(xlApp.EnableCancelKey = XlEnableCancelKey.xlErrorHandler,
                        stringServer.ResourceString("PressEscapeToCancel"), "")
                Dim progressText As String = stringServer.ResourceString("FormattingCellsProgress", i.ToString("N0"), maxI.ToString("N0")) & " " & cancelHint

                XLApplication.SetStatusBar(xlApp, progressText)
            End If
        Next

L0:     'Restore Error-handling
        If Err.Number = 18 Then
            XLApplication.SetStatusBar(xlApp,
                                       stringServer.ResourceString("FormattingCellsInterruptedByUser"))
        ElseIf Err.Number <> 0 Then
            XLApplication.SetStatusBar(xlApp,
                                       stringServer.ResourceString("FormattingCellsInterruptedByError", Err.Description))
        End If

        On Error GoTo 0
        If xlApp.ScreenUpdating <> priorScreenUpdating Then
            xlApp.ScreenUpdating = priorScreenUpdating
        End If
        If xlApp.EnableCancelKey <> priorEnableCancelKey Then
            xlApp.EnableCancelKey = priorEnableCancelKey
        End If
        If interfaceState IsNot Nothing Then
            interfaceState.Restore(xlApp, False)
        End If
    End Sub

    ' =================================================================================
    ' BorderAround
    ' =================================================================================
    ' <--BorderAround-->
    Public Shared Sub BorderAround(p_Range As Range, p_BorderWeight As XlBorderWeight)
        With p_Range
            ' Only the four outer edges change weight. Inner borders and line styles are left
            ' alone.
            .Borders(XlBordersIndex.xlEdgeTop).Weight = p_BorderWeight
            .Borders(XlBordersIndex.xlEdgeLeft).Weight = p_BorderWeight
            .Borders(XlBordersIndex.xlEdgeRight).Weight = p_BorderWeight
            .Borders(XlBordersIndex.xlEdgeBottom).Weight = p_BorderWeight
        End With

    End Sub

    ' ------------------------------------------------------------------------------------------------
    '
    ' ArrayOfRangesFromRange
    ' ArrayOfCellsFromRange
    '
    ' Converts a range into an array of Range Areas
    '
    ' ------------------------------------------------------------------------------------------------
    Public Shared Function ArrayOfRangesFromRange(p_AddinContext As AddinContext,
            p_range As Range) As Range()

        Dim rngArr As Range() = Nothing
        For Each area As Range In p_range.Areas
            If rngArr Is Nothing Then
                ReDim rngArr(0)
            Else
                ReDim Preserve rngArr(UBound(rngArr) + 1)
            End If
            rngArr(UBound(rngArr)) = area
        Next
        ' The combined range is not used; the effect of this call is the message and
        ' OperationCanceledException that CellsToRange raises when the address exceeds 255
        ' characters. The areas are then collected again and returned.
        CellsToRange(p_AddinContext, rngArr)
        rngArr = Nothing

        For Each area As Range In p_range.Areas
            If rngArr Is Nothing Then
                ReDim rngArr(0)
            Else
                ReDim Preserve rngArr(UBound(rngArr) + 1)
            End If
            rngArr(UBound(rngArr)) = area
        Next
        Return rngArr
    End Function

    ''' <summary>
    ''' Converts a range into a collection of individual Cells
    ''' </summary>
    ''' <param name="p_Range">Excel Range to be converted into a collection of individual Cells</param>
    ''' <returns>Collection of individual cells making up the range p_Range</returns>
    Public Shared Function ArrayOfCellsFromRange(p_Range As Range) As IEnumerable(Of Range)
        Dim cellList As New List(Of Range)
        For Each area As Range In p_Range.Areas
            For Each thisCell As Range In area
                cellList.Add(thisCell)
            Next
        Next
        Return cellList

    End Function

    ''' <summary>
    ''' Returns the position of the Cell in the Range starting at 0.
    ''' The range positions are enumerated by rows.
    ''' </summary>
    ''' <param name="p_Range">A multi-cell Excel Range</param>
    ''' <param name="p_Cell">An overlapping Cell</param>
    ''' <returns>A single-number indicating the position of the Cell in the Range </returns>
    Public Shared Function CellPositionInRange(p_Range As Range, p_Cell As Range) As Integer

        Dim rowOffset As Integer = p_Cell.Row - p_Range.Row
        Dim colOffset As Integer = p_Cell.Column - p_Range.Column
        Dim nCols As Integer = p_Range.Columns.Count
        ' Zero-based, row by row. In B2:D5 (3 columns), C4 is 2 * 3 + 1 = 7. The cell is not
        ' checked to lie inside the range.
        Return rowOffset * nCols + colOffset

    End Function

    ''' <summary>
    ''' Returns a string-name of the defined name at the given cell
    ''' or Nothing if not a defined name.
    ''' </summary>
    ''' <param name="p_Context">Used to read the cell's formula</param>
    ''' <param name="p_Cell"></param>
    ''' <returns></returns>
    ''' <remarks>
    '''  For names created in Excel 5, String of Form 'string'!Name will not be recognized as a defined name.
    '''  Safer to just ignore the sheetName in the check for a defined name
    ''' </remarks>
    Public Shared Function GetDefinedNameInCell(p_Context As AddinContext, p_Cell As Range) As String

        If p_Context Is Nothing Then Throw New ArgumentNullException("p_Context")
        If p_Cell Is Nothing Then Throw New ArgumentNullException("p_Cell")

        ' Return if no formula in cell
        If CType(p_Cell.HasFormula, Boolean) Then
            Dim f As String = XLRange.GetFormulaXLocal(p_Context, p_Cell, False)
            Dim xlW As Worksheet = p_Cell.Worksheet
            Dim xlWS As Workbook = CType(xlW.Parent, Workbook)

            ' Leading "=", "+" and "-" are stripped, so "=-Rate" gives "Rate". The name is looked
            ' up among workbook-level and worksheet-level names.
            Dim definedNameSubstring As String = f.TrimStart("="c, "+"c, "-"c)

            ' Interestingly, this will still return a value even if the formula is 
            ' the inverse of a DefinedName (-Name) but the - sign will have to be re-added
            If XLWorkbook.DefinedNameExists(xlWS, definedNameSubstring, False) OrElse
             XLWorksheet.DefinedNameExists(xlW, definedNameSubstring, False) Then
                Return definedNameSubstring
            End If
        End If
        Return Nothing
    End Function

    Public Shared Function GetRowIndicesFromRange(p_Cell As Range) As IEnumerable(Of Integer)
        If p_Cell Is Nothing Then Throw New ArgumentNullException("p_Cell")
        Dim rows As New List(Of Integer)

        ' Returns distinct sheet row numbers over all areas, sorted ascending.
        For Each area As Range In p_Cell.Areas
            For Each row As Range In area.Rows
                Dim rowIndex As Integer = row.Row()
                If rows.Contains(rowIndex) = False Then
                    rows.Add(rowIndex)
                End If
            Next row
        Next area

        rows.Sort()
        Return rows
    End Function

    Public Shared Function GetTotalRowCount(p_Cell As Range) As Integer
        If p_Cell Is Nothing Then Throw New ArgumentNullException("p_Cell")
        Dim rows As Integer

        For Each area As Range In p_Cell.Areas
            ' Rows are summed per area, so overlapping areas count twice. A1:A3 plus A2:A5 gives
            ' 7.
            rows += area.Rows.Count
        Next area

        Return rows
    End Function

    Public Shared Function RowIndicesToArrayOfAddresses(p_Rows As IEnumerable(Of Integer)) As IEnumerable(Of String)
        If p_Rows Is Nothing Then Throw New ArgumentNullException("p_Rows")
        Dim retVal As New List(Of String)

        If p_Rows.Count = 0 Then
            Return retVal
        End If

        ' Expects ascending, distinct rows. Runs collapse into whole-row addresses, so
        ' {2,3,4,7,9,10} gives "$2:$4", "$7:$7", "$9:$10". An empty input gives an empty list.
        Dim maxIndex As Integer = p_Rows.Count - 1
        Dim origin As Integer = p_Rows(0)
        Dim last As Integer = p_Rows(0)

        For i As Integer = 1 To maxIndex
            last = p_Rows(i)
            Dim prev As Integer = p_Rows(i - 1)

            If last - prev <> 1 Then
                Dim address As String = $"${origin}:${prev}"
                retVal.Add(address)

                origin = last
            End If
        Next i

        Dim lastAddress As String = $"${origin}:${last}"
        retVal.Add(lastAddress)

        Return retVal
    End Function

    Public Shared Function RowIndicesToRange(p_WS As Worksheet, p_RowIndices As IEnumerable(Of Integer)) As Range
        ' An empty index list gives Nothing.
        Dim retVal As Range = Nothing
        Dim addresses As IEnumerable(Of String) = RowIndicesToArrayOfAddresses(p_RowIndices)

        For Each address As String In addresses
            Dim r As Range = p_WS.Range(address)
            retVal = XLRange.Union(retVal, r)
        Next

        Return retVal
    End Function

    Public Shared Function InsertBlankRows(p_RangeToInsert As Range) As Boolean
        If p_RangeToInsert Is Nothing Then Throw New ArgumentNullException("p_RangeToInsert")

        Dim WS As Worksheet = p_RangeToInsert.Worksheet
        ' The address is saved as text before inserting. After the insert, that address points at
        ' the new blank rows, whose inherited formats and validation are then cleared.
        Dim addr As String = p_RangeToInsert.Address()
        Dim success As Boolean =
            CType(p_RangeToInsert.EntireRow.Insert(), Boolean)

        If success Then
            Dim r As Range = WS.Range(addr).EntireRow()
            r.ClearFormats()
            r.Validation.Delete()

            Return True
        Else
            ' Insufficient space for the requested area
            Return False
        End If
    End Function

    Public Shared Function InsertBlankColumns(p_RangeToInsert As Range) As Boolean
        If p_RangeToInsert Is Nothing Then Throw New ArgumentNullException("p_RangeToInsert")

        Dim WS As Worksheet = p_RangeToInsert.Worksheet
        ' Same as InsertBlankRows: the saved address points at the new columns after the insert.
        Dim addr As String = p_RangeToInsert.Address()
        Dim success As Boolean =
            CType(p_RangeToInsert.EntireColumn.Insert(), Boolean)

        If success Then
            Dim r As Range = WS.Range(addr).EntireColumn()
            r.ClearFormats()
            r.Validation.Delete()

            Return True
        Else
            ' Insufficient space
            Return False
        End If
    End Function
    ''' <summary>What a bound cell of an adjustable range holds, as GetCellValueEvaluation finds it.</summary>
    Public Enum CellValueEvaluation
        EvaluatedOK
        ErrorValue
        NotNumeric
        InAdjustableCells
    End Enum

    ''' <summary>
    ''' Checks one cell a bound refers to: it must hold a number, and it must lie in none of the given ranges
    ''' (the bound texts, by grid row, that overlap the adjustable cells being bounded).
    ''' </summary>
    Public Shared Function GetCellValueEvaluation(p_Cell As Range, p_OverlappingRanges As List(Of KeyValuePair(Of Integer, String))) As CellValueEvaluation
        Dim v As Object = p_Cell.Value()
        If XLApplication.IsExcelErrorValue(v) Then Return CellValueEvaluation.ErrorValue
        If v Is Nothing OrElse TypeOf v Is String OrElse TypeOf v Is Boolean OrElse Not IsNumeric(v) Then Return CellValueEvaluation.NotNumeric
        For Each l_Entry As KeyValuePair(Of Integer, String) In p_OverlappingRanges
            Dim l_Range As Range = FromDialogDisplayString(l_Entry.Value, p_Cell.Application)
            If l_Range IsNot Nothing AndAlso Overlap(p_Cell, l_Range) Then Return CellValueEvaluation.InAdjustableCells
        Next
        Return CellValueEvaluation.EvaluatedOK
    End Function

    ''' <summary>The message for a failed evaluation, from the calling form's messages ("CellValue" and the member's name).</summary>
    Public Shared Function CellValueEvaluationDescription(p_Evaluation As CellValueEvaluation, p_Localizer As FormLocalizer) As String
        Return p_Localizer.Message("CellValue" & p_Evaluation.ToString())
    End Function

End Class
