''' <summary>
''' Base class for a notification whose active flag is recomputed by each subclass's UpdateState.
''' Update stores the new flag and returns True only when it differs from the previous one.
''' Subclasses supply the menu text and the Invoke action, and the image path defaults to "Warning".
''' </summary>
Friend MustInherit Class Notification
  Private m_Active As Boolean = False
  Private m_ImagePath As String = "Warning"

  Public Function Update(p_UpdateSource As NotificationCollection.UpdateSource) As Boolean
    Dim l_OldState = m_Active
    m_Active = UpdateState(p_UpdateSource)
    Return (m_Active <> l_OldState)
  End Function

  Friend MustOverride Function UpdateState(p_UpdateSource As NotificationCollection.UpdateSource) As Boolean
  Public ReadOnly Property Active As Boolean
    Get
      Return m_Active
    End Get
  End Property
  Public Property ImagePath() As String
    Get
      Return m_ImagePath
    End Get
    Set(value As String)
      m_ImagePath = value
    End Set
  End Property
  Public MustOverride ReadOnly Property MenuDisplayText As String
  Public MustOverride Sub Invoke()
End Class
