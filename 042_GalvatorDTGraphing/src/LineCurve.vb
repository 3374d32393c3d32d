''' <summary>
''' Represents a graph curve drawn as a line from a LineDataSource; line is the only drawing style
''' it accepts. Precalculate reports the X range from the source's bounds. Calculate adds one
''' LineDrawing and reports the Y range from the drawings' bounds. Replacing the source through
''' ChangeDataSource flags the graph for recalculation.
''' </summary>
Public Class LineCurve
    Inherits GraphCurve

    Private m_DataSource As LineDataSource

    Friend Sub New(ByVal p_CurveCollection As CurveCollection, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_DataSource As LineDataSource, ByVal p_Classification As CurveClassification, ByVal gr As GraphReader)
        MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, p_Classification, gr)
        m_DataSource = p_DataSource
    End Sub

    Public Overrides ReadOnly Property CurveType As CurveType
        Get
            Return Graphing.CurveType.LineCurve
        End Get
    End Property

    Public Overrides ReadOnly Property DataSource As DataSource
        Get
            Return m_DataSource
        End Get
    End Property

    ''' <summary>
    ''' Accepts Nothing or a LineDataSource. Gaining or losing a source counts as a curve collection
    ''' change for the info panel, while swapping one source for another counts only as an interior
    ''' data change.
    ''' </summary>
    Public Overrides Sub ChangeDataSource(p_DataSource As DataSource, Optional p_NewDescription As String = Nothing)
        If p_DataSource IsNot Nothing AndAlso Not TypeOf p_DataSource Is LineDataSource Then
            Throw New ArgumentException("DataSource")
        End If
        Dim l_InfoPanelDirtyState As InfoPanelDirtyState
        If (p_DataSource Is Nothing) <> (m_DataSource Is Nothing) Then
            l_InfoPanelDirtyState = InfoPanelDirtyState.CurveCollectionChange
        Else
            l_InfoPanelDirtyState = InfoPanelDirtyState.InteriorDataChange
        End If
        m_DataSource = DirectCast(p_DataSource, LineDataSource)
        If p_NewDescription IsNot Nothing Then Me.Description = p_NewDescription
        Me.Graph.AddDirt(DirtyState.Calculation, l_InfoPanelDirtyState)
    End Sub

    Public Overrides Function SupportsDrawingStyle(ByVal whichStyle As DrawingStyle) As Boolean
        Return whichStyle = DrawingStyle.Line
    End Function

    Friend Overrides Function Precalculate(ByVal p_LogScale As Boolean) As AxisRequest
        If m_DataSource Is Nothing OrElse m_DataSource.IsValid = False Then Return Nothing
        If p_LogScale Then
            ' On a log scale the lower bound is the smallest positive X, since zero and negative
            ' values have no logarithm.
            Return New AxisRequest(m_DataSource.XSmallestPositiveValue, m_DataSource.XMaximum, False, False)
        Else
            Return New AxisRequest(m_DataSource.XMinimum, m_DataSource.XMaximum, False, False)
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing for a missing or invalid source before anything is drawn.
    ''' </summary>
    Friend Overrides Function Calculate(ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, ByVal p_DomainLogScale As Boolean, ByVal p_RangeLogScale As Boolean) As AxisRequest
        If m_DataSource Is Nothing OrElse m_DataSource.IsValid = False Then Return Nothing
        Drawings.Add(New LineDrawing(m_DataSource))
        ' The Y range comes from the bounds of all drawings after the line is added, with Bottom
        ' as minimum and Top as maximum. On a log range the minimum is the source's smallest
        ' positive Y instead.
        Dim l_DataBounds As RectangleD = Drawings.DataBounds
        If p_RangeLogScale Then
            Return New AxisRequest(m_DataSource.YSmallestPositiveValue, l_DataBounds.Top, False, False)
        Else
            Return New AxisRequest(l_DataBounds.Bottom, l_DataBounds.Top, False, False)
        End If
    End Function

    ''' <summary>
    ''' Sorts a line curve after any SummaryTrendCurve; every other comparison goes to the base
    ''' class.
    ''' </summary>
    Friend Overrides Function CompareTo(ByVal obj As Object) As Integer
        If TypeOf obj Is SummaryTrendCurve Then Return 1
        Return MyBase.CompareTo(obj)
    End Function

End Class
