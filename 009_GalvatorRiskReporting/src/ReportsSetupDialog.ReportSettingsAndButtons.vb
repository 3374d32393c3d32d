' Copies the report setup dialog's control state into a ReportSetup object and handles the
' dialog's OK and Help buttons. On OK, ButtonOKClicked validates the form, then calls
' GetReportSettings, which fills the setup from the destination combo, the selection-mode radio
' group, the option holders (m_ReportGeneralOptions and m_ReportSimulationDataOptions) and the
' selected gallery tile. Only single-report setups then ask for a destination file name before the
' dialog closes. GetDialogStateForUpdates is a lighter version of the same copy, for callers going
' through IReportSetupDialog. Helpers map the selected tile to a universal layout style and check
' how many simulations are selected.
Imports DevExpress
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraReports.UI
Imports DevExpress.Printing

Imports Galvator
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.Core.Utils
Imports Galvator.DT.Reporting
Imports Galvator.DT.Reporting.WinDX
Imports Galvator.DT.XLUtil
Imports Microsoft.Office.Interop

Partial Public Class ReportsSetupDialog
    Inherits GalvatorDialog
    Implements Galvator.Risk.MainUI.IReportSetupDialog

#Region "Private Fields"

#End Region

#Region "Selection Setup Setttings and Utility functions"

    ''' <summary>
    ''' Fills p_Settings in place from the current dialog controls; ButtonOKClicked calls it after
    ''' validation with m_ReportSetup as the target. The order matters: shared fields are written
    ''' first, then fields for the chosen report type, then the sub-type parsed from the gallery
    ''' tile.
    ''' </summary>
    Friend Sub GetReportSettings(ByVal p_Settings As ReportSetup)

        ' In a multiple-report setup, the destination, open-after-generation flag and workbook
        ' type are not touched, so p_Settings keeps whatever values it already had.
        If Not m_MultipleReportSetup Then
            'Report Destination/Location Order is Screen - Excel - Word - PowerPoint
            p_Settings.ReportDestination = DialogUtilities.ComboPlacementIndexToApplicationType(PalEnumComboApplicationType.SelectedEnum)
            p_Settings.OpenGeneratedReport = DXCheckOpenInApplication.CheckState = CheckState.Checked
            p_Settings.ReportWhichExcelWorkbook = DialogUtilities.ComboPlacementIndexToWorkbookType(PalEnumComboApplicationType.SelectedEnum)

        End If

        ' The radio group's mode decides whether an Excel range is stored. In All mode,
        ' SelectedExcelRange is not assigned, so any earlier value stays. Modes not listed here
        ' clear the range to Nothing.
        Select Case PalRadioGroupSelectionMode
            Case ReportSelectionMode.Selection
                p_Settings.SelectedExcelRange = ExcelTextRangeSelector.SelectedRanges
            Case ReportSelectionMode.All
            Case ReportSelectionMode.Selection
            Case ReportSelectionMode.Selection
            Case Else
                p_Settings.SelectedExcelRange = Nothing
        End Select

        ' The distribution display format is copied for every report type, before the
        ' type-specific branch runs.
        p_Settings.DistributionDisplayFormat = m_ReportGeneralOptions.DistributionFormat

        ' The same radio-group mode is saved into a different per-type property
        ' (SelectedOutputMode, SelectedInputMode and so on), so each report type keeps its own
        ' mode inside one ReportSetup.
        Select Case m_SelectedReportType
            Case ReportType.OutputsV8
                p_Settings.SelectedOutputMode = PalRadioGroupSelectionMode
                p_Settings.CumulativeOverlayFormat = m_ReportGeneralOptions.CumulativeOverlayType
                p_Settings.SensitivitySettingsOutputs.CalculationMethod = m_ReportGeneralOptions.SensitivitiesSelection
            Case ReportType.InputsV8
                p_Settings.SelectedInputMode = PalRadioGroupSelectionMode
                p_Settings.CumulativeOverlayInputsFormat = m_ReportGeneralOptions.CumulativeOverlayType

            Case ReportType.DetailedStatisticsV8
                p_Settings.SelectedDetailsMode = PalRadioGroupSelectionMode
                p_Settings.CumulativeOverlayDetailsFormat = m_ReportGeneralOptions.CumulativeOverlayType
                p_Settings.IncludeGraphsDetails = m_ReportGeneralOptions.IncludeGraphs

            Case ReportType.SummaryStatisticsV8
                p_Settings.SelectedSummaryMode = PalRadioGroupSelectionMode
                p_Settings.CumulativeOverlaySummaryFormat = m_ReportGeneralOptions.CumulativeOverlayType
                p_Settings.IncludeGraphsSummary = m_ReportGeneralOptions.IncludeGraphs

            Case ReportType.SensitivitiesV8
                p_Settings.SelectedSensitivityMode = PalRadioGroupSelectionMode
                p_Settings.SensitivitySettings.CalculationMethod = m_ReportGeneralOptions.SensitivitiesSelection
            Case ReportType.ScenariosV8
                p_Settings.SelectedScenariosMode = PalRadioGroupSelectionMode
                ' Scenarios copies the whole ScenarioAnalysisSettings object instead of single
                ' fields from m_ReportGeneralOptions.
                p_Settings.ScenariosAnalysisSetting = ScenarioAnalysisSettings
            Case ReportType.SimulationData
                p_Settings.SelectedSimulationDataMode = PalRadioGroupSelectionMode
                p_Settings.SimulationDataIncludeFiltersErrorsSummary = m_ReportSimulationDataOptions.IncludeFiltersErrorsSummary
                p_Settings.SimulationDataIncludeGraphs = m_ReportSimulationDataOptions.IncludeGraphs
            ' Other report types get no type-specific fields, only the shared ones written above.
            Case Else

        End Select


        ' The sub-type is always read from the gallery tile, including in multiple-report setups,
        ' where the copy step below then runs as well.
        GetReportSubTypes(p_Settings, m_SelectedReportType)


        'This is important to clearly distingish between just copying what is selectef and doing copies on a whole workbook
        If m_MultipleReportSetup Then
            GetReportSubTypesSelectionsCopy(p_Settings, m_SelectedReportType)
        End If
    End Sub


    ''' <summary>
    ''' Turns the selected gallery tile's Tag text into the sub-type enum that matches p_ReportType
    ''' and stores it on the matching SubType property. A tile must be selected whenever
    ''' p_ReportType is one of the listed types, because SelectedItem.Tag is dereferenced. For any
    ''' other report type, nothing is written.
    ''' </summary>
    Private Sub GetReportSubTypes(ByRef p_ReportSetup As ReportSetup, p_ReportType As ReportType)

        Select Case p_ReportType
            Case ReportType.OutputsV8
                ' For example, for OutputsV8 a tile whose Tag parses as
                ' ReportOutputsSubType.Graphs leaves SubTypeOutputs set to Graphs.
                p_ReportSetup.SubTypeOutputs = ParseEnumFromString(Of ReportOutputsSubType)(TileBarReportGallery.SelectedItem.Tag.ToString())
            Case ReportType.InputsV8
                p_ReportSetup.SubTypeInputs = ParseEnumFromString(Of ReportInputsSubType)(TileBarReportGallery.SelectedItem.Tag.ToString())
            Case ReportType.DetailedStatisticsV8
                p_ReportSetup.SubTypeDetails = ParseEnumFromString(Of ReportDetailsSubType)(TileBarReportGallery.SelectedItem.Tag.ToString())
            Case ReportType.SummaryStatisticsV8
                p_ReportSetup.SubTypeSummary = ParseEnumFromString(Of ReportSummarySubType)(TileBarReportGallery.SelectedItem.Tag.ToString())
            Case ReportType.SensitivitiesV8
                p_ReportSetup.SubTypeSensitivities = ParseEnumFromString(Of ReportSensitivitiesSubType)(TileBarReportGallery.SelectedItem.Tag.ToString())
            Case ReportType.ScenariosV8
                p_ReportSetup.SubTypeScenarios = ParseEnumFromString(Of ReportScenariosSubType)(TileBarReportGallery.SelectedItem.Tag.ToString())
            Case ReportType.SimulationData
                p_ReportSetup.SubTypeSimulationData = ParseEnumFromString(Of ReportSimulationDataSubType)(TileBarReportGallery.SelectedItem.Tag.ToString())

        End Select

    End Sub

