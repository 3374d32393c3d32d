' Wraps a Graph object so that COM automation clients can work with it. The class forwards
' appearance, axis, curve, delimiter, marker, legend, title and summary-graph settings to that
' graph, and can export it to a file, the clipboard, a worksheet shape or a native Excel chart.
' Members that apply only to one kind of graph go through private typed accessors. These check
' m_UGraph.GraphType, throw InvalidOperationException on a mismatch, and otherwise return the same
' graph as the needed subtype. Curve indexes are shifted by g_BaseIndex, while marker and
' legend-statistic indexes are treated as 1-based. CalculateManually runs on construction, after
' every axis scale change and before histogram binning is read.
#Region " Imports "
Imports Galvator.Risk.Main

Imports Galvator.DT.Graphing
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Imports sysXls = Microsoft.Office.Interop.Excel

Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Linq
#End Region

''' <summary>
''' AutoDual gives COM clients a dual class interface. The Equals and GetHashCode overrides below
''' exist only so that ComVisible(False) can keep them off that interface; they simply defer to the
''' base class.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True), _
      System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskGraph

#Region " Class Variables "
    ''' <summary>
    ''' The single wrapped graph, set once in the constructor. Every public member reads or writes
    ''' through it.
    ''' </summary>
    Private m_UGraph As Graph
#End Region

#Region " Public Constructors & Formal Interfaces "
    ''' <summary>
    ''' Friend, so wrappers are created only from inside this assembly. The graph is recalculated as
    ''' soon as it is stored, so the wrapper starts from a calculated graph.
    ''' </summary>
    Friend Sub New(ByVal p_UGraph As Graph)
        m_UGraph = p_UGraph

        m_UGraph.CalculateManually()
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

