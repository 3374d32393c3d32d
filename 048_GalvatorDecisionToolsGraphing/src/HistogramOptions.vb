''' <summary>
''' Stores the histogram's lower limit, upper limit and bin count, each with an automatic flag, plus
''' a requested overlay mode, and reads and writes them in one fixed binary order through
''' GraphReader and GraphWriter. Each property setter that changes something marks the owning graph
''' dirty for recalculation. CalculatePrimaryHistogram resolves the overlay mode actually used,
''' gathers the HistogramRequest of every curve into automatic limits, and writes those into the
''' fields still flagged automatic. HistogramRequest carries one curve's requested range, bin count
''' and arbitrary flag, and offers a shared bin-count rule based on sample size.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public NotInheritable Class HistogramOptions
    Private m_Graph As Graph
    Private m_MinimumIsAutomatic As Boolean, m_Minimum As Double
    Private m_MaximumIsAutomatic As Boolean, m_Maximum As Double
    Private m_NumBinsIsAutomatic As Boolean, m_NumBins As Short
    Private m_OverlayMode As HistogramOverlayMode

    Friend Sub New(ByVal p_Graph As Graph, ByVal gr As GraphReader)
        m_Graph = p_Graph
        ' When the reader cannot seek to the histogram section, it is discarded so defaults are
        ' used instead of reading bytes from some other section.
        If gr IsNot Nothing AndAlso Not gr.SeekOffset(OffsetTableItem.Histogram) Then gr = Nothing
        InitializeStandardProperties(gr)
    End Sub

    Friend Sub Serialize(ByVal gw As GraphWriter)
        ' The section offset is recorded before any value is written, so the constructor's
        ' SeekOffset lands on the first flag.
        gw.WriteCurrentOffset(OffsetTableItem.Histogram)
        SerializeStandardProperties(gw)
    End Sub

    Friend Sub RestoreDefaults()
        InitializeStandardProperties(Nothing)
    End Sub

    Public ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property

    ''' <summary>
    ''' Defaults are set first and the reader only overrides them. The read order must match
    ''' SerializeStandardProperties exactly: each flag is followed by its value only when the flag
    ''' is False. For example, a manual minimum of -1.5 is stored as False then -1.5, while an
    ''' automatic one is stored as True with no double after it.
    ''' </summary>
    Private Sub InitializeStandardProperties(ByVal gr As GraphReader)

        m_MinimumIsAutomatic = True
        m_Minimum = Double.NegativeInfinity
        m_MaximumIsAutomatic = True
        m_Maximum = Double.PositiveInfinity
        m_NumBinsIsAutomatic = True
        m_NumBins = 0
        m_OverlayMode = HistogramOverlayMode.Automatic
        If gr IsNot Nothing Then
            m_MinimumIsAutomatic = gr.ReadBoolean
            If Not m_MinimumIsAutomatic Then m_Minimum = gr.ReadDouble
            m_MaximumIsAutomatic = gr.ReadBoolean
            If Not m_MaximumIsAutomatic Then m_Maximum = gr.ReadDouble
            m_NumBinsIsAutomatic = gr.ReadBoolean
            If Not m_NumBinsIsAutomatic Then m_NumBins = gr.ReadInt16
            m_OverlayMode = CType(gr.ReadByte(), HistogramOverlayMode)
        End If
    End Sub

    ''' <summary>
    ''' Writes in the same order InitializeStandardProperties reads; changing one without the other
    ''' misaligns every later field.
    ''' </summary>
    Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        gw.Write(m_MinimumIsAutomatic)
        If Not m_MinimumIsAutomatic Then gw.Write(m_Minimum)
        gw.Write(m_MaximumIsAutomatic)
        If Not m_MaximumIsAutomatic Then gw.Write(m_Maximum)
        gw.Write(m_NumBinsIsAutomatic)
        If Not m_NumBinsIsAutomatic Then gw.Write(m_NumBins)
        gw.Write(CByte(m_OverlayMode))
    End Sub

    Public Property MinimumIsAutomatic() As Boolean
        Get
            Return m_MinimumIsAutomatic
        End Get
        Set(ByVal value As Boolean)
            If value <> m_MinimumIsAutomatic Then
                m_MinimumIsAutomatic = value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property Minimum() As Double
        Get
            Return m_Minimum
        End Get
        Set(ByVal value As Double)
            ' Assigning a value always turns automatic mode off, even when it equals the stored
            ' number, because of the Or with the automatic flag.
            If value <> m_Minimum Or m_MinimumIsAutomatic Then
                m_MinimumIsAutomatic = False
                m_Minimum = value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property MaximumIsAutomatic() As Boolean
        Get
            Return m_MaximumIsAutomatic
        End Get
        Set(ByVal value As Boolean)
            If value <> m_MaximumIsAutomatic Then
                m_MaximumIsAutomatic = value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property Maximum() As Double
        Get
            Return m_Maximum
        End Get
        Set(ByVal Value As Double)
            ' Same rule as Minimum: any assignment fixes the maximum and drops automatic mode.
            If Value <> m_Maximum Or m_MaximumIsAutomatic Then
                m_MaximumIsAutomatic = False
                m_Maximum = Value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property NumBinsIsAutomatic() As Boolean
        Get
            Return m_NumBinsIsAutomatic
        End Get
        Set(ByVal Value As Boolean)

            If Value <> m_NumBinsIsAutomatic Then
                m_NumBinsIsAutomatic = Value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    Public Property NumBins() As Short
        Get
            Return m_NumBins
        End Get
        Set(ByVal Value As Short)
            ' The range 2 to 200 is checked before any field changes, so a rejected value leaves
            ' the options untouched; CalculatePrimaryHistogram enforces the same bounds on
            ' automatic values.
            If Value < 2 Or Value > 200 Then Throw New ArgumentOutOfRangeException("NumBins")
            If Value <> m_NumBins Or m_NumBinsIsAutomatic Then
                m_NumBinsIsAutomatic = False
                m_NumBins = Value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property OverlayMode() As HistogramOverlayMode
        Get
            Return m_OverlayMode
        End Get
        Set(ByVal Value As HistogramOverlayMode)
            ' Rejects numeric values that are not members of the enum before comparing or storing.
            If Not [Enum].IsDefined(GetType(HistogramOverlayMode), Value) Then Throw New ArgumentOutOfRangeException("HistogramOverlayMode")
            If Value <> m_OverlayMode Then
                m_OverlayMode = Value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Written only by CalculatePrimaryHistogram; before that call it holds the enum's zero value.
    ''' </summary>
    Private m_ActualOverlayMode As HistogramOverlayMode
    Public ReadOnly Property OverlayMode_Actual() As HistogramOverlayMode
        Get
            Return m_ActualOverlayMode
        End Get
    End Property

    ''' <summary>
    ''' m_LogScaled must be captured first because DetermineActualOverlayMode and
    ''' DetermineAutomaticHistogramLimits both read it. RelativeFrequency maps to RelativeFrequency
    ''' and every other format to Density.
    ''' </summary>
    Friend Sub CalculatePrimaryHistogram(ByVal distFormat As DistributionDisplayFormat)
        m_LogScaled = Graph.XAxis.LogScale
        If distFormat = DistributionDisplayFormat.RelativeFrequency Then
            m_HistogramFormat = HistogramFormat.RelativeFrequency
        Else
            m_HistogramFormat = HistogramFormat.Density
        End If
        m_ActualOverlayMode = DetermineActualOverlayMode(distFormat)

        Dim autoMax As Double, autoMin As Double, autoNumBins As Short
        DetermineAutomaticHistogramLimits(distFormat, m_ActualOverlayMode, autoMin, autoMax, autoNumBins)

        ' Automatic fields are overwritten with computed values, so after this call Minimum,
        ' Maximum and NumBins report the limits in effect even while their flags stay True.
        If m_MinimumIsAutomatic Then m_Minimum = autoMin
        If m_MaximumIsAutomatic Then m_Maximum = autoMax
        If m_NumBinsIsAutomatic Then m_NumBins = autoNumBins

        ' Automatic results of 0 bins, as returned for IndependentHistograms or when no curve made
        ' a request, become 2 here.
        If m_NumBins < 2 Then m_NumBins = 2
        If m_NumBins > 200 Then m_NumBins = 200

        ' When exactly one side is automatic, the opposite manually set side is replaced by its
        ' automatic value; its automatic flag is left False.
        If m_Minimum > m_Maximum Then
            If m_MinimumIsAutomatic And m_MaximumIsAutomatic Then
                Throw New InvalidOperationException() 'This really shouldn't ever happen, but if it does, we don't want a recurring infinite loop in any case
            End If
            If m_MaximumIsAutomatic Then m_Minimum = autoMin
            If m_MinimumIsAutomatic Then m_Maximum = autoMax
        End If
    End Sub

    ''' <summary>
    ''' Outputs start at negative infinity, positive infinity and 0 bins, which is what
    ''' IndependentHistograms receives. Otherwise each curve's request widens a running union of
    ''' ranges and raises the bin maximum, kept separately for plain and arbitrary requests.
    ''' Example: plain requests of 0 to 10 with 8 bins and 5 to 20 with 12 bins give 0 to 20 with 12
    ''' bins.
    ''' </summary>
    Private Sub DetermineAutomaticHistogramLimits(ByVal distFormat As DistributionDisplayFormat, ByVal actualOverlayMode As HistogramOverlayMode, ByRef autoMin As Double, ByRef autoMax As Double, ByRef autoNumBins As Short)

        Dim arbitraryAutomatic As Boolean, plainAutomatic As Boolean
        Dim req As HistogramRequest
        Dim d As DistributedCurve
        Dim autoMin_Plain As Double = Double.PositiveInfinity, autoMax_Plain As Double = Double.NegativeInfinity, autoNumBins_Plain As Short = 0
        Dim autoMin_Arbitrary As Double = Double.PositiveInfinity, autoMax_Arbitrary As Double = Double.NegativeInfinity, autoNumBins_Arbitrary As Short = 0

        autoMin = Double.NegativeInfinity
        autoMax = Double.PositiveInfinity
        autoNumBins = 0

        If actualOverlayMode = HistogramOverlayMode.IndependentHistograms Then Return

        For Each d In Graph.Curves
            req = d(distFormat, m_LogScaled)
            If req IsNot Nothing Then
                If req.IsArbitrary Then
                    arbitraryAutomatic = True
                    autoMin_Arbitrary = Math.Min(autoMin_Arbitrary, req.Minimum)
                    autoMax_Arbitrary = Math.Max(autoMax_Arbitrary, req.Maximum)
                    autoNumBins_Arbitrary = Math.Max(autoNumBins_Arbitrary, req.NumBins)
                Else
                    plainAutomatic = True
                    autoMin_Plain = Math.Min(autoMin_Plain, req.Minimum)
                    autoMax_Plain = Math.Max(autoMax_Plain, req.Maximum)
                    autoNumBins_Plain = Math.Max(autoNumBins_Plain, req.NumBins)
                End If
            End If
        Next d

        ' Plain requests take precedence; arbitrary ones are used only when no curve made a plain
        ' request, and with neither the starting infinities and 0 remain.
        If plainAutomatic Then
            autoMin = autoMin_Plain
            autoMax = autoMax_Plain
            autoNumBins = autoNumBins_Plain
        ElseIf arbitraryAutomatic Then
            autoMin = autoMin_Arbitrary
            autoMax = autoMax_Arbitrary
            autoNumBins = autoNumBins_Arbitrary
        End If

    End Sub

    ''' <summary>
    ''' The checks run in priority order: a non-density format, any manual limit, or log scaling
    ''' each force SingleHistogram before an explicit overlay mode is honoured, and only the
    ''' Automatic mode reaches the overlap test below.
    ''' </summary>
    Private Function DetermineActualOverlayMode(ByVal distFormat As DistributionDisplayFormat) As HistogramOverlayMode

        If distFormat <> DistributionDisplayFormat.ProbabilityDensity Then Return HistogramOverlayMode.SingleHistogram
        'Histogram Limit requests are only relevant when plotting probability density
        If Not (m_MinimumIsAutomatic And m_MaximumIsAutomatic) Then Return HistogramOverlayMode.SingleHistogram
        'If the lower and upper histogram limits are not both automatic then let the requested limits (and the associated broken histogram algorithim)
        '   take precedence -- and user as SingleHistogram

        If m_LogScaled Then Return HistogramOverlayMode.SingleHistogram
        'In Log Scale mode, IndependentHistograms is never calculated
        If m_OverlayMode <> HistogramOverlayMode.Automatic Then Return m_OverlayMode
        ' With no curves there is nothing to compare, so the adjusted single histogram is chosen.
        If Graph.Curves.Count = 0 Then Return HistogramOverlayMode.SingleHistogramWithAdjustedLimits

        'Now the Automatic Case
        'NOTE: the calculations in this If block are ONLY intended for distFormat = DistributionDisplayFormat.ProbabilityDensity
        Dim d As DistributedCurve, intersectStart As Double, intersectEnd As Double, absoluteRange As Double, intersectRange As Double, overlap As Double
        ' The absolute pair tracks the union of all practical ranges and the intersect pair their
        ' common part.
        Dim absoluteStart As Double = Double.PositiveInfinity, absoluteEnd As Double = Double.NegativeInfinity
        intersectStart = Double.NegativeInfinity : intersectEnd = Double.PositiveInfinity

        For Each g As GraphCurve In Graph.Curves
            If TypeOf g Is DistributedCurve Then
                d = CType(g, DistributedCurve)
                'If this curve is suppressed entirely then let it not be a part of this calculation
                If d(distFormat, Graph.XAxis.LogScale) IsNot Nothing Then
                    ' Note that we always use the User or Practical Minimum & Maximum -- never the user's set ranges.
                    ' So the auto overlay mode does not take the user's set ranges into account.
                    Dim currentPracticalMinimum As Double = d.DistributedDataSource.PracticalMinimum
                    Dim currentPracticalMaximum As Double = d.DistributedDataSource.PracticalMaximum
                    absoluteStart = Math.Min(currentPracticalMinimum, absoluteStart)
                    absoluteEnd = Math.Max(currentPracticalMaximum, absoluteEnd)
                    intersectStart = Math.Max(currentPracticalMinimum, intersectStart)
                    intersectEnd = Math.Min(currentPracticalMaximum, intersectEnd)
                End If
            End If
        Next

        ' An empty union or intersection means independent histograms; this includes the case
        ' where no curve contributed, leaving absoluteStart at positive infinity.
        If absoluteStart >= absoluteEnd Or intersectStart >= intersectEnd Then Return HistogramOverlayMode.IndependentHistograms

        intersectRange = intersectEnd - intersectStart
        absoluteRange = absoluteEnd - absoluteStart
        ' Overlap is the shared fraction of the total span. Ranges 0 to 10 and 1 to 10 give 9
        ' divided by 10, or 0.9, and keep one histogram; 0 to 10 and 2 to 12 give 8 divided by 12,
        ' about 0.67, and switch to independent histograms.
        overlap = intersectRange / absoluteRange
        If overlap < 0.9 Then Return HistogramOverlayMode.IndependentHistograms
        Return HistogramOverlayMode.SingleHistogramWithAdjustedLimits
        'Only happens - the automatic case, in linear scaling, plotting Probability Density, with automatic display limits --and
        '   graphically implies that this code-path is only traversed if one is ACTUALLY using broken histograms.

    End Function

    ''' <summary>
    ''' Set only by CalculatePrimaryHistogram from the display format.
    ''' </summary>
    Private m_HistogramFormat As HistogramFormat
    Friend ReadOnly Property HistogramFormat() As Galvator.DecisionTools.Graphing.HistogramFormat
        Get
            Return m_HistogramFormat
        End Get
    End Property

    ''' <summary>
    ''' Snapshot of the X axis log setting taken at the start of CalculatePrimaryHistogram.
    ''' </summary>
    Private m_LogScaled As Boolean

    Friend ReadOnly Property LogScaled() As Boolean
        Get
            Return m_LogScaled
        End Get
    End Property

