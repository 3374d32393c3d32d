Option Explicit On
Option Strict On

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

''' <summary>
''' Controller for the dialog that edits the filters of all simulated results. It limits grouping
''' and sorting by grid size.
''' </summary>
Friend Class AllFiltersDialogController
    Inherits DialogController

    ''' <summary>
    ''' Threshold in the total number of fields in the grid that triggers the grouping and sorting
    ''' fields to be disabled.
    ''' </summary>
    Const MAX_NUM_ITEMS_TO_GROUP_OR_SORT As Integer = 10000

#Region "Shared Methods"

    ''' <summary>
    ''' Display the dialog that allows the user to add or edit all simulation filters.
    ''' </summary>
    ''' <param name="p_Parent"></param>
    Public Shared Function Display(Optional p_Parent As System.Windows.Forms.Form = Nothing) As Boolean
        Using l_Form As New ResultsUI.AllFiltersDialog(Globals.g_Context)
            Dim l_Dialog As New AllFiltersDialogController(l_Form)
            Dim l_Results = Globals.g_Application.Simulation.Results
            Dim l_Result = l_Dialog.DisplayDialog(l_Results, p_Parent)
            If l_Result Then
                Globals.g_Context.Telemetry.RecordEvent_Filters_AddEditAll()
            End If

            Return l_Result
        End Using
    End Function

#End Region

