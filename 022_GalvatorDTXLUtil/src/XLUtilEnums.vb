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
  NameString = StaticText Or Range Or Formula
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
End Enum

''' <summary>
''' Direction of AddinLocalization.TranslateFormula/TranslateSimpleFormula. The other names
''' callers use say the same direction in their own words.
''' </summary>
Public Enum TranslateFormulaMode
  USToLocal
  LocalToUS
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
End Enum

''' <summary>
''' How missing values are excluded from a data set (DTOOLS data proxy).
''' </summary>
Public Enum DataExclusionMode
  SimpleExclusion = 0
  ListwiseExclusion
  [Error]
End Enum

''' <summary>
''' Correlation coefficient computed by the DTOOLS data proxy.
''' </summary>
Public Enum CorrelationCalculationMethod
  Pearson
  SpearmanRankOrder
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

Public Enum ExcelCellAddressQualification
    Cell = 0
    Worksheet
    Workbook
    AutoWorksheet
    AutoWorkbook
    OnlyWorksheet
    OnlyWorkbook
End Enum
