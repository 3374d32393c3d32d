Namespace Dialog

  Partial Class ScatterOptionsControl

    Friend WithEvents LabelStandardization As System.Windows.Forms.Label
    Friend WithEvents DividerStandardization As System.Windows.Forms.GroupBox
    Friend WithEvents CheckStandardizeXValues As System.Windows.Forms.CheckBox
    Friend WithEvents CheckStandardizeYValues As System.Windows.Forms.CheckBox
    Friend WithEvents LabelConfidenceEllipses As System.Windows.Forms.Label
    Friend WithEvents DividerConfidenceEllipses As System.Windows.Forms.GroupBox
    Friend WithEvents LabelConfEllipseDisplayMode As System.Windows.Forms.Label
    Friend WithEvents LabelConfidenceLevel As System.Windows.Forms.Label
    Friend WithEvents ComboConfEllipseDisplayMode As System.Windows.Forms.ComboBox
    Friend WithEvents ComboConfidenceLevel As System.Windows.Forms.ComboBox

    Private Sub InitializeComponent()
      Me.LabelStandardization = New System.Windows.Forms.Label()
      Me.DividerStandardization = New System.Windows.Forms.GroupBox()
      Me.CheckStandardizeXValues = New System.Windows.Forms.CheckBox()
      Me.CheckStandardizeYValues = New System.Windows.Forms.CheckBox()
      Me.LabelConfidenceEllipses = New System.Windows.Forms.Label()
      Me.DividerConfidenceEllipses = New System.Windows.Forms.GroupBox()
      Me.LabelConfEllipseDisplayMode = New System.Windows.Forms.Label()
      Me.LabelConfidenceLevel = New System.Windows.Forms.Label()
      Me.ComboConfEllipseDisplayMode = New System.Windows.Forms.ComboBox()
      Me.ComboConfidenceLevel = New System.Windows.Forms.ComboBox()
      Me.SuspendLayout()
      '
      'LabelStandardization
      '
      Me.LabelStandardization.Location = New System.Drawing.Point(6, 20)
      Me.LabelStandardization.Name = "LabelStandardization"
      Me.LabelStandardization.Size = New System.Drawing.Size(277, 20)
      Me.LabelStandardization.TabIndex = 0
      Me.LabelStandardization.Text = "Standardization"
      '
      'DividerStandardization
      '
      Me.DividerStandardization.Location = New System.Drawing.Point(9, 36)
      Me.DividerStandardization.Name = "DividerStandardization"
      Me.DividerStandardization.Size = New System.Drawing.Size(400, 4)
      Me.DividerStandardization.TabIndex = 1
      Me.DividerStandardization.TabStop = False
      '
      'CheckStandardizeXValues
      '
      Me.CheckStandardizeXValues.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.CheckStandardizeXValues.Location = New System.Drawing.Point(23, 45)
      Me.CheckStandardizeXValues.Name = "CheckStandardizeXValues"
      Me.CheckStandardizeXValues.Size = New System.Drawing.Size(176, 16)
      Me.CheckStandardizeXValues.TabIndex = 2
      Me.CheckStandardizeXValues.Text = "&X Values"
      '
      'CheckStandardizeYValues
      '
      Me.CheckStandardizeYValues.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.CheckStandardizeYValues.Location = New System.Drawing.Point(23, 67)
      Me.CheckStandardizeYValues.Name = "CheckStandardizeYValues"
      Me.CheckStandardizeYValues.Size = New System.Drawing.Size(176, 17)
      Me.CheckStandardizeYValues.TabIndex = 3
      Me.CheckStandardizeYValues.Text = "&Y Values"
      '
      'LabelConfidenceEllipses
      '
      Me.LabelConfidenceEllipses.Location = New System.Drawing.Point(6, 122)
      Me.LabelConfidenceEllipses.Name = "LabelConfidenceEllipses"
      Me.LabelConfidenceEllipses.Size = New System.Drawing.Size(418, 13)
      Me.LabelConfidenceEllipses.TabIndex = 4
      Me.LabelConfidenceEllipses.Text = "Confidence Ellipses (Assuming Underlying Bivariate Normal)"
      '
      'DividerConfidenceEllipses
      '
      Me.DividerConfidenceEllipses.Location = New System.Drawing.Point(9, 138)
      Me.DividerConfidenceEllipses.Name = "DividerConfidenceEllipses"
      Me.DividerConfidenceEllipses.Size = New System.Drawing.Size(400, 3)
      Me.DividerConfidenceEllipses.TabIndex = 5
      Me.DividerConfidenceEllipses.TabStop = False
      '
      'LabelConfEllipseDisplayMode
      '
      Me.LabelConfEllipseDisplayMode.Location = New System.Drawing.Point(23, 150)
      Me.LabelConfEllipseDisplayMode.Name = "LabelConfEllipseDisplayMode"
      Me.LabelConfEllipseDisplayMode.Size = New System.Drawing.Size(176, 18)
      Me.LabelConfEllipseDisplayMode.TabIndex = 6
      Me.LabelConfEllipseDisplayMode.Text = "&Display"
      '
      'LabelConfidenceLevel
      '
      Me.LabelConfidenceLevel.Location = New System.Drawing.Point(23, 177)
      Me.LabelConfidenceLevel.Name = "LabelConfidenceLevel"
      Me.LabelConfidenceLevel.Size = New System.Drawing.Size(176, 18)
      Me.LabelConfidenceLevel.TabIndex = 8
      Me.LabelConfidenceLevel.Text = "&Confidence Level"
      '
      'ComboConfEllipseDisplayMode
      '
      Me.ComboConfEllipseDisplayMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.ComboConfEllipseDisplayMode.ItemHeight = 13
      Me.ComboConfEllipseDisplayMode.Items.AddRange(New Object() {"Always", "Only For Multiple Curves", "Never"})
      Me.ComboConfEllipseDisplayMode.Location = New System.Drawing.Point(205, 147)
      Me.ComboConfEllipseDisplayMode.Name = "ComboConfEllipseDisplayMode"
      Me.ComboConfEllipseDisplayMode.Size = New System.Drawing.Size(204, 21)
      Me.ComboConfEllipseDisplayMode.TabIndex = 7
      '
      'ComboConfidenceLevel
      '
      Me.ComboConfidenceLevel.ItemHeight = 13
      Me.ComboConfidenceLevel.Location = New System.Drawing.Point(205, 174)
      Me.ComboConfidenceLevel.Name = "ComboConfidenceLevel"
      Me.ComboConfidenceLevel.Size = New System.Drawing.Size(86, 21)
      Me.ComboConfidenceLevel.TabIndex = 9
      '
      'ScatterOptionsControl
      '
      Me.Controls.Add(Me.ComboConfidenceLevel)
      Me.Controls.Add(Me.ComboConfEllipseDisplayMode)
      Me.Controls.Add(Me.LabelConfidenceLevel)
      Me.Controls.Add(Me.LabelConfEllipseDisplayMode)
      Me.Controls.Add(Me.LabelConfidenceEllipses)
      Me.Controls.Add(Me.DividerConfidenceEllipses)
      Me.Controls.Add(Me.DividerStandardization)
      Me.Controls.Add(Me.CheckStandardizeXValues)
      Me.Controls.Add(Me.CheckStandardizeYValues)
      Me.Controls.Add(Me.LabelStandardization)
      Me.Name = "ScatterOptionsControl"
      Me.Size = New System.Drawing.Size(427, 431)
      Me.ResumeLayout(False)

    End Sub

  End Class

End Namespace
