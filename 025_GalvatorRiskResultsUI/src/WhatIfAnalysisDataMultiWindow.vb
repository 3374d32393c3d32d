' Shows multi-way what-if results for one selected output in a banded grid. The grid has a general
' band plus one band per output and one per multi-way input, and each band holds Value, Change and
' PercentChange columns. UpdateWindowState builds the bands once, then on every call it resets the
' row count, re-captions the bands and shows only the selected output's band. It also sorts that
' band's PercentChange column and refreshes the output-picker lookup. Cells are filled on demand
' by the unbound-data handler, which reads the column field name ("Output_2_Value",
' "Input_0_Change") to decide between the cached output variation rows and input samples. Picking
' an output, switching simulation or asking for a report only raises events for the host to
' handle.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Drawing
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.DXGridUtil
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports System.ComponentModel

<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")>
Public Class WhatIfAnalysisDataMultiWindow
    Inherits ResultGridWindow
    Implements IWhatIfAnalysisDataMultiWindow

#Region " Private Members "
    ''' <summary>
    ''' Set for the whole of UpdateWindowState. It blocks re-entry into that method, skips header
    ''' custom drawing while the grid is rebuilt, and stops the lookup's EditValueChanged from
    ''' raising SelectedOutputChanged when the code itself changes the selection.
    ''' </summary>
    Private m_PreventEvents As Boolean = False
    ''' <summary>
    ''' Holds the MultipleSimsSelectedIndex seen at the end of the last completed UpdateWindowState.
    ''' </summary>
    Private m_OldMultipleSimsSelectedIndex As Integer = -1
    Private m_GridViewHitInfo As GridHitInfo
    ''' <summary>
    ''' Variation rows per output, filled by GetCachedData. Entries are only added, so each output's
    ''' rows are computed once for the lifetime of this window.
    ''' </summary>
    Private ReadOnly m_CachedDataDictionary As New Dictionary(Of SimulatedResultReference, IEnumerable(Of WhatIfAnalysisOutputVariation))
    ''' <summary>
    ''' Rows for the currently selected output. Row i of the grid reads element i, so this must be
    ''' assigned before the grid asks for cell data.
    ''' </summary>
    Private m_CachedData As IEnumerable(Of WhatIfAnalysisOutputVariation) = Nothing

    ''' <summary>
    ''' Splitting on this separator tells names apart: band names such as "Output_3" give two
    ''' tokens, and prefixed column field names such as "Output_3_PercentChange" give three.
    ''' </summary>
    Private Const FIELD_NAME_SEPARATOR As Char = "_"c
#End Region

#Region " Constructors/Finalizers/Creator Methods "
    Public Sub New(p_Context as RiskContext)
        MyBase.New(p_Context, new WhatIfAnalysisDataMultiWindowConfiguration())

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Localizer.SetWindowCaption()
        Me.Localizer.SetControlText(DXLabelRankInputsForOutput)
        ' Runs after InitializeComponent, because DXGridMulti and the bar manager are created by
        ' the designer code.
        DXGridUtil.RemoveIconsFromFindPanelPopups(DXGridMulti, Me.BarManager)
    End Sub
#End Region

