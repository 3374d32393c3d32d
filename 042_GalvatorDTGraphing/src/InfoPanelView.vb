Imports System
Imports System.Collections.Generic
Imports Galvator.DT.Graphing.Layout

''' <summary>
''' Provides data for InfoPanelView derivative types to supply information about
''' their structure and content to clients of the Info Panel.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public MustInherit Class InfoPanelView

    Private m_Graph As Graph
    Private m_Index As Integer
    Private m_InternalName As String
    Private m_DialogDescription As String
    Private m_DisplayName As String
    Private m_SupportsCacheFilling As Boolean
    Private m_SupportsColumnSorting As Boolean
    Protected m_UpdatesRequired As InfoPanelRequiredUpdates

    'Derived proxy class must override this method, calling into the 
    'appropriate Init method of the derived InfoPanelView class.
    Friend MustOverride Function DetermineRequiredUpdates(ByVal p_InfoPanelDirtyState As InfoPanelDirtyState) As InfoPanelRequiredUpdates

    'Derived proxy class must override this method, calling into the 
    'appropriate Init method of the derived InfoPanelView class.
    Friend MustOverride Sub PrepareForUpdate(ByVal p_RequiredUpdates As InfoPanelRequiredUpdates)

    'These methods are exposed to the defining assembly
    Public MustOverride ReadOnly Property GetEnabledState() As Boolean
    Public MustOverride Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)
    Public MustOverride Function GetGridRowHeaders(ByRef p_RowHeaders() As String) As Integer
    Public MustOverride Function GetGridColumnHeaders(ByRef p_ColumnHeaders() As String, ByRef p_ColumnColors() As Integer, ByRef p_AssociatedCurves() As Integer) As Integer
    Public MustOverride Sub GetGridInteriorData(ByRef p_Values(,) As String)
    Public MustOverride Sub FillDataCache(ByRef p_Values(,) As String, ByVal p_FirstRowIndex As Integer, ByVal p_CacheSize As Integer)
    Public MustOverride Function AssociatedCurve(ByVal p_ColIndex As Integer) As GraphCurve

    'These aspects are not generally of interest to 3rd-party code
    'Allowing ComVisible(False), however, caused some warnings in Optimizer.
    Friend MustOverride Function SortComparer(ByVal p_ColIndex As Integer, ByVal p_RowIndex1 As Integer, ByVal p_RowIndex2 As Integer, ByVal p_SortOrder As Galvator.DT.CoreUI.PalFieldSortOrder) As Integer

    Public Sub Reserved()

        'Reserve entry points to allow InfoPanel code walls to call other code walls.

    End Sub

    ''' <summary>
    ''' Constructors are Friend, so only types in this assembly can derive from InfoPanelView.
    ''' p_Graph must not be Nothing because it is dereferenced for the two label lookups below.
    ''' </summary>
    Friend Sub New(ByVal p_Graph As Graph, ByVal p_Index As Integer, ByVal p_InternalName As String, ByVal p_SupportsCacheFilling As Boolean)

        m_Graph = p_Graph
        m_Index = p_Index
        m_InternalName = p_InternalName
        m_SupportsCacheFilling = p_SupportsCacheFilling

        'DisplayName and DialogDescription should share the same pattern, so we can expect
        'them to be enumerated in the Graph_Labels file.
        m_DisplayName = p_Graph.GetString("InfoPanelView_DisplayName_" + p_InternalName)
        m_DialogDescription = p_Graph.GetString("InfoPanelView_DialogDescription_" + p_InternalName)

        ' Starting at All makes the first BeginUpdate or HostControlUpdate report every part
        ' as needing a refresh.
        m_UpdatesRequired = InfoPanelRequiredUpdates.All  'Initially, require everything be updated.

    End Sub

    'Calls the original constructor, and then sets SupportsColumnSorting true.  Wanted to make this argument optional
    'but Optional is not allowed with ByVal and we don't want to start passing by ref.
    Friend Sub New(ByVal p_Graph As Graph, ByVal p_Index As Integer, ByVal p_InternalName As String, ByVal p_SupportsCacheFilling As Boolean, ByVal p_SupportsColumnSorting As Boolean)

        ' The four-argument constructor leaves column sorting False; this overload only adds
        ' the flag.
        Call Me.New(p_Graph, p_Index, p_InternalName, p_SupportsCacheFilling)

        m_SupportsColumnSorting = p_SupportsColumnSorting

    End Sub

    Friend ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property

    Public ReadOnly Property Index() As Integer
        Get
            Return m_Index
        End Get
    End Property
    Public ReadOnly Property InternalName() As String
        Get
            Return m_InternalName
        End Get
    End Property
    Public ReadOnly Property DialogDescription() As String
        Get
            Return m_DialogDescription
        End Get
    End Property
    Public ReadOnly Property DisplayName() As String
        Get
            Return m_DisplayName
        End Get
    End Property

    Public ReadOnly Property SupportsCacheFilling() As Boolean
        Get
            Return m_SupportsCacheFilling
        End Get
    End Property

    <System.Runtime.InteropServices.ComVisible(False)>
    Public ReadOnly Property SupportsColumnSorting() As Boolean
        Get
            Return m_SupportsColumnSorting
        End Get
    End Property

    ''' <summary>
    ''' Requirements accumulate here. Each call ORs in what DetermineRequiredUpdates reports and
    ''' nothing here clears them, so the result covers every dirty state seen since the last
    ''' BeginUpdate. Example: a pending set of A plus a new result of B returns A Or B.
    ''' </summary>
    Friend Function HostControlUpdate(ByVal p_InfoPanelDirtyState As InfoPanelDirtyState) As InfoPanelRequiredUpdates

        'Add the newly complete update requirements to the ones we've already stored
        Me.m_UpdatesRequired = Me.m_UpdatesRequired Or Me.DetermineRequiredUpdates(p_InfoPanelDirtyState)

        'Return complete list for InfoPanel
        Return m_UpdatesRequired

    End Function

    ''' <summary>
    ''' Returns the set that was pending before the call. That same set is first handed to
    ''' PrepareForUpdate, then the pending set is cleared to None. The value is read before the
    ''' reset so the caller gets exactly what was prepared. If PrepareForUpdate throws, the
    ''' reset is skipped and the pending set is kept for the next call.
    ''' </summary>
    Public Function BeginUpdate() As InfoPanelRequiredUpdates

        'This method is made available to clients to allow them to process
        'updates "on their own time". Serves same function as calling 
        'HostControlUpdate with a dirtyState of Everything followed by a call to
        'PrepareForUpdate.

        'This is also needed to protect DetermineRequiredUpdates from being 
        'overridden by clients - something that we explicitly want to prevent.

        'In this way, we give clients the guaranty that the same list of changes will
        'be returned.

        'Return old list of changes
        Dim previousRequiredUpdates As InfoPanelRequiredUpdates = m_UpdatesRequired

        'Process updates
        Call PrepareForUpdate(m_UpdatesRequired)

        'Set new list of changes
        m_UpdatesRequired = InfoPanelRequiredUpdates.None


        Return previousRequiredUpdates

    End Function

    Public Overridable Function ConstructContextMenu(ByVal p_SelectedColumn As Integer) As ContextMenuItem

        'Return a ContextMenuItem tree that will contain information pertaining to currently selected 
        'item, if any, in the panel.

        Dim rootMenuItem As New ContextMenuItem(Graph, True, "RootMenu")

        'We currently support no more-specific functionality, other than copying the info panel to the clipboard!
        rootMenuItem.AddMenuItem(Graph, "CopyInfoPanel", Nothing)

        'If we are hovering over a special "remove" column (one with an associated curve) add to the menu that allows 
        'the user to remove the associated curve.  When the user right-clicks on a removable column, the column
        'becomes the selected column.  This allows us to figure out which curve is associated with that column.
        Dim selectedCurve As GraphCurve = AssociatedCurve(p_SelectedColumn)

        ' AssociatedCurve is called for every selected column, so derived views must return
        ' Nothing for columns without a curve. The remove item is left out then, and also for
        ' curves that are not UserRemovable.
        If Not (selectedCurve Is Nothing) Then

            If selectedCurve.UserRemovable Then rootMenuItem.AddMenuItem(Graph, "RemoveCurve", New ContextMenuCommand(AddressOf Command_RemoveCurve), False, True, selectedCurve)

        End If

        Return rootMenuItem

    End Function
    ''' <summary>
    ''' Only the RemoveCurve item built in ConstructContextMenu carries this command, and it
    ''' stores the selected GraphCurve as its associated object. Any other object there would
    ''' make the DirectCast throw.
    ''' </summary>
    Private Sub Command_RemoveCurve(ByVal sourceMenuItem As ContextMenuItem)
        'Upon receipt of this command, we know that the sender is capable of returning an associated
        'Graph curve. The assumption is that it also will be removable.

        Dim removedCurve As GraphCurve = DirectCast(sourceMenuItem.AssociatedObject, GraphCurve)
        ' Removal goes by the curve's Index, so the curve removed is whichever one sits at
        ' that position in Graph.Curves when the command runs.
        Graph.Curves.RemoveAt(removedCurve.Index)

    End Sub

End Class
