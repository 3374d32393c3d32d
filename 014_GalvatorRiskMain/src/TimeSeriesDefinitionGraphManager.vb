Option Infer Off
Option Explicit On


Imports Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' This class builds a forecast trend chart from a time-series definition. Curves 0..2 are the
''' constructed centre line and bands, and the sample path and historical curves are added or
''' removed on demand.
''' </summary>
Public Class TimeSeriesDefinitionGraphManager
    Inherits GraphManager

    ''' <summary>
    ''' Strings used for generating graph titles, etc.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_StringServer As StringServer

    ' The graph manager works off of an underlying "constructed" summary trend graph.
    ' These indices are accessor values to the various elements of the constructed summary trend graph.  Since
    ' the graph is constructor into the underlying data block in a known order and the interface doesn't allow
    ' reordering (and cannot be used in that manner), these constants are manually enforced throughout this object.
    Private Const INDEX_CENTER_LINE As Integer = 0
    Private Const INDEX_INNER_BAND As Integer = 1
    Private Const INDEX_OUTER_BAND As Integer = 2

    ' The absolute maximum number of historical path values that we'll consider graphing.  This is a safety
    ' value to ensure that the code doesn't try to graph 2 billion historicals.
    Public Const TS_GRAPH_MAX_HISTORICAL_PATH As Integer = 2000

    ''' <summary>
    ''' The distribution to configure
    ''' </summary>
    ''' <remarks></remarks>
    Private m_UseModelInput As Boolean
    Private m_SourceModelInput As ModelInput

    Private m_SourceDefinition As TSDefinition

    ''' <summary>
    ''' The number of largest time value to include on the graph; i.e. the largest T
    ''' value displayed on the graph.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_NumberOfTimePeriods As Integer

    ''' <summary>
    ''' The smallest T value at which the forecast begins.  Historical
    ''' data starts at 1, and both the single-sample path and the forecast
    ''' begin here.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ForecastStartsAt As Integer = 1

    ''' <summary>
    ''' True if the graph should appear as an "animation".  In other words, the
    ''' vertical range axis will not resize automatically.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_AnimationIsOn As Boolean

    ''' <summary>
    ''' Historical data to display on the graph
    ''' </summary>
    ''' <remarks></remarks>
    Private m_HistoricalData As Double()

    ''' <summary>
    ''' The smallest index at which the historical data starts.  This is a 1-based
    ''' index (i.e., 1 is the smallest possible index).
    ''' </summary>
    ''' <remarks></remarks>
    Private m_HistoricalDataStartAt As Integer = 1

    ''' <summary>
    ''' If true, the historical path is shown (if available).  If false,
    ''' the historical path, even if available, is NOT shown.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ShowHistoricalPath As Boolean = True

    ''' <summary>
    ''' If true, the sample path is shown (if available).  If false,
    ''' the sample path, even if available, is NOT shown.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ShowSamplePath As Boolean = True

    ''' <summary>
    ''' Determines the title format
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum TitleFormat
        None
        NameModelTransformations
        NameFunction
        [Default]
    End Enum

    ''' <summary>
    ''' Determines the title format
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Title As TitleFormat

    ''' <summary>
    ''' This graph type allows greater flexibility than normal on the matter of sample path color and style,
    ''' allowing both the automatic and manual values to be set (like it is possible for the historical).
    ''' </summary>
    ''' <remarks></remarks>
    Private m_SamplePathFormattingIsAutomatic As Boolean
    ''' <summary>
    ''' Automatic and manual formatting are kept side by side so that either one can be restored
    ''' when the curve is re-created.
    ''' </summary>
    Private m_SamplePathAutomaticColor As Color
    Private m_SamplePathAutomaticWidth As LineWidth
    Private m_SamplePathAutomaticStyle As LineStyle
    Private m_SamplePathColor As Color
    Private m_SamplePathWidth As LineWidth
    Private m_SamplePathStyle As LineStyle

    ''' <summary>
    ''' Format for historical path line
    ''' </summary>
    ''' <remarks></remarks>
    Private m_HistoricalPathFormattingIsAutomatic As Boolean
    Private m_HistoricalPathAutomaticColor As Color
    Private m_HistoricalPathAutomaticWidth As LineWidth
    Private m_HistoricalPathAutomaticStyle As LineStyle
    Private m_HistoricalPathColor As Color
    Private m_HistoricalPathWidth As LineWidth
    Private m_HistoricalPathStyle As LineStyle

    ''' <summary>
    ''' The main sample path curve, or null if it does not exist
    ''' </summary>
    ''' <remarks></remarks>
    Private m_SamplePathCurve As GraphCurve

    ''' <summary>
    ''' The main historical path curve, or null if it does not exist
    ''' </summary>
    ''' <remarks></remarks>
    Private m_HistoricalPathCurve As GraphCurve

    ''' <summary>
    ''' If true, we are currently in the middle of some operation during which we should 
    ''' not involve our data sources (typically, a dialog).
    ''' </summary>
    ''' <remarks></remarks>
    Private m_FreezeDataSources As Boolean

    ''' <summary>
    ''' Constructor for the graph manager.  A blank graph is created for you.  No data sources are automatically attached.
    ''' Prior to doing anything with this object, you need to add data sources to it.
    ''' </summary>
    ''' <param name="p_Context"></param>
    ''' <param name="p_ApplyUserPreferences">(Optional) If false, internal defaults are chosen for certain formatting
    ''' parameters instead of the user preferences</param>
    ''' <param name="p_GraphSerializationString">(Optional but usually required) The SerializationString passed in during
    ''' serialization.  Can be null for nothing, though you should later call the DefaultRegisterLocalFunction() to set
    ''' the graph up for the provided local function.</param>
    ''' <param name="p_DoNotDisposeGraph">(Optional) Default is False. If True, the Dispose function will not dispose the Graph.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal p_Context As RiskContext, _
                   Optional ByVal p_ApplyUserPreferences As Boolean = True, _
                   Optional ByVal p_GraphSerializationString As String = Nothing, _
                   Optional ByVal p_DoNotDisposeGraph As Boolean = False)
        MyBase.New(p_Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)
        m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Graphing, "TimeSeriesDefinitionGraph")

        ' Attempt to initialize from a serialized object.  Keep track of the hidden "data source" as well as the
        ' hidden "Graph" object for the superclass.
        Dim OriginalGraph As SummaryTrendGraph = Nothing
        ' If the serialized graph cannot be parsed or set up, OriginalGraph is Nothing and a default
        ' graph is built below.
        If (Not String.IsNullOrEmpty(p_GraphSerializationString)) Then
            Try
                OriginalGraph = New SummaryTrendGraph(GraphUsage.Normal, p_GraphSerializationString, _
                                                      p_Context)
                Me.CompleteGraphSetup(OriginalGraph, True)
            Catch
                OriginalGraph = Nothing
            End Try
        End If

        ' Default to a normal setup and hidden data source, if required.
        If (OriginalGraph Is Nothing) Then
            OriginalGraph = New SummaryTrendGraph(GraphUsage.Normal, Nothing, p_Context)
            Me.CompleteGraphSetup(OriginalGraph, False)
        End If
        ' Default colours and styles are loaded on both paths. Passing Not
        ' p_ApplyUserPreferences selects the internal defaults over the user's.
        Me.GetDefaultColorsAndStyles(Me.Context.Preferences.Graphing, Not p_ApplyUserPreferences)
    End Sub

    ''' <summary>
    ''' Controls whether the source data comes from a distribution defined in a MODELINPUT
    ''' or an "independent" SourceDefinition.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SourceModelInput() As ModelInput
        Get
            ' Setting one source switches the mode. The other source's value is kept but is
            ' not returned while it is inactive.
            Return If(m_UseModelInput, m_SourceModelInput, Nothing)
        End Get
        Set(ByVal Value As ModelInput)
            m_SourceModelInput = Value
            m_UseModelInput = True
            Me.MarkGraphDirty()
        End Set
    End Property

    ''' <summary>
    ''' Sets the source time series definition.  This must be set for automatic updates.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SourceDefinition() As TSDefinition
        Get
            ' In model-input mode the definition is rebuilt from the cell formula on every
            ' read, so callers read it once and keep the result.
            If (Not m_UseModelInput) Then Return m_SourceDefinition
            ' Drill in to the input to get the underlying definition.
            Dim ModelInputAsLocalFunction As String = SourceModelInput.LocalFunction
            ' Using disposes the parsed formula once the definition has been built.
            Using ParsedLocalFunc As New Galvator.DT.ParseExcelFormula.ParsedExcelFormula(SourceModelInput.Context.NativeContext, True, ModelInputAsLocalFunction)
                ' Only the first function flagged as a time-series distribution is used, and
                ' any others in the formula are ignored.
                Dim FirstLevelFunction As Galvator.DT.ParseExcelFormula.ParsedExcelFormula.RiskFunction = ParsedLocalFunc.RiskFunctions.FirstOrDefault(Function(func) func.Token.Types.HasFlag(Galvator.DT.ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskTimeSeriesFunction))
                Return TSDefinition.DefinitionFromFormula(SourceModelInput.Context, SourceModelInput.Cell, FirstLevelFunction)
            End Using
        End Get
        Set(ByVal Value As TSDefinition)
            m_SourceDefinition = Value
            m_UseModelInput = False
            Me.MarkGraphDirty()
        End Set
    End Property

    ''' <summary>
    ''' Controls the largest time period to consider for the graph.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property NumberOfTimePeriods() As Integer
        Get
            Return m_NumberOfTimePeriods
        End Get
        Set(ByVal Value As Integer)
            m_NumberOfTimePeriods = Value
            Me.MarkGraphDirty()
        End Set
    End Property

    ''' <summary>
    ''' Controls the smallest time period at which the forecast starts.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ForecastStartsAt() As Integer
        Get
            Return m_ForecastStartsAt
        End Get
        Set(ByVal value As Integer)
            m_ForecastStartsAt = value
            MarkGraphDirty()
        End Set
    End Property

    ''' <summary>
    ''' Controls whether the graph should appear as an animation.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AnimationIsOn() As Boolean
        Get
            Return m_AnimationIsOn
        End Get
        Set(ByVal Value As Boolean)
            ' The graph is marked dirty only on an actual change, so repeated assignments of
            ' the same value cost nothing.
            If (Value <> m_AnimationIsOn) Then
                m_AnimationIsOn = Value
                Me.MarkGraphDirty()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set this value to assign a time series of historical data
    ''' to the graph.  This data is ALWAYS assumed to start at index 
    ''' 1 (i.e., the 1st element is paired up with T=1).  This data
    ''' is never resampled or grabbed from other sources.  This data
    ''' need not extend all the way to the forecast start.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HistoricalData() As Double()
        Get
            Return m_HistoricalData
        End Get
        Set(ByVal Value As Double())
            m_HistoricalData = Value
            Me.MarkGraphDirty()
        End Set
    End Property

    ''' <summary>
    ''' Used to (optionally) specify a starting point for historical data.  The default is index 1,
    ''' (e.g., the first element of the HistoricalData array represents results at 1), but other values
    ''' are possible (for example, the last element of the HistoricalData array represents the value at
    ''' (ForecastStartsAt-1).
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HistoricalDataStartAt As Integer
        Get
            Return m_HistoricalDataStartAt
        End Get
        Set(value As Integer)
            m_HistoricalDataStartAt = value
            MarkGraphDirty()
        End Set
    End Property

    ''' <summary>
    ''' If true, the historical path is shown (if available).  If false,
    ''' the historical path, even if available, is NOT shown.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ShowHistoricalPath() As Boolean
        Get
            Return m_ShowHistoricalPath
        End Get
        Set(ByVal Value As Boolean)
            m_ShowHistoricalPath = Value
            Me.MarkGraphDirty()
        End Set
    End Property

    ''' <summary>
    ''' If true, the sample path is shown (if available).  If false,
    ''' the sample path, even if available, is NOT shown.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ShowSamplePath() As Boolean
        Get
            Return m_ShowSamplePath
        End Get
        Set(ByVal Value As Boolean)
            m_ShowSamplePath = Value
            Me.MarkGraphDirty()
        End Set
    End Property

    ''' <summary>
    ''' Controls how the title is formatted
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Title() As TitleFormat
        Get
            Return m_Title
        End Get
        Set(ByVal Value As TitleFormat)
            m_Title = Value
            Me.MarkGraphDirty()
        End Set
    End Property

    ''' <summary>
    ''' If True, no data sources are updated or accessed until this property is set to False, at which time an Update is automatically
    ''' done to load the most recent information.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FreezeDataSources() As Boolean
        Get
            Return m_FreezeDataSources
        End Get
        Set(value As Boolean)
            Dim WasFrozen As Boolean = m_FreezeDataSources
            m_FreezeDataSources = value
            If WasFrozen And Not value Then
                MarkGraphDirty()
                Update()
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is the underlying constructed graph object as built by this object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SummaryGraph As SummaryTrendGraph
        Get
            ' The constructor always supplies a SummaryTrendGraph, so this cast holds.
            Return DirectCast(Me.Graph, SummaryTrendGraph)
        End Get
    End Property

#Region "Formatting and preferences"

    ''' <summary>
    ''' Applies whatever formatting preferences are supported by this graph manager
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ApplyGraphingPreferences()
        MyBase.ApplyGraphingPreferences()

        ' Formatting the central surface and boundaries
        With Me.SummaryGraph
            Dim Pref As GraphingPreferences = Context.Preferences.Graphing
            .CenterlineStatistic = Pref.TrendCenterline
            .InnerBandRange = Pref.TrendInnerRange
            .OuterBandRange = Pref.TrendOuterRange

            ' This is being done automatically for now
            Me.SummaryGraph.Curves(INDEX_CENTER_LINE).AutomaticLineWidth = LineWidth.Medium
            .Legend.Visible = Pref.TrendDisplayLegend
        End With
    End Sub

    ''' <summary>
    ''' Gets all the default colors/styles/etc that are used in this graph.  Whenever possible, automatic formats
    ''' are used instead of manual formats from within this object.
    ''' </summary>
    ''' <param name="p_GraphPreferences"></param>
    ''' <remarks></remarks>
    Private Sub GetDefaultColorsAndStyles(ByVal p_GraphPreferences As GraphingPreferences, _
                                          ByVal p_GetInternalDefault As Boolean)
        ' Get default user colors (or internal ones, if we chose to get the internal defaults)
        Dim SamplePathDefaultColor As Color = p_GraphPreferences(AutomaticGraphColor.TrendSamplePath, _
                                                                 p_GetInternalDefault)
        Dim HistoricalPathDefaultColor As Color = p_GraphPreferences(AutomaticGraphColor.TrendHistoricalData, _
                                                                     p_GetInternalDefault)
        ' Automatic formatting is the starting state. The manual fields are seeded with the
        ' same defaults, so switching to manual starts from the default look.
        m_SamplePathFormattingIsAutomatic = True
        m_SamplePathAutomaticColor = SamplePathDefaultColor
        m_SamplePathAutomaticWidth = LineWidth.Medium
        m_SamplePathAutomaticStyle = LineStyle.Solid
        m_SamplePathColor = SamplePathDefaultColor
        m_SamplePathWidth = LineWidth.Medium
        m_SamplePathStyle = LineStyle.Solid

        ' Set colors and styles for historical path
        m_HistoricalPathFormattingIsAutomatic = True
        m_HistoricalPathAutomaticColor = HistoricalPathDefaultColor
        m_HistoricalPathAutomaticWidth = LineWidth.Medium
        m_HistoricalPathAutomaticStyle = LineStyle.Solid
        m_HistoricalPathColor = HistoricalPathDefaultColor
        m_HistoricalPathWidth = LineWidth.Medium
        m_HistoricalPathStyle = LineStyle.Solid
    End Sub

#End Region

    ''' <summary>
    ''' Use this to determine the first index (NOT the index) of the forecast
    ''' </summary>
    ''' <param name="p_Definition"></param>
    ''' <param name="p_Dataset">Representative dataset (at least an empty array)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetForecastStartIndex(p_Definition As TSDefinition, p_Dataset As Double()) As Integer
        ' This returns how many synchronization values lie before the forecast start.
        ' LastValue returns all of them, FirstValue returns none, and None throws, so callers
        ' must exclude None.
        Select Case p_Definition.Synchronization
            Case TSDefinition.SynchronizationType.LastValue
                Return p_Dataset.Length

            Case TSDefinition.SynchronizationType.FirstValue
                Return 0

            Case TSDefinition.SynchronizationType.AnyValue
                ' A missing SyncIndex behaves like FirstValue.
                Return If(p_Definition.SyncIndex Is Nothing, 0, _
                          p_Definition.GetResolvedSyncIndex(p_Dataset.Length))

            Case Else
                Throw New ArgumentOutOfRangeException("SynchronizationType")
        End Select
    End Function

    ''' <summary>
    ''' Performs the process of generating the histories and forecasts, performing estimations based on them,
    ''' and putting the results in the graph.  Can throw exceptions, so wrap your call in a try/catch block.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub UpdateGraph()
        ' No data sources will be altered at this point
        If (Me.FreezeDataSources) Then
            ' While frozen, only the axis formatting, the sample-path autoscaling flag and the
            ' title are refreshed. The forecast and the curves keep their current data.
            Me.UpdateGraphWithoutDataSources()
            Exit Sub
        End If

        ' The two graph types are interchangeable, so just grab all the data from one and allow it to interact
        ' with the other.  This avoids a LOT of stupid copy-and-paste coding.
        Dim SummaryGraph As SummaryTrendGraph = Me.SummaryGraph

        Try
            ' Determine which definition we're using.
            Dim SourceMI As ModelInput = Me.SourceModelInput
            Dim SourceDef As TSDefinition = Me.SourceDefinition
            If (Not SourceMI Is Nothing) Then
                Me.SummaryGraph.XAxis.DateScaling = SourceModelInput.UseDateFormatting
                Me.SummaryGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticXDimensioned) = SourceModelInput.Cell.NumberFormat

            End If


            ' Get the forecasting parameters.
            Dim ForecastParametersNative As Double()
            Try
                ForecastParametersNative = SourceDef.GetResolvedParameters
            Catch ex As Exception
                ' No parameters, log it and move on and hope we have enough data.
                Throw New Exception(m_StringServer.ResourceString("Message_UnableToGraphTimeSeries"))
            End Try

            ' Get the time series transformations.
            Dim ForecastTSNative As Galvator.DT.Native.TimesSeries.DataTransformations = SourceDef.GetTransformationNative(False)


            ' Calculate the forecast size and the size of the historical dataset
            Dim ForecastEndsAt As Integer = Math.Min(Me.NumberOfTimePeriods, 500)
            ' This count is inclusive. For example, ForecastStartsAt = 10 and an end of 500
            ' give 491 periods. It is zero or negative when the start lies past the end, and
            ' then no forecast is generated.
            Dim ForecastCount As Integer = ForecastEndsAt - Me.ForecastStartsAt + 1
            Dim HistoricalRangeToUse As Double()
            Dim HistoricalStartToUse As Integer

            ' Derive historical sample path, ensure the data is well within limits before caching it.
            ' Unless otherwise specified, we'll take the LAST data
            If (Me.ShowHistoricalPath AndAlso Not Me.HistoricalData Is Nothing) Then
                Dim HD As IEnumerable(Of Double) = Me.HistoricalData
                Dim HSI As Integer = HistoricalDataStartAt
                ' Cull if necessary.  Does the same thing for first and last data.
                Dim Val As Integer = (-TS_GRAPH_MAX_HISTORICAL_PATH + 1) - HSI
                If Val > 0 Then
                    HSI += Val
                    HD = HD.Skip(Val).ToArray
                End If
                ' Cull last data only.
                Val = HSI + HD.Count - TS_GRAPH_MAX_HISTORICAL_PATH
                If Val > 0 Then
                    HD = HD.Take(HD.Count - Val).ToArray
                End If
                ' ToArray always builds a new array, so later edits to the HistoricalData
                ' array do not reach the graph until the next update.
                HistoricalRangeToUse = HD.ToArray
                HistoricalStartToUse = HSI
            ElseIf (Me.ShowHistoricalPath AndAlso SourceDef.Synchronization <> TSDefinition.SynchronizationType.None) Then
                HistoricalRangeToUse = SourceDef.GetResolvedSyncData(False, TS_GRAPH_MAX_HISTORICAL_PATH, _
                                                                     False, Nothing)
                ' Places the synchronization data so that it ends where the forecast begins.
                ' For LastValue with ForecastStartsAt = 10 and 4 sync values, the start is 10
                ' - 4 = 6, so history covers T = 6..9. FirstValue gives 0, so history starts
                ' at T = 10 and overlaps the forecast.
                HistoricalStartToUse = ForecastStartsAt - GetForecastStartIndex(SourceDef, HistoricalRangeToUse)
            Else
                ' This is an empty array rather than Nothing, because the Length checks below
                ' and the bounds test in ForecastToSummaryDataSource both read it.
                HistoricalRangeToUse = New Double() {}
                HistoricalStartToUse = 1
            End If

            ' Generate the histories and the forecasts.  A single-data-point forecast offers no value, so we want to
            ' avoid doing it.  Throw an error.
            Dim MainForecast As System.Tuple(Of TimeSeries.Forecast, Double())
            If (ForecastCount > 0) Then
                Try
                    ' Use N-1 because we ALREADY have the 0th value (the Starting point).
                    MainForecast =
                        TimeSeries.TimeSeries.GenerateTimeSeriesWithAtRiskParameters(SourceDef.Model, _
                                                                                     ForecastParametersNative, _
                                                                                     ForecastTSNative, _
                                                                                     ForecastCount, _
                                                                                     New Double() {0.01, 0.05, 0.1, 0.25, 0.5, 0.75, 0.9, 0.95, 0.99}, _
                                                                                     Nothing, _
                                                                                     Me.ShowSamplePath)
                Catch ex As Exception
                    Throw New Exception(m_StringServer.ResourceString("Message_UnableToGraphTimeSeries"))
                End Try
            Else
                ' Item1 is Nothing here, but ForecastToSummaryDataSource only reads the
                ' forecast when the end is at or after the start. That is exactly the case
                ' where ForecastCount > 0.
                MainForecast = New System.Tuple(Of TimeSeries.Forecast, Double())(Nothing, Nothing)
            End If

            ' Generate the results into the forecast data and put it in the graph.
            Dim SDS As SummaryDataSource = _
                Me.ForecastToSummaryDataSource(MainForecast.Item1, Me.ForecastStartsAt, ForecastEndsAt, _
                                               HistoricalRangeToUse, HistoricalStartToUse)
            SummaryGraph.GlobalDataSource = SDS

            ' Get the sample path
            ' (See note in DistributionEditorTSHelperControl regarding the X-axis ranging on animations)
            If (Me.ShowSamplePath AndAlso ForecastCount > 0) Then
                ' Element 0 of the sample path is plotted at ForecastStartsAt, lining it up
                ' with the first forecast period.
                Me.SamplePathData = PrepareLineDataSource(MainForecast.Item2, Me.ForecastStartsAt)
                ' The setter above creates m_SamplePathCurve when given data, so this must
                ' follow it. During animation the sample path is left out of range-axis
                ' autoscaling.
                m_SamplePathCurve.ExcludeFromRangeAxisAutoscaling = Me.AnimationIsOn
            Else
                Me.SamplePathData = Nothing
            End If

            ' An empty history removes the historical curve rather than drawing an empty one.
            If (HistoricalRangeToUse.Length > 0) Then
                Me.HistoricalPathData = PrepareLineDataSource(HistoricalRangeToUse, HistoricalStartToUse)
            Else : Me.HistoricalPathData = Nothing
            End If

            ' Add the overlay labels (or clear them)
            Dim Labels As Dictionary(Of Integer, String) = CreateTrendOverlayLabels(SourceDef)
            SDS.SetTrendOverlayLabels(Labels)

            ' Update the title
            Me.UpdateGraphTitle(SummaryGraph, SourceDef)

            ' Set up the automatic colors for cells in the main (created) graph.
            ' We'll reinvent this for the time being because we don't want to rebuild EVERY time just to change
            ' a color.
            Dim Pref As GraphingPreferences = Context.Preferences.Graphing
            ' These indices rely on the fixed order of the constructed curves. The colours are
            ' re-read from preferences on each update.
            SummaryGraph.Curves(INDEX_CENTER_LINE).AutomaticColor = Pref(AutomaticGraphColor.TrendCenterline, Not Me.ApplyUserPreferences)
            ' Same ordering rule, for the inner band.
            SummaryGraph.Curves(INDEX_INNER_BAND).AutomaticColor = Pref(AutomaticGraphColor.TrendInnerBand, Not Me.ApplyUserPreferences)
            ' Same ordering rule, for the outer band.
            SummaryGraph.Curves(INDEX_OUTER_BAND).AutomaticColor = Pref(AutomaticGraphColor.TrendOuterBand, Not Me.ApplyUserPreferences)

            ' The error text is cleared only after every step has succeeded.
            SummaryGraph.CustomErrorText = Nothing
        Catch ex As Exception
            ' Failures are shown as error text on the graph instead of propagating to the
            ' caller.
            SummaryGraph.CustomErrorText = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Used to update just pieces of the graph without updating the data sources.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateGraphWithoutDataSources()
        Dim SummaryGraph As SummaryTrendGraph = Me.SummaryGraph

        Try
            Dim SourceMI As ModelInput = Me.SourceModelInput
            Dim SourceDef As TSDefinition = Me.SourceDefinition
            If (SourceMI IsNot Nothing) Then SummaryGraph.XAxis.DateScaling = SourceModelInput.UseDateFormatting
            If (SourceMI IsNot Nothing) Then SummaryGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticXDimensioned) = SourceModelInput.Cell.NumberFormat

            ' See Note below in this sub regarding horizontal autoranging during animations
            If (Me.ShowSamplePath AndAlso m_SamplePathCurve IsNot Nothing) Then
                m_SamplePathCurve.ExcludeFromRangeAxisAutoscaling = Me.AnimationIsOn
            End If

            ' Update the title
            Me.UpdateGraphTitle(SummaryGraph, SourceDef)

            SummaryGraph.CustomErrorText = Nothing
        Catch ex As Exception
            SummaryGraph.CustomErrorText = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Performs title update
    ''' </summary>
    ''' <param name="p_Graph"></param>
    ''' <param name="p_Definition"></param>
    ''' <remarks></remarks>
    Private Sub UpdateGraphTitle(ByVal p_Graph As SummaryTrendGraph, ByVal p_Definition As TSDefinition)
        ' Any other format, including None, blanks both title lines.
        Select Case Me.Title
            Case TitleFormat.NameModelTransformations
                p_Graph.Title.AutomaticMainText = p_Definition.GraphTitle(True)
                ' The subtitle includes the sync range only in this format. NameFunction shows
                ' the function text instead.
                p_Graph.Title.AutomaticDescriptionText = Me.GraphSubtitle(p_Definition, True)

            Case TitleFormat.NameFunction
                ' Note that the sync range is not involved in the function, so we're not going to show it
                p_Graph.Title.AutomaticMainText = p_Definition.GraphTitle(False)
                p_Graph.Title.AutomaticDescriptionText = p_Definition.ExcelFunction(True, True)

            Case Else
                p_Graph.Title.AutomaticMainText = ""
                p_Graph.Title.AutomaticDescriptionText = ""

        End Select
    End Sub

    ''' <summary>
    ''' Update method in case the calling entity changed the way the sample path is formatted.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ChangeSamplePath()
        MarkGraphDirty()
        Update()
    End Sub

    ''' <summary>
    ''' This accessor generates or changes the sample path on the graph
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SamplePathData() As LineDataSource
        Get
            Return TryCast(m_SamplePathCurve?.DataSource, LineDataSource)
        End Get
        Set(ByVal value As LineDataSource)
            ' Remove any prior curve
            If (value Is Nothing) Then
                If (m_SamplePathCurve IsNot Nothing) Then
                    ' The curve's current formatting is saved before removal, so a later
                    ' re-creation restores any manual formatting the user applied.
                    m_SamplePathFormattingIsAutomatic = m_SamplePathCurve.FormattingIsAutomatic
                    m_SamplePathColor = m_SamplePathCurve.Color
                    m_SamplePathWidth = m_SamplePathCurve.LineWidth
                    m_SamplePathStyle = m_SamplePathCurve.LineStyle
                    SummaryGraph.Curves.RemoveAt(m_SamplePathCurve.Index)
                    m_SamplePathCurve = Nothing
                End If
                Exit Property
            End If

            ' Set or create the curve.
            If (m_SamplePathCurve Is Nothing) Then
                m_SamplePathCurve = SummaryGraph.Curves.Add(CurveType.LineCurve, value, m_StringServer.ResourceString("CurveDescription_SamplePath"))
                ' The automatic values are always stored on the new curve, so switching back
                ' to automatic later has them. Manual values are applied only when formatting
                ' is not automatic.
                m_SamplePathCurve.AutomaticColor = m_SamplePathAutomaticColor
                m_SamplePathCurve.AutomaticLineWidth = m_SamplePathAutomaticWidth
                m_SamplePathCurve.AutomaticLineStyle = m_SamplePathAutomaticStyle
                If (m_SamplePathFormattingIsAutomatic) Then
                    m_SamplePathCurve.FormattingIsAutomatic = True
                Else
                    m_SamplePathCurve.Color = m_SamplePathColor
                    m_SamplePathCurve.LineWidth = m_SamplePathWidth
                    m_SamplePathCurve.LineStyle = m_SamplePathStyle
                End If
            Else
                ' Reusing the existing curve keeps its formatting, and only the data changes.
                m_SamplePathCurve.ChangeDataSource(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' This accessor generates or changes the historical path on the graph
    ''' </summary>
    ''' <remarks></remarks>
    Private Property HistoricalPathData() As LineDataSource
        Get
            Return TryCast(m_HistoricalPathCurve?.DataSource, LineDataSource)
        End Get
        Set(ByVal value As LineDataSource)
            ' Remove any prior curve
            If (value Is Nothing) Then
                If (m_HistoricalPathCurve IsNot Nothing) Then
                    ' This follows the same save-before-remove rule as the sample path, so the
                    ' historical formatting survives the curve being hidden and shown again.
                    m_HistoricalPathFormattingIsAutomatic = m_HistoricalPathCurve.FormattingIsAutomatic
                    m_HistoricalPathColor = m_HistoricalPathCurve.Color
                    m_HistoricalPathWidth = m_HistoricalPathCurve.LineWidth
                    m_HistoricalPathStyle = m_HistoricalPathCurve.LineStyle
                    SummaryGraph.Curves.RemoveAt(m_HistoricalPathCurve.Index)
                    m_HistoricalPathCurve = Nothing
                End If
                Exit Property
            End If

            ' Set or create the curve.
            If (m_HistoricalPathCurve Is Nothing) Then
                m_HistoricalPathCurve = Me.SummaryGraph.Curves.Add(CurveType.LineCurve, value, m_StringServer.ResourceString("CurveDescription_Historical"))
                ' This follows the same pattern as the sample path: automatic values are
                ' always set and manual values only when chosen.
                m_HistoricalPathCurve.AutomaticColor = m_HistoricalPathAutomaticColor
                m_HistoricalPathCurve.AutomaticLineWidth = m_HistoricalPathAutomaticWidth
                m_HistoricalPathCurve.AutomaticLineStyle = m_HistoricalPathAutomaticStyle
                If (m_HistoricalPathFormattingIsAutomatic) Then
                    m_HistoricalPathCurve.FormattingIsAutomatic = True
                Else
                    m_HistoricalPathCurve.Color = m_HistoricalPathColor
                    m_HistoricalPathCurve.LineWidth = m_HistoricalPathWidth
                    m_HistoricalPathCurve.LineStyle = m_HistoricalPathStyle
                End If
            Else
                m_HistoricalPathCurve.ChangeDataSource(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Convert a TS forecast to a Graphing Summary object, which we will later
    ''' describe in the dataset.  The "Forecast" object is a summary of a large
    ''' number of historical outputs.  The GraphingSummary is used to describe
    ''' the data you want to show, including the historical sample path.  We need
    ''' to make sure the historical sample path gets preserved.  So, we need
    ''' to put it in at the beginning.
    '''
    ''' This original historical sample path must be read from the variable cells.
    ''' </summary>
    ''' <param name="p_Forecast">A time series forecast{...}.  This is a null reference
    ''' if the forecast was not performed.</param>
    ''' <param name="p_ForecastStartsAt">Starting T point to use (inclusive) for all
    ''' subsequent arrays</param>
    ''' <param name="p_ForecastEndsAt">Ending T point to use (inclusive)</param>
    ''' <param name="p_HistoricalPath">Starting 1-D array of the historical sample path.
    ''' The historical sample path is associated directly with this array, and must show
    ''' us how far this extends.  If GraphingSummaryHistoricalDataStartAt is not 1, then
    ''' actual T values will be associated with array entries.  For example, the first data
    ''' point (index 0) of the GraphingSummaryHistoricalData represents the value at
    ''' T=GraphingSummaryHistoricalDataStartAt.  Stated on other terms, the maximum
    ''' index of the array is (p_ForecastStartsAt-1-GraphingSummaryHistoricalDataStartAt).
    ''' The historical array MUST be at least 1 cell long or no historical array is allowed.</param>
    ''' <param name="p_HistoricalPathStartsAt">Delineates the first point on the data source associated
    ''' with the historical sample path.</param>
    ''' <remarks></remarks>
    Private Function ForecastToSummaryDataSource(ByVal p_Forecast As TimeSeries.Forecast, _
                                                 ByVal p_ForecastStartsAt As Integer, _
                                                 ByVal p_ForecastEndsAt As Integer, _
                                                 ByVal p_HistoricalPath As Double(), _
                                                 ByVal p_HistoricalPathStartsAt As Integer) As SummaryDataSource
        ' Fill in all the historical data.  This part is very inefficient since it involves
        ' multiple copies of the historical data (one from the input to the pre-data buffer, and then a 
        ' second from the predata buffer to the graphing summary data source).  However, for the 
        ' sake of simplifying the graphing approach, I'm not going to worry about this for now.
        ' We may worry later, maybe.  Don't make two paths, time is impacted enough because now two
        ' paths have to be monitored now.  This code is more likely to contain subtle bugs with the two paths.
        Dim PreData(0, p_ForecastEndsAt - 1) As SummaryStatistics

        ' We'll use a single "double" value at all points in time
        Dim PrevHistData As Double

        ' Prepopulate the first portion of the data source that contains the historical data.
        For i As Integer = 0 To Math.Min(p_ForecastStartsAt - 2, p_ForecastEndsAt - 1)
            ' There are two possibilies when we get a value: 
            '    1) The indexed doesn't work out and the number is out of bounds
            '    2) The indexed value has no data (this is a fatal error)
            ' We need to handle these separately
            Dim HistIndex As Integer = (i + 1) - p_HistoricalPathStartsAt
            ' HistIndex maps T = i+1 onto the historical array. With a history start of 3, T =
            ' 5 reads element 2. T values with no historical value become NaN, and history at
            ' T <= 0 or at T >= the forecast start never enters the summary; it appears only
            ' on the separate historical curve.
            If (HistIndex >= 0) AndAlso (HistIndex < p_HistoricalPath.Length) Then
                PrevHistData = p_HistoricalPath(HistIndex)
            Else
                PrevHistData = Double.NaN
            End If

            ' Every statistic at a historical point equals the single observed value and the
            ' standard deviation is 0. This collapses the centre line and both bands onto the
            ' history.
            PreData(0, i).Mean = PrevHistData
            PreData(0, i).Mode = PrevHistData
            PreData(0, i).Minimum = PrevHistData
            PreData(0, i).Maximum = PrevHistData
            PreData(0, i).StdDeviation = 0
            PreData(0, i).P1 = PrevHistData
            PreData(0, i).P5 = PrevHistData
            PreData(0, i).P10 = PrevHistData
            PreData(0, i).P25 = PrevHistData
            PreData(0, i).P50 = PrevHistData
            PreData(0, i).P75 = PrevHistData
            PreData(0, i).P90 = PrevHistData
            PreData(0, i).P95 = PrevHistData
            PreData(0, i).P99 = PrevHistData
        Next

        ' Prepopulate the forecast data itself.  Offset one into the array for now.  We've already assigned T=0
        ' to the final value from the HistoricalDataArray.  Still indexing from 0, of course.
        If (p_ForecastEndsAt >= p_ForecastStartsAt) Then
            ' p_Forecast is not Nothing here. UpdateGraph passes Nothing only when
            ' ForecastCount <= 0, which means the end lies before the start.
            Dim Mean As Double() = p_Forecast.Mean
            Dim Mode As Double() = p_Forecast.Mode
            Dim Min As Double() = p_Forecast.Min
            Dim Max As Double() = p_Forecast.Max
            Dim p01 As Double() = p_Forecast.Percentiles(0.01)
            Dim p05 As Double() = p_Forecast.Percentiles(0.05)
            Dim p10 As Double() = p_Forecast.Percentiles(0.1)
            Dim p25 As Double() = p_Forecast.Percentiles(0.25)
            Dim p50 As Double() = p_Forecast.Percentiles(0.5)
            Dim p75 As Double() = p_Forecast.Percentiles(0.75)
            Dim p90 As Double() = p_Forecast.Percentiles(0.9)
            Dim p95 As Double() = p_Forecast.Percentiles(0.95)
            Dim p99 As Double() = p_Forecast.Percentiles(0.99)
            Dim StdDev As Double() = p_Forecast.StdDevs

            ' Note: we're getting the index in the current range.  But the index in the 
            ' distribution runs on.  So we start a few indices higher.
            For InputIndex As Integer = p_ForecastStartsAt - 1 To p_ForecastEndsAt - 1
                ' Forecast arrays are indexed from the forecast start, while PreData is
                ' indexed by T-1. With p_ForecastStartsAt = 10, InputIndex 9 (T = 10) reads
                ' element 0. Each statistic array must therefore hold at least end - start + 1
                ' values.
                Dim CurrOutputIndex As Integer = InputIndex - p_ForecastStartsAt + 1

                PreData(0, InputIndex).Mean = Mean(CurrOutputIndex)
                PreData(0, InputIndex).Mode = Mode(CurrOutputIndex)
                PreData(0, InputIndex).Minimum = Min(CurrOutputIndex)
                PreData(0, InputIndex).Maximum = Max(CurrOutputIndex)
                PreData(0, InputIndex).StdDeviation = StdDev(CurrOutputIndex)
                PreData(0, InputIndex).P1 = p01(CurrOutputIndex)
                PreData(0, InputIndex).P5 = p05(CurrOutputIndex)
                PreData(0, InputIndex).P10 = p10(CurrOutputIndex)
                PreData(0, InputIndex).P25 = p25(CurrOutputIndex)
                PreData(0, InputIndex).P50 = p50(CurrOutputIndex)
                PreData(0, InputIndex).P75 = p75(CurrOutputIndex)
                PreData(0, InputIndex).P90 = p90(CurrOutputIndex)
                PreData(0, InputIndex).P95 = p95(CurrOutputIndex)
                PreData(0, InputIndex).P99 = p99(CurrOutputIndex)
            Next
        End If

        ' The x range 1..p_ForecastEndsAt matches PreData, whose element k holds T = k+1.
        Dim GraphingSummaryObject As New SummaryDataSource(1, p_ForecastEndsAt)
        GraphingSummaryObject.SetData(PreData)
        Return GraphingSummaryObject
    End Function

    ''' <summary>
    ''' Generates a line source from the given data.  The x-axis begins at the given start index
    ''' and increments from there.  The caller retains ownership of the data.
    ''' </summary>
    ''' <param name="data">Data to be plotted</param>
    ''' <param name="start">Start index</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function PrepareLineDataSource(ByVal data As Double(), ByVal start As Integer) As LineDataSource
        ' Row 0 holds the x values (start, start+1, ...) and row 1 holds the y values. For
        ' example, data {4, 7} with start 10 yields the points (10, 4) and (11, 7).
        Dim LineData(1, data.Length - 1) As Double
        For n As Integer = 0 To data.Length - 1
            LineData(0, n) = n + start
            LineData(1, n) = data(n)
        Next n
        Return New LineDataSource(LineData)
    End Function

    ''' <summary>
    ''' Creates the subtitle for the graph.
    ''' </summary>
    ''' <param name="p_Definition"></param>
    ''' <param name="p_IncludeSync"></param>
    ''' <remarks></remarks>
    Private ReadOnly Property GraphSubtitle(p_Definition As TSDefinition, _
                                            Optional p_IncludeSync As Boolean = False) As String
        Get
            ' There is one statement per transformation, joined with line breaks. Enum values
            ' not listed add nothing, and if nothing applies the result is an empty string.
            Dim Statements As New List(Of String)(8)
            With p_Definition
                ' Function     
                Select Case .Func
                    Case Native.TimesSeries.FunctionalType.ln
                        Statements.Add(m_StringServer.ResourceString("TitleDescription_FunctionExponential"))

                    Case Native.TimesSeries.FunctionalType.sqrt
                        Statements.Add(m_StringServer.ResourceString("TitleDescription_FunctionSquare"))

                End Select

                ' Degree of Integration
                Select Case .IntegrationOrder
                    Case 1
                        Statements.Add(m_StringServer.ResourceString("TitleDescription_TrendFirst"))

                    Case 2
                        Statements.Add(m_StringServer.ResourceString("TitleDescription_TrendSecond"))

                End Select

                ' Type of detrending
                Select Case .Seasonalize

                    Case Native.TimesSeries.SeasonalityType.differenced
                        Statements.Add(m_StringServer.ResourceString("TitleDescription_SeasonalityFirst"))

                    Case Native.TimesSeries.SeasonalityType.doubly_differenced
                        Statements.Add(m_StringServer.ResourceString("TitleDescription_SeasonalitySecond"))

                    Case Native.TimesSeries.SeasonalityType.additive
                        Statements.Add(m_StringServer.ResourceString("TitleDescription_SeasonalityAdditive"))
                End Select

                ' Synchronization Data
                If (p_IncludeSync) AndAlso .Synchronization <> TSDefinition.SynchronizationType.None Then
                    ' The sync line is added only when the sync range resolves to a range.
                    Dim SyncRange As Excel.Range = .SyncRange.ValueAsRange
                    If (Not SyncRange Is Nothing) Then Statements.Add(m_StringServer.ResourceString("TitleDescription_SyncData", XLRange.ToDialogDisplayString(SyncRange)))
                End If
            End With

            Return String.Join(vbCrLf, Statements)
        End Get
    End Property

    ''' <summary>
    ''' Creates the overlay labels to apply to the trend graph, based on the data known by the definition.
    ''' </summary>
    ''' <param name="p_Definition"></param>
    ''' <remarks></remarks>
    Private Function CreateTrendOverlayLabels(p_Definition As TSDefinition) As Dictionary(Of Integer, String)
        Try
            Dim Result As New Dictionary(Of Integer, String)

            ' Extract the data we want
            Dim SyncLabels As String() = FlexibleValue.TryParseArray(p_Definition.SyncLabels, True)
            Dim DistributionNames As String() = FlexibleValue.TryParseArray(p_Definition.Name, True)

            ' In Count, every cell of the sync range counts, not just its rows. A None
            ' synchronization contributes no sync labels at all.
            Dim CountSync As Integer = If(p_Definition.Synchronization = TSDefinition.SynchronizationType.None, 0, p_Definition.SyncRange.ValueAsRange.Count)
            Dim CountDistributions As Integer = If(DistributionNames Is Nothing, 0, DistributionNames.Count)

            ' Use these values to generate the start points.  Unless otherwise specified, all labels begin
            ' being filled in from here, moving down indices.  If x represents the starting value
            ' of the original sync data and 0 represents the last entry in the sync data, we need to 
            ' generate the following datapoints:
            '   x-(Max(x, 1)-1) ...  x
            '   0+1  ... Min(n-x, CountDistributions)
            Dim SyncStart, DistStart As Integer
            ' Keys are offsets relative to the synchronization point. For LastValue with 5
            ' sync cells, the sync labels take keys -4..0 and the names start at key 1. For
            ' FirstValue, the sync labels take keys 1..5 and the names start at key 6.
            Select Case p_Definition.Synchronization
                Case TSDefinition.SynchronizationType.None
                    SyncStart = 0
                    DistStart = 1

                Case TSDefinition.SynchronizationType.FirstValue
                    SyncStart = -1
                    DistStart = CountSync - SyncStart

                Case TSDefinition.SynchronizationType.LastValue
                    SyncStart = CountSync - 1
                    DistStart = CountSync - SyncStart

                Case TSDefinition.SynchronizationType.AnyValue
                    ' SyncIndex is 1-based. Label k lands on key 0, and the names start at
                    ' CountSync - k + 1.
                    SyncStart = p_Definition.SyncIndex.ValueAsInteger - 1
                    DistStart = CountSync - SyncStart

                Case Else
                    Throw New ArgumentOutOfRangeException("SynchronizationType")

            End Select

            ' Insert the sync labels.  The start name is generated as:
            '   SyncStart-(Max(1, #sync names))+1
            If (SyncLabels IsNot Nothing) Then
                ' Only the first Min(label count, CountSync) labels are used, and any extra
                ' labels are ignored.
                For i As Integer = 0 To Math.Min(SyncLabels.Count, CountSync) - 1
                    Result.Add(i - SyncStart, SyncLabels(i))
                Next
            End If

            ' Insert the default distribution names.
            ' The start name is generated as:
            '   Min(CountDistributions, n-CountSync+1)
            If (DistributionNames IsNot Nothing) Then
                ' The upper bound is Min(D-1, SyncStart + D - CountSync). With LastValue this
                ' is D-1, so all names are used. With FirstValue, 5 sync cells and D = 8, it
                ' is 2, so three names land on keys 6..8.
                For i As Integer = 0 To Math.Min(CountDistributions - 1, SyncStart + CountDistributions - CountSync) ' Last index to do
                    Result.Add(i + DistStart, DistributionNames(i))
                Next
            End If

            ' A Nothing result means there are no labels to place.
            Return If(Result.Count = 0, Nothing, Result)
        Catch ex As Exception
            ' Any failure, such as a duplicate key from Dictionary.Add or a missing sync
            ' range, gives no labels at all rather than an error on the graph.
            Return Nothing
        End Try
    End Function
End Class
