' Drives a tabbed dialog that lists a risk model's inputs, outputs, statistic functions and
' correlations in DevExpress grids, with every grid fed from the ModelListDialogConfiguration.
' UpdateDialogState refreshes the grid for the current display mode. For correlations it also
' reopens and refocuses the detail view, then it rebuilds each tab's warning tooltip and count
' caption. The Selected* properties read selected indices from the grid of a fixed mode, and
' GetInputErrorMessage turns an input's distribution errors into localized text. The context
' constructor must run first, since it creates the configuration and the per-grid selection
' helpers that the export and report code relies on.
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.DXGridUtil
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Partial Public Class ModelListDialog
	Inherits GalvatorWindow
	Implements IModelListDialog


#Region "Controls"

#End Region

#Region "Private Members"

#End Region

#Region "Public events"

	Public Event CheckIfRangeIsInSRAModel As IModelListDialog.CheckIfRangeIsInSRAModelEventHandler Implements IModelListDialog.CheckIfRangeIsInSRAModel

#End Region

#Region "Public Interface"

	''' <summary>
	''' When False, UpdateDialogState passes each tab's total count in place of its issue count, so
	''' the tab captions show no separate issue figure.
	''' </summary>
	Public Property IssuesViewEnabled As Boolean Implements IModelListDialog.IssuesViewEnabled

	Public ReadOnly Property DialogConfiguration As ModelListDialogConfiguration Implements IModelListDialog.DialogConfiguration
		Get
			Return Me._DialogConfiguration
		End Get
	End Property

	''' <summary>
	''' Each Selected* property reads the grid of one fixed display mode, whichever tab is active,
	''' so a caller can collect selections from tabs that aren't showing.
	''' </summary>
	Public ReadOnly Property SelectedInputIndices As IEnumerable(Of Integer) Implements IModelListDialog.SelectedInputIndices
		Get
			Return GetSelectedIndicesFromGridView(ModelListDialogDisplayMode.Inputs)
		End Get
	End Property

	Public ReadOnly Property SelectedOutputIndices As IEnumerable(Of Integer) Implements IModelListDialog.SelectedOutputIndices
		Get
			Return GetSelectedIndicesFromGridView(ModelListDialogDisplayMode.Outputs)
		End Get
	End Property

	Public ReadOnly Property SelectedStatFunctionIndices As IEnumerable(Of Integer) Implements IModelListDialog.SelectedStatFunctionIndices
		Get
			Return GetSelectedIndicesFromGridView(ModelListDialogDisplayMode.StatisticFunctions)
		End Get
	End Property

	Public ReadOnly Property SelectedCorrInstanceIndices As IEnumerable(Of Integer) Implements IModelListDialog.SelectedCorrInstanceIndices
		Get
			Return GetSelectedIndicesFromGridView(ModelListDialogDisplayMode.Correlations)
		End Get
	End Property

	Public Sub UpdateDialogState() Implements IModelListDialog.UpdateDialogState

		' The flag makes any nested call that arrives while an update is in progress return at
		' once. The Finally block clears it even if a step throws, so later updates aren't
		' blocked.
		If m_PreventEvents Then
			Return
		End If
		Try
			m_PreventEvents = True

			' The configuration's NumGridRows value is passed as the first-row index to
			' UpdateGridView for both the main grid and the correlation detail grid.
			Dim l_CurrentFirstRowIndex As Integer = DialogConfiguration.NumGridRows
			Dim l_NumGridColumns As Integer = DialogConfiguration.NumGridColumns
			Dim l_ActiveGridView As GridView = GetActiveGridView()

			Dim l_RiskFields As RiskFieldInfoCollection = DialogConfiguration.GetFieldsByDisplayMode(DialogConfiguration.DisplayMode)
			UpdateGridView(l_ActiveGridView, l_RiskFields, l_CurrentFirstRowIndex)

			' Because we've restricted the drag/drop of the Correlation details table to being within itself, we must check
			' to see if the table is in an "un-droppable state" before updating it. This is only true if the details table
			' exists but has no rows in it. If that is the case, update the table first, then activate the extension and
			' reset the focused row. (Activating the extension changes the focused row index, which will then close the 
			' just-opened extension when the datasource updates.)
			If DialogConfiguration.DisplayMode = ModelListDialogDisplayMode.Correlations Then
				' Captured before any expansion, so the same master row handle is both expanded
				' and queried for its detail view.
				Dim l_FocusedRowIndex As Integer = l_ActiveGridView.FocusedRowHandle
				Dim l_DetailGridView As GridView = Me.DXGridViewCorrelationDetails
				UpdateGridView(l_DetailGridView, DialogConfiguration.CorrelationDetailFields, l_CurrentFirstRowIndex)
				Me.DXGridViewCorrelationDetails = l_DetailGridView

				' A master row is expanded only when none is open yet. If one was already open,
				' the code further down restores the focused detail row instead.
				Dim l_ExtensionIsOpen As Boolean = l_ActiveGridView.DataController.ExpandedMasterRowCollection.Count > 0
				If Not l_ExtensionIsOpen Then
					l_ActiveGridView.ExpandMasterRow(l_FocusedRowIndex)
				End If

				Dim l_DetailsView As GridView = CType(l_ActiveGridView.GetVisibleDetailView(l_FocusedRowIndex), GridView)

				If (l_DetailsView IsNot Nothing) Then
					With l_DetailsView
						Dim l_FocusedRow As Integer = .FocusedRowHandle
						' Cell merging is switched off in the detail view before its data is
						' refreshed and its rows are counted for the caption.
						.OptionsView.AllowCellMerge = False
						.RefreshData()

						' The caption text comes from the localizer, keyed on the first tab page,
						' with the detail row count as text; for example, 3 rows passes "3".
						.ViewCaption = Me.Localizer.ControlText(Me.DXTabMain.TabPages(0), Nothing,
																				CStr(l_DetailsView.RowCount), Nothing, Nothing, Nothing)

						' Focus is restored only for an extension that was already open before
						' this update; a freshly expanded one keeps the focus the expansion gave
						' it.
						If l_ExtensionIsOpen Then
							Dim l_DetailRowHandle As Integer = GetFocusedRowByDisplayMode(DialogConfiguration.DisplayMode, l_DetailsView)
							' Focus and selection move only when the handle points to a real data
							' row, so an invalid or group handle leaves the view's focus
							' unchanged.
							If .IsDataRow(l_DetailRowHandle) Then
								.FocusedRowHandle = l_DetailRowHandle
								SelectAllInRow(l_DetailsView, .FocusedRowHandle, False)
								.Focus()
							End If
						End If

					End With
					' Column widths are refitted after the rows and caption change, so the widths
					' match the refreshed data.
					ApplyBestFit(l_DetailsView, GridBestFitMode.Fast, -1, Nothing, 0, 300)
				End If
			End If

			' Now update the tab control
			With Me.DXTabMain
				' BeginUpdate and EndUpdate batch the tab changes below into a single layout
				' update instead of one per property.
				.BeginUpdate()
				' The enum value is used directly as the tab page index, so the tab order must
				' match the order of the ModelListDialogDisplayMode values.
				.SelectedTabPageIndex = DialogConfiguration.DisplayMode
				.HeaderText = DialogConfiguration.HeaderText
				For Each l_DisplayMode As ModelListDialogDisplayMode In [Enum].GetValues(GetType(ModelListDialogDisplayMode))
					Dim l_Tab As DevExpress.XtraTab.XtraTabPage = .TabPages(l_DisplayMode)
					Dim l_RiskFieldInfoCol As RiskFieldInfoCollection = DialogConfiguration.GetFieldsByDisplayMode(l_DisplayMode)
					' A tab's warning tooltip is enabled only when its field collection carries a
					' non-empty note; the note text becomes the tooltip text.
					.WarningTooltips.Item(l_Tab).Enabled = Not String.IsNullOrEmpty(l_RiskFieldInfoCol.Note)
					.WarningTooltips.Item(l_Tab).Text = l_RiskFieldInfoCol.Note
					Dim l_TotalCount As Integer = GetTotalCountByDisplayMode(l_DisplayMode)
					' With the issues view off, both counts are equal; for example, 12 inputs give
					' a total of 12 and an issue count of 12.
					Dim l_IssueCount As Integer = If(IssuesViewEnabled, GetIssueCountByDisplayMode(l_DisplayMode), l_TotalCount)
					UpdateTabCaption(l_DisplayMode, l_TotalCount, l_IssueCount)
				Next
				.EndUpdate()
			End With

			' The issues-view toggle button is shown only while the context's model scan has error
			' scanning enabled.
			DXCheckButtonIssuesView.Visible = Context.ModelScan.ErrorScanningEnabled

		Finally
			m_PreventEvents = False
		End Try

	End Sub

	''' <summary>
	''' Returns Nothing for a null input or when GetErrors reports nothing. For BadArgs errors it
	''' builds one localized line per argument and joins the lines with newlines. Other error types
	''' return the library's own message. Argument numbers are shown one-based, so ArgNum 0 appears
	''' as "1".
	''' </summary>
	Private Function GetInputErrorMessage(p_Input As ModelInput, Optional p_IsStatusBarFormat As Boolean = False) As String Implements IModelListDialog.GetInputErrorMessage
		If p_Input Is Nothing Then Return Nothing

		Dim l_StdExcelFuncTranslator As DT.Simulation.Excel.RunningExcelSimLibContext.DistributionErrInfo = p_Input.GetErrors()
		If (l_StdExcelFuncTranslator Is Nothing) Then
			Return Nothing
		End If

		Dim l_Message As String = Nothing

		If l_StdExcelFuncTranslator.ErrType = DT.Simulation.Excel.RunningExcelSimLibContext.DistributionErrInfo.ErrorType.BadArgs Then

			For Each l_BadArgInfo As DT.Simulation.Excel.RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo In l_StdExcelFuncTranslator.BadArgsInfo
				Dim l_SingleMessage As String
				Select Case l_BadArgInfo.ErrType
					Case DT.Simulation.Excel.RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo.ArgErrorType.Missing
						l_SingleMessage = Localizer.MiscText("InputArgumentXisMissing", (l_BadArgInfo.ArgNum + 1).ToString, l_BadArgInfo.Name, l_BadArgInfo.Description)
					Case DT.Simulation.Excel.RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo.ArgErrorType.InvalidType
						l_SingleMessage = Localizer.MiscText("InputArgumentXisInvalidType", (l_BadArgInfo.ArgNum + 1).ToString, l_BadArgInfo.Name, l_BadArgInfo.Description)
					Case DT.Simulation.Excel.RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo.ArgErrorType.InvalidValue
						l_SingleMessage = Localizer.MiscText("InputArgumentXisInvalidValue", (l_BadArgInfo.ArgNum + 1).ToString, l_BadArgInfo.Name, l_BadArgInfo.Description)
					Case Else
						' Argument error kinds other than the three listed add no line to the
						' message.
						Continue For
				End Select

				If l_Message Is Nothing Then
					l_Message = l_SingleMessage
					If p_IsStatusBarFormat Then
						' The status-bar format keeps only the first argument message so the text
						' fits on one line.
						Exit For
					End If
				Else
					l_Message &= Environment.NewLine & l_SingleMessage
				End If

			Next
		Else
			l_Message = l_StdExcelFuncTranslator.ErrorMessage
		End If

		If p_IsStatusBarFormat Then
			' The prefix is the text of LocalFunction before its first "(". For example,
			' "Normal(10,2)" gives "Normal - " followed by the message.
			l_Message = p_Input.LocalFunction.Substring(0, p_Input.LocalFunction.IndexOf("("c)) & " - " & l_Message
		End If

		Return l_Message
	End Function

