Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

Public Class ResourcesMenuCommands

    Public Shared Sub DisplayHelp()
        g_Context.DisplayHelp(Main.HelpContext.ContentsTopic)
    End Sub

    ''' <summary>
    ''' Displays the getting started guide
    ''' </summary>
    Public Shared Sub DisplayGettingStartedGuide()
        'open up the link
        WebUtil.OpenWebLocation(GalvatorHTTP.OL8GettingStartedGuide, g_Context.Language, g_Context.UseTestHelp)
    End Sub

    ''' <summary>
    ''' Displays the installation guide
    ''' </summary>
    Public Shared Sub DisplayInstallationGuide()
        'open up the link
        WebUtil.OpenWebLocation(GalvatorHTTP.HelpLicenseInstallationGuide, g_Context.Language, g_Context.UseTestHelp)
    End Sub

    ''' <summary>
    ''' UseTestHelp switches the root that the link is resolved against.
    ''' </summary>
    Public Shared Sub DisplayXDKAutomationGuide()
        'open up the link
        WebUtil.OpenWebLocation(GalvatorHTTP.HelpEvolverAutomationGuide, g_Context.Language, g_Context.UseTestHelp)
    End Sub


    ''' <summary>
    ''' Checking first turns a missing file into a FileNotFoundException that carries the path.
    ''' Process.Start then opens the .chm with whatever program the OS associates with it.
    ''' </summary>
    Public Shared Sub DisplayXDKHelpFile(ByVal p_ForRISKOptimizer As Boolean)
        Dim l_strPath As String = g_Context.ProgramDirectory & "\XDK\EvolverOL8.chm"

        'Throw exception if the file doesn't exist.
        If IO.File.Exists(l_strPath) = False Then
            Throw New IO.FileNotFoundException(Nothing, l_strPath)
        End If

        'Open the file with the OS default application.
        Process.Start(l_strPath)
    End Sub


    Public Shared Sub DisplayEULA()
        g_Context.OpenWebLocation(GalvatorHTTP.EULA, False)
    End Sub

    Public Shared Sub DisplayReadme()
        ' The file name follows the current language. For an abbreviation XX, the path is
        ' GalvatorDirectory\Suite8\Readme8_XX.rtf.
        Dim l_strPath As String = g_Context.GalvatorDirectory & "\Suite8\Readme8_" & Localization.LanguageAbbreviation(g_Context.Language) & ".rtf"

        'Throw exception if the file doesn't exist.
        If IO.File.Exists(l_strPath) = False Then
            Throw New IO.FileNotFoundException(Nothing, l_strPath)
        End If

        'Open the file with the OS default application.
        Process.Start(l_strPath)
    End Sub

    Public Shared Sub LaunchDiagnostics()
        ' There is no existence check here, so a missing executable surfaces as the exception
        ' from Process.Start.
        Process.Start(g_Context.SystemDirectory & "\EvvoVik8.exe")
    End Sub

#Region " XDK Examples "

    ''' <summary>
    ''' Same flow as ExamplesMenu.OpenExampleFromCommand, except that IDs are looked up in
    ''' XDKExamples and files come from XDK\Examples under the program directory.
    ''' </summary>
    Public Shared Sub OpenXDKExampleFromCommand(ByVal p_CommandParameter As String)
        'Find the featured example this command is referencing.
        Dim example As Example = g_Context.XDKExamples.ExampleFromID(CInt(p_CommandParameter))
        'get the path of the file
        Dim l_strExamplePath As String = g_Context.ProgramDirectory & "\XDK\Examples\" & example.FileName
        'now open the file for the user
        g_ExcelApplication.Workbooks.Open(l_strExamplePath, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing)
        'record the usage
        g_Context.Telemetry.RecordEvent_Examples_OpenLocal(example.FileName)
    End Sub

#End Region

End Class
