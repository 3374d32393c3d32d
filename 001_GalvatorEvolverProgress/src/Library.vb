Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

''' <summary>
''' The Evolver progress process's way into this library, as 011's Library is Risk's: it sets up the context the watcher
''' windows use and creates the watcher from the configuration Evolver left in the temp file.
''' </summary>
Public Class Library

    Public Sub Initialize(ByVal p_MajorVersion As Integer, ByVal p_DebugLog As DebugLog)
        g_DebugLog = p_DebugLog
        g_ProductContext = New WinFormsProductContext(Product.Evolver, New ProductVersion(p_MajorVersion, 0, 0), g_DebugLog, Nothing)
        Galvator.DT.CoreUI.Library.Initialize()
        ' The channels to Evolver are EvLib's temp-data slots.
        EvLib.InitializeLibrary(g_ProductContext)
    End Sub

    Public Sub Shutdown()
        If g_ProductContext IsNot Nothing Then
            g_ProductContext.Dispose()
            g_ProductContext = Nothing
        End If
        g_DebugLog = Nothing
        EvLib.FreeLibrary()
        Galvator.DT.CoreUI.Library.Free()
    End Sub

    Public Function CreateWatcherController() As OptWatcherController
        Dim l_Configuration As OptWatcherConfiguration =
            DirectCast(SerializationUtil.DeserializeObjectFromTempFile(GetType(OptWatcherConfiguration), True), OptWatcherConfiguration)
        Return New OptWatcherController(l_Configuration)
    End Function

End Class
