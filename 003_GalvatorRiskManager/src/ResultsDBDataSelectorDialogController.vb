' Lets the user choose inputs, outputs and custom statistics from simulation results for a
' results-database export. The constructor configures the view's grids, simulation selector and
' display mode, and takes the preferred percentiles. Display passes the application's simulation
' results to DisplayDialog, which shows the dialog modally over an optional parent form. On OK the
' selections, the controller's percentiles and the simulation info go into the supplied export
' settings, and Gantt simulation data is cleared. View events change the display mode or the
' selected simulation and refresh the view, or open the percentile defaults dialog.
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports Galvator.Risk.ResultsDB
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core

''' <summary>
''' Defines the control that handles the GUI side of the ResultsDB Data selection
''' dialog.
''' </summary>
''' <remarks></remarks>
Friend Class ResultsDBDataSelectorDialogController
    Inherits DialogController

    Private Const MAX_NUM_ITEMS_TO_GROUP_OR_SORT As Integer = 10000
    Private m_MaxNumItemsToGroupOrSort As Integer
    ''' <summary>
    ''' Starts as the context's preferred percentiles, is handed to the percentile defaults dialog,
    ''' and is assigned to the export settings on OK.
    ''' </summary>
    Private m_SelectedPercentiles As IEnumerable(Of Double)

    Private WithEvents m_View As IResultsDBDataSelectorDialog

    ''' <summary>
    ''' Creates the control and involves it.
    ''' </summary>
    ''' <param name="p_ExportResultsSettings"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function Display(p_ExportResultsSettings As Main.ResultsDBModel.ExportResultsSettings, Optional p_Parent As Form = Nothing) As Boolean
        Using Dialog As New ResultsDBDataSelectorDialog(g_Context())
            Dim Controller As New ResultsDBDataSelectorDialogController(Dialog)
            Dim results As Main.SimulationResults = g_Application.Simulation.Results
            Return Controller.DisplayDialog(results, p_Parent, p_ExportResultsSettings)
        End Using
    End Function

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="p_Form"></param>
    ''' <remarks></remarks>
    Private Sub New(p_Form As ResultsDBDataSelectorDialog)
        MyBase.New(p_Form)

        m_View = p_Form

        Dim displayMode As ResultsSummaryWindowDisplayMode = ResultsSummaryWindowDisplayMode.Normal

        With m_View.DialogConfiguration
            ' The selector is enabled only when more than one simulation completed. For example, 3
            ' completed gives enabled with index -1, while 1 completed gives disabled with index
            ' 0.
            .MultipleSimsEnabled = g_Context().SimulationResults.NumCompletedSimulations > 1
            .MultipleSimsSelectedIndex = If(.MultipleSimsEnabled, -1, 0)
            .MultipleSimsAllOptionAvailable = True
            .FilterActive = False
            .FilterEnabled = False
            .DisplayMode = displayMode

            .InputFields = GetInputAndOutputsFields("Inputs", Localizer.ControlText("DXGridInputs", "Report"))
            .OutputFields = GetInputAndOutputsFields("Outputs", Localizer.ControlText("DXGridOutputs", "Report"))

            .StatisticFunctionFields = GetStatisticFunctionFields("StatisticFunctions",
                                                                 Localizer.ControlText("DXGridStatisticFunctions", "Report"))
        End With

        m_SelectedPercentiles = g_Context().PreferredPercentiles
        ' The refresh comes last, so the view renders only after every configuration value and the
        ' percentiles are set.
        m_View.UpdateDialogState()
    End Sub

    ''' <summary>
    ''' Handles Detailed/Summary switch.
    ''' </summary>
    ''' <param name="p_DisplayMode"></param>
    ''' <remarks></remarks>
    Private Sub DisplayModeChanged(p_DisplayMode As ResultsSummaryWindowDisplayMode) Handles m_View.DisplayModeChanged
        ' The refresh is skipped when the mode is unchanged, which avoids redrawing the view for
        ' nothing.
        If m_View.DialogConfiguration.DisplayMode <> p_DisplayMode Then
            m_View.DialogConfiguration.DisplayMode = p_DisplayMode
            m_View.UpdateDialogState()
        End If
    End Sub

    ''' <summary>
    ''' Called by the dialog governed by this control that has something to display.
    ''' </summary>
    ''' <param name="p_Results"></param>
    ''' <remarks></remarks>
    Private Function DisplayDialog(ByRef p_Results As Main.SimulationResults, p_Parent As Form,
                                   p_ExportResultsSettings As Main.ResultsDBModel.ExportResultsSettings) As Boolean

        m_View.SetDialogState(p_Results)

        ' Cancel leaves the export settings untouched but still reaches the Excel update below,
        ' with False as its first argument.
        Dim filtersOk As Boolean = g_Context().DisplayModalDialog(Me, p_Parent) = Windows.Forms.DialogResult.OK

        Dim inputs As IEnumerable(Of SimulatedResult) = Nothing
        Dim outputs As IEnumerable(Of SimulatedResult) = Nothing
        Dim customStats As IEnumerable(Of CustomStatisticModel) = Nothing
        If filtersOk Then
            m_View.GetDialogState(inputs, outputs, customStats)
            p_ExportResultsSettings.SelectedInputs = inputs
            p_ExportResultsSettings.SelectedOutputs = outputs
            p_ExportResultsSettings.SelectedCustomStats = customStats
            p_ExportResultsSettings.SelectedPercentiles = m_SelectedPercentiles
            p_ExportResultsSettings.SetSimulationInfo(p_Results)
        End If

        ' The cleanup runs only on OK. The null-conditional call does nothing when g_SRAMain is
        ' Nothing.
        If filtersOk Then
            '  clean-up the data from the last simulation
            g_SRAMain?.CleanupGanttSimulationData()
        End If

        ' Runs on both paths and passes whether the dialog was confirmed.
        g_ExcelInterface.Update(filtersOk, True, False)
        Return filtersOk
    End Function

    ''' <summary>
    ''' The input and output grids share these six columns in this order; only the grid name and
    ''' caption differ.
    ''' </summary>
    Private Function GetInputAndOutputsFields(p_Name As String, p_Caption As String) As RiskFieldInfoCollection
        Dim riskFields As New RiskFieldInfoCollection(p_Name, p_Caption)

        riskFields.Add(New RiskFieldInfo(g_Context(), RiskFieldCommonType.Name))
        riskFields.Add(New RiskFieldInfo(g_Context(), RiskFieldCommonType.Worksheet))
        riskFields.Add(New RiskFieldInfo(g_Context(), RiskFieldCommonType.Cell))
        riskFields.Add(New RiskFieldInfo(g_Context(), RiskFieldCommonType.Workbook))
        riskFields.Add(New RiskFieldInfo(g_Context(), RiskFieldCommonType.Description))
        riskFields.Add(New RiskFieldInfo(g_Context(), RiskFieldCommonType.Tag))

        Return riskFields

    End Function
    Private Function GetStatisticFunctionFields(p_Name As String, p_Caption As String) As RiskFieldInfoCollection
        Dim riskFields As New RiskFieldInfoCollection(p_Name, p_Caption)

        ' Name is the only column marked editable here, so custom statistic names can be changed
        ' in the grid.
        riskFields.Add(New RiskFieldInfo(g_Context(), RiskFieldCommonType.Name) With {.AllowEdit = True})
        riskFields.Add(New RiskFieldInfo(g_Context(), RiskFieldCommonType.Description))
        riskFields.Add(New RiskFieldInfo(g_Context(), RiskFieldCommonType.CustomStatFunctions))

        Return riskFields

    End Function

    ''' <summary>
    ''' Switch the results being displayed to a different simulation.
    ''' </summary>
    ''' <param name="p_SimIndex"></param>
    ''' <remarks></remarks>
    Private Sub ActiveSimulationChanged(p_SimIndex As Integer) Handles m_View.ActiveSimulationChanged
        ' The index comes straight from the view and is not range-checked before the refresh.
        m_View.DialogConfiguration.MultipleSimsSelectedIndex = p_SimIndex
        m_View.UpdateDialogState()
    End Sub

    ''' <summary>
    ''' Displays the dialog for allowing the user to control the default export percentiles.
    ''' </summary>
    ''' <remarks></remarks>
    Sub DisplayPercentileDefaultsDialog() Handles m_View.DisplayPercentileDefaultsDialog
        ' The percentile dialog receives the same field that DisplayDialog later assigns to the
        ' export settings on OK.
        CloseTemporarily(Sub()
                             PercentileDefaultsDialogController.Display(m_SelectedPercentiles,
                                                                        Localizer.MiscText("ExportPercentiles"),
                                                                        Nothing)
                         End Sub)
    End Sub

End Class
