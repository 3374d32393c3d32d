Namespace Dialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LegendOptionsControlTabular
    Inherits OptionsControl

    'Form overrides dispose to clean up the component list.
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
        Me.PalGroupLegendOptions = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.ComboLegendPosition = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.LabelConfidenceLevel = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.ComboLegendView = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.LabelLegendPosition = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.TextConfidenceLevel = New Galvator.DT.CoreUI.PalTextEdit()
        Me.LabelView = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.CheckBoxDisplayLegend = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupStatisticsTable = New Galvator.DT.CoreUI.PalGroupControl()
        Me.StatisticsList = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.PalGroupFormatting = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.FontSelectorLegend = New Galvator.DT.Graphing.Dialog.FontSelector()
        Me.LabelTableFont = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.ColorComboLegend = New Galvator.DT.CoreUI.PalColorPicker()
        Me.LabelLegendFont = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelLegendColor = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.FontSelectorTable = New Galvator.DT.Graphing.Dialog.FontSelector()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupLegendOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupLegendOptions.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        CType(Me.ComboLegendPosition.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboLegendView.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextConfidenceLevel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckBoxDisplayLegend.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.PalGroupStatisticsTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupStatisticsTable.SuspendLayout()
        CType(Me.StatisticsList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupFormatting.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.FontSelectorLegend.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorComboLegend.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FontSelectorTable.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupLegendOptions, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxDisplayLegend, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 0, 4)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(417, 453)
        Me.TableLayoutPanel1.TabIndex = 22
        '
        'PalGroupLegendOptions
        '
        Me.PalGroupLegendOptions.AutoSize = True
        Me.PalGroupLegendOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.SetColumnSpan(Me.PalGroupLegendOptions, 4)
        Me.PalGroupLegendOptions.Controls.Add(Me.TableLayoutPanel4)
        Me.PalGroupLegendOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupLegendOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupLegendOptions.Location = New System.Drawing.Point(0, 31)
        Me.PalGroupLegendOptions.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupLegendOptions.Name = "PalGroupLegendOptions"
        Me.PalGroupLegendOptions.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupLegendOptions.Size = New System.Drawing.Size(417, 110)
        Me.PalGroupLegendOptions.TabIndex = 43
        Me.PalGroupLegendOptions.Text = "Legend Options"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.AutoSize = True
        Me.TableLayoutPanel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.ComboLegendPosition, 1, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.LabelConfidenceLevel, 0, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.ComboLegendView, 1, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.LabelLegendPosition, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.TextConfidenceLevel, 1, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.LabelView, 0, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 3
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(399, 78)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'ComboLegendPosition
        '
        Me.ComboLegendPosition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboLegendPosition.Location = New System.Drawing.Point(202, 29)
        Me.ComboLegendPosition.Name = "ComboLegendPosition"
        Me.ComboLegendPosition.Properties.AutoComplete = False
        Me.ComboLegendPosition.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboLegendPosition.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ComboLegendPosition.SelectedEnum = Integer.MinValue
        Me.ComboLegendPosition.Size = New System.Drawing.Size(194, 20)
        Me.ComboLegendPosition.TabIndex = 41
        '
        'LabelConfidenceLevel
        '
        Me.LabelConfidenceLevel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelConfidenceLevel.Location = New System.Drawing.Point(3, 58)
        Me.LabelConfidenceLevel.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelConfidenceLevel.Name = "LabelConfidenceLevel"
        Me.LabelConfidenceLevel.Size = New System.Drawing.Size(82, 13)
        Me.LabelConfidenceLevel.TabIndex = 39
        Me.LabelConfidenceLevel.Text = "C&onfidence Level"
        '
        'ComboLegendView
        '
        Me.ComboLegendView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboLegendView.Location = New System.Drawing.Point(202, 3)
        Me.ComboLegendView.Name = "ComboLegendView"
        Me.ComboLegendView.Properties.AutoComplete = False
        Me.ComboLegendView.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboLegendView.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ComboLegendView.SelectedEnum = Integer.MinValue
        Me.ComboLegendView.Size = New System.Drawing.Size(194, 20)
        Me.ComboLegendView.TabIndex = 40
        '
        'LabelLegendPosition
        '
        Me.LabelLegendPosition.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelLegendPosition.Location = New System.Drawing.Point(3, 32)
        Me.LabelLegendPosition.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelLegendPosition.Name = "LabelLegendPosition"
        Me.LabelLegendPosition.Size = New System.Drawing.Size(49, 13)
        Me.LabelLegendPosition.TabIndex = 38
        Me.LabelLegendPosition.Text = "&Placement"
        '
        'TextConfidenceLevel
        '
        Me.TextConfidenceLevel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextConfidenceLevel.Location = New System.Drawing.Point(202, 55)
        Me.TextConfidenceLevel.Name = "TextConfidenceLevel"
        Me.TextConfidenceLevel.Size = New System.Drawing.Size(194, 20)
        Me.TextConfidenceLevel.TabIndex = 34
        '
        'LabelView
        '
        Me.LabelView.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelView.Location = New System.Drawing.Point(3, 6)
        Me.LabelView.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelView.Name = "LabelView"
        Me.LabelView.Size = New System.Drawing.Size(22, 13)
        Me.LabelView.TabIndex = 37
        Me.LabelView.Text = "&View"
        '
        'CheckBoxDisplayLegend
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.CheckBoxDisplayLegend, 4)
        Me.CheckBoxDisplayLegend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckBoxDisplayLegend.Location = New System.Drawing.Point(0, 4)
        Me.CheckBoxDisplayLegend.Margin = New System.Windows.Forms.Padding(0, 4, 3, 3)
        Me.CheckBoxDisplayLegend.Name = "CheckBoxDisplayLegend"
        Me.CheckBoxDisplayLegend.Properties.Caption = "&Display Legend"
        Me.CheckBoxDisplayLegend.Size = New System.Drawing.Size(414, 19)
        Me.CheckBoxDisplayLegend.TabIndex = 28
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel1.SetColumnSpan(Me.TableLayoutPanel2, 4)
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.PalGroupStatisticsTable, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.PalGroupFormatting, 1, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 151)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(417, 270)
        Me.TableLayoutPanel2.TabIndex = 42
        '
        'PalGroupStatisticsTable
        '
        Me.PalGroupStatisticsTable.Controls.Add(Me.StatisticsList)
        Me.PalGroupStatisticsTable.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions1, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
        Me.PalGroupStatisticsTable.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupStatisticsTable.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupStatisticsTable.Location = New System.Drawing.Point(0, 0)
        Me.PalGroupStatisticsTable.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.PalGroupStatisticsTable.Name = "PalGroupStatisticsTable"
        Me.TableLayoutPanel2.SetRowSpan(Me.PalGroupStatisticsTable, 2)
        Me.PalGroupStatisticsTable.Size = New System.Drawing.Size(134, 270)
        Me.PalGroupStatisticsTable.TabIndex = 36
        Me.PalGroupStatisticsTable.Text = "Statistics"
        '
        'StatisticsList
        '
        Me.StatisticsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatisticsList.Location = New System.Drawing.Point(2, 26)
        Me.StatisticsList.Name = "StatisticsList"
        Me.StatisticsList.Size = New System.Drawing.Size(130, 242)
        Me.StatisticsList.TabIndex = 22
        '
        'PalGroupFormatting
        '
        Me.PalGroupFormatting.AutoSize = True
        Me.PalGroupFormatting.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupFormatting.Controls.Add(Me.TableLayoutPanel3)
        Me.PalGroupFormatting.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions2, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
        Me.PalGroupFormatting.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFormatting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupFormatting.Location = New System.Drawing.Point(139, 0)
        Me.PalGroupFormatting.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupFormatting.Name = "PalGroupFormatting"
        Me.PalGroupFormatting.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupFormatting.Size = New System.Drawing.Size(278, 116)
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
        Me.TableLayoutPanel3.Controls.Add(Me.FontSelectorLegend, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelTableFont, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.ColorComboLegend, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelLegendFont, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelLegendColor, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.FontSelectorTable, 1, 2)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 34)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 3
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(260, 78)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'FontSelectorLegend
        '
        Me.FontSelectorLegend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FontSelectorLegend.EditValue = ""
        Me.FontSelectorLegend.Location = New System.Drawing.Point(133, 29)
        Me.FontSelectorLegend.Name = "FontSelectorLegend"
        Me.FontSelectorLegend.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.FontSelectorLegend.Size = New System.Drawing.Size(124, 20)
        Me.FontSelectorLegend.TabIndex = 23
        '
        'LabelTableFont
        '
        Me.LabelTableFont.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelTableFont.Location = New System.Drawing.Point(3, 58)
        Me.LabelTableFont.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelTableFont.Name = "LabelTableFont"
        Me.LabelTableFont.Size = New System.Drawing.Size(51, 13)
        Me.LabelTableFont.TabIndex = 21
        Me.LabelTableFont.Text = "&Table Font"
        '
        'ColorComboLegend
        '
        Me.ColorComboLegend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorComboLegend.EditValue = System.Drawing.Color.Empty
        Me.ColorComboLegend.Location = New System.Drawing.Point(133, 3)
        Me.ColorComboLegend.Name = "ColorComboLegend"
        Me.ColorComboLegend.DefaultColor = System.Drawing.Color.Black
        Me.ColorComboLegend.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColorComboLegend.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColorComboLegend.Properties.ColorDialogOptions.AllowTransparency = False
        Me.ColorComboLegend.Properties.ShowSystemColors = False
        Me.ColorComboLegend.Properties.ShowWebColors = False
        Me.ColorComboLegend.SemitransparentDisplay = False
        Me.ColorComboLegend.Size = New System.Drawing.Size(124, 20)
        Me.ColorComboLegend.TabIndex = 20
        '
        'LabelLegendFont
        '
        Me.LabelLegendFont.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelLegendFont.Location = New System.Drawing.Point(3, 32)
        Me.LabelLegendFont.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelLegendFont.Name = "LabelLegendFont"
        Me.LabelLegendFont.Size = New System.Drawing.Size(50, 13)
        Me.LabelLegendFont.TabIndex = 18
        Me.LabelLegendFont.Text = "&Label Font"
        '
        'LabelLegendColor
        '
        Me.LabelLegendColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelLegendColor.Location = New System.Drawing.Point(3, 6)
        Me.LabelLegendColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelLegendColor.Name = "LabelLegendColor"
        Me.LabelLegendColor.Size = New System.Drawing.Size(25, 13)
        Me.LabelLegendColor.TabIndex = 0
        Me.LabelLegendColor.Text = "&Color"
        '
        'FontSelectorTable
        '
        Me.FontSelectorTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FontSelectorTable.EditValue = ""
        Me.FontSelectorTable.Location = New System.Drawing.Point(133, 55)
        Me.FontSelectorTable.Name = "FontSelectorTable"
        Me.FontSelectorTable.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.FontSelectorTable.Size = New System.Drawing.Size(124, 20)
        Me.FontSelectorTable.TabIndex = 22
        '
        'LegendOptionsControlTabular
        '
        Me.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Appearance.Options.UseFont = True
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "LegendOptionsControlTabular"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupLegendOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupLegendOptions.ResumeLayout(False)
        Me.PalGroupLegendOptions.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        CType(Me.ComboLegendPosition.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboLegendView.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextConfidenceLevel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBoxDisplayLegend.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.PalGroupStatisticsTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupStatisticsTable.ResumeLayout(False)
        CType(Me.StatisticsList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupFormatting.ResumeLayout(False)
        Me.PalGroupFormatting.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.FontSelectorLegend.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorComboLegend.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FontSelectorTable.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupStatisticsTable As CoreUI.PalGroupControl
    Friend WithEvents StatisticsList As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents CheckBoxDisplayLegend As CoreUI.PalTLPCheckEdit
    Friend WithEvents TextConfidenceLevel As CoreUI.PalTextEdit
    Friend WithEvents PalGroupFormatting As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelTableFont As CoreUI.PalTLPLabel
    Friend WithEvents ColorComboLegend As CoreUI.PalColorPicker
    Friend WithEvents LabelLegendFont As CoreUI.PalTLPLabel
    Friend WithEvents LabelLegendColor As CoreUI.PalTLPLabel
    Friend WithEvents FontSelectorTable As FontSelector
    Friend WithEvents LabelConfidenceLevel As CoreUI.PalTLPLabel
    Friend WithEvents LabelLegendPosition As CoreUI.PalTLPLabel
    Friend WithEvents LabelView As CoreUI.PalTLPLabel
    Friend WithEvents ComboLegendPosition As CoreUI.PalEnumCombo
    Friend WithEvents ComboLegendView As CoreUI.PalEnumCombo
    Friend WithEvents FontSelectorLegend As FontSelector
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents PalGroupLegendOptions As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel4 As TableLayoutPanel
End Class
End Namespace
