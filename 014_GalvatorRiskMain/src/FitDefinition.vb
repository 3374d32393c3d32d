' Holds every setting for fitting probability distributions to one data set and runs the fits
' through the native FitLib calls. An object is built from one of several sources: an Excel range,
' a data snapshot, artist curve points, a RiskFitDistribution formula in a cell, or a saved
' persistence row. Each constructor calls CommonInitialization first, then LoadDefaultOptions
' reads registry or built-in defaults, and source-specific values are applied on top. Settings
' round-trip through tab-separated option strings in numbered cells of a persistence row, through
' registry defaults, and through RiskFitDistribution formula text, which
' ConstructRiskFitDistributionFunction writes and ParseRiskFitDistribution reads. PerformFit and
' PerformBatchFit turn the settings into FitInput objects and collect FitResult objects or write a
' batch report, and the default indexer decides which listed distributions are compatible with the
' current data type, limits and date flag.
Option Explicit On

Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.DT.Core.FitLib
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Native
Imports Galvator.DT.CoreUI
Imports Galvator.DT.ParseExcelFormula

''' <summary>
''' Every public property setter calls CheckIfReadOnly before changing anything, so an object whose
''' m_ReadOnlyClone flag is True rejects changes with InvalidOperationException, while all getters
''' work regardless of that flag.
''' </summary>
Public Class FitDefinition


#Region "CONSTANTS"

    ''' <summary>
    ''' Appended as a subkey to the context's settings-defaults path in CommonInitialization;
    ''' SaveAsDefaults and registry-based LoadDefaultOptions both use the resulting key.
    ''' </summary>
    Private Const DEFAULTS_KEY_NAME As String = "Fit Definition"

    Public Const FILTER_MINIMUM_STANDARD_DEVIATIONS As Double = 0.01
    Public Const FILTER_MAXIMUM_STANDARD_DEVIATIONS As Integer = 10

    ''' <summary>
    ''' Enforced by the PredefinedFits setter before any other check, so a 26th entry raises
    ''' ArgumentException and the stored list stays as it was.
    ''' </summary>
    Public Const MAXIMUM_NUM_PREDEFINED_DISTRIBUTIONS As Integer = 25
    ''' <summary>
    ''' Caps how many column groups BatchFit_GetDataSubRanges slices from a batch data range;
    ''' columns beyond that many groups are not fitted.
    ''' </summary>
    Public Const MAXIMUM_NUM_BATCH_FIT_SUBRANGES As Integer = 256

    ''' <summary>
    ''' Inclusive bounds checked by the BootstrapNumResamples setter, so 10 and 10000 are accepted
    ''' and 9 or 10001 throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Const BOOTSTRAP_MIN_NUM_RESAMPLES As Integer = 10
    Public Const BOOTSTRAP_MAX_NUM_RESAMPLES As Integer = 10000

    ''' <summary>
    ''' Sets the size of m_FixedParameters and the slot count written into the fixed-parameter
    ''' persistence text; parsed texts with a larger count are clamped to it.
    ''' </summary>
    Public Const NUM_FIXED_PARAMETERS As Integer = 8

    ''' <summary>
    ''' Marker for an automatically chosen bin count; the ChiSqBinCount setter accepts it outside
    ''' the MIN..MAX range, and live batch reports require exactly this value.
    ''' </summary>
    Public Const AUTO_NUM_CHISQ_BINS As Integer = -1
    Public Const MIN_NUM_CHISQ_BINS As Integer = 2
    Public Const MAX_NUM_CHISQ_BINS As Integer = 1000

    ''' <summary>
    ''' Fallback for BestFitSelectorStatistic when the chosen defaults store holds no value for it.
    ''' </summary>
    Public Const DEFAULT_COMPARISON_STATISTIC As FitStatistic = FitStatistic.AIC

#End Region


#Region "MEMBER DATA"

    ''' <summary>
    ''' Application context that supplies string servers, workbook lookup, Excel access,
    ''' localization, licensing and the debug log; assigned first by CommonInitialization.
    ''' </summary>
    Private m_Context As RiskContext

    Private m_StringServer As StringServer

    ''' <summary>
    ''' Registry key for per-user option defaults, built once in CommonInitialization from the
    ''' context's defaults path plus DEFAULTS_KEY_NAME.
    ''' </summary>
    Private m_DefaultsRegistryPath As String

    ''' <summary>
    ''' Read only by CheckIfReadOnly; when True, every public property setter throws instead of
    ''' storing the value.
    ''' </summary>
    Private m_ReadOnlyClone As Boolean

    ''' <summary>
    ''' Records which constructor built the object; only FitCreator.Standard objects maintain the
    ''' hidden defined name that tracks the data range.
    ''' </summary>
    Private m_Creator As FitCreator

    ''' <summary>
    ''' Workbook that owns the data range; Nothing for snapshot, artist and formula-review fits.
    ''' Used for defined-name lookup, workbook checks and MetaGUID.
    ''' </summary>
    Private m_ExcelWorkbook As Excel.Workbook

    ''' <summary>
    ''' True when the data range holds several column groups fitted one by one by PerformBatchFit;
    ''' PerformFit refuses such objects and PerformBatchFit refuses the others.
    ''' </summary>
    Private m_BatchFit As Boolean

    ''' <summary>
    ''' Identifier used in the hidden defined name, MetaGUID and persistence column 1: TEMP for the
    ''' dialog validator, FIT_ plus two hexadecimal numbers for new fits, or the stored text for
    ''' restored fits.
    ''' </summary>
    Private m_GUID As String
    Private m_Name As String


    ''' <summary>
    ''' Selects which of the data holders below CreateFitInput reads, and whether the DataRange
    ''' setter and getter treat the range as a live Excel reference.
    ''' </summary>
    Private m_DataSource As FitDataSource

    ''' <summary>
    ''' Cached range; for Excel-range fits the DataRange getter refreshes it from the hidden defined
    ''' name so it follows cells that Excel relocates.
    ''' </summary>
    Private m_DataRange As Excel.Range
    Private m_DataSnapshot As Native.DataSnapshot
    ''' <summary>
    ''' Two-dimensional point array for artist-curve fits, handed unchanged to FitInput.
    ''' </summary>
    Private m_ArtistData(,) As Double
    Private m_ValuesAreDates As Boolean
    ''' <summary>
    ''' Data checksum stored in persistence column 4; assigning Nothing to this Double stores 0, and
    ''' the DataRange setter clears it whenever the range really changes.
    ''' </summary>
    Private m_DataCRC As Double


    Private m_DataType As FitDataType

    ''' <summary>
    ''' Filter mode with its bounds and standard-deviation width; all four are passed to FitInput,
    ''' and live batch reports require FilterType Off.
    ''' </summary>
    Private m_FilterType As FitFilterType
    Private m_FilterMinimum As Double
    Private m_FilterMaximum As Double
    Private m_FilterNumStdDeviations As Double


    ''' <summary>
    ''' Chooses between estimating parameters for the names in m_EstimatedFits and comparing the
    ''' data against the functions in m_PredefinedFits; ReadOptions resets it to EstimatedParameters
    ''' on every load.
    ''' </summary>
    Private m_FitMethod As FitMethod

    ''' <summary>
    ''' Limit types feed the compatibility check in the default indexer and the limit arguments of
    ''' the formula; a limit value is only written into the formula when its type is Fixed.
    ''' </summary>
    Private m_LowerLimitType As FitLimitType
    Private m_LowerLimitValue As Double

    Private m_UpperLimitType As FitLimitType
    Private m_UpperLimitValue As Double


    ''' <summary>
    ''' Predefined distribution functions; entries are cloned on the way in and out through
    ''' PredefinedFits so callers cannot change stored entries in place.
    ''' </summary>
    Private m_PredefinedFits As List(Of PredefinedFit) = New List(Of PredefinedFit)

    ''' <summary>
    ''' Distribution names for parameter estimation; the EstimatedFits setter stores canonical full
    ''' names, while EstimatedFitsDefinitionText stores the split text as given.
    ''' </summary>
    Private m_EstimatedFits As List(Of String) = New List(Of String)


    ''' <summary>
    ''' When False, stored fixed values are ignored by FixedParameters_GetFixParameterArray and by
    ''' ConstructFitDistribution_GetFitListItem.
    ''' </summary>
    Private m_FixedParametersEnabled As Boolean
    ''' <summary>
    ''' One slot per FixedFitParameter; Double.NaN marks a parameter that is left free for
    ''' estimation.
    ''' </summary>
    Private m_FixedParameters() As Double = New Double(NUM_FIXED_PARAMETERS - 1) {}


    Private m_SuppressQuestionableFits As Boolean

    ''' <summary>
    ''' Bootstrapping runs only for sample data types and never during linked-fit updates; see
    ''' DoFits_EstimatedParameters.
    ''' </summary>
    Private m_BootstrapEnabled As Boolean
    Private m_BootstrapNumResamples As Integer
    Private m_BootstrapConfidenceLevel As Double


    ''' <summary>
    ''' Chi-square binning options passed to FitInput for range and snapshot data; for CustomBins
    ''' the bin count is derived from the boundary array instead of m_ChiSqBinCount.
    ''' </summary>
    Private m_ChiSqBinArrangement As ChiSqBinArrangement
    Private m_ChiSqBinCount As Integer
    Private m_ChiSqBinAutomaticLimits As Boolean
    Private m_ChiSqBinMinimum As Double
    Private m_ChiSqBinMaximum As Double
    Private m_ChiSqBinExtendToMinusInfinity As Boolean
    Private m_ChiSqBinExtendToPlusInfinity As Boolean
    ''' <summary>
    ''' Nothing when no custom boundaries are set; n boundaries define n - 1 bins.
    ''' </summary>
    Private m_ChiSqBinCustomBoundaries() As Double


    ''' <summary>
    ''' Batch report options; they are persisted in the row and registry only when m_BatchFit is
    ''' True.
    ''' </summary>
    Private m_BatchFitReportStyle As BatchFitReportStyle
    Private m_BatchFitReportIncludeDetailWorksheets As Boolean
    Private m_BatchFitReportIncludeCorrelations As Boolean
    Private m_BatchFitReportInNewWorkbook As Boolean


    ''' <summary>
    ''' Statistic used to rank fits; PerformBatchFit and ParseRiskFitDistribution may replace it
    ''' with the default statistic for the data type.
    ''' </summary>
    Private m_BestFitSelectorStatistic As FitStatistic


    ''' <summary>
    ''' Opaque display-setting strings for the result graphs, stored and restored verbatim through
    ''' persistence columns 6, 7, 8, 12 and 14.
    ''' </summary>
    Private m_ComparisonGraphSerialization As String = Nothing
    Private m_PPGraphSerialization As String = Nothing
    Private m_QQGraphSerialization As String = Nothing
    Private m_BootstrapParamGraphSerialization As String = Nothing
    Private m_BootstrapGOFGraphSerialization As String = Nothing

#End Region

#Region "CONSTRUCTOR"

    ''' <summary>
    ''' Builds a temporary object for validating dialog input: fixed GUID TEMP, empty name, no data
    ''' range, and options from built-in defaults or the registry as the caller chooses; the data
    ''' type comes from those defaults.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_DataSource As FitDataSource, ByVal p_ExcelWorkbook As Excel.Workbook, ByVal p_DataSnapshot As Native.DataSnapshot, ByVal p_BatchFit As Boolean, ByVal p_UseInternalDefaultOptions As Boolean)

        CommonInitialization(p_Context)             ' includes string server

        m_Creator = FitCreator.TempDialogValidator
        m_ExcelWorkbook = p_ExcelWorkbook           ' not to be trusted for temp validator
        m_BatchFit = p_BatchFit

        ' UpdateHiddenRangeName never acts on this object, because its creator is not Standard, so
        ' the shared TEMP identifier never reaches a defined name.
        m_GUID = "TEMP"
        m_Name = ""

        m_DataSource = p_DataSource

        m_DataSnapshot = p_DataSnapshot
        m_DataRange = Nothing
        m_ArtistData = Nothing
        m_ValuesAreDates = False
        m_DataCRC = Nothing

        LoadDefaultOptions(p_UseInternalDefaultOptions)

    End Sub

    ''' <summary>
    ''' Standard constructor for a fit on an Excel range; a missing workbook throws
    ''' ArgumentNullException because the unique name, the hidden defined name and the range checks
    ''' all need it.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_BatchFit As Boolean, ByVal p_ExcelWorkbook As Excel.Workbook, ByVal p_DataRange As Excel.Range, ByVal p_ValidateRange As Boolean)

        If (p_ExcelWorkbook Is Nothing) Then
            Throw (New ArgumentNullException("ExcelWorkbook"))
        End If

        CommonInitialization(p_Context)             ' includes string server

        m_Creator = FitCreator.Standard
        m_ExcelWorkbook = p_ExcelWorkbook
        m_BatchFit = p_BatchFit

        m_GUID = MakeNewGUID()
        Dim l_TempName As String = m_StringServer.ResourceString("DefaultBaseName")
        ' Asks the workbook's registry of fits for a name not yet used, starting from the
        ' localized base name.
        m_Name = m_Context.KnownWorkbooks.Item(p_ExcelWorkbook).MakeUniqueFitName(l_TempName, False)

        m_DataSource = FitDataSource.ExcelRange

        ' Validation runs through the DataRange setter, which needs m_DataSource, m_ExcelWorkbook,
        ' m_Creator and m_GUID already assigned above: it rejects large, disjoint or
        ' foreign-workbook ranges and creates the hidden defined name. The unvalidated branch
        ' stores the range without creating that name.
        If (p_ValidateRange) Then
            Me.DataRange = p_DataRange
        Else
            m_DataRange = p_DataRange
        End If

        m_ArtistData = Nothing
        m_DataSnapshot = Nothing

        m_ValuesAreDates = False
        m_DataCRC = Nothing

        LoadDefaultOptions(False)

        ' m_DataType is set later
        ' m_Filter options specified in LoadDefaultOptions


    End Sub

    ''' <summary>
    ''' Builds a fit over a captured data snapshot with a caller-supplied name; the date flag and
    ''' data type come from the snapshot rather than from defaults.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_DataSnapshot As Native.DataSnapshot, ByVal p_Name As String)

        CommonInitialization(p_Context)         ' includes string server

        m_Creator = FitCreator.DataSnapshot
        m_ExcelWorkbook = Nothing
        m_BatchFit = False

        m_GUID = MakeNewGUID()
        m_Name = p_Name

        m_DataSource = FitDataSource.DataSnapshot

        m_DataRange = Nothing
        m_DataSnapshot = p_DataSnapshot
        m_ValuesAreDates = p_DataSnapshot.ValuesAreDates

        m_DataCRC = Nothing

        LoadDefaultOptions(False)
        ' Runs after LoadDefaultOptions so it overrides the default data type: date values or
        ' non-discrete values give ContinuousSamples, otherwise DiscreteSamples. For example,
        ' discrete counts that are not dates become DiscreteSamples.
        m_DataType = CType(If(m_ValuesAreDates Or (Not p_DataSnapshot.ValuesAreDiscrete), FitDataType.ContinuousSamples, FitDataType.DiscreteSamples), FitDataType)

    End Sub

    ''' <summary>
    ''' Builds a fit over points drawn in the artist window; a blank or whitespace-only name is
    ''' replaced by a localized default, otherwise the name is trimmed.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_ArtistFormat As ArtistCurveFormat, ByVal p_ArtistData(,) As Double, ByVal p_ValuesAreDates As Boolean, Optional ByVal p_Name As String = Nothing)

        CommonInitialization(p_Context)         ' includes string server

        m_Creator = FitCreator.Artist
        m_ExcelWorkbook = Nothing
        m_BatchFit = False

        m_GUID = MakeNewGUID()
        If (String.IsNullOrWhiteSpace(p_Name)) Then
            m_Name = m_StringServer.ResourceString("Name_ArtistData")
        Else
            m_Name = p_Name.Trim()
        End If
        m_DataSource = FitDataSource.ArtistWindowData

        m_DataRange = Nothing
        m_DataSnapshot = Nothing
        m_ArtistData = p_ArtistData
        m_ValuesAreDates = p_ValuesAreDates
        m_DataCRC = Nothing

        LoadDefaultOptions(False)

        ' The curve format sets the data type after defaults load: General points become
        ' unnormalized density points, both cumulative formats become cumulative points, and any
        ' other format throws.
        Select Case p_ArtistFormat
            Case ArtistCurveFormat.General
                m_DataType = FitDataType.UnnormalizedDensityPoints
            Case ArtistCurveFormat.Cumul
                m_DataType = FitDataType.CumulativePoints
            Case ArtistCurveFormat.CumulD
                m_DataType = FitDataType.CumulativePoints
            Case Else
                Throw (New ArgumentOutOfRangeException("ArtistFormat"))
        End Select

    End Sub

    ''' <summary>
    ''' Builds a fit by reading an existing RiskFitDistribution formula from a cell; the name embeds
    ''' the cell's relative address, and no workbook or hidden name is kept.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_RiskFitDistributionUSFunction As String, ByVal p_CellContainingFitDefinitionCell As Excel.Range)

        CommonInitialization(p_Context)         ' includes string server

        m_Creator = FitCreator.UDFReview

        m_GUID = MakeNewGUID()
        m_Name = m_StringServer.ResourceString("Name_FitDistributionFunction", p_CellContainingFitDefinitionCell.Address(False, False))

        m_DataSource = FitDataSource.ExcelRange
        m_DataSnapshot = Nothing
        m_DataRange = Nothing
        m_ExcelWorkbook = Nothing
        m_DataCRC = Nothing

        m_BatchFit = False

        ' Built-in defaults are loaded first so every argument the formula omits keeps a fixed
        ' value independent of the user's registry defaults; the parser then overwrites what the
        ' formula specifies.
        LoadDefaultOptions(True)
        ParseRiskFitDistribution(p_CellContainingFitDefinitionCell, p_RiskFitDistributionUSFunction)

    End Sub

    ''' <summary>
    ''' Rebuilds a saved fit from one persistence row written by SerializeToPersistenceRow, reading
    ''' each setting from its column number; a missing data range or one in another workbook throws.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_PersistenceRow As Excel.Range)

        ' R7.0SP2 throughout the constructor, we're identifying what field we're being added

        p_Context.DebugLog.WriteText("Constructing FitDefinition from " + p_PersistenceRow.Address(External:=True), True)
        ' The Finally closes the debug-log indent in every case, including when a column fails to
        ' parse and the exception propagates.
        Try

            CommonInitialization(p_Context)         ' includes string server
            p_Context.DebugLog.WriteText("Identification Properties")

            m_Creator = FitCreator.Standard
            m_ExcelWorkbook = XLRange.ParentWorkbook(p_PersistenceRow)
            ' Starts False; basic option text saved with format version 4 in column 5 sets it True
            ' again for batch fits.
            m_BatchFit = False

            ' Reusing the stored GUID keeps the hidden defined name and MetaGUID the same as when
            ' the row was written.
            m_GUID = CStr(XLRange.Cell(p_PersistenceRow, 1).Value)

            p_Context.DebugLog.WriteText("Data-Source Properties")
            m_Name = CStr(XLRange.Cell(p_PersistenceRow, 2).Value)

            m_DataSource = FitDataSource.ExcelRange
            ' Column 3 holds a formula referencing the range, so Excel keeps the reference current
            ' as the sheet changes; it is read as US-English text relative to the row's sheet.
            m_DataRange = XLRange.FromUSEnglishString(CStr(XLRange.Cell(p_PersistenceRow, 3).Formula), XLRange.ParentWorksheet(p_PersistenceRow))
            If (m_DataRange Is Nothing) Then Throw (New Exception("Missing DataRange"))
            If (Not XLWorkbook.Equivalent(XLRange.ParentWorkbook(m_DataRange), m_ExcelWorkbook)) Then Throw (New Exception("DataRange is not in correct workbook."))


            ' Recreates the hidden defined name for the restored GUID and range, which must both
            ' be assigned before this call.
            UpdateHiddenRangeName()


            m_ArtistData = Nothing
            m_DataSnapshot = Nothing
            m_ValuesAreDates = False
            ' CDbl of an empty cell gives 0.
            m_DataCRC = CDbl(XLRange.Cell(p_PersistenceRow, 4).Value)

            p_Context.DebugLog.WriteText("Fitting Options")
            ' Built-in defaults fill every field first, so an empty option text in a column leaves
            ' those defaults in place.
            LoadDefaultOptions(True)


            ' Column layout: 5 basic options, 10 fixed parameters, 11 bootstrap, 13 batch report;
            ' each parser returns early on empty text.
            BasicOptions_ParsePersistenceText(CStr(XLRange.Cell(p_PersistenceRow, 5).Value))
            FixedParameters_ParseSerializationText(CStr(XLRange.Cell(p_PersistenceRow, 10).Value))
            BootstrapOptions_ParseSerializationText(CStr(XLRange.Cell(p_PersistenceRow, 11).Value))
            BatchFitOptions_ParseSerializationText(CStr(XLRange.Cell(p_PersistenceRow, 13).Value))

            Dim cellValue As Object

            cellValue = XLRange.Cell(p_PersistenceRow, 15).Value
            ' An empty cell keeps the default statistic; otherwise the stored integer is cast back
            ' to the enum.
            If (cellValue IsNot Nothing) Then m_BestFitSelectorStatistic = CType(CInt(cellValue), FitStatistic)

            cellValue = XLRange.Cell(p_PersistenceRow, 16).Value
            ' An empty column 16 means False here, unlike the default of True that ReadOptions
            ' uses.
            If (cellValue IsNot Nothing) Then
                m_SuppressQuestionableFits = CBool(cellValue)
            Else
                m_SuppressQuestionableFits = False
            End If


            p_Context.DebugLog.WriteText("Serialized Display Settings")


            m_ComparisonGraphSerialization = CStr(XLRange.Cell(p_PersistenceRow, 6).Value)
            m_PPGraphSerialization = CStr(XLRange.Cell(p_PersistenceRow, 7).Value)
            m_QQGraphSerialization = CStr(XLRange.Cell(p_PersistenceRow, 8).Value)
            m_BootstrapParamGraphSerialization = CStr(XLRange.Cell(p_PersistenceRow, 12).Value)
            m_BootstrapGOFGraphSerialization = CStr(XLRange.Cell(p_PersistenceRow, 14).Value)


        Finally

            p_Context.DebugLog.WriteCloseIndent()

        End Try

    End Sub

    ''' <summary>
    ''' Must run first in every constructor: it sets the context, the registry path that
    ''' LoadDefaultOptions reads, and the string server used for names and progress text.
    ''' </summary>
    Private Sub CommonInitialization(ByVal p_Context As RiskContext)

        m_Context = p_Context
        m_DefaultsRegistryPath = p_Context.SettingDefaults(False) + "\" + DEFAULTS_KEY_NAME

        m_StringServer = m_Context.CreateStringServer(LocalizedStringCategory.FitDefinition, "FitDefinition")

    End Sub

#End Region

#Region "SERIALIZATION"

    ''' <summary>
    ''' Writes this fit into one worksheet row, one setting group per column; the column numbers
    ''' must match those read by the persistence-row constructor.
    ''' </summary>
    Friend Sub SerializeToPersistenceRow(ByVal p_PersistenceRow As Excel.Range)

        XLRange.Cell(p_PersistenceRow, 1).Value = m_GUID
        ' The leading apostrophe makes Excel store the name as text, so a name that looks like a
        ' number or formula is kept literally.
        XLRange.Cell(p_PersistenceRow, 2).Value = "'" + m_Name
        ' Stored as a formula so the reference updates with sheet edits; External:=True includes
        ' the workbook and sheet in the address.
        XLRange.Cell(p_PersistenceRow, 3).Formula = "=" + m_DataRange.Address(External:=True)
        XLRange.Cell(p_PersistenceRow, 4).Value = m_DataCRC

        XLRange.Cell(p_PersistenceRow, 5).Value = BasicOptions_CreatePersistenceText()

        XLRange.Cell(p_PersistenceRow, 6).Value = m_ComparisonGraphSerialization
        XLRange.Cell(p_PersistenceRow, 7).Value = m_PPGraphSerialization
        XLRange.Cell(p_PersistenceRow, 8).Value = m_QQGraphSerialization
        ' Column 9 is written empty and is not read back by the row constructor.
        XLRange.Cell(p_PersistenceRow, 9).Value = ""

        XLRange.Cell(p_PersistenceRow, 10).Value = FixedParameters_CreatePersistenceText()
        XLRange.Cell(p_PersistenceRow, 11).Value = BootstrapOptions_CreatePersistenceText()
        XLRange.Cell(p_PersistenceRow, 12).Value = m_BootstrapParamGraphSerialization

        XLRange.Cell(p_PersistenceRow, 13).Value = BatchFitOptions_CreatePersistenceText()
        XLRange.Cell(p_PersistenceRow, 14).Value = m_BootstrapGOFGraphSerialization

        XLRange.Cell(p_PersistenceRow, 15).Value = CInt(m_BestFitSelectorStatistic)

        XLRange.Cell(p_PersistenceRow, 16).Value = m_SuppressQuestionableFits

    End Sub

    ''' <summary>
    ''' Keeps a workbook-level defined name pointing at the data range so the DataRange getter can
    ''' find the range after Excel relocates it; only Standard fits get one, and any old name with
    ''' the same GUID is deleted first so the new definition replaces it.
    ''' </summary>
    Private Sub UpdateHiddenRangeName()

        If (m_Creator = FitCreator.Standard) Then

            Dim l_DefinedName As String = "_AtRisk_FitDataRange_" + m_GUID

            XLWorkbook.DefinedNameDeleteIfExists(m_ExcelWorkbook, l_DefinedName)
            XLRange.CreateDefinedName(m_DataRange, l_DefinedName, False, False)

        End If

    End Sub

    ''' <summary>
    ''' Serializes the core options as tab-separated tokens led by a format tag F1 to F4 that
    ''' records which optional fields follow. Batch fits use F4; otherwise fits with fixed
    ''' parameters use F3, date values alone use F2, and plain fits F1. For example, a non-batch
    ''' date fit without fixed parameters is written as F2, and the reader restores the date flag
    ''' from the tag instead of a stored token.
    ''' </summary>
    Private Function BasicOptions_CreatePersistenceText() As String

        Dim l_Writer As OptionStringWriter = New OptionStringWriter(CChar(vbTab), True, True)

        Dim l_OptionsVersion As Integer

        If (m_BatchFit) Then
            l_OptionsVersion = 4
        ElseIf (m_FixedParametersEnabled) Then
            l_OptionsVersion = 3
        ElseIf (m_ValuesAreDates) Then
            l_OptionsVersion = 2
        Else
            l_OptionsVersion = 1
        End If

        l_Writer.Add("F" + CStr(l_OptionsVersion))

        If (l_OptionsVersion >= 4) Then
            l_Writer.Add(m_BatchFit)
        End If

        l_Writer.Add(CInt(m_DataType))
        l_Writer.Add(CInt(m_FilterType))
        l_Writer.Add(m_FilterMinimum)
        l_Writer.Add(m_FilterMaximum)
        l_Writer.Add(m_FilterNumStdDeviations)

        ' Versions 3 and 4 store the date flag as a token; versions 1 and 2 encode it in the tag
        ' itself.
        If (l_OptionsVersion >= 3) Then
            l_Writer.Add(m_ValuesAreDates)
        End If

        l_Writer.Add(CInt(m_FitMethod))

        l_Writer.Add(CInt(m_LowerLimitType))
        l_Writer.Add(m_LowerLimitValue)
        l_Writer.Add(CInt(m_UpperLimitType))
        l_Writer.Add(m_UpperLimitValue)

        ' Each list is preceded by its count so the reader knows how many following tokens belong
        ' to it.
        l_Writer.Add(m_EstimatedFits.Count)
        For Each l_Dist As String In m_EstimatedFits
            l_Writer.Add(l_Dist)
        Next

        If (l_OptionsVersion >= 3) Then
            l_Writer.Add(m_FixedParametersEnabled)
        End If

        ' Each predefined entry takes three tokens: enabled flag, name and distribution function
        ' text.
        l_Writer.Add(m_PredefinedFits.Count)
        For Each l_Predef As PredefinedFit In m_PredefinedFits
            l_Writer.Add(l_Predef.Enabled)
            l_Writer.Add(l_Predef.Name)
            l_Writer.Add(l_Predef.DistributionFunction)
        Next

        l_Writer.Add(CInt(m_ChiSqBinArrangement))
        l_Writer.Add(m_ChiSqBinCount)
        l_Writer.Add(m_ChiSqBinAutomaticLimits)
        l_Writer.Add(m_ChiSqBinMinimum)
        l_Writer.Add(m_ChiSqBinMaximum)
        l_Writer.Add(m_ChiSqBinExtendToMinusInfinity)
        l_Writer.Add(m_ChiSqBinExtendToPlusInfinity)
        ' A missing boundary array is written as a count of 0, which the reader turns back into
        ' Nothing.
        If (m_ChiSqBinCustomBoundaries Is Nothing) Then
            l_Writer.Add(0)
        Else
            l_Writer.Add(m_ChiSqBinCustomBoundaries.Count())
            For i As Integer = 0 To m_ChiSqBinCustomBoundaries.Length - 1
                l_Writer.Add(m_ChiSqBinCustomBoundaries(i))
            Next i
        End If


        Return (l_Writer.Text)

    End Function

    ''' <summary>
    ''' Reads text produced by BasicOptions_CreatePersistenceText token by token, so fields must be
    ''' read in exactly the written order. Empty text returns with the current values untouched; a
    ''' tag that is not F1 to F4 throws InvalidOperationException, which fails the row constructor.
    ''' </summary>
    Private Sub BasicOptions_ParsePersistenceText(ByVal p_OptionText As String)

        If (String.IsNullOrEmpty(p_OptionText)) Then Return

        Dim l_Reader As OptionStringReader = New OptionStringReader(p_OptionText, CChar(vbTab), True)

        Dim l_OptionsVersionString As String = l_Reader.GetNextString
        If (Not l_OptionsVersionString.StartsWith("F")) Then Throw (New InvalidOperationException("Invalid options serialization format string."))
        Dim l_OptionsVersionInt As String = StringUtil.RemoveLeadingString(l_OptionsVersionString, "F")
        ' Only F1 through F4 are accepted; for example F5 or Fx is rejected.
        If (Not StringUtil.IsInteger(l_OptionsVersionInt, 1, 4)) Then Throw (New InvalidOperationException("Invalid options serialization format string."))

        Dim l_OptionsVersion As Integer = CInt(l_OptionsVersionInt)

        If (l_OptionsVersion >= 4) Then
            m_BatchFit = l_Reader.GetNextBoolean()
        End If

        m_DataType = CType(l_Reader.GetNextInteger(), FitDataType)
        m_FilterType = CType(l_Reader.GetNextInteger(), FitFilterType)
        m_FilterMinimum = l_Reader.GetNextDouble()
        m_FilterMaximum = l_Reader.GetNextDouble()
        m_FilterNumStdDeviations = l_Reader.GetNextDouble()

        ' Version 1 means no dates and version 2 means dates; from version 3 the flag is an
        ' explicit token.
        Select Case l_OptionsVersion
            Case 1
                m_ValuesAreDates = False
            Case 2
                m_ValuesAreDates = True
            Case Is >= 3
                m_ValuesAreDates = l_Reader.GetNextBoolean()
        End Select

        m_FitMethod = CType(l_Reader.GetNextInteger(), FitMethod)
        m_LowerLimitType = CType(l_Reader.GetNextInteger(), FitLimitType)
        m_LowerLimitValue = l_Reader.GetNextDouble()
        m_UpperLimitType = CType(l_Reader.GetNextInteger(), FitLimitType)
        m_UpperLimitValue = l_Reader.GetNextDouble()

        ' Lists are cleared before refilling so default entries do not mix with saved ones.
        Dim l_NumDists As Integer = l_Reader.GetNextInteger()
        m_EstimatedFits.Clear()
        For i As Integer = 1 To l_NumDists
            m_EstimatedFits.Add(l_Reader.GetNextString())
        Next i

        ' For versions 1 and 2 the fixed-parameter flag is absent and keeps the value already
        ' loaded from defaults.
        If (l_OptionsVersion >= 3) Then
            m_FixedParametersEnabled = l_Reader.GetNextBoolean()
        End If

        ' Entries are added directly to the field rather than through the PredefinedFits setter,
        ' so its count, duplicate-name and function checks do not run here.
        Dim l_NumPredefs As Integer = l_Reader.GetNextInteger()
        m_PredefinedFits.Clear()
        For i As Integer = 1 To l_NumPredefs
            Dim l_Predef As PredefinedFit = New PredefinedFit()
            l_Predef.Enabled = l_Reader.GetNextBoolean()
            l_Predef.Name = l_Reader.GetNextString()
            l_Predef.DistributionFunction = l_Reader.GetNextString()
            m_PredefinedFits.Add(l_Predef)
        Next i

        m_ChiSqBinArrangement = CType(l_Reader.GetNextInteger(), ChiSqBinArrangement)
        m_ChiSqBinCount = l_Reader.GetNextInteger()
        m_ChiSqBinAutomaticLimits = l_Reader.GetNextBoolean()
        m_ChiSqBinMinimum = l_Reader.GetNextDouble()
        m_ChiSqBinMaximum = l_Reader.GetNextDouble()
        m_ChiSqBinExtendToMinusInfinity = l_Reader.GetNextBoolean()
        m_ChiSqBinExtendToPlusInfinity = l_Reader.GetNextBoolean()

        ' A count of 0 or less leaves no array, and the loop below then runs zero times.
        Dim l_CustomBoundaryCount As Integer = l_Reader.GetNextInteger()
        If (l_CustomBoundaryCount > 0) Then
            ReDim m_ChiSqBinCustomBoundaries(0 To l_CustomBoundaryCount - 1)
        Else
            m_ChiSqBinCustomBoundaries = Nothing
        End If
        For i As Integer = 0 To l_CustomBoundaryCount - 1
            m_ChiSqBinCustomBoundaries(i) = l_Reader.GetNextDouble()
        Next i

    End Sub

    ''' <summary>
    ''' Writes version code 0, the slot count, then one token per slot: invariant number text, or an
    ''' empty token for a free NaN slot, so regional number formats do not affect the stored values.
    ''' </summary>
    Private Function FixedParameters_CreatePersistenceText() As String

        Dim l_Writer As OptionStringWriter = New OptionStringWriter(CChar(vbTab), True, False)

        l_Writer.Add(0)
        l_Writer.Add(NUM_FIXED_PARAMETERS)
        For i As Integer = 0 To NUM_FIXED_PARAMETERS - 1
            Dim l_ParamValue As Double = m_FixedParameters(i)
            Dim l_ParamValueAsString As String = If(Double.IsNaN(l_ParamValue), "", StringUtil.DoubleToInvariantText(l_ParamValue))
            l_Writer.Add(l_ParamValueAsString)
        Next i

        Return (l_Writer.Text)

    End Function

    ''' <summary>
    ''' Resets every slot to NaN before parsing, so empty text means all parameters are free. Only
    ''' version code 0 is accepted; a larger stored count is clamped to NUM_FIXED_PARAMETERS, and
    ''' empty tokens leave their slot NaN. For example, a stored count of 10 reads only the first 8
    ''' tokens.
    ''' </summary>
    Private Sub FixedParameters_ParseSerializationText(ByVal p_OptionText As String)

        For i As Integer = 0 To NUM_FIXED_PARAMETERS - 1
            m_FixedParameters(i) = Double.NaN
        Next i

        If (String.IsNullOrEmpty(p_OptionText)) Then Return

        Dim l_Reader As OptionStringReader = New OptionStringReader(p_OptionText, CChar(vbTab), True)

        Dim l_VersionCode As Integer = l_Reader.GetNextInteger()
        If (l_VersionCode <> 0) Then Throw (New InvalidOperationException("Fixed parameters not supported."))

        Dim l_NumParams As Integer = l_Reader.GetNextInteger()
        If (l_NumParams > NUM_FIXED_PARAMETERS) Then l_NumParams = NUM_FIXED_PARAMETERS


        For i As Integer = 1 To l_NumParams
            Dim l_ParamAsString As String = l_Reader.GetNextString()
            If (Not String.IsNullOrEmpty(l_ParamAsString)) Then
                m_FixedParameters(i - 1) = StringUtil.InvariantTextToDouble(l_ParamAsString)
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Tagged F1, followed by the enabled flag, resample count and confidence level.
    ''' </summary>
    Private Function BootstrapOptions_CreatePersistenceText() As String

        Dim l_Writer As OptionStringWriter = New OptionStringWriter(CChar(vbTab), True, False)

        l_Writer.Add("F1")

        l_Writer.Add(m_BootstrapEnabled)
        l_Writer.Add(m_BootstrapNumResamples)
        l_Writer.Add(m_BootstrapConfidenceLevel)

        Return (l_Writer.Text)

    End Function

    ''' <summary>
    ''' Empty text or any tag other than F1 leaves the bootstrap fields at their loaded defaults
    ''' without raising an error.
    ''' </summary>
    Private Sub BootstrapOptions_ParseSerializationText(ByVal p_OptionText As String)

        If (String.IsNullOrEmpty(p_OptionText)) Then Return

        Dim l_Reader As OptionStringReader = New OptionStringReader(p_OptionText, CChar(vbTab), True)

        If (l_Reader.GetNextString() <> "F1") Then Return

        m_BootstrapEnabled = l_Reader.GetNextBoolean()
        m_BootstrapNumResamples = l_Reader.GetNextInteger()
        m_BootstrapConfidenceLevel = l_Reader.GetNextDouble()

    End Sub

    ''' <summary>
    ''' Non-batch fits store an empty string, which the parser skips.
    ''' </summary>
    Private Function BatchFitOptions_CreatePersistenceText() As String

        If (Not m_BatchFit) Then
            Return ("")
        End If

        Dim l_Writer As OptionStringWriter = New OptionStringWriter(CChar(vbTab), True, False)

        l_Writer.Add("F2")

        l_Writer.Add(CInt(m_BatchFitReportStyle))
        l_Writer.Add(m_BatchFitReportIncludeDetailWorksheets)
        l_Writer.Add(m_BatchFitReportIncludeCorrelations)
        l_Writer.Add(m_BatchFitReportInNewWorkbook)

        Return (l_Writer.Text)

    End Function

    ''' <summary>
    ''' Only F2-tagged text is read; anything else leaves the batch report defaults in place.
    ''' </summary>
    Private Sub BatchFitOptions_ParseSerializationText(ByVal p_OptionText As String)

        If (String.IsNullOrEmpty(p_OptionText)) Then Return

        Dim l_Reader As OptionStringReader = New OptionStringReader(p_OptionText, CChar(vbTab), True)

        If (l_Reader.GetNextString() <> "F2") Then Return

        m_BatchFitReportStyle = CType(l_Reader.GetNextInteger(), BatchFitReportStyle)
        m_BatchFitReportIncludeDetailWorksheets = l_Reader.GetNextBoolean()
        m_BatchFitReportIncludeCorrelations = l_Reader.GetNextBoolean()
        m_BatchFitReportInNewWorkbook = l_Reader.GetNextBoolean()

    End Sub

#End Region


    ''' <summary>
    ''' Copies the object with MemberwiseClone, then gives the clone its own predefined list,
    ''' estimated list and custom boundary array so later edits to the original's collections do not
    ''' show through. Other references, including the fixed-parameter array, data range, workbook
    ''' and context, remain shared with the original.
    ''' </summary>
    Public Function MakeReadOnlyClone() As FitDefinition

        Dim l_ROClone As FitDefinition = DirectCast(MemberwiseClone(), FitDefinition)

        If (m_PredefinedFits IsNot Nothing) Then
            Dim l_NewPredefineds As List(Of PredefinedFit) = New List(Of PredefinedFit)
            For Each l_Predef As PredefinedFit In m_PredefinedFits
                l_NewPredefineds.Add(l_Predef.Clone())
            Next
            ' Assigned through the PredefinedFits setter, which validates the entries and clones
            ' them again before storing.
            l_ROClone.PredefinedFits = l_NewPredefineds
        End If

        If (m_EstimatedFits IsNot Nothing) Then
            l_ROClone.m_EstimatedFits = New List(Of String)(m_EstimatedFits)
        End If

        If (m_ChiSqBinCustomBoundaries IsNot Nothing) Then
            l_ROClone.m_ChiSqBinCustomBoundaries = DirectCast(m_ChiSqBinCustomBoundaries.Clone(), Double())
        End If

        Return (l_ROClone)

    End Function

    ''' <summary>
    ''' Guard called first by every public property setter.
    ''' </summary>
    Private Sub CheckIfReadOnly()

        If (m_ReadOnlyClone) Then
            Throw New InvalidOperationException("Object is read-only")
        End If

    End Sub


    ''' <summary>
    ''' Stores the current options under the registry defaults key so later objects built with
    ''' registry defaults start from them; only the subset handled by WriteOptions is saved.
    ''' </summary>
    Public Sub SaveAsDefaults()

        Dim l_Store As PersistenceStore = New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
        WriteOptions(l_Store)

    End Sub

    ''' <summary>
    ''' Fills every option field from either the built-in defaults or the registry key, both through
    ''' ReadOptions.
    ''' </summary>
    Private Sub LoadDefaultOptions(ByVal p_UseInternalDefaults As Boolean)

        Dim l_Store As PersistenceStore
        If (p_UseInternalDefaults) Then

            l_Store = New PersistenceStore(PersistenceStore.StorageLocation.InternalDefaults, "")

        Else

            l_Store = New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)

        End If

        ReadOptions(l_Store)

    End Sub

    ''' <summary>
    ''' Each value falls back to the literal given here when the store lacks the key. Fit method,
    ''' predefined fits, fixed parameters and custom bin boundaries are not stored and are reset on
    ''' every load, so defaults never carry them over. The distribution list goes through
    ''' EstimatedFitsDefinitionText, where {DEFAULT} expands to the recommended list.
    ''' </summary>
    Private Sub ReadOptions(ByVal p_Store As PersistenceStore)

        m_DataType = p_Store.ReadEnum("DataType", Nothing, FitDataType.ContinuousSamples)

        m_FilterType = p_Store.ReadEnum("FilterType", Nothing, FitFilterType.Off)
        m_FilterMinimum = p_Store.ReadValue("FilterMinimum", Nothing, Double.NegativeInfinity)
        m_FilterMaximum = p_Store.ReadValue("FilterMaximum", Nothing, Double.PositiveInfinity)
        m_FilterNumStdDeviations = p_Store.ReadValue("FilterNumStdDeviations", Nothing, 1.0)

        m_FitMethod = FitMethod.EstimatedParameters

        m_LowerLimitType = p_Store.ReadEnum("LowerLimitType", Nothing, FitLimitType.Unsure)
        m_LowerLimitValue = p_Store.ReadValue("LowerLimitValue", Nothing, 0.0)

        m_UpperLimitType = p_Store.ReadEnum("UpperLimitType", Nothing, FitLimitType.Unsure)
        m_UpperLimitValue = p_Store.ReadValue("UpperLimitValue", Nothing, 1.0)

        m_PredefinedFits.Clear()
        Me.EstimatedFitsDefinitionText = p_Store.ReadValue("DistributionsToFit", Nothing, "{DEFAULT}")

        m_FixedParametersEnabled = False
        For i As Integer = 0 To NUM_FIXED_PARAMETERS - 1
            m_FixedParameters(i) = Double.NaN
        Next i

        m_SuppressQuestionableFits = p_Store.ReadValue("SuppressQuestionableFits", Nothing, True)

        m_BootstrapEnabled = p_Store.ReadValue("BootstrapEnabled", Nothing, False)
        m_BootstrapNumResamples = p_Store.ReadValue("BootstrapNumResamples", Nothing, MAX_NUM_CHISQ_BINS)
        m_BootstrapConfidenceLevel = p_Store.ReadValue("BootstrapConfidenceLevel", Nothing, 0.95)

        m_ChiSqBinArrangement = p_Store.ReadEnum("ChiSqBinArrangement", Nothing, ChiSqBinArrangement.EqualProbabilities)
        m_ChiSqBinCount = p_Store.ReadValue("ChiSqBinCount", Nothing, AUTO_NUM_CHISQ_BINS)
        m_ChiSqBinAutomaticLimits = p_Store.ReadValue("ChiSqBinAutomaticLimits", Nothing, True)
        m_ChiSqBinMinimum = p_Store.ReadValue("ChiSqBinMinimum", Nothing, 0.0R)
        m_ChiSqBinMaximum = p_Store.ReadValue("ChiSqBinMaximum", Nothing, 1.0R)
        m_ChiSqBinExtendToMinusInfinity = p_Store.ReadValue("ChiSqBinExtendToMinusInfinity", Nothing, False)
        m_ChiSqBinExtendToPlusInfinity = p_Store.ReadValue("ChiSqBinExtendToPlusInfinity", Nothing, False)
        m_ChiSqBinCustomBoundaries = Nothing

        m_BatchFitReportStyle = p_Store.ReadEnum("BatchFitReportStyle", Nothing, BatchFitReportStyle.Standard)
        m_BatchFitReportIncludeDetailWorksheets = p_Store.ReadValue("BatchFitReportIncludeDetailWorksheets", Nothing, True)
        m_BatchFitReportIncludeCorrelations = p_Store.ReadValue("BatchFitReportIncludeCorrelations", Nothing, True)
        m_BatchFitReportInNewWorkbook = p_Store.ReadValue("BatchFitReportInNewWorkbook", Nothing, True)

        m_BestFitSelectorStatistic = p_Store.ReadEnum("BestFitSelectorStatistic", Nothing, DEFAULT_COMPARISON_STATISTIC)

    End Sub

    ''' <summary>
    ''' Counterpart of ReadOptions using the same key names; batch report keys are written only for
    ''' batch fits, so saving from a single fit leaves previously stored batch settings untouched.
    ''' </summary>
    Private Sub WriteOptions(ByVal p_Store As PersistenceStore)

        p_Store.WriteValue("DataType", Nothing, CInt(m_DataType))
        p_Store.WriteValue("FilterType", Nothing, CInt(m_FilterType))
        p_Store.WriteValue("FilterMinimum", Nothing, m_FilterMinimum)
        p_Store.WriteValue("FilterMaximum", Nothing, m_FilterMaximum)
        p_Store.WriteValue("FilterNumStdDeviations", Nothing, m_FilterNumStdDeviations)
        p_Store.WriteValue("LowerLimitType", Nothing, CInt(m_LowerLimitType))
        p_Store.WriteValue("LowerLimitValue", Nothing, m_LowerLimitValue)
        p_Store.WriteValue("UpperLimitType", Nothing, CInt(m_UpperLimitType))
        p_Store.WriteValue("UpperLimitValue", Nothing, m_UpperLimitValue)
        p_Store.WriteValue("DistributionsToFit", Nothing, Me.EstimatedFitsDefinitionText)
        p_Store.WriteValue("SuppressQuestionableFits", Nothing, m_SuppressQuestionableFits)
        p_Store.WriteValue("BootstrapEnabled", Nothing, m_BootstrapEnabled)
        p_Store.WriteValue("BootstrapNumResamples", Nothing, m_BootstrapNumResamples)
        p_Store.WriteValue("BootstrapConfidenceLevel", Nothing, m_BootstrapConfidenceLevel)
        p_Store.WriteValue("ChiSqBinArrangement", Nothing, CInt(m_ChiSqBinArrangement))
        p_Store.WriteValue("ChiSqBinCount", Nothing, m_ChiSqBinCount)
        p_Store.WriteValue("ChiSqBinAutomaticLimits", Nothing, m_ChiSqBinAutomaticLimits)
        p_Store.WriteValue("ChiSqBinMinimum", Nothing, m_ChiSqBinMinimum)
        p_Store.WriteValue("ChiSqBinMaximum", Nothing, m_ChiSqBinMaximum)
        p_Store.WriteValue("ChiSqBinExtendToMinusInfinity", Nothing, m_ChiSqBinExtendToMinusInfinity)
        p_Store.WriteValue("ChiSqBinExtendToPlusInfinity", Nothing, m_ChiSqBinExtendToPlusInfinity)

        If (m_BatchFit) Then
            p_Store.WriteValue("BatchFitReportStyle", Nothing, CInt(m_BatchFitReportStyle))
            p_Store.WriteValue("BatchFitReportIncludeDetailWorksheets", Nothing, m_BatchFitReportIncludeDetailWorksheets)
            p_Store.WriteValue("BatchFitReportIncludeCorrelations", Nothing, m_BatchFitReportIncludeCorrelations)
            p_Store.WriteValue("BatchFitReportInNewWorkbook", Nothing, m_BatchFitReportInNewWorkbook)
        End If

        p_Store.WriteValue("BestFitSelectorStatistic", Nothing, CInt(m_BestFitSelectorStatistic))

    End Sub

    ''' <summary>
    ''' Walks each distribution ID from 1 to DistributionType.Last and keeps the names FitLib
    ''' recommends, in enum order. Optional filters drop distributions not licensed for fitting
    ''' under the current pack license, and those the default indexer reports as incompatible with
    ''' the current data type, limits and date flag.
    ''' </summary>
    Friend Function GetRecommendedDistributionsToFit(ByVal p_IncludeOnlyItemsCompatibleWithCurrentSettings As Boolean, Optional ByVal p_ExcludeUnlicensedDistributions As Boolean = False) As List(Of String)

        Dim l_NameList As List(Of String) = New List(Of String)()

        For l_Dist As DistributionType = 1 To DistributionType.Last

            If ((Not p_ExcludeUnlicensedDistributions) OrElse PackFeatureUtil.DistributionIsLicensedForFitting(l_Dist, m_Context.PackFeatureIsLicensed(PackFeature.FitLib))) Then

                If (PDFFitIsRecommended(l_Dist)) Then

                    If (Not p_IncludeOnlyItemsCompatibleWithCurrentSettings OrElse Me(l_Dist)) Then

                        l_NameList.Add(PDFGetName(l_Dist))

                    End If

                End If

            End If

        Next l_Dist

        Return (l_NameList)

    End Function

    ''' <summary>
    ''' Builds FIT_ plus two hexadecimal numbers from Rnd, each in 0 to 1000000; for Rnd values 0.5
    ''' and 0.25 the result is FIT_7A120_3D090.
    ''' </summary>
    Private Function MakeNewGUID() As String

        Return "FIT_" & Hex(CInt(1000000 * Rnd())) & "_" & Hex(CInt(1000000 * Rnd()))

    End Function

