' Holds Notification objects and turns the active ones into menu commands keyed by their index,
' then sends a click back to the notification at that index. The Active flags come from each
' notification's own Update; this class only reads them.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Public MustInherit Class NotificationCollection
    Inherits PalGenericCollection(Of Notification)

    Enum UpdateSource
        AsynchronousTimer
        ProductUIUpdate
        MenuDisplayEvent
    End Enum

    Private m_Context As AddinContext

    Public Sub New(ByVal p_Context As AddinContext)
        m_Context = p_Context
    End Sub

    Public ReadOnly Property Context As AddinContext
        Get
            Return m_Context
        End Get
    End Property

    Public ReadOnly Property HasActiveNotifications As Boolean
        Get
            ' Stops at the first active notification; an empty collection gives False.
            For Each l_Notification In Me
                If l_Notification.Active Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    Public Sub ConstructMenuItems(ByVal p_Menu As GeneralizedMenu)
        ' The key is the index i, so the collection must not change between building the menu and
        ' calling Invoke; otherwise a click reaches a different notification.
        For i = 0 To Count - 1
            Dim l_Notification = Item(i)
            If l_Notification.Active Then
                p_Menu.AddCommand(Nothing, "NotificationCommand", l_Notification.MenuDisplayText, Context.ResourceString(LocalizedStringCategory.Notifications, "Notification_Collection_Tooltip_ClickForMoreInformation"), p_ImageName:=l_Notification.ImagePath, p_DeferImage:=True, p_Key:=i)
            End If
        Next
    End Sub

    Public Sub Invoke(p_ItemIndex As Integer)
        Me.Item(p_ItemIndex).Invoke()
        ' A telemetry failure is logged and swallowed after the notification's action has already
        ' run. An exception from Invoke itself, or an index out of range, is not caught here.
        Try
            Context.Telemetry.RecordEvent_Application_DisplayNotification(Me.Item(p_ItemIndex).MenuDisplayText)
        Catch ex As Exception
            Context.DebugLog.WriteText("Error writing telemetry: " & ex.Message)
        End Try

    End Sub

End Class
