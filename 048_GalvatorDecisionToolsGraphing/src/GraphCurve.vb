Option Strict On
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Math
Imports System.Runtime.InteropServices
Imports Galvator.DecisionTools.Core

''' <summary>
'''     Base class for all the types of curves (PDFCurve, CDFCurve, StatsCdfCurve, etc.).
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public MustInherit Class GraphCurve
    Implements IComparable, IDisposable

    Private m_COMWrapperObject As Object
    ''' <summary>
    '''     A <b>CurveType</b> value identifying the what general type of curve this object is (such as <b>PDF</b> or
    '''     <b>CDF</b>).
    ''' </summary>
    ''' <remarks>Derived classes must implement this property to return the appropriate value.</remarks>
    Public MustOverride ReadOnly Property CurveType() As CurveType

    ''' <summary>
    '''     Get the data source for this curve.
    ''' </summary>
    ''' <remarks>
    '''     Derived classes must implement this property to return the data source
    '''     associated with the curve.
    ''' </remarks>
    Public MustOverride ReadOnly Property DataSource() As DataSource

    ''' <summary>
    '''     Change the datasource of the curve.
    ''' </summary>
    ''' <remarks>
    '''     Derived classes must implement this property to all users to
    '''     substitute a new datasource for the data source that is returned by the
    '''     <see cref="DataSource" /> property.  Changing the <see cref="DataSource" /> property is
    '''     necessary in some contexts where data objects need to be cloned.
    ''' </remarks>
    ''' <param name="p_DataSource">New datasource for the curve</param>
    ''' <param name="p_NewDescription">New Description for the curve (optional)</param>
    Public MustOverride Sub ChangeDataSource(ByVal p_DataSource As DataSource, Optional ByVal p_NewDescription As String = "")

    ''' <summary>
    '''     Returns True if the curve allows the specified drawing style, False if not.
    ''' </summary>
    ''' <remarks>
    '''     Derived classes must implement this function. This capability can be implementd by calling the
    '''     static <seealso cref="DrawingStyleSupport.Supports" /> method.
    ''' </remarks>
    Public MustOverride Function SupportsDrawingStyle(ByVal whichStyle As DrawingStyle) As Boolean

    ''' <summary>
    '''     Pre-Calculate the curve.
    ''' </summary>
    ''' <remarks>
    '''     Derived classes must implement this method to perform any actions required to update the
    '''     axis request before <see cref="Calculate" />.
    ''' </remarks>
    ''' <param name="p_LogScale">Whether range axis is log scale</param>
    ''' <returns>An axis request</returns>
    Friend MustOverride Function Precalculate(ByVal p_LogScale As Boolean) As AxisRequest

    ''' <summary>
    '''     Calculate the curve.
    ''' </summary>
    ''' <remarks>
    '''     Derived classes must implement this method to perform whatever calculations are necessary
    '''     to construct a list of <see cref="Drawing" /> objects.
    ''' </remarks>
    ''' <param name="domainMin">Lower limit of the domain axis range (as a data value not a scaled value)</param>
    ''' <param name="domainMax">Upper limit of the domain axis range (as a data value not a scaled value)</param>
    ''' <param name="p_DomainLogScale">Whether the domain axis is log scale</param>
    ''' <param name="p_RangeLogScale">Whether the range axis is log scale</param>
    ''' <returns>An axis request. Range min and max are required for Y axis autoscaling on SolidCurves</returns>
    Friend MustOverride Function Calculate(ByVal domainMin As Double, ByVal domainMax As Double, _
                                           ByVal p_DomainLogScale As Boolean, ByVal p_RangeLogScale As Boolean) As AxisRequest

    Friend Event CurveBeingRemoved()
    ''' <summary>
    ''' The managed event fires first, then the COM wrapper is notified, then the host.
    ''' </summary>
    Friend Overridable Sub OnBeingRemoved()
        RaiseEvent CurveBeingRemoved()
        If Not (m_COMWrapperObject Is Nothing) Then
            ' The wrapper method is called by name at run time, so the wrapper object must
            ' have a public CurveBeingRemovedPE method or the call throws.
            CallByName(m_COMWrapperObject, "CurveBeingRemovedPE", CallType.Method)
        End If

        'Make a connection the running application so the grid can be updated in real time
        If Graph.ControlHost IsNot Nothing Then
            ' Index is computed from the curve's current position in Curves. This call
            ' therefore reports the removed position only while the curve is still in the
            ' collection.
            Graph.ControlHost.RaiseCurveRemovedEvent(Index)
        End If
    End Sub

    Public Property COMWrapperObject() As Object
        Get
            Return m_COMWrapperObject
        End Get
        Set(ByVal value As Object)
            If m_COMWrapperObject IsNot Nothing Then
                ' FinalReleaseComObject drops every runtime reference to the previous wrapper,
                ' so any other holder of that wrapper can no longer use it.
                Marshal.FinalReleaseComObject(m_COMWrapperObject)
                m_COMWrapperObject = Nothing
            End If
            m_COMWrapperObject = value
        End Set
    End Property

#Region " Create, Serialize, and Dispose "

    Friend Sub New(ByVal p_CurveCollection As CurveCollection, ByVal p_AutomaticFormattingIndex As Byte, _
                   ByVal p_Classificiation As CurveClassification, ByVal gr As GraphReader)
        ' Graph and Curves must be assigned before InitializeStandardProperties, because
        ' choosing the automatic color enumerates Curves and reads the plot area color.
        m_Graph = p_CurveCollection.Graph
        m_Curves = p_CurveCollection
        ' Set before loading so the reader can overwrite it for newer files and leave it in
        ' place for older ones.
        m_Classification = p_Classificiation

        InitializeStandardProperties(gr, p_AutomaticFormattingIndex, False)

        m_InfoPanelXDataSuppressed = False
        m_InfoPanelXHeaderColor = Color.Empty
        m_InfoPanelXLabel = "X"
        m_InfoPanelYDataSuppressed = False
        m_InfoPanelYHeaderColor = Color.Empty
        m_InfoPanelYLabel = "Y"
        ' Drawings are created last, and custom marker and statistic collections start empty,
        ' so a loaded curve holds no calculated or custom data.
        m_Drawings = New DrawingCollection(Me)
    End Sub
    Friend Overridable Sub Serialize(ByVal gw As GraphWriter)
        SerializeStandardProperties(gw)
    End Sub
    Friend Overridable Sub RestoreDefaults()
        ' A restore keeps description, cell location, removable flag, autoscaling mode,
        ' formatting index and automatic color. It resets only the color and styles, and
        ' leaves PointStyle and Classification as they are.
        InitializeStandardProperties(Nothing, 0, True)
    End Sub
    Private m_Disposed As Boolean
    Friend Sub Dispose() Implements IDisposable.Dispose
        ' Repeated calls do nothing, so a curve's COM wrapper is released at most once through
        ' Dispose.
        If m_Disposed Then Exit Sub
        DisposeManagedResources()
        DisposeUnmanagedResources()
        m_Disposed = True
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Derived classes override this to release their own managed objects. Dispose calls it
    ''' before the unmanaged step.
    ''' </summary>
    Friend Overridable Sub DisposeManagedResources()
    End Sub

    ''' <summary>
    ''' Derived overrides should call the base so the COM wrapper is still released.
    ''' </summary>
    Friend Overridable Sub DisposeUnmanagedResources()
        If m_COMWrapperObject IsNot Nothing Then
            Marshal.FinalReleaseComObject(m_COMWrapperObject)
            m_COMWrapperObject = Nothing
        End If
    End Sub

    ''' <summary>
    '''     Gets a string representing the class name for this object. Used in
    '''     some verification error messages.
    ''' </summary>
    ''' <remarks>
    '''     This property is used mostly by internal error checking code. The property is only
    '''     used when an object expects a collection containing only instances of one of its
    '''     sub-classes. In that case, this property returns the sub-class name for use in the error message.
    ''' </remarks>
    ''' <value>The name of the class that a collection may contain for this type of object</value>
    ''' <returns>The name of the class that a collection may contain for this type of object</returns>
    Friend Overridable ReadOnly Property ClassNameInError() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    ''' <summary>
    ''' Throws ObjectDisposedException named after the runtime type once Dispose has run.
    ''' </summary>
    Friend Sub CheckDisposed()
        If m_Disposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If
    End Sub

#End Region

#Region " Identity "

    Friend Overridable Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' obj must be a non-null GraphCurve; any other type makes DirectCast throw
        ' InvalidCastException.
        Dim other As GraphCurve = DirectCast(obj, GraphCurve)

        ' Beginning with everthing but the index and autoscaling index,
        ' perform the comparison assuming that the other is not this.

        If Object.ReferenceEquals(other, Me) Then Return 0

        ' Bars and solid count as one style, so they are ordered by alpha and then by index.
        Dim style1 As DrawingStyle = ActualDrawingStyle
        If style1 = DrawingStyle.Bars Then style1 = DrawingStyle.Solid
        Dim style2 As DrawingStyle = other.ActualDrawingStyle
        If style2 = DrawingStyle.Bars Then style2 = DrawingStyle.Solid

        ' Curves with different styles sort as solid (including bars) first, then line, then
        ' points.
        If style1 <> style2 Then
            Select Case style1
                Case DrawingStyle.Points
                    Return 1
                Case DrawingStyle.Line
                    If style2 = DrawingStyle.Points Then
                        Return -1
                    Else
                        Return 1
                    End If
                Case DrawingStyle.Solid
                    Return -1
            End Select
        End If

        ' Between curves of the same style, the more opaque curve sorts first.
        If Color.A < other.Color.A Then Return 1
        If Color.A > other.Color.A Then Return -1

        ' Index breaks the remaining ties, so two distinct curves compare equal only when
        ' alpha, style and index all match.
        If Index < other.Index Then Return -1
        If Index > other.Index Then Return 1

        Return 0
    End Function
    ''' <summary>
    '''     This curve's parent.
    ''' </summary>
    Public ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property
    Private m_Graph As Graph
    Friend ReadOnly Property Curves() As CurveCollection
        Get
            Return m_Curves
        End Get
    End Property
    Private m_Curves As CurveCollection
    ''' <summary>
    '''     This curve's index in the parent's CurveCollection.
    ''' </summary>
    Public ReadOnly Property Index() As Integer
        Get
            Return m_Curves.ItemPosition(Me)
        End Get
    End Property
    ''' <summary>
    '''     The type of data displayed by this curve.
    ''' </summary>
    Public ReadOnly Property Classification() As CurveClassification
        Get
            Return m_Classification
        End Get
    End Property
    Private m_Classification As CurveClassification

#End Region

#Region " Standard Property Support "

    Friend Overridable Sub InitializeStandardProperties(ByVal gr As GraphReader, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_RestoreDefaultsOperation As Boolean)
        Dim blockOffset As Integer
        ' The identity fields and the automatic color are set only when constructing, never
        ' when restoring defaults.
        If Not p_RestoreDefaultsOperation Then
            m_Description = ""
            m_CellLocation = ""
            m_UserRemovable = False
            m_AutoscalingMode = CurveAutoscalingMode.DomainAndRange
            m_AutomaticFormattingIndex = p_AutomaticFormattingIndex
            m_AutomaticColor = GetUnusedAutomaticColor()
        End If
        ' Color and styles are reset on every path. When loading, they are then overwritten
        ' only if the file says formatting was not automatic.
        m_FormattingIsAutomatic = True
        m_Color = m_AutomaticColor
        m_PreferredDrawingStyle = DrawingStyle.Line
        m_LineWidth = LineWidth.Medium
        m_LineStyle = LineStyle.Solid
        m_FillStyle = FillStyle.GradientColor
        m_HatchStyle = HatchStyle.BackwardDiagonal

        If gr IsNot Nothing Then
            blockOffset = gr.ReadBlockOffset(False)

            m_Description = gr.ReadString
            m_UserRemovable = gr.ReadBoolean
            ' The fields are read in exactly the order SerializeStandardProperties writes
            ' them: description, removable flag, formatting index, automatic color, automatic
            ' flag.
            m_AutomaticFormattingIndex = gr.ReadByte

            m_AutomaticColor = gr.ReadColor
            m_FormattingIsAutomatic = gr.ReadBoolean
            ' Color and style bytes are present only when formatting was not automatic. This
            ' test must match the one in SerializeStandardProperties or every later field is
            ' read from the wrong offset.
            If Not m_FormattingIsAutomatic Then
                m_Color = gr.ReadColor

                m_PreferredDrawingStyle = CType(gr.ReadByte, DrawingStyle)
                m_LineWidth = CType(gr.ReadByte, LineWidth)
                m_LineStyle = CType(gr.ReadByte, LineStyle)
                m_FillStyle = CType(gr.ReadByte, FillStyle)
                m_HatchStyle = CType(gr.ReadInt32, HatchStyle)
            End If

            ' Files older than version 1015 hold no classification byte here; for those, the
            ' classification passed to the constructor is kept.
            If gr.Version >= 1015 Then
                m_Classification = CType(gr.ReadByte, CurveClassification)
            End If

            ' Moves the reader to the end of the block reserved by
            ' SerializeStandardProperties, so a block holding more fields than are read above
            ' still leaves the reader at the next block.
            gr.AdvanceToBlockEnd(blockOffset)
        End If
    End Sub
    Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        ' Everything written between ReserveBlockMarker and SetBlockMarker forms one block
        ' whose extent the reader uses to skip to its end.
        Dim blockOffset As Integer = gw.ReserveBlockMarker(False)
        gw.Write(m_Description)
        gw.Write(m_UserRemovable)
        gw.Write(m_AutomaticFormattingIndex)
        gw.Write(m_AutomaticColor)
        gw.Write(m_FormattingIsAutomatic)
        ' Automatic curves store only their automatic color; their color and styles are
        ' rebuilt from defaults on load.
        If Not m_FormattingIsAutomatic Then
            gw.Write(m_Color)
            gw.Write(CByte(m_PreferredDrawingStyle))
            gw.Write(CByte(m_LineWidth))
            gw.Write(CByte(m_LineStyle))
            gw.Write(CByte(m_FillStyle))
            gw.Write(CInt(m_HatchStyle))
        End If
        ' Classification is always written, although the reader only looks for it when the
        ' file version is at least 1015.
        gw.Write(CByte(m_Classification))
        gw.SetBlockMarker(blockOffset, False)
    End Sub
#End Region

#Region " Description "

    ''' <summary>
    '''     Get/set a string you may use to describe this curve.
    ''' </summary>
    ''' <remarks>
    '''     <para>
    '''         Description returns either the value set using the
    '''         <seealso cref="Description" /> property, or a default value if the
    '''         description has not been explicitly set. The default string is usually something
    '''         like "Curve #1". A descriptive string will be used in the info panel if the
    '''         <seealso cref="Graph.AutomaticInfoPanel()" /> property is set to <b>True</b>,
    '''         and the <seealso cref="InfoPanelLayout" /> property is set to <b>Description</b>.
    '''     </para>
    ''' </remarks>
    Public Property Description() As String
        Get
            ' A description that is empty or only blanks reads back as the default
            ' description.
            If Trim(m_Description) = "" Then
                Return DefaultDescription
            Else
                Return m_Description
            End If
        End Get
        Set(ByVal value As String)
            If m_Description <> value Then
                ' Values longer than 256 characters are stored truncated to 256.
                m_Description = Left(value, 256)
                Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.CurveDescriptionChange)
            End If
        End Set
    End Property
    Private m_Description As String

    Friend Overridable ReadOnly Property DefaultDescription() As String
        Get
            ' The default description is built from the 1-based position, so the curve at
            ' index 0 is passed "1".
            Return m_Graph.GetString("Curve_DefaultDescription", CStr(Index + 1))
        End Get
    End Property
    ''' <summary>
    ''' The name of the cell where the data for this curve is located
    ''' </summary>
    Public Property CellLocation() As String
        Get
            Return m_CellLocation
        End Get
        Set(ByVal value As String)
            If m_CellLocation <> value Then
                m_CellLocation = value
                Graph.AddDirt(DirtyState.None, InfoPanelDirtyState.InteriorDataChange)
            End If

        End Set
    End Property
    Private m_CellLocation As String
#End Region

#Region " Features Affecting GUI Behavior "

    ''' <summary>
    '''     Indicates whether the user can remove this curve from the graph using either the GUI or
    '''     the COM interface.
    ''' </summary>
    ''' <remarks>
    '''     <para>
    '''         Curves created using the graph's Add methods will have this set to True.
    '''     </para>
    '''     <para>
    '''         A CurveCollection containing UserRemovable curves must use ContentsPolicy = FilteredSubset. The
    '''         Graph's fixed statistics channels, reference lines, and manual regression curves all use
    '''         ContentsPolicy = FilteredSubset to ensure that user removable curves can not be inserted within
    '''         them.
    '''     </para>
    ''' </remarks>
    ''' <value>True if the user is allowed to remove the curve, False if not.</value>
    ''' <returns>True if the user is allowed to remove the curve, False if not.</returns>
    Public Property UserRemovable() As Boolean
        Get
            Return m_UserRemovable
        End Get
        Set(ByVal value As Boolean)
            ' Only setting True is checked; turning the flag off is allowed even on a fixed
            ' collection.
            If value And Curves.CollectionIsFixed Then
                Throw New InvalidOperationException(m_Graph.GetString("ExceptionMessage_FixedCurveCollection"))
            End If
            m_UserRemovable = value
        End Set
    End Property
    Private m_UserRemovable As Boolean

    ''' <summary>
    '''     Identifies whether the horizontal axis, vertical axis, both, or neither will be adjusted in response
    '''     to changes affecting the curve.
    ''' </summary>
    ''' <value>
    '''     A <see cref="CurveAutoscalingMode" /> value identifying the axes that will be subject
    '''     to automatic adjustment.
    ''' </value>
    ''' <returns>
    '''     A <see cref="CurveAutoscalingMode" /> value identifying the axes that will be subject
    '''     to automatic adjustment.
    ''' </returns>
    Public Property AutoscalingMode() As CurveAutoscalingMode
        Get
            Return m_AutoscalingMode
        End Get
        Set(ByVal value As CurveAutoscalingMode)
            If value <> m_AutoscalingMode Then
                m_AutoscalingMode = value
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_AutoscalingMode As CurveAutoscalingMode

#End Region

#Region " Equal Spacing Support "

    Friend ReadOnly Property AutomaticFormattingIndex() As Byte
        Get
            Return m_AutomaticFormattingIndex
        End Get
    End Property
    Private m_AutomaticFormattingIndex As Byte

#End Region

#Region " Effective Color and Effective Alpha "

    ''' <summary>
    '''     Gets/sets the automatic color for the curve.
    ''' </summary>
    ''' <value>
    '''     A <see cref="Color" /> value to use as the automatic color for this curve.
    ''' </value>
    ''' <returns>A <see cref="Color" /> structure identifying this curve's automatic color.</returns>
    ''' <remarks>
    '''     <para>
    '''         The "automatic" color is the color used when rendering this curve as long as the
    '''         <see cref="FormattingIsAutomatic" /> property is set to True. Under most circumstances the automatic
    '''         color is assigned a value that is unique among all other curves on the graph.
    '''     </para>
    '''     <para>
    '''         Setting the automatic color will automatically reset the <see cref="Color" /> property
    '''         with the same value.
    '''     </para>
    ''' </remarks>
    Public Property AutomaticColor() As Color
        Get
            Return m_AutomaticColor
        End Get
        Set(ByVal value As Color)
            ' The automatic color must be fully opaque. Transparency can only come from an
            ' explicit Color.
            If value.A <> 255 Then
                Throw New ArgumentException("AutomaticColor")
            ElseIf Not Object.Equals(value, m_AutomaticColor) Then
                m_AutomaticColor = value
                ' A change affects the drawing only while automatic formatting is on, so dirt
                ' is added only then.
                If m_FormattingIsAutomatic Then Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_AutomaticColor As Color

    Protected Function GetUnusedAutomaticColor() As Color
        ' Returns the first of the 16 standard colors that is far enough from every other
        ' curve's automatic color and from the plot area color. The flag below stays True only
        ' when no conflict was found.
        For stdColorIndex As Integer = 0 To 15
            Dim c As Color = ColorUtil.StandardColor(stdColorIndex)

            Dim allTaken As Boolean = True
            For Each other As GraphCurve In Curves
                ' The curve's own automatic color is skipped, so re-running this for a curve
                ' already in the collection does not count it as a conflict.
                If Not Object.ReferenceEquals(other, Me) _
                    And Not (other Is Nothing) Then
                    Dim distanceLimit As Double
                    ' Curves at positions 0 to 2 claim a wider neighborhood (0.165) than later
                    ' curves (0.1), so the first three colors are kept more distinct.
                    If other.Index <= 2 Then
                        distanceLimit = 0.165
                    Else
                        distanceLimit = 0.1
                    End If
                    If ColorUtil.ColorDistance(c, other.AutomaticColor) < distanceLimit Then
                        allTaken = False
                        Exit For
                    End If
                End If
            Next
            ' A color too close to the plot area background is rejected even when no curve
            ' uses it.
            If ColorUtil.ColorDistance(c, Graph.PlotArea.Color) < 0.1 Then allTaken = False
            If allTaken Then Return c
        Next
        ' When all 16 standard colors conflict, every such curve gets the same opaque dark
        ' gray.
        Return Color.FromArgb(255, Color.DarkGray)
    End Function

    Public Property FormattingIsAutomatic() As Boolean
        Get
            Return m_FormattingIsAutomatic
        End Get
        Set(ByVal value As Boolean)
            If m_FormattingIsAutomatic <> value Then
                m_FormattingIsAutomatic = value
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.CurveColorChange)
            End If
        End Set
    End Property
    Private m_FormattingIsAutomatic As Boolean

    ''' <summary>
    '''     The color with which to display the curve.
    ''' </summary>
    Public Property Color() As Color
        Get
            Return m_Color
        End Get
        Set(ByVal value As Color)
            m_Color = value
            ' Color.Empty leaves the automatic flag unchanged. Any other color clears it, even
            ' one equal to the automatic color.
            If Not m_Color.IsEmpty Then
                ' Remove set automatically, but someone could set as automatic color, using a color object creted
                ' using the name of the current automatic color.
                FormattingIsAutomatic = False
            End If
            ' Dirt is added on every set, including when the value is unchanged.
            Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.CurveColorChange)
        End Set
    End Property
    Private m_Color As Color
