Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.DXGridUtil
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main

''' <summary>
''' Grid, tab and menu helpers the other ModelListDialog files call.
''' </summary>
Partial Public Class ModelListDialog

#Region "Grid views"

    ''' <summary>
    ''' The master view of each display mode, in tab page order.
    ''' </summary>
    Private Function GetGridViewByDisplayMode(p_DisplayMode As ModelListDialogDisplayMode) As GridView
        Select Case p_DisplayMode
            Case ModelListDialogDisplayMode.Inputs : Return DXGridViewInputs
            Case ModelListDialogDisplayMode.Outputs : Return DXGridViewOutputs
            Case ModelListDialogDisplayMode.Correlations : Return DXGridViewCorrelations
            Case ModelListDialogDisplayMode.StatisticFunctions : Return DXGridViewStatisticFunctions
            Case Else
                Throw New ArgumentOutOfRangeException("DisplayMode")
        End Select
    End Function

    Private Function GetActiveGridView() As GridView
        Return GetGridViewByDisplayMode(DialogConfiguration.DisplayMode)
    End Function

    ''' <summary>
    ''' Data source indices of the selected data rows, in on-screen order. Under Correlations a
    ''' focused detail view lists inputs, so its rows are the selected inputs.
    ''' </summary>
    Private Function GetSelectedIndicesFromGridView(p_DisplayMode As ModelListDialogDisplayMode) As IEnumerable(Of Integer)
        Dim l_View As GridView = GetGridViewByDisplayMode(p_DisplayMode)
        Dim l_Helper As CellMergeSelectionHelper = {m_InputsSelectionHelper, m_OutputsSelectionHelper, m_CorrelationsSelectionHelper, m_StatFuncsSelectionHelper}(p_DisplayMode)
        If p_DisplayMode = ModelListDialogDisplayMode.Inputs AndAlso DialogConfiguration.DisplayMode = ModelListDialogDisplayMode.Correlations AndAlso
           TypeOf DXGridCorrelations.FocusedView Is GridView AndAlso DXGridCorrelations.FocusedView.IsDetailView Then
            l_View = CType(DXGridCorrelations.FocusedView, GridView)
            l_Helper = Nothing
        End If
        ' Group rows have negative handles and stand for no single item.
        Return DXGridUtil.GetSelectedRows(l_View, l_Helper).Where(Function(h) h >= 0).Select(Function(h) l_View.GetDataSourceRowIndex(h)).ToList()
    End Function

    ''' <summary>
    ''' Rebuilds the columns when the field set changed (so a plain refresh keeps the user's
    ''' sorting and widths), applies each field's grouping, and gives a master view p_NumRows rows.
    ''' </summary>
    Private Sub UpdateGridView(ByRef p_GridView As GridView, p_Fields As RiskFieldInfoCollection, p_NumRows As Integer)
        Dim l_Names As List(Of String) = p_Fields.Cast(Of PalFieldInfo)().Select(Function(f) f.Name).ToList()
        With p_GridView
            .BeginUpdate()
            Try
                If Not l_Names.SequenceEqual(.Columns.Cast(Of GridColumn)().Select(Function(c) c.FieldName)) Then
                    .Columns.Clear()
                    For Each l_Field As RiskFieldInfo In p_Fields
                        DXGridUtil.AddUnboundGridColumn(p_GridView, l_Field, True)
                    Next
                End If
                For Each l_Field As RiskFieldInfo In p_Fields
                    .Columns.ColumnByFieldName(l_Field.Name).GroupIndex = If(l_Field.AllowGroup AndAlso l_Field.GroupEnabled AndAlso l_Field.Visible, l_Field.GroupIndex, -1)
                Next
                .ViewCaption = p_Fields.Caption
            Finally
                .EndUpdate()
            End Try
            ' A detail view shares its grid control with the master, whose data source stays.
            If .GridControl IsNot Nothing AndAlso .GridControl.MainView Is p_GridView Then
                DXGridUtil.AttachUnboundSource(p_GridView, p_NumRows)
            End If
        End With
    End Sub

    ' A correlation's detail view lists inputs by their model index, as the focus and selection code reads them.
    Private Sub OnGridView_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewInputs.CustomUnboundColumnData, DXGridViewCorrelationDetails.CustomUnboundColumnData
        If Not e.IsGetData Then Return
        Dim l_Input As ModelInput = Context.ModelScan.GetModelInput(e.ListSourceRowIndex)
        If l_Input IsNot Nothing Then e.Value = GetInputPropertyValue(e.Column, l_Input)
    End Sub

    Private Sub DXGridViewCorrelations_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewCorrelations.CustomUnboundColumnData
        If Not e.IsGetData Then Return
        Dim l_Instance As CorrelationAttachmentInstance = Context.ModelScan.GetModelCorrelationInstance(e.ListSourceRowIndex)
        If l_Instance Is Nothing OrElse l_Instance.Parent Is Nothing Then Return
        Dim l_Definition As CorrelationDefinition = l_Instance.Parent.Parent
        Select Case e.Column.FieldName
            Case "Workbook"
                Dim l_Workbook = l_Definition.ExcelWorkbook(Context)
                If l_Workbook IsNot Nothing Then e.Value = l_Workbook.Name
            Case "Worksheet"
                If l_Definition.ExcelRange IsNot Nothing Then e.Value = l_Definition.ExcelRange.Worksheet.Name
            Case "Name"
                e.Value = l_Definition.Name
            Case "CorrelationInstance"
                e.Value = l_Instance.DisplayName
        End Select
    End Sub

    ' An output's Category column (captioned Range) names its output range under the dialog's heading type.
    Private Sub DXGridViewOutputs_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewOutputs.CustomUnboundColumnData
        If Not e.IsGetData Then Return
        Dim l_Output As ModelOutput = Context.ModelScan.GetModelOutput(e.ListSourceRowIndex)
        If l_Output Is Nothing Then Return
        Select Case e.Column.FieldName
            Case "Workbook"
                e.Value = l_Output.ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.OnlyWorkbook)
            Case "Worksheet"
                e.Value = l_Output.ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.OnlyWorksheet)
            Case "Category"
                e.Value = l_Output.RangeName(DialogConfiguration.DefaultOutputRangeType)
            Case "RangeName"
                e.Value = l_Output.RangeName(HeadingType.RangeNameAsString)
            Case "Name"
                e.Value = l_Output.Name
            Case "Function"
                e.Value = l_Output.LocalFunction
        End Select
    End Sub

    ' A statistic function's Category column holds the kind of statistic (simulation result, six sigma, theoretical ...).
    Private Sub DXGridViewStatisticFunctions_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewStatisticFunctions.CustomUnboundColumnData
        If Not e.IsGetData Then Return
        Dim l_StatFunction As ModelStatFunction = Context.ModelScan.GetModelStatFunction(e.ListSourceRowIndex)
        If l_StatFunction Is Nothing Then Return
        Select Case e.Column.FieldName
            Case "Workbook"
                e.Value = l_StatFunction.ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.OnlyWorkbook)
            Case "Worksheet"
                e.Value = l_StatFunction.ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.OnlyWorksheet)
            Case "Category"
                e.Value = EnumText.StatFunctionCategory(Context, l_StatFunction.Category, True)
            Case "Name"
                e.Value = l_StatFunction.Name
            Case "Function"
                e.Value = l_StatFunction.LocalFunction
        End Select
    End Sub

    ''' <summary>
    ''' Statistics of an input are shown in its own number format; a statistic function shows its formatted value.
    ''' </summary>
    Private Sub OnGridView_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles DXGridViewInputs.CustomColumnDisplayText, DXGridViewCorrelationDetails.CustomColumnDisplayText, DXGridViewStatisticFunctions.CustomColumnDisplayText
        If e.IsForGroupRow OrElse Not TypeOf e.Value Is Double Then Return
        If sender Is DXGridViewStatisticFunctions Then
            Dim l_StatFunction As ModelStatFunction = Context.ModelScan.GetModelStatFunction(e.ListSourceRowIndex)
            If l_StatFunction IsNot Nothing Then e.DisplayText = l_StatFunction.FormattedValue
        Else
            Dim l_Input As ModelInput = Context.ModelScan.GetModelInput(e.ListSourceRowIndex)
            If l_Input IsNot Nothing Then e.DisplayText = GetInputFormattedValue(e.Column.FieldName, l_Input, CDbl(e.Value))
        End If
    End Sub

    ''' <summary>
    ''' A row whose status holds an error shows its text in red. Tables without a status column keep the grid's colours.
    ''' </summary>
    Private Sub OnGridView_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles DXGridViewInputs.RowCellStyle, DXGridViewOutputs.RowCellStyle, DXGridViewStatisticFunctions.RowCellStyle, DXGridViewCorrelationDetails.RowCellStyle
        Dim l_View = CType(sender, GridView)
        If e.RowHandle < 0 OrElse l_View.Columns.ColumnByFieldName("Status") Is Nothing Then Return
        Dim l_Status = TryCast(l_View.GetRowCellValue(e.RowHandle, "Status"), RiskTableStatusItemCollection)
        If l_Status IsNot Nothing AndAlso l_Status.Any(Function(s) s.Type = RiskTableStatusItemType.Error) Then e.Appearance.ForeColor = Color.Red
    End Sub

    ''' <summary>
    ''' Carries what the user changed in a table (hidden columns, grouping by drag) back to its fields, so the menus, the
    ''' next refresh and the stored table settings keep it.
    ''' </summary>
    Private Sub OnGridView_Layout(sender As Object, e As EventArgs) Handles DXGridViewInputs.Layout, DXGridViewOutputs.Layout, DXGridViewCorrelations.Layout, DXGridViewStatisticFunctions.Layout
        ' Layout set by the refresh itself comes from the fields; a table has columns only once they are set.
        If m_PreventEvents OrElse CType(sender, GridView).Columns.Count = 0 Then Return
        For Each l_Mode As ModelListDialogDisplayMode In [Enum].GetValues(GetType(ModelListDialogDisplayMode))
            If GetGridViewByDisplayMode(l_Mode) IsNot sender Then Continue For
            Dim l_Fields As RiskFieldInfoCollection = DialogConfiguration.GetFieldsByDisplayMode(l_Mode)
            If l_Fields Is Nothing Then Return
            For Each l_Column As GridColumn In CType(sender, GridView).Columns
                Dim l_Field As PalFieldInfo = l_Fields(l_Column.FieldName)
                If l_Field Is Nothing Then Continue For
                If l_Column.GroupIndex >= 0 Then
                    ' A grouped column leaves the rows, which hides no field.
                    l_Field.GroupEnabled = True
                    l_Field.GroupIndex = l_Column.GroupIndex
                Else
                    ' A shown column the refresh would group was ungrouped by the user; hidden ones keep their choice.
                    If l_Column.Visible AndAlso l_Field.GroupIndex >= 0 Then l_Field.GroupEnabled = False
                    l_Field.Visible = l_Column.Visible
                End If
            Next
        Next
    End Sub

    Private Sub OnGridView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles DXGridViewInputs.FocusedRowChanged, DXGridViewOutputs.FocusedRowChanged, DXGridViewStatisticFunctions.FocusedRowChanged, DXGridViewCorrelations.FocusedRowChanged, DXGridViewCorrelationDetails.FocusedRowChanged
        ' Focus moved by the refresh itself is no user choice.
        If m_PreventEvents Then Return
        SetFocusedRowByDisplayMode(DialogConfiguration.DisplayMode, CType(sender, GridView))
    End Sub

