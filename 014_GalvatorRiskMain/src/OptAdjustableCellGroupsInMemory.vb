Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.DT.XLUtil

''' <summary>
''' A collection of <see cref="OptAdjustableCellGroupInMemory"/> objects
''' for optimization on an in-memory model.
''' </summary>
''' <remarks>
''' This collection is for models using the budget, recipe, order, grouping, schedule
''' or project solving methods.
'''<para>A collection of OptAdjustableCellGroups objects is an enumerable, countable collection.</para>
''' <para>Has 2 custom methods, Add (with 4 optional parameters excluding p_SolvingMethod) and Remove.</para>
''' </remarks>
Partial Public Class OptAdjustableCellGroupsInMemory
    Inherits OptAdjustableCellGroups
    Implements IReadOnlyCollection(Of OptAdjustableCellGroupInMemory)
    Private m_ModelInMemory As OptModelInMemory

    ''' <summary>
    ''' The model is optional. The same reference is kept both in the base class and as
    ''' m_ModelInMemory, which Add passes to each new group.
    ''' </summary>
    Public Sub New(Optional ByVal p_Model As OptModelInMemory = Nothing)
        MyBase.New(p_Model)
        m_ModelInMemory = p_Model
    End Sub

    ''' <summary>
    ''' Total number of <see cref="OptAdjustableCellGroupInMemory"/> objects in the collection.
    ''' </summary>
    ''' <returns>An Integer</returns>
    Private ReadOnly Property ICount As Integer _
        Implements IReadOnlyCollection(Of OptAdjustableCellGroupInMemory).Count
        Get
            Return m_Collection.Count()
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of OptAdjustableCellGroupInMemory) _
        Implements IEnumerable(Of OptAdjustableCellGroupInMemory).GetEnumerator
        ' Cast is lazy, so an element that is not an OptAdjustableCellGroupInMemory only
        ' throws InvalidCastException when enumeration reaches it.
        Return m_Collection.Cast(Of OptAdjustableCellGroupInMemory)().GetEnumerator()
    End Function

    ''' <summary>
    ''' Return the specified <see cref="OptAdjustableCellGroupInMemory"/> object in the collection.
    ''' </summary>
    ''' <param name="index">The index of the <see cref="OptAdjustableCellGroupInMemory"/> object in 
    ''' the collection</param>
    ''' <returns>An <see cref="OptAdjustableCellGroupInMemory"/> object </returns>
    ''' <remarks>If index is less than zero or greater than the total number of  
    ''' <see cref="OptAdjustableCellGroupInMemory"/> objects in the collection minus 1, an 
    ''' ArgumentOutOfRangeException will be thrown.
    ''' </remarks>
    Default Public ReadOnly Property ItemInMemory _
        (ByVal index As Integer) _
        As OptAdjustableCellGroupInMemory
        Get
            ' Index checking is left to m_Collection.Item. DirectCast throws
            ' InvalidCastException if the stored item is of another group type.
            Return DirectCast(m_Collection.Item(index), OptAdjustableCellGroupInMemory)
        End Get
    End Property

    ''' <summary>
    ''' Remove a <see cref="OptAdjustableCellGroupInMemory"/> object from the collection
    ''' by its index.
    ''' </summary>
    ''' <param name="index">The index of the <see cref="OptAdjustableCellGroupInMemory"/> object 
    ''' to be removed from the collection</param>
    ''' <remarks><para>If index is less than zero or greater than the total number of <see 
    ''' cref="OptAdjustableCellGroupInMemory"/> objects in the collection minus 1, an 
    ''' ArgumentOutOfRangeException will be thrown.</para>
    ''' <para>All <see cref="OptAdjustableCellGroupInMemory"/> objects' indexes in the collection that
    ''' come after the removed item will be decreased by 1, and their CollectionIndex properties
    ''' will be updated accordingly.</para>
    ''' </remarks>
    Public Overrides Sub Remove(ByVal index As Integer)
        If index < 0 Or index > m_Collection.Count - 1 Then
            Throw New ArgumentOutOfRangeException("Index")
        End If

        ' Remove associated adjustable cell group from the collection
        If index < 0 Or index > m_Collection.Count - 1 Then
            Throw New ArgumentOutOfRangeException("Index")
        End If
        ' Removal shifts every later group down by one position.
        m_Collection.RemoveAt(index)

        ' Reset adjustable cell groups' indexes in the collection
        For i = index To m_Collection.Count - 1
            ' Only the groups from the removed position on are renumbered, so each
            ' CollectionIndex matches its new place. For example, removing index 1 of 4 groups
            ' moves old groups 2 and 3 to indexes 1 and 2. Removing the last group runs no
            ' iteration.
            Me.ItemInMemory(i).UpdateCollectionIndex(i)
        Next i
    End Sub

End Class
