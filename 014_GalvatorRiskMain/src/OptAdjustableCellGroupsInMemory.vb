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
    Private ReadOnly Property Count_OfcOAMIMIROC As Integer _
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
    ''' Add an <see cref="OptAdjustableCellGroupInMemory"/> to the collection.
    ''' </summary>
    ''' <param name="p_SolvingMethod">An <see cref="OptimizerSolvingMethod"/>.
    ''' This parameter is <b>required</b>.</param>
    ''' <param name="p_Description">The description of the adjustable cell group, as displayed on the 
    ''' Adjustable Cells panel on the Task Pane.  The default value is an empty string.</param>
    ''' <param name="p_NumTimeBlocks">The number of time blocks of a group using the 
    ''' <see cref="OptimizerSolvingMethod.Schedule"/> solving method.  The value will be 2 if not 
    ''' given an explicit value. </param>
    ''' <param name="p_ConstraintRange">A table on a spreadsheet for constraint definitions.  
    ''' This parameter is a <see cref="Microsoft.Office.Interop.Excel.Range"/> object.  This value 
    ''' should only be set for groups using the <see cref="OptimizerSolvingMethod.Project"/> or 
    ''' <see cref="OptimizerSolvingMethod.Schedule"/> solving method.</param>
    ''' <param name="p_GroupNameRange">A row of cell(s) for the group names to reside on a spreadsheet, 
    ''' with the same size as the number of group names.  
    ''' This value only needs to be set for groups using the 
    ''' <see cref="OptimizerSolvingMethod.Grouping"/> solving method.  This parameter is a 
    ''' <see cref="Microsoft.Office.Interop.Excel.Range"/> object.
    ''' </param>
    ''' <returns>An <see cref="OptAdjustableCellGroupInMemory"/> object that was just added to the 
    ''' collection</returns>
    ''' <remarks>
    ''' <para>The p_SolvingMethod parameter is required, and p_Description is optional; if a value is not
    ''' given, the Description property will be set to an empty string.  p_NumTimeBlocks is optional, and
    ''' if given, must be within the range of 1 to 32767; if not given, a default value of 2 will be assigned.  
    ''' p_ConstraintRange can be an empty cells or formula written to a spreadsheet by the user.  
    ''' So long as governing criteria (dimensions, etc.) are satisfied, no other checks are performed 
    ''' on the contents of this table.  User defined cell formulas can use functions that reference 
    ''' adjustable cells from any adjustable cell group less than the current group index.</para>
    ''' <para>The <see cref="Microsoft.Office.Interop.Excel.Range"/> object for p_ConstraintRange
    ''' must not have disjoint cells and must not cover cells from more than one worksheet.  This range must have 
    ''' at least 2 columns. The number of rows must be equal to the number of adjustable cells in the same 
    ''' adjustable cell group, plus the number of constraints, plus an extra row for header row if objective 
    ''' cell is ranked by user satisfaction level.</para>
    ''' <para>p_GroupNameRange is optional and only applicable for the <see cref="OptimizerSolvingMethod.Grouping"/> 
    ''' solving method.</para>
    ''' </remarks>
    Public Overrides Function Add _
        (ByVal p_SolvingMethod As OptimizerSolvingMethod,
         Optional ByVal p_Description As String = "",
         Optional ByVal p_NumTimeBlocks As Integer = 2,
         Optional ByVal p_ConstraintRange As Excel.Range = Nothing,
         Optional ByVal p_GroupNameRange As Excel.Range = Nothing) _
        As OptAdjustableCellGroup
        ' Add a new group incorporating the applicable defaults
        Dim l_OptAdjustableCellGroupInMemory As New OptAdjustableCellGroupInMemory(m_ModelInMemory,
                                                                                   m_Collection.Count())
        ' The new group was created with the current count as its collection index, which is
        ' the position it takes once appended below. For example, with groups 0 to 2 present
        ' it becomes group 3.
        l_OptAdjustableCellGroupInMemory.SolvingMethod = p_SolvingMethod
        l_OptAdjustableCellGroupInMemory.Description = p_Description
        l_OptAdjustableCellGroupInMemory.NumTimeBlocks = p_NumTimeBlocks
        l_OptAdjustableCellGroupInMemory.ConstraintRange = p_ConstraintRange
        l_OptAdjustableCellGroupInMemory.GroupNameRange = p_GroupNameRange
        ' The group is appended only after all properties are set, so if a setter throws,
        ' nothing is added to the collection.
        m_Collection.Add(l_OptAdjustableCellGroupInMemory)
        Return l_OptAdjustableCellGroupInMemory
    End Function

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
