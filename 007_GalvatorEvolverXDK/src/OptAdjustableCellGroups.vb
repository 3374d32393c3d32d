Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The adjustable cell groups of a model. Wrappers are resynced with the workbook list on every
''' call, reused by reference identity, and disposed once their group has left the list.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class OptAdjustableCellGroups
    Implements IEnumerable(Of OptAdjustableCellGroup)

    ''' <summary>
    ''' The group list inside the workbook model. It is the source of truth, and m_Groups only
    ''' mirrors it.
    ''' </summary>
    Private m_InnerObject As Main.OptAdjustableCellGroupsInWorkbook
    ''' <summary>
    ''' Wrappers kept in workbook order. Once a list has been assigned here it is replaced rather
    ''' than edited, so enumerators handed out earlier keep a stable list.
    ''' </summary>
    Private m_Groups As New Collection(Of OptAdjustableCellGroup)

    Friend Sub New(ByVal p_GroupsInWorkbook As Main.OptAdjustableCellGroupsInWorkbook)
        m_InnerObject = p_GroupsInWorkbook
    End Sub

    Private Sub UpdateCollection()
        ' Builds the new wrapper list in workbook order while the old list is worked down. ToList
        ' makes a real copy, because the Collection constructor only wraps the list it is given.
        Dim NewCollection As New Collection(Of OptAdjustableCellGroup)
        ' The removals below work on a copy: a For Each over the list handed out earlier may still be running.
        m_Groups = New Collection(Of OptAdjustableCellGroup)(m_Groups.ToList())
        ' Example: wrappers exist for groups A, B and C, and the workbook now holds A, C and D. A
        ' and C are matched and reused, D gets a new wrapper, B is left in the old list and
        ' disposed, and m_Groups becomes A, C, D.
        For Each InnerItem As Main.OptAdjustableCellGroupInWorkbook In m_InnerObject
            ' Matching uses Is, reference identity, so a wrapper is reused only while the workbook
            ' list returns the very same inner object. If one inner object appeared twice, its
            ' second appearance would find nothing left to match and would get a fresh wrapper.
            Dim Wrapper As OptAdjustableCellGroup = m_Groups.FirstOrDefault(Function(g) g.InnerObject Is InnerItem)
            If Wrapper IsNot Nothing Then
                m_Groups.Remove(Wrapper)
            Else
                Wrapper = New OptAdjustableCellGroup(InnerItem)
            End If
            NewCollection.Add(Wrapper)
        Next
        For Each Wrapper As OptAdjustableCellGroup In m_Groups
            ' Whatever is still in the old list belongs to groups no longer in the workbook. After
            ' Dispose their members throw ObjectDisposedException instead of reaching a group that
            ' has left the model.
            Wrapper.Dispose()
        Next
        m_Groups = NewCollection
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Syncs first, so the count follows groups added to or removed from the workbook by any route.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            UpdateCollection()
            Return m_Groups.Count
        End Get
    End Property

    ''' <summary>
    ''' The enumerator walks the list as it was at this call. A later sync replaces m_Groups instead
    ''' of changing it, so calling Remove inside a For Each does not break the loop, though wrappers
    ''' removed in the meantime are disposed.
    ''' </summary>
    Private Function GetGenericEnumerator() As IEnumerator(Of OptAdjustableCellGroup) Implements IEnumerable(Of OptAdjustableCellGroup).GetEnumerator
        UpdateCollection()
        Return m_Groups.GetEnumerator
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        UpdateCollection()
        Return m_Groups.GetEnumerator
    End Function

    ''' <summary>
    ''' p_Index is counted from g_BaseIndex.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal p_Index As Integer) As OptAdjustableCellGroup
        Get
            UpdateCollection()
            ' With g_BaseIndex at 1, Item(1) is position 0. An index of 0, or one above Count,
            ' falls outside the list, and Collection throws ArgumentOutOfRangeException.
            Return m_Groups(p_Index - g_BaseIndex)
        End Get
    End Property

    Public Sub Remove(ByVal index As Integer)
        ' The inner list takes a zero-based index, so Remove(2) removes position 1. The sync that
        ' follows disposes the wrapper of the removed group.
        m_InnerObject.Remove(index - g_BaseIndex)
        UpdateCollection()
    End Sub

    Public Sub RemoveAll()
        ' After the sync, every wrapper held before is disposed and the list is empty.
        m_InnerObject.RemoveAll()
        UpdateCollection()
    End Sub

    Public Function AddWithRecipeSolvingMethod(Optional ByVal ApplyUserDefaults As Boolean = False) As OptAdjustableCellGroup
        ' The AddWith methods differ only in which inner add they call and which arguments they
        ' pass. Each returns the new wrapper through AddInternal.
        m_InnerObject.AddWithRecipeSolvingMethod(ApplyUserDefaults)
        Return AddInternal()
    End Function

    Public Function AddWithBudgetSolvingMethod(Optional ByVal ApplyUserDefaults As Boolean = False) As OptAdjustableCellGroup
        m_InnerObject.AddWithBudgetSolvingMethod(ApplyUserDefaults)
        Return AddInternal()
    End Function

    Public Function AddWithOrderSolvingMethod(Optional ByVal ApplyUserDefaults As Boolean = False) As OptAdjustableCellGroup
        m_InnerObject.AddWithOrderSolvingMethod(ApplyUserDefaults)
        Return AddInternal()
    End Function

    Public Function AddWithGroupingSolvingMethod(Optional ByVal ApplyUserDefaults As Boolean = False) As OptAdjustableCellGroup
        m_InnerObject.AddWithGroupingSolvingMethod(ApplyUserDefaults)
        Return AddInternal()
    End Function

    Public Function AddWithProjectSolvingMethod(ByVal ConstraintRange As Excel.Range, Optional ByVal ApplyUserDefaults As Boolean = False) As OptAdjustableCellGroup
        m_InnerObject.AddWithProjectSolvingMethod(ConstraintRange, ApplyUserDefaults)
        Return AddInternal()
    End Function

    Public Function AddWithScheduleSolvingMethod(ByVal NumTimeBlocks As Integer, ByVal ConstraintRange As Excel.Range, Optional ByVal ApplyUserDefaults As Boolean = False) As OptAdjustableCellGroup
        m_InnerObject.AddWithScheduleSolvingMethod(NumTimeBlocks, ConstraintRange, ApplyUserDefaults)
        Return AddInternal()
    End Function

    ''' <summary>
    ''' The workbook list appends new groups at the end.
    ''' </summary>
    Private Function AddInternal() As OptAdjustableCellGroup
        ' Example: with two groups, the add makes three, the sync wraps the new one, and
        ' m_Groups(2) is returned.
        UpdateCollection()
        Return m_Groups(m_Groups.Count - 1)
    End Function

End Class

''' <summary>
''' Wraps one group of the workbook model. Its ranges collection is built once, in the constructor,
''' from the group's own range list. Dispose is called by OptAdjustableCellGroups when the group
''' leaves the workbook, and it clears the inner reference so the public members throw.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class OptAdjustableCellGroup

    Private m_InnerObject As Main.OptAdjustableCellGroupInWorkbook
    Private m_AdjustableCellRanges As OptAdjustableCellRanges

    Friend Sub New(ByVal p_InnerObject As Main.OptAdjustableCellGroupInWorkbook)
        m_InnerObject = p_InnerObject
        m_AdjustableCellRanges = New OptAdjustableCellRanges(p_InnerObject.AdjustableCellRangesInWorkbook)
    End Sub

    ''' <summary>
    ''' Friend and not IDisposable: it only drops the reference, and nothing outside this assembly
    ''' can call it.
    ''' </summary>
    Friend Sub Dispose()
        m_InnerObject = Nothing
    End Sub

    Private Sub CheckObject()
        If m_InnerObject Is Nothing Then Throw New ObjectDisposedException("EvolverAdjustableCellGroup")
    End Sub

    ''' <summary>
    ''' Has no CheckObject, because the owning collection reads it to match wrappers. After Dispose
    ''' it returns Nothing rather than throwing.
    ''' </summary>
    Friend ReadOnly Property InnerObject() As Main.OptAdjustableCellGroupInWorkbook
        Get
            Return m_InnerObject
        End Get
    End Property

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Checked like the other members, so a disposed group does not hand out its ranges collection.
    ''' </summary>
    Public ReadOnly Property AdjustableCellRanges() As OptAdjustableCellRanges
        Get
            CheckObject()
            Return m_AdjustableCellRanges
        End Get
    End Property

    ''' <summary>
    ''' Read and written straight through to the workbook model on every access.
    ''' </summary>
    Public Property Description() As String
        Get
            CheckObject()
            Return m_InnerObject.Description
        End Get
        Set(ByVal value As String)
            CheckObject()
            m_InnerObject.Description = value
        End Set
    End Property

End Class

''' <summary>
''' One adjustable cell range of a group. Once its range leaves the group, the owning collection
''' disposes it, and every member then throws ObjectDisposedException.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class OptAdjustableCellRange

    ''' <summary>
    ''' Cleared by Dispose. CheckObject tests it before any public member reaches the workbook
    ''' model.
    ''' </summary>
    Private m_InnerObject As Main.OptAdjustableCellRangeInWorkbook

    Friend Sub New(ByVal p_InnerObject As Main.OptAdjustableCellRangeInWorkbook)
        m_InnerObject = p_InnerObject
    End Sub

    Friend Sub Dispose()
        m_InnerObject = Nothing
    End Sub

    Private Sub CheckObject()
        If m_InnerObject Is Nothing Then Throw New ObjectDisposedException("EvolverAdjustableCellRange")
    End Sub

    ''' <summary>
    ''' Unchecked, like the group's InnerObject, so the owning collection can compare wrappers; it
    ''' is Nothing after Dispose.
    ''' </summary>
    Friend ReadOnly Property InnerObject() As Main.OptAdjustableCellRangeInWorkbook
        Get
            Return m_InnerObject
        End Get
    End Property

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Public Property AdjustableCells() As Excel.Range
        Get
            CheckObject()
            Return m_InnerObject.AdjustableCells
        End Get
        Set(ByVal value As Excel.Range)
            CheckObject()
            m_InnerObject.AdjustableCells = value
        End Set
    End Property

    ''' <summary>
    ''' Values go straight to the inner range. This wrapper keeps no copy and adds only the disposal
    ''' check.
    ''' </summary>
    Public Property MinValue() As Double
        Get
            CheckObject()
            Return m_InnerObject.MinValue
        End Get
        Set(ByVal value As Double)
            CheckObject()
            m_InnerObject.MinValue = value
        End Set
    End Property

    Public Property MaxValue() As Double
        Get
            CheckObject()
            Return m_InnerObject.MaxValue
        End Get
        Set(ByVal value As Double)
            CheckObject()
            m_InnerObject.MaxValue = value
        End Set
    End Property

    Public Property IsInteger() As Boolean
        Get
            CheckObject()
            Return m_InnerObject.IsInteger
        End Get
        Set(ByVal value As Boolean)
            CheckObject()
            m_InnerObject.IsInteger = value
        End Set
    End Property

End Class

' The inner workbook lists the collection wrappers in their own files act on.
Partial Public Class OptAdjustableCellRanges
    Private m_InnerObject As Main.OptAdjustableCellRangesInWorkbook
End Class

Partial Public Class OptConstraints
    Private m_InnerObject As Main.OptConstraintsInWorkbook
End Class

Partial Public Class OptConstraint
    Private m_InnerObject As Main.OptConstraintInWorkbook
End Class
