' Manages a graph curve whose points come from a DistributionDataSource, on top of the shared
' DistributedCurve behaviour. One data source field drives most members: which display formats are
' allowed, which format is preferred, how automatic formatting picks a drawing style, and where
' discrete points are placed. ChangeDataSource swaps that source and marks the graph dirty.
' ChangeCurveType either reuses that path or hands the curve over to a SimResultCurve, which takes
' this curve's slot in the collection. Disposal releases the base class resources first and then
' the data source.
Imports System

Imports Galvator.DT.Core

'*******************************************************************************
'
'                               CLASS DistributionCurve
'
'*******************************************************************************
<Serializable()> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class DistributionCurve
    Inherits DistributedCurve

    ''' <summary>
    ''' Source of the distribution data; it may be Nothing, and the display format members treat
    ''' Nothing the same as an invalid source.
    ''' </summary>
    Private m_DataSource As DistributionDataSource

    Friend Sub New(p_CurveCollection As CurveCollection, p_AutomaticFormattingIndex As Byte, _
                                    p_DataSource As DistributionDataSource, p_Classification As CurveClassification, _
                                    gr As GraphReader)
        MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, p_Classification, gr)

        m_DataSource = p_DataSource
    End Sub

    ''' <summary>
    ''' Builds from an existing curve through the base class only, so m_DataSource stays Nothing
    ''' until ChangeDataSource assigns one.
    ''' </summary>
    Friend Sub New(p_SourceCurve As GraphCurve)
        MyBase.New(p_SourceCurve)
    End Sub

    Friend Overrides Sub DisposeUnmanagedResources()
        MyBase.DisposeUnmanagedResources()
        ' The base class resources are released first, then the data source held by this curve is
        ' disposed.
        If m_DataSource IsNot Nothing Then m_DataSource.Dispose()
    End Sub

#Region "Curve Type Support"
    Public Overrides ReadOnly Property CurveType() As CurveType
        Get
            Return CurveType.DistributionCurve
        End Get
    End Property

    Public Overrides ReadOnly Property DistributedDataSource() As DistributedDataSource
        Get
            Return m_DataSource
        End Get
    End Property

    Public Overrides Sub ChangeDataSource(p_DataSource As DataSource, Optional p_NewDescription As String = Nothing)
        ' Nothing is accepted and clears the source; any type other than DistributionDataSource is
        ' rejected before any state changes.
        If p_DataSource IsNot Nothing AndAlso TypeOf p_DataSource Is DistributionDataSource = False Then
            Throw New ArgumentException(Graph.GetString("ExceptionMessage_InvalidDataSource"))
        End If

        Dim infoPanelBasicsDirt As InfoPanelDirtyState

        ' Going from no source to a source, or back, gives CurveCollectionChange; swapping one
        ' source for another, or Nothing for Nothing, gives only InteriorDataChange.
        If (p_DataSource Is Nothing) <> (m_DataSource Is Nothing) Then
            infoPanelBasicsDirt = InfoPanelDirtyState.CurveCollectionChange
        Else
            infoPanelBasicsDirt = InfoPanelDirtyState.InteriorDataChange
        End If

        m_DataSource = CType(p_DataSource, DistributionDataSource)

        If p_NewDescription IsNot Nothing Then
            Me.Description = p_NewDescription
        End If

        ' Flags the graph for recalculation together with the info panel state chosen above.
        Graph.AddDirt(DirtyState.Calculation, infoPanelBasicsDirt)
    End Sub

    'The only curve types that Distribution curves can be changed to are 
    'as follows.  Currently, we do not support changing distribution
    'curves to other kinds of curves
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function ChangeCurveType(p_NewCurveType As CurveType, Optional p_DataSource As DataSource = Nothing, Optional p_NewDescription As String = Nothing) As GraphCurve
        ' Asking for the current type is handled as a plain data source change and returns this
        ' same object.
        If p_NewCurveType = Me.CurveType Then
            ChangeDataSource(p_DataSource, p_NewDescription)
            Return Me
        End If

        ' Apart from that case, conversion to SimResultCurve is the only change allowed.
        If p_NewCurveType <> CurveType.SimResultCurve Then
            Throw New InvalidOperationException("Unable to change curve type as specified.")
        End If

        Dim x As New SimResultCurve(Me)

        ' The new curve takes this curve's index in the collection, so callers must use the
        ' returned object from now on.
        x.Curves.ReplaceAt(Me.Index, x)

        ' The data source and description are applied to the replacement curve, not to this one.
        x.ChangeDataSource(p_DataSource, p_NewDescription)

        Return x
    End Function
#End Region

