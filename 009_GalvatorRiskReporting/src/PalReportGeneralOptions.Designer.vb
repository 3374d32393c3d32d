<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalReportGeneralOptions
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DXGroupOptionsDetailedStatisticsOptions = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanelOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.SimpleButtonSensitivitiesDefinition = New DevExpress.XtraEditors.SimpleButton()
        Me.PalTLPLabelDistributionFormat = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPCheckEditIncludeGraphs = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPLabelCumulativeOverlay = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelSensitivityCalculationMethod = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalEnumCumulativeOverlayType = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalEnumDistributionFormat = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalEnumSensitivitiesSelection = New Galvator.DT.CoreUI.PalEnumCombo()
        CType(Me.DXGroupOptionsDetailedStatisticsOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupOptionsDetailedStatisticsOptions.SuspendLayout()
        Me.TableLayoutPanelOptions.SuspendLayout()
        CType(Me.PalTLPCheckEditIncludeGraphs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumCumulativeOverlayType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumDistributionFormat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumSensitivitiesSelection.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXGroupOptionsDetailedStatisticsOptions
        '
        Me.DXGroupOptionsDetailedStatisticsOptions.AutoSize = True
        Me.DXGroupOptionsDetailedStatisticsOptions.Controls.Add(Me.TableLayoutPanelOptions)
        Me.DXGroupOptionsDetailedStatisticsOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupOptionsDetailedStatisticsOptions.Location = New System.Drawing.Point(0, 0)
        Me.DXGroupOptionsDetailedStatisticsOptions.Margin = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.DXGroupOptionsDetailedStatisticsOptions.Name = "DXGroupOptionsDetailedStatisticsOptions"
        Me.DXGroupOptionsDetailedStatisticsOptions.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupOptionsDetailedStatisticsOptions.Size = New System.Drawing.Size(372, 134)
        Me.DXGroupOptionsDetailedStatisticsOptions.TabIndex = 0
        Me.DXGroupOptionsDetailedStatisticsOptions.Text = "Options"
        '
        'TableLayoutPanelOptions
        '
        Me.TableLayoutPanelOptions.ColumnCount = 3
        Me.TableLayoutPanelOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 174.0!))
        Me.TableLayoutPanelOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanelOptions.Controls.Add(Me.SimpleButtonSensitivitiesDefinition, 2, 3)
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalTLPLabelDistributionFormat, 0, 1)
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalTLPCheckEditIncludeGraphs, 0, 0)
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalTLPLabelCumulativeOverlay, 0, 2)
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalTLPLabelSensitivityCalculationMethod, 0, 3)
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalEnumCumulativeOverlayType, 1, 2)
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalEnumDistributionFormat, 1, 1)
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalEnumSensitivitiesSelection, 1, 3)
        Me.TableLayoutPanelOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelOptions.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanelOptions.Name = "TableLayoutPanelOptions"
        Me.TableLayoutPanelOptions.RowCount = 4
        Me.TableLayoutPanelOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelOptions.Size = New System.Drawing.Size(354, 99)
        Me.TableLayoutPanelOptions.TabIndex = 0
        '
        'SimpleButtonSensitivitiesDefinition
        '
        Me.SimpleButtonSensitivitiesDefinition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SimpleButtonSensitivitiesDefinition.Location = New System.Drawing.Point(332, 75)
        Me.SimpleButtonSensitivitiesDefinition.MaximumSize = New System.Drawing.Size(19, 21)
        Me.SimpleButtonSensitivitiesDefinition.Name = "SimpleButtonSensitivitiesDefinition"
        Me.SimpleButtonSensitivitiesDefinition.Size = New System.Drawing.Size(19, 21)
        Me.SimpleButtonSensitivitiesDefinition.TabIndex = 8
        Me.SimpleButtonSensitivitiesDefinition.Text = "..."
        '
        'PalTLPLabelDistributionFormat
        '
        Me.PalTLPLabelDistributionFormat.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelDistributionFormat.Location = New System.Drawing.Point(3, 30)
        Me.PalTLPLabelDistributionFormat.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelDistributionFormat.Name = "PalTLPLabelDistributionFormat"
        Me.PalTLPLabelDistributionFormat.Size = New System.Drawing.Size(91, 13)
        Me.PalTLPLabelDistributionFormat.TabIndex = 2
        Me.PalTLPLabelDistributionFormat.Text = "Distribution Format"
        '
        'PalTLPCheckEditIncludeGraphs
        '
        Me.PalTLPCheckEditIncludeGraphs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckEditIncludeGraphs.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckEditIncludeGraphs.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditIncludeGraphs.Name = "PalTLPCheckEditIncludeGraphs"
        Me.PalTLPCheckEditIncludeGraphs.Properties.Caption = "Include Graphs"
        Me.PalTLPCheckEditIncludeGraphs.Size = New System.Drawing.Size(168, 17)
        Me.PalTLPCheckEditIncludeGraphs.TabIndex = 1
        '
        'PalTLPLabelCumulativeOverlay
        '
        Me.PalTLPLabelCumulativeOverlay.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelCumulativeOverlay.Location = New System.Drawing.Point(3, 54)
        Me.PalTLPLabelCumulativeOverlay.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelCumulativeOverlay.Name = "PalTLPLabelCumulativeOverlay"
        Me.PalTLPLabelCumulativeOverlay.Size = New System.Drawing.Size(94, 13)
        Me.PalTLPLabelCumulativeOverlay.TabIndex = 4
        Me.PalTLPLabelCumulativeOverlay.Text = "Cumulative Overlay"
        '
        'PalTLPLabelSensitivityCalculationMethod
        '
        Me.PalTLPLabelSensitivityCalculationMethod.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.PalTLPLabelSensitivityCalculationMethod.Location = New System.Drawing.Point(3, 78)
        Me.PalTLPLabelSensitivityCalculationMethod.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelSensitivityCalculationMethod.Name = "PalTLPLabelSensitivityCalculationMethod"
        Me.PalTLPLabelSensitivityCalculationMethod.Size = New System.Drawing.Size(143, 13)
        Me.PalTLPLabelSensitivityCalculationMethod.TabIndex = 6
        Me.PalTLPLabelSensitivityCalculationMethod.Text = "Sensitivity Calculation Method"
        '
        'PalEnumCumulativeOverlayType
        '
        Me.TableLayoutPanelOptions.SetColumnSpan(Me.PalEnumCumulativeOverlayType, 2)
        Me.PalEnumCumulativeOverlayType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumCumulativeOverlayType.Location = New System.Drawing.Point(177, 51)
        Me.PalEnumCumulativeOverlayType.Name = "PalEnumCumulativeOverlayType"
        Me.PalEnumCumulativeOverlayType.Properties.AutoComplete = False
        Me.PalEnumCumulativeOverlayType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumCumulativeOverlayType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumCumulativeOverlayType.SelectedEnum = CType(-2147483648, Integer)
        Me.PalEnumCumulativeOverlayType.Size = New System.Drawing.Size(174, 20)
        Me.PalEnumCumulativeOverlayType.TabIndex = 5
        '
        'PalEnumDistributionFormat
        '
        Me.TableLayoutPanelOptions.SetColumnSpan(Me.PalEnumDistributionFormat, 2)
        Me.PalEnumDistributionFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumDistributionFormat.Location = New System.Drawing.Point(177, 27)
        Me.PalEnumDistributionFormat.Name = "PalEnumDistributionFormat"
        Me.PalEnumDistributionFormat.Properties.AutoComplete = False
        Me.PalEnumDistributionFormat.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumDistributionFormat.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumDistributionFormat.SelectedEnum = CType(-2147483648, Integer)
        Me.PalEnumDistributionFormat.Size = New System.Drawing.Size(174, 20)
        Me.PalEnumDistributionFormat.TabIndex = 3
        '
        'PalEnumSensitivitiesSelection
        '
        Me.PalEnumSensitivitiesSelection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumSensitivitiesSelection.Location = New System.Drawing.Point(177, 75)
        Me.PalEnumSensitivitiesSelection.Name = "PalEnumSensitivitiesSelection"
        Me.PalEnumSensitivitiesSelection.Properties.AutoComplete = False
        Me.PalEnumSensitivitiesSelection.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumSensitivitiesSelection.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalEnumSensitivitiesSelection.SelectedEnum = CType(-2147483648, Integer)
        Me.PalEnumSensitivitiesSelection.Size = New System.Drawing.Size(149, 20)
        Me.PalEnumSensitivitiesSelection.TabIndex = 7
        '
        'PalReportGeneralOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DXGroupOptionsDetailedStatisticsOptions)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "PalReportGeneralOptions"
        Me.Size = New System.Drawing.Size(372, 134)
        CType(Me.DXGroupOptionsDetailedStatisticsOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupOptionsDetailedStatisticsOptions.ResumeLayout(False)
        Me.TableLayoutPanelOptions.ResumeLayout(False)
        Me.TableLayoutPanelOptions.PerformLayout()
        CType(Me.PalTLPCheckEditIncludeGraphs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumCumulativeOverlayType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumDistributionFormat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumSensitivitiesSelection.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DXGroupOptionsDetailedStatisticsOptions As DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanelOptions As TableLayoutPanel
    Friend WithEvents PalTLPLabelDistributionFormat As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPCheckEditIncludeGraphs As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPLabelCumulativeOverlay As DT.CoreUI.PalTLPLabel
    Friend WithEvents SimpleButtonSensitivitiesDefinition As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PalTLPLabelSensitivityCalculationMethod As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalEnumCumulativeOverlayType As DT.CoreUI.PalEnumCombo
    Friend WithEvents PalEnumDistributionFormat As DT.CoreUI.PalEnumCombo
    Friend WithEvents PalEnumSensitivitiesSelection As DT.CoreUI.PalEnumCombo
End Class
