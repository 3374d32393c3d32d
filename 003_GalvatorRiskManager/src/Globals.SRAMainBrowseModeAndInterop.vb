' Declares the shared SRA entry object, a browse-mode enumeration and a COM-visible class that COM
' callers use to reach this component. Interop keeps no state of its own. Each member forwards to
' module-level globals such as the Excel interface, the application context, the simulation and
' the optimizer, and returns the result in COM-friendly types like Int32, Int16, Boolean or
' Object. Many members check the Excel interface or the context for Nothing and return a fixed
' fallback, so callers can query state while the application is starting or shutting down; the
' rest assume those globals exist. Array and ByRef parameters carry data both ways, as in the
' linked-fit update, which reads and rewrites a caller-supplied two-dimensional string table.
Imports System.Runtime.InteropServices
Imports Galvator.Risk.Main
Imports Galvator.Risk.Optimization
Imports Galvator.Risk.Progress
Imports Galvator.Risk.ResultsDB
Imports Galvator.Risk.SRA


Partial Public Module Globals

#Region "Internal Objects"

#Region "Excel Interface objects"

       ''' <summary>
       ''' SRACalculate below dereferences this without a check, so it has to be set before that
       ''' call.
       ''' </summary>
       Public g_SRAMain As SRAMain
#End Region

#End Region

End Module

#Region "Misc Classes"

   Public Class BrowseMode
       ''' <summary>
       ''' None is the first member, so its value is 0, the default for an uninitialised ModeType
       ''' field.
       ''' </summary>
       Public Enum ModeType
           None
           Browsing
           RiskyCell
           CorrelationCoefficient
       End Enum
   End Class

