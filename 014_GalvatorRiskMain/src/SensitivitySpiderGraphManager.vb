' Manages a line graph of conditional sensitivity spider lines for one simulated output, one line
' per significant input. The constructor requires an output, makes it curve source 0 and loads
' sensitivity settings. It then restores the graph and settings from a serialized copy or builds a
' new line graph, and applies the axis formats in both cases. On update, UpdateGraph calls
' GetResultsToDisplay, which queries the output's conditional sensitivity results, drops
' insignificant inputs, builds two-row point arrays and makes duplicate names distinct, then loads
' them into the graph's curves. Changing settings, curve sources or the simulation index marks the
' graph dirty for recalculation.
Imports Galvator.DT.Core
Imports Galvator.DT.Simulation
Imports Galvator.DT.Graphing

''' <summary>
''' Sensitivity spider graph
''' </summary>
Public Class SensitivitySpiderGraphManager
    Inherits GraphManager
    Implements IOneDimensionalCurveGraph

#Region " Constructor "

    ''' <summary>
    ''' p_ApplyUserPreferences goes to the base class as is and, negated, to the SensitivitySettings
    ''' constructor.
    ''' </summary>
    Public Sub New( _
            ByVal p_OutputResult As SimulatedResult, _
            Optional ByVal p_ApplyUserPreferences As Boolean = True, _
            Optional ByVal p_SerializedGraph As SerializedGraph = Nothing, _
            Optional ByVal p_DoNotDisposeGraph As Boolean = False)
        MyBase.New(p_OutputResult.Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)

        ' save intended primary result
        If p_OutputResult.IsOutput = False Then
            Throw New ArgumentOutOfRangeException("Graphs requires an output.")
        End If

        ' The output becomes curve source 0, which PrimaryResult and PrimarySimIndex read; on
        ' restore DeserializeGraph appends its references after this entry.
        m_CurveSources.Add(New SimulatedResultReference(p_OutputResult))
        ' These settings stay in use unless DeserializeGraph replaces them from the serialized
        ' options.
        m_SensitivitySettings = New SensitivitySettings(MyBase.Context, Not p_ApplyUserPreferences)

        ' StringServer
        m_StringServer = MyBase.Context.CreateStringServer(LocalizedStringCategory.Charting, "SensitivitySpiderGraphManager")

        Dim l_Graph As LineGraph = Nothing
        Try
            ' Any failure while restoring from the serialized copy is swallowed. Settings or curve
            ' sources already read in that attempt stay in place. A fresh graph is built below
            ' whenever the restore fails.
            If p_SerializedGraph IsNot Nothing Then
                ' create from serialized copy
                l_Graph = DeserializeGraph(p_SerializedGraph)

                CompleteGraphSetup(l_Graph, True)
            End If
        Catch
            ' failed to recreate from serialized copy!
            l_Graph = Nothing
        End Try

        If l_Graph Is Nothing Then
            ' An empty serialization string gives a line graph with no restored state, which
            ' CompleteGraphSetup then prepares as new.
            l_Graph = New LineGraph(GraphUsage.Normal, "", MyBase.Context)

            ' complete generic setup of a new line graph
            CompleteGraphSetup(l_Graph, False)
        End If

        ' set the graph's chart-type specific cell format
        l_Graph.ExcelCellNumberFormat(NumberFormatUsage.StatisticXDimensioned) = "%"

        ' set the graph's chart-type specific title
        l_Graph.XAxis.AutomaticTitleText = m_StringServer.ResourceString("MiscText_GraphXAxisText", Nothing, Nothing, Nothing)

        ' set the graph's chart-type specific cell format
        l_Graph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = p_OutputResult.ExcelNumberFormat
        ' Like the formats above, this is set after either path, so a restored graph follows the
        ' current output's number and date formatting.
        l_Graph.YAxis.DateScaling = p_OutputResult.FormatAsDate

    End Sub

    ''' <summary>
    ''' Only the first ";"-separated options field is read, as sensitivity settings. Each non-null
    ''' curve reference that still resolves against the current simulation results is appended to
    ''' m_CurveSources; the rest are skipped. The graph itself is rebuilt from its own serialization
    ''' string.
    ''' </summary>
    Private Function DeserializeGraph(ByVal p_SerializedGraph As SerializedGraph) As LineGraph
        Dim l_RawOptions() As String = p_SerializedGraph.OptionsSerializationString.Split(CChar(";"))
        If l_RawOptions.Length < 1 Then
            Throw New ArgumentException("SerializedGraph.SerializedOptions")
        End If
        m_SensitivitySettings = SensitivitySettings.CreateFromPersistenceString(l_RawOptions(0))

        For Each l_CurveReference As DynamicModelReference In p_SerializedGraph.CurveReferences
            If l_CurveReference Is Nothing Then
                Continue For
            End If

            ' A null nullable result means the reference no longer matches any current simulation
            ' result.
            Dim l_SimResult As SimulatedResultReference? = l_CurveReference.CreateSimResultReference(Context.SimulationResults)
            If l_SimResult IsNot Nothing Then
                m_CurveSources.Add(l_SimResult.Value)
            End If
        Next

        Return New LineGraph(GraphUsage.Normal, p_SerializedGraph.GraphSerializationString, MyBase.Context)
    End Function

    ''' <summary>
    ''' Returns Nothing before a graph exists. Otherwise the options part is the settings string
    ''' alone, the single field DeserializeGraph reads, and Nothing is passed for the curve
    ''' references.
    ''' </summary>
    Protected Overrides Function ConstructSerializedGraph() As SerializedGraph
        If Graph Is Nothing Then
            Return Nothing
        End If

        Dim l_OptionsSerializationString As String = m_SensitivitySettings.SerializeToString()

        Return New SerializedGraph( _
            l_OptionsSerializationString, _
            Graph.SerializeToString(), _
            Nothing)
    End Function


    ''' <summary>
    ''' Index 0 is always the primary output. Creating the list at declaration lets the constructor
    ''' add to it straight after the base call.
    ''' </summary>
    Private m_CurveSources As List(Of SimulatedResultReference) = New List(Of SimulatedResultReference)

