<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WriteToSpreadsheetDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WriteToSpreadsheetDialog))
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.LabelRange = New System.Windows.Forms.Label()
        Me.SelectorDestinationCell = New Galvator.DT.XLUtil.ExcelTextEdit()
        Me.TextName = New System.Windows.Forms.TextBox()
        Me.LabelName = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RadioButtonUnattachedCopula = New System.Windows.Forms.RadioButton()
        Me.SelectorAttachmentCells = New Galvator.DT.XLUtil.ExcelTextEdit()
        Me.RadioButtonAttachedCopula = New System.Windows.Forms.RadioButton()
        Me.ToolTips = New System.Windows.Forms.ToolTip()
        Me.PanelBottom.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.GroupBox3)
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOK)
        Me.PanelBottom.Location = New System.Drawing.Point(9, 193)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(445, 36)
        Me.PanelBottom.TabIndex = 5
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
        Me.ButtonHelp.Location = New System.Drawing.Point(0, 7)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(28, 28)
        Me.ButtonHelp.TabIndex = 1
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(369, 7)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(76, 28)
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.Text = "Cancel"
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Location = New System.Drawing.Point(291, 7)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(76, 28)
        Me.ButtonOK.TabIndex = 2
        Me.ButtonOK.Text = "OK"
        '
        'LabelRange
        '
        Me.LabelRange.AutoSize = True
        Me.LabelRange.Location = New System.Drawing.Point(12, 50)
        Me.LabelRange.Name = "LabelRange"
        Me.LabelRange.Size = New System.Drawing.Size(48, 13)
        Me.LabelRange.TabIndex = 2
        Me.LabelRange.Text = "Location"
        '
        'SelectorDestinationCell
        '
        Me.SelectorDestinationCell.Location = New System.Drawing.Point(129, 43)
        Me.SelectorDestinationCell.Name = "SelectorDestinationCell"
        Me.SelectorDestinationCell.Size = New System.Drawing.Size(325, 25)
        Me.SelectorDestinationCell.TabIndex = 3
        Me.SelectorDestinationCell.TextEditingAllowed = False
        '
        'TextName
        '
        Me.TextName.Location = New System.Drawing.Point(129, 17)
        Me.TextName.Name = "TextName"
        Me.TextName.Size = New System.Drawing.Size(297, 20)
        Me.TextName.TabIndex = 1
        '
        'LabelName
        '
        Me.LabelName.AutoSize = True
        Me.LabelName.Location = New System.Drawing.Point(12, 20)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(35, 13)
        Me.LabelName.TabIndex = 0
        Me.LabelName.Text = "Name"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.RadioButtonUnattachedCopula)
        Me.Panel1.Controls.Add(Me.SelectorAttachmentCells)
        Me.Panel1.Controls.Add(Me.RadioButtonAttachedCopula)
        Me.Panel1.Location = New System.Drawing.Point(9, 86)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(445, 108)
        Me.Panel1.TabIndex = 4
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(-178, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(800, 3)
        Me.GroupBox1.TabIndex = 20
        Me.GroupBox1.TabStop = False
        '
        'RadioButtonUnattachedCopula
        '
        Me.RadioButtonUnattachedCopula.AutoSize = True
        Me.RadioButtonUnattachedCopula.Location = New System.Drawing.Point(6, 12)
        Me.RadioButtonUnattachedCopula.Name = "RadioButtonUnattachedCopula"
        Me.RadioButtonUnattachedCopula.Size = New System.Drawing.Size(166, 17)
        Me.RadioButtonUnattachedCopula.TabIndex = 0
        Me.RadioButtonUnattachedCopula.TabStop = True
        Me.RadioButtonUnattachedCopula.Text = "Create an Unattached Copula"
        Me.RadioButtonUnattachedCopula.UseVisualStyleBackColor = True
        '
        'SelectorAttachmentCells
        '
        Me.SelectorAttachmentCells.Location = New System.Drawing.Point(23, 65)
        Me.SelectorAttachmentCells.Name = "SelectorAttachmentCells"
        Me.SelectorAttachmentCells.Size = New System.Drawing.Size(421, 23)
        Me.SelectorAttachmentCells.TabIndex = 2
        Me.SelectorAttachmentCells.TextEditingAllowed = False
        '
        'RadioButtonAttachedCopula
        '
        Me.RadioButtonAttachedCopula.AutoSize = True
        Me.RadioButtonAttachedCopula.Location = New System.Drawing.Point(6, 42)
        Me.RadioButtonAttachedCopula.Name = "RadioButtonAttachedCopula"
        Me.RadioButtonAttachedCopula.Size = New System.Drawing.Size(306, 17)
        Me.RadioButtonAttachedCopula.TabIndex = 1
        Me.RadioButtonAttachedCopula.TabStop = True
        Me.RadioButtonAttachedCopula.Text = "Attach Copula to all @RISK Distribution Functions in Range"
        Me.RadioButtonAttachedCopula.UseVisualStyleBackColor = True
        '
        'WriteToSpreadsheetDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(459, 234)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.TextName)
        Me.Controls.Add(Me.LabelName)
        Me.Controls.Add(Me.SelectorDestinationCell)
        Me.Controls.Add(Me.LabelRange)
        Me.Controls.Add(Me.PanelBottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WriteToSpreadsheetDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "@RISK - Write Fitted Copula to Spreadsheet"
        Me.PanelBottom.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents SelectorDestinationCell As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents LabelRange As System.Windows.Forms.Label
    Friend WithEvents TextName As System.Windows.Forms.TextBox
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonUnattachedCopula As System.Windows.Forms.RadioButton
    Friend WithEvents SelectorAttachmentCells As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents RadioButtonAttachedCopula As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
End Class
