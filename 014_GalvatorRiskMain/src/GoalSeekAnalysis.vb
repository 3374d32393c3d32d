' Runs a goal seek over an Excel model: it varies one input cell across repeated risk simulations
' until a chosen statistic of a goal cell's simulated output is close enough to a target value.
' ValidateAndPrepare must run first; it checks the settings and cells and may add an output to the
' goal cell. PerformAnalysis then backs up the changing cell and seed, seeds the search with a
' first value, and raises StartSimulation. BetweenSimulations runs after each simulation to read
' the statistic, report progress and write the next candidate value. Once the search stops, the
' best value is reported, optionally re-simulated and kept, and the backup is restored in a
' Finally block.
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Threading.Thread
Imports Microsoft.Office.Interop
Imports Galvator
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core

Partial Public Class GoalSeekAnalysis
    Private m_Context As RiskContext

    ''' <summary>
    ''' Holds the cells, target, bounds, accuracy and simulation limits read by every method here.
    ''' </summary>
    Private m_Settings As GoalSeekAnalysisSetup
    ''' <summary>
    ''' When True, no dialogs are shown: outputs are added without asking and the best value is kept
    ''' only if the goal was reached.
    ''' </summary>
    Private m_CalledFromXDK As Boolean
    ''' <summary>
    ''' Created once per run by PerformAnalysis; nothing in this file clears it, so a second
    ''' PerformAnalysis call on the same instance throws.
    ''' </summary>
    Private m_GoalSeek As DT.Core.GoalSeek

    Public Event AddOutput(ByVal p_Source As GoalSeekAnalysis, ByVal p_Cell As Excel.Range)
    ''' <summary>
    ''' Handlers run the simulations and report through the ByRef status; the Action passed in is
    ''' called between simulations.
    ''' </summary>
    Public Event StartSimulation(ByVal p_EventCaller As Object, ByVal p_NumSimulations As Integer, ByVal p_SimulationNames() As String,
     ByVal p_CollectSamples As CollectDistributionSamples, ByVal p_ActionBetweenSimulations As Action,
     ByRef p_CompletionStatus As SimulationCompletionStatus)
    ''' <summary>
    ''' Raised from BetweenSimulations to stop the run once the search reports a return code.
    ''' </summary>
    Public Event BreakSimulation()

    Private m_ChangingCellIsDate As Boolean
    Private m_ResultIsDate As Boolean
    Private m_NumCompletedSimulations As Integer
    ''' <summary>
    ''' Value written to the changing cell for the simulation whose result will be reported next;
    ''' also the fallback best value.
    ''' </summary>
    Private m_ChangingCellLastValue As Double
    ''' <summary>
    ''' Starts as GS_CANCELLED_SIMULATION and changes only when GoalSeek ends the search, so a run
    ''' that no return code ends is reported as cancelled.
    ''' </summary>
    Private m_CompletionStatus As DT.Core.GoalSeek.GSReturnCode
    ''' <summary>
    ''' Set only when the last result was within accuracy, so it is read only in that case.
    ''' </summary>
    Private m_BestResult As Double

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Settings As GoalSeekAnalysisSetup, ByVal p_CalledFromXDK As Boolean)
        If p_Context Is Nothing Then Throw New ArgumentException("p_Context must not be null.")
        If p_Settings Is Nothing Then Throw New ArgumentException("p_Settings must not be null.")

        m_Context = p_Context
        m_Settings = p_Settings
        m_CalledFromXDK = p_CalledFromXDK
    End Sub

    ''' <summary>
    ''' Returns False only when the user declines to add a needed output; every other problem is
    ''' thrown as a displayable message.
    ''' </summary>
    Public Function ValidateAndPrepare() As Boolean
        m_Settings.Validate()

        Dim l_StringServer As DT.Core.StringServer = m_Context.CreateStringServer(DT.Core.LocalizedStringCategory.Analysis, "GoalSeekAnalysis_Message")
        If m_Context.SimulationSettings.NumIterations = SimulationSettings.AUTO_NUM_ITERATIONS Then
            ' The resource key gets an "XDK" or "GUI" suffix so the message suits the caller.
            Throw New DT.Core.PalDisplayableException(l_StringServer.ResourceString("CannotRunWithNumIterationsAuto_" & If(m_CalledFromXDK, "XDK", "GUI")))
        End If

        If DT.XLUtil.XLRange.FormulaIsProtected(m_Settings.ChangingCell) Then
            Throw New DT.Core.PalDisplayableException(l_StringServer.ResourceString("ChangingCellIsProtected"))
        End If

        If m_Settings.ChangingCell.HasFormula Then
            Throw New DT.Core.PalDisplayableException(l_StringServer.ResourceString("ChangingCellHasFormula"))
        End If

        ' With no bounds on either side, the current cell value is the only starting point, so it
        ' must be a finite number.
        If Double.IsNegativeInfinity(m_Settings.VariationMinimum) AndAlso Double.IsPositiveInfinity(m_Settings.VariationMaximum) Then
            Try
                Dim l_d = CDbl(m_Settings.ChangingCell.Value2)
                ' NaN and infinities pass CDbl, so they are rejected by throwing into the Catch
                ' below, which turns any failure into the same message.
                If Double.IsNaN(l_d) OrElse Double.IsInfinity(l_d) Then : Throw New Exception() : End If
            Catch ex As Exception
                Throw New DT.Core.PalDisplayableException(l_StringServer.ResourceString("ThereMustBeNumericValueInChangingCell"))
            End Try
        End If

        Dim l_GoalCellHasFormula As Boolean = m_Settings.GoalCell.HasFormula
        ' Output detection runs only when there is a formula, because only a formula can hold the
        ' output function.
        Dim l_GoalCellHasOutput As Boolean = l_GoalCellHasFormula AndAlso FunctionUtilities.GetRiskOutputInCell(m_Context, m_Settings.GoalCell, False) IsNot Nothing
        ' A protected or array goal cell is acceptable only if it already has an output, since
        ' otherwise one would have to be added to it.
        If Not l_GoalCellHasOutput AndAlso DT.XLUtil.XLRange.FormulaIsProtected(m_Settings.GoalCell) Then
            Throw New DT.Core.PalDisplayableException(l_StringServer.ResourceString("GoalCellIsProtectedAndDoesntHaveOutput"))
        End If

        If Not l_GoalCellHasOutput AndAlso m_Settings.GoalCell.HasArray Then
            Throw New DT.Core.PalDisplayableException(l_StringServer.ResourceString("GoalCellHasArrayAndDoesntHaveOutput"))
        End If

        If Not l_GoalCellHasFormula Then
            ' With alerts turned off the query returns True, so the output is added without
            ' asking.
            If m_CalledFromXDK OrElse m_Context.DisplayAppYesNoQuery(l_StringServer.ResourceString("GoalCellDoesntHaveFormula"), DisplayAlertsOffQueryAction.ReturnTrue, Nothing) Then
                'add output
                AddOutputToCell(m_Settings.GoalCell)
            Else
                Return False
            End If
        ElseIf Not l_GoalCellHasOutput Then
            If m_CalledFromXDK OrElse m_Context.DisplayAppYesNoQuery(l_StringServer.ResourceString("GoalCellDoesntHaveOutput"), DisplayAlertsOffQueryAction.ReturnTrue, Nothing) Then
                'add output
                AddOutputToCell(m_Settings.GoalCell)
            Else
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' The output is added by whatever handles AddOutput.
    ''' </summary>
    Private Sub AddOutputToCell(ByVal p_Cell As Excel.Range)
        RaiseEvent AddOutput(Me, p_Cell)
    End Sub

    ''' <summary>
    ''' Returns True only when the last result fell within accuracy; a cancelled run, failed start
    ''' or unexpected return code is thrown instead.
    ''' </summary>
    Public Function PerformAnalysis() As Boolean
        If m_GoalSeek IsNot Nothing Then
            Throw New InvalidOperationException("Goal Seek analysis already running.")
        End If

        Dim l_StringServer As DT.Core.StringServer = m_Context.CreateStringServer(DT.Core.LocalizedStringCategory.Analysis, "GoalSeekAnalysis")
        Dim l_Backup As Backup = BackupDataBeforeSimulation()
        m_NumCompletedSimulations = 0
        ' Stays at this value unless BetweenSimulations records a return code.
        m_CompletionStatus = DT.Core.GoalSeek.GSReturnCode.GS_CANCELLED_SIMULATION
        m_ChangingCellIsDate = DT.XLUtil.XLRange.IsDateType(m_Settings.ChangingCell)
        ' Only the listed statistics are shown in date format when the goal cell holds a date; any
        ' other statistic is shown as a plain number.
        m_ResultIsDate = DT.XLUtil.XLRange.IsDateType(m_Settings.GoalCell) AndAlso
         (m_Settings.GoalStatistic = DT.Core.DistributionStatistic.Mean OrElse m_Settings.GoalStatistic = DT.Core.DistributionStatistic.Median OrElse
         m_Settings.GoalStatistic = DT.Core.DistributionStatistic.Mode OrElse m_Settings.GoalStatistic = DT.Core.DistributionStatistic.Minimum OrElse
         m_Settings.GoalStatistic = DT.Core.DistributionStatistic.Maximum OrElse m_Settings.GoalStatistic = DT.Core.DistributionStatistic.Percentile)

        Try
            'Initialize GoalSeek
            Dim l_ChangingCellValueOADate As Double = Double.NaN
            ' A Date is converted to its OLE Automation number, so a cell shown as a date still
            ' gives the search a number; any other value that fails to convert leaves NaN.
            Try
                If TypeOf l_Backup.ChangingCellValue Is Date Then
                    Dim l_Date As Date = DirectCast(l_Backup.ChangingCellValue, Date)
                    l_ChangingCellValueOADate = l_Date.ToOADate()
                Else
                    l_ChangingCellValueOADate = CType(l_Backup.ChangingCellValue, Double)
                End If
            Catch ex As Exception
                'uses NaN
            End Try

            Try
                ' The accuracy passed is the percent or the absolute value, matching the
                ' comparison flag passed just before it.
                m_GoalSeek = DT.Core.GoalSeek.CreateGoalSeek(
                    m_Settings.VariationMinimum, m_Settings.VariationMaximum, l_ChangingCellValueOADate,
                    m_Settings.GoalValue, m_Settings.MaxNumSimulations, m_Settings.ComparisonMethod = GoalSeekAnalysisSetup.ComparisonMethodEnum.Percent,
                    If(m_Settings.ComparisonMethod = GoalSeekAnalysisSetup.ComparisonMethodEnum.Percent, m_Settings.ComparisonAccuracyPercent, m_Settings.ComparisonAccuracyValue))

            Catch ex As DT.Core.GoalSeek.GoalSeekException
                Throw New DT.Core.PalDisplayableException(String.Format("Couldn't initialize a GoalSeek object. Returned code: {0}.",
                    System.Enum.GetName(GetType(DT.Core.GoalSeek.GSReturnCode), ex.ReturnCode)))
            End Try

            'Initialize changing cell with the first value
            SetNextValue(0)

            ' One name per possible simulation, e.g. MaxNumSimulations 3 gives GoalSeekSim1,
            ' GoalSeekSim2 and GoalSeekSim3.
            Dim l_SimulationNames() As String = Enumerable.Range(1, m_Settings.MaxNumSimulations).Select(Function(i) "GoalSeekSim" & i).ToArray()
            Dim l_SimStatus As SimulationCompletionStatus
            ' Search runs collect no distribution samples; BetweenSimulations drives the search
            ' after each one.
            RaiseEvent StartSimulation(Me, m_Settings.MaxNumSimulations, l_SimulationNames, CollectDistributionSamples.None, AddressOf BetweenSimulations, l_SimStatus)

            If l_SimStatus = SimulationCompletionStatus.NotStarted Then
                Throw New DT.Core.PalDisplayableException(l_StringServer.ResourceString("Message_UnableToRunGoalSeekAnalysis"))
            End If

            Select Case m_CompletionStatus
                Case DT.Core.GoalSeek.GSReturnCode.GS_CANCELLED_SIMULATION
                    Throw New DT.Core.PalDisplayableException(l_StringServer.ResourceString("Message_SimulationCancelled"))
                Case DT.Core.GoalSeek.GSReturnCode.LAST_RESULT_WITHIN_ACCURACY,
                    DT.Core.GoalSeek.GSReturnCode.GS_FINAL_EXCEEDED_BEST_H,
                    DT.Core.GoalSeek.GSReturnCode.EXCEEDED_MAX_REPS,
                    DT.Core.GoalSeek.GSReturnCode.GS_FINAL_EXCEEDED_BEST_L
                    'Simulation finished normally

                    Dim l_GoalReached As Boolean = (m_CompletionStatus = DT.Core.GoalSeek.GSReturnCode.LAST_RESULT_WITHIN_ACCURACY)
                    ' When the goal was reached, the cell already holds the winning value from the
                    ' last SetNextValue call.
                    Dim l_ChangingCellUpdated As Boolean = l_GoalReached
                    Dim l_BestChangingCellValue As Double
                    Dim l_BestResult As Double
                    If Not l_GoalReached Then
                        Try
                            ' Item1 is the best changing cell value and Item2 its statistic.
                            With m_GoalSeek.BestValue()
                                l_BestChangingCellValue = .Item1
                                l_BestResult = .Item2
                            End With
                        Catch ex As DT.Core.GoalSeek.GoalSeekException
                            If ex.ReturnCode = DT.Core.GoalSeek.GSReturnCode.TOO_EARLY_TO_CALL_GS_BEST Then
                                ' If no best value exists yet, the last value written is used and
                                ' the result is reported as NaN.
                                l_BestChangingCellValue = m_ChangingCellLastValue
                                l_BestResult = Double.NaN
                            Else
                                Throw
                            End If
                        End Try
                    Else
                        'the next values are the same as in the last simulation
                        l_BestChangingCellValue = m_ChangingCellLastValue
                        l_BestResult = m_BestResult
                    End If


                    'Generate additional simulation for solution (optional)
                    If m_Settings.GenerateSimulationForSolution Then
                        'additional simulation is a separate simulation using the same random numbers
                        'to avoid changing the randoms after the additional simulation
                        If m_Context.SimulationSettings.RandomSeed = SimulationSettings.AUTO_SEED Then
                            ' Giving the backup a seed makes RestoreData write a seed back when
                            ' the analysis ends.
                            l_Backup.Seed = -1
                            m_Context.SimulationSettings.RandomSeed = m_Context.SimulationResults(0)
                        End If
                        'Set changing cell to best value Do not update the Backup with the new value
                        If Not l_ChangingCellUpdated Then
                            ' Written directly, not into the backup, so the Finally block still
                            ' restores the original value unless the user keeps the result.
                            m_Settings.ChangingCell.Value2 = l_BestChangingCellValue
                            l_ChangingCellUpdated = True
                        End If

                        ' One extra simulation collecting all samples, run with the changing cell
                        ' at its best value.
                        RaiseEvent StartSimulation(Me, 1, New String() {l_StringServer.ResourceString("FinalSimulationName")}, CollectDistributionSamples.All, Nothing, l_SimStatus)
                    End If


                    Dim l_UserDecision As Boolean
                    If m_CalledFromXDK Then
                        ' Without dialogs, the best value is kept only when the goal was reached.
                        l_UserDecision = l_GoalReached
                    Else
                        Dim l_FinalMessage As String = FinalMessage(l_GoalReached, l_BestChangingCellValue, l_BestResult, m_ChangingCellIsDate, m_ResultIsDate)
                        ' With alerts off, the default answer is yes only when the goal was
                        ' reached.
                        l_UserDecision = m_Context.DisplayAppYesNoQuery(l_FinalMessage,
                            If(l_GoalReached, DisplayAlertsOffQueryAction.ReturnTrue, DisplayAlertsOffQueryAction.ReturnFalse),
                            l_StringServer.ResourceString("ResultSummary_MessageBoxTitle"))
                    End If

                    If l_UserDecision Then
                        'Update changing cell to best value; do not restore it
                        If Not l_ChangingCellUpdated Then
                            m_Settings.ChangingCell.Value2 = l_BestChangingCellValue
                            l_ChangingCellUpdated = True
                        End If

                        ' Keeps the best value in the cell by stopping RestoreData from
                        ' overwriting it.
                        l_Backup.DontRestoreChangingCell = True
                    End If
                    Return l_GoalReached


                Case Else
                    Throw New DT.Core.PalDisplayableException(String.Format("Error during the Goal Seek analysis. Returned code: {0}.",
                    System.Enum.GetName(GetType(DT.Core.GoalSeek.GSReturnCode), m_CompletionStatus)))
            End Select

        Finally
            ' Runs on every exit path, including thrown errors and cancellation, so the cell and
            ' seed are put back unless the result was accepted.
            RestoreData(l_Backup)
            XLApplication.ClearStatusBar(m_Context.ExcelApplication)
        End Try
    End Function

    ''' <summary>
    ''' Builds the summary dialog text; the values are formatted in English and as dates where the
    ''' flags ask for it.
    ''' </summary>
    Private Function FinalMessage(ByVal p_GoalReached As Boolean, ByVal p_BestChangingCellValue As Double, ByVal p_BestResult As Double, ByVal p_ChangingCellIsDate As Boolean, ByVal p_ResultIsDate As Boolean) As String
        Dim l_GoalCellStr As String = XLRange.ToDialogDisplayString(m_Settings.GoalCell)
        Dim l_ChangingCellStr As String = XLRange.ToDialogDisplayString(m_Settings.ChangingCell)
        Dim l_Statistic As String = EnumText.DistributionStatistic(m_Context, m_Settings.GoalStatistic, False)
        If m_Settings.GoalStatistic = DT.Core.DistributionStatistic.Percentile Then
            ' The percentile is stored as a fraction, e.g. 0.9 is shown as "(90%)".
            l_Statistic &= "(" & 100 * m_Settings.GoalStatisticPercentile & "%)"
        End If
        Dim l_ChangingCellBestValueStr As String = FormatUtil.FormatSimpleValue(p_BestChangingCellValue, p_ChangingCellIsDate, DT.Core.Language.English, "", False, False)
        Dim l_GoalValueStr As String = FormatUtil.FormatSimpleValue(m_Settings.GoalValue, p_ResultIsDate, DT.Core.Language.English, "", False, False)
        Dim l_BestResultStr As String = FormatUtil.FormatSimpleValue(p_BestResult, p_ResultIsDate, DT.Core.Language.English, "", False, False)

        Dim l_StringServer As DT.Core.StringServer = m_Context.CreateStringServer(DT.Core.LocalizedStringCategory.Analysis, "GoalSeekAnalysis_ResultSummary")
        Dim l_Msg = l_StringServer.ResourceString("Header_GoalSeekOnCell", l_GoalCellStr) & ControlChars.NewLine &
            l_StringServer.ResourceString(If(p_GoalReached, "Line_SolutionFound", "Line_SolutionNotFound")) & ControlChars.NewLine & ControlChars.NewLine &
            l_StringServer.ResourceString("Line_TargetValue", l_Statistic, l_GoalValueStr) & ControlChars.NewLine &
            l_StringServer.ResourceString("Line_CurrentValue", l_Statistic, l_BestResultStr) & ControlChars.NewLine &
            l_StringServer.ResourceString("Line_ChangingCellValue", l_ChangingCellStr, l_ChangingCellBestValueStr) & ControlChars.NewLine & ControlChars.NewLine &
            l_StringServer.ResourceString("Line_UpdateChangingCellQuestion", l_ChangingCellStr, l_ChangingCellBestValueStr)
        Return l_Msg
    End Function

