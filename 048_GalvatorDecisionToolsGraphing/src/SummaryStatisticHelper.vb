Imports Galvator.DecisionTools.Core

' -------------------------------------------------- Module SummaryStatisticHelper ----
''' <summary>
'''   Module with helper functions for SummaryStatistic.
''' </summary>
''' <threadsafety static="True" instance="False"/>
' -------------------------------------------------------------------------------------
Friend Module SummaryStatisticHelper

  ' ----------------------------------------------------- SummaryStatisticFromPercentileRange ----
  ''' <summary>
  '''   Returns the lower or upper SummaryStatistic for the specified percentile range.
  ''' </summary>
  ''' <param name="p_Range">
  '''   The percentile range for which the percentile is returned.
  ''' </param>
  ''' <param name="p_UpperValue">
  '''   if True, return the statistic for the higher percentile. Otherwise the statistic for
  '''   the lower percentile is returned.
  ''' </param>
  ''' <returns>
  '''   SummaryStatistic.P25, P10, P5, P1 or Minimum (P75, P90, P95, P99 or Maximum if
  '''   p_UpperValue is True).
  ''' </returns>
  ''' -----------------------------------------------------------------------------
  Friend Function SummaryStatisticFromPercentileRange(ByVal p_Range As SummaryPercentileRange, ByVal p_UpperValue As Boolean) As SummaryStatistic
    ' Each range maps to its lower or upper bound. For example, P10P90 gives P10, or P90 when
    ' p_UpperValue is True, and MinMax gives Minimum or Maximum. A range value not listed here
    ' throws.
    Select Case p_Range
      Case SummaryPercentileRange.P25P75
        If p_UpperValue Then Return SummaryStatistic.P75 Else Return SummaryStatistic.P25
      Case SummaryPercentileRange.P10P90
        If p_UpperValue Then Return SummaryStatistic.P90 Else Return SummaryStatistic.P10
      Case SummaryPercentileRange.P5P95
        If p_UpperValue Then Return SummaryStatistic.P95 Else Return SummaryStatistic.P5
      Case SummaryPercentileRange.P1P99
        If p_UpperValue Then Return SummaryStatistic.P99 Else Return SummaryStatistic.P1
      Case SummaryPercentileRange.MinMax
        If p_UpperValue Then Return SummaryStatistic.Maximum Else Return SummaryStatistic.Minimum
      Case Else
        Throw New EnumerationException(p_Range)
    End Select
  End Function

  ' ------------------------------------------- SummaryStatisticFromCenterlineStatistic ----
  ''' <summary>
  '''   Returns the SummaryStatistic for the specified centerline statistic.
  ''' </summary>
  ''' <param name="p_CenterStatistic">
  '''   Centerline statistic to be used in the graph.
  ''' </param>
  ''' <returns>
  '''   SummaryStatistic.Mean, Median or Mode for p_CenterStatistic.
  ''' </returns>
  ''' -----------------------------------------------------------------------------
  Friend Function SummaryStatisticFromCenterlineStatistic(ByVal p_CenterStatistic As SummaryCenterlineStatistic) As SummaryStatistic
    ' Only these three centerline statistics are mapped. Any other value throws.
    Select Case p_CenterStatistic
      Case SummaryCenterlineStatistic.Mean
        Return SummaryStatistic.Mean
      Case SummaryCenterlineStatistic.Median
        Return SummaryStatistic.Median
      Case SummaryCenterlineStatistic.Mode
        Return SummaryStatistic.Mode
      Case Else
        Throw New EnumerationException(p_CenterStatistic)
    End Select
  End Function

  ' --------------------------------------------------------- SummaryStatisticName ----
  ''' <summary>
  '''   Returns the name of a summary statistic.
  ''' </summary>
  ''' <param name="p_Statistic">
  '''   <see cref="SummaryStatistic"/> for which the name is requested.
  ''' </param>
  ''' <param name="p_GraphContext">
  '''   Graph used as the context for the labels.
  ''' </param>
  ''' <returns>
  '''   Name of the statistic.
  ''' </returns>
  ''' <threadsafety static="True" instance="False"/>
  ''' -----------------------------------------------------------------------------
  Friend Function SummaryStatisticName(ByVal p_Statistic As SummaryStatistic, ByVal p_GraphContext As Graph) As String
    ' With descending cumulative percentiles, each percentile label is its complement, 100 minus
    ' p. For example, P5 is labeled "95%" and P95 is labeled "5%". Mean, Mode, StdDeviation,
    ' Median, Minimum and Maximum use their localized names either way.
    Dim l_Reversed As Boolean = p_GraphContext.CumulativeDescendingPercentiles
    Select Case p_Statistic
      Case SummaryStatistic.Mean
        Return p_GraphContext.GetString("SummaryStatisticName_Mean")
      Case SummaryStatistic.Mode
        Return p_GraphContext.GetString("SummaryStatisticName_Mode")
      Case SummaryStatistic.StdDeviation
        Return p_GraphContext.GetString("SummaryStatisticName_StdDeviation")
      Case SummaryStatistic.Minimum
        Return p_GraphContext.GetString("SummaryStatisticName_Min")
      Case SummaryStatistic.P1
        ' Percentile labels are literal strings and are not looked up through GetString.
        If l_Reversed Then Return "99%" Else Return "1%"
      Case SummaryStatistic.P5
        If l_Reversed Then Return "95%" Else Return "5%"
      Case SummaryStatistic.P10
        If l_Reversed Then Return "90%" Else Return "10%"
      Case SummaryStatistic.P25
        If l_Reversed Then Return "75%" Else Return "25%"
      Case SummaryStatistic.Median
        Return p_GraphContext.GetString("SummaryStatisticName_Median")
      Case SummaryStatistic.P75
        If l_Reversed Then Return "25%" Else Return "75%"
      Case SummaryStatistic.P90
        If l_Reversed Then Return "10%" Else Return "90%"
      Case SummaryStatistic.P95
        If l_Reversed Then Return "5%" Else Return "95%"
      Case SummaryStatistic.P99
        If l_Reversed Then Return "1%" Else Return "99%"
      Case SummaryStatistic.Maximum
        Return p_GraphContext.GetString("SummaryStatisticName_Max")
      Case Else
        Throw New EnumerationException(p_Statistic)
    End Select
  End Function

End Module
