' Base collection of adjustable cell groups for an optimization model, kept in a list whose order
' defines each group's collection index. Concrete subclasses supply Add and fill the protected
' list, and removal renumbers the groups after the removed one so their stored indexes keep
' matching list positions. Query helpers count or test groups by solving method and enabled state.
' They also translate between a flat numbering of ranges across all groups and a group/range pair,
' and, for a workbook-backed model, gather the hidden-sheet cell of each enabled range into one
' range. CopyFrom rebuilds this collection from another through Add.
Imports Galvator.Risk.Core.TextIds
Imports Galvator.DT.XLUtil

Public MustInherit Class OptAdjustableCellGroups
    Implements IReadOnlyCollection(Of Risk.Main.OptAdjustableCellGroup)

    ''' <summary>
    ''' Kept as the base model type; AdjustableCellsToSingleRange casts it to the workbook model and
    ''' returns Nothing if the cast fails.
    ''' </summary>
    Private m_Model As Risk.Main.OptModel
    ''' <summary>
    ''' Protected so a subclass's Add can append groups; each group's list position must equal its
    ''' CollectionIndex.
    ''' </summary>
    Protected m_Collection As List(Of OptAdjustableCellGroup)

    Public MustOverride Function Add(p_SolvingMethod As OptimizerSolvingMethod, Optional p_Description As String = "", Optional p_NumTimeBlocks As Integer = 2, Optional p_ConstraintRange As Microsoft.Office.Interop.Excel.Range = Nothing, Optional p_GroupNameRange As Microsoft.Office.Interop.Excel.Range = Nothing, Optional p_AllGroupsMustBeUsed As Boolean = False) As OptAdjustableCellGroup

    Protected Sub New(p_Model As OptModel)
        m_Model = p_Model
        m_Collection = New List(Of OptAdjustableCellGroup)
    End Sub

    ''' <summary>
    ''' Private explicit implementation of the interface Count, delegating to the public Count.
    ''' </summary>
    Private ReadOnly Property countInt As Integer Implements IReadOnlyCollection(Of OptAdjustableCellGroup).Count
        Get
            Return Me.Count
        End Get
    End Property

    ''' <summary>
    ''' Gets an iterator that iterates through this collection.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of OptAdjustableCellGroup) Implements IEnumerable(Of OptAdjustableCellGroup).GetEnumerator
        Return m_Collection.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_Collection.GetEnumerator()
    End Function

    ''' <summary>
    ''' Gets a group by index.
    ''' </summary>
    Default Public ReadOnly Property Item(index As Integer) As OptAdjustableCellGroup
        Get
            Return m_Collection(index)
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of adjustable cell groups in the collection.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return m_Collection.Count 'gets total number of adjustable cell groups in the collection
        End Get
    End Property

    ''' <summary>
    ''' Removes a group from the collection. Modifies the index of the other groups in the collection with a higher index.
    ''' </summary>
    ''' <param name="index">Index of the group to remove.</param>
    Public Overridable Sub Remove(index As Integer)
        ' RemoveAt throws ArgumentOutOfRangeException for an index outside the list. After removal
        ' every later group has shifted down one and is told its new position, e.g. removing 1
        ' from five groups renumbers old 2, 3 and 4 to 1, 2 and 3.
        m_Collection.RemoveAt(index)
        For i = index To m_Collection.Count - 1
            Me(i).UpdateCollectionIndex(i)
        Next
    End Sub

    ''' <summary>
    ''' Removes all groups from the collection.
    ''' </summary>
    Public Sub RemoveAll()
        ' Removing from the end means no later groups need renumbering. Going through the
        ' overridable Remove runs a subclass's removal logic for each group.
        Do While Me.Count > 0
            Me.Remove(Me.Count - 1)
        Loop
    End Sub

    Public Function GetAdjustableRangeCount() As Integer 'count of total adjustable cell ranges across all groups in the collection
        ' An empty collection returns 0.
        Dim ranges As Integer = 0

        For i = 0 To Me.Count - 1
            ranges = ranges + Me(i).AdjustableCellRanges.Count
        Next

        Return ranges
    End Function

    ''' <summary>
    ''' Adds the range counts of the groups at zero-based positions 0 through p_GroupIndex - 2, then
    ''' adds p_RangeIndex. For example, with groups holding 3 and 4 ranges, p_GroupIndex 2 and
    ''' p_RangeIndex 1 give 3 + 1 = 4. A p_GroupIndex of 1 or less adds no group counts.
    ''' </summary>
    Public Function GlobalAdjustableRangeIndex_Get(p_GroupIndex As Integer, p_RangeIndex As Integer) As Integer
        Dim RangesSoFar As Integer = 0
        For grp As Integer = 0 To p_GroupIndex - 2
            RangesSoFar += Me(grp).AdjustableCellRanges.Count
        Next
        Return RangesSoFar + p_RangeIndex
    End Function

    Public Sub GlobalAdjustableRangeIndex_Resolve(p_GlobalIndex As Integer, ByRef p_GroupIndex As Integer, ByRef p_RangeIndex As Integer)
        ' Finds the group and the range within it for a global range index.
        p_GroupIndex = -1
        p_RangeIndex = 0
        Dim sum As Integer = 0
        ' Keeps a running total of range counts and stops at the first group that takes the total
        ' past the global index; groups with no ranges never stop the loop. With groups of 3 and 4
        ' ranges and global index 4, the loop stops at group 1 with sum 7, giving range 4 - (7 -
        ' 4) = 1. A global index at or beyond the total range count runs past the list, and the
        ' indexer throws.
        Do
            p_GroupIndex = p_GroupIndex + 1
            sum += Item(p_GroupIndex).AdjustableCellRanges.Count
        Loop Until sum > p_GlobalIndex
        p_RangeIndex = Item(p_GroupIndex).AdjustableCellRanges.Count - (sum - p_GlobalIndex)
    End Sub

    Public Function CountGroupsWithGivenSolvingMethod(p_SolvingMethod As OptimizerSolvingMethod) As Integer
        Dim iCount As Integer
        ' Counts only enabled groups.
        For Each grp In Me
            If (grp.SolvingMethod = p_SolvingMethod) AndAlso grp.Enabled Then iCount += 1 'ab-1857
        Next
        Return iCount
    End Function

    Public Function ThereAreRecipeOrBudgetGroups() As Boolean
        ' Ignores Enabled: a disabled Recipe or Budget group still yields True.
        For Each grp In Me
            If grp.SolvingMethod = OptimizerSolvingMethod.Recipe Or grp.SolvingMethod = OptimizerSolvingMethod.Budget Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function ThereAreGroupsOtherThanBudgetOrRecipe() As Boolean
        For Each grp In Me
            ' True as soon as one enabled group uses any other method; disabled groups are
            ' skipped.
            If grp.Enabled AndAlso
            grp.SolvingMethod <> OptimizerSolvingMethod.Recipe AndAlso
            grp.SolvingMethod <> OptimizerSolvingMethod.Budget Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns true if there are any enabled ranges in the groups collection..
    ''' </summary>
    Public Function ThereAreEnabledRanges() As Boolean

        For Each grp In Me
            For Each ran In grp.AdjustableCellRanges
                If ran.Enabled Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns true if there are any enabled discrete adjustable cells in the groups collection.
    ''' </summary>
    Public Function ThereAreDiscreteAdjustableCells() As Boolean
        For Each grp In Me
            For Each ran In grp.AdjustableCellRanges
                ' A step size of 0 marks a continuous range, so only enabled ranges with a
                ' positive step count.
                If ran.DiscreteStepSize > 0 Then
                    If ran.Enabled Then Return True
                End If
            Next
        Next
        Return False
    End Function


    'Copies groups from another collection
    Public Sub CopyFrom(p_Groups As OptAdjustableCellGroups)
        ' Clears first, then recreates each source group in order through the subclass's Add with
        ' the same settings, and copies its ranges into the group Add returns.
        RemoveAll()
        For Each op In p_Groups
            With op
                Add(.SolvingMethod, .Description, .NumTimeBlocks, .ConstraintRange, .GroupNameRange, .AllGroupsMustBeUsed).
                    CopyAdjustableCellRangesFrom(op)
            End With

        Next
    End Sub


    Public ReadOnly Property CountEnabled() As Integer
        Get
            Dim counter As Integer

            ' Walks the list directly and counts groups whose Enabled is True; 0 when empty.
            For Each caGrp In m_Collection
                If caGrp.Enabled Then
                    counter += 1
                End If
            Next

            Return counter
        End Get
    End Property

    Public Function CountEnabledGroupsWithGivenSolvingMethod(p_SolvingMethod As OptimizerSolvingMethod) As Integer
        ' Gives the same count as CountGroupsWithGivenSolvingMethod, computed with LINQ.
        Return Me.m_Collection.AsEnumerable.Count(Function(c) (c.SolvingMethod = p_SolvingMethod) AndAlso c.Enabled)

    End Function

    Public Function ThereAreEnabledGroupsWithAllGroupsMustBeUsed() As Boolean
        Return Me.m_Collection.AsEnumerable.Any(Function(x) (x.SolvingMethod = OptimizerSolvingMethod.Grouping) AndAlso x.AllGroupsMustBeUsed AndAlso x.Enabled)
    End Function


    Public Function OptimizationSettingsAreCompatibleWithOptQuest() As Boolean
        ' True only when no enabled group uses Project or Schedule, at most one enabled group uses
        ' Order, and no enabled Grouping group requires all groups to be used. Disabled groups
        ' never make this False.
        Return Me.CountEnabledGroupsWithGivenSolvingMethod(OptimizerSolvingMethod.Project) = 0 AndAlso
        Me.CountEnabledGroupsWithGivenSolvingMethod(OptimizerSolvingMethod.Schedule) = 0 AndAlso
        Me.CountEnabledGroupsWithGivenSolvingMethod(OptimizerSolvingMethod.Order) <= 1 AndAlso
        Not ThereAreEnabledGroupsWithAllGroupsMustBeUsed()

    End Function

    Public Function AdjustableCellsToSingleRange() As Microsoft.Office.Interop.Excel.Range
        Dim singleRange As Microsoft.Office.Interop.Excel.Range = Nothing
        ' Only a workbook-backed model has hidden-sheet cells, so any other model yields Nothing.
        Dim modelWb = TryCast(m_Model, OptModelInWorkbook)
        If modelWb Is Nothing Then Return Nothing

        For Each adjGroup In m_Collection
            For Each adjRange In adjGroup.AdjustableCellRanges
                If adjRange.Enabled Then
                    If singleRange Is Nothing Then
                        ' Group and range collection indexes are zero-based and the hidden-sheet
                        ' accessor is one-based. The first enabled range seeds the result and each
                        ' later one is unioned in, so the result stays Nothing when no range is
                        ' enabled.
                        singleRange = modelWb(True).AdjustableRange_AdjustableCells_HiddenSheetCell(adjGroup.CollectionIndex + 1, adjRange.CollectionIndex + 1)
                    Else
                        singleRange = XLRange.Union(singleRange, modelWb(True).AdjustableRange_AdjustableCells_HiddenSheetCell(adjGroup.CollectionIndex + 1, adjRange.CollectionIndex + 1))
                    End If
                End If

            Next
        Next

        Return singleRange
    End Function

End Class
