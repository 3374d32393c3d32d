Imports Galvator.DecisionTools.Core

Namespace Dialog

Partial Friend Class OtherOptionsControl
    Inherits OptionsControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ColorComboPlotArea As ColorCombo
    Friend WithEvents ColorComboBackground As ColorCombo
    Friend WithEvents ColorComboForeground As ColorCombo
    Friend WithEvents LabelPlotAreaColor As System.Windows.Forms.Label
    Friend WithEvents LabelBackgroundColor As System.Windows.Forms.Label
    Friend WithEvents LabelForegroundColor As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelBasicColorScheme As System.Windows.Forms.Label
    Friend WithEvents CheckAutoColors As System.Windows.Forms.CheckBox
    Friend WithEvents LabelNumberFormats As System.Windows.Forms.Label
    Friend WithEvents DividerNumberFormats As System.Windows.Forms.GroupBox
    Friend WithEvents CheckAutoNumberFormats As System.Windows.Forms.CheckBox
    Friend WithEvents NumFormatDimensionless As NumFormatCombo
    Friend WithEvents NumFormatDimY As NumFormatCombo
    Friend WithEvents NumFormatDimX As NumFormatCombo
    Friend WithEvents LabelDimensionlessNumFormat As System.Windows.Forms.Label
    Friend WithEvents LabelDimYNumFormat As System.Windows.Forms.Label
    Friend WithEvents LabelDimXNumFormat As System.Windows.Forms.Label
    Friend WithEvents LabelNumFormatDates As System.Windows.Forms.Label
    Friend WithEvents ComboDateFormat As System.Windows.Forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ColorComboPlotArea = New ColorCombo
        Me.ColorComboBackground = New ColorCombo
        Me.ColorComboForeground = New ColorCombo
        Me.LabelPlotAreaColor = New System.Windows.Forms.Label
        Me.LabelBackgroundColor = New System.Windows.Forms.Label
        Me.LabelForegroundColor = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.LabelBasicColorScheme = New System.Windows.Forms.Label
        Me.CheckAutoColors = New System.Windows.Forms.CheckBox
        Me.NumFormatDimensionless = New NumFormatCombo
        Me.NumFormatDimY = New NumFormatCombo
        Me.NumFormatDimX = New NumFormatCombo
        Me.LabelDimensionlessNumFormat = New System.Windows.Forms.Label
        Me.LabelDimYNumFormat = New System.Windows.Forms.Label
        Me.LabelDimXNumFormat = New System.Windows.Forms.Label
        Me.CheckAutoNumberFormats = New System.Windows.Forms.CheckBox
        Me.DividerNumberFormats = New System.Windows.Forms.GroupBox
        Me.LabelNumberFormats = New System.Windows.Forms.Label
        Me.LabelNumFormatDates = New System.Windows.Forms.Label
        Me.ComboDateFormat = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'ColorComboPlotArea
        '
        Me.ColorComboPlotArea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorComboPlotArea.Location = New System.Drawing.Point(205, 99)
        Me.ColorComboPlotArea.MaxDropDownItems = 12
        Me.ColorComboPlotArea.Name = "ColorComboPlotArea"
        Me.ColorComboPlotArea.Size = New System.Drawing.Size(204, 21)
        Me.ColorComboPlotArea.TabIndex = 8
        '
        'ColorComboBackground
        '
        Me.ColorComboBackground.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorComboBackground.Location = New System.Drawing.Point(205, 72)
        Me.ColorComboBackground.MaxDropDownItems = 12
        Me.ColorComboBackground.Name = "ColorComboBackground"
        Me.ColorComboBackground.Size = New System.Drawing.Size(204, 21)
        Me.ColorComboBackground.TabIndex = 6
        '
        'ColorComboForeground
        '
        Me.ColorComboForeground.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorComboForeground.Location = New System.Drawing.Point(205, 45)
        Me.ColorComboForeground.MaxDropDownItems = 12
        Me.ColorComboForeground.Name = "ColorComboForeground"
        Me.ColorComboForeground.Size = New System.Drawing.Size(204, 21)
        Me.ColorComboForeground.TabIndex = 4
        '
        'LabelPlotAreaColor
        '
        Me.LabelPlotAreaColor.Location = New System.Drawing.Point(23, 102)
        Me.LabelPlotAreaColor.Name = "LabelPlotAreaColor"
        Me.LabelPlotAreaColor.Size = New System.Drawing.Size(176, 20)
        Me.LabelPlotAreaColor.TabIndex = 7
        Me.LabelPlotAreaColor.Text = "&Plot Area"
        '
        'LabelBackgroundColor
        '
        Me.LabelBackgroundColor.Location = New System.Drawing.Point(23, 75)
        Me.LabelBackgroundColor.Name = "LabelBackgroundColor"
        Me.LabelBackgroundColor.Size = New System.Drawing.Size(176, 20)
        Me.LabelBackgroundColor.TabIndex = 5
        Me.LabelBackgroundColor.Text = "&Background"
        '
        'LabelForegroundColor
        '
        Me.LabelForegroundColor.Location = New System.Drawing.Point(23, 48)
        Me.LabelForegroundColor.Name = "LabelForegroundColor"
        Me.LabelForegroundColor.Size = New System.Drawing.Size(176, 20)
        Me.LabelForegroundColor.TabIndex = 3
        Me.LabelForegroundColor.Text = "&Foreground"
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(9, 36)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(400, 3)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        '
        'LabelBasicColorScheme
        '
        Me.LabelBasicColorScheme.Location = New System.Drawing.Point(6, 20)
        Me.LabelBasicColorScheme.Name = "LabelBasicColorScheme"
        Me.LabelBasicColorScheme.Size = New System.Drawing.Size(151, 13)
        Me.LabelBasicColorScheme.TabIndex = 0
        Me.LabelBasicColorScheme.Text = "Basic Color Scheme"
        '
        'CheckAutoColors
        '
        Me.CheckAutoColors.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckAutoColors.Location = New System.Drawing.Point(205, 18)
        Me.CheckAutoColors.Name = "CheckAutoColors"
        Me.CheckAutoColors.Size = New System.Drawing.Size(204, 18)
        Me.CheckAutoColors.TabIndex = 1
        Me.CheckAutoColors.Text = "&Automatic"
        '
        'NumFormatDimensionless
        '
        Me.NumFormatDimensionless.CurrencyFormatAllowed = False
        Me.NumFormatDimensionless.FormattingEnabled = True
        Me.NumFormatDimensionless.FormattingString = ""
        Me.NumFormatDimensionless.Location = New System.Drawing.Point(205, 178)
        Me.NumFormatDimensionless.Name = "NumFormatDimensionless"
        Me.NumFormatDimensionless.Size = New System.Drawing.Size(204, 21)
        Me.NumFormatDimensionless.TabIndex = 13
        Me.NumFormatDimensionless.Text = "General"
        '
        'NumFormatDimY
        '
        Me.NumFormatDimY.CurrencyFormatAllowed = True
        Me.NumFormatDimY.FormattingEnabled = True
        Me.NumFormatDimY.FormattingString = ""
        Me.NumFormatDimY.Location = New System.Drawing.Point(205, 232)
        Me.NumFormatDimY.Name = "NumFormatDimY"
        Me.NumFormatDimY.Size = New System.Drawing.Size(204, 21)
        Me.NumFormatDimY.TabIndex = 17
        Me.NumFormatDimY.Text = "General"
        '
        'NumFormatDimX
        '
        Me.NumFormatDimX.CurrencyFormatAllowed = True
        Me.NumFormatDimX.FormattingEnabled = True
        Me.NumFormatDimX.FormattingString = ""
        Me.NumFormatDimX.Location = New System.Drawing.Point(205, 205)
        Me.NumFormatDimX.Name = "NumFormatDimX"
        Me.NumFormatDimX.Size = New System.Drawing.Size(204, 21)
        Me.NumFormatDimX.TabIndex = 15
        Me.NumFormatDimX.Text = "General"
        '
        'LabelDimensionlessNumFormat
        '
        Me.LabelDimensionlessNumFormat.Location = New System.Drawing.Point(23, 181)
        Me.LabelDimensionlessNumFormat.Name = "LabelDimensionlessNumFormat"
        Me.LabelDimensionlessNumFormat.Size = New System.Drawing.Size(176, 20)
        Me.LabelDimensionlessNumFormat.TabIndex = 12
        Me.LabelDimensionlessNumFormat.Text = "Statistics (Unitless)"
        '
        'LabelDimYNumFormat
        '
        Me.LabelDimYNumFormat.Location = New System.Drawing.Point(23, 235)
        Me.LabelDimYNumFormat.Name = "LabelDimYNumFormat"
        Me.LabelDimYNumFormat.Size = New System.Drawing.Size(176, 20)
        Me.LabelDimYNumFormat.TabIndex = 16
        Me.LabelDimYNumFormat.Text = "Statistics (Y Units)"
        '
        'LabelDimXNumFormat
        '
        Me.LabelDimXNumFormat.Location = New System.Drawing.Point(23, 208)
        Me.LabelDimXNumFormat.Name = "LabelDimXNumFormat"
        Me.LabelDimXNumFormat.Size = New System.Drawing.Size(176, 20)
        Me.LabelDimXNumFormat.TabIndex = 14
        Me.LabelDimXNumFormat.Text = "Statistics (X Units)"
        '
        'CheckAutoNumberFormats
        '
        Me.CheckAutoNumberFormats.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CheckAutoNumberFormats.Location = New System.Drawing.Point(205, 151)
        Me.CheckAutoNumberFormats.Name = "CheckAutoNumberFormats"
        Me.CheckAutoNumberFormats.Size = New System.Drawing.Size(204, 18)
        Me.CheckAutoNumberFormats.TabIndex = 10
        Me.CheckAutoNumberFormats.Text = "Aut&omatic"
        '
        'DividerNumberFormats
        '
        Me.DividerNumberFormats.Location = New System.Drawing.Point(9, 169)
        Me.DividerNumberFormats.Name = "DividerNumberFormats"
        Me.DividerNumberFormats.Size = New System.Drawing.Size(400, 3)
        Me.DividerNumberFormats.TabIndex = 11
        Me.DividerNumberFormats.TabStop = False
        '
        'LabelNumberFormats
        '
        Me.LabelNumberFormats.Location = New System.Drawing.Point(6, 153)
        Me.LabelNumberFormats.Name = "LabelNumberFormats"
        Me.LabelNumberFormats.Size = New System.Drawing.Size(151, 13)
        Me.LabelNumberFormats.TabIndex = 9
        Me.LabelNumberFormats.Text = "Number Formats"
        '
        'LabelNumFormatDates
        '
        Me.LabelNumFormatDates.Location = New System.Drawing.Point(23, 262)
        Me.LabelNumFormatDates.Name = "LabelNumFormatDates"
        Me.LabelNumFormatDates.Size = New System.Drawing.Size(176, 20)
        Me.LabelNumFormatDates.TabIndex = 18
        Me.LabelNumFormatDates.Text = "Statistics (Dates)"
        '
        'ComboDateFormat
        '
        Me.ComboDateFormat.FormattingEnabled = True
        Me.ComboDateFormat.Location = New System.Drawing.Point(205, 259)
        Me.ComboDateFormat.Name = "ComboDateFormat"
        Me.ComboDateFormat.Size = New System.Drawing.Size(204, 21)
        Me.ComboDateFormat.TabIndex = 19
        '
        'OtherOptionsControl
        '
        Me.Controls.Add(Me.ComboDateFormat)
        Me.Controls.Add(Me.LabelNumFormatDates)
        Me.Controls.Add(Me.NumFormatDimensionless)
        Me.Controls.Add(Me.NumFormatDimY)
        Me.Controls.Add(Me.NumFormatDimX)
        Me.Controls.Add(Me.LabelDimensionlessNumFormat)
        Me.Controls.Add(Me.LabelDimYNumFormat)
        Me.Controls.Add(Me.LabelDimXNumFormat)
        Me.Controls.Add(Me.CheckAutoNumberFormats)
        Me.Controls.Add(Me.DividerNumberFormats)
        Me.Controls.Add(Me.LabelNumberFormats)
        Me.Controls.Add(Me.CheckAutoColors)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.LabelBasicColorScheme)
        Me.Controls.Add(Me.ColorComboPlotArea)
        Me.Controls.Add(Me.ColorComboBackground)
        Me.Controls.Add(Me.ColorComboForeground)
        Me.Controls.Add(Me.LabelPlotAreaColor)
        Me.Controls.Add(Me.LabelBackgroundColor)
        Me.Controls.Add(Me.LabelForegroundColor)
        Me.Name = "OtherOptionsControl"
        Me.ResumeLayout(False)

    End Sub

End Class

End Namespace
