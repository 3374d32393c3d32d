' Manages a pair of draggable x-position delimiters that mark a subrange of a graph's
' distributions, and handles their persistence, layout, drawing and axis-rescaling behaviour. The
' constructor and RestoreDefaults fill shared formatting state and the two XPDelimiter objects,
' either from defaults or from a GraphReader positioned through the offset table; Serialize writes
' the same layout back. Calculate runs before layout: it repositions the delimiters when x-axis
' scaling has changed since the last pass, then has each delimiter and the PercentileBar
' calculate. Layout runs as ResetLayoutState, then PerformInitialLayout (which reserves a strip
' above the plot area), then PerformFinalLayout; Draw_LayerOne then paints the bar, the delimiters
' and the hatched shading from the rectangles stored during layout.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D

Imports Galvator.DecisionTools.Graphing.Layout

#Region " DistributionDelimiterCollection "

''' <summary>
''' Represents a collection of graph delimited which represent a statistical 
''' subregion (from some lower x value up to some upper x value) of the 
''' distribution(s) in the graph.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class DistributionDelimiterCollection
    Inherits DelimiterCollection
    Implements IFormatGraphLayoutText

#Region " Private data members "

    ''' <summary>
    ''' Strip drawn above the plot area; it is laid out in the top layout rectangle and is
    ''' calculated and positioned after the delimiters in each pass.
    ''' </summary>
    Private m_PercentileBar As PercentileBar
    Private m_Visible As Boolean
    Private m_ShadingStyle As DelimiterShadingStyle
    ''' <summary>
    ''' Persisted as one byte, and checked against Graph.Curves.MaximumAllowed when set through the
    ''' property; a change forces recalculation instead of only relayout.
    ''' </summary>
    Private m_NumDelimitedCurves As Byte
    Private m_FormattingIsAutomatic As Boolean
    ''' <summary>
    ''' Color.Empty means no custom colour, and the Color getter then derives one from the graph
    ''' foreground.
    ''' </summary>
    Private m_Color As Color
    Private m_Font As GraphFont

    ' always exactly two delimiters (inner, outer)
    Private m_Delimiters(1) As XPDelimiter

    ' data members relating to layout
    Private m_ActuallyVisible As Boolean
    ''' <summary>
    ''' Strip taken off the top of the layout source rectangle in PerformInitialLayout, then widened
    ''' to the plot area's horizontal extent in PerformFinalLayout.
    ''' </summary>
    Private m_TopLayoutRect As Rectangle
    ''' <summary>
    ''' Always zero-width, because GetLayoutSizeRequirements requests no width on the right, but it
    ''' is still stretched to the plot area's height.
    ''' </summary>
    Private m_RightLayoutRect As Rectangle
    ''' <summary>
    ''' Set to the percentile bar's top when the bar has entries, otherwise to the plot area's top.
    ''' </summary>
    Private m_GrabberYPosition As Integer

    ' data to remember the state of the x axis scaling from the last calculation
    Private m_XAxisScalingWasAutomaticLastCalculation As Boolean
    ''' <summary>
    ''' NaN acts as a marker that no calculation has run yet, so the first call to
    ''' Calculate_RespondToScalingChanges only records the axis state and moves nothing.
    ''' </summary>
    Private m_XAxisMinimumLastCalculation As Double = System.Double.NaN
    Private m_XAxisMaximumLastCalculation As Double = System.Double.NaN

    ' data to remember the last P values (as set by SetPValues or by user dragging)
    Private m_RepositioningLeftP As Double = 0.05
    ''' <summary>
    ''' Defaults of 0.05 and 0.95 are the probabilities used if scaling turns automatic before
    ''' SetPValues has ever been called.
    ''' </summary>
    Private m_RepositioningRightP As Double = 0.95

#End Region

#Region " Construction / initialization "

    ''' <summary>
    ''' Gives both delimiters defaults when gr is Nothing or the delimiters section cannot be found;
    ''' otherwise it reads the section in the same order that Serialize writes it.
    ''' </summary>
    Friend Sub New(ByVal p_Graph As Graph, ByVal gr As GraphReader)
        MyBase.New(p_Graph)

        ' move stream to proper offset
        If (Not (gr Is Nothing)) AndAlso (Not (gr.SeekOffset(OffsetTableItem.Delimiters))) Then
            ' An offset table with no delimiters entry is treated like a new graph, so everything
            ' below falls back to defaults.
            gr = Nothing
        End If

        ' create percentile bar
        m_PercentileBar = New PercentileBar(Me)

        ' create distribution delimiters
        If (Not (gr Is Nothing)) Then
            ' The two Int16 absolute stream positions written back by Serialize, read before the
            ' standard properties that follow them.
            Dim innerDelimiterOffset As Int16 = gr.ReadInt16
            Dim outerDelimiterOffset As Int16 = gr.ReadInt16
            InitializeStandardProperties(gr)
            ' Each delimiter is read from its recorded position, so the delimiter records
            ' themselves may vary in length.
            gr.BaseStream.Seek(innerDelimiterOffset, SeekOrigin.Begin)
            m_Delimiters(0) = New XPDelimiter(Me, 0I, gr)
            gr.BaseStream.Seek(outerDelimiterOffset, SeekOrigin.Begin)
            m_Delimiters(1) = New XPDelimiter(Me, 1I, gr)
        Else
            InitializeStandardProperties(Nothing)
            m_Delimiters(0) = New XPDelimiter(Me, 0I, Nothing)
            m_Delimiters(1) = New XPDelimiter(Me, 1I, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Writes the section as: two Int16 delimiter offsets, the standard properties, delimiter 0,
    ''' then delimiter 1. Because each delimiter's length is only known after writing it, the offset
    ''' slot is reserved first and filled in at the end.
    ''' </summary>
    Friend Overrides Sub Serialize(ByVal gw As GraphWriter)
        Dim iDelimsOffsetOffset As Int32
        Dim iDelimsEndOffset As Int32

        ' number of delimiters
        Dim iNumDelimiters As Byte = CByte(m_Delimiters.Length)

        ' position of start of delimiters section
        gw.WriteCurrentOffset(OffsetTableItem.Delimiters)

        ' write current offset, then fudge four bytes
        ' and save the offset for later
        iDelimsOffsetOffset = CInt(gw.BaseStream.Position)
        ' Reserves exactly four bytes, the size of the two Int16 offsets written into this slot
        ' later.
        gw.Seek(4I, SeekOrigin.Current)

        ' standard props
        SerializeStandardProperties(gw)

        ' the two delimiters, keep track of the start of each
        Dim iDelim0Offset As Int16 = CShort(gw.BaseStream.Position)
        m_Delimiters(0).Serialize(gw)
        Dim iDelim1Offset As Int16 = CShort(gw.BaseStream.Position)
        m_Delimiters(1).Serialize(gw)

        iDelimsEndOffset = CInt(gw.BaseStream.Position)
        ' Returns to the reserved slot and fills in the real offsets now that both are known.
        gw.Seek(iDelimsOffsetOffset, SeekOrigin.Begin)

        gw.Write(iDelim0Offset)
        gw.Write(iDelim1Offset)

        ' Leaves the stream at the end of the section so the next section is written after it and
        ' not over it.
        gw.Seek(iDelimsEndOffset, SeekOrigin.Begin)
    End Sub

    ''' <summary>
    ''' Resets formatting through the same routine the constructor uses, then resets each delimiter,
    ''' and keeps the existing delimiter objects.
    ''' </summary>
    Friend Overrides Sub RestoreDefaults()
        InitializeStandardProperties(Nothing)
        m_Delimiters(0).RestoreDefaults()
        m_Delimiters(1).RestoreDefaults()
    End Sub

    Friend Overrides Sub DisposeManagedResources()
        ' Errors raised while disposing the font are ignored, so disposal always runs to the end.
        On Error Resume Next
        If (Not (m_Font Is Nothing)) Then
            m_Font.Dispose()
            m_Font = Nothing
        End If
        On Error GoTo 0
    End Sub

    Friend Overrides Sub DisposeUnmanagedResources()
    End Sub

    ''' <summary>
    ''' Defaults are assigned first and then overwritten from the reader. Colour and custom font are
    ''' read only when automatic formatting was off, matching SerializeStandardProperties field for
    ''' field.
    ''' </summary>
    Private Sub InitializeStandardProperties(ByVal gr As GraphReader)
        Me.m_Visible = True
        Me.m_ShadingStyle = DelimiterShadingStyle.OutsideDelimiters
        m_NumDelimitedCurves = 2
        Me.m_FormattingIsAutomatic = True
        Me.m_Color = Color.Empty
        ' Disposes the previous font before replacing it, since this routine also runs from
        ' RestoreDefaults on a live object.
        If m_Font IsNot Nothing Then m_Font.Dispose()
        m_Font = New GraphFont(8.25R)
        If (Not (gr Is Nothing)) Then
            Me.m_Visible = gr.ReadBoolean()
            Me.m_ShadingStyle = CType(gr.ReadByte(), DelimiterShadingStyle)
            Me.m_NumDelimitedCurves = gr.ReadByte()
            Me.m_FormattingIsAutomatic = gr.ReadBoolean()
            If Not Me.m_FormattingIsAutomatic Then
                Me.m_Color = gr.ReadColor()
                m_Font.CustomFont = gr.ReadFont()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Must stay in step with InitializeStandardProperties: Boolean, Byte, Byte, Boolean, and then
    ''' colour and font only when formatting is manual.
    ''' </summary>
    Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        gw.Write(m_Visible)
        gw.Write(CByte(m_ShadingStyle))
        gw.Write(m_NumDelimitedCurves)
        gw.Write(m_FormattingIsAutomatic)
        If Not m_FormattingIsAutomatic Then
            gw.Write(m_Color)
            gw.Write(m_Font.CustomFont)
        End If
    End Sub

#End Region

#Region " Public properties "

    Public Overrides Property Visible() As Boolean
        Get
            Return Me.m_Visible
        End Get
        Set(ByVal Value As Boolean)
            ' Marks layout dirty only on a real change, and also flags the info panel about the
            ' visibility change.
            If (Not (Me.m_Visible = Value)) Then
                Me.m_Visible = Value
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.DelimiterVisibilityChange)
            End If
        End Set
    End Property

    Public Property ShadingStyle() As DelimiterShadingStyle
        Get
            Return m_ShadingStyle
        End Get
        Set(ByVal Value As DelimiterShadingStyle)
            If Value <> m_ShadingStyle Then
                m_ShadingStyle = Value
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property NumDelimitedCurves() As Byte
        Get
            ' (keep compiler warning away)
            Dim b As Byte = m_NumDelimitedCurves
            Return b
        End Get
        Set(ByVal Value As Byte)
            ' The bound is read from the graph's curve collection when the value is set, so a
            ' value that fits now can be refused later if that maximum is lower.
            If Value < 0 Or Value > Me.Graph.Curves.MaximumAllowed Then
                Throw New System.ArgumentOutOfRangeException("NumDelimitedCurves")
            End If
            If Value <> m_NumDelimitedCurves Then
                m_NumDelimitedCurves = Value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property FormattingIsAutomatic() As Boolean
        Get
            Return Me.m_FormattingIsAutomatic
        End Get
        Set(ByVal Value As Boolean)
            If (Not (Me.m_FormattingIsAutomatic = Value)) Then
                Me.m_FormattingIsAutomatic = Value
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
                ' Returning to automatic formatting discards the custom colour and font. Turning
                ' it off keeps whatever values are already set.
                If (Me.m_FormattingIsAutomatic) Then
                    Me.m_Color = Color.Empty
                    m_Font.CustomFont = Nothing
                End If
            End If
        End Set
    End Property

    Public Property Color() As Color
        Get
            ' Automatic colour is the graph foreground with alpha 195, so it follows later
            ' foreground changes instead of being stored.
            If (Me.m_Color.IsEmpty) Then
                Return Color.FromArgb(195I, Me.Graph.ForegroundColor)
            End If
            Return Me.m_Color
        End Get
        Set(ByVal Value As Color)
            If (Not (Color.Equals(Value, Me.m_Color))) Then
                ' A non-empty colour switches to manual formatting, but assigning Color.Empty
                ' leaves the automatic flag as it is.
                If (Not (Value.IsEmpty)) Then
                    Me.m_FormattingIsAutomatic = False
                End If
                Me.m_Color = Value
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property Font() As Font
        Get
            Return m_Font(Me.Graph, System.Double.PositiveInfinity)
        End Get
        Set(ByVal Value As Font)
            ' Assigning a font switches to manual formatting. The graph is marked dirty even if
            ' the font is unchanged.
            If (Not (Value Is Nothing)) Then
                Me.m_FormattingIsAutomatic = False
            End If
            m_Font.CustomFont = Value
            Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property

#End Region

#Region " Internal properties "

    ''' <summary>
    ''' Picks by current x value, not by slot, so dragging one delimiter past the other swaps which
    ''' is left. On a tie, delimiter 0 is left. If either x value is NaN the &lt;= test is false, so
    ''' delimiter 1 is reported as left and delimiter 0 as right.
    ''' </summary>
    Friend ReadOnly Property LeftDelimiter() As XPDelimiter
        Get
            If (m_Delimiters(0).XValue <= m_Delimiters(1).XValue) Then
                Return m_Delimiters(0)
            Else
                Return m_Delimiters(1)
            End If
        End Get
    End Property

    Friend ReadOnly Property RightDelimiter() As XPDelimiter
        Get
            If (m_Delimiters(0).XValue <= m_Delimiters(1).XValue) Then
                Return m_Delimiters(1)
            Else
                Return m_Delimiters(0)
            End If
        End Get
    End Property

