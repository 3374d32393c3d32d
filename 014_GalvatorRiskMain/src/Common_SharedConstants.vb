' Shared vocabulary of the program: two interfaces let a graph expose a settable list of the
' result references it plots, one for plain results and one for two-dimensional ones. A large
' enumeration gives each dialog, window and worksheet function a numeric help-topic ID. The
' remaining enumerations and one structure name the states and choices of simulation,
' optimization, reporting, result tables and sensitivity graphs. None of these types holds
' behavior, so what a maintainer must guard is the numeric values: a member without an explicit
' value takes the previous value plus one, so inserting or reordering members shifts every later
' value. Several enumerations put None or Automatic at -1, so an unset variable, which holds 0,
' means their first real choice.
Imports Galvator.DT.Core8

Public Interface IOneDimensionalCurveGraph

  ''' <summary>
  ''' The property is not ReadOnly, so each implementing class must supply both Get and Set, and a
  ''' caller may replace the whole list rather than only add to it.
  ''' </summary>
  Property CurveSources() As List(Of SimulatedResultReference)

End Interface


Public Interface ITwoDimensionalCurveGraph

  ''' <summary>
  ''' Same shape as the one-dimensional interface but holds TwoDSimulatedResultReference entries; a
  ''' class implementing both must map each CurveSources to a differently named member through its
  ''' Implements clauses.
  ''' </summary>
  Property CurveSources() As List(Of TwoDSimulatedResultReference)

End Interface


''' <summary>
''' Every member carries an explicit value and the listing is not in numeric order, so position
''' means nothing; a member added without a value would take the value above it plus one, e.g. one
''' placed after RiskSimulationInfoDA (3928) would become 3929 and could collide with a later entry.
''' </summary>
Public Enum HelpContext

  None = 0
  GettingStartedGuide = 1000
  MovingToEightGuide = 1001
  LicenseInstallGuide = 1002
  DevelopersGuide = 1003
  ExcelAutoSave = 1004
  RiskAPARCH11 = 3470
  RiskAR1 = 3400
  RiskAR2 = 3401
  RiskARCH1 = 3471
  RiskARMA11 = 3472
  RiskBernoulli = 3402
  RiskBeta = 3000
  RiskBetaGeneral = 3001
  RiskBetaGeneralAlt_RiskBetaGeneralAltD = 3002
  RiskBetaSubj = 3003
  RiskBinomial = 3004
  RiskBMMR = 3477
  RiskBMMRJD = 3478
  RiskBurr12 = 3900
  RiskCategory = 3005
  RiskCauchy = 3901
  RiskCauchyAlt_RiskCauchyAltD = 3902
  RiskChiSq = 3006
  RiskCIMean = 3912
  RiskCoeffOfVariation = 3913
  RiskCollect = 3007
  RiskCompound = 3008
  RiskConvergence = 3009
  RiskConvergenceLevel = 3010
  RiskConvergenceLevel1 = 3110
  RiskCopula = 3313
  RiskCorrectCorrmat = 3306
  RiskCorrel = 3307
  RiskCorrmat = 3012
  RiskCp = 3111
  RiskCpk = 3112
  RiskCpkLower = 3113
  RiskCpkUpper = 3114
  RiskCpm = 1780
  RiskCumul = 3013
  RiskCumulD = 3014
  RiskCurrentIter = 3015
  RiskCurrentSim = 3016
  RiskDagum = 3903
  RiskData = 3017
  RiskDataCorrel = 3914
  RiskDepC = 3018
  RiskDiscrete = 3019
  RiskDoubleTriang = 3403
  RiskDPM = 3115
  RiskDUniform = 3020
  RiskEGARCH11 = 3473
  RiskErf = 3021
  RiskErlang = 3022
  RiskExpon = 3023
  RiskExponAlt_RiskExponAltD = 3024
  RiskExtValue = 3025
  RiskExtValueAlt_RiskExtValueAltD = 3026
  RiskExtValueMin = 3404
  RiskExtValueMinAlt_RiskExtValueMinAltD = 3405
  RiskF = 3406
  RiskFatigueLife = 3904
  RiskFatigueLifeAlt_RiskFatigueLifeAltD = 3905
  RiskFit = 3027
  RiskFitDescription = 3407
  RiskFitDistribution_Function = 3408
  RiskFitParameter = 3409
  RiskFitStatistic = 3410
  RiskFrechet = 3906
  RiskFrechetAlt_RiskFrechetAltD = 3907
  RiskGamma = 3028
  RiskGammaAlt_RiskGammaAltD = 3029
  RiskGARCH11 = 3474
  RiskGBM = 3475
  RiskGBMJD = 3476
  RiskGeneral = 3030
  RiskGeomet = 3031
  RiskHistogrm = 3032
  RiskHypergeo = 3033
  RiskHypSecant = 3908
  RiskHypSecantAlt_RiskHypSecantAltD = 3909
  RiskIndepC = 3116
  RiskIntUniform = 3034
  RiskInvgauss = 3035
  RiskInvgaussAlt_RiskInvgaussAltD = 3036
  RiskIsDate = 3308
  RiskIsDiscrete = 3037
  RiskJohnsonMoments = 3303
  RiskJohnsonSB = 3304
  RiskJohnsonSU = 3305
  RiskJointProb2Dim = 3919
  RiskJointProbMultiDim = 3920
  RiskJPVarDef = 3921
  RiskK = 3117
  RiskKumaraswamy = 3910
  RiskKurtosis = 3039
  RiskLaplace = 3411
  RiskLaplaceAlt_RiskLaplaceAltD = 3412
  RiskLevy = 3413
  RiskLevyAlt_RiskLevyAltD = 3414
  ''' <summary>
  ''' This value is negative, the only one in the enumeration; every other member apart from None
  ''' (0) is positive.
  ''' </summary>
  RiskLibrary = -3040
  RiskLock = 3041
  RiskLogistic = 3042
  RiskLogisticAlt_RiskLogisticAltD = 3043
  RiskLogLogistic = 3044
  RiskLogLogisticAlt_RiskLogLogisticAltD = 3045
  RiskLognorm = 3046
  RiskLognorm2 = 3047
  RiskLognormAlt_RiskLognormAltD = 3048
  RiskLowerXBound = 3118
  RiskMA1 = 3479
  RiskMA2 = 3480
  RiskMakeInput = 3049
  RiskMax = 3050
  RiskMean = 3051
  RiskMeanAbsDev = 3915
  RiskMin = 3052
  RiskMode = 3053
  RiskName = 3054
  RiskNegbin = 3055
  RiskNormal = 3056
  RiskNormalAlt_RiskNormalAltD = 3057
  RiskOutput = 3059
  RiskPareto = 3060
  RiskPareto2 = 3061
  RiskPareto2Alt_RiskPareto2AltD = 3062
  RiskParetoAlt_RiskParetoAltD = 3063
  RiskPearson5 = 3064
  RiskPearson5Alt_RiskPearson5AltD = 3065
  RiskPearson6 = 3066
  RiskPercentile_RiskPtoX_RiskPercentileD = 3067
  RiskPert = 3068
  RiskPertAlt_RiskPertAltD = 3069
  RiskPNC = 3119
  RiskPNCLower = 3120
  RiskPNCUpper = 3121
  RiskPoisson = 3070
  RiskPPMLower = 3122
  RiskPPMUpper = 3123
  RiskRange = 3071
  RiskRayleigh = 3072
  RiskRayleighAlt_RiskRayleighAltD = 3073
  RiskReciprocal = 3911
  RiskResample = 3310
  RiskResultsGraph = 3074
  RiskSeed = 3075
  RiskSemiStdDev = 3916
  RiskSemiVariance = 3917
  RiskSensitivity = 3076
  RiskSensitivityStatChang = 3131
  RiskShift = 3077
  RiskSigmalLevel = 3124
  RiskSimtable = 3078
  RiskSimulationInfo = 3418
  RiskSixSigma = 3079
  RiskSkewness = 3080
  RiskSplice = 3309
  RiskStatic = 3081
  RiskStdDev = 3082
  RiskStdErrOfMean = 3918
  RiskStopRun = 1770
  RiskStudent = 3084
  RiskTarget_RiskXtoP_RiskTargetD = 3085
  RiskTheoKurtosis = 3086
  RiskTheoMax = 3087
  RiskTheoMean = 3088
  RiskTheoMin = 3089
  RiskTheoMode = 3090
  RiskTheoPercentile_RiskTheoPtoX = 3091
  RiskTheoRange = 3092
  RiskTheoSkewness = 3093
  RiskTheoStdDev = 3094
  RiskTheoTarget_RiskTheoXtoP = 3095
  RiskTheoVariance = 3096
  RiskTheoXtoY = 3445
  RiskTriang = 3097
  RiskTriangAlt_RiskTriangAltD = 3098
  RiskTrigen = 3099
  RiskTruncate = 3100
  RiskTruncateP = 3125
  RiskTSIntegrate = 3481
  RiskTSSeasonality = 3482
  RiskTSSync = 3483
  RiskUniform = 3101
  RiskUniformAlt_RiskUniformAltD = 3102
  RiskUnits = 3103
  RiskUpperXBound = 3126
  RiskVariance = 3104
  RiskVary = 3109
  RiskWeibull = 3105
  RiskWeibullAlt_RiskWeibullAltD = 3106
  RiskYV = 3127
  RiskZlower = 3128
  RiskZMin = 3129
  RiskZUpper = 3130
  RiskTruncate2 = 3107
  RiskDataDA = 3922
  RiskSensitivityDA = 3923
  RiskSensitivityStatChangeDA = 3924
  RiskFitParameterDA = 3925
  RiskFitStatisticDA = 3926
  RiskCorrectCorrmatDA = 3927
  RiskSimulationInfoDA = 3928

  ' ----------------------------------------------------------------------------------------------
  OptimizationGroupSettingsDialog = 11010
  IDH_constraintsolver = 11200
  IDH_constraints1 = 11020
  OptimizerConstraintSettingsAdvanced = 11025
  OptimizationModelDialog = 11000
  IDH_optimizationsettingscommandmacrostab = 11060
  IDH_optimizationsettingscommandruntimetab = 11040
  IDH_optimizationsettingsefficientfrontiertab = 11045
  IDH_optimizationsettingsstarttab = 11030
  IDH_optimizationsettingscommandenginetab = 11050
  IDH_riskoptimizerwatcherdiversitytab = 11120
  IDH_riskoptimizerwatcherlogtab = 11110
  IDH_riskoptimizerwatcherpopulationtab = 11100
  IDH_riskoptimizerwatcherprogresstab = 11090
  IDH_riskoptimizerwatcherstoppingoptionstab = 11130
  IDH_riskoptimizerwatchersummarytab = 11080
  IDH_adjustablecellranges = 11201
  Optimizer_Generate_report = 11202
  IDH_geneticoperators = 11070
  ' ----------------------------------------------------------------------------------------------
  RISKHelpHome = 20000
  DefineDistributionsWindow = 21102
  SelectDistributionWindow = 21101
  PredefinedDistributionWindow = 21103
  AltParameterizationDialog = 21104
  DefaultParameterOptionsDialog = 21105
  RandomSeedDialog = 21106
  DistributionArtistOptionsDialog = 21108
  DistributionArtistWindow = 21107

  AddOutputBasicDialog = 21201
  AddOutputAdvancedDialog = 21202
  AddOutputRangeDialog = 21203

  FitDefinitionDialog = 21301
  FitDefinitionDialog_DataTab = 21302
  FitDefinitionDialog_DistributionToFitTab = 21303
  FitDefinitionDialog_ChiSqBinningTab = 21305
  FitDefinitionDialog_BootstrapTab = 21304
  FitDefinitionDialog_ResultsTab = 21306
  FitDefinitionDialog_BatchReportTab = 21307
  FitDefinitionDialog_PredefinedDistributionsTab = 21308
  FitFixedParametersDialog = 21312
  FitResultsWindow = 21309
  FitWriteToExcelDialog = 21310
  FitManagerDialog = 21311

  TimeSeriesDefine = 21401
  TimeSeriesSelectModel = 21408
  TimeSeriesFitSetup_DataTab = 21402
  TimeSeriesFitSetup_ModelTab = 21403
  TimeSeriresBatchFitSetup_DataTab = 21405
  TimeSeriesBatchFitSetup_ModelTab = 21406
  TimeSeriesBatchFitSetup_ReportsTab = 21407

  TimeSeriesFitResultsWindow = 21404
  ''' <summary>
  ''' Shares 21405 with TimeSeriresBatchFitSetup_DataTab, so both names give the same topic ID, and
  ''' converting 21405 back to a name with ToString may return either one.
  ''' </summary>
  TimeSeriesSeasonalTermDialog = 21405

  DefineCorrelationDialog_CorrelationView = 21501
  DefineCorrelationDialog_GraphView = 21502
  DefineCorrelationDialog_WeightView = 21503
  DefineCorrelationDialog_InstanceView = 21504

  DefineCopulaDialog_CorrelationView = 21505
  DefineCopulaDialog_GraphView = 21506
  DefineCopulaDialog_InstanceView = 21507

  FitCopulaSetupDialog = 21508
  FitCopulaResultsWindow = 21509
  FitCopulaResultsWriteToSpreadsheetDialog = 21510

  DefineCorrelationPrecursorDialog_CorrelationMatrix = 21511
  DefineCorrelationPrecursorDialog_RepeatedCorrelation = 21512
  DefineCorrelationPrecusrorDialog_TimeSeries = 21513
  DefineCorrelationPrecursorDialog_Copula = 21514

  ModelWindow = 21701
  ModelWindowTableSettingsDialog = 21706
  ' ----------------------------------------------------------------------------------------------
  SimulationSettingsDialog_GeneralTab = 22101
  SimulationSettingsDialog_ViewTab = 22102
  SimulationSettingsDialog_SamplingTab = 22103
  SimulationSettingsDialog_MacroTab = 22104
  SimulationSettingsDialog_ConvergenceTab = 22105
  SimulationNamesDialog = 22106
  SimulationMultipleCPU = 22107

  AdvSensAnalysisBasicSetup = 22501
  AdvSensAnalysisInputDefinitionDialog = 22502
  AdvSensAnalysisAdditionalOptions = 22503
  AdvSensAnalysisAddAnalysisNamesDialog = 22504
  GoalSeekBasicSetup = 22505
  GoalSeekAdvancedOptions = 22506
  StressAnalysisBasicSetup = 22507
  StressAnalysisInputDefinitionDialog = 22508
  StressAnalysisAdditionalOptions = 22509
  ' ----------------------------------------------------------------------------------------------
  BrowseWindow = 23101
  BrowseWindowOverlayManager = 23103
  ScatterGraphWindow = 23104
  SummaryGraphWindow_TrendView = 23105
  SummaryGraphWindow_BoxPlotView = 23106
  SummaryGraphManager = 23107
  ResultsSummaryWindow = 23201
  ResultsSummaryWindowTableSettingsDialog = 23202
  FilterAllItemsDialog = 23301
  FilterSingleItemDialog = 23302
  DataWindow = 23502
  DataSortDialog = 23503
  DetailedStatisticsWindow = 23501
  SensitivityAnalysisWindow = 23504
  ScenarioAnalysisWindow = 23506
  SingleReportDialog = 23601
  MultipleReportsDialog = 23602
  TemplateSheetDialog = 23603

  DataViewerOptionsDialog = 24202
  SingleDataViewerWindow = 24203
  MultiDataViewerWindow = 24201

  FunctionSwapInDialog = 24303
  FunctionSwapPreviewChangesDialog = 24304
  FunctionSwapOutDialog = 24301
  FunctionSwapThumbnailsSettingsDialog = 24302

  ClearAtRiskDataDialog = 24305

  GeneralPreferencesDialog = 25101
  GraphingPreferencesDialog = 25102
  ColorCellsPreferencesDialog = 25103
  PercentileDefaultsDialog = 25104

  ExportToBIDialog = 26001
  ExportToBIDatabaseFile = 26002

  SensitivitySettingsDialog = 30000
  ScenarioSettingsDialog = 30001

  GraphOptions = 30100
  ChartInExcel = 30101

  SRA_ImportSettingsDialog = 24401
  SRA_ImportTimeUnitDialog = 24402
  SRA_ScheduleSettingsDialog = 24405
  SRA_ScheduleAuditSettingsDialog = 24410
  SRA_ScheduleAuditDialog = 24415
  SRA_ModelDefinitionDialog = 24420
  SRA_ModifyModelDialog = 24421
  SRA_ClearModelDialog = 24425

  SRA_StandardGanttWindow = 24430
  SRA_GanttChartExportDialog = 24431
  SRA_ProbabilisticGanttWindow = 24435
  SRA_GanttChartOptionsDialog = 24440
  SRA_ReImportSettingsDialog = 24445
  SRA_ReImportChangePreviewDialog = 24446

  SRA_CopySpecialDialog = 24423
  SRA_ColumnSettingsDialog = 24412
  SRA_ProbabilisticGanttDataReport = 24450


  WhatIfAnalysisSettings = 70000
  WhatIfAnalysisSettingsGeneral = 70001
  WhatIfAnalysisSettingsView = 70002
  WhatIfAnalysisSettingsAdvanced = 70003
  WhatIfAnalysisSettingsReports = 70004
  WhatIfRunningAnalysis = 70201
  WhatIfResults_DataOneWay = 70301
  WhatIfResults_DataMultiWay = 70302

  ' ----------------------------------------------------------------------------------------------
  Predict_Menu = 80000
  Predict_Login = 80001
  Predict_ImportCRA = 80002

  ' ----------------------------------------------------------------------------------------------
  UploadResultsToPredict = 24306

  ' ----------------------------------------------------------------------------------------------
  ' The model dialogs' help topics.
  CopulaResultWindow = 27000
  D_GEN_FeatureOverviewRISK_1664_distrib = 27001
  DialogGeneralUserPreferences = 27002
  DialogModelBrowser = 27003
  ExportSimulationResultsDb = 27004
  FitExpClassic_Parameters = 27005
  FitResultWindow = 27006
  HCPredictUploadDialog = 27007
  HelpGoalSeekAdvancedOptions = 27008
  HelpGoalSeekBasicSetup = 27009
  ID_IMPORT_CRA_MODEL_DIALOG = 27010
  RangeSearchSelector = 27011
  ReportOptionsHelp = 27012
  RulerReference_Correlations_EditCopula_CoeffView = 27013
  RulerReference_Correlations_EditCopula_GraphView = 27014
  RulerReference_Correlations_EditCopula_SampleValuesView = 27015
  RulerReference_Correlations_EditCorrMatrix_CorrCoeffView = 27016
  RulerReference_Correlations_EditCorrMatrix_GraphView = 27017
  RulerReference_Correlations_EditCorrMatrix_SampleValuesView = 27018
  RulerReference_Correlations_EditCorrMatrix_WeightsView = 27019
  ScanFormulasHelp = 27020
  SolveSubstitutionFunctionsDialog = 27021
  StressAnalysisAdditionalSetup = 27022
  StressBuilder_CreateVariation = 27023
  SwapPluggingInData = 27024
  TSFitBatchFitAdvStatus = 27025
  TSFitBatchFitOut = 27026
  TSFitBatchFitResults = 27027
  TSFitSingleFitAdvStatus = 27028
  TSFitSingleFitOut = 27029
  UserGuide_ChartDB_Settings = 27030
  VaryInputsRangesHelp = 27031
  ViewOptionsHelp = 27032
  WhatIfAnalysisSettingsDialogHelp = 27033
  WhatIfAnalysisStatus = 27034
  eHelp_riskmidistributiondlg = 27035
  e_FitButtonFunction = 27036
  DlgClearAtRiskData = 27037
  DistributionArtistOptions = 27038
  Model_Inputs_Settings__Categories_Tab = 27039
  PredictLoginDialog = 27040
  MSO_MLO_DT_RT_SampleKleijnenTests = 27041
  PSIAP_SendToTemplateDlg = 27042
  ''' <summary>
  ''' Though listed with the 27000-range topics, these three continue the 80000 block after
  ''' Predict_ImportCRA (80002) with 80003 to 80005, so a new entry in either block must avoid those
  ''' values.
  ''' </summary>
  idSimulationSettingsSensitivity = 80003
  idSimulationSettingsCorrelation = 80004
  idSimulationSettingsOptions = 80005

End Enum

''' <summary>
''' Values are explicit and 1 is unused: StandardOperation is 0 and Simulating 2, so an unset
''' variable reads as StandardOperation and a cast from 1 yields no named mode.
''' </summary>
Public Enum InterfaceMode

  Disabled = -1
  StandardOperation = 0
  Simulating = 2
  BrowsingResults = 3
  ApplicationInitializing = 4
  ApplicationTerminating = 5
  FunctionsRemoved = 6
  Contextual = 7
  Paused = 8
  CollapsedSimulation = 9
  MutedPreSimulationPreResponse = 10
  MutedPostSimulationPreResponse = 11
  TableView = 12
  Blocking = 13
  Utility = 14
  Input = 15
  Clean = 16
  ModelFunctionsAreActuallyFunctions = 17

End Enum

''' <summary>
''' Implicit values 0 to 2; NotYetDetermined is 0, so a new field or array element of this type
''' starts undetermined until code assigns it.
''' </summary>
Public Enum IterationStepAllowedState

  NotYetDetermined
  Allowed
  NotAllowed

End Enum


''' <summary>
''' VBAMacro is 0 and therefore what an unset variable holds; DoNotUseMacros is 4.
''' </summary>
Public Enum MacroMode

  VBAMacro
  GoalSeekTool
  SolverTool
  EvolverTool
  DoNotUseMacros

