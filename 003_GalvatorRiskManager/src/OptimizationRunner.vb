' Runs an optimization through the overridable run hooks of SimRunner and keeps Excel and the
' shared simulation results in step with it. PrepareForRun saves the calculation mode and switches
' to manual, PerformRun sets up and runs the optimizer, and DisplayResultsAndReports shows results
' and passes on the reports request. HandleRunException and CleanupRun share the
' m_NeedToCallRiskOptimizerCleanup flag, so RISKOptimizerCleanup runs at most once per set of the
' flag, and CleanupRun2 restores Excel. While the optimizer runs, its
' RequestUpdateOfSimulationResults event feeds UpdateResults, which creates or refreshes
' g_Context.SimulationResults.
Imports System.Windows.Forms
Imports Galvator.DT.Simulation.Excel
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Optimization
Imports Galvator.Risk.Main
Imports Galvator.Risk.ModelUI
Imports Galvator.Risk.Reporting
Imports Galvator.Risk.SRA
Imports Galvator.DT.Licensing
Imports Galvator.Risk.Progress

#Region "OptimizationRunner class"

''' <summary>
''' This is the class that runs the Optimizer 
''' </summary>
Friend Class OptimizationRunner
   Inherits SimRunner
   ''' <summary>
   ''' Declared WithEvents so that the handler at the end of the class receives
   ''' RequestUpdateOfSimulationResults. Calls go through g_RISKOptimizer, and this field holds the
   ''' same object.
   ''' </summary>
   Private WithEvents m_RISKOptimizer As RISKOptimizerNET

   ' Run state: the calculation mode restored in CleanupRun2, the mode and main output cell from
   ' setup phase 1, the user's answers from RunOptimization, and whether RISKOptimizerCleanup is
   ' still owed.
   Private m_OriginalExcelCalcMode As Excel.XlCalculation
   Private m_OptimizationMode As OptimizationMode
   Private m_MainOutputCell As Excel.Range = Nothing
   ''' <summary>
   ''' Set by the first live update once it has selected the main output cell, so that
   ''' DisplayResultsAndReports does not select it a second time.
   ''' </summary>
   Private m_MainOutputCellSelected As Boolean = False
   Private m_OptimizationReportsRequested As Boolean = False
   Private m_UserSelectedToKeepBestSolution As Boolean = False
   Private m_NeedToCallRiskOptimizerCleanup As Boolean = False


   ''' <summary>
   ''' Takes the optimizer from the global instance instead of creating one.
   ''' </summary>
   Public Sub New(ByVal p_SimulationSettings As SimulationSettings)
      MyBase.New(p_SimulationSettings)

      ' This assumes we are running with a non-optional RiskOptimizer license
      m_RISKOptimizer = g_RISKOptimizer
      ' Note: if unexpected multiple instances or subsequent uninitialized instance,
      ' we should see an object reference error, which is OK               s8339
   End Sub

#Region "Overridden functions that implement differences between Simulation and Optimization Running"

   Protected Overrides Sub PrepareForRun()

      ' Saved before switching to manual, so that CleanupRun2 can restore the user's mode whether
      ' or not the run succeeds.
      m_OriginalExcelCalcMode = g_ExcelApplication.Calculation
      g_ExcelApplication.Calculation = Excel.XlCalculation.xlCalculationManual
      CloseAllSimulationResultsWindows(True)

   End Sub

   Protected Overrides Sub PerformRun()

      Dim l_OptModeAsInteger As Integer

      ' Set before setup starts, so that a failure in either setup phase still leads to
      ' RISKOptimizerCleanup in HandleRunException or CleanupRun.
      m_NeedToCallRiskOptimizerCleanup = True
      ' Phase 1 fills the main output cell and the mode through its arguments; the mode comes back
      ' as an Integer and is converted to the enum.
      g_RISKOptimizer.SetupOptimizationPhase1(m_MainOutputCell, l_OptModeAsInteger)
      m_OptimizationMode = l_OptModeAsInteger

      g_RISKOptimizer.SetupOptimizationPhase2()

      ' Remembers the prior state so that it is only turned back on if it was on before;
      ' CleanupRun2 forces it on again if the run throws first.
      Dim l_ScreenUpdate As Boolean = g_ExcelApplication.ScreenUpdating
      If g_ExcelApplication.ScreenUpdating Then
         g_ExcelApplication.ScreenUpdating = False
      End If

      Dim l_SimNReturnCode As Integer
      ' Also fills the reports and keep-best-solution answers through its arguments.
      l_SimNReturnCode = g_RISKOptimizer.RunOptimization(m_OptimizationReportsRequested, m_UserSelectedToKeepBestSolution)

      If l_ScreenUpdate Then
         g_ExcelApplication.ScreenUpdating = True
      End If

      ' A return code of 0 is treated as not completed: any reports request is still passed on
      ' before OperationCanceledException is thrown.
      If l_SimNReturnCode = 0 Then
         If m_OptimizationReportsRequested Then
            g_RISKOptimizer.GenerateReportsAfterOptimization = True
         End If
         Throw New OperationCanceledException
      End If
   End Sub


   Protected Overrides Sub DisplayResultsAndReports()


      ' Result windows are shown only in standard mode, but a reports request is honoured in every
      ' mode.
      If m_OptimizationMode = OptimizationMode.StandardOptimization Then

         ' Selects the output cell only if the user kept the best solution and no live update has
         ' already selected it.
         If m_UserSelectedToKeepBestSolution AndAlso Not m_MainOutputCell Is Nothing AndAlso Not m_MainOutputCellSelected Then
            XLRange.SetAsSelection(m_MainOutputCell, False)
         End If
         UpdateResults(True)
         CreateAutomaticResultWindows(False, m_OptimizationReportsRequested, False)
      End If


      If m_OptimizationReportsRequested Then
         g_RISKOptimizer.GenerateReportsAfterOptimization = True
      End If

   End Sub

   Protected Overrides Sub HandleRunException(ByVal ex As Exception)

      ' The base handling runs first; the exception message then becomes the cancel reason given
      ' to the optimizer.
      MyBase.HandleRunException(ex)

      Dim l_CancelReason As String = ex.Message
      ' Disable the optimizer (RiskOptimizerCleanup).
      If m_NeedToCallRiskOptimizerCleanup Then
         g_RISKOptimizer.RISKOptimizerCleanup(l_CancelReason)
         ' Cleared so that CleanupRun does not call RISKOptimizerCleanup a second time.
         m_NeedToCallRiskOptimizerCleanup = False
      End If

   End Sub

   Protected Overrides Sub CleanupRun()

      If m_NeedToCallRiskOptimizerCleanup Then
         ' Reached only when HandleRunException has not already cleaned up, so an empty reason is
         ' passed.
         g_RISKOptimizer.RISKOptimizerCleanup("")
         m_NeedToCallRiskOptimizerCleanup = False
      End If
   End Sub

   Protected Overrides Sub CleanupRun2()

      If g_ExcelApplication.Calculation <> m_OriginalExcelCalcMode Then
         g_ExcelApplication.Calculation = m_OriginalExcelCalcMode
      End If
      If Not g_ExcelApplication.ScreenUpdating Then
         g_ExcelApplication.ScreenUpdating = True
      End If
   End Sub

   ''' <summary>
   ''' Live updates need all five conditions, including a main output cell from setup phase 1.
   ''' </summary>
   Public Overrides Sub UpdateLiveWindows()
      If Not SimulationSettings.MinimizeExcel AndAlso _
   SimulationSettings.LiveUpdate AndAlso _
   SimulationSettings.AutomaticResultsDisplay <> AutomaticResultsDisplay.None AndAlso _
   m_OptimizationMode = OptimizationMode.StandardOptimization AndAlso _
   Not m_MainOutputCell Is Nothing Then

         ' A Static local in an instance method lives with the instance, so each runner creates
         ' its live windows once and later calls only refresh the interface.
         Static s_FirstUpdate As Boolean = True
         UpdateResults(False)
         If s_FirstUpdate Then
            s_FirstUpdate = False
            ' Enable live updating. 
            XLRange.SetAsSelection(m_MainOutputCell, False)
            m_MainOutputCellSelected = True
            CreateAutomaticResultWindows(True, False, False)
         Else
            g_ExcelInterface.Update(True, True, False)
         End If
      End If
   End Sub

