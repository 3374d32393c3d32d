' Shows simulation results in three tabbed, checkbox-selectable grids (inputs, outputs and custom
' statistic functions) and reports which rows the user ticked. SetDialogState stores the results
' and calls UpdateDialogState. That call sizes the active grid's UnboundSource, builds its columns
' on first use and best-fits them. Each grid then pulls cell values through its
' CustomUnboundColumnData handler, which maps row indices into the SimulationResults or the custom
' statistic list. Every SelectionChanged copies the ticked rows into a per-tab dictionary keyed by
' data source row index, and GetDialogState turns those dictionaries into result and statistic
' lists. A shared m_PreventEvents flag keeps rebuilds from re-entering themselves or being
' overwritten by selection handlers, while tab, simulation and percentile-option changes are
' raised as events for the caller to handle.
Imports Galvator.DT.CoreUI.Controls
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.CoreUI
Imports System.ComponentModel
Imports Galvator.Risk.ResultsUI
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.CoreUI.UI
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Data
Imports DevExpress.XtraTab
Imports Galvator.DT.Core
Imports System.Linq
Imports DevExpress.Printing
Imports System.ComponentModel.Design
Imports Galvator.DT.Simulation

''' <summary>
''' Acts as the view behind IResultsDBDataSelectorDialog. A caller pushes results in with
''' SetDialogState, listens for the three events declared below, and reads the selections back with
''' GetDialogState after the dialog closes with OK.
''' </summary>
Public Class ResultsDBDataSelectorDialog
    Inherits BaseResultsDialog
    Implements IResultsDBDataSelectorDialog

#Region "Private Fields"

    ''' <summary>
    ''' Selection state of the inputs grid, keyed by data source row index. UpdateSelectedStates
    ''' clears it and writes True only for selected data rows, so in practice it holds the set of
    ''' selected inputs. GetSelectedInputs later turns these keys into SimulatedResult objects.
    ''' </summary>
    Private m_InputsSelectedStates As New Dictionary(Of Integer, Boolean)()
    ''' <summary>
    ''' Same scheme as the inputs dictionary, but for the outputs grid. Its keys are output indices
    ''' that GetSelectedOutputs bounds-checks against NumOutputs.
    ''' </summary>
    Private m_OutputsSelectedStates As New Dictionary(Of Integer, Boolean)()
    ''' <summary>
    ''' Keys here are positions in m_CustomStatisticFunctions, because the statistics grid's row
    ''' indices are positions in that list.
    ''' </summary>
    Private m_StatisticFunctionsSelectedStates As New Dictionary(Of Integer, Boolean)()

    Private m_StatFunctionsInitialized As Boolean = False

    ''' <summary>
    ''' Set by SetDialogState and read by the selection getters. The cell-data handlers and the row
    ''' counts read Me.Context.SimulationResults instead.
    ''' </summary>
    Private m_SimResults As SimulationResults
    ''' <summary>
    ''' Re-entrancy guard. It is True for the whole of UpdateDialogState. While it is set, the
    ''' selection handlers and the tab handler return at once, so grid changes made during a rebuild
    ''' do not rewrite the stored selections or raise DisplayModeChanged.
    ''' </summary>
    Private m_PreventEvents As Boolean = False

    'Display Simulation Index
    Private m_DisplaySimulationIndex As Integer = 0

    'Original tab texts
    Private m_OriginalTabTexts As New Dictionary(Of ResultsSummaryWindowDisplayMode, String)()

    ''' <summary>
    ''' Used only in the constructor, to load the list of custom statistic functions.
    ''' </summary>
    Private m_ExportStatisticsService As ExportStatisticsService = New ExportStatisticsService()

    ''' <summary>
    ''' Row i of the statistics grid is element i of this list. GetItemCountForDisplayMode uses its
    ''' Count as that grid's row count, and the edit, sort, click and data handlers all index into
    ''' it with a data source row index.
    ''' </summary>
    Private m_CustomStatisticFunctions As List(Of CustomStatisticModel)

    ''' <summary>
    ''' A single button instance that is shared by the Name column editor of the statistics grid.
    ''' WithEvents lets StatisticOptions_Click receive its Click event.
    ''' </summary>
    Private WithEvents m_StatisticOptions As EditorButton

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The order matters. The designer components must exist before the localizer and the grids are
    ''' touched. The statistic list and the configuration must exist before any UpdateDialogState,
    ''' because the row counts and the display mode come from them.
    ''' </summary>
    Public Sub New(p_Context As RiskContext)

        MyBase.New(p_Context)

        Me.InitializeComponent()

        ' Loaded once for the lifetime of the dialog. Later changes to the custom statistics are
        ' not picked up until a new dialog is constructed.
        Me.m_CustomStatisticFunctions = Me.m_ExportStatisticsService.GetCustomeStatisticFunctions(Me.Localizer, p_Context)

        ' Assigns the backing field of the read-only auto-property DialogConfiguration, so the
        ' property is non-null for every later call.
        _DialogConfiguration = New ResultsDBDataSelectorDialogConfiguration()

        ' initialize dropdown buttons
        Me.InitializeDropDownButton(Me.DXDropDownButtonSimulation, SVGButtonImage.Simulation, Me.Localizer.ControlToolTip(Me.DXDropDownButtonSimulation, Nothing, Nothing, Nothing, Nothing), Nothing)
        Me.InitializeStandardDropDownButton(Me.DXDropDownButtonSettings, StandardDropDownButton.Settings, Nothing)
        Me.Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)

        ' localize tab captions
        For i = 0 To Me.DXTabMain.TabPages.Count - 1
            Dim tabPage = Me.DXTabMain.TabPages(i)
            ' The tabs are localized first so that the loop below caches the translated captions,
            ' not the designer text.
            Me.Localizer.SetControlText(tabPage, Nothing, Nothing, Nothing, Nothing, Nothing)
        Next

        'Cache the original text for the tabs
        For i = 0 To Me.DXTabMain.TabPages.Count - 1
            ' Casts the tab index straight to the display mode, which assumes the tab pages are
            ' ordered Inputs, Outputs, StatisticFunctions to match the enum values.
            ' DXTabMain_SelectedPageChanged relies on the same mapping.
            Dim tabMode As ResultsSummaryWindowDisplayMode = CType(i, ResultsSummaryWindowDisplayMode)
            Me.m_OriginalTabTexts(tabMode) = Me.DXTabMain.TabPages(i).Text
        Next

        ' remove icons from find panel popup menus
        DXGridUtil.RemoveIconsFromFindPanelPopups(Me.DXGridInputs, Me.BarManager)
        ' Repeated for each of the three grid controls. ApplyCustomizationsToGridView later does
        ' it again when a view is first configured.
        DXGridUtil.RemoveIconsFromFindPanelPopups(Me.DXGridOutputs, Me.BarManager)
        DXGridUtil.RemoveIconsFromFindPanelPopups(Me.DXGridStatisticFunctions, Me.BarManager)

        ' Created here so that it already exists when ConfigureGridViewSettings adds it to the
        ' statistics grid's Name editor on the first UpdateDialogState.
        Me.m_StatisticOptions = New EditorButton(ButtonPredefines.Glyph)
        Me.m_StatisticOptions.ToolTip = Localizer.MiscText("ClickToDisplayPercentiles", Nothing, Nothing, Nothing)
        SVGImages.ApplySVGButtonImage(Me.m_StatisticOptions.ImageOptions, SVGButtonImage.Options, 16)

    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Holds the state that the methods below share: DisplayMode, MultipleSimsSelectedIndex (-1
    ''' means all simulations), NumGridRows, ActiveFields and the default category or range types
    ''' used for the Category column.
    ''' </summary>
    Public ReadOnly Property DialogConfiguration As ResultsDBDataSelectorDialogConfiguration Implements IResultsDBDataSelectorDialog.DialogConfiguration

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Set the state of the dialog
    ''' </summary>
    Public Sub SetDialogState(ByRef p_Results As SimulationResults) Implements IResultsDBDataSelectorDialog.SetDialogState

        ' Stored as well as passed on, because GetSelectedInputs and GetSelectedOutputs resolve
        ' the stored keys against these results when GetDialogState is called.
        Me.m_SimResults = p_Results

        ' The simulation picker only makes sense with several runs. For example, 3 completed
        ' simulations enable it, while 1 disables it.
        If Me.m_SimResults.NumCompletedSimulations > 1 Then
            Me.DXDropDownButtonSimulation.Enabled = True
        Else
            Me.DXDropDownButtonSimulation.Enabled = False
        End If

        ' Resets to -1, the all-simulations choice, on every SetDialogState, so an index picked
        ' for earlier results is not carried over to new ones.
        Me.DialogConfiguration.MultipleSimsSelectedIndex = -1

        Me.UpdateDialogState()

    End Sub

    ''' <summary>
    ''' Builds its answer from the stored selection dictionaries, not by re-reading the grids. When
    ''' MultipleSimsSelectedIndex is -1, the input and output lists hold one entry per completed
    ''' simulation for each ticked row.
    ''' </summary>
    Public Sub GetDialogState(ByRef p_SelectedInputs As IEnumerable(Of SimulatedResult), ByRef p_SelectedOutputs As IEnumerable(Of SimulatedResult), ByRef p_SelectedStatisticFunctions As IEnumerable(Of CustomStatisticModel)) Implements IResultsDBDataSelectorDialog.GetDialogState

        p_SelectedInputs = Me.GetSelectedInputs()
        p_SelectedOutputs = Me.GetSelectedOutputs()
        p_SelectedStatisticFunctions = Me.GetSelectedStatFunctions()

    End Sub

#End Region

#Region "Public Events"

    ''' <summary>
    ''' Declared Private but bound to the interface events, so listeners can subscribe only through
    ''' an IResultsDBDataSelectorDialog reference. The argument is the index chosen in the
    ''' simulation menu, with -1 meaning all simulations.
    ''' </summary>
    Private Event ActiveSimulationChanged(ByVal newSimulationIndex As Integer) Implements IResultsDBDataSelectorDialog.ActiveSimulationChanged
    ''' <summary>
    ''' Carries the mode derived from the newly selected tab. This dialog does not change
    ''' DialogConfiguration.DisplayMode itself.
    ''' </summary>
    Private Event DisplayModeChanged(ByVal displayMode As ResultsSummaryWindowDisplayMode) Implements IResultsDBDataSelectorDialog.DisplayModeChanged
    ''' <summary>
    ''' Raised only when the options button is clicked on the Percentiles statistic.
    ''' </summary>
    Private Event DisplayPercentileDefaultsDialog() Implements IResultsDBDataSelectorDialog.DisplayPercentileDefaultsDialog

#End Region

#Region "IResultsDBDataSelectorDialog Implementation"

    ''' <summary>
    ''' Refreshes the grid for the current DialogConfiguration.DisplayMode and is also exposed
    ''' through the interface. The steps are ordered: grid options first, then the data source
    ''' (which builds the columns the first time), then best-fit, which needs columns and rows, and
    ''' finally the tab warnings.
    ''' </summary>
    Private Sub UpdateDialogState() Implements IResultsDBDataSelectorDialog.UpdateDialogState

        ' A call that arrives while another refresh is running, or while the active view has an
        ' async operation in progress, returns without doing anything. In that case NumGridRows
        ' keeps its previous value.
        If Not m_PreventEvents AndAlso Not Me.GetActiveGridView.IsAsyncInProgress Then
            Try
                Me.m_PreventEvents = True

                Dim config = Me.DialogConfiguration

                Dim displayMode = config.DisplayMode

                ' Caps the grid size. For example, 2,500,000 outputs give a 1,000,000-row grid,
                ' and items past that row are not shown.
                Dim maxRowCount As Integer = 1000000

                ' The item count comes from Context.SimulationResults, or from the custom
                ' statistic list on the statistics tab.
                Dim rowCount = Math.Min(Me.GetItemCountForDisplayMode(displayMode), maxRowCount)

                Dim gridView As GridView = Me.GetActiveGridView()

                ' Each mode has its own field collection. These fields drive column creation,
                ' captions and the order of visible columns.
                Dim fields As RiskFieldInfoCollection = config.GetFieldsByDisplayMode(displayMode)

                ConfigureGridViewOptions(gridView)

                UpdateGridDataSource(gridView, fields, rowCount)

                AdjustColumnLayout(gridView)

                UpdateTabWarnings(Me.DXTabMain, displayMode)

                ' Records the capped count, so NumGridRows matches the grid's row count rather
                ' than the raw item count.
                Me.DialogConfiguration.NumGridRows = rowCount

            Catch ex As Exception
                ' Rethrows the exception unchanged. The Finally block still clears the guard, so a
                ' failed refresh does not leave the handlers blocked.
                Throw

            Finally
                Me.m_PreventEvents = False
            End Try
        End If

    End Sub

#End Region

#Region "Grid Setup Methods"

    ''' <summary>
    ''' Gets the item count for a given display mode.
    ''' </summary>
    ''' <param name="displayMode">The display mode.</param>
    ''' <returns>The item count.</returns>
    Private Function GetItemCountForDisplayMode(displayMode As ResultsSummaryWindowDisplayMode) As Integer

        ' Each mode's count is the number of rows that its CustomUnboundColumnData handler can
        ' resolve.
        Select Case displayMode
            Case ResultsSummaryWindowDisplayMode.Inputs
                Return Me.Context.SimulationResults.NumInputsWithSavedSamples
            Case ResultsSummaryWindowDisplayMode.Outputs
                Return Me.Context.SimulationResults.NumOutputs
            Case ResultsSummaryWindowDisplayMode.StatisticFunctions
                Return Me.m_CustomStatisticFunctions.Count
            Case Else
                ' Any other mode is rejected here. GetActiveGridView returns Nothing for such a
                ' mode.
                Throw New ArgumentOutOfRangeException("displayMode", "Unsupported display mode.")
        End Select

    End Function

    ''' <summary>
    ''' Configures the options for the given GridView.
    ''' </summary>
    ''' <param name="gridView">The GridView to configure.</param>
    Private Sub ConfigureGridViewOptions(gridView As GridView)
        ' Re-run on each input or output selection change as well as on each refresh, so these
        ' settings are reapplied every time.
        With gridView
            .OptionsView.ShowColumnHeaders = True
            .OptionsView.ShowGroupPanel = False
            ' The statistics grid must be editable and must show editor buttons at all times. That
            ' lets the options button in the Name cell be clicked without first entering edit
            ' mode. Width fitting is left to AdjustColumnLayout.
            If gridView Is Me.DXGridViewStatisticFunctions Then
                .OptionsView.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
                .OptionsBehavior.Editable = True
                .OptionsView.ColumnAutoWidth = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' Updates the data source for the specified grid view with the given fields and row count.
    ''' If the data source is not initialized, creates and applies customizations to the grid view.
    ''' </summary>
    ''' <param name="gridView">The grid view to update.</param>
    ''' <param name="fields">The collection of risk field information.</param>
    ''' <param name="rowCount">The number of rows to display.</param>
    Private Sub UpdateGridDataSource(gridView As GridView, fields As RiskFieldInfoCollection, rowCount As Integer)
        Try
            ' Check if initialization is needed
            If gridView.DataSource Is Nothing Then
                ' A view with no data source yet is treated as uninitialized. Its columns are
                ' created once here, and later refreshes only resize the view and update its
                ' columns.
                ApplyCustomizationsToGridView(gridView, fields)
            End If

            ' Always add this event handler
            RemoveHandler gridView.PopupMenuShowing, AddressOf Me.GridView_PopupMenuShowing
            ' Removing the handler before adding it keeps repeated refreshes from stacking
            ' duplicate handlers on the same view.
            AddHandler gridView.PopupMenuShowing, AddressOf Me.GridView_PopupMenuShowing

            ' Configure the underlying data source
            Dim unboundSource = TryCast(gridView.GridControl.DataSource, UnboundSource)
            ' The UnboundSource only supplies a row count. Every cell value is requested through
            ' the view's CustomUnboundColumnData event. The source is reused once it is attached.
            If unboundSource Is Nothing Then
                unboundSource = New UnboundSource()
                gridView.GridControl.DataSource = unboundSource
            End If
            ' For example, 40 outputs give 40 rows, numbered 0 to 39, and these numbers arrive in
            ' the handlers as ListSourceRowIndex.
            unboundSource.SetRowCount(rowCount)

            'ensure we do not accidently combine rows
            gridView.OptionsView.AllowCellMerge = False

            ' update column captions, visible index
            UpdateColumnProperties(gridView, fields)
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Updates the properties of the grid columns, such as captions and visible indices,
    ''' based on the provided grid view and field information.
    ''' </summary>
    ''' <param name="gridView">The GridView containing the columns to update.</param>
    ''' <param name="fields">The collection of field information.</param>
    Private Sub UpdateColumnProperties(gridView As GridView, fields As RiskFieldInfoCollection)
        ' Ungrouped, visible fields are placed at consecutive visible positions starting at 2, in
        ' GroupIndex order. Grouped and hidden fields get no position.
        Dim visibleIndex As Integer = 2
        ' For example, fields with GroupIndex 0, 1 and 2, none grouped and all visible, land at
        ' visible indexes 2, 3 and 4.
        For Each fieldInfo In fields.OrderBy(Function(x) x.GroupIndex)
            Dim existingColumn = gridView.Columns.ColumnByFieldName(fieldInfo.Name)
            If existingColumn IsNot Nothing Then
                With existingColumn
                    ' Copies the caption and the other field settings onto the column that already
                    ' exists. Fields without a matching column are skipped.
                    DXGridUtil.UpdateUnboundGridColumnProperties(existingColumn, fieldInfo)
                    ' Ensure columns are in the correct order
                    If Not fieldInfo.GroupEnabled AndAlso fieldInfo.Visible Then
                        ' A column currently sitting before its target slot is hidden before it is
                        ' given the target VisibleIndex.
                        If visibleIndex > .VisibleIndex Then
                            .Visible = False
                        End If
                        .VisibleIndex = visibleIndex
                        visibleIndex += 1
                    End If
                End With
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adjusts the layout of the columns based on the display mode.
    ''' </summary>
    ''' <param name="gridView">The GridView to adjust.</param>
    Private Sub AdjustColumnLayout(gridView As GridView)
        ' Chooses the column that best-fit treats as its base. It prefers Function, then Name, and
        ' otherwise takes the last visible column.
        Dim baseColumnFieldName As String = "Name"

        If gridView.VisibleColumns.Any(Function(x) x.FieldName = "Function") Then
            baseColumnFieldName = "Function"
        ElseIf gridView.VisibleColumns.Any(Function(x) x.FieldName = "Name") Then
            baseColumnFieldName = "Name"
        Else
            baseColumnFieldName = gridView.VisibleColumns.Last.FieldName
        End If

        DXGridUtil.ApplyBestFit(gridView, GridBestFitMode.Fast, -1, baseColumnFieldName, 0, 300)
    End Sub

    ''' <summary>
    ''' Runs once per view, when the view has no data source. It applies the shared checkbox
    ''' defaults, then the view settings, then recreates the columns from the field list.
    ''' </summary>
    Private Sub ApplyCustomizationsToGridView(ByRef p_GridView As GridView, p_Fields As RiskFieldInfoCollection)

        ' apply Check Selector to First Column
        Dim savedGridView = p_GridView

        ' Applies the shared checkbox-grid defaults from Utilities before this dialog's own
        ' settings, so the settings applied below take precedence.
        Utilities.ApplyGridViewWithCheckboxesDefaults(Me.Context, p_GridView, True, False, True, True, True, True)

        DXGridUtil.RemoveIconsFromFindPanelPopups(savedGridView.GridControl, Me.BarManager)

        'Perform the initial configuration for this view
        ConfigureGridViewSettings(p_GridView, p_Fields)

        ' initialize grid for unbound/group rows
        savedGridView.GridControl.ForceInitialize()

        ' remove initial columns
        savedGridView.Columns.Clear()

        ' The initial columns are cleared only after ForceInitialize, and the new ones are added
        ' inside BeginUpdate and EndUpdate, so the grid lays itself out once instead of once per
        ' added column.
        savedGridView.GridControl.BeginUpdate()

        InitializeGridColumns(p_GridView, p_Fields)

        savedGridView.GridControl.EndUpdate()

    End Sub

    ''' <summary>
    ''' Sets up the view so that selection is made through the checkbox column. Ticking a row
    ''' changes the view's selection, which raises SelectionChanged, and the dialog records its
    ''' state from there.
    ''' </summary>
    Private Sub ConfigureGridViewSettings(gridView As GridView, fields As RiskFieldInfoCollection)
        With gridView
            .ViewCaption = fields.Caption
            .OptionsSelection.MultiSelect = True
            ' In CheckBoxRowSelect mode, the selected rows are exactly the ticked rows, so
            ' GetSelectedRows and SelectedRowsCount reflect the checkboxes.
            .OptionsSelection.MultiSelectMode = GridMultiSelectMode.CheckBoxRowSelect
            .OptionsSelection.ShowCheckBoxSelectorInGroupRow = DefaultBoolean.True
            .FocusRectStyle = DrawFocusRectStyle.CellFocus
            ' Hides the select-all box in the column header, so rows can only be ticked one at a
            ' time or through group rows.
            .OptionsSelection.ShowCheckBoxSelectorInColumnHeader = DefaultBoolean.False
            If gridView Is Me.DXGridViewStatisticFunctions Then
                ' This editor is registered under the name "Name" because
                ' DXGridViewStatisticFunctions_CustomNodeCellEdit looks it up by the column field
                ' name. Renaming either one breaks the lookup.
                Dim nameSideButtonEdit As New RepositoryItemButtonEdit()
                nameSideButtonEdit.Name = "Name"
                With nameSideButtonEdit
                    .Buttons.Clear()
                    .Buttons.Add(m_StatisticOptions)
                    ' Only the button responds, and the statistic's name text cannot be typed
                    ' over.
                    .TextEditStyle = TextEditStyles.DisableTextEditor
                End With
                .GridControl.RepositoryItems.Add(nameSideButtonEdit)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Adds one unbound column per field, in field order. visibleIndex counts every field,
    ''' including hidden ones, so the Name column is placed at its position in the field list.
    ''' </summary>
    Private Sub InitializeGridColumns(gridView As GridView, fields As RiskFieldInfoCollection)
        Dim visibleIndex As Integer = 0
        For Each fieldInfo In fields
            Dim addedColumn = DXGridUtil.AddUnboundGridColumn(gridView, fieldInfo, True)
            ' FormatType None leaves values unformatted. Numbers therefore appear as the raw
            ' doubles returned by GetSimResultPropertyValue, and the not-available text appears as
            ' is.
            addedColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.None
            addedColumn.Visible = fieldInfo.Visible
            If addedColumn.FieldName = "Name" Then
                addedColumn.VisibleIndex = visibleIndex
            ElseIf addedColumn.FieldName = "Worksheet" AndAlso gridView Is Me.DXGridViewStatisticFunctions Then
                ' A custom sort mode routes the ordering of this column through
                ' DXGridViewStatisticFunctions_CustomColumnSort, which puts the Statistical
                ' category first.
                addedColumn.SortMode = ColumnSortMode.Custom
                addedColumn.SortOrder = ColumnSortOrder.Ascending
            End If
            visibleIndex += 1
        Next
    End Sub

#End Region

#Region "Selection Helper Methods"

    Private Sub ClearAllSelections()
        Dim allGridViews() As GridView = {DXGridViewInputs, DXGridViewOutputs, DXGridViewStatisticFunctions}

        Try
            Me.m_InputsSelectedStates.Clear()
            Me.m_OutputsSelectedStates.Clear()
            Me.m_StatisticFunctionsSelectedStates.Clear()

            For Each gridView In allGridViews
                gridView.OptionsBehavior.Editable = False
                gridView.BeginUpdate()
                gridView.BeginSelection()
                gridView.ClearSelection()
                gridView.EndSelection()
            Next

            Me.m_StatFunctionsInitialized = False

        Catch ex As Exception
            'Do not prevent tab from activating
        Finally
            For Each gridView In allGridViews
                gridView.EndUpdate()
                gridView.OptionsBehavior.Editable = True
            Next
        End Try

    End Sub

    Private Sub RestoreSelections(gridView As GridView, selectedStates As Dictionary(Of Integer, Boolean))
        Try
            gridView.BeginSelection()
            gridView.ClearSelection()
            For Each kvp In selectedStates
                If kvp.Value Then
                    Dim kvpRowHandle As Integer = gridView.GetRowHandle(kvp.Key)
                    If kvpRowHandle <> Integer.MinValue Then
                        'Restore a selection only if it is in the updated grid (otherwise
                        'an exception will be thrown).
                        gridView.SelectRow(kvpRowHandle)
                    End If
                End If
            Next
            gridView.EndSelection()
        Catch ex As Exception
            'Do not block additional actions
        End Try
    End Sub


    Private Function GetSelectedItems(gridView As GridView, displayMode As ResultsSummaryWindowDisplayMode) As Dictionary(Of Integer, Boolean)
        Dim selectionDictionary As New Dictionary(Of Integer, Boolean)()
        For gridHandleIndex As Integer = 0 To gridView.RowCount - 1
            Dim selected = gridView.IsRowSelected(gridHandleIndex)
            Dim dataIndex = GetDataIndexFromGridViewRow(gridView, gridHandleIndex, displayMode)
            selectionDictionary(dataIndex) = selected
        Next
        Return selectionDictionary
    End Function

    Private Function GetDataIndexFromGridViewRow(gridView As GridView,
                                                 rowHandle As Integer,
                                                 displayMode As ResultsSummaryWindowDisplayMode) As Integer

        If gridView.IsGroupRow(rowHandle) Then
            'Rows in the group item should always be shown as unchecked.  
            Return -1
        Else
            Return gridView.GetDataSourceRowIndex(rowHandle)
        End If
    End Function

    Private Sub UpdateSelectedStates(gridView As GridView, displayMode As ResultsSummaryWindowDisplayMode)
        Dim selectionDictionary = Me.GetSelectedStatesForDisplayMode(displayMode)
        selectionDictionary.Clear()

        Dim gridViewSelectedRows As Integer() = gridView.GetSelectedRows()

        For Each rowHandle In gridViewSelectedRows

            If Not gridView.IsGroupRow(rowHandle) Then
                'Only add rows if they resolve to a data row in the gridview.
                Dim dataIndex = gridView.GetDataSourceRowIndex(rowHandle)
                selectionDictionary(dataIndex) = True
            End If

        Next

    End Sub

    Private Sub SelectAllStatisticFunctions()

        Try
            If Me.DXGridViewStatisticFunctions IsNot Nothing AndAlso Me.DXGridViewStatisticFunctions.RowCount > 0 Then
                Me.DXGridViewStatisticFunctions.BeginSelection()
                Me.DXGridViewStatisticFunctions.ClearSelection()
                For gridHandleIndex As Integer = 0 To Me.DXGridViewStatisticFunctions.RowCount - 1
                    If Not Me.DXGridViewStatisticFunctions.IsGroupRow(gridHandleIndex) Then
                        Me.DXGridViewStatisticFunctions.SelectRow(gridHandleIndex)
                    End If
                Next
                Me.DXGridViewStatisticFunctions.EndSelection()
                Me.UpdateSelectedStates(Me.DXGridViewStatisticFunctions, ResultsSummaryWindowDisplayMode.StatisticFunctions)
            End If

        Catch ex As Exception
            'Do not block other processes
        End Try

    End Sub

#End Region

#Region "Event Handlers"

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Me.Context.DisplayHelp(HelpContext.UserGuide_ChartDB_Settings)
    End Sub

    ''' <summary>
    ''' Sets DialogResult to None when validation fails, which keeps the dialog open so the user can
    ''' change the selection.
    ''' </summary>
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)

        Me.DialogResult = If(Me.Validate(), System.Windows.Forms.DialogResult.OK, System.Windows.Forms.DialogResult.None)
    End Sub

    ''' <summary>
    ''' Enforces two rules in order. Any selected statistic in the sensitivity group requires at
    ''' least one selected output. Then at least one input or output must be selected. For example,
    ''' one sensitivity statistic with two inputs fails the first rule. The row counts come from the
    ''' grids, while the statistics come from the stored dictionary.
    ''' </summary>
    Private Function Validate() As Boolean

        Dim selectedInputCount = Me.DXGridViewInputs.SelectedRowsCount
        Dim selectedOutputCount = Me.DXGridViewOutputs.SelectedRowsCount

        ' The category is matched against the localized group name, so the comparison follows the
        ' current UI language.
        If Me.GetSelectedStatFunctions.Any(Function(x) x.Category = Me.Localizer.OtherText("GroupName_Sensitivity", Nothing, Nothing, Nothing)) AndAlso selectedOutputCount = 0 Then
            Me.Context.DisplayFormError(Me, Me.Localizer.Message("NoOutputSelected", Nothing, Nothing, Nothing), Nothing, Nothing, Nothing, -1)
            Return False
        End If

        If (selectedInputCount + selectedOutputCount) = 0 Then
            Me.Context.DisplayFormError(Me, Me.Localizer.Message("NoInputOutputSelected", Nothing, Nothing, Nothing), Nothing, Nothing, Nothing, -1)
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' After an input selection changes, the stored state is rebuilt and the warnings are
    ''' recomputed. The statistics grid is then reconfigured and refreshed so that it redraws
    ''' against the new selection.
    ''' </summary>
    Private Sub DXGridViewInputs_SelectionChanged(ByVal sender As Object, ByVal e As DevExpress.Data.SelectionChangedEventArgs) Handles DXGridViewInputs.SelectionChanged
        If Not Me.m_PreventEvents Then
            Me.UpdateSelectedStates(Me.DXGridViewInputs, ResultsSummaryWindowDisplayMode.Inputs)
            Me.UpdateTabWarnings(Me.DXTabMain, Me.DialogConfiguration.DisplayMode)
            Me.ConfigureGridViewOptions(Me.DXGridViewStatisticFunctions)
            Me.DXGridViewStatisticFunctions.RefreshData()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the inputs handler for the outputs grid. The outputs selection is also what the
    ''' sensitivity check in Validate depends on.
    ''' </summary>
    Private Sub DXGridViewOutputs_SelectionChanged(ByVal sender As Object, ByVal e As DevExpress.Data.SelectionChangedEventArgs) Handles DXGridViewOutputs.SelectionChanged
        If Not Me.m_PreventEvents Then
            Me.UpdateSelectedStates(Me.DXGridViewOutputs, ResultsSummaryWindowDisplayMode.Outputs)
            Me.UpdateTabWarnings(Me.DXTabMain, Me.DialogConfiguration.DisplayMode)
            Me.ConfigureGridViewOptions(Me.DXGridViewStatisticFunctions)
            Me.DXGridViewStatisticFunctions.RefreshData()
        End If
    End Sub

    ''' <summary>
    ''' Only records the statistics selection and refreshes the warnings. The other grids do not
    ''' depend on it.
    ''' </summary>
    Private Sub DXGridViewStatisticFunctions_SelectionChanged(ByVal sender As Object, ByVal e As DevExpress.Data.SelectionChangedEventArgs) Handles DXGridViewStatisticFunctions.SelectionChanged
        If Not Me.m_PreventEvents Then
            Me.UpdateSelectedStates(Me.DXGridViewStatisticFunctions, ResultsSummaryWindowDisplayMode.StatisticFunctions)
            Me.UpdateTabWarnings(Me.DXTabMain, Me.DialogConfiguration.DisplayMode)
        End If

    End Sub

    Private Sub ClearStatisticFunctionsSelections()
        If Me.DXGridViewStatisticFunctions IsNot Nothing Then
            Me.DXGridViewStatisticFunctions.BeginSelection()
            Me.DXGridViewStatisticFunctions.ClearSelection()
            Me.m_StatisticFunctionsSelectedStates.Clear()
            Me.DXGridViewStatisticFunctions.EndSelection()
        End If
    End Sub


    ''' <summary>
    ''' Closes any open column-customization forms on all three views, then reports the new mode
    ''' derived from the tab index. DialogConfiguration.DisplayMode is not changed here, and only
    ''' the event carries the new mode.
    ''' </summary>
    Private Sub DXTabMain_SelectedPageChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles DXTabMain.SelectedPageChanged
        If Not Me.m_PreventEvents Then

            For Each view In New GridView() {Me.DXGridViewInputs, Me.DXGridViewOutputs, Me.DXGridViewStatisticFunctions}
                view.HideCustomization()
            Next

            Dim displayMode = CType(Me.DXTabMain.SelectedTabPageIndex, ResultsSummaryWindowDisplayMode)

            RaiseEvent DisplayModeChanged(displayMode)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the simulation menu each time it opens. For example, 3 simulation names produce
    ''' items tagged -1 (All simulations), 0, 1 and 2. BeginGroup on item 0 draws a separator after
    ''' the All entry, and the check mark follows MultipleSimsSelectedIndex.
    ''' </summary>
    Private Sub DXDropDownButtonSimulation_ShowDropDownControl(sender As Object, e As DevExpress.XtraEditors.ShowDropDownControlEventArgs) Handles DXDropDownButtonSimulation.ShowDropDownControl
        Dim simNames As String() = Me.Context.SimulationResults.SimulationNames(1000)

        If simNames IsNot Nothing Then

            Dim dropDownButton = DirectCast(sender, DevExpress.XtraEditors.DropDownButton)
            Dim dxmenu = DirectCast(dropDownButton.DropDownControl, DXPopupMenu)

            dxmenu.Items.Clear()

            For i = -1 To simNames.Count - 1

                dxmenu.Items.Add(New DXMenuCheckItem(If(i = -1,
                                                        Me.Localizer.MenuItemText(dropDownButton, "AllSimulations", Nothing, Nothing, Nothing),
                                                        simNames(i)),
                                                        Me.DialogConfiguration.MultipleSimsSelectedIndex = i,
                                                        Nothing,
                                                        Sub(s, ea)
                                                            ' Reads the index back from the Tag set when the
                                                            ' item was created, rather than from the loop
                                                            ' variable.
                                                            Dim index As Integer = CInt(CType(s, DXMenuCheckItem).Tag)
                                                            Me.DialogConfiguration.MultipleSimsSelectedIndex = index
                                                            ' Only a specific simulation updates
                                                            ' m_DisplaySimulationIndex. Choosing All afterwards
                                                            ' therefore keeps the grids showing the last
                                                            ' specific simulation, because
                                                            ' GetSimulationResultByFullIndex falls back to that
                                                            ' index when the selected index is negative.
                                                            If index >= 0 Then
                                                                Me.m_DisplaySimulationIndex = index
                                                            End If

                                                            ' Raised for both a specific simulation and All
                                                            ' (-1).
                                                            RaiseEvent ActiveSimulationChanged(index)
                                                        End Sub) With {.Tag = i, .BeginGroup = (i = 0)})
            Next

        End If
    End Sub

    ''' <summary>
    ''' Rebuilt on every open from the active field collection. It offers a group-by submenu,
    ''' collapse and expand items, and a find-panel toggle.
    ''' </summary>
    Private Sub DXDropDownButtonSettings_ShowDropDownControl(sender As Object, e As DevExpress.XtraEditors.ShowDropDownControlEventArgs) Handles DXDropDownButtonSettings.ShowDropDownControl

        Dim dxmenu = DirectCast(DirectCast(sender, DevExpress.XtraEditors.DropDownButton).DropDownControl, DXPopupMenu)

        dxmenu.Items.Clear()

        'get fields
        Dim fields As RiskFieldInfoCollection = Me.DialogConfiguration.ActiveFields
        Dim displayMode = Me.DialogConfiguration.DisplayMode

        Dim groupSubMenu = DXPopupMenuUtil.AddSubMenu(dxmenu, RiskTable.SettingsMenu(Me.Context, RiskTableSettingsMenu.GroupRowsBy, Nothing, Nothing, Nothing), fields.AllowGroup, True, Nothing)

        For Each groupField In fields.GroupFields
            ' Each group field becomes a check item whose state is GroupEnabled.
            DXPopupMenuUtil.AddCheckMenuItem(groupSubMenu, groupField.Caption, Sub()
                                                                                   groupField.GroupEnabled = Not groupField.GroupEnabled
                                                                                   ' Reruns the refresh because UpdateColumnProperties
                                                                                   ' skips grouped fields when it assigns visible
                                                                                   ' positions.
                                                                                   Me.UpdateDialogState()
                                                                               End Sub, groupField.GroupEnabled, groupField.Visible, False, Nothing, Nothing)
        Next

        ' The lambdas call GetActiveGridView when clicked, not when the menu is built, so they act
        ' on the tab that is active at click time.
        DXPopupMenuUtil.AddMenuItem(dxmenu, RiskTable.SettingsMenu(Me.Context, RiskTableSettingsMenu.Collapse, Nothing, Nothing, Nothing), Sub() GetActiveGridView.CollapseAllGroups(), fields.AllowGroup, False, Nothing, Nothing)
        DXPopupMenuUtil.AddMenuItem(dxmenu, RiskTable.SettingsMenu(Me.Context, RiskTableSettingsMenu.Expand, Nothing, Nothing, Nothing), Sub() GetActiveGridView.ExpandAllGroups(), fields.AllowGroup, False, Nothing, Nothing)
        DXPopupMenuUtil.AddCheckMenuItem(dxmenu, RiskTable.SettingsMenu(Me.Context, RiskTableSettingsMenu.Find, Nothing, Nothing, Nothing), Sub()

                                                                                                                                          ' Toggles the find panel. The view is focused before
                                                                                                                                          ' the panel is shown so that it opens on the visible
                                                                                                                                          ' grid.
                                                                                                                                          Dim gv As GridView = Me.GetActiveGridView()

                                                                                                                                          If gv.IsFindPanelVisible Then
                                                                                                                                              gv.HideFindPanel()
                                                                                                                                          Else
                                                                                                                                              gv.Focus()
                                                                                                                                              gv.ShowFindPanel()
                                                                                                                                          End If
                                                                                                                                      End Sub,
                               Me.GetActiveGridView().IsFindPanelVisible,
                               Me.GetActiveGridView().OptionsFind.AllowFindPanel,
                               displayMode = ResultsSummaryWindowDisplayMode.StatisticFunctions,
                               Nothing,
                               Nothing)

    End Sub

    ''' <summary>
    ''' Decides the editor for each Name cell. Statistics with options get the button editor
    ''' registered under "Name", and all others get Nothing, which means the default editor.
    ''' </summary>
    Private Sub DXGridViewStatisticFunctions_CustomNodeCellEdit(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventArgs) Handles DXGridViewStatisticFunctions.CustomRowCellEdit

        If e.Column IsNot Nothing AndAlso e.Column.FieldName = "Name" Then
            Dim statGridView As GridView = DirectCast(sender, GridView)
            ' The row handle is mapped to a data source index, which is a position in
            ' m_CustomStatisticFunctions. This keeps sorting and grouping from shifting the
            ' lookup.
            Dim customStat As CustomStatisticModel = Me.m_CustomStatisticFunctions(statGridView.GetDataSourceRowIndex(e.RowHandle))

            e.RepositoryItem = If(customStat.HasOptions, statGridView.GridControl.RepositoryItems(e.Column.FieldName), Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Together with the editor choice above, this lets an editor open only on statistics that have
    ''' options. Rows without options stay read-only even though the view is editable.
    ''' </summary>
    Private Sub DXGridViewStatisticFunctions_ShowingEditor(sender As Object, e As CancelEventArgs) Handles DXGridViewStatisticFunctions.ShowingEditor
        Dim statGridView As GridView = DirectCast(sender, GridView)
        Dim customStat As CustomStatisticModel = Me.m_CustomStatisticFunctions(statGridView.GetFocusedDataSourceRowIndex())

        e.Cancel = If(customStat.HasOptions, False, True)
    End Sub

    ''' <summary>
    ''' Acts only when the focused cell is the Name column of a data row, and only for the
    ''' Percentiles statistic. Other statistic ids do nothing. Exceptions are swallowed so that a
    ''' failed click does not disrupt the dialog.
    ''' </summary>
    Private Sub StatisticOptions_Click(sender As Object, e As EventArgs) Handles m_StatisticOptions.Click

        Try

            Dim gridView As GridView = Me.GetActiveGridView()
            If gridView.FocusedColumn.FieldName = "Name" AndAlso gridView.IsDataRow(gridView.FocusedRowHandle) Then
                Dim customStat As CustomStatisticModel = Me.m_CustomStatisticFunctions(gridView.GetFocusedDataSourceRowIndex())

                Select Case customStat.Id
                    Case RiskStatisticType.Percentiles
                        RaiseEvent DisplayPercentileDefaultsDialog()
                End Select
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Orders the Worksheet column of the statistics grid, which shows each statistic's category.
    ''' For example, in ascending order "Statistical" against "Sensitivity" gives -1, so the
    ''' Statistical row comes first. Two non-Statistical categories compare case-insensitively by
    ''' ordinal value.
    ''' </summary>
    Private Sub DXGridViewStatisticFunctions_CustomColumnSort(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnSortEventArgs) Handles DXGridViewStatisticFunctions.CustomColumnSort
        If TypeOf sender Is GridView Then
            If e.Column.FieldName = "Worksheet" Then
                Try
                    ' Get the row indices of the two rows being compared.
                    Dim showAtTopIndex = e.ListSourceRowIndex1
                    ' These are list source indices, meaning positions in
                    ' m_CustomStatisticFunctions, not display row handles.
                    Dim showAtBottomIndex = e.ListSourceRowIndex2

                    ' Check that both indices are in range.
                    If showAtTopIndex >= 0 AndAlso showAtTopIndex < Me.m_CustomStatisticFunctions.Count AndAlso showAtBottomIndex >= 0 AndAlso showAtBottomIndex < Me.m_CustomStatisticFunctions.Count Then

                        ' The actual sort logic to be applied.
                        Dim category1 = Me.m_CustomStatisticFunctions(showAtTopIndex).Category
                        Dim category2 = Me.m_CustomStatisticFunctions(showAtBottomIndex).Category

                        If category1 = "Statistical" AndAlso category2 <> "Statistical" Then
                            e.Result = If(e.SortOrder = DevExpress.Data.ColumnSortOrder.Descending, 1, -1)
                            e.Handled = True ' do not perform default sorting
                        ElseIf category2 = "Statistical" AndAlso category1 <> "Statistical" Then
                            e.Result = If(e.SortOrder = DevExpress.Data.ColumnSortOrder.Descending, -1, 1)
                            e.Handled = True ' do not perform default sorting
                        Else
                            e.Result = String.Compare(category1, category2, StringComparison.OrdinalIgnoreCase)
                            e.Handled = True ' do not perform default sorting
                        End If
                    End If
                Catch ex As Exception
                    ' Do not block subsequent sorting
                End Try
            End If
        End If
    End Sub

    Private Sub DXGridViewStatisticFunctions_CustomDrawColumnHeader(sender As Object, e As ColumnHeaderCustomDrawEventArgs) Handles DXGridViewStatisticFunctions.CustomDrawColumnHeader
        ' DX$CheckboxSelectorColumn is the field name the grid uses for the checkbox selector
        ' column. Clearing its caption leaves that header without text.
        If e.Column IsNot Nothing AndAlso e.Column.FieldName = "DX$CheckboxSelectorColumn" Then
            'Remove text associated with checkbox selector column
            e.Info.Caption = String.Empty
        End If
    End Sub
    Private Sub DXGridViewInputs_CustomDrawColumnHeader(sender As Object, e As ColumnHeaderCustomDrawEventArgs) Handles DXGridViewInputs.CustomDrawColumnHeader, DXGridViewStatisticFunctions.CustomDrawColumnHeader
        If e.Column IsNot Nothing AndAlso e.Column.FieldName = "DX$CheckboxSelectorColumn" Then
            'Remove text associated with checkbox selector column
            e.Info.Caption = String.Empty
        End If
    End Sub
    Private Sub DXGridViewOutputs_CustomDrawColumnHeader(sender As Object, e As ColumnHeaderCustomDrawEventArgs) Handles DXGridViewOutputs.CustomDrawColumnHeader, DXGridViewStatisticFunctions.CustomDrawColumnHeader
        If e.Column IsNot Nothing AndAlso e.Column.FieldName = "DX$CheckboxSelectorColumn" Then
            'Remove text associated with checkbox selector column
            e.Info.Caption = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Suppresses every grid context menu on the views it is attached to. UpdateGridDataSource
    ''' attaches it on each refresh of the active view.
    ''' </summary>
    Private Sub GridView_PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs)
        e.Allow = False
    End Sub

    ''' <summary>
    ''' Supplies statistic cell values on demand, only for visible columns. Worksheet deliberately
    ''' shows the category as well, which is the value the custom sort above compares. Other field
    ''' names leave the cell empty.
    ''' </summary>
    Private Sub DXGridViewStatisticFunctions_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewStatisticFunctions.CustomUnboundColumnData

        If e.IsGetData AndAlso e.Column.Visible Then

            ' ListSourceRowIndex is used directly as the list position, which matches the row
            ' count set from m_CustomStatisticFunctions.Count.
            Dim customStat As CustomStatisticModel = Me.m_CustomStatisticFunctions(e.ListSourceRowIndex)

            If customStat IsNot Nothing Then
                With customStat
                    Select Case e.Column.FieldName
                        Case "Category"
                            e.Value = customStat.Category
                        Case "Name"
                            e.Value = customStat.Name
                        Case "Worksheet"
                            e.Value = customStat.Category
                        Case "Target"
                            e.Value = customStat.Target
                    End Select
                End With
            End If

        End If

    End Sub

    ''' <summary>
    ''' The inputs grid is numbered from 0, but GetSimulationResultByFullIndex puts inputs after all
    ''' outputs, so NumOutputs is added. For example, with 5 outputs, input row 2 becomes full index
    ''' 7, which resolves to input 7 - 5 = 2.
    ''' </summary>
    Private Sub DXGridViewInputs_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewInputs.CustomUnboundColumnData

        If e.IsGetData AndAlso e.Column.Visible Then

            Dim indexBasedOnGridPaire As Integer = 1
            Dim resultsOffset = Me.Context.SimulationResults.NumOutputs * indexBasedOnGridPaire
            Dim indexIncludingOffset = e.ListSourceRowIndex + resultsOffset

            Dim customResult As SimulatedResult = Me.GetSimulationResultByFullIndex(Me.Context.SimulationResults, indexIncludingOffset, Me.DialogConfiguration.MultipleSimsSelectedIndex)

            If customResult IsNot Nothing Then
                ' If no result is found, the value is not set and the cell stays blank.
                e.Value = Me.GetSimResultPropertyValue(e.Column, customResult)
            End If

        End If

    End Sub

    Private Sub DXGridViewOutputs_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewOutputs.CustomUnboundColumnData
        If e.IsGetData AndAlso e.Column.Visible Then
            ' Output rows need no offset, because outputs occupy full indices 0 to NumOutputs - 1.
            Dim customResult As SimulatedResult = Me.GetSimulationResultByFullIndex(Me.Context.SimulationResults, e.ListSourceRowIndex, Me.DialogConfiguration.MultipleSimsSelectedIndex)
            If customResult IsNot Nothing Then
                e.Value = Me.GetSimResultPropertyValue(e.Column, customResult)
            End If
        End If
    End Sub

