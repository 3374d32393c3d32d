' Builds a tree of context-menu entries and turns it into a DevExpress popup menu. A
' ContextMenuHostEvent hands the root of the tree to the host. The root and any sub-menus are
' parent items that hold their children in a VB Collection. Leaf items carry a ContextMenuCommand
' handler plus checked, enabled and associated-object state. Items are added only through the
' Friend Add methods. ConvertToDXContextMenu mirrors the tree into DXSubMenuItem and
' DXMenuCheckItem objects tagged with their source item, and a click on a leaf calls back into
' InvokeCommand, which passes the item to its handler.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports Galvator.DT.Core

''' <summary>
''' Event object whose only content is the root menu, so the host can inspect, convert or show it.
''' </summary>
Public Class ContextMenuHostEvent : Inherits HostEvent
	Private m_RootMenu As ContextMenuItem
	Public Sub New(ByVal rootMenu As ContextMenuItem)
		m_RootMenu = rootMenu
	End Sub

	Public ReadOnly Property RootMenu() As ContextMenuItem
		Get
			Return m_RootMenu
		End Get
	End Property
End Class

Public Class ContextMenuItem : Implements System.Collections.IEnumerable
	Private m_IsParentMenu As Boolean
	Private m_IsDivider As Boolean
	''' <summary>
	''' Created only for parent items, so it stays Nothing on leaves and dividers; VB Collection
	''' indexing is 1-based, which Child adjusts for.
	''' </summary>
	Private m_Children As Collection
	Private m_InternalName As String
	Private m_Caption As String
	Private m_Handler As ContextMenuCommand
	Private m_AssociatedObject As Object
	Private m_Checked As Boolean
	Private m_Enabled As Boolean

	''' <summary>
	''' Sets the name and caption of a new item; checked starts False and enabled True, and the Add
	''' methods then overwrite these as needed.
	''' </summary>
	Friend Sub New(ByVal p_Graph As Graph, ByVal isParentMenu As Boolean, ByVal internalName As String)
		m_IsParentMenu = isParentMenu
		If m_IsParentMenu Then m_Children = New Collection

		m_InternalName = internalName

		' is the internalName of the form a1\a2?
		' if so, then this item is a sub-menu with a name and caption.
		If internalName.Contains("\") Then
			Dim Idx As Integer = internalName.IndexOf("\")
			m_InternalName = internalName.Substring(0, Idx)				' eg the part before '\'
			m_Caption = internalName.Substring(Idx + 1)		' eg the part after '\'

		Else
			' Without a backslash the caption comes from the graph's string lookup, keyed by
			' "MenuText_" plus the name, e.g. "MenuText_Copy".
			m_Caption = p_Graph.GetString("MenuText_" & internalName)
		End If

		m_AssociatedObject = Nothing
		m_Checked = False
		m_Enabled = True
	End Sub	' New
	''' <summary>
	''' A divider is skipped while the menu is still empty, so a menu never begins with one;
	''' repeated dividers are still stored and are collapsed later by the conversion.
	''' </summary>
	Friend Sub AddDivider(ByVal p_Graph As Graph)
		If Not m_IsParentMenu Then Throw New System.InvalidOperationException("Can not add items unless item is a parent menu.")
		If m_Children.Count = 0 Then Exit Sub		' no start separators

		' The divider gets the name "Divider", so its caption is looked up as "MenuText_Divider",
		' though the conversion never shows that caption.
		Dim NewItem As New ContextMenuItem(p_Graph, False, "Divider")
		NewItem.m_IsDivider = True
		NewItem.m_Handler = Nothing
		NewItem.m_Checked = False
		m_Children.Add(NewItem)
	End Sub	' AddDivider

	''' <summary>
	''' The shorter overloads forward to the full one with checked False, enabled True and no
	''' associated object.
	''' </summary>
	Friend Function AddMenuItem(ByVal p_Graph As Graph, _
		ByVal internalName As String, _
		ByVal handler As ContextMenuCommand) As ContextMenuItem
		Return AddMenuItem(p_Graph, internalName, handler, False, True, Nothing)
	End Function
	Friend Function AddMenuItem(ByVal p_Graph As Graph, _
		ByVal internalName As String, _
		ByVal handler As ContextMenuCommand, _
		ByVal checked As Boolean) As ContextMenuItem
		Return AddMenuItem(p_Graph, internalName, handler, checked, True, Nothing)
	End Function
	Friend Function AddMenuItem(ByVal p_Graph As Graph, _
		ByVal internalName As String, _
		ByVal handler As ContextMenuCommand, _
		ByVal checked As Boolean, _
		ByVal enabled As Boolean) As ContextMenuItem
		Return AddMenuItem(p_Graph, internalName, handler, checked, enabled, Nothing)
	End Function

	''' <summary>
	''' Every AddMenuItem overload ends here; the new leaf is appended after the existing children,
	''' so menu order is call order, and it is returned so callers can keep it.
	''' </summary>
	Friend Function AddMenuItem(ByVal p_Graph As Graph, _
		ByVal internalName As String, _
		ByVal handler As ContextMenuCommand, _
		ByVal checked As Boolean, _
		ByVal enabled As Boolean, _
		ByVal associatedObject As Object) As ContextMenuItem

		If Not m_IsParentMenu Then Throw New System.InvalidOperationException("Can not add items unless item is a parent-menu.")
		Dim NewItem As New ContextMenuItem(p_Graph, False, internalName)
		NewItem.m_Handler = handler
		NewItem.m_AssociatedObject = associatedObject
		NewItem.m_Checked = checked
		NewItem.m_Enabled = enabled
		m_Children.Add(NewItem)
		Return NewItem
	End Function	' AddMenuItem

	''' <summary>
	''' Adds a nested parent menu, named or captioned like any item, and returns it so items can be
	''' added beneath it; it has no handler and cannot be invoked.
	''' </summary>
	Friend Function AddMenu(ByVal p_Graph As Graph, ByVal p_ResourceIDOrName As String, ByVal p_Enabled As Boolean) As ContextMenuItem
		If Not m_IsParentMenu Then Throw New System.InvalidOperationException("Can not add items unless item is a parent-menu.")
		Dim NewItem As New ContextMenuItem(p_Graph, True, p_ResourceIDOrName)
		NewItem.m_Handler = Nothing
		NewItem.m_Checked = False
		NewItem.m_Enabled = p_Enabled
		m_Children.Add(NewItem)
		Return NewItem
	End Function	' AddMenu

	Public ReadOnly Property IsParentMenu() As Boolean
		Get
			Return m_IsParentMenu
		End Get
	End Property
	Public ReadOnly Property IsDivider() As Boolean
		Get
			Return m_IsDivider
		End Get
	End Property
	Public ReadOnly Property InternalName() As String
		Get
			Return m_InternalName
		End Get
	End Property
	Public ReadOnly Property Caption() As String
		Get
			Return m_Caption
		End Get
	End Property
	Public ReadOnly Property AssociatedObject() As Object
		Get
			Return m_AssociatedObject
		End Get
	End Property
	Public ReadOnly Property Checked() As Boolean
		Get
			Return m_Checked
		End Get
	End Property
	Public ReadOnly Property Enabled() As Boolean
		Get
			Return m_Enabled
		End Get
	End Property

	Public ReadOnly Property NumChildren() As Integer
		Get
			Return m_Children.Count
		End Get
	End Property
	Default Public ReadOnly Property Child(ByVal index As Integer) As ContextMenuItem
		Get
			If index < 0 Or index >= m_Children.Count Then Throw New System.ArgumentOutOfRangeException("index")
			' The public index is zero-based while Collection.Item is one-based, so index 0 reads
			' the first child.
			Return DirectCast(m_Children.Item(index + 1), ContextMenuItem)
		End Get
	End Property

	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		If Not m_IsParentMenu Then Throw New System.InvalidOperationException("Item is not a parent menu.")
		Return m_Children.GetEnumerator
	End Function

	''' <summary>
	''' Reached from DXMenuItem_Click; passes this item itself to the handler, so one handler can
	''' serve several items by reading AssociatedObject or InternalName.
	''' </summary>
	Public Sub InvokeCommand()
		If m_IsParentMenu Then Throw New System.InvalidOperationException("Parent menus may not be invoked.")
		If m_Handler Is Nothing Then Throw New System.ArgumentNullException("Handler")
		m_Handler.Invoke(Me)
	End Sub	' InvokeCommand

	Public Function FindItem(ByVal internalName As String) As ContextMenuItem
		Return FindItem_RecursionFunction(internalName, Me)
	End Function	' FindItem

	''' <summary>
	''' Depth-first search in menu order: each child is compared before its own sub-menu is
	''' searched, so the first match from top to bottom wins and the starting item's own name is
	''' never tested. Calling it on a leaf throws through GetEnumerator.
	''' </summary>
	Private Function FindItem_RecursionFunction(ByVal internalName As String, ByVal parentMenu As ContextMenuItem) As ContextMenuItem
		For Each child As ContextMenuItem In parentMenu
			If child.InternalName = internalName Then Return child
			If child.IsParentMenu Then
				Dim TestItem As ContextMenuItem = FindItem_RecursionFunction(internalName, child)
				If Not TestItem Is Nothing Then Return TestItem
			End If
		Next child

		Return Nothing		' not found
	End Function	' FindItem_RecursionFunction

	''' <summary>
	''' The root item becomes the DXPopupMenu itself, and only its children become entries.
	''' </summary>
	Public Function ConvertToDXContextMenu() As DevExpress.Utils.Menu.DXPopupMenu
		Dim RootMenu As New DevExpress.Utils.Menu.DXPopupMenu
		ConvertToDXContextMenu_RecursionFunction(RootMenu.Items)

		Return RootMenu
	End Function	' ConvertToDXContextMenu

	Private Sub ConvertToDXContextMenu_RecursionFunction(ByVal p_Items As DevExpress.Utils.Menu.DXMenuItemCollection)
		Dim TestItem As ContextMenuItem
		' Set by a divider and cleared after the next real entry, so that entry starts a new
		' group; several dividers in a row give one group break, and a divider at the end has no
		' effect.
		Dim BeginNewGroup As Boolean
		For Each TestItem In Me
			If TestItem.IsDivider Then
				BeginNewGroup = True
			Else
				If TestItem.IsParentMenu Then
					Dim AddMenu As New DevExpress.Utils.Menu.DXSubMenuItem(TestItem.Caption)
					AddMenu.Enabled = TestItem.Enabled
					AddMenu.BeginGroup = BeginNewGroup
					AddMenu.Tag = TestItem

					' Sub-menu contents are built before the sub-menu is added to its parent
					' collection.
					TestItem.ConvertToDXContextMenu_RecursionFunction(AddMenu.Items)
					p_Items.Add(AddMenu)
				Else
					Dim AddItem As New DevExpress.Utils.Menu.DXMenuCheckItem(TestItem.Caption, TestItem.Checked, Nothing, AddressOf DXMenuItem_Click)
					AddItem.Enabled = TestItem.Enabled
					AddItem.BeginGroup = BeginNewGroup
					' The Tag links each DevExpress entry back to its source item, which the click
					' handler relies on.
					AddItem.Tag = TestItem

					p_Items.Add(AddItem)
				End If

				BeginNewGroup = False
			End If
		Next TestItem
	End Sub	' ConvertToDXContextMenu_RecursionFunction

	''' <summary>
	''' Shared click handler for every leaf entry; recovers the item from the Tag.
	''' </summary>
	Private Sub DXMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		DirectCast(DirectCast(sender, DevExpress.Utils.Menu.DXMenuCheckItem).Tag, ContextMenuItem).InvokeCommand()
	End Sub	' DXMenuItem_Click
End Class	' Galvator.DT.Graphing.ContextMenuItem
