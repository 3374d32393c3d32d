' Supports markers whose positions and texts are supplied per curve rather than computed from
' statistics. CustomMarkerCurveData holds one marker's anchors and text for one curve, found by
' the marker's internal name through the curve's CustomMarkerGetData. CustomMarkerDefinition reads
' that data twice. Precalculate uses it to report the X range needed. ConstructDisplayItems uses
' it to build an axis marker for each curve that has data, with the formatted X anchor substituted
' for "{X}" in the text.
Imports System.Windows.Forms

''' <summary>
''' Read-only record of one custom marker on one curve: the marker's internal name, its text
''' template, and its X and Y anchors.
''' </summary>
Friend Class CustomMarkerCurveData
    Private m_MarkerInternalName As String
    Private m_MarkerText As String
    Private m_XAnchor As Double
    Private m_YAnchor As Double

    Public Sub New(p_MarkerInternalName As String, p_MarkerText As String, p_XAnchor As Double, p_YAnchor As Double)
        m_MarkerInternalName = p_MarkerInternalName
        m_MarkerText = p_MarkerText
        m_XAnchor = p_XAnchor
        m_YAnchor = p_YAnchor
    End Sub

    Public ReadOnly Property MarkerInternalName As String
        Get
            Return m_MarkerInternalName
        End Get
    End Property

    Public ReadOnly Property MarkerText As String
        Get
            Return m_MarkerText
        End Get
    End Property

    Public ReadOnly Property XAnchor As Double
        Get
            Return m_XAnchor
        End Get
    End Property

    Public ReadOnly Property YAnchor As Double
        Get
            Return m_YAnchor
        End Get
    End Property

End Class
'================================================================================================
Friend Class CustomMarkerDefinition
    Inherits MarkerDefinition

    Private m_DialogDisplayText As String

    ''' <summary>
    ''' The dialog text is fixed at construction; it is the only state this definition adds to the
    ''' base.
    ''' </summary>
    Friend Sub New(ByVal p_Graph As Graph, ByVal p_InternalName As String, ByVal p_EnabledByDefault As Boolean, ByVal p_DialogDisplayText As String)
        MyBase.New(p_Graph, p_InternalName, p_EnabledByDefault)
        m_DialogDisplayText = p_DialogDisplayText
    End Sub

    Public Overrides ReadOnly Property DialogDisplayText As String
        Get
            Return m_DialogDisplayText
        End Get
    End Property

    ''' <summary>
    ''' Ranges over the X anchors of valid curves that have data for this marker, skipping
    ''' non-finite anchors and, on a log domain, anchors at or below zero. Valid curves without data
    ''' still count toward the cap, and a cap of 0 or less is never reached. Nothing is returned
    ''' when no anchor qualified.
    ''' </summary>
    Friend Overrides Function Precalculate(ByVal p_MaximumNumMarkedCurves As Integer, ByVal p_DomainLogScale As Boolean) As AxisRequest
        Dim l_NumMarkedCurves As Integer
        Dim l_GraphCurve As GraphCurve
        Dim l_CustomMarkerCurveData As CustomMarkerCurveData
        Dim l_LowestValue As Double = Double.PositiveInfinity
        Dim l_HighestValue As Double = Double.NegativeInfinity
        For Each l_GraphCurve In Me.Graph.Curves
            If (l_GraphCurve.DataSource IsNot Nothing) AndAlso l_GraphCurve.DataSource.IsValid Then
                l_NumMarkedCurves = l_NumMarkedCurves + 1
                l_CustomMarkerCurveData = l_GraphCurve.CustomMarkerGetData(Me.InternalName)
                If l_CustomMarkerCurveData IsNot Nothing Then
                    If Core.DoubleUtil.IsFinite(l_CustomMarkerCurveData.XAnchor) And (Not p_DomainLogScale Or l_CustomMarkerCurveData.XAnchor > 0.0#) Then
                        l_LowestValue = Math.Min(l_LowestValue, l_CustomMarkerCurveData.XAnchor)
                        l_HighestValue = Math.Max(l_HighestValue, l_CustomMarkerCurveData.XAnchor)
                    End If
                End If
                If l_NumMarkedCurves = p_MaximumNumMarkedCurves Then Exit For
            End If
        Next l_GraphCurve
        If l_HighestValue < l_LowestValue Then Return Nothing
        Return New AxisRequest(l_LowestValue, l_HighestValue, True, True)
    End Function

    ''' <summary>
    ''' Every item is placed on the X axis with upward vertical text; the Y anchor of the data is
    ''' not read here.
    ''' </summary>
    Friend Overrides Sub ConstructDisplayItems(ByVal p_DisplayItems As System.Collections.Generic.List(Of MarkerDisplayItem), ByVal p_MaximumNumMarkedCurves As Integer)
        Dim l_GraphCurve As GraphCurve
        Dim l_NumMarkedCurves As Integer
        Dim l_CustomMarkerCurveData As CustomMarkerCurveData
        Dim l_Text As String
        For Each l_GraphCurve In Me.Graph.Curves
            If (l_GraphCurve.DataSource IsNot Nothing) AndAlso l_GraphCurve.DataSource.IsValid Then
                l_NumMarkedCurves = l_NumMarkedCurves + 1
                l_CustomMarkerCurveData = l_GraphCurve.CustomMarkerGetData(Me.InternalName)
                If l_CustomMarkerCurveData IsNot Nothing Then
                    ' The "{X}" placeholder takes the X anchor, formatted as a date on a
                    ' date-scaled axis and as an X-dimensioned number otherwise.
                    If Me.Graph.XAxis.DateScaling Then
                        l_Text = StringUtilities.SafeReplace(l_CustomMarkerCurveData.MarkerText, "{X}", Me.Graph.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(l_CustomMarkerCurveData.XAnchor, -1, ""))
                    Else
                        l_Text = StringUtilities.SafeReplace(l_CustomMarkerCurveData.MarkerText, "{X}", Me.Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(l_CustomMarkerCurveData.XAnchor, -1, ""))
                    End If
                    p_DisplayItems.Add(New XAxisMarkerDisplayItem(Me.Graph, l_GraphCurve, l_CustomMarkerCurveData.XAnchor, l_Text, Layout.TextOrientation.VerticalUp))
                End If
                If l_NumMarkedCurves = p_MaximumNumMarkedCurves Then Exit For
            End If
        Next l_GraphCurve
    End Sub

End Class
