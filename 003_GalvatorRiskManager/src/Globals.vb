Imports Excel = Microsoft.Office.Interop.Excel

Module Globals
    Public Const DEBUG_DISABLE_EXCEL_EVENT_HANDLING As Boolean = False
    Public Const DEBUG_DISABLE_ASYNCHRONOUS_TIMER As Boolean = False

    Public Const PRODUCT_REVISION_VERSION As Integer = 0 ' Vx.0.y

    '   Global variables for RISK Manager
    Public g_Application As RiskApplication
    Public g_DebugLog As Galvator.DT.Core.DebugLog
    Public g_ExcelApplication As Excel.Application
    Public g_ExcelInterface As ExcelInterface
    Public g_Simulation As Simulation
    Public g_Interop As Interop
    Public g_AsynchronousTimerForm As AsynchronousTimerForm

    '   Optimizer interface variables.
    Public g_RISKOptimizer As RISKOptimizerNET


    '   When the query of whether we should read information
    '      from the workbook has been answered, these are reset.
    '   While set, the settings are loaded without asking.
    Public g_SuppressLoadSimulationSettingsQuery As Boolean = True
    ''' <summary>
    ''' Both flags start True, so the first workbook opened loads its settings without a prompt.
    ''' </summary>
    Public g_SuppressLoadWhatIfAnalysisSettingsQuery As Boolean = True

End Module
