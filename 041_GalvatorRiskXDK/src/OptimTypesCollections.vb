' Wraps the workbook optimizer model's adjustable-cell groups, adjustable-cell ranges and
' constraints in COM-visible classes, so that COM clients such as VBA can read and edit them. The
' two collection classes rebuild their wrapper lists from the inner model on every Count, Item,
' enumeration, add and remove. They reuse the wrapper already made for an inner item and dispose
' wrappers whose items have left the model. The range and constraint wrappers forward their
' properties to the inner object after CheckObject, so a disposed wrapper throws instead of
' reaching the model. Adds and removes change the inner model first and then refresh the wrapper
' list; every range add or remove and every group remove also recolors adjustable cells and
' signals that the model definition changed.
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.Risk.Main

<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Partial Public Class RiskOptimizerAdjustableCellGroups
  Implements System.Collections.Generic.IEnumerable(Of RiskOptimizerAdjustableCellGroup)

  '  InnerObject - OptAdjustableCellGroupsInWorkbook object.
  'm_Groups - collection that stores one wrapper for each "live" six wrapper inside of Innerobject.
  Private m_Groups As Collection(Of RiskOptimizerAdjustableCellGroup)

  ''' <summary>
  ''' Starts with an empty wrapper list. Wrappers are only created by UpdateCollection, which every
  ''' public read and every add or remove calls first.
  ''' </summary>
  Friend Sub New(ByVal p_GroupsInWorkbook As OptAdjustableCellGroupsInWorkbook)
    Me.m_InnerObject = p_GroupsInWorkbook
    Me.m_Groups = New Collection(Of RiskOptimizerAdjustableCellGroup)
  End Sub

  'If necessary, re-create collection so that it includes wrappers for items in model 
  'and no wrappers for items that are no longer in the model.
  Private Sub UpdateCollection()

    ' Builds the new list in the inner model's enumeration order. A wrapper already made for an
    ' item is matched by reference and moved across, so a client holding it keeps the same object
    ' from call to call.
    Dim NewCollection As New Collection(Of RiskOptimizerAdjustableCellGroup)
    ' The removals below work on a copy: a For Each over the list handed out earlier may still be running.
    Me.m_Groups = New Collection(Of RiskOptimizerAdjustableCellGroup)(Me.m_Groups.ToList())
    Dim InnerItem As OptAdjustableCellGroupInWorkbook
    Dim WrappedItem As RiskOptimizerAdjustableCellGroup

    'Add any wrappers to NewCollection that we already have, and create new wrappers for
    'any new items
    For Each InnerItem In Me.m_InnerObject
      ' Removing the match from the old list leaves that list holding only wrappers whose items
      ' are gone. If the inner enumeration yields the same item twice, the second lookup misses
      ' and a second wrapper is created.
      WrappedItem = Me.FindWrapperForItem(InnerItem)
      If Not WrappedItem Is Nothing Then
        NewCollection.Add(WrappedItem)
        Me.m_Groups.Remove(WrappedItem)
      Else
        ' An item seen for the first time gets a fresh wrapper that shares the inner object
        ' itself.
        NewCollection.Add(New RiskOptimizerAdjustableCellGroup(InnerItem))
      End If
    Next InnerItem

    'Dispose any wrappers in collection that do not have items in the model
    For Each WrappedItem In Me.m_Groups
      ' Whatever is still in the old list has no item in the model any more, so each such wrapper
      ' is disposed before the list is dropped.
      WrappedItem.Dispose()
    Next WrappedItem

    Me.m_Groups = NewCollection
  End Sub

  ''' <summary>
  ''' Linear search by reference identity (Is), not by Equals. A full refresh therefore does up to n
  ''' times n comparisons for n items. Returns Nothing when no wrapper holds InnerItem.
  ''' </summary>
  Private Function FindWrapperForItem(ByVal InnerItem As OptAdjustableCellGroupInWorkbook) As RiskOptimizerAdjustableCellGroup

    Dim WrappedItem As RiskOptimizerAdjustableCellGroup
    For Each WrappedItem In Me.m_Groups
      If WrappedItem.InnerObject Is InnerItem Then
        Return WrappedItem
      End If
    Next WrappedItem

    Return Nothing

  End Function


  Public Sub Reserved(ByVal param8 As Integer)
    ' if you call from VBA it can be one method away
  End Sub


  ''' <summary>
  ''' GetHashCode and Equals are redeclared only to attach ComVisible(False), which keeps them off
  ''' the AutoDual class interface. Their behavior stays that of the base implementations.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(False)>
  Public Overrides Function GetHashCode() As Integer
    Return MyBase.GetHashCode()
  End Function

  <System.Runtime.InteropServices.ComVisible(False)>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    Return MyBase.Equals(obj)
  End Function


#Region "IEnumerable Implementation"

  ''' <summary>
  ''' Refreshes first, so the count reflects the model as it is now rather than the last time the
  ''' list was read.
  ''' </summary>
  Public ReadOnly Property Count() As Integer
    Get
      UpdateCollection()
      Return Me.m_Groups.Count
    End Get
  End Property

  ''' <summary>
  ''' The enumerator walks the list produced by this refresh. A later refresh assigns m_Groups a new
  ''' list instead of editing this one, so a running loop keeps its own set of wrappers.
  ''' </summary>
  Private Function IEnumerableOfObject_GetEnumerator() As System.Collections.Generic.IEnumerator(Of RiskOptimizerAdjustableCellGroup) Implements System.Collections.Generic.IEnumerable(Of RiskOptimizerAdjustableCellGroup).GetEnumerator

    Me.UpdateCollection()
    Return Me.m_Groups.GetEnumerator()

  End Function

  Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

    Me.UpdateCollection()
    Return CType(Me.m_Groups.GetEnumerator(), System.Collections.IEnumerator)

  End Function

  ''' <summary>
  ''' The public, non-interface GetEnumerator lets COM clients such as VBA use For Each through the
  ''' class interface. EditorBrowsable Never hides it from IntelliSense.
  ''' </summary>
  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
  Public Function GetEnumerator() As System.Collections.IEnumerator

    Me.UpdateCollection()
    Return CType(Me.m_Groups.GetEnumerator(), System.Collections.IEnumerator)

  End Function

  ''' <summary>
  ''' p_Index follows g_BaseIndex while the backing Collection is zero-based. For example, with
  ''' g_BaseIndex 1, Item(1) returns m_Groups(0). An index outside the list throws
  ''' ArgumentOutOfRangeException from Collection.
  ''' </summary>
  Public Default ReadOnly Property Item( _
    ByVal p_Index As Integer _
    ) As RiskOptimizerAdjustableCellGroup

    Get
      UpdateCollection()
      Return Me.m_Groups(p_Index - g_BaseIndex)
    End Get
  End Property

