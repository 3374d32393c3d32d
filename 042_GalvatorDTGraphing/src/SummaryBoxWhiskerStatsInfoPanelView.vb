' Shows a fixed table of summary statistics for the first box-whisker curve that has a data
' source, with one column per simulation/output pair. On a full structure change, PrepareForUpdate
' caches the curve, the grid size and a confidence level. That level is read from the legend's
' "MeanCI" statistic and defaults to 0.9. GetGridRowHeaders and GetGridInteriorData then write the
' rows in the same fixed order, so adding, removing or reordering a row means changing both
' methods and the row count together. GetGridInteriorData produces the whole table at once;
' FillDataCache and SortComparer throw.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

Public Class SummaryBoxWhiskerStatsInfoPanelView
    Inherits InfoPanelView

    Friend Sub New(p_Graph As SummaryBoxWhiskerGraph, p_Index As Integer)
        MyBase.New(p_Graph, p_Index, "Statistics", False)
    End Sub

#Region "Update"

    ''' <summary>
    ''' The row and column counts do not depend on data values. So interior-data and
    ''' delimiter-visibility changes only request the cells again, while a curve collection change
    ''' rebuilds everything.
    ''' </summary>
    Friend Overrides Function DetermineRequiredUpdates(p_PanelDirt As InfoPanelDirtyState) As InfoPanelRequiredUpdates

        Dim requiredUpdate As InfoPanelRequiredUpdates = InfoPanelRequiredUpdates.None

        ' The And result converts to Boolean, so any nonzero overlap with the flag counts as set.
        If (p_PanelDirt And InfoPanelDirtyState.CurveCollectionChange) Then
            requiredUpdate = requiredUpdate Or InfoPanelRequiredUpdates.GridStructure Or
                                               InfoPanelRequiredUpdates.ColumnHeaders Or
                                               InfoPanelRequiredUpdates.RowHeaders Or
                                               InfoPanelRequiredUpdates.InteriorData
        End If

        If (p_PanelDirt And InfoPanelDirtyState.CurveColorChange) Then
            requiredUpdate = requiredUpdate Or InfoPanelRequiredUpdates.ColumnHeaders
        End If
        If (p_PanelDirt And InfoPanelDirtyState.CurveDescriptionChange) Then
            requiredUpdate = requiredUpdate Or InfoPanelRequiredUpdates.ColumnHeaders
        End If

        If (p_PanelDirt And InfoPanelDirtyState.DelimiterVisibilityChange) Then
            requiredUpdate = requiredUpdate Or
                             InfoPanelRequiredUpdates.InteriorData
        End If

        If (p_PanelDirt And InfoPanelDirtyState.InteriorDataChange) Then
            requiredUpdate = requiredUpdate Or
                             InfoPanelRequiredUpdates.InteriorData
        End If

        Return requiredUpdate

    End Function

    Friend Overrides Sub PrepareForUpdate(p_RequiredUpdates As InfoPanelRequiredUpdates)

        ' All cached fields change only when GridStructure is requested. If no curve is found,
        ' only m_SourceCurve changes (to Nothing), and the row, column and confidence values keep
        ' their earlier contents.
        If (p_RequiredUpdates And InfoPanelRequiredUpdates.GridStructure) Then
            m_SourceCurve = DetermineCurveToDisplay()
            If m_SourceCurve IsNot Nothing Then
                Dim srcData As SummaryDataSource = m_SourceCurve.SummaryDataSource
                ' 19 rows = 9 statistics + 3 counts + 2 box rows + 2 whisker rows + 2 fences + 1
                ' outlier count. Both GetGridRowHeaders and GetGridInteriorData write exactly this
                ' sequence.
                m_NumRows = 19
                m_NumColumns = srcData.NumSimulations * srcData.NumOutputs
                ' This default is kept when the legend has no "MeanCI" entry.
                m_ConfidenceIntervalLevel = 0.9
                ' CType throws an InvalidCastException if the legend is not a StandardLegend.
                Dim meanCIStatDefn As SelectableStatDefinition =
                    CType(Graph.Legend, StandardLegend).Statistics("MeanCI")
                If meanCIStatDefn IsNot Nothing Then
                    Dim stat As DistributionMeanConfIntervalStatistic
                    stat = CType(meanCIStatDefn.StatisticDefinition,
                                 DistributionMeanConfIntervalStatistic)

                    m_ConfidenceIntervalLevel = stat.ConfidenceLevel
                End If
            End If
        End If

    End Sub

    Private m_NumRows As Integer
    Private m_NumColumns As Integer
    Private m_SourceCurve As SummaryBoxWhiskerCurve
    Private m_ConfidenceIntervalLevel As Double

#End Region

#Region "Data"

    ''' <summary>
    ''' Returns the cached size, which is 0 by 0 until PrepareForUpdate has found a curve.
    ''' </summary>
    Public Overrides Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)
        p_NumRows = m_NumRows
        p_NumColumns = m_NumColumns
    End Sub

    ''' <summary>
    ''' Columns are output-major: column = simulation + output × NumSimulations. The simulation
    ''' label is appended in parentheses only when there is more than one simulation. With no curve
    ''' the arrays are untouched and 0 is returned.
    ''' </summary>
    Public Overrides Function GetGridColumnHeaders(ByRef p_ColumnHeaders As String(), ByRef p_ColumnColors As Integer(), ByRef p_AssociatedCurves As Integer()) As Integer

        If m_SourceCurve IsNot Nothing Then

            Dim srcData As SummaryDataSource = m_SourceCurve.SummaryDataSource
            Dim numColumns As Integer = srcData.NumSimulations * srcData.NumOutputs

            Dim simLabels As String() = srcData.SimulationLabels
            Dim outputLabels As String() = srcData.OutputLabels

            ReDim p_ColumnHeaders(numColumns - 1)
            ReDim p_ColumnColors(numColumns - 1)
            ReDim p_AssociatedCurves(numColumns - 1)

            For outputIndex As Integer = 0 To srcData.NumOutputs - 1
                For simulationIndex As Integer = 0 To srcData.NumSimulations - 1

                    Dim columnHeader As String
                    If srcData.NumSimulations > 1 Then
                        columnHeader = String.Format("{0} ({1})", outputLabels(outputIndex), simLabels(simulationIndex))
                    Else
                        columnHeader = outputLabels(outputIndex)
                    End If

                    Dim colIndex As Integer = simulationIndex + (outputIndex * srcData.NumSimulations)

                    p_ColumnHeaders(colIndex) = columnHeader
                    p_ColumnColors(colIndex) = Core.ColorUtil.ColorToCOMRGBInteger(m_SourceCurve.Color, False)
                    p_AssociatedCurves(colIndex) = m_SourceCurve.Index

                Next
            Next

            Return numColumns

        End If


    End Function

    ''' <summary>
    ''' The order of these headers must match the order of rows written in GetGridInteriorData.
    ''' </summary>
    Public Overrides Function GetGridRowHeaders(ByRef p_RowHeaders As String()) As Integer

        Dim rowIndex As Integer = 0

        ' m_NumRows must already be 19 from PrepareForUpdate, because the assignments below fill
        ' indexes 0 to 18.
        ReDim p_RowHeaders(m_NumRows - 1)

        p_RowHeaders(rowIndex) = Graph.GetString("Statistic_Summary_LabelText_Minimum")
        rowIndex += 1

        p_RowHeaders(rowIndex) = Graph.GetString("Statistic_Summary_LabelText_Maximum")
        rowIndex += 1

        p_RowHeaders(rowIndex) = Graph.GetString("Statistic_Summary_LabelText_Mean")
        rowIndex += 1

        ' Indented by two spaces under the Mean row. The confidence level is scaled by 100 before
        ' being inserted into the label text.
        p_RowHeaders(rowIndex) = "  " & Graph.GetString("Statistic_ConfidenceInterval_LabelText",
                                                        CStr(m_ConfidenceIntervalLevel * 100))
        rowIndex += 1

        p_RowHeaders(rowIndex) = Graph.GetString("Statistic_Summary_LabelText_Mode")
        rowIndex += 1

        p_RowHeaders(rowIndex) = Graph.GetString("Statistic_Summary_LabelText_Median")
        rowIndex += 1

        p_RowHeaders(rowIndex) = Graph.GetString("Statistic_Summary_LabelText_StdDev")
        rowIndex += 1

        p_RowHeaders(rowIndex) = Graph.GetString("Statistic_Summary_LabelText_Skewness")
        rowIndex += 1

        p_RowHeaders(rowIndex) = Graph.GetString("Statistic_Summary_LabelText_Kurtosis")
        rowIndex += 1

        ' A literal "|" is prefixed to the first count row and to the first box row (box bottom).
        p_RowHeaders(rowIndex) = "|" & Graph.GetString("StandardLegend_LegendText_Values")
        rowIndex += 1

        p_RowHeaders(rowIndex) = Graph.GetString("StandardLegend_LegendText_Errors")
        rowIndex += 1

        p_RowHeaders(rowIndex) = Graph.GetString("StandardLegend_LegendText_Filtered")
        rowIndex += 1

        p_RowHeaders(rowIndex) = "|" & Graph.GetString("Statistic_SummaryBoxWhisker_LabelText_BoxBottom")
        rowIndex += 1

        p_RowHeaders(rowIndex) = Graph.GetString("Statistic_SummaryBoxWhisker_LabelText_BoxTop")
        rowIndex += 1

        p_RowHeaders(rowIndex) = Graph.GetString("Statistic_SummaryBoxWhisker_LabelText_WhiskerBottom")
        rowIndex += 1

        p_RowHeaders(rowIndex) = Graph.GetString("Statistic_SummaryBoxWhisker_LabelText_WhiskerTop")
        rowIndex += 1

        p_RowHeaders(rowIndex) = Graph.GetString("Statistic_SummaryBoxWhisker_LabelText_LowerFence")
        rowIndex += 1

        p_RowHeaders(rowIndex) = Graph.GetString("Statistic_SummaryBoxWhisker_LabelText_UpperFence")
        rowIndex += 1

        p_RowHeaders(rowIndex) = Graph.GetString("Statistic_SummaryBoxWhisker_LabelText_OutliersCount")

        Return m_NumRows

    End Function

    ''' <summary>
    ''' Needs a non-null m_SourceCurve, which is dereferenced without a check. It writes column by
    ''' column, advancing statsRowIndex in the same order as the row headers.
    ''' </summary>
    Public Overrides Sub GetGridInteriorData(ByRef p_Values(,) As String)
        ReDim p_Values(m_NumRows - 1, m_NumColumns - 1)

        Dim boxWhiskerGraph As SummaryBoxWhiskerGraph
        boxWhiskerGraph = Me.Graph

        Dim srcData As SummaryDataSource = m_SourceCurve.SummaryDataSource
        Dim thisAxisPosition As AxisPosition = AxisPosition.YAxis
        Dim boxRange As SummaryPercentileRange = boxWhiskerGraph.BoxRange
        Dim whiskerRange As SummaryPercentileRange = boxWhiskerGraph.WhiskerRange

        For outputIndex As Integer = 0 To srcData.NumOutputs - 1
            For simulationIndex As Integer = 0 To srcData.NumSimulations - 1
                Dim colIndex As Integer = simulationIndex + (outputIndex * srcData.NumSimulations)
                Dim statsRowIndex As Integer = 0
                Dim stats As SummaryStatistics = srcData.Data(simulationIndex, outputIndex)
                Dim dadd As AdditionalStatistics = srcData.DataAdditional(simulationIndex, outputIndex)

                ' The spread between maximum and minimum is passed as the range argument to every
                ' formatted statistic in this column.
                Dim range As Double = stats.Maximum - stats.Minimum

                ' Student t distribution, with one fewer than the number of values used (at least 1) as its parameter.
                Dim dist As New Core.Distribution("RiskStudent(" & Math.Max(1, dadd.NumValuesUsedForStatistics - 1) & ")")
                ' Half-width of the mean's confidence interval: the negated lower-tail t quantile
                ' at (1 - level) / 2, times the standard deviation divided by the square root of
                ' the count. For example, level 0.9 with 10 values uses 9 degrees of freedom,
                ' giving about 1.833 × sd / √10.
                Dim multiplier As Double = -dist.PToX((1 - m_ConfidenceIntervalLevel) / 2) *
                                           stats.StdDeviation / Math.Sqrt(dadd.NumValuesUsedForStatistics)

                p_Values(statsRowIndex, colIndex) =
                    New DistributionSummaryStatistic(
                                               DistributionSummaryStatisticType.Minimum,
                                               stats.Minimum, False, range).ValueText(Graph, thisAxisPosition)
                statsRowIndex += 1

                p_Values(statsRowIndex, colIndex) =
                    New DistributionSummaryStatistic(
                                               DistributionSummaryStatisticType.Maximum,
                                               stats.Maximum, False, range).ValueText(Graph, thisAxisPosition)
                statsRowIndex += 1

                p_Values(statsRowIndex, colIndex) =
                    New DistributionSummaryStatistic(
                                               DistributionSummaryStatisticType.Mean,
                                               stats.Mean, False, range).ValueText(Graph, thisAxisPosition)
                statsRowIndex += 1

                ' The confidence-interval row is built from the level, the half-width computed
                ' above and the mean.
                p_Values(statsRowIndex, colIndex) =
                    New DistributionMeanConfIntervalStatistic(m_ConfidenceIntervalLevel,
                                               multiplier, stats.Mean).ValueText(Graph, False)
                statsRowIndex += 1

                p_Values(statsRowIndex, colIndex) =
                    New DistributionSummaryStatistic(
                                               DistributionSummaryStatisticType.Mode,
                                               stats.Mode, False, range).ValueText(Graph, thisAxisPosition)
                statsRowIndex += 1

                ' The median row shows the P50 percentile.
                p_Values(statsRowIndex, colIndex) =
                    New DistributionSummaryStatistic(
                                               DistributionSummaryStatisticType.Median,
                                               stats.P50, False, range).ValueText(Graph, thisAxisPosition)
                statsRowIndex += 1

                p_Values(statsRowIndex, colIndex) =
                    New DistributionSummaryStatistic(
                                               DistributionSummaryStatisticType.StdDeviation,
                                               stats.StdDeviation, False, range).ValueText(Graph, thisAxisPosition)
                statsRowIndex += 1

                p_Values(statsRowIndex, colIndex) =
                    New DistributionSummaryStatistic(
                                               DistributionSummaryStatisticType.Skewness,
                                               dadd.Skewness, False, range).ValueText(Graph, thisAxisPosition)
                statsRowIndex += 1

                p_Values(statsRowIndex, colIndex) =
                    New DistributionSummaryStatistic(
                                               DistributionSummaryStatisticType.Kurtosis,
                                               dadd.Kurtosis, False, range).ValueText(Graph, thisAxisPosition)
                statsRowIndex += 1

                ' Counts use "N0": no decimals and culture-specific grouping, for example 12345
                ' becomes "12,345" in an English-US culture.
                p_Values(statsRowIndex, colIndex) = dadd.NumValuesUsedForStatistics.ToString("N0")
                statsRowIndex += 1

                p_Values(statsRowIndex, colIndex) = dadd.NumErrorValues.ToString("N0")
                statsRowIndex += 1

                p_Values(statsRowIndex, colIndex) = dadd.NumFilteredValues.ToString("N0")
                statsRowIndex += 1

                ' Box rows come first, then whisker rows, matching the header order. Each matched
                ' case writes the lower then the upper value. A range value that matches no case
                ' writes nothing and does not advance the row.
                Dim ranges() As SummaryPercentileRange = New SummaryPercentileRange() {boxRange, whiskerRange}

                For Each range1 As SummaryPercentileRange In ranges
                    Select Case range1
                        Case SummaryPercentileRange.MinMax
                            p_Values(statsRowIndex, colIndex) =
                                New DistributionSummaryStatistic(
                                                           DistributionSummaryStatisticType.Minimum,
                                                           stats.Minimum, False, range).ValueText(Graph, thisAxisPosition)
                            statsRowIndex += 1

                            p_Values(statsRowIndex, colIndex) =
                                New DistributionSummaryStatistic(
                                                           DistributionSummaryStatisticType.Maximum,
                                                           stats.Maximum, False, range).ValueText(Graph, thisAxisPosition)
                            statsRowIndex += 1

                        Case SummaryPercentileRange.P1P99
                            p_Values(statsRowIndex, colIndex) =
                                New DistributionPercentileStatistic(0.01,
                                                           stats.P1, range).ValueText(Graph, thisAxisPosition)
                            statsRowIndex += 1

                            p_Values(statsRowIndex, colIndex) =
                                New DistributionPercentileStatistic(0.99,
                                                           stats.P99, range).ValueText(Graph, thisAxisPosition)
                            statsRowIndex += 1

                        Case SummaryPercentileRange.P5P95
                            p_Values(statsRowIndex, colIndex) =
                                New DistributionPercentileStatistic(0.05,
                                                           stats.P5, range).ValueText(Graph, thisAxisPosition)
                            statsRowIndex += 1

                            p_Values(statsRowIndex, colIndex) =
                                New DistributionPercentileStatistic(0.95,
                                                           stats.P95, range).ValueText(Graph, thisAxisPosition)
                            statsRowIndex += 1

                        Case SummaryPercentileRange.P10P90
                            p_Values(statsRowIndex, colIndex) =
                                New DistributionPercentileStatistic(0.1,
                                                           stats.P10, range).ValueText(Graph, thisAxisPosition)
                            statsRowIndex += 1

                            p_Values(statsRowIndex, colIndex) =
                                New DistributionPercentileStatistic(0.9,
                                                           stats.P90, range).ValueText(Graph, thisAxisPosition)
                            statsRowIndex += 1

                        Case SummaryPercentileRange.P25P75
                            p_Values(statsRowIndex, colIndex) =
                                New DistributionPercentileStatistic(0.25,
                                                           stats.P25, range).ValueText(Graph, thisAxisPosition)
                            statsRowIndex += 1

                            p_Values(statsRowIndex, colIndex) =
                                New DistributionPercentileStatistic(0.75,
                                                           stats.P75, range).ValueText(Graph, thisAxisPosition)
                            statsRowIndex += 1

                    End Select
                Next

                ' The lower and upper outlier limits are formatted as Minimum and Maximum
                ' statistics.
                p_Values(statsRowIndex, colIndex) =
                    New DistributionSummaryStatistic(
                                               DistributionSummaryStatisticType.Minimum,
                                               dadd.ValidOutliersLowerLimit, False, range).ValueText(Graph, thisAxisPosition)
                statsRowIndex += 1

                p_Values(statsRowIndex, colIndex) =
                    New DistributionSummaryStatistic(
                                               DistributionSummaryStatisticType.Maximum,
                                               dadd.ValidOutliersUpperLimit, False, range).ValueText(Graph, thisAxisPosition)
                statsRowIndex += 1

                ' Outlier count, or the common NA string when the outlier collection is Nothing.
                p_Values(statsRowIndex, colIndex) = If(dadd.ValidOutliers Is Nothing,
                                                       Me.Graph.AppContext.CommonString(Core.CommonString.NA, Nothing, Nothing, Nothing),
                                                       dadd.ValidOutliers.Count.ToString("N0"))

            Next
        Next

    End Sub

    Public Overrides Sub FillDataCache(ByRef p_Values(,) As String,
                                        p_FirstRowIndex As Integer,
                                        p_CacheSize As Integer)

        ' Cells are produced only through GetGridInteriorData, so this always throws.
        Throw New GraphingException("FillDataCache not supported in this InfoPanelTab type.")

    End Sub

