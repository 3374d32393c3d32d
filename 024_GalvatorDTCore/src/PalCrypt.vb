' Wraps a native licensing library that ships as two DLLs, one per process bitness, behind shared
' methods that pick the 32-bit or 64-bit export at each call from Environment.Is64BitProcess.
' InitializeLibrary preloads the matching DLL from the system directory and counts
' initializations, and FreeLibrary releases the native side only when that count returns to zero,
' so the other calls belong between the two. PCT8_CheckOutProduct2 yields the integer handle that
' the product queries, dialog, refresh, usage and check-in methods take as p_AuthorizationHandle.
' Native failure codes reach callers in one of two ways: as a localized exception built by
' ThrowPalCryptException, or as a plain Exception with fixed text. Several calls instead hand back
' the native value unchecked.
Imports System.Runtime.InteropServices

Public Class PalCrypt
    Public Const MAGIC_RETURN_VALUE_DIALOG_CHANGED_LICENSE = 137

#Region " PCTypes.h "

    ''' <summary>
    ''' Compared with the messageId that the native exception lookup returns in
    ''' ThrowPalCryptException. A match turns any failure into PalLicenseUpdateTimeOutException, and
    ''' this test runs before the checkout flag is looked at.
    ''' </summary>
    Private Const CRYPTLEX_ERROR_LOCAL_LICENSE_UPDATE_TIMEOUT As Integer = 3009

#End Region

#Region " PCT5 Declarations "

    ''' <summary>
    ''' Sequential layout keeps Year, Month and Day as three consecutive 16-bit fields in declared
    ''' order. That is the shape in which the struct crosses by reference into
    ''' GetProductUpdateAvailability, so reordering or retyping the fields changes what the native
    ''' side reads and writes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=4)>
    Public Structure PActDateInfo
        Dim Year As System.Int16
        Dim Month As System.Int16
        Dim Day As System.Int16
    End Structure

#End Region

