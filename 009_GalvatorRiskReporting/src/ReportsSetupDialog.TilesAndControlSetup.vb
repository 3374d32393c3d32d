' Fills the report setup dialog's controls from a ReportSetup and rebuilds the setup's lists of
' which results to report. SetComboControlsFromReportSetup picks the destination combo entry,
' calls SetupTiles to rebuild the gallery of sub-type tiles for the current report type, and then
' copies the type-specific settings into the option panels. SetupTiles must run before
' SetReportSubType, because SetReportSubType can only select among tiles that are already in the
' gallery group. GetAllOutputs and GetAllInputs clear and refill the reference lists in
' m_ReportSetup. They keep only results whose cells belong to the active Excel workbook.
' SetupSimulationList fills the multi-select simulation combo from the result names or the
' settings, and restores the stored selection.
Option Explicit On
Option Strict On

Imports System.Drawing.Imaging

Imports Galvator.DT.Core
Imports Galvator.DT.Core.Localization
Imports Galvator.DT.CoreUI

Imports Galvator.DT.Graphing
Imports Galvator.DT.Native.Microsoft
Imports Galvator.DT.Native.Microsoft.Excel

Imports Galvator.DT.Reporting

Imports Galvator.DT.XLUtil
Imports Galvator.Risk
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Schedule
Imports Galvator.Risk.Simulation

