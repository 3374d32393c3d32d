' Places a marker at a chosen percentile of each plotted distribution and lets the user change
' that percentile. Precalculate asks each valid curve's data source for a
' DistributionPercentileStatistic to report the X range the markers need. ConstructDisplayItems
' builds display items from the same statistic. A second copy of the percentile holds dialog
' edits: ResetDialogParameterizationBuffer fills it, RedefineParametersInteractively may change
' it, and ApplyDialogParameterizationBuffer commits it to the live value.
Imports System.Windows.Forms

Public Class DistributionPercentileMarkerDefinition
    Inherits DistributionMarkerDefinition

    ''' <summary>
    ''' The percentile is stored as a fraction from 0 to 1, so 0.25 is the 25th percentile; text for
    ''' the user multiplies it by 100.
    ''' </summary>
    Private m_PValue As Double
    Private m_DefaultPValue As Double
    Private m_DialogBuffer_PValue As Double

    Public Sub New(ByVal p_Graph As Graph, ByVal p_InternalName As String, ByVal p_EnabledByDefault As Boolean, ByVal p_DefaultPValue As Double)
        MyBase.New(p_Graph, p_InternalName, p_EnabledByDefault)
        m_DefaultPValue = p_DefaultPValue
        m_PValue = p_DefaultPValue
    End Sub

    Public Overrides ReadOnly Property DialogDisplayText As String
        Get
            ' Reads the buffer, not the live value. Under descending cumulative percentiles the
            ' complement is shown: a buffered 0.75 reads "25%", otherwise "75%".
            If Me.Graph.CumulativeDescendingPercentiles Then
                Return (100.0# * (1.0# - m_DialogBuffer_PValue)) & "%"
            Else
                Return (m_DialogBuffer_PValue * 100.0#) & "%"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Takes the lowest and highest percentile value over valid curves, skipping non-finite values
    ''' and, on a log domain, values at or below zero. The cap counts valid curves even when their
    ''' value was skipped. Because the count is already 1 when first compared, a cap of 0 or less
    ''' never stops the loop. If nothing qualified, the starting infinities stay crossed and Nothing
    ''' is returned.
    ''' </summary>
    Friend Overrides Function Precalculate(ByVal p_MaximumNumMarkedCurves As Integer, ByVal p_DomainLogScale As Boolean) As AxisRequest
        Dim l_NumMarkedCurves As Integer
        Dim l_GraphCurve As GraphCurve
        Dim l_PercentileValue As Double
        Dim l_LowestValue As Double = Double.PositiveInfinity
        Dim l_HighestValue As Double = Double.NegativeInfinity
        For Each l_GraphCurve In Me.Graph.Curves
            If (l_GraphCurve.DataSource IsNot Nothing) AndAlso l_GraphCurve.DataSource.IsValid Then
                l_NumMarkedCurves = l_NumMarkedCurves + 1
                l_PercentileValue = l_GraphCurve.DataSource.GetStatistic(New DistributionPercentileStatistic(m_PValue)).Value
                If Core.DoubleUtil.IsFinite(l_PercentileValue) And (Not p_DomainLogScale Or l_PercentileValue > 0.0#) Then
                    l_LowestValue = Math.Min(l_LowestValue, l_PercentileValue)
                    l_HighestValue = Math.Max(l_HighestValue, l_PercentileValue)
                End If
                If l_NumMarkedCurves = p_MaximumNumMarkedCurves Then Exit For
            End If
        Next l_GraphCurve
        If l_HighestValue < l_LowestValue Then Return Nothing
        Return New AxisRequest(l_LowestValue, l_HighestValue, True, True)
    End Function

    ''' <summary>
    ''' Walks the curves under the same cap as Precalculate but tests only finiteness. On-curve
    ''' items get a Y anchor from CalculateYAnchor; every item is labelled with the statistic's
    ''' EquationText.
    ''' </summary>
    Friend Overrides Sub ConstructDisplayItems(ByVal p_DisplayItems As System.Collections.Generic.List(Of MarkerDisplayItem), ByVal p_MaximumNumMarkedCurves As Integer, ByVal p_TextOrientation As Layout.TextOrientation, ByVal p_OnCurve As Boolean)
        Dim l_GraphCurve As GraphCurve
        Dim l_Statistic As Statistic
        Dim l_NumMarkedCurves As Integer
        For Each l_GraphCurve In Me.Graph.Curves
            If (l_GraphCurve.DataSource IsNot Nothing) AndAlso l_GraphCurve.DataSource.IsValid Then
                l_NumMarkedCurves = l_NumMarkedCurves + 1
                l_Statistic = l_GraphCurve.DataSource.GetStatistic(New DistributionPercentileStatistic(m_PValue))
                If Core.DoubleUtil.IsFinite(l_Statistic.Value) Then
                    If p_OnCurve Then
                        Dim l_YAnchor As Double = MyBase.CalculateYAnchor(l_GraphCurve, l_Statistic.Value)
                        p_DisplayItems.Add(New XYAxisMarkerDisplayItem(Me.Graph, l_GraphCurve, l_Statistic.Value, l_YAnchor, l_Statistic.EquationText(Me.Graph), p_TextOrientation))
                    Else
                        p_DisplayItems.Add(New XAxisMarkerDisplayItem(Me.Graph, l_GraphCurve, l_Statistic.Value, l_Statistic.EquationText(Me.Graph), p_TextOrientation))
                    End If
                End If
                If l_NumMarkedCurves = p_MaximumNumMarkedCurves Then Exit For
            End If
        Next l_GraphCurve
    End Sub

    Public Overrides ReadOnly Property Parameterized As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Accepts a fraction in the inclusive range 0 to 1; only p_Value is read.
    ''' </summary>
    Public Overrides Sub Redefine(p_Value As Double, p_Text As String)
        If p_Value < 0.0# Or p_Value > 1.0# Then Throw New ArgumentOutOfRangeException("Value")
        m_PValue = p_Value
    End Sub

    ''' <summary>
    ''' Saved as a percentage in invariant text, so 0.25 is written as "25" and restored by dividing
    ''' by 100.
    ''' </summary>
    Friend Overrides Property ParameterDefinitionString As String
        Get
            Return Core.StringUtil.DoubleToInvariantText(m_PValue * 100.0#)
        End Get
        Set(value As String)
            m_PValue = Core.StringUtil.InvariantTextToDouble(value) / 100.0#
        End Set
    End Property

    ''' <summary>
    ''' Prompts again until the user clears the box or enters a number from 0 to 100, with an
    ''' optional trailing "%". A cleared box returns False and changes nothing. The entry is read
    ''' the way it is displayed, so under descending percentiles "25" is stored as 0.75. The result
    ''' goes to the buffer or straight to m_PValue, depending on p_UsingDialogBuffer.
    ''' </summary>
    Friend Overrides Function RedefineParametersInteractively(ByVal p_UsingDialogBuffer As Boolean, ByVal p_Form As Form) As Boolean
        Dim l_InputText As String
        If p_UsingDialogBuffer Then
            l_InputText = Me.DialogDisplayText
        Else
            l_InputText = If(Me.Graph.CumulativeDescendingPercentiles, 100.0# * (1.0# - m_PValue), m_PValue * 100.0#) & "%"
        End If
        Dim l_Result As Double
        Do
            l_InputText = Trim(Me.Graph.WinFormsProductContext.DisplayFormInputBox(p_Form, Me.Graph.GetString("Marker_Percentile_RedefinitionPrompt"), l_InputText, Me.Graph.GetString("Marker_Percentile_RedefinitionCaption")))
            If l_InputText = "" Then Return False
            If l_InputText.EndsWith("%") Then
                l_InputText = l_InputText.Remove(l_InputText.Length - 1)
            End If
            ' IsNumeric and CDbl follow the current culture, unlike the invariant text of
            ' ParameterDefinitionString.
            If IsNumeric(l_InputText) Then
                l_Result = CDbl(l_InputText) / 100.0#
                If l_Result >= 0.0# And l_Result <= 1.0# Then Exit Do
            End If
        Loop
        If Me.Graph.CumulativeDescendingPercentiles Then l_Result = 1.0# - l_Result
        If p_UsingDialogBuffer Then
            m_DialogBuffer_PValue = l_Result
        Else
            m_PValue = l_Result
        End If
        Return True
    End Function

    Friend Overrides Sub ResetDialogParameterizationBuffer()
        m_DialogBuffer_PValue = m_PValue
    End Sub

    Friend Overrides Sub ApplyDialogParameterizationBuffer()
        m_PValue = m_DialogBuffer_PValue
    End Sub

    Friend Overrides Sub RevertToDefaultParameterization()
        m_PValue = m_DefaultPValue
    End Sub

    Friend Overrides ReadOnly Property UsingDefaultParameterization As Boolean
        Get
            ' The Double values are compared exactly.
            Return m_PValue = m_DefaultPValue
        End Get
    End Property

End Class
