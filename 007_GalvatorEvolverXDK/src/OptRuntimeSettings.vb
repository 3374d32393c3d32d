' Exposes the runtime settings of the wrapped model's optimization settings to COM clients as
' read/write properties. The class holds no values of its own: every getter and setter goes
' straight to m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime, so a change is seen at
' once by any other code sharing that settings object. The settings come as a value (Formula,
' ProgressTrialCount, ProgressMaxChange, TimeSpan, TrialCount) and a Boolean flag with a matching
' StoppingCondition name. Only the two formula setters check their input.
Imports System.Runtime.InteropServices
Imports Galvator.Evolver.Manager

''' <summary>
''' AutoDual makes COM generate a dual interface from the public members, so members marked
''' ComVisible(False) below are left out of what scripts see.
''' </summary>
<ComVisible(True), ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class OptRuntimeSettings

    ''' <summary>
    ''' This is the only state; every property dereferences it, and the constructor stores it
    ''' without a null check, so the instance is usable only with a non-null workbook.
    ''' </summary>
    Private m_ModelWorkbook As OptModelWorkbook

    'This constructor is marked internal so that code outside this
    'assembly cannot create instances of the class.
    Friend Sub New(ByVal ModelWorkbook As OptModelWorkbook)
        m_ModelWorkbook = ModelWorkbook
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)
        ' Ignore - for compatibility with other objects.
    End Sub

    ' GetHashCode, Equals, and ToString are members of the System.Object class.
    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function
    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Public Property Formula() As String
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.Formula
        End Get
        Set(ByVal Value As String)
            ' Rejecting Nothing here means the underlying setting never gets a null through this
            ' wrapper, though an empty string is still passed on unchanged.
            If Value Is Nothing Then
                Throw New ArgumentNullException("value")
            End If
            m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.Formula = Value
        End Set
    End Property
    Public Property FormulaLocal() As String
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.FormulaLocal
        End Get
        Set(ByVal Value As String)
            ' Same guard as Formula; the exception names the parameter "value" rather than the
            ' property.
            If Value Is Nothing Then
                Throw New ArgumentNullException("value")
            End If
            m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.FormulaLocal = Value
        End Set
    End Property
    Public Property FormulaStoppingCondition() As Boolean
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.FormulaStoppingCondition
        End Get
        Set(ByVal Value As Boolean)
            m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.FormulaStoppingCondition = Value
        End Set
    End Property
    ''' <summary>
    ''' No range or sign check is done here; whatever Double is given is handed to the runtime
    ''' settings as is.
    ''' </summary>
    Public Property ProgressMaxChange() As Double
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.ProgressMaxChange
        End Get
        Set(ByVal Value As Double)
            m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.ProgressMaxChange = Value
        End Set
    End Property
    Public Property ProgressMaxChangeIsPercent() As Boolean
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.ProgressMaxChangeIsPercent
        End Get
        Set(ByVal Value As Boolean)
            m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.ProgressMaxChangeIsPercent = Value
        End Set
    End Property
    Public Property ProgressStoppingCondition() As Boolean
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.ProgressStoppingCondition
        End Get
        Set(ByVal Value As Boolean)
            m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.ProgressStoppingCondition = Value
        End Set
    End Property
    Public Property ProgressTrialCount() As Double
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.ProgressTrialCount
        End Get
        Set(ByVal Value As Double)
            m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.ProgressTrialCount = Value
        End Set
    End Property
    Public Property StopOnErrors() As Boolean
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.StopOnErrors
        End Get
        Set(ByVal Value As Boolean)
            m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.StopOnErrors = Value
        End Set
    End Property
    ''' <summary>
    ''' TimeSpan and TimeSpanUnit have independent setters, so changing the unit does not rescale
    ''' the stored number, and setting one does not touch the other.
    ''' </summary>
    Public Property TimeSpan() As Double
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.TimeSpan
        End Get
        Set(ByVal Value As Double)
            m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.TimeSpan = Value
        End Set
    End Property
    Public Property TimeSpanStoppingCondition() As Boolean
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.TimeSpanStoppingCondition
        End Get
        Set(ByVal Value As Boolean)
            m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.TimeSpanStoppingCondition = Value
        End Set
    End Property
    Public Property TimeSpanUnit() As OptTimeSpanUnit
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.TimeSpanUnit
        End Get
        Set(ByVal Value As OptTimeSpanUnit)
            m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.TimeSpanUnit = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored as a Double with no rounding here, so a fractional count such as 2.5 reaches the
    ''' runtime settings unchanged.
    ''' </summary>
    Public Property TrialCount() As Double
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.TrialCount
        End Get
        Set(ByVal Value As Double)
            m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.TrialCount = Value
        End Set
    End Property
    Public Property TrialCountStoppingCondition() As Boolean
        Get
            Return m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.TrialCountStoppingCondition
        End Get
        Set(ByVal Value As Boolean)
            m_ModelWorkbook.InnerObject.OptimizationSettings.Runtime.TrialCountStoppingCondition = Value
        End Set
    End Property
End Class
