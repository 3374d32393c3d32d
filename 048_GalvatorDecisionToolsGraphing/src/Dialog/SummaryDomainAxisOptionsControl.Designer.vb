Namespace Dialog
    Partial Class SummaryDomainAxisOptionsControl
        Inherits OptionsControl

        'This control is used with UserControl and overrides the Dispose method to 
        'clean up any components that were used.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not (components Is Nothing) Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Friend WithEvents FontSelectorSimulationLabel As Galvator.DecisionTools.Graphing.Dialog.FontSelector
        Friend WithEvents FontSelectorTitle As Galvator.DecisionTools.Graphing.Dialog.FontSelector
        Friend WithEvents FontSelectorTickLabel As Galvator.DecisionTools.Graphing.Dialog.FontSelector
        Friend WithEvents ColorComboAxisColor As Galvator.DecisionTools.Graphing.Dialog.ColorCombo
        Friend WithEvents LabelSimulationLabelFont As System.Windows.Forms.Label
        Friend WithEvents LabelTitleFont As System.Windows.Forms.Label
        Friend WithEvents LabelTickLabelFont As System.Windows.Forms.Label
        Friend WithEvents LabelAxisColor As System.Windows.Forms.Label
        Friend WithEvents CheckBoxAutomaticFormatting As System.Windows.Forms.CheckBox
        Friend WithEvents CheckBoxDisplaySimulationLabels As System.Windows.Forms.CheckBox
        Friend WithEvents CheckBoxDisplayGridLines As System.Windows.Forms.CheckBox
        Friend WithEvents CheckBoxDisplayTickLabels As System.Windows.Forms.CheckBox
        Friend WithEvents AutoComboTitle As Galvator.DecisionTools.Graphing.Dialog.AutoCombo
        Friend WithEvents CheckBoxDisplayAxis As System.Windows.Forms.CheckBox
        Friend WithEvents CheckBoxDisplayTitle As System.Windows.Forms.CheckBox
        Friend WithEvents DividerDisplay As System.Windows.Forms.GroupBox
        Friend WithEvents DividerFormatting As System.Windows.Forms.GroupBox
        Friend WithEvents LabelDisplay As System.Windows.Forms.Label
        Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
        Friend WithEvents LabelTickLabeling As System.Windows.Forms.Label
        Friend WithEvents LabelTickLabelingUnits As System.Windows.Forms.Label
        Friend WithEvents CheckBoxAutomaticTickLabeling As System.Windows.Forms.CheckBox
        Friend WithEvents ComboBoxTickLabelingUnits As System.Windows.Forms.ComboBox
        Friend WithEvents ComboBoxTickLabelingStartingMonth As System.Windows.Forms.ComboBox
        Friend WithEvents LabelTickLabelingStartingValue As System.Windows.Forms.Label
        Friend WithEvents LabelTickLabelingIncrement As System.Windows.Forms.Label
        Friend WithEvents TextBoxTickLabelingIncrement As System.Windows.Forms.TextBox
        Friend WithEvents TextBoxTickLabelingStartingYear As System.Windows.Forms.TextBox
        Friend WithEvents ComboTickLabelOrientation As System.Windows.Forms.ComboBox
        Friend WithEvents LabelTickLabelOrientation As System.Windows.Forms.Label
        Friend WithEvents LabelFormatting As System.Windows.Forms.Label

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.FontSelectorSimulationLabel = New Galvator.DecisionTools.Graphing.Dialog.FontSelector
            Me.FontSelectorTitle = New Galvator.DecisionTools.Graphing.Dialog.FontSelector
            Me.FontSelectorTickLabel = New Galvator.DecisionTools.Graphing.Dialog.FontSelector
            Me.ColorComboAxisColor = New Galvator.DecisionTools.Graphing.Dialog.ColorCombo
            Me.LabelSimulationLabelFont = New System.Windows.Forms.Label
            Me.LabelTitleFont = New System.Windows.Forms.Label
            Me.LabelTickLabelFont = New System.Windows.Forms.Label
            Me.LabelAxisColor = New System.Windows.Forms.Label
            Me.CheckBoxAutomaticFormatting = New System.Windows.Forms.CheckBox
            Me.CheckBoxDisplayTitle = New System.Windows.Forms.CheckBox
            Me.CheckBoxDisplaySimulationLabels = New System.Windows.Forms.CheckBox
            Me.CheckBoxDisplayGridLines = New System.Windows.Forms.CheckBox
            Me.CheckBoxDisplayTickLabels = New System.Windows.Forms.CheckBox
            Me.CheckBoxDisplayAxis = New System.Windows.Forms.CheckBox
            Me.AutoComboTitle = New Galvator.DecisionTools.Graphing.Dialog.AutoCombo
            Me.DividerDisplay = New System.Windows.Forms.GroupBox
            Me.DividerFormatting = New System.Windows.Forms.GroupBox
            Me.LabelFormatting = New System.Windows.Forms.Label
            Me.LabelDisplay = New System.Windows.Forms.Label
            Me.GroupBox1 = New System.Windows.Forms.GroupBox
            Me.LabelTickLabeling = New System.Windows.Forms.Label
            Me.LabelTickLabelingUnits = New System.Windows.Forms.Label
            Me.CheckBoxAutomaticTickLabeling = New System.Windows.Forms.CheckBox
            Me.ComboBoxTickLabelingUnits = New System.Windows.Forms.ComboBox
            Me.ComboBoxTickLabelingStartingMonth = New System.Windows.Forms.ComboBox
            Me.LabelTickLabelingStartingValue = New System.Windows.Forms.Label
            Me.LabelTickLabelingIncrement = New System.Windows.Forms.Label
            Me.TextBoxTickLabelingIncrement = New System.Windows.Forms.TextBox
            Me.TextBoxTickLabelingStartingYear = New System.Windows.Forms.TextBox
            Me.ComboTickLabelOrientation = New System.Windows.Forms.ComboBox
            Me.LabelTickLabelOrientation = New System.Windows.Forms.Label
            Me.SuspendLayout()
            '
            'FontSelectorSimulationLabel
            '
            Me.FontSelectorSimulationLabel.Location = New System.Drawing.Point(205, 381)
            Me.FontSelectorSimulationLabel.Name = "FontSelectorSimulationLabel"
            Me.FontSelectorSimulationLabel.Size = New System.Drawing.Size(204, 20)
            Me.FontSelectorSimulationLabel.TabIndex = 28
            '
            'FontSelectorTitle
            '
            Me.FontSelectorTitle.Location = New System.Drawing.Point(205, 355)
            Me.FontSelectorTitle.Name = "FontSelectorTitle"
            Me.FontSelectorTitle.Size = New System.Drawing.Size(204, 20)
            Me.FontSelectorTitle.TabIndex = 26
            '
            'FontSelectorTickLabel
            '
            Me.FontSelectorTickLabel.Location = New System.Drawing.Point(205, 329)
            Me.FontSelectorTickLabel.Name = "FontSelectorTickLabel"
            Me.FontSelectorTickLabel.Size = New System.Drawing.Size(204, 20)
            Me.FontSelectorTickLabel.TabIndex = 24
            '
            'ColorComboAxisColor
            '
            Me.ColorComboAxisColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
            Me.ColorComboAxisColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.ColorComboAxisColor.ItemHeight = 15
            Me.ColorComboAxisColor.Location = New System.Drawing.Point(205, 303)
            Me.ColorComboAxisColor.MaxDropDownItems = 12
            Me.ColorComboAxisColor.Name = "ColorComboAxisColor"
            Me.ColorComboAxisColor.SelectedColor = System.Drawing.Color.Empty
            Me.ColorComboAxisColor.Size = New System.Drawing.Size(204, 21)
            Me.ColorComboAxisColor.TabIndex = 22
            '
            'LabelSimulationLabelFont
            '
            Me.LabelSimulationLabelFont.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.LabelSimulationLabelFont.Location = New System.Drawing.Point(23, 385)
            Me.LabelSimulationLabelFont.Name = "LabelSimulationLabelFont"
            Me.LabelSimulationLabelFont.Size = New System.Drawing.Size(176, 16)
            Me.LabelSimulationLabelFont.TabIndex = 27
            Me.LabelSimulationLabelFont.Text = "Si&mulation Label Font"
            '
            'LabelTitleFont
            '
            Me.LabelTitleFont.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.LabelTitleFont.Location = New System.Drawing.Point(23, 359)
            Me.LabelTitleFont.Name = "LabelTitleFont"
            Me.LabelTitleFont.Size = New System.Drawing.Size(176, 16)
            Me.LabelTitleFont.TabIndex = 25
            Me.LabelTitleFont.Text = "Title Fo&nt"
            '
            'LabelTickLabelFont
            '
            Me.LabelTickLabelFont.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.LabelTickLabelFont.Location = New System.Drawing.Point(23, 333)
            Me.LabelTickLabelFont.Name = "LabelTickLabelFont"
            Me.LabelTickLabelFont.Size = New System.Drawing.Size(176, 16)
            Me.LabelTickLabelFont.TabIndex = 23
            Me.LabelTickLabelFont.Text = "Tick Label &Font"
            '
            'LabelAxisColor
            '
            Me.LabelAxisColor.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.LabelAxisColor.Location = New System.Drawing.Point(23, 306)
            Me.LabelAxisColor.Name = "LabelAxisColor"
            Me.LabelAxisColor.Size = New System.Drawing.Size(176, 18)
            Me.LabelAxisColor.TabIndex = 21
            Me.LabelAxisColor.Text = "&Color"
            '
            'CheckBoxAutomaticFormatting
            '
            Me.CheckBoxAutomaticFormatting.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.CheckBoxAutomaticFormatting.Location = New System.Drawing.Point(205, 273)
            Me.CheckBoxAutomaticFormatting.Name = "CheckBoxAutomaticFormatting"
            Me.CheckBoxAutomaticFormatting.Size = New System.Drawing.Size(204, 24)
            Me.CheckBoxAutomaticFormatting.TabIndex = 19
            Me.CheckBoxAutomaticFormatting.Text = "Aut&omatic"
            '
            'CheckBoxDisplayTitle
            '
            Me.CheckBoxDisplayTitle.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.CheckBoxDisplayTitle.Location = New System.Drawing.Point(23, 67)
            Me.CheckBoxDisplayTitle.Name = "CheckBoxDisplayTitle"
            Me.CheckBoxDisplayTitle.Size = New System.Drawing.Size(117, 17)
            Me.CheckBoxDisplayTitle.TabIndex = 3
            Me.CheckBoxDisplayTitle.Text = "A&xis Title"
            '
            'CheckBoxDisplaySimulationLabels
            '
            Me.CheckBoxDisplaySimulationLabels.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.CheckBoxDisplaySimulationLabels.Location = New System.Drawing.Point(23, 112)
            Me.CheckBoxDisplaySimulationLabels.Name = "CheckBoxDisplaySimulationLabels"
            Me.CheckBoxDisplaySimulationLabels.Size = New System.Drawing.Size(176, 18)
            Me.CheckBoxDisplaySimulationLabels.TabIndex = 6
            Me.CheckBoxDisplaySimulationLabels.Text = "&Simulation Labels"
            '
            'CheckBoxDisplayGridLines
            '
            Me.CheckBoxDisplayGridLines.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.CheckBoxDisplayGridLines.Location = New System.Drawing.Point(205, 113)
            Me.CheckBoxDisplayGridLines.Name = "CheckBoxDisplayGridLines"
            Me.CheckBoxDisplayGridLines.Size = New System.Drawing.Size(204, 17)
            Me.CheckBoxDisplayGridLines.TabIndex = 7
            Me.CheckBoxDisplayGridLines.Text = "&Grid Lines"
            '
            'CheckBoxDisplayTickLabels
            '
            Me.CheckBoxDisplayTickLabels.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.CheckBoxDisplayTickLabels.Location = New System.Drawing.Point(23, 90)
            Me.CheckBoxDisplayTickLabels.Name = "CheckBoxDisplayTickLabels"
            Me.CheckBoxDisplayTickLabels.Size = New System.Drawing.Size(184, 17)
            Me.CheckBoxDisplayTickLabels.TabIndex = 5
            Me.CheckBoxDisplayTickLabels.Text = "&Tick Labels"
            '
            'CheckBoxDisplayAxis
            '
            Me.CheckBoxDisplayAxis.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.CheckBoxDisplayAxis.Location = New System.Drawing.Point(23, 45)
            Me.CheckBoxDisplayAxis.Name = "CheckBoxDisplayAxis"
            Me.CheckBoxDisplayAxis.Size = New System.Drawing.Size(184, 17)
            Me.CheckBoxDisplayAxis.TabIndex = 2
            Me.CheckBoxDisplayAxis.Text = "&Axis"
            '
            'AutoComboTitle
            '
            Me.AutoComboTitle.ItemHeight = 13
            Me.AutoComboTitle.Location = New System.Drawing.Point(146, 65)
            Me.AutoComboTitle.Name = "AutoComboTitle"
            Me.AutoComboTitle.Size = New System.Drawing.Size(263, 21)
            Me.AutoComboTitle.TabIndex = 4
            Me.AutoComboTitle.Text = "AutoComboTitle"
            '
            'DividerDisplay
            '
            Me.DividerDisplay.Location = New System.Drawing.Point(9, 36)
            Me.DividerDisplay.Name = "DividerDisplay"
            Me.DividerDisplay.Size = New System.Drawing.Size(400, 3)
            Me.DividerDisplay.TabIndex = 1
            Me.DividerDisplay.TabStop = False
            '
            'DividerFormatting
            '
            Me.DividerFormatting.Location = New System.Drawing.Point(9, 294)
            Me.DividerFormatting.Name = "DividerFormatting"
            Me.DividerFormatting.Size = New System.Drawing.Size(400, 3)
            Me.DividerFormatting.TabIndex = 20
            Me.DividerFormatting.TabStop = False
            '
            'LabelFormatting
            '
            Me.LabelFormatting.AutoSize = True
            Me.LabelFormatting.Location = New System.Drawing.Point(6, 278)
            Me.LabelFormatting.Name = "LabelFormatting"
            Me.LabelFormatting.Size = New System.Drawing.Size(59, 13)
            Me.LabelFormatting.TabIndex = 18
            Me.LabelFormatting.Text = "Formatting"
            '
            'LabelDisplay
            '
            Me.LabelDisplay.Location = New System.Drawing.Point(6, 20)
            Me.LabelDisplay.Name = "LabelDisplay"
            Me.LabelDisplay.Size = New System.Drawing.Size(127, 13)
            Me.LabelDisplay.TabIndex = 0
            Me.LabelDisplay.Text = "Display"
            '
            'GroupBox1
            '
            Me.GroupBox1.Location = New System.Drawing.Point(9, 171)
            Me.GroupBox1.Name = "GroupBox1"
            Me.GroupBox1.Size = New System.Drawing.Size(400, 3)
            Me.GroupBox1.TabIndex = 10
            Me.GroupBox1.TabStop = False
            '
            'LabelTickLabeling
            '
            Me.LabelTickLabeling.AutoSize = True
            Me.LabelTickLabeling.Location = New System.Drawing.Point(6, 155)
            Me.LabelTickLabeling.Name = "LabelTickLabeling"
            Me.LabelTickLabeling.Size = New System.Drawing.Size(67, 13)
            Me.LabelTickLabeling.TabIndex = 8
            Me.LabelTickLabeling.Text = "Tick Labeling"
            '
            'LabelTickLabelingUnits
            '
            Me.LabelTickLabelingUnits.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.LabelTickLabelingUnits.Location = New System.Drawing.Point(23, 183)
            Me.LabelTickLabelingUnits.Name = "LabelTickLabelingUnits"
            Me.LabelTickLabelingUnits.Size = New System.Drawing.Size(176, 18)
            Me.LabelTickLabelingUnits.TabIndex = 11
            Me.LabelTickLabelingUnits.Text = "&Units"
            '
            'CheckBoxAutomaticTickLabeling
            '
            Me.CheckBoxAutomaticTickLabeling.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.CheckBoxAutomaticTickLabeling.Location = New System.Drawing.Point(205, 150)
            Me.CheckBoxAutomaticTickLabeling.Name = "CheckBoxAutomaticTickLabeling"
            Me.CheckBoxAutomaticTickLabeling.Size = New System.Drawing.Size(204, 24)
            Me.CheckBoxAutomaticTickLabeling.TabIndex = 9
            Me.CheckBoxAutomaticTickLabeling.Text = "&Automatic"
            '
            'ComboBoxTickLabelingUnits
            '
            Me.ComboBoxTickLabelingUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.ComboBoxTickLabelingUnits.FormattingEnabled = True
            Me.ComboBoxTickLabelingUnits.Location = New System.Drawing.Point(205, 180)
            Me.ComboBoxTickLabelingUnits.Name = "ComboBoxTickLabelingUnits"
            Me.ComboBoxTickLabelingUnits.Size = New System.Drawing.Size(204, 21)
            Me.ComboBoxTickLabelingUnits.TabIndex = 12
            '
            'ComboBoxTickLabelingStartingMonth
            '
            Me.ComboBoxTickLabelingStartingMonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.ComboBoxTickLabelingStartingMonth.FormattingEnabled = True
            Me.ComboBoxTickLabelingStartingMonth.Location = New System.Drawing.Point(205, 207)
            Me.ComboBoxTickLabelingStartingMonth.Name = "ComboBoxTickLabelingStartingMonth"
            Me.ComboBoxTickLabelingStartingMonth.Size = New System.Drawing.Size(96, 21)
            Me.ComboBoxTickLabelingStartingMonth.TabIndex = 14
            '
            'LabelTickLabelingStartingValue
            '
            Me.LabelTickLabelingStartingValue.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.LabelTickLabelingStartingValue.Location = New System.Drawing.Point(23, 210)
            Me.LabelTickLabelingStartingValue.Name = "LabelTickLabelingStartingValue"
            Me.LabelTickLabelingStartingValue.Size = New System.Drawing.Size(176, 18)
            Me.LabelTickLabelingStartingValue.TabIndex = 13
            Me.LabelTickLabelingStartingValue.Text = "Sta&rting Value"
            '
            'LabelTickLabelingIncrement
            '
            Me.LabelTickLabelingIncrement.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.LabelTickLabelingIncrement.Location = New System.Drawing.Point(23, 237)
            Me.LabelTickLabelingIncrement.Name = "LabelTickLabelingIncrement"
            Me.LabelTickLabelingIncrement.Size = New System.Drawing.Size(176, 18)
            Me.LabelTickLabelingIncrement.TabIndex = 16
            Me.LabelTickLabelingIncrement.Text = "&Increment"
            '
            'TextBoxTickLabelingIncrement
            '
            Me.TextBoxTickLabelingIncrement.Location = New System.Drawing.Point(205, 234)
            Me.TextBoxTickLabelingIncrement.Name = "TextBoxTickLabelingIncrement"
            Me.TextBoxTickLabelingIncrement.Size = New System.Drawing.Size(204, 21)
            Me.TextBoxTickLabelingIncrement.TabIndex = 17
            '
            'TextBoxTickLabelingStartingYear
            '
            Me.TextBoxTickLabelingStartingYear.Location = New System.Drawing.Point(307, 207)
            Me.TextBoxTickLabelingStartingYear.Name = "TextBoxTickLabelingStartingYear"
            Me.TextBoxTickLabelingStartingYear.Size = New System.Drawing.Size(102, 21)
            Me.TextBoxTickLabelingStartingYear.TabIndex = 15
            '
            'ComboTickLabelOrientation
            '
            Me.ComboTickLabelOrientation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.ComboTickLabelOrientation.FormattingEnabled = True
            Me.ComboTickLabelOrientation.Location = New System.Drawing.Point(205, 408)
            Me.ComboTickLabelOrientation.Name = "ComboTickLabelOrientation"
            Me.ComboTickLabelOrientation.Size = New System.Drawing.Size(204, 21)
            Me.ComboTickLabelOrientation.TabIndex = 30
            '
            'LabelTickLabelOrientation
            '
            Me.LabelTickLabelOrientation.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.LabelTickLabelOrientation.Location = New System.Drawing.Point(23, 411)
            Me.LabelTickLabelOrientation.Name = "LabelTickLabelOrientation"
            Me.LabelTickLabelOrientation.Size = New System.Drawing.Size(176, 16)
            Me.LabelTickLabelOrientation.TabIndex = 29
            Me.LabelTickLabelOrientation.Text = "Tick La&bel Orientation"
            '
            'SummaryDomainAxisOptionsControl
            '
            Me.Controls.Add(Me.ComboTickLabelOrientation)
            Me.Controls.Add(Me.LabelTickLabelOrientation)
            Me.Controls.Add(Me.TextBoxTickLabelingIncrement)
            Me.Controls.Add(Me.LabelTickLabelingIncrement)
            Me.Controls.Add(Me.ComboBoxTickLabelingStartingMonth)
            Me.Controls.Add(Me.LabelTickLabelingStartingValue)
            Me.Controls.Add(Me.ComboBoxTickLabelingUnits)
            Me.Controls.Add(Me.GroupBox1)
            Me.Controls.Add(Me.LabelTickLabeling)
            Me.Controls.Add(Me.LabelTickLabelingUnits)
            Me.Controls.Add(Me.CheckBoxAutomaticTickLabeling)
            Me.Controls.Add(Me.LabelDisplay)
            Me.Controls.Add(Me.FontSelectorSimulationLabel)
            Me.Controls.Add(Me.DividerFormatting)
            Me.Controls.Add(Me.FontSelectorTitle)
            Me.Controls.Add(Me.LabelFormatting)
            Me.Controls.Add(Me.FontSelectorTickLabel)
            Me.Controls.Add(Me.DividerDisplay)
            Me.Controls.Add(Me.ColorComboAxisColor)
            Me.Controls.Add(Me.LabelSimulationLabelFont)
            Me.Controls.Add(Me.CheckBoxDisplayAxis)
            Me.Controls.Add(Me.LabelTitleFont)
            Me.Controls.Add(Me.CheckBoxDisplaySimulationLabels)
            Me.Controls.Add(Me.LabelTickLabelFont)
            Me.Controls.Add(Me.CheckBoxDisplayTitle)
            Me.Controls.Add(Me.LabelAxisColor)
            Me.Controls.Add(Me.CheckBoxDisplayTickLabels)
            Me.Controls.Add(Me.CheckBoxDisplayGridLines)
            Me.Controls.Add(Me.CheckBoxAutomaticFormatting)
            Me.Controls.Add(Me.AutoComboTitle)
            Me.Controls.Add(Me.TextBoxTickLabelingStartingYear)
            Me.Name = "SummaryDomainAxisOptionsControl"
            Me.Size = New System.Drawing.Size(427, 441)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

    End Class
End Namespace