#Region " Public Events "
    Public Event GenerateReportRequested As IWhatIfAnalysisDataMultiWindow.GenerateReportRequestedEventHandler Implements IWhatIfAnalysisDataMultiWindow.GenerateReportRequested
    Public Event ActiveSimulationChanged As IWhatIfAnalysisDataMultiWindow.ActiveSimulationChangedEventHandler Implements IWhatIfAnalysisDataMultiWindow.ActiveSimulationChanged
    Public Event SelectedOutputChanged As IWhatIfAnalysisDataMultiWindow.SelectedOutputChangedEventHandler Implements IWhatIfAnalysisDataMultiWindow.SelectedOutputChanged

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Passes the live view, so the report follows its current visible band, sort and selection.
    ''' </summary>
    Public Sub GenerateReport(p_Report as Report) Implements IWhatIfAnalysisDataMultiWindow.GenerateReport
        p_Report.GenerateGridReport(Context, me, DXGridViewMulti)
    End Sub

    ''' <summary>
    ''' Does nothing if an update is already running or the grid is busy with an async operation.
    ''' The whole body runs with m_PreventEvents set, and SelectedOutput must be non-null because it
    ''' is dereferenced throughout.
    ''' </summary>
    Public Overrides Sub UpdateWindowState() Implements IWhatIfAnalysisDataMultiWindow.UpdateWindowState
        If Not m_PreventEvents AndAlso Not DXGridViewMulti.IsAsyncInProgress Then
            Try
                m_PreventEvents = True
                MyBase.UpdateWindowState()

                Dim numSims As Integer = Context.SimulationResults.NumCompletedSimulations
                Dim multipleSimsSelectedIndex As Integer = WindowConfiguration.MultipleSimsSelectedIndex
                ' Flattened position of the selected output among all outputs × completed
                ' simulations, output-major. For example, ItemIndex 2, numSims 3 and
                ' SimulationIndex 1 give 2*3+1 = 7.
                Dim itemIndex As Integer =
                    (SelectedOutput.ItemIndex*numSims)+SelectedOutput.SimulationIndex
                Dim numGridRows As Integer = WindowConfiguration.NumGridRows
                Dim numGridColumns As Integer = WindowConfiguration.NumGridColumns
                Dim numPredefinedGridColumns As Integer = WindowConfiguration.NumPredefinedGridColumns

                ' Fetched before the grid is touched, because any refresh below calls the
                ' unbound-data handler, which reads m_CachedData.
                m_CachedData = GetCachedData(SelectedOutput)

                With DXGridMulti
                    Try
                        .BeginInit()
                        If .DataSource Is Nothing Then
                            'This code re-builds the entire grid, including the recalculation of errors, correlations, and displayed statistics.
                            'We want to do this as lazily as possible, so that the updates are less confusing to the end user.
                            'Perform initializations that are relatively quick, but may need to be re-done if the user changes the data or the windows is first opened
                            ApplyCustomizationsToGridView(DXGridViewMulti, WindowConfiguration.GeneralFields)

                            ' Output band names and number formats come from simulation 0. The
                            ' captions are replaced further down with the selected simulation's
                            ' text.
                            For outputIdx As Integer = 0 To Context.SimulationResults.NumOutputs - 1
                                Dim simResult As SimulatedOutput = Context.SimulationResults.SimulatedOutputResult(outputIdx, 0)
                                Dim bandName As String = "Output" & FIELD_NAME_SEPARATOR & outputIdx
                                Dim bandCaption As String = simResult.Name(True)
                                AddColumnsToGridView(DXGridViewMulti, WindowConfiguration.OutputFields, bandName, bandCaption, True, simResult)
                            Next

                            ' Input bands are passed p_BandFixed False, so they scroll with the
                            ' grid and the user may move them, unlike output bands, which are
                            ' pinned left.
                            For inputIdx As Integer = 0 To Context.SimulationResults.WhatIfAnalysis.NumMultiWayInputs - 1
                                Dim inputResult As SimulatedInput = Context.SimulationResults.WhatIfAnalysis.GetMultiWayInput(inputIdx, 0)
                                Dim bandName As String = "Input" & FIELD_NAME_SEPARATOR & inputIdx
                                Dim bandCaption As String = inputResult.Name(True)
                                AddColumnsToGridView(DXGridViewMulti, WindowConfiguration.InputFields, bandName, bandCaption, False, inputResult)
                            Next
                        End If

                        ' Sets how many rows the grid asks the unbound handler for.
                        TryCast(.DataSource, UnboundSource).SetRowCount(numGridRows)

                        'Update grid band names and grid band column headers
                        For Each band As GridBand In DXGridViewMulti.Bands
                            ' Bands whose names do not split into exactly two tokens are left as
                            ' they are.
                            Dim fieldNameTokens As String() = band.Name.Split(FIELD_NAME_SEPARATOR)
                            If fieldNameTokens.Length = 2 Then
                                Dim isOutput As Boolean = fieldNameTokens(0).Equals("Output", StringComparison.InvariantCultureIgnoreCase)
                                Dim index As Integer = CInt(fieldNameTokens(1))

                                If isOutput Then
                                    Dim simResult As SimulatedOutput = Context.SimulationResults.SimulatedOutputResult(index, SelectedOutput.SimulationIndex)
                                    ' The caption is three lines: name, table-header description,
                                    ' then worksheet cell address, each followed by a newline.
                                    band.Caption = String.Format("{1}{0}{2}{0}{3}{0}", Environment.NewLine, simResult.Name(True), simResult.Description(SimResultDescriptionStyle.InputOutputTableHeader, True), simResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.AutoWorksheet))
                                    ' Only the selected output's band is shown; every input band
                                    ' stays visible.
                                    band.Visible = SelectedOutput.ItemIndex = index
                                Else
                                    Dim simResult As SimulatedInput = Context.SimulationResults.WhatIfAnalysis.GetMultiWayInput(index, SelectedOutput.SimulationIndex)
                                    band.Caption = String.Format("{1}{0}{2}{0}{3}{0}", Environment.NewLine, simResult.Name(True), simResult.Description(SimResultDescriptionStyle.InputOutputTableHeader, True), simResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.AutoWorksheet))
                                End If
                            End If
                        Next
                    Catch ex As OperationCanceledException
                        ' Closing is posted rather than done inline so this method can unwind
                        ' first. Exit Sub still runs EndInit here and the outer Finally that
                        ' clears m_PreventEvents.
                        Me.BeginInvoke(New MethodInvoker(Sub() Close()))
                        Exit Sub
                    Finally
                        .EndInit()
                    End Try
                End With

                'Perform very quick data display and column widths updates last, because they block the UI and require progress reporting if they take more
                'than a couple seconds.  Unbound grid data assignment and column widths are calculated on demand.
                With DXGridViewMulti
                    .BeginUpdate()

                    ' For ItemIndex 2 this looks up "Output_2_PercentChange". The column is made
                    ' visible because, once sorted, ApplyCustomizationsToGridColumn stops the user
                    ' from hiding it.
                    Dim sortedColumn As BandedGridColumn = .Columns.ColumnByFieldName($"Output{FIELD_NAME_SEPARATOR}{SelectedOutput.ItemIndex}{FIELD_NAME_SEPARATOR}{ NameOf(WhatIfAnalysisOutputVariation.PercentChange)}")
                    sortedColumn.Visible = True
                    ' Columns use ColumnSortMode.Custom, so the order comes from
                    ' DXGridViewMulti_CustomColumnSort rather than from cell values.
                    DXGridUtil.SortColumn(sortedColumn, ColumnSortOrder.Descending)

                    DXGridUtil.SelectAllInColumn(DXGridViewMulti, sortedColumn, False, False)

                    .EndUpdate()
                    .RefreshData()
                    ' Posted so it runs after EndUpdate and RefreshData have been processed and
                    ' VisibleColumns reflects the new band layout.
                    Me.BeginInvoke(New MethodInvoker(
                        Sub()
                            Dim lastFieldName As String = .VisibleColumns.Last().FieldName
                            DXGridUtil.ApplyBestFit(DXGridViewMulti, GridBestFitMode.Fast, -1, lastFieldName, 0, 300)
                            .TopRowIndex = 0
                            .Focus()
                            ' The Note warning icon goes on whichever column is currently first
                            ' visible, if any.
                            Dim firstColumn As GridColumn = .VisibleColumns.FirstOrDefault()
                            If firstColumn IsNot Nothing Then
                                DisplayWarningIconInGridColumn(firstColumn, WindowConfiguration.GeneralFields.Note)
                            End If
                        End Sub))
                End With

                With DXLookUpEditRankInputsForOutput
                    .Properties.BeginUpdate()

                    ' Column defaults are applied only the first time, when the lookup has no data
                    ' source yet.
                    If .Properties.DataSource Is Nothing Then
                        'Design time explorer displays this ApplyDefaults code as "Code is unreachable" but it is not.
                        ApplyDefaultsToLookUpEdit(DXLookUpEditRankInputsForOutput, True)
                    End If

                    .Properties.Columns("Simulation").Visible = WindowConfiguration.MultipleSimsEnabled
                    ' EditValue is cleared before ItemIndex is set. EditValueChanged fires here,
                    ' but it returns early because m_PreventEvents is still set.
                    .EditValue = Nothing
                    ' With no single simulation chosen (index < 0), there is one row per output
                    ' per simulation; otherwise one per output. For example, 4 outputs, 3
                    ' simulations and index -1 give 12 rows.
                    TryCast(.Properties.DataSource, UnboundSource).SetRowCount(Context.SimulationResults.NumOutputs * If(multipleSimsSelectedIndex < 0, numSims, 1))
                    ' In the all-simulations list the selected row is the flattened itemIndex
                    ' computed above; otherwise it is just the output index.
                    Dim lookupEditSelectedRow As Integer = If(multipleSimsSelectedIndex < 0, itemIndex, SelectedOutput.ItemIndex)
                    .ItemIndex = lookupEditSelectedRow

                    .Properties.EndUpdate()

                End With
                m_OldMultipleSimsSelectedIndex = multipleSimsSelectedIndex
            Finally
                m_PreventEvents = False
            End Try
        End If
    End Sub
