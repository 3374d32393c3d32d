Imports System.Xml.Serialization
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing.Layout

''' <summary>
''' These styles apply to both curves and tornado "bars."
''' </summary>
Public Structure DrawingStyleValues : Implements IDrawingStyleValues
    ''' <summary>
    ''' As a Structure, assigning or passing DrawingStyleValues copies every field. Once boxed
    ''' as IDrawingStyleValues, setting properties through the interface changes only the boxed
    ''' copy, not the variable it came from.
    ''' </summary>
    Public Property AreBarsFilled As Boolean Implements IDrawingStyleValues.AreBarsFilled
    Public Property AreDataPointsFilled() As Boolean Implements IDrawingStyleValues.AreDataPointsFilled
    ''' <summary>
    ''' No range is enforced on either percentage. Any Integer, including negative values or
    ''' values above 100, is stored as given.
    ''' </summary>
    Public Property BarFillPercentage() As Integer Implements IDrawingStyleValues.BarFillPercentage
    Public Property DataPointFillPercentage() As Integer Implements IDrawingStyleValues.DataPointFillPercentage
    ''' <summary>
    ''' A new instance starts at 0, which is DrawingStyle.Points, not None.
    ''' </summary>
    Public Property DrawingStyle() As DrawingStyle Implements IDrawingStyleValues.DrawingStyle
    Public Property FillStyle() As FillStyle Implements IDrawingStyleValues.FillStyle
    ''' <summary>
    ''' Defaults to None (0) for a new instance.
    ''' </summary>
    Public Property HistogramInterpolationMethod() As HistogramInterpolationMethod Implements IDrawingStyleValues.HistogramInterpolationMethod
    ''' <summary>
    ''' Starts at 0 and accepts any Integer, with no check against the interpolation method.
    ''' </summary>
    Public Property HistogramSplineBreaks() As Integer Implements IDrawingStyleValues.HistogramSplineBreaks
    Public Property LineStyle() As LineStyle Implements IDrawingStyleValues.LineStyle
    Public Property LineWidth() As LineWidth Implements IDrawingStyleValues.LineWidth
    ''' <summary>
    ''' Both colors default to Color.Empty, which reports IsEmpty and is distinct from
    ''' transparent black.
    ''' </summary>
    Public Property PrimaryAreaColor() As Color Implements IDrawingStyleValues.PrimaryAreaColor
    Public Property SecondaryAreaColor() As Color Implements IDrawingStyleValues.SecondaryAreaColor
End Structure

''' <summary>
''' The bar border styles for bar charts.
''' </summary>
Friend Enum BarBorderStyle
    ''' <summary>
    ''' Surround the bar with the curve color.
    ''' </summary>
    SurroundWithCurveColor
    ''' <summary>
    ''' Surround the bar with foreground color and fill with curve color.
    ''' </summary>
    SurroundWithForegroundColor
    ''' <summary>
    ''' Open bottem with foreground color.
    ''' </summary>
    ForegroundColorWithOpenBottom
    ''' <summary>
    ''' Fill with curve color without border.
    ''' </summary>
    None
End Enum
''' <summary>
''' ENUM graph types
''' </summary>
Public Enum GraphType
    ''' <summary>
    ''' Distribution graph.
    ''' </summary>
    DistributionGraph
    ''' <summary>
    ''' Tornado chart object
    ''' </summary>
    TornadoGraph
    ''' <summary>
    ''' Scatter graph.
    ''' </summary>
    ScatterGraph
    ''' <summary>
    ''' Summary Trend graph
    ''' </summary>
    SummaryTrendGraph
    ''' <summary>
    ''' Summary Box Whisker graph
    ''' </summary>
    SummaryBoxWhiskerGraph
    ''' <summary>
    ''' Simple XY chart
    ''' </summary>
    LineGraph
    ''' <summary>
    ''' Tornado Sensitivity (Multi-Tornado) chart object
    ''' </summary>
    TornadoMultiGraph
    ''' <summary>
    ''' Summary Letter Value graph
    ''' </summary>
    SummaryLetterValueGraph
End Enum
''' <summary>
''' Internal histogram format
''' </summary>
Friend Enum HistogramFormat
    ''' <summary>
    ''' Relative frequency histogram
    ''' </summary>
    RelativeFrequency
    ''' <summary>
    ''' Density histogram
    ''' </summary>
    Density
End Enum
''' <summary>
''' Types of numeric formats used by PXG objects.
''' </summary>
Friend Enum NumberFormatStyle
    ''' <summary>
    ''' General number representation.  Choses time or date automatically if needed.
    ''' </summary>
    General
    ''' <summary>
    ''' Fixed displays the value with two decimal places.
    ''' </summary>
    Fixed
    ''' <summary>
    ''' Currency displayed when applicable
    ''' </summary>
    CurrencyWhenApplicable
    ''' <summary>
    ''' Yearly format.
    ''' </summary>
    DateYear
    ''' <summary>
    ''' Daily format.
    ''' </summary>
    DateDay
    ''' <summary>
    ''' Time format.
    ''' </summary>
    DateMinutes
    ''' <summary>
    ''' Time format to the second.
    ''' </summary>
    DateSeconds
    ''' <summary>
    ''' currency always displayed
    ''' </summary>
    ''' <remarks>
    ''' used for labeling, in the future perhaps should be a
    ''' separate property that can be linked to normal number
    ''' representation independant of whether it would normally
    ''' be represented in a certain manner
    ''' </remarks>
    CurrencyAlways
End Enum
