Imports Galvator.Risk.Main
Imports Galvator.Risk.Schedule
Imports Galvator.DT.Reporting
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.Risk.MainUI
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors
Imports Galvator.DT.Core
Imports Galvator.DT.Simulation
Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil

Partial Public Class Utilities

#Region "DX Functions"

#Region "Overlay Report Functions"

    ''' <summary>
    ''' DO NOT HAVE INPUTS DEFINED FOR REPORT SETUP OVERLAY ANALYSIS OPTIONS
    ''' </summary>
    ''' <param name="p_DXOutputReport"></param>
    ''' <param name="p_ReportSetup"></param>
    ''' <param name="p_SimpleProgressWindow"></param>
    ''' <returns></returns>
    ''' <remarks>Functionality is new 10/13/06.</remarks>
    Private Shared Function GenerateInputsOverlaidSimulationsReport(ByVal p_DXOutputReport As DXOutputReport, ByVal p_ReportSetup As ReportSetup,
            ByVal p_Context As RiskContext, ByVal p_SimpleProgressWindow As ISimpleProgressWindow) As DXOutputReport
        ' One page is built per input. Input 0 goes into the passed report, and every later
        ' input is built in its own report and merged in.
        Dim l_LoopInput As Integer

        'the report header name is the same name as the new graph name of how to merge the simulations
        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.InputsV8, p_ReportSetup), p_ReportSetup.NumberOfInputs)

        ' With zero inputs the loop is skipped and the passed report is returned unchanged,
        ' with the progress total set to zero.
        For l_LoopInput = 0 To p_ReportSetup.NumberOfInputs - 1

            ' Cancel is checked before each page. Nothing is returned instead of the report,
            ' so callers must test for Nothing before using the result.
            If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing
            End If

            If l_LoopInput = 0 Then
                p_DXOutputReport.MakeReportInputsOverlaySimulations(l_LoopInput)
                ' Merge setup runs only when more inputs will follow, so it always precedes
                ' the first MergeReport call below.
                If p_ReportSetup.NumberOfInputs > 1 Then p_DXOutputReport.InitializeMergeReport()
            Else
                Dim l_DXOutputReportTemp As DXOutputReport
                l_DXOutputReportTemp = New DXOutputReport(p_ReportSetup, p_Context)
                l_DXOutputReportTemp.MakeReportInputsOverlaySimulations(l_LoopInput)
                p_DXOutputReport.MergeReport(l_DXOutputReportTemp)
            End If

            ' The tick comes before the preview check, so the single preview page is still
            ' counted.
            IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)

            ' If in preview only create the first overlay simulation report
            If p_ReportSetup.PreviewMode Then
                Exit For
            End If
        Next

        Return p_DXOutputReport

    End Function

    ''' <summary>
    ''' DO NOT HAVE INPUTS DEFINED FOR REPORT SETUP OVERLAY ANALYSIS OPTIONS
    ''' </summary>
    ''' <param name="p_DXOutputReport"></param>
    ''' <param name="p_ReportSetup"></param>
    ''' <param name="p_SimulationResults"></param>
    ''' <param name="p_SimpleProgressWindow"></param>
    ''' <returns></returns>
    ''' <remarks>Functionality is new 10/13/06.</remarks>
    Private Shared Function GenerateInputsOverlaidReport(ByVal p_DXOutputReport As DXOutputReport, ByVal p_ReportSetup As ReportSetup, ByVal p_SimulationResults As SimulationResults, ByVal p_Context As RiskContext, ByVal p_SimpleProgressWindow As ISimpleProgressWindow) As DXOutputReport
        ' One page is built per selected simulation. The flag records whether the passed
        ' report already holds the first page.
        Dim l_FirstReport As Boolean = False

        'the InputsOverlaid report has a separate graph for each input with overlays of the chosen simulations
        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.InputsV8, p_ReportSetup), p_ReportSetup.SelectedSimulations.Count)

        For Each l_SimIndex As Integer In p_ReportSetup.SelectedSimulations

            If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing
            End If

            If Not l_FirstReport Then
                p_DXOutputReport.MakeReportInputsOverlayInputs(l_SimIndex)
                ' This condition counts completed simulations in the results, not the selected
                ' ones.
                If p_SimulationResults.NumCompletedSimulations > 1 Then p_DXOutputReport.InitializeMergeReport()
                l_FirstReport = True
            Else
                Dim l_DXOutputReportTemp As DXOutputReport
                l_DXOutputReportTemp = New DXOutputReport(p_ReportSetup, p_Context)
                l_DXOutputReportTemp.MakeReportInputsOverlayInputs(l_SimIndex)
                p_DXOutputReport.MergeReport(l_DXOutputReportTemp)
            End If

            IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)

            ' If in preview only create the first overlay input report
            If p_ReportSetup.PreviewMode Then
                Exit For
            End If
        Next

        Return p_DXOutputReport

    End Function

#End Region 'Overlay Report Functions

#Region "Input Dist Report Functions"

    ''' <summary>
    ''' This report has a table for EACH input distribution and graphs of that ditribution for all selected simulations
    ''' A new "Distribution" functions "RiskGraphInputMultiTheoretical" and "RiskGraphInputTheoreticalMultiDist" creates
    ''' the new graph's "RiskNewGraph().RiskTheoreticalGraph().RiskTheoreticalGraphDistribution" updated with functionality to
    ''' graph the "InputTheoretical" of each selected simulation and returns a "distObject" to be inserted into the chart set function.
    ''' </summary>
    ''' <param name="p_DXOutputReport">The dx output report where we will put the input table theoretical section</param>
    ''' <param name="p_ReportSetup">the report setup to analyze</param>
    ''' <param name="p_Context">The risk context object</param>
    ''' <param name="p_SimulationResults">the simulation results object that contains the simuation result to analyze</param>
    ''' <param name="p_SimpleProgressWindow">The simple progress window</param>
    ''' <returns>p_DxOutputReport The dx output report that contains the input Table theoretical data</returns>
    ''' <remarks>Implemented must still convert to theoretical data (arrays) for all selected simulations and determine what of these values needs to go into an array </remarks>
    Private Shared Function GenerateInputDistributionTableReport(ByVal p_DXOutputReport As DXOutputReport, ByVal p_ReportSetup As ReportSetup,
            ByVal p_SimulationResults As SimulationResults, ByVal p_Context As RiskContext, ByVal p_SimpleProgressWindow As ISimpleProgressWindow) As DXOutputReport

        ' Pages are added simulation by simulation and, within each, input by input. The
        ' progress total is simulations times inputs, and each page adds one tick.
        Dim l_FirstReport As Boolean = False
        Dim l_LoopWithinSim As Integer

        'the report header name is the same name as the new graph name of how to merge the simulations
        'the InputDistributionTableGraph report has a separate graph for each input with overlays of the chosen simulations on the same graph
        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.InputsV8, p_ReportSetup), p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfInputs)

        For Each l_SimIndex As Integer In p_ReportSetup.SelectedSimulations
            ' Reset for every simulation, so only the first simulation skips input 0. That
            ' simulation already built input 0 into the passed report.
            l_LoopWithinSim = 0

            If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing
            End If

            If Not l_FirstReport Then
                p_DXOutputReport.MakeReportInputsTheoretical(l_LoopWithinSim, l_SimIndex)
                ' Merge setup is needed if any second page can follow, whether another input
                ' or another simulation.
                If p_ReportSetup.NumberOfInputs > 1 Or p_ReportSetup.SelectedSimulations.Count > 1 Then p_DXOutputReport.InitializeMergeReport()
                l_FirstReport = True
                ' Example: 2 simulations and 3 inputs give input 0 built here, inputs 1 and 2
                ' merged for the first simulation, then inputs 0 to 2 merged for the second.
                ' That makes six pages and six ticks, matching the total of 2 times 3.
                l_LoopWithinSim = 1
                IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
            End If

            ' Preview leaves before the inner loop, so only input 0 of the first simulation is
            ' built.
            If p_ReportSetup.PreviewMode Then
                Exit For
            End If

            ' For the first simulation with a single input, the range is 1 to 0 and the loop
            ' is skipped.
            For l_LoopWithinSim2 As Integer = l_LoopWithinSim To p_ReportSetup.NumberOfInputs - 1
                If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing
                End If
                Dim l_DXOutputReportTemp As DXOutputReport
                l_DXOutputReportTemp = New DXOutputReport(p_ReportSetup, p_Context)

                l_DXOutputReportTemp.MakeReportInputsTheoretical(l_LoopWithinSim2, l_SimIndex)
                p_DXOutputReport.MergeReport(l_DXOutputReportTemp)

                IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)

            Next
        Next

        Return p_DXOutputReport

    End Function

