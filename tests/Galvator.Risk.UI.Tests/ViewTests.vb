Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI

''' <summary>The views the Risk controllers open, on a Risk context over the Excel stand-in.</summary>
Public Class ViewTests

    Private Shared Function NewView(p_Name As String) As Form
        Select Case p_Name
            Case NameOf(BrowseResultOverlaysDialog) : Return New BrowseResultOverlaysDialog(Context(), 3, True, False)
            Case NameOf(ReportPlacementOptionsDialog) : Return New ReportPlacementOptionsDialog(Context(), True)
            Case Else : Return CType(Activator.CreateInstance(GetType(DataWindow).Assembly.GetType("Galvator.Risk.ResultsUI." & p_Name), Context()), Form)
        End Select
    End Function

    <Theory>
    <InlineData(NameOf(BrowseResultWindow))>
    <InlineData(NameOf(BrowseResultOverlaysDialog))>
    <InlineData(NameOf(DataWindow))>
    <InlineData(NameOf(AllFiltersDialog))>
    <InlineData(NameOf(SensitivityAnalysisWindow))>
    <InlineData(NameOf(ScenarioAnalysisWindow))>
    <InlineData(NameOf(ResultsSummaryWindow))>
    <InlineData(NameOf(ReportPlacementOptionsDialog))>
    Public Sub ResultViewOpensWithItsControls(p_Name As String)
        Dim l_Shown As New List(Of String)
        Dim l_Controls As Integer = 0
        Dim l_Error As Exception = ClosingWindows(Sub()
                                                      Using l_View As Form = NewView(p_Name)
                                                          l_Controls = l_View.Controls.Count
                                                          l_View.Show()
                                                          Application.DoEvents()
                                                          l_View.Close()
                                                      End Using
                                                  End Sub, l_Shown)
        Assert.Null(l_Error)
        Assert.True(l_Controls > 0)
    End Sub

    <Fact>
    Public Sub FunctionDialogGalleryListsTheDistributionsOfTheChosenCategory()
        Using l_Dialog As New SelectFunctionDialog(Context(), False, PalDistributionSelector.DisplayMode.UnivariateDistributions)
            l_Dialog.Show()
            Dim l_Selector As PalDistributionSelector = l_Dialog.SelectorControl
            l_Selector.SelectedCategory = RiskFunctions.Category.DistributionsContinuous
            l_Selector.SelectedDistribution = "Normal"
            Dim l_Items = GalleryItems(l_Selector)
            Dim l_Names = l_Items.Select(Function(i) i.Key).ToList()
            Assert.Contains("Normal", l_Names)
            Assert.Contains("Weibull", l_Names)
            Assert.DoesNotContain("Binomial", l_Names)
            ' Each item's description is the function's English one (a distribution the distribution library knows has one).
            Assert.StartsWith("Normal (Gaussian) distribution", l_Items.Single(Function(i) i.Key = "Normal").Value)
            Assert.Empty(l_Items.Where(Function(i) IsRawKey(i.Value)))
            l_Dialog.Close()
        End Using
    End Sub

    ' The detailed statistics window's Export to Excel entry asks for an Excel report, which the report writes as a sheet
    ' of a new workbook in Excel (the table is empty here: its statistics come from a simulation of the RSKLIB engine).
    <Fact>
    Public Sub DetailedStatisticsExportToExcelWritesTheTableToAnExcelWorkbook()
        Dim l_Excel = Context().ExcelApplication
        Dim l_Books = l_Excel.Workbooks.Count
        Using l_Window As New DetailedStatisticsWindow(Context())
            Dim l_View As IDetailedStatisticsWindow = l_Window
            Dim l_Asked As New List(Of Galvator.DT.Reporting.ReportDestinationType)
            ' As its controller answers an Excel request once the user has chosen a new workbook.
            AddHandler l_View.GenerateReportRequested, Sub(p_Type)
                                                           l_Asked.Add(p_Type)
                                                           l_View.GenerateReport(New Galvator.DT.Reporting.Report(New Galvator.DT.Reporting.DXReportObject With {
                                                               .ReportOutput = p_Type, .ReportWhichExcelWorkbook = Galvator.DT.Reporting.ReportExcelWorkbookType.NewWorkbook}))
                                                       End Sub
            l_Window.Show()
            Dim l_Export = CType(l_Window.Controls.Find("DXDropDownButtonExport", True).Single(), DevExpress.XtraEditors.DropDownButton)
            l_Export.ShowDropDown()
            l_Export.HideDropDown()
            Dim l_Caption = RiskTable.ExportMenu(Context(), RiskTableExportMenu.ExportToExcel, Nothing, Nothing, Nothing)
            CType(l_Export.DropDownControl, DevExpress.XtraBars.PopupMenu).ItemLinks.Single(Function(l) l.Item.Caption = l_Caption).Item.PerformClick()
            Assert.Equal(Galvator.DT.Reporting.ReportDestinationType.Excel, l_Asked.Single())
            l_Window.Close()
        End Using
        Assert.Equal(l_Books + 1, l_Excel.Workbooks.Count)
    End Sub

    ' Without regression mapped values, the explore menu's Rank Plot tornado (rank correlations) stays enabled, Regression Value does not;
    ' the menu shows its English text.
    <Fact>
    Public Sub ResultsSummaryExploreMenuGatesRegressionValueNotRankPlot()
        Using l_Window As New ResultsSummaryWindow(Context())
            Dim l_View As IResultsSummaryWindow = l_Window
            l_View.WindowConfiguration.DisplayMode = ResultsSummaryWindowDisplayMode.Outputs
            l_View.WindowConfiguration.SupportsRegressionMappedValues = False
            Dim l_Shown As New List(Of SensitivityGraphType)
            AddHandler l_View.DisplaySensitivityGraph, Sub(p_Type, p_IsOverlay) l_Shown.Add(p_Type)
            Dim l_Explore = CType(l_Window.Controls.Find("DXDropDownButtonExplore", True).Single(), DevExpress.XtraEditors.DropDownButton)
            l_Explore.ShowDropDown()
            l_Explore.HideDropDown()
            Dim l_Sensitivity = CType(l_Explore.DropDownControl, DevExpress.XtraBars.PopupMenu).ItemLinks.Select(Function(l) l.Item).OfType(Of DevExpress.XtraBars.BarSubItem)().Single(Function(i) i.Caption = "Sensitivity")
            Dim l_Items = l_Sensitivity.ItemLinks.Select(Function(l) l.Item).ToDictionary(Function(i) i.Caption)
            Dim l_RankPlot = l_Items("Tornado Graph (Rank Plot)")
            Assert.True(l_RankPlot.Enabled)
            Assert.False(l_Items("Tornado Graph (Regression Value)").Enabled)
            l_RankPlot.PerformClick()
            Assert.Equal(SensitivityGraphType.TornadoCorrelationCoefficients, l_Shown.Single())
        End Using
    End Sub

    ' The fit results' parameter confidence table, before a bootstrap has given its confidence level: every column
    ' header is English, neither a raw key nor a text that only repeats its key.
    <Fact>
    Public Sub ParameterConfidenceTableHeadsItsColumnsInEnglish()
        Using l_Table As New PalFitParameterConfidenceTable()
            l_Table.InitializeControl(Context())
            Dim l_Headers = l_Table.DXGridViewMain.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn)().Select(Function(c) c.Caption).ToList()
            Assert.Contains("Lower Limit", l_Headers)
            Assert.Empty(l_Headers.Where(AddressOf ShowsKey))
        End Using
    End Sub

    ' The what-if data window with its rows grouped by input name: focusing the group row gives no focused result, not the
    ' first input of the first run, which the group row does not stand for. Each data row gives its own input.
    <Fact>
    Public Sub WhatIfDataWindowFocusedGroupRowGivesNoResult()
        Using l_Window As New WhatIfAnalysisDataWindow(Context())
            Dim l_View As IWhatIfAnalysisDataWindow = l_Window
            l_View.WindowConfiguration.DataIndices = {New WhatIfAnalysisDataIndex With {.InputIndex = 2, .IterationIndex = 0},
                                                      New WhatIfAnalysisDataIndex With {.InputIndex = 2, .IterationIndex = 1}}
            Dim l_Reported As New List(Of SimulatedResultReference)
            AddHandler l_View.FocusedResultChanged, Sub(p_Result) l_Reported.Add(p_Result)
            l_Window.Show()
            Dim l_Grid = CType(CType(l_Window.Controls.Find("DXGridData", True).Single(), DevExpress.XtraGrid.GridControl).MainView, DevExpress.XtraGrid.Views.Grid.GridView)
            Dim l_Name = Galvator.DT.CoreUI.DXGridUtil.AddUnboundGridColumn(l_Grid, New RiskFieldInfo(Context(), RiskFieldCommonType.Name))
            Dim l_Value = Galvator.DT.CoreUI.DXGridUtil.AddUnboundGridColumn(l_Grid, New RiskFieldInfo("InputValue", "Value"))
            Galvator.DT.CoreUI.DXGridUtil.AttachUnboundSource(l_Grid, 2)
            l_Name.GroupIndex = 0
            l_Grid.ExpandAllGroups()
            l_Grid.FocusedColumn = l_Value
            l_Grid.FocusedRowHandle = l_Grid.GetVisibleRowHandle(1)
            Application.DoEvents()
            l_Grid.FocusedRowHandle = l_Grid.GetVisibleRowHandle(0)
            Application.DoEvents()
            Assert.True(l_Grid.IsGroupRow(l_Grid.FocusedRowHandle))
            l_Grid.FocusedColumn = l_Name
            Application.DoEvents()
            Assert.Equal(SimulatedResultReferenceType.SimulatedInput, l_Reported.First().Type)
            Assert.Equal(SimulatedResultReferenceType.Unspecified, l_Reported.Last().Type)
            Assert.Empty(l_Reported.Where(Function(r) r.Type <> SimulatedResultReferenceType.Unspecified AndAlso r.ItemIndex <> 2))
            l_Window.Close()
        End Using
    End Sub

    ' The summary graph manager's grid menu, shown over a Type cell while focus is in the Index column: its "Reorder by Type"
    ' entry sorts the list by type, the column the menu names, not by the focused column.
    <Fact>
    Public Sub SummaryGraphManagerReordersByTheColumnTheMenuNames()
        Using l_Dialog As New SummaryGraphManagerDialog(Context(), 10)
            Dim l_State As ISummaryGraphManagerDialog = l_Dialog
            Dim l_Curves = Enumerable.Range(0, 4).Select(Function(i) New SimulatedResultReference(If(i Mod 2 = 0, SimulatedResultReferenceType.SimulatedOutput, SimulatedResultReferenceType.SimulatedInput), i, 0)).ToList()
            l_State.SetDialogState(l_Curves)
            Dim l_Grid = CType(CType(l_Dialog.Controls.Find("DXGridCurves", True).Single(), DevExpress.XtraGrid.GridControl).MainView, DevExpress.XtraGrid.Views.Grid.GridView)
            l_Grid.FocusedColumn = l_Grid.Columns("Index")
            Dim l_Type = l_Grid.Columns("Type")
            Dim l_Args As New DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs(DevExpress.XtraGrid.Views.Grid.GridMenuType.User, New DevExpress.XtraGrid.Views.Grid.GridViewMenu(l_Grid),
                New DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo With {.View = l_Grid, .Column = l_Type, .RowHandle = 1, .HitTest = DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitTest.RowCell}, Drawing.Point.Empty)
            GetType(SummaryGraphManagerDialog).GetMethod("DXGridViewCurves_PopupMenuShowing", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l_Dialog, {l_Grid, l_Args})
            ' The submenus are Append, Insert and Reorder.
            Dim l_Reorder = l_Args.Menu.Items.OfType(Of DevExpress.Utils.Menu.DXSubMenuItem)().Last()
            l_Reorder.Items(0).GenerateClickEvent()
            l_State.GetDialogState(l_Curves)
            Assert.Equal({SimulatedResultReferenceType.SimulatedInput, SimulatedResultReferenceType.SimulatedInput, SimulatedResultReferenceType.SimulatedOutput, SimulatedResultReferenceType.SimulatedOutput},
                         l_Curves.Select(Function(r) r.Type).ToArray())
        End Using
    End Sub

    Friend Shared Function GalleryItems(p_Selector As PalDistributionSelector) As List(Of KeyValuePair(Of String, String))
        Dim l_View = p_Selector.DXWEViewDistributionGallery
        ' The item text is marked up: the function's name is the bold part.
        Return Enumerable.Range(0, l_View.RowCount).Select(Function(i) New KeyValuePair(Of String, String)(
            Text.RegularExpressions.Regex.Match(CStr(l_View.GetRowCellValue(i, "FunctionName")), "<b>(.*?)</b>").Groups(1).Value, CStr(l_View.GetRowCellValue(i, "Description")))).ToList()
    End Function

    ' The result views and the function dialog show English text: a key the string table lacks would show as "<key>".
    <Fact>
    Public Sub ResultViewsAndFunctionDialogShowNoRawKey()
        Dim l_Texts As Func(Of Control, IEnumerable(Of String)) = Nothing
        l_Texts = Function(c) {c.Text}.Concat(c.Controls.Cast(Of Control)().SelectMany(l_Texts))
        Dim l_Raw As New List(Of String)
        Dim l_Views = {NameOf(BrowseResultWindow), NameOf(BrowseResultOverlaysDialog), NameOf(DataWindow), NameOf(AllFiltersDialog), NameOf(SensitivityAnalysisWindow),
                       NameOf(ScenarioAnalysisWindow), NameOf(ResultsSummaryWindow), NameOf(ReportPlacementOptionsDialog)}.Select(AddressOf NewView).ToList()
        l_Views.Add(New SelectFunctionDialog(Context(), False, PalDistributionSelector.DisplayMode.UnivariateDistributions))
        Assert.Null(ClosingWindows(Sub()
                                       For Each l_View As Form In l_Views
                                           Using l_View
                                               l_View.Show()
                                               Application.DoEvents()
                                               l_Raw.AddRange(l_Texts(l_View).Where(Function(t) Text.RegularExpressions.Regex.IsMatch(If(t, ""), "<[\w.]+_[\w.]+>")).Select(Function(t) l_View.Name & ": " & t))
                                               l_View.Close()
                                           End Using
                                       Next
                                   End Sub, New List(Of String)))
        Assert.Empty(l_Raw)
    End Sub

End Class
