Namespace Dialog
Partial Class DistributionOptionsControl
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.AutoComboHistogramNumBins = New AutoCombo()
        Me.LabelHistogramNumBins = New System.Windows.Forms.Label()
        Me.AutoComboHistogramMaximum = New AutoCombo()
        Me.LabelHistogramMaximum = New System.Windows.Forms.Label()
        Me.AutoComboHistogramMinimum = New AutoCombo()
        Me.LabelHistogramMinimum = New System.Windows.Forms.Label()
        Me.DividerHistogramBinning = New System.Windows.Forms.GroupBox()
        Me.LabelHistogramBinning = New System.Windows.Forms.Label()
        Me.LabelHistogramOverlayMode = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.LabelDistributionFormat = New System.Windows.Forms.Label()
        Me.RadioButtonDiscreteProbability = New System.Windows.Forms.RadioButton()
        Me.RadioButtonRelativeFrequency = New System.Windows.Forms.RadioButton()
        Me.RadioButtonAutomatic = New System.Windows.Forms.RadioButton()
        Me.RadioButtonCumulativeDescending = New System.Windows.Forms.RadioButton()
        Me.RadioButtonCumulativeAscending = New System.Windows.Forms.RadioButton()
        Me.RadioButtonProbabilityDensity = New System.Windows.Forms.RadioButton()
        Me.ComboHistogramOverlayMode = New System.Windows.Forms.ComboBox()
        Me.ComboSecondaryAxisOverlay = New System.Windows.Forms.ComboBox()
        Me.CheckOverlayCumulative = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'AutoComboHistogramNumBins
        '
        Me.AutoComboHistogramNumBins.Location = New System.Drawing.Point(213, 298)
        Me.AutoComboHistogramNumBins.Name = "AutoComboHistogramNumBins"
        Me.AutoComboHistogramNumBins.Size = New System.Drawing.Size(196, 21)
        Me.AutoComboHistogramNumBins.TabIndex = 17
        Me.AutoComboHistogramNumBins.Text = "AutoCombo3"
        '
        'LabelHistogramNumBins
        '
        Me.LabelHistogramNumBins.Location = New System.Drawing.Point(20, 301)
        Me.LabelHistogramNumBins.Name = "LabelHistogramNumBins"
        Me.LabelHistogramNumBins.Size = New System.Drawing.Size(187, 18)
        Me.LabelHistogramNumBins.TabIndex = 16
        Me.LabelHistogramNumBins.Text = "Number of &Bins"
        '
        'AutoComboHistogramMaximum
        '
        Me.AutoComboHistogramMaximum.Location = New System.Drawing.Point(213, 271)
        Me.AutoComboHistogramMaximum.Name = "AutoComboHistogramMaximum"
        Me.AutoComboHistogramMaximum.Size = New System.Drawing.Size(196, 21)
        Me.AutoComboHistogramMaximum.TabIndex = 15
        Me.AutoComboHistogramMaximum.Text = "AutoCombo2"
        '
        'LabelHistogramMaximum
        '
        Me.LabelHistogramMaximum.Location = New System.Drawing.Point(20, 274)
        Me.LabelHistogramMaximum.Name = "LabelHistogramMaximum"
        Me.LabelHistogramMaximum.Size = New System.Drawing.Size(187, 18)
        Me.LabelHistogramMaximum.TabIndex = 14
        Me.LabelHistogramMaximum.Text = "Ma&ximum"
        '
        'AutoComboHistogramMinimum
        '
        Me.AutoComboHistogramMinimum.Location = New System.Drawing.Point(213, 245)
        Me.AutoComboHistogramMinimum.Name = "AutoComboHistogramMinimum"
        Me.AutoComboHistogramMinimum.Size = New System.Drawing.Size(196, 21)
        Me.AutoComboHistogramMinimum.TabIndex = 13
        Me.AutoComboHistogramMinimum.Text = "AutoCombo1"
        '
        'LabelHistogramMinimum
        '
        Me.LabelHistogramMinimum.Location = New System.Drawing.Point(20, 248)
        Me.LabelHistogramMinimum.Name = "LabelHistogramMinimum"
        Me.LabelHistogramMinimum.Size = New System.Drawing.Size(187, 18)
        Me.LabelHistogramMinimum.TabIndex = 12
        Me.LabelHistogramMinimum.Text = "&Minimum"
        '
        'DividerHistogramBinning
        '
        Me.DividerHistogramBinning.Location = New System.Drawing.Point(9, 236)
        Me.DividerHistogramBinning.Name = "DividerHistogramBinning"
        Me.DividerHistogramBinning.Size = New System.Drawing.Size(400, 3)
        Me.DividerHistogramBinning.TabIndex = 11
        Me.DividerHistogramBinning.TabStop = False
        '
        'LabelHistogramBinning
        '
        Me.LabelHistogramBinning.AutoSize = True
        Me.LabelHistogramBinning.Location = New System.Drawing.Point(6, 220)
        Me.LabelHistogramBinning.Name = "LabelHistogramBinning"
        Me.LabelHistogramBinning.Size = New System.Drawing.Size(92, 13)
        Me.LabelHistogramBinning.TabIndex = 10
        Me.LabelHistogramBinning.Text = "Histogram Binning"
        '
        'LabelHistogramOverlayMode
        '
        Me.LabelHistogramOverlayMode.Location = New System.Drawing.Point(20, 328)
        Me.LabelHistogramOverlayMode.Name = "LabelHistogramOverlayMode"
        Me.LabelHistogramOverlayMode.Size = New System.Drawing.Size(127, 18)
        Me.LabelHistogramOverlayMode.TabIndex = 18
        Me.LabelHistogramOverlayMode.Text = "&Overlays"
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(9, 36)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(400, 3)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        '
        'LabelDistributionFormat
        '
        Me.LabelDistributionFormat.AutoSize = True
        Me.LabelDistributionFormat.Location = New System.Drawing.Point(6, 20)
        Me.LabelDistributionFormat.Name = "LabelDistributionFormat"
        Me.LabelDistributionFormat.Size = New System.Drawing.Size(98, 13)
        Me.LabelDistributionFormat.TabIndex = 0
        Me.LabelDistributionFormat.Text = "Distribution Format"
        '
        'RadioButtonDiscreteProbability
        '
        Me.RadioButtonDiscreteProbability.Location = New System.Drawing.Point(23, 105)
        Me.RadioButtonDiscreteProbability.Name = "RadioButtonDiscreteProbability"
        Me.RadioButtonDiscreteProbability.Size = New System.Drawing.Size(386, 20)
        Me.RadioButtonDiscreteProbability.TabIndex = 5
        Me.RadioButtonDiscreteProbability.Text = "&Discrete Probability"
        '
        'RadioButtonRelativeFrequency
        '
        Me.RadioButtonRelativeFrequency.Location = New System.Drawing.Point(23, 85)
        Me.RadioButtonRelativeFrequency.Name = "RadioButtonRelativeFrequency"
        Me.RadioButtonRelativeFrequency.Size = New System.Drawing.Size(386, 20)
        Me.RadioButtonRelativeFrequency.TabIndex = 4
        Me.RadioButtonRelativeFrequency.Text = "&Relative Frequency"
        '
        'RadioButtonAutomatic
        '
        Me.RadioButtonAutomatic.Location = New System.Drawing.Point(23, 45)
        Me.RadioButtonAutomatic.Name = "RadioButtonAutomatic"
        Me.RadioButtonAutomatic.Size = New System.Drawing.Size(386, 20)
        Me.RadioButtonAutomatic.TabIndex = 2
        Me.RadioButtonAutomatic.Text = "&Automatic"
        '
        'RadioButtonCumulativeDescending
        '
        Me.RadioButtonCumulativeDescending.Location = New System.Drawing.Point(23, 145)
        Me.RadioButtonCumulativeDescending.Name = "RadioButtonCumulativeDescending"
        Me.RadioButtonCumulativeDescending.Size = New System.Drawing.Size(386, 20)
        Me.RadioButtonCumulativeDescending.TabIndex = 7
        Me.RadioButtonCumulativeDescending.Text = "C&umulative Descending"
        '
        'RadioButtonCumulativeAscending
        '
        Me.RadioButtonCumulativeAscending.Location = New System.Drawing.Point(23, 125)
        Me.RadioButtonCumulativeAscending.Name = "RadioButtonCumulativeAscending"
        Me.RadioButtonCumulativeAscending.Size = New System.Drawing.Size(386, 20)
        Me.RadioButtonCumulativeAscending.TabIndex = 6
        Me.RadioButtonCumulativeAscending.Text = "&Cumulative Ascending"
        '
        'RadioButtonProbabilityDensity
        '
        Me.RadioButtonProbabilityDensity.Location = New System.Drawing.Point(23, 65)
        Me.RadioButtonProbabilityDensity.Name = "RadioButtonProbabilityDensity"
        Me.RadioButtonProbabilityDensity.Size = New System.Drawing.Size(386, 20)
        Me.RadioButtonProbabilityDensity.TabIndex = 3
        Me.RadioButtonProbabilityDensity.Text = "&Probability Density"
        '
        'ComboHistogramOverlayMode
        '
        Me.ComboHistogramOverlayMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboHistogramOverlayMode.FormattingEnabled = True
        Me.ComboHistogramOverlayMode.Items.AddRange(New Object() {"Automatic", "Use Single Histogram", "Use Single Histogram with Adjusted Limits", "Independent Histograms"})
        Me.ComboHistogramOverlayMode.Location = New System.Drawing.Point(153, 325)
        Me.ComboHistogramOverlayMode.Name = "ComboHistogramOverlayMode"
        Me.ComboHistogramOverlayMode.Size = New System.Drawing.Size(256, 21)
        Me.ComboHistogramOverlayMode.TabIndex = 19
        '
        'ComboSecondaryAxisOverlay
        '
        Me.ComboSecondaryAxisOverlay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSecondaryAxisOverlay.FormattingEnabled = True
        Me.ComboSecondaryAxisOverlay.Location = New System.Drawing.Point(213, 171)
        Me.ComboSecondaryAxisOverlay.Name = "ComboSecondaryAxisOverlay"
        Me.ComboSecondaryAxisOverlay.Size = New System.Drawing.Size(196, 21)
        Me.ComboSecondaryAxisOverlay.TabIndex = 9
        '
        'CheckOverlayCumulative
        '
        Me.CheckOverlayCumulative.Location = New System.Drawing.Point(23, 173)
        Me.CheckOverlayCumulative.Name = "CheckOverlayCumulative"
        Me.CheckOverlayCumulative.Size = New System.Drawing.Size(184, 19)
        Me.CheckOverlayCumulative.TabIndex = 8
        Me.CheckOverlayCumulative.Text = "Overlay Cumulative"
        Me.CheckOverlayCumulative.UseVisualStyleBackColor = True
        '
        'DistributionOptionsControl
        '
        Me.Controls.Add(Me.CheckOverlayCumulative)
        Me.Controls.Add(Me.ComboSecondaryAxisOverlay)
        Me.Controls.Add(Me.ComboHistogramOverlayMode)
        Me.Controls.Add(Me.RadioButtonDiscreteProbability)
        Me.Controls.Add(Me.RadioButtonRelativeFrequency)
        Me.Controls.Add(Me.RadioButtonAutomatic)
        Me.Controls.Add(Me.RadioButtonCumulativeDescending)
        Me.Controls.Add(Me.RadioButtonCumulativeAscending)
        Me.Controls.Add(Me.RadioButtonProbabilityDensity)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.LabelDistributionFormat)
        Me.Controls.Add(Me.LabelHistogramOverlayMode)
        Me.Controls.Add(Me.AutoComboHistogramNumBins)
        Me.Controls.Add(Me.DividerHistogramBinning)
        Me.Controls.Add(Me.LabelHistogramNumBins)
        Me.Controls.Add(Me.LabelHistogramBinning)
        Me.Controls.Add(Me.AutoComboHistogramMaximum)
        Me.Controls.Add(Me.LabelHistogramMaximum)
        Me.Controls.Add(Me.AutoComboHistogramMinimum)
        Me.Controls.Add(Me.LabelHistogramMinimum)
        Me.Name = "DistributionOptionsControl"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelHistogramNumBins As System.Windows.Forms.Label
    Friend WithEvents LabelHistogramMaximum As System.Windows.Forms.Label
    Friend WithEvents LabelHistogramMinimum As System.Windows.Forms.Label
    Friend WithEvents AutoComboHistogramNumBins As AutoCombo
    Friend WithEvents AutoComboHistogramMaximum As AutoCombo
    Friend WithEvents AutoComboHistogramMinimum As AutoCombo
    Friend WithEvents DividerHistogramBinning As System.Windows.Forms.GroupBox
    Friend WithEvents LabelHistogramBinning As System.Windows.Forms.Label
    Friend WithEvents LabelHistogramOverlayMode As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelDistributionFormat As System.Windows.Forms.Label
    Friend WithEvents RadioButtonDiscreteProbability As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonRelativeFrequency As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonAutomatic As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonCumulativeDescending As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonCumulativeAscending As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonProbabilityDensity As System.Windows.Forms.RadioButton
    Friend WithEvents ComboSecondaryAxisOverlay As System.Windows.Forms.ComboBox
    Friend WithEvents CheckOverlayCumulative As System.Windows.Forms.CheckBox
    Friend WithEvents ComboHistogramOverlayMode As System.Windows.Forms.ComboBox
End Class
End Namespace
