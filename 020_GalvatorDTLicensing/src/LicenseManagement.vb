Imports System.Security
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports System.ComponentModel

''' <summary>
''' With AutoDual, the COM class interface follows member order. Inserting or reordering public
''' members changes the layout that existing COM clients bind to.
''' </summary>
<ComVisible(True)>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class LicenseManagement

#Region "Methods"

    ''' <summary>
    ''' Each call initializes the library and frees it in Finally, so no state carries over
    ''' between COM calls. The window handle arrives as an Integer and is widened to IntPtr.
    ''' </summary>
    <ComVisible(True)>
    Public Function ManageLicense(p_LanguageID As Integer, p_ParentHwnd As Integer, p_CallingProduct As Integer,
         ByRef p_CallingVersion As VersionInfo, ByRef p_LicenseInfo As PalFlexServerLicenseInfo,
         ByRef p_BadMaintenanceAlternateLicense As PalFlexServerLicenseInfo) As Integer

        ' This runs before the Try, because Free in the Finally writes through g_DebugLog,
        ' which Initialize sets.
        Library.Initialize(LibraryMode.ClientSoftware, CType(p_LanguageID, Language), New IntPtr(p_ParentHwnd))

        Dim l_Results As Integer
        Dim l_Strings As New StringServer(LocalizedStringCategory.Library, "DT.Licensing_LicenseManagement", g_Context.Language)

        Try

            g_DebugLog.WriteFramedText("LicenseManagement::ManageLicense", True, True, False)

            ' AndAlso means the yes/no prompt appears only when all three tests hold. If the
            ' user declines, the normal status dialog is shown instead.
            If (p_LicenseInfo.FailureReason = FailureReason.MaintenanceExpired) And
                (p_BadMaintenanceAlternateLicense.ProductType = ProductEdition.Evaluation) And
                (p_BadMaintenanceAlternateLicense.FailureReason = FailureReason.None) AndAlso
                g_Context.DisplayAppYesNoQuery(
                    l_Strings.ResourceString("SwitchToTrialBecauseOfExpiredMaintenance", Nothing, Nothing, Nothing),
                    DisplayAlertsOffQueryAction.ReturnFalse, Nothing) Then
                ' The license expired because its maintenance expired.
                ' However, the user has a trial available.

                ' OK to switch to Trial
                PalFlexEx.PFX8_SetLicenseToUseByLicense(p_BadMaintenanceAlternateLicense,
                    CType(LicenseSource.Certificate, Integer))
                ' After switching to the trial, this returns CloseLicenseChanged (137) without
                ' showing the status dialog.
                l_Results = CType(CType(ActivationDialogCloseMode.CloseLicenseChanged, Integer), Integer)

            Else

                Dim l_CallingLicense As New License(CType(p_CallingProduct, Product), p_CallingVersion, p_LicenseInfo)
                l_CallingLicense.WriteToLog(Nothing)

                ' The dialog's close mode becomes the integer returned to the caller.
                Dim l_Result As ActivationDialogCloseMode = LicenseDisplayDialogController.Display(l_CallingLicense, Nothing)
                g_DebugLog.WriteText("ManagerLicense Return Code = " + l_Result.ToString, False)
                l_Results = CType(l_Result, Integer)

            End If

        Finally

            Library.Free()

        End Try

        Return l_Results

    End Function

    ''' <summary>
    ''' This is the PalFlex path. Its caller name gives the log file
    ''' Galvator.Licensing_PalFlex.log.
    ''' </summary>
    <ComVisible(True)>
    Public Function UninstallerQueryToDeactivateLicensesEx(
        p_ProductBeingUninstalled As Integer,
        ByRef p_VersionBeingUninstalled As VersionInfo,
        p_ParentHwnd As Integer,
        p_Language As Integer) As Integer

        ' Initialize runs outside the Try, so any exception it raises reaches the uninstaller
        ' directly.
        Library.Initialize(
            LibraryMode.ClientUninstaller,
            CType(p_Language, Language),
            New IntPtr(p_ParentHwnd),
            "PalFlex")

        Try

            Uninstaller.QueryToDeactivateLicenses_PalFlex(CType(p_ProductBeingUninstalled, Product), p_VersionBeingUninstalled)
            Return CType(UninstallerQueryReturnCodes.OK, Integer)

        Catch ex As OperationCanceledException
            ' No pending activations/deactivations.
            ' No user prompt is displayed during silent uninstalls.
            Return CType(UninstallerQueryReturnCodes.Canceled, Integer)

        Catch ex As Exception
            ' Trap exception - display it to the user but do not let the app
            ' die or prevent the uninstall from occurring.
            g_Context.DisplayAppException(ex, Nothing, True)
            ' OK is returned even after an error, so a failed query never blocks the
            ' uninstall.
            Return CType(UninstallerQueryReturnCodes.OK, Integer)

        Finally
            Library.Free()

        End Try

    End Function

    ''' <summary>
    ''' Same flow as the PalFlex entry point, but for PalCrypt, logging to
    ''' Galvator.Licensing_PalCrypt.log.
    ''' </summary>
    <ComVisible(True)>
    Public Function UninstallerQueryToDeactivateLicensesEx2(
        p_ProductBeingUninstalled As Integer,
        ByRef p_VersionBeingUninstalled As VersionInfo,
        p_ParentHwnd As Integer,
        p_Language As Integer) As Integer

        Library.Initialize(
            LibraryMode.ClientUninstaller,
            CType(p_Language, Language),
            New IntPtr(p_ParentHwnd),
            "PalCrypt")

        Try

            Uninstaller.QueryToDeactivateLicenses_PalCrypt(CType(p_ProductBeingUninstalled, Product), p_VersionBeingUninstalled)
            Return CType(UninstallerQueryReturnCodes.OK, Integer)

        Catch ex As OperationCanceledException
            ' No pending activations/deactivations.
            ' No user prompt is displayed during silent uninstalls.
            Return CType(UninstallerQueryReturnCodes.Canceled, Integer)

        Catch ex As Exception
            ' Trap exception - display it to the user but do not let the app
            ' die or prevent the uninstall from occurring.
            g_Context.DisplayAppException(ex, Nothing, True)
            Return CType(UninstallerQueryReturnCodes.OK, Integer)

        Finally
            Library.Free()

        End Try

    End Function

    ''' <summary>
    ''' Unlike the members above, this calls neither Initialize nor Free.
    ''' </summary>
    <ComVisible(True)>
    Public Function GetPackCodesIncludedInEdition(p_Edition As Integer) As Integer

        Return CInt(PackFeatureUtil.GetPackCodesIncludedInEdition(CType(p_Edition, ProductEdition)))

    End Function

    ''' <summary>
    ''' This also runs without Initialize or Free.
    ''' </summary>
    <ComVisible(True)>
    Public Function ComputeHash_SHA256(p_Input As String) As String

        Return StringUtil.ComputeHash_SHA256(p_Input)

    End Function

#End Region

End Class