#End Region

#Region "constructor"

	Public Sub New()
		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

	''' <summary>
	''' Unlike the parameterless constructor, this one stores the context and creates the
	''' configuration that UpdateDialogState and the Selected* properties read.
	''' </summary>
	Public Sub New(p_Context As RiskContext)
		MyBase.New(p_Context)

		' This call is required by the designer.
		InitializeComponent()

		' Store a reference to the Context.
		_Context = p_Context

		' allocate local variables
		Me._DialogConfiguration = New ModelListDialogConfiguration()

		Me.Text = Localizer.WindowCaption(Nothing, Nothing, Nothing, Nothing)

		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide

		InitializeDropDownButton(Me.DXDropDownButtonEdit, SVGButtonImage.RiskDistributionSettings,
				Localizer.ControlToolTip(Me.DXDropDownButtonEdit, Nothing, Nothing, Nothing, Nothing), Nothing)

		InitializeStandardDropDownButton(Me.DXDropDownButtonSettings, StandardDropDownButton.Settings, Nothing)
		InitializeStandardDropDownButton(Me.DXDropDownButtonExport, StandardDropDownButton.Export, Nothing)

		InitializeCheckButton(Me.DXCheckButtonIssuesView, SVGButtonImage.IssuesView,
				Localizer.ControlToolTip(Me.DXCheckButtonIssuesView, Nothing, Nothing, Nothing, Nothing))

		' Each of the four grid views gets its own selection helper. The helpers are created after
		' InitializeComponent so that the grid views already exist.
		m_InputsSelectionHelper = New CellMergeSelectionHelper(Me.DXGridViewInputs)
		m_OutputsSelectionHelper = New CellMergeSelectionHelper(Me.DXGridViewOutputs)
		m_StatFuncsSelectionHelper = New CellMergeSelectionHelper(Me.DXGridViewStatisticFunctions)
		m_CorrelationsSelectionHelper = New CellMergeSelectionHelper(Me.DXGridViewCorrelations)

	End Sub

