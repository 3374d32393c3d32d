' Turns simulation results into a report by choosing a page generator from the setup's layout
' style and then attaching per-sheet Excel settings to the finished report. The generators shown
' share one pattern. The first page is drawn into the caller's DXOutputReport, which is then
' prepared with InitializeMergeReport. Each later page is built in a fresh DXOutputReport and
' merged into it. Every generator checks for cancellation between pages and returns Nothing when
' cancelled, and MakeReport then returns Nothing too. Preview mode ends the page loops early, and
' MakeReport consumes the setup's ExcelPages list, clearing it once its values are copied into
' report parameters.
Option Strict On
Option Explicit On
Option Infer Off

Partial Public Class Utilities
    Inherits DT.Reporting.Utilities

    Private Const c_DEBUG_FORCE_EXCEL_NAMES_VISIBLE As Boolean = True


    Private Const NEW_STANDARD_PREFIX As String = "_AtRisk_SimSetting_"

    'Report Options
    Private Const c_ReportOptions As String = "ReportOptions"
    Private Const c_ReportMuliSelections As String = "ReportMulitSelections"
    Private Const c_ReportGraphOptions As String = "ReportGraphOptions"

    'Selected Range Sections
    Private Const c_ReportSelectedRangeOutputs As String = "ReportSelectedRangeOutputs"
    Private Const c_ReportSelectedRangeInputs As String = "ReportSelectedRangeInputs"
    Private Const c_ReportSelectedRangeSummary As String = "ReportSelectedRangeSummary"
    Private Const c_ReportSelectedRangeDetails As String = "ReportSelectedRangeDetails"
    Private Const c_ReportSelectedRangeSensitivity As String = "ReportSelectedRangeSensitivity"
    Private Const c_ReportSelectedRangeScenarios As String = "ReportSelectedRangeScenarios"


    ''' <summary>
    ''' A fixed limit of 10 exposed as a shared property; the generators in this file iterate
    ''' SelectedSimulations without reading it.
    ''' </summary>
    Public Shared ReadOnly Property MaximumAllowedSimulations As Integer
        Get
            Return 10
        End Get
    End Property
    ''' <summary>
    ''' This is the core 
    ''' </summary>
    Friend Shared Function MakeReport(ByRef p_DXOutputReport As DXOutputReport, _
                                      p_ReportSetup As Main.ReportSetup, _
                                      p_SimulationResults As Main.SimulationResults, _
                                      p_Context As Main.RiskContext, _
                                      p_SimpleProgressWindow As DT.CoreUI.ISimpleProgressWindow) As DT.Reporting.Report

        ' These five strings each hold one entry per Excel page, in the same order, so position i
        ' in every string describes the same sheet.
        Dim l_SheetNames As String
        Dim l_SheetLandscapes As String
        Dim l_SheetRequiresPostDevExUpdate As String
        Dim l_SheetSimulationIndex As String
        Dim l_IsOutputReport As String

        ' A cancellation before any work returns Nothing and leaves the caller's report object as
        ' it was.
        If DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) Then
            Return Nothing
        End If

        ' Each case replaces the caller's ByRef report with whatever its generator returns, which
        ' may be the same object with pages merged in, or Nothing after a cancel. The
        ' overlaid-simulations generators take no simulation results, and the time-series
        ' generator takes only the setup and the progress window.
        Select Case p_ReportSetup.ReportUniversalLayoutStyle
            Case DT.Reporting.ReportUniversalLayoutStyle.OutputsLargeGraphs
                p_DXOutputReport = GenerateOutputsLargeGraphsReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.OutputsLegacyQuickReportV7
                p_DXOutputReport = GenerateOutputsCompactReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.OutputsOverlaidOutputs
                p_DXOutputReport = GenerateOutputsOverlaidReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.OutputsOverlaidSimulations
                p_DXOutputReport = GenerateOutputsOverlaidSimulationsReport(p_DXOutputReport, p_ReportSetup, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.OutputsLargeTables
                p_DXOutputReport = GenerateOutputLargeTablesReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.OutputsTornadoGraphAndTable
                p_DXOutputReport = GenerateOutputsTornadoTableReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.InputsDistributionGraphAndTable
                p_DXOutputReport = GenerateInputDistributionTableReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.InputsOverlaidInputs
                p_DXOutputReport = GenerateInputsOverlaidReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.InputsOverlaidSimulations
                p_DXOutputReport = GenerateInputsOverlaidSimulationsReport(p_DXOutputReport, p_ReportSetup, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.InputsTimeSeries
                p_DXOutputReport = GenerateInputsTimeSeriesReport(p_DXOutputReport, p_ReportSetup, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.SummaryOutputs
                p_DXOutputReport = GenerateSummaryOutputsReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.SummaryInputs
                p_DXOutputReport = GenerateSummaryInputsReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.SummaryInputsOutputs
                p_DXOutputReport = GenerateSummaryInputsOutputsReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.DetailsOutputs
                p_DXOutputReport = GenerateDetailOutputsReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.DetailsInputs
                p_DXOutputReport = GenerateDetailInputsReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.DetailsInputsOutputs
                p_DXOutputReport = GenerateDetailInputsOutputsReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.SensitivityTable
                p_DXOutputReport = GenerateSensitivityTableReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.SensitivityGraphTable
                p_DXOutputReport = GenerateSensitivityGraphTableReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.SensitivityScatter
                p_DXOutputReport = GenerateSensitivityScattersReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.ScenariosTable
                p_DXOutputReport = GenerateScenariosTableReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.ScenariosScatter
                p_DXOutputReport = GenerateScenariosScatterReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.SimulationDataInputs
                p_DXOutputReport = GenerateSimulationDataInputsReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.SimulationDataOutputs
                p_DXOutputReport = GenerateSimulationDataOutputsReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.SimulationDataOutputsInputs
                p_DXOutputReport = GenerateSimulationDataOutputsInputsReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case DT.Reporting.ReportUniversalLayoutStyle.ScenariosGraphTable
                p_DXOutputReport = GenerateScenariosGraphTableReport(p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, p_SimpleProgressWindow)
            Case Else
                'Not yet implemented
                Dim l_NotYetDoneMessage As String = "Not yet implemented."
                ' A layout style with no case is cast to DXOutputReport's own enum and rendered as
                ' a placeholder page carrying the message. The caller's report object is kept
                ' rather than replaced.
                p_DXOutputReport.MakeReportNotImplemented(CType(p_ReportSetup.ReportUniversalLayoutStyle, DXOutputReport.ReportUniversalLayoutStyle), l_NotYetDoneMessage)
        End Select

        ' Checked again after generation so that a cancel during page building skips the parameter
        ' writes and returns Nothing instead of a partial report.
        If DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) Then
            Return Nothing
        End If

        ' Sheet names are joined with a pipe. For pages named Summary and Details, the value is
        ' "Summary|Details".
        l_SheetNames = String.Join("|", p_ReportSetup.ExcelPages.Select(Function(x) x.ExcelSheetName))

        'for portrait/landscape
        l_SheetLandscapes = String.Join("|", p_ReportSetup.ExcelPages.Select(Function(x) x.ExcelSheetIsLandscape.ToString()))

        'hack for Filled In Grid
        l_SheetRequiresPostDevExUpdate = String.Join("|", p_ReportSetup.ExcelPages.Select(Function(x) x.RequirePostDevExUpdate.ToString()))


        ' Each page's simulation index is written as text, so pages from simulations 0 and 2 give
        ' "0|2".
        l_SheetSimulationIndex = String.Join("|", p_ReportSetup.ExcelPages.Select(Function(x) x.SimulationIndex.ToString()))

        'For ReportMap sheet (output or input)
        l_IsOutputReport = String.Join("|", p_ReportSetup.ExcelPages.Select(Function(x) x.IsOutputReport.ToString()))

        ' The five joined strings go into named report parameters. After this the ExcelPages list
        ' is cleared, so a following MakeReport call reads only pages recorded since then.
        p_DXOutputReport.Parameters("ReportSheetName").Value = l_SheetNames
        p_DXOutputReport.Parameters("ReportSheetOrientation").Value = l_SheetLandscapes
        p_DXOutputReport.Parameters("ReportRequiresPostDevExUpdate").Value = l_SheetRequiresPostDevExUpdate
        p_DXOutputReport.Parameters("ReportSheetSimulationIndex").Value = l_SheetSimulationIndex
        p_DXOutputReport.Parameters("IsOutputReport").Value = l_IsOutputReport

        'empty that list
        p_ReportSetup.ExcelPages.Clear()

        ' The filled DXOutputReport is wrapped in the shared Report type returned to callers.
        Return New DT.Reporting.Report(p_DXOutputReport)


    End Function

    ''' <summary>
    ''' Builds three scenario pages, scenario indexes 0 to 2, for every output of every selected
    ''' simulation. For each simulation the order is output 0 scenarios 0, 1, 2, then each further
    ''' output's three scenarios. With 2 simulations and 2 outputs this yields 12 pages, matching
    ''' the progress total of 2 × 2 × 3.
    ''' </summary>
    Private Shared Function GenerateScenariosGraphTableReport(p_DXOutputReport As DXOutputReport, _
                                                   p_ReportSetup As Main.ReportSetup, _
                                                   p_SimulationResults As Main.SimulationResults, _
                                                   p_Context As Main.RiskContext, _
                                                   p_SimpleProgressWindow As DT.CoreUI.ISimpleProgressWindow) As DXOutputReport
        ' Becomes True once the caller's report holds the very first page, after which every page
        ' is built separately and merged.
        Dim l_First As Boolean = False

        'No outputs = No graphs
        If p_ReportSetup.OutputResultsRef.Count <= 0 Then
            Return p_DXOutputReport
        End If

        ' The progress maximum counts one step per scenario page, three per output per simulation.
        DT.Reporting.Utilities.InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(Main.ReportType.ScenariosV8, p_ReportSetup), _
                                                  p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfOutputs * 3)

        'For the selected simulations selected, do the following...
        For Each l_SimulationIndex As Integer In p_ReportSetup.SelectedSimulations

            If DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing
            End If

            If l_First = False Then

                Dim l_ScenarioIndex As Integer = 0
                ' The first page, output 0 and scenario 0 of the first simulation, is drawn
                ' directly into the caller's report.
                p_DXOutputReport.MakeReportScenariosLargeTornadoAndTable(0, l_SimulationIndex, p_SimulationResults.NumOutputs, p_SimulationResults.NumInputs, p_SimulationResults, l_ScenarioIndex)
                ' Merge preparation always happens here, even if only one page will follow,
                ' because later pages are merged into this object.
                p_DXOutputReport.InitializeMergeReport()
                DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
                ' In preview the whole simulation loop ends after that single page, so neither the
                ' other scenarios nor other outputs are built.
                If p_ReportSetup.PreviewMode = True Then Exit For
                ' Reuses l_ScenarioIndex to add scenarios 1 and 2 for output 0 of the first
                ' simulation, each in its own report object merged into the main one.
                For l_ScenarioIndex = 1 To 2 ' for each additional scenarios
                    If DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                        Return Nothing
                    End If
                    Dim l_DXOutputReport As New DXOutputReport(p_ReportSetup, p_Context)
                    l_DXOutputReport.MakeReportScenariosLargeTornadoAndTable(0, l_SimulationIndex, p_SimulationResults.NumOutputs, p_SimulationResults.NumInputs, p_SimulationResults, l_ScenarioIndex)
                    p_DXOutputReport.MergeReport(l_DXOutputReport)
                    DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
                Next l_ScenarioIndex
                l_First = True
            Else 'all pages together
                ' For every simulation after the first, output 0's three scenario pages are all
                ' built separately and merged, since the main page already exists.
                For l_ScenarioIndex As Integer = 0 To 2 ' for each scenarios
                    If DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                        Return Nothing
                    End If
                    Dim l_DXOutputReport As New DXOutputReport(p_ReportSetup, p_Context)
                    l_DXOutputReport.MakeReportScenariosLargeTornadoAndTable(0, l_SimulationIndex, p_SimulationResults.NumOutputs, p_SimulationResults.NumInputs, p_SimulationResults, l_ScenarioIndex)
                    p_DXOutputReport.MergeReport(l_DXOutputReport)
                    DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
                Next l_ScenarioIndex
            End If

            ' Outputs 1 onward get their three scenario pages for the current simulation, after
            ' output 0 has been handled by the branches above.
            If p_ReportSetup.NumberOfOutputs > 1 Then
                For l_OutputIndex As Integer = 1 To p_ReportSetup.NumberOfOutputs - 1 'for each additional output
                    For l_ScenarioIndex As Integer = 0 To 2 ' for each additional scenarios
                        If DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                            Return Nothing
                        End If
                        Dim l_DXOutputReport As New DXOutputReport(p_ReportSetup, p_Context)
                        l_DXOutputReport.MakeReportScenariosLargeTornadoAndTable(l_OutputIndex, l_SimulationIndex, p_SimulationResults.NumOutputs, p_SimulationResults.NumInputs, p_SimulationResults, l_ScenarioIndex)
                        p_DXOutputReport.MergeReport(l_DXOutputReport)
                        DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
                    Next l_ScenarioIndex
                Next l_OutputIndex
            End If
        Next l_SimulationIndex

        Return p_DXOutputReport

    End Function

    ''' <summary>
    ''' Produces, for each selected simulation and output, a group of scatter-and-table pages with
    ''' one page per scenario, delegated to BuildScenarioReportPages. Progress advances once per
    ''' output group, not once per scenario page. With 2 simulations and 3 outputs, the first
    ''' simulation's output 0 goes straight into the caller's report, and the other five groups are
    ''' merged in.
    ''' </summary>
    Private Shared Function GenerateScenariosScatterReport(p_DXOutputReport As DXOutputReport, _
                                           p_ReportSetup As Main.ReportSetup, _
                                           p_SimulationResults As Main.SimulationResults, _
                                           p_Context As Main.RiskContext, _
                                           p_SimpleProgressWindow As DT.CoreUI.ISimpleProgressWindow) As DXOutputReport

        Dim l_AlreadyDidFirstPage As Boolean = False

        ' With no output references the caller's report is returned untouched and no progress
        ' window is set up.
        If p_ReportSetup.OutputResultsRef.Count <= 0 Then
            Return p_DXOutputReport
        End If

        DT.Reporting.Utilities.InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(Main.ReportType.ScenariosV8, p_ReportSetup), _
                                                  p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfOutputs)

        For Each l_SimulationIndex As Integer In p_ReportSetup.SelectedSimulations
            ' Reset to 0 for each simulation. Only the first simulation moves it to 1, because its
            ' output 0 group has already gone into the caller's report.
            Dim l_FirstPageLoopIndex As Integer = 0

            If DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing
            End If

            If l_AlreadyDidFirstPage = False Then
                ' Writes the first output group directly into the caller's report. The helper
                ' prepares that report for merging when it first draws scenario 0.
                BuildScenarioReportPages(l_FirstPageLoopIndex, p_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, l_SimulationIndex)

                l_FirstPageLoopIndex = 1 'Start here with iteration on the For below...
                l_AlreadyDidFirstPage = True
                DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
            End If

            ' In preview the loop stops after the first simulation's output 0 group, which still
            ' contains every scenario page.
            If p_ReportSetup.PreviewMode = True Then Exit For
            For l_OutputIndex As Integer = l_FirstPageLoopIndex To p_ReportSetup.NumberOfOutputs - 1
                If DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing
                End If

                ' Each further output group is assembled in its own report, which may hold several
                ' merged scenario pages, before that report is merged into the main one.
                Dim l_DXOutputReport As New DXOutputReport(p_ReportSetup, p_Context)
                BuildScenarioReportPages(l_OutputIndex, l_DXOutputReport, p_ReportSetup, p_SimulationResults, p_Context, l_SimulationIndex)
                p_DXOutputReport.MergeReport(l_DXOutputReport)
                DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
            Next l_OutputIndex
        Next l_SimulationIndex

        Return p_DXOutputReport

    End Function

    ''' <summary>
    ''' Builds a single report page for report type scenarios scatter depending on the number of scenarios
    ''' </summary>
    Private Shared Sub BuildScenarioReportPages( _
        p_OutputIndex As Integer, _
        p_DXOutputReport As DXOutputReport, _
        p_ReportSetup As Main.ReportSetup, _
        p_SimulationResults As Main.SimulationResults, _
        p_Context As Main.RiskContext, _
        p_SimulationIndex As Integer)
        ' Scenario 0 is drawn into the passed report, and scenarios 1 onward are each drawn into a
        ' new report and merged into it. With zero scenarios nothing is drawn and the passed
        ' report is left as it was.
        Dim l_DXOutputReport As DXOutputReport, l_Scenario As Integer

        For l_Scenario = 0 To p_ReportSetup.ScenariosAnalysisSetting.Scenarios.Count - 1

            If l_Scenario = 0 Then
                'first page of the report
                p_DXOutputReport.MakeScenarioScattersTablePage(p_OutputIndex, p_SimulationIndex, _
                                                               p_SimulationResults.NumOutputs, _
                                                               p_SimulationResults.NumInputs, _
                                                               p_SimulationResults, l_Scenario)
                ' Merge preparation runs only when the report does not already have merged pages.
                ' On the main report it therefore runs at most once, and a fresh sub-report gets
                ' it before its extra scenario pages arrive.
                If p_DXOutputReport.HasMergedPages = False Then
                    p_DXOutputReport.InitializeMergeReport()
                End If
            Else
                ' Every additional scenario needs its own report object because a DXOutputReport
                ' here holds one made page before merging.
                l_DXOutputReport = New DXOutputReport(p_ReportSetup, p_Context)
                l_DXOutputReport.MakeScenarioScattersTablePage(p_OutputIndex, p_SimulationIndex, _
                                                               p_SimulationResults.NumOutputs, _
                                                               p_SimulationResults.NumInputs, _
                                                               p_SimulationResults, l_Scenario)
                p_DXOutputReport.MergeReport(l_DXOutputReport)
            End If

        Next l_Scenario
    End Sub

    ''' <summary>
    ''' Builds one multi-scenario page per output per selected simulation through
    ''' MakeReportScenariosMultiple, in simulation order then output order. With 2 simulations and 2
    ''' outputs there are four pages and four progress steps.
    ''' </summary>
    Private Shared Function GenerateScenariosTableReport(p_DXOutputReport As DXOutputReport, _
                                           p_ReportSetup As Main.ReportSetup, _
                                           p_SimulationResults As Main.SimulationResults, _
                                           p_Context As Main.RiskContext, _
                                           p_SimpleProgressWindow As DT.CoreUI.ISimpleProgressWindow) As DXOutputReport

        Dim l_AlreadyDidFirstPage As Boolean = False

        ' With no output references nothing is drawn, and the caller's report comes back
        ' unchanged.
        If p_ReportSetup.OutputResultsRef.Count <= 0 Then

            Return p_DXOutputReport
        End If

        DT.Reporting.Utilities.InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(Main.ReportType.ScenariosV8, p_ReportSetup), _
                                                  p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfOutputs)

        For Each l_SimulationIndex As Integer In p_ReportSetup.SelectedSimulations
            Dim l_FirstPageLoopIndex As Integer = 0

            If DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing
            End If

            If l_AlreadyDidFirstPage = False Then
                p_DXOutputReport.MakeReportScenariosMultiple(0, l_SimulationIndex, p_SimulationResults.NumOutputs,
                                                         p_SimulationResults.NumInputs, p_SimulationResults)

                ' Merge preparation is done only if more pages can follow, meaning more than one
                ' simulation or more than one output. With 1 simulation and 1 output the report
                ' stays a single unprepared page. This test reads the output count from the
                ' results, while the loops below use the setup's NumberOfOutputs.
                If p_ReportSetup.SelectedSimulations.Count > 1 Or p_SimulationResults.NumOutputs > 1 Then
                    p_DXOutputReport.InitializeMergeReport()
                End If

                ' Makes the first simulation's output loop start at 1, since output 0 is already
                ' drawn. Later simulations start again at 0.
                l_FirstPageLoopIndex = 1 'Start here with iteration on the For below...
                l_AlreadyDidFirstPage = True
                DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
            End If

            ' Preview stops after the first page, leaving every other output and simulation out.
            If p_ReportSetup.PreviewMode = True Then Exit For
            For l_OutputIndex As Integer = l_FirstPageLoopIndex To p_ReportSetup.NumberOfOutputs - 1
                If DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing
                End If

                Dim l_DXOutputReport As New DXOutputReport(p_ReportSetup, p_Context)
                ' Each additional output page is built in its own report and merged into the main
                ' one, in loop order.
                l_DXOutputReport.MakeReportScenariosMultiple(l_OutputIndex, l_SimulationIndex, p_SimulationResults.NumOutputs,
                                                         p_SimulationResults.NumInputs, p_SimulationResults)
                p_DXOutputReport.MergeReport(l_DXOutputReport)
                DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
            Next l_OutputIndex
        Next l_SimulationIndex

        Return p_DXOutputReport

    End Function

    ''' <summary>
    ''' Draws one sensitivity scatter-and-table page per output per selected simulation, using the
    ''' setup's SensitivitySettings. Unlike the scenario generators, it runs even when there are no
    ''' output references. With zero outputs or no selected simulations, the caller's report comes
    ''' back without pages.
    ''' </summary>
    Private Shared Function GenerateSensitivityScattersReport(p_DXOutputReport As DXOutputReport, _
                                       p_ReportSetup As Main.ReportSetup, _
                                       p_SimulationResults As Main.SimulationResults, _
                                       p_Context As Main.RiskContext,
                                       p_SimpleProgressWindow As DT.CoreUI.ISimpleProgressWindow) As DXOutputReport
        ' Tracks whether the caller's report has received its page. Every page after that is built
        ' in a fresh report and merged.
        Dim l_AlreadyDidFirstPage As Boolean = False

        ' The progress maximum is simulations times outputs, one step per page.
        DT.Reporting.Utilities.InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(Main.ReportType.SensitivitiesV8, p_ReportSetup), _
                                                  p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfOutputs)

        For Each l_SimulationIndex As Integer In p_ReportSetup.SelectedSimulations
            For l_OutputIndex As Integer = 0 To p_ReportSetup.NumberOfOutputs - 1
                If DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing
                End If

                ' Only the very first page, output 0 of the first simulation, goes directly into
                ' the caller's report.
                If l_AlreadyDidFirstPage = False Then
                    p_DXOutputReport.MakeReportSensitivityScatterTablePage(l_OutputIndex, l_SimulationIndex, p_SimulationResults.NumOutputs, p_SimulationResults.NumInputs,
                                                                         p_SimulationResults, p_ReportSetup.SensitivitySettings)

                    'because all reports start with an intial report... each totally new report starts by intializing the whole thing for combining down the line
                    'as we slowly add each simulation.
                    If p_ReportSetup.SelectedSimulations.Count > 1 Or p_ReportSetup.NumberOfOutputs > 1 Then
                        p_DXOutputReport.InitializeMergeReport()
                    End If
                    l_AlreadyDidFirstPage = True

                Else
                    Dim l_DXOutputReport As New DXOutputReport(p_ReportSetup, p_Context)
                    l_DXOutputReport.MakeReportSensitivityScatterTablePage(l_OutputIndex, l_SimulationIndex, p_SimulationResults.NumOutputs, p_SimulationResults.NumInputs,
                                                                               p_SimulationResults, p_ReportSetup.SensitivitySettings)
                    p_DXOutputReport.MergeReport(l_DXOutputReport)
                End If
                ' Progress advances after each page, whether it was drawn directly or merged.
                DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
                ' This Exit For leaves only the output loop. In preview, each selected simulation
                ' still adds its output 0 page, so three selected simulations give three pages.
                If p_ReportSetup.PreviewMode = True Then Exit For
            Next
        Next
        ' The caller's report comes back holding the first page and every merged page, in
        ' simulation-then-output order.
        Return p_DXOutputReport
    End Function

End Class
