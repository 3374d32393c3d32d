' Shared handlers for the application menu commands: the about dialog, welcome screen, license
' manager, update check, telemetry permission, unloading the add-in and launching another
' product's add-in. Opening the license manager runs either the C++ or the .NET license dialog,
' chosen by a context flag, and both react to the returned status in the same way. When a license
' changes, worksheet functions are re-registered and the interface and workbooks are refreshed.
' When the user quits, both paths call UnloadAddin without confirmation, and the unload itself
' happens through an asynchronous macro call. User-facing messages are resolved through
' GetMessageString, which adds a fixed key prefix.
Imports Galvator.DT.Core
Imports Galvator.Risk.Reporting
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports System

Public Class RiskMenuCommands

#Region "Public Shared Sub DisplayAboutDialog()"

    Public Shared Sub DisplayAboutDialog()
        ' Display the about dialog
        Using aboutDialog As New DT.CoreUI.AboutDialog(g_Context)
            ' The license manager is opened while the about dialog is still inside the Using
            ' block, before it is disposed; telemetry is recorded afterwards whatever button was
            ' clicked.
            Dim whatClicked As DT.CoreUI.AboutDialogResult = aboutDialog.DisplayDialog()
            If (whatClicked = DT.CoreUI.AboutDialogResult.DisplayLicenseManager) Then
                Call DisplayLicenseManager()
            End If
        End Using

        ' Telemetry reporting.
        g_Context.Telemetry.RecordEvent_Application_ShowAboutDialog()
    End Sub

#End Region

#Region "Public Shared Sub DisplayWelcomeScreen()"

    Public Shared Sub DisplayWelcomeScreen()
        WelcomeScreenController.Display()
    End Sub

#End Region

#Region "Public Shared Sub DisplayLicenseManager()"

    Public Shared Sub DisplayLicenseManager()
        ' Context flag that picks the C++ or the .NET license dialog; the two differ only in that
        ' the .NET path also handles ChangeLicenseSystem.
        If g_Context.DisplayLicenseManagerFromCPP Then
            DisplayLicenseManagerFromCPP()
        Else
            DisplayLicenseManagerFromDotNet()
        End If
    End Sub

#End Region

#Region "Public Shared Sub CheckForUpdates(p_AllowPostpone As Boolean)"

    Public Shared Sub CheckForUpdates(p_AllowPostpone As Boolean)
        ' Explicit calling mode marks this as a user-requested check, and the Excel window handle
        ' is passed as the dialog parent.
        SoftwareUpdateUtil.CheckForUpdates(p_ProductContext:=g_Context, p_ExplicitCallingMode:=True, p_AllowPostpone:=p_AllowPostpone,
            p_ParentHwnd:=g_Context.ExcelHwnd)

        ' Telemetry recording
        g_Context.Telemetry.RecordEvent_Application_CheckForUpdates()
    End Sub

#End Region

#Region "Public Shared Sub DisplayTelemetryPermissionDialog()"

    Public Shared Sub DisplayTelemetryPermissionDialog()
        g_Context.Telemetry.DisplayTelemetryDialog()
    End Sub

#End Region

#Region "Public Shared Sub UnloadAddin()"

    ''' <summary>
    ''' With OrElse, passing False skips the yes/no query entirely; telemetry and the shutdown macro
    ''' run only when no confirmation is asked for or the user answers yes.
    ''' </summary>
    Public Shared Sub UnloadAddin(p_PresentConfirmationToUser As Boolean)
        ' If not supposed to present the user with confirmation dialog, or if
        ' the user answered affirmatively, record telemetry and call into macro
        ' to unload addin
        If Not p_PresentConfirmationToUser OrElse g_Context.DisplayAppYesNoQuery(
                GetMessageString("ConfirmUnloadAddin", g_Context.ProductName)) Then
            ' Telemetry reporting.
            g_Context.Telemetry.RecordEvent_Utilities_UnloadAddIn()

            ' Call macro (async) to unload addin
            g_Context.CallAsynchronously("RiskShutdown")
        End If
    End Sub

#End Region