#Region "Private Constructor"
    ''' <summary>
    ''' The private constructor so that the only way to create a new FilterDialogController is to show
    ''' the dialog, ensuring it gets disposed properly.
    ''' </summary>
    ''' <param name="p_Form">View instance.</param>
    Private Sub New(p_Form As ResultsUI.AllFiltersDialog)

        MyBase.New(p_Form)

        Me.m_View = p_Form

        ' Configure the filters dialog.
        With Me.m_View.DialogConfiguration
            ' The simulation choice is offered only when more than one simulation has completed.
            .MultipleSimsEnabled = Globals.g_Context.SimulationResults.NumCompletedSimulations > 1
            ' An index of -1 means all simulations, which multiplies the grid row count in
            ' UpdateDialog. An index of 0 is the single simulation.
            .MultipleSimsSelectedIndex = If(.MultipleSimsEnabled, -1, 0)
            .MultipleSimsAllOptionAvailable = True
            .FilterActive = Globals.g_Context.SimulationResults.HasActiveFilter

            .FilterEnabled = Globals.g_Context.SimulationResults.NativeResults.Filters.Enabled

            .Fields = New Main.RiskFieldInfoCollection(Me.Form.Name, Me.Form.Text)
            With .Fields
                .Add(New Main.RiskFieldInfo(Globals.g_Context,
                                            Main.RiskFieldCommonType.DataType))

                If Globals.g_Context.SimulationResults.IsMultiWorkbookEnabled Then
                    .Add(New Main.RiskFieldInfo(Globals.g_Context,
                                                Main.RiskFieldCommonType.Workbook))
                End If

                .Add(New Main.RiskFieldInfo(Globals.g_Context,
                                            Main.RiskFieldCommonType.Cell) With
                                                {.AllowShowHide = False})

                ' Depends on MultipleSimsEnabled, which is set above, so that assignment must come
                ' first.
                If Me.m_View.DialogConfiguration.MultipleSimsEnabled Then
                    .Add(New Main.RiskFieldInfo(Globals.g_Context,
                                                Main.RiskFieldCommonType.Simulation))
                End If

                If Globals.g_Context.SimulationResults.IsMultiWorksheetEnabled Then
                    .Add(New Main.RiskFieldInfo(Globals.g_Context,
                                                Main.RiskFieldCommonType.Worksheet))
                End If

                .Add(New Main.RiskFieldInfo(Globals.g_Context,
                                            Main.RiskFieldCommonType.Category))

                .Add(New Main.RiskFieldInfo(Globals.g_Context,
                                            Main.RiskFieldCommonType.ReferencePeriod))

                .Add(New Main.RiskFieldInfo(Globals.g_Context,
                                            Main.RiskFieldCommonType.AdditionalInfo) With {.DataType = PalFieldDataType.ThreeByThreeGrid})
                .Add(New Main.RiskFieldInfo(Globals.g_Context,
                                            Main.RiskFieldCommonType.Comment))

                .Add(New Main.RiskFieldInfo(Globals.g_Context,
                                            Main.RiskFieldCommonType.Gradient))
            End With

        End With

        ' Get the maximum number of fields allowed for grouping/sorting.
        ' Note:  This value may be defined in the registry for purposes of testing.
        Dim l_RegistryPath As String = $"{Globals.g_Context.SettingDefaults.RegistryPersistencePath(False)}\{Me.Form.Name}"
        ' The registry value overrides the constant. The form name in the path keeps it per
        ' dialog.
        Me.m_MaxNumItemsToGroupOrSort = DT.Core.RegistryUtil.ReadValue(l_RegistryPath,
                                                                       "MaxNumItemsToGroupOrSort",
                                                                       MAX_NUM_ITEMS_TO_GROUP_OR_SORT)

        ' Configuration only, because the view has no results until SetDialogState runs in
        ' DisplayDialog.
        Me.UpdateDialog(True)
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Display the dialog that allows the user to manipulate all simulation filters.
    ''' </summary>
    ''' <param name="p_Results">The simulated results whose filters are to be
    ''' manipulated from within the dialog.</param>
    ''' <returns>
    ''' <c>True</c> if the dialog was accepted with OK, <c>False</c> otherwise.
    ''' </returns>
    Private Function DisplayDialog(ByRef p_Results As Main.SimulationResults,
                                   p_Parent As Windows.Forms.Form) As Boolean

        Me.m_View.SetDialogState(p_Results)

        ' Results are read back only when the dialog was accepted with OK.
        Dim l_Success As Boolean = Globals.g_Context.DisplayModalDialog(Me,
                                                                        p_Parent) = Windows.Forms.DialogResult.OK
        If l_Success Then
            Me.m_View.GetDialogState(p_Results)
        End If

        If l_Success Then
            Globals.g_SRAMain?.CleanupGanttSimulationData()

        End If
        ' The workbook update runs on cancel as well, with l_Success passed as its first argument.
        Globals.g_ExcelInterface.Update(l_Success, True)

        Return l_Success

    End Function

    ''' <summary>
    ''' Updates the dialog.
    ''' </summary>
    ''' <param name="p_UpdateConfigurationOnly">When <c>True</c>,
    ''' the live data is not updated.</param>
    ''' <remarks>
    ''' In essence, it calls methods to update the view.  Since the view auto
    ''' updates based on changes to its configuration, this routine simply need to set the
    ''' the properties of the configuration passed to the view via Me.m_View.DialogConfiguration.
    ''' This is the primary difference between this MMP view and the command view.
    ''' As there is no external way to change the dialog data (there are just the OK/Apply/Cancel
    ''' buttons), the UpdateDialogState method of the view is executed internally as needed.
    ''' </remarks>
    Private Sub UpdateDialog(Optional p_UpdateConfigurationOnly As Boolean = False)

        Dim l_NumSimulations As Integer = Globals.g_Context.SimulationResults.NumCompletedSimulations

        ' [outputs] + ([inputs] * [simulations])
        ' If a particular simulation is targeted, inputs only occur once.
        Dim l_NumResultsForAllSimulations As Integer = Globals.g_Context.SimulationResults.NumInputsWithSavedSamples + Globals.g_Context.SimulationResults.NumOutputs
        With Me.m_View.DialogConfiguration
            Dim l_MaxNumGridRows As Integer = 1000000

            ' With 50 results and 4 completed simulations, the all-simulations choice (-1) gives
            ' 200 rows. A single simulation gives 50.
            Dim l_NumGridRows As Integer = If(.MultipleSimsSelectedIndex > -1,
                                              l_NumResultsForAllSimulations,
                                              l_NumResultsForAllSimulations * l_NumSimulations)

            .NumPredefinedGridColumns = .Fields.Count
            ' The grid shows at most 1,000,000 rows. When the uncapped count is higher, a note
            ' reports the cap.
            .NumGridRows = Math.Min(l_NumGridRows, l_MaxNumGridRows)

            Dim l_ItemExceedsMaxNumItemsToGroupOrSortNote As String = If(l_NumGridRows > l_MaxNumGridRows,
                                                                         PalTable.Message(Globals.g_Context, PalTableMessage.cMaxNumItemsExceeded,
                                                                                         l_MaxNumGridRows.ToString("N0")) & Environment.NewLine,
                                                                         "")

            ' True when the capped row count is within the group/sort limit. For example, 12,000
            ' rows with the default 10,000 gives False, so grouping and sorting are turned off
            ' with a note.
            Dim l_ExceedsMaxNumItemsToGroupOrSortReason As Boolean = .NumGridRows <= Me.m_MaxNumItemsToGroupOrSort

            Dim l_MaxNumItemsToGroupOrSortNote As String = If(l_ExceedsMaxNumItemsToGroupOrSortReason,
                                                              "",
                                                              PalTable.Message(Globals.g_Context, PalTableMessage.cGroupingNotAvailable))

            .Fields.Note = l_ItemExceedsMaxNumItemsToGroupOrSortNote & l_MaxNumItemsToGroupOrSortNote

            ' An empty grid also disables grouping and sorting.
            Dim l_AllowGroupAndSort As Boolean = .NumGridRows > 0 And l_ExceedsMaxNumItemsToGroupOrSortReason

            ' Grouping and sorting are allowed only when there are group or sort fields to apply.
            .Fields.AllowGroup = l_AllowGroupAndSort AndAlso .Fields.GroupFields.Count > 0
            .Fields.AllowSort = l_AllowGroupAndSort AndAlso .Fields.SortFields.Count > 0

        End With

        ' The constructor passes True because the view has no data yet. Event handlers refresh the
        ' view state as well.
        If Not p_UpdateConfigurationOnly Then
            Me.m_View.UpdateDialogState()
        End If

    End Sub

#End Region

#Region "Event Handlers"


    ''' <summary>
    ''' Each handler recomputes only when the value actually changed, which avoids redundant grid
    ''' updates.
    ''' </summary>
    Private Sub ActiveSimulationChanged(p_SimIndex As Integer) Handles m_View.ActiveSimulationChanged
        With Me.m_View.DialogConfiguration
            If .MultipleSimsSelectedIndex <> p_SimIndex Then
                .MultipleSimsSelectedIndex = p_SimIndex
                Me.UpdateDialog()
            End If
        End With
    End Sub

    Public Sub EnableFiltersChanged(p_EnableFilters As Boolean) Handles m_View.EnableFiltersChanged
        With Me.m_View.DialogConfiguration
            If .FilterEnabled <> p_EnableFilters Then
                .FilterEnabled = p_EnableFilters
                Me.UpdateDialog()
            End If
        End With
    End Sub

    ''' <summary>
    ''' This option and the same-filter option are stored on the view, not in the dialog
    ''' configuration.
    ''' </summary>
    Public Sub OnlyShowItemsWithFiltersChanged(p_OnlyShowItemsWithFilters As Boolean) Handles m_View.OnlyShowItemsWithFiltersChanged
        If Me.m_View.OnlyShowItemsWithFilters <> p_OnlyShowItemsWithFilters Then
            Me.m_View.OnlyShowItemsWithFilters = p_OnlyShowItemsWithFilters
            Me.UpdateDialog()
        End If
    End Sub

    Public Sub SameFilterForAllSimulationsChanged(p_SameFilterForAllSimulations As Boolean) Handles m_View.SameFilterForAllSimulationsChanged
        If Me.m_View.SameFilterForAllSimulations <> p_SameFilterForAllSimulations Then
            Me.m_View.SameFilterForAllSimulations = p_SameFilterForAllSimulations
            Me.UpdateDialog()
        End If
    End Sub

#End Region

#Region "Fields"
    Private m_MaxNumItemsToGroupOrSort As Integer
#End Region

#Region "Properties"

    Private WithEvents m_View As Galvator.Risk.MainUI.IAllFiltersDialog
#End Region


End Class
