Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>The copula fit, write-copula and data viewer option dialogs 003 opens, on data in the add-in workbook.</summary>
Public Class CopulaAndDataViewerDialogsTests

    ''' <summary>
    ''' Writes the names X, Y and Z in E1:G1, then rows 2 to 10 with E = i, F = i² and G = 10 − i;
    ''' row 4, for example, holds 4, 16 and 6.
    ''' </summary>
    Private Shared Function DataRange(p_Context As RiskContext) As Excel.Range
        Dim ws As Excel.Worksheet = p_Context.AddinWorkbook.Worksheets(1)
        ws.Range("E1").Value = "X" : ws.Range("F1").Value = "Y" : ws.Range("G1").Value = "Z"
        For i As Integer = 2 To 10
            ws.Range("E" & i).Value = i : ws.Range("F" & i).Value = i * i : ws.Range("G" & i).Value = 10 - i
        Next
        Return ws.Range("E1:G10")
    End Function

    ''' <summary>Clicks OK while closing the message it shows; True when the dialog stayed open after a message.</summary>
    Private Shared Function OKRefused(p_Dialog As Form, p_OK As Button) As Boolean
        ' The result starts as OK, so a click that never reaches the assignment cannot count as a
        ' refusal.
        Dim l_Result As DialogResult = DialogResult.OK
        Dim l_Shown As New List(Of String)
        Assert.Null(ClosingWindows(Sub()
                                       p_OK.PerformClick()
                                       l_Result = p_Dialog.DialogResult
                                   End Sub, l_Shown))
        ' Both conditions are needed: the dialog must stay open with result None, and at least one
        ' message must have been shown.
        Return l_Result = DialogResult.None AndAlso l_Shown.Count > 0
    End Function

    <Fact>
    Public Sub DataViewerOptionsDialogShowsTheOptionsAndWritesTheEditedOnesBack()
        Dim l_Context = NewRiskContext()
        ' The options start as one variable per column, names in the first cells, listwise
        ' exclusion and Spearman ranks.
        Dim l_Options As New DataViewerOptions(DataRange(l_Context), DT.XLUtil.ExcelVariableLayout.Columns, True,
                                               DT.XLUtil.DataExclusionMode.ListwiseExclusion, DT.XLUtil.CorrelationCalculationMethod.SpearmanRankOrder)
        Using l_Dialog As New DataViewerOptionsDialog(l_Context)
            l_Dialog.SetDialogState(l_Options)
            l_Dialog.Show()
            Assert.True(l_Dialog.OptionOneVariablePerColumn.Checked AndAlso l_Dialog.OptionSpearmanRanks.Checked)
            Assert.True(l_Dialog.CheckBoxListwiseExclusion.Checked)
            Assert.Equal("Variable Names in First Row", l_Dialog.CheckBoxNamesInFirstCells.Text)
            ' Switching to one variable per row relabels the names check box from Row to Column.
            l_Dialog.OptionOneVariablePerRow.PerformClick()
            Assert.Equal("Variable Names in First Column", l_Dialog.CheckBoxNamesInFirstCells.Text)
            ' A single variable for the whole range disables the names check box; read back, that
            ' gives no names and SimpleExclusion, even though listwise exclusion was ticked.
            l_Dialog.OptionSingleVariableForEntireRange.PerformClick()
            Assert.False(l_Dialog.CheckBoxNamesInFirstCells.Enabled)
            l_Dialog.GetDialogState(l_Options)
            Assert.Equal(DT.XLUtil.ExcelVariableLayout.SingleBlock, l_Options.VariableLayout)
            Assert.False(l_Options.NamesInFirstCells)
            Assert.Equal(DT.XLUtil.DataExclusionMode.SimpleExclusion, l_Options.DataExclusionMode)
            Assert.Equal(DT.XLUtil.CorrelationCalculationMethod.SpearmanRankOrder, l_Options.CorrelationCalculationMethod)
        End Using
    End Sub

    <Fact>
    Public Sub FitCopulaDialogShowsTheDefinitionKeepsBothListsInStepAndRefusesNoCopula()
        Dim l_Context = NewRiskContext()
        ' The three-column range is selected before the definition is built; the checks below rest
        ' on its column count.
        DataRange(l_Context).Select()
        Dim l_Definition As New CopulaFitDefinition(l_Context) With {.FittingMethod = EstimationMethod.KendallTauInversion}
        Using l_Dialog As New FitCopulaDialog(l_Context)
            l_Dialog.SetDialogState(l_Definition)
            l_Dialog.Show()
            Assert.True(l_Dialog.CheckBoxNamesInFirstRow.Checked)
            ' KendallTauInversion sits at combo index 2; index 1 is read back later as
            ' ApproximateMLE.
            Assert.Equal(2, l_Dialog.ComboFittingMethod.SelectedIndex)
            ' Three columns: the list without the 2D-only copulas is the one shown.
            Assert.True(l_Dialog.CheckedListCopulas3D.Visible AndAlso Not l_Dialog.CheckedListCopulas2D.Visible)
            ' The Frank item's index is looked up in each list separately rather than assumed to
            ' be the same in both.
            Dim l_Frank = Function(l As CheckedListBox) l.Items.Cast(Of CopulaTypeDisplayItem)().ToList().FindIndex(Function(x) x.CopulaType = CopulaType.Frank)
            l_Dialog.CheckedListCopulas3D.SetItemChecked(l_Frank(l_Dialog.CheckedListCopulas3D), False)
            ' Unticking Frank in the shown list also unticks it in the hidden list, so the two
            ' lists stay in step.
            Assert.False(l_Dialog.CheckedListCopulas2D.GetItemChecked(l_Frank(l_Dialog.CheckedListCopulas2D)))
            l_Dialog.ComboFittingMethod.SelectedIndex = 1
            ' GetDialogState writes the choices into l_Definition, the object passed to
            ' SetDialogState; the result it returns holds no FitInformation before any fit.
            Dim l_Results = l_Dialog.GetDialogState()
            Assert.Null(l_Results.FitInformation)
            Assert.False(l_Definition(CopulaType.Frank))
            Assert.True(l_Definition(CopulaType.Gumbel))
            Assert.False(l_Definition(CopulaType.FrankRX))
            Assert.Equal(EstimationMethod.ApproximateMLE, l_Definition.FittingMethod)
            ' Unticks every copula so that OK finds none chosen.
            For i As Integer = 0 To l_Dialog.CheckedListCopulas3D.Items.Count - 1
                l_Dialog.CheckedListCopulas3D.SetItemChecked(i, False)
            Next
            Assert.True(OKRefused(l_Dialog, l_Dialog.ButtonOK))
        End Using
    End Sub

    <Fact>
    Public Sub WriteToSpreadsheetDialogProposesAFreeNameAsksTheControllerForACellAndRefusesATakenName()
        Dim l_Context = NewRiskContext()
        ' Copula1 is already a workbook name, so the proposed free name becomes Copula2.
        l_Context.AddinWorkbook.Names.Add("Copula1", "=Sheet1!$A$1")
        Using l_Dialog As New WriteToSpreadsheetDialog(l_Context)
            Dim l_Requests As New List(Of DT.XLUtil.ExcelRangeSelectorEventArgs)
            AddHandler l_Dialog.DisplayExcelRangeSelector, Sub(a) l_Requests.Add(a)
            l_Dialog.SetDialogState(New Copula(IntPtr.Zero, False))
            l_Dialog.Show()
            Assert.Equal("Copula2", l_Dialog.TextName.Text)
            Assert.True(l_Dialog.RadioButtonUnattachedCopula.Checked)
            ' No destination yet: OK asks the controller for the cell instead of closing.
            l_Dialog.ButtonOK.PerformClick()
            ' That click raised DisplayExcelRangeSelector exactly once and left the result at
            ' None.
            Assert.Single(l_Requests)
            Assert.Equal(DialogResult.None, l_Dialog.DialogResult)
            l_Dialog.SelectorDestinationCell.Text = "H1"
            ' With a destination cell now given, the only thing left for OK to refuse is the name
            ' that is already taken.
            l_Dialog.TextName.Text = "Copula1"
            Assert.True(OKRefused(l_Dialog, l_Dialog.ButtonOK))
        End Using
    End Sub

End Class
