Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' A collection of <see cref="OptAdjustableCellRangeInMemory"/> objects in a 
''' <see cref="OptAdjustableCellGroupInMemory"/> object.
''' </summary>
''' <remarks>
''' <para>A collection of OptAdjustableCellRangesInMemory objects is an enumerable, countable collection.</para>
''' <para>Has a custom Add method.</para>
''' </remarks>
Partial Public Class OptAdjustableCellRangesInMemory
    Inherits OptAdjustableCellRanges
    Implements IReadOnlyCollection(Of OptAdjustableCellRangeInMemory)

    ''' <summary>
    ''' All arguments are optional, but Add reads m_ParentGroup.CollectionIndex, so a collection
    ''' built without a parent group cannot add ranges.
    ''' </summary>
    Public Sub New(
        Optional ByVal p_Model As OptModelInMemory = Nothing,
        Optional ByVal p_ParentGroup As OptAdjustableCellGroup = Nothing,
        Optional ByVal p_AdjGroupCollectionIndex As Integer = -1)

        MyBase.New(p_Model, p_ParentGroup)
        m_ModelInMemory = p_Model
        m_AdjGroupCollectionIndex = p_AdjGroupCollectionIndex
    End Sub

    ''' <summary>
    ''' Total number of <see cref="OptAdjustableCellRangeInMemory"/> objects in the collection.
    ''' </summary>
    ''' <returns>An Integer</returns>
    Private ReadOnly Property _Count As Integer _
        Implements IReadOnlyCollection(Of OptAdjustableCellRangeInMemory).Count
        Get
            ' Delegates to the public Count member rather than reading m_Collection itself.
            Return Me.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of OptAdjustableCellRangeInMemory) _
        Implements IEnumerable(Of OptAdjustableCellRangeInMemory).GetEnumerator
        Return m_Collection.Cast(Of OptAdjustableCellRangeInMemory)().GetEnumerator()
    End Function

    ''' <summary>
    ''' Return the specified <see cref="OptAdjustableCellRangeInMemory"/> object in the collection.
    ''' </summary>
    ''' <param name="index">The index of the  <see cref="OptAdjustableCellRangeInMemory"/> object in 
    ''' the collection</param>
    ''' <returns>An <see cref="OptAdjustableCellRangeInMemory"/> object</returns>
    Default Public ReadOnly Property ItemInMemory  _
        (ByVal index As Integer)  _
        As OptAdjustableCellRangeInMemory
        Get
            Return DirectCast(m_Collection.Item(index), OptAdjustableCellRangeInMemory)
        End Get
    End Property

    ''' <summary>
    ''' Add an <see cref="OptAdjustableCellRangeInMemory"/> object.
    ''' </summary>
    ''' <param name="p_AdjustableCells">The adjustable cells for this range: This parameter is a 
    ''' <see cref="Microsoft.Office.Interop.Excel.Range"/> object.</param>
    ''' <param name="p_MinValue">The Minimum value for this range.  This parameter is required.</param>
    ''' <param name="p_MinRange">A range for the minimum value of the adjustable cells.</param>
    ''' <param name="p_MaxValue">The Maximum value for this range.  This parameter is required.</param>
    ''' <param name="p_MaxRange">A range for the maximum value of the adjustable cells.</param>
    ''' <param name="p_IsInteger">Whether this adjustable cell range takes on integer values, 
    ''' default to False.</param>
    ''' <param name="p_ExcludeMinValue">Whether or not the lower limit of the range is excluded; default to 
    ''' False.</param>
    ''' <param name="p_ExcludeMaxValue">Whether or not the upper limit of the range is excluded; default to
    ''' False.</param>
    ''' <param name="p_DiscreteStepSize">The discrete step size of the adjustable cells; default to 0.</param>
    ''' <returns>An <see cref="OptAdjustableCellRangeInMemory"/> object.</returns>
    Public Overrides Function Add _
        (ByVal p_AdjustableCells As Excel.Range,
         ByVal p_MinValue As Double,
         ByVal p_MinRange As Excel.Range,
         ByVal p_MaxValue As Double,
         ByVal p_MaxRange As Excel.Range,
         Optional ByVal p_IsInteger As Boolean = False,
         Optional ByVal p_ExcludeMinValue As Boolean = False,
         Optional ByVal p_ExcludeMaxValue As Boolean = False,
         Optional ByVal p_DiscreteStepSize As Double = 0) _
        As OptAdjustableCellRange
        ' Add a new cell range incorporating the applicable defaults 
        Dim l_OptAdjustableCellRangeInMemory _
            As New OptAdjustableCellRangeInMemory(m_ModelInMemory,
                                                  m_ParentGroup.CollectionIndex, m_Collection.Count)

        ' The new range was created with its parent group's index and the current count as its
        ' own index, the position it takes once appended. For example, a group holding 2
        ' ranges gives the new one index 2.
        l_OptAdjustableCellRangeInMemory.AdjustableCells = p_AdjustableCells
        l_OptAdjustableCellRangeInMemory.MinValue = p_MinValue
        l_OptAdjustableCellRangeInMemory.MinRange = p_MinRange
        l_OptAdjustableCellRangeInMemory.MaxValue = p_MaxValue
        l_OptAdjustableCellRangeInMemory.MaxRange = p_MaxRange
        l_OptAdjustableCellRangeInMemory.ExcludeMinValue = p_ExcludeMinValue
        l_OptAdjustableCellRangeInMemory.ExcludeMaxValue = p_ExcludeMaxValue
        l_OptAdjustableCellRangeInMemory.IsInteger = p_IsInteger
        l_OptAdjustableCellRangeInMemory.DiscreteStepSize = p_DiscreteStepSize
        ' The range is appended only after every property is set, so a setter that throws
        ' leaves the collection unchanged.
        m_Collection.Add(l_OptAdjustableCellRangeInMemory)
        Return l_OptAdjustableCellRangeInMemory
    End Function

End Class
