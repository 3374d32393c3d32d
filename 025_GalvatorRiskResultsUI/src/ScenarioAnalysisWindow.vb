Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Columns
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main

''' <summary>
''' The scenario analysis of each output: one row per input with saved samples, ranked by its
''' significance in the selected scenario of the selected output, and one value column per output
''' of the shown simulation(s).
''' </summary>
Public Class ScenarioAnalysisWindow
    Inherits ResultsUI.ResultGridWindow
    Implements MainUI.IScenarioAnalysisWindow

#Region "Event Declarations"
    ''' <summary>
    ''' These events are Private yet implement the interface's events, so code can subscribe to them
    ''' only through a MainUI.IScenarioAnalysisWindow reference; the window raises them from its
    ''' grid, combo and menu handlers below.
    ''' </summary>
    Private Event ActiveSimulationChanged(ByVal p_SimIndex As Integer) Implements MainUI.IScenarioAnalysisWindow.ActiveSimulationChanged
    Private Event DisplayFilterDialog(ByVal p_SimResult As SimulatedResult) Implements MainUI.IScenarioAnalysisWindow.DisplayFilterDialog
    Private Event DisplayDistributionGraph(ByVal p_DistributionDisplayFormat As DistDisplayFormat, ByVal p_DistributionSecondaryOverlay As DistSecondaryAxisOverlay, ByVal p_IsOverlay As Boolean) Implements MainUI.IScenarioAnalysisWindow.DisplayDistributionGraph
    Private Event DisplaySensitivityGraph(ByVal p_SensitivityGraphType As SensitivityGraphType, ByVal p_IsOverlay As Boolean) Implements MainUI.IScenarioAnalysisWindow.DisplaySensitivityGraph
    Private Event DisplayScenarioGraph(ByVal p_ScenarioIndex As Integer) Implements MainUI.IScenarioAnalysisWindow.DisplayScenarioGraph
    Private Event GenerateReportRequested(ByVal p_ReportType As ReportDestinationType) Implements MainUI.IScenarioAnalysisWindow.GenerateReportRequested
    Private Event SelectedOutputChanged(ByVal p_SimResult As SimulatedResult) Implements MainUI.IScenarioAnalysisWindow.SelectedOutputChanged
    Private Event SelectedScenarioChanged(ByVal p_Scenario As Integer) Implements MainUI.IScenarioAnalysisWindow.SelectedScenarioChanged
    Private Event ShowScatterPlotMatrixChecked(ByVal p_Checked As Boolean) Implements MainUI.IScenarioAnalysisWindow.ShowScatterPlotMatrixChecked
    Private Event DisplayScenarioSettingsDialog() Implements MainUI.IScenarioAnalysisWindow.DisplayScenarioSettingsDialog
    Private Event GraphDragStart() Implements MainUI.IScenarioAnalysisWindow.GraphDragStart
    Private Event FocusedInputChanged(ByVal p_SimResultRef As SimulatedResultReference) Implements MainUI.IScenarioAnalysisWindow.FocusedInputChanged
    Private Event FocusedOutputChanged(ByVal p_SimResultRef As SimulatedResultReference) Implements MainUI.IScenarioAnalysisWindow.FocusedOutputChanged
