Namespace Dialog
Partial Friend NotInheritable Class SummaryDomainAxisOptionsControl
    Inherits OptionsControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim ButtonImageOptions1 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        Dim ButtonImageOptions2 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupTickLabeling = New CoreUI.PalGroupControl()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelTickLabelingIncrement = New CoreUI.PalTLPLabel()
        Me.LabelTickLabelingStartingValue = New CoreUI.PalTLPLabel()
        Me.LabelTickLabelingUnits = New CoreUI.PalTLPLabel()
        Me.TextBoxTickLabelingIncrement = New AutoCombo()
        Me.TextBoxTickLabelingStartingYear = New CoreUI.PalTextEdit()
        Me.ComboBoxTickLabelingUnits = New CoreUI.PalEnumCombo()
        Me.ComboBoxTickLabelingStartingMonth = New CoreUI.PalEnumCombo()
        Me.PalGroupFormatting = New CoreUI.PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelTickLabelOrientation = New CoreUI.PalTLPLabel()
        Me.LabelSimulationLabelFont = New CoreUI.PalTLPLabel()
        Me.LabelTitleFont = New CoreUI.PalTLPLabel()
        Me.FontSelectorSimulationLabel = New FontSelector()
        Me.FontSelectorTitle = New FontSelector()
        Me.FontSelectorTickLabel = New FontSelector()
        Me.LabelTickLabelFont = New CoreUI.PalTLPLabel()
        Me.LabelAxisColor = New CoreUI.PalTLPLabel()
        Me.ComboTickLabelOrientation = New CoreUI.PalEnumCombo()
        Me.ColorComboAxisColor = New CoreUI.PalColorPicker()
        Me.PalGroupDisplay = New CoreUI.PalGroupControl()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.CheckBoxDisplayTitle = New CoreUI.PalTLPCheckEdit()
        Me.CheckBoxDisplayTickLabels = New CoreUI.PalTLPCheckEdit()
        Me.CheckBoxDisplaySimulationLabels = New CoreUI.PalTLPCheckEdit()
        Me.CheckBoxDisplayGridLines = New CoreUI.PalTLPCheckEdit()
        Me.CheckBoxDisplayAxis = New CoreUI.PalTLPCheckEdit()
        Me.AutoComboTitle = New AutoCombo()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupTickLabeling, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupTickLabeling.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        CType(Me.TextBoxTickLabelingIncrement.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBoxTickLabelingStartingYear.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxTickLabelingUnits.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxTickLabelingStartingMonth.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupFormatting.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.FontSelectorSimulationLabel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FontSelectorTitle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FontSelectorTickLabel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboTickLabelOrientation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorComboAxisColor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupDisplay.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.CheckBoxDisplayTitle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckBoxDisplayTickLabels.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckBoxDisplaySimulationLabels.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupTickLabeling, 0, 3)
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
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(417, 431)
        Me.TableLayoutPanel1.TabIndex = 34
        '
        'PalGroupTickLabeling
        '
        Me.PalGroupTickLabeling.AutoSize = True
        Me.PalGroupTickLabeling.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupTickLabeling.Controls.Add(Me.TableLayoutPanel4)
        Me.PalGroupTickLabeling.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions1, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, CType(Nothing, DevExpress.Utils.SuperToolTip), True, False, True, Nothing, -1)})
        Me.PalGroupTickLabeling.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupTickLabeling.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupTickLabeling.Location = New System.Drawing.Point(0, 125)
        Me.PalGroupTickLabeling.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupTickLabeling.Name = "PalGroupTickLabeling"
        Me.PalGroupTickLabeling.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupTickLabeling.Size = New System.Drawing.Size(417, 116)
        Me.PalGroupTickLabeling.TabIndex = 31
        Me.PalGroupTickLabeling.Text = "Tick Labeling"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.AutoSize = True
        Me.TableLayoutPanel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel4.ColumnCount = 3
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.LabelTickLabelingIncrement, 0, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.LabelTickLabelingStartingValue, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.LabelTickLabelingUnits, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.TextBoxTickLabelingIncrement, 1, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.TextBoxTickLabelingStartingYear, 2, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.ComboBoxTickLabelingUnits, 1, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.ComboBoxTickLabelingStartingMonth, 1, 1)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(9, 34)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 3
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(399, 78)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'LabelTickLabelingIncrement
        '
        Me.LabelTickLabelingIncrement.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelTickLabelingIncrement.Location = New System.Drawing.Point(3, 58)
        Me.LabelTickLabelingIncrement.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelTickLabelingIncrement.Name = "LabelTickLabelingIncrement"
        Me.LabelTickLabelingIncrement.Size = New System.Drawing.Size(49, 13)
        Me.LabelTickLabelingIncrement.TabIndex = 20
        Me.LabelTickLabelingIncrement.Text = "&Increment"
        '
        'LabelTickLabelingStartingValue
        '
        Me.LabelTickLabelingStartingValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelTickLabelingStartingValue.Location = New System.Drawing.Point(3, 32)
        Me.LabelTickLabelingStartingValue.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelTickLabelingStartingValue.Name = "LabelTickLabelingStartingValue"
        Me.LabelTickLabelingStartingValue.Size = New System.Drawing.Size(67, 13)
        Me.LabelTickLabelingStartingValue.TabIndex = 19
        Me.LabelTickLabelingStartingValue.Text = "Sta&rting Value"
        '
        'LabelTickLabelingUnits
        '
        Me.LabelTickLabelingUnits.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelTickLabelingUnits.Location = New System.Drawing.Point(3, 6)
        Me.LabelTickLabelingUnits.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelTickLabelingUnits.Name = "LabelTickLabelingUnits"
        Me.LabelTickLabelingUnits.Size = New System.Drawing.Size(24, 13)
        Me.LabelTickLabelingUnits.TabIndex = 0
        Me.LabelTickLabelingUnits.Text = "&Units"
        '
        'TextBoxTickLabelingIncrement
        '
        Me.TableLayoutPanel4.SetColumnSpan(Me.TextBoxTickLabelingIncrement, 2)
        Me.TextBoxTickLabelingIncrement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxTickLabelingIncrement.Location = New System.Drawing.Point(202, 55)
        Me.TextBoxTickLabelingIncrement.Name = "TextBoxTickLabelingIncrement"
        Me.TextBoxTickLabelingIncrement.Properties.DropDownItemHeight = 13
        Me.TextBoxTickLabelingIncrement.Size = New System.Drawing.Size(194, 20)
        Me.TextBoxTickLabelingIncrement.TabIndex = 17
        '
        'TextBoxTickLabelingStartingYear
        '
        Me.TextBoxTickLabelingStartingYear.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxTickLabelingStartingYear.Location = New System.Drawing.Point(301, 29)
        Me.TextBoxTickLabelingStartingYear.Name = "TextBoxTickLabelingStartingYear"
        Me.TextBoxTickLabelingStartingYear.Size = New System.Drawing.Size(95, 20)
        Me.TextBoxTickLabelingStartingYear.TabIndex = 1
        '
        'ComboBoxTickLabelingUnits
        '
        Me.TableLayoutPanel4.SetColumnSpan(Me.ComboBoxTickLabelingUnits, 2)
        Me.ComboBoxTickLabelingUnits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxTickLabelingUnits.Location = New System.Drawing.Point(202, 3)
        Me.ComboBoxTickLabelingUnits.Name = "ComboBoxTickLabelingUnits"
        Me.ComboBoxTickLabelingUnits.Properties.AutoComplete = False
        Me.ComboBoxTickLabelingUnits.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxTickLabelingUnits.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ComboBoxTickLabelingUnits.SelectedEnum = Integer.MinValue
        Me.ComboBoxTickLabelingUnits.Size = New System.Drawing.Size(194, 20)
        Me.ComboBoxTickLabelingUnits.TabIndex = 21
        '
        'ComboBoxTickLabelingStartingMonth
        '
        Me.ComboBoxTickLabelingStartingMonth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxTickLabelingStartingMonth.Location = New System.Drawing.Point(202, 29)
        Me.ComboBoxTickLabelingStartingMonth.Name = "ComboBoxTickLabelingStartingMonth"
        Me.ComboBoxTickLabelingStartingMonth.Properties.AutoComplete = False
        Me.ComboBoxTickLabelingStartingMonth.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxTickLabelingStartingMonth.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ComboBoxTickLabelingStartingMonth.SelectedEnum = Integer.MinValue
        Me.ComboBoxTickLabelingStartingMonth.Size = New System.Drawing.Size(93, 20)
        Me.ComboBoxTickLabelingStartingMonth.TabIndex = 22
        '
        'PalGroupFormatting
        '
        Me.PalGroupFormatting.AutoSize = True
        Me.PalGroupFormatting.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupFormatting.Controls.Add(Me.TableLayoutPanel3)
        Me.PalGroupFormatting.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions2, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, CType(Nothing, DevExpress.Utils.SuperToolTip), True, False, True, Nothing, -1)})
        Me.PalGroupFormatting.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFormatting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupFormatting.Location = New System.Drawing.Point(0, 251)
        Me.PalGroupFormatting.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupFormatting.Name = "PalGroupFormatting"
        Me.PalGroupFormatting.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupFormatting.Size = New System.Drawing.Size(417, 168)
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
        Me.TableLayoutPanel3.Controls.Add(Me.LabelSimulationLabelFont, 0, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelTitleFont, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.FontSelectorSimulationLabel, 1, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.FontSelectorTitle, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.FontSelectorTickLabel, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelTickLabelFont, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelAxisColor, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.ComboTickLabelOrientation, 1, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.ColorComboAxisColor, 1, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 34)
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
        'LabelSimulationLabelFont
        '
        Me.LabelSimulationLabelFont.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelSimulationLabelFont.Location = New System.Drawing.Point(3, 84)
        Me.LabelSimulationLabelFont.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelSimulationLabelFont.Name = "LabelSimulationLabelFont"
        Me.LabelSimulationLabelFont.Size = New System.Drawing.Size(101, 13)
        Me.LabelSimulationLabelFont.TabIndex = 26
        Me.LabelSimulationLabelFont.Text = "Si&mulation Label Font"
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
        'FontSelectorSimulationLabel
        '
        Me.FontSelectorSimulationLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FontSelectorSimulationLabel.EditValue = ""
        Me.FontSelectorSimulationLabel.Location = New System.Drawing.Point(202, 81)
        Me.FontSelectorSimulationLabel.Name = "FontSelectorSimulationLabel"
        Me.FontSelectorSimulationLabel.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.FontSelectorSimulationLabel.Size = New System.Drawing.Size(194, 20)
        Me.FontSelectorSimulationLabel.TabIndex = 22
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
        Me.ComboTickLabelOrientation.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ComboTickLabelOrientation.SelectedEnum = Integer.MinValue
        Me.ComboTickLabelOrientation.Size = New System.Drawing.Size(194, 20)
        Me.ComboTickLabelOrientation.TabIndex = 23
        '
        'ColorComboAxisColor
        '
        Me.ColorComboAxisColor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorComboAxisColor.EditValue = System.Drawing.Color.Empty
        Me.ColorComboAxisColor.Location = New System.Drawing.Point(202, 3)
        Me.ColorComboAxisColor.Name = "ColorComboAxisColor"
        Me.ColorComboAxisColor.DefaultColor = System.Drawing.Color.Black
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
        Me.PalGroupDisplay.Size = New System.Drawing.Size(417, 110)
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
        Me.TableLayoutPanel2.Controls.Add(Me.CheckBoxDisplaySimulationLabels, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.CheckBoxDisplayGridLines, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.CheckBoxDisplayAxis, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.AutoComboTitle, 1, 2)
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
        'CheckBoxDisplayTitle
        '
        Me.CheckBoxDisplayTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckBoxDisplayTitle.Location = New System.Drawing.Point(2, 56)
        Me.CheckBoxDisplayTitle.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
        Me.CheckBoxDisplayTitle.Name = "CheckBoxDisplayTitle"
        Me.CheckBoxDisplayTitle.Properties.Caption = "A&xis Title"
        Me.CheckBoxDisplayTitle.Size = New System.Drawing.Size(194, 19)
        Me.CheckBoxDisplayTitle.TabIndex = 16
        '
        'CheckBoxDisplayTickLabels
        '
        Me.CheckBoxDisplayTickLabels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckBoxDisplayTickLabels.Location = New System.Drawing.Point(201, 30)
        Me.CheckBoxDisplayTickLabels.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
        Me.CheckBoxDisplayTickLabels.Name = "CheckBoxDisplayTickLabels"
        Me.CheckBoxDisplayTickLabels.Properties.Caption = "Tic&k Labels"
        Me.CheckBoxDisplayTickLabels.Size = New System.Drawing.Size(195, 19)
        Me.CheckBoxDisplayTickLabels.TabIndex = 15
        '
        'CheckBoxDisplaySimulationLabels
        '
        Me.CheckBoxDisplaySimulationLabels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckBoxDisplaySimulationLabels.Location = New System.Drawing.Point(2, 30)
        Me.CheckBoxDisplaySimulationLabels.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
        Me.CheckBoxDisplaySimulationLabels.Name = "CheckBoxDisplaySimulationLabels"
        Me.CheckBoxDisplaySimulationLabels.Properties.Caption = "&Simulation Labels"
        Me.CheckBoxDisplaySimulationLabels.Size = New System.Drawing.Size(194, 19)
        Me.CheckBoxDisplaySimulationLabels.TabIndex = 14
        '
        'CheckBoxDisplayGridLines
        '
        Me.CheckBoxDisplayGridLines.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckBoxDisplayGridLines.Location = New System.Drawing.Point(201, 4)
        Me.CheckBoxDisplayGridLines.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
        Me.CheckBoxDisplayGridLines.Name = "CheckBoxDisplayGridLines"
        Me.CheckBoxDisplayGridLines.Properties.Caption = "&Grid Lines"
        Me.CheckBoxDisplayGridLines.Size = New System.Drawing.Size(195, 19)
        Me.CheckBoxDisplayGridLines.TabIndex = 13
        '
        'CheckBoxDisplayAxis
        '
        Me.CheckBoxDisplayAxis.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckBoxDisplayAxis.Location = New System.Drawing.Point(2, 4)
        Me.CheckBoxDisplayAxis.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
        Me.CheckBoxDisplayAxis.Name = "CheckBoxDisplayAxis"
        Me.CheckBoxDisplayAxis.Properties.Caption = "&Axis"
        Me.CheckBoxDisplayAxis.Size = New System.Drawing.Size(194, 19)
        Me.CheckBoxDisplayAxis.TabIndex = 11
        '
        'AutoComboTitle
        '
        Me.AutoComboTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AutoComboTitle.Location = New System.Drawing.Point(202, 55)
        Me.AutoComboTitle.Name = "AutoComboTitle"
        Me.AutoComboTitle.Properties.AutoComplete = False
        Me.AutoComboTitle.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AutoComboTitle.Size = New System.Drawing.Size(194, 20)
        Me.AutoComboTitle.TabIndex = 17
        '
        'SummaryDomainAxisOptionsControl
        '
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "SummaryDomainAxisOptionsControl"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.Size = New System.Drawing.Size(427, 441)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupTickLabeling, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupTickLabeling.ResumeLayout(False)
        Me.PalGroupTickLabeling.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        CType(Me.TextBoxTickLabelingIncrement.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBoxTickLabelingStartingYear.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxTickLabelingUnits.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxTickLabelingStartingMonth.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupFormatting.ResumeLayout(False)
        Me.PalGroupFormatting.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.FontSelectorSimulationLabel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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
        CType(Me.CheckBoxDisplaySimulationLabels.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBoxDisplayGridLines.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBoxDisplayAxis.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AutoComboTitle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents PalGroupTickLabeling As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel4 As TableLayoutPanel
    Friend WithEvents LabelTickLabelingIncrement As CoreUI.PalTLPLabel
    Friend WithEvents LabelTickLabelingStartingValue As CoreUI.PalTLPLabel
    Friend WithEvents LabelTickLabelingUnits As CoreUI.PalTLPLabel
    Friend WithEvents TextBoxTickLabelingStartingYear As CoreUI.PalTextEdit
    Friend WithEvents TextBoxTickLabelingIncrement As AutoCombo
    Friend WithEvents PalGroupFormatting As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents LabelTickLabelOrientation As CoreUI.PalTLPLabel
    Friend WithEvents LabelSimulationLabelFont As CoreUI.PalTLPLabel
    Friend WithEvents LabelTitleFont As CoreUI.PalTLPLabel
    Friend WithEvents FontSelectorSimulationLabel As FontSelector
    Friend WithEvents FontSelectorTitle As FontSelector
    Friend WithEvents FontSelectorTickLabel As FontSelector
    Friend WithEvents LabelTickLabelFont As CoreUI.PalTLPLabel
    Friend WithEvents LabelAxisColor As CoreUI.PalTLPLabel
    Friend WithEvents ComboTickLabelOrientation As CoreUI.PalEnumCombo
    Friend WithEvents ColorComboAxisColor As CoreUI.PalColorPicker
    Friend WithEvents PalGroupDisplay As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents CheckBoxDisplayTitle As CoreUI.PalTLPCheckEdit
    Friend WithEvents CheckBoxDisplayTickLabels As CoreUI.PalTLPCheckEdit
    Friend WithEvents CheckBoxDisplaySimulationLabels As CoreUI.PalTLPCheckEdit
    Friend WithEvents CheckBoxDisplayGridLines As CoreUI.PalTLPCheckEdit
    Friend WithEvents CheckBoxDisplayAxis As CoreUI.PalTLPCheckEdit
    Friend WithEvents AutoComboTitle As AutoCombo
    Friend WithEvents ComboBoxTickLabelingUnits As CoreUI.PalEnumCombo
    Friend WithEvents ComboBoxTickLabelingStartingMonth As CoreUI.PalEnumCombo
End Class
End Namespace
