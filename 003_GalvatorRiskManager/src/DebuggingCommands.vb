' Developer-facing commands that flip diagnostic switches held on the shared g_Context, on
' Localization or on WinFormsProductContext, and then report the new state through
' DisplayAppMessage. Several messages tell the user that the change only takes effect after a
' restart. Other commands open Regedit at the product's registry root and open testing workbooks
' whose paths come from per-user registry values, with fallbacks under the system directory. The
' rest show preview or telemetry views, reset local license data after a yes/no query, and start
' the results-database export only when simulation results exist. The only class-level state is a
' private flag exposed through EnableSimulationResultsMenuForWhatIfAnalysis.
Option Explicit On
Option Strict On

Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Licensing
Imports Galvator.DT.CoreUI

Public Class DebuggingCommands

    ''' <summary>
    ''' Flips the flag silently, with no message to the user.
    ''' </summary>
    Public Shared Sub ToggleDevelopmentMode()
        g_Context.InDevelopmentMode = Not g_Context.InDevelopmentMode
    End Sub
    Public Shared Sub ToggleDeveloperUpdates()
        g_Context.DeveloperUpdates = Not g_Context.DeveloperUpdates

        ' The message is chosen after the flip, so it describes the setting that is now in force.
        Dim l_Message As String = If(g_Context.DeveloperUpdates, "The ""check for updates"" system will inform you of development updates.", _
                                                         "The ""check for updates"" system will now inform you of official releases only.")

        l_Message &= Constants.vbNewLine & Constants.vbNewLine & String.Format("This change won't take effect until you restart {0}.", g_Context.ProductName)

        g_Context.DisplayAppMessage(l_Message)
    End Sub
    Public Shared Sub ToggleUseTestHelp()
        g_Context.UseTestHelp = Not g_Context.UseTestHelp

        ' HelpOnlinePath is read after UseTestHelp has been toggled, so the message shows the path
        ' as it stands under the new setting.
        g_Context.DisplayAppMessage("The root path of the help system has been switched to " & g_Context.HelpOnlinePath & "." & Constants.vbNewLine & _
                                    "Please be aware that help accessed via the Excel Function Wizard won't change until you reboot.")
    End Sub
    Public Shared Sub ToggleUseTestNews()
        g_Context.UseTestNews = Not g_Context.UseTestNews

        ' NewsOnlinePath is likewise read after the toggle, so the message reports the path under
        ' the new setting.
        g_Context.DisplayAppMessage("The root path of the news system has been switched to " & g_Context.NewsOnlinePath & "." & Constants.vbNewLine & _
                                    "Please be aware that news accessed via Welcome Screen and notifications won't change until you reboot.")
    End Sub
    Public Shared Sub ToggleUseTelemetrySandbox()
        g_Context.UseTelemetrySandbox = Not g_Context.UseTelemetrySandbox

        Dim l_Message As String = If(g_Context.UseTelemetrySandbox, String.Format("On the next restart of {0}, you will be using the developer sandbox.", g_Context.ProductName), _
                                                         String.Format("On the next restart of {0}, you will no longer be using the developer sandbox.", g_Context.ProductName))

        g_Context.DisplayAppMessage(l_Message)
    End Sub
    Public Shared Sub ToggleLocalizationDebugging()
        Localization.DebugMode = Not Localization.DebugMode

        ' The enabled text warns that the switch lasts only for the current session; the disabled
        ' text is a bare word appended to the same prefix.
        Dim l_Message As String = If(Localization.DebugMode, String.Format("enabled.  Please note this setting will only remain in effect for the current {0} session.", g_Context.ProductName), _
                                                             "disabled")

        g_Context.DisplayAppMessage("Localization Debugging is now " & l_Message)
    End Sub
    Public Shared Sub ToggleFeatureCode(ByVal p_FeatureCode As DTSFeatureCodes)
        Dim l_Format As String = "Feature {0}" & vbNewLine & vbNewLine & "On the next restart of @RISK, you will {1} be using {2}"

        ' The display name is looked up from the enum member's name string for the current
        ' product.
        Dim l_FeatureName As String = FeatureCodeUtil.FeatureCodeDisplayString(g_Context.Product, p_FeatureCode.ToString)

        ' Xor flips only the bits of p_FeatureCode and leaves the other flags alone. For example,
        ' with flags 0101 and code 0100, the result is 0001, so the test below gives 0001 And 0100
        ' = 0000, which is not equal to the code, and DISABLED is reported. If the code holds
        ' several bits, ENABLED is reported only when every one of them ends up set.
        WinFormsProductContext.DTSFeatureCodes = WinFormsProductContext.DTSFeatureCodes Xor p_FeatureCode

        Dim l_Message As String = If((WinFormsProductContext.DTSFeatureCodes And p_FeatureCode) = p_FeatureCode, String.Format(l_Format, "ENABLED", "", l_FeatureName), _
                                                                                          String.Format(l_Format, "DISABLED", "not", l_FeatureName))

        g_Context.DisplayAppMessage(l_Message)
    End Sub
    Public Shared Sub ToggleLicenseManagerDisplayMode()
        g_Context.DisplayLicenseManagerFromCPP = Not g_Context.DisplayLicenseManagerFromCPP
    End Sub

    Public Shared Sub OpenRegistry(ByVal p_Parameter As String)

        Dim l_StartKey As String

        ' Only the exact, case-sensitive strings "HKCU" and "HKLM" are accepted; anything else
        ' throws before the registry is touched.
        Select Case p_Parameter
            Case "HKCU"
                l_StartKey = g_Context.RootRegistryKey(RegistryBranch.CurrentUser)
            Case "HKLM"
                l_StartKey = g_Context.RootRegistryKey(RegistryBranch.LocalMachine)
            Case Else
                Throw New ArgumentOutOfRangeException("Parameter")
        End Select

        ' Regedit reopens at the key stored in its LastKey value, so this value must be written
        ' before the launch below for Regedit to start at the product's root key.
        RegistryUtil.WriteValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Applets\Regedit", "LastKey", l_StartKey)

        Process.Start("Regedit", "/m")
    End Sub
    Public Shared Sub ShowSVGPreviewer()
        ' Excel's window is used as the owner so the dialog is modal over Excel, and the Using
        ' block disposes the dialog once DisplayModalDialog returns.
        Dim l_ParentForm As System.Windows.Forms.IWin32Window = XLApplication.Win32Window(g_ExcelApplication)

        Using l_Dialog As New SVGPreviewDialog(g_Context, l_ParentForm)
            g_Context.DisplayModalDialog(l_Dialog)
        End Using
    End Sub
    Public Shared Sub ShowTelemetryDebugLog()
        ' DirectCast throws InvalidCastException if the telemetry object is not a
        ' PrisalinTelemetry.
        DirectCast(g_Context.Telemetry, PrisalinTelemetry).DisplayDebugLog()
    End Sub
    Public Shared Sub ResetCryptlexLocalLicenses()

        ' If the user answers no, the method returns at once and nothing is reset.
        Dim l_Proceed As Boolean = g_Context.DisplayAppYesNoQuery("Are you sure to clear all Cryptlex local license data?")

        If Not l_Proceed Then Exit Sub

        ' The "--reset" argument goes through the client command helper, and whatever text it
        ' returns is shown to the user as-is.
        Dim l_Response As String = CryptlexLicenseUtilities.AdvancedCommand_Client(g_Context, "--reset")

        g_Context.DisplayAppMessage(l_Response)
    End Sub
    Public Shared Sub GenericTest()
        ' Fetches the same base resource in German and in Polish and shows both, separated by a
        ' newline.
        Dim l_Message As String = WebUtil.GetHTTP(GalvatorHTTP.Base, Language.German)

        l_Message &= vbNewLine & WebUtil.GetHTTP(GalvatorHTTP.Base, Language.Polish)

        g_Context.DisplayAppMessage(l_Message)
    End Sub
    Public Shared Sub OpenTestingWorkbook()
        Dim l_Path As String = DefaultTestingWorkbookPath

        ' Any exception from Open, not only a missing file, is swallowed and reported with the
        ' same "could not find" message.
        Try
            g_Context.ExcelApplication.Workbooks.Open(l_Path)
        Catch l_Exception As Exception
            g_Context.DisplayAppMessage("Could not find the testing workbook at the location " & l_Path & ". Try to open the workbook manually.")
        End Try
    End Sub
    Public Shared Sub OpenSRATestingWorkbook()
        Dim l_Path As String = DefaultSRATestingWorkbookPath

        Try
            g_Context.ExcelApplication.Workbooks.Open(l_Path)
        Catch l_Exception As Exception
            g_Context.DisplayAppMessage("Could not find the testing workbook at the location " & l_Path & ". Try to open the workbook manually.")
        End Try
    End Sub
    Public Shared Sub RISKOptimizerTester()
        Dim l_Path As String = OptimizerTestingWorkbookPath

        Try
            g_Context.ExcelApplication.Workbooks.Open(l_Path)
        Catch l_Exception As Exception
            g_Context.DisplayAppMessage("Could not find the testing workbook at the location " & l_Path & ". Try to open the workbook manually.")
        End Try
    End Sub
    Public Shared Property DefaultTestingWorkbookPath() As String

        Get

            Dim l_Ret As String = Nothing

            ' Nothing is passed as the fallback argument. If the result is still Nothing, the path
            ' defaults to Testing\Testing.xlsm under the system directory, for example <system
            ' directory>\Testing\Testing.xlsm.
            l_Ret = RegistryUtil.ReadValue(g_Context.RootRegistryKey(RegistryBranch.CurrentUser), "Testing workbook path", l_Ret)

            If l_Ret Is Nothing Then
                l_Ret = ProductInfo.GalvatorSystemDirectory & "\Testing\Testing.xlsm"
            End If

            Return l_Ret

        End Get

        Set(ByVal Value As String)

            ' Writes to the same per-user value the getter reads, so a path set here takes
            ' precedence over the default on later reads.
            RegistryUtil.WriteValue(g_Context.RootRegistryKey(RegistryBranch.CurrentUser), "Testing workbook path", Value)


        End Set

    End Property

    Public Shared Property DefaultSRATestingWorkbookPath() As String

        Get
            Dim l_Ret As String = Nothing

            ' Same pattern as the general testing path, but with its own registry value name and
            ' the SRATesting.xlsm fallback.
            l_Ret = RegistryUtil.ReadValue(g_Context.RootRegistryKey(RegistryBranch.CurrentUser), "SRA Testing workbook path", l_Ret)
            If l_Ret Is Nothing Then
                l_Ret = ProductInfo.GalvatorSystemDirectory & "\Testing\SRATesting.xlsm"
            End If

            Return l_Ret
        End Get

        Set(ByVal Value As String)

            RegistryUtil.WriteValue(g_Context.RootRegistryKey(RegistryBranch.CurrentUser), "SRA Testing workbook path", Value)

        End Set

    End Property
    Public Shared Property OptimizerTestingWorkbookPath() As String

        Get
            Dim l_Ret As String = Nothing

            ' Same pattern again, falling back to RISKOptimizer_Testing.xlsm when no per-user
            ' value is found.
            l_Ret = RegistryUtil.ReadValue(g_Context.RootRegistryKey(RegistryBranch.CurrentUser), "Optimizer Testing workbook path", l_Ret)

            If l_Ret Is Nothing Then
                l_Ret = ProductInfo.GalvatorSystemDirectory & "\Testing\RISKOptimizer_Testing.xlsm"
            End If

            Return l_Ret
        End Get

        Set(ByVal Value As String)

            RegistryUtil.WriteValue(g_Context.RootRegistryKey(RegistryBranch.CurrentUser), "Optimizer Testing workbook path", Value)

        End Set

    End Property

    ''' <summary>
    ''' Process-wide flag that starts False. It lives only in memory, so it returns to False in each
    ''' new session; the toggle and the property below both change it.
    ''' </summary>
    Private Shared s_EnableSimulationResultsMenuForWhatIfAnalysis As Boolean = False

    Friend Shared Sub ToggleSimulationResultsMenuForWhatIfAnalysis()
        s_EnableSimulationResultsMenuForWhatIfAnalysis = Not s_EnableSimulationResultsMenuForWhatIfAnalysis
    End Sub
    Friend Shared Property EnableSimulationResultsMenuForWhatIfAnalysis() As Boolean
        Get
            Return s_EnableSimulationResultsMenuForWhatIfAnalysis
        End Get
        Set(value As Boolean)
            s_EnableSimulationResultsMenuForWhatIfAnalysis = value
        End Set
    End Property
    Friend Shared Sub OpenTopRankExampleList()
        ' The path is fixed to the English examples folder under GalvatorDirectory, and the
        ' registry is not consulted.
        Dim l_Path As String = g_Context.GalvatorDirectory & "\TopRank8\Examples\English\TopRank Example File List.xlsx"

        Try
            g_Context.ExcelApplication.Workbooks.Open(l_Path)
        Catch l_Exception As Exception
            g_Context.DisplayAppMessage("Could not find the testing workbook at the location " & l_Path & ". Try to open the workbook manually.")
        End Try
    End Sub

    Public Shared Sub ExportToResultsDB()
        ' With no simulation results, a displayable exception is thrown so the caller shows the
        ' message instead of opening the selector dialog.
        If g_Context.SimulationResults IsNot Nothing Then
            ResultsDBCommands.DisplayDataSelectorDialog()
        Else
            Throw New PalDisplayableException("There are no simulation results to export. Please run a simulation first.")
        End If
    End Sub
End Class
