' Holds one graph's histogram settings: the minimum, maximum and bin count, each with an automatic
' flag, plus a requested overlay mode. These are read from and written to the graph stream in a
' fixed field order. Each setter that changes a value marks the owning graph dirty for
' calculation. CalculatePrimaryHistogram resolves the format, log scaling and actual overlay mode.
' It also overwrites automatic values with limits collected from the graph's curves.
' CurveHistogram reads these calculated results, so they are meaningful only after that call.
Imports System.Runtime.InteropServices

''' <summary>
''' Contains settings that specify how histograms are displayed, and information
''' computed about how histograms are being displayed
''' </summary>
''' <remarks>
''' <para>
''' There are two circumstances where it makes sense to separately determine the binning of different
''' histograms:
''' </para>
''' <list type="bullet">
''' <item><description>When you decide to display more than one distribution on a graph, and
''' use this class to control whether they should have the same bins.</description></item>
''' <item><description>When you allow the program to select histogram binning automatically.
''' The program will resolve histogram binning conflicts in different ways.</description></item>
''' </list>
''' </remarks>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public NotInheritable Class HistogramOptions

#Region "Member variables"

   ''' <summary>
   ''' The owning graph: setters call AddDirt on it, and the calculation reads its curves and x
   ''' axis.
   ''' </summary>
   Private m_Graph As Graph

   Private m_MinimumIsAutomatic As Boolean
   ''' <summary>
   ''' When m_MinimumIsAutomatic is True, this value is replaced on each CalculatePrimaryHistogram;
   ''' otherwise it is the user's fixed value.
   ''' </summary>
   Private m_Minimum As Double
   Private m_MaximumIsAutomatic As Boolean
   Private m_Maximum As Double

   Private m_NumBinsIsAutomatic As Boolean
   ''' <summary>
   ''' Kept as a Short, and serialized as one, so its size on the stream is two bytes.
   ''' </summary>
   Private m_NumBins As Short

   Private m_OverlayMode As HistogramOverlayMode

#End Region ' Member Variables

#Region "Construction / Destruction"

   Public Sub Reserved()

   End Sub


   Friend Sub New(ByVal p_Graph As Graph, ByVal gr As GraphReader)
      Me.m_Graph = p_Graph
      ' If the stream has no histogram section to seek to, the reader is dropped and every
      ' property takes its default.
      If ((gr IsNot Nothing) AndAlso Not gr.SeekOffset(OffsetTableItem.Histogram)) Then gr = Nothing
      InitializeStandardProperties(gr)
   End Sub 'New

   Friend Sub Serialize(ByVal gw As GraphWriter)
      ' Records where this section starts in the writer's offset table, so the reading constructor
      ' can seek to it with the same OffsetTableItem.
      gw.WriteCurrentOffset(OffsetTableItem.Histogram)
      Me.SerializeStandardProperties(gw)
   End Sub


   Friend Sub RestoreDefaults()
      ' Passing Nothing makes InitializeStandardProperties stop after setting defaults.
      Me.InitializeStandardProperties(Nothing)
   End Sub

   Public ReadOnly Property Graph() As Graph
      Get
         Return Me.m_Graph
      End Get
   End Property

#End Region ' Construction / Destruction

#Region "SerializeStandardProperties"

   ''' <summary>
   ''' Defaults are all automatic: limits at negative and positive infinity, zero bins and Automatic
   ''' overlay. A stored value follows its flag only when the flag is False.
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

         m_MinimumIsAutomatic = gr.ReadBoolean()
         If Not m_MinimumIsAutomatic Then m_Minimum = gr.ReadDouble()

         m_MaximumIsAutomatic = gr.ReadBoolean()
         If Not m_MaximumIsAutomatic Then m_Maximum = gr.ReadDouble()

         m_NumBinsIsAutomatic = gr.ReadBoolean()
         If Not m_NumBinsIsAutomatic Then m_NumBins = gr.ReadInt16()
         m_OverlayMode = CType(gr.ReadByte(), HistogramOverlayMode)

      End If
   End Sub 'InitializeStandardProperties

   ''' <summary>
   ''' Field order and types must mirror InitializeStandardProperties exactly; any reordering would
   ''' make reads take the wrong bytes.
   ''' </summary>
   Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)

      gw.Write(m_MinimumIsAutomatic)
      If Not m_MinimumIsAutomatic Then gw.Write(m_Minimum)

      gw.Write(m_MaximumIsAutomatic)
      If Not m_MaximumIsAutomatic Then gw.Write(m_Maximum)

      gw.Write(m_NumBinsIsAutomatic)
      If Not m_NumBinsIsAutomatic Then gw.Write(m_NumBins)

      ' The overlay mode is narrowed to a single byte, matching ReadByte on the reading side.
      gw.Write(CType(m_OverlayMode, Byte))

   End Sub 'SerializeStandardProperties