End Enum

Public Enum MacroRecalculationBehavior

  ChangingSamples
  FixedSamples
  RecalcYesDisplaySimResults

End Enum

Public Enum ModelListDialogDisplayMode

  Inputs
  Outputs
  Correlations
  StatisticFunctions

End Enum

''' <summary>
''' Automatic (0) is the default, Enabled 1 and Disabled 2. OptimizerMultiCPUMode instead has
''' Disabled 0 and Enabled 1, so casting between them keeps Enabled but turns Automatic into
''' Disabled and leaves Disabled (2) with no name.
''' </summary>
Public Enum MultipleCPUMode

  Automatic
  Enabled
  Disabled

End Enum

Public Enum OptimizationMode

  StandardOptimization
  EfficientFrontierOptimization
  ConstraintSolverOptimization

End Enum

''' <summary>
''' Its first three values (Standard 0, EfficientFrontier 1, ConstraintAnalysis 2) line up with
''' OptimizationMode's three modes; ValueAnalysis through Sequential (3 to 6) have no counterpart
''' there.
''' </summary>
Public Enum OptimizerAnalysisType

  Standard
  EfficientFrontier
  ConstraintAnalysis
  ValueAnalysis
  ExcelFunctions
  Maximization
  Sequential

End Enum

''' <summary>
''' Starts at 1 with Formula at 2, so 0, the value of an unset variable, names no member.
''' </summary>
Public Enum OptimizerConstraintEntryMode

  Simple = 1
  Formula

End Enum

Public Enum OptimizerConstraintEvaluationTime

  EachIteration
  EachSimulation
  Automatic

End Enum

''' <summary>
''' OneSided 1, TwoSided 2, Formula 3, EfficientFrontier 4. Formula here is 3 while
''' OptimizerConstraintEntryMode.Formula is 2, so the two cannot be converted by casting the number.
''' </summary>
Public Enum OptimizerConstraintFormat

  OneSided = 1
  TwoSided
  Formula
  EfficientFrontier

End Enum

''' <summary>
''' Comparison operators take 1 to 5 and None is 6; the kinds after it continue at Minimize 7 to
''' ImmediateValue 10. None of these has an explicit value, so adding an operator before None would
''' shift all of them.
''' </summary>
Public Enum OptimizerConstraintOperator

  Less = 1
  LessOrEqual
  Greater
  GreaterOrEqual
  Equal
  None
  ' Kinds the efficient-frontier and OptQuest code (032) compares against.
  Minimize
  Maximize
  EfficientFrontier
  ImmediateValue