End Class

Friend NotInheritable Class HistogramRequest
    ''' <summary>
    ''' Uses 4 plus the rounded-up base-2 logarithm of the sample count. For 1000 points, log2 is
    ''' about 9.97, rounding up to 10, which gives 14 bins; 1 point gives 4; zero or negative counts
    ''' give 2. The result is clamped to the same 2 to 200 range that NumBins accepts.
    ''' </summary>
    Public Shared Function AutomaticNumBinsForGivenDataSize(ByVal numPoints As Integer) As Integer
        If numPoints > 0 Then
            AutomaticNumBinsForGivenDataSize = 4 + CInt(Math.Ceiling(Math.Log(numPoints, 2)))
        Else
            AutomaticNumBinsForGivenDataSize = 2
        End If
        If AutomaticNumBinsForGivenDataSize > 200 Then AutomaticNumBinsForGivenDataSize = 200
        If AutomaticNumBinsForGivenDataSize < 2 Then AutomaticNumBinsForGivenDataSize = 2
    End Function

    Public Sub New()
        ' New requests start with NaN limits, zero bins and a non-arbitrary flag until the caller
        ' fills them in.
        m_Minimum = Double.NaN : m_Maximum = Double.NaN : m_NumBins = 0 : m_IsArbitrary = False
    End Sub

    Private m_Minimum As Double
    Public Property Minimum() As Double
        Get
            Return m_Minimum
        End Get
        Set(ByVal Value As Double)
            m_Minimum = Value
        End Set
    End Property

    Private m_Maximum As Double
    Public Property Maximum() As Double
        Get
            Return m_Maximum
        End Get
        Set(ByVal Value As Double)
            m_Maximum = Value
        End Set
    End Property

    Private m_NumBins As Short
    Public Property NumBins() As Short
        Get
            Return m_NumBins
        End Get
        Set(ByVal Value As Short)
            m_NumBins = Value
        End Set
    End Property

    Private m_IsArbitrary As Boolean
    Public Property IsArbitrary() As Boolean
        Get
            Return m_IsArbitrary
        End Get
        Set(ByVal Value As Boolean)
            m_IsArbitrary = Value
        End Set
    End Property

End Class
