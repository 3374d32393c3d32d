Imports Microsoft.Office.Interop

' An add-in context over an add-in workbook in the Excel stand-in, as the products build one.
Friend Class TestAddinContext
    Inherits AddinContext
    Shared Sub New()
        ' The native libraries are found in Galvator's system directory (the test folder); the graph
        ' library is started once, as a product does at start-up.
        UseTestFolderAsSystemDirectory()
        Galvator.DT.Graphing.GraphLibrary.InitializeLibrary()
    End Sub

    Public Sub New()
        MyBase.New(NewAddinWorkbook(), Nothing, Product.Risk, New ProductVersion("8.0.0"),
                   New DebugLog(Path.Combine(Path.GetTempPath(), "reporting-tests.log"), LogEnabledState.Disabled))
    End Sub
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
