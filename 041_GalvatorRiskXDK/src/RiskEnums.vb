' Declares integer-backed enumerations and one plain-data structure, all marked visible to COM so
' that COM clients can see the names and pass their values. Every enum member carries an explicit
' value, so each name stays tied to a fixed integer whatever the declaration order, and a client
' that stores or passes the raw number depends on it staying the same. The types hold no state and
' call nothing; they only name values. Several enums reuse a member name with a different number,
' so a value must not be carried from one enum to another as a bare integer.
Imports System.Runtime.InteropServices

<ComVisible(True)>
Public Enum RiskAdvSensInputType As Integer
    CellBasedInput = 0
    DistributionBasedInput = 1
End Enum

<ComVisible(True)>
Public Enum RiskAdvSensVariationMethod As Integer
    PercentChangeFromBaseValue = 0
    ActualChangeFromBaseValue = 1
    MinMaxRange = 2
    DistributionPercentiles = 3
    ValuesFromTable = 4
    ValuesFromExcelRange = 5
    StepAroundBaseValue = 6
End Enum

<ComVisible(True)>
Public Enum RiskAutomaticResultsDisplay As Integer
    ShowOutputGraph = 0
    ShowResultsSummaryWindow = 1
    NoAutomaticResults = 2
    DemoMode = 3
    Complete = 4
    OpenDuringSimulation = 5
    OpenOnlyAfterSimulation = 6
End Enum

<ComVisible(True)>
Public Enum RiskAxis As Integer
    X = 0
    Y = 1
End Enum

<ComVisible(True)>
Public Enum RiskBatchFitReportStyle As Integer
    Standard = 0
    Live = 1
End Enum

<ComVisible(True)>
Public Enum RiskCellFormattingStyle As Integer
    ''' <summary>
    ''' No member is 0, yet an unassigned field or variable of this type defaults to 0, so a 0 here
    ''' can only come from a default or a raw integer and matches none of the four names.
    ''' </summary>
    BackgroundColor = 1
    FontColor = 2
    BorderColor = 3
    FontAndBorderColor = 4
End Enum

<ComVisible(True)>
Public Enum RiskChartInExcelPlacement As Integer
    NewWorkbook = 0
    ActiveWorkbook = 1
    SpecificCell = 2
End Enum

<ComVisible(True)>
Public Enum RiskChiSqBinArrangement As Integer
    EqualIntervals = 0
    EqualProbabilities = 1
    CustomBins = 2
    Optimal = 3
    ''' <summary>
    ''' The lowercase name is kept as written; VB resolves it case-insensitively, but reflection and
    ''' COM clients see this exact spelling, so changing its case changes the public surface.
    ''' </summary>
    right = 4
End Enum

<ComVisible(True)>
Public Structure RiskChiSqBinInformation
    ''' <summary>
    ''' Nothing here keeps BinMinimum at or below BinMaximum; any ordering between the two is left
    ''' to whoever fills the fields.
    ''' </summary>
    Public BinMinimum As Double
    Public BinMaximum As Double
    Public FitOccupation As Double
    Public InputOccupation As Double
End Structure

<ComVisible(True)>
Public Enum RiskCollectDistributionSamples As Integer
    None = 0
    Marked = 1
    All = 2
End Enum

<ComVisible(True)>
Public Enum RiskCorrelationEnabledState As Integer
    AllCorrelationsDisabled = 0
    AllCorrelationsEnabled = 1
End Enum

<ComVisible(True)>
Public Enum RiskDelimiterShadingStyle As Integer
    Off = 0
    OutsideDelimiters = 1
    BetweenDelimiters = 2
End Enum

<ComVisible(True)>
Public Enum RiskDelimiterValueType As Integer
    XValues = 0
    PValues = 1
    XYValues = 2
End Enum

<ComVisible(True)>
Public Enum RiskDistributionDisplayFormat As Integer
    Automatic = 0
    ProbabilityDensity = 1
    RelativeFrequency = 2
    DiscreteProbability = 3
    CumulativeAscending = 4
    CumulativeDescending = 5
    Histogram = 6
    Both = 7
    GraphOnly = 8
End Enum

