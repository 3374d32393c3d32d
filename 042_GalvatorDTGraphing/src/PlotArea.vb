' Holds the plot area of a graph: its fill colour, an optional one- or two-line watermark, the
' layout rectangle it occupies, the conversions between data values and layout pixels, and a
' mouse-driven rectangular zoom. The owning Graph drives it in order: ResetLayoutState, then
' PerformInitialLayout, which takes the rectangle and registers the zoom region, then
' PerformFinalLayout, which sizes and places the watermark, and then the Draw methods. The zoom
' runs as a small state machine fed by mouse events from a LayoutRegion. When a drag finishes, it
' rewrites the X and primary Y axis ranges. The colour is the only value written to and read back
' from the graph stream.
#If TARGET_DB <= 0 Then
Option Explicit On 
Option Strict On
Option Infer Off
#End If

Imports Galvator.DT.Graphing.Layout

''' <summary>
''' AutoDual builds a dual COM interface from the public members, so COM clients can reach Color,
''' WatermarkText, LayoutRectangleCOM and the zoom methods directly.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public NotInheritable Class PlotArea
    Implements IDisposable
    '
    '   Owned by the Graph object and is accessed through it's
    '   Layout property
    '
#Region "Private Member Vars"
    ''' <summary>
    ''' Set once by Dispose so that repeated Dispose calls do nothing and CheckDisposed can throw
    ''' afterwards.
    ''' </summary>
    Private m_Disposed As Boolean
    Private m_Graph As Graph
    Private m_ScalingZoomSupported As Boolean
    ''' <summary>
    ''' Color.Empty means "automatic": the Color getter then substitutes AutomaticColor, while
    ''' serialization stores the Empty value itself so the automatic choice survives a round trip.
    ''' </summary>
    Private m_Color As Color
    ''' <summary>
    ''' The watermark is kept as two parts split at the first CR LF; the sub text is "" rather than
    ''' Nothing when there is no second line.
    ''' </summary>
    Private m_WatermarkMainText As String
    Private m_WatermarkSubText As String
    ''' <summary>
    ''' Set by PerformInitialLayout; also used as the clamp and hit-test bounds for the zoom gesture
    ''' and as the area filled by DrawBackground.
    ''' </summary>
    Private m_LayoutRect As Rectangle
    Private m_WatermarkMainTextVisible As Boolean
    Private m_WatermarkMainTextRect As Rectangle
    Private m_WatermarkSubTextVisible As Boolean
    Private m_WatermarkSubTextRect As Rectangle
    Private m_WatermarkMainFont As Font
    Private m_WatermarkSubTextFont As Font
    ''' <summary>
    ''' Off, WaitingForMouseDown or WaitingForMouseUp; ScalingZoomInProgress and DrawZoomScaling
    ''' both key off this value.
    ''' </summary>
    Private m_ScalingZoomState As ScalingZoomState
    ''' <summary>
    ''' WithEvents so its MouseAction events reach ScalingZoomInteractionEventHandler; its bounds
    ''' follow m_LayoutRect after each initial layout.
    ''' </summary>
    Private WithEvents m_ScalingZoomInteractionObject As LayoutRegion
    ''' <summary>
    ''' Layout-pixel corner where the drag started; the opposite corner comes from the current mouse
    ''' position.
    ''' </summary>
    Private m_ScalingZoomAnchorPoint As Point
    ''' <summary>
    ''' Live drag rectangle in layout pixels; Empty outside a drag, which also stops DrawZoomScaling
    ''' from drawing.
    ''' </summary>
    Private m_ScalingZoomDisplayRect As Rectangle
#End Region
#Region "Reserved Method"
    Public Sub Reserved()
        '
        '   This placeholder ensures that this class instance is registered 
        '   in the root COM namespace when exposed through the root hierarchy -
        '   and accessed as a property (versus a method call)
        '
    End Sub
#End Region
#Region "Constructors/Destructors"
    ''' <summary>
    ''' A reader that cannot seek to the PlotArea entry is dropped, so a stream without that entry
    ''' falls back to defaults instead of reading some other item's bytes as a colour.
    ''' </summary>
    Friend Sub New(ByVal p_Graph As Graph, ByVal p_ScalingZoomSupported As Boolean, ByVal gr As GraphReader)
        m_Graph = p_Graph
        m_ScalingZoomSupported = p_ScalingZoomSupported
        If Not gr Is Nothing Then
            ' SeekOffset returning False turns the load into a fresh initialization.
            If Not gr.SeekOffset(OffsetTableItem.PlotArea) Then gr = Nothing
        End If
        InitializeStandardProperties(gr, False)
        '
        '   Operation initialization
        '
        m_ScalingZoomState = ScalingZoomState.Off
        ' The zoom always starts Off; the region only receives events once PerformInitialLayout
        ' registers it.
        m_ScalingZoomInteractionObject = New LayoutRegion
    End Sub
    ''' <summary>
    ''' Records the stream position under the PlotArea offset entry before writing, which is the
    ''' position the constructor's SeekOffset later returns to.
    ''' </summary>
    Friend Sub Serialize(ByVal gw As GraphWriter)
        gw.WriteCurrentOffset(OffsetTableItem.PlotArea)
        SerializeStandardProperties(gw)
    End Sub
    ''' <summary>
    ''' Passing True leaves the watermark text as it is, so restoring defaults only clears the
    ''' colour back to automatic.
    ''' </summary>
    Friend Sub RestoreDefaults()
        InitializeStandardProperties(Nothing, True)
    End Sub
    ''' <summary>
    ''' Both resource helpers are empty, so disposal only sets the flag and suppresses finalization;
    ''' calling it again has no effect.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        If Not m_Disposed Then
            DisposeManagedResources()
            DisposeUnmanagedResources()
            m_Disposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub
    ''' <summary>
    ''' Throws ObjectDisposedException with the runtime type name once Dispose has run.
    ''' </summary>
    Friend Sub CheckDisposed()
        If m_Disposed Then Throw New ObjectDisposedException(Me.GetType().Name)
    End Sub
    Private Sub DisposeManagedResources()
    End Sub
    Private Sub DisposeUnmanagedResources()
    End Sub
#End Region
#Region "Container Related"
    Public ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property
#End Region
#Region "UI Facing Property"
    Public ReadOnly Property ScalingZoomSupported() As Boolean
        Get
            Return m_ScalingZoomSupported
        End Get
    End Property
#End Region
#Region "Standard Properties"
    ''' <summary>
    ''' The colour is cleared first so that a missing reader leaves it automatic; the stored colour,
    ''' when present, overrides it.
    ''' </summary>
    Private Sub InitializeStandardProperties(ByVal gr As GraphReader, ByVal p_RestoreDefaultOperation As Boolean)
        m_Color = Color.Empty
        If Not p_RestoreDefaultOperation Then
            ' Only a fresh construction takes the watermark from the application context;
            ' RestoreDefaults keeps whatever watermark is current.
            Me.WatermarkText = m_Graph.AppContext.GraphWatermarkText
        End If
        '
        If Not gr Is Nothing Then
            ' Must read exactly what SerializeStandardProperties writes, in the same order, or
            ' later items in the stream are misread.
            m_Color = gr.ReadColor()
        End If

    End Sub
    ''' <summary>
    ''' Writes the raw field, which may be Empty, not the resolved Color property.
    ''' </summary>
    Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        gw.Write(m_Color)
    End Sub
