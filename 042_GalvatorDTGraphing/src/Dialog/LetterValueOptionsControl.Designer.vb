Namespace Dialog

Partial Class LetterValueOptionsControl
  Inherits Galvator.DT.Graphing.Dialog.OptionsControl

  Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents PalGroupFormatting As Galvator.DT.CoreUI.PalGroupControl
  Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents LabelFillStyle As DT.CoreUI.PalTLPLabel
  Friend WithEvents LabelFillColor As DT.CoreUI.PalTLPLabel
  Friend WithEvents CComboFillColor As Galvator.DT.CoreUI.PalColorPicker
  Friend WithEvents FSComboFillStyle As Galvator.DT.Graphing.Dialog.FillStyleCombo
  Friend WithEvents PalGroupDisplay As DT.CoreUI.PalGroupControl
  Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents CheckDisplayCenterlineValues As DT.CoreUI.PalTLPCheckEdit
  Friend WithEvents ComboBoxPointStyle As Galvator.DT.Graphing.Dialog.PointStyleCombo
  Friend WithEvents LabelPointStyle As DT.CoreUI.PalTLPLabel

  Private Sub InitializeComponent()

    Dim ButtonImageOptions1 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
    Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
    Me.PalGroupDisplay = New Galvator.DT.CoreUI.PalGroupControl()
    Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
    Me.CheckDisplayCenterlineValues = New Galvator.DT.CoreUI.PalTLPCheckEdit()
    Me.PalGroupFormatting = New Galvator.DT.CoreUI.PalGroupControl()
    Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
    Me.LabelPointStyle = New Galvator.DT.CoreUI.PalTLPLabel()
    Me.ComboBoxPointStyle = New Galvator.DT.Graphing.Dialog.PointStyleCombo()
    Me.LabelFillStyle = New Galvator.DT.CoreUI.PalTLPLabel()
    Me.LabelFillColor = New Galvator.DT.CoreUI.PalTLPLabel()
    Me.CComboFillColor = New Galvator.DT.CoreUI.PalColorPicker()
    Me.FSComboFillStyle = New Galvator.DT.Graphing.Dialog.FillStyleCombo()
    Me.TableLayoutPanel1.SuspendLayout()
    CType(Me.PalGroupDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.PalGroupDisplay.SuspendLayout()
    Me.TableLayoutPanel4.SuspendLayout()
    CType(Me.CheckDisplayCenterlineValues.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.PalGroupFormatting.SuspendLayout()
    Me.TableLayoutPanel3.SuspendLayout()
    CType(Me.ComboBoxPointStyle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.CComboFillColor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.FSComboFillStyle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'TableLayoutPanel1
    '
    Me.TableLayoutPanel1.AutoSize = True
    Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.TableLayoutPanel1.ColumnCount = 1
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel1.Controls.Add(Me.PalGroupDisplay, 0, 1)
    Me.TableLayoutPanel1.Controls.Add(Me.PalGroupFormatting, 0, 4)
    Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 5)
    Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
    Me.TableLayoutPanel1.RowCount = 5
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel1.Size = New System.Drawing.Size(417, 453)
    Me.TableLayoutPanel1.TabIndex = 35
    '
    'PalGroupDisplay
    '
    Me.PalGroupDisplay.AutoSize = True
    Me.PalGroupDisplay.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.PalGroupDisplay.Controls.Add(Me.TableLayoutPanel4)
    Me.PalGroupDisplay.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
    Me.PalGroupDisplay.Dock = System.Windows.Forms.DockStyle.Top
    Me.PalGroupDisplay.Location = New System.Drawing.Point(0, 5)
    Me.PalGroupDisplay.Margin = New System.Windows.Forms.Padding(0)
    Me.PalGroupDisplay.Name = "PalGroupDisplay"
    Me.PalGroupDisplay.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
    Me.PalGroupDisplay.Size = New System.Drawing.Size(417, 60)
    Me.PalGroupDisplay.TabIndex = 33
    Me.PalGroupDisplay.Text = "Display"
    '
    'TableLayoutPanel4
    '
    Me.TableLayoutPanel4.AutoSize = True
    Me.TableLayoutPanel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.TableLayoutPanel4.ColumnCount = 1
    Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel4.Controls.Add(Me.CheckDisplayCenterlineValues, 0, 0)
    Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel4.Location = New System.Drawing.Point(9, 31)
    Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
    Me.TableLayoutPanel4.RowCount = 1
    Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
    Me.TableLayoutPanel4.Size = New System.Drawing.Size(399, 25)
    Me.TableLayoutPanel4.TabIndex = 0
    '
    'CheckDisplayCenterlineValues
    '
    Me.CheckDisplayCenterlineValues.Dock = System.Windows.Forms.DockStyle.Fill
    Me.CheckDisplayCenterlineValues.Location = New System.Drawing.Point(2, 4)
    Me.CheckDisplayCenterlineValues.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
    Me.CheckDisplayCenterlineValues.Name = "CheckDisplayCenterlineValues"
    Me.CheckDisplayCenterlineValues.Properties.Caption = "Center Line &Values"
    Me.CheckDisplayCenterlineValues.Size = New System.Drawing.Size(394, 18)
    Me.CheckDisplayCenterlineValues.TabIndex = 20
    '
    'PalGroupFormatting
    '
    Me.PalGroupFormatting.AutoSize = True
    Me.PalGroupFormatting.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.PalGroupFormatting.Controls.Add(Me.TableLayoutPanel3)
    Me.PalGroupFormatting.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions1, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
    Me.PalGroupFormatting.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
    Me.PalGroupFormatting.Dock = System.Windows.Forms.DockStyle.Top
    Me.PalGroupFormatting.Location = New System.Drawing.Point(0, 75)
    Me.PalGroupFormatting.Margin = New System.Windows.Forms.Padding(0)
    Me.PalGroupFormatting.Name = "PalGroupFormatting"
    Me.PalGroupFormatting.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
    Me.PalGroupFormatting.Size = New System.Drawing.Size(417, 113)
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
    Me.TableLayoutPanel3.Controls.Add(Me.LabelPointStyle, 0, 2)
    Me.TableLayoutPanel3.Controls.Add(Me.ComboBoxPointStyle, 1, 2)
    Me.TableLayoutPanel3.Controls.Add(Me.LabelFillStyle, 0, 1)
    Me.TableLayoutPanel3.Controls.Add(Me.LabelFillColor, 0, 0)
    Me.TableLayoutPanel3.Controls.Add(Me.CComboFillColor, 1, 0)
    Me.TableLayoutPanel3.Controls.Add(Me.FSComboFillStyle, 1, 1)
    Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 31)
    Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
    Me.TableLayoutPanel3.RowCount = 3
    Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.TableLayoutPanel3.Size = New System.Drawing.Size(399, 78)
    Me.TableLayoutPanel3.TabIndex = 0
    '
    'LabelPointStyle
    '
    Me.LabelPointStyle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
    Me.LabelPointStyle.Location = New System.Drawing.Point(3, 58)
    Me.LabelPointStyle.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
    Me.LabelPointStyle.Name = "LabelPointStyle"
    Me.LabelPointStyle.Size = New System.Drawing.Size(51, 13)
    Me.LabelPointStyle.TabIndex = 27
    Me.LabelPointStyle.Text = "&Point Style"
    '
    'ComboBoxPointStyle
    '
    Me.ComboBoxPointStyle.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ComboBoxPointStyle.Location = New System.Drawing.Point(202, 55)
    Me.ComboBoxPointStyle.Name = "ComboBoxPointStyle"
    Me.ComboBoxPointStyle.Properties.AutoComplete = False
    Me.ComboBoxPointStyle.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo, DevExpress.XtraEditors.Controls.ButtonPredefines))})
    Me.ComboBoxPointStyle.Size = New System.Drawing.Size(194, 20)
    Me.ComboBoxPointStyle.TabIndex = 26
    '
    'LabelFillStyle
    '
    Me.LabelFillStyle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
    Me.LabelFillStyle.Location = New System.Drawing.Point(3, 32)
    Me.LabelFillStyle.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
    Me.LabelFillStyle.Name = "LabelFillStyle"
    Me.LabelFillStyle.Size = New System.Drawing.Size(39, 13)
    Me.LabelFillStyle.TabIndex = 18
    Me.LabelFillStyle.Text = "Fill &Style"
    '
    'LabelFillColor
    '
    Me.LabelFillColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
    Me.LabelFillColor.Location = New System.Drawing.Point(3, 6)
    Me.LabelFillColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
    Me.LabelFillColor.Name = "LabelFillColor"
    Me.LabelFillColor.Size = New System.Drawing.Size(40, 13)
    Me.LabelFillColor.TabIndex = 0
    Me.LabelFillColor.Text = "Fill C&olor"
    '
    'CComboFillColor
    '
    Me.CComboFillColor.Dock = System.Windows.Forms.DockStyle.Fill
    Me.CComboFillColor.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.CComboFillColor.Location = New System.Drawing.Point(202, 3)
    Me.CComboFillColor.Name = "CComboFillColor"
    Me.CComboFillColor.Properties.AutomaticColor = System.Drawing.Color.Black
    Me.CComboFillColor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo, DevExpress.XtraEditors.Controls.ButtonPredefines))})
    Me.CComboFillColor.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
    Me.CComboFillColor.Properties.ColorDialogOptions.AllowTransparency = False
    Me.CComboFillColor.Properties.ShowSystemColors = False
    Me.CComboFillColor.Properties.ShowWebColors = False
    Me.CComboFillColor.SemitransparentDisplay = False
    Me.CComboFillColor.Size = New System.Drawing.Size(194, 20)
    Me.CComboFillColor.TabIndex = 24
    '
    'FSComboFillStyle
    '
    Me.FSComboFillStyle.BackgroundColor = System.Drawing.Color.Snow
    Me.FSComboFillStyle.CurveColor = System.Drawing.Color.Blue
    Me.FSComboFillStyle.Dock = System.Windows.Forms.DockStyle.Fill
    Me.FSComboFillStyle.FadeColor = System.Drawing.Color.Black
    Me.FSComboFillStyle.Location = New System.Drawing.Point(202, 29)
    Me.FSComboFillStyle.Name = "FSComboFillStyle"
    Me.FSComboFillStyle.Properties.AutoComplete = False
    Me.FSComboFillStyle.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo, DevExpress.XtraEditors.Controls.ButtonPredefines))})
    Me.FSComboFillStyle.Size = New System.Drawing.Size(194, 20)
    Me.FSComboFillStyle.TabIndex = 25
    '
    'LetterValueOptionsControl
    '
    Me.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Appearance.Options.UseFont = True
    Me.Controls.Add(Me.TableLayoutPanel1)
    Me.Name = "LetterValueOptionsControl"
    Me.Padding = New System.Windows.Forms.Padding(5)
    Me.TableLayoutPanel1.ResumeLayout(False)
    Me.TableLayoutPanel1.PerformLayout()
    CType(Me.PalGroupDisplay, System.ComponentModel.ISupportInitialize).EndInit()
    Me.PalGroupDisplay.ResumeLayout(False)
    Me.PalGroupDisplay.PerformLayout()
    Me.TableLayoutPanel4.ResumeLayout(False)
    CType(Me.CheckDisplayCenterlineValues.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).EndInit()
    Me.PalGroupFormatting.ResumeLayout(False)
    Me.PalGroupFormatting.PerformLayout()
    Me.TableLayoutPanel3.ResumeLayout(False)
    Me.TableLayoutPanel3.PerformLayout()
    CType(Me.ComboBoxPointStyle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.CComboFillColor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.FSComboFillStyle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

End Class
End Namespace