End Enum

''' <summary>
''' Hard is 2 and Soft 3; 0 and 1 name nothing.
''' </summary>
Public Enum OptimizerConstraintType

  Hard = 2
  Soft

End Enum

Public Enum OptimizerDefaultsType

  Factory
  User

End Enum

''' <summary>
''' Implicit values in declaration order, from Automatic 0 to Ensemble 7.
''' </summary>
Public Enum OptimizerEngine

  Automatic
  GeneticAlgorithm
  OptQuest
  ConstraintsOnly
  GRG
  Classic
  Nomad
  Ensemble

End Enum

''' <summary>
''' Values run 1 to 10 in declaration order, so each member equals its position counting from 1:
''' AtomicFormula is 3 and ConstraintSolverValue 10.
''' </summary>
Public Enum OptimizerGAConstraintTempColumn

  InterfaceConstraintIndex = 1

  AtomicConstraintIndex

  AtomicFormula

  SimpleFormatLeftValue

  SimpleFormatRightValue

  SimpleFormatConstrainedValue

  Deviation

  ConstraintValue

  RiskOptimizerValue

  ConstraintSolverValue
End Enum

''' <summary>
''' Minimize 1 to Solve 4. OptimizerConstraintOperator also has Minimize and Maximize, but there
''' they are 7 and 8, so the two types are not interchangeable by value.
''' </summary>
Public Enum OptimizerGoalType

  Minimize = 1
  Maximize
  TargetValue
  Solve

