Imports System.Globalization
Imports System.Threading
Imports Microsoft.Office.Interop

' The rules the start-up checks rest on: Excel version, separators and VBA error trapping.
Public Class StartupRuleTests

    <Fact>
    Public Sub VersionIsReadFromExcelAndNamed()
        Dim wb = NewAddinWorkbook()
        ' The stand-in reports 16.0: Excel 2016, or 2019/365 when the workbook knows AutoSaveOn.
        Assert.Equal(XLMajorVersion.Excel2016, XLApplication.VersionNaive(wb.Application))
        ' VersionBetter takes the workbook rather than the application and may answer either of
        ' two versions, so the test accepts both and checks that the name matches.
        Dim better = XLApplication.VersionBetter(wb)
        Assert.Contains(better, {XLMajorVersion.Excel2016, XLMajorVersion.Excel2019OrO365})
        Assert.Equal(If(better = XLMajorVersion.Excel2016, "2016", "2019/O365"), XLApplication.VersionName(better))
        Assert.Equal("Unknown", XLApplication.VersionName(XLMajorVersion.ExcelUnknown))
    End Sub

    <Fact>
    Public Sub ListSeparatorColonOrBarAndNonSystemSeparatorsAreRefused()
        ' The thread culture is restored in Finally so a changed list separator cannot leak into
        ' later tests on this thread.
        Dim saved = Thread.CurrentThread.CurrentCulture
        Try
            For Each sep In {":", "|"}
                ' A fresh culture with user overrides off is made for each separator, and a fresh
                ' context is built under it before the check runs.
                Dim c As New CultureInfo("en-US", False)
                c.TextInfo.ListSeparator = sep
                Thread.CurrentThread.CurrentCulture = c
                Dim ctx As New TestAddinContext(NewAddinWorkbook())
                Assert.Throws(Of PalDisplayableException)(Sub() ctx.PerformStandardProductChecksAndStartupTasks())
            Next
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
        Dim wb = NewAddinWorkbook()
        Dim ctx2 As New TestAddinContext(wb)
        ' The setting is changed after the context is built and is still refused, so the check
        ' reads it when it runs, not at construction.
        wb.Application.UseSystemSeparators = False
        Assert.Throws(Of PalDisplayableException)(Sub() ctx2.PerformStandardProductChecksAndStartupTasks())
    End Sub

    <Fact>
    Public Sub BreakInClassModulesIsRefusedOtherTrappingModesPass()
        ' Excel 2013 and later keep the VBA editor's options under VBA 7.1.
        Const key As String = "HKEY_CURRENT_USER\Software\Microsoft\VBA\7.1\Common"
        Dim wb = NewAddinWorkbook()
        Dim ctx As New TestAddinContext(wb)
        Try
            ' BreakOnAllErrors 0 with BreakOnServerErrors 1 reads as BreakInClassModules, the one
            ' mode the check refuses.
            Microsoft.Win32.Registry.SetValue(key, "BreakOnAllErrors", 0)
            Microsoft.Win32.Registry.SetValue(key, "BreakOnServerErrors", 1)
            Assert.Equal(VBAErrorTrapping.BreakInClassModules, XLApplication.VBAErrorTrapping(wb.Application))
            Assert.Throws(Of PalDisplayableException)(Sub() ctx.PerformStandardProductChecksAndStartupTasks())
            Microsoft.Win32.Registry.SetValue(key, "BreakOnAllErrors", 1)
            Assert.Equal(VBAErrorTrapping.BreakOnAllErrors, XLApplication.VBAErrorTrapping(wb.Application))
            ' The same context that threw above now passes, so the check can be rerun after the
            ' setting changes.
            ctx.PerformStandardProductChecksAndStartupTasks()
        Finally
            ' Both values go back to 0, which reads as BreakOnUnhandledErrors, as the last
            ' assertion confirms.
            Microsoft.Win32.Registry.SetValue(key, "BreakOnAllErrors", 0)
            Microsoft.Win32.Registry.SetValue(key, "BreakOnServerErrors", 0)
        End Try
        Assert.Equal(VBAErrorTrapping.BreakOnUnhandledErrors, XLApplication.VBAErrorTrapping(wb.Application))
    End Sub

End Class
