''' <summary>
''' Immutable record of one curve's data for a single custom marker: an internal name, a text, and X
''' and Y anchor coordinates. All four values are set once by the constructor and are only read back
''' through properties. CustomMarkerDefinition fetches one of these per curve by internal name and
''' uses the X anchor and the text.
''' </summary>
Friend Class CustomMarkerCurveData
    '
    Private m_MarkerInternalName As String
    Private m_MarkerText As String
    Private m_XAnchor As Double
    Private m_YAnchor As Double
    '
    Public Sub New(ByVal p_MarkerInternalName As String, ByVal p_MarkerText As String, ByVal p_XAnchor As Double, ByVal p_YAnchor As Double)
        '
        m_MarkerInternalName = p_MarkerInternalName
        m_MarkerText = p_MarkerText
        m_XAnchor = p_XAnchor
        m_YAnchor = p_YAnchor
    End Sub
    '
    Public ReadOnly Property MarkerInternalName As String
        Get
            Return m_MarkerInternalName
        End Get
    End Property
    '
    Public ReadOnly Property MarkerText As String
        Get
            Return m_MarkerText
        End Get
    End Property
    '
    Public ReadOnly Property XAnchor As Double
        Get
            Return m_XAnchor
        End Get
    End Property
    '
    Public ReadOnly Property YAnchor As Double
        Get
            Return m_YAnchor
        End Get
    End Property
    '
End Class
'
