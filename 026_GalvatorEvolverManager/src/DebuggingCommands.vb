' Developer and debugging commands, each run on its own with no required call order. Most flip a
' Boolean on the shared g_Context, or on Localization, and then report the new state with
' DisplayAppMessage. The registry command points Regedit's remembered key at the add-in's root key
' before launching it. The testing workbook paths come from current-user registry values, with a
' default file used when no value is stored.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

Public Class DebuggingCommands

    Public Shared Sub ToggleDevelopmentMode()
        ' No message follows, so the new state shows only where InDevelopmentMode is read.
        g_Context.InDevelopmentMode = Not g_Context.InDevelopmentMode

    End Sub

    Public Shared Sub ToggleDeveloperUpdates()
        g_Context.DeveloperUpdates = Not g_Context.DeveloperUpdates
        ' The text is picked from the value after the flip: turning the flag on gives the
        ' development-updates text, and turning it off gives the official-releases text.
        Dim l_strMessage As String = If(g_Context.DeveloperUpdates,
                "The ""check for updates"" system will inform you of development updates.",
                "The ""check for updates"" system will now inform you of official releases only.")
        ' The restart note is appended in both cases, after a blank line.
        l_strMessage &= ControlChars.NewLine & ControlChars.NewLine & Format("This change won't take effect until you restart {0}.", g_Context.ProductName)
        g_Context.DisplayAppMessage(l_strMessage)
    End Sub

    Public Shared Sub ToggleUseTestHelp()
        g_Context.UseTestHelp = Not g_Context.UseTestHelp
        ' HelpOnlinePath is read only after UseTestHelp has changed, so the message reports the
        ' path returned under the new setting.
        g_Context.DisplayAppMessage("The root path of the help system has been switched to " & g_Context.HelpOnlinePath & "." & ControlChars.NewLine &
                                    "Please be aware that help accessed via the Excel Function Wizard won't change until you reboot.")
    End Sub

    Public Shared Sub ToggleUseTestNews()
        g_Context.UseTestNews = Not g_Context.UseTestNews
        g_Context.DisplayAppMessage("The root path of the news system has been switched to " & g_Context.NewsOnlinePath & "." & ControlChars.NewLine &
                                    "Please be aware that news accessed via Welcome Screen and notifications won't change until you reboot.")
    End Sub

    Public Shared Sub ToggleUseTelemetrySandbox()
        g_Context.UseTelemetrySandbox = Not g_Context.UseTelemetrySandbox
        Dim l_strMessage As String = If(g_Context.UseTelemetrySandbox,
                            Format("On the next restart of {0}, you will be using the developer sandbox.", g_Context.ProductName),
                            Format("On the next restart of {0}, you will no longer be using the developer sandbox.", g_Context.ProductName))
        g_Context.DisplayAppMessage(l_strMessage)
    End Sub

    Public Shared Sub ToggleLocalizationDebugging()
        ' This flag lives on Localization rather than g_Context, and only the enabled text adds
        ' the session note.
        Localization.DebugMode = Not Localization.DebugMode
        g_Context.DisplayAppMessage("Localization Debugging is now " & _
            If(Localization.DebugMode, Format("enabled.  Please note this setting will only remain in effect for the current {0} session.", g_Context.ProductName),
                "disabled"))
    End Sub


    Public Shared Sub GenericTest()
        ' Fetches two WebUtil.GetHTTP results for the same Base entry, German first and then
        ' Polish, and shows them in one message, one per line.
        Dim l_Message As String = WebUtil.GetHTTP(GalvatorHTTP.Base, Language.German)
        l_Message &= vbNewLine & WebUtil.GetHTTP(GalvatorHTTP.Base, Language.Polish)
        g_Context.DisplayAppMessage(l_Message)
    End Sub

    Public Shared Sub ToggleLicenseManagerDisplay()
        ' There is no message; DisplayLicenseManager in the menu commands reads this flag to
        ' choose between its two license dialog paths.
        g_Context.DisplayLicenseManagerFromCPP = Not g_Context.DisplayLicenseManagerFromCPP
    End Sub

