''' <summary>
''' Names the two correlation measures available: Pearson or Spearman rank-order.
''' </summary>
Public Enum CorrelationCalculationMethod
    Pearson
    SpearmanRankOrder
End Enum
