Imports Microsoft.Office.Interop

''' <summary>The optimizer's model dialog on an in-memory optimization model, as its controller shows it.</summary>
Public Class OptimizationModelDialogTests

    <Fact>
    Public Sub GoalComesBackFromTheDialogAsEntered()
        Dim l_Context = NewRiskContext()
        l_Context.ConfigureExcel4UtilityMacroSheet(l_Context.AddinWorkbook)
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Model As New OptModelInMemory(l_Context, l_Workbook, True)
        l_Model.Goal.CellToOptimize = CType(l_Workbook.Worksheets(1), Excel.Worksheet).Range("C4")
        l_Model.Goal.GoalType = OptimizerGoalType.Maximize
        ' A Percentile statistic with parameter 0.9 is the case that should show the P value box
        ' and hide the X value box.
        l_Model.Goal.StatisticToOptimize = OptimizerStatistic.Percentile
        l_Model.Goal.StatisticParameter = 0.9
        Using l_Dialog As New OptimizationModelDialog(l_Context)
            Dim l_State As MainUI.IOptimizationModelDialog = l_Dialog
            l_State.SetDialogState(l_Model)
            l_Dialog.Show()
            Assert.True(l_Dialog.PalTextPValue.Visible)
            Assert.False(l_Dialog.PalTextXValue.Visible)
            ' Index 2 of the goal type combo is TargetValue, as the first check on the model read
            ' back shows.
            l_Dialog.PalComboGoalType.SelectedIndex = 2
            l_Dialog.PalTextTargetValue.Text = "5"
            ' A second model receives the state, so the goal read back comes only from the dialog.
            Dim l_Back As New OptModelInMemory(l_Context, l_Workbook, True)
            l_State.GetDialogState(l_Back)
            Assert.Equal(OptimizerGoalType.TargetValue, l_Back.Goal.GoalType)
            Assert.Equal(5.0, l_Back.Goal.TargetValue)
            ' The statistic and its parameter were loaded but not edited, so they must come back
            ' unchanged.
            Assert.Equal(OptimizerStatistic.Percentile, l_Back.Goal.StatisticToOptimize)
            Assert.Equal(0.9, l_Back.Goal.StatisticParameter)
            Assert.Equal("$C$4", l_Back.Goal.CellToOptimize.Address)
        End Using
    End Sub

End Class
