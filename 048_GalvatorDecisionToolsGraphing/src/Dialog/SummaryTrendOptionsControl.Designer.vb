Imports System.Windows.Forms
Imports System.Drawing

Namespace Dialog
Partial Public Class SummaryTrendOptionsControl
    Inherits Galvator.DecisionTools.Graphing.Dialog.OptionsControl


    Friend WithEvents ComboCenterLineStatistic As System.Windows.Forms.ComboBox
    Friend WithEvents LabelCenterlineStatistic As System.Windows.Forms.Label
    Friend WithEvents LabelStatistics As System.Windows.Forms.Label
    Friend WithEvents DividerConfidenceEllipses As System.Windows.Forms.GroupBox
    Friend WithEvents ColorComboCenterline As Galvator.DecisionTools.Graphing.Dialog.ColorCombo
    Friend WithEvents LabelCenterLineFormat As System.Windows.Forms.Label
    Friend WithEvents ColorComboInnerBand As Galvator.DecisionTools.Graphing.Dialog.ColorCombo
    Friend WithEvents LabelInnerBandFormat As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboInnerBandRange As System.Windows.Forms.ComboBox
    Friend WithEvents LabelInnerBandRange As System.Windows.Forms.Label
    Friend WithEvents LabelFormatting As System.Windows.Forms.Label
    Friend WithEvents ColorComboOuterBand As Galvator.DecisionTools.Graphing.Dialog.ColorCombo
    Friend WithEvents LabelOuterBandFormat As System.Windows.Forms.Label
    Friend WithEvents ComboOuterBandRange As System.Windows.Forms.ComboBox
    Friend WithEvents FillStyleComboInnerBand As Galvator.DecisionTools.Graphing.Dialog.FillStyleCombo
    Friend WithEvents FillStyleComboOuterBand As Galvator.DecisionTools.Graphing.Dialog.FillStyleCombo
    Friend WithEvents LabelOuterBandRange As System.Windows.Forms.Label
    Friend WithEvents CheckBoxAutomaticFormatting As System.Windows.Forms.CheckBox
    Friend WithEvents LineStyleComboCenterline As Galvator.DecisionTools.Graphing.Dialog.LineStyleCombo
    Friend WithEvents LabelCenterlineColor As System.Windows.Forms.Label
    Friend WithEvents LabelInnerBandColor As System.Windows.Forms.Label
    Friend WithEvents LabelInnerBandStyle As System.Windows.Forms.Label
    Friend WithEvents LabelOuterBandStyle As System.Windows.Forms.Label
    Friend WithEvents LabelOuterBandColor As System.Windows.Forms.Label
    Friend WithEvents LabelColor As System.Windows.Forms.Label
    Friend WithEvents LabelCenterlineStyle As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.ComboCenterLineStatistic = New System.Windows.Forms.ComboBox
        Me.LabelCenterlineStatistic = New System.Windows.Forms.Label
        Me.LabelStatistics = New System.Windows.Forms.Label
        Me.DividerConfidenceEllipses = New System.Windows.Forms.GroupBox
        Me.ColorComboCenterline = New Galvator.DecisionTools.Graphing.Dialog.ColorCombo
        Me.LabelCenterLineFormat = New System.Windows.Forms.Label
        Me.ColorComboInnerBand = New Galvator.DecisionTools.Graphing.Dialog.ColorCombo
        Me.LabelInnerBandFormat = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ComboInnerBandRange = New System.Windows.Forms.ComboBox
        Me.LabelInnerBandRange = New System.Windows.Forms.Label
        Me.LabelFormatting = New System.Windows.Forms.Label
        Me.ColorComboOuterBand = New Galvator.DecisionTools.Graphing.Dialog.ColorCombo
        Me.LabelOuterBandFormat = New System.Windows.Forms.Label
        Me.ComboOuterBandRange = New System.Windows.Forms.ComboBox
        Me.LabelOuterBandRange = New System.Windows.Forms.Label
        Me.CheckBoxAutomaticFormatting = New System.Windows.Forms.CheckBox
        Me.LineStyleComboCenterline = New Galvator.DecisionTools.Graphing.Dialog.LineStyleCombo
        Me.FillStyleComboInnerBand = New Galvator.DecisionTools.Graphing.Dialog.FillStyleCombo
        Me.FillStyleComboOuterBand = New Galvator.DecisionTools.Graphing.Dialog.FillStyleCombo
        Me.LabelCenterlineColor = New System.Windows.Forms.Label
        Me.LabelCenterlineStyle = New System.Windows.Forms.Label
        Me.LabelInnerBandColor = New System.Windows.Forms.Label
        Me.LabelInnerBandStyle = New System.Windows.Forms.Label
        Me.LabelOuterBandStyle = New System.Windows.Forms.Label
        Me.LabelOuterBandColor = New System.Windows.Forms.Label
        Me.LabelColor = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ComboCenterLineStatistic
        '
        Me.ComboCenterLineStatistic.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboCenterLineStatistic.ItemHeight = 13
        Me.ComboCenterLineStatistic.Location = New System.Drawing.Point(212, 45)
        Me.ComboCenterLineStatistic.Name = "ComboCenterLineStatistic"
        Me.ComboCenterLineStatistic.Size = New System.Drawing.Size(197, 21)
        Me.ComboCenterLineStatistic.TabIndex = 3
        '
        'LabelCenterlineStatistic
        '
        Me.LabelCenterlineStatistic.Location = New System.Drawing.Point(23, 47)
        Me.LabelCenterlineStatistic.Name = "LabelCenterlineStatistic"
        Me.LabelCenterlineStatistic.Size = New System.Drawing.Size(183, 18)
        Me.LabelCenterlineStatistic.TabIndex = 2
        Me.LabelCenterlineStatistic.Text = "&Center Line"
        '
        'LabelStatistics
        '
        Me.LabelStatistics.Location = New System.Drawing.Point(6, 20)
        Me.LabelStatistics.Name = "LabelStatistics"
        Me.LabelStatistics.Size = New System.Drawing.Size(200, 13)
        Me.LabelStatistics.TabIndex = 0
        Me.LabelStatistics.Text = "Statistics"
        '
        'DividerConfidenceEllipses
        '
        Me.DividerConfidenceEllipses.Location = New System.Drawing.Point(9, 36)
        Me.DividerConfidenceEllipses.Name = "DividerConfidenceEllipses"
        Me.DividerConfidenceEllipses.Size = New System.Drawing.Size(400, 3)
        Me.DividerConfidenceEllipses.TabIndex = 1
        Me.DividerConfidenceEllipses.TabStop = False
        '
        'ColorComboCenterline
        '
        Me.ColorComboCenterline.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorComboCenterline.Location = New System.Drawing.Point(212, 192)
        Me.ColorComboCenterline.MaxDropDownItems = 12
        Me.ColorComboCenterline.Name = "ColorComboCenterline"
        Me.ColorComboCenterline.Size = New System.Drawing.Size(197, 21)
        Me.ColorComboCenterline.TabIndex = 12
        '
        'LabelCenterLineFormat
        '
        Me.LabelCenterLineFormat.Location = New System.Drawing.Point(23, 174)
        Me.LabelCenterLineFormat.Name = "LabelCenterLineFormat"
        Me.LabelCenterLineFormat.Size = New System.Drawing.Size(183, 24)
        Me.LabelCenterLineFormat.TabIndex = 11
        Me.LabelCenterLineFormat.Text = "Center Line"
        '
        'ColorComboInnerBand
        '
        Me.ColorComboInnerBand.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorComboInnerBand.Location = New System.Drawing.Point(212, 278)
        Me.ColorComboInnerBand.MaxDropDownItems = 12
        Me.ColorComboInnerBand.Name = "ColorComboInnerBand"
        Me.ColorComboInnerBand.Size = New System.Drawing.Size(197, 21)
        Me.ColorComboInnerBand.TabIndex = 15
        '
        'LabelInnerBandFormat
        '
        Me.LabelInnerBandFormat.Location = New System.Drawing.Point(23, 261)
        Me.LabelInnerBandFormat.Name = "LabelInnerBandFormat"
        Me.LabelInnerBandFormat.Size = New System.Drawing.Size(183, 20)
        Me.LabelInnerBandFormat.TabIndex = 14
        Me.LabelInnerBandFormat.Text = "Inner Band"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(9, 162)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(400, 3)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        '
        'ComboInnerBandRange
        '
        Me.ComboInnerBandRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboInnerBandRange.ItemHeight = 13
        Me.ComboInnerBandRange.Location = New System.Drawing.Point(212, 71)
        Me.ComboInnerBandRange.Name = "ComboInnerBandRange"
        Me.ComboInnerBandRange.Size = New System.Drawing.Size(197, 21)
        Me.ComboInnerBandRange.TabIndex = 5
        '
        'LabelInnerBandRange
        '
        Me.LabelInnerBandRange.Location = New System.Drawing.Point(23, 74)
        Me.LabelInnerBandRange.Name = "LabelInnerBandRange"
        Me.LabelInnerBandRange.Size = New System.Drawing.Size(183, 18)
        Me.LabelInnerBandRange.TabIndex = 4
        Me.LabelInnerBandRange.Text = "&Inner Band"
        '
        'LabelFormatting
        '
        Me.LabelFormatting.Location = New System.Drawing.Point(6, 146)
        Me.LabelFormatting.Name = "LabelFormatting"
        Me.LabelFormatting.Size = New System.Drawing.Size(182, 13)
        Me.LabelFormatting.TabIndex = 8
        Me.LabelFormatting.Text = "Formatting"
        '
        'ColorComboOuterBand
        '
        Me.ColorComboOuterBand.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorComboOuterBand.Location = New System.Drawing.Point(212, 362)
        Me.ColorComboOuterBand.MaxDropDownItems = 12
        Me.ColorComboOuterBand.Name = "ColorComboOuterBand"
        Me.ColorComboOuterBand.Size = New System.Drawing.Size(197, 21)
        Me.ColorComboOuterBand.TabIndex = 18
        '
        'LabelOuterBandFormat
        '
        Me.LabelOuterBandFormat.Location = New System.Drawing.Point(23, 344)
        Me.LabelOuterBandFormat.Name = "LabelOuterBandFormat"
        Me.LabelOuterBandFormat.Size = New System.Drawing.Size(183, 18)
        Me.LabelOuterBandFormat.TabIndex = 17
        Me.LabelOuterBandFormat.Text = "Outer Band"
        '
        'ComboOuterBandRange
        '
        Me.ComboOuterBandRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboOuterBandRange.ItemHeight = 13
        Me.ComboOuterBandRange.Location = New System.Drawing.Point(212, 98)
        Me.ComboOuterBandRange.Name = "ComboOuterBandRange"
        Me.ComboOuterBandRange.Size = New System.Drawing.Size(197, 21)
        Me.ComboOuterBandRange.TabIndex = 7
        '
        'LabelOuterBandRange
        '
        Me.LabelOuterBandRange.Location = New System.Drawing.Point(23, 101)
        Me.LabelOuterBandRange.Name = "LabelOuterBandRange"
        Me.LabelOuterBandRange.Size = New System.Drawing.Size(183, 18)
        Me.LabelOuterBandRange.TabIndex = 6
        Me.LabelOuterBandRange.Text = "O&uter Band"
        '
        'CheckBoxAutomaticFormatting
        '
        Me.CheckBoxAutomaticFormatting.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxAutomaticFormatting.Location = New System.Drawing.Point(212, 144)
        Me.CheckBoxAutomaticFormatting.Name = "CheckBoxAutomaticFormatting"
        Me.CheckBoxAutomaticFormatting.Size = New System.Drawing.Size(197, 18)
        Me.CheckBoxAutomaticFormatting.TabIndex = 9
        Me.CheckBoxAutomaticFormatting.Text = "&Automatic"
        '
        'LineStyleComboCenterline
        '
        Me.LineStyleComboCenterline.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.LineStyleComboCenterline.FormattingEnabled = True
        Me.LineStyleComboCenterline.ItemHeight = 20
        Me.LineStyleComboCenterline.Location = New System.Drawing.Point(212, 219)
        Me.LineStyleComboCenterline.Name = "LineStyleComboCenterline"
        Me.LineStyleComboCenterline.Size = New System.Drawing.Size(197, 26)
        Me.LineStyleComboCenterline.TabIndex = 13
        '
        'FillStyleComboInnerBand
        '
        Me.FillStyleComboInnerBand.BackgroundColor = System.Drawing.Color.Snow
        Me.FillStyleComboInnerBand.CurveColor = System.Drawing.Color.Blue
        Me.FillStyleComboInnerBand.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.FillStyleComboInnerBand.FadeColor = System.Drawing.Color.Black
        Me.FillStyleComboInnerBand.FormattingEnabled = True
        Me.FillStyleComboInnerBand.ItemHeight = 20
        Me.FillStyleComboInnerBand.Location = New System.Drawing.Point(212, 305)
        Me.FillStyleComboInnerBand.Name = "FillStyleComboInnerBand"
        Me.FillStyleComboInnerBand.Size = New System.Drawing.Size(197, 26)
        Me.FillStyleComboInnerBand.TabIndex = 16
        '
        'FillStyleComboOuterBand
        '
        Me.FillStyleComboOuterBand.BackgroundColor = System.Drawing.Color.Snow
        Me.FillStyleComboOuterBand.CurveColor = System.Drawing.Color.Blue
        Me.FillStyleComboOuterBand.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.FillStyleComboOuterBand.FadeColor = System.Drawing.Color.Black
        Me.FillStyleComboOuterBand.FormattingEnabled = True
        Me.FillStyleComboOuterBand.ItemHeight = 20
        Me.FillStyleComboOuterBand.Location = New System.Drawing.Point(212, 389)
        Me.FillStyleComboOuterBand.Name = "FillStyleComboOuterBand"
        Me.FillStyleComboOuterBand.Size = New System.Drawing.Size(197, 26)
        Me.FillStyleComboOuterBand.TabIndex = 19
        '
        'LabelCenterlineColor
        '
        Me.LabelCenterlineColor.Location = New System.Drawing.Point(39, 195)
        Me.LabelCenterlineColor.Name = "LabelCenterlineColor"
        Me.LabelCenterlineColor.Size = New System.Drawing.Size(167, 18)
        Me.LabelCenterlineColor.TabIndex = 20
        Me.LabelCenterlineColor.Text = "&Color"
        '
        'LabelCenterlineStyle
        '
        Me.LabelCenterlineStyle.Location = New System.Drawing.Point(39, 222)
        Me.LabelCenterlineStyle.Name = "LabelCenterlineStyle"
        Me.LabelCenterlineStyle.Size = New System.Drawing.Size(156, 23)
        Me.LabelCenterlineStyle.TabIndex = 21
        Me.LabelCenterlineStyle.Text = "&Line Style"
        '
        'LabelInnerBandColor
        '
        Me.LabelInnerBandColor.Location = New System.Drawing.Point(39, 281)
        Me.LabelInnerBandColor.Name = "LabelInnerBandColor"
        Me.LabelInnerBandColor.Size = New System.Drawing.Size(167, 18)
        Me.LabelInnerBandColor.TabIndex = 22
        Me.LabelInnerBandColor.Text = "&Color"
        '
        'LabelInnerBandStyle
        '
        Me.LabelInnerBandStyle.Location = New System.Drawing.Point(39, 308)
        Me.LabelInnerBandStyle.Name = "LabelInnerBandStyle"
        Me.LabelInnerBandStyle.Size = New System.Drawing.Size(156, 23)
        Me.LabelInnerBandStyle.TabIndex = 23
        Me.LabelInnerBandStyle.Text = "&Fill Style"
        '
        'LabelOuterBandStyle
        '
        Me.LabelOuterBandStyle.Location = New System.Drawing.Point(39, 392)
        Me.LabelOuterBandStyle.Name = "LabelOuterBandStyle"
        Me.LabelOuterBandStyle.Size = New System.Drawing.Size(156, 23)
        Me.LabelOuterBandStyle.TabIndex = 25
        Me.LabelOuterBandStyle.Text = "&Fill Style"
        '
        'LabelOuterBandColor
        '
        Me.LabelOuterBandColor.Location = New System.Drawing.Point(39, 365)
        Me.LabelOuterBandColor.Name = "LabelOuterBandColor"
        Me.LabelOuterBandColor.Size = New System.Drawing.Size(167, 18)
        Me.LabelOuterBandColor.TabIndex = 24
        Me.LabelOuterBandColor.Text = "&Color"
        '
        'LabelColor
        '
        Me.LabelColor.Location = New System.Drawing.Point(50, 193)
        Me.LabelColor.Name = "LabelColor"
        Me.LabelColor.Size = New System.Drawing.Size(86, 17)
        Me.LabelColor.TabIndex = 20
        Me.LabelColor.Text = "&Color"
        '
        'SummaryTrendOptionsControl
        '
        Me.Controls.Add(Me.LabelOuterBandStyle)
        Me.Controls.Add(Me.LabelOuterBandColor)
        Me.Controls.Add(Me.LabelInnerBandStyle)
        Me.Controls.Add(Me.LabelInnerBandColor)
        Me.Controls.Add(Me.LabelCenterlineStyle)
        Me.Controls.Add(Me.LabelCenterlineColor)
        Me.Controls.Add(Me.FillStyleComboOuterBand)
        Me.Controls.Add(Me.FillStyleComboInnerBand)
        Me.Controls.Add(Me.LineStyleComboCenterline)
        Me.Controls.Add(Me.CheckBoxAutomaticFormatting)
        Me.Controls.Add(Me.ColorComboOuterBand)
        Me.Controls.Add(Me.LabelOuterBandFormat)
        Me.Controls.Add(Me.ComboOuterBandRange)
        Me.Controls.Add(Me.LabelOuterBandRange)
        Me.Controls.Add(Me.ColorComboInnerBand)
        Me.Controls.Add(Me.LabelInnerBandFormat)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ComboInnerBandRange)
        Me.Controls.Add(Me.LabelInnerBandRange)
        Me.Controls.Add(Me.LabelFormatting)
        Me.Controls.Add(Me.LabelCenterLineFormat)
        Me.Controls.Add(Me.ColorComboCenterline)
        Me.Controls.Add(Me.DividerConfidenceEllipses)
        Me.Controls.Add(Me.ComboCenterLineStatistic)
        Me.Controls.Add(Me.LabelCenterlineStatistic)
        Me.Controls.Add(Me.LabelStatistics)
        Me.Name = "SummaryTrendOptionsControl"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
