' A layout region for a single tornado bar, whose context menu offers to hide that bar by its
' name.
#If TORNADO Then
Public Class TornadoBarLayoutRegion
    Inherits Layout.LayoutRegion
    Private m_Graph As TornadoBaseGraph
    Private m_BarName As String

    Public Sub New(ByVal p_Graph As TornadoBaseGraph, ByVal p_BarName As String)
        m_Graph = p_Graph
        m_BarName = p_BarName
    End Sub

    Friend Overrides Sub OnDisplayContextMenu(ByVal ea As Layout.DisplayContextMenuEventArgs)
        ' The hide item is added only when the graph has exactly one curve. Choosing it passes
        ' this bar's name to SuppressTornadoBar, which marks the graph for recalculation.
        If m_Graph.Curves.Count = 1 Then ea.Menu.AddMenuItem(m_Graph, "HideTornadoBar", AddressOf Command_RemoveBar, False, True, Me)
        MyBase.OnDisplayContextMenu(ea)
    End Sub

    Private Sub Command_RemoveBar(ByVal sourceMenuItem As ContextMenuItem)
        m_Graph.SuppressTornadoBar(m_BarName)
    End Sub
End Class
#End If
