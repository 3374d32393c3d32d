Namespace Dialog
Partial Friend NotInheritable Class NumericAxisOptionsControl
    Inherits OptionsControl

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents FontSelectorScaleFactor As Galvator.DecisionTools.Graphing.Dialog.FontSelector
    Friend WithEvents FontSelectorTitle As Galvator.DecisionTools.Graphing.Dialog.FontSelector
    Friend WithEvents FontSelectorTickLabel As Galvator.DecisionTools.Graphing.Dialog.FontSelector
    Friend WithEvents ColorComboAxisColor As Galvator.DecisionTools.Graphing.Dialog.ColorCombo
    Friend WithEvents LabelScaleFactorFont As System.Windows.Forms.Label
    Friend WithEvents LabelTitleFont As System.Windows.Forms.Label
    Friend WithEvents LabelTickLabelFont As System.Windows.Forms.Label
    Friend WithEvents LabelAxisColor As System.Windows.Forms.Label
    Friend WithEvents CheckBoxAutomaticFormatting As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayScaleFactor As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayGridLines As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayTickLabels As System.Windows.Forms.CheckBox
    Friend WithEvents AutoComboTitle As Galvator.DecisionTools.Graphing.Dialog.AutoCombo
    Friend WithEvents CheckBoxDisplayAxis As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayTitle As System.Windows.Forms.CheckBox
    Friend WithEvents LabelScaling As System.Windows.Forms.Label
    Friend WithEvents AutoComboNumTicks As Galvator.DecisionTools.Graphing.Dialog.AutoCombo
    Friend WithEvents ComboBoxScaleFactor As System.Windows.Forms.ComboBox
    Friend WithEvents LabelScaleFactor As System.Windows.Forms.Label
    Friend WithEvents LabelNumTicks As System.Windows.Forms.Label
    Friend WithEvents TextBoxMaximum As System.Windows.Forms.TextBox
    Friend WithEvents LabelMaximum As System.Windows.Forms.Label
    Friend WithEvents TextBoxMinimum As System.Windows.Forms.TextBox
    Friend WithEvents LabelMinimum As System.Windows.Forms.Label
    Friend WithEvents CheckBoxAutomaticScaling As System.Windows.Forms.CheckBox
    Friend WithEvents DividerScaling As System.Windows.Forms.GroupBox
    Friend WithEvents DividerDisplay As System.Windows.Forms.GroupBox
    Friend WithEvents DividerFormatting As System.Windows.Forms.GroupBox
    Friend WithEvents LabelDisplay As System.Windows.Forms.Label
    Friend WithEvents LabelTickLabelOrientation As System.Windows.Forms.Label
    Friend WithEvents ComboTickLabelOrientation As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBoxLogScale As System.Windows.Forms.CheckBox
    Friend WithEvents LabelFormatting As System.Windows.Forms.Label


    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FontSelectorScaleFactor = New Galvator.DecisionTools.Graphing.Dialog.FontSelector()
        Me.FontSelectorTitle = New Galvator.DecisionTools.Graphing.Dialog.FontSelector()
        Me.FontSelectorTickLabel = New Galvator.DecisionTools.Graphing.Dialog.FontSelector()
        Me.ColorComboAxisColor = New Galvator.DecisionTools.Graphing.Dialog.ColorCombo()
        Me.LabelScaleFactorFont = New System.Windows.Forms.Label()
        Me.LabelTitleFont = New System.Windows.Forms.Label()
        Me.LabelTickLabelFont = New System.Windows.Forms.Label()
        Me.LabelAxisColor = New System.Windows.Forms.Label()
        Me.CheckBoxAutomaticFormatting = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayTitle = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayScaleFactor = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayGridLines = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayTickLabels = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayAxis = New System.Windows.Forms.CheckBox()
        Me.AutoComboTitle = New Galvator.DecisionTools.Graphing.Dialog.AutoCombo()
        Me.LabelScaling = New System.Windows.Forms.Label()
        Me.AutoComboNumTicks = New Galvator.DecisionTools.Graphing.Dialog.AutoCombo()
        Me.ComboBoxScaleFactor = New System.Windows.Forms.ComboBox()
        Me.LabelScaleFactor = New System.Windows.Forms.Label()
        Me.LabelNumTicks = New System.Windows.Forms.Label()
        Me.TextBoxMaximum = New System.Windows.Forms.TextBox()
        Me.LabelMaximum = New System.Windows.Forms.Label()
        Me.TextBoxMinimum = New System.Windows.Forms.TextBox()
        Me.LabelMinimum = New System.Windows.Forms.Label()
        Me.CheckBoxAutomaticScaling = New System.Windows.Forms.CheckBox()
        Me.DividerScaling = New System.Windows.Forms.GroupBox()
        Me.DividerDisplay = New System.Windows.Forms.GroupBox()
        Me.DividerFormatting = New System.Windows.Forms.GroupBox()
        Me.LabelFormatting = New System.Windows.Forms.Label()
        Me.LabelDisplay = New System.Windows.Forms.Label()
        Me.LabelTickLabelOrientation = New System.Windows.Forms.Label()
        Me.ComboTickLabelOrientation = New System.Windows.Forms.ComboBox()
        Me.CheckBoxLogScale = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'FontSelectorScaleFactor
        '
        Me.FontSelectorScaleFactor.Location = New System.Drawing.Point(205, 379)
        Me.FontSelectorScaleFactor.Name = "FontSelectorScaleFactor"
        Me.FontSelectorScaleFactor.Size = New System.Drawing.Size(204, 21)
        Me.FontSelectorScaleFactor.TabIndex = 30
        '
        'FontSelectorTitle
        '
        Me.FontSelectorTitle.Location = New System.Drawing.Point(205, 353)
        Me.FontSelectorTitle.Name = "FontSelectorTitle"
        Me.FontSelectorTitle.Size = New System.Drawing.Size(204, 21)
        Me.FontSelectorTitle.TabIndex = 28
        '
        'FontSelectorTickLabel
        '
        Me.FontSelectorTickLabel.Location = New System.Drawing.Point(205, 327)
        Me.FontSelectorTickLabel.Name = "FontSelectorTickLabel"
        Me.FontSelectorTickLabel.Size = New System.Drawing.Size(204, 21)
        Me.FontSelectorTickLabel.TabIndex = 26
        '
        'ColorComboAxisColor
        '
        Me.ColorComboAxisColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ColorComboAxisColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorComboAxisColor.ItemHeight = 15
        Me.ColorComboAxisColor.Location = New System.Drawing.Point(205, 300)
        Me.ColorComboAxisColor.MaxDropDownItems = 12
        Me.ColorComboAxisColor.Name = "ColorComboAxisColor"
        Me.ColorComboAxisColor.SelectedColor = System.Drawing.Color.Empty
        Me.ColorComboAxisColor.Size = New System.Drawing.Size(204, 21)
        Me.ColorComboAxisColor.TabIndex = 24
        '
        'LabelScaleFactorFont
        '
        Me.LabelScaleFactorFont.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelScaleFactorFont.Location = New System.Drawing.Point(23, 379)
        Me.LabelScaleFactorFont.Name = "LabelScaleFactorFont"
        Me.LabelScaleFactorFont.Size = New System.Drawing.Size(176, 20)
        Me.LabelScaleFactorFont.TabIndex = 29
        Me.LabelScaleFactorFont.Text = "Scale Facto&r Font"
        '
        'LabelTitleFont
        '
        Me.LabelTitleFont.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelTitleFont.Location = New System.Drawing.Point(23, 353)
        Me.LabelTitleFont.Name = "LabelTitleFont"
        Me.LabelTitleFont.Size = New System.Drawing.Size(176, 20)
        Me.LabelTitleFont.TabIndex = 27
        Me.LabelTitleFont.Text = "T&itle Font"
        '
        'LabelTickLabelFont
        '
        Me.LabelTickLabelFont.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelTickLabelFont.Location = New System.Drawing.Point(23, 327)
        Me.LabelTickLabelFont.Name = "LabelTickLabelFont"
        Me.LabelTickLabelFont.Size = New System.Drawing.Size(176, 46)
        Me.LabelTickLabelFont.TabIndex = 25
        Me.LabelTickLabelFont.Text = "Tick &Label Font"
        '
        'LabelAxisColor
        '
        Me.LabelAxisColor.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelAxisColor.Location = New System.Drawing.Point(23, 303)
        Me.LabelAxisColor.Name = "LabelAxisColor"
        Me.LabelAxisColor.Size = New System.Drawing.Size(176, 21)
        Me.LabelAxisColor.TabIndex = 23
        Me.LabelAxisColor.Text = "&Color"
        '
        'CheckBoxAutomaticFormatting
        '
        Me.CheckBoxAutomaticFormatting.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxAutomaticFormatting.Location = New System.Drawing.Point(205, 270)
        Me.CheckBoxAutomaticFormatting.Name = "CheckBoxAutomaticFormatting"
        Me.CheckBoxAutomaticFormatting.Size = New System.Drawing.Size(204, 24)
        Me.CheckBoxAutomaticFormatting.TabIndex = 21
        Me.CheckBoxAutomaticFormatting.Text = "Aut&omatic"
        '
        'CheckBoxDisplayTitle
        '
        Me.CheckBoxDisplayTitle.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxDisplayTitle.Location = New System.Drawing.Point(23, 93)
        Me.CheckBoxDisplayTitle.Name = "CheckBoxDisplayTitle"
        Me.CheckBoxDisplayTitle.Size = New System.Drawing.Size(96, 18)
        Me.CheckBoxDisplayTitle.TabIndex = 6
        Me.CheckBoxDisplayTitle.Text = "&Title"
        '
        'CheckBoxDisplayScaleFactor
        '
        Me.CheckBoxDisplayScaleFactor.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxDisplayScaleFactor.Location = New System.Drawing.Point(23, 69)
        Me.CheckBoxDisplayScaleFactor.Name = "CheckBoxDisplayScaleFactor"
        Me.CheckBoxDisplayScaleFactor.Size = New System.Drawing.Size(176, 18)
        Me.CheckBoxDisplayScaleFactor.TabIndex = 4
        Me.CheckBoxDisplayScaleFactor.Text = "&Scale Factor"
        '
        'CheckBoxDisplayGridLines
        '
        Me.CheckBoxDisplayGridLines.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxDisplayGridLines.Location = New System.Drawing.Point(205, 45)
        Me.CheckBoxDisplayGridLines.Name = "CheckBoxDisplayGridLines"
        Me.CheckBoxDisplayGridLines.Size = New System.Drawing.Size(204, 18)
        Me.CheckBoxDisplayGridLines.TabIndex = 3
        Me.CheckBoxDisplayGridLines.Text = "&Grid Lines"
        '
        'CheckBoxDisplayTickLabels
        '
        Me.CheckBoxDisplayTickLabels.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxDisplayTickLabels.Location = New System.Drawing.Point(205, 69)
        Me.CheckBoxDisplayTickLabels.Name = "CheckBoxDisplayTickLabels"
        Me.CheckBoxDisplayTickLabels.Size = New System.Drawing.Size(204, 18)
        Me.CheckBoxDisplayTickLabels.TabIndex = 5
        Me.CheckBoxDisplayTickLabels.Text = "Tic&k Labels"
        '
        'CheckBoxDisplayAxis
        '
        Me.CheckBoxDisplayAxis.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxDisplayAxis.Location = New System.Drawing.Point(23, 45)
        Me.CheckBoxDisplayAxis.Name = "CheckBoxDisplayAxis"
        Me.CheckBoxDisplayAxis.Size = New System.Drawing.Size(176, 18)
        Me.CheckBoxDisplayAxis.TabIndex = 2
        Me.CheckBoxDisplayAxis.Text = "&Axis"
        '
        'AutoComboTitle
        '
        Me.AutoComboTitle.ItemHeight = 13
        Me.AutoComboTitle.Location = New System.Drawing.Point(125, 92)
        Me.AutoComboTitle.Name = "AutoComboTitle"
        Me.AutoComboTitle.Size = New System.Drawing.Size(284, 21)
        Me.AutoComboTitle.TabIndex = 7
        Me.AutoComboTitle.Text = "AutoComboTitle"
        '
        'LabelScaling
        '
        Me.LabelScaling.Location = New System.Drawing.Point(6, 130)
        Me.LabelScaling.Name = "LabelScaling"
        Me.LabelScaling.Size = New System.Drawing.Size(134, 16)
        Me.LabelScaling.TabIndex = 8
        Me.LabelScaling.Text = "Scaling"
        '
        'AutoComboNumTicks
        '
        Me.AutoComboNumTicks.ItemHeight = 13
        Me.AutoComboNumTicks.Location = New System.Drawing.Point(205, 208)
        Me.AutoComboNumTicks.Name = "AutoComboNumTicks"
        Me.AutoComboNumTicks.Size = New System.Drawing.Size(204, 21)
        Me.AutoComboNumTicks.TabIndex = 17
        '
        'ComboBoxScaleFactor
        '
        Me.ComboBoxScaleFactor.ItemHeight = 13
        Me.ComboBoxScaleFactor.Location = New System.Drawing.Point(205, 234)
        Me.ComboBoxScaleFactor.Name = "ComboBoxScaleFactor"
        Me.ComboBoxScaleFactor.Size = New System.Drawing.Size(204, 21)
        Me.ComboBoxScaleFactor.TabIndex = 19
        '
        'LabelScaleFactor
        '
        Me.LabelScaleFactor.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelScaleFactor.Location = New System.Drawing.Point(23, 239)
        Me.LabelScaleFactor.Name = "LabelScaleFactor"
        Me.LabelScaleFactor.Size = New System.Drawing.Size(176, 16)
        Me.LabelScaleFactor.TabIndex = 18
        Me.LabelScaleFactor.Text = "Scale &Factor"
        '
        'LabelNumTicks
        '
        Me.LabelNumTicks.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelNumTicks.Location = New System.Drawing.Point(23, 212)
        Me.LabelNumTicks.Name = "LabelNumTicks"
        Me.LabelNumTicks.Size = New System.Drawing.Size(176, 16)
        Me.LabelNumTicks.TabIndex = 16
        Me.LabelNumTicks.Text = "&Number of Ticks"
        '
        'TextBoxMaximum
        '
        Me.TextBoxMaximum.Location = New System.Drawing.Point(205, 181)
        Me.TextBoxMaximum.Name = "TextBoxMaximum"
        Me.TextBoxMaximum.Size = New System.Drawing.Size(204, 21)
        Me.TextBoxMaximum.TabIndex = 15
        '
        'LabelMaximum
        '
        Me.LabelMaximum.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelMaximum.Location = New System.Drawing.Point(23, 184)
        Me.LabelMaximum.Name = "LabelMaximum"
        Me.LabelMaximum.Size = New System.Drawing.Size(176, 18)
        Me.LabelMaximum.TabIndex = 14
        Me.LabelMaximum.Text = "Ma&ximum"
        '
        'TextBoxMinimum
        '
        Me.TextBoxMinimum.Location = New System.Drawing.Point(205, 155)
        Me.TextBoxMinimum.Name = "TextBoxMinimum"
        Me.TextBoxMinimum.Size = New System.Drawing.Size(204, 21)
        Me.TextBoxMinimum.TabIndex = 13
        '
        'LabelMinimum
        '
        Me.LabelMinimum.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelMinimum.Location = New System.Drawing.Point(23, 158)
        Me.LabelMinimum.Name = "LabelMinimum"
        Me.LabelMinimum.Size = New System.Drawing.Size(176, 18)
        Me.LabelMinimum.TabIndex = 12
        Me.LabelMinimum.Text = "&Minimum"
        '
        'CheckBoxAutomaticScaling
        '
        Me.CheckBoxAutomaticScaling.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxAutomaticScaling.Location = New System.Drawing.Point(205, 128)
        Me.CheckBoxAutomaticScaling.Name = "CheckBoxAutomaticScaling"
        Me.CheckBoxAutomaticScaling.Size = New System.Drawing.Size(117, 18)
        Me.CheckBoxAutomaticScaling.TabIndex = 9
        Me.CheckBoxAutomaticScaling.Text = "A&utomatic"
        '
        'DividerScaling
        '
        Me.DividerScaling.Location = New System.Drawing.Point(9, 146)
        Me.DividerScaling.Name = "DividerScaling"
        Me.DividerScaling.Size = New System.Drawing.Size(400, 3)
        Me.DividerScaling.TabIndex = 11
        Me.DividerScaling.TabStop = False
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
        Me.DividerFormatting.Location = New System.Drawing.Point(9, 292)
        Me.DividerFormatting.Name = "DividerFormatting"
        Me.DividerFormatting.Size = New System.Drawing.Size(400, 3)
        Me.DividerFormatting.TabIndex = 22
        Me.DividerFormatting.TabStop = False
        '
        'LabelFormatting
        '
        Me.LabelFormatting.AutoSize = True
        Me.LabelFormatting.Location = New System.Drawing.Point(6, 276)
        Me.LabelFormatting.Name = "LabelFormatting"
        Me.LabelFormatting.Size = New System.Drawing.Size(59, 13)
        Me.LabelFormatting.TabIndex = 20
        Me.LabelFormatting.Text = "Formatting"
        '
        'LabelDisplay
        '
        Me.LabelDisplay.Location = New System.Drawing.Point(6, 20)
        Me.LabelDisplay.Name = "LabelDisplay"
        Me.LabelDisplay.Size = New System.Drawing.Size(134, 13)
        Me.LabelDisplay.TabIndex = 0
        Me.LabelDisplay.Text = "Display"
        '
        'LabelTickLabelOrientation
        '
        Me.LabelTickLabelOrientation.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelTickLabelOrientation.Location = New System.Drawing.Point(23, 408)
        Me.LabelTickLabelOrientation.Name = "LabelTickLabelOrientation"
        Me.LabelTickLabelOrientation.Size = New System.Drawing.Size(176, 16)
        Me.LabelTickLabelOrientation.TabIndex = 31
        Me.LabelTickLabelOrientation.Text = "Tick La&bel Orientation"
        '
        'ComboTickLabelOrientation
        '
        Me.ComboTickLabelOrientation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboTickLabelOrientation.FormattingEnabled = True
        Me.ComboTickLabelOrientation.Location = New System.Drawing.Point(205, 405)
        Me.ComboTickLabelOrientation.Name = "ComboTickLabelOrientation"
        Me.ComboTickLabelOrientation.Size = New System.Drawing.Size(204, 21)
        Me.ComboTickLabelOrientation.TabIndex = 32
        '
        'CheckBoxLogScale
        '
        Me.CheckBoxLogScale.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxLogScale.Location = New System.Drawing.Point(328, 128)
        Me.CheckBoxLogScale.Name = "CheckBoxLogScale"
        Me.CheckBoxLogScale.Size = New System.Drawing.Size(81, 18)
        Me.CheckBoxLogScale.TabIndex = 10
        Me.CheckBoxLogScale.Text = "Log"
        '
        'NumericAxisOptionsControl
        '
        Me.Controls.Add(Me.CheckBoxLogScale)
        Me.Controls.Add(Me.ComboTickLabelOrientation)
        Me.Controls.Add(Me.LabelTickLabelOrientation)
        Me.Controls.Add(Me.DividerDisplay)
        Me.Controls.Add(Me.LabelDisplay)
        Me.Controls.Add(Me.FontSelectorScaleFactor)
        Me.Controls.Add(Me.DividerFormatting)
        Me.Controls.Add(Me.FontSelectorTitle)
        Me.Controls.Add(Me.LabelFormatting)
        Me.Controls.Add(Me.FontSelectorTickLabel)
        Me.Controls.Add(Me.ColorComboAxisColor)
        Me.Controls.Add(Me.LabelScaleFactorFont)
        Me.Controls.Add(Me.CheckBoxDisplayAxis)
        Me.Controls.Add(Me.LabelTitleFont)
        Me.Controls.Add(Me.CheckBoxDisplayScaleFactor)
        Me.Controls.Add(Me.LabelTickLabelFont)
        Me.Controls.Add(Me.CheckBoxDisplayTitle)
        Me.Controls.Add(Me.LabelAxisColor)
        Me.Controls.Add(Me.CheckBoxDisplayTickLabels)
        Me.Controls.Add(Me.CheckBoxDisplayGridLines)
        Me.Controls.Add(Me.CheckBoxAutomaticFormatting)
        Me.Controls.Add(Me.DividerScaling)
        Me.Controls.Add(Me.AutoComboNumTicks)
        Me.Controls.Add(Me.ComboBoxScaleFactor)
        Me.Controls.Add(Me.AutoComboTitle)
        Me.Controls.Add(Me.LabelScaleFactor)
        Me.Controls.Add(Me.LabelNumTicks)
        Me.Controls.Add(Me.TextBoxMaximum)
        Me.Controls.Add(Me.LabelMaximum)
        Me.Controls.Add(Me.TextBoxMinimum)
        Me.Controls.Add(Me.LabelMinimum)
        Me.Controls.Add(Me.CheckBoxAutomaticScaling)
        Me.Controls.Add(Me.LabelScaling)
        Me.Name = "NumericAxisOptionsControl"
        Me.Size = New System.Drawing.Size(427, 441)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
