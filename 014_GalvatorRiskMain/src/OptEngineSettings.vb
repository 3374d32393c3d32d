' Holds the optimization engine and genetic-algorithm settings, with storage supplied by derived
' classes through the abstract members. GA operators are turned on and off one at a time through
' GAOperatorSelect and GAOperatorDeselect, using the enum values 1 to 11. The helpers and CopyFrom
' loop over that range. The validators give the accepted ranges for crossover rate, mutation rate
' and population size.
Option Explicit On
Option Strict On
Public MustInherit Class OptEngineSettings

    Private m_Model As OptModel

    'Pick an engine to use
    Public MustOverride Property OptimizationEngine() As OptimizerEngine
    Public MustOverride Property RandomNumberSeedIsAuto() As Boolean
    Public MustOverride Property RandomNumberSeed() As Integer

    'Genetic algorithm options
    Public MustOverride Property GACrossoverRate() As Double
    Public MustOverride Property GAMutationRate() As Double
    Public MustOverride ReadOnly Property GAMutationRateIsAuto() As Boolean
    Public MustOverride Sub GAMutationRateSelectAuto()
    Public MustOverride Sub GAOperatorSelect(ByVal p_Operator As OptimizerOperator)
    Public MustOverride Sub GAOperatorDeselect(ByVal p_Operator As OptimizerOperator)
    Public MustOverride Function GAOperatorIsSelected(ByVal p_Operator As OptimizerOperator) As Boolean
    Public MustOverride Property GAPopulationSize() As Integer

    Public Sub GAOperatorsSelectAll()
        Dim l_IndexOp As Integer
        ' The integers 1 through 11 are cast straight to OptimizerOperator, so this loop covers
        ' only the enum values in that range.
        For l_IndexOp = 1 To 11
            GAOperatorSelect(CType(l_IndexOp, OptimizerOperator))
        Next l_IndexOp
    End Sub
    Public Sub GAOperatorsSelectDefault()
        Dim l_IndexOp As Integer
        For l_IndexOp = 1 To 11
            ' Values 1 to 4 are selected and 5 to 11 are deselected explicitly, so the result does
            ' not depend on the previous selection.
            If l_IndexOp <= 4 Then
                GAOperatorSelect(CType(l_IndexOp, OptimizerOperator))
            Else
                GAOperatorDeselect(CType(l_IndexOp, OptimizerOperator))
            End If
        Next l_IndexOp
    End Sub
    Protected Friend Sub CrossoverRate_Validate(p_Value As Double)
        ' Accepts 0.01 through 1 inclusive.
        If p_Value < 0.01 Then Throw New ArgumentOutOfRangeException("CrossoverRate")
        If p_Value > 1 Then Throw New ArgumentOutOfRangeException("CrossoverRate")
    End Sub
    Protected Friend Sub MutationRate_Validate(p_Value As Double)
        ' Accepts 0 through 1 inclusive.
        If p_Value < 0 Or p_Value > 1 Then Throw New ArgumentOutOfRangeException("MutationRate")
    End Sub
    Protected Friend Sub PopulationSize_Validate(p_Value As Integer)
        If p_Value < 2 Or p_Value > 32767 Then Throw New ArgumentOutOfRangeException("PopulationSize must be between 2 and " & 32767)
    End Sub

    Public Sub CopyFrom(ByVal p_Settings As OptEngineSettings)
        With p_Settings
            OptimizationEngine = .OptimizationEngine
            GACrossoverRate = .GACrossoverRate
            GAMutationRate = .GAMutationRate
            ' Auto mode is switched on only when the source uses it. Otherwise the target relies
            ' on the GAMutationRate assignment above.
            If p_Settings.GAMutationRateIsAuto() Then GAMutationRateSelectAuto()
            GAPopulationSize = .GAPopulationSize

            Dim ii As Integer
            ' Each operator is either selected or deselected, so the target's selection ends up
            ' matching the source's across values 1 to 11.
            For ii = 1 To 11
                If p_Settings.GAOperatorIsSelected(CType(ii, OptimizerOperator)) Then
                    GAOperatorSelect(CType(ii, OptimizerOperator))
                Else
                    GAOperatorDeselect(CType(ii, OptimizerOperator))
                End If
            Next ii
        End With
    End Sub
    Protected Sub New(ByVal p_Model As OptModel)
        m_Model = p_Model
    End Sub
    Protected ReadOnly Property Model() As OptModel
        Get
            Return m_Model
        End Get
    End Property
End Class 'OptEngineSettings
