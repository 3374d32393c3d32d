' Owns the rectangle in which a graph's data is plotted: its background color, an optional
' two-line watermark, conversion between data values and layout pixels, and a drag-to-zoom mode
' that rewrites the axis ranges. Settings come either from defaults or from a GraphReader
' positioned at the plot-area section, and Serialize writes them back in the same order. Layout
' runs as ResetLayoutState and then PerformInitialLayout, which stores the rectangle that the
' transform and drawing calls rely on. Zoom moves through the states Off, WaitingForMouseDown and
' WaitingForMouseUp. Each setting change and each zoom start or end marks the owning Graph dirty.
' The generated resource accessor for the drag icon sits at the end.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Galvator.DecisionTools.Graphing.Layout

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Partial Public NotInheritable Class PlotArea
  Implements IDisposable

  ''' <summary>
  ''' Dispose sets this once. After that, CheckDisposed throws ObjectDisposedException and further
  ''' Dispose calls do nothing.
  ''' </summary>
  Private m_Disposed As Boolean
  Private m_Graph As Graph

#Region " constructor and dispose "
  Friend Sub New(ByVal p_Graph As Graph, ByVal p_ScalingZoomSupported As Boolean, ByVal gr As GraphReader)
    m_Graph = p_Graph

    m_ScalingZoomSupported = p_ScalingZoomSupported
    If (gr IsNot Nothing) Then
      ' A reader whose offset table has no plot-area section is dropped, so this element falls
      ' back to defaults instead of reading another section's bytes.
      If Not gr.SeekOffset(OffsetTableItem.PlotArea) Then
        gr = Nothing
      End If
    End If
    InitializeStandardProperties(gr, False)
    m_ScalingZoomState = ScalingZoomState.Off
    ' The interaction region exists from construction, so ResetLayoutState and
    ' PerformInitialLayout can use it before any zoom starts.
    m_ScalingZoomInteractionObject = New LayoutRegion


  End Sub
  Friend Sub Serialize(ByVal gw As GraphWriter)
    ' Uses the same OffsetTableItem.PlotArea key that the constructor seeks before reading.
    gw.WriteCurrentOffset(OffsetTableItem.PlotArea)
    SerializeStandardProperties(gw)
  End Sub
  Friend Sub RestoreDefaults()
    ' Passing True keeps the watermark text; only the color goes back to automatic.
    InitializeStandardProperties(Nothing, True)
  End Sub
  Friend Sub Dispose() Implements IDisposable.Dispose
    If Not m_Disposed Then
      DisposeManagedResources()
      DisposeUnmanagedResources()
      m_Disposed = True
      GC.SuppressFinalize(Me)
    End If

  End Sub
  Friend Sub CheckDisposed()
    If m_Disposed Then
      Throw New ObjectDisposedException(Me.GetType.Name)
    End If
  End Sub
  Private Sub DisposeManagedResources()
  End Sub
  Private Sub DisposeUnmanagedResources()
  End Sub
#End Region

#Region " Graph "
  Public ReadOnly Property Graph() As Graph
    Get
      Return m_Graph
    End Get
  End Property
#End Region

#Region " Zoom and Scaling support "
  Private m_ScalingZoomSupported As Boolean
  Public ReadOnly Property ScalingZoomSupported() As Boolean
    Get
      Return m_ScalingZoomSupported
    End Get
  End Property
#End Region