End Enum

Public Enum OptimizerLocationOfEfficientFrontierConstrainingValues

  BetweenMinAndMax
  Listed
  InExcelRange

End Enum

Public Enum OptimizerMaximumChangeFormat

  Percentage
  Absolute

End Enum

Public Enum OptimizerMultiCPUMode

  Disabled
  Enabled

End Enum

''' <summary>
''' Numbered 1 to 16 in order: RequirementLowerLimit is 4, Delta 13 and
''' OriginalValueOfEqualityConstraint 16. The first three share names and values with the GA column
''' enumeration, but from 4 on the two differ; Deviation, for instance, is 14 here and 7 there.
''' </summary>
Public Enum OptimizerOQConstraintTempColumn

  InterfaceConstraintIndex = 1

  AtomicConstraintIndex

  AtomicFormula

  RequirementLowerLimit

  RequirementUpperLimit

  RequirementValueInitial

  RequirementValueAverage

  LowerDeviation

  UpperDeviation

  LowerDeviationAverage

  UpperDeviationAverage

  RequirementValueFinal

  Delta

  Deviation

  SoftConstraintPenalty

  OriginalValueOfEqualityConstraint

End Enum

''' <summary>
''' Implicit values from DefaultParentSelection 1 to LocalSearch 11; 0 names no operator.
''' </summary>
Public Enum OptimizerOperator

  DefaultParentSelection = 1
  DefaultMutation
  DefaultCrossover
  DefaultBacktrack
  ArithmeticCrossover
  HeuristicCrossover
  CauchyMutation
  BoundaryMutation
  NonUniformMutation
  Linear
  LocalSearch