#Region "PROPERTY ACCESSORS"

    ' If I subsequently decide to preferentially choose the Global-Level Default Fit List, then $DEFAULT$
    ' RISK DISTRIBUTION LIST will resolve to that. In the case of a fit distribution function, then it can
    ' only be saved as $DEFAULT$ at the time of creation.

    Private Property EstimatedFitsDefinitionText() As String
        Get
            '---- Used by textual serialization and by RiskFitDistribution.
            If ((m_EstimatedFits Is Nothing) Or (m_EstimatedFits.Count = 0)) Then
                ' An empty list is reported as the default marker.
                Return ("{DEFAULT}")
            End If
            ' Comparison with the recommended string is exact and order-sensitive, so the same
            ' names in another order are written out in full.
            Dim l_Text As String = String.Join(",", m_EstimatedFits)

            '---- If we find a match, it is always reported simply as $DEFAULT$.
            If (l_Text = RecommendedFitsDefaultsString) Then
                Return ("{DEFAULT}")
            Else
                Return (l_Text)
            End If

        End Get
        Set(ByVal value As String)
            '---- Used by textual deserialization and by RiskFitDistribution.
            If (String.IsNullOrEmpty(value) Or (StrComp("{DEFAULT}", value, CompareMethod.Text) = 0)) Then
                ' An empty value or {DEFAULT} in any letter case expands to the recommended list.
                ' The split keeps names exactly as given, without the trimming, validation and
                ' duplicate checks done by the EstimatedFits setter.
                value = RecommendedFitsDefaultsString
            End If

            '---- Split prepares the array, but does not single out the defined order items.
            m_EstimatedFits = New List(Of String)(Split(value, ","))

        End Set
    End Property

    ''' <summary>
    ''' A Static local in an instance member keeps one value per FitDefinition object, so the list
    ''' is built on first use by each object and then reused. It holds only licensed, recommended
    ''' distributions and ignores current settings, so the same string serves as the default marker
    ''' whatever the data type.
    ''' </summary>
    Private ReadOnly Property RecommendedFitsDefaultsString() As String
        Get
            '---- CHANGED IN BUG FIX
            '     R7.0SP1 BUG FIX Ambiguous function name error occurs when accessing fit distribution defaults.
            '          Enclosed in Namespace Galvator.Risk.Main

            '     This code is hit the first time a query is attempted on the defined names collection.
            '     I've experienced a crash in the atRiskSE.xll when attempting to gather names, so I think
            '     Excel can't handle it either. So I cache this object.

            Static g_RecommendedFitsDefaultsString As String = Nothing

            If (g_RecommendedFitsDefaultsString Is Nothing) Then
                Dim l_DistList As List(Of String) = GetRecommendedDistributionsToFit(False, True)
                g_RecommendedFitsDefaultsString = String.Join(",", l_DistList)
            End If
            Return g_RecommendedFitsDefaultsString

        End Get

    End Property

    Public ReadOnly Property Context() As RiskContext
        Get

            Return m_Context

        End Get

    End Property

    Public ReadOnly Property Creator() As FitCreator
        Get

            Return m_Creator

        End Get
    End Property


    Public ReadOnly Property GUID() As String
        Get

            Return m_GUID

        End Get
    End Property
    ''' <summary>
    ''' Combines the owning RiskWorkbook's unique ID with this fit's GUID; with no workbook, or one
    ''' the context does not know, NULL is used, so the temporary validator yields NULL_TEMP.
    ''' </summary>
    Public ReadOnly Property MetaGUID() As String
        Get

            Dim l_RiskWorkbookGUID As String
            l_RiskWorkbookGUID = "NULL"
            If (m_ExcelWorkbook IsNot Nothing) Then
                Dim l_RiskWorkbook As RiskWorkbook
                l_RiskWorkbook = m_Context(m_ExcelWorkbook)
                If (l_RiskWorkbook IsNot Nothing) Then
                    l_RiskWorkbookGUID = l_RiskWorkbook.UniqueID
                End If
            End If
            ' Assigning to the property name sets the value returned by the getter.
            MetaGUID = l_RiskWorkbookGUID + "_" + Me.GUID

        End Get
    End Property

    Public ReadOnly Property BatchFit() As Boolean
        Get

            Return m_BatchFit

        End Get
    End Property


