' Defines the base for information panels tied to a graph. Subclasses supply the grid's shape,
' headers, cell text, cached row blocks and the curve behind each column, and they decide which
' updates a dirty state needs. The base class collects the required updates over time:
' HostControlUpdate adds new flags, and BeginUpdate passes the whole set to PrepareForUpdate and
' then clears it. Grid data should be read after that pair of calls. The display name and dialog
' description are looked up once, from graph strings keyed by the internal name.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports Galvator.DecisionTools.Core
Imports Galvator.DecisionTools.Core.ColorUtil
Imports Galvator.DecisionTools.Graphing.Layout
Imports Galvator.DecisionTools.Graphing.Layout.RectangleSupport

<ClassInterface(ClassInterfaceType.AutoDual)> _
Public MustInherit Class InfoPanelView
    Private m_Graph As Graph
    Private m_Index As Integer
    Private m_InternalName As String
    Private m_DialogDescription As String
    Private m_DisplayName As String
    Private m_SupportsCacheFilling As Boolean
    ''' <summary>
    ''' Pending update flags. They start as All, so the first BeginUpdate prepares everything, and
    ''' they keep growing until BeginUpdate clears them.
    ''' </summary>
    Protected m_UpdatesRequired As InfoPanelRequiredUpdates

    ' These methods are all overriden in subclasses.
    Friend MustOverride Function DetermineRequiredUpdates(ByVal p_InfoPanelDirtyState As InfoPanelDirtyState) As InfoPanelRequiredUpdates
    Friend MustOverride Sub PrepareForUpdate(ByVal p_RequiredUpdates As InfoPanelRequiredUpdates)
    Public MustOverride ReadOnly Property GetEnabledState() As Boolean
    Public MustOverride Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)
    Public MustOverride Function GetGridRowHeaders(ByRef p_RowHeaders() As String) As Integer
    Public MustOverride Function GetGridColumnHeaders(ByRef p_ColumnHeaders() As String, ByRef p_ColumnColors() As Integer, ByRef p_AssociatedCurves() As Integer) As Integer
    Public MustOverride Sub GetGridInteriorData(ByRef p_Values(,) As String)
    Public MustOverride Sub FillDataCache(ByRef p_Values(,) As String, ByVal p_FirstRowIndex As Integer, ByVal p_CacheSize As Integer)
    Public MustOverride Function AssociatedCurve(ByVal p_ColIndex As Integer) As GraphCurve

    Friend Sub New(ByVal p_Graph As Graph, ByVal p_Index As Integer, ByVal p_InternalName As String, ByVal p_SupportsCacheFilling As Boolean)
        m_Graph = p_Graph
        m_Index = p_Index
        m_InternalName = p_InternalName
        m_SupportsCacheFilling = p_SupportsCacheFilling
        ' Keys are a fixed prefix plus the internal name; a view named "Summary" reads
        ' "InfoPanelView_DisplayName_Summary" and "InfoPanelView_DialogDescription_Summary".
        m_DisplayName = p_Graph.GetString("InfoPanelView_DisplayName_" & p_InternalName)
        m_DialogDescription = p_Graph.GetString("InfoPanelView_DialogDescription_" & p_InternalName)
        m_UpdatesRequired = InfoPanelRequiredUpdates.All
    End Sub

    Friend ReadOnly Property Graph() As Graph
        Get
            Graph = m_Graph
        End Get
    End Property

    Public ReadOnly Property Index() As Integer
        Get
            Index = m_Index
        End Get
    End Property

    Public ReadOnly Property InternalName() As String
        Get
            InternalName = m_InternalName
        End Get
    End Property

    Public ReadOnly Property DialogDescription() As String
        Get
            DialogDescription = m_DialogDescription
        End Get
    End Property

    Public ReadOnly Property DisplayName As String
        Get
            DisplayName = m_DisplayName
        End Get
    End Property

    Public ReadOnly Property SupportsCacheFilling() As Boolean
        Get
            SupportsCacheFilling = m_SupportsCacheFilling
        End Get
    End Property

    Friend Function HostControlUpdate(ByVal p_InfoPanelDirtyState As InfoPanelDirtyState) As InfoPanelRequiredUpdates
        ' OR-ing keeps flags from earlier calls that BeginUpdate has not yet used, so repeated
        ' dirty notifications can only add flags and never drop one.
        m_UpdatesRequired = m_UpdatesRequired Or DetermineRequiredUpdates(p_InfoPanelDirtyState)
        Return m_UpdatesRequired
    End Function

    Public Function BeginUpdate() As InfoPanelRequiredUpdates
        ' The set is captured before PrepareForUpdate runs and before the reset, so the caller
        ' gets exactly what the subclass prepared for. A second call with no HostControlUpdate in
        ' between returns None.
        BeginUpdate = m_UpdatesRequired
        PrepareForUpdate(m_UpdatesRequired)
        m_UpdatesRequired = InfoPanelRequiredUpdates.None
    End Function

#Region " Context Menu "

    ''' <summary>
    ''' The copy item is always present. The remove item appears only when the selected column maps
    ''' to a curve marked UserRemovable, and that curve is stored on the item for the handler.
    ''' </summary>
    Public Overridable Function ConstructContextMenu(ByVal p_SelectedColumn As Integer) As ContextMenuItem
        Dim RootMenuItem As New ContextMenuItem(Me.m_Graph, True, "RootMenu")
        RootMenuItem.AddMenuItem(Me.m_Graph, "CopyInfoPanel", Nothing)

        Dim theCurve As GraphCurve = Me.AssociatedCurve(p_SelectedColumn)
        If theCurve IsNot Nothing AndAlso theCurve.UserRemovable Then
            RootMenuItem.AddMenuItem(Me.m_Graph, "RemoveCurve", AddressOf Command_RemoveCurve, False, True, theCurve)
        End If
        Return RootMenuItem
    End Function

    Private Sub Command_RemoveCurve(ByVal sourceMenuItem As ContextMenuItem)
        ' The curve comes back from the item's associated object and is removed by its own Index,
        ' so that index must still match its position in Curves when the command runs.
        Dim removedCurve As GraphCurve = CType(sourceMenuItem.AssociatedObject, GraphCurve)
        Me.Graph.Curves.RemoveAt(removedCurve.Index)
    End Sub

#End Region

End Class
