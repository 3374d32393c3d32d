''' <summary>Cell address texts as the model scan writes them for inputs and outputs.</summary>
Public Class ModelScanTests

    ' With one workbook open, the automatic workbook form falls to the automatic worksheet form:
    ' the bare address for a one-sheet book, sheet and address once the book has two sheets.
    <Fact>
    Public Sub AutoWorkbookWithOneWorkbookGivesTheWorksheetForm()
        Dim l_Workbook = New Microsoft.Office.Interop.Excel.ApplicationClass().Workbooks.Add()
        Dim l_Cell = l_Workbook.Worksheets(1).Range("B2")
        Assert.Equal("B2", ModelScan.ExcelCellAddressDisplayText(l_Cell, ExcelCellAddressQualification.AutoWorkbook))
        l_Workbook.Worksheets.Add()
        Assert.Equal(2, l_Workbook.Worksheets.Count)
        Assert.Equal(l_Cell.Worksheet.Name & "!B2", ModelScan.ExcelCellAddressDisplayText(l_Cell, ExcelCellAddressQualification.AutoWorkbook))
    End Sub

End Class
