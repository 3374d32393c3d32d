' Shows a collection of fit results in a grid, one row per fit, with a check box for choosing fits
' and an optional column that ranks them by a fit statistic. InitializeControl must run first. It
' wraps each fit in a display item, binds that list to the grid, and only then enables
' UpdateControl. UpdateControl copies the rank statistic into every item and rebuilds the column
' layout. The selection is held in each item's Selected flag and read back in grid row order.
' m_PreventEvents keeps self-made changes from raising SelectedItemsChanged, and m_Refresh lets a
' setter skip UpdateControl.
Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core

Public Class PalFitResultSelector
    Inherits DevExpress.XtraEditors.XtraUserControl
    Implements IFitResultSelector

#Region " Fields "

    Private m_Context As RiskContext
    Private m_Localizer As FormLocalizer

    Private m_FitResults As FitResultCollection
    Private m_AllowMultipleSelections As Boolean
    ''' <summary>
    ''' The value -1 cast to FitStatistic means no ranking statistic: the grid then shows names
    ''' only, sorted by name.
    ''' </summary>
    Private m_RankStatistic As FitStatistic = CType(-1, FitStatistic)
    ''' <summary>
    ''' Holds one item per fit result, in collection order, and serves as the grid's data source.
    ''' Grid row handles are mapped back to this list through GetDataSourceRowIndex.
    ''' </summary>
    Private m_DisplayItems As List(Of FitResultSelectorDisplayItem)

    ''' <summary>
    ''' True while this control changes check boxes or refreshes the grid itself, so
    ''' DXRepItemCheck_CheckChanged ignores those changes and raises no event.
    ''' </summary>
    Private m_PreventEvents As Boolean
    ''' <summary>
    ''' False until InitializeControl has built the grid, and briefly while AllowMultipleSelections
    ''' trims the selection; while false, UpdateControl does nothing.
    ''' </summary>
    Private m_Refresh As Boolean

#End Region ' Fields

    Public Sub New()
        ' This call is required by the Windows Form Designer
        Me.InitializeComponent()
    End Sub

