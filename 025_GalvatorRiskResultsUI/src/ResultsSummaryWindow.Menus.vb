Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

''' <summary>
''' Handlers of the explore, settings, export and grid pop-up menus the other parts of the window build.
''' </summary>
Partial Public Class ResultsSummaryWindow

#Region "Explore Menu"

    ''' <summary>
    ''' Every plot routed through here asks for no secondary axis overlay and passes False, so only
    ''' the display format reaches the DisplayDistributionGraph handlers. The density and cumulative
    ''' buttons in the other part of the window raise the same event with the same fixed arguments.
    ''' </summary>
    Private Sub ShowDistribution(p_Format As DistDisplayFormat)
        RaiseEvent DisplayDistributionGraph(p_Format, DistSecondaryAxisOverlay.None, False)
    End Sub

    Private Sub OnDistributionPlot_Histogram(sender As Object, e As ItemClickEventArgs)
        ShowDistribution(DistDisplayFormat.Histogram)
    End Sub

    Private Sub OnDistributionPlot_Boxplot(sender As Object, e As ItemClickEventArgs)
        ShowDistribution(DistDisplayFormat.BoxPlot)
    End Sub

    Private Sub OnDistributionPlot_Violinplot(sender As Object, e As ItemClickEventArgs)
        ShowDistribution(DistDisplayFormat.Violinplot)
    End Sub

    Private Sub OnDistributionPlot_ECDF(sender As Object, e As ItemClickEventArgs)
        ' Unlike the plots above, the ECDF item goes through its own method instead of
        ' ShowDistribution, so a change made to ShowDistribution does not reach it.
        ShowCumulativeAscendingGraph()
    End Sub

    Private Sub OnDistributionPlot_Trend(sender As Object, e As ItemClickEventArgs)
        ShowDistribution(DistDisplayFormat.Trend)
    End Sub

    Private Sub OnDistributionPlot_Letter_Value(sender As Object, e As ItemClickEventArgs)
        ShowDistribution(DistDisplayFormat.Letter_Value)
    End Sub

    ''' <summary>
    ''' The two overlay items also skip ShowDistribution. Each one has a dedicated method for its
    ''' direction.
    ''' </summary>
    Private Sub OnDistributionPlot_CumulativeOverlay_ECDF(sender As Object, e As ItemClickEventArgs)
        ShowCumulativeAscendingOverlayGraph()
    End Sub

    Private Sub OnDistributionPlot_CumulativeOverlay_1ECDF(sender As Object, e As ItemClickEventArgs)
        ShowCumulativeDescendingOverlayGraph()
    End Sub

    ''' <summary>
    ''' Aligned bars put the selected results in one graph (as overlays); separate bars give each its own.
    ''' </summary>
    Private Sub OnSensitivityTornadoPlotBarGraphAligned(sender As Object, e As ItemClickEventArgs)
        RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.TornadoChangeInOutputStatistic, True)
    End Sub

    Private Sub OnSensitivityTornadoPlotBarGraphSeparate(sender As Object, e As ItemClickEventArgs)
        ShowChangeInOutputMeanGraph()
    End Sub

    Private Sub OnSensitivityTornadoRankPlot(sender As Object, e As ItemClickEventArgs)
        ShowCorrelationCoefficientsGraph()
    End Sub

    Private Sub OnSensitivityTornadoRegressionValue(sender As Object, e As ItemClickEventArgs)
        ShowRegressionMappedValuesGraph()
    End Sub

    Private Sub OnSensitivityTornadoContributiontoVariance(sender As Object, e As ItemClickEventArgs)
        ShowContributionToVarianceGraph()
    End Sub

    Private Sub OnSensitivitySpiderPlot(sender As Object, e As ItemClickEventArgs)
        ShowSpiderGraph()
    End Sub

    ''' <summary>
    ''' Takes the scenario index directly instead of the usual sender and event arguments, so
    ''' whoever wires the menu item must supply it. The index reaches the DisplayScenarioGraph
    ''' handlers unchanged.
    ''' </summary>
    Private Sub OnScenarioPlot(p_ScenarioIndex As Integer)
        RaiseEvent DisplayScenarioGraph(p_ScenarioIndex)
    End Sub

    Private Sub OnScatterPlot(sender As Object, e As ItemClickEventArgs)
        ShowScatterPlot()
    End Sub

    Private Sub OnDistSummaryBoxplotGraph(sender As Object, e As ItemClickEventArgs)
        ShowBoxPlotSummaryGraph()
    End Sub

    Private Sub OnDistSummaryTrendGraph(sender As Object, e As ItemClickEventArgs)
        ShowSummaryTrendGraph()
    End Sub

    Private Sub OnDistSummaryLetterValueGraph(sender As Object, e As ItemClickEventArgs)
        ShowLetterValueSummaryGraph()
    End Sub