#End Region
#Region "Color"
    Friend ReadOnly Property ColorIsAutomatic() As Boolean
        Get
            Return m_Color.IsEmpty
        End Get
    End Property
    Friend ReadOnly Property AutomaticColor() As Color
        Get
            Return Color.WhiteSmoke
        End Get
    End Property
    ''' <summary>
    ''' The getter never returns Empty; an automatic colour reads back as WhiteSmoke.
    ''' </summary>
    Public Property Color() As Color
        Get
            If m_Color.IsEmpty Then
                Return AutomaticColor
            End If
            Return m_Color
        End Get
        Set(ByVal Value As Color)
            ' An unchanged value does not dirty the graph; a change needs only a redraw, not a
            ' relayout, since the colour does not affect any sizes.
            If Not Value.Equals(m_Color) Then
                m_Color = Value
                Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
#End Region
#Region "Watermark"
    '
    ' > Why not just return the watermark as a single string back
    '   to the caller, with cariage control for the multiline?
    '   Because we care very much about the EventLogHandler -
    '   and a minimal number of events are generated.
    '
    ' > We want to encourage the notion that the multline string
    '   we return is obtained uniquely as
    '       Main.Text [ + cr + lf + SubText.Text ]
    '   (Secondary string must be created as the empty string
    '    in the scenario where there is no secondary)
    '
    Public Property WatermarkText() As String
        Get
            Dim s As String
            '
            s = m_WatermarkMainText
            ' Rebuilds the multiline form as Main + CR LF + Sub only when a sub text exists, so a
            ' single-line watermark reads back without a trailing line break.
            If m_WatermarkSubText <> "" Then s = s + vbCrLf + m_WatermarkSubText
            Return s
            '
        End Get
        Set(ByVal Value As String)
            Dim i As Integer
            '
            If Value Is Nothing Then Value = ""
            ' Trim removes only surrounding spaces, so a CR LF at either end stays and still
            ' counts as the split point.
            Value = Trim(Value)
            '
            i = Value.IndexOf(vbCrLf)
            If i < 0 Then
                m_WatermarkMainText = Value
                m_WatermarkSubText = ""
            Else
                m_WatermarkMainText = Left(Value, i)
                If Len(Value) > (i + 1) Then
                    ' Any further CR LF pairs remain inside the sub text.
                    m_WatermarkSubText = Mid(Value, i + 3)
                Else
                    m_WatermarkSubText = ""
                End If
            End If
            '
            '   Redraw the graph
            '
            Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            '
        End Set
    End Property
#End Region
#Region "Watermark Calculated Properties"
    Friend Sub ResetCalculationState()
    End Sub
#End Region
#Region "Layout Information"
    Public ReadOnly Property LayoutRectangle() As Rectangle
        Get
            Return m_LayoutRect
        End Get
    End Property
    ''' <summary>
    ''' COM-friendly form of LayoutRectangle that returns the four values through ByRef parameters
    ''' instead of a Rectangle structure.
    ''' </summary>
    Public Sub LayoutRectangleCOM( _
                    ByRef p_Left As Integer, _
                    ByRef p_Top As Integer, _
                    ByRef p_Width As Integer, _
                    ByRef p_Height As Integer)
        With m_LayoutRect
            p_Left = .X
            p_Top = .Y
            p_Width = .Width
            p_Height = .Height
        End With
    End Sub
    ''' <summary>
    ''' Clears every result of the two layout passes, so a relayout starts from scratch and a pass
    ''' that exits early leaves the watermark hidden.
    ''' </summary>
    Friend Sub ResetLayoutState()
        m_LayoutRect = New Rectangle
        m_WatermarkMainTextVisible = False
        m_WatermarkMainTextRect = New Rectangle
        m_WatermarkSubTextVisible = False
        m_WatermarkSubTextRect = New Rectangle
        m_WatermarkMainFont = Nothing
        m_WatermarkSubTextFont = Nothing
        m_ScalingZoomInteractionObject.ResetLayout()
    End Sub
    ''' <summary>
    ''' Returns False without changing any state when the offered rectangle has no area; otherwise
    ''' it takes the whole rectangle.
    ''' </summary>
    Friend Function PerformInitialLayout( _
                            ByVal g As Graphics, _
                            ByRef sourceRect As Rectangle, _
                            ByVal p_ThumbnailMode As Boolean) _
                            As Boolean
        If sourceRect.Width <= 0 Or sourceRect.Height <= 0 Then
            Return False
        End If
        '
        m_LayoutRect = sourceRect
        ' Clearing the caller's ByRef rectangle tells the caller that no space is left over for
        ' other elements.
        sourceRect = Nothing
        '
        '       Register with the interaction manager
        '       (Parked in the layout region)
        '
        m_ScalingZoomInteractionObject.Bounds = m_LayoutRect
        ' The zoom region covers exactly the plot area, so mouse actions inside it reach the
        ' handler below.
        m_ScalingZoomInteractionObject.RegisterForInteractivity(m_Graph)
        '
        Return True
        '
    End Function
    ''' <summary>
    ''' Places the main line so that it ends at the vertical centre of the plot area and the sub
    ''' line so that it starts there, both at full width.
    ''' </summary>
    Friend Sub PerformFinalLayout( _
                    ByVal g As Graphics, _
                    ByVal plotAreaRect As Rectangle, _
                    ByVal p_ThumbnailMode As Boolean)
        Dim i As Integer
        ' With no text, or a plot one pixel high or less, nothing is set, and the flags keep the
        ' False values from ResetLayoutState.
        If (m_WatermarkMainText = "" And m_WatermarkSubText = "") _
                    Or m_LayoutRect.Height <= 1 Then Exit Sub
        '
        If p_ThumbnailMode Then
            ' Thumbnails never show a watermark, whatever the text.
            m_WatermarkMainTextVisible = False
            m_WatermarkSubTextVisible = False
            Exit Sub
        End If
        '
        '       Calculate the needed fonts
        '
        If Not m_WatermarkMainText = "" Then _
                    m_WatermarkMainFont = m_Graph.GetScaledFont( _
                                14, _
                                g, _
                                CInt(0.5 * m_LayoutRect.Height), _
                                m_LayoutRect.Width, _
                                m_WatermarkMainText)
        '
        If Not m_WatermarkSubText = "" Then _
                    m_WatermarkSubTextFont = m_Graph.GetScaledFont( _
                                    12, _
                                    g, _
                                    CInt(0.5 * m_LayoutRect.Height), _
                                    m_LayoutRect.Width, _
                                    m_WatermarkSubText)
        '
        m_WatermarkMainTextVisible = Not (m_WatermarkMainFont Is Nothing)
        ' A line is shown only if GetScaledFont returned a font for it (sized against half the
        ' layout height and the full width), so text that cannot be fitted is simply hidden.
        m_WatermarkSubTextVisible = Not (m_WatermarkSubTextFont Is Nothing)
        '
        '       On to where?
        '
        i = CInt(m_LayoutRect.Y + 0.5 * m_LayoutRect.Height)
        ' Example: Y = 100 and Height = 200 give a centre of 200; a 30-pixel main font yields a
        ' main rectangle from 170 to 200, and the sub rectangle starts at 200.
        If m_WatermarkMainTextVisible Then
            Dim j As Integer = DrawingSupport.FontHeight(m_WatermarkMainFont, g, False)
            m_WatermarkMainTextRect = New Rectangle(m_LayoutRect.X, i - j, m_LayoutRect.Width, j)
        End If
        If m_WatermarkSubTextVisible Then
            Dim j As Integer = DrawingSupport.FontHeight(m_WatermarkSubTextFont, g, False)
            m_WatermarkSubTextRect = New Rectangle(m_LayoutRect.X, i, m_LayoutRect.Width, j)
        End If

    End Sub
#End Region
#Region "Background"
    ''' <summary>
    ''' Me.Color resolves automatic to WhiteSmoke; the brush is disposed straight after the fill.
    ''' </summary>
    Friend Sub DrawBackground(ByVal g As Graphics)
        Dim br As Brush = New SolidBrush(Me.Color)
        g.FillRectangle(br, m_LayoutRect)
        br.Dispose()
    End Sub
