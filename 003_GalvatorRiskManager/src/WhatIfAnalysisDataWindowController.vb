' Runs a what-if analysis data grid window. The constructor builds the default input and output
' column definitions and the starting focus. UpdateWindowInternal then recomputes row and column
' counts, size limits, the simulation selection and category visibility from the current
' simulation results, and asks the view to refresh. Events from the view change the shared window
' configuration or the view state, and rerun UpdateWindowInternal where the layout depends on
' them. While iteration step mode is on, focus changes store a new IterationStepSelection on the
' simulation results and ask the Excel interface to update.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI

Friend Class WhatIfAnalysisDataWindowController
    Inherits SimResultWindowController
#Region "Member Variables"
    ''' <summary>
    ''' The view behind Form, cast once in the constructor; WithEvents lets the Handles clauses
    ''' below receive its events, and OnFormClosed sets it to Nothing.
    ''' </summary>
    Private WithEvents m_View As IWhatIfAnalysisDataWindow
#End Region

#Region "Constructor"

    Public Sub New()
        ' The True argument turns on position memory for this window.
        MyBase.New(New WhatIfAnalysisDataWindow(Globals.g_Context), True)
        m_View = DirectCast(Form, IWhatIfAnalysisDataWindow)
        Dim config = m_View.WindowConfiguration

        config.FilterButtonVisible = False
        config.ExploreButtonVisible = False
        config.OverlayButtonVisible = False

        ' More than one completed run enables the simulation selector with index -1; with one or
        ' zero runs the selection is pinned to index 0. Example: 3 completed runs gives enabled
        ' and -1, 1 run gives disabled and 0.
        Dim multipleSimsEnabled As Boolean = Globals.g_Context.SimulationResults.NumCompletedSimulations > 1

        config.MultipleSimsEnabled = multipleSimsEnabled
        config.MultipleSimsSelectedIndex = If(multipleSimsEnabled, -1, 0)
        config.MultipleSimsAllOptionAvailable = True

        ' configure the default field information
        config.InputFields = New RiskFieldInfoCollection("Input", Localizer.GridColumnHeader("DXGridData", "Input"))
        ' Input fields are appended in this order: optional workbook and worksheet, category,
        ' subcategory, name, cell, optional run, iteration, then the three value columns.
        Dim fields As RiskFieldInfoCollection = config.InputFields
        If Globals.g_Context.SimulationResults.IsMultiWorkbookEnabled Then
            fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Workbook) With {
                                         .MergeEnabled = True})
        End If
        If Globals.g_Context.SimulationResults.IsMultiWorksheetEnabled Then
            fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Worksheet) With {
                                         .MergeEnabled = True})
        End If
        fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Category) With {
                                         .Caption = Localizer.GridColumnHeader("DXGridData", "Category")})
        fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.InputSubCategory) With {
                                         .MergeEnabled = True})
        fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Name) With {
                                         .AllowMerge = True,
                                         .MergeEnabled = True})
        fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Cell) With {
                                         .MergeEnabled = True})

        ' The Run field, sorted ascending, is added only if several runs exist at construction;
        ' UpdateWindowInternal never adds or removes it later.
        If multipleSimsEnabled Then
            fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Simulation) With {
                                         .Caption = Localizer.GridColumnHeader("DXGridData", "Run"),
                                         .AllowMerge = True,
                                         .MergeEnabled = True,
                                         .SortOrder = PalFieldSortOrder.Ascending})
        End If
        fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Iteration))
        fields.Add(New RiskFieldInfo("InputValue", Localizer.GridColumnHeader("DXGridData", "Value")) With {
                            .Width = 100})
        fields.Add(New RiskFieldInfo("InputChange", Localizer.GridColumnHeader("DXGridData", "Change")) With {
                            .Width = 100})
        fields.Add(New RiskFieldInfo("InputPercentChange", Localizer.GridColumnHeader("DXGridData", "PercentChange")) With {
                            .Width = 100})

        ' The three output fields act as a template that UpdateWindowInternal counts once per
        ' simulated output when sizing the grid.
        config.OutputFields = New RiskFieldInfoCollection("Output", Localizer.GridColumnHeader("DXGridData", "Output"))
        fields = config.OutputFields
        fields.Add(New RiskFieldInfo("OutputValue", Localizer.GridColumnHeader("DXGridData", "Value")) With {
                            .Width = 100})
        fields.Add(New RiskFieldInfo("OutputChange", Localizer.GridColumnHeader("DXGridData", "Change")) With {
                            .Width = 100})
        fields.Add(New RiskFieldInfo("OutputPercentChange", Localizer.GridColumnHeader("DXGridData", "PercentChange")) With {
                            .Width = 100})

        ' setup the default grouping
        config.DefaultCategoriesOrRanges = HeadingType.Category
        ' Focus starts on the first output when any output exists, otherwise on the first input,
        ' always with simulation index 0.
        m_View.FocusedResult = New SimulatedResultReference(
            If(Globals.g_Context.SimulationResults.NumOutputs > 0,
            SimulatedResultReferenceType.SimulatedOutput,
            SimulatedResultReferenceType.SimulatedInput), 0, 0)
        m_View.FocusedIteration = 0
        ' make the form wider since there are so many columns
        Form.Width = CInt(1.3 * Form.Width)
    End Sub


