<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalCheckMenu
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PalCheckMenu))
    Me.DXCheckButton = New DevExpress.XtraEditors.CheckButton()
    Me.DXSimpleButton = New DevExpress.XtraEditors.SimpleButton()
    Me.SuspendLayout()
    '
    'DXCheckButton
    '
    Me.DXCheckButton.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXCheckButton.ImageOptions.Image = CType(resources.GetObject("DXCheckButton.ImageOptions.Image"), System.Drawing.Image)
    Me.DXCheckButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
    Me.DXCheckButton.Location = New System.Drawing.Point(0, 0)
    Me.DXCheckButton.MinimumSize = New System.Drawing.Size(24, 24)
    Me.DXCheckButton.Name = "DXCheckButton"
    Me.DXCheckButton.Size = New System.Drawing.Size(24, 24)
    Me.DXCheckButton.TabIndex = 12
    '
    'DXSimpleButton
    '
    Me.DXSimpleButton.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXSimpleButton.ImageOptions.Image = My.Resources.Resources.TheEye
    Me.DXSimpleButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
    Me.DXSimpleButton.Location = New System.Drawing.Point(0, 0)
    Me.DXSimpleButton.Name = "DXSimpleButton"
    Me.DXSimpleButton.Size = New System.Drawing.Size(24, 24)
    Me.DXSimpleButton.TabIndex = 13
    '
    'PalCheckMenu
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.DXCheckButton)
    Me.Controls.Add(Me.DXSimpleButton)
    Me.MinimumSize = New System.Drawing.Size(24, 24)
    Me.Name = "PalCheckMenu"
    Me.Size = New System.Drawing.Size(24, 24)
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents DXCheckButton As DevExpress.XtraEditors.CheckButton
  Private WithEvents DXSimpleButton As DevExpress.XtraEditors.SimpleButton
End Class
