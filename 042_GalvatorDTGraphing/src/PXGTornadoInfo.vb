' Holds the per-bar low and high values of a tornado chart, classifies each bar by where its range
' sits relative to zero, and moves the data labels at both ends of each bar in an Excel chart so
' they sit inside or beside the bar. Callers first fill the state: NumBars through Initialize or
' the property, the copied low and high arrays, GraphMin and GraphMax, and either the bar types
' (via GetTornadoBarType or PutTornadoBarType) or the shading types via PutTornadoBarTypeShading.
' They then call UpdateTornadoDataLabelPositions or its six-series variant. Each update scales
' values to plot-area points, asks GetCurrentDataLabelWidth or GetCurrentDataLabelWidth2 for an
' estimated label width, and lets GetDataLabelNicePosition choose the label's left edge and
' whether it falls inside the bar. It then selects each label in Excel to move, hide or recolor
' it. The series each bar type reads its labels from must match between the width functions and
' the update methods.
Imports Microsoft.Office.Interop
Imports Galvator.DT.XLUtil

Friend Class PXGTornadoInfo

    ''' <summary>
    ''' Per-bar low and high values in data units, indexed from 0. Bar i uses element i of both, so
    ''' both need at least NumBars elements before GetTornadoBarType or an update runs. An empty
    ''' input array leaves the field Nothing.
    ''' </summary>
    Private m_MinValues() As Double
    Private m_MaxValues() As Double

    ''' <summary>
    ''' Number of bars processed by GetTornadoBarType and the update loops. It is not checked
    ''' against the array lengths.
    ''' </summary>
    Private m_NumBars As Integer
    ''' <summary>
    ''' Per-bar classification for the three-series layout, either filled by GetTornadoBarType or
    ''' copied in by PutTornadoBarType.
    ''' </summary>
    Private m_TornadoBarType() As TornadoBarRangeType
    ''' <summary>
    ''' Per-bar classification for the six-series shaded layout. Nothing in this class computes it,
    ''' so PutTornadoBarTypeShading must run before UpdateTornadoDataLabelPositions2.
    ''' </summary>
    Private m_TornadoBarTypeShading() As TornadoBarRangeTypeShading
    ''' <summary>
    ''' Data-unit range of the value axis. GraphMin is subtracted from every bar value, and GraphMax
    ''' minus GraphMin sets the points-per-unit scale.
    ''' </summary>
    Private m_GraphMin As Double
    Private m_GraphMax As Double

    Private m_UseBackground As Boolean
    ''' <summary>
    ''' Font color given to a data label that GetDataLabelNicePosition placed inside its bar.
    ''' </summary>
    Private m_NicelLabelColor As System.Drawing.Color
    Private m_ForegroundlLabelColor As System.Drawing.Color
    Private m_TornadoBarTypeSpecial As TornadoBarTypeSpecial
    ''' <summary>
    ''' Per-bar shading direction values, read back through the default indexer ShadingDirection.
    ''' </summary>
    Private m_TornadoBarShadingDirection() As Double
    Private m_TornadoShadingInBars As Boolean

    ''' <summary>
    ''' Sets only the bar count; the value and type arrays are supplied separately through the Put
    ''' methods.
    ''' </summary>
    Public Sub Initialize(p_NumBars As Integer)
        m_NumBars = p_NumBars
    End Sub

    Public Property TornadoShadingInBars() As Boolean
        Get
            TornadoShadingInBars = m_TornadoShadingInBars
        End Get
        Set(value As Boolean)
            m_TornadoShadingInBars = value
        End Set
    End Property

    Public Property TornadoBarTypeSpecial() As TornadoBarTypeSpecial
        Get
            TornadoBarTypeSpecial = m_TornadoBarTypeSpecial
        End Get

        Set(Value As TornadoBarTypeSpecial)
            m_TornadoBarTypeSpecial = Value
        End Set
    End Property


    Public Property NumBars() As Integer
        Get
            NumBars = m_NumBars
        End Get
        Set(Value As Integer)
            m_NumBars = Value
        End Set
    End Property

    Public Property NicelLabelColor() As System.Drawing.Color
        Get
            NicelLabelColor = m_NicelLabelColor
        End Get
        Set(value As System.Drawing.Color)
            m_NicelLabelColor = value
        End Set
    End Property

    Public Property UseBackground() As Boolean
        Get
            UseBackground = m_UseBackground
        End Get
        Set(value As Boolean)
            m_UseBackground = value
        End Set
    End Property

    Public Property ForegroundlLabelColor() As System.Drawing.Color
        Get
            ForegroundlLabelColor = m_ForegroundlLabelColor
        End Get
        Set(value As System.Drawing.Color)
            m_ForegroundlLabelColor = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only, like GraphMax: the stored bounds are read only by the two update methods when
    ''' scaling.
    ''' </summary>
    Public WriteOnly Property GraphMin() As Double
        Set(value As Double)
            m_GraphMin = value
        End Set
    End Property

    Public WriteOnly Property GraphMax() As Double
        Set(value As Double)
            m_GraphMax = value
        End Set
    End Property


    ''' <summary>
    ''' Copies the values so later changes to the caller's array do not affect this object. An empty
    ''' array sets the field to Nothing, and a Nothing argument throws when its Length is read.
    ''' </summary>
    Public Sub PutTornadoBarShadingDirection(p_ShadingDirection() As Double)
        If p_ShadingDirection.Length > 0 Then
            ReDim m_TornadoBarShadingDirection(0 To p_ShadingDirection.Length - 1)
            System.Array.Copy(p_ShadingDirection, m_TornadoBarShadingDirection, p_ShadingDirection.Length)
        Else
            m_TornadoBarShadingDirection = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Default indexer, so an instance can be indexed directly by bar number. An index outside the
    ''' stored array, or a read after an empty Put, throws.
    ''' </summary>
    Default Public ReadOnly Property ShadingDirection(p_Value As Integer) As Double
        Get
            ShadingDirection = m_TornadoBarShadingDirection(p_Value)
        End Get
    End Property

    ''' <summary>
    ''' Same copy rule as the other Put methods: element i becomes bar i's low value, and an empty
    ''' array clears the field to Nothing.
    ''' </summary>
    Public Sub PutMinValues(p_MinValues() As Double)
        If p_MinValues.Length > 0 Then
            ReDim m_MinValues(0 To p_MinValues.Length - 1)
            System.Array.Copy(p_MinValues, m_MinValues, p_MinValues.Length)
        Else
            m_MinValues = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns bar p_Value's stored low value with no bounds check of its own.
    ''' </summary>
    Public ReadOnly Property MinValues(p_Value As Integer) As Double
        Get
            MinValues = m_MinValues(p_Value)
        End Get
    End Property

    ''' <summary>
    ''' ByRef changes nothing for the caller here, because the argument is only read and copied,
    ''' never reassigned.
    ''' </summary>
    Public Sub PutMaxValues(ByRef p_MaxValues() As Double)
        If p_MaxValues.Length > 0 Then
            ReDim m_MaxValues(0 To p_MaxValues.Length - 1)
            System.Array.Copy(p_MaxValues, m_MaxValues, p_MaxValues.Length)
        Else
            m_MaxValues = Nothing
        End If
    End Sub

    Public ReadOnly Property MaxValues(p_Value As Integer) As Double
        Get
            MaxValues = m_MaxValues(p_Value)
        End Get
    End Property

    ''' <summary>
    ''' Lets a caller supply the three-way classification directly instead of deriving it with
    ''' GetTornadoBarType; the array is copied.
    ''' </summary>
    Public Sub PutTornadoBarType(ByRef p_TornadoBarType() As TornadoBarRangeType)
        If p_TornadoBarType.Length > 0 Then
            ReDim m_TornadoBarType(0 To p_TornadoBarType.Length - 1)
            System.Array.Copy(p_TornadoBarType, m_TornadoBarType, p_TornadoBarType.Length)
        Else
            m_TornadoBarType = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Supplies the six-way shaded classification used by UpdateTornadoDataLabelPositions2 and
    ''' GetCurrentDataLabelWidth2; the array is copied.
    ''' </summary>
    Public Sub PutTornadoBarTypeShading(p_TornadoBarType() As TornadoBarRangeTypeShading)
        If p_TornadoBarType.Length > 0 Then
            ReDim m_TornadoBarTypeShading(0 To p_TornadoBarType.Length - 1)
            System.Array.Copy(p_TornadoBarType, m_TornadoBarTypeShading, p_TornadoBarType.Length)
        Else
            m_TornadoBarTypeShading = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The index is a Short, so bar numbers read through this property are limited to the Short
    ''' range.
    ''' </summary>
    Public ReadOnly Property TornadoBarType(ByVal t_Index As Short) As TornadoBarRangeType
        Get
            TornadoBarType = m_TornadoBarType(t_Index)
        End Get
    End Property

    Public ReadOnly Property TornadoBarTypeShading(ByVal t_Index As Short) As TornadoBarRangeTypeShading
        Get
            TornadoBarTypeShading = m_TornadoBarTypeShading(t_Index)
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds m_TornadoBarType from the stored low and high values, replacing anything set by
    ''' PutTornadoBarType. Worked cases: low -3 and high -1 gives Negative. Low -2 and high 0, and
    ''' low 0 and high 5, both give CrossesZero, because zero at either end counts as crossing. Low
    ''' 1 and high 5 gives Positive.
    ''' </summary>
    Public Sub GetTornadoBarType()
        Dim i As Integer
        Dim t_MaxValue As Double
        Dim t_MinValue As Double
        ' The upper bound is m_NumBars, so the array has NumBars + 1 slots. The loop fills slots 0
        ' to NumBars - 1, and the last slot keeps the enum's default value.
        ReDim m_TornadoBarType(0 To m_NumBars)
        For i = 0 To m_NumBars - 1
            t_MinValue = m_MinValues(i)
            t_MaxValue = m_MaxValues(i)
            ' Both ends below zero is Negative. Otherwise, a range that reaches zero from at or
            ' below it is CrossesZero, and every remaining case falls to Positive.
            If t_MinValue < 0 And t_MaxValue < 0 Then
                m_TornadoBarType(i) = TornadoBarRangeType.TornadoBarRangeNegative
            ElseIf t_MinValue <= 0 And t_MaxValue >= 0 Then
                m_TornadoBarType(i) = TornadoBarRangeType.TornadoBarRangeCrossesZero
            Else
                m_TornadoBarType(i) = TornadoBarRangeType.TornadoBarRangePositive
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns a label's left edge, measured from the inner plot area's left side, for one end of a
    ''' bar, and reports through t_InsideBar whether the label sits inside the bar. p_BarPosition is
    ''' that end's offset in points, and the inner width is halved to tell which half of the plot
    ''' the end lies in. An end value outside the two cases returns 0 and leaves t_InsideBar
    ''' unchanged.
    ''' </summary>
    Public Function GetDataLabelNicePosition(ByRef p_TornadoBarEnd As TornadoBarEnd, p_BarPosition As Double, p_DataLabelWidth As Double, p_PlotInnerWidth As Double, p_BarWidth As Double, ByRef t_InsideBar As Boolean) As Double
        Dim t_DataLabelWidth As Double
        Dim t_PlotHalfWidth As Double
        Dim t_BarPosition As Double
        Dim t_AdjustmentDataLabelLeft As Double
        Dim t_ReturnValue As Double
        Dim t_PossibleBarWidth As Double
        t_DataLabelWidth = p_DataLabelWidth
        t_PlotHalfWidth = p_PlotInnerWidth / 2
        t_BarPosition = p_BarPosition
        ' Always 0 here, so it adds nothing to any width comparison or offset below.
        t_AdjustmentDataLabelLeft = 0
        t_PossibleBarWidth = p_BarWidth
        Select Case p_TornadoBarEnd
            ' Right end: in the left half, the label starts at the bar end and extends outward. In
            ' the right half, it goes inside, ending at the bar end, when it is narrower than the
            ' bar. Example with inner width 400 (half 200), label width 20 and bar width 150: an
            ' end at 300 returns 280 with inside True, and an end at 120 returns 120 with inside
            ' False.
            Case TornadoBarEnd.TornadoBarEndRight
                If t_BarPosition < t_PlotHalfWidth Then
                    t_ReturnValue = t_BarPosition
                    t_InsideBar = False
                Else
                    If t_DataLabelWidth + t_AdjustmentDataLabelLeft < t_PossibleBarWidth Then
                        t_ReturnValue = t_BarPosition - t_DataLabelWidth - t_AdjustmentDataLabelLeft
                        ' data label is going inside
                        t_InsideBar = True
                    Else
                        t_ReturnValue = t_BarPosition
                        ' data label is going outside
                        t_InsideBar = False
                    End If
                End If
            ' Left end: in the right half, the label ends at the bar start, outside the bar. In
            ' the left half, it goes inside, starting at the bar start, only when twice its width
            ' is less than the bar width. With half width 200, label 20 and bar 150: a start at
            ' 100 gives 100 inside, since 40 < 150, and a start at 250 gives 230 outside. A bar
            ' only 30 wide starting at 100 gives 80 outside.
            Case TornadoBarEnd.TornadoBarEndLeft
                If t_BarPosition > t_PlotHalfWidth Then
                    t_ReturnValue = t_BarPosition - t_DataLabelWidth - t_AdjustmentDataLabelLeft
                    ' data label is going outside
                    t_InsideBar = False
                Else
                    If t_DataLabelWidth * 2 + t_AdjustmentDataLabelLeft < t_PossibleBarWidth Then
                        t_ReturnValue = t_BarPosition
                        ' data label is inside
                        t_InsideBar = True
                    Else
                        t_ReturnValue = t_BarPosition - t_DataLabelWidth - t_AdjustmentDataLabelLeft
                        'data label is going outside
                        t_InsideBar = False
                    End If
                End If
        End Select
        GetDataLabelNicePosition = t_ReturnValue
    End Function

    ''' <summary>
    ''' Positions the two data labels of every bar in the three-series layout, using
    ''' m_TornadoBarType to pick which series holds each end's label. Negative uses p_Series3 for
    ''' the left end and p_Series2 for the right, CrossesZero uses p_Series3 and p_Series4, and
    ''' Positive uses p_Series2 and p_Series4. NumBars, the low and high arrays, GraphMin, GraphMax
    ''' and the bar types must be set first.
    ''' </summary>
    Public Sub UpdateTornadoDataLabelPositions(p_ExcelChart As Excel.Chart, p_Series2 As Excel.Series,
                                               p_Series3 As Excel.Series, p_Series4 As Excel.Series)

        Dim t_MaxValue As Double
        Dim t_MinValue As Double
        Dim i As Integer
        Dim t_ScalingFactor As Double


        Dim t_PlotAreaWidth As Double
        Dim t_PlotAreaInsideWidth As Double
        Dim t_PlotAreaInsideLeft As Double
        ' These reads come before On Error Resume Next, so a failure here still reaches the
        ' caller.
        t_PlotAreaWidth = XLChartInExcelHelper.PlotArea_GetWidth(p_ExcelChart)
        t_PlotAreaInsideWidth = XLChartInExcelHelper.PlotArea_GetInsideWidth(p_ExcelChart)
        t_PlotAreaInsideLeft = XLChartInExcelHelper.PlotArea_GetInsideLeft(p_ExcelChart)

        ' Points per data unit across the inner plot width. With no bars or a zero range, the
        ' divisor falls back to 1, which keeps the result finite. Example: inner width 400,
        ' GraphMin -50 and GraphMax 150 give 400 / 200 = 2 points per unit.
        If m_NumBars < 1 Or m_GraphMax - m_GraphMin = 0 Then
            t_ScalingFactor = t_PlotAreaInsideWidth / 1
        Else
            t_ScalingFactor = t_PlotAreaInsideWidth / (m_GraphMax - m_GraphMin)
        End If

        Dim t_InsideBar As Boolean
        Dim t_Inside1 As Boolean
        Dim t_Inside2 As Boolean
        Dim t_CurrentBarWidth As Double
        Dim t_CurrentDataLabelWidth As Double

        ' From here on, any failing statement is skipped and execution continues, so a missing
        ' point, label or array element does not stop the loop. A variable whose assignment is
        ' skipped keeps its value from the previous bar.
        On Error Resume Next

        For i = 0 To m_NumBars - 1
            ' Shifts each end so GraphMin maps to 0, then scales it to points. With factor 2 and
            ' GraphMin -50 as above, a bar from -20 to 60 becomes offsets 60 and 220, so its width
            ' is 160 points.
            t_MinValue = m_MinValues(i) - m_GraphMin
            t_MaxValue = m_MaxValues(i) - m_GraphMin
            t_MinValue = t_ScalingFactor * t_MinValue
            t_MaxValue = t_ScalingFactor * t_MaxValue

            t_CurrentBarWidth = t_MaxValue - t_MinValue
            ' Left end first: estimate the width of that end's label text, then place the label.
            ' The inner plot left is added afterwards to turn the offset into a chart position.
            t_CurrentDataLabelWidth = GetCurrentDataLabelWidth(m_TornadoBarType(i), TornadoBarEnd.TornadoBarEndLeft,
                                                               i, p_Series2, p_Series3, p_Series4)
            t_MinValue = GetDataLabelNicePosition(TornadoBarEnd.TornadoBarEndLeft, t_MinValue,
                                                  t_CurrentDataLabelWidth, t_PlotAreaInsideWidth, t_CurrentBarWidth,
                                                  t_Inside1) + t_PlotAreaInsideLeft
            ' The right end reuses t_CurrentDataLabelWidth, so from here on it holds the right
            ' label's width, which the right-edge overflow checks below rely on.
            t_CurrentDataLabelWidth = GetCurrentDataLabelWidth(m_TornadoBarType(i), TornadoBarEnd.TornadoBarEndRight,
                                                               i, p_Series2, p_Series3, p_Series4)
            t_MaxValue = GetDataLabelNicePosition(TornadoBarEnd.TornadoBarEndRight, t_MaxValue,
                                                  t_CurrentDataLabelWidth, t_PlotAreaInsideWidth, t_CurrentBarWidth,
                                                  t_Inside2) + t_PlotAreaInsideLeft

            Dim tt_Help As TornadoBarRangeType
            tt_Help = m_TornadoBarType(i)
            Select Case tt_Help
                Case TornadoBarRangeType.TornadoBarRangeNegative
                Case TornadoBarRangeType.TornadoBarRangePositive
                Case TornadoBarRangeType.TornadoBarRangeCrossesZero
            End Select

            ' Each label is selected first because its move is done through
            ' g_ExcelApplication.Selection.Left, so the Select must come right before the Left
            ' assignment for the same label. Points are 1-based, hence i + 1.
            Select Case m_TornadoBarType(i)
                Case TornadoBarRangeType.TornadoBarRangeNegative
                    p_Series3.Points(i + 1).DataLabel.Select()
                    ' A left label that would start left of the inner plot area is hidden by
                    ' making its text fill invisible, not moved. This method never sets Visible
                    ' back to true.
                    If t_MinValue < XLChartInExcelHelper.PlotArea_GetInsideLeft(p_ExcelChart) Then
                        p_Series3.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MinValue
                    End If


                    p_Series2.Points(i + 1).DataLabel.Select()
                    ' A right label is hidden when its estimated right edge passes the plot area's
                    ' full width, not the inner width used for scaling.
                    If t_MaxValue + t_CurrentDataLabelWidth > XLChartInExcelHelper.PlotArea_GetWidth(p_ExcelChart) Then
                        p_Series2.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MaxValue
                    End If
                    ' Only labels placed inside a bar are recolored; labels outside keep whatever
                    ' font color they already have.
                    If t_Inside1 Then p_Series3.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor
                    If t_Inside2 Then p_Series2.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor


                ' Same steps as above, with the right-end label on p_Series4. The series choices
                ' must match GetCurrentDataLabelWidth so the measured text belongs to the label
                ' being moved.
                Case TornadoBarRangeType.TornadoBarRangeCrossesZero
                    p_Series3.Points(i + 1).DataLabel.Select()
                    If t_MinValue < XLChartInExcelHelper.PlotArea_GetInsideLeft(p_ExcelChart) Then
                        p_Series3.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MinValue
                    End If


                    p_Series4.Points(i + 1).DataLabel.Select()
                    If t_MaxValue + t_CurrentDataLabelWidth > XLChartInExcelHelper.PlotArea_GetWidth(p_ExcelChart) Then
                        p_Series4.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MaxValue
                    End If
                    If t_Inside1 Then p_Series3.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor
                    If t_Inside2 Then p_Series4.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor


                ' Positive bars take the left label from p_Series2 and the right label from
                ' p_Series4.
                Case TornadoBarRangeType.TornadoBarRangePositive
                    p_Series2.Points(i + 1).DataLabel.Select()
                    If t_MinValue < XLChartInExcelHelper.PlotArea_GetInsideLeft(p_ExcelChart) Then
                        p_Series2.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MinValue
                    End If


                    p_Series4.Points(i + 1).DataLabel.Select()
                    If t_MaxValue + t_CurrentDataLabelWidth > XLChartInExcelHelper.PlotArea_GetWidth(p_ExcelChart) Then
                        p_Series4.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MaxValue
                    End If

                    If t_Inside1 Then p_Series2.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor
                    If t_Inside2 Then p_Series4.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Six-series counterpart of UpdateTornadoDataLabelPositions: scaling, width estimation,
    ''' placement, hiding and recoloring work the same way, but the case comes from
    ''' m_TornadoBarTypeShading. Left/right series by case: NegativeShading 3/1,
    ''' NegativeCrossesBaseline 3/2, CrossesZeroShading 1/6, CrossesZeroCrossesNegativeBaseline 2/6,
    ''' CrossesZeroCrossesPositiveBaseline 1/6, PositiveShading 4/6 and PositiveCrossesBaseline 5/6.
    ''' </summary>
    Public Sub UpdateTornadoDataLabelPositions2(p_ExcelChart As Excel.Chart,
                                                p_Series1 As Excel.Series, p_Series2 As Excel.Series,
                                                p_Series3 As Excel.Series, p_Series4 As Excel.Series,
                                                p_Series5 As Excel.Series, p_Series6 As Excel.Series)

        Dim t_MaxValue As Double
        Dim t_MinValue As Double
        Dim i As Integer
        Dim t_ScalingFactor As Double

        Dim t_PlotAreaWidth As Double
        Dim t_PlotAreaInsideWidth As Double
        Dim t_PlotAreaInsideLeft As Double
        t_PlotAreaWidth = XLChartInExcelHelper.PlotArea_GetWidth(p_ExcelChart)
        t_PlotAreaInsideWidth = XLChartInExcelHelper.PlotArea_GetInsideWidth(p_ExcelChart)
        t_PlotAreaInsideLeft = XLChartInExcelHelper.PlotArea_GetInsideLeft(p_ExcelChart)

        If m_NumBars < 1 Or m_GraphMax - m_GraphMin = 0 Then
            t_ScalingFactor = t_PlotAreaInsideWidth / 1
        Else
            t_ScalingFactor = t_PlotAreaInsideWidth / (m_GraphMax - m_GraphMin)
        End If

        Dim t_InsideBar As Boolean
        Dim t_Inside1 As Boolean
        Dim t_Inside2 As Boolean
        Dim t_CurrentBarWidth As Double
        Dim t_CurrentDataLabelWidth As Double

        ' As in the three-series version, errors inside the loop are skipped statement by
        ' statement, while the plot-area reads above are not covered.
        On Error Resume Next

        For i = 0 To m_NumBars - 1
            t_MinValue = m_MinValues(i) - m_GraphMin
            t_MaxValue = m_MaxValues(i) - m_GraphMin
            t_MinValue = t_ScalingFactor * t_MinValue
            t_MaxValue = t_ScalingFactor * t_MaxValue

            t_CurrentBarWidth = t_MaxValue - t_MinValue
            ' Width lookups use GetCurrentDataLabelWidth2 with the same shading type, so both
            ' methods' series choices must stay identical.
            t_CurrentDataLabelWidth = GetCurrentDataLabelWidth2(m_TornadoBarTypeShading(i),
                                                                TornadoBarEnd.TornadoBarEndLeft, i, p_Series1, p_Series2, p_Series3, p_Series4, p_Series5, p_Series6)
            t_MinValue = GetDataLabelNicePosition(TornadoBarEnd.TornadoBarEndLeft, t_MinValue,
                                                  t_CurrentDataLabelWidth, t_PlotAreaInsideWidth, t_CurrentBarWidth,
                                                  t_Inside1) + t_PlotAreaInsideLeft
            t_CurrentDataLabelWidth = GetCurrentDataLabelWidth2(m_TornadoBarTypeShading(i),
                                                                TornadoBarEnd.TornadoBarEndRight, i, p_Series1, p_Series2, p_Series3, p_Series4, p_Series5, p_Series6)
            t_MaxValue = GetDataLabelNicePosition(TornadoBarEnd.TornadoBarEndRight, t_MaxValue,
                                                  t_CurrentDataLabelWidth, t_PlotAreaInsideWidth, t_CurrentBarWidth,
                                                  t_Inside2) + t_PlotAreaInsideLeft

            ' A shading value outside these seven cases moves nothing for that bar.
            Select Case m_TornadoBarTypeShading(i)

                Case TornadoBarRangeTypeShading.TornadoBarRangeNegativeShading
                    p_Series3.Points(i + 1).DataLabel.Select()
                    If t_MinValue < XLChartInExcelHelper.PlotArea_GetInsideLeft(p_ExcelChart) Then
                        p_Series3.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MinValue
                    End If

                    p_Series1.Points(i + 1).DataLabel.Select()
                    If t_MaxValue + t_CurrentDataLabelWidth > XLChartInExcelHelper.PlotArea_GetWidth(p_ExcelChart) Then
                        p_Series1.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MaxValue
                    End If
                    If t_Inside1 Then p_Series3.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor
                    If t_Inside2 Then p_Series1.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor

                Case TornadoBarRangeTypeShading.TornadoBarRangeNegativeCrossesBaseline
                    p_Series3.Points(i + 1).DataLabel.Select()
                    If t_MinValue < XLChartInExcelHelper.PlotArea_GetInsideLeft(p_ExcelChart) Then
                        p_Series3.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MinValue
                    End If

                    p_Series2.Points(i + 1).DataLabel.Select()
                    If t_MaxValue + t_CurrentDataLabelWidth > XLChartInExcelHelper.PlotArea_GetWidth(p_ExcelChart) Then
                        p_Series2.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MaxValue
                    End If
                    If t_Inside1 Then p_Series3.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor
                    If t_Inside2 Then p_Series2.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor

                ' CrossesZeroShading and CrossesZeroCrossesPositiveBaseline both use p_Series1 for
                ' the left label and p_Series6 for the right.
                Case TornadoBarRangeTypeShading.TornadoBarRangeCrossesZeroShading
                    p_Series1.Points(i + 1).DataLabel.Select()
                    If t_MinValue < XLChartInExcelHelper.PlotArea_GetInsideLeft(p_ExcelChart) Then
                        p_Series1.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MinValue
                    End If


                    p_Series6.Points(i + 1).DataLabel.Select()
                    If t_MaxValue + t_CurrentDataLabelWidth > XLChartInExcelHelper.PlotArea_GetWidth(p_ExcelChart) Then
                        p_Series6.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MaxValue
                    End If
                    If t_Inside1 Then p_Series1.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor
                    If t_Inside2 Then p_Series6.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor

                ' The negative-baseline crossing case takes its left label from p_Series2 instead.
                Case TornadoBarRangeTypeShading.TornadoBarRangeCrossesZeroCrossesNegativeBaseline
                    p_Series2.Points(i + 1).DataLabel.Select()
                    If t_MinValue < XLChartInExcelHelper.PlotArea_GetInsideLeft(p_ExcelChart) Then
                        p_Series2.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MinValue
                    End If


                    p_Series6.Points(i + 1).DataLabel.Select()
                    If t_MaxValue + t_CurrentDataLabelWidth > XLChartInExcelHelper.PlotArea_GetWidth(p_ExcelChart) Then
                        p_Series6.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MaxValue
                    End If
                    If t_Inside1 Then p_Series2.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor
                    If t_Inside2 Then p_Series6.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor

                Case TornadoBarRangeTypeShading.TornadoBarRangeCrossesZeroCrossesPositiveBaseline
                    p_Series1.Points(i + 1).DataLabel.Select()
                    If t_MinValue < XLChartInExcelHelper.PlotArea_GetInsideLeft(p_ExcelChart) Then
                        p_Series1.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MinValue
                    End If


                    p_Series6.Points(i + 1).DataLabel.Select()
                    If t_MaxValue + t_CurrentDataLabelWidth > XLChartInExcelHelper.PlotArea_GetWidth(p_ExcelChart) Then
                        p_Series6.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MaxValue
                    End If
                    If t_Inside1 Then p_Series1.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor
                    If t_Inside2 Then p_Series6.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor

                ' Every crossing and positive case puts the right label on p_Series6; only the
                ' left series differs between them.
                Case TornadoBarRangeTypeShading.TornadoBarRangePositiveShading
                    p_Series4.Points(i + 1).DataLabel.Select()
                    If t_MinValue < XLChartInExcelHelper.PlotArea_GetInsideLeft(p_ExcelChart) Then
                        p_Series4.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MinValue
                    End If


                    p_Series6.Points(i + 1).DataLabel.Select()
                    If t_MaxValue + t_CurrentDataLabelWidth > XLChartInExcelHelper.PlotArea_GetWidth(p_ExcelChart) Then
                        p_Series6.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MaxValue
                    End If

                    If t_Inside1 Then p_Series4.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor
                    If t_Inside2 Then p_Series6.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor

                ' PositiveCrossesBaseline is the only case using p_Series5, for its left label.
                Case TornadoBarRangeTypeShading.TornadoBarRangePositiveCrossesBaseline
                    p_Series5.Points(i + 1).DataLabel.Select()
                    If t_MinValue < XLChartInExcelHelper.PlotArea_GetInsideLeft(p_ExcelChart) Then
                        p_Series5.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MinValue
                    End If


                    p_Series6.Points(i + 1).DataLabel.Select()
                    If t_MaxValue + t_CurrentDataLabelWidth > XLChartInExcelHelper.PlotArea_GetWidth(p_ExcelChart) Then
                        p_Series6.Points(i + 1).DataLabel.Format.TextFrame2.TextRange.Font.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
                    Else
                        g_ExcelApplication.Selection.Left = t_MaxValue
                    End If
                    If t_Inside1 Then p_Series5.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor
                    If t_Inside2 Then p_Series6.Points(i + 1).DataLabel.Font.Color = m_NicelLabelColor
            End Select
        Next
    End Sub


    ''' <summary>
    ''' Estimates label width at 5 points per character without measuring the font, so the
    ''' inside/outside and overflow decisions follow text length only. Example: "-12.5" has 5
    ''' characters and gives 25. Len of Nothing is 0.
    ''' </summary>
    Public Function GetLabelWidthBasedOnTextString(p_String As String) As Single
        GetLabelWidthBasedOnTextString = Len(p_String) * 5.0
    End Function

    ''' <summary>
    ''' Reads the label text of the point at p_Index + 1 from the series that holds the requested
    ''' end for this bar type, and turns it into a width with GetLabelWidthBasedOnTextString. A bar
    ''' type outside the three cases returns 0, the function's default value.
    ''' </summary>
    Public Function GetCurrentDataLabelWidth(p_TornadoBarType As TornadoBarRangeType, p_TornadoBarEnd As TornadoBarEnd, p_Index As Integer, p_Series2 As Excel.Series, p_Series3 As Excel.Series, p_Series4 As Excel.Series) As Single
        Dim t_String As String
        t_String = String.Empty
        Select Case p_TornadoBarType
            Case TornadoBarRangeType.TornadoBarRangeNegative
                If p_TornadoBarEnd = TornadoBarEnd.TornadoBarEndLeft Then
                    t_String = p_Series3.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth = GetLabelWidthBasedOnTextString(t_String)
                Else
                    t_String = p_Series2.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth = GetLabelWidthBasedOnTextString(t_String)
                End If
            Case TornadoBarRangeType.TornadoBarRangeCrossesZero
                If p_TornadoBarEnd = TornadoBarEnd.TornadoBarEndLeft Then
                    t_String = p_Series3.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth = GetLabelWidthBasedOnTextString(t_String)
                Else
                    t_String = p_Series4.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth = GetLabelWidthBasedOnTextString(t_String)
                End If
            Case TornadoBarRangeType.TornadoBarRangePositive
                If p_TornadoBarEnd = TornadoBarEnd.TornadoBarEndLeft Then
                    t_String = p_Series2.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth = GetLabelWidthBasedOnTextString(t_String)
                Else
                    t_String = p_Series4.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth = GetLabelWidthBasedOnTextString(t_String)
                End If
        End Select
    End Function

    ''' <summary>
    ''' Six-series form of GetCurrentDataLabelWidth keyed on the shading type, using the same series
    ''' per case and end as UpdateTornadoDataLabelPositions2. An unmatched type returns 0.
    ''' </summary>
    Public Function GetCurrentDataLabelWidth2(p_TornadoBarTypeShading As TornadoBarRangeTypeShading, p_TornadoBarEnd As TornadoBarEnd,
                                    p_Index As Integer, p_Series1 As Excel.Series, p_Series2 As Excel.Series,
                                    p_Series3 As Excel.Series, p_Series4 As Excel.Series,
                                    p_Series5 As Excel.Series, p_Series6 As Excel.Series) As Single
        Dim t_String As String
        t_String = String.Empty
        Select Case p_TornadoBarTypeShading
            Case TornadoBarRangeTypeShading.TornadoBarRangeNegativeShading
                If p_TornadoBarEnd = TornadoBarEnd.TornadoBarEndLeft Then
                    t_String = p_Series3.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth2 = GetLabelWidthBasedOnTextString(t_String)
                Else
                    t_String = p_Series1.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth2 = GetLabelWidthBasedOnTextString(t_String)
                End If
            Case TornadoBarRangeTypeShading.TornadoBarRangeNegativeCrossesBaseline
                If p_TornadoBarEnd = TornadoBarEnd.TornadoBarEndLeft Then
                    t_String = p_Series3.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth2 = GetLabelWidthBasedOnTextString(t_String)
                Else
                    t_String = p_Series2.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth2 = GetLabelWidthBasedOnTextString(t_String)
                End If
            Case TornadoBarRangeTypeShading.TornadoBarRangeCrossesZeroShading
                If p_TornadoBarEnd = TornadoBarEnd.TornadoBarEndLeft Then
                    t_String = p_Series1.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth2 = GetLabelWidthBasedOnTextString(t_String)
                Else
                    t_String = p_Series6.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth2 = GetLabelWidthBasedOnTextString(t_String)
                End If
            Case TornadoBarRangeTypeShading.TornadoBarRangeCrossesZeroCrossesNegativeBaseline
                If p_TornadoBarEnd = TornadoBarEnd.TornadoBarEndLeft Then
                    t_String = p_Series2.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth2 = GetLabelWidthBasedOnTextString(t_String)
                Else
                    t_String = p_Series6.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth2 = GetLabelWidthBasedOnTextString(t_String)
                End If
            Case TornadoBarRangeTypeShading.TornadoBarRangeCrossesZeroCrossesPositiveBaseline
                If p_TornadoBarEnd = TornadoBarEnd.TornadoBarEndLeft Then
                    t_String = p_Series1.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth2 = GetLabelWidthBasedOnTextString(t_String)
                Else
                    t_String = p_Series6.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth2 = GetLabelWidthBasedOnTextString(t_String)
                End If
            Case TornadoBarRangeTypeShading.TornadoBarRangePositiveShading
                If p_TornadoBarEnd = TornadoBarEnd.TornadoBarEndLeft Then
                    t_String = p_Series4.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth2 = GetLabelWidthBasedOnTextString(t_String)
                Else
                    t_String = p_Series6.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth2 = GetLabelWidthBasedOnTextString(t_String)
                End If
            Case TornadoBarRangeTypeShading.TornadoBarRangePositiveCrossesBaseline
                If p_TornadoBarEnd = TornadoBarEnd.TornadoBarEndLeft Then
                    t_String = p_Series5.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth2 = GetLabelWidthBasedOnTextString(t_String)
                Else
                    t_String = p_Series6.Points(p_Index + 1).DataLabel.Text
                    GetCurrentDataLabelWidth2 = GetLabelWidthBasedOnTextString(t_String)
                End If
        End Select
    End Function
End Class