#Region " Stock Graph Properties "
  ' -----------------------------
  ' Stock Graph Properties
  ' -----------------------------
  ''' <summary>
  ''' Initializes this Stock element during creation time.  Graph Element initialization
  ''' can happen in one of three ways:
  ''' 
  ''' 1.  Creation of a new Graph.
  ''' 2.  Restoration of a Graph's defaults via the RestoreDefaults call.
  ''' 3.  Initialization of a Graph from deserialization state.
  ''' 
  ''' This routine performs initialization for both cases 1 and 2 above.  Deserialization has
  ''' a separate subroutine to perform case 3 above.</summary>
  ''' <param name="p_RestoreDefaultOperation">'if true, this indicates that this function is being called
  ''' due to a restoration of defaults.  if false, the standard creation of a new class is taking place.</param>
  Private Sub InitializeStandardProperties(ByVal gr As GraphReader, ByVal p_RestoreDefaultOperation As Boolean)

    ' Empty means automatic: the Color getter substitutes WhiteSmoke and ColorIsAutomatic reports
    ' True.
    m_Color = Color.Empty
    If Not p_RestoreDefaultOperation Then
      m_WatermarkMainText = ""
      m_WatermarkSubText = ""
    End If

    If gr IsNot Nothing Then
      ' Color is the only value stored for this section, so this read must stay paired with the
      ' single Write in SerializeStandardProperties.
      m_Color = gr.ReadColor()
    End If
  End Sub
  Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)

    ' Serialize our block of color
    ' ------------------------------
    gw.Write(m_Color)
  End Sub

  ' Color
  Dim m_Color As System.Drawing.Color
  Friend ReadOnly Property ColorIsAutomatic() As Boolean
    Get
      Return m_Color.IsEmpty
    End Get
  End Property
  Public Property Color() As System.Drawing.Color
    Get
      If (m_Color.IsEmpty) Then
        Return Color.WhiteSmoke
      End If
      Return m_Color
    End Get
    Set(ByVal Value As System.Drawing.Color)
      ' Assigning the current value again causes no redraw. A real change marks only drawing dirt,
      ' because color does not affect layout.
      If Not Object.Equals(Value, m_Color) Then
        m_Color = Value
        Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
      End If
    End Set
  End Property


#End Region

#Region " WatermarkText "
  ' -----------------------------
  ' WatermarkText property 
  ' -----------------------------
  Dim m_WatermarkMainText As String
  Dim m_WatermarkSubText As String

  Public Property WatermarkText() As String
    Get
      Dim s As String
      ' Rejoins the two stored lines with CR LF and leaves out the break when there is no second
      ' line, so the value round-trips through the setter.
      s = m_WatermarkMainText
      If m_WatermarkSubText <> "" Then
        s = s & vbCrLf & m_WatermarkSubText
      End If
      Return s
    End Get
    Set(ByVal Value As String)

      Dim loc As Int32
      Value = Trim(Value)
      ' Only the first CR LF splits the text; any later line breaks stay inside the second line.
      loc = Value.IndexOf(vbCrLf)
      If loc < 0 Then
        m_WatermarkMainText = Value
        m_WatermarkSubText = ""
      Else
        m_WatermarkMainText = Left(Value, loc)
        If Len(Value) > loc + 1 Then
          ' IndexOf is zero-based and Mid is one-based, so loc + 3 skips both break characters.
          ' For "Main" CR LF "Sub", loc is 4 and Mid starts at position 7, which gives "Sub".
          m_WatermarkSubText = Mid(Value, loc + 3)
        Else
          m_WatermarkSubText = ""
        End If
      End If
      ' This marks layout dirt rather than drawing dirt because the watermark rectangles and fonts
      ' belong to layout state, which ResetLayoutState clears.
      Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)

    End Set
  End Property

#End Region

#Region " General Calculation "
  ' -----------------------------
  ' General Calculation
  ' -----------------------------
  Friend Sub ResetCalculationState()

  End Sub
#End Region

