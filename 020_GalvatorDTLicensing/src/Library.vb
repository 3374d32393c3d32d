' Sets up and tears down the process-wide licensing state (mode, parent window, context, debug
' log, MAC address) that the rest of the library reads. It also hosts the server-manager entry
' point. Initialize must run before anything uses g_Context or g_DebugLog, and Free is its pair.
' StartServerManager and the COM entry points call Initialize first and Free in a Finally block.
' Network-server mode also reads its program directory from the registry and brings up
' PalNetSvrUtil.
Imports System.Reflection
Imports System.IO
Imports System.ServiceProcess
Imports DevExpress
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core

Public Class Library

#Region "Constants"

    ''' <summary>
    ''' Default log name. Initialize derives per-caller log names from it.
    ''' </summary>
    Private Const DebugLogName As String = "Galvator.Licensing.log"

#End Region

#Region "Methods"

#Region "Server Manager"

    Public Shared Sub StartServerManager()

        Dim l_Language As Language
        Dim l_SMMutex As Threading.Mutex = Nothing

        Try
            ' The language comes from the machine-wide NetServer key, with "English" passed as the
            ' fallback value.
            l_Language = Localization.LanguageFromName(RegistryUtil.ReadValue(
                RegistryUtil.GalvatorRootKey(RegistryBranch.LocalMachine) & "\NetServer",
                "Language", "English"))

            ' Initialize library
            Initialize(LibraryMode.NetworkServer, l_Language, IntPtr.Zero)

            ' A named mutex keeps a second server manager from running. WaitOne(0) tests ownership
            ' without blocking and returns False at once if another process holds it.
            l_SMMutex = New Threading.Mutex(False, "PalServerManager")
            If Not l_SMMutex.WaitOne(0, False) Then
                Throw New Exception("Another copy of the Galvator Server Manager is already running.")
            End If

            g_NetworkServer = New NetworkServer()

            ' Show the server manager which cannot raise events
            ServerManagerDialogController.Display()

        Catch ex As Exception
            ' g_DebugLog can still be Nothing here when Initialize threw before creating the
            ' context, for example on a missing Program Directory entry.
            If g_DebugLog IsNot Nothing Then
                g_DebugLog.WriteText("Error: " & ex.Message, False)
            End If
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "DecisionTools Suite Server Manager")

        Finally

            ' The mutex is Nothing when the failure happened before it was created.
            If l_SMMutex IsNot Nothing Then
                l_SMMutex.Dispose()
                l_SMMutex = Nothing
            End If

            Free()

        End Try

    End Sub

#End Region

#Region "Routines For All DT Applications"

    ''' <summary>
    ''' With no caller name, the default log file Galvator.Licensing.log is used.
    ''' </summary>
    Friend Shared Sub Initialize(p_LibraryMode As LibraryMode,
        p_Language As Language, p_ParentHwnd As IntPtr)
        ' Passing Nothing as the caller name keeps the default log name.
        Initialize(p_LibraryMode, p_Language, p_ParentHwnd, Nothing)
    End Sub

    Friend Shared Sub Initialize(p_LibraryMode As LibraryMode,
        p_Language As Language, p_ParentHwnd As IntPtr, p_CallerName As String)

        ' Stored first because Free later decides on g_LibraryMode whether to release
        ' PalNetSvrUtil.
        g_LibraryMode = p_LibraryMode
        g_ParentHwnd = p_ParentHwnd

        Dim l_ProgramRoot As String = Nothing
        ' Only network-server mode needs a program root. Client modes pass Nothing to the context.
        If p_LibraryMode = LibraryMode.NetworkServer Then
            Dim l_RegistryKey As String = RegistryUtil.GalvatorRootKey(RegistryBranch.LocalMachine) & "\NetServer"
            l_ProgramRoot = RegistryUtil.ReadValue(l_RegistryKey, "Program Directory", "")
            ' An empty entry or a missing directory throws to the caller. StartServerManager
            ' catches the exception and shows it in a message box.
            If String.IsNullOrEmpty(l_ProgramRoot) Then Throw New Exception(
                "Registry Key " & l_RegistryKey & " does not contain a 'Program Directory' entry.")
            If Not Directory.Exists(l_ProgramRoot) Then Throw New DirectoryNotFoundException(
                "Missing directory " & l_ProgramRoot)
        End If

        ' Create a context here to use while initializing things
        Dim l_LibraryVersion As String = FileUtil.FileVersion(Assembly.GetExecutingAssembly.Location, 0)
        Dim l_LogName As String = DebugLogName
        ' Example: caller "PalCrypt" turns "Galvator.Licensing.log" into
        ' "Galvator.Licensing_PalCrypt.log". A blank or whitespace caller keeps the default
        ' name.
        If Not String.IsNullOrWhiteSpace(p_CallerName) Then
            l_LogName = DebugLogName.Replace(".log", "") & "_" & p_CallerName & ".log"
        End If
        ' Network-server mode uses the "\NetServer" subkey. The other three modes share
        ' "\PalAct\8.0".
        Dim l_ProductSubKey As String = If(g_LibraryMode = LibraryMode.NetworkServer, "\NetServer", "\PalAct\8.0")
        g_Context = New LicensingUIContext(p_Language, l_LibraryVersion, l_LogName, l_ProductSubKey, l_ProgramRoot)
        ' From here on, every log write goes to the file named by l_LogName.
        g_DebugLog = g_Context.DebugLog

        g_DebugLog.WriteText("Galvator.DT.Licensing Library Initialization", True)
        g_DebugLog.WriteText("Loaded Galvator.DT.CoreUI", False)
        g_DebugLog.WriteText("LibraryMode = " & p_LibraryMode.ToString, False)
        g_DebugLog.WriteText("Language = " & p_Language.ToString, False)
        g_DebugLog.WriteText("ParentHwnd = " & p_ParentHwnd.ToString, False)

        ' The MAC address is computed once per Initialize and cached globally.
        g_FlexNetMacAddress = LMUtil.DetermineFlexNetMacAddress()
        g_DebugLog.WriteText("FlexNetMACAddress = " & g_FlexNetMacAddress, False)

        ' CoreUI starts in every mode, PalNetSvrUtil only in network-server mode. Free mirrors
        ' this order.
        CoreUI.Library.Initialize()
        If p_LibraryMode = LibraryMode.NetworkServer Then
            PalNetSvrUtil.InitializeLibrary()
        End If

        g_DebugLog.WriteCloseIndent()

    End Sub

    ''' <summary>
    ''' Releases the libraries that Initialize started, using the stored mode rather than a
    ''' parameter. The context and globals are left in place.
    ''' </summary>
    Friend Shared Sub Free()

        g_DebugLog.WriteFramedText("Galvator.DT.Licensing.Library.Free", True, True, False)
        CoreUI.Library.Free()
        If g_LibraryMode = LibraryMode.NetworkServer Then PalNetSvrUtil.FreeLibrary()

    End Sub

#End Region

#End Region

End Class
