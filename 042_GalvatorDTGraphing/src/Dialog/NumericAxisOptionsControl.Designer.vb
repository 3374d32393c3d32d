Namespace Dialog
Partial Class NumericAxisOptionsControl
	Inherits Galvator.DT.Graphing.Dialog.OptionsControl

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
		Dim ButtonImageOptions1 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
		Dim ButtonImageOptions2 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
		Dim ButtonImageOptions3 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
		Dim ButtonImageOptions4 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
		Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
		Me.PalGroupScaling = New Galvator.DT.CoreUI.PalGroupControl()
		Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
		Me.LabelScaleFactor = New Galvator.DT.CoreUI.PalTLPLabel()
		Me.LabelNumTicks = New Galvator.DT.CoreUI.PalTLPLabel()
		Me.LabelMaximum = New Galvator.DT.CoreUI.PalTLPLabel()
		Me.TextBoxMaximum = New Galvator.DT.CoreUI.PalTextEdit()
		Me.LabelMinimum = New Galvator.DT.CoreUI.PalTLPLabel()
		Me.TextBoxMinimum = New Galvator.DT.CoreUI.PalTextEdit()
		Me.AutoComboNumTicks = New AutoCombo()
		Me.ComboBoxScaleFactor = New Galvator.DT.CoreUI.PalEnumCombo()
		Me.PalGroupFormatting = New Galvator.DT.CoreUI.PalGroupControl()
		Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
		Me.LabelTickLabelOrientation = New Galvator.DT.CoreUI.PalTLPLabel()
		Me.LabelScaleFactorFont = New Galvator.DT.CoreUI.PalTLPLabel()
		Me.LabelTitleFont = New Galvator.DT.CoreUI.PalTLPLabel()
		Me.FontSelectorScaleFactor = New FontSelector()
		Me.FontSelectorTitle = New FontSelector()
		Me.FontSelectorTickLabel = New FontSelector()
		Me.LabelTickLabelFont = New Galvator.DT.CoreUI.PalTLPLabel()
		Me.LabelAxisColor = New Galvator.DT.CoreUI.PalTLPLabel()
		Me.ComboTickLabelOrientation = New Galvator.DT.CoreUI.PalEnumCombo()
		Me.ColorComboAxisColor = New Galvator.DT.CoreUI.PalColorPicker()
		Me.PalGroupDisplay = New Galvator.DT.CoreUI.PalGroupControl()
		Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
		Me.CheckBoxDisplayTitle = New Galvator.DT.CoreUI.PalTLPCheckEdit()
		Me.CheckBoxDisplayTickLabels = New Galvator.DT.CoreUI.PalTLPCheckEdit()
		Me.CheckBoxDisplayScaleFactor = New Galvator.DT.CoreUI.PalTLPCheckEdit()
		Me.CheckBoxDisplayGridLines = New Galvator.DT.CoreUI.PalTLPCheckEdit()
		Me.CheckBoxDisplayAxis = New Galvator.DT.CoreUI.PalTLPCheckEdit()
		Me.AutoComboTitle = New AutoCombo()
		Me.TableLayoutPanel1.SuspendLayout()
		CType(Me.PalGroupScaling, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.PalGroupScaling.SuspendLayout()
		Me.TableLayoutPanel4.SuspendLayout()
		CType(Me.TextBoxMaximum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBoxMinimum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.AutoComboNumTicks.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ComboBoxScaleFactor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.PalGroupFormatting.SuspendLayout()
		Me.TableLayoutPanel3.SuspendLayout()
		CType(Me.FontSelectorScaleFactor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.FontSelectorTitle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.FontSelectorTickLabel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ComboTickLabelOrientation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ColorComboAxisColor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PalGroupDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.PalGroupDisplay.SuspendLayout()
		Me.TableLayoutPanel2.SuspendLayout()
		CType(Me.CheckBoxDisplayTitle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.CheckBoxDisplayTickLabels.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.CheckBoxDisplayScaleFactor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.CheckBoxDisplayGridLines.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.CheckBoxDisplayAxis.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.AutoComboTitle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'TableLayoutPanel1
		'
		Me.TableLayoutPanel1.AutoSize = True
		Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.TableLayoutPanel1.ColumnCount = 1
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.TableLayoutPanel1.Controls.Add(Me.PalGroupScaling, 0, 3)
		Me.TableLayoutPanel1.Controls.Add(Me.PalGroupFormatting, 0, 5)
		Me.TableLayoutPanel1.Controls.Add(Me.PalGroupDisplay, 0, 1)
		Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 5)
		Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
		Me.TableLayoutPanel1.RowCount = 7
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel1.Size = New System.Drawing.Size(417, 453)
		Me.TableLayoutPanel1.TabIndex = 33
		'
		'PalGroupScaling
		'
		Me.PalGroupScaling.AutoSize = True
		Me.PalGroupScaling.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.PalGroupScaling.Controls.Add(Me.TableLayoutPanel4)
		Me.PalGroupScaling.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Log", True, ButtonImageOptions1, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1), New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("", True, ButtonImageOptions2, DevExpress.XtraBars.Docking2010.ButtonStyle.PushButton, "", -1, False, Nothing, True, False, True, Nothing, -1), New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions3, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
		Me.PalGroupScaling.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
		Me.PalGroupScaling.Dock = System.Windows.Forms.DockStyle.Fill
		Me.PalGroupScaling.Location = New System.Drawing.Point(0, 131)
		Me.PalGroupScaling.Margin = New System.Windows.Forms.Padding(0)
		Me.PalGroupScaling.Name = "PalGroupScaling"
		Me.PalGroupScaling.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
		Me.PalGroupScaling.Size = New System.Drawing.Size(417, 139)
		Me.PalGroupScaling.TabIndex = 31
		Me.PalGroupScaling.Text = "Scaling"
		'
		'TableLayoutPanel4
		'
		Me.TableLayoutPanel4.AutoSize = True
		Me.TableLayoutPanel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.TableLayoutPanel4.ColumnCount = 2
		Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel4.Controls.Add(Me.LabelScaleFactor, 0, 3)
		Me.TableLayoutPanel4.Controls.Add(Me.LabelNumTicks, 0, 2)
		Me.TableLayoutPanel4.Controls.Add(Me.LabelMaximum, 0, 1)
		Me.TableLayoutPanel4.Controls.Add(Me.TextBoxMaximum, 1, 1)
		Me.TableLayoutPanel4.Controls.Add(Me.LabelMinimum, 0, 0)
		Me.TableLayoutPanel4.Controls.Add(Me.TextBoxMinimum, 1, 0)
		Me.TableLayoutPanel4.Controls.Add(Me.AutoComboNumTicks, 1, 2)
		Me.TableLayoutPanel4.Controls.Add(Me.ComboBoxScaleFactor, 1, 3)
		Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel4.Location = New System.Drawing.Point(9, 31)
		Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
		Me.TableLayoutPanel4.RowCount = 4
		Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel4.Size = New System.Drawing.Size(399, 104)
		Me.TableLayoutPanel4.TabIndex = 0
		'
		'LabelScaleFactor
		'
		Me.LabelScaleFactor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
		Me.LabelScaleFactor.Location = New System.Drawing.Point(3, 84)
		Me.LabelScaleFactor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
		Me.LabelScaleFactor.Name = "LabelScaleFactor"
		Me.LabelScaleFactor.Size = New System.Drawing.Size(59, 13)
		Me.LabelScaleFactor.TabIndex = 21
		Me.LabelScaleFactor.Text = "Scale &Factor"
		'
		'LabelNumTicks
		'
		Me.LabelNumTicks.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
		Me.LabelNumTicks.Location = New System.Drawing.Point(3, 58)
		Me.LabelNumTicks.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
		Me.LabelNumTicks.Name = "LabelNumTicks"
		Me.LabelNumTicks.Size = New System.Drawing.Size(76, 13)
		Me.LabelNumTicks.TabIndex = 20
		Me.LabelNumTicks.Text = "&Number of Ticks"
		'
		'LabelMaximum
		'
		Me.LabelMaximum.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
		Me.LabelMaximum.Location = New System.Drawing.Point(3, 32)
		Me.LabelMaximum.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
		Me.LabelMaximum.Name = "LabelMaximum"
		Me.LabelMaximum.Size = New System.Drawing.Size(44, 13)
		Me.LabelMaximum.TabIndex = 19
		Me.LabelMaximum.Text = "Ma&ximum"
		'
		'TextBoxMaximum
		'
		Me.TextBoxMaximum.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TextBoxMaximum.Location = New System.Drawing.Point(202, 29)
		Me.TextBoxMaximum.Name = "TextBoxMaximum"
		Me.TextBoxMaximum.Size = New System.Drawing.Size(194, 20)
		Me.TextBoxMaximum.TabIndex = 2
		'
		'LabelMinimum
		'
		Me.LabelMinimum.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
		Me.LabelMinimum.Location = New System.Drawing.Point(3, 6)
		Me.LabelMinimum.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
		Me.LabelMinimum.Name = "LabelMinimum"
		Me.LabelMinimum.Size = New System.Drawing.Size(40, 13)
		Me.LabelMinimum.TabIndex = 0
		Me.LabelMinimum.Text = "&Minimum"
		'
		'TextBoxMinimum
		'
		Me.TextBoxMinimum.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TextBoxMinimum.EditValue = ""
		Me.TextBoxMinimum.Location = New System.Drawing.Point(202, 3)
		Me.TextBoxMinimum.Name = "TextBoxMinimum"
		Me.TextBoxMinimum.Size = New System.Drawing.Size(194, 20)
		Me.TextBoxMinimum.TabIndex = 1
		'
		'AutoComboNumTicks
		'
		Me.AutoComboNumTicks.Dock = System.Windows.Forms.DockStyle.Fill
		Me.AutoComboNumTicks.Location = New System.Drawing.Point(202, 55)
		Me.AutoComboNumTicks.Name = "AutoComboNumTicks"
		Me.AutoComboNumTicks.Properties.AutoComplete = False
		Me.AutoComboNumTicks.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
		Me.AutoComboNumTicks.Size = New System.Drawing.Size(194, 20)
		Me.AutoComboNumTicks.TabIndex = 17
		'
		'ComboBoxScaleFactor
		'
		Me.ComboBoxScaleFactor.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ComboBoxScaleFactor.Location = New System.Drawing.Point(202, 81)
		Me.ComboBoxScaleFactor.Name = "ComboBoxScaleFactor"
		Me.ComboBoxScaleFactor.Properties.AutoComplete = False
		Me.ComboBoxScaleFactor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
		Me.ComboBoxScaleFactor.SelectedEnum = Integer.MinValue
		Me.ComboBoxScaleFactor.Size = New System.Drawing.Size(194, 20)
		Me.ComboBoxScaleFactor.TabIndex = 18
		'
		'PalGroupFormatting
		'
		Me.PalGroupFormatting.AutoSize = True
		Me.PalGroupFormatting.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.PalGroupFormatting.Controls.Add(Me.TableLayoutPanel3)
		Me.PalGroupFormatting.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions4, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
		Me.PalGroupFormatting.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
		Me.PalGroupFormatting.Dock = System.Windows.Forms.DockStyle.Fill
		Me.PalGroupFormatting.Location = New System.Drawing.Point(0, 280)
		Me.PalGroupFormatting.Margin = New System.Windows.Forms.Padding(0)
		Me.PalGroupFormatting.Name = "PalGroupFormatting"
		Me.PalGroupFormatting.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
		Me.PalGroupFormatting.Size = New System.Drawing.Size(417, 165)
		Me.PalGroupFormatting.TabIndex = 30
		Me.PalGroupFormatting.Text = "Formatting"
		'
		'TableLayoutPanel3
		'
		Me.TableLayoutPanel3.AutoSize = True
		Me.TableLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.TableLayoutPanel3.ColumnCount = 2
		Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel3.Controls.Add(Me.LabelTickLabelOrientation, 0, 4)
		Me.TableLayoutPanel3.Controls.Add(Me.LabelScaleFactorFont, 0, 3)
		Me.TableLayoutPanel3.Controls.Add(Me.LabelTitleFont, 0, 2)
		Me.TableLayoutPanel3.Controls.Add(Me.FontSelectorScaleFactor, 1, 3)
		Me.TableLayoutPanel3.Controls.Add(Me.FontSelectorTitle, 1, 2)
		Me.TableLayoutPanel3.Controls.Add(Me.FontSelectorTickLabel, 1, 1)
		Me.TableLayoutPanel3.Controls.Add(Me.LabelTickLabelFont, 0, 1)
		Me.TableLayoutPanel3.Controls.Add(Me.LabelAxisColor, 0, 0)
		Me.TableLayoutPanel3.Controls.Add(Me.ComboTickLabelOrientation, 1, 4)
		Me.TableLayoutPanel3.Controls.Add(Me.ColorComboAxisColor, 1, 0)
		Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 31)
		Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
		Me.TableLayoutPanel3.RowCount = 5
		Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel3.Size = New System.Drawing.Size(399, 130)
		Me.TableLayoutPanel3.TabIndex = 0
		'
		'LabelTickLabelOrientation
		'
		Me.LabelTickLabelOrientation.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
		Me.LabelTickLabelOrientation.Location = New System.Drawing.Point(3, 110)
		Me.LabelTickLabelOrientation.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
		Me.LabelTickLabelOrientation.Name = "LabelTickLabelOrientation"
		Me.LabelTickLabelOrientation.Size = New System.Drawing.Size(103, 13)
		Me.LabelTickLabelOrientation.TabIndex = 27
		Me.LabelTickLabelOrientation.Text = "Tick La&bel Orientation"
		'
		'LabelScaleFactorFont
		'
		Me.LabelScaleFactorFont.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
		Me.LabelScaleFactorFont.Location = New System.Drawing.Point(3, 84)
		Me.LabelScaleFactorFont.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
		Me.LabelScaleFactorFont.Name = "LabelScaleFactorFont"
		Me.LabelScaleFactorFont.Size = New System.Drawing.Size(84, 13)
		Me.LabelScaleFactorFont.TabIndex = 26
		Me.LabelScaleFactorFont.Text = "Scale Facto&r Font"
		'
		'LabelTitleFont
		'
		Me.LabelTitleFont.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
		Me.LabelTitleFont.Location = New System.Drawing.Point(3, 58)
		Me.LabelTitleFont.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
		Me.LabelTitleFont.Name = "LabelTitleFont"
		Me.LabelTitleFont.Size = New System.Drawing.Size(45, 13)
		Me.LabelTitleFont.TabIndex = 25
		Me.LabelTitleFont.Text = "T&itle Font"
		'
		'FontSelectorScaleFactor
		'
		Me.FontSelectorScaleFactor.Dock = System.Windows.Forms.DockStyle.Fill
		Me.FontSelectorScaleFactor.EditValue = ""
		Me.FontSelectorScaleFactor.Location = New System.Drawing.Point(202, 81)
		Me.FontSelectorScaleFactor.Name = "FontSelectorScaleFactor"
		Me.FontSelectorScaleFactor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
		Me.FontSelectorScaleFactor.Size = New System.Drawing.Size(194, 20)
		Me.FontSelectorScaleFactor.TabIndex = 22
		'
		'FontSelectorTitle
		'
		Me.FontSelectorTitle.Dock = System.Windows.Forms.DockStyle.Fill
		Me.FontSelectorTitle.EditValue = ""
		Me.FontSelectorTitle.Location = New System.Drawing.Point(202, 55)
		Me.FontSelectorTitle.Name = "FontSelectorTitle"
		Me.FontSelectorTitle.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
		Me.FontSelectorTitle.Size = New System.Drawing.Size(194, 20)
		Me.FontSelectorTitle.TabIndex = 21
		'
		'FontSelectorTickLabel
		'
		Me.FontSelectorTickLabel.Dock = System.Windows.Forms.DockStyle.Fill
		Me.FontSelectorTickLabel.EditValue = ""
		Me.FontSelectorTickLabel.Location = New System.Drawing.Point(202, 29)
		Me.FontSelectorTickLabel.Name = "FontSelectorTickLabel"
		Me.FontSelectorTickLabel.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
		Me.FontSelectorTickLabel.Size = New System.Drawing.Size(194, 20)
		Me.FontSelectorTickLabel.TabIndex = 20
		'
		'LabelTickLabelFont
		'
		Me.LabelTickLabelFont.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
		Me.LabelTickLabelFont.Location = New System.Drawing.Point(3, 32)
		Me.LabelTickLabelFont.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
		Me.LabelTickLabelFont.Name = "LabelTickLabelFont"
		Me.LabelTickLabelFont.Size = New System.Drawing.Size(71, 13)
		Me.LabelTickLabelFont.TabIndex = 18
		Me.LabelTickLabelFont.Text = "Tick &Label Font"
		'
		'LabelAxisColor
		'
		Me.LabelAxisColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
		Me.LabelAxisColor.Location = New System.Drawing.Point(3, 6)
		Me.LabelAxisColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
		Me.LabelAxisColor.Name = "LabelAxisColor"
		Me.LabelAxisColor.Size = New System.Drawing.Size(25, 13)
		Me.LabelAxisColor.TabIndex = 0
		Me.LabelAxisColor.Text = "&Color"
		'
		'ComboTickLabelOrientation
		'
		Me.ComboTickLabelOrientation.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ComboTickLabelOrientation.Location = New System.Drawing.Point(202, 107)
		Me.ComboTickLabelOrientation.Name = "ComboTickLabelOrientation"
		Me.ComboTickLabelOrientation.Properties.AutoComplete = False
		Me.ComboTickLabelOrientation.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
		Me.ComboTickLabelOrientation.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
		Me.ComboTickLabelOrientation.SelectedEnum = Integer.MinValue
		Me.ComboTickLabelOrientation.Size = New System.Drawing.Size(194, 20)
		Me.ComboTickLabelOrientation.TabIndex = 23
		'
		'ColorComboAxisColor
		'
		Me.ColorComboAxisColor.DefaultColor = System.Drawing.Color.Black
		Me.ColorComboAxisColor.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ColorComboAxisColor.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.ColorComboAxisColor.Location = New System.Drawing.Point(202, 3)
		Me.ColorComboAxisColor.Name = "ColorComboAxisColor"
		Me.ColorComboAxisColor.Properties.AutomaticColor = System.Drawing.Color.Black
		Me.ColorComboAxisColor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
		Me.ColorComboAxisColor.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
		Me.ColorComboAxisColor.Properties.ColorDialogOptions.AllowTransparency = False
		Me.ColorComboAxisColor.Properties.ShowSystemColors = False
		Me.ColorComboAxisColor.Properties.ShowWebColors = False
		Me.ColorComboAxisColor.SemitransparentDisplay = False
		Me.ColorComboAxisColor.Size = New System.Drawing.Size(194, 20)
		Me.ColorComboAxisColor.TabIndex = 24
		'
		'PalGroupDisplay
		'
		Me.PalGroupDisplay.AutoSize = True
		Me.PalGroupDisplay.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.PalGroupDisplay.Controls.Add(Me.TableLayoutPanel2)
		Me.PalGroupDisplay.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
		Me.PalGroupDisplay.Dock = System.Windows.Forms.DockStyle.Fill
		Me.PalGroupDisplay.Location = New System.Drawing.Point(0, 5)
		Me.PalGroupDisplay.Margin = New System.Windows.Forms.Padding(0)
		Me.PalGroupDisplay.Name = "PalGroupDisplay"
		Me.PalGroupDisplay.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
		Me.PalGroupDisplay.Size = New System.Drawing.Size(417, 116)
		Me.PalGroupDisplay.TabIndex = 29
		Me.PalGroupDisplay.Text = "Display"
		'
		'TableLayoutPanel2
		'
		Me.TableLayoutPanel2.AutoSize = True
		Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.TableLayoutPanel2.ColumnCount = 2
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel2.Controls.Add(Me.CheckBoxDisplayTitle, 0, 2)
		Me.TableLayoutPanel2.Controls.Add(Me.CheckBoxDisplayTickLabels, 1, 1)
		Me.TableLayoutPanel2.Controls.Add(Me.CheckBoxDisplayScaleFactor, 0, 1)
		Me.TableLayoutPanel2.Controls.Add(Me.CheckBoxDisplayGridLines, 1, 0)
		Me.TableLayoutPanel2.Controls.Add(Me.CheckBoxDisplayAxis, 0, 0)
		Me.TableLayoutPanel2.Controls.Add(Me.AutoComboTitle, 1, 2)
		Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel2.Location = New System.Drawing.Point(9, 31)
		Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
		Me.TableLayoutPanel2.RowCount = 3
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel2.Size = New System.Drawing.Size(399, 81)
		Me.TableLayoutPanel2.TabIndex = 0
		'
		'CheckBoxDisplayTitle
		'
		Me.CheckBoxDisplayTitle.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CheckBoxDisplayTitle.Location = New System.Drawing.Point(2, 58)
		Me.CheckBoxDisplayTitle.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
		Me.CheckBoxDisplayTitle.Name = "CheckBoxDisplayTitle"
		Me.CheckBoxDisplayTitle.Properties.Caption = "&Title"
		Me.CheckBoxDisplayTitle.Size = New System.Drawing.Size(194, 20)
		Me.CheckBoxDisplayTitle.TabIndex = 16
		'
		'CheckBoxDisplayTickLabels
		'
		Me.CheckBoxDisplayTickLabels.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CheckBoxDisplayTickLabels.Location = New System.Drawing.Point(201, 31)
		Me.CheckBoxDisplayTickLabels.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
		Me.CheckBoxDisplayTickLabels.Name = "CheckBoxDisplayTickLabels"
		Me.CheckBoxDisplayTickLabels.Properties.Caption = "Tic&k Labels"
		Me.CheckBoxDisplayTickLabels.Size = New System.Drawing.Size(195, 20)
		Me.CheckBoxDisplayTickLabels.TabIndex = 15
		'
		'CheckBoxDisplayScaleFactor
		'
		Me.CheckBoxDisplayScaleFactor.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CheckBoxDisplayScaleFactor.Location = New System.Drawing.Point(2, 31)
		Me.CheckBoxDisplayScaleFactor.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
		Me.CheckBoxDisplayScaleFactor.Name = "CheckBoxDisplayScaleFactor"
		Me.CheckBoxDisplayScaleFactor.Properties.Caption = "&Scale Factor"
		Me.CheckBoxDisplayScaleFactor.Size = New System.Drawing.Size(194, 20)
		Me.CheckBoxDisplayScaleFactor.TabIndex = 14
		'
		'CheckBoxDisplayGridLines
		'
		Me.CheckBoxDisplayGridLines.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CheckBoxDisplayGridLines.Location = New System.Drawing.Point(201, 4)
		Me.CheckBoxDisplayGridLines.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
		Me.CheckBoxDisplayGridLines.Name = "CheckBoxDisplayGridLines"
		Me.CheckBoxDisplayGridLines.Properties.Caption = "&Grid Lines"
		Me.CheckBoxDisplayGridLines.Size = New System.Drawing.Size(195, 20)
		Me.CheckBoxDisplayGridLines.TabIndex = 13
		'
		'CheckBoxDisplayAxis
		'
		Me.CheckBoxDisplayAxis.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CheckBoxDisplayAxis.Location = New System.Drawing.Point(2, 4)
		Me.CheckBoxDisplayAxis.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
		Me.CheckBoxDisplayAxis.Name = "CheckBoxDisplayAxis"
		Me.CheckBoxDisplayAxis.Properties.Caption = "&Axis"
		Me.CheckBoxDisplayAxis.Size = New System.Drawing.Size(194, 20)
		Me.CheckBoxDisplayAxis.TabIndex = 11
		'
		'AutoComboTitle
		'
		Me.AutoComboTitle.Dock = System.Windows.Forms.DockStyle.Fill
		Me.AutoComboTitle.Location = New System.Drawing.Point(202, 57)
		Me.AutoComboTitle.Name = "AutoComboTitle"
		Me.AutoComboTitle.Properties.AutoComplete = False
		Me.AutoComboTitle.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
		Me.AutoComboTitle.Size = New System.Drawing.Size(194, 20)
		Me.AutoComboTitle.TabIndex = 17
		'
		'NumericAxisOptionsControl
		'
		Me.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Appearance.Options.UseFont = True
		Me.Controls.Add(Me.TableLayoutPanel1)
		Me.Name = "NumericAxisOptionsControl"
		Me.Padding = New System.Windows.Forms.Padding(5)
		Me.TableLayoutPanel1.ResumeLayout(False)
		Me.TableLayoutPanel1.PerformLayout()
		CType(Me.PalGroupScaling, System.ComponentModel.ISupportInitialize).EndInit()
		Me.PalGroupScaling.ResumeLayout(False)
		Me.PalGroupScaling.PerformLayout()
		Me.TableLayoutPanel4.ResumeLayout(False)
		Me.TableLayoutPanel4.PerformLayout()
		CType(Me.TextBoxMaximum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBoxMinimum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.AutoComboNumTicks.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ComboBoxScaleFactor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).EndInit()
		Me.PalGroupFormatting.ResumeLayout(False)
		Me.PalGroupFormatting.PerformLayout()
		Me.TableLayoutPanel3.ResumeLayout(False)
		Me.TableLayoutPanel3.PerformLayout()
		CType(Me.FontSelectorScaleFactor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.FontSelectorTitle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.FontSelectorTickLabel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ComboTickLabelOrientation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ColorComboAxisColor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PalGroupDisplay, System.ComponentModel.ISupportInitialize).EndInit()
		Me.PalGroupDisplay.ResumeLayout(False)
		Me.PalGroupDisplay.PerformLayout()
		Me.TableLayoutPanel2.ResumeLayout(False)
		CType(Me.CheckBoxDisplayTitle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.CheckBoxDisplayTickLabels.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.CheckBoxDisplayScaleFactor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.CheckBoxDisplayGridLines.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.CheckBoxDisplayAxis.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.AutoComboTitle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents AutoComboNumTicks As AutoCombo
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupScaling As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelMinimum As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalGroupFormatting As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelTickLabelFont As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents LabelAxisColor As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalGroupDisplay As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CheckBoxDisplayAxis As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents CheckBoxDisplayTitle As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents CheckBoxDisplayTickLabels As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents CheckBoxDisplayScaleFactor As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents CheckBoxDisplayGridLines As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents TextBoxMaximum As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents TextBoxMinimum As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents ComboBoxScaleFactor As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents LabelScaleFactor As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents LabelNumTicks As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents FontSelectorScaleFactor As FontSelector
    Friend WithEvents FontSelectorTitle As FontSelector
    Friend WithEvents FontSelectorTickLabel As FontSelector
    Friend WithEvents ComboTickLabelOrientation As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents ColorComboAxisColor As Galvator.DT.CoreUI.PalColorPicker
    Friend WithEvents LabelTickLabelOrientation As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents LabelScaleFactorFont As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents LabelTitleFont As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents AutoComboTitle As AutoCombo
    Friend WithEvents LabelMaximum As Galvator.DT.CoreUI.PalTLPLabel
End Class
End Namespace
