Imports System.Data
Imports DevExpress.XtraGrid.Views.Base
Imports Galvator.Risk.Main
Imports Galvator.DT.Simulation

''' <summary>
''' Lists the filter of every result in one grid (one row per result and simulation). The rows are
''' edited in place and written back to the results' filter list on OK.
''' </summary>
Public Class AllFiltersDialog
    Inherits ResultsUI.BaseResultsDialog
    Implements MainUI.IAllFiltersDialog

#Region "Event Declarations"
    ''' <summary>
    ''' Each of these events is raised only from a control's change handler while m_PreventEvents is
    ''' False. In ActiveSimulationChanged, -1 stands for all simulations when the "all" entry is
    ''' offered.
    ''' </summary>
    Private Event ActiveSimulationChanged(p_SimIndex As Integer) Implements MainUI.IAllFiltersDialog.ActiveSimulationChanged
    Private Event EnableFiltersChanged(p_EnableFilters As Boolean) Implements MainUI.IAllFiltersDialog.EnableFiltersChanged
    Private Event SameFilterForAllSimulationsChanged(p_SameFilterForAllSimulations As Boolean) Implements MainUI.IAllFiltersDialog.SameFilterForAllSimulationsChanged
    Private Event OnlyShowItemsWithFiltersChanged(p_OnlyShowItemsWithFilters As Boolean) Implements MainUI.IAllFiltersDialog.OnlyShowItemsWithFiltersChanged
#End Region

#Region "Member Data"
    ''' <summary>
    ''' UpdateDialogState and ApplyRowFilter read this configuration. A MultipleSimsSelectedIndex of
    ''' -1 shows the rows of every simulation; 0 or more shows only that simulation's rows.
    ''' </summary>
    Private ReadOnly m_Configuration As New MainUI.AllFiltersDialogConfiguration
    ''' <summary>One row per result and simulation; the filter columns are editable.</summary>
    Private ReadOnly m_Table As New DataTable("Filters")
    ''' <summary>
    ''' True while the dialog sets its own controls, so their change handlers do not raise events
    ''' back to the caller.
    ''' </summary>
    Private m_PreventEvents As Boolean
#End Region

#Region "Construction"
    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        InitializeComponent()
        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        ' The column order built here must match the positional values AddRow passes to Rows.Add:
        ' Name, Cell, Simulation, IsOutput, ItemIndex, SimIndex, FilterType, ValueType, Min, Max.
        For Each l_Name In {"Name", "Cell", "Simulation"}
            m_Table.Columns.Add(l_Name, GetType(String))
        Next
        ' IsOutput, ItemIndex and SimIndex identify the result that a row's filter belongs to;
        ' GetDialogState builds each Filter from them.
        m_Table.Columns.Add("IsOutput", GetType(Boolean))
        m_Table.Columns.Add("ItemIndex", GetType(Integer))
        m_Table.Columns.Add("SimIndex", GetType(Integer))
        m_Table.Columns.Add("FilterType", GetType(FilterType))
        m_Table.Columns.Add("ValueType", GetType(FilterValueType))
        m_Table.Columns.Add("Min", GetType(Double))
        m_Table.Columns.Add("Max", GetType(Double))
        ' Binding creates the grid columns from the table's columns, so hiding columns and locking
        ' them against edits must come after this line.
        DXGridFilters.DataSource = m_Table
        For Each l_Hidden In {"IsOutput", "ItemIndex", "SimIndex"}
            DXGridViewFilters.Columns(l_Hidden).Visible = False
        Next
        ' Only FilterType, ValueType, Min and Max stay editable; the columns that identify the
        ' result are read-only.
        For Each l_Fixed In {"Name", "Cell", "Simulation"}
            DXGridViewFilters.Columns(l_Fixed).OptionsColumn.AllowEdit = False
        Next
    End Sub
#End Region

