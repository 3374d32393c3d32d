Public Class StartTests

    Shared Sub New()
        UseTestFolderAsSystemDirectory()
    End Sub

    <Fact>
    Public Sub StartIsRefusedAtTheLicenceCheckAndLeavesNothingBehind()
        Dim l_Workbook = NewAddinWorkbook()
        Dim l_Excel = l_Workbook.Application
        ' Risk.xlam sits in its folder beside the ribbon workbook, whose VBA hands back the ribbon controller.
        Dim l_Folder = IO.Path.Combine(IO.Path.GetTempPath(), "RiskStartTest")
        IO.Directory.CreateDirectory(l_Folder)
        l_Workbook.SaveAs(IO.Path.Combine(l_Folder, "Risk.xlam"))
        l_Excel.Workbooks.Add().SaveAs(IO.Path.Combine(l_Folder, "RiskRibbon_EN.xlam"))
        CType(l_Excel, Microsoft.Office.Interop.Excel.ApplicationClass).RegisterMacro("RiskInitializeRibbonController", Function(a) New Object())
        ' Its shutdown routine, which the failed start schedules (OnTime) and which may run before the test ends.
        CType(l_Excel, Microsoft.Office.Interop.Excel.ApplicationClass).RegisterMacro("RiskShutdownRibbon", Function(a) Nothing)
        l_Excel.EnableEvents = True
        l_Excel.DisplayAlerts = True
        Dim l_Shown As New List(Of String)
        Dim l_App As RiskApplication = Nothing
        Dim l_Error = ClosingWindows(Sub() l_App = New RiskApplication(l_Workbook, Nothing), l_Shown)
        ' The refusal opens the licence manager; closing it cancels the start. Under Mono the manager stops before its
        ' window (020's licence Declare), and the failed start's Shutdown then stops in 022's Marshal.ReleaseComObject,
        ' which takes only real COM objects, not the Excel stand-in's.
        Assert.NotNull(l_Error)
        If TypeOf l_Error Is OperationCanceledException Then
            Assert.Contains("LicenseDisplayDialog", l_Shown)
            Assert.Contains("CheckOutLicense", l_Error.StackTrace)
            Assert.Null(g_Application)
        Else
            Assert.Contains("RiskApplication.Shutdown", l_Error.StackTrace)
        End If
        ' The failed start holds no licence, and Excel's settings are given back before the shutdown.
        Assert.Null(g_Context?.License)
        Assert.True(l_Excel.EnableEvents)
        Assert.True(l_Excel.DisplayAlerts)
    End Sub

End Class
