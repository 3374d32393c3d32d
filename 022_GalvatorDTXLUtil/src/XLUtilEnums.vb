''' <summary>
''' Excel versions as VersionNaive/VersionBetter report them. The values are Excel's major
''' version numbers, so the order of the members is the order of the releases.
''' </summary>
Public Enum XLMajorVersion
  ExcelUnknown = 0
  Excel2007 = 12
  Excel2010 = 14
  Excel2013 = 15
  Excel15 = Excel2013
  Excel2016 = 16
  ''' <summary>Reports 16.0 like Excel 2016; told apart by Workbook.AutoSaveOn.</summary>
  Excel2019OrO365 = 17
End Enum

''' <summary>
''' The oldest Office release an add-in is tested against, comparable with XLMajorVersion.
''' </summary>
Public Enum XLStandardVersion
  Office2010 = XLMajorVersion.Excel2010
End Enum

''' <summary>
''' The VBA editor's error trapping option (Tools, Options, General).
''' </summary>
Public Enum VBAErrorTrapping
  BreakOnAllErrors
  BreakInClassModules
  BreakOnUnhandledErrors
End Enum

''' <summary>
''' Where a FlexibleValue comes from. The other names callers use stand for the same three
''' sources: a constant, a cell or range reference, or a formula.
''' </summary>
Public Enum FlexibleValueSource
  Value
  Range
  Formula
  Constant = Value
  FixedValue = Value
  Raw = Value
  Text = Value
  [Default] = Value
  RangeReference = Range
  CellOrRange = Range
  CellSelection = Range
  PrecedentCell = Range
  XL = Range
End Enum

''' <summary>
''' The kinds of value a FlexibleValue may be parsed into (flags; combine with Or).
''' </summary>
<Flags>
Public Enum FlexibleValueAllowedType
  StaticNumber = 1
  StaticText = 2
  StaticDate = 4
  StaticBoolean = 8
  StaticArray = 16
  Range = 32
  Formula = 64
  All = StaticNumber Or StaticText Or StaticDate Or StaticBoolean Or StaticArray Or Range Or Formula
  Any = All
  Number = StaticNumber
  Numeric = StaticNumber
  NonNegativeWholeNumber = StaticNumber
  Text = StaticText
  [String] = StaticText
  NameString = StaticText Or Range Or Formula
  [Boolean] = StaticBoolean
  BooleanValue = StaticBoolean
  CellRef = Range
  CellRefOrRange = Range
  StatisticValueOrRef = StaticNumber Or Range Or Formula
  StatisticPercentOrRef = StaticNumber Or Range Or Formula
  FormulaOrPosDouble = StaticNumber Or Formula
End Enum

''' <summary>
''' Outcome of parsing a function; every status but OK names its message through EnumString.
''' </summary>
Public Enum FunctionParsingStatus
  OK = 0
  Invalid
  BadFunctionString
  BadParameterTypeOrSource
  MissingArgument
  UnexpectedArgument
  DuplicatedPropertyFunction
  InvalidNumberOfArguments
  InvalidParameter
  InvalidParameterization
  OneOrMoreParseErrors
  ExcelFunctionParsingError
  RiskFunctionNotFound
  NoRiskOutput
  NoRiskDistributionFunctionEncountered
  ISL_DISTTYP_UNKNOWN
  PUPDF_INVALID_PARAMETER
End Enum

''' <summary>
''' How a function parsing failure is to be treated by the caller.
''' </summary>
Public Enum FunctionParsingErrorCategory
  None = 0
  Invalid
  InvalidOrUnsupported
  UnsupportedInUI
  InvalidFormula
  UneditableFormula
  InvalidFormulaOrUneditableFormula
  InvalidSemantic
  InvalidValue
  DistributionFunctionParsing
  InternalError
  InternalCodeError = InternalError
  PROGRAMMING_FAULT = InternalError
End Enum

''' <summary>
''' Direction of AddinLocalization.TranslateFormula/TranslateSimpleFormula. The other names
''' callers use say the same direction in their own words.
''' </summary>
Public Enum TranslateFormulaMode
  USToLocal
  LocalToUS
  ToLocal = USToLocal
  US2Localized = USToLocal
  E2X = USToLocal
  StoredFormulaToLocal = USToLocal
  Standard = USToLocal
  Remove = USToLocal
  CornerCaseNoChange = USToLocal
  istmSetFormula = USToLocal
  ToMacroForm = USToLocal
  StyleA1ToStyleR1C1 = USToLocal
  BIDIRECTIONAL = USToLocal
  FromLocal = LocalToUS
  Localized2US = LocalToUS
  X2E = LocalToUS
  LocalToStoredFormula = LocalToUS
  ToUnitedStates = LocalToUS
  ToEnglish = LocalToUS
  LocalToEnglish = LocalToUS
  ToEnglishUnicode = LocalToUS
  English = LocalToUS
  ToReference = LocalToUS
  ForNames = LocalToUS
  NameGlobal = LocalToUS
End Enum

''' <summary>
''' What a single cell holds, as XLRange.ContentType reports it.
''' </summary>
Public Enum CellContentType
  RangeOrFormula
  NumericValue
  DateValue
  OtherValue
  TextCell
  EmptyCell
  NumberCell = NumericValue
  DateCell = DateValue
End Enum

''' <summary>
''' Excel's error values as they come back from Range.Value (CVErr codes).
''' </summary>
Public Enum ExcelError
  xlErrDiv0 = -2146826281
  xlErrNA = -2146826246
  xlErrName = -2146826259
  xlErrNull = -2146826288
  xlErrNum = -2146826252
  xlErrRef = -2146826265
  xlErrValue = -2146826273
  xlExcelErrorRef = xlErrRef
End Enum

''' <summary>
''' Telemetry categories shared by every add-in.
''' </summary>
Public Enum CommonCategory
  Application
  Utilities
  Examples
  WelcomeScreen
End Enum

''' <summary>
''' How the variables of a data range lie (the DTOOLS data proxy takes the value): members as in
''' the older library first, then the names this one's callers use.
''' </summary>
Public Enum ExcelVariableLayout
  Rows
  Columns
  SingleBlock
  Vector
  ByRow = Rows
  VariableName_Rows = Rows
  VariableName_Columns = Columns
  VariablesInColumns = Columns
End Enum

''' <summary>
''' How missing values are excluded from a data set (DTOOLS data proxy).
''' </summary>
Public Enum DataExclusionMode
  SimpleExclusion = 0
  ListwiseExclusion
  [Error]
  Pairwise = SimpleExclusion
  Listwise = ListwiseExclusion
End Enum

''' <summary>
''' Correlation coefficient computed by the DTOOLS data proxy.
''' </summary>
Public Enum CorrelationCalculationMethod
  Pearson
  SpearmanRankOrder
  SimulatedPostCorrelation
  Spearman = SpearmanRankOrder
End Enum

Namespace ExcelRangeSelector

  ''' <summary>
  ''' What the range selector popup was opened for.
  ''' </summary>
  Public Enum RangeRequestMode
    None
    AddRange
    EditRange
  End Enum

End Namespace

''' <summary>
''' Where a command came from, for telemetry and for the command loop.
''' </summary>
Public Enum CommandUIClassification
  OtherCommand
  RibbonCommandFromAction
  RibbonCommandFromValueChange
  ContextMenuCommand
  Job
  TerminatingCommand
  NonterminatingCommand
End Enum
