' This module contains constants, enumerations, and global methods that pertain to the serialization of the various Graphing Classes.
Friend Module Serialization
    ''' <summary>
    ''' Identifies the offset of the file size within the file (in double words).
    ''' </summary>
    ''' <remarks>
    ''' Smaller files are identified by a ZDI ID in the first eight six-bit chunks.  We've chosen to 
    ''' utilize these same chunks to identify a larger file.  Since the first eight chucks will be set 
    ''' regardless, the above indicates that we should overwrite the original eight chunks at this point.
    ''' </remarks>
    Public Const FILE_SIZE_LOCATION As Short = 8

    ''' <summary>
    ''' Identifies the file location of the beginning of file.
    ''' </summary>
    Public Const STARTING_POSITION_OF_OFFSET_TABLE As Short = 11

    ''' <summary>
    ''' Identifies the number of offsets in the offset table.
    ''' </summary>
    Public Const NUM_OFFSETS_IN_OFFSET_TABLE As Byte = 12


    ''' <summary>
    ''' Identifies the major version number of this file.
    ''' </summary>
    ''' <remarks>
    ''' * Major version numbers should only be incremented in the case of a major revision of the file format such that it
    ''' would break the older files.
    ''' * IMPORTANT: It is important to note that the version numbers are not stored as single incrementing numbers but 
    ''' rather they are stored as bytes so that they identify systematically the version for a given file (e.g., a 
    ''' hexadecimal value of 0x0403 indicates version 3 of Version 4 of the file).
    ''' * ALSO NOTE: Version 255 is reserved for testing purposes.
    ''' </remarks>
    Public Const MAJOR_FILE_VERSION As Short = 1
    ''' <summary>
    ''' The minor number pairs with MAJOR_FILE_VERSION in the byte scheme described above. Major
    ''' 1 goes in the high byte and minor 19 (0x13) in the low byte, which gives 0x0113. Each
    ''' part has to fit in one byte, and 255 is reserved for testing, so this value can only
    ''' range from 0 to 254.
    ''' </summary>
    Public Const MINOR_FILE_VERSION As Short = 19
End Module


''' <summary>
'''     Describes the Fill Pattern used when displaying a series.
''' </summary>
''' <remarks>
'''     <para>
'''         These constants correspond to the <B>PXG_PATTERN_TYPE</B> constants in GRAPHING.H.
'''     </para>
'''     <para>
'''         This enum does not include <c>PXGPatternGray</c>, <c>PXGPatternSolid</c>, and <c>PXGPatternNone</c> 
'''         because they are not valid for the current implementation of <c>TornadoBarChart</c>.
'''     </para>
''' </remarks>
Public Enum PXGPatternType
    ''' <summary>
    ''' The negative value keeps this sentinel apart from every drawable pattern, all of which
    ''' sit at 1 and above. 0 and -1 are not members, so a zero-initialised field holds no named
    ''' pattern.
    ''' </summary>
    PXGPatternMixed = -2             ' The current property value is uncertain because it differs for various selected series.
    ''' <summary>
    ''' Numbering starts at 1 here and every following member takes the next integer.
    ''' PXGPattern90Percent is 12, PXGPatternDarkHorizontal 13 and PXGPatternWave 48. Because
    ''' the values must match PXG_PATTERN_TYPE, inserting, removing or reordering a member
    ''' shifts every value after it.
    ''' </summary>
    PXGPattern5Percent = 1           ' The Series should be drawn with a 5% tint of the foreground color.
    PXGPattern10Percent              ' The Series should be drawn with a 10% tint of the foreground color.
    PXGPattern20Percent              ' The Series should be drawn with a 20% tint of the foreground color.
    PXGPattern25Percent              ' The Series should be drawn with a 25% tint of the foreground color.
    PXGPattern30Percent              ' The Series should be drawn with a 30% tint of the foreground color.
    PXGPattern40Percent              ' The Series should be drawn with a 40% tint of the foreground color.
    PXGPattern50Percent              ' The Series should be drawn with a 50% tint of the foreground color.
    PXGPattern60Percent              ' The Series should be drawn with a 60% tint of the foreground color.
    PXGPattern70Percent              ' The Series should be drawn with a 70% tint of the foreground color.
    PXGPattern75Percent              ' The Series should be drawn with a 75% tint of the foreground color.
    PXGPattern80Percent              ' The Series should be drawn with a 80% tint of the foreground color.
    PXGPattern90Percent              ' The Series should be drawn with a 90% tint of the foreground color.
    ''' <summary>
    ''' The tint members end at 12. From here on the members are hatch patterns numbered 13 to
    ''' 48 in declaration order.
    ''' </summary>
    PXGPatternDarkHorizontal         ' The Series should be drawn with a dark horizontal stripe pattern.
    PXGPatternDarkVertical           ' The Series should be drawn with a dark vertical stripe pattern.
    PXGPatternDarkDownwardDiagonal   ' The Series should be drawn with a dark 45-degree downward stripe pattern.
    PXGPatternDarkUpwardDiagonal     ' The Series should be drawn with a dark 45-degree upward stripe pattern.
    PXGPatternSmallCheckerBoard      ' The Series should be drawn with a small checkerboard pattern.
    PXGPatternTrellis                ' The Series should be drawn with a trellis pattern.
    PXGPatternLightHorizontal        ' The Series should be drawn with a light horizontal stripe pattern.
    PXGPatternLightVertical          ' The Series should be drawn with a light vertical stripe pattern.
    PXGPatternLightDownwardDiagonal  ' The Series should be drawn with a light 45-degree downward stripe pattern.
    PXGPatternLightUpwardDiagonal    ' The Series should be drawn with a light 45-degree upward stripe pattern.
    PXGPatternSmallGrid              ' The Series should be drawn with a small grid pattern.
    PXGPatternDottedDiamond          ' The Series should be drawn with a dotted diamond pattern.
    PXGPatternWideDownwardDiagonal   ' The Series should be drawn with a wide 45-degree downward stripe pattern.
    PXGPatternWideUpwardDiagonal     ' The Series should be drawn with a wide 45-degree upward stripe pattern.
    ''' <summary>
    ''' The Dark, Light and Wide diagonals list Downward before Upward, but the dashed pair
    ''' lists Upward (27) before Downward (28). Narrow and Dashed stripes also put Vertical
    ''' before Horizontal, the reverse of Dark and Light. Direction cannot be derived by adding
    ''' a fixed offset to a base.
    ''' </summary>
    PXGPatternDashedUpwardDiagonal   ' The Series should be drawn with a dashed 45-degree upward stripe pattern.
    PXGPatternDashedDownwardDiagonal ' The Series should be drawn with a dashed 45-degree downward stripe pattern.
    PXGPatternNarrowVertical         ' The Series should be drawn with a narrow vertical stripe pattern.
    PXGPatternNarrowHorizontal       ' The Series should be drawn with a narrow horizontal stripe pattern.
    PXGPatternDashedVertical         ' The Series should be drawn with a dashed vertical stripe pattern.
    PXGPatternDashedHorizontal       ' The Series should be drawn with a dashed horizontal stripe pattern.
    PXGPatternLargeConfetti          ' The Series should be drawn with a large confetti pattern.
    PXGPatternLargeGrid              ' The Series should be drawn with a large grid pattern.
    PXGPatternHorizontalBrick        ' The Series should be drawn with a horizontal brick pattern.
    PXGPatternLargeCheckerBoard      ' The Series should be drawn with a large checkerboard pattern.
    PXGPatternSmallConfetti          ' The Series should be drawn with a small confetti pattern.
    PXGPatternZigZag                 ' The Series should be drawn with a zigzag pattern.
    PXGPatternSolidDiamond           ' The Series should be drawn with a solid diamond pattern.
    PXGPatternDiagonalBrick          ' The Series should be drawn with an diagonal brick pattern.
    PXGPatternOutlinedDiamond        ' The Series should be drawn with an outlined diamond pattern.
    PXGPatternPlaid                  ' The Series should be drawn with a plaid pattern.
    PXGPatternSphere                 ' The Series should be drawn with a sphere pattern.
    PXGPatternWeave                  ' The Series should be drawn with a weave pattern.
    PXGPatternDottedGrid             ' The Series should be drawn with a dotted grid pattern.
    PXGPatternDivot                  ' The Series should be drawn with a divot pattern.
    PXGPatternShingle                ' The Series should be drawn with a shingle pattern.
    PXGPatternWave                   ' The Series should be drawn with a wave pattern.
End Enum

''' <summary>
'''     Describes how points on a <c>ScatterChart</c> should be displayed.
''' </summary>
''' <remarks>
'''     These constants correspond to the <B>PXG_SCATTER_DISPLAY_TYPE</B> constants in GRAPHING.H.
''' </remarks>
Public Enum PXGScatterDisplayType
    ''' <summary>
    ''' Values run implicitly from 0 to 3 and must match PXG_SCATTER_DISPLAY_TYPE. Data (1) and
    ''' Ellipse (2) combine bitwise to DataAndEllipse (3), but the enum is not marked Flags, so
    ''' the combined case is its own member.
    ''' </summary>
    PXGScatterDisplayNone               ' The data points of the <c>ScatterChart</c> should not be displayed.
    PXGScatterDisplayData               ' The data points of the <c>ScatterChart</c> should be displayed.
    PXGScatterDisplayEllipse            ' The elliptical regions using the E_XX and E_YY multi-value parameters should be displayed.
    PXGScatterDisplayDataAndEllipse     ' The data points of the <c>ScatterChart</c> and the elliptical region should be displayed.
End Enum

''' <summary>
'''     Describes the Fill Type used when displaying point on a series or axis.
''' </summary>
''' <remarks>
'''     These constants correspond to the <B>PXG_POINT_FILL_TYPE</B> constants in GRAPHING.H.
''' </remarks>
Public Enum PXGrPointFillType
    ''' <summary>
    ''' Values run implicitly from 0 to 3 to match PXG_POINT_FILL_TYPE. None is 0, so a
    ''' default-initialised field selects the single-reference drawing.
    ''' </summary>
    PXGrPointFillNone               ' The points should be drawn with a single cell reference for drawing the entire series or axis.
    PXGrPointFillSolid              ' The points should be drawn as an even solid fill based on the color of the cell that is anchored in the upper left.
    PXGrPointFillPlus               ' The points should be drawn as an even fill based on whether the cell anchored in the upper left is larger (or equal) than zero. Cells that are greater than zero should be drawn using the FG color. Cells that are less than zero should be drawn using the BG color.
    PXGrPointFillX                  ' The points should be drawn using four color combinations. Cells greater and equal to zero in color 1 should be drawn using FG color and BG color. Cells greater and equal to zero in color 2 should be drawn using BG color and FG color. Cells less than zero in color 1 should be drawn using BG color and FG color. Cells less than zero in color 2 should be drawn using FG color and BG color.
End Enum

''' <summary>
'''     Describes the shape used when displaying data points on a <c>ScatterChart</c>.
''' </summary>
''' <remarks>
'''     <list type="bullet">
'''         <item>These constants correspond to the <B>PXG_POINT_STYLE</B> constants in GRAPHING.H.</item>
'''         <item>The comments only apply if the shapes are drawn filled. If, in the future, hollow shapes are 
'''     implemented, the drawing modes should be defined appropriately. These comments should be re-written.</item>
'''     </list>
''' </remarks>
Public Enum PointStyle As Byte
    ''' <summary>
    ''' &amp;HFF is 255, the top of the Byte range, so the no-style marker cannot collide with
    ''' any shape.
    ''' </summary>
    None = &HFF                 ' No Point Style
    ''' <summary>
    ''' Plus has to restart the numbering explicitly. Left implicit, it would follow None as
    ''' 256, which does not fit in a Byte and would not compile. The shapes therefore run from 0
    ''' (Plus) to 15 (CircleFilledWithLine).
    ''' </summary>
    Plus = 0                    ' The plus shape should be used to display data points.
    X                           ' The X shape should be used to display data points.
    TriangleUp                  ' The upward pointing triangle shape should be used to display data points.
    TriangleUpFilled            ' The upward pointing triangular shape should be used to display data points.
    TriangleDown                ' The downward pointing triangle shape should be used to display data points.
    TriangleDownFilled          ' The downward pointing triangular shape should be used to display data points.
    Square                      ' The square shape should be displayed using SRCCOPY to display data points.
    SquareX                     ' The 'X' enclosed in a square shape should be used to display data points.
    SquareFilled                ' The square shape should be displayed using NOTSRCCOPY to display data points.
    Diamond                     ' The diamond shape should be used to display data points.
    DiamondFilled               ' The diamond shape should be used to display data points.
    DiamondPlus                 ' The 'plus' sign enclosed in a diamond shape should be used to display data points.
    Circle                      ' The circle shape should be used to display data points.
    CircleFilled                ' The filled circle shape should be used to display data points.
    CirclePlus                  ' The 'plus' sign enclosed in a circle shape should be used to display data points.
    ''' <summary>
    ''' This is the highest shape, at 15. Values 16 to 254 are free, and 255 stays reserved for
    ''' None.
    ''' </summary>
    CircleFilledWithLine        ' A plus sign with an enclosed filled circle should be used to display data points.
End Enum

''' <summary>
'''     Scale factor used with certain GraphBuilder properties.
''' </summary>
''' <remarks>
''' <seealso cref="GraphBuilder.AxisNumbersScaleFactor"/>
''' <seealso cref="GraphBuilder.AxesLabelsScaleFactor"/>
''' </remarks>
Public Enum ScaleFactor As Short
    ''' <summary>
    ''' The members are codes, not multipliers, so they cannot be used in arithmetic directly.
    ''' For code 1000 + k, an odd k stands for 10^(3(k+1)/2) and an even k for 10^(-3k/2). For
    ''' example, Millions (1003) is 10^6 and Billionths (1006) is 10^-9. None stays at 0, so a
    ''' default-initialised field applies no scaling.
    ''' </summary>
    None = 0            ' No scaling applied
    Thousands = 1001    ' Factors of 1,000=10^3 
    Thousandths = 1002  ' Factors of 0.001=10^-3 
    Millions = 1003     ' Factors of 1,000,000=10^6 
    Millionths = 1004   ' Factors of 0.000001=10^-6 
    Billions = 1005     ' Factors of 1,000,000,000=10^9 
    Billionths = 1006   ' Factors of 0.000000001=10^-9 
End Enum

''' <summary>
''' Internal enumeration identifying the way in which the end points of the zoom region will be selected by the end user.
''' </summary>
''' <remarks>
''' If ScalingZoomState.Off indicates that dynamic zooming has been canceled (or is inactive),
''' ScalingZoomState.WaitingForMouseDown indicates that the user has selected dynamic zooming and the end points of the zoom region  
''' are chosen upon mouse down and mouse up (respectively), and ScalingZoomState.WaitingForMouseUp indicates that the user 
''' has selected dynamic zooming and the end points of the zoom region are chosen upon mouse up and mouse down (respectively).
''' </remarks>
Friend Enum ScalingZoomState
    ''' <summary>
    ''' Indicates that dynamic zooming has been canceled or is inactive.
    ''' </summary>
    Off
    ''' <summary>
    ''' Indicates that dynamic zooming has been selected and the mouse up will be used to select the end point of the zoom region.
    ''' </summary>
    WaitingForMouseDown
    ''' <summary>
    ''' Indicates that dynamic zooming has been selected and the mouse down will be used to select the end point of the zoom region.
    ''' </summary>
    WaitingForMouseUp
End Enum

''' <summary>
'''     Enumerates the different statistics that can be calculated on the dataset
'''     used to draw a scatter chart.
''' </summary>
''' <remarks>
''' These constant correspond to the PXG_SCATTER_STAT_TYPE constants listed in GRAPHING.H.
''' </remarks>
Friend Enum ScatterStatisticType As Byte
    ''' <summary>
    ''' Values 0 to 5 must match PXG_SCATTER_STAT_TYPE. Each X statistic sits two below its Y
    ''' counterpart: XMean (0) pairs with YMean (2), and XStdDeviation (1) with YStdDeviation
    ''' (3).
    ''' </summary>
    XMean = 0                           ' Mean value of the X parameter.
    XStdDeviation                       ' Standard deviation of the X parameter.
    YMean                               ' Mean value of the Y parameter.
    YStdDeviation                       ' Standard deviation of the Y parameter.
    PearsonCorrelationCoefficient       ' Pearson correlation coefficient between the X and Y parameters.
    RankCorrelationCoefficient          ' Rank (Spearman) correlation coefficient between the X and Y parameters.
End Enum

''' <summary>
''' Enumeration that can be used to specify a special graph type.
''' </summary>
''' <remarks>
''' These enumerated values correspond to the PXG_SUMMARY_GRAPH_SPECIAL_TYPE constants listed in GRAPHING.H.
''' </remarks>
Public Enum SummaryGraphSpecialType
    ''' <summary>
    ''' Implicit values 0 and 1 match PXG_SUMMARY_GRAPH_SPECIAL_TYPE. The ordinary graph sits at
    ''' 0, so a default-initialised field is not a special type.
    ''' </summary>
    SummaryGraphSpecialNone ' Not a special graph type.
    SummaryGraphSpecialOvelays  ' Overlays indicate whether or not the output being charted is an overlay output.    
End Enum

''' <summary>
''' Internal enumeration identifying the various types of curves that can exist on a summary graph.
''' </summary>
Friend Enum SummaryCurveType
    ''' <summary>
    ''' Implicit values are CenterLine 0, InnerBand 1 and OuterBand 2.
    ''' </summary>
    CenterLine
    InnerBand
    OuterBand
End Enum

''' <summary>
''' Enumeration identifying the method that will be used to calculate the centerline value.
''' </summary>
''' <remarks>
''' Each calculation will produce a different value and none should be considered the correct one.
''' </remarks>
Public Enum SummaryCenterlineStatistic As Byte
    ''' <summary>
    ''' Identifies that the arithmetic mean will be used to calculate the centerline value.
    ''' </summary>
    Mean
    ''' <summary>
    ''' Identifies that the median will be used to calculate the centerline value.
    ''' </summary>
    Median
    ''' <summary>
    ''' Identifies that the mode is to be as the centerline value.
    ''' </summary>
    Mode
End Enum

''' <summary>
''' Enumeration identifying percentile-based statistics that are valid for the corresponding bands.
''' </summary>
''' <remarks>
''' These enumerated values match the corresponding values in <see cref="Galvator.DT.Analysis.Runtime.ModelStatistics"/> and, therefore, they must remain in sync.
''' If a new percentile is added the maximum number of curve values (<see cref="SummaryStatGraphPoint.NUM_CURVE_VALUES"/>) 
''' will need to be incremented accordingly.
''' </remarks>
Friend Enum SummaryStatistic As Long
    ''' <summary>
    ''' Values run from Mean (0) to Maximum (13), fourteen members in all, and must match
    ''' ModelStatistics one for one. From Minimum (3) to Maximum (13) the members ascend by
    ''' rank. Median sits at 8, and each lower and upper pair sums to 16: P25 (7) with P75 (9),
    ''' P5 (5) with P95 (11), Minimum (3) with Maximum (13). Inserting a member anywhere shifts
    ''' every later value and breaks that symmetry.
    ''' </summary>
    Mean = 0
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
''' Enumeration identifying how tick labels should be defined, namely as years or months.
''' </summary>
''' <remarks>
''' If months are selected then this enymeration also identifies the approach for locating the minor tick marks.
''' </remarks>
Friend Enum SummaryTickLabelUnit As Byte
    ''' <summary>
    ''' Month is 0, so a default-initialised unit labels ticks by month.
    ''' </summary>
    Month
    Year
End Enum

''' <summary>
''' Enumeration identifying the different ranges whose boundaries can be evaluated for valid bands.
''' </summary>
''' <remarks>
''' These enumerated values correspond to <see cref="SummaryBandRange.P25P75"/> to <see cref="SummaryBandRange.MinMax"/>.
''' </remarks>
Public Enum SummaryPercentileRange As Byte
    ''' <summary>
    ''' Identifies that the interquartile range is desired.
    ''' </summary>
    P25P75
    ''' <summary>
    ''' Identifies that the inner decile range is desired.
    ''' </summary>
    P10P90
    ''' <summary>
    ''' Identifies that the 90 percent spread is desired.
    ''' </summary>
    P5P95
    ''' <summary>
    ''' Identifies that the 98 percent spread is desired.
    ''' </summary>
    P1P99
    ''' <summary>
    ''' Identifies that the minimum and maximum values are desired.
    ''' </summary>
    MinMax
End Enum

''' <summary>
''' Enumeration identifying the different ranges whose boundaries can be evaluated for valid bands.
''' </summary>
Public Enum SummaryBandRange As Byte
    ''' <summary>
    ''' Identifies that the interquartile range is desired.
    ''' </summary>
    P25P75
    ''' <summary>
    ''' Identifies that the inner decile range is desired.
    ''' </summary>
    P10P90
    ''' <summary>
    ''' Identifies that the 90 percent spread is desired.
    ''' </summary>
    P5P95
    ''' <summary>
    ''' Identifies that the 98 percent spread is desired.
    ''' </summary>
    P1P99
    ''' <summary>
    ''' Identifies that the minimum and maximum values are desired.
    ''' </summary>
    MinMax
    ''' <summary>
    ''' Identifies that 1 standard deviation is desired.
    ''' </summary>
    SD1
    ''' <summary>
    ''' Identifies that 2 standard deviations is desired.
    ''' </summary>
    SD2
    ''' <summary>
    ''' Identifies that 3 standard deviations is desired.
    ''' </summary>
    SD3
    None = &HFF
End Enum

''' <summary>
''' Internal structure identifying the legal bounds of the outer band.
''' </summary>
''' <remarks>
''' This structure is used internally to simplify the evaluation logic by pre-defining the positive and negative values that can be used to create a valid band.
''' </remarks>
Friend Structure SummaryLetterBoxDefinition
    ''' <summary>
    ''' The letter that identifies this entry.
    ''' </summary>
    ''' <remarks>
    ''' The median is identified by a empty string (""). The inner band is identified by "F" and any boxes outside the inner box are named alphabetically
    ''' beginning with "E" and extending backwards.  If appropriate, plus (positive) and minus (negative) are used to further identify the boxes or determine the direction from the median.
    ''' </remarks>
    Dim Letter As String
    ''' <summary>
    ''' The mid value for the current band.
    ''' </summary>
    Dim Mid As Double
    ''' <summary>
    ''' The depth (in percentiles) of the current band.
    ''' </summary>
    ''' <remarks>
    ''' The percentile boundaries are used to identify whether or not the outer and inner bands are valid. In both cases there must be more than one data point outside
    ''' the band.  If this is not the case then the band is invalid.
    ''' </remarks>
    Dim Depth As Double
    ''' <summary>
    ''' The lower boundary (below the mid value) of the current band.
    ''' </summary>
    Dim LowerBound As Double
    ''' <summary>
    ''' The upper boundary (above the mid value) of the current band.
    ''' </summary>
    Dim UpperBound As Double
    ''' <summary>
    ''' The distance between the lower and upper boundaries of the current band.
    ''' </summary>
    Dim Spread As Double
End Structure

''' <summary>
''' The letter value definition structure defines the band and outlier information required to draw a point in the summary graph.
''' </summary>
Friend Structure SummaryLetterValueDefinition
    ''' <summary>
    ''' The index of the X value used to position this point.
    ''' </summary>
    Dim XPosition As Integer
    ''' <summary>
    ''' The center of the letter band (generally the median, which might be different from the values defined with <see cref="LetterBoxes"/> below.
    ''' </summary>
    Dim Center As Double
    ''' <summary>
    ''' The collection of band definitions for the current point.
    ''' </summary>
    Dim LetterBoxes As IEnumerable(Of SummaryLetterBoxDefinition)
    ''' <summary>
    ''' The collection of outliers for the current point.
    ''' </summary>
    Dim Outliers As IEnumerable(Of Double)
End Structure

''' <summary>
''' The letter value box definition structure identifies a band to be drawn.
''' </summary>
Partial Public Structure LetterValueBoxDefinition
    ''' <summary>
    ''' The letter used to identify the box.
    ''' </summary>
    ''' <remarks>
    ''' The median is identified by an empty string (""). The inner band is named "F" and any boxes outside the inner box are named alphabetically
    ''' beginning with "E" and extending backwards.  If appropriate, plus (positive) and minus (negative) are used to further identify the boxes or determine the direction from the median.
    ''' </remarks>
    Dim Letter As String
    ''' <summary>
    ''' The low end of the letter band.
    ''' </summary>
    Dim Low As Double
    ''' <summary>
    ''' The high end of the letter band.
    ''' </summary>
    Dim High As Double
End Structure

''' <summary>
''' The letter value statistic structure identifies all of the statistics that can be supplied by the analysis data
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)>
Public Structure SummaryLetterValueStatistics
    ''' <summary>
    ''' The arithmetic mean.
    ''' </summary>
    Dim Mean As Double
    ''' <summary>
    ''' The mode.
    ''' </summary>
    ''' <remarks>
    ''' The mode may yield a large range of results since collisions are likely.  Because of this a value has been arbitrarily chosen from the middle of those available.
    ''' </remarks>
    Dim Mode As Double
    ''' <summary>
    ''' The minimum value of the range.
    ''' </summary>
    Dim Minimum As Double
    ''' <summary>
    ''' The maximum value of the range.
    ''' </summary>
    Dim Maximum As Double
    ''' <summary>
    ''' The median of the calculations made.
    ''' </summary>
    ''' <remarks>
    ''' If the band sizes are even then the median is likely to actually be a point between two calculations.
    ''' </remarks>
    Dim Median As Double
    ''' <summary>
    ''' The standard deviation.
    ''' </summary>
    Dim StdDeviation As Double
    ''' <summary>
    ''' The skewness.
    ''' </summary>
    Dim Skewness As Double
    ''' <summary>
    ''' The kurtosis.
    ''' </summary>
    Dim Kurtosis As Double
    ''' <summary>
    ''' The number of values used to calculate the current statistics.
    ''' </summary>
    Dim NumValuesUsedForStatistics As Integer
    ''' <summary>
    ''' The number of values that were considered errors for the current statistics.
    ''' </summary>
    Dim NumErrorValues As Integer
    ''' <summary>
    ''' The number of values that were not selected for the current statistics.
    ''' </summary>
    Dim NumFilteredValues As Integer
    ''' <summary>
    ''' The number of letter box definitions.
    ''' </summary>
    ''' <remarks>
    ''' Although there will always be one or more boxes, these values will be different.  By default the two sides of the distribution will have the same
    ''' number of boxes but there is a possibility that the number might not be the same.  Utilizing our internal letter structure will allow us to normalize
    ''' these numbers so that they are truly symmetrical.
    ''' </remarks>
    Dim LetterBoxDefinitions As IEnumerable(Of LetterValueBoxDefinition)
    ''' <summary>
    ''' The collection of outliers.
    ''' </summary>
    Dim Outliers As IEnumerable(Of Double)
