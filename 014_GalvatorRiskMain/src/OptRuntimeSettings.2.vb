Option Strict On
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.XLUtil

''' <summary>
''' Keeps the runtime settings and stopping conditions in the hidden sheet. Every access goes
''' through HiddenSheet, which creates the sheet with user defaults when it is missing.
''' </summary>
Public Class OptRuntimeSettingsInWorkbook
    Inherits OptRuntimeSettings

    Sub New(ByVal p_Model As OptModelInWorkbook)
        MyBase.New(p_Model)
        m_ModelInWorkbook = p_Model
    End Sub

    Protected ReadOnly m_ModelInWorkbook As OptModelInWorkbook

    Public Overrides Property MultiCPUMode As OptimizerMultiCPUMode
        Get
            Return m_ModelInWorkbook.HiddenSheet.RuntimeSettings_MultiCPUMode
        End Get
        Set(value As OptimizerMultiCPUMode)
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_MultiCPUMode = value
        End Set
    End Property

    Public Overrides Property MultiCPUCount As Integer
        Get
            Return m_ModelInWorkbook.HiddenSheet.RuntimeSettings_MultiCPUCount
        End Get
        Set(value As Integer)
            ' Validation runs before the write, so a count it rejects never reaches the sheet.
            OptRuntimeSettings.MultiCPUCount_Validate(value)
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_MultiCPUCount = value
        End Set
    End Property

    Public Overrides Property SimulationsStopOnProjectedConvergence As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet.RuntimeSettings_SimulationsStopOnProjectedConvergence_V6
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_SimulationsStopOnProjectedConvergence_V6 = value
        End Set
    End Property

    Public Overrides Property TrialCountStoppingCondition As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet.RuntimeSettings_TrialCountStoppingCondition
        End Get
        Set(value As Boolean)
            ' Each stopping-condition flag is stored separately from its limit. Turning a flag
            ' off leaves TrialCount as it was.
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_TrialCountStoppingCondition = value
        End Set
    End Property

    Public Overrides Property TrialCount As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet.RuntimeSettings_TrialCount
        End Get
        Set(value As Double)
            ' Held as Double although it is a count. Validated before the write.
            OptRuntimeSettings.TrialCount_Validate(value)
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_TrialCount = value
        End Set
    End Property

    Public Overrides Property TimeSpanStoppingCondition As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet.RuntimeSettings_TimeSpanStoppingCondition
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_TimeSpanStoppingCondition = value
        End Set
    End Property

    Public Overrides Property TimeSpan As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet.RuntimeSettings_TimeSpan
        End Get
        Set(value As Double)
            ' The value alone has no meaning without TimeSpanUnit. Changing the unit does not
            ' rescale TimeSpan.
            OptRuntimeSettings.TimeSpan_Validate(value)
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_TimeSpan = value
        End Set
    End Property

    Public Overrides Property TimeSpanUnit As OptimizerTimeSpanUnit
        Get
            Return m_ModelInWorkbook.HiddenSheet.RuntimeSettings_TimeSpanUnit
        End Get
        Set(value As OptimizerTimeSpanUnit)
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_TimeSpanUnit = value
        End Set
    End Property

    Public Overrides Property ProgressStoppingCondition As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet.RuntimeSettings_ProgressStoppingCondition
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_ProgressStoppingCondition = value
        End Set
    End Property

    Public Overrides Property ProgressMaxChange As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet.RuntimeSettings_ProgressMaxChange
        End Get
        Set(value As Double)
            ' Validated before storing. ProgressMaxChangeIsPercent is stored separately and is
            ' not consulted by this check.
            OptRuntimeSettings.ProgressMaxChange_Validate(value)
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_ProgressMaxChange = value
        End Set
    End Property

    Public Overrides Property ProgressMaxChangeIsPercent As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet.RuntimeSettings_ProgressMaxChangeIsPercent
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_ProgressMaxChangeIsPercent = value
        End Set
    End Property

    Public Overrides Property ProgressTrialCount As Double
        Get
            Return m_ModelInWorkbook.HiddenSheet.RuntimeSettings_ProgressTrialCount
        End Get
        Set(value As Double)
            OptRuntimeSettings.ProgressTrialCount_Validate(value)
            ' Validated before storing, the same as TrialCount.
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_ProgressTrialCount = value
        End Set
    End Property

    Public Overrides Property FormulaStoppingCondition As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet.RuntimeSettings_FormulaStoppingCondition
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_FormulaStoppingCondition = value
        End Set
    End Property

    ''' <summary>
    ''' Formula and FormulaLocal are two views of the single stored RuntimeSettings_Formula.
    ''' Setting either one replaces what the other returns.
    ''' </summary>
    Public Overrides Property Formula As String
        Get
            ' Converted for display relative to the workbook's active sheet at the time of the
            ' read, so the text returned can change with the active sheet.
            Return FormulaUtil.PrepareStoredFormulaForDisplay(CType(m_ModelInWorkbook.Context, AddinContext), m_ModelInWorkbook.HiddenSheet.RuntimeSettings_Formula, False, CType(m_ModelInWorkbook.ExcelWorkbook.ActiveSheet, Worksheet), False)
        End Get
        Set(value As String)
            Const c_IsStoredFormula As Boolean = False
            If value Is Nothing Then
                ' Nothing is rejected outright. An empty string is passed on to FormulaIsValid
                ' to decide.
                Throw New System.ArgumentNullException("value")
            End If
            If Not FormulaUtil.FormulaIsValid(CType(m_ModelInWorkbook.Context, AddinContext), value, c_IsStoredFormula) Then
                Throw New System.ArgumentException("Invalid formula.")
            End If
            ' The conversion is done against the active sheet at the time of the set, so which
            ' sheet is active decides how its references are resolved.
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_Formula = FormulaUtil.GetFullyQualifiedFormulaInUSEnglishFormat(CType(m_ModelInWorkbook.Context, AddinContext), value, c_IsStoredFormula, CType(m_ModelInWorkbook.ExcelWorkbook.ActiveSheet, Worksheet), Nothing)
        End Set
    End Property

    Public Overrides Property FormulaLocal As String
        Get
            Return FormulaUtil.PrepareStoredFormulaForDisplay(CType(m_ModelInWorkbook.Context, AddinContext), m_ModelInWorkbook.HiddenSheet.RuntimeSettings_Formula, True, CType(m_ModelInWorkbook.ExcelWorkbook.ActiveSheet, Worksheet), False)
        End Get
        Set(value As String)
            ' This flag is True here but False in the Formula setter. It is the only
            ' difference between the two validation and conversion calls.
            Const c_IsStoredFormula As Boolean = True
            If value Is Nothing Then
                Throw New System.ArgumentNullException("value")
            End If
            If Not FormulaUtil.FormulaIsValid(CType(m_ModelInWorkbook.Context, AddinContext), value, c_IsStoredFormula) Then
                Throw New System.ArgumentException("Invalid formula.")
            End If
            ' The result is written to the same field as Formula, in the same converted
            ' format.
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_Formula = FormulaUtil.GetFullyQualifiedFormulaInUSEnglishFormat(CType(m_ModelInWorkbook.Context, AddinContext), value, c_IsStoredFormula, CType(m_ModelInWorkbook.ExcelWorkbook.ActiveSheet, Worksheet), Nothing)
        End Set
    End Property

    Public Overrides Property StopOnErrors As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet.RuntimeSettings_StopOnErrors
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet.RuntimeSettings_StopOnErrors = value
        End Set
    End Property