#End Region

#Region "Options Exposed But Stored on Graph"
   Public Property MinimumIsAutomatic() As Boolean
      Get
         Return m_MinimumIsAutomatic
      End Get
      Set(value As Boolean)
         If (value <> m_MinimumIsAutomatic) Then
            m_MinimumIsAutomatic = value
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
         End If
      End Set
   End Property

   Public Property Minimum() As Double
      Get
         Return m_Minimum
      End Get
      Set(value As Double)
         ' Assigning any value while the minimum is automatic switches it to manual, even if the
         ' number is unchanged.
         If ((value <> m_Minimum) Or m_MinimumIsAutomatic) Then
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
      Set(value As Boolean)
         If (value <> m_MaximumIsAutomatic) Then
            m_MaximumIsAutomatic = value
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
         End If
      End Set
   End Property

   Public Property Maximum() As Double
      Get
         Return m_Maximum
      End Get
      Set(value As Double)
         ' Assigning any value while the maximum is automatic switches it to manual, even if the
         ' number is unchanged.
         If ((value <> m_Maximum) Or m_MaximumIsAutomatic) Then
            m_MaximumIsAutomatic = False
            m_Maximum = value
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
         End If
      End Set
   End Property

    
    Public Property NumBinsIsAutomatic() As Boolean
        Get
            Return m_NumBinsIsAutomatic
        End Get
        Set(value As Boolean)
            If (value <> m_NumBinsIsAutomatic) Then
                m_NumBinsIsAutomatic = value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property NumBins() As Short
        Get
            Return m_NumBins
        End Get
        Set(value As Short)
            ' Only this setter range-checks the count; a count read from the stream is clamped
            ' later in CalculatePrimaryHistogram instead.
            If ((value < CurveHistogram.MIN_NUM_HISTOGRAM_BINS) Or (value > CurveHistogram.MAX_NUM_HISTOGRAM_BINS)) Then Throw New ArgumentOutOfRangeException("NumBins")
            If (value <> m_NumBins) Or Me.m_NumBinsIsAutomatic Then
                Me.m_NumBinsIsAutomatic = False
                Me.m_NumBins = value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property OverlayMode() As HistogramOverlayMode
        Get
            Return m_OverlayMode
        End Get
        Set(value As HistogramOverlayMode)
            ' Rejects integers cast to the enum that name no defined member.
            If Not [Enum].IsDefined(GetType(HistogramOverlayMode), value) Then Throw New ArgumentOutOfRangeException("HistogramOverlayMode")
            If value <> m_OverlayMode Then
                m_OverlayMode = value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

#End Region ' Options Exposed But Stored on Graph

