' Hosts the COM-visible entry points that set up and release the process-wide globals (debug log,
' product context, native context and HVars handle), and builds the two controllers from
' configuration objects read back from a temp file. Both public initializers funnel into
' InitializeShared, and ProductContext returns Nothing until one of them has run. Shutdown undoes
' that setup in close to reverse order.
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Native
Imports Galvator.Risk.Main

<ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(True)> _
Public Class Library

    Public Declare Function SetProcessDPIAware Lib "user32.dll" () As Boolean

    Public Sub Initialize(ByVal p_HVars As Integer)
        InitializeShared(p_HVars)
    End Sub

    ''' <param name="p_DebugLog">An instance of a debug log to use. Otherwise null should be given for a default
    ''' log object.</param>
    Public Sub InitializeDoNet(ByVal p_HVars As Integer, ByVal p_DebugLog As DebugLog)
        InitializeShared(p_HVars, p_DebugLog)
    End Sub

    ''' <summary>
    ''' Order matters here. A null log falls back to RiskProgress.log, enabled according to the
    ''' registry setting. The product context is then built with that log. The native library is
    ''' initialized before the LibContext that wraps p_HVars. EvLib is initialized last, once the
    ''' product context exists.
    ''' </summary>
    Private Sub InitializeShared(ByVal p_HVars As Integer, Optional ByVal p_DebugLog As DebugLog = Nothing)
        SetProcessDPIAware()

        if (p_DebugLog Is Nothing) Then
            g_DebugLog = New DebugLog("RiskProgress.log", LogEnabledState.UseRegistrySetting)
        Else
            g_DebugLog = p_DebugLog
        End If

        g_ProductContext = New WinFormsProductContext(Product.Risk, New ProductVersion(8, 0, 0, 0, ""), g_DebugLog, Nothing)

        Galvator.DT.Native.Library.Initialize()
        g_NativeContext = New LibContext(p_HVars)

        Galvator.DT.CoreUI.Library.Initialize()
        g_HVars = p_HVars

        EvLib.InitializeLibrary(g_ProductContext)
    End Sub

    ''' <summary>
    ''' Each disposal is guarded and its field cleared, so a repeated call skips the disposals.
    ''' EvLib is freed before the native context is disposed and before the native library is freed.
    ''' </summary>
    Public Sub Shutdown()
        If g_ProductContext IsNot Nothing Then
            g_ProductContext.Dispose()
            g_ProductContext = Nothing
        End If

        g_DebugLog = Nothing

        EvLib.FreeLibrary()

        If g_NativeContext IsNot Nothing Then
            g_NativeContext.Dispose()
            g_NativeContext = Nothing
        End If

        Galvator.DT.Native.Library.Free()

        Galvator.DT.CoreUI.Library.Free()
    End Sub

    Public ReadOnly Property ProductContext As WinFormsProductContext
        Get
            Return g_ProductContext
        End Get
    End Property

    Public Function CreateProgressWindowController() As ProgressWindowController
        ' The configuration comes from a temp file through SerializationUtil rather than as a
        ' parameter, and DirectCast throws if the object read is of another type.
        Dim l_ProgressWindowConfiguration As ProgressWindowStartupConfiguration = _
            DirectCast(SerializationUtil.DeserializeObjectFromTempFile(GetType(ProgressWindowStartupConfiguration), True), ProgressWindowStartupConfiguration)

        Dim l_Controller As New ProgressWindowController(l_ProgressWindowConfiguration)
        ' Unlike the watcher controller, the progress controller is made visible before it is
        ' returned.
        l_Controller.Visible = True
        Return l_Controller

    End Function

    Public Function CreateWatcherController() As OptWatcherController

        Dim l_ConfigurationObject As OptWatcherConfiguration = _
            DirectCast(SerializationUtil.DeserializeObjectFromTempFile(GetType(OptWatcherConfiguration), True), OptWatcherConfiguration)

        Return New OptWatcherController(l_ConfigurationObject)

    End Function

End Class