Partial Public Class ReportsSetupDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog
    Implements Galvator.Risk.MainUI.IReportSetupDialog

    ''' <summary>
    ''' Rebuilds the gallery from m_ReportSetup.ReportType, not from any parameter, so m_ReportSetup
    ''' must already hold the report type being shown. Callers that pass a separate ReportSetup
    ''' elsewhere need it to be the same type for the tiles and option panels to match.
    ''' </summary>
    Private Sub SetupTiles()

        ' Clearing first lets the method run again after a report type change without stacking
        ' duplicate tiles.
        TileBarGroupReportsGallery.Items.Clear()

        ' Populate the tile array with items that we can put up into the report window.
        Select Case m_ReportSetup.ReportType
            ' Each call passes a localized caption, an image resource name and a sub-type value.
            ' The sub-type enums are the same ones SetReportSubType later hands to SelectTileItem,
            ' so each report type's tiles must use the enum that SetReportSubType uses for that
            ' type.
            Case ReportType.OutputsV8
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "OutputGraphs"), "ReportsOutputGraph", ReportOutputsSubType.Graphs)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "OutputSensitivity"), "ReportsOutputSensitivity", ReportOutputsSubType.Sensitivity)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "OutputCompactOutput"), "ReportsOutputCompact", ReportOutputsSubType.LegacyQR)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "OutputOverlayOutputs"), "ReportsOverlayOutputInput", ReportOutputsSubType.OverlayOutputs)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "OutputOverlaySimulations"), "ReportsOverlaySimulations", ReportOutputsSubType.OverlaySimulations)

            Case ReportType.InputsV8
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "InputDistribution"), "ReportsInputDistribution", ReportInputsSubType.GraphAndTable)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "InputOverlayInputs"), "ReportsOverlayOutputInput", ReportInputsSubType.OverlayResults)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "InputOverlaySimulations"), "ReportsOverlaySimulations", ReportInputsSubType.OverlaySimulations)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "InputTimeSeries"), "ReportsInputTimeSeries", ReportInputsSubType.TimeSeries)

            Case ReportType.DetailedStatisticsV8
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "StatisticsOutputsAndInputs"), "ReportsDetailedInputOutput", ReportDetailsSubType.InputsOutputs)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "StatisticsOutputs"), "ReportsDetailedOutput", ReportDetailsSubType.Outputs)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "StatisticsInputs"), "ReportsDetailedInput", ReportDetailsSubType.Inputs)

            Case ReportType.SummaryStatisticsV8
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "StatisticsOutputsAndInputs"), "ReportsSummaryOutputInput", ReportSummarySubType.InputsOutputs)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "StatisticsOutputs"), "ReportsSummaryOutput", ReportSummarySubType.Outputs)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "StatisticsInputs"), "ReportsSummaryInput", ReportSummarySubType.Inputs)

            ' Sensitivities and scenarios share the same three image names and differ only in
            ' caption and sub-type enum.
            Case ReportType.SensitivitiesV8
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "Sensitivity"), "ReportsSensitivityScenarioTable", ReportSensitivitiesSubType.Sensitivity)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "SensitivityAndGraph"), "ReportsOutputSensitivity", ReportSensitivitiesSubType.SensitivityAndGraph)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "SensitivityScatters"), "ReportsSensitivityScenarioScatter", ReportSensitivitiesSubType.SensitivityScatters)

            Case ReportType.ScenariosV8
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "Scenario"), "ReportsSensitivityScenarioTable", ReportScenariosSubType.Scenarios)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "ScenarioAndGraph"), "ReportsOutputSensitivity", ReportScenariosSubType.ScenariosAndGraph)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "ScenarioScatters"), "ReportsSensitivityScenarioScatter", ReportScenariosSubType.ScenariosScatters)

            ' Simulation data tiles reuse the summary statistics images but carry their own
            ' ReportSimulationDataSubType values.
            Case ReportType.SimulationData
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "SimulationDataOutputsAndInputs"), "ReportsSummaryOutputInput", ReportSimulationDataSubType.InputsOutputs)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "SimulationDataOutputs"), "ReportsSummaryOutput", ReportSimulationDataSubType.Outputs)
                AddSVGTileItem(TileBarGroupReportsGallery, Localizer.ControlText("ReportGalleryTile", "SimulationDataInputs"), "ReportsSummaryInput", ReportSimulationDataSubType.Inputs)
        End Select

        ' Item 0 exists only when the Select above matched the report type. m_DisableUpdates is
        ' True just around this default selection and is reset straight after, so code that reads
        ' the flag during the selection change sees it set.
        m_DisableUpdates = True
        TileBarReportGallery.SelectedItem = TileBarGroupReportsGallery.Items(0)
        m_DisableUpdates = False

    End Sub

    ''' <summary>
    ''' Order matters here: the destination combo is set first, then the tiles are rebuilt, then the
    ''' option panels are loaded. The option panels read p_ReportSetup, while SetupTiles reads
    ''' m_ReportSetup.
    ''' </summary>
    Friend Sub SetComboControlsFromReportSetup(ByVal p_ReportSetup As ReportSetup)

        With p_ReportSetup
            ' Set defaults based on document settings
            PalEnumComboApplicationType.SelectedEnum = DialogUtilities.ComboPlacementApplicationAndWorkbooToIndex(.ReportDestination, .ReportWhichExcelWorkbook)
            ' Repeats the same index conversion as the line above and casts it to the
            ' ReportDestination enum, so it can be compared with the PDF and Printer members.
            Dim l_Destination As DialogUtilities.ReportDestination = CType(DialogUtilities.ComboPlacementApplicationAndWorkbooToIndex(.ReportDestination, .ReportWhichExcelWorkbook), DialogUtilities.ReportDestination)
            ' Only simulation data reports override the stored destination. For other report types
            ' the converted index stays selected as it came out of the settings.
            If .ReportType = ReportType.SimulationData Then
                ' No PDF or Printer support for simulation data reports.
                If (l_Destination = DialogUtilities.ReportDestination.ReportDestinationPDF Or l_Destination = DialogUtilities.ReportDestination.ReportDestinationPrinter) Then
                    ' Sets the combo by position rather than by enum. For a simulation data report
                    ' saved with a PDF or Printer destination, the first combo entry is shown
                    ' instead.
                    PalEnumComboApplicationType.SelectedIndex = 0
                End If
            End If
        End With

        ' Set up galley of options.
        SetupTiles()

        With p_ReportSetup
            ' Set general output options

            m_ReportGeneralOptions.DistributionFormat = p_ReportSetup.DistributionDisplayFormat

            ' Every report type shares DistributionFormat. Each branch then copies only the
            ' settings stored for that type, so values in unrelated panels keep whatever they held
            ' before.
            Select Case .ReportType
                Case ReportType.OutputsV8
                    m_ReportGeneralOptions.CumulativeOverlayType = .CumulativeOverlayFormat
                    ' The sensitivity choice comes from SensitivitySettings.CalculationMethod
                    ' rather than from the report setup, so it follows the current global setting.
                    m_ReportGeneralOptions.SensitivitiesSelection = SensitivitySettings.CalculationMethod

                Case ReportType.InputsV8
                    m_ReportGeneralOptions.CumulativeOverlayType = .CumulativeOverlayInputsFormat

                    ' Only input reports load the time series panel, from the centerline, inner
                    ' band and outer band statistics.
                    m_ReportTimeSeriesOptions.CenterLine = .TimeSeries_CenterlineStatistic
                    m_ReportTimeSeriesOptions.InnerBand = .TimeSeries_InnerBandStatistic
                    m_ReportTimeSeriesOptions.OuterBand = .TimeSeries_OuterBandStatistic

                Case ReportType.DetailedStatisticsV8
                    m_ReportGeneralOptions.CumulativeOverlayType = .CumulativeOverlayDetailsFormat
                    ' Detailed and summary reports keep separate IncludeGraphs flags in the setup,
                    ' but both feed the same IncludeGraphs property of the shared general options
                    ' control.
                    m_ReportGeneralOptions.IncludeGraphs = .IncludeGraphsDetails

                Case ReportType.SummaryStatisticsV8
                    m_ReportGeneralOptions.CumulativeOverlayType = .CumulativeOverlaySummaryFormat
                    m_ReportGeneralOptions.IncludeGraphs = .IncludeGraphsSummary

                Case ReportType.SensitivitiesV8

                    m_ReportGeneralOptions.SensitivitiesSelection = SensitivitySettings.CalculationMethod

                Case ReportType.SimulationData
                    ' Simulation data reports use their own options control, whose graph flag is
                    ' separate from the general options one.
                    m_ReportSimulationDataOptions.IncludeFiltersErrorsSummary = .SimulationDataIncludeFiltersErrorsSummary
                    m_ReportSimulationDataOptions.IncludeGraphs = .SimulationDataIncludeGraphs

                ' Scenario reports load no type-specific settings, so only the distribution format
                ' applies to them.
                Case ReportType.ScenariosV8

            End Select
        End With

    End Sub

    ''' <summary>
    ''' Sets the localized captions of the shared controls, then sets the two selection mode
    ''' captions to match what the report type selects: outputs, inputs, or both.
    ''' </summary>
    Friend Sub SetTextStrings(p_ReportType As ReportType)
        Localizer.SetControlText(DXLabelApplicationType)
        Localizer.SetControlText(DXCheckOpenInApplication)
        Select Case p_ReportType
            Case ReportType.OutputsV8
                ' Output report options
                Localizer.SetControlText(PalRadioGroupSelectionModeAllItems, "AllOutputs", m_ReportMaximumNumberInputsOutputs.ToString)
                Localizer.SetControlText(PalRadioGroupSelectionModeSomeItems, "SelectedOutputs")

            Case ReportType.InputsV8
                ' Input report options
                Localizer.SetControlText(PalRadioGroupSelectionModeAllItems, "AllInputs", m_ReportMaximumNumberInputsOutputs.ToString)
                Localizer.SetControlText(PalRadioGroupSelectionModeSomeItems, "SelectedInputs")

            Case ReportType.DetailedStatisticsV8
                ' Details report options
                Localizer.SetControlText(PalRadioGroupSelectionModeAllItems, "AllOutputsAndInputs", m_ReportMaximumNumberInputsOutputs.ToString)
                Localizer.SetControlText(PalRadioGroupSelectionModeSomeItems, "SelectedOutputsAndIntputs")

            Case ReportType.SummaryStatisticsV8
                ' Summary report options
                Localizer.SetControlText(PalRadioGroupSelectionModeAllItems, "AllOutputsAndInputs", m_ReportMaximumNumberInputsOutputs.ToString)
                Localizer.SetControlText(PalRadioGroupSelectionModeSomeItems, "SelectedOutputsAndIntputs")

            Case ReportType.SensitivitiesV8

                Localizer.SetControlText(PalRadioGroupSelectionModeAllItems, "AllOutputs", m_ReportMaximumNumberInputsOutputs.ToString)
                Localizer.SetControlText(PalRadioGroupSelectionModeSomeItems, "SelectedOutputs")

            Case ReportType.ScenariosV8

                Localizer.SetControlText(PalRadioGroupSelectionModeAllItems, "AllOutputs", m_ReportMaximumNumberInputsOutputs.ToString)
                Localizer.SetControlText(PalRadioGroupSelectionModeSomeItems, "SelectedOutputs")

            Case ReportType.SimulationData

                Localizer.SetControlText(PalRadioGroupSelectionModeAllItems, "AllOutputsAndInputs", m_ReportMaximumNumberInputsOutputs.ToString)
                Localizer.SetControlText(PalRadioGroupSelectionModeSomeItems, "SelectedOutputsAndIntputs")

            ' Any report type not listed above fails fast. It does not leave the radio captions
            ' from the previous type in place.
            Case Else
                Throw New ArgumentOutOfRangeException("ReportType")

        End Select
    End Sub

    ''' <summary>
    ''' Each control is removed in its own Try block, so an exception from one removal does not skip
    ''' the removals after it. Removing a control the panel does not contain is expected on most
    ''' calls.
    ''' </summary>
    Private Sub RemoveOptionsFromPanel()

        Try
            TLPanelOuter.Controls.Remove(m_ReportGeneralOptions)
        Catch

        End Try

        Try
            TLPanelOuter.Controls.Remove(DXGroupOptionsScenarios)
        Catch

        End Try

        Try
            TLPanelOuter.Controls.Remove(m_ReportTimeSeriesOptions)
        Catch

        End Try

        Try
            TLPanelOuter.Controls.Remove(m_ReportSimulationDataOptions)
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' The count is capped before any filtering. With 12 outputs and a cap of 10, only indices 0 to
    ''' 9 are examined. If two of those fail the workbook check, eight references result, even
    ''' though outputs 10 and 11 might have passed.
    ''' </summary>
    Private Sub GetAllOutputs(p_MaxNumberOfOutputs As Integer)
        Dim l_NumberOfOutputsExisting As Integer = m_RiskContext.SimulationResults.NumOutputs

        ' Look at the list of all outputs, not just the highest.
        Dim l_NumberOfOutputs As Integer = Math.Min(l_NumberOfOutputsExisting, p_MaxNumberOfOutputs)

        ' The list is cleared first, so it reflects only this call and never merges with a
        ' previous selection.
        m_ReportSetup.OutputResultsRef.Clear()
        For count As Integer = 0 To l_NumberOfOutputs - 1
            ' We check to make sure the sheet is the same as the active workbook.
            ' We check this to work around a divide by zero error in AdjustFormat().
            If CType(m_SimulatedResults.SimulatedOutputResult(count, 0), SimulatedResult).ExcelCell IsNot Nothing Then
                ' Compares object identity with the active workbook's sheet parent, so outputs
                ' from other open workbooks are dropped. The null check above guards this
                ' dereference.
                If m_RiskContext.ExcelApplication.ActiveWorkbook Is CType(m_SimulatedResults.SimulatedOutputResult(count, 0), SimulatedResult).ExcelCell.Worksheet.Parent Then
                    ' References store only the result type, the output index and 0 as the second
                    ' index, matching the index pair read above.
                    m_ReportSetup.OutputResultsRef.Add(New SimulatedResultReference(SimulatedResultReferenceType.SimulatedOutput, count, 0))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Uses the same cap-then-filter scheme as GetAllOutputs, so fewer than p_MaxNumberOfInputs
    ''' references can result even when more inputs exist.
    ''' </summary>
    Private Sub GetAllInputs(p_MaxNumberOfInputs As Integer)
        Dim l_NumberOfInputsExisting As Integer = m_RiskContext.SimulationResults.NumInputs

        ' Look at the list of all inputs, not just the highest.
        Dim l_NumberOfInputs As Integer = Math.Min(l_NumberOfInputsExisting, p_MaxNumberOfInputs)

        m_ReportSetup.InputResultsRef.Clear()
        For l_Count As Integer = 0 To l_NumberOfInputs - 1
            ' The reference is built before the checks so that its ItemIndex drives the lookup and
            ' the same object can be added unchanged.
            Dim l_SimulatedResultRef = New SimulatedResultReference(SimulatedResultReferenceType.SimulatedInput, l_Count, 0)
            Dim l_SimulatedResult As SimulatedInput = m_RiskContext.SimulationResults.SimulatedInputResult(l_SimulatedResultRef.ItemIndex, 0)
            ' Filter out output from DumpTable() inputs.
            ' We check to make sure the sheet is the same as the active workbook.
            ' We check this to work around a divide by zero error in AdjustFormat().
            ' We check the NumSamplesUsed because ExcelCell.Worksheet may point to
            ' an empty or downstream cell.  For example, if m_ExcelCell is populated with row=1,
            ' column=-15, some odd stuff can happen because the underlying excelcell.worksheet isn't
            ' valid.
            If Not l_SimulatedResult.FormulaLocal.ToLower.Contains("risksimtable") AndAlso l_SimulatedResult.ExcelCell IsNot Nothing AndAlso
                   m_RiskContext.ExcelApplication.ActiveWorkbook Is l_SimulatedResult.ExcelCell.Worksheet.Parent AndAlso
                   l_SimulatedResult.NumSamplesUsed <> 0 Then
                ' An input is kept only when its formula lacks risksimtable, compared in lower
                ' case so any capitalisation is caught. It also needs a cell in the active
                ' workbook and a non-zero NumSamplesUsed. AndAlso stops at the first failing test,
                ' so the worksheet is never read when ExcelCell is Nothing.
                m_ReportSetup.InputResultsRef.Add(l_SimulatedResultRef)
            End If
        Next

    End Sub

    Private Sub TempSetDefaults(ByRef p_ReportSetup As ReportSetup)


    End Sub

    ''' <summary>
    ''' Copies only the IncludeGraphs flag matching the report type. For any other type the general
    ''' options control is left unchanged.
    ''' </summary>
    Private Sub TempSetControls(ByRef p_ReportSetup As ReportSetup)
        If p_ReportSetup.ReportType = ReportType.DetailedStatisticsV8 Then
            m_ReportGeneralOptions.IncludeGraphs = p_ReportSetup.IncludeGraphsDetails
        ElseIf p_ReportSetup.ReportType = ReportType.SummaryStatisticsV8 Then
            m_ReportGeneralOptions.IncludeGraphs = p_ReportSetup.IncludeGraphsSummary
        End If
    End Sub

    ''' <summary>
    ''' Runs TempSetDefaults before TempSetControls, so the controls read the setup after any
    ''' defaults step.
    ''' </summary>
    Friend Sub TempSetupControls(ByVal p_ReportSetup As ReportSetup)

        TempSetDefaults(p_ReportSetup)
        TempSetControls(p_ReportSetup)

    End Sub

    ''' <summary>
    ''' Selects the tile matching the sub-type stored for the given report type. Each branch reads a
    ''' different sub-type property and uses its own enum type, which must be the enum SetupTiles
    ''' used for that report type. Report types not listed leave the current selection unchanged.
    ''' </summary>
    Private Sub SetReportSubType(ByVal p_ReportSetup As ReportSetup, ByVal p_ReportType As ReportType)
        Select Case p_ReportType
            Case ReportType.OutputsV8
                TileBarReportGallery.SelectedItem = SelectTileItem(Of ReportOutputsSubType)(TileBarGroupReportsGallery, p_ReportSetup.SubTypeOutputs)
            Case ReportType.InputsV8
                TileBarReportGallery.SelectedItem = SelectTileItem(Of ReportInputsSubType)(TileBarGroupReportsGallery, p_ReportSetup.SubTypeInputs)
            Case ReportType.DetailedStatisticsV8
                TileBarReportGallery.SelectedItem = SelectTileItem(Of ReportDetailsSubType)(TileBarGroupReportsGallery, p_ReportSetup.SubTypeDetails)
            Case ReportType.SummaryStatisticsV8
                TileBarReportGallery.SelectedItem = SelectTileItem(Of ReportSummarySubType)(TileBarGroupReportsGallery, p_ReportSetup.SubTypeSummary)
            Case ReportType.SensitivitiesV8
                TileBarReportGallery.SelectedItem = SelectTileItem(Of ReportSensitivitiesSubType)(TileBarGroupReportsGallery, p_ReportSetup.SubTypeSensitivities)
            Case ReportType.ScenariosV8
                TileBarReportGallery.SelectedItem = SelectTileItem(Of ReportScenariosSubType)(TileBarGroupReportsGallery, p_ReportSetup.SubTypeScenarios)
            Case ReportType.SimulationData
                TileBarReportGallery.SelectedItem = SelectTileItem(Of ReportSimulationDataSubType)(TileBarGroupReportsGallery, p_ReportSetup.SubTypeSimulationData)
        End Select

    End Sub

    ''' <summary>
    ''' Rebuilds the simulation combo from scratch each time, so repeated calls after saving or
    ''' closing a report start with an empty item list.
    ''' </summary>
    Private Sub SetupSimulationList()

        Dim l_SimCount As Integer = 0
        Dim l_AnySelected As Boolean = False
        With Me

            Dim l_list_selected_simulations As List(Of Integer) = Nothing

            l_list_selected_simulations = m_ReportSetup.SelectedSimulations

            With PalComboEditSimulationSelector
                ' Clear the combo of items, for initial load this would not be required
                ' but when saving and clothing a report
                .Properties.EditValueType = DevExpress.XtraEditors.Repository.EditValueTypeCollection.List
                ' Configured as a checked multi-select list, with the edit value held as a list
                ' rather than a single value.
                .Properties.AllowMultiSelect = True
                .Properties.ShowCustomButton = True
                .Properties.Items.Clear()
            End With

            ' Use the sim names from the simulation results, otherwise from the simulation settings.
            Dim l_simulationNames As String()
            ' Names come from the simulation results when the setup has results. Otherwise they
            ' come from the simulation settings.
            If m_ReportSetup.HasSimulationResults Then
                l_simulationNames = m_SimulatedResults.SimulationNames(1000)
            Else
                l_simulationNames = m_ReportSetup.SimulationSettings.SimulationNames
                If l_simulationNames Is Nothing Then
                    ' No names stored, so build the default simulation names.
                    Dim l_DefaultNames(m_ReportSetup.SimulationSettings.NumSimulations - 1) As String
                    For l_SimIndex As Integer = 1 To l_DefaultNames.Length
                        l_DefaultNames(l_SimIndex - 1) = SimulationSettings.DefaultSimName(m_RiskContext, l_SimIndex)
                    Next
                    l_simulationNames = l_DefaultNames
                End If
            End If

            If Not (l_simulationNames Is Nothing) Then

                For Each simulation As String In l_simulationNames
                    Dim defaultState As CheckState = System.Windows.Forms.CheckState.Unchecked
                    ' The item value is the 0-based position l_SimCount, and SelectedSimulations
                    ' is checked against that same position. So the stored selection is by index,
                    ' not by name.
                    If l_list_selected_simulations.Contains(l_SimCount) Then
                        defaultState = System.Windows.Forms.CheckState.Checked
                        l_AnySelected = True
                    End If

                    PalComboEditSimulationSelector.Properties.Items.Add(l_SimCount, simulation, defaultState, True)
                    l_SimCount += 1
                Next

                ' When none of the stored indices match a listed simulation, the first item is
                ' checked so that at least one simulation stays selected. For example,
                ' SelectedSimulations = {5} with only three names ends with just item 0 checked.
                If Not l_AnySelected AndAlso PalComboEditSimulationSelector.Properties.Items.Count > 0 Then
                    PalComboEditSimulationSelector.Properties.Items(0).CheckState = CheckState.Checked
                End If

                ' Disabling the text editor means the combo can only be changed by checking items,
                ' not by typing.
                PalComboEditSimulationSelector.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor

            End If

        End With
    End Sub

End Class