#Region "Calculated Properties"

    ''' <summary>
    ''' Reflects the mode chosen by the last CalculatePrimaryHistogram call; it can differ from
    ''' OverlayMode.
    ''' </summary>
    Public ReadOnly Property OverlayMode_Actual() As HistogramOverlayMode
        Get
            Return Me.m_ActualOverlayMode
        End Get
    End Property

    Friend Sub CalculatePrimaryHistogram(ByVal distFormat As DistributionDisplayFormat)
        ' Log scaling and format are set first, because DetermineActualOverlayMode and
        ' DetermineAutomaticHistogramLimits both read m_LogScaled.
        Me.m_LogScaled = Me.Graph.XAxis.LogScale

        If distFormat = Galvator.DT.Graphing.DistributionDisplayFormat.RelativeFrequency Then
            Me.m_HistogramFormat = Galvator.DT.Graphing.HistogramFormat.RelativeFrequency
        Else
            Me.m_HistogramFormat = Galvator.DT.Graphing.HistogramFormat.Density
        End If

        Me.m_ActualOverlayMode = Me.DetermineActualOverlayMode(distFormat)

        Dim natMin As Double
        Dim natMax As Double
        Dim natNumBins As Short

        Me.DetermineAutomaticHistogramLimits(distFormat, Me.m_ActualOverlayMode, natMin, natMax, natNumBins)

        ' Automatic values are overwritten in place, so afterwards Minimum, Maximum and NumBins
        ' return the computed limits.
        If Me.m_MinimumIsAutomatic Then Me.m_Minimum = natMin
        If Me.m_MaximumIsAutomatic Then Me.m_Maximum = natMax
        If Me.m_NumBinsIsAutomatic Then Me.m_NumBins = natNumBins

        If (Me.m_NumBins < CurveHistogram.MIN_NUM_HISTOGRAM_BINS) Then Me.m_NumBins = CurveHistogram.MIN_NUM_HISTOGRAM_BINS
        If (Me.m_NumBins > CurveHistogram.MAX_NUM_HISTOGRAM_BINS) Then Me.m_NumBins = CurveHistogram.MAX_NUM_HISTOGRAM_BINS

        ' When the limits end up inverted, the case with both limits automatic throws. Otherwise,
        ' when only one flag is True, the minimum or maximum is reset to its computed natural
        ' value. When neither limit is automatic, the values are left as they are.
        If (Me.m_Minimum > Me.m_Maximum) Then
            If Me.m_MinimumIsAutomatic And Me.m_MaximumIsAutomatic Then Throw New InvalidOperationException()
            If Me.m_MaximumIsAutomatic Then Me.m_Minimum = natMin
            If Me.m_MinimumIsAutomatic Then Me.m_Maximum = natMax
        End If

    End Sub

    ''' <summary>
    ''' In IndependentHistograms mode it returns infinite limits and 0 bins, because each curve then
    ''' bins itself. Otherwise it takes the union of the curves' requested ranges and the largest
    ''' requested bin count. Sampled requests win over arbitrary ones: sampled requests for 0..5
    ''' with 10 bins and 2..8 with 12 bins give 0..8 with 12 bins, whatever the arbitrary requests
    ''' say.
    ''' </summary>
    Private Sub DetermineAutomaticHistogramLimits(ByVal distFormat As DistributionDisplayFormat, ByVal actualOverlayMode As HistogramOverlayMode, ByRef autoMin As Double, ByRef autoMax As Double, ByRef autoNumBins As Short)
        Dim hr As HistogramRequest

        ' One loop for arbitrary distributions, a separate one for sampled distributions
        Dim sawArbitrary As Boolean
        Dim arbitraryMinimum As Double = Double.PositiveInfinity
        Dim arbitraryMaximum As Double = Double.NegativeInfinity
        Dim arbitraryMaxBins As Short = 0

        Dim sawSampled As Boolean
        Dim sampledMinimum As Double = Double.PositiveInfinity
        Dim sampledMaximum As Double = Double.NegativeInfinity
        Dim sampledMaxBins As Short = 0

        autoMin = Double.NegativeInfinity
        autoMax = Double.PositiveInfinity
        autoNumBins = 0

        If actualOverlayMode = HistogramOverlayMode.IndependentHistograms Then Return

        For Each enumItem As DistributedCurve In Me.Graph.Curves

            ' A curve that returns no request for this format and scaling contributes nothing.
            hr = enumItem(distFormat, m_LogScaled)
            If hr IsNot Nothing Then
                If hr.IsArbitrary Then
                    sawArbitrary = True
                    arbitraryMinimum = Math.Min(arbitraryMinimum, hr.Minimum)
                    arbitraryMaximum = Math.Max(arbitraryMaximum, hr.Maximum)
                    arbitraryMaxBins = CType(Math.Max(arbitraryMaxBins, hr.NumBins), Short)
                Else
                    sawSampled = True
                    sampledMinimum = Math.Min(sampledMinimum, hr.Minimum)
                    sampledMaximum = Math.Max(sampledMaximum, hr.Maximum)
                    sampledMaxBins = CType(Math.Max(sampledMaxBins, hr.NumBins), Short)
                End If
            End If
        Next

        If sawSampled Then
            autoMin = sampledMinimum
            autoMax = sampledMaximum
            autoNumBins = sampledMaxBins
        ElseIf sawArbitrary Then
            autoMin = arbitraryMinimum
            autoMax = arbitraryMaximum
            autoNumBins = arbitraryMaxBins
        End If
    End Sub

    ''' <summary>
    ''' Non-density formats, manual limits and log scaling always force SingleHistogram; an explicit
    ''' mode other than Automatic is then returned as set. For Automatic, any curve that asks for
    ''' independent binning wins. Otherwise the curves' practical ranges are compared: the overlap
    ''' width divided by the combined width must be at least 0.9 to share adjusted limits. Ranges
    ''' 0..10 and 1..10 give 9 / 10 and share; 0..10 and 2..10 give 0.8 and are binned
    ''' independently.
    ''' </summary>
    Private Function DetermineActualOverlayMode(ByVal distFormat As DistributionDisplayFormat) As HistogramOverlayMode

      If (distFormat <> DistributionDisplayFormat.ProbabilityDensity) Then Return HistogramOverlayMode.SingleHistogram
      If (Not (m_MinimumIsAutomatic And m_MaximumIsAutomatic)) Then Return HistogramOverlayMode.SingleHistogram
      If Me.m_LogScaled Then Return HistogramOverlayMode.SingleHistogram
      If (m_OverlayMode <> HistogramOverlayMode.Automatic) Then Return m_OverlayMode

      If Me.Graph.Curves.Count = 0 Then Return HistogramOverlayMode.SingleHistogramWithAdjustedLimits

      Dim cd As GraphCurve
      Dim min As Double

      ' approxMin and approxMax grow to the union of the ranges, while actualMin and actualMax
      ' shrink to their intersection.
      Dim approxMin As Double = Double.PositiveInfinity
      Dim approxMax As Double = Double.NegativeInfinity
      Dim actualMin As Double = Double.NegativeInfinity
      Dim actualMax As Double = Double.PositiveInfinity

      For Each cd In Me.Graph.Curves
         If cd.AutomaticIndependentBinningOfOverlays Then Return HistogramOverlayMode.IndependentHistograms

         If TypeOf cd Is DistributedCurve Then
            Dim dd As DistributedCurve = CType(cd, DistributedCurve)
            If Not dd(distFormat, Me.Graph.XAxis.LogScale) Is Nothing Then
               min = dd.DistributedDataSource.PracticalMinimum
               Dim max As Double = dd.DistributedDataSource.PracticalMaximum

               approxMin = Math.Min(min, approxMin)
               approxMax = Math.Max(max, approxMax)
               actualMin = Math.Max(min, actualMin)
               actualMax = Math.Min(max, actualMax)
            End If
         End If
      Next

      ' Disjoint ranges, or no curve contributing at all (union still +inf..-inf), lead to
      ' independent histograms.
      If (approxMin >= approxMax) Or (actualMin >= actualMax) Then
         Return HistogramOverlayMode.IndependentHistograms
      ElseIf ((actualMax - actualMin) / (approxMax - approxMin)) < 0.9 Then
         Return HistogramOverlayMode.IndependentHistograms
      Else
         Return HistogramOverlayMode.SingleHistogramWithAdjustedLimits
      End If

   End Function

    ''' <summary>
    ''' Set only by CalculatePrimaryHistogram: RelativeFrequency display gives RelativeFrequency,
    ''' and every other display format gives Density.
    ''' </summary>
    Private m_HistogramFormat As HistogramFormat
    Friend ReadOnly Property HistogramFormat() As HistogramFormat
        Get
            Return Me.m_HistogramFormat
        End Get
    End Property

    Private m_LogScaled As Boolean
    Friend ReadOnly Property LogScaled() As Boolean
        Get
            Return Me.m_LogScaled
        End Get
    End Property

    Private m_ActualOverlayMode As HistogramOverlayMode
#End Region ' Calculated Properties

End Class
