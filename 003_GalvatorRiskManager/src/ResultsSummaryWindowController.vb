' Runs the results summary window, which lists simulated inputs, outputs and statistic functions.
' The constructor builds three shared column layouts once per session, filters them against the
' current results and seeds the view's configuration. UpdateWindowInternal then recomputes header
' text, table notes, row and column counts, group and sort permissions and field visibility. Each
' view event that changes the configuration calls it again. SimulationUpdate carries the user's
' selection across a new simulation run. View event handlers use the view's current selection for
' reports, graphs, drag-and-drop and moving Excel's selection.
Imports System.Windows.Forms

Imports Galvator
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.SRA


''' <summary>A controller for Look at Results Window.</summary>
Friend Class ResultsSummaryWindowController

  Inherits SimResultWindowController

  ''' <summary>
  ''' The three layouts are shared by every instance and survive window closes. Only the first
  ''' constructor after startup or after ResetSessionSettings builds them.
  ''' </summary>
  Private Shared s_InputTableSettings As TableSettings = Nothing
  Private Shared s_OutputTableSettings As TableSettings = Nothing
  Private Shared s_StatisticFunctionTableSettings As TableSettings = Nothing

  ''' <summary>
  ''' Fallback for the grouping and sorting cap, used when the registry holds no value of its own.
  ''' </summary>
  Private Const MAX_NUM_ITEMS_TO_GROUP_OR_SORT As Int32 = 10000
  ''' <summary>
  ''' Read from the registry in the constructor. UpdateWindowInternal compares it with the displayed
  ''' row count to add a table note and to decide whether category grouping and sorting are allowed.
  ''' </summary>
  Private m_MaxNumItemsToGroupOrSort As Int32

  ''' <summary>
  ''' While True, FocusResultChanged leaves Excel's selection alone, so report generation does not
  ''' jump around the workbook.
  ''' </summary>
  Private m_ReportInProgress As Boolean

  ''' <summary>
  ''' Declared WithEvents so the Handles clauses below bind to the view's events. OnFormClosed
  ''' clears it, so the controller holds no view after close.
  ''' </summary>
  Private WithEvents m_View As IResultsSummaryWindow

