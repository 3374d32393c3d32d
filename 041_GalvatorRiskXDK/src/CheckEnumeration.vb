Imports Galvator.Risk.Main
''' <summary>
''' Each check returns the value unchanged when it is a listed member. Any other value,
''' including an unnamed integer cast from a COM caller, throws ArgumentOutOfRangeException with
''' the argument name as the parameter name.
''' </summary>
Friend Class CheckEnumeration

    ''' <summary>
    ''' A flag of 1 rejects Median and a flag of 0 rejects Range. Any other flag value accepts
    ''' both, and the other listed statistics are accepted whatever the flag.
    ''' </summary>
    Public Overloads Shared Sub StatisticType(ByVal p_ArgValue As RiskStatisticType, _
                                              ByVal p_CheckForAdvToolsOrSensDefault As Int64, _
                                              Optional ByVal p_ArgName As String = "StatisticType")

        ' The Select compares the value against named members one case at a time, and the first
        ' matching case wins. A member can therefore be given its own flag-dependent rule above
        ' the general list without also appearing in it. No field is read or written, so calls can
        ' come in any order and repeat freely.
        Select Case p_ArgValue
            Case RiskStatisticType.Median
                ' Median throws only when the flag equals exactly 1. With a flag of 0, 2 or -1,
                ' Median passes, because the flag is compared with the literal and not treated as
                ' a Boolean.
                If p_CheckForAdvToolsOrSensDefault = 1 Then Throw New ArgumentOutOfRangeException(p_ArgName)
            Case RiskStatisticType.Range
                ' Range throws only when the flag equals exactly 0. With a flag of 1, Range
                ' passes, which is the reverse of the Median rule above. Given the same flag, at
                ' most one of the two is rejected: a flag of 1 rejects Median, a flag of 0 rejects
                ' Range, and any other flag rejects neither.
                If p_CheckForAdvToolsOrSensDefault = 0 Then Throw New ArgumentOutOfRangeException(p_ArgName)
            ' These nine statistics fall through with no action and the Sub ends normally, so for
            ' them the flag has no effect. Because this routine is a Sub, callers cannot use it
            ' inline to pass the value on the way the Function checks below allow.
            Case RiskStatisticType.Minimum, RiskStatisticType.Maximum, RiskStatisticType.Mean, RiskStatisticType.Mode, _
                   RiskStatisticType.Skewness, RiskStatisticType.Kurtosis, RiskStatisticType.StdDeviation, _
                   RiskStatisticType.Variance, RiskStatisticType.Percentile
                    'nothing to do
            Case Else
                ' Any statistic member not named in an earlier case lands here along with
                ' out-of-range integers. Adding a new member to the enumeration therefore makes it
                ' fail until it is added to a case.
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Sub

    ''' <summary>
    ''' Accepts EqualArea, EqualInterval and EqualProbability only.
    ''' </summary>
    Public Overloads Shared Function ChiSqBinArrangement(ByVal p_ArgValue As RiskChiSqBinArrangement, _
                                                  Optional ByVal p_ArgName As String = "ChiSqBinArrangement") _
                                                  As RiskChiSqBinArrangement
        ' The members that pass are EqualIntervals, EqualProbabilities and CustomBins, and any
        ' other value reaches Case Else.
        Select Case p_ArgValue
            Case RiskChiSqBinArrangement.EqualIntervals, RiskChiSqBinArrangement.EqualProbabilities, RiskChiSqBinArrangement.CustomBins
                ' Returning the argument lets a caller check and assign in one expression, for
                ' example storing the result of ChiSqBinArrangement(value) straight into a
                ' setting. Such code sees the exception before any assignment happens.
                Return p_ArgValue
            Case Else
                ' The single-string constructor sets ParamName to p_ArgName and leaves the message
                ' at the framework default, so callers that want context must read ParamName.
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function

    ''' <summary>
    ''' Accepts no filter, include outside bounds, or exclude outside bounds.
    ''' </summary>
    Public Overloads Shared Function FilterType(ByVal p_ArgValue As RiskFilterType, _
                                                Optional ByVal p_ArgName As String = "FilterType") _
                                                As RiskFilterType
        ' Off, Standard and Iteration are the three filter members that pass unchanged.
        Select Case p_ArgValue
            Case RiskFilterType.Off, RiskFilterType.Standard, RiskFilterType.Iteration
                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' Accepts all values, positive only, or negative only.
    ''' </summary>
    Public Overloads Shared Function FitFilterType(ByVal p_ArgValue As RiskFitFilterType, _
                                           Optional ByVal p_ArgName As String = "FitFilterType") _
                                           As RiskFitFilterType

        ' The three accepted fit-filter members are Off, Absolute and Relative. No flag or second
        ' argument changes this set.
        Select Case p_ArgValue
            Case RiskFitFilterType.Off, RiskFitFilterType.Absolute, RiskFitFilterType.Relative
                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' Six data types are accepted, and anything else throws.
    ''' </summary>
    Public Overloads Shared Function FitDataType(ByVal p_ArgValue As RiskFitDataType, _
                                         Optional ByVal p_ArgName As String = "FitDataType") _
                                         As RiskFitDataType
        ' The six data types that pass are the three sample kinds, the two density-point kinds and
        ' CumulativePoints. The line continuations in the case list join them into one case.
        Select Case p_ArgValue
            Case RiskFitDataType.ContinuousSamples, RiskFitDataType.DiscreteSamples, _
                 RiskFitDataType.CountedDiscreteSamples, RiskFitDataType.UnnormalizedDensityPoints, _
                 RiskFitDataType.NormalizedDensityPoints, RiskFitDataType.CumulativePoints

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' Only a cell or a range name is accepted as an input type.
    ''' </summary>
    Public Overloads Shared Function AdvSensInputType(ByVal p_ArgValue As RiskAdvSensInputType, _
                                           Optional ByVal p_ArgName As String = "AdvSensInputType") _
                                           As RiskAdvSensInputType
        ' The accepted input types are CellBasedInput and DistributionBasedInput, and any other
        ' value throws.
        Select Case p_ArgValue
            Case RiskAdvSensInputType.CellBasedInput, RiskAdvSensInputType.DistributionBasedInput

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' Accepts the six listed variation methods, Auto included.
    ''' </summary>
    Public Overloads Shared Function AdvSensVariationMethod(ByVal p_ArgValue As RiskAdvSensVariationMethod, _
                                          Optional ByVal p_ArgName As String = "AdvSensVariationMethod") _
                                          As RiskAdvSensVariationMethod
        ' Six named methods pass here: percent and actual change from the base value, the min-max
        ' range, distribution percentiles, values from a table and values from an Excel range.
        ' Every other value, whatever it is called, reaches Case Else.
        Select Case p_ArgValue
            Case RiskAdvSensVariationMethod.PercentChangeFromBaseValue, RiskAdvSensVariationMethod.ActualChangeFromBaseValue, _
                 RiskAdvSensVariationMethod.MinMaxRange, RiskAdvSensVariationMethod.DistributionPercentiles, _
                 RiskAdvSensVariationMethod.ValuesFromTable, RiskAdvSensVariationMethod.ValuesFromExcelRange

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' Accepts the standard or compact report only.
    ''' </summary>
    Public Overloads Shared Function BatchFitReportStyle(ByVal p_ArgValue As RiskBatchFitReportStyle, _
                                          Optional ByVal p_ArgName As String = "BatchFitReportStyle") _
                                          As RiskBatchFitReportStyle
        ' Standard and Live are the two report styles returned unchanged.
        Select Case p_ArgValue
            Case RiskBatchFitReportStyle.Standard, RiskBatchFitReportStyle.Live

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' Accepts embedded, free or below placement.
    ''' </summary>
    Public Overloads Shared Function ChartInExcelPlacement(ByVal p_ArgValue As RiskChartInExcelPlacement, _
                                          Optional ByVal p_ArgName As String = "ChartInExcelPlacement") _
                                          As RiskChartInExcelPlacement
        ' The three accepted placements are NewWorkbook, ActiveWorkbook and SpecificCell.
        Select Case p_ArgValue
            Case RiskChartInExcelPlacement.NewWorkbook, RiskChartInExcelPlacement.ActiveWorkbook, RiskChartInExcelPlacement.SpecificCell
                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' Accepts Fixed, AX, XB and AXB.
    ''' </summary>
    Public Overloads Shared Function FitLimitType(ByVal p_ArgValue As RiskFitLimitType, _
                                          Optional ByVal p_ArgName As String = "FitLimitType") _
                                          As RiskFitLimitType
        ' The accepted limit types are Fixed, Unsure, Open and BoundedButUnknown. The case spans
        ' two physical lines joined by a continuation.
        Select Case p_ArgValue
            Case RiskFitLimitType.Fixed, RiskFitLimitType.Unsure, RiskFitLimitType.Open, _
                 RiskFitLimitType.BoundedButUnknown
                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' Accepts Bayes or Classic only.
    ''' </summary>
    Public Overloads Shared Function FitMethod(ByVal p_ArgValue As RiskFitMethod, _
                                          Optional ByVal p_ArgName As String = "FitMethod") _
                                          As RiskFitMethod
        ' EstimatedParameters and PredefinedDistributions are the two fit methods that pass.
        Select Case p_ArgValue
            Case RiskFitMethod.EstimatedParameters, RiskFitMethod.PredefinedDistributions
                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' None is a valid value here and passes, alongside the named statistics.
    ''' </summary>
    Public Overloads Shared Function FitStatistic(ByVal p_ArgValue As RiskFitStatistic, _
                                          Optional ByVal p_ArgName As String = "FitStatistic") _
                                          As RiskFitStatistic
        ' Besides None, seven statistics pass: Anderson-Darling, chi-square, Kolmogorov-Smirnov,
        ' RMS error, AIC, BIC and AvLogL. That makes eight members in all.
        Select Case p_ArgValue
            Case RiskFitStatistic.None, RiskFitStatistic.AndersonDarling, _
                 RiskFitStatistic.ChiSq, RiskFitStatistic.KolmogorovSmirnov, _
                 RiskFitStatistic.RMSError, RiskFitStatistic.AIC, _
                 RiskFitStatistic.BIC, RiskFitStatistic.AvLogL
                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' Only the two inclusive comparisons are accepted.
    ''' </summary>
    Public Overloads Shared Function GoalSeekComparisonMethod(ByVal p_ArgValue As RiskGoalSeekComparisonMethod, _
                                          Optional ByVal p_ArgName As String = "GoalSeekComparisonMethod") _
                                          As RiskGoalSeekComparisonMethod
        ' The two comparison methods returned are PercentOfTargetValue and
        ' DistanceFromTargetValue.
        Select Case p_ArgValue
            Case RiskGoalSeekComparisonMethod.PercentOfTargetValue, RiskGoalSeekComparisonMethod.DistanceFromTargetValue

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' None is accepted, along with the three simulation stages.
    ''' </summary>
    Public Overloads Shared Function MacroMode(ByVal p_ArgValue As RiskMacroMode, _
                                          Optional ByVal p_ArgName As String = "MacroMode") _
                                          As RiskMacroMode
        ' The four modes that pass are VBAMacro, GoalSeekTool, SolverTool and EvolverTool. A None
        ' member is not listed, so one would fall to Case Else.
        Select Case p_ArgValue
            Case RiskMacroMode.VBAMacro, RiskMacroMode.GoalSeekTool, RiskMacroMode.SolverTool, RiskMacroMode.EvolverTool

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' PromptOnSave passes this check, so callers that cannot prompt must reject it themselves,
    ''' as WriteWorkbookInformation does.
    ''' </summary>
    Public Overloads Shared Function ResultsStorage(ByVal p_ArgValue As RiskResultsStorage, _
                                          Optional ByVal p_ArgName As String = "ResultsStorage") _
                                          As RiskResultsStorage
        ' Four storage options pass: PromptOnSave, SaveInWorkbook, NeverSave and
        ' SaveToExternalFile. The check stays context-free, so any limit tied to a particular
        ' caller is not applied here.
        Select Case p_ArgValue
            Case RiskResultsStorage.PromptOnSave, RiskResultsStorage.SaveInWorkbook, RiskResultsStorage.NeverSave, RiskResultsStorage.SaveToExternalFile

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' Accepts Code, Text or Value.
    ''' </summary>
    Public Overloads Shared Function RegressionCoefficientFormat(ByVal p_ArgValue As RiskRegressionCoefficientFormat, _
                                          Optional ByVal p_ArgName As String = "RegressionCoefficientFormat") _
                                          As RiskRegressionCoefficientFormat
        ' EquationCoefficients, StdBCoefficients and MappedValues are the three coefficient
        ' formats returned.
        Select Case p_ArgValue
            Case RiskRegressionCoefficientFormat.EquationCoefficients, RiskRegressionCoefficientFormat.StdBCoefficients, RiskRegressionCoefficientFormat.MappedValues

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' Accepts a new sheet, or after the model's last used cell.
    ''' </summary>
    Public Overloads Shared Function ExcelReportPlacement(ByVal p_ArgValue As RiskExcelReportPlacement, _
                                          Optional ByVal p_ArgName As String = "ExcelReportPlacement") _
                                          As RiskExcelReportPlacement
        ' ActiveWorkbook and NewWorkbook are the two report placements accepted.
        Select Case p_ArgValue
            Case RiskExcelReportPlacement.ActiveWorkbook, RiskExcelReportPlacement.NewWorkbook

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' None is accepted as well as the three content types.
    ''' </summary>
    Public Overloads Shared Function ReportOutputsSubType(ByVal p_ArgValue As RiskReportOutputsSubType, _
                                          Optional ByVal p_ArgName As String = "ReportOutputsSubType") _
                                          As RiskReportOutputsSubType
        ' The four accepted output subtypes are Graphs, CompactOutput, OverlayOutputs and
        ' OverlaySimulations. No None member appears in the list.
        Select Case p_ArgValue
            Case RiskReportOutputsSubType.Graphs, RiskReportOutputsSubType.CompactOutput, RiskReportOutputsSubType.OverlayOutputs, _
                 RiskReportOutputsSubType.OverlaySimulations

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function

    ''' <summary>
    ''' There is no None member among the accepted values, so an empty selection cannot pass.
    ''' </summary>
    Public Overloads Shared Function ReportInputsSubType(ByVal p_ArgValue As RiskReportInputsSubType, _
                                          Optional ByVal p_ArgName As String = "ReportInputsSubType") _
                                          As RiskReportInputsSubType
        ' OverlayResults, Distribution, OverlaySimulations and TimeSeries are the four input
        ' subtypes that pass.
        Select Case p_ArgValue
            Case RiskReportInputsSubType.OverlayResults, RiskReportInputsSubType.Distribution, RiskReportInputsSubType.OverlaySimulations, _
                 RiskReportInputsSubType.TimeSeries

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function

    ''' <summary>
    ''' Accepts Static, Dynamic or Both.
    ''' </summary>
    Public Overloads Shared Function ReportSummaryStatisticsSubType(ByVal p_ArgValue As RiskReportSummaryStatisticsSubType, _
                                          Optional ByVal p_ArgName As String = "ReportSummaryStatisticsSubType") _
                                          As RiskReportSummaryStatisticsSubType
        ' The accepted summary subtypes are InputsOutputs, Outputs and Inputs.
        Select Case p_ArgValue
            Case RiskReportSummaryStatisticsSubType.InputsOutputs, RiskReportSummaryStatisticsSubType.Outputs, RiskReportSummaryStatisticsSubType.Inputs

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function

    ''' <summary>
    ''' Accepts RawData, Statistics or All.
    ''' </summary>
    Public Overloads Shared Function ReportDetailedStatisticsSubType(ByVal p_ArgValue As RiskReportDetailedStatisticsSubType, _
                                          Optional ByVal p_ArgName As String = "ReportDetailedStatisticsSubType") _
                                          As RiskReportDetailedStatisticsSubType
        ' This uses the same three-member pattern as the summary check, with InputsOutputs,
        ' Outputs and Inputs, but against the detailed-statistics enumeration. A value from one
        ' enumeration does not pass the other check without a cast.
        Select Case p_ArgValue
            Case RiskReportDetailedStatisticsSubType.InputsOutputs, RiskReportDetailedStatisticsSubType.Outputs, RiskReportDetailedStatisticsSubType.Inputs

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function

    ''' <summary>
    ''' Accepts none, static or scatter.
    ''' </summary>
    Public Overloads Shared Function ReportSensitivitiesSubType(ByVal p_ArgValue As RiskReportSensitivitiesSubType, _
                                          Optional ByVal p_ArgName As String = "ReportSensitivitiesSubType") _
                                          As RiskReportSensitivitiesSubType
        ' The accepted sensitivity subtypes are Sensitivity, SensitivityAndGraph and
        ' SensitivityScatters.
        Select Case p_ArgValue
            Case RiskReportSensitivitiesSubType.Sensitivity, RiskReportSensitivitiesSubType.SensitivityAndGraph, RiskReportSensitivitiesSubType.SensitivityScatters

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function

    ''' <summary>
    ''' Accepts none, summary or detail.
    ''' </summary>
    Public Overloads Shared Function ReportScenariosSubType(ByVal p_ArgValue As RiskReportScenariosSubType, _
                                          Optional ByVal p_ArgName As String = "ReportScenariosSubType") _
                                          As RiskReportScenariosSubType
        ' Scenarios, ScenariosAndGraph and ScenariosScatters are the three scenario subtypes
        ' returned unchanged.
        Select Case p_ArgValue
            Case RiskReportScenariosSubType.Scenarios, RiskReportScenariosSubType.ScenariosAndGraph, RiskReportScenariosSubType.ScenariosScatters

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' Accepts Inputs, Outputs or Both.
    ''' </summary>
    Public Overloads Shared Function ReportSimulationDataSubtype(ByVal p_ArgValue As RiskReportSimulationDataSubType, _
                                          Optional ByVal p_ArgName As String = "ReportSimulationDataSubtype") _
                                          As RiskReportSimulationDataSubType
        ' The members that pass are Inputs, Outputs and InputsOutputs. The default p_ArgName keeps
        ' the lower-case t of the method name, so an exception reports that exact spelling.
        Select Case p_ArgValue
            Case RiskReportSimulationDataSubType.Inputs, RiskReportSimulationDataSubType.Outputs, RiskReportSimulationDataSubType.InputsOutputs

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' Accepts percentiles or sigma.
    ''' </summary>
    Public Overloads Shared Function StressMethod(ByVal p_ArgValue As RiskStressMethod, _
                                          Optional ByVal p_ArgName As String = "StressMethod") _
                                          As RiskStressMethod
        ' PercentileRange and SubstituteFunction are the two stress methods accepted.
        Select Case p_ArgValue
            Case RiskStressMethod.PercentileRange, RiskStressMethod.SubstituteFunction

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' Accepts the four styles, NoStyle included.
    ''' </summary>
    Public Overloads Shared Function CellFormattingStyle(ByVal p_ArgValue As RiskCellFormattingStyle, _
                                          Optional ByVal p_ArgName As String = "CellFormattingStyle") _
                                          As RiskCellFormattingStyle
        ' The four styles that pass are BackgroundColor, FontColor, BorderColor and
        ' FontAndBorderColor.
        Select Case p_ArgValue
            Case RiskCellFormattingStyle.BackgroundColor, RiskCellFormattingStyle.FontColor, RiskCellFormattingStyle.BorderColor, RiskCellFormattingStyle.FontAndBorderColor

                Return p_ArgValue
            Case Else
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
    ''' <summary>
    ''' The default argument name is "RiskWindowSize", so errors report that name unless the
    ''' caller passes another.
    ''' </summary>
    Public Overloads Shared Function WindowSize(ByVal p_ArgValue As RiskWindowSize, _
                                          Optional ByVal p_ArgName As String = "RiskWindowSize") _
                                          As RiskWindowSize
        ' Small, Medium and Large are the three sizes returned.
        Select Case p_ArgValue
            Case RiskWindowSize.Small, RiskWindowSize.Medium, RiskWindowSize.Large

                Return p_ArgValue
            Case Else
                ' As in every check here, the thrown ParamName comes from p_ArgName and not from
                ' the enumeration's type name. A caller that validates a property should therefore
                ' pass its own property name to keep error reports accurate.
                Throw New ArgumentOutOfRangeException(p_ArgName)
        End Select
    End Function
End Class
