' Graph commands in this window do no drawing themselves: each private handler raises one of four
' events (DisplayDistributionGraph, DisplaySensitivityGraph, DisplayScatterPlot or
' DisplaySummaryGraph) with fixed arguments that pick the graph variant. Rendering is left to
' whatever handler is attached, and raising an event with no handler attached does nothing in
' Visual Basic. Row selection is routed by WindowConfiguration.DisplayMode to one of three
' selection helpers, so the current mode decides which list is affected.
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI

Partial Class ResultsSummaryWindow
    Inherits Galvator.Risk.ResultsUI.ResultGridWindow
    Implements Galvator.Risk.MainUI.IResultsSummaryWindow


    ''' <summary>
    ''' The plain distribution formats pass None for the secondary-axis overlay.
    ''' </summary>
    Private Sub ShowRelativeFrequencyGraph()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.RelativeFrequency, DistSecondaryAxisOverlay.None, False)
    End Sub

    Private Sub ShowCumulativeAscendingGraph()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.CumulativeAscending, DistSecondaryAxisOverlay.None, False)
    End Sub

    Private Sub ShowCumulativeDescendingGraph()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.CumulativeDescending, DistSecondaryAxisOverlay.None, False)
    End Sub

    ''' <summary>
    ''' The overlay variants reverse the cumulative-only handlers above: the primary format is
    ''' Automatic and the cumulative curve goes in the overlay argument instead.
    ''' </summary>
    Private Sub ShowCumulativeAscendingOverlayGraph()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.Automatic, DistSecondaryAxisOverlay.CumulativeAscending, False)
    End Sub

    Private Sub ShowCumulativeDescendingOverlayGraph()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.Automatic, DistSecondaryAxisOverlay.CumulativeDescending, False)
    End Sub

    ''' <summary>
    ''' The sensitivity handlers differ only in their SensitivityGraphType value, and each passes
    ''' False as the second argument, like the last argument of the distribution handlers.
    ''' </summary>
    Private Sub ShowChangeInOutputMeanGraph()
        RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.TornadoChangeInOutputStatistic, False)
    End Sub

    Private Sub ShowRegressionCoefficientsGraph()
        RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.TornadoRegressionCoefficients, False)
    End Sub

    Private Sub ShowRegressionMappedValuesGraph()
        RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.TornadoRegressionMappedValues, False)
    End Sub

    Private Sub ShowCorrelationCoefficientsGraph()
        RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.TornadoCorrelationCoefficients, False)
    End Sub

    Private Sub ShowContributionToVarianceGraph()
        RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.TornadoContributionToVariance, False)
    End Sub

    Private Sub ShowSpiderGraph()
        RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.SpiderChangeInOutputStatistic, False)
    End Sub

    Private Sub ShowScatterPlot()
        RaiseEvent DisplayScatterPlot()
    End Sub

    ''' <summary>
    ''' Summary graphs are chosen by a single display-mode value with no extra flags.
    ''' </summary>
    Private Sub ShowBoxPlotSummaryGraph()
        RaiseEvent DisplaySummaryGraph(SummaryGraphWindowDisplayMode.SummaryBoxPlot)
    End Sub

    Private Sub ShowSummaryTrendGraph()
        RaiseEvent DisplaySummaryGraph(SummaryGraphWindowDisplayMode.SummaryTrend)
    End Sub

    Private Sub ShowLetterValueSummaryGraph()
        RaiseEvent DisplaySummaryGraph(SummaryGraphWindowDisplayMode.SummaryLetterValue)
    End Sub

    ''' <summary>
    ''' A display mode other than these three matches no Case, so the call then selects nothing.
    ''' </summary>
    Private Sub SelectAllRows()
        Select Case WindowConfiguration.DisplayMode
            Case ResultsSummaryWindowDisplayMode.Inputs
                m_InputsSelectionHelper.SelectAll()
            Case ResultsSummaryWindowDisplayMode.Outputs
                m_OutputsSelectionHelper.SelectAll()
            Case ResultsSummaryWindowDisplayMode.StatisticFunctions
                m_StatFuncsSelectionHelper.SelectAll()
        End Select
    End Sub

End Class
