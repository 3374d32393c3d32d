Namespace Dialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LegendOptionsControlSimple
    Inherits OptionsControl

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CheckBoxAutomaticFormatting = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.LabelFormatting = New System.Windows.Forms.Label
        Me.FontSelectorLegend = New Galvator.DecisionTools.Graphing.Dialog.FontSelector
        Me.ColorComboLegend = New Galvator.DecisionTools.Graphing.Dialog.ColorCombo
        Me.LabelLegendFont = New System.Windows.Forms.Label
        Me.LabelLegendColor = New System.Windows.Forms.Label
        Me.ComboLegendPosition = New System.Windows.Forms.ComboBox
        Me.LabelLegendPosition = New System.Windows.Forms.Label
        Me.CheckBoxDisplayLegend = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.SuspendLayout()
        '
        'CheckBoxAutomaticFormatting
        '
        Me.CheckBoxAutomaticFormatting.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxAutomaticFormatting.Location = New System.Drawing.Point(205, 112)
        Me.CheckBoxAutomaticFormatting.Name = "CheckBoxAutomaticFormatting"
        Me.CheckBoxAutomaticFormatting.Size = New System.Drawing.Size(203, 18)
        Me.CheckBoxAutomaticFormatting.TabIndex = 5
        Me.CheckBoxAutomaticFormatting.Text = "&Automatic"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(9, 130)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(400, 3)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        '
        'LabelFormatting
        '
        Me.LabelFormatting.Location = New System.Drawing.Point(6, 114)
        Me.LabelFormatting.Name = "LabelFormatting"
        Me.LabelFormatting.Size = New System.Drawing.Size(193, 13)
        Me.LabelFormatting.TabIndex = 4
        Me.LabelFormatting.Text = "Formatting"
        '
        'FontSelectorLegend
        '
        Me.FontSelectorLegend.Location = New System.Drawing.Point(205, 166)
        Me.FontSelectorLegend.Name = "FontSelectorLegend"
        Me.FontSelectorLegend.SelectedFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontSelectorLegend.Size = New System.Drawing.Size(203, 21)
        Me.FontSelectorLegend.TabIndex = 10
        '
        'ColorComboLegend
        '
        Me.ColorComboLegend.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ColorComboLegend.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorComboLegend.Location = New System.Drawing.Point(205, 139)
        Me.ColorComboLegend.MaxDropDownItems = 12
        Me.ColorComboLegend.Name = "ColorComboLegend"
        Me.ColorComboLegend.Size = New System.Drawing.Size(204, 22)
        Me.ColorComboLegend.TabIndex = 8
        '
        'LabelLegendFont
        '
        Me.LabelLegendFont.Location = New System.Drawing.Point(23, 166)
        Me.LabelLegendFont.Name = "LabelLegendFont"
        Me.LabelLegendFont.Size = New System.Drawing.Size(176, 20)
        Me.LabelLegendFont.TabIndex = 9
        Me.LabelLegendFont.Text = "&Font"
        '
        'LabelLegendColor
        '
        Me.LabelLegendColor.Location = New System.Drawing.Point(23, 142)
        Me.LabelLegendColor.Name = "LabelLegendColor"
        Me.LabelLegendColor.Size = New System.Drawing.Size(176, 19)
        Me.LabelLegendColor.TabIndex = 7
        Me.LabelLegendColor.Text = "&Color"
        '
        'ComboLegendPosition
        '
        Me.ComboLegendPosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboLegendPosition.ItemHeight = 13
        Me.ComboLegendPosition.Items.AddRange(New Object() {"Automatic", "Right of Graph", "Bottom of Graph"})
        Me.ComboLegendPosition.Location = New System.Drawing.Point(205, 48)
        Me.ComboLegendPosition.Name = "ComboLegendPosition"
        Me.ComboLegendPosition.Size = New System.Drawing.Size(203, 21)
        Me.ComboLegendPosition.TabIndex = 3
        '
        'LabelLegendPosition
        '
        Me.LabelLegendPosition.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelLegendPosition.Location = New System.Drawing.Point(17, 51)
        Me.LabelLegendPosition.Name = "LabelLegendPosition"
        Me.LabelLegendPosition.Size = New System.Drawing.Size(174, 18)
        Me.LabelLegendPosition.TabIndex = 2
        Me.LabelLegendPosition.Text = "&Placement"
        '
        'CheckBoxDisplayLegend
        '
        Me.CheckBoxDisplayLegend.Location = New System.Drawing.Point(9, 18)
        Me.CheckBoxDisplayLegend.Name = "CheckBoxDisplayLegend"
        Me.CheckBoxDisplayLegend.Size = New System.Drawing.Size(341, 24)
        Me.CheckBoxDisplayLegend.TabIndex = 0
        Me.CheckBoxDisplayLegend.Text = "&Display Legend"
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(9, 39)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(400, 3)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        '
        'LegendOptionsControlSimple
        '
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.CheckBoxDisplayLegend)
        Me.Controls.Add(Me.LabelLegendPosition)
        Me.Controls.Add(Me.ComboLegendPosition)
        Me.Controls.Add(Me.CheckBoxAutomaticFormatting)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.LabelFormatting)
        Me.Controls.Add(Me.FontSelectorLegend)
        Me.Controls.Add(Me.ColorComboLegend)
        Me.Controls.Add(Me.LabelLegendFont)
        Me.Controls.Add(Me.LabelLegendColor)
        Me.Name = "LegendOptionsControlSimple"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CheckBoxAutomaticFormatting As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelFormatting As System.Windows.Forms.Label
    Friend WithEvents FontSelectorLegend As FontSelector
    Friend WithEvents ColorComboLegend As ColorCombo
    Friend WithEvents LabelLegendFont As System.Windows.Forms.Label
    Friend WithEvents LabelLegendColor As System.Windows.Forms.Label
    Friend WithEvents ComboLegendPosition As System.Windows.Forms.ComboBox
    Friend WithEvents LabelLegendPosition As System.Windows.Forms.Label
    Friend WithEvents CheckBoxDisplayLegend As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
End Class
End Namespace
