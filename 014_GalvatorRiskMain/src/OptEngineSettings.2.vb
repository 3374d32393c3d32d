Option Strict On

''' <summary>
''' Keeps every engine setting in the model's hidden sheet. Each access goes through HiddenSheet
''' with its default argument, so even a read on a workbook without the sheet creates one filled
''' with user defaults.
''' </summary>
Public Class OptEngineSettingsInWorkbook
    Inherits OptEngineSettings

    Sub New(ByVal p_Model As OptModelInWorkbook)
        MyBase.New(p_Model)
        m_ModelInWorkbook = p_Model
    End Sub
    Protected ReadOnly m_ModelInWorkbook As OptModelInWorkbook

    Public Overrides Property OptimizationEngine As OptimizerEngine
        Get
            Return m_ModelInWorkbook.HiddenSheet.Engine_OptimizationEngine
        End Get
        Set(value As OptimizerEngine)
            m_ModelInWorkbook.HiddenSheet.Engine_OptimizationEngine = value
        End Set
    End Property

    Public Overrides Property GACrossoverRate As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet.Engine_GACrossoverRate
        End Get
        Set(value As Double)
            ' Validation runs before the write, so a value it rejects never reaches the sheet.
            CrossoverRate_Validate(value)
            m_ModelInWorkbook.HiddenSheet.Engine_GACrossoverRate = value
        End Set
    End Property

    Public Overrides Property GAMutationRate As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet.Engine_GAMutationRate
        End Get
        Set(value As Double)
            MutationRate_Validate(value)
            m_ModelInWorkbook.HiddenSheet.Engine_GAMutationRate = value
        End Set
    End Property

    Public Overrides ReadOnly Property GAMutationRateIsAuto As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet.Engine_GAMutationRateIsAuto()
        End Get
    End Property

    Public Overrides Sub GAMutationRateSelectAuto()
        m_ModelInWorkbook.HiddenSheet.Engine_GAMutationRateSelectAuto()
    End Sub

    Public Overrides Property GAPopulationSize As Integer
        Get
            Return m_ModelInWorkbook.HiddenSheet.Settings_PopulationSize
        End Get
        Set(value As Integer)
            m_ModelInWorkbook.HiddenSheet.Settings_PopulationSize = value
        End Set
    End Property

    Public Overrides Sub GAOperatorSelect(ByVal p_Operator As OptimizerOperator)
        m_ModelInWorkbook.HiddenSheet.Engine_GAOperatorSelect(p_Operator)
    End Sub

    Public Overrides Sub GAOperatorDeselect(ByVal p_Operator As OptimizerOperator)
        m_ModelInWorkbook.HiddenSheet.Engine_GAOperatorDeselect(p_Operator)
    End Sub

    Public Overrides Function GAOperatorIsSelected(ByVal p_Operator As OptimizerOperator) As Boolean
        Return m_ModelInWorkbook.HiddenSheet.Engine_GAOperatorIsSelected(p_Operator)
    End Function
End Class

''' <summary>
''' Keeps the engine settings in fields. Until something assigns them, numbers read 0 and enums
''' read their zero value.
''' </summary>
Public Class OptEngineSettingsInMemory
    Inherits OptEngineSettings

    Sub New(ByVal p_Model As OptModelInMemory)
        MyBase.New(p_Model)
        ' The list starts empty, so no operator counts as selected until GAOperatorSelect is
        ' called.
        m_Operators = New List(Of OptimizerOperator)()
    End Sub

    Private m_OptimizationEngine As OptimizerEngine
    Public Overrides Property OptimizationEngine As OptimizerEngine
        Get
            Return m_OptimizationEngine
        End Get
        Set(value As OptimizerEngine)
            m_OptimizationEngine = value
        End Set
    End Property

    Private m_GACrossoverRate As Double
    Public Overrides Property GACrossoverRate As Double
        Get
            Return m_GACrossoverRate
        End Get
        Set(value As Double)
            CrossoverRate_Validate(value)
            m_GACrossoverRate = value
        End Set
    End Property

    Private m_GAMutationRate As Double
    Private m_GAMutationRateIsAuto As Boolean
    Public Overrides Property GAMutationRate As Double
        Get
            ' While auto is selected the getter returns NaN instead of the stored rate.
            ' Callers must check GAMutationRateIsAuto or test for NaN before using the number.
            If m_GAMutationRateIsAuto Then
                Return Double.NaN
            End If
            Return m_GAMutationRate
        End Get
        Set(value As Double)
            ' Validation runs before the auto flag is cleared. If it throws, both the auto
            ' mode and the old rate stay as they were.
            MutationRate_Validate(value)
            m_GAMutationRateIsAuto = False
            m_GAMutationRate = value
        End Set
    End Property

    Public Overrides ReadOnly Property GAMutationRateIsAuto As Boolean
        Get
            Return m_GAMutationRateIsAuto
        End Get
    End Property

    Public Overrides Sub GAMutationRateSelectAuto()
        ' The last explicit rate is kept in m_GAMutationRate but stays hidden behind NaN until
        ' a new rate is assigned.
        m_GAMutationRateIsAuto = True
    End Sub

    Private m_GAPopulationSize As Integer
    Public Overrides Property GAPopulationSize As Integer
        Get
            Return m_GAPopulationSize
        End Get
        Set(value As Integer)
            PopulationSize_Validate(value)
            m_GAPopulationSize = value
        End Set
    End Property

    Private ReadOnly m_Operators As List(Of OptimizerOperator)

    Public Overrides Sub GAOperatorSelect(ByVal p_Operator As OptimizerOperator)
        Try
            ' List.Add accepts duplicates. Selecting the same operator twice stores two
            ' entries.
            m_Operators.Add(p_Operator)
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub GAOperatorDeselect(ByVal p_Operator As OptimizerOperator)
        Try
            ' Remove deletes only the first match and returns False when there is none. After
            ' two selects, one deselect still leaves the operator selected.
            m_Operators.Remove(p_Operator)
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Function GAOperatorIsSelected(ByVal p_Operator As OptimizerOperator) As Boolean
        Return m_Operators.Contains(p_Operator)
    End Function
End Class
