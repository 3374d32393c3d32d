Imports Galvator.DT.CoreUI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ActWizardNumUsersDialog
    Inherits GalvatorDialog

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ActWizardNumUsersDialog))
        Me.PalTextNumUsers = New Galvator.DT.CoreUI.PalTextEdit()
        Me.DXLabelNumUsers = New System.Windows.Forms.Label()
        Me.DXLabelPrompt = New DevExpress.XtraEditors.LabelControl()
        Me.DXButtonBack = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.PalTextNumUsers.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXButtonBack)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 142)
        Me.DXPanelBottom.Size = New System.Drawing.Size(472, 24)
        Me.DXPanelBottom.TabIndex = 7
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonBack, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.PalTextNumUsers)
        Me.DXPanelMain.Controls.Add(Me.DXLabelNumUsers)
        Me.DXPanelMain.Controls.Add(Me.DXLabelPrompt)
        Me.DXPanelMain.Size = New System.Drawing.Size(472, 132)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(482, 171)
        '
        'PalTextNumUsers
        '
        Me.PalTextNumUsers.Location = New System.Drawing.Point(142, 82)
        Me.PalTextNumUsers.Name = "PalTextNumUsers"
        Me.PalTextNumUsers.Size = New System.Drawing.Size(131, 20)
        Me.PalTextNumUsers.TabIndex = 4
        '
        'DXLabelNumUsers
        '
        Me.DXLabelNumUsers.Location = New System.Drawing.Point(26, 85)
        Me.DXLabelNumUsers.Name = "DXLabelNumUsers"
        Me.DXLabelNumUsers.Size = New System.Drawing.Size(120, 17)
        Me.DXLabelNumUsers.TabIndex = 6
        Me.DXLabelNumUsers.Text = "Number of &Users"
        '
        'DXLabelPrompt
        '
        Me.DXLabelPrompt.Appearance.Options.UseTextOptions = True
        Me.DXLabelPrompt.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.DXLabelPrompt.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelPrompt.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelPrompt.Location = New System.Drawing.Point(0, 0)
        Me.DXLabelPrompt.Name = "DXLabelPrompt"
        Me.DXLabelPrompt.Size = New System.Drawing.Size(472, 52)
        Me.DXLabelPrompt.TabIndex = 3
        Me.DXLabelPrompt.Text = resources.GetString("DXLabelPrompt.Text")
        '
        'DXButtonBack
        '
        Me.DXButtonBack.AutoSize = True
        Me.DXButtonBack.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonBack.Location = New System.Drawing.Point(330, 0)
        Me.DXButtonBack.Margin = New System.Windows.Forms.Padding(15, 3, 3, 3)
        Me.DXButtonBack.Name = "DXButtonBack"
        Me.DXButtonBack.Size = New System.Drawing.Size(55, 24)
        Me.DXButtonBack.TabIndex = 9
        Me.DXButtonBack.Text = "<< &Back"
        '
        'ActWizardNumUsersDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(482, 171)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ActWizardNumUsersDialog"
        Me.Text = "Enter Number of Users"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.PalTextNumUsers.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PalTextNumUsers As CoreUI.PalTextEdit
    Friend WithEvents DXLabelNumUsers As System.Windows.Forms.Label
    Friend WithEvents DXLabelPrompt As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXButtonBack As DevExpress.XtraEditors.SimpleButton
End Class
