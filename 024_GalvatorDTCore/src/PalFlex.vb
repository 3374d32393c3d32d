' Wraps the native PalFlex licensing library so managed code can initialize it, check a product
' license out and in, query license details and updates, and record usage. Each export is declared
' twice, once for PalFlex8_x86.DLL and once for PalFlex8_x64.DLL, and every wrapper picks one by
' Environment.Is64BitProcess. InitializeLibrary must run first and is reference counted together
' with FreeLibrary through one shared counter. Most queries take the handle from
' PFX8_CheckOutProduct2. They turn a non-zero native status into either a localized exception from
' ThrowPalFlexException or a plain Exception with fixed text.
Option Explicit On
Imports System.Runtime.InteropServices


''' <summary>
''' Holds no instance state: every member is Shared, and the only mutable data is the initialization
''' counter, which all callers in the process share.
''' </summary>
Public Class PalFlex

#Region "Windows API Calls"
    ''' <summary>
    ''' Declared against the ANSI entry point, so the path string is converted to the ANSI code page
    ''' before the call. InitializeLibrary uses it to map the PalFlex DLLs by full path before any
    ''' Declare below is first called, and it discards the returned module handle.
    ''' </summary>
    Private Declare Function LoadLibrary Lib "kernel32.dll" Alias "LoadLibraryA" (ByVal lpFileName As String) As IntPtr
#End Region

#Region "Constants"

    Public Const MAGIC_RETURN_VALUE_DIALOG_CHANGED_LICENSE As Integer = 137

#End Region

#Region "PalFlex DLL Calls"

    ''' <summary>
    ''' Each export is declared twice under the same native alias: the 86 suffix binds to
    ''' PalFlex8_x86.DLL and the 64 suffix to PalFlex8_x64.DLL. A Declare's library is resolved only
    ''' when it is first called, so the DLL for the other bitness is not loaded as long as callers
    ''' go through the wrappers below, which all branch on Environment.Is64BitProcess.
    ''' </summary>
    Private Declare Function PFX5_CheckInProductVB86 Lib "PalFlex8_x86.DLL" Alias "PFX5_CheckInProductVB" (ByVal productHandle As Integer) As Integer
    Private Declare Function PFX5_CheckInProductVB64 Lib "PalFlex8_x64.DLL" Alias "PFX5_CheckInProductVB" (ByVal productHandle As Integer) As Integer

    ''' <summary>
    ''' productHandle is ByRef, so the native side writes the new license handle back through it.
    ''' parentWnd is a 32-bit Integer, which is why the wrapper narrows its IntPtr with ToInt32. The
    ''' string arguments go as ANSI, the default for a Declare without a character-set modifier.
    ''' </summary>
    Private Declare Function PFX8_CheckOutProduct2VB86 Lib "PalFlex8_x86.DLL" Alias "PFX8_CheckOutProduct2VB" (ByVal parentWnd As Integer, _
                                                                               ByVal productName As String, _
                                                                               ByVal productVersion As String, _
                                                                               ByVal languageId As Integer, _
                                                                               ByVal requiredPermissions As Integer, _
                                                                               ByRef productHandle As Integer) As Integer
    Private Declare Function PFX8_CheckOutProduct2VB64 Lib "PalFlex8_x64.DLL" Alias "PFX8_CheckOutProduct2VB" (ByVal parentWnd As Integer, _
                                                                               ByVal productName As String, _
                                                                               ByVal productVersion As String, _
                                                                               ByVal languageId As Integer, _
                                                                               ByVal requiredPermissions As Integer, _
                                                                               ByRef productHandle As Integer) As Integer

    Private Declare Function PFX5_DaysUntilExpirationVB86 Lib "PalFlex8_x86.DLL" Alias "PFX5_DaysUntilExpirationVB" (ByVal p_ProductHandle As Integer, _
                                                                                  ByRef p_DaysUntilExpiration As Integer) As Integer
    Private Declare Function PFX5_DaysUntilExpirationVB64 Lib "PalFlex8_x64.DLL" Alias "PFX5_DaysUntilExpirationVB" (ByVal p_ProductHandle As Integer, _
                                                                                  ByRef p_DaysUntilExpiration As Integer) As Integer

    ''' <summary>
    ''' Unlike the check-out declaration, this one takes the window handle as an IntPtr, so it
    ''' passes at full pointer width with no narrowing. The wrapper hands the native result back to
    ''' its caller instead of treating it as an error code.
    ''' </summary>
    Private Declare Function PFX8_DisplayAuthorizationDialogBoxByHandle86 Lib "PalFlex8_x86.DLL" Alias "PFX8_DisplayAuthorizationDialogBoxByHandle" (ByVal p_ParentHwnd As IntPtr, _
                                                                                                  ByVal p_ProductHandle As Integer, _
                                                                                                  ByVal p_DisplayMode As Integer, _
                                                                                                  ByVal requiredPermissions As Integer, _
                                                                                                  ByRef p_LicenseForAddinWasLost As Integer) As Integer
    Private Declare Function PFX8_DisplayAuthorizationDialogBoxByHandle64 Lib "PalFlex8_x64.DLL" Alias "PFX8_DisplayAuthorizationDialogBoxByHandle" (ByVal p_ParentHwnd As IntPtr, _
                                                                                                  ByVal p_ProductHandle As Integer, _
                                                                                                  ByVal p_DisplayMode As Integer, _
                                                                                                  ByVal requiredPermissions As Integer, _
                                                                                                  ByRef p_LicenseForAddinWasLost As Integer) As Integer

    ''' <summary>
    ''' Declared as returning Long; FreeLibrary stores the value but never reads it.
    ''' </summary>
    Private Declare Function PFX5_FreeLibraryVB86 Lib "PalFlex8_x86.DLL" Alias "PFX5_FreeLibraryVB" () As Long
    Private Declare Function PFX5_FreeLibraryVB64 Lib "PalFlex8_x64.DLL" Alias "PFX5_FreeLibraryVB" () As Long

    ''' <summary>
    ''' AnsiBStr has the marshaler convert the ByRef string to an ANSI BSTR for the call and back
    ''' into a new managed String afterwards, so the native side can return a name of any length.
    ''' </summary>
    Private Declare Function PFX5_GetProductBookNameVB86 Lib "PalFlex8_x86.DLL" Alias "PFX5_GetProductBookNameVB" (ByVal p_ProductHandle As Integer, _
                                                                                 <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_BookName As String) As Integer
    Private Declare Function PFX5_GetProductBookNameVB64 Lib "PalFlex8_x64.DLL" Alias "PFX5_GetProductBookNameVB" (ByVal p_ProductHandle As Integer, _
                                                                                 <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_BookName As String) As Integer

    Private Declare Function PFX5_GetProductCourseNameVB86 Lib "PalFlex8_x86.DLL" Alias "PFX5_GetProductCourseNameVB" (ByVal p_ProductHandle As Integer, _
                                                                                 <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_CourseName As String) As Integer
    Private Declare Function PFX5_GetProductCourseNameVB64 Lib "PalFlex8_x64.DLL" Alias "PFX5_GetProductCourseNameVB" (ByVal p_ProductHandle As Integer, _
                                                                                 <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_CourseName As String) As Integer

    Private Declare Function PFX5_GetProductEditionVB86 Lib "PalFlex8_x86.DLL" Alias "PFX5_GetProductEditionVB" (ByVal productHandle As Integer, _
                                                                                ByRef Edition As Integer) As Integer
    Private Declare Function PFX5_GetProductEditionVB64 Lib "PalFlex8_x64.DLL" Alias "PFX5_GetProductEditionVB" (ByVal productHandle As Integer, _
                                                                                ByRef Edition As Integer) As Integer

    Private Declare Function PFX8_GetProductIsSuiteVB86 Lib "PalFlex8_x86.DLL" Alias "PFX8_GetProductIsSuiteVB" (ByVal productHandle As Integer, _
                                                                                ByRef isSuite As Integer) As Integer
    Private Declare Function PFX8_GetProductIsSuiteVB64 Lib "PalFlex8_x64.DLL" Alias "PFX8_GetProductIsSuiteVB" (ByVal productHandle As Integer, _
                                                                                ByRef isSuite As Integer) As Integer

    ''' <summary>
    ''' Several declarations share this shape: a handle in, one Integer flag out, and an Integer
    ''' status as the function value. The wrappers convert the flag to Boolean only after the status
    ''' comes back as zero.
    ''' </summary>
    Private Declare Function PFX5_GetProductIsConcurrentNetworkLicenseVB86 Lib "PalFlex8_x86.DLL" Alias "PFX5_GetProductIsConcurrentNetworkLicenseVB" (ByVal p_AuthorizationHandle As Integer, _
                                                                                                   ByRef p_IsConcurrentNetworkLicense As Integer) As Integer
    Private Declare Function PFX5_GetProductIsConcurrentNetworkLicenseVB64 Lib "PalFlex8_x64.DLL" Alias "PFX5_GetProductIsConcurrentNetworkLicenseVB" (ByVal p_AuthorizationHandle As Integer, _
                                                                                                   ByRef p_IsConcurrentNetworkLicense As Integer) As Integer

    Private Declare Function PFX7_GetProductIsEnterpriseActivationLicenseVB86 Lib "PalFlex8_x86.DLL" Alias "PFX7_GetProductIsEnterpriseActivationLicenseVB" (ByVal p_AuthorizationHandle As Integer, _
                                                                                                   ByRef p_IsConcurrentNetworkLicense As Integer) As Integer
    Private Declare Function PFX7_GetProductIsEnterpriseActivationLicenseVB64 Lib "PalFlex8_x64.DLL" Alias "PFX7_GetProductIsEnterpriseActivationLicenseVB" (ByVal p_AuthorizationHandle As Integer, _
                                                                                                   ByRef p_IsConcurrentNetworkLicense As Integer) As Integer

    Private Declare Function PFX8_GetProductPermissionsVB86 Lib "PalFlex8_x86.DLL" Alias "PFX8_GetProductPermissionsVB" (ByVal productHandle As Integer, _
                                                                                    ByRef permissions As Integer) As Integer
    Private Declare Function PFX8_GetProductPermissionsVB64 Lib "PalFlex8_x64.DLL" Alias "PFX8_GetProductPermissionsVB" (ByVal productHandle As Integer, _
                                                                                    ByRef permissions As Integer) As Integer

    Private Declare Function PFX5_GetProductMaintenanceExpiredVB86 Lib "PalFlex8_x86.DLL" Alias "PFX5_GetProductMaintenanceExpiredVB" (ByVal p_ProductHandle As Integer, _
                                                                                           ByRef p_MaintenanceExpired As Integer) As Integer
    Private Declare Function PFX5_GetProductMaintenanceExpiredVB64 Lib "PalFlex8_x64.DLL" Alias "PFX5_GetProductMaintenanceExpiredVB" (ByVal p_ProductHandle As Integer, _
                                                                                           ByRef p_MaintenanceExpired As Integer) As Integer

    Private Declare Function PFX5_GetProductSerialNumberVB86 Lib "PalFlex8_x86.DLL" Alias "PFX5_GetProductSerialNumberVB" (ByVal p_ProductHandle As Integer, _
                                                                                     ByRef p_SerialNumber As Integer) As Integer
    Private Declare Function PFX5_GetProductSerialNumberVB64 Lib "PalFlex8_x64.DLL" Alias "PFX5_GetProductSerialNumberVB" (ByVal p_ProductHandle As Integer, _
                                                                                     ByRef p_SerialNumber As Integer) As Integer

    Private Declare Function PFX5_GetProductTypeVB86 Lib "PalFlex8_x86.DLL" Alias "PFX5_GetProductTypeVB" (ByVal productHandle As Integer, _
                                                                             ByRef theType As Integer) As Integer
    Private Declare Function PFX5_GetProductTypeVB64 Lib "PalFlex8_x64.DLL" Alias "PFX5_GetProductTypeVB" (ByVal productHandle As Integer, _
                                                                             ByRef theType As Integer) As Integer

    ''' <summary>
    ''' Apart from the handle, p_BootupOrExplicit is the only input; every other parameter is ByRef
    ''' output. Two of them are ANSI BSTR strings, and p_ProductReleaseDate is filled in place as a
    ''' PActDateInfo. The remaining Integers are converted to Boolean or enum values by the wrapper
    ''' after the call.
    ''' </summary>
    Private Declare Function PFX7_GetProductUpdateAvailabilityVB86 Lib "PalFlex8_x86.DLL" Alias "PFX7_GetProductUpdateAvailabilityVB" (ByVal p_AuthorizationHandle As Integer, _
                                                                                           ByVal p_BootupOrExplicit As Integer, _
                                                                                           ByRef p_ResultStatus As Integer, _
                                                                                           <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_UpdateVersion As String, _
                                                                                           ByRef p_BuildNumber As Integer, _
                                                                                           ByRef p_ProductReleaseDate As PActDateInfo, _
                                                                                           ByRef p_InternalUpdate As Integer, _
                                                                                           <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_DownloadURL As String, _
                                                                                           ByRef p_MaintenanceStatus As Integer, _
                                                                                           ByRef p_InstalledProduct As Integer, _
                                                                                           ByRef p_UseUI As Integer) As Integer
    Private Declare Function PFX7_GetProductUpdateAvailabilityVB64 Lib "PalFlex8_x64.DLL" Alias "PFX7_GetProductUpdateAvailabilityVB" (ByVal p_AuthorizationHandle As Integer, _
                                                                               ByVal p_BootupOrExplicit As Integer, _
                                                                               ByRef p_ResultStatus As Integer, _
                                                                               <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_UpdateVersion As String, _
                                                                               ByRef p_BuildNumber As Integer, _
                                                                               ByRef p_ProductReleaseDate As PActDateInfo, _
                                                                               ByRef p_InternalUpdate As Integer, _
                                                                               <MarshalAs(UnmanagedType.AnsiBStr)> ByRef p_DownloadURL As String, _
                                                                               ByRef p_MaintenanceStatus As Integer, _
                                                                               ByRef p_InstalledProduct As Integer, _
                                                                               ByRef p_UseUI As Integer) As Integer

    ''' <summary>
    ''' Takes no arguments and returns a status code. InitializeLibrary treats any non-zero value as
    ''' an exception id for ThrowPalFlexException.
    ''' </summary>
    Private Declare Function PFX5_InitLibraryVB86 Lib "PalFlex8_x86.DLL" Alias "PFX5_InitLibraryVB" () As Integer
    Private Declare Function PFX5_InitLibraryVB64 Lib "PalFlex8_x64.DLL" Alias "PFX5_InitLibraryVB" () As Integer

    ''' <summary>
    ''' progressWindowHandle is a 32-bit Integer, while the URL goes in and the answer comes back as
    ''' ANSI BSTRs.
    ''' </summary>
    Private Declare Function PFX5_ReadStringFromUrlVB86 Lib "PalFlex8_x86.DLL" Alias "PFX5_ReadStringFromUrlVB" (ByVal progressWindowHandle As Integer, _
                                        <MarshalAs(UnmanagedType.AnsiBStr)> ByVal url As String, _
                                        ByVal maxMilliSecondsToWait As Integer, _
                                        <MarshalAs(UnmanagedType.AnsiBStr)> ByRef answer As String) As Integer
    Private Declare Function PFX5_ReadStringFromUrlVB64 Lib "PalFlex8_x64.DLL" Alias "PFX5_ReadStringFromUrlVB" (ByVal progressWindowHandle As Integer, _
                                        <MarshalAs(UnmanagedType.AnsiBStr)> ByVal url As String, _
                                        ByVal maxMilliSecondsToWait As Integer, _
                                        <MarshalAs(UnmanagedType.AnsiBStr)> ByRef answer As String) As Integer

    ''' <summary>
    ''' Declared Unicode with BStr marshaling, unlike the ANSI string declarations around it, so the
    ''' exception name, method name and message come back as Unicode BSTRs. These supply the text
    ''' that ThrowPalFlexException puts into the exception it throws.
    ''' </summary>
    Private Declare Unicode Function PFX7_GetExceptionInfoVB86 Lib "PalFlex8_x86.DLL" Alias "PFX7_GetExceptionInfoVB" (ByVal exceptionId As Integer, _
                                                       ByVal languageId As Integer, _
                                                       <MarshalAs(UnmanagedType.BStr)> ByRef exceptionNameString As String, _
                                                       <MarshalAs(UnmanagedType.BStr)> ByRef methodNameString As String, _
                                                       <MarshalAs(UnmanagedType.BStr)> ByRef messageString As String) As Integer
    Private Declare Unicode Function PFX7_GetExceptionInfoVB64 Lib "PalFlex8_x64.DLL" Alias "PFX7_GetExceptionInfoVB" (ByVal exceptionId As Integer, _
                                                       ByVal languageId As Integer, _
                                                       <MarshalAs(UnmanagedType.BStr)> ByRef exceptionNameString As String, _
                                                       <MarshalAs(UnmanagedType.BStr)> ByRef methodNameString As String, _
                                                       <MarshalAs(UnmanagedType.BStr)> ByRef messageString As String) As Integer

    ''' <summary>
    ''' Returns a bare Integer with no separate status; the wrapper converts it straight to Boolean.
    ''' </summary>
    Private Declare Function PFX7_IsRunningInVirtualMachineVB86 Lib "PalFlex8_x86.DLL" Alias "PFX7_IsRunningInVirtualMachineVB" () As Integer
    Private Declare Function PFX7_IsRunningInVirtualMachineVB64 Lib "PalFlex8_x64.DLL" Alias "PFX7_IsRunningInVirtualMachineVB" () As Integer

    ''' <summary>
    ''' Declared as a Sub, so the native side returns nothing and the wrapper has no status to
    ''' check.
    ''' </summary>
    Private Declare Sub PFX7_SetLicenseToUseByActivationIdVB86 Lib "PalFlex8_x86.DLL" Alias "PFX7_SetLicenseToUseByActivationIdVB" _
                                        (<MarshalAs(UnmanagedType.AnsiBStr)> ByVal ActivationID As String, ByVal hklmHkcuOrBoth As Integer)
    Private Declare Sub PFX7_SetLicenseToUseByActivationIdVB64 Lib "PalFlex8_x64.DLL" Alias "PFX7_SetLicenseToUseByActivationIdVB" _
                                        (<MarshalAs(UnmanagedType.AnsiBStr)> ByVal ActivationID As String, ByVal hklmHkcuOrBoth As Integer)

    Private Declare Function PFX8_GetProductIsBorrowedLicenseVB86 Lib "PalFlex8_x86.dll" Alias "PFX8_GetProductIsBorrowedLicenseVB" _
                                  (ByVal p_AuthorizationHandle As Integer, _
                                   ByRef p_IsBorrowedLicense As Integer) As Integer
    Private Declare Function PFX8_GetProductIsBorrowedLicenseVB64 Lib "PalFlex8_x64.dll" Alias "PFX8_GetProductIsBorrowedLicenseVB" _
                                  (ByVal p_AuthorizationHandle As Integer, _
                                   ByRef p_IsBorrowedLicense As Integer) As Integer

    Private Declare Function PFX8_RefreshLicenseVB86 Lib "PalFlex8_x86.DLL" Alias "PFX8_RefreshLicenseVB" (ByVal p_ParentHwnd As IntPtr, _
                                                                                       ByVal p_ProductHandle As Integer, _
                                                                                     ByVal requiredPermissions As Integer) As Integer
    Private Declare Function PFX8_RefreshLicenseVB64 Lib "PalFlex8_x64.DLL" Alias "PFX8_RefreshLicenseVB" (ByVal p_ParentHwnd As IntPtr, _
                                                                                       ByVal p_ProductHandle As Integer, _
                                                                                     ByVal requiredPermissions As Integer) As Integer

    ''' <summary>
    ''' The feature name is passed ByRef as a Unicode BSTR. The wrapper takes its own parameter
    ''' ByVal, so only the wrapper's copy is exposed to the native side and the caller's variable is
    ''' untouched.
    ''' </summary>
    Private Declare Sub PFX7_IncrementUsageCountVB86 Lib "PalFlex8_x86.DLL" Alias "PFX7_IncrementUsageCountVB" (ByVal p_ProductHandle As Integer, _
                                                                             <MarshalAs(UnmanagedType.BStr)> ByRef p_FeatureName As String, _
                                                           ByVal p_Count As Integer)
    Private Declare Sub PFX7_IncrementUsageCountVB64 Lib "PalFlex8_x64.DLL" Alias "PFX7_IncrementUsageCountVB" (ByVal p_ProductHandle As Integer, _
                                                                             <MarshalAs(UnmanagedType.BStr)> ByRef p_FeatureName As String, _
                                                            ByVal p_Count As Integer)

    ''' <summary>
    ''' Unlike the queries above, this export returns the state itself as its function value rather
    ''' than a status code.
    ''' </summary>
    Private Declare Function PFX7_GetSendUsageInfoStateVB86 Lib "PalFlex8_x86.DLL" Alias "PFX7_GetSendUsageInfoStateVB" (ByVal productHandle As Integer) As Integer
    Private Declare Function PFX7_GetSendUsageInfoStateVB64 Lib "PalFlex8_x64.DLL" Alias "PFX7_GetSendUsageInfoStateVB" (ByVal productHandle As Integer) As Integer

    Private Declare Sub PFX7_SetSendUsageInfoStateVB86 Lib "PalFlex8_x86.DLL" Alias "PFX7_SetSendUsageInfoStateVB" (ByVal p_ProductHandle As Integer, _
                                                                               ByVal p_State As Integer)
    Private Declare Sub PFX7_SetSendUsageInfoStateVB64 Lib "PalFlex8_x64.DLL" Alias "PFX7_SetSendUsageInfoStateVB" (ByVal p_ProductHandle As Integer, _
                                                                               ByVal p_State As Integer)

    ''' <summary>
    ''' PreserveSig:=False means the native function is expected to return an HRESULT: a failing
    ''' HRESULT is raised as a .NET exception, and the Integer declared here is the native
    ''' function's final out value. The command string goes as an ANSI LPSTR, and both output arrays
    ''' come back as SAFEARRAYs of BSTRs.
    ''' </summary>
    <DllImport("PalFlex8_x86.dll", EntryPoint:="PFX8_AppActUtilNet", PreserveSig:=False)>
    Private Shared Function PFX8_AppActUtilNet86(<MarshalAs(UnmanagedType.LPStr)> ByVal argString As String,
                                                 <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef consoleOutputs() As String,
                                                 <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef errorOutputs() As String) As Integer
    End Function
    <DllImport("PalFlex8_x64.dll", EntryPoint:="PFX8_AppActUtilNet", PreserveSig:=False)>
    Private Shared Function PFX8_AppActUtilNet64(<MarshalAs(UnmanagedType.LPStr)> ByVal argString As String,
                                                 <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef consoleOutputs() As String,
                                                 <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef errorOutputs() As String) As Integer
    End Function

