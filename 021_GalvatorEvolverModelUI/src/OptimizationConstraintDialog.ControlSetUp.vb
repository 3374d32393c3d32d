' The constraint dialog's combo set-up, which its file calls but leaves out.
Partial Public Class OptimizationConstraintDialog

    ''' <summary>
    ''' Fills the format, operator and constraining-values combos. The efficient frontier format is offered only in an
    ''' efficient frontier model; the left operator has no equality (a two-sided constraint bounds from below).
    ''' </summary>
    Private Sub InitializeControls()
        Dim l_Context As EvolverContext = CType(Context, EvolverContext)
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
            Function(p_Value As Integer) OptUtilsGeneral.GetOptimizerLocalizedString(l_Context, "ConstraintFormat_" & [Enum].GetName(GetType(OptimizerConstraintFormat), p_Value)),
            l_Formats)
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
