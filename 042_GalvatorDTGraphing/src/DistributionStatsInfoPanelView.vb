' Builds the "Statistics" tab of a distribution graph's info panel as a grid with one column per
' curve that has a data source and one row per summary statistic, count, custom statistic,
' delimiter value and percentile. The host asks DetermineRequiredUpdates which parts are dirty,
' then calls PrepareForUpdate, then reads the grid through GetGridStructure, GetGridColumnHeaders,
' GetGridRowHeaders and GetGridInteriorData. PrepareForUpdate caches the curve list, the row and
' column counts and the flags for optional rows, and the other methods read that cache. Row
' headers and interior values are written in the same fixed order, so the row count and the row
' sequence in both methods must stay in step.
Option Strict On

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing.Layout

Public Class DistributionStatsInfoPanelView

    Inherits InfoPanelView

    ' Which curves do we need to display in our vertical grid. This array will contain references to
    ' curves between indices 0 and m_NumColumns-1. Other positions in the array don't matter.
    Private m_CurvesToDisplay() As GraphCurve

    ' Number of data rows this sheet has (varies with the number of things like delimiters we're displaying)
    Private m_NumRows As Integer

    ' The total number of columns needed. This includes curves plus possibly other columns
    Private m_NumColumns As Integer

    ' Do we have at least one DistributionCurve with a non-empty cell ref to display?
    Private m_CellLocationVisible As Boolean
    ''' <summary>
    ''' Set in PrepareForUpdate when any displayed curve is a SimResultCurve; adds the valid, error
    ''' and filtered count rows.
    ''' </summary>
    Private m_DataCountsVisible As Boolean
    ''' <summary>
    ''' Legend statistics of type CustomStatistic, kept in legend order, which sets the order of
    ''' their rows.
    ''' </summary>
    Private m_CustomStatistics As Collection
    ''' <summary>
    ''' Copied from Graph.Delimiters.Visible; adds six rows: left X, left P, right X, right P, X
    ''' difference and P difference.
    ''' </summary>
    Private m_DelimiterValuesVisible As Boolean
    ''' <summary>
    ''' Turned on together with m_DataCountsVisible; adds one row beneath Mean.
    ''' </summary>
    Private m_MeanConfidenceIntervalVisible As Boolean
    ''' <summary>
    ''' Confidence level for the mean CI row, as a fraction. It defaults to 0.9 unless the legend
    ''' holds a "MeanCI" statistic.
    ''' </summary>
    Private m_ConfidenceIntervalLevel As Double

    ' Our constructor: creates a single tab for the given group index

    Friend Sub New(ByVal p_Graph As DistributionGraph, ByVal p_Index As Integer)
        ' The final False and "Statistics" are passed straight to InfoPanelView; their meaning
        ' lies in the base class.
        MyBase.New(p_Graph, p_Index, "Statistics", False)
        ' Starts as an empty array so AssociatedCurve and GetGridColumnHeaders can run before the
        ' first PrepareForUpdate without a null reference.
        m_CurvesToDisplay = New GraphCurve() {}
    End Sub

    ''' <summary>
    ''' A change to the curve collection or to delimiter visibility rebuilds the grid structure.
    ''' Colour and description changes refresh only the column headers. Interior changes
    ''' refresh only the cell values.
    ''' </summary>
    Friend Overrides Function DetermineRequiredUpdates(ByVal p_PanelDirt As InfoPanelDirtyState) As InfoPanelRequiredUpdates
        ' Flags are OR-ed, so several dirty states merge into one request. For example,
        ' CurveColorChange together with InteriorDataChange gives ColumnHeaders Or InteriorData.
        Dim l_RequiredUpdates As InfoPanelRequiredUpdates

        l_RequiredUpdates = InfoPanelRequiredUpdates.None
        If (p_PanelDirt And InfoPanelDirtyState.CurveCollectionChange) <> 0 Then
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.GridStructure
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.ColumnHeaders
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.RowHeaders
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.InteriorData
        End If
        If (p_PanelDirt And InfoPanelDirtyState.CurveColorChange) <> 0 Then
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.ColumnHeaders
        End If
        If (p_PanelDirt And InfoPanelDirtyState.CurveDescriptionChange) <> 0 Then
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.ColumnHeaders
        End If
        If (p_PanelDirt And InfoPanelDirtyState.DelimiterVisibilityChange) <> 0 Then
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.GridStructure Or InfoPanelRequiredUpdates.ColumnHeaders Or InfoPanelRequiredUpdates.RowHeaders Or InfoPanelRequiredUpdates.InteriorData
        End If
        If (p_PanelDirt And InfoPanelDirtyState.InteriorDataChange) <> 0 Then
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.InteriorData
        End If
        Return l_RequiredUpdates
    End Function

    ''' <summary>
    ''' Rebuilds the cached layout only when GridStructure is requested. Header and data refreshes
    ''' reuse the curves, flags and counts from the last structural pass.
    ''' </summary>
    Friend Overrides Sub PrepareForUpdate(ByVal p_RequiredUpdates As InfoPanelRequiredUpdates)
        Dim l_CurveIndex As Integer
        Dim l_Curve As Galvator.DT.Graphing.GraphCurve

        If (p_RequiredUpdates And InfoPanelRequiredUpdates.GridStructure) <> 0 Then
            ' Prepare an array of those curves which can be displayed in this sheet
            ReDim m_CurvesToDisplay(Graph.Curves.Count - 1)
            l_CurveIndex = 0

            For Each l_Curve In Graph.Curves
                ' Curves without a data source get no column. GetGridInteriorData later casts each
                ' kept source to DistributedDataSource.
                If l_Curve.DataSource IsNot Nothing Then
                    m_CurvesToDisplay(l_CurveIndex) = l_Curve
                    l_CurveIndex = l_CurveIndex + 1
                End If
            Next
            ReDim Preserve m_CurvesToDisplay(l_CurveIndex - 1)

            ' Test whether we need a CellLocation row
            m_CellLocationVisible = False
            For Each l_Curve In m_CurvesToDisplay
                ' One curve with a non-empty cell location adds the row for all columns. Curves
                ' without one show an empty string there.
                If l_Curve.CellLocation <> "" Then
                    m_CellLocationVisible = True
                End If
            Next

            ' Test whether we need the data count rows
            m_DataCountsVisible = False
            m_MeanConfidenceIntervalVisible = False
            For Each l_Curve In m_CurvesToDisplay
                ' The data counts and the mean CI can only be computed for SimResultDataSource, so
                ' the rows appear only when such a curve exists. Other curves leave those rows
                ' blank.
                If TypeOf (l_Curve) Is SimResultCurve Then
                    m_DataCountsVisible = True
                    m_MeanConfidenceIntervalVisible = True
                End If
            Next
            If m_MeanConfidenceIntervalVisible Then
                m_ConfidenceIntervalLevel = 0.9
                ' The cast requires the legend's "MeanCI" definition to be a
                ' DistributionMeanConfIntervalStatistic. The level it holds replaces the 0.9
                ' default.
                Dim l_SelectableStat As SelectableStatDefinition = CType(Graph.Legend, StandardLegend).Statistics("MeanCI")
                If l_SelectableStat IsNot Nothing Then
                    Dim l_Stat As DistributionMeanConfIntervalStatistic = CType(l_SelectableStat.StatisticDefinition, DistributionMeanConfIntervalStatistic)
                    m_ConfidenceIntervalLevel = l_Stat.ConfidenceLevel
                End If
            End If

            ' Get the list of custom stats
            m_CustomStatistics = New Collection
            Dim l_Legend = CType(Graph.Legend, StandardLegend)
            For l_StatIndex As Integer = 0 To l_Legend.Statistics.Count - 1
                Dim l_Statistic = l_Legend.Statistics(l_StatIndex).StatisticDefinition
                If TypeOf (l_Statistic) Is CustomStatistic Then
                    m_CustomStatistics.Add(l_Statistic)
                End If
            Next

            ' Test whether we need the Delimiter rows
            m_DelimiterValuesVisible = Graph.Delimiters.Visible

            ' Set out grid's dimensions
            ' 8 = min, max, mean, mode, median, stdDev, skew, kurt
            m_NumColumns = m_CurvesToDisplay.Length
            ' Worked example: with the default 21 percentiles, no custom statistics, a cell
            ' location, one SimResultCurve and visible delimiters, the count is 8 + 0 + 21 + 1 + 1
            ' + 3 + 6 = 40 rows.
            m_NumRows = 8 + m_CustomStatistics.Count + CInt(GetPercentilesToDisplay.Length)
            If m_CellLocationVisible Then m_NumRows += 1
            If m_MeanConfidenceIntervalVisible Then m_NumRows += 1
            If m_DataCountsVisible Then m_NumRows += 3
            If m_DelimiterValuesVisible Then m_NumRows += 6
        End If
    End Sub

    ''' <summary>
    ''' Returns only the cached counts, so PrepareForUpdate with GridStructure must run first, or
    ''' the counts are zero or stale.
    ''' </summary>
    Public Overrides Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)
        p_NumRows = m_NumRows
        p_NumColumns = m_NumColumns
    End Sub

    ''' <summary>
    ''' Fills the three arrays in column order and returns the column count. The colour is converted
    ''' to a COM RGB integer, and the curve's Index lets the host map a column back to its curve.
    ''' </summary>
    Public Overrides Function GetGridColumnHeaders(ByRef p_ColumnHeaders() As String, ByRef p_ColumnColors() As Integer, ByRef p_AssociatedCurves() As Integer) As Integer
        Dim lg_Curve As GraphCurve
        Dim l_ColIndex As Integer

        ReDim p_ColumnHeaders(m_NumColumns - 1)
        ReDim p_ColumnColors(m_NumColumns - 1)
        ReDim p_AssociatedCurves(m_NumColumns - 1)

        For Each lg_Curve In m_CurvesToDisplay
            p_ColumnHeaders(l_ColIndex) = lg_Curve.Description
            p_ColumnColors(l_ColIndex) = ColorUtil.ColorToCOMRGBInteger(lg_Curve.Color, False)
            p_AssociatedCurves(l_ColIndex) = lg_Curve.Index
            l_ColIndex = l_ColIndex + 1
        Next

        Return m_NumColumns
    End Function

    ''' <summary>
    ''' Emits labels in the exact order GetGridInteriorData writes values. A "|" is put in front of
    ''' the first row of each section: minimum, counts, custom statistics, delimiters and
    ''' percentiles. The mean CI label is indented with two spaces under Mean.
    ''' </summary>
    Public Overrides Function GetGridRowHeaders(ByRef p_RowHeaders() As String) As Integer
        Dim l_RowIndex As Integer = 0
        Dim l_PercentilesToDisplay() As Double
        Dim l_CumDesc As Boolean

        ReDim p_RowHeaders(m_NumRows - 1)
        If m_CellLocationVisible Then
            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_LabelText_Cell")
            l_RowIndex += 1
        End If
        p_RowHeaders(l_RowIndex) = "|" + Graph.GetString("Statistic_Summary_LabelText_Minimum")
        l_RowIndex += 1
        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Summary_LabelText_Maximum")
        l_RowIndex += 1
        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Summary_LabelText_Mean")
        l_RowIndex += 1
        If m_MeanConfidenceIntervalVisible Then
            p_RowHeaders(l_RowIndex) = "  " + Graph.GetString("Statistic_ConfidenceInterval_LabelText", CStr(m_ConfidenceIntervalLevel * 100.0))
            l_RowIndex += 1
        End If
        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Summary_LabelText_Mode")
        l_RowIndex += 1
        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Summary_LabelText_Median")
        l_RowIndex += 1
        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Summary_LabelText_StdDev")
        l_RowIndex += 1
        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Summary_LabelText_Skewness")
        l_RowIndex += 1
        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Summary_LabelText_Kurtosis")
        l_RowIndex += 1
        If m_DataCountsVisible Then
            p_RowHeaders(l_RowIndex) = "|" + Graph.GetString("StandardLegend_LegendText_Values")
            l_RowIndex += 1
            p_RowHeaders(l_RowIndex) = Graph.GetString("StandardLegend_LegendText_Errors")
            l_RowIndex += 1
            p_RowHeaders(l_RowIndex) = Graph.GetString("StandardLegend_LegendText_Filtered")
            l_RowIndex += 1
        End If

        ' Create rows for custom statistics
        Dim l_Custom As Boolean = False
        ' A custom label is cut at its first "(" when that is not the first character, so "Foo
        ' (units)" becomes "Foo". l_Custom limits the "|" prefix to the first custom row.
        For Each l_Stat As Galvator.DT.Graphing.CustomStatistic In m_CustomStatistics
            Dim l_LabelText = CType(l_Stat, CustomStatistic).LabelText(Graph)
            Dim l_LeftBracket = l_LabelText.IndexOf("(")
            If l_LeftBracket > 0 Then l_LabelText = Trim(l_LabelText.Substring(0, l_LeftBracket))
            If (l_Custom = False) Then
                l_LabelText = "|" + l_LabelText
            End If
            p_RowHeaders(l_RowIndex) = l_LabelText
            l_RowIndex += 1
            l_Custom = True
        Next

        If m_DelimiterValuesVisible Then
            p_RowHeaders(l_RowIndex) = "|" + Graph.GetString("Statistic_LabelText_LeftX")
            l_RowIndex += 1
            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_LabelText_LeftP")
            l_RowIndex += 1
            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_LabelText_RightX")
            l_RowIndex += 1
            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_LabelText_RightP")
            l_RowIndex += 1
            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_LabelText_DifX")
            l_RowIndex += 1
            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_LabelText_DifP")
            l_RowIndex += 1
        End If

        ' The percentile labels use the same cumulative-descending setting that
        ' GetPercentileString applies to the delimiter P values.
        l_CumDesc = Graph.CumulativeDescendingPercentiles
        l_PercentilesToDisplay = GetPercentilesToDisplay()
        For l_RowCount As Integer = 0 To l_PercentilesToDisplay.Length - 1
            Dim l_PercentileLabel = FormatUtil.FormatPercentileLabel(l_PercentilesToDisplay(l_RowCount), l_CumDesc)
            If l_RowCount = 0 Then l_PercentileLabel = "|" + l_PercentileLabel
            p_RowHeaders(l_RowIndex) = l_PercentileLabel
            l_RowIndex += 1
        Next

        Return m_NumRows
    End Function

    ''' <summary>
    ''' Writes column by column. Every optional row advances l_RowIndex even when no value is
    ''' written, so later rows stay aligned with their headers. Skipped cells stay Nothing.
    ''' </summary>
    Public Overrides Sub GetGridInteriorData(ByRef p_Values(,) As String)
        Dim l_ColIndex As Integer
        Dim l_Curve As GraphCurve
        Dim l_DistDataSource As DistributedDataSource
        Dim l_RowIndex As Integer
        Dim l_DataSource As SimResultDataSource
        Dim l_CustomStat As CustomStatistic
        Dim l_Delimiters As DistributionDelimiterCollection
        Dim l_PercentilesToDisplay() As Double

        ReDim p_Values(m_NumRows - 1, m_NumColumns - 1)

        l_ColIndex = 0
        For Each l_Curve In m_CurvesToDisplay
            l_RowIndex = 0
            If m_CellLocationVisible Then
                p_Values(l_RowIndex, l_ColIndex) = l_Curve.CellLocation
                l_RowIndex += 1
            End If
            l_DistDataSource = CType(l_Curve.DataSource, DistributedDataSource)
            ' An invalid source still shows its cell location, because that row is written before
            ' this test. Every row after it becomes "N/A".
            If l_DistDataSource.IsValid Then
                p_Values(l_RowIndex, l_ColIndex) = l_DistDataSource.Minimum.ValueText(Graph)
                l_RowIndex += 1
                p_Values(l_RowIndex, l_ColIndex) = l_DistDataSource.Maximum.ValueText(Graph)
                l_RowIndex += 1
                p_Values(l_RowIndex, l_ColIndex) = l_DistDataSource.Mean.ValueText(Graph)
                l_RowIndex += 1
                If m_MeanConfidenceIntervalVisible Then
                    ' Non-SimResult sources leave the CI cell empty but still use up the row.
                    If TypeOf (l_DistDataSource) Is SimResultDataSource Then
                        p_Values(l_RowIndex, l_ColIndex) = CType(l_DistDataSource, SimResultDataSource).MeanConfInterval(m_ConfidenceIntervalLevel).ValueText(Graph)
                    End If
                    l_RowIndex += 1
                End If
                p_Values(l_RowIndex, l_ColIndex) = l_DistDataSource.Mode.ValueText(Graph)
                l_RowIndex += 1
                p_Values(l_RowIndex, l_ColIndex) = l_DistDataSource.Median.ValueText(Graph)
                l_RowIndex += 1
                p_Values(l_RowIndex, l_ColIndex) = l_DistDataSource.StdDeviation.ValueText(Graph)
                l_RowIndex += 1
                p_Values(l_RowIndex, l_ColIndex) = l_DistDataSource.Skewness.ValueText(Graph)
                l_RowIndex += 1
                p_Values(l_RowIndex, l_ColIndex) = l_DistDataSource.Kurtosis.ValueText(Graph)
                l_RowIndex += 1

                If m_DataCountsVisible Then
                    If TypeOf (l_DistDataSource) Is SimResultDataSource Then
                        l_DataSource = CType(l_DistDataSource, SimResultDataSource)
                        p_Values(l_RowIndex, l_ColIndex) = CStr(l_DataSource(DistributedDataSource.SampleDataQueryType.Valid))
                        l_RowIndex += 1
                        p_Values(l_RowIndex, l_ColIndex) = CStr(l_DataSource(DistributedDataSource.SampleDataQueryType.Errors))
                        l_RowIndex += 1
                        p_Values(l_RowIndex, l_ColIndex) = CStr(l_DataSource(DistributedDataSource.SampleDataQueryType.Filtered))
                        l_RowIndex += 1
                        l_DataSource = Nothing
                    Else
                        ' Skips the three count rows for curves that are not simulation results.
                        l_RowIndex += 3
                    End If
                End If

                ' Custom stats
                If m_CustomStatistics.Count > 0 Then
                    For Each l_CustomStat In m_CustomStatistics
                        ' The curve is queried by the statistic's InternalName. When it returns
                        ' Nothing the cell stays blank and the row is still consumed.
                        Dim l_Stat As Galvator.DT.Graphing.CustomStatistic = l_Curve.CustomStatisticGetData(l_CustomStat.InternalName)
                        If l_Stat IsNot Nothing Then
                            p_Values(l_RowIndex, l_ColIndex) = l_Stat.ValueText(Graph)
                        End If
                        l_RowIndex += 1
                    Next l_CustomStat
                End If

                ' Deal with any delimiters
                If m_DelimiterValuesVisible Then
                    ' When the graph reports an error, all six delimiter rows are left blank
                    ' rather than filled with values.
                    If Graph.ErrorText = "" Then
                        l_Delimiters = CType(Graph.Delimiters, DistributionDelimiterCollection)
                        ' With a zero scale factor the delimiter's own X text is shown. Otherwise
                        ' the X value is formatted through the data source's scaled formatter.
                        If Graph.XAxis.ScaleFactor = 0 Then
                            p_Values(l_RowIndex, l_ColIndex) = l_Delimiters.LeftDelimiter.XValueString
                            l_RowIndex += 1
                        Else
                            p_Values(l_RowIndex, l_ColIndex) = l_DistDataSource.FormatXScaledValue(Graph, l_Delimiters.LeftDelimiter.XValue(), False)
                            l_RowIndex += 1
                        End If
                        p_Values(l_RowIndex, l_ColIndex) = GetPercentileString(l_Delimiters.LeftDelimiter.PValue(l_Curve), Graph.CumulativeDescendingPercentiles)
                        l_RowIndex += 1
                        If Graph.XAxis.ScaleFactor = 0 Then
                            p_Values(l_RowIndex, l_ColIndex) = l_Delimiters.RightDelimiter.XValueString
                            l_RowIndex += 1
                        Else
                            p_Values(l_RowIndex, l_ColIndex) = l_DistDataSource.FormatXScaledValue(Graph, l_Delimiters.RightDelimiter.XValue(), False)
                            l_RowIndex += 1
                        End If
                        p_Values(l_RowIndex, l_ColIndex) = GetPercentileString(l_Delimiters.RightDelimiter.PValue(l_Curve), Graph.CumulativeDescendingPercentiles)
                        l_RowIndex += 1
                        ' The final True argument is used only for this X difference row, not for
                        ' the left or right X values.
                        p_Values(l_RowIndex, l_ColIndex) = l_DistDataSource.FormatXScaledValue(Graph, l_Delimiters.RightDelimiter.XValue() - l_Delimiters.LeftDelimiter.XValue(), True)
                        l_RowIndex += 1
                        ' This difference in percentiles should not be cumulative, even if the left and right percentiles are.
                        p_Values(l_RowIndex, l_ColIndex) = (l_Delimiters.RightDelimiter.PValue(l_Curve) - l_Delimiters.LeftDelimiter.PValue(l_Curve)).ToString("0.0%")
                        ' Example: left P 0.05 and right P 0.95 give "90.0%" whether or not
                        ' percentiles are shown cumulative-descending. In that mode the left and
                        ' right rows would read "95.0%" and "5.0%".
                        l_RowIndex += 1
                    Else
                        l_RowIndex += 6
                    End If
                End If

                ' Recomputed here, so it must return the same number of percentiles as when
                ' m_NumRows was set, or the rows run past or fall short of the array.
                l_PercentilesToDisplay = GetPercentilesToDisplay()
                For l_PercIndex As Integer = 0 To l_PercentilesToDisplay.Length - 1
                    p_Values(l_RowIndex, l_ColIndex) = l_DistDataSource.Percentile(l_PercentilesToDisplay(l_PercIndex)).ValueText(Graph)
                    l_RowIndex += 1
                Next

            Else
                ' Don't need to test for a delimiter not existing here,
                ' as an invalid data source will have used all the available
                ' display rows in the helper/stats info panel.
                Do While l_RowIndex < m_NumRows
                    p_Values(l_RowIndex, l_ColIndex) = "N/A"
                    l_RowIndex = l_RowIndex + 1
                Loop
            End If
            l_ColIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' Flips the probability when descending, so 0.25 becomes "75.0%". The "0.0%" format multiplies
    ''' by 100 and keeps one decimal.
    ''' </summary>
    Private Function GetPercentileString(ByVal p_Percentile As Double, ByVal p_ApplyCumDescendingTransform As Boolean) As String
        If p_ApplyCumDescendingTransform Then p_Percentile = 1.0 - p_Percentile
        Return p_Percentile.ToString("0.0%")
    End Function

    ''' <summary>
    ''' This tab does not page its values. Callers must read the whole grid through
    ''' GetGridInteriorData, and any call here raises GraphingException.
    ''' </summary>
    Public Overrides Sub FillDataCache(ByRef p_Values(,) As String, ByVal p_FirstRowIndex As Integer, ByVal p_CacheSize As Integer)
        Throw New GraphingException("FillDataCache not supported in this InfoPanelTab type.")
    End Sub

    ''' <summary>
    ''' The Statistics tab is always reported as enabled, whatever curves exist.
    ''' </summary>
    Public Overrides ReadOnly Property GetEnabledState() As Boolean
        Get
            Return True
        End Get
    End Property

    ' Return the curve that this tab displays in the given column
    Public Overrides Function AssociatedCurve(ByVal p_ColIndex As Integer) As GraphCurve
        ' Out-of-range columns, including any column when no curves are displayed, return Nothing
        ' instead of throwing.
        If p_ColIndex < 0 Or p_ColIndex > m_CurvesToDisplay.Length - 1 Then
            Return Nothing
        Else
            Return m_CurvesToDisplay(p_ColIndex)
        End If
    End Function

    ' Returns the percentiles that we are supposed to be displaying
    Private Function GetPercentilesToDisplay() As Double()
        ' The application's preferred list is returned as given and is not copied here.
        If Graph.AppContext.PreferredPercentiles IsNot Nothing Then
            Return Graph.AppContext.PreferredPercentiles
        Else
            Dim l_Percentiles() As Double
            ' Builds 21 values: 0.01, then 0.05 to 0.95 in steps of 0.05, then 0.99. ReDim (20)
            ' gives indices 0 through 20.
            ReDim l_Percentiles(20)

            l_Percentiles(0) = 0.01
            For l_Index As Integer = 1 To 19
                l_Percentiles(l_Index) = l_Index * 0.05
            Next l_Index
            l_Percentiles(20) = 0.99

            Return l_Percentiles
        End If
    End Function

    ''' <summary>
    ''' Sorting rows of this grid is not offered; any call raises GraphingException.
    ''' </summary>
    Friend Overrides Function SortComparer(ByVal p_ColIndex As Integer, ByVal p_RowIndex1 As Integer, ByVal p_RowIndex2 As Integer, ByVal p_SortOrder As PalFieldSortOrder) As Integer
        Throw New GraphingException("SortComparer not supported in the InfoPanelTab type.")
    End Function

End Class
