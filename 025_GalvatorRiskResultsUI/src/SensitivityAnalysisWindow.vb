Imports System.Data
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main

''' <summary>
''' The sensitivity of each output to the inputs: one row per input with saved samples, ranked by
''' the selected output's sensitivity value, and one value column per output of the shown
''' simulation(s), computed with the window's sensitivity settings.
''' </summary>
Public Class SensitivityAnalysisWindow
    Inherits ResultsUI.ResultGridWindow
    Implements MainUI.ISensitivityAnalysisWindow

#Region "Event Declarations"
    ''' <summary>
    ''' Private events that implement the interface's events: listeners reach them only through a
    ''' MainUI.ISensitivityAnalysisWindow reference, and the window raises them from its grid, combo
    ''' and menu handlers.
    ''' </summary>
    Private Event ActiveSimulationChanged(p_SimIndex As Integer) Implements MainUI.ISensitivityAnalysisWindow.ActiveSimulationChanged
    Private Event DisplayFilterDialog(p_SimResult As SimulatedResult) Implements MainUI.ISensitivityAnalysisWindow.DisplayFilterDialog
    Private Event DisplayDistributionGraph(p_DistributionDisplayFormat As DistDisplayFormat, p_DistributionSecondaryOverlay As DistSecondaryAxisOverlay, p_IsOverlay As Boolean) Implements MainUI.ISensitivityAnalysisWindow.DisplayDistributionGraph
    Private Event DisplaySensitivityGraph(p_SensitivityGraphType As SensitivityGraphType, p_IsOverlay As Boolean) Implements MainUI.ISensitivityAnalysisWindow.DisplaySensitivityGraph
    Private Event DisplayScenarioGraph(p_ScenarioIndex As Integer) Implements MainUI.ISensitivityAnalysisWindow.DisplayScenarioGraph
    Private Event GenerateReportRequested(p_ReportType As ReportDestinationType) Implements MainUI.ISensitivityAnalysisWindow.GenerateReportRequested
    Private Event SelectedOutputChanged(p_SimResult As SimulatedResult) Implements MainUI.ISensitivityAnalysisWindow.SelectedOutputChanged
    Private Event SelectedCalculationMethodChanged(p_CalculationMethod As SensitivityTornadoFormat) Implements MainUI.ISensitivityAnalysisWindow.SelectedCalculationMethodChanged
    Private Event ShowScatterPlotMatrixChecked(p_Checked As Boolean) Implements MainUI.ISensitivityAnalysisWindow.ShowScatterPlotMatrixChecked
    Private Event DisplaySensitivitySettingsDialog() Implements MainUI.ISensitivityAnalysisWindow.DisplaySensitivitySettingsDialog
    Private Event GraphDragStart() Implements MainUI.ISensitivityAnalysisWindow.GraphDragStart
    Private Event FocusedInputChanged(p_SimResultRef As SimulatedResultReference) Implements MainUI.ISensitivityAnalysisWindow.FocusedInputChanged
    Private Event FocusedOutputChanged(p_SimResultRef As SimulatedResultReference) Implements MainUI.ISensitivityAnalysisWindow.FocusedOutputChanged
#End Region

#Region "Member Data"
    ''' <summary>
    ''' Owns the grid, its view, the output combo and the scatter-matrix check box; the
    ''' SelectedOutput and focus properties pass straight through to it.
    ''' </summary>
    Private m_Grid As AnalysisGrid
    Private m_SelectedOutput As SimulatedResult
    ''' <summary>
    ''' Read by the grid's value function and by the method combo's handler; assigned only through
    ''' SensitivitySettings.
    ''' </summary>
    Private m_Settings As SensitivitySettings