#Region " Layout "
  ' -----------------------------
  ' Layout
  ' -----------------------------
  Dim m_LayoutRect As Rectangle
  Public ReadOnly Property LayoutRectangle() As Rectangle
    Get
      Return m_LayoutRect
    End Get
  End Property
  ''' <summary>
  ''' Gives COM callers of the AutoDual class interface the layout rectangle as four separate ByRef
  ''' integers.
  ''' </summary>
  Public Sub LayoutRectangleCOM(ByRef p_Left As Int32, ByRef p_Top As Int32, ByRef p_Width As Int32, ByRef p_Height As Int32)
    p_Left = m_LayoutRect.X
    p_Top = m_LayoutRect.Y
    p_Width = m_LayoutRect.Width
    p_Height = m_LayoutRect.Height
  End Sub

  Friend Sub ResetLayoutState()
    ' Clears everything that layout computes. If PerformInitialLayout then fails, DrawWatermark
    ' finds both flags False and draws nothing left over from an earlier size.
    m_LayoutRect = Nothing
    m_WatermarkMainTextVisible = False
    m_WatermarkMainTextRect = Nothing
    m_WatermarkSubTextVisible = False
    m_WatermarkSubTextRect = Nothing
    m_WatermarkMainFont = Nothing
    m_WatermarkSubTextFont = Nothing

    m_ScalingZoomInteractionObject.ResetLayout()
  End Sub
  Friend Function PerformInitialLayout(ByVal g As Graphics, ByRef sourceRect As Rectangle, _
    ByVal p_ThumbnailMode As Boolean) As Boolean


    ' A zero or negative width or height leaves no room to plot. The method then returns False and
    ' leaves both sourceRect and the stored rectangle unchanged.
    If sourceRect.Width <= 0 Or sourceRect.Height <= 0 Then
      Return False
    End If

    m_LayoutRect = sourceRect
    ' The plot area takes all the remaining space, so the caller gets back an empty rectangle.
    sourceRect = Nothing

    m_ScalingZoomInteractionObject.Bounds = m_LayoutRect
    ' On each layout pass, the zoom region gets the new plot rectangle as its bounds and is
    ' registered with the graph.
    m_ScalingZoomInteractionObject.RegisterForInteractivity(m_Graph)

    Return True
  End Function
  Friend Sub DrawBackground(ByVal g As Graphics)

    ' This uses Me.Color rather than the field, so an automatic color paints WhiteSmoke.
    Dim br As Brush = New SolidBrush(Me.Color)
    g.FillRectangle(br, m_LayoutRect)
    br.Dispose()
  End Sub

  Dim m_WatermarkMainTextVisible As Boolean
  Dim m_WatermarkMainTextRect As Rectangle
  Dim m_WatermarkSubTextVisible As Boolean
  Dim m_WatermarkSubTextRect As Rectangle

  Dim m_WatermarkMainFont As Font
  Dim m_WatermarkSubTextFont As Font

  Friend Sub DrawWatermark(ByVal g As Graphics, ByVal br As Brush)

    Dim bigBrush As Brush
    Dim bigRect As Rectangle

    If Not (m_WatermarkMainTextVisible Or m_WatermarkSubTextVisible) Then
      Return
    End If

    ' The backdrop covers only the visible lines. When both lines are visible, it spans the
    ' smallest rectangle that holds both.
    If m_WatermarkMainTextVisible And Not m_WatermarkSubTextVisible Then
      bigRect = m_WatermarkMainTextRect
    ElseIf Not m_WatermarkMainTextVisible And m_WatermarkSubTextVisible Then
      bigRect = m_WatermarkSubTextRect
    Else
      bigRect = Rectangle.Union(m_WatermarkMainTextRect, m_WatermarkSubTextRect)
    End If

    ' Alpha 128 is about half opacity, so the backdrop dims the plot behind the text with the
    ' graph's background color.
    bigBrush = New SolidBrush(Color.FromArgb(128, m_Graph.BackgroundColor))
    g.FillRectangle(bigBrush, bigRect)
    bigBrush.Dispose()

    If m_WatermarkMainTextVisible Then
      g.DrawString(m_WatermarkMainText, m_WatermarkMainFont, br, m_WatermarkMainTextRect, StockGraphicsObjects.StandardStringFormat)
    End If
    If m_WatermarkSubTextVisible Then
      g.DrawString(m_WatermarkSubText, m_WatermarkSubTextFont, br, m_WatermarkSubTextRect, StockGraphicsObjects.StandardStringFormat)
    End If
  End Sub

  Friend Function EffectiveColor(ByVal drawColor As Color) As Color

    ' Expense: create a small offscreen bitmap and draw on that to determine the effective color

    Dim brush1 As Brush
    Dim brush2 As Brush
    Dim og As Graphics
    Dim bmp As Bitmap
    Dim efcolor As Color
    Dim r As Rectangle

    ' A fully opaque color hides the background completely, so the bitmap work is skipped.
    If drawColor.A = 255 Then
      Return drawColor
    End If

    ' Paints the plot color and then the translucent color on a tiny bitmap and reads back one
    ' pixel, letting GDI+ do the blending. For example, black at alpha 128 over the default
    ' WhiteSmoke (245, 245, 245) reads back at about (122, 122, 122).
    bmp = New Bitmap(2, 2)

    og = Graphics.FromImage(bmp)
    brush2 = New SolidBrush(drawColor)
    brush1 = New SolidBrush(Me.Color)

    r = New Rectangle(0, 0, 2, 2)
    og.FillRectangle(brush1, r)
    og.FillRectangle(brush2, r)

    efcolor = bmp.GetPixel(0, 0)

    brush2.Dispose()
    brush1.Dispose()
    bmp.Dispose()
    og.Dispose()

    Return efcolor

  End Function

