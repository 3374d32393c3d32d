''' <summary>
''' Every property reads and writes through m_ModelInWorkbook(True) on each access. Nothing is
''' cached here, so the getters return what the workbook holds.
''' </summary>
Public Class OptEFRuntimeSettingsInWorkbook
    Inherits OptEFRuntimeSettings


    ''' <summary>
    ''' Passes the model to the base constructor and also keeps it typed as OptModelInWorkbook, so
    ''' the overrides below can reach its EFRuntimeSettings_ members.
    ''' </summary>
    Public Sub New(ByVal p_Model As OptModelInWorkbook)
        MyBase.New(p_Model)
        ' MyBase.New has already run when this assignment executes, so any property reached during
        ' the base constructor would find this field still unset.
        m_ModelInWorkbook = p_Model
    End Sub

#Region "Public interface"
    ''' <summary>
    ''' Boolean and enum settings are written without validation; only the numeric settings are
    ''' checked.
    ''' </summary>
    Public Overrides Property EFTrialCountStoppingConditionEnabled() As Boolean
        Get
            ' Each get goes to the workbook, so the next read returns a value that was changed
            ' there by another route.
            Return m_ModelInWorkbook(True).EFRuntimeSettings_TrialCountStoppingConditionEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_ModelInWorkbook(True).EFRuntimeSettings_TrialCountStoppingConditionEnabled = Value
        End Set
    End Property

    Public Overrides Property EFTrialCountPerConstrainingValue() As Double
        Get
            ' Returns whatever the workbook holds, including a value that was stored there without
            ' passing through this setter's validation.
            Return m_ModelInWorkbook(True).EFRuntimeSettings_TrialCountPerConstrainingValue
        End Get
        Set(ByVal Value As Double)
            ' Validation comes before the write, so when it throws the workbook keeps its
            ' previous value.
            EFTrialCountPerConstrainingValue_Validate(Value)
            m_ModelInWorkbook(True).EFRuntimeSettings_TrialCountPerConstrainingValue = Value
        End Set
    End Property

    '---

    Public Overrides Property EFTimeSpanStoppingConditionEnabled() As Boolean
        Get
            Return m_ModelInWorkbook(True).EFRuntimeSettings_TimeSpanStoppingConditionEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_ModelInWorkbook(True).EFRuntimeSettings_TimeSpanStoppingConditionEnabled = Value
        End Set
    End Property

    Public Overrides Property EFTimeSpan() As Double
        Get
            Return m_ModelInWorkbook(True).EFRuntimeSettings_TimeSpan
        End Get
        Set(ByVal Value As Double)
            ' Same order as the other numeric setters: validate first, then write.
            EFTimeSpan_Validate(Value)
            ' EFTimeSpan_Validate sees only the number. The unit is stored by its own setter, so
            ' changing the unit later never rechecks the stored span.
            m_ModelInWorkbook(True).EFRuntimeSettings_TimeSpan = Value
        End Set
    End Property

    Public Overrides Property EFTimeSpanUnit() As OptimizerTimeSpanUnit
        Get
            Return m_ModelInWorkbook(True).EFRuntimeSettings_TimeSpanUnit
        End Get
        Set(ByVal Value As OptimizerTimeSpanUnit)
            ' An OptimizerTimeSpanUnit variable can hold an integer that matches no named member,
            ' and such a value is written as it is.
            m_ModelInWorkbook(True).EFRuntimeSettings_TimeSpanUnit = Value
        End Set
    End Property

    '---

    Public Overrides Property EFProgressStoppingConditionEnabled() As Boolean
        Get
            Return m_ModelInWorkbook(True).EFRuntimeSettings_ProgressStoppingConditionEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_ModelInWorkbook(True).EFRuntimeSettings_ProgressStoppingConditionEnabled = Value
        End Set
    End Property

    Public Overrides Property EFProgressMaxChange() As Double
        Get
            Return m_ModelInWorkbook(True).EFRuntimeSettings_ProgressMaxChange
        End Get
        Set(ByVal Value As Double)
            EFProgressMaxChange_Validate(Value)
            m_ModelInWorkbook(True).EFRuntimeSettings_ProgressMaxChange = Value
        End Set
    End Property

    Public Overrides Property EFProgressMaxChangeIsPercent() As Boolean
        Get
            Return m_ModelInWorkbook(True).EFRuntimeSettings_ProgressMaxChangeIsPercent
        End Get
        Set(ByVal Value As Boolean)
            ' Switching between percent and non-percent leaves the stored EFProgressMaxChange
            ' number as it was and does not validate it again against its new meaning.
            m_ModelInWorkbook(True).EFRuntimeSettings_ProgressMaxChangeIsPercent = Value
        End Set
    End Property

    Public Overrides Property EFProgressTrialCount() As Double
        Get
            Return m_ModelInWorkbook(True).EFRuntimeSettings_ProgressTrialCount
        End Get
        Set(ByVal Value As Double)
            ' This count is typed Double, and EFProgressTrialCount_Validate is its only check, so
            ' whether a fractional or zero count is accepted depends entirely on that method.
            EFProgressTrialCount_Validate(Value)
            m_ModelInWorkbook(True).EFRuntimeSettings_ProgressTrialCount = Value
        End Set
    End Property
#End Region

End Class