#End Region

#Region " Drawing Options "

    ''' <summary>
    '''     The way to draw the curve.
    ''' </summary>
    Public Property PreferredDrawingStyle() As DrawingStyle
        Get
            Return m_PreferredDrawingStyle
            ' Note that what actually gets drawn may differ from what is set here
            ' for examples, see ActualDrawingStyle
        End Get
        Set(ByVal value As DrawingStyle)
            If Not SupportsDrawingStyle(value) Then _
                Throw New ArgumentOutOfRangeException("PreferredDrawingStyle")

            ' Setting any supported style clears automatic formatting and marks the curve for
            ' recalculation, even when the style is unchanged.
            FormattingIsAutomatic = False
            m_PreferredDrawingStyle = value
            Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property
    Private m_PreferredDrawingStyle As DrawingStyle
    ''' <summary>
    '''     Some subtypes of GraphCurve will only draw curves as Lines, Solid or Bars - in these cases, return the
    '''     drawing
    '''     style that a graph curve will actually use. In other cases, this will simply return PreferredDrawingStyle
    ''' </summary>
    ''' <remarks>This allows the info control to display the correct drawing style</remarks>
    Friend Overridable ReadOnly Property ActualDrawingStyle() As DrawingStyle
        Get
            ' When the preferred style is unsupported, the fallback order is Points, Line,
            ' Bars, Solid. This is the reverse of the order used when automatic formatting is
            ' resolved.
            If Not SupportsDrawingStyle(m_PreferredDrawingStyle) Then
                If SupportsDrawingStyle(DrawingStyle.Points) Then
                    Return DrawingStyle.Points
                ElseIf SupportsDrawingStyle(DrawingStyle.Line) Then
                    Return DrawingStyle.Line
                ElseIf SupportsDrawingStyle(DrawingStyle.Bars) Then
                    Return DrawingStyle.Bars
                ElseIf SupportsDrawingStyle(DrawingStyle.Solid) Then
                    Return DrawingStyle.Solid
                End If
            Else
                Return m_PreferredDrawingStyle
            End If
        End Get
    End Property

    Friend Sub ResolveAutomaticFormatting()
        ResolveAutomaticFormatting_InternalImplementation()
        ' The flag is set directly rather than through the property. This adds no dirt and
        ' keeps the fields written by the implementation.
        m_FormattingIsAutomatic = True
    End Sub

    ''' <summary>
    ''' Applies the automatic color and styles by writing the fields directly, so
    ''' FormattingIsAutomatic is not cleared along the way. The first supported style is chosen
    ''' in the order Solid, Bars, Line, Points. A curve that supports none of them throws.
    ''' </summary>
    Friend Overridable Sub ResolveAutomaticFormatting_InternalImplementation()
        m_Color = m_AutomaticColor
        If SupportsDrawingStyle(DrawingStyle.Solid) Then
            m_PreferredDrawingStyle = DrawingStyle.Solid
        ElseIf SupportsDrawingStyle(DrawingStyle.Bars) Then
            m_PreferredDrawingStyle = DrawingStyle.Bars
        ElseIf SupportsDrawingStyle(DrawingStyle.Line) Then
            m_PreferredDrawingStyle = DrawingStyle.Line
        ElseIf SupportsDrawingStyle(DrawingStyle.Points) Then
            m_PreferredDrawingStyle = DrawingStyle.Points
        Else
            Throw New InvalidOperationException()
        End If

        ' The point symbol depends only on the automatic formatting index. Example: index 2
        ' gives CirclePlus, and any index of 15 or more gives X, the same as index 1.
        Select Case m_AutomaticFormattingIndex
            Case 0
                m_PointStyle = PointStyle.Plus
            Case 1
                m_PointStyle = PointStyle.X
            Case 2
                m_PointStyle = PointStyle.CirclePlus
            Case 3
                m_PointStyle = PointStyle.SquareX
            Case 4
                m_PointStyle = PointStyle.DiamondPlus
            Case 5
                m_PointStyle = PointStyle.TriangleDown
            Case 6
                m_PointStyle = PointStyle.TriangleUp
            Case 7
                m_PointStyle = PointStyle.CircleFilled
            Case 8
                m_PointStyle = PointStyle.SquareFilled
            Case 9
                m_PointStyle = PointStyle.Diamond
            Case 10
                m_PointStyle = PointStyle.Circle
            Case 11
                m_PointStyle = PointStyle.DiamondFilled
            Case 12
                m_PointStyle = PointStyle.SquareFilled
            Case 13
                m_PointStyle = PointStyle.Square
            Case 14
                m_PointStyle = PointStyle.TriangleUpFilled
            Case Else
                m_PointStyle = PointStyle.X
        End Select

        m_LineWidth = LineWidth.Medium
        m_LineStyle = LineStyle.Solid
        m_FillStyle = FillStyle.GradientColor
        m_HatchStyle = HatchStyle.BackwardDiagonal
    End Sub

    ''' <summary>
    '''     The shape used to represent an individual data point.
    ''' </summary>
    Public Property PointStyle() As PointStyle
        Get
            Return m_PointStyle
        End Get
        Set(ByVal value As PointStyle)
            ' Enum.IsDefined rejects any value that is not a named member, including combined
            ' or cast integers.
            If Not [Enum].IsDefined(GetType(PointStyle), value) Then _
                Throw New ArgumentOutOfRangeException("PointStyle")

            ' Setting the current value has no effect and keeps automatic formatting on.
            If value <> m_PointStyle Then
                m_PointStyle = value
                FormattingIsAutomatic = False
                Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_PointStyle As PointStyle
    ''' <summary>
    '''     The width with which to draw the curve.
    ''' </summary>
    Public Property LineWidth() As LineWidth
        Get
            Return m_LineWidth
        End Get
        Set(ByVal value As LineWidth)
            If Not [Enum].IsDefined(GetType(LineWidth), value) Then _
                Throw New ArgumentOutOfRangeException("LineWidth")
            If value <> m_LineWidth Then
                m_LineWidth = value
                FormattingIsAutomatic = False
                Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_LineWidth As LineWidth
    ''' <summary>
    '''     The style used to render curves using lines.
    ''' </summary>
    Public Property LineStyle() As LineStyle
        Get
            Return m_LineStyle
        End Get
        Set(ByVal value As LineStyle)
            If Not [Enum].IsDefined(GetType(LineStyle), value) Then _
                Throw New ArgumentOutOfRangeException("LineStyle")

            If value <> m_LineStyle Then
                m_LineStyle = value
                FormattingIsAutomatic = False
                Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_LineStyle As LineStyle
    ''' <summary>
    '''     The style used to render filled curves.
    ''' </summary>
    Public Property FillStyle() As FillStyle
        Get
            Return m_FillStyle
        End Get
        Set(ByVal value As FillStyle)
            If Not [Enum].IsDefined(GetType(FillStyle), value) Then _
                Throw New ArgumentOutOfRangeException("FillStyle")

            If value <> m_FillStyle Then
                m_FillStyle = value
                FormattingIsAutomatic = False
                Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_FillStyle As FillStyle
    Public Property HatchStyle_Int() As Integer
        ' This is used by COMStyleCurveWrapper, which needs to expose the 
        ' HatchStyle as an integer.

        Get
            Return CInt(HatchStyle)
        End Get
        Set(ByVal value As Integer)
            ' Goes through the HatchStyle setter, so an integer outside the HatchStyle
            ' enumeration throws ArgumentOutOfRangeException.
            HatchStyle = CType(value, HatchStyle)
        End Set
    End Property
    ''' <summary>
    '''     The pattern used to render filled curves with hatching.
    ''' </summary>
    ''' <remarks>
    '''     The hatch style is only implemented for curves that have it as an option.
    '''     For example, <seealso cref="PDFCurve" /> and the other PDF and CDF curves all offer
    '''     <seealso cref="HatchStyle" /> as an option, because the hatchstyle affects how
    '''     the curve is rendered for all drawing methods they implement. However,
    '''     <seealso cref="CumulativeStatisticsCurve" /> inherits from <seealso cref="HistogramCurve" />
    '''     in which the hatch style is considered always to be solid, and therefore it does not
    '''     expose <seealso cref="HatchStyle" /> as an HTML parameter.
    ''' </remarks>
    Friend Property HatchStyle() As HatchStyle
        Get
            Return m_HatchStyle
        End Get
        Set(ByVal value As HatchStyle)
            If Not [Enum].IsDefined(GetType(HatchStyle), value) Then _
                Throw New ArgumentOutOfRangeException("HatchStyle")

            If value <> m_HatchStyle Then
                m_HatchStyle = value
                FormattingIsAutomatic = False
                ' The automatic flag is cleared even when the fill is not hatched, but a
                ' redraw is only requested when the hatch pattern is actually in use.
                If m_FillStyle = FillStyle.Hatched Then _
                    Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_HatchStyle As HatchStyle
