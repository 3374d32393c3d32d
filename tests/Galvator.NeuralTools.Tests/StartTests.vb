Imports Galvator.NeuralTools.Main

Public Class StartTests

    Friend Const RegistryPath As String = "HKEY_CURRENT_USER\Software\Galvator\NeuralTools\8.0"

    Shared Sub New()
        UseTestFolderAsSystemDirectory()
    End Sub

    Friend Shared Function Started() As Library
        Dim l_Library As New Library()
        l_Library.Initialize(NewAddinWorkbook(), Nothing, "NeuralToolsTests.Log", False, 8, 0, 0, RegistryPath)
        Return l_Library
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
        Assert.Equal(LicenseDialogReturnStatus.LicenseUnchanged, l_Status)
    End Sub

    <Fact>
    Public Sub DataViewerDefaultsAreKeptUnderTheAddinsRegistryPath()
        Dim l_Library = Started()
        DataViewerSummaryWindowController.DefaultSettingsBlob = "columns=3"
        Assert.Equal("columns=3", Microsoft.Win32.Registry.GetValue(RegistryPath & "\Data Viewer", "Settings", Nothing))
        Assert.Equal("columns=3", DataViewerSummaryWindowController.DefaultSettingsBlob)
    End Sub

End Class