#End Region
#Region "Watermark"
    ''' <summary>
    ''' Only the rectangles and fonts from PerformFinalLayout are used, so this must run after that
    ''' pass; br supplies the text colour.
    ''' </summary>
    Friend Sub DrawWatermark(ByVal g As Graphics, ByVal br As Brush)
        Dim myRect As Rectangle
        ' Nothing to draw when neither line fitted.
        If Not (m_WatermarkMainTextVisible Or m_WatermarkSubTextVisible) Then Exit Sub
        '
        '   Background
        '
        If m_WatermarkMainTextVisible And Not m_WatermarkSubTextVisible Then
            myRect = m_WatermarkMainTextRect
        ElseIf Not m_WatermarkMainTextVisible And m_WatermarkSubTextVisible Then
            myRect = m_WatermarkSubTextRect
        Else
            ' With both lines shown, one backing rectangle spans from the top of the main line to
            ' the bottom of the sub line.
            myRect = Rectangle.Union(m_WatermarkMainTextRect, m_WatermarkSubTextRect)
        End If
        ' Alpha 128 over the graph background dims whatever lies underneath so the text stays
        ' readable.
        Dim backBr As Brush = New SolidBrush(Color.FromArgb(128, m_Graph.BackgroundColor))
        g.FillRectangle(backBr, myRect)
        backBr.Dispose()
        '
        '   Text
        '
        If m_WatermarkMainTextVisible Then
            g.DrawString(m_WatermarkMainText, _
                m_WatermarkMainFont, br, m_WatermarkMainTextRect, _
                StockGraphicsObjects.StandardStringFormat)

        End If
        If m_WatermarkSubTextVisible Then
            g.DrawString(m_WatermarkSubText, _
                m_WatermarkSubTextFont, br, m_WatermarkSubTextRect, _
                StockGraphicsObjects.StandardStringFormat)
        End If
    End Sub