#End Region

#Region " IWhatIfAnalysisDataMultiWindow Implmentation "
    ''' <summary>
    ''' The constructor hands the base class a WhatIfAnalysisDataMultiWindowConfiguration, which is
    ''' why this cast holds.
    ''' </summary>
    Private ReadOnly Property WindowConfiguration As WhatIfAnalysisDataMultiWindowConfiguration Implements IWhatIfAnalysisDataMultiWindow.WindowConfiguration
        Get
            Return CType(MyBase.WindowConfiguration, WhatIfAnalysisDataMultiWindowConfiguration)
        End Get
    End Property
    Public Property SelectedOutput As SimulatedOutput Implements IWhatIfAnalysisDataMultiWindow.SelectedOutput
#End Region

#Region " Toolbar Methods "
    ''' <summary>
    ''' Applies the shared grid defaults, switches to cell selection with row-focus drawing, and
    ''' forces the grid to initialise so Columns.Clear removes any designer columns. It then adds
    ''' the general band from p_Fields.
    ''' </summary>
    Private Sub ApplyCustomizationsToGridView(ByRef p_GridView As BandedGridView,
                                              p_Fields As RiskFieldInfoCollection)
        With p_GridView
            MainUI.Utilities.ApplyGridViewDefaults(Me.Context, p_GridView, False, False, True, True, True, True)
            DXGridUtil.RemoveIconsFromFindPanelPopups(.GridControl, Me.BarManager)
            .ViewCaption = Localizer.ControlText(NameOf(DXGridMulti), "Report")
            .OptionsSelection.MultiSelectMode = GridMultiSelectMode.CellSelect
            .FocusRectStyle = DrawFocusRectStyle.RowFocus

            .GridControl.ForceInitialize()
            .Columns.Clear()
        End With

        AddColumnsToGridView(p_GridView, p_Fields)
    End Sub
    ''' <summary>
    ''' Adds one band and one unbound column per field. Fixed bands are pinned left, cannot be moved
    ''' and have left-aligned headers. A field named Value or Change needs p_SimResult, because that
    ''' result's number formatter and Excel format are read for it.
    ''' </summary>
    Private Sub AddColumnsToGridView(ByRef p_GridView As BandedGridView,
                                     p_Fields As RiskFieldInfoCollection,
                                     Optional p_BandName As String = Nothing,
                                     Optional p_BandCaption As String = Nothing,
                                     Optional p_BandFixed As Boolean = True,
                                     Optional p_SimResult As SimulatedResult = Nothing)
        Dim simBand As GridBand = p_GridView.Bands.Add()
        With simBand
            .Name = If(p_BandName, p_Fields.Name)
            .Caption = If(p_BandCaption, p_Fields.Caption)
            .ToolTip = .Caption
            .Fixed = If(p_BandFixed, FixedStyle.Left, FixedStyle.None)
            .OptionsBand.AllowMove = Not p_BandFixed
            .AppearanceHeader.TextOptions.HAlignment = If(p_BandFixed, HorzAlignment.Near, HorzAlignment.Default)
            .AppearanceHeader.Options.UseTextOptions = True
        End With
        For Each outputField As RiskFieldInfo In p_Fields
            Dim simulationGridColumn As BandedGridColumn = DXGridUtil.AddUnboundGridColumn(p_GridView, outputField, True)
            simulationGridColumn.DisplayFormat.FormatType = FormatType.None
            simulationGridColumn.OwnerBand = simBand
            ' Custom sort mode sends every sort through DXGridViewMulti_CustomColumnSort.
            simulationGridColumn.SortMode = ColumnSortMode.Custom
            Select Case simulationGridColumn.FieldName
                Case NameOf(WhatIfAnalysisOutputVariation.Value), "Change"
                    Dim outputRepositoryItemTextEdit As New RepositoryItemTextEdit()
                    With outputRepositoryItemTextEdit
                        .DisplayFormat.FormatType = FormatType.Custom
                        .DisplayFormat.Format = New DistributedValueFormatter(p_SimResult.NumberFormatter)
                        .XlsxFormatString = p_SimResult.ExcelNumberFormat
                    End With
                    simulationGridColumn.ColumnEdit = outputRepositoryItemTextEdit
                Case NameOf(WhatIfAnalysisOutputVariation.PercentChange)
                    Dim outputRepositoryItemTextEdit As New RepositoryItemTextEdit()
                    With outputRepositoryItemTextEdit
                        .DisplayFormat.FormatType = FormatType.Custom
                        .DisplayFormat.Format = New PercentageFormatter(Context.Language)
                        ' Excel exports show this column as a percentage with two decimals.
                        .XlsxFormatString = "0.00%"
                    End With
                    simulationGridColumn.ColumnEdit = outputRepositoryItemTextEdit
            End Select

            If p_SimResult IsNot Nothing Then
                ' Only per-result bands get the prefix, giving for example "Input_1_Change".
                ' General columns keep their bare field name, so the unbound handler treats them
                ' in its fallback branch.
                simulationGridColumn.FieldName = simBand.Name & FIELD_NAME_SEPARATOR & simulationGridColumn.FieldName
            End If
        Next
    End Sub

    Protected Overrides Sub OnExportMenuShowing(p_Menu As BarItemLinkCollection)
        MyBase.OnExportMenuShowing(p_Menu)

        ' Captured in a local so the menu lambdas below refer to this view.
        Dim gridViewCopy As GridView = DXGridViewMulti
        MainUI.Utilities.ApplyDefaultsToExportMenu(Context, p_Menu,
                                  Sub(sender, e) DXGridUtil.CopyGridView(gridViewCopy, False, True, 100000, 16000, Nothing),
                                  Sub(sender, e) DXGridUtil.CopyGridView(gridViewCopy, True, True, 100000, 16000, Nothing),
                                  Sub(sender, e) GenerateReportRequest(ReportDestinationType.Print),
                                  Sub(sender, e) GenerateReportRequest(ReportDestinationType.PDF),
                                  Sub(sender, e) GenerateReportRequest(ReportDestinationType.Excel),
                                  2)
    End Sub
    Private Sub GenerateReportRequest(p_ReportType As ReportDestinationType)
        ' Estimates the cells a report would hold, excluding 4 columns and one row. For example,
        ' 10 visible columns and 1001 rows give 6 × 1000 = 6000. The Long conversion keeps the
        ' product from overflowing Integer.
        Dim numCellsToGenerate As Long = CLng(DXGridViewMulti.VisibleColumns.Count - 4) * (DXGridViewMulti.RowCount - 1)
        ' Excel allows ten times the cells of PDF or print.
        Dim maxCells As Integer = If(p_ReportType = ReportDestinationType.Excel, 10000000, 1000000)
        Dim errorMessage As String
        If numCellsToGenerate > maxCells Then
            Select Case p_ReportType
                Case ReportDestinationType.Excel
                    errorMessage = Localizer.Message("TooManyCellsForExcelReport",
                                                     Format(maxCells, "N0"))
                Case ReportDestinationType.PDF
                    errorMessage = Localizer.Message("TooManyCellsForPDFReport",
                                                     Format(maxCells, "N0"))
                Case ReportDestinationType.Print
                    errorMessage = Localizer.Message("TooManyCellsToPrintReport",
                                                     Format(maxCells, "N0"))
                Case Else
                    ' Only Excel, PDF and Print have a size message; any other destination is
                    ' rejected.
                    Throw New ArgumentOutOfRangeException("ReportType")
            End Select
            Context.DisplayFormMessage(Me, errorMessage)
            Exit Sub
        End If
        ' Report generation itself is left to the host handling this event.
        RaiseEvent GenerateReportRequested(p_ReportType)
    End Sub
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Context.DisplayHelp(HelpContext.WhatIfResults_DataMultiWay)
    End Sub

    Protected Overrides Sub OnSimulationChanged(p_SimulationIndex As Integer)
        MyBase.OnSimulationChanged(p_SimulationIndex)

        ' Forwards the simulation switch so the host can respond to the new index.
        RaiseEvent ActiveSimulationChanged(p_SimulationIndex)
    End Sub
