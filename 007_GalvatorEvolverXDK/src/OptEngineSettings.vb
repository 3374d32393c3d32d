' Exposes the genetic-algorithm and engine options of one model workbook to COM clients by
' forwarding each call to the engine settings of the model that the workbook wraps. Nothing is
' cached: every member casts the workbook's inner object to Main.OptModel again and walks
' OptimizationSettings.Engine, so reads show the model's current values and writes go straight
' into it. No member here checks or clamps a value.
Imports System.Runtime.InteropServices

''' <summary>
''' AutoDual gives COM callers a dual interface whose layout follows the public members, so adding,
''' removing or reordering members changes what early-bound clients see.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class OptEngineSettings

    ''' <summary>
    ''' Set once in the constructor and never replaced; if its inner object is Nothing, every member
    ''' fails with a NullReferenceException, and an inner object of another type fails the cast with
    ''' InvalidCastException.
    ''' </summary>
    Private m_ModelWorkbook As OptModelWorkbook

    ''' <summary>
    ''' Friend keeps construction inside this assembly, so COM and outside code cannot create one
    ''' directly.
    ''' </summary>
    Friend Sub New(ByVal ModelWorkbook As OptModelWorkbook)
        m_ModelWorkbook = ModelWorkbook
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)

    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode
    End Function

    ''' <summary>
    ''' Hidden from COM and left as Object's reference equality, so two wrappers over the same
    ''' workbook are still unequal.
    ''' </summary>
    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Public Sub GAMutationRateSelectAuto()
        ' The wrapper keeps no mode flag of its own; GAMutationRateIsAuto reads the mode back from
        ' the same engine settings.
        CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.GAMutationRateSelectAuto()
    End Sub

    Public Sub GAOperatorDeselect(ByVal [p_Operator] As OptOperator)
        CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.GAOperatorDeselect([p_Operator])
    End Sub

    ''' <summary>
    ''' Answers from the engine's current selection, so the result changes after GAOperatorSelect,
    ''' GAOperatorDeselect, GAOperatorsSelectAll or GAOperatorsSelectDefault.
    ''' </summary>
    Public Function GAOperatorIsSelected(ByVal [p_Operator] As OptOperator) As Boolean
        Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.GAOperatorIsSelected([p_Operator])
    End Function

    Public Sub GAOperatorSelect(ByVal [p_Operator] As OptOperator)
        CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.GAOperatorSelect([p_Operator])
    End Sub

    Public Sub GAOperatorsSelectAll()
        CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.GAOperatorsSelectAll()
    End Sub

    Public Sub GAOperatorsSelectDefault()
        CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.GAOperatorsSelectDefault()
    End Sub

    Public Property GACrossoverRate() As Double
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.GACrossoverRate
        End Get
        Set(ByVal Value As Double)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.GACrossoverRate = Value
        End Set
    End Property

    Public Property GAMutationRate() As Double
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.GAMutationRate
        End Get
        Set(ByVal Value As Double)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.GAMutationRate = Value
        End Set
    End Property

    Public ReadOnly Property GAMutationRateIsAuto() As Boolean
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.GAMutationRateIsAuto
        End Get
    End Property

    Public Property GAPopulationSize() As Integer
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.GAPopulationSize
        End Get
        Set(ByVal Value As Integer)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.GAPopulationSize = Value
        End Set
    End Property

    Public Property OptimizationEngine() As OptEngine
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.OptimizationEngine
        End Get
        Set(ByVal Value As OptEngine)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.OptimizationEngine = Value
        End Set
    End Property

    Public Property RandomNumberSeed() As Integer
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.RandomNumberSeed
        End Get
        Set(ByVal Value As Integer)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.RandomNumberSeed = Value
        End Set
    End Property

    Public Property RandomNumberSeedIsAuto() As Boolean
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.RandomNumberSeedIsAuto
        End Get
        Set(ByVal Value As Boolean)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Engine.RandomNumberSeedIsAuto = Value
        End Set
    End Property

End Class