#End Region

#Region "Member Variables"

    ' Structures
    <StructLayout(LayoutKind.Sequential, Pack:=4)> _
    Public Structure PActDateInfo
        ''' <summary>
        ''' Three 16-bit fields laid out in declaration order. With Pack:=4 and only 2-byte members,
        ''' no padding is inserted, giving a six-byte block that the native update query fills for
        ''' p_ProductReleaseDate.
        ''' </summary>
        Public Year As Short
        Public Month As Short
        Public Day As Short
    End Structure

    ' Counters
    Private Shared s_LibraryInitializedCounter As Integer = 0

#End Region

#Region "PalFlex Library Interaction"

    ''' <summary>
    ''' Reference counted through s_LibraryInitializedCounter. Only a call that finds the counter at
    ''' zero loads and initializes the native library, and each successful call adds one, to be
    ''' balanced by FreeLibrary. Trace: the first call runs the native init and leaves 1; a second
    ''' call skips to the increment and leaves 2. If the native init fails, ThrowPalFlexException
    ''' throws before the increment, so the counter stays 0 and the next call retries the full load.
    ''' </summary>
    Public Shared Sub InitializeLibrary(ByVal p_Context As ProductContext)
        Dim result As Integer
        If s_LibraryInitializedCounter = 0 Then
            ' A backslash and the DLL file name are appended to this directory to build each full
            ' load path.
            Dim pfxDllPath As String = ProductInfo.GalvatorSystemDirectory

            ' !!! Load additional library (Windows DLLs, etc.) BEFORE the PalFlex interface !!!
            If Environment.Is64BitProcess Then
                Dim libraryName As String = pfxDllPath + "\PalFlex8_x64.dll"
                ' Loading by full path first makes the later Declare calls, which name the DLL
                ' without a path, bind to this already-loaded module. Windows reuses a loaded
                ' module with the same base name instead of searching for the file again.
                LoadLibrary(libraryName)
            Else ' 32-bit version, side-by-side build
                ' In a 32-bit process, PalFlex8_x86_libFNP.dll is loaded ahead of
                ' PalFlex8_x86.dll, keeping the order the warning above requires. The 64-bit
                ' branch loads no extra file.
                Dim libraryName As String = pfxDllPath + "\PalFlex8_x86_libFNP.dll"
                LoadLibrary(libraryName)
                p_Context.DebugLog.WriteText("LoadLibrary returned for PalFlex8_x86_libFNP.dll")

                libraryName = pfxDllPath + "\PalFlex8_x86.dll"
                LoadLibrary(libraryName)
            End If

            ' Load and initialize PalFlex
            p_Context.DebugLog.WriteText("About to call PFX5_InitLibrary")
            If Environment.Is64BitProcess Then
                result = PFX5_InitLibraryVB64()
            Else
                result = PFX5_InitLibraryVB86()
            End If
            ' The log lines before and after the init call show in the debug log whether
            ' PFX5_InitLibrary returned at all.
            p_Context.DebugLog.WriteText("PFX5_InitLibrary returned")
            ' A non-zero result is the native exception id. ThrowPalFlexException turns it into a
            ' PalDisplayableException with text in p_Context.Language.
            If result <> 0 Then ThrowPalFlexException(result, p_Context.Language)
        End If
        s_LibraryInitializedCounter += 1
    End Sub

    ''' <summary>
    ''' Undoes one InitializeLibrary call. Trace: with the counter at 2, a call leaves 1 and keeps
    ''' the native library running; the next call reaches 0 and calls PFX5_FreeLibrary for the
    ''' current bitness. With the counter already at 0, the call does nothing, so extra calls cannot
    ''' drive it negative.
    ''' </summary>
    Public Shared Sub FreeLibrary()
        Dim result As Long
        If s_LibraryInitializedCounter <> 0 Then
            s_LibraryInitializedCounter -= 1
            If s_LibraryInitializedCounter = 0 Then
                ' Free PalFlex
                If Environment.Is64BitProcess Then
                    ' The native result is stored in result but never read, so no exception is
                    ' raised here whatever the native side returns.
                    result = PFX5_FreeLibraryVB64()
                Else
                    result = PFX5_FreeLibraryVB86()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Releases a handle obtained from PFX8_CheckOutProduct2. A non-zero result goes through
    ''' ThrowPalFlexException and surfaces as a PalDisplayableException.
    ''' </summary>
    Public Shared Sub PFX5_CheckInProduct(ByVal p_AuthorizationHandle As Integer, ByVal p_Language As Language)
        Dim result As Integer
        If Environment.Is64BitProcess Then
            result = PFX5_CheckInProductVB64(p_AuthorizationHandle)
        Else
            result = PFX5_CheckInProductVB86(p_AuthorizationHandle)
        End If
        If result <> 0 Then ThrowPalFlexException(result, p_Language)
    End Sub

    ''' <summary>
    ''' Obtains the license handle that every product query below takes. handle starts at 0 and is
    ''' returned only when the native call reports zero. On failure, ThrowPalFlexException is called
    ''' with p_CheckoutCall True, so the caller gets a PalLicenseCheckoutException rather than a
    ''' PalDisplayableException. p_Language and requiredPermissions are enums converted implicitly
    ''' to the native Integer parameters.
    ''' </summary>
    Public Shared Function PFX8_CheckOutProduct2(ByVal p_ParentHwnd As IntPtr, ByVal p_ProductName As String, ByVal p_ProductVersion As String, _
                                                    ByVal requiredPermissions As ProductPermissions, _
                                                    ByVal p_Language As Language) As Integer
        Dim result As Integer
        Dim handle As Integer
        If Environment.Is64BitProcess Then
            ' ToInt32 narrows the window handle to the native 32-bit parameter even in the 64-bit
            ' branch. In a 64-bit process, ToInt32 throws OverflowException for a handle value
            ' that does not fit in 32 bits.
            result = PFX8_CheckOutProduct2VB64(p_ParentHwnd.ToInt32, p_ProductName, p_ProductVersion, p_Language, _
                              requiredPermissions, handle)
        Else
            result = PFX8_CheckOutProduct2VB86(p_ParentHwnd.ToInt32, p_ProductName, p_ProductVersion, p_Language, _
                              requiredPermissions, handle)
        End If
        If result <> 0 Then ThrowPalFlexException(result, p_Language, True)
        Return handle
    End Function

    ''' <summary>
    ''' Returns the day count written by the native call. On a non-zero status it throws a plain
    ''' Exception with fixed text, so the native error id is not passed on and no localized message
    ''' is looked up.
    ''' </summary>
    Public Shared Function PFX5_DaysUntilExpiration(ByVal p_AuthorizationHandle As Integer) As Integer
        Dim result As Integer
        Dim days As Integer
        If Environment.Is64BitProcess Then
            result = PFX5_DaysUntilExpirationVB64(p_AuthorizationHandle, days)
        Else
            result = PFX5_DaysUntilExpirationVB86(p_AuthorizationHandle, days)
        End If
        If result <> 0 Then
            Throw New Exception("Call to PFX5_DaysUntilExpiration failed.")
        End If
        Return days
    End Function

    ''' <summary>
    ''' Returns the native result without checking it, leaving its meaning to the caller.
    ''' p_LicenseForAddinWasLost is ByRef through to the native call, so the value the native side
    ''' writes ends up in the caller's variable.
    ''' </summary>
    Public Shared Function PFX8_DisplayAuthorizationDialogBoxByHandle(ByVal p_ParentHwnd As IntPtr, _
                                                                      ByVal p_AuthorizationHandle As Integer, _
                                                                      ByVal p_DisplayMode As Integer, _
                                                                      ByVal p_RequiredPermissions As ProductPermissions, _
                                                                      ByRef p_LicenseForAddinWasLost As Integer) As Integer
        Dim result As Integer
        If Environment.Is64BitProcess Then
            result = PFX8_DisplayAuthorizationDialogBoxByHandle64(p_ParentHwnd, p_AuthorizationHandle, _
                                                                  p_DisplayMode, p_RequiredPermissions, p_LicenseForAddinWasLost)
        Else
            result = PFX8_DisplayAuthorizationDialogBoxByHandle86(p_ParentHwnd, p_AuthorizationHandle, _
                                                                  p_DisplayMode, p_RequiredPermissions, p_LicenseForAddinWasLost)
        End If
        Return result
    End Function

    ''' <summary>
    ''' A parameterized read-only property whose every read makes a fresh native call; nothing is
    ''' cached. The Integer flag converts implicitly to Boolean, so 0 reads as False and any other
    ''' value, such as 1 or -1, reads as True. A non-zero status throws a plain Exception.
    ''' </summary>
    Public Shared ReadOnly Property PFX8_GetProductIsBorrowedLicense(ByVal p_AuthorizationHandle As Integer) As Boolean
        Get
            Dim result As Integer
            Dim retval As Integer

            If Environment.Is64BitProcess Then
                result = PFX8_GetProductIsBorrowedLicenseVB64(p_AuthorizationHandle, retval)
            Else
                result = PFX8_GetProductIsBorrowedLicenseVB86(p_AuthorizationHandle, retval)
            End If

            If result <> 0 Then
                Throw New Exception("Call to PFX8_GetProductIsBorrowedLicenseVB failed.")
            End If
            Return retval
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as PFX8_GetProductIsBorrowedLicense: a fresh native call on each read, any
    ''' non-zero flag means True, and a non-zero status throws a plain Exception.
    ''' </summary>
    Public Shared ReadOnly Property PFX5_GetProductIsConcurrentNetworkLicense(ByVal p_AuthorizationHandle As Integer) As Boolean
        Get
            Dim result As Integer
            Dim retval As Integer

            If Environment.Is64BitProcess Then
                result = PFX5_GetProductIsConcurrentNetworkLicenseVB64(p_AuthorizationHandle, retval)
            Else
                result = PFX5_GetProductIsConcurrentNetworkLicenseVB86(p_AuthorizationHandle, retval)
            End If

            If result <> 0 Then
                Throw New Exception("Call to PFX5_GetProductIsConcurrentNetworkLicenseVB failed.")
            End If
            Return retval
        End Get
    End Property

    ''' <summary>
    ''' Same pattern again: a fresh native call per read, a non-zero flag becomes True, and a
    ''' failing status throws a plain Exception.
    ''' </summary>
    Public Shared ReadOnly Property PFX7_GetProductIsEnterpriseActivationLicenseVB(ByVal p_AuthorizationHandle As Integer) As Boolean
        Get
            Dim result As Integer
            Dim retval As Integer

            If Environment.Is64BitProcess Then
                result = PFX7_GetProductIsEnterpriseActivationLicenseVB64(p_AuthorizationHandle, retval)
            Else
                result = PFX7_GetProductIsEnterpriseActivationLicenseVB86(p_AuthorizationHandle, retval)
            End If

            If result <> 0 Then
                Throw New Exception("Call to PFX7_GetProductIsEnterpriseActivationLicenseVB failed.")
            End If
            Return retval
        End Get
    End Property

    ''' <summary>
    ''' Reads the value through the PFX8_GetProductPermissions export and returns it as
    ''' ProductPermissions by implicit conversion. The integer is not checked against the enum's
    ''' defined members, so whatever the native side writes comes through unchanged.
    ''' </summary>
    Public Shared Function PFX5_GetProductLimitations(ByVal p_AuthorizationHandle As Integer) As ProductPermissions
        Dim result As Integer
        Dim permissions As Integer
        If Environment.Is64BitProcess Then
            result = PFX8_GetProductPermissionsVB64(p_AuthorizationHandle, permissions)
        Else
            result = PFX8_GetProductPermissionsVB86(p_AuthorizationHandle, permissions)
        End If
        If result <> 0 Then
            Throw New Exception("Call to PFX8_GetProductPermissions failed.")
        End If
        Return permissions
    End Function

    ''' <summary>
    ''' Same conversion as PFX5_GetProductLimitations, here into ProductEdition: the native integer
    ''' is returned as is, whether or not it names a defined member.
    ''' </summary>
    Public Shared Function PFX5_GetProductEdition(ByVal p_AuthorizationHandle As Integer) As ProductEdition
        Dim result As Integer
        Dim edition As Integer
        If Environment.Is64BitProcess Then
            result = PFX5_GetProductEditionVB64(p_AuthorizationHandle, edition)
        Else
            result = PFX5_GetProductEditionVB86(p_AuthorizationHandle, edition)
        End If
        If result <> 0 Then
            Throw New Exception("Call to PFX5_GetProductEdition failed.")
        End If
        Return edition
    End Function

    ''' <summary>
    ''' Unlike the Boolean properties above, only a native value of exactly -1 yields True here, -1
    ''' being the integer form of True in VB. A native 1, or any other non-zero value, returns
    ''' False.
    ''' </summary>
    Public Shared Function PFX8_GetProductIsSuite(ByVal p_AuthorizationHandle As Integer) As Boolean
        Dim result As Integer
        Dim issuite As Integer
        If Environment.Is64BitProcess Then
            result = PFX8_GetProductIsSuiteVB64(p_AuthorizationHandle, issuite)
        Else
            result = PFX8_GetProductIsSuiteVB86(p_AuthorizationHandle, issuite)
        End If
        If result <> 0 Then
            Throw New Exception("Call to PFX8_GetProductIsSuite failed.")
        End If
        Return issuite = -1
    End Function

    ''' <summary>
    ''' BookName starts as Nothing and receives the string the native side returns through the ANSI
    ''' BSTR.
    ''' </summary>
    Public Shared Function PFX5_GetProductBookName(ByVal p_AuthorizationHandle As Integer) As String
        Dim result As Integer
        Dim BookName As String = Nothing
        If Environment.Is64BitProcess Then
            result = PFX5_GetProductBookNameVB64(p_AuthorizationHandle, BookName)
        Else
            result = PFX5_GetProductBookNameVB86(p_AuthorizationHandle, BookName)
        End If
        If result <> 0 Then
            Throw New Exception("Call to PFX5_GetProductBookName failed.")
        End If
        Return BookName
    End Function

    ''' <summary>
    ''' Same shape as PFX5_GetProductBookName, using the course-name export.
    ''' </summary>
    Public Shared Function PFX5_GetProductCourseName(ByVal p_AuthorizationHandle As Integer) As String
        Dim result As Integer
        Dim CourseName As String = Nothing
        If Environment.Is64BitProcess Then
            result = PFX5_GetProductCourseNameVB64(p_AuthorizationHandle, CourseName)
        Else
            result = PFX5_GetProductCourseNameVB86(p_AuthorizationHandle, CourseName)
        End If
        If result <> 0 Then
            Throw New Exception("Call to PFX5_GetProductBookName failed.")
        End If
        Return CourseName
    End Function

    ''' <summary>
    ''' The native Integer converts implicitly to Boolean, so any non-zero value returns True.
    ''' </summary>
    Public Shared Function PFX5_GetProductMaintenanceExpired(ByVal p_AuthorizationHandle As Integer) As Boolean
        Dim result As Integer
        Dim expired As Integer
        If Environment.Is64BitProcess Then
            result = PFX5_GetProductMaintenanceExpiredVB64(p_AuthorizationHandle, expired)
        Else
            result = PFX5_GetProductMaintenanceExpiredVB86(p_AuthorizationHandle, expired)
        End If
        If result <> 0 Then
            Throw New Exception("Call to PFX5_GetProductMaintenanceExpired failed.")
        End If
        Return expired
    End Function

    ''' <summary>
    ''' The serial number comes back as a 32-bit Integer, not a string.
    ''' </summary>
    Public Shared Function PFX5_GetProductSerialNumber(ByVal p_AuthorizationHandle As Integer) As Integer
        Dim result As Integer
        Dim SerialNumber As Integer
        If Environment.Is64BitProcess Then
            result = PFX5_GetProductSerialNumberVB64(p_AuthorizationHandle, SerialNumber)
        Else
            result = PFX5_GetProductSerialNumberVB86(p_AuthorizationHandle, SerialNumber)
        End If
        If result <> 0 Then
            Throw New Exception("Call to PFX5_GetProductSerialNumber failed.")
        End If
        Return SerialNumber
    End Function

    ''' <summary>
    ''' Returns the native integer as ProductLicenseType by implicit conversion, without checking
    ''' that it is a defined member.
    ''' </summary>
    Public Shared Function PFX5_GetProductType(ByVal p_AuthorizationHandle As Integer) As ProductLicenseType
        Dim result As Integer
        Dim licenseType As Integer
        If Environment.Is64BitProcess Then
            result = PFX5_GetProductTypeVB64(p_AuthorizationHandle, licenseType)
        Else
            result = PFX5_GetProductTypeVB86(p_AuthorizationHandle, licenseType)
        End If
        If result <> 0 Then
            Throw New Exception("Call to PFX5_GetProductType failed.")
        End If
        Return licenseType
    End Function

    ''' <summary>
    ''' Bridges the managed parameter types to the all-Integer native signature. Booleans and enums
    ''' are staged in Integer locals because the native side writes 32-bit integers, and they are
    ''' copied to the caller's parameters only after a zero status. The strings, build number,
    ''' release date and p_ResultStatus are forwarded ByRef directly.
    ''' </summary>
    Public Shared Sub PFX7_GetProductUpdateAvailability( _
                    ByVal p_AuthorizationHandle As Integer, _
                    ByVal p_ExplicitMode As Boolean, _
                    ByRef p_ResultStatus As Integer, _
                    ByRef p_UpdateVersion As String, _
                    ByRef p_BuildNumber As Integer, _
                    ByRef p_ProductReleaseDate As PActDateInfo, _
                    ByRef p_InternalUpdate As Boolean, _
                    ByRef p_DownloadURL As String, _
                    ByRef p_MaintenanceStatus As MaintenanceStatus, _
                    ByRef p_InstalledProduct As Product, _
                    ByRef p_UseUI As Boolean)
        Dim result As Integer
        Dim iP_InternalUpdate As Integer
        Dim iP_UseUI As Integer
        ' The explicit-mode flag is sent as 1 for True and 0 for False, not VB's -1 for True.
        Dim iP_ExplicitMode As Integer = If(p_ExplicitMode, 1, 0)
        Dim iP_MaintenanceStatus As Integer
        Dim iP_InstalledProduct1 As Integer


        If Environment.Is64BitProcess Then
            result = PFX7_GetProductUpdateAvailabilityVB64(
                        p_AuthorizationHandle, iP_ExplicitMode, p_ResultStatus, p_UpdateVersion, p_BuildNumber,
                        p_ProductReleaseDate, iP_InternalUpdate, p_DownloadURL, iP_MaintenanceStatus,
                        iP_InstalledProduct1, iP_UseUI)

        Else
            result = PFX7_GetProductUpdateAvailabilityVB86(
                        p_AuthorizationHandle, iP_ExplicitMode, p_ResultStatus, p_UpdateVersion, p_BuildNumber,
                        p_ProductReleaseDate, iP_InternalUpdate, p_DownloadURL, iP_MaintenanceStatus,
                        iP_InstalledProduct1, iP_UseUI)
        End If
        ' Throwing here skips the conversions below, so on failure p_InternalUpdate,
        ' p_MaintenanceStatus, p_InstalledProduct and p_UseUI keep whatever values the caller
        ' passed in.
        If result <> 0 Then
            Throw New Exception("Call to PFX7_GetProductUpdateAvailability failed.")
        End If

        ' Integer to Boolean conversion: 0 becomes False and any other value True, so a native 1
        ' and a native -1 both give True. The two enum outputs take the native integer unchecked.
        p_InternalUpdate = iP_InternalUpdate
        p_MaintenanceStatus = iP_MaintenanceStatus
        p_InstalledProduct = iP_InstalledProduct1
        p_UseUI = iP_UseUI
    End Sub

    ''' <summary>
    ''' The window handle is narrowed with ToInt32, as in PFX8_CheckOutProduct2. p_Result starts as
    ''' Nothing and receives the text read from p_Url. A non-zero status throws a plain Exception,
    ''' so no answer is returned in that case.
    ''' </summary>
    Public Shared Function PFX5_ReadStringFromUrl(ByVal p_ProgressWindowHandle As IntPtr, ByVal p_Url As String, ByVal p_MaxMilliSecondsToWait As Integer) As String
        Dim result As Integer
        Dim p_Result As String = Nothing
        If Environment.Is64BitProcess Then
            result = PFX5_ReadStringFromUrlVB64(p_ProgressWindowHandle.ToInt32, p_Url, p_MaxMilliSecondsToWait, p_Result)
        Else
            result = PFX5_ReadStringFromUrlVB86(p_ProgressWindowHandle.ToInt32, p_Url, p_MaxMilliSecondsToWait, p_Result)
        End If

        If result <> 0 Then
            Throw New Exception("Call to PFX5_ReadStringFromUrl failed.")
        End If
        Return p_Result
    End Function

    ''' <summary>
    ''' Calls the native export without parentheses and converts its Integer to Boolean, so any
    ''' non-zero value means True.
    ''' </summary>
    Public Shared Function PFX7_IsRunningInVirtualMachine() As Boolean
        If Environment.Is64BitProcess Then
            Return PFX7_IsRunningInVirtualMachineVB64
        End If
        Return PFX7_IsRunningInVirtualMachineVB86
    End Function

    ''' <summary>
    ''' p_HklmHkcuOrBoth is passed through unchanged. The native routine is a Sub, so this wrapper
    ''' has no result to check and raises no PalFlex exception.
    ''' </summary>
    Public Shared Sub PFX7_SetLicenseToUseByActivationId(ByVal p_ActivationID As String, ByVal p_HklmHkcuOrBoth As Integer)
        If Environment.Is64BitProcess Then
            PFX7_SetLicenseToUseByActivationIdVB64(p_ActivationID, p_HklmHkcuOrBoth)
        Else ' to 32 bit
            PFX7_SetLicenseToUseByActivationIdVB86(p_ActivationID, p_HklmHkcuOrBoth)
        End If
    End Sub

    ''' <summary>
    ''' Returns the value produced by PreserveSig:=False marshaling, which is the native out value;
    ''' a failing HRESULT surfaces as a .NET exception from the call itself. Both arrays are ByRef,
    ''' so the caller's variables receive the arrays the native side returns.
    ''' </summary>
    Public Shared Function PFX8_AppActUtil( _
                            ByVal p_CommandLine As String, _
                            ByRef p_ConsoleOutputs() As String, _
                            ByRef p_ErrorOutputs() As String) As Integer
        If Environment.Is64BitProcess Then
            PFX8_AppActUtil = PFX8_AppActUtilNet64(p_CommandLine, p_ConsoleOutputs, p_ErrorOutputs)
        Else ' to 32 bit
            PFX8_AppActUtil = PFX8_AppActUtilNet86(p_CommandLine, p_ConsoleOutputs, p_ErrorOutputs)
        End If
    End Function

    ''' <summary>
    ''' A non-zero result becomes a PalDisplayableException via ThrowPalFlexException, the same path
    ''' as check-in. The window handle keeps full pointer width here.
    ''' </summary>
    Public Shared Sub PFX8_RefreshLicenseVB(ByVal p_Language As Language, ByVal p_ParentHwnd As IntPtr, _
                                                        ByVal p_AuthorizationHandle As Integer, ByVal p_RequiredPermissions As ProductPermissions)
        Dim result As Integer
        If Environment.Is64BitProcess Then
            result = PFX8_RefreshLicenseVB64(p_ParentHwnd, p_AuthorizationHandle, _
                                                            p_RequiredPermissions)
        Else
            result = PFX8_RefreshLicenseVB86(p_ParentHwnd, p_AuthorizationHandle, _
                                                            p_RequiredPermissions)
        End If
        If result <> 0 Then ThrowPalFlexException(result, p_Language)
    End Sub

    ''' <summary>
    ''' p_Increment defaults to 1, so a call without it adds one use of p_FeatureName. The native
    ''' routine returns nothing, so no failure is reported from here.
    ''' </summary>
    Public Shared Sub PFX7_IncrementUsageCount(ByVal p_AuthorizationHandle As Integer, ByVal p_FeatureName As String, _
                                               Optional p_Increment As Integer = 1)
        If Environment.Is64BitProcess Then
            PFX7_IncrementUsageCountVB64(p_AuthorizationHandle, p_FeatureName, p_Increment)
        Else
            PFX7_IncrementUsageCountVB86(p_AuthorizationHandle, p_FeatureName, p_Increment)
        End If
    End Sub

    ''' <summary>
    ''' Returns the native state integer unchanged, with no status check.
    ''' </summary>
    Public Shared Function PFX7_GetSendUsageInfoState(ByVal p_AuthorizationHandle As Integer) As Integer
        If Environment.Is64BitProcess Then
            PFX7_GetSendUsageInfoState = PFX7_GetSendUsageInfoStateVB64(p_AuthorizationHandle)
        Else
            PFX7_GetSendUsageInfoState = PFX7_GetSendUsageInfoStateVB86(p_AuthorizationHandle)
        End If
    End Function

    ''' <summary>
    ''' p_State is passed through as given, and the native Sub reports nothing back.
    ''' </summary>
    Public Shared Sub PFX7_SetSendUsageInfoState(ByVal p_AuthorizationHandle As Integer, ByVal p_State As Integer)
        If Environment.Is64BitProcess Then
            PFX7_SetSendUsageInfoStateVB64(p_AuthorizationHandle, p_State)
        Else
            PFX7_SetSendUsageInfoStateVB86(p_AuthorizationHandle, p_State)
        End If
    End Sub

#End Region

#Region " Exception Handler "

    ''' <summary>
    ''' Turns a non-zero native exception id into a managed exception; with p_ExceptionHandle at 0
    ''' it returns without throwing. PFX7_GetExceptionInfo fills the name, method name and message
    ''' in the language p_Language. The message becomes the outer exception's text, and the name
    ''' goes into an inner PalException. p_CheckoutCall selects PalLicenseCheckoutException, used by
    ''' PFX8_CheckOutProduct2, over PalDisplayableException, used by the other callers.
    ''' </summary>
    Public Shared Sub ThrowPalFlexException(ByVal p_ExceptionHandle As Integer, ByVal p_Language As Language, Optional ByVal p_CheckoutCall As Boolean = False)
        Dim result As Long
        Dim exceptionName As String = Nothing
        Dim methodName As String = Nothing
        Dim exceptionMessage As String = Nothing
        Dim fullMessage As String = Nothing
        If p_ExceptionHandle <> 0 Then
            If Environment.Is64BitProcess Then
                result = PFX7_GetExceptionInfoVB64(p_ExceptionHandle, p_Language, exceptionName, methodName, exceptionMessage)
            Else
                result = PFX7_GetExceptionInfoVB86(p_ExceptionHandle, p_Language, exceptionName, methodName, exceptionMessage)
            End If
            ' When PFX7_GetExceptionInfo returns 0, the fixed message is used instead of
            ' exceptionMessage; any other return uses the native message as is. exceptionName goes
            ' into the inner PalException in both cases and starts out as Nothing.
            If result = 0 Then
                fullMessage = "A PalFlex error occurred."
            Else
                fullMessage = exceptionMessage
            End If
            If p_CheckoutCall Then
                Throw New PalLicenseCheckoutException(fullMessage, New PalException(exceptionName))
            Else
                Throw New PalDisplayableException(fullMessage, New PalException(exceptionName))
            End If
        End If
    End Sub

#End Region

End Class
