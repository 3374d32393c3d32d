' Lets groups of adjustable cells solved by order be handled by an engine as integer variables.
' The constructor snapshots each order group's original cell values; before suggesting, those
' entries become 1..n, and before writing to cells each integer k is swapped for the group's k-th
' original value, so cells receive a reordering of their originals. Other groups pass through
' unchanged.
Option Strict On
Option Explicit On

Partial Public Class OptOrderManager
    Private m_Context As RiskContext

    ''' <summary>
    ''' Row is the enabled group index, column the cell position; sized to the largest order group,
    ''' so shorter or non-order rows keep zeros. Stays Nothing when no group uses order.
    ''' </summary>
    Private m_OriginalOrder(,) As Double
    Private m_ThereAreGroupsWithOrderSolvingMethod As Boolean

    ' Constructor

    Public Sub New(p_Context As RiskContext)
        m_Context = p_Context

        'Initialize important info
        m_ThereAreGroupsWithOrderSolvingMethod = m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountGroupsWithGivenSolvingMethod(OptimizerSolvingMethod.Order) > 0
        Dim l_Cnt As Int32

        ' Values are copied from AllAdjustableCells_OriginalValues here, so the run info must
        ' already hold them; later changes are not seen.
        If m_ThereAreGroupsWithOrderSolvingMethod Then
            Dim l_CntGrp As Int32
            Dim l_GreatestNumberOfIntegers As Int32 = 0
            For l_CntGrp = 0 To m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1
                If m_Context.OptRunInfo.GroupSolvingMethods(l_CntGrp) = OptimizerSolvingMethod.Order Then
                    If (m_Context.OptRunInfo.GroupCellCounts(l_CntGrp) > l_GreatestNumberOfIntegers) Then _
                        l_GreatestNumberOfIntegers = m_Context.OptRunInfo.GroupCellCounts(l_CntGrp)
                End If
            Next

            ReDim m_OriginalOrder(m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1, l_GreatestNumberOfIntegers - 1)

            For l_CntGrp = 0 To m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1
                If m_Context.OptRunInfo.GroupSolvingMethods(l_CntGrp) = OptimizerSolvingMethod.Order Then
                    For l_Cnt = 0 To m_Context.OptRunInfo.GroupCellCounts(l_CntGrp) - 1
                        m_OriginalOrder(l_CntGrp, l_Cnt) = m_Context.OptRunInfo.AllAdjustableCells_OriginalValues(m_Context.OptRunInfo.GroupStartingIndices(l_CntGrp) + l_Cnt)
                    Next
                End If
            Next
        End If
    End Sub

    ' Properties

    Public ReadOnly Property ThereAreGroupsWithOrderSolvingMethod() As Boolean
        Get
            Return m_ThereAreGroupsWithOrderSolvingMethod
        End Get
    End Property

    ' Procedures

    Public Sub OptQuest_TransformArrayBeforeWritingToAdjustableCells(ByRef p_Array() As Double)
        Dim l_CntGrp As Int32
        Dim l_Cnt As Int32

        ' we need to transform the order array into their original non integer values
        For l_CntGrp = 0 To m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1
            If m_Context.OptRunInfo.GroupSolvingMethods(l_CntGrp) = OptimizerSolvingMethod.Order Then
                For l_Cnt = m_Context.OptRunInfo.GroupStartingIndices(l_CntGrp) To m_Context.OptRunInfo.GroupStartingIndices(l_CntGrp) + m_Context.OptRunInfo.GroupCellCounts(l_CntGrp) - 1
                    ' Entries must be whole numbers from 1 to the group's cell count; CType rounds
                    ' to the nearest integer, and anything outside that range indexes past the
                    ' table. Example: originals 7.5, 3.2, 9.0 with engine values 3, 1, 2 give 9.0,
                    ' 7.5, 3.2.
                    p_Array(l_Cnt) = m_OriginalOrder(l_CntGrp, CType(p_Array(l_Cnt), Int32) - 1)
                Next
            End If
        Next
    End Sub

    Public Sub OptQuest_TransformArrayBeforeSuggestingToEngine(ByRef p_Array() As Double)
        ' This transformation is required to make the engine see the order solving method group(s) as integer variables
        Dim l_CntGrp As Int32
        Dim l_Cnt As Int32
        For l_CntGrp = 0 To m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1
            If m_Context.OptRunInfo.GroupSolvingMethods(l_CntGrp) = OptimizerSolvingMethod.Order Then
                ' Example: a three-cell group starting at index 4 gets 1, 2, 3 at indices 4, 5, 6.
                For l_Cnt = 1 To m_Context.OptRunInfo.GroupCellCounts(l_CntGrp)
                    p_Array(m_Context.OptRunInfo.GroupStartingIndices(l_CntGrp) + l_Cnt - 1) = l_Cnt
                Next
            End If
        Next
    End Sub
End Class