#Region " Properties "
    Public Event SelectedItemsChanged() Implements IFitResultSelector.SelectedItemsChanged

    ''' <summary>
    ''' Resets multiple selection to allowed and the rank statistic to the collection's default.
    ''' m_Refresh is set only after the grid is initialized, so the UpdateControl call below is the
    ''' first one that takes effect.
    ''' </summary>
    Public Sub InitializeControl(ByVal p_Context As Galvator.Risk.Main.RiskContext, ByVal p_FitResults As FitResultCollection) Implements IFitResultSelector.InitializeControl
        m_PreventEvents = True
        m_Context = p_Context
        m_Localizer = New FormLocalizer(p_Context, Me, Nothing)
        m_FitResults = p_FitResults
        m_AllowMultipleSelections = True
        m_RankStatistic = p_FitResults.DefaultFitStatistic
        m_DisplayItems = New List(Of FitResultSelectorDisplayItem)
        For Each fit As FitResult In p_FitResults
            m_DisplayItems.Add(New FitResultSelectorDisplayItem(m_Localizer, fit))
        Next
        Me.DXGridMain_Initialize()
        m_PreventEvents = False
        m_Refresh = True
        Me.UpdateControl()

        ' Me.ParentForm must already be set here, or this line throws, so the control has to be on
        ' a form before it is initialized.
        AddHandler Me.ParentForm.Shown, AddressOf ParentFormShown
    End Sub

    ''' <summary>
    ''' Runs once: it best-fits the name column, then unsubscribes so later Shown events do not
    ''' repeat it.
    ''' </summary>
    Private Sub ParentFormShown(sender As Object, e As EventArgs)
        Me.GridColumnName.BestFit()
        RemoveHandler Me.ParentForm.Shown, AddressOf ParentFormShown
    End Sub

    Public ReadOnly Property FitResults As FitResultCollection
        Get
            Return m_FitResults
        End Get
    End Property

    <Browsable(False)> _
     <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property RankStatistic() As FitStatistic Implements IFitResultSelector.RankStatistic
        Get
            Return m_RankStatistic
        End Get
        Set(ByVal value As FitStatistic)
            ' Before InitializeControl has set a context, the assigned value is ignored. A
            ' statistic the fit results do not treat as relevant falls back to -1, the name-only
            ' layout.
            If m_Context IsNot Nothing Then
                If m_FitResults Is Nothing Then
                    value = CType(-1, FitStatistic)
                End If
                If Not (m_FitResults.FitStatisticIsRelevant(value)) Then
                    value = CType(-1, FitStatistic)
                End If
                ' The layout is rebuilt only on a real change.
                If value <> m_RankStatistic Then
                    m_RankStatistic = value
                    Me.UpdateControl()
                End If
            End If
        End Set
    End Property

    <Browsable(False)> _
       <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SelectedFits As IEnumerable(Of FitResult) Implements IFitResultSelector.SelectedFits
        Get
            ' Walks the grid rows, not the source list, so the result follows the current sort
            ' order; for example, when ranked by a statistic the top-ranked fit comes first.
            Dim selectedFits_ As New List(Of FitResult)
            For r As Integer = 0 To DXGridViewMain.RowCount - 1
                ' get index of data source row and corresponding item in source list 
                Dim dataSourceIndex As Integer = DXGridViewMain.GetDataSourceRowIndex(r)
                Dim item As FitResultSelectorDisplayItem = m_DisplayItems.Item(dataSourceIndex)
                If (item.Selected) Then
                    selectedFits_.Add(item.FitResult)
                End If
            Next
            Return selectedFits_
        End Get
        Set(ByVal value As IEnumerable(Of FitResult))
            ' Nothing unchecks every row; otherwise a row is checked exactly when its fit is in
            ' the given sequence. AllowMultipleSelections is not applied here, so passing two fits
            ' checks both. No SelectedItemsChanged is raised.
            If Me.m_Context IsNot Nothing Then
                If value Is Nothing Then
                    For Each item As FitResultSelectorDisplayItem In m_DisplayItems
                        item.Selected = False
                    Next
                Else
                    For Each item As FitResultSelectorDisplayItem In m_DisplayItems
                        item.Selected = value.Contains(item.FitResult)
                    Next
                End If
                Me.UpdateControl()
            End If
        End Set
    End Property

    <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property AllowMultipleSelections() As Boolean Implements IFitResultSelector.AllowMultipleSelections
        Get
            Return m_AllowMultipleSelections
        End Get
        Set(ByVal value As Boolean)
            ' When switching to single selection with several rows checked, only the first in grid
            ' order stays checked. m_Refresh is cleared around the SelectedFits assignment so the
            ' layout is rebuilt once, below, not twice.
            If m_AllowMultipleSelections <> value Then
                m_AllowMultipleSelections = value
                If Not m_AllowMultipleSelections Then
                    Dim selected As IEnumerable(Of FitResult) = SelectedFits
                    If selected.Count > 1 Then
                        m_Refresh = False
                        SelectedFits = New FitResult() {selected.First}
                        m_Refresh = True
                    End If
                End If
                Me.UpdateControl()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Pushes the rank statistic into each display item so the statistic column shows that value
    ''' for every row. m_PreventEvents covers the refresh so no check event is treated as a user
    ''' edit.
    ''' </summary>
    Public Sub UpdateControl()
        If Me.m_Context IsNot Nothing AndAlso Me.m_Refresh Then
            m_PreventEvents = True
            For Each item As FitResultSelectorDisplayItem In m_DisplayItems
                item.DisplayStatistic = m_RankStatistic
            Next
            DXGridMain_UpdateControl()
            m_PreventEvents = False
        End If
    End Sub

#End Region ' Properties

#Region " Ranking Control "

#Region " Initialization "

    ''' <summary>
    ''' The name column sorts by display text. The statistic column uses custom sorting, handled in
    ''' DXGridViewMain_CustomColumnSort.
    ''' </summary>
    Private Sub DXGridMain_Initialize()
        ' Main Grid
        Me.DXGridMain.DataSource = m_DisplayItems

        ' Name Grid Column
        Me.DXGridViewMain.OptionsCustomization.AllowSort = True
        With Me.GridColumnName
            .SortMode = DevExpress.XtraGrid.ColumnSortMode.DisplayText
            .OptionsColumn.AllowSort = DefaultBoolean.[True]
            .Caption = Me.m_Localizer.GridColumnHeader(Me.DXGridViewMain.GridControl, "Name", Nothing, Nothing, Nothing)
        End With

        ' Check Edit Repository for "Selected" column
        AddHandler Me.DXRepItemCheck.CheckedChanged, AddressOf DXRepItemCheck_CheckChanged

        ' Statistic Grid Column
        Me.GridColumnStatistic.SortMode = DevExpress.XtraGrid.ColumnSortMode.Custom
    End Sub

