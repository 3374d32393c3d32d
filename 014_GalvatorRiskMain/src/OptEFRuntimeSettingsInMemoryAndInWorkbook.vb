' Provides two stores for the efficient frontier run settings. These cover a trial-count stop, a
' time-span stop with its unit, and a progress stop whose maximum change may be a percentage. The
' in-memory class keeps each value in a private field and accepts any value. The workbook class
' reads and writes each value on the model's hidden sheet on every access, so nothing is cached
' between calls. Its setters for the four numeric settings call base-class validators first, while
' the Boolean and unit settings are written as given.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

''' <summary>
''' Until set, each flag reads False, each number 0 and the unit its enum's zero value, since the
''' fields keep their .NET defaults.
''' </summary>
Public Class OptEFRuntimeSettingsInMemory
    Inherits OptEFRuntimeSettings
    Private m_EFTimeSpanUnit As OptimizerTimeSpanUnit
    ''' <summary>
    ''' The trial counts are kept as Double, matching the base property type, alongside the time
    ''' span and the maximum change.
    ''' </summary>
    Private m_EFTrialCountPerConstrainingValue, m_EFTimeSpan, m_EFProgressMaxChange, m_EFProgressTrialCount As Double
    Private m_EFTrialCountStoppingConditionEnabled, m_EFTimeSpanStoppingConditionEnabled, m_EFProgressStoppingConditionEnabled, m_EFProgressMaxChangeIsPercent As Boolean

    Public Sub New(p_Model As OptModelInMemory)
        MyBase.New(p_Model)
    End Sub


    Public Overrides Property EFTrialCountStoppingConditionEnabled As Boolean
        Get
            Return m_EFTrialCountStoppingConditionEnabled
        End Get
        Set(value As Boolean)
            m_EFTrialCountStoppingConditionEnabled = value
        End Set
    End Property

    Public Overrides Property EFTrialCountPerConstrainingValue As Double
        Get
            Return m_EFTrialCountPerConstrainingValue
        End Get
        Set(value As Double)
            ' Unlike the workbook setter, no validator runs here, so any double, negative ones
            ' included, is stored.
            m_EFTrialCountPerConstrainingValue = value
        End Set
    End Property

    Public Overrides Property EFTimeSpanStoppingConditionEnabled As Boolean
        Get
            Return m_EFTimeSpanStoppingConditionEnabled
        End Get
        Set(value As Boolean)
            m_EFTimeSpanStoppingConditionEnabled = value
        End Set
    End Property

    Public Overrides Property EFTimeSpan As Double
        Get
            Return m_EFTimeSpan
        End Get
        Set(value As Double)
            m_EFTimeSpan = value
        End Set
    End Property

    Public Overrides Property EFTimeSpanUnit As OptimizerTimeSpanUnit
        Get
            Return m_EFTimeSpanUnit
        End Get
        Set(value As OptimizerTimeSpanUnit)
            m_EFTimeSpanUnit = value
        End Set
    End Property

    Public Overrides Property EFProgressStoppingConditionEnabled As Boolean
        Get
            Return m_EFProgressStoppingConditionEnabled
        End Get
        Set(value As Boolean)
            m_EFProgressStoppingConditionEnabled = value
        End Set
    End Property

    Public Overrides Property EFProgressMaxChange As Double
        Get
            Return m_EFProgressMaxChange
        End Get
        Set(value As Double)
            ' Stored as given; whether it is a percentage is held separately in
            ' m_EFProgressMaxChangeIsPercent.
            m_EFProgressMaxChange = value
        End Set
    End Property

    Public Overrides Property EFProgressMaxChangeIsPercent As Boolean
        Get
            Return m_EFProgressMaxChangeIsPercent
        End Get
        Set(value As Boolean)
            m_EFProgressMaxChangeIsPercent = value
        End Set
    End Property

    Public Overrides Property EFProgressTrialCount As Double
        Get
            Return m_EFProgressTrialCount
        End Get
        Set(value As Double)
            m_EFProgressTrialCount = value
        End Set
    End Property

End Class

''' <summary>
''' Holds only the model, and every property goes through HiddenSheet(True). A value written to the
''' sheet by any other path is therefore what the next read returns.
''' </summary>
Public Class OptEFRuntimeSettingsInWorkbook
    Inherits OptEFRuntimeSettings
    Private m_ModelInWorkbook As OptModelInWorkbook

    Public Sub New(p_Model As OptModelInWorkbook)
        MyBase.New(p_Model)
        m_ModelInWorkbook = p_Model
    End Sub

    Public Overrides Property EFTrialCountStoppingConditionEnabled As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_TrialCountStoppingConditionEnabled
        End Get
        Set(value As Boolean)
            ' Boolean flags are written to the sheet with no check.
            m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_TrialCountStoppingConditionEnabled = value
        End Set
    End Property

    Public Overrides Property EFTrialCountPerConstrainingValue As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_TrialCountPerConstrainingValue
        End Get
        Set(value As Double)
            ' The validator runs before the write, so if it throws, the sheet keeps its previous
            ' value.
            EFTrialCountPerConstrainingValue_Validate(value)
            m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_TrialCountPerConstrainingValue = value
        End Set
    End Property

    Public Overrides Property EFTimeSpanStoppingConditionEnabled As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_TimeSpanStoppingConditionEnabled
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_TimeSpanStoppingConditionEnabled = value
        End Set
    End Property

    Public Overrides Property EFTimeSpan As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_TimeSpan
        End Get
        Set(value As Double)
            ' Same order as the trial count: validate first, then write to the sheet.
            EFTimeSpan_Validate(value)
            m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_TimeSpan = value
        End Set
    End Property

    Public Overrides Property EFTimeSpanUnit As OptimizerTimeSpanUnit
        Get
            Return m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_TimeSpanUnit
        End Get
        Set(value As OptimizerTimeSpanUnit)
            ' The unit is written unchecked and is independent of the EFTimeSpan value it
            ' qualifies.
            m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_TimeSpanUnit = value
        End Set
    End Property

    Public Overrides Property EFProgressStoppingConditionEnabled As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_ProgressStoppingConditionEnabled
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_ProgressStoppingConditionEnabled = value
        End Set
    End Property

    Public Overrides Property EFProgressMaxChange As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_ProgressMaxChange
        End Get
        Set(value As Double)
            ' Validated before the write, whether or not EFProgressMaxChangeIsPercent is currently
            ' set.
            EFProgressMaxChange_Validate(value)
            m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_ProgressMaxChange = value
        End Set
    End Property

    Public Overrides Property EFProgressMaxChangeIsPercent As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_ProgressMaxChangeIsPercent
        End Get
        Set(value As Boolean)
            ' Stored separately from EFProgressMaxChange, so the two can be set in either order.
            m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_ProgressMaxChangeIsPercent = value
        End Set
    End Property

    Public Overrides Property EFProgressTrialCount As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_ProgressTrialCount
        End Get
        Set(value As Double)
            ' Validated first, like the other numeric settings, then written to the sheet.
            EFProgressTrialCount_Validate(value)
            m_ModelInWorkbook.HiddenSheet(True).EFRuntimeSettings_ProgressTrialCount = value
        End Set
    End Property

End Class