#End Region

#Region "Settings Menu"

    Private Sub Reset_Table(sender As Object, e As EventArgs)
        ' The menu's own sender is dropped and the active grid view is passed in its place,
        ' because OnResetLayoutClick only acts when its sender casts to a GridView. If there is no
        ' active view, nothing is reset.
        OnResetLayoutClick(GetActiveGridView(), e)
    End Sub

    ''' <summary>
    ''' Chart appearance here is that of the thumbnail graphs in the table.
    ''' </summary>
    Private Sub Reset_Chart(sender As Object, e As EventArgs)
        ' Reuses the toolbar path, which only raises ResetThumbnailGraphs for the host to handle.
        ResetThumbnails_Click()
    End Sub

    Private Sub Show_FindPanel(sender As Object, e As EventArgs)
        ' FindPanel_Click toggles, so choosing this item while the panel is open hides it.
        FindPanel_Click()
    End Sub

    ''' <summary>
    ''' In range mode the default heading of output ranges changes, otherwise that of input categories.
    ''' </summary>
    Private Sub SetDefaultCategoryOrRangeType(p_IsRangeMode As Boolean, p_Type As HeadingType)
        ' The configuration is written before the event is raised, so a handler that reads
        ' WindowConfiguration already sees the new heading type.
        If p_IsRangeMode Then
            WindowConfiguration.DefaultOutputRangeType = p_Type
            RaiseEvent DefaultOutputRangeTypeChanged(p_Type)
        Else
            WindowConfiguration.DefaultInputCategoryType = p_Type
            RaiseEvent DefaultInputCategoryTypeChanged(p_Type)
        End If
    End Sub

    Private Sub Category_SetDefaultRowCategoryOrRangeType(p_IsRangeMode As Boolean)
        SetDefaultCategoryOrRangeType(p_IsRangeMode, HeadingType.RowHeading)
    End Sub

    Private Sub Category_SetDefaultColumnCategoryOrRangeType(p_IsRangeMode As Boolean)
        SetDefaultCategoryOrRangeType(p_IsRangeMode, HeadingType.ColumnHeading)
    End Sub

    Private Sub Category_SetDefaultUserDefinedCategoryOrRangeType(p_IsRangeMode As Boolean)
        SetDefaultCategoryOrRangeType(p_IsRangeMode, HeadingType.UserDefined)
    End Sub

    ''' <summary>
    ''' Toggles grouping by the field; a newly grouped field goes after those already grouped.
    ''' </summary>
    Private Sub GroupBy_Add(p_FieldName As String)
        Dim fields As RiskFieldInfoCollection = WindowConfiguration.ActiveFields
        Dim fld As RiskFieldInfo = fields(p_FieldName)
        ' If the lookup yields Nothing, the click changes nothing and UpdateWindowState is not
        ' called.
        If fld Is Nothing Then Return
        ' The new index is the number of fields already grouped, counted before this one is
        ' enabled. For example, with two fields grouped at 0 and 1, the new field gets 2. When a
        ' field is toggled off, its GroupIndex is left as it was.
        If Not fld.GroupEnabled Then fld.GroupIndex = fields.Where(Function(f) f.GroupEnabled).Count()
        fld.GroupEnabled = Not fld.GroupEnabled
        UpdateWindowState()
    End Sub

    Private Sub OnUngroupTable(sender As Object, e As EventArgs)
        For Each fld As RiskFieldInfo In WindowConfiguration.ActiveFields
            ' Only the flags are cleared. Each field keeps its GroupIndex.
            fld.GroupEnabled = False
        Next
        UpdateWindowState()
    End Sub

    ''' <summary>
    ''' Groups the table by its category (range) heading alone.
    ''' </summary>
    Private Sub OnAutoGroupTable(sender As Object, e As EventArgs)
        For Each fld As RiskFieldInfo In WindowConfiguration.ActiveFields
            ' The name must equal "Category" exactly. Every other field is ungrouped, including
            ' any that were grouped before. If no field has that name, the table ends up with no
            ' grouping at all.
            fld.GroupEnabled = (fld.Name = "Category")
            If fld.GroupEnabled Then fld.GroupIndex = 0
        Next
        UpdateWindowState()
    End Sub