#End Region

#Region "Form Methods"
    Protected Overrides Sub OnFormLoad()
        MyBase.OnFormLoad()
        ' Sizes the grid once the form has loaded, so the first display reflects the current
        ' results.
        UpdateWindowInternal()
    End Sub

    Protected Overrides Sub OnFormClosed()
        MyBase.OnFormClosed()
        ' Drops the view reference after the base close handling has run.
        m_View = Nothing
    End Sub

#End Region

#Region "Class Methods"

    Public Overrides Sub UpdateWindow()
        MyBase.UpdateWindow()
        UpdateWindowInternal()
    End Sub

    ''' <summary>
    ''' Rebuilds the configuration from the current results, then refreshes the view.
    ''' p_IsLiveUpdateRequest also forces an immediate repaint, but every call in this class uses
    ''' the default False.
    ''' </summary>
    Private Sub UpdateWindowInternal(Optional p_IsLiveUpdateRequest As Boolean = False)
        Dim simResults As SimulationResults = Globals.g_Context.SimulationResults
        Dim config As WhatIfAnalysisDataWindowConfiguration = m_View.WindowConfiguration
        config.DataIndices = simResults.WhatIfAnalysis.GetDataIndices()
        Dim numCompletedSims As Integer = simResults.NumCompletedSimulations

        Const MAX_GRID_ROW_LIMIT As Integer = 1_000_000
        Const MAX_COLUMNS_LIMIT As Integer = 16_000

        ' Rows come from the what-if data indices, and columns are the input fields plus the
        ' output fields repeated per output. Example: 12 input fields, 3 output fields and 5,000
        ' outputs give 12 + 15,000 = 15,012 columns, under the cap. 6,000 outputs give 18,012 and
        ' trigger the column message.
        Dim gridRowCount As Integer = config.DataIndices.Count
        Dim gridColumnCount As Integer = config.InputFields.Count + config.OutputFields.Count * simResults.NumOutputs
        ' A message is built only when its limit is exceeded. The row message ends with a newline
        ' so both messages can be joined into one note.
        Dim rowLimitMessage = If(gridRowCount > MAX_GRID_ROW_LIMIT,
                                 PalTable.Message(Globals.g_Context, PalTableMessage.GridRowCountLimitExceedError, MAX_GRID_ROW_LIMIT.ToString("N0")) & Environment.NewLine,
                                 String.Empty)
        Dim columnLimitMessage = If(gridColumnCount > MAX_COLUMNS_LIMIT,
                                PalTable.Message(Globals.g_Context, PalTableMessage.GridColumnCountLimitExceedError, MAX_COLUMNS_LIMIT.ToString("N0")),
                                String.Empty)
        Dim hasInputCategoryNames = simResults.HasInputCategoryNames(config.DefaultCategoriesOrRanges)

        ' Recomputed on every update because the number of completed runs can differ from
        ' construction time. NumSimulations stays at least 1 even when no run has completed.
        config.MultipleSimsEnabled = numCompletedSims > 1
        config.NumSimulations = Math.Max(numCompletedSims, 1)
        If Not config.MultipleSimsEnabled Then
            config.MultipleSimsSelectedIndex = 0
        End If
        ' A non-negative selection moves the focused result to that run and keeps its type and
        ' item; -1 leaves the focused run as it was.
        If config.MultipleSimsSelectedIndex >= 0 Then
            m_View.FocusedResult = New SimulatedResultReference(m_View.FocusedResult.Type,
                                                                m_View.FocusedResult.ItemIndex,
                                                                config.MultipleSimsSelectedIndex)
        End If
        ' Only input fields count as predefined columns; the per-output columns make up the rest
        ' of NumGridColumns.
        config.NumPredefinedGridColumns = config.InputFields.Count
        config.NumGridRows = Math.Min(gridRowCount, MAX_GRID_ROW_LIMIT)
        config.NumGridColumns = Math.Min(gridColumnCount, MAX_COLUMNS_LIMIT)
        config.InputFields.Note = rowLimitMessage & columnLimitMessage
        ' The category column is visible and groupable only when inputs have category names for
        ' the current heading type.
        Dim catField = config.InputFields(RiskFieldCommonType.Category)
        catField.AllowGroup = hasInputCategoryNames
        catField.Visible = hasInputCategoryNames
        ' Clamps focus to the last row actually shown; with zero rows this gives -1.
        m_View.FocusedIteration = Math.Min(m_View.FocusedIteration, config.NumGridRows - 1)

        ' Must come after all configuration changes above so the view reads the final values.
        m_View.UpdateWindowState()
        If p_IsLiveUpdateRequest Then
            Form.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' This window reacts to no simulation state change and always reports False.
    ''' </summary>
    Public Overrides Function SimulationUpdate(p_State As SimulationStateChange) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The update runs only when the index really changes, so repeated events with the same index
    ''' cost nothing.
    ''' </summary>
    Private Sub ActiveSimulationChanged(p_SimIndex As Integer) Handles m_View.ActiveSimulationChanged
        If m_View.WindowConfiguration.MultipleSimsSelectedIndex <> p_SimIndex Then
            m_View.WindowConfiguration.MultipleSimsSelectedIndex = p_SimIndex
            UpdateWindowInternal()
        End If
    End Sub

    Private Sub FocusedResultChanged(p_SimResultRef As SimulatedResultReference) Handles m_View.FocusedResultChanged
        ' Explore is enabled only for a specified result type; step info is rebuilt only while
        ' step mode is on.
        If Not m_View.FocusedResult.Equals(p_SimResultRef) Then
            m_View.FocusedResult = p_SimResultRef
            m_View.WindowConfiguration.ExploreEnabled = p_SimResultRef.Type <> SimulatedResultReferenceType.Unspecified
            ' Update the iteration stepping if active
            If m_View.IterationStepModeEnabled Then
                UpdateIterationStepInfo()
            End If
        End If
    End Sub

    Private Sub FocusedIterationChanged(p_Iteration As Integer) Handles m_View.FocusedIterationChanged
        ' Same change guard as the focused result: an unchanged iteration does nothing.
        If m_View.FocusedIteration <> p_Iteration Then
            m_View.FocusedIteration = p_Iteration
            ' Update the iteration stepping if active
            If m_View.IterationStepModeEnabled Then
                UpdateIterationStepInfo()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entering step mode needs IterationStepAllowed; otherwise a message is shown and the mode
    ''' stays as it was. Entering stops browsing before building the selection, and leaving clears
    ''' the selection and updates Excel. UpdateWindowInternal runs in every branch, including the
    ''' refusal.
    ''' </summary>
    Private Sub IterationStepModeChanged(p_IterationStepModeEnabled As Boolean) Handles m_View.IterationStepModeChanged
        If m_View.IterationStepModeEnabled <> p_IterationStepModeEnabled Then
            If Globals.g_Context.SimulationResults.IterationStepAllowed Then
                m_View.IterationStepModeEnabled = p_IterationStepModeEnabled
                If m_View.IterationStepModeEnabled Then
                    Globals.g_ExcelInterface.StopBrowsingResults()
                    UpdateIterationStepInfo()
                Else
                    Globals.g_Context.SimulationResults.IterationStepSelection = Nothing
                    Globals.g_ExcelInterface.Update(False, True)
                End If
            Else
                Globals.g_Context.DisplayFormMessage(Form, Localizer.Message("UnableToEnterIterationStepMode"))
            End If
            UpdateWindowInternal()
        End If
    End Sub

    Public Sub DefaultCategoriesOrRangesChanged(p_HeadingType As HeadingType) Handles m_View.DefaultCategoriesOrRangesChanged
        ' A heading type change can change whether category names exist, so the category column is
        ' reevaluated.
        If m_View.WindowConfiguration.DefaultCategoriesOrRanges <> p_HeadingType Then
            m_View.WindowConfiguration.DefaultCategoriesOrRanges = p_HeadingType
            UpdateWindowInternal()
        End If
    End Sub

    ''' <summary>
    ''' For Excel output the user first picks the color scheme and target workbook, and cancelling
    ''' returns without a report. A plain color scheme exports values only.
    ''' </summary>
    Public Sub GenerateReportRequested(p_ReportType As ReportDestinationType) Handles m_View.GenerateReportRequested
        Dim report As New Report(New DXReportObject())
        With report.DevExReport
            .ReportOutput = p_ReportType
            .ReportName = Form.Text
            If .ReportOutput = ReportDestinationType.Excel Then
                If Not ExcelReportDestinationQueryDialog.QueryUser(Globals.g_Context, Form, .ColorScheme, .ReportWhichExcelWorkbook, True) Then
                    Return
                End If
                ' these reports will lazy generate and we need to save the modified workbooks before hand
                Globals.g_ExcelInterface.StopBrowsingResults()
            End If
            .ExportAsValue = (.ColorScheme = ReportColorScheme.Plain)
        End With
        m_View.GenerateReport(report)
    End Sub

