Imports System.Reflection

' The rules the licence manager rests on: how a refused checkout is read, and which actions
' each licence state offers.
Public Class LicenceRuleTests

    ''' <summary>
    ''' Calls the controller's private shared GetLicenseInfoFailure by reflection. The record passed
    ''' as the third argument is read back from the argument array after the call, so the test sees
    ''' whatever the method left there. It starts as trusted storage that can be checked out, so
    ''' every change comes from the failure.
    ''' </summary>
    Private Shared Function ReadFailure(p_Failure As Exception) As PalFlexServerLicenseInfo
        Dim l_Args As Object() = {New TestContext(), p_Failure, New PalFlexServerLicenseInfo With {.Source = LicenseSource.TrustedStorage, .CanBeCheckedOut = True}}
        GetType(LicenseDisplayDialogController).GetMethod("GetLicenseInfoFailure", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, l_Args)
        Return CType(l_Args(2), PalFlexServerLicenseInfo)
    End Function

    ''' <summary>
    ''' Each known refusal name, given as the inner exception's message, maps to one failure reason;
    ''' for example, a bad date and an expired licence both read as NoLicenseFound. Whatever the
    ''' reason, the source becomes Invalid and the record can no longer be checked out.
    ''' </summary>
    <Theory>
    <InlineData("BadDate", CInt(FailureReason.NoLicenseFound))>
    <InlineData("LicenseExpired", CInt(FailureReason.NoLicenseFound))>
    <InlineData("AllLicensesInUse", CInt(FailureReason.AllConcurrentLicensesInUse))>
    <InlineData("LicenseServerNotResponding", CInt(FailureReason.CantReachNetworkServer))>
    <InlineData("NoAvailableLicense", CInt(FailureReason.InvalidLicense))>
    <InlineData("ExpiredMaintenance", CInt(FailureReason.MaintenanceExpired))>
    <InlineData("VirtualMachineException", CInt(FailureReason.VMNotAllowed))>
    <InlineData("ObsoleteLicenseReturned", CInt(FailureReason.LicenseObsolete))>
    Public Sub RefusalNamesMapToTheirFailureReasonAndNothingCanBeCheckedOut(p_Name As String, p_Reason As Integer)
        Dim l_Info = ReadFailure(New PalLicenseCheckoutException("refused", New PalException(p_Name)))
        Assert.Equal(p_Reason, l_Info.FailureReason)
        Assert.Equal(CInt(LicenseSource.Invalid), l_Info.Source)
        Assert.False(l_Info.CanBeCheckedOut)
    End Sub

    ''' <summary>
    ''' A name with no mapping gives Unknown and keeps the outer exception's message as extra info.
    ''' A missing exception (Nothing) also gives Unknown and still makes the record invalid.
    ''' </summary>
    <Fact>
    Public Sub UnknownRefusalKeepsItsMessageAndNoFailureIsUnknown()
        Dim l_Info = ReadFailure(New PalLicenseCheckoutException("The server said no.", New PalException("SomethingNew")))
        Assert.Equal(CInt(FailureReason.Unknown), l_Info.FailureReason)
        Assert.Equal("The server said no.", l_Info.FailureReasonExtraInfo)
        l_Info = ReadFailure(Nothing)
        Assert.Equal(CInt(FailureReason.Unknown), l_Info.FailureReason)
        Assert.Equal(CInt(LicenseSource.Invalid), l_Info.Source)
        Assert.False(l_Info.CanBeCheckedOut)
    End Sub

    ''' <summary>
    ''' Opens the manager over a licence built from the record with the client library loaded,
    ''' records the visible actions in button order, and expects Display to report a normal close.
    ''' The library is freed even when an assertion fails.
    ''' </summary>
    Private Shared Function Offered(p_Info As PalFlexServerLicenseInfo) As ClientLicenseAction()
        Dim l_Context As New TestContext()
        Dim l_Offered As ClientLicenseAction() = Nothing
        Library.Initialize(LibraryMode.ClientSoftware, l_Context.Language, IntPtr.Zero)
        Try
            Using New UiScript(UiScript.On(Of LicenseDisplayDialog)(Sub(f)
                                                                        l_Offered = OfferedActions(f).ToArray()
                                                                        f.Close()
                                                                    End Sub))
                Dim l_Version As New VersionInfo With {.MajorVersion = 8, .MinorVersion = 6}
                Assert.Equal(ActivationDialogCloseMode.NormalClose, LicenseDisplayDialogController.Display(New License(Product.Risk, l_Version, p_Info), l_Context))
            End Using
        Finally
            Library.Free()
        End Try
        Return l_Offered
    End Function

    ''' <summary>
    ''' A working activated paid licence offers Deactivate. A broken subscription replaces
    ''' Deactivate with Repair and puts Renew in front.
    ''' </summary>
    <Fact>
    Public Sub ActivatedLicenceOffersRenewOnlyForSubscriptionsAndRepairInsteadOfDeactivateWhenBroken()
        Dim l_Info = LicenseInfo(LicenseSource.TrustedStorage, p_Status:=ActivationStatus.Galvator)
        Assert.Equal({ClientLicenseAction.Deactivate, ClientLicenseAction.SelectLicense, ClientLicenseAction.ActivateNewLicense}, Offered(l_Info))
        l_Info = LicenseInfo(LicenseSource.TrustedStorage, p_Status:=ActivationStatus.Galvator, p_Type:=ProductLicenseType.Subscription)
        l_Info.IsBroken = True
        Assert.Equal({ClientLicenseAction.Renew, ClientLicenseAction.Repair, ClientLicenseAction.SelectLicense, ClientLicenseAction.ActivateNewLicense}, Offered(l_Info))
    End Sub

    ''' <summary>
    ''' Borrow is offered only on a network licence without a failure. Once the licence is borrowed,
    ''' Return replaces Borrow, but an expired borrowed licence offers neither.
    ''' </summary>
    <Fact>
    Public Sub NetworkLicenceOffersBorrowOnlyWithoutFailureAndReturnOnlyWhileNotExpired()
        Assert.Equal({ClientLicenseAction.BorrowCheckOut, ClientLicenseAction.SelectLicense, ClientLicenseAction.ActivateNewLicense}, Offered(LicenseInfo(LicenseSource.ConcurrentNetwork)))
        Assert.Equal({ClientLicenseAction.SelectLicense, ClientLicenseAction.ActivateNewLicense}, Offered(LicenseInfo(LicenseSource.ConcurrentNetwork, FailureReason.CantReachNetworkServer)))
        Assert.Equal({ClientLicenseAction.BorrowReturn, ClientLicenseAction.SelectLicense, ClientLicenseAction.ActivateNewLicense}, Offered(LicenseInfo(LicenseSource.ConcurrentNetwork, p_Status:=ActivationStatus.Borrowed)))
        Assert.Equal({ClientLicenseAction.SelectLicense, ClientLicenseAction.ActivateNewLicense}, Offered(LicenseInfo(LicenseSource.ConcurrentNetwork, FailureReason.LicenseExpired, ActivationStatus.Borrowed)))
    End Sub

    ''' <summary>
    ''' A beta licence ignores its activation status and gets the same three actions as having no
    ''' licence at all.
    ''' </summary>
    <Fact>
    Public Sub BetaLicenceWinsOverActivationAndOffersNoLicenceChangeButPurchase()
        Assert.Equal({ClientLicenseAction.Purchase, ClientLicenseAction.ActivateExistingLicense, ClientLicenseAction.SelectLicense},
                     Offered(LicenseInfo(LicenseSource.TrustedStorage, p_Status:=ActivationStatus.Galvator, p_Type:=ProductLicenseType.Beta)))
    End Sub

End Class
