''' <summary>
''' One constraint column of the watcher log: its name and kind from the optimizer log and the number
''' formatter built from the watcher configuration.
''' </summary>
Friend Class OptProgressConstraintInfo
    Public Property ConstraintName As String
    Public Property ColumnName As String
    Public Property IsHardConstraint As Boolean
    Public Property ReportAsNumber As Boolean
    Public Property CollectionIndex As Integer
    Public ReadOnly Property NumberFormatter As DT.XLUtil.OptimizationNumberFormatter

    ''' <summary>The log grid looks a constraint up by its column key.</summary>
    Public ReadOnly Property NameOrExcelAddress As String
        Get
            Return ColumnName
        End Get
    End Property

    ''' <summary>The optimizer log's constraint type: 0 hard, 1 soft.</summary>
    Public ReadOnly Property ConstraintType As Integer
        Get
            Return If(IsHardConstraint, 0, 1)
        End Get
    End Property

    Public Sub New(p_Context As ProductContext, p_IsDate As Boolean, p_NumberFormat As String, p_IsDistributed As Boolean,
                   p_Statistic As OptimizerStatistic, p_DistributedRange As Double)
        If p_IsDistributed Then
            NumberFormatter = New DT.XLUtil.OptimizationNumberFormatter(p_Statistic, p_Context, OptQuantityType.ConstrainedCell, p_IsDate, p_DistributedRange, p_NumberFormat)
        Else
            NumberFormatter = New DT.XLUtil.OptimizationNumberFormatter(p_Context, OptQuantityType.ConstrainedCell, p_IsDate, False, p_NumberFormat)
        End If
    End Sub
End Class
