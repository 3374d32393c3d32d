Imports Microsoft.Office.Interop

' Reading numbers out of a sheet and turning text into numbers in it.
Public Class RangeDataTests

    ' Rows with a blank are stripped even when blanks are read as zeros: F1:G3 with G2 blank gives rows 1 and 3.
    <Fact>
    Public Sub StrippingRowsWithBlanksKeepsOnlyFullRows()
        Dim ws As Excel.Worksheet = CType(NewAddinWorkbook().Worksheets(1), Excel.Worksheet)
        ws.Range("F1").Value2 = 1 : ws.Range("G1").Value2 = 2
        ws.Range("F2").Value2 = 3
        ws.Range("F3").Value2 = 5 : ws.Range("G3").Value2 = 6
        Dim hasBlanks As Boolean
        Dim d = XLRange.Get2DDoubleArray(ws.Range("F1:G3"), True, True, hasBlanks)
        Assert.True(hasBlanks)
        Assert.Equal(New Double(,) {{1, 2}, {5, 6}}, d)
    End Sub

    ' Numbers typed as text become numbers; a formula that gives such text stays a formula.
    <Fact>
    Public Sub ConvertingNumbersStoredAsTextLeavesFormulas()
        Dim wb = NewAddinWorkbook()
        Dim ws As Excel.Worksheet = CType(wb.Worksheets(1), Excel.Worksheet)
        ws.Range("E1").Value = "'12"
        ws.Range("E2").Formula = "=""34"""
        XLRange.ConvertNumberStoredAsText(New TestAddinContext(wb), ws.Range("E1:E2"))
        Assert.Equal(12.0, ws.Range("E1").Value2)
        Assert.Equal("=""34""", ws.Range("E2").Formula)
    End Sub

End Class
