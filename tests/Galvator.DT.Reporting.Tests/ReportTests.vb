Imports System.Drawing
Imports System.IO.Compression
Imports DevExpress.XtraReports.UI
Imports Microsoft.Office.Interop

Public Class ReportTests

    ' Job: a report object is exported to an Excel workbook and to PDF.
    <Fact>
    Public Sub ExportsAReportToExcelAndPdf()
        Dim dx As New DXReportObject() With {.ReportOutput = ReportDestinationType.PDF}
        Dim band As New DXSubBand("Summary")
        band.Controls.Add(New XRLabel() With {.Text = "Revenue 42", .BoundsF = New RectangleF(0, 0, 300, 25)})
        dx.AddDetailsTablesReportSubBands(band)
        Dim report As New Report(dx)
        Dim xlsx = Path.Combine(Path.GetTempPath(), "report-job.xlsx"), pdf = Path.ChangeExtension(xlsx, ".pdf")

        report.ExportReportToExcel(dx, xlsx, False)
        Using zip = ZipFile.OpenRead(xlsx)
            Dim text = String.Join("", zip.Entries.Where(Function(e) e.FullName.StartsWith("xl/")).Select(Function(e) New StreamReader(e.Open()).ReadToEnd()))
            Assert.Contains("Revenue 42", text)
        End Using

        report.ExportReportToPDF(New TestContext(), dx, pdf)
        Assert.Equal("%PDF", File.ReadAllText(pdf).Substring(0, 4))
    End Sub

    ' A name already queued or in the workbook gets "(n)" (or " (n+1)" for optimization reports); a
    ' candidate over Excel's 31 characters is cut to 25 before the suffix.
    <Fact>
    Public Sub UniqueSheetNamesCountUpAndStayWithinExcelsLimit()
        Dim queued As New List(Of String) From {"Sales", "Sales(1)"}
        Assert.Equal("Sales(2)", Utilities.ValidateUniqueSheetName(Nothing, "Sales", queued))
        Assert.Equal("Sales (2)", Utilities.ValidateUniqueSheetName(Nothing, "Sales", queued, True))
        Assert.Equal("Costs", Utilities.ValidateUniqueSheetName(Nothing, "Costs", queued))
        Dim longName = New String("x"c, 30)
        Assert.Equal(New String("x"c, 25) & "(1)", Utilities.ValidateUniqueSheetName(Nothing, longName, New List(Of String) From {longName}))
    End Sub

    ' The tables of a report sheet: themed header, data and row-title colours with hairline inside
    ' lines, or the plain grey/white/beige scheme.
    <Fact>
    Public Sub FormatTableUsesTheThemeOrThePlainColours()
        Dim ctx As New TestAddinContext()
        Dim book As New ExcelReportWorkbook(ctx, ReportExcelWorkbookType.NewWorkbook)
        Dim sheet = book.NewReportWorksheet("Table")
        Dim table As Excel.Range = sheet.ExcelWorksheet.Range("B2:D5")

        sheet.FormatTable(table, True)
        Assert.Equal(ExcelReportThemes.ThemeColor(ThemeItem.ReportTableHeader, False), CInt(sheet.ExcelWorksheet.Range("C2").Interior.Color))
        Assert.Equal(ExcelReportThemes.ThemeColor(ThemeItem.ReportTableHeader, False), CInt(sheet.ExcelWorksheet.Range("B4").Interior.Color))
        Assert.Equal(ColorTranslator.ToOle(Color.White), CInt(sheet.ExcelWorksheet.Range("D5").Interior.Color))
        Assert.Equal(CInt(Excel.XlBorderWeight.xlHairline), CInt(sheet.ExcelWorksheet.Range("C3:D5").Borders(Excel.XlBordersIndex.xlInsideVertical).Weight))

        sheet.FormatTable(table, False)
        Assert.Equal(ColorTranslator.ToOle(Color.LightGray), CInt(sheet.ExcelWorksheet.Range("C2").Interior.Color))
        Assert.Equal(ColorTranslator.ToOle(Color.Beige), CInt(sheet.ExcelWorksheet.Range("B4").Interior.Color))
    End Sub

    ' Report sheets go after the last sheet under unique names; the first one made is the one shown.
    <Fact>
    Public Sub ReportSheetsAreAppendedUnderUniqueNames()
        Dim ctx As New TestAddinContext()
        Dim book As New ExcelReportWorkbook(ctx, ReportExcelWorkbookType.NewWorkbook)
        Dim first = book.NewReportWorksheet("Summary")
        Dim second = book.NewReportWorksheet("Summary")
        Assert.NotEqual(first.ExcelWorksheet.Name, second.ExcelWorksheet.Name)
        Assert.Same(second.ExcelWorksheet, book.ExcelWorkbook.Sheets(book.ExcelWorkbook.Sheets.Count))
        Assert.True(ExcelReportWorksheet.WorksheetHasCreationTag(first.ExcelWorksheet))
        book.ActivateFirstWorksheetCreated()
        Assert.Equal(first.ExcelWorksheet.Name, book.ExcelWorkbook.ActiveSheet.Name)
    End Sub

    ' Only a sheet a report made carries the creation tag; a plain sheet of the same workbook has none,
    ' whether or not a product is asked for.
    <Fact>
    Public Sub APlainSheetHasNoCreationTag()
        Dim ctx As New TestAddinContext()
        Dim book As New ExcelReportWorkbook(ctx, ReportExcelWorkbookType.NewWorkbook)
        Dim report = book.NewReportWorksheet("Summary")
        Dim plain As Excel.Worksheet = book.ExcelWorkbook.Worksheets.Add()
        Assert.False(ExcelReportWorksheet.WorksheetHasCreationTag(plain))
        Assert.False(ExcelReportWorksheet.WorksheetHasCreationTag(plain, Product.Risk))
        Assert.True(ExcelReportWorksheet.WorksheetHasCreationTag(report.ExcelWorksheet, Product.Risk))
    End Sub

End Class
