Option Strict On
Option Explicit On

Imports Galvator.DT.Core

''' <summary>
''' Base class for graph curves that are specifically intended to
''' display distributions.  
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public MustInherit Class DistributedCurve
    Inherits GraphCurve

#Region "Constructor / Serialization / Deserialization"

    ''' <summary>
    ''' Reads the base curve's data first and then this class's own block, so the read order
    ''' matches the write order in Serialize.
    ''' </summary>
    Friend Sub New(ByVal p_CurveCollection As CurveCollection, _
                   ByVal p_AutomaticFormattingIndex As Byte, _
                   ByVal p_Classification As CurveClassification, _
                   ByVal gr As GraphReader)

        MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, p_Classification, gr)
        InitializeStandardProperties_DerivedClass(gr)

    End Sub

    ''' <summary>
    ''' Copy construction passes no reader, so no block is read here.
    ''' </summary>
    Friend Sub New(ByVal p_SourceCurve As GraphCurve)
        MyBase.New(p_SourceCurve)
        InitializeStandardProperties_DerivedClass(Nothing)
    End Sub

    Friend Overrides Sub Serialize(ByVal gw As GraphWriter)

        ' Base data is written before this class's block; the reading constructor depends on
        ' this order.
        MyBase.Serialize(gw)
        SerializeStandardProperties(gw)

    End Sub

#End Region 'Constructor / Serialization / Deserialization

