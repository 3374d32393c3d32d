' Holds one menu node: its type, its identity, its display state and, for submenus only, an
' ordered list of children. Only GeneralizedMenu creates and links items, through the Friend
' constructor and AddChild. After creation the type, internal name, parameter and BeginGroup stay
' fixed. Caption, tooltip, enabled, visible, checked and image path can still be changed by any
' holder of the item.
Imports System.Collections.ObjectModel

''' <summary>
''' A node in a GeneralizedMenu.
''' </summary>
Public Class GeneralizedMenuItem

#Region "Private variables"

    Private m_ItemType As GeneralizedMenu.MenuItemType

    ' This is the command name, or string resource key for the menu.
    Private m_InternalName As String

    ' This is the parameter, if any, for a command-containing menu item
    ' Example: the life code passed in when launching the alloc fitter
    Private m_Parameter As String

    Private m_Caption As String
    Private m_Tooltip As String
    Private m_BeginGroup As Boolean
    Private m_Enabled As Boolean
    Private m_Visible As Boolean
    Private m_Checked As Boolean
    ''' <summary>
    ''' Created lazily on first access to StyleTags, so items that never use tags never allocate a
    ''' dictionary.
    ''' </summary>
    Private m_StyleTags As Dictionary(Of String, Object)
    Private m_ImagePath As String = Nothing

    ''' <summary>
    ''' Stays empty unless the item is a SubMenu, because AddChild is the only way to fill it.
    ''' </summary>
    Private m_ChildItems As New List(Of GeneralizedMenuItem)

#End Region

#Region "Construction"

    Friend Sub New(ByVal p_ItemType As GeneralizedMenu.MenuItemType, ByVal p_InternalName As String, ByVal p_Caption As String,
               Optional ByVal p_Tooltip As String = Nothing, Optional ByVal p_BeginGroup As Boolean = False, Optional ByVal p_Enabled As Boolean = True,
               Optional ByVal p_Visible As Boolean = True, Optional ByVal p_Checked As Boolean = False, Optional ByVal p_Parameter As String = "",
               Optional ByVal p_ImagePath As String = "")


        m_ItemType = p_ItemType
        m_InternalName = p_InternalName
        m_Parameter = p_Parameter
        m_Caption = p_Caption
        m_Tooltip = p_Tooltip
        m_BeginGroup = p_BeginGroup
        m_Enabled = p_Enabled
        m_Visible = p_Visible
        m_Checked = p_Checked
        m_ImagePath = p_ImagePath
    End Sub

    Friend Sub AddChild(ByVal p_ChildItem As GeneralizedMenuItem)
        ' Keeps the tree shape: commands and headings are always leaves.
        If m_ItemType <> GeneralizedMenu.MenuItemType.SubMenu Then Throw New InvalidOperationException("Can't add children to this type of menu item.")
        m_ChildItems.Add(p_ChildItem)
    End Sub

#End Region

#Region "Public properties"

    Public ReadOnly Property ItemType As GeneralizedMenu.MenuItemType
        Get
            Return m_ItemType
        End Get
    End Property

    Public ReadOnly Property InternalName As String
        Get
            Return m_InternalName
        End Get
    End Property

    Public ReadOnly Property Parameter As String
        Get
            Return m_Parameter
        End Get
    End Property

    ''' <summary>
    ''' See: LicenseApplicationCommand.GenericTag
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property Tag As String
        Get
            ' Combines the internal name and the parameter. For example, name "Run" with parameter
            ' "X" gives "Run.X", while name "Run" with parameter "" gives just "Run".
            Dim result As String = m_InternalName
            ' VB compares Nothing as equal to "", so a Nothing parameter also leaves the bare
            ' name.
            If m_Parameter <> "" Then result &= "." & m_Parameter
            Return result
        End Get
    End Property

    Public Property Caption As String
        Get
            Return m_Caption
        End Get
        Set(value As String)
            m_Caption = value
        End Set
    End Property

    Public Property Tooltip As String
        Get
            Return m_Tooltip
        End Get
        Set(value As String)
            m_Tooltip = value
        End Set
    End Property

    Public ReadOnly Property BeginGroup As Boolean
        Get
            Return m_BeginGroup
        End Get
    End Property

    Public Property Enabled As Boolean
        Get
            Return m_Enabled
        End Get
        Set(value As Boolean)
            m_Enabled = value
        End Set
    End Property

    Public Property Visible As Boolean
        Get
            Return m_Visible
        End Get
        Set(value As Boolean)
            m_Visible = value
        End Set
    End Property

    Public Property Checked As Boolean
        Get
            Return m_Checked
        End Get
        Set(value As Boolean)
            m_Checked = value
        End Set
    End Property

    Public ReadOnly Property StyleTags As Dictionary(Of String, Object)
        Get
            ' Because of the lazy creation, this getter never returns Nothing, and callers add
            ' tags directly to the returned dictionary.
            If m_StyleTags Is Nothing Then
                m_StyleTags = New Dictionary(Of String, Object)
            End If
            Return m_StyleTags
        End Get
    End Property

    Public Property ImagePath As String
        Get
            Return m_ImagePath
        End Get
        Set(value As String)
            m_ImagePath = value
        End Set
    End Property

    Public ReadOnly Property ChildItems As ReadOnlyCollection(Of GeneralizedMenuItem)
        Get
            ' Read-only wrapper over the live child list; children can only be added through
            ' AddChild.
            Return m_ChildItems.AsReadOnly()
        End Get
    End Property

#End Region

End Class