#Region " Public Interface "

  ''' <summary>Clears all saved session settings.</summary>
  Public Shared Sub ResetSessionSettings()

    ' With the layouts cleared, the next constructor rebuilds all three and saves them as defaults
    ' again.
    s_InputTableSettings = Nothing
    s_OutputTableSettings = Nothing
    s_StatisticFunctionTableSettings = Nothing
  End Sub

  ''' <summary>Generates report for output Excel.</summary>
  Public Shared Sub GenerateSwapReport(ByVal p_Report As Report, _
                                       ByVal p_ReportTypes As IEnumerable(Of FunctionSwapReportType), _
                                       ByVal p_Workbook As String)

    ' Any failure, including one from building the controller, is shown once through the
    ' application's exception display with the report-failure text.
    Try

      ' Position memory is off because this window exists only to produce the report and is closed
      ' again below.
      Dim controller As New ResultsSummaryWindowController(p_UsePositionMemory:=False)
      Try
      ' Set before any update so that focus events raised while the view builds the report do not
      ' move Excel's selection.
      controller.m_ReportInProgress = True
      ' Fills the configuration that the view reports from, such as header, counts and field
      ' visibility. Without this call it would hold only the defaults set by the constructor.
      controller.UpdateWindow()

      controller.m_View.GenerateSwapReport(p_Report, p_ReportTypes, p_Workbook)

      Finally
        ' The Finally closes the window even when report generation throws. The exception still
        ' reaches the outer Catch afterwards.
        controller.CloseWindow()
      End Try

    Catch ex As Exception
      Globals.g_Context.DisplayAppException(ex, Globals.g_Context.CommonString(CommonString.ReportFailure))
    End Try


  End Sub

  ''' <summary>Creates a new window controller.</summary>
  Public Sub New(Optional p_UsePositionMemory As Boolean = True)

    ' The base class owns the new form. Its Form is then cast to the view interface that the rest
    ' of the class talks to.
    MyBase.New(New ResultsSummaryWindow(Globals.g_Context), p_UsePositionMemory)
    m_View = DirectCast(MyBase.Form, IResultsSummaryWindow)

    'If TableSettings not previously created/saved...
    If s_InputTableSettings Is Nothing Then
      'Initialize table settings for input categories...
      Dim fields As RiskFieldInfoCollection = GetCommonFields("Inputs", Localizer.ControlText("DXGridInputs", "Report"))
      ' The status column goes first. UpdateWindowInternal finds it by its common type and resets
      ' it, casting it back to RiskFieldInfoStatus.
      fields.Insert(0, New RiskFieldInfoStatus(Globals.g_Context))
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Graph))
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Minimum))
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Mean))
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Maximum))
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Median))
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.StdDeviation))
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Variance))
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Skewness))
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Kurtosis))
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Range))
      ' The caption comes from the first configured percentile, and the caption at 90 from the
      ' last. UpdateWindowInternal fills these captions again only when they are empty.
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.LPercentile) With {
                   .Caption = FormatUtil.FormatPercentileLabel(Globals.g_Context.Preferences.Percentiles.FirstOrDefault())})
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.UPercentile) With {
                   .Caption = FormatUtil.FormatPercentileLabel(Globals.g_Context.Preferences.Percentiles.LastOrDefault())})
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.CriticalityIndex))
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.ContributionToVariance))
      ' The finished input layout is stored as the defaults under this form's name. The output
      ' layout below copies its fields.
      s_InputTableSettings = New TableSettings(Globals.g_Context, fields, MyBase.Form.Name, False)
      s_InputTableSettings.SaveAsDefaults()
    End If

    'If TableSettings not previously created/saved...
    If s_OutputTableSettings Is Nothing Then
      'Initialize table settings for output categories...
      Dim tableFields As New RiskFieldInfoCollection("Outputs", Localizer.ControlText("DXGridOutputs", "Report"))
      With tableFields
        'Make sure all filds present in input table should be present in output table.
        'This is required because we  placed input table fields above the output table fields when saved to Storage
        For Each fld In s_InputTableSettings.TableFields
          .Add(fld)
        Next
        ' Inserted at index 1, straight after the status column copied from the input layout at
        ' index 0. The column is fixed and cannot be hidden by the user, but UpdateWindowInternal
        ' sets its visibility from ConvergenceTestingEnabled.
        .Insert(1, New RiskFieldInfo("ConvergenceTestStatus") With {
                  .Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name),
                  .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name),
                  .IsFixed = True,
                  .AllowShowHide = False,
                  .AllowSort = True,
                  .Width = 50,
                  .HeaderHorzAlignment = PalFieldHorzAlignment.Center,
                  .CellHorzAlignment = PalFieldHorzAlignment.Center})

        'Add output specific columns
        .Add(New RiskFieldInfo("SixSigmaCpk") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        ' Like the other "SixSigma"-named columns in this block, this one takes its caption and
        ' tooltip from the localizer, keyed by its own name. GetStoredFields drops every such
        ' column when the results hold no six sigma results.
        .Add(New RiskFieldInfo("SixSigmaCpkLower") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaCpkUpper") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaCp") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaZlower") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaZupper") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaDPM") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaSigmaLevel") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaPNC") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaPNCLower") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaPNCUpper") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaK") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaYV") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaLowerXBound") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaUpperXBound") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaCpm") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaZmin") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaPPMLower") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})
        .Add(New RiskFieldInfo("SixSigmaPPMUpper") With {.Caption = Localizer.GridColumnHeader("DXGridOutputs", .Name), .Note = Localizer.GridColumnToolTip("DXGridOutputs", .Name), .AllowShowHide = True, .Width = 100})

      End With
      ' The output layout now holds the input columns, the convergence column and the "SixSigma"
      ' columns, in that order.
      s_OutputTableSettings = New TableSettings(Globals.g_Context, tableFields, MyBase.Form.Name, False)
      s_OutputTableSettings.SaveAsDefaults()
    End If

    'If TableSettings not previously created/saved...
    If s_StatisticFunctionTableSettings Is Nothing Then
      'Initialize table settings for statistics...
      Dim fields As RiskFieldInfoCollection = GetCommonFields("StatisticFunctions", Localizer.ControlText("DXGridStatisticFunctions", "Report"))
      ' Statistic rows use the common leading columns plus the status, function type and value
      ' columns. They have no distribution statistics.
      fields.Insert(0, New RiskFieldInfoStatus(Globals.g_Context))
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.FunctionType))
      fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Value))
      s_StatisticFunctionTableSettings = New TableSettings(Globals.g_Context, fields, MyBase.Form.Name, False)
      s_StatisticFunctionTableSettings.SaveAsDefaults()
    End If

    'Initialize window configuration from table settings and current active sim result...
    With m_View.WindowConfiguration
      ' A simulation selector is offered only when more than one simulation has completed.
      .MultipleSimsEnabled = (Globals.g_Context.SimulationResults.NumCompletedSimulations > 1)
      ' With several simulations the index starts at -1, and UpdateWindowInternal skips rebasing
      ' the selection while the index is negative. With one simulation it starts at 0.
      .MultipleSimsSelectedIndex = If(.MultipleSimsEnabled, -1, 0)
      .MultipleSimsAllOptionAvailable = True
      .FilterActive = False
      .FilterEnabled = True
      ' The window opens on outputs when any exist and otherwise falls back to inputs.
      .DisplayMode = If(Globals.g_Context.SimulationResults.NumOutputs > 0, _
                        ResultsSummaryWindowDisplayMode.Outputs, _
                        ResultsSummaryWindowDisplayMode.Inputs)
      ' GetStoredFields drops workbook, worksheet and "SixSigma" columns that the current results
      ' cannot fill. The shared settings themselves keep the full list.
      .InputFields = GetStoredFields(s_InputTableSettings.TableFields)
      .OutputFields = GetStoredFields(s_OutputTableSettings.TableFields)
      .StatisticFunctionFields = GetStoredFields(s_StatisticFunctionTableSettings.TableFields)

      ' Input categories and output ranges both default to SimulationOutput headings when
      ' SRAMain.IsSRAWorkbook accepts the active workbook, and to Model headings otherwise.
      Dim defaultHeadingType As HeadingType = If(Galvator.Risk.SRA.SRAMain.IsSRAWorkbook(Globals.g_ExcelApplication.ActiveWorkbook), HeadingType.SimulationOutput, HeadingType.Model)
      .DefaultInputCategoryType = defaultHeadingType
      .DefaultOutputRangeType = defaultHeadingType

    End With

    'Initialize maximum number of items that can be grouped or sorted simultaneously...
    Dim registryKey As String = String.Format("{0}\{1}", Globals.g_Context.SettingDefaults.RegistryPersistencePath(False), MyBase.Form.Name)
    ' The key is the per-user persistence path plus the form name. A missing value yields
    ' MAX_NUM_ITEMS_TO_GROUP_OR_SORT (10,000).
    m_MaxNumItemsToGroupOrSort = RegistryUtil.ReadValue(registryKey, "MaxNumItemsToGroupOrSort", MAX_NUM_ITEMS_TO_GROUP_OR_SORT)
  End Sub

#End Region

#Region " SimResultWindowController Implementation "

  ''' <inheritdoc/>
  Protected Overrides Sub OnFormLoad()
    ' The first fill of a newly loaded window also resets the status field.
    MyBase.OnFormLoad()
    UpdateWindowInternal(p_ResetStatusField:=True)
  End Sub

  ''' <inheritdoc/>
  Protected Overrides Sub OnFormClosed()
    MyBase.OnFormClosed()
    ' Releases the view once the form is gone.
    m_View = Nothing
  End Sub


  ''' <inheritdoc/>
  Public Overrides Sub UpdateWindow()
    ' A refresh during a running simulation is treated as a live update.
    MyBase.UpdateWindow()
    ' In live mode the header shows the latest simulation's iteration count instead of the first
    ' simulation's.
    Dim isLiveUpdateRequest As Boolean = (Globals.g_Application.ExcelInterface.UIMode = InterfaceMode.Simulating)
    ' The second argument keeps category visibility and grouping as they were, so the category
    ' check is skipped on external refreshes.
    UpdateWindowInternal(isLiveUpdateRequest, True)
  End Sub

  ''' <summary>
  ''' Recomputes everything the view shows from the simulation results and the view's configuration,
  ''' then calls UpdateWindowState. p_IsLiveUpdateRequest switches the header to progress text and
  ''' repaints the form. p_PreventCategoryCount keeps the category column's grouping and visibility
  ''' unchanged. p_ResetStatusField resets the status column. Event handlers and SimulationUpdate
  ''' choose the flags that fit their change.
  ''' </summary>
  Private Sub UpdateWindowInternal(Optional p_IsLiveUpdateRequest As Boolean = False, _
                                            Optional p_PreventCategoryCount As Boolean = False, _
                                            Optional p_ResetStatusField As Boolean = False)
    Dim simResults As SimulationResults = Globals.g_Context.SimulationResults
    ' Scanning is switched on before the issue count below reads the error counts.
    simResults.ErrorScanningEnabled = True
    Dim config As ResultsSummaryWindowConfiguration = m_View.WindowConfiguration

    'Determine the number of sims...
    config.NumSimulations = Math.Max(simResults.NumCompletedSimulations, 1)

    'Maximum number of rows that can be displayed in grid.
    Dim MAX_NUM_GRID_ROWS As Integer = 1000000

    ' Read once here. The correlation note in the loop below needs it for the inputs table.
    Dim correlationsEnabledState As CorrelationEnabledState = simResults.CorrelationEnabledState
    Dim headerParts As New List(Of String)

    'Load results for active simulation...
    If (p_IsLiveUpdateRequest) Then
      ' NumSimulations is at least 1, so the index is never negative. For example, 3 completed
      ' simulations give index 2, the one most recently finished.
      Dim iterations As Int32 = simResults.NumCompletedIterations(config.NumSimulations - 1)
      headerParts.Add(Localizer.MiscText("IterationsLabel", iterations.ToString("N0")))
      Dim numSimsAvail As Int32 = simResults.NumSimulations
      ' Shows completed against available simulations. For example, 2 of 5 gives "2" and "5", each
      ' formatted with thousands separators.
      If (numSimsAvail > 1) Then
        headerParts.Add(Localizer.MiscText("SimulationsLiveUpdateLabel", config.NumSimulations.ToString("N0"), numSimsAvail.ToString("N0")))
      End If
    Else
      ' Outside live mode the iteration count comes from the first simulation.
      Dim iterations As Int32 = simResults.NumCompletedIterations(0)
      headerParts.Add(Localizer.MiscText("IterationsLabel", iterations.ToString("N0")))
      If (config.MultipleSimsEnabled) Then
        headerParts.Add(Localizer.MiscText("SimulationsLabel", config.NumSimulations.ToString("N0")))
      End If
      Dim runTime As TimeSpan = simResults.RunTime
      ' A zero run time is left out of the header. Otherwise it is shown as
      ' days.hours:minutes:seconds.
      If runTime <> TimeSpan.Zero Then
        headerParts.Add(Localizer.MiscText("RuntimeLabel", runTime.ToString("dd\.hh\:mm\:ss")))
      End If
    End If

    'Update issue count...
    If (simResults.ErrorScanningEnabled) Then
      ' Issues are counted for the selected simulation index, adding inputs, outputs and statistic
      ' functions with errors.
      config.NumIssues = simResults.NumInputsWithErrors(config.MultipleSimsSelectedIndex) + _
        simResults.NumOutputsWithErrors(config.MultipleSimsSelectedIndex) + _
        simResults.NumStatFunctionsWithErrors(config.MultipleSimsSelectedIndex)
      headerParts.Add(Localizer.MiscText("Issues", config.NumIssues.ToString("N0")))
    Else
      config.NumIssues = -1
    End If

    'Update header description...
    config.HeaderText = String.Join("  ", headerParts)

    'Update table notes...
    For Each mode As ResultsSummaryWindowDisplayMode In [Enum].GetValues(GetType(ResultsSummaryWindowDisplayMode))

      ' Notes are rebuilt for every display mode, not only the active one, so each table already
      ' has the right note when the user switches to it.
      Dim fields As RiskFieldInfoCollection = config.GetFieldsByDisplayMode(mode)
      Dim notes As New List(Of String)
      ' A row exists per item per simulation. For example, 400 outputs × 3 simulations = 1,200
      ' rows, far below the 1,000,000-row cap, so no truncation note is added.
      Dim numRows As Int32 = (GetNumItems(mode, simResults) * config.NumSimulations)
      Dim numRowsDisplayed As Int32 = Math.Min(numRows, MAX_NUM_GRID_ROWS)

      If numRows > MAX_NUM_GRID_ROWS Then
        notes.Add(PalTable.Message(Globals.g_Context, PalTableMessage.GridNumRecordsExceedsMaxRecords, MAX_NUM_GRID_ROWS.ToString("N0")))
      End If

      ' Uses the already capped row count. For example, 1,200 rows against the default cap of
      ' 10,000 adds no grouping note, but 12,000 rows would.
      If numRowsDisplayed > m_MaxNumItemsToGroupOrSort Then
        notes.Add(PalTable.Message(Globals.g_Context, PalTableMessage.GridNumRecordsExceedsGroupFunctionalityMaxRecords))
      End If

      ' The correlation note belongs only to the inputs table and appears only when the results
      ' have correlations and all of them are disabled.
      If mode = ResultsSummaryWindowDisplayMode.Inputs AndAlso _
         correlationsEnabledState = CorrelationEnabledState.AllCorrelationsDisabled AndAlso _
         simResults.HasCorrelations Then
        notes.Add(Localizer.MiscText("CorrelationsDisabledNote"))
      End If

      ' Several notes are stacked on separate lines. An empty list gives an empty note.
      fields.Note = String.Join(Environment.NewLine, notes)
    Next

    'Determine number of result rows...
    Dim displayMode As ResultsSummaryWindowDisplayMode = config.DisplayMode
    Dim activeFields As RiskFieldInfoCollection = config.ActiveFields
    ' Same row formula as above, applied to the active display mode only.
    Dim numResultRows As Int32 = (GetNumItems(displayMode, simResults) * config.NumSimulations)

    'Update display mode specific texts...
    Dim categoryCaption As String = Nothing
    Dim categoryDescription As String = Nothing
    Dim functionDescription As String = Nothing
    Dim graphToolTip As String = Nothing
    ' The grid never receives more than MAX_NUM_GRID_ROWS rows, matching the truncation note
    ' above.
    config.NumGridRows = Math.Min(numResultRows, MAX_NUM_GRID_ROWS)
    config.NumGridColumns = activeFields.Count
    config.FilterActive = simResults.HasActiveFilter
    ' Filtering and exploring are disabled for the statistic functions table.
    config.FilterEnabled = (displayMode <> ResultsSummaryWindowDisplayMode.StatisticFunctions)
    config.ExploreEnabled = (displayMode <> ResultsSummaryWindowDisplayMode.StatisticFunctions)

    ' Recomputed from NumSimulations, which is at least 1, so this overrides whatever the
    ' constructor set.
    config.MultipleSimsEnabled = (config.NumSimulations > 1)

    If (Not config.MultipleSimsEnabled) Then
      ' With a single simulation the index is forced to 0, so the selection rebasing below always
      ' runs.
      config.MultipleSimsSelectedIndex = 0
    End If

    'Adjust selected results reflect current display mode...
    If config.MultipleSimsSelectedIndex >= 0 Then
      Dim selectedResults As New List(Of SimulatedResultReference)
      For Each selectedResult As SimulatedResultReference In m_View.SelectedResults
        ' Keeps each selected item's type and item index but points it at the selected simulation.
        ' While the index is -1 the selection stays unchanged.
        selectedResults.Add(New SimulatedResultReference(selectedResult.Type, selectedResult.ItemIndex, config.MultipleSimsSelectedIndex))
      Next
      m_View.SelectedResults = selectedResults
    End If

    ' Texts depend on the display mode. The graph tooltip is set only for inputs and outputs and
    ' stays Nothing for statistic functions.
    Select Case displayMode
      Case ResultsSummaryWindowDisplayMode.Inputs
        categoryCaption = Localizer.MiscText("InputCategory")
        categoryDescription = Localizer.MiscText("InputCategoryDescription")
        functionDescription = Localizer.MiscText("InputFunctionDescription")
        graphToolTip = Localizer.MiscText("InputGraph")
      Case ResultsSummaryWindowDisplayMode.Outputs
        categoryCaption = Localizer.MiscText("OutputCategory")
        categoryDescription = Localizer.MiscText("OutputCategoryDescription")
        functionDescription = Localizer.MiscText("OutputFunctionDescription")
        graphToolTip = Localizer.MiscText("OutputGraph")
      Case ResultsSummaryWindowDisplayMode.StatisticFunctions
        categoryCaption = Localizer.MiscText("StatisticCategory")
        categoryDescription = Localizer.MiscText("StatisticCategoryDescription")
        functionDescription = Localizer.MiscText("StatisticFunctionDescription")
        ' The name field gets an extra note only in the statistic functions table.
        Dim nameField As RiskFieldInfo = activeFields(RiskFieldCommonType.Name)
        If nameField IsNot Nothing Then nameField.Note = Localizer.MiscText("StatisticFieldNote")
    End Select

    'Configure category field...
    Dim canGroupCategoryField As Boolean = (config.NumGridRows <= m_MaxNumItemsToGroupOrSort)
    Dim categoryField As RiskFieldInfo = activeFields(RiskFieldCommonType.Category)
    If categoryField IsNot Nothing Then
      With categoryField
        .Caption = categoryCaption
        .Note = categoryDescription
        ' When the caller prevents the category count, or grouping is not allowed, the category
        ' column keeps its current grouping and visibility. Live updates and changes of simulation
        ' or heading type pass the prevent flag.
        If canGroupCategoryField And Not p_PreventCategoryCount Then
          Dim useCategory As Boolean
          Select Case displayMode
            Case ResultsSummaryWindowDisplayMode.Inputs
              ' The input category column is shown and groupable only when the results hold
              ' category names for the chosen heading type. Outputs check range names the same
              ' way, and statistic functions always use the category.
              useCategory = simResults.HasInputCategoryNames(m_View.WindowConfiguration.DefaultInputCategoryType)
            Case ResultsSummaryWindowDisplayMode.Outputs
              useCategory = simResults.HasOutputRangeNames(m_View.WindowConfiguration.DefaultOutputRangeType)
            Case ResultsSummaryWindowDisplayMode.StatisticFunctions
              useCategory = True
          End Select
          .AllowGroup = useCategory
          .Visible = useCategory
        End If
      End With
    End If

    ' Group and sort need at least one row, a row count within the cap, and at least one
    ' configured group or sort field respectively.
    Dim canGroupOrSort As Boolean = ((config.NumGridRows > 0) And canGroupCategoryField)
    activeFields.AllowGroup = (canGroupOrSort AndAlso (CInt(activeFields.GroupFields.Count) > 0))
    activeFields.AllowSort = (canGroupOrSort AndAlso (CInt(activeFields.SortFields.Count) > 0))

    'Configure function field...
    Dim functionField As RiskFieldInfo = activeFields(RiskFieldCommonType.Function)
    If functionField IsNot Nothing Then functionField.Note = functionDescription

    'Configure input and output link field...
    Dim linkIconField As RiskFieldInfo = activeFields(RiskFieldCommonType.Graph)
    If linkIconField IsNot Nothing Then linkIconField.Note = graphToolTip

    'Configure first percentile field...
    Dim firstPercentileField As RiskFieldInfo = activeFields(RiskFieldCommonType.LPercentile)
    ' Only an empty caption is filled, so the caption set in the constructor or a stored layout is
    ' kept.
    If firstPercentileField IsNot Nothing AndAlso String.IsNullOrEmpty(firstPercentileField.Caption) Then firstPercentileField.Caption = FormatUtil.FormatPercentileLabel( _
      Globals.g_Context.Preferences.Percentiles.FirstOrDefault())

    'Configure last percentile field...
    Dim lastPercentileField As RiskFieldInfo = activeFields(RiskFieldCommonType.UPercentile)
    If lastPercentileField IsNot Nothing AndAlso String.IsNullOrEmpty(lastPercentileField.Caption) Then lastPercentileField.Caption = FormatUtil.FormatPercentileLabel( _
      Globals.g_Context.Preferences.Percentiles.LastOrDefault())

    'Configure simulation field...
    Dim simulationField As RiskFieldInfo = activeFields(RiskFieldCommonType.Simulation)
    ' The simulation column is meaningful only when there is more than one simulation to tell
    ' apart.
    If simulationField IsNot Nothing Then simulationField.Visible = config.MultipleSimsEnabled

    'Configure covergence field...
    Dim convergenceField As RiskFieldInfo = activeFields("ConvergenceTestStatus")
    ' Looked up by name, because this column was created by name rather than by common type.
    If convergenceField IsNot Nothing Then convergenceField.Visible = simResults.ConvergenceTestingEnabled

    'Reset value of status field...
    Dim statusField As RiskFieldInfo = activeFields(RiskFieldCommonType.Status)
    If statusField IsNot Nothing Then
      If (p_ResetStatusField) Then
        ' The cast holds because the constructor inserts a RiskFieldInfoStatus as each layout's
        ' status field.
        DirectCast(CObj(statusField), RiskFieldInfoStatus).Reset()
      End If
    End If

    ' check for enabled pack features
    config.SupportsScatterPlots = Globals.g_Context.PackFeatureIsLicensed(PackFeature.ScatterPlots)
    config.SupportsSpiderGraphs = Globals.g_Context.PackFeatureIsLicensed(PackFeature.SpiderGraphs)
    config.SupportsRegressionMappedValues = Globals.g_Context.PackFeatureIsLicensed(PackFeature.RegressionMappedValues)
    config.SupportsContributionToVariance = Globals.g_Context.PackFeatureIsLicensed(PackFeature.ContributionToVariance)

    config.SupportsSummaryBoxPlots = Globals.g_Context.PackFeatureIsLicensed(PackFeature.SummaryBoxPlots)
    config.SupportsSummaryLetterValueGraphs = Globals.g_Context.PackFeatureIsLicensed(PackFeature.SummaryLetterValueGraphs)
    config.SupportsScenarioGraphs = Globals.g_Context.PackFeatureIsLicensed(PackFeature.ScenarioGraph)

    ' Only the local reference is cleared. The configuration object stays with the view.
    config = Nothing

    'Update form state...
    m_View.UpdateWindowState()

    ' A repaint is forced only for live updates during a simulation.
    If (p_IsLiveUpdateRequest) Then MyBase.Form.Refresh()
  End Sub

  ''' <inheritdoc/>
  Public Overrides Function SimulationUpdate(ByVal p_State As SimulationStateChange) As Boolean

    ' Static locals keep their values between calls on this controller instance. They carry the
    ' viewed simulation and the selection from OldResultsDying to SimulationStarted and
    ' SimulatedCompleted.
    Static s_DynamicModels As New List(Of DynamicModelReference)
    Static s_ActiveSimIndex As Int32 = 0

    Select Case p_State

      Case SimulationStateChange.OldResultsDying
        ' Save the active sim we've been viewing, so we can reset to that sim result after sim
        s_ActiveSimIndex = m_View.WindowConfiguration.MultipleSimsSelectedIndex
        s_DynamicModels.Clear()
        For Each simResultRef As SimulatedResultReference In m_View.SelectedResults
          ' Each selected result becomes a model reference that does not depend on the old
          ' results. Selections that cannot be converted are dropped.
          Dim modelRef As DynamicModelReference = DynamicModelReference.CreateFromSimResultReference(simResultRef, _
                                                                                           Globals.g_Context.SimulationResults)
          If modelRef IsNot Nothing Then s_DynamicModels.Add(modelRef)
        Next
        ' Returns True only when some selection was kept for restoring.
        Return (s_DynamicModels.Count <> 0)

      Case SimulationStateChange.SimulationStarted
        ' If nothing was saved, there is nothing to restore and False is returned.
        If s_DynamicModels.Count > 0 Then
          ' Has any static content been created? If so, we need to convert references to dynamic content to static content
          ' because we're about to delete the simulation results containing the dynamic content selected in the following...
          Dim simResultRefs As New List(Of SimulatedResultReference)
          For Each modelRef As DynamicModelReference In s_DynamicModels
            ' Turns each saved model reference back into a result reference against the current
            ' results. References that cannot be resolved are skipped.
            Dim safeResultRef As SimulatedResultReference? = modelRef.CreateSimResultReference(Globals.g_Context.SimulationResults)
            If safeResultRef.HasValue Then simResultRefs.Add(safeResultRef.Value)
          Next
          If simResultRefs.Count > 0 Then
            m_View.SelectedResults = simResultRefs
            Return True
          End If
        End If
        ' False means the selection was not restored.
        Return False

      Case SimulationStateChange.LiveUpdateRequest
        ' Despite its name, this holds a simulation index. For example, 2 completed simulations
        ' give index 1, the latest one.
        Dim iteration As Int32 = Globals.g_Context.SimulationResults.NumCompletedSimulations - 1
        m_View.WindowConfiguration.MultipleSimsSelectedIndex = iteration
        ' Category visibility is left alone during live updates.
        UpdateWindowInternal(p_IsLiveUpdateRequest:=True, p_PreventCategoryCount:=True)
        Return True

      Case SimulationStateChange.SimulatedCompleted
        Dim numCompleted As Int32 = Globals.g_Context.SimulationResults.NumCompletedSimulations
        ' Restores the saved index when it is still in range, otherwise -1. For example, a saved
        ' index 4 with only 3 completed simulations gives -1.
        m_View.WindowConfiguration.MultipleSimsSelectedIndex = If(s_ActiveSimIndex < numCompleted, s_ActiveSimIndex, -1)
        UpdateWindowInternal()
        Return True

      Case Else
        ' Other state changes are ignored and report False.
        Return False

    End Select


  End Function

