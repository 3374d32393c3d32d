<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AttachMoreInputsDialog
#Region " Windows Form Designer generated code "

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AttachMoreInputsDialog))
        Me.CheckBoxOneInputPerCell = New System.Windows.Forms.CheckBox()
        Me.LabelRange = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TextNewInstanceName = New System.Windows.Forms.TextBox()
        Me.LabelNewInstanceName = New System.Windows.Forms.Label()
        Me.LabelAppendInstance = New System.Windows.Forms.Label()
        Me.ComboAppendInstance = New System.Windows.Forms.ComboBox()
        Me.OptionNewInstance = New System.Windows.Forms.RadioButton()
        Me.OptionReplace = New System.Windows.Forms.RadioButton()
        Me.OptionAppend = New System.Windows.Forms.RadioButton()
        Me.LabelNewInstanceDescription = New System.Windows.Forms.Label()
        Me.LabelReplaceDescription = New System.Windows.Forms.Label()
        Me.LabelAppendDescription = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ExcelSelector = New Galvator.DecisionTools.Core.ExcelRangeSelector()
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'CheckBoxOneInputPerCell
        '
        Me.CheckBoxOneInputPerCell.AutoSize = True
        Me.CheckBoxOneInputPerCell.Location = New System.Drawing.Point(15, 53)
        Me.CheckBoxOneInputPerCell.Name = "CheckBoxOneInputPerCell"
        Me.CheckBoxOneInputPerCell.Size = New System.Drawing.Size(330, 17)
        Me.CheckBoxOneInputPerCell.TabIndex = 3
        Me.CheckBoxOneInputPerCell.Text = "Include only 1st @RISK Input for Cells Containing Multiple Inputs"
        Me.CheckBoxOneInputPerCell.UseVisualStyleBackColor = True
        '
        'LabelRange
        '
        Me.LabelRange.AutoSize = True
        Me.LabelRange.Location = New System.Drawing.Point(12, 22)
        Me.LabelRange.Name = "LabelRange"
        Me.LabelRange.Size = New System.Drawing.Size(124, 13)
        Me.LabelRange.TabIndex = 5
        Me.LabelRange.Text = "Range Containing Inputs"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.TextNewInstanceName)
        Me.Panel1.Controls.Add(Me.LabelNewInstanceName)
        Me.Panel1.Controls.Add(Me.LabelAppendInstance)
        Me.Panel1.Controls.Add(Me.ComboAppendInstance)
        Me.Panel1.Controls.Add(Me.OptionNewInstance)
        Me.Panel1.Controls.Add(Me.OptionReplace)
        Me.Panel1.Controls.Add(Me.OptionAppend)
        Me.Panel1.Controls.Add(Me.LabelNewInstanceDescription)
        Me.Panel1.Controls.Add(Me.LabelReplaceDescription)
        Me.Panel1.Controls.Add(Me.LabelAppendDescription)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Location = New System.Drawing.Point(2, 76)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(612, 169)
        Me.Panel1.TabIndex = 10
        '
        'TextNewInstanceName
        '
        Me.TextNewInstanceName.Location = New System.Drawing.Point(436, 138)
        Me.TextNewInstanceName.Name = "TextNewInstanceName"
        Me.TextNewInstanceName.Size = New System.Drawing.Size(235, 20)
        Me.TextNewInstanceName.TabIndex = 23
        '
        'LabelNewInstanceName
        '
        Me.LabelNewInstanceName.AutoSize = True
        Me.LabelNewInstanceName.Location = New System.Drawing.Point(307, 141)
        Me.LabelNewInstanceName.Name = "LabelNewInstanceName"
        Me.LabelNewInstanceName.Size = New System.Drawing.Size(104, 13)
        Me.LabelNewInstanceName.TabIndex = 22
        Me.LabelNewInstanceName.Text = "New Instance Name"
        '
        'LabelAppendInstance
        '
        Me.LabelAppendInstance.AutoSize = True
        Me.LabelAppendInstance.Location = New System.Drawing.Point(10, 141)
        Me.LabelAppendInstance.Name = "LabelAppendInstance"
        Me.LabelAppendInstance.Size = New System.Drawing.Size(100, 13)
        Me.LabelAppendInstance.TabIndex = 21
        Me.LabelAppendInstance.Text = "Append to Instance"
        '
        'ComboAppendInstance
        '
        Me.ComboAppendInstance.FormattingEnabled = True
        Me.ComboAppendInstance.Location = New System.Drawing.Point(163, 138)
        Me.ComboAppendInstance.Name = "ComboAppendInstance"
        Me.ComboAppendInstance.Size = New System.Drawing.Size(235, 21)
        Me.ComboAppendInstance.TabIndex = 20
        '
        'OptionNewInstance
        '
        Me.OptionNewInstance.AutoSize = True
        Me.OptionNewInstance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionNewInstance.Location = New System.Drawing.Point(13, 102)
        Me.OptionNewInstance.Name = "OptionNewInstance"
        Me.OptionNewInstance.Size = New System.Drawing.Size(103, 17)
        Me.OptionNewInstance.TabIndex = 19
        Me.OptionNewInstance.TabStop = True
        Me.OptionNewInstance.Text = "New Instance"
        Me.OptionNewInstance.UseVisualStyleBackColor = True
        '
        'OptionReplace
        '
        Me.OptionReplace.AutoSize = True
        Me.OptionReplace.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionReplace.Location = New System.Drawing.Point(13, 61)
        Me.OptionReplace.Name = "OptionReplace"
        Me.OptionReplace.Size = New System.Drawing.Size(72, 17)
        Me.OptionReplace.TabIndex = 18
        Me.OptionReplace.TabStop = True
        Me.OptionReplace.Text = "Replace"
        Me.OptionReplace.UseVisualStyleBackColor = True
        '
        'OptionAppend
        '
        Me.OptionAppend.AutoSize = True
        Me.OptionAppend.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionAppend.Location = New System.Drawing.Point(13, 20)
        Me.OptionAppend.Name = "OptionAppend"
        Me.OptionAppend.Size = New System.Drawing.Size(68, 17)
        Me.OptionAppend.TabIndex = 17
        Me.OptionAppend.TabStop = True
        Me.OptionAppend.Text = "Append"
        Me.OptionAppend.UseVisualStyleBackColor = True
        '
        'LabelNewInstanceDescription
        '
        Me.LabelNewInstanceDescription.Location = New System.Drawing.Point(160, 104)
        Me.LabelNewInstanceDescription.Name = "LabelNewInstanceDescription"
        Me.LabelNewInstanceDescription.Size = New System.Drawing.Size(439, 38)
        Me.LabelNewInstanceDescription.TabIndex = 16
        Me.LabelNewInstanceDescription.Text = "Correlated the new inputs using a new, independent instance of the copula."
        '
        'LabelReplaceDescription
        '
        Me.LabelReplaceDescription.Location = New System.Drawing.Point(160, 63)
        Me.LabelReplaceDescription.Name = "LabelReplaceDescription"
        Me.LabelReplaceDescription.Size = New System.Drawing.Size(439, 43)
        Me.LabelReplaceDescription.TabIndex = 15
        Me.LabelReplaceDescription.Text = "Add new inputs starting at the current selection, replacing any previously attach" & _
            "ed inputs."
        '
        'LabelAppendDescription
        '
        Me.LabelAppendDescription.Location = New System.Drawing.Point(160, 22)
        Me.LabelAppendDescription.Name = "LabelAppendDescription"
        Me.LabelAppendDescription.Size = New System.Drawing.Size(439, 41)
        Me.LabelAppendDescription.TabIndex = 14
        Me.LabelAppendDescription.Text = "Increase the size of the copula by appending the new inputs to the end of it."
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Location = New System.Drawing.Point(-1, 2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(640, 3)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'PanelBottom
        '
        Me.PanelBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelBottom.Controls.Add(Me.GroupBox3)
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOK)
        Me.PanelBottom.Location = New System.Drawing.Point(2, 251)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(612, 36)
        Me.PanelBottom.TabIndex = 15
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(0, 1)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(800, 3)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Image = CType(resources.GetObject("ButtonHelp.Image"), System.Drawing.Image)
        Me.ButtonHelp.Location = New System.Drawing.Point(0, 5)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(28, 28)
        Me.ButtonHelp.TabIndex = 1
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(536, 5)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(76, 28)
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.Text = "Cancel"
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Location = New System.Drawing.Point(458, 5)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(76, 28)
        Me.ButtonOK.TabIndex = 2
        Me.ButtonOK.Text = "OK"
        '
        'ExcelSelector
        '
        Me.ExcelSelector.Location = New System.Drawing.Point(221, 14)
        Me.ExcelSelector.Name = "ExcelSelector"
        Me.ExcelSelector.Size = New System.Drawing.Size(179, 23)
        Me.ExcelSelector.TabIndex = 14
        Me.ExcelSelector.TextEditingAllowed = False
        '
        'AttachMoreInputsDialog
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(614, 286)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.ExcelSelector)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.LabelRange)
        Me.Controls.Add(Me.CheckBoxOneInputPerCell)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AttachMoreInputsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "@RISK - Attach More Inputs to Copula"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents CheckBoxOneInputPerCell As System.Windows.Forms.CheckBox
    Friend WithEvents LabelRange As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LabelNewInstanceDescription As System.Windows.Forms.Label
    Friend WithEvents LabelReplaceDescription As System.Windows.Forms.Label
    Friend WithEvents LabelAppendDescription As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TextNewInstanceName As System.Windows.Forms.TextBox
    Friend WithEvents LabelNewInstanceName As System.Windows.Forms.Label
    Friend WithEvents LabelAppendInstance As System.Windows.Forms.Label
    Friend WithEvents ComboAppendInstance As System.Windows.Forms.ComboBox
    Friend WithEvents OptionNewInstance As System.Windows.Forms.RadioButton
    Friend WithEvents OptionReplace As System.Windows.Forms.RadioButton
    Friend WithEvents OptionAppend As System.Windows.Forms.RadioButton
    Friend WithEvents ExcelSelector As Galvator.DecisionTools.Core.ExcelRangeSelector
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
#End Region
End Class
