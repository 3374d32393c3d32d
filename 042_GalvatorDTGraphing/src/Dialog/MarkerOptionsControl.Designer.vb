Imports Galvator.DT.CoreUI

Namespace Dialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MarkerOptionsControl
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
Private Sub InitializeComponent()
        Dim ButtonImageOptions1 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupMarkers = New Galvator.DT.CoreUI.PalGroupControl()
        Me.MarkerList = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.CheckDisplayMarkers = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.TextNumMarkedCurves = New Galvator.DT.CoreUI.PalTextEdit()
        Me.LabelNumMarkedCurves = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalGroupFormatting = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.ColorComboBackground = New Galvator.DT.CoreUI.PalColorPicker()
        Me.LabelFont = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.ColorComboText = New Galvator.DT.CoreUI.PalColorPicker()
        Me.LabelBackgroundColor = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelTextColor = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.FontSelectorMarker = New Galvator.DT.Graphing.Dialog.FontSelector()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupMarkers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupMarkers.SuspendLayout()
        CType(Me.MarkerList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckDisplayMarkers.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextNumMarkedCurves.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupFormatting.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.ColorComboBackground.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorComboText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FontSelectorMarker.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupMarkers, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckDisplayMarkers, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TextNumMarkedCurves, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelNumMarkedCurves, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupFormatting, 1, 4)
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
        'PalGroupMarkers
        '
        Me.PalGroupMarkers.Controls.Add(Me.MarkerList)
        Me.PalGroupMarkers.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupMarkers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupMarkers.Location = New System.Drawing.Point(0, 31)
        Me.PalGroupMarkers.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.PalGroupMarkers.Name = "PalGroupMarkers"
        Me.TableLayoutPanel1.SetRowSpan(Me.PalGroupMarkers, 3)
        Me.PalGroupMarkers.Size = New System.Drawing.Size(134, 228)
        Me.PalGroupMarkers.TabIndex = 36
        Me.PalGroupMarkers.Text = "Markers"
        '
        'MarkerList
        '
        Me.MarkerList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MarkerList.Location = New System.Drawing.Point(2, 20)
        Me.MarkerList.Name = "MarkerList"
        Me.MarkerList.Size = New System.Drawing.Size(130, 208)
        Me.MarkerList.TabIndex = 22
        '
        'CheckDisplayMarkers
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.CheckDisplayMarkers, 3)
        Me.CheckDisplayMarkers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckDisplayMarkers.Location = New System.Drawing.Point(0, 4)
        Me.CheckDisplayMarkers.Margin = New System.Windows.Forms.Padding(0, 4, 3, 3)
        Me.CheckDisplayMarkers.Name = "CheckDisplayMarkers"
        Me.CheckDisplayMarkers.Properties.Caption = "&Display Markers"
        Me.CheckDisplayMarkers.Size = New System.Drawing.Size(414, 19)
        Me.CheckDisplayMarkers.TabIndex = 28
        '
        'TextNumMarkedCurves
        '
        Me.TextNumMarkedCurves.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextNumMarkedCurves.Location = New System.Drawing.Point(281, 34)
        Me.TextNumMarkedCurves.Name = "TextNumMarkedCurves"
        Me.TextNumMarkedCurves.Size = New System.Drawing.Size(133, 20)
        Me.TextNumMarkedCurves.TabIndex = 34
        '
        'LabelNumMarkedCurves
        '
        Me.LabelNumMarkedCurves.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelNumMarkedCurves.Location = New System.Drawing.Point(139, 37)
        Me.LabelNumMarkedCurves.Margin = New System.Windows.Forms.Padding(0, 6, 3, 3)
        Me.LabelNumMarkedCurves.Name = "LabelNumMarkedCurves"
        Me.LabelNumMarkedCurves.Size = New System.Drawing.Size(83, 13)
        Me.LabelNumMarkedCurves.TabIndex = 32
        Me.LabelNumMarkedCurves.Text = "# &Marked Curves"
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
        Me.PalGroupFormatting.Location = New System.Drawing.Point(139, 67)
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
        Me.TableLayoutPanel3.Controls.Add(Me.ColorComboBackground, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelFont, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.ColorComboText, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelBackgroundColor, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelTextColor, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.FontSelectorMarker, 1, 2)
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
        'ColorComboBackground
        '
        Me.ColorComboBackground.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorComboBackground.EditValue = System.Drawing.Color.Empty
        Me.ColorComboBackground.Location = New System.Drawing.Point(133, 29)
        Me.ColorComboBackground.Name = "ColorComboBackground"
        Me.ColorComboBackground.DefaultColor = System.Drawing.Color.Black
        Me.ColorComboBackground.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColorComboBackground.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColorComboBackground.Properties.ColorDialogOptions.AllowTransparency = False
        Me.ColorComboBackground.Properties.ShowSystemColors = False
        Me.ColorComboBackground.Properties.ShowWebColors = False
        Me.ColorComboBackground.SemitransparentDisplay = False
        Me.ColorComboBackground.Size = New System.Drawing.Size(124, 20)
        Me.ColorComboBackground.TabIndex = 23
        '
        'LabelFont
        '
        Me.LabelFont.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelFont.Location = New System.Drawing.Point(3, 58)
        Me.LabelFont.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelFont.Name = "LabelFont"
        Me.LabelFont.Size = New System.Drawing.Size(22, 13)
        Me.LabelFont.TabIndex = 21
        Me.LabelFont.Text = "&Font"
        '
        'ColorComboText
        '
        Me.ColorComboText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorComboText.EditValue = System.Drawing.Color.Empty
        Me.ColorComboText.Location = New System.Drawing.Point(133, 3)
        Me.ColorComboText.Name = "ColorComboText"
        Me.ColorComboText.DefaultColor = System.Drawing.Color.Black
        Me.ColorComboText.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColorComboText.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColorComboText.Properties.ColorDialogOptions.AllowTransparency = False
        Me.ColorComboText.Properties.ShowSystemColors = False
        Me.ColorComboText.Properties.ShowWebColors = False
        Me.ColorComboText.SemitransparentDisplay = False
        Me.ColorComboText.Size = New System.Drawing.Size(124, 20)
        Me.ColorComboText.TabIndex = 20
        '
        'LabelBackgroundColor
        '
        Me.LabelBackgroundColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelBackgroundColor.Location = New System.Drawing.Point(3, 32)
        Me.LabelBackgroundColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelBackgroundColor.Name = "LabelBackgroundColor"
        Me.LabelBackgroundColor.Size = New System.Drawing.Size(84, 13)
        Me.LabelBackgroundColor.TabIndex = 18
        Me.LabelBackgroundColor.Text = "&Background Color"
        '
        'LabelTextColor
        '
        Me.LabelTextColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelTextColor.Location = New System.Drawing.Point(3, 6)
        Me.LabelTextColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelTextColor.Name = "LabelTextColor"
        Me.LabelTextColor.Size = New System.Drawing.Size(50, 13)
        Me.LabelTextColor.TabIndex = 0
        Me.LabelTextColor.Text = "&Text Color"
        '
        'FontSelectorMarker
        '
        Me.FontSelectorMarker.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FontSelectorMarker.EditValue = ""
        Me.FontSelectorMarker.Location = New System.Drawing.Point(133, 55)
        Me.FontSelectorMarker.Name = "FontSelectorMarker"
        Me.FontSelectorMarker.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.FontSelectorMarker.Size = New System.Drawing.Size(124, 20)
        Me.FontSelectorMarker.TabIndex = 22
        '
        'MarkerOptionsControl
        '
        Me.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Appearance.Options.UseFont = True
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "MarkerOptionsControl"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupMarkers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupMarkers.ResumeLayout(False)
        CType(Me.MarkerList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckDisplayMarkers.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextNumMarkedCurves.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupFormatting.ResumeLayout(False)
        Me.PalGroupFormatting.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.ColorComboBackground.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorComboText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FontSelectorMarker.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupFormatting As PalGroupControl
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelFont As PalTLPLabel
    Friend WithEvents ColorComboText As PalColorPicker
    Friend WithEvents LabelBackgroundColor As PalTLPLabel
    Friend WithEvents LabelTextColor As PalTLPLabel
    Friend WithEvents FontSelectorMarker As FontSelector
    Friend WithEvents CheckDisplayMarkers As PalTLPCheckEdit
    Friend WithEvents LabelNumMarkedCurves As PalTLPLabel
    Friend WithEvents ColorComboBackground As PalColorPicker
    Friend WithEvents TextNumMarkedCurves As PalTextEdit
    Friend WithEvents PalGroupMarkers As PalGroupControl
    Friend WithEvents MarkerList As DevExpress.XtraEditors.CheckedListBoxControl
End Class
End Namespace
