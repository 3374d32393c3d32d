' Declares the enumerations and structures that this assembly exposes to COM. It also imports the
' Main8 namespace and gives five of its enumerations short aliases ending in 8. In Visual Basic
' these Imports apply only inside this file. Each enumeration member has an explicit number, and
' COM clients and conversions see those numbers, so changing or reusing any of them changes the
' contract.
Imports Galvator.Risk.Main8

'' we import these separately in case they are ambiguous, namely they have the same member
Imports StatType8 = Galvator.Risk.Main8.RiskStatisticType
Imports CreationSource8 = Galvator.Risk.Main8.RiskCreationSource
Imports TimeSeriesProjection8 = Galvator.Risk.Main8.RiskTimeSeriesProjection
Imports DetailFormat8 = Galvator.Risk.Main8.RiskTimeSeriesDetailFormat
Imports DateDetail8 = Galvator.Risk.Main8.RiskTimeSeriesFormat

#Region " Conversion enumerations "

' Do not modify the values of the types from the original assembly
' to facilitate conversion to XDK8 from XDK.

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskReportType
    ''' <summary>
    ''' Numbered from 0 in declaration order, so a zero-initialized variable means OutputsReport.
    ''' </summary>
    OutputsReport = 0
    InputsReport = 1
    SummaryReport = 2
    DetailsReport = 3
    SensitivitiesReport = 4
    ScenariosReport = 5
    TemplateReport = 6
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskReportSimulationDataSubType
    InputsOutputs = 0
    Outputs = 1
    Inputs = 2
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskReportSummaryStatisticsSubType
    InputsOutputs = 0
    Outputs = 1
    Inputs = 2
    SideBySide = 3
    ''' <summary>
    ''' These values continue the 0 to 2 sequence used by RiskReportSimulationDataSubType for the
    ''' same three names.
    ''' </summary>
    PoorMansMessy = 4
    Compare = 5
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskStressMethod
    PercentileRange = 0
    SubstituteFunction = 1
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskStatisticFunctionUpdating
    EachIteration = 0
    EachSimulation = 1
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskTypeOfCorrelatedFunctions
    ''' <summary>
    ''' Numbering starts at 1, so a zero-initialized variable of this type holds 0, which matches no
    ''' named member.
    ''' </summary>
    RegularDistribution = 1
    TimeSeries = 2
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskScalingFactor
    ''' <summary>
    ''' None is 0, the value an uninitialized variable takes. The other members jump to 1001 through
    ''' 1006, so they cannot be treated as consecutive indexes.
    ''' </summary>
    None = 0
    Thousands = 1001
    Thousandths = 1002
    Millions = 1003
    Millionths = 1004
    Billions = 1005
    Billionths = 1006

End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskSummaryGraphCenterlineStatistic
    Mean = 0
    Median = 1
    Mode = 2
End Enum


<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskSummaryGraphRange
    P25P75 = 0
    P10P90 = 1
    P5P95 = 2
    P1P99 = 3
    MinMax = 4
    SD1 = 5
    SD2 = 6
    SD3 = 7
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskWindowSize As Integer
    Small = 0
    Medium = 1
    Large = 2
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskSamplingType
    ''' <summary>
    ''' Numbering starts at 2, so 0 and 1 are not named sampling types.
    ''' </summary>
    MonteCarlo = 2
    LatinHypercube = 3
    Optimized = 4
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskResultsStorage
    PromptOnSave = 0
    SaveInWorkbook = 1
    NeverSave = 2
    SaveToExternalFile = 3
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskScenarioDisplayMode
    ''' <summary>
    ''' Automatic at -1 is separate from [Default] at 3. The brackets are needed because Default is
    ''' a Visual Basic keyword.
    ''' </summary>
    Automatic = -1
    ActualValues = 0
    PercentileValues = 1
    InputSignificance = 2
    [Default] = 3
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskSensitivityTornadoFormat
    Automatic = -1
    RegressionCoefficients = 0
    RegressionMappedValues = 1
    CorrelationCoefficients = 2
    ChangeInOutputStatistic = 3
    ContributionToVariance = 4
    Difference = 5
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskSimResultSource
    None = 0
    StandardSimulation = 1
    Optimization = 2
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskSimulationCompletionStatus
    CanceledNoResults = 0
    CanceledPartialResults = 1
    CompletedSuccessfully = 2
    ErrorOccurred = 3
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskStandardRecalcBehavior
    StaticValues = 0
    RandomValues = 1
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskStaticValueType
    ModifiedExpectedValue = 0
    ExactExpectedValue = 1
    Mode = 2
    Percentile = 3
    ActualValue = 4
    Random = 5
End Enum

<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskStatisticType
    Minimum = 0
    Maximum = 1
    Mean = 2
    Mode = 3
    Median = 4
    Skewness = 5
    Kurtosis = 6
    StdDeviation = 7
    Variance = 8
    ''' <summary>
    ''' Percentile names only the kind of statistic. This enumeration carries no percentile level.
    ''' </summary>
    Percentile = 9
    Range = 10
End Enum

#End Region

#Region " Structs "

<System.Runtime.InteropServices.ComVisible(True)>
Public Structure RiskSensitivityData
    ''' <summary>
    ''' As a structure, assignment and passing by value copy both fields. The index and coefficient
    ''' travel together as one pair.
    ''' </summary>
    Public InputIndex As Integer
    Public Coefficient As Double
End Structure

<System.Runtime.InteropServices.ComVisible(True)>
Public Structure RiskStatisticSensitivityData
    Public InputIndex As Integer
    ''' <summary>
    ''' Nothing here requires MinimumValue to be less than or equal to MaximumValue. Callers get
    ''' whatever was stored.
    ''' </summary>
    Public MinimumValue As Double
    Public MaximumValue As Double
End Structure

#End Region
