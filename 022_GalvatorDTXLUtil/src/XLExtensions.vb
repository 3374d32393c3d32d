Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' The add-ins call the XLRange/XLWorkbook helpers on the Excel object itself
''' (p_Row.Cell(1, 2), p_Workbook.Worksheet(name)); these forward to the shared helpers.
''' </summary>
Public Module XLExtensions

    ''' <summary>
    ''' Range receiver with a row and column; the Worksheet overload below takes the same arguments,
    ''' so which one runs depends on the declared type of the object it is called on.
    ''' </summary>
    <Extension>
    Public Function Cell(p_Range As Range, p_Row As Integer, p_Column As Integer) As Range
        Return XLRange.Cell(p_Range, p_Row, p_Column)
    End Function

    <Extension>
    Public Function Cell(p_Worksheet As Worksheet, p_Row As Integer, p_Column As Integer) As Range
        Return XLRange.Cell(p_Worksheet, p_Row, p_Column)
    End Function

    ''' <summary>
    ''' One-argument overload: a single index instead of a row/column pair, handed unchanged to the
    ''' matching XLRange.Cell.
    ''' </summary>
    <Extension>
    Public Function Cell(p_Range As Range, p_Index As Integer) As Range
        Return XLRange.Cell(p_Range, p_Index)
    End Function

    <Extension>
    Public Function ParentWorksheet(p_Range As Range) As Worksheet
        Return XLRange.ParentWorksheet(p_Range)
    End Function

    <Extension>
    Public Function ParentWorkbook(p_Range As Range) As Workbook
        Return XLRange.ParentWorkbook(p_Range)
    End Function

    ''' <summary>
    ''' IsLarge and ContainsMultipleCells give XLRange's answer as it is; the size rule lives there,
    ''' not here.
    ''' </summary>
    <Extension>
    Public Function IsLarge(p_Range As Range) As Boolean
        Return XLRange.IsLarge(p_Range)
    End Function

    <Extension>
    Public Function ContainsMultipleCells(p_Range As Range) As Boolean
        Return XLRange.ContainsMultipleCells(p_Range)
    End Function

    ''' <summary>
    ''' The optional flag keeps its default of False, so a caller that omits it gets the same call
    ''' as XLRange.SetAsSelection with False.
    ''' </summary>
    <Extension>
    Public Sub SetAsSelection(p_Range As Range, Optional p_PreventEvents As Boolean = False)
        XLRange.SetAsSelection(p_Range, p_PreventEvents)
    End Sub

    <Extension>
    Public Function ToDialogDisplayString(p_Range As Range) As String
        Return XLRange.ToDialogDisplayString(p_Range)
    End Function

    ''' <summary>
    ''' Kept as a separate name from ToDialogDisplayString so callers pick the variant by name; both
    ''' only forward.
    ''' </summary>
    <Extension>
    Public Function ToDialogDisplayString_SupportExcelNames(p_Range As Range) As String
        Return XLRange.ToDialogDisplayString_SupportExcelNames(p_Range)
    End Function

    ''' <summary>
    ''' The range is the receiver here but the second argument of XLRange.SetFormulaX, which takes
    ''' the context first; keep this reordering if either signature changes.
    ''' </summary>
    <Extension>
    Public Sub SetFormulaX(p_Range As Range, p_Context As AddinContext, p_FormulaText As String)
        XLRange.SetFormulaX(p_Context, p_Range, p_FormulaText)
    End Sub

    ''' <summary>
    ''' Same argument reordering as SetFormulaX; the optional flag defaults to False and is handed
    ''' on.
    ''' </summary>
    <Extension>
    Public Function GetFormulaX(p_Range As Range, p_Context As AddinContext, Optional p_ReturnEmptyStringIfNoFormula As Boolean = False) As String
        Return XLRange.GetFormulaX(p_Context, p_Range, p_ReturnEmptyStringIfNoFormula)
    End Function

    ''' <summary>
    ''' Called as p_Workbook.Worksheet(name), this shares its name with the Worksheet interop type
    ''' it returns.
    ''' </summary>
    <Extension>
    Public Function Worksheet(p_Workbook As Workbook, p_WorksheetName As String) As Worksheet
        Return XLWorkbook.Worksheet(p_Workbook, p_WorksheetName)
    End Function

    ''' <summary>
    ''' Returns XLWorkbook's Boolean result unchanged.
    ''' </summary>
    <Extension>
    Public Function DeleteWorksheetIfExists(p_Workbook As Workbook, p_WorksheetName As String) As Boolean
        Return XLWorkbook.DeleteWorksheetIfExists(p_Workbook, p_WorksheetName)
    End Function

    <Extension>
    Public Sub DefinedNameDeleteIfExists(p_Workbook As Workbook, p_DefinedName As String)
        XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, p_DefinedName)
    End Sub

End Module
