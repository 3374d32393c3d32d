' Fills report tables that were built elsewhere with scenario, statistics and sensitivity content
' for an output report. The scenario routine walks the coefficients of one scenario, writes a
' ranked row for each qualifying input, and embeds a scatter picture sized to the row's fifth
' cell. The statistics routines write descriptive statistics and percentile values into fixed rows
' of a statistics table, either as a theoretical column beside a simulated one or as one overlay
' column per output or simulation. Every numeric cell goes through PutValuesInTableCell with the
' result's NumberFormatter, and the row numbers each routine writes to must match the layout of
' the table it is handed. The sensitivity routines return an entry count and write captions and
' column headers chosen by calculation method, drawing on ReportSetup, m_SimulationResults,
' m_StringServer and Context.
Option Strict Off
Option Explicit On

Imports DevExpress.XtraReports.UI
Imports Galvator.DT.Core
Imports Galvator.Risk.Main
Imports Galvator.DT.Simulation.OutputSimResults

Partial Public Class DXOutputReport
    Inherits Galvator.DT.Reporting.DXReportObject


#Region "Data into tables"


    ''' <summary>
    ''' Fills one scenario's table by reading the scenario coefficient for each input index from 0
    ''' to p_NumberOfInputs - 1. For each non-null coefficient in a supported display mode it writes
    ''' rank, cell address, name, formula and a scatter picture into the next data row. Rows are
    ''' filled consecutively, so inputs without a coefficient leave no gap. The table needs at least
    ''' as many data rows as qualifying inputs, and cells 0 to 3 must be XRFieldEmbeddableControl,
    ''' otherwise TryCast gives Nothing and the Text assignment throws.
    ''' </summary>
    Friend Sub ScenarioDataScatter(ByRef p_TableScenariosMultiple As TableScenariosMultiple, _
    ByVal p_OutputResult As Main.SimulatedResult, _
    ByVal p_Index As Integer, _
    ByVal p_SimulationResults As Main.SimulationResults, _
    ByVal p_NumberOfInputs As Integer)
        'BAS 8.4.16.0 - Scenario table uses (by default) a "-" instead of "not applicable"

        Dim scenarioInputUsingToStringBonus As String

        Dim scenarioInputNumber As Integer
        Dim correlationThreshold As Double
        Dim numberFormatter As DistributionNumberFormatter
        Dim scatterHeight As Single
        Dim scatterWidth As Single
        Dim links As New Collections.Generic.Dictionary(Of Integer, Integer)

        Dim offset As Integer

        Dim numberScenarioInputs As Integer = p_NumberOfInputs
        Dim displayMode As ScenarioDisplayMode
        Dim scenarioResults As Galvator.DT.Simulation.OutputSimResults.ScenarioResults
        Dim coeffs As Galvator.DT.Simulation.OutputSimResults.ScenarioResults.ScenarioCoeffs
        Dim currentGraphCtrl As XRPictureBox
        Dim currentScenario As ScenarioDefinition
        Dim inputSimResult As Main.SimulatedResult


        scenarioInputNumber = 0

        ' The formatter comes from the output, yet it is also applied below to the subset medians
        ' of each input.
        numberFormatter = p_OutputResult.NumberFormatter

        ' Data rows start after two header rows when the table has a header, so the n-th
        ' qualifying input lands in row n - 1 + offset; the third input goes to row 4 with a
        ' header and to row 2 without one.
        offset = CInt(IIf(p_TableScenariosMultiple.HasHeader, 2, 0))


        ' Inputs whose absolute significance reaches this value are ranked and given a value text;
        ' weaker ones get "-" and "N/A". For example -0.62 qualifies because 0.62 >= 0.5, while
        ' 0.31 does not.
        correlationThreshold = 0.5

        scatterHeight = 50
        scatterWidth = 100
        currentGraphCtrl = New XRPictureBox()

        ' The scatter size is read from the fifth cell of the first data row, so every picture is
        ' drawn to fit the cell it is placed in; this replaces the 50 by 100 values set above.
        scatterHeight = p_TableScenariosMultiple.Rows(0 + offset).Cells(4).HeightF
        scatterWidth = p_TableScenariosMultiple.Rows(0 + offset).Cells(4).WidthF

        displayMode = Me.ReportSetup.ScenariosAnalysisSetting.DisplayMode
        ' p_Index selects the scenario from the report setup; its percentile flag and its lower
        ' and upper bounds decide which scenario results the output returns.
        currentScenario = Me.ReportSetup.ScenariosAnalysisSetting.Scenarios(p_Index)
        scenarioResults = p_OutputResult.GetScenarioResults( _
        currentScenario.IsPercentile, currentScenario.LowerBound, currentScenario.UpperBound)

        ' Coeffs is indexed by j directly, so it must hold at least p_NumberOfInputs entries.
        For j As Integer = 0 To (numberScenarioInputs - 1)

            coeffs = scenarioResults.Coeffs(j)
            scenarioInputUsingToStringBonus = Nothing
            ' The counter advances only inside this branch, so both the "#n" rank and the row
            ' index count qualifying inputs, not raw input positions.
            If Not coeffs Is Nothing AndAlso (displayMode = ScenarioDisplayMode.ActualValues OrElse _
                displayMode = ScenarioDisplayMode.PercentileValues OrElse _
                displayMode = ScenarioDisplayMode.InputSignificance) Then
                scenarioInputNumber = scenarioInputNumber + 1

                ' The coefficient carries its own input index, which together with the output's
                ' simulation index locates the input's simulated result used for address, name,
                ' formula and scatter.
                inputSimResult = p_SimulationResults.SimulatedInputResult( _
                scenarioResults.Coeffs(j).InputIndex, p_OutputResult.SimulationIndex)

                ' Only strong inputs show "#" plus the running count; a weak input still takes a
                ' row and a number, so visible ranks can skip, for example "#1", "-", "#3".
                If Math.Abs(coeffs.Significance) >= correlationThreshold Then
                    TryCast(p_TableScenariosMultiple.Rows(scenarioInputNumber - 1 + offset).Cells(0), XRFieldEmbeddableControl).Text = "#" & scenarioInputNumber.ToString
                Else
                    TryCast(p_TableScenariosMultiple.Rows(scenarioInputNumber - 1 + offset).Cells(0), XRFieldEmbeddableControl).Text = "-"
                End If


                ' The address is qualified by worksheet so inputs on different sheets stay
                ' distinguishable.
                TryCast(p_TableScenariosMultiple.Rows(scenarioInputNumber - 1 + offset).Cells(1), XRFieldEmbeddableControl).Text = inputSimResult.ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.Worksheet)
                TryCast(p_TableScenariosMultiple.Rows(scenarioInputNumber - 1 + offset).Cells(2), XRFieldEmbeddableControl).Text = inputSimResult.Name(True)
                TryCast(p_TableScenariosMultiple.Rows(scenarioInputNumber - 1 + offset).Cells(3), XRFieldEmbeddableControl).Text = inputSimResult.FormulaLocal

                ' Significance mode shows the coefficient itself, actual-values mode the input's
                ' subset median and percentile mode the subset median percentile, the last two
                ' formatted as a mean statistic. This text is passed to the scatter builder rather
                ' than written into a cell here.
                If Math.Abs(coeffs.Significance) >= correlationThreshold Then
                    Select Case displayMode
                        Case ScenarioDisplayMode.InputSignificance
                            Dim xSigTemp As Double = coeffs.Significance
                            ' "N4" gives four decimals with group separators under the current
                            ' culture, so -0.5 shows as -0.5000.
                            scenarioInputUsingToStringBonus = xSigTemp.ToString("N4")
                        Case ScenarioDisplayMode.ActualValues
                            scenarioInputUsingToStringBonus = numberFormatter.FormatStatistic(coeffs.SubsetMedian, DistributionStatistic.Mean, True)
                        Case ScenarioDisplayMode.PercentileValues
                            scenarioInputUsingToStringBonus = numberFormatter.FormatStatistic(coeffs.SubsetMedianPercentile, DistributionStatistic.Mean, True)
                        ' The enclosing condition admits only the three modes handled above.
                        Case Else 'NOTREACHED
                            scenarioInputUsingToStringBonus = "N/A"
                    End Select
                Else
                    scenarioInputUsingToStringBonus = "N/A"
                End If


                ' All three modes build the scatter with identical arguments; the mode only
                ' changes the value text passed along.
                If displayMode = ScenarioDisplayMode.InputSignificance Then
                    currentGraphCtrl = GetScatterForOutputInput(p_OutputResult, inputSimResult, scatterHeight, scatterWidth, scenarioInputUsingToStringBonus, currentScenario)
                ElseIf displayMode = ScenarioDisplayMode.ActualValues Then
                    currentGraphCtrl = GetScatterForOutputInput(p_OutputResult, inputSimResult, scatterHeight, scatterWidth, scenarioInputUsingToStringBonus, currentScenario)

                ElseIf displayMode = ScenarioDisplayMode.PercentileValues Then
                    currentGraphCtrl = GetScatterForOutputInput(p_OutputResult, inputSimResult, scatterHeight, scatterWidth, scenarioInputUsingToStringBonus, currentScenario)
                End If

                ' Maps the input position j to its row number; each j is visited once, so Add
                ' never meets a duplicate key.
                links.Add(j, scenarioInputNumber)

                ' The picture is appended to the cell's existing controls rather than replacing
                ' them, so filling the same table twice stacks pictures.
                p_TableScenariosMultiple.Rows(scenarioInputNumber - 1 + offset).Cells(4).Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {currentGraphCtrl})

            End If

            ' The header cell over the scatter column gets the mode caption and the scenario
            ' description on a second line. It is rewritten with the same text on every pass, and
            ' a call with zero inputs leaves it untouched.
            If p_TableScenariosMultiple.HasHeader Then
                TryCast(p_TableScenariosMultiple.Rows(1).Cells(4), XRFieldEmbeddableControl).Text = _
                    ScenarioInputUsingToString(displayMode) & Environment.NewLine & _
                    currentScenario.Description(Context, 0, False)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Maps a display mode to its localized column-header caption; any other value yields the
    ''' literal "UNKNOWN".
    ''' </summary>
    Private Function ScenarioInputUsingToString(ByVal p_ScenariosDisplayInputsUsing As Main.ScenarioDisplayMode) As String
        Select Case p_ScenariosDisplayInputsUsing
            Case Main.ScenarioDisplayMode.ActualValues
                Return m_StringServer.ResourceString("TableScenarios_ColumnHeader_ScenarioInputUsing_ActualValues", Nothing, Nothing, Nothing)
            Case Main.ScenarioDisplayMode.PercentileValues
                Return m_StringServer.ResourceString("TableScenarios_ColumnHeader_ScenarioInputUsing_PercentileValues", Nothing, Nothing, Nothing)
            Case Main.ScenarioDisplayMode.InputSignificance
                Return m_StringServer.ResourceString("TableScenarios_ColumnHeader_ScenarioInputUsing_InputSignificance", Nothing, Nothing, Nothing)
            Case Else
                Return "UNKNOWN"
        End Select
    End Function


    ''' <summary>
    ''' Returns how many sensitivity entries the chosen calculation method produces for the output.
    ''' Regression-based methods count stepwise regression coefficients, correlation counts
    ''' correlation results, and change in output counts conditional sensitivity results. A method
    ''' not listed falls through and returns 0, the Integer default.
    ''' </summary>
    Friend Function SensitivityDataMultipleNumberOfInputs(ByVal p_OutputResult As Main.SimulatedResult, ByVal p_SensitivitySettings As Main.SensitivitySettings) As Integer
        Dim links As New Collections.Generic.Dictionary(Of Integer, Integer)
        Dim sensitivityInputNumber As Integer
        Dim correlations As IEnumerable(Of Galvator.DT.Simulation.OutputSimResults.CorrelationResult)
        Dim regressionResults As Galvator.DT.Simulation.OutputSimResults.StepwiseRegressionResults
        Dim conditionalSensResults As IEnumerable(Of Galvator.DT.Simulation.OutputSimResults.ConditionalSensitivityResults)
        Select Case p_SensitivitySettings.CalculationMethod

            Case SensitivityTornadoFormat.RegressionCoefficients, SensitivityTornadoFormat.RegressionMappedValues
                ' Regression coefficients and mapped values share this path and order by
                ' stdBCoeff, while contribution to variance orders by sssrFraction; only the
                ' coefficient count is used here.
                regressionResults = p_OutputResult.GetStepwiseRegressionResults(Galvator.DT.Simulation.OutputSimResults.StepwiseRegressionResults.OrderMethod.stdBCoeff)
                sensitivityInputNumber = regressionResults.Coeffs.Count

            Case SensitivityTornadoFormat.ContributionToVariance
                regressionResults = p_OutputResult.GetStepwiseRegressionResults(Galvator.DT.Simulation.OutputSimResults.StepwiseRegressionResults.OrderMethod.sssrFraction)
                sensitivityInputNumber = regressionResults.Coeffs.Count

            Case SensitivityTornadoFormat.CorrelationCoefficients

                ' Count on an IEnumerable enumerates the whole sequence to get the number.
                correlations = p_OutputResult.GetCorrelationResults()
                sensitivityInputNumber = correlations.Count

            Case SensitivityTornadoFormat.ChangeInOutputStatistic

                ' The division count, statistic, percentile and maximum tornado bar count from the
                ' settings are all passed in, so the returned count depends on those settings.
                conditionalSensResults = p_OutputResult.GetConditionalSensitivityResults( _
                p_SensitivitySettings.NumDivisions, p_SensitivitySettings.Statistic, _
                p_SensitivitySettings.Percentile, _
                p_SensitivitySettings.GraphMaxTornadoBars)
                sensitivityInputNumber = conditionalSensResults.Count

        End Select

        Return sensitivityInputNumber
    End Function

    ''' <summary>
    ''' Builds a distribution from a PDF formula and returns Nothing when the formula is Nothing or
    ''' when construction throws. Because any exception is swallowed, the caller treats an
    ''' unparsable formula exactly like a missing one.
    ''' </summary>
    Private Function GetInputTheoreticalDistribution(ByVal p_PDFFormula As String) As Distribution

        Dim theoreticalDist As Distribution

        ' set defaults 
        theoreticalDist = Nothing

        If Not p_PDFFormula Is Nothing Then
            Try
                ' The constructor parses the formula; a failure of any kind lands in the empty
                ' Catch and leaves the result Nothing.
                theoreticalDist = New Distribution(p_PDFFormula)
            Catch
            End Try
        End If

        Return (theoreticalDist)

    End Function

#Region "DataIntoStatisticsTable"

    ''' <summary>
    ''' As part of the conversion from the old style statistics for BAS 8.3, the theoretical distribution feature was temporarily removed .. now it's back.
    ''' </summary>
    Friend Sub StatisticsDataTheoretical(ByRef p_TableStatistics As TableStatistics, ByRef p_OutputResults As List(Of SimulatedResultReference), ByVal p_InputIndex As Integer)
        ' Column 1 holds the theoretical distribution and column 2 the simulated result. Rows 2 to
        ' 10 hold minimum, maximum, mean, standard deviation, variance, skewness, kurtosis, median
        ' and mode, and report percentiles follow from row 11 in list order.
        Dim l As Integer
        Dim i As Integer
        Dim iCaptured As Galvator.DT.Core.FitLib.Statistic 'can't use lower case because of string "statistic"
        Dim l_ReportPercentileList As New List(Of Double)
        Dim theoreticalDist As Galvator.DT.Core.Distribution
        Dim tableCellOutput As XRTableCell
        Dim l_SimulationResult As Main.SimulatedResult

        Dim numberFormatter As DistributionNumberFormatter
        Dim columnPosition As Integer
        Dim percentiles() As Double
        Dim statistics As Galvator.DT.Native.Statistics
        Dim percentileValue As Double

        ' The report's percentile list is filled into the list passed in; its order fixes which
        ' row each percentile takes in both columns.
        Utilities.GetReportPercentileList(Context, l_ReportPercentileList)

        Dim l_ReportPercentiles() As Double = l_ReportPercentileList.ToArray()

        l_SimulationResult = m_SimulationResults.SimulatedResult(p_OutputResults(p_InputIndex), -1)
        ' One formatter, taken from the simulated result, serves both columns, so theoretical and
        ' simulated values are formatted alike.
        numberFormatter = l_SimulationResult.NumberFormatter

        columnPosition = 1

        ' When no distribution can be built from PDFFormula(False), the whole theoretical column
        ' is filled with the not-applicable text instead.
        theoreticalDist = GetInputTheoreticalDistribution(l_SimulationResult.PDFFormula(False))
        If Not theoreticalDist Is Nothing Then
            With p_TableStatistics
                tableCellOutput = .Rows(2).Cells(columnPosition)
                ' Each theoretical statistic comes back as a FitLib Statistic, and its StdValue is
                ' the number written to the cell.
                iCaptured = theoreticalDist.Minimum
                PutValuesInTableCell(tableCellOutput, _
                iCaptured.StdValue, _
                DistributionStatistic.Minimum, _
                numberFormatter, "", "")

                tableCellOutput = .Rows(3).Cells(columnPosition)
                iCaptured = theoreticalDist.Maximum
                PutValuesInTableCell(tableCellOutput, _
                iCaptured.StdValue, _
                DistributionStatistic.Maximum, _
                numberFormatter, "", "")

                tableCellOutput = .Rows(4).Cells(columnPosition)
                iCaptured = theoreticalDist.Mean
                PutValuesInTableCell(tableCellOutput, _
                iCaptured.StdValue, _
                DistributionStatistic.Mean, _
                numberFormatter, "", "")

                tableCellOutput = .Rows(5).Cells(columnPosition)
                iCaptured = theoreticalDist.StdDeviation
                PutValuesInTableCell(tableCellOutput, _
                iCaptured.StdValue, _
                DistributionStatistic.StdDeviation, _
                numberFormatter, "", "")

                tableCellOutput = .Rows(6).Cells(columnPosition)
                iCaptured = theoreticalDist.Variance
                PutValuesInTableCell(tableCellOutput, _
                iCaptured.StdValue, _
                DistributionStatistic.Variance, _
                numberFormatter, "", "")

                tableCellOutput = .Rows(7).Cells(columnPosition)
                iCaptured = theoreticalDist.Skewness
                PutValuesInTableCell(tableCellOutput, _
                iCaptured.StdValue, _
                DistributionStatistic.Skewness, _
                numberFormatter, "", "")

                tableCellOutput = .Rows(8).Cells(columnPosition)
                iCaptured = theoreticalDist.Kurtosis
                PutValuesInTableCell(tableCellOutput, _
                iCaptured.StdValue, _
                DistributionStatistic.Kurtosis, _
                numberFormatter, "", "")


                tableCellOutput = .Rows(9).Cells(columnPosition)
                ' The theoretical median is taken as the 0.5 quantile, the same way the simulated
                ' median is computed below, so the two columns line up.
                percentileValue = theoreticalDist.PToX(0.5)
                PutValuesInTableCell(tableCellOutput, _
                percentileValue, _
                DistributionStatistic.Median, _
                numberFormatter, "", "")

                tableCellOutput = .Rows(10).Cells(columnPosition)
                iCaptured = theoreticalDist.Mode
                PutValuesInTableCell(tableCellOutput, _
                iCaptured.StdValue, _
                DistributionStatistic.Mode, _
                numberFormatter, "", "")

                ' i starts at 2, so row i + 9 begins at 11 and index i - 2 begins at 0; with
                ' percentiles {0.05, 0.95}, row 11 gets PToX(0.05) and row 12 gets PToX(0.95).
                For i = 2 To l_ReportPercentiles.Count() + 1
                    tableCellOutput = .Rows(i + 9).Cells(columnPosition)
                    percentileValue = theoreticalDist.PToX(l_ReportPercentiles(i - 2))
                    PutValuesInTableCell(tableCellOutput, _
                    percentileValue, _
                    DistributionStatistic.Percentile, _
                    numberFormatter, "", "")
                Next

            End With
        Else
            ' The fallback writes a fixed range of column 1, rows 2 to 23, which is the nine
            ' statistic rows plus thirteen percentile rows regardless of the percentile list's
            ' length.
            For l = 2 To 23
                TryCast(p_TableStatistics.Rows(l).Cells(1), XRFieldEmbeddableControl).Text = Context.CommonString(CommonString.ReportNotApplicable, Nothing, Nothing, Nothing)
            Next
        End If


        ' Simulated values go one column to the right, into column 2.
        columnPosition = columnPosition + 1


        ' The statistics object supplies minimum, maximum, moments and mode; the median and
        ' percentiles come from PtoX instead.
        statistics = l_SimulationResult.Statistics

        With p_TableStatistics
            tableCellOutput = .Rows(2).Cells(columnPosition)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Minimum, _
            DistributionStatistic.Minimum, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(3).Cells(columnPosition)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Maximum, _
            DistributionStatistic.Maximum, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(4).Cells(columnPosition)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Mean, _
            DistributionStatistic.Mean, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(5).Cells(columnPosition)
            PutValuesInTableCell(tableCellOutput, _
            statistics.StandardDeviation, _
            DistributionStatistic.StdDeviation, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(6).Cells(columnPosition)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Variance, _
            DistributionStatistic.Variance, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(7).Cells(columnPosition)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Skewness, _
            DistributionStatistic.Skewness, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(8).Cells(columnPosition)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Kurtosis, _
            DistributionStatistic.Kurtosis, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(9).Cells(columnPosition)
            PutValuesInTableCell(tableCellOutput, _
                   l_SimulationResult.PtoX(0.5), _
                   DistributionStatistic.Median, _
                   numberFormatter, "", "")

            tableCellOutput = .Rows(10).Cells(columnPosition)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Mode, _
            DistributionStatistic.Mode, _
            numberFormatter, "", "")


            ' All percentiles are computed in one PtoX call. The results come back in the same
            ' order as l_ReportPercentiles, so index i - 2 matches the theoretical column's
            ' rows.
            percentiles = l_SimulationResult.PtoX(l_ReportPercentiles)
            For i = 2 To percentiles.Count() + 1
                tableCellOutput = .Rows(i + 9).Cells(columnPosition)
                PutValuesInTableCell(tableCellOutput, _
                percentiles(i - 2), _
                DistributionStatistic.Percentile, _
                numberFormatter, "", "")
            Next


        End With

    End Sub



    ''' <summary>
    ''' Used to overlay all the inputs descriptive stats on the chart 
    ''' </summary>
    Friend Sub StatisticsDataOverlayOutputs(ByRef p_TableStatistics As TableStatistics, _
    ByRef p_OutputResults As List(Of SimulatedResultReference), _
    ByVal p_ReportPercentiles As List(Of Double), _
    ByVal p_SimulationIndex As Integer, l_OutputIndex As Integer, ByVal l_ColumnPosition As Integer)

        ' Writes one output's simulated statistics into column l_ColumnPosition + 1 of an overlay
        ' table, reading the output at l_OutputIndex for simulation p_SimulationIndex. Its rows
        ' sit one lower than in the other statistics routines, minimum to mode in rows 3 to 11 and
        ' percentiles from row 12, so the table passed in must have that extra leading row.
        Dim l_PercentileValues() As Double
        Dim i As Integer
        Dim tableCellOutput As XRTableCell
        Dim finalResult As Main.SimulatedResult
        Dim numberFormatter As DistributionNumberFormatter
        Dim columnPosition As Integer
        Dim statistics As Galvator.DT.Native.Statistics

        columnPosition = l_ColumnPosition

        ' Each call fills a single column; overlaying several outputs takes one call per output
        ' with a different l_ColumnPosition.
        finalResult = m_SimulationResults.SimulatedResult(p_OutputResults(l_OutputIndex), p_SimulationIndex)
        numberFormatter = finalResult.NumberFormatter

        l_PercentileValues = finalResult.PtoX(p_ReportPercentiles.ToArray)

        statistics = finalResult.Statistics()

        'Better to do this here instead of calling for each percentile
        'in the Statistics function
        'from PercentileValue(percentile) to PtoX(percentile) 
        For i = 2 To p_ReportPercentiles.Count + 1
            ' Row i + 10 puts the first percentile in row 12; with l_ColumnPosition 2 and three
            ' percentiles, cell 3 of rows 12, 13 and 14 is filled.
            tableCellOutput = p_TableStatistics.Rows(i + 10).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            l_PercentileValues(i - 2), _
            DistributionStatistic.Percentile, _
            numberFormatter, "", "")
        Next

        With p_TableStatistics

            ' The +1 shift applies to every row, so l_ColumnPosition 0 writes to cell 1.
            tableCellOutput = .Rows(3).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Minimum, _
            DistributionStatistic.Minimum, _
            numberFormatter, "", "")


            tableCellOutput = .Rows(4).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Maximum, _
            DistributionStatistic.Maximum, _
            numberFormatter, "", "")


            tableCellOutput = .Rows(5).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Mean, _
            DistributionStatistic.Mean, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(6).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.StandardDeviation, _
            DistributionStatistic.StdDeviation, _
            numberFormatter, "", "")


            tableCellOutput = .Rows(7).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Variance, _
            DistributionStatistic.Variance, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(8).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Skewness, _
            DistributionStatistic.Skewness, _
            numberFormatter, "", "")


            tableCellOutput = .Rows(9).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Kurtosis, _
            DistributionStatistic.Kurtosis, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(10).Cells(columnPosition + 1)
            ' The median is the 0.5 quantile, consistent with the other statistics routines.
            PutValuesInTableCell(tableCellOutput, _
            finalResult.PtoX(0.5), _
            DistributionStatistic.Median, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(11).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Mode, _
            DistributionStatistic.Mode, _
            numberFormatter, "", "")


        End With

    End Sub


    ''' <summary>
    ''' Used to overlay all the simulations descriptive stats on the chart 
    ''' </summary>
    Friend Sub StatisticsDataOverlaySimulations(ByRef p_TableStatistics As TableStatistics, _
    ByRef p_ReportSetup As Main.ReportSetup, _
    ByVal p_ReportPercentiles As List(Of Double), _
    ByVal p_Index As Integer, _
    ByVal p_IsOutput As Boolean, _
    ByVal l_ColumnPosition As Integer, l_SimulationIndex As Integer)


        ' Writes one simulation's statistics for an input or an output into column
        ' l_ColumnPosition + 1, with the same row layout as the theoretical routine: statistics in
        ' rows 2 to 10 and percentiles from row 11.
        Dim l_PercentileValues() As Double
        Dim i As Integer

        Dim tableCellOutput As XRTableCell
        Dim finalResult As Main.SimulatedResult
        Dim numberFormatter As DistributionNumberFormatter
        Dim columnPosition As Integer
        Dim statistics As Galvator.DT.Native.Statistics

        columnPosition = l_ColumnPosition

        ' p_IsOutput decides whether p_Index is resolved among outputs or inputs; the report setup
        ' looks it up together with the simulation index.
        If p_IsOutput Then
            finalResult = p_ReportSetup.OutputResultByIndexAndSimNumber(m_SimulationResults, p_Index, l_SimulationIndex)
        Else
            finalResult = p_ReportSetup.InputResultByIndexAndSimNumber(m_SimulationResults, p_Index, l_SimulationIndex)
        End If

        numberFormatter = finalResult.NumberFormatter

        'From PercentileValue(percentile) to PtoX(percentile)
        'Better to do this here instead of calling for each percentile
        'in the Statistics function
        l_PercentileValues = finalResult.PtoX(p_ReportPercentiles.ToArray)

        For i = 2 To p_ReportPercentiles.Count + 1
            ' Row i + 9 puts the first percentile in row 11; with l_ColumnPosition 1 and
            ' percentiles {0.1, 0.9}, cell 2 of rows 11 and 12 is filled.
            tableCellOutput = p_TableStatistics.Rows(i + 9).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            l_PercentileValues(i - 2), _
            DistributionStatistic.Percentile, _
            numberFormatter, "", "")
        Next

        statistics = finalResult.Statistics()
        With p_TableStatistics

            tableCellOutput = .Rows(2).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Minimum, _
            DistributionStatistic.Minimum, _
            numberFormatter, "", "")


            tableCellOutput = .Rows(3).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Maximum, _
            DistributionStatistic.Maximum, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(4).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Mean, _
            DistributionStatistic.Mean, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(5).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.StandardDeviation, _
            DistributionStatistic.StdDeviation, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(6).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Variance, _
            DistributionStatistic.Variance, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(7).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Skewness, _
            DistributionStatistic.Skewness, _
            numberFormatter, "", "")

            tableCellOutput = .Rows(8).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Kurtosis, _
            DistributionStatistic.Kurtosis, _
            numberFormatter, "", "")

            ' The median again comes from the 0.5 quantile rather than from the statistics object.
            tableCellOutput = .Rows(9).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
           finalResult.PtoX(0.5), _
           DistributionStatistic.Median, _
           numberFormatter, "", "")

            tableCellOutput = .Rows(10).Cells(columnPosition + 1)
            PutValuesInTableCell(tableCellOutput, _
            statistics.Mode, _
            DistributionStatistic.Mode, _
            numberFormatter, "", "")
        End With

    End Sub