#End Region

  ''' <summary>
  ''' The client's index is turned into a zero-based one before the inner model removes that item.
  ''' For example, with g_BaseIndex 1, Remove(2) passes 1. The refresh then disposes the removed
  ''' item's wrapper, and coloring and the change notice follow.
  ''' </summary>
  Public Sub Remove(ByVal index As Integer)
    index -= g_BaseIndex
    Me.m_InnerObject.Remove(index)

    Me.UpdateCollection()
    Me.UpdateColoredCells()
  End Sub

  Public Sub RemoveAll()
    ' The CType cast requires m_InnerObject to be an OptAdjustableCellGroups, and throws
    ' InvalidCastException otherwise.
    CType(m_InnerObject, OptAdjustableCellGroups).RemoveAll()
    Me.UpdateCollection()
    Me.UpdateColoredCells()
  End Sub


#Region "Add Functions"
  ''' <summary>
  ''' Each Add method asks the inner collection to create the group with the chosen solving method
  ''' and then returns its wrapper through AddInternal. ApplyUserDefaults is passed through
  ''' unchanged.
  ''' </summary>
  Public Function AddWithRecipeSolvingMethod(Optional ByVal ApplyUserDefaults As Boolean = False) As RiskOptimizerAdjustableCellGroup
    m_InnerObject.AddWithRecipeSolvingMethod(ApplyUserDefaults)
    Return Me.AddInternal
  End Function

  Public Function AddWithBudgetSolvingMethod(Optional ByVal ApplyUserDefaults As Boolean = False) As RiskOptimizerAdjustableCellGroup
    m_InnerObject.AddWithBudgetSolvingMethod(ApplyUserDefaults)
    Return Me.AddInternal()
  End Function

  Public Function AddWithOrderSolvingMethod(Optional ByVal ApplyUserDefaults As Boolean = False) As RiskOptimizerAdjustableCellGroup
    m_InnerObject.AddWithOrderSolvingMethod(ApplyUserDefaults)
    Return Me.AddInternal
  End Function

  Public Function AddWithGroupingSolvingMethod(Optional ByVal ApplyUserDefaults As Boolean = False) As RiskOptimizerAdjustableCellGroup
    m_InnerObject.AddWithGroupingSolvingMethod(ApplyUserDefaults)
    Return Me.AddInternal()
  End Function

  ''' <summary>
  ''' ConstraintRange goes to the inner model as given; nothing is checked here.
  ''' </summary>
  Public Function AddWithProjectSolvingMethod(ByVal ConstraintRange As Microsoft.Office.Interop.Excel.Range, Optional ByVal ApplyUserDefaults As Boolean = False) As RiskOptimizerAdjustableCellGroup
    m_InnerObject.AddWithProjectSolvingMethod(ConstraintRange, ApplyUserDefaults)
    Return Me.AddInternal()
  End Function

  ''' <summary>
  ''' NumTimeBlocks and ConstraintRange are forwarded unchanged to the inner collection.
  ''' </summary>
  Public Function AddWithScheduleSolvingMethod(ByVal NumTimeBlocks As Integer, ByVal ConstraintRange As Microsoft.Office.Interop.Excel.Range, Optional ByVal ApplyUserDefaults As Boolean = False) As RiskOptimizerAdjustableCellGroup
    m_InnerObject.AddWithScheduleSolvingMethod(NumTimeBlocks, ConstraintRange, ApplyUserDefaults)
    Return Me.AddInternal()
  End Function