End Structure

''' <summary>
''' Enumerates the ends of a tornado bar to which shading can apply.
''' </summary>
Public Enum TornadoBarEnd
    ''' <summary>
    ''' Identifies that this shading applies to the right end of the bar.
    ''' </summary>
    TornadoBarEndRight = 1
    ''' <summary>
    ''' Identifies that this shading applies to the left end of the bar.
    ''' </summary>
    TornadoBarEndLeft = 2
End Enum

''' <summary>
''' Enumerates the types of Data Label Position that can be used on a TornadoBarChart.
''' </summary>
Public Enum TornadoBarDataLabelPositionType
    ''' <summary>
    ''' Indicates that any data labels should be shown inside the bar.
    ''' </summary>
    TornadoBarDataLabelPositionInside = 1
    ''' <summary>
    ''' Indicates that any data labels should be shown outside the bar.
    ''' </summary>
    TornadoBarDataLabelPositionOutside = 2
End Enum

''' <summary>
''' Enumerates the types of shading styles that can be used on the Tornado Bar Series points.
''' </summary>
Public Enum TornadoBarShadingStyle
    ''' <summary>
    ''' Indicates that no shading is to be added in any shape.
    ''' </summary>
    None = 0
    ''' <summary>
    ''' Indicates that shading is to be added on the positive side of the baseline by this color.
    ''' </summary>
    Positive = 1
    ''' <summary>
    ''' Indicates that shading is to be added on the negative side of the baseline by this color.
    ''' </summary>
    Negative = -1
