' Stand-in for Excel's file handling: reads and writes workbooks as .xlsx through DocumentFormat.OpenXml.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Namespace Global.Microsoft.Office.Interop.Excel

    Friend Module Xlsx
        Private ReadOnly BuiltInFormats As New Dictionary(Of UInteger, String) From {
            {0, "General"}, {1, "0"}, {2, "0.00"}, {3, "#,##0"}, {4, "#,##0.00"}, {9, "0%"}, {10, "0.00%"}, {11, "0.00E+00"},
            {14, "m/d/yyyy"}, {15, "d-mmm-yy"}, {16, "d-mmm"}, {17, "mmm-yy"}, {18, "h:mm AM/PM"}, {19, "h:mm:ss AM/PM"},
            {20, "h:mm"}, {21, "h:mm:ss"}, {22, "m/d/yyyy h:mm"}, {49, "@"}}

        ''' <summary>Loads an Open XML workbook (.xlsx/.xlsm/.xlam); other files (old binary .xls/.xla) open as an empty workbook
        ''' of that name, whose macros are the handlers the host registered.</summary>
        Public Function Read(app As ApplicationClass, file As String) As WorkbookClass
            Dim book = New WorkbookClass(app, IO.Path.GetFileName(file), 0)
            book.SetName(IO.Path.GetDirectoryName(file), IO.Path.GetFileName(file))
            Dim ext = IO.Path.GetExtension(file).ToLowerInvariant()
            book.IsAddin = ext = ".xla" OrElse ext = ".xlam"
            Dim doc As SpreadsheetDocument = Nothing
            Try
                doc = SpreadsheetDocument.Open(file, False)
            Catch ex As Exception When TypeOf ex Is IO.FileFormatException OrElse TypeOf ex Is OpenXmlPackageException OrElse TypeOf ex Is InvalidOperationException
                If ext.StartsWith(".xlsx") Then Throw New COMException("Excel cannot open the file '" & IO.Path.GetFileName(file) & "' because the file format or file extension is not valid.", &H800A03EC)
                ' A file that cannot be opened as an Open XML package, such as a binary .xls or
                ' .xla, loads here as one empty Sheet1 with no error unless its extension begins
                ' with .xlsx, whereas Excel reads the sheets of a binary workbook.
                book.AddSheet("Sheet1", 0)
                book.ActiveWs = book.SheetList(0)
                Return book
            End Try
            Using doc
                Dim wbPart = doc.WorkbookPart
                Dim strings = If(wbPart.SharedStringTablePart?.SharedStringTable.Elements(Of SharedStringItem)().Select(Function(s) s.InnerText).ToList(), New List(Of String))
                Dim formats As New List(Of String)
                Dim styles = wbPart.WorkbookStylesPart?.Stylesheet
                If styles?.CellFormats IsNot Nothing Then
                    Dim custom = If(styles.NumberingFormats?.Elements(Of NumberingFormat)().ToDictionary(Function(n) n.NumberFormatId.Value, Function(n) n.FormatCode.Value), New Dictionary(Of UInteger, String))
                    For Each cf In styles.CellFormats.Elements(Of CellFormat)()
                        Dim id = If(cf.NumberFormatId?.Value, 0UI)
                        Dim code As String = Nothing
                        If Not custom.TryGetValue(id, code) AndAlso Not BuiltInFormats.TryGetValue(id, code) Then code = "General"
                        formats.Add(code)
                    Next
                End If
                Dim index = 0
                For Each s In wbPart.Workbook.Sheets.Elements(Of Sheet)()
                    Dim ws = book.AddSheet(s.Name.Value, index)
                    index += 1
                    If s.State IsNot Nothing Then ws.Visible = If(s.State.Value = SheetStateValues.VeryHidden, XlSheetVisibility.xlSheetVeryHidden, If(s.State.Value = SheetStateValues.Hidden, XlSheetVisibility.xlSheetHidden, XlSheetVisibility.xlSheetVisible))
                    Dim part = TryCast(wbPart.GetPartById(s.Id.Value), WorksheetPart)
                    If part Is Nothing Then Continue For
                    For Each c In part.Worksheet.Descendants(Of DocumentFormat.OpenXml.Spreadsheet.Cell)()
                        Dim m = System.Text.RegularExpressions.Regex.Match(c.CellReference.Value, "^([A-Z]+)(\d+)$")
                        Dim cell = ws.EnsureCell(CInt(m.Groups(2).Value), RefParser.ColumnNumber(m.Groups(1).Value))
                        Dim raw = c.CellValue?.Text
                        Dim value As Object = Nothing
                        Dim type = If(c.DataType?.Value, CellValues.Number)
                        If type = CellValues.SharedString AndAlso raw IsNot Nothing Then
                            value = strings(CInt(raw))
                        ElseIf type = CellValues.InlineString Then
                            value = c.InlineString?.InnerText
                        ElseIf type = CellValues.Boolean AndAlso raw IsNot Nothing Then
                            value = raw = "1"
                        ElseIf type = CellValues.Error AndAlso raw IsNot Nothing Then
                            value = Formulas.ErrorCode(raw)
                        ElseIf type = CellValues.String Then
                            value = raw
                        ElseIf raw IsNot Nothing Then
                            value = Double.Parse(raw, CultureInfo.InvariantCulture)
                        End If
                        If c.StyleIndex IsNot Nothing AndAlso c.StyleIndex.Value < formats.Count Then cell.NumberFormat = formats(CInt(c.StyleIndex.Value))
                        ' A cell that uses a shared formula written on another cell has empty
                        ' formula text, so here it loads as a plain value holding the cached
                        ' result, whereas Excel gives each such cell its own formula.
                        If c.CellFormula IsNot Nothing AndAlso Not String.IsNullOrEmpty(c.CellFormula.Text) Then
                            cell.Formula = "=" & c.CellFormula.Text
                            cell.Cached = value
                        Else
                            cell.Value = value
                        End If
                    Next
                Next
                For Each dn In If(wbPart.Workbook.DefinedNames?.Elements(Of DefinedName)(), Enumerable.Empty(Of DefinedName)())
                    Dim sheet = If(dn.LocalSheetId IsNot Nothing, book.SheetList(CInt(dn.LocalSheetId.Value)), Nothing)
                    book.NameList.Add(New NameClass(book, sheet, dn.Name.Value) With {.RefersTo = "=" & dn.Text, .Visible = Not (dn.Hidden?.Value).GetValueOrDefault()})
                Next
            End Using
            If book.SheetList.Count = 0 Then book.AddSheet("Sheet1", 0)
            ' The first visible sheet becomes active, or none if every sheet is hidden, whereas
            ' Excel reopens a workbook on the sheet that was active when it was saved.
            book.ActiveWs = book.SheetList.FirstOrDefault(Function(s) s.Visible = XlSheetVisibility.xlSheetVisible)
            book.Saved = True
            Return book
        End Function

        ''' <summary>Writes every sheet's values, formulas (with their last values), number formats and the workbook's names.</summary>
        Public Sub Write(book As WorkbookClass, file As String)
            Dim tmp = file & ".tmp"
            Using doc = SpreadsheetDocument.Create(tmp, If(book.IsAddin, SpreadsheetDocumentType.AddIn, SpreadsheetDocumentType.Workbook))
                Dim wbPart = doc.AddWorkbookPart()
                wbPart.Workbook = New DocumentFormat.OpenXml.Spreadsheet.Workbook()
                Dim formatIds As New List(Of String) From {"General"}
                Dim sheets = wbPart.Workbook.AppendChild(New DocumentFormat.OpenXml.Spreadsheet.Sheets())
                Dim id = 1UI
                For Each ws In book.SheetList
                    Dim part = wbPart.AddNewPart(Of WorksheetPart)()
                    Dim data = New SheetData()
                    For Each rowGroup In ws.CellMap.Where(Function(p) Not p.Value.IsEmpty OrElse p.Value.NumberFormat <> "General").
                                          GroupBy(Function(p) CInt(p.Key \ WorksheetClass.MaxColumns) + 1).OrderBy(Function(g) g.Key)
                        Dim row = New Row() With {.RowIndex = CUInt(rowGroup.Key)}
                        For Each p In rowGroup.OrderBy(Function(x) x.Key)
                            Dim c = p.Value
                            Dim cell = New DocumentFormat.OpenXml.Spreadsheet.Cell() With {.CellReference = RefParser.ColumnLetters(CInt(p.Key Mod WorksheetClass.MaxColumns) + 1) & rowGroup.Key}
                            If c.NumberFormat <> "General" Then
                                If Not formatIds.Contains(c.NumberFormat) Then formatIds.Add(c.NumberFormat)
                                cell.StyleIndex = CUInt(formatIds.IndexOf(c.NumberFormat))
                            End If
                            Dim v = If(c.Formula IsNot Nothing, c.Cached, c.Value)
                            If c.Formula IsNot Nothing Then cell.CellFormula = New CellFormula(c.Formula.Substring(1))
                            If TypeOf v Is String Then
                                cell.DataType = If(c.Formula IsNot Nothing, CellValues.String, CellValues.InlineString)
                                If c.Formula IsNot Nothing Then cell.CellValue = New CellValue(CStr(v)) Else cell.InlineString = New InlineString(New DocumentFormat.OpenXml.Spreadsheet.Text(CStr(v)))
                            ElseIf TypeOf v Is Boolean Then
                                cell.DataType = CellValues.Boolean
                                cell.CellValue = New CellValue(If(CBool(v), "1", "0"))
                            ElseIf Formulas.IsErrorValue(v) Then
                                cell.DataType = CellValues.Error
                                cell.CellValue = New CellValue(Formulas.ErrorText(CInt(v)))
                            ElseIf v IsNot Nothing Then
                                cell.CellValue = New CellValue(Convert.ToDouble(v).ToString("R", CultureInfo.InvariantCulture))
                            End If
                            row.AppendChild(cell)
                        Next
                        data.AppendChild(row)
                    Next
                    part.Worksheet = New DocumentFormat.OpenXml.Spreadsheet.Worksheet(data)
                    Dim s = New Sheet() With {.Name = ws.Name, .SheetId = id, .Id = wbPart.GetIdOfPart(part)}
                    If ws.Visible <> XlSheetVisibility.xlSheetVisible Then s.State = If(ws.Visible = XlSheetVisibility.xlSheetVeryHidden, SheetStateValues.VeryHidden, SheetStateValues.Hidden)
                    sheets.AppendChild(s)
                    id += 1UI
                Next
                If book.NameList.Count > 0 Then
                    Dim names = wbPart.Workbook.AppendChild(New DocumentFormat.OpenXml.Spreadsheet.DefinedNames())
                    For Each n In book.NameList
                        Dim dn = New DefinedName(CStr(n.RefersTo).TrimStart("="c)) With {.Name = n.ShortName}
                        If n.Sheet IsNot Nothing Then dn.LocalSheetId = CUInt(book.SheetList.IndexOf(n.Sheet))
                        If Not n.Visible Then dn.Hidden = True
                        names.AppendChild(dn)
                    Next
                End If
                Dim stylesPart = wbPart.AddNewPart(Of WorkbookStylesPart)()
                Dim numFmts = New NumberingFormats()
                Dim cellFormats = New CellFormats()
                For i = 0 To formatIds.Count - 1
                    Dim code = formatIds(i)
                    Dim builtIn = BuiltInFormats.FirstOrDefault(Function(b) b.Value = code)
                    Dim fmtId = If(builtIn.Value IsNot Nothing, builtIn.Key, CUInt(163 + i))
                    If builtIn.Value Is Nothing Then numFmts.AppendChild(New NumberingFormat() With {.NumberFormatId = fmtId, .FormatCode = formatIds(i)})
                    cellFormats.AppendChild(New CellFormat() With {.NumberFormatId = fmtId, .ApplyNumberFormat = i > 0})
                Next
                ' The cell styles written here carry only a number format, along with one default
                ' font, the two required fills and one empty border, so fonts, fills, borders and
                ' alignment set on cells are lost on saving, which Excel would keep.
                stylesPart.Stylesheet = New Stylesheet(If(numFmts.HasChildren, numFmts, Nothing),
                    New Fonts(New DocumentFormat.OpenXml.Spreadsheet.Font()), New Fills(New Fill(New PatternFill() With {.PatternType = PatternValues.None}), New Fill(New PatternFill() With {.PatternType = PatternValues.Gray125})),
                    New DocumentFormat.OpenXml.Spreadsheet.Borders(New DocumentFormat.OpenXml.Spreadsheet.Border()), cellFormats)
            End Using
            IO.File.Copy(tmp, file, True)
            IO.File.Delete(tmp)
        End Sub
    End Module
End Namespace