#Region " DllImports "

    ''' <summary>
    ''' Imported under its ANSI name. InitializeLibrary calls it with a full path so the DLL is
    ''' already in the process when the first Declare below is bound by bare file name. Windows then
    ''' resolves that name to the module already loaded instead of searching the default locations.
    ''' </summary>
    Private Declare Function LoadLibrary Lib "kernel32.dll" Alias "LoadLibraryA" (ByVal lpFileName As String) As IntPtr

    ''' <summary>
    ''' Each Declare pair binds one export twice, once in each DLL. The wrappers only ever call the
    ''' member that matches the process bitness, and a Declare is bound on its first call, so this
    ''' class never makes the process load the DLL of the other bitness. A zero return means
    ''' success; any other value is the handle that ThrowPalCryptException resolves.
    ''' </summary>
    Private Declare Function PCT5_CheckInProductVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT5_CheckInProductVB" (ByVal productHandle As Integer) As Integer
    Private Declare Function PCT5_CheckInProductVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT5_CheckInProductVB" (ByVal productHandle As Integer) As Integer

    ''' <summary>
    ''' String parameters in a Declare without a Unicode modifier marshal as ANSI character strings,
    ''' so product name and version go out in the system code page. The new handle comes back
    ''' through the ByRef Integer, and the parent window crosses as a 32-bit Integer.
    ''' </summary>
    Private Declare Function PCT8_CheckOutProduct2VB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_CheckOutProduct2VB" (ByVal parentWnd As Integer, ByVal productName As String, ByVal productVersion As String, ByVal languageId As Integer, ByVal requiredPermissions As Integer, ByRef productHandle As Integer) As Integer
    Private Declare Function PCT8_CheckOutProduct2VB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_CheckOutProduct2VB" (ByVal parentWnd As Integer, ByVal productName As String, ByVal productVersion As String, ByVal languageId As Integer, ByVal requiredPermissions As Integer, ByRef productHandle As Integer) As Integer

    ''' <summary>
    ''' The day count is written into the ByRef Integer; the function result only reports success or
    ''' failure.
    ''' </summary>
    Private Declare Function PCT5_DaysUntilExpirationVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT5_DaysUntilExpirationVB" (ByVal p_ProductHandle As Integer, ByRef p_DaysUntilExpiration As Integer) As Integer
    Private Declare Function PCT5_DaysUntilExpirationVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT5_DaysUntilExpirationVB" (ByVal p_ProductHandle As Integer, ByRef p_DaysUntilExpiration As Integer) As Integer

    ''' <summary>
    ''' Unlike the checkout import, this one takes the parent window at full pointer width as
    ''' IntPtr. The lost-license flag is written back through the ByRef Integer and reaches the
    ''' caller through the wrapper's own ByRef parameter.
    ''' </summary>
    Private Declare Function PCT8_DisplayAuthorizationDialogBoxByHandle86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_DisplayAuthorizationDialogBoxByHandle" (ByVal p_ParentHwnd As IntPtr, ByVal p_ProductHandle As Integer, ByVal p_DisplayMode As Integer, ByVal requiredPermissions As Integer, ByRef p_LicenseForAddinWasLost As Integer) As Integer
    Private Declare Function PCT8_DisplayAuthorizationDialogBoxByHandle64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_DisplayAuthorizationDialogBoxByHandle" (ByVal p_ParentHwnd As IntPtr, ByVal p_ProductHandle As Integer, ByVal p_DisplayMode As Integer, ByVal requiredPermissions As Integer, ByRef p_LicenseForAddinWasLost As Integer) As Integer

    ''' <summary>
    ''' FreeLibraryVB frees previously opened resources for product register management.
    '''     Call this function at the end of your program after you have made all necessary DRM function calls.
    '''     LANGUAGE: VB
    '''     PLATFORM: Windows 95/98, Windows NT, Windows 3.1
    ''' </summary>
    ''' <returns></returns>
    Private Declare Function PCT5_FreeLibraryVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT5_FreeLibraryVB" () As Long
    Private Declare Function PCT5_FreeLibraryVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT5_FreeLibraryVB" () As Long

    ''' <summary>
    ''' AnsiBStr on a ByRef String lets the native side hand back an ANSI BSTR, which the marshaller
    ''' turns into a managed String and frees. The course name, entitlement id, update version,
    ''' download URL and URL answer use the same pattern.
    ''' </summary>
    Private Declare Function PCT5_GetProductBookNameVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT5_GetProductBookNameVB" (ByVal p_ProductHandle As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_BookName As String) As Integer
    Private Declare Function PCT5_GetProductBookNameVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT5_GetProductBookNameVB" (ByVal p_ProductHandle As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_BookName As String) As Integer

    Private Declare Function PCT5_GetProductCourseNameVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT5_GetProductCourseNameVB" (ByVal p_ProductHandle As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_CourseName As String) As Integer
    Private Declare Function PCT5_GetProductCourseNameVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT5_GetProductCourseNameVB" (ByVal p_ProductHandle As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_CourseName As String) As Integer

    'initializes user interface according to given group id
    'e.g. Analytical has less options than Professional

    Private Declare Function PCT5_GetProductEditionVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT5_GetProductEditionVB" (ByVal productHandle As Integer, ByRef Edition As Integer) As Integer
    ''' <summary>
    ''' The edition arrives as a raw Integer, and the wrapper casts it to ProductEdition without
    ''' checking that it names a member.
    ''' </summary>
    Private Declare Function PCT5_GetProductEditionVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT5_GetProductEditionVB" (ByVal productHandle As Integer, ByRef Edition As Integer) As Integer

    ''' <summary>
    ''' The suite flag is read by the wrapper as True only when it equals -1.
    ''' </summary>
    Private Declare Function PCT8_GetProductIsSuiteVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_GetProductIsSuiteVB" (ByVal productHandle As Integer, ByRef isSuite As Integer) As Integer
    Private Declare Function PCT8_GetProductIsSuiteVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_GetProductIsSuiteVB" (ByVal productHandle As Integer, ByRef isSuite As Integer) As Integer

    ''' <summary>
    ''' The flag comes back as an Integer in which any nonzero value is treated as True by the
    ''' wrapper.
    ''' </summary>
    Private Declare Function PCT5_GetProductIsConcurrentNetworkLicenseVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT5_GetProductIsConcurrentNetworkLicenseVB" (ByVal p_AuthorizationHandle As Integer, ByRef p_IsConcurrentNetworkLicense As Integer) As Integer
    Private Declare Function PCT5_GetProductIsConcurrentNetworkLicenseVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT5_GetProductIsConcurrentNetworkLicenseVB" (ByVal p_AuthorizationHandle As Integer, ByRef p_IsConcurrentNetworkLicense As Integer) As Integer

    'initializes user interface according to given product restrictions
    'e.g. No import/export is available in this mode
    Private Declare Function PCT8_GetProductPermissionsVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_GetProductPermissionsVB" (ByVal productHandle As Integer, ByRef permissions As Integer) As Integer
    ''' <summary>
    ''' Serves PCT5_GetProductLimitations, which casts the returned Integer to ProductPermissions.
    ''' </summary>
    Private Declare Function PCT8_GetProductPermissionsVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_GetProductPermissionsVB" (ByVal productHandle As Integer, ByRef permissions As Integer) As Integer

    ''' <summary>
    ''' Information about product maintenance.
    ''' </summary>
    ''' <returns>-1=TRUE, 0=FALSE</returns>
    Private Declare Function PCT5_GetProductMaintenanceExpiredVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT5_GetProductMaintenanceExpiredVB" (ByVal p_ProductHandle As Integer, ByRef p_MaintenanceExpired As Integer) As Integer
    Private Declare Function PCT5_GetProductMaintenanceExpiredVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT5_GetProductMaintenanceExpiredVB" (ByVal p_ProductHandle As Integer, ByRef p_MaintenanceExpired As Integer) As Integer

    Private Declare Function PCT8_GetProductEntitlementIdVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_GetProductEntitlementIdVB" (ByVal p_ProductHandle As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_EntitlementId As String) As Integer
    Private Declare Function PCT8_GetProductEntitlementIdVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_GetProductEntitlementIdVB" (ByVal p_ProductHandle As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_EntitlementId As String) As Integer

    ''' <summary>
    ''' The license type comes back as an Integer that the wrapper casts to ProductLicenseType.
    ''' </summary>
    Private Declare Function PCT5_GetProductTypeVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT5_GetProductTypeVB" (ByVal productHandle As Integer, ByRef theType As Integer) As Integer
    Private Declare Function PCT5_GetProductTypeVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT5_GetProductTypeVB" (ByVal productHandle As Integer, ByRef theType As Integer) As Integer

    ''' <summary>
    ''' Takes eleven parameters in a fixed order, and the 64-bit twin must stay identical. The date
    ''' struct and the BSTR strings are written back by reference. The flag and enum outputs come
    ''' back as raw Integers that the wrapper converts after the call.
    ''' </summary>
    Private Declare Function PCT7_GetProductUpdateAvailabilityVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT7_GetProductUpdateAvailabilityVB" (
                       ByVal p_AuthorizationHandle As Integer,
                       ByVal p_BootupOrExplicit As Integer,
                       ByRef p_ResultStatus As Integer,
                       <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_UpdateVersion As String,
                       ByRef p_BuildNumber As Integer,
                       ByRef p_ProductReleaseDate As PActDateInfo,
                       ByRef p_InternalUpdate As Integer,
                       <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_DownloadURL As String,
                       ByRef p_MaintenanceStatus As Integer,
                       ByRef p_InstalledProduct As Integer,
                       ByRef p_UseUI As Integer) As Integer
    Private Declare Function PCT7_GetProductUpdateAvailabilityVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT7_GetProductUpdateAvailabilityVB" (
                   ByVal p_AuthorizationHandle As Integer,
                   ByVal p_BootupOrExplicit As Integer,
                   ByRef p_ResultStatus As Integer,
                   <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_UpdateVersion As String,
                   ByRef p_BuildNumber As Integer,
                   ByRef p_ProductReleaseDate As PActDateInfo,
                   ByRef p_InternalUpdate As Integer,
                   <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_DownloadURL As String,
                   ByRef p_MaintenanceStatus As Integer,
                   ByRef p_InstalledProduct As Integer,
                   ByRef p_UseUI As Integer) As Integer

    ''' <summary>
    ''' Called once per process lifetime of the initialization count, on the step from zero to one.
    ''' It returns zero on success.
    ''' </summary>
    Private Declare Function PCT5_InitLibraryVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT5_InitLibraryVB" () As Integer
    Private Declare Function PCT5_InitLibraryVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT5_InitLibraryVB" () As Integer

    ''' <summary>
    ''' The url goes out as an ANSI BSTR by value and the answer comes back as one by reference. The
    ''' wait limit is in milliseconds.
    ''' </summary>
    Private Declare Function PCT5_ReadStringFromUrlVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT5_ReadStringFromUrlVB" (
                       ByVal progressWindowHandle As Integer,
                       <MarshalAs(UnmanagedType.AnsiBStr)> ByVal url As String,
                       ByVal maxMilliSecondsToWait As Integer,
                       <MarshalAs(UnmanagedType.AnsiBStr)> ByRef answer As String) As Integer
    Private Declare Function PCT5_ReadStringFromUrlVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT5_ReadStringFromUrlVB" (
                   ByVal progressWindowHandle As Integer,
                   <MarshalAs(UnmanagedType.AnsiBStr)> ByVal url As String,
                   ByVal maxMilliSecondsToWait As Integer,
                   <MarshalAs(UnmanagedType.AnsiBStr)> ByRef answer As String) As Integer

    ''' <summary>
    ''' Uses DllImport rather than Declare because PreserveSig:=False is needed. With it, the export
    ''' is treated as returning an HRESULT, a failing HRESULT is raised as a .NET exception, and the
    ''' managed Integer result is taken from the export's final out parameter. Both output arrays
    ''' marshal as COM SAFEARRAYs of BSTR into String arrays, and the command line goes out as an
    ''' ANSI string.
    ''' </summary>
    <DllImport("PalCrypt8_x86.dll", EntryPoint:="PCT8_AppActUtilNet", PreserveSig:=False)>
    Private Shared Function PCT8_AppActUtilNet86(<MarshalAs(UnmanagedType.LPStr)> argString As String, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef consoleOutputs As String(), <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef errorOutputs As String()) As Integer
    End Function

    ''' <summary>
    ''' Must keep the same attributes and parameter marshalling as the 32-bit import, or the two
    ''' bitnesses would see different contracts.
    ''' </summary>
    <DllImport("PalCrypt8_x64.dll", EntryPoint:="PCT8_AppActUtilNet", PreserveSig:=False)>
    Private Shared Function PCT8_AppActUtilNet64(<MarshalAs(UnmanagedType.LPStr)> argString As String, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef consoleOutputs As String(), <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef errorOutputs As String()) As Integer
    End Function
    'Retrieve exception information
    Private Declare Unicode Function PCT8_GetExceptionInfoVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_GetExceptionInfoVB" (ByVal exceptionId As Integer, ByVal languageId As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef exceptionNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef methodNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef messageString As String, ByRef messageId As Integer) As Integer
    ''' <summary>
    ''' The Unicode modifier together with BStr marshalling brings the exception name, method name
    ''' and message back as wide-character strings, unlike the ANSI strings used elsewhere.
    ''' languageId receives the Language value as an Integer, and messageId is the number
    ''' ThrowPalCryptException compares with the update-timeout constant.
    ''' </summary>
    Private Declare Unicode Function PCT8_GetExceptionInfoVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_GetExceptionInfoVB" (ByVal exceptionId As Integer, ByVal languageId As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef exceptionNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef methodNameString As String, <MarshalAs(UnmanagedType.BStr)> ByRef messageString As String, ByRef messageId As Integer) As Integer

    ''' <summary>
    ''' Has no separate status code; the wrapper reads any nonzero result as True.
    ''' </summary>
    Private Declare Function PCT7_IsRunningInVirtualMachineVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT7_IsRunningInVirtualMachineVB" () As Integer
    Private Declare Function PCT7_IsRunningInVirtualMachineVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT7_IsRunningInVirtualMachineVB" () As Integer

    ''' <summary>
    ''' Cryptlex/WebActivate licensing specific functions ----------------------------------------------------------------------------------------------------
    ''' </summary>
    ''' <remarks></remarks>

    Private Declare Sub PCT7_SetLicenseToUseByActivationIdVB86 Lib "PalCrypt8_x86.DLL" _
    Alias "PCT7_SetLicenseToUseByActivationIdVB" (<MarshalAs(UnmanagedType.AnsiBStr)> ByVal ActivationID As String, ByVal hklmHkcuOrBoth As Integer)

    ''' <summary>
    ''' Declared as a Sub, so no status comes back to managed code. The id travels as an ANSI BSTR.
    ''' </summary>
    Private Declare Sub PCT7_SetLicenseToUseByActivationIdVB64 Lib "PalCrypt8_x64.DLL" _
    Alias "PCT7_SetLicenseToUseByActivationIdVB" (<MarshalAs(UnmanagedType.AnsiBStr)> ByVal ActivationID As String, ByVal hklmHkcuOrBoth As Integer)


    ''' <summary>
    ''' The license key goes out as an ANSI BSTR; a zero result means the activation succeeded.
    ''' </summary>
    Private Declare Function PCT8_ActivateLocalLicenseVB86 Lib "PalCrypt8_x86.DLL" _
    Alias "PCT8_ActivateLocalLicenseVB" (<MarshalAs(UnmanagedType.AnsiBStr)> ByVal licenseKey As String) As Integer

    Private Declare Function PCT8_ActivateLocalLicenseVB64 Lib "PalCrypt8_x64.DLL" _
    Alias "PCT8_ActivateLocalLicenseVB" (<MarshalAs(UnmanagedType.AnsiBStr)> ByVal licenseKey As String) As Integer


    ''' <summary>
    ''' Takes no key and returns zero on success, matching the convention of its activating
    ''' counterpart.
    ''' </summary>
    Private Declare Function PCT8_DeactivateLocalLicenseVB86 Lib "PalCrypt8_x86.DLL" _
    Alias "PCT8_DeactivateLocalLicenseVB" () As Integer

    Private Declare Function PCT8_DeactivateLocalLicenseVB64 Lib "PalCrypt8_x64.DLL" _
    Alias "PCT8_DeactivateLocalLicenseVB" () As Integer


    ''' <summary>
    ''' The license key goes out as an ANSI BSTR, while the file path goes as a Unicode BSTR. Path
    ''' characters outside the code page therefore reach the native side intact.
    ''' </summary>
    Private Declare Function PCT8_ActivateLocalLicenseOfflineRequestVB86 Lib "PalCrypt8_x86.DLL" _
    Alias "PCT8_ActivateLocalLicenseOfflineRequestVB" (<MarshalAs(UnmanagedType.AnsiBStr)> ByVal licenseKey As String,
                                                       <MarshalAs(UnmanagedType.BStr)> ByVal filePath As String) As Integer

    Private Declare Function PCT8_ActivateLocalLicenseOfflineRequestVB64 Lib "PalCrypt8_x64.DLL" _
    Alias "PCT8_ActivateLocalLicenseOfflineRequestVB" (<MarshalAs(UnmanagedType.AnsiBStr)> ByVal licenseKey As String,
                                                       <MarshalAs(UnmanagedType.BStr)> ByVal filePath As String) As Integer


    ''' <summary>
    ''' Takes only a Unicode BSTR file path and returns zero on success.
    ''' </summary>
    Private Declare Function PCT8_ActivateLocalLicenseOfflineResponseVB86 Lib "PalCrypt8_x86.DLL" _
    Alias "PCT8_ActivateLocalLicenseOfflineResponseVB" (<MarshalAs(UnmanagedType.BStr)> ByVal filePath As String) As Integer

    Private Declare Function PCT8_ActivateLocalLicenseOfflineResponseVB64 Lib "PalCrypt8_x64.DLL" _
    Alias "PCT8_ActivateLocalLicenseOfflineResponseVB" (<MarshalAs(UnmanagedType.BStr)> ByVal filePath As String) As Integer


    ''' <summary>
    ''' Like the response import, it takes a single Unicode BSTR path and reports failure as a
    ''' nonzero handle.
    ''' </summary>
    Private Declare Function PCT8_DeactivateLocalLicenseOfflineRequestVB86 Lib "PalCrypt8_x86.DLL" _
    Alias "PCT8_DeactivateLocalLicenseOfflineRequestVB" (<MarshalAs(UnmanagedType.BStr)> ByVal filePath As String) As Integer

    Private Declare Function PCT8_DeactivateLocalLicenseOfflineRequestVB64 Lib "PalCrypt8_x64.DLL" _
    Alias "PCT8_DeactivateLocalLicenseOfflineRequestVB" (<MarshalAs(UnmanagedType.BStr)> ByVal filePath As String) As Integer

    ''' <summary>
    ''' Takes the same window, handle and required-permission inputs as the dialog import, but has
    ''' no lost-license output.
    ''' </summary>
    Private Declare Function PCT8_RefreshLicenseVB86 Lib "PalCrypt8_x86.DLL" _
    Alias "PCT8_RefreshLicenseVB" (ByVal p_ParentHwnd As IntPtr, ByVal p_ProductHandle As Integer, ByVal requiredPermissions As Integer) As Integer

    Private Declare Function PCT8_RefreshLicenseVB64 Lib "PalCrypt8_x64.DLL" _
    Alias "PCT8_RefreshLicenseVB" (ByVal p_ParentHwnd As IntPtr, ByVal p_ProductHandle As Integer, ByVal requiredPermissions As Integer) As Integer


    ''' <summary>
    ''' A Boolean returned from a Declare marshals as a 4-byte Win32 BOOL, so any nonzero native
    ''' value reads as True. No error code accompanies it.
    ''' </summary>
    Private Declare Function PCT8_CheckActivationIdFormatVB86 Lib "PalCrypt8_x86.DLL" _
    Alias "PCT8_CheckActivationIdFormatVB" (<MarshalAs(UnmanagedType.AnsiBStr)> ByVal licenseKey As String) As Boolean

    Private Declare Function PCT8_CheckActivationIdFormatVB64 Lib "PalCrypt8_x64.DLL" _
    Alias "PCT8_CheckActivationIdFormatVB" (<MarshalAs(UnmanagedType.AnsiBStr)> ByVal licenseKey As String) As Boolean

    ''' <summary>
    ''' Returns a BOOL with no error code, in the same way as the two trial-state imports that
    ''' follow.
    ''' </summary>
    Private Declare Function PCT8_UseCryptlexVerifiedTrialsVB86 Lib "PalCrypt8_x86.DLL" _
    Alias "PCT8_UseCryptlexVerifiedTrialsVB" () As Boolean

    Private Declare Function PCT8_UseCryptlexVerifiedTrialsVB64 Lib "PalCrypt8_x64.DLL" _
