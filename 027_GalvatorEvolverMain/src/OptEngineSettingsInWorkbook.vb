' Engine settings are read from and written straight to the workbook's hidden sheet through the
' model's default HiddenSheet property, with no local copy. Every access passes True, so even a
' read creates the hidden sheet and applies user defaults when it is missing. The crossover rate,
' mutation rate and operator selection setters validate first where a validator exists. They then
' write the value and call the model's matching replicate method.
Option Strict On
Option Explicit On

Public Class OptEngineSettingsInWorkbook
  Inherits OptEngineSettings

  Public Sub New(ByVal p_Model As OptModelInWorkbook)
    MyBase.New(p_Model)
    m_ModelInWorkbook = p_Model
  End Sub

  Overrides Property OptimizationEngine() As OptimizerEngine
    Get
      Return m_ModelInWorkbook(True).Engine_OptimizationEngine
    End Get
    Set(ByVal Value As OptimizerEngine)
      m_ModelInWorkbook(True).Engine_OptimizationEngine = Value
    End Set
  End Property

  Overrides Property GACrossoverRate() As Double
    Get
      ' A stored crossover rate that fails validation is overwritten with 0.5 in the sheet before
      ' it is returned, so this getter can write to the workbook.
      Try
        CrossoverRate_Validate(m_ModelInWorkbook(True).Engine_GACrossoverRate)
      Catch ex As Exception
        m_ModelInWorkbook(True).Engine_GACrossoverRate = 0.5
      End Try
      Return m_ModelInWorkbook(True).Engine_GACrossoverRate
    End Get
    Set(ByVal Value As Double)
      ' Validation runs before anything is written, so a rejected value leaves the sheet and its
      ' replicated copy unchanged.
      CrossoverRate_Validate(Value)
      With m_ModelInWorkbook(True)
        .Engine_GACrossoverRate = Value
        .GAReplicateSharedCrossoverRateForPreV6UsersIfDifferent()
      End With
    End Set
  End Property

  Overrides Property GAMutationRate() As Double
    Get
      Return m_ModelInWorkbook(True).Engine_GAMutationRate
    End Get
    Set(ByVal Value As Double)
      MutationRate_Validate(Value)
      With m_ModelInWorkbook(True)
        .Engine_GAMutationRate = Value
        .GAReplicateSharedMutationRateForPreV6UsersIfDifferent()
      End With
    End Set
  End Property

  Overrides ReadOnly Property GAMutationRateIsAuto() As Boolean
    Get
      Return m_ModelInWorkbook(True).Engine_GAMutationRateIsAuto()
    End Get
  End Property

  Overrides Sub GAMutationRateSelectAuto()
    With m_ModelInWorkbook(True)
      .Engine_GAMutationRateSelectAuto()
      .GAReplicateSharedMutationRateForPreV6UsersIfDifferent()
    End With
  End Sub

  ''' <summary>
  ''' Population size, the seed and the seed's auto flag are stored under Settings_ names rather
  ''' than Engine_ names, and their setters make no replicate call.
  ''' </summary>
  Overrides Property GAPopulationSize() As Integer
    Get
      Return m_ModelInWorkbook(True).Settings_PopulationSize
    End Get
    Set(ByVal Value As Integer)
      m_ModelInWorkbook(True).Settings_PopulationSize = Value
    End Set
  End Property

  Overrides Property RandomNumberSeedIsAuto() As Boolean
    Get
      Return m_ModelInWorkbook(True).Settings_RandomNumberSeedIsAuto
    End Get
    Set(ByVal Value As Boolean)
      m_ModelInWorkbook(True).Settings_RandomNumberSeedIsAuto = Value
    End Set
  End Property

  Overrides Property RandomNumberSeed() As Integer
    Get
      Return m_ModelInWorkbook(True).Settings_RandomNumberSeed
    End Get
    Set(ByVal Value As Integer)
      m_ModelInWorkbook(True).Settings_RandomNumberSeed = Value
    End Set
  End Property

  ''' <summary>
  ''' Select and deselect both end with the same replicate call, so the replicated operator
  ''' selections follow a change in either direction.
  ''' </summary>
  Overrides Sub GAOperatorSelect(ByVal p_Operator As OptimizerOperator)
    With m_ModelInWorkbook(True)
      .Engine_GAOperatorSelect(p_Operator)
      .GAReplicateSharedOperatorSelectionsForPreV6UsersIfDifferent()
    End With
  End Sub

  Overrides Sub GAOperatorDeselect(ByVal p_Operator As OptimizerOperator)
    With m_ModelInWorkbook(True)
      .Engine_GAOperatorDeselect(p_Operator)
      .GAReplicateSharedOperatorSelectionsForPreV6UsersIfDifferent()
    End With
  End Sub

  Overrides Function GAOperatorIsSelected(ByVal p_Operator As OptimizerOperator) As Boolean
    Return m_ModelInWorkbook(True).Engine_GAOperatorIsSelected(p_Operator)
  End Function
End Class
