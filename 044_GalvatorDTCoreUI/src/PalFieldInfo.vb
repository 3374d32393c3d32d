' Describes the columns of a grid-style view: each PalFieldInfo holds one field's caption, layout,
' alignment and permission flags, and PalFieldInfoCollection groups fields under a name with
' grouping and sorting switches for the whole collection. Adding a field through the collection
' sets its Parent, and from then on the field's AllowGroup and AllowSort combine its own flag with
' the collection's. GroupEnabled, MergeEnabled and SortOrder only accept a new value while the
' matching permission is on, so the permission must be set first.
Imports System.ComponentModel
Imports System.Linq
Public Interface PalIHasFieldInfo

  ReadOnly Property Name() As String
  ReadOnly Property Caption() As String
  ReadOnly Property FieldInfoCollection() As PalFieldInfoCollection

End Interface

Public Enum PalFieldDataType
  [Object]
  [Integer]
  [String]
  [Boolean]
  [Color]
  [DateTime]
  [Font]
  [Double]
  [Decimal]
  DisplayString
  StringNumeric
  PalDate
  PalDouble
  XLRange
  ThreeByThreeGrid
End Enum

Public Enum PalFieldHorzAlignment
  [Default]
  Near
  Center
  Far
End Enum

Public Enum PalFieldSortOrder
  None
  Ascending
  Descending
End Enum

Public Class PalFieldInfo
  Implements ICloneable
  ''' <summary>
  ''' GroupIndex -1 marks a field that has no group position yet; AllowEdit, AllowGroup, AllowSort
  ''' and AllowMerge are not set here and start False.
  ''' </summary>
  Public Sub New(ByVal p_Name As String, ByVal p_Caption As String, Optional ByVal p_Parent As PalFieldInfoCollection = Nothing)
    Name = p_Name
    Caption = p_Caption
    Parent = p_Parent

    GroupIndex = -1

    AllowCustomization = True
    AllowFocus = True
    AllowMove = True
    AllowResize = True
    Visible = True
    Printable = True
    DataType = PalFieldDataType.Object
    HeaderHorzAlignment = PalFieldHorzAlignment.Default
    CellHorzAlignment = PalFieldHorzAlignment.Default
    CellBackColor = Color.Empty
  End Sub

  ''' <summary>
  ''' The caption starts as the name.
  ''' </summary>
  Public Sub New(ByVal p_Name As String)
    MyClass.New(p_Name, p_Name)
  End Sub

  ''' <summary>
  ''' Each flag is copied before the value it guards (AllowGroup before GroupEnabled, AllowMerge
  ''' before MergeEnabled, AllowSort before SortOrder), because those setters drop the value while
  ''' the permission is off. The copy keeps the source's Parent, so the checks made during copying
  ''' read that collection's flags.
  ''' </summary>
  Public Sub New(ByVal p_Field As PalFieldInfo)
    ' Use the string constructor to handle the non-public members
    MyClass.New(p_Field.Name, p_Field.Caption, p_Field.Parent)
    AllowCustomization = p_Field.AllowCustomization
    AllowEdit = p_Field.AllowEdit
    AllowFilter = p_Field.AllowFilter
    AllowFocus = p_Field.AllowFocus
    AllowGroup = p_Field.AllowGroup
    AllowMerge = p_Field.AllowMerge
    AllowMove = p_Field.AllowMove
    AllowResize = p_Field.AllowResize
    AllowShowHide = p_Field.AllowShowHide
    AllowSort = p_Field.AllowSort
    AllowHeaderWrap = p_Field.AllowHeaderWrap
    AllowCellWrap = p_Field.AllowCellWrap
    CellBackColor = p_Field.CellBackColor
    CellHorzAlignment = p_Field.CellHorzAlignment
    DataType = p_Field.DataType
    GroupEnabled = p_Field.GroupEnabled
    GroupIndex = p_Field.GroupIndex
    HeaderHorzAlignment = p_Field.HeaderHorzAlignment
    IsFixed = p_Field.IsFixed
    MergeEnabled = p_Field.MergeEnabled
    Note = p_Field.Note
    SortOrder = p_Field.SortOrder
    Visible = p_Field.Visible
    Width = p_Field.Width
    Printable = p_Field.Printable
  End Sub

  Public Property Parent() As PalFieldInfoCollection
  Public Property Name() As String
  Public Property Caption() As String
  Public Property AllowEdit() As Boolean
  Public Property AllowFilter() As Boolean
  Public Property AllowFocus() As Boolean
  ''' <summary>
  ''' Gives the effective permission: with a parent, both flags must be true, so a field set to True
  ''' in a collection set to False gives False, while m_AllowGroup keeps the field's own setting.
  ''' </summary>
  Public Property AllowGroup() As Boolean
    Get
      If Parent Is Nothing Then
        Return m_AllowGroup
      Else
        Return Parent.AllowGroup AndAlso m_AllowGroup
      End If
    End Get
    Set(ByVal value As Boolean)
      m_AllowGroup = value
    End Set
  End Property
  ''' <summary>
  ''' Declared Friend so that the collection can filter on the field's own flag without the
  ''' parent's.
  ''' </summary>
  Friend m_AllowGroup As Boolean = False
  Public Property AllowMerge() As Boolean
  Public Property AllowMove() As Boolean
  Public Property AllowResize() As Boolean
  Public Property AllowShowHide() As Boolean
  Public Property AllowSort() As Boolean
    Get
      If Parent Is Nothing Then
        Return m_AllowSort
      Else
        Return Parent.AllowSort AndAlso m_AllowSort
      End If
    End Get
    Set(ByVal value As Boolean)
      m_AllowSort = value
    End Set
  End Property
  Friend m_AllowSort As Boolean = False
  Public Property CellBackColor() As Color
  Public Property CellHorzAlignment() As PalFieldHorzAlignment
  Public Property DataType() As PalFieldDataType
  ''' <summary>
  ''' Reads False whenever AllowGroup is off, even if True was stored earlier, and a write made
  ''' while AllowGroup is off is ignored.
  ''' </summary>
  Public Property GroupEnabled() As Boolean
    Get
      Return AllowGroup AndAlso m_GroupEnabled
    End Get
    Set(ByVal value As Boolean)
      If AllowGroup Then
        m_GroupEnabled = value
      End If
    End Set
  End Property
  Private m_GroupEnabled As Boolean = False
  Public Property GroupIndex() As Integer
  Public Property HeaderHorzAlignment() As PalFieldHorzAlignment
  Public Property IsFixed() As Boolean
  Public Property MergeEnabled() As Boolean
    Get
      Return m_MergeEnabled
    End Get
    Set(ByVal value As Boolean)
      If AllowMerge Then
        m_MergeEnabled = value
      End If
    End Set
  End Property
  Private m_MergeEnabled As Boolean = False
  Public Property Note() As String
  ''' <summary>
  ''' An assignment is ignored while the effective AllowSort is False, so the previous order stays.
  ''' </summary>
  Public Property SortOrder() As PalFieldSortOrder
    Get
      Return m_SortOrder
    End Get
    Set(ByVal value As PalFieldSortOrder)
      If AllowSort Then
        m_SortOrder = value
      End If
    End Set
  End Property
  Private m_SortOrder As PalFieldSortOrder = PalFieldSortOrder.None
  Public Property Visible() As Boolean
  Public Property Width() As Integer
  Public Property AllowCustomization() As Boolean
  Public Property Printable() As Boolean
  Public Property AllowHeaderWrap() As Boolean
  Public Property AllowCellWrap() As Boolean

  Public Overridable Function Clone() As Object Implements System.ICloneable.Clone
    ' Use the copy constructor to do the work
    Return New PalFieldInfo(Me)
  End Function
