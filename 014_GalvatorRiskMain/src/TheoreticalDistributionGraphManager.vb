' Draws theoretical distribution curves for a list of model inputs. The first input is the primary
' curve, and any further inputs are overlays at the same index positions in the graph's curve
' collection. The constructor restores a graph from a serialization string when one is given, and
' falls back to a blank graph if that fails. UpdateGraph walks the sources in order, adding or
' re-typing one curve per input and then trimming surplus curves. The CurveSources setter and
' RemoveCurve also trim or remove curves, so graph curves stay aligned with the inputs. Graph
' errors are shown on the graph as error text.
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.DT.Native

Public Class TheoreticalDistributionGraphManager
    Inherits GraphManager

    Private m_StringServer As StringServer
    Private m_CurveSources As New List(Of ModelInput)


    Public Sub New(ByVal p_Context As RiskContext, Optional ByVal p_ApplyUserPreferences As Boolean = True, Optional ByVal p_GraphSerializationString As String = Nothing, Optional ByVal p_DoNotDisposeGraph As Boolean = False)

        MyBase.New(p_Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)

        m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.GraphingWinForms, "TheoreticalDistributionGraph")


        Dim theGraph As DistributionGraph = Nothing
        ' Restoring is attempted only for a non-empty string. Any exception while building the
        ' graph or completing setup falls through to the blank graph below.
        If (Not String.IsNullOrEmpty(p_GraphSerializationString)) Then
            Try
                'NOTE This is only called when a Theo Graph has been deserialized as the entire AnalyzeView has been deserialized
                theGraph = New DistributionGraph(GraphUsage.Normal, p_GraphSerializationString, p_Context)

                ' True is passed only for a restored graph, and the blank graph below passes
                ' False.
                Me.CompleteGraphSetup(theGraph, True)

            Catch
                ' If an error occurs during process just create a blank Theoretical Graph
                theGraph = Nothing
            End Try
        End If

        If (theGraph Is Nothing) Then
            ' Using graph serialization string was not possible; just create a blank Theoretical Graph
            theGraph = New DistributionGraph(GraphUsage.Normal, Nothing, p_Context)

            Me.CompleteGraphSetup(theGraph, False)

        End If

    End Sub

    Public Property CurveSources() As IEnumerable(Of ModelInput)
        Get
            Return New List(Of ModelInput)(m_CurveSources)
        End Get
        Set(ByVal value As IEnumerable(Of ModelInput))
            ' An empty sequence is rejected before any state changes, so at least one primary
            ' source always remains after a successful assignment.
            If value.Count < 1 Then
                Throw New ArgumentException("CurveSources must contain at least one element.")
            End If

            ' The sequence is copied into a new list, so later changes to the caller's collection
            ' are not seen.
            m_CurveSources = New List(Of ModelInput)(value)

            ' Make sure we don't have more curves than necessary
            If Me.Graph.Curves.Count > m_CurveSources.Count Then
                ' Surplus curves are removed from the end. With 5 curves and 2 sources, indices 4,
                ' 3 and 2 are removed, leaving curves 0 and 1.
                For i As Integer = Me.Graph.Curves.Count - 1 To m_CurveSources.Count Step -1
                    Me.Graph.Curves.RemoveAt(i)
                Next
            End If

            Me.MarkGraphDirty()
        End Set
    End Property

    Public Property PrimaryCurveSource() As ModelInput
        Get
            If (m_CurveSources.Count < 1) Then
                Return Nothing
            End If
            Return m_CurveSources(0)
        End Get
        Set(ByVal value As ModelInput)
            ' When the list is empty, setting the primary source adds it. Otherwise it replaces
            ' slot 0 and leaves the overlays unchanged.
            If (m_CurveSources.Count = 0) Then
                m_CurveSources.Add(value)
            Else
                m_CurveSources(0) = value
            End If
            Me.MarkGraphDirty()
        End Set
    End Property

    Public Sub RemoveCurve(ByVal p_Index As Integer)
        ' Index 0 is the primary curve and cannot be removed. Indices past the end are rejected,
        ' and a negative index is left to the List's own range check.
        If (p_Index = 0) Then
            ' DoNotLocalizeNext
            Throw New ArgumentOutOfRangeException(m_StringServer.ResourceString("Message_CantRemovePrimaryCurve"))
        ElseIf (p_Index > (m_CurveSources.Count - 1)) Then
            ' DoNotLocalizeNext
            Throw New ArgumentOutOfRangeException("Index")
        End If

        m_CurveSources.RemoveAt(p_Index)

        ' A graph curve is removed only if one exists at that position. The graph may hold fewer
        ' curves than sources before UpdateGraph runs.
        If (Graph.Curves.Count >= (p_Index + 1)) Then
            Graph.Curves.RemoveAt(p_Index)
        End If
    End Sub


    Public ReadOnly Property DistributionGraph() As DistributionGraph
        Get
            Return DirectCast(Graph, DistributionGraph)
        End Get
    End Property

    Protected Overrides Sub ApplyGraphingPreferences()
        MyBase.ApplyGraphingPreferences()

        Dim preferences As GraphingPreferences = Me.Context.Preferences.Graphing
        Dim theDistributionGraph As DistributionGraph = Me.DistributionGraph

        theDistributionGraph.SecondaryAxisDisplay = CType(preferences.DistSecondaryAxisOverlay, DistributionSecondaryAxisDisplay)
        theDistributionGraph.DistributionDisplayFormat = CType(preferences.DistPreferredFormat, DistributionDisplayFormat)

        Dim theDistributedDelimiterCollection As DistributionDelimiterCollection = DirectCast(Me.Graph.Delimiters, DistributionDelimiterCollection)
        theDistributedDelimiterCollection.NumDelimitedCurves = CByte(preferences.DistNumDelimitedCurves)
        theDistributedDelimiterCollection.SetPValues(preferences.DistLeftDelimiter, preferences.DistRightDelimiter, Nothing)
        theDistributedDelimiterCollection.Visible = preferences.DistDisplayDelimiters

        Me.Graph.Legend.Visible = Not preferences.DistLegendView = GraphLegendView.None
        Me.Graph.Legend.InfoPanelActiveView = preferences.DistLegendViewString
        Me.Graph.Legend.TableDefinitionString = preferences.DistLegendTableDefinition
        Me.Graph.Markers.Visible = preferences.DistMarkersEnabled
        Me.Graph.Markers.DefinitionString = preferences.DistMarkerDefinition
    End Sub


    Protected Overrides Sub UpdateGraph()
        ' The True argument opens a log indent that the Finally block closes with
        ' WriteCloseIndent, so logging stays balanced on both success and error.
        Me.Context.DebugLog.WriteText("TheoreticalDistributionGraphManager:UpdateGraph", True)
        Dim theGraph As DistributionGraph = Me.DistributionGraph
        Try
            ' With no sources, this indexing throws, and the catch-all below shows the message as
            ' error text.
            Dim theInput As ModelInput = m_CurveSources(0)

            theGraph.Title.AutomaticMainText = theInput.Name(True)
            theGraph.Title.AutomaticDescriptionText = ""

            theGraph.XAxis.DateScaling = theInput.UseDateFormatting

            theGraph.XAxis.AutomaticTitleText = theInput.Units

            ' The Y-axis preference is copied only when user preferences apply, so otherwise the
            ' graph keeps its current setting.
            If (ApplyUserPreferences) Then
                theGraph.SuppressNonCumulativeYAxis = Me.Context.Preferences.Graphing.DistSuppressNonCumulativeYAxis
            End If


            theGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticXDimensioned) = CStr(theInput.Cell.NumberFormat)

            For i As Integer = 0 To m_CurveSources.Count - 1
                Dim input As ModelInput = m_CurveSources(i)
                Dim curveType As CurveType
                Dim dataSource As DataSource = Nothing
                Dim description As String = DetermineCurveDescription(input, i)
                Dim numValues As Integer

                ' COMPOUND and MAKEINPUT inputs are drawn from a data snapshot as simulated-result
                ' curves. Every other function name is drawn from its PDF function as a
                ' distribution curve.
                Select Case input.FunctionName

                    Case "COMPOUND"
                        curveType = CurveType.SimResultCurve
                        Dim theSnapshot As DataSnapshot = input.RiskCompoundSnapshot
                        If theSnapshot Is Nothing Then
                            ' A missing snapshot throws here. The catch below turns it into the
                            ' graph's error text, so no curve is drawn for this pass.
                            Throw New GraphCalculationException(Me.Context, GraphCalculationStatus.UngraphableRiskCompound)
                        End If
                        dataSource = New SimResultDataSource(theSnapshot)

                        ' COMPOUND always reports 1000 values in the title, while MAKEINPUT
                        ' reports the snapshot's actual total value count.
                        numValues = 1000

                    Case "MAKEINPUT"
                        curveType = CurveType.SimResultCurve
                        Dim theSnapshot As DataSnapshot = input.RiskMakeInputSnapshot
                        If theSnapshot Is Nothing Then
                            Throw New GraphCalculationException(Me.Context, GraphCalculationStatus.UngraphableRiskMakeInput)
                        End If
                        dataSource = New SimResultDataSource(theSnapshot)

                        numValues = theSnapshot.Statistics.NumTotalValues

                    Case Else
                        curveType = CurveType.DistributionCurve

                        dataSource = New DistributionDataSource(input.PDFFunction)

                End Select
                ' A position with no curve yet gets a new curve. An existing curve is re-typed in
                ' place, which keeps its slot aligned with the input.
                If (theGraph.Curves.Count <= i) Then
                    theGraph.Curves.Add(curveType, dataSource, description, -1)
                Else
                    theGraph.Curves(i).ChangeCurveType(curveType, dataSource, description)
                End If


                ' Automatic formatting
                If (i = 0 AndAlso (input.FunctionName = "MAKEINPUT" OrElse input.FunctionName = "COMPOUND")) Then
                    theGraph.Title.AutomaticDescriptionText = m_StringServer.ResourceString("TitleDescription_ApproximateDistribution", CStr(numValues))
                End If

                If (i = 0) Then
                    ' Only the primary curve receives the theoretical-distribution automatic
                    ' colour.
                    theGraph.Curves(0).AutomaticColor = Me.Context.Preferences.Graphing.AutomaticColor(AutomaticGraphColor.DistTheoreticalDistribution, Not Me.ApplyUserPreferences)
                End If
            Next

            ' Remove all extraneous query distributions.  These are distributions that were
            ' be previously removed from the rated curve sources collection but are not
            ' removed from the graph since it fails to release the data source as an
            ' interface.
            For i As Integer = Me.Graph.Curves.Count - 1 To m_CurveSources.Count Step -1
                theGraph.Curves.RemoveAt(i)
            Next

            theGraph.CustomErrorText = Nothing
        Catch e As Exception

            theGraph.CustomErrorText = e.Message
        Finally
            Me.Context.DebugLog.WriteCloseIndent()
        End Try
    End Sub


    Private Function DetermineCurveDescription(ByVal p_Input As ModelInput, ByVal p_Position As Integer) As String
        Try
            Me.Context.DebugLog.WriteText("DetermineCurveDescription", True)
            ' An input with no definition gets a Nothing description instead of the localized
            ' fallback.
            If (p_Input.Definition Is Nothing) Then
                Return Nothing
            End If

            Dim distType As FitLib.DistributionType = p_Input.Definition.Parameterization.DistributionType
            Me.Context.DebugLog.WriteText("distType = " & distType.ToString, False)
            Dim theReturnVal As String = FitLib.PDFGetName(distType, False)
            Me.Context.DebugLog.WriteText("rc = " & theReturnVal, False)

            Return theReturnVal


        Catch e As Exception

            ' If reading the distribution type or its name fails, a localized label is returned
            ' instead: the distribution label at position 0 and the overlay label at every other
            ' position.
            Return m_StringServer.ResourceString(If(p_Position = 0, "CurveDescription_Distribution", "CurveDescription_Overlay"))
        Finally
            Me.Context.DebugLog.WriteCloseIndent()
        End Try
    End Function


End Class
