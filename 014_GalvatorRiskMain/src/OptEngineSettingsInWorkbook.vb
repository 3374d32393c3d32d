' Two interchangeable stores for genetic-algorithm engine settings: OptEngineSettingsInWorkbook
' reads and writes each value through the model's hidden sheet, while OptEngineSettingsInMemory
' keeps the values in its own fields. In the workbook variant every access calls HiddenSheet()
' with its default argument, so the first read or write on a workbook without the sheet creates it
' and fills it with user defaults. After a change to the crossover rate, the mutation rate,
' automatic mutation mode or an operator selection, it calls the matching
' GAReplicateShared...IfDifferent method on the hidden sheet. The in-memory variant applies the
' same base-class checks and holds the operator selections in a list.
Partial Public Class OptEngineSettingsInWorkbook
    Inherits OptEngineSettings

    Sub New(p_Model As OptModelInWorkbook)
        MyBase.New(CType(p_Model, OptModelInWorkbook))
        m_ModelInWorkbook = p_Model
    End Sub

    Overrides Property OptimizationEngine As OptimizerEngine
        Get
            Return m_ModelInWorkbook.HiddenSheet().Engine_OptimizationEngine
        End Get
        Set(value As OptimizerEngine)
            m_ModelInWorkbook.HiddenSheet().Engine_OptimizationEngine = value
        End Set
    End Property

    Overrides Property GACrossoverRate As Double
        Get
            ' If the stored value fails CrossoverRate_Validate, or reading it throws, the getter
            ' overwrites the sheet with 0.5, so a bad cell reads back as 0.5 from then on.
            Try
                Dim v As Double = m_ModelInWorkbook.HiddenSheet().Engine_GACrossoverRate
                CrossoverRate_Validate(v)
            Catch ex As Exception
                m_ModelInWorkbook.HiddenSheet().Engine_GACrossoverRate = 0.5
            End Try
            ' Re-reading the sheet instead of returning v yields either the validated value or the
            ' 0.5 just written.
            Return m_ModelInWorkbook.HiddenSheet().Engine_GACrossoverRate
        End Get
        Set(value As Double)
            ' Validation runs before anything is written, so a rejected rate leaves the sheet and
            ' its replicated entries untouched.
            CrossoverRate_Validate(value)
            With m_ModelInWorkbook.HiddenSheet()
                .Engine_GACrossoverRate = value
                .GAReplicateSharedCrossoverRateForPreV6UsersIfDifferent()
            End With
        End Set
    End Property

    Overrides Property GAMutationRate As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet().Engine_GAMutationRate
        End Get
        Set(value As Double)
            MutationRate_Validate(value)
            With m_ModelInWorkbook.HiddenSheet()
                .Engine_GAMutationRate = value
                .GAReplicateSharedMutationRateForPreV6UsersIfDifferent()
            End With
        End Set
    End Property

    Overrides ReadOnly Property GAMutationRateIsAuto As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet().Engine_GAMutationRateIsAuto()
        End Get
    End Property

    Overrides Sub GAMutationRateSelectAuto()
        With m_ModelInWorkbook.HiddenSheet()
            .Engine_GAMutationRateSelectAuto()
            .GAReplicateSharedMutationRateForPreV6UsersIfDifferent()
        End With
    End Sub

    Overrides Property GAPopulationSize As Integer
        Get
            Return m_ModelInWorkbook.HiddenSheet().Settings_PopulationSize
        End Get
        Set(value As Integer)
            m_ModelInWorkbook.HiddenSheet().Settings_PopulationSize = value
        End Set
    End Property

    Overrides Sub GAOperatorSelect(p_Operator As OptimizerOperator)
        With m_ModelInWorkbook.HiddenSheet()
            .Engine_GAOperatorSelect(p_Operator)
            .GAReplicateSharedOperatorSelectionsForPreV6UsersIfDifferent()
        End With
    End Sub

    Overrides Sub GAOperatorDeselect(p_Operator As OptimizerOperator)
        With m_ModelInWorkbook.HiddenSheet()
            .Engine_GAOperatorDeselect(p_Operator)
            .GAReplicateSharedOperatorSelectionsForPreV6UsersIfDifferent()
        End With
    End Sub

    Overrides Function GAOperatorIsSelected(p_Operator As OptimizerOperator) As Boolean
        Return m_ModelInWorkbook.HiddenSheet().Engine_GAOperatorIsSelected(p_Operator)
    End Function

    Overrides Property RandomNumberSeedIsAuto() As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet().Settings_RandomNumberSeedIsAuto
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet().Settings_RandomNumberSeedIsAuto = value
        End Set
    End Property

    Overrides Property RandomNumberSeed() As Integer
        Get
            Return m_ModelInWorkbook.HiddenSheet().Settings_RandomNumberSeed
        End Get
        Set(value As Integer)
            m_ModelInWorkbook.HiddenSheet().Settings_RandomNumberSeed = value
        End Set
    End Property

