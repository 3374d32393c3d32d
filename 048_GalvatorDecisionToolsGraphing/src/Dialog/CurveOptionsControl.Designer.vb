Namespace Dialog
Partial Class CurveOptionsControl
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
    Friend WithEvents LabelFillStyle As System.Windows.Forms.Label
    Friend WithEvents LabelLineStyle As System.Windows.Forms.Label
    Friend WithEvents ColorComboCurve As Galvator.DecisionTools.Graphing.Dialog.ColorCombo
    Friend WithEvents ComboBoxCurveStyle As System.Windows.Forms.ComboBox
    Friend WithEvents LabelCurveStyle As System.Windows.Forms.Label
    Friend WithEvents CheckBoxCurveColorSemitransparent As System.Windows.Forms.CheckBox
    Friend WithEvents LabelPointStyle As System.Windows.Forms.Label
    Friend WithEvents ComboBoxPointStyle As System.Windows.Forms.ComboBox
    Friend WithEvents LabelCurves As System.Windows.Forms.Label
    Friend WithEvents ListBoxCurves As System.Windows.Forms.ListBox
    Friend WithEvents TextBoxDescription As System.Windows.Forms.TextBox
    Friend WithEvents LabelDescription As System.Windows.Forms.Label
    Friend WithEvents LabelColor As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelFormatting As System.Windows.Forms.Label
    Friend WithEvents CommandRemove As System.Windows.Forms.Button
    Friend WithEvents LineStyleComboCurve As Galvator.DecisionTools.Graphing.Dialog.LineStyleCombo
    Friend WithEvents FillStyleComboCurve As Galvator.DecisionTools.Graphing.Dialog.FillStyleCombo
    Friend WithEvents ComboBoxInterpolation As System.Windows.Forms.ComboBox
    Friend WithEvents LabelInterpolation As System.Windows.Forms.Label
    Friend WithEvents CheckBoxLocationHelper As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAutomaticFormatting As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TextBoxDescription = New System.Windows.Forms.TextBox()
        Me.LabelDescription = New System.Windows.Forms.Label()
        Me.CheckBoxAutomaticFormatting = New System.Windows.Forms.CheckBox()
        Me.LabelFillStyle = New System.Windows.Forms.Label()
        Me.LabelLineStyle = New System.Windows.Forms.Label()
        Me.ColorComboCurve = New Galvator.DecisionTools.Graphing.Dialog.ColorCombo()
        Me.LabelColor = New System.Windows.Forms.Label()
        Me.ComboBoxCurveStyle = New System.Windows.Forms.ComboBox()
        Me.LabelCurveStyle = New System.Windows.Forms.Label()
        Me.CheckBoxCurveColorSemitransparent = New System.Windows.Forms.CheckBox()
        Me.LabelPointStyle = New System.Windows.Forms.Label()
        Me.ComboBoxPointStyle = New System.Windows.Forms.ComboBox()
        Me.LabelCurves = New System.Windows.Forms.Label()
        Me.ListBoxCurves = New System.Windows.Forms.ListBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LabelFormatting = New System.Windows.Forms.Label()
        Me.CommandRemove = New System.Windows.Forms.Button()
        Me.LineStyleComboCurve = New Galvator.DecisionTools.Graphing.Dialog.LineStyleCombo()
        Me.FillStyleComboCurve = New Galvator.DecisionTools.Graphing.Dialog.FillStyleCombo()
        Me.ComboBoxInterpolation = New System.Windows.Forms.ComboBox()
        Me.LabelInterpolation = New System.Windows.Forms.Label()
        Me.CheckBoxLocationHelper = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'TextBoxDescription
        '
        Me.TextBoxDescription.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxDescription.Location = New System.Drawing.Point(240, 39)
        Me.TextBoxDescription.Name = "TextBoxDescription"
        Me.TextBoxDescription.ReadOnly = True
        Me.TextBoxDescription.Size = New System.Drawing.Size(175, 14)
        Me.TextBoxDescription.TabIndex = 4
        Me.TextBoxDescription.Text = "TextBoxDescription"
        '
        'LabelDescription
        '
        Me.LabelDescription.Location = New System.Drawing.Point(141, 39)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(86, 14)
        Me.LabelDescription.TabIndex = 3
        Me.LabelDescription.Text = "Description"
        '
        'CheckBoxAutomaticFormatting
        '
        Me.CheckBoxAutomaticFormatting.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxAutomaticFormatting.Location = New System.Drawing.Point(240, 92)
        Me.CheckBoxAutomaticFormatting.Name = "CheckBoxAutomaticFormatting"
        Me.CheckBoxAutomaticFormatting.Size = New System.Drawing.Size(175, 24)
        Me.CheckBoxAutomaticFormatting.TabIndex = 6
        Me.CheckBoxAutomaticFormatting.Text = "&Automatic"
        '
        'LabelFillStyle
        '
        Me.LabelFillStyle.Location = New System.Drawing.Point(141, 181)
        Me.LabelFillStyle.Name = "LabelFillStyle"
        Me.LabelFillStyle.Size = New System.Drawing.Size(86, 33)
        Me.LabelFillStyle.TabIndex = 12
        Me.LabelFillStyle.Text = "&Fill Style"
        '
        'LabelLineStyle
        '
        Me.LabelLineStyle.Location = New System.Drawing.Point(143, 301)
        Me.LabelLineStyle.Name = "LabelLineStyle"
        Me.LabelLineStyle.Size = New System.Drawing.Size(84, 36)
        Me.LabelLineStyle.TabIndex = 18
        Me.LabelLineStyle.Text = "&Line Style"
        '
        'ColorComboCurve
        '
        Me.ColorComboCurve.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorComboCurve.Location = New System.Drawing.Point(240, 122)
        Me.ColorComboCurve.MaxDropDownItems = 12
        Me.ColorComboCurve.Name = "ColorComboCurve"
        Me.ColorComboCurve.Size = New System.Drawing.Size(175, 21)
        Me.ColorComboCurve.TabIndex = 9
        '
        'LabelColor
        '
        Me.LabelColor.Location = New System.Drawing.Point(141, 126)
        Me.LabelColor.Name = "LabelColor"
        Me.LabelColor.Size = New System.Drawing.Size(86, 17)
        Me.LabelColor.TabIndex = 8
        Me.LabelColor.Text = "&Color"
        '
        'ComboBoxCurveStyle
        '
        Me.ComboBoxCurveStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxCurveStyle.Location = New System.Drawing.Point(240, 150)
        Me.ComboBoxCurveStyle.Name = "ComboBoxCurveStyle"
        Me.ComboBoxCurveStyle.Size = New System.Drawing.Size(175, 21)
        Me.ComboBoxCurveStyle.TabIndex = 11
        '
        'LabelCurveStyle
        '
        Me.LabelCurveStyle.Location = New System.Drawing.Point(141, 153)
        Me.LabelCurveStyle.Name = "LabelCurveStyle"
        Me.LabelCurveStyle.Size = New System.Drawing.Size(86, 18)
        Me.LabelCurveStyle.TabIndex = 10
        Me.LabelCurveStyle.Text = "&Style"
        '
        'CheckBoxCurveColorSemitransparent
        '
        Me.CheckBoxCurveColorSemitransparent.Location = New System.Drawing.Point(240, 238)
        Me.CheckBoxCurveColorSemitransparent.Name = "CheckBoxCurveColorSemitransparent"
        Me.CheckBoxCurveColorSemitransparent.Size = New System.Drawing.Size(175, 20)
        Me.CheckBoxCurveColorSemitransparent.TabIndex = 20
        Me.CheckBoxCurveColorSemitransparent.Text = "Semi-&Transparent"
        '
        'LabelPointStyle
        '
        Me.LabelPointStyle.Location = New System.Drawing.Point(143, 269)
        Me.LabelPointStyle.Name = "LabelPointStyle"
        Me.LabelPointStyle.Size = New System.Drawing.Size(84, 32)
        Me.LabelPointStyle.TabIndex = 16
        Me.LabelPointStyle.Text = "&Point Style"
        '
        'ComboBoxPointStyle
        '
        Me.ComboBoxPointStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ComboBoxPointStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPointStyle.ItemHeight = 20
        Me.ComboBoxPointStyle.Location = New System.Drawing.Point(240, 266)
        Me.ComboBoxPointStyle.Name = "ComboBoxPointStyle"
        Me.ComboBoxPointStyle.Size = New System.Drawing.Size(175, 26)
        Me.ComboBoxPointStyle.TabIndex = 17
        '
        'LabelCurves
        '
        Me.LabelCurves.Location = New System.Drawing.Point(6, 20)
        Me.LabelCurves.Name = "LabelCurves"
        Me.LabelCurves.Size = New System.Drawing.Size(128, 13)
        Me.LabelCurves.TabIndex = 0
        Me.LabelCurves.Text = "Cur&ves:"
        '
        'ListBoxCurves
        '
        Me.ListBoxCurves.ColumnWidth = 3
        Me.ListBoxCurves.IntegralHeight = False
        Me.ListBoxCurves.Location = New System.Drawing.Point(6, 36)
        Me.ListBoxCurves.Name = "ListBoxCurves"
        Me.ListBoxCurves.Size = New System.Drawing.Size(128, 302)
        Me.ListBoxCurves.TabIndex = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(143, 113)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(265, 3)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        '
        'LabelFormatting
        '
        Me.LabelFormatting.Location = New System.Drawing.Point(140, 97)
        Me.LabelFormatting.Name = "LabelFormatting"
        Me.LabelFormatting.Size = New System.Drawing.Size(103, 13)
        Me.LabelFormatting.TabIndex = 5
        Me.LabelFormatting.Text = "Formatting"
        '
        'CommandRemove
        '
        Me.CommandRemove.Location = New System.Drawing.Point(5, 344)
        Me.CommandRemove.Name = "CommandRemove"
        Me.CommandRemove.Size = New System.Drawing.Size(129, 23)
        Me.CommandRemove.TabIndex = 2
        Me.CommandRemove.Text = "&Remove Curve"
        Me.CommandRemove.UseVisualStyleBackColor = True
        '
        'LineStyleComboCurve
        '
        Me.LineStyleComboCurve.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.LineStyleComboCurve.FormattingEnabled = True
        Me.LineStyleComboCurve.ItemHeight = 20
        Me.LineStyleComboCurve.Location = New System.Drawing.Point(240, 298)
        Me.LineStyleComboCurve.Name = "LineStyleComboCurve"
        Me.LineStyleComboCurve.Size = New System.Drawing.Size(175, 26)
        Me.LineStyleComboCurve.TabIndex = 19
        '
        'FillStyleComboCurve
        '
        Me.FillStyleComboCurve.BackgroundColor = System.Drawing.Color.White
        Me.FillStyleComboCurve.CurveColor = System.Drawing.Color.Blue
        Me.FillStyleComboCurve.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.FillStyleComboCurve.FadeColor = System.Drawing.Color.Black
        Me.FillStyleComboCurve.FormattingEnabled = True
        Me.FillStyleComboCurve.ItemHeight = 20
        Me.FillStyleComboCurve.Location = New System.Drawing.Point(240, 178)
        Me.FillStyleComboCurve.Name = "FillStyleComboCurve"
        Me.FillStyleComboCurve.Size = New System.Drawing.Size(175, 26)
        Me.FillStyleComboCurve.TabIndex = 13
        '
        'ComboBoxInterpolation
        '
        Me.ComboBoxInterpolation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxInterpolation.Items.AddRange(New Object() {"None", "Linked Midpoints", "Spline Fit"})
        Me.ComboBoxInterpolation.Location = New System.Drawing.Point(240, 211)
        Me.ComboBoxInterpolation.Name = "ComboBoxInterpolation"
        Me.ComboBoxInterpolation.Size = New System.Drawing.Size(175, 21)
        Me.ComboBoxInterpolation.TabIndex = 15
        '
        'LabelInterpolation
        '
        Me.LabelInterpolation.Location = New System.Drawing.Point(140, 214)
        Me.LabelInterpolation.Name = "LabelInterpolation"
        Me.LabelInterpolation.Size = New System.Drawing.Size(87, 20)
        Me.LabelInterpolation.TabIndex = 14
        Me.LabelInterpolation.Text = "&Interpolation"
        '
        'CheckBoxLocationHelper
        '
        Me.CheckBoxLocationHelper.Location = New System.Drawing.Point(240, 238)
        Me.CheckBoxLocationHelper.Name = "CheckBoxLocationHelper"
        Me.CheckBoxLocationHelper.Size = New System.Drawing.Size(175, 20)
        Me.CheckBoxLocationHelper.TabIndex = 21
        Me.CheckBoxLocationHelper.Text = "Semi-&Transparent"
        Me.CheckBoxLocationHelper.Visible = False
        '
        'CurveOptionsControl
        '
        Me.Controls.Add(Me.ComboBoxInterpolation)
        Me.Controls.Add(Me.LabelInterpolation)
        Me.Controls.Add(Me.FillStyleComboCurve)
        Me.Controls.Add(Me.LineStyleComboCurve)
        Me.Controls.Add(Me.CommandRemove)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.LabelPointStyle)
        Me.Controls.Add(Me.LabelLineStyle)
        Me.Controls.Add(Me.LabelFillStyle)
        Me.Controls.Add(Me.ComboBoxPointStyle)
        Me.Controls.Add(Me.CheckBoxAutomaticFormatting)
        Me.Controls.Add(Me.LabelFormatting)
        Me.Controls.Add(Me.TextBoxDescription)
        Me.Controls.Add(Me.LabelDescription)
        Me.Controls.Add(Me.ColorComboCurve)
        Me.Controls.Add(Me.LabelColor)
        Me.Controls.Add(Me.ComboBoxCurveStyle)
        Me.Controls.Add(Me.LabelCurves)
        Me.Controls.Add(Me.LabelCurveStyle)
        Me.Controls.Add(Me.ListBoxCurves)
        Me.Controls.Add(Me.CheckBoxLocationHelper)
        Me.Controls.Add(Me.CheckBoxCurveColorSemitransparent)
        Me.Name = "CurveOptionsControl"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
