' Sets up the report setup dialog for simulation results and reads the user's choices back out.
' The constructor binds the dialog to a risk context, the active Excel workbook and a simulation
' result. SetDialogState then loads a ReportSetup into the controls for its report type, and
' GetDialogState copies the current control values into a ReportSetup supplied by the caller.
' SetDialogState has to run before any read-back, because it stores the setup, creates the option
' panels and sets the range limit that the read-back methods use. While controls are being filled,
' the shared m_DisableUpdates flag stays raised so that tile-selection events are ignored. The
' selector's allowed range count is recomputed each time the sub type moves between
' inputs-and-outputs and a single kind.
Imports Galvator.Risk.Main
Imports DevExpress.Utils.Menu
Imports Galvator.DT.XLUtil
Imports Microsoft.Office.Interop

Partial Public Class ReportsSetupDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements MainUI.IReportSetupDialog

    ''' <summary>
    ''' Scenario settings exposed through the dialog interface; nothing in these methods reads or
    ''' writes it.
    ''' </summary>
    Public Property ScenarioAnalysisSettings As Main.ScenarioSettings Implements MainUI.IReportSetupDialog.ScenarioAnalysisSettings
    ''' <summary>
    ''' Sensitivity settings exposed through the interface. SetDialogState loads them for the
    ''' Outputs and Sensitivities report types, and the read-back methods store them into the
    ''' matching field of the setup.
    ''' </summary>
    Public Property SensitivitySettings As Main.SensitivitySettings Implements MainUI.IReportSetupDialog.SensitivitySettings

    ''' <summary>
    ''' General options panel, built once on the first SetDialogState call. Every read-back method
    ''' uses it for distribution format, cumulative overlay, graphs and sensitivity method, so it
    ''' must exist before them.
    ''' </summary>
    Private WithEvents m_ReportGeneralOptions As PalReportGeneralOptions
    ''' <summary>
    ''' Time series options panel, built once; its centre line and band statistics are read only for
    ''' the Inputs report type.
    ''' </summary>
    Private WithEvents m_ReportTimeSeriesOptions As PalReportTimeSeriesOptions
    ''' <summary>
    ''' Simulation data options panel, built once; its filters/errors summary and graph flags are
    ''' read only for the SimulationData report type.
    ''' </summary>
    Private WithEvents m_ReportSimulationDataOptions As PalReportSimulationDataOptions

    Private m_IsValidating As Boolean = False

    ''' <summary>
    ''' Only builds the designer controls. The risk context, workbook, simulation result and report
    ''' setup used by every other method stay unset, and only the parameterized constructor supplies
    ''' them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds a working dialog for one simulation result. p_ForMultipleReports changes the OK
    ''' button text and makes GetDialogState also return the selected range string.
    ''' </summary>
    Public Sub New(ByVal p_SimulationResult As SimulationResults, ByVal p_Context As RiskContext, ByVal p_ForMultipleReports As Boolean)
        ' The base dialog gets the context first; the fields below are assigned before
        ' InitializeComponent so that designer code and control setup can see them.
        MyBase.New(p_Context)
        m_RiskContext = p_Context
        m_SimulatedResults = p_SimulationResult
        m_MultipleReportSetup = p_ForMultipleReports

        ' Captures the workbook that is active at construction time. The range selector is tied to
        ' its active sheet, so switching workbooks later does not move the selector.
        m_CurrentWorkbook = m_RiskContext.ExcelApplication.ActiveWorkbook

        InitializeComponent()

        ' Creates a working ReportSetup under a placeholder name. It is kept separate from
        ' m_ReportSetup, which SetDialogState later assigns from the caller.
        m_ReportSetupUpdate = New ReportSetup(m_RiskContext, "TempName")

        'The minimize/restore button is replaced with a DropDown button. 
        InitializeStandardDropDownButton(DXDropDownGearButton, DT.CoreUI.StandardDropDownButton.Settings, Nothing)

        ' The delegate is kept in a field as well as passed to the selector, so the same callback
        ' instance stays referenced for as long as the dialog lives.
        m_ExcelRangeSelectorValidationCallback = AddressOf ExcelRangeSelectorValidationCallback
        ExcelTextRangeSelector.InitializeControl(m_RiskContext, m_ExcelRangeSelectorValidationCallback, m_CurrentWorkbook.ActiveSheet)

        ' The selection group caption is localized with the active workbook's name as its
        ' argument; the other groups take no arguments.
        Localizer.SetControlText(DXGroupSelection, Nothing, m_RiskContext.ExcelApplication.ActiveWorkbook.Name, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXGroupOptionsScenarios, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXButtonDefineScenarios, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXGroupDestination, Nothing, Nothing, Nothing, Nothing, Nothing)

        'The Button: "GenerateReport" is updated when multiple reports steps through the process.
        If Not m_MultipleReportSetup Then
            ' In single-report mode the OK button reads GenerateReport. In multiple-report mode
            ' its text is left for the step-through process to set.
            Localizer.SetAlternateButtonOKText("GenerateReport", Nothing, Nothing, Nothing)
        End If

        ' The flag is raised while InitializeControls fills the controls, so change handlers such
        ' as UpdateTileSelection exit early instead of reacting to half-built state.
        m_DisableUpdates = True
        InitializeControls()

        m_DisableUpdates = False

        ' The saved destination starts out checked.
        m_SavedDestination = CheckState.Checked

        ' A fresh configuration object is created per dialog, and the DialogConfiguration property
        ' returns it.
        _DialogConfiguration = New MainUI.ReportSetupDialogConfiguration

    End Sub

    'Set dialog state and controls when a new simulation result is loaded
    Public Sub SetDialogState(ByVal p_ReportSetup As ReportSetup) Implements MainUI.IReportSetupDialog.SetDialogState
        ' The setup is stored by reference, so later read-backs such as TempGetDialogState write
        ' straight into the caller's object.
        m_ReportSetup = p_ReportSetup

        m_DisableUpdates = True
        ' The per-report-type limit on inputs/outputs is looked up once per load and reused by
        ' UpdateTileSelection when the sub type changes.
        m_ReportMaximumNumberInputsOutputs = Utilities.GetInputsOutputsLimitForReportType(m_RiskContext, m_ReportSetup.ReportType)

        ' Stays None for every report type other than Summary, Detailed and SimulationData, and
        ' for those three when their sub type is not InputsOutputs. In either case the single
        ' limit below applies.
        Dim sensInOut As SelectionInputOutputType = SelectionInputOutputType.None

        'Set the mode to get the correct number allowed for the selector
        If m_ReportSetup.ReportType = ReportType.SummaryStatisticsV8 Or m_ReportSetup.ReportType = ReportType.DetailedStatisticsV8 Or m_ReportSetup.ReportType = ReportType.SimulationData Then
            ' Each of the three report types keeps its sub type in its own property, so each is
            ' checked separately.
            Select Case m_ReportSetup.ReportType
                Case ReportType.SummaryStatisticsV8
                    If m_ReportSetup.SubTypeSummary = ReportSummarySubType.InputsOutputs Then
                        sensInOut = SelectionInputOutputType.InputOutput
                    End If
                Case ReportType.DetailedStatisticsV8
                    If m_ReportSetup.SubTypeDetails = ReportDetailsSubType.InputsOutputs Then
                        sensInOut = SelectionInputOutputType.InputOutput
                    End If
                Case ReportType.SimulationData
                    If m_ReportSetup.SubTypeSimulationData = ReportSimulationDataSubType.InputsOutputs Then
                        sensInOut = SelectionInputOutputType.InputOutput
                    End If
            End Select

        End If

        ' When both inputs and outputs are selectable the range limit doubles. For example, a type
        ' limit of 10 allows 20 ranges for InputsOutputs and 10 otherwise.
        If sensInOut = SelectionInputOutputType.InputOutput Then
            ExcelTextRangeSelector.MaximumAllowedRanges = m_ReportMaximumNumberInputsOutputs * 2
        Else
            ExcelTextRangeSelector.MaximumAllowedRanges = m_ReportMaximumNumberInputsOutputs
        End If

        'Only create the report control once.
        If m_ReportGeneralOptions Is Nothing Then
            ' The panel receives the report type and simulation count from the first setup loaded.
            ' Later calls reuse the existing panel and do not rebuild it for a new type.
            m_ReportGeneralOptions = New PalReportGeneralOptions(m_ReportSetup.ReportType,
                                                                 m_RiskContext,
                                                                 m_ReportSetup.NumberOfSimulations)
            ' Fill docking lets the general options take the remaining space, while the two panels
            ' below dock to the top; each keeps a 10-pixel bottom margin.
            m_ReportGeneralOptions.Dock = DockStyle.Fill
            m_ReportGeneralOptions.Margin = New Padding(0, 0, 0, 10)
        End If

        'Only create the report control once.
        If m_ReportTimeSeriesOptions Is Nothing Then
            m_ReportTimeSeriesOptions = New PalReportTimeSeriesOptions(m_RiskContext)
            m_ReportTimeSeriesOptions.Dock = DockStyle.Top
            m_ReportTimeSeriesOptions.Margin = New Padding(0, 0, 0, 10)
        End If

        'Only create the report control once.
        If m_ReportSimulationDataOptions Is Nothing Then
            m_ReportSimulationDataOptions = New PalReportSimulationDataOptions(m_RiskContext)
            m_ReportSimulationDataOptions.Dock = DockStyle.Top
            m_ReportSimulationDataOptions.Margin = New Padding(0, 0, 0, 10)
        End If

        ' Outputs reports and Sensitivities reports each keep their own sensitivity settings. For
        ' any other type the property keeps whatever was loaded earlier.
        If p_ReportSetup.ReportType = ReportType.OutputsV8 Then
            SensitivitySettings = m_ReportSetup.SensitivitySettingsOutputs
        ElseIf p_ReportSetup.ReportType = ReportType.SensitivitiesV8 Then
            SensitivitySettings = m_ReportSetup.SensitivitySettings
        End If

        ' SimulationData reports can only go to the active or a new Excel workbook, so only those
        ' two destinations are offered.
        If p_ReportSetup.ReportType = ReportType.SimulationData Then
            PalEnumComboApplicationType.ConfigureEnumItems(Function(p_Value) DialogUtilities.ComboPlacementValueToString(m_RiskContext, p_Value),
                 {DialogUtilities.ReportDestination.ReportDestinationExcelActiveWorkbook, DialogUtilities.ReportDestination.ReportDestinationExcelNewWorkbook})
        Else
            ' Every other report type offers PDF, active workbook, new workbook and printer, in
            ' that order.
            PalEnumComboApplicationType.ConfigureEnumItems(Function(p_Value) DialogUtilities.ComboPlacementValueToString(m_RiskContext, p_Value),
                DialogUtilities.ReportDestination.ReportDestinationPDF,
                DialogUtilities.ReportDestination.ReportDestinationExcelActiveWorkbook,
                DialogUtilities.ReportDestination.ReportDestinationExcelNewWorkbook,
                    DialogUtilities.ReportDestination.ReportDestinationPrinter)
        End If

        ' Selects the first entry: PDF for most report types, and the active workbook for
        ' SimulationData.
        PalEnumComboApplicationType.SelectedIndex = 0

        ' Order matters here. The general controls are filled first, then the type-dependent
        ' layout, then the text, and finally the sub type tiles, which need the controls already
        ' in place.
        TempSetupControls(p_ReportSetup)

        'Do all the set up that is dependent on the report type
        SetupControls(p_ReportSetup.ReportType)

        SetTextStrings(p_ReportSetup.ReportType)

        SetReportSubType(p_ReportSetup, p_ReportSetup.ReportType)

        ' Updates are re-enabled before the final UpdateDialog so that the refresh actually takes
        ' effect. m_CurrentReportType records the type that is now on screen.
        m_DisableUpdates = False
        m_CurrentReportType = m_ReportSetup.ReportType
        UpdateDialog(m_ReportSetup.ReportType)

    End Sub

    ''' <summary>
    ''' Fills p_Settings from the controls. The range string is written only in multiple-report
    ''' mode; otherwise the caller's variable is left as it was.
    ''' </summary>
    Public Sub GetDialogState(ByVal p_Settings As ReportSetup,
                              Optional ByRef p_ExcelSelectedRange As String = Nothing) Implements MainUI.IReportSetupDialog.GetDialogState
        GetDialogStateForRISKReturn(p_Settings)

        If m_MultipleReportSetup Then
            p_ExcelSelectedRange = ExcelTextRangeSelector.GetParsedStringOfSelectedRange(False, True)
        End If

    End Sub

    ''' <summary>
    ''' For the given report type, stores the selection mode and turns the shared
    ''' OutputResultsRef/InputResultsRef into that type's own lists. New List(Of T) copies the
    ''' elements, so later edits to the shared lists do not change the per-type ones.
    ''' </summary>
    Private Sub GetReportSubTypesSelectionsCopy(ByRef p_ReportSetup As ReportSetup, ByVal p_ReportType As Main.ReportType)
        Select Case p_ReportType
            Case Main.ReportType.OutputsV8
                p_ReportSetup.SelectedOutputMode = PalRadioGroupSelectionMode
                p_ReportSetup.OutputResultRefsOutputs = New List(Of Main.SimulatedResultReference)(p_ReportSetup.OutputResultsRef)
                ' Outputs and Inputs reports also record the count of their copied list. The other
                ' types copy both lists but store no count.
                p_ReportSetup.NumberOfOutputs = p_ReportSetup.OutputResultRefsOutputs.Count
            Case Main.ReportType.InputsV8
                p_ReportSetup.SelectedInputMode = PalRadioGroupSelectionMode
                p_ReportSetup.InputResultRefsInputs = New List(Of Main.SimulatedResultReference)(p_ReportSetup.InputResultsRef)
                p_ReportSetup.NumberOfInputs = p_ReportSetup.InputResultRefsInputs.Count
            Case Main.ReportType.DetailedStatisticsV8
                p_ReportSetup.SelectedDetailsMode = PalRadioGroupSelectionMode
                p_ReportSetup.OutputResultRefsDetails = New List(Of Main.SimulatedResultReference)(p_ReportSetup.OutputResultsRef)
                p_ReportSetup.InputResultRefsSDetails = New List(Of Main.SimulatedResultReference)(p_ReportSetup.InputResultsRef)
            Case Main.ReportType.SummaryStatisticsV8
                p_ReportSetup.SelectedSummaryMode = PalRadioGroupSelectionMode
                p_ReportSetup.OutputResultRefsSummary = New List(Of Main.SimulatedResultReference)(p_ReportSetup.OutputResultsRef)
                p_ReportSetup.InputResultRefsSummary = New List(Of Main.SimulatedResultReference)(p_ReportSetup.InputResultsRef)
            Case Main.ReportType.SensitivitiesV8
                p_ReportSetup.SelectedSensitivityMode = PalRadioGroupSelectionMode
                p_ReportSetup.OutputResultRefsSensitivity = New List(Of Main.SimulatedResultReference)(p_ReportSetup.OutputResultsRef)
                p_ReportSetup.InputResultRefsSensitivity = New List(Of Main.SimulatedResultReference)(p_ReportSetup.InputResultsRef)
            Case ReportType.ScenariosV8
                p_ReportSetup.SelectedScenariosMode = PalRadioGroupSelectionMode
                p_ReportSetup.OutputResultRefsScenarios = New List(Of Main.SimulatedResultReference)(p_ReportSetup.OutputResultsRef)
                p_ReportSetup.InputResultRefsScenarios = New List(Of Main.SimulatedResultReference)(p_ReportSetup.InputResultsRef)
            Case ReportType.SimulationData
                p_ReportSetup.SelectedSimulationDataMode = PalRadioGroupSelectionMode
                p_ReportSetup.SimulationDataOutputResultsRef = New List(Of Main.SimulatedResultReference)(p_ReportSetup.OutputResultsRef)
                p_ReportSetup.SimulationDataInputResultsRef = New List(Of Main.SimulatedResultReference)(p_ReportSetup.InputResultsRef)
        End Select
    End Sub

    ''' <summary>
    ''' Writes the control values into the stored m_ReportSetup rather than into a parameter. The
    ''' calculation method is set on SensitivitySettings before it is assigned, so the setup gets
    ''' the updated settings.
    ''' </summary>
    Private Sub TempGetDialogState()
        Dim selectionMode As ReportSelectionMode = PalRadioGroupSelectionMode

        ' The combo's selected enum is mapped to the destination application; the workbook choice
        ' is not read here.
        m_ReportSetup.ReportDestination = DialogUtilities.ComboPlacementIndexToApplicationType(PalEnumComboApplicationType.SelectedEnum)
        m_ReportSetup.OpenGeneratedReport = (DXCheckOpenInApplication.CheckState = CheckState.Checked)

        If m_ReportSetup.ReportType = ReportType.OutputsV8 Then
            SensitivitySettings.CalculationMethod = m_ReportGeneralOptions.SensitivitiesSelection
            m_ReportSetup.SensitivitySettingsOutputs = SensitivitySettings
        ElseIf m_ReportSetup.ReportType = ReportType.SensitivitiesV8 Then
            SensitivitySettings.CalculationMethod = m_ReportGeneralOptions.SensitivitiesSelection
            m_ReportSetup.SensitivitySettings = SensitivitySettings
        End If

        ' The distribution format is common to all report types; the Select below reads only the
        ' options that apply to the current type.
        m_ReportSetup.DistributionDisplayFormat = m_ReportGeneralOptions.DistributionFormat

        Select Case m_ReportSetup.ReportType
            Case Main.ReportType.OutputsV8
                m_ReportSetup.CumulativeOverlayFormat = m_ReportGeneralOptions.CumulativeOverlayType
                m_ReportSetup.SelectedOutputMode = selectionMode
            Case Main.ReportType.InputsV8
                m_ReportSetup.CumulativeOverlayInputsFormat = m_ReportGeneralOptions.CumulativeOverlayType
                m_ReportSetup.TimeSeries_CenterlineStatistic = m_ReportTimeSeriesOptions.CenterLine
                m_ReportSetup.TimeSeries_InnerBandStatistic = m_ReportTimeSeriesOptions.InnerBand
                m_ReportSetup.TimeSeries_OuterBandStatistic = m_ReportTimeSeriesOptions.OuterBand
                m_ReportSetup.SelectedInputMode = selectionMode
            Case Main.ReportType.DetailedStatisticsV8
                m_ReportSetup.CumulativeOverlayDetailsFormat = m_ReportGeneralOptions.CumulativeOverlayType
                m_ReportSetup.IncludeGraphsDetails = m_ReportGeneralOptions.IncludeGraphs
                m_ReportSetup.SelectedDetailsMode = selectionMode
            Case ReportType.SummaryStatisticsV8
                m_ReportSetup.CumulativeOverlaySummaryFormat = m_ReportGeneralOptions.CumulativeOverlayType
                m_ReportSetup.IncludeGraphsSummary = m_ReportGeneralOptions.IncludeGraphs
                m_ReportSetup.SelectedSummaryMode = selectionMode
            Case ReportType.ScenariosV8
                m_ReportSetup.SelectedScenariosMode = selectionMode
            Case ReportType.SensitivitiesV8
                m_ReportSetup.SelectedSensitivityMode = selectionMode
            Case ReportType.SimulationData
                m_ReportSetup.SimulationDataIncludeFiltersErrorsSummary = m_ReportSimulationDataOptions.IncludeFiltersErrorsSummary
                m_ReportSetup.SimulationDataIncludeGraphs = m_ReportSimulationDataOptions.IncludeGraphs
                m_ReportSetup.SelectedSimulationDataMode = selectionMode
        End Select

        ' A range is kept only in Selection mode. Any other mode clears it to Nothing, so an
        ' earlier selection is not carried into a report that doesn't use it.
        If selectionMode = ReportSelectionMode.Selection Then
            m_ReportSetup.SelectedExcelRange = ExcelTextRangeSelector.SelectedRanges
        Else
            m_ReportSetup.SelectedExcelRange = Nothing
        End If

        ' Sub types are read after the per-type fields, and the selected simulation numbers are
        ' gathered last.
        GetReportSubTypes(m_ReportSetup, m_ReportSetup.ReportType)

        m_ReportSetup.SelectedSimulations = UpdateSelectedSimulationsList()
    End Sub

    'On tile selection item
    Private Sub UpdateTileSelection(ByVal ItemTag As Object) Implements MainUI.IReportSetupDialog.UpdateTileSelection
        ' Tile changes are ignored while SetDialogState or the constructor is filling controls.
        If m_DisableUpdates Then
            Exit Sub
        End If

        ' The tile tag is parsed as the sub type enum for the current report type. Other report
        ' types, or a tag matching no listed sub type, leave m_SelectionType as it was.
        Select Case m_ReportSetup.ReportType
            Case ReportType.SummaryStatisticsV8
                Select Case Utilities.ParseEnumFromString(Of ReportSummarySubType)(ItemTag.ToString)
                    Case ReportSummarySubType.InputsOutputs
                        m_SelectionType = SelectionInputOutputType.InputOutput
                    Case ReportSummarySubType.Outputs
                        m_SelectionType = SelectionInputOutputType.Output
                    Case ReportSummarySubType.Inputs
                        m_SelectionType = SelectionInputOutputType.Input
                End Select
            Case ReportType.DetailedStatisticsV8
                Select Case Utilities.ParseEnumFromString(Of ReportDetailsSubType)(ItemTag.ToString)
                    Case ReportDetailsSubType.InputsOutputs
                        m_SelectionType = SelectionInputOutputType.InputOutput
                    Case ReportDetailsSubType.Outputs
                        m_SelectionType = SelectionInputOutputType.Output
                    Case ReportDetailsSubType.Inputs
                        m_SelectionType = SelectionInputOutputType.Input
                End Select
            Case ReportType.SimulationData
                Select Case Utilities.ParseEnumFromString(Of ReportSimulationDataSubType)(ItemTag.ToString)
                    Case ReportSimulationDataSubType.InputsOutputs
                        m_SelectionType = SelectionInputOutputType.InputOutput
                    Case ReportSimulationDataSubType.Outputs
                        m_SelectionType = SelectionInputOutputType.Output
                    Case ReportSimulationDataSubType.Inputs
                        m_SelectionType = SelectionInputOutputType.Input
                End Select
        End Select

        ' The sub types are written into m_ReportSetup before the limit is recomputed. The range
        ' limit follows the same doubling rule used in SetDialogState.
        GetReportSubTypes(m_ReportSetup, m_ReportSetup.ReportType)

        If m_SelectionType = SelectionInputOutputType.InputOutput Then
            ExcelTextRangeSelector.MaximumAllowedRanges = m_ReportMaximumNumberInputsOutputs * 2
        Else
            ExcelTextRangeSelector.MaximumAllowedRanges = m_ReportMaximumNumberInputsOutputs
        End If

        ' Called without a report type, unlike the call at the end of SetDialogState.
        UpdateDialog()

    End Sub

    ''' <summary>
    ''' Returns the single configuration instance created in the constructor.
    ''' </summary>
    Public ReadOnly Property DialogConfiguration As MainUI.ReportSetupDialogConfiguration Implements MainUI.IReportSetupDialog.DialogConfiguration
        Get
            Return _DialogConfiguration
        End Get
    End Property

    ''' <summary>
    ''' Copies every control value into p_ReportSetup. The destination application and the target
    ''' workbook are both derived from the same combo enum.
    ''' </summary>
    Private Sub GetDialogStateForRISKReturn(ByRef p_ReportSetup As ReportSetup)
        p_ReportSetup.ReportDestination = DialogUtilities.ComboPlacementIndexToApplicationType(PalEnumComboApplicationType.SelectedEnum)
        p_ReportSetup.ReportWhichExcelWorkbook = DialogUtilities.ComboPlacementIndexToWorkbookType(PalEnumComboApplicationType.SelectedEnum)
        p_ReportSetup.OpenGeneratedReport = DXCheckOpenInApplication.Checked

        Dim selectionMode As ReportSelectionMode = PalRadioGroupSelectionMode

        ' The sensitivity settings are assigned first, so the CalculationMethod assignments below
        ' reach them through p_ReportSetup.
        If p_ReportSetup.ReportType = ReportType.OutputsV8 Then
            p_ReportSetup.SensitivitySettingsOutputs = SensitivitySettings
        ElseIf p_ReportSetup.ReportType = ReportType.SensitivitiesV8 Then
            p_ReportSetup.SensitivitySettings = SensitivitySettings
        End If

        ' As in TempGetDialogState, a range is kept only in Selection mode and is cleared
        ' otherwise.
        If selectionMode = ReportSelectionMode.Selection Then
            p_ReportSetup.SelectedExcelRange = ExcelTextRangeSelector.SelectedRanges
        Else
            p_ReportSetup.SelectedExcelRange = Nothing
        End If

        'General Options Tab
        p_ReportSetup.DistributionDisplayFormat = m_ReportGeneralOptions.DistributionFormat
        ' Each report type writes its own selection mode and format fields. The Scenarios type has
        ' no general options to read beyond its mode.
        Select Case p_ReportSetup.ReportType
            Case Main.ReportType.OutputsV8
                p_ReportSetup.SelectedOutputMode = selectionMode
                p_ReportSetup.CumulativeOverlayFormat = m_ReportGeneralOptions.CumulativeOverlayType
                p_ReportSetup.SensitivitySettingsOutputs.CalculationMethod = m_ReportGeneralOptions.SensitivitiesSelection
            Case Main.ReportType.InputsV8
                p_ReportSetup.SelectedInputMode = selectionMode
                p_ReportSetup.CumulativeOverlayInputsFormat = m_ReportGeneralOptions.CumulativeOverlayType
                p_ReportSetup.TimeSeries_CenterlineStatistic = m_ReportTimeSeriesOptions.CenterLine
                p_ReportSetup.TimeSeries_InnerBandStatistic = m_ReportTimeSeriesOptions.InnerBand
                p_ReportSetup.TimeSeries_OuterBandStatistic = m_ReportTimeSeriesOptions.OuterBand
            Case Main.ReportType.DetailedStatisticsV8
                p_ReportSetup.SelectedDetailsMode = selectionMode
                p_ReportSetup.CumulativeOverlayDetailsFormat = m_ReportGeneralOptions.CumulativeOverlayType
                p_ReportSetup.IncludeGraphsDetails = m_ReportGeneralOptions.IncludeGraphs
            Case Main.ReportType.SummaryStatisticsV8
                p_ReportSetup.SelectedSummaryMode = selectionMode
                p_ReportSetup.CumulativeOverlaySummaryFormat = m_ReportGeneralOptions.CumulativeOverlayType
                p_ReportSetup.IncludeGraphsSummary = m_ReportGeneralOptions.IncludeGraphs
            Case Main.ReportType.SensitivitiesV8
                p_ReportSetup.SelectedSensitivityMode = selectionMode
                p_ReportSetup.SensitivitySettings.CalculationMethod = m_ReportGeneralOptions.SensitivitiesSelection
            Case Main.ReportType.ScenariosV8
                p_ReportSetup.SelectedScenariosMode = selectionMode
            Case ReportType.SimulationData
                p_ReportSetup.SimulationDataIncludeFiltersErrorsSummary = m_ReportSimulationDataOptions.IncludeFiltersErrorsSummary
                p_ReportSetup.SimulationDataIncludeGraphs = m_ReportSimulationDataOptions.IncludeGraphs
                p_ReportSetup.SelectedSimulationDataMode = selectionMode
        End Select

        ' Sub types are read after the per-type options, and the simulation list after that.
        GetReportSubTypes(p_ReportSetup, p_ReportSetup.ReportType)

        p_ReportSetup.SelectedSimulations = UpdateSelectedSimulationsList()
        ' The file name is not edited in the dialog. It is carried over from the setup given to
        ' SetDialogState, so that call must come first.
        p_ReportSetup.ReportFileName = m_ReportSetup.ReportFileName

    End Sub

    ''' <summary>
    ''' Converts the simulation selector's edit value into integers. Each item must be a boxed
    ''' Integer, or DirectCast throws InvalidCastException; an empty selection gives an empty list.
    ''' </summary>
    Private Function UpdateSelectedSimulationsList() As List(Of Integer)
        Dim selectedSimulationsList As List(Of Object) = PalComboEditSimulationSelector.EditValue
        Dim selectedSimulationsIntList As New List(Of Integer)

        For Each selectedSimulation In selectedSimulationsList
            selectedSimulationsIntList.Add(DirectCast(selectedSimulation, Integer))
        Next

        Return selectedSimulationsIntList
    End Function

End Class
