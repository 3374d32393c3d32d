Imports Galvator.DT.CoreUI

''' <summary>The dialogs 003 opens from Function Swap (preview, thumbnails) and the scenario analysis.</summary>
Public Class SettingsDialogsTests

    <Fact>
    Public Sub ThumbnailDialogShowsTheSettingsAndWritesTheEditedOnesBack()
        Dim l_Context = NewRiskContext()
        Dim l_Settings As New FunctionSwapThumbnailSettings(l_Context, True)
        Using l_Dialog As New FunctionSwapThumbnailSettingsDialog(l_Context)
            l_Dialog.SetDialogState(l_Settings)
            l_Dialog.Show()
            ' The size combo follows the Visible check: disabled while it is off, enabled once it
            ' is on.
            Assert.False(l_Dialog.DXComboSize.Enabled)
            l_Dialog.PalTLPCheckVisible.Checked = True
            Assert.True(l_Dialog.DXComboSize.Enabled)
            ' Index 2 of the size combo is Large and index 0 of the function type combo is
            ' Outputs, as the checks below show.
            l_Dialog.DXComboSize.SelectedIndex = 2
            l_Dialog.DXComboFunctionType.SelectedIndex = 0
            l_Dialog.GetDialogState(l_Settings)
            Assert.True(l_Settings.Visible)
            Assert.Equal(WindowSize.Large, l_Settings.GraphSize)
            Assert.Equal(FunctionSwapThumbnailFunctionType.Outputs, l_Settings.FunctionType)
        End Using
    End Sub

    <Fact>
    Public Sub ScenarioDialogReadsTheGridAndRefusesAnEmptyRange()
        Dim l_Context = NewRiskContext()
        Dim l_Settings As New ScenarioSettings(l_Context, True)
        Using l_Dialog As New ScenarioSettingsDialog(l_Context, MainUI.IScenarioSettingsDialog.DisplayMode.Standard)
            ' The grid's fields are set before SetDialogState. Every field except ScenarioName can
            ' be edited, and all are strings.
            l_Dialog.DialogConfiguration.Fields = New RiskFieldInfoCollection(l_Dialog.Name, l_Dialog.Text)
            For Each l_Name In {"ScenarioName", "ScenarioValueType", "ScenarioMin", "ScenarioMax"}
                l_Dialog.DialogConfiguration.Fields.Add(New RiskFieldInfo(l_Name, l_Name) With {.AllowEdit = l_Name <> "ScenarioName", .DataType = PalFieldDataType.String})
            Next
            l_Dialog.SetDialogState(l_Settings)
            l_Dialog.Show()
            Dim l_View = l_Dialog.DXGridViewScenarios
            ' The default settings give three scenarios, and the first has a minimum of "75%".
            Assert.Equal(3, l_View.DataRowCount)
            Assert.Equal("75%", l_View.GetRowCellValue(0, "ScenarioMin"))
            ' Row 1 switches to actual values with a blank minimum. A blank minimum is read back
            ' as negative infinity, and the maximum as 1200.
            l_View.SetRowCellValue(1, l_View.Columns("ScenarioValueType"), ScenarioSettingsDialog.VALUE_TYPE_ACTUAL)
            l_View.SetRowCellValue(1, l_View.Columns("ScenarioMin"), "")
            l_View.SetRowCellValue(1, l_View.Columns("ScenarioMax"), "1200")
            Assert.True(l_Dialog.ValidateDialog())
            l_Dialog.GetDialogState(l_Settings)
            Assert.False(l_Settings.Scenarios(1).IsPercentile)
            Assert.True(Double.IsNegativeInfinity(l_Settings.Scenarios(1).LowerBound))
            Assert.Equal(1200.0, l_Settings.Scenarios(1).UpperBound)
            ' A minimum of 95% above a maximum of 90% makes an empty range, which must be refused.
            l_View.SetRowCellValue(2, l_View.Columns("ScenarioMin"), "95%")
            l_View.SetRowCellValue(2, l_View.Columns("ScenarioMax"), "90%")
            Assert.True(Refuses(AddressOf l_Dialog.ValidateDialog))
        End Using
    End Sub

    <Fact>
    Public Sub PreviewDialogAppliesTheChosenFormulaAndKeepsLockedCells()
        Dim l_Context = NewRiskContext()
        ' Two cells are previewed, and only the second has its last argument True. That cell's
        ' selection must not change.
        Dim l_Previews As IEnumerable(Of MainUI.FunctionSwapPreview) = {
            New MainUI.FunctionSwapPreview("'My Sheet'", "B2", "=RiskNormal(1,2)", "=1", "=RiskNormal(1,2)", "=RiskNormal(1,3)", False),
            New MainUI.FunctionSwapPreview("Sheet2", "C3", "=RiskUniform(0,1)", "=0.5", "=RiskUniform(0,2)", "=RiskUniform(0,1)", True)}
        Using l_Dialog As New FunctionSwapPreviewDialog(l_Context)
            l_Dialog.DialogConfiguration.Fields = New RiskFieldInfoCollection(l_Dialog.Name, l_Dialog.Text)
            With l_Dialog.DialogConfiguration.Fields
                .Add(New RiskFieldInfo("Worksheet", "Worksheet", 0) With {.GroupEnabled = True})
                .Add(New RiskFieldInfo("Cell", "Cell", 1) With {.GroupEnabled = True})
                .Add(New RiskFieldInfo("PreviewType", "", -1))
                .Add(New RiskFieldInfo("Apply", "", -1) With {.AllowEdit = True, .DataType = PalFieldDataType.Boolean})
                .Add(New RiskFieldInfo("Formula", "Formula", -1) With {.AllowEdit = True, .DataType = PalFieldDataType.DisplayString})
            End With
            l_Dialog.SetDialogState("Book1", l_Previews)
            l_Dialog.Show()
            Dim l_View = l_Dialog.DXGridViewPreview
            ' Each cell gets five rows, so two cells give 10.
            Assert.Equal(10, l_View.DataRowCount)
            ' Rows of the first cell: before, after, current, recommended, other.
            Dim l_Rows = Enumerable.Range(0, 10).Select(Function(h) DirectCast(l_View.GetRow(h), FunctionSwapPreviewDialog.PreviewRow)).ToList()
            Dim l_Other = l_Rows.First(Function(r) r.Cell = "B2" AndAlso r.Kind = FunctionSwapPreviewFormula.Other)
            Assert.Equal("=RiskNormal(1,3)", l_Other.Formula)
            ' Editing the Other row's formula is what GetDialogState later returns as the first
            ' preview's Other.
            l_View.SetRowCellValue(l_Rows.IndexOf(l_Other), l_View.Columns("Formula"), "=RiskNormal(1,4)")
            l_View.SetRowCellValue(l_Rows.FindIndex(Function(r) r.Cell = "B2" AndAlso r.Kind = FunctionSwapPreviewFormula.AfterSwap), l_View.Columns("Apply"), True)
            ' Checking Apply on the AfterSwap row clears Apply on the Other row, so only one
            ' formula per cell is applied.
            Assert.False(l_Other.Apply)
            l_Dialog.GetDialogState(l_Previews)
            Dim l_Result = l_Previews.ToArray()
            ' The quotes around the sheet name are removed when it is written back.
            Assert.Equal("My Sheet", l_Result(0).Worksheet)
            Assert.Equal(FunctionSwapPreviewFormula.AfterSwap, l_Result(0).Selection)
            Assert.Equal("=RiskNormal(1,4)", l_Result(0).Other)
            ' The second cell is locked, so its selection stays Current.
            Assert.Equal(FunctionSwapPreviewFormula.Current, l_Result(1).Selection)
        End Using
    End Sub

    <Fact>
    Public Sub SwapOutDialogShowsTheSettingsAndWritesTheEditedOnesBack()
        Dim l_Context = NewRiskContext()
        ' A fresh SimulationSettings is put in the context before the swap-out settings are built.
        l_Context.SimulationSettings = New SimulationSettings(l_Context)
        Dim l_Settings As New FunctionSwapOutSettings(l_Context, True)
        Using l_Dialog As New FunctionSwapOutDialog(l_Context)
            l_Dialog.SetDialogState(l_Settings)
            l_Dialog.Show()
            ' The save-simulation-data check starts disabled.
            Assert.False(l_Dialog.DXCheckSwapSaveSimulationData.Enabled)
            ' The combo's index is the enum value itself.
            l_Dialog.DXComboSwapWithoutRiskStatic.SelectedIndex = CInt(StaticValueType.Percentile)
            l_Dialog.DXComboSwapWithoutRiskStaticPercentile.Text = "0.9"
            ' The check is set to the opposite of the current setting, so writing back must change
            ' IncludeThumbnails.
            l_Dialog.DXCheckSwapIncludesThumbnailGraphs.Checked = Not l_Settings.IncludeThumbnails
            Dim l_Thumbnails = l_Dialog.DXCheckSwapIncludesThumbnailGraphs.Checked
            l_Dialog.GetDialogState(l_Settings)
            Assert.Equal(StaticValueType.Percentile, l_Settings.RiskStaticReplacement)
            ' "0.9" typed in the percentile box comes back as 0.9, compared to nine decimals.
            Assert.Equal(0.9, l_Settings.RiskStaticReplacementPercentile, 9)
            Assert.Equal(l_Thumbnails, l_Settings.IncludeThumbnails)
        End Using
    End Sub

End Class
