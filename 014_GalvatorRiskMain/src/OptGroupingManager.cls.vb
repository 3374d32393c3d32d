' Maps the adjustable cells of Grouping groups between the interface IDs written to the workbook
' and the 1-based positions the OptQuest engine works with. AddInterfaceID builds a flat list of
' IDs while recording each group's first position and count.
' OptQuest_TransformArrayBeforeWritingToAdjustableCells turns engine positions into IDs, and
' OptQuest_TransformArrayBeforeSuggestingToEngine turns IDs back into positions. The per-group
' arrays exist only when some group uses the Grouping solving method, and the other members rely
' on them.
Option Strict On
Imports System.Linq
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting

Partial Public Class OptGroupingManager
    Private m_Context As RiskContext
    'Variables to speed up transformation of array before writing to the adjustable cells in the workbook.
    Private m_GroupInterfaceIDs() As Double
    Private m_GroupInterfaceIDCount As Integer
    Private m_StartingIndices() As Integer
    Private m_GroupCounts() As Integer

    Private m_ThereAreGroupsWithGroupingSolvingMethod As Boolean


    Public Sub New(p_Context As RiskContext, p_AdjustableCellGroupCount As Integer)
        m_Context = p_Context
        m_ThereAreGroupsWithGroupingSolvingMethod = (m_Context.OptRunInfo.ModelInWorkbook.AdjustableCellGroups.CountGroupsWithGivenSolvingMethod(OptimizerSolvingMethod.Grouping) > 0)
        If m_ThereAreGroupsWithGroupingSolvingMethod Then
            ' -1 marks a group with no IDs yet; AddInterfaceID replaces it with the group's first
            ' position in the flat list.
            m_StartingIndices = Enumerable.Repeat(-1, p_AdjustableCellGroupCount).ToArray
            ReDim m_GroupCounts(0 To p_AdjustableCellGroupCount - 1)
        End If
    End Sub

    ''' <summary>
    ''' p_GroupID is 1-based. A group's IDs must be added one after another, because only its first
    ''' position and its count are kept.
    ''' </summary>
    Public Sub AddInterfaceID(p_GroupInterfaceID As Double, p_GroupID As Integer)
        m_GroupInterfaceIDCount += 1
        ' Grows the array by one element on each call.
        ReDim Preserve m_GroupInterfaceIDs(0 To m_GroupInterfaceIDCount - 1)
        m_GroupInterfaceIDs(m_GroupInterfaceIDCount - 1) = p_GroupInterfaceID
        If m_StartingIndices(p_GroupID - 1) < 0 Then
            m_StartingIndices(p_GroupID - 1) = m_GroupInterfaceIDCount - 1
        End If
        m_GroupCounts(p_GroupID - 1) += 1
    End Sub
    Public ReadOnly Property GroupInterfaceIDCount As Integer
        Get
            Return m_GroupInterfaceIDCount
        End Get
    End Property

    Public ReadOnly Property ThereAreGroupsWithGroupingSolvingMethod As Boolean
        Get
            Return m_ThereAreGroupsWithGroupingSolvingMethod
        End Get
    End Property

    Public Sub OptQuest_TransformArrayBeforeWritingToAdjustableCells(p_Array() As Double)
        Dim l_GroupIndex As Integer
        Dim l_CellIndex As Integer
        For l_GroupIndex = 0 To m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1
            If m_Context.OptRunInfo.GroupSolvingMethods(l_GroupIndex) = OptimizerSolvingMethod.Grouping Then
                For l_CellIndex = m_Context.OptRunInfo.GroupStartingIndices(l_GroupIndex) To m_Context.OptRunInfo.GroupStartingIndices(l_GroupIndex) + m_Context.OptRunInfo.GroupCellCounts(l_GroupIndex) - 1
                    ' An engine value v picks the ID at flat position v - 1 across all groups, so
                    ' 3.0 selects the third ID added.
                    p_Array(l_CellIndex) = m_GroupInterfaceIDs(ConvertDoubleRepresentationOfIntegerToInteger(p_Array(l_CellIndex) - 1))
                Next l_CellIndex
            End If
        Next l_GroupIndex
    End Sub

    Private Function ConvertDoubleRepresentationOfIntegerToInteger(p_Double As Double) As Integer
        ' Adds 0.2 before truncating so that values slightly below an integer round up: 2.85 gives
        ' 3, but 2.75 gives 2.
        Return CInt(Int(p_Double + 0.2))
    End Function

    Public Sub OptQuest_TransformArrayBeforeSuggestingToEngine(p_Array() As Double)
        Dim l_GroupIndex As Integer
        Dim l_Index As Integer
        Dim l_CellIndex As Integer
        Dim l_Value As Double
        For l_GroupIndex = 0 To m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled - 1
            If m_Context.OptRunInfo.GroupSolvingMethods(l_GroupIndex) = OptimizerSolvingMethod.Grouping Then
                For l_Index = 1 To m_Context.OptRunInfo.GroupCellCounts(l_GroupIndex)
                    l_Value = p_Array(m_Context.OptRunInfo.GroupStartingIndices(l_GroupIndex) + l_Index - 1)
                    ' Searches only this group's own IDs. A match is replaced by its 1-based flat
                    ' position, a value with no match is left unchanged, and with duplicate IDs
                    ' the last match wins.
                    For l_CellIndex = m_StartingIndices(l_GroupIndex) To m_StartingIndices(l_GroupIndex) + m_GroupCounts(l_GroupIndex) - 1
                        If m_GroupInterfaceIDs(l_CellIndex) = l_Value Then
                            p_Array(m_Context.OptRunInfo.GroupStartingIndices(l_GroupIndex) + l_Index - 1) = l_CellIndex + 1
                        End If
                    Next l_CellIndex
                Next l_Index
            End If
        Next l_GroupIndex
    End Sub
End Class
