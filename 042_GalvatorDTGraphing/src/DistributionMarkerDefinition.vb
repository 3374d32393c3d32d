Option Strict On

Imports System.Collections.Generic

Imports Galvator.DT.Graphing.Layout

''' <include file='kbdocs.xml' path='kbdocs/kb[@id="graphing_marker"]/*' />
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public MustInherit Class DistributionMarkerDefinition

    Inherits MarkerDefinition

    Private m_OnCurve As Boolean

    Friend Overloads MustOverride Sub ConstructDisplayItems(ByVal p_DisplayItems As List(Of MarkerDisplayItem), ByVal p_MaximumNumMarkedCurves As Integer, ByVal p_Orientation As TextOrientation, ByVal p_OnCurve As Boolean)

    ' Sole constructor
    Friend Sub New(ByVal p_Graph As Graph, ByVal p_InternalName As String, ByVal p_EnableByDefault As Boolean)
        MyBase.New(p_Graph, p_InternalName, p_EnableByDefault)
    End Sub

    ''' <summary>
    ''' With no orientation or position given, the label is drawn vertical-up and not on the
    ''' curve.
    ''' </summary>
    Friend Overloads Overrides Sub ConstructDisplayItems(ByVal p_DisplayItems As List(Of MarkerDisplayItem), ByVal p_MaximumNumMarkedCurves As Integer)
        ' In the absence of any preference for orientation or position, guess that someone would want to put
        ' their marker as a vertical up beneath the side no farther back than where all the distribution curves start.
        ConstructDisplayItems(p_DisplayItems, p_MaximumNumMarkedCurves, TextOrientation.VerticalUp, False)
    End Sub

    ' Calculate the right Y position for us to use for our text anchor point, given the current x position, curve and
    ' display format
    Friend Function CalculateYAnchor(ByVal p_Curve As GraphCurve, ByVal p_XAnchor As Double) As Double
        ' Stays NaN for curve types other than DistributionCurve and SimResultCurve, and for
        ' any display format not listed.
        Dim l_YAnchor As Double = Double.NaN

        If TypeOf (p_Curve) Is DistributionCurve Then
            Dim l_Curve As DistributionCurve = CType(p_Curve, DistributionCurve)
            Dim l_DataSource As DistributedDataSource = CType(l_Curve.DataSource, DistributedDataSource)
            Select Case l_Curve.DistributionDisplayFormat
                Case DistributionDisplayFormat.Automatic, DistributionDisplayFormat.ProbabilityDensity
                    l_YAnchor = l_DataSource.XtoYDensity(p_XAnchor)
                Case DistributionDisplayFormat.RelativeFrequency
                    ' Relative frequency is drawn as a histogram, so the anchor is the height
                    ' of the bin that contains x.
                    l_YAnchor = DetermineBinHeight(l_Curve.Histogram, p_XAnchor)
                Case DistributionDisplayFormat.DiscreteProbability
                    l_YAnchor = l_DataSource.XtoYDiscrete(p_XAnchor)
                Case DistributionDisplayFormat.CumulativeAscending
                    l_YAnchor = l_DataSource.XtoP(p_XAnchor)
                Case DistributionDisplayFormat.CumulativeDescending
                    ' A descending cumulative curve plots 1 - P, so the anchor follows it. For
                    ' example, P = 0.3 gives 0.7.
                    l_YAnchor = 1.0 - l_DataSource.XtoP(p_XAnchor)
            End Select
        ElseIf TypeOf (p_Curve) Is SimResultCurve Then
            Dim l_Curve As SimResultCurve = CType(p_Curve, SimResultCurve)
            Dim l_DataSource As SimResultDataSource = CType(l_Curve.DataSource, SimResultDataSource)
            Select Case l_Curve.DistributionDisplayFormat
                Case DistributionDisplayFormat.Automatic, DistributionDisplayFormat.ProbabilityDensity, DistributionDisplayFormat.RelativeFrequency
                    ' OK, this is a bit sneaky. For performance reasons, we don't actually calculate the probability density, so we
                    ' can't use l_DataSource.XtoYDensity()
                    ' Instead, we just search through the list of bin boundaries to see which bin we're in and return the
                    ' relative frequency.
                    l_YAnchor = DetermineBinHeight(l_Curve.Histogram, p_XAnchor)
                Case DistributionDisplayFormat.DiscreteProbability
                    l_YAnchor = l_DataSource.XtoYDiscrete(p_XAnchor)
                Case DistributionDisplayFormat.CumulativeAscending
                    l_YAnchor = l_DataSource.XtoP(p_XAnchor)
                Case DistributionDisplayFormat.CumulativeDescending
                    l_YAnchor = 1.0 - l_DataSource.XtoP(p_XAnchor)
            End Select
        End If
        Return l_YAnchor
    End Function

    ''' <summary>
    ''' A linear scan over the bins. Both ends of a bin are inclusive, so an x that sits exactly
    ''' on an inner boundary gets the left bin's height. An x outside every bin, or fewer than
    ''' two boundaries, gives 0.
    ''' </summary>
    Private Function DetermineBinHeight(ByVal p_Histogram As CurveHistogram, ByVal p_X As Double) As Double
        For l_BinCount As Integer = 0 To p_Histogram.BinBoundaries.Length - 2
            If p_X >= p_Histogram.BinBoundaries(l_BinCount) And p_X <= p_Histogram.BinBoundaries(l_BinCount + 1) Then
                Return p_Histogram.BinHeights(l_BinCount)
            End If
        Next
        Return 0.0
    End Function

End Class
