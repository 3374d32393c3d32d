#Region "Option and Imports statements"

Option Explicit On
Option Strict On

Imports Core = Galvator.DecisionTools.Core

#End Region


''' <summary>
''' Holds the bin boundaries and heights for one distribution; boundaries has NumBins + 1
''' entries and heights has NumBins.
''' </summary>
Friend NotInheritable Class CurveHistogram

    Public Const MIN_NUM_HISTOGRAM_BINS As Integer = 2
    Public Const MAX_NUM_HISTOGRAM_BINS As Integer = 200

    Private m_Format As HistogramFormat
    Private m_NumBins As Integer
    Private m_BinBoundaries() As Double
    Private m_BinHeights() As Double

#Region "Constructor"

    Friend Sub New(ByVal distributedSource As DistributedDataSource, _
                   ByVal hOptions As HistogramOptions, ByVal binRequest As HistogramRequest)

        ' The requested number of bins must be no less than 2 and no greater
        ' than 200.
        If (binRequest.NumBins < MIN_NUM_HISTOGRAM_BINS) _
            Then binRequest.NumBins = MIN_NUM_HISTOGRAM_BINS
        If (binRequest.NumBins > MAX_NUM_HISTOGRAM_BINS) _
            Then binRequest.NumBins = MAX_NUM_HISTOGRAM_BINS


        ' Save the indicated histogram format (DENSITY, MASS, or PROBABILITY)
        Me.m_Format = hOptions.HistogramFormat


        ' Set up the bin boundaries
        Me.DetermineBinBoundaries(distributedSource, hOptions, binRequest)


        ' Determine the bin heights
        Me.DetermineBinHeights(distributedSource)
    End Sub

    Private Sub DetermineBinBoundaries(ByVal distributedSource As DistributedDataSource, _
                                       ByVal hOptions As HistogramOptions, _
                                       ByVal binRequest As HistogramRequest)

        Select Case hOptions.OverlayMode_Actual
            Case HistogramOverlayMode.IndependentHistograms
                Me.DetermineBinBoundaries_Independent(hOptions, binRequest)
            Case HistogramOverlayMode.SingleHistogram
                Me.DetermineBinBoundaries_Matched(hOptions)
            Case HistogramOverlayMode.SingleHistogramWithAdjustedLimits
                Me.DetermineBinBoundaries_MatchedWithLimitAdjustments(distributedSource, hOptions, binRequest)
            Case Else
                Throw New Core.EnumerationException(hOptions.OverlayMode_Actual)
        End Select
    End Sub

    Private Sub DetermineBinBoundaries_Independent(ByVal hOptions As HistogramOptions, _
                                                   ByVal binRequest As HistogramRequest)
        Dim binMin, binMax, binRatio As Double
        Dim index As Integer

        ' Independent bins are only supported for automatic limits in density format; any
        ' other combination throws.
        If Not (hOptions.MinimumIsAutomatic And hOptions.MaximumIsAutomatic _
                    And hOptions.HistogramFormat = HistogramFormat.Density) _
                Then Throw New InvalidOperationException

        binMin = binRequest.Minimum
        binMax = binRequest.Maximum
        If hOptions.NumBinsIsAutomatic Then
            Me.m_NumBins = binRequest.NumBins
        Else
            Me.m_NumBins = hOptions.NumBins
        End If

        ' binRequest.NumBins has already been clamped, so the bin-count test only catches a
        ' manual hOptions.NumBins. An empty or reversed range also falls back to shared bins.
        If (binMin >= binMax) Or (Me.m_NumBins < MIN_NUM_HISTOGRAM_BINS) _
                Or (Me.m_NumBins > MAX_NUM_HISTOGRAM_BINS) Then
            DetermineBinBoundaries_Matched(hOptions)
            Exit Sub
        End If

        ReDim Me.m_BinBoundaries(Me.m_NumBins)

        ' For log-scaled histograms, the bin boundaries will be
        ' logarithmically equally spaced. For linearly-scaled assign
        ' the bin boundaries so that they are equally spaced.
        If hOptions.LogScaled Then
            ' Both limits must be positive for equal ratios; 1 to 100 in 2 bins gives ratio 10
            ' and boundaries 1, 10, 100.
            binRatio = (binMax / binMin) ^ (1 / Me.m_NumBins)
            For index = 0 To Me.m_NumBins
                Me.m_BinBoundaries(index) = binMin * binRatio ^ index
            Next index
        Else
            ' For example, 0 to 1 in 4 bins gives 0, 0.25, 0.5, 0.75, 1.
            binRatio = (binMax - binMin) / Me.m_NumBins
            For index = 0 To Me.m_NumBins
                Me.m_BinBoundaries(index) = binMin + index * binRatio
            Next index

        End If
    End Sub

    Private Sub DetermineBinBoundaries_Matched(ByVal hOptions As HistogramOptions)
        Dim binMin, binMax, binRatio As Double
        Dim index As Integer

        binMin = hOptions.Minimum
        binMax = hOptions.Maximum
        ' There are no range checks here, so hOptions must already hold a usable minimum,
        ' maximum and bin count.
        Me.m_NumBins = hOptions.NumBins
        ReDim Me.m_BinBoundaries(Me.m_NumBins)

        ' For log-scaled histograms, the bin boundaries will be
        ' logarithmically equally spaced. For linearly-scaled assign
        ' the bin boundaries so that they are equally spaced.
        If hOptions.LogScaled Then
            binRatio = (binMax / binMin) ^ (1 / Me.m_NumBins)
            For index = 0 To Me.m_NumBins
                Me.m_BinBoundaries(index) = binMin * binRatio ^ index
            Next index
        Else
            binRatio = (binMax - binMin) / Me.m_NumBins
            For index = 0 To Me.m_NumBins - 1
                Me.m_BinBoundaries(index) = binMin + index * binRatio
            Next index
            ' The last boundary is set to binMax directly so that rounding in the step cannot
            ' move the upper edge.
            Me.m_BinBoundaries(Me.m_NumBins) = binMax
        End If
    End Sub

    Private Sub DetermineBinBoundaries_MatchedWithLimitAdjustments(ByVal distributedSource As DistributedDataSource, _
                                                                   ByVal hOptions As HistogramOptions, _
                                                                   ByVal binRequest As HistogramRequest)

        If (hOptions.LogScaled) Then Throw New InvalidOperationException("Invalid log-scaled histogram")

        ' Collect relevant values and variables
        Dim domainMin, domainMax As Double
        Dim histogramMin, histogramMax As Double
        Dim additionalHeight As Double
        Dim numBins As Integer

        domainMin = distributedSource.Minimum.Value
        domainMax = distributedSource.Maximum.Value
        ' An unbounded source cannot supply the outer edges, so the plain shared bins are used
        ' instead.
        If (Double.IsInfinity(domainMin) Or Double.IsInfinity(domainMax)) _
                Then

            DetermineBinBoundaries_Matched(hOptions)
            Return

        End If

        histogramMin = hOptions.Minimum
        histogramMax = hOptions.Maximum
        numBins = hOptions.NumBins
        ' additionalHeight is the width of one shared bin.
        additionalHeight = (histogramMax - histogramMin) / numBins

        ' Collect relevant variables for key assignments
        Dim lower, upper As Integer

        ' lower represents the first bin to render
        If Not (hOptions.MinimumIsAutomatic _
                And Not Double.IsNegativeInfinity(domainMin)) _
                Then

            lower = 0

        Else

            ' The minimum is automatic and the histogram extends from
            ' the left of the chart area
            lower = CInt((domainMin - histogramMin) / additionalHeight)
            ' CInt rounds half to even, so lower is the index of the shared edge nearest the
            ' source minimum.
            If (lower < 0) Then lower = 0
            If (lower > numBins - 1) Then lower = numBins - 1

        End If

        ' upper represents the last bin to render
        If Not (hOptions.MaximumIsAutomatic _
            And Not Double.IsPositiveInfinity(domainMin)) _
            Then

            ' The maximum is not automatic
            upper = numBins - 1

        Else

            ' The maximum is automatic and the histogram extends beyond the
            ' right edge of the chart area.
            upper = CInt((domainMax - histogramMin) / additionalHeight) - 1
            ' The minus one makes upper the last bin that ends at the shared edge nearest the
            ' source maximum.
            If (upper < 0) Then upper = 0
            If (upper > numBins - 1) Then upper = numBins - 1

        End If

        ' If lower > Upper, we must the rendering of the bins. We do this
        ' by falling back to the plain shared bins.
        If (lower > upper) Then
            ' An inverted range falls back to every shared bin.
            DetermineBinBoundaries_Matched(hOptions)
            Return
        End If

        ' Assign m_NumBins and ReDim m_BinBoundaries
        Me.m_NumBins = upper - lower + 1
        ReDim Me.m_BinBoundaries(Me.m_NumBins)

        ' Assign the left-most and right-most values in a special way
        Me.m_BinBoundaries(0) = domainMin
        ' The outer edges are the source's own limits, so the first and last bins can be
        ' narrower or wider than the rest. For example, shared bins of width 1 from 0 to 10
        ' and a source from 2.3 to 7.6 give lower 2, upper 7 and boundaries 2.3, 3, 4, 5, 6,
        ' 7, 7.6.
        Me.m_BinBoundaries(Me.m_NumBins) = domainMax

        ' Assign the remaining values

        Dim i As Integer
        For i = 1 To Me.m_NumBins - 1
            Me.m_BinBoundaries(i) = histogramMin + (lower + i) * additionalHeight
        Next i

    End Sub

    Private Sub DetermineBinHeights(ByVal distributedSource As DistributedDataSource)
        Dim index As Integer
        ReDim Me.m_BinHeights(Me.m_NumBins - 1)

        ' Determine the relative sizes of each bin
        Dim cdfVal As Double() = distributedSource.XtoP(Me.m_BinBoundaries)


        ' Determine the probability masses at the discrete point (if any)
        Dim pmass As Double = distributedSource.XtoYDiscrete(Me.m_BinBoundaries(0))
        ' XtoYDiscrete gives NaN where there is no point mass. Otherwise, lowering cdfVal(0)
        ' by the mass adds it to the first bin's height.
        If Not Double.IsNaN(pmass) Then
            cdfVal(0) -= pmass

        End If

        ' Set the bin height by the cdfVal differences, divided
        ' by the bin width for density histograms.
        For index = 0 To Me.m_NumBins - 1
            Me.m_BinHeights(index) = cdfVal(index + 1) - cdfVal(index)
            ' Density heights divide by each bin's own width; cumulative values of 0.2 and 0.5
            ' over a width of 2 give 0.15.
            If (Me.m_Format = HistogramFormat.Density) _
                Then Me.m_BinHeights(index) /= Me.m_BinBoundaries(index + 1) - _
                                               Me.m_BinBoundaries(index)
        Next index
    End Sub

