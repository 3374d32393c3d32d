Imports System.Collections.Generic

Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.DXGridUtil
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ResultsSummaryWindow
    Inherits ResultGridWindow
    Implements IResultsSummaryWindow

    ''' <summary>
    ''' Disposed in Dispose only when it is not Nothing. InitializeComponent in this class never
    ''' assigns it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these are WithEvents fields, assigning a new control to one detaches its Handles
    ''' methods from the old control and attaches them to the new one.
    ''' </summary>
    Friend WithEvents DXTabMain As Galvator.DT.CoreUI.PalTabControl
    ''' <summary>
    ''' The three tab pages are added to DXTabMain in the order Inputs, Outputs, Statistic
    ''' Functions, and Inputs is set as the selected page, so it is shown first. The ampersand in
    ''' each page's Text makes the next letter its keyboard mnemonic.
    ''' </summary>
    Friend WithEvents DXTabInputs As DevExpress.XtraTab.XtraTabPage
    ''' <summary>
    ''' The grid and its view point at each other: MainView and ViewCollection name
    ''' DXGridViewInputs, and the view's GridControl names DXGridInputs. Replacing either one means
    ''' updating both directions.
    ''' </summary>
    Friend WithEvents DXGridInputs As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewInputs As DevExpress.XtraGrid.Views.Grid.GridView
    ''' <summary>
    ''' The Outputs page follows the same pattern as Inputs: one grid docked Fill inside the page,
    ''' with a single GridView as its main view.
    ''' </summary>
    Friend WithEvents DXTabOutputs As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXGridOutputs As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewOutputs As DevExpress.XtraGrid.Views.Grid.GridView
    ''' <summary>
    ''' The Statistic Functions page repeats the same single-grid, single-view layout as the Inputs
    ''' and Outputs pages.
    ''' </summary>
    Friend WithEvents DXTabStatisticFunctions As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXGridStatisticFunctions As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewStatisticFunctions As DevExpress.XtraGrid.Views.Grid.GridView
    ''' <summary>
    ''' It is placed on DXPanelBottom, docked Left at 24 by 24. SetChildIndex 0 moves it to the
    ''' front of the panel's z-order, and WinForms docks controls in reverse z-order, so it is
    ''' docked after the panel's other children.
    ''' </summary>
    Friend WithEvents DXCheckButtonIssuesView As DevExpress.XtraEditors.CheckButton

