Imports System.ComponentModel

Namespace Dialog
Partial Class TornadoYAxisOptionsControl
    Inherits Galvator.DecisionTools.Graphing.Dialog.OptionsControl


#Region " Windows Form Designer generated code "

    ' Overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents FontSelectorTitle As FontSelector
    Friend WithEvents FontSelectorTickLabel As FontSelector
    Friend WithEvents ColorComboAxisColor As ColorCombo
    Friend WithEvents LabelTitleFont As System.Windows.Forms.Label
    Friend WithEvents LabelTickLabelFont As System.Windows.Forms.Label
    Friend WithEvents LabelAxisColor As System.Windows.Forms.Label
    Friend WithEvents CheckBoxAutomaticFormatting As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayGridLines As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayTickLabels As System.Windows.Forms.CheckBox
    Friend WithEvents AutoComboTitle As AutoCombo
    Friend WithEvents CheckBoxDisplayAxis As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDisplayTitle As System.Windows.Forms.CheckBox
    Friend WithEvents DividerDisplay As System.Windows.Forms.GroupBox
    Friend WithEvents DividerFormatting As System.Windows.Forms.GroupBox
    Friend WithEvents LabelDisplay As System.Windows.Forms.Label
    Friend WithEvents CheckBoxDisplayBarValues As System.Windows.Forms.CheckBox
    Friend WithEvents LabelFormatting As System.Windows.Forms.Label
