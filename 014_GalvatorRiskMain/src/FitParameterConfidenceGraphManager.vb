' Shows the bootstrap distribution of one fitted parameter, with delimiters at the confidence
' interval's bounds and a custom marker at the fitted value. The constructor restores or creates
' the graph, hides the legend and registers the "FitValue" marker. Assigning a different
' FitParameter marks the source as changed and the graph as dirty, and UpdateGraph then redraws
' it. The changed flag limits the axis-scaling reset and the delimiter placement to the first
' successful update after a new parameter. Any failure becomes the graph's error text.
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing

''' <summary>
''' GraphManager for viewing the fitted parameters and confidence intervals of an individual fit result.
''' </summary>
Public Class FitParameterConfidenceGraphManager
   Inherits GraphManager

#Region "Private Member Variables"

   Private m_StringServer As StringServer
   Private m_FitParameter As FitParameter
   ''' <summary>
   ''' Starts True, so the first successful update resets the scaling and places the delimiters.
   ''' </summary>
   Private m_SourceChanged As Boolean = True

#End Region

#Region "Constructor"

   Public Sub New(ByVal p_Context As RiskContext, _
                  Optional ByVal p_GraphSerializationString As String = Nothing, _
                  Optional ByVal p_ApplyUserPreferences As Boolean = True, _
                  Optional ByVal p_DoNotDisposeGraph As Boolean = False)
      MyBase.New(p_Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)

      m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.RiskGraph, "FitParameterConfidenceGraph")

      Dim l_Graph As DistributionGraph = Nothing
      If Not String.IsNullOrEmpty(p_GraphSerializationString) Then
         Try
            l_Graph = New DistributionGraph(GraphUsage.Normal, p_GraphSerializationString, Context)
            CompleteGraphSetup(l_Graph, True)
         Catch ex As Exception
            'Could not deserialize graph -- will create one from scratch if the previous save was 
            'by a version of Risk prior to v5, ignore the error, this is expected.
            l_Graph = Nothing
         End Try
      End If
      ' Reached when no string was given or the restore threw, so a graph always exists before the
      ' legend and marker are set up.
      If l_Graph Is Nothing Then
         l_Graph = New DistributionGraph(GraphUsage.Normal, Nothing, Context)
         CompleteGraphSetup(l_Graph, False)
      End If

      l_Graph.Legend.Visible = False

      ' Registered once here. UpdateGraph only fills in its text and position under the same
      ' "FitValue" key.
      l_Graph.Markers.AddCustomMarker("FitValue", True, m_StringServer.ResourceString("CustomMarker_Name"))
   End Sub

#End Region

#Region "Properties"

   Public Property FitParameter() As FitParameter
      Get
         Return m_FitParameter
      End Get
      Set(ByVal value As FitParameter)
         ' Compares references, so assigning the same object again does nothing. A different
         ' object with equal contents still counts as a change.
         If value IsNot m_FitParameter Then
            m_FitParameter = value
            m_SourceChanged = True
            MarkGraphDirty()
         End If
      End Set
   End Property

   Public ReadOnly Property DistributionGraph() As DistributionGraph
      Get
         Return DirectCast(Me.Graph, DistributionGraph)
      End Get
   End Property

#End Region

#Region "GraphManager Overrides"

   Protected Overrides Sub ApplyGraphingPreferences()
      MyBase.ApplyGraphingPreferences()
   End Sub

   Protected Overrides Sub UpdateGraph()
      Dim l_Graph As DistributionGraph = Me.DistributionGraph
      Try
         'Error if no item selected.
         If m_FitParameter Is Nothing Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("ErrorText_NoItemSelected"))
         End If

         'Error if invalid fit.
         If Not m_FitParameter.FitResult.ValidFit Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("ErrorText_InvalidFit", m_FitParameter.FitResult.InvalidFitDescription))
         End If

         'Error if bootstrap refits failed.
         If m_FitParameter.FitResult.BootstrapStatus = FitBootstrapStatus.Failed Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("ErrorText_UnableToRefitBootstrapSamples"))
         End If

         'Automatic title.
         l_Graph.Title.AutomaticMainText = m_FitParameter.FitResult.FitName & " - " & m_FitParameter.Name
         l_Graph.Title.AutomaticDescriptionText = m_StringServer.ResourceString("TitleDescription", CStr(m_FitParameter.FitResult.ParentCollection.BootstrapNumResamples))

         l_Graph.XAxis.DateScaling = m_FitParameter.IsDate

         If Me.ApplyUserPreferences Then
            l_Graph.SuppressNonCumulativeYAxis = Context.Preferences.Graphing.DistSuppressNonCumulativeYAxis
         End If

         ' The reset happens only for a new source, so axis changes made by the user survive
         ' refreshes of the same parameter.
         If m_SourceChanged Then
            l_Graph.XAxis.ScalingIsAutomatic = True
            l_Graph.YAxis.ScalingIsAutomatic = True
         End If

         ' The curve is created on the first update and reused after that.
         If l_Graph.Curves.Count = 0 Then
            l_Graph.Curves.Add(CurveType.SimResultCurve)
         End If

         l_Graph.Curves(0).ChangeDataSource(New SimResultDataSource(m_FitParameter.BootstrapDataSnapshot), _
                                            m_StringServer.ResourceString("CurveDescription"))


         If m_SourceChanged Then
            ' Splits the probability outside the interval equally between the two tails. A level
            ' of 0.95 gives 0.025 and 0.975.
            Dim l_Low As Double = (1 - m_FitParameter.ConfidenceLevel) / 2.0
            Dim l_High As Double = (1 + m_FitParameter.ConfidenceLevel) / 2.0
            DirectCast(l_Graph.Delimiters, DistributionDelimiterCollection).SetPValues(l_Low, l_High)
         End If

         'Set custom marker for fit value.
         l_Graph.Curves(0).CustomMarkerSetData("FitValue", _
                                               m_StringServer.ResourceString("CustomMarker_Text", m_FitParameter.FormattedValue), _
                                               m_FitParameter.FitValue)

         'Clear error text.
         l_Graph.CustomErrorText = Nothing
         ' The flag is cleared only after a successful update. If an update fails, the next
         ' attempt still resets the scaling and delimiters.
         m_SourceChanged = False
      Catch ex As Exception
         l_Graph.CustomErrorText = ex.Message
      End Try
   End Sub

#End Region
End Class