#End Region


    ''' <summary>Exports an image of the graph to an image format such as PNG.</summary>
    ''' <param name="p_FileName">The name of the file to which you want to export the image.</param>
    ''' <param name="p_ImageFormat">The desired image file format (PNG or BMP).</param>
    ''' <param name="p_Width">Pixel width of image.</param>
    ''' <param name="p_Height">Pixel height of image.</param>
    Public Sub ImageToFile(ByVal p_FileName As String, ByVal p_ImageFormat As RiskImageFormat, Optional ByVal p_Width As Integer = 600, Optional ByVal p_Height As Integer = 400)

        ' The RiskImageFormat value is converted with CType straight to ImageFileFormat, so it
        ' depends on the two enums sharing numeric values. Nothing is checked here, and any other
        ' value is passed on unchanged.
        m_UGraph.SaveImageFile(p_FileName, CType(p_ImageFormat, ImageFileFormat), p_Width, p_Height, False)
    End Sub

    ''' <summary>Copies an image of the graph to Windows clipboard</summary>
    ''' <param name="p_ImageFormat">Format to use for image (BMP or Metafile).</param>
    ''' <param name="p_Width">Width of image to be created</param>
    ''' <param name="p_Height">Height of image to be created</param>
    Public Sub ImageToClipboard(ByVal p_ImageFormat As RiskImageFormat, ByVal p_Width As Integer, ByVal p_Height As Integer)

        Dim l_Format As ImageClipboardFormat

        ' Only BMP and Metafile have a clipboard format. Any other value, such as one valid only
        ' for files, throws ArgumentException before the graph is touched.
        Select Case p_ImageFormat
            Case RiskImageFormat.BMP : l_Format = ImageClipboardFormat.Bitmap
            Case RiskImageFormat.Metafile : l_Format = ImageClipboardFormat.Metafile
            Case Else : Throw New ArgumentException("ImageFormat")
        End Select

        m_UGraph.CopyToClipoard(l_Format, False, p_Width, p_Height, False)
    End Sub

    Public Function ImageToWorksheet( _
                            ByVal p_Worksheet As sysXls.Worksheet, _
                            ByVal p_ImageFormat As RiskImageFormat, _
                            ByVal p_Left As Double, ByVal p_Top As Double, _
                            ByVal p_Width As Double, ByVal p_Height As Double) _
                        As sysXls.Shape

        ' The Double placement values are narrowed to Single for the RectangleF. The actual shape
        ' creation is left to MakeExcelShapeContainingGraph, which receives the shared g_Context.
        Return MakeExcelShapeContainingGraph( _
                            g_Context, p_Worksheet, _
                            New System.Drawing.RectangleF(p_Left, p_Top, p_Width, p_Height), _
                            m_UGraph, False, p_ImageFormat)
    End Function

    Public Function ChartInExcelFormat(ByVal p_Placement As RiskChartInExcelPlacement, _
                        Optional ByVal p_CustomLocation As sysXls.Range = Nothing)

        ' The placement and the custom range must agree. SpecificCell with no range throws
        ' ArgumentNullException, and any other placement given a range throws
        ' ArgumentOutOfRangeException. The function has no declared return type, so COM callers
        ' get back whatever ChartInExcel returns, as an Object.
        CheckEnumeration.ChartInExcelPlacement(p_Placement, "ChartInExcelPlacement")
        If p_Placement = RiskChartInExcelPlacement.SpecificCell Then
            If p_CustomLocation Is Nothing Then Throw New ArgumentNullException("p_CustomLocation", "A custom location should be specified if p_Placement is set to SpecificCell.")
        Else
            If Not (p_CustomLocation Is Nothing) Then Throw New ArgumentOutOfRangeException("p_CustomLocation", "A custom location can't be specified unless p_Placement is set to SpecificCell.")
        End If

        ' The display format is always forced to a native Excel chart; callers choose only the
        ' placement and the location.
        Dim l_Options As ChartInExcelOptions = New ChartInExcelOptions(g_Context, True)
        l_Options.DisplayFormat = ChartInExcelDisplayFormat.ExcelNativeChart
        l_Options.Placement = p_Placement
        l_Options.CustomLocation = p_CustomLocation
        Return m_UGraph.ChartInExcel(l_Options, False)
    End Function

    ''' <summary>
    ''' Exposes the underlying Graph untyped, as Object, which lets a caller reach members this
    ''' wrapper does not forward.
    ''' </summary>
    Public ReadOnly Property UGraph()
        Get
            Return m_UGraph
        End Get
    End Property

    Public Property BackgroundColor() As System.Drawing.Color
        Get
            Return m_UGraph.BackgroundColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_UGraph.BackgroundColor = Value
        End Set
    End Property

    Public Property ForegroundColor() As System.Drawing.Color
        Get
            Return m_UGraph.ForegroundColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_UGraph.ForegroundColor = Value
        End Set
    End Property

    Public Property PlotAreaColor() As System.Drawing.Color
        Get
            Return m_UGraph.PlotArea.Color
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_UGraph.PlotArea.Color = Value
        End Set
    End Property

    ReadOnly Property ErrorText() As String
        Get
            Return m_UGraph.ErrorText
        End Get
    End Property

    Public Sub DefineNumberFormatting(Optional ByVal p_DimensionlessStatisticFormat As String = "", Optional ByVal p_DimensionedXStatisticFormat As String = "", Optional ByVal p_DimensionedYStatisticFormat As String = "", Optional ByVal p_DateStatisticFormat As String = "")
        ' All four usages are assigned on every call. Omitted arguments are written as empty
        ' strings rather than left alone, so DefineNumberFormatting("0.00") sets the dimensionless
        ' format and resets the other three to "".
        m_UGraph.NumberFormat(NumberFormatUsage.StatisticDimensionless) = p_DimensionlessStatisticFormat
        m_UGraph.NumberFormat(NumberFormatUsage.StatisticXDimensioned) = p_DimensionedXStatisticFormat
        m_UGraph.NumberFormat(NumberFormatUsage.StatisticYDimensioned) = p_DimensionedYStatisticFormat
        m_UGraph.NumberFormat(NumberFormatUsage.StatisticDate) = p_DateStatisticFormat
    End Sub

    ''' <summary>
    ''' Valid only for distribution graphs. The getter reads DistributionDisplayFormat_Resolved
    ''' while the setter writes DistributionDisplayFormat, so the value read goes through a
    ''' different member than the one written.
    ''' </summary>
    Public Property DistributionDisplayFormat() As RiskDistributionDisplayFormat
        Get
            Return DistributionGraph.DistributionDisplayFormat_Resolved
        End Get
        Set(ByVal Value As RiskDistributionDisplayFormat)
            DistributionGraph.DistributionDisplayFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Like the display format, this is valid only for distribution graphs, because the
    ''' DistributionGraph accessor throws for every other type.
    ''' </summary>
    Public Property DistributionSecondaryAxis() As RiskDistributionSecondaryAxisOverlay
        Get
            Return DistributionGraph.SecondaryAxisDisplay
        End Get
        Set(ByVal Value As RiskDistributionSecondaryAxisOverlay)
            DistributionGraph.SecondaryAxisDisplay = Value
        End Set
    End Property

    ''' <summary>
    ''' NaN for either bound and -1 for the bin count mean automatic. The bounds first pass through
    ''' ProcessIncomingDoubleValue, and the NaN test is made on the result. For example,
    ''' HistogramChangeBinning(0, 100) sets fixed bounds of 0 and 100 and makes the bin count
    ''' automatic. OverlayMode is always assigned, so leaving it out resets it to Automatic.
    ''' </summary>
    Public Sub HistogramChangeBinning(Optional ByVal p_Minimum As Double = Double.NaN, Optional ByVal p_Maximum As Double = Double.NaN, Optional ByVal p_NumBins As Integer = -1, Optional ByVal p_OverlayMode As RiskHistogramOverlayMode = RiskHistogramOverlayMode.Automatic)
        p_Minimum = ProcessIncomingDoubleValue(p_Minimum)
        p_Maximum = ProcessIncomingDoubleValue(p_Maximum)

        With DistributionGraph.HistogramOptions
            If System.Double.IsNaN(p_Minimum) Then
                .MinimumIsAutomatic = True
            Else
                .Minimum = p_Minimum
            End If

            If System.Double.IsNaN(p_Maximum) Then
                .MaximumIsAutomatic = True
            Else
                .Maximum = p_Maximum
            End If

            If p_NumBins = -1 Then
                .NumBinsIsAutomatic = True
            Else
                .NumBins = p_NumBins
            End If

            .OverlayMode = p_OverlayMode
        End With
    End Sub

    Public Sub HistogramGetBinning(Optional ByRef p_Minimum As Double = Double.NaN, Optional ByRef p_Maximum As Double = Double.NaN, Optional ByRef p_NumBins As Integer = -1, Optional ByRef p_OverlayMode As RiskHistogramOverlayMode = RiskHistogramOverlayMode.Automatic)
        ' The graph is recalculated before the options are read. Values are returned whether or
        ' not they are automatic, and the overlay returned is OverlayMode_Actual rather than the
        ' mode that was requested. The ByRef optionals hand the values back to the caller.
        m_UGraph.CalculateManually()
        With DistributionGraph.HistogramOptions
            p_Minimum = ProcessOutgoingDoubleValue(.Minimum)
            p_Maximum = ProcessOutgoingDoubleValue(.Maximum)
            p_NumBins = .NumBins
            p_OverlayMode = .OverlayMode_Actual
        End With
    End Sub

