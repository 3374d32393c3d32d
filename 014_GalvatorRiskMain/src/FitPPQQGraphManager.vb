' Builds and refreshes a line graph that compares input data with one or more fitted
' distributions, as either a P-P plot or a Q-Q plot chosen at construction. The constructor
' restores a saved graph from its serialization string and falls back to a new graph when the
' string is empty or cannot be read. Setting FitResults copies the fits and marks the graph dirty,
' and UpdateGraph then rebuilds the titles, axes and curves. Curve 0 always carries the diagonal
' reference line and curves 1 onward carry one fit each. Any failure in UpdateGraph is shown as
' the graph's error text instead of being thrown.
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing

''' <summary>
''' GraphManager for displaying P-P and Q-Q graphs.
''' </summary>
Public Class FitPPQQGraphManager
   Inherits GraphManager

#Region "Nested Enumerations"

   ''' <summary>
   ''' Enumeration of plot types.
   ''' </summary>
   Public Enum PlotType
      PPPlot
      QQPlot
   End Enum

#End Region

#Region "Private Member Variables"

   Private m_StringServer As StringServer
   Private m_GraphType As PlotType
   Private m_FitInput As FitInput
   ''' <summary>
   ''' Fits to plot. Fit i is drawn on curve i + 1, because curve 0 is kept for the reference line.
   ''' </summary>
   Private m_FitResults As List(Of FitResult)

#End Region

#Region "Constructor"

   Public Sub New(ByVal p_Context As RiskContext, _
                  ByVal p_GraphType As PlotType, _
                  ByVal p_FitInput As FitInput, _
                  Optional ByVal p_GraphSerializationString As String = Nothing, _
                  Optional ByVal p_ApplyUserPreferences As Boolean = True, _
                  Optional ByVal p_DoNotDisposeGraph As Boolean = False)
      MyBase.New(p_Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)
      m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.RiskGraph, "FitPPQQGraph")
      m_GraphType = p_GraphType
      m_FitInput = p_FitInput
      m_FitResults = New List(Of FitResult)

      Dim l_Graph As LineGraph = Nothing
      ' A null or empty string skips the restore and goes straight to building a new graph below.
      If Not String.IsNullOrEmpty(p_GraphSerializationString) Then
         Try
            l_Graph = New LineGraph(GraphUsage.Normal, p_GraphSerializationString, Context)
            CompleteGraphSetup(l_Graph, True)
         Catch ex As Exception
            'Could not deserialize graph -- will create one from scratch if the previous save was 
            'by a version of Risk prior to v5, ignore the error, this is expected.
            l_Graph = Nothing
         End Try
      End If
      ' Reached both when no string was given and when restoring threw, so the constructor always
      ' ends with a graph set up.
      If l_Graph Is Nothing Then
         l_Graph = New LineGraph(GraphUsage.Normal, Nothing, Context)
         CompleteGraphSetup(l_Graph, False)
      End If
   End Sub

#End Region

#Region "Properties"

   Public ReadOnly Property GraphType() As PlotType
      Get
         Return m_GraphType
      End Get
   End Property

   Public ReadOnly Property FitInput() As FitInput
      Get
         Return m_FitInput
      End Get
   End Property

   Public Property FitResults() As IEnumerable(Of FitResult)
      Get
         Return m_FitResults
      End Get
      Set(ByVal value As IEnumerable(Of FitResult))
         ' Copies the sequence into a new list, so later changes to the caller's collection do not
         ' alter the plot until it is set again. Passing Nothing makes the List constructor throw.
         m_FitResults = New List(Of FitResult)(value)
         MarkGraphDirty()
      End Set
   End Property

   Public ReadOnly Property LineGraph() As LineGraph
      Get
         Return DirectCast(Me.Graph, LineGraph)
      End Get
   End Property

#End Region

#Region "GraphManager Overrides"

   Protected Overrides Sub ApplyGraphingPreferences()
      MyBase.ApplyGraphingPreferences()
   End Sub

   Protected Overrides Sub UpdateGraph()
      Dim l_Graph As LineGraph = Me.LineGraph
      Try
         'Automatic title.
         Select Case m_GraphType
            Case PlotType.PPPlot
               l_Graph.Title.AutomaticMainText = m_StringServer.ResourceString("Title_PP", m_FitInput.Name)
            Case PlotType.QQPlot
               l_Graph.Title.AutomaticMainText = m_StringServer.ResourceString("Title_QQ", m_FitInput.Name)
            Case Else
               Throw New ArgumentOutOfRangeException("GraphType")
         End Select
         l_Graph.Title.AutomaticDescriptionText = FitGraphUtilities.FitGraphAutomaticDescription(m_FitResults)

         'Axis scaling and titles.
         Select Case m_GraphType
            Case PlotType.PPPlot
               ' P-P values are probabilities, so both axes are pinned to the range 0 to 1 instead
               ' of scaling to the data.
               l_Graph.XAxis.DefineCustomAutoscaling(0.0, 1.0, 11)
               l_Graph.YAxis.DefineCustomAutoscaling(0.0, 1.0, 11)
               l_Graph.XAxis.AutomaticTitleText = m_StringServer.ResourceString("AxisTitle_InputPValue")
               l_Graph.YAxis.AutomaticTitleText = m_StringServer.ResourceString("AxisTitle_FittedPValue")

            Case PlotType.QQPlot
               ' Q-Q axes keep automatic scaling and only switch to date formatting when the input
               ' values are dates.
               If m_FitInput.ValuesAreDates Then
                  l_Graph.XAxis.DateScaling = True
                  l_Graph.YAxis.DateScaling = True
               End If
               l_Graph.XAxis.AutomaticTitleText = m_StringServer.ResourceString("AxisTitle_InputQuantile")
               l_Graph.YAxis.AutomaticTitleText = m_StringServer.ResourceString("AxisTitle_FittedQuantile")

            Case Else
               Throw New ArgumentOutOfRangeException("GraphType")
         End Select

         'Add curves up to the maximum allowed.
         If l_Graph.Curves.Count < l_Graph.Curves.MaximumAllowed Then
            ' Fills the graph up to its curve limit only when it is below that limit. Example:
            ' with 0 curves and a limit of 5, this adds curves 0 to 4, which leaves room for 4
            ' fits.
            For i As Integer = l_Graph.Curves.Count To Me.Graph.Curves.MaximumAllowed - 1
               l_Graph.Curves.Add(CurveType.LineCurve)
            Next
            ' Runs only while curves are being added, so a line width already set on an existing
            ' reference curve is left alone.
            l_Graph.Curves(0).AutomaticLineWidth = LineWidth.Thin 'reference lines are narrow by default
         End If

         'Set data for fit curves.
         Dim l_XMin As Double = Double.PositiveInfinity
         ' Starting at the infinities lets the first Min and Max take the data's values. In a P-P
         ' plot these bounds are never used.
         Dim l_XMax As Double = Double.NegativeInfinity
         For i As Integer = 0 To m_FitResults.Count - 1
            Dim j As Integer = i + 1
            ' Fits with no curve left are dropped without an error. With 5 curves, the fit at
            ' index 4 would need curve 5, so the loop stops there.
            If j > Me.Graph.Curves.Count - 1 Then Exit For
            Dim l_FitResult As FitResult = m_FitResults(i)
            ' One invalid fit aborts the whole update. Its description reaches the user through
            ' the error text set in the Catch.
            If Not l_FitResult.ValidFit Then
               Throw New PalDisplayableException(m_StringServer.ResourceString("ErrorText_CouldNotFit", m_FitInput.Name) & vbCrLf & l_FitResult.InvalidFitDescription)
            End If
            Dim l_Data As Double(,)
            Select Case m_GraphType
               Case PlotType.PPPlot
                  l_Data = l_FitResult.GetPPGraphData()

               Case PlotType.QQPlot
                  l_Data = l_FitResult.GetQQGraphData()

                  'Reference line should be diagonal.  Avoid issues with scaling factors.
                  l_XMin = Math.Min(l_Data(0, 0), l_XMin)
                  l_XMin = Math.Min(l_Data(1, 0), l_XMin)
                  l_XMax = Math.Max(l_Data(0, l_Data.GetUpperBound(1)), l_XMax)
                  l_XMax = Math.Max(l_Data(1, l_Data.GetUpperBound(1)), l_XMax)

               Case Else
                  Throw New ArgumentOutOfRangeException("GraphType")
            End Select

            l_Graph.Curves(j).ChangeDataSource(New LineDataSource(l_Data), l_FitResult.FitName)
         Next

         'Set reference line.  Do not move index up --
         'beginning with the first fit curve, there will always be a reference line
         'placed immediately prior to it.
         Dim l_Line(1, 1) As Double
         ' Column 0 is the start point and column 1 is the end point. Both rows hold equal values,
         ' which makes the line y = x. With no fits, the Q-Q bounds stay at positive and negative
         ' infinity.
         Select Case m_GraphType
            Case PlotType.PPPlot
               l_Line(0, 0) = 0.0
               l_Line(1, 0) = 0.0
               l_Line(0, 1) = 1.0
               l_Line(1, 1) = 1.0

            Case PlotType.QQPlot
               l_Line(0, 0) = l_XMin
               l_Line(1, 0) = l_XMin
               l_Line(0, 1) = l_XMax
               l_Line(1, 1) = l_XMax

            Case Else
               Throw New ArgumentOutOfRangeException("GraphType")
         End Select

         l_Graph.Curves(0).ChangeDataSource(New LineDataSource(l_Line), m_StringServer.ResourceString("CurveDescription_Reference"))

         'Remove additional curves.
         For i As Integer = m_FitResults.Count + 1 To l_Graph.Curves.Count - 1
            l_Graph.Curves(i).ChangeDataSource(Nothing, Nothing)
         Next

         'black for reference curve, everything else by color wheel.
         l_Graph.Curves(0).AutomaticColor = Color.Black
         ' Colours are reassigned on every update, so the fit curves follow the graph's
         ' recommended colours in curve order.
         For i As Integer = 1 To l_Graph.Curves.Count - 1
            l_Graph.Curves(i).AutomaticColor = l_Graph.Curves(i).RecommendedAutomaticColor
         Next

         'Clear error text
         l_Graph.CustomErrorText = Nothing
      Catch ex As Exception
         ' Settings applied before the failure remain on the graph, and only the error message is
         ' added.
         l_Graph.CustomErrorText = ex.Message
      End Try
   End Sub

#End Region
End Class
