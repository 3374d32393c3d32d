Imports System
Imports System.Runtime.InteropServices


#Region " ENUMs - Graph "

''' <summary>
''' enum for legend positions
''' </summary>
Public Enum LegendPosition As Byte
    ''' <summary>
    ''' Automatic is 0, so an unassigned legend position means automatic placement.
    ''' </summary>
    Automatic = 0
    Right
    Bottom
    Unspecified = &HFF
End Enum
''' <summary>
''' enum for legend visibility
''' </summary>
Public Enum LegendVisibility As Byte
    Automatic = 0
    Always
    Never
End Enum
''' <summary>
''' ENUM for scale Position
''' </summary>
Public Enum AxisPosition
    ''' <summary>
    ''' X-Axis
    ''' </summary>
    XAxis = 0
    ''' <summary>
    ''' Y-Axis
    ''' </summary>
    YAxis
    ''' <summary>
    ''' Takes the value 2 by declaration order.
    ''' </summary>
    SecondaryYAxis
End Enum
Friend Enum AxisRoundingStyle
    Coarse
    Fine
End Enum
Friend Enum AxisType
    Domain
    Range
End Enum
Friend Enum AxisValueFormat
    TickLabel
    TickLabelWithSuffix
    GenericValue
End Enum
''' <summary>
''' ENUM for number format "customness"?
''' </summary>
Public Enum NumberFormatUsage
    StatisticXDimensioned
    StatisticYDimensioned
    StatisticDimensionless
    StatisticDate
    UserDefined
End Enum
''' <summary>
''' ENUM for legend labels
''' </summary>
Friend Enum LegendStatisticType
    ''' <summary>
    ''' Minimum value
    ''' </summary>
    DistributionMinimum
    ''' <summary>
    ''' Maximum value
    ''' </summary>
    DistributionMaximum
    ''' <summary>
    ''' Distribution mean
    ''' </summary>
    DistributionMean
    ''' <summary>
    ''' Distribution mode
    ''' </summary>
    DistributionMode
    ''' <summary>
    ''' Distribution median
    ''' </summary>
    DistributionMedian
    ''' <summary>
    ''' Distribution standard deviation
    ''' </summary>
    DistributionStdDeviation
    ''' <summary>
    ''' Distribution skewness
    ''' </summary>
    DistributionSkewness
    ''' <summary>
    ''' Distribution kurtosis
    ''' </summary>
    DistributionKurtosis
    ''' <summary>
    ''' Percentile A
    ''' </summary>
    DistributionPercentileA
    ''' <summary>
    ''' Percentile B
    ''' </summary>
    DistributionPercentileB
    ''' <summary>
    ''' Percentile C
    ''' </summary>
    DistributionPercentileC
    ''' <summary>
    ''' Percentile D
    ''' </summary>
    DistributionPercentileD

    ''' <summary>
    ''' Starts at 256, leaving 0 to 255 for distribution statistics. The distribution members
    ''' use 0 to 11, and these four take 256 to 259.
    ''' </summary>
    ScatterXMean = 256
    ScatterXStdDeviation
    ScatterYMean
    ScatterYStdDeviation
End Enum

''' <summary>
''' The eight members line up numerically with the first eight LegendStatisticType members, from
''' Minimum 0 through Kurtosis 7. Reordering either enum breaks that match.
''' </summary>
Friend Enum DistributionSummaryStatisticType As Byte
    Minimum
    Maximum
    Mean
    Mode
    Median
    StdDeviation
    Skewness
    Kurtosis
End Enum

Public Enum GraphUsage
    Unspecified
    FitComparison
    ''' <summary>
    ''' The ordinary use of a graph. Each graph type's compatibility check names it in its own words
    ''' (Standard, Taskpane, Worksheet, Report, AnalysisResults, Post); they are one usage.
    ''' </summary>
    Normal
End Enum

''' <summary>
''' enum that defines ORIG, BITMAP or METAFILE for chart in excel
''' </summary>
<ComVisible(False)>
Public Enum ChartInExcelDisplayFormat
    ''' <summary>
    ''' native Excel chart
    ''' </summary>
    ExcelNativeChart
    ''' <summary>
    ''' metafile picture
    ''' </summary>
    MetafilePicture
    ''' <summary>
    ''' bitmap picture
    ''' </summary>
    BitmapPicture
    ''' <summary>
    ''' a native chart of static values, as automation asks for it
    ''' </summary>
End Enum

''' <summary>
''' enum that defines where the chart is going to be put in Excel
''' </summary>
<ComVisible(False)>
Public Enum ChartInExcelPlacement
    ''' <summary>
    ''' new workbook / new worksheet
    ''' </summary>
    NewWorkbook
    ''' <summary>
    ''' active workbook
    ''' </summary>
    ActiveWorkbook
    ''' <summary>
    ''' relative to PLACEMENT CELL in specific workbook
    ''' </summary>
    SpecificCell
End Enum