#End Region 'Input Dist Report Functions

#End Region

#Region "Multiple Simes - Sections Of Report Code To Merge Or Run For"

    ''' <summary>
    ''' This private function is used to make the sensitivity graph and table report.  For each selected simulation it adds
    ''' a large tornado and table page for each output.
    ''' </summary>
    ''' <param name="p_DXOutputReport">the current report</param>
    ''' <param name="p_ReportSetup">the report setup object contains the report setup information</param>
    ''' <param name="p_SimulationResults">the simulation results of all simulations that were joined for the report</param>
    ''' <param name="p_Context">the current risk Context information</param>
    ''' <param name="p_SimpleProgressWindow">the current progress window</param>
    ''' <remarks></remarks>
    Private Shared Function GenerateSensitivityGraphTableReport(ByVal p_DXOutputReport As DXOutputReport, ByVal p_ReportSetup As ReportSetup, ByVal p_SimulationResults As SimulationResults, ByVal p_Context As RiskContext, ByVal p_SimpleProgressWindow As ISimpleProgressWindow) As DXOutputReport
        ' The first selected simulation's output 0 lands in the passed report. Every other
        ' simulation and output pair is built in its own report and merged in.
        Dim l_FirstReport As Boolean = False
        Dim l_LoopWithinSim As Integer

        ' With no output results referenced, nothing is built, the progress window is not
        ' initialized and the passed report is returned as it came in.
        If p_ReportSetup.OutputResultsRef.Count > 0 Then

            InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.SensitivitiesV8, p_ReportSetup), p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfOutputs)

            For Each l_SimIndex As Integer In p_ReportSetup.SelectedSimulations
                l_LoopWithinSim = 0
                If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing
                End If

                If Not l_FirstReport Then
                    'call function to add item to output report
                    p_DXOutputReport.MakeReportLargeTornadoAndTable(l_LoopWithinSim, l_SimIndex, p_ReportSetup.SensitivitySettings.CalculationMethod, p_ReportSetup.SensitivitySettings)
                    ' The output count tested here comes from the simulation results, while
                    ' the inner loop below runs to the setup's NumberOfOutputs.
                    If p_ReportSetup.SelectedSimulations.Count > 1 Or p_SimulationResults.NumOutputs > 1 Then p_DXOutputReport.InitializeMergeReport()
                    ' The inner loop starts at output 1 for the first simulation only. The
                    ' reset at the top of the outer loop gives later simulations output 0.
                    l_LoopWithinSim = 1
                    l_FirstReport = True
                    IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
                End If

                ' If in preview, only create the first output report
                If p_ReportSetup.PreviewMode Then
                    Exit For
                End If

                For l_LoopWithinSim2 As Integer = l_LoopWithinSim To p_ReportSetup.NumberOfOutputs - 1
                    If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                        Return Nothing
                    End If

                    Dim l_DXOutputReportTemp As DXOutputReport
                    l_DXOutputReportTemp = New DXOutputReport(p_ReportSetup, p_Context)

                    l_DXOutputReportTemp.MakeReportLargeTornadoAndTable(l_LoopWithinSim2, l_SimIndex, p_ReportSetup.SensitivitySettings.CalculationMethod, p_ReportSetup.SensitivitySettings)
                    p_DXOutputReport.MergeReport(l_DXOutputReportTemp)

                    IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
                Next
            Next
        End If

        Return p_DXOutputReport

    End Function

    ''' <summary>
    ''' This private function is used to make the sensitivity report.  It takes in the code from
    ''' DxReporting MakeReportSensitivity No Large Table Message Box Portion.
    ''' </summary>
    ''' <param name="p_DXOutputReport">the current report</param>
    ''' <param name="p_ReportSetup">the report setup object contains the report setup information</param>
    ''' <param name="p_SimulationResults">the simulation results of all simulations that were joined for the report</param>
    ''' <param name="p_Context">the current risk Context information</param>
    ''' <param name="p_SimpleProgressWindow">the current progress window</param>
    ''' <remarks>Privata function created on November 26, 2008 code not tested future interations of the report will change reports to work like this</remarks>
    Private Shared Function GenerateSensitivityTableReport(ByVal p_DXOutputReport As DXOutputReport, ByVal p_ReportSetup As ReportSetup, ByVal p_SimulationResults As SimulationResults, ByVal p_Context As RiskContext, ByVal p_SimpleProgressWindow As ISimpleProgressWindow) As DXOutputReport
        ' Every simulation and output pair is built inside one nested loop. The first pair
        ' goes into the passed report and the rest are merged into it.
        Dim l_FirstReport As Boolean = False
        Dim l_LoopWithinSims As Integer

        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.SensitivitiesV8, p_ReportSetup), p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfOutputs)

        For Each l_SimIndex As Integer In p_ReportSetup.SelectedSimulations


            'Test November 20, 2008 made sure loop does not blow up and that progress shows the correct information
            For l_LoopWithinSims = 0 To p_ReportSetup.NumberOfOutputs - 1
                If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing
                End If
                'Place break point in test if the first report set is performed after the breakpoint (joining all of the simulations for the report setup
                If l_FirstReport = False Then
                    'call function to add item to output report
                    p_DXOutputReport.MakeReportSensitivityMultiple(l_LoopWithinSims, l_SimIndex, p_SimulationResults, p_ReportSetup.SensitivitySettings.CalculationMethod, p_ReportSetup.SensitivitySettings)
                    ' Merge setup is done whenever another page can follow, that is, more
                    ' completed simulations or more outputs.
                    If p_SimulationResults.NumCompletedSimulations > 1 Or p_ReportSetup.NumberOfOutputs > 1 Then p_DXOutputReport.InitializeMergeReport()
                    l_FirstReport = True
                Else
                    'add reports for sensitivity output (tornado table)
                    Dim l_DXOutputReportTemp As DXOutputReport
                    l_DXOutputReportTemp = New DXOutputReport(p_ReportSetup, p_Context)
                    l_DXOutputReportTemp.MakeReportSensitivityMultiple(l_LoopWithinSims, l_SimIndex, p_SimulationResults, p_ReportSetup.SensitivitySettings.CalculationMethod, p_ReportSetup.SensitivitySettings)
                    p_DXOutputReport.MergeReport(l_DXOutputReportTemp)

                End If

                'If there are more than one outputs then reporting does part of the data twice
                IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
                ' If in preview, only add a page for the first output
                If p_ReportSetup.PreviewMode Then
                    ' Exit For leaves only the output loop; the check after that loop leaves
                    ' the simulation loop, so only the first page is built.
                    Exit For
                End If
            Next

            ' If in preview, only create the first simulation report
            If p_ReportSetup.PreviewMode Then
                Exit For
            End If
        Next

        Return p_DXOutputReport

    End Function


    ''' <summary>
    ''' This private function is used to make the detail report Inputs AND Outputs.  It takes in the code from
    ''' DxReporting SensitivityMultipleGraphsAndTable Page Section
    ''' </summary>
    ''' <param name="p_DXOutputReport">the current report</param>
    ''' <param name="p_ReportSetup">the report setup object contains the report setup information</param>
    ''' <param name="p_SimulationResults">the simulation results of all simulations that were joined for the report</param>
    ''' <param name="p_Context">the current risk Context information</param>
    ''' <param name="p_SimpleProgressWindow">the current progress window</param>
    ''' <remarks>Privata function created on November 26, 2008 code not tested future interations of the report will change reports to work like this</remarks>
    Private Shared Function GenerateDetailInputsOutputsReport(ByRef p_DXOutputReport As DXOutputReport, ByVal p_ReportSetup As ReportSetup, ByVal p_SimulationResults As SimulationResults, ByVal p_Context As RiskContext, ByVal p_SimpleProgressWindow As ISimpleProgressWindow) As DXOutputReport
        ' For each simulation the output pages come first, then the input pages. This method
        ' never advances the progress itself; the progress window is handed to the page
        ' builders.
        Dim l_FirstReport As Boolean = False
        Dim l_blnIncludeGraphs As Integer
        ' The progress total counts inputs plus outputs for every selected simulation.
        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.DetailedStatisticsV8, p_ReportSetup), p_ReportSetup.SelectedSimulations.Count * (p_ReportSetup.NumberOfInputs + p_ReportSetup.NumberOfOutputs))
        If p_ReportSetup.IncludeGraphsDetails Then
            ' The page builders take the graph switch as 1 or 0 rather than as a Boolean.
            l_blnIncludeGraphs = 1
        Else
            l_blnIncludeGraphs = 0
        End If
        For Each l_SimIndex As Integer In p_ReportSetup.SelectedSimulations
            If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing
            End If


            ' Output pages are added only when outputs are referenced. Otherwise the input
            ' pages below decide which report holds the first page.
            If p_ReportSetup.OutputResultsRef.Count > 0 Then

                'Test November 20, 2008 made sure loop does not blow up and that progress shows the correct information
                'If there are more than one outputs then reporting does part of the data twice
                'the progress window increase needs to be

                If l_FirstReport = False Then
                    'call function to add item to output report
                    p_DXOutputReport.MakeReportDetailsOutputs(0, l_SimIndex, l_blnIncludeGraphs, 9, 13, 4, p_SimpleProgressWindow, p_ExcelReport:=False)
                    ' Merge setup is also needed when inputs with saved samples exist, because
                    ' their pages are merged into this same report further down.
                    If p_ReportSetup.SelectedSimulations.Count > 1 Or p_SimulationResults.NumInputsWithSavedSamples > 0 Then p_DXOutputReport.InitializeMergeReport()
                    l_FirstReport = True
                Else
                    Dim l_DXOutputReportTemp As DXOutputReport
                    l_DXOutputReportTemp = New DXOutputReport(p_ReportSetup, p_Context)
                    l_DXOutputReportTemp.MakeReportDetailsOutputs(0, l_SimIndex, l_blnIncludeGraphs, 9, 13, 4, p_SimpleProgressWindow, p_ExcelReport:=False)
                    p_DXOutputReport.MergeReport(l_DXOutputReportTemp)

                End If

                ' If in preview only create the first simulation report
                If p_ReportSetup.PreviewMode Then
                    ' This exits the simulation loop. In preview, when outputs are present, no
                    ' input page is added for any simulation.
                    Exit For
                End If

            End If
            ' Input pages need both saved input samples in the results and referenced inputs
            ' in the setup.
            If p_SimulationResults.NumInputsWithSavedSamples > 0 And p_ReportSetup.InputResultsRef.Count > 0 Then
                Dim l_DXOutputReportTemp As New DXOutputReport(p_ReportSetup, p_Context)
                l_DXOutputReportTemp.MakeReportDetailsInputs(0, l_SimIndex, l_blnIncludeGraphs, 9, 13, 4, p_SimpleProgressWindow)
                ' When no output page was built, the input report takes the place of the
                ' passed one. The parameter is ByRef, so the caller's variable is replaced as
                ' well.
                If l_FirstReport Then
                    p_DXOutputReport.MergeReport(l_DXOutputReportTemp)
                Else
                    p_DXOutputReport = l_DXOutputReportTemp
                    If p_ReportSetup.SelectedSimulations.Count > 1 Then
                        ' Merge setup runs only if the report taking over has not been set up
                        ' for merging already.
                        If Not p_DXOutputReport.HasMergedPages Then p_DXOutputReport.InitializeMergeReport()
                    End If
                End If


                ' If in preview only create the first simulation report
                If p_ReportSetup.PreviewMode Then
                    Exit For
                End If
            End If

        Next

        Return p_DXOutputReport

    End Function

    ''' <summary>
    ''' This private function is used to make the detail report inputs Only.  It takes in the code from
    ''' DxReporting SensitivityMultipleGraphsAndTable Page Section
    ''' </summary>
    ''' <param name="p_DXOutputReport">the current report</param>
    ''' <param name="p_ReportSetup">the report setup object contains the report setup information</param>
    ''' <param name="p_SimulationResults">the simulation results of all simulations that were joined for the report</param>
    ''' <param name="p_Context">the current risk Context information</param>
    ''' <param name="p_SimpleProgressWindow">the current progress window</param>
    ''' <remarks>Privata function created on November 26, 2008 code not tested future interations of the report will change reports to work like this</remarks>
    Private Shared Function GenerateDetailInputsReport(ByVal p_DXOutputReport As DXOutputReport, ByVal p_ReportSetup As ReportSetup, ByVal p_SimulationResults As SimulationResults, ByVal p_Context As RiskContext, ByVal p_SimpleProgressWindow As ISimpleProgressWindow) As DXOutputReport
        ' Input pages only, one call per selected simulation. Nothing is built when no inputs
        ' are referenced.
        Dim l_FirstReport As Boolean = False
        Dim l_blnIncludeGraphs As Integer

        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.DetailedStatisticsV8, p_ReportSetup), p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfInputs)

        If p_ReportSetup.IncludeGraphsDetails Then
            l_blnIncludeGraphs = 1
        Else
            l_blnIncludeGraphs = 0
        End If

        ' With no referenced inputs the progress window is still initialized, but nothing is
        ' built and the passed report is returned unchanged.
        If p_ReportSetup.InputResultsRef.Count > 0 Then

            For Each l_SimIndex As Integer In p_ReportSetup.SelectedSimulations
                If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing
                End If


                'Test November 20, 2008 made sure loop does not blow up and that progress shows the correct information
                'If there are more than one outputs then reporting does part of the data twice
                'the progress window increase needs to be

                If l_FirstReport = False Then
                    'call function to add item to output report
                    p_DXOutputReport.MakeReportDetailsInputs(0, l_SimIndex, l_blnIncludeGraphs, 9, 13, 4, p_SimpleProgressWindow)
                    ' A single selected simulation means no page will be merged, so merge
                    ' setup is skipped.
                    If p_ReportSetup.SelectedSimulations.Count > 1 Then p_DXOutputReport.InitializeMergeReport()
                    l_FirstReport = True
                Else
                    Dim l_DXOutputReportTemp As DXOutputReport
                    l_DXOutputReportTemp = New DXOutputReport(p_ReportSetup, p_Context)
                    l_DXOutputReportTemp.MakeReportDetailsInputs(0, l_SimIndex, l_blnIncludeGraphs, 9, 13, 4, p_SimpleProgressWindow)
                    p_DXOutputReport.MergeReport(l_DXOutputReportTemp)

                End If

                ' If in preview, only create the first report of all the input and output reports
                If p_ReportSetup.PreviewMode Then
                    Exit For
                End If
            Next
        End If

        Return p_DXOutputReport

    End Function


    ''' <summary>
    ''' This private function is used to make the detail report Outputs Only.  It takes in the code from
    ''' DxReporting SensitivityMultipleGraphsAndTable Page Section
    ''' </summary>
    ''' <param name="p_DXOutputReport">the current report</param>
    ''' <param name="p_ReportSetup">the report setup object contains the report setup information</param>
    ''' <param name="p_SimulationResults">the simulation results of all simulations that were joined for the report</param>
    ''' <param name="p_Context">the current risk Context information</param>
    ''' <param name="p_SimpleProgressWindow">the current progress window</param>
    ''' <remarks>Privata function created on November 26, 2008 code not tested future interations of the report will change reports to work like this</remarks>
    Private Shared Function GenerateDetailOutputsReport(ByVal p_DXOutputReport As DXOutputReport, ByVal p_ReportSetup As ReportSetup, ByVal p_SimulationResults As SimulationResults, ByVal p_Context As RiskContext, ByVal p_SimpleProgressWindow As ISimpleProgressWindow) As DXOutputReport
        ' Output pages only, one call per selected simulation. Nothing is built when no
        ' outputs are referenced.
        Dim l_FirstReport As Boolean = False
        Dim l_blnIncludeGraphs As Integer

        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.DetailedStatisticsV8, p_ReportSetup), p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfOutputs)

        If p_ReportSetup.IncludeGraphsDetails Then
            l_blnIncludeGraphs = 1
        Else
            l_blnIncludeGraphs = 0
        End If

        ' With no referenced outputs the progress window is still initialized, but nothing is
        ' built.
        If p_ReportSetup.OutputResultsRef.Count > 0 Then

            For Each l_SimIndex As Integer In p_ReportSetup.SelectedSimulations
                If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing
                End If


                'Test November 20, 2008 made sure loop does not blow up and that progress shows the correct information
                'If there are more than one outputs then reporting does part of the data twice
                'the progress window increase needs to be

                If l_FirstReport = False Then
                    'call function to add item to output report
                    p_DXOutputReport.MakeReportDetailsOutputs(0, l_SimIndex, l_blnIncludeGraphs, 9, 13, 4, p_SimpleProgressWindow, p_ExcelReport:=False)
                    ' A single selected simulation means no page will be merged, so merge
                    ' setup is skipped.
                    If p_ReportSetup.SelectedSimulations.Count > 1 Then p_DXOutputReport.InitializeMergeReport()
                    l_FirstReport = True
                Else
                    Dim l_DXOutputReportTemp As DXOutputReport
                    l_DXOutputReportTemp = New DXOutputReport(p_ReportSetup, p_Context)
                    l_DXOutputReportTemp.MakeReportDetailsOutputs(0, l_SimIndex, l_blnIncludeGraphs, 9, 13, 4, p_SimpleProgressWindow, p_ExcelReport:=False)
                    p_DXOutputReport.MergeReport(l_DXOutputReportTemp)

                End If

                ' If in preview only create the first simulation report
                If p_ReportSetup.PreviewMode Then
                    Exit For
                End If

            Next
        End If

        Return p_DXOutputReport

    End Function

    ''' <summary>
    ''' This private function is used to make the summary report inputs AND outputs.  It takes in the code from
    ''' DxReporting SummaryGraphAndTable Page Section
    ''' </summary>
    ''' <param name="p_DXOutputReport">the current report</param>
    ''' <param name="p_ReportSetup">the report setup object contains the report setup information</param>
    ''' <param name="p_SimulationResults">the simulation results of all simulations that were joined for the report</param>
    ''' <param name="p_Context">the current risk Context information</param>
    ''' <param name="p_SimpleProgressWindow">the current progress window</param>
    ''' <remarks>Privata function created on November 26, 2008 code not tested future interations of the report will change reports to work like this</remarks>
    Private Shared Function GenerateSummaryInputsOutputsReport(ByVal p_DXOutputReport As DXOutputReport, ByVal p_ReportSetup As ReportSetup, ByVal p_SimulationResults As SimulationResults, ByVal p_Context As RiskContext, ByVal p_SimpleProgressWindow As ISimpleProgressWindow) As DXOutputReport
        ' For each simulation the output summary page comes first and the input summary page
        ' second.
        Dim l_FirstReport As Boolean = False
        Dim l_blnIncludeGraphs As Integer
        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.SummaryStatisticsV8, p_ReportSetup), p_ReportSetup.SelectedSimulations.Count * (p_ReportSetup.NumberOfOutputs + p_ReportSetup.NumberOfInputs))

        If p_ReportSetup.IncludeGraphsSummary Then
            l_blnIncludeGraphs = 1
        Else
            l_blnIncludeGraphs = 0

        End If
        For Each l_SimIndex As Integer In p_ReportSetup.SelectedSimulations
            If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing
            End If

            If p_ReportSetup.OutputResultsRef.Count > 0 Then
                If l_FirstReport = False Then
                    p_DXOutputReport.MakeReportSummaryOutputsTablePage(0, l_SimIndex, l_blnIncludeGraphs, 4, 2, 1, p_SimpleProgressWindow)
                    ' Merge setup runs without a condition here because an input page for the
                    ' same simulation may still be merged in below.
                    p_DXOutputReport.InitializeMergeReport()
                    l_FirstReport = True
                Else
                    Dim l_DXOutputReportTemp As DXOutputReport
                    l_DXOutputReportTemp = New DXOutputReport(p_ReportSetup, p_Context)
                    l_DXOutputReportTemp.MakeReportSummaryOutputsTablePage(0, l_SimIndex, l_blnIncludeGraphs, 4, 2, 1, p_SimpleProgressWindow)
                    p_DXOutputReport.MergeReport(l_DXOutputReportTemp)
                End If

                ' If in preview only create the first summary report
                If p_ReportSetup.PreviewMode Then
                    ' Preview leaves the simulation loop right after the first output page, so
                    ' no input summary page is built.
                    Exit For
                End If
            End If

            If p_ReportSetup.InputResultsRef.Count > 0 Then
                Dim l_DXOutputReportTemp As New DXOutputReport(p_ReportSetup, p_Context)
                l_DXOutputReportTemp.MakeReportSummaryInputsTablePage(0, l_SimIndex, l_blnIncludeGraphs, 4, 2, 1, p_SimpleProgressWindow)
                ' The parameter is ByVal, so when there are no output results the input report
                ' replaces the passed one only in the returned value. The caller must use the
                ' return value.
                If l_FirstReport = False Then
                    p_DXOutputReport = l_DXOutputReportTemp
                    ' Merge setup runs only if the report taking over has not been set up for
                    ' merging already.
                    If Not p_DXOutputReport.HasMergedPages And p_ReportSetup.SelectedSimulations.Count > 0 Then
                        p_DXOutputReport.InitializeMergeReport()
                    End If
                    ' Marks that a report now holds the first page, so later simulations merge
                    ' into it.
                    l_FirstReport = True
                Else
                    p_DXOutputReport.MergeReport(l_DXOutputReportTemp)
                End If

                ' Only input pages advance the progress. Output pages built above add no tick
                ' in this method.
                IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)

                ' If in preview only create the first summary report
                If p_ReportSetup.PreviewMode Then
                    Exit For
                End If
            End If

        Next

        Return p_DXOutputReport

    End Function


    ''' <summary>
    ''' This private function is used to make the summary report inputs Only.  It takes in the code from
    ''' DxReporting SummaryGraphAndTable Page Section
    ''' </summary>
    ''' <param name="p_DXOutputReport">the current report</param>
    ''' <param name="p_ReportSetup">the report setup object contains the report setup information</param>
    ''' <param name="p_SimulationResults">the simulation results of all simulations that were joined for the report</param>
    ''' <param name="p_Context">the current risk Context information</param>
    ''' <param name="p_SimpleProgressWindow">the current progress window</param>
    ''' <remarks>Privata function created on November 26, 2008 code not tested future interations of the report will change reports to work like this</remarks>
    Private Shared Function GenerateSummaryInputsReport(ByVal p_DXOutputReport As DXOutputReport, ByVal p_ReportSetup As ReportSetup, ByVal p_SimulationResults As SimulationResults, ByVal p_Context As RiskContext, ByVal p_SimpleProgressWindow As ISimpleProgressWindow) As DXOutputReport
        ' Input summary pages only, one per selected simulation, following the same first-page
        ' and merge rules as the detail reports.
        Dim l_FirstReport As Boolean = False
        Dim l_blnIncludeGraphs As Integer
        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.SummaryStatisticsV8, p_ReportSetup), p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfInputs)

        If p_ReportSetup.IncludeGraphsSummary Then
            l_blnIncludeGraphs = 1
        Else
            l_blnIncludeGraphs = 0

        End If

        If p_ReportSetup.InputResultsRef.Count > 0 Then
            For Each l_SimIndex As Integer In p_ReportSetup.SelectedSimulations
                If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing
                End If

                If l_FirstReport = False Then
                    p_DXOutputReport.MakeReportSummaryInputsTablePage(0, l_SimIndex, l_blnIncludeGraphs, 4, 2, 1, p_SimpleProgressWindow)
                    ' A single selected simulation means no page will be merged, so merge
                    ' setup is skipped.
                    If p_ReportSetup.SelectedSimulations.Count > 1 Then p_DXOutputReport.InitializeMergeReport()
                    l_FirstReport = True
                Else
                    Dim l_DXOutputReportTemp As DXOutputReport
                    l_DXOutputReportTemp = New DXOutputReport(p_ReportSetup, p_Context)
                    l_DXOutputReportTemp.MakeReportSummaryInputsTablePage(0, l_SimIndex, l_blnIncludeGraphs, 4, 2, 1, p_SimpleProgressWindow)
                    p_DXOutputReport.MergeReport(l_DXOutputReportTemp)
                End If

                ' If in preview only create the first summary report
                If p_ReportSetup.PreviewMode Then
                    Exit For
                End If
            Next
        End If

        Return p_DXOutputReport

    End Function

    ''' <summary>
    ''' This private function is used to make the summary report Outputs Only.  It takes in the code from
    ''' DxReporting SummaryGraphAndTable Page Section
    ''' </summary>
    ''' <param name="p_DXOutputReport">the current report</param>
    ''' <param name="p_ReportSetup">the report setup object contains the report setup information</param>
    ''' <param name="p_SimulationResults">the simulation results of all simulations that were joined for the report</param>
    ''' <param name="p_Context">the current risk Context information</param>
    ''' <param name="p_SimpleProgressWindow">the current progress window</param>
    ''' <remarks>Privata function created on November 26, 2008 code not tested future interations of the report will change reports to work like this</remarks>
    Private Shared Function GenerateSummaryOutputsReport(ByVal p_DXOutputReport As DXOutputReport, ByVal p_ReportSetup As ReportSetup, ByVal p_SimulationResults As SimulationResults, ByVal p_Context As RiskContext, ByVal p_SimpleProgressWindow As ISimpleProgressWindow) As DXOutputReport
        ' Output summary pages only, one per selected simulation. Nothing is built when no
        ' outputs are referenced.
        Dim l_FirstReport As Boolean = False
        Dim l_blnIncludeGraphs As Integer
        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.SummaryStatisticsV8, p_ReportSetup), p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfOutputs)

        If p_ReportSetup.IncludeGraphsSummary Then
            l_blnIncludeGraphs = 1
        Else
            l_blnIncludeGraphs = 0

        End If

        If p_ReportSetup.OutputResultsRef.Count > 0 Then

            For Each l_SimIndex As Integer In p_ReportSetup.SelectedSimulations
                If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing
                End If

                If l_FirstReport = False Then
                    p_DXOutputReport.MakeReportSummaryOutputsTablePage(0, l_SimIndex, l_blnIncludeGraphs, 4, 2, 1, p_SimpleProgressWindow)
                    ' This condition counts completed simulations in the results, not the
                    ' selected ones.
                    If p_SimulationResults.NumCompletedSimulations > 1 Then p_DXOutputReport.InitializeMergeReport()
                    l_FirstReport = True
                Else
                    Dim l_DXOutputReportTemp As DXOutputReport
                    l_DXOutputReportTemp = New DXOutputReport(p_ReportSetup, p_Context)
                    l_DXOutputReportTemp.MakeReportSummaryOutputsTablePage(0, l_SimIndex, l_blnIncludeGraphs, 4, 2, 1, p_SimpleProgressWindow)
                    p_DXOutputReport.MergeReport(l_DXOutputReportTemp)
                End If

                ' If in preview only create the first summary report
                If p_ReportSetup.PreviewMode Then
                    Exit For
                End If
            Next
        End If

        Return p_DXOutputReport

    End Function