#Region "DATA"

    Public ReadOnly Property DataSource() As FitDataSource
        Get

            Return m_DataSource

        End Get
    End Property


    Public ReadOnly Property ExcelWorkbook() As Excel.Workbook
        Get

            Return m_ExcelWorkbook

        End Get
    End Property

    ' R7.0SP2 Throughout the property Name, only one field is specified, and it's always specified through the altered private member
    Public Property Name() As String
        Get

            Return m_Name

        End Get
        Set(ByVal value As String)

            CheckIfReadOnly()

            m_Name = value

        End Set
    End Property

    ''' <summary>
    ''' For Excel-range fits the getter prefers the range behind the hidden defined name and caches
    ''' it, so cells Excel has relocated are picked up; the setter validates, clears the checksum on
    ''' a real change and refreshes the hidden name.
    ''' </summary>
    Public Property DataRange() As Excel.Range
        Get

            If (m_DataSource = FitDataSource.ExcelRange) Then
                Dim l_DefinedName As String = "_AtRisk_FitDataRange_" & Me.GUID
                If (XLWorkbook.DefinedNameExists(m_ExcelWorkbook, l_DefinedName, True)) Then
                    m_DataRange = XLWorkbook.DefinedNameGetRange(m_ExcelWorkbook, l_DefinedName)
                End If
            End If

            Return (m_DataRange)

        End Get
        Set(ByVal value As Excel.Range)

            CheckIfReadOnly()

            If (m_DataSource <> FitDataSource.ExcelRange) Then Throw New InvalidOperationException("DataRange cannot be set for this fit.")

            ' Nothing skips these checks and is stored as is.
            If (value IsNot Nothing) Then
                If (XLRange.IsLarge(value)) Then Throw New ArgumentException("DataRange is too large.")
                If (value.Areas.Count > 1) Then Throw New ArgumentException("DataRange may not be disjoint.")
                If (Not XLWorkbook.Equivalent(XLRange.ParentWorkbook(value), m_ExcelWorkbook)) Then Throw New ArgumentException("DataRange may not be changed to a different workbook.")
            End If

            ' Equivalent ranges keep the stored checksum, so reassigning the same cells does not
            ' clear it.
            If (Not XLRange.Equivalent(value, m_DataRange)) Then
                m_DataCRC = Nothing
                m_DataRange = value
            End If

            ' Called even when the range did not change, so a Standard fit has its hidden name
            ' after any assignment.
            UpdateHiddenRangeName()

        End Set
    End Property


    Public ReadOnly Property DataSnapshot() As Native.DataSnapshot
        Get

            Return m_DataSnapshot

        End Get
    End Property


    ' R7.0SP2 Fit Dialog: Toggle between ordered samples and counted samples.
    '   DataType property is modifed to return appropriate DataType
    Public Property DataType() As FitDataType
        Get
            Return m_DataType
        End Get
        Set(ByVal value As FitDataType)

            CheckIfReadOnly()

            m_DataType = value

            '--- If we're fitting discrete data, we can't use any date formatting
            If (m_DataType = FitDataType.DiscreteSamples) Or (m_DataType = FitDataType.CountedDiscreteSamples) Then m_ValuesAreDates = False

        End Set
    End Property

    ''' <summary>
    ''' True for plain or counted discrete samples; used by the compatibility check and to leave
    ''' limit arguments empty in the formula.
    ''' </summary>
    Friend ReadOnly Property DataTypeIsDiscrete() As Boolean
        Get
            Return ((m_DataType = FitDataType.DiscreteSamples) Or (m_DataType = FitDataType.CountedDiscreteSamples))
        End Get
    End Property

    Public Property ValuesAreDates() As Boolean
        Get

            Return m_ValuesAreDates

        End Get
        Set(ByVal value As Boolean)

            CheckIfReadOnly()

            If (value) Then
                ' Rejected with an exception here, whereas the DataType setter clears the flag
                ' itself when switching to a discrete type.
                If ((m_DataType = FitDataType.DiscreteSamples) Or (m_DataType = FitDataType.CountedDiscreteSamples)) Then Throw New InvalidOperationException("Discrete sample data can not be dates.")
            End If

            m_ValuesAreDates = value

        End Set
    End Property

#End Region

#Region "FILTER"

    Public Property FilterType() As FitFilterType
        Get

            Return m_FilterType

        End Get
        Set(ByVal value As FitFilterType)

            CheckIfReadOnly()

            m_FilterType = value

        End Set
    End Property

    Public Property FilterMinimum() As Double
        Get

            Return m_FilterMinimum

        End Get
        Set(ByVal value As Double)

            CheckIfReadOnly()

            m_FilterMinimum = value

        End Set
    End Property

    Public Property FilterMaximum() As Double
        Get

            Return m_FilterMaximum

        End Get
        Set(ByVal value As Double)

            CheckIfReadOnly()

            m_FilterMaximum = value

        End Set
    End Property

    Public Property FilterNumStdDeviations() As Double
        Get

            Return m_FilterNumStdDeviations

        End Get
        Set(ByVal value As Double)

            CheckIfReadOnly()

            ' Zero or negative widths throw; no upper bound is checked here.
            If (value <= 0.0) Then Throw New ArgumentOutOfRangeException("FilterNumStdDeviations")
            m_FilterNumStdDeviations = value


        End Set
    End Property

#End Region

#Region "FIT METHOD"


    Public Property FitMethod() As FitMethod
        Get

            Return m_FitMethod

        End Get
        Set(ByVal value As FitMethod)

            CheckIfReadOnly()

            m_FitMethod = value

        End Set
    End Property

    Public Property LowerLimitType() As FitLimitType
        Get

            Return m_LowerLimitType

        End Get
        Set(ByVal value As FitLimitType)

            CheckIfReadOnly()

            m_LowerLimitType = value

        End Set
    End Property
    Public Property LowerLimitValue() As Double
        Get

            Return m_LowerLimitValue

        End Get
        Set(ByVal value As Double)

            CheckIfReadOnly()

            m_LowerLimitValue = value

        End Set
    End Property

    Public Property UpperLimitType() As FitLimitType
        Get

            Return m_UpperLimitType

        End Get
        Set(ByVal value As FitLimitType)

            CheckIfReadOnly()

            m_UpperLimitType = value

        End Set
    End Property
    Public Property UpperLimitValue() As Double
        Get

            Return m_UpperLimitValue

        End Get
        Set(ByVal value As Double)

            CheckIfReadOnly()

            m_UpperLimitValue = value

        End Set
    End Property

    ''' <summary>
    ''' The getter returns clones in a new list; the setter checks count, case-insensitive name
    ''' uniqueness and each function before replacing the stored list, so a rejected value leaves
    ''' the previous list unchanged.
    ''' </summary>
    Public Property PredefinedFits() As IEnumerable(Of PredefinedFit)
        Get

            Dim l_List As List(Of PredefinedFit) = New List(Of PredefinedFit)
            For Each element As PredefinedFit In m_PredefinedFits
                l_List.Add(element.Clone)
            Next
            Return l_List

        End Get
        Set(ByVal value As IEnumerable(Of PredefinedFit))

            CheckIfReadOnly()

            ' Nothing clears the list instead of throwing.
            If (value Is Nothing) Then
                m_PredefinedFits = New List(Of PredefinedFit)
                Return
            End If

            If (value.Count > MAXIMUM_NUM_PREDEFINED_DISTRIBUTIONS) Then
                Throw (New ArgumentException("There is a maximum number of " & MAXIMUM_NUM_PREDEFINED_DISTRIBUTIONS & " fits."))
            End If
            ' Check that all names are unique - UCASE applied
            For ii As Integer = 0 To (value.Count - 1)
                For jj As Integer = (ii + 1) To (value.Count - 1)
                    If (StrComp(value.ElementAtOrDefault(ii).Name, value.ElementAtOrDefault(jj).Name, CompareMethod.Text) = 0) Then
                        Throw (New ArgumentException("Duplicate fit name."))
                    End If
                Next
            Next ii
            ' Check that each Dist fn is OK - RiskDistArgs with NaN gives "enough args" (2)
            For Each item As PredefinedFit In value
                ' Each function is loaded into a fresh native distribution; any failure, including
                ' an argument check result other than 0 or use of alternate parameters, becomes
                ' ArgumentException, and the handle is freed in the Finally.
                Dim l_Dist As IntPtr
                Try
                    l_Dist = DistNew()
                    DistSetRiskFunction(l_Dist, item.DistributionFunction, False)
                    If (DistCheckArgs(l_Dist, Double.NaN) <> 0) Then Throw New Exception
                    If (DistGetAltParamsMode(l_Dist) <> AlternateParameterMode.NotUsed) Then Throw New Exception
                Catch ex As Exception
                    Throw New ArgumentException("Invalid Distribution Function.")
                Finally
                    DistFree(l_Dist)
                End Try
            Next
            ' Copy this list into the private member object - making clones as we go
            m_PredefinedFits = New List(Of PredefinedFit)
            For Each item As PredefinedFit In value
                m_PredefinedFits.Add(item.Clone)
            Next

        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored list itself, not a copy. The setter works on a copy and
    ''' assigns it only after every check passes.
    ''' </summary>
    Public Property EstimatedFits() As IEnumerable(Of String)
        Get

            Return m_EstimatedFits

        End Get
        Set(ByVal value As IEnumerable(Of String))

            CheckIfReadOnly()

            ' A Nothing value makes the List constructor throw ArgumentNullException.
            Dim value_copy As List(Of String) = New List(Of String)(value)

            For i As Integer = 0 To value_copy.Count - 1
                value_copy(i) = value_copy(i).Trim()
                If (String.IsNullOrEmpty(value_copy(i))) Then
                    Throw New ArgumentException("Missing EstimatedFit")
                End If
                ' Is it a recognised name or abbreviation?
                Dim l_ID As DistributionType = FitLib.PDFGetID(value_copy(i))
                ' An ID of 0 is treated as an unrecognised name or abbreviation.
                If (l_ID = 0) Then
                    Throw New ArgumentException("Invalid EstimatedFit")
                End If
                ' Replace abbreviations with full name
                value_copy(i) = PDFGetName(l_ID)
            Next

            ' Duplicates are checked after conversion to full names, so an abbreviation and the
            ' full name of the same distribution count as a duplicate.
            For ii As Integer = 0 To (value_copy.Count - 1)
                For jj As Integer = (ii + 1) To (value_copy.Count - 1)
                    If (StrComp(Trim(value_copy(ii)), Trim(value_copy(jj)), CompareMethod.Text) = 0) Then
                        Throw (New ArgumentException("Duplicate EstimatedFit."))
                    End If
                Next
            Next ii
            m_EstimatedFits = value_copy

        End Set
    End Property

    ''' <summary>
    ''' Filters m_EstimatedFits through the default indexer, keeping order, so only names valid for
    ''' the current data type, limits and date flag remain.
    ''' </summary>
    Public ReadOnly Property EstimatedFitsCompatible() As IEnumerable(Of String)
        Get

            Dim l_List As List(Of String) = New List(Of String)

            For Each l_Dist As String In m_EstimatedFits

                Dim l_DistID As DistributionType = FitLib.PDFGetID(l_Dist)
                If (Me(l_DistID)) Then
                    l_List.Add(l_Dist)
                End If

            Next

            Return l_List

        End Get
    End Property


