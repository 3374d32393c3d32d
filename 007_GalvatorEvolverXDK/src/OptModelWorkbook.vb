Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The Evolver model of one workbook. Nothing is cached: every part reads and writes the model kept
''' in the workbook's hidden sheet.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class OptModelWorkbook

    ''' <summary>
    ''' The model inside the workbook. It is set before the parts are built, because parts given Me
    ''' reach their data through it.
    ''' </summary>
    Private m_InnerObject As Main.OptModelInWorkbook
    Private m_Goal As OptGoal
    Private m_AdjustableCellGroups As OptAdjustableCellGroups
    Private m_Constraints As OptConstraints
    Private m_OptimizationSettings As OptOptimizationSettings
    Private m_Results As OptResults

    ''' <summary>
    ''' Every part is made once, here, and the properties below hand back the same instances. Goal
    ''' and OptimizationSettings receive Me and reach the model through InnerObject, while the
    ''' groups and constraints collections receive the inner lists themselves.
    ''' </summary>
    Friend Sub New(ByVal p_InnerObject As Main.OptModelInWorkbook)
        m_InnerObject = p_InnerObject
        m_Goal = New OptGoal(Me)
        m_AdjustableCellGroups = New OptAdjustableCellGroups(p_InnerObject.AdjustableCellGroupsInWorkbook)
        m_Constraints = New OptConstraints(p_InnerObject.ConstraintsInWorkbook)
        m_OptimizationSettings = New OptOptimizationSettings(Me)
        m_Results = New OptResults(Me)
    End Sub

    ''' <summary>
    ''' Friend, so parts built with Me, such as OptGoal and OptViewSettings, can reach the workbook
    ''' model while COM clients cannot.
    ''' </summary>
    Friend ReadOnly Property InnerObject() As Main.OptModelInWorkbook
        Get
            Return m_InnerObject
        End Get
    End Property

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Comes from the inner model on each call; this wrapper keeps no workbook reference of its
    ''' own.
    ''' </summary>
    Public ReadOnly Property ExcelWorkbook() As Excel.Workbook
        Get
            Return m_InnerObject.ExcelWorkbook
        End Get
    End Property

    ''' <summary>
    ''' Returns the same OptGoal instance for the life of this wrapper.
    ''' </summary>
    Public ReadOnly Property Goal() As OptGoal
        Get
            Return m_Goal
        End Get
    End Property

    Public ReadOnly Property AdjustableCellGroups() As OptAdjustableCellGroups
        Get
            Return m_AdjustableCellGroups
        End Get
    End Property

    Public ReadOnly Property Constraints() As OptConstraints
        Get
            Return m_Constraints
        End Get
    End Property

    Public ReadOnly Property OptimizationSettings() As OptOptimizationSettings
        Get
            Return m_OptimizationSettings
        End Get
    End Property

    Public ReadOnly Property Results() As OptResults
        Get
            Return m_Results
        End Get
    End Property

End Class

''' <summary>
''' The goal of a model. Every property goes through m_ModelWorkbook.InnerObject.Goal on each call,
''' so changes made to the model elsewhere show up at once and nothing is cached here.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class OptGoal

    Private m_ModelWorkbook As OptModelWorkbook

    Friend Sub New(ByVal ModelWorkbook As OptModelWorkbook)
        m_ModelWorkbook = ModelWorkbook
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Public Property CellToOptimize() As Excel.Range
        Get
            Return m_ModelWorkbook.InnerObject.Goal.CellToOptimize
        End Get
        Set(ByVal value As Excel.Range)
            m_ModelWorkbook.InnerObject.Goal.CellToOptimize = value
        End Set
    End Property

    ''' <summary>
    ''' Crosses to the inner goal by number, as OptEnums sets out: GoalTypeTarget travels as 3 and
    ''' comes back as 3.
    ''' </summary>
    Public Property GoalType() As OptGoalType
        Get
            Return m_ModelWorkbook.InnerObject.Goal.GoalType
        End Get
        Set(ByVal value As OptGoalType)
            m_ModelWorkbook.InnerObject.Goal.GoalType = value
        End Set
    End Property

    Public Property TargetValue() As Double
        Get
            Return m_ModelWorkbook.InnerObject.Goal.TargetValue
        End Get
        Set(ByVal value As Double)
            m_ModelWorkbook.InnerObject.Goal.TargetValue = value
        End Set
    End Property

End Class

''' <summary>
''' All optimization settings of a model in one container; each group is made once.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class OptOptimizationSettings

    ''' <summary>
    ''' Each settings group holds only the model workbook and is built once in the constructor, so
    ''' the getters return the same object every time.
    ''' </summary>
    Private m_Engine As OptEngineSettings
    Private m_Macro As OptMacroSettings
    Private m_Runtime As OptRuntimeSettings
    Private m_EfficientFrontierRuntime As OptEFRuntimeSettings
    Private m_ViewSettings As OptViewSettings

    ''' <summary>
    ''' All five groups get the same OptModelWorkbook, so they all read and write one workbook
    ''' model.
    ''' </summary>
    Friend Sub New(ByVal ModelWorkbook As OptModelWorkbook)
        m_Engine = New OptEngineSettings(ModelWorkbook)
        m_Macro = New OptMacroSettings(ModelWorkbook)
        m_Runtime = New OptRuntimeSettings(ModelWorkbook)
        m_EfficientFrontierRuntime = New OptEFRuntimeSettings(ModelWorkbook)
        m_ViewSettings = New OptViewSettings(ModelWorkbook)
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Public ReadOnly Property Engine() As OptEngineSettings
        Get
            Return m_Engine
        End Get
    End Property

    Public ReadOnly Property Macro() As OptMacroSettings
        Get
            Return m_Macro
        End Get
    End Property

    Public ReadOnly Property Runtime() As OptRuntimeSettings
        Get
            Return m_Runtime
        End Get
    End Property

    Public ReadOnly Property EfficientFrontierRuntime() As OptEFRuntimeSettings
        Get
            Return m_EfficientFrontierRuntime
        End Get
    End Property

    Public ReadOnly Property ViewSettings() As OptViewSettings
        Get
            Return m_ViewSettings
        End Get
    End Property

End Class

''' <summary>
''' The view settings of a model. Both properties go through
''' InnerObject.OptimizationSettings.ViewSettings on each access and store nothing here.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class OptViewSettings

    Private m_ModelWorkbook As OptModelWorkbook

    Friend Sub New(ByVal ModelWorkbook As OptModelWorkbook)
        m_ModelWorkbook = ModelWorkbook
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Public Property MinimizeExcelAtStart() As Boolean
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.ViewSettings.MinimizeExcelAtStart
        End Get
        Set(ByVal value As Boolean)
            m_ModelWorkbook.InnerObject.OptimizationSettings.ViewSettings.MinimizeExcelAtStart = value
        End Set
    End Property

    ''' <summary>
    ''' Crosses by number, so ShowRecalcMoveTo is 2 on both sides.
    ''' </summary>
    Public Property ShowExcelRecalculations() As OptShowExcelRecalculations
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.ViewSettings.ShowExcelRecalculations
        End Get
        Set(ByVal value As OptShowExcelRecalculations)
            m_ModelWorkbook.InnerObject.OptimizationSettings.ViewSettings.ShowExcelRecalculations = value
        End Set
    End Property

End Class