''' <summary>
''' Enumeration for Confidence Ellisipe reporting
''' </summary>
Public Enum ConfidenceEllipseDisplayMode As Byte
    ''' <summary>
    ''' Off is 0, so an unassigned mode shows no ellipse.
    ''' </summary>
    Off
    DataAndEllipse
    EllipseOnly
End Enum

''' <summary>
''' Values are explicit and not contiguous, and ScatterIcon is negative, so the members cannot
''' be treated as a 0-based range.
''' </summary>
Public Enum ControlCursor
    DefaultCursor = 0
    Crosshair = 2
    IBeam = 3
    SizeNSEW = 5
    SizeNS = 7
    SizeWE = 9
    ScatterIcon = -1
End Enum

''' <summary>
''' DomainAndRange is 0 and therefore the default. None is 3, not 0.
''' </summary>
Public Enum CurveAutoscalingMode As Byte
    DomainAndRange
    DomainOnly
    RangeOnly
    None
End Enum

Public Enum CurveClassification As Byte
    NotSpecified
    Input
    Output
    Standard
    Scatter
    Defined
End Enum

''' <summary>
''' From TornadoCurve on, the values run two ahead of GraphType, because FitInputCurve and
''' SimResultCurve sit at 1 and 2. For example, TornadoCurve is 3 while GraphType.TornadoGraph
''' is 1.
''' </summary>
Public Enum CurveType As Byte
    DistributionCurve
    FitInputCurve
    SimResultCurve
    TornadoCurve
    ScatterCurve
    SummaryTrendCurve
    SummaryBoxWhiskerCurve
    LineCurve
    TornadoMultiCurve
    SummaryLetterValueCurve
End Enum

Public Enum DialogWindowCloseResult
    DialogCloseOK
    DialogCloseCancel
    DialogCloseTemporary
End Enum

''' <summary>
''' All is 7, the sum of Drawing 1, Layout 2 and Calculation 4. A new flag must also be added
''' into All, and checks should test bits rather than equality.
''' </summary>
<Flags()>
Friend Enum DirtyState
    None = 0
    All = 7
    Drawing = 1
    Layout = 2
    Calculation = 4
End Enum

''' <summary>
''' Automatic is 0, the default for an unassigned display format.
''' </summary>
Public Enum DistributionDisplayFormat As Byte
    Automatic
    ProbabilityDensity
    RelativeFrequency
    DiscreteProbability
    CumulativeAscending
    CumulativeDescending
End Enum

''' <summary>
''' 4 and 5 equal the CumulativeAscending and CumulativeDescending values of
''' DistributionDisplayFormat, so the two enums share those numbers.
''' </summary>
Public Enum DistributionSecondaryAxisDisplay As Byte
    None = 0
    CumulativeAscending = 4
    CumulativeDescending = 5
End Enum

Public Enum DrawingType
    XY
    DeltaFunction
    DiscreteLine
    Histogram
    Staircase
    ScatterPoints
    Ellipse
    BoxWhisker
    Tornado
    Line
    TornadoBaseline
    LetterValue
    Spline
    HorizontalBarChart
End Enum

''' <summary>
''' ENUM to determine the current language
''' </summary>
Public Enum LanguageID
    ''' <summary>
    ''' Chinese language ID
    ''' </summary>
    Chinese = 4
    ''' <summary>
    ''' German language ID
    ''' </summary>
    German = 7
    ''' <summary>
    ''' English language ID
    ''' </summary>
    English = 9
    ''' <summary>
    ''' Spanish language ID
    ''' </summary>
    Spanish = 10
    ''' <summary>
    ''' French language ID
    ''' </summary>
    French = 12
    ''' <summary>
    ''' Japanese language ID
    ''' </summary>
    Japanese = 17
    ''' <summary>
    ''' Portuguese language ID
    ''' </summary>
    Portuguese = 22
    ''' <summary>
    ''' Russian language ID
    ''' </summary>
    Russian = 25
End Enum

''' <summary>
''' Which types of numbers are we encountering?
''' </summary>
Friend Enum OffsetTableItem
    ''' <summary>
    ''' Values follow declaration order, from 0 for BaseGraphStandardProperties through 11 for
    ''' NumberFormats.
    ''' </summary>
    BaseGraphStandardProperties
    DerivedGraphStandardProperties
    Title
    Legend
    PlotArea
    XAxis
    YAxis
    Curves
    Delimiters
    Histogram
    Markers
    NumberFormats
End Enum
''' <summary>
''' Determine export action
''' </summary>
Public Enum GraphExportAction
    CopyGraph
    CopyGraphAndGrid
    PrintGraph
    SaveImageFile
    ChartInExcel
End Enum

