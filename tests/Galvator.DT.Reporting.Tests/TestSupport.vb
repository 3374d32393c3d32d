Imports Microsoft.Office.Interop

' A plain product context, as a library user without Excel makes one.
Friend Class TestContext
    Inherits ProductContext
    Public Sub New()
        MyBase.New(Language.English)
    End Sub
End Class

' An add-in context over an add-in workbook in the Excel stand-in, as the products build one.
Friend Class TestAddinContext
    Inherits AddinContext
    Public Sub New()
        MyBase.New(NewAddinWorkbook(), Nothing, Product.Risk, New ProductVersion("8.0.0"),
                   New DebugLog(Path.Combine(Path.GetTempPath(), "reporting-tests.log"), LogEnabledState.Disabled))
    End Sub

    Private Shared Function NewAddinWorkbook() As Excel.Workbook
        Dim wb As Excel.Workbook = New Excel.ApplicationClass().Workbooks.Add()
        Dim ws As Excel.Worksheet = wb.Worksheets(1)
        Dim strings() As String = {"=1", "=#N/A", "=#NULL!", "=#DIV/0!", "=#NUM!", "=#REF!", "=#VALUE!", "=TRUE", "=FALSE"}
        For i As Integer = 0 To strings.Length - 1
            ws.Range("B" & (i + 1)).Formula = strings(i)
        Next
        ws.Range("C1").Formula = "=DATE(2000,1,1)"
        ws.Range("C2").Formula = "=TIME(0,0,0)"
        ws.Range("C3").Formula = "=DATEVALUE(""1/1/2000"")"
        wb.Names.Add("Dtools5ExcelStrings", "=Sheet1!$B$1:$B$9")
        wb.Names.Add("DateAndTimeExcelStrings", "=Sheet1!$C$1:$C$3")
        wb.Names.Add("Formula2TestCell", "=Sheet1!$A$1")
        Return wb
    End Function
End Class
