' Wraps a native 32-bit licensing utility DLL in shared methods for managed callers.
' InitializeLibrary must run first: it loads four DLLs by full path from the product context's
' system directory, then calls the library's own init export. A shared flag turns repeat
' initialization into a no-op until FreeLibrary clears it. Most wrappers call a VB-style export
' that fills a ByRef string or integer and returns 0 on success, and any nonzero code becomes an
' exception. The two DllImport functions instead rely on the runtime to turn a failing HRESULT
' into an exception.
Imports System.Runtime.InteropServices

Class PalNetSvrUtil

#Region "Declarations"

    Private Declare Ansi Function LoadLibrary Lib "kernel32.dll" Alias "LoadLibraryA" (ByVal lpFileName As String) As IntPtr

    ''' <summary>
    ''' Called only from FreeLibrary, and only while the shared flag is set; its return value is
    ''' discarded.
    ''' </summary>
    Public Declare Ansi Function PNS6_FreeLibrary Lib "PalNetSvrUtil8_x86.DLL" Alias "PNS6_FreeLibraryVB" () As Long

    '   Returns the number of activated licenses in a server-based server license.
    Public Declare Ansi Function PNS8_GetActivatedLicenseCountVB Lib "PalNetSvrUtil8_x86.DLL" Alias "PNS8_GetActivatedLicenseCountVB" (ByRef license As PalFlexServerLicenseInfo) As Integer

    Public Declare Ansi Function PNS6_InitLibrary Lib "PalNetSvrUtil8_x86.DLL" Alias "PNS6_InitLibraryVB" () As Long

    '   Returns true if running in a virtual machine.
    Private Declare Ansi Function PNS6_IsRunningInVirtualMachineVB Lib "PalNetSvrUtil8_x86.DLL" Alias "PNS6_IsRunningInVirtualMachineVB" () As Integer

    '   Reads a string from the given URL and returns it as the answer string.  Returns 0 if success.
    Private Declare Ansi Function PNS6_ReadStringFromUrlVB Lib "PalNetSvrUtil8_x86.DLL" Alias "PNS6_ReadStringFromUrlVB" (ByVal progressWindowHandle As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByVal url As String, ByVal maxMilliSecondsToWait As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef answer As String) As Integer

    ''' <summary>
    ''' Takes the new maximum borrow period in days and returns nothing, so this wrapper has no way
    ''' to report a failure.
    ''' </summary>
    Public Declare Ansi Sub PNS6_UpdateOptionsFile Lib "PalNetSvrUtil8_x86.DLL" Alias "PNS6_UpdateOptionsFile" (ByVal p_NewMaxBorrowDays As Integer)

    '   Sets the value of mode to indicate restricted or unrestricted mode.
    Private Declare Ansi Function PNS8_GetRestrictedModeVB Lib "PalNetSvrUtil8_x86.DLL" Alias "PNS8_GetRestrictedModeVB" (ByRef mode As Integer) As Integer

    '   Sets the value of hostName to the name of the machine.
    Private Declare Ansi Function PNS8_GetHostNameVB Lib "PalNetSvrUtil8_x86.DLL" Alias "PNS8_GetHostNameVB" (<MarshalAs(UnmanagedType.BStr)> ByRef hostName As String) As Integer

    '   Sets the value of macAddress to zero or more MAC addresses for this machine as a string.
    Private Declare Ansi Function PNS8_GetMacAddressVB Lib "PalNetSvrUtil8_x86.DLL" Alias "PNS8_GetMacAddressVB" (ByVal p_PrimaryOnly As Boolean, ByVal p_UseSeparator As Boolean, <MarshalAs(UnmanagedType.BStr)> ByRef macAddress As String) As Integer

    '   Sets the value of fingerprint to the machine fingerprint.
    Private Declare Ansi Function PNS8_GetMachineFingerprintVB Lib "PalNetSvrUtil8_x86.DLL" Alias "PNS8_GetMachineFingerprintVB" (<MarshalAs(UnmanagedType.BStr)> ByRef fingerprint As String) As Integer

    ''' <summary>
    ''' PreserveSig False makes the runtime treat the native return as an HRESULT, throw on failure,
    ''' and hand back the SafeArray out-value as an array of license records.
    ''' </summary>
    <DllImport("PalNetSvrUtil8_x86.dll", EntryPoint:="PNS8_GetAllLicenseInfo2Net", PreserveSig:=False)>
    Public Shared Function PNS8_GetAllLicenseInfo2() As <MarshalAs(UnmanagedType.SafeArray)> PalFlexServerLicenseInfo()
    End Function

    ''' <summary>
    ''' Console and error lines come back as BSTR SafeArrays marshalled into the ByRef string
    ''' arrays, and the integer result is passed to the caller unchanged.
    ''' </summary>
    <DllImport("PalNetSvrUtil8_x86.dll", EntryPoint:="PNS8_SvrActUtilNet", PreserveSig:=False)>
    Public Shared Function PNS8_SvrActUtilNet(<MarshalAs(UnmanagedType.LPStr)> ByVal argString As String, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef consoleOutputs As String(), <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef errorOutputs As String()) As Integer
    End Function