#Region "FIXED PARAMETERS"

    Public Property FixedParametersEnabled() As Boolean
        Get

            Return m_FixedParametersEnabled

        End Get
        Set(ByVal value As Boolean)

            CheckIfReadOnly()

            m_FixedParametersEnabled = value

        End Set
    End Property

    ''' <summary>
    ''' The getter exposes the stored array itself; the setter replaces it with a new array built
    ''' from the sequence.
    ''' </summary>
    Public Property FixedParameters() As IEnumerable(Of Double)
        Get

            Return m_FixedParameters

        End Get
        Set(ByVal value As IEnumerable(Of Double))

            CheckIfReadOnly()

            m_FixedParameters = value.ToArray()

        End Set
    End Property

    ''' <summary>
    ''' Indexed by the FixedFitParameter enum; NaN means the parameter is free.
    ''' </summary>
    Public Function GetFixedParameter(ByVal p_WhichParmeter As FixedFitParameter) As Double
        Return m_FixedParameters(CInt(p_WhichParmeter))
    End Function

    Public Sub SetFixedParameter(ByVal p_WhichParmeter As FixedFitParameter, ByVal p_Value As Double)
        m_FixedParameters(CInt(p_WhichParmeter)) = p_Value
    End Sub

    ''' <summary>
    ''' Builds the ten-slot array passed to FitDistribution2: every slot starts at 1.01E+300, and
    ''' only parameters that are fixed and belong to the given distribution overwrite their
    ''' positions. Returns Nothing when fixing is disabled or no slot changed. For example, Normal
    ''' with mean 5 and standard deviation NaN gives slot 0 = 5 with the rest at the fill value,
    ''' while Weibull with a NaN shape returns Nothing.
    ''' </summary>
    Private Function FixedParameters_GetFixParameterArray(ByVal p_DistID As DistributionType) As Double()

        If (Not m_FixedParametersEnabled) Then
            Return (Nothing)
        End If

        Dim l_Array(9) As Double
        For i As Integer = 0 To 9
            l_Array(i) = 1.01E+300
        Next i

        Select Case p_DistID
            Case DistributionType.Binomial
                If (Not Double.IsNaN(m_FixedParameters(CInt(FixedFitParameter.BinomialN)))) Then l_Array(0) = m_FixedParameters(CInt(FixedFitParameter.BinomialN))
                If (Not Double.IsNaN(m_FixedParameters(CInt(FixedFitParameter.BinomialP)))) Then l_Array(1) = m_FixedParameters(CInt(FixedFitParameter.BinomialP))
            Case DistributionType.Hypergeo
                If (Not Double.IsNaN(m_FixedParameters(CInt(FixedFitParameter.HypergeoN)))) Then l_Array(0) = m_FixedParameters(CInt(FixedFitParameter.HypergeoN))
            Case DistributionType.NegBin
                If (Not Double.IsNaN(m_FixedParameters(CInt(FixedFitParameter.NegBinS)))) Then l_Array(0) = m_FixedParameters(CInt(FixedFitParameter.NegBinS))
            Case DistributionType.Gamma
                If (Not Double.IsNaN(m_FixedParameters(CInt(FixedFitParameter.GammaShape)))) Then l_Array(0) = m_FixedParameters(CInt(FixedFitParameter.GammaShape))
            Case DistributionType.Normal
                If (Not Double.IsNaN(m_FixedParameters(CInt(FixedFitParameter.NormalMean)))) Then l_Array(0) = m_FixedParameters(CInt(FixedFitParameter.NormalMean))
                If (Not Double.IsNaN(m_FixedParameters(CInt(FixedFitParameter.NormalStdDev)))) Then l_Array(1) = m_FixedParameters(CInt(FixedFitParameter.NormalStdDev))
            Case DistributionType.Weibull
                If (Not Double.IsNaN(m_FixedParameters(CInt(FixedFitParameter.WeibullShape)))) Then l_Array(0) = m_FixedParameters(CInt(FixedFitParameter.WeibullShape))
        End Select

        For i As Integer = 0 To l_Array.Count - 1
            If (l_Array(i) <> 1.01E+300) Then
                Return (l_Array)
            End If
        Next

        Return (Nothing)

    End Function