#Region "Private Methods"

    ''' <summary>
    ''' Builds a new selection from the focused iteration and result, stores it on the shared
    ''' simulation results, then updates Excel. With an unspecified result, only the simulation
    ''' index comes from focus and nothing is highlighted.
    ''' </summary>
    Private Sub UpdateIterationStepInfo()
        Dim iterationStepInfo As New IterationStepSelection
        With iterationStepInfo
            .Iteration = m_View.FocusedIteration
            If m_View.FocusedResult.Type = SimulatedResultReferenceType.Unspecified Then
                .Simulation = m_View.FocusedResult.SimIndex
                .HighlightedItem = Nothing
            Else
                ' For a specified result, the simulation index comes from the resolved result
                ' rather than from the reference.
                Dim simresult = Globals.g_Context.SimulationResults.SimulatedResult(m_View.FocusedResult)
                .Simulation = simresult.SimulationIndex
                .HighlightedItem = simresult
                ' The result's cell is selected only when no browse mode controller exists and the
                ' result has an Excel cell.
                If Globals.g_ExcelInterface.BrowseModeController Is Nothing Then
                    'makes sure the base result is selected
                    Dim resultCell = simresult.ExcelCell
                    If resultCell IsNot Nothing Then
                        DT.XLUtil.XLRange.SetAsSelection(resultCell)
                    End If
                End If

            End If
        End With
        Globals.g_Context.SimulationResults.IterationStepSelection = iterationStepInfo
        Globals.g_ExcelInterface.Update(False, True)
    End Sub
#End Region
#End Region

End Class
