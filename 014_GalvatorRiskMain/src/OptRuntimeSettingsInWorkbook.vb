Imports Galvator.DT.XLUtil
Partial Public Class OptRuntimeSettingsInWorkbook
    Inherits OptRuntimeSettings

    ''' <summary>
    ''' Every property goes through HiddenSheet(), so reading any runtime setting on a workbook with
    ''' no sheet creates one with defaults.
    ''' </summary>
    Sub New(p_Model As OptModelInWorkbook)
        MyBase.New(p_Model)
        ' Kept with its specific type because every accessor below needs HiddenSheet(), and the
        ' formula properties also need Context and ExcelWorkbook, which are reached through this
        ' field.
        m_ModelInWorkbook = p_Model
    End Sub

    Overrides Property MultiCPUMode As OptimizerMultiCPUMode
        Get
            ' Nothing is cached in this class: each get and set calls HiddenSheet() again, so a
            ' value read here reflects what is on the hidden sheet at that moment.
            Return m_ModelInWorkbook.HiddenSheet().RuntimeSettings_MultiCPUMode
        End Get
        Set(value As OptimizerMultiCPUMode)
            ' Unlike the numeric settings, the mode is written without a validator, so any enum
            ' value is accepted.
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_MultiCPUMode = value
        End Set
    End Property

    Overrides Property MultiCPUCount As Integer
        Get
            Return m_ModelInWorkbook.HiddenSheet().RuntimeSettings_MultiCPUCount
        End Get
        Set(value As Integer)
            ' Validated before writing, so a rejected count leaves the stored value unchanged.
            ' TrialCount, TimeSpan, ProgressMaxChange and ProgressTrialCount follow the same
            ' order.
            OptRuntimeSettings.MultiCPUCount_Validate(value)
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_MultiCPUCount = value
        End Set
    End Property

    Overrides Property SimulationsStopOnProjectedConvergence As Boolean
        Get
            ' Backed by the _V6 field of the hidden sheet.
            Return m_ModelInWorkbook.HiddenSheet().RuntimeSettings_SimulationsStopOnProjectedConvergence_V6
        End Get
        Set(value As Boolean)
            ' The getter and setter both use the _V6 field, so reads and writes stay on the same
            ' stored value.
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_SimulationsStopOnProjectedConvergence_V6 = value
        End Set
    End Property

    Overrides Property TrialCountStoppingCondition As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet().RuntimeSettings_TrialCountStoppingCondition
        End Get
        Set(value As Boolean)
            ' The flag is stored on its own; enabling it does not check or change TrialCount,
            ' whose range is checked only when TrialCount itself is set.
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_TrialCountStoppingCondition = value
        End Set
    End Property

    Overrides Property TrialCount As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet().RuntimeSettings_TrialCount
        End Get
        Set(value As Double)
            OptRuntimeSettings.TrialCount_Validate(value)
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_TrialCount = value
        End Set
    End Property

    Overrides Property TimeSpanStoppingCondition As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet().RuntimeSettings_TimeSpanStoppingCondition
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_TimeSpanStoppingCondition = value
        End Set
    End Property

    Overrides Property TimeSpan As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet().RuntimeSettings_TimeSpan
        End Get
        Set(value As Double)
            OptRuntimeSettings.TimeSpan_Validate(value)
            ' Stored as a bare number alongside TimeSpanUnit; the two are written by separate
            ' setters, so changing the unit does not convert this value.
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_TimeSpan = value
        End Set
    End Property

    Overrides Property TimeSpanUnit As OptimizerTimeSpanUnit
        Get
            Return m_ModelInWorkbook.HiddenSheet().RuntimeSettings_TimeSpanUnit
        End Get
        Set(value As OptimizerTimeSpanUnit)
            ' No validator is called for the unit, in contrast with TimeSpan above.
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_TimeSpanUnit = value
        End Set
    End Property

    Overrides Property ProgressStoppingCondition As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet().RuntimeSettings_ProgressStoppingCondition
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_ProgressStoppingCondition = value
        End Set
    End Property

    Overrides Property ProgressMaxChange As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet().RuntimeSettings_ProgressMaxChange
        End Get
        Set(value As Double)
            OptRuntimeSettings.ProgressMaxChange_Validate(value)
            ' The percent-or-absolute meaning comes from ProgressMaxChangeIsPercent, which is
            ' stored separately and not checked against this value.
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_ProgressMaxChange = value
        End Set
    End Property

    Overrides Property ProgressMaxChangeIsPercent As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet().RuntimeSettings_ProgressMaxChangeIsPercent
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_ProgressMaxChangeIsPercent = value
        End Set
    End Property

    Overrides Property ProgressTrialCount As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet().RuntimeSettings_ProgressTrialCount
        End Get
        Set(value As Double)
            OptRuntimeSettings.ProgressTrialCount_Validate(value)
            ' ProgressTrialCount is checked by its own validator, separate from the one used for
            ' TrialCount.
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_ProgressTrialCount = value
        End Set
    End Property

    Overrides Property FormulaStoppingCondition As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet().RuntimeSettings_FormulaStoppingCondition
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_FormulaStoppingCondition = value
        End Set
    End Property

    ''' <summary>
    ''' Formula and FormulaLocal both read and write the single RuntimeSettings_Formula value;
    ''' because qualification on set and display on get both use the active sheet, text set with one
    ''' sheet active can read back differently when another sheet is active, for example a plain A1
    ''' reference qualified to the sheet that was active at set time.
    ''' </summary>
    Overrides Property Formula As String
        Get
            ' The stored formula is fully qualified US English. It is prepared for display
            ' relative to the sheet that is active at read time, in English form because the first
            ' False means not local.
            Return FormulaUtil.PrepareStoredFormulaForDisplay(m_ModelInWorkbook.Context,
                                                             m_ModelInWorkbook.HiddenSheet().RuntimeSettings_Formula,
                                                             False,
                                                             m_ModelInWorkbook.ExcelWorkbook.ActiveSheet,
                                                             False)
        End Get
        Set(value As String)
            ' Steps run in this order: reject Nothing, check validity, then store. Unqualified
            ' references are qualified against whichever sheet is active when the value is set.
            If value Is Nothing Then Throw New ArgumentNullException("value")
            ' The False argument validates the text as English syntax; local-syntax text belongs
            ' in FormulaLocal, which passes True.
            If Not FormulaUtil.FormulaIsValid(m_ModelInWorkbook.Context, value, False) Then _
                                                                    Throw New ArgumentException("Invalid formula.")
            ' The stored text is the fully qualified US English result, not the input; the
            ' trailing Nothing is passed identically in the FormulaLocal setter.
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_Formula = FormulaUtil.GetFullyQualifiedFormulaInUSEnglishFormat(
                        m_ModelInWorkbook.Context, value, False, m_ModelInWorkbook.ExcelWorkbook.ActiveSheet, Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Reads the same stored value as Formula, shown in local syntax (True).
    ''' </summary>
    Overrides Property FormulaLocal As String
        Get
            ' Only the third argument differs from the Formula getter; the active sheet and the
            ' final False are the same, so the two getters differ in syntax only.
            Return FormulaUtil.PrepareStoredFormulaForDisplay(m_ModelInWorkbook.Context,
                                                             m_ModelInWorkbook.HiddenSheet().RuntimeSettings_Formula,
                                                             True,
                                                             m_ModelInWorkbook.ExcelWorkbook.ActiveSheet,
                                                             False)
        End Get
        Set(value As String)
            ' True marks the input as local syntax. It is converted to US English before storing,
            ' so Formula and FormulaLocal always stay consistent.
            If value Is Nothing Then Throw New ArgumentNullException("value")
            ' Validation uses local syntax here; an invalid formula throws ArgumentException
            ' before the hidden sheet is touched.
            If Not FormulaUtil.FormulaIsValid(m_ModelInWorkbook.Context, value, True) Then _
                                                                    Throw New ArgumentException("Invalid formula.")
            ' Conversion to qualified US English happens here, so the Formula getter afterwards
            ' shows the same formula in English syntax.
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_Formula = FormulaUtil.GetFullyQualifiedFormulaInUSEnglishFormat(
                       m_ModelInWorkbook.Context, value, True, m_ModelInWorkbook.ExcelWorkbook.ActiveSheet, Nothing)
        End Set
    End Property

    Overrides Property StopOnErrors As Boolean
        Get
            ' Plain pass-through to the hidden sheet, with no validation on set.
            Return m_ModelInWorkbook.HiddenSheet().RuntimeSettings_StopOnErrors
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet().RuntimeSettings_StopOnErrors = value
        End Set
    End Property
End Class