#End Region ' Initialization

#Region " UpdateControl "

    ''' <summary>
    ''' In name-only mode the statistic column is hidden and names sort ascending. Otherwise AvLogL
    ''' sorts descending and every other statistic ascending. The visible last column fills the
    ''' remaining width. Name sorting by header click is switched off after the first update.
    ''' </summary>
    Private Sub DXGridMain_UpdateControl()
        DXGridMain_Refresh()

        ' grid column layout
        Dim isNameOnly As Boolean = (m_RankStatistic = CType(-1, FitStatistic))
        With Me.GridColumnName
            .SortOrder = If(isNameOnly, ColumnSortOrder.Ascending, ColumnSortOrder.None)
            .OptionsColumn.AllowSort = DefaultBoolean.[False]
            .BestFit()
        End With
        With Me.GridColumnStatistic
            .Visible = Not isNameOnly
            If isNameOnly Then
                .SortOrder = ColumnSortOrder.None
            Else
                If (m_RankStatistic = FitStatistic.AvLogL) Then
                    .SortOrder = ColumnSortOrder.Descending
                Else
                    .SortOrder = ColumnSortOrder.Ascending
                End If
            End If

            If Not isNameOnly Then
                .Caption = EnumText.FitStatistic(m_Context, m_RankStatistic, FitStatisticDescriptionFormat.FullDescription, False)
            End If
        End With
        Me.DXGridViewMain.AutoFillColumn = If(isNameOnly, Me.GridColumnName, Me.GridColumnStatistic)

        ' needed after change of column caption, might get set to "invalid" row index otherwise
        Static selectFirstRowAtLastUpdateControlPlease As Boolean = True
        ' A Static local in an instance method is kept per instance, so row 0 is focused only on
        ' this control's first update.
        If (selectFirstRowAtLastUpdateControlPlease) Then
            selectFirstRowAtLastUpdateControlPlease = False
            Me.DXGridViewMain.FocusedRowHandle = 0
        End If
    End Sub

    Private Sub DXGridMain_Refresh()
        Me.DXGridMain.RefreshDataSource()
    End Sub

#End Region ' Update Control

#Region " Grid Events "

    ''' <summary>
    ''' The comparison flips with the sort direction. In ascending order both infinities compare as
    ''' positive infinity and NaN compares greater than any number. For example, 2, NaN and negative
    ''' infinity order as 2, infinity, NaN. In descending order infinities become negative infinity
    ''' and NaN compares smaller. If a value is not a Double, the exception clears Handled so the
    ''' grid uses its own comparison.
    ''' </summary>
    Private Sub DXGridViewMain_CustomColumnSort(ByVal sender As Object, ByVal e As CustomColumnSortEventArgs) Handles DXGridViewMain.CustomColumnSort
        Try
            e.Handled = True
            Dim value1 As Double = CType(e.Value1, Double)
            Dim value2 As Double = CType(e.Value2, Double)
            If Double.IsInfinity(value1) Then
                value1 = If(e.SortOrder = ColumnSortOrder.Ascending, Double.PositiveInfinity, Double.NegativeInfinity)
            End If
            If Double.IsInfinity(value2) Then
                value2 = If(e.SortOrder = ColumnSortOrder.Ascending, Double.PositiveInfinity, Double.NegativeInfinity)
            End If
            If Double.IsNaN(value1) And Double.IsNaN(value2) Then
                e.Result = 0
            ElseIf Double.IsNaN(value1) Then
                e.Result = If(e.SortOrder = ColumnSortOrder.Ascending, 1, -1)
            ElseIf Double.IsNaN(value2) Then
                e.Result = If(e.SortOrder = ColumnSortOrder.Ascending, -1, 1)
            ElseIf value1 > value2 Then
                e.Result = 1
            ElseIf value1 < value2 Then
                e.Result = -1
            Else
                e.Result = 0
            End If
        Catch x As Exception
            e.Handled = False
        End Try
    End Sub

    ''' <summary>
    ''' Only the statistic column is reformatted: NaN shows the engine error label, either infinity
    ''' shows "---", and any other value shows four decimals (format N4) in the context's language.
    ''' </summary>
    Private Sub DXGridViewMain_CustomColumnDisplayText(ByVal sender As Object, ByVal e As CustomColumnDisplayTextEventArgs) Handles DXGridViewMain.CustomColumnDisplayText
        If e.Column Is Me.GridColumnStatistic Then
            Dim formattedValue As String
            Dim value As Double = CType(e.Value, Double)
            If Double.IsNaN(value) Then
                formattedValue = m_Context.CommonString(CommonString.EngineErrorValueLabel, Nothing, Nothing, Nothing)
            ElseIf Double.IsInfinity(value) Then
                formattedValue = "---"
            Else
                formattedValue = FormatUtil.FormatSimpleValue(value, False, m_Context.Language, "N4", False, False)
            End If
            e.DisplayText = formattedValue
        End If
    End Sub

    ''' <summary>
    ''' Exceptions are swallowed, so a row handle with no matching list item just keeps the default
    ''' color.
    ''' </summary>
    Private Sub DXGridViewMain_RowCellStyle(ByVal sender As Object, ByVal e As RowCellStyleEventArgs) Handles DXGridViewMain.RowCellStyle
        ' color the text gray if the FITRESULT has no valid fit
        Try
            ' get index of data source row and corresponding item in source list 
            Dim dataSourceIndex As Integer = DXGridViewMain.GetDataSourceRowIndex(e.RowHandle)
            Dim fititem As FitResultSelectorDisplayItem = m_DisplayItems.Item(dataSourceIndex)
            If Not (fititem.FitResult.ValidFit) Then
                e.Appearance.ForeColor = Color.Gray
            End If
        Catch aex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' PostEditor commits the check box value into the display item before Selected is read. In
    ''' single-selection mode the focused row is taken as the edited row. If it was checked, every
    ''' other checked item is cleared and the grid is refreshed to show that. The event is raised
    ''' for every user edit, including unchecking.
    ''' </summary>
    Private Sub DXRepItemCheck_CheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not m_PreventEvents Then ' if we triggered, ignore
            DXGridViewMain.PostEditor()

            ' When only a single selection is allowed, the focused row wins:
            ' checking it unchecks all other rows.

            If Not m_AllowMultipleSelections Then
                ' get index of data source row which has been edited and corresponding item in source list 
                Dim dataSourceIndex As Integer = DXGridViewMain.GetDataSourceRowIndex(DXGridViewMain.FocusedRowHandle)
                If Not (m_AllowMultipleSelections) AndAlso m_DisplayItems.Item(dataSourceIndex).Selected Then
                    ' only one can be selected , so uncheck all others...
                    Dim clearedOtherRow As Boolean = False
                    For itemIndex As Integer = 0 To m_DisplayItems.Count - 1
                        If (itemIndex <> dataSourceIndex) Then
                            If (m_DisplayItems.Item(itemIndex).Selected) Then
                                m_DisplayItems.Item(itemIndex).Selected = False
                                clearedOtherRow = True
                            End If
                        End If
                    Next
                    If (clearedOtherRow) Then
                        Me.DXGridMain.RefreshDataSource()
                    End If
                End If
            End If

            RaiseEvent SelectedItemsChanged()
        End If
    End Sub

    ''' <summary>
    ''' Shows the tooltip built by the display item under the mouse. Any exception, for example when
    ''' the point has no data row, is swallowed and leaves the tooltip unchanged.
    ''' </summary>
    Private Sub DXToolTipController_GetActiveObjectInfo(ByVal sender As Object, ByVal e As DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventArgs) Handles DXToolTipController.GetActiveObjectInfo
        Try
            If e.SelectedControl Is Me.DXGridMain Then
                Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = Me.DXGridViewMain.CalcHitInfo(e.ControlMousePosition)
                Dim dataSourceIndex As Integer = DXGridViewMain.GetDataSourceRowIndex(info.RowHandle)
                Dim tooltip As DevExpress.Utils.ToolTipControlInfo = m_DisplayItems.Item(dataSourceIndex).CreateTooltip()
                If (tooltip IsNot Nothing) Then e.Info = tooltip
            End If
        Catch aex As Exception

        End Try

    End Sub

#End Region ' Grid Events

#End Region ' Ranking Control

End Class
