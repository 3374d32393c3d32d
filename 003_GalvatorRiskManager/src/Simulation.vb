' Exposes simulation control to COM callers and to the add-in as a thin layer over the shared
' g_Context, where settings, what-if settings and results are stored, so every instance reads and
' writes the same state. Each start path first checks the current settings and the known workbooks
' against licensed pack features, then builds a runner, starts it and clears m_Runner when it
' ends. The licensing checks join the localized message of every failed check, with blank lines
' between them, into one PalDisplayableException. While a run is active, RunningSimulationUpdate
' forwards live-window refreshes to that runner, and ClearResults and
' ResetSimulationSettingsToUserDefaults tear down state and refresh the Excel interface.
Imports System.Runtime.InteropServices

Imports Galvator.Risk.Main
Imports Galvator.Risk.Reporting
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Reporting
Imports Microsoft.Office.Interop
Imports Galvator.Risk.SRA
Imports Galvator.Risk.Optimization

<ComVisible(True)> <ClassInterface(ClassInterfaceType.AutoDispatch)> Public Class Simulation

    ''' <summary>
    ''' Kept on this instance rather than in g_Context, and dropped by ClearResults only when
    ''' p_ClearStoredFilters is True, so filters can outlive a results clear.
    ''' </summary>
    Private m_StoredFilters As Galvator.Risk.Main.StoredFilters

    ''' <summary>
    ''' Set only while a start method is running and reset to Nothing in each of their Finally
    ''' blocks, so RunningSimulationUpdate is a no-op between runs.
    ''' </summary>
    Private m_Runner As SimRunner

    Friend Sub New()

        g_DebugLog.WriteText("Creating @RISK Simulation Manager", True)

        ' Settings are built with no workbook, the same construction
        ' ResetSimulationSettingsToUserDefaults uses, and replace whatever the shared context held
        ' before.
        g_Context.SimulationSettings = New SimulationSettings(g_Context, CType(Nothing, Microsoft.Office.Interop.Excel.Workbook))
        g_Context.WhatIfAnalysisSettings = New WhatIfAnalysisSettings(g_Context, False)

        g_DebugLog.WriteText("Simulation settings created", False)
        g_DebugLog.IndentSubtract()

    End Sub

    ''' <summary>
    ''' The getter and setter go straight to g_Context, so a value assigned here is the one every
    ''' runner created afterwards receives.
    ''' </summary>
    Public Property Settings() As SimulationSettings
        Get
            Return g_Context.SimulationSettings
        End Get
        Set(ByVal Value As SimulationSettings)
            g_Context.SimulationSettings = Value
        End Set
    End Property

    <ComVisible(False)> Public Property WhatIfAnalysisSettings() As WhatIfAnalysisSettings
        Get
            Return g_Context.WhatIfAnalysisSettings
        End Get
        Set(ByVal Value As WhatIfAnalysisSettings)
            g_Context.WhatIfAnalysisSettings = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; results change only through SetResults, ClearResults or the runners, which
    ''' go through the context.
    ''' </summary>
    <ComVisible(False)> _
    Public ReadOnly Property Results() As Galvator.Risk.Main.SimulationResults
        Get
            Return g_Context.SimulationResults
        End Get
    End Property

    Friend Property StoredFilters() As Galvator.Risk.Main.StoredFilters
        Get
            Return m_StoredFilters
        End Get
        Set(ByVal Value As Galvator.Risk.Main.StoredFilters)
            m_StoredFilters = Value
        End Set
    End Property

    <ComVisible(False)> _
    Public Sub ResetSimulationSettingsToUserDefaults(Optional ByVal p_RemoveSettingsFromOpenWorkbooks As Boolean = False)

        ' Replaces the in-memory settings first, so the defaults apply even when workbook settings
        ' are left in place.
        g_Context.SimulationSettings = New SimulationSettings(g_Context, CType(Nothing, Microsoft.Office.Interop.Excel.Workbook))

        If p_RemoveSettingsFromOpenWorkbooks = True Then
            ' Excel's interface state is changed for the loop and restored in Finally, so a
            ' failure while clearing one workbook still restores it and leaves later workbooks
            ' untouched.
            Dim l_State As InterfaceState = XLApplication.SetInterfaceState(g_ExcelApplication, "", False, False, True, True, True, False)
            Try
                For Each book As Microsoft.Office.Interop.Excel.Workbook In g_ExcelApplication.Workbooks
                    SimulationSettings.ClearSettingsFromWorkbook(book)
                Next
            Finally
                l_State.Restore(g_ExcelApplication, False)
            End Try
        End If

        g_ExcelInterface.Update(False, True, False)

    End Sub

    ''' <summary>
    ''' Goes through ChangeSimulationResults rather than assigning the property, the same route
    ''' ClearResults uses with Nothing.
    ''' </summary>
    Friend Sub SetResults(ByVal p_Results As Galvator.Risk.Main.SimulationResults)

        g_Context.ChangeSimulationResults(p_Results)

    End Sub

    Public Sub ClearResults(Optional ByVal p_LeaveWindowsOpen As Boolean = False, Optional ByVal p_ClearStoredFilters As Boolean = True)

        ' Windows are closed before the results are set to Nothing, while they still have results
        ' to refer to.
        If p_LeaveWindowsOpen = False Then
            CloseAllSimulationResultsWindows()
        End If

        g_Context.ChangeSimulationResults(Nothing)
        g_Context.NativeContext.ClearModelData()

        ' With p_ClearStoredFilters False the filters survive, so a later SetResults can reuse
        ' them.
        If p_ClearStoredFilters = True Then
            m_StoredFilters = Nothing
        End If

        g_Context.KnownWorkbooks.SimModelMapClear()
        g_Context.KnownWorkbooks.ClearStoredSimulationResults()

        ' The SRA layer is notified only when it has been created, and it receives the same flag
        ' about leaving windows open.
        If g_SRAMain IsNot Nothing Then
            g_SRAMain.SimulationResultsCleared(p_LeaveWindowsOpen)
        End If

        g_ExcelInterface.Update(False, True, False)

    End Sub

    Private Sub CloseAllSimulationResultsWindows()

        Dim i As Integer

        ' Walking from the last index down keeps the indexes not yet visited valid if closing a
        ' window removes its controller from the collection.
        For i = g_ExcelInterface.WindowControllers.Count - 1 To 0 Step -1

            Dim l_Controller As AddinModelessWindowController = g_ExcelInterface.WindowControllers(i)

            If TypeOf l_Controller Is SimResultWindowController Then
                l_Controller.CloseWindow()
            End If

        Next

    End Sub

    ''' <summary>
    ''' Maps the outcome of StartInternal to a status instead of throwing: any exception other than
    ''' a cancellation, including a licensing PalDisplayableException, becomes ErrorOccurred.
    ''' </summary>
    Public Function Start() As Galvator.Risk.Main.SimulationCompletionStatus

        Try

            StartInternal()

            ' A run that returns normally but has PartialResults set reports a cancellation with
            ' partial results rather than success.
            If g_Context.SimulationResults.PartialResults = True Then
                Return Galvator.Risk.Main.SimulationCompletionStatus.CanceledPartialResults
            Else
                Return Galvator.Risk.Main.SimulationCompletionStatus.CompletedSuccessfully
            End If

        Catch ex As OperationCanceledException

            ' On cancellation, whether any results object exists decides between partial results
            ' and no results.
            If g_Context.SimulationResults IsNot Nothing Then
                Return Galvator.Risk.Main.SimulationCompletionStatus.CanceledPartialResults
            Else
                Return Galvator.Risk.Main.SimulationCompletionStatus.CanceledNoResults
            End If

        Catch ex As Exception

            Return Galvator.Risk.Main.SimulationCompletionStatus.ErrorOccurred

        End Try

    End Function

    ''' <summary>
    ''' Unlike Start, this lets licensing errors and cancellations propagate to the caller, while
    ''' m_Runner is still cleared in Finally.
    ''' </summary>
    Friend Sub StartInternal()

        ' The checks run before the runner is constructed, so nothing is set up when the licence
        ' rejects the settings.
        CheckLicensingRestrictionsBeforeCallingSetupSim()

        m_Runner = New SimulationRunner(g_Context.SimulationSettings)
        Try
            m_Runner.Start()
        Finally
            m_Runner = Nothing
        End Try

    End Sub

    Public Sub PerformOptimizationSimulation()

        ' Called before the Try, so a licensing exception reaches the caller, while a cancellation
        ' during the run is caught below and the method ends quietly.
        CheckLicensingRestrictionsBeforeSettingUpOptimization()

        Try

            m_Runner = New OptimizationRunner(g_Context.SimulationSettings)
            m_Runner.Start()

        Catch ex As OperationCanceledException

        Finally
            m_Runner = Nothing
        End Try

    End Sub

    Public Sub PerformWhatIfAnalysisSimulation()

        CheckLicensingRestrictionsBeforeCallingSetupSim()

        Try

            ' The what-if runner takes both settings objects from the context, so changes made
            ' through either property before this call are included.
            m_Runner = New WhatIfAnalysisRunner(g_Context.SimulationSettings, g_Context.WhatIfAnalysisSettings)
            m_Runner.Start()

        Catch ex As OperationCanceledException

        Finally
            m_Runner = Nothing
        End Try

    End Sub

    ' Used only by Advanced Activities.  Control may not return until the simulation is complete.
    Public Function StartAdvancedToolsSimulation(ByVal p_SimulationNames() As String, ByVal p_CollectDistributionSamples As CollectDistributionSamples, ByVal p_AfterSimulationCallbackMacro As String, ByVal p_AnalysisPerformed As String) As SimulationCompletionStatus

        Try

            ' No licensing check runs on this path; the runner also gets the simulation names, the
            ' sample-collection choice, the callback macro name and the analysis description.
            m_Runner = New SimulationRunner(g_Context.SimulationSettings, p_SimulationNames, p_CollectDistributionSamples, p_AfterSimulationCallbackMacro, p_AnalysisPerformed)
            m_Runner.Start()

            m_Runner = Nothing

            ' As in Start, a run that returns normally with PartialResults set counts as canceled
            ' with partial results.
            If g_Context.SimulationResults.PartialResults = True Then
                Return Galvator.Risk.Main.SimulationCompletionStatus.CanceledPartialResults
            Else
                Return Galvator.Risk.Main.SimulationCompletionStatus.CompletedSuccessfully
            End If

        Catch ex As OperationCanceledException

            If g_Context.SimulationResults IsNot Nothing Then
                Return Galvator.Risk.Main.SimulationCompletionStatus.CanceledPartialResults
            Else
                Return Galvator.Risk.Main.SimulationCompletionStatus.CanceledNoResults
            End If

        Finally

            m_Runner = Nothing
            ' Runs on every exit, including exceptions other than cancellation, which are not
            ' caught here and propagate after the interface is refreshed.
            g_ExcelInterface.Update(False, True, False)

        End Try

    End Function

    Friend Sub RunningSimulationUpdate()

        ' Only forwards while a runner is active.
        If m_Runner IsNot Nothing Then
            m_Runner.UpdateLiveWindows()
        End If

    End Sub

    ' Checks the settings for licensing restrictions before the simulation is set up

    Private Sub CheckLicensingRestrictionsBeforeCallingSetupSim()

        ' Starts as Nothing, so any text left after all checks means at least one restriction
        ' failed.
        Dim l_ErrorToShow As String = Nothing

        AppendErrorString(CheckRandomNumberGeneratorAlgorithm(), l_ErrorToShow)
        AppendErrorString(CheckNumberOfSimulations(), l_ErrorToShow)
        AppendErrorString(CheckNumberOfCPUs(), l_ErrorToShow)
        AppendErrorString(CheckForSRAInformation(), l_ErrorToShow)
        ' These checks take the accumulator ByRef and append to it themselves, instead of
        ' returning a message.
        CheckMacros(l_ErrorToShow)
        CheckReportSettings(l_ErrorToShow)
        CheckDefinedNamesForIllegalDistributions(l_ErrorToShow)

        If l_ErrorToShow IsNot Nothing Then
            ' The header is added once, ahead of all collected messages, so one exception carries
            ' every failure.
            l_ErrorToShow = g_Context.ResourceString(LocalizedStringCategory.LocMes, "LicensingMessage_Header_Simulation") & ControlChars.NewLine & ControlChars.NewLine & l_ErrorToShow

            Throw New PalDisplayableException(l_ErrorToShow)
        End If

    End Sub

    Private Sub CheckLicensingRestrictionsBeforeSettingUpOptimization()

        ' An unlicensed optimizer stops at once with its own message, before the SRA check and
        ' without the optimization header.
        If g_Context.PackFeatureIsLicensed(PackFeature.OptQuattroPro) = False Then
            Throw New PalDisplayableException(g_Context.ResourceString(LocalizedStringCategory.LocMes, "LicensingMessage_NotLicensedToOptimize"))
        End If

        Dim l_ErrorToShow As String = Nothing

        AppendErrorString(CheckForSRAInformation(), l_ErrorToShow)

        If l_ErrorToShow IsNot Nothing Then
            l_ErrorToShow = g_Context.ResourceString(LocalizedStringCategory.LocMes, "LicensingMessage_Header_Optimization") & ControlChars.NewLine & ControlChars.NewLine & l_ErrorToShow

            Throw New PalDisplayableException(l_ErrorToShow)
        End If

    End Sub

    ' Appends the second string to the first, with a couple of newlines between

    Private Sub AppendErrorString(ByVal p_NewErrorMessage As String, ByRef p_ErrorToShow As String)

        ' Worked example: Nothing then "A" gives "A"; then "B" gives "A", two newlines, "B"; a
        ' Nothing message leaves the text unchanged.
        If p_NewErrorMessage IsNot Nothing Then
            If p_ErrorToShow Is Nothing Then
                p_ErrorToShow = p_NewErrorMessage
            Else
                p_ErrorToShow &= ControlChars.NewLine & ControlChars.NewLine & p_NewErrorMessage
            End If
        End If

    End Sub

    Private Function CheckRandomNumberGeneratorAlgorithm() As String

        Dim l_ErrorToShow As String = Nothing

        ' Without the advanced random-number feature, only MersenneTwister is accepted.
        If g_Context.PackFeatureIsLicensed(PackFeature.AdvancedRandomNumbers) = False AndAlso g_Context.SimulationSettings.RandomNumberGenerator <> RandomNumberGenerator.MersenneTwister Then
            l_ErrorToShow = g_Context.ResourceString(LocalizedStringCategory.LocMes, "LicensingMessage_RandomNumberGeneratorNotAvailable")
        End If

        Return l_ErrorToShow

    End Function

    Private Sub CheckMacros(ByRef errorToShow As String)

        ' When the Macros feature is licensed, nothing is added. Otherwise, any mode other than
        ' DoNotUseMacros adds the tool-option message, and DoNotUseMacros with any of the four
        ' macro flags enabled adds the macros message.
        If g_Context.PackFeatureIsLicensed(PackFeature.Macros) = False Then
            ' no macros

            If g_Context.SimulationSettings.MacroMode = MacroMode.DoNotUseMacros Then
                ' macros off

                If g_Context.SimulationSettings.MacroBeforeSimulationEnabled = True OrElse
    g_Context.SimulationSettings.MacroBeforeRecalculationEnabled = True OrElse
    g_Context.SimulationSettings.MacroAfterRecalculationEnabled = True OrElse
    g_Context.SimulationSettings.MacroAfterSimulationEnabled = True Then
                    ' Macros are enabled so report an error
                    AppendErrorString(g_Context.ResourceString(LocalizedStringCategory.LocMes, "LicensingMessage_MacrosNotAvailable"), errorToShow)
                End If

            Else
                ' macros on
                AppendErrorString(g_Context.ResourceString(LocalizedStringCategory.LocMes, "LicensingMessage_ExcelToolOptionNotAvailable"), errorToShow)

            End If

        End If

    End Sub

    Private Function CheckNumberOfSimulations() As String

        Dim l_ErrorToShow As String = Nothing

        ' Without the feature a single simulation passes; NumSimulations of 2 or more adds the
        ' message.
        If g_Context.PackFeatureIsLicensed(PackFeature.MultipleSimulations) = False AndAlso g_Context.SimulationSettings.NumSimulations > 1 Then

            ' Too many simulations for licensing
            l_ErrorToShow = g_Context.ResourceString(LocalizedStringCategory.LocMes, "LicensingMessage_MultipleSimulationsNotAvailable")

        End If

        Return l_ErrorToShow

    End Function

    ''' <summary>
    ''' Applies to the standalone edition or when multi-core support is unlicensed; the limit is
    ''' checked only when multiple-CPU mode is enabled, so a count of 2 passes and 3 adds the
    ''' message.
    ''' </summary>
    Private Function CheckNumberOfCPUs() As String

        Dim l_ErrorToShow As String = Nothing

        ' Check CPU Count
        If g_Context.License.Edition = ProductEdition.Standalone _
        OrElse g_Context.PackFeatureIsLicensed(PackFeature.MultiCoreSupport) = False Then
            ' standalone or no parallel processing support

            If g_Context.SimulationSettings.MultipleCPUMode = MultipleCPUMode.Enabled AndAlso g_Context.SimulationSettings.MultipleCPUCount > 2 Then
                l_ErrorToShow = g_Context.ResourceString(LocalizedStringCategory.LocMes, "LicensingMessage_TooManyCPUs")
            End If

        End If

        Return l_ErrorToShow

    End Function

    Private Sub CheckReportSettings(ByRef errorToShow As String)

        g_Context.PackFeatureIsLicensed(PackFeature.Reports)

    End Sub

    ''' <summary>
    ''' Scans the defined-name formulas of every known workbook for unlicensed distribution
    ''' functions and adds at most one message, because it returns at the first match.
    ''' </summary>
    Private Sub CheckDefinedNamesForIllegalDistributions(ByRef errorToShow As String)

        Dim l_CompoundOK As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.CompoundDist)
        Dim l_SpliceOK As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.SpliceDist)

        Try
            ' When both features are licensed, no workbook names are read at all.
            If l_CompoundOK = False OrElse l_SpliceOK = False Then

                For Each l_RiskBook As RiskWorkbook In g_Context.KnownWorkbooks

                    Dim book As Microsoft.Office.Interop.Excel.Workbook = l_RiskBook.Workbook

                    For Each name As Microsoft.Office.Interop.Excel.Name In book.Names

                        Dim definedNameFormula As String = XLWorkbook.DefinedNameGetFormula(name, True, False)

                        If definedNameFormula IsNot Nothing Then

                            ' The match is a case-insensitive substring search on the formula
                            ' text, and compound is tested before splice, so a name holding both
                            ' reports only the compound message.
                            If l_CompoundOK = False AndAlso definedNameFormula.IndexOf("RiskCompound(", StringComparison.OrdinalIgnoreCase) >= 0 Then
                                AppendErrorString(g_Context.ResourceString(LocalizedStringCategory.LocMes, "LicensingMessage_RiskCompoundInsideDefinedName"), errorToShow)
                                Return
                            ElseIf l_SpliceOK = False AndAlso definedNameFormula.IndexOf("RiskSplice(", StringComparison.OrdinalIgnoreCase) >= 0 Then
                                AppendErrorString(g_Context.ResourceString(LocalizedStringCategory.LocMes, "LicensingMessage_RiskSpliceInsideDefinedName"), errorToShow)
                                Return
                            End If

                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            ' just exit out of routine (on first error, since some errors are expected).
        End Try

    End Sub

    ''' <summary>
    ''' Flags the first known workbook that SRAMain recognizes as an SRA workbook when advanced
    ''' analysis is not licensed; an exception during the scan is swallowed, and the message set so
    ''' far, if any, is returned.
    ''' </summary>
    Private Function CheckForSRAInformation() As String

        Dim l_ErrorToShow As String = Nothing

        Try

            If g_Context.PackFeatureIsLicensed(PackFeature.AdvancedAnalysis) = False Then

                For Each l_RiskBook As RiskWorkbook In g_Context.KnownWorkbooks

                    Dim book As Microsoft.Office.Interop.Excel.Workbook = l_RiskBook.Workbook

                    If SRAMain.IsSRAWorkbook(book) Then
                        l_ErrorToShow = g_Context.ResourceString(LocalizedStringCategory.LocMes, "LicensingMessage_SRANotSupported")
                        ' One SRA workbook is enough for the message, so the remaining workbooks
                        ' are not inspected.
                        Exit For
                    End If
                Next

            End If

        Catch ex As Exception

        End Try

        Return l_ErrorToShow

    End Function

End Class
