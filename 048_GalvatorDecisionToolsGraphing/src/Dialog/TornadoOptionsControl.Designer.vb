#If TORNADO Then
Namespace Dialog
Partial Class TornadoOptionsControl
    Inherits OptionsControl

#Region " Visual Components "
    Friend WithEvents LabelDisplay As System.Windows.Forms.Label
    Friend WithEvents DividerConfidenceEllipses As System.Windows.Forms.GroupBox
    Friend WithEvents LabelFillColor As System.Windows.Forms.Label
    Friend WithEvents CComboFillColor As ColorCombo
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelFormatting As System.Windows.Forms.Label
    Friend WithEvents FSComboFillStyle As FillStyleCombo
    Friend WithEvents CheckAutomaticFormatting As System.Windows.Forms.CheckBox
    Friend WithEvents CheckDisplayLabels As System.Windows.Forms.CheckBox
    Friend WithEvents LabelMaximumNumBarsToDisplay As System.Windows.Forms.Label
    Friend WithEvents ComboMaximumNumBarsToDisplay As System.Windows.Forms.ComboBox
    Friend WithEvents LabelFillStyle As System.Windows.Forms.Label
    Private Sub InitializeComponent()
        Me.LabelDisplay = New System.Windows.Forms.Label()
        Me.DividerConfidenceEllipses = New System.Windows.Forms.GroupBox()
        Me.LabelFillColor = New System.Windows.Forms.Label()
        Me.CComboFillColor = New Galvator.DecisionTools.Graphing.Dialog.ColorCombo()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LabelFormatting = New System.Windows.Forms.Label()
        Me.CheckAutomaticFormatting = New System.Windows.Forms.CheckBox()
        Me.FSComboFillStyle = New Galvator.DecisionTools.Graphing.Dialog.FillStyleCombo()
        Me.LabelFillStyle = New System.Windows.Forms.Label()
        Me.CheckDisplayLabels = New System.Windows.Forms.CheckBox()
        Me.LabelMaximumNumBarsToDisplay = New System.Windows.Forms.Label()
        Me.ComboMaximumNumBarsToDisplay = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'LabelDisplay
        '
        Me.LabelDisplay.Location = New System.Drawing.Point(6, 131)
        Me.LabelDisplay.Name = "LabelDisplay"
        Me.LabelDisplay.Size = New System.Drawing.Size(200, 13)
        Me.LabelDisplay.TabIndex = 7
        Me.LabelDisplay.Text = "Display"
        '
        'DividerConfidenceEllipses
        '
        Me.DividerConfidenceEllipses.Location = New System.Drawing.Point(9, 147)
        Me.DividerConfidenceEllipses.Name = "DividerConfidenceEllipses"
        Me.DividerConfidenceEllipses.Size = New System.Drawing.Size(400, 3)
        Me.DividerConfidenceEllipses.TabIndex = 8
        Me.DividerConfidenceEllipses.TabStop = False
        '
        'LabelFillColor
        '
        Me.LabelFillColor.Location = New System.Drawing.Point(23, 48)
        Me.LabelFillColor.Name = "LabelFillColor"
        Me.LabelFillColor.Size = New System.Drawing.Size(183, 18)
        Me.LabelFillColor.TabIndex = 3
        Me.LabelFillColor.Text = "Fill &Color"
        '
        'CComboFillColor
        '
        Me.CComboFillColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CComboFillColor.Location = New System.Drawing.Point(212, 45)
        Me.CComboFillColor.MaxDropDownItems = 12
        Me.CComboFillColor.Name = "CComboFillColor"
        Me.CComboFillColor.Size = New System.Drawing.Size(197, 21)
        Me.CComboFillColor.TabIndex = 4
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(9, 36)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(400, 3)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        '
        'LabelFormatting
        '
        Me.LabelFormatting.Location = New System.Drawing.Point(6, 20)
        Me.LabelFormatting.Name = "LabelFormatting"
        Me.LabelFormatting.Size = New System.Drawing.Size(200, 13)
        Me.LabelFormatting.TabIndex = 0
        Me.LabelFormatting.Text = "Formatting"
        '
        'CheckAutomaticFormatting
        '
        Me.CheckAutomaticFormatting.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckAutomaticFormatting.Location = New System.Drawing.Point(212, 18)
        Me.CheckAutomaticFormatting.Name = "CheckAutomaticFormatting"
        Me.CheckAutomaticFormatting.Size = New System.Drawing.Size(197, 18)
        Me.CheckAutomaticFormatting.TabIndex = 1
        Me.CheckAutomaticFormatting.Text = "&Automatic"
        '
        'FSComboFillStyle
        '
        Me.FSComboFillStyle.BackgroundColor = System.Drawing.Color.Snow
        Me.FSComboFillStyle.CurveColor = System.Drawing.Color.Blue
        Me.FSComboFillStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.FSComboFillStyle.FadeColor = System.Drawing.Color.Black
        Me.FSComboFillStyle.FormattingEnabled = True
        Me.FSComboFillStyle.ItemHeight = 20
        Me.FSComboFillStyle.Location = New System.Drawing.Point(212, 72)
        Me.FSComboFillStyle.Name = "FSComboFillStyle"
        Me.FSComboFillStyle.Size = New System.Drawing.Size(197, 26)
        Me.FSComboFillStyle.TabIndex = 6
        '
        'LabelFillStyle
        '
        Me.LabelFillStyle.Location = New System.Drawing.Point(23, 75)
        Me.LabelFillStyle.Name = "LabelFillStyle"
        Me.LabelFillStyle.Size = New System.Drawing.Size(183, 18)
        Me.LabelFillStyle.TabIndex = 5
        Me.LabelFillStyle.Text = "Fill &Style"
        '
        'CheckDisplayLabels
        '
        Me.CheckDisplayLabels.Location = New System.Drawing.Point(26, 191)
        Me.CheckDisplayLabels.Name = "CheckDisplayLabels"
        Me.CheckDisplayLabels.Size = New System.Drawing.Size(183, 20)
        Me.CheckDisplayLabels.TabIndex = 11
        Me.CheckDisplayLabels.Text = "&Bar Values"
        Me.CheckDisplayLabels.UseVisualStyleBackColor = True
        '
        'LabelMaximumNumBarsToDisplay
        '
        Me.LabelMaximumNumBarsToDisplay.Location = New System.Drawing.Point(23, 164)
        Me.LabelMaximumNumBarsToDisplay.Name = "LabelMaximumNumBarsToDisplay"
        Me.LabelMaximumNumBarsToDisplay.Size = New System.Drawing.Size(183, 18)
        Me.LabelMaximumNumBarsToDisplay.TabIndex = 9
        Me.LabelMaximumNumBarsToDisplay.Text = "&Maximum Number of Bars"
        '
        'ComboMaximumNumBarsToDisplay
        '
        Me.ComboMaximumNumBarsToDisplay.FormattingEnabled = True
        Me.ComboMaximumNumBarsToDisplay.Location = New System.Drawing.Point(212, 161)
        Me.ComboMaximumNumBarsToDisplay.Name = "ComboMaximumNumBarsToDisplay"
        Me.ComboMaximumNumBarsToDisplay.Size = New System.Drawing.Size(92, 21)
        Me.ComboMaximumNumBarsToDisplay.TabIndex = 10
        '
        'TornadoOptionsControl
        '
        Me.Controls.Add(Me.ComboMaximumNumBarsToDisplay)
        Me.Controls.Add(Me.LabelMaximumNumBarsToDisplay)
        Me.Controls.Add(Me.CheckDisplayLabels)
        Me.Controls.Add(Me.LabelFillStyle)
        Me.Controls.Add(Me.FSComboFillStyle)
        Me.Controls.Add(Me.CheckAutomaticFormatting)
        Me.Controls.Add(Me.CComboFillColor)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.LabelFormatting)
        Me.Controls.Add(Me.LabelFillColor)
        Me.Controls.Add(Me.DividerConfidenceEllipses)
        Me.Controls.Add(Me.LabelDisplay)
        Me.Name = "TornadoOptionsControl"
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
End Namespace
#End If
