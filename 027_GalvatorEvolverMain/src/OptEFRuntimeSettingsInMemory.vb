''' <summary>
''' Holds the efficient-frontier stopping settings of an in-memory model: a trial-count condition
''' with trials per constraining value, a time-span condition with a span and unit, and a progress
''' condition with a maximum change, a percent flag and a trial count. Each getter returns its
''' backing field, and each setter stores the value as given. No validation or range check is
''' applied, and the enabled flags are not coupled to their parameters. The backing fields belong to
''' the OptEFRuntimeSettings base, which the constructor initializes with the model.
''' </summary>
Public Class OptEFRuntimeSettingsInMemory
    Inherits OptEFRuntimeSettings

    Public Sub New(ByVal p_Model As OptModelInMemory)
        MyBase.New(p_Model)
    End Sub

#Region "Public interface"
    Public Overrides Property EFTrialCountStoppingConditionEnabled() As Boolean
        Get
            Return m_EFTrialCountStoppingConditionEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_EFTrialCountStoppingConditionEnabled = Value
        End Set
    End Property

    Public Overrides Property EFTrialCountPerConstrainingValue() As Double
        Get
            Return m_EFTrialCountPerConstrainingValue
        End Get
        Set(ByVal Value As Double)
            m_EFTrialCountPerConstrainingValue = Value
        End Set
    End Property

    '---

    Public Overrides Property EFTimeSpanStoppingConditionEnabled() As Boolean
        Get
            Return m_EFTimeSpanStoppingConditionEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_EFTimeSpanStoppingConditionEnabled = Value
        End Set
    End Property

    Public Overrides Property EFTimeSpan() As Double
        Get
            Return m_EFTimeSpan
        End Get
        Set(ByVal Value As Double)
            m_EFTimeSpan = Value
        End Set
    End Property

    Public Overrides Property EFTimeSpanUnit() As OptimizerTimeSpanUnit
        Get
            Return m_EFTimeSpanUnit
        End Get
        Set(ByVal Value As OptimizerTimeSpanUnit)
            m_EFTimeSpanUnit = Value
        End Set
    End Property

    '---

    Public Overrides Property EFProgressStoppingConditionEnabled() As Boolean
        Get
            Return m_EFProgressStoppingConditionEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_EFProgressStoppingConditionEnabled = Value
        End Set
    End Property

    Public Overrides Property EFProgressMaxChange() As Double
        Get
            Return m_EFProgressMaxChange
        End Get
        Set(ByVal Value As Double)
            m_EFProgressMaxChange = Value
        End Set
    End Property

    Public Overrides Property EFProgressMaxChangeIsPercent() As Boolean
        Get
            Return m_EFProgressMaxChangeIsPercent
        End Get
        Set(ByVal Value As Boolean)
            m_EFProgressMaxChangeIsPercent = Value
        End Set
    End Property

    Public Overrides Property EFProgressTrialCount() As Double
        Get
            Return m_EFProgressTrialCount
        End Get
        Set(ByVal Value As Double)
            m_EFProgressTrialCount = Value
        End Set
    End Property
#End Region

End Class
