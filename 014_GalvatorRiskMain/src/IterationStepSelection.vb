''' <summary>Records the users step to a particular result in the simulation creation.
'''   <seealso cref="RiskSimulationResults.GetSimulationStepValue">GetSimulationStepValue
'''   (Function)</seealso>
''' </summary>
Public Class IterationStepSelection
    ''' <summary>
    ''' No setter checks its value; a new instance holds Simulation 0, Iteration 0 and
    ''' HighlightedItem Nothing until they are assigned.
    ''' </summary>
    Private _Simulation As Integer
    Private _Iteration As Integer
    ''' <summary>
    ''' Nothing here keeps HighlightedItem consistent with Simulation or Iteration; each is set on
    ''' its own.
    ''' </summary>
    Private _HighlightedItem As Main.SimulatedResult

    ''' <summary>Simulation number
    ''' </summary>
    Public Property Simulation() As Integer
        Get
            Return _Simulation
        End Get
        Set(ByVal Value As Integer)
            _Simulation = Value
        End Set
    End Property

    ''' <summary>Iteration number
    ''' </summary>
    Public Property Iteration() As Integer
        Get
            Return _Iteration
        End Get
        Set(ByVal Value As Integer)
            _Iteration = Value
        End Set
    End Property

    ''' <summary>Selected Distribution object
    ''' </summary>
    Public Property HighlightedItem() As Main.SimulatedResult
        Get
            Return _HighlightedItem
        End Get
        Set(ByVal Value As Main.SimulatedResult)
            _HighlightedItem = Value
        End Set
    End Property
End Class
