' Builds the legend for a summary box-and-whisker graph and the statistics it reports: summary
' values such as mean or kurtosis, and percentile values. Each statistic class turns its stored
' value into a localized label, a short definition string and axis-aware value text, and the
' percentile class can also be redefined from a definition string or an input box. The legend
' sizes itself in BeginLayout, then places the box, the whisker and five labels in
' PerformInternalLayout, and paints them in DrawLegend. Layout must run before drawing, because
' the diagram and the label regions are only filled in during layout.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports System.Drawing
Imports Galvator.DT.Graphing.Layout
Imports System.Windows.Forms

''' <summary>
''' A summary statistic of a distribution. The one-argument constructor makes a definition-only
''' instance with no value, while the other constructors carry a value, an estimated flag and the
''' range scale passed to the number formatters.
''' </summary>
Friend Class DistributionSummaryStatistic
    Inherits Statistic

    Private m_StatisticType As DistributionSummaryStatisticType

    Private m_Value As Double = Double.NaN
    Private m_ValueIsEstimated As Boolean = False

    ''' <summary>
    ''' Passed through unchanged as the scale argument to each FormatValue call, so formatted
    ''' precision can follow the data range; it stays NaN for definition-only instances.
    ''' </summary>
    Private m_RangeScale As Double = Double.NaN

    Public Sub New(ByVal p_StatisticType As DistributionSummaryStatisticType)
        MyBase.New(True)
        m_StatisticType = p_StatisticType
    End Sub

    Public Sub New(ByVal p_StatisticType As DistributionSummaryStatisticType, _
                   ByVal p_Value As Double, ByVal p_ValueIsEstimated As Boolean, _
                   ByVal p_RangeScale As Double)
        MyBase.New(False)
        m_StatisticType = p_StatisticType
        m_Value = p_Value
        m_ValueIsEstimated = p_ValueIsEstimated
        m_RangeScale = p_RangeScale
    End Sub

    ''' <summary>
    ''' Converts a fitting-library statistic, turning reserved sentinel magnitudes and bad flags
    ''' into NaN or infinities so the formatters never see those markers as ordinary numbers.
    ''' </summary>
    Public Sub New(ByVal p_StatisticType As DistributionSummaryStatisticType, ByVal p_FitLibStatistic As FitLib.Statistic, ByVal p_RangeScale As Double)
        MyBase.New(False)
        m_StatisticType = p_StatisticType

        ' The value is kept only when the flags are exactly OK or exactly Estimated; any other
        ' combination, including Estimated together with another bit, yields NaN.
        If (p_FitLibStatistic.Flags <> FitLib.StatisticFlags.OK) And _
            Not (p_FitLibStatistic.Flags = FitLib.StatisticFlags.Estimated) Then
            m_Value = Double.NaN
        Else
            If p_FitLibStatistic.Value = 1.01E+300 Then
                m_Value = Double.NaN
            ElseIf p_FitLibStatistic.Value = 1.0E+300 Then
                m_Value = Double.PositiveInfinity
            ElseIf p_FitLibStatistic.Value = -1.0E+300 Then
                m_Value = Double.NegativeInfinity
            Else
                m_Value = p_FitLibStatistic.Value
            End If
        End If

        ' This is a bitwise test, so the estimated flag can be set even when the value above was
        ' discarded as NaN.
        m_ValueIsEstimated = (p_FitLibStatistic.Flags And FitLib.StatisticFlags.Estimated) <> 0
        m_RangeScale = p_RangeScale
    End Sub

    Public ReadOnly Property StatisticType() As DistributionSummaryStatisticType
        Get
            Return m_StatisticType
        End Get
    End Property

    ''' <summary>
    ''' Maps the type to a resource key suffix, so Median looks up
    ''' "Statistic_Summary_LabelText_Median" in the graph's string table; an unknown type throws
    ''' instead of producing a missing key.
    ''' </summary>
    Default Public Overrides ReadOnly Property LabelText(ByVal p_GraphContext As Graph) As String
        Get
            Dim p_InternalName As String
            Select Case m_StatisticType
                Case DistributionSummaryStatisticType.Minimum
                    p_InternalName = "Minimum"
                Case DistributionSummaryStatisticType.Maximum
                    p_InternalName = "Maximum"
                Case DistributionSummaryStatisticType.Mean
                    p_InternalName = "Mean"
                Case DistributionSummaryStatisticType.Mode
                    p_InternalName = "Mode"
                Case DistributionSummaryStatisticType.Median
                    p_InternalName = "Median"
                Case DistributionSummaryStatisticType.StdDeviation
                    p_InternalName = "StdDev"
                Case DistributionSummaryStatisticType.Skewness
                    p_InternalName = "Skewness"
                Case DistributionSummaryStatisticType.Kurtosis
                    p_InternalName = "Kurtosis"
                Case Else
                    Throw New ArgumentOutOfRangeException(m_StatisticType.ToString)
            End Select
            Return p_GraphContext.GetString("Statistic_Summary_LabelText_" & p_InternalName)

        End Get
    End Property

    ''' <summary>
    ''' Short, non-localized tokens that identify the statistic in definition strings, unlike the
    ''' localized LabelText.
    ''' </summary>
    Public Overrides ReadOnly Property DefinitionString() As String
        Get
            Dim p_InternalName As String
            Select Case m_StatisticType
                Case DistributionSummaryStatisticType.Minimum
                    p_InternalName = "Min"
                Case DistributionSummaryStatisticType.Maximum
                    p_InternalName = "Max"
                Case DistributionSummaryStatisticType.Mean
                    p_InternalName = "Mean"
                Case DistributionSummaryStatisticType.Mode
                    p_InternalName = "Mode"
                Case DistributionSummaryStatisticType.Median
                    p_InternalName = "Median"
                Case DistributionSummaryStatisticType.StdDeviation
                    p_InternalName = "SD"
                Case DistributionSummaryStatisticType.Skewness
                    p_InternalName = "Skew"
                Case DistributionSummaryStatisticType.Kurtosis
                    p_InternalName = "Kurt"
                Case Else
                    Throw New ArgumentOutOfRangeException(m_StatisticType.ToString)
            End Select
            Return p_InternalName
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Double
        Get
            CheckIfDefinitionOnly()
            Return m_Value
        End Get
    End Property

    Public Overrides ReadOnly Property ValueIsEstimated() As Boolean
        Get
            CheckIfDefinitionOnly()
            Return m_ValueIsEstimated
        End Get
    End Property

    Public Overrides ReadOnly Property ValueText(ByVal p_GraphContext As Graph, Optional ByVal p_SuppressModifiers As Boolean = False) As String
        Get
            ' Public callers always get X-axis formatting; the axis-specific overload is Friend.
            Dim p_ValueText As String = ValueText(p_GraphContext, AxisPosition.XAxis)
            If Not p_SuppressModifiers AndAlso m_ValueIsEstimated Then
                ' Prefixes the approximately-equal sign (U+2248) to mark an estimated value,
                ' unless the caller asks for the bare number.
                p_ValueText = ChrW(&H2248) & p_ValueText
            End If
            Return p_ValueText
        End Get
    End Property

    Friend Overloads ReadOnly Property ValueText(ByVal p_GraphContext As Graph, ByVal p_AxisPosition As AxisPosition) As String
        Get
            CheckIfDefinitionOnly()
            ' Skewness and kurtosis have no units, so they skip date and axis formatting and
            ' always use four decimals with no range scale (-1).
            If m_StatisticType = DistributionSummaryStatisticType.Kurtosis Or _
               m_StatisticType = DistributionSummaryStatisticType.Skewness Then
                Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDimensionless).FormatValue( _
                                                                   m_Value, -1, "N4")
            Else
                If IsDateScaling(p_GraphContext, p_AxisPosition) Then
                    ' On a date-scaled axis a standard deviation is a span rather than a date, so
                    ' it is formatted as a number and inserted into the "time in days" resource
                    ' string instead of being shown as a date.
                    If m_StatisticType = DistributionSummaryStatisticType.StdDeviation Then
                        Return p_GraphContext.GetString( _
                            "Statistics_TimeInDays", FormatUtil.FormatDistributedValue(m_Value, m_RangeScale, _
                                                                NumberFormatCategory.StatisticDate, _
                                                                Language.English, True, "$", False))
                    Else
                        Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue( _
                                                                           m_Value, _
                            m_RangeScale, "")
                    End If
                Else
                    Select Case p_AxisPosition
                        Case AxisPosition.XAxis
                            Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue( _
                                                                               m_Value, _
                                m_RangeScale, "")
                        Case AxisPosition.YAxis, AxisPosition.SecondaryYAxis
                            Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).FormatValue( _
                                                                               m_Value, _
                                m_RangeScale, "")
                        ' Any other axis position gives Nothing rather than an exception;
                        ' IsDateScaling above would already have thrown for such a position,
                        ' though.
                        Case Else
                            Return Nothing
                    End Select
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the DateScaling setting of the axis that matches the position and throws for any
    ''' position other than X, Y or secondary Y.
    ''' </summary>
    Private Function IsDateScaling(ByVal p_GraphContext As Graph, ByVal p_AxisPosition As AxisPosition) As Boolean
        Select Case p_AxisPosition
            Case AxisPosition.XAxis
                Return p_GraphContext.XAxis.DateScaling
            Case AxisPosition.YAxis
                Return p_GraphContext.YAxis.DateScaling
            Case AxisPosition.SecondaryYAxis
                Return p_GraphContext.SecondaryYAxis.DateScaling
            Case Else
                Throw New ArgumentOutOfRangeException(p_AxisPosition.ToString)
        End Select
    End Function