<ComVisible(True)>
Public Enum RiskDistributionSecondaryAxisOverlay As Integer
    None = 0
    ''' <summary>
    ''' Values 4 and 5 match CumulativeAscending and CumulativeDescending in
    ''' RiskDistributionDisplayFormat, so an integer moved between the two enums keeps its meaning
    ''' for those members, but a 1 (ProbabilityDensity there) names nothing here.
    ''' </summary>
    CumulativeAscending = 4
    CumulativeDescending = 5
End Enum

<ComVisible(True)>
Public Enum RiskDrawingStyle As Integer
    ''' <summary>
    ''' None is -1 so that 0 belongs to a real style: a defaulted variable of this type reads as
    ''' Points, not None. RiskFillStyle, RiskLineStyle, RiskLineWidth and RiskPointStyle follow the
    ''' same layout.
    ''' </summary>
    None = -1
    Points = 0
    Line = 1
    Bars = 2
    Solid = 3
End Enum

<ComVisible(True)>
Public Enum RiskEdition As Integer
    None = -1
    Standard = 0
    Professional = 1
    Industrial = 2
End Enum

<ComVisible(True)>
Public Enum RiskExcelReportPlacement As Integer
    ''' <summary>
    ''' ActiveWorkbook is 0 here but 1 in RiskChartInExcelPlacement and RiskReportPlacement, and
    ''' NewWorkbook is 1 here but 0 and 2 in those; the integer 1 therefore means NewWorkbook to
    ''' this enum and ActiveWorkbook to the other two.
    ''' </summary>
    ActiveWorkbook = 0
    NewWorkbook = 1
    InWorkbookWithModel = 2
    CurrentSheet = 3
    RiskExcelReportDestinationSameIndividualSheet = 4
End Enum

<ComVisible(True)>
Public Enum RiskFillStyle As Integer
    None = -1
    SolidColor = 0
    GradientColor = 1
    Hatched = 2
End Enum

<ComVisible(True)>
Public Enum RiskFilterType As Integer
    ''' <summary>
    ''' Off is -1 here but 0 in RiskFitFilterType, so a defaulted RiskFilterType reads as Standard
    ''' while a defaulted RiskFitFilterType reads as Off.
    ''' </summary>
    Off = -1
    Standard = 0
    Iteration = 1
    minmax = 2
    absminmax = 3
End Enum

<ComVisible(True)>
Public Enum RiskFitDataType As Integer
    ContinuousSamples = 0
    DiscreteSamples = 1
    CountedDiscreteSamples = 2
    UnnormalizedDensityPoints = 3
    NormalizedDensityPoints = 4
    CumulativePoints = 5
    HistogramBin = 6
    CONT_DISTRIBUTION = 7
End Enum

<ComVisible(True)>
Public Enum RiskFitFilterType As Integer
    Off = 0
    Absolute = 1
    Relative = 2
    Basic = 3
End Enum

<ComVisible(True)>
Public Enum RiskFitLimitType As Integer
    Unsure = 0
    Open = 1
    BoundedButUnknown = 2
    Fixed = 3
End Enum

<ComVisible(True)>
Public Enum RiskFitMethod As Integer
    EstimatedParameters = 0
    PredefinedDistributions = 1
End Enum

<ComVisible(True)>
Public Enum RiskFitStatistic As Integer
    ''' <summary>
    ''' With None at -1, a defaulted value of this type is ChiSq rather than None.
    ''' </summary>
    None = -1
    ChiSq = 0
    KolmogorovSmirnov = 1
    AndersonDarling = 2
    RMSError = 3
    AIC = 4
    BIC = 5
    AvLogL = 6
End Enum

<ComVisible(True)>
Public Enum RiskFixedParameter As Integer
    BinomialN = 0
    BinomialP = 1
    HypergeoN = 2
    NegBinS = 3
    GammaShape = 4
    NormalMean = 5
    NormalStdDev = 6
    WeibullShape = 7
End Enum

<ComVisible(True)>
Public Enum RiskGoalSeekComparisonMethod As Integer
    PercentOfTargetValue = 0
    DistanceFromTargetValue = 1
End Enum