#End Region

    Public Sub New(ByVal p_Context As RiskContext)
        ' The base stores this configuration; WindowConfiguration casts it back to this type.
        MyBase.New(p_Context, New MainUI.SensitivityAnalysisWindowConfiguration)
        InitializeComponent()
        m_Grid = New AnalysisGrid(Me, DXGridMain, DXGridViewMain, DXComboOutput, DXCheckScatterMatrix,
                                  Function(p_Output) p_Output.GetSensitivityValues(m_Settings))
        ' Grid events are raised again as the interface's events, so listeners only ever see the
        ' window.
        AddHandler m_Grid.OutputPicked, Sub(p_Output) RaiseEvent SelectedOutputChanged(p_Output)
        AddHandler m_Grid.InputFocused, Sub(p_Ref) RaiseEvent FocusedInputChanged(p_Ref)
        AddHandler m_Grid.OutputFocused, Sub(p_Ref) RaiseEvent FocusedOutputChanged(p_Ref)
        AddHandler m_Grid.ScatterMatrixChecked, Sub(p_Checked) RaiseEvent ShowScatterPlotMatrixChecked(p_Checked)
        AddHandler m_Grid.DragStarted, Sub() RaiseEvent GraphDragStart()
        ' Fills the method combo with every SensitivityTornadoFormat value as a boxed enum. The
        ' CType calls in the combo handler unbox SelectedItem back to that enum.
        For Each l_Method As SensitivityTornadoFormat In [Enum].GetValues(GetType(SensitivityTornadoFormat))
            DXComboMethod.Properties.Items.Add(l_Method)
        Next
    End Sub

#Region "ISensitivityAnalysisWindow"
    Public Shadows ReadOnly Property WindowConfiguration As MainUI.SensitivityAnalysisWindowConfiguration Implements MainUI.ISensitivityAnalysisWindow.WindowConfiguration
        Get
            ' The cast holds because the constructor passed a
            ' SensitivityAnalysisWindowConfiguration; Shadows gives callers the specific type.
            Return DirectCast(MyBase.WindowConfiguration, MainUI.SensitivityAnalysisWindowConfiguration)
        End Get
    End Property

    Public Property SelectedOutput As SimulatedResult Implements MainUI.ISensitivityAnalysisWindow.SelectedOutput
        Get
            Return m_Grid.SelectedOutput
        End Get
        Set(value As SimulatedResult)
            m_Grid.SelectedOutput = value
        End Set
    End Property

    Public Property SensitivitySettings As SensitivitySettings Implements MainUI.ISensitivityAnalysisWindow.SensitivitySettings
        Get
            Return m_Settings
        End Get
        Set(value As SensitivitySettings)
            ' Only stores the settings; the combo and grid catch up at the next UpdateWindowState.
            m_Settings = value
        End Set
    End Property

    Public Property ShowScatterPlotMatrix As Boolean Implements MainUI.ISensitivityAnalysisWindow.ShowScatterPlotMatrix
        Get
            ' The getter reads the check box itself, while the setter goes through the grid.
            Return DXCheckScatterMatrix.Checked
        End Get
        Set(value As Boolean)
            m_Grid.SetScatterMatrix(value)
        End Set
    End Property

    Public Property FocusedInput As SimulatedResultReference Implements MainUI.ISensitivityAnalysisWindow.FocusedInput
        Get
            Return m_Grid.FocusedInput
        End Get
        Set(value As SimulatedResultReference)
            m_Grid.FocusedInput = value
        End Set
    End Property

    Public Property FocusedOutput As SimulatedResultReference Implements MainUI.ISensitivityAnalysisWindow.FocusedOutput
        Get
            Return m_Grid.FocusedOutput
        End Get
        Set(value As SimulatedResultReference)
            m_Grid.FocusedOutput = value
        End Set
    End Property

    Public Overrides Sub UpdateWindowState() Implements MainUI.ISensitivityAnalysisWindow.UpdateWindowState
        MyBase.UpdateWindowState()
        ' Setting SelectedItem can raise SelectedIndexChanged. The handler then finds the item
        ' equal to m_Settings.CalculationMethod and exits, so this sync never raises
        ' SelectedCalculationMethodChanged.
        If m_Settings IsNot Nothing Then DXComboMethod.SelectedItem = m_Settings.CalculationMethod
        ' The grid is rebuilt last, with values from the current m_Settings through the value
        ' function. Fields?.Note gives Nothing when the configuration has no fields.
        m_Grid.Update(WindowConfiguration.MultipleSimsSelectedIndex, WindowConfiguration.NumGridRows, WindowConfiguration.Fields?.Note)
    End Sub

    Public Sub GenerateReport(p_Report As Report) Implements MainUI.ISensitivityAnalysisWindow.GenerateReport
        ' The report reads the grid view, so it matches what is shown.
        p_Report.GenerateGridReport(Context, Me, DXGridViewMain)
    End Sub