#End Region

#Region "Enable/Disable/Activate"

    Public Overrides ReadOnly Property GetEnabledState As Boolean
        Get

            ' Call the private DetermineCurveToDisplay method in case the panel is collapsed
            ' and the data hasn't been cached.
            Dim sourceCurve As SummaryBoxWhiskerCurve = m_SourceCurve
            If sourceCurve Is Nothing Then
                sourceCurve = DetermineCurveToDisplay()
            End If

            ' Enabled only when a curve exists and its data source reports
            ' SupportAdditionalStatistics.
            Return sourceCurve IsNot Nothing AndAlso
                   sourceCurve.SummaryDataSource.SupportAdditionalStatistics

        End Get
    End Property

#End Region

    Public Overloads Overrides Function AssociatedCurve(p_ColIndex As Integer) As GraphCurve
        ' Every column maps to the source curve; an index outside the columns returns Nothing.
        If p_ColIndex < 0 Or p_ColIndex >= m_NumColumns Then Return Nothing
        Return m_SourceCurve
    End Function

    Friend Overrides Function SortComparer(p_ColIndex As Integer,
                                            p_RowIndex1 As Integer,
                                            p_RowIndex2 As Integer,
                                            p_SortOrder As CoreUI.PalFieldSortOrder) As Integer
        Throw New GraphingException("SortComparer not supported in the InfoPanelTab type.")
    End Function

    ''' <summary>
    ''' Returns the first curve, in Graph.Curves order, that has a non-null DataSource and is a
    ''' SummaryBoxWhiskerCurve. It returns Nothing when Curves is Nothing or no curve matches.
    ''' </summary>
    Private Function DetermineCurveToDisplay() As SummaryBoxWhiskerCurve

        Dim sourceCurve As SummaryBoxWhiskerCurve = Nothing

        If Graph.Curves IsNot Nothing Then
            For Each curve As GraphCurve In Graph.Curves
                If curve.DataSource IsNot Nothing AndAlso TypeOf curve Is SummaryBoxWhiskerCurve Then
                    sourceCurve = CType(curve, SummaryBoxWhiskerCurve)
                    Exit For
                End If
            Next
        End If

        Return sourceCurve

    End Function

End Class