''' <summary>
''' ENUM for different image file formats
''' </summary>
Public Enum ImageFileFormat
    BMP
    PNG
    JPG
    EMF
End Enum
''' <summary>
''' enum that defines the TYPE of Image when being put on the clipboard
''' </summary>
Public Enum ImageClipboardFormat
    ''' <summary>
    ''' bitmap
    ''' </summary>
    Bitmap
    ''' <summary>
    ''' metafile
    ''' </summary>
    Metafile
    ''' <summary>
    ''' both bitmap and metafile
    ''' </summary>
    CombinedBitmapAndMetafile
    ClipboardFormatNativeGraphObject
End Enum

''' <summary>
''' enum that defines the dirty status of the info panel
''' </summary>
''' <remarks>internal.</remarks>
<Flags()>
Friend Enum InfoPanelDirtyState
    ''' <summary>Not dirty.</summary>
    None = 0
    ''' <summary>All flags dirty.</summary>
    All = 15
    ''' <summary>The curve collection has been changed.</summary>
    CurveCollectionChange = 1
    ''' <summary>The curve colors are changed.</summary>
    CurveColorChange = 2
    ''' <summary>The curve description is changed.</summary>
    CurveDescriptionChange = 4
    ''' <summary>Delimiter visibility has been changed.</summary>
    DelimiterVisibilityChange = 8
    '' <summary>
    '' Label visibility is changed.
    '' </summary>
    LabelsVisibilityChange = 32
    ''' <summary>
    ''' The graph's interior data is changed.
    ''' </summary>
    InteriorDataChange = 16
End Enum

''' <summary>
''' All is 15, covering GridStructure through InteriorData (1+2+4+8). GridStructureAppended at
''' 1024 lies outside All and must be set on its own.
''' </summary>
<Flags()>
Public Enum InfoPanelRequiredUpdates
    None = 0
    All = 15
    GridStructure = 1
    RowHeaders = 2
    ColumnHeaders = 4
    InteriorData = 8
    GridStructureAppended = 1024
End Enum

Public Enum HitTestType
    None
    TornadoBar
End Enum

Public Enum MouseEventType
    Down
    Up
    Move
    CaptureLoss
    DoubleClick
    Click
End Enum

Public Enum PXGLegendEntryStatusType
    PXGLegendEntryStatusInvisible
    PXGLegendEntryStatusVisible
End Enum

''' <summary>
''' Positional values 0 to 2, in the same order as LegendPosition's Automatic, Right and Bottom.
''' </summary>
Public Enum PXGLegendPositionType
    GraphInExcelLegendPositionAutomatic
    GraphInExcelLegendPositionRight
    GraphInExcelLegendPositionBottom
End Enum
#End Region

#Region " Structures, Delegates and Interfaces - Graph "

''' <summary>
''' Copying this structure copies the outlier references, so both copies share the same
''' sequences. A default instance has Nothing for both outlier sequences and zero for all counts
''' and limits. The Valid fields are visible only within this assembly.
''' </summary>
<ComVisible(False)>
Public Structure AdditionalStatistics
    Public Outliers As IEnumerable(Of Double)
    Public OutliersUpperLimit As Double
    Public OutliersLowerLimit As Double
    Public Skewness As Double
    Public Kurtosis As Double
    Public NumValuesUsedForStatistics As Integer
    Public NumErrorValues As Integer
    Public NumFilteredValues As Integer
    Friend ValidOutliers As IEnumerable(Of Double)
    Friend ValidOutliersUpperLimit As Double
    Friend ValidOutliersLowerLimit As Double
End Structure

''' <summary>
''' A default instance has all positions at 0 and ValidOutliers as Nothing.
''' </summary>
Friend Structure BoxWhiskerDefinition
    Public BoxTop As Double
    Public BoxBottom As Double
    Public WhiskerTop As Double
    Public WhiskerBottom As Double
    Public Center As Double
    Public XPosition As Double
    Public ValidOutliers As IEnumerable(Of Double)
End Structure

''' <summary>
''' Nothing here requires LowerBound to be at most UpperBound.
''' </summary>
Partial Public Structure LetterValueBoxDefinition
    Public LowerBound As Double
    Public UpperBound As Double
End Structure

Friend Delegate Sub ContextMenuCommand(ByVal sourceMenuItem As ContextMenuItem)

<ComVisible(False)>
Public Delegate Sub CurveBeingRemovedEventHandler()

Friend Interface IFormatGraphLayoutText
    Function GetFormattedTextColor(ByVal whichLayoutRegion As Layout.TextLayoutRegion) As Color
    Function GetFormattedTextFont(ByVal whichLayoutRegion As Layout.TextLayoutRegion) As Font
End Interface
#End Region


'' -----------------------------------------------------------------------------
'' Constants
'' -----------------------------------------------------------------------------

#Region " Graph Constants "

''' <summary>
''' Module members are reachable without qualification inside the namespace. Being Friend, these
''' limits are not visible outside this assembly.
''' </summary>
Friend Module GraphLimitations

    ''' <summary>
    ''' max length for strings
    ''' </summary>
    Public Const MAX_GRAPH_LONG_STRING_LENGTH As Integer = 256

    ''' <summary>
    ''' max short string length for strings (e.g. titles,labels, etc.)
    ''' </summary>
    Public Const MAX_GRAPH_SHORT_STRING_LENGTH As Integer = 64


End Module
#End Region