#End Region

  ''' <summary>
  ''' Returns the last wrapper after a refresh. This holds only if the inner Add places the new item
  ''' last in its enumeration order.
  ''' </summary>
  Friend Function AddInternal() As RiskOptimizerAdjustableCellGroup
    Me.UpdateCollection()
    ' Count - 1 is a zero-based position and does not depend on g_BaseIndex. If the list is empty,
    ' this throws ArgumentOutOfRangeException.
    Return m_Groups.Item(m_Groups.Count() - 1)
  End Function


  ''' <summary>
  ''' Recomputes adjustable-cell coloring for the owning model, then passes that model's Excel
  ''' workbook to the optimizer's model-changed notification.
  ''' </summary>
  Private Sub UpdateColoredCells()
    Galvator.Risk.Main.OptUtilsGeneral.HandleAdjustableCellColoring(m_InnerObject.ModelInWorkbook)

    ' Casting ModelInWorkbook to OptModel is what gives access to ExcelWorkbook; a model of any
    ' other type throws InvalidCastException.
    g_Application.RISKOptimizer.RISKOptimizerModelDefinitionChanged(CType(m_InnerObject.ModelInWorkbook, OptModel).ExcelWorkbook)
  End Sub

End Class


<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Partial Public Class RiskOptimizerAdjustableCellRange

  ''' <summary>
  ''' Set once by Dispose and never cleared; CheckObject tests it before each access to the model.
  ''' </summary>
  Private m_Disposed As Boolean = False

  Friend Sub New( _
    ByVal p_InnerObject As OptAdjustableCellRangeInWorkbook _
    )
    Me.m_InnerObject = p_InnerObject
  End Sub


  ''' <summary>
  ''' Called by the owning collection when this range's item has left the model. Clearing
  ''' m_InnerObject also stops FindWrapperForItem from ever matching this wrapper again.
  ''' </summary>
  Friend Sub Dispose()
    Me.m_Disposed = True
    Me.m_InnerObject = Nothing
  End Sub


  ''' <summary>
  ''' Any property access after Dispose throws ObjectDisposedException, so a stale reference held by
  ''' a client cannot read or write the model.
  ''' </summary>
  Private Sub CheckObject()
    If Me.m_Disposed Then
      Throw New System.ObjectDisposedException("RiskOptimizerAdjustableCellRange")
    End If
  End Sub


  ''' <summary>
  ''' Skips CheckObject so that the owning collection can compare it during a refresh; after Dispose
  ''' it returns Nothing.
  ''' </summary>
  Friend ReadOnly Property InnerObject() As OptAdjustableCellRangeInWorkbook
    Get
      Return Me.m_InnerObject
    End Get
  End Property


  Public Sub Reserved(ByVal param8 As Integer)
    ' if you call from VBA it can be one method away
  End Sub

  <System.Runtime.InteropServices.ComVisible(False)>
  Public Overrides Function GetHashCode() As Integer
    Return MyBase.GetHashCode
  End Function

  <System.Runtime.InteropServices.ComVisible(False)>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    Return MyBase.Equals(obj)
  End Function


#Region "Properties"


  ''' <summary>
  ''' Every property below calls CheckObject and then reads or writes the inner object directly,
  ''' with no range or consistency checks in this class.
  ''' </summary>
  Public Property AdjustableCells() As Excel.Range
    Get
      CheckObject()
      Return Me.m_InnerObject.AdjustableCells
    End Get
    Set(value As Excel.Range)
      CheckObject()
      Me.m_InnerObject.AdjustableCells = value
    End Set
  End Property

  Public Property Enabled() As Boolean
    Get
      CheckObject()
      Return Me.m_InnerObject.Enabled
    End Get
    Set(value As Boolean)
      CheckObject()
      Me.m_InnerObject.Enabled = value
    End Set
  End Property

  ''' <summary>
  ''' MaxValue and MaxRange, like MinValue and MinRange, are forwarded as two separate properties;
  ''' this class does not keep one in step with the other.
  ''' </summary>
  Public Property MaxValue() As Double
    Get
      CheckObject()
      Return Me.m_InnerObject.MaxValue
    End Get
    Set(value As Double)
      CheckObject()
      Me.m_InnerObject.MaxValue = value
    End Set
  End Property

  Public Property MaxRange() As Excel.Range
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.MaxRange
    End Get
    Set(value As Excel.Range)
      Me.CheckObject()
      Me.m_InnerObject.MaxRange = value
    End Set
  End Property

  Public Property MinValue() As Double
    Get
      CheckObject()
      Return Me.m_InnerObject.MinValue
    End Get
    Set(value As Double)
      CheckObject()
      Me.m_InnerObject.MinValue = value
    End Set
  End Property

  Public Property MinRange() As Excel.Range
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.MinRange
    End Get
    Set(value As Excel.Range)
      Me.CheckObject()
      Me.m_InnerObject.MinRange = value
    End Set
  End Property

  Public Property IsInteger() As Boolean
    Get
      CheckObject()
      Return Me.m_InnerObject.IsInteger
    End Get
    Set(value As Boolean)
      CheckObject()
      Me.m_InnerObject.IsInteger = value
    End Set
  End Property

  ''' <summary>
  ''' The step size is stored as given, including zero or negative values.
  ''' </summary>
  Public Property DiscreteStepSize() As Double
    Get
      CheckObject()
      Return Me.m_InnerObject.DiscreteStepSize
    End Get
    Set(value As Double)
      CheckObject()
      Me.m_InnerObject.DiscreteStepSize = value
    End Set
  End Property

  Public Property ExcludeMinValue() As Boolean
    Get
      CheckObject()
      Return Me.m_InnerObject.ExcludeMinValue
    End Get
    Set(value As Boolean)
      CheckObject()
      Me.m_InnerObject.ExcludeMinValue = value
    End Set
  End Property

  Public Property ExcludeMaxValue() As Boolean
    Get
      CheckObject()
      Return Me.m_InnerObject.ExcludeMaxValue
    End Get
    Set(value As Boolean)
      CheckObject()
      Me.m_InnerObject.ExcludeMaxValue = value
    End Set
  End Property
