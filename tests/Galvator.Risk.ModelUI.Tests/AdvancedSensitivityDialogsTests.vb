Imports Microsoft.Office.Interop
Imports Galvator.Risk.Main.AdvSensitivityAnalysisSetup

''' <summary>The advanced sensitivity analysis: its input group dialog and the analysis dialog that gathers the groups.</summary>
Public Class AdvancedSensitivityDialogsTests

    ''' <summary>An input group over three cells, made through the input dialog as the controller does on OK.</summary>
    Private Shared Function NewGroup(p_Context As RiskContext, p_Steps As String) As InputGroup
        ' The group starts empty and is filled from the dialog's controls only after
        ' ValidateDialog passes; Nothing is returned on a refusal, which is how the first test
        ' detects the rejected step count.
        Dim l_Group As New InputGroup(p_Context)
        Using l_Dialog As New AdvancedSensitivityInputDialog(p_Context)
            ' SetDialogState loads the group before Show, so the control values set below
            ' overwrite whatever it loaded.
            l_Dialog.SetDialogState(l_Group)
            l_Dialog.Show()
            ' Index 0 of each choice gives CellBasedInput and PercentChangeFromBaseValue, as the
            ' first test asserts.
            l_Dialog.PalRadioGroupInputType.SelectedIndex = 0
            l_Dialog.ExcelTextRanges.Text = "$A$1:$A$3"
            l_Dialog.DXComboMethod.SelectedIndex = 0
            ' The percentages come back as fractions: "-10%" gives a VariationMinimum of -0.1.
            l_Dialog.PalTextMinimum.Text = "-10%"
            l_Dialog.PalTextMaximum.Text = "10%"
            l_Dialog.PalTextSteps.Text = p_Steps
            ' Returning from inside the Using block still disposes the dialog.
            If Not l_Dialog.ValidateDialog() Then Return Nothing
            l_Dialog.GetDialogState(l_Group)
        End Using
        Return l_Group
    End Function

    <Fact>
    Public Sub InputDialogMakesAGroupOfEnabledCellsAndRefusesTooFewSteps()
        Dim l_Context = NewRiskContext()
        Dim l_Sheet As Excel.Worksheet = l_Context.ExcelApplication.Workbooks.Add().Worksheets(1)
        l_Sheet.Range("A1:A3").Value = 5
        ' Worked: three enabled cells at 5 steps each give 3 × 5 = 15 simulations.
        Dim l_Group = NewGroup(l_Context, "5")
        Assert.Equal(InputTypeEnum.CellBasedInput, l_Group.InputType)
        Assert.Equal(VariationMethodEnum.PercentChangeFromBaseValue, l_Group.VariationMethod)
        Assert.Equal(-0.1, l_Group.VariationMinimum, 9)
        Assert.Equal(3, l_Group.NumInputsEnabled())
        Assert.Equal(15, l_Group.TotalNumSimulations())
        Dim l_Refused As Boolean
        ' One step is refused; the throwaway list only receives the titles of the windows that
        ' ClosingWindows dismisses.
        ClosingWindows(Sub() l_Refused = NewGroup(l_Context, "1") Is Nothing, New List(Of String))
        Assert.True(l_Refused)
    End Sub

    <Fact>
    Public Sub AnalysisDialogGathersGroupsKeepsACancelledEditAndNeedsAnEnabledInput()
        Dim l_Context = NewRiskContext()
        Dim l_Sheet As Excel.Worksheet = l_Context.ExcelApplication.Workbooks.Add().Worksheets(1)
        l_Sheet.Range("A1:A3").Value = 5
        Dim l_Setup As New AdvSensitivityAnalysisSetup(l_Context)
        Using l_Dialog As New AdvancedSensitivityAnalysisDialog(l_Context)
            ' Add yields a 4-step group over A1:A3, while Edit yields Nothing to stand for a
            ' cancelled edit, so the grid must keep the group it already holds.
            AddHandler l_Dialog.AddInputGroup, Sub(ByRef p_Group As InputGroup) p_Group = NewGroup(l_Context, "4")
            AddHandler l_Dialog.EditInputGroup, Sub(ByRef p_Group As InputGroup) p_Group = Nothing
            l_Dialog.SetDialogState(l_Setup)
            l_Dialog.Show()
            l_Dialog.ExcelTextCellToMonitor.Text = "$C$1"
            l_Dialog.DXButtonAdd.PerformClick()
            ' The grid shows one row per cell of the group, so the three cells give three rows.
            Assert.Equal(3, l_Dialog.DXGridViewInputs.DataRowCount)
            l_Dialog.DXButtonEdit.PerformClick()
            Assert.Equal(3, l_Dialog.DXGridViewInputs.DataRowCount)
            For l_Row = 0 To 2
                ' Only row 1 stays enabled, because `l_Row = 1` is True for that row alone.
                l_Dialog.DXGridViewInputs.SetRowCellValue(l_Row, l_Dialog.DXGridViewInputs.Columns("Enabled"), l_Row = 1)
            Next
            Assert.True(l_Dialog.ValidateDialog(MainUI.IAdvancedSensitivityAnalysisDialog.Action.PerformAnalysis))
            l_Dialog.GetDialogState(l_Setup)
            ' The three rows still form one group; with one enabled input at 4 steps, the total is
            ' 1 × 4 = 4 simulations.
            Assert.Equal(1, l_Setup.Inputs.Count)
            Assert.Equal(1, l_Setup.NumInputsEnabled())
            Assert.Equal(4, l_Setup.TotalNumSimulations())
            l_Dialog.DXGridViewInputs.SetRowCellValue(1, l_Dialog.DXGridViewInputs.Columns("Enabled"), False)
            ' With no input enabled, the check for PerformAnalysis is refused, yet SaveAndExit
            ' still passes.
            Assert.True(Refuses(Function() l_Dialog.ValidateDialog(MainUI.IAdvancedSensitivityAnalysisDialog.Action.PerformAnalysis)))
            Assert.True(l_Dialog.ValidateDialog(MainUI.IAdvancedSensitivityAnalysisDialog.Action.SaveAndExit))
        End Using
    End Sub

End Class