#End Region

#Region " Data Translation "

  ''' <summary>
  ''' Maps data points to layout pixels using the X axis and the chosen Y axis. padLeft and padRight
  ''' reserve default Point slots at the start and end for the caller to fill. With exclusion on,
  ''' points outside the inclusive axis ranges are dropped and the array shrinks. For example, 3
  ''' points with one outside, padLeft 1 and padRight 1 allocate 5 slots, fill slots 1 and 2, and
  ''' return 4.
  ''' </summary>
  Friend Function Transform_DataToLayout(ByVal ptsD() As PointD, ByVal p_UseSecondaryYAxis As Boolean, ByVal p_ExcludePointsOutsideOfPlotArea As Boolean, Optional ByVal padLeft As Int32 = 0, Optional ByVal padRight As Int32 = 0) As Point()
    Dim i As Int32
    Dim count As Int32
    Dim internIndex As Int32
    Dim min_x As Double
    Dim max_x As Double
    Dim min_y As Double
    Dim max_y As Double
    Dim numPts As Int32
    Dim ptsL() As Point
    Dim dvx As Double
    Dim dvy As Double

    ' Get axes
    With Me.Graph
      Dim axX As GraphAxis
      Dim axY As GraphAxis

      axX = .XAxis
      If p_UseSecondaryYAxis Then
        axY = .SecondaryYAxis
      Else
        axY = .YAxis
      End If

      ' Get axes bounds
      min_x = axX.Minimum
      max_x = axX.Maximum
      min_y = axY.Minimum
      max_y = axY.Maximum

      ' A missing array returns Nothing rather than an array that holds only padding.
      If ptsD Is Nothing Then Return Nothing

      numPts = ptsD.Length
      ReDim ptsL(numPts + padLeft + padRight - 1)

      If p_ExcludePointsOutsideOfPlotArea Then
        count = padLeft

        For i = 0 To numPts - 1
          dvx = ptsD(i).X
          dvy = ptsD(i).Y
          If dvx >= min_x And dvx <= max_x And dvy >= min_y And dvy <= max_y Then
            ptsL(count).X = axX.Transform_DataToLayout(dvx)
            ptsL(count).Y = axY.Transform_DataToLayout(dvy)
            count += 1
          End If
        Next
        ' The right padding is counted after the kept points, so it sits directly after them
        ' rather than at the original end.
        count += padRight

        ReDim Preserve ptsL(count - 1)
      Else
        For i = 0 To numPts - 1
          internIndex = i + padLeft
          ptsL(internIndex).X = axX.Transform_DataToLayout(ptsD(i).X)
          ptsL(internIndex).Y = axY.Transform_DataToLayout(ptsD(i).Y)
        Next
      End If

      Return ptsL
    End With

  End Function
  ''' <summary>
  ''' Row 0 holds X values and row 1 holds Y values, one column per point, with no padding. If every
  ''' point is excluded, count stays 0 and ReDim Preserve to -1 gives an empty array, not Nothing.
  ''' </summary>
  Friend Function Transform_DataToLayout(ByVal ptsD(,) As Double, ByVal p_UseSecondaryYAxis As Boolean, ByVal p_ExcludePointsOutsideOfPlotArea As Boolean) As Point()

    ' Convert an array of 2 dimensional data points to layout points
    Dim i As Int32
    Dim count As Int32
    Dim min_x As Double
    Dim max_x As Double
    Dim min_y As Double
    Dim max_y As Double
    Dim numPts As Int32
    Dim ptsL() As Point
    Dim dvx As Double
    Dim dvy As Double

    ' Get axes
    With Me.Graph
      Dim axX As GraphAxis
      Dim axY As GraphAxis

      axX = .XAxis
      If p_UseSecondaryYAxis Then
        axY = .SecondaryYAxis
      Else
        axY = .YAxis
      End If

      ' Get axes bounds
      min_x = axX.Minimum
      max_x = axX.Maximum
      min_y = axY.Minimum
      max_y = axY.Maximum

      numPts = ptsD.GetLength(1)
      ReDim ptsL(numPts - 1)

      If p_ExcludePointsOutsideOfPlotArea Then
        count = 0

        For i = 0 To numPts - 1
          dvx = ptsD(0, i)
          dvy = ptsD(1, i)
          If dvx >= min_x AndAlso dvx <= max_x AndAlso dvy >= min_y AndAlso dvy <= max_y Then
            With ptsL(count)
              .X = axX.Transform_DataToLayout(dvx)
              .Y = axY.Transform_DataToLayout(dvy)
            End With
            count += 1
          End If
        Next

        ReDim Preserve ptsL(count - 1)
      Else
        For i = 0 To numPts - 1
          ptsL(i).X = axX.Transform_DataToLayout(ptsD(0, i))
          ptsL(i).Y = axY.Transform_DataToLayout(ptsD(1, i))
        Next
      End If

      Return ptsL
    End With

  End Function
  ''' <summary>
  ''' Any NaN or infinite edge gives Rectangle.Empty. Otherwise the position comes from Left and
  ''' Top, and the size is the pixel difference to Right and Bottom, forced to exactly zero when the
  ''' data edges are equal.
  ''' </summary>
  Friend Function Transform_DataToLayout(ByVal rectsD As RectangleD, ByVal p_UseSecondaryYAxis As Boolean) As Rectangle
    Dim rectL As Rectangle

    ' Get axes
    With Me.Graph
      Dim axX As GraphAxis
      Dim axY As GraphAxis

      axX = .XAxis
      If p_UseSecondaryYAxis Then
        axY = .SecondaryYAxis
      Else
        axY = .YAxis
      End If

      If Not Double.IsNaN(rectsD.Left) AndAlso _
         Not Double.IsInfinity(rectsD.Left) AndAlso _
         Not Double.IsNaN(rectsD.Right) AndAlso _
         Not Double.IsInfinity(rectsD.Right) AndAlso _
         Not Double.IsNaN(rectsD.Top) AndAlso _
         Not Double.IsInfinity(rectsD.Top) AndAlso _
         Not Double.IsNaN(rectsD.Bottom) AndAlso _
         Not Double.IsInfinity(rectsD.Bottom) Then
        rectL.X = axX.Transform_DataToLayout(rectsD.Left)
        rectL.Y = axY.Transform_DataToLayout(rectsD.Top)
        If rectsD.Right = rectsD.Left Then
          rectL.Width = 0
        Else
          rectL.Width = axX.Transform_DataToLayout(rectsD.Right) - rectL.X
        End If
        If rectsD.Top = rectsD.Bottom Then
          rectL.Height = 0
        Else
          rectL.Height = axY.Transform_DataToLayout(rectsD.Bottom) - rectL.Y
        End If
      Else
        rectL = Rectangle.Empty
      End If
    End With

    Return rectL

  End Function
  ''' <summary>
  ''' Applies the same rules as the single-rectangle overload to each element in turn. Nothing in
  ''' gives Nothing out, and invalid entries stay in place as Rectangle.Empty, so the indexes keep
  ''' matching the input.
  ''' </summary>
  Friend Function Transform_DataToLayout(ByVal rectsD() As RectangleD, ByVal p_UseSecondaryYAxis As Boolean) As Rectangle()
    Dim i As Int32
    Dim numPts As Int32
    Dim rectsL() As Rectangle

    ' Get axes
    With Me.Graph
      Dim axX As GraphAxis
      Dim axY As GraphAxis

      axX = .XAxis
      If p_UseSecondaryYAxis Then
        axY = .SecondaryYAxis
      Else
        axY = .YAxis
      End If

      If rectsD Is Nothing Then Return Nothing

      numPts = rectsD.Length
      ReDim rectsL(numPts - 1)

      For i = 0 To numPts - 1
        With rectsD(i)
          If Not Double.IsNaN(.Left) AndAlso _
             Not Double.IsInfinity(.Left) AndAlso _
             Not Double.IsNaN(.Right) AndAlso _
             Not Double.IsInfinity(.Right) AndAlso _
             Not Double.IsNaN(.Top) AndAlso _
             Not Double.IsInfinity(.Top) AndAlso _
             Not Double.IsNaN(.Bottom) AndAlso _
             Not Double.IsInfinity(.Bottom) Then
            rectsL(i).X = axX.Transform_DataToLayout(.Left)
            rectsL(i).Y = axY.Transform_DataToLayout(.Top)
            If .Right = .Left Then
              rectsL(i).Width = 0
            Else
              rectsL(i).Width = axX.Transform_DataToLayout(.Right) - rectsL(i).X
            End If
            If .Top = .Bottom Then
              rectsL(i).Height = 0
            Else
              rectsL(i).Height = axY.Transform_DataToLayout(.Bottom) - rectsL(i).Y
            End If
          Else
            rectsL(i) = Rectangle.Empty
          End If
        End With
      Next

      Return rectsL
    End With

  End Function

  ''' <summary>
  ''' Maps one point with no range check, unlike the exclusion option of the array overloads.
  ''' </summary>
  Friend Function Transform_DataToLayout(ByVal ptD As PointD, ByVal p_UseSecondaryYAxis As Boolean) As Point
    Dim ptL As Point

    With Me.Graph
      ptL.X = .XAxis.Transform_DataToLayout(ptD.X)
      If p_UseSecondaryYAxis Then
        ptL.Y = .SecondaryYAxis.Transform_DataToLayout(ptD.Y)
      Else
        ptL.Y = .YAxis.Transform_DataToLayout(ptD.Y)
      End If
    End With
    Return ptL

  End Function
  ''' <summary>
  ''' Always uses the primary Y axis. The result is built field by field by assigning to the
  ''' function name.
  ''' </summary>
  Friend Function Translate_LayoutToData(ByVal rectL As Rectangle) As RectangleD
    Translate_LayoutToData.Left = Me.Graph.XAxis.Transform_LayoutToData(rectL.Left)
    Translate_LayoutToData.Right = Me.Graph.XAxis.Transform_LayoutToData(rectL.Right)
    Translate_LayoutToData.Top = Me.Graph.YAxis.Transform_LayoutToData(rectL.Top)
    Translate_LayoutToData.Bottom = Me.Graph.YAxis.Transform_LayoutToData(rectL.Bottom)
  End Function