#End Region

#Region "Reports"

	Public Overloads ReadOnly Property Context() As RiskContext
		Get
			Return _Context
		End Get
	End Property


#End Region

	''' <summary>
	''' The export menu is cleared and rebuilt each time it opens. The shared helper fills it using
	''' the context and the five export handlers, and the final argument is passed as 2.
	''' </summary>
	Private Sub DXDropDownButtonExport_ShowDropDownControl(sender As Object, e As DevExpress.XtraEditors.ShowDropDownControlEventArgs) Handles DXDropDownButtonExport.ShowDropDownControl
		Dim l_Menu As DevExpress.Utils.Menu.DXPopupMenu = CType(CType(sender, DevExpress.XtraEditors.DropDownButton).DropDownControl, DevExpress.Utils.Menu.DXPopupMenu)
		l_Menu.Items.Clear()

		Dim l_ExportAction1 As EventHandler = AddressOf OnExportAction1
		Dim l_ExportAction2 As EventHandler = AddressOf OnExportAction2
		Dim l_ExportAction3 As EventHandler = AddressOf OnExportAction3
		Dim l_ExportAction4 As EventHandler = AddressOf OnExportAction4
		Dim l_ExportAction5 As EventHandler = AddressOf OnExportAction5

		MainUI.Utilities.ApplyDefaultsToExportMenu(Context, l_Menu, l_ExportAction1, l_ExportAction2, l_ExportAction3, l_ExportAction4, l_ExportAction5, 2)
	End Sub

	''' <summary>
	''' The CustomizeCell handler is attached before the grid report is built, so it sees every
	''' generated cell. The report covers either the active grid alone or the grids in the order
	''' inputs, outputs, correlations and statistic functions.
	''' </summary>
	Public Sub GenerateReport(p_Report As DT.Reporting.Report, p_ExportActiveTableOnly As Boolean) Implements IModelListDialog.GenerateReport
		' Prior to DX 20.2.7, conditional formatting was restricted to the visible 
		' columns of the grid, meaning if certain columns were hidden, the color logic wasn't
		' applied to the cells. With DX 20.2.7, conditional formatting now displays colors in a
		' cell regardless if its column is visible or not. We didn't want this change introduced
		' into GSA, however, so we'll use code to handle this.

		With p_Report
			AddHandler .CustomizeCell, AddressOf OnReport_CustomizeCell

			If (p_ExportActiveTableOnly) Then
				.GenerateGridReport(Context, Me, GetActiveGridView)
			Else
				.GenerateGridReport(Context, Me, DXGridViewInputs, DXGridViewOutputs, DXGridViewCorrelations, DXGridViewStatisticFunctions)
			End If

		End With
	End Sub

End Class
