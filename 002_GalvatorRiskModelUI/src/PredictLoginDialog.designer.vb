<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PredictLoginDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TLPanelInner = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelHost = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelUser = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelPassword = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextEditHost = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextEditUser = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextEditPassword = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalGroupLogin = New Galvator.DT.CoreUI.PalGroupControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelInner.SuspendLayout()
        CType(Me.PalTextEditHost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditUser.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditPassword.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupLogin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupLogin.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 121)
        Me.DXPanelBottom.Size = New System.Drawing.Size(315, 24)
        Me.DXPanelBottom.TabIndex = 8
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.PalGroupLogin)
        Me.DXPanelMain.Size = New System.Drawing.Size(315, 111)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(325, 150)
        '
        'TLPanelInner
        '
        Me.TLPanelInner.AutoSize = True
        Me.TLPanelInner.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelInner.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelInner.ColumnCount = 2
        Me.TLPanelInner.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TLPanelInner.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TLPanelInner.Controls.Add(Me.PalTLPLabelHost, 0, 0)
        Me.TLPanelInner.Controls.Add(Me.PalTLPLabelUser, 0, 1)
        Me.TLPanelInner.Controls.Add(Me.PalTLPLabelPassword, 0, 2)
        Me.TLPanelInner.Controls.Add(Me.PalTextEditHost, 1, 0)
        Me.TLPanelInner.Controls.Add(Me.PalTextEditUser, 1, 1)
        Me.TLPanelInner.Controls.Add(Me.PalTextEditPassword, 1, 2)
        Me.TLPanelInner.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelInner.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelInner.Name = "TLPanelInner"
        Me.TLPanelInner.RowCount = 3
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelInner.Size = New System.Drawing.Size(297, 76)
        Me.TLPanelInner.TabIndex = 4
        '
        'PalTLPLabelHost
        '
        Me.PalTLPLabelHost.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelHost.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelHost.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelHost.Name = "PalTLPLabelHost"
        Me.PalTLPLabelHost.Size = New System.Drawing.Size(22, 13)
        Me.PalTLPLabelHost.TabIndex = 0
        Me.PalTLPLabelHost.Text = "Host"
        '
        'PalTLPLabelUser
        '
        Me.PalTLPLabelUser.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelUser.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabelUser.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelUser.Name = "PalTLPLabelUser"
        Me.PalTLPLabelUser.Size = New System.Drawing.Size(22, 13)
        Me.PalTLPLabelUser.TabIndex = 1
        Me.PalTLPLabelUser.Text = "User"
        '
        'PalTLPLabelPassword
        '
        Me.PalTLPLabelPassword.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelPassword.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPLabelPassword.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelPassword.Name = "PalTLPLabelPassword"
        Me.PalTLPLabelPassword.Size = New System.Drawing.Size(46, 13)
        Me.PalTLPLabelPassword.TabIndex = 2
        Me.PalTLPLabelPassword.Text = "Password"
        '
        'PalTextEditHost
        '
        Me.PalTextEditHost.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditHost.Location = New System.Drawing.Point(121, 3)
        Me.PalTextEditHost.Name = "PalTextEditHost"
        Me.PalTextEditHost.Size = New System.Drawing.Size(173, 20)
        Me.PalTextEditHost.TabIndex = 3
        '
        'PalTextEditUser
        '
        Me.PalTextEditUser.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditUser.Location = New System.Drawing.Point(121, 29)
        Me.PalTextEditUser.Name = "PalTextEditUser"
        Me.PalTextEditUser.Size = New System.Drawing.Size(173, 20)
        Me.PalTextEditUser.TabIndex = 4
        '
        'PalTextEditPassword
        '
        Me.PalTextEditPassword.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditPassword.Location = New System.Drawing.Point(121, 55)
        Me.PalTextEditPassword.Name = "PalTextEditPassword"
        Me.PalTextEditPassword.Size = New System.Drawing.Size(173, 20)
        Me.PalTextEditPassword.TabIndex = 5
        '
        'PalGroupLogin
        '
        Me.PalGroupLogin.Controls.Add(Me.TLPanelInner)
        Me.PalGroupLogin.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupLogin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupLogin.Location = New System.Drawing.Point(0, 0)
        Me.PalGroupLogin.Name = "PalGroupLogin"
        Me.PalGroupLogin.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupLogin.Size = New System.Drawing.Size(315, 111)
        Me.PalGroupLogin.TabIndex = 4
        Me.PalGroupLogin.Text = "Login"
        '
        'PredictLoginDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(325, 150)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "PredictLoginDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPanelInner.ResumeLayout(False)
        Me.TLPanelInner.PerformLayout()
        CType(Me.PalTextEditHost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditUser.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditPassword.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupLogin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupLogin.ResumeLayout(False)
        Me.PalGroupLogin.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TLPanelInner As Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelHost As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelUser As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelPassword As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextEditHost As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextEditUser As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextEditPassword As DT.CoreUI.PalTextEdit
    Friend WithEvents PalGroupLogin As DT.CoreUI.PalGroupControl
End Class