#End Region ' Constructor

#Region " ConditionalSensitivityResults "

    ''' <summary>
    ''' The setter marks the graph dirty, so the next UpdateGraph recalculates with the new
    ''' settings.
    ''' </summary>
    Public Property SensitivitySettings() As SensitivitySettings
        Get
            Return m_SensitivitySettings
        End Get
        Set(ByVal value As SensitivitySettings)
            m_SensitivitySettings = value
            MarkGraphDirty()
        End Set
    End Property

    ''' <summary>
    ''' Get the conditional sensitivity results that meet the specified criteria
    ''' </summary>
    Friend Function GetResultsToDisplay() As List(Of ConditionalSensitivityResult)
        ' Results come back from the output already limited to GraphMaxSpiderLines. Each one is
        ' filtered by its statistic spread, matched to its simulated input and turned into curve
        ' points, and the list stops growing at the maximum. Any failure other than a
        ' GraphCalculationException is reported as a CalculationError.
        Dim l_Result As SimulatedResult = PrimaryResult
        Try
            Dim l_Results As New List(Of ConditionalSensitivityResult)
            ' The maximum is passed to the query and also ends the loop below, so filtering can
            ' leave fewer lines than the maximum.
            Dim l_MaxResults As Integer = m_SensitivitySettings.GraphMaxSpiderLines
            Dim l_CSResults() As Galvator.DT.Simulation.OutputSimResults.ConditionalSensitivityResults = l_Result.GetConditionalSensitivityResults( _
                    m_SensitivitySettings.NumDivisions, _
                    m_SensitivitySettings.Statistic, _
                    m_SensitivitySettings.Percentile, _
                    l_MaxResults)

            ' The output's own statistic is the denominator for each input's relative spread
            ' below.
            Dim l_OutputStat As Double = l_Result.Statistic(m_SensitivitySettings.Statistic, m_SensitivitySettings.Percentile)
            For Each l_CSResult As OutputSimResults.ConditionalSensitivityResults In l_CSResults

                ' A spread below 0.00005 of the output statistic is always skipped, whatever the
                ' threshold setting. For example, with an output statistic of 200 and a spread of
                ' 0.005, the ratio is 0.000025, so that input is dropped.
                If Math.Abs((l_CSResult.MaxStat - l_CSResult.MinStat) / l_OutputStat) < 0.00005 Then
                    Continue For
                ElseIf m_SensitivitySettings.GraphStatChangeThresholdEnabled() AndAlso m_SensitivitySettings.GraphStatChangeThreshold > 0 Then
                    ' A percentage threshold compares the relative spread, but date-formatted
                    ' outputs always use the absolute spread. For example, with a threshold of
                    ' 0.1, an output statistic of 50 and a spread of 4, the ratio 0.08 is below
                    ' 0.1, so the input is skipped.
                    If m_SensitivitySettings.GraphStatChangeThresholdIsPercentage And Not l_Result.FormatAsDate Then
                        If Math.Abs((l_CSResult.MaxStat - l_CSResult.MinStat) / l_OutputStat) < m_SensitivitySettings.GraphStatChangeThreshold Then
                            Continue For
                        End If
                    Else
                        If Math.Abs(l_CSResult.MaxStat - l_CSResult.MinStat) < m_SensitivitySettings.GraphStatChangeThreshold Then
                            Continue For
                        End If
                    End If
                End If

                ' The input is looked up in the same simulation as the output; an input not found
                ' is skipped and does not count toward the maximum.
                Dim l_SimInput As SimulatedInput = l_Result.Parent.SimulatedInputResult(l_CSResult.InputIndex, l_Result.SimulationIndex)
                If l_SimInput Is Nothing Then
                    Continue For
                End If

                Dim l_BinDataList() As OutputSimResults.ConditionalSensitivityResults.BinData = l_CSResult.BinDataList

                Dim l_NumBins As Integer = l_BinDataList.Length
                ' Row 0 holds x, each bin's midpoint on a 0-to-1 scale, and row 1 holds the bin's
                ' statistic. With 4 bins, x is 0.125, 0.375, 0.625 and 0.875, shown as percentages
                ' by the x-axis format.
                Dim l_CurveData(1, l_NumBins - 1) As Double
                For lb As Integer = 0 To l_NumBins - 1
                    l_CurveData(0, lb) = (lb + 0.5) / l_NumBins
                    l_CurveData(1, lb) = l_BinDataList(lb).StatValue
                Next

                Dim l_CSResultObject As New ConditionalSensitivityResult
                l_CSResultObject.Input = l_SimInput
                l_CSResultObject.InputDisplayName = l_SimInput.DescriptionForGraph(False)
                l_CSResultObject.CurveData = l_CurveData
                l_Results.Add(l_CSResultObject)

                If l_Results.Count >= l_MaxResults Then
                    Exit For
                End If
            Next

            ' Append cell addresses to any duplicated names
            Dim l_ResultCount As Integer = l_Results.Count
            ' Compares every pair without regard to case and flags both names of each match, so no
            ' duplicate keeps its bare name. With no results the flag array is empty and neither
            ' loop runs.
            Dim l_CheckList(l_ResultCount - 1) As Boolean
            For i As Integer = 0 To l_ResultCount - 2
                For j As Integer = i + 1 To l_ResultCount - 1
                    If StrComp(l_Results(i).InputDisplayName, l_Results(j).InputDisplayName, CompareMethod.Text) = 0 Then
                        l_CheckList(i) = True
                        l_CheckList(j) = True
                    End If
                Next
            Next

            For i As Integer = 0 To l_ResultCount - 1
                If l_CheckList(i) Then
                    With l_Results(i)
                        ' Each flagged result gets its own input's cell address, in parentheses
                        ' after the name, or as the whole name when the name is empty.
                        Dim l_CellAddress As String = .Input.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell)
                        If String.IsNullOrEmpty(.InputDisplayName) Then
                            .InputDisplayName = l_CellAddress
                        Else
                            .InputDisplayName &= " (" + l_CellAddress + ")"
                        End If
                    End With
                End If
            Next

            Return l_Results

        Catch l_ex As GraphCalculationException
            Throw l_ex
        Catch l_e As Exception
            Throw New GraphCalculationException(Context, GraphCalculationStatus.CalculationError)
        End Try
    End Function

    ''' <summary>
    ''' The getter returns a copy, so editing it changes nothing until it is assigned back. The
    ''' setter copies the list and marks the graph dirty. PrimaryResult and PrimarySimIndex expect
    ''' at least one entry.
    ''' </summary>
    Public Property CurveSources() As List(Of SimulatedResultReference) Implements IOneDimensionalCurveGraph.CurveSources
        Get
            Return New List(Of SimulatedResultReference)(m_CurveSources)
        End Get
        Set(ByVal p_Sources As List(Of SimulatedResultReference))
            m_CurveSources = New List(Of SimulatedResultReference)(p_Sources)
            MarkGraphDirty()
        End Set
    End Property

    ''' <summary>
    ''' Resolves curve source 0 against the context's current simulation results at each call.
    ''' </summary>
    Private ReadOnly Property PrimaryResult() As SimulatedResult
        Get
            Return Context.SimulationResults.SimulatedResult(m_CurveSources(0), -1)
        End Get
    End Property

    ''' <summary>
    ''' The setter keeps the source's type and item and changes only the simulation index. Setting
    ''' the current value returns early without marking the graph dirty.
    ''' </summary>
    Public Property PrimarySimIndex() As Integer
        Get
            Return m_CurveSources(0).SimIndex
        End Get
        Set(ByVal p_Value As Integer)
            If PrimarySimIndex = p_Value Then
                Return
            End If

            m_CurveSources(0) = New SimulatedResultReference(m_CurveSources(0).Type, m_CurveSources(0).ItemIndex, p_Value)
            MarkGraphDirty()
        End Set
    End Property

    ''' <summary>
    ''' The constructor always supplies a LineGraph, so this cast holds for graphs built by this
    ''' class.
    ''' </summary>
    Public ReadOnly Property SensitivityGraph() As LineGraph
        Get
            Return CType(Graph, LineGraph)
        End Get
    End Property

#End Region ' ConditionalSensitivityResults

#Region " Calculations and updates "

    Private m_SensitivitySettings As SensitivitySettings
    Private m_StringServer As StringServer

    ''' <summary>
    ''' Update the graph with the current graphing preferences
    ''' </summary>
    Protected Overrides Sub ApplyGraphingPreferences()
        ' sensitivity impact preferences do not affect the CSA spider graph

        MyBase.ApplyGraphingPreferences()
    End Sub

    ''' <summary>
    ''' Update the contents of the graph.
    ''' </summary>
    Protected Overrides Sub UpdateGraph()

        ' Every exception in the block below, including NoSignificantInputs, ends up as the
        ' graph's error text instead of propagating.
        Dim result As SimulatedResult = Me.PrimaryResult

        Try
            ' Get a list of CS results
            Dim lResultsToDisplay As List(Of ConditionalSensitivityResult) = Me.GetResultsToDisplay()
            ' An empty list is raised as NoSignificantInputs and caught below, so its message
            ' appears on the graph.
            If lResultsToDisplay.Count = 0 Then
                Throw New GraphCalculationException(Context, GraphCalculationStatus.NoSignificantInputs)
            End If

            ' Set title
            Graph.Title.AutomaticMainText = ResultGraphUtilities.StandardTitleText(result, ResultGraphTitlingMode.SingleCurve, Nothing)

            ' Set descriptive text
            Dim lString As String = Nothing
            ' For a percentile the label carries its value, for example a setting of 0.9 gives
            ' "90% " plus the statistic name. The same text goes into every curve's Y panel label.
            If m_SensitivitySettings.Statistic = DistributionStatistic.Percentile Then
                Dim lPct As Double = 100 * m_SensitivitySettings.Percentile
                lString = lPct.ToString + "% " + EnumText.DistributionStatistic(Context, DistributionStatistic.Percentile, False)
            Else
                lString = EnumText.DistributionStatistic(Context, m_SensitivitySettings.Statistic, False)
            End If
            Dim l_ResultDescriptiveText As String = _
                m_StringServer.ResourceString("MiscText_GraphDescription", lString, Nothing, Nothing)

            ' The simulation description is added on a new line only when it is not empty.
            Dim l_SimDescriptiveText As String = ResultGraphUtilities.SimulationDescription(Context, Me.PrimarySimIndex, ResultGraphTitlingMode.SingleCurve, 1)
            If l_SimDescriptiveText <> "" Then
                l_ResultDescriptiveText &= vbCrLf & l_SimDescriptiveText
            End If

            Graph.Title.AutomaticDescriptionText = l_ResultDescriptiveText

            ' Ensure that we have enough curves in the Graph
            For li As Integer = Graph.Curves.Count To Graph.Curves.MaximumAllowed - 1
                Graph.Curves.Add(CurveType.LineCurve, Nothing, "", -1)
            Next

            For li As Integer = 0 To lResultsToDisplay.Count - 1
                Dim lCSResult As ConditionalSensitivityResult = lResultsToDisplay(li)
                With Graph.Curves(li)
                    ' Set the data for this curve
                    Dim l_DataSource As New LineDataSource(lCSResult.CurveData)
                    .ChangeDataSource(l_DataSource, lCSResult.InputDisplayName)

                    ' Hook up legend, header, violation caption
                    .InfoPanelXLabel = m_StringServer.ResourceString("MiscText_GraphPanelXLabel", Nothing, Nothing, Nothing)
                    .InfoPanelYLabel = m_StringServer.ResourceString("MiscText_GraphPanelYLabel", lString, lCSResult.InputDisplayName, Nothing)
                End With
            Next

            ' Null out remaining curves
            For li As Integer = lResultsToDisplay.Count To Graph.Curves.Count - 1
                Graph.Curves(li).ChangeDataSource(Nothing, Nothing)
            Next

            ' set this graph's curves headers colors to blank if the graph has same bin counts for spider lines
            Dim l_NumPointsMin As Integer = Integer.MaxValue
            Dim l_NumPointsMax As Integer = Integer.MinValue
            For Each l_CSResult As ConditionalSensitivityResult In lResultsToDisplay
                Dim l_NumPoints As Integer = l_CSResult.CurveData.GetLength(1)
                If l_NumPoints < l_NumPointsMin Then
                    l_NumPointsMin = l_NumPoints
                End If
                If l_NumPoints > l_NumPointsMax Then
                    l_NumPointsMax = l_NumPoints
                End If
            Next
            Dim l_HeadersMatch As Boolean = l_NumPointsMin = l_NumPointsMax

            ' When all point counts match, curve 0's X header turns white and the other curves
            ' hide their X data. Otherwise curve 0 uses its Y header colour and each curve shows
            ' its own X data.
            Graph.Curves(0).InfoPanelXHeaderColor = If(l_HeadersMatch, Color.White, Graph.Curves(0).InfoPanelYHeaderColor)
            For li As Integer = 1 To lResultsToDisplay.Count - 1
                Graph.Curves(li).InfoPanelXDataSuppressed = l_HeadersMatch
            Next


            ' Error processing done
            Graph.CustomErrorText = Nothing

        Catch lex As Exception
            ' Couldn't update the graph!
            Graph.CustomErrorText = lex.Message

        End Try
    End Sub

#End Region ' Calculations and updates

End Class ' SensitivitySpiderGraphManager
