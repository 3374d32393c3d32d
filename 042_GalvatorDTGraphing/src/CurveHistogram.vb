''' <summary>
''' Builds the histogram of one distributed curve. Bin boundaries are chosen by the overlay mode
''' that HistogramOptions has resolved, using either the curve's own HistogramRequest or the shared
''' limits in the options. Bin heights are then taken as differences of the source's P values at
''' consecutive boundaries. The constructor must set the boundaries before the heights, because the
''' height step reads m_NumBins and m_BinBoundaries. GetBars then turns bins into rectangles,
''' clipped to a visible domain.
''' </summary>
Friend NotInheritable Class CurveHistogram

#Region "Constants"
   ''' <summary>
   ''' The smallest possible number of bins that a histogram could have
   ''' </summary>
   ''' <remarks></remarks>
   Public Const MIN_NUM_HISTOGRAM_BINS As Integer = 2

   ''' <summary>
   ''' The largest possible number of bins that a histogram could have
   ''' </summary>
   ''' <remarks></remarks>
   Public Const MAX_NUM_HISTOGRAM_BINS As Integer = 200
#End Region ' Constants

#Region "Member variables"
   Private m_Format As HistogramFormat
Private m_NumBins As Integer
''' <summary>
''' Holds m_NumBins + 1 entries; bin i runs from element i to element i + 1, so the bins are
''' contiguous and ascending.
''' </summary>
Private m_BinBoundaries() As Double
''' <summary>
''' Holds m_NumBins entries: probability mass per bin, or mass divided by bin width when m_Format is
''' Density.
''' </summary>
Private m_BinHeights() As Double
#End Region ' Member variables

#Region "Construction / Destruction / Basic properties"
   Friend Sub New(
      ByVal distributedSource As DistributedDataSource,
      ByVal hOptions As HistogramOptions,
      ByVal binRequest As HistogramRequest)

      ' HistogramRequest is a class, so clamping its NumBins into 2..200 here also changes the
      ' caller's request object.
      If (binRequest.NumBins < MIN_NUM_HISTOGRAM_BINS) Then binRequest.NumBins = MIN_NUM_HISTOGRAM_BINS
      If (binRequest.NumBins > MAX_NUM_HISTOGRAM_BINS) Then binRequest.NumBins = MAX_NUM_HISTOGRAM_BINS

      Me.m_Format = hOptions.HistogramFormat

      Me.DetermineBinBoundaries(distributedSource, hOptions, binRequest)
      Me.DetermineBinHeights(distributedSource)
   End Sub

   Private Sub DetermineBinBoundaries(
          ByVal distributedSource As DistributedDataSource,
          ByVal hOptions As HistogramOptions,
          ByVal binRequest As HistogramRequest)


      Select Case hOptions.OverlayMode_Actual

         Case HistogramOverlayMode.IndependentHistograms
            Me.DetermineBinBoundaries_Independent(hOptions, binRequest)

         Case HistogramOverlayMode.SingleHistogram
            Me.DetermineBinBoundaries_Matched(hOptions)

         Case HistogramOverlayMode.SingleHistogramWithAdjustedLimits
            Me.DetermineBinBoundaries_MatchedWithLimitAdjustments(distributedSource, hOptions, binRequest)

         Case Else
            ' Automatic is never expected here, because CalculatePrimaryHistogram replaces it with
            ' a concrete mode before histograms are built.
            Throw New ArgumentOutOfRangeException(hOptions.OverlayMode_Actual.ToString)

      End Select

   End Sub