#End Region

   ''' <summary>
   ''' AutoDispatch exposes the members through late-bound IDispatch only, so COM callers resolve
   ''' names at run time. The Friend constructor means COM clients cannot create an instance
   ''' themselves and must be given one.
   ''' </summary>
   <ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDispatch)> _
Public Class Interop

       Friend Sub New()
           g_DebugLog.WriteText("Created Galvator.Risk.Manager.Interop", False)
       End Sub

       ''' <summary>
       ''' The arguments are swapped on the way through: the second parameter is the String and the
       ''' first is the String array. DirectCast demands exactly those runtime types, so any other
       ''' type raises InvalidCastException to the caller.
       ''' </summary>
       Public Function FunctionSwapPreviewCallback(ByVal p_Param1 As Object, ByVal p_Param2 As Object) As Object
           Return Galvator.Risk.Manager.FunctionSwapCommands.FunctionSwapPreviewCallback(DirectCast(p_Param2, String), DirectCast(p_Param1, String()))
       End Function
       ''' <summary>
       ''' Does nothing while the Excel interface is absent rather than raising an error to the COM
       ''' caller, the same guard used by the browsing and mode members below.
       ''' </summary>
       Public Sub UpdateInterface(Optional ByVal p_UpdateOpenWindows As Boolean = True, _
                                   Optional ByVal p_IncludeAsyncRibbonRefresh As Boolean = True, _
                                   Optional ByVal p_DoNotRecalculateExcel As Boolean = False)
           If (g_ExcelInterface Is Nothing) Then Exit Sub

           g_ExcelInterface.Update(p_UpdateOpenWindows, p_IncludeAsyncRibbonRefresh, p_DoNotRecalculateExcel)
       End Sub

       Public Sub StartBrowsingResults()
           If (g_ExcelInterface Is Nothing) Then Exit Sub

           ' Browsing can start only from standard operation or while already browsing; any other
           ' mode throws. The results check comes second, so a wrong mode is reported even when no
           ' results exist.
           If (g_ExcelInterface.UIMode <> Main.InterfaceMode.StandardOperation And g_ExcelInterface.UIMode <> Main.InterfaceMode.BrowsingResults) Then _
             Throw New Exception("Unable to browse result in current application state.")
           If (g_Simulation.Results Is Nothing) Then _
             Throw New Exception("There are no @RISK results to browse.")

           g_ExcelInterface.StartBrowsingResults()
       End Sub
       Public Sub StopBrowsingResults()
           If (g_ExcelInterface Is Nothing) Then Exit Sub

           g_ExcelInterface.StopBrowsingResults(False)
       End Sub

       Public ReadOnly Property InterfaceMode() As Int32
           Get
               ' With no Excel interface the mode is reported as ApplicationTerminating, converted
               ' to its integer like the normal path, so callers still receive a defined mode
               ' value.
               If (g_ExcelInterface Is Nothing) Then _
                 Return CInt(Main.InterfaceMode.ApplicationTerminating)

               Return CInt(g_ExcelInterface.UIMode)
           End Get
       End Property
       ''' <summary>
       ''' The integer is passed on unchanged; nothing here checks that it matches a defined mode.
       ''' </summary>
       Public Sub SetInterfaceMode(ByVal p_NewMode As Int32, ByVal p_DoNotRecalculateExcel As Boolean)
           If (g_ExcelInterface Is Nothing) Then Exit Sub

           g_ExcelInterface.SetUIMode(p_NewMode, p_DoNotRecalculateExcel)
       End Sub

       Public Property DisableEvents() As Boolean
           Get
               ' Reads as False and ignores writes when there is no Excel interface.
               If (g_ExcelInterface Is Nothing) Then _
                 Return False
               Return g_ExcelInterface.DisableEvents
           End Get
           Set(ByVal value As Boolean)
               If (g_ExcelInterface Is Nothing) Then Exit Property
               g_ExcelInterface.DisableEvents = value
           End Set
       End Property

       ''' <summary>
       ''' These two properties and DisplayAlerts go straight to g_Context with no Nothing check,
       ''' unlike HVars and the properties after it, so they need the context to exist.
       ''' </summary>
       Public Property AppEnabledState() As DT.CoreUI.AppEnabledState
           Get
               Return g_Context.AppEnabledState
           End Get
           Set(ByVal value As DT.CoreUI.AppEnabledState)
               g_Context.AppEnabledState = value
           End Set
       End Property

       Public ReadOnly Property MultipleCPUMaxCount() As Integer
           Get
               Return g_Context.MultipleCPUMaxCount
           End Get
       End Property

       Public ReadOnly Property MultipleCPURecommendedCount() As Integer
           Get
               Return g_Context.MultipleCPURecommendedCount
           End Get
       End Property

       ''' <summary>
       ''' The four translation methods differ only in direction and in whether the full or the
       ''' simple translator of the context's Excel localization is used.
       ''' </summary>
       Public Function TranslateFormulaLocalToUS(ByVal p_SourceFormula As String) As String
           Return g_Context.ExcelLocalization.TranslateFormula(p_SourceFormula, DT.XLUtil.TranslateFormulaMode.LocalToUS)
       End Function

       Public Function TranslateFormulaUSToLocal(ByVal p_SourceFormula As String) As String
           Return g_Context.ExcelLocalization.TranslateFormula(p_SourceFormula, DT.XLUtil.TranslateFormulaMode.USToLocal)
       End Function

       Public Function TranslateFormulaLocalToUSSimple(ByVal p_SourceFormula As String) As String
           Return g_Context.ExcelLocalization.TranslateSimpleFormula(p_SourceFormula, DT.XLUtil.TranslateFormulaMode.LocalToUS)
       End Function

       Public Function TranslateFormulaUSToLocalSimple(ByVal p_SourceFormula As String) As String
           Return g_Context.ExcelLocalization.TranslateSimpleFormula(p_SourceFormula, DT.XLUtil.TranslateFormulaMode.USToLocal)
       End Function

       Public Sub RunningSimulationUpdate()
           g_Simulation.RunningSimulationUpdate()
       End Sub

       Public Sub AdvToolsBetweenSimulationsCallback()
           AdvancedToolsCommands.BetweenSimulationCallback()
       End Sub

       Public Function UnprotectSheet(p_WorkbookName As String, p_WorksheetName As String) As Boolean
           ' Any exception is caught here and the result is False.
           Try
               Return g_Context.ProtectedSheetManager.UnprotectSheetByName(p_WorkbookName, p_WorksheetName)
           Catch ex As Exception
               Return False
           End Try
       End Function

       Public Function UnprotectWorkbook(p_WorkbookName As String) As Boolean
           ' Any exception is caught here and the result is True: an unprotected workbook throws.
           Try
               Return g_Context.ProtectedWorkbookManager.UnprotectWorkbookByName(p_WorkbookName)
           Catch ex As Exception
               Return True
           End Try
       End Function

       ''' <summary>
       ''' Unlike the two unprotect methods above, this one has no exception handling, so failures
       ''' reach the caller.
       ''' </summary>
       Public Function UnprotectAuxiliaryCells(p_ProtectedCells() As Microsoft.Office.Interop.Excel.Range) As Boolean
           Return g_Context.ProtectedSheetManager.HandleProtectedCellArray(p_ProtectedCells)
       End Function

       ''' <summary>
       ''' The table is one-based in both dimensions: the first index picks a field (1 cell address,
       ''' 2 fit name, 3 selector, 4 extra, 5 stripped function, 6 remove flag) and the second picks
       ''' the link. Results go back into the same array because casting to String(,) does not copy
       ''' it; an array of any other element type makes the cast throw, which the Catch reports.
       ''' </summary>
       Public Function UpdateLinkedFits(ByRef p_InfoArray As Object) As Boolean
           Try
               g_DebugLog.WriteText("UpdateLinkedFits", True)

               Dim xdata(,) As String = CType(p_InfoArray, String(,))
               ' Index 0 is never read, so the upper bound of dimension 2 is the link count; for
               ' an array declared (6, 3) it gives 3, and links 1 to 3 are processed.
               Dim numLinks As Integer = UBound(xdata, 2)
               g_DebugLog.WriteText("NumFits = " & numLinks, False)
               ' Every remove flag is set to F before any parsing, so a failure while reading the
               ' entries leaves no link marked for removal.
               For i As Integer = 1 To numLinks
                   xdata(6, i) = "F"
               Next

               Dim links As New List(Of LinkedFitUpdater.LinkedFitUpdateInfo)
               For i As Integer = 1 To numLinks
                   Dim linkInfo As New LinkedFitUpdater.LinkedFitUpdateInfo
                   ' Addresses are parsed as US English references, with the first worksheet of
                   ' the application passed as the reference context.
                   linkInfo.CellLocation = DT.XLUtil.XLRange.FromUSEnglishString(xdata(1, i), g_ExcelApplication.Worksheets.Item(1))
                   ' The fields are trimmed before the update, and the values written back
                   ' afterwards are the trimmed or updated ones, not the caller's originals.
                   linkInfo.FitName = Trim(xdata(2, i))
                   linkInfo.FitSelector = Trim(xdata(3, i))
                   linkInfo.FitExtra = Trim(xdata(4, i))
                   linkInfo.StrippedFunction = Trim(xdata(5, i))
                   linkInfo.RemoveLink = False
                   links.Add(linkInfo)
               Next

               Dim updater As New LinkedFitUpdater(links)
               updater.PeformUpdate()

               For i As Integer = 1 To numLinks
                   ' The list is zero-based while the array is one-based, so link i of the array
                   ' is item i - 1 of the list, in the order the items were added.
                   Dim linkInfo As LinkedFitUpdater.LinkedFitUpdateInfo = links(i - 1)
                   xdata(2, i) = linkInfo.FitName
                   xdata(3, i) = linkInfo.FitSelector
                   xdata(4, i) = linkInfo.FitExtra
                   xdata(5, i) = linkInfo.StrippedFunction
                   ' RemoveLink, which the updater may have changed, is encoded back as T or F for
                   ' the caller.
                   xdata(6, i) = IIf(linkInfo.RemoveLink, "T", "F")
                   linkInfo = Nothing
               Next

               Return True

           Catch ex As Exception
               ' Errors are shown to the user with a localized message and turned into a False
               ' result instead of propagating through COM.
               g_Context.DisplayAppException(ex, g_Context.ResourceString(DT.Core.LocalizedStringCategory.Error, "Interop_Message_UnableToUpdateLinkedFits"), False)
               Return False
           Finally
               ' Runs on both success and failure, pairing with the opening WriteText call that
               ' passes True.
               g_DebugLog.WriteCloseIndent()
           End Try

       End Function

       Public Sub PerformOptimizationSimulation()
           g_Simulation.PerformOptimizationSimulation()
       End Sub

       Public Sub RISKOptimizerModelDefinitionChanged(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
           g_ExcelInterface.ColorCellsManager.RISKOptimizerModelDefinitionChanged(p_Workbook)
       End Sub

       Public Function ReadOptimizationDefault(ByVal p_ItemName As String, ByVal p_DefaultValue As Object) As Object
           Return g_RISKOptimizer.ReadDefault(p_ItemName, p_DefaultValue)
       End Function

       Public Sub WriteOptimizationDefault(ByVal p_ItemName As String, ByVal p_Value As Object)
           g_RISKOptimizer.WriteDefault(p_ItemName, p_Value)
       End Sub

       Public Function MakeGraphForOptimizationTargetOutput(ByVal p_WidthInPixels As Integer, ByVal p_HeightInPixels As Integer, p_FilePath As String, ByVal p_IncludeOriginalSimulation As Boolean) As Boolean
           Return OptimizationUtils.MakeGraphForOptimizationTargetOutput(g_Context, p_WidthInPixels, p_HeightInPixels, p_FilePath, p_IncludeOriginalSimulation)
       End Function

       ''' <summary>
       ''' Returns 0 to let the optimization continue and 1 to stop it. The iteration count is
       ''' stored in the shared watcher channel before the stop check, so it is recorded even when
       ''' stopping.
       ''' </summary>
       Public Function RiskOptGiveControl(ByVal NumIterations As Double) As Int16
           g_Context.DebugLog.WriteText("RiskOptGiveControl called with NumIterations: " & NumIterations, False)
           OptSharedXLWatcherUtils.WatcherXLChannel_NumIterations = NumIterations
           Dim elibStatus As DT.Core.EvLib.EvRunStatus = DT.Core.EvLib.EvPopGetRunStatus(g_Context, g_Context.OptRunInfo.PopHandle)
           ' Or does not short-circuit, but the status has already been fetched, so the three
           ' conditions are simply combined, and any one of them stops the run.
           If g_Context.OptRunInfo.StoppedThroughAutomation Or elibStatus = DT.Core.EvLib.EvRunStatus.Stopped Or elibStatus = DT.Core.EvLib.EvRunStatus.EvRunStatusComplete Then
               Return 1 'optimization stopped
           End If
           ' Elapsed time and the status bar are refreshed only when the run continues.
           g_Context.OptRunInfo.ElapsedTicks = DT.Core.EvLib.EvPopGetTimerValue(g_Context, g_Context.OptRunInfo.PopHandle)
		OptimizationUtils.UpdateStatusBar(g_Context, 1, 1, 0, CInt(NumIterations))
           Return 0 'dont stop optimization
       End Function

       Public Function SRACalculate(ByVal p_DataArray As Object, ByVal p_wbName As Object) As Object
           Return g_SRAMain.SRACalculate_FromExcel(p_DataArray, p_wbName)
       End Function

	''' <summary>
	''' This and the next four properties answer with a fixed fallback when the context is absent:
	''' -1 here, Language.None, built-in watermark text, watermarks on, and NotLicensed.
	''' </summary>
	Public ReadOnly Property HVars() As Integer
		Get
			If (g_Context Is Nothing) Then Return -1
			Return g_Context.HVars
		End Get
	End Property

	Public ReadOnly Property Language() As DT.Core.Language
		Get
			If (g_Context Is Nothing) Then Return DT.Core.Language.None
			Return g_Context.Language
		End Get
	End Property

       Public ReadOnly Property GraphWatermarkText() As String
           Get
               If (g_Context Is Nothing) Then Return "Cydavio"
               Return g_Context.GraphWatermarkText
           End Get
       End Property

       ''' <summary>
       ''' Defaults to True, so graphs are watermarked when there is no context.
       ''' </summary>
       Public ReadOnly Property WatermarkGraphs() As Boolean
           Get
               If (g_Context Is Nothing) Then Return True
               Return g_Context.WatermarkGraphs
           End Get
       End Property

       Public ReadOnly Property LicenseType() As DT.Core.ProductLicenseType
           Get
               If (g_Context Is Nothing) Then Return DT.Core.ProductLicenseType.NotLicensed
               Return g_Context.LicenseType
           End Get
       End Property

       Public Property DisplayAlerts() As Boolean
           Get
               Return g_Context.DisplayAlerts
           End Get
           Set(value As Boolean)
               g_Context.DisplayAlerts = value
           End Set
       End Property

   #Region "Color Cells / Color Dependents Special Events Support"

       ''' <summary>
       ''' The empty Catch means a failure here never propagates back to the caller.
       ''' </summary>
       Public Sub SpecialBeforeSaveEvent()
           ' This Color Cells method is called via XL_BeforeSave startup code in the Application Container.
           ' We use it to shut down Color Dependents mode
           Try
               g_ExcelInterface.ColorCellsManager.HandleSpecialBeforeSaveEvent()
           Catch
           End Try
       End Sub

       ''' <summary>
       ''' No Nothing check and no Catch here, so any error goes back to the caller of the timer
       ''' callback.
       ''' </summary>
       Public Sub ColorCellsCallback()
           ' This Color Cells method is called when the Application Container "Color Cells Idle" timer fires.
           ' It is used to handle cell colors as appropriate during the special operation of Color Cells.
           g_ExcelInterface.ColorCellsManager.ColorCellsCallback()
       End Sub

       Public Sub ShowHelp(p_Context As Int32)
           ' CType to the enum does not validate the integer, so an undefined context number is
           ' passed to DisplayHelp unchanged.
           g_Context.DisplayHelp(CType(p_Context, HelpContext))
       End Sub

       ''' <summary>
       ''' The Int64 is converted to the workbook-type enum for the dialog, and p_Location is
       ''' reassigned from loc after the dialog returns. The Boolean result is the dialog's return
       ''' value, assigned through the function name.
       ''' </summary>
       Public Function DisplayReportPlacementDialog(ByRef p_Location As Int64) As Boolean
           Dim loc As Galvator.DT.Reporting.ReportExcelWorkbookType = CType(p_Location, Galvator.DT.Reporting.ReportExcelWorkbookType)
           DisplayReportPlacementDialog = Galvator.DT.Reporting.ReportPlacementOptionsDialog.DisplayDialog(g_Context, Nothing, loc)
           p_Location = CType(loc, Int64)
       End Function

	Public ReadOnly Property DebugLogEnabled As Boolean
		Get
			Return g_DebugLog.Enabled
		End Get
	End Property

	''' <summary>
	''' Writes with False as the second flag, the same form the constructor uses, so it does not
	''' open a log indent the way UpdateLinkedFits does.
	''' </summary>
	Public Sub DebugLogWrite(s As String)
		g_DebugLog.WriteText(s, False)
	End Sub

#End Region

End Class
