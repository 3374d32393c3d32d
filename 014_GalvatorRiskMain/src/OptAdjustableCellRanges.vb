' Keeps an ordered list of adjustable cell ranges belonging to one adjustable-cell group and
' exposes it as a read-only enumerable collection, while derived classes supply Add. Removal goes
' through the overridable Remove, which renumbers every later range so that each range's stored
' position matches its list index. RemoveAll goes through the same Remove. When the group itself
' moves within its parent's collection, UpdateCollectionIndex records the new position and passes
' it to every range it holds.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports Galvator.DT.Core

''' <summary>
''' This is the base class for the OptAdjustable classes in all three Risk
''' products.  It has enough functionality to maintain a collection of 
''' OptAdjustableCellRange objects.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class OptAdjustableCellRanges
    Implements IReadOnlyCollection(Of OptAdjustableCellRange)

    Private m_Model As OptModel
    ''' <summary>
    ''' Protected so that derived Add implementations can append to the list that Count, Item,
    ''' enumeration and Remove all read.
    ''' </summary>
    Protected m_Collection As List(Of OptAdjustableCellRange)

    ''' <summary>
    ''' Set only through UpdateCollectionIndex in this class, so it stays zero until the parent
    ''' collection assigns a position.
    ''' </summary>
    Protected m_AdjGroupCollectionIndex As Integer
    Protected m_ParentGroup As OptAdjustableCellGroup

    Public MustOverride Function Add(ByVal p_AdjustableCells As Microsoft.Office.Interop.Excel.Range, ByVal p_MinValue As Double, ByVal p_MinRange As Microsoft.Office.Interop.Excel.Range, ByVal p_MaxValue As Double, ByVal p_MaxRange As Microsoft.Office.Interop.Excel.Range, _
                                     Optional ByVal p_IsInteger As Boolean = False, Optional ByVal p_ExcludeMinValue As Boolean = False, Optional ByVal p_ExcludeMaxValue As Boolean = False, Optional ByVal p_DiscreteStepSize As Double = 0) As OptAdjustableCellRange

    Protected Sub New(ByVal p_Model As OptModel, ByVal p_ParentGroup As OptAdjustableCellGroup)

        m_Model = p_Model
        m_Collection = New List(Of OptAdjustableCellRange)

        m_ParentGroup = p_ParentGroup

    End Sub

    Public Function GetEnumerator() As IEnumerator(Of OptAdjustableCellRange) Implements IEnumerable(Of OptAdjustableCellRange).GetEnumerator
        Return m_Collection.GetEnumerator
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_Collection.GetEnumerator
    End Function

    Private ReadOnly Property Count_IEnumerable() As Integer Implements IReadOnlyCollection(Of OptAdjustableCellRange).Count
        Get
            Return m_Collection.Count
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Collection.Count
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal index As Integer) As OptAdjustableCellRange
        Get
            Return m_Collection(index)
        End Get
    End Property


    ''' <summary>
    ''' After RemoveAt shifts later items down, each shifted range is told its new index. For
    ''' example, removing index 1 from four ranges gives the former items 2 and 3 the indices 1 and
    ''' 2.
    ''' </summary>
    Public Overridable Sub Remove(ByVal index As Integer)

        m_Collection.RemoveAt(index)

        For i As Integer = index To m_Collection.Count - 1
            Me(i).UpdateCollectionIndex(i)
        Next

    End Sub

    ''' <summary>
    ''' Removes from the end, so the renumbering loop in Remove has nothing to shift, and any
    ''' override of Remove is still applied to each item.
    ''' </summary>
    Public Sub RemoveAll()
        Do While Count > 0
            Remove(Count - 1)
        Loop
    End Sub

    ''' <summary>
    ''' The group's new position is copied into every range, so each range's record of its group
    ''' index stays consistent with the group's own.
    ''' </summary>
    Friend Sub UpdateCollectionIndex(ByVal NewIndex As Integer)
        m_AdjGroupCollectionIndex = NewIndex

        For Each AdjRange As OptAdjustableCellRange In m_Collection
            AdjRange.UpdateGroupCollectionIndex(NewIndex)
        Next

    End Sub

    ''' <summary>
    ''' Counted fresh on each read by scanning the whole list, so the count reflects the current
    ''' Enabled flag of each range.
    ''' </summary>
    Public ReadOnly Property CountEnabled() As Integer
        Get
            Dim Result As Integer
            For Each AdjRange As OptAdjustableCellRange In m_Collection
                If AdjRange.Enabled Then Result = Result + 1
            Next
            Return Result
        End Get
    End Property


End Class
