Namespace Dialog
Partial Class SummaryTrendOptionsControl
    Inherits OptionsControl

    Private Sub InitializeComponent()
        Dim ButtonImageOptions1 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        Me.DividerConfidenceEllipses = New System.Windows.Forms.GroupBox()
        Me.LabelColor = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupFormatting = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupOuterBandFormat = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelOuterBandStyle = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelOuterBandColor = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.ColorComboOuterBand = New Galvator.DT.CoreUI.PalColorPicker()
        Me.FillStyleComboOuterBand = New FillStyleCombo()
        Me.PalGroupInnerBandFormat = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelInnerBandStyle = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelInnerBandColor = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.ColorComboInnerBand = New Galvator.DT.CoreUI.PalColorPicker()
        Me.FillStyleComboInnerBand = New FillStyleCombo()
        Me.PalGroupCenterLineFormat = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelCenterlineStyle = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelCenterlineColor = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.ColorComboCenterline = New Galvator.DT.CoreUI.PalColorPicker()
        Me.LineStyleComboCenterline = New LineStyleCombo()
        Me.PalGroupStatistics = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.ComboCenterLineStatistic = New Galvator.DT.CoreUI.PalComboEdit()
        Me.ComboInnerBandRange = New Galvator.DT.CoreUI.PalComboEdit()
        Me.ComboOuterBandRange = New Galvator.DT.CoreUI.PalComboEdit()
        Me.LabelCenterlineStatistic = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelInnerBandRange = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelOuterBandRange = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupFormatting.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.PalGroupOuterBandFormat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupOuterBandFormat.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        CType(Me.ColorComboOuterBand.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FillStyleComboOuterBand.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupInnerBandFormat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupInnerBandFormat.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        CType(Me.ColorComboInnerBand.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FillStyleComboInnerBand.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupCenterLineFormat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupCenterLineFormat.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        CType(Me.ColorComboCenterline.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineStyleComboCenterline.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupStatistics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupStatistics.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.ComboCenterLineStatistic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboInnerBandRange.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboOuterBandRange.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DividerConfidenceEllipses
        '
        Me.DividerConfidenceEllipses.Location = New System.Drawing.Point(9, 36)
        Me.DividerConfidenceEllipses.Name = "DividerConfidenceEllipses"
        Me.DividerConfidenceEllipses.Size = New System.Drawing.Size(400, 3)
        Me.DividerConfidenceEllipses.TabIndex = 1
        Me.DividerConfidenceEllipses.TabStop = False
        '
        'LabelColor
        '
        Me.LabelColor.Location = New System.Drawing.Point(50, 193)
        Me.LabelColor.Name = "LabelColor"
        Me.LabelColor.Size = New System.Drawing.Size(86, 17)
        Me.LabelColor.TabIndex = 20
        Me.LabelColor.Text = "&Color"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupFormatting, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupStatistics, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(417, 453)
        Me.TableLayoutPanel1.TabIndex = 35
        '
        'PalGroupFormatting
        '
        Me.PalGroupFormatting.AutoSize = True
        Me.PalGroupFormatting.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupFormatting.Controls.Add(Me.TableLayoutPanel3)
        Me.PalGroupFormatting.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions1, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
        Me.PalGroupFormatting.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFormatting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupFormatting.Location = New System.Drawing.Point(0, 125)
        Me.PalGroupFormatting.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupFormatting.Name = "PalGroupFormatting"
        Me.PalGroupFormatting.Size = New System.Drawing.Size(417, 328)
        Me.PalGroupFormatting.TabIndex = 30
        Me.PalGroupFormatting.Text = "Formatting"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.PalGroupOuterBandFormat, 0, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.PalGroupInnerBandFormat, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.PalGroupCenterLineFormat, 0, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(2, 26)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 5
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(413, 300)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'PalGroupOuterBandFormat
        '
        Me.PalGroupOuterBandFormat.AutoSize = True
        Me.PalGroupOuterBandFormat.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupOuterBandFormat.Controls.Add(Me.TableLayoutPanel6)
        Me.PalGroupOuterBandFormat.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupOuterBandFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupOuterBandFormat.GroupStyle = DevExpress.Utils.GroupStyle.Light
        Me.PalGroupOuterBandFormat.Location = New System.Drawing.Point(3, 203)
        Me.PalGroupOuterBandFormat.Name = "PalGroupOuterBandFormat"
        Me.PalGroupOuterBandFormat.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupOuterBandFormat.Size = New System.Drawing.Size(408, 94)
        Me.PalGroupOuterBandFormat.TabIndex = 2
        Me.PalGroupOuterBandFormat.Text = "Outer Band"
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.AutoSize = True
        Me.TableLayoutPanel6.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel6.ColumnCount = 2
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.LabelOuterBandStyle, 0, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.LabelOuterBandColor, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.ColorComboOuterBand, 1, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.FillStyleComboOuterBand, 1, 1)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 2
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(390, 62)
        Me.TableLayoutPanel6.TabIndex = 1
        '
        'LabelOuterBandStyle
        '
        Me.LabelOuterBandStyle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelOuterBandStyle.Location = New System.Drawing.Point(3, 32)
        Me.LabelOuterBandStyle.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelOuterBandStyle.Name = "LabelOuterBandStyle"
        Me.LabelOuterBandStyle.Size = New System.Drawing.Size(46, 13)
        Me.LabelOuterBandStyle.TabIndex = 18
        Me.LabelOuterBandStyle.Text = "&Line Style"
        '
        'LabelOuterBandColor
        '
        Me.LabelOuterBandColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelOuterBandColor.Location = New System.Drawing.Point(3, 6)
        Me.LabelOuterBandColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelOuterBandColor.Name = "LabelOuterBandColor"
        Me.LabelOuterBandColor.Size = New System.Drawing.Size(25, 13)
        Me.LabelOuterBandColor.TabIndex = 0
        Me.LabelOuterBandColor.Text = "&Color"
        '
        'ColorComboOuterBand
        '
        Me.ColorComboOuterBand.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorComboOuterBand.EditValue = System.Drawing.Color.Empty
        Me.ColorComboOuterBand.Location = New System.Drawing.Point(198, 3)
        Me.ColorComboOuterBand.Name = "ColorComboOuterBand"
        Me.ColorComboOuterBand.DefaultColor = System.Drawing.Color.Black
        Me.ColorComboOuterBand.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColorComboOuterBand.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColorComboOuterBand.Properties.ColorDialogOptions.AllowTransparency = False
        Me.ColorComboOuterBand.Properties.ShowSystemColors = False
        Me.ColorComboOuterBand.Properties.ShowWebColors = False
        Me.ColorComboOuterBand.SemitransparentDisplay = False
        Me.ColorComboOuterBand.Size = New System.Drawing.Size(189, 20)
        Me.ColorComboOuterBand.TabIndex = 24
        '
        'FillStyleComboOuterBand
        '
        Me.FillStyleComboOuterBand.BackgroundColor = System.Drawing.Color.Snow
        Me.FillStyleComboOuterBand.CurveColor = System.Drawing.Color.Blue
        Me.FillStyleComboOuterBand.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FillStyleComboOuterBand.FadeColor = System.Drawing.Color.Black
        Me.FillStyleComboOuterBand.Location = New System.Drawing.Point(198, 29)
        Me.FillStyleComboOuterBand.Name = "FillStyleComboOuterBand"
        Me.FillStyleComboOuterBand.Properties.AutoComplete = False
        Me.FillStyleComboOuterBand.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FillStyleComboOuterBand.Size = New System.Drawing.Size(189, 20)
        Me.FillStyleComboOuterBand.TabIndex = 25
        '
        'PalGroupInnerBandFormat
        '
        Me.PalGroupInnerBandFormat.AutoSize = True
        Me.PalGroupInnerBandFormat.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupInnerBandFormat.Controls.Add(Me.TableLayoutPanel5)
        Me.PalGroupInnerBandFormat.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupInnerBandFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupInnerBandFormat.GroupStyle = DevExpress.Utils.GroupStyle.Light
        Me.PalGroupInnerBandFormat.Location = New System.Drawing.Point(3, 103)
        Me.PalGroupInnerBandFormat.Name = "PalGroupInnerBandFormat"
        Me.PalGroupInnerBandFormat.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupInnerBandFormat.Size = New System.Drawing.Size(408, 84)
        Me.PalGroupInnerBandFormat.TabIndex = 1
        Me.PalGroupInnerBandFormat.Text = "Inner Band"
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.AutoSize = True
        Me.TableLayoutPanel5.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel5.ColumnCount = 2
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.LabelInnerBandStyle, 0, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.LabelInnerBandColor, 0, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.ColorComboInnerBand, 1, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.FillStyleComboInnerBand, 1, 1)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 2
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(390, 52)
        Me.TableLayoutPanel5.TabIndex = 1
        '
        'LabelInnerBandStyle
        '
        Me.LabelInnerBandStyle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelInnerBandStyle.Location = New System.Drawing.Point(3, 32)
        Me.LabelInnerBandStyle.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelInnerBandStyle.Name = "LabelInnerBandStyle"
        Me.LabelInnerBandStyle.Size = New System.Drawing.Size(39, 13)
        Me.LabelInnerBandStyle.TabIndex = 18
        Me.LabelInnerBandStyle.Text = "&Fill Style"
        '
        'LabelInnerBandColor
        '
        Me.LabelInnerBandColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelInnerBandColor.Location = New System.Drawing.Point(3, 6)
        Me.LabelInnerBandColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelInnerBandColor.Name = "LabelInnerBandColor"
        Me.LabelInnerBandColor.Size = New System.Drawing.Size(25, 13)
        Me.LabelInnerBandColor.TabIndex = 0
        Me.LabelInnerBandColor.Text = "&Color"
        '
        'ColorComboInnerBand
        '
        Me.ColorComboInnerBand.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorComboInnerBand.EditValue = System.Drawing.Color.Empty
        Me.ColorComboInnerBand.Location = New System.Drawing.Point(198, 3)
        Me.ColorComboInnerBand.Name = "ColorComboInnerBand"
        Me.ColorComboInnerBand.DefaultColor = System.Drawing.Color.Black
        Me.ColorComboInnerBand.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColorComboInnerBand.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColorComboInnerBand.Properties.ColorDialogOptions.AllowTransparency = False
        Me.ColorComboInnerBand.Properties.ShowSystemColors = False
        Me.ColorComboInnerBand.Properties.ShowWebColors = False
        Me.ColorComboInnerBand.SemitransparentDisplay = False
        Me.ColorComboInnerBand.Size = New System.Drawing.Size(189, 20)
        Me.ColorComboInnerBand.TabIndex = 24
        '
        'FillStyleComboInnerBand
        '
        Me.FillStyleComboInnerBand.BackgroundColor = System.Drawing.Color.Snow
        Me.FillStyleComboInnerBand.CurveColor = System.Drawing.Color.Blue
        Me.FillStyleComboInnerBand.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FillStyleComboInnerBand.FadeColor = System.Drawing.Color.Black
        Me.FillStyleComboInnerBand.Location = New System.Drawing.Point(198, 29)
        Me.FillStyleComboInnerBand.Name = "FillStyleComboInnerBand"
        Me.FillStyleComboInnerBand.Properties.AutoComplete = False
        Me.FillStyleComboInnerBand.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FillStyleComboInnerBand.Size = New System.Drawing.Size(189, 20)
        Me.FillStyleComboInnerBand.TabIndex = 25
        '
        'PalGroupCenterLineFormat
        '
        Me.PalGroupCenterLineFormat.AutoSize = True
        Me.PalGroupCenterLineFormat.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupCenterLineFormat.Controls.Add(Me.TableLayoutPanel4)
        Me.PalGroupCenterLineFormat.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupCenterLineFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupCenterLineFormat.GroupStyle = DevExpress.Utils.GroupStyle.Light
        Me.PalGroupCenterLineFormat.Location = New System.Drawing.Point(3, 3)
        Me.PalGroupCenterLineFormat.Name = "PalGroupCenterLineFormat"
        Me.PalGroupCenterLineFormat.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupCenterLineFormat.Size = New System.Drawing.Size(408, 84)
        Me.PalGroupCenterLineFormat.TabIndex = 0
        Me.PalGroupCenterLineFormat.Text = "Center Line"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.AutoSize = True
        Me.TableLayoutPanel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.LabelCenterlineStyle, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.LabelCenterlineColor, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.ColorComboCenterline, 1, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.LineStyleComboCenterline, 1, 1)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 2
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(390, 52)
        Me.TableLayoutPanel4.TabIndex = 1
        '
        'LabelCenterlineStyle
        '
        Me.LabelCenterlineStyle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelCenterlineStyle.Location = New System.Drawing.Point(3, 32)
        Me.LabelCenterlineStyle.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelCenterlineStyle.Name = "LabelCenterlineStyle"
        Me.LabelCenterlineStyle.Size = New System.Drawing.Size(46, 13)
        Me.LabelCenterlineStyle.TabIndex = 18
        Me.LabelCenterlineStyle.Text = "&Line Style"
        '
        'LabelCenterlineColor
        '
        Me.LabelCenterlineColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelCenterlineColor.Location = New System.Drawing.Point(3, 6)
        Me.LabelCenterlineColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelCenterlineColor.Name = "LabelCenterlineColor"
        Me.LabelCenterlineColor.Size = New System.Drawing.Size(25, 13)
        Me.LabelCenterlineColor.TabIndex = 0
        Me.LabelCenterlineColor.Text = "&Color"
        '
        'ColorComboCenterline
        '
        Me.ColorComboCenterline.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorComboCenterline.EditValue = System.Drawing.Color.Empty
        Me.ColorComboCenterline.Location = New System.Drawing.Point(198, 3)
        Me.ColorComboCenterline.Name = "ColorComboCenterline"
        Me.ColorComboCenterline.DefaultColor = System.Drawing.Color.Black
        Me.ColorComboCenterline.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColorComboCenterline.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColorComboCenterline.Properties.ColorDialogOptions.AllowTransparency = False
        Me.ColorComboCenterline.Properties.ShowSystemColors = False
        Me.ColorComboCenterline.Properties.ShowWebColors = False
        Me.ColorComboCenterline.SemitransparentDisplay = False
        Me.ColorComboCenterline.Size = New System.Drawing.Size(189, 20)
        Me.ColorComboCenterline.TabIndex = 24
        '
        'LineStyleComboCenterline
        '
        Me.LineStyleComboCenterline.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LineStyleComboCenterline.Location = New System.Drawing.Point(198, 29)
        Me.LineStyleComboCenterline.Name = "LineStyleComboCenterline"
        Me.LineStyleComboCenterline.Properties.AutoComplete = False
        Me.LineStyleComboCenterline.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.LineStyleComboCenterline.Size = New System.Drawing.Size(189, 20)
        Me.LineStyleComboCenterline.TabIndex = 25
        '
        'PalGroupStatistics
        '
        Me.PalGroupStatistics.AutoSize = True
        Me.PalGroupStatistics.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupStatistics.Controls.Add(Me.TableLayoutPanel2)
        Me.PalGroupStatistics.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupStatistics.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupStatistics.Location = New System.Drawing.Point(0, 5)
        Me.PalGroupStatistics.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupStatistics.Name = "PalGroupStatistics"
        Me.PalGroupStatistics.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupStatistics.Size = New System.Drawing.Size(417, 110)
        Me.PalGroupStatistics.TabIndex = 29
        Me.PalGroupStatistics.Text = "Statistics"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.ComboCenterLineStatistic, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.ComboInnerBandRange, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.ComboOuterBandRange, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelCenterlineStatistic, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelInnerBandRange, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelOuterBandRange, 0, 2)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(399, 78)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'ComboCenterLineStatistic
        '
        Me.ComboCenterLineStatistic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboCenterLineStatistic.Location = New System.Drawing.Point(202, 3)
        Me.ComboCenterLineStatistic.Name = "ComboCenterLineStatistic"
        Me.ComboCenterLineStatistic.Properties.AutoComplete = False
        Me.ComboCenterLineStatistic.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboCenterLineStatistic.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ComboCenterLineStatistic.Size = New System.Drawing.Size(194, 20)
        Me.ComboCenterLineStatistic.TabIndex = 17
        '
        'ComboInnerBandRange
        '
        Me.ComboInnerBandRange.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboInnerBandRange.Location = New System.Drawing.Point(202, 29)
        Me.ComboInnerBandRange.Name = "ComboInnerBandRange"
        Me.ComboInnerBandRange.Properties.AutoComplete = False
        Me.ComboInnerBandRange.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboInnerBandRange.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ComboInnerBandRange.Size = New System.Drawing.Size(194, 20)
        Me.ComboInnerBandRange.TabIndex = 18
        '
        'ComboOuterBandRange
        '
        Me.ComboOuterBandRange.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboOuterBandRange.Location = New System.Drawing.Point(202, 55)
        Me.ComboOuterBandRange.Name = "ComboOuterBandRange"
        Me.ComboOuterBandRange.Properties.AutoComplete = False
        Me.ComboOuterBandRange.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboOuterBandRange.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ComboOuterBandRange.Size = New System.Drawing.Size(194, 20)
        Me.ComboOuterBandRange.TabIndex = 19
        '
        'LabelCenterlineStatistic
        '
        Me.LabelCenterlineStatistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelCenterlineStatistic.Location = New System.Drawing.Point(3, 6)
        Me.LabelCenterlineStatistic.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelCenterlineStatistic.Name = "LabelCenterlineStatistic"
        Me.LabelCenterlineStatistic.Size = New System.Drawing.Size(55, 13)
        Me.LabelCenterlineStatistic.TabIndex = 20
        Me.LabelCenterlineStatistic.Text = "&Center Line"
        '
        'LabelInnerBandRange
        '
        Me.LabelInnerBandRange.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelInnerBandRange.Location = New System.Drawing.Point(3, 32)
        Me.LabelInnerBandRange.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelInnerBandRange.Name = "LabelInnerBandRange"
        Me.LabelInnerBandRange.Size = New System.Drawing.Size(53, 13)
        Me.LabelInnerBandRange.TabIndex = 21
        Me.LabelInnerBandRange.Text = "&Inner Band"
        '
        'LabelOuterBandRange
        '
        Me.LabelOuterBandRange.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelOuterBandRange.Location = New System.Drawing.Point(3, 58)
        Me.LabelOuterBandRange.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelOuterBandRange.Name = "LabelOuterBandRange"
        Me.LabelOuterBandRange.Size = New System.Drawing.Size(55, 13)
        Me.LabelOuterBandRange.TabIndex = 22
        Me.LabelOuterBandRange.Text = "O&uter Band"
        '
        'SummaryTrendOptionsControl
        '
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.DividerConfidenceEllipses)
        Me.Name = "SummaryTrendOptionsControl"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupFormatting.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.PalGroupOuterBandFormat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupOuterBandFormat.ResumeLayout(False)
        Me.PalGroupOuterBandFormat.PerformLayout()
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        CType(Me.ColorComboOuterBand.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FillStyleComboOuterBand.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupInnerBandFormat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupInnerBandFormat.ResumeLayout(False)
        Me.PalGroupInnerBandFormat.PerformLayout()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        CType(Me.ColorComboInnerBand.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FillStyleComboInnerBand.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupCenterLineFormat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupCenterLineFormat.ResumeLayout(False)
        Me.PalGroupCenterLineFormat.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        CType(Me.ColorComboCenterline.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineStyleComboCenterline.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupStatistics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupStatistics.ResumeLayout(False)
        Me.PalGroupStatistics.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.ComboCenterLineStatistic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboInnerBandRange.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboOuterBandRange.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DividerConfidenceEllipses As GroupBox
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents PalGroupFormatting As CoreUI.PalGroupControl
    Friend WithEvents PalGroupStatistics As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents ComboCenterLineStatistic As CoreUI.PalComboEdit
    Friend WithEvents ComboInnerBandRange As CoreUI.PalComboEdit
    Friend WithEvents ComboOuterBandRange As CoreUI.PalComboEdit
    Friend WithEvents LabelCenterlineStatistic As CoreUI.PalTLPLabel
    Friend WithEvents LabelInnerBandRange As CoreUI.PalTLPLabel
    Friend WithEvents LabelOuterBandRange As CoreUI.PalTLPLabel
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel4 As TableLayoutPanel
    Friend WithEvents LabelCenterlineStyle As CoreUI.PalTLPLabel
    Friend WithEvents LabelCenterlineColor As CoreUI.PalTLPLabel
    Friend WithEvents ColorComboCenterline As CoreUI.PalColorPicker
    Friend WithEvents LineStyleComboCenterline As LineStyleCombo
    Friend WithEvents PalGroupOuterBandFormat As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel6 As TableLayoutPanel
    Friend WithEvents LabelOuterBandStyle As CoreUI.PalTLPLabel
    Friend WithEvents LabelOuterBandColor As CoreUI.PalTLPLabel
    Friend WithEvents ColorComboOuterBand As CoreUI.PalColorPicker
    Friend WithEvents PalGroupInnerBandFormat As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel5 As TableLayoutPanel
    Friend WithEvents LabelInnerBandStyle As CoreUI.PalTLPLabel
    Friend WithEvents LabelInnerBandColor As CoreUI.PalTLPLabel
    Friend WithEvents ColorComboInnerBand As CoreUI.PalColorPicker
    Friend WithEvents FillStyleComboInnerBand As FillStyleCombo
    Friend WithEvents FillStyleComboOuterBand As FillStyleCombo
    Friend WithEvents PalGroupCenterLineFormat As CoreUI.PalGroupControl
    Friend WithEvents LabelColor As Label
End Class
End Namespace
