' Keeps an adjustable cell group's settings in private fields, with defaults of the Recipe solving
' method, two time blocks and no requirement that all groups be used. The constructor builds an
' in-memory ranges collection tied to the given model, to this group and to the given collection
' index, and hands it to the base class. The base class's index updates and range copying then
' work on that same collection. Property setters store values as given, with no checks.
Option Explicit On

Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil


Imports Microsoft.Office.Interop.Excel

Public Class OptAdjustableCellGroupInMemory
    Inherits OptAdjustableCellGroup

#Region " NewOptAdjustableCellGroup Constructor "
    ''' <summary>
    ''' With no arguments the group has no model and index -1, the form of a temporary group whose
    ''' ranges are later copied into a group held in a model.
    ''' </summary>
    Public Sub New(Optional ByVal p_ModelInMemory As OptModelInMemory = Nothing, _
                   Optional p_ColIndex As Integer = -1)
        MyBase.New()

        ' The adjustable cell range class already implements most of these functions.
        ' Initialize the members we'll want to hold on to.
        m_Model = p_ModelInMemory
        m_CollectionIndex = p_ColIndex

        m_ModelInMemory = p_ModelInMemory
        m_AdjustableCellRangesInMemory = New OptAdjustableCellRangesInMemory(p_ModelInMemory, Me, p_ColIndex)
        ' Both fields refer to one collection object, so changes made through the base class show
        ' up here too.
        m_AdjustableCellRanges = m_AdjustableCellRangesInMemory

    End Sub

    Private m_ModelInMemory As OptModelInMemory
    Private m_AdjustableCellRangesInMemory As OptAdjustableCellRangesInMemory
#End Region

    ''' <summary>
    ''' Because of this default, IsBudgetOrRecipe is true until another method is set.
    ''' </summary>
    Private m_SolvingMethod As OptimizerSolvingMethod = OptimizerSolvingMethod.Recipe
    Private m_Description As String
    Private m_NumTimeBlocks As Integer = 2
    Private m_AllGroupsMustBeUsed As Boolean = False
    Private m_ConstraintRange As Microsoft.Office.Interop.Excel.Range
    Private m_GroupNameRange As Microsoft.Office.Interop.Excel.Range

    Public Overrides Property SolvingMethod() As OptimizerSolvingMethod
        Get
            Return m_SolvingMethod
        End Get
        Set(ByVal Value As OptimizerSolvingMethod)
            m_SolvingMethod = Value
        End Set
    End Property
    Public Overrides Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal Value As String)
            m_Description = Value
        End Set
    End Property

    Public Overrides Property NumTimeBlocks() As Integer
        Get
            Return m_NumTimeBlocks
        End Get
        Set(ByVal Value As Integer)
            ' Any integer is accepted here, including zero or a negative value.
            m_NumTimeBlocks = Value
        End Set
    End Property
    Public Overrides Property AllGroupsMustBeUsed() As Boolean
        Get
            Return m_AllGroupsMustBeUsed
        End Get
        Set(ByVal Value As Boolean)
            m_AllGroupsMustBeUsed = Value
        End Set
    End Property

    Public Overrides Property ConstraintRange() As Microsoft.Office.Interop.Excel.Range
        Get
            Return m_ConstraintRange
        End Get
        Set(ByVal Value As Microsoft.Office.Interop.Excel.Range)
            ' The Excel Range reference is kept as passed, and its cell contents are not read.
            m_ConstraintRange = Value
        End Set
    End Property

    Public Overrides Property GroupNameRange() As Microsoft.Office.Interop.Excel.Range
        Get
            Return m_GroupNameRange
        End Get
        Set(ByVal Value As Microsoft.Office.Interop.Excel.Range)
            m_GroupNameRange = Value
        End Set
    End Property

End Class