#Region "Distribution Display Format Support"
    Protected Friend Overrides Function SupportsDistributionDisplayFormat(distDisplayFormat As DistributionDisplayFormat) As Boolean
        ' Before a valid source exists every format is reported as supported, so no choice is
        ' rejected while data is missing.
        If m_DataSource Is Nothing OrElse m_DataSource.IsValid = False Then Return True

        Select Case distDisplayFormat
            Case DistributionDisplayFormat.Automatic : Return True

            Case DistributionDisplayFormat.CumulativeAscending : Return True
            Case DistributionDisplayFormat.CumulativeDescending : Return True

            ' Discrete probability needs a discrete source that is not a mix of discrete and
            ' continuous parts.
            Case DistributionDisplayFormat.DiscreteProbability
                Return m_DataSource.IsDiscrete And (Not m_DataSource.IsMixedDiscreteContinuous)

            ' Density and relative frequency both need a source that can be drawn continuously.
            Case DistributionDisplayFormat.ProbabilityDensity
                Return m_DataSource.CanBeGraphedContinuously

            Case DistributionDisplayFormat.RelativeFrequency
                Return m_DataSource.CanBeGraphedContinuously

            Case Else
                Return False
        End Select
    End Function

    Protected Friend Overrides ReadOnly Property DesiredDistributionDisplayFormat() As DistributionDisplayFormat
        Get
            ' Without valid data the curve asks for probability density; otherwise the source's
            ' preferred format wins.
            If m_DataSource Is Nothing OrElse m_DataSource.IsValid = False Then
                Return DistributionDisplayFormat.ProbabilityDensity
            Else
                Return m_DataSource.PreferredDistributionFormat
            End If
        End Get
    End Property

    Friend Overrides Sub ResolveAutomaticFormatting_InternalImplementation()
        MyBase.ResolveAutomaticFormatting_InternalImplementation()

        ' For density and relative frequency only the first curve (Index 0) gets a filled style,
        ' and later curves are drawn as lines.
        Select Case DistributionDisplayFormat
            Case DistributionDisplayFormat.ProbabilityDensity
                If Index = 0 Then
                    PreferredDrawingStyle = DrawingStyle.Solid
                Else
                    PreferredDrawingStyle = DrawingStyle.Line
                End If

            Case DistributionDisplayFormat.DiscreteProbability
                PreferredDrawingStyle = DrawingStyle.Bars

            Case DistributionDisplayFormat.CumulativeAscending
                PreferredDrawingStyle = DrawingStyle.Line

            Case DistributionDisplayFormat.CumulativeDescending
                PreferredDrawingStyle = DrawingStyle.Line

            Case DistributionDisplayFormat.RelativeFrequency
                If Index = 0 Then
                    PreferredDrawingStyle = DrawingStyle.Bars
                Else
                    PreferredDrawingStyle = DrawingStyle.Line
                End If


            Case Else
                ' Any format not handled above, Automatic included, raises an exception that names
                ' the format.
                Throw New ArgumentOutOfRangeException(DistributionDisplayFormat.ToString)
        End Select

        ' Filled styles on curves after the first get alpha 195 of 255 with the same RGB, about
        ' 76% opaque, so what lies beneath still shows through.
        If Index > 0 And (PreferredDrawingStyle = DrawingStyle.Bars Or PreferredDrawingStyle = DrawingStyle.Solid) Then
            Color = Color.FromArgb(195, Color)
        End If
    End Sub
#End Region
#Region "Graphing Support"
    ''' <summary>
    ''' Places one point on each whole number of the visible part of the source range, moved by the
    ''' fractional part of ShiftFactor, and can add one point just outside each end of the domain.
    ''' </summary>
    Friend Overrides Function GetDiscreteGraphingPoints(domainMin As Double, domainMax As Double, domainLogScale As Boolean, addBoundaryPoints As Boolean) As Double()
        Dim pts() As Double = {}
        Dim i As Integer = 0

        ' Sources without integer spacing use the base class spacing instead.
        If m_DataSource.HasIntegerSpacedDomain = False Then
            Return MyBase.GetDiscreteGraphingPoints(domainMin, domainMax, domainLogScale, addBoundaryPoints)
        End If

        ' The range is widened outward to whole numbers: domain 2.3 to 7.6 over a source of 0 to
        ' 10 gives 2 to 8.
        Dim minPointValue = Math.Floor(Math.Max(domainMin, m_DataSource.Minimum.Value))
        Dim maxPointValue = Math.Ceiling(Math.Min(domainMax, m_DataSource.Maximum.Value))

        ' When the domain and the source range do not overlap, the result is an empty array.
        If minPointValue > maxPointValue Then Return pts

        ' Fix truncates toward zero, so a ShiftFactor of 3.25 gives 0.25 and one of -1.75 gives
        ' -0.75.
        Dim shift As Double = m_DataSource.ShiftFactor - Fix(m_DataSource.ShiftFactor)
        Dim possibleDiffCount As Double = Math.Ceiling(maxPointValue - minPointValue + 1)

        If possibleDiffCount > 2000 Then
            Return MyBase.GetDiscreteGraphingPoints(domainMin, domainMax, domainLogScale, addBoundaryPoints)
        End If

        ' Ranges of more than 2000 points have already gone to the base class, so CInt cannot
        ' overflow here.
        Dim pointCount As Integer = CInt(possibleDiffCount)

        ' The two extra slots hold the boundary points at the start and end.
        If addBoundaryPoints Then
            ReDim pts(pointCount + 2 - 1)
        Else
            ReDim pts(pointCount - 1)
        End If

        If addBoundaryPoints Then
            ' On a log axis the lower boundary is a tenth of domainMin; on a linear axis it is
            ' half a unit below.
            If domainLogScale Then
                pts(i) = domainMin / 10
            Else
                pts(i) = domainMin - 0.5
            End If
            i += 1
        End If
        Dim valueDiff As Double

        ' Both bounds are whole numbers, so the step is 1 whenever there is more than one point:
        ' for 2 to 8, pointCount is 7 and valueDiff is 6 / 6 = 1. A single point uses step 0.
        If pointCount > 1 Then
            valueDiff = (maxPointValue - minPointValue) / (pointCount - 1)
        Else
            valueDiff = 0
        End If
        ' With shift 0.25 the example gives 2.25, 3.25 … 8.25; with boundary points the array
        ' becomes 1.8, those seven values, then 8.1.
        For j = 0 To pointCount - 1
            pts(i) = minPointValue + valueDiff * j + shift
            i += 1
        Next
        If addBoundaryPoints Then
            ' The upper boundary is half a unit above domainMax, on log axes as well.
            pts(i) = domainMax + 0.5
            i += 1
        End If
        Return pts
    End Function
#End Region
End Class
