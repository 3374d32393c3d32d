''' <summary>
''' Value type for one output of one simulation, holding its mean, mode, extremes, standard
''' deviation and nine percentiles; DummyData fills one symmetrically around a centre.
''' </summary>
Public Structure SummaryStatistics
  Public Mean As Double
  Public Mode As Double
  Public Minimum As Double
  Public Maximum As Double
  Public StdDeviation As Double
  Public P1 As Double
  Public P5 As Double
  Public P10 As Double
  Public P25 As Double
  Public P50 As Double
  Public P75 As Double
  Public P90 As Double
  Public P95 As Double
  Public P99 As Double

  ''' <summary>
  ''' Example: x=10, s=2 gives Minimum 8, Maximum 12, P25 9, P75 11, StdDeviation 1; the percentiles
  ''' rise in order only when s is non-negative.
  ''' </summary>
  Public Shared Function DummyData(ByVal x As Double, ByVal s As Double) As SummaryStatistics
    ' s is half of the overall band width (max-min)
    Return New SummaryStatistics With {.Mean = x, .Mode = x, .Minimum = x - s, .Maximum = x + s, .StdDeviation = s / 2, _
     .P1 = x - 0.9 * s, .P5 = x - 0.8 * s, .P10 = x - 0.7 * s, .P25 = x - 0.5 * s, .P50 = x, .P75 = x + 0.5 * s, .P90 = x + 0.7 * s, _
     .P95 = x + 0.8 * s, .P99 = x + 0.9 * s}

  End Function

End Structure