#End Region

#Region "Selection Setup Setttings and Utility functions"

    ''' <summary>
    ''' Interface entry point that refreshes p_Settings from the dialog without the selection-mode,
    ''' Excel-range, workbook-type and scenario fields that GetReportSettings also writes.
    ''' </summary>
    Public Sub GetDialogStateForUpdates(ByVal p_Settings As ReportSetup) Implements IReportSetupDialog.GetDialogStateForUpdates


        ' As in GetReportSettings, a multiple-report setup keeps its existing destination and open
        ' flag.
        If Not m_MultipleReportSetup Then
            'Report Destination/Location Order is Screen - Excel - Word - PowerPoint
            p_Settings.ReportDestination = DialogUtilities.ComboPlacementIndexToApplicationType(PalEnumComboApplicationType.SelectedEnum)
            p_Settings.OpenGeneratedReport = DXCheckOpenInApplication.CheckState = CheckState.Checked
        End If

        p_Settings.DistributionDisplayFormat = m_ReportGeneralOptions.DistributionFormat

        ' The option branch follows m_ReportSetup.ReportType, but the sub-type call below uses
        ' p_Settings.ReportType. If the two differ, the options and the sub-type come from
        ' different report types.
        Select Case m_ReportSetup.ReportType
            Case ReportType.OutputsV8
                p_Settings.CumulativeOverlayFormat = m_ReportGeneralOptions.CumulativeOverlayType
                p_Settings.SensitivitySettingsOutputs.CalculationMethod = m_ReportGeneralOptions.SensitivitiesSelection
            Case ReportType.InputsV8
                p_Settings.CumulativeOverlayInputsFormat = m_ReportGeneralOptions.CumulativeOverlayType

            Case ReportType.DetailedStatisticsV8
                p_Settings.CumulativeOverlayDetailsFormat = m_ReportGeneralOptions.CumulativeOverlayType
                p_Settings.IncludeGraphsDetails = m_ReportGeneralOptions.IncludeGraphs

            Case ReportType.SummaryStatisticsV8
                p_Settings.CumulativeOverlaySummaryFormat = m_ReportGeneralOptions.CumulativeOverlayType
                p_Settings.IncludeGraphsSummary = m_ReportGeneralOptions.IncludeGraphs

            Case ReportType.SensitivitiesV8
                p_Settings.SensitivitySettings.CalculationMethod = m_ReportGeneralOptions.SensitivitiesSelection
            Case ReportType.SimulationData
                p_Settings.SimulationDataIncludeFiltersErrorsSummary = m_ReportSimulationDataOptions.IncludeFiltersErrorsSummary
                p_Settings.SimulationDataIncludeGraphs = m_ReportSimulationDataOptions.IncludeGraphs
        End Select


        ' Needs a selected gallery tile for the listed report types, because the tile's Tag is
        ' parsed.
        GetReportSubTypes(p_Settings, p_Settings.ReportType)

    End Sub


