Imports System.Runtime.InteropServices
Imports Galvator.DT.Core


''' <summary>
''' Static wrappers over the PalCrypt8 native library. Each public method picks the x86 or x64
''' export from Environment.Is64BitProcess, because a process can only load a native DLL of its
''' own bitness. A DLL is loaded on first call, so the one for the other bitness is never
''' loaded.
''' </summary>
Friend Class PalCryptEx

    ''' <summary>
    ''' Passed ByRef to the native borrow and return calls, so the native side writes the raw
    ''' integer into it. Members take consecutive values from 0, for example Unknown = 1,
    ''' BorrowPeriodTooLong = 3 and RequestedExpirationDatePastLicenseExpirationDate = 8.
    ''' Inserting or reordering a member shifts every later value and changes how a native
    ''' status is read.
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

        ''' <summary>
        ''' Only this enum has a member for 8. PalFlexEx.BorrowActionStatus stops at 7.
        ''' </summary>
        RequestedExpirationDatePastLicenseExpirationDate
    End Enum

    ''' <summary>
    ''' Clears the local registry entry for the specified license, so that the product represented
    ''' by that license cannot be accessed.
    ''' </summary>
    ''' <param name="p_LicenseInfo">The license to clear</param>
    ''' <remarks>Many of the PalCarrier methods that deal with licenses on a server automatically get the license to
    ''' use for you (or at least remove the option for you to get the license). As a developer, you need to make sure
    ''' that you set the license to use in every product. Otherwise the product will not know which license on the Galvator
    ''' server to check out.
    ''' <para>This method is similar to the PCT8_ClearLicenseToUse (which works against on a licensing specified at code-creation)
    ''' except that you work with licensing specific to your company.</para></remarks>
    Public Shared Sub PCT8_ClearLicenseToUseByLicense(p_LicenseInfo As PalFlexServerLicenseInfo)
        ' Unlike the borrow and return wrappers, this passes False and has no matching
        ' WriteCloseIndent.
        g_DebugLog.WriteText("PCT8_ClearLicenseToUseByLicense", False)

        ' The native routine is a Sub with no return code, so this wrapper has nothing to
        ' check and never calls ThrowPalCryptException.
        If Environment.Is64BitProcess Then
            PCT8_ClearLicenseToUseByLicenseVB64(p_LicenseInfo)
        Else
            PCT8_ClearLicenseToUseByLicenseVB86(p_LicenseInfo)
        End If
    End Sub

    ''' <summary>
    ''' The x86 and x64 declarations must keep the same Alias and parameter list. If one drifts,
    ''' the behaviour depends on which bitness the process runs in.
    ''' </summary>
    Private Declare Ansi Sub PCT8_ClearLicenseToUseByLicenseVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_ClearLicenseToUseByLicenseVB" (ByRef p_PActLicenseInfo As PalFlexServerLicenseInfo)

    Private Declare Ansi Sub PCT8_ClearLicenseToUseByLicenseVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_ClearLicenseToUseByLicenseVB" (ByRef p_PActLicenseInfo As PalFlexServerLicenseInfo)

    ''' <summary>
    ''' Use this method if you want save network connectivity information to the local registry, and then
    ''' use that information in subsequent sessions to find the server, without requesting the user to enter
    ''' it.
    ''' </summary>
    ''' <param name="p_LicenseInfo">The PactLicenseInfo object for the network license in question</param>
    ''' <param name="p_HklmHkcuOrBoth">The location in the local registry the local registry network connectivity
    ''' information (not the license) should be saved.</param>
    ''' <remarks>Many of the PalCarrier methods that deal with licenses on a server automatically set the connectivity
    ''' information for you. You typically only need to use this method if you create your own licensing dialog.
    ''' <para>This method is essentially the same as PCT8_SetLicenseToUse with the exception that instead of using
    ''' a product code, you simply pass in a PactLicenseInfo object for the License.</para></remarks>
    Public Shared Sub PCT8_SetLicenseToUseByLicense(p_LicenseInfo As PalFlexServerLicenseInfo, p_HklmHkcuOrBoth As Integer)
        g_DebugLog.WriteText("PCT8_SetLicenseToUseByLicense", False)

        ' p_HklmHkcuOrBoth is handed to the native routine as is; nothing here checks its
        ' range.
        If Environment.Is64BitProcess Then
            PCT8_SetLicenseToUseByLicenseVB64(p_LicenseInfo, p_HklmHkcuOrBoth)
        Else
            PCT8_SetLicenseToUseByLicenseVB86(p_LicenseInfo, p_HklmHkcuOrBoth)
        End If
    End Sub

    ''' <summary>
    ''' Declare Ansi. The license info goes by reference and the registry selector goes by value
    ''' as a 32-bit Integer.
    ''' </summary>
    Private Declare Ansi Sub PCT8_SetLicenseToUseByLicenseVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_SetLicenseToUseByLicenseVB" (ByRef license As PalFlexServerLicenseInfo, ByVal hklmHkcuOrBoth As Integer)

    Private Declare Ansi Sub PCT8_SetLicenseToUseByLicenseVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_SetLicenseToUseByLicenseVB" (ByRef license As PalFlexServerLicenseInfo, ByVal hklmHkcuOrBoth As Integer)

    ''' <summary>
    ''' Use this to get the license info for all licenses (in the specified product-suite and/or product) that
    ''' are on the network or not on the network.
    ''' </summary>
    ''' <param name="p_Product">The product whose license you want information for.</param>
    ''' <param name="p_VersionInfo">Such version information used for the minimum version to get (or ProductVersion.NotSpecified if you want
    ''' PalCrypt to get the latest version)</param>
    ''' <param name="p_CheckIfCanBeCheckedOut">Provide information only on licenses that can be checked out from the network server (BadNetworkConnection, CommunicationError, NotOnNetwork)</param>
    ''' <param name="p_SuiteMatchesWhenGivenProductName">Set this to True to return all suites that have a corresponding product whose name matches the productName of the given product - set to False otherwise</param>
    ''' <param name="p_ProductMatchesWhenGivenSuiteName">Set this to True to return all suites that have a corresponding product whose name matches the productName of the given product - set to False otherwise</param>
    ''' <returns>An array of PactLicenseInfoObjects.</returns>
    ''' <remarks>The value passed into this method is not the PalCarrierProductHandle (the value returned from PCT8_GetProductHandle), but 
    ''' a <see cref="Product"/> value set from Galvator.
    '''</remarks>
    '''<exception cref="PalCryptException">Thrown whenever an error occurs.</exception>
    Public Shared Function PCT8_GetAllLicenseInfo2(p_Product As Product, p_VersionInfo As VersionInfo,
    p_checkIfCanBeCheckedOut As Boolean, p_SuiteMatchesWhenGivenProductName As Boolean, p_ProductMatchesWhenGivenSuiteName As Boolean,
    Optional p_RequiredPermissions As ProductPermissions = 0) As PalFlexServerLicenseInfo()
        g_DebugLog.WriteText("PCT8_GetAllLicenseInfo2", False)

        ' Boolean flags reach the native side as 1 or 0, and enums as their integer codes. For
        ' example, True, False, True becomes 1, 0, 1. The default p_RequiredPermissions
        ' arrives as 0.
        If Environment.Is64BitProcess Then
            Return PCT8_GetAllLicenseInfo2Net64(CInt(p_Product), p_VersionInfo, If(p_checkIfCanBeCheckedOut, 1, 0),
            If(p_SuiteMatchesWhenGivenProductName, 1, 0), If(p_ProductMatchesWhenGivenSuiteName, 1, 0), CInt(p_RequiredPermissions))
        Else
            Return PCT8_GetAllLicenseInfo2Net86(CInt(p_Product), p_VersionInfo, If(p_checkIfCanBeCheckedOut, 1, 0),
            If(p_SuiteMatchesWhenGivenProductName, 1, 0), If(p_ProductMatchesWhenGivenSuiteName, 1, 0), CInt(p_RequiredPermissions))
        End If
    End Function

    ''' <summary>
    ''' PreserveSig:=False makes the runtime treat the native return value as an HRESULT. A
    ''' failure HRESULT surfaces here as a .NET exception rather than through
    ''' ThrowPalCryptException. The SafeArray the native code writes to its last out parameter
    ''' becomes the returned managed array.
    ''' </summary>
    <DllImport("PalCrypt8_x86.dll", EntryPoint:="PCT8_GetAllLicenseInfo2Net", PreserveSig:=False)>
    Private Shared Function PCT8_GetAllLicenseInfo2Net86(p_ProductCode As Integer, ByRef p_VersionInfo As VersionInfo,
    p_CheckIfCanBeCheckedOut As Integer, p_SuiteMatchesWhenGivenProductName As Integer, p_ProductMatchesWhenGivenSuiteName As Integer,
    p_RequiredPermissions As Integer) As <MarshalAs(UnmanagedType.SafeArray)> PalFlexServerLicenseInfo()
    End Function

    ''' <summary>
    ''' The export is chosen by EntryPoint, not by the managed name, so this entry must stay in
    ''' step with the x86 one above.
    ''' </summary>
    <DllImport("PalCrypt8_x64.dll", EntryPoint:="PCT8_GetAllLicenseInfo2Net", PreserveSig:=False)>
    Private Shared Function PCT8_GetAllLicenseInfo2Net64(p_ProductCode As Integer, ByRef p_VersionInfo As VersionInfo,
    p_CheckIfCanBeCheckedOut As Integer, p_SuiteMatchesWhenGivenProductName As Integer, p_ProductMatchesWhenGivenSuiteName As Integer,
    p_RequiredPermissions As Integer) As <MarshalAs(UnmanagedType.SafeArray)> PalFlexServerLicenseInfo()
    End Function

    ''' <summary>
    ''' Gets the license info associated with the specified authorization handle.
    ''' </summary>
    ''' <param name="p_AuthorizationHandle">The handle to a currently checked out license.</param>
    ''' <param name="p_LicenseInfo">The license associated with the specified product</param>
    ''' <remarks>This method is the same as PCT8_GetLicenseInfo except that you pass in a Handle
    ''' to a currently checked out license instead of the product code for which you want the license.
    ''' <para>An authorization handle is returned in the PCT8_CheckoutLicenseByProduct method.</para></remarks>
    ''' <exception cref="PalCryptException">Thrown when an error occurs.</exception>
    Public Shared Sub PCT8_GetLicenseInfoVB(p_AuthorizationHandle As Integer, ByRef p_LicenseInfo As PalFlexServerLicenseInfo)
        g_DebugLog.WriteText("PCT8_GetLicenseInfoVB", False)

        ' p_LicenseInfo is ByRef all the way through, so the native data lands in the caller's
        ' variable.
        If Environment.Is64BitProcess Then
            PCT8_GetLicenseInfoVB64(p_AuthorizationHandle, p_LicenseInfo)
        Else
            PCT8_GetLicenseInfoVB86(p_AuthorizationHandle, p_LicenseInfo)
        End If
    End Sub

    ''' <summary>
    ''' The handle crosses as a 32-bit Integer in both the x86 and x64 builds.
    ''' </summary>
    Private Declare Ansi Sub PCT8_GetLicenseInfoVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_GetLicenseInfoVB" (ByVal productHandle As Integer, ByRef license As PalFlexServerLicenseInfo)

    Private Declare Ansi Sub PCT8_GetLicenseInfoVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_GetLicenseInfoVB" (ByVal productHandle As Integer, ByRef license As PalFlexServerLicenseInfo)

    ''' <summary>
    ''' Fills p_LicenseInfo from the native routine, given a product name and a license key.
    ''' Both strings are converted to ANSI for the call.
    ''' </summary>
    Public Shared Sub PCT8_GetLicenseInfo2VB(p_ProductName As String, p_LicenseKey As String, ByRef p_LicenseInfo As PalFlexServerLicenseInfo)
        g_DebugLog.WriteText("PCT8_GetLicenseInfo2VB", False)

        If Environment.Is64BitProcess Then
            PCT8_GetLicenseInfo2VB64(p_ProductName, p_LicenseKey, p_LicenseInfo)
        Else
            PCT8_GetLicenseInfo2VB86(p_ProductName, p_LicenseKey, p_LicenseInfo)
        End If
    End Sub

    ''' <summary>
    ''' In an Ansi Declare, a ByVal String is passed as a null-terminated string in the system
    ''' ANSI code page, and Nothing is passed as a null pointer. Characters that code page lacks
    ''' do not arrive unchanged.
    ''' </summary>
    Private Declare Ansi Sub PCT8_GetLicenseInfo2VB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_GetLicenseInfo2VB" (ByVal productName As String, ByVal licenseKey As String, ByRef license As PalFlexServerLicenseInfo)

    Private Declare Ansi Sub PCT8_GetLicenseInfo2VB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_GetLicenseInfo2VB" (ByVal productName As String, ByVal licenseKey As String, ByRef license As PalFlexServerLicenseInfo)

    ''' <summary>
    ''' Gets the license for the product (either checked into the server or not on the server) so
    ''' you can check if the license is valid.
    ''' </summary>
    ''' <param name="p_ProductName">The name of the product for which you want to get the license.</param>
    ''' <param name="p_ProductVersion">The version associated with the license to be returned</param>
    ''' <param name="p_LicenseInfo">The license associated with the specified product</param>
    ''' <remarks>This method does not take into account information stored in the registry, also known as network 
    ''' conenctivity (like the server name and port number). If you want to take this information into account, use the 
    ''' PCT8_GetLicenseToUse method instead.
    ''' <para>This method is primarily used if you want to simply get the license information (like expiration dates, etc.)
    ''' for a product that is checked into the server or not. If you want to actually the license, use 
    ''' PCT8_CheckoutLicenseByProduct instead.</para></remarks>
    ''' <exception cref="PalCryptException">Thrown when an error occurs.</exception><seealso cref="PCT8_GetLicenseToUse"/>
    Public Shared Sub PCT8_GetLicenseToUseVB(p_ProductName As String, p_ProductVersion As String, ByRef p_LicenseInfo As PalFlexServerLicenseInfo)
        g_DebugLog.WriteText("PCT8_GetLicenseToUseVB", False)

        ' p_ProductName and p_ProductVersion cross as ANSI strings, and the result is written
        ' back through the ByRef p_LicenseInfo.
        If Environment.Is64BitProcess Then
            PCT8_GetLicenseToUseVB64(p_ProductName, p_ProductVersion, p_LicenseInfo)
        Else
            PCT8_GetLicenseToUseVB86(p_ProductName, p_ProductVersion, p_LicenseInfo)
        End If
    End Sub

    Private Declare Ansi Sub PCT8_GetLicenseToUseVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_GetLicenseToUseVB" (ByVal productName As String, ByVal productVersion As String, ByRef license As PalFlexServerLicenseInfo)

    Private Declare Ansi Sub PCT8_GetLicenseToUseVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_GetLicenseToUseVB" (ByVal productName As String, ByVal productVersion As String, ByRef license As PalFlexServerLicenseInfo)

    ''' <summary>
    ''' Borrows a concurrent user license from the network server.
    ''' </summary>
    ''' <param name="p_LicenseInfo">The PactLicenseInfo object for the network license in question.</param>
    ''' <param name="p_BorrowingExpiration">A date object indicating how long the borrow should last (Make sure
    ''' the DateFormat settings are exactly what you want and the date indicates the date/time it should
    ''' expire returned from a RequestBorrowConcurrentUserNetworkLicense call and the actionStatus
    ''' is expected. If you feed in all zeroes ("0101970"), the system will assume a default borrowing
    ''' expiration period (which can be specified by the administrator in the Paladmin program).</param>
    ''' <param name="p_ActionStatus">Indicates what the action status is after the operation.</param>
    ''' <param name="p_StillHaveLicense">Indicates whether you still have the license if there was an error.</param>
    ''' <remarks>Use this to borrow concurrent user licenses (like licenses with PalTool Ultimate8 temporary
    ''' or National Security versions).  If you are connected to the server and the license is borrowed
    ''' successfully, you can use the PCT8_CheckIfCanCheckOutLicense (or a method that uses it like the
    ''' PCT8_CheckoutLicenseByProduction) to check out a license from a computer not on the network.
    ''' <para>If you are unable to borrow a concurrent user license because the user wanted to specify 
    ''' a borrowing expiration period that is too long, this function will return TopCheckoutTime (16) for
    ''' "dllRC" and BorrowPeriodTooLong (3) "for actionStatus". In this case, the "p_BorrowingExpiration" 
    ''' date object as very close to the time the server was able to borrow.</para>
    ''' <para>NOTE: If you use a date as the expiration date that exceeds the time beyond the expiration 
    ''' of the concurrent user license, you will get an error like the server is not there or the license 
    ''' was not borrowed from the server.</para></remarks>
    ''' <exception cref="PalCryptException">Thrown whenever an error occurs.</exception>
    Public Shared Sub PCT8_BorrowConcurrentUserNetworkLicense(p_LicenseInfo As PalFlexServerLicenseInfo, p_BorrowingExpiration As DateInfo,
                                                              ByRef p_ActionStatus As BorrowActionStatus, ByRef p_StillHaveLicense As Boolean)
        ' This is the native return code. 0 is success; any other value is raised only after
        ' the results are logged.
        Dim rc As Integer
        ' Starts at 0 so that p_StillHaveLicense comes out False if the native call leaves it
        ' untouched.
        Dim stillHave As Integer = 0
        ' True pairs with the WriteCloseIndent below. The dllRC, actionStatus and
        ' stillHaveLicense lines are written between them.
        g_DebugLog.WriteText("PCT8_BorrowConcurrentUserNetworkLicense - " & p_BorrowingExpiration.ToString, True)

        ' p_ActionStatus is passed straight through ByRef, so the native status goes directly
        ' into the caller's variable.
        If Environment.Is64BitProcess Then
            rc = PCT8_BorrowConcurrentUserNetworkLicenseVB64(p_LicenseInfo, p_BorrowingExpiration, p_ActionStatus, stillHave)
        Else
            rc = PCT8_BorrowConcurrentUserNetworkLicenseVB86(p_LicenseInfo, p_BorrowingExpiration, p_ActionStatus, stillHave)
        End If

        ' The native side reports an int flag. CBool maps 0 to False and any non-zero value,
        ' such as 1 or -1, to True.
        p_StillHaveLicense = CBool(stillHave)

        ' Logging happens before the error check, so rc, the status and the flag are recorded
        ' even when the call fails.
        g_DebugLog.WriteText("dllRC = " & rc, False)
        g_DebugLog.WriteText("actionStatus = " & p_ActionStatus.ToString, False)
        g_DebugLog.WriteText("stillHaveLicense = " & p_StillHaveLicense.ToString, False)
        g_DebugLog.WriteCloseIndent()

        ' Raised last, after both ByRef outputs are set, so a caller that catches the
        ' exception can still read the status and flag. g_Context must hold a ProductContext.
        ' Otherwise the cast or the Language read throws before PalCryptException is raised.
        If rc <> 0 Then PalCrypt.ThrowPalCryptException(rc, CType(g_Context, ProductContext).Language, False)
    End Sub

    ''' <summary>
    ''' The native routine writes actionStatus and stillHaveLicense through these references.
    ''' The enum is marshaled as its underlying Integer.
    ''' </summary>
    Private Declare Ansi Function PCT8_BorrowConcurrentUserNetworkLicenseVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_BorrowConcurrentUserNetworkLicenseVB" (ByRef license As PalFlexServerLicenseInfo,
                                                                      ByRef borrowingExpiration As DateInfo,
                                                                      ByRef actionStatus As BorrowActionStatus, ByRef stillHaveLicense As Integer) As Integer

    Private Declare Ansi Function PCT8_BorrowConcurrentUserNetworkLicenseVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_BorrowConcurrentUserNetworkLicenseVB" (ByRef license As PalFlexServerLicenseInfo,
                                                                      ByRef borrowingExpiration As DateInfo,
                                                                      ByRef actionStatus As BorrowActionStatus, ByRef stillHaveLicense As Integer) As Integer

    ''' <summary>
    ''' Return a borrowed concurrent user license to the server.
    ''' </summary>
    ''' <param name="p_LicenseInfo">The PactLicenseInfo object for the network license in question</param>
    ''' <param name="p_ActionStatus">Indicates what the action status is after the operation.</param>
    ''' <param name="p_StillHaveLicense">Indicates whether you still have the license if there was an error.</param>
    ''' <remarks>Use this to return concurrent user licenses (like licenses with PalTool Profession8 temporary
    ''' or National Security versions).</remarks>
    ''' <exception cref="PalCryptException">Thrown whenever an error occurs.</exception>
    Public Shared Sub PCT8_ReturnConcurrentUserNetworkLicense(p_LicenseInfo As PalFlexServerLicenseInfo,
                                                              ByRef p_ActionStatus As BorrowActionStatus, ByRef p_StillHaveLicense As Boolean)
        Dim rc As Integer
        ' Starts at 0, so a flag the native call never sets reads back as False.
        Dim stillHave As Integer = 0
        ' Opens the log block that WriteCloseIndent closes after the results.
        g_DebugLog.WriteText("PCT8_ReturnConcurrentUserNetworkLicense", True)

        If Environment.Is64BitProcess Then
            rc = PCT8_ReturnConcurrentUserNetworkLicenseVB64(p_LicenseInfo, p_ActionStatus, stillHave)
        Else
            rc = PCT8_ReturnConcurrentUserNetworkLicenseVB86(p_LicenseInfo, p_ActionStatus, stillHave)
        End If

        ' Any non-zero native flag becomes True.
        p_StillHaveLicense = CBool(stillHave)

        ' Written before the check below, so a failed return is still logged with its code and
        ' status.
        g_DebugLog.WriteText("dllRC = " & rc, False)
        g_DebugLog.WriteText("actionStatus = " & p_ActionStatus.ToString, False)
        g_DebugLog.WriteText("stillHaveLicense = " & p_StillHaveLicense.ToString, False)
        g_DebugLog.WriteCloseIndent()

        ' The outputs are already assigned when this throws. It needs g_Context to be a
        ' ProductContext.
        If rc <> 0 Then PalCrypt.ThrowPalCryptException(rc, CType(g_Context, ProductContext).Language, False)
    End Sub

    Private Declare Ansi Function PCT8_ReturnConcurrentUserNetworkLicenseVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_ReturnConcurrentUserNetworkLicenseVB" (ByRef license As PalFlexServerLicenseInfo,
                                                                      ByRef actionStatus As BorrowActionStatus, ByRef stillHaveLicense As Integer) As Integer

    Private Declare Ansi Function PCT8_ReturnConcurrentUserNetworkLicenseVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_ReturnConcurrentUserNetworkLicenseVB" (ByRef license As PalFlexServerLicenseInfo,
                                                                      ByRef actionStatus As BorrowActionStatus, ByRef stillHaveLicense As Integer) As Integer

End Class