#End Region

#Region " Public methods "

    Public Sub GetXValues(ByRef p_LeftXValue As Double, ByRef p_RightXValue As Double)
        p_LeftXValue = Me.LeftDelimiter.XValue
        p_RightXValue = Me.RightDelimiter.XValue
    End Sub

    Public Sub GetXValueText(ByRef p_LeftXText As String, ByRef p_RightXText As String)
        p_LeftXText = Me.LeftDelimiter.XValueString
        p_RightXText = Me.RightDelimiter.XValueString
    End Sub

    ''' <summary>
    ''' Both outputs start as NaN and stay NaN if no curve can be resolved. When no curve is passed,
    ''' the graph's first curve is used.
    ''' </summary>
    Public Sub GetPValues(ByRef p_LeftPValue As Double, _
                          ByRef p_RightPValue As Double, _
                          Optional ByVal p_SourceCurve As DistributedCurve = Nothing)
        p_LeftPValue = Double.NaN
        p_RightPValue = Double.NaN
        If (p_SourceCurve Is Nothing) Then
            ' if no source curve is specified, use the first curve of the graph
            p_SourceCurve = CType(Graph.Curves(0), DistributedCurve)
        End If
        If (p_SourceCurve Is Nothing) Then
            Exit Sub
        End If
        Dim dds As DistributedDataSource = p_SourceCurve.DistributedDataSource
        p_LeftPValue = LeftDelimiter.PValue(p_SourceCurve)
        p_RightPValue = RightDelimiter.PValue(p_SourceCurve)
        dds = Nothing
    End Sub

    ''' <summary>
    ''' Both probabilities must be within 0 to 1 inclusive. Slot 0 gets the left value and slot 1
    ''' the right, and both values are kept for repositioning when x-axis scaling later becomes
    ''' automatic.
    ''' </summary>
    Public Sub SetPValues(ByVal p_LeftPValue As Double, _
                          ByVal p_RightPValue As Double, _
                          Optional ByVal p_SourceCurve As DistributedCurve = Nothing)
        If p_LeftPValue < 0 Or p_LeftPValue > 1 Then
            Throw New ArgumentOutOfRangeException("LeftPValue")
        End If
        If p_RightPValue < 0 Or p_RightPValue > 1 Then
            Throw New ArgumentOutOfRangeException("RightPValue")
        End If
        m_Delimiters(0).SetPositionP(p_LeftPValue, p_SourceCurve, False)
        m_Delimiters(1).SetPositionP(p_RightPValue, p_SourceCurve, False)
        m_RepositioningLeftP = p_LeftPValue
        m_RepositioningRightP = p_RightPValue
    End Sub

    ''' <summary>
    ''' Assigns by slot and not by LeftDelimiter/RightDelimiter, so passing a left value above the
    ''' right value simply swaps which delimiter reports as left.
    ''' </summary>
    Public Sub SetXValues(ByVal p_LeftXValue As Double, ByVal p_RightXValue As Double)
        m_Delimiters(0).SetPositionX(p_LeftXValue, True)
        m_Delimiters(1).SetPositionX(p_RightXValue, False)
    End Sub

#End Region

#Region " Internal methods "

    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As Dialog.OptionsDialog)
        theDialog.AddDialogTab(Graph.GetString("OptionsDialog_TabName_Delimiters"), _
                               New Dialog.DistributionDelimitersOptionsControl(Me))
    End Sub

    ''' <summary>
    ''' Scaling changes are ignored while a delimiter is being dragged, so a drag is not overridden
    ''' by axis-driven repositioning. Delimiters are calculated before the percentile bar.
    ''' </summary>
    Friend Overrides Sub Calculate(ByVal p_DelimiterBeingDragged As Boolean)
        If m_Delimiters(0) Is Nothing Or m_Delimiters(1) Is Nothing Then
            Exit Sub
        End If

        ' perform calculation handling if x axis scaling has changed
        If Not p_DelimiterBeingDragged Then
            Calculate_RespondToScalingChanges()
        End If

        Dim ddel As XPDelimiter
        For Each ddel In m_Delimiters
            If (Not (ddel Is Nothing)) Then
                ddel.Calculate()
            End If
        Next

        ' do stuff for internal distribution delimiter
        m_PercentileBar.Calculate(p_DelimiterBeingDragged)
    End Sub

    ''' <summary>
    ''' Compares the x axis with the state recorded on the previous call and moves the delimiters
    ''' only when that state changed. It always records the current state at the end.
    ''' </summary>
    Friend Sub Calculate_RespondToScalingChanges()
        ' this should only be done when the x axis scaling has changed.

        ' if curves have not yet been calculated then skip repositioning
        ' as this routine requires that distribution statistics exist
        If Not Double.IsNaN(m_XAxisMaximumLastCalculation) Then

            ' if ((x axis scaling is now automatic) and (x axis scaling was automatic last calculation)) then
            '     skip repositioning
            ' end if
            If Not (Graph.XAxis.ScalingIsAutomatic And m_XAxisScalingWasAutomaticLastCalculation) Then

                ' if x axis scaling is now automatic but was not automatic last calculation
                '     reposition delimiters according to remembered p value
                ' else
                '     if last recorded axis minimum != actual axis minimum, or last recorded axis maximum != actual axis max, do
                '         if both delimiters are out of bounds
                '             reposition them one tick interval inside the axis edges
                '         else
                '             set any out-of-bounds delimiter to exact edge
                '         end if
                '     end if
                ' end if
                If Graph.XAxis.ScalingIsAutomatic And Not m_XAxisScalingWasAutomaticLastCalculation Then
                    ' Scaling has just become automatic: the delimiters go back to the remembered
                    ' probabilities, measured against the default curve because Nothing is passed.
                    Dim leftToPlace As XPDelimiter = Me.LeftDelimiter
                    Dim rightToPlace As XPDelimiter = Me.RightDelimiter
                    leftToPlace.SetPositionP(m_RepositioningLeftP, Nothing, True)
                    rightToPlace.SetPositionP(m_RepositioningRightP, Nothing, True)
                ElseIf (Not (m_XAxisMinimumLastCalculation = Graph.XAxis.Minimum)) Or Not (m_XAxisMaximumLastCalculation = Graph.XAxis.Maximum) Then

                    ' Despite its name, this flag is true when the delimiter lies inside the axis
                    ' range. A NaN x value counts as outside because every comparison is false.
                    Dim bLeftDelimIsOffScreen As Boolean = (Me.LeftDelimiter.XValue >= Graph.XAxis.Minimum And _
                                                            Me.LeftDelimiter.XValue <= Graph.XAxis.Maximum)
                    Dim bRightDelimIsOffScreen As Boolean = (Me.RightDelimiter.XValue >= Graph.XAxis.Minimum And _
                                                             Me.RightDelimiter.XValue <= Graph.XAxis.Maximum)
                    ' if both in screen then fine (just leave as-is)
                    If Not bLeftDelimIsOffScreen And Not bRightDelimIsOffScreen Then
                        ' Runs only when both delimiters are outside the new range. For example,
                        ' with the axis changed from 0..100 to 0..50, tick 10, and delimiters at
                        ' 60 and 80, they move to 10 and 40.
                        Dim leftToMove As XPDelimiter = Me.LeftDelimiter
                        Dim rightToMove As XPDelimiter = Me.RightDelimiter
                        leftToMove.SetPositionX(Graph.XAxis.Minimum + Graph.XAxis.TickInterval, True)
                        rightToMove.SetPositionX(Graph.XAxis.Maximum - Graph.XAxis.TickInterval, True)
                    Else
                        ' Only one delimiter is outside, so only that one is pushed to an infinite
                        ' x. For example, with the axis 0..50 and delimiters at 20 and 80, the
                        ' right one gets positive infinity and the left one stays at 20.
                        If (Me.LeftDelimiter.XValue < Graph.XAxis.Minimum) Then
                            Me.LeftDelimiter.SetPositionX(System.Double.NegativeInfinity, True)
                        End If
                        If (Me.RightDelimiter.XValue > Graph.XAxis.Maximum) Then
                            Me.RightDelimiter.SetPositionX(System.Double.PositiveInfinity, True)
                        End If
                    End If
                End If
            End If
        End If

        ' record last known x axis settings
        m_XAxisScalingWasAutomaticLastCalculation = Graph.XAxis.ScalingIsAutomatic
        m_XAxisMinimumLastCalculation = Graph.XAxis.Minimum
        m_XAxisMaximumLastCalculation = Graph.XAxis.Maximum
    End Sub

    ''' <summary>
    ''' Clears the per-pass layout results so a stale rectangle or visibility from the previous
    ''' layout is not reused before PerformInitialLayout runs.
    ''' </summary>
    Friend Overrides Sub ResetLayoutState()
        m_ActuallyVisible = False
        m_TopLayoutRect = Nothing
        m_RightLayoutRect = Nothing
        Dim ddel As XPDelimiter
        For Each ddel In m_Delimiters
            ddel.ResetLayoutState()
        Next
        m_PercentileBar.ResetLayout()
    End Sub

    ''' <summary>
    ''' Returns True on every path. It reserves space only when the collection is visible, the graph
    ''' is not a thumbnail, and the source rectangle is big enough; otherwise m_ActuallyVisible
    ''' stays False and nothing is drawn.
    ''' </summary>
    Friend Overrides Function PerformInitialLayout(ByVal g As System.Drawing.Graphics, ByRef p_SourceRect As System.Drawing.Rectangle, ByVal p_ThumbnailMode As Boolean) As Boolean
        ' exit if not visible
        If (Not (m_Visible)) Then
            Return True
        End If

        ' exit if in thumbnail-mode (the entire class here will be null, due to initial thumbnail spoofing)
        If p_ThumbnailMode Then
            m_ActuallyVisible = False
            Return True
        End If

        ' if minimum requirement for layout are met then we are actually visible
        Dim iNeededHeightAbovePlotArea, iNeededWidthToTheRightOfPlotArea As Integer
        GetLayoutSizeRequirements(g, iNeededHeightAbovePlotArea, iNeededWidthToTheRightOfPlotArea)
        ' If the source area cannot hold the required strip, the delimiters are hidden for this
        ' pass instead of being drawn clipped.
        m_ActuallyVisible = ((p_SourceRect.Height >= iNeededHeightAbovePlotArea) And _
                             (p_SourceRect.Width >= iNeededWidthToTheRightOfPlotArea))
        If Not m_ActuallyVisible Then
            Return True
        End If

        ' pull off top and right layout rect
        RectangleSupport.PullOffRectangle(p_SourceRect, RectangleSupport.RectangleSide.Top, iNeededHeightAbovePlotArea, m_TopLayoutRect)
        RectangleSupport.PullOffRectangle(p_SourceRect, RectangleSupport.RectangleSide.Right, iNeededWidthToTheRightOfPlotArea, m_RightLayoutRect)

        ' done
        Return True
    End Function

    Friend Overrides Sub PerformFinalLayout(ByVal g As System.Drawing.Graphics, ByVal p_PlotAreaRect As System.Drawing.Rectangle, ByVal p_ThumbnailMode As Boolean)
        If Not m_ActuallyVisible Then
            Exit Sub
        End If

        ' expand top rect and right rect to match plot area left and right respectively
        m_TopLayoutRect.X = p_PlotAreaRect.X - 1
        m_TopLayoutRect.Width = p_PlotAreaRect.Width + 1
        m_RightLayoutRect.Y = p_PlotAreaRect.Y
        m_RightLayoutRect.Height = p_PlotAreaRect.Height

        ' perform layout
        PerformGeneralLayout(g, p_PlotAreaRect, m_GrabberYPosition)
        LayoutDelimiterPositions(g, False)
    End Sub

    Private Sub GetLayoutSizeRequirements(ByVal g As System.Drawing.Graphics, _
                                          ByRef neededHeightAbovePlotArea As Integer, _
                                          ByRef neededWidthToTheRightOfPlotArea As Integer)
        Dim iFontHeight As Integer = DrawingSupport.FontHeight(Me.Font, g, True)
        ' Strip height is four DPI-scaled pixels plus one line of delimiter text plus the bar
        ' thickness. For example, at scale 1.5 with a 13 px font and a 10 px bar, the height is 6
        ' + 13 + 10 = 29.
        neededHeightAbovePlotArea = CInt(Graph.DPIScaleFactor * 4) + _
                                    iFontHeight + _
                                    m_PercentileBar.Layout_DetermineRequiredThickness(g, True)
        neededWidthToTheRightOfPlotArea = 0
    End Sub

    Private Sub PerformGeneralLayout(ByVal g As System.Drawing.Graphics, _
                                     ByVal plotAreaRect As System.Drawing.Rectangle, _
                                     ByRef grabberYPosition As Integer)

        ' calculate (and layout) the layout rectangle for the distribution delimiter
        m_PercentileBar.Layout(g, TopLayoutRect)

        ' calculate position for grabber
        If m_PercentileBar.Count > 0 Then
            ' Grabbers sit at the bar's top edge when the bar has entries, otherwise at the top of
            ' the plot area.
            grabberYPosition = m_PercentileBar.LayoutRect.Top
        Else
            grabberYPosition = plotAreaRect.Top
        End If
    End Sub

    ''' <summary>
    ''' Also called during dragging with delimiterBeingDragged True. It positions each delimiter,
    ''' separates overlapping x labels, and finally positions the percentile bar against the new
    ''' delimiter positions.
    ''' </summary>
    Friend Sub LayoutDelimiterPositions(ByVal g As Graphics, ByVal delimiterBeingDragged As Boolean)
        Dim ddel As XPDelimiter
        For Each ddel In m_Delimiters
            ddel.Layout(g, delimiterBeingDragged)
        Next

        ' if x values for the two delimiters differ then
        If Me.LeftDelimiter.XValue <> Me.RightDelimiter.XValue Then
            ' *** then if the x text regions are overlapping, offset them horizontally to avoid overlap
            Dim rectLeftXText As Rectangle
            Dim rectRightXText As Rectangle
            rectLeftXText = Me.LeftDelimiter.XTextDisplayRegion.Bounds
            rectRightXText = Me.RightDelimiter.XTextDisplayRegion.Bounds
            If rectLeftXText.IntersectsWith(rectRightXText) Then
                ' Overlap plus a two-pixel gap, split between the two labels with the odd pixel
                ' going left. For example, left label ending at 110 and right label starting at
                ' 104 gives 8, so each moves 4 and they end at 106 and 108.
                Dim pxLeftIn As Integer = rectLeftXText.Right - rectRightXText.Left + 2
                rectLeftXText.Offset(-CInt(Math.Ceiling(pxLeftIn / 2)), 0)
                rectRightXText.Offset(CInt(Math.Floor(pxLeftIn / 2)), 0)
                Me.LeftDelimiter.XTextDisplayRegion.Bounds = rectLeftXText
                Me.RightDelimiter.XTextDisplayRegion.Bounds = rectRightXText
            End If
        End If

        m_PercentileBar.Layout_DelimiterPositioning(g, delimiterBeingDragged)
    End Sub

    Friend Property ActuallyVisible() As Boolean
        Get
            Return m_ActuallyVisible
        End Get
        Set(ByVal Value As Boolean)
            m_ActuallyVisible = Value
        End Set
    End Property

    Friend ReadOnly Property TopLayoutRect() As Rectangle
        Get
            Return m_TopLayoutRect
        End Get
    End Property

    Friend ReadOnly Property RightLayoutRect() As Rectangle
        Get
            Return m_RightLayoutRect
        End Get
    End Property

    Friend ReadOnly Property GrabberYPosition() As Integer
        Get
            Return m_GrabberYPosition
        End Get
    End Property

#End Region

#Region " Implementation of IFormatGraphLayoutText "

    ''' <summary>
    ''' Always the graph foreground for every region, ignoring the custom Color; only the font
    ''' follows this collection's settings.
    ''' </summary>
    Private Function GetFormattedTextColor( _
        ByVal whichLayoutRegion As Layout.TextLayoutRegion) As Color Implements IFormatGraphLayoutText.GetFormattedTextColor

        Return Graph.ForegroundColor
    End Function

    Private Function GetFormattedTextFont( _
        ByVal whichLayoutRegion As Layout.TextLayoutRegion) As Font Implements IFormatGraphLayoutText.GetFormattedTextFont

        Return Me.Font
    End Function

#End Region

#Region " Drawing "

    ''' <summary>
    ''' Does nothing unless the last layout pass found room. The percentile bar is painted first,
    ''' then the delimiters, then the shading on top.
    ''' </summary>
    Friend Overrides Sub Draw_LayerOne(ByVal g As System.Drawing.Graphics)
        If Not m_ActuallyVisible Then
            Exit Sub
        End If

        ' if in debug-layout mode then shade rects
        If Graph.DebugLayout Then
            g.FillRectangle(System.Drawing.Brushes.Chartreuse, m_TopLayoutRect)
            g.FillRectangle(System.Drawing.Brushes.Chartreuse, m_RightLayoutRect)
        End If

        m_PercentileBar.Draw(g)
        Dim ddel As XPDelimiter
        For Each ddel In m_Delimiters
            ddel.Draw(g)
        Next

        ' draw shading
        If Not (Double.IsNaN(Me.LeftDelimiter.XValue)) And _
           Not (Double.IsNaN(Me.RightDelimiter.XValue)) Then
            ' Shading is applied only to non-cumulative distribution displays and needs both
            ' delimiter x values to be numbers.
            If TypeOf (Me.Graph) Is DistributionGraph Then
                Dim dgr As DistributionGraph = CType(Me.Graph, DistributionGraph)
                If Not (dgr.DistributionDisplayFormat_Resolved = DistributionDisplayFormat.CumulativeAscending) And _
                       Not (dgr.DistributionDisplayFormat_Resolved = DistributionDisplayFormat.CumulativeDescending) Then
                    If m_ShadingStyle <> DelimiterShadingStyle.None Then
                        Dim clrShading As Color = Color.FromArgb(128, Graph.PlotArea.Color)
                        Dim hbrShading As New HatchBrush(HatchStyle.Percent50, clrShading, Color.Transparent)
                        Dim rectShading As Rectangle
                        ' Outside style shades from the plot's left edge to two pixels before the
                        ' left delimiter, and from two pixels after the right delimiter to the
                        ' plot's right edge. The inside style shades the band between them.
                        If m_ShadingStyle = DelimiterShadingStyle.OutsideDelimiters Then
                            rectShading = Graph.PlotArea.LayoutRectangle
                            rectShading.Width = Me.LeftDelimiter.LayoutX - rectShading.Left - 2
                            ShadeRectangle(g, rectShading, False)
                            rectShading = Graph.PlotArea.LayoutRectangle
                            rectShading.X = Me.RightDelimiter.LayoutX + 2
                            rectShading.Width = Graph.PlotArea.LayoutRectangle.Right - rectShading.X
                            ShadeRectangle(g, rectShading, True)
                        Else
                            rectShading = Graph.PlotArea.LayoutRectangle
                            rectShading.X = Me.LeftDelimiter.LayoutX + 2
                            rectShading.Width = Me.RightDelimiter.LayoutX - 1 - rectShading.X
                            ShadeRectangle(g, rectShading, False)
                        End If
                        hbrShading.Dispose()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws a diagonal hatch with a line every six pixels. Each line starts on the bottom edge, or
    ''' on a side edge once the lead-in passes the width, and ends on the opposite side edge or the
    ''' top. For example, for a 20×10 rectangle anchored on the left, lead-in 12 runs from (Left+12,
    ''' Bottom) to (Left+2, Top).
    ''' </summary>
    Private Sub ShadeRectangle(ByVal g As Graphics, _
                               ByVal destRect As Rectangle, _
                               ByVal p_AnchorOnRight As Boolean)
        Dim iLeadIn As Integer
        Dim shadingPen As New System.Drawing.Pen(Color.FromArgb(255, Graph.PlotArea.Color))
        Dim shadeStepsMinimum As Integer = 6
        ' Rectangles under six pixels in either direction are skipped, which also covers the zero
        ' or negative widths produced when a delimiter sits at the plot edge.
        If destRect.Width < shadeStepsMinimum Or destRect.Height < shadeStepsMinimum Then
            shadingPen.Dispose()
            Exit Sub
        End If
        ' A lead-in of width plus height is enough for the lines to sweep from one bottom corner
        ' to the opposite top corner.
        Dim lineCount As Integer = destRect.Width + destRect.Height
        For iLeadIn = shadeStepsMinimum To lineCount Step shadeStepsMinimum
            Dim iStartX, iEndX, iStartY, iEndY As Integer
            ' Right-anchored lines mirror the left-anchored ones horizontally, so each shaded
            ' block leans away from its delimiter.
            If p_AnchorOnRight Then
                ' bottom edge
                If iLeadIn < destRect.Width Then
                    iStartX = destRect.Right - iLeadIn
                    iStartY = destRect.Bottom
                Else
                    iStartX = destRect.Left
                    iStartY = destRect.Bottom - (iLeadIn - destRect.Width)
                End If
                ' left edge
                If iLeadIn < destRect.Height Then
                    iEndX = destRect.Right
                    iEndY = destRect.Bottom - iLeadIn
                Else
                    iEndX = destRect.Right - (iLeadIn - destRect.Height)
                    iEndY = destRect.Top
                End If
            Else
                ' bottom edge
                If iLeadIn < destRect.Width Then
                    iStartX = destRect.Left + iLeadIn
                    iStartY = destRect.Bottom
                Else
                    iStartX = destRect.Right
                    iStartY = destRect.Bottom - (iLeadIn - destRect.Width)
                End If
                ' right edge
                If iLeadIn < destRect.Height Then
                    iEndX = destRect.Left
                    iEndY = destRect.Bottom - iLeadIn
                Else
                    iEndX = destRect.Left + (iLeadIn - destRect.Height)
                    iEndY = destRect.Top
                End If
            End If
            g.DrawLine(shadingPen, iStartX, iStartY, iEndX, iEndY)
        Next
        shadingPen.Dispose()
    End Sub

    ''' <summary>
    ''' Uses the resolved Color, including the automatic alpha-195 foreground. The caller owns the
    ''' returned pen and brush and must dispose them.
    ''' </summary>
    Friend Function CreateLinePen() As System.Drawing.Pen
        Return New Pen(Me.Color)
    End Function

    Friend Function CreateFillBrush() As System.Drawing.Brush
        Return New SolidBrush(Me.Color)
    End Function

#End Region

#Region " Handle context menu for delimiters "

    Friend Overrides Sub AddContextMenuItems(ByVal theMenu As ContextMenuItem)
        theMenu.AddMenuItem(Me.Graph, "DelimiterOptions", AddressOf Command_DelimiterOptions)
    End Sub

    ''' <summary>
    ''' Opens the graph's options dialog focused on this collection, which presents the delimiters
    ''' tab added by ConstructOptionsDialog.
    ''' </summary>
    Private Sub Command_DelimiterOptions(ByVal sourceMenuItem As ContextMenuItem)
        Me.Graph.ShowOptionsDialogInContext(Me)
    End Sub

#End Region

End Class

#End Region
