Imports DevExpress.XtraEditors
Imports Galvator.DT.CoreUI
Namespace Dialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LegendOptionsControlSimple
    Inherits OptionsControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim ButtonImageOptions1 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupLegendOptions = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelLegendPosition = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.ComboLegendPosition = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.PalGroupFormatting = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.ColorComboLegend = New Galvator.DT.CoreUI.PalColorPicker()
        Me.FontSelectorLegend = New Galvator.DT.Graphing.Dialog.FontSelector()
        Me.LabelLegendFont = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelLegendColor = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.CheckBoxDisplayLegend = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupLegendOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupLegendOptions.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        CType(Me.ComboLegendPosition.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupFormatting.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.ColorComboLegend.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FontSelectorLegend.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckBoxDisplayLegend.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupLegendOptions, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupFormatting, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxDisplayLegend, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 6
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(417, 453)
        Me.TableLayoutPanel1.TabIndex = 21
        '
        'PalGroupLegendOptions
        '
        Me.PalGroupLegendOptions.AutoSize = True
        Me.PalGroupLegendOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.SetColumnSpan(Me.PalGroupLegendOptions, 4)
        Me.PalGroupLegendOptions.Controls.Add(Me.TableLayoutPanel4)
        Me.PalGroupLegendOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupLegendOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupLegendOptions.Location = New System.Drawing.Point(0, 32)
        Me.PalGroupLegendOptions.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupLegendOptions.Name = "PalGroupLegendOptions"
        Me.PalGroupLegendOptions.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupLegendOptions.Size = New System.Drawing.Size(417, 61)
        Me.PalGroupLegendOptions.TabIndex = 44
        Me.PalGroupLegendOptions.Text = "Legend Options"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.AutoSize = True
        Me.TableLayoutPanel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.LabelLegendPosition, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.ComboLegendPosition, 1, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(9, 31)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(399, 26)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'LabelLegendPosition
        '
        Me.LabelLegendPosition.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelLegendPosition.Location = New System.Drawing.Point(3, 6)
        Me.LabelLegendPosition.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelLegendPosition.Name = "LabelLegendPosition"
        Me.LabelLegendPosition.Size = New System.Drawing.Size(49, 13)
        Me.LabelLegendPosition.TabIndex = 31
        Me.LabelLegendPosition.Text = "&Placement"
        '
        'ComboLegendPosition
        '
        Me.ComboLegendPosition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboLegendPosition.Location = New System.Drawing.Point(202, 3)
        Me.ComboLegendPosition.Name = "ComboLegendPosition"
        Me.ComboLegendPosition.Properties.AutoComplete = False
        Me.ComboLegendPosition.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboLegendPosition.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ComboLegendPosition.SelectedEnum = -2147483648
        Me.ComboLegendPosition.Size = New System.Drawing.Size(194, 20)
        Me.ComboLegendPosition.TabIndex = 32
        '
        'PalGroupFormatting
        '
        Me.PalGroupFormatting.AutoSize = True
        Me.PalGroupFormatting.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.SetColumnSpan(Me.PalGroupFormatting, 2)
        Me.PalGroupFormatting.Controls.Add(Me.TableLayoutPanel3)
        Me.PalGroupFormatting.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions1, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
        Me.PalGroupFormatting.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFormatting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupFormatting.Location = New System.Drawing.Point(0, 103)
        Me.PalGroupFormatting.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupFormatting.Name = "PalGroupFormatting"
        Me.PalGroupFormatting.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupFormatting.Size = New System.Drawing.Size(417, 87)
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
        Me.TableLayoutPanel3.Controls.Add(Me.ColorComboLegend, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.FontSelectorLegend, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelLegendFont, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelLegendColor, 0, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 31)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(399, 52)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'ColorComboLegend
        '
        Me.ColorComboLegend.DefaultColor = System.Drawing.Color.Black
        Me.ColorComboLegend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorComboLegend.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ColorComboLegend.Location = New System.Drawing.Point(202, 3)
        Me.ColorComboLegend.Name = "ColorComboLegend"
        Me.ColorComboLegend.Properties.AutomaticColor = System.Drawing.Color.Black
        Me.ColorComboLegend.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColorComboLegend.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColorComboLegend.Properties.ColorDialogOptions.AllowTransparency = False
        Me.ColorComboLegend.Properties.ShowSystemColors = False
        Me.ColorComboLegend.Properties.ShowWebColors = False
        Me.ColorComboLegend.SemitransparentDisplay = False
        Me.ColorComboLegend.Size = New System.Drawing.Size(194, 20)
        Me.ColorComboLegend.TabIndex = 20
        '
        'FontSelectorLegend
        '
        Me.FontSelectorLegend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FontSelectorLegend.EditValue = ""
        Me.FontSelectorLegend.Location = New System.Drawing.Point(202, 29)
        Me.FontSelectorLegend.Name = "FontSelectorLegend"
        Me.FontSelectorLegend.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.FontSelectorLegend.Size = New System.Drawing.Size(194, 20)
        Me.FontSelectorLegend.TabIndex = 20
        '
        'LabelLegendFont
        '
        Me.LabelLegendFont.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelLegendFont.Location = New System.Drawing.Point(3, 32)
        Me.LabelLegendFont.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelLegendFont.Name = "LabelLegendFont"
        Me.LabelLegendFont.Size = New System.Drawing.Size(22, 13)
        Me.LabelLegendFont.TabIndex = 18
        Me.LabelLegendFont.Text = "&Font"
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
        'CheckBoxDisplayLegend
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.CheckBoxDisplayLegend, 2)
        Me.CheckBoxDisplayLegend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckBoxDisplayLegend.Location = New System.Drawing.Point(0, 4)
        Me.CheckBoxDisplayLegend.Margin = New System.Windows.Forms.Padding(0, 4, 3, 3)
        Me.CheckBoxDisplayLegend.Name = "CheckBoxDisplayLegend"
        Me.CheckBoxDisplayLegend.Properties.Caption = "&Display Legend"
        Me.CheckBoxDisplayLegend.Size = New System.Drawing.Size(414, 20)
        Me.CheckBoxDisplayLegend.TabIndex = 28
        '
        'LegendOptionsControlSimple
        '
        Me.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Appearance.Options.UseFont = True
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "LegendOptionsControlSimple"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupLegendOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupLegendOptions.ResumeLayout(False)
        Me.PalGroupLegendOptions.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        CType(Me.ComboLegendPosition.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupFormatting.ResumeLayout(False)
        Me.PalGroupFormatting.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.ColorComboLegend.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FontSelectorLegend.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBoxDisplayLegend.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupFormatting As PalGroupControl
    Friend WithEvents TableLayoutPanel3 As Windows.Forms.TableLayoutPanel
    Friend WithEvents ColorComboLegend As PalColorPicker
    Friend WithEvents FontSelectorLegend As FontSelector
    Friend WithEvents LabelLegendFont As PalTLPLabel
    Friend WithEvents LabelLegendColor As PalTLPLabel
    Friend WithEvents CheckBoxDisplayLegend As PalTLPCheckEdit
    Friend WithEvents LabelLegendPosition As PalTLPLabel
    Friend WithEvents ComboLegendPosition As PalEnumCombo
    Friend WithEvents PalGroupLegendOptions As PalGroupControl
    Friend WithEvents TableLayoutPanel4 As Windows.Forms.TableLayoutPanel
End Class
End Namespace
