Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

' The working state of the model dialog that its files leave out.
Partial Public Class OptimizationModelDialog
    ''' <summary>The dialog's copy of the adjustable cell groups, written back by GetDialogState.</summary>
    Private m_AdjustableCellGroups As OptAdjustableCellGroupsInMemory
    ''' <summary>Text managers of the Minimum, Range and Maximum cells of the adjustable cells grid.</summary>
    Private m_ACGMinManager As ExcelDisplayTextManager
    Private m_ACGRangeManager As ExcelDisplayTextManager
    Private m_ACGMaxManager As ExcelDisplayTextManager
    ''' <summary>A constraint added by the Add button until its dialog closes.</summary>
    Private m_TempNewConstraint As OptConstraintInMemory
    ''' <summary>The group a range is being added to while the range selector is open.</summary>
    Private m_GroupToWhichRangeIsBeingAdded As OptAdjustableCellGroup

    ''' <summary>Writes the operator picked in a "&lt;" / "&lt;=" cell to its range at once, so the grid's checks see it.</summary>
    Private Sub ACGSet_After_ExcludeMinimum_ExcludeMaximum_ValueChange()
        DXGridViewAdjustableCells.PostEditor()
    End Sub
End Class