#End Region

#Region "Misc Report Related Functions"

    ''' <summary>
    ''' Check that there are extra sections to the report setup
    ''' </summary>
    ''' <param name="p_SimulatedResults">The simulated results to check if there are any.</param>
    ''' <returns>True if there are recorded time series functions</returns>
    ''' <remarks></remarks>
    Friend Shared Function AreTimeSeriesFunctionsAvailable(ByVal p_SimulatedResults As SimulationResults) As Boolean
        ' Returns False when the results are Nothing or no input has saved samples. Returns
        ' True at the first time series input found.
        Dim l_TimeSeriesFound As Boolean = False

        'If this value is null means that there is no simulation results
        If p_SimulatedResults IsNot Nothing Then
            'Loop through the inputs and see if any of them are time series inputs
            For l_InputLoop As Integer = 0 To p_SimulatedResults.NumInputsWithSavedSamples - 1
                ' Only the entry at second index 0 of each input is checked. CType throws
                ' InvalidCastException if that entry is not a SimulatedResult.
                If CType(p_SimulatedResults.SimulatedInputResult(l_InputLoop, 0), SimulatedResult).IsTimeSeriesInput Then
                    'found one, do not need to look anymore
                    l_TimeSeriesFound = True
                    Exit For
                End If
            Next
        End If

        Return l_TimeSeriesFound
    End Function

    ''' <summary>
    ''' Create the new report object.  Note that in this new version of the report the interaction
    ''' of the progress window was modified to provide continuous communication with the user through
    ''' the progress window.  This was done by using a IncreaseProgressWindowCountIfExist Function.
    ''' </summary>
    ''' <param name="p_DXOutputReport"></param>
    ''' <param name="p_ReportSetup"></param>
    ''' <param name="p_SimulationResults"></param>
    ''' <param name="p_Context"></param>
    ''' <param name="p_SimpleProgressWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GenerateOutputsTornadoTableReport(ByVal p_DXOutputReport As DXOutputReport, ByVal p_ReportSetup As ReportSetup,
                                      ByVal p_SimulationResults As SimulationResults, ByVal p_Context As RiskContext, ByVal p_SimpleProgressWindow As ISimpleProgressWindow) As DXOutputReport
        ' Tornado pages here use SensitivitySettingsOutputs, not SensitivitySettings. There is
        ' no check on referenced outputs, so the page count rests on NumberOfOutputs alone.
        Dim l_FirstReport As Boolean = False
        Dim l_LoopWithinSim As Integer

        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.OutputsV8, p_ReportSetup), p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfOutputs)

        For Each l_SimIndex As Integer In p_ReportSetup.SelectedSimulations
            l_LoopWithinSim = 0
            If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing
            End If

            If Not l_FirstReport Then
                'call function to add item to output report
                p_DXOutputReport.MakeReportLargeTornadoAndTable(l_LoopWithinSim, l_SimIndex, p_ReportSetup.SensitivitySettingsOutputs.CalculationMethod, p_ReportSetup.SensitivitySettingsOutputs)
                ' Merge setup is needed if any second page can follow, either another output
                ' or another simulation.
                If p_ReportSetup.NumberOfOutputs > 1 Or p_ReportSetup.SelectedSimulations.Count > 1 Then p_DXOutputReport.InitializeMergeReport()
                l_FirstReport = True
                ' The inner loop starts at output 1 for the first simulation only, since
                ' output 0 is already in the passed report. The reset at the top of the outer
                ' loop gives later simulations output 0.
                l_LoopWithinSim = 1
                IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
            End If

            ' If in preview, only create the first output report
            If p_ReportSetup.PreviewMode Then
                ' Preview leaves before the inner loop, so only output 0 of the first
                ' simulation is built.
                Exit For
            End If

            For l_LoopWithinSim2 As Integer = l_LoopWithinSim To p_ReportSetup.NumberOfOutputs - 1
                If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing
                End If

                'add reports for tornado table total
                Dim l_DXOutputReportTemp As DXOutputReport
                l_DXOutputReportTemp = New DXOutputReport(p_ReportSetup, p_Context)

                l_DXOutputReportTemp.MakeReportLargeTornadoAndTable(l_LoopWithinSim2, l_SimIndex, p_ReportSetup.SensitivitySettingsOutputs.CalculationMethod, p_ReportSetup.SensitivitySettingsOutputs)
                p_DXOutputReport.MergeReport(l_DXOutputReportTemp)

                IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
            Next
        Next

        Return p_DXOutputReport

    End Function

    '-----------------------------------------------------
    'Output Large Table Report
    '-----------------------------------------------------
    Private Shared Function GenerateOutputLargeTablesReport(ByVal p_DXOutputReport As DXOutputReport, ByVal p_ReportSetup As ReportSetup, ByVal p_SimulationResults As SimulationResults, ByVal p_Context As RiskContext, ByVal p_SimpleProgressWindow As ISimpleProgressWindow) As DXOutputReport
        ' The first selected simulation's output 0 goes into the passed report. Every other
        ' simulation and output pair is built in its own report and merged in.
        Dim l_FirstReport As Boolean = False
        Dim l_LoopWithinSim As Integer

        InitializeProgressWindowIfExist(p_SimpleProgressWindow, GetHeaderLabelForReportType(ReportType.OutputsV8, p_ReportSetup), p_ReportSetup.SelectedSimulations.Count * p_ReportSetup.NumberOfOutputs)

        For Each l_SimIndex As Integer In p_ReportSetup.SelectedSimulations
            l_LoopWithinSim = 0
            If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Return Nothing
            End If


            'Test November 20, 2008 made sure loop does not blow up and that progress shows the correct information
            'If there are more than one outputs then reporting does part of the data twice
            'the progress window increase needs to be

            If l_FirstReport = False Then
                'call function to add item to output report
                p_DXOutputReport.MakeReportLargeTables(l_LoopWithinSim, l_SimIndex, p_ReportSetup.SensitivitySettingsOutputs)
                ' Merge setup is needed if any second page can follow, either another
                ' simulation or another output.
                If p_ReportSetup.SelectedSimulations.Count > 1 Or p_ReportSetup.NumberOfOutputs > 1 Then p_DXOutputReport.InitializeMergeReport()
                l_FirstReport = True
                ' Output 0 is already built for the first simulation, so its inner loop starts
                ' at 1. The reset at the top of the outer loop restores 0 for later
                ' simulations.
                l_LoopWithinSim = 1
                IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
            End If

            ' If in preview, only create the first output report
            If p_ReportSetup.PreviewMode Then
                ' Preview leaves before the inner loop, so the report holds a single large
                ' table page.
                Exit For
            End If


            For l_LoopWithinSim2 As Integer = l_LoopWithinSim To p_ReportSetup.NumberOfOutputs - 1
                If CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Return Nothing
                End If

                Dim l_DXOutputReportTemp As DXOutputReport
                l_DXOutputReportTemp = New DXOutputReport(p_ReportSetup, p_Context)
                l_DXOutputReportTemp.MakeReportLargeTables(l_LoopWithinSim2, l_SimIndex, p_ReportSetup.SensitivitySettingsOutputs)
                p_DXOutputReport.MergeReport(l_DXOutputReportTemp)
                ' One tick per merged page. Together with the first page this reaches the
                ' total of simulations times outputs.
                IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
            Next

        Next
        Return p_DXOutputReport

    End Function


#End Region

End Class
