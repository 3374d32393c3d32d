Imports DevExpress.XtraEditors
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.MainUI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FitResultsWindow
    Inherits GalvatorWindow
    Implements Galvator.Risk.MainUI.IFitResultWindow

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FitResultsWindow))
        Me.DXSplitMain = New DevExpress.XtraEditors.SplitContainerControl()
        Me.PalFitSelector = New Galvator.Risk.MainUI.PalFitResultSelector()
        Me.PalSummaryTable = New Galvator.Risk.MainUI.PalFitSummaryTable()
        Me.DXSplitBootstrap = New DevExpress.XtraEditors.SplitContainerControl()
        Me.PalGOFTable = New Galvator.Risk.MainUI.PalFitGOFTable()
        Me.PalConfidenceTable = New Galvator.Risk.MainUI.PalFitParameterConfidenceTable()
        Me.GraphCtrl = New Galvator.DT.Graphing.GraphControl()
        Me.DXDropDownButtonSettings = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparator5 = New DevExpress.XtraEditors.PanelControl()
        Me.DXPanelSeparator6 = New DevExpress.XtraEditors.PanelControl()
        Me.PalCheckMenuFitComparison = New Galvator.DT.CoreUI.PalCheckMenu()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl()
        Me.PanelControl3 = New DevExpress.XtraEditors.PanelControl()
        Me.PalCheckMenuBootstrapAnalysis = New Galvator.DT.CoreUI.PalCheckMenu()
        Me.PanelControl4 = New DevExpress.XtraEditors.PanelControl()
        Me.DXButtonWriteToExcel = New DevExpress.XtraEditors.SimpleButton()
        Me.DXDropDownButtonExport = New DevExpress.XtraEditors.DropDownButton()
        Me.PanelControl5 = New DevExpress.XtraEditors.PanelControl()
        Me.PanelControl6 = New DevExpress.XtraEditors.PanelControl()
        Me.PalCheckMenuQQGraph = New Galvator.DT.CoreUI.PalCheckMenu()
        Me.PalCheckMenuPPGraph = New Galvator.DT.CoreUI.PalCheckMenu()
        Me.PalCheckMenuSummaryTable = New Galvator.DT.CoreUI.PalCheckMenu()
        Me.PalFitResultSelector1 = New Galvator.Risk.MainUI.PalFitResultSelector()
        Me.DXButtonBack = New DevExpress.XtraEditors.SimpleButton()
        Me.PanelControl7 = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXSplitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXSplitMain.SuspendLayout()
        CType(Me.DXSplitBootstrap, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXSplitBootstrap.SuspendLayout()
        CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl5.SuspendLayout()
        CType(Me.PanelControl6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonExport)
        Me.DXPanelBottom.Controls.Add(Me.PanelControl7)
        Me.DXPanelBottom.Controls.Add(Me.DXButtonBack)
        Me.DXPanelBottom.Controls.Add(Me.PanelControl5)
        Me.DXPanelBottom.Controls.Add(Me.DXButtonWriteToExcel)
        Me.DXPanelBottom.Controls.Add(Me.PalCheckMenuSummaryTable)
        Me.DXPanelBottom.Controls.Add(Me.PanelControl4)
        Me.DXPanelBottom.Controls.Add(Me.PalCheckMenuBootstrapAnalysis)
        Me.DXPanelBottom.Controls.Add(Me.PanelControl3)
        Me.DXPanelBottom.Controls.Add(Me.PalCheckMenuQQGraph)
        Me.DXPanelBottom.Controls.Add(Me.PanelControl2)
        Me.DXPanelBottom.Controls.Add(Me.PalCheckMenuPPGraph)
        Me.DXPanelBottom.Controls.Add(Me.PanelControl1)
        Me.DXPanelBottom.Controls.Add(Me.PalCheckMenuFitComparison)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator6)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonSettings)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator5)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 455)
        Me.DXPanelBottom.Size = New System.Drawing.Size(826, 24)
        Me.DXPanelBottom.TabIndex = 13
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator5, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonSettings, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator6, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PalCheckMenuFitComparison, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PalCheckMenuPPGraph, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PanelControl2, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PalCheckMenuQQGraph, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PanelControl3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PalCheckMenuBootstrapAnalysis, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PanelControl4, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PalCheckMenuSummaryTable, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonWriteToExcel, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PanelControl5, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonBack, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PanelControl7, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonExport, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.DXSplitMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(826, 445)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(836, 484)
        '
        'DXSplitMain
        '
        Me.DXSplitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXSplitMain.Location = New System.Drawing.Point(0, 0)
        Me.DXSplitMain.Name = "DXSplitMain"
        '
        'DXSplitMain.Panel1
        '
        Me.DXSplitMain.Panel1.Controls.Add(Me.PalFitSelector)
        Me.DXSplitMain.Panel1.Text = "Panel1"
        '
        'DXSplitMain.Panel2
        '
        Me.DXSplitMain.Panel2.Controls.Add(Me.PalSummaryTable)
        Me.DXSplitMain.Panel2.Controls.Add(Me.DXSplitBootstrap)
        Me.DXSplitMain.Panel2.Text = "Panel2"
        Me.DXSplitMain.Size = New System.Drawing.Size(826, 445)
        Me.DXSplitMain.SplitterPosition = 173
        Me.DXSplitMain.TabIndex = 2
        Me.DXSplitMain.Text = "SplitContainerControl1"
        '
        'PalFitSelector
        '
        Me.PalFitSelector.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalFitSelector.Location = New System.Drawing.Point(0, 0)
        Me.PalFitSelector.Name = "PalFitSelector"
        Me.PalFitSelector.Size = New System.Drawing.Size(173, 445)
        Me.PalFitSelector.TabIndex = 4
        '
        'PalSummaryTable
        '
        Me.PalSummaryTable.Location = New System.Drawing.Point(341, 35)
        Me.PalSummaryTable.Name = "PalSummaryTable"
        Me.PalSummaryTable.Size = New System.Drawing.Size(217, 386)
        Me.PalSummaryTable.TabIndex = 12
        '
        'DXSplitBootstrap
        '
        Me.DXSplitBootstrap.Horizontal = False
        Me.DXSplitBootstrap.Location = New System.Drawing.Point(47, 32)
        Me.DXSplitBootstrap.Name = "DXSplitBootstrap"
        '
        'DXSplitBootstrap.Panel1
        '
        Me.DXSplitBootstrap.Panel1.Controls.Add(Me.PalGOFTable)
        Me.DXSplitBootstrap.Panel1.Controls.Add(Me.PalConfidenceTable)
        Me.DXSplitBootstrap.Panel1.Text = "Panel1"
        '
        'DXSplitBootstrap.Panel2
        '
        Me.DXSplitBootstrap.Panel2.Controls.Add(Me.GraphCtrl)
        Me.DXSplitBootstrap.Panel2.Text = "Panel2"
        Me.DXSplitBootstrap.Size = New System.Drawing.Size(228, 389)
        Me.DXSplitBootstrap.SplitterPosition = 97
        Me.DXSplitBootstrap.TabIndex = 6
        Me.DXSplitBootstrap.Text = "SplitContainerControl1"
        '
        'PalGOFTable
        '
        Me.PalGOFTable.FitResult = Nothing
        Me.PalGOFTable.Location = New System.Drawing.Point(28, 32)
        Me.PalGOFTable.Name = "PalGOFTable"
        Me.PalGOFTable.SelectedStatistic = CType(0, Galvator.Risk.Main.FitStatistic)
        Me.PalGOFTable.Size = New System.Drawing.Size(222, 47)
        Me.PalGOFTable.TabIndex = 9
        '
        'PalConfidenceTable
        '
        Me.PalConfidenceTable.FitResult = Nothing
        Me.PalConfidenceTable.Location = New System.Drawing.Point(3, 3)
        Me.PalConfidenceTable.Name = "PalConfidenceTable"
        Me.PalConfidenceTable.SelectedParameter = Nothing
        Me.PalConfidenceTable.Size = New System.Drawing.Size(222, 37)
        Me.PalConfidenceTable.TabIndex = 8
        '
        'GraphCtrl
        '
        Me.GraphCtrl.AllowDrop = True
        Me.GraphCtrl.BackColor = System.Drawing.Color.White
        Me.GraphCtrl.ChartInExcelEnabled = False
        Me.GraphCtrl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GraphCtrl.Graph = Nothing
        Me.GraphCtrl.HelpFilePath = Nothing
        Me.GraphCtrl.InfoPanelEnabled = True
        Me.GraphCtrl.InfoPanelRememberView = True
        Me.GraphCtrl.Location = New System.Drawing.Point(0, 0)
        Me.GraphCtrl.Name = "GraphCtrl"
        Me.GraphCtrl.Redraw = True
        Me.GraphCtrl.RightClickEnabled = True
        Me.GraphCtrl.Size = New System.Drawing.Size(228, 287)
        Me.GraphCtrl.TabIndex = 11
        '
        'DXDropDownButtonSettings
        '
        Me.DXDropDownButtonSettings.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonSettings.DropDownArrowStyle = CType(2, DevExpress.XtraEditors.DropDownArrowStyle)
        Me.DXDropDownButtonSettings.ImageOptions.Location = CType(2, DevExpress.XtraEditors.ImageLocation)
        Me.DXDropDownButtonSettings.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings"
        Me.DXDropDownButtonSettings.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonSettings.TabIndex = 15
        Me.DXDropDownButtonSettings.Text = "Simulation"
        '
        'DXPanelSeparator5
        '
        Me.DXPanelSeparator5.AutoSize = True
        Me.DXPanelSeparator5.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator5.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator5.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator5.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator5.Name = "DXPanelSeparator5"
        Me.DXPanelSeparator5.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator5.TabIndex = 25
        '
        'DXPanelSeparator6
        '
        Me.DXPanelSeparator6.AutoSize = True
        Me.DXPanelSeparator6.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator6.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator6.Location = New System.Drawing.Point(52, 0)
        Me.DXPanelSeparator6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator6.MinimumSize = New System.Drawing.Size(16, 0)
        Me.DXPanelSeparator6.Name = "DXPanelSeparator6"
        Me.DXPanelSeparator6.Size = New System.Drawing.Size(16, 24)
        Me.DXPanelSeparator6.TabIndex = 26
        '
        'PalCheckMenuFitComparison
        '
        Me.PalCheckMenuFitComparison.Checked = False
        Me.PalCheckMenuFitComparison.Dock = System.Windows.Forms.DockStyle.Left
        Me.PalCheckMenuFitComparison.Image = Nothing
        Me.PalCheckMenuFitComparison.Location = New System.Drawing.Point(68, 0)
        Me.PalCheckMenuFitComparison.MinimumSize = New System.Drawing.Size(24, 24)
        Me.PalCheckMenuFitComparison.Name = "PalCheckMenuFitComparison"
        Me.PalCheckMenuFitComparison.Size = New System.Drawing.Size(24, 24)
        Me.PalCheckMenuFitComparison.SVGButtonImage = CType(0, Galvator.DT.CoreUI.SVGButtonImage)
        Me.PalCheckMenuFitComparison.TabIndex = 16
        Me.PalCheckMenuFitComparison.Tooltip = ""
        '
        'PanelControl1
        '
        Me.PanelControl1.AutoSize = True
        Me.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelControl1.Location = New System.Drawing.Point(92, 0)
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(4, 0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(4, 24)
        Me.PanelControl1.TabIndex = 27
        '
        'PanelControl2
        '
        Me.PanelControl2.AutoSize = True
        Me.PanelControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl2.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelControl2.Location = New System.Drawing.Point(120, 0)
        Me.PanelControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PanelControl2.MinimumSize = New System.Drawing.Size(4, 0)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(4, 24)
        Me.PanelControl2.TabIndex = 28
        '
        'PanelControl3
        '
        Me.PanelControl3.AutoSize = True
        Me.PanelControl3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl3.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelControl3.Location = New System.Drawing.Point(148, 0)
        Me.PanelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PanelControl3.MinimumSize = New System.Drawing.Size(4, 0)
        Me.PanelControl3.Name = "PanelControl3"
        Me.PanelControl3.Size = New System.Drawing.Size(4, 24)
        Me.PanelControl3.TabIndex = 29
        '
        'PalCheckMenuBootstrapAnalysis
        '
        Me.PalCheckMenuBootstrapAnalysis.Checked = False
        Me.PalCheckMenuBootstrapAnalysis.Dock = System.Windows.Forms.DockStyle.Left
        Me.PalCheckMenuBootstrapAnalysis.Image = Nothing
        Me.PalCheckMenuBootstrapAnalysis.Location = New System.Drawing.Point(152, 0)
        Me.PalCheckMenuBootstrapAnalysis.MinimumSize = New System.Drawing.Size(24, 24)
        Me.PalCheckMenuBootstrapAnalysis.Name = "PalCheckMenuBootstrapAnalysis"
        Me.PalCheckMenuBootstrapAnalysis.Size = New System.Drawing.Size(24, 24)
        Me.PalCheckMenuBootstrapAnalysis.SVGButtonImage = CType(0, Galvator.DT.CoreUI.SVGButtonImage)
        Me.PalCheckMenuBootstrapAnalysis.TabIndex = 19
        Me.PalCheckMenuBootstrapAnalysis.Tooltip = ""
        '
        'PanelControl4
        '
        Me.PanelControl4.AutoSize = True
        Me.PanelControl4.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl4.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelControl4.Location = New System.Drawing.Point(176, 0)
        Me.PanelControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PanelControl4.MinimumSize = New System.Drawing.Size(4, 0)
        Me.PanelControl4.Name = "PanelControl4"
        Me.PanelControl4.Size = New System.Drawing.Size(4, 24)
        Me.PanelControl4.TabIndex = 30
        '
        'DXButtonWriteToExcel
        '
        Me.DXButtonWriteToExcel.AutoSize = True
        Me.DXButtonWriteToExcel.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonWriteToExcel.Location = New System.Drawing.Point(709, 0)
        Me.DXButtonWriteToExcel.Name = "DXButtonWriteToExcel"
        Me.DXButtonWriteToExcel.Size = New System.Drawing.Size(78, 24)
        Me.DXButtonWriteToExcel.TabIndex = 23
        Me.DXButtonWriteToExcel.Text = "Write To Excel"
        '
        'DXDropDownButtonExport
        '
        Me.DXDropDownButtonExport.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXDropDownButtonExport.DropDownArrowStyle = CType(2, DevExpress.XtraEditors.DropDownArrowStyle)
        Me.DXDropDownButtonExport.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonExport.ImageOptions.Image"), System.Drawing.Image)
        Me.DXDropDownButtonExport.ImageOptions.Location = CType(2, DevExpress.XtraEditors.ImageLocation)
        Me.DXDropDownButtonExport.Location = New System.Drawing.Point(646, 0)
        Me.DXDropDownButtonExport.Name = "DXDropDownButtonExport"
        Me.DXDropDownButtonExport.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonExport.TabIndex = 21
        '
        'PanelControl5
        '
        Me.PanelControl5.AutoSize = True
        Me.PanelControl5.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl5.Controls.Add(Me.PanelControl6)
        Me.PanelControl5.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelControl5.Location = New System.Drawing.Point(705, 0)
        Me.PanelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PanelControl5.MinimumSize = New System.Drawing.Size(4, 0)
        Me.PanelControl5.Name = "PanelControl5"
        Me.PanelControl5.Size = New System.Drawing.Size(4, 24)
        Me.PanelControl5.TabIndex = 32
        '
        'PanelControl6
        '
        Me.PanelControl6.AutoSize = True
        Me.PanelControl6.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl6.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelControl6.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PanelControl6.MinimumSize = New System.Drawing.Size(4, 0)
        Me.PanelControl6.Name = "PanelControl6"
        Me.PanelControl6.Size = New System.Drawing.Size(4, 24)
        Me.PanelControl6.TabIndex = 33
        '
        'PalCheckMenuQQGraph
        '
        Me.PalCheckMenuQQGraph.Checked = False
        Me.PalCheckMenuQQGraph.Dock = System.Windows.Forms.DockStyle.Left
        Me.PalCheckMenuQQGraph.Image = Nothing
        Me.PalCheckMenuQQGraph.Location = New System.Drawing.Point(124, 0)
        Me.PalCheckMenuQQGraph.MinimumSize = New System.Drawing.Size(24, 24)
        Me.PalCheckMenuQQGraph.Name = "PalCheckMenuQQGraph"
        Me.PalCheckMenuQQGraph.Size = New System.Drawing.Size(24, 24)
        Me.PalCheckMenuQQGraph.SVGButtonImage = CType(0, Galvator.DT.CoreUI.SVGButtonImage)
        Me.PalCheckMenuQQGraph.TabIndex = 18
        Me.PalCheckMenuQQGraph.Tooltip = ""
        '
        'PalCheckMenuPPGraph
        '
        Me.PalCheckMenuPPGraph.Checked = False
        Me.PalCheckMenuPPGraph.Dock = System.Windows.Forms.DockStyle.Left
        Me.PalCheckMenuPPGraph.Image = Nothing
        Me.PalCheckMenuPPGraph.Location = New System.Drawing.Point(96, 0)
        Me.PalCheckMenuPPGraph.MinimumSize = New System.Drawing.Size(24, 24)
        Me.PalCheckMenuPPGraph.Name = "PalCheckMenuPPGraph"
        Me.PalCheckMenuPPGraph.Size = New System.Drawing.Size(24, 24)
        Me.PalCheckMenuPPGraph.SVGButtonImage = CType(0, Galvator.DT.CoreUI.SVGButtonImage)
        Me.PalCheckMenuPPGraph.TabIndex = 17
        Me.PalCheckMenuPPGraph.Tooltip = ""
        '
        'PalCheckMenuSummaryTable
        '
        Me.PalCheckMenuSummaryTable.Checked = False
        Me.PalCheckMenuSummaryTable.Dock = System.Windows.Forms.DockStyle.Left
        Me.PalCheckMenuSummaryTable.Image = Nothing
        Me.PalCheckMenuSummaryTable.Location = New System.Drawing.Point(180, 0)
        Me.PalCheckMenuSummaryTable.MinimumSize = New System.Drawing.Size(24, 24)
        Me.PalCheckMenuSummaryTable.Name = "PalCheckMenuSummaryTable"
        Me.PalCheckMenuSummaryTable.Size = New System.Drawing.Size(24, 24)
        Me.PalCheckMenuSummaryTable.SVGButtonImage = CType(0, Galvator.DT.CoreUI.SVGButtonImage)
        Me.PalCheckMenuSummaryTable.TabIndex = 20
        Me.PalCheckMenuSummaryTable.Tooltip = ""
        '
        'PalFitResultSelector1
        '
        Me.PalFitResultSelector1.Location = New System.Drawing.Point(0, 0)
        Me.PalFitResultSelector1.Name = "PalFitResultSelector1"
        Me.PalFitResultSelector1.Size = New System.Drawing.Size(226, 369)
        Me.PalFitResultSelector1.TabIndex = 0
        '
        'DXButtonBack
        '
        Me.DXButtonBack.AutoSize = True
        Me.DXButtonBack.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonBack.Location = New System.Drawing.Point(674, 0)
        Me.DXButtonBack.Name = "DXButtonBack"
        Me.DXButtonBack.Size = New System.Drawing.Size(31, 24)
        Me.DXButtonBack.TabIndex = 22
        Me.DXButtonBack.Text = "Back"
        '
        'PanelControl7
        '
        Me.PanelControl7.AutoSize = True
        Me.PanelControl7.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl7.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelControl7.Location = New System.Drawing.Point(670, 0)
        Me.PanelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PanelControl7.MinimumSize = New System.Drawing.Size(4, 0)
        Me.PanelControl7.Name = "PanelControl7"
        Me.PanelControl7.Size = New System.Drawing.Size(4, 24)
        Me.PanelControl7.TabIndex = 31
        '
        'FitResultsWindow
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(836, 484)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "FitResultsWindow"
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXSplitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXSplitMain.ResumeLayout(False)
        CType(Me.DXSplitBootstrap, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXSplitBootstrap.ResumeLayout(False)
        CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl5.ResumeLayout(False)
        Me.PanelControl5.PerformLayout()
        CType(Me.PanelControl6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DXSplitMain As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents DXSplitBootstrap As DevExpress.XtraEditors.SplitContainerControl
    Private WithEvents DXDropDownButtonSettings As DropDownButton
    Private WithEvents DXPanelSeparator5 As PanelControl
    Private WithEvents DXPanelSeparator6 As PanelControl
    Private WithEvents PanelControl1 As PanelControl
    Friend WithEvents PalCheckMenuFitComparison As PalCheckMenu
    Private WithEvents PanelControl2 As PanelControl
    Private WithEvents PanelControl4 As PanelControl
    Friend WithEvents PalCheckMenuBootstrapAnalysis As PalCheckMenu
    Private WithEvents PanelControl3 As PanelControl
    Public WithEvents DXButtonWriteToExcel As SimpleButton
    Friend WithEvents DXDropDownButtonExport As DropDownButton
    Private WithEvents PanelControl5 As PanelControl
    Friend WithEvents PalCheckMenuSummaryTable As PalCheckMenu
    Friend WithEvents PalCheckMenuQQGraph As PalCheckMenu
    Friend WithEvents PalCheckMenuPPGraph As PalCheckMenu
    Friend WithEvents PalGOFTable As PalFitGOFTable
    Friend WithEvents PalConfidenceTable As PalFitParameterConfidenceTable
    Friend WithEvents GraphCtrl As DT.Graphing.GraphControl
    Friend WithEvents PalFitResultSelector1 As PalFitResultSelector
    Friend WithEvents PalFitSelector As PalFitResultSelector
    Friend WithEvents PalSummaryTable As PalFitSummaryTable
    Private WithEvents PanelControl7 As PanelControl
    Public WithEvents DXButtonBack As SimpleButton
    Private WithEvents PanelControl6 As PanelControl
End Class