#End Region

#Region "Helper Methods"

    Private Function GetSimulatedResultByIndex(dataIndex As Integer, displayMode As ResultsSummaryWindowDisplayMode, Optional simIndex As Integer = -1) As SimulatedResult
        Select Case displayMode
            Case ResultsSummaryWindowDisplayMode.Inputs
                Return Me.m_SimResults.SimulatedInputResult(dataIndex, If(simIndex = -1, 0, simIndex))
            Case ResultsSummaryWindowDisplayMode.Outputs
                Return Me.m_SimResults.SimulatedOutputResult(dataIndex, If(simIndex = -1, 0, simIndex))
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Converts the stored input keys into results. Keys outside the range 0 to NumInputs - 1 are
    ''' dropped. With a specific simulation, each key gives one result. With All (-1), each key
    ''' gives one result per completed simulation, so 2 ticked inputs across 3 simulations give up
    ''' to 6 results. Null results are skipped.
    ''' </summary>
    Private Function GetSelectedInputs() As List(Of SimulatedResult)
        Dim selectedItems As New List(Of SimulatedResult)()

        Dim simIndex As Integer = Me.DialogConfiguration.MultipleSimsSelectedIndex

        Dim NumSims As Integer = Me.m_SimResults.NumCompletedSimulations
        Dim NumInputs As Integer = Me.m_SimResults.NumInputsWithSavedSamples

        For Each kvp In Me.m_InputsSelectedStates
            If kvp.Value Then
                Dim i As Integer = kvp.Key

                If i >= 0 AndAlso i < NumInputs Then
                    If simIndex >= 0 Then
                        Dim selectedInput = Me.m_SimResults.SimulatedInputResult(i, simIndex)
                        If selectedInput IsNot Nothing Then selectedItems.Add(selectedInput)
                    Else
                        For simCount As Integer = 0 To NumSims - 1
                            Dim selectedInput = Me.m_SimResults.SimulatedInputResult(i, simCount)
                            If selectedInput IsNot Nothing Then selectedItems.Add(selectedInput)
                        Next
                    End If


                End If
            End If
        Next
        Return selectedItems
    End Function

    ''' <summary>
    ''' Same expansion as GetSelectedInputs, bounded by NumOutputs. For example, with simulation
    ''' index 1, each ticked output yields only its result from simulation 1.
    ''' </summary>
    Private Function GetSelectedOutputs() As List(Of SimulatedResult)
        Dim selectedItems As New List(Of SimulatedResult)()

        Dim simIndex As Integer = Me.DialogConfiguration.MultipleSimsSelectedIndex

        Dim NumSims As Integer = Me.m_SimResults.NumCompletedSimulations
        Dim NumOutputs As Integer = Me.m_SimResults.NumOutputs

        For Each kvp In Me.m_OutputsSelectedStates
            If kvp.Value Then
                Dim i As Integer = kvp.Key

                If i >= 0 AndAlso i < NumOutputs Then
                    If simIndex >= 0 Then
                        Dim selectedOutput = Me.m_SimResults.SimulatedOutputResult(i, simIndex)
                        If selectedOutput IsNot Nothing Then selectedItems.Add(selectedOutput)
                    Else
                        For simCount As Integer = 0 To NumSims - 1
                            Dim selectedOutput = Me.m_SimResults.SimulatedOutputResult(i, simCount)
                            If selectedOutput IsNot Nothing Then selectedItems.Add(selectedOutput)
                        Next
                    End If


                End If
            End If
        Next
        Return selectedItems
    End Function

    ''' <summary>
    ''' Statistics are not tied to a simulation, so each ticked, in-range key yields exactly one
    ''' model.
    ''' </summary>
    Private Function GetSelectedStatFunctions() As List(Of CustomStatisticModel)
        Dim selectedStatisticFunctions As New List(Of CustomStatisticModel)

        For Each kvp In Me.m_StatisticFunctionsSelectedStates
            If kvp.Value Then
                Dim rowindex As Integer = kvp.Key
                If rowindex >= 0 AndAlso rowindex < Me.m_CustomStatisticFunctions.Count Then
                    selectedStatisticFunctions.Add(Me.m_CustomStatisticFunctions(rowindex))
                End If
            End If
        Next

        Return selectedStatisticFunctions

    End Function

    ''' <summary>
    ''' Returns the live field instance, not a copy, so the Clear and the writes in
    ''' UpdateSelectedStates change the dialog's stored state directly.
    ''' </summary>
    Private Function GetSelectedStatesForDisplayMode(displayMode As ResultsSummaryWindowDisplayMode) As Dictionary(Of Integer, Boolean)
        Select Case displayMode
            Case ResultsSummaryWindowDisplayMode.Inputs
                Return m_InputsSelectedStates
            Case ResultsSummaryWindowDisplayMode.Outputs
                Return m_OutputsSelectedStates
            Case ResultsSummaryWindowDisplayMode.StatisticFunctions
                Return m_StatisticFunctionsSelectedStates
            Case Else
                Throw New ArgumentOutOfRangeException("DisplayMode")

        End Select
    End Function

    ''' <summary>
    ''' Gets the value of a simulation result property based on the provided grid column.
    ''' </summary>
    ''' <param name="p_GridColumn">The grid column containing the field name.</param>
    ''' <param name="p_SimResult">The simulated result object.</param>
    ''' <returns>The value of the simulation result property.</returns>
    Private Function GetSimResultPropertyValue(ByVal p_GridColumn As GridColumn, ByVal p_SimResult As SimulatedResult) As Object
        Dim value As Object
        Dim numericValue As Double = Double.NaN

        With p_SimResult
            Select Case p_GridColumn.FieldName
                Case "Status"
                    ' Builds a status list that can hold an error entry and a lock entry. It
                    ' returns Nothing when neither applies, so the cell shows nothing.
                    Dim statuses As New RiskTableStatusItemCollection
                    Dim numErrors As Integer = .Statistics.NumErrorValues
                    If Me.Context.SimulationResults.ErrorScanningEnabled AndAlso numErrors > 0 Then
                        ' Uses the singular text for one error. Otherwise the count is formatted
                        ' with N0, so 1234 appears with a culture-dependent group separator, for
                        ' example 1,234.
                        Dim errorText = If(numErrors = 1, Me.Localizer.MiscText("FunctionWithError", Nothing, Nothing, Nothing), Me.Localizer.MiscText("FunctionWithErrors", numErrors.ToString("N0"), Nothing, Nothing))
                        statuses.Add(New RiskTableStatusItem(Me.Context, RiskTableStatusItemType.Error, errorText))
                    End If

                    If Not .NativeInput Is Nothing AndAlso CType(.NativeInput, Galvator.DT.Simulation.Excel.Input).HasRiskLock Then
                        statuses.Add(New RiskTableStatusItem(Me.Context, RiskTableStatusItemType.Lock, Nothing))
                    End If

                    Return If(statuses.Count = 0, Nothing, statuses)

                Case "Workbook"
                    Return .ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.AutoWorkbook)

                Case "Category"
                    ' Outputs use their range name and inputs their category name, each under the
                    ' default type held in the configuration. An empty or null name shows the
                    ' no-category label.
                    Dim categoryName = If(.IsOutput, .OutputRangeName(Me.DialogConfiguration.DefaultOutputRangeType), .InputCategoryName(Me.DialogConfiguration.DefaultInputCategoryType))
                    Return If(String.IsNullOrEmpty(categoryName), Me.Localizer.MiscText("NoCategoryLabel", Nothing, Nothing, Nothing), categoryName)

                Case "ConvergenceTestStatus"
                    Dim convergenceLevel = .OutputConvergenceLevel
                    ' For example, 100 or more shows the converged text, 87 shows 87% (0.87
                    ' formatted as a percentage with 0 decimals), and a negative level returns the
                    ' number 0.
                    If convergenceLevel >= 100 Then
                        Return Me.Localizer.MiscText("ConvergenceOk", Nothing, Nothing, Nothing)
                    ElseIf convergenceLevel < 0 Then
                        Return 0
                    Else
                        Return FormatUtil.FormatDistributedValue(convergenceLevel / 100, 0, NumberFormatCategory.Percentage, Me.Context.Language, True, "$", False)
                    End If

                Case "Name"
                    'Need to qualify the name by worksheet here.  
                    Return .Name(True)

                Case "Worksheet"
                    Return .ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.AutoWorksheet)

                Case "Cell"
                    Return .ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.Cell)

                Case "Simulation"
                    ' Converts the 0-based simulation index to a 1-based number, so simulation 0
                    ' shows as 1.
                    Return .SimulationIndex + 1

                Case "SimulationName"
                    ' With All selected, every row shows the all-simulations text instead of the
                    ' name of the simulation it was read from.
                    If Me.DialogConfiguration.MultipleSimsSelectedIndex < 0 Then
                        Return Me.Localizer.OtherText("AllSimulationsText", Nothing, Nothing, Nothing)
                    Else
                        Return .SimulationName
                    End If

                Case "Graph"
                    ' The thumbnail is 50 pixels high scaled by the control's DPI factor (75 at a
                    ' factor of 1.5), and as wide as the column currently is.
                    Dim height As Integer = CInt(p_GridColumn.View.GridControl.ScaleFactor.Height * 50)
                    Dim size = New System.Drawing.Size(p_GridColumn.VisibleWidth, height)
                    Return .BrowseThumbnail(size)

                Case "Function"
                    Return .FormulaLocal

                Case "Minimum"
                    numericValue = .Statistics.Minimum

                Case "Maximum"
                    numericValue = .Statistics.Maximum

                Case "Mean"
                    numericValue = .Statistics.Mean

                Case "Mode"
                    numericValue = .Statistics.Mode

                Case "Median"
                    ' The median is read as the value at cumulative probability 0.5.
                    numericValue = .PtoX(0.5)

                Case "StdDeviation"
                    numericValue = .Statistics.StandardDeviation

                Case "Variance"
                    numericValue = .Statistics.Variance

                Case "Skewness"
                    numericValue = .Statistics.Skewness

                Case "Kurtosis"
                    numericValue = .Statistics.Kurtosis

                Case "Errors"
                    numericValue = .Statistics.NumErrorValues

                Case "FilteredValues"
                    numericValue = .Statistics.NumFilteredValues

                Case "LPercentile", "UPercentile"
                    ' The percentile is parsed from the column caption, taking the
                    ' cumulative-descending preference into account, so the caption text
                    ' determines which value is computed.
                    Dim percentileValue As Double = FormatUtil.UnformatPercentileLabel(p_GridColumn.Caption, Me.Context.Preferences.CumulativeDescendingPercentiles)
                    numericValue = .PtoX(percentileValue)

                Case "SixSigmaCpk"
                    ' Every Six Sigma field reads from the nullable statistics. Without them the
                    ' value is NaN, which becomes not available below.
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.Cpk)

                Case "SixSigmaZmin"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.Zmin)

                Case "SixSigmaCpm"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.Cpm)

                Case "SixSigmaLowerXBound"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.LowerXBound)

                Case "SixSigmaUpperXBound"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.UpperXBound)

                Case "SixSigmaYV"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.YV)

                Case "SixSigmaK"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.K)

                Case "SixSigmaPNCLower"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.PNCLower)

                Case "SixSigmaPNCUpper"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.PNCUpper)

                Case "SixSigmaPPMLower"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.PPMLower)

                Case "SixSigmaPPMUpper"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.PPMUpper)

                Case "SixSigmaSigmaLevel"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.SigmaLevel)

                Case "SixSigmaDPM"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.DPM)

                Case "SixSigmaZlower"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.Zlower)

                Case "SixSigmaZupper"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.Zupper)

                Case "SixSigmaCp"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.Cp)

                Case "SixSigmaCpkLower"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.CpkLower)

                Case "SixSigmaCpkUpper"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.CpkUpper)

                Case "SixSigmaPNC"
                    numericValue = If(Not .SixSigmaStatistics.HasValue, Double.NaN, .SixSigmaStatistics.Value.PNC)

            End Select
        End With

        ' NaN marks both missing values and field names this Select does not handle.
        If Double.IsNaN(numericValue) Then
            value = Me.Context.CommonString(CommonString.NotAvailable, Nothing, Nothing, Nothing)
        Else
            value = numericValue
        End If

        Return value
    End Function

    Private Function GetSelectedStatesForGridView(gridView As GridView) As Dictionary(Of Integer, Boolean)
        If gridView Is Me.DXGridViewInputs Then
            Return Me.m_InputsSelectedStates
        ElseIf gridView Is Me.DXGridViewOutputs Then
            Return Me.m_OutputsSelectedStates
        ElseIf gridView Is Me.DXGridViewStatisticFunctions Then
            Return Me.m_StatisticFunctionsSelectedStates
        Else
            Throw New ArgumentException("Invalid grid view")
        End If
    End Function

    ''' <summary>
    ''' Follows DialogConfiguration.DisplayMode and returns Nothing for any mode other than the
    ''' three tabs.
    ''' </summary>
    Private Function GetActiveGridView() As GridView

        Dim gridView As GridView = Nothing

        Select Case Me.DialogConfiguration.DisplayMode
            Case ResultsSummaryWindowDisplayMode.Inputs
                gridView = Me.DXGridViewInputs
            Case ResultsSummaryWindowDisplayMode.Outputs
                gridView = Me.DXGridViewOutputs
            Case ResultsSummaryWindowDisplayMode.StatisticFunctions
                gridView = Me.DXGridViewStatisticFunctions
        End Select

        Return gridView
    End Function

    ''' <summary>
    ''' Splits an interleaved index into an item and a simulation. With 3 simulations, simulation 1
    ''' and full index 4, the vector index is 4*3+1 = 13, the simulation is 13 mod 3 = 1 and the
    ''' data index is (13-1)/3 = 4. With 3 outputs, that is input 1 of simulation 1. A negative
    ''' simulation treats the full index as already interleaved.
    ''' </summary>
    Friend Function GetSimulationResultReferenceByFullIndex(ByRef p_Results As SimulationResults, p_FullIndex As Integer, Optional p_SelectedSimulation As Integer = -1) As SimulatedResultReference
        Try
            ' Math.Max turns zero completed simulations into 1, so the Mod and the division below
            ' never divide by zero.
            Dim numSimulations As Integer = Math.Max(p_Results.NumCompletedSimulations, 1)
            Dim vectorIndex As Integer = If(p_SelectedSimulation < 0, p_FullIndex, (p_FullIndex * numSimulations) + p_SelectedSimulation)
            Dim simIndex As Integer = vectorIndex Mod numSimulations
            ' vectorIndex - simIndex is a multiple of numSimulations, so the division is exact and
            ' CInt does no rounding.
            Dim dataIndex As Integer = CInt((vectorIndex - simIndex) / numSimulations)

            Dim numOutputs As Integer = p_Results.NumOutputs

            Return If(dataIndex < numOutputs,
                New SimulatedResultReference(SimulatedResultReferenceType.SimulatedOutput, dataIndex, simIndex),
                New SimulatedResultReference(SimulatedResultReferenceType.SimulatedInput, dataIndex - numOutputs, simIndex))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same interleaving as the method above. Data indices below NumSimResultStatFunctions
    ''' are result functions, and the rest are Six Sigma functions renumbered from 0. For example,
    ''' with 4 result functions, data index 6 becomes Six Sigma function 2.
    ''' </summary>
    Friend Function GetSimulationResultReferenceByFullIndex2(ByRef p_Results As SimulationResults, p_FullIndex As Integer, Optional p_SelectedSimulation As Integer = -1) As SimulatedResultReference
        Try
            Dim numSimulations As Integer = Math.Max(p_Results.NumCompletedSimulations, 1)
            Dim vectorIndex As Integer = If(p_SelectedSimulation < 0, p_FullIndex, (p_FullIndex * numSimulations) + p_SelectedSimulation)
            Dim simIndex As Integer = vectorIndex Mod numSimulations
            Dim dataIndex As Integer = CInt((vectorIndex - simIndex) / numSimulations)

            Dim numSimStatFunctions As Integer = p_Results.NumSimResultStatFunctions

            Return If(dataIndex < numSimStatFunctions,
                New SimulatedResultReference(SimulatedResultReferenceType.SimResultFunction, dataIndex, simIndex),
                New SimulatedResultReference(SimulatedResultReferenceType.SixSigmaFunction, dataIndex - numSimStatFunctions, simIndex))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike the reference methods, the full index is used as is, not interleaved. Indices below
    ''' NumOutputs are outputs, and the next NumInputsWithSavedSamples indices are inputs. With 5
    ''' outputs and 3 inputs, index 6 is input 1 and index 9 gives Nothing. Exceptions also give
    ''' Nothing, which leaves the cell blank.
    ''' </summary>
    Private Function GetSimulationResultByFullIndex(ByRef p_Results As SimulationResults, p_FullIndex As Integer, Optional p_SelectedSimulation As Integer = -1) As SimulatedResult
        Try
            Dim selectedSimulation As Integer
            Dim vectorIndex As Integer

            'Need to add a layer of error checking in the override routine to 
            'prevent an exception from being thrown when outside the bounds of the 
            'simulated results outputs.

            'When Power BI is connected to a non-scrolling grid, the param p_selectedSimulation
            'will always be negative (which indicates all simulations should be reported continuously).  
            'When the client scrolls to the next data set, the routine precipitates a call to this method
            'passing in the field index.  The full index is calculated by:
            '(mFilteredValuesIndex * numSims) + SimIndex.
            'When using a scrolling grid in Power BI, the value of p_FullIndex corresponds to the 
            'row index of the interrogated grid cell.  
            '
            'When using outputs, the number of rows in the grid are set to the number of outputs.
            'When using inputs, the number of rows in the grid is simulation count number larger than
            'the number of inputs.

            If p_SelectedSimulation >= 0 Then
                selectedSimulation = p_SelectedSimulation
                vectorIndex = p_FullIndex
            Else
                ' A negative selection falls back to the last specific simulation picked in the
                ' menu, which is 0 until one is picked.
                selectedSimulation = Me.m_DisplaySimulationIndex
                vectorIndex = p_FullIndex
            End If

            Dim numOutputs As Integer = p_Results.NumOutputs
            If vectorIndex < numOutputs Then
                Return p_Results.SimulatedOutputResult(vectorIndex, selectedSimulation)
            Else
                Dim dataIndex As Integer = vectorIndex - numOutputs
                If dataIndex >= 0 AndAlso dataIndex < p_Results.NumInputsWithSavedSamples Then
                    Return p_Results.SimulatedInputResult(dataIndex, selectedSimulation)
                Else
                    Return Nothing
                End If
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Resolves a filter straight to a result through its data index and simulation number. Only
    ''' the Input and Output data types are accepted, and any other type throws.
    ''' </summary>
    Friend Function GetSimulationResultByFilter(ByRef p_Results As SimulationResults, ByRef p_Filter As Galvator.DT.Simulation.Filter) As SimulatedResult
        Select Case p_Filter.DataType
            Case SampleDataType.Input
                Return p_Results.SimulatedInputResult(p_Filter.DataIndex, p_Filter.SimNum)
            Case SampleDataType.Output
                Return p_Results.SimulatedOutputResult(p_Filter.DataIndex, p_Filter.SimNum)
            Case Else
                Throw New ArgumentOutOfRangeException("DataType")
        End Select
    End Function

#End Region


End Class
