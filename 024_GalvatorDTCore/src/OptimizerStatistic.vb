''' <summary>
''' Statistic of an optimizer goal or constraint. Values start at 1 as in Risk.Main's enum of the
''' same name, so the enum default of 0 matches no statistic; the later members are the ones the
''' XLUtil formatter and the qualified callers name.
''' </summary>
Public Enum OptimizerStatistic
  Mean = 1
  StdDeviation = 2
  Variance = 3
  Skewness = 4
  Kurtosis = 5
  Minimum = 6
  Maximum = 7
  Range = 8
  Mode = 9
  Percentile = 10
  Target = 11
  Value = 12
  XValue = 13
  Median = 14
  Converged = 15
  TooClose = 16
  Formula = 17
  DistributionStatistic = 18
  simStatType_AdjustableCellValue = 19
  ' Kinds the RISKOptimizer model code names that no member above stands for.
  _NotDefined = 0
  AllEqual = 20
  ForcePercentile = 21
  ' Statistics the RISKOptimizer run server (032) names.
  PercRisk = 22
  CertaintyToMinimum = 23
  CertaintyToMaximum = 24
  CellToOptimize = 25
  Custom = 26
  ' Statistics the RISKOptimizer report (009) names.
  CVaR = 27
  Regression = 28
End Enum
