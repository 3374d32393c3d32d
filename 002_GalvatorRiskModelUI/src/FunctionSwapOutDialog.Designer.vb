<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FunctionSwapOutDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FunctionSwapOutDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupOptions = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXButtonSwapColorCellOptions = New DevExpress.XtraEditors.SimpleButton()
        Me.DXCheckSwapSaveSimulationData = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckSwapIncludesSummaryReport = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckSwapIncludesColorCells = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckSwapIncludesThumbnailGraphs = New DevExpress.XtraEditors.CheckEdit()
        Me.DXButtonSwapThumbnailOptions = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonSwapSummaryReportOptions = New DevExpress.XtraEditors.SimpleButton()
        Me.DXLabelPrompt = New DevExpress.XtraEditors.LabelControl()
        Me.PalGroupRiskStaticReplacement = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXLabelRiskStaticPercentile = New DevExpress.XtraEditors.LabelControl()
        Me.DXComboSwapWithoutRiskStatic = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DXLabelRiskStaticReplacement = New DevExpress.XtraEditors.LabelControl()
        Me.DXComboSwapWithoutRiskStaticPercentile = New Galvator.DT.CoreUI.PalComboEdit()
        Me.DXDropDownButtonDefaults = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupOptions.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.DXCheckSwapSaveSimulationData.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckSwapIncludesSummaryReport.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckSwapIncludesColorCells.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckSwapIncludesThumbnailGraphs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupRiskStaticReplacement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupRiskStaticReplacement.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.DXComboSwapWithoutRiskStatic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXComboSwapWithoutRiskStaticPercentile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonDefaults)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 291)
        Me.DXPanelBottom.Size = New System.Drawing.Size(424, 24)
        Me.DXPanelBottom.TabIndex = 22
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonDefaults, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(424, 280)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(434, 320)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupOptions, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelPrompt, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupRiskStaticReplacement, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(424, 280)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'PalGroupOptions
        '
        Me.PalGroupOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupOptions.Controls.Add(Me.TableLayoutPanel3)
        Me.PalGroupOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupOptions.Location = New System.Drawing.Point(0, 137)
        Me.PalGroupOptions.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupOptions.Name = "PalGroupOptions"
        Me.PalGroupOptions.Padding = New System.Windows.Forms.Padding(5)
        Me.PalGroupOptions.Size = New System.Drawing.Size(424, 143)
        Me.PalGroupOptions.TabIndex = 13
        Me.PalGroupOptions.Text = "Options"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.Controls.Add(Me.DXButtonSwapColorCellOptions, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.DXCheckSwapSaveSimulationData, 0, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.DXCheckSwapIncludesSummaryReport, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.DXCheckSwapIncludesColorCells, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.DXCheckSwapIncludesThumbnailGraphs, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.DXButtonSwapThumbnailOptions, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.DXButtonSwapSummaryReportOptions, 1, 2)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(7, 25)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 4
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(410, 109)
        Me.TableLayoutPanel3.TabIndex = 14
        '
        'DXButtonSwapColorCellOptions
        '
        Me.DXButtonSwapColorCellOptions.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXButtonSwapColorCellOptions.AutoSize = True
        Me.DXButtonSwapColorCellOptions.Location = New System.Drawing.Point(386, 31)
        Me.DXButtonSwapColorCellOptions.Name = "DXButtonSwapColorCellOptions"
        Me.DXButtonSwapColorCellOptions.Size = New System.Drawing.Size(21, 22)
        Me.DXButtonSwapColorCellOptions.TabIndex = 18
        Me.DXButtonSwapColorCellOptions.Text = "..."
        '
        'DXCheckSwapSaveSimulationData
        '
        Me.TableLayoutPanel3.SetColumnSpan(Me.DXCheckSwapSaveSimulationData, 2)
        Me.DXCheckSwapSaveSimulationData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckSwapSaveSimulationData.Location = New System.Drawing.Point(4, 87)
        Me.DXCheckSwapSaveSimulationData.Margin = New System.Windows.Forms.Padding(4, 3, 3, 3)
        Me.DXCheckSwapSaveSimulationData.Name = "DXCheckSwapSaveSimulationData"
        Me.DXCheckSwapSaveSimulationData.Properties.Caption = "&Save Simulation Data in Workbook"
        Me.DXCheckSwapSaveSimulationData.Size = New System.Drawing.Size(403, 19)
        Me.DXCheckSwapSaveSimulationData.TabIndex = 21
        '
        'DXCheckSwapIncludesSummaryReport
        '
        Me.DXCheckSwapIncludesSummaryReport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckSwapIncludesSummaryReport.Location = New System.Drawing.Point(4, 59)
        Me.DXCheckSwapIncludesSummaryReport.Margin = New System.Windows.Forms.Padding(4, 3, 3, 3)
        Me.DXCheckSwapIncludesSummaryReport.Name = "DXCheckSwapIncludesSummaryReport"
        Me.DXCheckSwapIncludesSummaryReport.Properties.Caption = "&Add Summary Sheets"
        Me.DXCheckSwapIncludesSummaryReport.Size = New System.Drawing.Size(376, 22)
        Me.DXCheckSwapIncludesSummaryReport.TabIndex = 19
        '
        'DXCheckSwapIncludesColorCells
        '
        Me.DXCheckSwapIncludesColorCells.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckSwapIncludesColorCells.Location = New System.Drawing.Point(4, 31)
        Me.DXCheckSwapIncludesColorCells.Margin = New System.Windows.Forms.Padding(4, 3, 3, 3)
        Me.DXCheckSwapIncludesColorCells.Name = "DXCheckSwapIncludesColorCells"
        Me.DXCheckSwapIncludesColorCells.Properties.Caption = "&Color Function Cells"
        Me.DXCheckSwapIncludesColorCells.Size = New System.Drawing.Size(376, 22)
        Me.DXCheckSwapIncludesColorCells.TabIndex = 17
        '
        'DXCheckSwapIncludesThumbnailGraphs
        '
        Me.DXCheckSwapIncludesThumbnailGraphs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckSwapIncludesThumbnailGraphs.Location = New System.Drawing.Point(4, 3)
        Me.DXCheckSwapIncludesThumbnailGraphs.Margin = New System.Windows.Forms.Padding(4, 3, 3, 3)
        Me.DXCheckSwapIncludesThumbnailGraphs.Name = "DXCheckSwapIncludesThumbnailGraphs"
        Me.DXCheckSwapIncludesThumbnailGraphs.Properties.Caption = "&Include Thumbnails"
        Me.DXCheckSwapIncludesThumbnailGraphs.Size = New System.Drawing.Size(376, 22)
        Me.DXCheckSwapIncludesThumbnailGraphs.TabIndex = 15
        '
        'DXButtonSwapThumbnailOptions
        '
        Me.DXButtonSwapThumbnailOptions.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXButtonSwapThumbnailOptions.AutoSize = True
        Me.DXButtonSwapThumbnailOptions.Location = New System.Drawing.Point(386, 3)
        Me.DXButtonSwapThumbnailOptions.Name = "DXButtonSwapThumbnailOptions"
        Me.DXButtonSwapThumbnailOptions.Size = New System.Drawing.Size(21, 22)
        Me.DXButtonSwapThumbnailOptions.TabIndex = 16
        Me.DXButtonSwapThumbnailOptions.Text = "..."
        '
        'DXButtonSwapSummaryReportOptions
        '
        Me.DXButtonSwapSummaryReportOptions.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXButtonSwapSummaryReportOptions.AutoSize = True
        Me.DXButtonSwapSummaryReportOptions.Location = New System.Drawing.Point(386, 59)
        Me.DXButtonSwapSummaryReportOptions.Name = "DXButtonSwapSummaryReportOptions"
        Me.DXButtonSwapSummaryReportOptions.Size = New System.Drawing.Size(21, 22)
        Me.DXButtonSwapSummaryReportOptions.TabIndex = 20
        Me.DXButtonSwapSummaryReportOptions.Text = "..."
        '
        'DXLabelPrompt
        '
        Me.DXLabelPrompt.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelPrompt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelPrompt.Location = New System.Drawing.Point(5, 3)
        Me.DXLabelPrompt.Margin = New System.Windows.Forms.Padding(5, 3, 3, 3)
        Me.DXLabelPrompt.Name = "DXLabelPrompt"
        Me.DXLabelPrompt.Size = New System.Drawing.Size(416, 26)
        Me.DXLabelPrompt.TabIndex = 4
        Me.DXLabelPrompt.Text = "Swap-Out prepares your @RISK workbook so it can be viewed by non-@RISK users, by " & _
    "replacing @RISK functions with fixed values."
        Me.DXLabelPrompt.UseMnemonic = False
        '
        'PalGroupRiskStaticReplacement
        '
        Me.PalGroupRiskStaticReplacement.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupRiskStaticReplacement.Controls.Add(Me.TableLayoutPanel2)
        Me.PalGroupRiskStaticReplacement.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupRiskStaticReplacement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupRiskStaticReplacement.Location = New System.Drawing.Point(0, 42)
        Me.PalGroupRiskStaticReplacement.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupRiskStaticReplacement.Name = "PalGroupRiskStaticReplacement"
        Me.PalGroupRiskStaticReplacement.Padding = New System.Windows.Forms.Padding(5)
        Me.PalGroupRiskStaticReplacement.Size = New System.Drawing.Size(424, 85)
        Me.PalGroupRiskStaticReplacement.TabIndex = 5
        Me.PalGroupRiskStaticReplacement.Text = "Distribution Function Replacement"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.DXLabelRiskStaticPercentile, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.DXComboSwapWithoutRiskStatic, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.DXLabelRiskStaticReplacement, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.DXComboSwapWithoutRiskStaticPercentile, 1, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(7, 25)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(410, 53)
        Me.TableLayoutPanel2.TabIndex = 6
        '
        'DXLabelRiskStaticPercentile
        '
        Me.DXLabelRiskStaticPercentile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelRiskStaticPercentile.Location = New System.Drawing.Point(5, 29)
        Me.DXLabelRiskStaticPercentile.Margin = New System.Windows.Forms.Padding(5, 3, 3, 3)
        Me.DXLabelRiskStaticPercentile.Name = "DXLabelRiskStaticPercentile"
        Me.DXLabelRiskStaticPercentile.Size = New System.Drawing.Size(238, 20)
        Me.DXLabelRiskStaticPercentile.TabIndex = 10
        Me.DXLabelRiskStaticPercentile.Text = "&Percentile"
        '
        'DXComboSwapWithoutRiskStatic
        '
        Me.DXComboSwapWithoutRiskStatic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXComboSwapWithoutRiskStatic.Location = New System.Drawing.Point(249, 3)
        Me.DXComboSwapWithoutRiskStatic.Name = "DXComboSwapWithoutRiskStatic"
        Me.DXComboSwapWithoutRiskStatic.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboSwapWithoutRiskStatic.Size = New System.Drawing.Size(158, 20)
        Me.DXComboSwapWithoutRiskStatic.TabIndex = 8
        '
        'DXLabelRiskStaticReplacement
        '
        Me.DXLabelRiskStaticReplacement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelRiskStaticReplacement.Location = New System.Drawing.Point(5, 3)
        Me.DXLabelRiskStaticReplacement.Margin = New System.Windows.Forms.Padding(5, 3, 3, 3)
        Me.DXLabelRiskStaticReplacement.Name = "DXLabelRiskStaticReplacement"
        Me.DXLabelRiskStaticReplacement.Size = New System.Drawing.Size(238, 20)
        Me.DXLabelRiskStaticReplacement.TabIndex = 7
        Me.DXLabelRiskStaticReplacement.Text = "&Where RiskStatic is Not Defined, Use"
        '
        'DXComboSwapWithoutRiskStaticPercentile
        '
        Me.DXComboSwapWithoutRiskStaticPercentile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXComboSwapWithoutRiskStaticPercentile.Location = New System.Drawing.Point(249, 29)
        Me.DXComboSwapWithoutRiskStaticPercentile.Name = "DXComboSwapWithoutRiskStaticPercentile"
        Me.DXComboSwapWithoutRiskStaticPercentile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboSwapWithoutRiskStaticPercentile.Size = New System.Drawing.Size(158, 20)
        Me.DXComboSwapWithoutRiskStaticPercentile.TabIndex = 11
        '
        'DXDropDownButtonDefaults
        '
        Me.DXDropDownButtonDefaults.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonDefaults.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropDownButtonDefaults.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonDefaults.ImageOptions.Image"), System.Drawing.Image)
        Me.DXDropDownButtonDefaults.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DXDropDownButtonDefaults.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonDefaults.Name = "DXDropDownButtonDefaults"
        Me.DXDropDownButtonDefaults.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonDefaults.TabIndex = 25
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 24
        '
        'FunctionSwapOutDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(434, 320)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "FunctionSwapOutDialog"
        Me.Text = "SwapOutDialog"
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
        CType(Me.PalGroupOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupOptions.ResumeLayout(False)
        Me.PalGroupOptions.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.DXCheckSwapSaveSimulationData.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckSwapIncludesSummaryReport.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckSwapIncludesColorCells.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckSwapIncludesThumbnailGraphs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupRiskStaticReplacement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupRiskStaticReplacement.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.DXComboSwapWithoutRiskStatic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXComboSwapWithoutRiskStaticPercentile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents DXLabelPrompt As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXDropDownButtonDefaults As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
    Private WithEvents PalGroupOptions As Galvator.DT.CoreUI.PalGroupControl
    Private WithEvents TableLayoutPanel3 As TableLayoutPanel
    Private WithEvents PalGroupRiskStaticReplacement As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents DXComboSwapWithoutRiskStatic As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXLabelRiskStaticReplacement As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXComboSwapWithoutRiskStaticPercentile As Galvator.DT.CoreUI.PalComboEdit
    Friend WithEvents DXCheckSwapSaveSimulationData As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckSwapIncludesSummaryReport As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckSwapIncludesColorCells As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckSwapIncludesThumbnailGraphs As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXButtonSwapThumbnailOptions As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXLabelRiskStaticPercentile As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXButtonSwapColorCellOptions As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonSwapSummaryReportOptions As DevExpress.XtraEditors.SimpleButton
End Class