End Class

''' <summary>
''' A percentile statistic. m_PValue is the probability in the open interval (0, 1), and m_Value is
''' the data value at that probability.
''' </summary>
Friend Class DistributionPercentileStatistic
    Inherits Statistic

    Private m_PValue As Double
    Private m_Value As Double = Double.NaN

    Private m_RangeScale As Double = Double.NaN
    Private m_InternalName As String

    Public Sub New(ByVal p_PValue As Double)
        MyBase.New(True)
        m_PValue = p_PValue
    End Sub

    Public Sub New(ByVal p_PValue As Double, ByVal p_Value As Double, ByVal p_RangeScale As Double)
        MyBase.New(False)
        m_PValue = p_PValue
        m_Value = p_Value
        m_RangeScale = p_RangeScale
    End Sub

    ''' <summary>
    ''' When the graph shows descending cumulative percentiles, the label shows the complement. For
    ''' example, a PValue of 0.05 is shown as "95%". Rounding to five places first removes binary
    ''' noise such as 0.9500000000000001 before it is scaled to a percentage.
    ''' </summary>
    Default Public Overrides ReadOnly Property LabelText(ByVal p_GraphContext As Graph) As String
        Get
            Dim p_PValue As Double
            If p_GraphContext.CumulativeDescendingPercentiles Then
                p_PValue = 1 - m_PValue
            Else
                p_PValue = m_PValue
            End If

            p_PValue = System.Math.Round(p_PValue, 5)

            ' CStr uses the current culture, so the decimal separator in the label follows the
            ' user's locale, unlike DefinitionString.
            Return CStr(p_PValue * 100) & "%"
        End Get
    End Property

    Public Overrides ReadOnly Property DefinitionString() As String
        Get
            ' Uses invariant text so definitions survive across locales. For example, 0.05 becomes
            ' "P(5)" and 0.025 becomes "P(2.5)". The stored PValue is never complemented here,
            ' whatever the display direction.
            Return "P(" & StringUtil.DoubleToInvariantText(100 * System.Math.Round(m_PValue, 5)) & ")"
        End Get
    End Property

    ''' <summary>
    ''' Only definition-only instances, built with the single-argument constructor, can have their
    ''' percentile changed; instances that carry a computed value are fixed.
    ''' </summary>
    Friend Overrides ReadOnly Property Redefinable() As Boolean
        Get
            Return DefinitionOnly
        End Get
    End Property

    Public Property PValue() As Double
        Get
            Return m_PValue
        End Get
        Set(ByVal value As Double)
            If Not Redefinable Then Throw New InvalidOperationException("Statistic is not redefineable")
            ' Zero and one are rejected because 0% and 100% are not interior percentiles.
            If value <= 0 Or value >= 1 Then Throw New ArgumentOutOfRangeException("PValue")
            m_PValue = value
        End Set
    End Property

    Friend Overrides Sub Redefine(ByVal p_DefinitionString As String)
        If Not Redefinable Then Throw New InvalidOperationException("Statistic is not redefineable")
        ' p_DefinitionString must be a string of the form P(valueAsString)
        If Not p_DefinitionString.StartsWith("P(") Then Throw New ArgumentException("DefinitionString")
        If Not p_DefinitionString.EndsWith(")") Then Throw New ArgumentException("DefinitionString")
        ' Strips the "P(" prefix and the closing parenthesis, so "P(2.5)" becomes "2.5", which is
        ' divided by 100 and stored as 0.025. No range check is applied here, unlike the PValue
        ' setter.
        p_DefinitionString = p_DefinitionString.Remove(0, 2)
        p_DefinitionString = p_DefinitionString.TrimEnd(")"c)
        m_PValue = StringUtil.InvariantTextToDouble(p_DefinitionString) / 100
    End Sub

    ''' <summary>
    ''' Prompts until the user cancels or types a percentage strictly between 0 and 100, then
    ''' returns True. The input is interpreted in display terms, the inverse of LabelText.
    ''' </summary>
    Friend Overrides Function RedefineInteractively(ByVal p_GraphContext As Graph, ByVal p_ParentForm As Form) As Boolean
        If Not Redefinable Then Throw New InvalidOperationException("Statistic is not redefineable")
        If p_GraphContext Is Nothing Then Throw New ArgumentNullException("GraphContext")

        ' Seeds the prompt with the current label, so the user edits the percentage they currently
        ' see.
        Dim p_Text As String = Me.LabelText(p_GraphContext)
        Dim p_NewValue As Double
        Do
            p_Text = DirectCast(p_GraphContext.AppContext, WinFormsProductContext).DisplayFormInputBox( _
                p_ParentForm, p_GraphContext.GetString("Statistic_Percentile_RedefinitionCaption"), p_Text, _
                p_GraphContext.GetString("Statistic_Percentile_RedefinitionCaption"))
            ' An empty reply is treated as cancel, and the statistic is left unchanged.
            If p_Text = "" Then Return False
            If p_Text.EndsWith("%") Then
                p_Text = p_Text.Remove(p_Text.Length - 1)
            End If
            ' IsNumeric and CDbl parse with the current culture, matching the culture-sensitive
            ' LabelText shown in the prompt.
            If IsNumeric(p_Text) Then
                p_NewValue = CDbl(p_Text) / 100
                ' Values out of range, such as "0" or "150%", make the loop prompt again with the
                ' rejected text.
                If p_NewValue > 0 And p_NewValue < 1 Then Exit Do
            End If
        Loop

        ' Undoes the complement that LabelText applies. For example, typing "90%" with descending
        ' percentiles stores 0.1, which then displays again as 90%.
        If p_GraphContext.CumulativeDescendingPercentiles Then
            m_PValue = 1 - p_NewValue
        Else
            m_PValue = p_NewValue
        End If

        Return True
    End Function

    ''' <summary>
    ''' Checks only the P(...) wrapper; the text inside is not validated until Redefine parses it.
    ''' </summary>
    Friend Overrides Function IsCompatibleDefinition(ByVal p_DefinitionString As String) As Boolean

        If Not p_DefinitionString.StartsWith("P(") Then
            Return False
        ElseIf Not p_DefinitionString.EndsWith(")") Then
            Return False
        Else
            Return True
        End If
    End Function


    Public Overrides ReadOnly Property Value() As Double
        Get
            CheckIfDefinitionOnly()
            Return m_Value
        End Get
    End Property

    Public Overrides ReadOnly Property ValueIsEstimated() As Boolean
        Get
            CheckIfDefinitionOnly()
            ' Percentile values are never marked as estimated.
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property ValueText(ByVal p_GraphContext As Graph, Optional ByVal p_SuppressModifiers As Boolean = False) As String
        Get
            ' The suppress-modifiers option has no effect here, because percentile values carry no
            ' estimate prefix.
            Return ValueText(p_GraphContext, AxisPosition.XAxis)
        End Get
    End Property

    Friend Overloads ReadOnly Property ValueText(ByVal p_GraphContext As Graph, ByVal p_AxisPosition As AxisPosition) As String
        Get
            CheckIfDefinitionOnly()

            ' Unlike the summary statistic, every percentile on a date axis is formatted as a
            ' date, since a percentile is a position and not a spread.
            If IsDateScaling(p_GraphContext, p_AxisPosition) Then
                Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue( _
                                                                   m_Value, m_RangeScale, "")
            Else
                Select Case p_AxisPosition
                    Case AxisPosition.XAxis
                        Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue( _
                                                                           m_Value, m_RangeScale, "")
                    Case AxisPosition.YAxis, AxisPosition.SecondaryYAxis
                        Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).FormatValue( _
                                                                           m_Value, m_RangeScale, "")
                    Case Else
                        Return Nothing
                End Select
            End If
        End Get
    End Property

    Private Function IsDateScaling(ByVal p_GraphContext As Graph, ByVal p_AxisPosition As AxisPosition) As Boolean
        Select Case p_AxisPosition
            Case AxisPosition.XAxis
                Return p_GraphContext.XAxis.DateScaling
            Case AxisPosition.YAxis
                Return p_GraphContext.YAxis.DateScaling
            Case AxisPosition.SecondaryYAxis
                Return p_GraphContext.SecondaryYAxis.DateScaling
            Case Else
                Throw New ArgumentOutOfRangeException(p_AxisPosition.ToString)
        End Select
    End Function

