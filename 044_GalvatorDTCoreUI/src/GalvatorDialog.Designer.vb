<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class GalvatorDialog
    Inherits GalvatorForm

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

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DXPanelBottom = New DevExpress.XtraEditors.PanelControl()
        Me.DXPanelOKSeparator = New DevExpress.XtraEditors.PanelControl()
        Me.DXButtonOK = New DevExpress.XtraEditors.SimpleButton()
        Me.DXPanelCancelSeparator = New DevExpress.XtraEditors.PanelControl()
        Me.DXButtonCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonHelp = New DevExpress.XtraEditors.SimpleButton()
        Me.DXPanelMain = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelOKSeparator, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelCancelSeparator, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Controls.Add(Me.DXPanelMain)
        Me.DXPanelRoot.Controls.Add(Me.DXPanelBottom)
        Me.DXPanelRoot.Size = New System.Drawing.Size(784, 531)
        Me.DXPanelRoot.TabIndex = 1
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXPanelBottom.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelBottom.Controls.Add(Me.DXPanelOKSeparator)
        Me.DXPanelBottom.Controls.Add(Me.DXButtonOK)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelCancelSeparator)
        Me.DXPanelBottom.Controls.Add(Me.DXButtonCancel)
        Me.DXPanelBottom.Controls.Add(Me.DXButtonHelp)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 502)
        Me.DXPanelBottom.Name = "DXPanelBottom"
        Me.DXPanelBottom.Size = New System.Drawing.Size(774, 24)
        Me.DXPanelBottom.TabIndex = 3
        '
        'DXPanelOKSeparator
        '
        Me.DXPanelOKSeparator.AutoSize = True
        Me.DXPanelOKSeparator.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelOKSeparator.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXPanelOKSeparator.Location = New System.Drawing.Point(687, 0)
        Me.DXPanelOKSeparator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelOKSeparator.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelOKSeparator.Name = "DXPanelOKSeparator"
        Me.DXPanelOKSeparator.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelOKSeparator.TabIndex = 7
        '
        'DXButtonOK
        '
        Me.DXButtonOK.AutoSize = True
        Me.DXButtonOK.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonOK.Location = New System.Drawing.Point(691, 0)
        Me.DXButtonOK.MinimumSize = New System.Drawing.Size(40, 0)
        Me.DXButtonOK.Name = "DXButtonOK"
        Me.DXButtonOK.Size = New System.Drawing.Size(40, 24)
        Me.DXButtonOK.TabIndex = 5
        Me.DXButtonOK.Text = "OK"
        '
        'DXPanelCancelSeparator
        '
        Me.DXPanelCancelSeparator.AutoSize = True
        Me.DXPanelCancelSeparator.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelCancelSeparator.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXPanelCancelSeparator.Location = New System.Drawing.Point(731, 0)
        Me.DXPanelCancelSeparator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelCancelSeparator.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelCancelSeparator.Name = "DXPanelCancelSeparator"
        Me.DXPanelCancelSeparator.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelCancelSeparator.TabIndex = 8
        '
        'DXButtonCancel
        '
        Me.DXButtonCancel.AutoSize = True
        Me.DXButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.DXButtonCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonCancel.Location = New System.Drawing.Point(735, 0)
        Me.DXButtonCancel.Name = "DXButtonCancel"
        Me.DXButtonCancel.Size = New System.Drawing.Size(39, 24)
        Me.DXButtonCancel.TabIndex = 6
        Me.DXButtonCancel.Text = "Cancel"
        '
        'DXButtonHelp
        '
        Me.DXButtonHelp.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXButtonHelp.ImageOptions.Image = My.Resources.TheEye
        Me.DXButtonHelp.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXButtonHelp.Location = New System.Drawing.Point(0, 0)
        Me.DXButtonHelp.Name = "DXButtonHelp"
        Me.DXButtonHelp.Size = New System.Drawing.Size(24, 24)
        Me.DXButtonHelp.TabIndex = 4
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXPanelMain.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelMain.Location = New System.Drawing.Point(5, 5)
        Me.DXPanelMain.Name = "DXPanelMain"
        Me.DXPanelMain.Size = New System.Drawing.Size(774, 492)
        Me.DXPanelMain.TabIndex = 2
        '
        'GalvatorDialog
        '
        Me.AcceptButton = Me.DXButtonOK
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.CancelButton = Me.DXButtonCancel
        Me.ClientSize = New System.Drawing.Size(784, 531)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GalvatorDialog"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "GalvatorDialogMainFrame"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelOKSeparator, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelCancelSeparator, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected WithEvents DXPanelBottom As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXPanelOKSeparator As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXButtonOK As DevExpress.XtraEditors.SimpleButton
    Private WithEvents DXPanelCancelSeparator As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXButtonCancel As DevExpress.XtraEditors.SimpleButton
    Private WithEvents DXButtonHelp As DevExpress.XtraEditors.SimpleButton
    Protected WithEvents DXPanelMain As DevExpress.XtraEditors.PanelControl
End Class