#End Region

#Region " Grid Methods "
    ''' <summary>
    ''' Supplies every unbound cell. Three-token field names are routed by their first token: output
    ''' cells read the cached variation row, and input cells read the input's sample at that row's
    ''' DataIndex for the selected simulation. Any exception while fetching a value is caught and
    ''' discarded.
    ''' </summary>
    Private Sub DXGridViewMulti_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewMulti.CustomUnboundColumnData
        If e.IsGetData AndAlso e.Column IsNot Nothing Then
            Try
                Dim fieldNameTokens As String() = e.Column.FieldName.Split(FIELD_NAME_SEPARATOR)
                If fieldNameTokens.Length = 3 Then
                    Dim isOutput As Boolean = fieldNameTokens(0).Equals("Output", StringComparison.InvariantCultureIgnoreCase)

                    Dim fieldName As String = fieldNameTokens(2)
                    Dim outputVariation As WhatIfAnalysisOutputVariation = m_CachedData(e.ListSourceRowIndex)
                    If isOutput Then
                        e.Value = GetOutputValue(fieldName, outputVariation)
                    Else
                        ' The middle token is the input's index, as set in the band name
                        ' "Input_n".
                        Dim inputIndex As Integer = CInt(fieldNameTokens(1))
                        Dim simIndex As Integer = SelectedOutput.SimulationIndex
                        e.Value = GetInputValue(fieldName, outputVariation.DataIndex, inputIndex, simIndex)
                    End If
                Else
                    'use this to test unbound data setup
                    e.Value = e.ListSourceRowIndex+1
                End If
            Catch ex As Exception
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Skipped while an update is running. The column's highlight colours are applied first. For
    ''' the descending-sorted column, the default header is drawn, then its inner area is
    ''' overpainted with the header's gradient and the caption and inner elements (such as glyphs)
    ''' are redrawn on top.
    ''' </summary>
    Private Sub DXGridViewMulti_CustomDrawColumnHeader(sender As Object, e As ColumnHeaderCustomDrawEventArgs) Handles DXGridViewMulti.CustomDrawColumnHeader
        If Not m_PreventEvents AndAlso e.Column IsNot Nothing Then

            ApplyCustomizationsToGridColumn(e.Column, e.Info)

            If e.Column.SortOrder = ColumnSortOrder.Descending Then
                e.DefaultDraw()
                Dim r As Rectangle = e.Bounds
                Dim b As Brush = e.Cache.GetGradientBrush(r, e.Column.AppearanceHeader.BackColor, e.Column.AppearanceHeader.BackColor2, e.Column.AppearanceHeader.GradientMode)
                ' Shrinks by one pixel on each side so the default-drawn border stays visible.
                r.Inflate(-1, -1)
                e.Graphics.FillRectangle(b, r)
                e.Appearance.DrawString(e.Cache, DirectCast(e.Info, HeaderObjectInfoArgs).Caption, DirectCast(e.Info, HeaderObjectInfoArgs).CaptionRect)
                For Each element As DrawElementInfo In DirectCast(e.Info, HeaderObjectInfoArgs).InnerElements
                    ObjectPainter.DrawObject(e.Cache, element.ElementPainter, element.ElementInfo)
                Next
                e.Handled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' For descending sorts, rows are compared by list-source index with the operands swapped, so
    ''' their order depends on position in m_CachedData, not on cell values. Other sort orders are
    ''' left to the grid.
    ''' </summary>
    Private Sub DXGridViewMulti_CustomColumnSort(sender As Object, e As CustomColumnSortEventArgs) Handles DXGridViewMulti.CustomColumnSort
        If e.Column.SortOrder = ColumnSortOrder.Descending Then
            e.Result = CInt(e.ListSourceRowIndex2).CompareTo(CInt(e.ListSourceRowIndex1))
            e.Handled = True
        End If
    End Sub

#End Region

#Region " Rank Inputs for Output Methods "
    ''' <summary>
    ''' Fills the lookup rows on demand. The record index is used as the output index together with
    ''' the configuration's selected simulation, and a row whose output comes back as Nothing gets
    ''' no values.
    ''' </summary>
    Private Sub DXLookUpEditRankInputsByOutput_GetNotInListValue(sender As Object, e As GetNotInListValueEventArgs) Handles DXLookUpEditRankInputsForOutput.GetNotInListValue
        Dim outputResult As SimulatedOutput = Context.SimulationResults.SimulatedOutputResult(e.RecordIndex, WindowConfiguration.MultipleSimsSelectedIndex)

        If outputResult IsNot Nothing Then
            Select Case e.FieldName
                Case "Index"
                    e.Value = e.RecordIndex
                Case "Name"
                    e.Value = outputResult.Name(True)
                Case "Simulation"
                    e.Value = outputResult.SimulationName
                Case "Cell"
                    e.Value = outputResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.AutoWorksheet)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Uses the same index and simulation pair as GetNotInListValue, so the raised output matches
    ''' the row the user picked. Changes made by UpdateWindowState are ignored through
    ''' m_PreventEvents.
    ''' </summary>
    Private Sub DXLookUpEditRankInputsForOutput_EditValueChanged(sender As Object, e As EventArgs) Handles DXLookUpEditRankInputsForOutput.EditValueChanged
        If m_PreventEvents Then Exit Sub

        Dim lookUpEdit As LookUpEdit = CType(sender, LookUpEdit)
        Dim outputResult As SimulatedOutput = Context.SimulationResults.SimulatedOutputResult(lookUpEdit.ItemIndex, WindowConfiguration.MultipleSimsSelectedIndex)

        RaiseEvent SelectedOutputChanged(outputResult)
    End Sub

#End Region

#Region "Data Retrieval Methods"
    ''' <summary>
    ''' A new key object is built on each call, so a cache hit depends on SimulatedResultReference's
    ''' equality, which Dictionary uses. A miss computes the rows once through
    ''' GetVariationDataMulti(True) and stores them.
    ''' </summary>
    Private Function GetCachedData(p_Output As SimulatedOutput) As IEnumerable(Of WhatIfAnalysisOutputVariation)
        Dim cachedData As IEnumerable(Of WhatIfAnalysisOutputVariation)
        Dim outputReference As SimulatedResultReference = New SimulatedResultReference(p_Output)
        If m_CachedDataDictionary.ContainsKey(outputReference) Then
            cachedData = m_CachedDataDictionary(outputReference)
        Else
            cachedData = p_Output.GetVariationDataMulti(True)
            m_CachedDataDictionary.Add(outputReference, cachedData)
        End If

        Return cachedData
    End Function

    ''' <summary>
    ''' p_IterationIndex is the output row's DataIndex, which ties the input's values to the same
    ''' iteration as the output row. A field name other than Value, Change or PercentChange returns
    ''' Nothing.
    ''' </summary>
    Private Function GetInputValue(p_FieldName As String, p_IterationIndex As Integer, p_InputIndex As Integer, p_SimIndex As Integer) As Object
        Dim result As Object = Nothing
        Dim input As SimulatedInput = Context.SimulationResults.WhatIfAnalysis.GetMultiWayInput(p_InputIndex, p_SimIndex)
        Select Case p_FieldName
            Case NameOf(WhatIfAnalysisOutputVariation.Value)
                result = input.GetSampleValue(p_IterationIndex)
            Case "Change"
                result = input.GetChangeValue(p_IterationIndex)
            Case NameOf(WhatIfAnalysisOutputVariation.PercentChange)
                result = input.GetPercentChange(p_IterationIndex)
        End Select

        Return result
    End Function
    ''' <summary>
    ''' Maps a column's field token to the matching property of the variation row; any other field
    ''' returns Nothing.
    ''' </summary>
    Private Function GetOutputValue(p_FieldName As String, p_OutputVariation As WhatIfAnalysisOutputVariation) As Object
        Dim result As Object = Nothing
        Select Case p_FieldName
            Case NameOf(WhatIfAnalysisOutputVariation.Value)
                result = p_OutputVariation.Value
            Case "Change"
                result = p_OutputVariation.ChangeValue
            Case NameOf(WhatIfAnalysisOutputVariation.PercentChange)
                result = p_OutputVariation.PercentChange
        End Select

        Return result
    End Function
#End Region

#Region " Grid Methods "
    ''' <summary>
    ''' Only prefixed PercentChange columns are touched. The descending-sorted one gets highlight
    ''' colours and cannot be hidden; the others have their colours reset to Empty and their Use
    ''' flags turned off, so they draw with the default appearance. When header info is given, as
    ''' during custom drawing, header defaults for the selected output are applied as well.
    ''' </summary>
    Friend Sub ApplyCustomizationsToGridColumn(ByRef p_GridColumn As GridColumn, Optional ByRef p_InfoArgs As GridColumnInfoArgs = Nothing)

        Dim fieldNameTokens As String() = p_GridColumn.FieldName.Split(FIELD_NAME_SEPARATOR)
        If fieldNameTokens.Length = 3 Then
            Dim isPercentChangeVariation As Boolean = fieldNameTokens(2) = NameOf(WhatIfAnalysisOutputVariation.PercentChange)
            If isPercentChangeVariation Then
                'only percentage change columns can be sorted
                With p_GridColumn
                    Dim isSorted As Boolean = (.SortOrder = ColumnSortOrder.Descending)
                    .OptionsColumn.AllowShowHide = Not isSorted
                    .AppearanceHeader.BeginUpdate()
                    .AppearanceHeader.BackColor = If(isSorted, DrawingUtil.GetHighlightColor, Color.Empty)
                    .AppearanceHeader.ForeColor = If(isSorted, DrawingUtil.GetHighlightTextColor, Color.Empty)
                    .AppearanceHeader.Options.UseBackColor = isSorted
                    .AppearanceHeader.Options.UseForeColor = isSorted
                    .AppearanceHeader.EndUpdate()
                End With
                If p_InfoArgs IsNot Nothing Then
                    Dim selectedResult As SimulatedResult = SelectedOutput
                    ApplyDefaultsToGridColumnHeader(selectedResult, p_InfoArgs)
                End If
            End If
        End If
    End Sub
#End Region

End Class
