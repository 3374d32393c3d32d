Namespace Dialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OtherOptionsControl
    Inherits OptionsControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupNumberFormats = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.NumFormatDimY = New NumFormatCombo()
        Me.NumFormatDimX = New NumFormatCombo()
        Me.NumFormatDimensionless = New NumFormatCombo()
        Me.LabelNumFormatDates = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelDimYNumFormat = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelDimXNumFormat = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelDimensionlessNumFormat = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.ComboDateFormat = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalGroupBasicColorScheme = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelPlotAreaColor = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.ColorComboBackground = New Galvator.DT.CoreUI.PalColorPicker()
        Me.ColorComboForeground = New Galvator.DT.CoreUI.PalColorPicker()
        Me.LabelBackgroundColor = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelForegroundColor = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.ColorComboPlotArea = New Galvator.DT.CoreUI.PalColorPicker()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupNumberFormats, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupNumberFormats.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.NumFormatDimY.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumFormatDimX.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumFormatDimensionless.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboDateFormat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupBasicColorScheme, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupBasicColorScheme.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.ColorComboBackground.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorComboForeground.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorComboPlotArea.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupNumberFormats, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupBasicColorScheme, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(417, 453)
        Me.TableLayoutPanel1.TabIndex = 20
        '
        'PalGroupNumberFormats
        '
        Me.PalGroupNumberFormats.AutoSize = True
        Me.PalGroupNumberFormats.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupNumberFormats.Controls.Add(Me.TableLayoutPanel2)
        Me.PalGroupNumberFormats.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions1, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
        Me.PalGroupNumberFormats.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupNumberFormats.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupNumberFormats.Location = New System.Drawing.Point(0, 131)
        Me.PalGroupNumberFormats.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupNumberFormats.Name = "PalGroupNumberFormats"
        Me.PalGroupNumberFormats.Padding = New System.Windows.Forms.Padding(7, 8, 7, 10)
        Me.PalGroupNumberFormats.Size = New System.Drawing.Size(417, 150)
        Me.PalGroupNumberFormats.TabIndex = 31
        Me.PalGroupNumberFormats.Text = "Number Formats"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.NumFormatDimY, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.NumFormatDimX, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.NumFormatDimensionless, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelNumFormatDates, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelDimYNumFormat, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelDimXNumFormat, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelDimensionlessNumFormat, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.ComboDateFormat, 1, 3)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(9, 34)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 4
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(399, 104)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'NumFormatDimY
        '
        Me.NumFormatDimY.AllowCurrencyWhenApplicable = False
        Me.NumFormatDimY.CurrencyFormatAllowed = False
        Me.NumFormatDimY.CurrentExcelCellHasExcelNumberFormat = False
        Me.NumFormatDimY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NumFormatDimY.FormattingString = ""
        Me.NumFormatDimY.Location = New System.Drawing.Point(202, 55)
        Me.NumFormatDimY.Name = "NumFormatDimY"
        Me.NumFormatDimY.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.NumFormatDimY.Size = New System.Drawing.Size(194, 20)
        Me.NumFormatDimY.TabIndex = 29
        '
        'NumFormatDimX
        '
        Me.NumFormatDimX.AllowCurrencyWhenApplicable = False
        Me.NumFormatDimX.CurrencyFormatAllowed = False
        Me.NumFormatDimX.CurrentExcelCellHasExcelNumberFormat = False
        Me.NumFormatDimX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NumFormatDimX.FormattingString = ""
        Me.NumFormatDimX.Location = New System.Drawing.Point(202, 29)
        Me.NumFormatDimX.Name = "NumFormatDimX"
        Me.NumFormatDimX.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.NumFormatDimX.Size = New System.Drawing.Size(194, 20)
        Me.NumFormatDimX.TabIndex = 28
        '
        'NumFormatDimensionless
        '
        Me.NumFormatDimensionless.AllowCurrencyWhenApplicable = False
        Me.NumFormatDimensionless.CurrencyFormatAllowed = False
        Me.NumFormatDimensionless.CurrentExcelCellHasExcelNumberFormat = False
        Me.NumFormatDimensionless.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NumFormatDimensionless.FormattingString = ""
        Me.NumFormatDimensionless.Location = New System.Drawing.Point(202, 3)
        Me.NumFormatDimensionless.Name = "NumFormatDimensionless"
        Me.NumFormatDimensionless.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.NumFormatDimensionless.Size = New System.Drawing.Size(194, 20)
        Me.NumFormatDimensionless.TabIndex = 21
        '
        'LabelNumFormatDates
        '
        Me.LabelNumFormatDates.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelNumFormatDates.Location = New System.Drawing.Point(3, 84)
        Me.LabelNumFormatDates.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelNumFormatDates.Name = "LabelNumFormatDates"
        Me.LabelNumFormatDates.Size = New System.Drawing.Size(82, 13)
        Me.LabelNumFormatDates.TabIndex = 27
        Me.LabelNumFormatDates.Text = "Statistics (Dates)"
        '
        'LabelDimYNumFormat
        '
        Me.LabelDimYNumFormat.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelDimYNumFormat.Location = New System.Drawing.Point(3, 58)
        Me.LabelDimYNumFormat.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelDimYNumFormat.Name = "LabelDimYNumFormat"
        Me.LabelDimYNumFormat.Size = New System.Drawing.Size(87, 13)
        Me.LabelDimYNumFormat.TabIndex = 26
        Me.LabelDimYNumFormat.Text = "Statistics (Y Units)"
        '
        'LabelDimXNumFormat
        '
        Me.LabelDimXNumFormat.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelDimXNumFormat.Location = New System.Drawing.Point(3, 32)
        Me.LabelDimXNumFormat.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelDimXNumFormat.Name = "LabelDimXNumFormat"
        Me.LabelDimXNumFormat.Size = New System.Drawing.Size(87, 13)
        Me.LabelDimXNumFormat.TabIndex = 25
        Me.LabelDimXNumFormat.Text = "Statistics (X Units)"
        '
        'LabelDimensionlessNumFormat
        '
        Me.LabelDimensionlessNumFormat.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelDimensionlessNumFormat.Location = New System.Drawing.Point(3, 6)
        Me.LabelDimensionlessNumFormat.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelDimensionlessNumFormat.Name = "LabelDimensionlessNumFormat"
        Me.LabelDimensionlessNumFormat.Size = New System.Drawing.Size(91, 13)
        Me.LabelDimensionlessNumFormat.TabIndex = 18
        Me.LabelDimensionlessNumFormat.Text = "Statistics (Unitless)"
        '
        'ComboDateFormat
        '
        Me.ComboDateFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboDateFormat.Location = New System.Drawing.Point(202, 81)
        Me.ComboDateFormat.Name = "ComboDateFormat"
        Me.ComboDateFormat.Properties.AutoComplete = False
        Me.ComboDateFormat.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboDateFormat.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ComboDateFormat.SelectedEnum = Integer.MinValue
        Me.ComboDateFormat.Size = New System.Drawing.Size(194, 20)
        Me.ComboDateFormat.TabIndex = 23
        '
        'PalGroupBasicColorScheme
        '
        Me.PalGroupBasicColorScheme.AutoSize = True
        Me.PalGroupBasicColorScheme.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupBasicColorScheme.Controls.Add(Me.TableLayoutPanel3)
        Me.PalGroupBasicColorScheme.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions2, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
        Me.PalGroupBasicColorScheme.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupBasicColorScheme.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupBasicColorScheme.Location = New System.Drawing.Point(0, 5)
        Me.PalGroupBasicColorScheme.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupBasicColorScheme.Name = "PalGroupBasicColorScheme"
        Me.PalGroupBasicColorScheme.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupBasicColorScheme.Size = New System.Drawing.Size(417, 116)
        Me.PalGroupBasicColorScheme.TabIndex = 30
        Me.PalGroupBasicColorScheme.Text = "Basic Color Scheme"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.LabelPlotAreaColor, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.ColorComboBackground, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.ColorComboForeground, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelBackgroundColor, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelForegroundColor, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.ColorComboPlotArea, 1, 2)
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
        'LabelPlotAreaColor
        '
        Me.LabelPlotAreaColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelPlotAreaColor.Location = New System.Drawing.Point(3, 58)
        Me.LabelPlotAreaColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelPlotAreaColor.Name = "LabelPlotAreaColor"
        Me.LabelPlotAreaColor.Size = New System.Drawing.Size(44, 13)
        Me.LabelPlotAreaColor.TabIndex = 20
        Me.LabelPlotAreaColor.Text = "&Plot Area"
        '
        'ColorComboBackground
        '
        Me.ColorComboBackground.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorComboBackground.EditValue = System.Drawing.Color.Empty
        Me.ColorComboBackground.Location = New System.Drawing.Point(202, 29)
        Me.ColorComboBackground.Name = "ColorComboBackground"
        Me.ColorComboBackground.DefaultColor = System.Drawing.Color.Black
        Me.ColorComboBackground.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColorComboBackground.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColorComboBackground.Properties.ColorDialogOptions.AllowTransparency = False
        Me.ColorComboBackground.Properties.ShowSystemColors = False
        Me.ColorComboBackground.Properties.ShowWebColors = False
        Me.ColorComboBackground.SemitransparentDisplay = False
        Me.ColorComboBackground.Size = New System.Drawing.Size(194, 20)
        Me.ColorComboBackground.TabIndex = 19
        '
        'ColorComboForeground
        '
        Me.ColorComboForeground.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorComboForeground.EditValue = System.Drawing.Color.Empty
        Me.ColorComboForeground.Location = New System.Drawing.Point(202, 3)
        Me.ColorComboForeground.Name = "ColorComboForeground"
        Me.ColorComboForeground.DefaultColor = System.Drawing.Color.Black
        Me.ColorComboForeground.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColorComboForeground.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColorComboForeground.Properties.ColorDialogOptions.AllowTransparency = False
        Me.ColorComboForeground.Properties.ShowSystemColors = False
        Me.ColorComboForeground.Properties.ShowWebColors = False
        Me.ColorComboForeground.SemitransparentDisplay = False
        Me.ColorComboForeground.Size = New System.Drawing.Size(194, 20)
        Me.ColorComboForeground.TabIndex = 19
        '
        'LabelBackgroundColor
        '
        Me.LabelBackgroundColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelBackgroundColor.Location = New System.Drawing.Point(3, 32)
        Me.LabelBackgroundColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelBackgroundColor.Name = "LabelBackgroundColor"
        Me.LabelBackgroundColor.Size = New System.Drawing.Size(56, 13)
        Me.LabelBackgroundColor.TabIndex = 18
        Me.LabelBackgroundColor.Text = "&Background"
        '
        'LabelForegroundColor
        '
        Me.LabelForegroundColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelForegroundColor.Location = New System.Drawing.Point(3, 6)
        Me.LabelForegroundColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelForegroundColor.Name = "LabelForegroundColor"
        Me.LabelForegroundColor.Size = New System.Drawing.Size(56, 13)
        Me.LabelForegroundColor.TabIndex = 0
        Me.LabelForegroundColor.Text = "&Foreground"
        '
        'ColorComboPlotArea
        '
        Me.ColorComboPlotArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorComboPlotArea.EditValue = System.Drawing.Color.Empty
        Me.ColorComboPlotArea.Location = New System.Drawing.Point(202, 55)
        Me.ColorComboPlotArea.Name = "ColorComboPlotArea"
        Me.ColorComboPlotArea.DefaultColor = System.Drawing.Color.Black
        Me.ColorComboPlotArea.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColorComboPlotArea.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColorComboPlotArea.Properties.ColorDialogOptions.AllowTransparency = False
        Me.ColorComboPlotArea.Properties.ShowSystemColors = False
        Me.ColorComboPlotArea.Properties.ShowWebColors = False
        Me.ColorComboPlotArea.SemitransparentDisplay = False
        Me.ColorComboPlotArea.Size = New System.Drawing.Size(194, 20)
        Me.ColorComboPlotArea.TabIndex = 21
        '
        'OtherOptionsControl
        '
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "OtherOptionsControl"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupNumberFormats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupNumberFormats.ResumeLayout(False)
        Me.PalGroupNumberFormats.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.NumFormatDimY.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumFormatDimX.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumFormatDimensionless.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboDateFormat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupBasicColorScheme, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupBasicColorScheme.ResumeLayout(False)
        Me.PalGroupBasicColorScheme.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.ColorComboBackground.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorComboForeground.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorComboPlotArea.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel

    Friend WithEvents PalGroupBasicColorScheme As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ColorComboBackground As Galvator.DT.CoreUI.PalColorPicker
    Friend WithEvents ColorComboForeground As Galvator.DT.CoreUI.PalColorPicker
    Friend WithEvents LabelBackgroundColor As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents LabelForegroundColor As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalGroupNumberFormats As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelNumFormatDates As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents LabelDimYNumFormat As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents LabelDimXNumFormat As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents LabelDimensionlessNumFormat As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents ComboDateFormat As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents LabelPlotAreaColor As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents ColorComboPlotArea As Galvator.DT.CoreUI.PalColorPicker
    Friend WithEvents NumFormatDimY As NumFormatCombo
    Friend WithEvents NumFormatDimX As NumFormatCombo
    Friend WithEvents NumFormatDimensionless As NumFormatCombo
End Class
End Namespace