#End Region

#Region "Private Member Data"

    ''' <summary>
    ''' Shared by all callers and set only after every DLL load succeeds and the init call returns,
    ''' so a failed InitializeLibrary can be retried.
    ''' </summary>
    Private Shared s_LibraryInitialized As Boolean = False

#End Region

#Region "Public Framework"

    '   Initializes the library.
    Public Shared Sub InitializeLibrary()

        If s_LibraryInitialized Then
            Exit Sub
        End If

        g_DebugLog.WriteText("Initializing PalNetSvrUtil", True)

        '   We require this code to run as a 32-bit process.
        If Environment.Is64BitProcess Then
            ' The native DLLs are x86 builds, so this check fails early, before any LoadLibrary
            ' call is attempted.
            Throw New Exception("The Galvator.DT.Licensing library must be loaded in a 32-bit process.")
        End If

        '   Load the library DLLs that require explicit loading.

        Dim l_SystemFolder As String = DirectCast(g_Context, Galvator.DT.Core.ProductContext).SystemDirectory

        ' Preloading each module by full path means the later name-only binding of the Declare and
        ' DllImport entries finds the module already in the process instead of searching the DLL
        ' path.
        Dim l_DLLPath As String = l_SystemFolder + "\FnpCommsSoap.dll"
        Dim l_Handle As IntPtr = LoadLibrary(l_DLLPath)
        If l_Handle = IntPtr.Zero Then
            Throw New Exception("Unable to load FnpCommsSoap.dll.")
        Else
            g_DebugLog.WriteText("Loaded FnpCommsSoap.dll", False)
        End If

        l_DLLPath = l_SystemFolder + "\FNP_Act_Installer.dll"
        l_Handle = LoadLibrary(l_DLLPath)
        If l_Handle = IntPtr.Zero Then
            Throw New Exception("Unable to load FNP_Act_Installer.dll.")
        Else
            g_DebugLog.WriteText("Loaded FNP_Act_Installer.dll", False)
        End If

        l_DLLPath = l_SystemFolder + "\PalNetSvrUtil8_x86_libFNP.dll"
        l_Handle = LoadLibrary(l_DLLPath)
        If l_Handle = IntPtr.Zero Then
            Throw New Exception("Unable to load PalNetSvrUtil8_x86_libFNP.dll.")
        Else
            g_DebugLog.WriteText("Loaded PalNetSvrUtil8_x86_libFNP.dll", False)
        End If

        l_DLLPath = l_SystemFolder + "\PalNetSvrUtil8_x86.dll"
        l_Handle = LoadLibrary(l_DLLPath)
        If l_Handle = IntPtr.Zero Then
            Throw New Exception("Unable to load PalNetSvrUtil8_x86.dll.")
        Else
            g_DebugLog.WriteText("Loaded PalNetSvrUtil8_x86.dll", False)
        End If

        ' This point is reached only after all four loads succeed, because any failed load has
        ' already thrown.
        Dim l_ReturnCode As Long = PNS6_InitLibrary()
        g_DebugLog.WriteText("Called PNS6_InitLibrary", False)

        g_DebugLog.WriteCloseIndent()

        s_LibraryInitialized = True

    End Sub

    '   Frees the library.
    Public Shared Sub FreeLibrary()
        ' Clearing the flag after the native free lets a later InitializeLibrary call reload and
        ' reinitialize the library.
        If s_LibraryInitialized Then
            PNS6_FreeLibrary()
            s_LibraryInitialized = False
        End If
    End Sub

    Public Shared Function PNS6_ReadStringFromUrl(p_ProgressWindowHandle As IntPtr, p_Url As String, p_MaxMilliSecondsToWait As Integer) As String
        Dim answer As String = Nothing

        ' The handle is narrowed to 32 bits, which is enough in the required 32-bit process. The
        ' answer is filled through the ByRef ANSI BSTR and is returned only when the call reports
        ' 0.
        If PNS6_ReadStringFromUrlVB(p_ProgressWindowHandle.ToInt32(), p_Url, p_MaxMilliSecondsToWait, answer) <> 0 Then
            Throw New Exception("Call to PNS6_ReadStringFromUrlVB failed.")
        End If

        Return answer

    End Function

    Public Shared Function PNS6_IsRunningInVirtualMachine() As Boolean
        Dim l_ReturnValue As Integer
        l_ReturnValue = PNS6_IsRunningInVirtualMachineVB()
        ' Any nonzero native result counts as true, so 1 and -1 both give True.
        Return l_ReturnValue <> 0
    End Function

