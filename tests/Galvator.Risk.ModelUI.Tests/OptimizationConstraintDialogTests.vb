Imports Microsoft.Office.Interop

''' <summary>The optimizer's constraint dialog on an in-memory optimization model.</summary>
Public Class OptimizationConstraintDialogTests

    <Fact>
    Public Sub StatisticConstraintComesBackFromTheDialogAsEntered()
        Dim l_Context = NewRiskContext()
        ' As the add-in's start does: the utility macro sheet that formula translation runs on.
        l_Context.ConfigureExcel4UtilityMacroSheet(l_Context.AddinWorkbook)
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Model As New OptModelInMemory(l_Context, l_Workbook, True)
        ' Constraints is cast to the in-memory collection so that a new constraint can be added to
        ' it.
        Dim l_Constraint = CType(l_Model.Constraints, OptConstraintsInMemory).AddNewConstraint()
        l_Constraint.SimpleEntry_ConstrainedRange = CType(l_Workbook.Worksheets(1), Excel.Worksheet).Range("B3")
        l_Constraint.SimpleEntry_StatisticToConstrain = OptimizerStatistic.Mean
        l_Constraint.SimpleEntry_RightOperator = OptimizerConstraintOperator.LessOrEqual
        ' The right side is set to a plain value of 100, with the operator LessOrEqual.
        l_Constraint.SimpleEntry_RightValueOrRange_Set(100.0)
        Using l_Dialog As New OptimizationConstraintDialog(l_Context, False)
            ' SetDialogState and GetDialogState are called through the interface the dialog
            ' implements.
            Dim l_State As MainUI.IOptimizationConstraintDialog = l_Dialog
            l_State.SetDialogState(l_Constraint)
            l_Dialog.Show()
            ' The constraint names a statistic (Mean), so the simulation statistic check must be
            ' on after the state is loaded.
            Assert.True(l_Dialog.PalTLPCheckEditSimulationStatistic.Checked)
            l_Dialog.PalEnumComboSimulationStatistic.SelectedEnum = OptimizerStatistic.StdDeviation
            ' A fresh constraint receives the state. This shows that each value read back came
            ' from the dialog and was not left over in the first constraint.
            Dim l_Back = CType(l_Model.Constraints, OptConstraintsInMemory).AddNewConstraint()
            l_State.GetDialogState(l_Back)
            Assert.Equal(OptimizerConstraintEntryMode.Simple, l_Back.EntryMode)
            Assert.Equal(OptimizerStatistic.StdDeviation, l_Back.SimpleEntry_StatisticToConstrain)
            Assert.Equal(OptimizerConstraintOperator.LessOrEqual, l_Back.SimpleEntry_RightOperator)
            ' The operator and the right value were never touched in the dialog, so they must come
            ' back exactly as they were set.
            Assert.Equal(100.0, l_Back.SimpleEntry_RightValue)
            Assert.Equal("$B$3", l_Back.SimpleEntry_ConstrainedRange.Address)
        End Using
    End Sub

    ''' <summary>
    ''' Builds the same Mean ≤ value constraint on B3 as the first test, with the right value as a
    ''' parameter. It also configures the utility macro sheet and adds a new workbook on each call.
    ''' </summary>
    Private Shared Function NewRightBoundConstraint(p_Context As RiskContext, p_RightValue As Double) As OptConstraintInMemory
        p_Context.ConfigureExcel4UtilityMacroSheet(p_Context.AddinWorkbook)
        Dim l_Workbook = p_Context.ExcelApplication.Workbooks.Add()
        Dim l_Model As New OptModelInMemory(p_Context, l_Workbook, True)
        Dim l_Constraint = CType(l_Model.Constraints, OptConstraintsInMemory).AddNewConstraint()
        l_Constraint.SimpleEntry_ConstrainedRange = CType(l_Workbook.Worksheets(1), Excel.Worksheet).Range("B3")
        l_Constraint.SimpleEntry_StatisticToConstrain = OptimizerStatistic.Mean
        l_Constraint.SimpleEntry_RightOperator = OptimizerConstraintOperator.LessOrEqual
        l_Constraint.SimpleEntry_RightValueOrRange_Set(p_RightValue)
        Return l_Constraint
    End Function

    ' A right bound typed in the box is kept when another choice refreshes the dialog.
    <Fact>
    Public Sub TypedRightBoundSurvivesAStatisticChange()
        Dim l_Context = NewRiskContext()
        Dim l_Constraint = NewRightBoundConstraint(l_Context, 100.0)
        Using l_Dialog As New OptimizationConstraintDialog(l_Context, False)
            Dim l_State As MainUI.IOptimizationConstraintDialog = l_Dialog
            l_State.SetDialogState(l_Constraint)
            l_Dialog.Show()
            ' The text is typed before the statistic changes, so the change's refresh of the
            ' dialog has a typed value to keep or lose.
            l_Dialog.ExcelTextEditRightValue.Text = "200"
            l_Dialog.PalEnumComboSimulationStatistic.SelectedEnum = OptimizerStatistic.StdDeviation
            Assert.Equal("200", l_Dialog.ExcelTextEditRightValue.Text)
        End Using
    End Sub

    ' Switching to the efficient frontier seeds its range from a negative right bound with the
    ' minimum below the maximum.
    <Fact>
    Public Sub EfficientFrontierDefaultsFromANegativeRightBoundAreInOrder()
        Dim l_Context = NewRiskContext()
        Dim l_Constraint = NewRightBoundConstraint(l_Context, -100.0)
        ' The efficient frontier's constraining values lie between a minimum and a maximum, and
        ' the test checks those two seeded bounds.
        l_Constraint.EF_LocationOfConstrainingValues = OptimizerLocationOfEfficientFrontierConstrainingValues.BetweenMinAndMax
        Using l_Dialog As New OptimizationConstraintDialog(l_Context, True)
            Dim l_State As MainUI.IOptimizationConstraintDialog = l_Dialog
            l_State.SetDialogState(l_Constraint)
            l_Dialog.Show()
            ' Switching the format to EfficientFrontier seeds the minimum and maximum boxes from
            ' the right bound.
            l_Dialog.PalEnumComboConstraintFormat.SelectedEnum = OptimizerConstraintFormat.EfficientFrontier
            ' From −100 the seeds are −110 and −90, ten below and ten above the bound, so the
            ' minimum stays under the maximum. Values are compared to six decimals.
            Assert.Equal(-110.0, l_Dialog.PalTextEditEFMinimumValue.Manager.ReadDoubleFromControl(), 6)
            Assert.Equal(-90.0, l_Dialog.PalTextEditEFMaximumValue.Manager.ReadDoubleFromControl(), 6)
        End Using
    End Sub

End Class