#End Region

#Region "Tabs and counts"

    Private Function GetTotalCountByDisplayMode(p_DisplayMode As ModelListDialogDisplayMode) As Integer
        With Context.ModelScan
            Select Case p_DisplayMode
                Case ModelListDialogDisplayMode.Inputs : Return .NumInputs
                Case ModelListDialogDisplayMode.Outputs : Return .NumOutputs
                Case ModelListDialogDisplayMode.StatisticFunctions : Return .NumStatFunctions
                Case ModelListDialogDisplayMode.Correlations : Return .NumCorrelationInstances
                Case Else
                    Throw New ArgumentOutOfRangeException("DisplayMode")
            End Select
        End With
    End Function

    ''' <summary>
    ''' Correlations have no issues view, so none of them counts as an issue.
    ''' </summary>
    Private Function GetIssueCountByDisplayMode(p_DisplayMode As ModelListDialogDisplayMode) As Integer
        With Context.ModelScan
            Select Case p_DisplayMode
                Case ModelListDialogDisplayMode.Inputs : Return .NumInputsWithErrors
                Case ModelListDialogDisplayMode.Outputs : Return .NumOutputsWithErrors
                Case ModelListDialogDisplayMode.StatisticFunctions : Return .NumStatFunctionsWithErrors
                Case Else : Return 0
            End Select
        End With
    End Function

    Private Function SupportsIssuesView(p_DisplayMode As ModelListDialogDisplayMode) As Boolean
        Return p_DisplayMode <> ModelListDialogDisplayMode.Correlations
    End Function

    ''' <summary>
    ''' Shows both counts while the issues view hides some items, otherwise the total alone.
    ''' </summary>
    Private Sub UpdateTabCaption(p_DisplayMode As ModelListDialogDisplayMode, p_TotalCount As Integer, p_IssueCount As Integer)
        Dim l_Page As DevExpress.XtraTab.XtraTabPage = DXTabMain.TabPages(CInt(p_DisplayMode))
        If p_IssueCount < p_TotalCount Then
            Localizer.SetControlText(l_Page, "PartialCount", p_TotalCount.ToString("N0"), p_IssueCount.ToString("N0"))
        Else
            Localizer.SetControlText(l_Page, "TotalCount", p_TotalCount.ToString("N0"))
        End If
    End Sub