#Region "Properties"

    ''' <summary>
    ''' The distributed data source that this curve displays.
    ''' </summary>
    Public MustOverride ReadOnly Property DistributedDataSource() As DistributedDataSource

    ''' <summary>
    ''' The <see cref="DistributedDataSource">DistributedDataSource</see> that this object uses to calculate
    ''' its display.
    ''' </summary>
    Public Overrides ReadOnly Property DataSource() As DataSource
        Get
            Return DistributedDataSource
        End Get
    End Property

    Protected ReadOnly Property DistributionGraph() As DistributionGraph
        Get
            ' Requires the owning graph to be a DistributionGraph; CType throws an invalid
            ' cast exception for any other graph type.
            Return CType(Me.Graph, DistributionGraph)
        End Get
    End Property

    Protected Friend MustOverride ReadOnly Property DesiredDistributionDisplayFormat() As DistributionDisplayFormat

#End Region 'Properties

#Region "Methods"

    Protected Friend MustOverride Function SupportsDistributionDisplayFormat(ByVal distDisplayFormat As DistributionDisplayFormat) As Boolean

#Region "Serialization 8.1.0"

    Private Sub InitializeStandardProperties_DerivedClass(ByVal gr As GraphReader)
        '---------------------------------------------------------
        'Initialize any state variables
        '---------------------------------------------------------

        ' Read the standard block
        If gr IsNot Nothing Then
            ' This class's block holds no fields yet. Jumping to the recorded block end keeps
            ' the reader aligned even if the block contains data this code does not read.
            Dim curveEndOffset2 As Integer = gr.ReadBlockOffset(False)

            gr.AdvanceToBlockEnd(curveEndOffset2)
        End If

    End Sub

    Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)

        ' We're using the standard block
        Dim curveEndOffset As Integer = gw.ReserveBlockMarker(False)
        ' Writes an empty block: the marker is reserved and closed at once, so a reader still
        ' finds a valid block end.
        gw.SetBlockMarker(curveEndOffset, False)

    End Sub
#End Region

#Region "Drawing Pens"

    Friend Overrides Function CreateDrawingPen(ByVal p_UseEffectiveColor As Boolean, _
                                               Optional ByVal p_ThinPen As Boolean = False, _
                                               Optional ByVal p_ApplyOffsetsForSmallImages As Boolean = False, _
                                               Optional ByVal p_FormattingIndex As Integer = 1) As System.Drawing.Pen

        If p_FormattingIndex = 1 Then

            Return MyBase.CreateDrawingPen(p_UseEffectiveColor, _
                                           p_ThinPen, _
                                           p_ApplyOffsetsForSmallImages, _
                                           p_FormattingIndex)

        Else
            ' Every formatting index other than 1 is drawn with OverlayColor instead of the
            ' base pen. The width is 3, or 1 for a thin pen.
            Return New System.Drawing.Pen(OverlayColor, CSng(If(p_ThinPen, 1, 3)))
        End If

    End Function

#End Region

#Region "DrawingStyles"

    ' Gets whether this GraphCurve supports a particular drawing style.
    Public Overrides Function SupportsDrawingStyle(ByVal whichStyle As DrawingStyle) As Boolean
        ' Points is refused, so a distribution curve can only be drawn as bars, a line or a
        ' solid fill.
        Select Case whichStyle
            Case DrawingStyle.Bars
                Return True
            Case DrawingStyle.Points
                Return False
            Case DrawingStyle.Line
                Return True
            Case DrawingStyle.Solid
                Return True
            Case Else
                Return False
        End Select
    End Function

    ' Overriding GraphCurve.ActualDrawingStyle to resolve ActualDrawingStyle
    ' for this class from its first drawing, if there is one.
    Friend Overrides ReadOnly Property ActualDrawingStyle() As DrawingStyle
        Get
            ' After calculation the first drawing is the primary one, so its style takes
            ' precedence over the preferred style.
            If Drawings.Count > 0 Then
                Return Drawings.Item(0).DrawingStyle
            Else
                Return PreferredDrawingStyle
            End If
        End Get
    End Property

#End Region

#Region "AutomaticFormatting"

    Public ReadOnly Property DistributionDisplayFormat() As DistributionDisplayFormat
        Get
            ' The format comes from the graph, not from DesiredDistributionDisplayFormat, so
            ' every curve on one graph uses the same format.
            Return Me.DistributionGraph.DistributionDisplayFormat_Resolved
        End Get
    End Property

    Friend Overrides Sub ResolveAutomaticFormatting_InternalImplementation()

        MyBase.ResolveAutomaticFormatting_InternalImplementation()


    End Sub


#End Region ' AutomaticFormatting

#Region "Drawings / Calculation"

    Friend ReadOnly Property Histogram() As CurveHistogram
        Get
            Return m_Histogram
        End Get
    End Property

    ' See if we can create a Histogram for the DistributionDisplayFormat.
    Friend Default ReadOnly Property PreferredHistogram(ByVal distDisplayFormat As DistributionDisplayFormat, _
                                                        ByVal p_LogScale As Boolean) As HistogramRequest
        Get
            ' This is the default property, so Me(format, logScale) in Precalculate calls it.
            ' It returns Nothing when no histogram applies and throws when a log scale cannot
            ' hold the data.
            Dim dist As DistributedDataSource = Me.DistributedDataSource
            If dist Is Nothing OrElse Not dist.IsValid Then
                Return Nothing
            End If

            'return nothing unless the requested DistributionDisplayFormat
            'is one of the two displays which make use of the histogram display
            Select Case distDisplayFormat
                ' These empty cases fall through to the checks below. Only these two formats
                ' use a histogram.
                Case Graphing.DistributionDisplayFormat.ProbabilityDensity
                Case Graphing.DistributionDisplayFormat.RelativeFrequency
                Case Else
                    Return Nothing
            End Select

            ' A theoretical distribution that is neither sampled nor discrete is drawn as a
            ' smooth density curve unless bars are preferred. Sampled or discrete data always
            ' get a histogram here.
            If (distDisplayFormat = Graphing.DistributionDisplayFormat.ProbabilityDensity) And _
                (Not dist.IsSampledData And Not dist.AppearsDiscrete) And _
                (Me.PreferredDrawingStyle <> DrawingStyle.Bars) Then
                Return Nothing
            End If

            ' Log scale histograms cannot be generated for data sources with
            ' negative values.
            If dist.IsSampledData Then
                ' For a log histogram, sampled data must be strictly positive. A theoretical
                ' distribution is rejected only when its minimum is below zero, so a minimum
                ' of exactly zero passes.
                If p_LogScale And _
                        dist.Minimum.Value <= 0 Then

                    Throw New GraphingException(Graph.GetString("ExceptionMessage_LogScaleHistogramWithNegativeValues"))
                End If

            ElseIf p_LogScale And dist.Minimum.Value < 0 Then
                Throw New GraphingException(Graph.GetString("ExceptionMessage_LogScaleHistogramWithNegativeValues"))

            End If

            ' Actually return the Histogram
            Return dist.StandardHistogram

        End Get
    End Property

    Friend Overrides Sub ResetCalculationState()
        MyBase.ResetCalculationState()
        ' Drops the histogram built by the last Precalculate, so a stale one cannot feed the
        ' next Calculate.
        m_Histogram = Nothing
    End Sub


    ' First, get the preferred histogram based on DistributionDisplayFormat.
    ' We're going to calculate after getting the final axis bounds from
    ' the GraphArea.  
    Friend Overrides Function Precalculate(ByVal p_DomainLogScale As Boolean) As AxisRequest

        Dim returnValue As AxisRequest = New AxisRequest

        'Can we work with this DisplayFormat?
        If Not SupportsDistributionDisplayFormat(Me.DistributionDisplayFormat) Then
            ' This check runs before the data validity check, so an unsupported format throws
            ' even when there is nothing to draw.
            Throw New UnsupportedDistributionDisplayFormatException(Graph)
        End If

        ' If there is no distribution there is nothing to do!
        If DistributedDataSource Is Nothing OrElse Not DistributedDataSource.IsValid Then
            ' Nothing means this curve makes no request on the domain axis.
            Return Nothing
        End If

        'Histogram Generation - try to build a Histogram on the basis of 
        'the supplied domain Min / Max and LogScale
        Dim histReq As HistogramRequest = Me(Me.DistributionDisplayFormat, p_DomainLogScale)

        If Not histReq Is Nothing Then

            ' Stored for Calculate, whose density and relative-frequency paths draw from
            ' m_Histogram. Precalculate must therefore run after every reset and before
            ' Calculate.
            m_Histogram = New CurveHistogram(Me.DistributedDataSource, DistributionGraph.HistogramOptions, histReq)

        End If

        '2-Part Calculation - Part 1: DataBounds (must be done before Drawings are calculated)
        If m_Histogram Is Nothing Then
            With returnValue
                .MinimumGap = True
                .MaximumGap = True

                ' Without a histogram the domain spans the data source's practical limits.
                ' With one, it spans the histogram's Minimum and Maximum.
                .Minimum = DistributedDataSource.PracticalMinimum
                .Maximum = DistributedDataSource.PracticalMaximum
            End With

        Else
            With returnValue
                .MinimumGap = True
                .MaximumGap = True

                .Minimum = m_Histogram.Minimum
                .Maximum = m_Histogram.Maximum
            End With

        End If

        ' Left at its default of 0, so the log-scale test below compares against zero.
        Dim nullPoint As Double
        With returnValue
            If p_DomainLogScale AndAlso .Minimum <= nullPoint Then


                If .Maximum <= nullPoint Then

                    'no positive values at all on the graph
                    Throw New GraphingException(Graph.GetString("ExceptionMessage_LogScaleWithNoPositiveValues"))

                Else

                    ' A log axis cannot reach zero, so the lower end is set two decades below
                    ' the upper end. For a maximum of 500 the minimum becomes 5.
                    .Minimum = .Maximum / 100.0

                End If

            End If
        End With

        Return returnValue

    End Function


    ' Override to build the drawings for DistributedCurves
    Friend Overrides Function Calculate(ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, _
                                        ByVal p_DomainLogScale As Boolean, _
                                        ByVal p_RangeLogScale As Boolean) As AxisRequest


        ' returnValue stays Nothing unless the primary calculation sets it through its ByRef
        ' argument. The delta-function density never sets it.
        Dim returnValue As AxisRequest = Nothing,
            newDrawing As GraphDrawing = Nothing

        ' If there is no distribution there is nothing to do!
        If DataSource Is Nothing OrElse Not DataSource.IsValid Then
            ' Nothing means no range request for this curve.
            Return Nothing
        End If

        'Primary Drawing Generation - build the primary drawing based on 
        'the displayformat to be used
        Select Case DistributionDisplayFormat

            Case Graphing.DistributionDisplayFormat.CumulativeAscending
                newDrawing = CalculateDistributedDrawing_CumulativeProbability(False, _
                                                                               p_DomainMin, p_DomainMax, _
                                                                               p_DomainLogScale, _
                                                                               p_RangeLogScale, False, returnValue)

            Case Graphing.DistributionDisplayFormat.CumulativeDescending
                newDrawing = CalculateDistributedDrawing_CumulativeProbability(True, _
                                                                               p_DomainMin, p_DomainMax, _
                                                                               p_DomainLogScale, _
                                                                               p_RangeLogScale, False, returnValue)

            Case Graphing.DistributionDisplayFormat.DiscreteProbability
                newDrawing = CalculateDistributedDrawing_DiscreteProbability(p_DomainMin, p_DomainMax, _
                                                                             p_DomainLogScale, _
                                                                             p_RangeLogScale, returnValue)

            Case Graphing.DistributionDisplayFormat.ProbabilityDensity
                newDrawing = CalculateDistributedDrawing_ProbabilityDensity(p_DomainMin, p_DomainMax, _
                                                                            p_DomainLogScale, _
                                                                            p_RangeLogScale, returnValue)

            Case Graphing.DistributionDisplayFormat.RelativeFrequency
                newDrawing = CalculateDistributedDrawing_Histogram(p_DomainMin, p_DomainMax, _
                                                                            p_RangeLogScale, returnValue)

            Case Else
                Throw New UnsupportedDistributionDisplayFormatException(Graph)
        End Select

        ' The histogram path can return Nothing, and in that case no primary drawing is added.
        If Not newDrawing Is Nothing Then
            Drawings.Add(newDrawing)
        End If

        'Secondary Drawing Generation, if needed - overlay cumulative distribution
        'data based on the setting provided in SecondaryAxis of the DistributionGraph
        'object.
        Select Case DistributionGraph.SecondaryAxisDisplay_Resolved
            Case DistributionSecondaryAxisDisplay.CumulativeAscending
                ' Passing Nothing to the ByRef argument discards the overlay's axis request,
                ' so the range returned comes from the primary drawing only.
                newDrawing = CalculateDistributedDrawing_CumulativeProbability(False, _
                                                                               p_DomainMin, p_DomainMax, _
                                                                               p_DomainLogScale, _
                                                                               p_RangeLogScale, True, Nothing)
            Case DistributionSecondaryAxisDisplay.CumulativeDescending
                newDrawing = CalculateDistributedDrawing_CumulativeProbability(True, _
                                                                               p_DomainMin, p_DomainMax, _
                                                                               p_DomainLogScale, _
                                                                               p_RangeLogScale, True, Nothing)

            Case DistributionSecondaryAxisDisplay.None
                newDrawing = Nothing
        End Select

        If Not newDrawing Is Nothing Then
            ' Index 2 sends the overlay to the OverlayColor pen in CreateDrawingPen.
            newDrawing.FormattingIndex = 2
            Drawings.Add(newDrawing)
        End If

        Return returnValue

    End Function

    ' Calculates the Drawing of this Cumulative Plot and sets a GraphAxisRangeRequest Range.
    Private Function CalculateDistributedDrawing_CumulativeProbability(ByVal descending As Boolean, _
                                                                       ByVal domainMin As Double, ByVal domainMax As Double, _
                                                                       ByVal domainLogScale As Boolean, _
                                                                       ByVal rangeLogScale As Boolean, _
                                                                       ByVal p_SecondaryDrawing As Boolean, _
                                                                       ByRef axisRangeRequest As AxisRequest) As GraphDrawing

        'Setting the Drawing
        Dim returnValue As GraphDrawing

        'If the DistributedDataSource reports having a CDFHasStaircaseFormat, perform the
        'calulations for that below
        If Me.DistributedDataSource.CDFHasStaircaseFormat Then
            ' Staircase data is sampled at the quantile points from GetDiscreteGraphingPoints.
            ' Continuous data uses a fixed grid of 500 points.
            returnValue = CalculateDistributedDrawing_CumulativeProbability_Steps(descending, _
                                                                                  domainMin, domainMax, _
                                                                                  domainLogScale, _
                                                                                  p_SecondaryDrawing)
        Else
            returnValue = CalculateDistributedDrawing_CumulativeProbability_Continuous(descending, _
                                                                                       domainMin, domainMax, _
                                                                                       p_SecondaryDrawing)
        End If

        'Setting the Range
        Dim rangeMin As Double = 0, rangeMax As Double = 1
        ' On a linear range the cumulative axis always spans 0 to 1.
        If rangeLogScale Then

            With returnValue.DataBounds

                rangeMin = .Bottom
                rangeMax = .Top

                ' A log axis cannot show zero, so the lower bound is raised above it.
                If rangeMin <= 0 Then

                    'what is the smallest value reported by this Distribution??  We cannot
                    'point to a smaller CDF value than this on a logarithmic scale
                    If Me.DistributedDataSource.CDFHasStaircaseFormat Then

                        ' The lower bound is 1 divided by the value the source reports for
                        ' Valid, capped at 0.01. A value of 250 gives 0.004, and a value of 50
                        ' gives 0.01.
                        rangeMin = Math.Min(0.01, 1 / Me.DistributedDataSource(Graphing.DistributedDataSource.SampleDataQueryType.Valid))

                    Else

                        ' A top of 1 gives 0.01, and a top of 0.5 gives 0.005.
                        rangeMin = Math.Min(rangeMax / 100, 0.01)

                    End If

                End If

            End With

        End If
        axisRangeRequest = New AxisRequest(rangeMin, rangeMax, False, False)

        Return returnValue

    End Function

    ' Calculates the Drawing of this Cumulative Plot as a series of StaircaseDrawing
    ' segments.
    Private Function CalculateDistributedDrawing_CumulativeProbability_Steps(ByVal descending As Boolean, _
                                                                             ByVal domainMin As Double, ByVal domainMax As Double, _
                                                                             ByVal domainLogScale As Boolean, _
                                                                             ByVal p_SecondaryDrawing As Boolean) As GraphDrawing
        Dim returnValue As GraphDrawing


        Dim xVals As PointD(), yVals As Double()

        ' The whole distribution lies to the right of the domain, so an ascending CDF reads 0
        ' and a descending one reads 1 across the view.
        If DistributedDataSource.Minimum.Value > domainMax Then

            'we do not display anything in this graph, given the domainMax/Min parameters

            ReDim xVals(1)

            ' Points for this object's drawing to create a flat line
            ' across the entire domain
            xVals(0).X = domainMin - (domainMax - domainMin) ' This should be far far to the left of the GraphArea
            If descending Then
                xVals(0).Y = 1
            Else
                xVals(0).Y = 0
            End If

            xVals(1).X = domainMax + (domainMax - domainMin) ' This should be far to the right of the GraphArea if domainMax was changed at all
            If descending Then
                xVals(1).Y = 1
            Else
                xVals(1).Y = 0
            End If

        ElseIf DistributedDataSource.Maximum.Value < domainMin Then
            'we do not display anything in this graph, given the domainMax/Min parameters

            ReDim xVals(1)

            ' Points for this object's drawing to create a flat line
            ' across the entire domain
            xVals(0).X = domainMin - (domainMax - domainMin) ' This should be far far to the left of the GraphArea
            ' The whole distribution lies to the left of the domain, so an ascending CDF reads
            ' 1 and a descending one reads 0.
            If descending Then
                xVals(0).Y = 0
            Else
                xVals(0).Y = 1
            End If

            xVals(1).X = domainMax + (domainMax - domainMin) ' This should be far to the right of the GraphArea if domainMax was changed at all
            If descending Then
                xVals(1).Y = 0
            Else
                xVals(1).Y = 1
            End If

        Else
            'ok, this data is being displayed, at least in a state in which at least one step of the
            'cumulative plot is being displayed

            Dim xRawVals As Double() = GetDiscreteGraphingPoints(domainMin, domainMax, _
                                                                 domainLogScale, True)
            ' XtoQ supplies the descending values here, while the continuous path computes 1 -
            ' P instead.
            If descending Then
                yVals = Me.DistributedDataSource.XtoQ(xRawVals)
            Else
                yVals = Me.DistributedDataSource.XtoP(xRawVals)
            End If

            ReDim xVals(0 To xRawVals.Length - 1)

            Dim i As Integer
            For i = 0 To xRawVals.Length - 1

                ' If we have a non-existent
                ' x- or y-value, we're losing all semblance
                ' of a representative drawing.
                If Double.IsNaN(xRawVals(i)) _
                    Or Double.IsNaN(yVals(i)) Then
                    ' Any NaN aborts the whole curve with a GraphingException rather than
                    ' leaving a gap.
                    ThrowCurveCalculationError()
                End If

                ' Points for this object's drawing
                xVals(i).X = xRawVals(i)
                xVals(i).Y = yVals(i)

            Next i

        End If

        If p_SecondaryDrawing Then
            ' The overlay is always a line and is flagged as secondary. The primary drawing
            ' follows the preferred style.
            returnValue = New StaircaseDrawing(DrawingStyle.Line, xVals, True)
        Else
            returnValue = New StaircaseDrawing(Me.PreferredDrawingStyle, xVals, False)
        End If


        Return returnValue
    End Function

    ' Calculates the Drawing of this Cumulative Plot as a continuous curve.
    Private Function CalculateDistributedDrawing_CumulativeProbability_Continuous(ByVal descending As Boolean, _
                                                                                  ByVal domainMin As Double, ByVal domainMax As Double, _
                                                                                  ByVal p_SecondaryDrawing As Boolean) As GraphDrawing
        Dim returnValue As GraphDrawing

        ' 500 evenly spaced points. Dividing the span by 499 puts the last point on domainMax;
        ' for example, 0 to 10 gives a step of about 0.02004.
        Dim xrawVals(0 To 499) As Double, yVals(0 To 499) As Double
        Dim xVals(0 To 499) As PointD
        Dim increment As Double = (domainMax - domainMin) / 499
        Dim counter As Integer

        ' Set the raw x-values:
        For counter = 0 To 499
            xrawVals(counter) = domainMin + (counter * increment)
        Next

        ' Getting yVals
        yVals = Me.DistributedDataSource.XtoP(xrawVals)

        For counter = 0 To 499

            ' If we have a non-existent
            ' x- or y-value, we're losing all semblance
            ' of a representative drawing.
            If Double.IsNaN(xrawVals(counter)) _
                Or Double.IsNaN(yVals(counter)) Then
                ThrowCurveCalculationError()
            End If

            If descending Then
                ' Descending values are derived as 1 - P after the NaN check.
                yVals(counter) = 1 - yVals(counter)
            End If

            ' Points for this object's drawing 
            xVals(counter).X = xrawVals(counter)
            xVals(counter).Y = yVals(counter)
        Next

        If p_SecondaryDrawing Then

            returnValue = New XYDrawing(DrawingStyle.Line, xVals, True, True)

        Else

            returnValue = New XYDrawing(Me.PreferredDrawingStyle, xVals, True, False)

        End If

        Return returnValue
    End Function

    ' Calculates the Drawing of this Cumulative Distribution without connecting
    ' each of the points and sets a GraphAxisRangeRequest Range.  
    Friend Overridable Function CalculateDistributedDrawing_DiscreteProbability(ByVal domainMin As Double, ByVal domainMax As Double, _
                                                                       ByVal domainLogScale As Boolean, _
                                                                       ByVal rangeLogScale As Boolean, _
                                                                       ByRef axisRangeRequest As AxisRequest) As GraphDrawing
        Dim xRawVals As Double() = GetDiscreteGraphingPoints(domainMin, domainMax, _
                                                             domainLogScale, False)
        Dim yVals As Double() = Me.DistributedDataSource.XtoYDiscrete(xRawVals)
        Dim xVals(0 To xRawVals.Length - 1) As PointD

        Dim i As Integer
        For i = 0 To xRawVals.Length - 1

            ' If we have a non-existent
            ' x- or y-value, we're losing all semblance
            ' of a representative drawing.
            If Double.IsNaN(xRawVals(i)) _
                    Or Double.IsNaN(yVals(i)) Then
                ThrowCurveCalculationError()
            End If

            ' Points for this object's drawing
            xVals(i).X = xRawVals(i)
            xVals(i).Y = yVals(i)
        Next

        ' The points are drawn unconnected, one per x value.
        Dim returnValue As GraphDrawing = New DiscreteLineDrawing(Me.PreferredDrawingStyle, xVals)

        If Not returnValue Is Nothing Then

            ' On a log range the lower bound is the smallest positive probability, because
            ' zero cannot be shown. On a linear range the axis starts at 0.
            If rangeLogScale Then

                axisRangeRequest = New AxisRequest(DirectCast(returnValue, DiscreteLineDrawing).SmallestPositiveYValue, _
                                                   returnValue.DataBounds.Top, _
                                                   False, False)

            Else

                axisRangeRequest = New AxisRequest(0, returnValue.DataBounds.Top, _
                                                   False, True)

            End If
        End If

        Return returnValue

    End Function

    ' Calculates the Drawing of this ProbabilityDensity Plot and sets a GraphAxisRangeRequest Range.
    Friend Overridable Function CalculateDistributedDrawing_ProbabilityDensity(ByVal domainMin As Double, ByVal domainMax As Double, _
                                                                ByVal p_DomainLogScale As Boolean, _
                                                                ByVal p_RangeLogScale As Boolean, _
                                                                ByRef axisRangeRequest As AxisRequest) As GraphDrawing

        Dim returnValue As GraphDrawing

        ' A minimum equal to the maximum puts all mass at one value. It is drawn as a delta
        ' function and makes no range request.
        If Me.DistributedDataSource.Minimum.Value = Me.DistributedDataSource.Maximum.Value Then

            returnValue = CalculateDistributedDrawing_ProbabilityDensity_DeltaFunction(domainMin, domainMax)

        ElseIf Me.Histogram Is Nothing Then

            'this is the theoretical density curve
            returnValue = CalculateDistributedDrawing_ProbabilityDensity_Theoretical(domainMin, domainMax, p_DomainLogScale)

            If Not returnValue Is Nothing Then

                'on a log scale the axis request has a minimum at 1/100 of the range max
                'if the drawing reaches down to zero.
                Dim theoryBottom As Double = 0
                Dim theoryTop As Double = returnValue.DataBounds.Top
                ' On a log range, a bottom at or below zero becomes two decades below the top.
                ' A top of 0.8 gives 0.008.
                If p_RangeLogScale Then

                    theoryBottom = returnValue.DataBounds.Bottom

                    If theoryBottom <= 0 Then
                        theoryBottom = theoryTop / 100
                    End If

                End If

                axisRangeRequest = New AxisRequest(theoryBottom, theoryTop, _
                    False, True)

            End If

        Else

            ' With a histogram present, the density is drawn as histogram bars through the
            ' shared histogram path.
            returnValue = CalculateDistributedDrawing_Histogram(domainMin, domainMax, p_RangeLogScale, axisRangeRequest)

        End If

        Return returnValue

    End Function

    Private Function CalculateDistributedDrawing_ProbabilityDensity_Theoretical(ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, _
                                                            ByVal p_LogScale As Boolean) As GraphDrawing

        Dim ds As DistributedDataSource = Me.DistributedDataSource

        ' 516 slots cover 500 grid points, the minimum and maximum twice each, the mode, and 9
        ' deciles.
        Dim xRawVals(0 To 515) As Double

        ' construct the basic set of 500 data points to plot between
        ' the current domain minimum and maximum.
        Dim increment As Double
        ' The log grid spaces points evenly in log10 and needs positive domain bounds. A zero
        ' or negative bound yields NaN points and the calculation error below.
        If p_LogScale Then
            Dim startPoint As Double = Math.Log(p_DomainMin, 10)
            increment = (Math.Log(p_DomainMax, 10) - startPoint) / 499

            Dim counter As Integer
            For counter = 0 To 499
                xRawVals(counter) = Math.Pow(10, startPoint + (counter * increment))
            Next
        Else
            increment = (p_DomainMax - p_DomainMin) / 499
            Dim counter As Integer
            For counter = 0 To 499
                xRawVals(counter) = p_DomainMin + (counter * increment)
            Next
        End If
        ' Extra points are written right after the 500 grid points.
        Dim currentIndex As Integer = 500

        Dim minVal = ds.Minimum.Value
        Dim maxVal = ds.Maximum.Value
        Dim modeVal = ds.Mode.Value

        ' We always want to add the min and the max as points
        If DoubleUtil.IsFinite(minVal) Then

            ' add the min to the list twice so after the array
            ' resizing it will cancel any other value that comes
            ' along and can appear as a spike
            xRawVals(currentIndex) = minVal
            currentIndex = currentIndex + 1
            xRawVals(currentIndex) = minVal
            currentIndex = currentIndex + 1
        End If

        If DoubleUtil.IsFinite(maxVal) Then

            ' add the max to the list twice so after the array 
            ' resizing it will cancel any other value that comes
            ' along and can appear as a spike
            xRawVals(currentIndex) = maxVal
            currentIndex = currentIndex + 1
            xRawVals(currentIndex) = maxVal
            currentIndex = currentIndex + 1
        End If

        If DoubleUtil.IsFinite(modeVal) Then

            ' add the mode to the list
            xRawVals(currentIndex) = modeVal
            currentIndex = currentIndex + 1
        End If


        ' Add each of the decile points for the curve.
        Dim decileIndex As Integer
        For decileIndex = 1 To 9

            ' The deciles 0.1 through 0.9 are always added, so currentIndex ends between 509
            ' and 514.
            xRawVals(currentIndex) = ds.PtoX(decileIndex / 10.0)
            currentIndex = currentIndex + 1
        Next


        'trim the array to the points actually used
        ReDim Preserve xRawVals(0 To currentIndex - 1)
        ' Sorting puts duplicate x values next to each other, which the zeroing below relies
        ' on.
        Array.Sort(xRawVals)

        ' Put everything into our X-Vals (also make Y-Vals)
        Dim yVals As Double()

        yVals = ds.XtoYDensity(xRawVals)

        ' Set the first data point at the min and the last
        ' data point at the max to 0

        Dim counter2 As Integer
        If DoubleUtil.IsFinite(minVal) Then

            For counter2 = 0 To currentIndex - 1
                ' The forward search zeroes the first copy of the minimum, so the pair draws a
                ' vertical edge from 0 up to the density at the minimum.
                If xRawVals(counter2) = minVal Then
                    yVals(counter2) = 0
                    Exit For
                End If
            Next
        End If

        If DoubleUtil.IsFinite(maxVal) Then

            For counter2 = currentIndex - 1 To 0 Step -1
                ' The backward search zeroes the last copy of the maximum, giving the matching
                ' edge down to 0.
                If xRawVals(counter2) = maxVal Then
                    yVals(counter2) = 0
                    Exit For
                End If
            Next
        End If

        Dim xVals(0 To currentIndex - 1) As PointD

        For counter2 = 0 To currentIndex - 1

            ' If we have a non-existent
            ' x- or y-value, we're losing all semblance
            ' of a representative drawing.
            If Double.IsNaN(xRawVals(counter2)) _
                    Or Double.IsNaN(yVals(counter2)) Then
                ThrowCurveCalculationError()
            End If

            ' Points for this object's drawing
            xVals(counter2).X = xRawVals(counter2)
            xVals(counter2).Y = yVals(counter2)
        Next


        'create the drawing
        Return New XYDrawing(Me.PreferredDrawingStyle, xVals, True, False)
    End Function

    ''' <summary>
    ''' The delta is drawn at the mean; the domain bounds are not used.
    ''' </summary>
    Private Function CalculateDistributedDrawing_ProbabilityDensity_DeltaFunction(ByVal domainMin As Double, ByVal domainMax As Double) As GraphDrawing

        'there is no GraphAxisRangeRequest for a delta function

        Return New DeltaFunctionDrawing(Me.DistributedDataSource.Mean.Value)

    End Function