Alias "PCT8_UseCryptlexVerifiedTrialsVB" () As Boolean


    Private Declare Function PCT8_CryptlexTrialIsValidVB86 Lib "PalCrypt8_x86.DLL" _
Alias "PCT8_CryptlexTrialIsValidVB" () As Boolean

    Private Declare Function PCT8_CryptlexTrialIsValidVB64 Lib "PalCrypt8_x64.DLL" _
Alias "PCT8_CryptlexTrialIsValidVB" () As Boolean


    Private Declare Function PCT8_CryptlexTrialIsExpiredVB86 Lib "PalCrypt8_x86.DLL" _
Alias "PCT8_CryptlexTrialIsExpiredVB" () As Boolean

    Private Declare Function PCT8_CryptlexTrialIsExpiredVB64 Lib "PalCrypt8_x64.DLL" _
Alias "PCT8_CryptlexTrialIsExpiredVB" () As Boolean


    ''' <summary>
    ''' The trial id comes back as a Unicode BSTR by reference, and the Integer result is a status
    ''' handle.
    ''' </summary>
    Private Declare Function PCT8_CryptlexTrialIdVB86 Lib "PalCrypt8_x86.DLL" _
Alias "PCT8_CryptlexTrialIdVB" (<MarshalAs(UnmanagedType.BStr)> ByRef trialID As String) As Integer

    Private Declare Function PCT8_CryptlexTrialIdVB64 Lib "PalCrypt8_x64.DLL" _
Alias "PCT8_CryptlexTrialIdVB" (<MarshalAs(UnmanagedType.BStr)> ByRef trialID As String) As Integer

    ''' <summary>
    ''' Product name and version go out as ANSI strings, the same encoding the checkout import uses
    ''' for this pair.
    ''' </summary>
    Private Declare Function PCT8_NoLicenseSpecifiedInRegistryVB86 Lib "PalCrypt8_x86.DLL" _
Alias "PCT8_NoLicenseSpecifiedInRegistryVB" (ByVal productName As String, ByVal productVersion As String) As Boolean

    Private Declare Function PCT8_NoLicenseSpecifiedInRegistryVB64 Lib "PalCrypt8_x64.DLL" _
