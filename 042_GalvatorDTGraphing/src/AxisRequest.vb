''' <summary>
''' The range of data values a curve, marker or delimiter asks an axis to show. The gap flags ask
''' for a little room beyond the end values, so that data lying on an end does not touch the axis.
''' </summary>
Friend Class AxisRequest

    Private m_Minimum As Double
    Private m_Maximum As Double
    Private m_MinimumGap As Boolean
    Private m_MaximumGap As Boolean

    Friend Sub New()
    End Sub

    Friend Sub New(ByVal p_Minimum As Double, ByVal p_Maximum As Double, ByVal p_MinimumGap As Boolean, ByVal p_MaximumGap As Boolean)
        m_Minimum = p_Minimum
        m_Maximum = p_Maximum
        m_MinimumGap = p_MinimumGap
        m_MaximumGap = p_MaximumGap
    End Sub

    Friend Property Minimum() As Double
        Get
            Return m_Minimum
        End Get
        Set(ByVal value As Double)
            m_Minimum = value
        End Set
    End Property

    Friend Property Maximum() As Double
        Get
            Return m_Maximum
        End Get
        Set(ByVal value As Double)
            m_Maximum = value
        End Set
    End Property

    Friend Property MinimumGap() As Boolean
        Get
            Return m_MinimumGap
        End Get
        Set(ByVal value As Boolean)
            m_MinimumGap = value
        End Set
    End Property

    Friend Property MaximumGap() As Boolean
        Get
            Return m_MaximumGap
        End Get
        Set(ByVal value As Boolean)
            m_MaximumGap = value
        End Set
    End Property

    ''' <summary>
    ''' The maximum to scale to: never below the minimum, so a request whose maximum fell under its
    ''' minimum still gives a valid (zero-width) range.
    ''' </summary>
    Friend ReadOnly Property ResolvedMaximum() As Double
        Get
            Return Math.Max(m_Minimum, m_Maximum)
        End Get
    End Property

    ''' <summary>
    ''' The smallest request holding both. Nothing stands for no request, so merging with Nothing
    ''' returns the other. An end taken from one request keeps that request's gap flag; where both
    ''' ends are equal either gap applies.
    ''' </summary>
    Friend Shared Function Merge(ByVal p_First As AxisRequest, ByVal p_Second As AxisRequest) As AxisRequest
        If p_First Is Nothing Then Return p_Second
        If p_Second Is Nothing Then Return p_First

        Dim result As New AxisRequest
        If p_First.Minimum < p_Second.Minimum Then
            result.Minimum = p_First.Minimum : result.MinimumGap = p_First.MinimumGap
        ElseIf p_Second.Minimum < p_First.Minimum Then
            result.Minimum = p_Second.Minimum : result.MinimumGap = p_Second.MinimumGap
        Else
            result.Minimum = p_First.Minimum : result.MinimumGap = p_First.MinimumGap Or p_Second.MinimumGap
        End If
        If p_First.Maximum > p_Second.Maximum Then
            result.Maximum = p_First.Maximum : result.MaximumGap = p_First.MaximumGap
        ElseIf p_Second.Maximum > p_First.Maximum Then
            result.Maximum = p_Second.Maximum : result.MaximumGap = p_Second.MaximumGap
        Else
            result.Maximum = p_First.Maximum : result.MaximumGap = p_First.MaximumGap Or p_Second.MaximumGap
        End If
        Return result
    End Function

End Class