#End Region
#Region "General Coloring Support"
    '
    '   Helper to enable drawing code to pick and use a color
    '   in the context of GDI+ drawing calls (Graphics objects)
    '   that may have seen Alpha transparency support enabled (>255)
    '
    Friend Function EffectiveColor(ByVal drawColor As Color) As Color
        '
        If drawColor.A = 255 Then Return drawColor
        '
        '   Take the semitransparency of the final draw effect
        '   out of the result
        '
        Dim ui_OpaqueColor As Color
        '
        Dim bm As New Bitmap(2, 2)
        ' For a colour that is not fully opaque, paints the plot colour and then drawColor over it
        ' on a scratch 2x2 bitmap and reads the pixel back; for example, black at alpha 128 over
        ' WhiteSmoke comes back as an opaque grey of about 122 per channel.
        Dim g As Graphics = Graphics.FromImage(bm)
        '
        Dim br1 As Brush = New SolidBrush(drawColor)
        Dim br2 As Brush = New SolidBrush(Me.Color)
        Dim rc As New Rectangle(0, 0, 2, 2)
        ' The order matters: the plot colour goes down first so that drawColor is blended over it.
        g.FillRectangle(br2, rc)
        g.FillRectangle(br1, rc)
        '
        ui_OpaqueColor = bm.GetPixel(0, 0)
        '
        br1.Dispose()
        br2.Dispose()
        bm.Dispose()
        g.Dispose()
        '
        Return ui_OpaqueColor
        '
    End Function