#Region " Member Data "

    ''' <summary>
    ''' Holds a DevExpress GridHitInfo, which describes the grid element found at a point. It starts
    ''' as Nothing until it is set, so code that reads it must allow for that.
    ''' </summary>
    Private m_GridViewHitInfo As GridHitInfo

    ''' <summary>
    ''' There is one CellMergeSelectionHelper for each of the three grids: inputs, outputs and
    ''' statistic functions. InitializeComponent creates none of them, so each stays Nothing until
    ''' it is assigned.
    ''' </summary>
    Private m_InputsSelectionHelper As CellMergeSelectionHelper
    Private m_OutputsSelectionHelper As CellMergeSelectionHelper
    Private m_StatFuncsSelectionHelper As CellMergeSelectionHelper

    ''' <summary>
    ''' Private member variable - selected results 
    ''' </summary>
    ''' <remarks></remarks>
    Private m_SelectedResults As IEnumerable(Of SimulatedResultReference)

#End Region

#Region " Implementation of IResultsSummaryWindow "

#Region "Events"
    ''' <summary>
    ''' Each event uses the delegate type declared on IResultsSummaryWindow, so its signature must
    ''' stay in step with that interface.
    ''' </summary>
    Public Event GenerateReportRequested As IResultsSummaryWindow.GenerateReportRequestedEventHandler Implements IResultsSummaryWindow.GenerateReportRequested
    ''' <summary>
    ''' The Display events only notify subscribers. Raising one with no handler attached does
    ''' nothing, because VB's RaiseEvent skips a Nothing delegate.
    ''' </summary>
    Public Event DisplayDistributionGraph As IResultsSummaryWindow.DisplayDistributionGraphEventHandler Implements IResultsSummaryWindow.DisplayDistributionGraph
    Public Event DisplaySensitivityGraph As IResultsSummaryWindow.DisplaySensitivityGraphEventHandler Implements IResultsSummaryWindow.DisplaySensitivityGraph
    Public Event DisplayScenarioGraph As IResultsSummaryWindow.DisplayScenarioGraphEventHandler Implements IResultsSummaryWindow.DisplayScenarioGraph
    Public Event DisplaySummaryGraph As IResultsSummaryWindow.DisplaySummaryGraphEventHandler Implements IResultsSummaryWindow.DisplaySummaryGraph
    Public Event DisplayScatterPlot As IResultsSummaryWindow.DisplayScatterPlotEventHandler Implements IResultsSummaryWindow.DisplayScatterPlot
    ''' <summary>
    ''' Subscribers attach through IResultsSummaryWindow as well as through this class, since each
    ''' Implements clause binds the class event to the interface event.
    ''' </summary>
    Public Event FocusResultChanged As IResultsSummaryWindow.FocusResultChangedEventHandler Implements IResultsSummaryWindow.FocusResultChanged
    Public Event DisplayFilterDialog As IResultsSummaryWindow.DisplayFilterDialogEventHandler Implements IResultsSummaryWindow.DisplayFilterDialog
    Public Event ActiveSimulationChanged As IResultsSummaryWindow.ActiveSimulationChangedEventHandler Implements IResultsSummaryWindow.ActiveSimulationChanged
    Public Event DisplayModeChanged As IResultsSummaryWindow.DisplayModeChangedEventHandler Implements IResultsSummaryWindow.DisplayModeChanged
    Public Event GraphDragStart As IResultsSummaryWindow.GraphDragStartEventHandler Implements IResultsSummaryWindow.GraphDragStart
    Public Event ResetThumbnailGraphs As IResultsSummaryWindow.ResetThumbnailGraphsEventHandler Implements IResultsSummaryWindow.ResetThumbnailGraphs
    Public Event DisplayTableSettingsDialog As IResultsSummaryWindow.DisplayTableSettingsDialogEventHandler Implements IResultsSummaryWindow.DisplayTableSettingsDialog
    ''' <summary>
    ''' The two default-type change events report setting changes through the interface's delegate
    ''' types, so renaming or retyping them here breaks the interface contract.
    ''' </summary>
    Public Event DefaultInputCategoryTypeChanged As IResultsSummaryWindow.DefaultInputCategoryTypeChangedEventHandler Implements IResultsSummaryWindow.DefaultInputCategoryTypeChanged
    Public Event DefaultOutputRangeTypeChanged As IResultsSummaryWindow.DefaultOutputRangeTypeChangedEventHandler Implements IResultsSummaryWindow.DefaultOutputRangeTypeChanged
    ''' <summary>
    ''' Represents the event delegate to call when a user indicates that they
    ''' would like to see only the output ranges that are out of bounds at the
    ''' scenario level, or all output ranges.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event IssuesViewChanged As IResultsSummaryWindow.IssuesViewChangedEventHandler Implements IResultsSummaryWindow.IssuesViewChanged


#End Region


#End Region

    ''' <summary>
    ''' The debugger steps over this method rather than into it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose call. On the finalizer path
        ' (disposing False) other managed objects may already be finalized and must not be
        ' touched.
        If disposing AndAlso components IsNot Nothing Then
            ' Disposing the container disposes every component that was added to it.
            components.Dispose()
        End If
        ' The base call runs on both paths, so the inherited panels and any base-class resources
        ' are always released.
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DXTabMain = New Galvator.DT.CoreUI.PalTabControl()
        Me.DXTabInputs = New DevExpress.XtraTab.XtraTabPage()
        Me.DXGridInputs = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewInputs = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXTabOutputs = New DevExpress.XtraTab.XtraTabPage()
        Me.DXGridOutputs = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewOutputs = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXTabStatisticFunctions = New DevExpress.XtraTab.XtraTabPage()
        Me.DXGridStatisticFunctions = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewStatisticFunctions = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXCheckButtonIssuesView = New DevExpress.XtraEditors.CheckButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXTabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabMain.SuspendLayout()
        Me.DXTabInputs.SuspendLayout()
        CType(Me.DXGridInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabOutputs.SuspendLayout()
        CType(Me.DXGridOutputs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewOutputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabStatisticFunctions.SuspendLayout()
        CType(Me.DXGridStatisticFunctions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewStatisticFunctions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonIssuesView)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 425)
        Me.DXPanelBottom.Size = New System.Drawing.Size(776, 24)
        Me.DXPanelBottom.TabIndex = 25
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonIssuesView, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.DXTabMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(776, 414)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(786, 454)
        '
        'DXTabMain
        '
        Me.DXTabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXTabMain.Location = New System.Drawing.Point(0, 0)
        Me.DXTabMain.Name = "DXTabMain"
        Me.DXTabMain.SelectedTabPage = Me.DXTabInputs
        Me.DXTabMain.Size = New System.Drawing.Size(776, 414)
        Me.DXTabMain.TabIndex = 3
        Me.DXTabMain.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.DXTabInputs, Me.DXTabOutputs, Me.DXTabStatisticFunctions})
        '
        'DXTabInputs
        '
        Me.DXTabInputs.Controls.Add(Me.DXGridInputs)
        Me.DXTabInputs.Name = "DXTabInputs"
        Me.DXTabInputs.Size = New System.Drawing.Size(774, 390)
        Me.DXTabInputs.Text = "&Inputs"
        '
        'DXGridInputs
        '
        Me.DXGridInputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridInputs.Location = New System.Drawing.Point(0, 0)
        Me.DXGridInputs.MainView = Me.DXGridViewInputs
        Me.DXGridInputs.Name = "DXGridInputs"
        Me.DXGridInputs.Size = New System.Drawing.Size(774, 390)
        Me.DXGridInputs.TabIndex = 5
        Me.DXGridInputs.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewInputs})
        '
        'DXGridViewInputs
        '
        Me.DXGridViewInputs.GridControl = Me.DXGridInputs
        Me.DXGridViewInputs.Name = "DXGridViewInputs"
        '
        'DXTabOutputs
        '
        Me.DXTabOutputs.Controls.Add(Me.DXGridOutputs)
        Me.DXTabOutputs.Name = "DXTabOutputs"
        Me.DXTabOutputs.Size = New System.Drawing.Size(758, 390)
        Me.DXTabOutputs.Text = "&Outputs"
        '
        'DXGridOutputs
        '
        Me.DXGridOutputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridOutputs.Location = New System.Drawing.Point(0, 0)
        Me.DXGridOutputs.MainView = Me.DXGridViewOutputs
        Me.DXGridOutputs.Name = "DXGridOutputs"
        Me.DXGridOutputs.Size = New System.Drawing.Size(758, 390)
        Me.DXGridOutputs.TabIndex = 12
        Me.DXGridOutputs.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewOutputs})
        '
        'DXGridViewOutputs
        '
        Me.DXGridViewOutputs.GridControl = Me.DXGridOutputs
        Me.DXGridViewOutputs.Name = "DXGridViewOutputs"
        '
        'DXTabStatisticFunctions
        '
        Me.DXTabStatisticFunctions.Controls.Add(Me.DXGridStatisticFunctions)
        Me.DXTabStatisticFunctions.Name = "DXTabStatisticFunctions"
        Me.DXTabStatisticFunctions.Size = New System.Drawing.Size(758, 390)
        Me.DXTabStatisticFunctions.Text = "&Statistic Functions"
        '
        'DXGridStatisticFunctions
        '
        Me.DXGridStatisticFunctions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridStatisticFunctions.Location = New System.Drawing.Point(0, 0)
        Me.DXGridStatisticFunctions.MainView = Me.DXGridViewStatisticFunctions
        Me.DXGridStatisticFunctions.Name = "DXGridStatisticFunctions"
        Me.DXGridStatisticFunctions.Size = New System.Drawing.Size(758, 390)
        Me.DXGridStatisticFunctions.TabIndex = 19
        Me.DXGridStatisticFunctions.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewStatisticFunctions})
        '
        'DXGridViewStatisticFunctions
        '
        Me.DXGridViewStatisticFunctions.GridControl = Me.DXGridStatisticFunctions
        Me.DXGridViewStatisticFunctions.Name = "DXGridViewStatisticFunctions"
        '
        'DXCheckButtonIssuesView
        '
        Me.DXCheckButtonIssuesView.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXCheckButtonIssuesView.Location = New System.Drawing.Point(152, 0)
        Me.DXCheckButtonIssuesView.Name = "DXCheckButtonIssuesView"
        Me.DXCheckButtonIssuesView.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonIssuesView.TabIndex = 42
        Me.DXCheckButtonIssuesView.Text = "Debugg"
        '
        'ResultsSummaryWindow
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(786, 454)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MinimumSize = New System.Drawing.Size(400, 200)
        Me.Name = "ResultsSummaryWindow"
        Me.Text = "ResultsSummaryWindow"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXTabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabMain.ResumeLayout(False)
        Me.DXTabInputs.ResumeLayout(False)
        CType(Me.DXGridInputs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabOutputs.ResumeLayout(False)
        CType(Me.DXGridOutputs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewOutputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabStatisticFunctions.ResumeLayout(False)
        CType(Me.DXGridStatisticFunctions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewStatisticFunctions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
