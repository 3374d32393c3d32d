Namespace Dialog
Partial Class TornadoYAxisOptionsControl
    Inherits Galvator.DT.Graphing.Dialog.OptionsControl

    'Component overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupFormatting As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelTitleFont As CoreUI.PalTLPLabel
    Friend WithEvents FontSelectorTitle As FontSelector
    Friend WithEvents FontSelectorTickLabel As FontSelector
    Friend WithEvents LabelTickLabelFont As CoreUI.PalTLPLabel
    Friend WithEvents LabelAxisColor As CoreUI.PalTLPLabel
    Friend WithEvents ColorComboAxisColor As CoreUI.PalColorPicker
    Friend WithEvents PalGroupDisplay As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CheckBoxDisplayTitle As CoreUI.PalTLPCheckEdit
    Friend WithEvents CheckBoxDisplayTickLabels As CoreUI.PalTLPCheckEdit
    Friend WithEvents CheckBoxDisplayBarValues As CoreUI.PalTLPCheckEdit
    Friend WithEvents CheckBoxDisplayGridLines As CoreUI.PalTLPCheckEdit
    Friend WithEvents CheckBoxDisplayAxis As CoreUI.PalTLPCheckEdit
    Friend WithEvents AutoComboTitle As AutoCombo

   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
        Dim ButtonImageOptions1 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupFormatting = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelTitleFont = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.FontSelectorTitle = New Galvator.DT.Graphing.Dialog.FontSelector()
        Me.FontSelectorTickLabel = New Galvator.DT.Graphing.Dialog.FontSelector()
        Me.LabelTickLabelFont = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelAxisColor = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.ColorComboAxisColor = New Galvator.DT.CoreUI.PalColorPicker()
        Me.PalGroupDisplay = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.CheckBoxDisplayTitle = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.CheckBoxDisplayTickLabels = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.CheckBoxDisplayBarValues = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.CheckBoxDisplayGridLines = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.CheckBoxDisplayAxis = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.AutoComboTitle = New Galvator.DT.Graphing.Dialog.AutoCombo()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupFormatting.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.FontSelectorTitle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FontSelectorTickLabel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorComboAxisColor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupDisplay.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.CheckBoxDisplayTitle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckBoxDisplayTickLabels.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckBoxDisplayBarValues.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupFormatting, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupDisplay, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(417, 431)
        Me.TableLayoutPanel1.TabIndex = 34
        '
        'PalGroupFormatting
        '
        Me.PalGroupFormatting.AutoSize = True
        Me.PalGroupFormatting.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupFormatting.Controls.Add(Me.TableLayoutPanel3)
        Me.PalGroupFormatting.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions1, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
        Me.PalGroupFormatting.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFormatting.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupFormatting.Location = New System.Drawing.Point(0, 125)
        Me.PalGroupFormatting.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupFormatting.Name = "PalGroupFormatting"
        Me.PalGroupFormatting.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupFormatting.Size = New System.Drawing.Size(417, 116)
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
        Me.TableLayoutPanel3.Controls.Add(Me.LabelTitleFont, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.FontSelectorTitle, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.FontSelectorTickLabel, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelTickLabelFont, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelAxisColor, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.ColorComboAxisColor, 1, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 34)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 3
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(399, 78)
        Me.TableLayoutPanel3.TabIndex = 0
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
        Me.PalGroupDisplay.Dock = System.Windows.Forms.DockStyle.Top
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
        Me.TableLayoutPanel2.Controls.Add(Me.CheckBoxDisplayBarValues, 0, 1)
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
        Me.CheckBoxDisplayTitle.Properties.Caption = "&Title"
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
        'CheckBoxDisplayBarValues
        '
        Me.CheckBoxDisplayBarValues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckBoxDisplayBarValues.Location = New System.Drawing.Point(2, 30)
        Me.CheckBoxDisplayBarValues.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
        Me.CheckBoxDisplayBarValues.Name = "CheckBoxDisplayBarValues"
        Me.CheckBoxDisplayBarValues.Properties.Caption = "&Bar Values"
        Me.CheckBoxDisplayBarValues.Size = New System.Drawing.Size(194, 19)
        Me.CheckBoxDisplayBarValues.TabIndex = 14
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
        'TornadoYAxisOptionsControl
        '
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "TornadoYAxisOptionsControl"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.Size = New System.Drawing.Size(427, 441)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupFormatting.ResumeLayout(False)
        Me.PalGroupFormatting.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.FontSelectorTitle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FontSelectorTickLabel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorComboAxisColor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupDisplay.ResumeLayout(False)
        Me.PalGroupDisplay.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        CType(Me.CheckBoxDisplayTitle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBoxDisplayTickLabels.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBoxDisplayBarValues.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBoxDisplayGridLines.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBoxDisplayAxis.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AutoComboTitle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