Alias "PCT8_NoLicenseSpecifiedInRegistryVB" (ByVal productName As String, ByVal productVersion As String) As Boolean
    'Registry
    Private Declare Function PCT8_ReadStringFromRegistryVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_ReadStringFromRegistryVB" (<MarshalAs(UnmanagedType.BStr)> ByVal key As String, <MarshalAs(UnmanagedType.BStr)> ByVal item As String, <MarshalAs(UnmanagedType.BStr)> ByRef value As String) As Integer
    ''' <summary>
    ''' Key, item and value all travel as Unicode BSTRs, and the value is returned by reference.
    ''' </summary>
    Private Declare Function PCT8_ReadStringFromRegistryVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_ReadStringFromRegistryVB" (<MarshalAs(UnmanagedType.BStr)> ByVal key As String, <MarshalAs(UnmanagedType.BStr)> ByVal item As String, <MarshalAs(UnmanagedType.BStr)> ByRef value As String) As Integer

    ''' <summary>
    ''' Here all three strings go in by value and nothing is written back.
    ''' </summary>
    Private Declare Function PCT8_WriteStringToRegistryVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_WriteStringToRegistryVB" (<MarshalAs(UnmanagedType.BStr)> ByVal key As String, <MarshalAs(UnmanagedType.BStr)> ByVal item As String, <MarshalAs(UnmanagedType.BStr)> ByVal value As String) As Integer
    Private Declare Function PCT8_WriteStringToRegistryVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_WriteStringToRegistryVB" (<MarshalAs(UnmanagedType.BStr)> ByVal key As String, <MarshalAs(UnmanagedType.BStr)> ByVal item As String, <MarshalAs(UnmanagedType.BStr)> ByVal value As String) As Integer

    ''' <summary>
    ''' The timeout is given in seconds, unlike the millisecond wait of the URL reader.
    ''' </summary>
    Private Declare Function PCT8_UpdateLocalLicenseVB86 Lib "PalCrypt8_x86.DLL" _
    Alias "PCT8_UpdateLocalLicenseVB" (ByVal timeOutInSecs As Integer) As Integer

    Private Declare Function PCT8_UpdateLocalLicenseVB64 Lib "PalCrypt8_x64.DLL" _
    Alias "PCT8_UpdateLocalLicenseVB" (ByVal timeOutInSecs As Integer) As Integer


    ''' <summary>
    ''' Declared as a Sub whose feature name is a ByRef BSTR. The wrapper passes its own by-value
    ''' parameter, so nothing the native side writes into it reaches the caller.
    ''' </summary>
    Private Declare Sub PCT7_IncrementUsageCountVB86 Lib "PalCrypt8_x86.DLL" _
Alias "PCT7_IncrementUsageCountVB" (ByVal p_ProductHandle As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef p_FeatureName As String, ByVal p_Count As Integer)

    Private Declare Sub PCT7_IncrementUsageCountVB64 Lib "PalCrypt8_x64.DLL" _
Alias "PCT7_IncrementUsageCountVB" (ByVal p_ProductHandle As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef p_FeatureName As String, ByVal p_Count As Integer)


    ''' <summary>
    ''' The state is the function result itself; no separate status code is returned.
    ''' </summary>
    Private Declare Function PCT7_GetSendUsageInfoStateVB86 Lib "PalCrypt8_x86.DLL" _
    Alias "PCT7_GetSendUsageInfoStateVB" (ByVal productHandle As Integer) As Integer

    Private Declare Function PCT7_GetSendUsageInfoStateVB64 Lib "PalCrypt8_x64.DLL" _
    Alias "PCT7_GetSendUsageInfoStateVB" (ByVal productHandle As Integer) As Integer

    ''' <summary>
    ''' Declared as a Sub, so setting the state reports nothing back.
    ''' </summary>
    Private Declare Sub PCT7_SetSendUsageInfoStateVB86 Lib "PalCrypt8_x86.DLL" _
    Alias "PCT7_SetSendUsageInfoStateVB" (ByVal p_ProductHandle As Integer, ByVal p_State As Integer)

    Private Declare Sub PCT7_SetSendUsageInfoStateVB64 Lib "PalCrypt8_x64.DLL" _
    Alias "PCT7_SetSendUsageInfoStateVB" (ByVal p_ProductHandle As Integer, ByVal p_State As Integer)


    ''' <summary>
    ''' The borrowed flag is written into the ByRef Integer, and the result is the status code.
    ''' </summary>
    Private Declare Function PCT8_GetProductIsBorrowedLicenseVB86 Lib "PalCrypt8_x86.dll" _
    Alias "PCT8_GetProductIsBorrowedLicenseVB" (ByVal p_AuthorizationHandle As Integer, ByRef p_IsBorrowedLicense As Integer) As Integer

    Private Declare Function PCT8_GetProductIsBorrowedLicenseVB64 Lib "PalCrypt8_x64.dll" _
    Alias "PCT8_GetProductIsBorrowedLicenseVB" (ByVal p_AuthorizationHandle As Integer, ByRef p_IsBorrowedLicense As Integer) As Integer

    ''' <summary>
    ''' Maps to PCT8_GetRestrictedModeVB
    ''' </summary>
    ''' <returns></returns>
    Private Declare Function PCT8_GetRestrictedModeVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_GetRestrictedModeVB" (ByRef mode As Integer) As Integer
    ''' <summary>
    ''' The mode is written into the ByRef Integer; the function result is the status handle.
    ''' </summary>
    Private Declare Function PCT8_GetRestrictedModeVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_GetRestrictedModeVB" (ByRef mode As Integer) As Integer

    'runtime licensing
    ''' <summary>
    ''' Maps to PCT8_GetHostNameVB
    ''' </summary>
    Private Declare Function PCT8_GetHostNameVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_GetHostNameVB" (<MarshalAs(UnmanagedType.BStr)> ByRef hostName As String) As Integer
    ''' <summary>
    ''' The host name comes back as a Unicode BSTR by reference.
    ''' </summary>
    Private Declare Function PCT8_GetHostNameVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_GetHostNameVB" (<MarshalAs(UnmanagedType.BStr)> ByRef hostName As String) As Integer
    ''' <summary>
    ''' Maps to PCT8_GetMacAddressVB
    ''' </summary>
    ''' <returns></returns>
    Private Declare Function PCT8_GetMacAddressVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_GetMacAddressVB" (ByVal p_PrimaryOnly As Boolean, ByVal p_UseSeparator As Boolean, <MarshalAs(UnmanagedType.BStr)> ByRef macAddress As String) As Integer
    ''' <summary>
    ''' The two Boolean inputs marshal as 4-byte Win32 BOOL values. The address string comes back as
    ''' a Unicode BSTR.
    ''' </summary>
    Private Declare Function PCT8_GetMacAddressVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_GetMacAddressVB" (ByVal p_PrimaryOnly As Boolean, ByVal p_UseSeparator As Boolean, <MarshalAs(UnmanagedType.BStr)> ByRef macAddress As String) As Integer
    ''' <summary>
    ''' Maps to PCT8_GetMachineFingerprintVB
    ''' </summary>
    ''' <returns></returns>
    Private Declare Function PCT8_GetMachineFingerprintVB86 Lib "PalCrypt8_x86.DLL" Alias "PCT8_GetMachineFingerprintVB" (<MarshalAs(UnmanagedType.BStr)> ByRef fingerprint As String) As Integer
    ''' <summary>
    ''' The fingerprint comes back as a Unicode BSTR by reference, with a status handle as the
    ''' result.
    ''' </summary>
    Private Declare Function PCT8_GetMachineFingerprintVB64 Lib "PalCrypt8_x64.DLL" Alias "PCT8_GetMachineFingerprintVB" (<MarshalAs(UnmanagedType.BStr)> ByRef fingerprint As String) As Integer

#End Region

    ''' <summary>
    ''' Counts InitializeLibrary calls not yet matched by FreeLibrary. Native initialization runs on
    ''' the step from zero to one, and native release on the step from one to zero. The count is
    ''' shared by every caller in the AppDomain.
    ''' </summary>
    Private Shared s_LibraryInitializedCounter As Integer = 0

    ''' <summary>
    ''' p_Language is used only to localize the exception raised when native initialization fails.
    ''' </summary>
    Public Shared Sub InitializeLibrary(p_Language As Language)
        ' Only the first caller loads and initializes the DLL; later callers just raise the count.
        ' Example: two components each call InitializeLibrary, so the count goes from 0 to 1 with
        ' native init, then to 2. One FreeLibrary brings it back to 1 and leaves the library
        ' running.
        If s_LibraryInitializedCounter = 0 Then
            'In arbitrary architecture setup (Any CPU) we must load the appropriate 
            'galvator library for the build 'bitness' before using the library
            'see LoadLibrary pinvoke above
            Dim location As String = ProductInfo.GalvatorSystemDirectory
            ' A 64-bit process can load only the x64 DLL and a 32-bit process only the x86 DLL.
            ' The same test that chooses the export at every call therefore chooses the file here.
            If System.Environment.Is64BitProcess Then
                Dim p As String = location & "\PalCrypt8_x64.dll"
                LoadLibrary(p)
            Else
                Dim p As String = location & "\PalCrypt8_x86.dll"
                LoadLibrary(p)
            End If

            ' Must run after the preload above, so that the bare DLL name in the chosen Declare
            ' binds to the module just loaded.
            Dim value As Integer = If(System.Environment.Is64BitProcess, PCT5_InitLibraryVB64(), PCT5_InitLibraryVB86())
            ' value is nonzero here, so ThrowPalCryptException always throws. The increment below
            ' is then skipped and the count stays at zero, which means the next InitializeLibrary
            ' call retries the whole sequence.
            If value <> 0 Then
                ThrowPalCryptException(value, p_Language)
            End If
        End If
        ' Reached only after a successful native initialization, or when the library was already
        ' initialized by an earlier call.
        s_LibraryInitializedCounter += 1
    End Sub

    ''' <summary>
    ''' Balances InitializeLibrary. Extra calls while the count is already zero do nothing, so the
    ''' count never goes negative and the native release is not repeated.
    ''' </summary>
    Public Shared Sub FreeLibrary()
        If s_LibraryInitializedCounter <> 0 Then
            s_LibraryInitializedCounter -= 1
            ' Example: a count of 2 drops to 1 with no native work, and a count of 1 drops to 0
            ' and calls the release export for this bitness. Its return value is discarded.
            If s_LibraryInitializedCounter = 0 Then
                If System.Environment.Is64BitProcess Then
                    PCT5_FreeLibraryVB64()
                Else
                    PCT5_FreeLibraryVB86()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes a handle obtained from PCT8_CheckOutProduct2. The checkout flag is left False, so a
    ''' failure surfaces as PalDisplayableException, or as the timeout exception when the message id
    ''' matches.
    ''' </summary>
    Public Shared Sub PCT5_CheckInProduct(p_AuthorizationHandle As Integer, p_Language As Language)
        Dim value As Integer
        If System.Environment.Is64BitProcess Then
            value = PCT5_CheckInProductVB64(p_AuthorizationHandle)
        Else
            value = PCT5_CheckInProductVB86(p_AuthorizationHandle)
        End If
        If Not 0 = value Then
            ThrowPalCryptException(value, p_Language)
        End If
    End Sub

    ''' <summary>
    ''' Returns the handle that the handle-taking methods of this class expect. Language and
    ''' ProductPermissions are passed as their underlying Integer values. ToInt32 narrows the window
    ''' handle, and on a 64-bit process a handle outside the Int32 range makes ToInt32 throw
    ''' OverflowException before any native call.
    ''' </summary>
    Public Shared Function PCT8_CheckOutProduct2(p_ParentHwnd As IntPtr, p_ProductName As String, p_ProductVersion As String, requiredPermissions As ProductPermissions, p_Language As Language) As Integer
        Dim value As Integer
        Dim productHandle As Integer
        If System.Environment.Is64BitProcess Then
            value = PCT8_CheckOutProduct2VB64(p_ParentHwnd.ToInt32, p_ProductName, p_ProductVersion, CInt(p_Language), CInt(requiredPermissions), productHandle)
        Else
            value = PCT8_CheckOutProduct2VB86(p_ParentHwnd.ToInt32, p_ProductName, p_ProductVersion, CInt(p_Language), CInt(requiredPermissions), productHandle)
        End If
        ' Passing True makes ThrowPalCryptException raise PalLicenseCheckoutException, so callers
        ' can tell a failed checkout from other licensing errors. A message id equal to the
        ' update-timeout constant still takes precedence and yields
        ' PalLicenseUpdateTimeOutException.
        If Not 0 = value Then
            ThrowPalCryptException(value, p_Language, True)
        End If
        ' Reached only when value was zero; on any failure the method has already thrown.
        Return productHandle
    End Function

    ''' <summary>
    ''' Failure throws a plain Exception with fixed English text and drops the native code. Unlike
    ''' the methods that take a Language, this one produces no localized message and no Pal
    ''' exception type.
    ''' </summary>
    Public Shared Function PCT5_DaysUntilExpiration(p_AuthorizationHandle As Integer) As Integer
        Dim value As Integer
        Dim days As Integer
        If System.Environment.Is64BitProcess Then
            value = PCT5_DaysUntilExpirationVB64(p_AuthorizationHandle, days)
        Else
            value = PCT5_DaysUntilExpirationVB86(p_AuthorizationHandle, days)
        End If
        If Not 0 = value Then
            Throw New Exception("Call to PCT5_DaysUntilExpiration failed.")
        End If
        Return days
    End Function

    ''' <summary>
    ''' Returns the native result unchanged and never throws, so interpreting the result is left to
    ''' the caller. p_LicenseForAddinWasLost holds whatever the native call wrote into it.
    ''' </summary>
    Public Shared Function PCT8_DisplayAuthorizationDialogBoxByHandle(p_ParentHwnd As IntPtr, p_AuthorizationHandle As Integer, p_DisplayMode As Integer, p_RequiredPermissions As ProductPermissions, ByRef p_LicenseForAddinWasLost As Integer) As Integer
        Dim result As Integer
        If System.Environment.Is64BitProcess Then
            result = PCT8_DisplayAuthorizationDialogBoxByHandle64(p_ParentHwnd, p_AuthorizationHandle, p_DisplayMode, CInt(p_RequiredPermissions), p_LicenseForAddinWasLost)
        Else
            result = PCT8_DisplayAuthorizationDialogBoxByHandle86(p_ParentHwnd, p_AuthorizationHandle, p_DisplayMode, CInt(p_RequiredPermissions), p_LicenseForAddinWasLost)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Written as a parameterized read-only property, so callers index it with the handle, and
    ''' every read makes a fresh native call.
    ''' </summary>
    Public Shared ReadOnly Property PCT5_GetProductIsConcurrentNetworkLicense(p_AuthorizationHandle As Integer) As Boolean
        Get
            Dim value As Integer
            Dim isConcurrentNetworkLicense As Integer
            If System.Environment.Is64BitProcess Then
                value = PCT5_GetProductIsConcurrentNetworkLicenseVB64(p_AuthorizationHandle, isConcurrentNetworkLicense)
            Else
                value = PCT5_GetProductIsConcurrentNetworkLicenseVB86(p_AuthorizationHandle, isConcurrentNetworkLicense)
            End If
            If Not 0 = value Then
                Throw New Exception("Call to PCT5_GetProductIsConcurrentNetworkLicenseVB failed.")
            End If
            ' Any nonzero flag counts as True.
            Return isConcurrentNetworkLicense <> 0
        End Get
    End Property

    ''' <summary>
    ''' Calls the PCT8 permissions export regardless of its PCT5 name. A CType from Integer to an
    ''' enum does not validate, so unexpected values pass through unchanged as ProductPermissions.
    ''' </summary>
    Public Shared Function PCT5_GetProductLimitations(p_AuthorizationHandle As Integer) As ProductPermissions
        Dim value As Integer
        Dim limitations As Integer
        If System.Environment.Is64BitProcess Then
            value = PCT8_GetProductPermissionsVB64(p_AuthorizationHandle, limitations)
        Else
            value = PCT8_GetProductPermissionsVB86(p_AuthorizationHandle, limitations)
        End If
        If Not 0 = value Then
            Throw New Exception("Call to PCT8_GetProductPermissions failed.")
        End If
        Return CType(limitations, ProductPermissions)
    End Function

    Public Shared Function PCT5_GetProductEdition(p_AuthorizationHandle As Integer) As ProductEdition
        Dim value As Integer
        Dim editionCode As Integer
        If System.Environment.Is64BitProcess Then
            value = PCT5_GetProductEditionVB64(p_AuthorizationHandle, editionCode)
        Else
            value = PCT5_GetProductEditionVB86(p_AuthorizationHandle, editionCode)
        End If
        If Not 0 = value Then
            Throw New Exception("Call to PCT5_GetProductEdition failed.")
        End If
        ' The cast keeps any code the native side sends, even one ProductEdition does not define.
        Return CType(editionCode, ProductEdition)
    End Function

    Public Shared Function PCT8_GetProductIsSuite(p_AuthorizationHandle As Integer) As Boolean
        Dim value As Integer
        Dim isSuite As Integer
        If System.Environment.Is64BitProcess Then
            value = PCT8_GetProductIsSuiteVB64(p_AuthorizationHandle, isSuite)
        Else
            value = PCT8_GetProductIsSuiteVB86(p_AuthorizationHandle, isSuite)
        End If
        If Not 0 = value Then
            Throw New Exception("Call to PCT8_GetProductIsSuite failed.")
        End If
        ' Only -1 counts as True. A native 1 would come back as False here, whereas the
        ' maintenance, concurrent and borrowed flags accept any nonzero value.
        Return isSuite = -1
    End Function

    ''' <summary>
    ''' bookName starts as Nothing and is passed ByRef. If the native side hands back a null BSTR,
    ''' the method returns Nothing rather than an empty string.
    ''' </summary>
    Public Shared Function PCT5_GetProductBookName(p_AuthorizationHandle As Integer) As String
        Dim value As Integer
        Dim bookName As String = Nothing
        If System.Environment.Is64BitProcess Then
            value = PCT5_GetProductBookNameVB64(p_AuthorizationHandle, bookName)
        Else
            value = PCT5_GetProductBookNameVB86(p_AuthorizationHandle, bookName)
        End If
        If Not 0 = value Then
            Throw New Exception("Call to PCT5_GetProductBookName failed.")
        End If
        Return bookName
    End Function

    ''' <summary>
    ''' Follows the same ByRef BSTR pattern as the book name, with the same plain Exception on
    ''' failure.
    ''' </summary>
    Public Shared Function PCT5_GetProductCourseName(p_AuthorizationHandle As Integer) As String
        Dim value As Integer
        Dim courseName As String = Nothing
        If System.Environment.Is64BitProcess Then
            value = PCT5_GetProductCourseNameVB64(p_AuthorizationHandle, courseName)
        Else
            value = PCT5_GetProductCourseNameVB86(p_AuthorizationHandle, courseName)
        End If
        If Not 0 = value Then
            Throw New Exception("Call to PCT5_GetProductCourseName failed.")
        End If
        Return courseName
    End Function

    ''' <summary>
    ''' Converts the native flag with a nonzero test, so both -1 and 1 yield True.
    ''' </summary>
    Public Shared Function PCT5_GetProductMaintenanceExpired(p_AuthorizationHandle As Integer) As Boolean
        Dim value As Integer
        Dim maintenanceExpired As Integer
        If System.Environment.Is64BitProcess Then
            value = PCT5_GetProductMaintenanceExpiredVB64(p_AuthorizationHandle, maintenanceExpired)
        Else
            value = PCT5_GetProductMaintenanceExpiredVB86(p_AuthorizationHandle, maintenanceExpired)
        End If
        If Not 0 = value Then
            Throw New Exception("Call to PCT5_GetProductMaintenanceExpired failed.")
        End If
        Return maintenanceExpired <> 0
    End Function

    ''' <summary>
    ''' Returns the entitlement id string as the native call supplied it, possibly Nothing.
    ''' </summary>
    Public Shared Function PCT8_GetProductEntitlementId(p_AuthorizationHandle As Integer) As String
        Dim value As Integer
        Dim entitlementId As String = Nothing
        If System.Environment.Is64BitProcess Then
            value = PCT8_GetProductEntitlementIdVB64(p_AuthorizationHandle, entitlementId)
        Else
            value = PCT8_GetProductEntitlementIdVB86(p_AuthorizationHandle, entitlementId)
        End If
        If Not 0 = value Then
            Throw New Exception("Call to PCT8_GetProductEntitlementId failed.")
        End If
        Return entitlementId
    End Function

    ''' <summary>
    ''' The cast does not check the code against ProductLicenseType's members.
    ''' </summary>
    Public Shared Function PCT5_GetProductType(p_AuthorizationHandle As Integer) As ProductLicenseType
        Dim value As Integer
        Dim theType As Integer
        If System.Environment.Is64BitProcess Then
            value = PCT5_GetProductTypeVB64(p_AuthorizationHandle, theType)
        Else
            value = PCT5_GetProductTypeVB86(p_AuthorizationHandle, theType)
        End If
        If Not 0 = value Then
            Throw New Exception("Call to PCT5_GetProductType failed.")
        End If
        Return CType(theType, ProductLicenseType)
    End Function

    ''' <summary>
    ''' Combines a native call with type conversion. Five outputs pass straight through, and four
    ''' are converted from Integers after the call succeeds.
    ''' </summary>
    Public Shared Sub PCT7_GetProductUpdateAvailability(p_AuthorizationHandle As Integer, p_ExplicitMode As Boolean, ByRef p_ResultStatus As Integer, ByRef p_UpdateVersion As String, ByRef p_BuildNumber As Integer, ByRef p_ProductReleaseDate As PActDateInfo, ByRef p_InternalUpdate As Boolean, ByRef p_DownloadURL As String, ByRef p_MaintenanceStatus As MaintenanceStatus, ByRef p_InstalledProduct As Product, ByRef p_UseUI As Boolean)
        Dim value As Integer
        ' The bootup-versus-explicit choice is sent as 1 for an explicit check and 0 otherwise.
        Dim explicitMode As Integer = If(p_ExplicitMode, 1, 0)
        Dim internalUpdate As Integer
        Dim useUI As Integer
        Dim maintenanceStatus As Integer, installedProduct As Integer
        ' p_ResultStatus, p_UpdateVersion, p_BuildNumber, p_ProductReleaseDate and p_DownloadURL
        ' go straight to the native call by reference. The Boolean and enum outputs go through
        ' Integer locals because their managed types differ from the native Integers.
        If System.Environment.Is64BitProcess Then
            value = PCT7_GetProductUpdateAvailabilityVB64(p_AuthorizationHandle, explicitMode, p_ResultStatus, p_UpdateVersion, p_BuildNumber, p_ProductReleaseDate, internalUpdate, p_DownloadURL, maintenanceStatus, installedProduct, useUI)
        Else
            value = PCT7_GetProductUpdateAvailabilityVB86(p_AuthorizationHandle, explicitMode, p_ResultStatus, p_UpdateVersion, p_BuildNumber, p_ProductReleaseDate, internalUpdate, p_DownloadURL, maintenanceStatus, installedProduct, useUI)
        End If
        If Not 0 = value Then
            Throw New Exception("Call to PCT7_GetProductUpdateAvailability failed.")
        End If
        ' The conversions run only after success. On failure the Boolean and enum outputs keep the
        ' caller's values, while the directly passed outputs hold whatever the native call wrote
        ' before returning.
        p_InternalUpdate = internalUpdate <> 0
        p_MaintenanceStatus = CType(maintenanceStatus, MaintenanceStatus)
        p_InstalledProduct = CType(installedProduct, Product)
        p_UseUI = useUI <> 0
    End Sub

    ''' <summary>
    ''' The progress window is narrowed with ToInt32 just as in checkout, and answer starts as
    ''' Nothing. Failure raises a plain Exception with fixed text.
    ''' </summary>
    Public Shared Function PCT5_ReadStringFromUrl(p_ProgressWindowHandle As IntPtr, p_Url As String, p_MaxMilliSecondsToWait As Integer) As String
        Dim value As Integer
        Dim answer As String = Nothing
        If System.Environment.Is64BitProcess Then
            value = PCT5_ReadStringFromUrlVB64(p_ProgressWindowHandle.ToInt32, p_Url, p_MaxMilliSecondsToWait, answer)
        Else
            value = PCT5_ReadStringFromUrlVB86(p_ProgressWindowHandle.ToInt32, p_Url, p_MaxMilliSecondsToWait, answer)
        End If
        If Not 0 = value Then
            Throw New Exception("Call to PCT5_ReadStringFromUrl failed.")
        End If
        Return answer
    End Function

    Public Shared Function PCT7_IsRunningInVirtualMachine() As Boolean
        ' The initial False is always overwritten by one of the two branches.
        Dim result = False
        If System.Environment.Is64BitProcess Then
            result = PCT7_IsRunningInVirtualMachineVB64() <> 0
        Else
            result = PCT7_IsRunningInVirtualMachineVB86() <> 0
        End If
        Return result
    End Function

    ''' <summary>
    ''' p_HklmHkcuOrBoth is passed unchanged; nothing is validated here and no status is returned.
    ''' </summary>
    Public Shared Sub PCT7_SetLicenseToUseByActivationId(p_ActivationID As String, p_HklmHkcuOrBoth As Integer)
        If System.Environment.Is64BitProcess Then
            PCT7_SetLicenseToUseByActivationIdVB64(p_ActivationID, p_HklmHkcuOrBoth)
        Else
            PCT7_SetLicenseToUseByActivationIdVB86(p_ActivationID, p_HklmHkcuOrBoth)
        End If
    End Sub

    ''' <summary>
    ''' Language comes first here, unlike most wrappers. A nonzero result becomes a localized Pal
    ''' exception through ThrowPalCryptException.
    ''' </summary>
    Public Shared Sub PCT8_ActivateLocalLicense(p_Language As Language, p_LicenseKey As String)
        Dim result As Integer
        If System.Environment.Is64BitProcess Then
            result = PCT8_ActivateLocalLicenseVB64(p_LicenseKey)
        Else
            result = PCT8_ActivateLocalLicenseVB86(p_LicenseKey)
        End If
        If result <> 0 Then
            ThrowPalCryptException(result, p_Language)
        End If
    End Sub

    ''' <summary>
    ''' Has the same error path as activation; the native call receives no arguments.
    ''' </summary>
    Public Shared Sub PCT8_DeactivateLocalLicense(p_Language As Language)
        Dim result As Integer
        If System.Environment.Is64BitProcess Then
            result = PCT8_DeactivateLocalLicenseVB64()
        Else
            result = PCT8_DeactivateLocalLicenseVB86()
        End If
        If result <> 0 Then
            ThrowPalCryptException(result, p_Language)
        End If
    End Sub


    ''' <summary>
    ''' The key and the file path are forwarded as is, and a nonzero handle is turned into a
    ''' localized exception.
    ''' </summary>
    Public Shared Sub PCT8_ActivateLocalLicenseOfflineRequest(p_Language As Language, p_LicenseKey As String, p_FilePath As String)
        Dim result As Integer
        If System.Environment.Is64BitProcess Then
            result = PCT8_ActivateLocalLicenseOfflineRequestVB64(p_LicenseKey, p_FilePath)
        Else
            result = PCT8_ActivateLocalLicenseOfflineRequestVB86(p_LicenseKey, p_FilePath)
        End If
        If result <> 0 Then
            ThrowPalCryptException(result, p_Language)
        End If
    End Sub


    ''' <summary>
    ''' Only the file path is forwarded; failure is reported the same way as the offline request.
    ''' </summary>
    Public Shared Sub PCT8_ActivateLocalLicenseOfflineResponse(p_Language As Language, p_FilePath As String)
        Dim result As Integer
        If System.Environment.Is64BitProcess Then
            result = PCT8_ActivateLocalLicenseOfflineResponseVB64(p_FilePath)
        Else
            result = PCT8_ActivateLocalLicenseOfflineResponseVB86(p_FilePath)
        End If
        If result <> 0 Then
            ThrowPalCryptException(result, p_Language)
        End If
    End Sub


    ''' <summary>
    ''' Forwards the file path and throws through ThrowPalCryptException on a nonzero handle.
    ''' </summary>
    Public Shared Sub PCT8_DeactivateLocalLicenseOfflineRequest(p_Language As Language, p_FilePath As String)
        Dim result As Integer
        If System.Environment.Is64BitProcess Then
            result = PCT8_DeactivateLocalLicenseOfflineRequestVB64(p_FilePath)
        Else
            result = PCT8_DeactivateLocalLicenseOfflineRequestVB86(p_FilePath)
        End If
        If result <> 0 Then
            ThrowPalCryptException(result, p_Language)
        End If
    End Sub

    ''' <summary>
    ''' Runs the activation utility with the given command line.
    ''' </summary>
    ''' <param name="p_CommandLine">Command line for the activation utility</param>
    ''' <param name="p_ConsoleOutputs">output returned from the activation utility</param>
    ''' <param name="p_ErrorOutputs">any error messages returned by the activation utility</param>
    Public Shared Function PCT8_AppActUtil(p_CommandLine As String, ByRef p_ConsoleOutputs As String(), ByRef p_ErrorOutputs As String()) As Integer
        ' A failing HRESULT surfaces as a .NET exception from the import itself, not through
        ' ret_code. p_ConsoleOutputs and p_ErrorOutputs are replaced with the arrays the native
        ' side returns.
        Dim ret_code As Integer
        If System.Environment.Is64BitProcess Then
            ret_code = PCT8_AppActUtilNet64(p_CommandLine, p_ConsoleOutputs, p_ErrorOutputs)
        Else
            ret_code = PCT8_AppActUtilNet86(p_CommandLine, p_ConsoleOutputs, p_ErrorOutputs)
        End If
        Return ret_code
    End Function

    ''' <summary>
    ''' Unlike the dialog call, a nonzero result here throws a localized exception instead of being
    ''' returned.
    ''' </summary>
    Public Shared Sub PCT8_RefreshLicenseVB(p_Language As Language, p_ParentHwnd As IntPtr, p_AuthorizationHandle As Integer, p_RequiredPermissions As ProductPermissions)
        Dim result As Integer
        If System.Environment.Is64BitProcess Then
            result = PCT8_RefreshLicenseVB64(p_ParentHwnd, p_AuthorizationHandle, CInt(p_RequiredPermissions))
        Else
            result = PCT8_RefreshLicenseVB86(p_ParentHwnd, p_AuthorizationHandle, CInt(p_RequiredPermissions))
        End If
        If result <> 0 Then
            ThrowPalCryptException(result, p_Language)
        End If
    End Sub

    ''' <summary>
    ''' There is no exception path; only the Boolean from the format check comes back.
    ''' </summary>
    Public Shared Function CheckActivationIdFormat(p_LicenseKey As String) As Boolean
        Dim result As Boolean
        If System.Environment.Is64BitProcess Then
            result = PCT8_CheckActivationIdFormatVB64(p_LicenseKey)
        Else
            result = PCT8_CheckActivationIdFormatVB86(p_LicenseKey)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the native BOOL directly with no error handling.
    ''' </summary>
    Public Shared Function PCT8_UseCryptlexVerifiedTrials() As Boolean
        Dim result As Boolean
        If System.Environment.Is64BitProcess Then
            result = PCT8_UseCryptlexVerifiedTrialsVB64()
        Else
            result = PCT8_UseCryptlexVerifiedTrialsVB86()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Like the other trial queries, it returns the native BOOL directly.
    ''' </summary>
    Public Shared Function PCT8_CryptlexTrialIsValid() As Boolean
        Dim result As Boolean
        If System.Environment.Is64BitProcess Then
            result = PCT8_CryptlexTrialIsValidVB64()
        Else
            result = PCT8_CryptlexTrialIsValidVB86()
        End If
        Return result
    End Function

    ''' <summary>
    ''' A nonzero native value reads as True; no status code is checked.
    ''' </summary>
    Public Shared Function PCT8_CryptlexTrialIsExpired() As Boolean
        Dim result As Boolean
        If System.Environment.Is64BitProcess Then
            result = PCT8_CryptlexTrialIsExpiredVB64()
        Else
            result = PCT8_CryptlexTrialIsExpiredVB86()
        End If
        Return result
    End Function

    ''' <summary>
    ''' trialID starts as Nothing and is filled by reference. A nonzero status throws before it is
    ''' returned.
    ''' </summary>
    Public Shared Function PCT8_CryptlexTrialId(p_Language As Language) As String
        Dim result As Integer
        Dim trialID As String = Nothing
        If System.Environment.Is64BitProcess Then
            result = PCT8_CryptlexTrialIdVB64(trialID)
        Else
            result = PCT8_CryptlexTrialIdVB86(trialID)
        End If
        If result <> 0 Then
            ThrowPalCryptException(result, p_Language)
        End If
        Return trialID
    End Function

    ''' <summary>
    ''' Returns true if no license of the specified product is found in the registry.
    ''' </summary>
    ''' <param name="productName"></param>
    ''' <param name="productVersion"></param>
    ''' <returns></returns>
    Public Shared Function PCT8_NoLicenseSpecifiedInRegistry(productName As String, productVersion As String) As Boolean
        ' Both strings go out as ANSI, and the Boolean comes straight from the native call with no
        ' error path.
        Dim result As Boolean
        If System.Environment.Is64BitProcess Then
            result = PCT8_NoLicenseSpecifiedInRegistryVB64(productName, productVersion)
        Else
            result = PCT8_NoLicenseSpecifiedInRegistryVB86(productName, productVersion)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Retrieve string value from registry.
    ''' </summary>
    ''' <param name="p_Language">Language id</param>
    ''' <param name="p_Key">Application specific name - identifies your entry</param>
    ''' <param name="p_Item">Name of the item to read</param>
    ''' <returns></returns>
    Public Shared Function PCT8_ReadStringFromRegistry(p_Language As Language, p_Key As String, p_Item As String) As String
        ' The wrapper forwards only key and item; it passes no hive or path of its own. A nonzero
        ' status throws before the value is returned.
        Dim result As Integer
        Dim value As String = Nothing
        If System.Environment.Is64BitProcess Then
            result = PCT8_ReadStringFromRegistryVB64(p_Key, p_Item, value)
        Else
            result = PCT8_ReadStringFromRegistryVB86(p_Key, p_Item, value)
        End If
        If result <> 0 Then
            ThrowPalCryptException(result, p_Language)
        End If
        Return value
    End Function

    ''' <summary>
    ''' Store string value in registry. Pass name as key.
    ''' </summary>
    ''' <param name="p_Language">Language id</param>
    ''' <param name="p_Key">Application specific name - identifies your entry</param>
    ''' <param name="p_Item">Name of the item to write</param>
    ''' <param name="p_Value">The value to store. Only string values can currently be stored</param>
    Public Shared Sub PCT8_WriteStringToRegistry(p_Language As Language, p_Key As String, p_Item As String, p_Value As String)
        ' Forwards all three strings by value and throws a localized exception on a nonzero
        ' status.
        Dim result As Integer
        If System.Environment.Is64BitProcess Then
            result = PCT8_WriteStringToRegistryVB64(p_Key, p_Item, p_Value)
        Else
            result = PCT8_WriteStringToRegistryVB86(p_Key, p_Item, p_Value)
        End If
        If result <> 0 Then
            ThrowPalCryptException(result, p_Language)
        End If
    End Sub

    ''' <summary>
    ''' If the native message id for a failure matches the update-timeout constant, the caller
    ''' receives PalLicenseUpdateTimeOutException instead of PalDisplayableException.
    ''' </summary>
    Public Shared Sub PCT8_UpdateLocalLicense(p_Language As Language, timeOutInSecs As Integer)
        Dim result As Integer
        If System.Environment.Is64BitProcess Then
            result = PCT8_UpdateLocalLicenseVB64(timeOutInSecs)
        Else
            result = PCT8_UpdateLocalLicenseVB86(timeOutInSecs)
        End If
        If result <> 0 Then
            ThrowPalCryptException(result, p_Language)
        End If
    End Sub


    ''' <summary>
    ''' Adds one unless another increment is given. No status comes back, so a bad handle or feature
    ''' name produces no error here.
    ''' </summary>
    Public Shared Sub PCT7_IncrementUsageCount(p_AuthorizationHandle As Integer, p_FeatureName As String, Optional p_Increment As Integer = 1)
        If System.Environment.Is64BitProcess Then
            PCT7_IncrementUsageCountVB64(p_AuthorizationHandle, p_FeatureName, p_Increment)
        Else
            PCT7_IncrementUsageCountVB86(p_AuthorizationHandle, p_FeatureName, p_Increment)
        End If
    End Sub


    ''' <summary>
    ''' Returns the native state as a raw Integer without interpreting or checking it.
    ''' </summary>
    Public Shared Function PCT7_GetSendUsageInfoState(p_AuthorizationHandle As Integer) As Integer
        Dim result As Integer
        If System.Environment.Is64BitProcess Then
            result = PCT7_GetSendUsageInfoStateVB64(p_AuthorizationHandle)
        Else
            result = PCT7_GetSendUsageInfoStateVB86(p_AuthorizationHandle)
        End If
        Return result
    End Function

    Public Shared ReadOnly Property PCT8_GetProductIsBorrowedLicense(p_AuthorizationHandle As Integer) As Boolean
        Get
            Dim value As Integer
            Dim isBorrowedLicense As Integer
            If System.Environment.Is64BitProcess Then
                value = PCT8_GetProductIsBorrowedLicenseVB64(p_AuthorizationHandle, isBorrowedLicense)
            Else
                value = PCT8_GetProductIsBorrowedLicenseVB86(p_AuthorizationHandle, isBorrowedLicense)
            End If
            ' Failure throws a plain Exception with fixed text; on success any nonzero flag counts
            ' as True.
            If Not 0 = value Then
                Throw New Exception("Call to PCT8_GetProductIsBorrowedLicenseVB failed.")
            End If
            Return isBorrowedLicense <> 0
        End Get
    End Property

    ''' <summary>
    ''' Forwards the state unchanged, and no status is returned.
    ''' </summary>
    Public Shared Sub PCT7_SetSendUsageInfoState(p_AuthorizationHandle As Integer, p_State As Integer)
        If System.Environment.Is64BitProcess Then
            PCT7_SetSendUsageInfoStateVB64(p_AuthorizationHandle, p_State)
        Else
            PCT7_SetSendUsageInfoStateVB86(p_AuthorizationHandle, p_State)
        End If
    End Sub

    ''' <summary>
    ''' Obtains the restricted mode
    ''' </summary>
    ''' <param name="p_Language"></param>
    ''' <returns></returns>
    Public Shared Function PCT8_GetRestrictedMode(p_Language As Language) As Integer
        ' returnValue receives the mode while value holds the status handle. The mode is returned
        ' only after the status has been checked.
        Dim returnValue As Integer
        Dim value As Integer
        If System.Environment.Is64BitProcess Then
            value = PCT8_GetRestrictedModeVB64(returnValue)
        Else
            value = PCT8_GetRestrictedModeVB86(returnValue)
        End If
        If value <> 0 Then
            ThrowPalCryptException(value, p_Language)
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Obtains the host name
    ''' </summary>
    ''' <param name="p_Language"></param>
    ''' <returns></returns>
    Public Shared Function PCT8_GetHostName(p_Language As Language) As String
        ' hostName starts as Nothing and is replaced by the native BSTR; a nonzero status throws
        ' first.
        Dim value As Integer
        Dim hostName As String = Nothing
        If System.Environment.Is64BitProcess Then
            value = PCT8_GetHostNameVB64(hostName)
        Else
            value = PCT8_GetHostNameVB86(hostName)
        End If
        If value <> 0 Then
            ThrowPalCryptException(value, p_Language)
        End If
        Return hostName
    End Function

    ''' <summary>
    ''' Obtains the MAC addresses (network hardware addresses) of this computer
    ''' </summary>
    ''' <param name="p_Language"></param>
    ''' <param name="p_PrimaryOnly">primary network interface</param>
    ''' <param name="p_UseSeparator">use separators between the address bytes</param>
    ''' <returns></returns>
    Public Shared Function PCT8_GetMacAddress(p_Language As Language, p_PrimaryOnly As Boolean, p_UseSeparator As Boolean) As String
        ' Both flags are forwarded as given, and the address string is returned only after a zero
        ' status.
        Dim value As Integer
        Dim macAddress As String = Nothing
        If System.Environment.Is64BitProcess Then
            value = PCT8_GetMacAddressVB64(p_PrimaryOnly, p_UseSeparator, macAddress)
        Else
            value = PCT8_GetMacAddressVB86(p_PrimaryOnly, p_UseSeparator, macAddress)
        End If
        If value <> 0 Then
            ThrowPalCryptException(value, p_Language)
        End If
        Return macAddress
    End Function

    ''' <summary>
    ''' Obtains the 'machine fingerprint'
    ''' </summary>
    ''' <param name="p_Language"></param>
    ''' <returns></returns>
    Public Shared Function PCT8_GetMachineFingerprint(p_Language As Language) As String
        ' The fingerprint is returned as the native side produced it, after the status check.
        Dim value As Integer
        Dim fingerprint As String = Nothing
        If System.Environment.Is64BitProcess Then
            value = PCT8_GetMachineFingerprintVB64(fingerprint)
        Else
            value = PCT8_GetMachineFingerprintVB86(fingerprint)
        End If
        If value <> 0 Then
            ThrowPalCryptException(value, p_Language)
        End If
        Return fingerprint
    End Function

    ''' <summary>
    ''' Turns a native error handle into one of three exception types. It uses the localized text
    ''' from the library when the lookup succeeds, and the library's exception name becomes the
    ''' message of the inner PalException. Example: a checkout failure whose message id matches the
    ''' timeout constant raises PalLicenseUpdateTimeOutException even though p_CheckoutCall is True.
    ''' </summary>
    Public Shared Sub ThrowPalCryptException(p_ExceptionHandle As Integer, p_Language As Language, Optional p_CheckoutCall As Boolean = False)
        Dim exceptionNameString As String = Nothing
        Dim methodNameString As String = Nothing
        Dim messageString As String = Nothing
        Dim messageToShow As String = Nothing
        Dim messageId As Integer

        ' A zero handle means no error, so the method returns without throwing. Any nonzero handle
        ' always ends in one of the three throws below.
        If p_ExceptionHandle <> 0 Then
            ' Declared Long while the import returns Integer, so the value simply widens.
            Dim value As Long
            If System.Environment.Is64BitProcess Then
                value = PCT8_GetExceptionInfoVB64(p_ExceptionHandle, CInt(p_Language), exceptionNameString, methodNameString, messageString, messageId)
            Else
                value = PCT8_GetExceptionInfoVB86(p_ExceptionHandle, CInt(p_Language), exceptionNameString, methodNameString, messageString, messageId)
            End If
            ' A zero return from the lookup leaves the generic fixed text. Any other return uses
            ' the message string the library supplied.
            If value = 0 Then
                messageToShow = "A PalCrypt error occurred."
            Else
                messageToShow = messageString
            End If
            ' The timeout id is tested first, so it overrides p_CheckoutCall. exceptionNameString
            ' may be Nothing if the lookup filled nothing, and it then becomes a Nothing message
            ' for the inner PalException.
            If messageId = CRYPTLEX_ERROR_LOCAL_LICENSE_UPDATE_TIMEOUT Then
                Throw New PalLicenseUpdateTimeOutException(messageToShow, New PalException(exceptionNameString))
            ElseIf p_CheckoutCall Then
                Throw New PalLicenseCheckoutException(messageToShow, New PalException(exceptionNameString))
            Else
                Throw New PalDisplayableException(messageToShow, New PalException(exceptionNameString))
            End If
        End If
    End Sub
End Class
