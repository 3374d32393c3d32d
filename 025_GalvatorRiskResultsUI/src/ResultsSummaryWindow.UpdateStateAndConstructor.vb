Imports System.Runtime.CompilerServices
Imports DevExpress.XtraBars
Imports DevExpress.XtraTab
Imports DevExpress.XtraTab.ViewInfo
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Data
Imports DevExpress.XtraPrinting

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI.DXGridUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.ExportUtil
Imports Galvator.DT.Reporting
Imports Galvator.DT.Native
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI


''' <summary>
''' UI for browsing the results of a simulation
''' </summary>
''' <remarks></remarks>
Partial Public Class ResultsSummaryWindow
    Inherits ResultGridWindow

    Implements IResultsSummaryWindow

#Region "Member Data"
    Private m_PreventEvents As Boolean = False
#End Region

#Region "Events"
#Region "IResultsSummaryWindow Implementation"

#End Region
#End Region

#Region "Overrides"

    Public Overrides Sub UpdateWindowState() Implements IResultsSummaryWindow.UpdateWindowState
        'This can happen when updating due to an iteration changed event.
        'Since all messages are queued, we'd end up processing multiple UpdateWindowState() calls 
        'if the user clicked on several iterations. This prevents double clicks, although 
        'it would probably be ok to not add this check.
        If m_PreventEvents Then
            Return
        End If

        'If there are multiple iterations and this process is being forced, it will perform
        'an async calculation to compute all of the percentile results. When there's no result
        'we need to wait to update the state until the result is done.
        If GetActiveGridView().IsAsyncInProgress Then
            Return
        End If

        Try
            'Prevents other actions from occurring due to message pump occurring during messagebox display for statistics popups.
            m_PreventEvents = True

            ' The base update runs while m_PreventEvents is set, so calls re-entered from it
            ' return at once.
            MyBase.UpdateWindowState()

            ' The selected iteration index is used only for the per-tab issue counts below.
            Dim l_SelectedIterationIndex As Integer = WindowConfiguration.MultipleSimsSelectedIndex
            Dim l_NumRows As Integer = WindowConfiguration.NumGridRows
            Dim l_NumCols As Integer = WindowConfiguration.NumGridColumns

            Dim l_ActiveView As GridView = GetActiveGridView()
            Dim l_Fields As RiskFieldInfoCollection = WindowConfiguration.GetFieldsByDisplayMode(WindowConfiguration.DisplayMode)
            With l_ActiveView
                .BeginUpdate()
                Try
                    ' A grid with no data source has not been set up yet, so customizations are
                    ' applied only on the first update.
                    If .DataSource Is Nothing Then
                        ApplyCustomizationsToGridView(l_ActiveView, l_Fields)
                    End If

                    'Update number of rows
                    TryCast(.GridControl.DataSource, UnboundSource).SetRowCount(l_NumRows)

                    'Update whether multimerge is required
                    .OptionsView.AllowCellMerge = l_Fields.Any(Function(p_Field) p_Field.MergeEnabled)

                    'Update column captions for percentile fields
                    Dim l_LColumn As GridColumn = .Columns.ColumnByFieldName("LPercentile")
                    ' Percentile captions come from the current field collection, so they follow
                    ' the configured percentile settings.
                    If l_LColumn IsNot Nothing Then
                        l_LColumn.Caption = l_Fields(l_LColumn.FieldName).Caption
                    End If

                    Dim l_UColumn As GridColumn = .Columns.ColumnByFieldName("UPercentile")
                    If l_UColumn IsNot Nothing Then
                        l_UColumn.Caption = l_Fields(l_UColumn.FieldName).Caption
                    End If

                    Dim l_GridColumIndex As Integer = 0
                    ' Example: with fields A, B, C in GroupIndex order, if C now sits at visible
                    ' index 0, it reaches index 2 on its turn. Since 2 > 0, it is hidden first and
                    ' then placed at 2.
                    For Each l_Field As RiskFieldInfo In l_Fields.OrderBy(Function(x) x.GroupIndex)
                        Dim l_GridColumn As GridColumn = .Columns.ColumnByFieldName(l_Field.Name)
                        ' Only visible, ungrouped fields take the next running index, in
                        ' GroupIndex order. Grouped or hidden fields keep their current position
                        ' and use no index.
                        If l_GridColumn IsNot Nothing Then
                            With l_GridColumn
                                DXGridUtil.UpdateUnboundGridColumnProperties(l_GridColumn, l_Field)

                                'Ensure this column is not part of a group column 
                                If Not l_Field.GroupEnabled AndAlso l_Field.Visible Then
                                    'Re-arrange columns to avoid default order
                                    If l_GridColumIndex > .VisibleIndex Then
                                        .Visible = False
                                    End If
                                    .VisibleIndex = l_GridColumIndex
                                    l_GridColumIndex += 1
                                End If
                            End With
                        End If
                    Next
                Finally
                    ' EndUpdate sits in a Finally so the view is unlocked even if a column update
                    ' throws.
                    .EndUpdate()
                End Try
                ' This holds a row handle, not a column index. A negative handle means no data row
                ' is focused, so focus falls back to the first row.
                Dim l_ColIndex As Integer = If(.FocusedRowHandle < 0, 0, .FocusedRowHandle)
                ' Moving focus off the grid and back makes the assignment below a real focus
                ' change even when the row is the same, and then the whole row is selected again.
                .FocusInvalidRow()
                .FocusedRowHandle = l_ColIndex
                SelectAllInRow(l_ActiveView, .FocusedRowHandle, False)

                Dim l_FieldName As String = Nothing
                ' Best fit goes to the "Function" column, else "Name", else the last visible
                ' column. Last() throws if no column is visible.
                If .VisibleColumns.Any(Function(x) x.FieldName = "Function") Then
                    l_FieldName = "Function"
                ElseIf .VisibleColumns.Any(Function(x) x.FieldName = "Name") Then
                    l_FieldName = "Name"
                Else
                    l_FieldName = .VisibleColumns.Last().FieldName
                End If

                ApplyBestFit(l_ActiveView, GridBestFitMode.Full, -1, l_FieldName, 0, 300)

                .RefreshData()
            End With

            With DXTabMain
                .BeginUpdate()
                ' Tab pages must be in the same order as the ResultsSummaryWindowDisplayMode
                ' values. The enum value is used directly as the page index, here and in the loop
                ' below.
                .SelectedTabPageIndex = CInt(WindowConfiguration.DisplayMode)
                .HeaderText = WindowConfiguration.HeaderText
                For Each l_DisplayMode As ResultsSummaryWindowDisplayMode In [Enum].GetValues(GetType(ResultsSummaryWindowDisplayMode))
                    Dim l_TabPage As XtraTabPage = .TabPages(CInt(l_DisplayMode))
                    Dim l_ModeFields As RiskFieldInfoCollection = WindowConfiguration.GetFieldsByDisplayMode(l_DisplayMode)
                    ' The warning tooltip is enabled only when the mode's fields carry a note.
                    .WarningTooltips(l_TabPage).Enabled = Not String.IsNullOrEmpty(l_ModeFields.Note)
                    .WarningTooltips(l_TabPage).Text = l_ModeFields.Note
                    Dim l_TotalCount As Integer = GetTotalCountByDisplayMode(l_DisplayMode)
                    ' With the issues view off, the issue count equals the total, so the caption
                    ' gets no separate issue figure.
                    Dim l_IssueCount As Integer = If(IssuesViewEnabled, GetIssueCountByDisplayMode(l_DisplayMode, l_SelectedIterationIndex), l_TotalCount)
                    UpdateTabCaption(l_DisplayMode, l_TotalCount, l_IssueCount)
                Next
                .EndUpdate()
                .Refresh()
            End With

            'Update whether the issues view is enabled or not
            DXCheckButtonIssuesView.Visible = Context.SimulationResults.ErrorScanningEnabled
        Finally
            ' Reset in Finally so an exception does not leave the window ignoring all later
            ' updates.
            m_PreventEvents = False
        End Try
    End Sub

