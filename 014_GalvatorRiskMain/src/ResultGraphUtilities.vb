Option Explicit On

Imports System.Collections.Generic
Imports System.Linq
Imports Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.DT.Native

Friend Class ResultGraphUtilities

    Private Const OUTLIERS_FENCE_CONSTANT As Double = 1.5

    ''' <summary>
    ''' Determine the title/legend of a graph that displays results.
    ''' </summary>
    ''' <param name="p_Results">The results on the graph</param>
    ''' <returns>A value describing the graph's contents</returns>
    Public Shared Function DetermineResultGraphTitlingMode(ByVal p_Results As IEnumerable(Of SimulatedResult)) As ResultGraphTitlingMode
        ' Zero or one result always titles as a single curve, and the checks below are not
        ' reached.
        If p_Results.Count() <= 1 Then
            Return ResultGraphTitlingMode.SingleCurve
        Else
            Dim sameInputOrOutput As Boolean = AllResultsAreSameInputOrOutput(p_Results)
            Dim sameSimIndex As Boolean = AllResultsHaveSameSimNumber(p_Results)
            ' Curves with the same source and the same simulation are alike, so the graph is still
            ' titled as a single curve.
            If sameInputOrOutput And sameSimIndex Then
                Return ResultGraphTitlingMode.SingleCurve
            ElseIf sameInputOrOutput Then
                Return ResultGraphTitlingMode.MultipleCurvesSameSourceDifferentSimulations
            ElseIf sameSimIndex Then
                Return ResultGraphTitlingMode.MultipleCurvesDifferentSourcesSameSimulation
            Else
                Return ResultGraphTitlingMode.MutlipleCurvesArbitrary
            End If
        End If

    End Function

    ''' <summary>
    ''' Determine the title/legend of a graph that displays results.
    ''' </summary>
    ''' <param name="p_Results">The results on the graph</param>
    ''' <returns>A value describing the graph's contents</returns>
    Public Shared Function DetermineResultGraphTitlingMode(ByVal p_Results As IEnumerable(Of TwoDSimulatedResult)) As ResultGraphTitlingMode
        If p_Results.Count() <= 1 Then
            Return ResultGraphTitlingMode.SingleCurve
        Else
            Dim resultsX As New List(Of SimulatedResult)
            Dim resultsY As New List(Of SimulatedResult)
            For Each result In p_Results
                resultsX.Add(result.X)
                resultsY.Add(result.Y)
            Next
            ' Unlike the 1D overload, same source plus same simulation gives
            ' MultipleCurvesSameSourceDifferentSimulations here, because the source test comes
            ' first. X and Y must both agree for either test to pass.
            If AllResultsAreSameInputOrOutput(resultsX) And AllResultsAreSameInputOrOutput(resultsY) Then
                Return ResultGraphTitlingMode.MultipleCurvesSameSourceDifferentSimulations
            ElseIf AllResultsHaveSameSimNumber(resultsX) And AllResultsHaveSameSimNumber(resultsY) Then
                Return ResultGraphTitlingMode.MultipleCurvesDifferentSourcesSameSimulation
            Else
                Return ResultGraphTitlingMode.MutlipleCurvesArbitrary
            End If
        End If
    End Function

    ''' <summary>
    ''' Standard way that we label a graph that displays a single result -- or
    ''' possibly more that are of the same simulation.
    ''' </summary>
    ''' <param name="p_Result">The result</param>
    ''' <param name="p_TitlingMode">How we are titling the graph</param>
    ''' <param name="p_GenericOverlayTitle">"Overlay" or the translation</param>
    ''' <returns>Title text string</returns>
    Public Shared Function StandardTitleText(ByVal p_Result As SimulatedResult, ByVal p_TitlingMode As ResultGraphTitlingMode, ByVal p_GenericOverlayTitle As String) As String
        Select Case p_TitlingMode
            Case ResultGraphTitlingMode.SingleCurve, ResultGraphTitlingMode.MultipleCurvesSameSourceDifferentSimulations
                Return p_Result.DescriptionForGraph(False)
            Case Else
                Return p_GenericOverlayTitle
        End Select
    End Function

    ''' <summary>
    ''' Standard way that we label a graph that displays a single result -- or
    ''' possibly more that are of the same simulation.
    ''' </summary>
    ''' <param name="p_Result">The result</param>
    ''' <param name="p_TitlingMode">How we are titling the graph</param>
    ''' <param name="p_GenericOverlayTitle">"Overlay" or the translation</param>
    ''' <returns>Title text string</returns>
    Public Shared Function StandardTitleText(ByVal p_Result As TwoDSimulatedResult, ByVal p_TitlingMode As ResultGraphTitlingMode, ByVal p_GenericOverlayTitle As String) As String
        Select Case p_TitlingMode
            Case ResultGraphTitlingMode.SingleCurve, ResultGraphTitlingMode.MultipleCurvesSameSourceDifferentSimulations
                Return p_Result.GraphDescription(False)
            Case Else
                Return p_GenericOverlayTitle
        End Select
    End Function

    ''' <summary>
    ''' Standard label for a curve (like those that appear in a legend).
    ''' </summary>
    ''' <param name="p_Result">The result</param>
    ''' <param name="p_TitlingMode">How we are titling the graph</param>
    ''' <returns>Developer-visible string.</returns>
    Public Shared Function StandardCurveDescription(ByVal p_Result As SimulatedResult, ByVal p_TitlingMode As ResultGraphTitlingMode) As String
        Select Case p_TitlingMode
            Case ResultGraphTitlingMode.SingleCurve, ResultGraphTitlingMode.MultipleCurvesDifferentSourcesSameSimulation
                Return p_Result.DescriptionForGraph(False)

            Case ResultGraphTitlingMode.MultipleCurvesSameSourceDifferentSimulations
                ' All curves share one source in this mode, so the legend only needs to tell the
                ' simulations apart.
                Return p_Result.SimulationName

            Case ResultGraphTitlingMode.MutlipleCurvesArbitrary
                Return p_Result.DescriptionForGraph(True)

            Case Else
                Throw New ArgumentOutOfRangeException("TitlingMode")
        End Select
    End Function

    ''' <summary>
    ''' Standard label for a curve (like those that appear in a legend).
    ''' </summary>
    ''' <param name="p_Result">The result</param>
    ''' <param name="p_TitlingMode">How we are titling the graph</param>
    ''' <returns>Developer-visible string.</returns>
    Public Shared Function StandardCurveDescription(ByVal p_Result As TwoDSimulatedResult, ByVal p_TitlingMode As ResultGraphTitlingMode) As String
        Select Case p_TitlingMode
            Case ResultGraphTitlingMode.SingleCurve, ResultGraphTitlingMode.MultipleCurvesDifferentSourcesSameSimulation
                ' Passing SingleCurve makes StandardTitleText return the description, so the empty
                ' overlay title is never used.
                Return StandardTitleText(p_Result, ResultGraphTitlingMode.SingleCurve, "")

            Case ResultGraphTitlingMode.MultipleCurvesSameSourceDifferentSimulations
                Return p_Result.SimulationName

            Case ResultGraphTitlingMode.MutlipleCurvesArbitrary
                Return p_Result(True)

            Case Else
                Throw New ArgumentOutOfRangeException("TitlingMode")
        End Select
    End Function

    ''' <summary>
    ''' Standard string that says, "This is the first 5 simulations of 12" or "This is the first simulation of 12"
    ''' or "This is simulation 6 of 12".
    ''' </summary>
    ''' <param name="p_Context">Risk context.</param>
    ''' <param name="p_PrimarySimulationIndex">The simulation index of the "primary" simulation shown on the graph.
    ''' If the value is -1, then all simulations are shown.</param>
    ''' <param name="p_TitlingMode">How we are titling the graph</param>
    ''' <param name="p_NumSimsActuallyGraphed">The number of simulations that we are actually graphing. This may
    ''' be fewer than the number in the simulation if some simulations have been filtered out.</param>
    ''' <returns>String as described.</returns>
    Public Shared Function SimulationDescription(ByVal p_Context As RiskContext, ByVal p_PrimarySimulationIndex As Integer,
                                                        ByVal p_TitlingMode As ResultGraphTitlingMode, ByVal p_NumSimsActuallyGraphed As Integer) As String
        ' Results generated by the optimizer get their own text before the simulation count is
        ' looked at.
        If p_Context.SimulationResults.NativeResults.GeneratingApp = Native.GalvatorApp.RiskOptimizer Then
            Return p_Context.ResourceString(LocalizedStringCategory.MainMiscText, "ResultGraphUtilities_MiscText_SimulationDescription_BestRISKOptimizerSimulation")
        ElseIf p_Context.SimulationResults.NumSimulations <= 1 Then
            Return ""
        Else
            If p_PrimarySimulationIndex >= 0 Then
                ' Only the modes where all curves share one simulation name it here. In the other
                ' modes the legend already carries the simulation names.
                If (p_TitlingMode = ResultGraphTitlingMode.SingleCurve) Or (p_TitlingMode = ResultGraphTitlingMode.MultipleCurvesDifferentSourcesSameSimulation) Then
                    Return p_Context.SimulationResults.SimulationName(p_PrimarySimulationIndex)
                Else
                    Return ""
                End If
            Else
                ' "First three simulations"
                Return AllSimulationsDescription(p_Context, p_NumSimsActuallyGraphed)
            End If
        End If
    End Function

    ''' <summary>
    ''' Standard string that says, "First five simulations of 12" or "All twelve simulations of 12".
    ''' </summary>
    ''' <param name="p_Context">Risk context.</param>
    ''' <param name="p_NumSimsActuallyGraphed">The number of simulations that we are actually graphing. This may
    ''' be fewer than the number in the simulation if some simulations have been filtered out.</param>
    ''' <returns>String as described.</returns>
    Public Shared Function AllSimulationsDescription(ByVal p_Context As RiskContext, ByVal p_NumSimsActuallyGraphed As Integer) As String
        If p_NumSimsActuallyGraphed <= 1 Then
            Return p_Context.ResourceString(LocalizedStringCategory.MainMiscText, "ResultGraphUtilities_MiscText_SimulationDescription_Empty")
        Else
            ' "First three simulations"
            If p_NumSimsActuallyGraphed < p_Context.SimulationResults.NumCompletedSimulations Then
                Return p_Context.ResourceString(LocalizedStringCategory.MainMiscText, _
                                "ResultGraphUtilities_MiscText_SimulationDescription_FirstXSimulations", p_NumSimsActuallyGraphed)
            Else
                Return p_Context.ResourceString(LocalizedStringCategory.MainMiscText, "ResultGraphUtilities_MiscText_SimulationDescription_AllSimulations")
            End If
        End If
    End Function

    ''' <summary>
    ''' The range name that all the results have, or "Nothing" if they don't (or if there's no range name).
    ''' </summary>
    ''' <param name="p_Results">The results</param>
    ''' <returns>Range name, or nothing if realtime</returns>
    Public Shared Function CommonRangeName(ByVal p_Results As List(Of SimulatedResult)) As String
        If p_Results Is Nothing OrElse p_Results.Count = 0 Then
            Return Nothing
        End If
        ' Only the user-defined heading is considered. An empty name on the first result means
        ' there is no common name.
        Dim rangename As String = p_Results(0).OutputRangeName(HeadingType.UserDefined)
        If String.IsNullOrEmpty(rangename) Then
            Return Nothing
        End If
        For index As Integer = 1 To p_Results.Count - 1
            Dim name As String = p_Results(index).OutputRangeName(HeadingType.UserDefined)
            ' A Nothing or different name on any later result ends the search with Nothing.
            If Not name Is Nothing AndAlso name = rangename Then
                ' good
            Else
                Return Nothing
            End If
        Next
        Return rangename

    End Function

    ''' <summary>
    ''' Tells us which bars need to be uniquified, what results need uniquifying, and the label to assign to the bar.
    ''' </summary>
    Public Shared Sub UniquifyTornadoBarNames(ByVal p_Context As RiskContext, ByVal p_Bars As IEnumerable(Of TornadoBar))
        ' p_Bars(i) on an IEnumerable goes through ElementAtOrDefault. Only an IList(Of T) avoids
        ' walking the sequence again on each access.
        Dim barCount As Integer = p_Bars.Count
        Dim needsUniquification(0 To barCount - 1) As Boolean
        For i As Integer = 0 To barCount - 2
            For j As Integer = i + 1 To barCount - 1
                ' Every pair is compared without regard to case, and both members are flagged, so
                ' every bar in a duplicate group is renamed, not just the later ones. Two empty
                ' names also match each other.
                If StrComp(p_Bars(i).InputName, p_Bars(j).InputName, CompareMethod.Text) = 0 Then
                    needsUniquification(i) = True
                    needsUniquification(j) = True
                End If
            Next
        Next
        ' All flags are set before any renaming, so a new name cannot create or remove a match in
        ' this pass.
        For i As Integer = 0 To barCount - 1
            If needsUniquification(i) Then
                With p_Bars(i)
                    ' The cell address is read from simulation 0 of the bar's input.
                    Dim a1 As String = p_Context.SimulationResults.SimulatedInputResult(.InputIndex, 0).ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell)
                    If String.IsNullOrEmpty(.InputName) Then
                        .InputName = p_Context.ResourceString(LocalizedStringCategory.MainMiscText, "ResultGraphUtilities_MiscText_TornadoBarNames_CellAddressOnly", a1)
                    Else
                        .InputName = p_Context.ResourceString(LocalizedStringCategory.MainMiscText, "ResultGraphUtilities_MiscText_TornadoBarNames_InputNameCellAddress", .InputName, a1)
                    End If
                End With
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates a data source that can produce a tornado graph; returns Nothing if the source could not be created.
    ''' </summary>
    ''' <returns>Data suitable to be applied  to the TornadoModel.</returns>
    Public Shared Function CreateTornadoDataSource(ByVal p_Bars As IEnumerable(Of TornadoBar), ByVal p_BarsRepresentCoefficients As Boolean, ByVal p_OneSidedTornado As Boolean) As TornadoDataSource
        ' Empty input gives Nothing rather than an empty source, so callers must check for it.
        If p_Bars.Count <= 0 Then
            Return Nothing
        End If
        Dim optionsBars(0 To p_Bars.Count - 1) As TornadoBarDefinition
        For index As Integer = 0 To p_Bars.Count - 1
            Dim bar As TornadoBar = p_Bars(index)
            optionsBars(index) = New TornadoBarDefinition(bar.InputName, bar.LowerValue, bar.UpperValue, bar.AdditionalLowerLabel, bar.AdditionalUpperLabel, bar.ShadingStyle)
            ' HitTestTag is not a constructor argument, so it is copied separately.
            optionsBars(index).HitTestTag = bar.HitTestTag
        Next
        Return New TornadoDataSource(optionsBars, p_BarsRepresentCoefficients, p_OneSidedTornado)
    End Function

    ''' <summary>
    ''' Returns TRUE if every result is a SimulatedInputResult of the same input, or a SimulatedOutput of the same
    ''' output.
    ''' </summary>
    ''' <param name="p_Results">The results</param>
    ''' <returns>TRUE if all results involve the same input or output.</returns>
    Public Shared Function AllResultsAreSameInputOrOutput(ByVal p_Results As IEnumerable(Of SimulatedResult)) As Boolean
        ' Nothing or an empty list counts as not the same, so AllResultsSame is also False on
        ' empty input.
        If p_Results Is Nothing OrElse p_Results.Count = 0 Then
            Return False
        End If
        Dim result0 As SimulatedResult = p_Results(0)
        Dim isOutput As Boolean = result0.IsOutput
        Dim itemIndex As Integer = result0.ItemIndex
        For index As Integer = 1 To p_Results.Count - 1
            With p_Results(index)
                ' Kind and ItemIndex together identify the item, so a matching ItemIndex with a
                ' different kind counts as a different item.
                If .IsOutput <> isOutput OrElse .ItemIndex <> itemIndex Then
                    Return False
                End If
            End With
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns TRUE if every result has the same simulation index.
    ''' </summary>
    ''' <param name="p_Results">The results</param>
    ''' <returns>TRUE if all results have same simulation index.</returns>
    Public Shared Function AllResultsHaveSameSimNumber(ByVal p_Results As IEnumerable(Of SimulatedResult)) As Boolean
        If p_Results Is Nothing OrElse p_Results.Count = 0 Then
            Return False
        End If
        Dim simIndex As Integer = p_Results(0).SimulationIndex
        For index As Integer = 1 To p_Results.Count - 1
            If p_Results(index).SimulationIndex <> simIndex Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns TRUE if every result has the same simulation number and they are the same input or the same output
    ''' </summary>
    ''' <param name="p_Results">The results</param>
    ''' <returns>TRUE if all results have same simulation index.</returns>
    Public Shared Function AllResultsSame(ByVal p_Results As IEnumerable(Of SimulatedResult)) As Boolean
        If Not AllResultsHaveSameSimNumber(p_Results) Then
            Return False
        End If
        If Not AllResultsAreSameInputOrOutput(p_Results) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Locate the simulation result objects being used to create a graph.
    ''' </summary>
    Public Shared Function GetResultsFromCurveSourceList(ByVal p_Context As RiskContext,
        ByVal p_CurveSources As IEnumerable(Of SimulatedResultReference), Optional ByVal p_AlternateSimIndex As Integer = -1) As List(Of SimulatedResult)
        Dim results As New List(Of SimulatedResult)
        ' Indexing the IEnumerable walks it again for each index unless it is an IList(Of T). A
        ' missing element comes back as Nothing.
        For index As Integer = 0 To p_CurveSources.Count - 1
            results.Add(p_Context.SimulationResults.SimulatedResult(p_CurveSources(index), p_AlternateSimIndex))
        Next
        Return results
    End Function

    ''' <summary>
    ''' Returns TRUE if all results given are numerical result and all use a date format for the display.
    ''' </summary>
    ''' <param name="p_Context">Risk context.</param>
    ''' <param name="p_Results">The results.</param>
    ''' <returns>As described.</returns>
    Public Shared Function AllResultsUseDateFormat(ByVal p_Context As RiskContext, ByVal p_Results As IEnumerable(Of SimulatedResult)) As Boolean
        ' Empty input and Nothing entries count as using date format, and p_Context is not read.
        For Each result As SimulatedResult In p_Results
            If (Not result Is Nothing) AndAlso (Not result.FormatAsDate) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' If all the results have the same Excel number format, returns the number format, else returns "".
    ''' </summary>
    Public Shared Function CommonExcelNumberFormat(ByVal p_Results As IEnumerable(Of SimulatedResult)) As String
        Dim common As String = Nothing
        For Each result As SimulatedResult In p_Results
            If Not result Is Nothing Then
                ' A Nothing format counts as not yet seen, so a later result's format can still
                ' become the common one. If no result is non-Nothing, the function returns Nothing
                ' rather than "".
                If common Is Nothing Then
                    common = result.ExcelNumberFormat
                Else
                    ' Equals is case-sensitive, so formats that differ only in case give "".
                    If Not common.Equals(result.ExcelNumberFormat) Then
                        Return ""
                    End If
                End If
            End If
        Next
        Return common
    End Function

    ''' <summary>
    ''' Create a data source for a summary curve.
    ''' </summary>
    ''' <param name="p_Context">Risk context.</param>
    ''' <param name="p_CurveSources">A list of result references. Same or different sims or a mix. Doesn't matter.</param>
    ''' <param name="p_SimIndex">Simulation to use.  If the value is -1, then all simulations available at the time are used.</param>
    ''' <returns>The data source</returns>
    Public Shared Function CreateSummaryDataSource(ByVal p_Context As RiskContext, ByVal p_CurveSources As IEnumerable(Of SimulatedResultReference), ByVal p_SimIndex As Integer) As SummaryDataSource
        ' Figure out how many simulations we'll be using.
        Dim numSims As Integer = If(p_SimIndex = -1, Math.Min(10, p_Context.SimulationResults.NumSimulations), 1)

        ' A value of -1 means the first simulations, capped at 10, and any other index gives a
        ' single row. Zero curve sources give empty arrays rather than an error.
        Dim numOutputColumns As Integer = p_CurveSources.Count()
        ' create arrays to hold our data
        Dim stats(0 To numSims - 1, 0 To numOutputColumns - 1) As SummaryStatistics
        Dim addStats(0 To numSims - 1, 0 To numOutputColumns - 1) As AdditionalStatistics

        ' Plug it into our array
        For simIndex As Integer = 0 To numSims - 1
            Dim resultSimIndex As Integer = If(p_SimIndex = -1, simIndex, p_SimIndex)
            ' Must useresultSimIndex rather than simIndex because of the possibility that
            ' p_SimIndex is -1.
            Dim results As List(Of SimulatedResult) = GetResultsFromCurveSourceList(p_Context, p_CurveSources, resultSimIndex)
            For col As Integer = 0 To numOutputColumns - 1
                Dim result As SimulatedResult = results(col)
                Dim statistics As Native.Statistics = result.Statistics

                With stats(simIndex, col)
                    .Mean = statistics.Mean
                    .Mode = statistics.Mode
                    .Minimum = statistics.Minimum
                    .Maximum = statistics.Maximum
                    .StdDeviation = statistics.StandardDeviation

                    .P1 = result.PtoX(0.01)
                    .P5 = result.PtoX(0.05)
                    .P10 = result.PtoX(0.1)
                    .P25 = result.PtoX(0.25)
                    .P50 = result.PtoX(0.5)
                    .P75 = result.PtoX(0.75)
                    .P90 = result.PtoX(0.9)
                    .P95 = result.PtoX(0.95)
                    .P99 = result.PtoX(0.99)
                End With

                With addStats(simIndex, col)
                    .Skewness = statistics.Skewness
                    .Kurtosis = statistics.Kurtosis
                    .NumValuesUsedForStatistics = statistics.NumValuesUsedForStatistics
                    .NumErrorValues = statistics.NumErrorValues
                    .NumFilteredValues = statistics.NumFilteredValues

                    Dim p25 As Double = stats(simIndex, col).P25
                    Dim p75 As Double = stats(simIndex, col).P75
                    Dim iqr As Double = p75 - p25
                    ' These are fences at 1.5 IQR beyond the quartiles. Example: P25 = 10 and P75
                    ' = 20 give an IQR of 10 and fences at -5 and 35.
                    Dim qy As Double = p25 - (OUTLIERS_FENCE_CONSTANT * iqr)
                    Dim qx As Double = p75 + (OUTLIERS_FENCE_CONSTANT * iqr)
                    Dim samples() As Double = result.GetSamples(True, True, False)
                    If (samples IsNot Nothing) Then
                        ' Where is deferred, so the filter runs each time Outliers is enumerated
                        ' and the query keeps the samples array alive. If GetSamples returns
                        ' Nothing, Outliers stays unset but the limits are still filled in.
                        .Outliers = samples.Where(Function(x) x > qx Or x < qy)
                    End If
                    .OutliersLowerLimit = qy
                    .OutliersUpperLimit = qx
                End With
            Next
        Next

        ' Get all the labels
        Dim allResults As List(Of SimulatedResult) = GetResultsFromCurveSourceList(p_Context, p_CurveSources, p_SimIndex)
        Dim outputLabels(0 To numOutputColumns - 1) As String
        For col As Integer = 0 To numOutputColumns - 1
            ' One lookup with p_SimIndex supplies the column labels, so each column gets one
            ' description shared by every simulation row.
            outputLabels(col) = allResults(col).DescriptionForGraph(False)
        Next
        Dim simulationLabels(0 To numSims - 1) As String
        ' p_SimIndex = 0 takes the loop branch. With numSims = 1 that yields the same single
        ' label, SimulationName(0).
        If p_SimIndex > 0 Then
            ' User has requested one simulation
            simulationLabels(0) = p_Context.SimulationResults.SimulationName(p_SimIndex)
        Else
            ' User has requested the first (10) simulations
            For simIndex As Integer = 0 To numSims - 1
                simulationLabels(simIndex) = p_Context.SimulationResults.SimulationName(simIndex)
            Next
        End If

        Dim dataSource As New SummaryDataSource(numSims, numOutputColumns)
        dataSource.SetData(stats, addStats)
        dataSource.SetOutputLabels(outputLabels)
        dataSource.SetSimulationLabels(simulationLabels)
        Return dataSource
    End Function

    ''' <summary>
    ''' Create simulation path data source
    ''' </summary>
    Public Shared Function CreateSimulationPathDataSource(ByVal p_Context As RiskContext, ByVal p_CurveSources As IEnumerable(Of SimulatedResultReference),
        ByVal p_SimIndex As Integer, ByVal p_IterationIndex As Integer) As LineDataSource
        ' Figure out how many simulations we'll be using.
        Dim numSims As Integer = If(p_SimIndex = -1, Math.Min(10, p_Context.SimulationResults.NumSimulations), 1)
        Dim numOutputColumns As Integer = p_CurveSources.Count()
        ' There is one point per column per simulation, plus one NaN separator between consecutive
        ' simulations. Example: 3 simulations and 2 columns give 3 * 3 - 1 = 8 slots, which is 6
        ' points and 2 separators.
        Dim matrix(0 To 1, 0 To numSims * (numOutputColumns + 1) - 2) As Double
        Dim matrixIndex As Integer = 0
        For simIndex As Integer = 0 To numSims - 1
            If simIndex > 0 Then
                ' Put in a blank line
                matrix(0, matrixIndex) = Double.NaN
                ' NaN in both rows breaks the line, so the paths of different simulations are not
                ' joined.
                matrix(1, matrixIndex) = Double.NaN
                matrixIndex += 1
            End If

            Dim resultSimIndex As Integer = If(p_SimIndex = -1, simIndex, p_SimIndex)
            ' Must useresultSimIndex rather than simIndex because of the possibility that
            ' p_SimIndex is -1.
            Dim results As List(Of SimulatedResult) = GetResultsFromCurveSourceList(p_Context, p_CurveSources, resultSimIndex)
            For col As Integer = 0 To numOutputColumns - 1
                Dim result As SimulatedResult = results(col)
                ' X is the running slot number plus one, with separators included, so X keeps
                ' counting across simulations instead of restarting.
                matrix(0, matrixIndex) = matrixIndex + 1
                matrix(1, matrixIndex) = CType(result.NativeResults.SimulationDataSnapshot, DataSnapshot).RawData(p_IterationIndex, 1)(0)
                matrixIndex += 1
            Next
        Next
        Return New LineDataSource(matrix)
    End Function

    ''' <summary>
    ''' Create a data source for a summary letter value curve.
    ''' </summary>
    ''' <param name="p_Context">Risk context.</param>
    ''' <param name="p_CurveSources">A list of result references. Same or different sims or a mix. Doesn't matter.</param>
    ''' <param name="p_SimIndex">Simulation to use.  If the value is -1, then all simulations available at the time are used.</param>
    ''' <returns>The data source</returns>
    Public Shared Function CreateSummaryLetterValueDataSource(ByVal p_Context As RiskContext, ByVal p_CurveSources As IEnumerable(Of SimulatedResultReference),
                                            ByVal p_SimIndex As Integer) As SummaryLetterValueDataSource
        ' Figure out how many simulations we'll be using.
        Dim numSims As Integer = If(p_SimIndex = -1, Math.Min(10, p_Context.SimulationResults.NumSimulations), 1)

        Dim numOutputColumns As Integer = p_CurveSources.Count()
        ' create arrays to hold our data
        Dim stats(0 To numSims - 1, 0 To numOutputColumns - 1) As SummaryLetterValueStatistics

        ' Plug it into our array. I realize there's a helpful Function here that I could use, but it is so much
        ' slower than this code.
        For simIndex As Integer = 0 To numSims - 1
            Dim resultSimIndex As Integer = If(p_SimIndex = -1, simIndex, p_SimIndex)
            ' Must useresultSimIndex rather than simIndex because of the possibility that
            ' p_SimIndex is -1.
            Dim results As List(Of SimulatedResult) = GetResultsFromCurveSourceList(p_Context, p_CurveSources, resultSimIndex)
            For col As Integer = 0 To numOutputColumns - 1
                Dim result As SimulatedResult = results(col)
                Dim samples() As Double = result.GetSamples(True, True, True)
                Dim statistics As Native.Statistics = result.Statistics
                With stats(simIndex, col)
                    .Median = result.PtoX(0.5)
                    .Mean = statistics.Mean
                    .StdDeviation = statistics.StandardDeviation
                    .Minimum = statistics.Minimum
                    .Maximum = statistics.Maximum

                    .Kurtosis = statistics.Kurtosis
                    .Mode = statistics.Mode
                    .NumValuesUsedForStatistics = statistics.NumValuesUsedForStatistics
                    .NumErrorValues = statistics.NumErrorValues
                    .NumFilteredValues = statistics.NumFilteredValues

                    ' The boxes and outliers come back through ByRef into stats(simIndex, col).
                    ' When there are no samples, both keep their earlier values.
                    GetLetterValuesData(samples, .LetterBoxDefinitions, .Outliers)

                End With
            Next
        Next

        ' Get all the labels
        Dim allResults As List(Of SimulatedResult) = GetResultsFromCurveSourceList(p_Context, p_CurveSources, p_SimIndex)
        Dim outputLabels(0 To numOutputColumns - 1) As String
        For col As Integer = 0 To numOutputColumns - 1
            outputLabels(col) = allResults(col).DescriptionForGraph(False)
        Next
        Dim simulationLabels(0 To numSims - 1) As String
        ' As above, index 0 falls to the loop and still gives the one label SimulationName(0).
        If p_SimIndex > 0 Then
            ' User has requested one simulation
            simulationLabels(0) = p_Context.SimulationResults.SimulationName(p_SimIndex)
        Else
            ' User has requested the first (10) simulations
            For simIndex As Integer = 0 To numSims - 1
                simulationLabels(simIndex) = p_Context.SimulationResults.SimulationName(simIndex)
            Next
        End If

        Dim dataSource As New SummaryLetterValueDataSource(numSims, numOutputColumns)
        dataSource.SetData(stats)
        dataSource.SetOutputLabels(outputLabels)
        dataSource.SetSimulationLabels(simulationLabels)
        Return dataSource
    End Function

    ''' <summary>
    ''' Private utility to calculate data for a single letter value graph.
    ''' </summary>
    ''' <param name="p_Samples">All the samples we are using for the calculation</param>
    ''' <param name="p_LetterValueBoxes">Receives data for the letter value graph.</param>
    ''' <param name="p_Outliers">Receives outliers lying outside the outside letter value box.</param>
    Private Shared Sub GetLetterValuesData(ByVal p_Samples() As Double,
            ByRef p_LetterValueBoxes As IEnumerable(Of LetterValueBoxDefinition), ByRef p_Outliers As IEnumerable(Of Double))
        ' The minimum value of the left edge of an inside letter value box
        Dim minXLow As Double
        ' The maximum value of the left edge of an inside letter value box
        Dim maxXLow As Double
        Dim numValues As Integer = If(p_Samples Is Nothing, 0, p_Samples.Count)
        ' With no samples, both ByRef outputs keep whatever they held on entry.
        If numValues = 0 Then
            Return
        End If
        ' A tolerance value to stop plotting letter value boxes. Set to the smallest of:
        '    (1) As many points as we have
        '    (2) Least number of samples in a group is 1% of initial number
        Dim k1 As Integer = CInt(Math.Floor(Math.Log(numValues, 2)) - Math.Max(Math.Floor(Math.Log(numValues * 0.01, 2)), 0) + 1)

        ' (3) The box containing the median should cover an interval that contains
        ' zero about 95% of the time if the sampling distribution of the median was
        ' Gaussian. Compute k for Gaussian distribution with right tail area 0.025.
        ' Duplicated from Java source, whoever wrote it didn't comment any detail as 
        ' to why they did something a certain way
        Dim distHandle As IntPtr = Core.FitLib.DistNew()
        Core.FitLib.DistSetRiskFunction(distHandle, "RiskNormal(0,1)", False)
        Dim tailArea As Double = 0.975
        Dim beta As Double = Core.FitLib.DistPToX(distHandle, tailArea, True)
        Core.FitLib.DistFree(distHandle)
        ' beta is the 97.5% point of the standard normal, about 1.96, so Log2(2 * beta ^ 2) is
        ' about 2.94. For 1000 samples k3 = Floor(9.97 - 2.94) + 1 = 8, which makes k = 8. For
        ' tiny sample counts k3 drops to zero or below, k1 decides, and k is always at least 1.
        Dim k3 As Integer = CInt(Math.Floor(Math.Log(numValues, 2) - Math.Log(2 * beta ^ 2, 2)) + 1)
        ' Use max of options (1) and (2) and option (3)
        Dim k As Integer = Math.Max(k1, k3)
        Dim boxData(0 To k - 1) As LetterValueBoxDefinition

        minXLow = Double.MaxValue
        maxXLow = Double.MinValue

        ' This is the depth of the median, counted from either end of the samples. Each later
        ' depth is Floor(depth + 1) / 2. For 1000 samples the depths are 500.5, 250.5, 125.5, 63,
        ' 32 and so on. A depth never falls below 1, so the indexes stay in range.
        Dim letterDepth As Double = (numValues + 1) / 2.0

        If numValues > 3 Then
            For boxIndex As Integer = 0 To k - 1
                If boxIndex > 0 Then
                    letterDepth = (Math.Floor(letterDepth + 1)) / 2.0
                End If
                ' A whole depth picks one sample, and a half depth averages the two samples around
                ' it. The lower bound counts from the start of p_Samples and the upper bound from
                ' the end, so the bounds are letter values only if p_Samples is in ascending
                ' order.
                If DoubleUtil.IsIntegerDoubleValue(letterDepth, True) Then
                    boxData(boxIndex).LowerBound = p_Samples(CInt(letterDepth) - 1)
                    boxData(boxIndex).UpperBound = p_Samples(numValues - CInt(letterDepth))
                Else
                    ' Else letterDepth = loor + .5
                    Dim lowerIndex As Integer = CInt(Math.Floor(letterDepth)) - 1
                    Dim s1 As Double = p_Samples(lowerIndex)
                    Dim s2 As Double = p_Samples(lowerIndex + 1)
                    boxData(boxIndex).LowerBound = (s1 + s2) / 2.0

                    ' This mirrors the lower pair. For depth 500.5 with 1000 samples, both bounds
                    ' average samples 499 and 500, so the median box has zero width.
                    s2 = p_Samples(numValues - lowerIndex - 2)
                    s1 = p_Samples(numValues - lowerIndex - 1)
                    boxData(boxIndex).UpperBound = (s1 + s2) / 2.0
                End If
                ' Keep track of where the edges of the inside box are.
                minXLow = Math.Min(minXLow, boxData(boxIndex).LowerBound)
                minXLow = Math.Min(minXLow, boxData(boxIndex).UpperBound)
                maxXLow = Math.Max(maxXLow, boxData(boxIndex).LowerBound)
                maxXLow = Math.Max(maxXLow, boxData(boxIndex).UpperBound)
            Next
        Else
            ' We don't have enough data to compute outer edge of the box. Set its
            ' edges arbitrarily to zero.
            For boxIndex As Integer = 0 To k - 1
                boxData(boxIndex).LowerBound = 0
                boxData(boxIndex).UpperBound = 0
            Next
        End If

        ' Make up the outlier array
        Dim outlierArray() As Double = p_Samples.Where(Function(x) x < minXLow Or x > maxXLow).ToArray()
        p_LetterValueBoxes = boxData
        p_Outliers = outlierArray

    End Sub

End Class