#End Region

#Region " Private Methods "

  ''' <summary>Return common fields.</summary>
  Private Function GetCommonFields(ByVal p_Name As String, _
                                   ByVal p_Caption As String) As RiskFieldInfoCollection
    ' Builds the leading columns shared by the input and statistic layouts: workbook, worksheet,
    ' category, name, hidden description, simulation, cell and function. Callers insert status
    ' before them and append their own columns.
    Dim fields As New RiskFieldInfoCollection(p_Name, p_Caption)
    fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Workbook))
    fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Worksheet))
    fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Category))
    fields.Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Name))
    With fields
      .Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Description) With {.Visible = False})
      .Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Simulation))
      .Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Cell))
      .Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Function))
    End With
    Return fields
  End Function

  ''' <summary>Returns number of items of specified type.</summary>
  Private Function GetNumItems(ByVal p_DisplayMode As ResultsSummaryWindowDisplayMode, _
                               ByVal p_SimResults As SimulationResults) As Integer
    ' Gives the item count per display mode, which callers multiply by the simulation count to get
    ' rows. Statistic functions add both kinds of stat functions. Any other mode throws
    ' ArgumentOutOfRangeException.
    Select Case p_DisplayMode
      Case ResultsSummaryWindowDisplayMode.Inputs
        Return p_SimResults.NumInputsWithSavedSamples
      Case ResultsSummaryWindowDisplayMode.Outputs
        Return p_SimResults.NumOutputs
      Case ResultsSummaryWindowDisplayMode.StatisticFunctions
        Return p_SimResults.NumSimResultStatFunctions + p_SimResults.NumSixSigmaStatFunctions
      Case Else
        Throw New ArgumentOutOfRangeException("DisplayMode")
    End Select
  End Function

  ''' <summary>Returns known fields for specified fields.</summary>
  Private Function GetStoredFields(ByVal p_StoredFields As RiskFieldInfoCollection) As RiskFieldInfoCollection
    ' Copies the layout's name and caption into a new collection and keeps every field except
    ' three kinds: workbook columns without multi-workbook results, worksheet columns without
    ' multi-worksheet results, and "SixSigma"-named columns without six sigma results.
    Dim tableFields As New RiskFieldInfoCollection(p_StoredFields.Name, p_StoredFields.Caption)
    For Each field As RiskFieldInfo In p_StoredFields
      Select Case field.CommonType
        Case RiskFieldCommonType.Workbook
          If Not Globals.g_Context.SimulationResults.IsMultiWorkbookEnabled Then Continue For
        Case RiskFieldCommonType.Worksheet
          If Not Globals.g_Context.SimulationResults.IsMultiWorksheetEnabled Then Continue For
        Case Else
          If field.Name.StartsWith("SixSigma") AndAlso Not Globals.g_Context.SimulationResults.HasSixSigmaResults Then Continue For
      End Select
      tableFields.Add(field)
    Next
    Return tableFields
  End Function

  ''' <summary>Called when active simulation changes.</summary>
  Private Sub ActiveSimulationChanged(p_SimIndex As Int32) Handles m_View.ActiveSimulationChanged
    ' The guard skips a full update when the view reports the index that is already selected.
    ' Category visibility is kept and the status column is reset.
    If m_View.WindowConfiguration.MultipleSimsSelectedIndex <> p_SimIndex Then
      m_View.WindowConfiguration.MultipleSimsSelectedIndex = p_SimIndex
      UpdateWindowInternal(p_PreventCategoryCount:=True, p_ResetStatusField:=True)
    End If
  End Sub

  ''' <summary>Called when DisplayMode changes.</summary>
  Private Sub DisplayModeChanged(p_DisplayMode As ResultsSummaryWindowDisplayMode) Handles m_View.DisplayModeChanged
    ' The guard keeps repeat notifications from rebuilding the table. GenerateReportRequested also
    ' calls this directly to switch between tables.
    If m_View.WindowConfiguration.DisplayMode <> p_DisplayMode Then
      m_View.WindowConfiguration.DisplayMode = p_DisplayMode
      UpdateWindowInternal(p_ResetStatusField:=True)
    End If
  End Sub

  ''' <summary>Called when DefaultInputCategoryType changes.</summary>
  Private Sub DefaultInputCategoryTypeChanged(p_HeadingType As HeadingType) Handles m_View.DefaultInputCategoryTypeChanged
    ' Changing the heading type recomputes the table without recounting category visibility.
    If m_View.WindowConfiguration.DefaultInputCategoryType <> p_HeadingType Then
      m_View.WindowConfiguration.DefaultInputCategoryType = p_HeadingType
      UpdateWindowInternal(p_PreventCategoryCount:=True)
    End If
  End Sub

  ''' <summary>Called when DefaultOutputRangeType changes.</summary>
  Private Sub DefaultOutputRangeTypeChanged(p_HeadingType As HeadingType) Handles m_View.DefaultOutputRangeTypeChanged
    If m_View.WindowConfiguration.DefaultOutputRangeType <> p_HeadingType Then
      m_View.WindowConfiguration.DefaultOutputRangeType = p_HeadingType
      UpdateWindowInternal(p_PreventCategoryCount:=True)
    End If
  End Sub

  ''' <summary>Called when a live filter dialog was requested.</summary>
  Private Sub DisplayFilterDialog() Handles m_View.DisplayFilterDialog
    ' The filter dialog opens for the first selected result, owned by this form.
    SingleFilterDialogController.Display(Globals.g_Context.SimulationResults.SimulatedResult(m_View.SelectedResults.FirstOrDefault()), MyBase.Form)
  End Sub

  ''' <summary>Called when a table settings dialog was requested.</summary>
  Private Sub DisplayTableSettingsDialog() Handles m_View.DisplayTableSettingsDialog
    ' Builds fresh settings over the active table's fields under this form's name and opens the
    ' dialog with this window's help topic.
    Dim settings As TableSettings = New TableSettings(Globals.g_Context, m_View.WindowConfiguration.ActiveFields, MyBase.Form.Name, True) With {.Help = HelpContext.ResultsSummaryWindowTableSettingsDialog}
    TableSettingsDialogController.Display(settings, MyBase.Form)
  End Sub

  ''' <summary>Called focused simulation result changes.</summary>
  Public Sub FocusResultChanged(p_SimResultRef As SimulatedResultReference) Handles m_View.FocusResultChanged

    ' Focus changes are ignored while a simulation is running.
    If Not Globals.g_ExcelInterface.UIMode = InterfaceMode.Simulating Then

      Dim excelCell As Microsoft.Office.Interop.Excel.Range
      ' The focused row is made the selection while its cell is resolved. It is cleared at the end
      ' of this method, but the early Returns below leave it in place.
      m_View.SelectedResults = {p_SimResultRef}

      Select Case p_SimResultRef.Type

        Case SimulatedResultReferenceType.SimulatedInput, SimulatedResultReferenceType.SimulatedOutput
          Dim simResult As SimulatedResult = Globals.g_Context.SimulationResults.SimulatedResult(p_SimResultRef)
          ' A result missing from the current results ends the handler without touching Excel.
          If simResult Is Nothing Then Return
          excelCell = simResult.ExcelCell

        Case SimulatedResultReferenceType.SimResultFunction
          Dim statFunction As SimulatedStatFunction = Globals.g_Context.SimulationResults.SimResultStatFunction(p_SimResultRef.ItemIndex, p_SimResultRef.SimIndex)
          If statFunction Is Nothing Then Return
          excelCell = statFunction.ExcelCell

        Case SimulatedResultReferenceType.SixSigmaFunction
          Dim statFunction As SimulatedStatFunction = Globals.g_Context.SimulationResults.SixSigmaStatFunction(p_SimResultRef.ItemIndex, p_SimResultRef.SimIndex)
          If statFunction Is Nothing Then Return
          excelCell = statFunction.ExcelCell

        Case Else
          Return

      End Select

      ' Excel's selection moves only outside Utility mode, when a cell was found, and while no
      ' report is being generated.
      If (Not Globals.g_ExcelInterface.UIMode = InterfaceMode.Utility AndAlso _
          Not excelCell Is Nothing) And _
         (Not m_ReportInProgress) Then
        XLRange.SetAsSelection(excelCell, False)
      End If

      m_View.SelectedResults = Nothing

    End If

  End Sub

  ''' <summary>When user choose Scatter Plot at summary window grid.</summary>
  Public Sub DisplayScatterPlotGraph() Handles m_View.DisplayScatterPlot
    ' Every graph command below acts on the view's current selection.
    ResultCommands.DisplayScatterGraphWindow(m_View.SelectedResults.ToArray())
  End Sub

  ''' <summary>When user choose Scenario Analysis on summary window grid.</summary>
  Public Sub DisplayScenarioGraph(p_ScenarioIndex As Int32) Handles m_View.DisplayScenarioGraph
    ResultCommands.DisplayScenarioGraph(p_ScenarioIndex, m_View.SelectedResults, Nothing)
  End Sub

  ''' <summary>When user choose Summary Graph on summary window grid.</summary>
  Public Sub DisplaySummaryGraph(p_DisplayMode As SummaryGraphWindowDisplayMode) Handles m_View.DisplaySummaryGraph
    ResultCommands.DisplaySummaryGraphWindow(p_DisplayMode, m_View.SelectedResults.ToArray())
  End Sub

  ''' <summary>When user choose distribution type Graph on summary window grid.</summary>
  Public Sub DisplayDistributionGraph(p_DistributionDisplayFormat As DistDisplayFormat, p_DistributionSecondaryOverlay As DistSecondaryAxisOverlay, p_IsOverlay As Boolean) Handles m_View.DisplayDistributionGraph
    ResultCommands.DisplayDistributionGraph(p_DistributionDisplayFormat, p_DistributionSecondaryOverlay, m_View.SelectedResults, p_IsOverlay)
  End Sub

  ''' <summary>When user choose Sensitivities on summary window grid.</summary>
  Public Sub DisplaySensitivityGraph(p_SensitivityGraphType As SensitivityGraphType, p_IsOverlay As Boolean) Handles m_View.DisplaySensitivityGraph
    ResultCommands.DisplaySensitivityGraph(p_SensitivityGraphType, m_View.SelectedResults, Nothing, p_IsOverlay)
  End Sub

  ''' <summary>If user want to generate report.</summary>
  Public Sub GenerateReportRequested(ByVal p_ReportType As ReportDestinationType) Handles m_View.GenerateReportRequested

    Try

      Dim exportActiveTable As Boolean = False
      ' Builds a report whose output type and name come from the request and this window's title.
      Dim summaryReport As New Report(New DXReportObject())
      With summaryReport
        .DevExReport.ReportOutput = p_ReportType
        .DevExReport.ReportName = MyBase.Form.Text
        ' Excel output asks for colour scheme and target workbook. Cancelling returns at once, and
        ' the Finally still clears the report flag.
        If .DevExReport.ReportOutput = ReportDestinationType.Excel Then
          If Not ExcelReportDestinationQueryDialog.QueryUser( _
                  Globals.g_Context, MyBase.Form, .DevExReport.ColorScheme, .DevExReport.ReportWhichExcelWorkbook, exportActiveTable, 3) Then Return
          ' Browsing is stopped before results are written to Excel.
          Globals.g_ExcelInterface.StopBrowsingResults()
        Else
          ' For other destinations, a Yes/No question decides between the active table and all
          ' tables.
          exportActiveTable = Globals.g_Context.DisplayFormYesNoQuery(MyBase.Form, _
                                                                      Localizer.Message("ExportActiveTableConfirmation"))
        End If
        ' Only the plain colour scheme exports cell values instead of formatting.
        .DevExReport.ExportAsValue = (.DevExReport.ColorScheme = ReportColorScheme.Plain)
      End With

      'If user wants to export the entire tree to reports, we must change the display mode and its associated table column headers at run-time
      'already been selected.  Otherwise, if we're exporting the entire tree to our reports then force the reset of the table so that the 
      'table column headers are populated in the report.

      Me.m_ReportInProgress = True

      ' To report every table, each other display mode is activated in turn so the view rebuilds
      ' that table, and then the original mode is restored. For example, from Outputs the view
      ' visits Inputs, then StatisticFunctions, then Outputs again.
      If Not exportActiveTable Then

        'Loop through each ResultSummaryWindowDisplayMode enum...
        Dim activeDisplayMode As ResultsSummaryWindowDisplayMode = m_View.WindowConfiguration.DisplayMode
        For Each mode As ResultsSummaryWindowDisplayMode In [Enum].GetValues(GetType(ResultsSummaryWindowDisplayMode))
          'Set the setting of the DisplayMode for each selection.  It will then be properly added to the report as the table is populated.
          If mode <> activeDisplayMode Then DisplayModeChanged(mode)
        Next

        'Set the RunTime DisplayMode back to whatever it was originally.
        DisplayModeChanged(activeDisplayMode)

      End If

      ' The view builds the report from its tables, either the active one or all of them.
      m_View.GenerateReport(summaryReport, exportActiveTable)

    Catch ex As Exception
      Throw ex
    Finally
      ' Cleared on success, on failure and on cancel, so later focus changes move Excel's
      ' selection again.
      Me.m_ReportInProgress = False
    End Try


  End Sub

  ''' <summary>If user clicked on remove data from thumbnail shortcut in grid.</summary>
  Public Sub ResetThumbnailGraphs() Handles m_View.ResetThumbnailGraphs

    ' Clears stored thumbnail and browse settings for every item and simulation of the active
    ' table. The statistic functions table returns without doing anything.
    Dim numSimulations As Int32 = Globals.g_Context.SimulationResults.NumSimulations

    Dim isOutput As Boolean
    Dim numItemTotals As Int32
    Select Case m_View.WindowConfiguration.DisplayMode
      Case ResultsSummaryWindowDisplayMode.Inputs
        isOutput = False
        numItemTotals = Globals.g_Context.SimulationResults.NumInputsWithSavedSamples
      Case ResultsSummaryWindowDisplayMode.Outputs
        isOutput = True
        numItemTotals = Globals.g_Context.SimulationResults.NumOutputs
      Case Else
        Return
    End Select

    ' Open browse windows showing the same kind of result, input or output, are reset to their
    ' distribution view first.
    For Each controller As BrowseResultsWindowController In Globals.g_ExcelInterface.WindowControllers.FindAllWindowsOfType(Of BrowseResultsWindowController)
      If controller.PrimarySimResult.IsOutput = isOutput Then
        controller.ResetDistributionView()
      End If
    Next

    'Loop through every sim result and delete picture settings...
    For itemIndex As Int32 = 0 To numItemTotals - 1
      For simIndex As Int32 = 0 To numSimulations - 1
        ' Visits every item × simulation pair. Missing results and browse records that are absent
        ' or already in their default state are skipped.
        Dim simResult As SimulatedResult = Globals.g_Context.SimulationResults.SimulatedResult(isOutput, itemIndex, simIndex)
        If simResult Is Nothing Then Continue For
        Dim browseRecord As BrowseSerializationRecord = simResult.Context.KnownWorkbooks.BrowseRecord(simResult)
        If browseRecord Is Nothing OrElse browseRecord.InDefaultState Then Continue For
        ' Matching browse records are cleared before the result's cached thumbnail, so the record
        ' no longer describes the cache being dropped.
        Globals.g_Context.KnownWorkbooks.ClearMatchingBrowseRecords(simResult, False)
        simResult.ClearBrowseThumbnailCache()
      Next
    Next
    'navigate the selected grid rows after thumbnail delete
    UpdateWindowInternal(p_PreventCategoryCount:=True)

  End Sub

  ''' <summary>Called when the issues view toggle button is changed.</summary>
  Private Sub IssuesViewChanged(p_IssuesViewEnabled As Boolean) Handles m_View.IssuesViewChanged
    ' Only a real change updates the view state and recomputes the table, resetting the status
    ' column.
    If m_View.IssuesViewEnabled <> p_IssuesViewEnabled Then
      m_View.IssuesViewEnabled = p_IssuesViewEnabled
      UpdateWindowInternal(p_PreventCategoryCount:=True, p_ResetStatusField:=True)
    End If
  End Sub