Private Sub DetermineBinBoundaries_Independent(ByVal hOptions As HistogramOptions, ByVal binRequest As HistogramRequest)

      ' Independent binning is allowed only with automatic limits and density format; anything
      ' else throws instead of silently binning.
      If Not (hOptions.MinimumIsAutomatic And hOptions.MaximumIsAutomatic And (hOptions.HistogramFormat = HistogramFormat.Density)) Then Throw New InvalidOperationException()

      Dim min As Double = binRequest.Minimum
      Dim max As Double = binRequest.Maximum
      If hOptions.NumBinsIsAutomatic Then
         Me.m_NumBins = binRequest.NumBins
      Else
         Me.m_NumBins = hOptions.NumBins
      End If

      ' An empty or inverted request range, or a bin count outside 2..200, falls back to the
      ' shared grid from the options.
      If ((min >= max) Or (Me.m_NumBins < MIN_NUM_HISTOGRAM_BINS) Or (Me.m_NumBins > MAX_NUM_HISTOGRAM_BINS)) Then

         Me.DetermineBinBoundaries_Matched(hOptions)

      Else

         ReDim Me.m_BinBoundaries(Me.m_NumBins)
         If hOptions.LogScaled Then
            ' Geometric spacing: for min 1, max 100 and 2 bins, the factor is 10 and the
            ' boundaries are 1, 10, 100.
            Dim scaleFactor As Double = (max / min) ^ (1.0 / Me.m_NumBins)

            For i As Integer = 0 To Me.m_NumBins
               Me.m_BinBoundaries(i) = min * (scaleFactor ^ i)
            Next
         Else

            Dim binWidth As Double = (max - min) / Me.m_NumBins

            For i As Integer = 0 To Me.m_NumBins
               Me.m_BinBoundaries(i) = min + (i * binWidth)
            Next
         End If

      End If

   End Sub


   ''' <summary>
   ''' Reads the options' Minimum, Maximum and NumBins, which CalculatePrimaryHistogram has already
   ''' resolved from automatic values and clamped.
   ''' </summary>
   Private Sub DetermineBinBoundaries_Matched(ByVal hOptions As HistogramOptions)
      Dim min As Double = hOptions.Minimum
      Dim max As Double = hOptions.Maximum

      Me.m_NumBins = hOptions.NumBins
      ReDim Me.m_BinBoundaries(Me.m_NumBins)

      If hOptions.LogScaled Then
         Dim scaleFactor As Double = (max / min) ^ (1.0 / Me.m_NumBins)

         For i As Integer = 0 To Me.m_NumBins
            Me.m_BinBoundaries(i) = min * (scaleFactor ^ i)
         Next
      Else

         Dim binWidth As Double = (max - min) / Me.m_NumBins

         For i As Integer = 0 To Me.m_NumBins - 1
            Me.m_BinBoundaries(i) = min + (i * binWidth)
         Next

         ' The last boundary is set to max exactly, so accumulated rounding in min + i * width
         ' cannot leave it short of or past the limit.
         Me.m_BinBoundaries(Me.m_NumBins) = max

      End If
   End Sub

   ''' <summary>
   ''' Keeps the shared grid's bin width but trims it to the source's own range. With shared limits
   ''' 0..10 and 10 bins (width 1) and a source range of 2.3..7.6, the first bin index is 2 and the
   ''' last is 7. That gives 6 bins with boundaries 2.3, 3, 4, 5, 6, 7, 7.6.
   ''' </summary>
   Private Sub DetermineBinBoundaries_MatchedWithLimitAdjustments(
            ByVal distributedSource As DistributedDataSource,
            ByVal hOptions As HistogramOptions,
            ByVal binRequest As HistogramRequest)

      If hOptions.LogScaled Then Throw New InvalidOperationException("Invalid log-scaled histogram")

      Dim srcMin As Double = distributedSource.Minimum.Value
      Dim srcMax As Double = distributedSource.Maximum.Value

      If (Double.IsInfinity(srcMin) Or Double.IsInfinity(srcMax)) Then
         Me.DetermineBinBoundaries_Matched(hOptions)
      Else

         Dim natMin As Double = hOptions.Minimum
         Dim natMax As Double = hOptions.Maximum
         Dim natNumBins As Integer = hOptions.NumBins

         Dim adjNumBins As Integer
         Dim binWidth As Double = (natMax - natMin) / natNumBins

         Dim adjBegin As Integer
         If (hOptions.MinimumIsAutomatic) And (Not Double.IsNegativeInfinity(srcMin)) Then
            ' Math.Round defaults to banker's rounding, so a value exactly halfway goes to the
            ' even index; the result is then clamped to a valid bin index.
            adjBegin = CType(Math.Round((srcMin - natMin) / binWidth), Integer)
            If (adjBegin < 0) Then adjBegin = 0
            If (adjBegin > (natNumBins - 1)) Then adjBegin = natNumBins - 1
         Else
            adjBegin = 0
         End If

         Dim adjEnd As Integer
         If (hOptions.MaximumIsAutomatic) And (Not Double.IsPositiveInfinity(srcMin)) Then
            ' One is subtracted because the rounded value counts boundaries from natMin, while
            ' adjEnd is the index of the last kept bin.
            adjEnd = CType(Math.Round((srcMax - natMin) / binWidth) - 1, Integer)
            If (adjEnd < 0) Then adjEnd = 0
            If (adjEnd > (natNumBins - 1)) Then adjEnd = natNumBins - 1
         Else
            adjEnd = natNumBins - 1
         End If

         If (adjBegin > adjEnd) Then
            ' A source narrower than one shared bin gets the plain shared grid.
            Me.DetermineBinBoundaries_Matched(hOptions)
            Return
         End If

         Me.m_NumBins = adjEnd - adjBegin + 1
         ReDim Me.m_BinBoundaries(Me.m_NumBins)
         ' The outer edges are the source's true limits rather than grid lines, so the first and
         ' last bins can be narrower or wider than binWidth.
         Me.m_BinBoundaries(0) = srcMin
         Me.m_BinBoundaries(Me.m_NumBins) = srcMax
         For i As Integer = 1 To Me.m_NumBins - 1
            Me.m_BinBoundaries(i) = natMin + (adjBegin + i) * binWidth
         Next
      End If
   End Sub

   ''' <summary>
   ''' Each height is the P difference between a bin's two boundaries; density format then divides
   ''' by the bin width.
   ''' </summary>
   Private Sub DetermineBinHeights(ByVal distributedSource As DistributedDataSource)
   ReDim Me.m_BinHeights(Me.m_NumBins - 1)

   ' Determine the P values at the bin boundaries
   Dim p() As Double = distributedSource.XtoP(Me.m_BinBoundaries)

   ' Handle discontinuities in the data source at the bin boundaries
   Dim yAtFirstBarErrBars As Double = distributedSource.XtoYDiscrete(Me.m_BinBoundaries(0))
   If Not Double.IsNaN(yAtFirstBarErrBars) Then
      ' Lowering p(0) by the discrete value at the first boundary adds that amount to the first
      ' bin. For example, p(0) = 0.3 with a discrete value of 0.1 makes the first bin 0.1 taller.
      p(0) -= yAtFirstBarErrBars
   End If

   For i As Integer = 0 To Me.m_NumBins - 1
      Me.m_BinHeights(i) = p(i + 1) - p(i)
      If (Me.m_Format = HistogramFormat.Density) Then
         Me.m_BinHeights(i) /= Me.m_BinBoundaries(i + 1) - Me.m_BinBoundaries(i)
      End If
   Next
 End Sub

#End Region ' Construction / Destruction / Basic properties

#Region "Main properties"

Public ReadOnly Property Minimum() As Double
   Get
      ' NaN signals that no bins exist, instead of indexing an empty boundary array.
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

Public ReadOnly Property BinBoundaries() As Double()
   Get
      ' Returns the internal array itself, so any change a caller makes alters this histogram.
      Return Me.m_BinBoundaries
   End Get
End Property

Public ReadOnly Property BinHeights() As Double()
   Get
      Return Me.m_BinHeights
   End Get
End Property

#End Region ' Main properties

''' <summary>
''' Returns Nothing when there are no bins or the whole histogram lies outside the domain. Otherwise
''' it returns only the bins that overlap the open interval between domainMin and domainMax, each as
''' a rectangle from 0 up to its height.
''' </summary>
Friend Function GetBars(ByVal domainMin As Double, ByVal domainMax As Double) As RectangleD()

   If (Me.m_NumBins <= 0) Then Return Nothing

   If (Me.m_BinBoundaries(0) > domainMax) Then Return Nothing
   If (Me.m_BinBoundaries(Me.m_NumBins) < domainMin) Then Return Nothing

   Dim bars(Me.m_NumBins - 1) As RectangleD
   Dim j As Integer

   For i As Integer = 0 To Me.m_NumBins - 1
      ' Bins that only touch the domain edge are excluded, because the comparisons are strict.
      If ((Me.m_BinBoundaries(i) < domainMax) And (Me.m_BinBoundaries(i + 1) > domainMin)) Then
         With bars(j)
            .Left = Me.m_BinBoundaries(i)
            .Right = Me.m_BinBoundaries(i + 1)
            .Bottom = 0
            .Top = Me.m_BinHeights(i)
         End With
         j += 1
      End If
   Next

   ' Trims the array to the j bars filled; when j is 0 this yields an empty array, not Nothing.
   ReDim Preserve bars(j - 1)

   Return bars

End Function

End Class
