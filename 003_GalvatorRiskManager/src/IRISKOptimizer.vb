' Declares the contract for the optimizer feature: loading and unloading it, reading and writing
' stored defaults, managing the optimizer's settings and hidden sheet in workbooks, and running an
' optimization through setup, run and cleanup steps. Several of the optimization members pass
' results back to the caller through ByRef parameters instead of return values.
Imports RISKOptOL8
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Public Interface IRISKOptimizer
  Sub LoadFeature()
  Sub UnloadFeature()
  ReadOnly Property FeatureAvailable As Boolean
  ReadOnly Property FeatureIsLoaded As Boolean
  Property GenerateReportsAfterOptimization() As Boolean
  ReadOnly Property VB6Root() As RISKOptOL8.RISKOptimizerRoot
  Sub ExecuteCommand(ByVal p_CommandName As String)
  Sub HandleWorkbookBeforeCloseEvent(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal Cancel As Boolean)
  Function ReadDefault(ByVal p_ItemName As String, ByVal p_DefaultValue As Object) As Object
  Sub WriteDefault(ByVal p_ItemName As String, ByVal p_Value As Object)
  Sub RemoveOutputBoxesFromPreviousOptimization()
  Function HiddenSheetExists(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook) As Boolean
  Sub DeleteRISKOptimizerSettingsInActiveWorkbook()
  Function ResetCommandShouldBeShown() As Boolean
  Function EfficientFrontierSolutionsDialogCanBeShown(p_Interactive As Boolean) As Boolean
  'Methods and properties that control the optimization process.
  Sub SetupOptimizationPhase1(ByRef p_MainOutputCell As Microsoft.Office.Interop.Excel.Range, ByRef p_OptimizationMode As Integer)
  Sub SetupOptimizationPhase2()
  ''' <summary>
  ''' Returns an Integer and also reports back through its two ByRef Boolean flags.
  ''' </summary>
  Function RunOptimization(ByRef p_ReportsWillBeGenerated As Boolean,
                           ByRef p_AfterOptimizationShowSimulationResults As Boolean) As Integer
  Sub RISKOptimizerCleanup(ByVal p_ErrorOrCanceledMessage As String)
  Sub RISKOptimizerModelDefinitionChanged(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
End Interface