End Class

Public Class PalFieldInfoCollection
  Inherits PalGenericCollection(Of PalFieldInfo)
  Implements ICloneable
  Public Sub New(ByVal p_Name As String, ByVal p_Caption As String)
    _Name = p_Name
    Caption = p_Caption
    AllowGroup = True
    AllowSort = True
  End Sub

  ''' <summary>
  ''' Each field is cloned and then added through Add, which moves the clone's Parent from the
  ''' source collection to this one.
  ''' </summary>
  Public Sub New(ByVal p_Collection As PalFieldInfoCollection)
    ' Use the standard constructor to initialise non-collection members
    MyClass.New(p_Collection.Name, p_Collection.Caption)
    Note = p_Collection.Note
    AllowGroup = p_Collection.AllowGroup
    AllowSort = p_Collection.AllowSort
    ' Now copy the collection items
    For Each l_Item As PalFieldInfo In p_Collection
      ' Make a Clone of the item, then add it to the end of this collection
      Dim l_ClonedItem As PalFieldInfo = l_Item.Clone
      Add(l_ClonedItem)
    Next
  End Sub

  Private _Name As String
  Public ReadOnly Property Name() As String
    Get
      Return _Name
    End Get
  End Property

  Public Property Caption() As String
  Public Property Note() As String
  Public Property AllowGroup() As Boolean
  Public Property AllowSort() As Boolean

  ''' <summary>
  ''' Returns the first field whose Name matches, or Nothing when none does; fields with duplicate
  ''' names can be added, but only the first of them is reachable here.
  ''' </summary>
  Default Public Overloads ReadOnly Property Item(ByVal p_FieldName As String) As PalFieldInfo
    Get
      Return Me.Where(Function(x) x.Name = p_FieldName).FirstOrDefault
    End Get
  End Property

  ''' <summary>
  ''' Overloads hides the base Add by signature only. Adding through a PalGenericCollection or IList
  ''' reference, or through Insert or the index setter, therefore leaves Parent unset.
  ''' </summary>
  Public Overloads Sub Add(ByVal p_Field As PalFieldInfo)
    MyBase.Add(p_Field)
    p_Field.Parent = Me
  End Sub

  ''' <summary>
  ''' Filters on each field's own flag and ignores the collection's AllowGroup, then orders by
  ''' GroupIndex, so fields still at -1 come first.
  ''' </summary>
  Public ReadOnly Property GroupFields() As IEnumerable(Of PalFieldInfo)
    Get
      Return From x In Me Where x.m_AllowGroup Order By x.GroupIndex
    End Get
  End Property

  Public ReadOnly Property SortFields() As IEnumerable(Of PalFieldInfo)
    Get
      Return From x In Me Where x.m_AllowSort
    End Get
  End Property

  ''' <summary>
  ''' Each reset goes through the SortOrder setter, so while the collection's AllowSort is False the
  ''' existing orders stay as they are.
  ''' </summary>
  Public Sub ClearSorting()
    For Each l_Field As PalFieldInfo In SortFields
      l_Field.SortOrder = PalFieldSortOrder.None
    Next
  End Sub

  Public Overridable Overloads Function Clone() As Object Implements System.ICloneable.Clone
    ' Use the copy constructor to do the work
    Return New PalFieldInfoCollection(Me)
  End Function


End Class