End Class

''' <summary>
''' Pixel geometry of the legend's sample box plot. Coordinates are device pixels computed in the
''' legend's layout pass.
''' </summary>
Friend Structure BoxWhiskerLayoutDefinition
    Public BoxRectangle As Rectangle
    Public WhiskerTop As Point
    Public WhiskerBottom As Point
    Public CenterY As Integer
    Public LabelText As String
    Public LabelRectangle As Rectangle

    Friend Sub Draw(ByVal g As Graphics, ByVal p_OutlinePen As Pen, _
                    ByVal p_InteriorPen As Pen, ByVal p_ExteriorPen As Pen, _
                    ByVal p_FillBrush As Brush, ByVal p_FillColor As Color, _
                    ByVal p_LabelBrush As Brush, ByVal p_LabelFont As Font)
        ' The whisker is drawn first so the filled box covers its middle part.
        g.DrawLine(p_OutlinePen, WhiskerTop, WhiskerBottom)
        ' A box of height zero or one is drawn as a single line, because filling and outlining it
        ' would render as a blob.
        If BoxRectangle.Height > 1 Then
            g.FillRectangle(p_FillBrush, BoxRectangle)
            g.DrawRectangle(p_OutlinePen, BoxRectangle)
        Else
            g.DrawLine(p_OutlinePen, BoxRectangle.Left, BoxRectangle.Top, _
                       BoxRectangle.Right, BoxRectangle.Top)
        End If
        ' The centerline pen depends on whether the center lies within the box's vertical extent,
        ' so the line stays visible against either the fill or the background.
        Dim p_InsideWhisker As Boolean = ((CenterY <= BoxRectangle.Bottom) And (CenterY >= BoxRectangle.Top))
        Dim p_PenToUse As Pen
        If p_InsideWhisker Then p_PenToUse = p_InteriorPen Else p_PenToUse = p_ExteriorPen

        ' A label is drawn on the centerline only when it fits strictly inside the box vertically;
        ' the centerline is then split into two segments that stop at the label's left and right
        ' edges.
        If Not LabelRectangle.IsEmpty AndAlso ((LabelRectangle.Top > BoxRectangle.Top) And (LabelRectangle.Bottom < BoxRectangle.Bottom)) Then
            g.DrawLine(p_PenToUse, BoxRectangle.Left, CenterY, LabelRectangle.Left, CenterY)
            g.DrawLine(p_PenToUse, LabelRectangle.Right, CenterY, BoxRectangle.Right, CenterY)
            g.DrawString(LabelText, p_LabelFont, p_LabelBrush, LabelRectangle, _
                         StockGraphicsObjects.StandardStringFormat)
        Else
            ' With a flat box and a center inside it, the flat line drawn above already marks the
            ' center, so no second line is drawn.
            If (BoxRectangle.Height > 1) Or (Not p_InsideWhisker) Then g.DrawLine(p_PenToUse, BoxRectangle.Left, CenterY, BoxRectangle.Right, CenterY)
        End If

    End Sub

