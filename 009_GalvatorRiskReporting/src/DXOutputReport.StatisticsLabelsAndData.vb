' Fills fixed-layout DevExpress report tables with distribution statistics for simulated results.
' The label methods write a caption, column headers, the names of nine statistics in a fixed order
' (Minimum, Maximum, Mean, StdDeviation, Variance, Skewness, Kurtosis, Median, Mode) and
' percentile labels into column 0. The data methods write the matching numbers for one
' SimulatedResult into column 1, or for its theoretical distribution where one can be built.
' Numbers come from the result's Statistics object or from PtoX, which turns a cumulative
' probability into an x value, and are formatted through the result's NumberFormatter. A label
' method and a data method used on the same table must agree on these row indices, and the table
' must already have every row they address.
Option Strict Off

Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.UI
Imports dxuie = DevExpress.Utils.Drawing.ObjectInfoArgs
Imports dxs = DevExpress.Utils
Imports dxp = DevExpress.XtraPrinting
Imports pal_main = Galvator.Risk.Main
Imports pal_mainui = Galvator.Risk.MainUI
Imports pal_sched = Galvator.Risk.Schedule
Imports pal_core = Galvator.DT.Core
Imports pal_sim = Galvator.DT.Simulation
Imports pal_reporting = Galvator.DT.Reporting
Imports pal_graphing = Galvator.DT.Graphing
Imports pal_native = Galvator.DT.Native
Imports pal_risk_reporting = Galvator.Risk.Reporting


Partial Public Class DXOutputReport
    Inherits DT.Reporting.DXReportObject

#Region "- Constants & Enums -"
    ' ReDim Numcurves = 1 To 10 = Number of curves (1 to 10) from the throughput and tornado to use on simulation output and distribution tab.
#End Region ' "Constants & Enums"

