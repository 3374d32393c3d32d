#If TORNADO Then
''' <summary>
''' A laid-out bar whose values cannot change after construction.
''' </summary>
Friend Class TornadoBar
    Private m_Name As String
    Private m_YPosition As Double
    ''' <summary>
    ''' MinimumValue never exceeds MaximumValue, because the constructor checks this before storing
    ''' anything; for example 3 and 5 are accepted, while 5 and 3 throw ArgumentException.
    ''' </summary>
    Private m_MinimumValue As Double
    Private m_MaximumValue As Double

    Private m_MinimumLabel As String
    Private m_MaximumLabel As String
    Private m_ShadingStyle As TornadoBarShadingStyle

    ''' <summary>
    ''' A NaN bound passes the range check, because any comparison involving NaN is false.
    ''' </summary>
    Public Sub New(ByVal p_Name As String, ByVal p_YPosition As Double, _
                   ByVal p_MinimumValue As Double, ByVal p_MaximumValue As Double, _
                   ByVal p_MinimumLabel As String, ByVal p_MaximumLabel As String, _
                   ByVal p_ShadingStyle As TornadoBarShadingStyle)
        ' Equal values are allowed, giving a zero-width bar.
        If p_MaximumValue < p_MinimumValue Then Throw New ArgumentException("MinimumValue/MaximumValue")

        ' The name is stored without checking, so it may be Nothing or empty.
        m_Name = p_Name
        m_YPosition = p_YPosition
        m_MinimumValue = p_MinimumValue
        m_MaximumValue = p_MaximumValue

        ' Labels are kept as passed, without the Nothing-to-empty replacement TornadoBarDefinition
        ' applies.
        m_MinimumLabel = p_MinimumLabel
        m_MaximumLabel = p_MaximumLabel
        ' The shading style is stored as passed, without checking that it is a defined enum
        ' member.
        m_ShadingStyle = p_ShadingStyle
    End Sub


    ''' <summary>
    ''' Each property only returns the field set by the constructor, and no member ever writes these
    ''' fields again.
    ''' </summary>
    Public ReadOnly Property Name() As System.String
        Get
            Dim ReturnValue As System.String = m_Name
            Return ReturnValue
        End Get
    End Property


    Public ReadOnly Property YPosition() As System.Double
        Get
            Return m_YPosition
        End Get
    End Property

    Public ReadOnly Property MinimumValue() As System.Double
        Get
            Return m_MinimumValue
        End Get
    End Property

    Public ReadOnly Property MaximumValue() As System.Double
        Get
            Return m_MaximumValue
        End Get
    End Property

    ''' <summary>
    ''' This can return Nothing, because the constructor keeps labels as given.
    ''' </summary>
    Public ReadOnly Property MinimumLabel() As String
        Get
            Return m_MinimumLabel
        End Get
    End Property

    Public ReadOnly Property MaximumLabel() As String
        Get
            Return m_MaximumLabel
        End Get
    End Property

    Public ReadOnly Property ShadingStyle() As TornadoBarShadingStyle
        Get
            Return m_ShadingStyle
        End Get
    End Property
End Class
#End If