#End Region

#Region "FIT CONTROL"

    Public Property SuppressQuestionableFits() As Boolean
        Get

            Return m_SuppressQuestionableFits

        End Get
        Set(ByVal value As Boolean)

            CheckIfReadOnly()

            m_SuppressQuestionableFits = value

        End Set
    End Property

#Region "BOOTSTRAP"

    Public Property BootstrapEnabled() As Boolean
        Get

            Return m_BootstrapEnabled

        End Get
        Set(ByVal value As Boolean)

            CheckIfReadOnly()

            m_BootstrapEnabled = value

        End Set
    End Property

    Public Property BootstrapNumResamples() As Integer
        Get

            Return m_BootstrapNumResamples

        End Get
        Set(ByVal value As Integer)

            CheckIfReadOnly()

            ' Bounds are inclusive: 10 and 10000 are accepted, 9 throws.
            If (value < BOOTSTRAP_MIN_NUM_RESAMPLES) Or (value > BOOTSTRAP_MAX_NUM_RESAMPLES) Then Throw New ArgumentOutOfRangeException("BootstrapNumResamples")
            m_BootstrapNumResamples = value

        End Set
    End Property

    Public Property BootstrapConfidenceLevel() As Double
        Get

            Return m_BootstrapConfidenceLevel

        End Get
        Set(ByVal value As Double)

            CheckIfReadOnly()

            ' Both ends are excluded: 0.95 is accepted, while 0 and 1 throw.
            If (value <= 0.0) Or (value >= 1.0) Then Throw New ArgumentOutOfRangeException("BootstrapConfidenceLevel")
            m_BootstrapConfidenceLevel = value

        End Set
    End Property

#End Region

#Region "CHI SQ BIN"
    Public Property ChiSqBinArrangement() As ChiSqBinArrangement
        Get

            Return m_ChiSqBinArrangement

        End Get
        Set(ByVal value As ChiSqBinArrangement)

            CheckIfReadOnly()

            m_ChiSqBinArrangement = value

        End Set
    End Property

    Public Property ChiSqBinCount() As Integer
        Get

            ' For custom bins the count is derived from the boundaries: 5 boundaries give 4 bins,
            ' and no boundaries give 0.
            If (m_ChiSqBinArrangement = ChiSqBinArrangement.CustomBins) Then
                Return (If(m_ChiSqBinCustomBoundaries Is Nothing, 0, m_ChiSqBinCustomBoundaries.Count - 1))
            Else
                Return (m_ChiSqBinCount)
            End If

        End Get
        Set(ByVal value As Integer)

            CheckIfReadOnly()
            ' Custom arrangements change their bin count only through ChiSqCustomBoundaries.
            If (m_ChiSqBinArrangement = ChiSqBinArrangement.CustomBins) Then Throw (New InvalidOperationException("ChiSqBinCount can not be changed directly for a custom bin arrangement."))
            ' -1 for automatic passes; any other value must lie in 2 to 1000, so 1 or 1001 throws.
            If (value <> AUTO_NUM_CHISQ_BINS) Then
                If (value < MIN_NUM_CHISQ_BINS) OrElse (value > MAX_NUM_CHISQ_BINS) Then Throw New ArgumentOutOfRangeException("ChiSqBinCount")
            End If
            m_ChiSqBinCount = value

        End Set

    End Property


    Public Property ChiSqBinAutomaticLimits() As Boolean
        Get

            Return m_ChiSqBinAutomaticLimits

        End Get
        Set(ByVal value As Boolean)

            CheckIfReadOnly()

            m_ChiSqBinAutomaticLimits = value

        End Set
    End Property

    Public Property ChiSqBinMinimum() As Double
        Get

            Return m_ChiSqBinMinimum

        End Get
        Set(ByVal value As Double)

            CheckIfReadOnly()

            m_ChiSqBinMinimum = value

        End Set
    End Property

    Public Property ChiSqBinMaximum() As Double
        Get

            Return m_ChiSqBinMaximum

        End Get
        Set(ByVal value As Double)

            CheckIfReadOnly()

            m_ChiSqBinMaximum = value

        End Set
    End Property

    Public Property ChiSqBinExtendToMinusInfinity() As Boolean
        Get

            Return m_ChiSqBinExtendToMinusInfinity

        End Get
        Set(ByVal value As Boolean)

            CheckIfReadOnly()

            m_ChiSqBinExtendToMinusInfinity = value

        End Set
    End Property

    Public Property ChiSqBinExtendToPlusInfinity() As Boolean
        Get

            Return m_ChiSqBinExtendToPlusInfinity

        End Get
        Set(ByVal value As Boolean)

            CheckIfReadOnly()

            m_ChiSqBinExtendToPlusInfinity = value

        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored array; the setter copies the sequence into a new array, and
    ''' Nothing removes the custom boundaries.
    ''' </summary>
    Public Property ChiSqCustomBoundaries() As IEnumerable(Of Double)
        Get

            Return m_ChiSqBinCustomBoundaries

        End Get
        Set(ByVal value As IEnumerable(Of Double))

            CheckIfReadOnly()

            If (value Is Nothing) Then
                m_ChiSqBinCustomBoundaries = Nothing
            Else
                m_ChiSqBinCustomBoundaries = value.ToArray()
            End If

        End Set
    End Property
#End Region


    Public Property BestFitSelectorStatistic As FitStatistic
        Get
            Return m_BestFitSelectorStatistic
        End Get
        Set(ByVal value As FitStatistic)
            CheckIfReadOnly()
            m_BestFitSelectorStatistic = value
        End Set
    End Property

#End Region