End Class

''' <summary>
''' Keeps the runtime settings in fields. Flags start False, numbers 0 and enums their zero
''' value until assigned.
''' </summary>
Public Class OptRuntimeSettingsInMemory
    Inherits OptRuntimeSettings

    Sub New(ByVal p_Model As OptModelInMemory)
        MyBase.New(p_Model)
    End Sub

    Private m_MultiCPUMode As OptimizerMultiCPUMode

    Public Overrides Property MultiCPUMode As OptimizerMultiCPUMode
        Get
            Return m_MultiCPUMode
        End Get
        Set(value As OptimizerMultiCPUMode)
            m_MultiCPUMode = value
        End Set
    End Property

    Private m_MultiCPUCount As Integer
    Public Overrides Property MultiCPUCount As Integer
        Get
            Return m_MultiCPUCount
        End Get
        Set(value As Integer)
            ' Validated before storing, the same as in the workbook-backed class.
            OptRuntimeSettings.MultiCPUCount_Validate(value)
            m_MultiCPUCount = value
        End Set
    End Property
    Private m_SimulationsStopOnProjectedConvergence As Boolean
    Public Overrides Property SimulationsStopOnProjectedConvergence As Boolean
        Get
            Return m_SimulationsStopOnProjectedConvergence
        End Get
        Set(value As Boolean)
            m_SimulationsStopOnProjectedConvergence = value
        End Set
    End Property

    Private m_TrialCountStoppingCondition As Boolean
    Public Overrides Property TrialCountStoppingCondition As Boolean
        Get
            Return m_TrialCountStoppingCondition
        End Get
        Set(value As Boolean)
            m_TrialCountStoppingCondition = value
        End Set
    End Property

    Private m_TrialCount As Double
    Public Overrides Property TrialCount As Double
        Get
            Return m_TrialCount
        End Get
        Set(value As Double)
            OptRuntimeSettings.TrialCount_Validate(value)
            m_TrialCount = value
        End Set
    End Property

    Private m_TimeSpanStoppingCondition As Boolean
    Public Overrides Property TimeSpanStoppingCondition As Boolean
        Get
            Return m_TimeSpanStoppingCondition
        End Get
        Set(value As Boolean)
            m_TimeSpanStoppingCondition = value
        End Set
    End Property

    Private m_TimeSpan As Double
    Public Overrides Property TimeSpan As Double
        Get
            Return m_TimeSpan
        End Get
        Set(value As Double)
            OptRuntimeSettings.TimeSpan_Validate(value)
            m_TimeSpan = value
        End Set
    End Property

    Private m_TimeSpanUnit As OptimizerTimeSpanUnit
    Public Overrides Property TimeSpanUnit As OptimizerTimeSpanUnit
        Get
            Return m_TimeSpanUnit
        End Get
        Set(value As OptimizerTimeSpanUnit)
            m_TimeSpanUnit = value
        End Set
    End Property

    Private m_ProgressStoppingCondition As Boolean
    Public Overrides Property ProgressStoppingCondition As Boolean
        Get
            Return m_ProgressStoppingCondition
        End Get
        Set(value As Boolean)
            m_ProgressStoppingCondition = value
        End Set
    End Property

    Private m_ProgressMaxChange As Double
    Public Overrides Property ProgressMaxChange As Double
        Get
            Return m_ProgressMaxChange
        End Get
        Set(value As Double)
            OptRuntimeSettings.ProgressMaxChange_Validate(value)
            m_ProgressMaxChange = value
        End Set
    End Property

    Private m_ProgressMaxChangeIsPercent As Boolean
    Public Overrides Property ProgressMaxChangeIsPercent As Boolean
        Get
            Return m_ProgressMaxChangeIsPercent
        End Get
        Set(value As Boolean)
            m_ProgressMaxChangeIsPercent = value
        End Set
    End Property

    Private m_ProgressTrialCount As Double
    Public Overrides Property ProgressTrialCount As Double
        Get
            Return m_ProgressTrialCount
        End Get
        Set(value As Double)
            OptRuntimeSettings.ProgressTrialCount_Validate(value)
            m_ProgressTrialCount = value
        End Set
    End Property

    Private m_FormulaStoppingCondition As Boolean
    Public Overrides Property FormulaStoppingCondition As Boolean
        Get
            Return m_FormulaStoppingCondition
        End Get
        Set(value As Boolean)
            m_FormulaStoppingCondition = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as "", which FormulaLocal returns without translating. Any set adds "=", so
    ''' setting "" stores "=" and the empty state exists only before the first set.
    ''' </summary>
    Private m_Formula As String = ""
    Public Overrides Property Formula As String
        Get
            Return m_Formula
        End Get
        Set(value As String)
            If value Is Nothing Then
                Throw New System.ArgumentNullException("value")
            End If
            ' Example: "A1>5" is stored as "=A1>5", and "=A1>5" is stored unchanged. No
            ' FormulaIsValid check is made here.
            If Not value.StartsWith("=") Then
                value = "=" & value
            End If
            m_Formula = value
        End Set
    End Property

    Public Overrides Property FormulaLocal As String
        Get
            ' Skips translation when nothing has been set yet.
            If Len(m_Formula) = 0 Then
                Return ""
            Else
                ' Translated from the stored form on every read. Nothing local is cached.
                Return m_Model.Context.ExcelLocalization.TranslateFormula(m_Formula, TranslateFormulaMode.StoredFormulaToLocal)
            End If
        End Get
        Set(value As String)
            If value Is Nothing Then
                Throw New System.ArgumentNullException("value")
            End If
            If Not value.StartsWith("=") Then
                ' The "=" is added before translating, so the translator always receives a
                ' formula that starts with "=".
                value = "=" & value
            End If
            ' Only the stored form is kept. A later FormulaLocal read translates it back.
            m_Formula = m_Model.Context.ExcelLocalization.TranslateFormula(value, TranslateFormulaMode.LocalToStoredFormula)
        End Set
    End Property

    Private m_StopOnErrors As Boolean
    Public Overrides Property StopOnErrors As Boolean
        Get
            Return m_StopOnErrors
        End Get
        Set(value As Boolean)
            ' not implemeneted in SDK
            m_StopOnErrors = True
        End Set
    End Property
End Class
