<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class QuickInfoForm
    Inherits Galvator.DT.CoreUI.GalvatorForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PictureShield = New System.Windows.Forms.PictureBox()
        Me.DXLabelTitle = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelMessage = New DevExpress.XtraEditors.LabelControl()
        Me.DXLinkMoreInfo = New DevExpress.XtraEditors.HyperlinkLabelControl()
        CType(Me.PictureShield, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureShield
        '
        Me.PictureShield.Image = My.Resources.Shield
        Me.PictureShield.Location = New System.Drawing.Point(10, 10)
        Me.PictureShield.Name = "PictureShield"
        Me.PictureShield.Size = New System.Drawing.Size(32, 32)
        Me.PictureShield.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'DXLabelTitle
        '
        Me.DXLabelTitle.Appearance.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.DXLabelTitle.Location = New System.Drawing.Point(52, 10)
        Me.DXLabelTitle.Name = "DXLabelTitle"
        Me.DXLabelTitle.Text = "Software Update"
        '
        'DXLabelMessage
        '
        Me.DXLabelMessage.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelMessage.Location = New System.Drawing.Point(52, 32)
        Me.DXLabelMessage.Name = "DXLabelMessage"
        Me.DXLabelMessage.Size = New System.Drawing.Size(258, 26)
        Me.DXLabelMessage.Text = "An update is available."
        '
        'DXLinkMoreInfo
        '
        Me.DXLinkMoreInfo.Location = New System.Drawing.Point(52, 66)
        Me.DXLinkMoreInfo.Name = "DXLinkMoreInfo"
        Me.DXLinkMoreInfo.Text = "More information..."
        '
        'QuickInfoForm
        '
        Me.ClientSize = New System.Drawing.Size(320, 92)
        Me.DXPanelRoot.Controls.Add(Me.PictureShield)
        Me.DXPanelRoot.Controls.Add(Me.DXLabelTitle)
        Me.DXPanelRoot.Controls.Add(Me.DXLabelMessage)
        Me.DXPanelRoot.Controls.Add(Me.DXLinkMoreInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "QuickInfoForm"
        Me.ShowInTaskbar = False
        CType(Me.PictureShield, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PictureShield As System.Windows.Forms.PictureBox
    Friend WithEvents DXLabelTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelMessage As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLinkMoreInfo As DevExpress.XtraEditors.HyperlinkLabelControl
End Class
