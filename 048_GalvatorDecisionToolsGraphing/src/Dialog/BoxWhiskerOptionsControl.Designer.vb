Namespace Dialog
Partial Class BoxWhiskerOptionsControl
    Inherits OptionsControl

    Friend WithEvents ComboCenterLineStatistic As System.Windows.Forms.ComboBox
    Friend WithEvents LabelCenterlineStatistic As System.Windows.Forms.Label
    Friend WithEvents LabelStatistics As System.Windows.Forms.Label
    Friend WithEvents DividerConfidenceEllipses As System.Windows.Forms.GroupBox
    Friend WithEvents LabelFillColor As System.Windows.Forms.Label
    Friend WithEvents CComboFillColor As Galvator.DecisionTools.Graphing.Dialog.ColorCombo
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBoxRange As System.Windows.Forms.ComboBox
    Friend WithEvents LabelBoxRange As System.Windows.Forms.Label
    Friend WithEvents LabelFormatting As System.Windows.Forms.Label
    Friend WithEvents ComboWhiskerRange As System.Windows.Forms.ComboBox
    Friend WithEvents FSComboFillStyle As Galvator.DecisionTools.Graphing.Dialog.FillStyleCombo
    Friend WithEvents LabelWhiskerRange As System.Windows.Forms.Label
    Friend WithEvents CheckAutomaticFormatting As System.Windows.Forms.CheckBox
    Friend WithEvents CheckDisplayCenterlineValues As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelDisplay As System.Windows.Forms.Label
    Friend WithEvents LabelFillStyle As System.Windows.Forms.Label

    Private Sub InitializeComponent()
        Me.ComboCenterLineStatistic = New System.Windows.Forms.ComboBox()
        Me.LabelCenterlineStatistic = New System.Windows.Forms.Label()
        Me.LabelStatistics = New System.Windows.Forms.Label()
        Me.DividerConfidenceEllipses = New System.Windows.Forms.GroupBox()
        Me.LabelFillColor = New System.Windows.Forms.Label()
        Me.CComboFillColor = New Galvator.DecisionTools.Graphing.Dialog.ColorCombo()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ComboBoxRange = New System.Windows.Forms.ComboBox()
        Me.LabelBoxRange = New System.Windows.Forms.Label()
        Me.LabelFormatting = New System.Windows.Forms.Label()
        Me.ComboWhiskerRange = New System.Windows.Forms.ComboBox()
        Me.LabelWhiskerRange = New System.Windows.Forms.Label()
        Me.CheckAutomaticFormatting = New System.Windows.Forms.CheckBox()
        Me.FSComboFillStyle = New Galvator.DecisionTools.Graphing.Dialog.FillStyleCombo()
        Me.LabelFillStyle = New System.Windows.Forms.Label()
        Me.CheckDisplayCenterlineValues = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.LabelDisplay = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        Me.ComboCenterLineStatistic.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboCenterLineStatistic.ItemHeight = 13
        Me.ComboCenterLineStatistic.Location = New System.Drawing.Point(212, 44)
        Me.ComboCenterLineStatistic.Name = "ComboCenterLineStatistic"
        Me.ComboCenterLineStatistic.Size = New System.Drawing.Size(197, 21)
        Me.ComboCenterLineStatistic.TabIndex = 3
        Me.LabelCenterlineStatistic.Location = New System.Drawing.Point(23, 47)
        Me.LabelCenterlineStatistic.Name = "LabelCenterlineStatistic"
        Me.LabelCenterlineStatistic.Size = New System.Drawing.Size(183, 18)
        Me.LabelCenterlineStatistic.TabIndex = 2
        Me.LabelCenterlineStatistic.Text = "&Center Line"
        Me.LabelStatistics.Location = New System.Drawing.Point(6, 20)
        Me.LabelStatistics.Name = "LabelStatistics"
        Me.LabelStatistics.Size = New System.Drawing.Size(202, 13)
        Me.LabelStatistics.TabIndex = 0
        Me.LabelStatistics.Text = "Statistics"
        Me.DividerConfidenceEllipses.Location = New System.Drawing.Point(9, 36)
        Me.DividerConfidenceEllipses.Name = "DividerConfidenceEllipses"
        Me.DividerConfidenceEllipses.Size = New System.Drawing.Size(400, 3)
        Me.DividerConfidenceEllipses.TabIndex = 1
        Me.DividerConfidenceEllipses.TabStop = False
        Me.LabelFillColor.Location = New System.Drawing.Point(23, 186)
        Me.LabelFillColor.Name = "LabelFillColor"
        Me.LabelFillColor.Size = New System.Drawing.Size(183, 18)
        Me.LabelFillColor.TabIndex = 11
        Me.LabelFillColor.Text = "Fill C&olor"
        Me.CComboFillColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CComboFillColor.Location = New System.Drawing.Point(212, 183)
        Me.CComboFillColor.MaxDropDownItems = 12
        Me.CComboFillColor.Name = "CComboFillColor"
        Me.CComboFillColor.Size = New System.Drawing.Size(197, 21)
        Me.CComboFillColor.TabIndex = 12
        Me.GroupBox1.Location = New System.Drawing.Point(9, 174)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(400, 3)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.ComboBoxRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxRange.ItemHeight = 13
        Me.ComboBoxRange.Location = New System.Drawing.Point(212, 71)
        Me.ComboBoxRange.Name = "ComboBoxRange"
        Me.ComboBoxRange.Size = New System.Drawing.Size(197, 21)
        Me.ComboBoxRange.TabIndex = 5
        Me.LabelBoxRange.Location = New System.Drawing.Point(23, 74)
        Me.LabelBoxRange.Name = "LabelBoxRange"
        Me.LabelBoxRange.Size = New System.Drawing.Size(183, 18)
        Me.LabelBoxRange.TabIndex = 4
        Me.LabelBoxRange.Text = "&Box"
        Me.LabelFormatting.Location = New System.Drawing.Point(6, 158)
        Me.LabelFormatting.Name = "LabelFormatting"
        Me.LabelFormatting.Size = New System.Drawing.Size(190, 13)
        Me.LabelFormatting.TabIndex = 8
        Me.LabelFormatting.Text = "Formatting"
        Me.ComboWhiskerRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboWhiskerRange.ItemHeight = 13
        Me.ComboWhiskerRange.Location = New System.Drawing.Point(212, 98)
        Me.ComboWhiskerRange.Name = "ComboWhiskerRange"
        Me.ComboWhiskerRange.Size = New System.Drawing.Size(197, 21)
        Me.ComboWhiskerRange.TabIndex = 7
        Me.LabelWhiskerRange.Location = New System.Drawing.Point(23, 101)
        Me.LabelWhiskerRange.Name = "LabelWhiskerRange"
        Me.LabelWhiskerRange.Size = New System.Drawing.Size(183, 18)
        Me.LabelWhiskerRange.TabIndex = 6
        Me.LabelWhiskerRange.Text = "&Whiskers"
        Me.CheckAutomaticFormatting.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckAutomaticFormatting.Location = New System.Drawing.Point(212, 156)
        Me.CheckAutomaticFormatting.Name = "CheckAutomaticFormatting"
        Me.CheckAutomaticFormatting.Size = New System.Drawing.Size(197, 18)
        Me.CheckAutomaticFormatting.TabIndex = 9
        Me.CheckAutomaticFormatting.Text = "&Automatic"
        Me.FSComboFillStyle.BackgroundColor = System.Drawing.Color.Snow
        Me.FSComboFillStyle.CurveColor = System.Drawing.Color.Blue
        Me.FSComboFillStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.FSComboFillStyle.FadeColor = System.Drawing.Color.Black
        Me.FSComboFillStyle.FormattingEnabled = True
        Me.FSComboFillStyle.ItemHeight = 20
        Me.FSComboFillStyle.Location = New System.Drawing.Point(212, 210)
        Me.FSComboFillStyle.Name = "FSComboFillStyle"
        Me.FSComboFillStyle.Size = New System.Drawing.Size(197, 26)
        Me.FSComboFillStyle.TabIndex = 14
        Me.LabelFillStyle.Location = New System.Drawing.Point(23, 213)
        Me.LabelFillStyle.Name = "LabelFillStyle"
        Me.LabelFillStyle.Size = New System.Drawing.Size(183, 18)
        Me.LabelFillStyle.TabIndex = 13
        Me.LabelFillStyle.Text = "Fill &Style"
        Me.CheckDisplayCenterlineValues.Location = New System.Drawing.Point(26, 293)
        Me.CheckDisplayCenterlineValues.Name = "CheckDisplayCenterlineValues"
        Me.CheckDisplayCenterlineValues.Size = New System.Drawing.Size(386, 17)
        Me.CheckDisplayCenterlineValues.TabIndex = 17
        Me.CheckDisplayCenterlineValues.Text = "Center Line &Values"
        Me.CheckDisplayCenterlineValues.UseVisualStyleBackColor = True
        Me.GroupBox2.Location = New System.Drawing.Point(9, 284)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(400, 3)
        Me.GroupBox2.TabIndex = 16
        Me.GroupBox2.TabStop = False
        Me.LabelDisplay.Location = New System.Drawing.Point(6, 268)
        Me.LabelDisplay.Name = "LabelDisplay"
        Me.LabelDisplay.Size = New System.Drawing.Size(190, 13)
        Me.LabelDisplay.TabIndex = 15
        Me.LabelDisplay.Text = "Display"
        Me.Controls.Add(Me.CheckDisplayCenterlineValues)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.LabelDisplay)
        Me.Controls.Add(Me.LabelFillStyle)
        Me.Controls.Add(Me.FSComboFillStyle)
        Me.Controls.Add(Me.CheckAutomaticFormatting)
        Me.Controls.Add(Me.ComboWhiskerRange)
        Me.Controls.Add(Me.LabelWhiskerRange)
        Me.Controls.Add(Me.CComboFillColor)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ComboBoxRange)
        Me.Controls.Add(Me.LabelBoxRange)
        Me.Controls.Add(Me.LabelFormatting)
        Me.Controls.Add(Me.LabelFillColor)
        Me.Controls.Add(Me.DividerConfidenceEllipses)
        Me.Controls.Add(Me.ComboCenterLineStatistic)
        Me.Controls.Add(Me.LabelCenterlineStatistic)
        Me.Controls.Add(Me.LabelStatistics)
        Me.Name = "BoxWhiskerOptionsControl"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
