<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SimpleProgressWindow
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DXLabelProgressText = New DevExpress.XtraEditors.LabelControl()
        Me.DXProgressMain = New DevExpress.XtraEditors.ProgressBarControl()
        Me.DXButtonCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.TLPMain = New System.Windows.Forms.TableLayoutPanel()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXProgressMain.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TLPMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Controls.Add(Me.TLPMain)
        Me.DXPanelRoot.Size = New System.Drawing.Size(373, 103)
        '
        'DXLabelProgressText
        '
        Me.DXLabelProgressText.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.TLPMain.SetColumnSpan(Me.DXLabelProgressText, 2)
        Me.DXLabelProgressText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelProgressText.Location = New System.Drawing.Point(8, 8)
        Me.DXLabelProgressText.Name = "DXLabelProgressText"
        Me.DXLabelProgressText.Size = New System.Drawing.Size(357, 26)
        Me.DXLabelProgressText.TabIndex = 2
        Me.DXLabelProgressText.Text = "LabelControl1"
        '
        'DXProgressMain
        '
        Me.DXProgressMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TLPMain.SetColumnSpan(Me.DXProgressMain, 2)
        Me.DXProgressMain.Location = New System.Drawing.Point(8, 40)
        Me.DXProgressMain.Name = "DXProgressMain"
        Me.DXProgressMain.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXProgressMain.Properties.EndColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.DXProgressMain.Properties.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.DXProgressMain.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.DXProgressMain.Properties.ProgressViewStyle = DevExpress.XtraEditors.Controls.ProgressViewStyle.Broken
        Me.DXProgressMain.Properties.ShowTitle = True
        Me.DXProgressMain.Properties.StartColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.DXProgressMain.Size = New System.Drawing.Size(357, 26)
        Me.DXProgressMain.TabIndex = 3
        '
        'DXButtonCancel
        '
        Me.DXButtonCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonCancel.Location = New System.Drawing.Point(290, 72)
        Me.DXButtonCancel.Name = "DXButtonCancel"
        Me.DXButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.DXButtonCancel.TabIndex = 4
        Me.DXButtonCancel.Text = "Cancel"
        '
        'TLPMain
        '
        Me.TLPMain.ColumnCount = 2
        Me.TLPMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLPMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLPMain.Controls.Add(Me.DXProgressMain, 0, 1)
        Me.TLPMain.Controls.Add(Me.DXButtonCancel, 1, 2)
        Me.TLPMain.Controls.Add(Me.DXLabelProgressText, 0, 0)
        Me.TLPMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPMain.Location = New System.Drawing.Point(0, 0)
        Me.TLPMain.Name = "TLPMain"
        Me.TLPMain.Padding = New System.Windows.Forms.Padding(5)
        Me.TLPMain.RowCount = 3
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPMain.Size = New System.Drawing.Size(373, 103)
        Me.TLPMain.TabIndex = 1
        '
        'SimpleProgressWindow
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(373, 103)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SimpleProgressWindow"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXProgressMain.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TLPMain.ResumeLayout(False)
        Me.TLPMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DXLabelProgressText As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXProgressMain As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents DXButtonCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TLPMain As TableLayoutPanel
End Class