#Region "BATCH FIT"

    Public Property BatchFitReportStyle() As BatchFitReportStyle
        Get

            Return m_BatchFitReportStyle

        End Get
        Set(ByVal value As BatchFitReportStyle)

            CheckIfReadOnly()

            m_BatchFitReportStyle = value

        End Set
    End Property


    Public Property BatchFitReportIncludeDetailWorksheets() As Boolean
        Get

            Return m_BatchFitReportIncludeDetailWorksheets

        End Get
        Set(ByVal value As Boolean)

            CheckIfReadOnly()

            m_BatchFitReportIncludeDetailWorksheets = value

        End Set
    End Property

    Public Property BatchFitReportIncludeCorrelations() As Boolean
        Get

            Return m_BatchFitReportIncludeCorrelations

        End Get
        Set(ByVal value As Boolean)

            CheckIfReadOnly()

            m_BatchFitReportIncludeCorrelations = value

        End Set
    End Property

    ''' <summary>
    ''' Correlations are written only when requested and the data range has more than one column.
    ''' </summary>
    Friend ReadOnly Property BatchFitReportREALLYIncludesCorrelations() As Boolean
        Get

            Return (m_BatchFitReportIncludeCorrelations AndAlso (m_DataRange.Columns.Count > 1))

        End Get
    End Property

    Public Property BatchFitReportInNewWorkbook() As Boolean
        Get

            Return m_BatchFitReportInNewWorkbook

        End Get
        Set(ByVal value As Boolean)

            CheckIfReadOnly()

            m_BatchFitReportInNewWorkbook = value

        End Set
    End Property

#End Region

#Region "DISPLAY SETTINGS" 'AS SERIALIZED DATA

    Public Property ComparisonGraphSerialization() As String
        Get
            Return m_ComparisonGraphSerialization
        End Get
        Set(ByVal value As String)
            CheckIfReadOnly()
            m_ComparisonGraphSerialization = value
        End Set
    End Property

    Public Property PPGraphSerialization() As String
        Get
            Return m_PPGraphSerialization
        End Get
        Set(ByVal value As String)
            CheckIfReadOnly()
            m_PPGraphSerialization = value
        End Set
    End Property

    Public Property QQGraphSerialization() As String
        Get
            Return m_QQGraphSerialization
        End Get
        Set(ByVal value As String)
            CheckIfReadOnly()
            m_QQGraphSerialization = value
        End Set
    End Property

    Public Property BootstrapParamGraphSerialization() As String
        Get
            Return m_BootstrapParamGraphSerialization
        End Get
        Set(ByVal value As String)
            CheckIfReadOnly()
            m_BootstrapParamGraphSerialization = value
        End Set
    End Property

    Public Property BootstrapGOFGraphSerialization() As String
        Get
            Return m_BootstrapGOFGraphSerialization
        End Get
        Set(ByVal value As String)
            CheckIfReadOnly()
            m_BootstrapGOFGraphSerialization = value
        End Set
    End Property


#End Region


#End Region


#End Region

#Region "PERFORM FIT"

    ''' <summary>
    ''' Builds the fit input for the current data source from the current settings; artist data gets
    ''' no chi-square bin options, and any other source throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Function CreateFitInput() As FitInput

        Select Case m_DataSource

            Case FitDataSource.ExcelRange
                Return New FitInput(m_Context, _
                                    m_Name, _
                                    m_DataRange, _
                                    m_DataType, _
                                    m_ValuesAreDates, _
                                    m_FilterType, _
                                    m_FilterMinimum, _
                                    m_FilterMaximum, _
                                    m_FilterNumStdDeviations, _
                                    m_FitMethod, _
                                    m_LowerLimitType, _
                                    m_LowerLimitValue, _
                                    m_UpperLimitType, _
                                    m_UpperLimitValue, _
                                    m_ChiSqBinArrangement, _
                                    m_ChiSqBinCount, _
                                    m_ChiSqBinAutomaticLimits, _
                                    m_ChiSqBinMinimum, _
                                    m_ChiSqBinMaximum, _
                                    m_ChiSqBinExtendToMinusInfinity, _
                                    m_ChiSqBinExtendToPlusInfinity, _
                                    m_ChiSqBinCustomBoundaries)
            Case FitDataSource.DataSnapshot
                Return New FitInput(m_Context, _
                                    m_Name, _
                                    m_DataSnapshot, _
                                    m_DataType, _
                                    m_FilterType, _
                                    m_FilterMinimum, _
                                    m_FilterMaximum, _
                                    m_FilterNumStdDeviations, _
                                    m_FitMethod, _
                                    m_LowerLimitType, _
                                    m_LowerLimitValue, _
                                    m_UpperLimitType, _
                                    m_UpperLimitValue, _
                                    m_ChiSqBinArrangement, _
                                    m_ChiSqBinCount, _
                                    m_ChiSqBinAutomaticLimits, _
                                    m_ChiSqBinMinimum, _
                                    m_ChiSqBinMaximum, _
                                    m_ChiSqBinExtendToMinusInfinity, _
                                    m_ChiSqBinExtendToPlusInfinity, _
                                    m_ChiSqBinCustomBoundaries)
            Case FitDataSource.ArtistWindowData
                Return New FitInput(m_Context, _
                                    m_Name, _
                                    m_ArtistData, _
                                    m_DataType, _
                                    m_ValuesAreDates, _
                                    m_FilterType, _
                                    m_FilterMinimum, _
                                    m_FilterMaximum, _
                                    m_FilterNumStdDeviations, _
                                    m_FitMethod, _
                                    m_LowerLimitType, _
                                    m_LowerLimitValue, _
                                    m_UpperLimitType, _
                                    m_UpperLimitValue)

            Case Else
                Throw New ArgumentOutOfRangeException("DataSource")

        End Select


    End Function

    ''' <summary>
    ''' Single-fit entry point that builds a fresh FitInput and does not run as a linked-fit update.
    ''' </summary>
    Public Function PerformFit() As FitResultCollection

        Return PerformFit(False, Nothing, Nothing)

    End Function

    ''' <summary>
    ''' Runs one fit, using the caller's FitInput when given. A progress window is shown only when
    ''' the context displays alerts, and it is closed in the Finally even if fitting is cancelled or
    ''' throws.
    ''' </summary>
    Public Function PerformFit(ByVal p_ForLinkedFitUpdate As Boolean, ByVal p_FitInput As FitInput, ByVal p_PreExistingProgressWindow As ISimpleProgressWindow) As FitResultCollection

        ' Batch objects must use PerformBatchFit, which fits each column group separately.
        If (m_BatchFit) Then Throw New InvalidOperationException("PerformFit is not an appropriate method for batch fitting.")

        Dim l_FitProgress As ISimpleProgressWindow = If((m_Context.DisplayAlerts), m_Context.ShowSimpleProgressWindow(m_StringServer.ResourceString("ProgressText_InitializingFit"), Nothing, Nothing, Nothing, True), Nothing)
        Dim l_Results As FitResultCollection
        Try

            If (p_FitInput Is Nothing) Then p_FitInput = CreateFitInput()
            l_Results = DoFits(p_FitInput, p_ForLinkedFitUpdate, l_FitProgress)

        Finally

            If (l_FitProgress IsNot Nothing) Then
                l_FitProgress.Close()
                l_FitProgress = Nothing
            End If

        End Try

        PerformFit = l_Results

    End Function


    ''' <summary>
    ''' Fits each column group of the data range and writes one report: checks live-report
    ''' restrictions, picks a statistic valid for the data type, slices the range, then for each
    ''' slice either fits now (Standard) or writes a live entry (Live), adds correlations when
    ''' applicable and finishes the report. Excel's interface state and the progress window are
    ''' restored or closed in the Finally.
    ''' </summary>
    Public Sub PerformBatchFit()

        If (Not m_BatchFit) Then Throw New InvalidOperationException("FitDefinition object is not configured for batch fitting.")

        '---- If batch fit reports are LIVE, then the fits are calculated at towards the end of the process.
        '     Thus some of the results need to be strictly controlled. These conditions should have been tested
        '     much earlier during dialog processing, thus the following copy operation is <i>defensive</i> --- in
        '     case something slipped by earlier.
        If (m_BatchFitReportStyle = BatchFitReportStyle.Live) Then
            '     Also, I have to explicitly test for live report and predefined distributions as early testing
            '     does not clearly exclude this configuration from the "live friendly" test.
            If (m_FitMethod = FitMethod.PredefinedDistributions) Then
                Throw (New InvalidOperationException("Live batch fit reports cannot be generated for predefined distributions."))
            End If
            ' -1 here is AUTO_NUM_CHISQ_BINS.
            If ((m_ChiSqBinArrangement <> ChiSqBinArrangement.EqualProbabilities) Or (m_ChiSqBinCount <> -1)) Then
                Throw (New InvalidOperationException("Live batch fit reports required automatic number of equal probable chi-sq bins."))
            End If
            If (m_FilterType <> FitFilterType.Off) Then
                Throw (New InvalidOperationException("Live batch fit reports do not support data filtering."))
            End If
            If (m_BootstrapEnabled) Then
                Throw (New InvalidOperationException("Live batch fit reports do not support bootstrapping."))
            End If
        End If

        '---- If the selected statistic does not apply to the data type, the default statistic for the data type is used.
        If Not FitTestStatistic.FitStatisticIsRelevant(m_DataType, m_BestFitSelectorStatistic) Then m_BestFitSelectorStatistic = FitTestStatistic.DefaultFitStatistic(m_DataType)

        ' Each sub-range is one fit; for example 6 columns of density points give 3 sub-ranges of
        ' 2 columns.
        Dim l_SubRanges As IEnumerable(Of Excel.Range) = BatchFit_GetDataSubRanges(m_DataRange, m_DataType)
        ' An empty result stops before the report or the Excel interface state is touched.
        If (l_SubRanges Is Nothing OrElse l_SubRanges.Count = 0) Then Throw (New InvalidOperationException("No ranges to fit."))

        Dim l_SimpleFitProgress As ISimpleProgressWindow = Nothing
        Dim l_ExcelState As InterfaceState = Nothing
        Dim l_ReportMaker As BatchFitReportMaker = Nothing
        Try

            l_ReportMaker = New BatchFitReportMaker(Me, l_SubRanges.Count)
            l_SimpleFitProgress = If((m_Context.DisplayAlerts), m_Context.ShowSimpleProgressWindow(m_StringServer.ResourceString("ProgressText_InitializingFit"), Nothing, Nothing, Nothing, True), Nothing)

            Dim l_DoLiveReport As Boolean = (m_BatchFitReportStyle = BatchFitReportStyle.Live)

            ' The interface state is changed for the whole report, with one flag depending on
            ' whether it is live, and Restore in the Finally reverses it.
            l_ExcelState = XLApplication.SetInterfaceState(m_Context.ExcelApplication, "", True, True, True, True, Not l_DoLiveReport, False)

            ' The summary sheet is prepared before any per-fit entry is written.
            l_ReportMaker.SetupSummarySheet()

            Dim l_FitNum As Integer = 0
            For Each l_SubRange As Excel.Range In l_SubRanges

                l_FitNum += 1

                Dim l_FitName As String = BatchFit_DefaultName(l_SubRange, l_FitNum)

                If (m_BatchFitReportStyle = BatchFitReportStyle.Standard) Then
                    Dim l_Results As FitResultCollection = Nothing
                    Try
                        Dim l_FitInput As FitInput = New FitInput(m_Context, l_FitName, l_SubRange, m_DataType, m_ValuesAreDates, m_FilterType, m_FilterMinimum, m_FilterMaximum, m_FilterNumStdDeviations, m_FitMethod, m_LowerLimitType, m_LowerLimitValue, m_UpperLimitType, m_UpperLimitValue, m_ChiSqBinArrangement, m_ChiSqBinCount, m_ChiSqBinAutomaticLimits, m_ChiSqBinMinimum, m_ChiSqBinMaximum, m_ChiSqBinExtendToMinusInfinity, m_ChiSqBinExtendToPlusInfinity, m_ChiSqBinCustomBoundaries)
                        ' Results stay Nothing if building the input or fitting throws.
                        l_Results = If(l_FitInput Is Nothing, Nothing, DoFits(l_FitInput, False, l_SimpleFitProgress))
                    Catch ex As OperationCanceledException
                        Throw
                    Catch ex As Exception
                        ' Nothing to do
                    End Try
                    If (l_SimpleFitProgress IsNot Nothing) Then l_SimpleFitProgress.ProgressText = m_StringServer.ResourceString("ProgressText_UpdatingFitReport", l_FitName)
                    l_ReportMaker.WriteInformationForOneFit_StandardReport(l_FitName, l_SubRange, l_FitNum, l_Results)
                Else
                    If (l_SimpleFitProgress IsNot Nothing) Then l_SimpleFitProgress.ProgressText = m_StringServer.ResourceString("ProgressText_UpdatingFitReport", l_FitName)
                    ' Live reports write the per-fit entry without fitting here.
                    l_ReportMaker.WriteInformationForOneFit_LiveReport(l_FitName, l_SubRange, l_FitNum)
                End If

            Next

            If (BatchFitReportREALLYIncludesCorrelations) Then
                Dim l_CorrelationMatrix(,) As Object = BatchFit_DetermineCorrelationMatrixCoefficients(l_SubRanges)
                l_ReportMaker.WriteCorrelationCoefficents(l_CorrelationMatrix)
            End If
            ' Runs only after every per-fit entry and the correlations are written.
            l_ReportMaker.FinishReport()

        Finally

            ' Restored before the progress window closes; both steps run even when a fit is
            ' cancelled.
            If (l_ExcelState IsNot Nothing) Then
                l_ExcelState.Restore(m_Context.ExcelApplication, False)
                l_ExcelState = Nothing
            End If

            If (l_SimpleFitProgress IsNot Nothing) Then
                l_SimpleFitProgress.Close()
                l_SimpleFitProgress = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Splits the source range into adjacent column groups, one column wide for sample data or two
    ''' columns for point and counted data. The group count is Columns.Count divided by the width,
    ''' capped at 256, and the Double loop drops a fractional remainder. For example, 5 columns of
    ''' cumulative points give 2.5, so groups start at columns 1 and 3 and column 5 is not fitted.
    ''' </summary>
    Private Function BatchFit_GetDataSubRanges(ByVal p_SourceRange As Excel.Range, ByVal p_DataType As FitDataType) As IEnumerable(Of Excel.Range)

        Dim l_DataItemsPerFit As Integer
        Select Case p_DataType
            Case FitDataType.ContinuousSamples, FitDataType.DiscreteSamples
                l_DataItemsPerFit = 1
            Case FitDataType.UnnormalizedDensityPoints, FitDataType.NormalizedDensityPoints, FitDataType.CumulativePoints, FitDataType.CountedDiscreteSamples
                l_DataItemsPerFit = 2
            Case Else
                Throw (New ArgumentOutOfRangeException("DataType"))
        End Select
        Dim l_MaxFits As Double = p_SourceRange.Columns.Count / CDbl(l_DataItemsPerFit)
        If (l_MaxFits > MAXIMUM_NUM_BATCH_FIT_SUBRANGES) Then l_MaxFits = MAXIMUM_NUM_BATCH_FIT_SUBRANGES

        Dim l_SubRanges As List(Of Excel.Range) = New List(Of Excel.Range)
        For i As Double = 1 To l_MaxFits
            ' Group i starts at column 1 + width * (i - 1); with width 2, group 2 starts at column
            ' 3.
            Dim l_OneFitRange As Excel.Range = XLRange.Resize(p_SourceRange.Columns(1 + l_DataItemsPerFit * (i - 1)), Integer.MinValue, l_DataItemsPerFit)
            l_SubRanges.Add(l_OneFitRange)
        Next i

        Return (l_SubRanges)

    End Function

    ''' <summary>
    ''' Chooses a report name for one sub-range: the first cell's text if usable, else the cell
    ''' above it, else the localized default numbered by p_FitIndex. Text is usable when it is not
    ''' blank, numeric or a date; for example a first cell holding 12.5 is skipped and a header Cost
    ''' above it is used.
    ''' </summary>
    Private Function BatchFit_DefaultName(ByVal p_SourceRange As Excel.Range, ByVal p_FitIndex As Integer) As String

        Dim l_DefaultFitName As String = m_StringServer.ResourceString("Name_DefaultBatchFitVariable", CStr(p_FitIndex))

        Dim l_IsLegal As Func(Of String, Boolean) = Function(p_Text)
                                                        '****
                                                        '     Returns false iff p_Text is not to be used to define the fit name.
                                                        '     First we strip away leading tabs and trailing trim characters.
                                                        '****
                                                        p_Text = p_Text.Trim()
                                                        If (String.IsNullOrWhiteSpace(p_Text)) Then
                                                            '--- We fail to give our plug-in a name if it looks like it might be a numeric value or a date
                                                            Return (False)
                                                        ElseIf (IsNumeric(p_Text)) Then
                                                            Return (False)
                                                        ElseIf (IsDate(p_Text)) Then
                                                            Return (False)
                                                        Else
                                                            Return (True)
                                                        End If
                                                    End Function

        ' Line breaks become spaces and text longer than 100 characters is cut to 100.
        Dim l_Clean As Func(Of String, String) = Function(p_Text)
                                                     '****
                                                     '     Removes line breaks, and truncates to 100 chars.
                                                     '****
                                                     p_Text = Replace(p_Text, vbCrLf, " ")
                                                     p_Text = Replace(p_Text, vbCr, " ")
                                                     p_Text = Replace(p_Text, vbLf, " ")
                                                     If (p_Text.Length > 100) Then p_Text = p_Text.Substring(0, 100)
                                                     Return (p_Text)
                                                 End Function

        Dim l_TestRange As Excel.Range = XLRange.Cell(p_SourceRange, 1)
        Dim l_TestText As String
        Dim l_NewFitName As String
        Try
            l_TestText = CStr(l_TestRange.Value)
            If (l_IsLegal(l_TestText)) Then
                l_NewFitName = l_Clean(l_TestText)
                Return (l_NewFitName)
            End If
        Catch ex As Exception
            ' Nothing to do
        End Try

        ' Offset(-1) fails on the first worksheet row; that exception is ignored and the default
        ' name is returned.
        Try
            l_TestText = CStr(l_TestRange.Offset(-1).Value)
            If (l_IsLegal(l_TestText)) Then
                l_NewFitName = l_Clean(l_TestText)
                Return (l_NewFitName)
            End If
        Catch ex As Exception
            ' Nothing to do
        End Try

        Return (l_DefaultFitName)

    End Function

    ''' <summary>
    ''' Builds an n-by-n matrix for n sub-ranges: 1.0 on the diagonal, Nothing above it, and each
    ''' pair's entry below it at (j, i). Standard reports hold values from Excel evaluating
    ''' RiskDataCorrel, with NaN when evaluation throws; live reports hold the formula text itself.
    ''' </summary>
    Private Function BatchFit_DetermineCorrelationMatrixCoefficients(ByVal p_FitRanges As IEnumerable(Of Excel.Range)) As Object(,)

        Dim l_CorrelationMatrix(p_FitRanges.Count - 1, p_FitRanges.Count - 1) As Object

        For i As Integer = 0 To p_FitRanges.Count - 1

            l_CorrelationMatrix(i, i) = 1.0

            For j As Integer = (i + 1) To p_FitRanges.Count - 1

                Dim l_NewValue As Object = Nothing
                Dim l_NewFormula As String = "=RiskDataCorrel(" + p_FitRanges(i).Address(External:=True) + "," + p_FitRanges(j).Address(External:=True) + ", 2)"
                Select Case m_BatchFitReportStyle
                    Case BatchFitReportStyle.Standard
                        Try
                            l_NewValue = m_Context.ExcelApplication.Evaluate(l_NewFormula)
                        Catch ex As Exception
                            l_NewValue = Double.NaN
                        End Try
                    Case BatchFitReportStyle.Live
                        l_NewValue = l_NewFormula
                    Case Else
                        Throw (New ArgumentOutOfRangeException("BatchFitReportStyle"))
                End Select

                l_CorrelationMatrix(i, j) = Nothing
                l_CorrelationMatrix(j, i) = l_NewValue

            Next

        Next

        Return (l_CorrelationMatrix)

    End Function

#End Region

