Imports Galvator.DecisionTools.Core


''' <summary>
''' Holds information on how to build a Tornado-style graph
''' </summary>
''' <remarks>This data source differs from the format of most data sources in the Graph Assistant.
''' Because if limited data available for a tornado chart, the user need only directly enter values.
''' This data source is immutable.</remarks>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class TornadoDataSource
  Inherits DataSource

  ''' <summary>
  ''' The constructor rejects fewer than 1 or more than this many bar definitions.
  ''' </summary>
  Public Const MAX_NUM_TORNADO_BARS As Integer = 16

  ''' <summary>
  ''' Holds data defining each tornado bar, in no particular order
  ''' </summary>
  Private m_BarDefinitions() As TornadoBarDefinition

  ''' <summary> Display coefficients or actual values </summary>
  Private m_ValuesAreCoefficients As Boolean

  ''' <summary> Whether this is a one-sided or two-sided tornado </summary>
  Private m_OneSidedTornado As Boolean

  ''' <summary> Minimum extent the tornado could reach </summary>
  Private m_MinValue As Double

  ''' <summary> Maximum extent the tornado could reach </summary>
  Private m_MaxValue As Double

  ''' <summary>
  ''' The array is kept by reference, so later changes the caller makes to its elements show
  ''' through. A Nothing array throws at .Length.
  ''' </summary>
  Public Sub New(ByVal p_BarDefinition() As TornadoBarDefinition, _
                 ByVal p_ValuesAreCoefficients As Boolean, _
                 ByVal p_OneSidedTornado As Boolean)

    If p_BarDefinition.Length < 1 Or p_BarDefinition.Length > MAX_NUM_TORNADO_BARS Then
      Throw New ArgumentException("BarDefinitions")
    End If

    m_BarDefinitions = p_BarDefinition
    m_ValuesAreCoefficients = p_ValuesAreCoefficients
    m_OneSidedTornado = p_OneSidedTornado

    ' Precalculate the max and min ranges for easy access
    m_MinValue = Double.PositiveInfinity
    m_MaxValue = Double.NegativeInfinity

    For Each tbd As TornadoBarDefinition In m_BarDefinitions
      ' The minimum comes only from lower limits and the maximum only from upper limits. For
      ' example, bars (-3, 5) and (2, 8) give -3 and 8.
      m_MinValue = Math.Min(m_MinValue, tbd.LowerLimit)
      m_MaxValue = Math.Max(m_MaxValue, tbd.UpperLimit)
    Next
  End Sub

  Friend Overrides Sub CheckValidity(ByVal p_Graph As Graph)
    ' We can do no essential check here.  Really we should make sure no two bars have too close of
    ' a value for upper and lower limits, but we will in fact respond to this event.
  End Sub

  ''' <summary>
  ''' Always reports valid. The only rule enforced, the bar count, is already checked in the
  ''' constructor.
  ''' </summary>
  Friend Overrides Function IsValid() As Boolean
    Dim gooddata As Boolean

    gooddata = True

    Return gooddata

  End Function

  Friend Overrides Function ErrorText(ByVal p_Graph As Graph) As String
    Return ""
  End Function

  Friend ReadOnly Property OneSidedTornado() As Boolean
    Get
      Return m_OneSidedTornado
    End Get
  End Property

  Friend ReadOnly Property ValuesAreCoefficients() As Boolean
    Get
      Return m_ValuesAreCoefficients
    End Get
  End Property

  Friend ReadOnly Property NumBars() As Integer
    Get
      Return m_BarDefinitions.Length
    End Get
  End Property

  Friend ReadOnly Property BarNames() As String()
    Get
      Dim cnt As Integer
      Dim result(0 To m_BarDefinitions.Length - 1) As String

      For cnt = 0 To m_BarDefinitions.Length - 1
        result(cnt) = m_BarDefinitions(cnt).Name
      Next

      Return result
    End Get
  End Property

  Friend ReadOnly Property BarDefinition(ByVal index As Integer) As TornadoBarDefinition
    Get
      ' Out-of-range indexes throw rather than return Nothing, so callers must stay within 0 To
      ' NumBars - 1.
      If index < 0 Or index > m_BarDefinitions.Length - 1 Then
        Throw New ArgumentOutOfRangeException("index")
      End If

      Return m_BarDefinitions(index)
    End Get
  End Property

  ''' <summary>
  ''' Full span of all bars; the example bars give 8 - (-3) = 11. The marker definition passes it
  ''' to the number formatter when labelling baselines.
  ''' </summary>
  Friend Overrides ReadOnly Property RangeScaleX() As Double
    Get
      Return m_MaxValue - m_MinValue
    End Get
  End Property
End Class