#End Region

    ''' <summary>
    ''' Holds the grid, its view, the output combo and the scatter-matrix check box; the output and
    ''' focus properties below keep no state of their own and read or write through this object.
    ''' </summary>
    Private m_Grid As AnalysisGrid
    Private m_Settings As ScenarioSettings
    ''' <summary>
    ''' Index into m_Settings.Scenarios. The grid's value function, the scenario combo and the
    ''' Explore menu all read it, so one assignment affects all three.
    ''' </summary>
    Private m_SelectedScenario As Integer
    ''' <summary>
    ''' True only while UpdateWindowState refills the scenario combo, so the combo's own index
    ''' changes there do not come back as SelectedScenarioChanged.
    ''' </summary>
    Private m_PreventEvents As Boolean

    Public Sub New(ByVal p_Context As RiskContext)
        ' The base class keeps this configuration object, and the WindowConfiguration property
        ' below casts it back to this type.
        MyBase.New(p_Context, New MainUI.ScenarioAnalysisWindowConfiguration)
        InitializeComponent()
        ' The lambda reads m_Settings and m_SelectedScenario each time the grid calls it, not when
        ' the grid is built. A later setter call therefore shows after the next Update. While no
        ' settings are set, every output yields Nothing.
        m_Grid = New AnalysisGrid(Me, DXGridMain, DXGridViewMain, DXComboOutput, DXCheckScatterMatrix,
                                  Function(p_Output) If(m_Settings Is Nothing, Nothing, p_Output.GetScenarioValues(m_Settings, m_SelectedScenario)))
        ' Each grid event is raised again as the matching interface event, so listeners only ever
        ' see the window as the source.
        AddHandler m_Grid.OutputPicked, Sub(p_Output) RaiseEvent SelectedOutputChanged(p_Output)
        AddHandler m_Grid.InputFocused, Sub(p_Ref) RaiseEvent FocusedInputChanged(p_Ref)
        AddHandler m_Grid.OutputFocused, Sub(p_Ref) RaiseEvent FocusedOutputChanged(p_Ref)
        AddHandler m_Grid.ScatterMatrixChecked, Sub(p_Checked) RaiseEvent ShowScatterPlotMatrixChecked(p_Checked)
        AddHandler m_Grid.DragStarted, Sub() RaiseEvent GraphDragStart()
    End Sub