#Region "IAllFiltersDialog"
    Public ReadOnly Property DialogConfiguration As MainUI.AllFiltersDialogConfiguration Implements MainUI.IAllFiltersDialog.DialogConfiguration
        Get
            Return m_Configuration
        End Get
    End Property

    Public Property OnlyShowItemsWithFilters As Boolean Implements MainUI.IAllFiltersDialog.OnlyShowItemsWithFilters
        Get
            ' The checkbox itself holds the state. The setter reapplies the row filter at once,
            ' and because m_PreventEvents is not set here, a change also raises
            ' OnlyShowItemsWithFiltersChanged.
            Return DXCheckOnlyWithFilters.Checked
        End Get
        Set(value As Boolean)
            DXCheckOnlyWithFilters.Checked = value
            ApplyRowFilter()
        End Set
    End Property

    Public Property SameFilterForAllSimulations As Boolean Implements MainUI.IAllFiltersDialog.SameFilterForAllSimulations
        Get
            Return DXCheckSameForAllSims.Checked
        End Get
        Set(value As Boolean)
            ' Only the checkbox changes here; GetDialogState reads the value when it stores the
            ' filters.
            DXCheckSameForAllSims.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the grid with the filter of every output and every input with saved samples, in each
    ''' completed simulation. A result without a filter shows the pass-through filter (None over the
    ''' percentiles 0 to 1).
    ''' </summary>
    Public Sub SetDialogState(ByRef p_Filters As SimulationResults) Implements MainUI.IAllFiltersDialog.SetDialogState
        ' Rows are rebuilt from scratch. For each completed simulation, outputs come first and
        ' then inputs with saved samples, so every simulation's block has the same item order. For
        ' example, 2 simulations with 3 outputs and 2 inputs give 10 rows, with simulation 0's
        ' five rows first.
        m_Table.Rows.Clear()
        For l_Sim As Integer = 0 To p_Filters.NumCompletedSimulations - 1
            For l_Idx As Integer = 0 To p_Filters.NumOutputs - 1
                ' AddRow skips a Nothing result, so such a result gets no row.
                AddRow(p_Filters.SimulatedOutputResult(l_Idx, l_Sim))
            Next
            For l_Idx As Integer = 0 To p_Filters.NumInputsWithSavedSamples - 1
                AddRow(p_Filters.SimulatedInputResult(l_Idx, l_Sim))
            Next
        Next
        ' The guard keeps this programmatic change from raising EnableFiltersChanged.
        m_PreventEvents = True
        DXCheckEnableFilters.Checked = p_Filters.NativeResults.Filters.Enabled
        m_PreventEvents = False
        ' Refreshes the simulation combo and reapplies the row filter to the freshly loaded rows.
        UpdateDialogState()
    End Sub

    ''' <summary>
    ''' Stores the edited filters: pass-through rows are left out, and with the same filter for all
    ''' simulations the first simulation's row is written for every simulation.
    ''' </summary>
    Public Sub GetDialogState(ByRef p_Filters As SimulationResults) Implements MainUI.IAllFiltersDialog.GetDialogState
        ' Commits a cell that is still being edited, so its value is already in m_Table when the
        ' rows are read.
        DXGridViewFilters.PostEditor()
        Dim l_Filters As New List(Of Filter)
        ' Walks m_Table.Rows, not the filtered view, so rows hidden by the simulation choice or by
        ' the only-with-filters check are stored as well.
        For Each l_Row As DataRow In m_Table.Rows
            Dim l_Source As DataRow = l_Row
            If SameFilterForAllSimulations Then
                ' Takes the first row with the same IsOutput and ItemIndex. While the rows are in
                ' the order SetDialogState added them, that row belongs to simulation 0. The
                ' current row itself always matches, so First always finds a row.
                l_Source = m_Table.Rows.Cast(Of DataRow)().First(Function(r) CBool(r("IsOutput")) = CBool(l_Row("IsOutput")) AndAlso CInt(r("ItemIndex")) = CInt(l_Row("ItemIndex")))
            End If
            ' The target simulation, type and item always come from the row itself; only the
            ' filter settings come from l_Source.
            Dim l_Filter As New Filter(CInt(l_Row("SimIndex")), If(CBool(l_Row("IsOutput")), SampleDataType.Output, SampleDataType.Input), CInt(l_Row("ItemIndex")),
                                       CType(l_Source("FilterType"), FilterType), CType(l_Source("ValueType"), FilterValueType), CDbl(l_Source("Min")), CDbl(l_Source("Max")))
            ' Dropping pass-through rows keeps the stored list to filters that actually restrict
            ' something.
            If Not IsPassThrough(l_Filter) Then l_Filters.Add(l_Filter)
        Next
        p_Filters.NativeResults.Filters.Store(l_Filters)
        ' Filtering is switched on only when the checkbox is ticked and at least one stored filter
        ' has a type other than None. For example, if the box is ticked but every row is None,
        ' Enabled becomes False.
        p_Filters.NativeResults.Filters.Enabled = DXCheckEnableFilters.Checked AndAlso l_Filters.Exists(Function(x) x.FilterType <> FilterType.None)
    End Sub

    Public Sub UpdateDialogState() Implements MainUI.IAllFiltersDialog.UpdateDialogState
        ' The guard stops the Items.Clear and the refill from raising ActiveSimulationChanged.
        m_PreventEvents = True
        With m_Configuration
            DXComboSimulation.Enabled = .MultipleSimsEnabled
            DXComboSimulation.Properties.Items.Clear()
            ' When the "all" entry is offered it sits at index 0, which shifts every numbered
            ' entry down by one.
            If .MultipleSimsAllOptionAvailable Then DXComboSimulation.Properties.Items.Add(Localizer.MiscText("AllSimulations"))
            ' Entries are numbered from 1, and at least one is listed even when no simulation has
            ' completed.
            For l_Sim As Integer = 1 To Math.Max(1, Context.SimulationResults.NumCompletedSimulations)
                DXComboSimulation.Properties.Items.Add(l_Sim.ToString())
            Next
            ' With the "all" entry, configuration index -1 maps to item 0 and index 1 maps to item
            ' 2. Without it, -1 is clamped to item 0, which is simulation 1.
            DXComboSimulation.SelectedIndex = If(.MultipleSimsAllOptionAvailable, .MultipleSimsSelectedIndex + 1, Math.Max(0, .MultipleSimsSelectedIndex))
            DXLabelNote.Text = If(.Fields Is Nothing, "", .Fields.Note)
        End With
        m_PreventEvents = False
        ' Runs after the guard is lifted so the rows follow the configured simulation and the
        ' only-with-filters check.
        ApplyRowFilter()
    End Sub
#End Region

#Region "Private Methods"
    Private Sub AddRow(p_Result As SimulatedResult)
        If p_Result Is Nothing Then Exit Sub
        Dim l_Filter As Filter = p_Result.Filter(True)
        ' The visible Simulation column is 1-based text (index 0 shows "1"), while the hidden
        ' SimIndex stays 0-based. A result without a filter gets None, Percentile, 0 and 1, which
        ' IsPassThrough recognises.
        m_Table.Rows.Add(p_Result.Name, p_Result.ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.AutoWorkbook), (p_Result.SimulationIndex + 1).ToString(), p_Result.IsOutput, p_Result.ItemIndex, p_Result.SimulationIndex,
                         If(l_Filter Is Nothing, FilterType.None, l_Filter.FilterType), If(l_Filter Is Nothing, FilterValueType.Percentile, l_Filter.ValueType),
                         If(l_Filter Is Nothing, 0.0, l_Filter.MinX), If(l_Filter Is Nothing, 1.0, l_Filter.MaxX))
    End Sub

    Private Shared Function IsPassThrough(p_Filter As Filter) As Boolean
        ' The comparison is exact: a None row whose range was edited to 0.1–1 is not pass-through,
        ' so it is stored.
        Return p_Filter.FilterType = FilterType.None AndAlso p_Filter.ValueType = FilterValueType.Percentile AndAlso p_Filter.MinX = 0 AndAlso p_Filter.MaxX = 1
    End Function

    ''' <summary>Shows the rows of the chosen simulation (all when -1), and only filtered rows when asked.</summary>
    Private Sub ApplyRowFilter()
        Dim l_Parts As New List(Of String)
        ' Builds a DataView RowFilter expression. Simulation 2 with only-with-filters checked
        ' gives "SimIndex = 2 AND FilterType <> n", where n is None's integer value. An empty list
        ' gives an empty filter, which shows every row.
        If m_Configuration.MultipleSimsSelectedIndex >= 0 Then l_Parts.Add($"SimIndex = {m_Configuration.MultipleSimsSelectedIndex}")
        If DXCheckOnlyWithFilters.Checked Then l_Parts.Add($"FilterType <> {CInt(FilterType.None)}")
        m_Table.DefaultView.RowFilter = String.Join(" AND ", l_Parts)
        ' The grid is bound to the filtered default view, not to the table itself.
        DXGridFilters.DataSource = m_Table.DefaultView
    End Sub

    Private Sub DXComboSimulation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboSimulation.SelectedIndexChanged
        If m_PreventEvents Then Exit Sub
        ' Converts the combo position back to a simulation index: with the "all" entry, item 0
        ' gives -1 and item 2 gives 1.
        RaiseEvent ActiveSimulationChanged(If(m_Configuration.MultipleSimsAllOptionAvailable, DXComboSimulation.SelectedIndex - 1, DXComboSimulation.SelectedIndex))
    End Sub

    Private Sub DXCheckEnableFilters_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckEnableFilters.CheckedChanged
        ' As with the other checkboxes, only a user change raises the event; changes made under
        ' the guard stay silent.
        If Not m_PreventEvents Then RaiseEvent EnableFiltersChanged(DXCheckEnableFilters.Checked)
    End Sub

    Private Sub DXCheckSameForAllSims_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckSameForAllSims.CheckedChanged
        If Not m_PreventEvents Then RaiseEvent SameFilterForAllSimulationsChanged(DXCheckSameForAllSims.Checked)
    End Sub

    Private Sub DXCheckOnlyWithFilters_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckOnlyWithFilters.CheckedChanged
        If Not m_PreventEvents Then RaiseEvent OnlyShowItemsWithFiltersChanged(DXCheckOnlyWithFilters.Checked)
    End Sub
#End Region

End Class
