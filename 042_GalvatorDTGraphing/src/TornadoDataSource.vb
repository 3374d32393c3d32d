''' <summary>
''' Maintains the names and ranges for the bars in a TornadoGraph.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class TornadoDataSource
    Inherits DataSource
    '''********************************************************************************************************************************'''
    ''' Constructors
    '''********************************************************************************************************************************'''
#Region "Constructors"
    ''' <summary>
    ''' Creates a new TornadoDataSource with the specified bar data.
    ''' </summary>
    ''' <param name="p_BarDefinition">Collection of the bar definitions.</param>
    ''' <param name="p_ValuesAreCoefficients">Whether the values displayed are coefficients or actual values.</param>
    ''' <param name="p_OneSidedTornado">Whether the values displayed are relative to one extreme or to a baseline value.</param>
    Public Sub New(p_BarDefinition As TornadoBarDefinition(), p_ValuesAreCoefficients As Boolean, p_OneSidedTornado As Boolean)
        ' Between 1 and MAX_NUM_TORNADO_BARS definitions are required, so the loop below
        ' always runs at least once and the infinite starting values never survive. The
        ' caller's array is kept by reference. Later changes to its elements show through
        ' NumBars and BarDefinition but not through the cached minimum and maximum.
        If p_BarDefinition.Length < 1 Or p_BarDefinition.Length > MAX_NUM_TORNADO_BARS Then
            Throw New ArgumentException("BarDefinitions")
        End If
        m_BarDefinitions = p_BarDefinition
        m_ValuesAreCoefficients = p_ValuesAreCoefficients
        m_OneSidedTornado = p_OneSidedTornado

        ' The minimum is taken over lower limits only and the maximum over upper limits only.
        ' For example, bars (-3, 5) and (-1, 8) give a minimum of -3 and a maximum of 8. A NaN
        ' limit makes the result NaN, because Math.Min and Math.Max propagate NaN.
        m_MinValue = Double.PositiveInfinity
        m_MaxValue = Double.NegativeInfinity
        For Each bar As TornadoBarDefinition In m_BarDefinitions
            m_MinValue = Math.Min(m_MinValue, bar.LowerLimit)
            m_MaxValue = Math.Max(m_MaxValue, bar.UpperLimit)
        Next
    End Sub

    ''' <summary>
    ''' Gets the maximum number of bars that TornadoDataSource supports.
    ''' </summary>
    Public Const MAX_NUM_TORNADO_BARS As Integer = 16

#End Region
    '''********************************************************************************************************************************'''
    ''' Error checking
    '''********************************************************************************************************************************'''
#Region "Error checking"
    ''' <summary>
    ''' Checks whether the data source is valid for the given graph.  Throws an
    ''' exception if the data is incompatible with the graph.
    ''' </summary>
    ''' <param name="p_Graph">The graph to check.</param>
    ''' <remarks>All DataSource implementations must implement this.  Some may have no incompatibilities.</remarks>
    Friend Overrides Sub CheckValidity(p_Graph As Graph)
        '** There are no incompatibilities
    End Sub

    ''' <summary>
    ''' Returns whether the datasource is valid at the moment for a graph.
    ''' </summary>
    Friend Overrides Function IsValid() As Boolean
        ' This source is always valid, and ErrorText correspondingly always returns an empty
        ' string.
        Return True
    End Function

    ''' <summary>
    ''' Returns a string describing the reason that a data source is invalid.
    ''' </summary>
    ''' <remarks>If the data source is currently valid, i.e. the IsValid() method returns True, return an empty string (e.g. "").</remarks>
    ''' <param name="p_Graph"></param>
    ''' <returns></returns>
    Friend Overrides Function ErrorText(p_Graph As Graph) As String
        Return ""
    End Function
#End Region
    '''********************************************************************************************************************************'''
    ''' External access properties
    '''********************************************************************************************************************************'''
#Region "External access properties"
    ''' <summary>
    ''' Returns True if this data source defines a one-sided tornado chart;
    ''' False if the data defines a two-sided tornado chart.
    ''' </summary>
    Friend ReadOnly Property OneSidedTornado As Boolean
        Get
            Return m_OneSidedTornado
        End Get
    End Property

    ''' <summary>
    ''' Returns True if the data values represent coefficients;
    ''' False if they represent actual (transformed-coordinate) values.
    ''' </summary>
    Friend ReadOnly Property ValuesAreCoefficients As Boolean
        Get
            Return m_ValuesAreCoefficients
        End Get
    End Property

    ''' <summary>
    ''' Gets the total number of bars.  May be more than what gets shown depending on "hide bar" option.
    ''' </summary>
    Friend ReadOnly Property NumBars() As Integer
        Get
            Return m_BarDefinitions.Length
        End Get
    End Property

    ''' <summary>
    ''' Gets an array containing the bar names.
    ''' </summary>
    Friend ReadOnly Property BarNames() As String()
        Get
            ' A fresh array is built on every call, in definition order, so a caller that
            ' indexes it inside a loop should fetch it once beforehand.
            Dim theNames(m_BarDefinitions.Length - 1) As String
            For barIndex As Integer = 0 To m_BarDefinitions.Length - 1
                theNames(barIndex) = m_BarDefinitions(barIndex).Name
            Next
            Return theNames
        End Get
    End Property

    ''' <summary>
    ''' Gets the bar definition at the specified index.  Throws an ArgumentOutOfRange exception
    ''' if the requested index is out of range for the number of bars.
    ''' </summary>
    Friend Default ReadOnly Property BarDefinition(index As Integer) As TornadoBarDefinition
        Get
            ' Valid indexes run from 0 through NumBars - 1. Both comparisons are evaluated
            ' because Or does not short-circuit.
            If (index < 0 Or index > m_BarDefinitions.Length - 1) Then
                Throw New ArgumentOutOfRangeException("index")
            End If
            Return m_BarDefinitions(index)
        End Get
    End Property

    Private m_OneSidedTornado As Boolean
    Private m_ValuesAreCoefficients As Boolean
    Private m_BarDefinitions As TornadoBarDefinition()

#End Region
    '''********************************************************************************************************************************'''
    ''' Calculation-related functions
    '''********************************************************************************************************************************'''
#Region "Calculation-related functions"
    ''' <summary>
    ''' Gets the distance between the smallest lower limit and the largest upper limit of all the bars.
    ''' </summary>
    Friend Overrides ReadOnly Property RangeScaleX() As Double
        Get
            ' Fixed at construction. For example, a minimum of -3 and a maximum of 8 give 11.
            Return m_MaxValue - m_MinValue
        End Get
    End Property
    Private m_MinValue As Double
    Private m_MaxValue As Double
#End Region

End Class