#Region "IScenarioAnalysisWindow"
    Public Shadows ReadOnly Property WindowConfiguration As MainUI.ScenarioAnalysisWindowConfiguration Implements MainUI.IScenarioAnalysisWindow.WindowConfiguration
        Get
            ' The cast cannot fail because the constructor gave the base a
            ' ScenarioAnalysisWindowConfiguration; Shadows hides the base property's less specific
            ' type.
            Return DirectCast(MyBase.WindowConfiguration, MainUI.ScenarioAnalysisWindowConfiguration)
        End Get
    End Property

    Public Property SelectedOutput As SimulatedResult Implements MainUI.IScenarioAnalysisWindow.SelectedOutput
        Get
            Return m_Grid.SelectedOutput
        End Get
        Set(value As SimulatedResult)
            m_Grid.SelectedOutput = value
        End Set
    End Property

    Public Property SelectedScenario As Integer Implements MainUI.IScenarioAnalysisWindow.SelectedScenario
        Get
            Return m_SelectedScenario
        End Get
        Set(value As Integer)
            ' Only stores the index; the combo and grid change at the next UpdateWindowState.
            m_SelectedScenario = value
        End Set
    End Property

    Public Property ScenarioSettings As ScenarioSettings Implements MainUI.IScenarioAnalysisWindow.ScenarioSettings
        Get
            Return m_Settings
        End Get
        Set(value As ScenarioSettings)
            ' Only stores the settings; the scenario list and grid values change at the next
            ' UpdateWindowState.
            m_Settings = value
        End Set
    End Property

    Public Property ShowScatterPlotMatrix As Boolean Implements MainUI.IScenarioAnalysisWindow.ShowScatterPlotMatrix
        Get
            ' The getter reads the check box directly, while the setter goes through the grid.
            Return DXCheckScatterMatrix.Checked
        End Get
        Set(value As Boolean)
            m_Grid.SetScatterMatrix(value)
        End Set
    End Property

    Public Property FocusedInput As SimulatedResultReference Implements MainUI.IScenarioAnalysisWindow.FocusedInput
        Get
            Return m_Grid.FocusedInput
        End Get
        Set(value As SimulatedResultReference)
            m_Grid.FocusedInput = value
        End Set
    End Property

    Public Property FocusedOutput As SimulatedResultReference Implements MainUI.IScenarioAnalysisWindow.FocusedOutput
        Get
            Return m_Grid.FocusedOutput
        End Get
        Set(value As SimulatedResultReference)
            m_Grid.FocusedOutput = value
        End Set
    End Property

    ''' <summary>Lists the scenarios of the settings and rebuilds the grid for the selected one.</summary>
    Public Overrides Sub UpdateWindowState() Implements MainUI.IScenarioAnalysisWindow.UpdateWindowState
        MyBase.UpdateWindowState()
        ' Clearing and adding items, and setting SelectedIndex, can all raise
        ' SelectedIndexChanged; the flag makes the handler ignore them until it is reset below.
        m_PreventEvents = True
        DXComboScenario.Properties.Items.Clear()
        If m_Settings?.Scenarios IsNot Nothing Then
            For Each l_Scenario In m_Settings.Scenarios
                DXComboScenario.Properties.Items.Add(l_Scenario.Description(Context))
            Next
        End If
        ' With three scenarios and m_SelectedScenario = 1, item 1 is selected. With
        ' m_SelectedScenario = 5, or with no settings (zero items), the index is -1 and the combo
        ' shows nothing.
        DXComboScenario.SelectedIndex = If(m_SelectedScenario < DXComboScenario.Properties.Items.Count, m_SelectedScenario, -1)
        m_PreventEvents = False
        ' Runs after the combo is filled and the flag is cleared, so the grid is rebuilt for the
        ' current scenario through the value function. Fields?.Note passes Nothing when the
        ' configuration has no fields.
        m_Grid.Update(WindowConfiguration.MultipleSimsSelectedIndex, WindowConfiguration.NumGridRows, WindowConfiguration.Fields?.Note)
    End Sub

    Public Sub GenerateReport(ByVal p_Report As Report) Implements MainUI.IScenarioAnalysisWindow.GenerateReport
        ' The report is built from the grid view, so it follows the rows and columns as they are
        ' shown.
        p_Report.GenerateGridReport(Context, Me, DXGridViewMain)
    End Sub
#End Region

#Region "Toolbar"
    Friend Sub ApplyCustomizationsToGridColumn(ByRef p_GridColumn As GridColumn, Optional ByRef p_InfoArgs As DevExpress.XtraGrid.Drawing.GridColumnInfoArgs = Nothing)
        m_Grid.CustomizeColumn(p_GridColumn)
    End Sub

    Private Sub DXComboScenario_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboScenario.SelectedIndexChanged
        ' Skips changes made by UpdateWindowState and a cleared selection (-1). The handler only
        ' raises the event; m_SelectedScenario changes only through the SelectedScenario setter.
        If m_PreventEvents OrElse DXComboScenario.SelectedIndex < 0 Then Exit Sub
        RaiseEvent SelectedScenarioChanged(DXComboScenario.SelectedIndex)
    End Sub

    Protected Overrides Sub OnSimulationChanged(p_SimulationIndex As Integer)
        MyBase.OnSimulationChanged(p_SimulationIndex)
        ' The base handles the change first, then listeners are told the new index.
        RaiseEvent ActiveSimulationChanged(p_SimulationIndex)
    End Sub

    Protected Overrides Sub OnFilterClick(p_IsChecked As Boolean)
        MyBase.OnFilterClick(p_IsChecked)
        ' Passes the grid's selected output, which is Nothing when none is picked.
        RaiseEvent DisplayFilterDialog(m_Grid.SelectedOutput)
    End Sub

    Protected Overrides Sub OnExploreMenuShowing(p_Menu As BarItemLinkCollection)
        MyBase.OnExploreMenuShowing(p_Menu)
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("ExploreDistribution"), Sub(s, e) RaiseEvent DisplayDistributionGraph(DistDisplayFormat.Automatic, DistSecondaryAxisOverlay.None, False))
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("ExploreTornado"), Sub(s, e) RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.TornadoRegressionCoefficients, False), WindowConfiguration.SupportsSpiderGraphs)
        ' The lambda reads m_SelectedScenario when the item is clicked, so the graph opens for the
        ' scenario selected at that moment.
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("ExploreScenario"), Sub(s, e) RaiseEvent DisplayScenarioGraph(m_SelectedScenario))
    End Sub

    Protected Overrides Sub OnExportMenuShowing(p_Menu As BarItemLinkCollection)
        MyBase.OnExportMenuShowing(p_Menu)
        ' The grid adds the report items; each one calls back with its destination type, which is
        ' raised as GenerateReportRequested.
        m_Grid.AddReportItems(p_Menu, Sub(p_Type) RaiseEvent GenerateReportRequested(p_Type))
    End Sub

    Protected Overrides Sub OnSettingsMenuShowing(p_Menu As DevExpress.Utils.Menu.DXPopupMenu)
        MyBase.OnSettingsMenuShowing(p_Menu)
        DXPopupMenuUtil.AddMenuItem(p_Menu.Items, Localizer.MiscText("ScenarioSettings"), Sub(s, e) RaiseEvent DisplayScenarioSettingsDialog())
    End Sub
#End Region

End Class
