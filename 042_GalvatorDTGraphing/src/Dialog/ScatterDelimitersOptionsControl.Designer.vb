Namespace Dialog
Partial Friend Class ScatterDelimitersOptionsControl
    Inherits Galvator.DT.Graphing.Dialog.OptionsControl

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

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupFormatting As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ColorComboDelimiter As Galvator.DT.CoreUI.PalColorPicker
    Friend WithEvents FontSelectorDelimiter As Galvator.DT.Graphing.Dialog.FontSelector
    Friend WithEvents LabelFont As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents LabelColor As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents CheckBoxDisplayDelimiters As Galvator.DT.CoreUI.PalTLPCheckEdit

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GroupBoxButton1 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupFormatting = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.ColorComboDelimiter = New Galvator.DT.CoreUI.PalColorPicker()
        Me.FontSelectorDelimiter = New FontSelector()
        Me.LabelFont = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelColor = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.CheckBoxDisplayDelimiters = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.LabelNumDelimitedCurves = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.TextNumDelimitedCurves = New Galvator.DT.CoreUI.PalTextEdit()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupFormatting.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.ColorComboDelimiter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FontSelectorDelimiter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckBoxDisplayDelimiters.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextNumDelimitedCurves.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupFormatting, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxDisplayDelimiters, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelNumDelimitedCurves, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TextNumDelimitedCurves, 1, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(417, 453)
        Me.TableLayoutPanel1.TabIndex = 20
        '
        'PalGroupFormatting
        '
        Me.PalGroupFormatting.AutoSize = True
        Me.PalGroupFormatting.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.SetColumnSpan(Me.PalGroupFormatting, 2)
        Me.PalGroupFormatting.Controls.Add(Me.TableLayoutPanel3)
        Me.PalGroupFormatting.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Automatic", True, GroupBoxButton1, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
        Me.PalGroupFormatting.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFormatting.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupFormatting.Location = New System.Drawing.Point(0, 62)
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
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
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
        Me.LabelFont.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelFont.Location = New System.Drawing.Point(3, 32)
        Me.LabelFont.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelFont.Name = "LabelFont"
        Me.LabelFont.Size = New System.Drawing.Size(22, 13)
        Me.LabelFont.TabIndex = 18
        Me.LabelFont.Text = "&Font"
        '
        'LabelColor
        '
        Me.LabelColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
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
        'LabelNumDelimitedCurves
        '
        Me.LabelNumDelimitedCurves.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelNumDelimitedCurves.Location = New System.Drawing.Point(0, 32)
        Me.LabelNumDelimitedCurves.Margin = New System.Windows.Forms.Padding(0, 6, 3, 3)
        Me.LabelNumDelimitedCurves.Name = "LabelNumDelimitedCurves"
        Me.LabelNumDelimitedCurves.Size = New System.Drawing.Size(91, 13)
        Me.LabelNumDelimitedCurves.TabIndex = 32
        Me.LabelNumDelimitedCurves.Text = "# D&elimited Curves"
        '
        'TextNumDelimitedCurves
        '
        Me.TextNumDelimitedCurves.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextNumDelimitedCurves.Location = New System.Drawing.Point(211, 29)
        Me.TextNumDelimitedCurves.Name = "TextNumDelimitedCurves"
        Me.TextNumDelimitedCurves.Size = New System.Drawing.Size(203, 20)
        Me.TextNumDelimitedCurves.TabIndex = 33
        '
        'ScatterDelimitersOptionsControl
        '
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "ScatterDelimitersOptionsControl"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupFormatting.ResumeLayout(False)
        Me.PalGroupFormatting.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.ColorComboDelimiter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FontSelectorDelimiter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBoxDisplayDelimiters.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextNumDelimitedCurves.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelNumDelimitedCurves As CoreUI.PalTLPLabel
    Friend WithEvents TextNumDelimitedCurves As CoreUI.PalTextEdit
End Class
End Namespace