#End Region

#Region " Info Panel Properties "

    ''' <summary>
    '''     On overlay graphs, this defines the label for this series in the info panel
    ''' </summary>
    Public Property InfoPanelXLabel() As String
        Get
            Return m_InfoPanelXLabel
        End Get
        Set(ByVal value As String)
            If m_InfoPanelXLabel <> value Then
                m_InfoPanelXLabel = value
                Graph.AddDirt(DirtyState.None, InfoPanelDirtyState.CurveDescriptionChange)
            End If
        End Set
    End Property
    Private m_InfoPanelXLabel As String

    ''' <summary>
    '''     For overlay graphs, this defines the label for this series in the info panel
    ''' </summary>
    Public Property InfoPanelYLabel() As String
        Get
            Return m_InfoPanelYLabel
        End Get
        Set(ByVal value As String)
            If m_InfoPanelYLabel <> value Then
                m_InfoPanelYLabel = value
                Graph.AddDirt(DirtyState.None, InfoPanelDirtyState.CurveDescriptionChange)
            End If
        End Set
    End Property
    Private m_InfoPanelYLabel As String
    ''' <summary>
    '''     The description header color in the info panel in Overlay graphs
    ''' </summary>
    Public Property InfoPanelXHeaderColor() As Color
        Get
            Return m_InfoPanelXHeaderColor
        End Get
        Set(ByVal value As Color)
            If Not (value = m_InfoPanelXHeaderColor) Then
                m_InfoPanelXHeaderColor = value
                m_Graph.AddDirt(DirtyState.None, InfoPanelDirtyState.CurveColorChange)
            End If
        End Set
    End Property
    Private m_InfoPanelXHeaderColor As Color
    ''' <summary>
    '''     The description header color in the info panel in Overlay graphs
    ''' </summary>
    Public Property InfoPanelYHeaderColor() As Color
        Get
            Return m_InfoPanelYHeaderColor
        End Get
        Set(ByVal value As Color)
            If Not (value = m_InfoPanelYHeaderColor) Then
                m_InfoPanelYHeaderColor = value
                m_Graph.AddDirt(DirtyState.None, InfoPanelDirtyState.CurveColorChange)
            End If
        End Set
    End Property
    Private m_InfoPanelYHeaderColor As Color
    ''' <summary>
    '''     True to suppress xdata values for this series in the info panel for overlay graphs
    ''' </summary>
    Public Property InfoPanelXDataSuppressed() As Boolean
        Get
            Return m_InfoPanelXDataSuppressed
        End Get
        Set(ByVal value As Boolean)
            If value <> m_InfoPanelXDataSuppressed Then
                m_InfoPanelXDataSuppressed = value
                Graph.AddDirt(DirtyState.None, InfoPanelDirtyState.CurveCollectionChange)
            End If
        End Set
    End Property
    Private m_InfoPanelXDataSuppressed As Boolean
    ''' <summary>
    '''     True to suppress ydata values for this series in the info panel for overlaygraphs
    ''' </summary>
    Public Property InfoPanelYDataSuppressed() As Boolean
        Get
            Return m_InfoPanelYDataSuppressed
        End Get
        Set(ByVal value As Boolean)
            If value <> m_InfoPanelYDataSuppressed Then
                m_InfoPanelYDataSuppressed = value
                Graph.AddDirt(DirtyState.None, InfoPanelDirtyState.CurveCollectionChange)
            End If
        End Set
    End Property
    Private m_InfoPanelYDataSuppressed As Boolean