<ComVisible(True)>
Public Enum RiskGraphLegendView As Integer
    LegendWithoutStatistics = 0
    LegendWithStatistics = 1
    GridStatistics = 2
    GridData = 3
    NotDisplayed = 4
    Horizontal = 5
End Enum

<ComVisible(True)>
Public Enum RiskHatchStyle As Integer
    None = -1
    ''' <summary>
    ''' No member is 0 and 4 is not assigned, so the numbering jumps from BackwardDiagonal at 3 to
    ''' DiagonalCross at 5, and a defaulted value names no hatch style.
    ''' </summary>
    Vertical = 1
    ForwardDiagonal = 2
    BackwardDiagonal = 3
    DiagonalCross = 5
    Percent05 = 6
    Percent10 = 7
    Percent20 = 8
    Percent25 = 9
    Percent30 = 10
    Percent40 = 11
    Percent50 = 12
    Percent60 = 13
    Percent70 = 14
    Percent75 = 15
    Percent80 = 16
    Percent90 = 17
    LightDownwardDiagonal = 18
    LightUpwardDiagonal = 19
    DarkDownwardDiagonal = 20
    DarkUpwardDiagonal = 21
    WideDownwardDiagonal = 22
    WideUpwardDiagonal = 23
    LightVertical = 24
    LightHorizontal = 25
    NarrowVertical = 26
    NarrowHorizontal = 27
    DarkVertical = 28
    DarkHorizontal = 29
    DashedDownwardDiagonal = 30
    DashedUpwardDiagonal = 31
    DashedHorizontal = 32
    DashedVertical = 33
    SmallConfetti = 34
    LargeConfetti = 35
    ZigZag = 36
    Wave = 37
    DiagonalBrick = 38
    HorizontalBrick = 39
    Weave = 40
    Plaid = 41
    Divot = 42
    DottedGrid = 43
    DottedDiamond = 44
    Shingle = 45
    Trellis = 46
    Sphere = 47
    SmallGrid = 48
    SmallCheckerBoard = 49
    LargeCheckerBoard = 50
    OutlinedDiamond = 51
    SolidDiamond = 52
End Enum

<ComVisible(True)>
Public Enum RiskHistogramOverlayMode As Integer
    Automatic = 0
    SingleHistogram = 1
    SingleHistogramWithAdjustedLimits = 2
    IndependentHistograms = 3
End Enum

<ComVisible(True)>
Public Enum RiskImageFormat As Integer
    BMP = 0
    PNG = 1
    JPG = 2
    Metafile = 3
End Enum

<ComVisible(True)>
Public Enum RiskInterfaceMode As Integer
    ''' <summary>
    ''' Value 1 is not assigned, so the numbering goes from StandardOperation at 0 straight to
    ''' Simulating at 2; a defaulted value reads as StandardOperation.
    ''' </summary>
    Disabled = -1
    StandardOperation = 0
    Simulating = 2
    BrowsingResults = 3
    ApplicationInitializing = 4
    ApplicationTerminating = 5
    FunctionsRemoved = 6
End Enum

<ComVisible(True)>
Public Enum RiskLanguage As Integer
    ''' <summary>
    ''' These two numbers are the only values declared, so a defaulted 0 names no language.
    ''' </summary>
    English = 9
    Spanish = 10
End Enum

<ComVisible(True)>
Public Enum RiskLineStyle As Integer
    None = -1
    Solid = 0
    Dash = 1
    Dot = 2
    DashDot = 3
End Enum

<ComVisible(True)>
Public Enum RiskLineWidth As Integer
    None = -1
    Thin = 0
    Medium = 1
    Thick = 2
End Enum

<ComVisible(True)>
Public Enum RiskMacroMode As Integer
    VBAMacro = 0
    GoalSeekTool = 1
    SolverTool = 2
    EvolverTool = 3
End Enum

<ComVisible(True)>
Public Enum RiskMacroRecalculationBehavior As Integer
    ChangingSamples = 0
    FixedSamples = 1
End Enum

<ComVisible(True)>
Public Enum RiskMultipleCPUMode As Integer
    Automatic = 0
    Enabled = 1
    Disabled = 2
    ''' <summary>
    ''' The brackets escape the reserved word Partial so it can be a member name; callers still see
    ''' the plain name Partial.
    ''' </summary>
    [Partial] = 3
End Enum

<ComVisible(True)>
Public Enum RiskOptimizerAnalysisType As Integer
    Standard = 0
    EfficientFrontier = 1
End Enum

<ComVisible(True)>
Public Enum RiskOptimizerConstraintEntryMode As Integer
    ''' <summary>
    ''' Values start at 1, so a defaulted 0 is neither Simple nor Formula.
    ''' </summary>
    Simple = 1
    Formula = 2
