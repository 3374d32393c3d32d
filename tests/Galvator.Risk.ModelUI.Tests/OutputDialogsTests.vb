Imports Microsoft.Office.Interop
Imports Galvator.DT.XLUtil

''' <summary>The output dialogs (Model > Add Output) on cells of a stand-in worksheet.</summary>
Public Class OutputDialogsTests

    ''' <summary>
    ''' Each call adds a new workbook and returns its first worksheet.
    ''' </summary>
    Private Shared Function NewSheet(p_Context As RiskContext) As Excel.Worksheet
        Return p_Context.ExcelApplication.Workbooks.Add().Worksheets(1)
    End Function

    <Fact>
    Public Sub SimpleDialogKeepsTheAutomaticNameUntilTheUserReplacesIt()
        Dim l_Context = NewRiskContext()
        Dim l_Output As New RiskOutputDefinition(l_Context, NewSheet(l_Context).Range("B5"))
        Using l_Dialog As New AddOutputSimpleDialog(l_Context, False)
            Dim l_Erased As Integer
            AddHandler l_Dialog.AutomaticNameRemoved, Sub() l_Erased += 1
            ' "Profit" is given as the automatic name. The dialog shows it but does not treat it
            ' as a name the user entered.
            l_Dialog.SetDialogState(l_Output, "Profit")
            l_Dialog.Show()
            Assert.Equal("Profit", l_Dialog.ExcelTextName.Text)
            Assert.False(l_Dialog.DXButtonRemove.Visible)
            ' While the automatic name stands, writing back leaves the output's Name as Nothing.
            l_Dialog.GetDialogState(l_Output)
            Assert.Null(l_Output.Name)
            ' Clearing the box must raise AutomaticNameRemoved exactly once.
            l_Dialog.ExcelTextName.Text = ""
            Assert.Equal(1, l_Erased)
            l_Dialog.ExcelTextName.Text = "Net Profit"
            ' A name the user typed is written back as the output's Name.
            l_Dialog.GetDialogState(l_Output)
            Assert.Equal("Net Profit", l_Output.Name.ValueAsText)
        End Using
    End Sub

    <Fact>
    Public Sub AdvancedDialogReturnsThePropertiesAndRefusesMetricsWithoutLimits()
        Dim l_Context = NewRiskContext()
        Dim l_Output As New RiskOutputDefinition(l_Context, NewSheet(l_Context).Range("C2")) With {.Name = New FlexibleValue(l_Context, "Cost")}
        Using l_Dialog As New AddOutputAdvancedDialog(l_Context, True)
            l_Dialog.SetDialogState(l_Output, Nothing)
            l_Dialog.Show()
            Assert.Equal("Cost", l_Dialog.ExcelTextName.Text)
            ' The LSL box stays disabled until the Six Sigma check is on.
            Assert.False(l_Dialog.ExcelTextLSL.Enabled)
            l_Dialog.ExcelTextUnits.Text = "USD"
            ' The combo's index is the value's position in the enum, so the items must stand in
            ' the enum's order.
            l_Dialog.DXComboDataType.SelectedIndex = Array.IndexOf([Enum].GetValues(GetType(RandomVariableDataType)), RandomVariableDataType.Discrete)
            l_Dialog.PalTLPCheckSixSigma.Checked = True
            ' Six Sigma metrics with neither an LSL nor a USL must be refused with a message.
            Assert.True(Refuses(AddressOf l_Dialog.ValidateDialog))
            ' A USL alone, 120, is enough for the dialog to accept.
            l_Dialog.ExcelTextUSL.Text = "120"
            Assert.True(l_Dialog.ValidateDialog())
            l_Dialog.GetDialogState(l_Output)
            Assert.Equal("USD", l_Output.UnitsLabel.ValueAsText)
            Assert.Equal(RandomVariableDataType.Discrete, l_Output.DataType)
            Assert.True(l_Output.SixSigmaSettings.CalculateCapabilityMetrics)
            Assert.Equal(120.0, l_Output.SixSigmaSettings.USL.ValueAsDouble)
            ' Units, data type and Six Sigma settings all differ from the defaults, so this must
            ' report non-default settings.
            Assert.True(l_Output.ContainsNonDefaultSettings(True))
        End Using
    End Sub

    <Fact>
    Public Sub RangeDialogListsTheCellsAndRefusesANameInUse()
        Dim l_Context = NewRiskContext()
        Dim l_Sheet = NewSheet(l_Context)
        ' "Costs" is passed in as a name already in use.
        Using l_Dialog As New AddOutputRangeDialog(l_Context, True, {"Costs"}, 500)
            l_Dialog.SetDialogState(New FlexibleValue(l_Context, "Revenue"), l_Sheet.Range("A1:A3"), Nothing)
            l_Dialog.Show()
            ' A1:A3 holds three cells, so the list shows three items.
            Assert.Equal(3, l_Dialog.ListViewOutputs.Items.Count)
            ' "costs" differs from "Costs" only in case, yet it is refused, so the name comparison
            ' ignores case.
            l_Dialog.ExcelTextRangeName.Text = "costs"
            Assert.True(Refuses(AddressOf l_Dialog.ValidateDialog))
            l_Dialog.ExcelTextRangeName.Text = "Sales"
            ' Typing a new range refreshes the list. A1:B2 is 2 × 2 = 4 cells.
            l_Dialog.ExcelTextRange.Text = "$A$1:$B$2"
            Assert.Equal(4, l_Dialog.ListViewOutputs.Items.Count)
            Assert.True(l_Dialog.ValidateDialog())
            Dim l_Name As FlexibleValue = Nothing
            Dim l_Range As Excel.Range = Nothing
            Dim l_Outputs As Dictionary(Of String, RiskOutputDefinition) = Nothing
            l_Dialog.GetDialogState(l_Name, l_Range, l_Outputs)
            Assert.Equal("Sales", l_Name.ValueAsText)
            Assert.Equal(4, l_Range.Cells.Count)
            ' The outputs dictionary comes back empty.
            Assert.Empty(l_Outputs)
        End Using
    End Sub

End Class
