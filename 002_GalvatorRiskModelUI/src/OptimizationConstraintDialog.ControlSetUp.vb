Imports Galvator.DT.Core
Imports Galvator.Risk.Main

' The constraint dialog's control set-up, which its file calls but leaves out.
Partial Public Class OptimizationConstraintDialog

    ''' <summary>
    ''' Fills the format, statistic, operator and constraining-values combos and sets up the entry fields. The
    ''' efficient frontier format is offered only in an efficient frontier model; the left operator has no equality
    ''' (a two-sided constraint bounds from below). The statistics are those a constraint on a simulated cell takes (its
    ''' value is the other choice); the statistic's parameter field is set up when a statistic is chosen.
    ''' </summary>
    Private Sub InitializeControls()
        Dim l_Context As RiskContext = CType(Context, RiskContext)
        ' The constrained cells (one or more), the bounds (a number or a cell) and the frontier's values.
        ExcelTextEditRangeToConstrain.Manager.ConfigureForExcelRangeSupport(l_Context, Nothing, True, False, False, False, 1, Integer.MaxValue)
        For Each l_Bound In {ExcelTextEditLeftValue, ExcelTextEditRightValue}
            l_Bound.Manager.ConfigureDoubleField(l_Context)
            l_Bound.Manager.ConfigureForExcelRangeSupport(l_Context)
        Next
        ExcelTextEditEFRange.Manager.ConfigureForExcelRangeSupport(l_Context, Nothing, False, False, False, False, 1, Integer.MaxValue)
        PalTextEditEFMinimumValue.Manager().ConfigureDoubleField(l_Context)
        PalTextEditEFMaximumValue.Manager().ConfigureDoubleField(l_Context)
        PalTextEditEFNumValues.Manager().ConfigureIntegerField(l_Context, Nothing, 2, Nothing)
        Dim l_Formats As New List(Of Integer) From {OptimizerConstraintFormat.OneSided, OptimizerConstraintFormat.TwoSided, OptimizerConstraintFormat.Formula}
        If m_IsEfficientFrontierModel Then l_Formats.Add(OptimizerConstraintFormat.EfficientFrontier)
        PalEnumComboConstraintFormat.ConfigureEnumItems(
            Function(p_Value As Integer) OptUtilsGeneral.ConstraintFormatToDisplayText(l_Context, CType(p_Value, OptimizerConstraintFormat)), l_Formats)
        PalEnumComboSimulationStatistic.ConfigureEnumItems(
            Function(p_Value As Integer) OptUtilsGeneral.StatisticToDisplayString(l_Context, CType(p_Value, OptimizerStatistic)),
            OptimizerStatistic.Mean, OptimizerStatistic.StdDeviation, OptimizerStatistic.Variance, OptimizerStatistic.Skewness,
            OptimizerStatistic.Kurtosis, OptimizerStatistic.Minimum, OptimizerStatistic.Maximum, OptimizerStatistic.Range,
            OptimizerStatistic.Mode, OptimizerStatistic.Percentile, OptimizerStatistic.Target)
        PalEnumComboLeftOperator.ConfigureEnumItems(
            Function(p_Value As Integer) OptUtilsGeneral.ConstraintOperatorToString(CType(p_Value, OptimizerConstraintOperator)),
            OptimizerConstraintOperator.Less, OptimizerConstraintOperator.LessOrEqual)
        PalEnumComboRightOperator.ConfigureEnumItems(
            Function(p_Value As Integer) OptUtilsGeneral.ConstraintOperatorToString(CType(p_Value, OptimizerConstraintOperator)),
            OptimizerConstraintOperator.Less, OptimizerConstraintOperator.LessOrEqual, OptimizerConstraintOperator.Equal,
            OptimizerConstraintOperator.GreaterOrEqual, OptimizerConstraintOperator.Greater)
        PalEnumComboEFConstrainingValues.ConfigureEnumItems(
            Function(p_Value As Integer) OptUtilsGeneral.OptimizerLocationOfEfficientFrontierConstrainingValuesToDisplayString(l_Context, CType(p_Value, OptimizerLocationOfEfficientFrontierConstrainingValues)),
            OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax, OptimizerLocationOfEfficientFrontierConstrainingValues.Listed,
            OptimizerLocationOfEfficientFrontierConstrainingValues.InExcelRange)
    End Sub

End Class
