Namespace Dialog
Partial Friend NotInheritable Class GraphTitleOptionsControl
    Inherits OptionsControl

    Friend WithEvents CheckBoxDisplayTitles As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAutomaticFormatting As System.Windows.Forms.CheckBox
    Friend WithEvents AutoComboTitle As AutoCombo
    Friend WithEvents LabelTitle As System.Windows.Forms.Label
    Friend WithEvents AutoComboDescription As AutoCombo
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelFormatting As System.Windows.Forms.Label
    Friend WithEvents LabelDescriptionFont As System.Windows.Forms.Label
    Friend WithEvents FontSelectorDescription As FontSelector
    Friend WithEvents LabelTitleFont As System.Windows.Forms.Label
    Friend WithEvents FontSelectorTitle As FontSelector
    Friend WithEvents ColorComboTitle As ColorCombo
    Friend WithEvents LabelColor As System.Windows.Forms.Label
    Friend WithEvents DividerTitleText As System.Windows.Forms.GroupBox
    Friend WithEvents LabelDescription As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoComboTitle = New Galvator.DecisionTools.Graphing.Dialog.AutoCombo
        Me.LabelTitle = New System.Windows.Forms.Label
        Me.AutoComboDescription = New Galvator.DecisionTools.Graphing.Dialog.AutoCombo
        Me.LabelDescription = New System.Windows.Forms.Label
        Me.CheckBoxAutomaticFormatting = New System.Windows.Forms.CheckBox
        Me.CheckBoxDisplayTitles = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.LabelFormatting = New System.Windows.Forms.Label
        Me.LabelDescriptionFont = New System.Windows.Forms.Label
        Me.FontSelectorDescription = New Galvator.DecisionTools.Graphing.Dialog.FontSelector
        Me.LabelTitleFont = New System.Windows.Forms.Label
        Me.FontSelectorTitle = New Galvator.DecisionTools.Graphing.Dialog.FontSelector
        Me.ColorComboTitle = New Galvator.DecisionTools.Graphing.Dialog.ColorCombo
        Me.LabelColor = New System.Windows.Forms.Label
        Me.DividerTitleText = New System.Windows.Forms.GroupBox
        Me.SuspendLayout()
        '
        'AutoComboTitle
        '
        Me.AutoComboTitle.Location = New System.Drawing.Point(205, 48)
        Me.AutoComboTitle.Name = "AutoComboTitle"
        Me.AutoComboTitle.Size = New System.Drawing.Size(204, 21)
        Me.AutoComboTitle.TabIndex = 3
        Me.AutoComboTitle.Text = "AutoCombo1"
        '
        'LabelTitle
        '
        Me.LabelTitle.Location = New System.Drawing.Point(23, 51)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.Size = New System.Drawing.Size(176, 18)
        Me.LabelTitle.TabIndex = 2
        Me.LabelTitle.Text = "&Title"
        '
        'AutoComboDescription
        '
        Me.AutoComboDescription.Location = New System.Drawing.Point(205, 76)
        Me.AutoComboDescription.Name = "AutoComboDescription"
        Me.AutoComboDescription.Size = New System.Drawing.Size(204, 21)
        Me.AutoComboDescription.TabIndex = 5
        Me.AutoComboDescription.Text = "AutoCombo1"
        '
        'LabelDescription
        '
        Me.LabelDescription.Location = New System.Drawing.Point(23, 79)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(176, 18)
        Me.LabelDescription.TabIndex = 4
        Me.LabelDescription.Text = "D&escription"
        '
        'CheckBoxAutomaticFormatting
        '
        Me.CheckBoxAutomaticFormatting.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxAutomaticFormatting.Location = New System.Drawing.Point(205, 129)
        Me.CheckBoxAutomaticFormatting.Name = "CheckBoxAutomaticFormatting"
        Me.CheckBoxAutomaticFormatting.Size = New System.Drawing.Size(204, 24)
        Me.CheckBoxAutomaticFormatting.TabIndex = 7
        Me.CheckBoxAutomaticFormatting.Text = "&Automatic"
        '
        'CheckBoxDisplayTitles
        '
        Me.CheckBoxDisplayTitles.Location = New System.Drawing.Point(9, 18)
        Me.CheckBoxDisplayTitles.Name = "CheckBoxDisplayTitles"
        Me.CheckBoxDisplayTitles.Size = New System.Drawing.Size(206, 24)
        Me.CheckBoxDisplayTitles.TabIndex = 0
        Me.CheckBoxDisplayTitles.Text = "&Display Title"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(9, 150)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(400, 3)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        '
        'LabelFormatting
        '
        Me.LabelFormatting.Location = New System.Drawing.Point(6, 134)
        Me.LabelFormatting.Name = "LabelFormatting"
        Me.LabelFormatting.Size = New System.Drawing.Size(137, 13)
        Me.LabelFormatting.TabIndex = 6
        Me.LabelFormatting.Text = "Formatting"
        '
        'LabelDescriptionFont
        '
        Me.LabelDescriptionFont.Location = New System.Drawing.Point(23, 219)
        Me.LabelDescriptionFont.Name = "LabelDescriptionFont"
        Me.LabelDescriptionFont.Size = New System.Drawing.Size(176, 17)
        Me.LabelDescriptionFont.TabIndex = 13
        Me.LabelDescriptionFont.Text = "Description F&ont"
        '
        'FontSelectorDescription
        '
        Me.FontSelectorDescription.Location = New System.Drawing.Point(205, 215)
        Me.FontSelectorDescription.Name = "FontSelectorDescription"
        Me.FontSelectorDescription.SelectedFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontSelectorDescription.Size = New System.Drawing.Size(204, 21)
        Me.FontSelectorDescription.TabIndex = 14
        '
        'LabelTitleFont
        '
        Me.LabelTitleFont.Location = New System.Drawing.Point(23, 191)
        Me.LabelTitleFont.Name = "LabelTitleFont"
        Me.LabelTitleFont.Size = New System.Drawing.Size(176, 17)
        Me.LabelTitleFont.TabIndex = 11
        Me.LabelTitleFont.Text = "Title &Font"
        '
        'FontSelectorTitle
        '
        Me.FontSelectorTitle.Location = New System.Drawing.Point(205, 187)
        Me.FontSelectorTitle.Name = "FontSelectorTitle"
        Me.FontSelectorTitle.SelectedFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontSelectorTitle.Size = New System.Drawing.Size(204, 21)
        Me.FontSelectorTitle.TabIndex = 12
        '
        'ColorComboTitle
        '
        Me.ColorComboTitle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ColorComboTitle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorComboTitle.Location = New System.Drawing.Point(205, 159)
        Me.ColorComboTitle.MaxDropDownItems = 12
        Me.ColorComboTitle.Name = "ColorComboTitle"
        Me.ColorComboTitle.Size = New System.Drawing.Size(204, 22)
        Me.ColorComboTitle.TabIndex = 10
        '
        'LabelColor
        '
        Me.LabelColor.Location = New System.Drawing.Point(23, 163)
        Me.LabelColor.Name = "LabelColor"
        Me.LabelColor.Size = New System.Drawing.Size(176, 18)
        Me.LabelColor.TabIndex = 9
        Me.LabelColor.Text = "&Color"
        '
        'DividerTitleText
        '
        Me.DividerTitleText.Location = New System.Drawing.Point(9, 39)
        Me.DividerTitleText.Name = "DividerTitleText"
        Me.DividerTitleText.Size = New System.Drawing.Size(400, 3)
        Me.DividerTitleText.TabIndex = 1
        Me.DividerTitleText.TabStop = False
        '
        'GraphTitleOptionsControl
        '
        Me.Controls.Add(Me.AutoComboTitle)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.DividerTitleText)
        Me.Controls.Add(Me.AutoComboDescription)
        Me.Controls.Add(Me.LabelDescription)
        Me.Controls.Add(Me.LabelDescriptionFont)
        Me.Controls.Add(Me.FontSelectorDescription)
        Me.Controls.Add(Me.LabelTitleFont)
        Me.Controls.Add(Me.FontSelectorTitle)
        Me.Controls.Add(Me.ColorComboTitle)
        Me.Controls.Add(Me.LabelColor)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.CheckBoxAutomaticFormatting)
        Me.Controls.Add(Me.LabelFormatting)
        Me.Controls.Add(Me.CheckBoxDisplayTitles)
        Me.Name = "GraphTitleOptionsControl"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
