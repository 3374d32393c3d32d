#Region " Enumeration Graph Legend "

''' <summary>
''' Automatic is 0, so an unset field or a default Byte means automatic placement.
''' </summary>
Public Enum LegendPosition As Byte
    Automatic = 0
    Right
    Bottom
End Enum
''' <summary>
''' Automatic is 0 and is therefore the default for an unset field.
''' </summary>
Public Enum LegendVisibility As Byte
    Automatic = 0
    Always
    Never
End Enum

#End Region

#Region " Enumerations Line and Points "

Public Enum LineWidth As Byte
    Thin = 0
    Medium
    Thick
End Enum

Public Enum LineStyle As Byte
    Solid = 0
    Dash
    Dot
    DashDot
End Enum

''' <summary>
''' The implicit values run from 0 to 14, and Plus is the default because it is 0.
''' </summary>
Public Enum PointStyle As Byte
    Plus = 0
    X
    TriangleUp
    TriangleUpFilled
    TriangleDown
    TriangleDownFilled
    Square
    SquareX
    SquareFilled
    Diamond
    DiamondFilled
    DiamondPlus
    Circle
    CircleFilled
    CirclePlus
End Enum

#End Region

''' <summary>
''' The language or display format in which a table is displayed.
''' </summary>
''' <remarks>For further information about language identification from Microsoft, 
''' go to <see href="http://msdn.microsoft.com/library/en-us/winprog/winprog/windows_api_constants.asp">Language Identifier Constants and Strings.</see>.</remarks>
Public Enum LanguageID As Integer
    ''' <summary>
    ''' These are primary language identifiers without sublanguage bits. Compare them with the
    ''' low 10 bits of a full identifier; for example, &amp;H409 And &amp;H3FF gives &amp;H9,
    ''' which is English.
    ''' </summary>
    Chinese = &H4I
    German = &H7I
    English = &H9I
    Spanish = &HAI
    French = &HCI
    Japanese = &H11I
    Portuguese = &H16I
    Russian = &H19I
End Enum

''' <summary>
''' Image file formats currently supported by the Risk&reg; graphing engine.
''' </summary>
Public Enum ImageFileFormat
    ''' <summary>
    ''' Bitmap
    ''' </summary>
    BMP
    ''' <summary>
    ''' Portable Network Graphics
    ''' </summary>
    PNG
    ''' <summary>
    ''' Joint Photographic Experts Group
    ''' </summary>
    JPG
    ''' <summary>
    ''' Enhanced metafiles
    ''' </summary>
    EMF
End Enum

''' <summary>
''' Clipboard formats currently supported by the Risk&reg; graphing engine.
''' </summary>
Public Enum ImageClipboardFormat
    ''' <summary>
    ''' Bitmap
    ''' </summary>
    Bitmap
    ''' <summary>
    ''' Enhanced MetaFile
    ''' </summary>
    Metafile
    ''' <summary>
    ''' Bitmap and Enhanced MetaFile combined
    ''' </summary>
    CombinedBitmapAndMetafile
End Enum

''' <summary>
''' Describes whether the mouse action was a pressing down, a release, or a move.
''' </summary>
Public Enum MouseEventType
    ''' <summary>
    ''' Mouse button pressed.
    ''' </summary>
    Down
    ''' <summary>
    ''' Mouse button released.
    ''' </summary>
    Up
    ''' <summary>
    ''' The mouse pointer is moved over the control.
    ''' </summary>
    Move
    ''' <summary>
    ''' The control has lost capture of the mouse.
    ''' </summary>
    CaptureLoss
End Enum

''' <summary>
''' The members are single bits and may be combined. A new member needs the next free bit, which
''' is 16.
''' </summary>
<System.Flags()> Public Enum UpdateFlags
    ImageChanged = 1
    ErrorDisplayed = 2
    InfoPanelChanged = 4
    RaiseExternalChangeEvent = 8
End Enum

''' <summary>
''' States that the InfoPanel must support when implemented in concrete InfoPanel classes.
''' </summary>
''' <remarks>InfoPanel implementations can elect to update the state of a particular
''' grid element or elements by setting the IsDirty property to True. For example, if the
''' InfoPanel has to update all elements (instead of just some), then its GetUpdateState 
''' method should set the IsDirty property of each region to True, instead of just the 
''' region that's changed.</remarks>
<System.Flags()> Enum InfoPanelDirtyState

    ''' <summary>
    ''' Lets the control know it can skip over this implementation of the InfoPanel
    ''' when looking for changes.
    ''' </summary>
    None = 0

    ''' <summary>
    ''' All regions are dirty.
    ''' </summary>
    All = CurveCollectionChange Or CurveColorChange Or CurveDescriptionChange Or DelimiterVisibilityChange

    ''' <summary>
    ''' Adding or removing a curve changes the structure of the grid.
    ''' </summary>
    CurveCollectionChange = 1

    ''' <summary>
    ''' Changing the color of the curve changes the interior data, which means 
    ''' that the infopanel has to be redrawn
    ''' </summary>
    CurveColorChange = 2

    ''' <summary>
    ''' Changing the description of the curve causes the column header to change.
    ''' </summary>
    CurveDescriptionChange = 4

    ''' <summary>
    ''' Changing the visibility of the Delimiters changes the structure of the grid.
    ''' </summary>
    DelimiterVisibilityChange = 8

    ''' <summary>
    ''' Changing the interior data doesn't affect the structure of the grid.
    ''' </summary>
    InteriorDataChange = 16