#End Region
#Region "Data Transformations"
    '
    Friend Function Transform_DataToLayout( _
                ByVal ptsD() As PointD, _
                ByVal p_UseSecondaryYAxis As Boolean, _
                ByVal p_ExcludePointsOutsideOfPlotArea As Boolean, _
                Optional ByVal padLeft As Integer = 0, Optional ByVal padRight As Integer = 0) As Point()
        ' Maps data points through the X axis and the chosen Y axis into layout pixels; padLeft
        ' and padRight reserve default (0,0) slots at each end for the caller to fill.
        Dim yAxis As GraphAxis
        Dim minX As Double
        Dim maxX As Double
        Dim minY As Double
        Dim maxY As Double
        Dim pts() As Point
        Dim c, cOriginal As Integer
        '
        '   Establish ranges and pick up count of points
        '
        With Graph.XAxis
            minX = .Minimum
            maxX = .Maximum
        End With
        '
        If p_UseSecondaryYAxis Then
            yAxis = Graph.SecondaryYAxis
        Else
            yAxis = Graph.YAxis
        End If
        With yAxis
            minY = .Minimum
            maxY = .Maximum
        End With
        '
        If ptsD Is Nothing Then Return Nothing
        ' A Nothing input returns Nothing; an empty input with no padding returns an empty array.
        cOriginal = ptsD.Length
        ' Sized for the worst case, in which every point is kept.
        ReDim pts(cOriginal - 1 + padLeft + padRight)
        '
        '   With some specific parameters in mind
        '   (Padding indexes in the vertex list - pts - only from low end index)
        '
        If p_ExcludePointsOutsideOfPlotArea Then
            ' Kept points are packed from index padLeft upward; points out of range on either axis
            ' are dropped, while both range ends count as inside.
            c = padLeft
            For nIndex As Integer = 0 To cOriginal - 1

                With ptsD(nIndex)
                    ' X and Y are both accepted at both range ends, matching the Double(,)
                    ' overload.
                    If .X >= minX And .X <= maxX And .Y >= minY And .Y <= maxY Then
                        pts(c).X = Graph.XAxis.Transform_DataToLayout(.X)
                        pts(c).Y = yAxis.Transform_DataToLayout(.Y)
                        ' Keeping Count
                        c += 1
                    End If
                End With

            Next
            ' Example: 5 points, padLeft 1, padRight 1, and 3 in range give c = 4, so the array
            ' shrinks to 5 slots: 1 pad slot, the 3 points and 1 pad slot.
            ReDim Preserve pts(c - 1 + padRight)
        Else
            ' Without exclusion every point keeps its index, shifted up by padLeft.
            For nIndex As Integer = 0 To cOriginal - 1
                ' Padding
                pts(nIndex + padLeft).X = Graph.XAxis.Transform_DataToLayout(ptsD(nIndex).X)
                With yAxis
                    pts(nIndex + padLeft).Y = .Transform_DataToLayout(ptsD(nIndex).Y)
                End With
            Next
        End If
        Return pts
    End Function
    'DirectX friendly transforms
    Friend Function Transform_DataToLayout( _
            ByVal ptsD As Double(,), _
            ByVal p_UseSecondaryYAxis As Boolean, _
            ByVal p_ExcludePointsOutsideOfPlotArea As Boolean) As Point()

        ' Same mapping for a 2 x n array in which row 0 holds X values and row 1 holds Y values,
        ' with one column per point; this overload takes no padding.
        Dim yAxis As GraphAxis
        Dim minX As Double
        Dim maxX As Double
        Dim minY As Double
        Dim maxY As Double
        Dim pts() As Point
        Dim i, c, cOriginal As Integer
        '
        '   Establish ranges and pick up count of points
        '
        With Graph.XAxis
            minX = .Minimum
            maxX = .Maximum
        End With
        '
        If p_UseSecondaryYAxis Then
            yAxis = Graph.SecondaryYAxis
        Else
            yAxis = Graph.YAxis
        End If
        With yAxis
            minY = .Minimum
            maxY = .Maximum
        End With
        '
        cOriginal = ptsD.GetLength(1)

        ' GetLength(1) is the point count, because points run along the second dimension.
        ReDim pts(cOriginal - 1)
        '
        '   With some specific parameters in mind
        '
        If p_ExcludePointsOutsideOfPlotArea Then
            c = 0
            For i = 0 To cOriginal - 1
                ' AndAlso stops at the first failing bound, so the remaining comparisons are
                ' skipped.
                If ptsD(0, i) >= minX AndAlso ptsD(0, i) <= maxX AndAlso _
                            ptsD(1, i) >= minY AndAlso ptsD(1, i) <= maxY Then
                    pts(c).X = Graph.XAxis.Transform_DataToLayout(ptsD(0, i))
                    pts(c).Y = yAxis.Transform_DataToLayout(ptsD(1, i))
                    c = c + 1
                End If
            Next
            ' If nothing is in range, c is 0 and the result is an empty array.
            ReDim Preserve pts(c - 1)
        Else
            For i = 0 To cOriginal - 1
                pts(i).X = Graph.XAxis.Transform_DataToLayout(ptsD(0, i))
                pts(i).Y = yAxis.Transform_DataToLayout(ptsD(1, i))
            Next
        End If
        Return pts
        '
    End Function
    '
    Friend Function Transform_DataToLayout( _
                    ByVal rectsD As RectangleD, _
                    ByVal p_UseSecondaryYAxis As Boolean) _
                    As Rectangle
        ' Any NaN or infinite edge gives Rectangle.Empty rather than passing a non-finite value to
        ' the axis transforms.
        Dim yAxis As GraphAxis
        '
        With Graph.XAxis
            If p_UseSecondaryYAxis Then
                yAxis = Graph.SecondaryYAxis
            Else
                yAxis = Graph.YAxis
            End If
            If Double.IsNaN(rectsD.Left) OrElse Double.IsInfinity(rectsD.Left) OrElse _
                 Double.IsNaN(rectsD.Right) OrElse Double.IsInfinity(rectsD.Right) OrElse _
                 Double.IsNaN(rectsD.Top) OrElse Double.IsInfinity(rectsD.Top) OrElse _
                 Double.IsNaN(rectsD.Bottom) OrElse Double.IsInfinity(rectsD.Bottom) Then
                Return Rectangle.Empty
            End If
            '
            With Transform_DataToLayout
                ' The data Left and Top edges become the layout origin, and the size is measured
                ' from there to the transformed Right and Bottom.
                .X = Me.Graph.XAxis.Transform_DataToLayout(rectsD.Left)
                .Y = yAxis.Transform_DataToLayout(rectsD.Top)
                If rectsD.Right = rectsD.Left Then
                    .Width = 0
                Else
                    ' Equal left and right give zero width directly, skipping a second transform.
                    .Width = Me.Graph.XAxis.Transform_DataToLayout(rectsD.Right) - .X
                End If
                If rectsD.Top = rectsD.Bottom Then
                    .Height = 0
                Else
                    ' Height is the transformed Bottom minus the transformed Top, so its sign
                    ' follows the Y axis mapping.
                    .Height = yAxis.Transform_DataToLayout(rectsD.Bottom) - .Y
                End If
            End With
            '
        End With
        '
    End Function
    '
    Friend Function Transform_DataToLayout( _
                    ByVal rectsD() As RectangleD, _
                    ByVal p_UseSecondaryYAxis As Boolean) _
                    As Rectangle()
        ' Array form of the single-rectangle overload, with one result per input, so the indices
        ' still line up with the source.
        Dim yAxis As GraphAxis
        Dim rectsS() As Rectangle
        Dim nCount As Integer
        '
        Dim xAxis As GraphAxis
        xAxis = Graph.XAxis
        If p_UseSecondaryYAxis Then
            yAxis = Graph.SecondaryYAxis
        Else
            yAxis = Graph.YAxis
        End If

        ' A Nothing input returns Nothing; an empty array returns an empty array.
        If rectsD Is Nothing Then Return Nothing
        nCount = rectsD.Length
        ReDim rectsS(nCount - 1)
        '
        For nIndex As Integer = 0 To nCount - 1
            With rectsD(nIndex)
                ' A non-finite rectangle becomes Empty in its own slot, and the loop moves on
                ' instead of stopping.
                If Double.IsNaN(.Left) OrElse Double.IsInfinity(.Left) OrElse _
                     Double.IsNaN(.Right) OrElse Double.IsInfinity(.Right) OrElse _
                     Double.IsNaN(.Top) OrElse Double.IsInfinity(.Top) OrElse _
                     Double.IsNaN(.Bottom) OrElse Double.IsInfinity(.Bottom) Then
                    rectsS(nIndex) = Rectangle.Empty
                    GoTo ContinueForLoop
                End If
                '
                rectsS(nIndex).X = xAxis.Transform_DataToLayout(.Left)
                rectsS(nIndex).Y = yAxis.Transform_DataToLayout(.Top)
                If .Right = .Left Then
                    rectsS(nIndex).Width = 0
                Else
                    rectsS(nIndex).Width = xAxis.Transform_DataToLayout(.Right) - rectsS(nIndex).X
                End If
                If .Top = .Bottom Then
                    rectsS(nIndex).Height = 0
                Else
                    rectsS(nIndex).Height = yAxis.Transform_DataToLayout(.Bottom) - rectsS(nIndex).Y
                End If
                '
            End With
