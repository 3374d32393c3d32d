Imports Galvator.DT.Core

''' <summary>
''' Shared uninstall-time prompts. Each routine throws OperationCanceledException when the user
''' cancels, so the caller must treat that exception as a request to stop the uninstall.
''' </summary>
Friend Class Uninstaller
    ''' <summary>
    ''' FLEXnet licenses. If no licenses are found, it returns without showing any prompt. The
    ''' borrowed-license prompt always comes before the activated-license prompts.
    ''' </summary>
    Public Shared Sub QueryToDeactivateLicenses_PalFlex(p_ProductBeingUninstalled As Galvator.DT.Core.Product, p_VersionBeingUninstalled As VersionInfo)

        g_DebugLog.WriteText("Product Being Uninstalled = " & p_ProductBeingUninstalled.ToString())
        g_DebugLog.WriteText("Version Being Uninstalled = " & p_VersionBeingUninstalled.ToString())

        Dim l_StringServer As New StringServer(LocalizedStringCategory.Licensing_Uninstaller, "DT.Licensing_Uninstaller", g_Context.Language)

        g_DebugLog.WriteText("Scanning for licenses.")

        'get flexnet licenses
        Dim permFlags As ProductPermissions = PackFeatureUtil.GetPermissionFlagsThatIncludeAddin(p_ProductBeingUninstalled)
        Dim flexLicList = New List(Of PalFlexServerLicenseInfo)
        ' Expired and archived licenses are left out, but deleted ones are kept. The permission
        ' flags limit the results to licenses whose features include this add-in.
        Dim lics() As PalFlexServerLicenseInfo = PalFlexEx.PFX8_GetAllLicenseInfo2(p_ProductBeingUninstalled, p_VersionBeingUninstalled,
                                                                                   includeExpiredAndArchived:=False,
                                                                                   specificActivationID:=Nothing,
                                                                                   includeDeleted:=True, permFlags)
        ' A Nothing result and an empty array both mean that no licenses were found.
        If lics Is Nothing OrElse lics.Count = 0 Then
            g_DebugLog.WriteText("  - No FLEXnet licenses found.")
        Else
            flexLicList.AddRange(lics)
        End If

        If flexLicList.Count = 0 Then
            Return
        End If

        Dim lInfoForBorrowedLicense As License = Nothing

        Dim lInfoForActivatedLicense As New List(Of License)

        ' ReturnableOnUninstall is tested first, so a license that is both returnable and
        ' deactivatable counts only as borrowed. If several are returnable, only the last one is
        ' kept and prompted.
        For Each l_LicInfo As PalFlexServerLicenseInfo In flexLicList
            Dim thisLicformation As New License(p_ProductBeingUninstalled, p_VersionBeingUninstalled, l_LicInfo)

            If thisLicformation.ReturnableOnUninstall Then
                lInfoForBorrowedLicense = thisLicformation
            ElseIf thisLicformation.DeactivatableOnUninstall Then
                lInfoForActivatedLicense.Add(thisLicformation)
            End If
        Next

        g_DebugLog.WriteText(" - Deactivatable Licenses Found = " & lInfoForActivatedLicense.Count)
        g_DebugLog.WriteText(" - Borrowed Licenses Found = " & (lInfoForBorrowedLicense IsNot Nothing))

        'If we found a borrowed license, then ask if the user wants to
        'return this borrowed license.  Note that we have to do this first,
        'before checking activated licenses, because the UI shows the first available
        'alert application window against all other windows that might be checking for licenses
        'and so we could be blocked.  If we prompt with the activated licenses first, then
        'we can miss the borrowed license...
        'And yes, it's possible to have BOTH an activated and borrowed license in effect,
        'hence we return the borrowed license BEFORE deactivating the activated license...

        If lInfoForBorrowedLicense IsNot Nothing Then
            'Ask if the user wants to return the borrowed license.
            Dim l_BorrowedLicenseQuery As String = l_StringServer.ResourceString("BorrowedLicenseQuery", lInfoForBorrowedLicense.ToString())

            ' A No answer cancels the whole uninstall, so no activated-license prompts are shown.
            If Not g_Context.DisplayAppYesNoQuery(l_BorrowedLicenseQuery, DisplayAlertsOffQueryAction.StillDisplayQuery) Then
                Throw New OperationCanceledException()
            End If
        End If

        ' One-based position used for the counter line. For example, the third of four licenses
        ' shows 3 and 4.
        Dim licCount As Integer = 0
        For Each activatedLic As License In lInfoForActivatedLicense
            licCount += 1

            Dim l_ActivatedLicenseQuery As String = l_StringServer.ResourceString("ActivatedLicenseQuery", activatedLic.ToString())
            ' The counter is added only when there is more than one license to prompt for.
            If lInfoForActivatedLicense.Count > 1 Then
                l_ActivatedLicenseQuery &= vbCrLf & vbCrLf & l_StringServer.ResourceString("LicenseCounter", licCount, lInfoForActivatedLicense.Count)
            End If
            Dim queryResult As System.Windows.Forms.DialogResult = g_Context.DisplayAppYesNoCancelQuery(l_ActivatedLicenseQuery, DisplayAlertsOffQueryAction.StillDisplayQuery)
            Select Case queryResult
                Case Windows.Forms.DialogResult.Yes
                    Dim success As DialogResult = ActWizardController.Display(New ActivationRequest(ActivationRequestType.LicenseDeactivation, activatedLic))
                    ' Cancelling the deactivation wizard also abandons any licenses still left to
                    ' prompt for.
                    If success = DialogResult.Cancel Then
                        Throw New OperationCanceledException()
                    End If
                Case Windows.Forms.DialogResult.Cancel
                    Throw New OperationCanceledException()
                ' A No, or any other answer, stops prompting for the rest without throwing, so the
                ' uninstall still goes ahead.
                Case Else
                    Exit For

            End Select

        Next
    End Sub

    ''' <summary>
    ''' Cryptlex licenses. It follows the same flow and exit rules as the FLEXnet routine, and it
    ''' also logs each activation ID before its prompt.
    ''' </summary>
    Public Shared Sub QueryToDeactivateLicenses_PalCrypt(p_ProductBeingUninstalled As Galvator.DT.Core.Product, p_VersionBeingUninstalled As VersionInfo)

        g_DebugLog.WriteText("Product Being Uninstalled = " & p_ProductBeingUninstalled.ToString())
        g_DebugLog.WriteText("Version Being Uninstalled = " & p_VersionBeingUninstalled.ToString())

        Dim l_StringServer As New StringServer(LocalizedStringCategory.Licensing_Uninstaller, "DT.Licensing_Uninstaller", g_Context.Language)

        g_DebugLog.WriteText("Scanning for licenses.")

        'get cryptlex licenses
        Dim permFlags As ProductPermissions = PackFeatureUtil.GetPermissionFlagsThatIncludeAddin(p_ProductBeingUninstalled)
        Dim flexLicList = New List(Of PalFlexServerLicenseInfo)
        ' Cryptlex results come back in the same license-info type, so the same License handling
        ' applies.
        Dim lics() As PalFlexServerLicenseInfo = PalCryptEx.PCT8_GetAllLicenseInfo2(p_ProductBeingUninstalled, p_VersionBeingUninstalled,
                                                                               includeExpiredAndArchived:=False,
                                                                               specificActivationID:=Nothing,
                                                                               includeDeleted:=True, permFlags)
        If lics Is Nothing OrElse lics.Count = 0 Then
            g_DebugLog.WriteText("  - No Cryptlex licenses found.")
        Else
            flexLicList.AddRange(lics)
        End If

        If flexLicList.Count = 0 Then
            Return
        End If

        Dim lInfoForBorrowedLicense As License = Nothing

        Dim lInfoForActivatedLicense As New List(Of License)

        For Each l_LicInfo As PalFlexServerLicenseInfo In flexLicList
            Dim thisLicformation As New License(p_ProductBeingUninstalled, p_VersionBeingUninstalled, l_LicInfo)

            If thisLicformation.ReturnableOnUninstall Then
                lInfoForBorrowedLicense = thisLicformation
            ElseIf thisLicformation.DeactivatableOnUninstall Then
                lInfoForActivatedLicense.Add(thisLicformation)
            End If
        Next

        g_DebugLog.WriteText(" - Deactivatable Licenses Found = " & lInfoForActivatedLicense.Count)
        g_DebugLog.WriteText(" - Borrowed Licenses Found = " & (lInfoForBorrowedLicense IsNot Nothing))

        'If we found a borrowed license, then ask if the user wants to
        'return this borrowed license.  Note that we have to do this first,
        'before checking activated licenses, because the UI shows the first available
        'alert application window against all other windows that might be checking for licenses
        'and so we could be blocked.  If we prompt with the activated licenses first, then
        'we can miss the borrowed license...
        'And yes, it's possible to have BOTH an activated and borrowed license in effect,
        'hence we return the borrowed license BEFORE deactivating the activated license...

        If lInfoForBorrowedLicense IsNot Nothing Then
            'Ask if the user wants to return the borrowed license.
            Dim l_BorrowedLicenseQuery As String = l_StringServer.ResourceString("BorrowedLicenseQuery", lInfoForBorrowedLicense.ToString())

            If Not g_Context.DisplayAppYesNoQuery(l_BorrowedLicenseQuery, DisplayAlertsOffQueryAction.StillDisplayQuery) Then
                Throw New OperationCanceledException()
            End If
        End If

        Dim licCount As Integer = 0
        For Each activatedLic As Licensing.License In lInfoForActivatedLicense
            licCount += 1

            Dim l_ActivatedLicenseQuery As String = l_StringServer.ResourceString("ActivatedLicenseQuery", activatedLic.ToString())
            If lInfoForActivatedLicense.Count > 1 Then
                l_ActivatedLicenseQuery &= vbCrLf & vbCrLf & l_StringServer.ResourceString("LicenseCounter", licCount, lInfoForActivatedLicense.Count)
            End If

            g_DebugLog.WriteText(" - About to display prompt for Activation ID = " & activatedLic.ActivationID)
            Dim queryResult As System.Windows.Forms.DialogResult = g_Context.DisplayAppYesNoCancelQuery(l_ActivatedLicenseQuery, DisplayAlertsOffQueryAction.StillDisplayQuery)
            Select Case queryResult
                Case Windows.Forms.DialogResult.Yes
                    Dim success As DialogResult = ActWizardController.Display(New ActivationRequest(ActivationRequestType.LicenseDeactivation, activatedLic))
                    If success = DialogResult.Cancel Then
                        Throw New OperationCanceledException()
                    End If
                Case Windows.Forms.DialogResult.Cancel
                    Throw New OperationCanceledException()
                Case Else
                    Exit For
            End Select
        Next

    End Sub
End Class
