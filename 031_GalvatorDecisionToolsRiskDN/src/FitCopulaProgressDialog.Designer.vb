<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FitCopulaProgressDialog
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
    Me.components = New System.ComponentModel.Container
    Me.TimerProgressCheck = New System.Windows.Forms.Timer(Me.components)
    Me.TextBoxStatus = New System.Windows.Forms.TextBox
    Me.Panel2 = New System.Windows.Forms.Panel
    Me.ButtonCancel = New System.Windows.Forms.Button
    Me.Panel2.SuspendLayout()
    Me.SuspendLayout()
    '
    'TimerProgressCheck
    '
    Me.TimerProgressCheck.Interval = 500
    '
    'TextBoxStatus
    '
    Me.TextBoxStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.TextBoxStatus.BackColor = System.Drawing.SystemColors.ButtonFace
    Me.TextBoxStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.TextBoxStatus.Enabled = False
    Me.TextBoxStatus.Location = New System.Drawing.Point(4, 12)
    Me.TextBoxStatus.Multiline = True
    Me.TextBoxStatus.Name = "TextBoxStatus"
    Me.TextBoxStatus.Size = New System.Drawing.Size(452, 63)
    Me.TextBoxStatus.TabIndex = 4
    '
    'Panel2
    '
    Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Panel2.BackColor = System.Drawing.SystemColors.Control
    Me.Panel2.Controls.Add(Me.ButtonCancel)
    Me.Panel2.Location = New System.Drawing.Point(4, 90)
    Me.Panel2.Name = "Panel2"
    Me.Panel2.Size = New System.Drawing.Size(452, 33)
    Me.Panel2.TabIndex = 5
    '
    'ButtonCancel
    '
    Me.ButtonCancel.Location = New System.Drawing.Point(369, 3)
    Me.ButtonCancel.Name = "ButtonCancel"
    Me.ButtonCancel.Size = New System.Drawing.Size(75, 28)
    Me.ButtonCancel.TabIndex = 2
    Me.ButtonCancel.Text = "Cancel"
    Me.ButtonCancel.UseVisualStyleBackColor = True
    '
    'FitCopulaProgressDialog
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(460, 122)
    Me.Controls.Add(Me.TextBoxStatus)
    Me.Controls.Add(Me.Panel2)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
    Me.KeyPreview = True
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "FitCopulaProgressDialog"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "@RISK - Copula Fitting in Progress"
    Me.Panel2.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents TimerProgressCheck As System.Windows.Forms.Timer
  Friend WithEvents TextBoxStatus As System.Windows.Forms.TextBox
  Friend WithEvents Panel2 As System.Windows.Forms.Panel
  Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
