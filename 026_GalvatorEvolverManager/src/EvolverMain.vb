' Holds the add-in's process-wide state: an enum for where a command came from, two debug
' switches, and module-level references to the application, Excel and helper objects that the
' other classes read directly.
#Region " Imports "

Option Explicit On

Imports Evolver
Imports Galvator.DT.Core
Imports Galvator.DT.Core.UI
Imports Galvator.DT.Core.Interop.MSOffice
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.DT.XLUtil.Interop.MSOffice
Imports Galvator.Evolver.Main
Imports Galvator.Evolver.MainUI
Imports XL = Microsoft.Office.Interop.Excel
Imports XLA = Microsoft.Office.Core

#End Region

Friend Enum CommandSource
    Ribbon
    ContextMenu
    Other
End Enum

Friend Module Globals
    Public Const DEBUG_DISABLE_EXCEL_EVENT_HANDLING As Boolean = False
    Public Const DEBUG_DISABLE_ASYNCHRONOUS_TIMER As Boolean = False

    Public Const PRODUCT_REVISION_VERSION As Integer = 0

    ''' <summary>
    ''' These fields start as Nothing, and the menu and ribbon classes use g_ExcelInterface without
    ''' checking it, so it must be assigned before they run.
    ''' </summary>
    Public g_Application As EvolverApplication
    Public g_DebugLog As DebugLog
    Public g_ExcelApplication As Microsoft.Office.Interop.Excel.Application
    Public g_ExcelInterface As ExcelInterface
    Public g_AsynchronousTimerForm As AsynchronousTimerForm
    Public g_OptimizationRunner As OptimizationRunner

End Module