#End Region

#Region " Effective Color/Alpha "

    ''' <summary>
    '''     Get the final color used to draw the curve
    ''' </summary>
    ''' <remarks>
    '''     When the curve is drawn, it is drawn using EffectiveColor, which is derived from Color
    '''     by combining with PlotArea.Color and/or adjusting the Alpha component using
    '''     PlotArea.Alpha. The logic of deriving Effective color is that curve colors represent a
    '''     value to the user and should not be changed, as changing the alpha value for example, will
    '''     result in curves representing the same value being drawn with different colors depending
    '''     on where they are on screen. There are hooks in the info panel controls which query
    '''     PlotArea.Color and PlotArea.Alpha to detect changes and update curve colors in the
    '''     info panels
    ''' </remarks>
    Public ReadOnly Property EffectiveColor() As Color
        Get
            Return m_EffectiveColor
        End Get
    End Property
    Private m_EffectiveColor As Color

    ''' <summary>
    '''     Alternate color which contrasts with the effective color in luminence - black or white
    '''     according to which contrasts most strongly
    ''' </summary>
    Public ReadOnly Property ContrastColor() As Color
        Get
            Return m_ConstrastColor
        End Get
    End Property
    Private m_ConstrastColor As Color

    ''' <summary>
    '''     Combines the curve Color and the white/black contrast color simply by taking 50% of each (eliminating alpha
    '''     blends)
    ''' </summary>
    Public ReadOnly Property OverlayColor() As Color
        Get
            Return m_OverlayColor
        End Get
    End Property
    Private m_OverlayColor As Color

#End Region

#Region " Calculation "

    Friend Overridable Sub ResetCalculationState()
        ' Clears the drawings only. Custom markers and statistics survive a recalculation.
        m_Drawings.Clear()
    End Sub
    ''' <summary>
    '''     Set content of a custom marker for this curve. Custom markers contents are usually simple static
    '''     text; for example,  text may mark something, such as the mean of the curve's data. However,
    '''     the text may be dynamically bound to anchors by using embedded quasi-tags denoting the anchor - these look
    '''     like {x} or {y} and are replaced by the appropriate anchor data. You may also specify
    '''     a precision for the anchor data by using a display string in the embedded quasi-tag (see example below).
    '''     If you specify anchors at compile time, you will need to do a render and layout to see them.
    ''' </summary>
    ''' <param name="p_InternalMarkerName">Name of the custom marker to use</param>
    ''' <param name="p_MarkerText">The text or text components used to generate this marker</param>
    ''' <param name="p_XAnchorValue">an x-axis anchor value that can be filled into the label, in real x-axis data units</param>
    ''' <param name="p_YAnchorValue">A y-axis anchor value that can be filled into the label, in real y-data units</param>
    ''' <remarks>
    '''     For example, a Custom marker may show the area under the curve. It may be given a string
    '''     such as  "The area is {y}", which will display as "The area is 0.534", for example, but may
    '''     be anchored by specifying the Y anchor value. The text will then move when the curve is moved,
    '''     ensuring for example, that the area remains displayed under the curve. If you want to display the area
    '''     with higher or lower precision, you can specify a format string delimited by two colons - for the example
    '''     above, "The area is {y::0.00000}", which causes it to be displayed with 5 digit precision.
    ''' </remarks>
    Public Sub CustomMarkerSetData(ByVal p_InternalMarkerName As String,
                                   ByVal p_MarkerText As String, Optional ByVal p_XAnchorValue As Double = Double.NaN, _
                                   Optional ByVal p_YAnchorValue As Double = Double.NaN)

        If Graph.Markers.ItemByName(p_InternalMarkerName) Is Nothing Then _
            Throw New ArgumentException("InternalMarkerName")

        p_MarkerText = Trim(p_MarkerText)
        ' An anchor equal to 1.01E+300 is treated the same as an omitted anchor, which is NaN.
        If p_XAnchorValue = 1.01E+300 Then p_XAnchorValue = Double.NaN
        If p_YAnchorValue = 1.01E+300 Then p_YAnchorValue = Double.NaN
        ' Any existing entry for this marker is removed first, because adding a key that is
        ' already present to a Collection throws.
        CustomMarkerClearData(p_InternalMarkerName)
        ' Text that is empty after trimming leaves the marker without data, so passing "" acts
        ' as a clear.
        If p_MarkerText <> "" Then
            Dim t As New CustomMarkerCurveData(p_InternalMarkerName, p_MarkerText, p_XAnchorValue, p_YAnchorValue)
            m_CustomMarkerDataCollection.Add(t, p_InternalMarkerName)
        End If

    End Sub
    ''' <summary>
    '''     Clears all custom marker data, or the data for a particular marker.
    ''' </summary>
    ''' <param name="p_InternalMarkerName">Optional marker name. If omitted, all user markers will be cleared</param>
    Public Sub CustomMarkerClearData(Optional ByVal p_InternalMarkerName As String = "")
        If p_InternalMarkerName = "" Then
            m_CustomMarkerDataCollection = New Collection()
        Else
            Dim t As CustomMarkerCurveData = CustomMarkerGetData(p_InternalMarkerName)
            ' Remove also throws for a missing key, so it is only called after the lookup
            ' finds an entry.
            If Not t Is Nothing Then
                m_CustomMarkerDataCollection.Remove(p_InternalMarkerName)
            End If
        End If
        Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End Sub


    ''' <summary>
    '''     Gets format text for a custom marker.
    ''' </summary>
    ''' <param name="p_InternalMarkerName">internal name for this marker reference</param>
    ''' <returns>the text or text components to be formatted for the marker</returns>
    Friend Function CustomMarkerGetData(ByVal p_InternalMarkerName As String) As CustomMarkerCurveData

        Dim cms As CustomMarkerCurveData
        ' The Collection indexer throws when a key is missing; the error is caught here and
        ' turned into a Nothing result.
        On Error Resume Next
        cms = CType(m_CustomMarkerDataCollection(p_InternalMarkerName), CustomMarkerCurveData)
        If Err.Number <> 0 Then cms = Nothing
        On Error GoTo 0
        Return cms
    End Function


    ''' <summary>
    ''' Visual Basic Collection keys are compared case-insensitively, so marker names differing
    ''' only in case share one entry.
    ''' </summary>
    Private m_CustomMarkerDataCollection As New Collection

    ''' <summary>
    '''     Clears all custom statistic data, or the data for a particular custom statistic.
    ''' </summary>
    Public Sub CustomStatisticClearData(Optional ByVal p_InternalName As String = "")
        If p_InternalName = "" Then
            m_CustomStatisticCollection = New Collection()
        Else
            Dim t As CustomStatistic = CustomStatisticGetData(p_InternalName)
            If Not t Is Nothing Then
                m_CustomStatisticCollection.Remove(p_InternalName)
            End If
        End If
        Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End Sub

    ''' <summary>
    '''     Sets data for a custom statistic.
    ''' </summary>
    ''' <param name="p_InternalName">internal name for this setat</param>
    ''' <param name="p_Label">label for this stat</param>
    ''' <param name="p_Value">the value for this stat</param>
    ''' <param name="p_FormattingStyle">formatting style for this stat</param>
    Public Sub CustomStatisticSetData(ByVal p_InternalName As String, ByVal p_Label As String, ByVal p_Value As Double, _
                                      ByVal p_FormattingStyle As NumberFormatUsage)
        p_Label = Trim(p_Label)
        ' Clearing first lets the Add below replace an existing statistic of the same name.
        ' Unlike marker text, an empty label still stores the statistic.
        CustomStatisticClearData(p_InternalName)

        ' Get the range of the scaled data and pass this to the statistic, so that  
        ' the number formatting will have sufficient digits in relation to the displayed range
        Dim domain As Double
        ' When there is no valid data source, -1 is passed as the range so that
        ' CustomStatistic receives no scale from this curve.
        If Me.DataSource Is Nothing OrElse Not Me.DataSource.IsValid() Then
            domain = -1
        Else
            domain = Me.DataSource.RangeScaleX
        End If

        Dim t As New CustomStatistic(p_InternalName, p_Label, p_Value, p_FormattingStyle, domain)
        m_CustomStatisticCollection.Add(t, p_InternalName)
    End Sub

    ''' <summary>
    '''     Gets data  for a custom statistic.
    ''' </summary>
    ''' <param name="p_InternalName">internal name for this stat</param>
    Friend Function CustomStatisticGetData(ByVal p_InternalName As String) As CustomStatistic

        Dim cms As CustomStatistic
        On Error Resume Next
        cms = CType(m_CustomStatisticCollection(p_InternalName), CustomStatistic)
        If Err.Number <> 0 Then cms = Nothing
        On Error GoTo 0
        Return cms
    End Function


    Private m_CustomStatisticCollection As Collection = New Collection