End Enum

<ComVisible(True)>
Public Enum RiskOptimizerConstraintEvaluationTime As Integer
    EachIteration = 0
    EachSimulation = 1
    Automatic = 2
End Enum

<ComVisible(True)>
Public Enum RiskOptimizerConstraintOperator As Integer
    Less = 1
    LessOrEqual = 2
    Greater = 3
    GreaterOrEqual = 4
    Equal = 5
    ''' <summary>
    ''' None is 6, after the real operators, not -1 or 0 as in the drawing enums, so a defaulted 0
    ''' does not read as None.
    ''' </summary>
    None = 6
End Enum

<ComVisible(True)>
Public Enum RiskOptimizerConstraintType As Integer
    ''' <summary>
    ''' Values start at 2, so neither 0 nor 1 names a constraint type.
    ''' </summary>
    Hard = 2
    Soft = 3
End Enum

<ComVisible(True)>
Public Enum RiskOptimizerEngine As Integer
    Automatic = 0
    GeneticAlgorithm = 1
    OptQuest = 2
End Enum

<ComVisible(True)>
Public Enum RiskOptimizerGoalType As Integer
    ''' <summary>
    ''' Numbering starts at 1, leaving 0 without a goal type.
    ''' </summary>
    Minimize = 1
    Maximize = 2
    TargetValue = 3
End Enum

<ComVisible(True)>
Public Enum RiskOptimizerMultiCPUMode As Integer
    Disabled = 0
    Enabled = 1
End Enum

<ComVisible(True)>
Public Enum RiskOptimizerOperator As Integer
    OptOperatorDefaultParentSelection = 1
    OptOperatorDefaultMutation = 2
    OptOperatorDefaultCrossover = 3
    OptOperatorDefaultBacktrack = 4
    OptOperatorArithmeticCrossover = 5
    OptOperatorHeuristicCrossover = 6
    OptOperatorCauchyMutation = 7
    OptOperatorBoundaryMutation = 8
    OptOperatorNonUniformMutation = 9
    OptOperatorLinear = 10
    OptOperatorLocalSearch = 11
    Reproduction = 12
    DirectionMutation = 13
    FeasibleDirectionLocal = 14
End Enum

<ComVisible(True)>
Public Enum RiskOptimizerSolvingMethod As Integer
    Budget = 1
    Grouping = 2
    Order = 3
    Project = 4
    Recipe = 5
    Schedule = 6
End Enum

<ComVisible(True)>
Public Enum RiskOptimizerStatistic As Integer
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
    ''' <summary>
    ''' Value 13 is not assigned, so Median at 14 follows Value at 12; a defaulted 0 names no
    ''' statistic.
    ''' </summary>
    Median = 14
End Enum

<ComVisible(True)>
Public Enum RiskOptimizerStopReason As Integer
    None = 0
    Trials = 1
    Time = 2
    Formula = 3
    Progress = 4
    ''' <summary>
    ''' Values 5 and 7 are not assigned, so the sequence runs 4, 6, 8 before continuing from 9 to
    ''' 12.
    ''' </summary>
    ButtonPressed = 6
    TargetReached = 8
    Other = 9
    AnError = 10
    Automation = 11
    OptimalSolutionFound = 12
End Enum

<ComVisible(True)>
Public Enum RiskOptimizerTimeSpanUnit As Integer
    Hours = 1
    Minutes = 2
    Seconds = 3
    Days = 4
End Enum

