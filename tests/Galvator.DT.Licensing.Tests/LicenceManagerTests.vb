' The licence manager as an add-in reaches it after its checkout is refused, and the dialogs
' it opens. The licence libraries are the refusing stand-ins.
Public Class LicenceManagerTests

    ''' <summary>
    ''' Both licence libraries are loaded and must refuse the checkout, each with its own inner
    ''' message. They are freed in Finally so a failed assertion does not leave them loaded for
    ''' later tests. Only then is the manager opened; with no licence it offers purchase, activation
    ''' of an existing licence and selection.
    ''' </summary>
    <Fact>
    Public Sub RefusedCheckoutLeavesTheManagerShowingNoLicence()
        Dim l_Context As New TestContext()
        Dim l_Permissions As ProductPermissions = PackFeatureUtil.GetPermissionFlagsThatIncludeAddin(l_Context.Product)
        PalFlex.InitializeLibrary(l_Context)
        PalCrypt.InitializeLibrary(l_Context.Language)
        Try
            Dim l_Cryptlex = Assert.Throws(Of PalLicenseCheckoutException)(Function() PalCrypt.PCT8_CheckOutProduct2(IntPtr.Zero, l_Context.ProductName, l_Context.Version.VersionString, l_Permissions, l_Context.Language))
            Assert.Equal("PalCryptlexLicenseToUseIsNotCryptlexLicense", l_Cryptlex.InnerException.Message)
            Dim l_FlexNet = Assert.Throws(Of PalLicenseCheckoutException)(Function() PalFlex.PFX8_CheckOutProduct2(IntPtr.Zero, l_Context.ProductName, l_Context.Version.VersionString, l_Permissions, l_Context.Language))
            Assert.Equal("PalFLEXnetNoAvailableLicense", l_FlexNet.InnerException.Message)
        Finally
            PalCrypt.FreeLibrary()
            PalFlex.FreeLibrary()
        End Try

        Dim l_Offered As ClientLicenseAction() = Nothing
        Dim l_Status As LicenseDialogReturnStatus
        ' The step runs once the manager is topmost: it records the visible action buttons in
        ' button order and closes the dialog, which lets Display return.
        Using New UiScript(UiScript.On(Of LicenseDisplayDialog)(Sub(f)
                                       l_Offered = OfferedActions(f).ToArray()
                                       f.Close()
                                   End Sub))
            l_Status = LicenseDisplayDialogController.Display(l_Context, IntPtr.Zero)
        End Using
        Assert.Equal({ClientLicenseAction.Purchase, ClientLicenseAction.ActivateExistingLicense, ClientLicenseAction.SelectLicense}, l_Offered)
        Assert.Equal(LicenseDialogReturnStatus.LicenseUnchanged, l_Status)
    End Sub

    <Fact>
    Public Sub ActivationWizardFromTheManagerActivatesNothing()
        Dim l_Status As LicenseDialogReturnStatus
        Dim l_WizardOpened As Boolean
        ' Clicks Activate Existing Licence, types an activation ID and presses OK, which must
        ' raise exactly one message box (read and closed by the script) before Cancel leaves the
        ' wizard. The third step closes the manager once it is back on top.
        Using l_Script As New UiScript(UiScript.On(Of LicenseDisplayDialog)(Sub(f) ClickAction(f, ClientLicenseAction.ActivateExistingLicense)),
                                       UiScript.On(Of ActWizardIDDialog)(Sub(f)
                                                                             l_WizardOpened = True
                                                                             Find(Of DevExpress.XtraEditors.TextEdit)(f, "PalTextActivationID").Text = "ABCDEF-123456-ABCDEF-123456-ABCDEF-123456"
                                                                             Click(f, "DXButtonOK")
                                                                             Click(f, "DXButtonCancel")
                                                                         End Sub),
                                       UiScript.On(Of LicenseDisplayDialog)(Sub(f) f.Close()))
            l_Status = LicenseDisplayDialogController.Display(New TestContext(), IntPtr.Zero)
            Assert.True(l_WizardOpened)
            Assert.Single(l_Script.Messages)
        End Using
        Assert.Equal(LicenseDialogReturnStatus.LicenseUnchanged, l_Status)
    End Sub

    <Fact>
    Public Sub SelectLicenceFromTheManagerFindsNothingToSelect()
        Dim l_Status As LicenseDialogReturnStatus
        ' With nothing to select, Select Licence returns straight to the manager. The second step
        ' closes it, and the status stays unchanged.
        Using l_Script As New UiScript(UiScript.On(Of LicenseDisplayDialog)(Sub(f) ClickAction(f, ClientLicenseAction.SelectLicense)),
                                       UiScript.On(Of LicenseDisplayDialog)(Sub(f) f.Close()))
            l_Status = LicenseDisplayDialogController.Display(New TestContext(), IntPtr.Zero)
        End Using
        Assert.Equal(LicenseDialogReturnStatus.LicenseUnchanged, l_Status)
    End Sub

    <Fact>
    Public Sub BorrowingANetworkLicenceIsRefused()
        ' The borrow dialog needs the client library loaded. OK on a concurrent network licence
        ' must raise at least one message box, after which Cancel gives the Cancel result.
        ' Library.Free runs in Finally so a failure leaves no library loaded.
        Dim l_Context As New TestContext()
        Library.Initialize(LibraryMode.ClientSoftware, l_Context.Language, IntPtr.Zero)
        Try
            Dim l_Result As BorrowDialog.BorrowResult
            Using l_Script As New UiScript(UiScript.On(Of BorrowDialog)(Sub(f)
                                                                            Click(f, "DXButtonOK")
                                                                            Click(f, "DXButtonCancel")
                                                                        End Sub))
                l_Result = BorrowDialog.DisplayDialog(Nothing, New License(LicenseInfo(LicenseSource.ConcurrentNetwork)))
                Assert.NotEmpty(l_Script.Messages)
            End Using
            Assert.Equal(BorrowDialog.BorrowResult.Cancel, l_Result)
        Finally
            Library.Free()
        End Try
    End Sub

    <Fact>
    Public Sub ServerManagerRefusesToStartWithoutTheServerLibrary()
        Dim l_Context As New TestContext()
        ' Points the network server's program directory at the test folder so the server manager
        ' looks there. A UiScript with no steps only reads message boxes, and the one message must
        ' mention 32-bit.
        Microsoft.Win32.Registry.SetValue(RegistryUtil.GalvatorRootKey(RegistryBranch.LocalMachine) & "\NetServer", "Program Directory", AppDomain.CurrentDomain.BaseDirectory)
        Using l_Script As New UiScript()
            Library.StartServerManager()
            Assert.Contains("32-bit", Assert.Single(l_Script.Messages))
        End Using
    End Sub

    <Fact>
    Public Sub ManageLicenseReturnsTheManagersCloseCodeForARefusedLicence()
        Dim l_Version As New VersionInfo With {.MajorVersion = 8, .MinorVersion = 6}
        ' A record refused for lack of a licence for the product opens the same manager as a
        ' refused checkout, with the same three actions. ManageLicense returns NormalClose as an
        ' integer once the dialog is closed.
        Dim l_Info As PalFlexServerLicenseInfo = LicenseInfo(LicenseSource.Invalid, FailureReason.NoLicenseForProduct)
        Dim l_Alternative As New PalFlexServerLicenseInfo
        Dim l_Offered As ClientLicenseAction() = Nothing
        Dim l_Code As Integer
        Using New UiScript(UiScript.On(Of LicenseDisplayDialog)(Sub(f)
                                       l_Offered = OfferedActions(f).ToArray()
                                       f.Close()
                                   End Sub))
            l_Code = New LicenseManagement().ManageLicense(Language.English, 0, Product.Risk, l_Version, l_Info, l_Alternative)
        End Using
        Assert.Equal({ClientLicenseAction.Purchase, ClientLicenseAction.ActivateExistingLicense, ClientLicenseAction.SelectLicense}, l_Offered)
        Assert.Equal(CInt(ActivationDialogCloseMode.NormalClose), l_Code)
    End Sub

End Class
