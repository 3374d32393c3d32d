''' <summary>Memory-based implementation of OptEngineSettings</summary>
Public Class OptEngineSettingsInMemory
    Inherits OptEngineSettings


    Public Sub New(ByVal p_Model As OptModelInMemory)
        MyBase.New(p_Model)

        ' Starts with no operators selected; the select, deselect and query methods all work on
        ' this list.
        m_Operators = New List(Of OptimizerOperator)()
    End Sub

#Region "Public interface"
    ' --- Useful for any evolutionary engine
    Public Overrides Property OptimizationEngine() As OptimizerEngine
        Get
            Return m_OptimizationEngine
        End Get
        Set(ByVal Value As OptimizerEngine)
            m_OptimizationEngine = Value
        End Set
    End Property

    ' --- GA
    Public Overrides Property GACrossoverRate() As Double
        Get
            Return m_GACrossoverRate
        End Get
        Set(ByVal Value As Double)
            CrossoverRate_Validate(Value)
            m_GACrossoverRate = Value
        End Set
    End Property

    Public Overrides Property GAMutationRate() As Double
        Get
            ' Automatic mode reports NaN instead of the stored rate, so callers should check
            ' GAMutationRateIsAuto or Double.IsNaN before using the value.
            If m_GAMutationRateIsAuto Then
                Return Double.NaN
            Else
                Return m_GAMutationRate
            End If
        End Get
        Set(ByVal Value As Double)
            MutationRate_Validate(Value)
            ' An explicit rate that passes MutationRate_Validate turns automatic mode off.
            m_GAMutationRateIsAuto = False
            m_GAMutationRate = Value
        End Set
    End Property

    Public Overrides ReadOnly Property GAMutationRateIsAuto() As Boolean
        Get
            Return m_GAMutationRateIsAuto
        End Get
    End Property

    Public Overrides Sub GAMutationRateSelectAuto()
        ' The previous explicit rate stays in its field but is hidden by the getter until a new
        ' rate is set.
        m_GAMutationRateIsAuto = True
    End Sub

    Public Overrides Property GAPopulationSize() As Integer
        Get
            Return m_GAPopulationSize
        End Get
        Set(ByVal Value As Integer)
            PopulationSize_Validate(Value)
            m_GAPopulationSize = Value
        End Set
    End Property


#End Region

#Region "GA random number seed"
    Public Overrides Property RandomNumberSeedIsAuto() As Boolean
        Get
            Return m_RandomNumberSeedIsAuto
        End Get
        Set(ByVal p_Value As Boolean)
            m_RandomNumberSeedIsAuto = p_Value
            ' Switching to automatic forces the seed to -1. Switching back to False keeps -1 until
            ' RandomNumberSeed is assigned.
            If m_RandomNumberSeedIsAuto Then
                m_RandomNumberSeed = -1
            End If
        End Set
    End Property

    Public Overrides Property RandomNumberSeed() As Integer
        Get
            Return m_RandomNumberSeed
        End Get
        Set(ByVal p_Value As Integer)
            ' Accepts -1 or any value of 1 or more, so 0 or -5 throws. Setting the seed does not
            ' change RandomNumberSeedIsAuto.
            If p_Value < 1 AndAlso p_Value <> -1 Then
                Throw New ArgumentOutOfRangeException("value")
            End If
            m_RandomNumberSeed = p_Value
        End Set
    End Property
#End Region

#Region "Public interface - GA Family 02 operators"
    Public Overrides Sub GAOperatorSelect(ByVal p_Operator As OptimizerOperator)
        Try
            ' The Contains check keeps the list free of duplicates, so selecting an operator twice
            ' leaves one entry.
            If Not m_Operators.Contains(p_Operator) Then m_Operators.Add(p_Operator)
        Catch ex As Exception
            ' ignore: it was already selected
        End Try
    End Sub

    Public Overrides Sub GAOperatorDeselect(ByVal p_Operator As OptimizerOperator)
        Try
            ' List.Remove returns False for an operator that is not in the list rather than
            ' throwing.
            m_Operators.Remove(p_Operator)
        Catch ex As Exception
            ' ignore: it was not selected
        End Try
    End Sub

    Public Overrides Function GAOperatorIsSelected(ByVal p_Operator As OptimizerOperator) As Boolean
        Return m_Operators.Contains(p_Operator)
    End Function
#End Region

End Class
