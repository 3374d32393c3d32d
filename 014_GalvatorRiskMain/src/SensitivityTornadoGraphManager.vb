' Builds and refreshes a sensitivity tornado chart for one or more simulated outputs. The
' constructors fill the curve source list and the sensitivity settings, from arguments, from a
' serialized graph or from a single output, and then hand a TornadoMultiGraph to
' CompleteGraphSetup. UpdateGraph turns the curve sources into results through ResultsList and
' computes bars for each one with GetBarInformation. GetBarInformation picks one of four helpers
' from the settings' calculation method. UpdateGraph then pushes titles, number format, curve data
' sources, colours, bar splitting, baseline and legend onto the chart. Element 0 of m_CurveSources
' is the primary result that several members index directly, so the list must hold at least one
' reference whenever they run, and calculation failures become the chart's error text.
Imports Galvator.DT.Core
Imports Galvator.DT.Simulation
Imports Galvator.DT.Native
Imports Galvator.DT.Graphing
Imports EnumText = Galvator.Language.LanguageInterface.StringCollection


''' <summary>
'''  Manages marshalling of states between dialog and chart control for sensitivity tornado graphing.
''' </summary>
Public Class SensitivityTornadoGraphManager
    Inherits GraphManager
    Implements IOneDimensionalCurveGraph

#Region "Configuration"

    ''' <summary>
    '''  Default constructor; assumes simulations are available in Context (to derive default settings).
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext, 
                   ByVal p_ResultsToGraph As IEnumerable(Of SimulatedResultReference),
                   Optional ByVal p_ApplyUserPreferences As Boolean = True,
                   Optional ByVal p_DoNotDisposeGraph As Boolean = False)
        ' The base constructor runs first, so Context is usable by every following line.
        MyBase.New(p_Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)
        ' Copies the caller's sequence into a private list, so later changes to the caller's
        ' collection do not reach this manager; element 0 becomes the primary result.
        m_CurveSources = New List(Of SimulatedResultReference)(p_ResultsToGraph)
        ' The second argument is the negation of p_ApplyUserPreferences, the same inversion
        ' UpdateGraph uses when it reads graph colours from preferences.
        m_SensitivitySettings = New SensitivitySettings(Me.Context, Not p_ApplyUserPreferences)
        m_StringServer = Context.CreateStringServer(LocalizedStringCategory.DockableWindows, "SensitivityTornadoGraphManager")

        ' An empty serialization string is passed here, whereas DeserializeGraph passes the stored
        ' graph string to the same constructor.
        Dim newGraph As New TornadoMultiGraph(GraphUsage.Normal, "", Context)

        ' The second argument is False on this path and in the other constructor's fallback, and
        ' True only after a successful deserialization.
        Me.CompleteGraphSetup(newGraph, False)
    End Sub


    ''' <summary>
    '''  Graph specific simulated result; attempts to use serialized state data to 
    '''  configure graph (uses default settings if this fails.).
    ''' </summary>
    Public Sub New(ByVal p_SimResult As SimulatedResult, 
                   Optional ByVal p_ApplyUserPreferences As Boolean = True,
                   Optional ByVal p_SerializedGraph As SerializedGraph = Nothing,
                   Optional ByVal p_DoNotDisposeGraph As Boolean = False)
        ' The context is taken from the result itself, so p_SimResult must not be Nothing.
        MyBase.New(p_SimResult.Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)

        ' Only outputs are accepted; every bar calculation reads sensitivity results off an output
        ' and looks up its parent's inputs.
        If Not p_SimResult.IsOutput Then
            Throw New InvalidOperationException("Output Required.")
        End If
        ' The string server and settings are created before deserialization is tried, because
        ' DeserializeGraph may replace m_SensitivitySettings.
        m_StringServer = Context.CreateStringServer(LocalizedStringCategory.DockableWindows, "SensitivityTornadoGraphManager")
        m_SensitivitySettings = New SensitivitySettings(Me.Context, Not p_ApplyUserPreferences)

        'Try to re-initialize from serialized graph
        Dim newGraph As TornadoMultiGraph = Nothing
        ' Any exception from deserializing or from the restored graph's setup sends control to the
        ' default graph for p_SimResult below.
        Try
            If p_SerializedGraph IsNot Nothing Then
                ' DeserializeGraph appends resolved references to m_CurveSources and replaces the
                ' settings as it goes.
                newGraph = Me.DeserializeGraph(p_SerializedGraph)
                Me.CompleteGraphSetup(newGraph, True)
            End If
        Catch
            'Any problems, ignore
            newGraph = Nothing
            ' Discards references that DeserializeGraph may already have added, so the fallback
            ' starts from an empty list and p_SimResult becomes the only, primary curve.
            m_CurveSources.Clear()
        End Try

        'Revert to default settings.
        If newGraph Is Nothing Then
            ' Added to an empty list, so this reference sits at index 0 and is the primary result.
            m_CurveSources.Add(New SimulatedResultReference(p_SimResult))
            newGraph = New TornadoMultiGraph(GraphUsage.Normal, "", Context)
            Me.CompleteGraphSetup(newGraph, False)
        End If
    End Sub


    ''' <summary>
    ''' The options string is split on semicolons and only its first field is read, as the
    ''' sensitivity settings; for example, a string with three fields yields three elements and the
    ''' last two are ignored.
    ''' </summary>
    Private Function DeserializeGraph(ByVal p_SerializedGraph As SerializedGraph) As TornadoMultiGraph
        ' deserialize the options
        Dim options() As String = p_SerializedGraph.OptionsSerializationString.Split(New Char(){";"c})

        If options.Length < 1 Then
            Throw New ArgumentException("SerializedOptions") 
        End If

        ' Replaces the default settings created by the constructor, so a stored graph keeps its
        ' calculation method and thresholds.
        Me.m_SensitivitySettings = SensitivitySettings.CreateFromPersistenceString(options(0))

        ' deserialize the curves
        For Each d As DynamicModelReference In p_SerializedGraph.CurveReferences
            ' Null references are skipped rather than treated as errors.
            If d Is Nothing Then
                Continue For
            End If

            ' The result is nullable; references that cannot be resolved against the current
            ' simulation results are dropped silently, which can leave the list empty.
            Dim x = d.CreateSimResultReference(Me.Context.SimulationResults)
            If x.HasValue Then
                Me.m_CurveSources.Add(x.Value)
            End If
        Next
        ' With none left there is no primary result; the constructor then builds a new graph of its output.
        If Me.m_CurveSources.Count = 0 Then Throw New ArgumentException("SerializedGraph.CurveReferences")

        ' deserialize the underlying Graph object
        Return New TornadoMultiGraph(GraphUsage.Normal, p_SerializedGraph.GraphSerializationString, Context)
    End Function


    ''' <summary>
    ''' Mirrors DeserializeGraph: the settings string becomes the options string, whose first
    ''' semicolon field is read back, and the curve references are converted to model references
    ''' against the current results.
    ''' </summary>
    Protected Overrides Function ConstructSerializedGraph() As SerializedGraph
        Dim serializedGraph As SerializedGraph
        ' With no graph attached there is nothing to persist, and Nothing is returned.
        If Graph Is Nothing Then
            serializedGraph = Nothing
        Else
            Dim graphSerialized As String = m_SensitivitySettings.SerializeToString()
            serializedGraph = New SerializedGraph(graphSerialized, Graph.SerializeToString(), _
                                                  DynamicModelReference.CreateFromSimResultReference(m_CurveSources, Context.SimulationResults))
        End If
        Return serializedGraph
    End Function


    ''' <summary>
    '''  Current calucation/format approach. 
    ''' </summary>
    Public Property SensitivitySettings() As SensitivitySettings
        Get
            Return m_SensitivitySettings
        End Get

        Set(ByVal value As SensitivitySettings)
            ' This is a reference comparison, so assigning the same instance leaves the graph
            ' clean, while a different instance with equal contents still marks it dirty.
            If value Is m_SensitivitySettings Then Exit Property
            m_SensitivitySettings = value
            MarkGraphDirty()
        End Set
    End Property


    ''' <summary>
    ''' Output simulated results to display.
    ''' </summary>
    Public Property CurveSources() As List(Of SimulatedResultReference) Implements IOneDimensionalCurveGraph.CurveSources
        Get
            ' The getter returns a copy, so editing the returned list changes nothing until it is
            ' assigned back through the setter.
            Return New List(Of SimulatedResultReference)(Me.m_CurveSources)
        End Get
        Set(ByVal value As List(Of SimulatedResultReference))
            ' Copies the assigned list; it must hold at least one reference, because
            ' PrimaryResult, PrimarySimIndex and ResultsList all index element 0.
            Me.m_CurveSources = New List(Of SimulatedResultReference)(value)
            Me.MarkGraphDirty()
        End Set
    End Property


    ''' <summary>
    '''  Type of output result currently being displayed (held in m_CurveSources to allow us
    '''  to convert from an SR reference to an SR object).
    ''' </summary>
    Private ReadOnly Property PrimaryResult() As SimulatedResult
        Get
            ' Resolves the reference at index 0 to a live result, so this throws if m_CurveSources
            ' is empty.
            Return Me.Context.SimulationResults.SimulatedResult(Me.m_CurveSources(0), -1)
        End Get
    End Property

    ''' <summary>
    '''  Index of simulation; -1 allowed (montage or background shading).
    ''' </summary>
    ''' <value>The new value.</value>
    ''' <returns>The current value.</returns>
    Public Property PrimarySimIndex() As Integer
        Get
            ' Reads the simulation index stored in the primary reference; -1 makes ResultsList
            ' graph the output across several simulations.
            Return Me.m_CurveSources(0).SimIndex
        End Get
        Set(ByVal Value As Integer)
            ' Setting the current value is a no-op and does not dirty the graph.
            If Me.PrimarySimIndex = Value Then Exit Property
            ' The primary reference is rebuilt with the same type and item index, and only its
            ' simulation index changes.
            Me.m_CurveSources(0) = New SimulatedResultReference(Me.m_CurveSources(0).Type, Me.m_CurveSources(0).ItemIndex, Value)
            Me.MarkGraphDirty()
        End Set
    End Property