#Region "DO FITS"

    ''' <summary>
    ''' Dispatches on the fit method and, when a progress window exists, marks it complete at 100
    ''' percent after fitting.
    ''' </summary>
    Private Function DoFits(ByVal p_FitInput As FitInput, ByVal p_UpdatingLinkedFit As Boolean, Optional ByVal p_ProgressWindow As ISimpleProgressWindow = Nothing) As FitResultCollection

        Dim l_FitResults As FitResultCollection

        Select Case m_FitMethod

            Case FitMethod.EstimatedParameters
                l_FitResults = DoFits_EstimatedParameters(p_FitInput, p_UpdatingLinkedFit, p_ProgressWindow)
            Case FitMethod.PredefinedDistributions
                l_FitResults = DoFits_PredefinedDistributions(p_FitInput, p_ProgressWindow)
            Case Else
                Throw New ArgumentOutOfRangeException("FitMethod")

        End Select

        If (p_ProgressWindow IsNot Nothing) Then
            p_ProgressWindow.PercentDone = 100
            p_ProgressWindow.ProgressText = m_StringServer.ResourceString("ProgressText_FittingCompleted")
        End If

        Return (l_FitResults)

    End Function

    ''' <summary>
    ''' Fits each compatible name in m_EstimatedFits through FitDistribution2, skipping incompatible
    ''' names without error and throwing when none remain. A result is kept whenever the native call
    ''' returns a result pointer, whatever its return code, and bootstrapping then runs on that
    ''' result.
    ''' </summary>
    Private Function DoFits_EstimatedParameters(ByVal p_FitInput As FitInput, ByVal p_UpdatingLinkedFit As Boolean, Optional ByVal p_ProgressWindow As ISimpleProgressWindow = Nothing) As FitResultCollection

        Dim l_FitResults As FitResultCollection = New FitResultCollection(m_Context, p_FitInput, p_UpdatingLinkedFit, Me)

        Dim l_DistList As List(Of DistributionType) = New List(Of DistributionType)
        For Each l_DistName As String In m_EstimatedFits

            Dim l_DistType As DistributionType = FitLib.PDFGetID(l_DistName)

            If (Me(l_DistType)) Then

                l_DistList.Add(l_DistType)

            End If

        Next

        If (l_DistList.Count = 0) Then Throw New InvalidOperationException("There are no distribution to fit.")

        If (p_ProgressWindow IsNot Nothing) Then
            ' The progress total counts one step per fit plus one per resample when bootstrapping
            ' will run: 3 distributions with 1000 resamples give 3 * 1001 = 3003 steps.
            Dim l_NumResamples As Integer =
                If(m_BootstrapEnabled And Not p_UpdatingLinkedFit And (m_DataType = FitDataType.ContinuousSamples Or m_DataType = FitDataType.DiscreteSamples Or m_DataType = FitDataType.CountedDiscreteSamples),
                    m_BootstrapNumResamples, 0)
            p_ProgressWindow.MaxCount = l_DistList.Count * (1 + l_NumResamples)
            p_ProgressWindow.CurrentCount = 0
        End If

        For Each l_DistID As DistributionType In l_DistList

            Dim l_DistName As String = FitLib.PDFGetName(l_DistID)
            m_Context.DebugLog.WriteText("Fitting " & l_DistName & ":", True)

            If (p_ProgressWindow IsNot Nothing) Then
                ' Cancellation is checked before each distribution, so a fit already started
                ' finishes before the cancel takes effect.
                If (p_ProgressWindow.Canceled) Then Throw New OperationCanceledException
                p_ProgressWindow.ProgressText = m_StringServer.ResourceString("ProgressText_FittingInProgress", l_DistName)
            End If

            ' Nothing when fixing is off or nothing is fixed for this distribution, and
            ' FitDistribution2 receives it as is.
            Dim l_FixParameters() As Double = FixedParameters_GetFixParameterArray(l_DistID)

            Dim l_FitRC As Short
            Dim l_ResultPtr As IntPtr = IntPtr.Zero
            Dim l_FitResult As FitResult = Nothing

            ' A zero result pointer means no result; the return code is passed on to FitResult
            ' unchanged.
            l_FitRC = FitLib.FitDistribution2(p_FitInput.FitInputPtr, l_DistID, l_FixParameters, l_ResultPtr, m_SuppressQuestionableFits)

            m_Context.DebugLog.WriteText("FitDistribution2 fitRC = " + CStr(l_FitRC))

            If (p_ProgressWindow IsNot Nothing) Then p_ProgressWindow.CurrentCount += 1

            If (l_ResultPtr <> IntPtr.Zero) Then
                l_FitResult = New FitResult(m_Context, l_FitResults, l_DistName, l_ResultPtr, p_FitInput, l_FitRC)
                l_FitResults.AddResult(l_FitResult)
            End If

            ' Same condition as the resample count above, plus a result must exist; linked-fit
            ' updates never bootstrap.
            If (m_BootstrapEnabled And Not p_UpdatingLinkedFit And (m_DataType = FitDataType.ContinuousSamples Or m_DataType = FitDataType.DiscreteSamples Or m_DataType = FitDataType.CountedDiscreteSamples)) AndAlso (l_FitResult IsNot Nothing) Then

                l_FitResult.RunBootstrap(m_BootstrapNumResamples, m_BootstrapConfidenceLevel, p_ProgressWindow)

            End If

            ' Pairs with the WriteText call that starts each iteration's log entry.
            m_Context.DebugLog.IndentSubtract()

        Next

        Return (l_FitResults)

    End Function

    ''' <summary>
    ''' Compares the data with each enabled predefined function through FitDistribution, reusing one
    ''' native distribution handle that is reloaded per entry and freed in the Finally. Disabled
    ''' entries are skipped and do not advance progress; the maximum is at least 1 so an empty list
    ''' still gives a valid range.
    ''' </summary>
    Private Function DoFits_PredefinedDistributions(ByVal p_FitInput As FitInput, Optional ByVal p_ProgressWindow As ISimpleProgressWindow = Nothing) As FitResultCollection

        Dim l_FitResults As FitResultCollection = New FitResultCollection(m_Context, p_FitInput, False, Me)

        If (p_ProgressWindow IsNot Nothing) Then
            p_ProgressWindow.MaxCount = Math.Max(m_PredefinedFits.Count, 1)
            p_ProgressWindow.CurrentCount = 0
        End If

        Dim l_ThisDist As IntPtr = FitLib.DistNew()
        Try

            For Each item As PredefinedFit In m_PredefinedFits

                If (item.Enabled) Then

                    If (p_ProgressWindow IsNot Nothing) Then
                        p_ProgressWindow.ProgressText = m_StringServer.ResourceString("ProgressText_ComparingToDistribution", item.Name)
                        If (p_ProgressWindow.Canceled) Then Throw New OperationCanceledException
                    End If


                    ' The same handle is reconfigured for each entry instead of allocating one per
                    ' function.
                    FitLib.DistSetRiskFunction(l_ThisDist, item.DistributionFunction, False)

                    Dim l_FitRC As Short
                    Dim l_ResultPtr As IntPtr = IntPtr.Zero
                    Dim l_FitResult As FitResult = Nothing

                    l_FitRC = FitLib.FitDistribution(p_FitInput.FitInputPtr, l_ThisDist, l_ResultPtr, m_SuppressQuestionableFits)

                    If (p_ProgressWindow IsNot Nothing) Then p_ProgressWindow.CurrentCount += 1

                    If (l_ResultPtr <> IntPtr.Zero) Then
                        ' Results are labelled with the entry's own name rather than the
                        ' distribution name.
                        l_FitResult = New FitResult(m_Context, l_FitResults, item.Name, l_ResultPtr, p_FitInput, l_FitRC)
                        l_FitResults.AddResult(l_FitResult)
                    End If

                End If

            Next


        Finally
            If (l_ThisDist <> IntPtr.Zero) Then
                FitLib.DistFree(l_ThisDist)
                l_ThisDist = IntPtr.Zero
            End If
        End Try


        Return (l_FitResults)

    End Function

#End Region

