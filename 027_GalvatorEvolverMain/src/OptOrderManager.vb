Option Strict On
Option Explicit On
Option Infer Off
Imports Galvator.DT.Core

Partial Public Class OptOrderManager
    ' This class manages Order solving method in a single optimizer.

    ' Evolver, unlike Optquest, internally still uses the Original Values array containing the
    ' original values for each group.  We need to save the entire array of original values per
    ' group, because these values will be re-ordered each time they are set to the adjustable cells.

    ' This class manages transformations during Set and Suggest.

    'All the indexes in this class are 0-based

    Dim m_OriginalOrder(,) As Double
    ''' <summary>
    ''' Set only in the constructor. When it is False, m_OriginalOrder is never allocated.
    ''' </summary>
    Dim m_ThereAreGroupsWithOrderSolvingMethod As Boolean

    Public Sub New(ByVal p_Context As EvolverContext)
        m_Context = p_Context

        m_ThereAreGroupsWithOrderSolvingMethod = m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountGroupsWithGivenSolvingMethod(OptimizerSolvingMethod.Order) > 0

        If m_ThereAreGroupsWithOrderSolvingMethod Then

            Dim i, j As Integer

            ' Columns are sized to the largest Order group. For groups of 4 and 6 cells there are
            ' 6 columns, and the shorter group's extra columns stay zero.
            Dim MaxGroupSize As Integer = 0
            For i = 0 To m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1
                If m_Context.OptRunInfo.GroupSolvingMethods(i) = OptimizerSolvingMethod.Order Then
                    'this one has Order method
                    If m_Context.OptRunInfo.GroupCellCounts(i) > MaxGroupSize Then
                        MaxGroupSize = m_Context.OptRunInfo.GroupCellCounts(i)
                    End If
                End If
            Next

            ' Rows cover every enabled group, but only rows of Order groups are filled. ReDim
            ' takes upper bounds, hence the - 1.
            ReDim m_OriginalOrder(m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1, MaxGroupSize - 1)

            For i = 0 To m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1
                If m_Context.OptRunInfo.GroupSolvingMethods(i) = OptimizerSolvingMethod.Order Then
                    'this one has Order method
                    For j = 0 To m_Context.OptRunInfo.GroupCellCounts(i) - 1
                        ' GroupStartingIndices(i) + j maps the group's j-th cell to its place in
                        ' the flat array of all adjustable cells.
                        m_OriginalOrder(i, j) = m_Context.OptRunInfo.AllAdjustableCells_OriginalValues(m_Context.OptRunInfo.GroupStartingIndices(i) + j)
                    Next
                End If
            Next
        End If

    End Sub

    Public ReadOnly Property ThereAreGroupsWithOrderSolvingMethod() As Boolean
        Get
            'This is set once in the constructor
            Return m_ThereAreGroupsWithOrderSolvingMethod
        End Get
    End Property

    ''' <summary>
    ''' Call only when ThereAreGroupsWithOrderSolvingMethod is True, because m_OriginalOrder exists
    ''' only then.
    ''' </summary>
    Public Sub OptQuest_TransformArrayBeforeWritingToAdjustableCells(ByRef p_Array() As Double)
        'p_Array is now suggested array of order-type groups

        'Order method means that we have to re-arrange values before sending them to the adjustable cells like this:
        'If there are 4 cells with 4 values (3 ,1, 4, 2) then displaying in Log the order of best solution
        'is a simple matter of placing read values into a sorted array by the index as in (for this example):
        'The Original Values for the group was saved as (1,2,3,4)
        'Write 3 to [0]
        'Write 1 to [1]
        'Write 4 to [2]
        'Write 2 to [3]
        'and the resulting array was (3,1,4,2)
        Dim i, j As Integer
        For i = 0 To m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1
            If m_Context.OptRunInfo.GroupSolvingMethods(i) = OptimizerSolvingMethod.Order Then
                'this one has Order method
                For j = m_Context.OptRunInfo.GroupStartingIndices(i) To m_Context.OptRunInfo.GroupStartingIndices(i) + m_Context.OptRunInfo.GroupCellCounts(i) - 1
                    ' Each value must be a 1-based position from 1 to the group's cell count, or
                    ' the index is out of range. For example, originals (10,20,30,40) with
                    ' suggested (3,1,4,2) become (30,10,40,20).
                    p_Array(j) = m_OriginalOrder(i, CInt(p_Array(j)) - 1)
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Overwrites every Order group slice with 1 to the cell count, whatever the cells held. Slots
    ''' of other groups are left unchanged.
    ''' </summary>
    Public Sub OptQuest_TransformArrayBeforeSuggestingToEngine(ByRef p_Array() As Double)
        'p_Array is now array from adjustable cells, when they were suggested. Transform it for Suggesting to anySuggestSolution

        'OptQuest considers all order-type groups as sequences, so evey element in teh array should be equal
        'to its sequential index
        'Example if there are two groups
        '1:3,1,4,2
        '2:100,40,80,20
        'Then OptQuest will suggest to adjustable cells the following values:
        '1: 1,2,3,4
        '2: 1,2,3,4
        'This allows OptQuest to deal with the values in the adjustable cells in the traditional
        'way and manage their own suggestions outside our Optimizers.

        Dim i, j As Integer
        For i = 0 To m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1
            If m_Context.OptRunInfo.GroupSolvingMethods(i) = OptimizerSolvingMethod.Order Then
                'this one has Order method
                For j = 1 To m_Context.OptRunInfo.GroupCellCounts(i)
                    ' Positions start at 1 to match the - 1 applied when the values are written
                    ' back to the cells.
                    p_Array(m_Context.OptRunInfo.GroupStartingIndices(i) + j - 1) = j
                Next
            End If
        Next

    End Sub


End Class
