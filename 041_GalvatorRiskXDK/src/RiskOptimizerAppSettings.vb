Option Explicit On
Option Strict On

Imports Galvator.Risk.Main

''' <summary>
'''   Contains all Optimizer settings in one container.
''' </summary>
''' <threadsafety static="true" instance="false"/>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class RiskOptimizerSettings
    ''' <summary>
    '''   Constructor for the Optimizer Settings Group.
    ''' </summary>
    ''' <remarks>
    '''   Remark for the Friend Sub New Method.
    ''' </remarks>
    ''' <param name="ModelWorkbook">
    '''   The workbook to initialize at construction.
    ''' </param>
    Friend Sub New(ByVal ModelWorkbook As RiskOptimizerModelWorkbook)
        ' The same workbook instance is handed to every settings group built below, so all
        ' four groups address one model.
        m_ModelWorkbook = ModelWorkbook

        ' Make sure we have a corresponding group object.
        m_EngineSettings = New RiskOptimizerEngineSettings(m_ModelWorkbook)
        ' Each group is created once here, and the properties below return these same
        ' instances on every access. Script code holding a group object therefore sees later
        ' changes made through any other reference to it.
        m_MacroSettings = New RiskOptimizerMacroSettings(m_ModelWorkbook)
        m_RuntimeSettings = New RiskOptimizerRuntimeSettings(m_ModelWorkbook)
        m_EfficientFrontierRuntimeSettings = New RiskOptimizerEFRuntimeSettings(m_ModelWorkbook)
    End Sub

    ''' <summary>
    '''   Used internally by the XDK. Do not call or reference this method in your code.
    ''' </summary>
    ''' <remarks>
    '''   As of @RISK 5.5, obsolete property - is reserved for future use.
    ''' </remarks>
    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    ''' <summary>
    '''   Used internally by the XDK. Do not call this method in your code.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Overrides Function GetHashCode() As Integer
        ' Hidden from COM. It keeps the reference-based hash from Object, so wrappers over the
        ' same workbook hash differently.
        Return MyBase.GetHashCode()
    End Function
    ''' <summary>
    '''   Used internally by the XDK. Do not call or reference this method in your code.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Equality is reference identity. Two RiskOptimizerSettings objects built over the
        ' same workbook are not equal.
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    '''   Provides access to the model engine settings.
    ''' </summary>
    Public ReadOnly Property Engine() As RiskOptimizerEngineSettings
        Get
            ' Returns the instance built in the constructor, not a new object per call.
            Return m_EngineSettings
        End Get
    End Property

    ''' <summary>
    '''   Provides access to the macro settings.
    ''' </summary>
    Public ReadOnly Property Macro() As RiskOptimizerMacroSettings
        Get
            Return m_MacroSettings
        End Get
    End Property

    ''' <summary>
    '''   Provides access to the runtime settings.
    ''' </summary>
    Public ReadOnly Property Runtime() As RiskOptimizerRuntimeSettings
        Get
            Return m_RuntimeSettings
        End Get
    End Property

    ''' <summary>
    '''   Provides access to the Efficient Frontier runtime settings.
    ''' </summary>
    Public ReadOnly Property EfficientFrontierRuntime() As RiskOptimizerEFRuntimeSettings
        Get
            Return m_EfficientFrontierRuntimeSettings
        End Get
    End Property

    ''' <summary>
    ''' Assigned only in the constructor and never replaced in this class.
    ''' </summary>
    Private m_ModelWorkbook As RiskOptimizerModelWorkbook
    Private m_EngineSettings As RiskOptimizerEngineSettings
    Private m_MacroSettings As RiskOptimizerMacroSettings
    Private m_RuntimeSettings As RiskOptimizerRuntimeSettings
    Private m_EfficientFrontierRuntimeSettings As RiskOptimizerEFRuntimeSettings
End Class

''' <summary>
'''   Contains all runtime related settings in one container.
''' </summary>
''' <threadsafety static="true" instance="false"/>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class RiskOptimizerRuntimeSettings
    ''' <summary>
    '''   Constructor for the "Runtime Settings Group".
    ''' </summary>
    ''' <remarks>
    '''   Remark for the Friend Sub New Method.
    ''' </remarks>
    ''' <param name="ModelWorkbook">
    '''   The workbook to initialize at construction.
    ''' </param>
    Friend Sub New(ByVal ModelWorkbook As RiskOptimizerModelWorkbook)
        ' Only the workbook reference is kept. Every property below reads or writes through
        ' InnerObject on each call, so values always reflect the model's current state rather
        ' than a copy taken here.
        m_ModelWorkbook = ModelWorkbook
    End Sub

    ''' <summary>
    '''   Used internally by the XDK. Do not call or reference this method in your code.
    ''' </summary>
    ''' <remarks>
    '''   As of @RISK 5.5, obsolete property - is reserved for future use.
    ''' </remarks>
    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    ''' <summary>
    '''   Used internally by the XDK. Do not call this method in your code.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function
    ''' <summary>
    '''   Used internally by the XDK. Do not call or reference this method in your code.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    '''   Specifies the MultiCPU mode.
    ''' </summary>
    Public Property MultiCPUMode() As RiskOptimizerMultiCPUMode
        Get
            ' InnerObject must be an OptModel, or DirectCast throws InvalidCastException. A
            ' workbook passed as Nothing fails on first property access, not at construction.
            Return CType(DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.MultiCPUMode, RiskOptimizerMultiCPUMode)
        End Get
        Set(ByVal Value As RiskOptimizerMultiCPUMode)
            ' No check happens in this class, so an enum value outside the defined members is
            ' passed on unchanged.
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.MultiCPUMode = CType(Value, OptimizerMultiCPUMode)
        End Set
    End Property

    ''' <summary>
    '''   Specifies if multiple CPUs should be used.
    ''' </summary>
    Public Property MultiCPUCount() As Integer
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.MultiCPUCount
        End Get
        Set(ByVal Value As Integer)
            ' No range check here. Zero or negative counts are passed on as given.
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.MultiCPUCount = Value
        End Set
    End Property

    ''' <summary>
    '''   Specifies if the simulations should stop on projected convergence.
    ''' </summary>
    Public Property SimulationsStopOnProjectedConvergence() As Boolean
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.SimulationsStopOnProjectedConvergence
        End Get
        Set(ByVal Value As Boolean)
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.SimulationsStopOnProjectedConvergence = Value
        End Set
    End Property

    ''' <summary>
    '''   Specifies if the trials should be limited by a trial count.
    ''' </summary>
    Public Property TrialCountStoppingCondition() As Boolean
        Get
            ' This flag and TrialCount are separate settings, so assigning TrialCount alone
            ' does not turn this stopping condition on.
            Return DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.TrialCountStoppingCondition
        End Get
        Set(ByVal Value As Boolean)
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.TrialCountStoppingCondition = Value
        End Set
    End Property

    ''' <summary>
    '''   Specifies the number of trials.
    ''' </summary>
    Public Property TrialCount() As Double
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.TrialCount
        End Get
        Set(ByVal Value As Double)
            ' Typed Double, so a fractional count is passed on unchanged rather than rounded
            ' here.
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.TrialCount = Value
        End Set
    End Property

    ''' <summary>
    '''   Specifies if the trials should be limited by a time span.
    ''' </summary>
    Public Property TimeSpanStoppingCondition() As Boolean
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.TimeSpanStoppingCondition
        End Get
        Set(ByVal Value As Boolean)
            ' Independent of TimeSpan; setting a span does not enable this condition.
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.TimeSpanStoppingCondition = Value
        End Set
    End Property

    ''' <summary>
    '''   Specifies the length of time.
    ''' </summary>
    Public Property TimeSpan() As Double
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.TimeSpan
        End Get
        Set(ByVal Value As Double)
            ' The number has meaning only together with TimeSpanUnit. Changing the unit
            ' without changing this value changes the effective limit.
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.TimeSpan = Value
        End Set
    End Property

    ''' <summary>
    '''   Specifies the unit of time.  All are applicable too all stopping conditions.
    ''' </summary>
    Public Property TimeSpanUnit() As RiskOptimizerTimeSpanUnit
        Get
            Return CType(DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.TimeSpanUnit, RiskOptimizerTimeSpanUnit)
        End Get
        Set(ByVal Value As RiskOptimizerTimeSpanUnit)
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.TimeSpanUnit = CType(Value, OptimizerTimeSpanUnit)
        End Set
    End Property

    ''' <summary>
    '''   Specifies if the trials should be limited by a lack of progress.
    ''' </summary>
    Public Property ProgressStoppingCondition() As Boolean
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.ProgressStoppingCondition
        End Get
        Set(ByVal Value As Boolean)
            ' Independent of ProgressMaxChange and ProgressTrialCount; those values are kept
            ' even while this flag is off.
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.ProgressStoppingCondition = Value
        End Set
    End Property

    ''' <summary>
    '''   Specifies the "Max Change".
    ''' </summary>
    Public Property ProgressMaxChange() As Double
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.ProgressMaxChange
        End Get
        Set(ByVal Value As Double)
            ' Whether this is a percentage or an absolute change is decided by
            ' ProgressMaxChangeIsPercent. Set both together to get the intended threshold.
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.ProgressMaxChange = Value
        End Set
    End Property

    ''' <summary>
    '''   Specifies if the "Max Change" is specified in "Percent".
    ''' </summary>
    Public Property ProgressMaxChangeIsPercent() As Boolean
        Get
            Return (DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.ProgressMaxChangeIsPercent)
        End Get
        Set(ByVal Value As Boolean)
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.ProgressMaxChangeIsPercent = Value
        End Set
    End Property

    ''' <summary>
    '''   Specifies the "Trial Count".
    ''' </summary>
    Public Property ProgressTrialCount() As Double
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.ProgressTrialCount
        End Get
        Set(ByVal Value As Double)
            ' A separate setting from TrialCount above; changing one does not affect the
            ' other.
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.ProgressTrialCount = Value
        End Set
    End Property

    ''' <summary>
    '''   Specifies whether the formula is applied on a stopping condition.
    ''' </summary>
    Public Property FormulaStoppingCondition() As Boolean
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.FormulaStoppingCondition
        End Get
        Set(ByVal Value As Boolean)
            ' Turning this on does not check that Formula holds anything; the formula text is
            ' set separately.
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.FormulaStoppingCondition = Value
        End Set
    End Property

    ''' <summary>
    '''   Specifies the stopping condition formula. All references must be local.
    ''' </summary>
    Public Property Formula() As String
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.Formula
        End Get
        Set(ByVal value As String)
            ' Nothing is rejected before it reaches the model. An empty string is not rejected
            ' and is passed on.
            If (value Is Nothing) Then
                Throw New ArgumentNullException("value")
            End If
            ' Formula and FormulaLocal have separate setters, and no translation between the
            ' two happens in this class.
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.Formula = value
        End Set
    End Property

    ''' <summary>
    '''   Formula string expressed in the language of the model.
    ''' </summary>
    Public Property FormulaLocal() As String
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.FormulaLocal
        End Get
        Set(ByVal value As String)
            ' Same rule as Formula: Nothing throws ArgumentNullException, while an empty
            ' string is accepted.
            If (value Is Nothing) Then
                Throw New ArgumentNullException("value")
            End If
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.FormulaLocal = value
        End Set
    End Property

    ''' <summary>
    '''   If true, Errors will stop the simulation; else they will be counted and simulation will continue.
    ''' </summary>
    Public Property StopOnErrors() As Boolean
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.StopOnErrors
        End Get
        Set(ByVal Value As Boolean)
            ' When false, errors are counted and the run continues rather than stopping.
            DirectCast(m_ModelWorkbook.InnerObject, OptModel).OptimizationSettings.Runtime.StopOnErrors = Value
        End Set
    End Property

    ''' <summary>
    ''' Set only in the constructor; every property dereferences it.
    ''' </summary>
    Private m_ModelWorkbook As RiskOptimizerModelWorkbook
End Class