#End Region

#Region " Scaling and Zoom "
  ' ---------------------------------
  ' Scaling and Zoom
  ' ---------------------------------
  Dim m_ScalingZoomState As ScalingZoomState
  ''' <summary>
  ''' Declared WithEvents so its events can be handled in this class. The zoom calls capture and
  ''' release interaction through it.
  ''' </summary>
  Dim WithEvents m_ScalingZoomInteractionObject As LayoutRegion
  Dim m_ScalingZoomAnchorPoint As Point
  ''' <summary>
  ''' Holds the dragged rectangle in layout pixels. When it is empty there is nothing to draw, and
  ''' EndScalingZoom clears it.
  ''' </summary>
  Dim m_ScalingZoomDisplayRect As Rectangle

  Public Sub BeginScalingZoom()
    If Not m_ScalingZoomSupported Then
      Return
    End If

    ' A second start while a zoom is active is ignored rather than restarting the state machine.
    If m_ScalingZoomState <> ScalingZoomState.Off Then
      Return
    End If

    BeginScalingZoomInternal(False)
  End Sub
  Public Sub CancelScalingZoom()
    If Not m_ScalingZoomSupported Then
      Return
    End If

    If m_ScalingZoomState = ScalingZoomState.Off Then
      Return
    End If

    EndScalingZoom(True)
  End Sub
  Public ReadOnly Property ScalingZoomInProgress() As Boolean
    Get
      Return m_ScalingZoomState <> ScalingZoomState.Off
    End Get
  End Property
  Private Sub BeginScalingZoomInternal(ByVal p_StartedFromShiftClick As Boolean)
    ' A shift-click already has the button down, so it waits for the release. The public start
    ' waits for the press.
    If p_StartedFromShiftClick Then
      m_ScalingZoomState = ScalingZoomState.WaitingForMouseUp
    Else
      m_ScalingZoomState = ScalingZoomState.WaitingForMouseDown
    End If

    m_ScalingZoomInteractionObject.CaptureInteraction(m_Graph)
    ' ControlHost can be Nothing. In that case the cursor and event steps are skipped and only the
    ' redraw is requested.
    If m_Graph.ControlHost IsNot Nothing Then m_Graph.ControlHost.Cursor = ControlCursor.Crosshair
    m_Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
    If Me.Graph.ControlHost IsNot Nothing Then
      Me.Graph.ControlHost.RaiseScalingZoomEvent(True)
    End If
  End Sub
  Private Sub EndScalingZoom(ByVal p_Cancelled As Boolean)
    Dim rL As RectangleD

    If Not m_ScalingZoomSupported Then
      Return
    End If

    If Not p_Cancelled Then

      ' Adjust axes min & max accordingly, rounding appropriately
      rL = Translate_LayoutToData(m_ScalingZoomDisplayRect)

      With Me.Graph.XAxis
        .Minimum = .RoundValue(rL.Left, AxisRoundingStyle.Coarse, 0)
        .Maximum = .RoundValue(rL.Right, AxisRoundingStyle.Coarse, 0)
        .NumTicksIsAutomatic = True
      End With
      With Me.Graph.YAxis
        .Minimum = .RoundValue(rL.Bottom, AxisRoundingStyle.Coarse, 0)
        .Maximum = .RoundValue(rL.Top, AxisRoundingStyle.Coarse, 0)
        .NumTicksIsAutomatic = True
      End With
    End If

    ' Teardown runs on both completion and cancel. It sets the state back to Off, releases
    ' capture, clears the rectangle so DrawZoomScaling draws nothing, restores the cursor and
    ' tells the host the zoom ended.
    m_ScalingZoomState = ScalingZoomState.Off
    m_ScalingZoomInteractionObject.ReleaseInteraction(m_Graph)
    m_ScalingZoomDisplayRect = Nothing
    If m_Graph.ControlHost IsNot Nothing Then m_Graph.ControlHost.Cursor = ControlCursor.DefaultCursor
    m_Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
    If Me.Graph.ControlHost IsNot Nothing Then
      Me.Graph.ControlHost.RaiseScalingZoomEvent(False)
    End If
  End Sub

  Friend Sub DrawZoomScaling(ByVal g As Graphics)
    If Not m_ScalingZoomSupported Then
      Return
    End If

    If m_ScalingZoomDisplayRect.IsEmpty Then
      Return
    End If

    ' The rectangle is drawn only while dragging, between the press and the release.
    If m_ScalingZoomState <> ScalingZoomState.WaitingForMouseUp Then
      Return
    End If

    Dim p As Pen
    ' A one-pixel dotted pen in the graph's semitransparent foreground marks the drag area.
    p = New Pen(m_Graph.ForegroundSemitransparentBrush, 1)
    p.DashStyle = Drawing2D.DashStyle.Dot
    g.DrawRectangle(p, m_ScalingZoomDisplayRect)
    p.Dispose()
  End Sub
