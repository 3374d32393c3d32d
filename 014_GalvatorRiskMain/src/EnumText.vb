' Turns enumeration values from the risk and fitting libraries into display text. Most shared
' functions hand their value to the context's EnumString. They pass whether menu accelerator keys
' should be kept and, for a few types, a variant key as a third argument. A few functions build
' the text themselves. Random number generator names are fixed strings, centerline statistics
' reuse the text of the matching distribution statistic, and four summary ranges are written out
' as percentage pairs. Each Select Case throws ArgumentOutOfRangeException for unlisted values,
' except the one in SummaryGraphRange, which falls back to EnumString.
Option Explicit On
Option Strict On
Option Infer Off

Public Class EnumText
  ''' <summary>
  ''' The optional flag goes straight through as the second EnumString argument, so menu-building
  ''' callers can ask for accelerator markers while other callers get text without them by default.
  ''' </summary>
  Public Shared Function ArtistCurveFormat(ByVal p_Context As RiskContext, ByVal p_Value As ArtistCurveFormat, _
                                           Optional ByVal p_IncludeStandardMenuAccelerators As Boolean = False) As String
    Return p_Context.EnumString(p_Value, p_IncludeStandardMenuAccelerators)
  End Function

  ''' <summary>
  ''' Offers no accelerator option, so the value is always resolved with accelerators off, as in the
  ''' other functions here that take no flag.
  ''' </summary>
  Public Shared Function CorrelationMethod(ByVal p_Context As RiskContext, ByVal p_Value As CorrelationMethod) As String
    Return p_Context.EnumString(p_Value, False)
  End Function

  Public Shared Function DistDisplayFormat(ByVal p_Context As RiskContext, ByVal p_Value As DistDisplayFormat, _
                                           Optional ByVal p_IncludeStandardMenuAccelerators As Boolean = False) As String
    Return p_Context.EnumString(p_Value, p_IncludeStandardMenuAccelerators)
  End Function

  Public Shared Function DistSecondaryAxisOverlay(ByVal p_Context As RiskContext, ByVal p_Value As DistSecondaryAxisOverlay, _
                                                  Optional ByVal p_IncludeStandardMenuAccelerators As Boolean = False) As String
    Return p_Context.EnumString(p_Value, p_IncludeStandardMenuAccelerators)
  End Function

  Public Shared Function DistributionStatistic(ByVal p_Context As RiskContext, _
                                               ByVal p_Value As Galvator.DT.Core.DistributionStatistic, _
                                               Optional ByVal p_IncludeAcceleratorKeysIfAvailable As Boolean = False) As String
    Return p_Context.EnumString(p_Value, p_IncludeAcceleratorKeysIfAvailable)
  End Function

  Public Shared Function FitEstimationMethod(ByVal p_Context As RiskContext, ByVal p_Value As Galvator.DT.Core.FitLib.FitEstimationMethod) As String
    Return p_Context.EnumString(p_Value, False)
  End Function

  Public Shared Function FitDataType(ByVal p_Context As RiskContext, ByVal p_Value As FitDataType, _
                                     Optional ByVal p_IncludeStandardMenuAccelerators As Boolean = False) As String
    Return p_Context.EnumString(p_Value, p_IncludeStandardMenuAccelerators)
  End Function

  Public Shared Function FitFilterType(ByVal p_Context As RiskContext, ByVal p_Value As FitFilterType) As String
    Return p_Context.EnumString(p_Value, False)
  End Function

  Public Shared Function FitMethod(ByVal p_Context As RiskContext, ByVal p_Value As FitMethod) As String
    Return p_Context.EnumString(p_Value, False)
  End Function

  Public Shared Function FitStatistic(ByVal p_Context As RiskContext, _
                                      ByVal p_FitStatistic As FitStatistic, _
                                      ByVal p_Format As FitStatisticDescriptionFormat, _
                                      Optional ByVal p_IncludeStandardMenuAccelerators As Boolean = False) As String
    Dim l_String As String
    ' The format picks the variant key sent as EnumString's third argument: Abbreviation asks for
    ' the short form, while FullDescription passes an empty key instead.
    Select Case p_Format
      Case FitStatisticDescriptionFormat.Abbreviation : l_String = "Abbreviation"
      Case FitStatisticDescriptionFormat.FullDescription : l_String = ""
      ' Any other format value, such as an arbitrary integer cast to the enum, is rejected rather
      ' than given some default text.
      Case Else : Throw New ArgumentOutOfRangeException("Format")
    End Select
    Return p_Context.EnumString(p_FitStatistic, p_IncludeStandardMenuAccelerators, l_String)
  End Function

  Public Shared Function FunctionSwapReportType(ByVal p_Context As RiskContext, ByVal p_Value As FunctionSwapReportType) As String
    Return p_Context.EnumString(p_Value, False)
  End Function

  Public Shared Function GraphLegendView(ByVal p_Context As RiskContext, ByVal p_Value As GraphLegendView) As String
    Return p_Context.EnumString(p_Value, False)
  End Function

  ''' <summary>
  ''' Does not use the context at all and returns literal names, so this text never varies with the
  ''' context; Mersenne Twister is the only one whose text differs from its member name, by the
  ''' added space.
  ''' </summary>
  Public Shared Function RandomNumberGenerator(ByVal p_Context As RiskContext, ByVal p_Value As Galvator.Risk.Main.RandomNumberGenerator) As String
    Dim l_String As String
    Select Case p_Value
      Case Main.RandomNumberGenerator.KISS : l_String = "KISS"
      Case Main.RandomNumberGenerator.KISS_SWB : l_String = "KISS_SWB"
      Case Main.RandomNumberGenerator.LFIB4 : l_String = "LFIB4"
      Case Main.RandomNumberGenerator.MersenneTwister : l_String = "Mersenne Twister"
      Case Main.RandomNumberGenerator.MRG32k3a : l_String = "MRG32k3a"
      Case Main.RandomNumberGenerator.MWC : l_String = "MWC"
      Case Main.RandomNumberGenerator.RAN3I : l_String = "RAN3I"
      Case Main.RandomNumberGenerator.SWB : l_String = "SWB"
      ' An unlisted generator throws, so a new member of the enum needs its own case here.
      Case Else : Throw New ArgumentOutOfRangeException("RandomNumberGenerator")
    End Select
    Return l_String
  End Function

  Public Shared Function SamplingType(ByVal p_Context As RiskContext, ByVal p_Value As SamplingType) As String
    Return p_Context.EnumString(p_Value, False)
  End Function

  Public Shared Function SensitivityTornadoFormat(ByVal p_Context As RiskContext, _
                                                  ByVal p_Value As SensitivityTornadoFormat, _
                                                  Optional ByVal p_IncludeAcceleratorKeysIfAvailable As Boolean = False) As String
    Return p_Context.EnumString(p_Value, p_IncludeAcceleratorKeysIfAvailable)
  End Function

  Public Shared Function ScenarioDisplayMode(ByVal p_Context As RiskContext, ByVal p_Value As ScenarioDisplayMode) As String
    Return p_Context.EnumString(p_Value, False)
  End Function

  Public Shared Function StatFunctionCategory(ByVal p_Context As RiskContext, _
                                              ByVal p_Value As StatFunctionCategory, _
                                              Optional ByVal p_IsSingular As Boolean = False) As String
    ' The plural variant key is requested unless p_IsSingular is True, in which case an empty key
    ' is passed; accelerators are always off.
    Return p_Context.EnumString(p_Value, False, If(p_IsSingular, "", "Plural"))
  End Function

  Public Shared Function StaticValueType(ByVal p_Context As RiskContext, ByVal p_Value As StaticValueType) As String
    Return p_Context.EnumString(p_Value, False)
  End Function

  ''' <summary>
  ''' Routes Mean, Median and Mode through DistributionStatistic, so the centerline text is
  ''' identical to the text that function gives for the same statistic; the accelerator flag takes
  ''' its default of False.
  ''' </summary>
  Public Shared Function SummaryGraphCenterlineStatistic(ByVal p_Context As RiskContext, _
                                                         ByVal p_Value As SummaryGraphCenterlineStatistic) As String
    Dim l_String As String
    Select Case p_Value
      Case Main.SummaryGraphCenterlineStatistic.Mean : l_String = EnumText.DistributionStatistic(p_Context, Galvator.DT.Core.DistributionStatistic.Mean)
      Case Main.SummaryGraphCenterlineStatistic.Median : l_String = EnumText.DistributionStatistic(p_Context, Galvator.DT.Core.DistributionStatistic.Median)
      Case Main.SummaryGraphCenterlineStatistic.Mode : l_String = EnumText.DistributionStatistic(p_Context, Galvator.DT.Core.DistributionStatistic.Mode)
      ' Anything other than the three centerline statistics throws rather than falling back to
      ' EnumString.
      Case Else : Throw New ArgumentOutOfRangeException("SummaryGraphCenterlineStatistic")
    End Select
    Return l_String
  End Function
  
  Public Shared Function SummaryGraphRange(ByVal p_Context As RiskContext, ByVal p_Value As SummaryGraphRange) As String
    Dim l_String As String
    ' The four percentile-pair members become literal ranges, for example P10P90 gives "10% -
    ' 90%"; any other member is not rejected here but resolved through EnumString with
    ' accelerators off.
    Select Case p_Value
      Case Main.SummaryGraphRange.P25P75 : l_String = "25% - 75%"
      Case Main.SummaryGraphRange.P10P90 : l_String = "10% - 90%"
      Case Main.SummaryGraphRange.P5P95 : l_String = "5% - 95%"
      Case Main.SummaryGraphRange.P1P99 : l_String = "1% - 99%"
      Case Else : l_String = p_Context.EnumString(p_Value, False)
    End Select
    Return l_String
  End Function

  Public Shared Function WindowSize(ByVal p_Context As RiskContext, ByVal p_Value As WindowSize) As String
    Return p_Context.EnumString(p_Value, False)
  End Function

  Public Shared Function ReportExcelWorkbookType(ByVal p_Context As RiskContext, ByVal p_Value As Galvator.DT.Reporting.ReportExcelWorkbookType) As String
    Return p_Context.EnumString(p_Value, False)
  End Function
End Class
