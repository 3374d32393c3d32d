''' <summary>Cell address texts as the model scan writes them for inputs and outputs.</summary>
Public Class ModelScanTests

    ' With one workbook open, the automatic workbook form falls to the automatic worksheet form:
    ' the bare address for a one-sheet book, sheet and address once the book has two sheets.
    <Fact>
    Public Sub AutoWorkbookWithOneWorkbookGivesTheWorksheetForm()
        ' No context is made here, so this new application object holds only this one workbook,
        ' which is the case the automatic workbook form depends on.
        Dim l_Workbook = New Microsoft.Office.Interop.Excel.ApplicationClass().Workbooks.Add()
        Dim l_Cell = l_Workbook.Worksheets(1).Range("B2")
        ' With one workbook of one sheet, the text is the bare address.
        Assert.Equal("B2", ModelScan.ExcelCellAddressDisplayText(l_Cell, ExcelCellAddressQualification.AutoWorkbook))
        l_Workbook.Worksheets.Add()
        Assert.Equal(2, l_Workbook.Worksheets.Count)
        ' The expected text is built from the cell's own sheet name, so the check does not depend
        ' on what name the added sheet takes or where it is inserted.
        Assert.Equal(l_Cell.Worksheet.Name & "!B2", ModelScan.ExcelCellAddressDisplayText(l_Cell, ExcelCellAddressQualification.AutoWorkbook))
    End Sub

    ' Collecting a table function that already collects leaves its one RiskCollect.
    <Fact>
    Public Sub CollectOnACollectingTableFunctionKeepsOneRiskCollect()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Cell = New Microsoft.Office.Interop.Excel.ApplicationClass().Workbooks.Add().Worksheets(1).Range("A1")
        ' The formula already carries RiskCollect(), and the input is given the same text as its
        ' local function.
        l_Cell.Formula = "=RiskVaryTable(B1:C3,RiskCollect())"
        Dim l_Input As New TableInput(l_Context, l_Cell, "RiskVaryTable(B1:C3,RiskCollect())")
        ' Turning Collect on for an input that already collects must leave the formula untouched.
        ' The whole formula is compared, so a second RiskCollect() would fail the check.
        FunctionUtilities.EditDistribution(l_Context, l_Input, DistributionProperty.Collect, True)
        Assert.Equal("=RiskVaryTable(B1:C3,RiskCollect())", CStr(l_Cell.Formula))
    End Sub

    ''' <summary>A collecting table input, as a scan gives it, without the formula parser.</summary>
    Private Class TableInput
        Inherits ModelInput
        ''' <summary>
        ''' Only Cell and LocalFunction receive values. HasCollect is True through its initializer,
        ''' and every other override returns Nothing or its type's default.
        ''' </summary>
        Public Sub New(p_Context As RiskContext, p_Cell As Microsoft.Office.Interop.Excel.Range, p_LocalFunction As String)
            MyBase.New(p_Context)
            Cell = p_Cell
            LocalFunction = p_LocalFunction
        End Sub
        Public Overrides ReadOnly Property HasLock As Boolean
        Public Overrides ReadOnly Property HasCollect As Boolean = True
        Public Overrides ReadOnly Property Cell As Microsoft.Office.Interop.Excel.Range
        Public Overrides ReadOnly Property LocalFunction As String
        Default Public Overrides ReadOnly Property ExcelCellAddressDisplayText(p_Qualification As ExcelCellAddressQualification) As String
            Get
                Return Nothing
            End Get
        End Property
        Public Overrides ReadOnly Property FormulaSegment As TextSegment
        Public Overrides ReadOnly Property InputIndexInFormula As Integer
        Public Overrides ReadOnly Property Name(Optional p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
            Get
                Return Nothing
            End Get
        End Property
        Public Overrides ReadOnly Property DefaultNameInUse As Boolean
        Public Overrides ReadOnly Property Units As String
        Public Overrides ReadOnly Property Category(p_HeadingType As HeadingType) As String
            Get
                Return Nothing
            End Get
        End Property
        Public Overrides ReadOnly Property UseDateFormatting As Boolean
        Public Overrides ReadOnly Property NumberFormatter As DistributionNumberFormatter
        Protected Overrides ReadOnly Property RiskFunction As Galvator.DT.ParseExcelFormula.ParsedExcelFormula.RiskFunction
        Public Overrides ReadOnly Property CorrelationName As String
        Public Overrides ReadOnly Property CorrelationInstance As String
        Public Overrides ReadOnly Property CorrelationColumn As String
        Public Overrides ReadOnly Property CorrelationMethod As CorrelationMethod
        Public Overrides ReadOnly Property FirstInputInTimeSeries As Integer
        Public Overrides ReadOnly Property IsTimeSeries As Boolean
        Public Overrides ReadOnly Property NumTimePeriods As Integer
        Public Overrides ReadOnly Property TimeSeriesIndex As Integer
        Public Overrides ReadOnly Property PDFFunction As String
        Public Overrides ReadOnly Property HasErrors As Boolean
    End Class

    ' Excel gives an array result as a 1-based two-dimensional array; the evaluation gives its first value.
    <Fact>
    Public Sub EvaluateFormulaOfAnArrayResultGivesItsFirstValue()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Cell = l_Context.ExcelApplication.Workbooks.Add().Worksheets(1).Range("A1")
        ' Array.CreateInstance with lower bounds {1, 1} gives a 2x2 array indexed from 1. A plain
        ' VB array would start at 0.
        Dim l_Values(,) As Object = DirectCast(Array.CreateInstance(GetType(Object), {2, 2}, {1, 1}), Object(,))
        l_Values(1, 1) = 7.0 : l_Values(1, 2) = 8.0 : l_Values(2, 1) = 9.0 : l_Values(2, 2) = 10.0
        ' Registering TESTARRAY on the application makes "=TESTARRAY()" evaluate to this array.
        DirectCast(l_Context.ExcelApplication, Microsoft.Office.Interop.Excel.ApplicationClass).RegisterFunction("TESTARRAY", Function(args) l_Values)
        ' The expected "7" is element (1, 1) as text. Reading (0, 0) on this array would throw
        ' IndexOutOfRangeException, because its indexes start at 1.
        Assert.Equal("7", ModelScan.EvaluateFormula(l_Context, l_Cell, "=TESTARRAY()", False))
    End Sub

End Class
