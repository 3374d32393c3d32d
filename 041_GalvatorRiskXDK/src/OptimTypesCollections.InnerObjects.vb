Imports Galvator.Risk.Main

' The fields of the partial wrapper classes that their other parts leave out: each holds the
' model item it wraps.

Partial Public Class RiskOptimizerAdjustableCellGroups
    Private m_InnerObject As OptAdjustableCellGroupsInWorkbook
End Class

Partial Public Class RiskOptimizerAdjustableCellRange
    Private m_InnerObject As OptAdjustableCellRangeInWorkbook
End Class

Partial Public Class RiskOptimizerAdjustableCellRanges
    Private m_InnerObject As OptAdjustableCellRangesInWorkbook
End Class

Partial Public Class RiskOptimizerConstraint
    Private m_InnerObject As OptConstraintInWorkbook
End Class

Partial Public Class RiskOptimizerConstraints
    Private m_InnerObject As OptConstraintsInWorkbook
End Class

Partial Public Class RiskSimulatedResult
    Private m_InternalObject As SimulatedResult
End Class