#Region "  CURVES  "

    ''' <summary>
    ''' Counts only curves that have a data source. InternalCurve uses the same count as its upper
    ''' bound.
    ''' </summary>
    ReadOnly Property CurveCount() As Integer
        Get
            Return m_UGraph.Curves.CountWithDataSource
        End Get
    End Property

    ''' <summary>
    ''' This is the default property, so graph(i) reads or writes the colour of curve i. Both Color
    ''' and AutomaticColor are set.
    ''' </summary>
    Default Public Property CurveColor(ByVal p_Index As Integer) As System.Drawing.Color
        Get
            Return InternalCurve(p_Index).Color
        End Get
        Set(ByVal Value As System.Drawing.Color)
            With InternalCurve(p_Index)
                ' FormattingIsAutomatic is captured before the colours are assigned and forced
                ' back to True afterwards if it was True, so a curve on automatic formatting stays
                ' on it.
                Dim l_AutoFormat As Boolean = .FormattingIsAutomatic
                .Color = Value
                .AutomaticColor = Value
                If l_AutoFormat Then .FormattingIsAutomatic = True
            End With
        End Set
    End Property

    Property CurveDescription(ByVal p_Index As Integer) As String
        Get
            Return InternalCurve(p_Index).Description
        End Get
        Set(ByVal Value As String)
            InternalCurve(p_Index).Description = Value
        End Set
    End Property

    ''' <summary>Explicitly sets the drawing style of the specified curve.</summary>
    ''' <param name = "p_Index">The 1 based index of the curve. If you specify an
    ''' invalid index an ArgumentOutOf RangeException will be thrown.
    ''' </param>
    Public Sub CurveChangeStyle( _
                    ByVal p_Index As Integer, _
                    ByVal p_PreferredDrawingStyle As RiskDrawingStyle, _
                    Optional ByVal p_PointStyle As RiskPointStyle = RiskPointStyle.None, _
                    Optional ByVal p_LineStyle As RiskLineStyle = RiskLineStyle.None, _
                    Optional ByVal p_LineWidth As RiskLineWidth = RiskLineWidth.None, _
                    Optional ByVal p_FillStyle As RiskFillStyle = RiskFillStyle.None, _
                    Optional ByVal p_HatchStyle As RiskHatchStyle = RiskHatchStyle.None)

        With InternalCurve(p_Index)
            ' The drawing style is always applied. Each remaining style is applied only when it is
            ' not None, so None means leave the current setting unchanged. The hatch style is
            ' written through HatchStyle_Int.
            .PreferredDrawingStyle = p_PreferredDrawingStyle
            If p_PointStyle <> RiskPointStyle.None Then .PointStyle = p_PointStyle
            If p_LineStyle <> RiskLineStyle.None Then .LineStyle = p_LineStyle
            If p_LineWidth <> RiskLineWidth.None Then .LineWidth = p_LineWidth
            If p_FillStyle <> RiskFillStyle.None Then .FillStyle = p_FillStyle
            If p_HatchStyle <> RiskHatchStyle.None Then .HatchStyle_Int = p_HatchStyle
        End With
    End Sub

