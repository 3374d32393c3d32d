Imports Galvator.DT.CoreUI

Namespace Dialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DistributionDelimitersOptionsControl
    Inherits Galvator.DT.Graphing.Dialog.OptionsControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupFormatting As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelFont As PalTLPLabel
    Friend WithEvents LabelColor As PalTLPLabel
    Friend WithEvents CheckBoxDisplayDelimiters As PalTLPCheckEdit
    Friend WithEvents LabelShading As PalTLPLabel
    Friend WithEvents LabelNumDelimitedCurves As PalTLPLabel
    Friend WithEvents TextNumDelimitedCurves As PalTextEdit
    Friend WithEvents ColorComboDelimiter As PalColorPicker
    Friend WithEvents FontSelectorDelimiter As FontSelector
    Friend WithEvents PalGroupDelimiterOptions As PalGroupControl
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ComboShading As PalEnumCombo

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ButtonImageOptions1 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.PalGroupDelimiterOptions = New Galvator.DT.CoreUI.PalGroupControl
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.ComboShading = New Galvator.DT.CoreUI.PalEnumCombo
        Me.TextNumDelimitedCurves = New Galvator.DT.CoreUI.PalTextEdit
        Me.LabelShading = New Galvator.DT.CoreUI.PalTLPLabel
        Me.LabelNumDelimitedCurves = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalGroupFormatting = New Galvator.DT.CoreUI.PalGroupControl
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel
        Me.ColorComboDelimiter = New Galvator.DT.CoreUI.PalColorPicker
        Me.FontSelectorDelimiter = New Galvator.DT.Graphing.Dialog.FontSelector
        Me.LabelFont = New Galvator.DT.CoreUI.PalTLPLabel
        Me.LabelColor = New Galvator.DT.CoreUI.PalTLPLabel
        Me.CheckBoxDisplayDelimiters = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupDelimiterOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupDelimiterOptions.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.ComboShading.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextNumDelimitedCurves.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupFormatting.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.ColorComboDelimiter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FontSelectorDelimiter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckBoxDisplayDelimiters.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupDelimiterOptions, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupFormatting, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxDisplayDelimiters, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(417, 453)
        Me.TableLayoutPanel1.TabIndex = 19
        '
        'PalGroupDelimiterOptions
        '
        Me.PalGroupDelimiterOptions.AutoSize = True
        Me.PalGroupDelimiterOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.SetColumnSpan(Me.PalGroupDelimiterOptions, 2)
        Me.PalGroupDelimiterOptions.Controls.Add(Me.TableLayoutPanel2)
        Me.PalGroupDelimiterOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupDelimiterOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupDelimiterOptions.Location = New System.Drawing.Point(0, 31)
        Me.PalGroupDelimiterOptions.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupDelimiterOptions.Name = "PalGroupDelimiterOptions"
        Me.PalGroupDelimiterOptions.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupDelimiterOptions.Size = New System.Drawing.Size(417, 84)
        Me.PalGroupDelimiterOptions.TabIndex = 36
        Me.PalGroupDelimiterOptions.Text = "Delimiter Options"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.ComboShading, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.TextNumDelimitedCurves, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelShading, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelNumDelimitedCurves, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(399, 52)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'ComboShading
        '
        Me.ComboShading.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboShading.Location = New System.Drawing.Point(202, 29)
        Me.ComboShading.Name = "ComboShading"
        Me.ComboShading.Properties.AutoComplete = False
        Me.ComboShading.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboShading.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ComboShading.SelectedEnum = Int32.MinValue
        Me.ComboShading.Size = New System.Drawing.Size(194, 20)
        Me.ComboShading.TabIndex = 34
        '
        'TextNumDelimitedCurves
        '
        Me.TextNumDelimitedCurves.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextNumDelimitedCurves.Location = New System.Drawing.Point(202, 3)
        Me.TextNumDelimitedCurves.Name = "TextNumDelimitedCurves"
        Me.TextNumDelimitedCurves.Size = New System.Drawing.Size(194, 20)
        Me.TextNumDelimitedCurves.TabIndex = 33
        '
        'LabelShading
        '
        Me.LabelShading.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelShading.Location = New System.Drawing.Point(3, 32)
        Me.LabelShading.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelShading.Name = "LabelShading"
        Me.LabelShading.Size = New System.Drawing.Size(38, 13)
        Me.LabelShading.TabIndex = 31
        Me.LabelShading.Text = "&Shading"
        '
        'LabelNumDelimitedCurves
        '
        Me.LabelNumDelimitedCurves.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelNumDelimitedCurves.Location = New System.Drawing.Point(3, 6)
        Me.LabelNumDelimitedCurves.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelNumDelimitedCurves.Name = "LabelNumDelimitedCurves"
        Me.LabelNumDelimitedCurves.Size = New System.Drawing.Size(91, 13)
        Me.LabelNumDelimitedCurves.TabIndex = 32
        Me.LabelNumDelimitedCurves.Text = "# D&elimited Curves"
        '
        'PalGroupFormatting
        '
        Me.PalGroupFormatting.AutoSize = True
        Me.PalGroupFormatting.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.SetColumnSpan(Me.PalGroupFormatting, 2)
        Me.PalGroupFormatting.Controls.Add(Me.TableLayoutPanel3)
        Me.PalGroupFormatting.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, ButtonImageOptions1, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
        Me.PalGroupFormatting.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFormatting.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupFormatting.Location = New System.Drawing.Point(0, 125)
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
        Me.TableLayoutPanel3.Controls.Add(Me.ColorComboDelimiter, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.FontSelectorDelimiter, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelFont, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelColor, 0, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 34)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(399, 52)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'ColorComboDelimiter
        '
        Me.ColorComboDelimiter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorComboDelimiter.EditValue = System.Drawing.Color.Empty
        Me.ColorComboDelimiter.Location = New System.Drawing.Point(202, 3)
        Me.ColorComboDelimiter.Name = "ColorComboDelimiter"
        Me.ColorComboDelimiter.DefaultColor = System.Drawing.Color.Black
        Me.ColorComboDelimiter.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColorComboDelimiter.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColorComboDelimiter.Properties.ColorDialogOptions.AllowTransparency = False
        Me.ColorComboDelimiter.Properties.ShowSystemColors = False
        Me.ColorComboDelimiter.Properties.ShowWebColors = False
        Me.ColorComboDelimiter.SemitransparentDisplay = False
        Me.ColorComboDelimiter.Size = New System.Drawing.Size(194, 20)
        Me.ColorComboDelimiter.TabIndex = 20
        '
        'FontSelectorDelimiter
        '
        Me.FontSelectorDelimiter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FontSelectorDelimiter.EditValue = ""
        Me.FontSelectorDelimiter.Location = New System.Drawing.Point(202, 29)
        Me.FontSelectorDelimiter.Name = "FontSelectorDelimiter"
        Me.FontSelectorDelimiter.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.FontSelectorDelimiter.Size = New System.Drawing.Size(194, 20)
        Me.FontSelectorDelimiter.TabIndex = 20
        '
        'LabelFont
        '
        Me.LabelFont.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelFont.Location = New System.Drawing.Point(3, 32)
        Me.LabelFont.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelFont.Name = "LabelFont"
        Me.LabelFont.Size = New System.Drawing.Size(22, 13)
        Me.LabelFont.TabIndex = 18
        Me.LabelFont.Text = "&Font"
        '
        'LabelColor
        '
        Me.LabelColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelColor.Location = New System.Drawing.Point(3, 6)
        Me.LabelColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelColor.Name = "LabelColor"
        Me.LabelColor.Size = New System.Drawing.Size(25, 13)
        Me.LabelColor.TabIndex = 0
        Me.LabelColor.Text = "&Color"
        '
        'CheckBoxDisplayDelimiters
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.CheckBoxDisplayDelimiters, 2)
        Me.CheckBoxDisplayDelimiters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckBoxDisplayDelimiters.Location = New System.Drawing.Point(0, 4)
        Me.CheckBoxDisplayDelimiters.Margin = New System.Windows.Forms.Padding(0, 4, 3, 3)
        Me.CheckBoxDisplayDelimiters.Name = "CheckBoxDisplayDelimiters"
        Me.CheckBoxDisplayDelimiters.Properties.Caption = "&Display Delimiters"
        Me.CheckBoxDisplayDelimiters.Size = New System.Drawing.Size(414, 19)
        Me.CheckBoxDisplayDelimiters.TabIndex = 28
        '
        'DistributionDelimitersOptionsControl
        '
        Me.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Appearance.Options.UseFont = True
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "DistributionDelimitersOptionsControl"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupDelimiterOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupDelimiterOptions.ResumeLayout(False)
        Me.PalGroupDelimiterOptions.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.ComboShading.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextNumDelimitedCurves.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupFormatting.ResumeLayout(False)
        Me.PalGroupFormatting.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.ColorComboDelimiter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FontSelectorDelimiter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBoxDisplayDelimiters.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