#End Region

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.FontSelectorTitle = New Galvator.DecisionTools.Graphing.Dialog.FontSelector()
        Me.FontSelectorTickLabel = New Galvator.DecisionTools.Graphing.Dialog.FontSelector()
        Me.ColorComboAxisColor = New Galvator.DecisionTools.Graphing.Dialog.ColorCombo()
        Me.LabelTitleFont = New System.Windows.Forms.Label()
        Me.LabelTickLabelFont = New System.Windows.Forms.Label()
        Me.LabelAxisColor = New System.Windows.Forms.Label()
        Me.CheckBoxAutomaticFormatting = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayTitle = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayGridLines = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayTickLabels = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDisplayAxis = New System.Windows.Forms.CheckBox()
        Me.AutoComboTitle = New Galvator.DecisionTools.Graphing.Dialog.AutoCombo()
        Me.DividerDisplay = New System.Windows.Forms.GroupBox()
        Me.DividerFormatting = New System.Windows.Forms.GroupBox()
        Me.LabelFormatting = New System.Windows.Forms.Label()
        Me.LabelDisplay = New System.Windows.Forms.Label()
        Me.CheckBoxDisplayBarValues = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'FontSelectorTitle
        '
        Me.FontSelectorTitle.Location = New System.Drawing.Point(205, 281)
        Me.FontSelectorTitle.Name = "FontSelectorTitle"
        Me.FontSelectorTitle.Size = New System.Drawing.Size(204, 21)
        Me.FontSelectorTitle.TabIndex = 27
        '
        'FontSelectorTickLabel
        '
        Me.FontSelectorTickLabel.Location = New System.Drawing.Point(205, 255)
        Me.FontSelectorTickLabel.Name = "FontSelectorTickLabel"
        Me.FontSelectorTickLabel.Size = New System.Drawing.Size(204, 21)
        Me.FontSelectorTickLabel.TabIndex = 25
        '
        'ColorComboAxisColor
        '
        Me.ColorComboAxisColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ColorComboAxisColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorComboAxisColor.ItemHeight = 15
        Me.ColorComboAxisColor.Location = New System.Drawing.Point(205, 228)
        Me.ColorComboAxisColor.MaxDropDownItems = 12
        Me.ColorComboAxisColor.Name = "ColorComboAxisColor"
        Me.ColorComboAxisColor.SelectedColor = System.Drawing.Color.Empty
        Me.ColorComboAxisColor.Size = New System.Drawing.Size(204, 21)
        Me.ColorComboAxisColor.TabIndex = 23
        '
        'LabelTitleFont
        '
        Me.LabelTitleFont.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelTitleFont.Location = New System.Drawing.Point(23, 281)
        Me.LabelTitleFont.Name = "LabelTitleFont"
        Me.LabelTitleFont.Size = New System.Drawing.Size(176, 20)
        Me.LabelTitleFont.TabIndex = 26
        Me.LabelTitleFont.Text = "T&itle Font"
        '
        'LabelTickLabelFont
        '
        Me.LabelTickLabelFont.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelTickLabelFont.Location = New System.Drawing.Point(23, 255)
        Me.LabelTickLabelFont.Name = "LabelTickLabelFont"
        Me.LabelTickLabelFont.Size = New System.Drawing.Size(176, 26)
        Me.LabelTickLabelFont.TabIndex = 24
        Me.LabelTickLabelFont.Text = "Tick &Label Font"
        '
        'LabelAxisColor
        '
        Me.LabelAxisColor.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelAxisColor.Location = New System.Drawing.Point(23, 231)
        Me.LabelAxisColor.Name = "LabelAxisColor"
        Me.LabelAxisColor.Size = New System.Drawing.Size(176, 21)
        Me.LabelAxisColor.TabIndex = 22
        Me.LabelAxisColor.Text = "&Color"
        '
        'CheckBoxAutomaticFormatting
        '
        Me.CheckBoxAutomaticFormatting.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxAutomaticFormatting.Location = New System.Drawing.Point(205, 198)
        Me.CheckBoxAutomaticFormatting.Name = "CheckBoxAutomaticFormatting"
        Me.CheckBoxAutomaticFormatting.Size = New System.Drawing.Size(204, 24)
        Me.CheckBoxAutomaticFormatting.TabIndex = 20
        Me.CheckBoxAutomaticFormatting.Text = "Aut&omatic"
        '
        'CheckBoxDisplayTitle
        '
        Me.CheckBoxDisplayTitle.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxDisplayTitle.Location = New System.Drawing.Point(23, 118)
        Me.CheckBoxDisplayTitle.Name = "CheckBoxDisplayTitle"
        Me.CheckBoxDisplayTitle.Size = New System.Drawing.Size(96, 18)
        Me.CheckBoxDisplayTitle.TabIndex = 6
        Me.CheckBoxDisplayTitle.Text = "&Title"
        '
        'CheckBoxDisplayGridLines
        '
        Me.CheckBoxDisplayGridLines.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxDisplayGridLines.Location = New System.Drawing.Point(23, 69)
        Me.CheckBoxDisplayGridLines.Name = "CheckBoxDisplayGridLines"
        Me.CheckBoxDisplayGridLines.Size = New System.Drawing.Size(204, 18)
        Me.CheckBoxDisplayGridLines.TabIndex = 3
        Me.CheckBoxDisplayGridLines.Text = "&Grid Lines"
        '
        'CheckBoxDisplayTickLabels
        '
        Me.CheckBoxDisplayTickLabels.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxDisplayTickLabels.Location = New System.Drawing.Point(23, 93)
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
        Me.AutoComboTitle.Location = New System.Drawing.Point(125, 117)
        Me.AutoComboTitle.Name = "AutoComboTitle"
        Me.AutoComboTitle.Size = New System.Drawing.Size(284, 21)
        Me.AutoComboTitle.TabIndex = 7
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
        Me.DividerFormatting.Location = New System.Drawing.Point(9, 220)
        Me.DividerFormatting.Name = "DividerFormatting"
        Me.DividerFormatting.Size = New System.Drawing.Size(400, 3)
        Me.DividerFormatting.TabIndex = 21
        Me.DividerFormatting.TabStop = False
        '
        'LabelFormatting
        '
        Me.LabelFormatting.AutoSize = True
        Me.LabelFormatting.Location = New System.Drawing.Point(6, 204)
        Me.LabelFormatting.Name = "LabelFormatting"
        Me.LabelFormatting.Size = New System.Drawing.Size(59, 13)
        Me.LabelFormatting.TabIndex = 19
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
        'CheckBoxDisplayBarValues
        '
        Me.CheckBoxDisplayBarValues.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxDisplayBarValues.Location = New System.Drawing.Point(23, 142)
        Me.CheckBoxDisplayBarValues.Name = "CheckBoxDisplayBarValues"
        Me.CheckBoxDisplayBarValues.Size = New System.Drawing.Size(204, 18)
        Me.CheckBoxDisplayBarValues.TabIndex = 28
        Me.CheckBoxDisplayBarValues.Text = "&Bar Values"
        '
        'TornadoYAxisOptionsControl
        '
        Me.Controls.Add(Me.CheckBoxDisplayBarValues)
        Me.Controls.Add(Me.DividerDisplay)
        Me.Controls.Add(Me.LabelDisplay)
        Me.Controls.Add(Me.DividerFormatting)
        Me.Controls.Add(Me.FontSelectorTitle)
        Me.Controls.Add(Me.LabelFormatting)
        Me.Controls.Add(Me.FontSelectorTickLabel)
        Me.Controls.Add(Me.ColorComboAxisColor)
        Me.Controls.Add(Me.CheckBoxDisplayAxis)
        Me.Controls.Add(Me.LabelTitleFont)
        Me.Controls.Add(Me.LabelTickLabelFont)
        Me.Controls.Add(Me.CheckBoxDisplayTitle)
        Me.Controls.Add(Me.LabelAxisColor)
        Me.Controls.Add(Me.CheckBoxDisplayTickLabels)
        Me.Controls.Add(Me.CheckBoxDisplayGridLines)
        Me.Controls.Add(Me.CheckBoxAutomaticFormatting)
        Me.Controls.Add(Me.AutoComboTitle)
        Me.Name = "TornadoYAxisOptionsControl"
        Me.Size = New System.Drawing.Size(427, 441)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
