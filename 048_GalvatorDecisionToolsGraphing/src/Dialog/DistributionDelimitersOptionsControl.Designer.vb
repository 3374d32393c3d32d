Namespace Dialog
Partial Class DistributionDelimitersOptionsControl
    Inherits OptionsControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ColorComboDelimiter = New Galvator.DecisionTools.Graphing.Dialog.ColorCombo
        Me.FontSelectorDelimiter = New Galvator.DecisionTools.Graphing.Dialog.FontSelector
        Me.CheckBoxAutomaticFormatting = New System.Windows.Forms.CheckBox
        Me.LabelFont = New System.Windows.Forms.Label
        Me.LabelColor = New System.Windows.Forms.Label
        Me.CheckBoxDisplayDelimiters = New System.Windows.Forms.CheckBox
        Me.DividerFormatting = New System.Windows.Forms.GroupBox
        Me.LabelFormatting = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.LabelShading = New System.Windows.Forms.Label
        Me.ComboShading = New System.Windows.Forms.ComboBox
        Me.LabelNumDelimitedCurves = New System.Windows.Forms.Label
        Me.TextNumDelimitedCurves = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'ColorComboDelimiter
        '
        Me.ColorComboDelimiter.Location = New System.Drawing.Point(205, 159)
        Me.ColorComboDelimiter.Name = "ColorComboDelimiter"
        Me.ColorComboDelimiter.Size = New System.Drawing.Size(204, 21)
        Me.ColorComboDelimiter.TabIndex = 10
        Me.ColorComboDelimiter.Text = "ColorCombo1"
        '
        'FontSelectorDelimiter
        '
        Me.FontSelectorDelimiter.Location = New System.Drawing.Point(205, 186)
        Me.FontSelectorDelimiter.Name = "FontSelectorDelimiter"
        Me.FontSelectorDelimiter.SelectedFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontSelectorDelimiter.Size = New System.Drawing.Size(204, 21)
        Me.FontSelectorDelimiter.TabIndex = 12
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
        'LabelFont
        '
        Me.LabelFont.Location = New System.Drawing.Point(23, 191)
        Me.LabelFont.Name = "LabelFont"
        Me.LabelFont.Size = New System.Drawing.Size(176, 15)
        Me.LabelFont.TabIndex = 11
        Me.LabelFont.Text = "&Font"
        '
        'LabelColor
        '
        Me.LabelColor.Location = New System.Drawing.Point(23, 163)
        Me.LabelColor.Name = "LabelColor"
        Me.LabelColor.Size = New System.Drawing.Size(176, 18)
        Me.LabelColor.TabIndex = 9
        Me.LabelColor.Text = "&Color"
        '
        'CheckBoxDisplayDelimiters
        '
        Me.CheckBoxDisplayDelimiters.Location = New System.Drawing.Point(9, 18)
        Me.CheckBoxDisplayDelimiters.Name = "CheckBoxDisplayDelimiters"
        Me.CheckBoxDisplayDelimiters.Size = New System.Drawing.Size(341, 24)
        Me.CheckBoxDisplayDelimiters.TabIndex = 0
        Me.CheckBoxDisplayDelimiters.Text = "&Display Delimiters"
        '
        'DividerFormatting
        '
        Me.DividerFormatting.Location = New System.Drawing.Point(9, 150)
        Me.DividerFormatting.Name = "DividerFormatting"
        Me.DividerFormatting.Size = New System.Drawing.Size(400, 3)
        Me.DividerFormatting.TabIndex = 8
        Me.DividerFormatting.TabStop = False
        '
        'LabelFormatting
        '
        Me.LabelFormatting.Location = New System.Drawing.Point(6, 134)
        Me.LabelFormatting.Name = "LabelFormatting"
        Me.LabelFormatting.Size = New System.Drawing.Size(134, 13)
        Me.LabelFormatting.TabIndex = 6
        Me.LabelFormatting.Text = "Formatting"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(9, 39)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(400, 3)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'LabelShading
        '
        Me.LabelShading.Location = New System.Drawing.Point(23, 52)
        Me.LabelShading.Name = "LabelShading"
        Me.LabelShading.Size = New System.Drawing.Size(176, 18)
        Me.LabelShading.TabIndex = 2
        Me.LabelShading.Text = "&Shading"
        '
        'ComboShading
        '
        Me.ComboShading.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboShading.FormattingEnabled = True
        Me.ComboShading.Items.AddRange(New Object() {"None", "Area Outside Delimiters", "Area Between Delimiters"})
        Me.ComboShading.Location = New System.Drawing.Point(205, 49)
        Me.ComboShading.Name = "ComboShading"
        Me.ComboShading.Size = New System.Drawing.Size(204, 21)
        Me.ComboShading.TabIndex = 3
        '
        'LabelNumDelimitedCurves
        '
        Me.LabelNumDelimitedCurves.Location = New System.Drawing.Point(23, 79)
        Me.LabelNumDelimitedCurves.Name = "LabelNumDelimitedCurves"
        Me.LabelNumDelimitedCurves.Size = New System.Drawing.Size(176, 18)
        Me.LabelNumDelimitedCurves.TabIndex = 4
        Me.LabelNumDelimitedCurves.Text = "# D&elimited Curves"
        '
        'TextNumDelimitedCurves
        '
        Me.TextNumDelimitedCurves.Location = New System.Drawing.Point(205, 76)
        Me.TextNumDelimitedCurves.Name = "TextNumDelimitedCurves"
        Me.TextNumDelimitedCurves.Size = New System.Drawing.Size(204, 21)
        Me.TextNumDelimitedCurves.TabIndex = 5
        '
        'DistributionDelimitersOptionsControl
        '
        Me.Controls.Add(Me.TextNumDelimitedCurves)
        Me.Controls.Add(Me.LabelNumDelimitedCurves)
        Me.Controls.Add(Me.ComboShading)
        Me.Controls.Add(Me.LabelShading)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.DividerFormatting)
        Me.Controls.Add(Me.LabelFont)
        Me.Controls.Add(Me.CheckBoxAutomaticFormatting)
        Me.Controls.Add(Me.LabelColor)
        Me.Controls.Add(Me.LabelFormatting)
        Me.Controls.Add(Me.ColorComboDelimiter)
        Me.Controls.Add(Me.FontSelectorDelimiter)
        Me.Controls.Add(Me.CheckBoxDisplayDelimiters)
        Me.Name = "DistributionDelimitersOptionsControl"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ColorComboDelimiter As ColorCombo
    Friend WithEvents FontSelectorDelimiter As FontSelector
    Friend WithEvents LabelFont As System.Windows.Forms.Label
    Friend WithEvents LabelColor As System.Windows.Forms.Label
    Friend WithEvents CheckBoxDisplayDelimiters As System.Windows.Forms.CheckBox
    Friend WithEvents DividerFormatting As System.Windows.Forms.GroupBox
    Friend WithEvents LabelFormatting As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelShading As System.Windows.Forms.Label
    Friend WithEvents ComboShading As System.Windows.Forms.ComboBox
    Friend WithEvents LabelNumDelimitedCurves As System.Windows.Forms.Label
    Friend WithEvents TextNumDelimitedCurves As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxAutomaticFormatting As System.Windows.Forms.CheckBox

End Class
End Namespace
