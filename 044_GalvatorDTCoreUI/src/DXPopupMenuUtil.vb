' Builds DevExpress menus by creating a menu item, sub-menu, check item or header, setting its
' caption, enabled state, tag and image, and appending it to a container. There are two families:
' DXMenuItem types for DXSubMenuItem or DXMenuItemCollection menus, and XtraBars types for
' BarItemLinkCollection or BarLinkContainerItem menus. Every helper returns the new object, so a
' caller can nest calls by passing a returned sub-menu as the next container. Items appear in the
' order the helpers are called.
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports System.Drawing
Public Class DXPopupMenuUtil

    ' ADD to DXSubMenuItem
    Public Shared Function AddMenuItem(p_Menu As DXSubMenuItem, p_Caption As String, p_Handler As EventHandler, Optional p_Enabled As Boolean = True, Optional p_BeginGroup As Boolean = False, Optional p_Tag As Object = Nothing, Optional p_Image As Image = Nothing) As DXMenuItem
        ' The click handler goes straight into the DXMenuItem constructor along with caption and
        ' image, so no AddHandler is needed for this family.
        Dim item = New DXMenuItem(p_Caption, p_Handler, p_Image)
        item.Enabled = p_Enabled
        item.BeginGroup = p_BeginGroup
        item.Tag = p_Tag
        ' Appended at the end of the sub-menu's Items; the item is returned so the caller can keep
        ' it and change Enabled or Caption later.
        p_Menu.Items.Add(item)
        Return item
    End Function

    ' ADD to DXMenuItemCollection
    Public Shared Function AddMenuItem(p_MenuItems As DXMenuItemCollection, p_Caption As String, p_Handler As EventHandler, Optional p_Enabled As Boolean = True, Optional p_BeginGroup As Boolean = False, Optional p_Tag As Object = Nothing, Optional p_Image As Image = Nothing) As DXMenuItem
        ' Same steps as the DXSubMenuItem overload, but it takes the collection itself, so it can
        ' fill a menu that is not wrapped in a DXSubMenuItem.
        Dim item = New DXMenuItem(p_Caption, p_Handler, p_Image)
        item.Enabled = p_Enabled
        item.BeginGroup = p_BeginGroup
        item.Tag = p_Tag
        p_MenuItems.Add(item)
        Return item
    End Function

    ' Overload as BarButtonItem for BarItemLinkCollection
    Public Shared Function AddBarButtonItem(p_Menu As BarItemLinkCollection, p_Caption As String, p_Handler As ItemClickEventHandler, Optional p_Enabled As Boolean = True, Optional p_BeginGroup As Boolean = False, Optional p_Tag As Object = Nothing, Optional p_Image As Image = Nothing) As BarButtonItem
        ' On the XtraBars side, each property is set on the item before it is linked into the
        ' menu.
        Dim item = New BarButtonItem()
        item.Caption = p_Caption
        item.Enabled = p_Enabled
        item.Tag = p_Tag
        item.ImageOptions.Image = p_Image

        ' AddHandler adds to the item's existing ItemClick handlers, so more handlers can be
        ' attached to the returned item.
        AddHandler item.ItemClick, p_Handler
        ' BeginGroup is set on the link that Add returns, not on the item, because in XtraBars the
        ' group separator belongs to the link.
        p_Menu.Add(item).BeginGroup = p_BeginGroup

        Return item
    End Function

    ' ADD to BarLinkContainerItem
    Public Shared Function AddBarButtonItem(p_Menu As BarLinkContainerItem, p_Caption As String, p_Handler As ItemClickEventHandler, Optional p_Enabled As Boolean = True, Optional p_BeginGroup As Boolean = False, Optional p_Tag As Object = Nothing, Optional p_Image As Image = Nothing) As BarButtonItem
        Dim item = New BarButtonItem()
        item.Caption = p_Caption
        item.Enabled = p_Enabled
        item.Tag = p_Tag
        item.ImageOptions.Image = p_Image

        AddHandler item.ItemClick, p_Handler
        ' AddItem on the container also returns the link, so BeginGroup is set there just as in
        ' the collection overload.
        p_Menu.AddItem(item).BeginGroup = p_BeginGroup

        Return item
    End Function


    ' ----------------------------------------------
    ' ADD to DXSubMenuItem
    Public Shared Function AddSubMenu(p_Menu As DXSubMenuItem, p_Caption As String, Optional p_Enabled As Boolean = True, Optional p_BeginGroup As Boolean = False, Optional p_Image As Image = Nothing) As DXSubMenuItem
        ' A sub-menu takes no handler or tag; it only holds items later added with it as p_Menu.
        Dim subMenu = New DXSubMenuItem(p_Caption)
        subMenu.Enabled = p_Enabled
        subMenu.BeginGroup = p_BeginGroup
        subMenu.ImageOptions.Image = p_Image
        p_Menu.Items.Add(subMenu)
        Return subMenu
    End Function

    ' ADD to BarItemLinkCollection
    Public Shared Function AddBarSubMenu(p_Menu As BarItemLinkCollection, p_Caption As String, Optional p_Enabled As Boolean = True, Optional p_BeginGroup As Boolean = False, Optional p_Image As Image = Nothing) As BarSubItem
        Dim subMenu = New BarSubItem()
        subMenu.Caption = p_Caption
        subMenu.Enabled = p_Enabled
        subMenu.ImageOptions.Image = p_Image
        ' The BarSubItem is returned empty; pass it to the BarLinkContainerItem overloads to fill
        ' it.
        p_Menu.Add(subMenu).BeginGroup = p_BeginGroup
        Return subMenu
    End Function

    ' ADD to BarLinkContainerItem
    Public Shared Function AddBarSubMenu(p_Menu As BarLinkContainerItem, p_Caption As String, Optional p_Enabled As Boolean = True, Optional p_BeginGroup As Boolean = False, Optional p_Image As Image = Nothing) As BarSubItem
        Dim subMenu = New BarSubItem()
        subMenu.Caption = p_Caption
        subMenu.Enabled = p_Enabled
        subMenu.ImageOptions.Image = p_Image
        ' Adds through ItemLinks after the DirectCast to BarCustomContainerItem, rather than
        ' through AddItem; the link returned still takes BeginGroup.
        DirectCast(p_Menu, BarCustomContainerItem).ItemLinks.Add(subMenu).BeginGroup = p_BeginGroup
        Return subMenu
    End Function


    ' ADD to DXSubMenuItem
    Public Shared Function AddCheckMenuItem(p_Menu As DXSubMenuItem, p_Caption As String, p_Handler As EventHandler, p_Checked As Boolean, Optional p_Enabled As Boolean = True, Optional p_BeginGroup As Boolean = False, Optional p_Tag As Object = Nothing, Optional p_Image As Image = Nothing) As DXMenuCheckItem
        ' DXMenuCheckItem takes its arguments in a different order from DXMenuItem: the checked
        ' state comes before the image, and the handler comes last.
        Dim item = New DXMenuCheckItem(p_Caption, p_Checked, p_Image, p_Handler)
        item.Enabled = p_Enabled
        item.BeginGroup = p_BeginGroup
        item.Tag = p_Tag
        p_Menu.Items.Add(item)
        Return item
    End Function

    ' Overload as BarCheckItem for BarItemLinkCollection
    Public Shared Function AddBarCheckMenuItem(p_Menu As BarItemLinkCollection, p_Caption As String, p_Handler As ItemClickEventHandler, p_Checked As Boolean, Optional p_Enabled As Boolean = True, Optional p_BeginGroup As Boolean = False, Optional p_Tag As Object = Nothing, Optional p_Image As Image = Nothing) As BarCheckItem
        Dim item = New BarCheckItem()
        item.Caption = p_Caption
        ' Only the starting check state is set here; the handler is attached to ItemClick, as with
        ' bar buttons.
        item.Checked = p_Checked
        item.Enabled = p_Enabled
        item.Tag = p_Tag
        item.ImageOptions.Image = p_Image
        AddHandler item.ItemClick, p_Handler
        p_Menu.Add(item).BeginGroup = p_BeginGroup
        Return item
    End Function

    ' ADD to BarLinkContainerItem
    Public Shared Function AddBarCheckMenuItem(p_Menu As BarLinkContainerItem, p_Caption As String, p_Handler As ItemClickEventHandler, p_Checked As Boolean, Optional p_Enabled As Boolean = True, Optional p_BeginGroup As Boolean = False, Optional p_Tag As Object = Nothing, Optional p_Image As Image = Nothing) As BarCheckItem
        Dim item = New BarCheckItem()
        item.Caption = p_Caption
        item.Checked = p_Checked
        item.Enabled = p_Enabled
        item.Tag = p_Tag
        item.ImageOptions.Image = p_Image
        AddHandler item.ItemClick, p_Handler
        ' Linked with the same DirectCast and ItemLinks path as AddBarSubMenu, so BeginGroup again
        ' lands on the link.
        DirectCast(p_Menu, BarCustomContainerItem).ItemLinks.Add(item).BeginGroup = p_BeginGroup
        Return item
    End Function


    ' ADD to BarItemLinkCollection
    Public Shared Function AddBarHeaderItem(p_Menu As BarItemLinkCollection, p_Caption As String, Optional p_Enabled As Boolean = True, Optional p_BeginGroup As Boolean = False, Optional p_Image As Image = Nothing) As BarHeaderItem
        ' A header item is a caption row only: it gets no handler and no tag, though Enabled and
        ' the image are still applied.
        Dim item = New BarHeaderItem()
        item.Caption = p_Caption
        item.Enabled = p_Enabled
        item.ImageOptions.Image = p_Image
        p_Menu.Add(item).BeginGroup = p_BeginGroup
        Return item
    End Function

    ' ADD to BarLinkContainerItem
    Public Shared Function AddBarHeaderItem(p_Menu As BarLinkContainerItem, p_Caption As String, Optional p_Enabled As Boolean = True, Optional p_BeginGroup As Boolean = False, Optional p_Image As Image = Nothing) As BarHeaderItem
        Dim item = New BarHeaderItem()
        item.Caption = p_Caption
        item.Enabled = p_Enabled
        item.ImageOptions.Image = p_Image
        DirectCast(p_Menu, BarCustomContainerItem).ItemLinks.Add(item).BeginGroup = p_BeginGroup
        Return item
    End Function

End Class
