Imports Galvator.DT.XLUtil

' The working state of the model dialog that its file leaves out.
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
End Class
