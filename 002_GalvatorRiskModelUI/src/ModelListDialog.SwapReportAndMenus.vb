' Builds the swap report for the model list dialog, sets how its cells are exported, fills the
' settings and edit drop-down menus and the grid row context menus, and draws the empty-grid
' message while the issues view is on. GenerateSwapReport raises DisplayModeChanged for each
' requested report type and collects the grid that is active afterwards. It may temporarily narrow
' those grids to one workbook, and OnReport_CustomizeCell formats their cells during export.
' ApplyEditOptionsToMenu is shared by the Edit button and the row context menu. The selected item,
' the display mode and the CheckIfRangeIsInSRAModel event decide which items are enabled.
Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraTab
Imports DevExpress.XtraTreeList.Columns
Imports Galvator.DT.Core
Imports Galvator.DT.Core.FormatUtil
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

''' <summary>
''' GUI for listing model elements
''' </summary>
Partial Public Class ModelListDialog
    Inherits Galvator.DT.CoreUI.GalvatorWindow
    Implements Galvator.Risk.MainUI.IModelListDialog

#Region "Events"


#End Region

#Region "Reports"

    ''' <summary>
    ''' Exports one grid per requested swap report type. With no workbook name, every active grid
    ''' that has rows is exported. With a workbook name, the grids are first filtered to that
    ''' workbook when multi-workbook scanning is on. The original filters are put back after the
    ''' report is generated.
    ''' </summary>
    Public Sub GenerateSwapReport(p_Report As DT.Reporting.Report, p_ReportTypes As IEnumerable(Of FunctionSwapReportType), p_Workbook As String) Implements MainUI.IModelListDialog.GenerateSwapReport
        Dim l_Report = p_Report
        ' The handler is added on each call. It formats every cell the report writes for the grids
        ' passed below.
        AddHandler l_Report.CustomizeCell, AddressOf OnReport_CustomizeCell

        'Build list of grids to export.
        Dim reportGrids As New List(Of GridView)
        ' Holds each grid's original filter string so the workbook filter applied below can be
        ' undone after export.
        Dim l_SavedFilters As New Dictionary(Of GridView, String)
        If p_Workbook Is Nothing Then
            For Each l_ReportType In p_ReportTypes
                Select Case l_ReportType
                    Case FunctionSwapReportType.SwappedInputs
                        ' Once the handlers of DisplayModeChanged have run, GetActiveGridView is
                        ' read, so the grid collected is whichever one is active after the switch.
                        RaiseEvent DisplayModeChanged(ModelListDialogDisplayMode.Inputs)
                    Case FunctionSwapReportType.SwappedOutputs
                        RaiseEvent DisplayModeChanged(ModelListDialogDisplayMode.Outputs)
                    Case FunctionSwapReportType.SwappedStatisticFunctions
                        RaiseEvent DisplayModeChanged(ModelListDialogDisplayMode.StatisticFunctions)
                End Select
                Dim l_GV = GetActiveGridView()
                l_GV.ViewCaption = EnumText.FunctionSwapReportType(Context, l_ReportType)
                ' Grids with no rows are left out, so a report type with nothing to list adds no
                ' sheet.
                If l_GV.RowCount > 0 Then reportGrids.Add(l_GV)
            Next
        Else

            ' Matches by workbook name or by file name without extension, so "Plan" matches a
            ' workbook whose path ends in "Plan.xlsx". The first match wins.
            Dim l_Wb = Context.ModelScan.Workbooks.
                Where(Function(p) p.Name = p_Workbook OrElse IO.Path.GetFileNameWithoutExtension(p.Path) = p_Workbook).
                FirstOrDefault

            ' If no workbook matches, or it is not in KnownWorkbooks, reportGrids stays empty and
            ' the report is generated with no grids.
            If l_Wb IsNot Nothing AndAlso Context.KnownWorkbooks.Contains(l_Wb) Then

                For Each l_ReportType In p_ReportTypes
                    Select Case l_ReportType
                        Case FunctionSwapReportType.SwappedInputs
                            RaiseEvent DisplayModeChanged(ModelListDialogDisplayMode.Inputs)
                        Case FunctionSwapReportType.SwappedOutputs
                            RaiseEvent DisplayModeChanged(ModelListDialogDisplayMode.Outputs)
                        Case FunctionSwapReportType.SwappedStatisticFunctions
                            RaiseEvent DisplayModeChanged(ModelListDialogDisplayMode.StatisticFunctions)
                    End Select
                    Dim l_GV = GetActiveGridView()
                    With l_GV
                        .ViewCaption = EnumText.FunctionSwapReportType(Context, l_ReportType)
                        If Context.ModelScan.IsMultiWorkbookEnabled Then
                            ' Only the first original filter is saved. If a report type repeats,
                            ' the grid's own filter is still what gets restored, not the workbook
                            ' filter set on the previous pass.
                            If Not l_SavedFilters.ContainsKey(l_GV) Then l_SavedFilters(l_GV) = .ActiveFilterString
                            ' Single quotes are doubled for the filter syntax. A workbook named
                            ' "Q1's Plan" gives [Workbook]='Q1''s Plan'.
                            .ActiveFilterString = String.Format("[Workbook]='{0}'", l_Wb.Name.Replace("'", "''"))
                        End If
                        ' RowCount is read after the filter is applied, so a type with no rows in
                        ' this workbook is skipped.
                        If .RowCount > 0 Then reportGrids.Add(l_GV)
                    End With
                Next

                ' The matched workbook is activated after the grids are chosen and before the
                ' report is generated.
                l_Wb.Activate()

            End If

        End If

        'Do report
        l_Report.GenerateGridReport(Me.Context, Me, reportGrids.ToArray)
        ' Restores every filter that was changed, in the same call, so the dialog's grids look as
        ' they did before the export.
        For Each l_Pair In l_SavedFilters
            l_Pair.Key.ActiveFilterString = l_Pair.Value
        Next

    End Sub

    'Handle deciding on what formatting is placed in each cell value when exporting
    Private Sub OnReport_CustomizeCell(ByVal s As GridView, ByVal e As DevExpress.Export.CustomizeCellEventArgs)

        ' Null values keep the default export behaviour. Only data cells holding a Double and
        ' percentile header cells are changed.
        If e.Value IsNot Nothing Then

            If e.AreaType = DevExpress.Export.SheetAreaType.DataArea Then

                ' Only boxed Double values get an explicit format. Other types, such as strings or
                ' integers, are exported unchanged.
                If e.Value.GetType Is GetType(Double) Then

                    'Determine correct number format.
                    Dim l_ExcelFormat As String = "General"
                    Dim l_Value = DirectCast(e.Value, Double)
                    ' Only the inputs grid gets a per-input format. Doubles from every other grid
                    ' are written with "General".
                    If s Is DXGridViewInputs Then
                        ' The input is looked up by the row's index in the data source, not by its
                        ' visible position, so sorting or filtering the grid does not change which
                        ' input is used.
                        Dim l_Input = Context.ModelScan.GetModelInput(e.DataSourceRowIndex)
                        l_ExcelFormat = GetInputXLNumberFormat(e.ColumnFieldName, l_Input, l_Value)
                    End If

                    e.Formatting.NumberFormat = l_ExcelFormat

                    ' Setting Handled makes the exporter use the number format set here.
                    e.Handled = True

                End If

            ElseIf e.AreaType = DevExpress.Export.SheetAreaType.Header AndAlso e.ColumnFieldName.EndsWith("Percentile") Then

                ' The column's displayed caption is parsed back into a number, using the
                ' descending-percentile preference so the value matches the label direction.
                Dim l_Cap = s.Columns.ColumnByFieldName(e.ColumnFieldName).Caption
                Dim l_Value As Double = UnformatPercentileLabel(l_Cap, Context.Preferences.CumulativeDescendingPercentiles)

                ' A caption that does not parse gives NaN, and then the header is exported as
                ' plain text.
                If Not Double.IsNaN(l_Value) Then

                    ' The header becomes a numeric cell whose Excel format is derived from the
                    ' caption text, falling back to "General".
                    e.Formatting.NumberFormat = DT.XLUtil.ParsedExcelNumberFormat.ExcelNumberFormatString(l_Cap, "General")
                    e.Value = l_Value

                    e.Handled = True

                End If

            End If

        End If

    End Sub

#End Region

#Region "Menus"

    ''' <summary>
    ''' Rebuilds the settings menu every time it opens, so its check marks and enabled states follow
    ''' the current DialogConfiguration.
    ''' </summary>
    Private Sub DXDropDownButtonSettings_ShowDropDownControl(sender As Object, e As ShowDropDownControlEventArgs) Handles DXDropDownButtonSettings.ShowDropDownControl

        Dim l_DropDown = DirectCast(sender, DropDownButton)
        Dim l_Menu = DirectCast(l_DropDown.DropDownControl, DXPopupMenu)

        l_Menu.Items.Clear()

        Dim l_Fields = DialogConfiguration.ActiveFields
        ' Correlations mode gets no reset item and no default-heading submenu. Its group-by
        ' submenu's availability also depends on that mode.
        Dim l_DisplayMode = DialogConfiguration.DisplayMode

        If l_DisplayMode <> ModelListDialogDisplayMode.Correlations Then

            'Reset option
            AddMenuItem(l_Menu,
                        RiskTable.SettingsMenu(Context, RiskTableSettingsMenu.ResetToDefault, Nothing, Nothing, Nothing),
                        Sub() ResetTableLayout())

        End If

        If l_DisplayMode = ModelListDialogDisplayMode.Inputs OrElse l_DisplayMode = ModelListDialogDisplayMode.Outputs Then

            'Default heading type
            Dim l_HeadingType As String
            ' One submenu serves both modes. For outputs it reads and sets DefaultOutputRangeType,
            ' and for inputs it uses DefaultInputCategoryType.
            Dim l_OutputHeading As Boolean = l_DisplayMode = ModelListDialogDisplayMode.Outputs
            Dim l_Category = l_Fields("Category")
            l_HeadingType = Me.Localizer.SubmenuHeadingText(l_DropDown, If(l_OutputHeading, "DefaultRanges", "DefaultCategories"))
            ' The heading submenu is enabled only while the Category field is both grouped and
            ' visible.
            Dim l_HeadingMenu = AddSubMenu(l_Menu, l_HeadingType, l_Category.GroupEnabled And l_Category.Visible, False, Nothing)
            ' Each of the three heading items is checked when it equals the current default for
            ' the mode, so exactly the active choice shows a check.
            AddCheckMenuItem(l_HeadingMenu, Me.Localizer.MenuItemText(l_DropDown, "RowHeading"), Sub() DefaultHeadingTypeChanged(l_OutputHeading, HeadingType.RowHeading), If(l_OutputHeading, DialogConfiguration.DefaultOutputRangeType = HeadingType.RowHeading, DialogConfiguration.DefaultInputCategoryType = HeadingType.RowHeading), True)
            AddCheckMenuItem(l_HeadingMenu, Me.Localizer.MenuItemText(l_DropDown, "ColumnHeading"), Sub() DefaultHeadingTypeChanged(l_OutputHeading, HeadingType.ColumnHeading), If(l_OutputHeading, DialogConfiguration.DefaultOutputRangeType = HeadingType.ColumnHeading, DialogConfiguration.DefaultInputCategoryType = HeadingType.ColumnHeading), True)
            AddCheckMenuItem(l_HeadingMenu, Me.Localizer.MenuItemText(l_DropDown, "UserDefined"), Sub() DefaultHeadingTypeChanged(l_OutputHeading, HeadingType.UserDefined), If(l_OutputHeading, DialogConfiguration.DefaultOutputRangeType = HeadingType.UserDefined, DialogConfiguration.DefaultInputCategoryType = HeadingType.UserDefined), True)

        End If

        ' Availability of the group-by submenu depends on the fields allowing grouping and on the
        ' mode not being Correlations.
        Dim l_Menu2 = AddSubMenu(l_Menu, RiskTable.SettingsMenu(Context, RiskTableSettingsMenu.GroupRowsBy, Nothing, Nothing, Nothing), l_Fields.AllowGroup, l_DisplayMode <> ModelListDialogDisplayMode.Correlations)

        For Each l_Info In l_Fields.GroupFields

            ' Copying into a local gives each lambda its own field, so clicking an item toggles
            ' grouping on that item's field.
            Dim l_ThisInfo = l_Info
            ' Each item is checked while grouping on its field is enabled, and enabled only while
            ' that field is visible.
            AddCheckMenuItem(l_Menu2, l_Info.Caption, Sub() FieldGroupChanged(l_ThisInfo), l_Info.GroupEnabled, l_Info.Visible)

        Next

        ' Find and the layout editor are offered only when the active fields allow grouping.
        AddMenuItem(l_Menu, RiskTable.SettingsMenu(Context, RiskTableSettingsMenu.Find, Nothing, Nothing, Nothing), Sub() ToggleFind(), l_Fields.AllowGroup)
        AddMenuItem(l_Menu, RiskTable.SettingsMenu(Context, RiskTableSettingsMenu.LayoutEditor, Nothing, Nothing, Nothing), Sub() DisplayLayoutEditor(), l_Fields.AllowGroup)
        ' The percentile item is checked while the percentile columns show, and enabled only where the table has them.
        AddCheckMenuItem(l_Menu, RiskTable.SettingsMenu(Context, RiskTableSettingsMenu.PercentValues, Nothing, Nothing, Nothing), Sub() TogglePercentileValues(), l_Fields.Any(Function(x) x.Name.EndsWith("Percentile") AndAlso x.Visible), l_Fields.Any(Function(x) x.Name.EndsWith("Percentile")), True)

    End Sub

    ''' <summary>
    ''' The Edit button and the grid row context menu share one builder, so both show the same edit
    ''' items.
    ''' </summary>
    Private Sub DXDropDownButtonEdit_ShowDropDownControl(sender As Object, e As ShowDropDownControlEventArgs) Handles DXDropDownButtonEdit.ShowDropDownControl
        Dim l_Dropdown = DirectCast(sender, DropDownButton)
        Dim l_Menu = DirectCast(l_Dropdown.DropDownControl, DXPopupMenu)
        ApplyEditOptionsToMenu(l_Menu)
    End Sub
    Private Sub ApplyEditOptionsToMenu(p_Menu As DXPopupMenu)

        ' The menu is cleared first because the same popup object is reused on every opening.
        p_Menu.Items.Clear()
        ' A focused detail view inside the correlations grid is handled like Inputs, so the input
        ' items apply to the rows of an expanded correlation.
        Dim l_DisplayMode = If(DialogConfiguration.DisplayMode = ModelListDialogDisplayMode.Inputs OrElse ((DialogConfiguration.DisplayMode = ModelListDialogDisplayMode.Correlations) AndAlso DXGridCorrelations.FocusedView.IsDetailView),
            ModelListDialogDisplayMode.Inputs,
            DialogConfiguration.DisplayMode)
        Select Case l_DisplayMode

            Case ModelListDialogDisplayMode.Inputs

                ' Only the first selected input decides which items are enabled, even when several
                ' rows are selected.
                Dim l_Input = Context.ModelScan.GetModelInput(SelectedInputIndices.FirstOrDefault)

                If l_Input IsNot Nothing Then

                    Dim l_IsSRACell = False
                    ' l_IsSRACell starts False and is read after the event. When it is True,
                    ' editing in Excel and assigning to a category are disabled.
                    RaiseEvent CheckIfRangeIsInSRAModel(l_Input.Cell, l_IsSRACell)

                    Dim l_IsTS = l_Input.IsTimeSeries
                    Dim l_IsWIAAllowed = l_Input.IsWhatIfAnalysisAllowed
                    Dim l_IsFunction = l_Input.IsWhatIfAnalysisFunction

                    Dim l_IsEditable = l_Input.EditableInUI
                    Dim l_IsCorrelatable = l_Input.Correlatable
                    ' An input can be sampled only if it is not a time series and it either has a
                    ' definition or is a what-if function.
                    Dim l_IsSampleable = Not l_IsTS AndAlso (l_Input.Definition IsNot Nothing OrElse l_IsFunction)
                    Dim l_IsMultiway = l_Input.IsMultiWay
                    Dim l_HasLock = l_Input.HasLock
                    Dim l_HasCollect = l_Input.HasCollect
                    Dim l_IsRiskMake = l_Input.IsRiskMakeInput
                    ' At most one of these two flags can be True, because both compare the same
                    ' CorrelationMethod. An uncorrelatable input has neither.
                    Dim l_CMEnabled = l_IsCorrelatable AndAlso l_Input.CorrelationMethod = CorrelationMethod.Matrix
                    Dim l_CCEnabled = l_IsCorrelatable AndAlso l_Input.CorrelationMethod = CorrelationMethod.Copula

                    AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonEdit, "EditInAtRISK"), Sub() EnterEditMode(), l_IsEditable)
                    AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonEdit, "EditFunctionInExcel"), Sub() EditFunction(), (l_IsSampleable OrElse l_IsWIAAllowed) And Not l_IsSRACell)
                    AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonEdit, "Remove"), Sub() DeleteSelection(), True)
                    ' Locking needs a sampleable input that is not a RiskMake input.
                    AddCheckMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonEdit, "LockInputSampling"), Sub() ToggleLock(), l_HasLock, l_IsSampleable And Not l_IsRiskMake, True)
                    AddCheckMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonEdit, "CollectDistributionSamples"), Sub() ToggleCollect(), l_HasCollect, l_IsSampleable)
                    AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonEdit, "AssignToCategory"), Sub() CategorizeInputs(), l_IsSampleable And Not l_IsSRACell)
                    AddCheckMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonEdit, "MultiWay"), Sub() ToggleMultiway(), l_IsMultiway, l_IsWIAAllowed)
                    ' Which items the Correlate submenu holds depends on the input's correlation
                    ' method. The submenu itself is enabled only for correlatable inputs.
                    Dim l_CorrelateMenu = AddSubMenu(p_Menu, Localizer.SubmenuHeadingText(DXDropDownButtonEdit, "Correlate"), l_IsCorrelatable, True)
                    If l_CMEnabled Then
                        AddMenuItem(l_CorrelateMenu, Localizer.MenuItemText(DXDropDownButtonEdit, "EditCorrelationMatrix"), Sub() EditCorrelationMatrix(), True)
                    End If
                    If l_CCEnabled Then
                        AddMenuItem(l_CorrelateMenu, Localizer.MenuItemText(DXDropDownButtonEdit, "EditCopula"), Sub() EditCorrelations(), True)
                    End If
                    ' An input already in a matrix or copula gets an edit item and a remove item.
                    ' For example, a correlatable input using Copula shows EditCopula and
                    ' RemoveInput.
                    If l_CMEnabled Or l_CCEnabled Then
                        AddMenuItem(l_CorrelateMenu, Localizer.MenuItemText(DXDropDownButtonEdit, "RemoveInput"), Sub() UncorrelateInputs(), True)
                    End If

                    ' An input in neither a matrix nor a copula is offered both ways of creating a
                    ' new correlation instead.
                    If Not l_CMEnabled And Not l_CCEnabled Then
                        AddMenuItem(l_CorrelateMenu, Localizer.MenuItemText(DXDropDownButtonEdit, "CreateNewCorrelationMatrix"), Sub() CorrelateInputsWithMatrix(), True)
                        AddMenuItem(l_CorrelateMenu, Localizer.MenuItemText(DXDropDownButtonEdit, "CreateNewCopula"), Sub() CorrelateInputsWithCopula(), True)
                    End If

                End If

            Case ModelListDialogDisplayMode.Outputs

                ' As with inputs, only the first selected output decides whether Excel editing is
                ' enabled.
                Dim l_Output = Context.ModelScan.GetModelOutput(SelectedOutputIndices.FirstOrDefault)

                If l_Output IsNot Nothing Then

                    Dim l_IsSRACell = False
                    RaiseEvent CheckIfRangeIsInSRAModel(l_Output.Cell, l_IsSRACell)
                    ' For outputs and statistic functions, editing in the dialog and removing are
                    ' always enabled. Only editing in Excel depends on the cell check.
                    AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonEdit, "EditInAtRISK"), Sub() EnterEditMode(), True)
                    AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonEdit, "EditFunctionInExcel"), Sub() EditFunction(), Not l_IsSRACell)
                    AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonEdit, "Remove"), Sub() DeleteSelection(), True)

                End If

            Case ModelListDialogDisplayMode.StatisticFunctions

                Dim l_StatFunction = Context.ModelScan.GetModelStatFunction(SelectedStatFunctionIndices.FirstOrDefault)

                If l_StatFunction IsNot Nothing Then

                    Dim l_IsSRACell = False
                    RaiseEvent CheckIfRangeIsInSRAModel(l_StatFunction.Cell, l_IsSRACell)
                    AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonEdit, "EditInAtRISK"), Sub() EnterEditMode(), True)
                    AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonEdit, "EditFunctionInExcel"), Sub() EditFunction(), Not l_IsSRACell)
                    AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonEdit, "Remove"), Sub() DeleteSelection(), True)

                End If

            Case ModelListDialogDisplayMode.Correlations

                ' Correlations rows get only the edit and remove items, with no per-row checks.
                AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonEdit, "EditInAtRISK"), Sub() EnterEditMode(), True)
                AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonEdit, "Remove"), Sub() DeleteSelection(), True)

        End Select

    End Sub

#End Region

    ''' <summary>
    ''' Opens the help topic for the model browser dialog.
    ''' </summary>
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)

        Context.DisplayHelp(HelpContext.DialogModelBrowser)

    End Sub

    Private Sub DXTabMain_SelectedPageChanged(sender As Object, e As TabPageChangedEventArgs) Handles DXTabMain.SelectedPageChanged
        ' m_PreventEvents suppresses this handler so tab changes made while it is set do not raise
        ' DisplayModeChanged.
        If m_PreventEvents Then Return

        ' Open customization forms on all four grids are closed so none stays open for a tab that
        ' is no longer shown.
        For Each l_GV In {DXGridViewInputs, DXGridViewOutputs, DXGridViewCorrelations, DXGridViewStatisticFunctions}
            l_GV.HideCustomization()
        Next

        ' The tab index is cast straight to the display mode, so the tab page order must match the
        ' ModelListDialogDisplayMode values.
        Dim l_DisplayMode = DirectCast(DXTabMain.SelectedTabPageIndex, ModelListDialogDisplayMode)
        RaiseEvent DisplayModeChanged(l_DisplayMode)
    End Sub

    ''' <summary>
    ''' Passes the new state of the issues-view toggle to listeners, unless m_PreventEvents is set.
    ''' </summary>
    Private Sub DXCheckButtonIssuesView_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckButtonIssuesView.CheckedChanged
        If m_PreventEvents Then Return

        Dim l_Button = DirectCast(sender, CheckButton)

        RaiseEvent IssuesViewChanged(l_Button.Checked)

    End Sub

#Region "Context Menus"

    Private Sub OnGridView_PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs) Handles DXGridViewInputs.PopupMenuShowing, DXGridViewOutputs.PopupMenuShowing, DXGridViewStatisticFunctions.PopupMenuShowing, DXGridViewCorrelations.PopupMenuShowing, DXGridViewCorrelationDetails.PopupMenuShowing
        ' Only row menus get these items. Column and group-panel menus, and clicks on group rows,
        ' keep their default menus.
        If e.MenuType <> GridMenuType.Row Or e.HitInfo.InGroupRow Then Return

        ' The edit items are added first, so the table items below follow them in the menu.
        ApplyEditOptionsToMenu(e.Menu)

        ' The view under the cursor is captured so find, reset and layout act on that view, which
        ' may be the correlation details view.
        Dim l_View = e.HitInfo.View
        AddMenuItem(e.Menu, RiskTable.PopUpMenu(Context, RiskTablePopUpMenu.ShowFindPanel, Nothing, Nothing, Nothing), Sub() ToggleFind(l_View), True, True)
        AddMenuItem(e.Menu, RiskTable.PopUpMenu(Context, RiskTablePopUpMenu.ResetTable, Nothing, Nothing, Nothing), Sub() ResetTableLayout(l_View))
        AddMenuItem(e.Menu, RiskTable.PopUpMenu(Context, RiskTablePopUpMenu.ShowLayoutEditor, Nothing, Nothing, Nothing), Sub() DisplayLayoutEditor(l_View))

    End Sub
#End Region

#Region "Custom Draw"

    Private Sub OnGridView_CustomDrawEmptyForeground(sender As Object, e As CustomDrawEventArgs) Handles DXGridViewInputs.CustomDrawEmptyForeground, DXGridViewOutputs.CustomDrawEmptyForeground, DXGridViewStatisticFunctions.CustomDrawEmptyForeground, DXGridViewCorrelations.CustomDrawEmptyForeground

        ' The message is drawn only while the issues view is on. Otherwise an empty grid keeps its
        ' default look.
        If IssuesViewEnabled Then

            'To make the Grid draw the background box:
            e.DefaultDraw()

            ' Modes that support the issues view say no issues were found. Other modes say the
            ' issues view is not supported.
            Dim l_NoLines = If(SupportsIssuesView(DialogConfiguration.DisplayMode), Localizer.MiscText("NoIssuesFound"), Localizer.MiscText("IssuesViewNotSupported"))

            ' The text is measured with the grid's width as its limit, so a long message wraps
            ' instead of overflowing the sides.
            Dim l_BoxSize = e.Appearance.CalcTextSize(e.Cache, l_NoLines, e.Bounds.Width).ToSize
            ' Integer centering: with bounds 400×200 at the origin and text 120×20, the box is
            ' drawn at (140, 90).
            Dim l_X = e.Bounds.X + (e.Bounds.Width - l_BoxSize.Width) \ 2
            Dim l_Y = e.Bounds.Y + (e.Bounds.Height - l_BoxSize.Height) \ 2

            Dim l_Rect As New Rectangle(New Point(l_X, l_Y), l_BoxSize)
            e.Appearance.DrawString(e.Cache, l_NoLines, l_Rect)
            ' Marking the event handled keeps the grid from drawing its own empty-state content
            ' over the message.
            e.Handled = True

        End If

    End Sub

#End Region
End Class