#End Region

#Region " Layout "

    Friend Overridable Sub ResetLayout()
        m_Drawings.ResetLayout()
    End Sub
    Friend Overridable Sub Layout(ByVal g As Graphics, ByVal p_ThumbnailMode As Boolean)

        ' Effective, contrast and overlay colors are computed only here. Brushes and pens
        ' built with useEffectiveColor = True read these fields, so Layout must run after any
        ' color change and before drawing.
        m_EffectiveColor = Graph.PlotArea.EffectiveColor(Color)
        m_ConstrastColor = Graph.ConstrastColor(Color)

        Dim c1 As Color = Color
        ' use white or black according to which yields most contrast with the curve color
        Dim c2 As Color
        ' This black-or-white choice uses a fixed 0.2 contrast threshold and is independent of
        ' m_ConstrastColor, which Graph chooses.
        If ColorUtil.ColorContrast(Color, Color.Black) > 0.2 Then
            c2 = Color.Black
        Else
            c2 = Color.White
        End If

        ' Each channel is the mean of the curve color and black or white, and the result is
        ' always opaque. Example: (200,100,0) with black gives (100,50,0); (10,20,30) with
        ' white gives (132,138,142), because CInt rounds halves to even.
        m_OverlayColor = Color.FromArgb(CInt(0.5 * c1.R + 0.5 * c2.R), _
                                        CInt(0.5 * c1.G + 0.5 * c2.G), _
                                        CInt(0.5 * c1.B + 0.5 * c2.B))

        ' The colors above are set before the drawings lay out, so the drawings can use this
        ' pass's effective colors.
        m_Drawings.Layout(g, p_ThumbnailMode)
    End Sub
    Friend Overridable Function HitTest(ByVal x As Integer, ByVal y As Integer, ByRef p_ContextItem As Object, ByRef p_AdditionalContext As Object) As HitTestType
        p_ContextItem = Nothing
        p_AdditionalContext = Nothing
        ' The base curve is never hit and always returns Nothing in both context arguments.
        ' Derived curves override this to report hits.
        Return HitTestType.None
    End Function
    Friend ReadOnly Property Drawings() As DrawingCollection
        Get
            Return Me.m_Drawings
        End Get
    End Property
    Public Function DrawingGetInfo(ByVal p_DrawingIndex As Integer) As DrawingInfo

        ' Valid indices are 0 to DrawingCount - 1. Any index when there are no drawings
        ' throws.
        If p_DrawingIndex < 0 Or p_DrawingIndex > Me.m_Drawings.Count - 1 Then _
            Throw New ArgumentOutOfRangeException("DrawingIndex")

        ' Each call returns a new DrawingInfo built from the drawing at that index.
        Return New DrawingInfo(Me.m_Drawings(p_DrawingIndex))
    End Function

    Public ReadOnly Property DrawingCount() As Integer
        Get
            Return Me.m_Drawings.Count
        End Get
    End Property
    Private m_Drawings As DrawingCollection


