''' <include file='XMLComments.xml' path='.//ContextMenuHostEvent.vb/Class[@name="ContextMenuHostEvent"]/ClassSummary/*'/>
Public Class ContextMenuHostEvent : Inherits HostEvent

    ''' <summary>
    ''' The root of the menu tree that the host should display. Its children are the menu entries.
    ''' </summary>
    Private m_RootMenu As ContextMenuItem

    ''' <summary>
    ''' Takes the menu built by the graph and holds it for the host to read through RootMenu.
    ''' </summary>
    Public Sub New(ByVal rootMenu As ContextMenuItem)
        m_RootMenu = rootMenu
    End Sub

    ''' <include file='XMLComments.xml' path='.//ContextMenuHostEvent.vb/Member[@name="RootMenu"]/*'/>
    Public ReadOnly Property RootMenu() As ContextMenuItem
        Get
            Return m_RootMenu
        End Get
    End Property

End Class