End Enum

''' <summary>
''' All is 15 (GridStructure, RowHeaders, ColumnHeaders and InteriorData), so it does not
''' contain GridStructureAppended (1024); a test against All alone will not see an append.
''' </summary>
<System.Flags()> Public Enum InfoPanelRequiredUpdates
    ''' <summary>
    ''' No updates
    ''' </summary>
    None = 0
    ''' <summary>
    ''' All regions are dirty.
    ''' </summary>
    All = GridStructure Or RowHeaders Or ColumnHeaders Or InteriorData
    ''' <summary>
    ''' The grid structure is dirty (changes affect more than just a single region)
    ''' </summary>
    GridStructure = 1
    ''' <summary>
    ''' The row headers are dirty
    ''' </summary>
    RowHeaders = 2
    ''' <summary>
    ''' The column headers are dirty
    ''' </summary>
    ColumnHeaders = 4
    ''' <summary>
    ''' The interior data is dirty
    ''' </summary>
    InteriorData = 8

    ''' <summary>
    ''' Like GridStructure, but indicates that the column(s) has been appended to the end
    ''' </summary>
    GridStructureAppended = 1024
End Enum

''' <summary>
''' Positive and Negative are +1 and -1, so the value carries the sign of the shaded side and
''' None is 0.
''' </summary>
Public Enum TornadoBarShadingStyle
    None = 0
    Positive = 1
    Negative = -1
End Enum

#Region " Enumerations Summary Graph "

''' <summary>
''' Sets the percentile range bounds. 
''' </summary>
''' <remarks>The summary graph creates two bands in addition to a 
''' centerline. The percentile range for each band is indicated by the figures.</remarks>
Public Enum SummaryBandRange As Byte
    ''' <summary>
    ''' P25P75 to MinMax (0 to 4) are copied into SummaryPercentileRange. SD1, SD2 and SD3 (5 to
    ''' 7) have no counterpart there, so casting them to that enum gives an undefined value.
    ''' </summary>
    P25P75
    P10P90
    P5P95
    P1P99
    MinMax
    SD1
    SD2
    SD3
End Enum

''' <summary>
''' Specifies the type of centerline statistic (Mean, Median, Mode).
''' </summary>
Public Enum SummaryCenterlineStatistic As Byte
    Mean = 0
    Median = 1
    Mode = 2
End Enum

''' <summary>
''' Sets the percentile range bounds.
''' </summary>
''' <remarks>This is used in the CDF implementation for the 
''' non-banded curve.</remarks>
Public Enum SummaryPercentileRange As Byte
    ''' <summary>
    ''' Each member takes the numeric value of its SummaryBandRange twin (0 to 4), so a cast
    ''' between the two enums keeps the range. Reordering SummaryBandRange changes these values
    ''' too.
    ''' </summary>
    P25P75 = SummaryBandRange.P25P75
    P10P90 = SummaryBandRange.P10P90
    P5P95 = SummaryBandRange.P5P95
    P1P99 = SummaryBandRange.P1P99
    MinMax = SummaryBandRange.MinMax
End Enum

''' <summary>
''' This is a value type, so assignment copies all fourteen Doubles, and a new instance has
''' every field at 0.0. The median is held in P50.
''' </summary>
Public Structure SummaryStatistics
    Public Mean As Double
    Public Mode As Double
    Public Minimum As Double
    Public Maximum As Double
    Public StdDeviation As Double
    Public P1 As Double
    Public P5 As Double
    Public P10 As Double
    Public P25 As Double
    Public P50 As Double
    Public P75 As Double
    Public P90 As Double
    Public P95 As Double
    Public P99 As Double
End Structure

Friend Enum SummaryTickLabelUnit As Byte
    Month = 0
    Year
End Enum

#End Region

#Region " Alternate view of legend "

''' <summary>
''' Both strings default to Nothing in a new instance.
''' </summary>
Friend Structure LegendTableItem
    Public LeftText As String
    Public RightText As String
End Structure

#End Region

''' <summary>
''' The values 1001 to 1006 are codes and not multipliers. Thousands is 1001 rather than 1000,
''' so never scale a number by the enum value.
''' </summary>
Public Enum ScaleFactor As Short
    None = 0
    Thousands = 1001S
    Thousandths = 1002S
    Millions = 1003S
    Millionths = 1004S
    Billions = 1005S
    Billionths = 1006S
End Enum

''' <summary>
''' Provides representational statistics computed by the engine.
''' </summary>
''' <remarks>This is convenient when different logic is needed for each statistic.
''' </remarks>
Friend Enum SummaryStatistic As Long
    ''' <summary>
    ''' The order differs from the SummaryStatistics fields, so these values cannot serve as
    ''' field positions. Median corresponds to the P50 field.
    ''' </summary>
    Mean
    Mode
    StdDeviation
    Minimum
    P1
    P5
    P10
    P25
    Median
    P75
    P90
    P95
    P99
    Maximum
End Enum

''' <summary>
''' The type of summary statistic, used internally in the NumberFormats collection
''' of the GraphStandardProperties to help determine how many digits to display
''' to represent this value on the legend.
''' </summary>
''' <remarks>The rules for defining specific subclass are as follows:
''' <list type="bullet">
''' <item>For distribution curves, the statistics are captured and represented by the X dimension.</item>
''' <item>For summary curves, the statistics are captured and represented by the Y dimension.</item>
''' <item>For scatter curves, the statistics are captured and represented by the X dimension.</item>
''' </list>
''' Currency distinctions are addressed in the DistributionCurveStyleXxx classes.</remarks>
Friend Enum LegendStatisticType
    ''' <summary>
    ''' The distribution members take implicit values 0 to 11. Inserting one shifts the rest but
    ''' stays below the scatter block at 256.
    ''' </summary>
    DistributionMinimum
    DistributionMaximum
    DistributionMean
    DistributionMode
    DistributionMedian
    DistributionStdDeviation
    DistributionSkewness
    DistributionKurtosis
    DistributionPercentileA
    DistributionPercentileB
    DistributionPercentileC
    DistributionPercentileD
    ''' <summary>
    ''' The shift makes this 256, so the scatter members are 256 to 259 and every distribution
    ''' member stays between 0 and 11. The high byte therefore tells scatter statistics from
    ''' distribution statistics.
    ''' </summary>
    ScatterXMean = (1S << 8)
    ScatterXStdDeviation
    ScatterYMean
    ScatterYStdDeviation
End Enum

Friend Enum SummaryCurveType

    ''' <summary>
    ''' Represents the either the Mean, Mode, or the Median centerline portion of a graph.
    ''' </summary>
    CenterLine = 0

    ''' <summary>
    ''' The Inner Band, which bounds the percentile range.
    ''' </summary>
    InnerBand = 1

    ''' <summary>
    ''' The Outer Band, which best represents the max and min values.
    ''' </summary>
    OuterBand = 2

End Enum

''' <summary>
''' The states advance Off, then WaitingForMouseDown, then WaitingForMouseUp. Off is 0 and is
''' the default.
''' </summary>
Friend Enum ScalingZoomState
    ''' <summary>
    ''' Scaling zoomer is not active.
    ''' </summary>
    Off = 0

    ''' <summary>
    ''' Scaling zoomer is active and waiting for mouse down.
    ''' </summary>
    WaitingForMouseDown = 1

    ''' <summary>
    ''' Scaling zoomer is active and waiting for mouse up.
    ''' </summary>
    WaitingForMouseUp = 2
End Enum

''' <summary>
''' XMean to YStdDeviation (0 to 3) follow the same order as ScatterXMean to
''' ScatterYStdDeviation, which means adding 256 maps them. For example, YMean 2 becomes
''' ScatterYMean 258. The two correlation members have no legend counterpart.
''' </summary>
Friend Enum ScatterStatisticType As Byte

    ''' <summary>
    ''' The Mean of the X values.
    ''' </summary>
    XMean = 0

    ''' <summary>
    ''' The Standard Deviation of the X values.
    ''' </summary>
    XStdDeviation

    ''' <summary>
    ''' The Mean of the Y values.
    ''' </summary>
    YMean

    ''' <summary>
    ''' The Standard Deviation of the Y values.
    ''' </summary>
    YStdDeviation

    ''' <summary>
    ''' The Pearson Correlation Coefficient for the (X,Y) pairs.
    ''' </summary>
    PearsonCorrelationCoefficient

    ''' <summary>
    ''' The Rank order Correlation coefficient for the (X,Y) pairs.
    ''' </summary>
    RankCorrelationCoefficient
End Enum

''' <summary>
''' Collection of software-wide number format usage types.
''' </summary>
''' <remarks>This enumeration provides a way of distinguishing between dimensioned,
''' dimensionless, and date formats.</remarks>
Public Enum NumberFormatUsage As Integer
    ''' <summary>
    ''' The values are explicit, so reordering the members does not change them.
    ''' </summary>
    StatisticXDimensioned = 0
    StatisticYDimensioned = 1
    StatisticDimensionless = 2
    StatisticDate = 3
End Enum

''' <summary>
''' Provides a means of distinguishing between various number format styles
''' produced by the graphing engine.
''' </summary>
''' <remarks>Use this enumeration by passing a string name from the enum declaration
''' to the StringEnumConverter.ConvertToEnum method.</remarks>
Friend Enum NumberFormatStyle
    ''' <summary>
    ''' The remark says members are looked up by name, so renaming one would break that
    ''' conversion of stored names.
    ''' </summary>
    General
    Fixed
    CurrencyWhenApplicable
    DateYear
    DateDay
    DateMinutes
    DateSeconds
    CurrencyAlways
End Enum

''' <summary>
''' The values are implicit (0 to 11) and follow declaration order, so inserting a member
''' renumbers every member after it.
''' </summary>
Friend Enum OffsetTableItem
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
