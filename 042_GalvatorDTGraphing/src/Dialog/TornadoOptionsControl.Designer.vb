Namespace Dialog
Partial Class TornadoOptionsControl
    Inherits OptionsControl

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents PalGroupDisplay As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel4 As TableLayoutPanel
    Friend WithEvents CheckDisplayLabels As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalGroupFormatting As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents LabelFillStyle As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents LabelFillColor As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents CComboFillColor As Galvator.DT.CoreUI.PalColorPicker
    Friend WithEvents FSComboFillStyle As FillStyleCombo
    Friend WithEvents LabelMaximumNumBarsToDisplay As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents ComboMaximumNumBarsToDisplay As Galvator.DT.CoreUI.PalComboEdit

    Private Sub InitializeComponent()
        Dim ButtonImageOptions1 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupDisplay = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.CheckDisplayLabels = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.LabelMaximumNumBarsToDisplay = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.ComboMaximumNumBarsToDisplay = New Galvator.DT.CoreUI.PalComboEdit()
        Me.PalGroupFormatting = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelFillStyle = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelFillColor = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.CComboFillColor = New Galvator.DT.CoreUI.PalColorPicker()
        Me.FSComboFillStyle = New Galvator.DT.Graphing.Dialog.FillStyleCombo()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupDisplay.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        CType(Me.CheckDisplayLabels.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboMaximumNumBarsToDisplay.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupFormatting.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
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
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupDisplay, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupFormatting, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Padding = New System.Windows.Forms.Padding(5)
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(427, 463)
        Me.TableLayoutPanel1.TabIndex = 36
        '
        'PalGroupDisplay
        '
        Me.PalGroupDisplay.AutoSize = True
        Me.PalGroupDisplay.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupDisplay.Controls.Add(Me.TableLayoutPanel4)
        Me.PalGroupDisplay.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupDisplay.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupDisplay.Location = New System.Drawing.Point(5, 110)
        Me.PalGroupDisplay.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupDisplay.Name = "PalGroupDisplay"
        Me.PalGroupDisplay.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupDisplay.Size = New System.Drawing.Size(417, 84)
        Me.PalGroupDisplay.TabIndex = 33
        Me.PalGroupDisplay.Text = "Display"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.AutoSize = True
        Me.TableLayoutPanel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel4.ColumnCount = 3
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.CheckDisplayLabels, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.LabelMaximumNumBarsToDisplay, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.ComboMaximumNumBarsToDisplay, 1, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 2
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(399, 52)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'CheckDisplayLabels
        '
        Me.CheckDisplayLabels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckDisplayLabels.Location = New System.Drawing.Point(2, 30)
        Me.CheckDisplayLabels.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
        Me.CheckDisplayLabels.Name = "CheckDisplayLabels"
        Me.CheckDisplayLabels.Properties.Caption = "Center Line &Values"
        Me.CheckDisplayLabels.Size = New System.Drawing.Size(194, 19)
        Me.CheckDisplayLabels.TabIndex = 20
        '
        'LabelMaximumNumBarsToDisplay
        '
        Me.LabelMaximumNumBarsToDisplay.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelMaximumNumBarsToDisplay.Location = New System.Drawing.Point(3, 6)
        Me.LabelMaximumNumBarsToDisplay.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelMaximumNumBarsToDisplay.Name = "LabelMaximumNumBarsToDisplay"
        Me.LabelMaximumNumBarsToDisplay.Size = New System.Drawing.Size(121, 13)
        Me.LabelMaximumNumBarsToDisplay.TabIndex = 21
        Me.LabelMaximumNumBarsToDisplay.Text = "&Maximum Number of Bars"
        '
        'ComboMaximumNumBarsToDisplay
        '
        Me.ComboMaximumNumBarsToDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboMaximumNumBarsToDisplay.Location = New System.Drawing.Point(202, 3)
        Me.ComboMaximumNumBarsToDisplay.Name = "ComboMaximumNumBarsToDisplay"
        Me.ComboMaximumNumBarsToDisplay.Properties.AutoComplete = False
        Me.ComboMaximumNumBarsToDisplay.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboMaximumNumBarsToDisplay.Size = New System.Drawing.Size(93, 20)
        Me.ComboMaximumNumBarsToDisplay.TabIndex = 22
        '
        'PalGroupFormatting
        '
        Me.PalGroupFormatting.AutoSize = True
        Me.PalGroupFormatting.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupFormatting.Controls.Add(Me.TableLayoutPanel3)
        Me.PalGroupFormatting.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions1, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
        Me.PalGroupFormatting.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFormatting.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupFormatting.Location = New System.Drawing.Point(5, 10)
        Me.PalGroupFormatting.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupFormatting.Name = "PalGroupFormatting"
        Me.PalGroupFormatting.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupFormatting.Size = New System.Drawing.Size(417, 90)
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
        Me.TableLayoutPanel3.Controls.Add(Me.LabelFillStyle, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelFillColor, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.CComboFillColor, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.FSComboFillStyle, 1, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 34)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(399, 52)
        Me.TableLayoutPanel3.TabIndex = 0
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
        Me.CComboFillColor.EditValue = System.Drawing.Color.Empty
        Me.CComboFillColor.Location = New System.Drawing.Point(202, 3)
        Me.CComboFillColor.Name = "CComboFillColor"
        Me.CComboFillColor.DefaultColor = System.Drawing.Color.Black
        Me.CComboFillColor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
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
        Me.FSComboFillStyle.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FSComboFillStyle.Size = New System.Drawing.Size(194, 20)
        Me.FSComboFillStyle.TabIndex = 25
        '
        'TornadoOptionsControl
        '
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "TornadoOptionsControl"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupDisplay.ResumeLayout(False)
        Me.PalGroupDisplay.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        CType(Me.CheckDisplayLabels.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboMaximumNumBarsToDisplay.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupFormatting.ResumeLayout(False)
        Me.PalGroupFormatting.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.CComboFillColor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FSComboFillStyle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