End Structure
''' <summary>
''' Legend for a summary box-whisker graph. It shows a fixed sample box plot with five labels, from
''' top to bottom: whisker end, box edge, centerline, box edge, whisker end.
''' </summary>
Friend Class BoxWhiskerLegend
    Inherits StandardLegend

    Private Const NUM_LABELS As Integer = 5      ' 5 Labels: 2 Whisker, 2 Box, 1 Centerline 

    ''' <summary>
    ''' Unscaled pixel sizes; BeginLayout multiplies each one by the graph's font scaling.
    ''' </summary>
    Private Const MINIMUM_LEGEND_HEIGHT As Integer = 120

    Private Const LEFT_BORDER As Integer = 10
    Private Const BORDER_BETWEEN_BAR_AND_LABELS As Integer = 5

    Private Const BOX_WIDTH As Integer = 25

    ''' <summary>
    ''' Scaled copies of the constants, set in BeginLayout and read by PerformInternalLayout, so
    ''' BeginLayout must run first.
    ''' </summary>
    Private m_LeftBorder As Integer
    Private m_BorderBetweenBarAndLabels As Integer
    Private m_BoxWidth As Integer

    Private m_Diagram As BoxWhiskerLayoutDefinition
    Private m_Labels(NUM_LABELS - 1) As TextLayoutRegion

    Friend Sub New(ByVal p_Graph As Graph, ByVal p_Statistics As SelectableStatCollection, ByVal p_InfoPanelViews As Collection, ByVal gr As GraphReader)
        MyBase.New(p_Graph, p_Statistics, p_InfoPanelViews, gr, False)
        For N As Integer = 0 To (NUM_LABELS - 1)
            m_Labels(N) = New TextLayoutRegion(Me, TextOrientation.Horizontal, StringAlignment.Near, False)
        Next N
    End Sub

    ''' <summary>
    ''' Clears the diagram and every label layout so a new layout pass starts empty.
    ''' </summary>
    Friend Overrides Sub ResetLayoutState()
        MyBase.ResetLayoutState()
        m_Diagram = New BoxWhiskerLayoutDefinition
        For Each p_Label As TextLayoutRegion In m_Labels
            p_Label.ResetLayout()
        Next p_Label
    End Sub

    Friend Overrides Function BeginLayout(ByVal g As Graphics, _
                                          ByVal p_AvailableSize As Size, _
                                          ByRef p_RequestedSize As Size, _
                                          ByRef p_Position As LegendPosition) As Boolean

        Dim p_MainFont As Font = MainFont
        Dim p_LineHeight As Integer = DrawingSupport.FontHeight(p_MainFont, g, False)

        ' When no position is requested, the legend is placed on the right.
        If p_Position = LegendPosition.Unspecified Then p_Position = LegendPosition.Right

        Dim p_MaxLabelWidth As Integer
        ' Measures the localized names of all five items and keeps the widest, rounded up to whole
        ' pixels.
        For N As Integer = 0 To (NUM_LABELS - 1)
            p_MaxLabelWidth = CInt(System.Math.Ceiling(System.Math.Max(p_MaxLabelWidth, _
                                                                       g.MeasureString(Me.ItemText(N), _
                                                                                       p_MainFont).Width)))
        Next N

        Dim p_FScaling As Double = Me.Graph.FontScaling
        ' CInt rounds to even. For example, with a font scaling of 1.5 the borders become 15 and 8
        ' (7.5 rounds to 8), and the box width becomes 38.
        m_LeftBorder = CInt(LEFT_BORDER * p_FScaling)
        m_BorderBetweenBarAndLabels = CInt(BORDER_BETWEEN_BAR_AND_LABELS * p_FScaling)
        m_BoxWidth = CInt(BOX_WIDTH * p_FScaling)

        ' The width is the left border, plus the box, plus the gap, plus the widest label. For
        ' example, with the scaling above and a 60-pixel label the width is 15 + 38 + 8 + 60 =
        ' 121.
        Dim p_RequestedWidth As Integer = m_LeftBorder + m_BoxWidth + m_BorderBetweenBarAndLabels _
                                          + p_MaxLabelWidth
        ' The height is the scaled minimum, grown only if five text lines need more room.
        Dim p_RequestedHeight As Integer = System.Math.Max(CInt(MINIMUM_LEGEND_HEIGHT * p_FScaling), _
                                                            NUM_LABELS * p_LineHeight)

        ' Returns False without setting a size if either dimension does not fit, leaving the
        ' caller to choose another arrangement.
        If (p_RequestedWidth > p_AvailableSize.Width) Or _
            (p_RequestedHeight > p_AvailableSize.Height) Then
            Return False
        Else
            p_RequestedSize = New Size(p_RequestedWidth, p_RequestedHeight)
            Return True
        End If
    End Function

    Friend Overrides Sub PerformInternalLayout(ByVal g As Graphics, ByVal p_LayoutRegion As LayoutRegion)
        Dim p_BoundsRect As Rectangle = p_LayoutRegion.Bounds
        ' Despite the name, this holds half a line height, used to inset the whisker ends and to
        ' center each label on its feature.
        Dim p_LineHeight As Integer = DrawingSupport.FontHeight(MainFont, g, False) \ 2

        Dim p_WhiskerCenterX As Integer = p_BoundsRect.Left + m_LeftBorder + _
            ((m_BoxWidth - 1) \ 2)
        ' The box spans twice this length, so it covers the middle half of the whisker span. For
        ' example, with bounds from 0 to 120 and a font height of 14 (half is 7), the whisker runs
        ' from 7 to 113, the length is (120 - 14) \ 4 = 26, CenterY is 60, and the box runs from
        ' 34 to 86.
        Dim p_WhiskerLength As Integer = (p_BoundsRect.Bottom - p_BoundsRect.Top - _
            2 * p_LineHeight) \ 4
        m_Diagram = New BoxWhiskerLayoutDefinition
        With m_Diagram
            .WhiskerTop = New Point(p_WhiskerCenterX, p_BoundsRect.Top + p_LineHeight)
            .WhiskerBottom = New Point(p_WhiskerCenterX, p_BoundsRect.Bottom - p_LineHeight)
            .CenterY = (p_BoundsRect.Top + p_BoundsRect.Bottom) \ 2
            ' The box's left edge is offset from the whisker center by the same amount used to
            ' derive that center, so the whisker runs through the box's middle column.
            .BoxRectangle = New Rectangle(p_WhiskerCenterX - ((m_BoxWidth - 1) \ 2), .CenterY - _
                p_WhiskerLength, m_BoxWidth, 2 * p_WhiskerLength)

            ' Every label starts just right of the box and the gap, which matches the width
            ' reserved in BeginLayout.
            Dim p_LabelsLeft As Integer = p_LayoutRegion.Bounds.Left + m_LeftBorder + _
                    m_BoxWidth + m_BorderBetweenBarAndLabels
            ' Each label's top is set half a line above the Y of its feature, so the text is
            ' vertically centred on that whisker end, box edge or centerline.
            m_Labels(0).LayoutText(g, Me(0), New Point(p_LabelsLeft, _
                                                       .WhiskerTop.Y - p_LineHeight))
            m_Labels(1).LayoutText(g, Me(1), New Point(p_LabelsLeft, _
                                                       .BoxRectangle.Top() - p_LineHeight))
            m_Labels(2).LayoutText(g, Me(2), New Point(p_LabelsLeft, _
                                                       .CenterY - p_LineHeight))
            m_Labels(3).LayoutText(g, Me(3), New Point(p_LabelsLeft, _
                                                       .BoxRectangle.Bottom() - p_LineHeight))
            m_Labels(4).LayoutText(g, Me(4), New Point(p_LabelsLeft, _
                                                       .WhiskerBottom.Y - p_LineHeight))
        End With
    End Sub

    ''' <summary>
    ''' Item indexes follow the label order from top to bottom. The whisker and box ranges are each
    ''' queried twice with opposite Boolean arguments to get their two ends, and index 2 is the
    ''' centerline statistic.
    ''' </summary>
    Default Public ReadOnly Property ItemText(ByVal p_WhichItem As Integer) As String
        Get
            ' The cast throws if the legend is attached to any graph other than a summary
            ' box-whisker graph.
            Dim p_SummaryGraph As SummaryBoxWhiskerGraph = DirectCast(Graph, SummaryBoxWhiskerGraph)
            Dim p_SummaryStatistic As SummaryStatistic
            Select Case p_WhichItem
                Case 0
                    p_SummaryStatistic = SummaryStatisticHelper.SummaryStatisticFromPercentileRange(p_SummaryGraph.WhiskerRange, True)
                Case 1
                    p_SummaryStatistic = SummaryStatisticHelper.SummaryStatisticFromPercentileRange(p_SummaryGraph.BoxRange, True)
                Case 2
                    p_SummaryStatistic = SummaryStatisticHelper.SummaryStatisticFromCenterlineStatistic(p_SummaryGraph.CenterlineStatistic)
                Case 3
                    p_SummaryStatistic = SummaryStatisticHelper.SummaryStatisticFromPercentileRange(p_SummaryGraph.BoxRange, False)
                Case 4
                    p_SummaryStatistic = SummaryStatisticHelper.SummaryStatisticFromPercentileRange(p_SummaryGraph.WhiskerRange, False)
                Case Else
                    Throw New ArgumentOutOfRangeException(p_WhichItem.ToString())
            End Select
            Return SummaryStatisticHelper.SummaryStatisticName(p_SummaryStatistic, Graph)
        End Get
    End Property

    ''' <summary>
    ''' Takes its colors from the first curve only; the graph must have at least one curve.
    ''' </summary>
    Friend Overrides Sub DrawLegend(ByVal g As Graphics)
        Dim p_ThisCurve As GraphCurve = Graph.Curves(0)

        ' The fill brush is sized to the laid-out box rectangle, so it matches the box drawn by
        ' the diagram.
        Using p_FillBrush As Brush = p_ThisCurve.CreateFillBrush(m_Diagram.BoxRectangle, True, False)
            Using p_InteriorPen As New Pen(p_ThisCurve.Graph.ForegroundColor)
                p_InteriorPen.DashStyle = Drawing2D.DashStyle.Dot
                Using p_ExteriorPen As New Pen(p_ThisCurve.ContrastColor)
                    p_ExteriorPen.DashStyle = Drawing2D.DashStyle.Dot
                    ' Label brush and font are passed as Nothing; the legend's text is drawn
                    ' afterwards by the label regions.
                    m_Diagram.Draw(g, Graph.ForegroundPen, p_ExteriorPen, p_InteriorPen, p_FillBrush, _
                                    p_ThisCurve.Color, Nothing, Nothing)
                End Using
            End Using
        End Using

        Dim p_Label As TextLayoutRegion
        For N As Integer = 0 To (NUM_LABELS - 1)
            p_Label = m_Labels(N)
            ' In debug-layout mode each label's bounds are filled in aqua first, to make the
            ' placement visible.
            If Graph.DebugLayout Then p_Label.FillBoundsRectangle(g, Color.Aqua)
            p_Label.DrawText(g)
        Next

    End Sub
End Class