#End Region

#Region "Constructors"

    Public Sub New(p_Context As RiskContext)
        MyBase.New(p_Context, New ResultsSummaryWindowConfiguration)
        InitializeComponent()

        ' Each grid view gets its own helper, so selection across merged cells is tracked
        ' separately per tab.
        m_InputsSelectionHelper = New CellMergeSelectionHelper(DXGridViewInputs)
        m_OutputsSelectionHelper = New CellMergeSelectionHelper(DXGridViewOutputs)
        m_StatFuncsSelectionHelper = New CellMergeSelectionHelper(DXGridViewStatisticFunctions)

        'Set the title since resx will not allow overriding captions and we need to do this in case 1 open
        Text = Localizer.WindowCaption(Nothing, Nothing, Nothing, Nothing)
        InitializeCheckButton(DXCheckButtonIssuesView, SVGButtonImage.Issues, Localizer.ControlToolTip(DXCheckButtonIssuesView, Nothing, Nothing, Nothing, Nothing))
    End Sub
#End Region

#Region "Export Management"

    'IExportManager Overrides
    Protected Overrides Sub OnExportMenuShowing(p_Menu As BarItemLinkCollection)
        ' The base items are added before the default export entries.
        MyBase.OnExportMenuShowing(p_Menu)

        'Adds standard items and submenus
        MainUI.Utilities.ApplyDefaultsToExportMenu(Context, p_Menu,
                                  AddressOf ExportGridDisplayToExcel_Click, AddressOf ExportGridDisplayToExcelWorksheet_Click,
                                  AddressOf ExportGridDisplayToHTML_Click, AddressOf ExportGridDisplayToPDF_Click,
                                  AddressOf ExportGridDisplayToText_Click, Utilities.MenuOptions.RibbonMenu)
    End Sub

#End Region

#Region "IResultsSummaryWindow Implementation"

    Public Property IssuesViewEnabled As Boolean Implements IResultsSummaryWindow.IssuesViewEnabled

    Public Shadows ReadOnly Property WindowConfiguration As ResultsSummaryWindowConfiguration Implements IResultsSummaryWindow.WindowConfiguration
        Get
            ' The constructor passes a ResultsSummaryWindowConfiguration to the base, so this cast
            ' matches what this class supplies.
            Return DirectCast(MyBase.WindowConfiguration, ResultsSummaryWindowConfiguration)
        End Get
    End Property

    Public Property SelectedResults As IEnumerable(Of SimulatedResultReference) Implements IResultsSummaryWindow.SelectedResults
        Get
            ' The selection is read from the grid view once and then cached. Setting Nothing makes
            ' the next read query the grid again.
            If m_SelectedResults Is Nothing Then
                m_SelectedResults = GetSelectedResultsFromGridView()
            End If
            Return m_SelectedResults
        End Get
        Set(value As IEnumerable(Of SimulatedResultReference))
            m_SelectedResults = value
        End Set
    End Property

#End Region

End Class
