<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextBoxWithCaption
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
    Me.tlpMain = New System.Windows.Forms.TableLayoutPanel
    Me.TextBox = New System.Windows.Forms.TextBox
    Me.lblCaption = New System.Windows.Forms.Label
    Me.tlpMain.SuspendLayout()
    Me.SuspendLayout()
    '
    'tlpMain
    '
    Me.tlpMain.AutoSize = True
    Me.tlpMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.tlpMain.BackColor = System.Drawing.Color.White
    Me.tlpMain.ColumnCount = 2
    Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
    Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
    Me.tlpMain.Controls.Add(Me.TextBox, 1, 0)
    Me.tlpMain.Controls.Add(Me.lblCaption, 0, 0)
    Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
    Me.tlpMain.Location = New System.Drawing.Point(0, 0)
    Me.tlpMain.Margin = New System.Windows.Forms.Padding(0, 0, 0, 0)
    Me.tlpMain.Name = "tlpMain"
    Me.tlpMain.RowCount = 1
    Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
    Me.tlpMain.Size = New System.Drawing.Size(114, 20)
    Me.tlpMain.TabIndex = 0
    '
    'TextBox
    '
    Me.TextBox.BackColor = System.Drawing.SystemColors.Control
    Me.TextBox.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TextBox.Location = New System.Drawing.Point(0, 0)
    Me.TextBox.Margin = New System.Windows.Forms.Padding(0, 0, 0, 0)
    Me.TextBox.Name = "TextBox"
    Me.TextBox.Size = New System.Drawing.Size(114, 20)
    Me.TextBox.TabIndex = 1
    '
    'lblCaption
    '
    Me.lblCaption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.lblCaption.AutoSize = True
    Me.lblCaption.BackColor = System.Drawing.Color.Transparent
    Me.lblCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblCaption.Location = New System.Drawing.Point(0, 0)
    Me.lblCaption.Margin = New System.Windows.Forms.Padding(0, 0, 0, 0)
    Me.lblCaption.Name = "lblCaption"
    Me.lblCaption.Size = New System.Drawing.Size(1, 20)
    Me.lblCaption.TabIndex = 0
    Me.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'TextBoxWithCaption
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
    Me.AutoSize = True
    Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.BackColor = System.Drawing.Color.Transparent
    Me.Controls.Add(Me.tlpMain)
    Me.Name = "TextBoxWithCaption"
    Me.Size = New System.Drawing.Size(114, 20)
    Me.tlpMain.ResumeLayout(False)
    Me.tlpMain.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents lblCaption As System.Windows.Forms.Label
  Public WithEvents TextBox As System.Windows.Forms.TextBox

End Class
