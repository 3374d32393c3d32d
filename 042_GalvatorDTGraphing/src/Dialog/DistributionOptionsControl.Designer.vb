Namespace Dialog
Partial Friend NotInheritable Class DistributionOptionsControl
    Inherits OptionsControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupHistogramBinning As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ComboHistogramOverlayMode As Galvator.DT.CoreUI.PalComboEdit
    Friend WithEvents LabelHistogramMinimum As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalGroupDistributionFormat As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel2 As Windows.Forms.TableLayoutPanel
    Friend WithEvents CheckOverlayCumulative As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PalRadioDistFormat As Galvator.DT.CoreUI.PalRadioGroup
    Friend WithEvents ComboSecondaryAxisOverlay As CoreUI.PalComboEdit
    Friend WithEvents LabelHistogramOverlayMode As CoreUI.PalTLPLabel
    Friend WithEvents LabelHistogramNumBins As CoreUI.PalTLPLabel
    Friend WithEvents AutoComboHistogramMinimum As AutoCombo
    Friend WithEvents AutoComboHistogramNumBins As AutoCombo
    Friend WithEvents AutoComboHistogramMaximum As AutoCombo
    Friend WithEvents LabelHistogramMaximum As CoreUI.PalTLPLabel


	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
		Me.PalGroupHistogramBinning = New Galvator.DT.CoreUI.PalGroupControl()
		Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
		Me.AutoComboHistogramNumBins = New AutoCombo()
		Me.AutoComboHistogramMaximum = New AutoCombo()
		Me.AutoComboHistogramMinimum = New AutoCombo()
		Me.LabelHistogramOverlayMode = New Galvator.DT.CoreUI.PalTLPLabel()
		Me.LabelHistogramNumBins = New Galvator.DT.CoreUI.PalTLPLabel()
		Me.LabelHistogramMaximum = New Galvator.DT.CoreUI.PalTLPLabel()
		Me.ComboHistogramOverlayMode = New Galvator.DT.CoreUI.PalComboEdit()
		Me.LabelHistogramMinimum = New Galvator.DT.CoreUI.PalTLPLabel()
		Me.PalGroupDistributionFormat = New Galvator.DT.CoreUI.PalGroupControl()
		Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
		Me.CheckOverlayCumulative = New DevExpress.XtraEditors.CheckEdit()
		Me.PalRadioDistFormat = New Galvator.DT.CoreUI.PalRadioGroup()
		Me.ComboSecondaryAxisOverlay = New Galvator.DT.CoreUI.PalComboEdit()
		Me.TableLayoutPanel1.SuspendLayout()
		CType(Me.PalGroupHistogramBinning, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.PalGroupHistogramBinning.SuspendLayout()
		Me.TableLayoutPanel3.SuspendLayout()
		CType(Me.AutoComboHistogramNumBins.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.AutoComboHistogramMaximum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.AutoComboHistogramMinimum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ComboHistogramOverlayMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PalGroupDistributionFormat, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.PalGroupDistributionFormat.SuspendLayout()
		Me.TableLayoutPanel2.SuspendLayout()
		CType(Me.CheckOverlayCumulative.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PalRadioDistFormat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ComboSecondaryAxisOverlay.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'TableLayoutPanel1
		'
		Me.TableLayoutPanel1.AutoSize = True
		Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.TableLayoutPanel1.ColumnCount = 1
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.TableLayoutPanel1.Controls.Add(Me.PalGroupHistogramBinning, 0, 3)
		Me.TableLayoutPanel1.Controls.Add(Me.PalGroupDistributionFormat, 0, 1)
		Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 5)
		Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
		Me.TableLayoutPanel1.RowCount = 4
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel1.Size = New System.Drawing.Size(417, 453)
		Me.TableLayoutPanel1.TabIndex = 20
		'
		'PalGroupHistogramBinning
		'
		Me.PalGroupHistogramBinning.AutoSize = True
		Me.PalGroupHistogramBinning.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.PalGroupHistogramBinning.Controls.Add(Me.TableLayoutPanel3)
		Me.PalGroupHistogramBinning.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
		Me.PalGroupHistogramBinning.Dock = System.Windows.Forms.DockStyle.Top
		Me.PalGroupHistogramBinning.Location = New System.Drawing.Point(0, 233)
		Me.PalGroupHistogramBinning.Margin = New System.Windows.Forms.Padding(0)
		Me.PalGroupHistogramBinning.Name = "PalGroupHistogramBinning"
		Me.PalGroupHistogramBinning.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
		Me.PalGroupHistogramBinning.Size = New System.Drawing.Size(417, 136)
		Me.PalGroupHistogramBinning.TabIndex = 14
		Me.PalGroupHistogramBinning.Text = "Histogram Binning"
		'
		'TableLayoutPanel3
		'
		Me.TableLayoutPanel3.AutoSize = True
		Me.TableLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.TableLayoutPanel3.ColumnCount = 2
		Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel3.Controls.Add(Me.AutoComboHistogramNumBins, 1, 2)
		Me.TableLayoutPanel3.Controls.Add(Me.AutoComboHistogramMaximum, 1, 1)
		Me.TableLayoutPanel3.Controls.Add(Me.AutoComboHistogramMinimum, 1, 0)
		Me.TableLayoutPanel3.Controls.Add(Me.LabelHistogramOverlayMode, 0, 3)
		Me.TableLayoutPanel3.Controls.Add(Me.LabelHistogramNumBins, 0, 2)
		Me.TableLayoutPanel3.Controls.Add(Me.LabelHistogramMaximum, 0, 1)
		Me.TableLayoutPanel3.Controls.Add(Me.ComboHistogramOverlayMode, 1, 3)
		Me.TableLayoutPanel3.Controls.Add(Me.LabelHistogramMinimum, 0, 0)
		Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 28)
		Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
		Me.TableLayoutPanel3.RowCount = 5
		Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel3.Size = New System.Drawing.Size(399, 104)
		Me.TableLayoutPanel3.TabIndex = 0
		'
		'AutoComboHistogramNumBins
		'
		Me.AutoComboHistogramNumBins.Dock = System.Windows.Forms.DockStyle.Fill
		Me.AutoComboHistogramNumBins.Location = New System.Drawing.Point(202, 55)
		Me.AutoComboHistogramNumBins.Name = "AutoComboHistogramNumBins"
		Me.AutoComboHistogramNumBins.Properties.AutoComplete = False
		Me.AutoComboHistogramNumBins.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
		Me.AutoComboHistogramNumBins.Size = New System.Drawing.Size(194, 20)
		Me.AutoComboHistogramNumBins.TabIndex = 21
		'
		'AutoComboHistogramMaximum
		'
		Me.AutoComboHistogramMaximum.Dock = System.Windows.Forms.DockStyle.Fill
		Me.AutoComboHistogramMaximum.Location = New System.Drawing.Point(202, 29)
		Me.AutoComboHistogramMaximum.Name = "AutoComboHistogramMaximum"
		Me.AutoComboHistogramMaximum.Properties.AutoComplete = False
		Me.AutoComboHistogramMaximum.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
		Me.AutoComboHistogramMaximum.Size = New System.Drawing.Size(194, 20)
		Me.AutoComboHistogramMaximum.TabIndex = 21
		'
		'AutoComboHistogramMinimum
		'
		Me.AutoComboHistogramMinimum.Dock = System.Windows.Forms.DockStyle.Fill
		Me.AutoComboHistogramMinimum.Location = New System.Drawing.Point(202, 3)
		Me.AutoComboHistogramMinimum.Name = "AutoComboHistogramMinimum"
		Me.AutoComboHistogramMinimum.Properties.AutoComplete = False
		Me.AutoComboHistogramMinimum.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
		Me.AutoComboHistogramMinimum.Size = New System.Drawing.Size(194, 20)
		Me.AutoComboHistogramMinimum.TabIndex = 21
		'
		'LabelHistogramOverlayMode
		'
		Me.LabelHistogramOverlayMode.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
		Me.LabelHistogramOverlayMode.Location = New System.Drawing.Point(3, 84)
		Me.LabelHistogramOverlayMode.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
		Me.LabelHistogramOverlayMode.Name = "LabelHistogramOverlayMode"
		Me.LabelHistogramOverlayMode.Size = New System.Drawing.Size(43, 13)
		Me.LabelHistogramOverlayMode.TabIndex = 32
		Me.LabelHistogramOverlayMode.Text = "&Overlays"
		'
		'LabelHistogramNumBins
		'
		Me.LabelHistogramNumBins.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
		Me.LabelHistogramNumBins.Location = New System.Drawing.Point(3, 58)
		Me.LabelHistogramNumBins.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
		Me.LabelHistogramNumBins.Name = "LabelHistogramNumBins"
		Me.LabelHistogramNumBins.Size = New System.Drawing.Size(72, 13)
		Me.LabelHistogramNumBins.TabIndex = 31
		Me.LabelHistogramNumBins.Text = "Number of &Bins"
		'
		'LabelHistogramMaximum
		'
		Me.LabelHistogramMaximum.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
		Me.LabelHistogramMaximum.Location = New System.Drawing.Point(3, 32)
		Me.LabelHistogramMaximum.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
		Me.LabelHistogramMaximum.Name = "LabelHistogramMaximum"
		Me.LabelHistogramMaximum.Size = New System.Drawing.Size(44, 13)
		Me.LabelHistogramMaximum.TabIndex = 30
		Me.LabelHistogramMaximum.Text = "Ma&ximum"
		'
		'ComboHistogramOverlayMode
		'
		Me.ComboHistogramOverlayMode.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ComboHistogramOverlayMode.Location = New System.Drawing.Point(202, 81)
		Me.ComboHistogramOverlayMode.Name = "ComboHistogramOverlayMode"
		Me.ComboHistogramOverlayMode.Properties.AutoComplete = False
		Me.ComboHistogramOverlayMode.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
		Me.ComboHistogramOverlayMode.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
		Me.ComboHistogramOverlayMode.Size = New System.Drawing.Size(194, 20)
		Me.ComboHistogramOverlayMode.TabIndex = 28
		'
		'LabelHistogramMinimum
		'
		Me.LabelHistogramMinimum.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
		Me.LabelHistogramMinimum.Location = New System.Drawing.Point(3, 6)
		Me.LabelHistogramMinimum.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
		Me.LabelHistogramMinimum.Name = "LabelHistogramMinimum"
		Me.LabelHistogramMinimum.Size = New System.Drawing.Size(40, 13)
		Me.LabelHistogramMinimum.TabIndex = 29
		Me.LabelHistogramMinimum.Text = "&Minimum"
		'
		'PalGroupDistributionFormat
		'
		Me.PalGroupDistributionFormat.AutoSize = True
		Me.PalGroupDistributionFormat.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.PalGroupDistributionFormat.Controls.Add(Me.TableLayoutPanel2)
		Me.PalGroupDistributionFormat.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
		Me.PalGroupDistributionFormat.Dock = System.Windows.Forms.DockStyle.Fill
		Me.PalGroupDistributionFormat.Location = New System.Drawing.Point(0, 5)
		Me.PalGroupDistributionFormat.Margin = New System.Windows.Forms.Padding(0)
		Me.PalGroupDistributionFormat.Name = "PalGroupDistributionFormat"
		Me.PalGroupDistributionFormat.Padding = New System.Windows.Forms.Padding(5, 0, 7, 2)
		Me.PalGroupDistributionFormat.Size = New System.Drawing.Size(417, 218)
		Me.PalGroupDistributionFormat.TabIndex = 13
		Me.PalGroupDistributionFormat.Text = "Distribution Format"
		'
		'TableLayoutPanel2
		'
		Me.TableLayoutPanel2.AutoSize = True
		Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.TableLayoutPanel2.ColumnCount = 2
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel2.Controls.Add(Me.CheckOverlayCumulative, 0, 1)
		Me.TableLayoutPanel2.Controls.Add(Me.PalRadioDistFormat, 0, 0)
		Me.TableLayoutPanel2.Controls.Add(Me.ComboSecondaryAxisOverlay, 1, 1)
		Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel2.Location = New System.Drawing.Point(7, 20)
		Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
		Me.TableLayoutPanel2.RowCount = 2
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel2.Size = New System.Drawing.Size(401, 194)
		Me.TableLayoutPanel2.TabIndex = 0
		'
		'CheckOverlayCumulative
		'
		Me.CheckOverlayCumulative.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CheckOverlayCumulative.Location = New System.Drawing.Point(4, 168)
		Me.CheckOverlayCumulative.Margin = New System.Windows.Forms.Padding(4, 0, 0, 0)
		Me.CheckOverlayCumulative.Name = "CheckOverlayCumulative"
		Me.CheckOverlayCumulative.Properties.Caption = "Overlay Cumulative"
		Me.CheckOverlayCumulative.Size = New System.Drawing.Size(196, 26)
		Me.CheckOverlayCumulative.TabIndex = 27
		'
		'PalRadioDistFormat
		'
		Me.TableLayoutPanel2.SetColumnSpan(Me.PalRadioDistFormat, 2)
		Me.PalRadioDistFormat.Dock = System.Windows.Forms.DockStyle.Fill
		Me.PalRadioDistFormat.Location = New System.Drawing.Point(0, 0)
		Me.PalRadioDistFormat.Margin = New System.Windows.Forms.Padding(0)
		Me.PalRadioDistFormat.Name = "PalRadioDistFormat"
		Me.PalRadioDistFormat.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
		Me.PalRadioDistFormat.Properties.Appearance.Options.UseBackColor = True
		Me.PalRadioDistFormat.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
		Me.PalRadioDistFormat.Properties.Columns = 1
		Me.PalRadioDistFormat.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("RadioButtonAutomatic", "&Automatic"), New DevExpress.XtraEditors.Controls.RadioGroupItem("RadioButtonProbabilityDensity", "&Probability Density"), New DevExpress.XtraEditors.Controls.RadioGroupItem("RadioButtonRelativeFrequency", "&Relative Frequency"), New DevExpress.XtraEditors.Controls.RadioGroupItem("RadioButtonDiscreteProbability", "&Discrete Probability"), New DevExpress.XtraEditors.Controls.RadioGroupItem("RadioButtonCumulativeAscending", "&Cumulative Ascending"), New DevExpress.XtraEditors.Controls.RadioGroupItem("RadioButtonCumulativeDescending", "C&umulative Descending")})
		Me.PalRadioDistFormat.Size = New System.Drawing.Size(401, 168)
		Me.PalRadioDistFormat.TabIndex = 7
		'
		'ComboSecondaryAxisOverlay
		'
		Me.ComboSecondaryAxisOverlay.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ComboSecondaryAxisOverlay.Location = New System.Drawing.Point(203, 171)
		Me.ComboSecondaryAxisOverlay.Name = "ComboSecondaryAxisOverlay"
		Me.ComboSecondaryAxisOverlay.Properties.AutoComplete = False
		Me.ComboSecondaryAxisOverlay.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
		Me.ComboSecondaryAxisOverlay.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
		Me.ComboSecondaryAxisOverlay.Size = New System.Drawing.Size(195, 20)
		Me.ComboSecondaryAxisOverlay.TabIndex = 28
		'
		'DistributionOptionsControl
		'
		Me.Controls.Add(Me.TableLayoutPanel1)
		Me.Name = "DistributionOptionsControl"
		Me.Padding = New System.Windows.Forms.Padding(5)
		Me.TableLayoutPanel1.ResumeLayout(False)
		Me.TableLayoutPanel1.PerformLayout()
		CType(Me.PalGroupHistogramBinning, System.ComponentModel.ISupportInitialize).EndInit()
		Me.PalGroupHistogramBinning.ResumeLayout(False)
		Me.PalGroupHistogramBinning.PerformLayout()
		Me.TableLayoutPanel3.ResumeLayout(False)
		Me.TableLayoutPanel3.PerformLayout()
		CType(Me.AutoComboHistogramNumBins.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.AutoComboHistogramMaximum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.AutoComboHistogramMinimum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ComboHistogramOverlayMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PalGroupDistributionFormat, System.ComponentModel.ISupportInitialize).EndInit()
		Me.PalGroupDistributionFormat.ResumeLayout(False)
		Me.PalGroupDistributionFormat.PerformLayout()
		Me.TableLayoutPanel2.ResumeLayout(False)
		CType(Me.CheckOverlayCumulative.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PalRadioDistFormat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ComboSecondaryAxisOverlay.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

End Class
End Namespace
