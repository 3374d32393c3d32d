''' <summary>
''' Maps the percentile-range and centre-line enums onto SummaryStatistic values, and builds the
''' display label for each statistic.
''' </summary>
Friend Module SummaryStatisticHelper

   ''' <summary>
   '''    Converts the specified <see cref="SummaryPercentileRange"/> to the appropriate
   '''    <see cref="SummaryStatistic"/> value.
   ''' </summary>
   ''' <param name="p_Range">
   '''    Specifies the <see cref="SummaryPercentileRange"/> to be converted to a 
   '''    corresponding <see cref="SummaryStatistic"/>.
   ''' </param>
   ''' <param name="p_UpperValue">
   '''    Specifies whether the <see cref="SummaryStatistic"/> value returned corresponds
   '''    to the upper-range or lower-range value of <paramref name="p_Range"/>. 
   '''    Specify <c>True</c> to retrieve the upper-range value, <c>False</c> for the 
   '''    lower-range value.
   ''' </param>
   ''' <returns>
   '''    The <see cref="SummaryStatistic"/> corresponding to the specified 
   '''    <paramref name="p_Range"/>.
   ''' </returns>
   Friend Function SummaryStatisticFromPercentileRange(ByVal p_Range As SummaryPercentileRange, _
                                                       ByVal p_UpperValue As Boolean) As SummaryStatistic

      ' Each range pairs a lower and an upper percentile. p_UpperValue picks which side to
      ' return, and MinMax gives the Minimum and Maximum ends.
      Select Case p_Range

         Case SummaryPercentileRange.P25P75
            If p_UpperValue Then
               Return SummaryStatistic.P75
            Else
               Return SummaryStatistic.P25
            End If

         Case SummaryPercentileRange.P10P90
            If p_UpperValue Then
               Return SummaryStatistic.P90
            Else
               Return SummaryStatistic.P10
            End If

         Case SummaryPercentileRange.P5P95
            If p_UpperValue Then
               Return SummaryStatistic.P95
            Else
               Return SummaryStatistic.P5
            End If

         Case SummaryPercentileRange.P1P99
            If p_UpperValue Then
               Return SummaryStatistic.P99
            Else
               Return SummaryStatistic.P1
            End If

         Case SummaryPercentileRange.MinMax
            If p_UpperValue Then
               Return SummaryStatistic.Maximum
            Else
               Return SummaryStatistic.Minimum
            End If

         ' Any range not listed above throws. The enum name is passed as the exception's
         ' parameter name.
         Case Else
            Throw New ArgumentOutOfRangeException(p_Range.ToString())
      End Select

   End Function

   ''' <summary>
   '''    Converts the specified <see cref="SummaryCenterlineStatistic"/> to the appropriate
   '''    <see cref="SummaryStatistic"/> value.
   ''' </summary>
   ''' <param name="p_CenterStatistic">
   '''    Specifies the <see cref="SummaryCenterlineStatistic"/> to be converted to a 
   '''    corresponding <see cref="SummaryStatistic"/>.
   ''' </param>
   ''' <returns>
   '''    The <see cref="SummaryStatistic"/> corresponding to the specified 
   '''    <paramref name="p_CenterStatistic"/>.
   ''' </returns>
   Friend Function SummaryStatisticFromCenterlineStatistic(ByVal p_CenterStatistic As SummaryCenterlineStatistic) As SummaryStatistic
      ' Only Mean, Median and Mode have a SummaryStatistic counterpart. Every other value
      ' throws.
      Select Case p_CenterStatistic

         Case SummaryCenterlineStatistic.Mean
            Return SummaryStatistic.Mean

         Case SummaryCenterlineStatistic.Median
            Return SummaryStatistic.Median

         Case SummaryCenterlineStatistic.Mode
            Return SummaryStatistic.Mode

         Case Else
            Throw New ArgumentOutOfRangeException(p_CenterStatistic.ToString())
      End Select
   End Function

   ''' <summary>
   ''' Statistics with a fixed name get localized text from the graph. Percentiles get literal
   ''' percentage text, which may be mirrored depending on the graph's cumulative direction.
   ''' </summary>
   Friend Function SummaryStatisticName(ByVal p_Statistic As SummaryStatistic, _
                                        ByVal p_GraphContext As Graph) As String

      ' With descending cumulative percentiles, a label gives the share above the value rather
      ' than below it, so each percentile label is mirrored around 50%. For example, P10 shows
      ' as "90%" and P95 shows as "5%".
      Dim cumulativeDescendingPercentiles As Boolean = p_GraphContext.CumulativeDescendingPercentiles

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
            If cumulativeDescendingPercentiles Then
               Return "99%"
            Else
               Return "1%"
            End If

         Case SummaryStatistic.P5
            If cumulativeDescendingPercentiles Then
               Return "95%"
            Else
               Return "5%"
            End If

         Case SummaryStatistic.P10
            If cumulativeDescendingPercentiles Then
               Return "90%"
            Else
               Return "10%"
            End If

         Case SummaryStatistic.P25
            If cumulativeDescendingPercentiles Then
               Return "75%"
            Else
               Return "25%"
            End If

         ' The median reads 50% in either direction, so it is never mirrored. Mean, mode,
         ' standard deviation, minimum and maximum have no percentage to flip.
         Case SummaryStatistic.Median
            Return p_GraphContext.GetString("SummaryStatisticName_Median")

         Case SummaryStatistic.P75
            If cumulativeDescendingPercentiles Then
               Return "25%"
            Else
               Return "75%"
            End If

         Case SummaryStatistic.P90
            If cumulativeDescendingPercentiles Then
               Return "10%"
            Else
               Return "90%"
            End If

         Case SummaryStatistic.P95
            If cumulativeDescendingPercentiles Then
               Return "5%"
            Else
               Return "95%"
            End If

         Case SummaryStatistic.P99
            If cumulativeDescendingPercentiles Then
               Return "1%"
            Else
               Return "99%"
            End If

         Case SummaryStatistic.Maximum
            Return p_GraphContext.GetString("SummaryStatisticName_Max")

         Case Else
            Throw New ArgumentOutOfRangeException(p_Statistic.ToString())
      End Select
   End Function

End Module