#End Region

#Region "Private Overridden functions specific to Optimization"


   ''' <summary>
   ''' GenericFailureMessage
   ''' </summary>
   Protected Overrides ReadOnly Property GenericFailureMessage() As String
      Get
         ' Looks up the localized failure text by its resource key.
         Return DirectCast(g_Context, ProductContext).ResourceString(CType(12, LocalizedStringCategory), _
   "RiskOptimizer_Message_TheOptimizationFailed", Nothing, Nothing, Nothing, Nothing)
      End Get
   End Property

   ''' <summary>
   ''' DontReprotectSheetsOnCleanup
   ''' </summary>
   ''' <remarks>
   ''' always reprotect the sheets...
   ''' do not expect any re-simulations in optimization
   ''' </remarks>
   Protected Overrides ReadOnly Property DontReprotectSheetsOnCleanup() As Boolean
      Get
         Return False
      End Get
   End Property

#End Region

#Region "Private Functions specific to optimization"

   ''' <summary>
   ''' Update simresults with new/latest results from optimization
   ''' </summary>
   Private Sub UpdateResults(ByVal p_OptimizationCompleted As Boolean)

      Dim l_RunStatus As ResultsRunStatus = _
         If(p_OptimizationCompleted, ResultsRunStatus.RunCompleted, ResultsRunStatus.InProgress)

      ' The first call creates the results, and every later call refreshes the existing results
      ' for the next simulation.
      If g_Context.SimulationResults Is Nothing Then

         ' create sim-results, which is what holds the data from optimization

         Dim l_SimResults As New RunResults(g_Context.NativeContext)
         g_Context.ChangeSimulationResults(New SimulationResults(g_Context, l_SimResults, l_RunStatus, Nothing, False))

         ' Mark the results item that points to the output cell as the Optimizer output
         If Not m_MainOutputCell Is Nothing Then
            Dim l_SimulatedResultReference As Nullable(Of SimulatedResultReference)
            ' Finds the results item that points to the main output cell and records its index as
            ' the optimizer output.
            l_SimulatedResultReference = _
               g_Context.SimulationResults.SimulatedResultReferenceFromCell( _
                  m_MainOutputCell, _
                  SimulatedResultReferenceType.SimulatedOutput, -1, 0, False)
            If l_SimulatedResultReference.HasValue Then
               g_Context.SimulationResults.RISKOptimizerOutputIndex = l_SimulatedResultReference.Value.ItemIndex
            End If
         End If
      Else
         g_Context.SimulationResults.RefreshForNewSimulationDuringOptimization()
      End If

      ' The snapshot is taken only once, and only when an output index is known (-1 means none).
      If Not g_Context.SimulationResults.RISKOptimizerOutputIndex = -1 AndAlso _
    g_Context.SimulationResults.RISKOptimizerFirstSimulationDataSnapshot Is Nothing Then
         Dim l_SimulatedResult As SimulatedResult = g_Context.SimulationResults.SimulatedResult(True, g_Context.SimulationResults.RISKOptimizerOutputIndex, 0)
         ' A failure leaves the snapshot as Nothing, so the next call tries again.
         Try
            g_Context.SimulationResults.RISKOptimizerFirstSimulationDataSnapshot = _
               RiskOptimizer.MakeDataSnapshot(1, l_SimulatedResult.ExcelCell.Address(Type.Missing, Type.Missing, Excel.XlReferenceStyle.xlA1, True, Type.Missing))
         Catch ex As Exception
         End Try
      End If
      ' Marks the results complete once, on the first completed update that finds them still in
      ' progress.
      If g_Context.SimulationResults.RunStatus = ResultsRunStatus.InProgress And p_OptimizationCompleted Then
         g_Context.SimulationResults.RunComplete(False)
      End If
   End Sub

   ''' <summary>
   ''' Forwards the optimizer's request, so results are updated both during and after the run.
   ''' </summary>
   Private Sub m_RISKOptimizer_RequestUpdateOfSimulationResults(p_OptimizationCompleted As Boolean) Handles m_RISKOptimizer.RequestUpdateOfSimulationResults
      UpdateResults(p_OptimizationCompleted)
   End Sub

#End Region


End Class

#End Region
