Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main

Partial Public Class ConstraintWriterGA


    Public Sub New(ByVal p_NumAtomicConstraints As Integer)

        ' The array is indexed by column enum value, so the enum's values must run from zero with
        ' no gaps. Only the columns set True below are flagged for min-max scaling.
        Dim RequireMinMaxScaling(0 To [Enum].GetNames(GetType(OptimizerGAConstraintTempColumn)).Count - 1) As Boolean
        m_NumAtomicConstraints = p_NumAtomicConstraints
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.OriginalFormula) = False
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.EvaluatedCurrent) = False
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.Penalty) = False
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.SolverKey) = False
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.UpperBound) = False
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.AdjustedCurrent) = True
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.ConstraintOptimum) = True
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.Gradient) = True
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.LowerBound) = True
        RequireMinMaxScaling(OptimizerGAConstraintTempColumn.PenaltyGradient) = True


        ' The writer gets one row per atomic constraint and one column per enum member.
        m_ColumnWriter = New ExcelColumnWriter(p_NumAtomicConstraints, [Enum].GetNames(GetType(OptimizerGAConstraintTempColumn)).Count, RequireMinMaxScaling)

    End Sub

    Public Sub CacheValue(ByVal p_AtomicConstraintIndex As Integer, ByVal p_WhichColumn As OptimizerGAConstraintTempColumn, ByVal p_Val As Object)
        m_ColumnWriter.CacheValueOrFormula(p_AtomicConstraintIndex, p_WhichColumn, p_Val)
    End Sub

    Public Sub WriteToHiddenSheet(ByVal p_Context As EvolverContext)

        ' The header is added first. The range is then sized with the constructor's constraint
        ' count, so it matches the writer's row count.
        p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_GA_AddHeaderInfo()
        m_ColumnWriter.WriteValuesAndFormulas(p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_GA_GetRange(m_NumAtomicConstraints))
    End Sub

    Private m_NumAtomicConstraints As Integer
End Class