#End Region

End Class


Namespace My.Resources
	''' <summary>
	''' Generated, strongly typed access to the embedded ResourceCollection resources; here it
	''' exposes the drag icon.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")> _
	Friend Class ResourceCollection

		Private Shared resourceMan As System.Resources.ResourceManager

		''' <summary>
		''' When this is Nothing, GetObject falls back to the current thread's UI culture.
		''' </summary>
		Private Shared resourceCulture As System.Globalization.CultureInfo

		Friend Sub New()
		End Sub

		'<summary>
		'  Returns the cached ResourceManager instance used by this class.
		'</summary>
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Friend Shared ReadOnly Property ResourceManager() As System.Resources.ResourceManager
			Get
				' The manager is created on first access and reused after that.
				If Object.ReferenceEquals(resourceMan, Nothing) Then
					Dim temp As System.Resources.ResourceManager = New System.Resources.ResourceManager("Galvator.DecisionTools.Graphing.ResourceCollection", GetType(ResourceCollection).Assembly)
					resourceMan = temp
				End If
				Return resourceMan
			End Get
		End Property

		'<summary>
		'  Overrides the current thread's CurrentUICulture property for all
		'  resource lookups using this strongly typed resource class.
		'</summary>
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Friend Shared Property Culture() As System.Globalization.CultureInfo
			Get
				Return resourceCulture
			End Get
			Set(ByVal value As System.Globalization.CultureInfo)
				resourceCulture = value
			End Set
		End Property

		'<summary>
		'  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
		'</summary>
		Friend Shared ReadOnly Property DragIcon() As System.Drawing.Icon
			Get
				Dim obj As Object = ResourceManager.GetObject("DragIcon", resourceCulture)
				Return CType(obj, System.Drawing.Icon)
			End Get
		End Property
	End Class
End Namespace
