' Builds the pages for one simulated output's sensitivity and scenario analysis results, plus a
' placeholder page for layouts that have no builder. Each builder wraps its work in
' BeginInit/EndInit and picks the output by output index and simulation index. It then adds a page
' header titled with that output and a report-type resource string, followed by sub-bands whose
' tables the shared label and data helpers fill. The scenario builders size their tables by
' counting leading coefficients whose significance has an absolute value of at least 0.5. The
' "table page" builders place a header table in a group band repeated on every page, then copy the
' data table's column widths onto it, so that width step must come after the data is filled.
Option Explicit On
Imports DevExpress.XtraReports.UI
Imports DevExpress.Utils
Imports Galvator.DT.Core
Imports Galvator.DT.Core.Utilities
Imports Galvator.DT.CoreUI.Distribution
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.Reporting.ReportUniversalLayoutStyle
Imports Galvator.Risk.Main
Imports Galvator.DT.Simulation
Imports System.Drawing.Printing

Partial Public Class DXOutputReport
    Inherits DT.Reporting.DXReportObject



#Region "Not Implemented Reports"
    ''' <summary>
    ''' Produces a single placeholder page: the header text is a fixed prefix plus the name
    ''' UniversalLayoutStyleToString returns for the layout, and one details sub-band holds a
    ''' TableNotImplemented placed at the standard vertical band offset.
    ''' </summary>
    Friend Sub MakeReportNotImplemented(ByVal p_ReportType As ReportUniversalLayoutStyle, ByVal p_ReportMessage As String)
        Dim l_ReportName As String = UniversalLayoutStyleToString(p_ReportType)
        BeginInit()
        Dim rph As New DXPageHeader(Context)
        rph.Initialize("@RISK Not Implemented: " & l_ReportName, False)
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {rph})
        Dim sb As New SubBand
        AddDetailsTablesReportSubBands(sb)
        Dim notimplemented As New TableNotImplemented With {.LocationFloat = New PointFloat(0.0F, c_VerticalBandOffset)}
        sb.Controls.AddRange(New XRControl() {notimplemented})
        EndInit()
    End Sub

#End Region

#Region "Sensitivity Analysis Reports"

    ''' <summary>
    ''' Sensitivity table page for one output. The row count comes from
    ''' SensitivityDataMultipleNumberOfInputs, and column labels are written whether or not any rows
    ''' exist. This builder and the scatter one below differ in the fourth table constructor
    ''' argument, which matches the Boolean later passed to SensitivityDataMultiple (False here,
    ''' True there).
    ''' </summary>
    Friend Sub MakeReportSensitivityMultiple(ByVal p_OutputIndex As Integer, ByVal p_SimulationIndeX As Integer, ByVal p_SimulationResults As SimulationResults,
        ByVal p_TornadoFormat As SensitivityTornadoFormat, ByVal p_SensitivitySettings As SensitivitySettings)
        Dim l_NumberOfInputs As Integer
        Dim rih As New DXPageHeader(Context)
        BeginInit()
        Dim l_Unused As Integer

        Dim l_OutputResult As SimulatedResult = ReportSetup.OutputResultByIndexAndSimNumber(m_SimulationResults, p_OutputIndex, p_SimulationIndeX)
        ' The flag passed to AddWorksheetName is True only when the destination is print/PDF and
        ' the Excel target is a new workbook. The same expression recurs in the other builders
        ' that name a worksheet.
        AddWorksheetName(SensitivityTable, ReportSetup.ReportDestination = DT.Reporting.ReportDestinationType.PrintOrPDF _
             AndAlso ReportSetup.ReportWhichExcelWorkbook = DT.Reporting.ReportExcelWorkbookType.NewWorkbook,
             l_OutputResult, Nothing, -1, True)

        rih.Initialize(GetResultNameForTitle(l_OutputResult, True), False)
        rih.ReportTypeValue = m_StringServer.ResourceString("PageHeader_Report_SensitivityReport", Nothing, Nothing, Nothing)

        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {rih})

        Dim sb As New SubBand
        ' With this DevExpress setting, every repeat of the sub-band after the first starts on a
        ' new page.
        sb.PageBreak = DevExpress.XtraReports.UI.PageBreak.BeforeBandExceptFirstEntry
        AddDetailsTablesReportSubBands(sb)
        l_NumberOfInputs = SensitivityDataMultipleNumberOfInputs(l_OutputResult, p_SensitivitySettings)
        Dim tsensmu As New TableSensitivityMultiple(1, l_NumberOfInputs, l_Unused, False, True)
        tsensmu.LocationFloat = New PointFloat(0.0F, c_VerticalBandOffset)

        sb.Controls.AddRange(New XRControl() {tsensmu})

        ' Labels are applied after the table joins the sub-band, the same order the scatter
        ' builder below requires.
        SensitivityLabelsMultiple(tsensmu, p_SensitivitySettings)

        ' When the count is zero, data filling is skipped and the table keeps only its labels.
        If l_NumberOfInputs <> 0 Then

            SensitivityDataMultiple(tsensmu, l_OutputResult, p_SimulationResults, p_SensitivitySettings, False, Nothing)
        End If
        EndInit()

    End Sub

    ''' <summary>
    ''' Sensitivity scatter page. Unlike the table page above, it names no worksheet and sets no
    ''' page break. It also fills data without a zero-count guard, passing True as the data flag.
    ''' </summary>
    Friend Sub MakeReportSensitivityScatter(ByVal p_OutputIndex As Integer, ByVal p_SimulationIndeX As Integer, ByVal p_NumberOfOutputs As Integer, ByVal p_NumberOfInputs As Integer, ByVal p_SimulationResults As SimulationResults, ByVal p_SensitivitySettings As SensitivitySettings)

        Dim l_NumberOfInputs As Integer

        l_NumberOfInputs = p_NumberOfInputs

        Dim l_CalculationMethod As SensitivityTornadoFormat = p_SensitivitySettings.CalculationMethod

        Dim rih As New DXPageHeader(Context)
        Dim sb As New SubBand
        BeginInit()
        Dim l_Unused As Integer

        Dim l_OutputResult As SimulatedResult = ReportSetup.OutputResultByIndexAndSimNumber(m_SimulationResults, p_OutputIndex, p_SimulationIndeX)

        rih.Initialize(GetResultNameForTitle(l_OutputResult, True), False)

        rih.ReportTypeValue = m_StringServer.ResourceString("PageHeader_Report_SensitivityReport", Nothing, Nothing, Nothing)

        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {rih})

        AddDetailsTablesReportSubBands(sb)

        ' The caller's p_NumberOfInputs, copied above, is replaced here, so table sizing depends
        ' only on the output and the settings.
        l_NumberOfInputs = SensitivityDataMultipleNumberOfInputs(l_OutputResult, p_SensitivitySettings)
        Dim tsensmu As New TableSensitivityMultiple(1, l_NumberOfInputs, l_Unused, True, True)
        sb.Controls.AddRange(New XRControl() {tsensmu})
        tsensmu.LocationFloat = New PointFloat(0.0F, c_VerticalBandOffset)

        'needs to be after the table is added to the band
        SensitivityLabelsMultiple(tsensmu, p_SensitivitySettings)
        SensitivityDataMultiple(tsensmu, l_OutputResult, p_SimulationResults, p_SensitivitySettings, True, Nothing)

        EndInit()
    End Sub


    ''' <summary>
    ''' Sensitivity scatter table page. A header table sits in a group band that is kept together
    ''' and repeated on each page, and the data rows go into a separate sub-band. The header table
    ''' is passed to SensitivityDataMultiple as its last argument, and its column widths are synced
    ''' to the data table at the end.
    ''' </summary>
    Friend Sub MakeReportSensitivityScatterTablePage(ByVal p_OutputIndex As Integer, ByVal p_SimulationIndeX As Integer, ByVal p_NumberOfOutputs As Integer, ByVal p_NumberOfInputs As Integer, ByVal p_SimulationResults As SimulationResults, ByVal p_SensitivitySettings As SensitivitySettings)

        Dim l_NumberOfInputs As Integer
        l_NumberOfInputs = p_NumberOfInputs
        Dim l_CalculationMethod As SensitivityTornadoFormat = p_SensitivitySettings.CalculationMethod

        Dim rih As New DXPageHeader(Context)
        Dim sb As New SubBand
        BeginInit()
        Dim l_Unused As Integer


        Dim l_OutputResult As SimulatedResult = ReportSetup.OutputResultByIndexAndSimNumber(m_SimulationResults, p_OutputIndex, p_SimulationIndeX)
        AddWorksheetName(SensitivityScatter, ReportSetup.ReportDestination = DT.Reporting.ReportDestinationType.PrintOrPDF _
             AndAlso ReportSetup.ReportWhichExcelWorkbook = DT.Reporting.ReportExcelWorkbookType.NewWorkbook,
             l_OutputResult, Nothing, -1, True)

        rih.Initialize(GetResultNameForTitle(l_OutputResult, True), False)

        rih.ReportTypeValue = m_StringServer.ResourceString("PageHeader_Report_SensitivityReport", Nothing, Nothing, Nothing)
        ' Outside preview, print/PDF output raises the base page height to Int32.MaxValue. Other
        ' destinations and preview keep the normal height.
        If ReportSetup.PreviewMode = False And ReportSetup.ReportDestination = DT.Reporting.ReportDestinationType.PrintOrPDF Then
            MyBase.PageHeight = Int32.MaxValue
        End If
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {rih})

        Dim grouphead As New DT.Reporting.DXGroupBand
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {grouphead})
        ' This header table uses the three-argument constructor and the caller-supplied
        ' p_NumberOfInputs. The data table further down uses the count computed from the results
        ' instead.
        Dim tsensmu As New TableSensitivityMultiple(1, p_NumberOfInputs, l_Unused)

        grouphead.KeepTogether = True
        grouphead.RepeatEveryPage = True
        grouphead.Controls.AddRange(New XRControl() {tsensmu})

        tsensmu.TopF = c_VerticalTopBandOffset
        SensitivityLabelsMultiple(tsensmu, p_SensitivitySettings)
        ' The group band height is read after the labels are written, so the band matches the
        ' table's final height.
        grouphead.HeightF = tsensmu.HeightF

        AddDetailsTablesReportSubBands(sb)
        l_NumberOfInputs = SensitivityDataMultipleNumberOfInputs(l_OutputResult, p_SensitivitySettings)

        Dim l_Ts2d As New TableSensitivityMultiple(1, l_NumberOfInputs, l_Unused, True, False)
        sb.Controls.AddRange(New XRControl() {l_Ts2d})
        ' The data table starts at the top of its sub-band because the vertical offset is already
        ' applied to the header table in the group band.
        l_Ts2d.LocationFloat = New PointFloat(0.0F, 0.0F)

        ' Data is filled only for a positive count. An empty data table still supplies widths
        ' through SubheaderColumnWidths in the loop below.
        If l_NumberOfInputs > 0 Then
            SensitivityDataMultiple(l_Ts2d, l_OutputResult, p_SimulationResults, p_SensitivitySettings, True, tsensmu)
        End If

        ' The header table takes the data table's total width, and each cell of header row 1 takes
        ' the width of the matching column. With data rows present, a header cell gets the width
        ' of the same column in data row 0, so a 120-wide data cell makes a 120-wide header cell.
        ' Without data rows it gets the SubheaderColumnWidths entry. Either source needs at least
        ' as many columns as header row 1.
        tsensmu.WidthF = l_Ts2d.WidthF
        For l_Col = 0 To tsensmu.Rows(1).Cells.Count - 1
            If l_Ts2d.Rows.Count > 0 Then
                tsensmu.Rows(1).Cells(l_Col).WidthF = l_Ts2d.Rows(0).Cells(l_Col).WidthF
            Else
                tsensmu.Rows(1).Cells(l_Col).WidthF = l_Ts2d.SubheaderColumnWidths(l_Col)
            End If

        Next
        EndInit()
    End Sub
