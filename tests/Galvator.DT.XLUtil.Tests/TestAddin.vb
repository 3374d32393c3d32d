Imports Microsoft.Office.Interop

''' <summary>
''' An add-in as the products build one: a context over an add-in workbook in the Excel stand-in.
''' </summary>
Friend Class TestAddinContext
    Inherits AddinContext

    Public Sub New(p_Workbook As Excel.Workbook)
        MyBase.New(p_Workbook, Nothing, Product.Risk, New ProductVersion("8.0.0"),
                   New DebugLog(Path.Combine(Path.GetTempPath(), "xlutil-tests.log"), LogEnabledState.Disabled))
        ' The licence libraries (native stand-ins) are loaded from the system directory: here.
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\" & If(Environment.Is64BitProcess, "Wow6432Node\", "") & "Galvator",
                                          "System Directory", AppDomain.CurrentDomain.BaseDirectory)
    End Sub

    ''' <summary>
    ''' A fresh Excel with an add-in workbook carrying the names every add-in workbook has: the
    ''' Excel strings the localization reads and (unless left out) Formula2TestCell.
    ''' </summary>
    Public Shared Function NewAddinWorkbook(Optional p_WithTestCell As Boolean = True) As Excel.Workbook
        Dim app As New Excel.ApplicationClass()
        Dim wb As Excel.Workbook = app.Workbooks.Add()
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
        If p_WithTestCell Then wb.Names.Add("Formula2TestCell", "=Sheet1!$A$1")
        Return wb
    End Function
End Class