#End Region

End Class


<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Partial Public Class RiskOptimizerAdjustableCellRanges
  Implements System.Collections.Generic.IEnumerable(Of RiskOptimizerAdjustableCellRange)

  '  InnerObject - OptAdjustableCellRangesInWorkbook object.
  'm_Ranges - collection that stores one wrapper for each "live" six wrapper inside of Innerobject.
  Private m_Ranges As Collection(Of RiskOptimizerAdjustableCellRange)

  ''' <summary>
  ''' Starts with an empty wrapper list, which the first UpdateCollection fills from the model.
  ''' </summary>
  Friend Sub New(ByVal p_RangesInWorkbook As OptAdjustableCellRangesInWorkbook)
    Me.m_InnerObject = p_RangesInWorkbook
    Me.m_Ranges = New Collection(Of RiskOptimizerAdjustableCellRange)
  End Sub

  'If necessary, re-create collection so that it includes wrappers for items in model 
  'and no wrappers for items that are no longer in the model.
  Private Sub UpdateCollection()

    ' Builds the new list in the model's order. Existing wrappers are reused by reference
    ' identity, so a client's RiskOptimizerAdjustableCellRange object stays the same across calls.
    Dim NewCollection As New Collection(Of RiskOptimizerAdjustableCellRange)
    ' The removals below work on a copy: a For Each over the list handed out earlier may still be running.
    Me.m_Ranges = New Collection(Of RiskOptimizerAdjustableCellRange)(Me.m_Ranges.ToList())
    Dim InnerItem As OptAdjustableCellRangeInWorkbook
    Dim WrappedItem As RiskOptimizerAdjustableCellRange

    'Add any wrappers to NewCollection that we already have, and create new wrappers for
    'any new items
    For Each InnerItem In Me.m_InnerObject
      ' Moving a match out of the old list leaves that list holding only wrappers whose ranges
      ' have gone. A duplicate inner item gets a second wrapper.
      WrappedItem = Me.FindWrapperForItem(InnerItem)
      If Not WrappedItem Is Nothing Then
        NewCollection.Add(WrappedItem)
        Me.m_Ranges.Remove(WrappedItem)
      Else
        NewCollection.Add(New RiskOptimizerAdjustableCellRange(InnerItem))
      End If
    Next InnerItem

    'Dispose any wrappers in collection that do not have items in the model
    For Each WrappedItem In Me.m_Ranges
      ' Dispose sets m_Disposed, so a client that still holds one of these wrappers gets
      ' ObjectDisposedException from CheckObject on its next property access.
      WrappedItem.Dispose()
    Next WrappedItem

    Me.m_Ranges = NewCollection
  End Sub

  ''' <summary>
  ''' Matches by reference (Is) with a linear scan and returns Nothing when no wrapper holds the
  ''' item.
  ''' </summary>
  Private Function FindWrapperForItem(ByVal InnerItem As OptAdjustableCellRangeInWorkbook) As RiskOptimizerAdjustableCellRange

    Dim WrappedItem As RiskOptimizerAdjustableCellRange
    For Each WrappedItem In Me.m_Ranges
      If WrappedItem.InnerObject Is InnerItem Then
        Return WrappedItem
      End If
    Next WrappedItem

    Return Nothing

  End Function


  Public Sub Reserved(ByVal param8 As Integer)
    ' if you call from VBA it can be one method away
  End Sub


  ''' <summary>
  ''' Redeclared only to hide GetHashCode and Equals from the AutoDual class interface; the behavior
  ''' of the base implementations is unchanged.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(False)>
  Public Overrides Function GetHashCode() As Integer
    Return MyBase.GetHashCode()
  End Function

  <System.Runtime.InteropServices.ComVisible(False)>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    Return MyBase.Equals(obj)
  End Function


