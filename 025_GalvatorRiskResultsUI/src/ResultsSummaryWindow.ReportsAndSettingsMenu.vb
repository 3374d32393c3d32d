' Builds the results summary window's grid-based reports and its settings popup menu.
' GenerateReport and GenerateSwapReport both attach OnReport_CustomizeCell to the report's
' CustomizeCell event before calling GenerateGridReport. During export, that handler gives numeric
' data cells Excel number formats taken from the matching simulation result and turns percentile
' column headers into formatted numbers. GenerateSwapReport raises DisplayModeChanged for each
' requested report type and then takes whatever grid view GetActiveGridView returns at that
' moment. OnSettingsMenuShowing adds layout, default heading, grouping, chart and find items after
' the base menu, reading and writing the choices through WindowConfiguration.
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Partial Public Class ResultsSummaryWindow
    Inherits ResultGridWindow
    Implements IResultsSummaryWindow

    ''' <summary>
    ''' The row limit is checked only for PDF and print destinations; other destinations go straight
    ''' to generation. For example, if the outputs view holds 1001 rows, the loop sets the flag and
    ''' stops, a message is shown, and no report is generated.
    ''' </summary>
    Public Sub GenerateReport(ByVal p_Report As Report, ByVal p_ExportActiveTableOnly As Boolean) Implements IResultsSummaryWindow.GenerateReport
        If (p_Report.DevExReport.ReportOutput = ReportDestinationType.Pdf Or p_Report.DevExReport.ReportOutput = ReportDestinationType.Print) Then
            Dim gridViews As New List(Of GridView)

            ' This list serves only the row limit check; the generation call below builds its own
            ' array of the same views.
            If p_ExportActiveTableOnly Then
                gridViews.Add(GetActiveGridView())
            Else
                gridViews.Add(DXGridViewInputs)
                gridViews.Add(DXGridViewOutputs)
                gridViews.Add(DXGridViewStatisticFunctions)
            End If

            ' The limit applies to each view separately, not to the total. Three views of 900 rows
            ' each pass. The N0 format puts group separators into the number shown in the message.
            Const kExportLimit As Integer = 1000
            Dim exportLimitExceeded As Boolean = False
            For Each dataGridView In gridViews
                If dataGridView.RowCount > kExportLimit Then
                    exportLimitExceeded = True
                    Exit For
                End If
            Next

            ' The message text depends on the destination, and the early Return skips attaching
            ' the cell handler and generating the report.
            If exportLimitExceeded Then
                If p_Report.DevExReport.ReportOutput = ReportDestinationType.Pdf Then
                    Context.DisplayFormMessage(Me, Localizer.Message("ExportingPDFLimit", kExportLimit.ToString("N0")))
                Else
                    Context.DisplayFormMessage(Me, Localizer.Message("ExportingPrintLimit", kExportLimit.ToString("N0")))
                End If
                Return
            End If
        End If

        With p_Report
            ' The handler is attached before generation so that every exported cell passes through
            ' OnReport_CustomizeCell for its number format.
            AddHandler .CustomizeCell, AddressOf OnReport_CustomizeCell
            If p_ExportActiveTableOnly Then
                .GenerateGridReport(Context, Me, New GridView() {GetActiveGridView()})
            Else
                .GenerateGridReport(Context, Me, New GridView() {DXGridViewInputs, DXGridViewOutputs, DXGridViewStatisticFunctions})
            End If
        End With
    End Sub

    ''' <summary>
    ''' Generate the swap report based on the current active workbook.
    ''' </summary>
    ''' <param name="p_Report">The report being exported.</param>
    ''' <param name="p_ReportTypes">The currently checked swap report types.</param>
    ''' <param name="p_Workbook">The currently active workbook.</param>
    Public Sub GenerateSwapReport(ByVal p_Report As Report, ByVal p_ReportTypes As IEnumerable(Of FunctionSwapReportType), ByVal p_Workbook As String) Implements IResultsSummaryWindow.GenerateSwapReport
        With p_Report
            AddHandler .CustomizeCell, AddressOf OnReport_CustomizeCell
            Dim gridViews As New List(Of GridView)
            ' With no workbook name, the rows are not filtered by workbook. Each checked type
            ' switches the display mode, and types other than the three handled ones are skipped
            ' by Continue For, so they add no view.
            If (p_Workbook Is Nothing) Then
                For Each reportType As FunctionSwapReportType In p_ReportTypes
                    Select Case reportType
                        Case FunctionSwapReportType.Statistic
                            RaiseEvent DisplayModeChanged(ResultsSummaryWindowDisplayMode.statistic)
                        Case FunctionSwapReportType.Percentile
                            RaiseEvent DisplayModeChanged(ResultsSummaryWindowDisplayMode.percentile)
                        Case FunctionSwapReportType.UserDefined
                            RaiseEvent DisplayModeChanged(ResultsSummaryWindowDisplayMode.userDefined)
                        Case Else
                            Continue For
                    End Select

                    ' The caption is set to the localized type name so that each section of the
                    ' report is labelled. A view with no rows is left out, so an empty result adds
                    ' no section.
                    Dim gv As GridView = GetActiveGridView()
                    gv.ViewCaption = EnumText.FunctionSwapReportType(Context, reportType)
                    If gv.RowCount > 0 Then
                        gridViews.Add(gv)
                    End If
                Next
            Else
                ' The workbook is matched by name among the simulation results. If no match is
                ' found, or the match is not among the known workbooks, the method returns without
                ' generating, although the cell handler has already been attached.
                Dim ws As Microsoft.Office.Interop.Excel.Workbook = Context.SimulationResults.Workbooks.Where(Function(w) w.Name = p_Workbook).FirstOrDefault()
                If (ws Is Nothing OrElse Not Context.KnownWorkbooks.Contains(ws)) Then Return

                For Each reportType As FunctionSwapReportType In p_ReportTypes
                    Select Case reportType
                        Case FunctionSwapReportType.Statistic
                            RaiseEvent DisplayModeChanged(ResultsSummaryWindowDisplayMode.statistic)
                        Case FunctionSwapReportType.Percentile
                            RaiseEvent DisplayModeChanged(ResultsSummaryWindowDisplayMode.percentile)
                        Case FunctionSwapReportType.UserDefined
                            RaiseEvent DisplayModeChanged(ResultsSummaryWindowDisplayMode.userDefined)
                        Case Else
                            Continue For
                    End Select

                    Dim view As GridView = GetActiveGridView() ' use different variable name for access in the With block.
                    With view
                        .ViewCaption = EnumText.FunctionSwapReportType(Context, reportType)
                        If (Context.SimulationResults.IsMultiWorkbookEnabled) Then
                            ' Single quotes are doubled to escape them in the filter criteria. A
                            ' workbook named Cost's.xlsx gives [Workbook]='Cost''s.xlsx'. Without
                            ' multi-workbook mode, no filter is set.
                            .ActiveFilterString = String.Format("[Workbook]='{0}'", ws.Name.Replace("'", "''"))
                        End If
                        ' RowCount is read after the filter is applied, so only views with rows
                        ' from this workbook are included.
                        If (.RowCount > 0) Then gridViews.Add(view)
                    End With
                Next
                ' The matched workbook is activated after the views have been collected and before
                ' the report is generated.
                ws.Activate()
            End If

            ' The array can be empty when no requested type produced rows.
            .GenerateGridReport(Context, Me, gridViews.ToArray())
        End With
    End Sub

    ''' <summary>
    ''' Only non-null values are changed. Double values in the data area get a number format, and
    ''' percentile column headers become numbers. Every other cell keeps the exporter's default.
    ''' </summary>
    Private Sub OnReport_CustomizeCell(ByVal s As GridView, e As DevExpress.Export.CustomizeCellEventArgs)
        If e.Value IsNot Nothing Then
            If (e.AreaType = DevExpress.Export.SheetAreaType.DataArea) Then
                If (e.Value.[GetType]() Is GetType(Double)) Then
                    Dim val As Double = CType(e.Value, Double)
                    Dim xlFormat As String
                    ' Input rows are looked up past all output results. The offset is NumOutputs
                    ' times NumCompletedSimulations. With 3 outputs and 100 completed simulations,
                    ' input row 2 maps to full index 302.
                    If (s Is DXGridViewInputs) Then
                        Dim sr As SimulatedResult =
                            Utilities.GetSimulationResultByFullIndex(
                                Context.SimulationResults,
                                e.DataSourceRowIndex + Context.SimulationResults.NumOutputs * Context.SimulationResults.NumCompletedSimulations)
                        xlFormat = GetSimResultXLNumberFormat(e.ColumnFieldName, sr, val)
                    ElseIf (s Is DXGridViewOutputs) Then
                        ' Output rows use their data source row index directly as the full index.
                        Dim sr As SimulatedResult = Utilities.GetSimulationResultByFullIndex(Context.SimulationResults, e.DataSourceRowIndex)
                        xlFormat = GetSimResultXLNumberFormat(e.ColumnFieldName, sr, val)
                    Else
                        ' Doubles from any other view, such as the statistic functions view, get
                        ' the plain General format.
                        xlFormat = "General"
                    End If

                    e.Formatting.NumberFormat = xlFormat
                    ' Handled is set only after a format has been assigned, so that this
                    ' formatting is applied to the exported cell.
                    e.Handled = True
                End If
            ElseIf e.AreaType = DevExpress.Export.SheetAreaType.Header Then
                ' The header caption is parsed back into a number. If parsing yields NaN, the
                ' header is left as text. Otherwise the cell value becomes that number, with a
                ' percentile format that follows the descending-percentiles preference.
                If (e.ColumnFieldName.EndsWith("Percentile")) Then
                    Dim value As Double = Galvator.DT.Core.FormatUtil.UnformatPercentileLabel(s.Columns.ColumnByFieldName(e.ColumnFieldName).Caption, False)
                    If (Not Double.IsNaN(value)) Then
                        e.Formatting.NumberFormat = Galvator.DT.XLUtil.Utilities.DefinePercentileXLFormat(value, Context.Preferences.CumulativeDescendingPercentiles)
                        e.Value = value
                        e.Handled = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the settings menu is opened, revise context menu items to show selected values
    ''' </summary>
    Protected Overrides Sub OnSettingsMenuShowing(ByVal p_Menu As DXPopupMenu)
        ' The base menu items are added first, so the items below come after them.
        MyBase.OnSettingsMenuShowing(p_Menu)

        ' Reset Table Layout
        DXPopupMenuUtil.AddMenuItem(
            p_Menu, RiskTable.SettingsMenu(Context, RiskTableSettingsMenu.ResetToDefault),
            AddressOf Reset_Table, True)
        ' Set Default Category or Range options
        Dim fields As RiskFieldInfoCollection = WindowConfiguration.ActiveFields
        ' The default heading submenu appears only in the userDefined and statistic modes.
        ' userDefined works in range mode and reads or sets the default output range type.
        ' statistic reads or sets the default input category type.
        Select Case WindowConfiguration.DisplayMode
            Case ResultsSummaryWindowDisplayMode.userDefined, ResultsSummaryWindowDisplayMode.statistic

                Dim isRangeMode As Boolean = WindowConfiguration.DisplayMode = ResultsSummaryWindowDisplayMode.userDefined
                Dim ctg As RiskFieldInfo = fields("Category")
                ' The third argument is true only when the Category field is both group-enabled
                ' and visible.
                Dim defaultCtgSubMenu As DXSubMenuItem = DXPopupMenuUtil.AddSubMenu(
                    p_Menu,
                    Localizer.SubmenuHeadingText("DXDropDownButtonSettings", If(isRangeMode, "DefaultRanges", "DefaultCategories")),
                    ctg.GroupEnabled And ctg.Visible,
                    False)

                ' Each of the three items is checked when its heading type equals the current
                ' default. The captured isRangeMode tells the handler which default it should set.
                DXPopupMenuUtil.AddCheckMenuItem(
                    defaultCtgSubMenu,
                        Localizer.MenuItemText("DXDropDownButtonSettings", "RowHeading"),
                        Sub() Me.Category_SetDefaultRowCategoryOrRangeType(isRangeMode),
                        If(isRangeMode, (WindowConfiguration.DefaultOutputRangeType = HeadingType.RowHeading), (WindowConfiguration.DefaultInputCategoryType = HeadingType.RowHeading)),
                        True)
                DXPopupMenuUtil.AddCheckMenuItem(
                        defaultCtgSubMenu,
                        Localizer.MenuItemText("DXDropDownButtonSettings", "ColumnHeading"),
                        Sub() Me.Category_SetDefaultColumnCategoryOrRangeType(isRangeMode),
                        If(isRangeMode, (WindowConfiguration.DefaultOutputRangeType = HeadingType.ColumnHeading), (WindowConfiguration.DefaultInputCategoryType = HeadingType.ColumnHeading)),
                        True)
                DXPopupMenuUtil.AddCheckMenuItem(
                        defaultCtgSubMenu,
                        Localizer.MenuItemText("DXDropDownButtonSettings", "UserDefined"),
                        Sub() Me.Category_SetDefaultUserDefinedCategoryOrRangeType(isRangeMode),
                        If(isRangeMode, (WindowConfiguration.DefaultOutputRangeType = HeadingType.UserDefined), (WindowConfiguration.DefaultInputCategoryType = HeadingType.UserDefined)),
                        True)

        End Select

        ' Group By...
        Dim groupByFieldsMenu As DXSubMenuItem = DXPopupMenuUtil.AddSubMenu(
            p_Menu, RiskTable.SettingsMenu(Context, RiskTableSettingsMenu.GroupRowsBy), fields.AllowGroup, True)
        ' Each group field becomes a check item. GroupEnabled gives its checked state and Visible
        ' is passed as the last argument. Each lambda captures its own iteration's fld, so
        ' clicking an item groups by that field's name.
        For Each fld In fields.GroupFields
            DXPopupMenuUtil.AddCheckMenuItem(
                groupByFieldsMenu, fld.Caption,
                Sub() Me.GroupBy_Add(fld.Name),
                fld.GroupEnabled, fld.Visible)
        Next

        ' Ungroup Table
        DXPopupMenuUtil.AddMenuItem(
            p_Menu, RiskTable.SettingsMenu(Context, RiskTableSettingsMenu.UngroupTable),
            AddressOf OnUngroupTable, fields.AllowGroup)
        ' Automatically Group...
        DXPopupMenuUtil.AddMenuItem(
            p_Menu, RiskTable.SettingsMenu(Context, RiskTableSettingsMenu.AutomaticallyGroup), AddressOf OnAutoGroupTable, fields.AllowGroup)

        ' In visualizationPreview mode the chart reset item is left out, and that same mode is
        ' passed as the last argument of the find panel item below.
        If WindowConfiguration.DisplayMode <> ResultsSummaryWindowDisplayMode.visualizationPreview Then
            ' Reset Chart Appearance
            DXPopupMenuUtil.AddMenuItem(
            p_Menu, Localizer.MenuItemText("DXDropDownButtonSettings", "ResetGraphDefaults"),
            AddressOf Reset_Chart, True, True)
        End If

        ' Show Find Panel
        DXPopupMenuUtil.AddCheckMenuItem(
            p_Menu, RiskTable.SettingsMenu(Context, RiskTableSettingsMenu.Find),
            AddressOf Show_FindPanel,
            GetActiveGridView.IsFindPanelVisible, GetActiveGridView.OptionsFind.AllowFindPanel, WindowConfiguration.DisplayMode = ResultsSummaryWindowDisplayMode.visualizationPreview)

    End Sub
End Class
