Imports Microsoft.Office.Interop

' An add-in context over an add-in workbook in the Excel stand-in, as the products build one.
Friend Class TestAddinContext
    Inherits AddinContext
    Shared Sub New()
        ' The native libraries are found in Galvator's system directory (the test folder); the graph
        ' library is started once, as a product does at start-up.
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\" & If(Environment.Is64BitProcess, "Wow6432Node\", "") & "Galvator",
                                          "System Directory", AppDomain.CurrentDomain.BaseDirectory)
        Galvator.DT.Graphing.GraphLibrary.InitializeLibrary()
    End Sub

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

' A data set as a product builds one (the Excel data set's proxy is native): it counts the snapshots it makes.
Friend Class TestDataSet
    Inherits DataSet
    Public Made As New List(Of Integer)
    Public Sub New(Optional p_CacheSize As Integer = 25)
        MyBase.New(DataExclusionMode.ListwiseExclusion, CorrelationCalculationMethod.Pearson, True, p_CacheSize)
    End Sub
    Protected Overrides Function MakeDataSnapshot(p_VariableIndex As Integer) As Galvator.DT.Native.DataSnapshot
        Made.Add(p_VariableIndex)
        Return New EmptySnapshot()
    End Function
    Public Overrides Function GetCorrelationCoefficient(p_VariableIndex1 As Integer, p_VariableIndex2 As Integer) As Double
        Return 0
    End Function
    Public Overrides ReadOnly Property DisplayName As String = "Test!$A$1:$B$10"
End Class

' A snapshot with no native data behind it (its handle is null, so nothing is released).
Friend Class EmptySnapshot
    Inherits Galvator.DT.Native.DataSnapshot
    Public Sub New()
        MyBase.New(IntPtr.Zero)
    End Sub
End Class