#Region "Data backup and restore"
    ''' <summary>
    ''' Taken before the first candidate is written, so it holds the user's original value.
    ''' </summary>
    Private Function BackupDataBeforeSimulation() As Backup
        Dim l_ToRet = New Backup()
        l_ToRet.ChangingCellValue = m_Settings.ChangingCell.Value2
        l_ToRet.DontRestoreChangingCell = False
        ' Nothing means no seed is restored; PerformAnalysis sets a value only when it changes the
        ' seed.
        l_ToRet.Seed = Nothing
        Return l_ToRet
    End Function

    ''' <summary>
    ''' The structure is passed by value, so this reads the state PerformAnalysis set on its local
    ''' copy.
    ''' </summary>
    Private Sub RestoreData(ByVal p_Backup As Backup)
        If Not p_Backup.DontRestoreChangingCell Then
            m_Settings.ChangingCell.Value2 = p_Backup.ChangingCellValue
        End If

        If p_Backup.Seed IsNot Nothing Then
            m_Context.SimulationSettings.RandomSeed = CInt(p_Backup.Seed)
        End If
    End Sub

    Public Structure Backup
        Public Property ChangingCellValue As Object
        Public Property DontRestoreChangingCell As Boolean
        Public Property Seed As Integer?
    End Structure
#End Region


    ''' <summary>
    ''' Runs after each search simulation; the order matters, because the status bar must show the
    ''' value just simulated before SetNextValue replaces it.
    ''' </summary>
    Private Sub BetweenSimulations()
        Dim l_ObservedStatisticValue As Double
        m_NumCompletedSimulations += 1
        l_ObservedStatisticValue = GetObservedStatisticValue()

        SetStatusBar(m_ChangingCellLastValue, l_ObservedStatisticValue)

        Try
            SetNextValue(l_ObservedStatisticValue)
        Catch ex As DT.Core.GoalSeek.GoalSeekException
            ' A GoalSeekException from NextValue is how the search reports that it has finished or
            ' failed; its code decides the outcome in PerformAnalysis.
            m_CompletionStatus = ex.ReturnCode
            If m_CompletionStatus = DT.Core.GoalSeek.GSReturnCode.LAST_RESULT_WITHIN_ACCURACY Then
                'the simulation is terminated and this value is the final best value
                m_BestResult = l_ObservedStatisticValue
            End If
            RaiseEvent BreakSimulation()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the goal statistic from the most recent simulation; results are zero-based, so after
    ''' the third simulation index 2 is read.
    ''' </summary>
    Private Function GetObservedStatisticValue() As Double
        ' A Static local keeps the reference for this instance between calls; it is looked up on
        ' the first completed simulation and reused after that.
        Static l_SimRR As SimulatedResultReference
        If m_NumCompletedSimulations = 1 Then
            Dim l_SimRROpt = m_Context.SimulationResults.SimulatedResultReferenceFromCell(m_Settings.GoalCell, SimulatedResultReferenceType.SimulatedOutput, -1, 0, False)
            l_SimRR = l_SimRROpt.Value
        End If
        Dim l_SR = m_Context.SimulationResults.SimulatedResult(l_SimRR, m_NumCompletedSimulations - 1)
        Return l_SR.Statistic(m_Settings.GoalStatistic, m_Settings.GoalStatisticPercentile)
    End Function

    Private Sub SetStatusBar(ByVal p_ChangingCellValue As Double, ByVal p_Result As Double)
        Dim l_GoalCellStr As String = XLRange.ToDialogDisplayString(m_Settings.GoalCell)
        Dim l_ChangingCellStr As String = XLRange.ToDialogDisplayString(m_Settings.ChangingCell)
        Dim l_Statistic As String = EnumText.DistributionStatistic(m_Context, m_Settings.GoalStatistic, False)
        If m_Settings.GoalStatistic = DT.Core.DistributionStatistic.Percentile Then
            l_Statistic &= "(" & 100 * m_Settings.GoalStatisticPercentile & "%)"
        End If

        ' The changing cell value appears in date format when the cell holds a date.
        Dim l_ChangingCellValueStr As String = FormatUtil.FormatSimpleValue(p_ChangingCellValue, m_ChangingCellIsDate, DT.Core.Language.English, "", False, False)
        Dim l_ResultStr As String = FormatUtil.FormatSimpleValue(p_Result, m_ResultIsDate, DT.Core.Language.English, "", False, False)

        Dim l_StringServer As DT.Core.StringServer = m_Context.CreateStringServer(DT.Core.LocalizedStringCategory.Analysis, "GoalSeekAnalysis_StatusBarMessage")
        ' The counters are passed as text, e.g. "3" and "10" after three of ten simulations.
        Dim l_Msg = l_StringServer.ResourceString("Simulation", CStr(m_NumCompletedSimulations), CStr(m_Settings.MaxNumSimulations)) & "   " &
            l_ChangingCellStr & " = " & l_ChangingCellValueStr & "   " &
            l_StringServer.ResourceString("GeneratedSatistic", l_Statistic, l_GoalCellStr, l_ResultStr)
        XLApplication.SetStatusBar(m_Context.ExcelApplication, l_Msg)
    End Sub

    ''' <summary>
    ''' Asks the search for its next candidate from the last observed statistic and writes it to the
    ''' cell, so the next simulation uses it; a GoalSeekException here propagates to the caller.
    ''' </summary>
    Private Sub SetNextValue(ByVal p_LastResult As Double)
        m_ChangingCellLastValue = m_GoalSeek.NextValue(p_LastResult)
        m_Settings.ChangingCell.Value2 = m_ChangingCellLastValue
    End Sub
End Class