#End Region

    Public ReadOnly Property Minimum() As Double
        Get
            ' Returns NaN rather than throwing when no bins exist.
            If (Me.m_NumBins <= 0) Then Return Double.NaN
            Return Me.m_BinBoundaries(0)
        End Get
    End Property
    Public ReadOnly Property Maximum() As Double
        Get
            If (Me.m_NumBins <= 0) Then Return Double.NaN
            Return Me.m_BinBoundaries(Me.m_NumBins)
        End Get
    End Property
    Public ReadOnly Property NumBins() As Integer
        Get
            Return Me.m_NumBins
        End Get
    End Property

#Region "Histogram Drawing"

    ''' <summary>
    ''' Returns Nothing when there are no bins or when the bins lie wholly outside the domain.
    ''' Otherwise it returns one rectangle per bin that overlaps the domain.
    ''' </summary>
    Friend Function GetBars(ByVal domainMin As Double, ByVal domainMax As Double) As Core.RectangleD()


        ' Handle case where no bins are present
        If (Me.m_NumBins <= 0) Then Return Nothing

        ' Handle case where the domain minimum is beyond the support
        ' of the noninfinite histogram range
        If (Me.m_BinBoundaries(0) > domainMax) Then Return Nothing

        ' Handle case where the domain maximum is beyond the support
        ' of the noninfinite histogram range
        If (Me.m_BinBoundaries(Me.m_NumBins) < domainMin) Then Return Nothing

        ' If we have a meaningful interval

        ' Collect relevant values and variables
        Dim drawIndex As Integer
        Dim index As Integer

        ' drawIndex will keep track of the index of the bars we are currently
        ' drawing.  Some of the bins may be outside of the data range and we will
        ' skip these bins.
        ' index is used for general looping.

        ' Determine which points should be drawn and draw them.
        Dim RectList(Me.m_NumBins - 1) As Core.RectangleD
        ' Both tests are strict, so a bin that only touches domainMin or domainMax is left
        ' out. Kept bars keep their full bin width even when they lie partly outside the
        ' domain.
        For index = 0 To Me.m_NumBins - 1

            ' If part of the bin is within the drawn area, draw it.
            ' Otherwise there is nothing to draw and we just skip it.
            If (Me.m_BinBoundaries(index) < domainMax) And _
                    (Me.m_BinBoundaries(index + 1) > domainMin) Then

                With RectList(drawIndex)
                    .Left = Me.m_BinBoundaries(index)
                    .Right = Me.m_BinBoundaries(index + 1)
                    .Bottom = 0
                    .Top = Me.m_BinHeights(index)
                End With

                ' Increment the draw index
                drawIndex += 1
            End If
        Next index
        ' If nothing overlapped, drawIndex is 0 and this leaves an empty array, not Nothing.
        ReDim Preserve RectList(drawIndex - 1)
        Return RectList
    End Function

#End Region

End Class