#End Region


#Region "Sensitivity"


    ''' <summary>
    ''' Writes the caption into row 0, cell 0 and the column headers into row 1 for the chosen
    ''' calculation method. Change in output statistic gets four headers (rank, name, lower, upper);
    ''' each other listed method gets three, the third naming its measure. A method not listed
    ''' leaves the table's text unchanged.
    ''' </summary>
    Friend Sub SensitivityLabels(ByRef p_TableSensitivity As TableSensitivity, _
    ByVal p_ReportSensitivityType As Main.SensitivityTornadoFormat, _
    ByVal p_OutputResult As Main.SimulatedResult)

        Select Case p_ReportSensitivityType
            Case SensitivityTornadoFormat.ChangeInOutputStatistic

                With p_TableSensitivity
                    ' Rows 0 and 1 must already hold XRFieldEmbeddableControl cells, since the
                    ' TryCast result is used without a check.
                    TryCast(.Rows(0).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_TableCaption_ChangeInOutput", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_Rank", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(1), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_Name", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(2), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_Lower", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(3), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_Upper", Nothing, Nothing, Nothing)
                End With
            Case SensitivityTornadoFormat.ContributionToVariance
                With p_TableSensitivity
                    TryCast(.Rows(0).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_TableCaption_ContributionToVariance", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_Rank", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(1), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_Name", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(2), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_Contribution", Nothing, Nothing, Nothing)
                End With
            Case SensitivityTornadoFormat.CorrelationCoefficients
                With p_TableSensitivity
                    TryCast(.Rows(0).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_TableCaption_CorrelationCoefficient", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_Rank", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(1), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_Name", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(2), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_Correlation", Nothing, Nothing, Nothing)
                End With
            Case SensitivityTornadoFormat.RegressionCoefficients
                With p_TableSensitivity
                    TryCast(.Rows(0).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_TableCaption_RegressionCoefficient", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_Rank", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(1), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_Name", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(2), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_Regression", Nothing, Nothing, Nothing)
                End With

            ' Mapped values gets its own caption and header even though it shares the regression
            ' count path in SensitivityDataMultipleNumberOfInputs.
            Case SensitivityTornadoFormat.RegressionMappedValues
                With p_TableSensitivity
                    TryCast(.Rows(0).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_TableCaption_RegressionMappedValues", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_Rank", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(1), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_Name", Nothing, Nothing, Nothing)
                    TryCast(.Rows(1).Cells(2), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivitySimple_ColumnHeader_MappedValue", Nothing, Nothing, Nothing)
                End With
        End Select
    End Sub

#End Region

#End Region


End Class