#Region " RegEdit "
    ''' <summary>
    ''' Accepts only "HKCU" or "HKLM", mapping each to the root key for that branch; any other value
    ''' throws before the registry is touched.
    ''' </summary>
    Public Shared Sub OpenRegistry(p_Parameter As String)
        Dim l_Key As String = Nothing

        Select Case p_Parameter
            Case "HKCU"
                l_Key = g_Context.RootRegistryKey(RegistryBranch.CurrentUser)
            Case "HKLM"
                l_Key = g_Context.RootRegistryKey(RegistryBranch.LocalMachine)
            Case Else
                Throw New ArgumentOutOfRangeException("Parameter")
        End Select

        Const REGEDIT_LASTKEY_PATH As String = "HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Applets\Regedit"
        ' Regedit opens at the key stored in its LastKey value, so the root key must be written
        ' before the process starts.
        RegistryUtil.WriteValue(REGEDIT_LASTKEY_PATH, "LastKey", l_Key)

        ' The /m switch lets a new Regedit window open even when one is already running, so that
        ' window picks up the LastKey just written.
        System.Diagnostics.Process.Start("Regedit", "/m")
    End Sub

#End Region

    Public Shared Sub ShowSVGPreviewer()
        ' The dialog is owned by the Excel window, and Using disposes it once the modal display
        ' returns.
        Dim owner As System.Windows.Forms.IWin32Window = XLApplication.Win32Window(g_ExcelApplication)
        Using SVGPreviewDialog As New SVGPreviewDialog(g_Context, owner)
            g_Context.DisplayModalDialog(SVGPreviewDialog)
        End Using
    End Sub

    Public Shared Sub ShowTelemetryDebugLog()
        g_Context.Telemetry.DisplayDebugLog()
    End Sub


#Region " Testing Workbook Path "

    Public Shared Sub OpentTestingWorkbook()
        Dim l_strPath As String = DefaultTestingWorkbookPath

        'Open the workbook only if it can be found.
        Try
            g_Context.ExcelApplication.Workbooks.Open(l_strPath, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing)
        Catch ex As Exception
            ' The message shows the resolved path, which is either the stored registry value or
            ' the default file.
            g_Context.DisplayAppMessage("Could not find the testing workbook at the location " & l_strPath & ". Try to open the workbook manually.")
        End Try
    End Sub

    Public Shared Sub OpentWorkbookTester()
        Dim l_strPath As String = DefaultWorkbookTesterPath

        'Open the workbook only if it can be found.
        Try
            g_Context.ExcelApplication.Workbooks.Open(l_strPath, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing)
        Catch ex As Exception
            g_Context.DisplayAppMessage("Could not find the testing workbook at the location " & l_strPath & ". Try to open the workbook manually.")
        End Try
    End Sub

    ''' <summary>
    ''' The getter passes Nothing as the fallback to ReadValue, and when Nothing comes back it
    ''' builds the default file in the system directory's Testing folder; the setter writes the same
    ''' current-user value that the getter reads.
    ''' </summary>
    Public Shared Property DefaultTestingWorkbookPath As String
        Get
            Dim PathFromRegistry As String = Nothing
            PathFromRegistry = RegistryUtil.ReadValue(g_Context.RootRegistryKey(RegistryBranch.CurrentUser), "Evolver Testing workbook path", PathFromRegistry)
            If PathFromRegistry Is Nothing Then
                PathFromRegistry = ProductInfo.GalvatorSystemDirectory & "\Testing\EvolverUnitTesting.xlsm"
            End If
            Return PathFromRegistry
        End Get
        Set(value As String)
            RegistryUtil.WriteValue(g_Context.RootRegistryKey(RegistryBranch.CurrentUser), "Evolver Testing workbook path", value)
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as DefaultTestingWorkbookPath, but with its own value name and default file, so
    ''' setting one path leaves the other unchanged.
    ''' </summary>
    Public Shared Property DefaultWorkbookTesterPath As String
        Get
            Dim PathFromRegistry As String = Nothing
            PathFromRegistry = RegistryUtil.ReadValue(g_Context.RootRegistryKey(RegistryBranch.CurrentUser), "Evolver workbook tester path", PathFromRegistry)
            If PathFromRegistry Is Nothing Then
                PathFromRegistry = ProductInfo.GalvatorSystemDirectory & "\Testing\Evolver_Testing.xlsm"
            End If
            Return PathFromRegistry
        End Get
        Set(value As String)
            RegistryUtil.WriteValue(g_Context.RootRegistryKey(RegistryBranch.CurrentUser), "Evolver workbook tester path", value)
        End Set
    End Property

#End Region

End Class