End Enum

''' <summary>
''' NewWorkbook is 0 and ActiveWorkbook 1, the reverse of ReportPlacement, so converting between the
''' two must go by name, not by casting the number.
''' </summary>
Public Enum OptimizerReportsGenerateIn

  NewWorkbook
  ActiveWorkbook

End Enum

''' <summary>
''' ShowRecalcOn 1, ShowRecalcBest 2, ShowRecalcOff 3.
''' </summary>
Public Enum OptimizerShowRecalculations

  ShowRecalcOn = 1
  ShowRecalcBest
  ShowRecalcOff

End Enum

''' <summary>
''' Budget is 1, Grouping 2 and Order 3, and the rest follow by one up to
''' EvolutionaryMethodWithWarmStart at 12.
''' </summary>
Public Enum OptimizerSolvingMethod

  Budget = 1
  Grouping
  Order
  Project
  Recipe
  Schedule
  OptQuest
  AllCombinationsOfDiscreteValuesShareSameConstraints
  AllCombinationsOfDiscreteValuesShareNewConstraints
  OptimizerSolvingMethod_GA_Path
  StandardEvolutionaryMethod
  EvolutionaryMethodWithWarmStart
  ' The two methods for discrete adjustable cells the model dialog checks bounds for.
  DiscretePopulationBased
  DiscreteTabuSearch

End Enum

''' <summary>
''' Trials 1, Time 2, Formula 3 and Progress 4. Then 5 is skipped for ButtonPressed (6) and 7 for
''' TargetReached (8). After that the list runs on by one, with Other 9 and AnError 10, up to
''' TimeToMoveOnToTheNextConstrainingValue at 15.
''' </summary>
Public Enum OptimizerStopReason

  None = 0 '  : there is no maximum value set, so stop reason must be since the user clicked stop

  Trials

  Time

  Formula

  Progress

  ButtonPressed = 6

  TargetReached = 8

  Other

  AnError

  Automation

  OptimalSolutionFound

  NewDifferentSolutionsCannotBeFound

  NextOptimizationButtonPressed

  TimeToMoveOnToTheNextConstrainingValue
  ' The RISKOptimizer run server (032) also reports these.
  StoppedByCompletionOfRankAndSelection
  FinishedConstrainingValues
  ConstraintCannotBeMet