#End Region

#Region "Grid Pop-up Menu"

    Private Sub OnFormat()
        GetActiveGridView().BestFitColumns()
    End Sub

    ''' <summary>
    ''' Puts the view's columns back to the widths, order, sorting and grouping the field settings give.
    ''' </summary>
    Private Sub OnResetLayoutClick(sender As Object, e As EventArgs)
        ' The caller must pass the grid view itself as sender, as Reset_Table does. Any other
        ' sender makes this a no-op.
        Dim view As GridView = TryCast(sender, GridView)
        If view Is Nothing Then Return
        ' View-level sorting and grouping are cleared before UpdateWindowState runs, so the
        ' refresh starts from a view with neither.
        view.ClearSorting()
        view.ClearGrouping()
        view.BestFitColumns()
        UpdateWindowState()
    End Sub

    Private Sub OnClearSorting(sender As Object, e As EventArgs)
        Dim view As GridView = TryCast(sender, GridView)
        If view Is Nothing Then Return
        ' Clears grouping as well as sorting. Unlike OnResetLayoutClick, it neither refits columns
        ' nor calls UpdateWindowState.
        view.ClearSorting()
        view.ClearGrouping()
    End Sub

#End Region

#Region "Export Menu"

    Private Sub ExportGridDisplayToExcel_Click(sender As Object, e As EventArgs)
        ' Both Excel items raise the same destination, so the host cannot tell which menu entry
        ' was used.
        RaiseEvent GenerateReportRequested(ReportDestinationType.Excel)
    End Sub

    Private Sub ExportGridDisplayToExcelWorksheet_Click(sender As Object, e As EventArgs)
        RaiseEvent GenerateReportRequested(ReportDestinationType.Excel)
    End Sub

    Private Sub ExportGridDisplayToHTML_Click(sender As Object, e As EventArgs)
        ' HTML export uses the ExcelHTML destination. Only the destination value differs between
        ' these handlers.
        RaiseEvent GenerateReportRequested(ReportDestinationType.ExcelHTML)
    End Sub

    Private Sub ExportGridDisplayToPDF_Click(sender As Object, e As EventArgs)
        RaiseEvent GenerateReportRequested(ReportDestinationType.PDF)
    End Sub

    ''' <summary>
    ''' The grid as tab-separated text with its headers, on the clipboard.
    ''' </summary>
    Private Sub ExportGridDisplayToText_Click(sender As Object, e As EventArgs)
        ' Sender and event arguments are passed through, but CopyDataWithHeaders_Click ignores
        ' them and always copies the active grid view.
        CopyDataWithHeaders_Click(sender, e)
    End Sub

#End Region

End Class
