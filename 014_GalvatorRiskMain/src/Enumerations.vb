''' <summary>
''' Defines named integer codes for options, display modes and statuses, one enum per choice. Most
''' enums number their members upward from zero, so putting a new member in the middle of a list
''' shifts every later value, and any stored or compared numbers shift with it. A few enums set
''' explicit values (negative, gapped, 255, or bit flags), and the comments on those members show
''' the numbers that follow.
''' </summary>
Public Enum ArtistCurveFormat
    General = 0
    Cumul
    CumulD
    Histogram
    Discrete
End Enum

Public Enum AutomaticGraphColor
    DistSimulatedOutput = 0
    DistSimulatedInput
    DistInputOverlay
    DistTheoreticalDistribution
    DistRISKOptimizerOriginal
    TornadoSensitivityBarPrimary
    TornadoSensitivityBarComplementary
    TornadoScenarioBar
    ScatterNormal
    ScatterHighlightPrimary
    ScatterHighlightSecondary
    TrendCenterline
    TrendInnerBand
    TrendOuterBand
    TrendSamplePath
    TrendHistoricalData
    Boxplot
    LetterValue
    GanttSummaryTaskStandardOriginal
    GanttSummaryTaskProbabilisticOriginal
    GanttSummaryTaskStandardIteration
    GanttSummaryTaskProbabilisticIteration
    GanttTaskStandardOriginal
    GanttTaskProbabilisticOriginal
    GanttTaskStandardIteration
    GanttTaskProbabilisticIteration
    GanttTaskBaselineOriginal
    GanttTaskProbabilisticBar
    GanttTaskProbabilisticTails
    GanttTaskProbabilisticMarkers
    GanttDependencyLineOriginal
    GanttDependencyLineIteration
End Enum

Public Enum AutomaticResultsDisplay
    OutputGraph = 0
    SummaryWindow
    None
    DemoMode
    Down
    DuringSimulation
End Enum

Public Enum BatchFitReportStyle
    Standard = 0
    Live
End Enum

Public Enum BrowseWindowDisplayMode
    Distribution = 0
    Sensitivity
    Scenarios
End Enum

''' <summary>
''' Numbering starts at 1, so a zero value, such as an unset field of this type, matches no named
''' member.
''' </summary>
Public Enum CellFormattingStyle
    BackgroundColor = 1
    FontColor
    BorderColor
    FontAndBorderColor
End Enum

Public Enum ChiSqBinArrangement
    EqualIntervals = 0
    EqualProbabilities
    CustomBins
End Enum

''' <summary>
''' Members are powers of two, so they combine bitwise: SimulationResults Or FitDefinitions gives 5,
''' and HasFlag tests each part on its own.
''' </summary>
<Flags>
Public Enum ClearDataItem
    None = 0
    SimulationResults = 1
    Settings = 2
    FitDefinitions = 4
End Enum

Public Enum CollectDistributionSamples
    None = 0
    Marked
    All
End Enum

Public Enum ContToVarianceDisplayFormat
    MagnitudeAndDirection = 0
    MagnitudeOnly
End Enum

Public Enum ConvergenceToleranceType
    Absolute = 0
    Percentage
End Enum

Public Enum CopulaFitRankingMethod
    Name = 0
    AIC
    BIC
    AvLogLikelihood
End Enum

Public Enum CorrelationDefinitionStatus
    ValidDefinition = 0
    InvalidCopulaType
    InvalidRangeSize
    InvalidDimensionality
    DimensionalityTooBig
    Unimplemented
End Enum

Public Enum CorrelationEnabledState
    AllCorrelationsDisabled = 0
    AllCorrelationsEnabled
End Enum

Public Enum CorrelationMethod
    None = 0
    Matrix
    Copula
End Enum

''' <summary>
''' Automatic has no explicit value, so it is 0, Enabled is 1 and Disabled is 2, and an unset field
''' of this type reads as Automatic.
''' </summary>
Public Enum DateFormatting
    ''' <summary>
    ''' Date formatting will follow currently set Scale/Date format.
    ''' </summary>
    Automatic
    Enabled
    Disabled
End Enum

Public Enum DisplayInputsUsing
    ''' <summary>
    ''' Automatic is set to -1 so it sits outside the 0-based range of concrete choices, and
    ''' RegressionCoefficients keeps 0.
    ''' </summary>
    Automatic = -1
    RegressionCoefficients = 0
    RegressionMappedValues
    CorrelationCoefficients
    ChangeInOutputStatistic
    ContributionToVariance
    All
End Enum

Public Enum DistDisplayFormat
    Automatic = 0
    Density
    RelativeFrequency
    DiscreteProbability
    CumulativeAscending
    CumulativeDescending
    Tornado
    CumulativeOverlay
    BoxPlot
    Bar
    BubbleHistogram
    ContinuousFitted
    ''' <summary>
    ''' None is fixed at 255, so the members after it continue from there: SmoothedHistImage is 256,
    ''' SteppedHistImage 257, Histogram 258, Violinplot 259, Trend 260 and Letter_Value 261.
    ''' </summary>
    None = 255
    ' Aggregate (histogram image) formats, for the graphing preferences dialog.
    SmoothedHistImage
    SteppedHistImage
    ' Distribution plots offered by the results summary window's explore menu.
    Histogram
    Violinplot
    Trend
    Letter_Value
End Enum

