Imports System.Runtime.InteropServices
Imports Galvator.DT.Core


''' <summary>
''' Static wrappers over the PalFlex8 native library. They mirror PalCryptEx and choose the x86
''' or x64 DLL per call from the process bitness, since a DLL of the other bitness cannot be
''' loaded.
''' </summary>
Friend Class PalFlexEx

    ''' <summary>
    ''' Same layout as PalCryptEx.BorrowActionStatus up to MultipleProductsUsingLicense = 7, but
    ''' a separate type with no member for 8. A native status of 8 is kept as an unnamed value,
    ''' and its ToString in the log prints "8". The order must follow the native integers,
    ''' because the value is written ByRef.
    ''' </summary>
    Public Enum BorrowActionStatus
        None = 0

        Unknown

        BadNetorkConnection

        BorrowPeriodTooLong

        UserCannotBorrow

        SpecifiedLicenseNotOnServer

        SpecifiedLicenseNotBorrowedFromServer

        MultipleProductsUsingLicense
    End Enum

    ''' <summary>
    ''' Borrows a concurrent user license from the network server.
    ''' </summary>
    ''' <param name="p_LicenseInfo">The PactLicenseInfo object for the network license in question.</param>
    ''' <param name="p_BorrowingExpiration">A date object indicating how long the borrow should last (Make sure
    ''' the DateFormat settings are exactly what you want and the date indicates the date/time it should
    ''' expire returned from a RequestBorrowConcurrentUserNetworkLicense call and the actionStatus
    ''' is expected. If you feed in all zeroes ("0101970"), the system will assume a default borrowing
    ''' expiration period (which can be specified by the administrator in the Palfixadmin program).</param>
    ''' <param name="p_ActionStatus">Indicates what the action status is after the operation.</param>
    ''' <param name="p_StillHaveLicense">Indicates whether you still have the license if there was an error.</param>
    ''' <remarks>Use this to borrow concurrent user licenses (like licenses with DT Ultimate8 temporary
    ''' or National Security versions).  If you are connected to the server and the license is borrowed
    ''' successfully, you can use the PFX8_CheckIfCanCheckOutLicense (or a method that uses it like the
    ''' PFX8_CheckoutLicenseByProduction) to check out a license from a computer not on the network.
    ''' <para>If you are unable to borrow a concurrent user license because the user wanted to specify 
    ''' a borrowing expiration period that is too long, this function will return TopCheckoutTime (16) for
    ''' "dllRC" and BorrowPeriodTooLong (3) "for actionStatus". In this case, the "p_BorrowingExpiration" 
    ''' date object as very close to the time the server was able to borrow.</para>
    ''' <para>NOTE: If you use a date as the expiration date that exceeds the time beyond the expiration 
    ''' of the concurrent user license, you will get an error like the server is not there or the license 
    ''' was not borrowed from the server.</para></remarks>
    ''' <exception cref="PalCryptException">Thrown whenever an error occurs.</exception>
    Public Shared Sub PFX8_BorrowConcurrentUserNetworkLicense(p_LicenseInfo As PalFlexServerLicenseInfo, p_BorrowingExpiration As DateInfo,
                                                              ByRef p_ActionStatus As BorrowActionStatus, ByRef p_StillHaveLicense As Boolean)
        Dim rc As Integer
        ' Kept at 0 unless the native call writes it, so p_StillHaveLicense defaults to False.
        Dim stillHave As Integer = 0
        ' True opens the log block closed by WriteCloseIndent once the outcome is written.
        g_DebugLog.WriteText("PFX8_BorrowConcurrentUserNetworkLicense - " & p_BorrowingExpiration.ToString, True)

        If Environment.Is64BitProcess Then
            ' p_ActionStatus goes directly to the native side ByRef and comes back holding its
            ' status.
            rc = PFX8_BorrowConcurrentUserNetworkLicenseVB64(p_LicenseInfo, p_BorrowingExpiration, p_ActionStatus, stillHave)
        Else
            rc = PFX8_BorrowConcurrentUserNetworkLicenseVB86(p_LicenseInfo, p_BorrowingExpiration, p_ActionStatus, stillHave)
        End If

        ' CBool turns 0 into False and any other native value into True.
        p_StillHaveLicense = CBool(stillHave)

        ' The outcome is logged first so it survives even when the next step throws.
        g_DebugLog.WriteText("dllRC = " & rc, False)
        g_DebugLog.WriteText("actionStatus = " & p_ActionStatus.ToString, False)
        g_DebugLog.WriteText("stillHaveLicense = " & p_StillHaveLicense.ToString, False)
        g_DebugLog.WriteCloseIndent()

        ' The error is raised only after both ByRef outputs are filled, so a caught exception
        ' still leaves the status and flag readable. g_Context must be a ProductContext, or
        ' the cast or the Language read fails first.
        If rc <> 0 Then PalFlex.ThrowPalFlexException(rc, CType(g_Context, ProductContext).Language, False)
    End Sub

    ''' <summary>
    ''' The x86 and x64 declarations share one Alias and must keep identical parameters. Any
    ''' difference would make the outcome depend on process bitness.
    ''' </summary>
    Private Declare Ansi Function PFX8_BorrowConcurrentUserNetworkLicenseVB86 Lib "PalFlex8_x86.DLL" Alias "PFX8_BorrowConcurrentUserNetworkLicenseVB" (ByRef license As PalFlexServerLicenseInfo,
                                                                      ByRef borrowingExpiration As DateInfo,
                                                                      ByRef actionStatus As BorrowActionStatus, ByRef stillHaveLicense As Integer) As Integer

    Private Declare Ansi Function PFX8_BorrowConcurrentUserNetworkLicenseVB64 Lib "PalFlex8_x64.DLL" Alias "PFX8_BorrowConcurrentUserNetworkLicenseVB" (ByRef license As PalFlexServerLicenseInfo,
                                                                      ByRef borrowingExpiration As DateInfo,
                                                                      ByRef actionStatus As BorrowActionStatus, ByRef stillHaveLicense As Integer) As Integer

    ''' <summary>
    ''' Clears the local registry entry for the specified license, so that the product represented
    ''' by that license cannot be accessed.
    ''' </summary>
    ''' <param name="p_LicenseInfo">The license to clear</param>
    ''' <remarks>Many of the PalFlex methods that deal with licenses on a server automatically get the license to
    ''' use for you (or at least remove the option for you to get the license). As a developer, you need to make sure
    ''' that you set the license to use in every product. Otherwise the product will not know which license on the Galvator
    ''' server to check out.
    ''' <para>This method is similar to the PFX8_ClearLicenseToUse (which works against on a licensing specified at code-creation)
    ''' except that you work with licensing specific to your company.</para></remarks>
    Public Shared Sub PFX8_ClearLicenseToUseByLicense(p_LicenseInfo As PalFlexServerLicenseInfo)
        g_DebugLog.WriteText("PFX8_ClearLicenseToUseByLicense", False)

        ' No return code comes back from this Sub, so nothing here calls
        ' ThrowPalFlexException.
        If Environment.Is64BitProcess Then
            PFX8_ClearLicenseToUseByLicenseVB64(p_LicenseInfo)
        Else
            PFX8_ClearLicenseToUseByLicenseVB86(p_LicenseInfo)
        End If
    End Sub

    Private Declare Ansi Sub PFX8_ClearLicenseToUseByLicenseVB86 Lib "PalFlex8_x86.DLL" Alias "PFX8_ClearLicenseToUseByLicenseVB" (ByRef p_PActLicenseInfo As PalFlexServerLicenseInfo)

    Private Declare Ansi Sub PFX8_ClearLicenseToUseByLicenseVB64 Lib "PalFlex8_x64.DLL" Alias "PFX8_ClearLicenseToUseByLicenseVB" (ByRef p_PActLicenseInfo As PalFlexServerLicenseInfo)

    ''' <summary>
    ''' Return a borrowed concurrent user license to the server.
    ''' </summary>
    ''' <param name="p_LicenseInfo">The PactLicenseInfo object for the network license in question</param>
    ''' <param name="p_ActionStatus">Indicates what the action status is after the operation.</param>
    ''' <param name="p_StillHaveLicense">Indicates whether you still have the license if there was an error.</param>
    ''' <remarks>Use this to return concurrent user licenses (like licenses with PalTool Profession8 temporary
    ''' or National Security versions).</remarks>
    ''' <exception cref="PalCryptException">Thrown whenever an error occurs.</exception>
    Public Shared Sub PFX8_ReturnConcurrentUserNetworkLicense(p_LicenseInfo As PalFlexServerLicenseInfo,
                                                              ByRef p_ActionStatus As BorrowActionStatus, ByRef p_StillHaveLicense As Boolean)
        Dim rc As Integer
        ' Zero until the native side sets it, which gives False by default.
        Dim stillHave As Integer = 0
        ' Paired with the WriteCloseIndent after the result lines.
        g_DebugLog.WriteText("PFX8_ReturnConcurrentUserNetworkLicense", True)

        If Environment.Is64BitProcess Then
            rc = PFX8_ReturnConcurrentUserNetworkLicenseVB64(p_LicenseInfo, p_ActionStatus, stillHave)
        Else
            rc = PFX8_ReturnConcurrentUserNetworkLicenseVB86(p_LicenseInfo, p_ActionStatus, stillHave)
        End If

        ' A non-zero native flag means True.
        p_StillHaveLicense = CBool(stillHave)

        ' Recorded before the error check so failures keep their details in the log.
        g_DebugLog.WriteText("dllRC = " & rc, False)
        g_DebugLog.WriteText("actionStatus = " & p_ActionStatus.ToString, False)
        g_DebugLog.WriteText("stillHaveLicense = " & p_StillHaveLicense.ToString, False)
        g_DebugLog.WriteCloseIndent()

        ' The outputs are set before this throws, and g_Context must hold a ProductContext.
        If rc <> 0 Then PalFlex.ThrowPalFlexException(rc, CType(g_Context, ProductContext).Language, False)
    End Sub

    Private Declare Ansi Function PFX8_ReturnConcurrentUserNetworkLicenseVB86 Lib "PalFlex8_x86.DLL" Alias "PFX8_ReturnConcurrentUserNetworkLicenseVB" (ByRef license As PalFlexServerLicenseInfo,
                                                                      ByRef actionStatus As BorrowActionStatus, ByRef stillHaveLicense As Integer) As Integer

    Private Declare Ansi Function PFX8_ReturnConcurrentUserNetworkLicenseVB64 Lib "PalFlex8_x64.DLL" Alias "PFX8_ReturnConcurrentUserNetworkLicenseVB" (ByRef license As PalFlexServerLicenseInfo,
                                                                      ByRef actionStatus As BorrowActionStatus, ByRef stillHaveLicense As Integer) As Integer

    ''' <summary>
    ''' Use this method if you want save network connectivity information to the local registry, and then
    ''' use that information in subsequent sessions to find the server, without requesting the user to enter
    ''' it.
    ''' </summary>
    ''' <param name="p_LicenseInfo">The PactLicenseInfo object for the network license in question</param>
    ''' <param name="p_HklmHkcuOrBoth">The location in the local registry the local registry network connectivity
    ''' information (not the license) should be saved.</param>
    ''' <remarks>Many of the PalFlex methods that deal with licenses on a server automatically set the connectivity
    ''' information for you. You typically only need to use this method if you create your own licensing dialog.
    ''' <para>This method is essentially the same as PFX8_SetLicenseToUse with the exception that instead of using
    ''' a product code, you simply pass in a PactLicenseInfo object for the License.</para></remarks>
    Public Shared Sub PFX8_SetLicenseToUseByLicense(p_LicenseInfo As PalFlexServerLicenseInfo, p_HklmHkcuOrBoth As Integer)
        g_DebugLog.WriteText("PFX8_SetLicenseToUseByLicense", False)

        ' p_HklmHkcuOrBoth is not range-checked here; the native routine receives it
        ' unchanged.
        If Environment.Is64BitProcess Then
            PFX8_SetLicenseToUseByLicenseVB64(p_LicenseInfo, p_HklmHkcuOrBoth)
        Else
            PFX8_SetLicenseToUseByLicenseVB86(p_LicenseInfo, p_HklmHkcuOrBoth)
        End If
    End Sub

    Private Declare Ansi Sub PFX8_SetLicenseToUseByLicenseVB86 Lib "PalFlex8_x86.DLL" Alias "PFX8_SetLicenseToUseByLicenseVB" (ByRef license As PalFlexServerLicenseInfo, ByVal hklmHkcuOrBoth As Integer)

    Private Declare Ansi Sub PFX8_SetLicenseToUseByLicenseVB64 Lib "PalFlex8_x64.DLL" Alias "PFX8_SetLicenseToUseByLicenseVB" (ByRef license As PalFlexServerLicenseInfo, ByVal hklmHkcuOrBoth As Integer)

    ''' <summary>
    ''' Use this to get the license info for all licenses (in the specified product-suite and/or product) that
    ''' are on the network or not on the network.
    ''' </summary>
    ''' <param name="p_Product">The product whose license you want information for.</param>
    ''' <param name="p_VersionInfo">Such version information used for the minimum version to get (or ProductVersion.NotSpecified if you want
    ''' PalFlex to get the latest version)</param>
    ''' <param name="p_CheckIfCanBeCheckedOut">Provide information only on licenses that can be checked out from the network server (BadNetworkConnection, CommunicationError, NotOnNetwork)</param>
    ''' <param name="p_SuiteMatchesWhenGivenProductName">Set this to True to return all suites that have a corresponding product whose name matches the productName of the given product - set to False otherwise</param>
    ''' <param name="p_ProductMatchesWhenGivenSuiteName">Set this to True to return all suites that have a corresponding product whose name matches the productName of the given product - set to False otherwise</param>
    ''' <returns>An array of PactLicenseInfoObjects.</returns>
    ''' <remarks>The value passed into this method is not the PalAssessmentProductHandle (the value returned from PFX8_GetProductHandle), but 
    ''' a <see cref="Product"/> value set from Galvator.
    '''</remarks>
    '''<exception cref="PalCryptException">Thrown whenever an error occurs.</exception>
    Public Shared Function PFX8_GetAllLicenseInfo2(p_Product As Product, p_VersionInfo As VersionInfo,
    p_checkIfCanBeCheckedOut As Boolean, p_SuiteMatchesWhenGivenProductName As Boolean, p_ProductMatchesWhenGivenSuiteName As Boolean,
    Optional p_RequiredPermissions As ProductPermissions = 0) As PalFlexServerLicenseInfo()
        g_DebugLog.WriteText("PFX8_GetAllLicenseInfo2", False)

        If Environment.Is64BitProcess Then
            ' Flags cross as 1 or 0 Integers and the enums as their integer codes. The
            ' optional permissions default is sent as 0.
            Return PFX8_GetAllLicenseInfo2Net64(CInt(p_Product), p_VersionInfo, If(p_checkIfCanBeCheckedOut, 1, 0),
            If(p_SuiteMatchesWhenGivenProductName, 1, 0), If(p_ProductMatchesWhenGivenSuiteName, 1, 0), CInt(p_RequiredPermissions))
        Else
            Return PFX8_GetAllLicenseInfo2Net86(CInt(p_Product), p_VersionInfo, If(p_checkIfCanBeCheckedOut, 1, 0),
            If(p_SuiteMatchesWhenGivenProductName, 1, 0), If(p_ProductMatchesWhenGivenSuiteName, 1, 0), CInt(p_RequiredPermissions))
        End If
    End Function

    ''' <summary>
    ''' PreserveSig:=False treats the native result as an HRESULT. A failure becomes a .NET
    ''' exception instead of going through ThrowPalFlexException, and the last out parameter's
    ''' SafeArray is returned as the managed array.
    ''' </summary>
    <DllImport("PalFlex8_x86.dll", EntryPoint:="PFX8_GetAllLicenseInfo2Net", PreserveSig:=False)>
    Private Shared Function PFX8_GetAllLicenseInfo2Net86(p_ProductCode As Integer, ByRef p_VersionInfo As VersionInfo,
    p_CheckIfCanBeCheckedOut As Integer, p_SuiteMatchesWhenGivenProductName As Integer, p_ProductMatchesWhenGivenSuiteName As Integer,
    p_RequiredPermissions As Integer) As <MarshalAs(UnmanagedType.SafeArray)> PalFlexServerLicenseInfo()
    End Function

    ''' <summary>
    ''' EntryPoint, not the managed name, selects the export, so this must match the x86 entry.
    ''' </summary>
    <DllImport("PalFlex8_x64.dll", EntryPoint:="PFX8_GetAllLicenseInfo2Net", PreserveSig:=False)>
    Private Shared Function PFX8_GetAllLicenseInfo2Net64(p_ProductCode As Integer, ByRef p_VersionInfo As VersionInfo,
    p_CheckIfCanBeCheckedOut As Integer, p_SuiteMatchesWhenGivenProductName As Integer, p_ProductMatchesWhenGivenSuiteName As Integer,
    p_RequiredPermissions As Integer) As <MarshalAs(UnmanagedType.SafeArray)> PalFlexServerLicenseInfo()
    End Function

    ''' <summary>
    ''' Gets the license info associated with the specified authorization handle.
    ''' </summary>
    ''' <param name="p_AuthorizationHandle">The handle to a currently checked out license.</param>
    ''' <param name="p_LicenseInfo">The license associated with the specified product</param>
    ''' <remarks>This method is the same as PFX8_GetLicenseInfo except that you pass in a Handle
    ''' to a currently checked out license instead of the product code for which you want the license.
    ''' <para>An authorization handle is returned in the PFX8_CheckoutLicenseByProduct method.</para></remarks>
    ''' <exception cref="PalCryptException">Thrown when an error occurs.</exception>
    Public Shared Sub PFX8_GetLicenseInfoVB(p_AuthorizationHandle As Integer, ByRef p_LicenseInfo As PalFlexServerLicenseInfo)
        g_DebugLog.WriteText("PFX8_GetLicenseInfoVB", False)

        ' The handle is a 32-bit Integer in both builds, and the info is written back through
        ' the ByRef parameter.
        If Environment.Is64BitProcess Then
            PFX8_GetLicenseInfoVB64(p_AuthorizationHandle, p_LicenseInfo)
        Else
            PFX8_GetLicenseInfoVB86(p_AuthorizationHandle, p_LicenseInfo)
        End If
    End Sub

    Private Declare Ansi Sub PFX8_GetLicenseInfoVB86 Lib "PalFlex8_x86.DLL" Alias "PFX8_GetLicenseInfoVB" (ByVal productHandle As Integer, ByRef license As PalFlexServerLicenseInfo)

    Private Declare Ansi Sub PFX8_GetLicenseInfoVB64 Lib "PalFlex8_x64.DLL" Alias "PFX8_GetLicenseInfoVB" (ByVal productHandle As Integer, ByRef license As PalFlexServerLicenseInfo)

    ''' <summary>
    ''' Gets the license for the product (either checked into the server or not on the server) so
    ''' you can check if the license is valid.
    ''' </summary>
    ''' <param name="p_ProductName">The name of the product for which you want to get the license.</param>
    ''' <param name="p_ProductVersion">The version associated with the license to be returned</param>
    ''' <param name="p_LicenseInfo">The license associated with the specified product</param>
    ''' <remarks>This method does not take into account information stored in the registry, also known as network 
    ''' conenctivity (like the server name and port number). If you want to take this information into account, use the 
    ''' PFX8_GetLicenseToUse method instead.
    ''' <para>This method is primarily used if you want to simply get the license information (like expiration dates, etc.)
    ''' for a product that is checked into the server or not. If you want to actually check out the license, use 
    ''' PFX8_CheckoutLicenseByProduct instead.</para></remarks>
    ''' <exception cref="PalCryptException">Thrown when an error occurs.</exception><seealso cref="PFX8_GetLicenseToUse"/>
    Public Shared Sub PFX8_GetLicenseToUseVB(p_ProductName As String, p_ProductVersion As String, ByRef p_LicenseInfo As PalFlexServerLicenseInfo)
        g_DebugLog.WriteText("PFX8_GetLicenseToUseVB", False)

        ' Both strings go to the native side as ANSI in the system code page. Nothing becomes
        ' a null pointer, and characters that code page lacks do not survive unchanged.
        If Environment.Is64BitProcess Then
            PFX8_GetLicenseToUseVB64(p_ProductName, p_ProductVersion, p_LicenseInfo)
        Else
            PFX8_GetLicenseToUseVB86(p_ProductName, p_ProductVersion, p_LicenseInfo)
        End If
    End Sub

    Private Declare Ansi Sub PFX8_GetLicenseToUseVB86 Lib "PalFlex8_x86.DLL" Alias "PFX8_GetLicenseToUseVB" (ByVal productName As String, ByVal productVersion As String, ByRef license As PalFlexServerLicenseInfo)

    Private Declare Ansi Sub PFX8_GetLicenseToUseVB64 Lib "PalFlex8_x64.DLL" Alias "PFX8_GetLicenseToUseVB" (ByVal productName As String, ByVal productVersion As String, ByRef license As PalFlexServerLicenseInfo)

End Class