#End Region

#Region "Scenarios Analysis Reports"

    ''' <summary>
    ''' Scenarios table report for one output. A first pass gets each configured scenario's results
    ''' and counts its significant inputs, keeping the per-scenario counts and their maximum. A
    ''' second pass then adds one sub-band per scenario, sized to that scenario's own count.
    ''' </summary>
    Friend Sub MakeReportScenariosMultiple(ByVal p_OutputIndex As Integer, ByVal p_SimulationIndeX As Integer, ByVal p_NumberOfOutputs As Integer, ByVal p_NumberOfInputs As Integer, ByVal p_SimulationResults As SimulationResults)

        Dim l_NumberOfInputs As Integer
        Dim subbandTable As SubBand
        Dim l_Unused As Integer = 0
        Dim rih As New DXPageHeader(Context)
        Dim l_OutputResult As SimulatedResult = ReportSetup.OutputResultByIndexAndSimNumber(m_SimulationResults, p_OutputIndex, p_SimulationIndeX)

        Dim ScenarioNumInputs As New List(Of Integer)
        BeginInit()

        AddWorksheetName(ScenariosTable, ReportSetup.ReportDestination = DT.Reporting.ReportDestinationType.PrintOrPDF _
            AndAlso ReportSetup.ReportWhichExcelWorkbook = DT.Reporting.ReportExcelWorkbookType.NewWorkbook,
             l_OutputResult, Nothing, -1, True)

        rih.Initialize(GetResultNameForTitle(l_OutputResult, True), False)

        rih.ReportTypeValue = m_StringServer.ResourceString("PageHeader_Report_ScenariosReport", Nothing, Nothing, Nothing)

        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {rih})

        Dim maxNumInputs As Integer = 0

        Dim scenarioResultsList As New List(Of DT.Simulation.OutputSimResults.ScenarioResults)
        For i As Integer = 0 To ReportSetup.ScenariosAnalysisSetting.Scenarios.Count - 1
            Dim scen = ReportSetup.ScenariosAnalysisSetting.Scenarios(i)
            ' Each scenario's results come from the output using its percentile flag and its lower
            ' and upper bounds, stored at the same index as the scenario.
            scenarioResultsList.Add(l_OutputResult.GetScenarioResults(scen.IsPercentile, scen.LowerBound, scen.UpperBound))

            ' After this loop, l_NumberOfInputs is the index of the first coefficient with
            ' |significance| < 0.5, or the capping index, or Coeffs.Count if neither stops it. For
            ' example, significances 0.9, -0.7, 0.3 give 2, since the sign is ignored. Empty
            ' Coeffs gives 0. The MAX_NUMBER_CURVES test stops the loop at that index.
            For l_NumberOfInputs = 0 To scenarioResultsList(i).Coeffs.Count - 1
                If Math.Abs(scenarioResultsList(i).Coeffs(l_NumberOfInputs).Significance) < 0.5 _
                    Or l_NumberOfInputs >= MAX_NUMBER_CURVES Then Exit For
            Next

            ScenarioNumInputs.Add(l_NumberOfInputs)

            If l_NumberOfInputs > maxNumInputs Then maxNumInputs = l_NumberOfInputs

        Next
        ' l_Top never changes, so each scenario table sits 20 units down inside its own sub-band.
        Dim l_Top As Single = 20.0F
        For l_LoopCtrl As Integer = 0 To ReportSetup.ScenariosAnalysisSetting.Scenarios.Count - 1
            subbandTable = New SubBand
            AddDetailsTablesReportSubBands(subbandTable)
            ' No page break here, so successive scenario tables flow one after another. The
            ' scatter report below instead breaks after each one.
            subbandTable.PageBreak = PageBreak.None
            Dim l_TableScenariosM As New TableScenariosMultiple(1, ScenarioNumInputs(l_LoopCtrl), l_Unused, True, False)
            l_TableScenariosM.LocationFloat = New PointFloat(0.0F, l_Top)
            subbandTable.Controls.AddRange(New XRControl() {l_TableScenariosM})
            ScenariosLabelsMultiple(l_TableScenariosM, Context)

            ' Each table is sized to its own scenario's count, but the data helper receives the
            ' maximum count across scenarios together with the scenario index.
            ScenarioDataMultiple(l_TableScenariosM, l_OutputResult, p_SimulationResults, maxNumInputs, ReportSetup.ScenariosAnalysisSetting, Context, l_LoopCtrl, False)


        Next

        EndInit()
    End Sub


    ''' <summary>
    ''' Scenario scatter report. It makes the same significance count per scenario as the table
    ''' report, but every scenario's table is built with the largest count, and each sub-band ends
    ''' with a page break so each scenario gets its own page.
    ''' </summary>
    Friend Sub MakeReportScenariosScatters(ByVal p_OutputIndex As Integer, ByVal p_SimulationIndeX As Integer, ByVal p_NumberOfOutputs As Integer, ByVal p_NumberOfInputs As Integer, ByVal p_SimulationResults As SimulationResults)

        Dim l_NumberOfInputs As Integer
        l_NumberOfInputs = p_NumberOfInputs

        Dim rih As New DXPageHeader(Context)

        Dim l_OutputResult As SimulatedResult = ReportSetup.OutputResultByIndexAndSimNumber(m_SimulationResults, p_OutputIndex, p_SimulationIndeX)

        BeginInit()

        rih.Initialize(GetResultNameForTitle(l_OutputResult, True), False)
        rih.ReportTypeValue = m_StringServer.ResourceString("PageHeader_Report_ScenariosScatterReport", Nothing, Nothing, Nothing)

        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {rih})
        Dim l_Unused As Integer = 0
        Dim listOfScenarioResultsBySignificance As New List(Of DT.Simulation.OutputSimResults.ScenarioResults)
        Dim maxNumInputs As Integer = 0

        'loop though to get the NumberOfInputs
        For i As Integer = 0 To ReportSetup.ScenariosAnalysisSetting.Scenarios.Count - 1
            Dim scen = ReportSetup.ScenariosAnalysisSetting.Scenarios(i)

            Dim scResult As DT.Simulation.OutputSimResults.ScenarioResults =
                l_OutputResult.GetScenarioResults(scen.IsPercentile, scen.LowerBound, scen.UpperBound)

            ' This uses the same counting rule as the table report: stop at the first
            ' |significance| < 0.5 or at the MAX_NUMBER_CURVES index, otherwise end at
            ' Coeffs.Count.
            For l_NumberOfInputs = 0 To scResult.Coeffs.Count - 1 'this will go to the end if no coeffs have significance.
                If Math.Abs(scResult.Coeffs(l_NumberOfInputs).Significance) < 0.5 _
                    Or l_NumberOfInputs >= MAX_NUMBER_CURVES Then Exit For
            Next
            If maxNumInputs < l_NumberOfInputs Then maxNumInputs = l_NumberOfInputs
            listOfScenarioResultsBySignificance.Add(scResult)
        Next

        ' The per-scenario counts are discarded, and only the maximum sizes all the scatter
        ' tables.
        l_NumberOfInputs = maxNumInputs

        'Then run through and add as a subreport
        For l_LoopCtrl As Integer = 0 To ReportSetup.ScenariosAnalysisSetting.Scenarios.Count - 1
            Dim subbandTable As New SubBand
            subbandTable.PageBreak = PageBreak.AfterBand
            AddDetailsTablesReportSubBands(subbandTable)
            Dim l_TableScenariosM As New TableScenariosMultiple(2, l_NumberOfInputs, l_Unused, True, True)
            subbandTable.Controls.AddRange(New XRControl() {l_TableScenariosM})
            l_TableScenariosM.LocationFloat = New PointFloat(0.0F, 20.0F)
            ScenariosLabelsMultiple(l_TableScenariosM, Context)

            ' ScenarioDataScatter receives the loop index as the scenario index, so tables follow
            ' the configured scenario order.
            ScenarioDataScatter(l_TableScenariosM, l_OutputResult, l_LoopCtrl, p_SimulationResults, l_NumberOfInputs)
        Next

        EndInit()
    End Sub

    ''' <summary>
    ''' Scatter table page for the single scenario p_ScenarioIndex. The header table in a repeating
    ''' group band is labelled directly here rather than by ScenariosLabelsMultiple, the data table
    ''' goes in a sub-band, and the header column widths are then matched to the data table.
    ''' </summary>
    Friend Sub MakeScenarioScattersTablePage(ByVal p_OutputIndex As Integer, ByVal p_SimulationIndeX As Integer, ByVal p_NumberOfOutputs As Integer, ByVal p_NumberOfInputs As Integer, ByVal p_SimulationResults As SimulationResults, ByVal p_ScenarioIndex As Integer)
        Dim rih As New DXPageHeader(Context)
        Dim l_OutputResult As SimulatedResult = ReportSetup.OutputResultByIndexAndSimNumber(m_SimulationResults, p_OutputIndex, p_SimulationIndeX)

        Dim l_NumberOfInputs As Integer = 0

        Dim maxNumInputs As Integer = 0

        Dim listOfScenarioResultsBySignificance As New List(Of DT.Simulation.OutputSimResults.ScenarioResults)
        Dim scen As ScenarioDefinition
        Dim scResult As DT.Simulation.OutputSimResults.ScenarioResults

        BeginInit()

        ' The worksheet text is the output's cell address, " - ", and a resource string given the
        ' 1-based scenario number, so index 0 passes "1".
        Dim l_ScenarioText As String = l_OutputResult.ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.Cell) & " - " &
            m_StringServer.ResourceString("ReportSheetName_Scenarios_OneScenario", (p_ScenarioIndex + 1).ToString, Nothing, Nothing)
        AddWorksheetName(ScenariosScatter, ReportSetup.ReportDestination = DT.Reporting.ReportDestinationType.PrintOrPDF _
            AndAlso ReportSetup.ReportWhichExcelWorkbook = DT.Reporting.ReportExcelWorkbookType.NewWorkbook,
             l_OutputResult, l_ScenarioText, -1, True)


        scen = ReportSetup.ScenariosAnalysisSetting.Scenarios(p_ScenarioIndex)
        scResult = l_OutputResult.GetScenarioResults(scen.IsPercentile, scen.LowerBound, scen.UpperBound)
        ' Only one scenario is counted, and maxNumInputs starts at 0, so the final count equals
        ' this scenario's count under the same 0.5 and MAX_NUMBER_CURVES rule.
        For l_NumberOfInputs = 0 To scResult.Coeffs.Count - 1
            If Math.Abs(scResult.Coeffs(l_NumberOfInputs).Significance) < 0.5 _
                Or l_NumberOfInputs >= MAX_NUMBER_CURVES Then Exit For
        Next
        If maxNumInputs < l_NumberOfInputs Then maxNumInputs = l_NumberOfInputs
        listOfScenarioResultsBySignificance.Add(scResult)

        l_NumberOfInputs = maxNumInputs


        rih.Initialize(GetResultNameForTitle(l_OutputResult, True), False)

        rih.ReportTypeValue = m_StringServer.ResourceString("PageHeader_Report_ScenariosScatterReport", Nothing, Nothing, Nothing)

        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {rih})

        Dim grouphead As New DT.Reporting.DXGroupBand
        ' The label code below expects this default-built table to have a caption row and a header
        ' row of at least five cells.
        Dim l_TableScenariosM As New TableScenariosMultiple
        grouphead.KeepTogether = True
        grouphead.RepeatEveryPage = True
        grouphead.Controls.AddRange(New XRControl() {l_TableScenariosM})


        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {grouphead})

        With l_TableScenariosM


            ' Alignment and wrapping are set before the text, because the last header cell holds
            ' two lines.
            TableScenariosMultipleScatterTitleLabels(l_TableScenariosM)

            .Rows(0).Cells(0).Text = m_StringServer.ResourceString("TableScenarios_TableCaption", Nothing, Nothing, Nothing)
            .Rows(1).Cells(0).Text = m_StringServer.ResourceString("TableScenarios_ColumnHeader_Rank", Nothing, Nothing, Nothing)
            .Rows(1).Cells(1).Text = m_StringServer.ResourceString("TableScenarios_ColumnHeader_Cell", Nothing, Nothing, Nothing)
            .Rows(1).Cells(2).Text = m_StringServer.ResourceString("TableScenarios_ColumnHeader_Name", Nothing, Nothing, Nothing)
            .Rows(1).Cells(3).Text = m_StringServer.ResourceString("TableScenarios_ColumnHeader_Function", Nothing, Nothing, Nothing)
            ' The last header cell shows the scenario display mode on one line and the scenario
            ' description on the next.
            .Rows(1).Cells(4).Text = ScenarioInputUsingToString(ReportSetup.ScenariosAnalysisSetting.DisplayMode) & Environment.NewLine &
                scen.Description(Context, 0, False)
        End With

        l_TableScenariosM.TopF = c_VerticalTopBandOffset
        ' The band height is taken from the table after its labels are set, so the repeated header
        ' fits its wrapped text.
        grouphead.HeightF = l_TableScenariosM.HeightF

        Dim subbandTable As New SubBand
        AddDetailsTablesReportSubBands(subbandTable)

        ' This data table is built with the count of significant inputs and is filled only when
        ' that count is positive.
        Dim l_Ts2d As New TableScenariosMultiple(2, l_NumberOfInputs, 0, False, True)
        subbandTable.Controls.AddRange(New XRControl() {l_Ts2d})

        If l_NumberOfInputs > 0 Then
            ScenarioDataScatter(l_Ts2d, l_OutputResult, p_ScenarioIndex, p_SimulationResults, l_NumberOfInputs)
        End If

        'determine the width
        l_TableScenariosM.WidthF = l_Ts2d.WidthF
        ' With data rows, header cells copy the widths of data row 0. Otherwise each header cell
        ' is scaled by header width divided by the sum of SubheaderColumnWidths. For example, a
        ' 600-wide header over widths summing to 500 gives a factor of 1.2, so a 100-wide cell
        ' becomes 120.
        If l_Ts2d.Rows.Count > 0 Then
            For i As Integer = 0 To l_TableScenariosM.Rows(1).Cells.Count - 1
                l_TableScenariosM.Rows(1).Cells(i).WidthF = l_Ts2d.Rows(0).Cells(i).WidthF
            Next
        Else
            Dim staticWidth As Single = 0
            For i As Integer = 0 To l_TableScenariosM.Rows(1).Cells.Count - 1
                staticWidth += l_Ts2d.SubheaderColumnWidths(i)
            Next
            For i As Integer = 0 To l_TableScenariosM.Rows(1).Cells.Count - 1
                l_TableScenariosM.Rows(1).Cells(i).WidthF = l_TableScenariosM.Rows(1).Cells(i).WidthF * (l_TableScenariosM.WidthF / staticWidth)
            Next

        End If


        EndInit()
    End Sub

    ''' <summary>
    ''' Title table of the scenario scatter page: the caption reads from the left and the header
    ''' cells may wrap, as the last one holds the display mode and the scenario on two lines.
    ''' </summary>
    Private Sub TableScenariosMultipleScatterTitleLabels(ByVal p_Table As TableScenariosMultiple)
        p_Table.Rows(0).Cells(0).TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        For Each l_Cell As XRTableCell In p_Table.Rows(1).Cells
            l_Cell.Multiline = True
            l_Cell.WordWrap = True
            l_Cell.CanGrow = True
        Next
    End Sub

    ''' <summary>
    ''' One scenario (default index 0) on one page: a large tornado graph as an image in one
    ''' sub-band, and that scenario's table in a second sub-band. The worksheet name carries the
    ''' cell address and the 1-based scenario number, as in the scatter table page.
    ''' </summary>
    Friend Sub MakeReportScenariosLargeTornadoAndTable(ByVal p_OutputIndex As Integer, ByVal p_SimulationIndeX As Integer, ByVal p_NumberOfOutputs As Integer, ByVal p_NumberOfInputs As Integer, ByVal p_SimulationResults As SimulationResults, Optional p_ScenarioIndex As Integer = 0)

        Dim l_NumberOfInputs As Integer
        Dim l_NumberOfInputs2 As Integer
        l_NumberOfInputs = p_NumberOfInputs


        ' Converts the large graph size from the report unit's DPI to 96 DPI for the bitmap, so a
        ' width of 500 at 100 DPI becomes 480.
        Dim ImageSize As System.Drawing.Size = DevExpress.XtraPrinting.GraphicsUnitConverter.Convert(
                        New System.Drawing.Size(c_LargeGraphWidth, c_LargeGraphHeight),
                        CType(MyBase.ReportUnit.ToDpi(), Single), 96.0F)
        Dim tornadoBitmap As System.Drawing.Bitmap

        Dim l_Unused As Integer = 0
        Dim rih As New DXPageHeader(Context)
        Dim sb As New SubBand
        Dim stabs2d As New SubBand
        Dim xpb As New XRPictureBox

        Dim scen As ScenarioDefinition = ReportSetup.ScenariosAnalysisSetting.Scenarios(p_ScenarioIndex)
        Dim l_OutputResult As SimulatedResult = ReportSetup.OutputResultByIndexAndSimNumber(m_SimulationResults, p_OutputIndex, p_SimulationIndeX)
        Dim sr As DT.Simulation.OutputSimResults.ScenarioResults = l_OutputResult.GetScenarioResults(scen.IsPercentile, scen.LowerBound, scen.UpperBound)


        BeginInit()

        Dim l_ScenarioText As String = l_OutputResult.ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.Cell) & " - " &
            m_StringServer.ResourceString("ReportSheetName_Scenarios_OneScenario", (p_ScenarioIndex + 1).ToString, Nothing, Nothing)
        AddWorksheetName(ScenariosGraphTable, ReportSetup.ReportDestination = DT.Reporting.ReportDestinationType.PrintOrPDF _
            AndAlso ReportSetup.ReportWhichExcelWorkbook = DT.Reporting.ReportExcelWorkbookType.NewWorkbook,
             l_OutputResult, l_ScenarioText, -1, True)

        ' The graph is disposed when the Using block ends, and only the bitmap it built is kept
        ' for the picture box.
        Using l_tornadoMultiGraph As TornadoMultiGraph = GetScenarioTornadoGraph(p_OutputIndex, ReportSetup.NumberOfSimulations, p_SimulationIndeX, ReportSetup, p_ScenarioIndex)
            tornadoBitmap = l_tornadoMultiGraph.ConstructBitmap(ImageSize, False)
        End Using

        rih.Initialize(GetResultNameForTitle(l_OutputResult, True), False)

        rih.ReportTypeValue = m_StringServer.ResourceString("PageHeader_Report_ScenariosReport", Nothing, Nothing, Nothing)

        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {rih})

        ' Both sub-bands go through AddLargeTornadoAndTableReportSubBands, and the table sub-band
        ' also gets the details-table setup used by the other pages.
        AddLargeTornadoAndTableReportSubBands(sb, stabs2d)

        AddDetailsTablesReportSubBands(stabs2d)

        sb.Controls.AddRange(New XRControl() {xpb})
        xpb.LocationFloat = New PointFloat(0.0F, c_VerticalBandOffset)
        xpb.Name = "PictureBoxStatistics"
        ' The picture box is set to a fixed 690 by 400 size, independent of ImageSize, before
        ' SetupGraphPictureBox runs.
        xpb.SizeF = New SizeF(690, 400)
        DT.Reporting.Utilities.SetupGraphPictureBox(xpb)
        xpb.Image = tornadoBitmap

        ' Unlike the other scenario builders, this count has no MAX_NUMBER_CURVES limit. It stops
        ' only at the first |significance| below 0.5, or at Coeffs.Count.
        For l_NumberOfInputs2 = 0 To sr.Coeffs.Count - 1
            If Math.Abs(sr.Coeffs(l_NumberOfInputs2).Significance) < 0.5 Then Exit For
        Next
        l_NumberOfInputs = l_NumberOfInputs2
        Dim tsensmu As New TableScenariosMultiple(1, l_NumberOfInputs, l_Unused, True, False)

        stabs2d.Controls.AddRange(New XRControl() {tsensmu})
        tsensmu.LocationFloat = New PointFloat(0.0F, c_VerticalBandOffset)

        ScenariosLabelsMultiple(tsensmu, Context)

        ' The data helper gets the same count used to size the table. The multi-scenario table
        ' report instead passes the maximum over all scenarios.
        ScenarioDataMultiple(tsensmu, l_OutputResult, p_SimulationResults, l_NumberOfInputs, ReportSetup.ScenariosAnalysisSetting, Context, p_ScenarioIndex, False)

        EndInit()
    End Sub


#End Region
End Class
