Namespace Dialog
Partial Class BoxWhiskerOptionsControl
    Inherits OptionsControl

    Private Sub InitializeComponent()
        Dim ButtonImageOptions1 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupDisplay = New CoreUI.PalGroupControl()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.CheckDisplayOutliers = New CoreUI.PalTLPCheckEdit()
        Me.CheckDisplayCenterlineValues = New CoreUI.PalTLPCheckEdit()
        Me.PalGroupStatistics = New CoreUI.PalGroupControl()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.ComboCenterLineStatistic = New CoreUI.PalComboEdit()
        Me.ComboBoxRange = New CoreUI.PalComboEdit()
        Me.ComboWhiskerRange = New CoreUI.PalComboEdit()
        Me.LabelCenterlineStatistic = New CoreUI.PalTLPLabel()
        Me.LabelBoxRange = New CoreUI.PalTLPLabel()
        Me.LabelWhiskerRange = New CoreUI.PalTLPLabel()
        Me.PalGroupFormatting = New CoreUI.PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelPointStyle = New CoreUI.PalTLPLabel()
        Me.ComboBoxPointStyle = New PointStyleCombo()
        Me.LabelFillStyle = New CoreUI.PalTLPLabel()
        Me.LabelFillColor = New CoreUI.PalTLPLabel()
        Me.CComboFillColor = New CoreUI.PalColorPicker()
        Me.FSComboFillStyle = New FillStyleCombo()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupDisplay.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        CType(Me.CheckDisplayOutliers.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckDisplayCenterlineValues.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupStatistics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupStatistics.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.ComboCenterLineStatistic.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxRange.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboWhiskerRange.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupStatistics, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupFormatting, 0, 5)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 6
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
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
        Me.PalGroupDisplay.Size = New System.Drawing.Size(417, 58)
        Me.PalGroupDisplay.TabIndex = 33
        Me.PalGroupDisplay.Text = "Display"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.AutoSize = True
        Me.TableLayoutPanel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.CheckDisplayOutliers, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.CheckDisplayCenterlineValues, 0, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(399, 26)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'CheckDisplayOutliers
        '
        Me.CheckDisplayOutliers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckDisplayOutliers.Location = New System.Drawing.Point(201, 4)
        Me.CheckDisplayOutliers.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
        Me.CheckDisplayOutliers.Name = "CheckDisplayOutliers"
        Me.CheckDisplayOutliers.Properties.Caption = "&Outliers"
        Me.CheckDisplayOutliers.Size = New System.Drawing.Size(195, 19)
        Me.CheckDisplayOutliers.TabIndex = 21
        '
        'CheckDisplayCenterlineValues
        '
        Me.CheckDisplayCenterlineValues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckDisplayCenterlineValues.Location = New System.Drawing.Point(2, 4)
        Me.CheckDisplayCenterlineValues.Margin = New System.Windows.Forms.Padding(2, 4, 3, 3)
        Me.CheckDisplayCenterlineValues.Name = "CheckDisplayCenterlineValues"
        Me.CheckDisplayCenterlineValues.Properties.Caption = "Center Line &Values"
        Me.CheckDisplayCenterlineValues.Size = New System.Drawing.Size(194, 19)
        Me.CheckDisplayCenterlineValues.TabIndex = 20
        '
        'PalGroupStatistics
        '
        Me.PalGroupStatistics.AutoSize = True
        Me.PalGroupStatistics.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupStatistics.Controls.Add(Me.TableLayoutPanel2)
        Me.PalGroupStatistics.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupStatistics.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupStatistics.Location = New System.Drawing.Point(0, 73)
        Me.PalGroupStatistics.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupStatistics.Name = "PalGroupStatistics"
        Me.PalGroupStatistics.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupStatistics.Size = New System.Drawing.Size(417, 110)
        Me.PalGroupStatistics.TabIndex = 31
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
        Me.TableLayoutPanel2.Controls.Add(Me.ComboBoxRange, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.ComboWhiskerRange, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelCenterlineStatistic, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelBoxRange, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelWhiskerRange, 0, 2)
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
        Me.ComboCenterLineStatistic.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ComboCenterLineStatistic.Size = New System.Drawing.Size(194, 20)
        Me.ComboCenterLineStatistic.TabIndex = 17
        '
        'ComboBoxRange
        '
        Me.ComboBoxRange.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxRange.Location = New System.Drawing.Point(202, 29)
        Me.ComboBoxRange.Name = "ComboBoxRange"
        Me.ComboBoxRange.Properties.AutoComplete = False
        Me.ComboBoxRange.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxRange.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ComboBoxRange.Size = New System.Drawing.Size(194, 20)
        Me.ComboBoxRange.TabIndex = 18
        '
        'ComboWhiskerRange
        '
        Me.ComboWhiskerRange.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboWhiskerRange.Location = New System.Drawing.Point(202, 55)
        Me.ComboWhiskerRange.Name = "ComboWhiskerRange"
        Me.ComboWhiskerRange.Properties.AutoComplete = False
        Me.ComboWhiskerRange.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboWhiskerRange.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ComboWhiskerRange.Size = New System.Drawing.Size(194, 20)
        Me.ComboWhiskerRange.TabIndex = 19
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
        'LabelBoxRange
        '
        Me.LabelBoxRange.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelBoxRange.Location = New System.Drawing.Point(3, 32)
        Me.LabelBoxRange.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelBoxRange.Name = "LabelBoxRange"
        Me.LabelBoxRange.Size = New System.Drawing.Size(18, 13)
        Me.LabelBoxRange.TabIndex = 21
        Me.LabelBoxRange.Text = "&Box"
        '
        'LabelWhiskerRange
        '
        Me.LabelWhiskerRange.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelWhiskerRange.Location = New System.Drawing.Point(3, 58)
        Me.LabelWhiskerRange.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelWhiskerRange.Name = "LabelWhiskerRange"
        Me.LabelWhiskerRange.Size = New System.Drawing.Size(43, 13)
        Me.LabelWhiskerRange.TabIndex = 22
        Me.LabelWhiskerRange.Text = "&Whiskers"
        '
        'PalGroupFormatting
        '
        Me.PalGroupFormatting.AutoSize = True
        Me.PalGroupFormatting.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupFormatting.Controls.Add(Me.TableLayoutPanel3)
        Me.PalGroupFormatting.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions1, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
        Me.PalGroupFormatting.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFormatting.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupFormatting.Location = New System.Drawing.Point(0, 193)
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
        Me.TableLayoutPanel3.Controls.Add(Me.LabelPointStyle, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.ComboBoxPointStyle, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelFillStyle, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelFillColor, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.CComboFillColor, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.FSComboFillStyle, 1, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 34)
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
        Me.ComboBoxPointStyle.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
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
        Me.CComboFillColor.DefaultColor = System.Drawing.Color.Black
        Me.CComboFillColor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CComboFillColor.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CComboFillColor.Location = New System.Drawing.Point(202, 3)
        Me.CComboFillColor.Name = "CComboFillColor"
        Me.CComboFillColor.Properties.AutomaticColor = System.Drawing.Color.Black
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
        'BoxWhiskerOptionsControl
        '
        Me.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Appearance.Options.UseFont = True
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "BoxWhiskerOptionsControl"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupDisplay.ResumeLayout(False)
        Me.PalGroupDisplay.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        CType(Me.CheckDisplayOutliers.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckDisplayCenterlineValues.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupStatistics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupStatistics.ResumeLayout(False)
        Me.PalGroupStatistics.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.ComboCenterLineStatistic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxRange.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboWhiskerRange.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupFormatting As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelFillStyle As CoreUI.PalTLPLabel
    Friend WithEvents LabelFillColor As CoreUI.PalTLPLabel
    Friend WithEvents CComboFillColor As CoreUI.PalColorPicker
    Friend WithEvents PalGroupStatistics As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ComboCenterLineStatistic As CoreUI.PalComboEdit
    Friend WithEvents ComboBoxRange As CoreUI.PalComboEdit
    Friend WithEvents ComboWhiskerRange As CoreUI.PalComboEdit
    Friend WithEvents LabelCenterlineStatistic As CoreUI.PalTLPLabel
    Friend WithEvents LabelBoxRange As CoreUI.PalTLPLabel
    Friend WithEvents FSComboFillStyle As FillStyleCombo
    Friend WithEvents PalGroupDisplay As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CheckDisplayCenterlineValues As CoreUI.PalTLPCheckEdit
    Friend WithEvents CheckDisplayOutliers As CoreUI.PalTLPCheckEdit
    Friend WithEvents ComboBoxPointStyle As PointStyleCombo
    Friend WithEvents LabelPointStyle As CoreUI.PalTLPLabel
    Friend WithEvents LabelWhiskerRange As CoreUI.PalTLPLabel
End Class
End Namespace
