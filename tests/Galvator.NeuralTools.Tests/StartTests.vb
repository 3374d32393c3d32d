Imports Galvator.NeuralTools.Main

Public Class StartTests

    Friend Const RegistryPath As String = "HKEY_CURRENT_USER\Software\Galvator\NeuralTools\8.0"

    Shared Sub New()
        ' The licence libraries (native stand-ins) are loaded from the system directory: here.
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\" & If(Environment.Is64BitProcess, "Wow6432Node\", "") & "Galvator",
                                          "System Directory", AppDomain.CurrentDomain.BaseDirectory)
    End Sub

    ' NeuralTools.xlam as Excel holds it: the names and cells the add-in context reads.
    Friend Shared Function AddinWorkbook() As Workbook
        Dim wb As Workbook = New ApplicationClass().Workbooks.Add()
        Dim ws As Worksheet = wb.Worksheets(1)
        Dim strings = {"=1", "=#N/A", "=#NULL!", "=#DIV/0!", "=#NUM!", "=#REF!", "=#VALUE!", "=TRUE", "=FALSE"}
        For i = 0 To strings.Length - 1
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

    Friend Shared Function Started() As Library
        Dim l_Library As New Library()
        l_Library.Initialize(AddinWorkbook(), Nothing, "NeuralToolsTests.Log", False, 8, 0, 0, RegistryPath)
        Return l_Library
    End Function

    ' Runs p_Action while closing every window that comes up (as a user cancelling it); their types go to p_Shown.
    Friend Shared Function ClosingWindows(p_Action As Action, p_Shown As List(Of String)) As Exception
        Using l_Timer As New Timer With {.Interval = 200}
            AddHandler l_Timer.Tick, Sub()
                                         For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToList()
                                             p_Shown.Add(f.GetType().Name)
                                             f.Close()
                                         Next
                                     End Sub
            l_Timer.Start()
            Return Record.Exception(p_Action)
        End Using
    End Function

    <Fact>
    Public Sub StartIsRefusedAtTheLicenceCheckAndTheLicenceManagerOpens()
        Dim l_Library = Started()
        Dim l_Shown As New List(Of String)
        Dim l_Error = ClosingWindows(Sub() l_Library.CheckOutLicense(), l_Shown)
        Assert.Null(l_Library.License)
        ' The refusal opens the licence manager and closing it cancels the start. Under Mono the manager stops
        ' before its window, in a VB Declare with strings (PalFlexEx.PFX8_GetLicenseToUseVB).
        If TypeOf l_Error Is OperationCanceledException Then
            Assert.Contains("LicenseDisplayDialog", l_Shown)
        Else
            Assert.Contains("LicenseDisplayDialogController.Display", l_Error.StackTrace)
        End If
        ' Opened on its own, the licence manager shows; closed unchanged, it reports the choice cancelled.
        l_Shown.Clear()
        Dim l_Status As LicenseDialogReturnStatus
        Assert.Null(ClosingWindows(Sub() l_Status = l_Library.DisplayLicenseManager(), l_Shown))
        Assert.Contains("LicenseDisplayDialog", l_Shown)
        Assert.Equal(LicenseDialogReturnStatus.LockDongleCancelled, l_Status)
    End Sub

    <Fact>
    Public Sub DataViewerDefaultsAreKeptUnderTheAddinsRegistryPath()
        Dim l_Library = Started()
        DataViewerSummaryWindowController.DefaultSettingsBlob = "columns=3"
        Assert.Equal("columns=3", Microsoft.Win32.Registry.GetValue(RegistryPath & "\Data Viewer", "Settings", Nothing))
        Assert.Equal("columns=3", DataViewerSummaryWindowController.DefaultSettingsBlob)
    End Sub

End Class