#Region "Helpers"

    ''' <summary>
    ''' Returns strictly increasing x values that lie inside both the domain and the data
    ''' extent. They are taken at evenly spaced probabilities, so regions holding more
    ''' probability get more points. The array is empty when the domain and data extent do not
    ''' overlap.
    ''' </summary>
    Friend Overridable Function GetDiscreteGraphingPoints(ByVal domainMin As Double, ByVal domainMax As Double, _
                                                          ByVal domainLogScale As Boolean, ByVal addBoundaryPoints As Boolean) As Double()
        'Internal helper

        'value to return
        Dim returnValue As Double() = New Double() {}

        Dim ds As DistributedDataSource = Me.DistributedDataSource

        'determine the minimum and maximum domain value of interest as this curve
        Dim sourceMin As Double = Math.Max(domainMin, ds.Minimum.Value)
        Dim sourceMax As Double = Math.Min(domainMax, ds.Maximum.Value)

        'is there nothing to display in the graph area?
        If sourceMin > sourceMax Then
            'yes, so there are no discrete graphing points to return either.
            Return returnValue

        End If

        'we know by now that this distribution has a value to be displayed and is not 
        'totally out of range

        'but which x-values represent those within the distribution?
        Dim loP As Double = ds.XtoP(sourceMin)
        ' Clamping keeps both probabilities within 0 to 1 before they are spaced.
        If loP < 0 Then loP = 0
        Dim hiP As Double = ds.XtoP(sourceMax)
        If hiP > 1 Then hiP = 1
        ' 2000 probabilities from loP to hiP inclusive span 1999 intervals.
        Dim Pinc As Double = (hiP - loP) / 1999

        ' Room for 2000 points plus the two boundary points.
        ReDim returnValue(0 To 2001)
        Dim counter As Integer = 0

        ' Line graphs with decreasing values need to look like
        ' they're above zero, the decrease in values would start
        ' farther left than 1 data point if we didn't make it such.
        ' This is for line graphs, graphing a line with 1 point
        ' leads to some perceptually odd things...
        '
        ' Note that this is done after finding LoP and HiP so
        ' that we only include data values that are > minimum.
        If addBoundaryPoints Then
            If domainLogScale Then
                ' graph the point close to zero if we're
                ' on a log axis; can't really put a .5 on it
                returnValue(counter) = domainMin / 10.0
            Else
                ' For a domain of 0 to 10 the left boundary point is at -0.5. On a log axis
                ' with domainMin 1 it is at 0.1.
                returnValue(counter) = domainMin - 0.5
            End If
            counter += 1
        End If

        ' Now set the actual internal points.
        Dim XVal As Double
        Dim p As Double
        Dim i As Integer
        For i = 0 To 1999

            ' Don't use an additive iterator to
            ' calculate the next P value - loss
            ' of precision (1e-17) can add up to noticable
            ' differences.
            If i = 1999 Then
                p = hiP
            Else
                p = loP + (Pinc * i)
            End If
            XVal = ds.PtoX(p)

            ' If we're going to allow one count on the boundaries,
            ' don't double-include counting it on the boundary.
            If XVal >= sourceMin And XVal <= sourceMax Then

                ' Repeated x values, such as those from flat stretches or jumps in PtoX, are
                ' kept once, so the result stays strictly increasing.
                If counter = 0 OrElse XVal > returnValue(counter - 1) Then

                    returnValue(counter) = XVal
                    counter = counter + 1

                End If

            End If
        Next
        ' Line graphs with decreasing values need to look like
        ' they're below zero.  See comments at the beginning of
        ' this function for the upside of this scenario
        If addBoundaryPoints Then
            ' The right boundary point is always domainMax + 0.5, on log axes as well.
            returnValue(counter) = domainMax + 0.5
            counter += 1
        End If
        ' Shrinks the array to the points kept. With no boundary points and nothing inside the
        ' range, the result is an empty array.
        ReDim Preserve returnValue(0 To counter - 1)

        Return returnValue
    End Function

    ' Calculates the Drawing of this Histogram and sets a GraphAxisRangeRequest Range.
    Friend Overridable Function CalculateDistributedDrawing_Histogram(ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, _
                                                                      ByVal p_RangeLogScale As Boolean, _
                                                                      ByRef p_AxisRangeRequest As AxisRequest) As GraphDrawing
        Dim returnValue As GraphDrawing

        ' Without a histogram, only a single finite value shown as relative frequency gets a
        ' drawing. Otherwise Nothing is returned and the axis request is left unchanged.
        If m_Histogram Is Nothing Then

            'a single finite value shown as relative frequency is drawn as one bar
            If (Me.DistributedDataSource.Minimum.Value = Me.DistributedDataSource.Maximum.Value AndAlso _
                    DoubleUtil.IsFinite(Me.DistributedDataSource.Minimum.Value)) And _
                Me.DistributionGraph.DistributionDisplayFormat_Resolved = Graphing.DistributionDisplayFormat.RelativeFrequency Then

                Dim singlePoint(0 To 0) As PointD
                singlePoint(0).X = Me.DistributedDataSource.Minimum.Value
                singlePoint(0).Y = 1

                Dim singleBarDrawing As DiscreteLineDrawing = New DiscreteLineDrawing(DrawingStyle.Bars, singlePoint)
                ' The bar has height 1, so a range of 0.01 to 1 shows it on both linear and
                ' log axes.
                p_AxisRangeRequest = New AxisRequest(0.01, 1, False, False)
                returnValue = singleBarDrawing

            Else

                returnValue = Nothing

            End If

        Else

            Dim histDrawing As HistogramDrawing = New HistogramDrawing(Me.PreferredDrawingStyle, Me.Histogram, p_DomainMin, p_DomainMax)

            If p_RangeLogScale Then

                ' A log range starts at the smallest positive bar height, because zero cannot
                ' be shown. A linear range starts at 0.
                p_AxisRangeRequest = New AxisRequest(histDrawing.SmallestPositiveYValue, histDrawing.DataBounds.Top, _
                                                     False, False)

            Else

                p_AxisRangeRequest = New AxisRequest(0, histDrawing.DataBounds.Top, _
                                                     False, True)

            End If

            returnValue = histDrawing

        End If

        Return returnValue

    End Function

    Private Sub ThrowCurveCalculationError()
        Throw New GraphingException(Me.Graph.GetString("ExceptionMessage_UnableToCalculateDistributionCurveValues"))
    End Sub

#End Region ' Helpers
#End Region ' Drawings / Calculation

#End Region 'Methods

#Region "Fields"
    Private m_Histogram As CurveHistogram

    Private Const MEAN_VALUE_SYMBOL_SIZE As Integer = 5
#End Region 'Fields

End Class
