<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseResultsDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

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
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(784, 531)
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.AutoSize = True
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator3.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 6
        '
        'BaseResultsDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 531)
        Me.Name = "BaseResultsDialog2"
        Me.Text = "BaseResultsDialog2"
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
End Class
