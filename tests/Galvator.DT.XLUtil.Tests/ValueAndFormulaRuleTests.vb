Imports System.Globalization
Imports System.Threading
Imports Microsoft.Office.Interop

' The rules of flexible values (function arguments as the user types them) and of formula translation.
Public Class ValueAndFormulaRuleTests

    <Fact>
    Public Sub FunctionArgumentsParseIntoTheirKindOfValue()
        Dim wb = NewAddinWorkbook()
        Dim ctx As New TestAddinContext(wb)
        Dim cell As Excel.Range = CType(wb.Worksheets(1), Excel.Worksheet).Range("E5")
        ' Every argument is parsed for the cell E5 it belongs to, with the same context.
        Dim parse = Function(t As String) FlexibleValue.CreateFromExcelLocalFunctionArgument(ctx, cell, t)

        ' The quotes are removed and the comma inside them does not split the text.
        Assert.Equal("a,b", parse("""a,b""").ValueAsText)
        Assert.True(parse("TRUE").ValueAsBoolean)
        Assert.Equal(-1234.5, parse("-1234.5").ValueAsDouble)
        Dim pct = parse("12.5%")
        ' A percent is divided by 100, so 12.5% gives 0.125. The comparison uses 10 decimal places
        ' because the division need not be exact.
        Assert.Equal(0.125, pct.ValueAsDouble, 10)
        ' An array constant is flattened row by row: {1,2;3,4} gives 1, 2, 3, 4.
        Assert.Equal({1.0, 2.0, 3.0, 4.0}, parse("{1,2;3,4}").ValueAsArray)
        Dim ref = parse("B2:C3")
        Assert.Equal(FlexibleValueSource.Range, ref.Source)
        Assert.Equal(FlexibleValueSource.Formula, parse("SUM(B2:C3)*2").Source)
        ' Whitespace-only input gives Nothing rather than an exception.
        Assert.Null(parse("  "))
    End Sub

    <Fact>
    Public Sub DisallowedKindsAreRefused()
        Dim wb = NewAddinWorkbook()
        Dim ctx As New TestAddinContext(wb)
        Dim cell As Excel.Range = CType(wb.Worksheets(1), Excel.Worksheet).Range("E5")
        ' A text literal where only a static number is allowed fails with
        ' BadParameterTypeOrSource.
        Dim ex = Assert.Throws(Of FunctionParsingException)(
            Function() FlexibleValue.CreateFromExcelLocalFunctionArgument(ctx, cell, """text""", FlexibleValueAllowedType.StaticNumber))
        Assert.Equal(FunctionParsingStatus.BadParameterTypeOrSource, ex.Status)
        ' A resolved argument is checked by the kind of its value: a number is no date here.
        CType(wb.Worksheets(1), Excel.Worksheet).Range("B2").Value2 = 7
        ' The resolved variant judges B2 by the value it holds: 7 is refused as a date but
        ' accepted as the number 7.0.
        Assert.Throws(Of FunctionParsingException)(
            Function() FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(ctx, cell, "B2", FlexibleValueAllowedType.StaticDate))
        Assert.Equal(7.0, FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(ctx, cell, "B2", FlexibleValueAllowedType.StaticNumber).ValueAsDouble)
    End Sub

    <Fact>
    Public Sub SimpleFormulasTranslateBetweenUSAndLocalSeparators()
        Dim saved = Thread.CurrentThread.CurrentCulture
        Try
            ' A locale with ";" between arguments and "," before decimals.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE", False)
            Dim ctx As New TestAddinContext(NewAddinWorkbook())
            Dim loc = ctx.ExcelLocalization
            Assert.True(loc.LocalFormulasRequireTranslation)
            ' The quoted "x,1.5" must come through unchanged. Only separators outside quotes are
            ' translated: commas become ";" and decimal points become ",".
            Dim us = "=IF(A1=""x,1.5"",SUM(1.5,2),{1.5,2;3,4})"
            Dim local = loc.TranslateSimpleFormula(us, TranslateFormulaMode.USToLocal)
            ' Array separators are taken from the localization object rather than fixed, because
            ' they come from the locale's settings.
            Assert.Equal("=IF(A1=""x,1.5"";SUM(1,5;2);{1,5" & loc.ArrayColumnSeparator & "2" & loc.ArrayRowSeparator & "3" & loc.ArrayColumnSeparator & "4})", local)
            ' Translating back must give the original US formula exactly.
            Assert.Equal(us, loc.TranslateSimpleFormula(local, TranslateFormulaMode.LocalToUS))
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
        ' With US separators nothing is translated.
        Dim usCtx As New TestAddinContext(NewAddinWorkbook())
        Assert.Equal("=SUM(1.5,2)", usCtx.ExcelLocalization.TranslateSimpleFormula("=SUM(1.5,2)", TranslateFormulaMode.USToLocal))
    End Sub

End Class