<ComVisible(True)>
Public Enum RiskOptimizerWhichSolution As Integer
    ''' <summary>
    ''' Every member is negative, so 0 and every positive number fall outside the named values.
    ''' </summary>
    Best = -1
    Original = -2
    Last = -5
End Enum

<ComVisible(True)>
Public Enum RiskPointStyle As Integer
    None = -1
    Plus = 0
    X = 1
    TriangleUp = 2
    TriangleUpFilled = 3
    TriangleDown = 4
    TriangleDownFilled = 5
    Square = 6
    SquareX = 7
    SquareFilled = 8
    Diamond = 9
    DiamondFilled = 10
    DiamondPlus = 11
    Circle = 12
    CircleFilled = 13
    CirclePlus = 14
End Enum

<ComVisible(True)>
Public Enum RiskProductType As Integer
    Trial = 0
    Beta = 1
    Bought = 2
    Course = 3
    Book = 4
    Student = 5
    Subscription = 6
    RISK = 7
End Enum

<ComVisible(True)>
Public Enum RiskRandomNumberGenerator As Integer
    MersenneTwister = 0
    MRG32k3a = 1
    MWC = 2
    KISS = 3
    LFIB4 = 4
    SWB = 5
    KISS_SWB = 6
    RAN3I = 7
    Rng = 8
    WELLIV = 9
    WELLI512a = 10
    WELL1024a = 11
    WELLI19937a = 12
    MicrosoftExcel97 = 13
    WELL44497a = 14
End Enum

<ComVisible(True)>
Public Enum RiskRegressionCoefficientFormat As Integer
    EquationCoefficients = 0
    StdBCoefficients = 1
    MappedValues = 2
    StandardizedCoefficient = 3
End Enum

<ComVisible(True)>
Public Enum RiskReportDestinationType As Integer
    ''' <summary>
    ''' Starts at 1, so a defaulted 0 names neither destination.
    ''' </summary>
    Excel = 1
    PDF = 2
End Enum

<ComVisible(True)>
Public Enum RiskReportDetailedStatisticsSubType As Integer
    InputsOutputs = 0
    Outputs = 1
    Inputs = 2
    SideBySide = 3
    PoormanMessyCount = 4
    Compare = 5
End Enum

<ComVisible(True)>
Public Enum RiskReportInputsSubType As Integer
    Distribution = 1
    ''' <summary>
    ''' Values 0 and 2 are not assigned, so numbering begins at Distribution = 1 and jumps from
    ''' there to 3; a defaulted value names no sub-type.
    ''' </summary>
    OverlayResults = 3
    OverlaySimulations = 4
    TimeSeries = 5
    Correlations = 6
    Summary = 7
End Enum

<ComVisible(True)>
Public Enum RiskReportOutputsSubType As Integer
    Graphs = 0
    ''' <summary>
    ''' Value 1 is not assigned, so CompactOutput at 2 directly follows Graphs at 0.
    ''' </summary>
    CompactOutput = 2
    OverlayOutputs = 3
    OverlaySimulations = 4
    Results = 5
    Findings = 6
    StatsAndPercentiles = 7
    Percentiles = 8
End Enum

<ComVisible(True)>
Public Enum RiskReportPlacement As Integer
    ActiveWorkbook = 1
    NewWorkbook = 2
End Enum

<ComVisible(True)>
Public Enum RiskReportScenariosSubType As Integer
    Scenarios = 0
    ScenariosAndGraph = 1
    ScenariosScatters = 2
    Compare = 3
    Difference = 4
    Variables = 5
End Enum

<ComVisible(True)>
Public Enum RiskReportSelectionMode As Integer
    ''' <summary>
    ''' Numbering starts at 1, so a defaulted 0 is none of All, Selection or Arguments.
    ''' </summary>
    All = 1
    Selection = 2
    Arguments = 3
End Enum

<ComVisible(True)>
Public Enum RiskReportSensitivitiesSubType As Integer
    ''' <summary>
    ''' This enum starts at 0 with no gaps, so a defaulted value reads as Sensitivity.
    ''' </summary>
    Sensitivity = 0
    SensitivityAndGraph = 1
    SensitivityScatters = 2
    StabilitySensitivity = 3
    TargetSensitivity = 4
    TornadoChart = 5
End Enum
