<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ResultGridWindow
    Inherits BaseResultsWindow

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
        Me.DXDropDownButtonExplore = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparatorExplore = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXPanelSeparatorExplore, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        ' 
        ' DXPanelBottom
        ' 
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparatorExplore)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonExplore)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 425)
        Me.DXPanelBottom.Size = New System.Drawing.Size(768, 24)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonExplore, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparatorExplore, 0)
        ' 
        ' DXPanelMain
        ' 
        Me.DXPanelMain.Size = New System.Drawing.Size(778, 454)
        ' 
        ' DXPanelRoot
        ' 
        Me.DXPanelRoot.Size = New System.Drawing.Size(284, 354)
        ' 
        ' DXDropDownButtonExplore
        ' 
        Me.DXDropDownButtonExplore.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXDropDownButtonExplore.Location = New System.Drawing.Point(677, 0)
        Me.DXDropDownButtonExplore.Name = "DXDropDownButtonExplore"
        Me.DXDropDownButtonExplore.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonExplore.TabIndex = 7
        Me.DXDropDownButtonExplore.Text = "Explore"
        ' 
        ' DXPanelSeparatorExplore
        ' 
        Me.DXPanelSeparatorExplore.AutoSize = True
        Me.DXPanelSeparatorExplore.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparatorExplore.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXPanelSeparatorExplore.Location = New System.Drawing.Point(673, 0)
        Me.DXPanelSeparatorExplore.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparatorExplore.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparatorExplore.Name = "DXPanelSeparatorExplore"
        Me.DXPanelSeparatorExplore.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparatorExplore.TabIndex = 14
        ' 
        ' Appearance
        ' 
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        ' 
        ' ResultGridWindow2
        ' 
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6F, 13F)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(778, 454)
        Me.MinimumSize = New System.Drawing.Size(400, 200)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ResultGridWindow2"
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXPanelSeparatorExplore, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DXDropDownButtonExplore As DevExpress.XtraEditors.DropDownButton
    Private WithEvents DXPanelSeparatorExplore As DevExpress.XtraEditors.PanelControl
End Class