#Region "IEnumerable Implementation"

  ''' <summary>
  ''' Refreshes first, so the count matches the model's current ranges.
  ''' </summary>
  Public ReadOnly Property Count() As Integer
    Get
      UpdateCollection()
      Return Me.m_Ranges.Count
    End Get
  End Property

  Private Function IEnumerableOfObject_GetEnumerator() As System.Collections.Generic.IEnumerator(Of RiskOptimizerAdjustableCellRange) Implements System.Collections.Generic.IEnumerable(Of RiskOptimizerAdjustableCellRange).GetEnumerator

    Me.UpdateCollection()
    Return Me.m_Ranges.GetEnumerator()

  End Function

  ''' <summary>
  ''' Both enumerator paths refresh first and then hand out an enumerator over the list that the
  ''' refresh has just built.
  ''' </summary>
  Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

    Me.UpdateCollection()
    Return CType(Me.m_Ranges.GetEnumerator(), System.Collections.IEnumerator)

  End Function

  ''' <summary>
  ''' Gives COM clients such as VBA For Each support through the class interface, while hiding the
  ''' method from IntelliSense.
  ''' </summary>
  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
  Public Function GetEnumerator() As System.Collections.IEnumerator

    Me.UpdateCollection()
    Return CType(Me.m_Ranges.GetEnumerator(), System.Collections.IEnumerator)

  End Function

  ''' <summary>
  ''' With g_BaseIndex 1, Item(3) reads m_Ranges(2). An index outside the list throws
  ''' ArgumentOutOfRangeException.
  ''' </summary>
  Public Default ReadOnly Property Item( _
    ByVal p_Index As Integer _
    ) As RiskOptimizerAdjustableCellRange

    Get
      UpdateCollection()
      Return Me.m_Ranges(p_Index - g_BaseIndex)
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Converts the client's index to zero-based before removing from the model. The refresh then
  ''' disposes the wrapper of the removed range, and the coloring and change notice follow.
  ''' </summary>
  Public Sub Remove(ByVal index As Integer)
    index -= g_BaseIndex

    Me.m_InnerObject.Remove(index)

    Me.UpdateCollection()
    Me.UpdateColoredCells()
  End Sub

  Public Sub RemoveAll()

    ' The cast requires m_InnerObject to be an OptAdjustableCellRanges, and throws
    ' InvalidCastException otherwise.
    CType(m_InnerObject, OptAdjustableCellRanges).RemoveAll()

    Me.UpdateCollection()
    Me.UpdateColoredCells()
  End Sub


#Region "Add Functions"

  ''' <summary>
  ''' MinValueOrRange and MaxValueOrRange are typed Object and passed on untouched, so the inner
  ''' collection decides how to read a number or a Range. The optional flags default to False and
  ''' DiscreteStepSize to 0.
  ''' </summary>
  Public Function AddForRecipeSolvingMethod(ByVal AdjustableCells As Excel.Range, ByVal MinValueOrRange As Object, ByVal MaxValueOrRange As Object, Optional ByRef IsInteger As Boolean = False, Optional ExcludeMinValue As Boolean = False, Optional ExcludeMaxValue As Boolean = False, Optional DiscreteStepSize As Double = 0) As RiskOptimizerAdjustableCellRange
    Me.m_InnerObject.AddForRecipeSolvingMethod(AdjustableCells, MinValueOrRange, MaxValueOrRange, IsInteger, ExcludeMinValue, ExcludeMaxValue, DiscreteStepSize)
    Return Me.AddInternal()
  End Function

  Public Function AddForBudgetSolvingMethod(ByVal AdjustableCells As Excel.Range, ByVal MinValueOrRange As Object, ByVal MaxValueOrRange As Object, Optional ByRef IsInteger As Boolean = False, Optional ExcludeMinValue As Boolean = False, Optional ExcludeMaxValue As Boolean = False, Optional DiscreteStepSize As Double = 0) As RiskOptimizerAdjustableCellRange
    Me.m_InnerObject.AddForBudgetSolvingMethod(AdjustableCells, MinValueOrRange, MaxValueOrRange, IsInteger, ExcludeMinValue, ExcludeMaxValue, DiscreteStepSize)
    Return Me.AddInternal()
  End Function

  ''' <summary>
  ''' The grouping, order, project and schedule forms take only the cell range, with no bounds or
  ''' flags.
  ''' </summary>
  Public Function AddForGroupingSolvingMethod(ByVal adjustableCells As Excel.Range) As RiskOptimizerAdjustableCellRange
    Me.m_InnerObject.AddForGroupingSolvingMethod(adjustableCells)
    Return Me.AddInternal()
  End Function

  Public Function AddForOrderSolvingMethod(ByVal adjustableCells As Excel.Range) As RiskOptimizerAdjustableCellRange
    Me.m_InnerObject.AddForOrderSolvingMethod(adjustableCells)
    Return Me.AddInternal()
  End Function

  Public Function AddForProjectSolvingMethod(ByVal adjustableCells As Excel.Range) As RiskOptimizerAdjustableCellRange
    Me.m_InnerObject.AddForProjectSolvingMethod(adjustableCells)
    Return Me.AddInternal()
  End Function

  Public Function AddForScheduleSolvingMethod(ByVal adjustableCells As Excel.Range) As RiskOptimizerAdjustableCellRange
    Me.m_InnerObject.AddForScheduleSolvingMethod(adjustableCells)
    Return Me.AddInternal()
  End Function