#End Region

    '.............................................................................................................

#Region "Bar Info Calculations"

    ''' <summary>
    ''' Checks run in order: the parent has inputs, then some inputs kept samples, then the
    ''' method-specific bars, then a non-empty result. Any exception other than
    ''' GraphCalculationException, including the unknown-format case, surfaces as CalculationError,
    ''' so callers see only GraphCalculationException.
    ''' </summary>
    Public Function GetBarInformation(ByVal p_OutputResult As SimulatedResult) As List(Of TornadoBar)
        Try
            If p_OutputResult.Parent.NumInputs = 0 Then
                Throw New GraphCalculationException(Me.Context, GraphCalculationStatus.NoInputs)
            End If

            If p_OutputResult.Parent.NumInputsWithSavedSamples = 0 Then
                Throw New GraphCalculationException(Me.Context, GraphCalculationStatus.NoCollectedInputs)
            End If

            '> What calc type is this?
            Dim calcMethod = Me.m_SensitivitySettings.CalculationMethod
            Dim graphData As List(Of TornadoBar)
            ' Both regression formats share one helper; the flag chooses mapped values over
            ' standardized coefficients.
            Select Case calcMethod
                Case SensitivityTornadoFormat.CorrelationCoefficients
                    graphData = GetBarInformation_Correlation(p_OutputResult)

                Case SensitivityTornadoFormat.RegressionCoefficients
                    graphData = GetBarInformation_Regression(p_OutputResult, False)

                Case SensitivityTornadoFormat.RegressionMappedValues
                    graphData = GetBarInformation_Regression(p_OutputResult, True)

                Case SensitivityTornadoFormat.ContributionToVariance
                    graphData = GetBarInformation_ContributionToVariance(p_OutputResult)

                Case SensitivityTornadoFormat.ChangeInOutputStatistic
                    graphData = GetBarInformation_ChangeInOutputStatistic(p_OutputResult)
        
                Case Else
                    Throw New ArgumentOutOfRangeException("Format")
            End Select

            ' When every candidate was filtered out or had no matching input, this gives a
            ' NoSignificantInputs status instead of an empty chart.
            If graphData.Count = 0 Then
                Throw New GraphCalculationException(Me.Context, GraphCalculationStatus.NoSignificantInputs)
            End If

            ' Names are made unique before tagging; the tags depend only on input and output
            ' indexes, not on names.
            ResultGraphUtilities.UniquifyTornadoBarNames(Context, graphData)

            ' mark up the bars with data so that we can support hit testing
            ' on a curve level.
            Dim resultIndex = p_OutputResult.ItemIndex
            ' Each bar is tagged with the input in the output's own simulation as source and the
            ' output as destination, so a hit on a bar identifies that input/output pair.
            For Each bar As TornadoBar In graphData
                Dim dstId = New SimulatedResultReference(p_OutputResult)
                Dim srcId = New SimulatedResultReference(SimulatedResultReferenceType.SimulatedInput, bar.InputIndex, p_OutputResult.SimulationIndex)
                bar.HitTestTag = New TwoDSimulatedResultReference(Me.Context, srcId, dstId)
            Next

            Return graphData
        Catch gce As GraphCalculationException
            ' Status exceptions pass through unchanged, keeping their specific status for the
            ' error text.
            Throw gce
        Catch ex As Exception
            ' The original exception's details are discarded; only the generic CalculationError
            ' status reaches the chart.
            Throw New GraphCalculationException(Me.Context, GraphCalculationStatus.CalculationError)
        End Try
    End Function


    ''' <summary>
    ''' Build graph info for correlation coefficients method
    ''' </summary>
    ''' <param name="p_SimResult">Identifies output of current interest</param>
    ''' <returns>Collection of tornado bars describe graph</returns>
    Private Function GetBarInformation_Correlation(ByVal p_SimResult As SimulatedResult) As List(Of TornadoBar)
        ' Bars follow the order in which GetCorrelationResults returns them, and coefficients
        ' whose magnitude is below 0.0005 are skipped; for example, 0.0004 is dropped and -0.0006
        ' is kept as a negative bar.
        Dim retVal As New List(Of TornadoBar)
        'Cached settings
        Dim maxInputs As Integer = Me.m_SensitivitySettings.GraphMaxTornadoBars

        'Correlation
        Dim correlationResults = p_SimResult.GetCorrelationResults()
        ' Missing correlation results are reported as NotEnoughData rather than producing no bars.
        If correlationResults Is Nothing Then Throw New GraphCalculationException(Me.Context, GraphCalculationStatus.NotEnoughData)

        For Each correlation As OutputSimResults.CorrelationResult In correlationResults
            ' Filter insignificant variables
            If Math.Abs(correlation.CorrCoeff) < 0.0005 Then Continue For

            Dim siminput As SimulatedInput
            ' The input is looked up in the same simulation as the output; inputs not found are
            ' skipped and take no bar slot.
            siminput = p_SimResult.Parent.SimulatedInputResult(correlation.InputIndex, p_SimResult.SimulationIndex)
            If siminput IsNot Nothing Then
                retVal.Add(New TornadoBar(correlation.InputIndex, siminput.Name(True), correlation.CorrCoeff))
                ' The count grows only when a bar is added, so with a maximum of 3 the loop stops
                ' after the third kept bar, however many were skipped.
                If retVal.Count >= maxInputs Then Exit For
            End If
        Next

        Return retVal
    End Function


    ''' <summary>
    ''' Build graph info for Regression Residuals
    ''' </summary>
    ''' <param name="p_OutputResult">Identifies output of current interest</param>
    ''' <returns>Collection of tornado bars describe graph</returns>
    Private Function GetBarInformation_Regression(ByVal p_OutputResult As SimulatedResult, ByVal p_UseMappedValue As Boolean) As List(Of TornadoBar)
        ' Coefficients are requested ordered by standardized coefficient, and the filter below
        ' always tests StandardizedB, even when mapped values are displayed.
        Dim retVal As New List(Of TornadoBar)
        'Cached settings
        Dim maxInputs As Integer = Me.m_SensitivitySettings.GraphMaxTornadoBars

        'Regression
        Dim stepwiseRegressionResultsLocal As OutputSimResults.StepwiseRegressionResults
        stepwiseRegressionResultsLocal = p_OutputResult.GetStepwiseRegressionResults(OutputSimResults.StepwiseRegressionResults.OrderMethod.stdBCoeff)
        ' A bad regression status throws here, before any coefficient is read.
        GraphCalculationException.ThrowIfBadRegressionsResultsStatus(p_OutputResult, stepwiseRegressionResultsLocal.Status)

        For Each regressionCoeff As OutputSimResults.StepwiseRegressionResults.RegressionCoeffs In stepwiseRegressionResultsLocal.Coeffs
            ' Filter insignificant variables
            If Math.Abs(regressionCoeff.StandardizedB) < 0.0005 Then Continue For

            Dim siminput As SimulatedInput = p_OutputResult.Parent.SimulatedInputResult(regressionCoeff.InputIndex, p_OutputResult.SimulationIndex)
            If siminput IsNot Nothing Then
                ' The bar value is either the mapped value or the standardized coefficient, chosen
                ' by p_UseMappedValue; the 0.0005 filter has already used StandardizedB.
                retVal.Add(New TornadoBar(regressionCoeff.InputIndex, siminput.Name(True), If(p_UseMappedValue, regressionCoeff.Mapped, regressionCoeff.StandardizedB)))
                If retVal.Count >= maxInputs Then Exit For
            End If
        Next

        Return retVal
    End Function

    ''' <summary>
    ''' Build graph info for Cont to Variance
    ''' </summary>
    ''' <param name="p_OutputResult">Identifies output of current interest</param>
    ''' <returns>Collection of tornado bars describe graph</returns>
    Private Function GetBarInformation_ContributionToVariance(ByVal p_OutputResult As SimulatedResult) As List(Of TornadoBar)
        ' Coefficients are requested ordered by their sum-of-squares fraction, but insignificance
        ' is still judged by StandardizedB, as in the regression helper.
        Dim retVal As New List(Of TornadoBar)
        'Cached settings
        Dim maxInputs As Integer = Me.m_SensitivitySettings.GraphMaxTornadoBars

        'Variance Contribution
        Dim regressionResult As OutputSimResults.StepwiseRegressionResults
        regressionResult = p_OutputResult.GetStepwiseRegressionResults(OutputSimResults.StepwiseRegressionResults.OrderMethod.sssrFraction)
        GraphCalculationException.ThrowIfBadRegressionsResultsStatus(p_OutputResult, regressionResult.Status)

        For Each regressionCoeff As OutputSimResults.StepwiseRegressionResults.RegressionCoeffs In regressionResult.Coeffs
            ' Filter insignificant variables
            If Math.Abs(regressionCoeff.StandardizedB) < 0.0005 Then Continue For

            Dim siminput As SimulatedInput = p_OutputResult.Parent.SimulatedInputResult(regressionCoeff.InputIndex, p_OutputResult.SimulationIndex)

            If siminput IsNot Nothing Then
                ' The bar length is the coefficient's SssrFraction, for example 0.237.
                Dim variancePercent = regressionCoeff.SssrFraction

                ' With direction enabled, the sign comes from the output's Spearman correlation
                ' with the input; for example, a fraction of 0.237 with a negative correlation
                ' becomes a bar of -0.237.
                If m_SensitivitySettings.GraphContToVarianceUseDirection Then
                    If p_OutputResult.Correlation(SampleCorrelationType.Spearman, siminput) < 0 Then
                        variancePercent = -variancePercent
                    End If
                End If

                ' The label is a tab followed by the absolute fraction as a percentage with one
                ' decimal, so both 0.237 and -0.237 show as 23.7%; the decimal separator follows
                ' the current culture.
                retVal.Add(New TornadoBar(regressionCoeff.InputIndex, siminput.Name(True), variancePercent, _
                                          vbTab & (100 * Math.Abs(variancePercent)).ToString("N1") & "%"))
                If retVal.Count >= maxInputs Then Exit For
            End If
        Next

        Return retVal
    End Function

    ''' <summary>
    ''' Build graph info for Change in Output Statistic
    ''' </summary>
    ''' <param name="p_SimResult">Identifies output of current interest</param>
    ''' <returns>Collection of tornado bars describe graph</returns>
    Private Function GetBarInformation_ChangeInOutputStatistic(ByVal p_SimResult As SimulatedResult) As List(Of TornadoBar)
        ' Bars come from conditional statistics of the output over NumDivisions divisions of each
        ' input, and maxInputs is also passed to the results request.
        Dim retVal As New List(Of TornadoBar)

        'Cached settings
        Dim maxInputs As Integer = Me.m_SensitivitySettings.GraphMaxTornadoBars

        'Extremes
        Dim sensitivityResults = p_SimResult.GetConditionalSensitivityResults(Me.m_SensitivitySettings.NumDivisions, Me.m_SensitivitySettings.Statistic, Me.m_SensitivitySettings.Percentile, maxInputs)

        ' The base statistic uses the same statistic and percentile as the conditional results, so
        ' the relative spreads below compare like with like.
        Dim baseStat = Me.ConditionalBaseValue(p_SimResult)
        For Each sensitivity As OutputSimResults.ConditionalSensitivityResults In sensitivityResults
            ' Drops inputs whose relative spread is below 0.00005 of the base; for example, a
            ' minimum of 98 and a maximum of 102 with a base of 100 gives 0.04 and is kept.
            If Math.Abs((sensitivity.MaxStat - sensitivity.MinStat) / baseStat) < 0.00005 Then
                Continue For
            End If

            ' The user threshold applies only when it is enabled and strictly positive.
            If Me.m_SensitivitySettings.GraphStatChangeThresholdEnabled AndAlso Me.m_SensitivitySettings.GraphStatChangeThreshold > 0.0 Then
                ' Outputs formatted as dates always use the absolute test; otherwise, with a
                ' percentage threshold of 0.05, a minimum of 98 and a maximum of 102 on a base of
                ' 100 gives 0.04 and the bar is dropped.
                If Me.m_SensitivitySettings.GraphStatChangeThresholdIsPercentage And Not p_SimResult.FormatAsDate Then
                    ' percentage difference between two statistics
                    If (Math.Abs((sensitivity.MaxStat - sensitivity.MinStat) / baseStat) < Me.m_SensitivitySettings.GraphStatChangeThreshold) Then
                        Continue For
                    End If
                Else
                    ' absolute difference between two statistics
                    If (Math.Abs(sensitivity.MaxStat - sensitivity.MinStat) < Me.m_SensitivitySettings.GraphStatChangeThreshold) Then
                        Continue For
                    End If
                End If
            End If

            Dim siminput As SimulatedInput = p_SimResult.Parent.SimulatedInputResult(sensitivity.InputIndex, p_SimResult.SimulationIndex)
            If siminput IsNot Nothing Then
                Dim tempShading As TornadoBarShadingStyle
                ' Shading is computed only when split bars are on and the DecisionTools pack is
                ' licensed, the same condition UpdateGraph uses to enable bar splitting. A
                ' Spearman value of at least 0.15 is Positive, one of at most -0.15 is Negative,
                ' and anything between is None.
                If Me.m_SensitivitySettings.GraphStatChangeSplitBars AndAlso Me.Context.PackFeatureIsLicensed(PackFeature.DecisionTools) Then

                    Dim spear As Double = p_SimResult.Correlation(SampleCorrelationType.Spearman, siminput)
                    If spear >= 0.15 Then
                        tempShading = TornadoBarShadingStyle.Positive
                    ElseIf spear <= -0.15 Then
                        tempShading = TornadoBarShadingStyle.Negative
                    Else
                        tempShading = TornadoBarShadingStyle.None
                    End If
                End If
                ' Unlike the other helpers, each bar carries the minimum and maximum conditional
                ' statistic rather than a single value.
                retVal.Add(New TornadoBar(sensitivity.InputIndex, siminput.Name(True), sensitivity.MinStat, sensitivity.MaxStat, tempShading, Nothing, Nothing))
                If retVal.Count >= maxInputs Then Exit For
            End If
        Next

        Return retVal
    End Function

