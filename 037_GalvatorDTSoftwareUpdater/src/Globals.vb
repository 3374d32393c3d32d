' Holds the process-wide state that every controller reads and brackets it with library setup and
' teardown. InitializeLibrary must run before any code that logs through g_DebugLog or uses
' g_Context. g_Configuration is not assigned here.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports System.Timers

Module Globals

#Region "Constants and Enumerations"

    Private Const LOG_FILE_NAME As String = "Galvator.SoftwareUpdater.log"

#End Region

#Region "Global Variables"

    ' Globally Accessible Variables
    Public g_Context As SoftwareUpdaterUIContext
    Public g_DebugLog As DebugLog
    Public g_ParentHwnd As System.IntPtr
    Public g_Configuration As SoftwareUpdaterStartupConfiguration
    Public g_Timer As New Timer
    Public g_TempDownloadFullPath As String
    Public g_DownloadFileName As String
    Public g_ActiveForm As GalvatorForm

#End Region

    Public Sub InitializeLibrary(p_Product As Product, p_Version As String, p_ParentHwnd As IntPtr, p_Language As Language)

        Call Library.Initialize()

        ' Open a new product context
        g_Context = New SoftwareUpdaterUIContext(p_Product, p_Version, LOG_FILE_NAME)
        ' The log is the one the new context created, so all later logging goes to LOG_FILE_NAME.
        g_DebugLog = g_Context.DebugLog
        g_DebugLog.WriteText("Galvator.DT.SoftwareUpdater Library Initialization", False)
        g_DebugLog.WriteText("Loaded Galvator.DT.CoreUI", False)

        g_ParentHwnd = p_ParentHwnd
        g_DebugLog.WriteText("ParentHwnd = " & p_ParentHwnd.ToString, False)

    End Sub

    Public Sub FreeLibrary()

        Call Library.Free()
        ' This line logs after Library.Free, so it still relies on g_DebugLog having been set by
        ' InitializeLibrary.
        g_DebugLog.WriteText("Galvator.DT.SoftwareUpdater Library Freed.", False)

    End Sub

End Module