#End Region

  ''' <summary>
  ''' Refreshes, updates coloring and then returns the last wrapper. This relies on the inner Add
  ''' placing the new range last. Count - 1 is zero-based whatever g_BaseIndex is.
  ''' </summary>
  Private Function AddInternal() As RiskOptimizerAdjustableCellRange
    Me.UpdateCollection()
    UpdateColoredCells()
    Return Me.m_Ranges.Item(Me.m_Ranges.Count - 1)
  End Function


  ''' <summary>
  ''' Recolors adjustable cells for the model and signals that its definition changed, passing the
  ''' workbook obtained through the OptModel cast.
  ''' </summary>
  Private Sub UpdateColoredCells()
    Galvator.Risk.Main.OptUtilsGeneral.HandleAdjustableCellColoring(m_InnerObject.ModelInWorkbook)

    g_Application.RISKOptimizer.RISKOptimizerModelDefinitionChanged(CType(m_InnerObject.ModelInWorkbook, OptModel).ExcelWorkbook)
  End Sub

End Class


<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Partial Public Class RiskOptimizerConstraint

  ''' <summary>
  ''' Becomes True only in Dispose, after which CheckObject makes every checked member throw.
  ''' </summary>
  Private m_Disposed As Boolean = False

  Friend Sub New( _
    ByVal p_InnerObject As OptConstraintInWorkbook _
    )
    Me.m_InnerObject = p_InnerObject
  End Sub


  ''' <summary>
  ''' Called by the owning collection once this constraint is gone from the model. Clearing
  ''' m_InnerObject stops any identity match against it.
  ''' </summary>
  Friend Sub Dispose()
    Me.m_Disposed = True
    Me.m_InnerObject = Nothing
  End Sub


  Private Sub CheckObject()
    If Me.m_Disposed Then
      Throw New System.ObjectDisposedException("RiskOptimizerConstraint")
    End If
  End Sub


  ''' <summary>
  ''' Left unchecked so the owner can compare it while refreshing; after Dispose it returns Nothing.
  ''' </summary>
  Friend ReadOnly Property InnerObject() As OptConstraintInWorkbook
    Get
      Return Me.m_InnerObject
    End Get
  End Property


  Public Sub Reserved(ByVal param8 As Integer)
    ' if you call from VBA it can be one method away
  End Sub


  <System.Runtime.InteropServices.ComVisible(False)>
  Public Overrides Function GetHashCode() As Integer
    Return MyBase.GetHashCode
  End Function


  <System.Runtime.InteropServices.ComVisible(False)>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    Return MyBase.Equals(obj)
  End Function


