' Each shared sub carries out one Resources menu command, reading all paths, language and settings
' from the shared g_Context. Web guides open through WebUtil with the current language and
' test-help flag. Local help and readme files are started through the shell after an existence
' check. XDK examples open as Excel workbooks and are then recorded in telemetry.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

''' <summary>
''' Container for Commands of the Resources menu
''' in the form
'''     Public Shared Sub FriendlyName()
''' </summary>
Public Class ResourcesMenuCommands

    Public Shared Sub DisplayHelp()
        g_Context.DisplayHelp(Main.HelpContext.None)
    End Sub

    Public Shared Sub DisplayGettingStartedGuide()
        WebUtil.OpenWebLocation(GalvatorHTTP.HelpAtRiskGettingStartedGuide, g_Context.Language, g_Context.UseTestHelp)
    End Sub

    Public Shared Sub DisplayTransitionGuide()
        WebUtil.OpenWebLocation(GalvatorHTTP.HelpAtRiskTransitionGuide, g_Context.Language, g_Context.UseTestHelp)
    End Sub

    Public Shared Sub DisplayInstallationGuide()
        WebUtil.OpenWebLocation(GalvatorHTTP.HelpLicenseInstallationGuide, g_Context.Language, g_Context.UseTestHelp)
    End Sub

    Public Shared Sub DisplayXDKAutomationGuide()
        WebUtil.OpenWebLocation(GalvatorHTTP.HelpAtRiskAutomationGuide, g_Context.Language, g_Context.UseTestHelp)
    End Sub

    Public Shared Sub DisplayXDKHelpFile(p_ForRISKOptimizer As Boolean)
        ' The flag picks the file, so True gives ProgramDirectory\XDK\RiskOptOL8.chm and False
        ' gives ProgramDirectory\XDK\RiskOL8.chm.
        Dim l_HelpFile As String = g_Context.ProgramDirectory + "\XDK\" +
            If(p_ForRISKOptimizer, "RiskOptOL8.chm", "RiskOL8.chm")
        If System.IO.File.Exists(l_HelpFile) Then
            System.Diagnostics.Process.Start(l_HelpFile)
        Else
            ' A missing file raises FileNotFoundException carrying its full path, so the caller
            ' can report which file was absent.
            Throw New System.IO.FileNotFoundException(vbNullString, l_HelpFile)
        End If
    End Sub

    Public Shared Sub DisplayEULA()
        g_Context.OpenWebLocation(GalvatorHTTP.EULA, False)
    End Sub

    Public Shared Sub DisplayReadme()
        ' The file name follows the current language, as Readme8_ plus the language abbreviation
        ' plus .rtf.
        Dim l_ReadmePath As String = g_Context.GalvatorDirectory + "\Suite8\Readme8_" +
            Localization.LanguageAbbreviation(g_Context.Language) + ".rtf"
        If System.IO.File.Exists(l_ReadmePath) Then
            System.Diagnostics.Process.Start(l_ReadmePath)
        Else
            Throw New System.IO.FileNotFoundException(vbNullString, l_ReadmePath)
        End If
    End Sub

    Public Shared Sub LaunchDiagnostics()
        System.Diagnostics.Process.Start(g_Context.SystemDirectory + "\EvvoVik8.exe")
    End Sub

    Public Shared Sub OpenXDKExampleFromCommand(p_CommandParameter As String)
        ' The parameter must be numeric text, since CInt throws on anything else.
        Dim l_XDKExample = g_Context.XDKExamples.ExampleFromID(CInt(p_CommandParameter))
        Dim l_XDKExampleFullPath As String = g_Context.ProgramDirectory + "\XDK\Examples\" + l_XDKExample.FileName
        g_ExcelApplication.Workbooks.Open(l_XDKExampleFullPath)
        ' Telemetry runs only after Open returns, so an open that throws is not recorded.
        g_Context.Telemetry.RecordEvent_Examples_OpenLocal(l_XDKExample.FileName)
    End Sub

End Class