#End Region

#Region " Legend Image Creation "

    Friend Function GetLegendBitmap() As Bitmap
        ' The background is left transparent here, unlike in SaveLegendImage. The caller owns
        ' the returned bitmap and must dispose it.
        Dim graphicsBitmap As New Bitmap(16, 16)
        Dim g As Graphics = Graphics.FromImage(graphicsBitmap)
        Me.DrawLegendImage(g, New Rectangle(0, 0, 16, 16))
        g.Dispose()
        Return graphicsBitmap
    End Function

    Friend Sub DrawLegendImage(ByVal g As Graphics, ByVal destRect As Rectangle, Optional ByVal p_IsHighlighted As Boolean = False)
        ' The center is computed with rounding. Example: a rectangle from 0 to 16 gives x = 8.
        Dim x As Integer = CInt((destRect.X + destRect.Right) / 2.0)
        Dim y As Integer = CInt((destRect.Y + destRect.Bottom) / 2.0)
        ' The graphics state is saved before clipping and restored at the end, so the caller's
        ' clip and transform are unchanged afterward.
        Dim state As GraphicsState = g.Save

        g.SetClip(destRect)
        Select Case ActualDrawingStyle
            Case DrawingStyle.Points
                Dim b As Brush = CreateSolidBrush(True)
                Dim p As Pen = CreateSolidPen(True)
                Dim wp As New Pen(Graph.ForegroundColor)
                ' The symbol is drawn at size 4, centered in the rectangle, in effective
                ' colors with a foreground-colored outline pen.
                DrawingSupport.DrawSymbol(g, m_PointStyle, 4, New Point(x, y), b, p, wp, False)
                b.Dispose()
                p.Dispose()
                wp.Dispose()
            Case DrawingStyle.Line
                ' The line uses the curve's own width and style, with the small-image offsets
                ' applied.
                Dim p As Pen = CreateDrawingPen(True, False, True, 1)
                g.DrawLine(p, destRect.X, y, destRect.Right, y)
                p.Dispose()
            Case DrawingStyle.Solid, DrawingStyle.Bars
                Dim b As Brush
                ' The highlighting brush uses the raw Color rather than the effective color,
                ' so it does not depend on Layout.
                If p_IsHighlighted Then
                    b = CreateHighlightingBrush()
                Else
                    b = CreateFillBrush(destRect, True)
                End If
                Dim p As New Pen(Graph.ForegroundColor)
                g.FillRectangle(b, destRect)
                ' The border is drawn one pixel smaller than the rectangle, because
                ' DrawRectangle's outline extends one pixel past Width and Height and would
                ' otherwise fall outside the clip.
                g.DrawRectangle(p, destRect.X, destRect.Y, destRect.Width - 1, destRect.Height - 1)
                b.Dispose()
                p.Dispose()
            Case Else
                Throw New EnumerationException(ActualDrawingStyle)
        End Select
        g.Restore(state)
    End Sub

    Public Sub SaveLegendImage(ByVal p_DestFileName As String, Optional ByVal p_ImageWidth As Integer = -1, Optional ByVal p_ImageHeight As Integer = -1)
        Dim backBrush As Brush = New SolidBrush(Graph.BackgroundColor)
        ' Non-positive sizes fall back to 16 pixels scaled for the display. Example: a scale
        ' factor of 1.5 gives 24.
        If p_ImageWidth <= 0 Then p_ImageWidth = CInt(16 * m_Graph.DPIScaleFactor)
        If p_ImageHeight <= 0 Then p_ImageHeight = CInt(16 * m_Graph.DPIScaleFactor)

        Dim g As Graphics
        Dim graphicsBitmap As New Bitmap(p_ImageWidth, p_ImageHeight)
        Dim fullBounds As New Rectangle(0, 0, p_ImageWidth, p_ImageHeight)
        g = Graphics.FromImage(graphicsBitmap)
        ' The background is filled first so the legend is not drawn over a transparent bitmap.
        g.FillRectangle(backBrush, fullBounds)
        Me.DrawLegendImage(g, fullBounds)
        g.Dispose()

        ' The image is always written in BMP format, whatever extension the file name has.
        graphicsBitmap.Save(p_DestFileName, ImageFormat.Bmp)
        graphicsBitmap.Dispose()
        backBrush.Dispose()
    End Sub

