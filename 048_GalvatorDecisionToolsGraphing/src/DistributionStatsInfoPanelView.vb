''' <summary>
''' An InfoPanelView for displaying distribution statistics.
''' </summary>
Public Class DistributionStatsInfoPanelView
    Inherits InfoPanelView

    '' Specifies the curves to be represented.
    Private m_CurvesToDisplay As GraphCurve()

    '' Number of columns in the grid = number of curves to be represented.
    Private m_NumColumns As Integer

    '' Number of rows in the grid.
    Private m_NumRows As Integer

    '' True when the cell location for one or more represented curves is not "".
    Private m_CellLocationVisible As Boolean

    '' True when the sim result data counts for all represented curves are to be displayed.
    Private m_DataCountsVisible As Boolean

    '' Collection of CustomStatistic objects to be included in info panel.
    Private m_CustomStatistics As Collection

    '' True when delimiter statistics are also to be a part of this infopanel.
    Private m_DelimiterValuesVisible As Boolean

    '' True when mean confidence interval values are to be included.
    Private m_MeanConfidenceIntervalVisible As Boolean

    '' Value in [0, 1) specifying the confidence interval level, when mean confidence interval values are to be included.
    Private m_ConfidenceIntervalLevel As Double

    ''' <summary>
    ''' Standard constructor.
    ''' </summary>
    ''' <param name="p_Graph">The Graph that owns this info panel.</param>
    ''' <param name="p_Index">The index of this info panel.</param>
    Friend Sub New(ByVal p_Graph As DistributionGraph, ByVal p_Index As Integer)
        MyBase.New(p_Graph, p_Index, "Statistics", False)

        '' Initialize to empty array of graph curves.
        m_CurvesToDisplay = New GraphCurve() {}
    End Sub

    ''' <summary>
    ''' Determines which variables will need to be updated.
    ''' </summary>
    ''' <param name="p_PanelDirt">The dirty state for this panel.</param>
    ''' <returns>The set of flags for what needs to be updated, accounting only for factors specified in p_PanelDirt.</returns>
    Friend Overrides Function DetermineRequiredUpdates(ByVal p_PanelDirt As InfoPanelDirtyState) As InfoPanelRequiredUpdates
        Dim l_Updates As InfoPanelRequiredUpdates

        l_Updates = InfoPanelRequiredUpdates.None

        ' A changed curve set can change both the columns and which optional rows exist, so every
        ' part of the grid is rebuilt.
        If (p_PanelDirt And InfoPanelDirtyState.CurveCollectionChange) <> 0 Then
            l_Updates = l_Updates Or InfoPanelRequiredUpdates.GridStructure
            l_Updates = l_Updates Or InfoPanelRequiredUpdates.ColumnHeaders
            l_Updates = l_Updates Or InfoPanelRequiredUpdates.RowHeaders
            l_Updates = l_Updates Or InfoPanelRequiredUpdates.InteriorData
        End If

        '' If any column header strings need to change, recalculate all the column headers.
        If (p_PanelDirt And InfoPanelDirtyState.CurveColorChange) <> 0 Then l_Updates = l_Updates Or InfoPanelRequiredUpdates.ColumnHeaders

        '' If any column header strings need to change, recalculate all the column headers.
        If (p_PanelDirt And InfoPanelDirtyState.CurveDescriptionChange) <> 0 Then l_Updates = l_Updates Or InfoPanelRequiredUpdates.ColumnHeaders

        '' If delimiters are shown or hidden, their rows come or go, so the grid is rebuilt.
        If (p_PanelDirt And InfoPanelDirtyState.DelimiterVisibilityChange) <> 0 Then l_Updates = l_Updates Or InfoPanelRequiredUpdates.GridStructure Or InfoPanelRequiredUpdates.ColumnHeaders Or InfoPanelRequiredUpdates.RowHeaders Or InfoPanelRequiredUpdates.InteriorData

        '' If any data values are changing without a change in grid structure, recalculate the InteriorData.
        If (p_PanelDirt And InfoPanelDirtyState.InteriorDataChange) <> 0 Then l_Updates = l_Updates Or InfoPanelRequiredUpdates.InteriorData

        Return l_Updates
    End Function

    ''' <summary>
    ''' Assists in allowing the InfoPanelViews to prepare themselves before they are updated.
    ''' </summary>
    ''' <param name="p_RequiredUpdates">The set of flags specifying what needs to be updated.</param>
    Friend Overrides Sub PrepareForUpdate(ByVal p_RequiredUpdates As InfoPanelRequiredUpdates)
        Dim l_LegendTextDef As StandardLegend
        Dim l_Curve As GraphCurve
        Dim l_I As Integer
        Dim l_StatDef As SelectableStatDefinition
        Dim l_MeanCI As DistributionMeanConfIntervalStatistic

        '' GridStructure determines the number and descriptions of columns and rows.
        If (p_RequiredUpdates And InfoPanelRequiredUpdates.GridStructure) = 0 Then Return

        '' Create the array of curves to index by column.
        ReDim m_CurvesToDisplay(Me.Graph.Curves.Count - 1)
        Dim l_ColIndex As Integer
        l_ColIndex = 0

        ' The array is first sized for every curve and trimmed below. Only curves with a
        ' DataSource get a column, so columns follow Graph.Curves order with those curves skipped.
        For Each l_Curve In Me.Graph.Curves
            If Not l_Curve.DataSource Is Nothing Then
                m_CurvesToDisplay(l_ColIndex) = l_Curve
                l_ColIndex = l_ColIndex + 1
            End If
        Next

        ' With no usable curve l_ColIndex is 0, and an upper bound of -1 gives an empty array, so
        ' the grid has zero columns.
        ReDim Preserve m_CurvesToDisplay(l_ColIndex - 1)

        '' Determine if there is to be a cell location row.
        m_CellLocationVisible = False

        '' Set m_CellLocationVisible to true if any represented curve has a cell location.
        Dim l_IntCurve As GraphCurve
        For Each l_IntCurve In m_CurvesToDisplay

            ' VB string comparison treats Nothing like "", so a curve whose CellLocation is
            ' Nothing adds no row.
            If l_IntCurve.CellLocation <> "" Then
                m_CellLocationVisible = True
            End If

        Next

        '' Determine if any data counts rows are are to be displayed.
        m_DataCountsVisible = False

        '' Determine if the mean confidence interval rows are to be visible.
        m_MeanConfidenceIntervalVisible = False

        '' Set data count and mean confidence interval visibility to true if any represented curve corresponds to a SimResult.
        Dim l_CurrentCurve As GraphCurve
        ' One SimResultCurve is enough to add these rows for every column; the cells for other
        ' curves stay empty in GetGridInteriorData.
        For Each l_CurrentCurve In m_CurvesToDisplay

            '' SimData counts are to be displayed only for SimResults.
            If TypeOf l_CurrentCurve Is SimResultCurve Then
                m_DataCountsVisible = True
                m_MeanConfidenceIntervalVisible = True
            End If

        Next

        '' Determine the value of the mean confidence interval
        '' in the case that a confidence interval row is going to be used.
        '' This value used for standard definition row header.
        If m_MeanConfidenceIntervalVisible Then

            '' Establish default value.
            m_ConfidenceIntervalLevel = 0.9

            ' The default of 0.9 stays when the legend has no "MeanCI" entry. The same level
            ' labels the row and computes the interval values, so the two stay in step. CType
            ' raises InvalidCastException if the legend is not a StandardLegend.
            l_StatDef = CType(Me.Graph.Legend, StandardLegend).Statistics("MeanCI")
            If Not l_StatDef Is Nothing Then
                '' If the legend has a mean confidence interval specified, use its level.
                l_MeanCI = CType(l_StatDef.StatisticDefinition, DistributionMeanConfIntervalStatistic)
                m_ConfidenceIntervalLevel = l_MeanCI.ConfidenceLevel
            End If
        End If

        '' Retrieve a collection of the custom statistics in the legend.
        m_CustomStatistics = New Collection

        l_LegendTextDef = CType(Me.Graph.Legend, StandardLegend)

        ' Legend order sets the order of the custom statistic rows. Headers and data both iterate
        ' this collection, so they line up.
        For l_I = 0 To l_LegendTextDef.Statistics.Count - 1
            Dim l_Statistic As Statistic

            l_Statistic = l_LegendTextDef.Statistics(l_I).StatisticDefinition

            If TypeOf l_Statistic Is CustomStatistic Then
                m_CustomStatistics.Add(l_Statistic)
            End If
        Next

        '' Determine if delimiter data is to be shown.
        m_DelimiterValuesVisible = Graph.Delimiters.Visible

        '' The number of columns is the number of visible curves.
        m_NumColumns = m_CurvesToDisplay.Length

        '' The number of rows is dependent on the number of custom statistics and which optional rows are visible.
        '' Determine the number of rows.
        m_NumRows = 29 + m_CustomStatistics.Count

        ' The 29 base rows are the 8 summary rows (Minimum to Kurtosis) and 21 percentile rows
        ' (1%, 5% to 95%, 99%). Each block added here must match what GetGridRowHeaders and
        ' GetGridInteriorData write, in the same order. Example: a cell location, a SimResult
        ' curve, 2 custom statistics and delimiters give 29 + 2 + 1 + 1 + 3 + 6 = 42 rows.
        If m_CellLocationVisible Then m_NumRows += 1
        If m_MeanConfidenceIntervalVisible Then m_NumRows += 1
        If m_DataCountsVisible Then m_NumRows += 3

        If m_DelimiterValuesVisible Then
            '' Delimiter rows include left X, left P, right X, right p, difference X, and difference P.
            m_NumRows += 6
        End If
    End Sub

    ''' <summary>
    ''' Gets the dimensions of the grid that represents this info panel view's data.
    ''' </summary>
    ''' <param name="p_NumRows">The number of rows in the grid, filled as a return value.</param>
    ''' <param name="p_NumColumns">The number of columns in the grid, filled as a return value.</param>
    Public Overrides Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)
        ' Both values come from the last PrepareForUpdate that included GridStructure; before that
        ' they are 0.
        p_NumRows = m_NumRows
        p_NumColumns = m_NumColumns
    End Sub

    ''' <summary>
    ''' Gets the column headers.
    ''' </summary>
    ''' <param name="p_ColumnHeaders">An array containing the column headers, filled as a return value.</param>
    ''' <param name="p_ColumnColors">An array containing the curve line colors, filled as a return value.</param>
    ''' <param name="p_AssociatedCurves">An array containing the curve indexes, filled as a return value.</param>
    ''' <returns>The number of columns in the array pair.</returns>
    Public Overrides Function GetGridColumnHeaders(ByRef p_ColumnHeaders() As String, ByRef p_ColumnColors() As Integer, ByRef p_AssociatedCurves As Integer()) As Integer
        ' l_Index starts at 0, the default for an Integer local.
        Dim l_Index As Integer
        Dim l_Curve As GraphCurve

        ' With zero columns the upper bound -1 gives empty arrays.
        ReDim p_ColumnHeaders(m_NumColumns - 1)
        ReDim p_ColumnColors(m_NumColumns - 1)
        ReDim p_AssociatedCurves(m_NumColumns - 1)

        For Each l_Curve In m_CurvesToDisplay
            p_ColumnHeaders(l_Index) = l_Curve.Description
            p_ColumnColors(l_Index) = Core.ColorUtil.ColorToCOMRGBInteger(l_Curve.Color)
            ' This is the curve's own Index, not the column number. Curves without a DataSource
            ' have no column, so the two can differ.
            p_AssociatedCurves(l_Index) = l_Curve.Index

            l_Index += 1
        Next

        Return m_NumColumns
    End Function

    ''' <summary>
    ''' Gets the row headers.
    ''' </summary>
    ''' <param name="p_RowHeaders">An array containing the row headers, filled as a return value.</param>
    ''' <returns>The number of rows in the array.</returns>
    Public Overrides Function GetGridRowHeaders(ByRef p_RowHeaders() As String) As Integer
        Dim l_CustomStat As CustomStatistic
        Dim l_CustomStatDescription As String
        Dim l_CharIndex As Integer
        Dim l_I As Integer
        Dim l_First As Boolean
        Dim l_RowIndex As Integer = 0

        ' Rows are written in a fixed order: cell location, summary, confidence interval, data
        ' counts, custom statistics, delimiters, percentiles. This matches GetGridInteriorData,
        ' and the final l_RowIndex equals m_NumRows.
        ReDim p_RowHeaders(m_NumRows - 1)

        If m_CellLocationVisible Then
            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_LabelText_Cell")
            l_RowIndex = l_RowIndex + 1
        End If

        ' A leading '|' goes on the first row of each block: Minimum, Values, the first custom
        ' statistic, LeftX and the first percentile.
        p_RowHeaders(l_RowIndex) = "|" & Graph.GetString("Statistic_Summary_LabelText_Minimum")
        l_RowIndex = l_RowIndex + 1

        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Summary_LabelText_Maximum")
        l_RowIndex = l_RowIndex + 1

        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Summary_LabelText_Mean")
        l_RowIndex = l_RowIndex + 1

        If m_MeanConfidenceIntervalVisible Then
            ' Indented under Mean; a level of 0.9 is shown as 90.
            p_RowHeaders(l_RowIndex) = "  " & Graph.GetString("Statistic_ConfidenceInterval_LabelText", CStr(m_ConfidenceIntervalLevel * 100))
            l_RowIndex = l_RowIndex + 1
        End If

        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Summary_LabelText_Mode")
        l_RowIndex = l_RowIndex + 1

        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Summary_LabelText_Median")
        l_RowIndex = l_RowIndex + 1

        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Summary_LabelText_StdDev")
        l_RowIndex = l_RowIndex + 1

        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Summary_LabelText_Skewness")
        l_RowIndex = l_RowIndex + 1

        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Summary_LabelText_Kurtosis")
        l_RowIndex = l_RowIndex + 1

        If m_DataCountsVisible Then

            '' Add data count rows - valid entries, errors and filtered.
            p_RowHeaders(l_RowIndex) = "|" & Graph.GetString("StandardLegend_LegendText_Values")
            l_RowIndex = l_RowIndex + 1

            p_RowHeaders(l_RowIndex) = Graph.GetString("StandardLegend_LegendText_Errors")
            l_RowIndex = l_RowIndex + 1

            p_RowHeaders(l_RowIndex) = Graph.GetString("StandardLegend_LegendText_Filtered")
            l_RowIndex = l_RowIndex + 1
        End If

        '' Add custom statistics rows.
        l_First = False

        ' l_First stays False until the first custom statistic has been written, so only that row
        ' gets '|'.
        For Each l_CustomStat In m_CustomStatistics
            l_CustomStatDescription = l_CustomStat.GetStatisticDescription(Me.Graph)

            '' Chop off the units in the description.
            l_CharIndex = l_CustomStatDescription.IndexOf("(")

            ' Position 0 is excluded, so a description that starts with "(" is kept whole.
            If l_CharIndex > 0 Then
                l_CustomStatDescription = Trim(l_CustomStatDescription.Substring(0, l_CharIndex))
            End If

            '' Prepend '|' to the first custom statistic.
            If l_First = False Then l_CustomStatDescription = "|" & l_CustomStatDescription

            p_RowHeaders(l_RowIndex) = l_CustomStatDescription
            l_RowIndex = l_RowIndex + 1

            l_First = True
        Next

        If m_DelimiterValuesVisible Then
            '' Delimiter rows include left X, left P, right X, right p, difference X, and difference P.
            p_RowHeaders(l_RowIndex) = "|" & Graph.GetString("Statistic_LabelText_LeftX")

            l_RowIndex = l_RowIndex + 1

            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_LabelText_LeftP")

            l_RowIndex = l_RowIndex + 1

            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_LabelText_RightX")

            l_RowIndex = l_RowIndex + 1

            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_LabelText_RightP")

            l_RowIndex = l_RowIndex + 1

            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_LabelText_DifX")

            l_RowIndex = l_RowIndex + 1

            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_LabelText_DifP")

            l_RowIndex = l_RowIndex + 1
        End If

        '' Add percentile rows.
        If Graph.CumulativeDescendingPercentiles Then
            p_RowHeaders(l_RowIndex) = "|99%"
        Else
            p_RowHeaders(l_RowIndex) = "|1%"
        End If

        l_RowIndex = l_RowIndex + 1

        ' Descending labels run 99%, 95% ... 5%, 1%, and ascending labels run 1%, 5% ... 95%, 99%;
        ' both have 21 rows. The data rows always hold the ascending percentiles 0.01, 0.05 ...
        ' 0.95, 0.99, so a descending label is 100 minus that percentage.
        If Graph.CumulativeDescendingPercentiles Then
            For l_I = 1 To 19
                p_RowHeaders(l_RowIndex) = (100 - 5 * l_I) & "%"
                l_RowIndex = l_RowIndex + 1
            Next
        Else
            For l_I = 1 To 19
                p_RowHeaders(l_RowIndex) = (5 * l_I) & "%"
                l_RowIndex = l_RowIndex + 1
            Next
        End If

        If Graph.CumulativeDescendingPercentiles Then
            p_RowHeaders(l_RowIndex) = "1%"
        Else
            p_RowHeaders(l_RowIndex) = "99%"
        End If

        l_RowIndex = l_RowIndex + 1

        Return m_NumRows
    End Function

    ''' <summary>
    ''' Gets the interior data.
    ''' </summary>
    ''' <param name="p_Values">The array containing the interior data values.</param>
    Public Overrides Sub GetGridInteriorData(ByRef p_Values As String(,))
        '' Ensure interior array is appropriate dimensions.
        ReDim p_Values(m_NumRows - 1, m_NumColumns - 1)

        '' Fill array with data.
        Dim l_Index As Integer
        Dim l_Curve As GraphCurve
        Dim l_I As Integer
        Dim l_CurveIndex As Integer
        Dim l_DistSource As DistributedDataSource

        l_CurveIndex = 0

        ' Each column is filled on its own, and l_Index restarts at 0. Every branch must advance
        ' l_Index by the full size of its block, even when it writes nothing, or the later rows
        ' shift.
        For Each l_Curve In m_CurvesToDisplay
            Dim l_CurrentCurve As GraphCurve
            l_CurrentCurve = l_Curve

            l_Index = 0

            If m_CellLocationVisible Then
                ' The cell location is written even for an invalid source; the remaining rows then
                ' become "N/A".
                p_Values(l_Index, l_CurveIndex) = l_CurrentCurve.CellLocation
                l_Index = l_Index + 1
            End If

            ' CType raises InvalidCastException if a curve's DataSource is not a
            ' DistributedDataSource.
            l_DistSource = CType(l_CurrentCurve.DataSource, DistributedDataSource)

            If l_DistSource.IsValid Then

                p_Values(l_Index, l_CurveIndex) = l_DistSource.Minimum.ValueText(Me.Graph)
                l_Index = l_Index + 1

                p_Values(l_Index, l_CurveIndex) = l_DistSource.Maximum.ValueText(Me.Graph)
                l_Index = l_Index + 1

                p_Values(l_Index, l_CurveIndex) = l_DistSource.Mean.ValueText(Me.Graph)
                l_Index = l_Index + 1

                If m_MeanConfidenceIntervalVisible Then
                    If TypeOf l_DistSource Is SimResultDataSource Then
                        p_Values(l_Index, l_CurveIndex) = CType(l_DistSource, SimResultDataSource).MeanConfInterval(m_ConfidenceIntervalLevel).ValueText(Me.Graph)
                    End If
                    ' The row is passed over for non-SimResult sources so the rows after it keep
                    ' their place; the cell stays Nothing.
                    l_Index = l_Index + 1
                End If

                p_Values(l_Index, l_CurveIndex) = l_DistSource.Mode.ValueText(Me.Graph)
                l_Index = l_Index + 1

                p_Values(l_Index, l_CurveIndex) = l_DistSource.Median.ValueText(Me.Graph)
                l_Index = l_Index + 1

                p_Values(l_Index, l_CurveIndex) = l_DistSource.StdDeviation.ValueText(Me.Graph)
                l_Index = l_Index + 1

                p_Values(l_Index, l_CurveIndex) = l_DistSource.Skewness.ValueText(Me.Graph)
                l_Index = l_Index + 1

                p_Values(l_Index, l_CurveIndex) = l_DistSource.Kurtosis.ValueText(Me.Graph)
                l_Index = l_Index + 1

                If m_DataCountsVisible Then
                    If TypeOf l_DistSource Is SimResultDataSource Then

                        Dim l_SimDataSource As SimResultDataSource
                        l_SimDataSource = CType(l_DistSource, SimResultDataSource)
                        p_Values(l_Index, l_CurveIndex) = CStr(l_SimDataSource.SampleDataCount(DistributedDataSource.SampleDataQueryType.Valid))

                        l_Index = l_Index + 1

                        p_Values(l_Index, l_CurveIndex) = CStr(l_SimDataSource.SampleDataCount(DistributedDataSource.SampleDataQueryType.Errors))

                        l_Index = l_Index + 1

                        p_Values(l_Index, l_CurveIndex) = CStr(l_SimDataSource.SampleDataCount(DistributedDataSource.SampleDataQueryType.Filtered))

                        l_Index = l_Index + 1

                    Else
                        l_Index += 3
                    End If
                End If

                '' Add custom statistics values.
                If m_CustomStatistics.Count > 0 Then

                    Dim l_CustomStat As CustomStatistic
                    Dim l_StatData As StatisticData
                    Dim l_IntCustomStat As Statistic

                    For Each l_IntCustomStat In m_CustomStatistics
                        l_CustomStat = CType(l_IntCustomStat, CustomStatistic)
                        ' A missing value leaves the cell empty but still uses up the row.
                        l_StatData = l_CurrentCurve.CustomStatisticGetData(l_CustomStat.InternalName)

                        If Not l_StatData Is Nothing Then
                            p_Values(l_Index, l_CurveIndex) = l_StatData.ValueText(Graph)
                        End If

                        l_Index += 1

                    Next
                End If

                If m_DelimiterValuesVisible Then
                    ' While the graph reports an error text, the six delimiter rows stay empty.
                    If Me.Graph.ErrorText = "" Then
                        Dim l_Delimiters As DistributionDelimiterCollection
                        l_Delimiters = CType(Me.Graph.Delimiters, DistributionDelimiterCollection)

                        'Left X
                        If Me.Graph.XAxis.ScaleFactor = ScaleFactor.None Then
                            p_Values(l_Index, l_CurveIndex) = l_Delimiters.LeftDelimiter.XValueString
                            l_Index = l_Index + 1
                        Else
                            p_Values(l_Index, l_CurveIndex) = l_DistSource.FormatXScaledValue(Me.Graph, l_Delimiters.LeftDelimiter.XValue, False)
                            l_Index = l_Index + 1
                        End If

                        'Left P
                        p_Values(l_Index, l_CurveIndex) = GetPercentileString(l_Delimiters.LeftDelimiter.PValue(l_CurrentCurve), Me.Graph.CumulativeDescendingPercentiles)

                        l_Index = l_Index + 1

                        'Right X
                        If Me.Graph.XAxis.ScaleFactor = ScaleFactor.None Then
                            p_Values(l_Index, l_CurveIndex) = l_Delimiters.RightDelimiter.XValueString
                            l_Index = l_Index + 1
                        Else
                            p_Values(l_Index, l_CurveIndex) = l_DistSource.FormatXScaledValue(Me.Graph, l_Delimiters.RightDelimiter.XValue, False)
                            l_Index = l_Index + 1
                        End If

                        'Right P
                        p_Values(l_Index, l_CurveIndex) = GetPercentileString(l_Delimiters.RightDelimiter.PValue(l_CurrentCurve), Me.Graph.CumulativeDescendingPercentiles)

                        l_Index = l_Index + 1

                        'Difference X
                        p_Values(l_Index, l_CurveIndex) = l_DistSource.FormatXScaledValue(Me.Graph, l_Delimiters.RightDelimiter.XValue - l_Delimiters.LeftDelimiter.XValue, True)

                        l_Index = l_Index + 1

                        Dim l_Difference As Double
                        ' The difference uses the raw cumulative probabilities. For example, left
                        ' 0.25 and right 0.75 give 0.5, shown as "50.0%" because the % format
                        ' multiplies by 100.
                        l_Difference = l_Delimiters.RightDelimiter.PValue(l_CurrentCurve) - l_Delimiters.LeftDelimiter.PValue(l_CurrentCurve)

                        'Difference P (Formatted)
                        p_Values(l_Index, l_CurveIndex) = l_Difference.ToString("0.0%")

                        l_Index = l_Index + 1
                    Else
                        l_Index = l_Index + 6
                    End If
                End If

                ' The values are 0.01, then 0.05 × 1..19 (0.05 to 0.95), then 0.99: 21 values in
                ' the order the ascending row labels use.
                p_Values(l_Index, l_CurveIndex) = l_DistSource.Percentile(0.01).ValueText(Me.Graph)

                l_Index = l_Index + 1

                For l_I = 1 To 19
                    p_Values(l_Index, l_CurveIndex) = l_DistSource.Percentile(0.05 * l_I).ValueText(Me.Graph)
                    l_Index = l_Index + 1
                Next

                p_Values(l_Index, l_CurveIndex) = l_DistSource.Percentile(0.99).ValueText(Me.Graph)
                l_Index = l_Index + 1
            Else
                ' An invalid source fills every row after the cell location with "N/A".
                Do While l_Index < m_NumRows
                    p_Values(l_Index, l_CurveIndex) = "N/A"
                    l_Index = l_Index + 1
                Loop
            End If

            l_CurveIndex = l_CurveIndex + 1
        Next
    End Sub

    ''' <summary>
    ''' Turns a cumulative probability into a one-decimal percentage. For example, 0.25 gives
    ''' "25.0%", or "75.0%" when the descending transform is applied.
    ''' </summary>
    Private Function GetPercentileString(ByVal p_Percentile As Double, ByVal p_ApplyCumDescendingTransform As Boolean) As String
        If p_ApplyCumDescendingTransform Then
            p_Percentile = 1.0 - p_Percentile
        End If

        Return p_Percentile.ToString("0.0%")
    End Function

    ''' <summary>
    ''' Fills the DataCache.  Only called by the DataCache, and only if the DataCache exists.
    ''' </summary>
    ''' <param name="p_Values">The array containing the data cache values.</param>
    ''' <param name="p_FirstRowIndex">The index of the first cached row.</param>
    ''' <param name="p_CacheSize">The number of cached rows.</param>
    Public Overrides Sub FillDataCache(ByRef p_Values As String(,), ByVal p_FirstRowIndex As Integer, ByVal p_CacheSize As Integer)
        ' Every call throws; this view does not fill a data cache.
        Throw New GraphingException("FillDataCache not supported in this InfoPanelTab type.")
    End Sub

    ''' <summary>
    ''' Gets the enabled state.
    ''' </summary>
    Public Overrides ReadOnly Property GetEnabledState() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Gets the associated curve of the specified grid column.
    ''' </summary>
    ''' <param name="p_ColIndex">The index of the specified column.</param>
    ''' <returns>The curve associated with the column, or Nothing if p_ColIndex is outside of the valid range of columns.</returns>
    Public Overrides Function AssociatedCurve(ByVal p_ColIndex As Integer) As GraphCurve
        ' Before the first GridStructure update the array is empty, so every index returns
        ' Nothing.
        If p_ColIndex < 0 Or p_ColIndex > m_CurvesToDisplay.Length - 1 Then
            Return Nothing
        Else
            Return m_CurvesToDisplay(p_ColIndex)
        End If
    End Function

End Class
