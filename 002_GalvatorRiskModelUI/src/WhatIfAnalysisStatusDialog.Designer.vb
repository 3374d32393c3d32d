<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WhatIfAnalysisStatusDialog
    Inherits DT.CoreUI.GalvatorDialog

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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupControlOptions = New DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelOutputsToReportX = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelReportsInfo = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelGenerateReportsX = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelMaxInputsPerGraphX = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelInputsChangeThresholdX = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelGenerateReports = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelMaxInputsPerGraph = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelInputsChangeThreshold = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelOutputsToReport = New DT.CoreUI.PalTLPLabel()
        Me.PalGroupControlAnalysisSetup = New DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelRunsX = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelOutputsX = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelRuns = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelMultiRecalcsX = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelRecalcsX = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelInputsToVaryX = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelChangeAppliedToInputsX = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelIdentifyInputsX = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelMultiRecalcs = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelRecalcs = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelInputsToVary = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelChangeAppliedToInputs = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelIdentifyInputs = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelOutputs = New DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelHeader = New DT.CoreUI.PalTLPLabel()
        Me.DXDropDownButtonSettings = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupControlOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupControlOptions.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.PalGroupControlAnalysisSetup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupControlAnalysisSetup.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonSettings)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 399)
        Me.DXPanelBottom.Size = New System.Drawing.Size(338, 24)
        Me.DXPanelBottom.TabIndex = 32
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonSettings, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(338, 389)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(348, 428)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupControlOptions, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupControlAnalysisSetup, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.PalTLPLabelHeader, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(338, 389)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'PalGroupControlOptions
        '
        Me.PalGroupControlOptions.Controls.Add(Me.TableLayoutPanel3)
        Me.PalGroupControlOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupControlOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupControlOptions.Location = New System.Drawing.Point(0, 239)
        Me.PalGroupControlOptions.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        Me.PalGroupControlOptions.Name = "PalGroupControlOptions"
        Me.PalGroupControlOptions.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupControlOptions.Size = New System.Drawing.Size(338, 132)
        Me.PalGroupControlOptions.TabIndex = 21
        Me.PalGroupControlOptions.Text = "Options"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 3
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.PalTLPLabelOutputsToReportX, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.PalTLPLabelReportsInfo, 2, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.PalTLPLabelGenerateReportsX, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.PalTLPLabelMaxInputsPerGraphX, 1, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.PalTLPLabelInputsChangeThresholdX, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.PalTLPLabelGenerateReports, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.PalTLPLabelMaxInputsPerGraph, 0, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.PalTLPLabelInputsChangeThreshold, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.PalTLPLabelOutputsToReport, 0, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 4
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(320, 97)
        Me.TableLayoutPanel3.TabIndex = 22
        '
        'PalTLPLabelOutputsToReportX
        '
        Me.PalTLPLabelOutputsToReportX.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelOutputsToReportX.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelOutputsToReportX.Location = New System.Drawing.Point(227, 28)
        Me.PalTLPLabelOutputsToReportX.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelOutputsToReportX.Name = "PalTLPLabelOutputsToReportX"
        Me.PalTLPLabelOutputsToReportX.Size = New System.Drawing.Size(58, 13)
        Me.PalTLPLabelOutputsToReportX.TabIndex = 27
        Me.PalTLPLabelOutputsToReportX.Text = "XXX"
        Me.PalTLPLabelOutputsToReportX.UseMnemonic = False
        '
        'PalTLPLabelReportsInfo
        '
        Me.PalTLPLabelReportsInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelReportsInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelReportsInfo.Location = New System.Drawing.Point(291, 6)
        Me.PalTLPLabelReportsInfo.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelReportsInfo.Name = "PalTLPLabelReportsInfo"
        Me.PalTLPLabelReportsInfo.Size = New System.Drawing.Size(26, 13)
        Me.PalTLPLabelReportsInfo.TabIndex = 25
        Me.PalTLPLabelReportsInfo.Text = "XXX"
        Me.PalTLPLabelReportsInfo.UseMnemonic = False
        '
        'PalTLPLabelGenerateReportsX
        '
        Me.PalTLPLabelGenerateReportsX.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelGenerateReportsX.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelGenerateReportsX.Location = New System.Drawing.Point(227, 6)
        Me.PalTLPLabelGenerateReportsX.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelGenerateReportsX.Name = "PalTLPLabelGenerateReportsX"
        Me.PalTLPLabelGenerateReportsX.Size = New System.Drawing.Size(58, 13)
        Me.PalTLPLabelGenerateReportsX.TabIndex = 24
        Me.PalTLPLabelGenerateReportsX.Text = "XXX"
        Me.PalTLPLabelGenerateReportsX.UseMnemonic = False
        '
        'PalTLPLabelMaxInputsPerGraphX
        '
        Me.PalTLPLabelMaxInputsPerGraphX.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelMaxInputsPerGraphX.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelMaxInputsPerGraphX.Location = New System.Drawing.Point(227, 72)
        Me.PalTLPLabelMaxInputsPerGraphX.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelMaxInputsPerGraphX.Name = "PalTLPLabelMaxInputsPerGraphX"
        Me.PalTLPLabelMaxInputsPerGraphX.Size = New System.Drawing.Size(58, 13)
        Me.PalTLPLabelMaxInputsPerGraphX.TabIndex = 31
        Me.PalTLPLabelMaxInputsPerGraphX.Text = "XXX"
        Me.PalTLPLabelMaxInputsPerGraphX.UseMnemonic = False
        '
        'PalTLPLabelInputsChangeThresholdX
        '
        Me.PalTLPLabelInputsChangeThresholdX.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelInputsChangeThresholdX.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelInputsChangeThresholdX.Location = New System.Drawing.Point(227, 50)
        Me.PalTLPLabelInputsChangeThresholdX.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelInputsChangeThresholdX.Name = "PalTLPLabelInputsChangeThresholdX"
        Me.PalTLPLabelInputsChangeThresholdX.Size = New System.Drawing.Size(58, 13)
        Me.PalTLPLabelInputsChangeThresholdX.TabIndex = 29
        Me.PalTLPLabelInputsChangeThresholdX.Text = "XXX"
        Me.PalTLPLabelInputsChangeThresholdX.UseMnemonic = False
        '
        'PalTLPLabelGenerateReports
        '
        Me.PalTLPLabelGenerateReports.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelGenerateReports.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelGenerateReports.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelGenerateReports.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelGenerateReports.Name = "PalTLPLabelGenerateReports"
        Me.PalTLPLabelGenerateReports.Size = New System.Drawing.Size(218, 13)
        Me.PalTLPLabelGenerateReports.TabIndex = 23
        Me.PalTLPLabelGenerateReports.Text = "Generate Reports:"
        Me.PalTLPLabelGenerateReports.UseMnemonic = False
        '
        'PalTLPLabelMaxInputsPerGraph
        '
        Me.PalTLPLabelMaxInputsPerGraph.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelMaxInputsPerGraph.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelMaxInputsPerGraph.Location = New System.Drawing.Point(3, 72)
        Me.PalTLPLabelMaxInputsPerGraph.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelMaxInputsPerGraph.Name = "PalTLPLabelMaxInputsPerGraph"
        Me.PalTLPLabelMaxInputsPerGraph.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.PalTLPLabelMaxInputsPerGraph.Size = New System.Drawing.Size(218, 13)
        Me.PalTLPLabelMaxInputsPerGraph.TabIndex = 30
        Me.PalTLPLabelMaxInputsPerGraph.Text = "Max. Number of Inputs:"
        Me.PalTLPLabelMaxInputsPerGraph.UseMnemonic = False
        '
        'PalTLPLabelInputsChangeThreshold
        '
        Me.PalTLPLabelInputsChangeThreshold.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelInputsChangeThreshold.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelInputsChangeThreshold.Location = New System.Drawing.Point(3, 50)
        Me.PalTLPLabelInputsChangeThreshold.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelInputsChangeThreshold.Name = "PalTLPLabelInputsChangeThreshold"
        Me.PalTLPLabelInputsChangeThreshold.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.PalTLPLabelInputsChangeThreshold.Size = New System.Drawing.Size(218, 13)
        Me.PalTLPLabelInputsChangeThreshold.TabIndex = 28
        Me.PalTLPLabelInputsChangeThreshold.Text = "Inputs with Impact Greater Than"
        Me.PalTLPLabelInputsChangeThreshold.UseMnemonic = False
        '
        'PalTLPLabelOutputsToReport
        '
        Me.PalTLPLabelOutputsToReport.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelOutputsToReport.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelOutputsToReport.Location = New System.Drawing.Point(3, 28)
        Me.PalTLPLabelOutputsToReport.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelOutputsToReport.Name = "PalTLPLabelOutputsToReport"
        Me.PalTLPLabelOutputsToReport.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.PalTLPLabelOutputsToReport.Size = New System.Drawing.Size(112, 13)
        Me.PalTLPLabelOutputsToReport.TabIndex = 26
        Me.PalTLPLabelOutputsToReport.Text = "Outputs to Report:"
        Me.PalTLPLabelOutputsToReport.UseMnemonic = False
        '
        'PalGroupControlAnalysisSetup
        '
        Me.PalGroupControlAnalysisSetup.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupControlAnalysisSetup.Controls.Add(Me.TableLayoutPanel2)
        Me.PalGroupControlAnalysisSetup.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupControlAnalysisSetup.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupControlAnalysisSetup.Location = New System.Drawing.Point(0, 32)
        Me.PalGroupControlAnalysisSetup.Margin = New System.Windows.Forms.Padding(0, 10, 0, 8)
        Me.PalGroupControlAnalysisSetup.Name = "PalGroupControlAnalysisSetup"
        Me.PalGroupControlAnalysisSetup.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupControlAnalysisSetup.Size = New System.Drawing.Size(338, 199)
        Me.PalGroupControlAnalysisSetup.TabIndex = 5
        Me.PalGroupControlAnalysisSetup.Text = "Analysis Setup"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelRunsX, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelOutputsX, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelRuns, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelMultiRecalcsX, 1, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelRecalcsX, 1, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelInputsToVaryX, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelChangeAppliedToInputsX, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelIdentifyInputsX, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelMultiRecalcs, 0, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelRecalcs, 0, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelInputsToVary, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelChangeAppliedToInputs, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelIdentifyInputs, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelOutputs, 0, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 7
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(320, 164)
        Me.TableLayoutPanel2.TabIndex = 6
        '
        'PalTLPLabelRunsX
        '
        Me.PalTLPLabelRunsX.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelRunsX.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelRunsX.Location = New System.Drawing.Point(227, 6)
        Me.PalTLPLabelRunsX.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelRunsX.Name = "PalTLPLabelRunsX"
        Me.PalTLPLabelRunsX.Size = New System.Drawing.Size(90, 13)
        Me.PalTLPLabelRunsX.TabIndex = 8
        Me.PalTLPLabelRunsX.Text = "XXX"
        Me.PalTLPLabelRunsX.UseMnemonic = False
        '
        'PalTLPLabelOutputsX
        '
        Me.PalTLPLabelOutputsX.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelOutputsX.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelOutputsX.Location = New System.Drawing.Point(227, 28)
        Me.PalTLPLabelOutputsX.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelOutputsX.Name = "PalTLPLabelOutputsX"
        Me.PalTLPLabelOutputsX.Size = New System.Drawing.Size(90, 13)
        Me.PalTLPLabelOutputsX.TabIndex = 10
        Me.PalTLPLabelOutputsX.Text = "XXX"
        Me.PalTLPLabelOutputsX.UseMnemonic = False
        '
        'PalTLPLabelRuns
        '
        Me.PalTLPLabelRuns.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelRuns.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelRuns.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelRuns.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelRuns.Name = "PalTLPLabelRuns"
        Me.PalTLPLabelRuns.Size = New System.Drawing.Size(28, 13)
        Me.PalTLPLabelRuns.TabIndex = 7
        Me.PalTLPLabelRuns.Text = "Runs:"
        Me.PalTLPLabelRuns.UseMnemonic = False
        '
        'PalTLPLabelMultiRecalcsX
        '
        Me.PalTLPLabelMultiRecalcsX.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelMultiRecalcsX.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelMultiRecalcsX.Location = New System.Drawing.Point(227, 116)
        Me.PalTLPLabelMultiRecalcsX.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelMultiRecalcsX.Name = "PalTLPLabelMultiRecalcsX"
        Me.PalTLPLabelMultiRecalcsX.Size = New System.Drawing.Size(90, 13)
        Me.PalTLPLabelMultiRecalcsX.TabIndex = 18
        Me.PalTLPLabelMultiRecalcsX.Text = "XXX"
        Me.PalTLPLabelMultiRecalcsX.UseMnemonic = False
        '
        'PalTLPLabelRecalcsX
        '
        Me.PalTLPLabelRecalcsX.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelRecalcsX.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelRecalcsX.Location = New System.Drawing.Point(227, 138)
        Me.PalTLPLabelRecalcsX.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelRecalcsX.Name = "PalTLPLabelRecalcsX"
        Me.PalTLPLabelRecalcsX.Size = New System.Drawing.Size(90, 13)
        Me.PalTLPLabelRecalcsX.TabIndex = 20
        Me.PalTLPLabelRecalcsX.Text = "XXX"
        Me.PalTLPLabelRecalcsX.UseMnemonic = False
        '
        'PalTLPLabelInputsToVaryX
        '
        Me.PalTLPLabelInputsToVaryX.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelInputsToVaryX.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelInputsToVaryX.Location = New System.Drawing.Point(227, 94)
        Me.PalTLPLabelInputsToVaryX.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelInputsToVaryX.Name = "PalTLPLabelInputsToVaryX"
        Me.PalTLPLabelInputsToVaryX.Size = New System.Drawing.Size(90, 13)
        Me.PalTLPLabelInputsToVaryX.TabIndex = 16
        Me.PalTLPLabelInputsToVaryX.Text = "XXX"
        Me.PalTLPLabelInputsToVaryX.UseMnemonic = False
        '
        'PalTLPLabelChangeAppliedToInputsX
        '
        Me.PalTLPLabelChangeAppliedToInputsX.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelChangeAppliedToInputsX.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelChangeAppliedToInputsX.Location = New System.Drawing.Point(227, 72)
        Me.PalTLPLabelChangeAppliedToInputsX.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelChangeAppliedToInputsX.Name = "PalTLPLabelChangeAppliedToInputsX"
        Me.PalTLPLabelChangeAppliedToInputsX.Size = New System.Drawing.Size(90, 13)
        Me.PalTLPLabelChangeAppliedToInputsX.TabIndex = 14
        Me.PalTLPLabelChangeAppliedToInputsX.Text = "XXX"
        Me.PalTLPLabelChangeAppliedToInputsX.UseMnemonic = False
        '
        'PalTLPLabelIdentifyInputsX
        '
        Me.PalTLPLabelIdentifyInputsX.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelIdentifyInputsX.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelIdentifyInputsX.Location = New System.Drawing.Point(227, 50)
        Me.PalTLPLabelIdentifyInputsX.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelIdentifyInputsX.Name = "PalTLPLabelIdentifyInputsX"
        Me.PalTLPLabelIdentifyInputsX.Size = New System.Drawing.Size(90, 13)
        Me.PalTLPLabelIdentifyInputsX.TabIndex = 12
        Me.PalTLPLabelIdentifyInputsX.Text = "XXX"
        Me.PalTLPLabelIdentifyInputsX.UseMnemonic = False
        '
        'PalTLPLabelMultiRecalcs
        '
        Me.PalTLPLabelMultiRecalcs.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelMultiRecalcs.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelMultiRecalcs.Location = New System.Drawing.Point(3, 116)
        Me.PalTLPLabelMultiRecalcs.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelMultiRecalcs.Name = "PalTLPLabelMultiRecalcs"
        Me.PalTLPLabelMultiRecalcs.Size = New System.Drawing.Size(218, 13)
        Me.PalTLPLabelMultiRecalcs.TabIndex = 17
        Me.PalTLPLabelMultiRecalcs.Text = "Multi-Way Recalculations:"
        Me.PalTLPLabelMultiRecalcs.UseMnemonic = False
        '
        'PalTLPLabelRecalcs
        '
        Me.PalTLPLabelRecalcs.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelRecalcs.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelRecalcs.Location = New System.Drawing.Point(3, 138)
        Me.PalTLPLabelRecalcs.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelRecalcs.Name = "PalTLPLabelRecalcs"
        Me.PalTLPLabelRecalcs.Size = New System.Drawing.Size(218, 13)
        Me.PalTLPLabelRecalcs.TabIndex = 19
        Me.PalTLPLabelRecalcs.Text = "Total Recalculations Needed:"
        Me.PalTLPLabelRecalcs.UseMnemonic = False
        '
        'PalTLPLabelInputsToVary
        '
        Me.PalTLPLabelInputsToVary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelInputsToVary.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelInputsToVary.Location = New System.Drawing.Point(3, 94)
        Me.PalTLPLabelInputsToVary.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelInputsToVary.Name = "PalTLPLabelInputsToVary"
        Me.PalTLPLabelInputsToVary.Size = New System.Drawing.Size(218, 13)
        Me.PalTLPLabelInputsToVary.TabIndex = 15
        Me.PalTLPLabelInputsToVary.Text = "Inputs to be Varied:"
        Me.PalTLPLabelInputsToVary.UseMnemonic = False
        '
        'PalTLPLabelChangeAppliedToInputs
        '
        Me.PalTLPLabelChangeAppliedToInputs.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelChangeAppliedToInputs.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelChangeAppliedToInputs.Location = New System.Drawing.Point(3, 72)
        Me.PalTLPLabelChangeAppliedToInputs.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelChangeAppliedToInputs.Name = "PalTLPLabelChangeAppliedToInputs"
        Me.PalTLPLabelChangeAppliedToInputs.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.PalTLPLabelChangeAppliedToInputs.Size = New System.Drawing.Size(218, 13)
        Me.PalTLPLabelChangeAppliedToInputs.TabIndex = 13
        Me.PalTLPLabelChangeAppliedToInputs.Text = "Change Applied to these Inputs:"
        Me.PalTLPLabelChangeAppliedToInputs.UseMnemonic = False
        '
        'PalTLPLabelIdentifyInputs
        '
        Me.PalTLPLabelIdentifyInputs.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelIdentifyInputs.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelIdentifyInputs.Location = New System.Drawing.Point(3, 50)
        Me.PalTLPLabelIdentifyInputs.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelIdentifyInputs.Name = "PalTLPLabelIdentifyInputs"
        Me.PalTLPLabelIdentifyInputs.Size = New System.Drawing.Size(218, 13)
        Me.PalTLPLabelIdentifyInputs.TabIndex = 11
        Me.PalTLPLabelIdentifyInputs.Text = "Identify Inputs for these Outputs:"
        Me.PalTLPLabelIdentifyInputs.UseMnemonic = False
        '
        'PalTLPLabelOutputs
        '
        Me.PalTLPLabelOutputs.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelOutputs.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelOutputs.Location = New System.Drawing.Point(3, 28)
        Me.PalTLPLabelOutputs.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelOutputs.Name = "PalTLPLabelOutputs"
        Me.PalTLPLabelOutputs.Size = New System.Drawing.Size(97, 13)
        Me.PalTLPLabelOutputs.TabIndex = 9
        Me.PalTLPLabelOutputs.Text = "Outputs to Analyze:"
        Me.PalTLPLabelOutputs.UseMnemonic = False
        '
        'PalTLPLabelHeader
        '
        Me.PalTLPLabelHeader.Appearance.Options.UseTextOptions = True
        Me.PalTLPLabelHeader.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.PalTLPLabelHeader.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelHeader.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelHeader.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelHeader.Name = "PalTLPLabelHeader"
        Me.PalTLPLabelHeader.Size = New System.Drawing.Size(332, 13)
        Me.PalTLPLabelHeader.TabIndex = 4
        Me.PalTLPLabelHeader.Text = "@RISK is ready to run a what-if analysis with the following options:"
        Me.PalTLPLabelHeader.UseMnemonic = False
        '
        'DXDropDownButtonSettings
        '
        Me.DXDropDownButtonSettings.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.DXDropDownButtonSettings.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropDownButtonSettings.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings"
        Me.DXDropDownButtonSettings.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonSettings.TabIndex = 35
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 34
        '
        'WhatIfAnalysisStatusDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(348, 428)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "WhatIfAnalysisStatusDialog"
        Me.Text = "What-If Analysis Status"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupControlOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupControlOptions.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.PalGroupControlAnalysisSetup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupControlAnalysisSetup.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents PalTLPLabelHeader As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalGroupControlAnalysisSetup As DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents PalTLPLabelRecalcs As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelInputsToVary As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelChangeAppliedToInputs As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelIdentifyInputs As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelOutputs As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelMultiRecalcs As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelRecalcsX As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelInputsToVaryX As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelChangeAppliedToInputsX As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelIdentifyInputsX As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelMultiRecalcsX As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXDropDownButtonSettings As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PalGroupControlOptions As DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents PalTLPLabelGenerateReportsX As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelMaxInputsPerGraphX As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelInputsChangeThresholdX As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelGenerateReports As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelMaxInputsPerGraph As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelInputsChangeThreshold As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelOutputsToReport As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelReportsInfo As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelRuns As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelOutputsToReportX As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelRunsX As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelOutputsX As DT.CoreUI.PalTLPLabel
End Class