End Enum

''' <summary>
''' Enumeration holding the range types that can be used on a <c>TornadoBarChart.</c> 
''' </summary>
Public Enum TornadoBarRangeType
    ''' <summary>
    ''' Numbering starts at 1, so the default value 0 names no range: Negative is 1, Positive 2
    ''' and CrossesZero 3.
    ''' </summary>
    TornadoBarRangeNegative = 1				    ' Negative numbers on a <c>TornadoBarChart.</c> 
    TornadoBarRangePositive					    ' Positive numbers on a <c>TornadoBarChart.</c> 
    TornadoBarRangeCrossesZero					' Numbers crossing zero on a <c>TornadoBarChart.</c> 
End Enum

''' <summary>
''' Enumeration holding the shading range types that can be used on a <c>TornadoBarChart.</c> 
''' </summary>
Public Enum TornadoBarRangeTypeShading
    ''' <summary>
    ''' The first three values, 1 to 3, equal Negative, Positive and CrossesZero in
    ''' TornadoBarRangeType. The baseline cases continue at 4 to 7 and have no counterpart in
    ''' the plain range type.
    ''' </summary>
    TornadoBarRangeNegativeShading = 1				            ' Negative only numbers on a <c>TornadoBarChart.</c> 
    TornadoBarRangePositiveShading					            ' Positive only numbers on a <c>TornadoBarChart.</c> 
    TornadoBarRangeCrossesZeroShading					        ' Crosses Zero numbers on a <c>TornadoBarChart.</c> 
    TornadoBarRangeNegativeCrossesBaseline                      ' Only Negative numbers that crosses the baseline on a <c>TornadoBarChart.</c> 
    TornadoBarRangePositiveCrossesBaseline                      ' Only Positive numbers that crosses the baseline on a <c>TornadoBarChart.</c>
    TornadoBarRangeCrossesZeroCrossesNegativeBaseline           ' Crosses zero number that crosses only the Negative Baseline on a <c>TornadoBarChart.</c> 
    TornadoBarRangeCrossesZeroCrossesPositiveBaseline           ' Crosses zero number that crosses only the positive Baseline on a <c>TornadoBarChart.</c> 
End Enum

''' <summary>
''' Enumerates the types of Graph Specials that can be defined.
''' </summary>
Public Enum TornadoBarTypeSpecial

    ''' <summary>
    ''' Indicates that the bar is to be displayed as a standard bar.
    ''' </summary>
    TornadoBarTypeStandard = 1

    ''' <summary>
    ''' Indicates that the bar is to be displayed with shading.
    ''' </summary>
    TornadoBarTypeShading
