Namespace Dialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LegendOptionsControlTabular
    Inherits Galvator.DecisionTools.Graphing.Dialog.OptionsControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents CheckBoxAutomaticFormatting As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBoxFormatting As System.Windows.Forms.GroupBox
    Friend WithEvents LabelFormatting As System.Windows.Forms.Label
    Friend WithEvents FontSelectorLegend As Galvator.DecisionTools.Graphing.Dialog.FontSelector
    Friend WithEvents ColorComboLegend As Galvator.DecisionTools.Graphing.Dialog.ColorCombo
    Friend WithEvents LabelLegendFont As System.Windows.Forms.Label
    Friend WithEvents LabelLegendColor As System.Windows.Forms.Label
    Friend WithEvents ComboLegendPosition As System.Windows.Forms.ComboBox
    Friend WithEvents LabelLegendPosition As System.Windows.Forms.Label
    Friend WithEvents FontSelectorTable As Galvator.DecisionTools.Graphing.Dialog.FontSelector
    Friend WithEvents LabelTableFont As System.Windows.Forms.Label
    Friend WithEvents StatisticsList As System.Windows.Forms.CheckedListBox
    Friend WithEvents CheckAutomaticStatisticTable As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBoxStatisticsTable As System.Windows.Forms.GroupBox
    Friend WithEvents LabelStatisticsTable As System.Windows.Forms.Label
    Friend WithEvents LabelView As System.Windows.Forms.Label
    Friend WithEvents ComboLegendView As System.Windows.Forms.ComboBox
    Friend WithEvents RedefineButton As System.Windows.Forms.Button
    Friend WithEvents CheckBoxDisplayLegend As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents TextConfidenceLevel As System.Windows.Forms.TextBox
    Friend WithEvents LabelConfidenceLevel As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CheckBoxAutomaticFormatting = New System.Windows.Forms.CheckBox()
        Me.GroupBoxFormatting = New System.Windows.Forms.GroupBox()
        Me.LabelFormatting = New System.Windows.Forms.Label()
        Me.FontSelectorLegend = New Galvator.DecisionTools.Graphing.Dialog.FontSelector()
        Me.ColorComboLegend = New Galvator.DecisionTools.Graphing.Dialog.ColorCombo()
        Me.LabelLegendFont = New System.Windows.Forms.Label()
        Me.LabelLegendColor = New System.Windows.Forms.Label()
        Me.ComboLegendPosition = New System.Windows.Forms.ComboBox()
        Me.LabelLegendPosition = New System.Windows.Forms.Label()
        Me.FontSelectorTable = New Galvator.DecisionTools.Graphing.Dialog.FontSelector()
        Me.LabelTableFont = New System.Windows.Forms.Label()
        Me.StatisticsList = New System.Windows.Forms.CheckedListBox()
        Me.CheckAutomaticStatisticTable = New System.Windows.Forms.CheckBox()
        Me.GroupBoxStatisticsTable = New System.Windows.Forms.GroupBox()
        Me.LabelStatisticsTable = New System.Windows.Forms.Label()
        Me.LabelView = New System.Windows.Forms.Label()
        Me.ComboLegendView = New System.Windows.Forms.ComboBox()
        Me.RedefineButton = New System.Windows.Forms.Button()
        Me.CheckBoxDisplayLegend = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TextConfidenceLevel = New System.Windows.Forms.TextBox()
        Me.LabelConfidenceLevel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CheckBoxAutomaticFormatting
        '
        Me.CheckBoxAutomaticFormatting.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckBoxAutomaticFormatting.Location = New System.Drawing.Point(206, 316)
        Me.CheckBoxAutomaticFormatting.Name = "CheckBoxAutomaticFormatting"
        Me.CheckBoxAutomaticFormatting.Size = New System.Drawing.Size(204, 18)
        Me.CheckBoxAutomaticFormatting.TabIndex = 14
        Me.CheckBoxAutomaticFormatting.Text = "A&utomatic"
        '
        'GroupBoxFormatting
        '
        Me.GroupBoxFormatting.Location = New System.Drawing.Point(9, 334)
        Me.GroupBoxFormatting.Name = "GroupBoxFormatting"
        Me.GroupBoxFormatting.Size = New System.Drawing.Size(400, 3)
        Me.GroupBoxFormatting.TabIndex = 15
        Me.GroupBoxFormatting.TabStop = False
        '
        'LabelFormatting
        '
        Me.LabelFormatting.Location = New System.Drawing.Point(6, 318)
        Me.LabelFormatting.Name = "LabelFormatting"
        Me.LabelFormatting.Size = New System.Drawing.Size(194, 13)
        Me.LabelFormatting.TabIndex = 13
        Me.LabelFormatting.Text = "Formatting"
        '
        'FontSelectorLegend
        '
        Me.FontSelectorLegend.Location = New System.Drawing.Point(206, 372)
        Me.FontSelectorLegend.Name = "FontSelectorLegend"
        Me.FontSelectorLegend.SelectedFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontSelectorLegend.Size = New System.Drawing.Size(203, 21)
        Me.FontSelectorLegend.TabIndex = 19
        '
        'ColorComboLegend
        '
        Me.ColorComboLegend.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ColorComboLegend.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorComboLegend.Location = New System.Drawing.Point(206, 345)
        Me.ColorComboLegend.MaxDropDownItems = 12
        Me.ColorComboLegend.Name = "ColorComboLegend"
        Me.ColorComboLegend.Size = New System.Drawing.Size(204, 22)
        Me.ColorComboLegend.TabIndex = 17
        '
        'LabelLegendFont
        '
        Me.LabelLegendFont.Location = New System.Drawing.Point(23, 370)
        Me.LabelLegendFont.Name = "LabelLegendFont"
        Me.LabelLegendFont.Size = New System.Drawing.Size(177, 20)
        Me.LabelLegendFont.TabIndex = 18
        Me.LabelLegendFont.Text = "&Label Font"
        '
        'LabelLegendColor
        '
        Me.LabelLegendColor.Location = New System.Drawing.Point(23, 346)
        Me.LabelLegendColor.Name = "LabelLegendColor"
        Me.LabelLegendColor.Size = New System.Drawing.Size(177, 19)
        Me.LabelLegendColor.TabIndex = 16
        Me.LabelLegendColor.Text = "&Color"
        '
        'ComboLegendPosition
        '
        Me.ComboLegendPosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboLegendPosition.ItemHeight = 13
        Me.ComboLegendPosition.Items.AddRange(New Object() {"Automatic", "Right of Graph", "Bottom of Graph"})
        Me.ComboLegendPosition.Location = New System.Drawing.Point(206, 75)
        Me.ComboLegendPosition.Name = "ComboLegendPosition"
        Me.ComboLegendPosition.Size = New System.Drawing.Size(204, 21)
        Me.ComboLegendPosition.TabIndex = 5
        '
        'LabelLegendPosition
        '
        Me.LabelLegendPosition.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelLegendPosition.Location = New System.Drawing.Point(23, 78)
        Me.LabelLegendPosition.Name = "LabelLegendPosition"
        Me.LabelLegendPosition.Size = New System.Drawing.Size(177, 18)
        Me.LabelLegendPosition.TabIndex = 4
        Me.LabelLegendPosition.Text = "&Placement"
        '
        'FontSelectorTable
        '
        Me.FontSelectorTable.Location = New System.Drawing.Point(206, 398)
        Me.FontSelectorTable.Name = "FontSelectorTable"
        Me.FontSelectorTable.SelectedFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontSelectorTable.Size = New System.Drawing.Size(203, 21)
        Me.FontSelectorTable.TabIndex = 21
        '
        'LabelTableFont
        '
        Me.LabelTableFont.Location = New System.Drawing.Point(23, 396)
        Me.LabelTableFont.Name = "LabelTableFont"
        Me.LabelTableFont.Size = New System.Drawing.Size(177, 20)
        Me.LabelTableFont.TabIndex = 20
        Me.LabelTableFont.Text = "&Table Font"
        '
        'StatisticsList
        '
        Me.StatisticsList.CheckOnClick = True
        Me.StatisticsList.FormattingEnabled = True
        Me.StatisticsList.Items.AddRange(New Object() {"Foo", "Goo", "Hoo"})
        Me.StatisticsList.Location = New System.Drawing.Point(206, 151)
        Me.StatisticsList.Name = "StatisticsList"
        Me.StatisticsList.Size = New System.Drawing.Size(203, 132)
        Me.StatisticsList.TabIndex = 11
        '
        'CheckAutomaticStatisticTable
        '
        Me.CheckAutomaticStatisticTable.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckAutomaticStatisticTable.Location = New System.Drawing.Point(206, 124)
        Me.CheckAutomaticStatisticTable.Name = "CheckAutomaticStatisticTable"
        Me.CheckAutomaticStatisticTable.Size = New System.Drawing.Size(204, 18)
        Me.CheckAutomaticStatisticTable.TabIndex = 9
        Me.CheckAutomaticStatisticTable.Text = "&Automatic"
        '
        'GroupBoxStatisticsTable
        '
        Me.GroupBoxStatisticsTable.Location = New System.Drawing.Point(9, 142)
        Me.GroupBoxStatisticsTable.Name = "GroupBoxStatisticsTable"
        Me.GroupBoxStatisticsTable.Size = New System.Drawing.Size(400, 3)
        Me.GroupBoxStatisticsTable.TabIndex = 10
        Me.GroupBoxStatisticsTable.TabStop = False
        '
        'LabelStatisticsTable
        '
        Me.LabelStatisticsTable.Location = New System.Drawing.Point(6, 126)
        Me.LabelStatisticsTable.Name = "LabelStatisticsTable"
        Me.LabelStatisticsTable.Size = New System.Drawing.Size(194, 13)
        Me.LabelStatisticsTable.TabIndex = 8
        Me.LabelStatisticsTable.Text = "Statistics Table"
        '
        'LabelView
        '
        Me.LabelView.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelView.Location = New System.Drawing.Point(23, 51)
        Me.LabelView.Name = "LabelView"
        Me.LabelView.Size = New System.Drawing.Size(176, 18)
        Me.LabelView.TabIndex = 2
        Me.LabelView.Text = "&View"
        '
        'ComboLegendView
        '
        Me.ComboLegendView.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboLegendView.ItemHeight = 13
        Me.ComboLegendView.Items.AddRange(New Object() {"Simple Legend", "Legend with Statistics Table"})
        Me.ComboLegendView.Location = New System.Drawing.Point(205, 48)
        Me.ComboLegendView.Name = "ComboLegendView"
        Me.ComboLegendView.Size = New System.Drawing.Size(204, 21)
        Me.ComboLegendView.TabIndex = 3
        '
        'RedefineButton
        '
        Me.RedefineButton.Location = New System.Drawing.Point(97, 260)
        Me.RedefineButton.Name = "RedefineButton"
        Me.RedefineButton.Size = New System.Drawing.Size(103, 23)
        Me.RedefineButton.TabIndex = 12
        Me.RedefineButton.Text = "Redefine ..."
        Me.RedefineButton.UseVisualStyleBackColor = True
        '
        'CheckBoxDisplayLegend
        '
        Me.CheckBoxDisplayLegend.Location = New System.Drawing.Point(9, 18)
        Me.CheckBoxDisplayLegend.Name = "CheckBoxDisplayLegend"
        Me.CheckBoxDisplayLegend.Size = New System.Drawing.Size(341, 24)
        Me.CheckBoxDisplayLegend.TabIndex = 0
        Me.CheckBoxDisplayLegend.Text = "&Display Legend"
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(9, 39)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(400, 3)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        '
        'TextConfidenceLevel
        '
        Me.TextConfidenceLevel.Location = New System.Drawing.Point(206, 97)
        Me.TextConfidenceLevel.Name = "TextConfidenceLevel"
        Me.TextConfidenceLevel.Size = New System.Drawing.Size(100, 21)
        Me.TextConfidenceLevel.TabIndex = 7
        '
        'LabelConfidenceLevel
        '
        Me.LabelConfidenceLevel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelConfidenceLevel.Location = New System.Drawing.Point(23, 100)
        Me.LabelConfidenceLevel.Name = "LabelConfidenceLevel"
        Me.LabelConfidenceLevel.Size = New System.Drawing.Size(177, 18)
        Me.LabelConfidenceLevel.TabIndex = 6
        Me.LabelConfidenceLevel.Text = "C&onfidence Level"
        '
        'LegendOptionsControlTabular
        '
        Me.Controls.Add(Me.LabelConfidenceLevel)
        Me.Controls.Add(Me.TextConfidenceLevel)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.CheckBoxDisplayLegend)
        Me.Controls.Add(Me.RedefineButton)
        Me.Controls.Add(Me.LabelView)
        Me.Controls.Add(Me.ComboLegendView)
        Me.Controls.Add(Me.CheckAutomaticStatisticTable)
        Me.Controls.Add(Me.GroupBoxStatisticsTable)
        Me.Controls.Add(Me.LabelStatisticsTable)
        Me.Controls.Add(Me.StatisticsList)
        Me.Controls.Add(Me.FontSelectorTable)
        Me.Controls.Add(Me.LabelTableFont)
        Me.Controls.Add(Me.LabelLegendPosition)
        Me.Controls.Add(Me.ComboLegendPosition)
        Me.Controls.Add(Me.CheckBoxAutomaticFormatting)
        Me.Controls.Add(Me.GroupBoxFormatting)
        Me.Controls.Add(Me.LabelFormatting)
        Me.Controls.Add(Me.FontSelectorLegend)
        Me.Controls.Add(Me.ColorComboLegend)
        Me.Controls.Add(Me.LabelLegendFont)
        Me.Controls.Add(Me.LabelLegendColor)
        Me.Name = "LegendOptionsControlTabular"
        Me.Size = New System.Drawing.Size(427, 441)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
