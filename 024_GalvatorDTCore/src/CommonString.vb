''' <summary>Standard strings of common dialogs and functions (values as in the older core library, except those the
''' dialogs name by number: Cancel 2, OK 8, Help 37; later members follow).</summary>
Public Enum CommonString
    ''' <summary>
    ''' Members through Yes carry explicit values 0 to 27, so they keep their numbers whatever is
    ''' inserted elsewhere.
    ''' </summary>
    Apply = 0
    Close = 1
    Cancel = 2
    ConfirmOverwriteOfNonEmptyRange = 3
    Export = 4
    Graph = 5
    GraphOptions = 6
    [Error] = 7
    OK = 8
    InvalidValue = 9
    NA = 10
    No = 11
    InvalidRange = 12
    RangeTooLarge = 13
    SetAsApplicationDefaults = 14
    StatisticCount = 15
    StatisticKurtosis = 16
    StatisticMaximum = 17
    StatisticMean = 18
    StatisticMedian = 19
    StatisticMinimum = 20
    StatisticMode = 21
    StatisticSkewness = 22
    StatisticStdDeviation = 23
    StatisticVariance = 24
    UnableToInitializeX = 25
    UnableToLoadX = 26
    Yes = 27
    ''' <summary>
    ''' From here values are implicit and count on from Yes = 27: ValueInfinityNegative is 28, None
    ''' 35, Automatic 36, landing exactly below the explicit Help = 37.
    ''' </summary>
    ValueInfinityNegative
    ValueNA
    ValueInfinityPositiveWithPlus
    ValueInfinityPositiveWithoutPlus
    TooltipNotAvailableInAllLicenses
    MessageUnableToDisplayX
    LicenseReqdString
    None
    Automatic
    ''' <summary>
    ''' Adding a member between Yes and Help would push Automatic onto 37 as well, since VB accepts
    ''' duplicate enum values without complaint.
    ''' </summary>
    Help = 37
    ''' <summary>
    ''' Everything after Help is numbered by position from 38, so OptionButton_LabelText_Automatic
    ''' is 116; inserting or reordering here renumbers all later members.
    ''' </summary>
    ErrorResettingDefaults
    MLS_GraphWindowTitle
    ErrorSettingDefaults
    CommandProcessingError
    NotAvailable
    ResetToDefaults
    SetAsDefaults
    All
    CannotChangeCell_CellIsLocked
    CommandRequires
    DeveloperKitButtonSuffix
    Error_GraphBuildError_P
    FileNotFound
    InvalidSpecificReference
    Licensing
    M_ParentWindowRequestsScatter
    SeeCpuGuideInHelpWithParenthesis
    Unknown
    APlugin_UnableToCreateSettingsCommand
    APlugin_UnableToResetSettingsCommand
    Abort
    AttainmentViewValue_Error
    Attribution
    Back
    ButtonNext
    CSRange
    C_total_COMMON_CANCEL_BUTTON_ABBREV
    CellValueError
    ConstraintSolver_InfeasibleConstraintsSeem
    Copy
    ''' <summary>
    ''' Bracketed because Default is a VB keyword; its value is its position, 68.
    ''' </summary>
    [Default]
    DisplaySettings_ErrorResetting
    DisplaySettings_ErrorSaving
    EngineErrorValueLabel
    ErrorInDialog
    ErrorSavingDefaults
    ErrorValueLabelText
    FieldAttributeNull
    INITIALIZING_PROD
    Images_Error_FileCouldNotBeOpened
    InfeasibleAndOrUnbounded
    Infinite
    LicenseNotAvailable
    LicensingTooltip
    MLS_ExportDataTitle
    MultipleDashes
    NoValue
    OptimizerAddin_Error_NotAvailable
    OverlayManager
    OverwriteExistingData
    ParallelPlatform_Duplicate
    ProductDemoVersion
    RESID_RISKOPTIMIZER_FEATURENOTLICENSED
    RangeSelectorDialogTitle
    ReferenceTooLargeToUse
    ReportFailure
    ReportNotApplicable
    ResetToDefaultsException
    STR_COMMON_NOTOVERRIDDEN
    STR_ProtectedWorkbookDialog
    SetAsDefaultsException
    SetStatusBarTelemetry
    Settings
    TextFalse
    TextTrue
    Text_NegativeInfinity
    Text_PositiveInfinity
    ToolTip
    UnableToGenerateReport
    UnableToResetThumbnails
    UnableToSetThumbnailDefaults
    UnsupportedLocalization
    ZZTranslateNAIE
    ''' <summary>
    ''' These Automatic variants are separate members with their own values (ButtonAutomatic is
    ''' 111), not aliases of Automatic = 36.
    ''' </summary>
    ButtonAutomatic
    TLPG_Automatic
    MenuAuto
    Options_Automatic
    ControlCaption_CheckBoxAutomatic
    OptionButton_LabelText_Automatic
End Enum
