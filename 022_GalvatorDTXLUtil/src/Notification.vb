''' <summary>
''' Base for one menu notification. Update recomputes Active from UpdateState, and Active starts
''' False until the first Update.
''' </summary>
Public MustInherit Class Notification
    Private m_Active As Boolean = False
    ''' <summary>
    ''' Default image name for the menu entry; subclasses may replace it, as the welcome-screen
    ''' notification does with "AlertBell".
    ''' </summary>
    Private m_ImagePath As String = "Warning"
    Private m_Context As AddinContext

    ' Returns true if the notification's active state should be checked
    ' again in the near future regardless of updateSource.
    Public MustOverride Function UpdateState(ByVal p_UpdateSource As Xlutil.NotificationCollection.UpdateSource) As Boolean

    Public MustOverride ReadOnly Property MenuDisplayText As String

    Public MustOverride Sub Invoke()

    Public Sub New(ByVal p_Context As AddinContext)
        m_Context = p_Context
    End Sub

    Public ReadOnly Property Context As AddinContext
        Get
            Return m_Context
        End Get
    End Property

    Public ReadOnly Property Active As Boolean
        Get
            Return m_Active
        End Get
    End Property

    Public Property ImagePath As String
        Get
            Return m_ImagePath
        End Get
        Set(value As String)
            m_ImagePath = Value
        End Set
    End Property

    ' Returns true if active state has changed
    Public Function Update(ByVal p_UpdateSource As Xlutil.NotificationCollection.UpdateSource) As Boolean
        Dim oldState = m_Active
        m_Active = UpdateState(p_UpdateSource)
        Return m_Active <> oldState
    End Function

End Class
