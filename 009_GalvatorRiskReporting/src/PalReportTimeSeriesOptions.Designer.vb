<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PalReportTimeSeriesOptions
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DXGroupTrendStatistics = New DevExpress.XtraEditors.GroupControl()
        Me.TableLayoutTrendStatistics = New System.Windows.Forms.TableLayoutPanel()
        Me.PalEnumComboTrendOuterBandStatistic = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalEnumComboTrendCenterlineStatistic = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.DXLabelTrendCenterlineStatistic = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelTrendOuterBandStatistic = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelTrendInnerBandStatistic = New DevExpress.XtraEditors.LabelControl()
        Me.PalEnumComboTrendInnerBandStatistic = New Galvator.DT.CoreUI.PalEnumCombo()
        CType(Me.DXGroupTrendStatistics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupTrendStatistics.SuspendLayout()
        Me.TableLayoutTrendStatistics.SuspendLayout()
        CType(Me.PalEnumComboTrendOuterBandStatistic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboTrendCenterlineStatistic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalEnumComboTrendInnerBandStatistic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXGroupTrendStatistics
        '
        Me.DXGroupTrendStatistics.Appearance.BackColor = System.Drawing.Color.FromArgb(235, 236, 239)
        Me.DXGroupTrendStatistics.Appearance.Options.UseBackColor = True
        Me.DXGroupTrendStatistics.AutoSize = True
        Me.DXGroupTrendStatistics.Controls.Add(Me.TableLayoutTrendStatistics)
        Me.DXGroupTrendStatistics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupTrendStatistics.Location = New System.Drawing.Point(0, 0)
        Me.DXGroupTrendStatistics.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.DXGroupTrendStatistics.Name = "DXGroupTrendStatistics"
        Me.DXGroupTrendStatistics.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupTrendStatistics.Size = New System.Drawing.Size(349, 128)
        Me.DXGroupTrendStatistics.TabIndex = 115
        Me.DXGroupTrendStatistics.Text = "Statistics"
        '
        'TableLayoutTrendStatistics
        '
        Me.TableLayoutTrendStatistics.AutoSize = True
        Me.TableLayoutTrendStatistics.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutTrendStatistics.ColumnCount = 3
        Me.TableLayoutTrendStatistics.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 174.0!))
        Me.TableLayoutTrendStatistics.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutTrendStatistics.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutTrendStatistics.Controls.Add(Me.PalEnumComboTrendOuterBandStatistic, 1, 2)
        Me.TableLayoutTrendStatistics.Controls.Add(Me.PalEnumComboTrendCenterlineStatistic, 1, 0)
        Me.TableLayoutTrendStatistics.Controls.Add(Me.DXLabelTrendCenterlineStatistic, 0, 0)
        Me.TableLayoutTrendStatistics.Controls.Add(Me.DXLabelTrendOuterBandStatistic, 0, 2)
        Me.TableLayoutTrendStatistics.Controls.Add(Me.DXLabelTrendInnerBandStatistic, 0, 1)
        Me.TableLayoutTrendStatistics.Controls.Add(Me.PalEnumComboTrendInnerBandStatistic, 1, 1)
        Me.TableLayoutTrendStatistics.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutTrendStatistics.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutTrendStatistics.Name = "TableLayoutTrendStatistics"
        Me.TableLayoutTrendStatistics.RowCount = 3
        Me.TableLayoutTrendStatistics.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutTrendStatistics.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutTrendStatistics.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutTrendStatistics.Size = New System.Drawing.Size(331, 78)
        Me.TableLayoutTrendStatistics.TabIndex = 116
        '
        'PalEnumComboTrendOuterBandStatistic
        '
        Me.TableLayoutTrendStatistics.SetColumnSpan(Me.PalEnumComboTrendOuterBandStatistic, 2)
        Me.PalEnumComboTrendOuterBandStatistic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboTrendOuterBandStatistic.Location = New System.Drawing.Point(177, 55)
        Me.PalEnumComboTrendOuterBandStatistic.Name = "PalEnumComboTrendOuterBandStatistic"
        Me.PalEnumComboTrendOuterBandStatistic.Properties.AutoComplete = False
        Me.PalEnumComboTrendOuterBandStatistic.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboTrendOuterBandStatistic.SelectedEnum = Integer.MinValue
        Me.PalEnumComboTrendOuterBandStatistic.Size = New System.Drawing.Size(172, 20)
        Me.PalEnumComboTrendOuterBandStatistic.TabIndex = 124
        '
        'PalEnumComboTrendCenterlineStatistic
        '
        Me.TableLayoutTrendStatistics.SetColumnSpan(Me.PalEnumComboTrendCenterlineStatistic, 2)
        Me.PalEnumComboTrendCenterlineStatistic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboTrendCenterlineStatistic.Location = New System.Drawing.Point(177, 3)
        Me.PalEnumComboTrendCenterlineStatistic.Name = "PalEnumComboTrendCenterlineStatistic"
        Me.PalEnumComboTrendCenterlineStatistic.Properties.AutoComplete = False
        Me.PalEnumComboTrendCenterlineStatistic.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboTrendCenterlineStatistic.SelectedEnum = Integer.MinValue
        Me.PalEnumComboTrendCenterlineStatistic.Size = New System.Drawing.Size(172, 20)
        Me.PalEnumComboTrendCenterlineStatistic.TabIndex = 118
        '
        'DXLabelTrendCenterlineStatistic
        '
        Me.DXLabelTrendCenterlineStatistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelTrendCenterlineStatistic.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelTrendCenterlineStatistic.Location = New System.Drawing.Point(3, 6)
        Me.DXLabelTrendCenterlineStatistic.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelTrendCenterlineStatistic.Name = "DXLabelTrendCenterlineStatistic"
        Me.DXLabelTrendCenterlineStatistic.Size = New System.Drawing.Size(49, 13)
        Me.DXLabelTrendCenterlineStatistic.TabIndex = 117
        Me.DXLabelTrendCenterlineStatistic.Text = "Ce&nterline"
        '
        'DXLabelTrendOuterBandStatistic
        '
        Me.DXLabelTrendOuterBandStatistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelTrendOuterBandStatistic.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelTrendOuterBandStatistic.Location = New System.Drawing.Point(3, 58)
        Me.DXLabelTrendOuterBandStatistic.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelTrendOuterBandStatistic.Name = "DXLabelTrendOuterBandStatistic"
        Me.DXLabelTrendOuterBandStatistic.Size = New System.Drawing.Size(55, 13)
        Me.DXLabelTrendOuterBandStatistic.TabIndex = 123
        Me.DXLabelTrendOuterBandStatistic.Text = "O&uter Band"
        '
        'DXLabelTrendInnerBandStatistic
        '
        Me.DXLabelTrendInnerBandStatistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelTrendInnerBandStatistic.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelTrendInnerBandStatistic.Location = New System.Drawing.Point(3, 32)
        Me.DXLabelTrendInnerBandStatistic.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelTrendInnerBandStatistic.Name = "DXLabelTrendInnerBandStatistic"
        Me.DXLabelTrendInnerBandStatistic.Size = New System.Drawing.Size(53, 13)
        Me.DXLabelTrendInnerBandStatistic.TabIndex = 120
        Me.DXLabelTrendInnerBandStatistic.Text = "Inner B&and"
        '
        'PalEnumComboTrendInnerBandStatistic
        '
        Me.TableLayoutTrendStatistics.SetColumnSpan(Me.PalEnumComboTrendInnerBandStatistic, 2)
        Me.PalEnumComboTrendInnerBandStatistic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboTrendInnerBandStatistic.Location = New System.Drawing.Point(177, 29)
        Me.PalEnumComboTrendInnerBandStatistic.Name = "PalEnumComboTrendInnerBandStatistic"
        Me.PalEnumComboTrendInnerBandStatistic.Properties.AutoComplete = False
        Me.PalEnumComboTrendInnerBandStatistic.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboTrendInnerBandStatistic.SelectedEnum = Integer.MinValue
        Me.PalEnumComboTrendInnerBandStatistic.Size = New System.Drawing.Size(172, 20)
        Me.PalEnumComboTrendInnerBandStatistic.TabIndex = 121
        '
        'PalReportTimeSeriesOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DXGroupTrendStatistics)
        Me.Name = "PalReportTimeSeriesOptions"
        Me.Size = New System.Drawing.Size(349, 128)
        CType(Me.DXGroupTrendStatistics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupTrendStatistics.ResumeLayout(False)
        Me.DXGroupTrendStatistics.PerformLayout()
        Me.TableLayoutTrendStatistics.ResumeLayout(False)
        Me.TableLayoutTrendStatistics.PerformLayout()
        CType(Me.PalEnumComboTrendOuterBandStatistic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboTrendCenterlineStatistic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboTrendInnerBandStatistic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private PalGroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DXGroupTrendStatistics As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TableLayoutTrendStatistics As TableLayoutPanel
    Friend WithEvents PalEnumComboTrendOuterBandStatistic As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents PalEnumComboTrendCenterlineStatistic As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents DXLabelTrendCenterlineStatistic As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelTrendOuterBandStatistic As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelTrendInnerBandStatistic As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalEnumComboTrendInnerBandStatistic As Galvator.DT.CoreUI.PalEnumCombo
End Class