#Region "Drag Drop"

  ''' <summary>Occure when drag and drop functionality begins.</summary>
  Public Sub GraphDragStart() Handles m_View.GraphDragStart

    ' This form accepts drops only for the duration of this drag. The Finally removes the handlers
    ' again and turns AllowDrop off.
    MyBase.Form.AllowDrop = True
    AddHandler MyBase.Form.DragDrop, AddressOf OnFormDragDrop
    AddHandler MyBase.Form.GiveFeedback, AddressOf OnFormGiveFeedback
    AddHandler MyBase.Form.DragEnter, AddressOf OnFormDragEnter


    Try

      ' Only the first selected result is dragged. Nothing happens when it cannot be resolved.
      Dim simResult As SimulatedResult = Globals.g_Context.SimulationResults.SimulatedResult(m_View.SelectedResults.FirstOrDefault())
      If simResult Is Nothing Then Return

      Dim browseController As BrowseResultsWindowController = Nothing
      Dim displayMode As BrowseWindowDisplayMode = BrowseWindowDisplayMode.Distribution

      ' The stored browse record chooses the graph type. Without a record the graph is a density
      ' distribution.
      Dim record As BrowseSerializationRecord = Globals.g_Context.KnownWorkbooks.BrowseRecord(simResult)
      If record IsNot Nothing Then displayMode = record.DisplayMode

      Select Case displayMode

        Case BrowseWindowDisplayMode.Distribution
          browseController = New BrowseResultsWindowController(simResult, DistDisplayFormat.Density, DistSecondaryAxisOverlay.None)

        Case BrowseWindowDisplayMode.Sensitivity
          ' The record cannot be Nothing here, because the display mode changes from Distribution
          ' only when a record exists.
          browseController = New BrowseResultsWindowController(simResult, record.SensitivityGraphType, record.ConditionalSensitivitySettings)

        Case BrowseWindowDisplayMode.Scenarios
          browseController = New BrowseResultsWindowController(simResult, record.SelectedScenario, record.ScenarioAnalysisSettings)

        Case Else
          Return

      End Select

      ' The scatter controller gets this result as x and a reference carrying only the same
      ' simulation index as y.
      Dim xSimResultRef As SimulatedResultReference = New SimulatedResultReference(simResult)
      Dim ySimResultRef As SimulatedResultReference = New SimulatedResultReference With {.SimIndex = xSimResultRef.SimIndex}
      Dim twoDSimResultRef As TwoDSimulatedResultReference = New TwoDSimulatedResultReference(Globals.g_Context, xSimResultRef, ySimResultRef)
      Dim scatterController As ScatterGraphWindowController = New ScatterGraphWindowController(twoDSimResultRef, Nothing)

      ' The data object carries both controllers, so a drop target can take the one it handles.
      Dim data As New DataObject()
      data.SetData("BrowseWindowDrag", browseController)
      data.SetData("ScatterWindowDrag", scatterController)

      ' DoDragDrop does not return until the drag ends, so the cleanup in the Finally runs only
      ' after the drop.
      Dim dragDropResult As DragDropEffects = MyBase.Form.DoDragDrop(data, DragDropEffects.Copy)

      ' If no target accepted the drop, the browse window opens at the cursor with an inflation
      ' factor of 1.0.
      If dragDropResult = DragDropEffects.None Then
        browseController.Display(New FormPosition(Cursor.Position, True, 1.0))
      End If

    Catch ex As Exception
      ' Drag failures are reported against this form as an error message only.
      Globals.g_Context.DisplayFormError(MyBase.Form, ex.Message)
    Finally
      RemoveHandler MyBase.Form.DragDrop, AddressOf OnFormDragDrop
      RemoveHandler MyBase.Form.GiveFeedback, AddressOf OnFormGiveFeedback
      RemoveHandler MyBase.Form.DragEnter, AddressOf OnFormDragEnter
      MyBase.Form.AllowDrop = False
    End Try

  End Sub
  ''' <summary>
  ''' A drop back on this form opens the browse window at the cursor, sized by the user's inflation
  ''' preference.
  ''' </summary>
  Private Sub OnFormDragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)

    Dim data As Object = e.Data.GetData("BrowseWindowDrag")
    If data IsNot Nothing Then
      DirectCast(data, BrowseResultsWindowController).Display(New FormPosition(Cursor.Position, True, InflationFactorFromCurrentUserPreference))
    End If
  End Sub
  Private Sub OnFormDragEnter(sender As Object, e As DragEventArgs)
    ' Every drag entering this form is offered as a copy.
    e.Effect = DragDropEffects.Copy
  End Sub
  Private Sub OnFormGiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs)
    ' Uses its own cursors instead of the default ones, chosen by the window under the pointer.
    e.UseDefaultCursors = False
    If e.Effect = DragDropEffects.Copy Then
      Dim windowUnderCursor As Form = Globals.g_Context.GetWindowUnderPosition(Cursor.Position)
      ' No window under the pointer shows the wait cursor. This form shows no-drop, and browse or
      ' scatter windows show their overlay cursors.
      If windowUnderCursor Is Nothing Then
        Cursor.Current = Cursors.WaitCursor ' not a valid place to drop
      ElseIf windowUnderCursor Is MyBase.Form Then
        Cursor.Current = CustomCursors.GetCustomCursor(CustomCursor.NoDrop)
      ElseIf GetType(IBrowseResultWindow).IsAssignableFrom(windowUnderCursor.GetType()) Then
        Cursor.Current = CustomCursors.GetCustomCursor(CustomCursor.DistributionOverlay)
      ElseIf GetType(IScatterGraphWindow).IsAssignableFrom(windowUnderCursor.GetType()) Then
        Cursor.Current = CustomCursors.GetCustomCursor(CustomCursor.ScatterOverlay)
      End If
    ElseIf e.Effect = DragDropEffects.None Then
      ' A refused drop also shows the no-drop cursor.
      Cursor.Current = CustomCursors.GetCustomCursor(CustomCursor.NoDrop)
    End If
  End Sub
#End Region


#End Region

End Class