End Enum

''' <summary>
''' Hours 1, Minutes 2, Seconds 3; 0 names no unit.
''' </summary>
Public Enum OptimizerTimeSpanUnit

  Hours = 1
  Minutes
  Seconds

End Enum

''' <summary>
''' All values are negative and explicit, with -3 and -4 unused; an unset variable holds 0, which
''' matches none of them.
''' </summary>
Public Enum OptimizerWhichSolution

  Best = -1
  Original = -2
  Last = -5
  NoneBecauseNoTrials = -6
  UserSelectsWorkbookDisplay = -7
  Undefined = -8

End Enum

''' <summary>
''' Each member is a separate bit, so choices combine with Or: ScanSingleCellValues Or
''' ScanFunctionArguments is 1 + 4 = 5. A test such as (value And ScanValuesInFormulas) &lt;&gt; 0
''' checks one kind, and 0 means no kind is selected.
''' </summary>
<Flags()>
Public Enum PrecedentScanType
  ScanSingleCellValues = 1
  ScanValuesInFormulas = 2
  ScanFunctionArguments = 4
End Enum

''' <summary>
''' Implicit values from Summary 0 to CraConfig 6.
''' </summary>
Public Enum PredictIntegrationSheet
  Summary
  CurrentRisk
  TargetRisk
  CostAnalysis
  ImpactOnConfidence
  WhatIfAnalysis
  CraConfig
End Enum

''' <summary>
''' In a Structure, Dim declares Public fields, so all three can be read and written wherever the
''' type is visible; assigning one instance to another copies all three fields.
''' </summary>
Public Structure PredictLoginData
  Dim Host As String
  Dim User As String
  Dim Password As String
End Structure

''' <summary>
''' MersenneTwister is 0 and so the default for an unset variable; RAN3I is 7.
''' </summary>
Public Enum RandomNumberGenerator

  MersenneTwister
  MRG32k3a
  MWC
  KISS
  LFIB4
  SWB
  KISS_SWB
  RAN3I

End Enum

Public Enum RandomVariableDataType

  Automatic
  Discrete
  Continuous

End Enum


''' <summary>
''' None is -1, so 0 is InputsOutputs: an unset variable of this type selects InputsOutputs, not
''' None. Outputs is 1, Inputs 2 and InputsOutputsTable 3.
''' </summary>
Public Enum ReportDetailsSubType
  None = -1

  InputsOutputs
  Outputs
  Inputs
  InputsOutputsTable

End Enum

''' <summary>
''' Graphs 0 and GraphAndTable 1, then 2 is skipped: OverlayResults 3, OverlaySimulations 4,
''' TimeSeries 5, Summary 6.
''' </summary>
Public Enum ReportInputsSubType
  None = -1

  Graphs
  GraphAndTable
  OverlayResults = 3
  OverlaySimulations
  TimeSeries
  Summary
End Enum

''' <summary>
''' None -1, then Graphs 0 to SummaryTables 5 in declaration order.
''' </summary>
Public Enum ReportOutputsSubType
  None = -1

  Graphs
  Sensitivity
  LegacyQR
  OverlayOutputs
  OverlaySimulations
  SummaryTables

End Enum

''' <summary>
''' Here None is 0, unlike the subtype enumerations where it is -1, so an unset variable means None;
''' ReportSimulationsType has the same members and values.
''' </summary>
Public Enum ReportOutputsType
  None
  Independent
  Combined

End Enum

Public Enum ReportPlacement

  ActiveWorkbook
  NewWorkbook

End Enum

Public Enum ReportScenariosSubType
  None = -1

  Scenarios
  ScenariosAndGraph
  ScenariosScatters
  ScenariosScattersAndGraph

End Enum

Public Enum ReportSelectionMode

  None
  All
  Selection

End Enum

''' <summary>
''' Laid out like ReportScenariosSubType: the plain table is 0, with graph 1, with scatters 2, and
''' scatters with graph 3.
''' </summary>
Public Enum ReportSensitivitiesSubType
  None = -1

  Sensitivity
  SensitivityAndGraph
  SensitivityScatters
  SensitivityScattersAndGraph

End Enum

''' <summary>
''' Same first four members and values as ReportDetailsSubType, without the table variant.
''' </summary>
Public Enum ReportSimulationDataSubType

  None = -1
  InputsOutputs
  Outputs
  Inputs

End Enum

Public Enum ReportSimulationsType

  None
  Independent
  Combined

End Enum

''' <summary>
''' Minimum 0 to Percentile 9, then 10 is skipped: Range 11, LeftX 12, RightX 13, LeftP 14, RightP
''' 15. These numbers do not match RiskStatisticType, where Min is 100.
''' </summary>
Public Enum ReportStatsType
  None = -1
  Minimum
  Maximum
  Mean
  Mode
  Median
  Skewness
  Kurtosis
  StdDev
  Variance
  Percentile
  Range = 11
  LeftX
  RightX
  LeftP
  RightP

End Enum

Public Enum ReportSummarySubType
  None = -1

  InputsOutputs
  Outputs
  Inputs
  InputsOutputsTable

End Enum

''' <summary>
''' OutputsV8 1 to MultipleV8 7, with 8 and 9 unused; CorrelationV8 is 10, then DataV8 11 up to
''' ShortForm 16.
''' </summary>
Public Enum ReportType

  OutputsV8 = 1
  InputsV8
  SummaryStatisticsV8
  DetailedStatisticsV8
  SensitivitiesV8
  ScenariosV8
  MultipleV8
  CorrelationV8 = 10
  DataV8
  TimeSeriesV8
  TemplateSheetV8
  SimulationData
  WhatIfAnalysis
  ShortForm