End Enum

''' <summary>
''' Enumeration holding the Shading types that can be used on a <c>TornadoBarChart.</c> 
''' </summary>
Public Enum TornadoBarShadingType
    ''' <summary>
    ''' None is 1, Left 2 and Right 3. TornadoBarEnd uses Right 1 and Left 2, so the two enums
    ''' agree on Left but not on Right. A value cast from one to the other therefore does not
    ''' keep its side.
    ''' </summary>
    TornadoBarShadeNone = 1					    ' Shadow type set to none and nothing will be shaded.
    TornadoBarShadeLeft					                ' Only the shadow at the left end of the tornado bar will be shaded.
    TornadoBarShadeRight					            ' Only the shadow at the right end of the tornado bar will be shaded.
End Enum

''' <summary>
''' Flags used to describe conditions to trigger updates of the GraphBuilder.
''' </summary>
<System.Flags()>
Public Enum UpdateFlags
    ''' <summary>
    ''' Indicates if the image has changed.
    ''' </summary>
    ImageChanged = 1

    ''' <summary>
    ''' Indicates if an error has been displayed.
    ''' </summary>
    ErrorDisplayed = 2

    ''' <summary>
    ''' Indicates if the information panel has changed.
    ''' </summary>
    InfoPanelChanged = 4

    ''' <summary>
    ''' Indicates if an ExternalChange event has to be raised.
    ''' </summary>
    RaiseExternalChangeEvent = 8
End Enum
