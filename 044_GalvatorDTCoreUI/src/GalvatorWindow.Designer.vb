Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GalvatorWindow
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
    Private components As IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DXPanelBottom = New DevExpress.XtraEditors.PanelControl()
        Me.DXPanelSeparator1 = New DevExpress.XtraEditors.PanelControl()
        Me.DXButtonClose = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonHelp = New DevExpress.XtraEditors.SimpleButton()
        Me.DXPanelMain = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelSeparator1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Controls.Add(Me.DXPanelMain)
        Me.DXPanelRoot.Controls.Add(Me.DXPanelBottom)
        Me.DXPanelRoot.TabIndex = 1
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXPanelBottom.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator1)
        Me.DXPanelBottom.Controls.Add(Me.DXButtonClose)
        Me.DXPanelBottom.Controls.Add(Me.DXButtonHelp)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 502)
        Me.DXPanelBottom.Name = "DXPanelBottom"
        Me.DXPanelBottom.Size = New System.Drawing.Size(774, 24)
        Me.DXPanelBottom.TabIndex = 3
        '
        'DXPanelSeparator1
        '
        Me.DXPanelSeparator1.AutoSize = True
        Me.DXPanelSeparator1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator1.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXPanelSeparator1.Location = New System.Drawing.Point(737, 0)
        Me.DXPanelSeparator1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator1.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator1.Name = "DXPanelSeparator1"
        Me.DXPanelSeparator1.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator1.TabIndex = 6
        '
        'DXButtonClose
        '
        Me.DXButtonClose.AutoSize = True
        Me.DXButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.DXButtonClose.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonClose.Location = New System.Drawing.Point(741, 0)
        Me.DXButtonClose.Name = "DXButtonClose"
        Me.DXButtonClose.Size = New System.Drawing.Size(33, 24)
        Me.DXButtonClose.TabIndex = 5
        Me.DXButtonClose.Text = "Close"
        '
        'DXButtonHelp
        '
        Me.DXButtonHelp.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXButtonHelp.ImageOptions.Image = Global.Galvator.DT.CoreUI.My.Resources.Resources.TheEye
        Me.DXButtonHelp.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXButtonHelp.Location = New System.Drawing.Point(0, 0)
        Me.DXButtonHelp.Name = "DXButtonHelp"
        Me.DXButtonHelp.Size = New System.Drawing.Size(24, 24)
        Me.DXButtonHelp.TabIndex = 4
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DXPanelMain.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelMain.Location = New System.Drawing.Point(5, 5)
        Me.DXPanelMain.Name = "DXPanelMain"
        Me.DXPanelMain.Size = New System.Drawing.Size(774, 492)
        Me.DXPanelMain.TabIndex = 2
        '
        'GalvatorWindow
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.CancelButton = Me.DXButtonClose
        Me.ClientSize = New System.Drawing.Size(784, 531)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MinimumSize = New System.Drawing.Size(400, 200)
        Me.Name = "GalvatorWindow"
        Me.Text = "GalvatorWindowMainPanel"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelSeparator1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected WithEvents DXPanelBottom As PanelControl
    Private WithEvents DXPanelSeparator1 As PanelControl
    Private WithEvents DXButtonClose As SimpleButton
    Private WithEvents DXButtonHelp As SimpleButton
    Protected WithEvents DXPanelMain As DevExpress.XtraEditors.PanelControl
End Class
