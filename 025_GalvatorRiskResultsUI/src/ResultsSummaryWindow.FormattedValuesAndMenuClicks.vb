' Turns simulated result values into grid display text and matching Excel number format codes, and
' handles the window's menu clicks. Both formatting functions switch on the same field names from
' SimulatedResult, so a value shown in the grid and the same value exported to Excel get the same
' number of decimals. When a field is added, it must be added to both functions. Some menu
' handlers act directly on the grid view returned by GetActiveGridView. The others only raise
' events and leave the work, such as building reports, showing dialogs or drawing graphs, to
' whatever handles those events.
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Partial Public Class ResultsSummaryWindow
    Inherits ResultGridWindow


    ''' <summary>
    ''' Builds display text for p_Value according to the field it belongs to. Distribution
    ''' statistics are formatted by the result's own NumberFormatter, so precision follows that
    ''' result's settings rather than a fixed pattern. Counts are shown as whole numbers. Six sigma
    ''' measures use FormatSimpleValue with "N4" in Context.Language, giving four decimals. The X
    ''' bounds use FormatDistributedValue, so they are shown like the simulated values themselves.
    ''' Every case here has a partner in GetSimResultXLNumberFormat.
    ''' </summary>
    Private Function GetSimResultFormattedValue(ByVal p_FieldName As String, p_SimResult As SimulatedResult, ByVal p_Value As Double) As String
        ' The formatter comes from p_SimResult, so two results can format the same statistic
        ' differently.
        Dim l_Formatter = p_SimResult.NumberFormatter
        Dim l_StringFormat = "N"
        Select Case p_FieldName
            Case SimulatedResult.DistributionFieldNames.Minimum
                l_StringFormat = l_Formatter.FormatStatistic(p_Value, Galvator.DT.Core.DistributionStatistic.Minimum, True)
            Case SimulatedResult.DistributionFieldNames.Maximum
                l_StringFormat = l_Formatter.FormatStatistic(p_Value, Galvator.DT.Core.DistributionStatistic.Maximum, True)
            Case SimulatedResult.DistributionFieldNames.Mean
                l_StringFormat = l_Formatter.FormatStatistic(p_Value, Galvator.DT.Core.DistributionStatistic.Mean, True)
            Case SimulatedResult.DistributionFieldNames.Mode
                l_StringFormat = l_Formatter.FormatStatistic(p_Value, Galvator.DT.Core.DistributionStatistic.Mode, True)
            Case SimulatedResult.DistributionFieldNames.Median
                l_StringFormat = l_Formatter.FormatStatistic(p_Value, Galvator.DT.Core.DistributionStatistic.Median, True)
            Case SimulatedResult.DistributionFieldNames.StdDeviation
                l_StringFormat = l_Formatter.FormatStatistic(p_Value, Galvator.DT.Core.DistributionStatistic.StdDeviation, True)
            Case SimulatedResult.DistributionFieldNames.Variance
                l_StringFormat = l_Formatter.FormatStatistic(p_Value, Galvator.DT.Core.DistributionStatistic.Variance, True)
            Case SimulatedResult.DistributionFieldNames.Skewness
                l_StringFormat = l_Formatter.FormatStatistic(p_Value, Galvator.DT.Core.DistributionStatistic.Skewness, True)
            Case SimulatedResult.DistributionFieldNames.Kurtosis
                l_StringFormat = l_Formatter.FormatStatistic(p_Value, Galvator.DT.Core.DistributionStatistic.Kurtosis, True)
            ' Lower and upper percentiles share one statistic kind, so both ends of the range are
            ' formatted identically.
            Case SimulatedResult.DistributionFieldNames.LPercentile, SimulatedResult.DistributionFieldNames.UPercentile
                l_StringFormat = l_Formatter.FormatStatistic(p_Value, DistributionStatistic.Percentile, True)
            ' Error and filtered counts use "N0", which rounds to an integer with group separators
            ' in the current culture; for example, 1234.6 becomes 1,235 in an English culture.
            Case SimulatedResult.OtherFieldNames.Errors
                l_StringFormat = p_Value.ToString("N0")
            Case SimulatedResult.OtherFieldNames.FilteredValues
                l_StringFormat = p_Value.ToString("N0")
            ' The capability indices and the other six sigma measures below all pass the same
            ' arguments, so they differ only in which value is given.
            Case SimulatedResult.SixSigmaFieldNames.CapabilityIndex
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            Case SimulatedResult.SixSigmaFieldNames.CapabilityIndexMin
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            Case SimulatedResult.SixSigmaFieldNames.CapabilityIndexModified
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            ' The bounds are formatted as distributed values without a statistic kind, unlike the
            ' distribution fields above.
            Case SimulatedResult.SixSigmaFieldNames.LowerXBound
                l_StringFormat = l_Formatter.FormatDistributedValue(p_Value, False, True)
            Case SimulatedResult.SixSigmaFieldNames.UpperXBound
                l_StringFormat = l_Formatter.FormatDistributedValue(p_Value, False, True)
            Case SimulatedResult.SixSigmaFieldNames.YV
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            Case SimulatedResult.SixSigmaFieldNames.K
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            Case SimulatedResult.SixSigmaFieldNames.PNCLower
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            Case SimulatedResult.SixSigmaFieldNames.PNCUpper
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            Case SimulatedResult.SixSigmaFieldNames.PPMLower
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            Case SimulatedResult.SixSigmaFieldNames.PPMUpper
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            Case SimulatedResult.SixSigmaFieldNames.SigmaLevel
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            Case SimulatedResult.SixSigmaFieldNames.DefectsPerMillion
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            Case SimulatedResult.SixSigmaFieldNames.ZLower
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            Case SimulatedResult.SixSigmaFieldNames.ZUpper
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            Case SimulatedResult.SixSigmaFieldNames.Cp
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            Case SimulatedResult.SixSigmaFieldNames.CpkLower
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            Case SimulatedResult.SixSigmaFieldNames.CpkUpper
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
            Case SimulatedResult.SixSigmaFieldNames.PNC
                l_StringFormat = Galvator.DT.Core.FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, "N4", False, False)
        End Select

        Return l_StringFormat
    End Function

    ''' <summary>
    ''' Returns the Excel number format code for a field, mirroring GetSimResultFormattedValue case
    ''' for case so exported cells round as the grid does. A field name that matches no case keeps
    ''' "General", which leaves formatting to Excel. Statistic fields ask the result's
    ''' NumberFormatter for its Excel equivalent with the same DistributionStatistic used for
    ''' display. Fixed four-decimal fields return "0.0000" to match the "N4" display.
    ''' </summary>
    Private Function GetSimResultXLNumberFormat(ByVal p_FieldName As String, p_SimResult As SimulatedResult, ByVal p_Value As Double) As String
        Dim l_Formatter = p_SimResult.NumberFormatter
        Dim l_XLNumberFormat = "General"
        Select Case p_FieldName
            Case SimulatedResult.DistributionFieldNames.Minimum
                l_XLNumberFormat = l_Formatter.ExcelNumberFormatEquivalent(p_Value, Galvator.DT.Core.DistributionStatistic.Minimum)
            Case SimulatedResult.DistributionFieldNames.Maximum
                l_XLNumberFormat = l_Formatter.ExcelNumberFormatEquivalent(p_Value, Galvator.DT.Core.DistributionStatistic.Maximum)
            Case SimulatedResult.DistributionFieldNames.Mean
                l_XLNumberFormat = l_Formatter.ExcelNumberFormatEquivalent(p_Value, Galvator.DT.Core.DistributionStatistic.Mean)
            Case SimulatedResult.DistributionFieldNames.Mode
                l_XLNumberFormat = l_Formatter.ExcelNumberFormatEquivalent(p_Value, Galvator.DT.Core.DistributionStatistic.Mode)
            Case SimulatedResult.DistributionFieldNames.Median
                l_XLNumberFormat = l_Formatter.ExcelNumberFormatEquivalent(p_Value, Galvator.DT.Core.DistributionStatistic.Median)
            Case SimulatedResult.DistributionFieldNames.StdDeviation
                l_XLNumberFormat = l_Formatter.ExcelNumberFormatEquivalent(p_Value, Galvator.DT.Core.DistributionStatistic.StdDeviation)
            Case SimulatedResult.DistributionFieldNames.Variance
                l_XLNumberFormat = l_Formatter.ExcelNumberFormatEquivalent(p_Value, Galvator.DT.Core.DistributionStatistic.Variance)
            Case SimulatedResult.DistributionFieldNames.Skewness
                l_XLNumberFormat = l_Formatter.ExcelNumberFormatEquivalent(p_Value, Galvator.DT.Core.DistributionStatistic.Skewness)
            Case SimulatedResult.DistributionFieldNames.Kurtosis
                l_XLNumberFormat = l_Formatter.ExcelNumberFormatEquivalent(p_Value, Galvator.DT.Core.DistributionStatistic.Kurtosis)
            ' This uses the same shared Percentile kind as the display function, so both
            ' percentile columns export with one format.
            Case SimulatedResult.DistributionFieldNames.LPercentile, SimulatedResult.DistributionFieldNames.UPercentile
                l_XLNumberFormat = l_Formatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Percentile)
            Case SimulatedResult.OtherFieldNames.Errors
                l_XLNumberFormat = "0" 'force number to an integer. 0 is the number of digits to be shown after the decimal
            Case SimulatedResult.OtherFieldNames.FilteredValues
                l_XLNumberFormat = "0" 'Force number to be an integer
            ' The overload without a statistic pairs with FormatDistributedValue in the display
            ' function.
            Case SimulatedResult.SixSigmaFieldNames.LowerXBound
                l_XLNumberFormat = l_Formatter.ExcelNumberFormatEquivalent(p_Value)
            Case SimulatedResult.SixSigmaFieldNames.UpperXBound
                l_XLNumberFormat = l_Formatter.ExcelNumberFormatEquivalent(p_Value)
            ' "0.0000" always shows four decimals, matching the "N4" text shown in the grid for
            ' these fields.
            Case SimulatedResult.SixSigmaFieldNames.CapabilityIndex
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.CapabilityIndexMin
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.CapabilityIndexModified
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.YV
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.K
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.PNCLower
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.PNCUpper
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.PPMLower
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.PPMUpper
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.SigmaLevel
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.DefectsPerMillion
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.ZLower
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.ZUpper
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.Cp
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.CpkLower
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.CpkUpper
                l_XLNumberFormat = "0.0000"
            Case SimulatedResult.SixSigmaFieldNames.PNC
                l_XLNumberFormat = "0.0000"
        End Select

        Return l_XLNumberFormat
    End Function

    ''' <summary>
    ''' Copies the active grid view without column headers. The second argument is the only one that
    ''' differs from CopyDataWithHeaders_Click, and the remaining arguments should stay in step
    ''' between the two handlers.
    ''' </summary>
    Private Sub CopyData_Click(sender As Object, e As EventArgs)
        Dim l_GridView As GridView = GetActiveGridView()
        DXGridUtil.CopyGridView(l_GridView, False, True, 100000, 16000, Nothing)
    End Sub

    ''' <summary>
    ''' Copies the same way as CopyData_Click, but passes True so the column headers are included.
    ''' </summary>
    Private Sub CopyDataWithHeaders_Click(sender As Object, e As EventArgs)
        Dim l_GridView As GridView = GetActiveGridView()
        DXGridUtil.CopyGridView(l_GridView, True, True, 100000, 16000, Nothing)
    End Sub

    ''' <summary>
    ''' The three report handlers differ only in the ReportDestinationType they raise. The window
    ''' builds no report itself, so nothing happens unless a subscriber handles
    ''' GenerateReportRequested.
    ''' </summary>
    Private Sub ReportPrintPreview_Click(sender As Object, e As EventArgs)
        RaiseEvent GenerateReportRequested(ReportDestinationType.PrintPreview)
    End Sub

    Private Sub ReportActiveWorkbook_Click(sender As Object, e As EventArgs)
        RaiseEvent GenerateReportRequested(ReportDestinationType.ActiveWorkbook)
    End Sub

    Private Sub ReportNewWorkbook_Click(sender As Object, e As EventArgs)
        RaiseEvent GenerateReportRequested(ReportDestinationType.NewWorkbook)
    End Sub

    ''' <summary>
    ''' The parameterless handlers below rely on Visual Basic's relaxed delegate conversion, which
    ''' lets them be attached to events whose sender and arguments they ignore.
    ''' </summary>
    Private Sub TableSettings_Click()
        RaiseEvent DisplayTableSettingsDialog()
    End Sub

    ''' <summary>
    ''' Collapse and expand act only on the grid view that is active at the moment of the click, not
    ''' on every grid in the window.
    ''' </summary>
    Private Sub CollapseAll_Click()
        GetActiveGridView().CollapseAllGroups()
    End Sub

    Private Sub ExpandAll_Click()
        GetActiveGridView().ExpandAllGroups()
    End Sub

    Private Sub ResetThumbnails_Click()
        RaiseEvent ResetThumbnailGraphs()
    End Sub

    ''' <summary>
    ''' Toggles the find panel on the active view: a visible panel is hidden, otherwise the view is
    ''' focused and the panel is shown.
    ''' </summary>
    Private Sub FindPanel_Click()
        Dim l_GridView As GridView = GetActiveGridView()
        If l_GridView.IsFindPanelVisible Then
            l_GridView.HideFindPanel()
        Else
            l_GridView.Focus()
            l_GridView.ShowFindPanel()
        End If
        l_GridView = Nothing
    End Sub

    ''' <summary>
    ''' The three graph handlers request a distribution graph with no secondary-axis overlay and
    ''' False as the last argument. They differ only in display format: density, cumulative
    ''' ascending or cumulative descending.
    ''' </summary>
    Private Sub DensityGraph_Click()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.Density, DistSecondaryAxisOverlay.None, False)
    End Sub

    Private Sub AscendingGraph_Click()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.CumulativeAscending, DistSecondaryAxisOverlay.None, False)
    End Sub

    Private Sub DescendingGraph_Click()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.CumulativeDescending, DistSecondaryAxisOverlay.None, False)
    End Sub
End Class
