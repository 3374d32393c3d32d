Imports Galvator.DT.Core
Imports TS = Galvator.DT.TimeSeries
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports XL = Microsoft.Office.Interop.Excel

''' <summary>
''' The time-series models fitted to one series, ranked by the statistic the setup chose. The selected fit is drawn
''' (history and forecast) with its function, which can be written to cells; Back returns to the fit settings.
''' </summary>
Public Class TSFittingResultsDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements ITSFittingResultsDialog

    ''' <summary>
    ''' Context passed to the base dialog, kept here for strings, localization and the debug log.
    ''' </summary>
    Private m_Context As RiskContext
    Private m_Setup As TSFittingSetup
    Private m_Input As TS.FitInput
    ''' <summary>
    ''' Holds only the valid fits, in the same order as the rows of ListViewFits, because
    ''' SelectedFit maps a row index straight into this list.
    ''' </summary>
    Private m_Fits As New List(Of TS.FitResult)
    ''' <summary>
    ''' Definition of the fit now shown; it stays Nothing when no fit is shown or building it
    ''' failed, and the Write button depends on it.
    ''' </summary>
    Private m_Definition As TSDefinition
    ''' <summary>
    ''' Created on the first fit that is shown and then reused for later selections.
    ''' </summary>
    Private m_GraphManager As TimeSeriesDefinitionGraphManager
    ''' <summary>
    ''' Set only by the Back button; the caller reads it after the dialog closes with Cancel.
    ''' </summary>
    Private m_BackToSettings As Boolean

    Public Event DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) Implements ITSFittingResultsDialog.DisplayExcelRangeSelector
    Public Event ChartInExcel(ByVal p_Graph As DT.Graphing.Graph) Implements ITSFittingResultsDialog.ChartInExcel
    Public Event DisplayGraphFormattingOptions(p_GraphControl As DT.Graphing.GraphControl) Implements ITSFittingResultsDialog.DisplayGraphFormattingOptions

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        m_Context = p_Context
        InitializeComponent()
        CancelButtonVisible = False
        OKButtonText = m_Context.CommonString(CommonString.Close)
        ' The columns are one model column, then one column per statistic in g_AllTypes order;
        ' UpdateWindow fills each row's cells in that same order.
        ListViewFits.Columns.Add(Localizer.Message("ModelColumn"), 110)
        For Each l_Type In TS.Statistic.g_AllTypes
            ListViewFits.Columns.Add(TS.Statistic.TypeToString(l_Type), 70)
        Next
    End Sub

    Public ReadOnly Property BackToSettings As Boolean Implements ITSFittingResultsDialog.BackToSettings
        Get
            Return m_BackToSettings
        End Get
    End Property

    ''' <summary>Lists the successful fits, best first by the setup's statistic, and selects the best.</summary>
    Public Sub UpdateWindow(ByVal p_Setup As TSFittingSetup, ByVal p_Input As TS.FitInput, ByVal p_Results As TS.FitResults) Implements ITSFittingResultsDialog.UpdateWindow
        m_Setup = p_Setup
        m_Input = p_Input
        ' Invalid fits are dropped, and the rest are sorted ascending by ValueForRanking, so the
        ' smallest ranking value comes first. For example, fits ranked 3.2 and 1.5 show the 1.5
        ' fit in row 0.
        m_Fits = p_Results.Where(Function(r) r.Valid).OrderBy(Function(r) r.GetStatistic(p_Setup.FitStatisticType).ValueForRanking).ToList()
        ' The caption uses the input's name and falls back to the setup's name when the input name
        ' is empty.
        Text = Localizer.Message("Caption", If(String.IsNullOrEmpty(p_Input.Name), p_Setup.Name, p_Input.Name))
        ListViewFits.BeginUpdate()
        ListViewFits.Items.Clear()
        For Each l_Fit In m_Fits
            ListViewFits.Items.Add(New ListViewItem({l_Fit.Series.Model.ToString()}.Concat(TS.Statistic.g_AllTypes.Select(Function(t) l_Fit.GetStatistic(t).ToString())).ToArray()))
        Next
        ListViewFits.EndUpdate()
        ' Selecting row 0 raises SelectedIndexChanged, which shows that fit. With no valid fits,
        ' ShowFit(Nothing) clears the graph and the function text instead.
        If m_Fits.Count > 0 Then ListViewFits.Items(0).Selected = True Else ShowFit(Nothing)
    End Sub

    Private ReadOnly Property SelectedFit As TS.FitResult
        Get
            ' Nothing when no row is selected; otherwise the first selected row indexes m_Fits.
            Return If(ListViewFits.SelectedIndices.Count = 0, Nothing, m_Fits(ListViewFits.SelectedIndices(0)))
        End Get
    End Property

    ''' <summary>The fitted model as a time-series definition starting after the last data value, as the batch fit writes it.</summary>
    Private Function DefinitionOfFit(p_Fit As TS.FitResult) As TSDefinition
        ' The same start is used for the parameters and for the transformation, so both describe
        ' the series from the same point.
        Dim l_Start = p_Fit.GetStartParametersEnd()
        Dim l_Parameters = p_Fit.ParameterListAtRisk(l_Start).Select(Function(p) New FlexibleValue(m_Context, p, False, Nothing)).ToArray()
        Dim l_Definition As New TSDefinition(m_Context, StringUtil.RemoveLeadingString(p_Fit.Series.Model.FunctionNameAtRisk, "Risk"), Nothing, Nothing, Nothing, l_Parameters)
        ' A transformation is attached only when the fitted input had one.
        If m_Input.Transformation IsNot Nothing Then l_Definition.SetTransformationNative(m_Input.Transformation.GetTransformationNativeObject(l_Start))
        Return l_Definition
    End Function

    Private Sub ShowFit(p_Fit As TS.FitResult)
        ' The state is reset before building, so a failure below leaves no definition and the
        ' Write button disabled.
        m_Definition = Nothing
        DXTextFunction.Text = ""
        DXButtonWrite.Enabled = False
        If p_Fit Is Nothing Then
            PalGraphControl.Graph = Nothing
            Return
        End If
        ' The function text is set outside the Try, so it still shows when the definition or graph
        ' cannot be built.
        DXTextFunction.Text = p_Fit.FunctionStringAtRisk(p_Fit.GetStartParametersEnd(), m_Context.ExcelLocalization.ListSeparator)
        Try
            m_Definition = DefinitionOfFit(p_Fit)
            If m_GraphManager Is Nothing Then m_GraphManager = New TimeSeriesDefinitionGraphManager(m_Context, True, Nothing, False)
            With m_GraphManager
                .SourceDefinition = m_Definition
                .HistoricalData = m_Input.DataOriginal
                ' The history is placed so that its last value falls at period 0 and the forecast
                ' begins at 1. For example, 10 values start at 1 - 10 = -9.
                .HistoricalDataStartAt = 1 - m_Input.DataOriginal.Length
                ' At least one forecast period is drawn, even when ForecastLength is 0.
                .NumberOfTimePeriods = Math.Max(1, m_Setup.ForecastLength)
                .Update()
            End With
            PalGraphControl.Graph = m_GraphManager.Graph
            DXButtonWrite.Enabled = True
        Catch ex As Exception
            ' Failures are only logged; the Write button stays disabled because the line that
            ' enables it was not reached.
            m_Context.DebugLog.WriteText("Time series fit graph: " & ex.Message)
        End Try
    End Sub

    Private Sub ListViewFits_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewFits.SelectedIndexChanged
        ' When the selection is cleared, the fit already shown stays on display.
        If SelectedFit IsNot Nothing Then ShowFit(SelectedFit)
    End Sub

    Private Sub DXButtonBack_Click(sender As Object, e As EventArgs) Handles DXButtonBack.Click
        m_BackToSettings = True
        ' Closing with Cancel together with the BackToSettings flag lets the caller tell Back
        ' apart from Close.
        DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>The selected fit's function goes into the chosen cells as one array formula.</summary>
    Private Sub DXButtonWrite_Click(sender As Object, e As EventArgs) Handles DXButtonWrite.Click
        If m_Definition Is Nothing Then Return
        ' Copied to a local so the range callback writes the definition current at the click, even
        ' if the selection changes before the cells are chosen.
        Dim l_Definition = m_Definition
        RaiseEvent DisplayExcelRangeSelector(New ExcelRangeSelectorEventArgs(m_Context, Sub(p_Range As XL.Range) Dtools.SetArrayFormulaEnglish(p_Range, l_Definition.ExcelFunction()),
                                                                             "", Localizer.Message("SelectCellsForFunction")))
    End Sub

    Private Sub DXButtonGraphOptions_Click(sender As Object, e As EventArgs) Handles DXButtonGraphOptions.Click
        ' The formatting options are only offered when a graph is shown.
        If PalGraphControl.Graph IsNot Nothing Then RaiseEvent DisplayGraphFormattingOptions(PalGraphControl)
    End Sub

    Private Sub PalGraphControl_ChartInExcelRequest(sender As Object, e As EventArgs) Handles PalGraphControl.ChartInExcelRequest
        RaiseEvent ChartInExcel(PalGraphControl.Graph)
    End Sub

End Class
