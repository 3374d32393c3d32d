Namespace Dialog
Partial Class ScatterDelimitersOptionsControl
    Inherits OptionsControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ColorComboDelimiter As ColorCombo
    Friend WithEvents FontSelectorDelimiter As FontSelector
    Friend WithEvents LabelFont As System.Windows.Forms.Label
    Friend WithEvents LabelColor As System.Windows.Forms.Label
    Friend WithEvents CheckBoxDisplayDelimiters As System.Windows.Forms.CheckBox
    Friend WithEvents DividerFormatting As System.Windows.Forms.GroupBox
    Friend WithEvents LabelFormatting As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelOptions As System.Windows.Forms.Label
    Friend WithEvents LabelNumDelimitedCurves As System.Windows.Forms.Label
    Friend WithEvents TextNumDelimitedCurves As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxAutomaticFormatting As System.Windows.Forms.CheckBox
    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ColorComboDelimiter = New Galvator.DecisionTools.Graphing.Dialog.ColorCombo
        Me.FontSelectorDelimiter = New Galvator.DecisionTools.Graphing.Dialog.FontSelector
        Me.CheckBoxAutomaticFormatting = New System.Windows.Forms.CheckBox
        Me.LabelFont = New System.Windows.Forms.Label
        Me.LabelColor = New System.Windows.Forms.Label
        Me.CheckBoxDisplayDelimiters = New System.Windows.Forms.CheckBox
        Me.DividerFormatting = New System.Windows.Forms.GroupBox
        Me.LabelFormatting = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.LabelOptions = New System.Windows.Forms.Label
        Me.LabelNumDelimitedCurves = New System.Windows.Forms.Label
        Me.TextNumDelimitedCurves = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'ColorComboDelimiter
        '
        Me.ColorComboDelimiter.Location = New System.Drawing.Point(205, 211)
        Me.ColorComboDelimiter.Name = "ColorComboDelimiter"
        Me.ColorComboDelimiter.Size = New System.Drawing.Size(204, 21)
        Me.ColorComboDelimiter.TabIndex = 11
        Me.ColorComboDelimiter.Text = "ColorCombo1"
        '
        'FontSelectorDelimiter
        '
        Me.FontSelectorDelimiter.Location = New System.Drawing.Point(205, 238)
        Me.FontSelectorDelimiter.Name = "FontSelectorDelimiter"
        Me.FontSelectorDelimiter.SelectedFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontSelectorDelimiter.Size = New System.Drawing.Size(204, 21)
        Me.FontSelectorDelimiter.TabIndex = 13
        '
        'CheckBoxAutomaticFormatting
        '
        Me.CheckBoxAutomaticFormatting.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxAutomaticFormatting.Location = New System.Drawing.Point(205, 181)
        Me.CheckBoxAutomaticFormatting.Name = "CheckBoxAutomaticFormatting"
        Me.CheckBoxAutomaticFormatting.Size = New System.Drawing.Size(204, 24)
        Me.CheckBoxAutomaticFormatting.TabIndex = 8
        Me.CheckBoxAutomaticFormatting.Text = "&Automatic"
        '
        'LabelFont
        '
        Me.LabelFont.Location = New System.Drawing.Point(23, 243)
        Me.LabelFont.Name = "LabelFont"
        Me.LabelFont.Size = New System.Drawing.Size(176, 15)
        Me.LabelFont.TabIndex = 12
        Me.LabelFont.Text = "&Font"
        '
        'LabelColor
        '
        Me.LabelColor.Location = New System.Drawing.Point(23, 215)
        Me.LabelColor.Name = "LabelColor"
        Me.LabelColor.Size = New System.Drawing.Size(176, 18)
        Me.LabelColor.TabIndex = 10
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
        Me.DividerFormatting.Location = New System.Drawing.Point(9, 202)
        Me.DividerFormatting.Name = "DividerFormatting"
        Me.DividerFormatting.Size = New System.Drawing.Size(400, 3)
        Me.DividerFormatting.TabIndex = 9
        Me.DividerFormatting.TabStop = False
        '
        'LabelFormatting
        '
        Me.LabelFormatting.Location = New System.Drawing.Point(6, 186)
        Me.LabelFormatting.Name = "LabelFormatting"
        Me.LabelFormatting.Size = New System.Drawing.Size(134, 13)
        Me.LabelFormatting.TabIndex = 7
        Me.LabelFormatting.Text = "Formatting"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(9, 91)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(400, 3)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        '
        'LabelOptions
        '
        Me.LabelOptions.Location = New System.Drawing.Point(6, 75)
        Me.LabelOptions.Name = "LabelOptions"
        Me.LabelOptions.Size = New System.Drawing.Size(137, 13)
        Me.LabelOptions.TabIndex = 1
        Me.LabelOptions.Text = "Options"
        '
        'LabelNumDelimitedCurves
        '
        Me.LabelNumDelimitedCurves.Location = New System.Drawing.Point(23, 103)
        Me.LabelNumDelimitedCurves.Name = "LabelNumDelimitedCurves"
        Me.LabelNumDelimitedCurves.Size = New System.Drawing.Size(176, 18)
        Me.LabelNumDelimitedCurves.TabIndex = 5
        Me.LabelNumDelimitedCurves.Text = "# D&elimited Curves"
        '
        'TextNumDelimitedCurves
        '
        Me.TextNumDelimitedCurves.Location = New System.Drawing.Point(205, 100)
        Me.TextNumDelimitedCurves.Name = "TextNumDelimitedCurves"
        Me.TextNumDelimitedCurves.Size = New System.Drawing.Size(204, 21)
        Me.TextNumDelimitedCurves.TabIndex = 6
        '
        'ScatterDelimitersOptionsControl
        '
        Me.Controls.Add(Me.TextNumDelimitedCurves)
        Me.Controls.Add(Me.LabelNumDelimitedCurves)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.LabelOptions)
        Me.Controls.Add(Me.DividerFormatting)
        Me.Controls.Add(Me.LabelFont)
        Me.Controls.Add(Me.CheckBoxAutomaticFormatting)
        Me.Controls.Add(Me.LabelColor)
        Me.Controls.Add(Me.LabelFormatting)
        Me.Controls.Add(Me.ColorComboDelimiter)
        Me.Controls.Add(Me.FontSelectorDelimiter)
        Me.Controls.Add(Me.CheckBoxDisplayDelimiters)
        Me.Name = "ScatterDelimitersOptionsControl"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
