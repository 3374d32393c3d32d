' A ComboBox that shows the graph legend's active info-panel view as its only item, and opens a
' Windows Forms context menu in place of a drop-down list. Each time it drops down, the menu is
' rebuilt from the legend's internal menu tree. Clicking an item takes the view name from the
' item's Name and sets it as the legend's active view. The displayed text is then refreshed, and
' the graph control is told to remember that view. ConfigureForGraph must run before a menu click,
' because the click handler uses both the graph and the graph control.
Option Strict On
Imports Galvator.DT.Resources8.Resources.Menu_ToolWindow
Imports Galvator.DT.CoreUI8
''' <summary>
''' This control is currently supplied to the existing AtRisk graph command lines and the
''' AtRisk sensitity/tornado command lines. It can be extended to provide a menu in the 
''' future
''' </summary>
''' <remarks></remarks>
<Runtime.InteropServices.ComVisible(False)> _
Public Class GraphMenuCombo
  Inherits ComboBox
#Region "Private interface members"
  Private m_GraphControl As GraphControl
  Private m_Graph As Graph
  Private m_ContextMenu As ContextMenu
  Private m_Tooltip_Info As ToolTip
  Private m_ControlTooltip As String
  Private m_UseCustomTooltip As Boolean = False
#End Region

#Region "Constructor and destructor"
  Public Sub New()
    MyBase.New()
    ' A height of 1 keeps the native list almost hidden, so the context menu shown in OnDropDown
    ' takes its place.
    Me.DropDownHeight = 1
    m_ContextMenu = New ContextMenu
    m_Tooltip_Info = New ToolTip
  End Sub
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)
    ' The tooltip is disposed under the menu's null check because both are created together in the
    ' constructor and cleared together here, so a repeated Dispose skips both.
    If disposing AndAlso m_ContextMenu IsNot Nothing Then
      m_ContextMenu.Dispose()
      m_ContextMenu = Nothing
      m_Tooltip_Info.Dispose()
      m_Tooltip_Info = Nothing
    End If
    m_Graph = Nothing
  End Sub
#End Region

#Region "Connect to the dropdown"
  Protected Overrides Sub OnDropDown(ByVal e As System.EventArgs)
    MyBase.OnDropDown(e)
    If m_Graph IsNot Nothing Then
      If m_Graph.Legend IsNot Nothing Then
        Dim objConstructMenuAsMethodOfLegend As ContextMenuItem
        objConstructMenuAsMethodOfLegend = m_Graph.Legend.InfoPanelGetSelectViewMenu
        ' Clearing first stops items and Click handlers from earlier drops from piling up.
        m_ContextMenu.MenuItems.Clear()
        ConstructContextMenu(m_ContextMenu.MenuItems, objConstructMenuAsMethodOfLegend)
        ' Point (0, Height) places the menu's top-left corner at the combo's bottom-left edge.
        m_ContextMenu.Show(Me, New Drawing.Point(0, Me.Height))
      End If
    End If
  End Sub

  ''' <summary>
  ''' This creates VB.net menu items to mirror the internal menu
  ''' </summary>
  ''' <param name="p_MenuItems"></param>
  ''' <param name="p_InternalMenuItem"></param>
  ''' <remarks></remarks>
  Private Sub ConstructContextMenu(ByVal p_MenuItems As Windows.Forms.Menu.MenuItemCollection, _
                                   ByVal p_InternalMenuItem As ContextMenuItem)
    Dim NewMenuItem As MenuItem
    ' Dividers become "-" separators, and parent items recurse into their own submenu collection.
    For Each objSubMenuItem As ContextMenuItem In p_InternalMenuItem
      If objSubMenuItem.IsDivider Then
        p_MenuItems.Add("-")
      Else
        'A standard menu item
        NewMenuItem = p_MenuItems.Add(objSubMenuItem.Caption)
        NewMenuItem.Checked = objSubMenuItem.Checked
        NewMenuItem.Enabled = objSubMenuItem.Enabled
        If objSubMenuItem.IsParentMenu Then
          ConstructContextMenu(NewMenuItem.MenuItems, objSubMenuItem)
        End If
        ' The internal name is stored so MenuItem_Click can recover the view from it.
        NewMenuItem.Name = objSubMenuItem.InternalName
        AddHandler NewMenuItem.Click, AddressOf MenuItem_Click
      End If
    Next
  End Sub
  Private Sub MenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
    ' Closes the combo's own drop-down state once the menu has been used.
    DroppedDown = False
    Dim strSelectedView As String
    ' Replacing the prefix with an empty string turns a name such as "InfoPanelSelectView_Summary"
    ' into "Summary".
    strSelectedView = StringUtilities.SafeReplace(DirectCast(sender, MenuItem).Name, "InfoPanelSelectView_", "")
    m_Graph.Legend.InfoPanelActiveView = strSelectedView
    UpdateControl()
    m_GraphControl.InfoPanelSetRememberedView(strSelectedView)
  End Sub
#End Region
#Region "Standard control methods"
  Public Sub ConfigureForGraph(ByVal p_GraphControl As GraphControl, ByVal p_Graph As Graph)
    m_GraphControl = p_GraphControl
    m_Graph = p_Graph
    UpdateControl()
  End Sub
  Public Sub UpdateControl()
    ' Items holds at most one entry, the active view's name. With no graph or legend, the box
    ' stays empty.
    Items.Clear()
    If m_Graph IsNot Nothing Then
      If m_Graph.Legend IsNot Nothing Then
        Dim strName As String
        ' The view object's display name is preferred, and the raw active-view string is the
        ' fallback.
        If m_Graph.Legend.InfoPanelActiveViewObject IsNot Nothing Then
          strName = m_Graph.Legend.InfoPanelActiveViewObject.DisplayName
        Else
          strName = m_Graph.Legend.InfoPanelActiveView
        End If
        ' A custom tooltip set through Tooltip survives refreshes; otherwise the default graph
        ' string is reloaded.
        If Not m_UseCustomTooltip Then
          m_ControlTooltip = m_Graph.GetString("HostControlTooltip_SelectLegendView")
        End If
        Items.Add(strName)
        Me.SelectedIndex = 0
      End If
    End If
  End Sub
  Protected Overrides Sub OnMouseHover(ByVal e As System.EventArgs)
    ' The tooltip is set on each hover so it always uses the latest text.
    If m_Tooltip_Info IsNot Nothing Then m_Tooltip_Info.SetToolTip(Me, m_ControlTooltip)
    MyBase.OnMouseHover(e)
  End Sub
  Public Property Tooltip() As String
    Get
      Return m_ControlTooltip
    End Get
    Set(ByVal value As String)
      ' Setting Nothing returns to the default tooltip. With no graph yet, it stays Nothing until
      ' UpdateControl loads it.
      m_UseCustomTooltip = value IsNot Nothing
      m_ControlTooltip = value
      If value Is Nothing AndAlso m_Graph IsNot Nothing Then
        m_ControlTooltip = m_Graph.GetString("HostControlTooltip_SelectLegendView")
      End If
    End Set
  End Property


#End Region

End Class
