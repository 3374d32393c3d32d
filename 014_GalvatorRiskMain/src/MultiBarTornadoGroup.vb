''' <summary>
''' Groups the tornado bars that different curves produce for one input, keyed by curve index in a
''' fixed-size array. AddBar stores each bar, takes the group name from the most recently added bar
''' and keeps a running maximum of bar sizes that starts at zero. CompareTo uses that maximum to
''' sort groups from largest to smallest.
''' </summary>
Friend Class MultiBarTornadoGroup
    Implements IComparable(Of MultiBarTornadoGroup)

    Public Sub New(ByVal p_NumCurves As Integer, ByVal p_InputIndex As Integer)
        m_Bars = New TornadoBar(p_NumCurves - 1) {}

        m_InputIndex = p_InputIndex
        m_GroupName = ""
        m_MaxBarSize = 0.0#
    End Sub

    Public Function CompareTo(ByVal other As MultiBarTornadoGroup) As Integer Implements IComparable(Of MultiBarTornadoGroup).CompareTo
        ' Descending order: with this group at 2.0 and other at 5.0, Sign(3.0) is 1, so this group
        ' sorts after the other one.
        Return Math.Sign(other.MaxBarSize - m_MaxBarSize)
    End Function

    Public ReadOnly Property InputIndex() As Integer
        Get
            Return m_InputIndex
        End Get
    End Property

    Public ReadOnly Property GroupName() As String
        Get
            Return m_GroupName
        End Get
    End Property

    Public ReadOnly Property MaxBarSize() As Double
        Get
            Return m_MaxBarSize
        End Get
    End Property

    Default Public ReadOnly Property Bar(ByVal p_CurveIndex As Integer) As TornadoBar
        Get
            Return m_Bars(p_CurveIndex)
        End Get
    End Property

    Public Sub AddBar(ByVal p_CurveIndex As Integer, ByVal p_Bar As TornadoBar)
        m_Bars(p_CurveIndex) = p_Bar

        m_GroupName = p_Bar.InputName
        m_MaxBarSize = Math.Max(p_Bar.BarSize, m_MaxBarSize)
    End Sub

    Private m_InputIndex As Integer
    Private m_GroupName As String
    Private m_MaxBarSize As Double
    Private m_Bars() As TornadoBar

End Class