#End Region

#Region " Helper Methods "

    Friend Function CreateFillBrush(ByVal destRect As Rectangle, ByVal useEffectiveColor As Boolean) As Brush
        Select Case m_FillStyle
            Case FillStyle.SolidColor
                Return CreateSolidBrush(useEffectiveColor)
            Case FillStyle.GradientColor
                Return CreateGradientBrush(destRect, useEffectiveColor)
            Case FillStyle.Hatched
                Return CreateHatchedBrush(useEffectiveColor)
            Case Else
                Throw New EnumerationException(m_FillStyle)
        End Select
    End Function
    Friend Function CreateSolidBrush(ByVal useEffectiveColor As Boolean) As SolidBrush
        Dim DrawingColor As Color
        If useEffectiveColor Then
            DrawingColor = m_EffectiveColor
        Else
            DrawingColor = m_Color
        End If

        Return New SolidBrush(DrawingColor)
    End Function
    Friend Function CreateHighlightingBrush() As Brush
        'DrawingColor applies only to the background color for the highlighting brush
        Return New HatchBrush(HatchStyle.Percent75, Me.Color, Color.Black)
    End Function
    Friend Function CreateHatchedBrush(ByVal useEffectiveColor As Boolean) As HatchBrush
        Dim backgroundColor, foregroundColor As Color
        If useEffectiveColor Then
            backgroundColor = Me.Graph.PlotArea.Color
            foregroundColor = Me.m_EffectiveColor
        Else
            ' The plot area color is given the curve color's alpha, so the hatch background is
            ' as transparent as the curve. Example: curve alpha 128 gives background alpha
            ' 128.
            backgroundColor = Color.FromArgb(CInt(Me.m_Color.A), Me.Graph.PlotArea.Color)
            foregroundColor = Me.m_Color
        End If

        Return New HatchBrush(m_HatchStyle, foregroundColor, backgroundColor)
    End Function
    Friend Function CreateGradientBrush(ByVal destRect As Rectangle, ByVal useEffectiveColor As Boolean) As LinearGradientBrush
        Dim DrawingColor As Color
        If useEffectiveColor Then
            DrawingColor = m_EffectiveColor
        Else
            DrawingColor = m_Color
        End If

        ' destRect is a copy, so the caller's rectangle is not enlarged. Example: (0,0,16,16)
        ' becomes (-1,-1,18,18).
        destRect.Inflate(1, 1)

        Dim RAngle As Integer = 2
        Return DrawingSupport.CreateGradientBrush(destRect, RAngle, DrawingColor,
                                                      Me.Graph.ForegroundColor)
    End Function
    Friend Function CreateSolidPen(ByVal useEffectiveColor As Boolean) As Pen
        Dim DrawingColor As Color
        If useEffectiveColor Then
            DrawingColor = Me.m_EffectiveColor
        Else
            DrawingColor = Me.m_Color
        End If

        Return New Pen(DrawingColor, 1)
    End Function
    Friend Overridable Function CreateDrawingPen(ByVal p_UseEffectiveColor As Boolean, Optional ByVal p_ThinPen As Boolean = False,
                                                 Optional ByVal p_ApplyOffsetsForSmallImages As Boolean = False, Optional ByVal p_FormattingIndex As Integer = 1) As Pen
        Dim DrawingColor As Color
        If p_UseEffectiveColor Then
            DrawingColor = Me.m_EffectiveColor
        Else
            DrawingColor = Me.m_Color
        End If

        Dim DrawingWidth As LineWidth
        ' A thin pen overrides the curve's LineWidth but keeps its LineStyle.
        If p_ThinPen Then
            DrawingWidth = LineWidth.Thin
        Else
            DrawingWidth = Me.m_LineWidth
        End If

        Return DrawingSupport.CreateLineStylePen(DrawingColor, m_LineStyle, DrawingWidth, p_ApplyOffsetsForSmallImages)
    End Function

#End Region
End Class
