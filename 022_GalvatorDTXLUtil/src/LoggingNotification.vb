' A notification that reports itself active on every update. Invoking it shows a message naming
' the debug log's output file and, when one exists, the trigger file together with how to turn
' logging off.
Imports Galvator.DT.Core

Public Class LoggingNotification
    Inherits Notification
    Private m_StrServer As StringServer

    Public Sub New(ByVal p_Context As AddinContext)
        MyBase.New(p_Context)
        m_StrServer = Context.CreateStringServer(LocalizedStringCategory.Notifications, "Notification_LoggingInformation")
    End Sub

    Public Overrides Function UpdateState(p_UpdateSource As NotificationCollection.UpdateSource) As Boolean
        Context.DebugLog.WriteText("LoggingNotification.UpdateState")
        ' Returning True on every call keeps the notification active; Notification.Update
        ' therefore reports a change only on the first call, when the state moves from False to
        ' True.
        Return True
    End Function

    Public Overrides ReadOnly Property MenuDisplayText As String
        Get
            Return m_StrServer.ResourceString("MenuItem_DebugLoggingEnabled")
        End Get
    End Property

    Public Overrides Sub Invoke()
        Dim l_Text As String = m_StrServer.ResourceString("LoggingIsEnabled", Context.ProductName) & vbCrLf & vbCrLf
        l_Text &= m_StrServer.ResourceString("Output", Context.DebugLog.LogFilePath)
        ' The trigger line and the turn-off instruction are added together, and only when a
        ' trigger file path is set.
        If Context.DebugLog.TriggerFilePath IsNot Nothing Then
            l_Text &= vbCrLf & m_StrServer.ResourceString("Trigger", Context.DebugLog.TriggerFilePath) & vbCrLf
            l_Text &= vbCrLf & m_StrServer.ResourceString("InstructionToTurnOffLogging")
        End If
        Context.DisplayAppMessage(l_Text, False)
    End Sub


End Class