#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Opens help at the single-report dialog topic through the risk context.
    ''' </summary>
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        m_RiskContext.DisplayHelp(HelpContext.SingleReportDialog)
    End Sub

    ''' <summary>
    ''' OK handling goes through ButtonOKClicked so that validation and file-name prompting run
    ''' before DialogResult is set.
    ''' </summary>
    Protected Overrides Sub OnOKClick(sender As Object, ByVal e As EventArgs)
        ButtonOKClicked(sender, e)
    End Sub

    Protected Overrides Sub OnCancelClick(sender As Object, ByVal e As EventArgs)

    End Sub


    ''' <summary>
    ''' Closes the dialog with OK only after ValidateForm passes and, when needed, a destination
    ''' file name is chosen. If validation fails, DialogResult is not set here.
    ''' </summary>
    Private Sub ButtonOKClicked(ByVal sender As Object, ByVal e As EventArgs)
        If ValidateForm() Then
            ' Settings must be copied before the destination checks below, because those checks
            ' read ReportDestination and ReportWhichExcelWorkbook from m_ReportSetup.
            GetReportSettings(m_ReportSetup)

            ' File-name prompting is skipped for multiple-report setups and for print preview.
            If Not m_MultipleReportSetup Then
                If m_ReportSetup.ReportDestination <> ReportDestinationType.PrintPreview Then
                    ' Equivalent to: the destination is not Excel, or it is Excel writing into the
                    ' active workbook. Excel destinations with any other workbook type skip the
                    ' prompt. Plain Or evaluates both sides.
                    If (m_ReportSetup.ReportDestination = ReportDestinationType.Excel And m_ReportSetup.ReportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook) Or
                            (m_ReportSetup.ReportDestination <> ReportDestinationType.Excel) Then
                        'Determine if the file already exists in which case, ask the user to correct the name or overwrite the file

                        Dim l_NewReportFileName As String = DialogUtilities.DefineReportDestination(m_ReportSetup.ReportDestination, m_ReportSetup.Context, m_ReportSetup.SourceWorkbook.Name)
                        ' In Visual Basic, comparing a String with Nothing treats Nothing as an
                        ' empty string. So both a Nothing result and an empty name take the Else
                        ' branch.
                        If l_NewReportFileName <> Nothing Then
                            m_ReportSetup.AutomaticReportName = l_NewReportFileName
                            m_ReportSetup.ReportFileName = l_NewReportFileName
                        Else
                            ' Setting None keeps the dialog open so the user can retry after
                            ' cancelling the name choice. Exiting here skips the OK result below.
                            Me.DialogResult = DialogResult.None
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' Setting DialogResult on a modal form closes it and returns OK to the caller.
            DialogResult = DialogResult.OK

        End If

    End Sub


#End Region

#Region "Utilities"


    ''' <summary>
    ''' Maps a report type and the sub-type parsed from the selected tile's Tag to a
    ''' ReportUniversalLayoutStyle. Each report type's inner Select has a fallback style for
    ''' unlisted sub-types. For example, an InputsV8 tile that parses as TimeSeries gives
    ''' InputsTimeSeries, while an unlisted inputs sub-type gives InputsOverlaidSimulations.
    ''' </summary>
    Private Function GetReportLayoutStyleUniversal(p_ReportType As ReportType) As ReportUniversalLayoutStyle

        ' Stays at the enum's zero value unless a branch assigns it. That is what report types
        ' reaching the outer Case Else (such as SimulationData) get back.
        Dim l_ReportLayoutStyleUniversal As ReportUniversalLayoutStyle

        Select Case p_ReportType
            ' Reading the enum constant through the p_ReportType instance gives the same value as
            ' ReportType.OutputsV8.
            Case p_ReportType.OutputsV8
                Select Case ParseEnumFromString(Of ReportOutputsSubType)(TileBarReportGallery.SelectedItem.Tag.ToString)
                    Case ReportOutputsSubType.Graphs
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.OutputsLargeGraphs
                    Case ReportOutputsSubType.OverlayOutputs
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.OutputsOverlaidOutputs
                    Case ReportOutputsSubType.SummaryTables
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.OutputsLargeTables
                    Case ReportOutputsSubType.OverlaySimulations
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.OutputsOverlaidSimulations
                    Case ReportOutputsSubType.Sensitivity
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.OutputsTornadoGraphAndTable
                    Case ReportOutputsSubType.LegacyQR
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.OutputsLegacyQuickReportV7


                    Case Else
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.OutputsLargeTables
                End Select
            Case p_ReportType.InputsV8
                Select Case ParseEnumFromString(Of ReportInputsSubType)(TileBarReportGallery.SelectedItem.Tag.ToString)
                    Case ReportInputsSubType.Graphs
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.InputsLargeGraphs
                    Case ReportInputsSubType.OverlaySimulations
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.InputsOverlaidSimulations

                    Case ReportInputsSubType.OverlayResults
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.InputsOverlaidInputs
                    Case ReportInputsSubType.GraphAndTable
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.InputsDistributionGraphAndTable
                    Case ReportInputsSubType.TimeSeries
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.InputsTimeSeries
                    Case Else
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.InputsOverlaidSimulations
                End Select
            Case p_ReportType.DetailedStatisticsV8
                Select Case ParseEnumFromString(Of ReportDetailsSubType)(TileBarReportGallery.SelectedItem.Tag.ToString)
                    Case ReportDetailsSubType.InputsOutputs
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.DetailsInputsOutputs
                    Case ReportDetailsSubType.Outputs
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.DetailsOutputs
                    Case ReportDetailsSubType.Inputs
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.DetailsInputs
                    Case ReportDetailsSubType.InputsOutputsTable
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.DetailsInputsOutputsTable
                    Case Else
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.DetailsInputsOutputs
                End Select
            Case p_ReportType.SummaryStatisticsV8
                Select Case ParseEnumFromString(Of ReportSummarySubType)(TileBarReportGallery.SelectedItem.Tag.ToString)
                    Case ReportSummarySubType.InputsOutputs
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.SummaryInputsOutputs
                    Case ReportSummarySubType.Outputs
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.SummaryOutputs
                    Case ReportSummarySubType.Inputs
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.SummaryInputs
                    Case ReportSummarySubType.InputsOutputsTable
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.SummaryInputsOutputsTable
                    Case Else
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.SummaryInputsOutputs
                End Select
            Case p_ReportType.SensitivitiesV8
                Select Case ParseEnumFromString(Of ReportSensitivitiesSubType)(TileBarReportGallery.SelectedItem.Tag.ToString)
                    Case ReportSensitivitiesSubType.Sensitivity
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.SensitivityTable
                    Case ReportSensitivitiesSubType.SensitivityAndGraph
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.SensitivityGraphTable
                    Case ReportSensitivitiesSubType.SensitivityScatters
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.SensitivityScatter
                    Case ReportSensitivitiesSubType.SensitivityScattersAndGraph
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.SensitivityGraphScatter
                    Case Else
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.SensitivityTable
                End Select

            Case p_ReportType.ScenariosV8
                Select Case ParseEnumFromString(Of ReportScenariosSubType)(TileBarReportGallery.SelectedItem.Tag.ToString)
                    Case ReportScenariosSubType.Scenarios
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.ScenariosTable
                    Case ReportScenariosSubType.ScenariosAndGraph
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.ScenariosGraphTable
                    Case ReportScenariosSubType.ScenariosScatters
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.ScenariosScatter
                    Case ReportScenariosSubType.ScenariosScattersAndGraph
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.ScenariosGraphScatter
                    Case Else
                        l_ReportLayoutStyleUniversal = ReportUniversalLayoutStyle.ScenariosTable
                End Select
            ' Report types not listed above assign no style, so the function returns the default
            ' value of l_ReportLayoutStyleUniversal.
            Case Else

        End Select

        ' Every listed report type assigns a style in its inner Case Else, so only unlisted report
        ' types return the default.
        Return l_ReportLayoutStyleUniversal

    End Function

    ''' <summary>
    ''' Checks the simulation count picked in PalComboEditSimulationSelector against the selected
    ''' gallery tile, shows a localized message on failure, and returns whether the selection
    ''' passes. EditValue must hold a List(Of Object), because Count is read without a Nothing
    ''' check.
    ''' </summary>
    Private Function ValidateSimulationSelection() As Boolean

        Dim l_SelectedSimulations As List(Of Object) = PalComboEditSimulationSelector.EditValue
        Dim l_Result As Boolean = True
        ' Position in TileBarGroupReportsGallery of the cumulative tile. Outputs reports place it
        ' at 4, and every other report type uses 2.
        Dim l_Index As Integer = 2

        'DTDLGS-470 Cumulative is index 4 not 2
        If m_ReportSetup.ReportType = ReportType.OutputsV8 Then
            l_Index = 4
        End If

        ' The check is by object identity: the selected tile must be the gallery item at l_Index,
        ' not just a tile with the same Tag.
        If TileBarReportGallery.SelectedItem Is TileBarGroupReportsGallery.Items(l_Index) Then

            Select Case m_ReportSetup.ReportType
                ' For Outputs and Detailed Statistics on this tile, one simulation is rejected and
                ' two or more pass. Other report types on this tile pass with any count, including
                ' zero.
                Case ReportType.OutputsV8, ReportType.DetailedStatisticsV8
                    'DTDLGS-470 Cumulative allows only one simulationwhich is a not min 2
                    l_Result = (l_SelectedSimulations.Count > 1)
                    If Not l_Result Then
                        m_RiskContext.DisplayFormMessage(Me, Localizer.Message("SelectAtLeastTwoSimulations"))
                    End If
                Case Else
                    l_Result = True  ' if it is not a overlay  we are ok
            End Select
        Else
            ' Off the cumulative tile, the count must be between 1 and 10. For example, 0 shows
            ' SelectAtLeastOneSimulation, 3 passes, and 11 shows TooManySimulationsSelected with
            ' 10 as its argument.
            l_Result = (l_SelectedSimulations.Count > 0)

            If Not l_Result Then
                m_RiskContext.DisplayFormMessage(Me, Localizer.Message("SelectAtLeastOneSimulation"))
            End If

            If l_Result Then
                ' Only runs when at least one simulation is selected, so the user sees just one
                ' message per call.
                l_Result = (l_SelectedSimulations.Count <= 10)
                If Not l_Result Then
                    m_RiskContext.DisplayFormMessage(Me, Localizer.Message("TooManySimulationsSelected", 10))
                End If
            End If
        End If
        Return l_Result
    End Function

#End Region

End Class