End Class
Partial Public Class OptEngineSettingsInMemory
    Inherits OptEngineSettings

    Sub New(p_Model As OptModelInMemory)
        MyBase.New(CType(p_Model, OptModelInMemory))
        ' Starts with no operators selected; this list is the only record GAOperatorIsSelected
        ' consults.
        m_Operators = New List(Of OptimizerOperator)
    End Sub

    Overrides Property OptimizationEngine As OptimizerEngine
        Get
            Return m_OptimizationEngine
        End Get
        Set(value As OptimizerEngine)
            m_OptimizationEngine = value
        End Set
    End Property

    Overrides Property GACrossoverRate As Double
        Get
            Return m_GACrossoverRate
        End Get
        Set(value As Double)
            CrossoverRate_Validate(value)
            m_GACrossoverRate = value
        End Set
    End Property

    Overrides Property GAMutationRate As Double
        Get
            ' In automatic mode the stored rate is masked: after setting 0.1 and then calling
            ' GAMutationRateSelectAuto, this returns NaN while m_GAMutationRate still holds 0.1.
            ' Callers should test GAMutationRateIsAuto or Double.IsNaN, because NaN is unequal to
            ' every value, itself included.
            If m_GAMutationRateIsAuto Then
                Return Double.NaN
            Else
                Return m_GAMutationRate
            End If
        End Get
        Set(value As Double)
            MutationRate_Validate(value)
            ' Any explicit rate ends automatic mode, so setting 0.2 after selecting auto makes the
            ' getter return 0.2 again.
            m_GAMutationRateIsAuto = False
            m_GAMutationRate = value
        End Set
    End Property

    Overrides ReadOnly Property GAMutationRateIsAuto As Boolean
        Get
            Return m_GAMutationRateIsAuto
        End Get
    End Property

    Overrides Sub GAMutationRateSelectAuto()
        m_GAMutationRateIsAuto = True
    End Sub

    Overrides Property GAPopulationSize As Integer
        Get
            Return m_GAPopulationSize
        End Get
        Set(value As Integer)
            ' PopulationSize_Validate runs before the store, so a rejected size leaves the
            ' previous one in place.
            PopulationSize_Validate(value)
            m_GAPopulationSize = value
        End Set
    End Property

    ''' <summary>
    ''' Duplicates are not kept. Selecting an operator that is already selected changes nothing,
    ''' so one deselect makes GAOperatorIsSelected return False.
    ''' </summary>
    Overrides Sub GAOperatorSelect(p_Operator As OptimizerOperator)
        Try
            If Not m_Operators.Contains(p_Operator) Then m_Operators.Add(p_Operator)
        Catch ex As Exception

        End Try
    End Sub

    Overrides Sub GAOperatorDeselect(p_Operator As OptimizerOperator)
        Try
            ' List.Remove drops only the first match and returns False when the operator is
            ' absent, so deselecting an unselected operator changes nothing.
            m_Operators.Remove(p_Operator)
        Catch ex As Exception

        End Try
    End Sub

    Overrides Function GAOperatorIsSelected(p_Operator As OptimizerOperator) As Boolean
        Return m_Operators.Contains(p_Operator)
    End Function

    ''' <summary>
    ''' Turning automatic mode on resets the seed to -1; a seed is -1 (automatic) or 1 upward.
    ''' </summary>
    Overrides Property RandomNumberSeedIsAuto() As Boolean
        Get
            Return m_RandomNumberSeedIsAuto
        End Get
        Set(value As Boolean)
            m_RandomNumberSeedIsAuto = value
            ' Turning automatic mode off leaves the seed at -1 until a seed of 1 or more is set.
            If m_RandomNumberSeedIsAuto Then m_RandomNumberSeed = -1
        End Set
    End Property

    Overrides Property RandomNumberSeed() As Integer
        Get
            Return m_RandomNumberSeed
        End Get
        Set(value As Integer)
            ' For example, 0 or -5 throws ArgumentOutOfRangeException, while -1 and 7 are stored.
            ' The flag is left alone, so storing 7 while automatic mode is on keeps
            ' RandomNumberSeedIsAuto True.
            If value < 1 AndAlso value <> -1 Then Throw New ArgumentOutOfRangeException("value")
            m_RandomNumberSeed = value
        End Set
    End Property

    ''' <summary>
    ''' The fields start as the same pair the IsAuto setter produces: automatic mode on, seed -1.
    ''' </summary>
    Private m_RandomNumberSeedIsAuto As Boolean = True
    Private m_RandomNumberSeed As Integer = -1

End Class