ContinueForLoop:
        Next nIndex

        Return rectsS
        '
    End Function
    '
    Friend Function Transform_DataToLayout( _
                    ByVal ptD As PointD, _
                    ByVal p_UseSecondaryYAxis As Boolean) As Point
        '
        With Transform_DataToLayout
            ' Only the Y axis depends on the flag; X always uses the graph's X axis.
            .X = Me.Graph.XAxis.Transform_DataToLayout(ptD.X)
            If p_UseSecondaryYAxis Then
                .Y = Me.Graph.SecondaryYAxis.Transform_DataToLayout(ptD.Y)
            Else
                .Y = Me.Graph.YAxis.Transform_DataToLayout(ptD.Y)
            End If
        End With
        '
    End Function
    '
    Friend Function Translate_LayoutToData(ByVal rectL As Rectangle) As RectangleD
        ' The reverse mapping from layout pixels to data, always through the primary Y axis, so
        ' the layout Top edge gives the data Top value.
        With Translate_LayoutToData
            .Left = m_Graph.XAxis.Transform_LayoutToData(rectL.Left)
            .Right = m_Graph.XAxis.Transform_LayoutToData(rectL.Right)
            .Top = m_Graph.YAxis.Transform_LayoutToData(rectL.Top)
            .Bottom = m_Graph.YAxis.Transform_LayoutToData(rectL.Bottom)
        End With
        '
    End Function
    '
    Friend Function Translate_LayoutToData(ByVal pt() As Point) As Double(,)
        ' Returns the 2 x n layout that the Double(,) overload of Transform_DataToLayout reads,
        ' with X in row 0 and Y in row 1, again using only the primary Y axis.
        Dim nCount As Integer
        Dim ptD As Double(,)
        Dim xAxis As GraphAxis
        Dim yAxis As GraphAxis
        '
        nCount = pt.Length
        ' Upper bound nCount - 1 makes one column per point; an empty array gives a zero-column
        ' result.
        ReDim ptD(1, nCount - 1)
        '
        xAxis = m_Graph.XAxis
        yAxis = m_Graph.YAxis
        For nIndex As Integer = 0 To nCount - 1
            ptD(0, nIndex) = xAxis.Transform_LayoutToData(pt(nIndex).X)
            ptD(1, nIndex) = yAxis.Transform_LayoutToData(pt(nIndex).Y)
        Next nIndex
        '
        Return ptD
        '
    End Function
