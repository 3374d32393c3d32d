<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SimpleLoadingWindow
    Inherits GalvatorForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DXProgressPanel = New DevExpress.XtraWaitForm.ProgressPanel()
        Me.DXButtonCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.TLPMain = New System.Windows.Forms.TableLayoutPanel()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Controls.Add(Me.TLPMain)
        Me.DXPanelRoot.Size = New System.Drawing.Size(300, 84)
        Me.DXPanelRoot.TabIndex = 1
        '
        'DXProgressPanel
        '
        Me.DXProgressPanel.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.DXProgressPanel.Appearance.Options.UseForeColor = True
        Me.DXProgressPanel.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.DXProgressPanel.AppearanceCaption.Options.UseFont = True
        Me.DXProgressPanel.AppearanceCaption.Options.UseTextOptions = True
        Me.DXProgressPanel.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DXProgressPanel.AppearanceDescription.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.DXProgressPanel.AppearanceDescription.Options.UseFont = True
        Me.DXProgressPanel.AppearanceDescription.Options.UseTextOptions = True
        Me.DXProgressPanel.AppearanceDescription.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DXProgressPanel.AutoHeight = True
        Me.DXProgressPanel.AutoWidth = True
        Me.DXProgressPanel.Caption = "Loading..."
        Me.DXProgressPanel.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter
        Me.DXProgressPanel.Description = "Please wait"
        Me.DXProgressPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXProgressPanel.Location = New System.Drawing.Point(3, 3)
        Me.DXProgressPanel.Name = "DXProgressPanel"
        Me.DXProgressPanel.Size = New System.Drawing.Size(294, 49)
        Me.DXProgressPanel.TabIndex = 3
        Me.DXProgressPanel.UseWaitCursor = True
        Me.DXProgressPanel.WaitAnimationType = DevExpress.Utils.Animation.WaitingAnimatorType.Ring
        '
        'DXButtonCancel
        '
        Me.DXButtonCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonCancel.Location = New System.Drawing.Point(222, 58)
        Me.DXButtonCancel.Name = "DXButtonCancel"
        Me.DXButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.DXButtonCancel.TabIndex = 4
        Me.DXButtonCancel.Text = "Cancel"
        Me.DXButtonCancel.Visible = False
        '
        'TLPMain
        '
        Me.TLPMain.ColumnCount = 1
        Me.TLPMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPMain.Controls.Add(Me.DXProgressPanel, 0, 0)
        Me.TLPMain.Controls.Add(Me.DXButtonCancel, 0, 1)
        Me.TLPMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPMain.Location = New System.Drawing.Point(0, 0)
        Me.TLPMain.Name = "TLPMain"
        Me.TLPMain.RowCount = 2
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.Size = New System.Drawing.Size(300, 84)
        Me.TLPMain.TabIndex = 2
        '
        'SimpleLoadingWindow
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(300, 84)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "SimpleLoadingWindow"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Loading"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DXProgressPanel As DevExpress.XtraWaitForm.ProgressPanel
    Friend WithEvents DXButtonCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TLPMain As TableLayoutPanel
End Class