#End Region

#Region "Toolbar"
    Friend Sub ApplyCustomizationsToGridColumn(ByRef p_GridColumn As GridColumn, Optional ByRef p_InfoArgs As DevExpress.XtraGrid.Drawing.GridColumnInfoArgs = Nothing)
        m_Grid.CustomizeColumn(p_GridColumn)
    End Sub

    Private Sub DXComboMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboMethod.SelectedIndexChanged
        ' The handler exits when there are no settings, no selection, or the same method already
        ' set. For example, if the settings hold method A and the user picks B, the event is
        ' raised with B. m_Settings itself is not changed here.
        If m_Settings Is Nothing OrElse DXComboMethod.SelectedItem Is Nothing OrElse CType(DXComboMethod.SelectedItem, SensitivityTornadoFormat) = m_Settings.CalculationMethod Then Exit Sub
        RaiseEvent SelectedCalculationMethodChanged(CType(DXComboMethod.SelectedItem, SensitivityTornadoFormat))
    End Sub

    Protected Overrides Sub OnSimulationChanged(p_SimulationIndex As Integer)
        MyBase.OnSimulationChanged(p_SimulationIndex)
        ' The base processes the change before listeners hear the new index.
        RaiseEvent ActiveSimulationChanged(p_SimulationIndex)
    End Sub

    Protected Overrides Sub OnFilterClick(p_IsChecked As Boolean)
        MyBase.OnFilterClick(p_IsChecked)
        ' The grid's selected output goes with the request and may be Nothing.
        RaiseEvent DisplayFilterDialog(m_Grid.SelectedOutput)
    End Sub

    Protected Overrides Sub OnExploreMenuShowing(p_Menu As BarItemLinkCollection)
        MyBase.OnExploreMenuShowing(p_Menu)
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("ExploreDistribution"), Sub(s, e) RaiseEvent DisplayDistributionGraph(DistDisplayFormat.Automatic, DistSecondaryAxisOverlay.None, False))
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("ExploreTornado"), Sub(s, e) RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.TornadoRegressionCoefficients, False))
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("ExploreSpider"), Sub(s, e) RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.SpiderChangeInOutputStatistic, False), WindowConfiguration.SupportsSpiderGraphs)
        ' Always asks for scenario index 0. The last argument comes from the configuration's
        ' SupportsScenarioGraphs.
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("ExploreScenario"), Sub(s, e) RaiseEvent DisplayScenarioGraph(0), WindowConfiguration.SupportsScenarioGraphs)
    End Sub

    Protected Overrides Sub OnExportMenuShowing(p_Menu As BarItemLinkCollection)
        MyBase.OnExportMenuShowing(p_Menu)
        ' The grid builds the report items; each reports its destination type, which is raised as
        ' GenerateReportRequested.
        m_Grid.AddReportItems(p_Menu, Sub(p_Type) RaiseEvent GenerateReportRequested(p_Type))
    End Sub

    Protected Overrides Sub OnSettingsMenuShowing(p_Menu As DevExpress.Utils.Menu.DXPopupMenu)
        MyBase.OnSettingsMenuShowing(p_Menu)
        DXPopupMenuUtil.AddMenuItem(p_Menu.Items, Localizer.MiscText("SensitivitySettings"), Sub(s, e) RaiseEvent DisplaySensitivitySettingsDialog())
    End Sub
#End Region

End Class
