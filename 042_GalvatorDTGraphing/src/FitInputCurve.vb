''' <summary>
''' Represents a fitting-input curve built on a FitInputDataSource and answers the
''' distribution-display questions its base class asks. ChangeDataSource swaps the source and marks
''' the graph for recalculation. SupportsDistributionDisplayFormat and
''' DesiredDistributionDisplayFormat pick formats from the source's data type, its discreteness and
''' whether the X axis is logarithmic. ResolveAutomaticFormatting_InternalImplementation then maps
''' the resolved format to a preferred drawing style. While the source is Nothing or invalid, any
''' format is accepted and probability density is preferred.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class FitInputCurve
    Inherits DistributedCurve

    ''' <summary>
    ''' The curve is always registered as an Input curve, and the given source is stored as is, so
    ''' it may start out as Nothing.
    ''' </summary>
    Friend Sub New(ByVal p_CurveCollection As CurveCollection, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_DataSource As FitInputDataSource, _
                   ByVal gr As GraphReader)
        MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, CurveClassification.Input, gr)
        m_DataSource = p_DataSource
    End Sub

#Region "Properties"

    Public Overrides ReadOnly Property CurveType() As CurveType
        Get
            Return CurveType.FitInputCurve
        End Get
    End Property

    Public Overrides ReadOnly Property DistributedDataSource() As DistributedDataSource
        Get
            Return m_DataSource
        End Get
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' Only Nothing or a FitInputDataSource is accepted, and Nothing disconnects the curve; any
    ''' other source type throws before any state changes.
    ''' </summary>
    Public Overrides Sub ChangeDataSource(ByVal p_DataSource As DataSource, Optional ByVal p_NewDescription As String = Nothing)
        If p_DataSource IsNot Nothing AndAlso Not TypeOf p_DataSource Is FitInputDataSource Then _
            Throw New ArgumentException(Graph.GetString("ExceptionMessage_InvalidDataSource"))

        Dim DirtySubState As InfoPanelDirtyState
        ' The dirty sub-state depends on whether connection status changes. Swapping one source
        ' for another, or Nothing for Nothing, is an interior data change. Going from Nothing to a
        ' source, or back, is a curve collection change.
        If (p_DataSource Is Nothing) = (m_DataSource Is Nothing) Then
            DirtySubState = InfoPanelDirtyState.InteriorDataChange
        Else
            DirtySubState = InfoPanelDirtyState.CurveCollectionChange
        End If
        m_DataSource = p_DataSource
        ' Passing Nothing keeps the current description; an empty string replaces it.
        If p_NewDescription IsNot Nothing Then Description = p_NewDescription
        Graph.AddDirt(DirtyState.Calculation, DirtySubState)
    End Sub

#End Region

#Region "Distributed Curve Callbacks"
    ''' <summary>
    ''' Unlisted formats return False, and the listed ones depend on the connected source. Automatic
    ''' and both cumulative formats are always allowed.
    ''' </summary>
    Protected Friend Overrides Function SupportsDistributionDisplayFormat(ByVal distDisplayFormat As DistributionDisplayFormat) As Boolean
        If m_DataSource Is Nothing Then
            '------------------------------------------------------------------
            'Since curve is not connected, tell the scope it is OK to set any
            'of the distribution display formats.  When connection is made,
            'we'll switch to a good format if necessary.
            '------------------------------------------------------------------
            Return True
        ElseIf Not m_DataSource.IsValid Then
            '------------------------------------------------------------------
            'Same reasoning as for the case where m_DataSource is null.
            '------------------------------------------------------------------
            Return True
        End If

        Select Case distDisplayFormat
            Case DistributionDisplayFormat.Automatic
                Return True
            Case DistributionDisplayFormat.CumulativeAscending
                Return True
            Case DistributionDisplayFormat.CumulativeDescending
                Return True
            Case DistributionDisplayFormat.DiscreteProbability
                Return m_DataSource.IsDiscrete
            Case DistributionDisplayFormat.ProbabilityDensity
                ' Probability density needs continuous data and a linear X axis, so it is refused
                ' for discrete data or a logarithmic X axis.
                Return Not m_DataSource.IsDiscrete And Not Graph.XAxis.LogScale
            Case DistributionDisplayFormat.RelativeFrequency
                ' Relative frequency is offered only for raw samples that are continuous.
                Return m_DataSource.DataType = FitInputDataSource.InputDataType.Samples And Not m_DataSource.IsDiscrete
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Chooses the starting format for each data type. Example: continuous samples on a log X axis
    ''' give RelativeFrequency, which the support check accepts because the data are samples and not
    ''' discrete. On a linear axis they give ProbabilityDensity instead.
    ''' </summary>
    Protected Friend Overrides ReadOnly Property DesiredDistributionDisplayFormat() As DistributionDisplayFormat
        Get
            If m_DataSource Is Nothing OrElse Not m_DataSource.IsValid Then
                Return DistributionDisplayFormat.ProbabilityDensity
            Else

                Select Case m_DataSource.DataType
                    Case FitInputDataSource.InputDataType.Samples
                        If m_DataSource.IsDiscrete Then
                            Return DistributionDisplayFormat.DiscreteProbability
                        ElseIf Graph.XAxis.LogScale Then
                            Return DistributionDisplayFormat.RelativeFrequency
                        Else
                            Return DistributionDisplayFormat.ProbabilityDensity
                        End If

                    Case FitInputDataSource.InputDataType.DensityPoints
                        If Graph.XAxis.LogScale Then
                            Return DistributionDisplayFormat.CumulativeAscending
                        Else
                            Return DistributionDisplayFormat.ProbabilityDensity
                        End If

                    Case FitInputDataSource.InputDataType.CumulativePoints
                        Return DistributionDisplayFormat.CumulativeAscending

                    Case Else
                        ' Any data type not handled above throws rather than guessing a format.
                        Throw New ArgumentOutOfRangeException(m_DataSource.DataType.ToString())
                End Select
            End If
        End Get
    End Property

    ''' <summary>
    ''' The base call runs first, and the Select then reads DistributionDisplayFormat to choose the
    ''' drawing style.
    ''' </summary>
    Friend Overrides Sub ResolveAutomaticFormatting_InternalImplementation()
        MyBase.ResolveAutomaticFormatting_InternalImplementation()

        Select Case DistributionDisplayFormat
            Case DistributionDisplayFormat.ProbabilityDensity
                ' Bars are drawn only for a connected, valid source that reports sampled data;
                ' density from other sources is drawn solid.
                If m_DataSource IsNot Nothing AndAlso m_DataSource.IsValid AndAlso DistributedDataSource.IsSampledData Then
                    PreferredDrawingStyle = DrawingStyle.Bars
                Else
                    PreferredDrawingStyle = DrawingStyle.Solid
                End If
            Case DistributionDisplayFormat.DiscreteProbability
                PreferredDrawingStyle = DrawingStyle.Line
            Case DistributionDisplayFormat.CumulativeAscending
                PreferredDrawingStyle = DrawingStyle.Line
            Case DistributionDisplayFormat.CumulativeDescending
                PreferredDrawingStyle = DrawingStyle.Line
            Case DistributionDisplayFormat.RelativeFrequency
                PreferredDrawingStyle = DrawingStyle.Bars
            Case Else
                ' Automatic has no case here, so a format still set to Automatic throws.
                Throw New ArgumentOutOfRangeException(DistributionDisplayFormat.ToString)
        End Select
    End Sub
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Holds the curve's source; it is Nothing while the curve is not connected.
    ''' </summary>
    Private m_DataSource As FitInputDataSource
#End Region

End Class
