Imports Galvator.DT.XLUtil
Partial Public Class OptRuntimeSettingsInMemory
    Inherits OptRuntimeSettings

    ''' <summary>
    ''' Setters here store values as given. The count, span, change and trial-count validators are
    ''' called only by the workbook form.
    ''' </summary>
    Sub New(p_Model As OptModelInMemory)
        ' FormulaLocal later reaches the localization service through m_Model.Context, so reading
        ' or writing it needs that context to be available.
        MyBase.New(p_Model)
    End Sub

    Overrides Property MultiCPUMode As OptimizerMultiCPUMode
        Get
            Return m_MultiCPUMode
        End Get
        Set(value As OptimizerMultiCPUMode)
            ' Stored without a check, so any value of the enum type, even one outside its named
            ' members, is kept as given.
            m_MultiCPUMode = value
        End Set
    End Property

    Overrides Property MultiCPUCount As Integer
        Get
            Return m_MultiCPUCount
        End Get
        Set(value As Integer)
            ' No range check here: zero or a negative count is stored and returned unchanged,
            ' whereas the workbook version rejects values through MultiCPUCount_Validate.
            m_MultiCPUCount = value
        End Set
    End Property

    Overrides Property SimulationsStopOnProjectedConvergence As Boolean
        Get
            Return m_SimulationsStopOnProjectedConvergence
        End Get
        Set(value As Boolean)
            m_SimulationsStopOnProjectedConvergence = value
        End Set
    End Property

    Overrides Property TrialCountStoppingCondition As Boolean
        Get
            Return m_TrialCountStoppingCondition
        End Get
        Set(value As Boolean)
            m_TrialCountStoppingCondition = value
        End Set
    End Property

    Overrides Property TrialCount As Double
        Get
            Return m_TrialCount
        End Get
        Set(value As Double)
            ' Held as a Double, so a fractional count such as 2500.5 is kept exactly as given; the
            ' TrialCountStoppingCondition flag is a separate field and this setter does not change
            ' it.
            m_TrialCount = value
        End Set
    End Property

    Overrides Property TimeSpanStoppingCondition As Boolean
        Get
            Return m_TimeSpanStoppingCondition
        End Get
        Set(value As Boolean)
            m_TimeSpanStoppingCondition = value
        End Set
    End Property

    Overrides Property TimeSpan As Double
        Get
            Return m_TimeSpan
        End Get
        Set(value As Double)
            ' The number and TimeSpanUnit are independent fields, so changing the unit afterwards
            ' does not rescale this value; a span of 30 reads as 30 in whichever unit is set.
            m_TimeSpan = value
        End Set
    End Property

    Overrides Property TimeSpanUnit As OptimizerTimeSpanUnit
        Get
            Return m_TimeSpanUnit
        End Get
        Set(value As OptimizerTimeSpanUnit)
            m_TimeSpanUnit = value
        End Set
    End Property

    Overrides Property ProgressStoppingCondition As Boolean
        Get
            Return m_ProgressStoppingCondition
        End Get
        Set(value As Boolean)
            m_ProgressStoppingCondition = value
        End Set
    End Property

    Overrides Property ProgressMaxChange As Double
        Get
            Return m_ProgressMaxChange
        End Get
        Set(value As Double)
            ' How this number is read depends on ProgressMaxChangeIsPercent, which is stored
            ' separately, so flipping that flag later does not convert the stored amount.
            m_ProgressMaxChange = value
        End Set
    End Property

    Overrides Property ProgressMaxChangeIsPercent As Boolean
        Get
            Return m_ProgressMaxChangeIsPercent
        End Get
        Set(value As Boolean)
            m_ProgressMaxChangeIsPercent = value
        End Set
    End Property

    Overrides Property ProgressTrialCount As Double
        Get
            Return m_ProgressTrialCount
        End Get
        Set(value As Double)
            ' Kept apart from TrialCount, so the progress window and the overall trial limit can
            ' hold different values without affecting each other.
            m_ProgressTrialCount = value
        End Set
    End Property

    Overrides Property FormulaStoppingCondition As Boolean
        Get
            Return m_FormulaStoppingCondition
        End Get
        Set(value As Boolean)
            m_FormulaStoppingCondition = value
        End Set
    End Property

    ''' <summary>
    ''' Held in English form with a leading "=". It is empty until set, and Formula and FormulaLocal
    ''' share this one field.
    ''' </summary>
    Dim m_Formula As String = ""
    Overrides Property Formula As String
        Get
            Return m_Formula
        End Get
        Set(value As String)
            ' Adds "=" when missing. For example, "A1>5" is stored as "=A1>5", while "=A1>5" is
            ' stored unchanged.
            If value Is Nothing Then Throw New ArgumentNullException("value")
            If Not value.StartsWith("=") Then value = "=" + value
            ' An empty input is stored as "=" because it does not start with "="; its length is
            ' then 1, so FormulaLocal will pass it to the translator instead of taking the empty
            ' shortcut.
            m_Formula = value
        End Set
    End Property

    Overrides Property FormulaLocal As String
        Get
            ' An empty formula returns "" without going through translation.
            If Len(m_Formula) = 0 Then Return ""
            ' Translation runs on every read and the result is not kept, so the local text follows
            ' the localization settings of the context at read time.
            Return m_Model.Context.ExcelLocalization.TranslateFormula(m_Formula, TranslateFormulaMode.USToLocal)
        End Get
        Set(value As String)
            If value Is Nothing Then Throw New ArgumentNullException("value")
            ' The "=" is added before translation to English, so the translator always receives a
            ' formula-shaped string.
            If Not value.StartsWith("=") Then value = "=" + value
            ' Only the translated English text is stored, so a later Formula read returns the
            ' translator's output rather than the local text that was passed in.
            m_Formula = m_Model.Context.ExcelLocalization.TranslateFormula(value, TranslateFormulaMode.LocalToUS)
        End Set
    End Property

    Overrides Property StopOnErrors As Boolean
        Get
            Return m_StopOnErrors
        End Get
        Set(value As Boolean)
            m_StopOnErrors = value
        End Set
    End Property
End Class
