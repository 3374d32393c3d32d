<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataViewerOptionsDialog
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataViewerOptionsDialog))
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.LabelRange = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CheckBoxNamesInFirstCells = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LabelVariables = New System.Windows.Forms.Label()
        Me.OptionOneVariablePerColumn = New System.Windows.Forms.RadioButton()
        Me.OptionOneVariablePerRow = New System.Windows.Forms.RadioButton()
        Me.CheckBoxListwiseExclusion = New System.Windows.Forms.CheckBox()
        Me.OptionSingleVariableForEntireRange = New System.Windows.Forms.RadioButton()
        Me.PanelCorrelationCalculations = New System.Windows.Forms.Panel()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.LabelCorrelationCalculations = New System.Windows.Forms.Label()
        Me.OptionSpearmanRanks = New System.Windows.Forms.RadioButton()
        Me.OptionPearsonCoefficients = New System.Windows.Forms.RadioButton()
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.RangeSelector = New Galvator.DT.XLUtil.ExcelTextEdit()
        Me.PanelBottom.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PanelCorrelationCalculations.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelBottom.Controls.Add(Me.GroupBox2)
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOK)
        Me.PanelBottom.Location = New System.Drawing.Point(6, 304)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(541, 38)
        Me.PanelBottom.TabIndex = 4
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(0, 1)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(800, 3)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Image = CType(resources.GetObject("ButtonHelp.Image"), System.Drawing.Image)
        Me.ButtonHelp.Location = New System.Drawing.Point(0, 7)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(28, 28)
        Me.ButtonHelp.TabIndex = 1
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(465, 7)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(76, 28)
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.Text = "Cancel"
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Location = New System.Drawing.Point(387, 7)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(76, 28)
        Me.ButtonOK.TabIndex = 2
        Me.ButtonOK.Text = "OK"
        '
        'LabelRange
        '
        Me.LabelRange.AutoSize = True
        Me.LabelRange.Location = New System.Drawing.Point(6, 13)
        Me.LabelRange.Name = "LabelRange"
        Me.LabelRange.Size = New System.Drawing.Size(39, 13)
        Me.LabelRange.TabIndex = 0
        Me.LabelRange.Text = "Range"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CheckBoxNamesInFirstCells)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.LabelVariables)
        Me.Panel1.Controls.Add(Me.OptionOneVariablePerColumn)
        Me.Panel1.Controls.Add(Me.OptionOneVariablePerRow)
        Me.Panel1.Controls.Add(Me.CheckBoxListwiseExclusion)
        Me.Panel1.Controls.Add(Me.OptionSingleVariableForEntireRange)
        Me.Panel1.Location = New System.Drawing.Point(6, 54)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(541, 165)
        Me.Panel1.TabIndex = 2
        '
        'CheckBoxNamesInFirstCells
        '
        Me.CheckBoxNamesInFirstCells.AutoSize = True
        Me.CheckBoxNamesInFirstCells.Location = New System.Drawing.Point(18, 107)
        Me.CheckBoxNamesInFirstCells.Name = "CheckBoxNamesInFirstCells"
        Me.CheckBoxNamesInFirstCells.Size = New System.Drawing.Size(158, 17)
        Me.CheckBoxNamesInFirstCells.TabIndex = 4
        Me.CheckBoxNamesInFirstCells.Text = "Variable Names in First Row"
        Me.CheckBoxNamesInFirstCells.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(-10, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1000, 3)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        '
        'LabelVariables
        '
        Me.LabelVariables.Location = New System.Drawing.Point(0, 0)
        Me.LabelVariables.Name = "LabelVariables"
        Me.LabelVariables.Size = New System.Drawing.Size(134, 13)
        Me.LabelVariables.TabIndex = 0
        Me.LabelVariables.Text = "Variables"
        '
        'OptionOneVariablePerColumn
        '
        Me.OptionOneVariablePerColumn.AutoSize = True
        Me.OptionOneVariablePerColumn.Location = New System.Drawing.Point(18, 25)
        Me.OptionOneVariablePerColumn.Name = "OptionOneVariablePerColumn"
        Me.OptionOneVariablePerColumn.Size = New System.Drawing.Size(142, 17)
        Me.OptionOneVariablePerColumn.TabIndex = 1
        Me.OptionOneVariablePerColumn.TabStop = True
        Me.OptionOneVariablePerColumn.Text = "One Variable per Column"
        Me.OptionOneVariablePerColumn.UseVisualStyleBackColor = True
        '
        'OptionOneVariablePerRow
        '
        Me.OptionOneVariablePerRow.AutoSize = True
        Me.OptionOneVariablePerRow.Location = New System.Drawing.Point(18, 48)
        Me.OptionOneVariablePerRow.Name = "OptionOneVariablePerRow"
        Me.OptionOneVariablePerRow.Size = New System.Drawing.Size(129, 17)
        Me.OptionOneVariablePerRow.TabIndex = 2
        Me.OptionOneVariablePerRow.TabStop = True
        Me.OptionOneVariablePerRow.Text = "One Variable per Row"
        Me.OptionOneVariablePerRow.UseVisualStyleBackColor = True
        '
        'CheckBoxListwiseExclusion
        '
        Me.CheckBoxListwiseExclusion.AutoSize = True
        Me.CheckBoxListwiseExclusion.Location = New System.Drawing.Point(18, 130)
        Me.CheckBoxListwiseExclusion.Name = "CheckBoxListwiseExclusion"
        Me.CheckBoxListwiseExclusion.Size = New System.Drawing.Size(336, 17)
        Me.CheckBoxListwiseExclusion.TabIndex = 5
        Me.CheckBoxListwiseExclusion.Text = "Ignore Entire Row if Any Cell Has a Missing or Non-Numeric Value"
        Me.CheckBoxListwiseExclusion.UseVisualStyleBackColor = True
        '
        'OptionSingleVariableForEntireRange
        '
        Me.OptionSingleVariableForEntireRange.AutoSize = True
        Me.OptionSingleVariableForEntireRange.Location = New System.Drawing.Point(18, 71)
        Me.OptionSingleVariableForEntireRange.Name = "OptionSingleVariableForEntireRange"
        Me.OptionSingleVariableForEntireRange.Size = New System.Drawing.Size(175, 17)
        Me.OptionSingleVariableForEntireRange.TabIndex = 3
        Me.OptionSingleVariableForEntireRange.TabStop = True
        Me.OptionSingleVariableForEntireRange.Text = "Single Variable for Entire Range"
        Me.OptionSingleVariableForEntireRange.UseVisualStyleBackColor = True
        '
        'PanelCorrelationCalculations
        '
        Me.PanelCorrelationCalculations.Controls.Add(Me.GroupBox3)
        Me.PanelCorrelationCalculations.Controls.Add(Me.LabelCorrelationCalculations)
        Me.PanelCorrelationCalculations.Controls.Add(Me.OptionSpearmanRanks)
        Me.PanelCorrelationCalculations.Controls.Add(Me.OptionPearsonCoefficients)
        Me.PanelCorrelationCalculations.Location = New System.Drawing.Point(6, 225)
        Me.PanelCorrelationCalculations.Name = "PanelCorrelationCalculations"
        Me.PanelCorrelationCalculations.Size = New System.Drawing.Size(541, 76)
        Me.PanelCorrelationCalculations.TabIndex = 3
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(-10, 16)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(1000, 3)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        '
        'LabelCorrelationCalculations
        '
        Me.LabelCorrelationCalculations.Location = New System.Drawing.Point(0, 0)
        Me.LabelCorrelationCalculations.Name = "LabelCorrelationCalculations"
        Me.LabelCorrelationCalculations.Size = New System.Drawing.Size(134, 13)
        Me.LabelCorrelationCalculations.TabIndex = 0
        Me.LabelCorrelationCalculations.Text = "Correlation Calculations"
        '
        'OptionSpearmanRanks
        '
        Me.OptionSpearmanRanks.AutoSize = True
        Me.OptionSpearmanRanks.Location = New System.Drawing.Point(16, 48)
        Me.OptionSpearmanRanks.Name = "OptionSpearmanRanks"
        Me.OptionSpearmanRanks.Size = New System.Drawing.Size(160, 17)
        Me.OptionSpearmanRanks.TabIndex = 3
        Me.OptionSpearmanRanks.TabStop = True
        Me.OptionSpearmanRanks.Text = "Spearman Rank Coefficients"
        Me.OptionSpearmanRanks.UseVisualStyleBackColor = True
        '
        'OptionPearsonCoefficients
        '
        Me.OptionPearsonCoefficients.AutoSize = True
        Me.OptionPearsonCoefficients.Location = New System.Drawing.Point(16, 25)
        Me.OptionPearsonCoefficients.Name = "OptionPearsonCoefficients"
        Me.OptionPearsonCoefficients.Size = New System.Drawing.Size(122, 17)
        Me.OptionPearsonCoefficients.TabIndex = 2
        Me.OptionPearsonCoefficients.TabStop = True
        Me.OptionPearsonCoefficients.Text = "Pearson Coefficients"
        Me.OptionPearsonCoefficients.UseVisualStyleBackColor = True
        '
        'RangeSelector
        '
        Me.RangeSelector.Location = New System.Drawing.Point(69, 7)
        Me.RangeSelector.Name = "RangeSelector"
        Me.RangeSelector.Size = New System.Drawing.Size(352, 23)
        Me.RangeSelector.TabIndex = 1
        Me.RangeSelector.TextEditingAllowed = True
        '
        'DataViewerOptionsDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(553, 343)
        Me.Controls.Add(Me.RangeSelector)
        Me.Controls.Add(Me.PanelCorrelationCalculations)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.LabelRange)
        Me.Controls.Add(Me.PanelBottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DataViewerOptionsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Galvator - Data Viewer Options"
        Me.PanelBottom.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PanelCorrelationCalculations.ResumeLayout(False)
        Me.PanelCorrelationCalculations.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents LabelRange As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelVariables As System.Windows.Forms.Label
    Friend WithEvents OptionOneVariablePerColumn As System.Windows.Forms.RadioButton
    Friend WithEvents OptionOneVariablePerRow As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBoxListwiseExclusion As System.Windows.Forms.CheckBox
    Friend WithEvents OptionSingleVariableForEntireRange As System.Windows.Forms.RadioButton
    Friend WithEvents PanelCorrelationCalculations As System.Windows.Forms.Panel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelCorrelationCalculations As System.Windows.Forms.Label
    Friend WithEvents OptionSpearmanRanks As System.Windows.Forms.RadioButton
    Friend WithEvents OptionPearsonCoefficients As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBoxNamesInFirstCells As System.Windows.Forms.CheckBox
    Friend WithEvents RangeSelector As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
End Class
