Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports MSExcel = Microsoft.Office.Interop.Excel

''' <summary>
''' Defines a time series over a range of cells: a model is chosen in the selector, then its parameters are edited in
''' the time-series panel beside a graph of the series (with a sample path, animated on request).
''' </summary>
Public Class DefineTimeSeriesDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IDefineTSDialog

    ''' <summary>
    ''' Assigned in the constructor but not read by any member shown here.
    ''' </summary>
    Private m_Context As RiskContext
    ''' <summary>
    ''' Decides whether the model selector or the edit panel shows, what OK does and which help
    ''' topic opens.
    ''' </summary>
    Private m_UIMode As IDefineTSDialog.InterfaceMode
    ''' <summary>
    ''' While False, a UIMode change is stored without refreshing the controls; setting it back to
    ''' True refreshes once.
    ''' </summary>
    Private m_Redraw As Boolean = True

    Public Event DistributionSelected(ByVal p_DistFunctionName As String) Implements IDefineTSDialog.DistributionSelected
    Public Event DistributionParametersUpdated() Implements IDefineTSDialog.DistributionParametersUpdated
    Public Event SeriesRangeUpdateRequested(ByVal p_SeriesRange As MSExcel.Range) Implements IDefineTSDialog.SeriesRangeUpdateRequested
    Public Event DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) Implements IDefineTSDialog.DisplayExcelRangeSelector
    Public Event GraphAnimationTick() Implements IDefineTSDialog.GraphAnimationTick
    Public Event ChartInExcel(ByVal p_Graph As DT.Graphing.Graph) Implements IDefineTSDialog.ChartInExcel
    Public Event DisplayHelp(ByVal p_HelpContext As HelpContext) Implements IDefineTSDialog.DisplayHelp
    Public Event CurrentDistributionHelpRequest() Implements IDefineTSDialog.CurrentDistributionHelpRequest
    Public Event HandleDialogOK(ByRef p_ActuallyCloseWindow As Boolean) Implements IDefineTSDialog.HandleDialogOK
    Public Event DisplayGraphFormattingOptions(ByVal p_GraphControl As DT.Graphing.GraphControl) Implements IDefineTSDialog.DisplayGraphFormattingOptions
    Public Event ResetGraphToDefaults() Implements IDefineTSDialog.ResetGraphToDefaults
    Public Event ShowSamplePath(ByVal p_Show As Boolean) Implements IDefineTSDialog.ShowSamplePath
    Public Event SwitchedAnimation(ByVal p_TurnedOn As Boolean) Implements IDefineTSDialog.SwitchedAnimation

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Mode As IDefineTSDialog.InterfaceMode, ByVal p_SeriesRange As MSExcel.Range)
        MyBase.New(p_Context)
        m_Context = p_Context
        m_UIMode = p_Mode
        InitializeComponent()
        PalTSSelector.Initialize(p_Context, PalDistributionSelector.DisplayMode.TimeSeries)
        PalTSPanel.Initialize(p_Context, p_SeriesRange, BarManagerMain)
        ' Runs with m_Redraw already True, so the mode passed in is shown straight away.
        UpdateDialogState()
    End Sub

#Region "Accessors"

    ''' <summary>While False the dialog does not follow changes; turning it on shows the current state.</summary>
    Public Property Redraw As Boolean Implements IDefineTSDialog.Redraw
        Get
            Return m_Redraw
        End Get
        Set(value As Boolean)
            ' Setting True always refreshes, even if it was already True; setting False does
            ' nothing else.
            m_Redraw = value
            If value Then UpdateDialogState()
        End Set
    End Property

    Public Property UIMode As IDefineTSDialog.InterfaceMode Implements IDefineTSDialog.UIMode
        Get
            Return m_UIMode
        End Get
        Set(value As IDefineTSDialog.InterfaceMode)
            m_UIMode = value
            ' Every mode change goes through here, including the switch back to the selector that
            ' the panel requests.
            If m_Redraw Then UpdateDialogState()
        End Set
    End Property

    Public WriteOnly Property Definition As TSDefinition Implements IDefineTSDialog.Definition
        Set(value As TSDefinition)
            ' Write-only: the panel holds the definition and the dialog keeps no copy.
            PalTSPanel.Definition = value
        End Set
    End Property

    Public Property Graph As DT.Graphing.Graph Implements IDefineTSDialog.Graph
        Get
            Return PalGraphControl.Graph
        End Get
        Set(value As DT.Graphing.Graph)
            PalGraphControl.Graph = value
        End Set
    End Property

    Public Property GraphRedraw As Boolean Implements IDefineTSDialog.GraphRedraw
        Get
            ' Forwards to the graph control's own redraw flag, which is separate from the dialog's
            ' Redraw.
            Return PalGraphControl.Redraw
        End Get
        Set(value As Boolean)
            PalGraphControl.Redraw = value
        End Set
    End Property

    Public Property FormulaText As String Implements IDefineTSDialog.FormulaText
        Get
            Return DXTextFormula.Text
        End Get
        Set(value As String)
            DXTextFormula.Text = value
        End Set
    End Property

