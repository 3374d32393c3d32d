' Builds a tree of menu items that a UI layer can later render. Callers add commands, headings and
' submenus either at the root, by passing Nothing as the parent, or under an existing item. The
' item's AddChild rejects any parent that is not a SubMenu. The localized variants resolve
' captions and tooltips through the StringServer given at construction. Once LockStructure has
' been called, every Add method throws, so building must finish before locking. Item properties
' such as Caption or Enabled can still be changed on existing items afterwards.
Imports System.Collections.ObjectModel

''' <summary>
''' Represents a user interface menu in an implementation-agnostic way, so that it can be
''' reproduced in WinForms or WPF or as a DropDownButton or whatever.
''' </summary>
Public Class GeneralizedMenu

#Region "Private variables"

    ''' <summary>
    ''' Optional; needed only by the AddLocalized methods, which resolve resource keys through it.
    ''' </summary>
    Private m_StringServer As StringServer

    ''' <summary>
    ''' Top-level items in insertion order; exposed only as a read-only view through RootItems.
    ''' </summary>
    Private m_RootItems As New List(Of GeneralizedMenuItem)
    ''' <summary>
    ''' One-way flag set by LockStructure; nothing in this class clears it.
    ''' </summary>
    Private m_LockedStructure As Boolean
    ''' <summary>
    ''' Counter that gives each heading a distinct internal name. AddHeading and AddLocalizedHeading
    ''' share it, so the first heading of either kind becomes "MenuHeader0" and the next
    ''' "MenuHeader1".
    ''' </summary>
    Private m_HeaderIndex As Integer = 0

#End Region