End Enum

''' <summary>
''' Declared Friend, so visible only inside this assembly; it is the only type here not declared
''' Public.
''' </summary>
Friend Enum ResultGraphTitlingMode

  SingleCurve
  MultipleCurvesDifferentSourcesSameSimulation
  MultipleCurvesSameSourceDifferentSimulations
  MutlipleCurvesArbitrary

End Enum

Public Enum ResultsRunStatus

  InProgress
  RunCompleted
  SavedData

End Enum

Public Enum ResultsStorage

  PromptOnSave
  SaveInWorkbook
  NeverSave
  SaveToExternalFile

End Enum

''' <summary>
''' Inputs 0 to Normal 3; the later table modes continue at 4 to 7.
''' </summary>
Public Enum ResultsSummaryWindowDisplayMode

  Inputs
  Outputs
  StatisticFunctions
  Normal
  ' Table modes of the summary window's later layout (statistic, percentile, user-defined tables and chart preview).
  Statistic
  Percentile
  UserDefined
  VisualizationPreview

End Enum

''' <summary>
''' Brackets let the keywords Function and Step serve as member names, used as
''' RiskFieldCommonType.Function. Values follow declaration order from None 0 to Iteration 65, so
''' Function is 9 and Step 33.
''' </summary>
Public Enum RiskFieldCommonType

  None
  DataType
  Workbook
  Worksheet
  Category
  Name
  Simulation
  SimulationName
  Cell
  [Function]
  Graph
  Minimum
  Mean
  Maximum
  Median
  Mode
  LPercentile
  UPercentile
  Errors
  StdDeviation
  Variance
  Skewness
  Kurtosis
  FilteredValues
  Rank
  Value
  Target
  FilterType
  FilterValueType
  FilterMin
  FilterMax
  Status
  BaseValue
  [Step]
  ID
  SimCount
  RiskCoeffOfVar
  RiskErrorMean
  FilterCount
  FilterIsEmpty
  Range
  CriticalityIndex
  ContributionToVariance
  FunctionType
  Description
  ReferencePeriod
  AdditionalInfo
  Comment
  Gradient
  InputSubCategory
  Scenario
  ScenarioValue
  InputRowIndex
  RangeName
  FunctionCategory
  FormulaName
  Formula
  TimeSeries
  Lock
  Collect
  Correlate
  MultiWay
  Tag
  CustomStatFunctions
  FilterDesc
  Iteration

End Enum

Public Enum RiskFunctionType

  Input
  Output
  Statistic
  Other

End Enum

