''' <summary>
''' Custom implementation of GraphAxis for a Tornado Graph.
''' </summary>
Friend Class TornadoYAxis
    Inherits GraphAxis

#Region "Constants"
    Private Const MIN_NUM_TICKS As Integer = 2
    Private Const MAX_NUM_TICKS As Integer = 64
#End Region


#Region "Member Variables"
    ''' <summary>
    ''' m_MultiBarMode = true if this axis is to control a multi bar tornado graph
    ''' </summary>
    Private m_MultiBarMode As Boolean
#End Region

#Region "Constructors and Static Constructor"
    Friend Sub New(ByVal p_Graph As Graph, ByVal p_AxisType As AxisType, ByVal p_AxisPosition As AxisPosition, ByVal gr As GraphReader)
      MyBase.New(p_Graph, p_AxisType, p_AxisPosition, MIN_NUM_TICKS, MAX_NUM_TICKS, False, True, False, gr)

      ' prevent manual scaling for this graph/axis type. Cannot ever change this property.
      ' when thinking in these relative terms: the graph has higher "priority" than the axis.
      ' so if there was a conflict between any manual scaling settings between this axis and it's graph
      ' we would yield to the graph.
      ManualScalingAllowed = False

      ' Any other graph type throws, so the label mode is fixed at construction.
      If (TypeOf p_Graph Is TornadoGraph) Then
        m_MultiBarMode = False
      ElseIf (TypeOf p_Graph Is TornadoMultiGraph) Then
        m_MultiBarMode = True
      Else
        Throw New InvalidOperationException("Axis does not support the type of graph.")
      End If
    End Sub
#End Region

#Region "Handling Auto Scale Requests"

    ''' <summary>
    ''' This method implements the auto scaling algorithm.
    ''' </summary>'
    ''' <remarks>The output is defined by the parameters (ByRef); called as so:
    ''' (request as AxisRequest, byref AxisMinimum as double, byref AxisMaximum as double, 
    ''' byref AxisNumTicks as Integer)
    ''' 'IMPORTANT: when this method is called, Graph.Layout m_AxisLabels is set to Nothing
    ''' (so as to force an update of the values of the gridlines).
    ''' Input parameters are not modified.
    ''' </remarks>
    Friend Overrides Sub CalculateScaling(ByVal p_AxisRequest As AxisRequest, _
                                          ByRef p_AxisMinimum As Double, _
                                          ByRef p_AxisMaximum As Double, _
                                          ByRef p_AxisNumTicks As Integer, _
                                          ByRef p_ScaleFactor As ScaleFactor)
      ' Bar positions are negative integers and cannot be placed on a log scale.
      If Me.LogScale Then
        Throw New InvalidOperationException("Axis doesn't support log scale.")
      End If

      ' convenience function - set the following three values under basic circumstances,
      ' centralizes default behavior.

      If (p_AxisRequest Is Nothing) Then
        ' Default range of -1 to 3 with one tick per integer, giving 5 ticks.
        p_AxisMinimum = -1
        p_AxisMaximum = 3
        p_AxisNumTicks = 5
      Else
        p_AxisMinimum = p_AxisRequest.Minimum
        p_AxisMaximum = p_AxisRequest.Maximum
        ' One tick per integer position, so the request is expected to span whole numbers. For
        ' example, -7 to 0 gives 8 ticks.
        p_AxisNumTicks = CInt(p_AxisMaximum - p_AxisMinimum + 1)
      End If

      ' the scale factor is always none
      p_ScaleFactor = ScaleFactor.None

    End Sub

    Friend Overrides Function CalculateTickLabels(ByVal p_TickValues As Double()) As String()
      If m_MultiBarMode Then
        Return CalculateTickLabels_MultiBarTornado(p_TickValues)
      Else
        Return CalculateTickLabels_StandardTornado(p_TickValues)
      End If
    End Function


    Friend Function CalculateTickLabels_StandardTornado(ByVal p_TickValues As Double()) As String()
      ' The array is sized by NumTicks and p_TickValues is indexed against it, so the two lengths
      ' must match. Entries left Nothing show no label.
      Dim f_TickLabels(NumTicks - 1) As String
      Dim f_DataSource As TornadoDataSource = CType(Graph.GlobalDataSource, TornadoDataSource)
      Dim f_Graph As TornadoGraph = CType(Graph, TornadoGraph)
      Dim i_BarIndex As Integer
      Dim i_TickIndex As Integer

      If f_DataSource Is Nothing OrElse (Not f_DataSource.IsValid) Then Return f_TickLabels

      Dim f_BarNames() As String = f_DataSource.BarNames
      ' Labels are filled downward starting one below the last tick. The loop stops before index
      ' 0, so the first and last ticks stay blank and at most Length - 2 bars are labelled.
      i_TickIndex = p_TickValues.Length - 2

      For i_BarIndex = 0 To f_DataSource.NumBars - 1
        If Not f_Graph.BarIsSuppressed(f_BarNames(i_BarIndex)) Then
          f_TickLabels(i_TickIndex) = f_BarNames(i_BarIndex)
          i_TickIndex = i_TickIndex - 1
          If (i_TickIndex <= 0) Then
            Exit For
          End If
        End If
      Next i_BarIndex

      Return f_TickLabels
    End Function

    Friend Function CalculateTickLabels_MultiBarTornado(ByVal p_TickValues As Double()) As String()
      Dim f_TickLabels(NumTicks - 1) As String
      Dim f_Graph As TornadoMultiGraph = CType(Graph, TornadoMultiGraph)
      Dim i_BarIndex As Integer
      Dim i_CurveIndex As Integer
      Dim f_DataSource As TornadoDataSource

      For i_Tick As Integer = 0 To NumTicks - 1
        ' Ticks at zero or above, and positions no bar holds, keep a blank label.
        If (f_Graph.IdentifyPosition(CInt(p_TickValues(i_Tick)), i_CurveIndex, i_BarIndex)) Then
          f_DataSource = CType(Graph.Curves(i_CurveIndex).DataSource, TornadoDataSource)
          ' Guards against a bar index past the data source's current bar count.
          If (i_BarIndex < f_DataSource.NumBars) Then
            f_TickLabels(i_Tick) = f_DataSource(i_BarIndex).Name
          End If
        End If
      Next

      Return f_TickLabels
    End Function


    Friend Overrides Function DetermineMaximumTickLabelFontScalingFactor(ByVal p_BaseFontHeight As Integer, ByVal p_AvailableSize As Integer) As Double
      ' Allows 10% extra height per tick. For example, a 12 px font with 10 ticks needs 132 px, so
      ' 264 px available gives a factor of 2.0.
      Dim f_HeightNeeded As Integer = CInt(p_BaseFontHeight * NumTicks * 1.1)
      Return p_AvailableSize / f_HeightNeeded
    End Function

    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As Dialog.OptionsDialog)
      ' y-axis options include a tornado y-axis-specific tab.
      theDialog.AddDialogTab(Graph.GetString("OptionsDialog_TabName_YAxis"), New Dialog.TornadoYAxisOptionsControl(Me))
    End Sub


#End Region
End Class
