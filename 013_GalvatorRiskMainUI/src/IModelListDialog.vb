' Defines what a model list dialog must offer to the code that drives it. The dialog raises events
' for user actions: changing display mode or default headings, focusing an item, editing or
' deleting, locking, collecting, correlating, categorizing or multi-way inputs, toggling the
' issues view and requesting reports. The driver reads the selected indices and the configuration
' through properties. It pushes changes back through UpdateDialogState and the report methods.
' Each focus event carries one index, while each Selected…Indices property returns a whole
' sequence.
Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports Galvator.DT.Reporting

Imports MSO = Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Interface IModelListDialog

#Region "Events"

    Event DisplayTableSettingsDialog()

    Event DisplayModeChanged(ByVal p_DisplayMode As ModelListDialogDisplayMode)

    Event DefaultInputCategoryTypeChanged(ByVal p_HeadingType As HeadingType)

    Event DefaultOutputRangeTypeChanged(ByVal p_HeadingType As HeadingType)

    Event GenerateReportRequested(ByVal p_ReportType As ReportDestinationType)

    Event FocusInputChanged(ByVal p_Index As Integer)

    Event FocusOutputChanged(ByVal p_Index As Integer)

    Event FocusCorrInstanceChanged(ByVal p_Index As Integer)

    Event FocusStatFunctionChanged(ByVal p_Index As Integer)

    ''' <summary>
    ''' These three requests carry the current display mode, so one handler can tell which list the
    ''' request applies to.
    ''' </summary>
    Event EditModeEntered(ByVal p_DisplayMode As ModelListDialogDisplayMode)

    Event EditFunctionRequested(ByVal p_DisplayMode As ModelListDialogDisplayMode)

    Event DeleteRequested(ByVal p_DisplayMode As ModelListDialogDisplayMode)

    ''' <summary>
    ''' One event serves both directions: True locks the inputs and False unlocks them, as with the
    ''' collect and multi-way events below.
    ''' </summary>
    Event LockInputsRequested(ByVal p_IsLocking As Boolean)

    Event CollectInputsRequested(ByVal p_IsCollecting As Boolean)

    Event CorrelateInputsRequested(ByVal p_CorrelationMethod As CorrelationMethod)

    Event UncorrelateInputsRequested()

    Event CategorizeInputsRequested()

    Event IssuesViewChanged(ByVal p_DebugViewEnabled As Boolean)

    ''' <summary>
    ''' p_Result is ByRef, so a handler writes its answer and the dialog reads it after RaiseEvent
    ''' returns. With no handler attached, it keeps whatever value the dialog set before raising.
    ''' </summary>
    Event CheckIfRangeIsInSRAModel(p_Range As Excel.Range, ByRef p_Result As Boolean)

    Event MultiWayInputsRequested(ByVal p_IsMultiWay As Boolean)

#End Region

#Region "Properties"

    ReadOnly Property DialogConfiguration() As ModelListDialogConfiguration

    ReadOnly Property SelectedInputIndices() As IEnumerable(Of Integer)

    ReadOnly Property SelectedOutputIndices() As IEnumerable(Of Integer)

    ReadOnly Property SelectedStatFunctionIndices() As IEnumerable(Of Integer)

    ReadOnly Property SelectedCorrInstanceIndices() As IEnumerable(Of Integer)

    Property IssuesViewEnabled() As Boolean

#End Region

#Region "Method Interface Functions"

    Sub UpdateDialogState()

    Sub GenerateReport(ByVal p_Report As Report, ByVal p_ExportActiveTableOnly As Boolean)

    Sub GenerateSwapReport(ByVal p_Report As Report, ByVal p_ReportTypes As IEnumerable(Of FunctionSwapReportType), ByVal p_Workbook As String)

    ''' <summary>
    ''' When p_IsStatusBarFormat is omitted it is False, so the message comes back in its ordinary
    ''' form.
    ''' </summary>
    Function GetInputErrorMessage(ByVal p_Input As ModelInput, Optional p_IsStatusBarFormat As Boolean = False) As String

#End Region


End Interface
