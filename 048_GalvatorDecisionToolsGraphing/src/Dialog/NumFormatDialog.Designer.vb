Namespace Dialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NumFormatDialog
    Inherits System.Windows.Forms.Form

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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.LabelOptions = New System.Windows.Forms.Label
        Me.LabelNumDecimalPlaces = New System.Windows.Forms.Label
        Me.TextNumDecimalPlaces = New System.Windows.Forms.TextBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.CheckBoxOnlyWhenExcelCellHasCurrencyFormat = New System.Windows.Forms.CheckBox
        Me.OptionCurrency = New System.Windows.Forms.RadioButton
        Me.OptionFixed = New System.Windows.Forms.RadioButton
        Me.OptionGeneral = New System.Windows.Forms.RadioButton
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.LabelNumberFormatStyle = New System.Windows.Forms.Label
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.LabelOptions)
        Me.Panel1.Controls.Add(Me.LabelNumDecimalPlaces)
        Me.Panel1.Controls.Add(Me.TextNumDecimalPlaces)
        Me.Panel1.Location = New System.Drawing.Point(6, 128)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(369, 61)
        Me.Panel1.TabIndex = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(5, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(400, 3)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'LabelOptions
        '
        Me.LabelOptions.AutoSize = True
        Me.LabelOptions.Location = New System.Drawing.Point(2, 0)
        Me.LabelOptions.Name = "LabelOptions"
        Me.LabelOptions.Size = New System.Drawing.Size(43, 13)
        Me.LabelOptions.TabIndex = 0
        Me.LabelOptions.Text = "Options"
        '
        'LabelNumDecimalPlaces
        '
        Me.LabelNumDecimalPlaces.Location = New System.Drawing.Point(9, 28)
        Me.LabelNumDecimalPlaces.Name = "LabelNumDecimalPlaces"
        Me.LabelNumDecimalPlaces.Size = New System.Drawing.Size(142, 17)
        Me.LabelNumDecimalPlaces.TabIndex = 2
        Me.LabelNumDecimalPlaces.Text = "# Decimal &Places"
        '
        'TextNumDecimalPlaces
        '
        Me.TextNumDecimalPlaces.Location = New System.Drawing.Point(157, 25)
        Me.TextNumDecimalPlaces.Name = "TextNumDecimalPlaces"
        Me.TextNumDecimalPlaces.Size = New System.Drawing.Size(80, 20)
        Me.TextNumDecimalPlaces.TabIndex = 3
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.CheckBoxOnlyWhenExcelCellHasCurrencyFormat)
        Me.Panel2.Controls.Add(Me.OptionCurrency)
        Me.Panel2.Controls.Add(Me.OptionFixed)
        Me.Panel2.Controls.Add(Me.OptionGeneral)
        Me.Panel2.Controls.Add(Me.GroupBox3)
        Me.Panel2.Controls.Add(Me.LabelNumberFormatStyle)
        Me.Panel2.Location = New System.Drawing.Point(6, 12)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(369, 113)
        Me.Panel2.TabIndex = 0
        '
        'CheckBoxOnlyWhenExcelCellHasCurrencyFormat
        '
        Me.CheckBoxOnlyWhenExcelCellHasCurrencyFormat.AutoSize = True
        Me.CheckBoxOnlyWhenExcelCellHasCurrencyFormat.Location = New System.Drawing.Point(34, 93)
        Me.CheckBoxOnlyWhenExcelCellHasCurrencyFormat.Name = "CheckBoxOnlyWhenExcelCellHasCurrencyFormat"
        Me.CheckBoxOnlyWhenExcelCellHasCurrencyFormat.Size = New System.Drawing.Size(230, 17)
        Me.CheckBoxOnlyWhenExcelCellHasCurrencyFormat.TabIndex = 5
        Me.CheckBoxOnlyWhenExcelCellHasCurrencyFormat.Text = "&Only When Excel Cell Has Currency Format"
        Me.CheckBoxOnlyWhenExcelCellHasCurrencyFormat.UseVisualStyleBackColor = True
        '
        'OptionCurrency
        '
        Me.OptionCurrency.AutoSize = True
        Me.OptionCurrency.Location = New System.Drawing.Point(12, 71)
        Me.OptionCurrency.Name = "OptionCurrency"
        Me.OptionCurrency.Size = New System.Drawing.Size(67, 17)
        Me.OptionCurrency.TabIndex = 4
        Me.OptionCurrency.TabStop = True
        Me.OptionCurrency.Text = "&Currency"
        Me.OptionCurrency.UseVisualStyleBackColor = True
        '
        'OptionFixed
        '
        Me.OptionFixed.AutoSize = True
        Me.OptionFixed.Location = New System.Drawing.Point(12, 48)
        Me.OptionFixed.Name = "OptionFixed"
        Me.OptionFixed.Size = New System.Drawing.Size(50, 17)
        Me.OptionFixed.TabIndex = 3
        Me.OptionFixed.TabStop = True
        Me.OptionFixed.Text = "&Fixed"
        Me.OptionFixed.UseVisualStyleBackColor = True
        '
        'OptionGeneral
        '
        Me.OptionGeneral.AutoSize = True
        Me.OptionGeneral.Location = New System.Drawing.Point(12, 25)
        Me.OptionGeneral.Name = "OptionGeneral"
        Me.OptionGeneral.Size = New System.Drawing.Size(62, 17)
        Me.OptionGeneral.TabIndex = 2
        Me.OptionGeneral.TabStop = True
        Me.OptionGeneral.Text = "&General"
        Me.OptionGeneral.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(0, 16)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(400, 3)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        '
        'LabelNumberFormatStyle
        '
        Me.LabelNumberFormatStyle.AutoSize = True
        Me.LabelNumberFormatStyle.Location = New System.Drawing.Point(2, 0)
        Me.LabelNumberFormatStyle.Name = "LabelNumberFormatStyle"
        Me.LabelNumberFormatStyle.Size = New System.Drawing.Size(105, 13)
        Me.LabelNumberFormatStyle.TabIndex = 0
        Me.LabelNumberFormatStyle.Text = "Number Format Style"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(221, 198)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(76, 24)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(299, 198)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(76, 24)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'NumFormatDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(387, 227)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NumFormatDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Number Format"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#Region " Dialog Controls "
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelOptions As System.Windows.Forms.Label
    Friend WithEvents LabelNumDecimalPlaces As System.Windows.Forms.Label
    Friend WithEvents TextNumDecimalPlaces As System.Windows.Forms.TextBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents OptionCurrency As System.Windows.Forms.RadioButton
    Friend WithEvents OptionFixed As System.Windows.Forms.RadioButton
    Friend WithEvents OptionGeneral As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelNumberFormatStyle As System.Windows.Forms.Label
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents CheckBoxOnlyWhenExcelCellHasCurrencyFormat As System.Windows.Forms.CheckBox
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
#End Region

End Class
End Namespace
