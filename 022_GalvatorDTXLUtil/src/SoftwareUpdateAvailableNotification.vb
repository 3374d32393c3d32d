Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core

Public Class SoftwareUpdateAvailableNotification
    Inherits Notification

    ''' <summary>
    ''' 10000 ms, so at most one update check every 10 seconds.
    ''' </summary>
    Private Const MINIMUM_RECHECK_TIME As Integer = 10000
    Private m_UpdateAvailable As Boolean
    Private m_Postponed As Boolean
    Private m_LastCheckTime As Long = Environment.TickCount
    Private m_StrServer As StringServer


    Public Sub New(ByVal p_Context As AddinContext)
        MyBase.New(p_Context)
        m_StrServer = Context.CreateStringServer(LocalizedStringCategory.Notifications, "Notification_SoftwareUpdate")
    End Sub

    Public Overrides Function UpdateState(ByVal p_UpdateSource As NotificationCollection.UpdateSource) As Boolean
        Context.DebugLog.WriteText("SoftwareUpdateAvailableNotification.UpdateState")

        ' Checks run from cheapest to most costly. A cached postponement or a found update skips
        ' the registry read and the network check.
        If m_Postponed Then
            ' We know that the user has suppressed this notification, so there is no need
            ' to use up resources checking for it.
            Return False
        ElseIf CoreUI.SoftwareUpdateUtil.IsPostponed(Context.RootRegistryKey(RegistryBranch.CurrentUser), "SuppressProductUpdateMessages2") Then
            ' Check if the user suppressed the software update notification
            ' in the meantime.
            m_Postponed = True
            Return False
        ElseIf m_UpdateAvailable Then
            ' Similar to above; no need to check for the availability because we
            ' already know it is now available, and won't change
            Return True
        Else
            ' We only test to see if a software update is available once every 10 seconds.
            Dim l_Now As Long = Environment.TickCount
            ' Environment.TickCount wraps to negative after about 24.9 days of uptime. Without
            ' this reset, l_Now would stay below m_LastCheckTime + 10000 and no check would run
            ' until the count climbed past the old value again. After the reset, the next check
            ' runs 10 seconds after the wrap.
            If m_LastCheckTime > 0 And l_Now < 0 Then
                ' We have flopped from positive to negative.  This likely
                ' happens about every 25 days or so, and we simply want to
                ' avoid it.
                m_LastCheckTime = l_Now
            End If

            If l_Now < m_LastCheckTime + SoftwareUpdateAvailableNotification.MINIMUM_RECHECK_TIME Then
                Return False
            Else
                m_LastCheckTime = l_Now
                ' Only a found update is cached. A negative result is checked again after the next
                ' interval.
                m_UpdateAvailable = CoreUI.SoftwareUpdateUtil.CheckForUpdates(Context, False, True, Context.ExcelHwnd)
                Return m_UpdateAvailable
            End If
        End If

    End Function

    Public Overrides ReadOnly Property MenuDisplayText As String
        Get
            Return m_StrServer.ResourceString("MenuItem_SoftwareUpdateAvailable")
        End Get
    End Property

    Public Overrides Sub Invoke()
        ' Unlike the background check in UpdateState, this call passes True as the second
        ' argument.
        CoreUI.SoftwareUpdateUtil.CheckForUpdates(Context, True, True, Context.ExcelHwnd)
    End Sub

End Class
