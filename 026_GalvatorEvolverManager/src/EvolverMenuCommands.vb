' Menu commands for the About dialog, welcome screen, license manager, update check, telemetry
' permission, unloading and launching other add-ins. DisplayLicenseManager chooses one of two
' dialog paths by g_Context.DisplayLicenseManagerFromCPP; both paths handle the returned status
' the same way. Quitting or switching the license system leads into UnloadAddin without
' confirmation. User-facing messages come from GetMessageString.
Imports Galvator.Evolver.MainUI
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.Licensing
Imports Galvator.DT.XLUtil

Public Class EvolverMenuCommands

#Region " About "

    ''' <summary>
    ''' Using disposes the About dialog after the license manager, if requested, has closed;
    ''' telemetry is recorded whatever the result.
    ''' </summary>
    Public Shared Sub DisplayAboutDialog()
        Using l_AboutDialog As New AboutDialog(g_Context)
            Dim l_Result As AboutDialogResult = l_AboutDialog.DisplayDialog()
            If l_Result = AboutDialogResult.DisplayLicenseManager Then
                DisplayLicenseManager()
            End If
        End Using
        g_Context.Telemetry.RecordEvent_Application_ShowAboutDialog()
    End Sub

#End Region

#Region " Welcome Screen "
    Public Shared Sub DisplayWelcomeScreen()
        WelcomeScreenController.Display()
    End Sub
#End Region

#Region " License Manager "

    Public Shared Sub DisplayLicenseManager()
        If g_Context.DisplayLicenseManagerFromCPP Then
            DisplayLicenseManagerFromCPP()
        Else
            DisplayLicenseManagerFromDotNet()
        End If
    End Sub

    Public Shared Sub DisplayLicenseManagerFromCPP()
        Dim returnStatus As LicenseDialogReturnStatus =
                g_Context.License.DisplayAuthorizationDialog

        ' LicenseChanged refreshes the interface and fully recalculates every open workbook;
        ' UserQuit unloads; any status not listed throws.
        Select Case returnStatus
            Case LicenseDialogReturnStatus.LicenseChanged
                g_ExcelInterface.Update(True, True, True)
                g_Context.ExcelApplication.CalculateFull()
            Case LicenseDialogReturnStatus.UserQuit
                UnloadAddin(False)
            Case LicenseDialogReturnStatus.ChangeLicenseSystem
                ' The reboot flag is set before UnloadAddin, so it is already in place when the
                ' queued shutdown runs.
                g_Context.NeedRebootAfterLicenseSystemChange = True
                UnloadAddin(False)
            Case LicenseDialogReturnStatus.LicenseUnchanged
            ' Do nothing.
            Case Else
                Throw New ArgumentOutOfRangeException("LicenseDialogReturnStatus")
        End Select

    End Sub

    Private Shared Sub DisplayLicenseManagerFromDotNet()

        Dim returnStatus As LicenseDialogReturnStatus =
                LicenseDisplayDialogController.Display(g_Context, g_Context.ExcelHwnd, Nothing)

        ' These cases mirror the other license path, so a change to one Select must be copied to
        ' the other.
        Select Case returnStatus
            Case LicenseDialogReturnStatus.LicenseChanged
                g_ExcelInterface.Update(True, True, True)
                g_Context.ExcelApplication.CalculateFull()
            Case LicenseDialogReturnStatus.UserQuit
                UnloadAddin(False)
            Case LicenseDialogReturnStatus.ChangeLicenseSystem
                g_Context.NeedRebootAfterLicenseSystemChange = True
                UnloadAddin(False)
            Case LicenseDialogReturnStatus.LicenseUnchanged
            ' Do nothing.
            Case Else
                Throw New ArgumentOutOfRangeException("LicenseDialogReturnStatus")
        End Select

    End Sub

#End Region

#Region " Check For Updates "

    Public Shared Sub CheckForUpdates(ByVal p_AllowPostpone As Boolean)
        ' The update check always passes True as its second argument; telemetry is recorded after
        ' the call returns.
        SoftwareUpdateUtil.CheckForUpdates(g_Context, True, p_AllowPostpone, g_Context.ExcelHwnd)

        g_Context.Telemetry.RecordEvent_Application_CheckForUpdates()
    End Sub

#End Region

#Region " Telemetry Permission "

    Public Shared Sub DisplayTelemetryPermissionDialog()
        g_Context.Telemetry.DisplayTelemetryDialog()
    End Sub

#End Region

#Region " Unload Addin "

    ''' <summary>
    ''' Unloads the STAT/RISK/OPT add-in, and along with it this current add-in.
    ''' </summary>
    Public Shared Sub UnloadAddin(p_PresentConfirmationToUser As Boolean)
        ' When confirmation is requested and the answer is not Yes, the method exits before any
        ' telemetry or shutdown; the license paths pass False and unload directly.
        If p_PresentConfirmationToUser AndAlso g_Context.DisplayAppYesNoQuery(GetMessageString("ConfirmUnloadAddin", PRODUCTNAME), DisplayAlertsOffQueryAction.ReturnFalse) = False Then Exit Sub

        g_Context.Telemetry.RecordEvent_Utilities_UnloadAddIn()

        ' The shutdown is queued by name rather than run inline, so this method returns first.
        g_Context.CallAsynchronously("EvolverShutdown")

    End Sub

#End Region

#Region " Load Other Add-ins "

    ''' <summary>
    ''' Checks availability before the loaded state; each failure throws a displayable exception
    ''' with a localized message, and only then is the launcher started.
    ''' </summary>
    Public Shared Sub LoadDTSAddin(p_Product As Product)
        ' Check to see if the add-in is available.
        If g_Context.ProductAddinAvailable(p_Product) = False Then
            Throw New PalDisplayableException(GetMessageString("AddinNotAvailable"))
        End If

        ' Check to see if the add-in is already loaded.
        If g_Context.ProductAddInLoaded(p_Product) = True Then
            Throw New PalDisplayableException(GetMessageString("AddinAlreadyLoaded"))
        End If

        ' Load the add-in.
        System.Diagnostics.Process.Start(g_Context.ProductAddinLauncherPath(p_Product))
    End Sub

#End Region

#Region "Support Functions"

    ''' <summary>
    ''' Prefixes the key, so "ConfirmUnloadAddin" looks up
    ''' "ApplicationMenuCommands_Message_ConfirmUnloadAddin"; up to four substitution arguments pass
    ''' through, and unused ones stay Nothing.
    ''' </summary>
    Private Shared Function GetMessageString(p_PartialResourceKey As String, Optional p_SubstitutionArg0 As String = Nothing, Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing, Optional p_SubstitutionArg3 As String = Nothing) As String
        Return g_Context.ResourceString(LocalizedStringCategory.UserString, "ApplicationMenuCommands_Message_" & p_PartialResourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function
#End Region

End Class
