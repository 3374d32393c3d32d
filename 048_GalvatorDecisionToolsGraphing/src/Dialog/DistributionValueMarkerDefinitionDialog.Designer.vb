Namespace Dialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DistributionValueMarkerDefinitionDialog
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
        Me.LabelMarkerLabel = New System.Windows.Forms.Label
        Me.TextMarkerLabel = New System.Windows.Forms.TextBox
        Me.LabelMarkerValue = New System.Windows.Forms.Label
        Me.TextMarkerValue = New System.Windows.Forms.TextBox
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'LabelMarkerLabel
        '
        Me.LabelMarkerLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMarkerLabel.Location = New System.Drawing.Point(6, 17)
        Me.LabelMarkerLabel.Name = "LabelMarkerLabel"
        Me.LabelMarkerLabel.Size = New System.Drawing.Size(144, 17)
        Me.LabelMarkerLabel.TabIndex = 0
        Me.LabelMarkerLabel.Text = "Marker &Label"
        '
        'TextMarkerLabel
        '
        Me.TextMarkerLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextMarkerLabel.Location = New System.Drawing.Point(156, 13)
        Me.TextMarkerLabel.Name = "TextMarkerLabel"
        Me.TextMarkerLabel.Size = New System.Drawing.Size(174, 21)
        Me.TextMarkerLabel.TabIndex = 1
        '
        'LabelMarkerValue
        '
        Me.LabelMarkerValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMarkerValue.Location = New System.Drawing.Point(6, 46)
        Me.LabelMarkerValue.Name = "LabelMarkerValue"
        Me.LabelMarkerValue.Size = New System.Drawing.Size(144, 15)
        Me.LabelMarkerValue.TabIndex = 2
        Me.LabelMarkerValue.Text = "Marker &Value"
        '
        'TextMarkerValue
        '
        Me.TextMarkerValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextMarkerValue.Location = New System.Drawing.Point(156, 40)
        Me.TextMarkerValue.Name = "TextMarkerValue"
        Me.TextMarkerValue.Size = New System.Drawing.Size(174, 21)
        Me.TextMarkerValue.TabIndex = 3
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonCancel.Location = New System.Drawing.Point(336, 37)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(76, 24)
        Me.ButtonCancel.TabIndex = 5
        Me.ButtonCancel.Text = "Cancel"
        '
        'ButtonOK
        '
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonOK.Location = New System.Drawing.Point(336, 10)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(76, 24)
        Me.ButtonOK.TabIndex = 4
        Me.ButtonOK.Text = "OK"
        '
        'DistributionValueMarkerDefinitionDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(416, 75)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.TextMarkerValue)
        Me.Controls.Add(Me.LabelMarkerValue)
        Me.Controls.Add(Me.TextMarkerLabel)
        Me.Controls.Add(Me.LabelMarkerLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DistributionValueMarkerDefinitionDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Define Custom Marker"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelMarkerLabel As System.Windows.Forms.Label
    Friend WithEvents TextMarkerLabel As System.Windows.Forms.TextBox
    Friend WithEvents LabelMarkerValue As System.Windows.Forms.Label
    Friend WithEvents TextMarkerValue As System.Windows.Forms.TextBox
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
End Class
End Namespace
