Imports System.Windows.Forms

''' <summary>Implements a context-menu item for hosts that can not display the .NET framework's
''' native context menus.</summary>
Public class ContextMenuItem
  Implements IEnumerable

  '''<exclude />
  Private m_IsParentMenu As Boolean
  '''<exclude />
  Private m_IsDivider As Boolean
  '''<exclude />
  Private m_Children As Collection
  '''<exclude />
  Private m_InternalName As String
  '''<exclude />
  Private m_Caption As String
  '''<exclude />
  Private m_Handler As ContextMenuCommand
  '''<exclude />
  Private m_AssociatedObject As Object
  '''<exclude />
  Private m_Checked As Boolean
  '''<exclude />
  Private m_Enabled As Boolean

  '''<param name="internalName">through "p_Graph.GetString()" gets the lanuage-depend string. With a fixed feature string, no longer need delivery of language features in the dictionary. 
  '''</param>
  '''<exclude />
Friend Sub New(p_Graph As Graph, isParentMenu As Boolean, internalName As String)
    ' internalName must not be Nothing, because Contains is called on it. Only parent menus get a
    ' child collection, so NumChildren and Child work only on parent menus.
    Me.m_IsParentMenu = isParentMenu
    If Me.m_IsParentMenu Then
        Me.m_Children = New Collection()
    End If
    Me.m_InternalName = internalName
    ' Text after the first backslash is used as the literal caption and is not looked up. For
    ' example, "Zoom\Zoom in" gives InternalName "Zoom" and Caption "Zoom in"; later backslashes
    ' stay in the caption.
    If (internalName.Contains("\")) Then
        Dim backslashIndex As Integer = internalName.IndexOf("\")
        Me.m_InternalName = internalName.Substring(0, backslashIndex)
        Me.m_Caption = internalName.Substring((backslashIndex + 1))
    Else
        ' Without a backslash, the caption is looked up as "MenuText_" plus the name, for example
        ' "MenuText_Copy".
        Me.m_Caption = p_Graph.GetString(("MenuText_" + internalName))
    End If
    Me.m_AssociatedObject = Nothing
    Me.m_Checked = False
    Me.m_Enabled = True

End Sub

  '''<exclude />
Friend Sub AddDivider(p_Graph As Graph)
    If Not Me.m_IsParentMenu Then
        Throw New InvalidOperationException("Can not add items unless item is a parent menu.")
    End If
    ' A divider is never added as the first child. In an empty menu the call does nothing.
    If (Me.m_Children.Count = 0) Then
        Return
    End If
    ' The name "Divider" has no backslash, so the caption comes from "MenuText_Divider".
    ' FindItem("Divider") returns the first divider it reaches.
    Dim item As New ContextMenuItem(p_Graph, False, "Divider")
    item.m_IsDivider = True
    item.m_Handler = Nothing
    item.m_Checked = False
    Me.m_Children.Add(item)

End Sub

  '''<exclude />
Friend Function AddMenuItem(p_Graph As Graph, internalName As String, handler As ContextMenuCommand) As ContextMenuItem
    ' The shorter overloads default to unchecked, enabled and no associated object.
    Return Me.AddMenuItem(p_Graph, internalName, handler, False, True, Nothing)

End Function

  '''<exclude />
Friend Function AddMenuItem(p_Graph As Graph, internalName As String, handler As ContextMenuCommand, [checked] As Boolean) As ContextMenuItem
    Return Me.AddMenuItem(p_Graph, internalName, handler, [checked], True, Nothing)

End Function

  '''<exclude />
Friend Function AddMenuItem(p_Graph As Graph, internalName As String, handler As ContextMenuCommand, [checked] As Boolean, enabled As Boolean) As ContextMenuItem
    Return Me.AddMenuItem(p_Graph, internalName, handler, [checked], enabled, Nothing)

End Function

  '''<exclude />
Friend Function AddMenuItem(p_Graph As Graph, internalName As String, handler As ContextMenuCommand, [checked] As Boolean, enabled As Boolean, associatedObject As Object) As ContextMenuItem
    If Not Me.m_IsParentMenu Then
        Throw New InvalidOperationException("Can not add items unless item is a parent-menu.")
    End If
    ' The child is always a leaf. It holds the handler that InvokeCommand calls.
    Dim item As New ContextMenuItem(p_Graph, False, internalName)
    item.m_Handler = handler
    item.m_AssociatedObject = associatedObject
    item.m_Checked = [checked]
    item.m_Enabled = enabled
    Me.m_Children.Add(item)
    Return item

End Function

  '''<exclude />
Friend Function AddMenu(p_Graph As Graph, p_ResourceIDOrName As String, p_Enabled As Boolean) As ContextMenuItem
    If Not Me.m_IsParentMenu Then
        Throw New InvalidOperationException("Can not add items unless item is a parent-menu.")
    End If
    ' A submenu has no handler, so it can only hold children and is never invoked.
    Dim item As New ContextMenuItem(p_Graph, True, p_ResourceIDOrName)
    item.m_Handler = Nothing
    item.m_Checked = False
    item.m_Enabled = p_Enabled
    Me.m_Children.Add(item)
    Return item

End Function

  '''<summary>Returns true if this menu-item contains sub-items (other menu-items), false otherwise.</summary>
Public ReadOnly Property IsParentMenu As Boolean
    Get
        Return Me.m_IsParentMenu
    End Get
End Property

  '''<summary>Returns true if this menu-item represents a divider between other menu items, false
  ''' otherwise.</summary>
Public ReadOnly Property IsDivider As Boolean
    Get
        Return Me.m_IsDivider
    End Get
End Property

  '''<summary>Returns the menu-item's name. By convention, the name specifies the menu-item's function
  ''' or relation to the graph uniquely; in contrast, the Caption may be a translated, human-readable
  ''' string and is therefore often not unique (different menu items in different languages may share
  ''' the same caption but have different functions).</summary>
Public ReadOnly Property InternalName As String
    Get
        Return Me.m_InternalName
    End Get
End Property

  '''<summary>Returns the Caption of the menu item. The caption represents a text that should be displayed
  ''' next to the menu item, and so identify its function. The Caption is always a localised string (i.e.
  ''' the caption might be translated). Therefore, the caption is not guaranteed to be unique; the
  ''' InternalName however is unique.</summary>
Public ReadOnly Property Caption As String
    Get
        Return Me.m_Caption
    End Get
End Property

  '''<exclude />
Public ReadOnly Property AssociatedObject As Object
    Get
        Return Me.m_AssociatedObject
    End Get
End Property

  '''<summary>Returns whether the menu-item is checked (i.e. ticked): true if the item is checked, false
  ''' otherwise. Items can not be checked whether they are dividers or parent-menus.</summary>
Public ReadOnly Property Checked As Boolean
    Get
        Dim m_Checked As Boolean = Me.m_Checked
        Return m_Checked
    End Get
End Property

  '''<summary>Returns whether the menu-item is enabled (i.e. can be selected): true if the item is enabled,
  ''' false otherwise.</summary>
Public ReadOnly Property Enabled As Boolean
    Get
        Dim m_Enabled As Boolean = Me.m_Enabled
        Return m_Enabled
    End Get
End Property

  '''<summary>Returns the number of children of this item; <see cref="M:Galvator.DecisionTools.Graphing.ContextMenuItem.AddDivider(Galvator.DecisionTools.Graphing.Graph)">Divider-</see> as well as
  ''' menu-items may be counted here. Note that this is a list of menu items in this menu, not of
  ''' all sub-menus. All sub-menus however can be accessed through
  ''' <see cref="P:Galvator.DecisionTools.Graphing.ContextMenuItem.Item(System.Int32)">their parents</see>.</summary>
Public ReadOnly Property NumChildren As Integer
    Get
        Return Me.m_Children.Count
    End Get
End Property

  '''<summary>Access this menu-item's children (which might themselves be menu items). The number of children
  ''' can be found by calling <see cref="P:Galvator.DecisionTools.Graphing.ContextMenuItem.NumChildren">NumChildren</see>.</summary>
  '''<param name="index">The index of the child, zero for the first child, one for the second and so forth. This must
  ''' be a value greater or equal zero, and less <see cref="P:Galvator.DecisionTools.Graphing.ContextMenuItem.NumChildren">NumChildren</see>.</param>
  '''<exception cref="T:System.ArgumentOutOfRangeException"> is thrown if the <paramref name="index">index</paramref> was out of range. </exception>
Default Public ReadOnly Property Child(index As Integer) As ContextMenuItem
    Get
        ' The check is done here because Collection is 1-based. Index 0 reads Item(1).
        If ((index < 0) Or (index >= Me.m_Children.Count)) Then
            Throw New ArgumentOutOfRangeException("index")
        End If
        Return CType(Me.m_Children.Item(index + 1), ContextMenuItem)
    End Get
End Property

  '''<summary>Returns an enumerator that allows access to this menu-item's children. Note that the result
  ''' is only defined if this item <see cref="P:Galvator.DecisionTools.Graphing.ContextMenuItem.IsParentMenu">represents a parent menu</see>.</summary>
  '''<returns>An enumerator object. The enumerator enumerates the children of this item. The children
  ''' might themselves be menu items, however dividers count as children as well.</returns>
  '''<exception cref="T:System.InvalidOperationException"> is thrown if this menu-item is not a
  ''' <see cref="P:Galvator.DecisionTools.Graphing.ContextMenuItem.IsParentMenu">parent menu</see>. The GetEnumerator() result
  ''' is only defined for parent menus. </exception>
Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    If Not Me.m_IsParentMenu Then
        Throw New InvalidOperationException("Item is not a parent menu.")
    End If
    ' The enumeration includes dividers in the order they were added.
    Return Me.m_Children.GetEnumerator()

End Function

  '''<summary>Causes the menu-item represented by this <see cref="T:Galvator.DecisionTools.Graphing.ContextMenuItem">menu-item</see> to
  ''' be executed.</summary>
  '''<exception cref="T:System.InvalidOperationException"> is thrown if this item
  ''' <see cref="P:Galvator.DecisionTools.Graphing.ContextMenuItem.IsParentMenu">is a parent menu</see>. Parent menus may not be
  ''' executed. </exception>
  '''<exception cref="T:System.ArgumentNullException"> is thrown if this item has no handler defined. </exception>
Public Sub InvokeCommand()
    If Me.m_IsParentMenu Then
        Throw New InvalidOperationException("Parent menus may not be invoked.")
    End If
    If (Me.m_Handler Is Nothing) Then
        Throw New ArgumentNullException("Handler")
    End If
    ' The handler receives this item, so it can read InternalName and AssociatedObject.
    Me.m_Handler(Me)

End Sub

  '''<param name="internalName">Term "internalName" appears here can help illustrate it with the figure
  ''' "p_Graph.GetString()".
  '''</param>
  '''<exclude />
Public Function FindItem(internalName As String) As ContextMenuItem
    ' The search starts at the children, so the item itself is never matched. The item must be a
    ' parent menu, because For Each goes through GetEnumerator. The result is Nothing when no name
    ' matches.
    Return Me.FindItem_RecursionFunction(internalName, Me)

End Function

  '''<exclude />
Private Function FindItem_RecursionFunction(ByVal internalName As String, ByVal parentMenu As ContextMenuItem) As ContextMenuItem
    ' This is a depth-first search. When names repeat, the first match in menu order wins, even
    ' inside an earlier submenu.
    For Each item As ContextMenuItem In parentMenu
        If (item.InternalName = internalName) Then
            Return item
        End If
        If item.IsParentMenu Then
            Dim item2 As ContextMenuItem = Me.FindItem_RecursionFunction(internalName, item)
            If (item2 IsNot Nothing) Then
                Return item2
            End If
        End If
    Next
    Return Nothing

End Function

  '''<summary>Creates a context menu from this item that can be displayed by applications running on
  ''' the .NET Framework.</summary>
  '''<returns>A menu displayable by the .NET Framework.</returns>
Public Function ConvertToNETNativeContextMenu() As ContextMenuStrip
    ' A new strip is built on every call. Later changes to this item do not reach strips built
    ' earlier.
    Dim menu As New ContextMenuStrip()
    Me.ConvertToNETNativeContextMenu_RecursionFunction(menu.Items)
    Return menu

End Function

  '''<exclude/>
Private Sub ConvertToNETNativeContextMenu_RecursionFunction(p_Items As System.Windows.Forms.ToolStripItemCollection)
    For Each item_myitem As ContextMenuItem In Me
        If item_myitem.IsDivider Then
            ' Windows Forms turns the text "-" into a separator.
            p_Items.Add("-")
        Else
            Dim item_net As New ToolStripMenuItem(item_myitem.Caption)
            item_net.Checked = item_myitem.Checked
            item_net.Enabled = item_myitem.Enabled
            ' The Tag lets the click handler find the source item. The Name lets the strip's items
            ' be looked up by InternalName.
            item_net.Tag = item_myitem
            item_net.Name = item_myitem.InternalName
            If item_myitem.IsParentMenu Then
                ' The recursion runs on the child item, so the submenu's own children fill its
                ' drop-down.
                item_myitem.ConvertToNETNativeContextMenu_RecursionFunction(item_net.DropDownItems)
            End If
            p_Items.Add(item_net)
            If Not item_myitem.IsParentMenu Then
                ' Only leaves get a Click handler, because InvokeCommand throws for parent menus.
                AddHandler item_net.Click, New EventHandler(AddressOf NETMenuItem_Click)
            End If
        End If
    Next
End Sub

  '''<exclude/>
Private Sub NETMenuItem_Click(sender As Object, e As EventArgs)
    ' This relies on the Tag set during conversion holding the ContextMenuItem.
    DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, ContextMenuItem).InvokeCommand()
End Sub

End Class   ' ContextMenuItem