#Region "Public Shared Sub LoadDTSAddin"
    Public Shared Sub LoadDTSAddin(p_Product As Product)
        ' Availability is checked before loaded state, so a missing add-in always reports
        ' AddinNotAvailable; the launcher runs only when the add-in is available and not yet
        ' loaded.
        If (Not g_Context.ProductAddinAvailable(p_Product)) Then
            Throw New PalDisplayableException(GetMessageString("AddinNotAvailable"))
        ElseIf (g_Context.ProductAddInLoaded(p_Product)) Then
            Throw New PalDisplayableException(GetMessageString("AddinAlreadyLoaded"))
        Else
            Process.Start(g_Context.ProductAddinLauncherPath(p_Product))
        End If
    End Sub

    ''' <summary>
    ''' Builds the key by prefixing, for example "AddinNotAvailable" becomes
    ''' "ApplicationMenuCommands_Message_AddinNotAvailable" in the Menu_commands category; unused
    ''' substitution arguments are passed on as Nothing.
    ''' </summary>
    Private Shared Function GetMessageString(p_PartialResourceKey As String,
    Optional p_SubstitutionArg0 As String = Nothing,
    Optional p_SubstitutionArg1 As String = Nothing,
    Optional p_SubstitutionArg2 As String = Nothing,
    Optional p_SubstitutionArg3 As String = Nothing) As String

        Return g_Context.ResourceString(LocalizedStringCategory.Menu_commands,
            "ApplicationMenuCommands_Message_" & p_PartialResourceKey,
            p_SubstitutionArg0,
            p_SubstitutionArg1,
            p_SubstitutionArg2,
            p_SubstitutionArg3)
    End Function

#End Region

#Region "Private Shared Sub DisplayLicenseManagerFromCPP()"

    ''' <summary>
    ''' Call into license management C++ code to display license dialog.
    ''' </summary>
    Private Shared Sub DisplayLicenseManagerFromCPP()
        Select Case g_Context.License.DisplayAuthorizationDialog()
            Case DT.Core.LicenseDialogReturnStatus.LicenseChanged
                ' Functions are re-registered according to whether the IndustrialFunctions pack
                ' feature is now licensed; optimizer status, interface and a full recalculation
                ' follow, in that order.
                DT.Simulation.Excel.RunningExcelSimLibContext.ReregisterFunctions(DT.Native.GalvatorApp.AtRisk, g_Context.PackFeatureIsLicensed(DT.Core.PackFeature.IndustrialFunctions))
                g_RISKOptimizer.UpdateStatus()
                g_ExcelInterface.Update(True, True, True)
                g_Context.ExcelApplication.CalculateFull()

            Case DT.Core.LicenseDialogReturnStatus.UserQuit
                ' The user quit from the license dialog, so the add-in unloads without a second
                ' confirmation.
                UnloadAddin(False)

            Case DT.Core.LicenseDialogReturnStatus.LicenseUnchanged
                'do nothing

            Case Else
                ' Any other status throws; this path has no ChangeLicenseSystem case, so that
                ' status would also throw here.
                Throw New ArgumentOutOfRangeException("LicenseDialogReturnStatus")
        End Select

    End Sub

#End Region

#Region "Private Shared Sub DisplayLicenseManagerFromDotNet()"

    ''' <summary>
    ''' Call into .NET based license management code to display license dialog.
    ''' </summary>
    Private Shared Sub DisplayLicenseManagerFromDotNet()

        Dim DialogStatus As DT.Core.LicenseDialogReturnStatus
        DialogStatus = DT.Licensing.LicenseDisplayDialogController.Display(p_Context:=g_Context, p_ParentHwnd:=g_Context.ExcelHwnd, p_CheckoutFailure:=Nothing)
        Select Case DialogStatus
            Case DT.Core.LicenseDialogReturnStatus.LicenseChanged
                DT.Simulation.Excel.RunningExcelSimLibContext.ReregisterFunctions(DT.Native.GalvatorApp.AtRisk, g_Context.PackFeatureIsLicensed(DT.Core.PackFeature.IndustrialFunctions))
                g_RISKOptimizer.UpdateStatus()
                g_ExcelInterface.Update(True, True, True)
                g_Context.ExcelApplication.CalculateFull()

            Case DT.Core.LicenseDialogReturnStatus.UserQuit
                UnloadAddin(False)

            Case DT.Core.LicenseDialogReturnStatus.ChangeLicenseSystem
                ' set flag so close leaves Excel open
                g_Context.NeedRebootAfterLicenseSystemChange = True

                ' The reboot flag is set before the shutdown macro is queued so that shutdown can
                ' see it.
                UnloadAddin(False)

            Case DT.Core.LicenseDialogReturnStatus.LicenseUnchanged
                'do nothing

            Case Else
                ' Any status not listed above, including new enum values, throws.
                Throw New ArgumentOutOfRangeException("LicenseDialogReturnStatus")
        End Select

    End Sub

#End Region

End Class