#End Region

#Region "  AXES  "

    Public Property AxisVisible(ByVal p_Axis As RiskAxis) As Boolean
        Get
            ' Only X and Y are accepted; any other RiskAxis value makes InternalAxis throw
            ' ArgumentOutOfRangeException.
            Return InternalAxis(p_Axis).DisplayAxis(True)
        End Get
        Set(ByVal Value As Boolean)
            InternalAxis(p_Axis).DisplayAxis(True) = Value
        End Set
    End Property

    Public Property AxisTitle(ByVal p_Axis As RiskAxis) As String
        Get
            Return InternalAxis(p_Axis).TitleText
        End Get
        Set(ByVal Value As String)
            InternalAxis(p_Axis).TitleText = Value
        End Set
    End Property

    Public Sub AxisChangeScale(ByVal p_Axis As RiskAxis, ByVal p_Minimum As Double, ByVal p_Maximum As Double, Optional ByVal p_ScaleFactor As RiskScalingFactor = RiskScalingFactor.None, Optional ByVal p_NumTicks As Integer = 0)
        ' The minimum must be strictly below the maximum, so (5, 5) throws. A tick count of 0
        ' means automatic and a negative count throws. Log scaling is switched off, and the graph
        ' is recalculated after the axis is changed.
        If p_Minimum >= p_Maximum Then Throw New ArgumentException("Minimum/Maximum")
        If p_NumTicks < 0 Then Throw New ArgumentOutOfRangeException("NumTicks")

        With InternalAxis(p_Axis)
            .LogScale = False
            .Minimum = p_Minimum
            .Maximum = p_Maximum
            .ScaleFactor = p_ScaleFactor
            If p_NumTicks = 0 Then .NumTicksIsAutomatic = True Else .NumTicks = p_NumTicks
        End With

        m_UGraph.CalculateManually()
    End Sub

    Public Sub AxisChangeScaleLog(ByVal p_Axis As RiskAxis, ByVal p_Minimum As Double, ByVal p_Maximum As Double, Optional ByVal p_ScaleFactor As RiskScalingFactor = RiskScalingFactor.None)
        ' Uses the same strict minimum-below-maximum check as the linear version. It turns log
        ' scaling on and always makes the tick count automatic, since this method takes no tick
        ' count.
        If p_Minimum >= p_Maximum Then Throw New ArgumentException("Minimum/Maximum")
        With InternalAxis(p_Axis)
            .LogScale = True
            .Minimum = p_Minimum
            .Maximum = p_Maximum
            .ScaleFactor = p_ScaleFactor
            .NumTicksIsAutomatic = True
        End With
        m_UGraph.CalculateManually()
    End Sub

    ''' <summary>Accesses information about axis scaling.</summary>
    Public Sub AxisGetScale(ByVal p_Axis As RiskAxis, _
                    Optional ByRef p_Minimum As Double = Double.NaN, _
                    Optional ByRef p_Maximum As Double = Double.NaN, _
                    Optional ByRef p_ScaleFactor As RiskScalingFactor = RiskScalingFactor.None, _
                    Optional ByRef p_NumTicks As Integer = -1)
        ' Reads the stored axis values without recalculating first, unlike HistogramGetBinning.
        ' NumTicks is returned even when it is automatic.
        With InternalAxis(p_Axis)
            p_Minimum = .Minimum
            p_Maximum = .Maximum
            p_ScaleFactor = .ScaleFactor
            p_NumTicks = .NumTicks
        End With
    End Sub

#End Region

#Region " Delimiters "

    Public Property DelimitersVisible() As Boolean
        Get
            ' This member tests for a missing delimiter collection rather than checking GraphType,
            ' so it works on any graph that has delimiters. Where there are none, it raises the
            ' same InvalidOperationException as the typed accessors.
            If m_UGraph.Delimiters Is Nothing Then ThrowBadGraphTypeException()
            Return m_UGraph.Delimiters.Visible
        End Get
        Set(ByVal Value As Boolean)
            If m_UGraph.Delimiters Is Nothing Then ThrowBadGraphTypeException()
            m_UGraph.Delimiters.Visible = Value
        End Set
    End Property

    Property DelimitersNumTrackedCurves() As Integer
        Get
            ' Dispatches on the graph type because distribution and scatter graphs keep their
            ' tracked-curve count in different delimiter classes. Every other type throws.
            Select Case m_UGraph.GraphType
                Case GraphType.DistributionGraph
                    Return DistributionDelimiters.NumDelimitedCurves
                Case GraphType.ScatterGraph
                    Return ScatterDelimiters.NumDelimitedCurves
                Case Else
                    Throw New InvalidOperationException("Property or method does not apply to this type of graph.")
            End Select
        End Get
        Set(ByVal value As Integer)
            Select Case m_UGraph.GraphType
                Case GraphType.DistributionGraph
                    DistributionDelimiters.NumDelimitedCurves = value
                Case GraphType.ScatterGraph
                    ScatterDelimiters.NumDelimitedCurves = value
                Case Else
                    Throw New InvalidOperationException("Property or method does not apply to this type of graph.")
            End Select
        End Set
    End Property

    Public Property DelimitersShadingStyle() As RiskDelimiterShadingStyle
        Get
            ' Valid only for distribution graphs, through the DistributionDelimiters accessor.
            Return DistributionDelimiters.ShadingStyle
        End Get
        Set(ByVal Value As RiskDelimiterShadingStyle)
            DistributionDelimiters.ShadingStyle = Value
        End Set
    End Property

    Public Sub DelimitersChangePosition(ByVal p_ValueType As RiskDelimiterValueType, ByVal p_Value1 As Double, ByVal p_Value2 As Double)
        ' Both values pass through FitLib.TranslateFromFitLibDouble before they are used.
        p_Value1 = FitLib.TranslateFromFitLibDouble(p_Value1)
        p_Value2 = FitLib.TranslateFromFitLibDouble(p_Value2)

        ' The value type also decides which kind of graph is required. XValues and PValues need a
        ' distribution graph, and XYValues needs a scatter graph with Value1 as X and Value2 as Y.
        ' A mismatch throws InvalidOperationException from the accessor.
        Select Case p_ValueType
            Case RiskDelimiterValueType.XValues
                DistributionDelimiters.SetXValues(p_Value1, p_Value2)
            Case RiskDelimiterValueType.PValues
                DistributionDelimiters.SetPValues(p_Value1, p_Value2, Nothing)
            Case RiskDelimiterValueType.XYValues
                ScatterDelimiters.XValue = p_Value1
                ScatterDelimiters.YValue = p_Value2
            Case Else
                Throw New ArgumentOutOfRangeException("ValueType")
        End Select
    End Sub

#End Region

#Region " Markers "

    ReadOnly Property MarkerCount() As Integer
        Get
            ' Markers are reached without any graph-type check, so all the marker members work on
            ' any graph.
            Return m_UGraph.Markers.Count
        End Get
    End Property

    Public Property MarkerNumTrackedCurves() As Integer
        Get
            Return m_UGraph.Markers.NumMarkedCurves
        End Get
        Set(ByVal Value As Integer)
            m_UGraph.Markers.NumMarkedCurves = Value
        End Set
    End Property

    Public ReadOnly Property MarkerName(ByVal p_MarkerIndex As Integer) As String
        Get
            ' The index is 1-based because GetMarkerDefinition subtracts 1 from numeric arguments.
            Return GetMarkerDefinition(p_MarkerIndex).InternalName
        End Get
    End Property

    ''' <summary>
    ''' The parameter has no declared type, so either a marker name (a String) or a 1-based index is
    ''' accepted.
    ''' </summary>
    Public Property MarkerEnabled(ByVal p_MarkerIndexOrName) As Boolean
        Get
            Return GetMarkerDefinition(p_MarkerIndexOrName).Enabled
        End Get
        Set(ByVal Value As Boolean)
            GetMarkerDefinition(p_MarkerIndexOrName).Enabled = Value
        End Set
    End Property

    Public Sub MarkerRedefine(ByVal p_MarkerIndexOrName As Object, ByVal p_Value As Double, Optional ByVal p_Text As String = "")
        ' The value is translated just as the delimiter positions are. The text defaults to an
        ' empty string.
        p_Value = FitLib.TranslateFromFitLibDouble(p_Value)
        GetMarkerDefinition(p_MarkerIndexOrName).Redefine(p_Value, p_Text)
    End Sub

#End Region

#Region " Legend "

    Public Property LegendView() As RiskGraphLegendView
        Get
            ' A graph without a legend reports NotDisplayed. Otherwise the legend's active view
            ' string is mapped back to the enum.
            If m_UGraph.Legend Is Nothing Then
                Return RiskGraphLegendView.NotDisplayed
            Else
                Return GraphLegendViewStringToEnum(m_UGraph.Legend.InfoPanelActiveView)
            End If
        End Get
        Set(ByVal Value As RiskGraphLegendView)
            ' Grid views are rejected in every case. When there is no legend, only NotDisplayed is
            ' accepted and it changes nothing. Otherwise the enum is written as a view string; for
            ' example, LegendWithStatistics becomes "StatsLegend".
            If (Value = RiskGraphLegendView.GridData) Or (Value = RiskGraphLegendView.GridStatistics) Then
                Throw New ArgumentException("Grid legend views are not allowed in automation graphs.")
            ElseIf m_UGraph.Legend Is Nothing Then
                If Value <> RiskGraphLegendView.NotDisplayed Then Throw New InvalidOperationException("Graph has no legend.")
            Else
                m_UGraph.Legend.InfoPanelActiveView = GraphLegendViewEnumToString(Value)
            End If
        End Set
    End Property

    ReadOnly Property LegendStatCount() As Integer
        Get
            ' Checks for a legend here, and GraphStandardLegend then also requires it to be a
            ' StandardLegend.
            If m_UGraph.Legend Is Nothing Then Throw New InvalidOperationException("Graph has no legend.")
            Return GraphStandardLegend.StatisticCount
        End Get
    End Property

    Public ReadOnly Property LegendStatName(ByVal p_Index As Integer) As String
        Get
            ' Converts the 1-based index to 0-based; range checking is left to the legend.
            Return GraphStandardLegend.StatisticInternalName(p_Index - 1)
        End Get
    End Property

    ''' <summary>Controls the visibility of the given legend statistic.</summary>
    ''' <remarks>
    ''' This property is for use only with standard legends on graphs (normal legend views
    ''' only--not grid views).
    ''' </remarks>
    Public Property LegendStatEnabled(ByVal p_NameOrIndex) As Boolean
        Get
            ' A String argument is looked up as a statistic name and anything else is taken as a
            ' 1-based index, both through ResolveGraphStandardLegendItem.
            Return GraphStandardLegend.StatisticEnabled(ResolveGraphStandardLegendItem(p_NameOrIndex))
        End Get
        Set(ByVal Value As Boolean)
            GraphStandardLegend.StatisticEnabled(ResolveGraphStandardLegendItem(p_NameOrIndex)) = Value
        End Set
    End Property

    ''' <summary>Redefines the user-defined legend statistic with the given internal name, setting its 
    '''value to that of the parameter p_Value.</summary>
    ''' <remarks>
    ''' This method is for use only with standard legends on graphs (normal legend views
    ''' only--not grid views).
    '''</remarks>
    '''<param name="p_NameOrIndex">The internal name or index of the statistic.</param>
    ''' <param name="p_Value">The value to which you want to redefine this statistic.</param>
    Public Sub LegendStatRedefine(ByVal p_NameOrIndex As Object, ByVal p_Value As Double)
        ' The value is translated in the same way as marker and delimiter values before the
        ' statistic is redefined.
        p_Value = FitLib.TranslateFromFitLibDouble(p_Value)
        GraphStandardLegend.StatisticRedefine(ResolveGraphStandardLegendItem(p_NameOrIndex), p_Value)
    End Sub

#End Region

#Region " Summary Graphs "

    Public Property SummaryCenterlineStatistic() As RiskSummaryGraphCenterlineStatistic
        Get
            ' Summary trend graphs and box-whisker graphs keep the centerline in separate classes,
            ' so the graph type picks which one to use. Every other type throws.
            Select Case m_UGraph.GraphType
                Case GraphType.SummaryTrendGraph : Return SummaryTrendGraph.CenterlineStatistic
                Case GraphType.SummaryBoxWhiskerGraph : Return SummaryBoxWhiskerGraph.CenterlineStatistic
                Case Else : Throw New InvalidOperationException("Property or method does not apply to this type of graph.")
            End Select
        End Get
        Set(ByVal Value As RiskSummaryGraphCenterlineStatistic)
            Select Case m_UGraph.GraphType
                Case GraphType.SummaryTrendGraph : SummaryTrendGraph.CenterlineStatistic = Value
                Case GraphType.SummaryBoxWhiskerGraph : SummaryBoxWhiskerGraph.CenterlineStatistic = Value
                Case Else : Throw New InvalidOperationException("Property or method does not apply to this type of graph.")
            End Select
        End Set
    End Property

    Public Property SummaryInnerRange() As RiskSummaryGraphRange
        Get
            ' The inner range maps to the trend graph's inner band or to the box-whisker graph's
            ' box.
            Select Case m_UGraph.GraphType
                Case GraphType.SummaryTrendGraph : Return SummaryTrendGraph.InnerBandRange
                Case GraphType.SummaryBoxWhiskerGraph : Return SummaryBoxWhiskerGraph.BoxRange
                Case Else : Throw New InvalidOperationException("Property or method does not apply to this type of graph.")
            End Select
        End Get
        Set(ByVal Value As RiskSummaryGraphRange)
            Select Case m_UGraph.GraphType
                Case GraphType.SummaryTrendGraph : SummaryTrendGraph.InnerBandRange = Value
                Case GraphType.SummaryBoxWhiskerGraph : SummaryBoxWhiskerGraph.BoxRange = Value
                Case Else : Throw New InvalidOperationException("Property or method does not apply to this type of graph.")
            End Select
        End Set
    End Property

    Public Property SummaryOuterRange() As RiskSummaryGraphRange
        Get
            ' The outer range maps to the trend graph's outer band or to the box-whisker graph's
            ' whiskers.
            Select Case m_UGraph.GraphType
                Case GraphType.SummaryTrendGraph : Return SummaryTrendGraph.OuterBandRange
                Case GraphType.SummaryBoxWhiskerGraph : Return SummaryBoxWhiskerGraph.WhiskerRange
                Case Else : Throw New InvalidOperationException("Property or method does not apply to this type of graph.")
            End Select
        End Get
        Set(ByVal Value As RiskSummaryGraphRange)
            Select Case m_UGraph.GraphType
                Case GraphType.SummaryTrendGraph : SummaryTrendGraph.OuterBandRange = Value
                Case GraphType.SummaryBoxWhiskerGraph : SummaryBoxWhiskerGraph.WhiskerRange = Value
                Case Else : Throw New InvalidOperationException("Property or method does not apply to this type of graph.")
            End Select
        End Set
    End Property

#End Region

    Property SummaryBoxPlotDisplayCenterlineValues() As Boolean
        Get
            ' Valid only for box-whisker graphs, because the accessor throws for every other type.
            Return SummaryBoxWhiskerGraph.DisplayCenterlineValues
        End Get
        Set(ByVal value As Boolean)
            SummaryBoxWhiskerGraph.DisplayCenterlineValues = value
        End Set
    End Property

    Property SummaryLetterValueCenterlineValues() As Boolean
        Get
            ' Valid only for letter-value summary graphs.
            Return SummaryLetterValueGraph.DisplayCenterlineLabel
        End Get
        Set(ByVal value As Boolean)
            SummaryLetterValueGraph.DisplayCenterlineLabel = value
        End Set
    End Property

    Public Property TitleMainText() As String
        Get
            ' The title is used without a null check, unlike the legend and delimiters.
            Return m_UGraph.Title.MainText
        End Get
        Set(ByVal Value As String)
            m_UGraph.Title.MainText = Value
        End Set
    End Property

    Public Property TitleDescriptionText() As String
        Get
            Return m_UGraph.Title.DescriptionText
        End Get
        Set(ByVal Value As String)
            m_UGraph.Title.DescriptionText = Value
        End Set
    End Property

#Region " Internal Properties & Methods "

    ''' <summary>
    ''' Each typed accessor checks GraphType and then returns the same m_UGraph, implicitly
    ''' converted to the subtype. A mismatch throws the shared InvalidOperationException.
    ''' </summary>
    Private ReadOnly Property DistributionGraph() As DistributionGraph
        Get
            If m_UGraph.GraphType <> GraphType.DistributionGraph Then ThrowBadGraphTypeException()
            Return m_UGraph
        End Get
    End Property

    Private ReadOnly Property SummaryBoxWhiskerGraph() As SummaryBoxWhiskerGraph
        Get
            If m_UGraph.GraphType <> GraphType.SummaryBoxWhiskerGraph Then ThrowBadGraphTypeException()
            Return m_UGraph
        End Get
    End Property

    Private ReadOnly Property SummaryTrendGraph() As SummaryTrendGraph
        Get
            If m_UGraph.GraphType <> GraphType.SummaryTrendGraph Then ThrowBadGraphTypeException()
            Return m_UGraph
        End Get
    End Property

    Private ReadOnly Property SummaryLetterValueGraph() As SummaryLetterValueGraph
        Get
            If m_UGraph.GraphType <> GraphType.SummaryLetterValueGraph Then ThrowBadGraphTypeException()
            Return m_UGraph
        End Get
    End Property

    Private ReadOnly Property InternalAxis(ByVal p_Axis As RiskAxis) As GraphAxis
        Get
            ' Maps the public axis enum to the graph's X or Y axis; any other value throws.
            Select Case p_Axis
                Case RiskAxis.X : Return m_UGraph.XAxis
                Case RiskAxis.Y : Return m_UGraph.YAxis
                Case Else : Throw New ArgumentOutOfRangeException("Axis")
            End Select
        End Get
    End Property

    Private Function InternalCurve(ByVal p_CurveIndex As Integer) As GraphCurve
        ' The caller's index is shifted by g_BaseIndex and then checked against 0 to CurveCount -
        ' 1. For example, if g_BaseIndex were 1 and three curves had data sources, indexes 1 to 3
        ' would map to 0 to 2, and 0 or 4 would throw.
        p_CurveIndex -= g_BaseIndex
        If p_CurveIndex < 0 Or p_CurveIndex > (Me.CurveCount - 1) Then Throw New ArgumentOutOfRangeException("CurveIndex")
        Return m_UGraph.Curves(p_CurveIndex)
    End Function

    Private ReadOnly Property DistributionDelimiters() As DistributionDelimiterCollection
        Get
            If m_UGraph.GraphType <> GraphType.DistributionGraph Then ThrowBadGraphTypeException()
            ' The shared Delimiters property is returned as the distribution collection type only
            ' after the graph type has been confirmed. ScatterDelimiters below does the same for
            ' scatter graphs.
            Return m_UGraph.Delimiters
        End Get
    End Property

    Private ReadOnly Property ScatterDelimiters() As ScatterDelimiters
        Get
            If m_UGraph.GraphType <> GraphType.ScatterGraph Then ThrowBadGraphTypeException()
            Return m_UGraph.Delimiters
        End Get
    End Property

    Private Sub ThrowBadGraphTypeException()
        ' Raises the same message that the Select Case branches elsewhere in the class throw
        ' inline.
        Throw New InvalidOperationException("Property or method does not apply to this type of graph.")
    End Sub

    Private Function GetMarkerDefinition(ByVal p_MarkerIndexOrName) As MarkerDefinition
        Dim l_ReturnValue As MarkerDefinition = Nothing
        Try
            ' A String is looked up by name. Anything else is converted to Integer and
            ' decremented, which makes it a 1-based index.
            If TypeOf p_MarkerIndexOrName Is String Then
                l_ReturnValue = m_UGraph.Markers.ItemByName(CType(p_MarkerIndexOrName, String))
            Else
                l_ReturnValue = m_UGraph.Markers.Item(CType(p_MarkerIndexOrName, Integer) - 1)
            End If
        Catch ex As Exception
            l_ReturnValue = Nothing
        End Try

        If l_ReturnValue Is Nothing Then Throw New ArgumentException("Marker does not exist.")
        Return l_ReturnValue
    End Function

    Private Function GraphLegendViewEnumToString(ByVal p_Value As RiskGraphLegendView) As String
        ' Converts the enum to the view string the legend stores. NotDisplayed and any unlisted
        ' value both become "None".
        Select Case p_Value
            Case RiskGraphLegendView.LegendWithoutStatistics : Return "Legend"
            Case RiskGraphLegendView.LegendWithStatistics : Return "StatsLegend"
            Case RiskGraphLegendView.GridStatistics : Return "Statistics"
            Case RiskGraphLegendView.GridData : Return "Data"
            Case RiskGraphLegendView.NotDisplayed : Return "None"
            Case Else : Return "None"
        End Select
    End Function

    Private Function GraphLegendViewStringToEnum(ByVal p_Value As String) As RiskGraphLegendView
        ' The comparison is case-insensitive through UCase. "None" and any unrecognised string
        ' fall through to NotDisplayed, so this is the inverse of GraphLegendViewEnumToString.
        Select Case UCase(p_Value)
            Case "LEGEND" : Return RiskGraphLegendView.LegendWithoutStatistics
            Case "STATSLEGEND" : Return RiskGraphLegendView.LegendWithStatistics
            Case "STATISTICS" : Return RiskGraphLegendView.GridStatistics
            Case "DATA" : Return RiskGraphLegendView.GridData
            Case Else : Return RiskGraphLegendView.NotDisplayed
        End Select
    End Function

    Private Function GraphStandardLegend() As StandardLegend
        ' Two separate checks give distinct messages, one for a missing legend and one for a
        ' legend that is not a StandardLegend.
        If m_UGraph.Legend Is Nothing Then Throw New InvalidOperationException("Graph has no legend.")
        If Not TypeOf m_UGraph.Legend Is StandardLegend Then Throw New InvalidOperationException("Graph legend does not support this method or property.")
        Return m_UGraph.Legend
    End Function

    Private Function ResolveGraphStandardLegendItem(ByVal p_Item) As Integer
        ' A name is passed to StatisticIndex and its result is used as given. Any other value goes
        ' through late-bound subtraction, so 3 becomes index 2, while the string "3" would be
        ' looked up as a name.
        If TypeOf p_Item Is String Then
            Return GraphStandardLegend.StatisticIndex(p_Item)
        Else
            Return p_Item - 1
        End If
    End Function


#End Region

End Class