#Region "- Declarations - "

    ''' <summary>
    ''' Labels the theoretical-versus-simulation statistics table, which has three header columns.
    ''' Statistic names go in rows 2 to 10, and one percentile label per entry of
    ''' m_ReportPercentiles goes in rows from 11 on. With three report percentiles, for example, the
    ''' labels land in rows 11, 12 and 13, so the table needs at least 14 rows.
    ''' </summary>
    Friend Sub StatisticsLabelsTheoretical(ByRef p_TableStatistics As TableStatistics,
                                           ByRef p_OutputResults As List(Of pal_main.SimulatedResultReference))

        With p_TableStatistics
            ' Captions and headers come from resource strings looked up by key. None of these keys
            ' take substitution arguments, so all three arguments are Nothing.
            CType(.Rows(0).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableTheoreticalAndSummaryInputStatistics_TableCaption", Nothing, Nothing, Nothing)
            CType(.Rows(1).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableTheoreticalAndSummaryInputStatistics_ColumnHeader_Statistic", Nothing, Nothing, Nothing)
            CType(.Rows(1).Cells(1), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableTheoreticalAndSummaryInputStatistics_ColumnHeader_TheoreticalValue", Nothing, Nothing, Nothing)
            CType(.Rows(1).Cells(2), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableTheoreticalAndSummaryInputStatistics_ColumnHeader_SimulationValue", Nothing, Nothing, Nothing)
            ' The statistic order in rows 2 to 10 must match the rows that StatisticsData and the
            ' compact data methods fill in column 1.
            CType(.Rows(2).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Minimum, False)
            CType(.Rows(3).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Maximum, False)
            CType(.Rows(4).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Mean, False)
            CType(.Rows(5).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.StdDeviation, False)
            CType(.Rows(6).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Variance, False)
            CType(.Rows(7).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Skewness, False)
            CType(.Rows(8).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Kurtosis, False)
            CType(.Rows(9).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Median, False)
            CType(.Rows(10).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Mode, False)

            ' Each label is written from the probability itself, together with the user's
            ' cumulative-descending preference, so the label follows that preference.
            For i As Integer = 0 To m_ReportPercentiles.Count - 1 Step 1
                PutPercentileValueInCell(.Rows(11 + i).Cells(0), m_ReportPercentiles(i), Context.Preferences.CumulativeDescendingPercentiles)
            Next
        End With

    End Sub

    ''' <summary>
    ''' Labels an overlay table that is shared by inputs and outputs. Because of the extra
    ''' row-header row at index 2, everything here sits one row lower than in the other label
    ''' methods: statistics in rows 3 to 11 and percentiles from row 12. The percentiles come from
    ''' the caller's list rather than m_ReportPercentiles, so one report can label tables with
    ''' different percentile sets.
    ''' </summary>
    Friend Sub StatisticsLabelsOverlayOutputs(ByRef p_TableStatistics As TableStatistics,
                                              ByRef p_OutputResults As List(Of pal_main.SimulatedResultReference),
                                              p_ReportPercentiles As List(Of Double),
                                              p_SimulationIndex As Integer,
                                              Optional ByVal p_ForOutput As Boolean = True)

        With p_TableStatistics
            ' Only the caption depends on p_ForOutput; every other label is the same for inputs
            ' and outputs.
            If p_ForOutput Then
                CType(.Rows(0).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSummaryStatisticsOverlayInputsOutputs_TableCaption_Outputs", Nothing, Nothing, Nothing)
            Else
                CType(.Rows(0).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSummaryStatisticsOverlayInputsOutputs_TableCaption_Inputs", Nothing, Nothing, Nothing)
            End If

            CType(.Rows(1).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSummaryStatisticsOverlayInputsOutputs_ColumnHeader_Statistic", Nothing, Nothing, Nothing)
            ' This row-header row is what pushes every statistic row down by one compared with
            ' StatisticsLabelsTheoretical.
            CType(.Rows(2).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSummaryStatisticsOverlayInputsOutputs_RowHeader_Cell", Nothing, Nothing, Nothing)
            CType(.Rows(3).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Minimum, False)
            CType(.Rows(4).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Maximum, False)
            CType(.Rows(5).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Mean, False)
            CType(.Rows(6).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.StdDeviation, False)
            CType(.Rows(7).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Variance, False)
            CType(.Rows(8).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Skewness, False)
            CType(.Rows(9).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Kurtosis, False)
            CType(.Rows(10).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Median, False)
            CType(.Rows(11).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Mode, False)

            ' Percentile rows start at 12 here, so a list of n percentiles needs the table to
            ' reach row 11 + n.
            For i As Integer = 0 To p_ReportPercentiles.Count - 1 Step 1
                PutPercentileValueInCell(.Rows(i + 12).Cells(0), p_ReportPercentiles(i), Context.Preferences.CumulativeDescendingPercentiles)
            Next
        End With

    End Sub

    ''' <summary>
    ''' Labels the table that overlays several simulations of one output. Its layout matches
    ''' StatisticsLabelsTheoretical: statistics in rows 2 to 10 and percentiles from row 11, taken
    ''' from the caller's list.
    ''' </summary>
    Friend Sub StatisticsLabelsOverlaySimulations(ByRef p_TableStatistics As TableStatistics,
                                                  p_OutputName As String,
                                                  p_NumberOfSimulations As Integer,
                                                  p_ReportPercentiles As List(Of Double))

        With p_TableStatistics
            ' The output name is passed as the first substitution argument of the caption resource
            ' string, so the caption names the output being compared.
            CType(.Rows(0).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSummaryStatisticsOverlaySimulations_TableCaption", p_OutputName, Nothing, Nothing)
            CType(.Rows(1).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSummaryStatisticsOverlaySimulations_ColumnHeader_Statistic", Nothing, Nothing, Nothing)
            CType(.Rows(2).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Minimum, False)
            CType(.Rows(3).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Maximum, False)
            CType(.Rows(4).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Mean, False)
            CType(.Rows(5).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.StdDeviation, False)
            CType(.Rows(6).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Variance, False)
            CType(.Rows(7).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Skewness, False)
            CType(.Rows(8).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Kurtosis, False)
            CType(.Rows(9).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Median, False)
            CType(.Rows(10).Cells(0), XRFieldEmbeddableControl).Text = pal_main.EnumText.DistributionStatistic(Context, pal_core.DistributionStatistic.Mode, False)

            ' With p_ReportPercentiles holding 0.05 and 0.95, for example, the labels go to rows
            ' 11 and 12.
            For i As Integer = 0 To p_ReportPercentiles.Count - 1 Step 1
                PutPercentileValueInCell(.Rows(i + 11).Cells(0), p_ReportPercentiles(i), Context.Preferences.CumulativeDescendingPercentiles)
            Next
        End With

    End Sub

    ''' <summary>
    ''' Writes one simulated result's numbers into a statistics table. Moment statistics go in
    ''' column 1, rows 2 to 10. The x value for each report percentile goes in column 3, from row 2
    ''' down. Rows 11 to 14 of column 1 get a summary of the first and last report percentiles:
    ''' value, label, value, label.
    ''' </summary>
    Friend Sub StatisticsData(ByRef p_TableStatistics As TableStatistics,
                              p_OutputResult As pal_main.SimulatedResult)

        ' m_ReportPercentiles must hold at least one probability, because index 0 and the last
        ' index of both arrays are read below.
        Dim percentiles() As Double = m_ReportPercentiles.ToArray

        ' PtoX returns one x value per probability, in the same order, so values(k) belongs to
        ' percentiles(k).
        Dim values() As Double = p_OutputResult.PtoX(percentiles)

        Dim ss As pal_native.Statistics = p_OutputResult.Statistics
        Dim nf As pal_core.DistributionNumberFormatter = p_OutputResult.NumberFormatter

        ' Despite their names, dMaxPercentile holds the x value at the last probability, and
        ' dMaxPerVal holds that probability. For the list 0.05, 0.5, 0.95 this gives dMin = x at
        ' 0.05, dMinPercentile = 0.05, dMaxPercentile = x at 0.95 and dMaxPerVal = 0.95.
        Dim dMin As Double = values(0)
        Dim dMinPercentile As Double = percentiles(0)
        Dim dMaxPercentile As Double = values(values.Count - 1)
        Dim dMaxPerVal As Double = percentiles(percentiles.Count - 1)

        ' Row rowIx holds the value for percentile index rowIx - 2. Three percentiles therefore
        ' fill rows 2, 3 and 4 of column 3.
        For rowIx As Integer = 2 To values.Count + 1
            PutValuesInTableCell(p_TableStatistics.Rows(rowIx).Cells(3), values(rowIx - 2), pal_core.DistributionStatistic.Percentile, nf, "", "")
        Next

        With p_TableStatistics
            ' Table body
            PutValuesInTableCell(.Rows(2).Cells(1), ss.Minimum, pal_core.DistributionStatistic.Minimum, nf, "", "")
            PutValuesInTableCell(.Rows(3).Cells(1), ss.Maximum, pal_core.DistributionStatistic.Maximum, nf, "", "")
            PutValuesInTableCell(.Rows(4).Cells(1), ss.Mean, pal_core.DistributionStatistic.Mean, nf, "", "")
            PutValuesInTableCell(.Rows(5).Cells(1), ss.StandardDeviation, pal_core.DistributionStatistic.StdDeviation, nf, "", "")
            PutValuesInTableCell(.Rows(6).Cells(1), ss.Variance, pal_core.DistributionStatistic.Variance, nf, "", "")
            PutValuesInTableCell(.Rows(7).Cells(1), ss.Skewness, pal_core.DistributionStatistic.Skewness, nf, "", "")
            PutValuesInTableCell(.Rows(8).Cells(1), ss.Kurtosis, pal_core.DistributionStatistic.Kurtosis, nf, "", "")
            ' The median is taken from PtoX at probability 0.5 rather than from the Statistics
            ' object.
            PutValuesInTableCell(.Rows(9).Cells(1), p_OutputResult.PtoX(0.5), pal_core.DistributionStatistic.Median, nf, "", "")
            PutValuesInTableCell(.Rows(10).Cells(1), ss.Mode, pal_core.DistributionStatistic.Mode, nf, "", "")

            ' Rows 11 and 13 hold the x values at the first and last report percentile, and rows
            ' 12 and 14 below hold their probability labels. With a single report percentile, both
            ' pairs show the same point.
            PutValuesInTableCell(.Rows(11).Cells(1), dMin, pal_core.DistributionStatistic.Percentile, nf, "", "")
            PutValuesInTableCell(.Rows(13).Cells(1), dMaxPercentile, pal_core.DistributionStatistic.Percentile, nf, "", "")

            ' These values are specified on the report and are displayed
            ' accordingly.. the values in the table have the % within the name

            PutPercentileValueInCell(.Rows(12).Cells(1), dMinPercentile, Context.Preferences.CumulativeDescendingPercentiles)
            PutPercentileValueInCell(.Rows(14).Cells(1), dMaxPerVal, Context.Preferences.CumulativeDescendingPercentiles)
        End With

    End Sub

    ''' <summary>
    ''' Fills the compact statistics table for a simulated result. Rows 2 to 10 use the same sources
    ''' as StatisticsData. Rows 11 to 14 describe the two distribution-graph delimiters from the
    ''' graphing preferences instead of the report percentiles, so the table matches the delimiters
    ''' drawn on the graph.
    ''' </summary>
    Friend Sub StatisticsDataCompact(ByRef p_TableStatistics As TableStatisticsCompact,
                                     p_OutputResult As pal_main.SimulatedResult)

        Dim ss As pal_native.Statistics = p_OutputResult.Statistics
        Dim nf As pal_core.DistributionNumberFormatter = p_OutputResult.NumberFormatter

        ' The delimiters are cumulative probabilities, for example 0.05 and 0.95. PtoX turns each
        ' one into the x value shown in rows 11 and 13, and the probabilities themselves become
        ' the labels in rows 12 and 14.
        Dim dLeftDelimiter As Double = Context.Preferences.Graphing.DistLeftDelimiter
        Dim dRightDelimiter As Double = Context.Preferences.Graphing.DistRightDelimiter
        Dim dLeftDelimiterXVal As Double = p_OutputResult.PtoX(dLeftDelimiter)
        Dim dRightDelimiterXVal As Double = p_OutputResult.PtoX(dRightDelimiter)

        With p_TableStatistics
            ' Table body
            PutValuesInTableCell(.Rows(2).Cells(1), ss.Minimum, pal_core.DistributionStatistic.Minimum, nf, "", "")
            PutValuesInTableCell(.Rows(3).Cells(1), ss.Maximum, pal_core.DistributionStatistic.Maximum, nf, "", "")
            PutValuesInTableCell(.Rows(4).Cells(1), ss.Mean, pal_core.DistributionStatistic.Mean, nf, "", "")
            PutValuesInTableCell(.Rows(5).Cells(1), ss.StandardDeviation, pal_core.DistributionStatistic.StdDeviation, nf, "", "")
            PutValuesInTableCell(.Rows(6).Cells(1), ss.Variance, pal_core.DistributionStatistic.Variance, nf, "", "")
            PutValuesInTableCell(.Rows(7).Cells(1), ss.Skewness, pal_core.DistributionStatistic.Skewness, nf, "", "")
            PutValuesInTableCell(.Rows(8).Cells(1), ss.Kurtosis, pal_core.DistributionStatistic.Kurtosis, nf, "", "")
            PutValuesInTableCell(.Rows(9).Cells(1), p_OutputResult.PtoX(0.5), pal_core.DistributionStatistic.Median, nf, "", "")
            PutValuesInTableCell(.Rows(10).Cells(1), ss.Mode, pal_core.DistributionStatistic.Mode, nf, "", "")

            PutValuesInTableCell(.Rows(11).Cells(1), dLeftDelimiterXVal, pal_core.DistributionStatistic.Percentile, nf, "", "")
            PutValuesInTableCell(.Rows(13).Cells(1), dRightDelimiterXVal, pal_core.DistributionStatistic.Percentile, nf, "", "")

            ' These values are specified on the report and are displayed
            ' accordingly.. the values in the table have the % within the name

            PutPercentileValueInCell(.Rows(12).Cells(1), dLeftDelimiter, Context.Preferences.CumulativeDescendingPercentiles)
            PutPercentileValueInCell(.Rows(14).Cells(1), dRightDelimiter, Context.Preferences.CumulativeDescendingPercentiles)
        End With

    End Sub

    ''' <summary>
    ''' Fills the compact table for an input with the statistics of the theoretical distribution
    ''' behind it, not of its samples. If no distribution can be obtained from the input's formula,
    ''' column 1 is filled with the common NA text instead.
    ''' </summary>
    Friend Sub StatisticsTheoreticalDataCompact(ByRef p_TableStatistics As TableStatisticsCompact,
                                                p_InputResult As pal_main.SimulatedResult)

        Dim percentiles() As Double = m_ReportPercentiles.ToArray
        Dim values() As Double = p_InputResult.PtoX(percentiles)

        Dim ss As pal_native.Statistics = p_InputResult.Statistics
        Dim nf As pal_core.DistributionNumberFormatter = p_InputResult.NumberFormatter
        Dim theoreticalDist As pal_core.Distribution
        Dim fs As pal_core.FitLib.Statistic

        ' The distribution is rebuilt from the input's PDF formula string. When
        ' GetInputTheoreticalDistribution returns Nothing, the NA branch below is taken.
        theoreticalDist = GetInputTheoreticalDistribution(p_InputResult.PDFFormula(False))

        ' Only the probabilities dMinPercentile and dMaxPerVal are used in the theoretical branch.
        ' They are evaluated against the theoretical distribution, not the simulated values.
        ' m_ReportPercentiles must still be non-empty, because index 0 is read.
        Dim dMin As Double = values(0)
        Dim dMinPercentile As Double = percentiles(0)
        Dim dMaxPercentile As Double = values(values.Count - 1)
        Dim dMaxPerVal As Double = percentiles(percentiles.Count - 1)

        ' In this branch every value in column 1 comes from theoreticalDist.
        If theoreticalDist IsNot Nothing Then

            With p_TableStatistics
                ' Table body
                fs = theoreticalDist.Minimum
                ' Each FitLib statistic is reduced to its StdValue before formatting. The result's
                ' own NumberFormatter is used, so theoretical and simulated values are shown in
                ' the same style.
                PutValuesInTableCell(.Rows(2).Cells(1), fs.StdValue, pal_core.DistributionStatistic.Minimum, nf, "", "")

                fs = theoreticalDist.Maximum
                PutValuesInTableCell(.Rows(3).Cells(1), fs.StdValue, pal_core.DistributionStatistic.Maximum, nf, "", "")

                fs = theoreticalDist.Mean
                PutValuesInTableCell(.Rows(4).Cells(1), fs.StdValue, pal_core.DistributionStatistic.Mean, nf, "", "")

                fs = theoreticalDist.StdDeviation
                PutValuesInTableCell(.Rows(5).Cells(1), fs.StdValue, pal_core.DistributionStatistic.StdDeviation, nf, "", "")

                fs = theoreticalDist.Variance
                PutValuesInTableCell(.Rows(6).Cells(1), fs.StdValue, pal_core.DistributionStatistic.Variance, nf, "", "")

                fs = theoreticalDist.Skewness
                PutValuesInTableCell(.Rows(7).Cells(1), fs.StdValue, pal_core.DistributionStatistic.Skewness, nf, "", "")

                fs = theoreticalDist.Kurtosis
                PutValuesInTableCell(.Rows(8).Cells(1), fs.StdValue, pal_core.DistributionStatistic.Kurtosis, nf, "", "")

                ' As on the simulated side, the median is the x value at probability 0.5, here
                ' from the theoretical distribution's PToX.
                PutValuesInTableCell(.Rows(9).Cells(1), theoreticalDist.PToX(0.5), pal_core.DistributionStatistic.Median, nf, "", "")

                fs = theoreticalDist.Mode
                PutValuesInTableCell(.Rows(10).Cells(1), fs.StdValue, pal_core.DistributionStatistic.Mode, nf, "", "")

                ' For the list 0.05, 0.5, 0.95, row 11 gets the theoretical x value at 0.05 and
                ' row 13 the x value at 0.95.
                PutValuesInTableCell(.Rows(11).Cells(1), theoreticalDist.PToX(dMinPercentile), pal_core.DistributionStatistic.Percentile, nf, "", "")
                PutValuesInTableCell(.Rows(13).Cells(1), theoreticalDist.PToX(dMaxPerVal), pal_core.DistributionStatistic.Percentile, nf, "", "")

                PutPercentileValueInCell(.Rows(12).Cells(1), dMinPercentile, Context.Preferences.CumulativeDescendingPercentiles)
                PutPercentileValueInCell(.Rows(14).Cells(1), dMaxPerVal, Context.Preferences.CumulativeDescendingPercentiles)

            End With

        Else

            With p_TableStatistics

                ' Every data row from 2 to 14, including the label rows 12 and 14, first gets NA.
                ' The next two lines then overwrite the label rows.
                For ixRow As Integer = 2 To 14
                    CType(.Rows(ixRow).Cells(1), XRFieldEmbeddableControl).Text = Context.CommonString(pal_core.CommonString.NA, Nothing, Nothing, Nothing)
                Next

                ' The label rows get fixed probabilities, 0.05 and 0.95, with the descending flag
                ' passed as False. In this branch they do not depend on the report percentiles or
                ' on the user preference.
                PutPercentileValueInCell(.Rows(12).Cells(1), 0.05, False)
                PutPercentileValueInCell(.Rows(14).Cells(1), 0.95, False)

            End With

        End If

    End Sub

    ''' <summary>
    ''' Writes the x value for each of the caller's percentiles into column 1 of a compact
    ''' percentile table, one row per percentile starting at row 2.
    ''' </summary>
    Friend Sub PercentileDataCompact(ByRef p_TableStatistics As TablePercentilesCompact,
                                     p_OutputResult As pal_main.SimulatedResult,
                                     p_ReportPercentiles As List(Of Double))

        Dim percentiles() As Double = New Double(p_ReportPercentiles.Count) {}
        percentiles = p_ReportPercentiles.ToArray

        ' values is computed here from the probabilities exactly as supplied, in list order, so
        ' values(k) is the x value for p_ReportPercentiles(k).
        Dim values() As Double = p_OutputResult.PtoX(percentiles)

        Dim nf As pal_core.DistributionNumberFormatter = p_OutputResult.NumberFormatter

        For i As Integer = 0 To p_ReportPercentiles.Count - 1
            If Not Context.Preferences.CumulativeDescendingPercentiles Then
                percentiles(i) = p_ReportPercentiles(i)
            Else
                percentiles(i) = 1.0 - p_ReportPercentiles(i)
            End If
        Next

        ' Row rowIx takes values(rowIx - 2). A list of four percentiles therefore fills rows 2 to
        ' 5, and the table must have at least Count + 2 rows.
        For rowIx As Integer = 2 To p_ReportPercentiles.Count + 1
            PutValuesInTableCell(p_TableStatistics.Rows(rowIx).Cells(1), values(rowIx - 2), pal_core.DistributionStatistic.Percentile, nf, "", "")
        Next

    End Sub

#End Region  'Non-Events

End Class
