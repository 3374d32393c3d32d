Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports Galvator.DT.CoreUI
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraTab

Namespace Dialog
Partial Class CurveOptionsControl
    Inherits OptionsControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <DebuggerStepThrough()> _
  Private Sub InitializeComponent()
        Dim ButtonImageOptions1 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        Dim ButtonImageOptions2 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupFormatting = New PalGroupControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.FillStyleComboComplementary = New FillStyleCombo()
        Me.LabelFillStyleComplementary = New PalTLPLabel()
        Me.ColorComboComplementary = New PalColorPicker()
        Me.LabelColorComplementary = New PalTLPLabel()
        Me.FillStyleComboCurve = New FillStyleCombo()
        Me.ColorComboCurve = New PalColorPicker()
        Me.LabelCurveStyle = New PalTLPLabel()
        Me.LabelColor = New PalTLPLabel()
        Me.LabelFillStyle = New PalTLPLabel()
        Me.ComboBoxCurveStyle = New PalEnumCombo()
        Me.LabelLineStyle = New PalTLPLabel()
        Me.LineStyleComboCurve = New LineStyleCombo()
        Me.LabelInterpolation = New PalTLPLabel()
        Me.LabelPointStyle = New PalTLPLabel()
        Me.CheckBoxCurveColorSemitransparent = New PalTLPCheckEdit()
        Me.ComboBoxPointStyle = New PointStyleCombo()
        Me.ComboBoxInterpolation = New PalEnumCombo()
        Me.PalGroupCurves = New PalGroupControl()
        Me.DXListBoxCurves = New ListBoxControl()
        Me.LabelDescription = New PalTLPLabel()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupFormatting.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.FillStyleComboComplementary.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorComboComplementary.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FillStyleComboCurve.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorComboCurve.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxCurveStyle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineStyleComboCurve.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckBoxCurveColorSemitransparent.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxPointStyle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComboBoxInterpolation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupCurves.SuspendLayout()
        CType(Me.DXListBoxCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33332!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupFormatting, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupCurves, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelDescription, 2, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(417, 453)
        Me.TableLayoutPanel1.TabIndex = 22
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
        Me.PalGroupFormatting.Location = New System.Drawing.Point(142, 37)
        Me.PalGroupFormatting.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupFormatting.Name = "PalGroupFormatting"
        Me.PalGroupFormatting.Padding = New System.Windows.Forms.Padding(7, 8, 7, 2)
        Me.PalGroupFormatting.Size = New System.Drawing.Size(275, 270)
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
        Me.TableLayoutPanel3.Controls.Add(Me.FillStyleComboComplementary, 1, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelFillStyleComplementary, 0, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.ColorComboComplementary, 1, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelColorComplementary, 0, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.FillStyleComboCurve, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.ColorComboCurve, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelCurveStyle, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelColor, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelFillStyle, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.ComboBoxCurveStyle, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelLineStyle, 0, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.LineStyleComboCurve, 1, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelInterpolation, 0, 6)
        Me.TableLayoutPanel3.Controls.Add(Me.LabelPointStyle, 0, 8)
        Me.TableLayoutPanel3.Controls.Add(Me.CheckBoxCurveColorSemitransparent, 1, 7)
        Me.TableLayoutPanel3.Controls.Add(Me.ComboBoxPointStyle, 1, 8)
        Me.TableLayoutPanel3.Controls.Add(Me.ComboBoxInterpolation, 1, 6)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(9, 31)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 9
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(257, 235)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'FillStyleComboComplementary
        '
        Me.FillStyleComboComplementary.BackgroundColor = System.Drawing.Color.Snow
        Me.FillStyleComboComplementary.CurveColor = System.Drawing.Color.Blue
        Me.FillStyleComboComplementary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FillStyleComboComplementary.FadeColor = System.Drawing.Color.Black
        Me.FillStyleComboComplementary.Location = New System.Drawing.Point(131, 107)
        Me.FillStyleComboComplementary.Name = "FillStyleComboComplementary"
        Me.FillStyleComboComplementary.Properties.AutoComplete = False
        Me.FillStyleComboComplementary.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FillStyleComboComplementary.Size = New System.Drawing.Size(123, 20)
        Me.FillStyleComboComplementary.TabIndex = 31
        Me.FillStyleComboComplementary.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        '
        'LabelFillStyleComplementary
        '
        Me.LabelFillStyleComplementary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelFillStyleComplementary.Location = New System.Drawing.Point(3, 110)
        Me.LabelFillStyleComplementary.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelFillStyleComplementary.Name = "LabelFillStyleComplementary"
        Me.LabelFillStyleComplementary.Size = New System.Drawing.Size(117, 13)
        Me.LabelFillStyleComplementary.TabIndex = 30
        Me.LabelFillStyleComplementary.Text = "Complementary Fill Style"
        '
        'ColorComboComplementary
        '
        Me.ColorComboComplementary.DefaultColor = System.Drawing.Color.Black
        Me.ColorComboComplementary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorComboComplementary.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ColorComboComplementary.Location = New System.Drawing.Point(131, 81)
        Me.ColorComboComplementary.Name = "ColorComboComplementary"
        Me.ColorComboComplementary.Properties.AutomaticColor = System.Drawing.Color.Black
        Me.ColorComboComplementary.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColorComboComplementary.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColorComboComplementary.Properties.ColorDialogOptions.AllowTransparency = False
        Me.ColorComboComplementary.Properties.ShowSystemColors = False
        Me.ColorComboComplementary.Properties.ShowWebColors = False
        Me.ColorComboComplementary.SemitransparentDisplay = False
        Me.ColorComboComplementary.Size = New System.Drawing.Size(123, 20)
        Me.ColorComboComplementary.TabIndex = 29
        Me.ColorComboComplementary.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        '
        'LabelColorComplementary
        '
        Me.LabelColorComplementary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelColorComplementary.Location = New System.Drawing.Point(3, 84)
        Me.LabelColorComplementary.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelColorComplementary.Name = "LabelColorComplementary"
        Me.LabelColorComplementary.Size = New System.Drawing.Size(103, 13)
        Me.LabelColorComplementary.TabIndex = 28
        Me.LabelColorComplementary.Text = "Complementary Color"
        '
        'FillStyleComboCurve
        '
        Me.FillStyleComboCurve.BackgroundColor = System.Drawing.Color.Snow
        Me.FillStyleComboCurve.CurveColor = System.Drawing.Color.Blue
        Me.FillStyleComboCurve.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FillStyleComboCurve.FadeColor = System.Drawing.Color.Black
        Me.FillStyleComboCurve.Location = New System.Drawing.Point(131, 55)
        Me.FillStyleComboCurve.Name = "FillStyleComboCurve"
        Me.FillStyleComboCurve.Properties.AutoComplete = False
        Me.FillStyleComboCurve.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FillStyleComboCurve.Size = New System.Drawing.Size(123, 20)
        Me.FillStyleComboCurve.TabIndex = 23
        Me.FillStyleComboCurve.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        '
        'ColorComboCurve
        '
        Me.ColorComboCurve.DefaultColor = System.Drawing.Color.Black
        Me.ColorComboCurve.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColorComboCurve.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ColorComboCurve.Location = New System.Drawing.Point(131, 3)
        Me.ColorComboCurve.Name = "ColorComboCurve"
        Me.ColorComboCurve.Properties.AutomaticColor = System.Drawing.Color.Black
        Me.ColorComboCurve.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ColorComboCurve.Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColorComboCurve.Properties.ColorDialogOptions.AllowTransparency = False
        Me.ColorComboCurve.Properties.ShowSystemColors = False
        Me.ColorComboCurve.Properties.ShowWebColors = False
        Me.ColorComboCurve.SemitransparentDisplay = False
        Me.ColorComboCurve.Size = New System.Drawing.Size(123, 20)
        Me.ColorComboCurve.TabIndex = 20
        Me.ColorComboCurve.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        '
        'LabelCurveStyle
        '
        Me.LabelCurveStyle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelCurveStyle.Location = New System.Drawing.Point(3, 32)
        Me.LabelCurveStyle.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelCurveStyle.Name = "LabelCurveStyle"
        Me.LabelCurveStyle.Size = New System.Drawing.Size(24, 13)
        Me.LabelCurveStyle.TabIndex = 18
        Me.LabelCurveStyle.Text = "&Style"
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
        'LabelFillStyle
        '
        Me.LabelFillStyle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelFillStyle.Location = New System.Drawing.Point(3, 58)
        Me.LabelFillStyle.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelFillStyle.Name = "LabelFillStyle"
        Me.LabelFillStyle.Size = New System.Drawing.Size(39, 13)
        Me.LabelFillStyle.TabIndex = 21
        Me.LabelFillStyle.Text = "&Fill Style"
        '
        'ComboBoxCurveStyle
        '
        Me.ComboBoxCurveStyle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxCurveStyle.Location = New System.Drawing.Point(131, 29)
        Me.ComboBoxCurveStyle.Name = "ComboBoxCurveStyle"
        Me.ComboBoxCurveStyle.Properties.AutoComplete = False
        Me.ComboBoxCurveStyle.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxCurveStyle.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ComboBoxCurveStyle.SelectedEnum = -2147483648
        Me.ComboBoxCurveStyle.Size = New System.Drawing.Size(123, 20)
        Me.ComboBoxCurveStyle.TabIndex = 23
        Me.ComboBoxCurveStyle.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        '
        'LabelLineStyle
        '
        Me.LabelLineStyle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelLineStyle.Location = New System.Drawing.Point(3, 136)
        Me.LabelLineStyle.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelLineStyle.Name = "LabelLineStyle"
        Me.LabelLineStyle.Size = New System.Drawing.Size(46, 13)
        Me.LabelLineStyle.TabIndex = 27
        Me.LabelLineStyle.Text = "&Line Style"
        '
        'LineStyleComboCurve
        '
        Me.LineStyleComboCurve.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LineStyleComboCurve.Location = New System.Drawing.Point(131, 133)
        Me.LineStyleComboCurve.Name = "LineStyleComboCurve"
        Me.LineStyleComboCurve.Properties.AutoComplete = False
        Me.LineStyleComboCurve.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.LineStyleComboCurve.Size = New System.Drawing.Size(123, 20)
        Me.LineStyleComboCurve.TabIndex = 23
        '
        'LabelInterpolation
        '
        Me.LabelInterpolation.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelInterpolation.Location = New System.Drawing.Point(3, 162)
        Me.LabelInterpolation.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelInterpolation.Name = "LabelInterpolation"
        Me.LabelInterpolation.Size = New System.Drawing.Size(62, 13)
        Me.LabelInterpolation.TabIndex = 22
        Me.LabelInterpolation.Text = "&Interpolation"
        '
        'LabelPointStyle
        '
        Me.LabelPointStyle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelPointStyle.Location = New System.Drawing.Point(3, 215)
        Me.LabelPointStyle.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelPointStyle.Name = "LabelPointStyle"
        Me.LabelPointStyle.Size = New System.Drawing.Size(51, 13)
        Me.LabelPointStyle.TabIndex = 26
        Me.LabelPointStyle.Text = "&Point Style"
        '
        'CheckBoxCurveColorSemitransparent
        '
        Me.CheckBoxCurveColorSemitransparent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckBoxCurveColorSemitransparent.Location = New System.Drawing.Point(131, 186)
        Me.CheckBoxCurveColorSemitransparent.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.CheckBoxCurveColorSemitransparent.Name = "CheckBoxCurveColorSemitransparent"
        Me.CheckBoxCurveColorSemitransparent.Properties.Caption = "Semi-&Transparent"
        Me.CheckBoxCurveColorSemitransparent.Size = New System.Drawing.Size(123, 20)
        Me.CheckBoxCurveColorSemitransparent.TabIndex = 25
        '
        'ComboBoxPointStyle
        '
        Me.ComboBoxPointStyle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxPointStyle.Location = New System.Drawing.Point(131, 212)
        Me.ComboBoxPointStyle.Name = "ComboBoxPointStyle"
        Me.ComboBoxPointStyle.Properties.AutoComplete = False
        Me.ComboBoxPointStyle.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxPointStyle.Size = New System.Drawing.Size(123, 20)
        Me.ComboBoxPointStyle.TabIndex = 23
        Me.ComboBoxPointStyle.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        '
        'ComboBoxInterpolation
        '
        Me.ComboBoxInterpolation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBoxInterpolation.Location = New System.Drawing.Point(131, 159)
        Me.ComboBoxInterpolation.Name = "ComboBoxInterpolation"
        Me.ComboBoxInterpolation.Properties.AutoComplete = False
        Me.ComboBoxInterpolation.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComboBoxInterpolation.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ComboBoxInterpolation.SelectedEnum = -2147483648
        Me.ComboBoxInterpolation.Size = New System.Drawing.Size(123, 20)
        Me.ComboBoxInterpolation.TabIndex = 24
        Me.ComboBoxInterpolation.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        '
        'PalGroupCurves
        '
        Me.PalGroupCurves.AutoSize = True
        Me.PalGroupCurves.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupCurves.Controls.Add(Me.DXListBoxCurves)
        Me.PalGroupCurves.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("Remove", True, ButtonImageOptions2, DevExpress.XtraBars.Docking2010.ButtonStyle.PushButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
        Me.PalGroupCurves.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupCurves.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupCurves.Location = New System.Drawing.Point(0, 5)
        Me.PalGroupCurves.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupCurves.Name = "PalGroupCurves"
        Me.TableLayoutPanel1.SetRowSpan(Me.PalGroupCurves, 3)
        Me.PalGroupCurves.Size = New System.Drawing.Size(137, 302)
        Me.PalGroupCurves.TabIndex = 35
        Me.PalGroupCurves.Text = "Curves"
        '
        'DXListBoxCurves
        '
        Me.DXListBoxCurves.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXListBoxCurves.Location = New System.Drawing.Point(2, 23)
        Me.DXListBoxCurves.Name = "DXListBoxCurves"
        Me.DXListBoxCurves.Size = New System.Drawing.Size(133, 277)
        Me.DXListBoxCurves.TabIndex = 0
        '
        'LabelDescription
        '
        Me.LabelDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.TableLayoutPanel1.SetColumnSpan(Me.LabelDescription, 2)
        Me.LabelDescription.Location = New System.Drawing.Point(145, 11)
        Me.LabelDescription.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(269, 13)
        Me.LabelDescription.TabIndex = 37
        Me.LabelDescription.Text = "LabelDescription"
        '
        'CurveOptionsControl
        '
        Me.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Appearance.Options.UseFont = True
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "CurveOptionsControl"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupFormatting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupFormatting.ResumeLayout(False)
        Me.PalGroupFormatting.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.FillStyleComboComplementary.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorComboComplementary.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FillStyleComboCurve.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorComboCurve.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxCurveStyle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineStyleComboCurve.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBoxCurveColorSemitransparent.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxPointStyle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComboBoxInterpolation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupCurves, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupCurves.ResumeLayout(False)
        CType(Me.DXListBoxCurves, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents PalGroupFormatting As PalGroupControl
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents ColorComboCurve As PalColorPicker
    Friend WithEvents LabelCurveStyle As PalTLPLabel
    Friend WithEvents LabelColor As PalTLPLabel
    Friend WithEvents PalGroupCurves As PalGroupControl
    Friend WithEvents DXListBoxCurves As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents LabelDescription As PalTLPLabel
    Friend WithEvents LabelFillStyle As PalTLPLabel
    Friend WithEvents LabelInterpolation As PalTLPLabel
    Friend WithEvents ComboBoxCurveStyle As PalEnumCombo
    Friend WithEvents ComboBoxInterpolation As PalEnumCombo
    Friend WithEvents CheckBoxCurveColorSemitransparent As PalTLPCheckEdit
    Friend WithEvents LabelPointStyle As PalTLPLabel
    Friend WithEvents ComboBoxPointStyle As PointStyleCombo
    Friend WithEvents LineStyleComboCurve As LineStyleCombo
    Friend WithEvents FillStyleComboCurve As FillStyleCombo
    Friend WithEvents ColorComboComplementary As PalColorPicker
    Friend WithEvents LabelColorComplementary As PalTLPLabel
    Friend WithEvents FillStyleComboComplementary As FillStyleCombo
    Friend WithEvents LabelFillStyleComplementary As PalTLPLabel
    Friend WithEvents LabelLineStyle As PalTLPLabel
End Class
End Namespace