#End Region

    ''' <summary>The selector shows until a model is chosen; the panel and graph after.</summary>
    Public Sub UpdateDialogState() Implements IDefineTSDialog.UpdateDialogState
        Dim l_Selecting = (m_UIMode = IDefineTSDialog.InterfaceMode.FunctionSelector)
        PalTSSelector.Visible = l_Selecting
        SplitEdit.Visible = Not l_Selecting
        ' The timer runs only when animation is checked and the edit area is showing. Switching to
        ' the selector stops it; coming back restarts it if the box is still checked.
        TimerAnimation.Enabled = DXCheckAnimation.Checked AndAlso Not l_Selecting
    End Sub

    Public Sub UpdateSeriesRange(ByVal p_SeriesRange As MSExcel.Range) Implements IDefineTSDialog.UpdateSeriesRange
        PalTSPanel.UpdateSeriesRange(p_SeriesRange)
    End Sub

    ''' <summary>In the selector, OK picks the highlighted model; after that the controller writes the formula.</summary>
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' In the selector, OK never closes the dialog. A highlighted model is sent to the
        ' controller, and an empty choice does nothing.
        If m_UIMode = IDefineTSDialog.InterfaceMode.FunctionSelector Then
            If Not String.IsNullOrEmpty(PalTSSelector.SelectedDistribution) Then RaiseEvent DistributionSelected(PalTSSelector.SelectedDistribution)
            DialogResult = DialogResult.None
            Return
        End If
        ' Outside the selector the controller decides: clearing the flag keeps the window open.
        Dim l_Close As Boolean = True
        RaiseEvent HandleDialogOK(l_Close)
        DialogResult = If(l_Close, DialogResult.OK, DialogResult.None)
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        ' The help topic follows the mode: choosing a model or defining the series.
        RaiseEvent DisplayHelp(If(m_UIMode = IDefineTSDialog.InterfaceMode.FunctionSelector, HelpContext.TimeSeriesSelectModel, HelpContext.TimeSeriesDefine))
    End Sub

    Private Sub PalTSSelector_DistributionChoiceMade(p_FunctionName As String) Handles PalTSSelector.DistributionChoiceMade
        RaiseEvent DistributionSelected(p_FunctionName)
    End Sub

    Private Sub PalTSPanel_AboutToDisplayFunctionSelector(p_FunctionName As String) Handles PalTSPanel.AboutToDisplayFunctionSelector
        ' The current function is preselected before the switch. The switch goes through the
        ' UIMode property, so the view refreshes when Redraw is on.
        PalTSSelector.SelectedDistribution = p_FunctionName
        UIMode = IDefineTSDialog.InterfaceMode.FunctionSelector
    End Sub

    Private Sub PalTSPanel_DistributionParametersUpdated() Handles PalTSPanel.DistributionParametersUpdated
        RaiseEvent DistributionParametersUpdated()
    End Sub

    Private Sub PalTSPanel_SeriesRangeUpdateRequested(p_SeriesRange As MSExcel.Range) Handles PalTSPanel.SeriesRangeUpdateRequested
        RaiseEvent SeriesRangeUpdateRequested(p_SeriesRange)
    End Sub

    Private Sub PalTSPanel_DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Handles PalTSPanel.DisplayExcelRangeSelector
        RaiseEvent DisplayExcelRangeSelector(p_Args)
    End Sub

    Private Sub PalGraphControl_ChartInExcelRequest(sender As Object, e As EventArgs) Handles PalGraphControl.ChartInExcelRequest
        RaiseEvent ChartInExcel(PalGraphControl.Graph)
    End Sub

    Private Sub TimerAnimation_Tick(sender As Object, e As EventArgs) Handles TimerAnimation.Tick
        RaiseEvent GraphAnimationTick()
    End Sub

    Private Sub DXCheckSamplePath_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckSamplePath.CheckedChanged
        RaiseEvent ShowSamplePath(DXCheckSamplePath.Checked)
    End Sub

    Private Sub DXCheckAnimation_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckAnimation.CheckedChanged
        ' The controller hears first, then UpdateDialogState starts or stops the timer to match
        ' the box.
        RaiseEvent SwitchedAnimation(DXCheckAnimation.Checked)
        UpdateDialogState()
    End Sub

    Private Sub DXButtonGraphOptions_Click(sender As Object, e As EventArgs) Handles DXButtonGraphOptions.Click
        RaiseEvent DisplayGraphFormattingOptions(PalGraphControl)
    End Sub

    Private Sub DXButtonResetGraph_Click(sender As Object, e As EventArgs) Handles DXButtonResetGraph.Click
        RaiseEvent ResetGraphToDefaults()
    End Sub

    Private Sub DXButtonModelHelp_Click(sender As Object, e As EventArgs) Handles DXButtonModelHelp.Click
        RaiseEvent CurrentDistributionHelpRequest()
    End Sub

End Class