#End Region

#Region "Public Methods"

    '   Returns restricted mode flag.
    Public Shared Function PNS8_GetRestrictedMode() As Integer
        Dim mode As Integer
        ' The native call writes the mode through the ByRef integer. A nonzero return code throws
        ' instead of returning mode's default value of 0.
        If PNS8_GetRestrictedModeVB(mode) <> 0 Then
            Throw New Exception("Call to PNS8_GetRestrictedMode failed.")
        End If
        Return mode
    End Function

    '   Returns the host name.
    Public Shared Function PNS8_GetHostName() As String
        Dim hostName As String = Nothing
        ' On success the native side fills hostName through a BSTR, so an empty or Nothing result
        ' is returned as is and is not treated as an error.
        If PNS8_GetHostNameVB(hostName) <> 0 Then
            Throw New Exception("Call to PNS8_GetHostName failed.")
        End If
        Return hostName
    End Function

    '   Returns a string of MAC addresses.
    Public Shared Function PNS8_GetMacAddress(p_PrimaryOnly As Boolean, p_UseSeparator As Boolean) As String
        Dim macAddress As String = Nothing
        ' Both flags pass straight through to the native call. Because zero addresses is a valid
        ' result, an empty string returned here still means success.
        If PNS8_GetMacAddressVB(p_PrimaryOnly, p_UseSeparator, macAddress) <> 0 Then
            Throw New Exception("Call to PNS8_GetMacAddress failed.")
        End If
        Return macAddress
    End Function

    '   Returns the machine fingerprint
    Public Shared Function PNS8_GetMachineFingerprint() As String
        Dim fingerprint As String = Nothing
        ' As in the other wrappers, only the return code decides failure, and the fingerprint
        ' string is returned exactly as the native side filled it.
        If PNS8_GetMachineFingerprintVB(fingerprint) <> 0 Then
            Throw New Exception("Call to PNS8_GetMachineFingerprintVB failed.")
        End If
        Return fingerprint
    End Function

#End Region

End Class