''' <summary>
''' Twenty-one members with implicit values, from Histogram 0 to SummaryLetterValue 20.
''' </summary>
Public Enum RiskResultGraphType

  Histogram
  CumAscending
  CumDescending
  TornadoRegression
  TornadoCorrelationCoefficients
  SummaryTrend
  SummaryBoxPlot
  TheoreticalDistribution
  HistogramWithTheoOverlay
  HistogramWithCumAscOverlay
  HistogramWithCumDesOverlay
  TornadoMappedRegression
  Scatter
  RelativeFrequency
  TornadoChangeInOutput
  SensitivitySpider
  RelativeFrequencyWithCumAscendingOverlay
  RelativeFrequencyWithCumDescendingOverlay
  RelativeFrequencyWithTheoOverlay
  TornadoContributionToVariance
  SummaryLetterValue

End Enum

Public Enum RiskStatisticType

  None = -1
  ''' <summary>
  ''' Values are hex: &amp;H64 is 100, so the sample statistics run 100 to 111: StdDev is 104,
  ''' Median 105, Variance 106, CountBlanks 107 and Kurtosis 108.
  ''' </summary>
  Min = &H64
  Max = &H65
  Mean = &H66
  Mode = &H67
  StdDev = &H68
  Median = &H69
  Variance = &H6A
  CountBlanks = &H6B
  Kurtosis = &H6C
  Skewness = &H6D
  Range = &H6E
  Percentiles = &H6F
  ''' <summary>
  ''' Each theoretical member is its sample counterpart plus 100 (&amp;HC8 is 200): TheoMin 200,
  ''' TheoKurtosis 208, TheoPercentiles 211. 207 is unused, opposite CountBlanks (107), which has no
  ''' theoretical member.
  ''' </summary>
  TheoMin = &HC8
  TheoMax = &HC9
  TheoMean = &HCA
  TheoMode = &HCB
  TheoStdDev = &HCC
  TheoMedian = &HCD
  TheoVariance = &HCE
  TheoKurtosis = &HD0
  TheoSkewness = &HD1
  TheoRange = &HD2
  TheoPercentiles = &HD3
  ''' <summary>
  ''' &amp;H1E is 30 and the sensitivity kinds after it run &amp;H28 to &amp;H2C, i.e. 40 to 44;
  ''' SkewnessVsNormal and WorkbookRecalcs are 300 and 301.
  ''' </summary>
  ChangeInOutStat = &H1E
  RegressionCoefficients = &H28
  RegressionMappedValues = &H29
  CorrelationsCoefficients = &H2A
  ContributionToVariance = &H2B
  DeltaAdjustedSensitivity = &H2C
  SkewnessVsNormal = &H12C
  WorkbookRecalcs = &H12D
  ''' <summary>
  ''' P1 to P25 take 1 to 25, below every other non-negative value here (the lowest is
  ''' ChangeInOutStat at 30), so no two members share a value.
  ''' </summary>
  P1 = 1
  P2 = 2
  P3 = 3
  P4 = 4
  P5 = 5
  P6 = 6
  P7 = 7
  P8 = 8
  P9 = 9
  P10 = 10
  P11 = 11
  P12 = 12
  P13 = 13
  P14 = 14
  P15 = 15
  P16 = 16
  P17 = 17
  P18 = 18
  P19 = 19
  P20 = 20
  P21 = 21
  P22 = 22
  P23 = 23
  P24 = 24
  P25 = 25

End Enum

Public Enum RiskTableExportMenu
  CopyData = 0
  CopyDataWithHeaders = 1
  ExportToExcel = 2
  PrintTable = 3

  SaveAsPDF = 4
  CopySelection = 5
  GenerateReport = 6
  SendSummaryToWord = 7
  SendSummaryToPowerPoint = 8
End Enum


Public Enum RiskTableMessage
  UnableToExportToExcel = 0
  UnableToPrintTable = 1
  UnableToSaveAsPDF = 2
End Enum


''' <summary>
''' CopySelection 0 and CopyWithHeaders 1 are explicit; the rest continue from SelectAll 2 to
''' ClearAllSortingGrouping 10.
''' </summary>
Public Enum RiskTablePopUpMenu
  CopySelection = 0
  CopyWithHeaders = 1
  SelectAll
  SelectColumn
  SelectRow
  ShowFindPanel
  ResetTable
  ShowLayoutEditor
  BestFitAllColumns
  ResetAllColumns
  ClearAllSortingGrouping
End Enum


''' <summary>
''' Explicit through SortBy 5, then implicit from ResetToDefault 6 to AutomaticallyGroup 10.
''' </summary>
Public Enum RiskTableSettingsMenu

  Collapse = 0
  Expand = 1
  Find = 2
  GroupRowsBy = 3
  TableSettings = 4
  SortBy = 5
  ResetToDefault
  LayoutEditor
  PercentValues
  UngroupTable
  AutomaticallyGroup
End Enum

''' <summary>
''' Brackets let the keywords Default and Error be member names; after the explicit 0 to 3,
''' ErrorExclude is 4, ErrorsPresent 5 and Input 6.
''' </summary>
Public Enum RiskTableStatusItemType

  [Default] = 0
  Lock = 1
  [Error] = 2
  Warning = 3
  ErrorExclude
  ErrorsPresent
  Input
End Enum

Public Enum RiskTableStatusLocation

  Left = 0
  Center = 1
  Right = 2
  ''' <summary>The row's status in the table itself (the issues view filters on it).</summary>
  RiskTable
End Enum

Public Enum RiskVaryDistributionType
  Uniform
  Triang
  Normal
  Trigen
  ' The what-if settings dialog (002) offers a discrete spread of values too.
  Discrete
End Enum

Public Enum RiskVaryRangeType
  RelativeDifference
  AbsoluteDifference
  AbsoluteValue
  Std
  DiscreteRange
End Enum

''' <summary>
''' MonteCarlo is 2 and LatinHypercube 3; an unset variable holds 0, which names neither method.
''' </summary>
Public Enum SamplingType

  MonteCarlo = 2
  LatinHypercube

End Enum

Public Enum ScatterGraphScenarioHighlightMode
  None
  ConditionalSensitivity
  UserScenario
End Enum

''' <summary>
''' Automatic is -1, so 0, the value of an unset variable, is ActualValues.
''' </summary>
Public Enum ScenarioDisplayMode
  Automatic = -1
  ActualValues
  PercentileValues
  InputSignificance
End Enum

Public Enum SensitivityGraphType
  None = -1
  TornadoRegressionCoefficients
  TornadoRegressionMappedValues
  TornadoCorrelationCoefficients
  TornadoChangeInOutputStatistic
  TornadoContributionToVariance
  SpiderChangeInOutputStatistic
  Scatter
End Enum

''' <summary>
''' Values 0 to 4 match SensitivityGraphType's five tornado kinds one for one, from regression
''' coefficients at 0 to contribution to variance at 4. At 5 the two diverge: Pearson here, the
''' spider graph there. So only 0 to 4 keep their meaning when cast between the types.
''' </summary>
Public Enum SensitivityTornadoFormat
  Automatic = -1
  RegressionCoefficients = 0
  RegressionMappedValues = 1
  CorrelationCoefficients = 2
  ChangeInOutputStatistic = 3
  ContributionToVariance = 4
  ''' <summary>
  ''' Pearson product-moment correlation coefficients (CorrelationCoefficients are rank correlations).
  ''' </summary>
  Pearson = 5
  ' Tornado styles offered by the results summary window's explore menu.
  BarGraph_Aligned
  BarGraph_Separate
  Rank_Plot
  Regression_Value
End Enum

Public Enum SimResultDescriptionStyle

  InputOutputTableHeader
  InputOutputCellAddress
  GraphTitle

End Enum

''' <summary>
''' Auto is -1 and Unspecified 0, so an unset variable is Unspecified. INVALID sits at 9 with
''' InputCorrelation, StaticModelReference and DatabaseResult at 10 to 12, so it is not an upper
''' bound.
''' </summary>
Public Enum SimulatedResultReferenceType
  Auto = -1
  Unspecified
  SimulatedOutput
  SimulatedInput
  TheoreticalInput
  SimResultFunction
  SixSigmaFunction
  RISKOptimizerOutputFirstSimulation
  SimulatedCellRefFuncTarget
  TornadoOutputInput
  INVALID
  InputCorrelation
  StaticModelReference
  DatabaseResult
End Enum


''' <summary>
''' Explicit 0 to 4; 0 is CanceledNoResults, so an unset variable reads as a cancelled run rather
''' than NotStarted (4).
''' </summary>
Public Enum SimulationCompletionStatus
  CanceledNoResults = 0
  CanceledPartialResults = 1
  CompletedSuccessfully = 2
  ErrorOccurred = 3
  NotStarted = 4
End Enum

''' <summary>
''' Implicit values from StaticValues 0 to ExcludeSimOutputsImmediatelyAfterChange 5.
''' </summary>
Public Enum StandardRecalcBehavior
  StaticValues
  RandomValues
  DoNotInterfere
  AlwaysCalculate
  ExcludeSimOutputsThroughEndOfBatch
  ExcludeSimOutputsImmediatelyAfterChange
End Enum