#Region "Constraint Properties"

  ''' <summary>
  ''' CType converts an enum by its numeric value, so each public enum member must keep the same
  ''' number as its inner counterpart.
  ''' </summary>
  Public ReadOnly Property ConstraintType() As RiskOptimizerConstraintType
    Get
      Me.CheckObject()
      Return CType(Me.m_InnerObject.ConstraintType, RiskOptimizerConstraintType)
    End Get
  End Property

  Public Property Description() As String
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.Description
    End Get
    Set(ByVal value As String)
      Me.CheckObject()
      Me.m_InnerObject.Description = value
    End Set
  End Property

  Public Property Enabled() As Boolean
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.Enabled
    End Get
    Set(ByVal value As Boolean)
      Me.CheckObject()
      Me.m_InnerObject.Enabled = value
    End Set
  End Property

  Public ReadOnly Property EntryMode() As RiskOptimizerConstraintEntryMode
    Get
      Me.CheckObject()
      Return CType(Me.m_InnerObject.EntryMode, RiskOptimizerConstraintEntryMode)
    End Get
  End Property

  Public ReadOnly Property EvaluationTime() As RiskOptimizerConstraintEvaluationTime
    Get
      Me.CheckObject()
      Return CType(Me.m_InnerObject.EvaluationTime, RiskOptimizerConstraintEvaluationTime)
    End Get
  End Property

  ''' <summary>
  ''' Writes through a method rather than the EvaluationTime property, which is read-only. The value
  ''' is cast by number into OptimizerConstraintEvaluationTime.
  ''' </summary>
  Public Sub EvaluationTime_Set(ByVal p_EvalTime As RiskOptimizerConstraintEvaluationTime)
    Me.CheckObject()
    Me.m_InnerObject.EvaluationTime = CType(p_EvalTime, OptimizerConstraintEvaluationTime)
  End Sub

  ''' <summary>
  ''' Passes OmitActiveSheetName as the first argument of FormulaToDisplay and False as the second.
  ''' </summary>
  Public ReadOnly Property Formula(ByVal OmitActiveSheetName As Boolean) As String
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.FormulaToDisplay(OmitActiveSheetName, False)
    End Get
  End Property

  ''' <summary>
  ''' Differs from Formula only in passing True as the second argument, and it never omits the
  ''' active sheet name.
  ''' </summary>
  Public ReadOnly Property FormulaLocal() As String
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.FormulaToDisplay(False, True)
    End Get
  End Property

  Public ReadOnly Property IsMetOnCurrentTrial() As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' The penalty formula getters follow the same pattern: (False, False) for the plain form and
  ''' (False, True) for the Local form.
  ''' </summary>
  Public ReadOnly Property PenaltyFunctionFormula() As String
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.PenaltyFunctionFormulaToDisplay(False, False)
    End Get
  End Property

  Public ReadOnly Property PenaltyFunctionFormulaLocal() As String
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.PenaltyFunctionFormulaToDisplay(False, True)
    End Get
  End Property


  Public Property Precision() As Double
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.Precision
    End Get
    Set(ByVal value As Double)
      Me.CheckObject()
      Me.m_InnerObject.Precision = value
    End Set
  End Property

  ''' <summary>
  ''' PrecisionSetToAutomatic and PrecisionIsAutomatic go straight to the inner object; Precision
  ''' itself is read and written separately.
  ''' </summary>
  Public Sub PrecisionSetToAutomatic()
    Me.CheckObject()
    Me.m_InnerObject.PrecisionSetToAutomatic()
  End Sub

  Public Function PrecisionIsAutomatic() As Boolean
    Me.CheckObject()
    Return Me.m_InnerObject.PrecisionIsAutomatic
  End Function


  ''' <summary>
  ''' The SimpleEntry_ values are read-only here and are returned as the inner object reports them,
  ''' whatever the constraint's EntryMode is.
  ''' </summary>
  Public ReadOnly Property SimpleEntry_LeftValue() As Double
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.SimpleEntry_LeftValue
    End Get
  End Property

  Public ReadOnly Property SimpleEntry_RightValue() As Double
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.SimpleEntry_RightValue
    End Get
  End Property

  ''' <summary>
  ''' Operators and the statistic are converted by numeric value, in the same way as ConstraintType.
  ''' </summary>
  Public ReadOnly Property SimpleEntry_LeftOperator() As RiskOptimizerConstraintOperator
    Get
      Me.CheckObject()
      Return CType(Me.m_InnerObject.SimpleEntry_LeftOperator, RiskOptimizerConstraintOperator)
    End Get
  End Property

  Public ReadOnly Property SimpleEntry_RightOperator() As RiskOptimizerConstraintOperator
    Get
      Me.CheckObject()
      Return CType(Me.m_InnerObject.SimpleEntry_RightOperator, RiskOptimizerConstraintOperator)
    End Get
  End Property

  Public ReadOnly Property SimpleEntry_StatisticToConstrain() As RiskOptimizerStatistic
    Get
      Me.CheckObject()
      Return CType(Me.m_InnerObject.SimpleEntry_StatisticToConstrain, RiskOptimizerStatistic)
    End Get
  End Property

  Public ReadOnly Property SimpleEntry_StatisticParameter() As Double
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.SimpleEntry_StatisticParameter
    End Get
  End Property

  Public ReadOnly Property SimpleEntry_ConstrainedRange() As Microsoft.Office.Interop.Excel.Range
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.SimpleEntry_ConstrainedRange
    End Get
  End Property


  Public ReadOnly Property UseForEfficientFrontier() As Boolean
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.UseForEfficientFrontier
    End Get
  End Property

  Public ReadOnly Property EF_MinimumConstrainingValue() As Double
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.EF_MinimumConstrainingValue
    End Get
  End Property

  Public ReadOnly Property EF_MaximumConstrainingValue() As Double
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.EF_MaximumConstrainingValue
    End Get
  End Property

  Public ReadOnly Property EF_NumberOfConstrainingValuesBetweenMinAndMax() As Integer
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.EF_NumberOfConstrainingValuesBetweenMinAndMax
    End Get
  End Property

  ''' <summary>
  ''' Hidden from COM because generic List(Of Double) cannot be exposed through COM interop. COM
  ''' clients use EF_ListOfConstrainingValues_GetArray instead.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(False)>
  Public ReadOnly Property EF_ListOfConstrainingValues() As System.Collections.Generic.List(Of Double)
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.EF_ConstrainingValuesFromList()
    End Get
  End Property

  ''' <summary>
  ''' The return is marshaled as a SAFEARRAY of VT_R8 doubles, which VBA can take as a Double array.
  ''' </summary>
  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
  Public Function EF_ListOfConstrainingValues_GetArray() As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType:=System.Runtime.InteropServices.VarEnum.VT_R8)> System.Array
    Me.CheckObject()
    ' Copies the inner list to an array and passes it through ArrayUtil.ArrayChangeBaseIndex with
    ' g_BaseIndex, so the array's lower bound can follow the same base as the collection indexes.
    Return ArrayUtil.ArrayChangeBaseIndex(Me.m_InnerObject.EF_ConstrainingValuesFromList.ToArray(), GetType(Double), g_BaseIndex)
  End Function


  Public ReadOnly Property EF_ExcelRangeWithConstrainingValues() As Microsoft.Office.Interop.Excel.Range
    Get
      Me.CheckObject()
      Return Me.m_InnerObject.EF_ExcelRangeWithConstrainingValues()
    End Get
  End Property

#End Region

End Class