''' <summary>
''' The explicit values 4 and 5 equal DistDisplayFormat.CumulativeAscending and
''' CumulativeDescending, so an integer cast between the two enums maps those members onto their
''' namesakes, and None (0) maps to Automatic.
''' </summary>
Public Enum DistSecondaryAxisOverlay
    None = 0
    CumulativeAscending = 4
    CumulativeDescending = 5
End Enum

Public Enum DistributionTruncation
    None = 0
    Value
    Percentile
    ValuePS
End Enum

Public Enum EstimationMethod
    Unknown = 0
    None
    MLE
    MLECorrectedForBias
    ApproximateMLE
    ModifiedMLE
    Moments
    ''' <summary>
    ''' LeastSquares is set to 8, so 7 has no name, and the members after it run Predefined 9,
    ''' PseudoMLE 10, ApproximatePseudoMLE 11, KendallTauInversion 12 and HybridMLETauInversion 13.
    ''' </summary>
    LeastSquares = 8
    Predefined
    PseudoMLE
    ApproximatePseudoMLE
    KendallTauInversion
    HybridMLETauInversion
End Enum

Public Enum FitBootstrapStatus
    NotRun = 0
    NoEstimatedParameters
    Failed
    Available
End Enum

Public Enum FitCreator
    Standard = 0
    Artist
    DataSnapshot
    UDFReview
    TempDialogValidator
End Enum

Public Enum FitDataSource
    ExcelRange = 0
    DataSnapshot
    ArtistWindowData
    Datasets
End Enum

Public Enum FitDataType
    ContinuousSamples = 0
    DiscreteSamples
    CountedDiscreteSamples
    UnnormalizedDensityPoints
    NormalizedDensityPoints
    CumulativePoints
End Enum

Public Enum FitFilterType
    Off = 0
    Absolute
    Relative
End Enum

Public Enum FitFunctionFormat
    Standard = 0
    Linked
    Live
End Enum

Public Enum FitLimitType
    Unsure = 0
    Open
    BoundedButUnknown
    Fixed
End Enum

Public Enum FitMethod
    EstimatedParameters = 0
    PredefinedDistributions
    Maximum_Likelihood_Estimation
End Enum

Public Enum FitStatistic
    ''' <summary>
    ''' None is -1, so ChiSq gets 0 and the real statistics run from 0 to 10, with HannanQuinn at
    ''' 10.
    ''' </summary>
    None = -1
    ChiSq = 0
    KolmogorovSmirnov
    AndersonDarling
    RMSError
    AIC
    BIC
    AvLogL
    Kuiper
    PKolmogorov
    PValue
    Shapiro
    HannanQuinn
End Enum

Public Enum FitStatisticDescriptionFormat
    Abbreviation = 0
    ''' <summary>
    ''' FullDescription is set to 2, so 1 has no name here.
    ''' </summary>
    FullDescription = 2
End Enum

Public Enum FittingStatus
    Initializing = 0
    InProgress
    CancelRequested
    Canceled
    Completed
    Failure
End Enum

Public Enum FixedFitParameter
    BinomialN = 0
    BinomialP
    HypergeoN
    NegBinS
    GammaShape
    NormalMean
    NormalStdDev
    WeibullShape
End Enum

Public Enum FunctionSwapPreviewChanges
    All = 0
    ModifiedFormulasAndStaticValues
    ModifiedFormulas
    None
End Enum

Public Enum FunctionSwapPreviewFormula
    BeforeSwap = 0
    AfterSwap
    Current
    Recommended
    Other
End Enum

Public Enum FunctionSwapReportType
    SwappedInputs = 0
    SwappedOutputs
    SwappedStatisticFunctions
    SwapInPreview
    ' Tables of the results summary window a swap report can hold.
    Statistic
    Percentile
    UserDefined
End Enum

Public Enum FunctionSwapState
    None = 0
    SwapOut
    SwapIn
    MissingFunctions
    ''' <summary>
    ''' The name is in brackets because Partial is a Visual Basic keyword; its value is still 4.
    ''' </summary>
    [Partial]
    SwappedOutSpreadsheetLevel
End Enum

Public Enum FunctionSwapThumbnailFunctionType
    Outputs = 0
    OutputsAndInputs
End Enum

Public Enum FunctionUpdateType
    EditDistributionProperty = 0
    RemoveOutput
    RemoveInput
    RemoveDistribution
    RemoveTimeSeries
    RemoveStatFunction
    RemoveCorrelation
End Enum

Public Enum GraphCalculationStatus
    ''' <summary>
    ''' OK is 0, so any nonzero value is one of the failure or empty-data reasons below.
    ''' </summary>
    OK = 0
    CalculationError
    NoInputs
    NoCollectedInputs
    NoSignificantInputs
    Canceled
    TooManyErrorValues
    TooManyFilteredValues
    TooManyRemovedValues
    NoPrecedents
    NotEnoughData
    UngraphableRiskCompound
    UngraphableRiskMakeInput
End Enum

Public Enum GraphDefaultsMode
    ''' <summary>
    ''' The members are numbered 0 to 2, each later mode applying more sources than the one before.
    ''' </summary>
    InternalFactoryDefaults = 0
    ApplyUserPreferences
    ApplyUserPreferencesAndSavedSerialization
End Enum

Public Enum GraphLegendView
    Simple = 0
    StatisticsTable
    StatisticsGrid
    DataGrid
    OutliersGrid
    None
End Enum

Public Enum HeadingType
    ''' <summary>
    ''' RowHeading is 0, so an unset field of this type reads as RowHeading.
    ''' </summary>
    RowHeading = 0
    ColumnHeading
    UserDefined
    RangeNameAsString
    Category
    Detailed
    Standard
    Model
    SimulationOutput
    Name
End Enum
