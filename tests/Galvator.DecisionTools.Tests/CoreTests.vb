Imports Microsoft.Office.Interop.Excel

Public Class FormulaParsingTests
    ''' <summary>
    ''' Every test parses with the same fixed second and third arguments.
    ''' </summary>
    Private Shared Function Parse(p_Formula As String) As ParsedExcelFormula
        Return New ParsedExcelFormula(p_Formula, False, 1)
    End Function

    <Fact>
    Public Sub FindsTheRiskInputAndItsCopula()
        Dim f = Parse("=RiskNormal(10, 2, RiskName(""Cost""), RiskCopula(Cop1,2)) + SUM(A1:A3)")
        ' Functions lists every call in order of appearance, including those nested as arguments.
        Assert.Equal({"RiskNormal", "RiskName", "RiskCopula", "SUM"}, f.Functions.Select(Function(x) x.FunctionName).ToArray())
        ' Only RiskNormal counts as an input; RiskName and RiskCopula become its property
        ' functions.
        Dim input = Assert.Single(f.RiskInputFunctions)
        ' Arguments split only at top-level commas and keep their text verbatim, so "Cop1,2"
        ' inside RiskCopula stays whole.
        Assert.Equal({"10", "2", "RiskName(""Cost"")", "RiskCopula(Cop1,2)"}, input.Arguments.Select(Function(a) a.Text).ToArray())
        Assert.Equal(2, input.PropertyFunctions.Count)
        Assert.True(input.HasCorrelationPropertyFunction)
        Assert.Equal("Cop1", input.CorrelationName)
    End Sub

    <Fact>
    Public Sub CorrelationAndCorrelatableRules()
        ' There are three inputs. RiskSimtable is not correlatable, and RiskUniform is
        ' correlatable but carries no correlation function.
        Dim f = Parse("=RiskTriang(1,2,RiskCorrmat(M,3))*RiskSimtable({1,2})+RiskUniform(0,1,RiskName(""x""))")
        Dim inputs = f.RiskInputFunctions
        Assert.Equal(3, inputs.Count)
        Assert.Equal("M", inputs(0).CorrelationName)
        Assert.Equal(ParsedPropertyFunction.RiskPropertyFunctionType.Corrmat, inputs(0).PropertyFunctions(0).FunctionType)
        Assert.False(inputs(1).Correlatable)
        Assert.True(inputs(2).Correlatable)
        Assert.False(inputs(2).HasCorrelationPropertyFunction)
        ' With no correlation function the name is "" rather than Nothing. InputIndex 2 is the
        ' third input in formula order.
        Assert.Equal("", inputs(2).CorrelationName)
        Assert.Equal(2, inputs(2).InputIndex)
    End Sub

    <Fact>
    Public Sub UnbalancedFormulaIsRefused()
        ' A missing closing parenthesis throws InvalidOperationException.
        Assert.Throws(Of InvalidOperationException)(Sub() Parse("=RiskNormal(1,2"))
    End Sub
End Class

Public Class ExcelTests
    Private Shared Function NewSheet() As Worksheet
        ' Each call makes a new application, so no two tests share a workbook.
        Dim app As New ApplicationClass()
        Return CType(app.Workbooks.Add().Worksheets(1), Worksheet)
    End Function

    <Fact>
    Public Sub RangeSelectorValidatesTheEnteredRange()
        Dim ws = NewSheet()
        Using sel As New ExcelRangeSelector()
            sel.Text = "A1:B3"
            ' A1:B3 has 3 rows and 2 columns, which meets both limits; "" means the range is
            ' valid.
            Assert.Equal("", sel.ValidateRange(ws.Application, PalLanguageID.English, p_MinimumNumRows:=3, p_MaximumNumColumns:=2))
            Assert.Equal("Select at least 4 rows.", sel.ValidateRange(ws.Application, PalLanguageID.English, p_MinimumNumRows:=4))
            ' A1:B3 holds 6 cells, which breaks the limit of 5.
            Assert.Equal("Select at most 5 cells.", sel.ValidateRange(ws.Application, PalLanguageID.English, p_MaximumNumCells:=5))
            sel.Text = "A1:A2,C1:C2"
            ' A two-area range is refused unless AllowDisjoint is set, and a blank entry is
            ' refused unless AllowBlank is set.
            Assert.Equal("The range is not valid.", sel.ValidateRange(ws.Application, PalLanguageID.English))
            Assert.Equal("", sel.ValidateRange(ws.Application, PalLanguageID.English, p_AllowDisjoint:=True))
            sel.Text = " "
            Assert.Equal("", sel.ValidateRange(ws.Application, PalLanguageID.English, p_AllowBlank:=True))
            Assert.Equal("The range is not valid.", sel.ValidateRange(ws.Application, PalLanguageID.English))
        End Using
    End Sub

    <Fact>
    Public Sub NamesAreMadeLegalAndUnique()
        ' Spaces are trimmed and the hyphen is dropped.
        Assert.Equal("Sales2024", ExcelUtil.DefinedNameMakeLegal(" Sales-2024 "))
        ' A name starting with a digit or reading as a cell reference (AB12 in A1, R1 in R1C1)
        ' gets a leading "_". XFE1 lies past the last column XFD, so it is left as is.
        Assert.Equal("_1abc", ExcelUtil.DefinedNameMakeLegal("1abc"))
        Assert.Equal("_AB12", ExcelUtil.DefinedNameMakeLegal("AB12"))
        Assert.Equal("_R1", ExcelUtil.DefinedNameMakeLegal("R1"))
        Assert.Equal("XFE1", ExcelUtil.DefinedNameMakeLegal("XFE1"))
        ' A name that is only spaces throws ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() ExcelUtil.DefinedNameMakeLegal("  "))
        Dim ws = NewSheet()
        ws.Name = "Report"
        ' The candidate is trimmed, and " (2)" is added because "Report" is taken. "/" becomes "|"
        ' and square brackets become parentheses.
        Assert.Equal("Report (2)", ExcelUtil.WorksheetUniqueName(CType(ws.Parent, Workbook), " Report "))
        Assert.Equal("a|b (c)", ExcelUtil.WorksheetUniqueName(CType(ws.Parent, Workbook), "a/b [c]"))
    End Sub

    <Fact>
    Public Sub WholeSheetRangeIsValidated()
        Dim ws = NewSheet()
        Using sel As New ExcelRangeSelector()
            sel.Text = "A:XFD"
            ' With AllowLargeRanges the whole-sheet range A:XFD is counted, and it still breaks
            ' the 5-cell limit.
            Assert.Equal("Select at most 5 cells.", sel.ValidateRange(ws.Application, PalLanguageID.English, p_MaximumNumCells:=5, p_AllowLargeRanges:=True))
        End Using
    End Sub

    <Fact>
    Public Sub SingleCellIsReadAsOneValue()
        Dim r = NewSheet().Range("B2")
        r.Value2 = 4.5
        ' A single cell still comes back as a 1x1 two-dimensional array.
        Assert.Equal(New Double(,) {{4.5}}, ExcelUtil.RangeGet2DDoubleArray(r, False))
    End Sub

    <Fact>
    Public Sub CleanedNamesThatLookLikeCellsGetAPrefix()
        ' Cleaning runs before the cell-reference test: "-1abc" becomes "1abc" and then gets its
        ' prefix. "abc1" reads as column ABC, row 1.
        Assert.Equal("_1abc", ExcelUtil.DefinedNameMakeLegal("-1abc"))
        Assert.Equal("_abc1", ExcelUtil.DefinedNameMakeLegal("abc1"))
    End Sub

    <Fact>
    Public Sub ResizeAndOffsetKeepTheirRules()
        Dim r = NewSheet().Range("B2:C4")
        ' An offset of 3 moves B2:C4 down three rows and keeps its size; the resize keeps the
        ' top-left cell and makes the range 1 row by 4 columns.
        Assert.Equal("$B$5:$C$7", ExcelUtil.RangeOffset(r, 3).Address)
        Assert.Equal("$B$2:$E$2", ExcelUtil.RangeResize(r, 1, 4).Address)
        ' A size of 0 rows is refused, and so is an offset of a multi-area range.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() ExcelUtil.RangeResize(r, 0))
        Assert.Throws(Of ArgumentException)(Sub() ExcelUtil.RangeOffset(r.Worksheet.Range("A1,C3"), 1))
    End Sub
End Class

Public Class CoreLibraryTests
    ''' <summary>
    ''' A 64-byte sequence that EngineFile writes before each record.
    ''' </summary>
    Private Shared ReadOnly Marker As Byte() = {239, 129, 253, 36, 187, 144, 117, 23, 157, 214, 61, 49, 71, 116, 44, 228,
        75, 125, 253, 14, 233, 165, 28, 241, 207, 209, 80, 171, 219, 207, 63, 58, 95, 103, 183, 210, 6, 30, 159, 127,
        114, 154, 44, 33, 31, 166, 190, 242, 210, 249, 65, 51, 65, 231, 165, 131, 70, 198, 151, 226, 100, 22, 227, 190}

    ' An engine file with one marked record per hash text: 16 filler bytes, the marker, then its 296-byte record.
    Private Shared Function EngineFile(ParamArray p_Hashes() As String) As Byte()
        Dim bytes As New List(Of Byte)
        For Each h In p_Hashes
            bytes.AddRange(New Byte(15) {})
            bytes.AddRange(Marker)
            ' Each record is 296 bytes. The first 32 ASCII characters of the hash go to offsets 32
            ' to 63 and the rest stays zero, so each hash adds 16 + 64 + 296 = 376 bytes.
            Dim record(295) As Byte
            ' GetBytes reads exactly 32 characters, so a hash text shorter than 32 would throw.
            Text.Encoding.ASCII.GetBytes(h, 0, 32, record, 32)
            bytes.AddRange(record)
        Next
        Return bytes.ToArray()
    End Function

    <Fact>
    Public Sub IntegrityCheckRefusesAMissingOrAlteredEngine()
        ' The previous value under this key is saved so it can be restored after the test points
        ' the system directory at a temp folder. A 64-bit process uses the Wow6432Node branch.
        Dim key = "HKEY_LOCAL_MACHINE\Software\" & If(Environment.Is64BitProcess, "Wow6432Node\", "") & "Galvator"
        Dim previous = Microsoft.Win32.Registry.GetValue(key, "System Directory", Nothing)
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "dt7core-" & Guid.NewGuid().ToString("N"))
        ' The engine file name depends on the process bitness.
        Dim engine = IO.Path.Combine(dir, If(Environment.Is64BitProcess, "RskLib7_x64.dll", "RskLib7_x86.dll"))
        IO.Directory.CreateDirectory(dir)
        Microsoft.Win32.Registry.SetValue(key, "System Directory", dir & "\")
        Try
            ' With no engine file, initialization throws FileNotFoundException.
            Assert.Throws(Of IO.FileNotFoundException)(Sub() GalvatorCoreLibrary.InitializeLibrary(False))
            ' 400 zero bytes hold no marker and give Code B. Two marked records give Code A.
            IO.File.WriteAllBytes(engine, New Byte(399) {})
            Assert.Contains("(Code B)", Assert.Throws(Of InvalidOperationException)(Sub() GalvatorCoreLibrary.InitializeLibrary(False)).Message)
            IO.File.WriteAllBytes(engine, EngineFile(New String("A"c, 32), New String("B"c, 32)))
            Assert.Contains("(Code A)", Assert.Throws(Of InvalidOperationException)(Sub() GalvatorCoreLibrary.InitializeLibrary(False)).Message)
            ' A single marked record whose hash text is 32 "0" characters gives Code C.
            IO.File.WriteAllBytes(engine, EngineFile(New String("0"c, 32)))
            Assert.Contains("(Code C)", Assert.Throws(Of InvalidOperationException)(Sub() GalvatorCoreLibrary.InitializeLibrary(False)).Message)
            ' Nothing was started, so there is nothing to free.
            Assert.Equal(0, GalvatorCoreLibrary.FreeLibrary())
        Finally
            ' Writes "" when there was no earlier value, rather than deleting the entry.
            Microsoft.Win32.Registry.SetValue(key, "System Directory", If(previous, ""))
            IO.Directory.Delete(dir, True)
        End Try
    End Sub
End Class