#Region "CONSTRUCT RiskFitDistribution Function Text String"

    ''' <summary>
    ''' Builds RiskFitDistribution formula text from the current settings: data range, data type,
    ''' distribution selector, statistic, lower and upper limit. A given distribution type produces
    ''' a single quoted distribution; otherwise the list comes from the compatible estimated fits.
    ''' The US-English text is translated to Excel's local syntax when p_LocalFormat is True.
    ''' </summary>
    Public Function ConstructRiskFitDistributionFunction(ByVal p_FitSelectorStatistic As FitStatistic, ByVal p_LocalFormat As Boolean, ByVal p_ContextWorkbook As Excel.Workbook, Optional ByVal p_DistributionType As DistributionType = Nothing, Optional ByVal p_AlternateSourceRange As Excel.Range = Nothing) As String

        Dim l_Source As Excel.Range = If((p_AlternateSourceRange Is Nothing), m_DataRange, p_AlternateSourceRange)
        ' A context workbook that does not contain the source is dropped, giving a fully external
        ' address; otherwise only the sheet prefix and local address are used.
        If (p_ContextWorkbook IsNot Nothing) Then
            If (Not XLRange.IsInWorkbook(l_Source, p_ContextWorkbook)) Then p_ContextWorkbook = Nothing
        End If
        Dim l_RangeText As String
        If (p_ContextWorkbook Is Nothing) Then
            l_RangeText = l_Source.Address(External:=True)
        Else
            l_RangeText = XLWorksheet.QualificationPrefix(XLRange.ParentWorksheet(l_Source)) + l_Source.Address()
        End If

        Dim l_DistText As String
        ' The optional DistributionType defaults to Nothing, the enum's zero value, which selects
        ' the list form.
        If (p_DistributionType = Nothing) Then
            l_DistText = ConstructRiskFitDistributionFunction_DistributionSelectorText()
        Else
            l_DistText = StringUtil.SurroundInQuotes(ConstructFitDistribution_GetFitListItem(p_DistributionType))
        End If

        Dim l_StatisticText As String
        ' FitStatistic.None leaves the statistic argument empty.
        If (p_FitSelectorStatistic = FitStatistic.None) Then
            l_StatisticText = ""
        Else
            l_StatisticText = FitTestStatistic.FitStatisticUDFArgument(p_FitSelectorStatistic, True)
        End If

        Dim l_Arguments As List(Of String) = New List(Of String)
        l_Arguments.Add(l_RangeText)
        ' The enum is written one-based; ParseRiskFitDistribution subtracts 1 again and accepts 1
        ' to 6.
        l_Arguments.Add(CStr(CInt(m_DataType) + 1))
        l_Arguments.Add(l_DistText)
        l_Arguments.Add(l_StatisticText)
        l_Arguments.Add(ConstructRiskFitDistributionFunction_LimitArgument(m_LowerLimitType, m_LowerLimitValue, 0))
        l_Arguments.Add(ConstructRiskFitDistributionFunction_LimitArgument(m_UpperLimitType, m_UpperLimitValue, 1))

        Dim l_USFormula As String = FormulaUtil.ConstructUSFunction("RiskFitDistribution", l_Arguments, True)
        If (p_LocalFormat) Then
            ' Translation comes last so every argument is first built in US syntax with invariant
            ' numbers.
            l_USFormula = m_Context.ExcelLocalization.TranslateFormula(l_USFormula, TranslateFormulaMode.USToLocal)
        End If

        Return (l_USFormula)

    End Function

    ''' <summary>
    ''' Returns an empty argument when the compatible list equals the recommended compatible list,
    ''' so formulas using the default list stay short; otherwise a brace list of quoted items. A
    ''' list counts as default only if every item is recommended, none carries fixed parameters and
    ''' the counts match. For example, with 10 recommended compatible distributions, dropping one
    ''' gives 9 items and a brace list.
    ''' </summary>
    Private Function ConstructRiskFitDistributionFunction_DistributionSelectorText() As String

        If (m_FitMethod <> FitMethod.EstimatedParameters) Then Throw New InvalidOperationException("Cannot construct distribution list for non-estimated parameters.")

        Dim l_FitDistCompatible As IEnumerable(Of String) = EstimatedFitsCompatible

        If (l_FitDistCompatible Is Nothing OrElse l_FitDistCompatible.Count = 0) Then
            Return ("")
        End If

        Dim l_DistList As List(Of String) = New List(Of String)
        Dim l_IsDefaultList As Boolean = True

        For i As Integer = 0 To l_FitDistCompatible.Count - 1

            Dim l_ID As DistributionType = FitLib.PDFGetID(l_FitDistCompatible(i))
            Dim l_Listed As String = StringUtil.SurroundInQuotes(ConstructFitDistribution_GetFitListItem(l_ID))

            If (Not FitLib.PDFFitIsRecommended(l_ID)) Then
                l_IsDefaultList = False
            ElseIf (InStr(l_Listed, "(") <> 0) Then
                l_IsDefaultList = False
            End If

            l_DistList.Add(l_Listed)

        Next i

        If (l_IsDefaultList) Then
            ' We know the values can't exceed what's in the DefaultList.
            ' And if some of the values are missing, then we know that's not true.
            ' So we look only to see if the number of items is the same.
            Dim l_RecommendedLibDistList As List(Of String) = GetRecommendedDistributionsToFit(True)
            If (l_FitDistCompatible.Count <> l_RecommendedLibDistList.Count) Then l_IsDefaultList = False
        End If


        If (l_IsDefaultList) Then

            Return ("")

        ElseIf (l_DistList.Count = 0) Then

            Return ("")

        Else

            Return ("{" & String.Join(",", l_DistList) & "}")

        End If


    End Function

    ''' <summary>
    ''' Returns the distribution name, followed by fixed values in parentheses when fixing is
    ''' enabled and applies to this distribution; free positions are written as X. For example, a
    ''' binomial fit with N fixed at 10 and P free gets (10,X) appended.
    ''' </summary>
    Private Function ConstructFitDistribution_GetFitListItem(ByVal p_DistID As DistributionType) As String

        Dim l_ListItem As String = FitLib.PDFGetName(p_DistID)

        If (Not m_FixedParametersEnabled) Then
            Return (l_ListItem)
        End If

        Select Case p_DistID

            Case DistributionType.Binomial
                Dim l_N As Double = GetFixedParameter(FixedFitParameter.BinomialN)
                Dim l_P As Double = GetFixedParameter(FixedFitParameter.BinomialP)
                If (Not Double.IsNaN(l_N)) OrElse (Not Double.IsNaN(l_P)) Then
                    Dim l_FixedN As String = If(Double.IsNaN(l_N), "X", StringUtil.DoubleToInvariantText(l_N))
                    Dim l_FixedP As String = If(Double.IsNaN(l_P), "X", StringUtil.DoubleToInvariantText(l_P))
                    l_ListItem = l_ListItem + "(" + l_FixedN + "," + l_FixedP + ")"
                End If

            Case DistributionType.Hypergeo
                Dim l_N As Double = GetFixedParameter(FixedFitParameter.HypergeoN)
                If (Not Double.IsNaN(l_N)) Then
                    Dim l_FixedN As String = StringUtil.DoubleToInvariantText(l_N)
                    l_ListItem = l_ListItem + "(" + l_FixedN + ",X,X)"
                End If

            Case DistributionType.NegBin
                Dim l_S As Double = GetFixedParameter(FixedFitParameter.NegBinS)
                If (Not Double.IsNaN(l_S)) Then
                    Dim l_FixedS As String = StringUtil.DoubleToInvariantText(l_S)
                    l_ListItem = l_ListItem + "(" + l_FixedS + ",X)"
                End If

            Case DistributionType.Gamma
                Dim l_Shape As Double = GetFixedParameter(FixedFitParameter.GammaShape)
                If (Not Double.IsNaN(l_Shape)) Then
                    Dim l_FixedShape As String = StringUtil.DoubleToInvariantText(l_Shape)
                    l_ListItem = l_ListItem + "(" + l_FixedShape + ",X)"
                End If

            Case DistributionType.Normal
                Dim l_Mean As Double = GetFixedParameter(FixedFitParameter.NormalMean)
                Dim l_StdDev As Double = GetFixedParameter(FixedFitParameter.NormalStdDev)
                If (Not Double.IsNaN(l_Mean)) OrElse (Not Double.IsNaN(l_StdDev)) Then
                    Dim l_FixedMean As String = If(Double.IsNaN(l_Mean), "X", StringUtil.DoubleToInvariantText(l_Mean))
                    Dim l_FixedStdDev As String = If(Double.IsNaN(l_StdDev), "X", StringUtil.DoubleToInvariantText(l_StdDev))
                    l_ListItem = l_ListItem + "(" + l_FixedMean + "," + l_FixedStdDev + ")"
                End If

            Case DistributionType.Weibull
                Dim l_Shape As Double = GetFixedParameter(FixedFitParameter.WeibullShape)
                If (Not Double.IsNaN(l_Shape)) Then
                    Dim l_FixedShape As String = StringUtil.DoubleToInvariantText(l_Shape)
                    l_ListItem = l_ListItem + "(" + l_FixedShape + ",X)"
                End If

        End Select

        Return (l_ListItem)

    End Function

    ''' <summary>
    ''' Converts one limit to its formula argument; discrete data gives an empty argument for both
    ''' limits. p_LowerOrUpperLimit is 0 for lower and 1 for upper, which picks -INF or INF for open
    ''' limits.
    ''' </summary>
    Private Function ConstructRiskFitDistributionFunction_LimitArgument(ByVal p_LimitType As FitLimitType, ByVal p_LimitValue As Double, ByVal p_LowerOrUpperLimit As Integer) As String

        If (DataTypeIsDiscrete) Then Return ("")

        Select Case p_LimitType

            Case FitLimitType.Fixed
                Return (StringUtil.DoubleToInvariantText(p_LimitValue))

            Case FitLimitType.BoundedButUnknown
                Return ("""Bounded""")

            Case FitLimitType.Open
                Return (If(p_LowerOrUpperLimit = 0, """-INF""", """INF"""))

            Case FitLimitType.Unsure
                Return ("")

            Case Else
                Throw (New ArgumentOutOfRangeException("LimitType"))

        End Select

    End Function

    ''' <summary>
    ''' Reads a RiskFitDistribution formula into this object. It isolates the call, takes the data
    ''' range from argument 0, resolves the formula with that argument replaced by 1 to detect
    ''' RiskIsDate and to get argument text, then reads data type, statistic, limits and
    ''' distribution list. Any failure other than PalDisplayableException is reported as an invalid
    ''' function.
    ''' </summary>
    Private Sub ParseRiskFitDistribution(ByVal p_Cell As Excel.Range, ByVal p_USFormula As String)

        Dim l_Parsed As ParsedExcelFormula = Nothing
        Try

            Dim l_ArgCount As Integer
            Dim l_RiskFunc As ParsedExcelFormula.RiskFunction

            Dim l_RiskFitDistribution As String = GetRiskFitDistributionFromCell(p_USFormula)
            l_Parsed = New ParsedExcelFormula(m_Context.NativeContext, False, l_RiskFitDistribution)
            l_RiskFunc = l_Parsed.RiskFunctions(0)

            ' The function has to be a RiskFitDistribution function
            If StrComp(l_RiskFunc.Name, "RiskFitDistribution", CompareMethod.Text) <> 0 Then Throw New Exception()

            ' Argument 0 is read from the raw text before resolution, relative to the cell's
            ' sheet.
            m_DataRange = XLRange.FromUSEnglishString(l_RiskFunc.Arguments(0).Text, XLRange.ParentWorksheet(p_Cell))

            ' Not that we need these yet, but I do on subsequent pass.
            Dim l_Segment1 As TextSegment = New TextSegment(l_RiskFunc.Arguments(0).Token.Position.Start, l_RiskFunc.Arguments(0).Token.Length)
            ' The range argument is replaced by 1 before resolution, since the range has already
            ' been captured above.
            Dim l_NewFormula1 As String = l_Segment1.ReplaceText(l_RiskFitDistribution, "1")
            ' Disposed early and set to Nothing so the Finally does not dispose it a second time.
            l_Parsed.Dispose()
            l_Parsed = Nothing
            Dim l_ResolvedFormula1 As String = Dtools.ResolveFormulaNet(p_Cell, l_NewFormula1, True, True, False, False, False)

            ' An explicit RiskIsDate with True or -1 means dates, with False or 0 means no dates;
            ' without one, the first data cell's date formatting decides.
            If (InStr(1, l_ResolvedFormula1, "RiskIsDate(True)", CompareMethod.Text) > 0) Then
                m_ValuesAreDates = True
            ElseIf (InStr(1, l_ResolvedFormula1, "RiskIsDate(-1)", CompareMethod.Text) > 0) Then
                m_ValuesAreDates = True
            ElseIf (InStr(1, l_ResolvedFormula1, "RiskIsDate(False)", CompareMethod.Text) > 0) Then
                m_ValuesAreDates = False
            ElseIf (InStr(1, l_ResolvedFormula1, "RiskIsDate(0)", CompareMethod.Text) > 0) Then
                m_ValuesAreDates = False
            Else
                m_ValuesAreDates = Dtools.RiskCellIsFormattedAsDate(XLRange.Cell(m_DataRange, 1))
            End If

            ' Resolved again with one resolution option changed, then parsed to read the remaining
            ' arguments.
            Dim l_NewFormula2 As String = Dtools.ResolveFormulaNet(p_Cell, l_NewFormula1, True, True, False, True, False)
            l_Parsed = New ParsedExcelFormula(m_Context.NativeContext, False, l_NewFormula2)
            l_RiskFunc = l_Parsed.RiskFunctions(0)

            l_ArgCount = l_RiskFunc.Arguments.Count
            ' A call with no arguments is invalid.
            If (l_ArgCount < 1) Then Throw New Exception

            ' Returns Nothing for missing or blank arguments, so omitted arguments keep their
            ' current values.
            Dim l_ArgumentFunctionText As Func(Of Integer, String) = Function(p_Index)

                                                                          If (p_Index >= l_ArgCount) Then
                                                                              Return (Nothing)
                                                                          Else
                                                                              Dim l_Text As String = l_RiskFunc.Arguments(p_Index).Text.Trim()
                                                                              If (String.IsNullOrEmpty(l_Text)) Then
                                                                                  Return (Nothing)
                                                                              End If
                                                                              Return (l_Text)
                                                                          End If

                                                                      End Function

            Dim l_Arg As String

            l_Arg = l_ArgumentFunctionText(1)
            If (l_Arg IsNot Nothing) Then
                ' Only 1 to 6 are accepted; for example 2 becomes enum value 1.
                If (Not StringUtil.IsInteger(l_Arg, 1, 6)) Then Throw New Exception()
                ' R7.0SP2 Fit Dialog: Toggle between ordered samples and counted samples.
                m_DataType = CType((CInt(l_Arg) - 1), FitDataType)
            End If

            ' The default statistic depends on the data type, so it is set after the type and
            ' before an explicit argument 3 overrides it.
            m_BestFitSelectorStatistic = FitTestStatistic.DefaultFitStatistic(m_DataType)

            l_Arg = l_ArgumentFunctionText(3)
            If (l_Arg IsNot Nothing) Then
                m_BestFitSelectorStatistic = FitTestStatistic.ParseFitStatisticUDFArgument(l_Arg, True)
                ' An unrecognised statistic parses to None and is rejected.
                If (m_BestFitSelectorStatistic = FitStatistic.None) Then Throw (New Exception())
            End If

            Dim l_LowerLimit As String
            l_LowerLimit = l_ArgumentFunctionText(4)
            Dim l_UpperLimit As String
            l_UpperLimit = l_ArgumentFunctionText(5)

            ' Omitted limits keep the built-in default types and values loaded by the constructor.
            If (l_LowerLimit IsNot Nothing) Then
                ParseRiskFitDistribution_LimitArgument(l_LowerLimit, 0, m_LowerLimitType, m_LowerLimitValue)
            End If

            If (l_UpperLimit IsNot Nothing) Then
                ParseRiskFitDistribution_LimitArgument(l_UpperLimit, 1, m_UpperLimitType, m_UpperLimitValue)
            End If

            ' Parsed last because its compatibility checks use the final data type, limits and
            ' date flag; assigning through EstimatedFits adds name validation and duplicate
            ' checks.
            Dim l_DistList As String
            l_DistList = l_ArgumentFunctionText(2)
            If (l_DistList IsNot Nothing) Then
                Me.EstimatedFits = ParseRiskFitDistribution_DistList(l_DistList)
            End If

            Return

        Catch ex As PalDisplayableException
            ' Displayable exceptions pass through with their own message.
            Throw (ex)

        Catch ex As Exception
            ' Every other failure, including the bare exceptions thrown above, becomes one
            ' displayable message.
            Throw (New PalDisplayableException("Invalid RiskFitDistribution function."))

        Finally

            If (l_Parsed IsNot Nothing) Then
                l_Parsed.Dispose()
                l_Parsed = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Returns the text span of the last RiskFitDistribution call in the formula, matched without
    ''' regard to case, or Nothing when none appears.
    ''' </summary>
    Private Function GetRiskFitDistributionFromCell(ByVal p_USFormula As String) As String

        Using l_Parsed As ParsedExcelFormula = New ParsedExcelFormula(m_Context.NativeContext, False, p_USFormula)

            Dim l_FitDistFunction As ParsedExcelFormula.RiskFunction = Nothing
            For Each f As ParsedExcelFormula.RiskFunction In l_Parsed.RiskFunctions
                If (StrComp(f.Name, "RiskFitDistribution", CompareMethod.Text) = 0) Then l_FitDistFunction = f
            Next
            If (l_FitDistFunction Is Nothing) Then Return (Nothing)
            Return (New TextSegment(l_FitDistFunction.Token.Position.Start, l_FitDistFunction.Token.Length).TextSubstring(p_USFormula))

        End Using

    End Function

    ''' <summary>
    ''' Turns argument 2 into a list of names: a single quoted name, or a brace list split on comma,
    ''' semicolon or @ with quotes removed from each entry. Plain names must be compatible with the
    ''' current settings; other entries are parsed as parameterized definitions, which set fixed
    ''' parameters and are replaced by the plain name. For example, a normal entry with mean 5 and
    ''' standard deviation X leaves only the normal distribution's name.
    ''' </summary>
    Private Function ParseRiskFitDistribution_DistList(ByVal p_String As String) As IEnumerable(Of String)

        Dim l_Results As List(Of String) = New List(Of String)

        ' If a fit-definition dialog could not be constructed in the time it takes to type a RiskFitDistribution
        ' function, then a fit criteria list is extremely unlikely.
        If (Not p_String.StartsWith("{")) Then
            ' A value without braces is a single distribution with its quotes removed.
            p_String = StringUtil.RemoveSurroundingQuotes(p_String, True)
            l_Results.Add(p_String)
        Else

            ' A brace list must also end with a closing brace.
            If (Not p_String.EndsWith("}")) Then Throw New Exception()
            p_String = StringUtil.RemoveLeadingString(p_String, "{")
            p_String = StringUtil.RemoveTrailingString(p_String, "}")

            For Each l_SubString As String In p_String.Split(","c, ";"c, "@"c)
                l_Results.Add(StringUtil.RemoveSurroundingQuotes(l_SubString, True))
            Next

        End If

        If (l_Results.Count = 0) Then Throw New Exception

        For i As Integer = 0 To l_Results.Count - 1

            Dim l_OneDistString As String = l_Results(i)

            Dim l_OneDistType As DistributionType = FitLib.PDFGetID(l_OneDistString)

            If (l_OneDistType <> DistributionType.None) Then

                ' A known name that is incompatible with the current settings invalidates the
                ' whole list.
                If (Not Me(l_OneDistType)) Then Throw New Exception

            Else

                l_OneDistType = ParseRiskFitDistribution_DistList_FixedParams(l_OneDistString)
                If (l_OneDistType = DistributionType.None) Then Throw New Exception

                ' The entry becomes the plain name; its fixed values now live in
                ' m_FixedParameters.
                l_Results(i) = FitLib.PDFGetName(l_OneDistType)

            End If

        Next

        Return (l_Results)

    End Function

    ''' <summary>
    ''' Loads the text into a temporary native distribution to get its type and arguments; the type
    ''' must be compatible and one of the six that support fixing. Each fixed value is stored, and
    ''' positions that cannot be fixed must come back NaN, written as X, or the entry is rejected.
    ''' The handle is freed in the Finally.
    ''' </summary>
    Private Function ParseRiskFitDistribution_DistList_FixedParams(ByVal p_DefinitionString As String) As DistributionType

        Dim l_DistPtr As IntPtr = FitLib.DistNew()
        Try

            FitLib.DistSetRiskFunction(l_DistPtr, p_DefinitionString, True)

            Dim l_DistType As DistributionType = FitLib.DistGetID(l_DistPtr)
            If (l_DistType = DistributionType.None) Then Throw New Exception()

            If (Not Me(l_DistType)) Then Throw New Exception()

            Select Case l_DistType
                Case DistributionType.Binomial
                    SetFixedParameter(FixedFitParameter.BinomialN, FitLib.DistGetArg(l_DistPtr, 0))
                    SetFixedParameter(FixedFitParameter.BinomialP, FitLib.DistGetArg(l_DistPtr, 1))
                Case DistributionType.Hypergeo
                    SetFixedParameter(FixedFitParameter.HypergeoN, FitLib.DistGetArg(l_DistPtr, 0))
                    ' Hypergeometric entries may fix only the first argument, so the other two
                    ' must be X.
                    If (Not Double.IsNaN(FitLib.DistGetArg(l_DistPtr, 1))) Then Throw New Exception
                    If (Not Double.IsNaN(FitLib.DistGetArg(l_DistPtr, 2))) Then Throw New Exception
                Case DistributionType.NegBin
                    SetFixedParameter(FixedFitParameter.NegBinS, FitLib.DistGetArg(l_DistPtr, 0))
                    If (Not Double.IsNaN(FitLib.DistGetArg(l_DistPtr, 1))) Then Throw New Exception
                Case DistributionType.Gamma
                    SetFixedParameter(FixedFitParameter.GammaShape, FitLib.DistGetArg(l_DistPtr, 0))
                    If (Not Double.IsNaN(FitLib.DistGetArg(l_DistPtr, 1))) Then Throw New Exception
                Case DistributionType.Normal
                    SetFixedParameter(FixedFitParameter.NormalMean, FitLib.DistGetArg(l_DistPtr, 0))
                    SetFixedParameter(FixedFitParameter.NormalStdDev, FitLib.DistGetArg(l_DistPtr, 1))
                Case DistributionType.Weibull
                    SetFixedParameter(FixedFitParameter.WeibullShape, FitLib.DistGetArg(l_DistPtr, 0))
                    If (Not Double.IsNaN(FitLib.DistGetArg(l_DistPtr, 1))) Then Throw New Exception
                Case Else
                    Throw (New ArgumentOutOfRangeException("DistType"))
            End Select

            ' Enabled for the whole object only after the entry passes every check.
            m_FixedParametersEnabled = True

            Return (l_DistType)

        Finally
            If (l_DistPtr <> IntPtr.Zero) Then
                FitLib.DistFree(l_DistPtr)
                l_DistPtr = IntPtr.Zero
            End If
        End Try

    End Function

    ''' <summary>
    ''' Uppercases the text and maps it to a limit type: quoted BOUNDED, quoted -INF only as the
    ''' lower limit, quoted INF or +INF only as the upper, or a number read by Val as a fixed limit.
    ''' Anything else, such as -INF given as the upper limit, throws and the caller reports an
    ''' invalid function.
    ''' </summary>
    Private Sub ParseRiskFitDistribution_LimitArgument(ByVal p_ArgString As String, ByVal p_LowerOrUpperLimit As Integer, ByRef p_LimitType As FitLimitType, ByRef p_LimitValue As Double)

        p_ArgString = UCase(p_ArgString)

        If (p_ArgString = """BOUNDED""") Then
            p_LimitType = FitLimitType.BoundedButUnknown
            p_LimitValue = 0.0
        ElseIf (p_ArgString = """-INF""") And (p_LowerOrUpperLimit = 0) Then
            p_LimitType = FitLimitType.Open
            p_LimitValue = 0.0
        ElseIf ((p_ArgString = """INF""") Or (p_ArgString = """+INF""")) And (p_LowerOrUpperLimit = 1) Then
            p_LimitType = FitLimitType.Open
            p_LimitValue = 0.0
        ElseIf (IsNumeric(p_ArgString)) Then
            p_LimitType = FitLimitType.Fixed
            ' Val reads digits with a period as the decimal separator regardless of regional
            ' settings.
            p_LimitValue = Val(p_ArgString)
        Else
            Throw New Exception()
        End If

    End Sub


#End Region

#Region "PRIVATE FUNCTIONS"

    ''' <summary>
    ''' Default indexer used as Me(type) throughout: a distribution is fittable when FitLib allows
    ''' it for the current discreteness, limit types and date flag, so changing any of these changes
    ''' which listed distributions are used.
    ''' </summary>
    Default Friend ReadOnly Property DistributionTypeCompatibleCurrentSetttings(ByVal p_DistType As DistributionType) As Boolean
        Get

            Return FitLib.FitDistAllowed(p_DistType, Me.DataTypeIsDiscrete, m_LowerLimitType, m_UpperLimitType, m_ValuesAreDates)

        End Get
    End Property

#End Region


End Class
