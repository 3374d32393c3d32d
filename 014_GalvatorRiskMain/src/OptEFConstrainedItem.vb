Imports Galvator.DT.Core

Public Class OptEFConstrainedItem
    Private m_TheFunction As OptFunctionOfAdjustableCells
    Private m_EFConstraint As OptConstraint  ' The constraint defined by the user *plus* the name of the object being constrained (input, not simulation)

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_EFConstraint As OptConstraint)
        ' The function is built with this item as its owner.
        m_TheFunction = New OptFunctionOfAdjustableCells(p_Context, False, Nothing, Me)
        m_EFConstraint = p_EFConstraint
    End Sub

    Public ReadOnly Property TheFunction() As OptFunctionOfAdjustableCells
        Get
            Return m_TheFunction
        End Get
    End Property

    Public ReadOnly Property ConstraintPrecision() As Double
        Get
            ' This is the desired precision; the function's property is the attained precision from simulation (sigma)
            If m_EFConstraint.PrecisionIsAutomatic Then
                ' Automatic precision is set six orders of magnitude below the median. If
                ' OrderOfMagnitude returns 3, the precision is 10^-3 = 0.001.
                Return 10 ^ (DoubleUtil.OrderOfMagnitude(Me.TheFunction.Median) - 6)
            Else
                Return m_EFConstraint.Precision
            End If
        End Get
    End Property

End Class
