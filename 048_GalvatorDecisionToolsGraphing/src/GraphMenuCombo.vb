Option Explicit On
Option Strict On

''' <include file='XMLComments.xml' path='.//Class[@name="GraphMenuCombo"]/ClassSummary/*'/>
Public Class GraphMenuCombo : Inherits System.Windows.Forms.ComboBox

    ''' <include file='XMLComments.xml' path='.//Member[@name="Constructor"]/DefaultForm/*'/>
    Public Sub New()
        ' The list height is set to 1 pixel after this call so the combo's own drop-down list
        ' stays out of sight; OnDropDown shows a context menu in its place.
        MyBase.New()

        '-----------------------
        'Set the user controllable properties that are not set by designer information and 
        'do not NOT expose to the VB6 developer
        '-----------------------
        Me.DropDownHeight = 1
        ' One menu is created per control and reused. OnDropDown clears and refills it each
        ' time, and Dispose releases it.
        m_ContextMenu = New System.Windows.Forms.ContextMenu()
    End Sub

    '----------------------
    'Since we are doing Dipose(True) in our codeGen class we KNOW we got called
    'from the native Dispose mechanism.
    'So do not call GC.SuppressFinalize(Me).
    '----------------------
    ''' <include file='XMLComments.xml' path='.//Member[@name="Dispose"]/DefaultForm/*'/>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        If disposing AndAlso m_ContextMenu IsNot Nothing Then
            m_ContextMenu.Dispose()
            m_ContextMenu = Nothing
        End If

        m_Graph = Nothing

    End Sub

    Private m_Graph As Graph
    Private m_ContextMenu As System.Windows.Forms.ContextMenu

    ''' <include file='XMLComments.xml' path='.//Member[@name="ConfigureForGraph"]/DefaultForm/*'/>
    Public Sub ConfigureForGraph(ByVal p_Graph As Graph)
        ' A graph of Nothing is accepted. The combo is then left empty and OnDropDown does
        ' nothing.
        m_Graph = p_Graph
        UpdateControl()
    End Sub

    ''' <include file='XMLComments.xml' path='.//Member[@name="UpdateControl"]/DefaultForm/*'/>
    Public Sub UpdateControl()
        ' Items are cleared first, so a missing graph or legend leaves the combo empty rather
        ' than showing a stale view name.
        Me.Items.Clear()

        If Not m_Graph Is Nothing Then
            If m_Graph.Legend Is Nothing Then Exit Sub

            Dim activeViewCaption As String
            ' The view object's display name is preferred. The raw view name is the fallback
            ' when no view object is set.
            If m_Graph.Legend.InfoPanelActiveViewObject IsNot Nothing Then
                activeViewCaption = m_Graph.Legend.InfoPanelActiveViewObject.DisplayName
            Else
                activeViewCaption = m_Graph.Legend.InfoPanelActiveView
            End If

            ' The combo only ever holds the current view, so index 0 is always that caption.
            Me.Items.Add(activeViewCaption)
            Me.SelectedIndex = 0
        End If
    End Sub

    Protected Overrides Sub OnDropDown(ByVal e As System.EventArgs)
        MyBase.OnDropDown(e)

        ' The choices come from a context menu built fresh from the legend on every drop-down,
        ' so the checked and enabled states match the legend at that moment.
        If Not m_Graph Is Nothing Then
            If m_Graph.Legend Is Nothing Then Exit Sub

            'first make the internal content menu
            Dim internalMenu As ContextMenuItem = m_Graph.Legend.InfoPanelGetSelectViewMenu()

            'reset the owner drop down menu to match
            m_ContextMenu.MenuItems.Clear()
            ConstructContextMenu(m_ContextMenu.MenuItems, internalMenu)
            ' The menu is placed at the combo's bottom-left corner, where a normal list would
            ' open.
            m_ContextMenu.Show(Me, New Point(0, Me.Height))
        End If
    End Sub

    ''' <summary>
    ''' This mirrors the legend's menu tree into Windows Forms items, recursing into submenus.
    ''' Divider entries become "-" separators.
    ''' </summary>
    Private Sub ConstructContextMenu(ByVal p_MenuItems As System.Windows.Forms.Menu.MenuItemCollection, ByVal p_InternalMenuItem As ContextMenuItem)
        Dim curMenu As ContextMenuItem
        For Each curMenu In p_InternalMenuItem
            If curMenu.IsDivider Then
                p_MenuItems.Add("-")
            Else
                Dim newItem As System.Windows.Forms.MenuItem = p_MenuItems.Add(curMenu.Caption)
                newItem.Checked = curMenu.Checked
                newItem.Enabled = curMenu.Enabled
                If curMenu.IsParentMenu Then ConstructContextMenu(newItem.MenuItems, curMenu)
                newItem.Name = curMenu.InternalName
                AddHandler newItem.Click, AddressOf MenuItem_Click
            End If
        Next
    End Sub

    Private Sub MenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.DroppedDown = False

        Dim senderMenuItem As System.Windows.Forms.MenuItem = DirectCast(sender, System.Windows.Forms.MenuItem)
        ' Item names carry the "InfoPanelSelectView_" prefix. Stripping it gives the view
        ' name, so "InfoPanelSelectView_Stats" becomes "Stats".
        Dim selectedViewName As String = StringUtilities.SafeReplace(senderMenuItem.Name, "InfoPanelSelectView_", "")
        m_Graph.Legend.InfoPanelActiveView = selectedViewName
        ' This refreshes the single caption so it shows the newly chosen view.
        UpdateControl()
    End Sub
End Class