#End Region

#Region "Menu actions"

    ' The export menu items in the order ApplyDefaultsToExportMenu lists them: copy data, copy with
    ' headers, print, save as PDF, export to Excel.
    Private Sub OnExportAction1(sender As Object, e As EventArgs)
        CopySelection_Click(sender, e)
    End Sub

    Private Sub OnExportAction2(sender As Object, e As EventArgs)
        CopyAll_Click(sender, e)
    End Sub

    Private Sub OnExportAction3(sender As Object, e As EventArgs)
        ReportPrintPreview_Click(sender, e)
    End Sub

    Private Sub OnExportAction4(sender As Object, e As EventArgs)
        RaiseEvent GenerateReportRequested(ReportDestinationType.PDF)
    End Sub

    Private Sub OnExportAction5(sender As Object, e As EventArgs)
        ReportActiveWorkbook_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Drops the user's columns, sorting and grouping; the refresh rebuilds them from the fields.
    ''' </summary>
    Private Sub ResetTableLayout(Optional p_View As BaseView = Nothing)
        CType(If(p_View, GetActiveGridView()), GridView).Columns.Clear()
        UpdateDialogState()
    End Sub

    Private Sub ToggleFind(Optional p_View As BaseView = Nothing)
        With CType(If(p_View, GetActiveGridView()), GridView)
            If .IsFindPanelVisible Then
                .HideFindPanel()
            Else
                .ShowFindPanel()
            End If
        End With
    End Sub

    Private Sub DisplayLayoutEditor(Optional p_View As BaseView = Nothing)
        CType(If(p_View, GetActiveGridView()), GridView).ShowCustomization()
    End Sub

    ''' <summary>
    ''' Shows or hides the percentile columns of the active table.
    ''' </summary>
    Private Sub TogglePercentileValues()
        For Each l_Field As PalFieldInfo In DialogConfiguration.ActiveFields
            If l_Field.Name.EndsWith("Percentile") Then l_Field.Visible = Not l_Field.Visible
        Next
        GetActiveGridView().Columns.Clear()
        UpdateDialogState()
    End Sub

    Private Sub FieldGroupChanged(p_Field As PalFieldInfo)
        p_Field.GroupEnabled = Not p_Field.GroupEnabled
        UpdateDialogState()
    End Sub

    Private Sub DefaultHeadingTypeChanged(p_IsOutputHeading As Boolean, p_HeadingType As HeadingType)
        If p_IsOutputHeading Then
            RaiseEvent DefaultOutputRangeTypeChanged(p_HeadingType)
        Else
            RaiseEvent DefaultInputCategoryTypeChanged(p_HeadingType)
        End If
    End Sub

    ' The first selected input decides the new state for all selected inputs, as in the menu.
    Private Sub ToggleLock()
        Dim l_Input As ModelInput = Context.ModelScan.GetModelInput(SelectedInputIndices.FirstOrDefault)
        If l_Input IsNot Nothing Then RaiseEvent LockInputsRequested(Not l_Input.HasLock)
    End Sub

    Private Sub ToggleCollect()
        Dim l_Input As ModelInput = Context.ModelScan.GetModelInput(SelectedInputIndices.FirstOrDefault)
        If l_Input IsNot Nothing Then RaiseEvent CollectInputsRequested(Not l_Input.HasCollect)
    End Sub

    Private Sub ToggleMultiway()
        Dim l_Input As ModelInput = Context.ModelScan.GetModelInput(SelectedInputIndices.FirstOrDefault)
        If l_Input IsNot Nothing Then RaiseEvent MultiWayInputsRequested(Not l_Input.IsMultiWay)
    End Sub

#End Region

End Class