#End Region
#Region "UI Gesture Based - Rectangular Scaling Zoom"
    ''' <summary>
    ''' Public entry point, for example from a toolbar: does nothing when zoom is not supported or
    ''' already active, and then waits for a press to set the anchor.
    ''' </summary>
    Public Sub BeginScalingZoom()
        '
        If Not m_ScalingZoomSupported _
         OrElse m_ScalingZoomState <> ScalingZoomState.Off Then Exit Sub
        '
        BeginScalingZoomInternal(False)
        '
    End Sub
    ''' <summary>
    ''' Ends an active zoom without touching the axes.
    ''' </summary>
    Public Sub CancelScalingZoom()
        '
        If Not m_ScalingZoomSupported _
         OrElse m_ScalingZoomState = ScalingZoomState.Off Then Exit Sub
        '
        EndScalingZoom(True)
        '
    End Sub
    Public ReadOnly Property ScalingZoomInProgress() As Boolean
        Get
            Return m_ScalingZoomState <> ScalingZoomState.Off
        End Get
    End Property
    ''' <summary>
    ''' A shift-click already provides the anchor, so it goes straight to waiting for the release;
    ''' the public start still needs a press.
    ''' </summary>
    Private Sub BeginScalingZoomInternal(ByVal p_StartedFromShiftClick As Boolean)
        If p_StartedFromShiftClick Then
            m_ScalingZoomState = ScalingZoomState.WaitingForMouseUp
        Else
            m_ScalingZoomState = ScalingZoomState.WaitingForMouseDown
        End If

        ' Captures the interaction so that mouse events keep arriving during the gesture.
        m_ScalingZoomInteractionObject.CaptureInteraction(m_Graph)
        ' The cursor is set only when a control host exists.
        If m_Graph.ControlHost IsNot Nothing Then m_Graph.ControlHost.Cursor = ControlCursor.Crosshair
        m_Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
        If Me.Graph.ControlHost IsNot Nothing Then
            ' let our control know there was a zooming event
            Me.Graph.ControlHost.RaiseScalingZoomEvent(True)
        End If
    End Sub
    ''' <summary>
    ''' With p_Cancelled False, turns the drag rectangle into coarse-rounded axis ranges. In every
    ''' case it returns to Off, releases the capture, clears the rectangle, restores the cursor and
    ''' raises the end event.
    ''' </summary>
    Private Sub EndScalingZoom(ByVal p_Cancelled As Boolean)
        If Not m_ScalingZoomSupported Then Exit Sub
        '
        '   If the scaling results in axis rounding, well - 
        '   Good news - the axes will update themselves as 
        '   part of the revamp that occurs on the same grid update
        '   event that results from changing the ranges on the
        '   axes
        '
        Dim p_OldBlockControlHostUpdate As Boolean
        ' Saves the caller's blocking flag so that it is restored rather than forced to False.
        p_OldBlockControlHostUpdate = m_Graph.BlockControlHostUpdating
        Try
            ' Blocks host updates while several axis properties change, so the host is not
            ' refreshed against a partly updated range.
            m_Graph.BlockControlHostUpdating = True
            If Not p_Cancelled Then
                ' The rectangle is still in layout pixels here; it is converted to data values
                ' before rounding.
                Dim rectD As RectangleD = Translate_LayoutToData(m_ScalingZoomDisplayRect)
                With m_Graph.XAxis
                    .Minimum = .RoundValue(rectD.Left, AxisRoundingStyle.Coarse, 0)
                    .Maximum = .RoundValue(rectD.Right, AxisRoundingStyle.Coarse, 0)
                    .NumTicksIsAutomatic = True
                End With
                With m_Graph.YAxis
                    ' Y minimum takes the data Bottom and maximum the data Top, matching how
                    ' Translate_LayoutToData assigns the edges.
                    .Minimum = .RoundValue(rectD.Bottom, AxisRoundingStyle.Coarse, 0)
                    .Maximum = .RoundValue(rectD.Top, AxisRoundingStyle.Coarse, 0)
                    .NumTicksIsAutomatic = True
                End With
            End If
            ' State is reset even after a cancel, so a later BeginScalingZoom is not ignored.
            m_ScalingZoomState = ScalingZoomState.Off
            m_ScalingZoomInteractionObject.ReleaseInteraction(m_Graph)
            m_ScalingZoomDisplayRect = Rectangle.Empty
            If m_Graph.ControlHost IsNot Nothing Then m_Graph.ControlHost.Cursor = ControlCursor.DefaultCursor
            m_Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
            If Me.Graph.ControlHost IsNot Nothing Then
                ' let our control know we have completed zooming
                Me.Graph.ControlHost.RaiseScalingZoomEvent(False)
            End If
        Finally
            ' Finally restores the blocking flag even if an axis setter throws.
            m_Graph.BlockControlHostUpdating = p_OldBlockControlHostUpdate
        End Try
        '
    End Sub
    ''' <summary>
    ''' Drives the zoom state machine from region mouse events. If zoom is unsupported or either
    ''' axis forbids manual scaling, every event is ignored, including those that would otherwise
    ''' cancel.
    ''' </summary>
    Private Sub ScalingZoomInteractionEventHandler( _
                    ByVal sender As Object, _
                    ByVal ea As MouseActionEventArgs) _
                    Handles m_ScalingZoomInteractionObject.MouseAction
        '
        Dim ptNew As Point
        '
        If Not m_ScalingZoomSupported _
         OrElse (Not m_Graph.XAxis.ManualScalingAllowed _
         Or Not m_Graph.YAxis.ManualScalingAllowed) Then _
                     Exit Sub
        '
        Select Case m_ScalingZoomState
            Case ScalingZoomState.Off
                ' From Off, only a shift-held press starts a zoom, and that press becomes the
                ' anchor.
                If ea.WhichEvent = MouseEventType.Down AndAlso _
                                ((Control.ModifierKeys And Keys.Shift) <> Keys.None) Then
                    m_ScalingZoomAnchorPoint = New Point(ea.X, ea.Y)
                    BeginScalingZoomInternal(True)
                End If
            Case ScalingZoomState.WaitingForMouseDown
                ' Button 0 lets plain mouse moves through; any other button press is ignored while
                ' waiting.
                If Not (ea.Button = MouseButtons.Left Or ea.Button = 0) Then Exit Sub
                Select Case ea.WhichEvent
                    Case MouseEventType.Move
                    Case MouseEventType.Down
                        ' A press outside the plot area cancels the zoom instead of anchoring it.
                        If Not m_LayoutRect.Contains(ea.X, ea.Y) Then
                            '
                            '   Press outside of the bounding rectangle
                            '
                            EndScalingZoom(True)
                            '
                        Else
                            '
                            '   Anchor the drag zoom these coordinates
                            '
                            m_ScalingZoomAnchorPoint = New Point(ea.X, ea.Y)
                            ' From here, moves update the drag rectangle and the release commits
                            ' it.
                            m_ScalingZoomState = ScalingZoomState.WaitingForMouseUp
                            m_ScalingZoomInteractionObject.CaptureInteraction(m_Graph)
                            '
                        End If
                    ' Any event other than a move or a press, such as a release before the press,
                    ' cancels.
                    Case Else
                        EndScalingZoom(True)
                End Select
            Case ScalingZoomState.WaitingForMouseUp
                ' Any button other than left (or none) aborts the drag.
                If Not (ea.Button = MouseButtons.Left Or ea.Button = 0) Then
                    EndScalingZoom(True)
                    Exit Sub
                End If
                '
                '   Use of the current coordinates
                '       (For the mouseUp Event)
                '
                ptNew = New Point(ea.X, ea.Y)
                ' Clamps the current point inside the plot area; for example, with X = 50 and
                ' Width = 400, any X beyond 449 becomes 449.
                If ptNew.X < m_LayoutRect.X Then ptNew.X = m_LayoutRect.X
                If ptNew.X > (m_LayoutRect.Right - 1) Then ptNew.X = m_LayoutRect.Right - 1
                If ptNew.Y < m_LayoutRect.Y Then ptNew.Y = m_LayoutRect.Y
                If ptNew.Y > (m_LayoutRect.Bottom - 1) Then ptNew.Y = m_LayoutRect.Bottom - 1
                '
                m_ScalingZoomDisplayRect = RectangleSupport.RectFromLTRB( _
                        m_ScalingZoomAnchorPoint.X, _
                        m_ScalingZoomAnchorPoint.Y, _
                        ptNew.X, _
                        ptNew.Y)
                Select Case ea.WhichEvent
                    Case MouseEventType.Up
                        ' A release with zero width or height, such as a click without dragging,
                        ' ends the zoom as cancelled and leaves the axes unchanged.
                        EndScalingZoom((m_ScalingZoomDisplayRect.Width <= 0) Or _
                                        (m_ScalingZoomDisplayRect.Height <= 0))
                    Case MouseEventType.Move
                        ' Each move only marks the drawing dirty so that DrawZoomScaling repaints
                        ' the dotted rectangle.
                        m_Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
                    Case Else
                        EndScalingZoom(True)
                End Select
            Case Else
                ' Reached only for a state value outside the three handled ones.
                Throw New ArgumentOutOfRangeException(m_ScalingZoomState.ToString())
        End Select
        '
    End Sub
    ''' <summary>
    ''' Draws only during an active drag with a non-empty rectangle, as a one-pixel dotted outline
    ''' drawn with the graph's semitransparent foreground brush.
    ''' </summary>
    Friend Sub DrawZoomScaling(ByVal g As Graphics)
        '
        If Not m_ScalingZoomSupported _
                    OrElse m_ScalingZoomDisplayRect.IsEmpty _
                    OrElse m_ScalingZoomState <> ScalingZoomState.WaitingForMouseUp Then Exit Sub
        Dim pn As New Pen(m_Graph.ForegroundSemitransparentBrush, 1)
        pn.DashStyle = Drawing2D.DashStyle.Dot
        g.DrawRectangle(pn, m_ScalingZoomDisplayRect)
        pn.Dispose()
        '
    End Sub
#End Region

End Class

''' <summary>
''' The shared format is built once by the module's constructor, and every caller gets the same
''' instance, so changing its properties would affect every string drawn with it.
''' </summary>
Friend Module StockGraphicsObjects
    '
    '   A lot of string formats (from GDI+) that
    '   are never mutated are instantiated
    '   at startup and available as a shared
    '   Read-only Property
    '
    Private m_StandardStringFormat As StringFormat
    Sub New()
        Call InitializeStandardStringFormat()
    End Sub
    Private Sub InitializeStandardStringFormat()
        '
        m_StandardStringFormat = New StringFormat(StringFormatFlags.NoWrap)
        With m_StandardStringFormat
            .Alignment = StringAlignment.Center
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.None
        End With
        '
    End Sub
    Public ReadOnly Property StandardStringFormat() As StringFormat
        Get
            Return m_StandardStringFormat
        End Get
    End Property
End Module


''' <summary>
''' Data-space point in doubles; CompareTo orders by X only, so sorting arranges points along the X
''' axis.
''' </summary>
Friend Structure PointD
    Implements IComparable
    '
    Public X As Double
    Public Y As Double
    '
    Public Shared Function ContainsNaNs(ByVal ptArray() As PointD) As Boolean
        ' Returns True at the first point with a NaN in either coordinate; an empty array gives
        ' False.
        For Each pt As PointD In ptArray
            If Double.IsNaN(pt.X) Or Double.IsNaN(pt.Y) Then Return True
        Next pt
        Return False
    End Function
    Public Function CompareTo(ByVal obj As Object) As Integer _
            Implements IComparable.CompareTo
        ' Any argument that is not a PointD makes DirectCast throw; points with equal X compare as
        ' 0 whatever their Y.
        Dim pt As PointD = DirectCast(obj, PointD)
        If Me.X < pt.X Then
            Return -1
        ElseIf Me.X > pt.X Then
            Return 1
        Else
            Return 0
        End If
    End Function

    Public Sub New(ByVal p_X As Double, ByVal p_Y As Double)
        Me.X = p_X
        Me.Y = p_Y
    End Sub
    Public Overrides Function ToString() As String
        Dim ui As String
        ui = "X = " & Me.X & ", Y = " & Me.Y
        Return ui
    End Function
End Structure
'
Friend Structure RectangleD
    ''' <summary>
    ''' Data-space rectangle with Top as the larger Y value and Bottom as the smaller, as Union's
    ''' use of Max for Top and Min for Bottom shows.
    ''' </summary>
    Public Left As Double
    Public Top As Double
    Public Right As Double
    Public Bottom As Double
    '
    '   The only reason this useful "check" is not built into the Rectangle object is that
    '   the rectangle is used for both layout and data determination of rectangle bounds
    '   in the context of layout - the comparison - beyond courteous caller intervention
    '   would have to assign semantics in an opaque way to what constiites a valid difference
    '   - e.g. left == right - might be desired in testing layouts - where as left == right
    '   might be illegal during intermediate calculations
    '
    '   The use of this "Null" test is as follows:
    '       If result of an intermediate caluluation must be a rectangle, but in some conditions
    '       there may be no rectangle possible as a result (or the result may be considered "null"
    '       in testing
    '
    Public Shared Function Null() As RectangleD
        ' Inverted infinite bounds act as an empty starting value: a union with any finite
        ' rectangle returns that rectangle, because Min(+Inf, Left) = Left and Max(-Inf, Right) =
        ' Right.
        Return New RectangleD(Double.PositiveInfinity, Double.NegativeInfinity, _
                                Double.NegativeInfinity, Double.PositiveInfinity)

    End Function
    ''' <summary>
    ''' Takes the smallest box containing both; neither input is checked with IsNull, but a Null
    ''' input drops out because of its infinite bounds.
    ''' </summary>
    Public Shared Function Union(ByVal a As RectangleD, ByVal b As RectangleD) As RectangleD
        Dim ui As RectangleD
        ui.Left = Math.Min(a.Left, b.Left)
        ui.Right = Math.Max(a.Right, b.Right)
        ui.Bottom = Math.Min(a.Bottom, b.Bottom)
        ui.Top = Math.Max(a.Top, b.Top)
        Return ui
    End Function
    Public Sub New(ByVal p_Left As Double, ByVal p_Top As Double, _
                    ByVal p_Right As Double, ByVal p_Bottom As Double)
        Me.Left = p_Left
        Me.Top = p_Top
        Me.Right = p_Right
        Me.Bottom = p_Bottom
    End Sub
    Public ReadOnly Property IsNull() As Boolean
        Get
            ' True only when all four edges hold exactly the infinities set by Null, so any union
            ' with a finite rectangle is no longer null.
            Return Double.IsPositiveInfinity(Left) And _
                        Double.IsNegativeInfinity(Right) And _
                        Double.IsNegativeInfinity(Top) And _
                        Double.IsPositiveInfinity(Bottom)
        End Get
    End Property
End Structure
