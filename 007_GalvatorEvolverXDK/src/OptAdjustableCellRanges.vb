' Exposes the workbook's adjustable cell ranges to .NET and COM callers as a live, indexable list
' of wrapper objects. Every read (Count, Item, enumeration) and every change first acts on
' m_InnerObject and then calls UpdateCollection. UpdateCollection rebuilds m_Ranges so that it
' mirrors the inner collection's current order. Wrappers are matched to inner items by reference,
' so a caller keeps the same wrapper for as long as its item exists, and wrappers whose item is
' gone are disposed. The Add methods depend on the new item appearing last in the inner
' collection.
Option Strict On
Option Explicit On

Imports System
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.InteropServices


<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Partial Public Class OptAdjustableCellRanges
    Implements IEnumerable(Of OptAdjustableCellRange)

    Friend Sub New(p_RangesInWorkbook As Main.OptAdjustableCellRangesInWorkbook)
        MyBase.New()
        Me.m_InnerObject = p_RangesInWorkbook
        Me.m_Ranges = New Collection(Of OptAdjustableCellRange)
    End Sub
    ''' <summary>
    ''' Rebuilds m_Ranges in the inner order, reusing wrappers and disposing the rest. Example:
    ''' wrappers A, B and C cover items a, b and c, and b is then removed inside the workbook. The
    ''' loop yields a and c, so NewCollection becomes A, C, the copy is left holding only B, and B
    ''' is disposed. Each lookup is a linear scan, so a refresh costs about n squared comparisons.
    ''' </summary>
    Private Sub UpdateCollection()
        Dim NewCollection As New Collection(Of OptAdjustableCellRange)
        ' The removals below work on a copy: a For Each over the list handed out earlier may still be running.
        Me.m_Ranges = New Collection(Of OptAdjustableCellRange)(Me.m_Ranges.ToList())
        Dim RangeInWorkbook As Main.OptAdjustableCellRangeInWorkbook
        Dim RangeWrapper As OptAdjustableCellRange
        For Each RangeInWorkbook In Me.m_InnerObject
            RangeWrapper = Me.FindWrapperForItem(RangeInWorkbook)
            If RangeWrapper IsNot Nothing Then
                NewCollection.Add(RangeWrapper)
                ' Taking matched wrappers out of the copy leaves only stale ones for the disposal
                ' loop and shortens later lookups.
                Me.m_Ranges.Remove(RangeWrapper)
            Else
                NewCollection.Add(New OptAdjustableCellRange(RangeInWorkbook))
            End If
        Next
        For Each StaleWrapper As OptAdjustableCellRange In Me.m_Ranges
            StaleWrapper.Dispose()
        Next
        Me.m_Ranges = NewCollection
    End Sub

    Private Function FindWrapperForItem(ByVal InnerItem As Main.OptAdjustableCellRangeInWorkbook) As OptAdjustableCellRange
        Dim RangeWrapper As OptAdjustableCellRange
        For Each RangeWrapper In Me.m_Ranges
            ' Reference identity ties a wrapper to its item, so two distinct inner objects always
            ' get separate wrappers.
            If Object.ReferenceEquals(RangeWrapper.InnerObject, InnerItem) Then
                Return RangeWrapper
            End If
        Next
        Return Nothing
    End Function
    Private m_Ranges As Collection(Of OptAdjustableCellRange)

    Public Overloads Sub Reserved(ByVal param8 As Integer)

    End Sub

    ''' <summary>
    ''' Equality and hashing stay reference-based and are hidden from COM. Together with wrapper
    ''' reuse, this lets wrappers fetched at different times be compared by identity.
    ''' </summary>
    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function
    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Me.UpdateCollection()
            Return Me.m_Ranges.Count
        End Get
    End Property
    ''' <summary>
    ''' The enumerator runs over the m_Ranges instance current at this call. Later refreshes replace
    ''' the field rather than edit that collection, so a running loop sees neither additions nor
    ''' removals.
    ''' </summary>
    Private Function GetGenericEnumerator() As IEnumerator(Of OptAdjustableCellRange) Implements IEnumerable(Of OptAdjustableCellRange).GetEnumerator
        Me.UpdateCollection()
        Return Me.m_Ranges.GetEnumerator
    End Function
    Private Function GetNonGenericEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Me.UpdateCollection()
        Return Me.m_Ranges.GetEnumerator
    End Function
    <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Function GetEnumerator() As System.Collections.IEnumerator
        Me.UpdateCollection()
        Return Me.m_Ranges.GetEnumerator()
    End Function
    ''' <summary>
    ''' The caller's index minus g_BaseIndex is the zero-based position in m_Ranges. An index
    ''' outside the refreshed range throws ArgumentOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal p_Index As Integer) As OptAdjustableCellRange
        Get
            Me.UpdateCollection()
            Return Me.m_Ranges.Item(p_Index - g_BaseIndex)
        End Get
    End Property
    ''' <summary>
    ''' The same base conversion is applied before the index reaches the inner collection. The
    ''' refresh afterwards disposes the removed item's wrapper.
    ''' </summary>
    Public Overloads Sub Remove(ByVal index As Integer)
        index = index - g_BaseIndex
        Me.m_InnerObject.Remove(index)
        Me.UpdateCollection()
    End Sub

    ''' <summary>
    ''' Once the inner collection is emptied, the refresh disposes every wrapper handed out so far.
    ''' </summary>
    Public Overloads Sub RemoveAll()
        Me.m_InnerObject.RemoveAll()
        Me.UpdateCollection()
    End Sub

    Public Function AddForRecipeSolvingMethod(ByVal AdjustableCells As Excel.Range, ByVal MinValueOrRange As Object, ByVal MaxValueOrRange As Object, Optional ByRef IsInteger As Boolean = False, Optional ByVal ExcludeMinValue As Boolean = False, Optional ByVal ExcludeMaxValue As Boolean = False, Optional ByVal DiscreteStepSize As Double = 0) As OptAdjustableCellRange
        Me.m_InnerObject.AddForRecipeSolvingMethod(AdjustableCells, MinValueOrRange, MaxValueOrRange, IsInteger, ExcludeMinValue, ExcludeMaxValue, DiscreteStepSize)
        Return AddInternal()
    End Function
    Public Function AddForBudgetSolvingMethod(ByVal AdjustableCells As Excel.Range, ByVal MinValueOrRange As Object, ByVal MaxValueOrRange As Object, Optional ByRef IsInteger As Boolean = False, Optional ByVal ExcludeMinValue As Boolean = False, Optional ByVal ExcludeMaxValue As Boolean = False, Optional ByVal DiscreteStepSize As Double = 0) As OptAdjustableCellRange
        Me.m_InnerObject.AddForBudgetSolvingMethod(AdjustableCells, MinValueOrRange, MaxValueOrRange, IsInteger, ExcludeMinValue, ExcludeMaxValue, DiscreteStepSize)
        Return AddInternal()
    End Function
    Public Function AddForGroupingSolvingMethod(ByVal adjustableCells As Excel.Range) As OptAdjustableCellRange
        Me.m_InnerObject.AddForGroupingSolvingMethod(adjustableCells)
        Return AddInternal()
    End Function
    Public Function AddForOrderSolvingMethod(ByVal adjustableCells As Excel.Range) As OptAdjustableCellRange
        Me.m_InnerObject.AddForOrderSolvingMethod(adjustableCells)
        Return AddInternal()
    End Function
    Public Function AddForProjectSolvingMethod(ByVal adjustableCells As Excel.Range) As OptAdjustableCellRange
        Me.m_InnerObject.AddForProjectSolvingMethod(adjustableCells)
        Return AddInternal()
    End Function
    Public Function AddForScheduleSolvingMethod(ByVal adjustableCells As Excel.Range) As OptAdjustableCellRange
        Me.m_InnerObject.AddForScheduleSolvingMethod(adjustableCells)
        Return AddInternal()
    End Function
    ''' <summary>
    ''' Returns the last wrapper after a refresh, which is the new range only if the inner add
    ''' appended it at the end. If the inner collection is empty here, index -1 throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Function AddInternal() As OptAdjustableCellRange
        Me.UpdateCollection()
        Return Me.m_Ranges(Me.m_Ranges.Count - 1)
    End Function

End Class
