' Builds graph objects for simulation results, theoretical inputs, time series, sensitivity and
' scenario analyses, scatter data, summary statistics and distribution fits, and turns any graph
' into a picture shape on an Excel worksheet. Each graph builder follows the same order: construct
' the matching graph manager, set its inputs, call Update, then read the finished graph before the
' Using block disposes the manager. The overloads that take a GraphDefaultsMode can first look up
' a saved record for the result in the context's KnownWorkbooks. From that record they reuse the
' serialized graph and any settings the caller left unset. The shape routines render the graph to
' a temporary image sized from the screen's logical DPI, insert it into the sheet embedded, and
' then delete the file.
Imports System.Drawing
Imports Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.TimeSeries
Imports Galvator.DT.XLUtil

' Purpose : A class that provides top level functionality for displaying graphs and creating shapes containing
'                them in Excel.
' Contains: Shared routines SimResultDistributionGraph, SensitivityTornadoGraph, ScenarioTornadoGraph, ScatterGraph.
Public Class Graphs

    ''' <summary>
    ''' Builds a distribution graph for one result. Only the
    ''' ApplyUserPreferencesAndSavedSerialization mode looks up a saved record. If the record is
    ''' missing or the mode is lower, the manager receives Nothing and starts without a saved
    ''' layout.
    ''' </summary>
    Public Shared Function SimResultDistributionGraph(ByVal p_SimResult As SimulatedResult, ByVal p_GraphDefaultsMode As GraphDefaultsMode,
                                                        Optional ByVal p_RiskOptOverlayPermitted As Boolean = False) As Graphing.DistributionGraph
        Dim l_SerializedGraph As SerializedGraph = Nothing
        If p_GraphDefaultsMode = GraphDefaultsMode.ApplyUserPreferencesAndSavedSerialization Then
            Dim l_SerializationRecord As BrowseSerializationRecord = p_SimResult.Context.KnownWorkbooks(p_SimResult)
            If Not (l_SerializationRecord Is Nothing) Then
                l_SerializedGraph = l_SerializationRecord.DistributionGraph
            End If
        End If

        ' The Boolean passed here is True for any mode whose value is at or above
        ' ApplyUserPreferences, so this test depends on the order of the enum's values. Update
        ' must run before DistributionGraph is read. The graph reference is returned before End
        ' Using disposes the manager.
        Using l_GraphManager As New SimulatedDistributionGraphManager(p_SimResult,
                                                p_GraphDefaultsMode >= GraphDefaultsMode.ApplyUserPreferences,
                                                l_SerializedGraph,
                                                True, p_RiskOptOverlayPermitted)
            l_GraphManager.Update()
            Return l_GraphManager.DistributionGraph
        End Using
    End Function

    ''' <summary>
    ''' This overload takes several results and consults no saved record, so the caller's Boolean
    ''' alone decides whether user preferences apply.
    ''' </summary>
    Public Shared Function SimResultDistributionGraph(ByVal p_Context As RiskContext,
                                                        ByVal p_ResultReferences As IEnumerable(Of SimulatedResultReference),
                                                        ByVal p_ApplyUserPreferences As Boolean) As Graphing.DistributionGraph
        Using l_GraphManager As New SimulatedDistributionGraphManager(p_Context,
                                                p_ResultReferences,
                                                p_ApplyUserPreferences, True)
            l_GraphManager.Update()
            Return l_GraphManager.DistributionGraph
        End Using
    End Function

    Public Shared Function TheoreticalDistributionGraph(ByVal p_Context As RiskContext,
                                                         ByVal p_ModelInputs As IEnumerable(Of ModelInput),
                                                         ByVal p_ApplyUserPreferences As Boolean) As Graphing.DistributionGraph
        Using l_GraphManager As New TheoreticalDistributionGraphManager(p_Context, p_ApplyUserPreferences, Nothing, True)
            ' The curve sources must be assigned before Update, because Update is what builds the
            ' graph from the manager's current inputs.
            l_GraphManager.CurveSources = p_ModelInputs
            l_GraphManager.Update()
            Return l_GraphManager.DistributionGraph
        End Using
    End Function

    Public Shared Function TheoreticalTimeSeriesGraph(ByVal p_Context As RiskContext,
                                             ByVal p_ModelInput As ModelInput,
                                             ByVal p_NumberOfTimePeriods As Integer,
                                            ByVal p_ShowHistoricalPath As Boolean,
                                             ByVal p_ApplyUserPreferences As Boolean) As Graphing.SummaryTrendGraph
        Using l_GraphManager As New TimeSeriesDefinitionGraphManager(p_Context, p_ApplyUserPreferences, Nothing, True)
            ' All three settings are assigned before Update so that the summary graph is built
            ' from them rather than from the manager's starting values.
            l_GraphManager.NumberOfTimePeriods = p_NumberOfTimePeriods
            l_GraphManager.SourceModelInput = p_ModelInput
            l_GraphManager.ShowHistoricalPath = p_ShowHistoricalPath
            l_GraphManager.Update()
            Return l_GraphManager.SummaryGraph
        End Using
    End Function

    Public Shared Function SensitivitySpiderGraph(ByVal p_Output As SimulatedResult, ByVal p_GraphDefaultsMode As GraphDefaultsMode,
                                            Optional ByVal p_ConditionalSensitivitySettings As SensitivitySettings = Nothing) As Graphing.LineGraph

        ' For the spider graph, the saved record supplies only conditional sensitivity settings.
        ' It does so only when the record holds scenario analysis settings and the caller passed
        ' none. The manager below always receives Nothing as its serialized graph.
        If p_GraphDefaultsMode = GraphDefaultsMode.ApplyUserPreferencesAndSavedSerialization Then
            Dim l_SerializationRecord As BrowseSerializationRecord = p_Output.Context.KnownWorkbooks(p_Output)
            If Not (l_SerializationRecord Is Nothing) Then
                Dim l_SerializedGraph As SerializedGraph = l_SerializationRecord.ScenarioTornadoGraph
                If Not (l_SerializationRecord.ScenarioAnalysisSettings Is Nothing) Then
                    If (p_ConditionalSensitivitySettings Is Nothing) Then
                        p_ConditionalSensitivitySettings = l_SerializationRecord.ConditionalSensitivitySettings
                    End If
                End If
            End If
        End If

        Using l_GraphManager As New SensitivitySpiderGraphManager(p_Output, p_GraphDefaultsMode >= GraphDefaultsMode.ApplyUserPreferences, Nothing, True)
            ' Settings are replaced only when some were passed or found; otherwise the manager
            ' keeps the settings it was constructed with.
            If Not (p_ConditionalSensitivitySettings Is Nothing) Then
                l_GraphManager.SensitivitySettings = p_ConditionalSensitivitySettings
            End If
            l_GraphManager.Update()
            Return l_GraphManager.SensitivityGraph
        End Using
    End Function

    Public Shared Function SensitivityTornadoGraph(ByVal p_SimResult As SimulatedResult, ByVal p_GraphDefaultsMode As GraphDefaultsMode,
                                            Optional ByVal p_TornadoFormat As SensitivityTornadoFormat = SensitivityTornadoFormat.Automatic,
                                                    Optional ByVal p_ConditionalSensitivitySettings As SensitivitySettings = Nothing) As Graphing.TornadoMultiGraph
        Dim l_SerializedGraph As SerializedGraph = Nothing
        If p_GraphDefaultsMode = GraphDefaultsMode.ApplyUserPreferencesAndSavedSerialization Then
            Dim l_SerializationRecord As BrowseSerializationRecord = p_SimResult.Context.KnownWorkbooks(p_SimResult)
            If Not (l_SerializationRecord Is Nothing) Then
                l_SerializedGraph = l_SerializationRecord.SensitivityTornadoGraph
                ' The tornado format is taken from the record only when the caller left it
                ' Automatic and the saved graph type is not the spider type. CType maps
                ' SensitivityGraphType to SensitivityTornadoFormat by underlying value, so the two
                ' enums must keep matching values for this conversion to pick the same format.
                If p_TornadoFormat = SensitivityTornadoFormat.Automatic And
                            l_SerializationRecord.SensitivityGraphType <> SensitivityGraphType.SpiderChangeInOutputStatistic Then
                    p_TornadoFormat = CType(l_SerializationRecord.SensitivityGraphType, SensitivityTornadoFormat)
                End If
                ' Settings passed by the caller take precedence over saved ones; the saved ones
                ' fill in only when the argument is Nothing.
                If p_ConditionalSensitivitySettings Is Nothing Then
                    p_ConditionalSensitivitySettings = l_SerializationRecord.ConditionalSensitivitySettings
                End If
            End If
        End If

        Using l_GraphManager As New SensitivityTornadoGraphManager(p_SimResult, p_GraphDefaultsMode >= GraphDefaultsMode.ApplyUserPreferences, l_SerializedGraph, True)
            ' The format, which may still be Automatic, is written into the manager's settings
            ' before any caller or saved settings object is assigned in their place.
            l_GraphManager.SensitivitySettings.CalculationMethod = p_TornadoFormat
            If Not (p_ConditionalSensitivitySettings Is Nothing) Then
                l_GraphManager.SensitivitySettings = p_ConditionalSensitivitySettings
            End If
            l_GraphManager.Update()
            Return l_GraphManager.SensitivityGraph
        End Using
    End Function

    Public Shared Function SensitivityTornadoGraph(ByVal p_Context As RiskContext,
                                            ByVal p_ResultReferences As IEnumerable(Of SimulatedResultReference),
                                            ByVal p_ApplyUserPreferences As Boolean,
                                Optional ByVal p_ConditionalSensitivitySettings As SensitivitySettings = Nothing) As Graphing.TornadoMultiGraph

        ' This multi-result overload uses no saved record; conditional settings come only from the
        ' caller.
        Using l_GraphManager As New SensitivityTornadoGraphManager(p_Context, p_ResultReferences, p_ApplyUserPreferences, True)
            If Not (p_ConditionalSensitivitySettings Is Nothing) Then
                l_GraphManager.SensitivitySettings = p_ConditionalSensitivitySettings
            End If
            l_GraphManager.Update()
            Return l_GraphManager.SensitivityGraph
        End Using
    End Function

    Public Shared Function SensitivityTornadoBarInformation(ByVal p_SimResult As SimulatedResult,
                                            Optional ByVal p_TornadoFormat As SensitivityTornadoFormat = SensitivityTornadoFormat.Automatic,
                                                    Optional ByVal p_ConditionalSensitivitySettings As SensitivitySettings = Nothing) As List(Of TornadoBar)
        ' The manager is built with user preferences on and no saved graph. Its last argument is
        ' False here, while every graph-returning routine in this class passes True.
        Using l_GraphManager As New SensitivityTornadoGraphManager(p_SimResult, True, Nothing, False)
            l_GraphManager.SensitivitySettings.CalculationMethod = p_TornadoFormat
            If Not (p_ConditionalSensitivitySettings Is Nothing) Then
                l_GraphManager.SensitivitySettings = p_ConditionalSensitivitySettings
            End If
            l_GraphManager.Update()
            ' Only the bar extraction is guarded. A GraphCalculationException from
            ' GetBarInformation yields an empty list, so callers must treat an empty result as "no
            ' bars". Any exception thrown by Update still reaches the caller.
            Try
                Return l_GraphManager.GetBarInformation(p_SimResult)
            Catch ex As GraphCalculationException
                Return New List(Of TornadoBar)
            End Try
        End Using
    End Function

    Public Shared Function ScenarioTornadoGraph(ByVal p_SimResult As SimulatedResult, ByVal p_GraphDefaultsMode As GraphDefaultsMode,
                                            Optional ByVal p_DisplayMode As ScenarioDisplayMode = ScenarioDisplayMode.Automatic,
                                            Optional ByVal p_ScenarioDefinition As ScenarioDefinition? = Nothing) As Graphing.TornadoMultiGraph
        Dim l_SerializedGraph As SerializedGraph = Nothing
        If p_GraphDefaultsMode = GraphDefaultsMode.ApplyUserPreferencesAndSavedSerialization Then
            Dim l_SerializationRecord As BrowseSerializationRecord = p_SimResult.Context.KnownWorkbooks(p_SimResult)
            If Not (l_SerializationRecord Is Nothing) Then
                l_SerializedGraph = l_SerializationRecord.ScenarioTornadoGraph
                If Not (l_SerializationRecord.ScenarioAnalysisSettings Is Nothing) Then
                    ' An explicit definition from the caller wins. Otherwise, the record's
                    ' SelectedScenario is used as an index into its saved Scenarios.
                    If Not p_ScenarioDefinition.HasValue Then
                        p_ScenarioDefinition = l_SerializationRecord.ScenarioAnalysisSettings.Scenarios(l_SerializationRecord.SelectedScenario)
                    End If
                    If p_DisplayMode = ScenarioDisplayMode.Automatic Then
                        p_DisplayMode = l_SerializationRecord.ScenarioAnalysisSettings.DisplayMode
                    End If
                ElseIf Not p_ScenarioDefinition.HasValue Then
                    ' The record exists but holds no scenario analysis settings, so the first
                    ' scenario of a freshly built ScenarioSettings for this context is used
                    ' instead.
                    Dim l_ScenarioSettings As New ScenarioSettings(p_SimResult.Context)
                    p_ScenarioDefinition = l_ScenarioSettings.Scenarios(0)
                End If
            End If
        End If

        Using l_GraphManager As New ScenarioTornadoGraphManager(p_SimResult, p_GraphDefaultsMode >= GraphDefaultsMode.ApplyUserPreferences, l_SerializedGraph, True)
            ' DisplayMode is always assigned, including Automatic, while the definition is
            ' assigned only when one is known. Without a definition, the manager keeps its own.
            l_GraphManager.DisplayMode = p_DisplayMode
            If p_ScenarioDefinition.HasValue Then
                l_GraphManager.ScenarioDefinition = p_ScenarioDefinition.Value
            End If
            l_GraphManager.Update()
            Return l_GraphManager.ScenarioGraph
        End Using
    End Function

    Public Shared Function ScenarioTornadoGraph(ByVal p_Context As RiskContext,
                          ByVal p_ResultReferences As IEnumerable(Of SimulatedResultReference),
                          ByVal p_Scenario As ScenarioDefinition,
                          ByVal p_ApplyUserPreferences As Boolean,
                          Optional ByVal p_DisplayMode As ScenarioDisplayMode = ScenarioDisplayMode.Automatic) As Graphing.TornadoMultiGraph
        ' Display mode and scenario go straight into the constructor, so only Update is needed
        ' afterwards.
        Using l_GraphManager As New ScenarioTornadoGraphManager(p_Context, p_ResultReferences, p_DisplayMode, p_Scenario, p_ApplyUserPreferences, True)
            l_GraphManager.Update()
            Return l_GraphManager.ScenarioGraph
        End Using
    End Function

    Public Shared Function ScatterGraph(ByVal p_Context As RiskContext, ByVal p_PrimaryCurveSource As TwoDSimulatedResultReference,
                                          ByVal p_ApplyUserPreferences As Boolean,
                                    Optional ByVal p_HighlightOptions As ScatterGraphHighlightOptions = Nothing) As Graphing.ScatterGraph

        ' The single source is wrapped in a one-element list because the manager's constructor
        ' takes a list of sources.
        Dim l_Sources = New List(Of TwoDSimulatedResultReference)
        l_Sources.Add(p_PrimaryCurveSource)

        Using l_GraphManager As New ScatterGraphManager(p_Context, l_Sources, p_ApplyUserPreferences, True)
            ' HighlightOptions is assigned even when it is Nothing, so the manager's own value is
            ' always overwritten.
            l_GraphManager.HighlightOptions = p_HighlightOptions
            l_GraphManager.Update()
            Return l_GraphManager.ScatterGraph
        End Using
    End Function

    Public Shared Function ScatterGraph(ByVal p_Context As RiskContext,
                                         ByVal p_CurveSources As IEnumerable(Of TwoDSimulatedResultReference),
                                         ByVal p_ApplyUserPreferences As Boolean) As Graphing.ScatterGraph

        ' The sequence is copied into a new list, so the manager works on its own collection and
        ' later changes to the caller's collection do not reach it.
        Dim l_CurveSources As New List(Of TwoDSimulatedResultReference)(p_CurveSources)

        Using l_GraphManager As New ScatterGraphManager(p_Context, l_CurveSources, p_ApplyUserPreferences, True)
            l_GraphManager.Update()
            Return l_GraphManager.ScatterGraph
        End Using
    End Function

    Public Shared Function SummaryTrendGraph(ByVal p_Context As RiskContext,
                                                         ByVal p_SimIndex As Integer,
                                                         ByVal p_ResultReferences As IEnumerable(Of SimulatedResultReference),
                                                         ByVal p_ApplyUserPreferences As Boolean,
                                                         ByVal p_ShowSimulationPath As Boolean) As Graphing.SummaryTrendGraph

        ' The simulation index and the ShowSimulationPath flag are passed straight to the
        ' constructor; there is nothing else to set before Update.
        Using l_GraphManager As New SummaryTrendGraphManager(p_Context, p_SimIndex, p_ResultReferences, p_ApplyUserPreferences, True, p_ShowSimulationPath)
            l_GraphManager.Update()
            Return l_GraphManager.TrendGraph
        End Using
    End Function

    Public Shared Function SummaryBoxPlot(ByVal p_Context As RiskContext,
                                                         ByVal p_SimIndex As Integer,
                                                         ByVal p_ResultReferences As IEnumerable(Of SimulatedResultReference),
                                                         ByVal p_ApplyUserPreferences As Boolean) As Graphing.SummaryBoxWhiskerGraph

        ' The box plot follows the same construct-then-Update pattern, with the simulation index
        ' chosen by the caller.
        Using l_GraphManager As New SummaryBoxplotGraphManager(p_Context, p_SimIndex, p_ResultReferences, p_ApplyUserPreferences, True)
            l_GraphManager.Update()
            Return l_GraphManager.BoxplotGraph
        End Using
    End Function

    Public Shared Function SummaryLetterValue(ByVal p_Context As RiskContext,
                                                         ByVal p_SimIndex As Integer,
                                                         ByVal p_ResultReferences As IEnumerable(Of SimulatedResultReference),
                                                         ByVal p_ApplyUserPreferences As Boolean) As SummaryLetterValueGraph

        Using l_GraphManager As New SummaryLetterValueGraphManager(p_Context, p_SimIndex, p_ResultReferences, p_ApplyUserPreferences, True)
            l_GraphManager.Update()
            Return l_GraphManager.LetterValueGraph
        End Using
    End Function

    Public Shared Function FitComparisonGraph(ByVal p_Context As RiskContext,
                                                  ByVal p_FitInput As FitInput,
                                                  ByVal p_FitResults As IEnumerable(Of FitResult),
                                                  ByVal p_ApplyUserPreferences As Boolean) As Graphing.DistributionGraph

        ' FitResults must be assigned before Update so that the fitted curves are drawn against
        ' the fit input.
        Using l_GraphManager As New FitComparisonGraphManager(p_Context, p_FitInput, Nothing, p_ApplyUserPreferences, True)
            l_GraphManager.FitResults = p_FitResults
            l_GraphManager.Update()
            Return l_GraphManager.DistributionGraph
        End Using
    End Function

    Public Shared Function FitPPGraph(ByVal p_Context As RiskContext,
                                                  ByVal p_FitInput As FitInput,
                                                  ByVal p_FitResults As IEnumerable(Of FitResult),
                                                  ByVal p_ApplyUserPreferences As Boolean) As Graphing.LineGraph

        ' PP and QQ plots share FitPPQQGraphManager, and the PlotType argument alone selects which
        ' one is drawn.
        Using l_GraphManager As New FitPPQQGraphManager(p_Context, FitPPQQGraphManager.PlotType.PPPlot, p_FitInput, Nothing, p_ApplyUserPreferences, True)
            l_GraphManager.FitResults = p_FitResults
            l_GraphManager.Update()
            Return l_GraphManager.LineGraph
        End Using
    End Function

    Public Shared Function FitQQGraph(ByVal p_Context As RiskContext,
                                                  ByVal p_FitInput As FitInput,
                                                  ByVal p_FitResults As IEnumerable(Of FitResult),
                                                  ByVal p_ApplyUserPreferences As Boolean) As Graphing.LineGraph

        Using l_GraphManager As New FitPPQQGraphManager(p_Context, FitPPQQGraphManager.PlotType.QQPlot, p_FitInput, Nothing, p_ApplyUserPreferences, True)
            l_GraphManager.FitResults = p_FitResults
            l_GraphManager.Update()
            Return l_GraphManager.LineGraph
        End Using
    End Function

    ''' <summary>
    ''' Renders the graph to fill the destination range, less a 2-point border on each side. The
    ''' graph is returned as a picture shape on the range's worksheet.
    ''' </summary>
    Public Shared Function MakeExcelShapeContainingGraph(ByVal p_Context As RiskContext, ByVal p_DestRange As Microsoft.Office.Interop.Excel.Range,
                                                        ByVal p_Graph As Graphing.Graph, ByVal p_Thumbnail As Boolean,
                                                        Optional ByVal p_ImageFormat As ImageFileFormat = ImageFileFormat.BMP) As Microsoft.Office.Interop.Excel.Shape

        ' Uses a fixed file name in the temp folder. The file exists only between SaveImageFile
        ' and the Finally block that removes it.
        Dim l_ImageFileName As String = StringUtil.AddTrailingString(IO.Path.GetTempPath, "\") & "ExcelGraphImage.bmp"

        Try
            Dim l_PixelsPerPoint As Size = WindowAPI.LogicalPixelsPerInch(p_Context.ExcelHwnd)
            ' Divides the logical pixels per inch reported for the Excel window by 72, the number
            ' of points in an inch, to get pixels per point on each axis.
            Dim l_WidthFactor As Double = l_PixelsPerPoint.Width / 72
            Dim l_HeightFactor As Double = l_PixelsPerPoint.Height / 72
            ' Removes 4 points from the range size and converts the rest to whole pixels. For
            ' example, at 96 per inch the factor is 1.3333, so a 200-point width gives (200 - 4) *
            ' 1.3333 = 261.3, which rounds to 261 pixels.
            Dim l_ShapeWidth As Integer = CInt(((CInt(p_DestRange.Width) - 4) * l_WidthFactor))
            Dim l_ShapeHeight As Integer = CInt(((CInt(p_DestRange.Height) - 4) * l_HeightFactor))
            ' Converts the rounded pixel size back to points, so the shape matches the bitmap
            ' exactly. For example, 261 / 1.3333 = 195.75 points rather than 196.
            Dim l_ShapeWidthInPoints As Double = l_ShapeWidth / l_WidthFactor
            Dim l_ShapeHeightInPoints As Double = l_ShapeHeight / l_HeightFactor

            p_Graph.SaveImageFile(l_ImageFileName, p_ImageFormat, l_ShapeWidth, l_ShapeHeight, p_Thumbnail)

            ' AddPicture with LinkToFile set to msoFalse and SaveWithDocument set to msoTrue
            ' embeds the image in the workbook, which lets the temp file be deleted right
            ' afterwards. Offsetting Left and Top by 2, together with the 4-point reduction,
            ' centres the shape in the range.
            Return XLRange.ParentWorksheet(p_DestRange).Shapes.AddPicture(l_ImageFileName, Microsoft.Office.Core.MsoTriState.msoFalse,
                                                       Microsoft.Office.Core.MsoTriState.msoTrue,
                                                       CType(p_DestRange.Left, Single) + 2, CType(p_DestRange.Top, Single) + 2,
                                                       CType(l_ShapeWidthInPoints, Single), CType(l_ShapeHeightInPoints, Single))
        Finally
            ' Deletion runs whether rendering succeeded or failed. Errors during deletion are
            ' swallowed so they never replace the returned shape or the original exception.
            Try
                If IO.File.Exists(l_ImageFileName) Then
                    IO.File.Delete(l_ImageFileName)
                End If
            Catch ex As Exception
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Places the graph in an explicit rectangle given in worksheet points rather than in a cell
    ''' range. The image format is required here, not optional.
    ''' </summary>
    Public Shared Function MakeExcelShapeContainingGraph(ByVal p_Context As RiskContext, ByVal p_DestWorksheet As Microsoft.Office.Interop.Excel.Worksheet,
                                                        ByVal p_DestRect As RectangleF, ByVal p_Graph As Graphing.Graph, ByVal p_Thumbnail As Boolean,
                                                        ByVal p_ImageFormat As ImageFileFormat) As Microsoft.Office.Interop.Excel.Shape

        Dim l_ImageFileName As String = StringUtil.AddTrailingString(IO.Path.GetTempPath, "\") & "ExcelGraphImage.bmp"

        Try
            Dim l_PixelsPerPoint As Size = WindowAPI.LogicalPixelsPerInch(p_Context.ExcelHwnd)
            Dim l_WidthFactor As Double = l_PixelsPerPoint.Width / 72
            Dim l_HeightFactor As Double = l_PixelsPerPoint.Height / 72
            ' Uses the same sizing as the range overload: 4 points are removed, the size is
            ' converted to whole pixels and then back to points.
            Dim l_ShapeWidth As Integer = CInt(((CInt(p_DestRect.Width) - 4) * l_WidthFactor))
            Dim l_ShapeHeight As Integer = CInt(((CInt(p_DestRect.Height) - 4) * l_HeightFactor))
            Dim l_ShapeWidthInPoints As Double = l_ShapeWidth / l_WidthFactor
            Dim l_ShapeHeightInPoints As Double = l_ShapeHeight / l_HeightFactor

            p_Graph.SaveImageFile(l_ImageFileName, p_ImageFormat, l_ShapeWidth, l_ShapeHeight, p_Thumbnail)

            ' The shape is placed at the rectangle's own Left and Top with no 2-point offset, so
            ' its 4-point reduction leaves the whole gap on the right and bottom.
            Return p_DestWorksheet.Shapes.AddPicture(l_ImageFileName, Microsoft.Office.Core.MsoTriState.msoFalse,
                                                       Microsoft.Office.Core.MsoTriState.msoTrue,
                                                       (p_DestRect.Left),
                                                       (p_DestRect.Top),
                                                       CType(l_ShapeWidthInPoints, Single),
                                                       CType(l_ShapeHeightInPoints, Single))
        Finally
            ' Uses the same cleanup as the range overload, so the temp image is removed on both
            ' success and failure.
            Try
                If IO.File.Exists(l_ImageFileName) Then
                    IO.File.Delete(l_ImageFileName)
                End If
            Catch ex As Exception
            End Try
        End Try

    End Function
End Class
