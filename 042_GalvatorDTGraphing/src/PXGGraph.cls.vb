' Holds the settings and layout measurements for one chart: title, X axis, primary and secondary Y
' axes, legend, delimiters, markers, colours, summary-statistic options and a watermark, plus the
' Graph passed to the constructor. Axis, legend and delimiter edges are stored as screen pixels
' and converted to points on every read, using the pixels-per-inch ratios the constructor
' captures. Chart and plot area sizes are instead converted in place by CalculateExcelLayouts,
' which then enlarges and shifts the plot area to leave room for axis text. Dispose releases the
' owned child objects on its first call only.
Imports Galvator.DT.Graphing.Layout
Imports Galvator.DT.CoreUI

Friend Class PXGGraph 
    Implements IDisposable

    Private m_GraphType As GraphType
    Private m_Title As New PXGTitle
    Private m_XAxis As New PXGAxis
    Private m_YAxis As New PXGAxis
    Private m_ChartForegroundColor As System.Drawing.Color
    Private m_ChartBackgroundColor As System.Drawing.Color
    Private m_ChartPlotAreaColor As System.Drawing.Color
    ''' <summary>
    ''' Holds an XlChartType value as a plain Integer, as the trailing note says.
    ''' </summary>
    Private m_XLChartType As Integer 'XlChartType
    Private m_Legend As New PXGLegend
    Private m_DisplayDelimiters As Boolean
    Private m_Delimiters As New PXGDelimiter
    Private m_DisplayMeanExpectedValue As Boolean
    Private m_BoxWhiskerDisplayCenterlineValues As Boolean
    Private m_Marker As New PXGMarker
    Private m_WatermarkText As String
    Private m_ScatterDelimiter As New PXGScatterDelimiter
    Private m_YAxisSecondary As New PXGAxis
    Private m_SecondaryCurves As Integer
    Private m_CenterlineStatistic As SummaryCenterlineStatistic
    Private m_BoxRange As SummaryPercentileRange
    Private m_WhiskerRange As SummaryPercentileRange
    Private m_CumulativeDescendingPercentiles As Boolean
    Private m_TrendProfileWithOverlays As Boolean

    ''' <summary>
    ''' Chart and plot area fields hold pixels when set through their properties and points once
    ''' CalculateExcelLayouts has converted them.
    ''' </summary>
    Private m_ChartAreaWidth As Single
    Private m_ChartAreaHeight As Single
    Private m_PlotAreaWidth As Single
    Private m_PlotAreaHeight As Single
    Private m_PlotAreaTop As Single
    Private m_PlotAreaLeft As Single
    ''' <summary>
    ''' Legend, delimiter and axis edges stay in pixels; their getters divide by the pixel-to-point
    ''' ratio on each read, so the stored value is never changed by reading it.
    ''' </summary>
    Private m_LegendWidth As Single
    Private m_LegendHeight As Single
    Private m_LegendTop As Single
    Private m_LegendLeft As Single
    Private m_DelimiterWidth As Single
    Private m_DelimiterHeight As Single
    Private m_DelimiterTop As Single
    Private m_DelimiterLeft As Single
    Private m_XAxisWidth As Single
    Private m_XAxisHeight As Single
    Private m_XAxisTop As Single
    Private m_XAxisLeft As Single
    Private m_YAxisWidth As Single
    Private m_YAxisHeight As Single
    Private m_YAxisTop As Single
    Private m_YAxisLeft As Single
    ''' <summary>
    ''' Space below the plot area worked out by CalculateExcelLayouts; it stays 0 until that method
    ''' runs.
    ''' </summary>
    Private m_BottomExtraSpace As Single

    ''' <summary>
    ''' Logical pixels per point in each direction: pixels per inch divided by 72, since a point is
    ''' 1/72 inch. At 96 DPI the ratio is 96 / 72 ≈ 1.333, so 400 pixels read back as 300 points.
    ''' </summary>
    Private m_PixelPointsWidthRatio As Double
    Private m_PixelPointsHeightRatio As Double

    Private m_TornadoShadingInBars As Boolean

    ''' <summary>
    ''' Set by Dispose so the children are released only once and CheckDisposed can tell the object
    ''' is finished.
    ''' </summary>
    Private m_Disposed As Boolean

    ''' <summary>
    ''' The Graph given to the constructor, exposed through GraphObject; Dispose does not release
    ''' it.
    ''' </summary>
    Private m_Graph As Graph

	''' <summary>
	''' Reads both ratios from the logical DPI of the window in g_Context.ExcelHwnd. It runs from
	''' the constructor, so every conversion uses the DPI at construction time, even if the setting
	''' changes later.
	''' </summary>
	Private Sub Class_Initialize_VB6()
		m_PixelPointsWidthRatio = WindowAPI.LogicalPixelsPerInch(g_Context.ExcelHwnd).Width / 72
		m_PixelPointsHeightRatio = WindowAPI.LogicalPixelsPerInch(g_Context.ExcelHwnd).Height / 72
    End Sub

	Public Property TornadoShadingInBars() As Boolean
		Get
			TornadoShadingInBars = m_TornadoShadingInBars
		End Get
		Set(ByVal Value As Boolean)
			m_TornadoShadingInBars = Value
		End Set
	End Property

    ''' <summary>
    ''' Converts the stored chart and plot area values from pixels to points in place, then
    ''' stretches the plot area from a small left margin past the Y axis text to its old right edge,
    ''' and from 4 points above its old top down to the space kept for X axis text. Before each call
    ''' the area fields must hold pixel values set through the properties, because a second call
    ''' would divide the same values by the ratio again.
    ''' </summary>
    Public Sub CalculateExcelLayouts()
        Dim bottom_offset As Single
        Dim bottom_extra_space As Single
        Dim plot_area_width As Single
        Dim plot_area_height As Single
        Dim plot_area_top As Single
        Dim plot_area_left As Single

        Dim y_axis_title_offset As Single
        Dim y_axis_label_offset As Single
        Dim x_axis_title_offset As Single

        ' Each offset starts at zero and grows only for axis text that will actually be shown.
        bottom_offset = 0
        y_axis_label_offset = 0
        y_axis_title_offset = 0
        x_axis_title_offset = 0

        ' Reserves 15 points below the plot for each kind of X axis title text that is enabled and
        ' not empty. y_axis_label_offset goes with the description text and y_axis_title_offset
        ' with the main text.
        With m_XAxis.Title
            If .DisplayDescriptionText And (.DescriptionText <> vbNullString) Then
                y_axis_label_offset = 15
                bottom_offset = bottom_offset + 15
            End If
            If .DisplayMainText And (.MainText <> vbNullString) Then
                y_axis_title_offset = 15
                bottom_offset = bottom_offset + 15
            End If
        End With

        ' Reserves 12 points on the left for the Y axis scale factor when it is shown and scaling
        ' applies, and 12 more for the Y axis main title. Unlike the X axis test, this one does
        ' not check whether the title text is empty.
        With m_YAxis
            If .DisplayScaleFactor And .IsScaling Then
                x_axis_title_offset = x_axis_title_offset + 12
            End If
            If .Title.DisplayMainText Then
                x_axis_title_offset = x_axis_title_offset + 12
            End If
        End With

        ' Pixel-to-point conversion of the six area values; everything after this works in points.
        m_PlotAreaWidth = m_PlotAreaWidth / CSng(m_PixelPointsWidthRatio)
        m_PlotAreaHeight = m_PlotAreaHeight / CSng(m_PixelPointsHeightRatio)
        m_PlotAreaLeft = m_PlotAreaLeft / CSng(m_PixelPointsWidthRatio)
        m_PlotAreaTop = m_PlotAreaTop / CSng(m_PixelPointsHeightRatio)
        m_ChartAreaHeight = m_ChartAreaHeight / CSng(m_PixelPointsHeightRatio)
        m_ChartAreaWidth = m_ChartAreaWidth / CSng(m_PixelPointsWidthRatio)

        ' bottom_offset is the gap between the plot bottom and the chart bottom, less the X axis
        ' text reserved. Example: chart height 300, plot height 200, plot top 30 and both X title
        ' texts shown give 300 − 200 − 30 − 15 − 15 = 40.
        bottom_offset = m_ChartAreaHeight - m_PlotAreaHeight - m_PlotAreaTop - y_axis_title_offset - y_axis_label_offset
        bottom_extra_space = m_ChartAreaHeight - m_PlotAreaHeight - m_PlotAreaTop - 20
        bottom_extra_space = bottom_extra_space * 2 / 3
        ' The stored extra space is two thirds of whatever bottom_offset exceeds 20 points: (40 −
        ' 20) × 2 / 3 ≈ 13.33 in the example. The result is negative when bottom_offset is under
        ' 20.
        bottom_extra_space = (bottom_offset - 20) * 2 / 3

        ' The width keeps the plot's right edge where it was and moves the left edge to 2 points
        ' plus the Y axis text offset. Example: width 250 and left 20, with both Y offsets shown
        ' (24), give width 250 + 20 − 2 − 24 = 244 and left 26, so the right edge stays at 270.
        plot_area_width = m_PlotAreaWidth + m_PlotAreaLeft - 2 - x_axis_title_offset
        ' The height grows by bottom_offset less 10 and the top moves up 4, so the new bottom sits
        ' at the chart height minus the X text offsets minus 14. In the example: top 26, height
        ' 230, bottom 256 = 300 − 30 − 14.
        plot_area_height = m_PlotAreaHeight + bottom_offset - 10
        plot_area_top = m_PlotAreaTop - 4
        plot_area_left = 2 + x_axis_title_offset

        ' These results replace the converted values, so the PlotArea properties now read back in
        ' points.
        m_PlotAreaWidth = plot_area_width
        m_PlotAreaHeight = plot_area_height
        m_PlotAreaLeft = plot_area_left
        m_PlotAreaTop = plot_area_top
        m_BottomExtraSpace = bottom_extra_space

    End Sub

    ''' <summary>
    ''' Value from the most recent CalculateExcelLayouts call.
    ''' </summary>
    Public ReadOnly Property BottomExtraSpace() As Single
        Get
            BottomExtraSpace = m_BottomExtraSpace
        End Get
    End Property

    ''' <summary>
    ''' The setter stores pixels and the getter returns points by dividing by the width ratio; for
    ''' example, 133 pixels at 96 DPI read back as about 100 points. The axis, delimiter and legend
    ''' properties below work the same way, with the height ratio used for heights and tops.
    ''' </summary>
    Public Property YAxisWidth() As Single
        Get
            YAxisWidth = m_YAxisWidth / CSng(m_PixelPointsWidthRatio)
        End Get
        Set(ByVal Value As Single)
            m_YAxisWidth = Value
        End Set
    End Property

    Public Property YAxisHeight() As Single
        Get
            YAxisHeight = m_YAxisHeight / CSng(m_PixelPointsHeightRatio)
        End Get
        Set(ByVal Value As Single)
            m_YAxisHeight = Value
        End Set
    End Property

    Public Property YAxisTop() As Single
        Get
            YAxisTop = m_YAxisTop / CSng(m_PixelPointsHeightRatio)
        End Get
        Set(ByVal Value As Single)
            m_YAxisTop = Value
        End Set
    End Property

    Public Property YAxisLeft() As Single
        Get
            YAxisLeft = m_YAxisLeft / CSng(m_PixelPointsWidthRatio)
        End Get
        Set(ByVal Value As Single)
            m_YAxisLeft = Value
        End Set
    End Property

    Public Property XAxisWidth() As Single
        Get
            XAxisWidth = m_XAxisWidth / CSng(m_PixelPointsWidthRatio)
        End Get
        Set(ByVal Value As Single)
            m_XAxisWidth = Value
        End Set
    End Property

    Public Property XAxisHeight() As Single
        Get
            XAxisHeight = m_XAxisHeight / CSng(m_PixelPointsHeightRatio)
        End Get
        Set(ByVal Value As Single)
            m_XAxisHeight = Value
        End Set
    End Property

    Public Property XAxisTop() As Single
        Get
            XAxisTop = m_XAxisTop / CSng(m_PixelPointsHeightRatio)
        End Get
        Set(ByVal Value As Single)
            m_XAxisTop = Value
        End Set
    End Property

    Public Property XAxisLeft() As Single
        Get
            XAxisLeft = m_XAxisLeft / CSng(m_PixelPointsWidthRatio)
        End Get
        Set(ByVal Value As Single)
            m_XAxisLeft = Value
        End Set
    End Property

    Public Property DelimiterWidth() As Single
        Get
            DelimiterWidth = m_DelimiterWidth / CSng(m_PixelPointsWidthRatio)
        End Get
        Set(ByVal Value As Single)
            m_DelimiterWidth = Value
        End Set
    End Property

    Public Property DelimiterHeight() As Single
        Get
            DelimiterHeight = m_DelimiterHeight / CSng(m_PixelPointsHeightRatio)
        End Get
        Set(ByVal Value As Single)
            m_DelimiterHeight = Value
        End Set
    End Property

    Public Property DelimiterTop() As Single
        Get
            DelimiterTop = m_DelimiterTop / CSng(m_PixelPointsHeightRatio)
        End Get
        Set(ByVal Value As Single)
            m_DelimiterTop = Value
        End Set
    End Property

    Public Property DelimiterLeft() As Single
        Get
            DelimiterLeft = m_DelimiterLeft / CSng(m_PixelPointsWidthRatio)
        End Get
        Set(ByVal Value As Single)
            m_DelimiterLeft = Value
        End Set
    End Property

    Public Property LegendTop() As Single
        Get
            LegendTop = m_LegendTop / CSng(m_PixelPointsHeightRatio)
        End Get
        Set(ByVal Value As Single)
            m_LegendTop = Value
        End Set
    End Property

    Public Property LegendLeft() As Single
        Get
            LegendLeft = m_LegendLeft / CSng(m_PixelPointsWidthRatio)
        End Get
        Set(ByVal Value As Single)
            m_LegendLeft = Value
        End Set
    End Property

    Public Property LegendWidth() As Single
        Get
            LegendWidth = m_LegendWidth / CSng(m_PixelPointsWidthRatio)
        End Get
        Set(ByVal Value As Single)
            m_LegendWidth = Value
        End Set
    End Property

    Public Property LegendHeight() As Single
        Get
            LegendHeight = m_LegendHeight / CSng(m_PixelPointsHeightRatio)
        End Get
        Set(ByVal Value As Single)
            m_LegendHeight = Value
        End Set
    End Property

    ''' <summary>
    ''' There is no conversion here. Callers that set these before CalculateExcelLayouts must pass
    ''' pixels, because that method divides them; reading them afterwards gives points.
    ''' </summary>
    Public Property ChartAreaWidth() As Single
        Get
            ChartAreaWidth = m_ChartAreaWidth
        End Get
        Set(ByVal Value As Single)
            m_ChartAreaWidth = Value
        End Set
    End Property

    Public Property ChartAreaHeight() As Single
        Get
            ChartAreaHeight = m_ChartAreaHeight
        End Get
        Set(ByVal Value As Single)
            m_ChartAreaHeight = Value
        End Set
    End Property

    Public Property PlotAreaWidth() As Single
        Get
            PlotAreaWidth = m_PlotAreaWidth
        End Get
        Set(ByVal Value As Single)
            m_PlotAreaWidth = Value
        End Set
    End Property

    Public Property PlotAreaHeight() As Single
        Get
            PlotAreaHeight = m_PlotAreaHeight
        End Get
        Set(ByVal Value As Single)
            m_PlotAreaHeight = Value
        End Set
    End Property

    Public Property PlotAreaTop() As Single
        Get
            PlotAreaTop = m_PlotAreaTop
        End Get
        Set(ByVal Value As Single)
            m_PlotAreaTop = Value
        End Set
    End Property

    Public Property PlotAreaLeft() As Single
        Get
            PlotAreaLeft = m_PlotAreaLeft
        End Get
        Set(ByVal Value As Single)
            m_PlotAreaLeft = Value
        End Set
    End Property

    '********************************************************************************************************************
    '*************************************************** Accessors ******************************************************
    '********************************************************************************************************************
    Public Property GraphType() As GraphType
        Get
            GraphType = m_GraphType
        End Get
        Set(ByVal Value As GraphType)
            m_GraphType = Value
        End Set
    End Property

    ''' <summary>
    ''' Dispose later releases whatever object is held here, so the graph takes ownership of any
    ''' title assigned; the same holds for the axes, legend, delimiters and marker.
    ''' </summary>
    Public Property Title() As PXGTitle
        Get
            Title = m_Title
        End Get
        Set(ByVal Value As PXGTitle)
            m_Title = Value
        End Set
    End Property

    Public Property XAxis() As PXGAxis
        Get
            XAxis = m_XAxis
        End Get
        Set(ByVal Value As PXGAxis)
            m_XAxis = Value
        End Set
    End Property

    Public Property YAxis() As PXGAxis
        Get
            YAxis = m_YAxis
        End Get
        Set(ByVal Value As PXGAxis)
            m_YAxis = Value
        End Set
    End Property

    Public Property YAxisSecondary() As PXGAxis
        Get
            YAxisSecondary = m_YAxisSecondary
        End Get
        Set(ByVal Value As PXGAxis)
            m_YAxisSecondary = Value
        End Set
    End Property

    Public Property XLChartType() As Integer
        Get
            XLChartType = m_XLChartType
        End Get
        Set(ByVal Value As Integer)
            m_XLChartType = Value
        End Set
    End Property

    Public Property ChartForegroundColor() As System.Drawing.Color
        Get
            ChartForegroundColor = m_ChartForegroundColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_ChartForegroundColor = Value
        End Set
    End Property

    Public Property ChartBackgroundColor() As System.Drawing.Color
        Get
            ChartBackgroundColor = m_ChartBackgroundColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_ChartBackgroundColor = Value
        End Set
    End Property

    Public Property ChartPlotAreaColor() As System.Drawing.Color
        Get
            ChartPlotAreaColor = m_ChartPlotAreaColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_ChartPlotAreaColor = Value
        End Set
    End Property

    Public Property PXGLegend() As PXGLegend
        Get
            PXGLegend = m_Legend
        End Get
        Set(ByVal Value As PXGLegend)
            m_Legend = Value
        End Set
    End Property


    Public Property DisplayDelimiters() As Boolean
        Get
            DisplayDelimiters = m_DisplayDelimiters
        End Get
        Set(ByVal Value As Boolean)
            m_DisplayDelimiters = Value
        End Set
    End Property


    Public Property Delimiters() As PXGDelimiter
        Get
            Delimiters = m_Delimiters
        End Get
        Set(ByVal Value As PXGDelimiter)
            m_Delimiters = Value
        End Set
    End Property


    Public Property DisplayMeanExpectedValue() As Boolean
        Get
            DisplayMeanExpectedValue = m_DisplayMeanExpectedValue
        End Get
        Set(ByVal Value As Boolean)
            m_DisplayMeanExpectedValue = Value
        End Set
    End Property


    Public Property BoxWhiskerDisplayCenterlineValues() As Boolean
        Get
            BoxWhiskerDisplayCenterlineValues = m_BoxWhiskerDisplayCenterlineValues
        End Get
        Set(ByVal Value As Boolean)
            m_BoxWhiskerDisplayCenterlineValues = Value
        End Set
    End Property

    ''' <summary>
    ''' Turns Windows line breaks into bare line feeds on the way in, so "A" &amp; vbCrLf &amp; "B"
    ''' is stored as "A" &amp; vbLf &amp; "B". A lone vbCr or vbLf passes through unchanged.
    ''' </summary>
    Public Property watermarkText() As String
        Get
            watermarkText = m_WatermarkText
        End Get
        Set(ByVal Value As String)
            Dim text As String
            text = Replace(Value, vbCrLf, vbLf)
            m_WatermarkText = text
        End Set
    End Property

    Public Property Marker() As PXGMarker
        Get
            Marker = m_Marker
        End Get
        Set(ByVal Value As PXGMarker)
            m_Marker = Value
        End Set
    End Property


    Public Property ScatterDelimiter() As PXGScatterDelimiter
        Get
            ScatterDelimiter = m_ScatterDelimiter
        End Get
        Set(ByVal Value As PXGScatterDelimiter)
            m_ScatterDelimiter = Value
        End Set
    End Property


    Public Property SecondaryCurves() As Integer
        Get
            SecondaryCurves = m_SecondaryCurves
        End Get
        Set(ByVal Value As Integer)
            m_SecondaryCurves = Value
        End Set
    End Property

    Public Property CenterlineStatistic() As SummaryCenterlineStatistic
        Get
            CenterlineStatistic = m_CenterlineStatistic
        End Get
        Set(ByVal Value As SummaryCenterlineStatistic)
            m_CenterlineStatistic = Value
        End Set
    End Property

    Public Property BoxRange() As SummaryPercentileRange
        Get
            BoxRange = m_BoxRange
        End Get
        Set(ByVal Value As SummaryPercentileRange)
            m_BoxRange = Value
        End Set
    End Property

    Public Property WhiskerRange() As SummaryPercentileRange
        Get
            WhiskerRange = m_WhiskerRange
        End Get
        Set(ByVal Value As SummaryPercentileRange)
            m_WhiskerRange = Value
        End Set
    End Property

    Public Property CumulativeDescendingPercentiles() As Boolean
        Get
            CumulativeDescendingPercentiles = m_CumulativeDescendingPercentiles
        End Get
        Set(ByVal Value As Boolean)
            m_CumulativeDescendingPercentiles = Value
        End Set
    End Property

    Public Property TrendProfileWithOverlays() As Boolean
        Get
            TrendProfileWithOverlays = m_TrendProfileWithOverlays
        End Get
        Set(ByVal Value As Boolean)
            m_TrendProfileWithOverlays = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the constructor sets this, so it returns the Graph passed to New.
    ''' </summary>
    Public ReadOnly Property GraphObject() As Graph
        Get
            Return m_Graph
        End Get
    End Property

    ''' <summary>
    ''' The DPI ratios are read here, so g_Context.ExcelHwnd must already name the window when a
    ''' graph is created.
    ''' </summary>
    Sub New(p_Graph As Graph)
        m_Graph = p_Graph
        Class_Initialize_VB6()
    End Sub

    ''' <summary>
    ''' Releases the owned children on the first call only; m_Disposed makes any later call do
    ''' nothing.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        If Not m_Disposed Then
            DisposeUnmanagedResources()
            m_Disposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' Throws ObjectDisposedException, named after the runtime type, once Dispose has run. The
    ''' accessors in this class do not call it, so after disposal they simply return the child
    ''' fields, which are Nothing by then.
    ''' </summary>
    Friend Sub CheckDisposed()
        If m_Disposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If
    End Sub

    ''' <summary>
    ''' On Error Resume Next means a failing child Dispose is passed over and the remaining children
    ''' are still released. Each field is set to Nothing afterwards, which is why the accessors
    ''' return Nothing once the graph is disposed.
    ''' </summary>
    Private Sub DisposeUnmanagedResources()
        On Error Resume Next
        If m_Title IsNot Nothing Then
            m_Title.Dispose()
            m_Title = Nothing
        End If

        If m_XAxis IsNot Nothing Then
            m_XAxis.Dispose()
            m_XAxis = Nothing
        End If

        If m_YAxis IsNot Nothing Then
            m_YAxis.Dispose()
            m_YAxis = Nothing
        End If

        If m_Legend IsNot Nothing Then
            m_Legend.Dispose()
            m_Legend = Nothing
        End If

        If m_Delimiters IsNot Nothing Then
            m_Delimiters.Dispose()
            m_Delimiters = Nothing
        End If

        If m_Marker IsNot Nothing Then
            m_Marker.Dispose()
            m_Marker = Nothing
        End If

        If m_YAxisSecondary IsNot Nothing Then
            m_YAxisSecondary.Dispose()
            m_YAxisSecondary = Nothing
        End If
        On Error GoTo 0
    End Sub

End Class
