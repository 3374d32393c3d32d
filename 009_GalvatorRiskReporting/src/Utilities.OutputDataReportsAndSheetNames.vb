' Builds DevExpress reports for several output, input time-series and simulation-data layouts by
' rendering one page group per output or simulation entry and merging the pieces into a single
' DXOutputReport. It also maps layout styles to sheet names and to page orientation. The
' multi-piece Generate functions share one order: set up the optional progress window, fill the
' caller's report with the first piece, call InitializeMergeReport when more pieces will follow
' (the time-series builder skips this step), then build each further piece in a fresh
' DXOutputReport with the same setup and context and MergeReport it into the first. A cancel
' request returns Nothing. PreviewMode stops after the first piece, so a preview holds only one
' page group. GetReportSheetName and GetReportSheetOrientation are lookups on
' ReportUniversalLayoutStyle that do not call the report builders.
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.Extensions
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.Reporting.Reporting
Imports Galvator.DT.Reporting.ReportSmart
Imports Galvator.DT.Simulation
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Schedule
Imports System.Windows.Forms
Imports Galvator.DT.XLUtil
Imports DevExpress.Utils


Partial Public Class Utilities
    ''' <summary>
    ''' Produces one overlay page group per output index from 0 to NumberOfOutputs - 1, and the
    ''' caller's report receives index 0. With NumberOfOutputs = 3 the progress maximum is 3: index
    ''' 0 is made in place, InitializeMergeReport runs, then indexes 1 and 2 are each made in a new
    ''' DXOutputReport and merged. With zero outputs the loop body never runs and the report comes
    ''' back unchanged.
    ''' </summary>
    Private Shared Function GenerateOutputsOverlaidSimulationsReport(p_DXOutputReport As DXOutputReport,
                                                                     p_ReportSetup As ReportSetup,
                                                                     p_Context As RiskContext,
                                                                     p_SimpleProgressWindow As ISimpleProgressWindow) _
                                                                     As DXOutputReport
        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.OutputsV8,
                                                                p_ReportSetup),
                                        p_ReportSetup.NumberOfOutputs)

        ' Create Report
        For i As Integer = 0 To p_ReportSetup.NumberOfOutputs - 1
            ' Checked before each piece, so a cancel discards any pages built so far and the
            ' caller gets Nothing instead of a partial report.
            If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing ' Return with empty report
            End If

            If i = 0 Then
                p_DXOutputReport.MakeReportOutputsOverlaySimulations(i) ' Make first report

                ' Merge mode is only set up when at least one more piece will be merged; a
                ' single-output report stays a plain report.
                If p_ReportSetup.NumberOfOutputs > 1 Then
                    p_DXOutputReport.InitializeMergeReport()
                End If
            Else
                ' Each later piece gets its own report built from the same setup and context, so
                ' its layout matches the first before it is appended.
                Dim DXGeneratedReportSubReport As DXOutputReport = New DXOutputReport(p_ReportSetup, p_Context)
                DXGeneratedReportSubReport.MakeReportOutputsOverlaySimulations(i) ' Make subsequent reports
                p_DXOutputReport.MergeReport(DXGeneratedReportSubReport) ' Merge report with first report
            End If

            IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
            ' In preview only the first output is built; the progress count has already been
            ' advanced once before leaving.
            If p_ReportSetup.PreviewMode Then
                Exit For
            End If
        Next

        Return p_DXOutputReport
    End Function

    ''' <summary>
    ''' Overlays outputs once per entry of SelectedSimulations, in the order of that collection; the
    ''' loop variable holds the entry's value, not its position. The progress maximum equals the
    ''' number of selected entries and advances once per piece.
    ''' </summary>
    Private Shared Function GenerateOutputsOverlaidReport(p_DXOutputReport As DXOutputReport,
                                                          p_ReportSetup As ReportSetup,
                                                          p_SimulationResults As SimulationResults,
                                                          p_Context As RiskContext,
                                                          p_SimpleProgressWindow As ISimpleProgressWindow) _
                                                          As DXOutputReport
        ' Marks whether the caller's report has already received its first piece; For Each offers
        ' no index, so this flag replaces the i = 0 test used by the simulations overlay.
        Dim bFirst As Boolean

        bFirst = False

        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.OutputsV8,
                                                                p_ReportSetup),
                                        p_ReportSetup.SelectedSimulations.Count)

        ' Create Report
        For Each nOutputIndex As Integer In p_ReportSetup.SelectedSimulations
            If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing ' Return with empty report
            End If

            If bFirst = False Then
                p_DXOutputReport.MakeReportOutputsOverlayOutputs(nOutputIndex)

                ' Merge mode is needed only when a second selected entry will follow.
                If p_ReportSetup.SelectedSimulations.Count > 1 Then
                    p_DXOutputReport.InitializeMergeReport()
                End If

                bFirst = True
            Else
                Dim DXGeneratedReportSubReport As DXOutputReport = New DXOutputReport(p_ReportSetup, p_Context)
                DXGeneratedReportSubReport.MakeReportOutputsOverlayOutputs(nOutputIndex)
                p_DXOutputReport.MergeReport(DXGeneratedReportSubReport)
            End If

            IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
            If p_ReportSetup.PreviewMode Then
                Exit For
            End If
        Next

        Return p_DXOutputReport
    End Function

    ''' <summary>
    ''' Builds a compact page for every pair of selected entry and output index, so the progress
    ''' maximum is entries × outputs. With 2 entries and 3 outputs the order is (0,s1) in place,
    ''' then (1,s1), (2,s1), (0,s2), (1,s2), (2,s2) merged, six progress steps in total.
    ''' </summary>
    Private Shared Function GenerateOutputsCompactReport(p_DXOutputReport As DXOutputReport,
                                                         p_ReportSetup As ReportSetup,
                                                         p_SimulationResults As SimulationResults,
                                                         p_Context As RiskContext,
                                                         p_SimpleProgressWindow As ISimpleProgressWindow) _
                                                         As DXOutputReport
        Dim bFirst As Boolean
        Dim nStart As Integer

        bFirst = False

        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.OutputsV8,
                                                                p_ReportSetup),
                                        p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfOutputs)

        ' Create Report
        For Each nOutputIndex As Integer In p_ReportSetup.SelectedSimulations
            ' Reset for each entry so that only the first entry skips output 0, which is already
            ' in the caller's report; later entries start their inner loop at 0.
            nStart = 0

            If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing ' Return with empty report
            End If

            If bFirst = False Then
                p_DXOutputReport.MakeReportOutputsCompact(0, nOutputIndex)

                ' Either a second output or a second entry means further pieces will be merged
                ' after this one.
                If p_ReportSetup.NumberOfOutputs > 1 Or p_ReportSetup.SelectedSimulations.Count > 1 Then
                    p_DXOutputReport.InitializeMergeReport()
                End If

                ' Output 0 of the first entry is done, so the inner loop below begins at 1 for
                ' this entry.
                nStart = 1

                bFirst = True
                IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
            End If

            ' Placed before the inner loop, so preview mode keeps just the single first page
            ' (output 0 of the first entry).
            If p_ReportSetup.PreviewMode Then
                Exit For
            End If

            For i As Integer = nStart To p_ReportSetup.NumberOfOutputs - 1
                ' Cancel is also checked per output, so a long inner loop can be stopped between
                ' pieces.
                If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing ' Return with empty report
                End If
                Dim DXGeneratedReportSubReport As DXOutputReport = New DXOutputReport(p_ReportSetup, p_Context)
                DXGeneratedReportSubReport.MakeReportOutputsCompact(i, nOutputIndex)
                p_DXOutputReport.MergeReport(DXGeneratedReportSubReport)
                IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
            Next
        Next

        Return p_DXOutputReport
    End Function

    ''' <summary>
    ''' Same traversal as the compact builder but calling MakeReportOutputsLargeGraphs: output 0 of
    ''' the first selected entry fills the caller's report, and unless cancelled or in preview,
    ''' every other (output, entry) pair is merged after it, entries outer and outputs inner.
    ''' </summary>
    Private Shared Function GenerateOutputsLargeGraphsReport(p_DXOutputReport As DXOutputReport,
                                                             p_ReportSetup As ReportSetup,
                                                             p_SimulationResults As SimulationResults,
                                                             p_Context As RiskContext,
                                                             p_SimpleProgressWindow As ISimpleProgressWindow) _
                                                             As DXOutputReport
        Dim bFirst As Boolean
        Dim nStart As Integer

        bFirst = False

        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.OutputsV8,
                                                                p_ReportSetup),
                                        p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfOutputs)

        ' Create Report
        For Each nOutputIndex As Integer In p_ReportSetup.SelectedSimulations
            nStart = 0

            If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing ' Return with empty report
            End If

            If bFirst = False Then
                p_DXOutputReport.MakeReportOutputsLargeGraphs(0, nOutputIndex)
                If p_ReportSetup.SelectedSimulations.Count > 1 Or p_ReportSetup.NumberOfOutputs > 1 Then
                    p_DXOutputReport.InitializeMergeReport()
                End If

                ' Skips output 0 for the first entry only, since that page already sits in the
                ' caller's report.
                nStart = 1

                bFirst = True
                IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
            End If

            ' Preview mode stops after the first large-graph page.
            If p_ReportSetup.PreviewMode Then
                Exit For
            End If

            For i As Integer = nStart To p_ReportSetup.NumberOfOutputs - 1
                If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing ' Return with empty report
                End If
                Dim DXGeneratedReportSubReport As DXOutputReport = New DXOutputReport(p_ReportSetup, p_Context)
                DXGeneratedReportSubReport.MakeReportOutputsLargeGraphs(i, nOutputIndex)
                p_DXOutputReport.MergeReport(DXGeneratedReportSubReport)
                IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
            Next
        Next

        Return p_DXOutputReport
    End Function

    ''' <summary>
    ''' Builds time-series pages grouped by input category: for each selected entry the inputs from
    ''' GetInputsCollectionForTS are split into sections by row-heading category name, and each
    ''' section becomes one MakeReportTimeSeries piece. Unlike the other builders it does not call
    ''' InitializeMergeReport before merging.
    ''' </summary>
    Private Shared Function GenerateInputsTimeSeriesReport(p_DXOutputReport As DXOutputReport,
                                                           p_ReportSetup As ReportSetup,
                                                           p_SimpleProgressWindow As ISimpleProgressWindow) _
                                                           As DXOutputReport
        ' True once the caller's report holds the first section; every later section, across all
        ' entries, is merged in as a new report.
        Dim bFirst As Boolean
        bFirst = False

        With p_ReportSetup.Context.SimulationResults
            ' Initialize Progress Window
            InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.InputsV8,
                                                                    p_ReportSetup),
                                            p_ReportSetup.SelectedSimulations.Count)

            ' Create Report
            For Each nOutputIndex As Integer In p_ReportSetup.SelectedSimulations
                If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing ' Return with empty report
                End If

                ' The input collection is fetched per entry, so the sections are rebuilt for each
                ' selected entry.
                Dim CompleteInputCollection = GetInputsCollectionForTS(p_ReportSetup, nOutputIndex)

                ' Group By keeps groups in the order in which each category name first appears in
                ' the collection. The query is deferred, so Sections.Count and the For Each below
                ' each run the grouping.
                Dim Sections =
                        (From item In CompleteInputCollection Group item
                         By SectionName = item.InputCategoryName(HeadingType.RowHeading)
                         Into Group
                         Select New ReportTSGroup(SectionName, Group.ToList())
                         )

                ' The maximum set before the loop counts one step per entry; once the sections are
                ' known it is replaced by entries × sections of the current entry, e.g. 2 entries
                ' with 3 sections gives 6. It is reset on every entry, so it follows the latest
                ' entry's section count.
                If p_SimpleProgressWindow IsNot Nothing Then
                    p_SimpleProgressWindow.MaxCount = p_ReportSetup.SelectedSimulations.Count * Sections.Count
                End If


                For Each Group In Sections
                    If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                        Return Nothing ' Return with empty report
                    End If

                    If bFirst = False Then
                        p_DXOutputReport.MakeReportTimeSeries(Group, p_ReportSetup, nOutputIndex)
                        bFirst = True
                    Else
                        Dim DXOutputReportSubReport As New DXOutputReport(p_ReportSetup, p_ReportSetup.Context)
                        DXOutputReportSubReport.MakeReportTimeSeries(Group, p_ReportSetup, nOutputIndex)
                        p_DXOutputReport.MergeReport(DXOutputReportSubReport)
                    End If


                    ' In preview the inner loop leaves before advancing progress, and the outer
                    ' check below then stops all further entries, leaving only the first section.
                    If p_ReportSetup.PreviewMode Then
                        Exit For
                    End If

                    IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
                Next

                If p_ReportSetup.PreviewMode Then
                    Exit For
                End If
            Next
        End With

        Return p_DXOutputReport
    End Function

    ''' <summary>
    ''' Used when there is nothing else to report: a fresh report holding only the given warning
    ''' items, independent of any report the caller already had.
    ''' </summary>
    Private Shared Function GenerateEmptyReport(p_ListWarningItems As List(Of AutomaticReportWarningItem),
                                                p_ReportSetup As ReportSetup) As DXOutputReport
        Dim Report = New DXOutputReport(p_ReportSetup, p_ReportSetup.Context)
        Report.MakeReportEmpty(p_ListWarningItems, p_ReportSetup)

        Return Report
    End Function

    ''' <summary>
    ''' Builds simulation-data pages for inputs (the False flag to MakeReportSimulationData), once
    ''' per selected entry. The progress window is handed to MakeReportSimulationData; this method
    ''' itself never advances the count.
    ''' </summary>
    Private Shared Function GenerateSimulationDataInputsReport(p_DXGeneratedReport As DXOutputReport,
                                                                 p_ReportSetup As ReportSetup,
                                                                 p_SimulationResults As SimulationResults,
                                                                 p_Context As RiskContext,
                                                                 p_SimpleProgressWindow As ISimpleProgressWindow) _
                                                                 As DXOutputReport
        Dim bFirst As Boolean
        bFirst = False

        ' Initialized even when the early return below follows, so the window shows the maximum of
        ' entries × inputs in either case.
        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.SimulationData,
                                                                p_ReportSetup),
                                        p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfInputs)

        ' Returning the caller's report rather than Nothing keeps this case distinct from a
        ' cancel.
        If p_ReportSetup.InputResultsRef.Count <= 0 Then Return p_DXGeneratedReport ' Input is NOT asked for. Nothing to do, return generated report

        For Each nOutputIndex As Integer In p_ReportSetup.SelectedSimulations
            If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing ' Return with empty report
            End If

            If bFirst = False Then
                p_DXGeneratedReport.MakeReportSimulationData(nOutputIndex, False, p_SimpleProgressWindow)
                ' Merge setup happens only when a second entry will be appended.
                If p_ReportSetup.SelectedSimulations.Count > 1 Then
                    p_DXGeneratedReport.InitializeMergeReport()
                End If

                bFirst = True
            Else
                Dim DXGeneratedReportSubReport As DXOutputReport = New DXOutputReport(p_ReportSetup, p_Context)
                DXGeneratedReportSubReport.MakeReportSimulationData(nOutputIndex, False, p_SimpleProgressWindow)
                p_DXGeneratedReport.MergeReport(DXGeneratedReportSubReport)
            End If

            ' Preview ends after the first entry's input data.
            If p_ReportSetup.PreviewMode Then
                Exit For
            End If
        Next

        Return p_DXGeneratedReport
    End Function

    ''' <summary>
    ''' Output counterpart of the inputs builder: the same flow, passing True to
    ''' MakeReportSimulationData and sizing progress by entries × outputs. It returns the caller's
    ''' report untouched when no output results are requested.
    ''' </summary>
    Private Shared Function GenerateSimulationDataOutputsReport(p_DXGeneratedReport As DXOutputReport,
                                                              p_ReportSetup As ReportSetup,
                                                              p_SimulationResults As SimulationResults,
                                                              p_Context As RiskContext,
                                                              p_SimpleProgressWindow As ISimpleProgressWindow) _
                                                              As DXOutputReport
        Dim bFirst As Boolean
        bFirst = False

        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.SimulationData,
                                                                p_ReportSetup),
                                        p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfOutputs)

        If p_ReportSetup.OutputResultsRef.Count <= 0 Then Return p_DXGeneratedReport ' OutputResultsList is NOT asked for. Nothing to do, return generated report

        For Each nOutputIndex As Integer In p_ReportSetup.SelectedSimulations
            If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing ' Return with empty report
            End If

            If bFirst = False Then
                p_DXGeneratedReport.MakeReportSimulationData(nOutputIndex, True, p_SimpleProgressWindow) ' make first report

                If p_ReportSetup.SelectedSimulations.Count > 1 Then
                    p_DXGeneratedReport.InitializeMergeReport()
                End If

                bFirst = True

            Else
                Dim DXGeneratedReportSubReport As DXOutputReport = New DXOutputReport(p_ReportSetup, p_Context)
                DXGeneratedReportSubReport.MakeReportSimulationData(nOutputIndex, True, p_SimpleProgressWindow) ' make subsequent reports
                p_DXGeneratedReport.MergeReport(DXGeneratedReportSubReport) ' merge report with first report
            End If

            If p_ReportSetup.PreviewMode Then
                Exit For
            End If
        Next

        Return p_DXGeneratedReport
    End Function

    ''' <summary>
    ''' Combines both data kinds per selected entry: output data first (when OutputResultsRef is not
    ''' empty), then input data (when InputResultsRef is not empty and NumInputsWithSavedSamples
    ''' &gt; 0). With 2 entries and both kinds present, the order is s1 outputs in place, then s1
    ''' inputs, s2 outputs and s2 inputs merged. The single bFirst flag is shared by both parts, so
    ''' if outputs are absent the first entry's input page becomes the base report.
    ''' </summary>
    Private Shared Function GenerateSimulationDataOutputsInputsReport(p_DXGeneratedReport As DXOutputReport,
                                                                      p_ReportSetup As ReportSetup,
                                                                      p_SimulationResults As SimulationResults,
                                                                      p_Context As RiskContext,
                                                                      p_SimpleProgressWindow As ISimpleProgressWindow) _
                                                                      As DXOutputReport
        Dim bFirst As Boolean
        bFirst = False

        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.SimulationData,
                                                                p_ReportSetup),
                                        p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfOutputs)

        ' Returns early only when neither kind is requested; And evaluates both counts.
        If p_ReportSetup.OutputResultsRef.Count <= 0 And p_ReportSetup.InputResultsRef.Count <= 0 Then Return p_DXGeneratedReport ' Output is NOT asked for. Nothing to do, return generated report

        For Each nOutputIndex As Integer In p_ReportSetup.SelectedSimulations
            If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing ' Return with empty report
            End If

            If p_ReportSetup.OutputResultsRef.Count > 0 Then
                If bFirst = False Then
                    p_DXGeneratedReport.MakeReportSimulationData(nOutputIndex, True, p_SimpleProgressWindow)
                    ' And binds tighter than Or, so this reads: more than one entry, or input
                    ' pages will follow for this same entry. Either way another piece is coming.
                    If p_ReportSetup.SelectedSimulations.Count > 1 Or p_ReportSetup.InputResultsRef.Count > 0 And p_SimulationResults.NumInputsWithSavedSamples > 0 Then
                        ' HasMergedPages keeps merge mode from being initialized a second time on
                        ' a report that already holds merged pages.
                        If Not p_DXGeneratedReport.HasMergedPages Then
                            p_DXGeneratedReport.InitializeMergeReport()
                        End If
                    End If

                    bFirst = True
                Else
                    Dim DXGeneratedReportSubReport As DXOutputReport = New DXOutputReport(p_ReportSetup, p_Context)
                    DXGeneratedReportSubReport.MakeReportSimulationData(nOutputIndex, True, p_SimpleProgressWindow)
                    p_DXGeneratedReport.MergeReport(DXGeneratedReportSubReport)
                End If

                ' Leaving here ends the whole For loop, so a preview with outputs requested shows
                ' only the first entry's output data and no input data.
                If p_ReportSetup.PreviewMode Then
                    Exit For
                End If
            End If
            ' Input pages also need saved samples for at least one input; with
            ' NumInputsWithSavedSamples = 0 only output pages are produced, even if inputs were
            ' requested.
            If p_ReportSetup.InputResultsRef.Count > 0 And p_SimulationResults.NumInputsWithSavedSamples > 0 Then
                If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing ' Return with empty report
                End If

                If bFirst = False Then
                    p_DXGeneratedReport.MakeReportSimulationData(nOutputIndex, False, p_SimpleProgressWindow)
                    ' When the input page is the base (no outputs requested), merge setup depends
                    ' only on there being another entry.
                    If p_ReportSetup.SelectedSimulations.Count > 1 Then
                        If Not p_DXGeneratedReport.HasMergedPages Then
                            p_DXGeneratedReport.InitializeMergeReport()
                        End If
                    End If

                    bFirst = True
                Else
                    Dim DXGeneratedReportSubReport As DXOutputReport = New DXOutputReport(p_ReportSetup, p_Context)
                    DXGeneratedReportSubReport.MakeReportSimulationData(nOutputIndex, False, p_SimpleProgressWindow)
                    p_DXGeneratedReport.MergeReport(DXGeneratedReportSubReport)
                End If

                If p_ReportSetup.PreviewMode Then
                    Exit For
                End If
            End If
        Next

        Return p_DXGeneratedReport
    End Function

    'Get the reports sheet name using the report universal style setting.
    'This is used for xml spreadsheet. Not required for excel.
    Friend Shared Function GetReportSheetName(p_Context As ProductContext, p_ReportUniversalLayoutStyle As ReportUniversalLayoutStyle) As String
        ' Static local: the string server is created on the first call, from that call's context,
        ' and reused by every later call. Each case below looks up a resource key under it.
        Static cs As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Reports, "Reports_ReportSheetName")

        ' Several layout styles share one key. The large-table, large-graph, tornado and legacy
        ' output layouts map to Output, the input graph layouts to Input, both sensitivity layouts
        ' to Sensitivity and the scenario layouts to Scenarios. Any style not listed falls through
        ' to ReportsElse.
        Select Case p_ReportUniversalLayoutStyle
            Case ReportUniversalLayoutStyle.OutputsLargeTables,
                     ReportUniversalLayoutStyle.OutputsLargeGraphs,
                     ReportUniversalLayoutStyle.OutputsTornadoGraphAndTable,
                     ReportUniversalLayoutStyle.OutputsLargeGraphs,
                     ReportUniversalLayoutStyle.OutputsLegacyQuickReportV7
                Return cs.ResourceString("Output", Nothing, Nothing, Nothing) ' Reports_ReportSheetName_Output 

            ' The overlay keys differ by one letter: overlaid outputs use OutputsOverlay and
            ' overlaid simulations use OutputOverlay; the input overlay cases follow the same
            ' pattern.
            Case ReportUniversalLayoutStyle.OutputsOverlaidOutputs
                Return cs.ResourceString("OutputsOverlay", Nothing, Nothing, Nothing) ' Reports_ReportSheetName_OutputsOverlay 

            Case ReportUniversalLayoutStyle.OutputsOverlaidSimulations
                Return cs.ResourceString("OutputOverlay", Nothing, Nothing, Nothing) ' Reports_ReportSheetName_OutputOverlay 

            Case ReportUniversalLayoutStyle.InputsLargeGraphs,
                     ReportUniversalLayoutStyle.InputsDistributionGraphAndTable,
                     ReportUniversalLayoutStyle.InputsLargeGraphs
                Return cs.ResourceString("Input", Nothing, Nothing, Nothing) ' Reports_ReportSheetName_Input 

            Case ReportUniversalLayoutStyle.InputsOverlaidInputs
                Return cs.ResourceString("InputsOverlay", Nothing, Nothing, Nothing) ' Reports_ReportSheetName_InputsOverlay 

            Case ReportUniversalLayoutStyle.InputsTimeSeries
                Return cs.ResourceString("TimeSeries", Nothing, Nothing, Nothing) ' TimeSeries 

            Case ReportUniversalLayoutStyle.InputsOverlaidSimulations
                Return cs.ResourceString("InputOverlay", Nothing, Nothing, Nothing) ' Reports_ReportSheetName_InputOverlay 

            Case ReportUniversalLayoutStyle.SummaryOutputs
                Return cs.ResourceString("SummaryOutputs", Nothing, Nothing, Nothing) ' SummaryOutputs 

            Case ReportUniversalLayoutStyle.SummaryInputs
                Return cs.ResourceString("SummaryInputs", Nothing, Nothing, Nothing) ' SummaryInputs 

            Case ReportUniversalLayoutStyle.SummaryInputsOutputs
                Return cs.ResourceString("SummaryOutputsInputs", Nothing, Nothing, Nothing) ' SummaryOutputs/Inputs 

            Case ReportUniversalLayoutStyle.DetailsOutputs
                Return cs.ResourceString("DetailedOutputs", Nothing, Nothing, Nothing) ' DetailedOutputs 

            Case ReportUniversalLayoutStyle.DetailsInputs
                Return cs.ResourceString("DetailedInputs", Nothing, Nothing, Nothing) ' DetailedInputs 

            Case ReportUniversalLayoutStyle.DetailsInputsOutputs
                Return cs.ResourceString("DetailedOutputsInputs", Nothing, Nothing, Nothing) ' Detailed Outputs/Inputs 

            Case ReportUniversalLayoutStyle.SensitivityGraphTable,
                     ReportUniversalLayoutStyle.SensitivityScatter
                Return cs.ResourceString("Sensitivity", Nothing, Nothing, Nothing) ' Reports_ReportSheetName_Sensitivity 

            Case ReportUniversalLayoutStyle.ScenariosTable,
                 ReportUniversalLayoutStyle.ScenariosGraphTable,
                 ReportUniversalLayoutStyle.ScenariosGraphTable
                Return cs.ResourceString("Scenarios", Nothing, Nothing, Nothing) ' Reports_ReportSheetName_Scenarios 

            Case ReportUniversalLayoutStyle.WarningReport
                Return cs.ResourceString("WarningReport", Nothing, Nothing, Nothing) ' Reports_ReportSheetName_WarningReport 

                'Add tab for outputs, inputs and outputs and inputs (Simulation data report)
            Case ReportUniversalLayoutStyle.SimulationDataInputs
                Return cs.ResourceString("SimulationDataInputs", Nothing, Nothing, Nothing) ' Reports_ReportSheetName_SimulationDataInputs 

            Case ReportUniversalLayoutStyle.SimulationDataOutputs
                Return cs.ResourceString("SimulationDataOutputs", Nothing, Nothing, Nothing) ' Reports_ReportSheetName_SimulationDataOutputs

            Case ReportUniversalLayoutStyle.SimulationDataOutputsInputs
                Return cs.ResourceString("SimulationDataOutputsInputs", Nothing, Nothing, Nothing) ' Reports_ReportSheetName_SimulationDataOutputsInputs 

            Case Else
                Return cs.ResourceString("ReportsElse", Nothing, Nothing, Nothing) ' Reports_ReportSheetName_ReportsElse 
        End Select

    End Function

    'Get the orientation of report sheet
    Friend Shared Function GetReportSheetOrientation(p_ReportUniversalLayoutStyle As ReportUniversalLayoutStyle) As Boolean
        ' Defaults to portrait (False); True means landscape. Only the three Details layouts and
        ' the three SimulationData layouts set True. For example DetailsInputs returns True, while
        ' WarningReport or any unlisted style returns False.
        Dim bIsLandscape As Boolean = False
        Select Case p_ReportUniversalLayoutStyle
            Case ReportUniversalLayoutStyle.OutputsLargeTables,
             ReportUniversalLayoutStyle.OutputsLargeGraphs,
             ReportUniversalLayoutStyle.OutputsTornadoGraphAndTable,
             ReportUniversalLayoutStyle.OutputsLargeGraphs,
             ReportUniversalLayoutStyle.OutputsLegacyQuickReportV7
                bIsLandscape = False

            Case ReportUniversalLayoutStyle.OutputsOverlaidOutputs
                bIsLandscape = False

            Case ReportUniversalLayoutStyle.OutputsOverlaidSimulations
                bIsLandscape = False

            Case ReportUniversalLayoutStyle.InputsLargeGraphs,
                        ReportUniversalLayoutStyle.InputsDistributionGraphAndTable,
                        ReportUniversalLayoutStyle.InputsLargeGraphs
                bIsLandscape = False

            Case ReportUniversalLayoutStyle.InputsOverlaidInputs
                bIsLandscape = False

            Case ReportUniversalLayoutStyle.InputsTimeSeries
                bIsLandscape = False

            Case ReportUniversalLayoutStyle.InputsOverlaidSimulations
                bIsLandscape = False

            Case ReportUniversalLayoutStyle.SummaryOutputs
                bIsLandscape = False

            Case ReportUniversalLayoutStyle.SummaryInputs
                bIsLandscape = False

            Case ReportUniversalLayoutStyle.SummaryInputsOutputs
                bIsLandscape = False

            Case ReportUniversalLayoutStyle.DetailsOutputs
                bIsLandscape = True

            Case ReportUniversalLayoutStyle.DetailsInputs
                bIsLandscape = True

            Case ReportUniversalLayoutStyle.DetailsInputsOutputs
                bIsLandscape = True

            Case ReportUniversalLayoutStyle.SensitivityGraphTable,
             ReportUniversalLayoutStyle.SensitivityScatter
                bIsLandscape = False

            Case ReportUniversalLayoutStyle.ScenariosTable,
                 ReportUniversalLayoutStyle.ScenariosGraphTable,
                 ReportUniversalLayoutStyle.ScenariosGraphTable
                bIsLandscape = False

            Case ReportUniversalLayoutStyle.WarningReport
                bIsLandscape = False

            ' The simulation-data sheets share the landscape setting of the detail sheets.
            Case ReportUniversalLayoutStyle.SimulationDataOutputsInputs,
                ReportUniversalLayoutStyle.SimulationDataOutputs,
                ReportUniversalLayoutStyle.SimulationDataInputs
                bIsLandscape = True
            Case Else
                bIsLandscape = False
        End Select

        Return bIsLandscape
    End Function


End Class