#End Region

    '.............................................................................................................

#Region "Graphing Code"

    ''' <summary>
    '''  Which value do we baseline at?
    ''' </summary>
    Private ReadOnly Property ConditionalBaseValue(ByVal p_SimResult As SimulatedResult) As Double
        Get
            ' The output's statistic at the configured percentile; UpdateGraph also uses it as the
            ' split-bar baseline for the primary result.
            Return p_SimResult.Statistic(Me.m_SensitivitySettings.Statistic, Me.m_SensitivitySettings.Percentile)
        End Get
    End Property


    ''' <summary>
    ''' Both constructors hand a TornadoMultiGraph to CompleteGraphSetup; DirectCast throws
    ''' InvalidCastException if Graph holds any other type.
    ''' </summary>
    Public ReadOnly Property SensitivityGraph() As TornadoMultiGraph
        Get
            Return DirectCast(Me.Graph, TornadoMultiGraph)
        End Get
    End Property


    ''' <summary>
    ''' Adds nothing to the base preferences; the tornado colours are read in UpdateGraph instead.
    ''' </summary>
    Protected Overrides Sub ApplyGraphingPreferences()
        MyBase.ApplyGraphingPreferences()
    End Sub


    ''' <summary>
    ''' Update graph
    ''' </summary>
    Protected Overrides Sub UpdateGraph()
        ' These three lines run outside the Try, so a failure resolving the results, such as an
        ' empty curve source list, escapes UpdateGraph instead of becoming error text.
        Dim tornadoGraph As TornadoMultiGraph = Me.SensitivityGraph
        Dim primarySimResult As SimulatedResult = Me.PrimaryResult
        Dim results = Me.ResultsList

        Try
            ' One titling mode, derived from the whole result list, drives the title, the
            ' simulation description and every curve description.
            Dim resultTitlingMode As ResultGraphTitlingMode = ResultGraphUtilities.DetermineResultGraphTitlingMode(results)

            ' graph titling
            Me.Graph.Title.AutomaticMainText = ResultGraphUtilities.StandardTitleText(primarySimResult, resultTitlingMode, m_StringServer.ResourceString("MiscText_GraphTitle", Nothing, Nothing, Nothing))

            ' graph description
            Dim description = ""
            ' For the statistic-change method the description names the statistic; for example, a
            ' percentile setting of 0.9 yields "90% " followed by the localized percentile name.
            Select Case Me.m_SensitivitySettings.CalculationMethod
                Case SensitivityTornadoFormat.CorrelationCoefficients
                    description = m_StringServer.ResourceString("MiscText_GraphDescription_CorrelationCoefficients", Nothing, Nothing, Nothing)
                Case SensitivityTornadoFormat.RegressionCoefficients
                    description = m_StringServer.ResourceString("MiscText_GraphDescription_RegressionCoefficients", Nothing, Nothing, Nothing)
                Case SensitivityTornadoFormat.RegressionMappedValues
                    description = m_StringServer.ResourceString("MiscText_GraphDescription_RegressionMappedValues", Nothing, Nothing, Nothing)
                Case SensitivityTornadoFormat.ContributionToVariance
                    description = m_StringServer.ResourceString("MiscText_GraphDescription_ContributionToVariance", Nothing, Nothing, Nothing)
                Case SensitivityTornadoFormat.ChangeInOutputStatistic
                    Dim StatisticName As String
                    If Me.m_SensitivitySettings.Statistic = DistributionStatistic.Percentile Then
                        StatisticName = (100 * Me.m_SensitivitySettings.Percentile).ToString & "% " & EnumText.DistributionStatistic(Context, DistributionStatistic.Percentile, False)
                    Else
                        StatisticName = EnumText.DistributionStatistic(Context, Me.m_SensitivitySettings.Statistic, False)
                    End If
                    description = m_StringServer.ResourceString("MiscText_GraphDescription_ChangeInOutputStatistic", StatisticName, Nothing, Nothing)
            End Select
            ' The simulation description goes on a new line, and only when it is not empty.
            Dim simulationDescription As String = ResultGraphUtilities.SimulationDescription(Context, Me.PrimarySimIndex, resultTitlingMode, results.Count)
            If simulationDescription IsNot Nothing AndAlso simulationDescription <> "" Then
                description = String.Concat(description, vbCrLf, simulationDescription)
            End If
            tornadoGraph.Title.AutomaticDescriptionText = description

            ' build graph format string and output result necessary data
            Dim graphFormatString As String = Nothing
            ' Coefficient methods show three decimals and contribution to variance shows percent.
            ' Mapped values use the output's own number format except for date outputs, which fall
            ' back to three decimals, and the statistic change always uses the output's format.
            Select Case Me.m_SensitivitySettings.CalculationMethod
                Case SensitivityTornadoFormat.CorrelationCoefficients
                    graphFormatString = "0.000"
                Case SensitivityTornadoFormat.RegressionCoefficients
                    graphFormatString = "0.000"
                Case SensitivityTornadoFormat.RegressionMappedValues
                    graphFormatString = If(primarySimResult.FormatAsDate, _
                                           "0.000", _
                                           Me.PrimaryResult.ExcelNumberFormat)
                Case SensitivityTornadoFormat.ContributionToVariance
                    graphFormatString = "%"
                Case SensitivityTornadoFormat.ChangeInOutputStatistic
                    graphFormatString = Me.PrimaryResult.ExcelNumberFormat
            End Select
            CType(tornadoGraph, Graph).ExcelCellNumberFormat(NumberFormatUsage.StatisticXDimensioned) = graphFormatString

            ' Always set the DateScaling flag based on the primary result.
            tornadoGraph.XAxis.DateScaling = (Me.m_SensitivitySettings.CalculationMethod = SensitivityTornadoFormat.ChangeInOutputStatistic And primarySimResult.FormatAsDate)

            ' reconstruct bar/curve MultiGraph information (which we can then project down to a RationalBarInfo-accessible format
            ' and distribute to data series)
            Dim graphData(results.Count - 1) As List(Of TornadoBar)
            ' GetBarInformation throws on failure, so one failing result stops the whole update
            ' and its message becomes the chart's error text.
            For statIndex As Integer = 0 To results.Count - 1
                graphData(statIndex) = GetBarInformation(results(statIndex))
            Next
            ' All per-result bar lists are combined under the same maximum bar count that each
            ' helper used.
            Dim multiBars As New TornadoBarCollection(graphData, Me.m_SensitivitySettings.GraphMaxTornadoBars)

            ' reconstitute bar/curve MultiGraph information into tornado graph
            For currStat As Integer = 0 To Me.Graph.Curves.MaximumAllowed - 1
                ' Create the curve if necessary (and initialize it on assignment)
                If tornadoGraph.Curves.Count <= currStat Then
                    ' Curves are created on demand up to the graph's maximum, so every slot exists
                    ' before it is assigned.
                    tornadoGraph.Curves.Add(CurveType.TornadoMultiCurve, Nothing, "", -1)
                End If

                ' Slots beyond the number of results have their data source cleared in the Else
                ' branch, so stale curves from an earlier update disappear.
                If currStat < results.Count Then
                    'make a data source out of all the bars that are associated with this statistic result
                    Dim statToDisplay = results(currStat)
                    ' The second flag is True only for correlation and regression coefficients,
                    ' and the third is True for every method except the statistic change.
                    Dim dataSource As TornadoDataSource = ResultGraphUtilities.CreateTornadoDataSource(multiBars(currStat), _
                                                                                                       Me.m_SensitivitySettings.CalculationMethod = SensitivityTornadoFormat.CorrelationCoefficients Or _
                                                                                                       Me.m_SensitivitySettings.CalculationMethod = SensitivityTornadoFormat.RegressionCoefficients, _
                                                                                                       Not (Me.m_SensitivitySettings.CalculationMethod = SensitivityTornadoFormat.ChangeInOutputStatistic))

                    ' Initialize this curve with this data series.
                    tornadoGraph.Curves(currStat).ChangeDataSource(DirectCast(dataSource, DataSource), _
                                                                   ResultGraphUtilities.StandardCurveDescription(statToDisplay, resultTitlingMode))
                Else
                    tornadoGraph.Curves(currStat).ChangeDataSource(Nothing, Nothing)
                End If
            Next

            ' The colour, baseline and splitting options below are set only when curve 0 is a
            ' TornadoMultiCurve.
            If Not TypeOf (tornadoGraph.Curves(0)) Is TornadoMultiCurve Then
                Exit Sub
            End If

            'Tornado options
            Dim multiCurve As TornadoMultiCurve = DirectCast(tornadoGraph.Curves(0), TornadoMultiCurve)
            ' Both colours read preferences with the same inverted flag that the constructors pass
            ' to SensitivitySettings.
            multiCurve.AutomaticColor = Me.Context.Preferences.Graphing(AutomaticGraphColor.TornadoSensitivityBarPrimary, Not Me.ApplyUserPreferences)
            multiCurve.AutomaticComplementaryColor = Me.Context.Preferences.Graphing(AutomaticGraphColor.TornadoSensitivityBarComplementary, Not Me.ApplyUserPreferences)

            ' Splitting is allowed only for the statistic change, and it is enabled only when
            ' split bars are also on and DecisionTools is licensed, matching the shading condition
            ' in the bar helper.
            tornadoGraph.BarSplittingAllowed = Me.m_SensitivitySettings.CalculationMethod = SensitivityTornadoFormat.ChangeInOutputStatistic
            tornadoGraph.BarSplittingEnabled = Me.m_SensitivitySettings.CalculationMethod = SensitivityTornadoFormat.ChangeInOutputStatistic _
                                      And (Me.m_SensitivitySettings.GraphStatChangeSplitBars AndAlso Me.Context.PackFeatureIsLicensed(PackFeature.DecisionTools))

            ' The baseline stays NaN unless splitting is enabled, in which case it is the primary
            ' result's base statistic.
            Dim baselineValue As Double = Double.NaN
            If tornadoGraph.BarSplittingEnabled Then
                baselineValue = Me.ConditionalBaseValue(primarySimResult)
            End If
            multiCurve.BaselineValue = baselineValue

            ' The legend appears when more than one result is graphed, or when split bars are
            ' active.
            tornadoGraph.Legend.Visible = (results.Count > 1) _
                                   OrElse (Me.m_SensitivitySettings.CalculationMethod = SensitivityTornadoFormat.ChangeInOutputStatistic _
                                   And (Me.m_SensitivitySettings.GraphStatChangeSplitBars AndAlso Me.Context.PackFeatureIsLicensed(PackFeature.DecisionTools)))

            ' A successful update clears any error text left by an earlier failed calculation.
            tornadoGraph.CustomErrorText = Nothing
        Catch gce As GraphCalculationException
            ' Calculation problems are shown as text on the chart instead of propagating to the
            ' caller.
            tornadoGraph.CustomErrorText = gce.Message
        End Try
    End Sub


    ''' <summary>
    '''  List of simulated results to display as curves.
    ''' </summary>
    Private Function ResultsList() As List(Of SimulatedResult)
        ' There are three modes. The statistic change graphs only the primary result. A primary
        ' simulation index of -1 graphs the primary output in the first completed simulations, up
        ' to 10: 14 completed gives simulations 0 to 9, and 3 gives 0 to 2, with the other curve
        ' sources ignored. Otherwise the primary result is followed by each remaining curve
        ' source.
        Dim retVal As New List(Of SimulatedResult)
        Dim primaryRef As SimulatedResultReference = m_CurveSources(0)

        If m_SensitivitySettings.CalculationMethod = SensitivityTornadoFormat.ChangeInOutputStatistic Then
            retVal.Add(Context.SimulationResults.SimulatedResult(primaryRef, -1))
        ElseIf PrimarySimIndex = -1 Then
            For simIndex As Integer = 0 To Math.Min(Context.SimulationResults.NumCompletedSimulations, 10) - 1
                retVal.Add(Context.SimulationResults.SimulatedResult(True, primaryRef.ItemIndex, simIndex))
            Next
        Else
            For curveIndex As Integer = 0 To m_CurveSources.Count - 1
                Dim curveRef As SimulatedResultReference = m_CurveSources(curveIndex)
                If curveIndex = 0 Then
                    retVal.Add(Context.SimulationResults.SimulatedResult(curveRef, -1))
                Else
                    Dim curveSimIndex As Integer = curveRef.SimIndex
                    If curveSimIndex = -1 Then
                        ' A secondary curve with no simulation of its own inherits the primary's;
                        ' for example, a primary in simulation 2 makes a -1 curve resolve in
                        ' simulation 2.
                        curveSimIndex = primaryRef.SimIndex
                    End If
                    retVal.Add(Context.SimulationResults.SimulatedResult(True, curveRef.ItemIndex, curveSimIndex))
                End If
            Next
        End If

        Return retVal
    End Function

#End Region

    '.............................................................................................................

#Region "Member objects"

    ''' <summary>
    ''' Set by both constructors, replaced by DeserializeGraph or the property setter, and read by
    ''' every bar helper and by UpdateGraph.
    ''' </summary>
    Private m_SensitivitySettings As SensitivitySettings

    ''' <summary>
    '''  List of results to graph
    ''' </summary>
    Private m_CurveSources As New List(Of SimulatedResultReference)

    ''' <summary>
    ''' Supplies the localized title and description text for UpdateGraph and is created in both
    ''' constructors.
    ''' </summary>
    Private m_StringServer As StringServer

#End Region

End Class