#Region "Construction"

    ''' <summary>
    ''' Creates a GeneralizedMenu. If, and only if, you don't plan to use the AddLocalized variants of the menu 
    ''' adding functions, you may pass in Nothing for the string server.
    ''' </summary>
    ''' <param name="p_StringServer"></param>
    Public Sub New(Optional ByVal p_StringServer As StringServer = Nothing)
        m_StringServer = p_StringServer
    End Sub

#End Region

#Region "Public types"

    ''' <summary>
    ''' Only SubMenu items accept children; GeneralizedMenuItem.AddChild throws
    ''' InvalidOperationException for Command and Heading items.
    ''' </summary>
    Public Enum MenuItemType
        Command
        Heading
        SubMenu
    End Enum

#End Region

#Region "Menu building functions"

    ''' <summary>
    ''' Creates a command item and attaches it to p_Parent, or to the root list when p_Parent is
    ''' Nothing. A parent that is not a SubMenu makes AddChild throw InvalidOperationException after
    ''' the item has been built, so the new item is never attached.
    ''' </summary>
    Public Function AddCommand(ByVal p_Parent As GeneralizedMenuItem, ByVal p_InternalName As String, ByVal p_Caption As String,
                        Optional ByVal p_Tooltip As String = Nothing, Optional ByVal p_BeginGroup As Boolean = False, Optional ByVal p_Enabled As Boolean = True,
                        Optional ByVal p_Visible As Boolean = True, Optional ByVal p_Checked As Boolean = False, Optional p_Parameter As String = "",
                        Optional ByVal p_ImagePath As String = Nothing) As GeneralizedMenuItem

        If m_LockedStructure Then Throw New InvalidOperationException("The menu's structure is locked.")

        Dim result As New GeneralizedMenuItem(MenuItemType.Command, p_InternalName, p_Caption, p_Tooltip,
                                             p_BeginGroup, p_Enabled, p_Visible, p_Checked, p_Parameter, p_ImagePath)

        If p_Parent Is Nothing Then
            m_RootItems.Add(result)
        Else
            p_Parent.AddChild(result)
        End If
        Return result

    End Function

    ''' <summary>
    ''' Looks up the caption through the string server, and the tooltip too when a tooltip key is
    ''' given. p_TooltipFootNote is appended to the resolved tooltip text and is ignored when no
    ''' tooltip key is passed.
    ''' </summary>
    Public Function AddLocalizedCommand(ByVal p_Parent As GeneralizedMenuItem, ByVal p_InternalName As String,
                        ByVal p_CaptionResourceKey As String, Optional ByVal p_TooltipResourceKey As String = Nothing,
                        Optional ByVal p_BeginGroup As Boolean = False, Optional ByVal p_Enabled As Boolean = True,
                        Optional ByVal p_Visible As Boolean = True, Optional ByVal p_Checked As Boolean = False,
                        Optional p_Parameter As String = "", Optional ByVal p_ImagePath As String = Nothing,
                        Optional ByVal p_TooltipFootNote As String = "") As GeneralizedMenuItem

        ' Checked before the lock test, so a menu built without a string server fails here with a
        ' general Exception rather than with a null reference during the lookup.
        If m_StringServer Is Nothing Then Throw New Exception("GeneralizedMenu not configured for localization.")
        If m_LockedStructure Then Throw New InvalidOperationException("The menu's structure is locked.")

        Dim caption As String = m_StringServer.ResourceString(p_CaptionResourceKey)
        Dim tooltip As String = Nothing
        If p_TooltipResourceKey IsNot Nothing Then
            tooltip = m_StringServer.ResourceString(p_TooltipResourceKey) + p_TooltipFootNote
        End If

        Dim result As New GeneralizedMenuItem(MenuItemType.Command, p_InternalName, caption, tooltip,
                                             p_BeginGroup, p_Enabled, p_Visible, p_Checked, p_Parameter, p_ImagePath)

        If p_Parent Is Nothing Then
            m_RootItems.Add(result)
        Else
            p_Parent.AddChild(result)
        End If
        Return result

    End Function


    ''' <summary>
    ''' Headings get a generated internal name, are always enabled and never checked, and carry an
    ''' empty parameter and image path.
    ''' </summary>
    Public Function AddHeading(ByVal p_Parent As GeneralizedMenuItem, ByVal p_Caption As String, Optional ByVal p_Tooltip As String = Nothing,
                        Optional ByVal p_BeginGroup As Boolean = False, Optional ByVal p_Visible As Boolean = True) As GeneralizedMenuItem

        If m_LockedStructure Then Throw New InvalidOperationException("The menu's structure is locked.")

        Dim result As New GeneralizedMenuItem(MenuItemType.Heading, "MenuHeader" & m_HeaderIndex, p_Caption, p_Tooltip,
                                       p_BeginGroup, True, p_Visible, False, "", "")
        ' The counter advances before the item is attached, so a failed AddChild still uses up a
        ' number.
        m_HeaderIndex += 1
        If p_Parent Is Nothing Then
            m_RootItems.Add(result)
        Else
            p_Parent.AddChild(result)
        End If
        Return result

    End Function

    ''' <summary>
    ''' Works like AddHeading, except that the caption comes from the string server and the heading
    ''' never has a tooltip.
    ''' </summary>
    Public Function AddLocalizedHeading(ByVal p_Parent As GeneralizedMenuItem, ByVal p_ResourceKey As String, Optional ByVal p_BeginGroup As Boolean = False,
                                        Optional ByVal p_Visible As Boolean = True) As GeneralizedMenuItem

        If m_StringServer Is Nothing Then Throw New Exception("GeneralizedMenu not configured for localization.")
        If m_LockedStructure Then Throw New InvalidOperationException("The menu's structure is locked.")

        Dim caption As String = m_StringServer.ResourceString(p_ResourceKey)
        Dim result As New GeneralizedMenuItem(MenuItemType.Heading, "MenuHeader" & m_HeaderIndex, caption, Nothing,
                                       p_BeginGroup, True, p_Visible, False, "", "")
        m_HeaderIndex += 1
        If p_Parent Is Nothing Then
            m_RootItems.Add(result)
        Else
            p_Parent.AddChild(result)
        End If
        Return result

    End Function

    ''' <summary>
    ''' Submenus are the only items that can later be passed as p_Parent; they are never checked and
    ''' have no parameter or image path.
    ''' </summary>
    Public Function AddSubMenu(ByVal p_Parent As GeneralizedMenuItem, ByVal p_InternalName As String, ByVal p_Caption As String,
                        Optional ByVal p_Tooltip As String = Nothing, Optional ByVal p_BeginGroup As Boolean = False,
                        Optional ByVal p_Enabled As Boolean = True, Optional ByVal p_Visible As Boolean = True) As GeneralizedMenuItem

        If m_LockedStructure Then Throw New InvalidOperationException("The menu's structure is locked.")

        Dim result As New GeneralizedMenuItem(MenuItemType.SubMenu, p_InternalName, p_Caption, p_Tooltip,
                                       p_BeginGroup, p_Enabled, p_Visible, False, "", "")
        If p_Parent Is Nothing Then
            m_RootItems.Add(result)
        Else
            p_Parent.AddChild(result)
        End If
        Return result

    End Function

    ''' <summary>
    ''' Unlike AddLocalizedCommand, this method takes no footnote, so the resolved tooltip is used
    ''' as it stands.
    ''' </summary>
    Public Function AddLocalizedSubMenu(ByVal p_Parent As GeneralizedMenuItem, ByVal p_InternalName As String,
                        ByVal p_CaptionResourceKey As String, Optional ByVal p_TooltipResourceKey As String = Nothing,
                        Optional ByVal p_BeginGroup As Boolean = False, Optional ByVal p_Enabled As Boolean = True,
                        Optional ByVal p_Visible As Boolean = True) As GeneralizedMenuItem

        If m_LockedStructure Then Throw New InvalidOperationException("The menu's structure is locked.")

        Dim caption As String = m_StringServer.ResourceString(p_CaptionResourceKey)
        Dim tooltip As String = Nothing
        If p_TooltipResourceKey IsNot Nothing Then
            tooltip = m_StringServer.ResourceString(p_TooltipResourceKey)
        End If

        Dim result As New GeneralizedMenuItem(MenuItemType.SubMenu, p_InternalName, caption, tooltip,
                                             p_BeginGroup, p_Enabled, p_Visible, False, "", "")
        If p_Parent Is Nothing Then
            m_RootItems.Add(result)
        Else
            p_Parent.AddChild(result)
        End If
        Return result

    End Function


    ''' <summary>
    ''' Call this once building is complete; any later Add call throws InvalidOperationException.
    ''' </summary>
    Public Sub LockStructure()
        m_LockedStructure = True
    End Sub

#End Region

#Region "Public properties"

    Public ReadOnly Property RootItems As ReadOnlyCollection(Of GeneralizedMenuItem)
        Get
            ' Wraps the live list, so the view shows items added later, but callers cannot add or
            ' remove items through it.
            Return m_RootItems.AsReadOnly()
        End Get
    End Property

    ''' <summary>
    ''' Lets other code localize further text with the same server; it is Nothing when the menu was
    ''' built without one.
    ''' </summary>
    Public ReadOnly Property StringServer As StringServer
        Get
            Return m_StringServer
        End Get
    End Property

#End Region

End Class
