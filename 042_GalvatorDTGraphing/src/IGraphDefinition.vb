Imports System.ComponentModel
Imports Galvator.DT.Core

''' <summary>
''' ENUM for automatic binning of a distribution
''' </summary>
Public Enum HistogramOverlayMode As Byte
    ''' <summary>
    ''' Byte-backed, so every member must fit in 0 to 255. Automatic is 0, so any field that is
    ''' never assigned reads as Automatic.
    ''' </summary>
    Automatic = 0
    SingleHistogram
    SingleHistogramWithAdjustedLimits
    IndependentHistograms
End Enum

''' <summary>
''' ENUM for interpolation method in a histogram
''' </summary>
''' <remarks>
''' See MOUS-210-001 for details
''' Only value currently supported is basic "SplineFit" option.
'''No variants on that option are defined and none are allowed
''' </remarks>
Public Enum HistogramInterpolationMethod As Byte
    ''' <summary>
    ''' Members after None take consecutive values (LinkedMidpoints 1, SplineFit 2). Inserting a
    ''' member ahead of SplineFit renumbers it.
    ''' </summary>
    None = 0
    LinkedMidpoints
    SplineFit
End Enum

''' <summary>
''' ENUM for type of delimiter shading
''' </summary>
Public Enum DelimiterShadingStyle As Byte
    ''' <summary>
    ''' None is 0, so an unassigned DelimiterShadingStyle means no shading.
    ''' </summary>
    None = 0
    OutsideDelimiters
    BetweenDelimiters
End Enum

''' <summary>
''' Enumeration for line widths
''' </summary>
Public Enum LineWidth As Byte
    ''' <summary>
    ''' Thin is 0 and so is the width of any unassigned style value.
    ''' </summary>
    Thin = 0
    Medium
    Thick
End Enum

''' <summary>
''' Enumeration for line styles
''' </summary>
Public Enum LineStyle As Byte
    ''' <summary>
    ''' Solid is 0. Dash, Dot and DashDot follow as 1, 2 and 3 by declaration order.
    ''' </summary>
    Solid = 0
    Dash
    Dot
    DashDot
End Enum

''' <summary>
''' None is 255 rather than 0, so a zeroed DrawingStyle field reads as Points, not None. A check for
''' "no drawing" must compare against None, not zero.
''' </summary>
Public Enum DrawingStyle As Byte
    ''' <summary>
    ''' A member declared directly after None without its own value would take 256, which does not
    ''' fit in Byte.
    ''' </summary>
    None = &HFF

    ''' <summary>
    ''' Values 0 to 3 are set explicitly, so reordering these members does not change their numbers.
    ''' </summary>
    Points = 0

    Line = 1

    Bars = 2

    Solid = 3
    PathSnapped = 4
    BoxAndWhisker = 5
    BNW_DashPatterns = 6
End Enum

''' <summary>
''' Enumeration for fill styles
''' </summary>
Public Enum FillStyle As Byte
    ''' <summary>
    ''' SolidColor is 0, the fill of any unassigned style value.
    ''' </summary>
    SolidColor = 0
    GradientColor
    Hatched
End Enum

''' <summary>
''' Represents a set of styles applying to both curves and tornado "bars".
''' </summary>
''' <remarks>
''' Primarily a curve style override object.  Does not NECESSARILY have a
''' connection to an actual curve.  Provides a default for all instance styles
''' if the associate is NULL.
''' Port of IPXGraphCurveStyle
''' </remarks>
Public Interface IGraphCurveDrawingStyle
    Inherits IXtendableType, IDeepCloneable(Of IGraphCurveDrawingStyle),
        IMergeable(Of IGraphCurveDrawingStyle)
    ''' <summary>
    ''' previously IPXGraphCurveStyle::AreBarsFilled
    ''' </summary>
    ReadOnly Property AreBarsFilled() As Boolean
    ''' <summary>
    ''' previously IPXGraphCurveStyle::AreDataPointsFilled
    ''' </summary>
    ReadOnly Property AreDataPointsFilled() As Boolean
    ''' <summary>
    ''' previously IPXGraphCurveStyle::BarFillPercentage
    ''' </summary>
    ReadOnly Property BarFillPercentage() As Integer
    ''' <summary>
    ''' previously IPXGraphCurveStyle::DataPointFillPercentage
    ''' </summary>
    ReadOnly Property DataPointFillPercentage() As Integer
    ''' <summary>
    ''' previously IPXGraphCurveStyle::DrawingStyle
    ''' </summary>
    ReadOnly Property DrawingStyle() As DrawingStyle
    ''' <summary>
    ''' previously IPXGraphCurveStyle::FillStyle
    ''' </summary>
    ReadOnly Property FillStyle() As FillStyle
    ''' <summary>
    ''' No longer called create, all four forms of "create" now handled via a single clone function. 
    ''' previously IPXGraphCurveStyle::Create (Which was OBV a lie)
    ''' </summary>
    Function Clone() As IGraphCurveDrawingStyle
    ''' <summary>
    ''' Version of Clone() that allows for changes  - does NOT assume you cannot trust the sources values
    ''' </summary>
    ''' <param name="changedValues">changes </param>
    ''' <returns>A clean clone</returns>
    Function Clone(changedValues As IDrawingStyleValues) As IGraphCurveDrawingStyle

    ''' <summary>
    ''' accessable immutable values - immutable must be copied to be changed
    ''' per PX: IPXGraphCurveStyle::GetValues
    ''' </summary>
    Function GetValues() As IDrawingStyleValues
    ''' <summary>
    ''' Per MOUS-210-001
    ''' </summary>
    ReadOnly Property HistogramInterpolationMethod() As HistogramInterpolationMethod
    ''' <summary>
    ''' Per MOUS-210-001
    ''' </summary>
    ReadOnly Property HistogramSplineBreaks() As Integer
    ''' <summary>
    ''' previously IPXGraphCurveStyle::LineStyle
    ''' </summary>
    ReadOnly Property LineStyle() As LineStyle
    ''' <summary>
    ''' previously IPXGraphCurveStyle::LineWidth
    ''' </summary>
    ReadOnly Property LineWidth() As LineWidth
    ''' <summary>
    ''' previously IPXGraphCurveStyle::PrimaryAreaColor
    ''' </summary>
    ReadOnly Property PrimaryAreaColor() As Color
    ''' <summary>
    ''' previously IPXGraphCurveStyle::SecondaryAreaColor
    ''' </summary>
    ReadOnly Property SecondaryAreaColor() As Color
End Interface

''' <summary>
''' Represents a set of styles applying to both curves and tornado "bars".
''' </summary>
''' <remarks>
''' Primarily a curve style override object.  Does not NECESSARILY have a
''' connection to an actual curve.  Provides a default for all instance styles
''' if the associate is NULL.
''' </remarks>
Public Interface IDrawingStyleValues
    Inherits IXtendableType
    ''' <summary>
    ''' set to true if the bars of a filled tornado (Backfilled/Foreground) are filled
    ''' previously IPXGraphCurveStyle::AreBarsFilled
    ''' </summary>
    Property AreBarsFilled() As Boolean
    ''' <summary>
    ''' this is flag indicating that a a datapoint should be filled
    ''' previously IPXGraphCurveStyle::AreDataPointsFilled
    ''' </summary>
    Property AreDataPointsFilled() As Boolean
    ''' <summary>
    ''' previously IPXGraphCurveStyle::BarFillPercentage
    ''' </summary>
    Property BarFillPercentage() As Integer
    ''' <summary>
    ''' previously IPXGraphCurveStyle::DataPointFillPercentage
    ''' </summary>
    Property DataPointFillPercentage() As Integer
    ''' <summary>
    ''' previously IPXGraphCurveStyle::DrawingStyle
    ''' </summary>
    Property DrawingStyle() As DrawingStyle
    ''' <summary>
    ''' previously IPXGraphCurveStyle::FillStyle
    ''' </summary>
    Property FillStyle() As FillStyle

    ''' <summary>
    ''' Per MOUS-210-001
    ''' </summary>
    Property HistogramInterpolationMethod() As HistogramInterpolationMethod
    ''' <summary>
    ''' Per MOUS-210-001
    ''' </summary>
    Property HistogramSplineBreaks() As Integer
    ''' <summary>
    ''' previously IPXGraphCurveStyle::LineStyle
    ''' </summary>
    Property LineStyle() As LineStyle
    ''' <summary>
    ''' previously IPXGraphCurveStyle::LineWidth
    ''' </summary>
    Property LineWidth() As LineWidth
    ''' <summary>
    ''' previously IPXGraphCurveStyle::PrimaryAreaColor
    ''' </summary>
    Property PrimaryAreaColor() As Color
    ''' <summary>
    ''' previously IPXGraphCurveStyle::SecondaryAreaColor
    ''' </summary>
    Property SecondaryAreaColor() As Color
End Interface
''' <summary>
''' GrDef core interface - read only collection
''' </summary>
Public Interface ICurveCollection
    Inherits IReadOnlyCollection(Of ICurve)
    ''' <summary>
    ''' Returns the curve with a given ID.  Throws an exception if not found.
    ''' previously IPXCurveCollection::GetCurve
    ''' </summary>
    ''' <param name="curveID"></param>
    Function GetCurve(ByVal curveID As Guid) As ICurve
    ''' <summary>
    ''' previously IPXCurveCollection::IsCurvePresent
    ''' </summary>
    ''' <param name="curveID"></param>
    Function IsCurvePresent(ByVal curveID As Guid) As Boolean
End Interface
